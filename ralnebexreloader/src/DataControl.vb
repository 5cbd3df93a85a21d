' Keeps a list of note records in memory and stores notes, send-history rows, users, nicknames and
' a remote close flag in a database through ADODB. Every database function opens its own
' connection from the szODBC_* settings, runs SQL built by string concatenation (text values pass
' through db_escape), then closes the connection. The settings must be loaded first, by
' dt_readDBIni or by assigning szODBC_*; dc_DBReady checks that a connection can be made.
' dc_saveFusen writes one note, reads back the new id after an insert, and merges the note into
' stFusen through dc_appendMemFusen, which hands out seq numbers. dc_getActivateKey checks a local
' key file and sets bActivate.
Option Explicit On

Imports ADODB

Module DataControl

    ''' <summary>
    ''' Key passed to EncryptString and DecryptString for the user and psw lines of db.ini. The
    ''' reader and the writer must both use this same key, or the stored credentials stop decoding.
    ''' </summary>
    Private Const C_BBRPRODUCT_ENCODEPASSWORD As String = "ENCODE_PASSWORD_PLACEHOLDER"
    ''' <summary>
    ''' Used as the start of the connection string, with "user=" appended directly after it. It
    ''' therefore needs its own trailing semicolon.
    ''' </summary>
    Public szODBC_DB As String = ""
    Public szODBC_USER As String = ""
    Public szODBC_PSW As String = ""

    Public myName As String = "Beltezo付箋サーバー"

    ''' <summary>
    ''' One note. color indexes col and colbar, and fcolor indexes colfont. alpha is a percentage,
    ''' and x, y, xres, yres give the placement. memo holds plain text and rtf holds rich text. seq
    ''' identifies the note in stFusen and is separate from the database id. arrSend holds strings.
    ''' </summary>
    Public Structure ST_FUSEN
        Dim id As Long
        Dim user As String
        Dim color As Int32
        Dim fcolor As Int32
        Dim alpha As Int32
        Dim zoomfactor As Double
        Dim x As Int32
        Dim y As Int32
        Dim xres As Int32
        Dim yres As Int32
        Dim memo As String
        Dim rtf As String
        Dim ymd As ST_DATE
        Dim arrSend As ArrayList
        Dim view As Boolean
        Dim deleteflag As Boolean
        Dim seq As Integer
        Dim frm As Object

        ''' <summary>
        ''' Resets a note to its defaults. fcolor 999 lies outside colfont (indexes 0..6), so a
        ''' freshly initialised note reports black from getFontColor.
        ''' </summary>
        Public Sub init()
            id = 0
            user = ""
            color = 1
            fcolor = 999
            alpha = 100
            zoomfactor = 1.0
            x = 0
            y = 0
            xres = 0
            yres = 0
            memo = ""
            rtf = ""
            Cmn_ClearDateStructure(ymd)
            arrSend = New ArrayList
            arrSend.Clear()
            view = False
            deleteflag = False
            seq = 0
        End Sub

        Public Function getColor() As System.Drawing.Color
            ' col has 10 entries. Any index outside 0..9 falls back to entry 1; for example, color
            ' 12 gives col(1).
            If color < 0 Or color > 9 Then
                Return col(1)
            End If
            Return col(color)
        End Function

        Public Function getBarColor() As System.Drawing.Color
            ' Uses the same index and fallback as getColor. Entry i of colbar pairs with entry i
            ' of col.
            If color < 0 Or color > 9 Then
                Return colbar(1)
            End If
            Return colbar(color)
        End Function

        Public Function getFontColor() As System.Drawing.Color
            ' colfont has 7 entries. An index outside 0..6, including the default 999, gives
            ' black.
            If fcolor < 0 Or fcolor > 6 Then
                Return System.Drawing.Color.FromArgb(0, 0, 0)
            End If
            Return colfont(fcolor)
        End Function

        Public Function getAlpha() As Double
            ' Converts the percentage to an opacity fraction: 75 gives 0.75. Any value outside
            ' 0..100 gives 1.0, which is fully opaque.
            If alpha < 0 Or alpha > 100 Then
                Return 1.0
            End If
            Return alpha / 100.0
        End Function

        Public Function getZoomFactor() As Decimal
            ' Accepts factors from 1/64 to 64. Anything outside that range, such as 0.01 or 0,
            ' gives 1.
            If zoomfactor < 0.015625 Or zoomfactor > 64 Then
                Return 1D
            End If
            Return CDec(zoomfactor)
        End Function

        ''' <summary>
        ''' Calls init first so arrSend is a new list that receives the source's strings one by one;
        ''' later changes to either list do not affect the other. frm and ymd are assigned directly.
        ''' The source's arrSend must not be Nothing, because For Each over Nothing raises.
        ''' </summary>
        Public Sub copy(ByVal st As ST_FUSEN)
            Dim sendItem As String
            init()
            id = st.id
            user = st.user
            color = st.color
            fcolor = st.fcolor
            alpha = st.alpha
            zoomfactor = st.zoomfactor
            x = st.x
            y = st.y
            xres = st.xres
            yres = st.yres
            memo = st.memo
            rtf = st.rtf
            ymd = st.ymd
            For Each sendItem In st.arrSend
                arrSend.Add(sendItem)
            Next
            view = st.view
            deleteflag = st.deleteflag
            seq = st.seq
            frm = st.frm
        End Sub
    End Structure

    ''' <summary>
    ''' Background colours, indexed by ST_FUSEN.color.
    ''' </summary>
    Public col() As System.Drawing.Color = {Color.FromArgb(255, 255, 255), Color.FromArgb(255, 255, 161), _
                                          Color.FromArgb(167, 254, 253), Color.FromArgb(198, 248, 198), _
                                          Color.FromArgb(186, 85, 211), Color.FromArgb(255, 207, 255), _
                                          Color.FromArgb(240, 128, 128), Color.FromArgb(152, 152, 152), _
                                          Color.FromArgb(255, 165, 0), Color.FromArgb(192, 192, 0)}
    Public colbar() As System.Drawing.Color = {Color.FromArgb(246, 242, 242), Color.FromArgb(253, 253, 95), _
                                          Color.FromArgb(74, 253, 252), Color.FromArgb(194, 222, 194), _
                                          Color.FromArgb(175, 55, 203), Color.FromArgb(254, 172, 254), _
                                          Color.FromArgb(235, 91, 91), Color.FromArgb(128, 128, 128), _
                                          Color.FromArgb(230, 153, 6), Color.FromArgb(128, 128, 0)}

    ''' <summary>
    ''' Font colours, indexed by ST_FUSEN.fcolor.
    ''' </summary>
    Public colfont() As System.Drawing.Color = {Color.FromArgb(255, 255, 255), Color.FromArgb(255, 255, 0), _
                                          Color.FromArgb(0, 0, 128), Color.FromArgb(0, 128, 0), _
                                          Color.FromArgb(173, 0, 201), Color.FromArgb(255, 0, 255), _
                                          Color.FromArgb(255, 0, 0)}

    ''' <summary>
    ''' Name of the current Windows user. It stamps new notes in dc_saveFusen and is left out of the
    ''' list built by dc_getUsers.
    ''' </summary>
    Public szUser As String = System.Environment.UserName
    Public szMachine As String = System.Environment.MachineName
    Public szNickname As String = ""

    ''' <summary>
    ''' Number of live entries in stFusen. Slots at index stFusens and above are not live, even if
    ''' the array is longer. stFusensSeq is the last seq handed out; it only grows, so appended
    ''' notes get seq values starting at 1.
    ''' </summary>
    Public stFusens As Int32
    Public stFusen() As ST_FUSEN
    Public stFusensSeq As Int32 = 0

    ''' <summary>
    ''' Example: DB "DSN=notes;", user "u" and password "p" give "DSN=notes;user=u;password=p;".
    ''' </summary>
    Private Function web_GetConnectionDBString() As String
        web_GetConnectionDBString = szODBC_DB & "user=" & szODBC_USER & ";password=" & szODBC_PSW & ";"
    End Function

    ''' <summary>
    ''' Returns True when Open succeeds. If Open raises, the handler sets False and Resume Next
    ''' reaches Exit Function. The client-side cursor makes Recordset.RecordCount accurate, which
    ''' dc_isClose relies on.
    ''' </summary>
    Private Function web_connectionDB(ByRef dbs As Connection) As Boolean
        On Error GoTo EXCEPTION
        web_connectionDB = True
        dbs.ConnectionString = web_GetConnectionDBString()
        dbs.CursorLocation = CursorLocationEnum.adUseClient
        Call dbs.Open()
        Exit Function

EXCEPTION:
        web_connectionDB = False
        Resume Next
    End Function

    ''' <summary>
    ''' Returns a single-quoted SQL literal in the form 'yyyy/MM/dd HH:mm:ss'. A value that
    ''' Cmn_isDate rejects becomes an all-zero literal.
    ''' </summary>
    Public Function db_formatDate(ByVal st As ST_DATE) As String
        If Cmn_isDate(st) Then
            db_formatDate = "'" _
                            & Format(st.year, "0000") _
                            & "/" _
                            & Format(st.month, "00") _
                            & "/" _
                            & Format(st.day, "00") _
                            & " " _
                            & Format(st.hour, "00") _
                            & ":" _
                            & Format(st.minute, "00") _
                            & ":" _
                            & Format(st.second, "00") _
                            & "'"
        Else
            db_formatDate = "'0000/00/00 00:00:00'"
        End If
        Return db_formatDate
    End Function
    ''' <summary>
    ''' Date-only form of db_formatDate, used for the ymd column when notes are saved.
    ''' </summary>
    Public Function db_formatDateOnly(ByVal st As ST_DATE) As String
        If Cmn_isDate(st) Then
            db_formatDateOnly = "'" _
                            & Format(st.year, "0000") _
                            & "/" _
                            & Format(st.month, "00") _
                            & "/" _
                            & Format(st.day, "00") _
                            & "'"
        Else
            db_formatDateOnly = "'0000/00/00'"
        End If
        Return db_formatDateOnly
    End Function

    ''' <summary>
    ''' Doubles backslashes and single quotes so the text can sit inside '...' in the SQL: O'Neil
    ''' becomes O''Neil and a\b becomes a\\b. Nothing becomes an empty string.
    ''' </summary>
    Private Function db_escape(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Return value.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Merges a note into stFusen, matching on seq. A match with deleteflag set removes that entry;
    ''' a match without it overwrites the entry. With no match, a delete does nothing and any other
    ''' note is appended with the next seq. Because st is ByRef, an appended note's new seq is
    ''' written back to the caller.
    ''' </summary>
    Public Sub dc_appendMemFusen(ByRef st As ST_FUSEN)
        Dim cnt As Int32 = 0

        For cnt = 0 To stFusens - 1
            If stFusen(cnt).seq = st.seq Then
                If st.deleteflag Then
                    ' Shifts the later entries down one place. Example: with stFusens = 3,
                    ' deleting index 1 copies entry 2 into slot 1 and leaves 2 live entries. The
                    ' stale last slot sits beyond the count.
                    For x As Int32 = cnt To stFusens - 2
                        stFusen(x).copy(stFusen(x + 1))
                    Next
                    stFusens = stFusens - 1
                    Return
                Else
                    stFusen(cnt).copy(st)
                    Return
                End If
            End If
        Next

        If st.deleteflag Then
            Return
        End If

        ' Grows the array, keeping existing entries, so that slot stFusens exists for the new
        ' note.
        ReDim Preserve stFusen(stFusens + 1)
        stFusen(stFusens).copy(st)
        stFusensSeq = stFusensSeq + 1
        stFusen(stFusens).seq = stFusensSeq

        ' Copies the stored entry back so the caller's struct carries the newly assigned seq.
        st.copy(stFusen(stFusens))

        stFusens = stFusens + 1
    End Sub

    ''' <summary>
    ''' Deletes the database row with st.id. It returns False when the delete ran, and True when
    ''' connecting failed or a statement raised. stFusen is not touched; removing the note in memory
    ''' is done by dc_appendMemFusen with deleteflag set.
    ''' </summary>
    Public Function dc_deleteFusen(ByRef st As ST_FUSEN) As Boolean
        Dim dbs As Connection
        Dim rs As Recordset
        Dim sql As String = ""

        dc_deleteFusen = False

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return True
        End If

        On Error GoTo EXCEPTION

        sql = "DELETE from fusen "
        sql = sql & " where id = " & st.id.ToString & ";"

        ' Option 1 is adCmdText, so the string runs as plain SQL.
        rs = dbs.Execute(sql, , 1)

        rs = Nothing

        dbs.Close()
        dbs = Nothing

        Exit Function


EXCEPTION:
        dc_deleteFusen = True
        Resume Next

    End Function

    ''' <summary>
    ''' semaphore holds the id of the dc_saveFusen call in progress, or 0 when no save is running.
    ''' It is an ordinary field with no lock.
    ''' </summary>
    Private semaphore As Int32 = 0
    Private semaphoreid As Int32 = 0

    ''' <summary>
    ''' Hands out ids from 1 to 999998 and wraps back to 1. It never returns 0, the value that means
    ''' free.
    ''' </summary>
    Private Function getSemaphoreID() As Int32
        semaphoreid = semaphoreid + 1
        If semaphoreid >= 999999 Then
            semaphoreid = 1
        End If
        Return semaphoreid
    End Function
    Private Function setSemaphoreFlag(ByVal id As Int32) As Boolean
        If semaphore = 0 Then
            semaphore = id
            Return True
        End If
        Return False
    End Function
    Private Function getSemaphoreFlag() As Int32
        Return semaphore
    End Function
    Private Sub releaseSemaphore()
        semaphore = 0
    End Sub

    ''' <summary>
    ''' Claims the flag only when it is free. It then re-reads the flag to confirm the stored id is
    ''' this caller's.
    ''' </summary>
    Private Function setSemaphore(ByVal id As Int32) As Boolean
        If setSemaphoreFlag(id) Then
            If getSemaphoreFlag() = id Then
                Return True
            End If
            Return False
        End If
        Return False
    End Function


    ''' <summary>
    ''' Saves one note. With bOther False, the rtf is encoded with cmn_encodeX, an insert is stamped
    ''' with szUser, and the note is merged into stFusen with its seq copied back to st. With bOther
    ''' True, cmn_encode is used, the user is kept, and memory is untouched. Returns False when
    ''' another save is running, the connection fails, or a statement raises.
    ''' </summary>
    Public Function dc_saveFusen(ByRef st As ST_FUSEN, ByVal bOther As Boolean) As Boolean
        Dim dbs As Connection
        Dim rs As Recordset
        Dim memo As String = ""
        Dim sql As String = ""
        Dim rtf As String = ""
        Dim xst As ST_FUSEN
        Dim semaid As Int32

        dc_saveFusen = True

        semaid = getSemaphoreID()

        ' A call made while another save is still in progress returns False without touching the
        ' database.
        If Not setSemaphore(semaid) Then
            Return False
        End If

        ' Works on a copy, so st changes only after the database steps succeed.
        xst = Nothing
        xst.init()
        xst.copy(st)

        On Error GoTo EXCEPTION

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            ' Releases the flag before the early return; otherwise every later save would be
            ' refused.
            releaseSemaphore()
            Return False
        End If

        memo = xst.memo

        If Not bOther Then
            ' The four-character prefix records which encoder produced the stored rtf text.
            rtf = "#FE#" & cmn_encodeX(xst.rtf)
        Else
            rtf = "#FF#" & cmn_encode(xst.rtf)
        End If

        ' An id above 0 means the row already exists, so it is updated; otherwise a new row is
        ' inserted. The "0.0#####" format writes zoom 1 as "1.0" and 1.25 as "1.25".
        If xst.id > 0 Then
            sql = "update fusen set " _
                & " user='" & db_escape(xst.user) & "', " _
                & "color=" & xst.color.ToString() & ", " _
                & " fcolor=" & xst.fcolor.ToString() & ", " _
                & " alpha=" & xst.alpha.ToString() & ", " _
                & " zoomfactor=" & xst.zoomfactor.ToString("0.0#####") & ", " _
                & " x=" & xst.x.ToString() & ", " _
                & " y=" & xst.y.ToString() & ", " _
                & " xres=" & xst.xres.ToString() & ", " _
                & " yres=" & xst.yres.ToString() & ", " _
                & " ymd=" & db_formatDateOnly(xst.ymd) & ", " _
                & " memo='" & db_escape(memo) & "', " _
                & "rtf='" & db_escape(rtf) & "'" _
                & " where id = " & xst.id.ToString() & ";"
        Else
            ' New notes take the current date as their ymd.
            Call Cmn_GetDate(xst.ymd)

            If Not bOther Then
                xst.user = szUser
            End If

            sql = "INSERT INTO fusen " _
                & "(user,color,fcolor,alpha,zoomfactor,x,y,xres,yres,memo,rtf,ymd) " _
                & "VALUES " _
                & "('" _
                & db_escape(xst.user) & "'," _
                & xst.color.ToString() & "," _
                & xst.fcolor.ToString() & "," _
                & xst.alpha.ToString() & "," _
                & xst.zoomfactor.ToString("0.0#####") & "," _
                & xst.x.ToString() & "," _
                & xst.y.ToString() & "," _
                & xst.xres.ToString() & "," _
                & xst.yres.ToString() & "," _
                & "'" & db_escape(memo) & "','" _
                & db_escape(rtf) & "'," _
                & db_formatDateOnly(xst.ymd) & ");"
        End If

        rs = dbs.Execute(sql, , 1)

        ' LAST_INSERT_ID is tracked per connection, so it must be read on the same connection that
        ' did the insert. The id is then copied into st for the caller.
        If xst.id <= 0 And dc_saveFusen Then
            xst.id = CType(dbs.Execute("select LAST_INSERT_ID();", , 1).Fields(0).Value, Long)
            st.copy(xst)
        End If

        ' Only the user's own notes (bOther False) enter stFusen. dc_appendMemFusen sets xst.seq
        ' by reference, and that value is passed on to st.
        If dc_saveFusen Then
            If Not bOther Then
                Call dc_appendMemFusen(xst)
                st.seq = xst.seq
            End If
        End If

        rs = Nothing

        dbs.Close()
        dbs = Nothing
        releaseSemaphore()
        Exit Function

' Resume Next carries on through the remaining lines, so cleanup and releaseSemaphore still run.
' Because the return value is now False, the id fetch and the memory merge above are skipped.
EXCEPTION:
        dc_saveFusen = False
        Resume Next

    End Function
    ''' <summary>
    ''' Fills st with the sendlist rows for myid and returns how many were stored, or -1 when no
    ''' connection can be made. rc is cleared before each row's fields are read, and the error
    ''' handler sets it. A row with a field that fails to convert is therefore not counted, and its
    ''' slot is overwritten by the next row.
    ''' </summary>
    Public Function dc_readSendRireki(ByVal myid As Long, ByRef st() As ST_SENDRIREKI) As Int32
        Dim dbs As Connection
        Dim rs As Recordset
        Dim cnt As Int32 = 0
        Dim sql As String = ""
        Dim rc As Boolean = False

        On Error GoTo EXCEPTION

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return -1
        End If

        sql = "SELECT * FROM sendlist where myid = '" & myid.ToString() & "'"

        rs = dbs.Execute(sql, , 1)


        cnt = 0
        Do While rs IsNot Nothing AndAlso Not rs.EOF

            ReDim Preserve st(cnt + 1)

            st(cnt).init()

            rc = False

            st(cnt).myid = myid
            st(cnt).fid = Convert.ToInt32(rs.Fields("fid").Value)
            st(cnt).user = CType(rs.Fields("user").Value, String)
            st(cnt).ymd = CType(rs.Fields("ymd").Value, String)

            If Not rc Then
                cnt = cnt + 1
            End If

            rs.MoveNext()

        Loop

        rs = Nothing

        dbs.Close()
        dbs = Nothing

        Return cnt

EXCEPTION:
        rc = True
        Resume Next

    End Function

    ''' <summary>
    ''' One sendlist row. ymd is kept as the text read from or written to the column.
    ''' </summary>
    Public Structure ST_SENDRIREKI
        Dim myid As Long
        Dim fid As Long
        Dim user As String
        Dim ymd As String
        Public Sub init()
            myid = 0
            fid = 0
            user = ""
            ymd = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Inserts the first recs entries of st, one statement each; st must hold at least that many.
    ''' With recs of 0 or less it returns True without connecting. Otherwise it returns False when
    ''' every insert ran, and True when connecting failed or any insert raised. After a failed
    ''' insert, the remaining rows are still attempted.
    ''' </summary>
    Public Function dc_saveSendRireki(ByVal st() As ST_SENDRIREKI, ByVal recs As Int32) As Boolean
        Dim dbs As Connection
        Dim rs As Recordset
        Dim cnt As Int32 = 0
        Dim sql As String = ""

        If recs <= 0 Then
            Return True
        End If

        dc_saveSendRireki = False

        On Error GoTo EXCEPTION

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return True
        End If

        For cnt = 0 To recs - 1
            sql = "INSERT INTO sendlist " _
                & "(myid,fid,user,ymd) " _
                & "VALUES " _
                & "(" _
                & st(cnt).myid.ToString() & "," _
                & st(cnt).fid.ToString() & ",'" _
                & db_escape(st(cnt).user) & "','" _
                & db_escape(st(cnt).ymd) & "');"

            rs = dbs.Execute(sql, , 1)

        Next

        rs = Nothing

        dbs.Close()
        dbs = Nothing

        Return dc_saveSendRireki

EXCEPTION:
        dc_saveSendRireki = True
        Resume Next

    End Function

    Public Structure ST_ACTIVATE
        Dim myid As Long
        Dim fid As Long
        Dim user As String
        Dim ymd As String
        Public Sub init()
            myid = 0
            fid = 0
            user = ""
            ymd = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Deletes every sendlist row for myid. It returns False on success, and True when connecting
    ''' failed or the delete raised.
    ''' </summary>
    Public Function dc_deleteSendRireki(ByVal myid As Long) As Boolean
        Dim dbs As Connection
        Dim rs As Recordset
        Dim sql As String = ""

        dc_deleteSendRireki = False

        On Error GoTo EXCEPTION

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return True
        End If

        sql = "DELETE from sendlist "
        sql = sql & " where myid = " & myid.ToString & ";"

        rs = dbs.Execute(sql, , 1)

        rs = Nothing

        dbs.Close()
        dbs = Nothing

        Return dc_deleteSendRireki

EXCEPTION:
        dc_deleteSendRireki = True
        Resume Next

    End Function

    ''' <summary>
    ''' Returns True only when the first remoteflag row has closeflag equal to 1. Examples:
    ''' closeflag 0 or 2, no rows, or no connection each give False. A raised error leaves cnt at 0
    ''' and resumes at the next statement, so execution ends at the cnt test.
    ''' </summary>
    Public Function dc_isClose() As Boolean
        Dim dbs As Connection
        Dim rs As Recordset
        Dim sql As String = ""

        dc_isClose = False

        On Error GoTo EXCEPTION

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return False
        End If

        sql = "SELECT * FROM remoteflag ;"

        rs = dbs.Execute(sql, , 1)

        Dim cnt As Int32 = 0

        If rs.RecordCount > 0 Then
            cnt = Convert.ToInt32(rs.Fields("closeflag").Value)
        Else
            cnt = 0
        End If

        rs = Nothing

        dbs.Close()
        dbs = Nothing

        If cnt = 1 Then
            Return True
        End If

        Return False

EXCEPTION:
        dc_isClose = True
        cnt = 0
        Resume Next

    End Function

    ''' <summary>
    ''' Rebuilds user as "name,nickname" strings, or "name," when there is no nickname, and returns
    ''' the count. Rows for szUser, blank names and names already listed are skipped. When the
    ''' connection fails it returns 0 and leaves the list as it was.
    ''' </summary>
    Public Function dc_getUsers(ByRef user As ArrayList) As Int32
        Dim dbs As Connection
        Dim rs As Recordset
        Dim sql As String = ""
        Dim stuser As String
        Dim stnick As String
        Dim stname As String
        Dim ck As Boolean = False
        Dim rf As Boolean = False

        On Error GoTo EXCEPTION

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return 0
        End If

        user.Clear()

        sql = "SELECT * FROM user"
        rs = dbs.Execute(sql, , 1)

        Do While rs IsNot Nothing AndAlso Not rs.EOF
            rf = False
            ' If this field raises, the handler sets rf, and the row is skipped by the check
            ' below.
            stuser = CType(rs.Fields("user").Value, String)

            If Not rf Then

                ' user = szUser,か？
                If (szUser <> stuser) And stuser.Length > 0 Then

                    ck = False
                    For Each stname In user
                        ' Matching on the name plus a comma means "bob" is not mistaken for an
                        ' existing "bobby," entry.
                        If stname.StartsWith(stuser & ",") Then
                            ck = True
                            Exit For
                        End If
                    Next

                    If Not ck Then

                        stuser = stuser & ","

                        ' A NULL nickname raises here; rf then blocks the append of a nickname,
                        ' and the user is still added as "name,".
                        stnick = CType(rs.Fields("nickname").Value, String)
                        If Not rf And Not IsNothing(stnick) Then
                            If stnick.Length > 0 Then
                                stuser = stuser & stnick
                            End If
                        End If
                        user.Add(stuser)
                    End If
                End If

            End If

            rs.MoveNext()

        Loop

        rs = Nothing

        dbs.Close()
        dbs = Nothing

        Return user.Count

EXCEPTION:
        rf = True
        Resume Next

    End Function

    Public Function dc_saveUser(ByVal szuser As String) As Boolean
        Dim dbs As Connection
        Dim rs As Recordset
        Dim sql As String = ""

        dc_saveUser = False

        On Error GoTo EXCEPTION

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return True
        End If

        sql = "INSERT INTO user " _
            & "(user) " _
            & "VALUES " _
            & "('" _
            & db_escape(szuser) & "');"

        rs = dbs.Execute(sql, , 1)

        rs = Nothing

        dbs.Close()
        dbs = Nothing

        Return dc_saveUser

EXCEPTION:
        dc_saveUser = True
        Resume Next

    End Function

    ''' <summary>
    ''' Returns the nickname of the first row matching user. It returns an empty string when no row
    ''' matches, the connection fails, or the nickname cannot be converted (for example, when it is
    ''' NULL).
    ''' </summary>
    Public Function dc_getUserNickname(ByRef user As String) As String
        Dim dbs As Connection
        Dim rs As Recordset
        Dim sql As String = ""
        Dim stnick As String
        Dim rc As Boolean = False

        dc_getUserNickname = ""

        On Error GoTo EXCEPTION

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return ""
        End If

        sql = "SELECT * FROM user where user='" & db_escape(user) & "'"

        rs = dbs.Execute(sql, , 1)

        dc_getUserNickname = ""
        ' Only the first row is read; both branches leave the loop.
        Do While Not rs.EOF
            rc = False

            stnick = CType(rs.Fields("nickname").Value, String)
            If Not rc Then
                dc_getUserNickname = stnick
                Exit Do
            Else
                Exit Do
            End If

        Loop

        rs = Nothing

        dbs.Close()
        dbs = Nothing

        Exit Function

EXCEPTION:
        rc = True
        Resume Next

    End Function

    ''' <summary>
    ''' Sets the nickname for szuser. It returns False on success, and True when connecting failed
    ''' or the update raised.
    ''' </summary>
    Public Function dc_saveUserNickname(ByVal szuser As String, ByVal sznickname As String) As Boolean
        Dim dbs As Connection
        Dim rs As Recordset
        Dim sql As String = ""

        dc_saveUserNickname = False

        On Error GoTo EXCEPTION

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return True
        End If

        sql = "update user set " _
            & " nickname='" & db_escape(sznickname) & "' " _
            & " where user = '" & db_escape(szuser) & "';"

        rs = dbs.Execute(sql, , 1)

        rs = Nothing

        dbs.Close()
        dbs = Nothing

        Return dc_saveUserNickname

EXCEPTION:
        dc_saveUserNickname = True
        Resume Next

    End Function


    Public bActivate As Boolean = False
    ''' <summary>
    ''' Checks the key file and returns 0 on success, setting bActivate. Other results: 1 no file, 2
    ''' user ID code rejected, 3 machine name mismatch, 4 bad date, 5 key older than 7 days, 6
    ''' rewrite failed, 7 first binding attempted from a network location. Field 4 equal to "FF"
    ''' marks an unbound key. An unbound key is checked for a local drive and its date, then
    ''' rewritten with field 4 set to this machine's name.
    ''' </summary>
    Public Function dc_getActivateKey() As Int32
        Dim szFileName As String
        szFileName = My.Application.Info.DirectoryPath & "\ralnebex.key"
        Dim streamR As Object
        Dim streamW As Object
        Dim txt As String
        Dim txt2 As String
        Dim cmd() As String
        Dim lngPastDays As Int32
        Dim nmd As ST_DATE
        Dim omd As ST_DATE
        Dim di As System.IO.DriveInfo

        bActivate = False
        Try
            streamR = New System.IO.StreamReader(szFileName, System.Text.Encoding.GetEncoding(932))
            txt = streamR.ReadToEnd()
            streamR.Close()
        Catch ex As Exception
            Return 1 'キーがない場合
        End Try

        ' Three decryption passes, each taking the previous pass's output, mirror the three
        ' EncryptString passes used when the file is rewritten.
        txt2 = DecryptString(txt, "")

        txt = txt2

        txt2 = DecryptString(txt, "")
        txt = txt2

        txt2 = DecryptString(txt, "")
        txt = txt2

        ' Six empty slots keep the cmd(0) to cmd(4) accesses below in range even for a short key.
        cmd = {"", "", "", "", "", ""}

        Cmn_GetStringCSV_STRING(txt, ",", cmd, 5)
        If cmd(4) = "FF" Then

            txt = System.AppDomain.CurrentDomain.BaseDirectory
            ' A base directory starting with a backslash is a UNC path, which is treated as a
            ' network location.
            If Left(txt, 1) = "\" Then
                'ネットワークドライブ
                Return 7
            End If
            Try
                di = New System.IO.DriveInfo(Left(txt, 1))

                If di.DriveType = System.IO.DriveType.Network Then
                    Return 7
                End If

            Catch ex As Exception
                Return 7
            End Try

            If Not Cmn_GetYMDFromString(cmd(3), omd) Then
                Return 4 '日付が不正です
            End If

            Call Cmn_GetDate(nmd)
            lngPastDays = Cmn_GetPastDays(omd, nmd)


            ' Example: 8 days since the key date gives 5; 7 days is still accepted.
            If lngPastDays > 7 Then
                Return 5 ' キーの期限が過ぎています
            End If

            cmd(4) = System.Environment.MachineName
            ' Writes the fields back in the same comma-separated layout, with a trailing comma, so
            ' the next read splits them the same way.
            txt = cmd(0) & "," & cmd(1) & "," & cmd(2) & "," & cmd(3) & "," & cmd(4) & ","
            txt2 = EncryptString(txt, "KEY_PLACEHOLDER_1")
            txt = txt2
            txt2 = EncryptString(txt, "KEY_PLACEHOLDER_2")
            txt = txt2
            txt2 = EncryptString(txt, "KEY_PLACEHOLDER_3")
            txt = txt2

            Try
                streamW = New System.IO.StreamWriter(szFileName, False, System.Text.Encoding.GetEncoding(932))
                streamW.Write(txt)
                streamW.Close()
            Catch ex As Exception
                Return 6
            End Try

        End If

        ' For bound keys, and right after binding, the machine name must equal field 4. Running
        ' from a UNC path or a network drive skips this check, and so does a DriveInfo failure
        ' because the Catch is empty.
        txt = System.AppDomain.CurrentDomain.BaseDirectory
        If Left(txt, 1) = "\" Then
            'ネットワークドライブ
            GoTo go_resume
        End If
        Try
            di = New System.IO.DriveInfo(Left(txt, 1))

            If di.DriveType = System.IO.DriveType.Network Then
                GoTo go_resume
            End If
            If System.Environment.MachineName <> cmd(4) Then
                Return 3
            End If

        Catch ex As Exception

        End Try
