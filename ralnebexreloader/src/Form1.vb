' Runs as one hidden tray copy that waits until DataControl.dc_isClose reports False, then starts
' ralnebex.exe from the application folder and ends the process. Load claims the named mutex,
' reads settings through dt_readDBIni and starts Timer1, and each tick repeats the check.
Imports System.Threading
Public Class Form1
    ' Kept by the form, so the mutex is not collected and closed while this copy runs.
    Private m As Mutex

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m = New Mutex(False, "ralnebexreloader")
        ' WaitOne(0) returns at once, so a second copy finds the mutex held and closes itself.
        If Not m.WaitOne(0, False) Then
            m.Close()
            Me.Close()
            Exit Sub
        End If
        DataControl.szUser = Environment.UserName
        '通知アイコンを表示する
        NotifyIcon1.Visible = True
        'コンテキストメニュー(右クリック)を指定する
        NotifyIcon1.ContextMenuStrip = ContextMenuStrip1
        NotifyIcon1.Icon = My.Resources.fu
        Me.Hide()
        DataControl.dt_readDBIni()
        Me.Timer1.Enabled = True
    End Sub

    Private Sub mainMenuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mainMenuExit.Click
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer stays off during the check and is turned back on only while still waiting.
        Me.Timer1.Enabled = False
        If DataControl.dc_isClose() Then
            Me.Timer1.Enabled = True
            Exit Sub
        End If
        Try
            System.Diagnostics.Process.Start(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ralnebex.exe"))
        Catch ex As Exception
            MsgBox("付箋を起動できません。手動で起動してください。", MsgBoxStyle.Information, "付箋自動更新")
        End Try
        Me.NotifyIcon1.Visible = False
        ' Pending messages are handled here so hiding the tray icon takes effect before End stops
        ' the process.
        System.Windows.Forms.Application.DoEvents()
        Sleep(300)
        End
    End Sub
End Class
