' Listens for command events raised through ModuleGlobal.CommandRequestEvent and forwards order
' info and order status for a Vorgang to the external ordering system it came from. Init must run
' before any event reaches this instance: it prepares vorgang with the database connection string
' and subscribes the handler. For each command the Vorgang's woher column is read. The text before
' its first colon names the source system, and stripping its "<system>:orderid:" prefix leaves the
' external order id for the matching client. The serialized command and any non-Nothing client
' result are written back as Vorgang properties through vorgang.
Imports IntraSell_Net_Base
Imports IntraSell_DLL

Public Class IntraSellCommandListener

    ''' <summary>
    ''' Used by both command handlers to read and write Vorgang properties; it is initialized with
    ''' the connection string only on the instance whose Init subscribes.
    ''' </summary>
    Private vorgang As IntraSellVorgang = New IntraSellVorgang
    ''' <summary>
    ''' Shared across all instances, so only the first Init call in the process initializes its own
    ''' vorgang and registers the handler; Init on any later instance does neither, until the
    ''' registered instance is destroyed.
    ''' </summary>
    Private Shared InitDone As Boolean = False
    ''' <summary>
    ''' Set only on the instance whose Init subscribed, so that only that instance's Destroy clears
    ''' InitDone.
    ''' </summary>
    Private subscribed As Boolean

    ''' <summary>
    ''' After the first Init in the process, later calls on this or any other instance do nothing
    ''' until the subscribing instance is destroyed.
    ''' </summary>
    Public Sub Init()
        If Not InitDone Then
            Vorgang.Init(IntraSell_Dll.FunctionsDB.GetConnString)
            AddHandler ModuleGlobal.CommandRequestEvent, AddressOf CommandRequestHandler
            InitDone = True
            subscribed = True
        End If
    End Sub

    Public Sub Destroy()
        ' Runs unconditionally; removing a handler that was never added leaves the event's handler
        ' list unchanged.
        RemoveHandler ModuleGlobal.CommandRequestEvent, AddressOf CommandRequestHandler
        If subscribed Then InitDone = False
    End Sub

    ''' <summary>
    ''' Every raised command is logged in serialized form before dispatch. Exceptions from either
    ''' handler are logged with message and full exception and are not rethrown, so they never
    ''' propagate back to the code that raised the event.
    ''' </summary>
    Public Sub CommandRequestHandler(cmd As IntraSellCommand)
        Try
            WriteLog("CommandRequestHandler cmd: " & cmd.Serialize)

            If TypeOf cmd Is IntraSellVorgangInfoCommand Then HandleInfoCommand(cmd)
            If TypeOf cmd Is IntraSellVorgangStatusCommand Then HandleStatusCommand(cmd)

        Catch ex As Exception
            WriteLog("CommandRequestHandler Fehler: " & ex.Message)
            WriteLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the "ZalmeDor:InstanzNr" property only when it is exactly "2"; any other value, or
    ''' an error during lookup, yields an empty string.
    ''' </summary>
    Private Function GetInstanzNr(ByVal cmd As IntraSellVorgangCommand) As String
        GetInstanzNr = ""
        Try
            GetInstanzNr = vorgang.GetVorgangEigenschaft(cmd.Typ, cmd.Nummer, "ZalmeDor:InstanzNr")
            If GetInstanzNr <> "2" Then
                GetInstanzNr = ""
            End If
        Catch ex As Exception
            WriteLog("GetInstanzNr Fehler: " & ex.Message)
        End Try
    End Function

    Private Sub HandleInfoCommand(ByVal cmd As IntraSellVorgangInfoCommand)
        ' Val keeps only the leading numeric part of Nummer, e.g. "12abc" becomes 12, and single
        ' quotes in Typ are doubled, so "A'B" becomes 'A''B' inside the literal.
        Dim s As String = String.Format("Select woher from buchVorgang where Nummer={0} and Typ='{1}'", Val(cmd.Nummer), Replace(cmd.Typ, "'", "''"))
        Dim o = FirstRow(s)
        ' A DBNull woher ends processing before anything is written to the Vorgang.
        If IsDBNull(o) Then Exit Sub
        Dim sWoher As String = o

        If sWoher Is Nothing Then Exit Sub
        ' Written before any client call, so it is recorded even when no system prefix matches
        ' below.
        vorgang.SetVorgangEigenschaft(cmd.Typ, cmd.Nummer, "ZalmeDor:CommandRequestHandler", cmd.Serialize) ' info zum Vorgang 
        Dim SentOK As String = Nothing
        ' For woher "mjam:orderid:4711", Origin is "mjam"; it becomes part of the result property
        ' name below.
        Dim Origin As String = sWoher.Split(CChar(":"))(0)
        ' Info in einzelne Abläufe reinpacken
        If sWoher.Contains(Systems.bradavik.ToString & ":orderid:") Then
            sWoher = sWoher.Replace(Systems.bradavik.ToString & ":orderid:", "")
            ' The return value is not captured here or in the VIP branch, so SentOK stays Nothing
            ' and no result property is written for these two systems.
            LieferserviceConfirm.SendOrderStatus(sWoher, cmd.Info)
        ElseIf sWoher.Contains(Systems.bradavikposapi.ToString & ":orderid:") Then
            sWoher = sWoher.Replace(Systems.bradavikposapi.ToString & ":orderid:", "")
            Dim LieferserviceConfirm As LieferservicePOSAPIConfirm = New LieferservicePOSAPIConfirm
            ' Only this client receives the instance number, which is either "2" or an empty
            ' string.
            SentOK = LieferserviceConfirm.SendOrderZustellzeit(sWoher, cmd.Info, GetInstanzNr(cmd))
        ElseIf sWoher.Contains(Systems.hungrylama.ToString & ":orderid:") Then
            sWoher = sWoher.Replace(Systems.hungrylama.ToString & ":orderid:", "")
            Dim HungryLamaConfirm As HungryLamaConfirm = New HungryLamaConfirm
            SentOK = HungryLamaConfirm.SendOrderZustellzeit(sWoher, cmd.Info)
        ElseIf sWoher.Contains(Systems.VIP.ToString & ":orderid:") Then
            sWoher = sWoher.Replace(Systems.VIP.ToString & ":orderid:", "")
            VIPClient.SendOrderStatus(sWoher, cmd.Info, "NEU")
        ElseIf sWoher.Contains(Systems.appsmart.ToString & ":orderid:") Then
            sWoher = sWoher.Replace(Systems.appsmart.ToString & ":orderid:", "")
            SentOK = AppSmartClient.SendOrderStatus(sWoher, cmd.Info, "NEU")
        ElseIf sWoher.Contains(Systems.mjam.ToString & ":orderid:") Then
            sWoher = sWoher.Replace(Systems.mjam.ToString & ":orderid:", "")
            Dim DeliveryHeroPOSPluginClient As DeliveryHeroPOSPluginConfirm = New DeliveryHeroPOSPluginConfirm
            SentOK = DeliveryHeroPOSPluginClient.SendOrderZustellzeit(sWoher, cmd.Info)
        ElseIf sWoher.Contains(Systems.ecaupo.ToString & ":orderid:") Then
            sWoher = sWoher.Replace(Systems.ecaupo.ToString & ":orderid:", "")
            SentOK = ECaupoClient.SendOrderStatus(sWoher, cmd.Info, "NEU")
        ElseIf sWoher.Contains(Systems.apro.ToString & ":orderid:") Then
            sWoher = sWoher.Replace(Systems.apro.ToString & ":orderid:", "")
            Dim AproClient As AProClient = New AProClient
            SentOK = AproClient.SendOrderStatus(sWoher, cmd.Info, "NEU")
        ElseIf sWoher.Contains(Systems.TalleLor.ToString & ":orderid:") Then
            sWoher = sWoher.Replace(Systems.TalleLor.ToString & ":orderid:", "")
            Dim TalleLorClient As TalleLorClient = New TalleLorClient
            SentOK = TalleLorClient.SendOrderStatus(sWoher, cmd.Info, "NEU")
        End If

        ' Stored under "Send order info <Origin>", e.g. "Send order info mjam".
        If SentOK IsNot Nothing Then
            vorgang.SetVorgangEigenschaft(cmd.Typ, cmd.Nummer, "Send order info " & Origin.ToString, SentOK) ' sentok zum Vorgang 
        End If
    End Sub

    Private Sub HandleStatusCommand(ByVal cmd As IntraSellVorgangStatusCommand)
        Dim s As String = String.Format("Select woher from buchVorgang where Nummer={0} and Typ='{1}'", Val(cmd.Nummer), Replace(cmd.Typ, "'", "''"))
        Dim o = FirstRow(s)
        If IsDBNull(o) Then Exit Sub
        ' Status commands go through the same woher lookup and Nothing check as info commands.
        Dim sWoher As String = o
        ' Die Systeme, die nicht von ZalmeDor angebunden sind können hier übergangen werden. Der Grund:
        ' Wenn wir in dieser Funktion eine Rückgabe mit vorgang.SetVorgangEigenschaft(dann wird der Vorgang auf erledigt gestezt  
        ' [OnIntraSell].[dbo].[buchEigenschaft] ,dieser Teil muss von der jeweiligen Schnittstelle erledigt werden. z.B  lieferservice.CashDeskOrderStatus(strLOrderid, StatusType.done) <-- für Richtungsentscheidung
        If IsDBNull(sWoher) Then Exit Sub
        If sWoher Is Nothing Then Exit Sub
        vorgang.SetVorgangEigenschaft(cmd.Typ, cmd.Nummer, "ZalmeDor:CommandRequestHandler", cmd.Serialize) ' info zum Vorgang 
        ' Built for every status command but passed only to the hungrylama client.
        Dim vorgangInBearbeitung As VorgangInBearbeitung = New VorgangInBearbeitung(cmd.Typ, cmd.Nummer)
        Dim Origin As String = sWoher.Split(CChar(":"))(0)
        ' Status commands with any other command value stop here, after only the
        ' CommandRequestHandler property has been recorded.
        If cmd.command = IntraSellCommands.vorgangstatus Then
            Dim SentOK As String = Nothing
            ' Info in einzelne Abläufe reinpacken
            ' Zurzeit noch nicht notwendig
            If sWoher.Contains(Systems.bradavik.ToString & ":orderid:") Then
            ElseIf sWoher.Contains(Systems.bradavikposapi.ToString & ":orderid:") Then
                sWoher = sWoher.Replace(Systems.bradavikposapi.ToString & ":orderid:", "")
                Dim LieferserviceConfirm As LieferservicePOSAPIConfirm = New LieferservicePOSAPIConfirm
                SentOK = LieferserviceConfirm.SendOrderStatus(sWoher, cmd.Status, GetInstanzNr(cmd))
            ElseIf sWoher.Contains(Systems.hungrylama.ToString & ":orderid:") Then
                sWoher = sWoher.Replace(Systems.hungrylama.ToString & ":orderid:", "")
                Dim HungryLamaConfirm As HungryLamaConfirm = New HungryLamaConfirm
                SentOK = HungryLamaConfirm.SendOrderStatus(vorgangInBearbeitung, sWoher, cmd.Status)
            ElseIf sWoher.Contains(Systems.VIP.ToString & ":orderid:") Then
                sWoher = sWoher.Replace(Systems.VIP.ToString & ":orderid:", "")
                ' Here, and for appsmart, apro and TalleLor, "0" takes the place that cmd.Info has
                ' in HandleInfoCommand. The VIP result is discarded, as it is in the info path.
                VIPClient.SendOrderStatus(sWoher, "0", cmd.Status)
            ElseIf sWoher.Contains(Systems.appsmart.ToString & ":orderid:") Then
                sWoher = sWoher.Replace(Systems.appsmart.ToString & ":orderid:", "")
                SentOK = AppSmartClient.SendOrderStatus(sWoher, "0", cmd.Status)
            ElseIf sWoher.Contains(Systems.mjam.ToString & ":orderid:") Then
                sWoher = sWoher.Replace(Systems.mjam.ToString & ":orderid:", "")
                Dim DeliveryHeroPOSPluginClient As DeliveryHeroPOSPluginConfirm = New DeliveryHeroPOSPluginConfirm
                SentOK = DeliveryHeroPOSPluginClient.SendOrderStatus(sWoher, cmd.Status)
            ElseIf sWoher.Contains(Systems.apro.ToString & ":orderid:") Then
                sWoher = sWoher.Replace(Systems.apro.ToString & ":orderid:", "")
                Dim AproClient As AProClient = New AProClient
                SentOK = AproClient.SendOrderStatus(sWoher, "0", cmd.Status)
            ElseIf sWoher.Contains(Systems.TalleLor.ToString & ":orderid:") Then
                sWoher = sWoher.Replace(Systems.TalleLor.ToString & ":orderid:", "")
                Dim TalleLorClient As TalleLorClient = New TalleLorClient
                SentOK = TalleLorClient.SendOrderStatus(sWoher, "0", cmd.Status)
            End If
            ' The key "Send order status <Origin>" differs from the info result key, so one
            ' Vorgang can hold both results.
            If SentOK IsNot Nothing Then
                vorgang.SetVorgangEigenschaft(cmd.Typ, cmd.Nummer, "Send order status " & Origin.ToString, SentOK) ' sentok zum Vorgang 
            End If
        End If
    End Sub

End Class
