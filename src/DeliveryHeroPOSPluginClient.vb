' Talks to a delivery-platform POS plugin HTTP service: it builds connection settings from sandbox
' values or per-instance configuration keys, creates Basic-authenticated WebClients, posts order
' status changes and pulls new orders to disk. GetOrderAsFileAsync first downloads the list of
' order IDs for the restaurant, then fetches one order's JSON and writes it into the configured
' inbox folder. SetOrderStatus instead carries every value in the URL path of an empty POST. All
' URLs are plain concatenations onto ApiUrl, so that setting must end with "/".
Imports System.IO
Imports System.Net
Imports IntraSell_DLL.ModuleLog
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class DeliveryHeroPOSPluginClient
    ''' <summary>
    ''' Used for configuration lookups; methods whose parameter is also named settings hide this
    ''' field, which is why GetOrderAsFileAsync reaches it through Me.settings.
    ''' </summary>
    Dim settings = New IntraSell_DLL.ClassSettings

    ''' <summary>
    ''' instanzNr is appended to every key name, so "2" reads "DeliveryHero_POSPLUGIN_api_url2" and
    ''' so on, which lets several restaurant instances be configured side by side.
    ''' </summary>
    Public Function GetConnectionSettings(sandbox As Boolean, instanzNr As String) As DeliverHeroPOSPluginSettings

        Dim ret = New DeliverHeroPOSPluginSettings
        If sandbox Then
            ret.ApiUrl = "https://localhost:44398/"
            ret.remoteId = "test"
            ret.username = "YOUR_SANDBOX_USERNAME"
            ret.password = "YOUR_SANDBOX_PASSWORD"
        Else
            ret.ApiUrl = settings.Read("DeliveryHero_POSPLUGIN_api_url" + instanzNr)
            ret.remoteId = settings.Read("DeliveryHero_POSPLUGIN_restaurant_id" + instanzNr)
            ret.username = settings.Read("DeliveryHero_POSPLUGIN_restaurant_username" + instanzNr)
            ret.password = settings.Read("DeliveryHero_POSPLUGIN_restaurant_password" + instanzNr)
        End If
        Return ret
    End Function


    Public Function GetWebClient(settings As DeliverHeroPOSPluginSettings) As WebClient
        Dim url = settings.ApiUrl + "order/"
        url.Replace("<RestaurantId>", settings.remoteId)


        ' ServicePointManager is process-wide, so this pins TLS 1.2 for every later connection in
        ' the process, not just for this client.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim client = New WebClient
        client.Encoding = Text.Encoding.UTF8

        Dim username = settings.username
        Dim password = settings.password
        ' Encoding.ASCII turns any non-ASCII character in the credentials into "?" before Base64
        ' encoding.
        Dim webstring = Convert.ToBase64String(
            Text.Encoding.ASCII.GetBytes(username + ":" + password))

        client.Headers(HttpRequestHeader.Authorization) = "Basic " + webstring
        Return client
    End Function

    ''' <summary>
    ''' Passes an empty instance number, so the unsuffixed configuration keys are used.
    ''' </summary>
    Public Function SetOrderStatus(sandbox As Boolean, order As DeliverHeroPOSPluginStatusMessage) As String
        Dim instanzNr = ""
        Dim mysettings = GetConnectionSettings(sandbox, instanzNr)

        Return SetOrderStatus(mysettings, order)
    End Function

    ''' <summary>
    ''' Never throws: success or the exception message comes back as text prefixed with OK or
    ''' FAILED.
    ''' </summary>
    Private Function SetOrderStatus(settings As DeliverHeroPOSPluginSettings, orderStatus As DeliverHeroPOSPluginStatusMessage) As String
        Try
            WriteLog("DeliveryHeroPOSPluginClient POSAPI SetOrderStatus")
            Dim partialUrl As String = "{remoteId}/username/{username}/password/{password}/remoteOrder/{remoteOrderId}/status/{status}/deliveryTime/{deliveryTime}"
            ' Each value is escaped so that a slash or space cannot split or break a path segment,
            ' e.g. an id "a/b" becomes "a%2Fb".
            partialUrl = partialUrl.Replace("{remoteId}", Uri.EscapeDataString(settings.remoteId))
            partialUrl = partialUrl.Replace("{username}", Uri.EscapeDataString(settings.username))
            partialUrl = partialUrl.Replace("{password}", Uri.EscapeDataString(settings.password))
            partialUrl = partialUrl.Replace("{remoteOrderId}", Uri.EscapeDataString(orderStatus.id))
            partialUrl = partialUrl.Replace("{status}", Uri.EscapeDataString(orderStatus.status))
            partialUrl = partialUrl.Replace("{deliveryTime}", Uri.EscapeDataString(orderStatus.minuten))

            ' StatusUrl yields ApiUrl + "postOrderStatusDeliveryHero/".
            Dim url As String = settings.StatusUrl + partialUrl
            Dim client = GetWebClient(settings)
            ' The password is looked for in its escaped form because that is how it appears in the
            ' URL.
            WriteLog("DeliveryHeroPOSPluginClient POSAPI call " + url.Replace("/password/" + Uri.EscapeDataString(settings.password) + "/", "/password/***/"))
            ' POST with an empty body; every value travels escaped in the URL path, as the service's route takes them.
            Dim response As String = client.UploadString(url, "")
            Return "DeliveryHeroPOSPluginClient POSAPI SetOrderStatus OK" + response
        Catch ex As Exception
            Return "DeliveryHeroPOSPluginClient POSAPI SetOrderStatus FAILED " + ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Returns the path of at most one newly written order per call, or Nothing when nothing new
    ''' was saved.
    ''' </summary>
    Public Async Function GetOrderAsFileAsync(sandbox As Boolean, instanzNr As String) As Task(Of String)
        Dim settings = GetConnectionSettings(sandbox, instanzNr)

        Dim result = Await DownloadOrdersAsync(settings)

        ' A JSON response that is not an array, such as an object, makes DirectCast throw; a JSON
        ' null deserializes to Nothing and takes the Else branch.
        Dim jsonArray As JArray = DirectCast(JsonConvert.DeserializeObject(result), JArray)

        Dim filepath = Me.settings.Read("DeliveryHero_POSPLUGIN_in" + instanzNr)
        If (jsonArray IsNot Nothing) Then
            For Each order In jsonArray
                ' For string tokens ToString gives the raw ID, which then becomes the file name,
                ' so IDs containing path or invalid file-name characters are skipped.
                Dim orderId = order.ToString()
                If orderId.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
                    WriteLog("DeliveryHeroPOSPluginClient ungültige Order-ID übersprungen: " + orderId)
                    Continue For
                End If
                ' The folder setting is joined without a separator, e.g. "C:\in\" + "123" gives
                ' "C:\in\123.json", so it must end with one.
                Dim orderfilename = filepath & orderId & ".json"
                ' An existing file means the order was already fetched, which keeps repeated polls
                ' from saving it twice.
                If File.Exists(orderfilename) Then
                    Continue For
                End If
                Dim orderresult = Await DownloadOrderAsync(settings, order)
                ' An empty download is not written and the loop moves on to the next ID.
                If (orderresult.Length > 0) Then

                    File.WriteAllText(orderfilename, orderresult)
                    ' Stops after the first saved order, so callers receive orders one per call.
                    Return orderfilename
                End If

            Next
        Else
            WriteLog("Keine Orders vorhanden. Prüfen Sie die Einstellungen!")
        End If
        Return Nothing

    End Function


    Private Async Function DownloadOrdersAsync(settings As DeliverHeroPOSPluginSettings) As Task(Of String)
        Dim client = GetWebClient(settings)

        Dim fullpath As String = settings.OrdersUrl() + settings.remoteId

        WriteLog("DeliveryHeroPOSPluginClient POSAPI call " + fullpath)
        Return Await client.DownloadStringTaskAsync(fullpath)
    End Function



    ''' <summary>
    ''' Same route as the list call plus "/" and the order ID, returning that order's JSON as text.
    ''' </summary>
    Private Async Function DownloadOrderAsync(settings As DeliverHeroPOSPluginSettings, orderfilename As String) As Task(Of String)
        Dim client = GetWebClient(settings)

        Dim fullpath As String = settings.OrdersUrl() + settings.remoteId + "/" + orderfilename

        WriteLog("DeliveryHeroPOSPluginClient POSAPI call " + fullpath)
        Return Await client.DownloadStringTaskAsync(fullpath)
    End Function
End Class

Public Class DeliverHeroPOSPluginSettings
    Public Property remoteId As String
    Public Property username As String
    Public Property password As String
    Public Property ApiUrl As String

    Public Function OrdersUrl() As String
        Return ApiUrl + "order/"
    End Function
    Public Function StatusUrl() As String
        Return ApiUrl + "postOrderStatusDeliveryHero/"
    End Function

End Class

''' <summary>
''' Values meant for the status field of DeliverHeroPOSPluginStatusMessage.
''' </summary>
Public Class DeliverHeroPOSPluginOrderStatus
    Public Const order_accepted As String = "order_accepted"
    Public Const order_rejected As String = "order_rejected"
    Public Const order_picked_up As String = "order_picked_up"

End Class

''' <summary>
''' minuten is what SetOrderStatus sends as deliveryTime; delivery_time is not read by the code
''' here.
''' </summary>
Public Class DeliverHeroPOSPluginStatusMessage
    Public Property id As String
    Public Property status As String
    Public Property minuten As String
    Public Property delivery_time As String
End Class
