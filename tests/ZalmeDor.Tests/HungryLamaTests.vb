Imports IntraSell_DLL

''' <summary>The HungryLama plugin (tab HungryLama) against the platform stand-in.</summary>
Public Class HungryLamaTests
    Inherits PlatformTest

    Private ReadOnly folderIn As String
    ''' <summary>
    ''' Unique per run: it ends the GET path and is put into each order's restaurantId.
    ''' </summary>
    Private ReadOnly restaurant As String

    ''' <summary>
    ''' The API URL ends in /api/v1/order. The GET is made to that URL plus "/" and the restaurant
    ''' id, and the status POST to that URL plus "/status".
    ''' </summary>
    Public Sub New()
        restaurant = "r" & RunId
        NewFolder("hungrylama")
        folderIn = NewFolder("hungrylama", "in")
        Settings.Write("hungrylama_aktiv", True)
        Settings.Write("hungrylama_sandbox", False)
        Settings.Write("hungrylama_in", folderIn)
        Settings.Write("hungrylama_api_url", StubUrl & "/hungrylama/api/v1/order")
        Settings.Write("hungrylama_restaurant_id", restaurant)
        Settings.Write("hungrylama_restaurant_username", "lama@example.com")
        Settings.Write("hungrylama_restaurant_password", "geheim")
    End Sub

    ''' <summary>
    ''' Switches HungryLama off before the base cleanup, so later tests do not start with this
    ''' plugin active.
    ''' </summary>
    Public Overrides Sub Dispose()
        Settings.Write("hungrylama_aktiv", False)
        MyBase.Dispose()
    End Sub

    ''' <summary>A HungryLama order (the POS API's JSON): a delivery paid cash with side dishes, or a paid pickup with a discount.</summary>
    Private Function Order(id As String, delivery As Boolean) As String
        ' Delivery total: 2 × (8.5 + 1.0 Oliven) + 3.0 Cola + 2.5 delivery = 24.5. Pickup total:
        ' Salat 7.0 minus the 2.0 Gutschein = 5.0. Only the pickup has isPaid true and
        ' requestedDeliveryTime "ASAP".
        Dim json = If(delivery,
            "{'id':'@id','orderKey':'K@id','publicReference':'P@id','restaurantId':'@r','platform':'HungryLama',
              'orderDate':'2026-12-15T17:00:00Z','requestedDeliveryTime':'2026-12-15T18:00:00Z','orderType':'delivery',
              'paymentMethod':'cash','isPaid':false,'remark':'Bitte klingeln',
              'customer':{'name':'Anna Berger','phoneNumber':'+43 660 1234567','email':'anna@example.com',
                          'street':'Hauptstraße','streetNumber':'5','postalCode':'1010','city':'Wien'},
              'products':[{'id':'p1','count':2,'name':'Pizza Margherita','category':'Pizza','price':8.5,
                           'sideDishes':[{'name':'Oliven','price':1.0}]},
                          {'id':'d1','count':1,'name':'Cola','category':'Getränke','price':3.0}],
              'deliveryCosts':2.5,'totalDiscount':0,'totalPrice':24.5}",
            "{'id':'@id','orderKey':'K@id','publicReference':'P@id','restaurantId':'@r','platform':'HungryLama',
              'orderDate':'2026-12-15T17:05:00Z','requestedDeliveryTime':'ASAP','orderType':'pickup',
              'paymentMethod':'online','isPaid':true,
              'customer':{'name':'Bernd Huber','phoneNumber':'+43 660 7654321','postalCode':'1020','city':'Wien'},
              'products':[{'id':'s1','count':1,'name':'Salat','category':'Salate','price':7.0}],
              'discounts':[{'name':'Gutschein','price':2.0}],'deliveryCosts':0,'totalDiscount':2.0,'totalPrice':5.0}")
        ' An instance function, because @r takes the restaurant field. @id fills id, orderKey
        ' (K@id) and publicReference (P@id).
        Return json.Replace("'", """").Replace("@id", id).Replace("@r", restaurant)
    End Function

    ''' <summary>Puts the two orders into the stand-in, polls with the plugin's timer and books them; returns the file names.</summary>
    Private Function PollAndBook(form As FormStart) As String()
        ' The D and P prefixes keep the two orders apart, and RunId keeps them apart from earlier
        ' runs.
        Dim ids = {"D" & RunId, "P" & RunId}
        PutOrder("hungrylama", ids(0) & ".json", Order(ids(0), True))
        PutOrder("hungrylama", ids(1) & ".json", Order(ids(1), False))
        ' Polling goes through the plugin's timer tick, not a button.
        Tick(form.UcHungryLama1.TimerOnlineCheck)
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") + Xmls(folderIn, "ok") = 2))
        BookAll(form, folderIn, 2)
        ' Woher keys use the file name, which is the id, "_" and the orderKey. With a RunId of 5,
        ' "D5" becomes "D5_KD5".
        Return ids.Select(Function(id) id & "_K" & id).ToArray()
    End Function

    <Fact>
    Public Sub SpeichernWritesTheKeysTheyComeBackOnRestartAktivAndSandboxSwitch()
        ' All four keys are cleared before the start, so the tab has to show its empty state.
        For Each key In {"hungrylama_restaurant_id", "hungrylama_restaurant_username", "hungrylama_restaurant_password", "hungrylama_api_url"}
            Settings.Write(key, Nothing)
        Next
        Dim form = StartProgram()
        Dim uc = form.UcHungryLama1
        ' A missing id turns its box red and unchecks Aktiv; a missing URL keeps the designer's.
        Assert.Equal({"Ihre HungryLama Restaurant ID hier ...", ""}, Ui(Function() {uc.TextBoxRestaurantId.Text, uc.TextBoxAPIURL.Text}))
        ' Only the missing restaurant id is marked red; the empty URL box keeps the normal window
        ' colour.
        Assert.Equal({Color.Red, SystemColors.Window}, Ui(Function() {uc.TextBoxRestaurantId.BackColor, uc.TextBoxAPIURL.BackColor}))
        Assert.False(Ui(Function() uc.CheckBoxAktiv.Checked))

        Ui(Sub()
               uc.TextBoxAPIURL.Text = StubUrl & "/hungrylama/api/v1/order"
               uc.TextBoxRestaurantId.Text = restaurant
               uc.TextBoxUsername.Text = "lama@example.com"
               uc.TextBoxPassword.Text = "geheim"
           End Sub)
        Click(uc.ButtonSave)
        ' Sandbox is switched after Speichern, and its click alone has to store hungrylama_sandbox
        ' as true.
        Click(uc.CheckBoxSandbox)

        Assert.Equal({restaurant, "lama@example.com", "geheim", StubUrl & "/hungrylama/api/v1/order"},
                     {"restaurant_id", "restaurant_username", "restaurant_password", "api_url"}.Select(Function(k) Settings.Read("hungrylama_" & k)))
        Assert.True(Settings.ReadBoolean("hungrylama_sandbox"))
        Assert.True(Ui(Function() uc.CheckBoxAktiv.Checked AndAlso uc.TimerOnlineCheck.Enabled))
        form = StartProgram()
        uc = form.UcHungryLama1
        Assert.Equal({StubUrl & "/hungrylama/api/v1/order", restaurant, "lama@example.com", "geheim", folderIn},
                     Ui(Function() {uc.TextBoxAPIURL.Text, uc.TextBoxRestaurantId.Text, uc.TextBoxUsername.Text, uc.TextBoxPassword.Text, uc.TextBoxFolderIn.Text}))
        ' After a restart the saved sandbox setting checks the box again and shows the test panel.
        Assert.True(Ui(Function() uc.CheckBoxSandbox.Checked AndAlso uc.TableLayoutPanelTests.Visible))
        ' Unchecking Aktiv clears the setting and stops the polling timer.
        Click(uc.CheckBoxAktiv)
        Assert.False(Settings.ReadBoolean("hungrylama_aktiv"))
        Assert.False(Ui(Function() uc.TimerOnlineCheck.Enabled))
    End Sub

    <Fact>
    Public Sub TimerFetchesTheRestaurantsTwoOrdersWithBasicAuthAndBooksThem()
        Dim since = Received("hungrylama").Length
        Dim form = StartProgram()

        Dim names = PollAndBook(form)

        ' One GET for the configured restaurant, with Basic auth from the saved username and
        ' password.
        Assert.Contains($"GET /hungrylama/api/v1/order/{restaurant}{vbLf}Authorization: {Basic("lama@example.com", "geheim")}", Received("hungrylama", since))
        ' The downloaded response is kept in hungrylama_tmp.json as one JSON array holding both
        ' orders.
        Assert.Equal(2, Newtonsoft.Json.Linq.JArray.Parse(File.ReadAllText("hungrylama_tmp.json")).Count)
        Dim delivery = "hungrylama:orderid:" & names(0)
        ' cash is booked as Bar and isPaid false as Bezahlt 0. SummeBrutto is totalPrice 24.5, and
        ' remark becomes Notiz.
        Assert.Equal("hungrylama|Zustellung|Bar|0|24.5000|Bitte klingeln", Vorgang(delivery, "System, TransportMethode, ZahlungsMethode, Bezahlt, SummeBrutto, Notiz"))
        ' Only product names are used. The side dish gets "extra", and deliveryCosts 2.5 becomes
        ' the Zustellgebühr line.
        Assert.Equal("Pizza Margherita|extra Oliven|Cola|Zustellgebühr", Artikel(delivery))
        ' requestedDeliveryTime "ASAP" is stored as the Zustellzeit text, and isPaid true becomes
        ' Bezahlt 1.
        Assert.Equal("hungrylama|Abholung|ASAP|1|5.0000", Vorgang("hungrylama:orderid:" & names(1), "System, TransportMethode, Zustellzeit, Bezahlt, SummeBrutto"))
        ' The discount is booked as its own article line after the products.
        Assert.Equal("Salat|Gutschein", Artikel("hungrylama:orderid:" & names(1)))
    End Sub

    <Fact>
    Public Sub InfoAndStatusGoThroughHungryLamaConfirmAnUnmappedStatusSendsNothing()
        Dim form = StartProgram()
        Dim name = PollAndBook(form)(0)
        ' The platform id is the part of the file name before "_".
        Dim id = name.Split("_"c)(0)
        Dim n = Nummer("hungrylama:orderid:" & name)
        Dim since = Received("hungrylama").Length

        ' The lower bound for the confirmed time is now plus the 20 minutes of the info, in UTC,
        ' less one second of slack. The check allows one minute above it.
        Dim before = Now.AddMinutes(20).ToUniversalTime().AddSeconds(-1)
        Command(New IntraSellVorgangInfoCommand With {.Typ = "AU", .Nummer = n, .Info = "20"})
        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "KUECHE", .command = IntraSellCommands.Status})
        ' The offset after KUECHE lets the test require that IN ARBEIT sends no request at all.
        Dim afterKueche = Received("hungrylama").Length
        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "IN ARBEIT", .command = IntraSellCommands.Status})

        Dim sent = Received("hungrylama", since)
        ' Only the fixed request line and header are escaped. The body pattern captures the time
        ' in the text, and \1 forces changedDeliveryTime to be that same time.
        Dim info = Text.RegularExpressions.Regex.Match(sent, Text.RegularExpressions.Regex.Escape($"POST /hungrylama/api/v1/order/status{vbLf}Authorization: {Basic("lama@example.com", "geheim")}{vbLf}") &
                                                             $"{{""id"":""{id}"", ""status"":""confirmed_change_delivery_time"", ""key"":""K{id}"", ""text"":""Zustellzeit bestätigt ([^""]+)"", ""changedDeliveryTime"":""\1""}}")
        Assert.True(info.Success, sent)
        Assert.InRange(DateTime.ParseExact(info.Groups(1).Value, "yyyy-MM-ddTHH:mm:ss+00:00", Globalization.CultureInfo.InvariantCulture), before, before.AddMinutes(1))
        ' KUECHE is sent as status "kitchen" with the order key and the text "Order Status
        ' KUECHE".
        Dim kitchen = $"{{""id"":""{id}"", ""status"":""kitchen"", ""key"":""K{id}"", ""text"":""Order Status KUECHE""}}"
        Assert.Contains(kitchen, sent)
        Assert.StartsWith("HungryLama erfolgreich informiert: {""id"":""" & id, CStr(Eigenschaft(n, "Send order info hungrylama")))
        ' IN ARBEIT produces no request.
        Assert.Equal("", Received("hungrylama", afterKueche))
        ' It still stores this text under the status property.
        Assert.Equal("ERROR: Null response", Eigenschaft(n, "Send order status hungrylama"))
    End Sub

    <Fact>
    Public Sub AStatusThePlatformDoesNotTakeStoresTheFailure()
        Dim form = StartProgram()
        ' The pickup order. The URL is changed only after booking, so the import still used the
        ' working URL.
        Dim n = Nummer("hungrylama:orderid:" & PollAndBook(form)(1))
        Settings.Write("hungrylama_api_url", StubUrl & "/unbekannt")

        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "ZUGESTELLT", .command = IntraSellCommands.Status})

        ' The status call fails against the changed URL, and the stored property keeps the 404
        ' message of the exception.
        Assert.Equal("HungryLama konnte nicht informiert werden: The remote server returned an error: (404) Not Found.", Eigenschaft(n, "Send order status hungrylama"))
    End Sub
End Class
