' Talks to an order platform's HTTP API with Basic authentication: it downloads pending orders as
' JSON into a local file and posts order status messages. Both paths first build settings, either
' fixed sandbox values or URLs and credentials read from ClassSettings, and then a WebClient from
' those settings through GetWebClient. BuildStatusMsg produces status messages as JSON text by
' filling placeholders.
Imports IntraSell_DLL
Imports IntraSell_DLL.ModuleLog
Imports Newtonsoft.Json
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading.Tasks
Public Class HungryLamaClient
    Inherits AbstractClient

    Public Function GetConnectionSettings(sandbox As Boolean) As HungryLamaClientSettings
        Dim config As New ClassSettings
        Dim result As New HungryLamaClientSettings
        If sandbox = True Then
            result.OrdersUrl = "https://talsavik-dev-hungrylama-at.azurewebsites.net/api/v1/order/49"
            result.StatusUrl = "https://talsavik-dev-hungrylama-at.azurewebsites.net/api/v1/order/status"
            result.username = "sandbox-user@restaurant.example"
            result.password = "SANDBOX_PASSWORD"
        Else
            ' The orders URL is the configured base URL plus the restaurant id, e.g. base
            ' ".../order" and id 49 give ".../order/49"; the status URL appends "/status" to the
            ' same base.
            result.OrdersUrl = $"{config.Read("hungrylama_api_url")}/{config.Read("hungrylama_restaurant_id")}"
            result.StatusUrl = $"{config.Read("hungrylama_api_url")}/status"

            result.username = config.Read("hungrylama_restaurant_username")
            result.password = config.Read("hungrylama_restaurant_password")
        End If
        Return result
    End Function

    Public Function GetWebClient(settings As HungryLamaClientSettings) As WebClient
        ' Sets TLS 1.2 for the whole process, not only this client, since ServicePointManager is
        ' global.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim result As New WebClient()
        result.Encoding = Encoding.UTF8

        Dim username As String
        Dim password As String

        username = settings.username
        password = settings.password
        ' Basic credentials are the Base64 of "user:password" in ASCII, e.g. "u:p" gives "dTpw";
        ' characters outside ASCII are sent as "?".
        Dim credentials As String = Convert.ToBase64String(Encoding.ASCII.GetBytes(username & ":" & password))
        result.Headers(HttpRequestHeader.Authorization) = "Basic " & credentials

        Return result
    End Function

    Private Function GetOrdersAsync(settings As HungryLamaClientSettings) As Task(Of String)
        Dim client As WebClient = GetWebClient(settings)
        Dim url = settings.OrdersUrl
        ModuleLog.WriteLog("HungryLama call " & url)
        Return client.DownloadStringTaskAsync(url)
    End Function

    ''' <summary>
    ''' Values are inserted without JSON escaping, so fields must not contain quotes or backslashes.
    ''' The extended form with changedDeliveryTime is used only for confirmed_change_delivery_time;
    ''' for other statuses that replacement finds nothing.
    ''' </summary>
    Private Function BuildStatusMsg(orderStatus As HungryLamaOrderStatusMessage) As String
        Dim result As String
        'Standard to std
        result =
"{""id"":""@id"", ""status"":""@status"", ""key"":""@key"", ""text"":""@text""}"
        'anders
        If orderStatus.status = HungryLamaOrderStatus.confirmed_change_delivery_time Then
            result = "{""id"":""@id"", ""status"":""@status"", ""key"":""@key"", ""text"":""@text"", ""changedDeliveryTime"":""@changedDeliveryTime""}"
        End If

        result = result.Replace("@id", orderStatus.id)
        result = result.Replace("@status", orderStatus.status)
        result = result.Replace("@key", orderStatus.key)
        result = result.Replace("@text", orderStatus.text)
        result = result.Replace("@changedDeliveryTime", orderStatus.changedDeliveryTime)
        Return result
    End Function

    Public Function SendOrderStatus(sandbox As Boolean, ByVal order As HungryLamaOrderStatusMessage) As String
        Dim settings As HungryLamaClientSettings = GetConnectionSettings(sandbox)
        Return SendOrderStatus(settings, order)
    End Function

    ''' <summary>
    ''' OpenWrite sends a POST whose body is the bytes written before the stream is closed, and the
    ''' response is ignored. Failures are not thrown; like success, they come back as a message
    ''' text.
    ''' </summary>
    Private Function SendOrderStatus(settings As HungryLamaClientSettings, ByVal orderStatus As HungryLamaOrderStatusMessage) As String
        Try
            WriteLog("HungryLama POSAPI SetOrderStatus")
            Dim status = BuildStatusMsg(orderStatus)
            WriteLog(status)
            Debug.Print("Send status ")
            Debug.Print(status)
            Dim client As WebClient = GetWebClient(settings)
            client.Headers.Add(HttpRequestHeader.ContentType, "application/json;charset=UTF-8")
            WriteLog("HungryLama POSAPI call " & settings.StatusUrl)
            Dim writeStream As System.IO.Stream = client.OpenWrite(settings.StatusUrl)
            Dim bytes = Encoding.UTF8.GetBytes(status)
            writeStream.Write(bytes, 0, bytes.Length)
            writeStream.Close()
            WriteLog("HungryLama POSAPI SetOrderStatus OK")
            Return "HungryLama erfolgreich informiert: " & status
        Catch ex As Exception
            WriteLog("HungryLama POSAPI SetOrderStatus FAILED " & ex.Message)
            Return "HungryLama konnte nicht informiert werden: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the download to a fixed file name in the working directory, overwriting the previous
    ''' file, and returns that name.
    ''' </summary>
    Public Async Function GetOrderAsFileAsync(sandbox As Boolean) As Task(Of String)
        Dim fileContent As String = Await GetOrdersAsync(GetConnectionSettings(sandbox))
        If fileContent.Contains("") Then
            Dim targetFilename As String = "hungrylama_tmp.json"
            IO.File.WriteAllText(targetFilename, fileContent)
            Return targetFilename
        Else
            Return Nothing
        End If
    End Function
End Class

Public Class HungryLamaClientSettings
    Public Property username As String
    Public Property password As String
    Public Property OrdersUrl As String
    Public Property StatusUrl As String
End Class

''' <summary>
''' Allowed values for the status field of a status message.
''' </summary>
Public Class HungryLamaOrderStatus

    Public Const printed As String = "printed"
    Public Const confirmed_change_delivery_time As String = "confirmed_change_delivery_time"
    Public Const error_ As String = "error"
    Public Const kitchen As String = "kitchen"
    Public Const in_delivery As String = "in_delivery"
    Public Const delivered As String = "delivered"
End Class
