Public Class frmList
    ''' <summary>
    ''' ustr holds "user,nickname" items; each shows its nickname, or the user where there is none.
    ''' OK adds the ticked items, unchanged, to mStr and returns True; with none ticked, or on
    ''' cancel, it returns False.
    ''' </summary>
    Public Function Createfrm(frm As Form, ustr As ArrayList, mStr As ArrayList) As Boolean
        Dim szUserdata As String = ""
        Dim szUserName As String = ""

        For Each sztemp As String In ustr
            common.Cmn_GetStringCSV(sztemp, szUserdata, 1, ",")    'ユーザー
            common.Cmn_GetStringCSV(sztemp, szUserName, 2, ",")    'ユーザー名
            If szUserName.Length > 0 Then
                lstUser.Items.Add(szUserName)
            Else
                lstUser.Items.Add(szUserdata)
            End If
        Next

        Createfrm = False
        If Me.ShowDialog(frm) = DialogResult.OK Then
            For Each i As Integer In lstUser.CheckedIndices
                mStr.Add(ustr(i))
                Createfrm = True
            Next
        End If
        Me.Dispose()
    End Function
End Class
