Option Explicit On

Imports ADODB

Partial Module DataControl

    ''' <summary>
    ''' Reads this user's notes from the database and opens each in its own window. With bAdd False
    ''' the in-memory list starts afresh and every note is shown; with True only notes whose id is
    ''' not in the list yet are shown, so notes sent by other users appear and the others are left
    ''' as they are, open or closed.
    ''' </summary>
    Public Sub dc_ResetDataAll(ByVal bAdd As Boolean)
        Dim dbs As New Connection
        Dim cmd As New Command
        Dim rs As Recordset
        Dim st As ST_FUSEN
        Dim cnt As Int32
        Dim rtf As String

        If Not web_connectionDB(dbs) Then
            Exit Sub
        End If

        If Not bAdd Then
            stFusens = 0
        End If

        Try
            cmd.ActiveConnection = dbs
            cmd.CommandText = "SELECT * FROM fusen where user = ?"
            rs = cmd.Execute(, New Object() {szUser})

            Do While Not rs.EOF
                st = Nothing
                st.init()
                st.id = Convert.ToInt64(rs.Fields("id").Value)

                For cnt = 0 To stFusens - 1
                    If stFusen(cnt).id = st.id Then
                        Exit For
                    End If
                Next

                If cnt = stFusens Then
                    st.user = CType(rs.Fields("user").Value, String)
                    st.color = Convert.ToInt32(rs.Fields("color").Value)
                    st.fcolor = Convert.ToInt32(rs.Fields("fcolor").Value)
                    st.alpha = Convert.ToInt32(rs.Fields("alpha").Value)
                    st.zoomfactor = Convert.ToDouble(rs.Fields("zoomfactor").Value)
                    st.x = Convert.ToInt32(rs.Fields("x").Value)
                    st.y = Convert.ToInt32(rs.Fields("y").Value)
                    st.xres = Convert.ToInt32(rs.Fields("xres").Value)
                    st.yres = Convert.ToInt32(rs.Fields("yres").Value)
                    st.memo = CType(rs.Fields("memo").Value, String)
                    Cmn_DATEtoSTDATE(st.ymd, CType(rs.Fields("ymd").Value, Date))

                    ' dc_saveFusen wrote the RTF with a prefix that tells how it is encoded.
                    rtf = CType(rs.Fields("rtf").Value, String)
                    If Left(rtf, 4) = "#FE#" Then
                        st.rtf = cmn_decodeX(Mid(rtf, 5))
                    ElseIf Left(rtf, 4) = "#FF#" Then
                        st.rtf = cmn_decode(Mid(rtf, 5))
                    Else
                        st.rtf = rtf
                    End If

                    dc_appendMemFusen(st)
                    st.frm = New frmFusen
                    st.frm.Createfrm(st)
                End If

                rs.MoveNext()
            Loop

            dbs.Close()
        Catch ex As Exception

        End Try
    End Sub

End Module