go_resume:

        ' The user ID code in field 1 decides the final result.
        If CheckUserIDCode(cmd(1)) = True Then

            bActivate = True
            Return 0
        End If
        Return 2  ' UserIDCodeが違います
    End Function

    ''' <summary>
    ''' Reads db.ini line by line, matching the db=, user= and psw= prefixes in any letter case; for
    ''' example, "Db=DSN=notes;" sets szODBC_DB to "DSN=notes;". The user and psw values are
    ''' decrypted with C_BBRPRODUCT_ENCODEPASSWORD. A missing or unreadable file leaves the current
    ''' settings unchanged.
    ''' </summary>
    Public Sub dt_readDBIni()
        Dim szFileName As String = My.Application.Info.DirectoryPath & "\db.ini"
        Dim streamR As Object
        Dim txt As String

        Try
            ' Code page 932 (Shift-JIS) matches the encoding dt_writeDBIni uses.
            streamR = New System.IO.StreamReader(szFileName, System.Text.Encoding.GetEncoding(932))
            While streamR.Peek() >= 0

                txt = streamR.ReadLine()

                'DB=
                If (StrConv(Left(txt, 3), vbLowerCase) = "db=") Then
                    szODBC_DB = Mid(txt, 4)
                End If

                'USER=
                If (StrConv(Left(txt, 5), vbLowerCase) = "user=") Then
                    szODBC_USER = DecryptString(Mid(txt, 6), C_BBRPRODUCT_ENCODEPASSWORD)

                End If

                'psw=
                If (StrConv(Left(txt, 4), vbLowerCase) = "psw=") Then
                    szODBC_PSW = DecryptString(Mid(txt, 5), C_BBRPRODUCT_ENCODEPASSWORD)
                End If


            End While
            streamR.Close()

        Catch ex As Exception

        End Try

        Exit Sub
    End Sub


    ''' <summary>
    ''' Overwrites db.ini with the three settings in the layout dt_readDBIni expects, encrypting
    ''' user and psw. Write failures are ignored.
    ''' </summary>
    Public Sub dt_writeDBIni()
        Dim szFileName As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\db.ini"
        Dim streamW As Object

        Try
            streamW = New System.IO.StreamWriter(szFileName, False, System.Text.Encoding.GetEncoding(932))

            streamW.WriteLine("db=" & szODBC_DB)
            streamW.WriteLine("user=" & EncryptString(szODBC_USER, C_BBRPRODUCT_ENCODEPASSWORD))
            streamW.WriteLine("psw=" & EncryptString(szODBC_PSW, C_BBRPRODUCT_ENCODEPASSWORD))

            streamW.Close()
        Catch ex As Exception

        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns 0 when a connection opens and closes, -1 when no DB string is set, -2 when
    ''' connecting fails, and -3 when an error is raised.
    ''' </summary>
    Public Function dc_DBReady() As Int32
        Dim dbs As Connection
        dc_DBReady = 0
        If szODBC_DB.Length = 0 Then
            Return -1
        End If
        On Error GoTo Exception

        dbs = New Connection

        If Not web_connectionDB(dbs) Then
            Return -2
        End If
        dbs.Close()
        dbs = Nothing
        Return dc_DBReady

Exception:

        dc_DBReady = -3
        Resume Next

    End Function

End Module
