Imports System.IO
Imports System.Linq

' The start of the notes program: the database settings, the licence check and the user.
<TestFixture>
Public Class StartTests

    <SetUp>
    Public Sub SetUp()
        ResetAll()
    End Sub

    <TearDown>
    Public Sub TearDown()
        CloseAll()
    End Sub

    <Test>
    Public Sub FirstStartAsksForTheDatabaseUntilItConnectsAndWritesDbIni()
        Dim ini As String = Path.Combine(Bin, "db.ini")
        ' Without db.ini and with the settings blanked, the start has nothing to connect with and
        ' must ask.
        File.Delete(ini)
        szODBC_DB = "" : szODBC_USER = "" : szODBC_PSW = ""
        ' Builds an answer that fills the database dialog with the given entry and presses OK.
        Dim fill = Function(db As String, psw As String) New Action(Of Form)(
            Sub(f)
                Dim dlg As frmDB = CType(f, frmDB)
                dlg.txtDB.Text = db
                dlg.txtUser.Text = "fusen"
                dlg.txtPsw.Text = psw
                dlg.btnOK.PerformClick()
            End Sub)
        ' An empty entry and a wrong password are asked again; cancel keeps the wrong entry.
        Answer(Press("Yes"), fill("", "fusen"), Press("Yes"), fill(TestDB, "wrong"), Press("Yes"), Press("キャンセル"),
               Press("Yes"), fill(TestDB, "fusen"))
        ' Each failed connection shows the message, a Yes reopens the dialog, and the sequence
        ' ends with a working entry.
        StartNotes()

        ' Four messages: the first start, the empty entry, the wrong password, and the entry kept
        ' after the cancel.
        Assert.That(Shown.FindAll(Function(s) s.StartsWith("データベースに接続できません")).Count, [Is].EqualTo(4))
        Dim text As String = File.ReadAllText(ini)
        StringAssert.Contains("db=" & TestDB, text)
        ' db.ini gets the database name but no user=fusen line.
        StringAssert.DoesNotContain("user=fusen", text)
        ' The next start reads the settings back and connects without asking.
        szODBC_DB = "" : szODBC_USER = "" : szODBC_PSW = ""
        dt_readDBIni()
        ' The test takes a result of 0 from dc_DBReady as connected.
        Assert.That(dc_DBReady(), [Is].EqualTo(0))
    End Sub

    <Test>
    Public Sub NoOnTheDatabaseMessageEndsTheProgram()
        Dim dir As String = CopyPrograms(False)
        Dim p As Process = Run(Path.Combine(dir, "ralnebex.exe"))
        Dim window As String = ""
        Try
            ' The message's title is myName; xdotool is given its ASCII part.
            Assert.That(Pump(Function()
                                 ' Several windows may match, so the last id found is the one
                                 ' used.
                                 window = Xdotool("search --onlyvisible --name Beltezo").Trim()
                                 Return window.Length > 0
                             End Function, 30), "no message")
            ' Mono's message box centres its two 86-pixel buttons, 5 apart, 22 pixels above its bottom.
            Dim v As Dictionary(Of String, Integer) = Xdotool("getwindowgeometry --shell " & window.Split(CChar(vbLf)).Last()).
                Split(CChar(vbLf)).Where(Function(l) l.Contains("=")).ToDictionary(Function(l) l.Split("="c)(0), Function(l) CInt(l.Split("="c)(1)))
            ' 177 is both 86-pixel buttons plus the 5-pixel gap, and 134 more (86+5+43) lands on
            ' the middle of the second button; a window at x 100 that is 300 wide gives 100+61+134
            ' = 295.
            Xdotool(String.Format("mousemove {0} {1} click 1", v("X") + (v("WIDTH") - 177) \ 2 + 134, v("Y") + v("HEIGHT") - 22))
            Assert.That(p.WaitForExit(10000), "the program did not end")
            ' Answering No ends the program with exit code 0 and writes no db.ini.
            Assert.That(p.ExitCode, [Is].EqualTo(0))
            Assert.That(File.Exists(Path.Combine(dir, "db.ini")), [Is].False)
        Finally
            If Not p.HasExited Then p.Kill()
        End Try
    End Sub

    Private Function Xdotool(args As String) As String
        Dim si As New ProcessStartInfo("xdotool", args)
        ' Output can only be redirected with UseShellExecute turned off.
        si.UseShellExecute = False
        si.RedirectStandardOutput = True
        Dim p As Process = Process.Start(si)
        ' Reading to the end before waiting keeps a full output pipe from blocking the child
        ' process.
        Dim output As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return output
    End Function

    <Test>
    Public Sub WithNoKeyFileTheTrialMessageShowsAndSavedNotesCarryTheTrialText()
        StartNotes()
        ' Without a key file, the first message is the trial notice and bActivate stays False.
        StringAssert.StartsWith("試用モードで起動します", Shown(0))
        Assert.That(bActivate, [Is].False)

        Dim main As Form1 = Application.OpenForms.OfType(Of Form1).First()
        main.mainMenuAdd.PerformClick()
        Notes()(0).RichTextBox1.Text = "plan"
        Notes()(0).Close()
        Dim rtf As String = CStr(Scalar("SELECT rtf FROM fusen"))
        ' The saved RTF, decoded the way own rows are, carries the trial text added to the note.
        StringAssert.Contains("(c)Beltezo", cmn_decodeX(Mid(rtf, 5)))
    End Sub

    <Test>
    Public Sub StartRegistersTheUserAndReadsTheNicknameOnceTheDatabaseIsReady()
        ' The user already has a row with a nickname before the start.
        Sql("INSERT INTO user (user, nickname) VALUES ('" & Me_ & "', 'Nick')")
        szODBC_DB = "" : szODBC_USER = "" : szODBC_PSW = ""
        StartNotes()
        ' The nickname is read from the user's row at start.
        Assert.That(szNickname, [Is].EqualTo("Nick"))
        ' The start adds a row for the user even though one exists, giving two.
        Assert.That(Scalar("SELECT COUNT(*) FROM user WHERE user = '" & Me_ & "'"), [Is].EqualTo(2))
    End Sub
End Class
