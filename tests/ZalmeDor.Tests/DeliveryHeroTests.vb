Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports ZalmeDor.Tests.PosApiTests

''' <summary>The DeliveryHero POS plugin against the plugin service's stand-in (its URL, or the sandbox https://localhost:44398/).</summary>
Public Class DeliveryHeroTests
    Implements IDisposable
    ''' <summary>
    ''' Construction time to the millisecond; it makes remote ids and tokens of each run unique.
    ''' </summary>
    Private ReadOnly RunId As String = Now.ToString("HHmmssfff")

    ''' <summary>
    ''' Dispose right after Init resets the plugin settings and closes popups, so each test starts
    ''' inactive and without sandbox.
    ''' </summary>
    Public Sub New()
        Init()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Settings.Write("DeliveryHero_POSPLUGIN_aktiv", False)
        Settings.Write("DeliveryHero_POSPLUGIN_sandbox", False)
        CloseAll(Of PopUp)()
    End Sub

    ''' <summary>An active plugin on the stand-in for remote id dh-&lt;run&gt;; returns its in folder (ending in "\").</summary>
    Private Function Configure() As String
        NewFolder("dh")
        ' The in folder keeps a trailing backslash, as it is stored in the settings.
        Dim folderIn = NewFolder("dh", "in") & "\"
        Settings.Write("DeliveryHero_POSPLUGIN_aktiv", True)
        Settings.Write("DeliveryHero_POSPLUGIN_in", folderIn)
        Settings.Write("DeliveryHero_POSPLUGIN_restaurant_id", "dh-" & RunId)
        Settings.Write("DeliveryHero_POSPLUGIN_restaurant_username", "mjam-user")
        Settings.Write("DeliveryHero_POSPLUGIN_restaurant_password", "mjam-pw")
        Settings.Write("DeliveryHero_POSPLUGIN_api_url", StubUrl & "/DeliveryHeroPOSPlugin/")
        Return folderIn
    End Function

    ''' <summary>
    ''' Puts an order into the stand-in: a delivery with choices, toppings, two fees and a discount
    ''' (total 30.00), or a paid pickup order.
    ''' </summary>
    Private Function PutOrder(remoteId As String, token As String, delivery As Boolean) As String
        ' Delivery: products 2 × (9.50 + 2.00 + 1.00 + 0.50) + 2.50 = 28.50, fees 2.50 + 1.00 =
        ' 3.50, minus the 2.00 discount gives 30.00; the 1.00 Delivery Fee Discount is not
        ' subtracted.
        Dim order = If(delivery,
            "{'token':'@id','code':'C@id','createdAt':'2026-12-15T17:00:00Z','expeditionType':'delivery',
              'platformRestaurant':{'id':'dh-rest'},'localInfo':{'platform':'Mjam'},
              'payment':{'remoteCode':'R@id','type':'cash','requiredMoneyChange':'50.00'},
              'customer':{'firstName':'Clara','lastName':'Maier','mobilePhone':'+43 664 1112233','email':'clara@example.com'},
              'delivery':{'address':{'street':'Ringstraße','number':'12','postcode':'1010','district':'Innere Stadt','city':'Wien',
                                     'entrance':'A','floor':'3','flatNumber':'7','deliveryInstructions':' Code 1234'},
                          'expectedDeliveryTime':'2026-12-15T18:00:00Z'},
              'comments':{'customerComment':'Bitte klingeln.'},
              'products':[{'id':'pz1','quantity':2,'name':'Pizza Diavola','comment':'scharf','unitPrice':'9.50','categoryName':'Pizza',
                           'selectedChoices':[{'name':'Großer Boden','price':'2.00'}],
                           'selectedToppings':[{'name':'Extra Käse','price':'1.00'},{'name':'mit Zwiebeln','price':'0.50'}]},
                          {'id':'dr1','quantity':1,'name':'Mineral','unitPrice':'2.50','categoryName':'Getränke','selectedChoices':[],'selectedToppings':[]}],
              'discounts':[{'name':'10% Aktion','amount':'2.00'},{'name':'Delivery Fee Discount','amount':'1.00'}],
              'price':{'subTotal':'28.50','deliveryFees':[{'name':'Liefergebühr','value':2.5},{'name':'Kleinbestellzuschlag','value':1.0}],'grandTotal':'30.00'}}",
            "{'token':'@id','code':'C@id','createdAt':'2026-12-15T17:10:00Z','expeditionType':'pickup',
              'platformRestaurant':{'id':'dh-rest'},'localInfo':{'platform':'Foodora'},'payment':{'remoteCode':'R@id','type':'paid'},'delivery':null,
              'customer':{'firstName':'Dora','lastName':'Wagner','mobilePhone':'+43 664 4445566','email':'dora@example.com'},
              'pickup':{'pickupTime':'2026-12-15T17:40:00Z'},'comments':{'customerComment':''},
              'products':[{'id':'sl1','quantity':1,'name':'Caesar Salad','unitPrice':'8.90','categoryName':'Salate'}],
              'discounts':[],'price':{'subTotal':'8.90','deliveryFees':[],'grandTotal':'8.90'}}")
        Dim folder = Path.Combine(StubData, "deliveryhero", "orders", remoteId)
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, token & ".json"), order.Replace("'", """").Replace("@id", token))
        ' Both orders get the same Woher prefix, although the pickup's localInfo names another
        ' platform.
        Return "mjam:orderid:" & token
    End Function

    <Fact>
    Public Sub SettingsSavedAndReadBackAktivAndSandboxSwitchesTheUrl()
        Settings.Write("DeliveryHero_POSPLUGIN_aktiv", True)
        Dim form = StartProgram()
        Dim dh = form.UcDeliveryHeroPOSPlugin1
        Dim folderIn = NewFolder("dh-save", "in") & "\"
        Ui(Sub()
               dh.TextBoxFolderIn.Text = folderIn
               dh.TextBoxRemoteId.Text = "dh-save"
               dh.MjamUsername.Text = "u-save"
               dh.MjamPassword.Text = "p-save"
           End Sub)

        ' Saving writes folder, remote id, user and password, and creates the ok folder beside in.
        Click(dh.ButtonSave)
        ' Checking sandbox switches the API URL to the local sandbox address and stores the flag.
        Click(dh.CheckBoxSandbox)
        Assert.Equal("https://localhost:44398/", Settings.Read("DeliveryHero_POSPLUGIN_api_url"))
        Assert.True(Settings.ReadBoolean("DeliveryHero_POSPLUGIN_sandbox"))
        ' Unchecking puts the default vendor URL back into the box and clears the flag.
        Click(dh.CheckBoxSandbox)
        Assert.Equal("https://www.vendor.example/DeliveryHeroPOSPlugin/", Ui(Function() dh.TextBoxAPIUrl.Text))
        Assert.False(Settings.ReadBoolean("DeliveryHero_POSPLUGIN_sandbox"))
        ' Aktiv off also stops the polling timer.
        Click(dh.CheckBoxAktiv)
        Assert.False(Settings.ReadBoolean("DeliveryHero_POSPLUGIN_aktiv"))
        Assert.False(Ui(Function() dh.TimerOnlineCheck.Enabled))
        Click(dh.CheckBoxAktiv)
        Assert.True(Settings.ReadBoolean("DeliveryHero_POSPLUGIN_aktiv"))

        ' A second start reads every saved value back, with Aktiv and the timer on and sandbox
        ' off.
        form = StartProgram()
        dh = form.UcDeliveryHeroPOSPlugin1
        Assert.Equal({folderIn, "dh-save", "u-save", "p-save"}, Ui(Function() {dh.TextBoxFolderIn.Text, dh.TextBoxRemoteId.Text, dh.MjamUsername.Text, dh.MjamPassword.Text}))
        Assert.True(Ui(Function() dh.CheckBoxAktiv.Checked AndAlso dh.TimerOnlineCheck.Enabled AndAlso Not dh.CheckBoxSandbox.Checked))
        Assert.True(Directory.Exists(folderIn.Replace("\", "/").Replace("/in/", "/ok/")))
    End Sub

    <Fact>
    Public Sub PollBooksADeliveryOrderWithChoicesToppingsFeesAndDiscount()
        Dim folderIn = Configure()
        Dim woher = PutOrder("dh-" & RunId, "D" & RunId, True)
        Dim form = StartProgram()
        Dim since = Received("deliveryhero").Length

        ' Runs the timer's poll and books the one expected order.
        PollAndBook(form, form.UcDeliveryHeroPOSPlugin1.TimerOnlineCheck, folderIn, 1)

        ' The order is fetched by remote id and token, with Basic authentication built from user
        ' and password.
        Assert.Contains($"GET /DeliveryHeroPOSPlugin/order/dh-{RunId}/D{RunId}{vbLf}Authorization: Basic {Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("mjam-user:mjam-pw"))}", Received("deliveryhero", since))
        Dim n = Nummer(woher)
        ' The customer comment and the address's delivery instructions are joined into the note;
        ' the leading space of " Code 1234" separates them.
        Assert.Equal({"mjam", "Zustellung", "Bitte klingeln. Code 1234"},
                     {Scalar("SELECT System FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n), Scalar("SELECT TransportMethode FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n), Scalar("SELECT Notiz FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n)})
        ' Choices and toppings get "extra", except the topping "mit Zwiebeln"; both fees become
        ' one Zustellgebühr line and the Delivery Fee Discount gets none. Normalize makes umlauts
        ' compare alike however the database returns them.
        Assert.Equal("Pizza Diavola (scharf)|extra Großer Boden|extra Extra Käse|mit Zwiebeln|Mineral|10% Aktion|Zustellgebühr",
                     CStr(Scalar("SELECT GROUP_CONCAT(Bezeichnung ORDER BY ID SEPARATOR '|') FROM `buchvorgang-artikel` WHERE Typ = 'AU' AND Nummer = @p0", n)).Normalize())
        ' 3.5 = 2.5 + 1.0, the two delivery fees.
        Assert.Equal(3.5D, CDec(Scalar("SELECT Preis_Brutto FROM `buchvorgang-artikel` WHERE Typ = 'AU' AND Nummer = @p0 AND Bezeichnung = 'Zustellgebühr'", n)))
        Assert.Equal(-2D, CDec(Scalar("SELECT Preis_Brutto FROM `buchvorgang-artikel` WHERE Typ = 'AU' AND Nummer = @p0 AND Bezeichnung = '10% Aktion'", n)))
        ' 28.50 + 3.50 − 2.00 = 30.00, the order's grandTotal.
        Assert.Equal(30D, CDec(Scalar("SELECT SummeBrutto FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n)))
        Assert.Contains("<totaldiscount>0</totaldiscount>", File.ReadAllText(folderIn.Replace("\", "/").Replace("/in/", "/ok/") & "D" & RunId & ".xml"))
        ' Entrance, floor and flat number are appended to street and number.
        Assert.Equal("Ringstraße 12, Eingang: A, Stock: 3, Tür: 7", CStr(Scalar("SELECT a.Adresse FROM ofAdressen a JOIN buchVorgang v ON v.KundNr = a.IDNR WHERE v.Typ = 'AU' AND v.Nummer = @p0", n)).Normalize())
    End Sub

    <Fact>
    Public Sub SandboxDownloadBooksAPickupOrderAndDoesNotFetchItAgain()
        Dim folderIn = Configure()
        ' Sandbox orders live under remote id "test"; leftovers of earlier runs are removed so
        ' that only this order is listed.
        Dim sandboxOrders = Path.Combine(StubData, "deliveryhero", "orders", "test")
        If Directory.Exists(sandboxOrders) Then Directory.Delete(sandboxOrders, True)
        Dim woher = PutOrder("test", "S" & RunId, False)
        Dim form = StartProgram()
        Dim dh = form.UcDeliveryHeroPOSPlugin1
        Click(dh.CheckBoxSandbox)
        Dim since = Received("deliveryhero").Length

        Click(dh.ButtonTestDownload)
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") = 1))
        Click(dh.ButtonTestDownload)
        ' The second download lists again; waiting for two list requests makes sure it finished
        ' before counting.
        Assert.True(WaitFor(Function() Received("deliveryhero", since).Split({vbLf}, StringSplitOptions.None).Count(Function(l) l = "GET /order/test") = 2))
        Ui(Sub() form.FileImportChecks())

        ' The order itself was fetched only once, so an order already downloaded isn't fetched
        ' again.
        Assert.Equal(1, Received("deliveryhero", since).Split({vbLf}, StringSplitOptions.None).Count(Function(l) l = $"GET /order/test/S{RunId}"))
        Dim n = Nummer(woher)
        Assert.Equal("Abholung", Scalar("SELECT TransportMethode FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n))
        ' The paid pickup is booked as paid, with total 8.9.
        Assert.Equal(True, CBool(Scalar("SELECT Bezahlt FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n)))
        Assert.Equal(8.9D, CDec(Scalar("SELECT SummeBrutto FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n)))
    End Sub

    <Fact>
    Public Sub StatusAndInfoGoThroughSetOrderStatusAnUnmappedStatusSendsNothing()
        Dim folderIn = Configure()
        ' The "#" in the password has to arrive URL-escaped as %23 in the status path.
        Settings.Write("DeliveryHero_POSPLUGIN_restaurant_password", "mjam#pw")
        Dim woher = PutOrder("dh-" & RunId, "E" & RunId, False)
        Dim form = StartProgram()
        PollAndBook(form, form.UcDeliveryHeroPOSPlugin1.TimerOnlineCheck, folderIn, 1)
        Dim n = Nummer(woher)
        Dim since = Received("deliveryhero").Length

        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "ANGENOMMEN", .command = IntraSellCommands.Status})
        Command(New IntraSellVorgangInfoCommand With {.Typ = "AU", .Nummer = n, .Info = "20"})
        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "KUECHE", .command = IntraSellCommands.Status})

        Dim url = $"POST /DeliveryHeroPOSPlugin/postOrderStatusDeliveryHero/dh-{RunId}/username/mjam-user/password/mjam%23pw/remoteOrder/E{RunId}"
        Dim sent = Received("deliveryhero", since).Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.StartsWith("POST ")).ToList()
        ' Only two POSTs: ANGENOMMEN is sent as order_picked_up with delivery time 0, the info 20
        ' as order_accepted with 20, and KUECHE sends nothing.
        Assert.Equal({url & "/status/order_picked_up/deliveryTime/0", url & "/status/order_accepted/deliveryTime/20"}, sent)
        Assert.Equal($"DeliveryHeroPOSPluginClient POSAPI SetOrderStatus OK{{""remoteId"":""dh-{RunId}"",""remoteOrder"":""E{RunId}"",""status"":""order_picked_up"",""deliveryTime"":""0""}}",
                     Eigenschaft(n, "Send order status mjam"))
        Assert.Contains("order_accepted", CStr(Eigenschaft(n, "Send order info mjam")))
    End Sub
End Class
