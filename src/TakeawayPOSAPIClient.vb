' Reads per-instance connection settings and calls a plugin web endpoint over HTTPS to log in, log
' out, post order status and fetch new orders as JSON files. Each public call gets its settings
' from GetConnectionSettings and fills a URL template with remote id, restaurant id and API key.
' It then sends the request through a WebClient from GetWebClient. GetOrderAsFileAsync lists order
' names, skips those already stored in the incoming folder, and saves the first new one to disk,
' so callers poll it repeatedly. API keys are masked before URLs are logged.
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net
Imports System.IO
Imports IntraSell_DLL.ModuleMessages
Imports IntraSell_DLL.ModuleLog

Public Class TakeawayPOSAPIClient

    ''' <summary>
    ''' Class-level settings reader, used only to look up the incoming order folder in
    ''' GetOrderAsFileAsync.
    ''' </summary>
    Dim settings As New IntraSell_DLL.ClassSettings

    ''' <summary>
    ''' Each key is the base name plus InstanzNr, so instance "2" reads "takeaway_POSAPI_api_key2".
    ''' When no URL is stored for the instance, fixed default URLs and key are used instead;
    ''' restaurant and remote ids are read in both cases.
    ''' </summary>
    Public Function GetConnectionSettings(ByVal InstanzNr As [String]) As TakeawaySettings
        Dim mSettings As New IntraSell_DLL.ClassSettings
        Dim result As New TakeawaySettings

        Dim mtmp As String = mSettings.Read("takeaway_POSAPI_api_url" + InstanzNr)
        If mtmp IsNot Nothing Then
            result.OrdersUrl = mSettings.Read("takeaway_POSAPI_api_url" + InstanzNr)
            result.StatusUrl = "https://posapi.takeaway.com/1.0/status"
            result.API_KEY = mSettings.Read("takeaway_POSAPI_api_key" + InstanzNr)
        Else
            result.OrdersUrl = "https://posapi.takeaway.com/1.0/orders/<RestaurantId>"
            result.StatusUrl = "https://posapi.takeaway.com/1.0/status"
            result.API_KEY = "YOUR_API_KEY"
        End If

        result.restaurantid = mSettings.Read("takeaway_POSAPI_restaurant_id" + InstanzNr)
        ' username takes the remote id setting, which later fills the {remoteId} placeholder of
        ' every plugin URL.
        result.username = mSettings.Read("takeaway_POSAPI_remote_id" + InstanzNr)
        Return result
    End Function

    ''' <summary>
    ''' Sets the process-wide protocol to TLS 1.2 on every call and returns a new UTF-8 client, so
    ''' each request uses its own WebClient.
    ''' </summary>
    Public Function GetWebClient(ByVal settings As TakeawaySettings) As WebClient
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim mClient = New WebClient()
        mClient.Encoding = Encoding.UTF8
        Return mClient
    End Function


    ''' <summary>
    ''' Fills a JSON template by plain text replacement of the @ tokens, and only a confirmed status
    ''' adds changedDeliveryTime. For example, id "A1" with status "printed" yields {"id":"A1",
    ''' "status":"printed", "key":..., "text":...}.
    ''' </summary>
    Private Function BuildStatusMsg(orderStatus As TakeawayOrderStatusMessage) As String
        Dim msg As String = "{""id"":""@id"", ""status"":""@status"", ""key"":""@key"", ""text"":""@text""}"
        If orderStatus.status = TakeawayOrderStatus.confirmed Then
            msg = "{""id"":""@id"", ""status"":""@status"", ""key"":""@key"", ""text"":""@text"", ""changedDeliveryTime"":""@changedDeliveryTime""}"
        End If
        msg = msg.Replace("@id", orderStatus.id)
        msg = msg.Replace("@status", orderStatus.status)
        msg = msg.Replace("@key", orderStatus.key)
        msg = msg.Replace("@text", orderStatus.text)
        msg = msg.Replace("@changedDeliveryTime", orderStatus.changedDeliveryTime)
        Return msg
    End Function

    ''' <summary>
    ''' Entry point for callers that only know the instance number; returns a result text instead of
    ''' throwing.
    ''' </summary>
    Public Function SetOrderStatus(ByVal instanzNr As String, ByVal orderStatus As TakeawayOrderStatusMessage) As String
        Dim settings As TakeawaySettings = GetConnectionSettings(instanzNr)
        Return SendOrderStatus(settings, orderStatus)
    End Function

    Private Function SendOrderStatus(ByVal settings As TakeawaySettings, ByVal orderStatus As TakeawayOrderStatusMessage) As String
        ' Any exception, including an HTTP error from UploadString, becomes a "FAILED" text with
        ' its message, so callers have to check the returned string.
        Try
            WriteLog("Takeaway POSAPI SetOrderStatus")
            Dim mClient As WebClient = GetWebClient(settings)
            mClient.Headers("Content-Type") = "application/json"
            Dim mUrlTemplate = "https://www.talsavik.example/DeliveryHeroPOSPlugin/takeaway/postOrderStatus/{remoteId}/restaurant/{restaurant}/apiKey/{apiKey}"
            Dim mUrl As String = mUrlTemplate.Replace("{remoteId}", settings.username)
            mUrl = mUrl.Replace("{restaurant}", settings.restaurantid)
            mUrl = mUrl.Replace("{apiKey}", settings.API_KEY)
            Dim msg = BuildStatusMsg(orderStatus)
            ' Replaces the "/apiKey/<key>" segment so the key never reaches the log.
            WriteLog("Takeaway POSAPI call status " + mUrl.Replace("/apiKey/" + settings.API_KEY, "/apiKey/***"))
            mClient.UploadString(mUrl, "POST", msg)
            Return "Takeaway POSAPI SetOrderStatus OK"
        Catch ex As Exception
            Return "Takeaway POSAPI SetOrderStatus FAILED " + ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Returns the response body on success; on failure it reports the error through HandleAppError
    ''' and returns the exception message in place of the body.
    ''' </summary>
    Public Async Function Login(ByVal settings As TakeawaySettings) As Task(Of String)
        Try
            Dim mClient As WebClient = GetWebClient(settings)
            Dim mUrlTemplate = "https://www.talsavik.example/DeliveryHeroPOSPlugin/takeaway/login/{remoteId}/restaurant/{restaurant}/apiKey/{apiKey}"
            Dim mUrl As String = mUrlTemplate.Replace("{remoteId}", settings.username)
            mUrl = mUrl.Replace("{restaurant}", settings.restaurantid)
            mUrl = mUrl.Replace("{apiKey}", settings.API_KEY)
            WriteLog("Takeaway POSAPI call login " + mUrl.Replace("/apiKey/" + settings.API_KEY, "/apiKey/***"))
            Return Await mClient.DownloadStringTaskAsync(mUrl)
        Catch ex As Exception
            HandleAppError(ex, "Login fehlgeschlagen!", False)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Uses the same URL scheme as Login; on failure the error is reported and Nothing is returned.
    ''' </summary>
    Public Async Function Logout(ByVal settings As TakeawaySettings) As Task(Of String)
        Try
            Dim mClient As WebClient = GetWebClient(settings)
            Dim mUrlTemplate = "https://www.talsavik.example/DeliveryHeroPOSPlugin/takeaway/logout/{remoteId}/restaurant/{restaurant}/apiKey/{apiKey}"
            Dim mUrl As String = mUrlTemplate.Replace("{remoteId}", settings.username)
            mUrl = mUrl.Replace("{restaurant}", settings.restaurantid)
            mUrl = mUrl.Replace("{apiKey}", settings.API_KEY)
            WriteLog("Takeaway POSAPI call logout " + mUrl.Replace("/apiKey/" + settings.API_KEY, "/apiKey/***"))
            Return Await mClient.DownloadStringTaskAsync(mUrl)
        Catch ex As Exception
            HandleAppError(ex, Nothing, False)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Exceptions are not caught here and propagate to GetOrderAsFileAsync. The response is parsed
    ''' there as a JSON array of order names.
    ''' </summary>
    Private Async Function GetOrdersAsync(ByVal settings As TakeawaySettings) As Task(Of String)
        Dim mClient As WebClient = GetWebClient(settings)
        Dim mUrlTemplate = "https://www.talsavik.example/DeliveryHeroPOSPlugin/takeaway/order/<remoteId>"
        Dim mUrl As String = mUrlTemplate.Replace("<remoteId>", settings.username)
        WriteLog("Takeaway POSAPI call " + mUrl)
        Return Await mClient.DownloadStringTaskAsync(mUrl)
    End Function


    ''' <summary>
    ''' The order name becomes the last path segment of the download URL.
    ''' </summary>
    Private Async Function DownloadOrderAsync(ByVal settings As TakeawaySettings, ByVal orderfilename As String) As Task(Of String)
        Dim mClient As WebClient = GetWebClient(settings)
        Dim mUrlTemplate = "https://www.talsavik.example/DeliveryHeroPOSPlugin/takeaway/order/<remoteId>/<orderfilename>"
        Dim mUrlOrder As String = mUrlTemplate.Replace("<remoteId>", settings.username)
        mUrlOrder = mUrlOrder.Replace("<orderfilename>", orderfilename)
        WriteLog("DeliveryHeroPOSPluginClient POSAPI call " + mUrlOrder)
        Return Await mClient.DownloadStringTaskAsync(mUrlOrder)
    End Function


    Public Async Function GetOrderAsFileAsync(ByVal instanzNr As String) As Task(Of String)

        Dim settings As TakeawaySettings = GetConnectionSettings(instanzNr)

        Dim ordersstring As String = Await GetOrdersAsync(settings)
        ' A JSON array deserializes to a JArray; an empty or "null" response gives Nothing, which
        ' leads to the Else branch.
        Dim orders As JArray = JsonConvert.DeserializeObject(ordersstring)
        Dim incomingStr As String = Me.settings.Read("takeaway_POSAPI_in" + instanzNr)
        If orders IsNot Nothing Then
            For Each mOrder In orders
                ' Order names become part of a local path, so names with characters invalid in
                ' file names are logged and skipped.
                If mOrder.ToString().IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
                    WriteLog("Takeaway POSAPI ungültiger Order-Name: " + mOrder.ToString())
                    Continue For
                End If
                ' The folder setting is concatenated as is, so it must end with a path separator;
                ' "C:\in\" plus "123" gives "C:\in\123.json".
                Dim filename As String = incomingStr + mOrder.ToString() + ".json"
                ' An existing file marks the order as already fetched, so repeated polling does
                ' not download it again.
                If Not File.Exists(filename) Then
                    Dim orderstr As String = Await DownloadOrderAsync(settings, mOrder.ToString())
                    If orderstr.Length > 0 Then
                        File.WriteAllText(filename, orderstr)
                        ' Returns after the first new order, so one call saves at most one file;
                        ' Nothing means no new order was saved.
                        Return filename
                    End If
                End If
            Next
        Else
            WriteLog("Keine Orders vorhanden. Prüfen Sie die Einstellungen!")
        End If
        Return Nothing
    End Function


End Class
