' Helpers of the tests: the test database, the answers to the modal windows that the programs open,
' and copies of the built programs that run as processes of their own.
Imports System.IO
Imports System.Linq
Imports System.Threading

<Assembly: NonParallelizable>

Friend Module Helpers
    Public Const TestDB As String = "DRIVER={MariaDB Unicode};SERVER=localhost;DATABASE=fusentest;"
    Public ReadOnly Bin As String = Path.GetDirectoryName(GetType(Helpers).Assembly.Location)
    Public ReadOnly Me_ As String = Environment.UserName

    ''' <summary>Empties the tables, writes db.ini for the test database and forgets the notes.</summary>
    Sub ResetAll()
        Sql("DELETE FROM fusen", "DELETE FROM sendlist", "DELETE FROM user", "UPDATE remoteflag SET closeflag = 0")
        szODBC_DB = TestDB
        szODBC_USER = "fusen"
        szODBC_PSW = "fusen"
        dt_writeDBIni()
        stFusens = 0
        szUser = Me_
        szNickname = ""
        answers.Clear()
        Shown.Clear()
    End Sub

    ''' <summary>Closes every window the test left open; notes still open are saved as they close.</summary>
    Sub CloseAll()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Close()
        Next
        Pump(Function() Application.OpenForms.Count = 0, 5)
    End Sub

    Function Sql(ParamArray statements() As String) As ADODB.Recordset
        Dim dbs As New ADODB.Connection
        Dim rs As ADODB.Recordset = Nothing
        dbs.ConnectionString = TestDB & "user=fusen;password=fusen;"
        dbs.Open()
        For Each s As String In statements
            rs = dbs.Execute(s)
        Next
        dbs.Close()
        Return rs
    End Function

    Function Scalar(statement As String) As Object
        Dim rs As ADODB.Recordset = Sql(statement)
        If rs.EOF Then Return Nothing
        Return rs.Fields(0).Value
    End Function

    ''' <summary>Runs the message loop until the condition holds; False when the time runs out.</summary>
    Function Pump(condition As Func(Of Boolean), Optional seconds As Double = 10) As Boolean
        Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > until Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    Private ReadOnly answers As New Queue(Of Action(Of Form))
    Private ReadOnly handled As New HashSet(Of Form)
    Private WithEvents watcher As System.Windows.Forms.Timer
    ''' <summary>The text of each message box and the type of each other modal window answered.</summary>
    Public ReadOnly Shown As New List(Of String)

    ''' <summary>Queues the answers to the next modal windows, in the order in which they open.</summary>
    Sub Answer(ParamArray a() As Action(Of Form))
        For Each x As Action(Of Form) In a
            answers.Enqueue(x)
        Next
        ' A new timer each time: Mono forgets a running one once every window has closed.
        watcher?.Dispose()
        watcher = New System.Windows.Forms.Timer With {.Interval = 50}
        watcher.Start()
    End Sub

    Private Sub watcher_Tick(sender As Object, e As EventArgs) Handles watcher.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso f.Visible AndAlso answers.Count > 0 AndAlso handled.Add(f) Then
                Dim text As Object = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)
                Shown.Add(If(text, f.GetType().Name).ToString())
                answers.Dequeue()(f)
            End If
        Next
    End Sub

    ''' <summary>An answer that clicks the button with this text.</summary>
    Function Press(caption As String) As Action(Of Form)
        Return Sub(f) FindButton(f, caption).PerformClick()
    End Function

    Private Function FindButton(c As Control, caption As String) As Button
        For Each child As Control In c.Controls
            If TypeOf child Is Button AndAlso child.Text.Replace("&", "") = caption Then Return CType(child, Button)
            Dim b As Button = FindButton(child, caption)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ''' <summary>Starts the notes program as its start command does, with db.ini in place, and waits for
    ''' the end of its start; the trial message is answered.</summary>
    Function StartNotes() As Form1
        Answer(Press("OK"))
        Dim main As New Form1
        main.Show()
        Assert.That(Pump(Function() main.Timer1.Enabled), "the notes program did not finish its start")
        Return main
    End Function

    ''' <summary>The note windows that are open, once Mono has made their windows again after Load
    ''' changed ShowInTaskbar: a window closed before that is disposed without its FormClosing.</summary>
    Function Notes() As List(Of frmFusen)
        Dim open = Function() Application.OpenForms.OfType(Of frmFusen).Where(Function(f) f.Visible).ToList()
        Pump(Function() open().All(Function(f) f.IsHandleCreated), 5)
        Return open()
    End Function

    ''' <summary>Calls an event handler that only a click on a label or the tray icon reaches.</summary>
    Sub Raise(target As Object, handler As String, Optional e As EventArgs = Nothing)
        target.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {Nothing, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>A copy of the built programs in a folder of their own, with db.ini or without.</summary>
    Function CopyPrograms(withIni As Boolean) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        For Each f As String In Directory.GetFiles(Bin)
            If f.EndsWith(".dll") OrElse f.EndsWith(".exe") OrElse f.EndsWith(".config") OrElse (withIni AndAlso f.EndsWith("db.ini")) Then
                File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
            End If
        Next
        Return dir
    End Function

    ''' <summary>Starts a program with Mono, as the README's start command does.</summary>
    Function Run(exe As String) As Process
        Dim si As New ProcessStartInfo("mono", """" & exe & """")
        si.UseShellExecute = False
        si.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(si)
    End Function

    ''' <summary>The ids of the processes whose command line names this file.</summary>
    Function Running(exe As String) As List(Of Integer)
        Dim ids As New List(Of Integer)
        For Each d As String In Directory.GetDirectories("/proc")
            Dim id As Integer
            If Integer.TryParse(Path.GetFileName(d), id) Then
                Try
                    If File.ReadAllText(Path.Combine(d, "cmdline")).Split(ChrW(0)).Contains(exe) Then ids.Add(id)
                Catch ex As IOException
                End Try
            End If
        Next
        Return ids
    End Function
End Module
