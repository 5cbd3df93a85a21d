Public Class frmDB
    ''' <summary>
    ''' Shows the current connection settings. OK sets them and writes db.ini; cancel changes nothing.
    ''' </summary>
    Public Sub CreateDlg(frm As Form)
        txtDB.Text = szODBC_DB
        txtUser.Text = szODBC_USER
        txtPsw.Text = szODBC_PSW
        If Me.ShowDialog(frm) = DialogResult.OK Then
            szODBC_DB = txtDB.Text
            szODBC_USER = txtUser.Text
            szODBC_PSW = txtPsw.Text
            dt_writeDBIni()
        End If
        Me.Dispose()
    End Sub
End Class
