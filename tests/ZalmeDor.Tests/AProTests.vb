Imports IntraSell_DLL

''' <summary>The APro plugin (tab APro) against the platform stand-in.</summary>
Public Class AProTests
    Inherits PlatformTest

    ''' <summary>
    ''' The in folder the plugin writes converted orders to; the tests count XML files in its
    ''' sibling ok folder to know an order went through, and saving creates a nok folder beside it.
    ''' </summary>
    Private ReadOnly folderIn As String
    Private ReadOnly url As String = StubUrl & "/apro/api/v1/order/state/pending"

    ''' <summary>
    ''' Each test starts with the plugin active, writing into a fresh in folder, with a key that
    ''' carries RunId so that the request log of this run can be told from earlier ones.
    ''' </summary>
    Public Sub New()
        NewFolder("apro")
        folderIn = NewFolder("apro", "in")
        Settings.Write("APro_aktiv", True)
        Settings.Write("APro_in", folderIn & "\")
        Settings.Write("APro_api_key", "key-" & RunId)
        Settings.Write("APro_api_url", url)
    End Sub

    Public Overrides Sub Dispose()
        ' Turns the plugin off again so that later tests starting the program don't poll with this
        ' test's settings.
        Settings.Write("APro_aktiv", False)
        MyBase.Dispose()
    End Sub

    ''' <summary>An APro order: a delivery to an address, not paid, with a feature; or a paid pickup for a nickname, pre-ordered.</summary>
    Private Shared Function Order(id As String, delivery As Boolean) As String
        ' Both orders are written with single quotes for readability; the Replace below turns them
        ' into JSON quotes, so no value may hold a real apostrophe. Delivery total: 2 × (9.50 +
        ' 1.00 feature) = 21.00; pickup: 1 × 9.90.
        Dim json = If(delivery,
            "{'orderID':'@id','locationName':'Pizzeria Test','metaData':{'appDetails':{'appName':'APro App'}},'note':'NICHT BEZAHLT, bitte klingeln',
              'hasPaymentDetails':false,'hasNickname':false,'telephone':'0664 1234567',
              'address':{'Company':'','FirstName':'Anna','LastName':'Berger','PhoneNo':'0664 1234567','Street':'Graben','LocationInfo':'12','Zip':'1010','City':'Wien','name':'Innere Stadt'},
              'dateTime':1774026300000,'preOrderTime':0,'takeaway':false,'orderType':8,
              'entries':[{'productID':'101','amount':2,'productName':'Pizza Diavola','note':'','price':'9.50',
                          'features':[{'id':'f1','feature':'Extra','value':'Oliven','price':'1.00'}]}],'totalPrice':'21.00'}",
            "{'orderID':'@id','locationName':'Pizzeria Test','metaData':{'appDetails':{'appName':'APro App'}},'note':'BEREITS BEZAHLT',
              'hasPaymentDetails':false,'hasNickname':true,'nickname':'Karli','telephone':'0676 7654321','address':{},'formattedAddress':'Herrengasse 3\r8010 Graz',
              'dateTime':1774094400000,'preOrderTime':1774103400000,'takeaway':true,'orderType':4,
              'entries':[{'productID':'205','amount':1,'productName':'Lasagne','note':' (ohne Zwiebel)','price':'9.90'}],'totalPrice':'9.90'}")
        Return json.Replace("'", """").Replace("@id", id)
    End Function

    ''' <summary>Puts the two orders into the stand-in; the program's file check downloads, converts and books them at once.</summary>
    Private Function PollAndBook(form As FormStart) As String()
        ' The leading 1 and 2 keep the two ids apart within one run, and RunId keeps them apart
        ' across runs.
        Dim ids = {"1" & RunId, "2" & RunId}
        PutOrder("apro", ids(0) & ".json", Order(ids(0), True))
        PutOrder("apro", ids(1) & ".json", Order(ids(1), False))
        ' FileImportChecks runs on the UI thread, hence Ui; the wait needs both converted files to
        ' have reached ok.
        Ui(Sub() form.FileImportChecks())
        Assert.True(WaitFor(Function() Xmls(folderIn, "ok") = 2))
        Return ids
    End Function

    <Fact>
    Public Sub SpeichernWritesTheKeysTheyComeBackOnRestartAktivSwitches()
        ' A Nothing key and an empty URL both count as missing, and the control then shows its
        ' designer defaults.
        Settings.Write("APro_api_key", Nothing)
        Settings.Write("APro_api_url", "")
        Dim form = StartProgram()
        Dim uc = form.UcAPro1
        ' A missing key or URL keeps the designer's.
        Assert.Equal({"YOUR-API-KEY", "https://my.apro.at/api/v1/order/state/pending"}, Ui(Function() {uc.TextBoxAPIKEY.Text, uc.TextBoxAPIURL.Text}))

        Ui(Sub()
               uc.TextBoxAPIKEY.Text = "k-4711"
               uc.TextBoxAPIURL.Text = url
           End Sub)
        ' Saving writes key, URL and in folder and creates the nok folder beside in, all checked
        ' below.
        Click(uc.ButtonSave)

        Assert.Equal({"k-4711", url, folderIn & "\"}, {"api_key", "api_url", "in"}.Select(Function(k) Settings.Read("APro_" & k)))
        Assert.True(Directory.Exists(folderIn.Replace("\", "/").Replace("/in", "/nok")))
        ' A second start must read every saved value back into the boxes and keep Aktiv checked.
        form = StartProgram()
        uc = form.UcAPro1
        Assert.Equal({"k-4711", url, folderIn & "\"}, Ui(Function() {uc.TextBoxAPIKEY.Text, uc.TextBoxAPIURL.Text, uc.TextBoxFolderIn.Text}))
        Assert.True(Ui(Function() uc.CheckBoxAktiv.Checked))
        ' Each click writes the setting at once; after switching back on, the autostart variable
        ' reads "true".
        Click(uc.CheckBoxAktiv)
        Assert.False(Settings.ReadBoolean("APro_aktiv"))
        Click(uc.CheckBoxAktiv)
        Assert.True(Settings.ReadBoolean("APro_aktiv"))
        Assert.Equal("true", FunctionsVars.VarValue("Online Bestellungen Lieferservice.at_autostart"))
    End Sub

    <Fact>
    Public Sub FileCheckFetchesTwoPendingOrdersWithTheApiKeyAndBooksThemAtOnce()
        Dim since = Received("apro").Length
        Dim form = StartProgram()

        Dim ids = PollAndBook(form)

        ' The key travels in the x-api-key header while the Authorization header stays empty.
        Assert.Contains($"GET /apro/api/v1/order/state/pending{vbLf}Authorization: {vbLf}x-api-key: key-{RunId}", Received("apro", since))
        ' The raw download is kept in apro_tmp.json; the second id in it shows it came from this
        ' poll.
        Assert.Contains(ids(1), File.ReadAllText("apro_tmp.json"))
        Dim delivery = "apro:orderid:" & ids(0)
        ' The delivery has no pre-order time, so Zustellzeit is ASAP, and it stays unpaid cash;
        ' 21.00 is 2 × (9.50 + 1.00).
        Assert.Equal("apro|2026-03-20 17:05:00|Zustellung|ASAP|Bar|0|21.0000|NICHT BEZAHLT, bitte klingeln",
                     Vorgang(delivery, "System, Datum, TransportMethode, Zustellzeit, ZahlungsMethode, Bezahlt, SummeBrutto, Notiz"))
        ' The feature is booked as its own article line, "extra <feature>:<value>".
        Assert.Equal("Pizza Diavola|extra Extra:Oliven", Artikel(delivery))
        Dim pickup = "apro:orderid:" & ids(1)
        ' The pickup's pre-order time becomes its Zustellzeit, and it is booked as paid with 9.90.
        Assert.Equal("apro|2026-03-21 12:00:00|Abholung|21.03.2026 12:30:00|1|9.9000", Vorgang(pickup, "System, Datum, TransportMethode, Zustellzeit, Bezahlt, SummeBrutto"))
        ' The entry note is appended directly to the product name, keeping its leading space.
        Assert.Equal("Lasagne (ohne Zwiebel)", Artikel(pickup))
        ' With hasNickname set, the customer is stored under the nickname.
        Assert.Equal("Karli", Scalar("SELECT a.Name FROM buchVorgang v JOIN ofAdressen a ON a.IDNR = v.KundNr WHERE v.Woher = @p0", pickup))
    End Sub

    <Fact>
    Public Sub ATakeawayOfAnotherOrderTypeIsBookedAsPickupAndItsFileKeepsTheDeliveryCosts()
        Dim form = StartProgram()
        Dim id = "3" & RunId
        ' The same pickup with orderType 0 instead of 4: takeaway alone makes it a pickup.
        PutOrder("apro", id & ".json", Order(id, False).Replace("""orderType"":4", """orderType"":0"))

        Ui(Sub() form.FileImportChecks())

        Assert.True(WaitFor(Function() Xmls(folderIn, "ok") = 1))
        Assert.Equal("Abholung", Vorgang("apro:orderid:" & id, "TransportMethode"))
        ' For this pickup the converted file in ok holds delivery costs and total discount of 0.
        Assert.Contains("<deliverycosts>0</deliverycosts>", File.ReadAllText(folderIn.Replace("\", "/").Replace("/in", "/ok/") & id & ".xml"))
        Assert.Contains("<totaldiscount>0</totaldiscount>", File.ReadAllText(folderIn.Replace("\", "/").Replace("/in", "/ok/") & id & ".xml"))
    End Sub

    <Fact>
    Public Sub InfoWithMinutesPostsTheOrdersStateAndIsStoredAStatusSendsNothing()
        Dim form = StartProgram()
        ' Index 1 is the pickup order.
        Dim id = PollAndBook(form)(1)
        Dim n = Nummer("apro:orderid:" & id)
        Dim since = Received("apro").Length

        ' Info with minutes posts the order's state; the status after it sends nothing, so the log
        ' since then holds exactly one POST with an empty JSON body.
        Command(New IntraSellVorgangInfoCommand With {.Typ = "AU", .Nummer = n, .Info = "15"})
        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "ZUGESTELLT", .command = IntraSellCommands.Status})

        Assert.Equal($"POST /apro/api/v1/order/{id}/state{vbLf}Authorization: {vbLf}x-api-key: key-{RunId}{vbLf}{{}}{vbLf}{vbLf}", Received("apro", since))
        Assert.Equal($"SendOrderStatus OK. Response: {{""orderID"":""{id}""}}", Eigenschaft(n, "Send order info apro"))
        Assert.Null(Eigenschaft(n, "Send order status apro"))
    End Sub
End Class
