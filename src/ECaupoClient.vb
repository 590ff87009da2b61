' Talks to the eCaupo ordering service with Basic authentication taken from three configuration
' keys. SendOrderStatus accepts an order with a preparation time, and GetOrderAsFileAsync pulls
' the current orders into a temporary file. Each call loads the settings again and builds a fresh
' WebClient, so nothing is kept between calls.
Imports Newtonsoft.Json
Imports System.IO
Imports System.Net
Imports IntraSell_DLL
Imports IntraSell_DLL.ModuleLog

Public Class ECaupoClient

    Public Shared Function GetWebClient(settings As ECaupoConfig) As WebClient


        Dim client = New WebClient()

        client.Encoding = Text.Encoding.UTF8

        Dim username = settings.Benutzer
        Dim password = settings.Passwort
        Dim webstring = Convert.ToBase64String(
            Text.Encoding.ASCII.GetBytes(username + ":" + password))

        client.Headers(HttpRequestHeader.Authorization) = "Basic " + webstring
        Return client
    End Function

    Public Shared Function LoadSettings() As ECaupoConfig
        Dim csettings = New ClassSettings

        Dim ret = New ECaupoConfig

        ret.Benutzer = csettings.Read("ecaupo_restaurant_username")
        ret.Passwort = csettings.Read("ecaupo_restaurant_password")
        ret.ApiUrl = csettings.Read("ecaupo_api_url")
        Return ret
    End Function

    ''' <summary>
    ''' Returns Nothing without any HTTP call unless minuten parses to a positive number: "15" is
    ''' sent, while "0", "abc" or a value beyond the Int16 range are not, since the overflowing
    ''' conversion is caught and min stays 0.
    ''' </summary>
    Public Shared Function SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU") As String
        Try
            WriteLog("SendOrderStatus orderID: " & orderID & " Info: " & minuten & " Status: " & Status)
            Dim min As Int16 = 0
            If IsNumeric(minuten) Then
                Try
                    min = CInt(minuten)
                Catch ex As Exception
                End Try
            End If
            If min <= 0 Then
                WriteLog("SendOrderStatus wird nicht geschickt, weil min<=0 ")
                Return Nothing
            End If
            Dim settings As ECaupoConfig = LoadSettings()
            Dim client = GetWebClient(settings)

            ' OrderStatusUrl is a template whose @OrderId, @Min and @Reply placeholders are filled
            ' here; the reply is always "Accepted".
            Dim statusurl As String = settings.OrderStatusUrl
            statusurl = statusurl.Replace("@OrderId", orderID)
            If minuten > 0 Then
                statusurl = statusurl.Replace("@Min", min)
            Else
                statusurl = statusurl.Replace("&m=@Min%20Minuten", "")
            End If
            statusurl = statusurl.Replace("@Reply", "Accepted")

            ' The body reports OrderStatus "0" and a German customer message that quotes the
            ' minutes.
            Dim data As String = " {""OrderID"":""" & orderID & """, ""OrderStatus"" :""0"", ""OrderReason"" : ""Deine Bestellung wird fertig in " & minuten & " Minuten.""}"
            WriteLog("Call " & statusurl)
            Dim response As String = client.UploadString(statusurl, data)
            Dim res = "SendOrderStatus OK. Response: " & response
            WriteLog(res)
            Return res
        Catch ex As Exception
            Dim res = "SendOrderStatus Fehler :" & ex.Message
            WriteLog(res)
            Return res
        End Try
    End Function


    Private Async Function GetOrdersAsync(settings As ECaupoConfig) As Task(Of String)
        Dim client = GetWebClient(settings)

        WriteLog("eCaupo call " + settings.ApiUrl)
        Dim response As Task(Of String) = client.DownloadStringTaskAsync(settings.OrdersUrl)
        Return Await response
    End Function

    ''' <summary>
    ''' The whole response is written to a fixed relative file in the current working directory,
    ''' overwriting the previous one, and its name is returned only when the response contains
    ''' contentFilter; otherwise Nothing comes back.
    ''' </summary>
    Public Async Function GetOrderAsFileAsync(contentFilter As String) As Task(Of String)
        Dim lastOrderContent As String = Await GetOrdersAsync(LoadSettings())
        If lastOrderContent.Contains(contentFilter) Then
            File.WriteAllText("ecaupo_tmp.json", lastOrderContent)
            Return "ecaupo_tmp.json"
        End If
        Return Nothing
    End Function
End Class
