''' <summary>
''' Shows one sticky note as a borderless form and keeps its record in myFusen in step with the
''' window's text, zoom, position, size, colours and opacity. Createfrm stores the record and shows
''' the form, and Load then draws the record onto the controls. Edits and menu changes restart a
''' tick counter, and Timer1 saves once the counter runs out; closing the form also saves unless the
''' note was just deleted. WndProc makes the edges and top band of the client area act as resize
''' borders and a drag bar. Menus can duplicate the note, delete it, recolour it or send copies to
''' other users.
''' </summary>
Public Class frmFusen
#Region "変数"
    ''' <summary>
    ''' Set only in Shown, so changes made while Load fills the controls do not schedule an
    ''' autosave.
    ''' </summary>
    Private fInit As Boolean = False
    Dim myFusen As DataControl.ST_FUSEN
    ''' <summary>
    ''' Marker text that save adds to or strips from the note, depending on DataControl.bActivate.
    ''' </summary>
    Dim cw As String = "(c)Beltezo 付箋サーバー版"
#End Region

#Region "Win32.dll"
    ''' <summary>
    ''' Standard Win32 non-client hit-test message and its result codes, used by WndProc to fake
    ''' borders and a caption.
    ''' </summary>
    Const WM_NCHITTEST As Integer = &H84

    Const HTERROR As Integer = (-2)
    Const HTTRANSPARENT As Integer = (-1)
    Const HTNOWHERE As Integer = 0
    Const HTCLIENT As Integer = 1
    Const HTCAPTION As Integer = 2
    Const HTSYSMENU As Integer = 3
    Const HTGROWBOX As Integer = 4
    Const HTSIZE As Integer = HTGROWBOX
    Const HTMENU As Integer = 5
    Const HTHSCROLL As Integer = 6
    Const HTVSCROLL As Integer = 7
    Const HTMINBUTTON As Integer = 8
    Const HTMAXBUTTON As Integer = 9
    Const HTLEFT As Integer = 10
    Const HTRIGHT As Integer = 11
    Const HTTOP As Integer = 12
    Const HTTOPLEFT As Integer = 13
    Const HTTOPRIGHT As Integer = 14
    Const HTBOTTOM As Integer = 15
    Const HTBOTTOMLEFT As Integer = 16
    Const HTBOTTOMRIGHT As Integer = 17
    Const HTBORDER As Integer = 18
    Const HTREDUCE As Integer = HTMINBUTTON
    Const HTZOOM As Integer = HTMAXBUTTON
    Const HTSIZEFIRST As Integer = HTLEFT
    Const HTSIZELAST As Integer = HTBOTTOMRIGHT

#End Region

