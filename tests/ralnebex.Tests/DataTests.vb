' The rules of the data layer that the note jobs rest on.
<TestFixture>
Public Class DataTests

    <SetUp>
    Public Sub SetUp()
        ' Each test starts with empty tables, db.ini pointing at the test database and no notes in
        ' memory.
        ResetAll()
    End Sub

    Private Shared Function Note(id As Long) As ST_FUSEN
        Dim st As New ST_FUSEN
        st.init()
        st.id = id
        Return st
    End Function

    <Test>
    Public Sub MemoryListAddsUpdatesBySeqAndRemovesDeletedNotes()
        Dim a As ST_FUSEN = Note(1), b As ST_FUSEN = Note(2), c As ST_FUSEN = Note(3)
        dc_appendMemFusen(a)
        dc_appendMemFusen(b)
        dc_appendMemFusen(c)
        ' The seq values are read back from a, b and c after each append and must all differ.
        Assert.That({a.seq, b.seq, c.seq}, [Is].Unique)

        b.view = True
        ' Appending b again with the same seq updates its slot in place, so the count stays at 3.
        dc_appendMemFusen(b)
        Assert.That(stFusens, [Is].EqualTo(3))
        Assert.That(stFusen(1).view)

        a.deleteflag = True
        ' A note that carries deleteflag is removed, and the later notes close up in their order,
        ' giving ids 2 and 3.
        dc_appendMemFusen(a)
        Assert.That(stFusens, [Is].EqualTo(2))
        Assert.That({stFusen(0).id, stFusen(1).id}, [Is].EqualTo({2, 3}))
    End Sub

    <Test>
    Public Sub ANoteSavedTwiceIsInsertedOnceAndListedOnce()
        ' Id 0 marks a new note, so the second save must update the row the first save inserted.
        Dim st As ST_FUSEN = Note(0)
        st.rtf = "{\rtf1 a}"
        Assert.That(dc_saveFusen(st, False))
        Assert.That(dc_saveFusen(st, False))
        Assert.That(stFusens, [Is].EqualTo(1))
        Assert.That(Scalar("SELECT COUNT(*) FROM fusen"), [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub OutOfRangeLooksFallBackToTheDefaults()
        Dim st As ST_FUSEN = Note(0)
        st.color = 10
        st.fcolor = 999
        st.alpha = 101
        st.zoomfactor = 65
        ' Each value lies outside its range (color 10, fcolor 999, alpha 101, zoom 65), so each
        ' getter returns its default.
        Assert.That(st.getColor(), [Is].EqualTo(col(1)))
        Assert.That(st.getBarColor(), [Is].EqualTo(colbar(1)))
        Assert.That(st.getFontColor(), [Is].EqualTo(Color.FromArgb(0, 0, 0)))
        Assert.That(st.getAlpha(), [Is].EqualTo(1.0))
        Assert.That(st.getZoomFactor(), [Is].EqualTo(1D))
    End Sub

    <Test>
    Public Sub UsersListsOthersOnceWithTheirNicknames()
        Sql("INSERT INTO user (user) VALUES ('" & Me_ & "'), ('alice'), ('alice'), ('')",
            "INSERT INTO user (user, nickname) VALUES ('bob', 'Bobby')")
        Dim users As New ArrayList
        ' The current user is left out, the two alice rows give one item, and the empty user is
        ' dropped, which leaves 2.
        Assert.That(dc_getUsers(users), [Is].EqualTo(2))
        Assert.That(users, [Is].EqualTo({"alice,", "bob,Bobby"}))
    End Sub

    <Test>
    Public Sub ATableThatCannotBeReadGivesNothing()
        Sql("RENAME TABLE user TO user_off, sendlist TO sendlist_off")
        Try
            Dim users As New ArrayList
            Dim st() As ST_SENDRIREKI = Nothing
            ' The reads run on a thread joined with a timeout, so a hang fails the test instead of
            ' blocking it.
            Dim read As New Threading.Thread(Sub()
                                                 dc_getUsers(users)
                                                 dc_readSendRireki(1, st)
                                             End Sub)
            read.IsBackground = True
            read.Start()
            Assert.That(read.Join(10000), "the read did not return")
            Assert.That(users, [Is].Empty)
        Finally
            ' The tables get their names back even when an assertion fails, so later tests still
            ' find them.
            Sql("RENAME TABLE user_off TO user, sendlist_off TO sendlist")
        End Try
    End Sub

    <Test>
    Public Sub WithoutTheDatabaseNothingIsReadAndTheCloseFlagIsOff()
        szODBC_PSW = "wrong"
        ' A wrong password gives -2 and an empty database name gives -1. Both are nonzero, so
        ' Form1's startup loop keeps offering the settings.
        Assert.That(dc_DBReady(), [Is].EqualTo(-2))
        Assert.That(dc_isClose(), [Is].False)
        dc_ResetDataAll(False)
        Assert.That(stFusens, [Is].EqualTo(0))
        szODBC_DB = ""
        Assert.That(dc_DBReady(), [Is].EqualTo(-1))
    End Sub
End Class
