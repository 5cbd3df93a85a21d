''' <summary>
''' Modal countdown dialog: Createfrm shows it and disposes it once ShowDialog returns. The label
''' counts from 20 down to 1, and the dialog closes when the count drops below 1.
''' </summary>
Public Class frmClosing
    Private nstep As Integer
    Private nsec As Integer
    Private Sub frmClosing_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        nstep = 20
        nsec = -1
        Timer1.Enabled = True
    End Sub
    
    Public Sub Createfrm(frm As Form)
        Me.ShowDialog(frm)
        Me.Dispose()
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Dim insec As Integer = Second(Now())
        Timer1.Enabled = False
        ' Ticks within the same clock second are skipped, so the count falls by one per second
        ' however often the timer fires.
        If (nsec <> insec) Then
            nsec = insec
            lbl.Text = nstep.ToString() + "秒後に自動で終了します。"
            nstep = nstep - 1
            If (nstep < 1) Then
                Me.Close()
                Exit Sub
            End If
        End If
        Application.DoEvents()
        Timer1.Enabled = True
    End Sub
End Class