#Region "functions"
    ''' <summary>
    ''' Cleared by deleteProc so that FormClosing does not write back a note the user chose to
    ''' delete.
    ''' </summary>
    Private bSave As Boolean = True
    ''' <summary>
    ''' Autosave countdown: 0 right after a change, counts up each tick, and 999 means idle.
    ''' </summary>
    Private nAutoSaveSec As Integer = 999

    ''' <summary>
    ''' Copies the window state into myFusen and persists it with up to three save attempts. The
    ''' record is updated even when persisting is skipped.
    ''' </summary>
    Private Sub save()
        Dim i As Integer
        Dim stemp As String

        ' When not activated, the marker is appended once; when activated, any marker is removed
        ' before the RTF is captured.
        If DataControl.bActivate = False Then
            If RichTextBox1.Text.IndexOf(cw) < 0 Then
                RichTextBox1.Text = RichTextBox1.Text & vbCrLf & vbCrLf & cw
            End If
        Else
            If RichTextBox1.Text.IndexOf(cw) >= 0 Then
                stemp = RichTextBox1.Text
                RichTextBox1.Text = stemp.Replace(cw, "")
            End If
        End If
        myFusen.rtf = RichTextBox1.Rtf
        myFusen.zoomfactor = RichTextBox1.ZoomFactor
        myFusen.x = Me.Location.X
        myFusen.y = Me.Location.Y
        myFusen.xres = Me.Size.Width
        myFusen.yres = Me.Size.Height

        ' Empty notes and RTF over 1048576 characters are not sent to dc_saveFusen.
        If RichTextBox1.Text.Length = 0 Then Exit Sub
        If RichTextBox1.Rtf.Length > (1024 * 1024) Then Exit Sub

        i = 0
        Do While True
            ' i counts failures, and the loop gives up after the third failed call, pausing
            ' between failures.
            If DataControl.dc_saveFusen(myFusen, False) = False Then
                common.Sleep(500)
                i = i + 1
                If i > 2 Then
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Applies the stored size and position, with at least 50 wide by 30 high and no negative
    ''' coordinates. Example: a stored x of -20 becomes 0.
    ''' </summary>
    Private Sub setScreenPos()
        Dim top As Integer
        Dim left As Integer
        Dim p As Point
        Dim s As Size

        top = Screen.PrimaryScreen.Bounds.Height
        left = Screen.PrimaryScreen.Bounds.Width

        If myFusen.yres < 30 Then myFusen.yres = 30
        If myFusen.xres < 50 Then myFusen.xres = 50
        s.Height = myFusen.yres
        s.Width = myFusen.xres

        '画面領域のチェック
        Me.Size = s

        If myFusen.x < 0 Then
            myFusen.x = 0
        End If
        If (myFusen.x + s.Width) > left Then
        End If

        If myFusen.y < 0 Then
            myFusen.y = 0
        End If
        If (myFusen.y + s.Height) > top Then
        End If
        p.X = myFusen.x
        p.Y = myFusen.y
        Me.Location = p

    End Sub

    ''' <summary>
    ''' Pass False to keep the colours embedded in existing RTF text. Load passes False, and the
    ''' font-colour menu passes True.
    ''' </summary>
    Private Sub setScreenCols(ByVal bApplyFontColor As Boolean)
        'バー色

        lbltitle.BackColor = myFusen.getBarColor

        Me.BackColor = myFusen.getColor
        RichTextBox1.BackColor = myFusen.getColor

        ' When bApplyFontColor is False and the note has RTF, the stored font colour is not applied
        ' and the colours inside the RTF stay.
        If myFusen.rtf.Length > 0 And bApplyFontColor = False Then
        Else
            'フォント色
            RichTextBox1.ForeColor = myFusen.getFontColor
        End If

        Label2.BackColor = myFusen.getBarColor
        Label3.BackColor = myFusen.getBarColor
    End Sub

    ''' <summary>
    ''' An opacity outside 0.2 to 1 resets alpha to 100 before it is read again.
    ''' </summary>
    Private Sub setScreenAlpha()
        If myFusen.getAlpha < 0.2 Or myFusen.getAlpha > 1 Then
            myFusen.alpha = 100
        End If
        Me.Opacity = myFusen.getAlpha
    End Sub
#End Region

