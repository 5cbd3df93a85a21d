Public Class frmSendRireki
    ''' <summary>
    ''' Lists the date and recipient of each send of the note myid.
    ''' </summary>
    Public Sub Createfrm(frm As Form, myid As Long)
        Dim st() As DataControl.ST_SENDRIREKI = Nothing
        Dim n As Integer = DataControl.dc_readSendRireki(myid, st)

        For i As Integer = 0 To n - 1
            lstRireki.Items.Add(st(i).ymd & "  " & st(i).user)
        Next
        Me.ShowDialog(frm)
        Me.Dispose()
    End Sub
End Class
