Imports IntraSell_DLL
Imports IntraSell_Net_Base

''' <summary>
''' The Lieferservice POS API plugin (tabs LS, LS#2, LS#3: InstanzNr "", "2", "3") against the platform
''' stand-in, reached through the TLS front for the hosts the code names.
''' </summary>
Public Class PosApiTests
    Implements IDisposable
    ' Restaurants and order ids of this run, so that orders and kept requests of other runs don't count.
    Private Shared ReadOnly RunId As String = Now.ToString("HHmmssfff")

    ''' <summary>
    ''' Each test starts with all three instances switched off in the settings, so only the
    ''' instances that a test switches on through Configure poll or answer. Dispose switches them
    ''' off again afterwards.
    ''' </summary>
    Public Sub New()
        Init()
        For Each nr In {"", "2", "3"}
            Settings.Write("bradavik_POSAPI_aktiv" & nr, False)
        Next
    End Sub

    ''' <summary>Sets up an instance for restaurant "r&lt;nr&gt;-&lt;run&gt;" on the 1.1 URL; returns its in folder.</summary>
    Private Function Configure(nr As String) As String
        ' The instance folder is made first, then its "in" subfolder. The subfolder's path is
        ' stored as the plugin's in folder. PollAndBook counts files in its "in" and "ok"
        ' siblings.
        NewFolder("ls" & nr)
        Dim folderIn = NewFolder("ls" & nr, "in")
        ' The same value serves as restaurant id and username. For instance "2" the Basic
        ' credentials become "r2-<run>:pw2", which is the form the test of instances 2 and 3
        ' rebuilds from Restaurant and "pw".
        Dim rest = Restaurant(nr)
        Settings.Write("bradavik_POSAPI_aktiv" & nr, True)
        Settings.Write("bradavik_POSAPI_sandbox" & nr, False)
        Settings.Write("bradavik_POSAPI_in" & nr, folderIn)
        Settings.Write("bradavik_POSAPI_restaurant_id" & nr, rest)
        Settings.Write("bradavik_POSAPI_restaurant_username" & nr, rest)
        Settings.Write("bradavik_POSAPI_restaurant_password" & nr, "pw" & nr)
        Settings.Write("bradavik_POSAPI_api_key" & nr, "key" & nr)
        ' This is the 1.1 pull URL with a <RestaurantId> placeholder. The poll test expects the
        ' request path "/1.1/orders/<restaurant>", so the placeholder is filled from the
        ' restaurant id.
        Settings.Write("bradavik_POSAPI_api_url" & nr, "https://pull-posapi.takeaway.com/1.1/orders/<RestaurantId>")
        Return folderIn
    End Function

    Private Function Restaurant(nr As String) As String
        Return "r" & nr & "-" & RunId
    End Function

    ''' <summary>Puts an order for the restaurant into the stand-in: a delivery with side dishes, or a paid pickup with a discount.</summary>
    Friend Shared Function PutOrderInto(folder As String, id As String, withSideDishes As Boolean) As String
        Dim order = If(withSideDishes,
            "{'id':'@id','orderKey':'K@id','publicReference':'P@id','restaurantId':'r1','platform':'Lieferando.at',
              'orderDate':'2026-12-15T17:00:00Z','requestedDeliveryTime':'2026-12-15T18:00:00Z','orderType':'delivery',
              'paymentMethod':'cash','isPaid':false,'remark':'Bitte läuten',
              'customer':{'name':'Anna Berger','companyName':'','phoneNumber':'+43 660 1234567','email':'anna@example.com',
                          'street':'Hauptstraße','streetNumber':'5','postalCode':'1010','city':'Wien','extraAddressInfo':'2. Stock'},
              'products':[{'id':'p1','count':2,'name':'Pizza Margherita','category':'Pizza','price':8.5,'remark':'gut durch',
                           'sideDishes':[{'name':'Oliven','price':1.0},{'name':'mit Knoblauch','price':0.5}]},
                          {'id':'d1','count':1,'name':'Cola','category':'Getränke','price':3.0}],
              'deliveryCosts':2.5,'totalDiscount':0,'totalPrice':25.5}",
            "{'id':'@id','orderKey':'K@id','publicReference':'P@id','restaurantId':'r1','platform':'Lieferando.at',
              'orderDate':'2026-12-15T17:05:00Z','requestedDeliveryTime':'ASAP','orderType':'pickup',
              'paymentMethod':'online','isPaid':true,'remark':'',
              'customer':{'name':'Bernd Huber','phoneNumber':'+43 660 7654321','email':'bernd@example.com',
                          'street':'','streetNumber':'','postalCode':'1020','city':'Wien'},
              'products':[{'id':'s1','count':1,'name':'Salat','category':'Salate','price':7.0}],
              'discounts':[{'name':'Gutschein','price':2.0}],'deliveryCosts':0,'totalDiscount':2.0,'totalPrice':5.0}")
        ' The restaurant's folder of a new run does not exist yet. CreateDirectory leaves an
        ' existing folder as it is.
        Directory.CreateDirectory(folder)
        ' The quotes are swapped first and then every "@id" gets the id. That fills id, orderKey
        ' ("K" & id) and publicReference alike.
        File.WriteAllText(Path.Combine(folder, id & ".json"), order.Replace("'", """").Replace("@id", id))
        ' The returned name is the id joined with the orderKey, so id "21" gives "21_K21". The
        ' tests look for "<name>.xml" in the ok folder and for the booked order whose Woher is
        ' "bradavikposapi:orderid:<name>".
        Return id & "_K" & id
    End Function

    Private Function PutOrder(nr As String, id As String, withSideDishes As Boolean) As String
        Return PutOrderInto(Path.Combine(StubData, "posapi", "orders", Restaurant(nr)), id, withSideDishes)
    End Function

    ''' <summary>Polls with the plugin's timer and books every converted file with the program's file check.</summary>
    Friend Shared Sub PollAndBook(form As FormStart, timer As Timer, folderIn As String, count As Integer)
        ' The wait counts files in both "in" and "ok", so the total reaches count however far
        ' booking has already got. After BookAll every file must be in "ok", so none may be left
        ' elsewhere.
        Tick(timer)
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") + Xmls(folderIn, "ok") = count))
        BookAll(form, folderIn, count)
        Assert.Equal(count, Xmls(folderIn, "ok"))
    End Sub

    ''' <summary>
    ''' Instances are switched off for the next test, and the order pop-ups that the booking opened
    ''' are closed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each nr In {"", "2", "3"}
            Settings.Write("bradavik_POSAPI_aktiv" & nr, False)
        Next
        CloseAll(Of PopUp)()
    End Sub

    <Fact>
    Public Sub SpeichernWritesTheInstanceKeysAktivVersionAndSandboxComeBackOnRestart()
        ' Instance 2 is stored as active with an id but no username. The box must show the id in
        ' place of the username.
        Settings.Write("bradavik_POSAPI_aktiv2", True)
        ' A stored restaurant id without username: the username is the id, in the box as in the settings.
        Settings.Write("bradavik_POSAPI_restaurant_id2", "4711")
        Settings.Write("bradavik_POSAPI_restaurant_username2", Nothing)
        Dim form = StartProgram()
        Dim ls2 = form.UcLieferservice_POSAPI2
        Assert.Equal("4711", Ui(Function() ls2.TextBoxUsername.Text))
        Dim folderIn = NewFolder("ls2-save", "in")
        Ui(Sub()
               ls2.TextBoxFolderIn.Text = folderIn
               ls2.TextBoxPassword.Text = "geheim"
               ls2.TextBoxAPIKEY.Text = "k-4711"
           End Sub)

        ' Save stores the typed values first. The radio button then switches the URL to 1.0, and
        ' the sandbox box is ticked. The click on the active box unticks it, because it was on.
        Click(ls2.ButtonSave)
        Click(ls2.rbVersion10)
        Click(ls2.CheckBoxSandbox)
        Click(ls2.CheckBoxAktiv)

        Assert.Equal("4711", Settings.Read("bradavik_POSAPI_restaurant_id2"))
        ' Instance 2's id must not leak into the keys of instance 1, which have no suffix.
        Assert.NotEqual("4711", Settings.Read("bradavik_POSAPI_restaurant_id"))
        Assert.Equal("https://posapi.takeaway.com/1.0/orders/<RestaurantId>", Settings.Read("bradavik_POSAPI_api_url2"))
        Assert.True(Settings.ReadBoolean("bradavik_POSAPI_sandbox2"))
        Assert.False(Settings.ReadBoolean("bradavik_POSAPI_aktiv2"))
        ' Switching the instance off stops its poll timer. The next click switches it on again and
        ' also sets the autostart variable.
        Assert.False(Ui(Function() ls2.TimerOnlineCheck.Enabled))
        Click(ls2.CheckBoxAktiv)
        Assert.True(Settings.ReadBoolean("bradavik_POSAPI_aktiv2"))
        Assert.Equal("true", FunctionsVars.VarValue("Online Bestellungen Lieferservice.at_autostart"))
        Assert.True(Directory.Exists(folderIn.Replace("\", "/")))

        ' A fresh start has to read every stored value back: the tab of instance 2, the four
        ' boxes, version 1.0, sandbox, active, and the running timer.
        form = StartProgram()
        ls2 = form.UcLieferservice_POSAPI2
        Assert.True(Ui(Function() form.TabControlPlugins.TabPages.Contains(form.TabPageLieferservicePOSAPI2)))
        Assert.Equal({"4711", "geheim", "k-4711", folderIn}, Ui(Function() {ls2.TextBoxUsername.Text, ls2.TextBoxPassword.Text, ls2.TextBoxAPIKEY.Text, ls2.TextBoxFolderIn.Text}))
        Assert.True(Ui(Function() ls2.rbVersion10.Checked AndAlso ls2.CheckBoxSandbox.Checked AndAlso ls2.CheckBoxAktiv.Checked AndAlso ls2.TimerOnlineCheck.Enabled))
        ' Going back to 1.1 writes the pull URL again in place of the 1.0 one.
        Click(ls2.rbVersion11)
        Assert.Equal("https://pull-posapi.takeaway.com/1.1/orders/<RestaurantId>", Settings.Read("bradavik_POSAPI_api_url2"))
    End Sub

    <Fact>
    Public Sub PollFetchesTwoOrdersConvertsAndBooksThemForInstance2()
        Dim folderIn = Configure("2")
        ' The username here differs from the restaurant id. The Authorization header must
        ' therefore be built from the username and "pw2", while the path still carries the
        ' restaurant id.
        Settings.Write("bradavik_POSAPI_restaurant_username2", "kasse@example.com")
        Dim withSides = PutOrder("2", "2" & RunId & "1", True)
        Dim pickup = PutOrder("2", "2" & RunId & "2", False)
        Dim since = Received("posapi").Length
        Dim form = StartProgram()

        PollAndBook(form, form.UcLieferservice_POSAPI2.TimerOnlineCheck, folderIn, 2)

        Dim request = Received("posapi", since)
        Assert.Contains($"GET /1.1/orders/{Restaurant("2")}{vbLf}Authorization: Basic {Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("kasse@example.com:pw2"))}{vbLf}Host: pull-posapi.takeaway.com{vbLf}Apikey: key2", request)
        ' The plugin keeps the raw reply in this file, and it must hold both orders fetched in the
        ' one poll.
        Assert.Equal(2, Newtonsoft.Json.Linq.JArray.Parse(File.ReadAllText("bradavik_tmp.json")).Count)
        For Each name In {withSides, pickup}
            Assert.True(File.Exists(Path.Combine(folderIn.Replace("\", "/").Replace("/in", "/ok"), name & ".xml")))
        Next
        Dim n = Nummer("bradavikposapi:orderid:" & withSides)
        Assert.Equal("bradavikposapi", Scalar("SELECT System FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n))
        Assert.Equal("Zustellung", Scalar("SELECT TransportMethode FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n))
        Assert.Equal(25.5D, CDec(Scalar("SELECT SummeBrutto FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n)))
        ' The product remark goes in parentheses after the name. Side dish "Oliven" is booked as
        ' "extra Oliven", while "mit Knoblauch" keeps its text. The delivery cost becomes a last
        ' "Zustellgebühr" line.
        Assert.Equal("Pizza Margherita (gut durch)|extra Oliven|mit Knoblauch|Cola|Zustellgebühr",
                     Scalar("SELECT GROUP_CONCAT(Bezeichnung ORDER BY ID SEPARATOR '|') FROM `buchvorgang-artikel` WHERE Typ = 'AU' AND Nummer = @p0", n))
        ' Orders of instance 2 are tagged with its number, which is what later answers use to pick
        ' that instance's settings.
        Assert.Equal("2", Eigenschaft(n, "ZalmeDor:InstanzNr"))
        Dim p = Nummer("bradavikposapi:orderid:" & pickup)
        Assert.Equal("Abholung", Scalar("SELECT TransportMethode FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", p))
        Assert.Equal(5D, CDec(Scalar("SELECT SummeBrutto FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", p)))
        Assert.Equal("2", Eigenschaft(p, "ZalmeDor:InstanzNr"))
    End Sub

    <Fact>
    Public Sub StatusAndInfoCommandsGoToTheStandInAndTheReplyIsStored()
        Dim folderIn = Configure("")
        Dim name = PutOrder("", "0" & RunId & "1", True)
        Dim form = StartProgram()
        PollAndBook(form, form.UcLieferservice_POSAPI1.TimerOnlineCheck, folderIn, 1)
        Dim n = Nummer("bradavikposapi:orderid:" & name)
        Dim since = Received("posapi").Length

        ' Status KUECHE must go out as "kitchen" with the order's id and key. It is sent twice,
        ' once to the pull host and once to the plain API host, both with the key of instance 1.
        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "KUECHE", .command = IntraSellCommands.Status})
        ' The expected time is taken between the two commands, less one second, and the range
        ' allows one minute. For example, if "before" is 30:00 after now, any time up to 31:00
        ' after now passes. Info "30" is read as minutes ahead, in UTC.
        Dim before = Now.AddMinutes(30).ToUniversalTime().AddSeconds(-1)
        Command(New IntraSellVorgangInfoCommand With {.Typ = "AU", .Nummer = n, .Info = "30"})

        Dim sent = Received("posapi", since)
        Dim status = $"{{""id"":""0{RunId}1"", ""status"":""kitchen"", ""key"":""K0{RunId}1"", ""text"":""Order Status KUECHE""}}"
        Assert.Contains($"Host: pull-posapi.takeaway.com{vbLf}Apikey: key{vbLf}{status}", sent)
        Assert.Contains($"Host: posapi.takeaway.com{vbLf}Apikey: key{vbLf}{status}", sent)
        Dim info = Text.RegularExpressions.Regex.Match(sent, $"""id"":""0{RunId}1"", ""status"":""confirmed_change_delivery_time"", ""key"":""K0{RunId}1"", ""text"":""[^""]*"", ""changedDeliveryTime"":""([^""]+)""")
        Dim changed = DateTime.ParseExact(info.Groups(1).Value, "yyyy-MM-ddTHH:mm:ss+00:00", Globalization.CultureInfo.InvariantCulture)
        Assert.InRange(changed, before, before.AddMinutes(1))
        Assert.Equal("Lieferservice POSAPI SetOrderStatus OK", Eigenschaft(n, "Send order status bradavikposapi"))
        Assert.Equal("Lieferservice POSAPI SetOrderStatus OK", Eigenschaft(n, "Send order info bradavikposapi"))
    End Sub

    <Fact>
    Public Sub StatusMappingAndAnUnmappedStatusSendsNothing()
        Dim folderIn = Configure("")
        Dim name = PutOrder("", "0" & RunId & "2", False)
        Dim form = StartProgram()
        PollAndBook(form, form.UcLieferservice_POSAPI1.TimerOnlineCheck, folderIn, 1)
        Dim n = Nummer("bradavikposapi:orderid:" & name)

        ' Each pair is a program status and the API status it must map to. NEU and abgeschlossen
        ' both give "printed", ANGENOMMEN gives "in_delivery", ZUGESTELLT gives "delivered" and
        ' storniert gives "error".
        For Each pair In {"NEU:printed", "abgeschlossen:printed", "ANGENOMMEN:in_delivery", "ZUGESTELLT:delivered", "storniert:error"}.Select(Function(x) x.Split(":"c))
            Dim since = Received("posapi").Length
            Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = pair(0), .command = IntraSellCommands.Status})
            Assert.Contains($"""id"":""0{RunId}2"", ""status"":""{pair(1)}""", Received("posapi", since))
        Next
        Scalar("DELETE FROM buchvorgaengeeigenschaften WHERE VorgangTyp = 'AU' AND Nummer = @p0 AND Name = 'Send order status bradavikposapi'", n)
        Dim before = Received("posapi").Length

        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "IN ARBEIT", .command = IntraSellCommands.Status})

        Assert.DoesNotContain($"0{RunId}2", Received("posapi", before))
        Assert.Null(Eigenschaft(n, "Send order status bradavikposapi"))
        Assert.Contains("IN ARBEIT", CStr(Eigenschaft(n, "ZalmeDor:CommandRequestHandler")))
    End Sub

    <Fact>
    Public Sub OrdersOfInstances2And3AreTaggedOnlyInstance2IsAnsweredWithItsOwnSettings()
        Configure("")
        Dim in2 = Configure("2")
        Dim in3 = Configure("3")
        Dim second = PutOrder("2", "2" & RunId & "1", False)
        Dim third = PutOrder("3", "3" & RunId & "1", False)
        Dim form = StartProgram()
        PollAndBook(form, form.UcLieferservice_POSAPI2.TimerOnlineCheck, in2, 1)
        PollAndBook(form, form.UcLieferservice_POSAPI3.TimerOnlineCheck, in3, 1)
        Dim n2 = Nummer("bradavikposapi:orderid:" & second)
        Dim n3 = Nummer("bradavikposapi:orderid:" & third)
        Dim since = Received("posapi").Length

        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n2, .Status = "ZUGESTELLT", .command = IntraSellCommands.Status})
        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n3, .Status = "ZUGESTELLT", .command = IntraSellCommands.Status})

        Assert.Equal("3", Eigenschaft(n3, "ZalmeDor:InstanzNr"))
        Dim sent = Received("posapi", since)
        ' The order of instance 2 must carry the username "r2-<run>", password "pw2" and key
        ' "key2". The order of instance 3, although tagged "3", is answered with the settings of
        ' instance 1. Item2 split at "_" gives back the order id.
        For Each expected In {("2", second), ("", third)}
            Assert.Contains($"Authorization: Basic {Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(Restaurant(expected.Item1) & ":pw" & expected.Item1))}{vbLf}Host: pull-posapi.takeaway.com{vbLf}Apikey: key{expected.Item1}{vbLf}{{""id"":""{expected.Item2.Split("_"c)(0)}"", ""status"":""delivered""", sent)
        Next
    End Sub

    <Fact>
    Public Sub TestConfirmSendsAnEmptyStatusToTheSandboxAndToPosapi()
        Configure("")
        Dim form = StartProgram()
        Dim since = Received("posapi").Length

        Click(form.UcLieferservice_POSAPI1.ButtonConfirm)

        ' The confirm test uses fixed test credentials and key, not the configured ones, and sends
        ' an all-empty status. The same request must reach both the sandbox host and the plain API
        ' host, and the sandbox box ends up ticked.
        Dim sandbox = $"POST /1.0/status{vbLf}Authorization: Basic {Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("test-username-123:test-password-123"))}{vbLf}Host: @host{vbLf}Apikey: abc123{vbLf}{{""id"":"""", ""status"":"""", ""key"":"""", ""text"":""""}}"
        Dim sent = Received("posapi", since)
        Assert.Contains(sandbox.Replace("@host", "sandbox-pull-posapi.takeaway.com"), sent)
        Assert.Contains(sandbox.Replace("@host", "posapi.takeaway.com"), sent)
        Assert.True(Ui(Function() form.UcLieferservice_POSAPI1.CheckBoxSandbox.Checked))
    End Sub
End Class