#Region "event"

    Private Sub frmFusen_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        fInit = True
    End Sub

    ''' <summary>
    ''' Load runs on the first Show in Createfrm, so myFusen must already be set here.
    ''' </summary>
    Private Sub frmFusen_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '初期化処理
        Me.ShowInTaskbar = False

        'データセット

        RichTextBox1.Rtf = myFusen.rtf
        lbltitle.Text = myFusen.memo

        RichTextBox1.ZoomFactor = Convert.ToSingle(myFusen.getZoomFactor)

        ' Colours and opacity are applied before position; setScreenPos also enforces the minimum
        ' size.
        setScreenCols(False)
        setScreenAlpha()
        setScreenPos()

        RichTextBox1.DetectUrls = True
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' The record must be assigned before Show, because Show raises Load, which reads it. The
    ''' record is then marked visible and stored in memory.
    ''' </summary>
    Public Sub Createfrm(ByVal fs As Object)
        myFusen = fs

        Me.Show()
        myFusen.view = True
        DataControl.dc_appendMemFusen(myFusen)

    End Sub

    'フォーム上のマウスカーソルのイジェクト ----------------------------------------
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim mp As Point

        Select Case m.Msg
            ' LParam holds the screen point: x in the low 16 bits, y in the high 16 bits, each signed.
            Case WM_NCHITTEST
                'マウスのあるクライアント座標を求める
                mp = PointToClient( _
                    New Point(CInt((m.LParam.ToInt64 << 48) >> 48), _
                              CInt((m.LParam.ToInt64 << 32) >> 48)))

                ' Points outside the client rectangle fall through to the default handler.
                If (mp.X <= ClientRectangle.Right) AndAlso _
                   (mp.X >= ClientRectangle.Left) AndAlso _
                   (mp.Y >= ClientRectangle.Top) AndAlso _
                   (mp.Y <= ClientRectangle.Bottom) Then

                    ' Bands are 10 px at left, top and bottom and 25 px at the right, with a 25 px
                    ' bottom-right corner. Example: in a 200x150 client, the point (190,140) gives
                    ' HTBOTTOMRIGHT, and (100,30) falls in the 10 to 45 px band, which is
                    ' HTCAPTION, so dragging there moves the window.
                    If mp.X < (ClientRectangle.Left + 10) Then '移
                        If mp.Y < (ClientRectangle.Top + 10) Then
                            m.Result = CType(HTTOPLEFT, IntPtr)
                        ElseIf mp.Y > (ClientRectangle.Bottom - 10) Then
                            m.Result = CType(HTBOTTOMLEFT, IntPtr)
                        Else
                            m.Result = CType(HTLEFT, IntPtr)
                        End If
                    ElseIf mp.X > (ClientRectangle.Right - 25) Then '移
                        If mp.Y < (ClientRectangle.Top + 10) Then
                            m.Result = CType(HTTOPRIGHT, IntPtr)
                        ElseIf mp.Y > (ClientRectangle.Bottom - 25) Then
                            m.Result = CType(HTBOTTOMRIGHT, IntPtr)
                        Else
                            m.Result = CType(HTRIGHT, IntPtr)
                        End If
                    Else    'なし
                        If mp.Y < (ClientRectangle.Top + 10) Then
                            m.Result = CType(HTTOP, IntPtr)
                        ElseIf mp.Y < (ClientRectangle.Top + 45) Then
                            m.Result = CType(HTCAPTION, IntPtr)
                        ElseIf mp.Y > (ClientRectangle.Bottom - 10) Then
                            m.Result = CType(HTBOTTOM, IntPtr)    '外枠設定なし(--)
                        Else
                            ' The inner area keeps normal client behaviour, so the RichTextBox
                            ' still gets the mouse.
                            MyBase.WndProc(m)
                        End If
                    End If
                    ' Returning here keeps the default handler from overwriting the result set
                    ' above.
                    Exit Sub
                End If
                'マウスカーソル位置の座標に応じて処理の分岐
        End Select

        'フォーム上のマウスカーソルのイジェクトここまで	----------------------------------------
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' A note with text asks Yes/No/Cancel. Yes deletes without saving, No closes with a save, and
    ''' Cancel keeps the form open. An empty note is flagged and closed, and save then returns early
    ''' because the text is empty.
    ''' </summary>
    Private Sub deleteProc()
        If RichTextBox1.Text.Length > 0 Then
            Select Case (MsgBox(RichTextBox1.Text, MsgBoxStyle.YesNoCancel, "削除する? "))
                Case MsgBoxResult.Yes
                    bSave = False
                    If myFusen.id > 0 Then
                        If (DataControl.dc_deleteFusen(myFusen) = False) Then
                            myFusen.deleteflag = True
                            DataControl.dc_deleteSendRireki(myFusen.id)
                        End If
                    Else
                        ' A note with id 0 was never stored, so it is only flagged.
                        myFusen.deleteflag = True
                    End If
                Case MsgBoxResult.No
                Case Else
                    Exit Sub
            End Select
        Else
            myFusen.deleteflag = True

        End If

        Me.Close()
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click
        deleteProc()
    End Sub

    Private Sub menuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEnd.Click
        deleteProc()
    End Sub

    ''' <summary>
    ''' Saves this note, then opens a new empty note with the same settings, shifted 30 px right and
    ''' down.
    ''' </summary>
    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click

        If RichTextBox1.Text.Length = 0 Then Exit Sub

        save()

        Dim a As New DataControl.ST_FUSEN
        a.init()
        a.copy(myFusen)
        a.memo = ""
        a.rtf = ""
        ' id and seq of 0 make the copy a new record rather than an overwrite.
        a.id = 0
        a.seq = 0
        a.x = a.x + 30
        a.y = a.y + 30

        'スクリーンエリア設定..
        If (Screen.GetBounds(Me).Width <= a.x) Then
            ' Example: on a 1920-wide screen, x 1900 becomes 1930, which is at least 1920, so x is
            ' set to 1920 minus this form's width.
            a.x = Screen.GetBounds(Me).Width - Me.Width
        End If

        If (Screen.GetBounds(Me).Height <= (a.y)) Then
            a.y = Screen.GetBounds(Me).Height - Me.Height
        End If

        DataControl.dc_appendMemFusen(a)

        ' Createfrm appends the record to memory again, this time with view set.
        a.frm = New frmFusen
        a.frm.Createfrm(a)

    End Sub

    Private Sub frmFusen_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If bSave Then
            save()
        End If
    End Sub

    ''' <summary>
    ''' The record stays in memory with view set to False, after the save in FormClosing.
    ''' </summary>
    Private Sub frmFusen_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        myFusen.view = False
        DataControl.dc_appendMemFusen(myFusen)

        Me.Dispose()
    End Sub

    Public Sub CloseForm()
        Me.Close()
    End Sub

#Region "メニュー"

    Private Sub menuCol0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCol1.Click, menuCol2.Click, menuCol3.Click, menuCol4.Click, menuCol5.Click, menuCol6.Click, menuCol0.Click, menuCol7.Click, menuCol8.Click, menuCol9.Click
        ' The colour index is the last character of the menu item's name; for example, menuCol3
        ' gives 3.
        myFusen.color = Val(Microsoft.VisualBasic.Right(sender.Name, 1))
        setScreenCols(False)

        resetAutoSave()
    End Sub

    Private Sub menuFontCol0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFontCol999.Click, menuFontCol0.Click, menuFontCol1.Click, menuFontCol2.Click, menuFontCol3.Click, menuFontCol4.Click, menuFontCol5.Click, menuFontCol6.Click
        ' Only the last character is read, so menuFontCol999 gives 9.
        myFusen.fcolor = Val(Microsoft.VisualBasic.Right(sender.Name, 1))
        setScreenCols(True)
        resetAutoSave()
    End Sub

    Private Sub menuAlpha100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAlpha100.Click, menuAlpha80.Click, menuAlpha60.Click, menuAlpha40.Click, menuAlpha20.Click
        ' Characters from position 10 onward follow the "menuAlpha" prefix; for example,
        ' menuAlpha80 gives 80.
        myFusen.alpha = Val(Mid(sender.Name, 10))
        setScreenAlpha()

        resetAutoSave()
    End Sub

    ''' <summary>
    ''' Setting TopMost and then clearing it brings the window to the front without leaving it
    ''' pinned on top.
    ''' </summary>
    Public Sub meActivate()
        Me.TopMost = True
        Me.TopMost = False
    End Sub

#End Region
    Private Sub RichTextBox1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextBox1.LinkClicked
        Dim target As Uri = Nothing
        If Not Uri.TryCreate(e.LinkText, UriKind.Absolute, target) Then
            If Not Uri.TryCreate("http://" & e.LinkText, UriKind.Absolute, target) Then
                Exit Sub
            End If
        End If
        If target.Scheme = Uri.UriSchemeHttp OrElse _
           target.Scheme = Uri.UriSchemeHttps OrElse _
           target.Scheme = Uri.UriSchemeFtp OrElse _
           target.Scheme = Uri.UriSchemeMailto Then
            System.Diagnostics.Process.Start(target.AbsoluteUri)
        End If
    End Sub

    '送る-------------
    Private Sub menuSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSend.Click
        Dim ustr As New ArrayList
        Dim mStr As New ArrayList
        Dim ufrm As frmList
        Dim szDate As common.ST_DATE
        Dim nSendCnt As Integer
        Dim myDate As String
        Dim myDateForMemo As String

        Dim ast(0) As DataControl.ST_SENDRIREKI
        Dim nSendIndex As Integer
        Dim nTimes As Integer
        Dim szUserdata As String
        Dim szUserName As String
        Dim stMySend As DataControl.ST_FUSEN

        ' Sends a saved copy of the note to each user picked in frmList and records the successful
        ' sends.
        If RichTextBox1.Text.Length = 0 Then Exit Sub
        save()
        'リストメニューを表示
        DataControl.dc_getUsers(ustr)
        ufrm = New frmList
        If ufrm.Createfrm(Me, ustr, mStr) Then
            '選択された.
            common.Cmn_GetDate(szDate)
            myDate = common.Cmn_GetDateString("y/m/d(W) H:T", szDate)
            myDateForMemo = common.Cmn_GetDateString("y/M/D H:T", szDate)
            nSendCnt = 0
            ReDim ast(0)
            nSendIndex = 0

            For Each sztemp As String In mStr
                szUserdata = ""
                szUserName = ""
                ' Each selected entry is comma separated: field 1 is the user key, and field 2 is
                ' the display name used in the history.
                common.Cmn_GetStringCSV(sztemp, szUserdata, 1, ",")    'ユーザー
                common.Cmn_GetStringCSV(sztemp, szUserName, 2, ",")    'ユーザー名

                '予備の付箋にコピー
                stMySend = New DataControl.ST_FUSEN
                ' Each recipient gets a new record (id and seq 0) at 50,50, titled with the
                ' sender's nickname or user name and the send time.
                stMySend.copy(myFusen)
                stMySend.id = 0
                stMySend.seq = 0
                stMySend.user = szUserdata
                stMySend.x = 50
                stMySend.y = 50
                If DataControl.szNickname.Length > 0 Then
                    stMySend.memo = DataControl.szNickname & " " & myDate
                Else
                    stMySend.memo = DataControl.szUser & " " & myDate
                End If

                nTimes = 0
                Do While True
                    ' The same three-attempt retry as save; the True argument marks a save for
                    ' another user.
                    If DataControl.dc_saveFusen(stMySend, True) = False Then
                        common.Sleep(500)
                        nTimes = nTimes + 1
                        If nTimes > 2 Then
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop
                ' A copy that could not be saved is neither recorded nor counted as sent.
                If nTimes > 2 Then Continue For
                ' The array is kept one element longer than the count, so nSendIndex is passed as
                ' the count. Example: two successful sends leave three elements and a count of 2.
                ReDim Preserve ast(nSendIndex + 1)
                ast(nSendIndex).init()
                ast(nSendIndex).myid = myFusen.id
                ast(nSendIndex).fid = stMySend.id
                If (szUserName.Length) > 0 Then
                    ast(nSendIndex).user = szUserName
                Else
                    ast(nSendIndex).user = szUserdata
                End If
                ast(nSendIndex).ymd = myDateForMemo
                nSendIndex = nSendIndex + 1

                nSendCnt = nSendCnt + 1
            Next

            If nSendCnt > 0 Then
                '送信履歴を保存
                DataControl.dc_saveSendRireki(ast, nSendIndex)

                '完了メッセージ
                MsgBox("送信完了!", MsgBoxStyle.Information, DataControl.myName)
            End If
        End If
    End Sub
    '送信履歴選択
    Private Sub menuSendRireki_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSendRireki.Click
        ' id 0 means the note was never stored, so it can have no send history.
        If myFusen.id = 0 Then
            MsgBox("履歴はありません", MsgBoxStyle.Information, DataControl.myName)
            Exit Sub
        End If

        Dim ufrm As New frmSendRireki
        ufrm.Createfrm(Me, myFusen.id)
    End Sub
#End Region

    ''' <summary>
    ''' After a reset, ticks take the counter from 0 up to 6, and the seventh tick saves a non-empty
    ''' note and sets the counter to 999. Further ticks leave it idle until the next change.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If nAutoSaveSec > 5 Then
            If nAutoSaveSec = 6 Then
                If RichTextBox1.Text.Length > 0 Then
                    save()
                End If
            End If
            nAutoSaveSec = 999
        Else
            nAutoSaveSec = nAutoSaveSec + 1
        End If
    End Sub

    ''' <summary>
    ''' Ignored until Shown, so loading RTF, which raises TextChanged, does not trigger a save.
    ''' </summary>
    Private Sub resetAutoSave()
        If fInit = False Then
            Exit Sub
        End If
        nAutoSaveSec = 0
    End Sub

    Private Sub RichTextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RichTextBox1.TextChanged
        resetAutoSave()
    End Sub
End Class
