Imports IntraSell_DLL
Imports IntraSell_Net_Base

''' <summary>
''' Steps shared by the tests of the platform plugins that poll the platform stand-in (AppSmart,
''' HungryLama, eCaupo, APro, TalleLor, DeinRestaurant): orders put into the stand-in, the requests it
''' kept, the program's timers and IntraSell's commands, the booked orders and their properties.
''' </summary>
Public MustInherit Class PlatformTest
    Implements IDisposable
    ' Part of every order id, so that orders and kept requests of earlier tests and runs don't count.
    Protected ReadOnly RunId As String = Now.ToString("HHmmssfff")

    Protected Sub New()
        Init()
    End Sub

    ''' <summary>Closes the pop-ups of the orders booked, which the program leaves open.</summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Ui(Sub()
               For Each p In Application.OpenForms.OfType(Of IntraSell_Net_Base.PopUp).ToList()
                   p.Dispose()
               Next
           End Sub)
    End Sub

    ''' <summary>Puts one order file into the stand-in's orders of the platform.</summary>
    Protected Shared Sub PutOrder(platform As String, fileName As String, text As String)
        Dim folder = Path.Combine(StubData, platform, "orders")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, fileName), text)
    End Sub

    ''' <summary>What the stand-in kept for the platform since the log had length since.</summary>
    Protected Shared Function Received(platform As String, Optional since As Integer = 0) As String
        Dim f = Path.Combine(StubData, platform, "received.log")
        Return If(File.Exists(f), File.ReadAllText(f), "").Substring(since)
    End Function

    ''' <summary>Runs a timer's tick as its interval would.</summary>
    Protected Shared Sub Tick(timer As Timer)
        Ui(Sub() GetType(Timer).GetMethod("OnTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(timer, {EventArgs.Empty}))
    End Sub

    ''' <summary>How many order files the in folder's sibling (in, ok, nok) holds.</summary>
    Protected Shared Function Xmls(folderIn As String, sibling As String) As Integer
        Dim f = folderIn.Replace("\", "/").Replace("/in", "/" & sibling)
        Return If(Directory.Exists(f), Directory.GetFiles(f, "*.xml").Length, 0)
    End Function

    ''' <summary>Runs the program's file check (FormStart's TimerFileImport) until count files are in ok.</summary>
    Protected Shared Sub BookAll(form As FormStart, folderIn As String, count As Integer)
        Assert.True(WaitFor(Function()
                                form.FileImportChecks()
                                Return Xmls(folderIn, "ok") >= count
                            End Function))
    End Sub

    Protected Shared Function Nummer(woher As String) As Integer
        Return CInt(Scalar("SELECT Nummer FROM buchVorgang WHERE Typ = 'AU' AND Woher = @p0", woher))
    End Function

    ''' <summary>Columns of the booked order, joined with "|".</summary>
    Protected Shared Function Vorgang(woher As String, columns As String) As String
        Return CStr(Scalar($"SELECT CONCAT_WS('|', {columns}) FROM buchVorgang WHERE Typ = 'AU' AND Woher = @p0", woher))
    End Function

    ''' <summary>The booked order's article names in order, joined with "|".</summary>
    Protected Shared Function Artikel(woher As String) As String
        Return CStr(Scalar("SELECT GROUP_CONCAT(a.Bezeichnung ORDER BY a.ID SEPARATOR '|') FROM `buchvorgang-artikel` a JOIN buchVorgang v USING (Typ, Nummer) WHERE v.Woher = @p0", woher))
    End Function

    Protected Shared Function Eigenschaft(nummer As Integer, name As String) As Object
        Return Scalar("SELECT Value FROM buchvorgaengeeigenschaften WHERE VorgangTyp = 'AU' AND Nummer = @p0 AND Name = @p1", nummer, name)
    End Function

    ''' <summary>Raises an IntraSell command as RequestCommandDirekt does.</summary>
    Protected Shared Sub Command(cmd As IntraSellCommand)
        Ui(Sub() ModuleGlobal.RequestCommandDirekt(cmd))
    End Sub

    ''' <summary>Clicks the button and picks the file in the open-file dialog it shows (Mono's: "Open", a file name box).</summary>
    Protected Shared Sub ChooseFile(button As Button, file As String)
        ShowTab(button)
        Ui(Sub() button.BeginInvoke(Sub() button.PerformClick()))
        Dim dialog = Function() Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Text = "Open")
        Assert.True(WaitFor(Function() dialog() IsNot Nothing))
        Ui(Sub()
               dialog().Controls.OfType(Of ComboBox).Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
               Find(Of Button)(dialog(), "Open").PerformClick()
           End Sub)
    End Sub

    Protected Shared Function Basic(user As String, password As String) As String
        Return "Basic " & Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(user & ":" & password))
    End Function
End Class
