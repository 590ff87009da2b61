Imports System.Net
Imports System.Text
Imports IntraSell_DLL.ModuleLog
Imports IntraSell_DLL
Imports System.IO

''' <summary>
''' Wraps the remote order service: each call builds its own client from settings read through
''' ClassSettings, fetches pending orders or posts a status back, and writes every step to the log.
''' </summary>
Public Class AProClient

    ''' <summary>
    ''' Every call returns a new client carrying the key in the x-api-key header. The security
    ''' protocol is set for the whole process, so it also affects connections opened elsewhere.
    ''' </summary>
    Function GetWebClient(settings as AProSettings) As WebClient

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Dim w = New Net.WebClient
        w.Encoding = Encoding.UTF8
        w.Headers("x-api-key") = settings.ApiKey
        Return w
    End Function

    Function LoadSettings() As APROSettings
        Dim s = New ClassSettings()
        Dim vals = New AProSettings()
        vals.ApiKey = s.Read("APro_api_key")
        vals.ApiUrl = s.Read("APro_api_url")
        vals.FolderIn = s.Read("APro_in")
        Return vals
    End Function

    ''' <summary>
    ''' The minute count decides whether anything is sent. "15" gives min 15. Text that is not
    ''' numeric, or that is zero or negative, returns Nothing without a call. A value too large for
    ''' a Short fails the assignment inside the inner Try and leaves min at 0. Errors are returned
    ''' as text, not thrown. Status is only written to the log.
    ''' </summary>
    Function SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU") As String
        Try
            WriteLog("SendOrderStatus orderID: " & orderID & " Info: " & minuten & " Status: " & Status)

            Dim min As Short = 0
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
            ' The status URL is built from the same ApiUrl used for fetching. ".../state/pending"
            ' becomes ".../{orderId}/state", and then the id is inserted, so order 42 gives
            ' ".../42/state".
            Dim vals as AProSettings = LoadSettings()
            Dim wc as WebClient = GetWebClient(vals)
            Dim url As String = vals.ApiUrl
            url = url.Replace("state/pending", "{orderId}/state")
            url = url.Replace("{orderId}", orderID)
            If minuten > 0 Then
                url = url.Replace("@Min", min)
            Else
                url = url.Replace("&m=@Min%20Minuten", "")
            End If
            ' The reply placeholder is always filled with "Accepted".
            url = url.Replace("@Reply", "Accepted")

            WriteLog("Call " & url)
            wc.Headers("Content-Type") = "application/json"
            ' Posts an empty JSON object and returns the response body with a prefix, so callers
            ' can tell success from failure only by that text.
            Dim u As String = wc.UploadString(url, "POST", "{}")
            Dim s = "SendOrderStatus OK. Response: " & u
            WriteLog(s)
            Return s
        Catch ex As Exception
            Dim s = "SendOrderStatus Fehler :" & ex.Message
            WriteLog(s)
            Return s
        End Try
    End Function

    ''' <summary>
    ''' Get Orders from APRO
    ''' Type of orders: JsonArray
    ''' </summary>
    Async Function GetOrdersAsync(settings As AProSettings) As Task(Of String)
        ' Issues a GET on ApiUrl unchanged and returns the raw body, which the caller treats as a
        ' JSON array of orders.
        Dim wc as WebClient = GetWebClient(settings)
        WriteLog("APro call " & settings.ApiUrl)
        Return Await wc.DownloadStringTaskAsync(settings.ApiUrl)
    End Function

    Async Function GetOrderAsFileAsync(settings As AProSettings) As Task(Of String)
        Dim json As String = Await GetOrdersAsync(settings)
        ' Checks only that the text contains "orderID". The file name is relative to the current
        ' directory and is overwritten on every call. Nothing is returned when no order is
        ' present.
        If json.Contains("orderID") Then
            System.IO.File.WriteAllText("apro_tmp.json", json)
            Return "apro_tmp.json"
        End If
        Return Nothing
    End Function

End Class


''' <summary>
''' Plain holder filled by LoadSettings. FolderIn is read but not used in this file.
''' </summary>
Public Class AProSettings

    Public Property ApiUrl As String
    Public Property ApiKey As String
    Public Property FolderIn As String

End Class
