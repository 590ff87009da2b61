Imports System.Net
Imports System.Threading.Tasks

''' <summary>
''' 
''' https://overview-pull-posapi.takeaway.com/
''' 
''' </summary>
Public Class BradavikPOSAPIClient

  Public Sub New()
  End Sub

  Public Function GetConnectionSettings(sandbox As Boolean, InstanzNr As String) As TakeawaySettings
    Dim mSettings As New IntraSell_DLL.ClassSettings
    Dim settings As New TakeawaySettings


    If sandbox = True Then
      settings.OrdersUrl = "https://sandbox-pull-posapi.takeaway.com/1.0/orders/1234567"
      settings.StatusUrl = "https://sandbox-pull-posapi.takeaway.com/1.0/status"

      settings.API_KEY = "abc123"
      settings.restaurantid = "test-username-123"
      settings.username = "test-username-123"
      settings.password = "test-password-123"
    Else

      '
      ' Polling API URL
      '
      Dim ordersUrl As String
      ordersUrl = mSettings.Read("bradavik_POSAPI_api_url" & InstanzNr)
      If ordersUrl Is Nothing Then Return Nothing

      settings.OrdersUrl = ordersUrl

      If ordersUrl.Contains("pull-posapi") Then
        settings.StatusUrl = "https://pull-posapi.takeaway.com/1.0/status"
      Else
        settings.StatusUrl = "https://posapi.takeaway.com/1.0/status"
      End If


      settings.API_KEY = mSettings.Read("bradavik_POSAPI_api_key" & InstanzNr)
      settings.restaurantid = mSettings.Read("bradavik_POSAPI_restaurant_id" & InstanzNr)
      settings.username = mSettings.Read("bradavik_POSAPI_restaurant_username" & InstanzNr)
      settings.password = mSettings.Read("bradavik_POSAPI_restaurant_password" & InstanzNr)

    End If

    Return settings

  End Function


  Public Function GetWebClient(settings As TakeawaySettings) As WebClient
    '
    ' Security failed - but repaired by MS 14.12.2017
    ' 
    ' https://docs.microsoft.com/en-us/dotnet/framework/network-programming/tls
    '
    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

    Dim wc As New WebClient
    wc.Headers.Add("Apikey:" + settings.API_KEY)
    wc.Encoding = System.Text.Encoding.UTF8

    'Basic authentication
    Dim credentials As String = Convert.ToBase64String(System.Text.ASCIIEncoding.ASCII.GetBytes(settings.username & ":" & settings.password))
    wc.Headers(HttpRequestHeader.Authorization) = "Basic " + credentials

    Return wc
  End Function


  Private Function BuildStatusMsg(orderStatus As BradaVikOrderStatusMessage) As String

    'id: The unique identifier of the order
    'status: One of the statuses from the list above
    'key: If the status is changed to error, the key represents the error type (see below)
    'text: Not read by Takeaway.com, but it can be used to er. explain why status was changed to error, or when the order will be ready. It’s also possible to return an empty string ("").
    'changedDeliveryTime: The restaurant is allowed to change the estimated delivery time. Make sure to enter this time with +0000 timezone (UTC). Make sure the format is ISO8601 (example: 2015-04-01T19:30:00+0000). This option is ONLY available in the live environment (it won’t have any effect on orders in sandbox)


    Dim msg = "{""id"":""@id"", ""status"":""@status"", ""key"":""@key"", ""text"":""@text""}"

    If orderStatus.status = BradaVikOrderStatus.confirmed_change_delivery_time Then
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
  ''' Zugangsversuch sowohl mit dem Auftragszugang als auch mit dem Datenzugang
  ''' </summary>
  ''' <param name="sandbox"></param>
  ''' <param name="instanzNr"></param>
  ''' <param name="order"></param>
  Public Function SetOrderStatus(sandbox As Boolean, instanzNr As String, order As BradaVikOrderStatusMessage) As String

    Dim settings As TakeawaySettings = GetConnectionSettings(sandbox, instanzNr)
    Dim res = SetOrderStatus(settings, order)
    Try
      settings.StatusUrl = "https://posapi.takeaway.com/1.0/status"
      SetOrderStatus(settings, order)
    Catch ex As Exception
      IntraSell_DLL.ModuleLog.WriteLog("SetOrderStatus got an error " & ex.Message)
    End Try


    Return res
  End Function

  Private Function SetOrderStatus(settings As TakeawaySettings, orderStatus As BradaVikOrderStatusMessage) As String

    Try

      IntraSell_DLL.ModuleLog.WriteLog("Lieferservice POSAPI SetOrderStatus")

      Dim msg = BuildStatusMsg(orderStatus)
      IntraSell_DLL.ModuleLog.WriteLog("Send Status " & msg)


      Dim wc As WebClient = GetWebClient(settings)

      wc.Headers.Add(HttpRequestHeader.ContentType, "application/json;charset=UTF-8")
      IntraSell_DLL.ModuleLog.WriteLog("Lieferservice POSAPI call " & settings.StatusUrl)

      Dim stream As System.IO.Stream = wc.OpenWrite(settings.StatusUrl)
      Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(msg)
      stream.Write(bytes, 0, bytes.Length)
      stream.Close()


      Return "Lieferservice POSAPI SetOrderStatus OK"

    Catch ex As Exception


      Return "Lieferservice POSAPI SetOrderStatus FAILED " & ex.Message

    End Try

  End Function


  ''' <summary>
  ''' Abholen der Bestellungen des Restaurants
  ''' </summary>
  ''' <param name="settings"></param>
  ''' <returns></returns>
  Private Async Function GetOrdersAsync(settings As TakeawaySettings) As Task(Of String)

    Dim wc As WebClient = GetWebClient(settings)
    Dim url As String = settings.OrdersUrl.Replace("<RestaurantId>", settings.restaurantid)

    IntraSell_DLL.ModuleLog.WriteLog("Lieferservice POSAPI call " & url)

    Return Await wc.DownloadStringTaskAsync(url)

  End Function


  ''' <summary>
  ''' Abholen Bestellung als DateiName
  ''' </summary>
  ''' <param name="sandbox"></param>
  ''' <param name="instanzNr"></param>
  ''' <returns></returns>
  Public Async Function GetOrderAsFileAsync(sandbox As Boolean, instanzNr As String) As Task(Of String)

    Dim settings As TakeawaySettings = GetConnectionSettings(sandbox, instanzNr)
    Dim msg = Await GetOrdersAsync(settings)

    Dim response As String = msg

    If (response.Contains("")) Then
      Dim filename As String = "bradavik_tmp.json"
      System.IO.File.WriteAllText(filename, response)
      Return filename
    End If

    Return Nothing

  End Function

End Class
