''' <summary>
''' Keeps the sticky-note program resident in the system tray. On Load it records the Windows user
''' and machine names. On Shown it waits for the database, checks the activation key, shows the tray
''' icon, hides the form and starts a periodic timer. Notes live in the shared stFusen array of
''' stFusens entries, where each entry's view flag marks whether its frmFusen window is open, and
''' the tray menu handlers reopen, close or activate windows by that flag. Each timer tick refreshes
''' all notes, and when dc_isClose reports True it shows a countdown dialog, launches a reloader and
''' closes.
''' </summary>
Public Class Form1

    Declare Function CreateFile Lib "KERNEL32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Declare Function CreateFileMapping Lib "KERNEL32" Alias "CreateFileMappingA" (ByVal hFile As Integer, ByVal lpFileMappigAttributes As Integer, ByVal flProtect As Integer, ByVal dwMaximumSizeHigh As Integer, ByVal dwMaximumSizeLow As Integer, ByVal lpName As String) As Integer
    Public Const GENERIC_READ = &H80000000
    Public Const GENERIC_WRITE = &H40000000
    Public Const GENERIC_WRITECOPY = &H10000000
    Public Const OPEN_EXISTING As Short = 3
    Public Const OPEN_ALWAYS As Short = 4


    Private Sub Form1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim ver As FileVersionInfo

        'DB初期化
        dt_readDBIni()
        ' The loop repeats while dc_DBReady returns True; each pass offers the settings dialog,
        ' and any answer other than Yes ends the program with End, so startup goes on only once
        ' dc_DBReady returns False.
        While dc_DBReady()
            Select Case MsgBox("データベースに接続できません。設定画面を表示します。" & vbCrLf & _
                               "データベースは、ヘルプに従い先に準備してください。", MsgBoxStyle.YesNo, myName)
                Case MsgBoxResult.Yes
                    Dim frm As New frmDB
                    frm.CreateDlg(Me)
                Case Else
                    End
            End Select
        End While
        ' szUser is already filled here because Form1_Load runs before Shown.
        szNickname = dc_getUserNickname(szUser)
        ' If closing is already requested, the form closes before the tray icon is shown or the
        ' timer started.
        If dc_isClose() Then
            Me.Close()
            Exit Sub
        End If
        ' Codes 1 to 7 each show one informational message; any other return value shows nothing
        ' and startup continues.
        Select Case dc_getActivateKey()
            Case 1
                MsgBox("試用モードで起動します。試用モードでは、いくつかの制限事項があります。" & vbCrLf & _
                               "詳細は、サポートサイトをご覧ください。", vbInformation, myName)
            Case 2
                MsgBox("認証コードラーです。キーファイルが壊れている可能性があります。試用モードで起動します。" & vbCrLf & _
                               "キーファイルを再度取得してください。", vbInformation, myName)
            Case 3
                MsgBox("動作環境が変わりました。現在のキーファイルでは、実行できません。試用モードで起動します。" & vbCrLf & _
                               "キーファイルを再度取得してください。", vbInformation, myName)
            Case 4
                MsgBox("キーファイルが壊れている可能性があります。試用モードで起動します。" & vbCrLf & _
                               "キーファイルを再度取得してください。", vbInformation, myName)
            Case 5
                MsgBox("このキーファイルは、期限切れです。試用モードで起動します。" & vbCrLf & _
                               "キーファイルを再度取得してください。", vbInformation, myName)
            Case 6
                MsgBox("キーファイルの更新に失敗しました。試用モードで起動します。" & vbCrLf & _
                               "キーファイルフォルダのアクセス権限を見直してください。", vbInformation, myName)
            Case 7
                MsgBox("ネットワークドライブからキーファイルの更新は出来ません。" & vbCrLf & _
                               "fusen.exeを設置しているコンピューター上で直接実行してください。", vbInformation, myName)
        End Select

        '付箋データ取得
        dc_saveUser(szUser)

        NotifyIcon1.Visible = True                  ' トレイにアイコン表示
        NotifyIcon1.ContextMenuStrip = ContextMenuStrip1

        ' タスクトレイアイコンを変更する 
        NotifyIcon1.Icon = My.Resources.fu

        ' Only the tray icon stays visible, but the form remains alive so its timer and menu keep
        ' working.
        Me.Hide()

        ver = Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        ' The exit item shows the file version read from the running assembly's own file.
        mainMenuExit.Text = "終了(Ver." & ver.FileVersion & ")"

        ' Startup passes False here, whereas every timer tick passes True.
        dc_ResetDataAll(False) '      付箋全リセット

        Timer1.Enabled = True
    End Sub

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        szUser = Environment.UserName
        szMachine = Environment.MachineName
    End Sub

    Private Sub mainMenuExit_Click(sender As System.Object, e As System.EventArgs) Handles mainMenuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Every close path, including the exit menu and the timer, first closes each open note window.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Call sub_mainMenuClose()

    End Sub

    '再読み込み
    Private Sub mainMenuRedraw_Click(sender As System.Object, e As System.EventArgs) Handles mainMenuRedraw.Click
        Dim i As Integer
        ' Only hidden notes get a fresh frmFusen, so notes already on screen are not duplicated.
        For i = 0 To stFusens - 1
            If stFusen(i).view = False Then
                stFusen(i).frm = New frmFusen
                stFusen(i).frm.Createfrm(stFusen(i))
            End If
        Next i
    End Sub

    'すべて閉じる
    Private Sub sub_mainMenuClose()
        Dim i As Integer
        ' Only entries with view True are touched, since only those have a window to close.
        For i = 0 To stFusens - 1
            If (stFusen(i).view = True) Then
                stFusen(i).frm.CloseForm()
            End If
        Next i
    End Sub

    Private Sub mainMenuClose_Click(sender As System.Object, e As System.EventArgs) Handles mainMenuClose.Click
        sub_mainMenuClose()
    End Sub


    '新規ボタン
    Private Sub mainMenuAdd_Click(sender As System.Object, e As System.EventArgs) Handles mainMenuAdd.Click
        Dim mem As New ST_FUSEN
        mem.init()
        mem.memo = ""
        mem.id = 0 '新規である。
        mem.xres = 400
        mem.yres = 200
        ' Centres the 400x200 note: on a 1920x1080 screen, x = (1920 - 400) / 2 = 760 and y =
        ' (1080 - 200) / 2 = 440.
        mem.x = (Screen.GetBounds(Me).Width - mem.xres) / 2
        mem.y = (Screen.GetBounds(Me).Height - mem.yres) / 2

        '年月までDBに登録しておく

        '全体からインスタンス作成(frm)
        dc_appendMemFusen(mem)

        ' The window is built only after the note has been passed to dc_appendMemFusen.
        mem.frm = New frmFusen
        mem.frm.Createfrm(mem)
    End Sub

    '    私{付箋再表示,新規,すべてを閉じる}

    '    「付箋」クリック(トレー)
    '        付箋で非表示なものをすべて表示させる。

    Private Sub NotifyIcon1_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        '        トレーアイコンが左クリックされたら
        Select Case e.Button
            ' Only the left button is handled; the right button opens the context menu attached at
            ' startup.
            Case Windows.Forms.MouseButtons.Left
                Dim i As Integer
                For i = 0 To stFusens - 1
                    If stFusen(i).view = True Then
                        stFusen(i).frm.meActivate()
                    End If
                Next i

        End Select
    End Sub

    '1分TIMER
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' The timer is stopped while the tick runs, so a slow reset or the modal closing dialog
        ' cannot start another tick; it is re-enabled only when the program is not closing.
        Timer1.Enabled = False
        dc_ResetDataAll(True)
        If dc_isClose() Then
            Dim frm As New frmClosing
            frm.Createfrm(Me)
            Try
                ' The reloader is expected beside this program. If it cannot be started, the user
                ' is asked to restart manually, and the form closes in either case.
                Process.Start(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ralnebexreloader.exe"))
            Catch ex As Exception
                MsgBox("付箋自動更新中です。５分後に手動で起動してください。", vbInformation, "付箋自動更新")
            End Try
            Me.Close()
            Exit Sub
        End If
        Timer1.Enabled = True
    End Sub


    Private Sub mainMenuHelp_Click(sender As System.Object, e As System.EventArgs) Handles mainMenuHelp.Click
        ' Process.Start with a web address opens it in the system's default browser.
        Process.Start("http://fusen-support.example/fusen.html")
    End Sub

    Private Sub mainMenuNick_Click(sender As System.Object, e As System.EventArgs) Handles mainMenuNick.Click
        Dim frm As New frmNickname
        frm.Createfrm(Me)
    End Sub
End Class
