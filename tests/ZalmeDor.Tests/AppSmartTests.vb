Imports IntraSell_DLL

''' <summary>The AppSmart plugin (tab AppSmart) against the platform stand-in.</summary>
Public Class AppSmartTests
    Inherits PlatformTest

    Private ReadOnly folderIn As String
    Private ReadOnly token As String

    ''' <summary>
    ''' The token carries RunId so that the request paths of each run differ.
    ''' </summary>
    Public Sub New()
        token = "tok-" & RunId
        NewFolder("appsmart")
        folderIn = NewFolder("appsmart", "in")
        Settings.Write("appsmart_aktiv", True)
        Settings.Write("appsmart_in", folderIn & "\")
        Settings.Write("appsmart_api_url", StubUrl & "/appsmart")
        Settings.Write("appsmart_token", token)
        Settings.Write("appsmart_benutzer", "pizza-wien")
        Settings.Write("appsmart_passwort", "geheim")
        Settings.Write("appsmart_branch", "B12")
        ' The info call sends this id as its x-api-key header (see the info test).
        Settings.Write("VIP_restaurant_id", "vip-key-42")
    End Sub

    Public Overrides Sub Dispose()
        ' Turns the plugin off so that later tests don't download with this test's settings.
        Settings.Write("appsmart_aktiv", False)
        MyBase.Dispose()
    End Sub

    ''' <summary>An AppSmart order: a delivery paid cash with a side dish, a wish and a discount, or a pickup paid online.</summary>
    Private Shared Function Order(id As String, delivery As Boolean) As String
        ' Delivery: orderprice 22.20 = 2 × (8.50 + 1.00 side dish) + 3.20; booked total 22.20 +
        ' 2.50 delivery − 2.00 discount = 22.70. The pickup has an empty orderdiscount element and
        ' no delivery costs.
        Dim xml = If(delivery,
"<order><id>@id</id><broker>AppSmart</broker><ordertime>2026-03-20 18:05:00</ordertime><deliverytime>2026-03-20 18:45:00</deliverytime>
  <notification>0</notification><payment><type>0</type></payment>
  <customer><companyname></companyname><firstname>Anna</firstname><lastname>Berger</lastname><phone>0664 1234567</phone>
    <department>Innere Stadt</department><zip>1010</zip><location>Wien</location><street>Graben</street><house>12</house>
    <addressinfo>2. Stock</addressinfo></customer>
  <itemlist>
    <item><articleno>P1</articleno><count>2</count><name>Pizza Margherita</name><price>8.50</price><info>gut durch</info>
      <item><name>Oliven</name><count>1</count><price>1.00</price></item></item>
    <item><articleno>G7</articleno><count>1</count><name>Almdudler</name><price>3.20</price></item>
  </itemlist>
  <orderprice>22.20</orderprice><deliverycosts>2.50</deliverycosts><orderdiscount>-2.00</orderdiscount></order>",
"<order><id>@id</id><broker>AppSmart</broker><ordertime>2026-03-20 18:10:00</ordertime><deliverytime>ASAP</deliverytime>
  <notification>1</notification><payment><type>3</type></payment>
  <customer><companyname>Büro Huber</companyname><firstname>Karl</firstname><lastname>Huber</lastname><phone>0676 7654321</phone>
    <department></department><zip>8010</zip><location>Graz</location><street>Herrengasse</street><house>3</house></customer>
  <itemlist><item><articleno>S2</articleno><count>1</count><name>Wiener Schnitzel</name><price>14.90</price></item></itemlist>
  <orderprice>14.90</orderprice><deliverycosts>0.00</deliverycosts><orderdiscount></orderdiscount></order>")
        Return xml.Replace("@id", id)
    End Function

    ''' <summary>Puts the two orders into the stand-in, downloads them with the test button and books them.</summary>
    Private Function PollAndBook(form As FormStart) As String()
        ' D and P keep delivery and pickup ids apart; RunId keeps runs apart.
        Dim ids = {"D" & RunId, "P" & RunId}
        PutOrder("appsmart", ids(0) & ".xml", Order(ids(0), True))
        PutOrder("appsmart", ids(1) & ".xml", Order(ids(1), False))
        Click(form.UcAppSmart1.ButtonTestDownload)
        ' Counts in and ok together, so the wait also holds when a file has already left in.
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") + Xmls(folderIn, "ok") = 2))
        BookAll(form, folderIn, 2)
        Return ids
    End Function

    <Fact>
    Public Sub SpeichernWritesTheKeysTheyComeBackOnRestartAktivSwitches()
        ' Clearing all five credentials tests the path where values are missing.
        For Each key In {"appsmart_token", "appsmart_benutzer", "appsmart_passwort", "appsmart_api_url", "appsmart_branch"}
            Settings.Write(key, Nothing)
        Next
        Dim form = StartProgram()
        Dim uc = form.UcAppSmart1
        ' Missing credentials turn their box red and uncheck Aktiv; a missing URL keeps the designer's.
        Assert.Equal({"AppSmart Token hier ...", ""}, Ui(Function() {uc.TextBoxToken.Text, uc.TextBoxAPIURL.Text}))
        ' Only the token box turns red; the empty URL box keeps the normal window colour.
        Assert.Equal({Color.Red, SystemColors.Window}, Ui(Function() {uc.TextBoxToken.BackColor, uc.TextBoxAPIURL.BackColor}))
        ' Missing credentials leave both Aktiv and the online timer off.
        Assert.False(Ui(Function() uc.CheckBoxAktiv.Checked OrElse uc.TimerOnlineCheck.Enabled))

        Ui(Sub()
               uc.TextBoxAPIURL.Text = StubUrl & "/appsmart"
               uc.TextBoxToken.Text = token
               uc.TextBoxUsername.Text = "pizza-wien"
               uc.TextBoxPassword.Text = "geheim"
               uc.TextBoxBranch.Text = "B12"
           End Sub)
        ' Saving writes the credentials, switches Aktiv and the timer on and creates the ok folder
        ' beside in.
        Click(uc.ButtonSave)

        Assert.Equal({token, "pizza-wien", "geheim", "B12"}, {"token", "benutzer", "passwort", "branch"}.Select(Function(k) Settings.Read("appsmart_" & k)))
        Assert.True(Ui(Function() uc.CheckBoxAktiv.Checked AndAlso uc.TimerOnlineCheck.Enabled))
        Assert.True(Directory.Exists(folderIn.Replace("\", "/").Replace("/in", "/ok")))
        ' A second start must read every saved value back, including the in folder with its
        ' trailing backslash.
        form = StartProgram()
        uc = form.UcAppSmart1
        Assert.Equal({StubUrl & "/appsmart", token, "pizza-wien", "geheim", "B12", folderIn & "\"},
                     Ui(Function() {uc.TextBoxAPIURL.Text, uc.TextBoxToken.Text, uc.TextBoxUsername.Text, uc.TextBoxPassword.Text, uc.TextBoxBranch.Text, uc.TextBoxFolderIn.Text}))
        ' Unchecking Aktiv stops the timer, and a file check then only reports that no file checks
        ' run.
        Click(uc.CheckBoxAktiv)
        Assert.False(Settings.ReadBoolean("appsmart_aktiv"))
        Assert.False(Ui(Function() uc.TimerOnlineCheck.Enabled))
        Assert.Equal("Keine File Prüfungen", Ui(Function()
                                                     uc.FileImportCheck()
                                                     Return uc.LabelLastCheck.Text
                                                 End Function))
    End Sub

    <Fact>
    Public Sub DownloadFetchesTwoOrdersWithTokenBranchAndBasicAuthAndBooksThem()
        Dim since = Received("appsmart").Length
        Dim form = StartProgram()

        Dim ids = PollAndBook(form)

        ' The token sits in the path, the branch in the query, and user and password go as Basic
        ' authentication.
        Assert.Contains($"GET /appsmart/s2api/{token}/ordersmart-pos-api-xml/get-orders?branch_id=B12{vbLf}Authorization: {Basic("pizza-wien", "geheim")}", Received("appsmart", since))
        ' The raw download is kept in appsmart_tmp.xml; the pickup's id in it shows it came from
        ' this download.
        Assert.Contains(ids(1), File.ReadAllText("appsmart_tmp.xml"))
        Dim delivery = "appsmart:orderid:" & ids(0)
        ' Payment type 0 comes out as Barzahlung and unpaid; 22.20 + 2.50 − 2.00 = 22.70.
        Assert.Equal("appsmart|Zustellung|20.03.2026 18:45:00|Barzahlung|0|22.7000", Vorgang(delivery, "System, TransportMethode, Zustellzeit, ZahlungsMethode, Bezahlt, SummeBrutto"))
        ' The side dish, the discount and the delivery fee each become their own article line, in
        ' that order after the items.
        Assert.Equal("Pizza Margherita|mit 1x Oliven|Almdudler|Rabatt|Zustellgebühr", Artikel(delivery))
        ' An item's info goes into the note as a wish, the info wrapped in ***.
        Assert.Contains("Wunsch: Pizza Margherita***gut durch***", Vorgang(delivery, "Notiz"))
        ' The pickup with payment type 3 is booked as paid, its total 14.90 with no delivery
        ' costs.
        Assert.Equal("appsmart|Abholung|1|14.9000", Vorgang("appsmart:orderid:" & ids(1), "System, TransportMethode, Bezahlt, SummeBrutto"))
        ' After booking, no file is left in in.
        Assert.Equal(0, Xmls(folderIn, "in"))
    End Sub

    <Fact>
    Public Sub AnOrderWithoutDiscountIsBookedWithItsDeliveryCostsItsFileHasTheTotalWithADot()
        Dim form = StartProgram()
        Dim id = "N" & RunId
        ' Without orderdiscount the total is 22.20 + 2.50 = 24.70.
        PutOrder("appsmart", id & ".xml", Order(id, True).Replace("<orderdiscount>-2.00</orderdiscount>", ""))

        Click(form.UcAppSmart1.ButtonTestDownload)

        ' Only downloaded, not booked, so the converted file stays in in.
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") = 1))
        ' The file's total is written with a dot as decimal separator.
        Assert.Contains("<total>24.7</total>", File.ReadAllText(folderIn.Replace("\", "/") & "/" & id & ".xml"))
        BookAll(form, folderIn, 1)
        Assert.Equal("24.7000", Vorgang("appsmart:orderid:" & id, "SummeBrutto"))
    End Sub

    <Fact>
    Public Sub AnOrderThatCannotBeConvertedShowsTheErrorAndIsConvertedWhenServedAgainWhole()
        Dim form = StartProgram()
        Dim id = "F" & RunId
        ' Without the companyname element this order can't be converted.
        PutOrder("appsmart", id & ".xml", Order(id, False).Replace("<companyname>Büro Huber</companyname>", ""))

        Click(form.UcAppSmart1.ButtonTestDownload)

        ' The failure shows as a LabelLastCheck text starting with "Fehler ".
        Assert.True(WaitFor(Function() form.UcAppSmart1.LabelLastCheck.Text.StartsWith("Fehler ")))
        ' No file is left in in for the failed order.
        Assert.Equal(0, Xmls(folderIn, "in"))
        ' Serving the whole order again under the same id converts it, so a failed order is
        ' fetched again rather than counted as done.
        PutOrder("appsmart", id & ".xml", Order(id, False))
        Click(form.UcAppSmart1.ButtonTestDownload)
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") = 1))
    End Sub

    <Fact>
    Public Sub InfoWithMinutesIsSentWithTheApiKeyAndStoredAStatusSendsNothing()
        Dim form = StartProgram()
        ' Index 0 is the delivery order.
        Dim id = PollAndBook(form)(0)
        Dim n = Nummer("appsmart:orderid:" & id)
        Dim since = Received("appsmart").Length

        Command(New IntraSellVorgangInfoCommand With {.Typ = "AU", .Nummer = n, .Info = "30"})
        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "KUECHE", .command = IntraSellCommands.Status})

        ' The token goes in a, the order id in o, the URL-encoded minutes in m; the x-api-key
        ' header carries VIP_restaurant_id, and this is the only request since.
        Assert.Equal($"GET /appsmart/order/order.php?a={token}&o={id}&ak=Accepted&m=30%20Minuten&p=IntraSell{vbLf}Authorization: {vbLf}x-api-key: vip-key-42{vbLf}{vbLf}{vbLf}",
                     Received("appsmart", since))
        Assert.Equal($"SendOrderStatus OK. Response: Order {id} Accepted 30 Minuten", Eigenschaft(n, "Send order info appsmart"))
        Assert.Null(Eigenschaft(n, "Send order status appsmart"))
        ' The status is still recorded by the command handler although nothing is sent for it.
        Assert.Contains("KUECHE", CStr(Eigenschaft(n, "ZalmeDor:CommandRequestHandler")))
    End Sub

    <Fact>
    Public Sub AFailedDownloadShowsTheErrorAndConvertsNothing()
        Settings.Write("appsmart_api_url", StubUrl & "/unbekannt")
        Dim form = StartProgram()

        Click(form.UcAppSmart1.ButtonTestDownload)

        ' The 404 shows in LabelErrors, the check label starts with "Fehler ", and nothing is
        ' converted.
        Assert.True(WaitFor(Function() form.UcAppSmart1.LabelErrors.Text.Contains("404")))
        Assert.StartsWith("Fehler ", Ui(Function() form.UcAppSmart1.LabelLastCheck.Text))
        Assert.Equal(0, Xmls(folderIn, "in"))
    End Sub
End Class
