Imports System.Net
Imports System.Text
Imports IntraSell_DLL
Public Class AppSmartClient


    ''' <summary>
    ''' Builds a WebClient that decodes responses as UTF-8 and sends HTTP Basic credentials taken
    ''' from the settings. Setting ServicePointManager.SecurityProtocol here forces TLS 1.2 for
    ''' every later connection in the process, not just for this client.
    ''' </summary>
    Public Shared Function GetWebClient(settings As AppSmartSettings) As WebClient
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Dim client As New WebClient With {.Encoding = Encoding.UTF8}

        Dim userName = settings.Benutzer
        Dim password = settings.Passwort
        ' Basic credentials are "user:password", encoded as ASCII and then as Base64, so any
        ' character outside ASCII becomes '?' before encoding.
        Dim myAuthorization = Convert.ToBase64String(Encoding.ASCII.GetBytes(userName & ":" & password))
        client.Headers(HttpRequestHeader.Authorization) = "Basic " & myAuthorization

        Return client
    End Function


    ''' <summary>
    ''' Reads every value from ClassSettings by key on each call, so nothing is cached and changed
    ''' settings apply on the next call.
    ''' </summary>
    Public Shared Function LoadSettings() As AppSmartSettings


        Dim s As New ClassSettings ' IntraSell_DLL.ClassSettings

        Return New AppSmartSettings With {
           .Token = s.Read("appsmart_token"),
           .Benutzer = s.Read("appsmart_benutzer"),
           .Passwort = s.Read("appsmart_passwort"),
           .ApiUrl = s.Read("appsmart_api_url"),
           .BranchID_Optional = s.Read("appsmart_branch")
        }

    End Function

    ''' <summary>
    ''' Reports an order as accepted along with a number of minutes. It returns the service response
    ''' prefixed with a status text, Nothing when no positive minute value is given, or an error
    ''' text in place of an exception.
    ''' </summary>
    Shared Function SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU") As String

        Try


            ModuleLog.WriteLog("SendOrderStatus orderID: " & orderID & " Info: " & minuten & " Status: " & Status)

            ' Input that is non-numeric, cannot be converted, is zero or is negative leaves min at
            ' 0 or below, so nothing is sent; for example "abc" gives 0 and "15" gives 15.
            Dim min = 0
            If IsNumeric(minuten) Then
                Try
                    min = CType(minuten, Integer)
                Catch ex As Exception
                End Try
            End If

            If min <= 0 Then
                ModuleLog.WriteLog("SendOrderStatus wird nicht geschickt, weil min<=0 ")
                Return Nothing
            End If

            Dim settings As AppSmartSettings = LoadSettings()

            Dim client = GetWebClient(settings)

            Dim clientVIP = VIPClient.GetVIPClient()

            ' The placeholders are replaced one by one; with token T, order 42 and 15 minutes the
            ' query becomes ?a=T&o=42&ak=Accepted&m=15%20Minuten&p=IntraSell.
            Dim callUrl = settings.OrderUrl & "?a=@Token&o=@OrderId&ak=@Reply&m=@Min%20Minuten&p=IntraSell"
            callUrl = callUrl.Replace("@Token", settings.Token)

            callUrl = callUrl.Replace("@OrderId", orderID)

            If min > 0 Then
                callUrl = callUrl.Replace("@Min", min.ToString())
            Else
                callUrl = callUrl.Replace("&m=@Min%20Minuten", "")
            End If

            callUrl = callUrl.Replace("@Reply", "Accepted")
            ModuleLog.WriteLog("Call " & callUrl)
            Dim res As String = clientVIP.DownloadString(callUrl)
            Dim result As String = "SendOrderStatus OK. Response: " & res

            ModuleLog.WriteLog(result)

            Return result

        Catch ex As Exception
            Dim fehler As String = "SendOrderStatus Fehler :" & ex.Message

            ModuleLog.WriteLog(fehler)
            Return fehler

        End Try


    End Function

    Private Async Function GetOrdersAsync(settings As AppSmartSettings) As Task(Of String)

        Dim client = GetWebClient(settings)

        ModuleLog.WriteLog("AppSmart call " & settings.OrdersUrl)
        Return Await client.DownloadStringTaskAsync(settings.OrdersUrl)

    End Function

    ''' <summary>
    ''' Writes the orders response to appsmart_tmp.xml in the working directory only if it contains
    ''' contentFilter, overwriting any earlier copy. An empty filter always matches, and the result
    ''' is that file name or Nothing.
    ''' </summary>
    Public Async Function GetOrderAsFileAsync(contentFilter As String) As Task(Of String)

        Dim settings = LoadSettings()

        Dim result As String = Await GetOrdersAsync(settings)


        If result.Contains(contentFilter) Then
            System.IO.File.WriteAllText("appsmart_tmp.xml", result)
            Return "appsmart_tmp.xml"
        End If

        Return Nothing
    End Function

End Class
