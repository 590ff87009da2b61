Imports IntraSell_DLL
Imports IntraSell_Net_Base

''' <summary>
''' Steps shared by the tests of the platform plugins that poll the platform stand-in (AppSmart,
''' HungryLama, eCaupo, APro, TalleLor, DeinRestaurant): orders put into the stand-in, the requests it
''' kept, the booked orders.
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
        CloseAll(Of PopUp)()
    End Sub

    ''' <summary>Puts one order file into the stand-in's orders of the platform.</summary>
    Protected Shared Sub PutOrder(platform As String, fileName As String, text As String)
        Dim folder = Path.Combine(StubData, platform, "orders")
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, fileName), text)
    End Sub

    ''' <summary>Columns of the booked order, joined with "|".</summary>
    Protected Shared Function Vorgang(woher As String, columns As String) As String
        Return CStr(Scalar($"SELECT CONCAT_WS('|', {columns}) FROM buchVorgang WHERE Typ = 'AU' AND Woher = @p0", woher))
    End Function

    ''' <summary>The booked order's article names in order, joined with "|".</summary>
    Protected Shared Function Artikel(woher As String) As String
        Return CStr(Scalar("SELECT GROUP_CONCAT(a.Bezeichnung ORDER BY a.ID SEPARATOR '|') FROM `buchvorgang-artikel` a JOIN buchVorgang v USING (Typ, Nummer) WHERE v.Woher = @p0", woher))
    End Function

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
