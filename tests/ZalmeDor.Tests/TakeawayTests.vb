Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports ZalmeDor.Tests.PosApiTests

''' <summary>
''' The Takeaway relay plugin (instance "" on the designer's tab, 2 to 4 made by LadePlugins) against the
''' relay's stand-in (www.talsavik.example through the TLS front) and the MQTT broker of this machine.
''' </summary>
Public Class TakeawayTests
    Implements IDisposable
    ' Per test, so that the MQTT subscriptions of programs started by earlier tests don't take its messages.
    Private ReadOnly RunId As String = Now.ToString("HHmmssfff")

    Public Sub New()
        Init()
        ' Dispose is reused here, so every test starts with all four instances switched off and no
        ' pop-ups open, just as it ends.
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each nr In {"", "2", "3", "4"}
            Settings.Write("takeaway_POSAPI_aktiv" & nr, False)
        Next
        CloseAll(Of PopUp)()
    End Sub

    Private Function RemoteId(nr As String) As String
        Return "ta" & nr & "-" & RunId
    End Function

    ''' <summary>An active instance with numeric restaurant id 7&lt;nr&gt;&lt;run&gt;; returns its in folder (ending in "\").</summary>
    Private Function Configure(nr As String) As String
        NewFolder("ta" & nr)
        Dim folderIn = NewFolder("ta" & nr, "in") & "\"
        Settings.Write("takeaway_POSAPI_aktiv" & nr, True)
        Settings.Write("takeaway_POSAPI_in" & nr, folderIn)
        ' The numeric restaurant id is "7" & nr & RunId, so instance "2" gives "72<run>". The
        ' relay's state, the logout path and the status URL all expect that value.
        Settings.Write("takeaway_POSAPI_restaurant_id" & nr, "7" & nr & RunId)
        Settings.Write("takeaway_POSAPI_remote_id" & nr, RemoteId(nr))
        Settings.Write("takeaway_POSAPI_api_key" & nr, "tk" & nr)
        ' The relay URL's <remoteId> placeholder is filled with the instance's remote id. This
        ' gives the order paths that OrderRequests counts.
        Settings.Write("takeaway_POSAPI_api_url" & nr, "https://www.talsavik.example/DeliveryHeroPOSPlugin/takeaway/order/<remoteId>")
        Return folderIn
    End Function

    Private Function PutOrder(nr As String, id As String) As String
        Return PutOrderInto(Path.Combine(StubData, "takeaway", "orders", RemoteId(nr)), id, True)
    End Function

    ''' <summary>The plugin of the instance as the program placed it.</summary>
    Private Function Plugin(form As FormStart, nr As String) As ucTakeaway_POSAPI
        ' This searches every tab page, because instances 2 to 4 sit on tabs made at run time.
        ' Single fails when no control, or more than one, has the number, so a plain call acts as
        ' a check that exactly one exists.
        Return Ui(Function() form.TabControlPlugins.TabPages.Cast(Of TabPage).SelectMany(Function(t) t.Controls.OfType(Of ucTakeaway_POSAPI)).Single(Function(p) p.InstanzNr = nr))
    End Function

    Private Function State(nr As String) As String
        Dim f = Path.Combine(StubData, "takeaway", "state", RemoteId(nr) & ".json")
        ' The result is empty while the relay has not yet written a state for the remote id, so a
        ' Contains check simply keeps waiting.
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function

    Private Function OrderRequests(nr As String, Optional since As Integer = 0) As Integer
        Return Received("takeaway", since).Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.StartsWith($"GET /DeliveryHeroPOSPlugin/takeaway/order/{RemoteId(nr)}/"))
    End Function

    <Fact>
    Public Sub SettingsPerInstanceRemoteIdFromFirmaSavedAndReadBackAktiv()
        ' With the instance 3 keys cleared, the remote id is derived from FIRMA. "Pizza Roma
        ' <run>" becomes "pizza-roma-<run>", in lower case with hyphens. The instance stays
        ' unticked although its stored flag is true.
        FunctionsVars.SetVarValue("FIRMA", "Pizza Roma " & RunId)
        Dim folderIn = NewFolder("ta3-save", "in") & "\"
        For Each key In {"in", "restaurant_id", "remote_id", "api_key"}
            Settings.Write("takeaway_POSAPI_" & key & "3", Nothing)
        Next
        Settings.Write("takeaway_POSAPI_aktiv3", True)
        Dim form = StartProgram()
        Dim ta3 = Plugin(form, "3")
        Assert.Equal("pizza-roma-" & RunId, Ui(Function() ta3.TextBoxRemoteId.Text))
        Assert.False(Ui(Function() ta3.CheckBoxAktiv.Checked))

        Ui(Sub()
               ta3.TextBoxFolderIn.Text = folderIn
               ta3.TextBoxRestaurantId.Text = "73" & RunId
               ta3.TextBoxAPIKEY.Text = "tk3"
           End Sub)
        ' Saving with a numeric restaurant id, a folder and a key ticks the active box.
        Click(ta3.ButtonSave)

        Assert.Equal("pizza-roma-" & RunId, Settings.Read("takeaway_POSAPI_remote_id3"))
        Assert.Equal("73" & RunId, Settings.Read("takeaway_POSAPI_restaurant_id3"))
        Assert.True(Ui(Function() ta3.CheckBoxAktiv.Checked))
        Click(ta3.CheckBoxAktiv)
        Assert.False(Settings.ReadBoolean("takeaway_POSAPI_aktiv3"))
        Click(ta3.CheckBoxAktiv)
        Assert.True(Settings.ReadBoolean("takeaway_POSAPI_aktiv3"))
        Assert.Equal("true", FunctionsVars.VarValue("Online Bestellungen_enabled"))
        ' A restaurant id that is not a number, such as "Roma", unticks the active box on save.
        Ui(Sub() ta3.TextBoxRestaurantId.Text = "Roma")
        Click(ta3.ButtonSave)
        Assert.False(Ui(Function() ta3.CheckBoxAktiv.Checked))

        ' A numeric id is written back so that the restart loads instance 3 as active, with its
        ' timer running.
        Settings.Write("takeaway_POSAPI_restaurant_id3", "73" & RunId)
        form = StartProgram()
        ta3 = Plugin(form, "3")
        Assert.Equal({"73" & RunId, "pizza-roma-" & RunId, "tk3", folderIn}, Ui(Function() {ta3.TextBoxRestaurantId.Text, ta3.TextBoxRemoteId.Text, ta3.TextBoxAPIKEY.Text, ta3.TextBoxFolderIn.Text}))
        Assert.True(Ui(Function() ta3.CheckBoxAktiv.Checked AndAlso ta3.TimerOnlineCheck.Enabled))
        Assert.NotEqual("pizza-roma-" & RunId, Settings.Read("takeaway_POSAPI_remote_id"))
    End Sub

    <Fact>
    Public Sub SwitchingAnInstanceOnAndOffInTheOverviewKeepsOneTabPerActiveInstance()
        Configure("2")
        Dim form = StartProgram()
        Dim ta2 = Plugin(form, "2")
        ' This is the third view whose title starts with "Takeaway", counted from zero. It is
        ' looked up again on each call rather than kept.
        Dim view3 = Function() Ui(Function() form.UcSchnittstellenÜbersicht1.FlowLayoutPanel1.Controls.OfType(Of UcPluginView).Where(Function(v) v.GroupBox1.Text.StartsWith("Takeaway")).ElementAt(2))

        Click(view3().CheckBoxAktivieren)
        ' Adding instance 3 must leave the existing control of instance 2 in place, not rebuild
        ' it.
        Assert.Same(ta2, Plugin(form, "2"))
        Plugin(form, "3")
        Click(view3().CheckBoxAktivieren)

        Assert.Same(ta2, Plugin(form, "2"))
        Assert.Empty(Ui(Function() form.TabControlPlugins.TabPages.Cast(Of TabPage).SelectMany(Function(t) t.Controls.OfType(Of ucTakeaway_POSAPI)).Where(Function(p) p.InstanzNr = "3").ToList()))
    End Sub

    <Fact>
    Public Sub LoginAndLogoutButtonsSetTheRestaurantsStateAtTheRelay()
        Configure("2")
        Dim form = StartProgram()
        Dim ta2 = Plugin(form, "2")
        ' The relay's state for the remote id turns to online on start, without any click.
        Assert.True(WaitFor(Function() State("2").Contains("""online""")))

        Click(ta2.btnLogout)
        Assert.True(WaitFor(Function() State("2").Contains("""offline""")))
        Click(ta2.btnLogin)
        Assert.True(WaitFor(Function() State("2").Contains("""online""")))

        Assert.Contains($"""restaurant"": ""72{RunId}""", State("2"))
        Assert.Contains($"GET /DeliveryHeroPOSPlugin/takeaway/logout/{RemoteId("2")}/restaurant/72{RunId}/apiKey/tk2", Received("takeaway"))
        Assert.True(WaitFor(Function() ta2.btnLogin.BackColor = Color.Green AndAlso ta2.btnLogout.BackColor = Color.Green))
    End Sub

    <Fact>
    Public Sub NewOrderMessageDownloadsTheFirstNewOrderConvertsAndBooksIt()
        Dim folderIn = Configure("2")
        Dim first = PutOrder("2", "a" & RunId)
        PutOrder("2", "b" & RunId)
        Dim form = StartProgram()
        Click(Plugin(form, "2").ButtonSave)
        Dim since = Received("takeaway").Length

        ' The subscriber may still be connecting, so the message is kept on the broker (retained) until it
        ' is there; the topic is this test's own.
        Dim topic = $"{RemoteId("2")}/takeaway/neworder"
        ' The MQTT message is published to this test's own topic. "-r" keeps it on the broker, so
        ' a subscriber that connects late still gets it.
        Process.Start("mosquitto_pub", $"-r -t {topic} -m neworder").WaitForExit()

        Assert.True(WaitFor(Function() Scalar("SELECT COUNT(*) FROM buchVorgang WHERE Woher = @p0", "takeawayposapi:orderid:" & first).Equals(1L), 15))
        Dim n = Nummer("takeawayposapi:orderid:" & first)
        Assert.Equal("takeawayposapi", Scalar("SELECT System FROM buchVorgang WHERE Typ = 'AU' AND Nummer = @p0", n))
        Assert.Equal("2", Eigenschaft(n, "ZalmeDor:InstanzNr"))
        Assert.Equal(1, OrderRequests("2", since))
        Assert.True(File.Exists((folderIn & "a" & RunId & ".json").Replace("\", "/")))
        Assert.False(File.Exists((folderIn & "b" & RunId & ".json").Replace("\", "/")))
    End Sub

    <Fact>
    Public Sub DownloadTakesEachOrderOnceTheFirstInstanceIsNotTagged()
        Dim folderIn = Configure("")
        Dim name = PutOrder("", "c" & RunId)
        Dim form = StartProgram()
        Dim since = Received("takeaway").Length

        Click(form.UcTakeaway_POSAPI1.ButtonTestDownload)
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") = 1))
        ' The second download lists the orders again, which makes two list requests. It must not
        ' fetch order "c" a second time, so only one order request is counted.
        Click(form.UcTakeaway_POSAPI1.ButtonTestDownload)
        Assert.True(WaitFor(Function() Received("takeaway", since).Split({vbLf}, StringSplitOptions.None).Count(Function(l) l = $"GET /DeliveryHeroPOSPlugin/takeaway/order/{RemoteId("")}") = 2))
        Ui(Sub() form.FileImportChecks())

        Assert.StartsWith("File Prüfung um", Ui(Function() form.UcTakeaway_POSAPI1.LabelLastCheck.Text))
        Assert.Equal(1, OrderRequests("", since))
        Dim n = Nummer("takeawayposapi:orderid:" & name)
        ' Orders of the first instance get no InstanzNr property; only instances 2 and up are
        ' tagged.
        Assert.Null(Eigenschaft(n, "ZalmeDor:InstanzNr"))
        Assert.Equal(1, Xmls(folderIn, "ok"))

        ' A download started while the timer's is still running, a new order come in between: the timer
        ' polls again when both are done.
        Dim timer = form.UcTakeaway_POSAPI1.TimerOnlineCheck
        ' Everything here runs on the UI thread. The timer's download is started, a new order "e"
        ' arrives during the sleep, and a manual download is clicked while the first is running.
        ' Once both finish, the timer has to poll again, which brings "e" into "in", and it is
        ' running again afterwards.
        Ui(Sub()
               Tick(timer)
               Threading.Thread.Sleep(1000)
               PutOrder("", "e" & RunId)
               Click(form.UcTakeaway_POSAPI1.ButtonTestDownload)
           End Sub)
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") = 1))
        Assert.True(Ui(Function() timer.Enabled))
    End Sub

    <Fact>
    Public Sub StatusAndInfoOfAnInstance2OrderGoToTheRelayWithItsIdsAndTheReplyIsStored()
        Dim folderIn = Configure("2")
        Dim name = PutOrder("2", "d" & RunId)
        Dim form = StartProgram()
        Click(Plugin(form, "2").ButtonTestDownload)
        Assert.True(WaitFor(Function() Xmls(folderIn, "in") = 1))
        Ui(Sub() form.FileImportChecks())
        Dim n = Nummer("takeawayposapi:orderid:" & name)
        Dim since = Received("takeaway").Length

        Command(New IntraSellVorgangStatusCommand With {.Typ = "AU", .Nummer = n, .Status = "abgeschlossen", .command = IntraSellCommands.Status})
        Command(New IntraSellVorgangInfoCommand With {.Typ = "AU", .Nummer = n, .Info = "Fahrer unterwegs"})

        Dim sent = Received("takeaway", since)
        Dim url = $"POST /DeliveryHeroPOSPlugin/takeaway/postOrderStatus/{RemoteId("2")}/restaurant/72{RunId}/apiKey/tk2"
        ' Status "abgeschlossen" goes to the relay as "confirmed", with an empty Authorization
        ' header and an empty changedDeliveryTime. The info command also sends "confirmed", but
        ' with its text prefixed by "Zustellung" and a changedDeliveryTime filled in UTC with a
        ' "+00:00" suffix.
        Assert.Contains($"{url}{vbLf}Authorization: {vbLf}{{""id"":""d{RunId}"", ""status"":""confirmed"", ""key"":""Kd{RunId}"", ""text"":""Order Status abgeschlossen"", ""changedDeliveryTime"":""""}}", sent)
        Assert.Matches($"{url}\nAuthorization: \n{{""id"":""d{RunId}"", ""status"":""confirmed"", ""key"":""Kd{RunId}"", ""text"":""Zustellung Fahrer unterwegs"", ""changedDeliveryTime"":""\d{{4}}-\d\d-\d\dT\d\d:\d\d:\d\d\+00:00""}}", sent)
        Assert.Equal("2", Eigenschaft(n, "ZalmeDor:InstanzNr"))
        Assert.Equal("Takeaway POSAPI SetOrderStatus OK", Eigenschaft(n, "Send order status takeawayposapi"))
        Assert.Equal("Takeaway POSAPI SetOrderStatus OK", Eigenschaft(n, "Send order info takeawayposapi"))
    End Sub
End Class
