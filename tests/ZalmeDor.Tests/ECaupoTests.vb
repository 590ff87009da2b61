Imports IntraSell_DLL

''' <summary>The eCaupo plugin (tab eCaupo) against the platform stand-in.</summary>
Public Class ECaupoTests
    Inherits PlatformTest

    ''' <summary>
    ''' The eCaupo in folder. Converted orders are counted here as XML in "in" and "ok", and the ok
    ''' path in the download test is built from it by swapping "/in" for "/ok/".
    ''' </summary>
    Private ReadOnly folderIn As String

    ''' <summary>
    ''' The settings are written before any test calls StartProgram, so each started program finds
    ''' eCaupo active against StubUrl &amp; "/ecaupo" with restaurant 77. The credentials set here
    ''' are the ones the download test expects back in the Basic Authorization header.
    ''' </summary>
    Public Sub New()
        NewFolder("ecaupo")
        folderIn = NewFolder("ecaupo", "in")
        Settings.Write("ecaupo_aktiv", True)
        Settings.Write("ecaupo_in", folderIn)
        Settings.Write("ecaupo_api_url", StubUrl & "/ecaupo")
        Settings.Write("ecaupo_restaurant_id", "77")
        Settings.Write("ecaupo_restaurant_username", "caupo-wien")
        Settings.Write("ecaupo_restaurant_password", "geheim")
    End Sub

    ''' <summary>
    ''' Turns eCaupo off before the base cleanup, so a program started by a later test does not find
    ''' this test's Aktiv setting. The restart test shows that settings survive a new StartProgram.
    ''' </summary>
    Public Overrides Sub Dispose()
        Settings.Write("ecaupo_aktiv", False)
        MyBase.Dispose()
    End Sub

    ''' <summary>An eCaupo order: a delivery paid cash with a pizza and a side dish, or a pickup paid by card.</summary>
    Private Shared Function Order(id As String, delivery As Boolean) As String
        ' The delivery order adds up to its Total: 2 × (8.50 pizza + 1.00 Speck) + 2.50 delivery =
        ' 21.50. The pickup order is one Lasagne at 9.90 with DeliveryTotal 0.
        Dim json = If(delivery,
            "{'OrderID':'@id','ServerData':{'CreateDateTime':'2026-03-20T17:05:00'},
              'AddInfo':{'Frontend':'eCaupo Web','DeliverType':'Delivery','Comment':'Bitte klingeln','DeliveryDate':'20.03.2026 18:00'},
              'Payment':{'PaymentTypeTxt':'Cash','Total':'21.50','DeliveryTotal':'2.50'},
              'Customer':{'Company':'','FirstName':'Anna','LastName':'Berger','PhoneNo':'0664 1234567','Street':'Graben',
                          'LocationInfo':'12','Zip':'1010','City':'Wien','EMail':'anna@example.com'},
              'ArticleList':[{'ArticleNo':'11','Count':'2','ArticleName':'Pizza Salami','ArticleSize':'30cm','Comment':'scharf','Price':'8.50',
                              'SubArticleList':[{'ArticleNo':'90','ArticleName':'Speck','Comment':'','Price':'1.00'}]}]}",
            "{'OrderID':'@id','ServerData':{'CreateDateTime':'2026-03-21T12:30:00'},
              'AddInfo':{'Frontend':'eCaupo App','DeliverType':'Pickup','Comment':'','DeliveryDate':'21.03.2026 13:00'},
              'Payment':{'PaymentTypeTxt':'Card','Total':'9.90','DeliveryTotal':'0'},
              'Customer':{'Company':'Büro Huber','FirstName':'Karl','LastName':'Huber','PhoneNo':'0676 7654321','Street':'',
                          'LocationInfo':'','Zip':'8010','City':'Graz','EMail':''},
              'ArticleList':[{'ArticleNo':'31','Count':'1','ArticleName':'Lasagne','ArticleSize':'','Comment':'','Price':'9.90'}]}")
        ' Single quotes become JSON double quotes first, then @id is put into OrderID. No value in
        ' either text contains an apostrophe, so nothing else is turned into a quote.
        Return json.Replace("'", """").Replace("@id", id)
    End Function

    ''' <summary>Puts the two orders into the stand-in, downloads them with the test button and books them.</summary>
    Private Function PollAndBook(form As FormStart) As String()
        ' RunId makes the order ids new for every run. The booked Vorgang is found by Woher
        ' "ecaupo:orderid:" & id, and an order booked a second time under the same Woher is not
        ' booked again.
        Dim ids = {"1" & RunId, "2" & RunId}
        PutOrder("ecaupo", ids(0) & ".json", Order(ids(0), True))
        PutOrder("ecaupo", ids(1) & ".json", Order(ids(1), False))
        ' The test-download button fetches at once instead of waiting for the plugin's timer.
        Click(form.UcECaupo1.ButtonTestDownload)
        ' Files are counted in both "in" and "ok", so the wait ends once both orders are
        ' converted, wherever the files sit.
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") + Xmls(folderIn, "ok") = 2))
        BookAll(form, folderIn, 2)
        Return ids
    End Function

    <Fact>
    Public Sub SpeichernWritesTheKeysTheyComeBackOnRestartAktivSwitches()
        ' Both values are cleared before the program starts, so the tab has to load without a
        ' password and without a URL.
        Settings.Write("ecaupo_restaurant_password", Nothing)
        Settings.Write("ecaupo_api_url", Nothing)
        Dim form = StartProgram()
        Dim uc = form.UcECaupo1
        ' A missing password turns its box red and unchecks Aktiv; a missing URL keeps the designer's.
        Assert.Equal({"ecaupo Passwort hier ...", "https://www.restaurant.example"}, Ui(Function() {uc.TextBoxPassword.Text, uc.TextBoxAPIURL.Text}))
        Assert.Equal(Color.Red, Ui(Function() uc.TextBoxPassword.BackColor))
        Assert.False(Ui(Function() uc.CheckBoxAktiv.Checked OrElse uc.TimerOnlineCheck.Enabled))

        ' The two missing values are entered in their boxes before Speichern. The restaurant id
        ' and username keep the values loaded from the settings.
        Ui(Sub()
               uc.TextBoxAPIURL.Text = StubUrl & "/ecaupo"
               uc.TextBoxPassword.Text = "neu"
           End Sub)
        ' Speichern writes all four keys back. The assertion that follows also requires Aktiv and
        ' the online timer to be switched on again.
        Click(uc.ButtonSave)

        Assert.Equal({"77", "caupo-wien", "neu", StubUrl & "/ecaupo"},
                     {"restaurant_id", "restaurant_username", "restaurant_password", "api_url"}.Select(Function(k) Settings.Read("ecaupo_" & k)))
        Assert.True(Ui(Function() uc.CheckBoxAktiv.Checked AndAlso uc.TimerOnlineCheck.Enabled))
        ' A fresh start has to fill every box from the saved keys, including the in folder from
        ' ecaupo_in.
        form = StartProgram()
        uc = form.UcECaupo1
        Assert.Equal({StubUrl & "/ecaupo", "77", "caupo-wien", "neu", folderIn},
                     Ui(Function() {uc.TextBoxAPIURL.Text, uc.TextBoxRestaurantId.Text, uc.TextBoxUsername.Text, uc.TextBoxPassword.Text, uc.TextBoxFolderIn.Text}))
        ' Each click flips ecaupo_aktiv. After the second click it is on again, and both Online
        ' Bestellungen variables read "true".
        Click(uc.CheckBoxAktiv)
        Assert.False(Settings.ReadBoolean("ecaupo_aktiv"))
        Click(uc.CheckBoxAktiv)
        Assert.True(Settings.ReadBoolean("ecaupo_aktiv"))
        Assert.Equal({"true", "true"}, {"autostart", "enabled"}.Select(Function(v) FunctionsVars.VarValue("Online Bestellungen_" & v)))
    End Sub

    <Fact>
    Public Sub DownloadFetchesTwoOrdersWithBasicAuthAndBooksThemWithTheirOwnDate()
        ' Received returns text, so this length is an offset. Received("ecaupo", since) then holds
        ' only the requests made during this test.
        Dim since = Received("ecaupo").Length
        Dim form = StartProgram()

        Dim ids = PollAndBook(form)

        Assert.Contains($"GET /ecaupo/api/v2/GetNewOrders{vbLf}Authorization: {Basic("caupo-wien", "geheim")}", Received("ecaupo", since))
        ' The raw download is kept in ecaupo_tmp.json; it has to hold the second order too.
        Assert.Contains(ids(1), File.ReadAllText("ecaupo_tmp.json"))
        Dim delivery = "ecaupo:orderid:" & ids(0)
        ' Datum comes from ServerData.CreateDateTime, not from the booking time. DeliverType
        ' Delivery becomes Zustellung, DeliveryDate is kept as text, and cash gives Bezahlt 0.
        ' SummeBrutto is the order's Total of 21.50.
        Assert.Equal("ecaupo|2026-03-20 17:05:00|Zustellung|20.03.2026 18:00|Cash|0|21.5000|Bitte klingeln",
                     Vorgang(delivery, "System, Datum, TransportMethode, Zustellzeit, ZahlungsMethode, Bezahlt, SummeBrutto, Notiz"))
        ' ArticleSize and the article Comment in parentheses are appended to the name, while Count
        ' 2 is not. The sub article gets "extra", and DeliveryTotal 2.50 becomes its own
        ' Zustellgebühr line.
        Assert.Equal("Pizza Salami 30cm (scharf)|extra Speck|Zustellgebühr", Artikel(delivery))
        Assert.Contains("<totaldiscount>0</totaldiscount>", File.ReadAllText(folderIn.Replace("\", "/").Replace("/in", "/ok/") & ids(0) & ".xml"))
        ' A pickup paid by card is booked as Abholung with Bezahlt 1.
        Assert.Equal("ecaupo|2026-03-21 12:30:00|Abholung|1|9.9000", Vorgang("ecaupo:orderid:" & ids(1), "System, Datum, TransportMethode, Bezahlt, SummeBrutto"))
    End Sub

    <Fact>
    Public Sub AnOrderThatCannotBeConvertedShowsTheErrorTheFileCheckThenBooksOneFileAndShowsItsTime()
        Dim form = StartProgram()
        Dim uc = form.UcECaupo1
        Dim ids = {"1" & RunId, "2" & RunId, "3" & RunId}
        PutOrder("ecaupo", ids(0) & ".json", Order(ids(0), True))
        PutOrder("ecaupo", ids(1) & ".json", Order(ids(1), False))
        ' The third order is the pickup JSON with its Customer object removed, so it cannot be
        ' converted.
        Dim noCustomer = Newtonsoft.Json.Linq.JObject.Parse(Order(ids(2), False))
        noCustomer.Remove("Customer")
        PutOrder("ecaupo", ids(2) & ".json", noCustomer.ToString())

        Click(uc.ButtonTestDownload)

        ' One download with the broken order has to end with the label showing "Fehler ".
        Assert.True(WaitFor(Function() uc.LabelLastCheck.Text.StartsWith("Fehler ")))
        ' Only the two good orders reach "in" as XML. Nothing is booked here, because BookAll is
        ' not called.
        Assert.Equal(2, Xmls(folderIn, "in"))
        ' Running the file check replaces the error text in the label with the check's own status.
        Assert.StartsWith("File Prüfung um ", Ui(Function()
                                                    uc.FileImportCheck()
                                                    Return uc.LabelLastCheck.Text
                                                End Function))
    End Sub

    <Fact>
    Public Sub InfoWithMinutesSendsTheTrackingStatusAndIsStoredAStatusSendsNothing()
        Dim form = StartProgram()
        ' The delivery order of PollAndBook, whose Nummer is then looked up by its Woher.
        Dim id = PollAndBook(form)(0)
        Dim n = Nummer("ecaupo:orderid:" & id)
        Dim since = Received("ecaupo").Length

        ' The info "25" is sent as a tracking status with OrderStatus "0" and a reason that names
        ' the 25 minutes.
        Command(New IntraSellVorgangInfoCommand With {.Typ = "AU", .Nummer = n, .Info = "25"})
        ' The KUECHE status sends nothing. Assert.Equal on all text received since the offset
        ' allows exactly the one POST.
        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "KUECHE", .command = IntraSellCommands.Status})

        Assert.Equal($"POST /ecaupo/api/v2/SendTrackingStatus{vbLf}Authorization: {Basic("caupo-wien", "geheim")}{vbLf}" &
                     $" {{""OrderID"":""{id}"", ""OrderStatus"" :""0"", ""OrderReason"" : ""Deine Bestellung wird fertig in 25 Minuten.""}}{vbLf}{vbLf}",
                     Received("ecaupo", since))
        ' The platform's reply to the info is stored as a property of the Vorgang, while the
        ' status leaves no property.
        Assert.Equal($"SendOrderStatus OK. Response: {{""OrderID"":""{id}"",""OrderStatus"":""0""}}", Eigenschaft(n, "Send order info ecaupo"))
        Assert.Null(Eigenschaft(n, "Send order status ecaupo"))
        ' The status command still shows up in zalmedor.log with Info 0.
        Assert.Contains($"SendOrderStatus orderID: {id} Info: 0 Status: KUECHE", File.ReadAllText("zalmedor.log"))
    End Sub
End Class
