Imports IntraSell_DLL

''' <summary>
''' The plugins of the two admin APIs of the same make, TalleLor and DeinRestaurant (tabs TalleLor and
''' DeinRestaurant), against the platform stand-in; each runs the tests below.
''' </summary>
Public MustInherit Class RestaurantAdminTests
    Inherits PlatformTest

    ''' <summary>
    ''' Each subclass returns its own user control on the form passed in. Every test restarts the
    ''' program with StartProgram, so the control must be looked up on that form and not kept from
    ''' an earlier start.
    ''' </summary>
    Protected MustOverride Function Plugin(form As FormStart) As UserControl
    ''' <summary>
    ''' The polling timer. The tests read its Enabled as the sign that downloading is on, and
    ''' PollAndBook fires its tick by hand instead of waiting for the interval.
    ''' </summary>
    Protected MustOverride Function Timer(form As FormStart) As Timer

    ''' <summary>
    ''' Windows-style path with backslashes. The ok sibling is derived by turning backslashes into
    ''' slashes and replacing "/in" with "/ok", so "/in" must occur in the path only as its last
    ''' part.
    ''' </summary>
    Private ReadOnly folderIn As String
    ''' <summary>
    ''' "b" plus RunId. It is written as the restaurant id and is expected back in the get_orders
    ''' form field and as branch_id in the orders.
    ''' </summary>
    Private ReadOnly branch As String
    ' The settings' prefix and the order system ("TalleLor"); the form field naming the restaurant in get_orders.
    Private ReadOnly Sys, BranchField, DesignerUrl As String

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with a fresh folder tree and
    ''' with settings under the Sys prefix pointing at StubUrl. The key "key-" &amp; RunId and rider
    ''' 984 must match the Bearer header and rider_id that the tests expect in the received log.
    ''' </summary>
    Protected Sub New(sys As String, branchField As String, designerUrl As String)
        Me.Sys = sys
        Me.BranchField = branchField
        Me.DesignerUrl = designerUrl
        branch = "b" & RunId
        ' Deletes and recreates the system's folder, so ok and nok leftovers from the previous
        ' test are gone before in is created inside it.
        NewFolder(Sys)
        folderIn = NewFolder(Sys, "in")
        Settings.Write(Sys & "_aktiv", True)
        Settings.Write(Sys & "_in", folderIn & "\")
        ' The URL ends with a slash, and the log shows requests to /sys/get_orders, so the plugin
        ' appends the method name to it.
        Settings.Write(Sys & "_api_url", $"{StubUrl}/{Sys.ToLower}/")
        Settings.Write(Sys & "_api_key", "key-" & RunId)
        Settings.Write(Sys & "_restaurant_id", branch)
        Settings.Write(Sys & "_rider_id", "984")
    End Sub

    Public Overrides Sub Dispose()
        ' Turns the plugin off in the shared settings file, so later starts of the program in
        ' other tests don't find it active.
        Settings.Write(Sys & "_aktiv", False)
        MyBase.Dispose()
    End Sub

    Private Function Box(form As FormStart, name As String) As TextBox
        ' Find returns Nothing when no control matches, so a wrong name fails later as a null
        ' reference rather than as an assertion.
        Return Find(Of TextBox)(Plugin(form), "TextBox" & name)
    End Function

    ''' <summary>An order: a delivery paid cash with a variant, an add-on and an ß, or a pickup paid online without a delivery time.</summary>
    Private Function Order(id As String, delivery As Boolean) As String
        ' Single quotes keep the JSON readable inside a VB string. The final line turns them into
        ' double quotes, so no value may contain a single quote. In the delivery, total 19.00 is 2
        ' × (8.50 + 1.00 add-on), and 19.00 + 2.50 delivery gives final_total 21.50.
        Dim json = If(delivery,
            "{'id':'@id','branch_id':'@b','payment_method':'cod','username':'Anna Berger','user_mobile':'0664 1234567','user_email':'anna@example.com',
              'address':'Graben 12, 1010 Wien','notes':'Eingang Straßenseite','serviceFee':'0',
              'order_items':[{'product_id':'11','product_name':'Pizza Margherita','variant_name':'groß','tax_percent':'10','quantity':'2','price':'8.50',
                              'add_ons':[{'id':'5','qty':'1','title':'Oliven','price':'1.00'}]}],
              'total':'19.00','delivery_charge':'2.50','final_total':'21.50','delivery_time':'2026-03-20 18:00:00','self_pickup_time':null,
              'is_self_pick_up':'0','date_added':'2026-03-20 17:05:00'}",
            "{'id':'@id','branch_id':'@b','payment_method':'Stripe','username':'Karl Huber','user_mobile':'0676 7654321','user_email':'',
              'address':'','notes':'','serviceFee':'0',
              'order_items':[{'product_id':'31','product_name':'Lasagne','tax_percent':'10','quantity':'1','price':'9.90'}],
              'total':'9.90','delivery_charge':'0','final_total':'9.90','self_pickup_time':'2026-03-21 13:00:00',
              'is_self_pick_up':'1','date_added':'2026-03-21 12:30:00'}")
        ' Fills the @id and @b placeholders only after the quotes are swapped.
        Return json.Replace("'", """").Replace("@id", id).Replace("@b", branch)
    End Function

    ''' <summary>Puts two orders and one with an id that is no file name into the stand-in, polls with the timer and books with "Importiere Dateien".</summary>
    Private Function PollAndBook(form As FormStart) As String()
        ' Prefixing with 1 and 2 keeps the two ids apart from each other and tied to this run.
        Dim ids = {"1" & RunId, "2" & RunId}
        PutOrder(Sys.ToLower, ids(0) & ".json", Order(ids(0), True))
        PutOrder(Sys.ToLower, ids(1) & ".json", Order(ids(1), False))
        ' The file name is valid, but the id inside contains a slash. Only the other two orders
        ' become xml files, and the first test checks that nothing with Woher ending in "/" &
        ' RunId gets booked.
        PutOrder(Sys.ToLower, "3" & RunId & ".json", Order("3/" & RunId, True))
        ' The count is checked right after the tick, so download and conversion finish within the
        ' tick call.
        Tick(Timer(form))
        Assert.Equal(2, Xmls(folderIn, "in"))
        ' Both files move to ok; the count of 2 holds because the constructor left ok empty.
        Click(Find(Of Button)(Plugin(form), "Importiere Dateien"))
        Assert.Equal(2, Xmls(folderIn, "ok"))
        Return ids
    End Function

    <Fact>
    Public Sub SpeichernWritesTheKeysAndRiderTheyComeBackOnRestartAktivSwitches()
        ' Clearing both settings exercises the start-up defaults checked below.
        Settings.Write(Sys & "_api_key", Nothing)
        Settings.Write(Sys & "_api_url", Nothing)
        Dim form = StartProgram()
        ' A missing key turns its box red and unchecks Aktiv; a missing URL keeps the designer's.
        Assert.Equal({"API KEY hier ...", DesignerUrl}, {Box(form, "APIKEY"), Box(form, "APIURL")}.Select(Function(b) Ui(Function() b.Text)))
        Assert.Equal(Color.Red, Ui(Function() Box(form, "APIKEY").BackColor))
        Assert.False(Ui(Function() Timer(form).Enabled))

        Ui(Sub()
               Box(form, "APIKEY").Text = "k-4711"
               Box(form, "APIURL").Text = StubUrl & "/x/"
               Box(form, "RiderId").Text = "77"
           End Sub)
        Click(Find(Of Button)(Plugin(form), "Speichern"))

        ' restaurant_id was never typed in, yet it still holds the constructor's branch after
        ' Speichern.
        Assert.Equal({"k-4711", StubUrl & "/x/", "77", branch}, {"api_key", "api_url", "rider_id", "restaurant_id"}.Select(Function(k) Settings.Read(Sys & "_" & k)))
        Assert.True(Ui(Function() Timer(form).Enabled))
        ' The constructor created only in, so the ok sibling shows that Speichern creates it.
        Assert.True(Directory.Exists(folderIn.Replace("\", "/").Replace("/in", "/ok")))
        ' A restart reads the values back from settings; FolderIn shows the trailing backslash
        ' that the constructor wrote.
        form = StartProgram()
        Assert.Equal({"k-4711", StubUrl & "/x/", "77", branch, folderIn & "\"},
                     {"APIKEY", "APIURL", "RiderId", "RestaurantId", "FolderIn"}.Select(Function(b) Ui(Function() Box(form, b).Text)))
        ' OnClick toggles the check box and writes aktiv at once, before any Speichern.
        Click(Find(Of CheckBox)(Plugin(form), "CheckBoxAktiv"))
        Assert.False(Settings.ReadBoolean(Sys & "_aktiv"))
        Click(Find(Of Button)(Plugin(form), "Speichern"))
        Assert.False(Ui(Function() Timer(form).Enabled))
        ' Ticking Aktiv again starts the download without Speichern.
        Click(Find(Of CheckBox)(Plugin(form), "CheckBoxAktiv"))
        Assert.True(Settings.ReadBoolean(Sys & "_aktiv"))
        Assert.True(Ui(Function() Timer(form).Enabled))
        Assert.Equal("true", FunctionsVars.VarValue("Online Bestellungen_enabled"))
    End Sub

    <Fact>
    Public Sub TimerPostsGetOrdersWithBearerConvertsTwoOfThreeAndImportiereDateienBooksThem()
        ' The log only grows, so its length before the start lets Received return just this test's
        ' requests.
        Dim since = Received(Sys.ToLower).Length
        Dim form = StartProgram()

        Dim ids = PollAndBook(form)

        ' Each logged request is the request line, the Authorization header and the form body,
        ' each followed by a line feed.
        Assert.Contains($"POST /{Sys.ToLower}/get_orders{vbLf}Authorization: Bearer key-{RunId}{vbLf}{BranchField}={branch}&active_status=pending{vbLf}", Received(Sys.ToLower, since))
        Dim delivery = Sys & ":orderid:" & ids(0)
        ' Cash on delivery gives Bar and Bezahlt 0; SummeBrutto is final_total 21.50 stored with
        ' four decimals; Zustellzeit is rewritten into day.month.year order.
        Assert.Equal($"{Sys}|2026-03-20 17:05:00|Zustellung|20.03.2026 18:00:00|Bar|0|21.5000|Eingang Straßenseite",
                     Vorgang(delivery, "System, Datum, TransportMethode, Zustellzeit, ZahlungsMethode, Bezahlt, SummeBrutto, Notiz"))
        ' Only DeinRestaurant appends the variant to the name. The add-on and the delivery charge
        ' each become their own article line.
        Assert.Equal(If(Sys = "DeinRestaurant", "Pizza Margherita groß", "Pizza Margherita") & "|extra Oliven|Zustellgebühr", Artikel(delivery))
        Assert.Contains("<totaldiscount>0</totaldiscount>", File.ReadAllText(folderIn.Replace("\", "/").Replace("/in", "/ok/") & ids(0) & ".xml"))
        ' The online-paid pickup gives Bezahlt 1 and Abholung, and Zustellzeit comes from
        ' self_pickup_time.
        Assert.Equal($"{Sys}|Abholung|21.03.2026 13:00:00|1|9.9000", Vorgang(Sys & ":orderid:" & ids(1), "System, TransportMethode, Zustellzeit, Bezahlt, SummeBrutto"))
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM buchVorgang WHERE Woher LIKE @p0", "%/" & RunId))
    End Sub

    <Fact>
    Public Sub ImportiereDateiBooksTheChosenFile()
        Dim chosen = Path.Combine(NewFolder(Sys, "chosen").Replace("\", "/"), "R" & RunId & ".xml")
        ' The xml has no order id, so Woher below is built from the file name without its
        ' extension.
        File.WriteAllText(chosen, "<request><order><orderdate>20.03.2026 18:00:00</orderdate><products>" &
                          "<product><productid>7</productid><number>2</number><name>Tiramisu</name><price>4.50</price></product></products></order></request>")
        Dim form = StartProgram()

        ChooseFile(Find(Of Button)(Plugin(form), "Importiere Datei"), chosen)

        Dim woher = Sys & ":orderid:R" & RunId
        ' Booking a chosen file finishes later, so the test polls instead of checking once.
        Assert.True(WaitFor(Function() Scalar("SELECT COUNT(*) FROM buchVorgang WHERE Woher = @p0", woher) = 1))
        ' The orderdate written as day.month.year is stored as year-month-day.
        Assert.Equal($"{Sys}|2026-03-20 18:00:00", Vorgang(woher, "System, Datum"))
        Assert.Equal("Tiramisu", Artikel(woher))
    End Sub

    <Fact>
    Public Sub InfoAndStatusPostUpdateOrderStatusWithTheRiderAndTheReplyIsStored()
        Dim form = StartProgram()
        Dim id = PollAndBook(form)(0)
        Dim n = Nummer(Sys & ":orderid:" & id)
        Dim since = Received(Sys.ToLower).Length

        ' Info 20 is sent as status preparing, and ZUGESTELLT as delivered.
        Command(New IntraSellVorgangInfoCommand With {.Typ = "AU", .Nummer = n, .Info = "20"})
        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "ZUGESTELLT", .command = IntraSellCommands.Status})

        ' Only a system that names its branch field partner_id sends partner_id here; TalleLor
        ' uses external_branch_id and sends none.
        Dim partner = If(BranchField = "partner_id", $"partner_id={branch}&", "")
        Dim sent = $"POST /{Sys.ToLower}/update_order_status{vbLf}Authorization: Bearer key-{RunId}{vbLf}{partner}order_id={id}&status=@s&rider_id=984{vbLf}{vbLf}"
        Assert.Equal(sent.Replace("@s", "preparing") & sent.Replace("@s", "delivered"), Received(Sys.ToLower, since))
        ' The reply echoes the sent fields and is stored verbatim; the four closing braces in the
        ' interpolated string yield two.
        Dim reply = "{""error"":false,""data"":{" & If(partner = "", "", $"""partner_id"":""{branch}"",") & $"""order_id"":""{id}"",""status"":""@s"",""rider_id"":""984""}}}}"
        Assert.Equal(reply.Replace("@s", "preparing"), Eigenschaft(n, "Send order info " & Sys))
        Assert.Equal(reply.Replace("@s", "delivered"), Eigenschaft(n, "Send order status " & Sys))
    End Sub
End Class

Public Class TalleLorTests
    Inherits RestaurantAdminTests

    Public Sub New()
        ' external_branch_id is the get_orders field; the URL is the one the box shows when no URL
        ' setting exists.
        MyBase.New("TalleLor", "external_branch_id", "https://admin.tallelor.at/admin/app/v1/api/")
    End Sub

    Protected Overrides Function Plugin(form As FormStart) As UserControl
        Return form.UcTalleLor1
    End Function

    Protected Overrides Function Timer(form As FormStart) As Timer
        Return form.UcTalleLor1.TimerOnlineCheck
    End Function
End Class
