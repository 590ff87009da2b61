Imports IntraSell_DLL
Imports IntraSell_Net_Base

''' <summary>IntraSell's commands through IntraSellCommandListener, and the Ninja courier booking.</summary>
Public Class CommandTests
    ''' <summary>
    ''' Shared because xUnit makes a new instance for every test; together with DbName it gives each
    ''' booked order its own id.
    ''' </summary>
    Private Shared nextOrder As Integer = 1
    Private ReadOnly ninjaData As String = Path.Combine(StubData, "ninja")
    ' The restaurant of this test, so that bookings of earlier runs (same AU numbers) don't count.
    Private ReadOnly restaurant As String = "132-" & Now.Ticks

    Public Sub New()
        Init()
        Settings.Write("Ninja_api_url", StubUrl & "/api/v1/talsavik/webhook/order")
        Settings.Write("Ninja_api_key", "ninja-key")
        Settings.Write("Ninja_restaurant_id", restaurant)
        StartProgram()
    End Sub

    ''' <summary>Books an order of the system through the standard import; returns its AU number.</summary>
    Private Function BookOrder(system As String) As Integer
        Dim id = $"cmd{DbName}{nextOrder}"
        nextOrder += 1
        Dim folder = NewFolder("commands", "in")
        ' The ok folder beside in is created before the order is loaded.
        Directory.CreateDirectory(Path.Combine(Root, "commands", "ok"))
        WriteOrder(folder, id, OrderXml())
        ' LoadFile runs on the UI thread; the system name becomes the prefix of the order's Woher.
        Ui(Sub() Call New ExtractVorgangBradaVik().LoadFile(folder & "\" & id & ".xml", system, Nothing, True))
        ' The AU number is looked up by Woher "<system>:orderid:<id>".
        Return Nummer($"{system}:orderid:{id}")
    End Function

    Private Function Status(nummer As Integer, text As String) As IntraSellVorgangStatusCommand
        Return New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = nummer, .Status = text, .command = IntraSellCommands.Status}
    End Function

    <Fact>
    Public Sub WirdZugestelltBooksANinjaCourierOnceWithinFiveSeconds()
        Dim nummer = BookOrder("VIP")

        Command(Status(nummer, "WIRD ZUGESTELLT"))

        ' The booking file is named by the escaped "ninja:<restaurant>:AU<n>", so the restaurant
        ' per test keeps runs with the same AU numbers apart.
        Dim booking = JObjectFile(Path.Combine(ninjaData, "bookings", Uri.EscapeDataString($"ninja:{restaurant}:AU{nummer}") & ".json"))
        Assert.Equal("Pizza Margherita", CStr(booking("items")(0)("name")))
        Assert.Equal("Huber", CStr(booking("dropoff_location")("contact")("last_name")))
        Assert.Contains("""id"": ""delivery-", CStr(Eigenschaft(nummer, "Send order for delivery response")))
        ' A booked courier moves the status to ZUGESTELLUNG BEAUFTRAGT and opens an Achtung
        ' window.
        Assert.Equal("ZUGESTELLUNG BEAUFTRAGT", Scalar("SELECT Status FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", nummer))
        Assert.Contains(OpenForms(Of Achtung), Function(a) Ui(Function() a.TextBoxText.Text).Contains("Fahrer wurde beauftragt"))

        ' The same status again within five seconds is skipped and recorded as a duplicate.
        Command(Status(nummer, "WIRD ZUGESTELLT"))
        Assert.Equal("SKIPPED_DUPLICATE_REQUEST", Eigenschaft(nummer, "Send order for delivery response"))
        Threading.Thread.Sleep(5000)
        CloseWindows(Of Achtung)()
        Command(Status(nummer, "WIRD ZUGESTELLT"))
        Assert.Contains("exists", CStr(Eigenschaft(nummer, "Send order for delivery response")))
        Assert.Empty(OpenForms(Of Achtung))
    End Sub

    <Fact>
    Public Sub TwoOrdersWithinFiveSecondsBothGetACourierWithoutPaymentMethodOrWithTimeSofort()
        Dim first = BookOrder("VIP")
        Dim second = BookOrder("VIP")
        ' The first order loses its payment method and the second gets 'sofort' as delivery time,
        ' both right after booking.
        Scalar("UPDATE buchVorgang SET ZahlungsMethode = NULL WHERE Typ = 'AU' AND Nummer = @p0", first)
        Scalar("UPDATE buchVorgang SET Zustellzeit = 'sofort' WHERE Typ = 'AU' AND Nummer = @p0", second)

        Command(Status(first, "WIRD ZUGESTELLT"))
        Command(Status(second, "WIRD ZUGESTELLT"))
        CloseWindows(Of Achtung)()

        Dim booking = Function(n As Integer) JObjectFile(Path.Combine(ninjaData, "bookings", Uri.EscapeDataString($"ninja:{restaurant}:AU{n}") & ".json"))
        ' With no payment method the instructions hold the label with nothing after it.
        Assert.Equal("Zahlungsmethode:", CStr(booking(first)("dropoff_location")("instructions")))
        ' 'sofort' becomes a required_at of now in UTC, within the last minute.
        Assert.InRange(CDate(booking(second)("dropoff_location")("required_at")), DateTime.UtcNow.AddMinutes(-1), DateTime.UtcNow)
    End Sub

    <Fact>
    Public Sub CourierBookingThatFailsIsRecordedAndTheStatusStays()
        ' The booking request to this address fails.
        Settings.Write("Ninja_api_url", "http://localhost:9/api/v1/talsavik/webhook/order")
        Dim nummer = BookOrder("VIP")

        Command(Status(nummer, "WIRD ZUGESTELLT"))

        Assert.StartsWith("ERROR: ", CStr(Eigenschaft(nummer, "Send order for delivery response")))
        ' After the failure the status stays Neu, and the response property starts with "ERROR: ".
        Assert.Equal("Neu", Scalar("SELECT Status FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", nummer))
    End Sub

    <Fact>
    Public Sub CommandsForUnparsableOriginOrSystemWithoutHandlerAreOnlyRecorded()
        Dim unparsable = BookOrder("VIP")
        ' 'weborder' lacks the "<system>:orderid:" form, so no system can be read from it.
        Scalar("UPDATE buchVorgang SET Woher = 'weborder' WHERE Typ = 'AU' AND Nummer = @p0", unparsable)
        ' An order of a system that has no command handler.
        Dim noHandler = BookOrder("foodraum")

        Command(Status(unparsable, "KUECHE"))
        Command(New IntraSellVorgangInfoCommand With {.Typ = "AU", .Nummer = noHandler, .Info = "20"})

        ' A command for an unparsable origin is not even recorded.
        Assert.Null(Eigenschaft(unparsable, "ZalmeDor:CommandRequestHandler"))
        Assert.Contains("""Info"":""20""", CStr(Eigenschaft(noHandler, "ZalmeDor:CommandRequestHandler")))
        ' Neither order gets a Send order property; COUNT comes back as a Long.
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM buchvorgaengeeigenschaften WHERE Nummer IN (@p0, @p1) AND Name LIKE 'Send order%'", unparsable, noHandler))
    End Sub

    <Fact>
    Public Sub VipStatusIsOnlyLoggedAndRecorded()
        Dim nummer = BookOrder("VIP")

        Command(Status(nummer, "KUECHE"))

        ' A status for this system is only written as a property and a log line.
        Assert.Equal("VIP order status sent", Eigenschaft(nummer, "Send order status VIP"))
        Assert.Contains("VIPConfirm in BradaVik client ist NICHT mehr aktiv!", File.ReadAllText("zalmedor.log"))
    End Sub

    <Fact>
    Public Sub CommandPublishedOnTheBrokerReachesTheListener()
        Dim nummer = BookOrder("VIP")
        ' The same status command the other tests pass directly, serialized for the broker.
        Dim json = Status(nummer, "ABGESCHLOSSEN").Serialize()

        Assert.True(WaitFor(Function()
                                ' Each try publishes again, so the test passes as soon as any one
                                ' publish has been handled.
                                Process.Start("mosquitto_pub", $"-t {CommandTopic()} -m '{json}'").WaitForExit()
                                Return Eigenschaft(nummer, "Send order status VIP") IsNot Nothing
                            End Function))
        Assert.Contains("ABGESCHLOSSEN", CStr(Eigenschaft(nummer, "ZalmeDor:CommandRequestHandler")))
    End Sub

    Private Function JObjectFile(file As String) As Newtonsoft.Json.Linq.JObject
        Return Newtonsoft.Json.Linq.JObject.Parse(IO.File.ReadAllText(file))
    End Function
End Class
