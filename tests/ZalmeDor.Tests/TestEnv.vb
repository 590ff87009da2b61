Imports System.Threading
Imports IntraSell_DLL
Imports MySql.Data.MySqlClient

''' <summary>
''' The tests' machine: a settings file and an IntraSell database of their own ($ZALMEDOR_TEST_DB,
''' default intrasell_test, new for each run), the program's folder as working folder, and one UI
''' thread with a message loop on which the program's windows live.
''' </summary>
Public Module TestEnv
    Public ReadOnly DbName As String = If(Environment.GetEnvironmentVariable("ZALMEDOR_TEST_DB"), "intrasell_test")
    Public ReadOnly ConnString As String = $"server=localhost;user id=intrasell;password=intrasell;database={DbName};SslMode=None"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "zalmedor-" & DbName)
    Public ReadOnly StubUrl As String = "http://localhost:" & If(Environment.GetEnvironmentVariable("STUB_PORT"), "8088")
    Public ReadOnly StubData As String = If(Environment.GetEnvironmentVariable("STUB_DATA"), "/tmp/zalmedor-stub")
    Public ReadOnly Settings As New ClassSettings
    Private host As Form
    Private ReadOnly started As New Object

    ''' <summary>Runs once: fresh database and settings, then the UI thread.</summary>
    Public Sub Init()
        SyncLock started
            If host IsNot Nothing Then Exit Sub
            If Directory.Exists(Root) Then Directory.Delete(Root, True)
            Directory.CreateDirectory(Root)
            Environment.SetEnvironmentVariable("INTRASELL_SETTINGS", Path.Combine(Root, "settings.json"))
            Settings.Write("intrasell_daten_2_ConnectionString", ConnString)
            Using conn As New MySqlConnection(ConnString.Replace("database=" & DbName, "database=intrasell"))
                conn.Open()
                Call New MySqlCommand($"DROP DATABASE IF EXISTS `{DbName}`; CREATE DATABASE `{DbName}`", conn).ExecuteNonQuery()
            End Using
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
            Dim ready As New ManualResetEvent(False)
            Dim t As New Thread(Sub()
                                    host = New Form With {.ShowInTaskbar = False, .WindowState = FormWindowState.Minimized}
                                    AddHandler host.Load, Sub() ready.Set()
                                    Application.Run(host)
                                End Sub)
            t.IsBackground = True
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            ready.WaitOne()
        End SyncLock
    End Sub

    ''' <summary>Runs f on the UI thread and returns its result.</summary>
    Public Function Ui(Of T)(f As Func(Of T)) As T
        Init()
        Return host.Invoke(f)
    End Function

    Public Sub Ui(a As Action)
        Init()
        host.Invoke(a)
    End Sub

    ''' <summary>Waits until cond holds (checked on the UI thread), at most seconds.</summary>
    Public Function WaitFor(cond As Func(Of Boolean), Optional seconds As Integer = 20) As Boolean
        Dim until = Now.AddSeconds(seconds)
        Do
            If Ui(cond) Then Return True
            Thread.Sleep(200)
        Loop While Now < until
        Return False
    End Function

    ''' <summary>First column of the first row; values are @p0, @p1, ...</summary>
    Public Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using conn As New MySqlConnection(ConnString), cmd As New MySqlCommand(sql, conn)
            conn.Open()
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A new empty folder under the test root, as the Windows path the program expects.</summary>
    Public Function NewFolder(ParamArray parts() As String) As String
        Dim f = Path.Combine({Root}.Concat(parts).ToArray())
        If Directory.Exists(f) Then Directory.Delete(f, True)
        Directory.CreateDirectory(f)
        Return f.Replace("/", "\")
    End Function

    ''' <summary>The windows of a type that are open now.</summary>
    Public Function OpenForms(Of T As Form)() As List(Of T)
        Return Ui(Function() Application.OpenForms.OfType(Of T).ToList())
    End Function
End Module

