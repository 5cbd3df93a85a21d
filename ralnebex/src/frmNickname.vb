Public Class frmNickname
    ''' <summary>
    ''' OK saves the nickname to the database and keeps it for the notes sent afterwards.
    ''' </summary>
    Public Sub Createfrm(frm As Form)
        txtNickname.Text = szNickname
        If Me.ShowDialog(frm) = DialogResult.OK Then
            szNickname = txtNickname.Text
            dc_saveUserNickname(szUser, szNickname)
        End If
        Me.Dispose()
    End Sub
End Class
