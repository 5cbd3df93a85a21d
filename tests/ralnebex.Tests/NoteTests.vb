Imports System.Linq

' The notes: what the tray menu, the note's own buttons and menu, and the minute timer do with them.
<TestFixture>
Public Class NoteTests
    ''' <summary>
    ''' Each test that starts the notes program assigns this, and NewNote and the tray-menu steps go
    ''' through it, so it must be set before NewNote is called.
    ''' </summary>
    Private main As Form1

    <SetUp>
    Public Sub SetUp()
        ResetAll()
        ' Two users besides the current one: one with no nickname and one whose nickname differs
        ' from its user name, which the send, history and nickname tests rely on.
        Sql("INSERT INTO user (user) VALUES ('alice')", "INSERT INTO user (user, nickname) VALUES ('bob', 'Bobby')")
    End Sub

    <TearDown>
    Public Sub TearDown()
        CloseAll()
    End Sub

    ''' <summary>
    ''' Builds the RTF that a RichTextBox produces for plain text, so stored rows match what a note
    ''' form would hold.
    ''' </summary>
    Private Shared Function Rtf(text As String) As String
        Using box As New RichTextBox
            box.Text = text
            Return box.Rtf
        End Using
    End Function

    ''' <summary>A note row as dc_saveFusen writes it: the RTF sent to another user, or one's own.</summary>
    Private Shared Function InsertNote(user As String, text As String, sent As Boolean) As Long
        ' Sent rows get the #FF# prefix and cmn_encode, own rows #FE# and cmn_encodeX; the first
        ' test reads back color 3, fcolor 2, alpha 60, zoom 2.0, position 100,120 and size 300,150
        ' from the form.
        Dim stored As String = If(sent, "#FF#" & cmn_encode(Rtf(text)), "#FE#" & cmn_encodeX(Rtf(text)))
        Sql("INSERT INTO fusen (user,color,fcolor,alpha,zoomfactor,x,y,xres,yres,memo,rtf,ymd) VALUES ('" &
            user & "',3,2,60,2.0,100,120,300,150,'title','" & stored & "','2026/12/01')")
        ' The newest row has the highest id, so this is the row just inserted as long as nothing
        ' else writes in between.
        Return Convert.ToInt64(Scalar("SELECT MAX(id) FROM fusen"))
    End Function

    ''' <summary>
    ''' Skips the four-character prefix and decodes with cmn_decodeX, so it fits only rows in the
    ''' #FE# form that a note saves for its own user.
    ''' </summary>
    Private Shared Function SavedText(id As Long) As String
        Dim stored As String = CStr(Scalar("SELECT rtf FROM fusen WHERE id = " & id))
        Using box As New RichTextBox
            box.Rtf = cmn_decodeX(Mid(stored, 5))
            Return box.Text
        End Using
    End Function

    ''' <summary>A new note from the tray menu, with this text typed into it.</summary>
    Private Function NewNote(text As String) As frmFusen
        main.mainMenuAdd.PerformClick()
        Dim note As frmFusen = Notes().Last()
        ' Text is typed only after the form's private fInit field reads true; the field is read by
        ' reflection because it is not public.
        Pump(Function() CBool(GetType(frmFusen).GetField("fInit", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(note)))
        note.RichTextBox1.Text = text
        Return note
    End Function

    <Test>
    Public Sub StartShowsEveryNoteOfTheUserAsSaved()
        InsertNote(Me_, "from bob", True)
        InsertNote(Me_, "mine", False)
        ' Another user's note must not be shown, so only two forms appear.
        InsertNote("alice", "not mine", False)
        main = StartNotes()

        ' Sorting by text puts the note received from the other user at index 0; Trim drops the
        ' line end that the RTF text keeps.
        Dim shown As List(Of frmFusen) = Notes().OrderBy(Function(n) n.RichTextBox1.Text).ToList()
        Assert.That(shown.Select(Function(n) n.RichTextBox1.Text.Trim()), [Is].EqualTo({"from bob", "mine"}))
        Dim note As frmFusen = shown(0)
        Assert.That(note.Location, [Is].EqualTo(New Point(100, 120)))
        Assert.That(note.Size, [Is].EqualTo(New Size(300, 150)))
        Assert.That(note.BackColor, [Is].EqualTo(col(3)))
        ' Alpha 60 in the row becomes opacity 0.6.
        Assert.That(note.Opacity, [Is].EqualTo(0.6).Within(0.01))
        Assert.That(note.RichTextBox1.ZoomFactor, [Is].EqualTo(2.0F))
        Assert.That(note.lbltitle.Text, [Is].EqualTo("title"))
    End Sub

    <Test>
    Public Sub NewNoteIsCentredAndItsTextIsSavedByAutoSaveAndOnClose()
        main = StartNotes()
        Dim note As frmFusen = NewNote("")
        Dim screen As Rectangle = System.Windows.Forms.Screen.GetBounds(main)
        ' The test expects a 400 by 200 note in the middle of the screen, so a 1920 by 1080 screen
        ' gives 760,440.
        Assert.That(note.Location, [Is].EqualTo(New Point((screen.Width - 400) \ 2, (screen.Height - 200) \ 2)))

        note.RichTextBox1.Text = "buy milk"
        ' A 20 ms interval makes the auto-save fire within the wait that Pump's second argument
        ' bounds.
        note.Timer1.Interval = 20
        Assert.That(Pump(Function() Scalar("SELECT id FROM fusen") IsNot Nothing, 5), "no auto-save")
        Dim id As Long = Convert.ToInt64(Scalar("SELECT id FROM fusen"))
        StringAssert.StartsWith("buy milk", SavedText(id))

        note.RichTextBox1.Text = "buy eggs"
        note.Close()
        StringAssert.StartsWith("buy eggs", SavedText(id))
        ' Closing rewrites the row that the auto-save made instead of adding another.
        Assert.That(Scalar("SELECT COUNT(*) FROM fusen"), [Is].EqualTo(1))

        ' After a restart the note is there again.
        dc_ResetDataAll(False)
        ' After the reload the single open note holds the text that was saved on close.
        StringAssert.StartsWith("buy eggs", Notes().Single().RichTextBox1.Text)
    End Sub

    <Test>
    Public Sub PlusOpensAnEmptyNoteWithTheSameLookBelowRight()
        main = StartNotes()
        Dim note As frmFusen = NewNote("first")
        ' Colour 5 is picked before the plus, so the new note can be checked for taking it over.
        note.menuCol5.PerformClick()
        Raise(note, "Label3_Click")

        Dim added As frmFusen = Notes().Single(Function(n) n IsNot note)
        Assert.That(added.RichTextBox1.Text, [Is].Empty)
        Assert.That(added.BackColor, [Is].EqualTo(col(5)))
        Assert.That(added.Size, [Is].EqualTo(note.Size))
        ' The new note opens 30 pixels right and down, so a note at 760,440 gives one at 790,470.
        Assert.That(added.Location, [Is].EqualTo(note.Location + New Size(30, 30)))
        ' The first note was saved before the new one opened.
        Assert.That(Scalar("SELECT color FROM fusen"), [Is].EqualTo(5))
    End Sub

    <Test>
    Public Sub ANoteAboveTheScreenIsResizedAtItsTopEdge()
        main = StartNotes()
        Dim note As frmFusen = NewNote("edge")
        ' The form's top is 300 pixels above the screen, so a point at y -291 falls on its top
        ' edge.
        note.Location = New Point(100, -300)
        ' The hit test's point on the screen, 9 px below the top: x in the low, y in the high 16 bits.
        Dim args As Object() = {Message.Create(note.Handle, &H84, IntPtr.Zero, New IntPtr((-291 << 16) Or (200 And &HFFFF)))}
        ' WndProc is protected, so it is called by reflection, and the Message passed by reference
        ' is copied back into the same array.
        GetType(frmFusen).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(note, args)
        ' 12 is HTTOP, the top resize border, even though that edge is off the screen.
        Assert.That(CType(args(0), Message).Result, [Is].EqualTo(New IntPtr(12)))
    End Sub

    <Test>
    Public Sub DeleteAsksThenDeletesOrClosesAndSaves()
        main = StartNotes()
        Dim kept As frmFusen = NewNote("keep me")
        Dim gone As frmFusen = NewNote("delete me")
        gone.Close()
        ' Only the closed note has a row yet, so this reads its id, and the history row below is
        ' tied to it.
        Dim id As Long = Convert.ToInt64(Scalar("SELECT id FROM fusen"))
        Sql("INSERT INTO sendlist (myid, fid, user, ymd) VALUES (" & id & ", 99, 'alice', '2026/12/01 10:00')")
        ' Redraw reopens the closed note from its row, and the lookup takes the fresh form.
        main.mainMenuRedraw.PerformClick()
        gone = Notes().Single(Function(n) n.RichTextBox1.Text.StartsWith("delete me"))

        ' Yes deletes the note and its send history.
        Answer(Press("Yes"))
        Raise(gone, "Label2_Click")
        Assert.That(gone.IsDisposed)
        ' Both the note's row and its history row must be gone.
        Assert.That(Scalar("SELECT COUNT(*) FROM fusen WHERE id = " & id), [Is].EqualTo(0))
        Assert.That(Scalar("SELECT COUNT(*) FROM sendlist"), [Is].EqualTo(0))

        ' No, here from the menu's 削除, closes the note and saves it.
        Answer(Press("No"))
        kept.menuEnd.PerformClick()
        Assert.That(kept.IsDisposed)
        ' With the deleted note's row gone, the only remaining row belongs to the kept note.
        StringAssert.StartsWith("keep me", SavedText(Convert.ToInt64(Scalar("SELECT id FROM fusen"))))

        ' An empty note closes without asking.
        Dim empty As frmFusen = NewNote("")
        Raise(empty, "Label2_Click")
        Assert.That(empty.IsDisposed)
        ' The empty note added no entry, and entries 1 and 2 are the two questions, each opening
        ' with its note's text.
        Assert.That(Shown.Count, [Is].EqualTo(3))
        StringAssert.StartsWith("delete me", Shown(1))
        Assert.That(Shown(2), [Is].EqualTo("keep me"))
    End Sub

    <Test>
    Public Sub MenuColoursAndTransparencyAreAppliedAndSaved()
        main = StartNotes()
        Dim note As frmFusen = NewNote("colours")
        note.menuCol4.PerformClick()
        note.menuFontCol3.PerformClick()
        note.menuAlpha40.PerformClick()
        Assert.That(note.BackColor, [Is].EqualTo(col(4)))
        ' The title bar follows the background with the colbar shade of the same index.
        Assert.That(note.lbltitle.BackColor, [Is].EqualTo(colbar(4)))
        Assert.That(note.RichTextBox1.ForeColor, [Is].EqualTo(colfont(3)))
        Assert.That(note.Opacity, [Is].EqualTo(0.4).Within(0.01))
        note.Close()
        Dim rs As ADODB.Recordset = Sql("SELECT color, fcolor, alpha FROM fusen")
        ' Closing stores the chosen indexes and the percentage: 4, 3 and 40.
        Assert.That({rs.Fields(0).Value, rs.Fields(1).Value, rs.Fields(2).Value}, [Is].EqualTo({4, 3, 40}))
    End Sub

    ''' <summary>An answer to the list of users: remembers what it lists and ticks the items named.</summary>
    Private Function Tick(listed As List(Of String), ParamArray names() As String) As Action(Of Form)
        ' Records every listed name first, then ticks each given name by its position; a name that
        ' is not listed gives index -1, which SetItemChecked rejects with an exception.
        Return Sub(f)
                   Dim dlg As frmList = CType(f, frmList)
                   listed.AddRange(dlg.lstUser.Items.Cast(Of String))
                   For Each name As String In names
                       dlg.lstUser.SetItemChecked(dlg.lstUser.Items.IndexOf(name), True)
                   Next
                   dlg.btnOK.PerformClick()
               End Sub
    End Function

    <Test>
    Public Sub SendCopiesTheNoteToTheTickedUsersAndSavesTheHistory()
        ' A second row for the same user means the list must still show each name only once.
        Sql("INSERT INTO user (user) VALUES ('alice')")
        main = StartNotes()
        Dim note As frmFusen = NewNote("lunch at noon")
        Dim listed As New List(Of String)
        Answer(Tick(listed, "alice", "Bobby"), Press("OK"))
        note.menuSend.PerformClick()

        ' The current user is not offered, and a user with a nickname is listed by that nickname.
        Assert.That(listed, [Is].EqualTo({"alice", "Bobby"}))
        Assert.That(Shown.Last(), [Is].EqualTo("送信完了!"))
        Dim myid As Long = Convert.ToInt64(Scalar("SELECT id FROM fusen WHERE user = '" & Me_ & "'"))
        ' One history row for each ticked user.
        Assert.That(Scalar("SELECT COUNT(*) FROM sendlist WHERE myid = " & myid), [Is].EqualTo(2))
        Dim fid As Object = Scalar("SELECT fid FROM sendlist WHERE user = 'Bobby'")
        ' The history stores the nickname as it was listed, but the copy's row belongs to the user
        ' name behind it.
        Assert.That(Scalar("SELECT user FROM fusen WHERE id = " & Convert.ToInt64(fid)), [Is].EqualTo("bob"))
        ' The copy's memo becomes the sender, a space and the send time, checked here up to the
        ' year and its slash.
        StringAssert.StartsWith(Me_ & " " & Now.Year & "/", CStr(Scalar("SELECT memo FROM fusen WHERE user = 'alice'")))

        ' Nothing ticked sends nothing.
        Answer(Tick(listed))
        note.menuSend.PerformClick()
        ' Still only the original and the two copies.
        Assert.That(Scalar("SELECT COUNT(*) FROM fusen"), [Is].EqualTo(3))

        ' A copy that cannot be saved is neither recorded nor reported as sent.
        Answer(Sub(f)
                   ' Renaming the table while the dialog is open makes the copy's insert fail; the
                   ' Finally block puts the table back for the asserts and the teardown.
                   Sql("RENAME TABLE fusen TO fusen_off")
                   Tick(listed, "alice")(f)
               End Sub, Press("OK"))
        Try
            note.menuSend.PerformClick()
        Finally
            Sql("RENAME TABLE fusen_off TO fusen")
        End Try
        ' The failed copy adds no history row and no second completion message.
        Assert.That(Scalar("SELECT COUNT(*) FROM sendlist"), [Is].EqualTo(2))
        Assert.That(Shown.FindAll(Function(s) s = "送信完了!").Count, [Is].EqualTo(1))

        ' The receiver's minute timer shows the copy.
        szUser = "alice"
        ' Reloads as the receiver with True, and the copy is then found by its title, which starts
        ' with the sender.
        dc_ResetDataAll(True)
        Dim copy As frmFusen = Notes().Single(Function(n) n.lbltitle.Text.StartsWith(Me_))
        StringAssert.StartsWith("lunch at noon", copy.RichTextBox1.Text)
        ' A received copy opens at 50,50, not at the sender's position.
        Assert.That(copy.Location, [Is].EqualTo(New Point(50, 50)))
    End Sub

    <Test>
    Public Sub HistoryListsEachSendOrSaysThereIsNone()
        main = StartNotes()
        Dim note As frmFusen = NewNote("unsaved")
        ' The note has no row yet, so the history menu only shows the no-history message, which OK
        ' dismisses.
        Answer(Press("OK"))
        note.menuSendRireki.PerformClick()
        Assert.That(Shown.Last(), [Is].EqualTo("履歴はありません"))

        Dim id As Long = InsertNote(Me_, "sent", False)
        Sql("INSERT INTO sendlist (myid, fid, user, ymd) VALUES (" & id & ", 7, 'alice', '2026/12/01 10:00')",
            "INSERT INTO sendlist (myid, fid, user, ymd) VALUES (" & id & ", 8, 'Bobby', '2026/12/02 11:30')")
        ' The reload opens the inserted row as a form whose history menu can be used.
        dc_ResetDataAll(True)
        Dim listed As New List(Of String)
        Answer(Sub(f)
                   listed.AddRange(CType(f, frmSendRireki).lstRireki.Items.Cast(Of String))
                   f.Close()
               End Sub)
        Notes().Single(Function(n) n.RichTextBox1.Text.Trim() = "sent").menuSendRireki.PerformClick()
        ' Each item is the send time, two spaces, then the receiver as stored in the history, in
        ' send order.
        Assert.That(listed, [Is].EqualTo({"2026/12/01 10:00  alice", "2026/12/02 11:30  Bobby"}))
    End Sub

    <Test>
    Public Sub TrayMenuClosesReopensAndRaisesTheNotes()
        InsertNote(Me_, "saved", False)
        main = StartNotes()
        NewNote("typed")
        ' Plus on the typed note opens a third form, which Last then picks up.
        Raise(Notes().Last(), "Label3_Click")
        Notes().Last().RichTextBox1.Text = "plus"

        main.mainMenuClose.PerformClick()
        Assert.That(Notes(), [Is].Empty)
        ' Closing all saves every open note: the stored one, the typed one and the plus one.
        Assert.That(Scalar("SELECT COUNT(*) FROM fusen"), [Is].EqualTo(3))

        main.mainMenuRedraw.PerformClick()
        ' Only the first line is compared, because the RTF text can go on past a line feed.
        Assert.That(Notes().Select(Function(n) n.RichTextBox1.Text.Split(CChar(vbLf))(0)).OrderBy(Function(t) t), [Is].EqualTo({"plus", "saved", "typed"}))

        ' A left click on the tray icon must not open any more forms.
        Raise(main, "NotifyIcon1_MouseClick", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.That(Notes().Count, [Is].EqualTo(3))
    End Sub

    <Test>
    Public Sub NicknameIsSavedAndTitlesTheNotesSentAfterwards()
        main = StartNotes()
        Dim current As String = Nothing
        Answer(Sub(f)
                   Dim dlg As frmNickname = CType(f, frmNickname)
                   current = dlg.txtNickname.Text
                   ' A quote and a backslash check that the nickname comes back through SQL
                   ' unchanged.
                   dlg.txtNickname.Text = "O'Neil\"
                   dlg.btnOK.PerformClick()
               End Sub)
        main.mainMenuNick.PerformClick()
        ' The current user has no nickname yet, so the dialog opens empty.
        Assert.That(current, [Is].Empty)
        Assert.That(dc_getUserNickname(Me_), [Is].EqualTo("O'Neil\"))
        ' The other user's nickname is left untouched.
        Assert.That(dc_getUserNickname("bob"), [Is].EqualTo("Bobby"))

        Answer(Tick(New List(Of String), "alice"), Press("OK"))
        NewNote("hi").menuSend.PerformClick()
        ' Notes sent afterwards are titled with the new nickname followed by a space.
        StringAssert.StartsWith("O'Neil\ ", CStr(Scalar("SELECT memo FROM fusen WHERE user = 'alice'")))
    End Sub

    <Test>
    Public Sub ExitSavesTheOpenNotesAndCloses()
        main = StartNotes()
        NewNote("before exit")
        main.mainMenuExit.PerformClick()
        Assert.That(main.IsDisposed)
        Assert.That(Notes(), [Is].Empty)
        ' Exit saves the open note before the program closes.
        StringAssert.StartsWith("before exit", SavedText(Convert.ToInt64(Scalar("SELECT id FROM fusen"))))
    End Sub

    <Test>
    Public Sub MinuteTimerShowsNotesSentMeanwhileAndLeavesClosedOnesClosed()
        main = StartNotes()
        ' Closed at once, so it is saved, and the timer must not reopen it.
        NewNote("closed one").Close()
        InsertNote(Me_, "from bob", True)
        main.Timer1.Interval = 20
        ' Only the newly sent note may appear, so the count must be exactly 1.
        Assert.That(Pump(Function() Notes().Count = 1, 5), "the sent note did not appear")
        Assert.That(Notes()(0).RichTextBox1.Text.Trim(), [Is].EqualTo("from bob"))
        ' The timer keeps running after it shows the note.
        Assert.That(main.Timer1.Enabled)
    End Sub

    <Test>
    Public Sub CloseFlagCountsDownStartsTheReloaderAndExits()
        main = StartNotes()
        Dim reloader As String = IO.Path.Combine(Bin, "ralnebexreloader.exe")
        ' The minute timer reacts to the close flag once it is set.
        Sql("UPDATE remoteflag SET closeflag = 1")
        Dim shownAt As DateTime
        ' Records when the closing form is shown, so the wait before exit can be measured.
        Answer(Sub(f) shownAt = DateTime.Now)
        main.Timer1.Interval = 20
        ' The countdown lasts more than 18 seconds, so the wait allows up to 40.
        Assert.That(Pump(Function() main.IsDisposed, 40), "the program did not exit")
        Assert.That(Shown, [Has].Member("frmClosing"))
        Assert.That((DateTime.Now - shownAt).TotalSeconds, [Is].GreaterThan(18))
        ' The reloaders started by the exit are ended before the assert, so a failing assert
        ' leaves no process behind.
        Dim started As List(Of Integer) = Running(reloader)
        For Each id As Integer In started
            Process.GetProcessById(id).Kill()
        Next
        Assert.That(started, [Is].Not.Empty)
    End Sub
End Class