''' <summary>The program as My.Application starts it: FormStart as main form, shown.</summary>
Public Module TestProgram
    ''' <summary>Closes the running program (if any) and starts it anew, as a restart does.</summary>
    Public Function StartProgram() As FormStart
        Return Ui(Function()
                      CloseWindows(Of Form)()
                      If Global.ZalmeDor.My.MyProject.Forms.FormStart IsNot Nothing Then Global.ZalmeDor.My.MyProject.Forms.FormStart.Dispose()
                      Global.ZalmeDor.My.MyProject.Forms.FormStart = Nothing
                      Global.ZalmeDor.My.MyProject.Forms.FormStart.Show()
                      Return Global.ZalmeDor.My.MyProject.Forms.FormStart
                  End Function)
    End Function

    ''' <summary>Closes the open windows of a type, except the program and the UI thread's host.</summary>
    Public Sub CloseWindows(Of T As Form)()
        Ui(Sub()
               For Each f In Application.OpenForms.OfType(Of T).Where(Function(x) TypeOf x IsNot FormStart AndAlso x.ShowInTaskbar).ToList()
                   f.Dispose()
               Next
           End Sub)
    End Sub

    ''' <summary>The control of the window (at any depth) with this name or text.</summary>
    Public Function Find(Of T As Control)(parent As Control, nameOrText As String) As T
        Return Ui(Function() All(parent).OfType(Of T).FirstOrDefault(Function(c) c.Name = nameOrText OrElse c.Text = nameOrText))
    End Function

    Private Function All(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    ''' <summary>Clicks the control as a user does (a check box toggles, then Click is raised).</summary>
    Public Sub Click(c As Control)
        Ui(Sub() GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty}))
    End Sub

    ''' <summary>Selects the tab page the control is on, as a user does before using it.</summary>
    Public Sub ShowTab(c As Control)
        Ui(Sub()
               Dim page = c.Parent
               While page IsNot Nothing AndAlso TypeOf page IsNot TabPage
                   page = page.Parent
               End While
               If page IsNot Nothing Then CType(page.Parent, TabControl).SelectedTab = page
           End Sub)
    End Sub

    Private answered As Form

    ''' <summary>Clicks the answer's button (Yes, No, ...) in the message box that opened last.</summary>
    Public Sub Answer(result As DialogResult)
        Dim box As Form = Nothing
        Assert.True(WaitFor(Function()
                                box = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f IsNot answered)
                                Return box IsNot Nothing
                            End Function))
        Ui(Sub() All(box).OfType(Of Button).Single(Function(b) b.Text = result.ToString()).PerformClick())
        answered = box
    End Sub
End Module

''' <summary>The program's work as the tests look at it: timers, commands, booked orders, the stand-in's log.</summary>
Public Module ProgramSteps
    ''' <summary>Runs a timer's tick as its interval would.</summary>
    Public Sub Tick(timer As Windows.Forms.Timer)
        Ui(Sub() GetType(Windows.Forms.Timer).GetMethod("OnTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(timer, {EventArgs.Empty}))
    End Sub

    ''' <summary>Raises an IntraSell command as RequestCommandDirekt does.</summary>
    Public Sub Command(cmd As IntraSell_DLL.IntraSellCommand)
        Ui(Sub() IntraSell_Net_Base.RequestCommandDirekt(cmd))
    End Sub

    ''' <summary>What the stand-in kept for the platform since the log had length since.</summary>
    Public Function Received(platform As String, Optional since As Integer = 0) As String
        Dim f = Path.Combine(StubData, platform, "received.log")
        Return If(File.Exists(f), File.ReadAllText(f), "").Substring(since)
    End Function

    ''' <summary>How many order files the in folder's sibling (in, ok, nok) holds.</summary>
    Public Function Xmls(folderIn As String, sibling As String) As Integer
        Dim f = folderIn.Replace("\", "/").Replace("/in", "/" & sibling)
        Return If(Directory.Exists(f), Directory.GetFiles(f, "*.xml").Length, 0)
    End Function

    Public Function Nummer(woher As String) As Integer
        Return CInt(Scalar("SELECT Nummer FROM buchVorgang WHERE Typ = 'AU' AND Woher = @p0", woher))
    End Function

    Public Function Eigenschaft(nummer As Integer, name As String) As Object
        Return Scalar("SELECT Value FROM buchvorgaengeeigenschaften WHERE VorgangTyp = 'AU' AND Nummer = @p0 AND Name = @p1", nummer, name)
    End Function

    ''' <summary>Runs the program's file check (FormStart's TimerFileImport) until count files are in ok.</summary>
    Public Sub BookAll(form As FormStart, folderIn As String, count As Integer)
        Assert.True(WaitFor(Function()
                                form.FileImportChecks()
                                Return Xmls(folderIn, "ok") >= count
                            End Function))
    End Sub

    ''' <summary>Closes all open windows of a type (pop-ups are no taskbar windows, so a restart leaves them open).</summary>
    Public Sub CloseAll(Of T As Form)()
        Ui(Sub() OpenForms(Of T).ForEach(Sub(f) f.Dispose()))
    End Sub
End Module
