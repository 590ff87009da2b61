' Talks to the AppSmart web API using values read through IntraSell_DLL.ClassSettings.
' LoadSettings builds an AppSmartSettings whose derived URLs the calls then use.
' GetOrderAsFileAsync downloads the order export with Basic authentication and saves it to
' appsmart_tmp.xml when it contains a given text. SendOrderStatus reports an order as accepted
' with an estimated time in minutes. The token is masked before a URL is logged.
Imports System.IO
Public Class AppSmartClient

    Public Shared Function GetWebClient(settings As AppSmartSettings) As Net.WebClient
        ' This sets TLS 1.2 on the process-wide ServicePointManager, so it also affects other
        ' requests in the process, not just this client.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Dim client As Net.WebClient = New Net.WebClient With {.Encoding = System.Text.Encoding.UTF8}

        Dim strUsername = settings.Benutzer
        Dim strPassword = settings.Passwort

        'Base64 encoding of UserName and Password joined by a single colon
        Dim strAuthorization = Convert.ToBase64String(
            System.Text.Encoding.ASCII.GetBytes(strUsername + ":" + strPassword))
        ' Example: Benutzer a and Passwort b are encoded from the ASCII bytes of a:b and sent as
        ' Basic followed by that Base64 text.
        client.Headers(Net.HttpRequestHeader.Authorization) = "Basic " & strAuthorization

        Return client
    End Function

    Public Shared Function LoadSettings() As AppSmartSettings
        Dim setting = New IntraSell_DLL.ClassSettings
        Return New AppSmartSettings With {
            .Token = setting.Read("appsmart_token"),
            .Benutzer = setting.Read("appsmart_benutzer"),
            .Passwort = setting.Read("appsmart_passwort"),
            .ApiUrl = setting.Read("appsmart_api_url"),
            .BranchID_Optional = setting.Read("appsmart_branch")
        }
    End Function

    ''' <summary>
    ''' Replaces each occurrence of the token with *** so logged URLs do not show it. An empty url
    ''' or token returns the url unchanged.
    ''' </summary>
    Private Shared Function MaskToken(url As String, token As String) As String
        If String.IsNullOrEmpty(url) OrElse String.IsNullOrEmpty(token) Then Return url
        Return url.Replace(token, "***")
    End Function

    Public Shared Function SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU") As String
        Try
            IntraSell_DLL.ModuleLog.WriteLog("SendOrderStatus orderID: " + orderID + " Info: " + minuten + " Status: " + Status)
            ' Stays 0 when minuten is not numeric or its conversion fails, which makes the check
            ' below skip the request.
            Dim est_min As Int16 = 0
            If (IsNumeric(minuten)) Then
                Try
                    est_min = CType(minuten, Integer)
                Catch ex As Exception
                End Try
            End If
            ' Nothing is returned, rather than a message, when no positive minute value was given.
            If (est_min <= 0) Then
                IntraSell_DLL.ModuleLog.WriteLog("SendOrderStatus wird nicht geschickt, weil min<=0 ")

                Return Nothing
            End If
            Dim settings = LoadSettings()
            Dim client = GetWebClient(settings)
            Dim vipClient = VIPClient.GetVIPClient()

            ' Example: order 123 and minuten 25 give a query ending
            ' o=123&ak=Accepted&m=25%20Minuten&p=IntraSell after the token, where %20 is an
            ' encoded space.
            Dim statusUrl = settings.OrderUrl + "?a=@Token&o=@OrderId&ak=@Reply&m=@Min%20Minuten&p=IntraSell"
            statusUrl = statusUrl.Replace("@Token", settings.Token)
            statusUrl = statusUrl.Replace("@OrderId", orderID)
            'replace oder delete oder leer
            If (minuten > 0) Then
                statusUrl = statusUrl.Replace("@Min", CType(est_min, String))
            Else
                statusUrl = statusUrl.Replace("&m=@Min%20Minuten", "")
            End If
            statusUrl = statusUrl.Replace("@Reply", "Accepted")

            IntraSell_DLL.ModuleLog.WriteLog("Call " + MaskToken(statusUrl, settings.Token))

            ' Errors from this call land in the Catch and come back as a message string, not as an
            ' exception.
            Dim response = vipClient.DownloadString(statusUrl)

            Dim msg = "SendOrderStatus OK. Response: " + response
            IntraSell_DLL.ModuleLog.WriteLog(msg)

            Return msg
        Catch e As Exception
            Dim msg = "SendOrderStatus Fehler :" + e.Message
            IntraSell_DLL.ModuleLog.WriteLog(msg)
            Return msg
        End Try
    End Function

    Private Async Function GetOrdersAsync(settings As AppSmartSettings) As Task(Of String)
        Dim client = GetWebClient(settings)
        IntraSell_DLL.ModuleLog.WriteLog("AppSmart call " + MaskToken(settings.OrdersUrl, settings.Token))
        Return Await client.DownloadStringTaskAsync(settings.OrdersUrl)
    End Function

    'Load xml contenant filter and save to file appsmart_tmp.xml and return filename or null on emtpy value
    Public Async Function GetOrderAsFileAsync(contentFilter As String) As Task(Of String)

        Dim strResult = Await GetOrdersAsync(LoadSettings)
        ' This is a plain case-sensitive substring test on the raw response. On a match, the file
        ' in the current directory is overwritten.
        If strResult.Contains(contentFilter) Then
            File.WriteAllText("appsmart_tmp.xml", strResult)
            Return "appsmart_tmp.xml"
        Else
            Return Nothing
        End If
    End Function

End Class


Public Class AppSmartSettings


    Public Property Benutzer As String
    Public Property Passwort As String
    Public Property ApiUrl As String
    Public Property Token As String
    Public Property BranchID_Optional As String 'default leer
    REadOnly Property OrdersUrl() As String
        Get
            ' With an empty BranchID_Optional, the query ends in branch_id= with no value.
            Return Me.ApiUrl + "/s2api/" + Me.Token + "/ordersmart-pos-api-xml/get-orders?branch_id=" + Me.BranchID_Optional 'heisst get-orders obwohl sie es löschen
        End Get
    End Property

    REadOnly Property OrderUrl() As String
        Get
            Return Me.ApiUrl + "/order/order.php"
        End Get
    End Property
End Class
