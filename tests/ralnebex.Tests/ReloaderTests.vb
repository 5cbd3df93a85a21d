Imports System.IO
Imports System.Threading

' The reloader: one instance, its tray menu, and its wait for the close flag.
<TestFixture>
Public Class ReloaderTests

    <SetUp>
    Public Sub SetUp()
        ResetAll()
    End Sub

    <TearDown>
    Public Sub TearDown()
        CloseAll()
    End Sub

    <Test>
    Public Sub WaitsWhileTheFlagIsSetThenStartsTheNotesProgramAndExits()
        ' The reloader and the notes program run as real processes from a copied folder.
        Dim dir As String = CopyPrograms(True)
        Dim notes As String = Path.Combine(dir, "ralnebex.exe")
        Sql("UPDATE remoteflag SET closeflag = 1")
        Dim p As Process = Run(Path.Combine(dir, "ralnebexreloader.exe"))
        Try
            ' While the flag stays set, the reloader keeps waiting through 12 seconds and does not
            ' start the notes program.
            Assert.That(p.WaitForExit(12000), [Is].False, "the reloader ended while the flag was set")
            Assert.That(Running(notes), [Is].Empty)
            Sql("UPDATE remoteflag SET closeflag = 0")
            ' Once the flag is cleared, the reloader must start the notes program and end within
            ' 15 seconds.
            Assert.That(p.WaitForExit(15000), "the reloader did not end once the flag was cleared")
            Assert.That(Pump(Function() Running(notes).Count > 0, 5), "the notes program was not started")
            ' Still up a moment later: it found its assemblies and made its forms.
            Thread.Sleep(3000)
            Assert.That(Running(notes), [Is].Not.Empty)
        Finally
            ' Whatever the asserts found, every notes process is ended here so that later tests
            ' start clean.
            For Each id As Integer In Running(notes)
                Process.GetProcessById(id).Kill()
            Next
            If Not p.HasExited Then p.Kill()
        End Try
    End Sub

    <Test>
    Public Sub ASecondInstanceQuitsAtOnceAndExitEndsTheFirst()
        ' The flag stays set, so the first instance's 10-second check only waits.
        Sql("UPDATE remoteflag SET closeflag = 1")
        ' The first instance runs on the test thread.
        Dim first As New ralnebexreloader.Form1
        first.Show()
        Assert.That(first.NotifyIcon1.Visible)
        Assert.That(first.Timer1.Enabled)

        Dim second As ralnebexreloader.Form1 = Nothing
        ' The second instance needs its own STA thread and its own message loop, which
        ' Application.Run gives it.
        Dim t As New Thread(Sub()
                                second = New ralnebexreloader.Form1
                                Application.Run(second)
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ' Join(0) only checks, so Pump polls it until the thread ends, which happens when the
        ' second instance quits.
        Assert.That(Pump(Function() t.Join(0), 10), "the second instance did not quit")
        Assert.That(second.IsDisposed)

        ' Exit from the tray menu closes the first instance.
        first.mainMenuExit.PerformClick()
        Assert.That(first.IsDisposed)
    End Sub
End Class
