Imports System.IO
Imports System.Net
Imports System.Text
Imports IntraSell_DLL
Imports System.Collections.Specialized
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class TalleLorClient
    ''' <summary>
    ''' Source of the API key, URLs, branch id, rider id and the target folder.
    ''' </summary>
    Private settings As New ClassSettings()
    ''' <summary>
    ''' Paths already written by this instance. An order that is still pending on the next poll is
    ''' not written again.
    ''' </summary>
    Public geladeneDataien As New List(Of String)

    Public Function GetTalleLorClient() As WebClient
        ' ServicePointManager is process-wide, so this also affects every later connection in the
        ' process.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12


        Dim wc As New WebClient()
        ' api token
        Dim merchantKey = settings.Read("TalleLor_api_key")
        ' A new client is created for each request, carrying the key as a bearer token.
        wc.Headers.Add("Authorization", "Bearer " & merchantKey)

        Return wc
    End Function

    ''' <summary>
    ''' Sends a form-encoded POST and decodes the body as UTF-8. Network and HTTP errors reach the
    ''' caller.
    ''' </summary>
    Public Function Post(url As String, parameters As NameValueCollection) As String
        Call ModuleLog.WriteLog("Call URL " & url)

        Dim wc = Me.GetTalleLorClient
        wc.Headers.Add("Content-Type", "application/x-www-form-urlencoded")

        Dim response = wc.UploadValues(url, "POST", parameters)
        Return Encoding.UTF8.GetString(response)
    End Function

    Public Function DownloadOrdersAsJson() As String
        Dim baseUrl = settings.Read("TalleLor_api_url")
        ' The base URL is a plain prefix, so it must end with the path separator.
        Dim getOrdersUrl = baseUrl & "get_orders"
        Call ModuleLog.WriteLog("TalleLorClient Call " & getOrdersUrl)

        Dim restaurantId = settings.Read("TalleLor_restaurant_id")
        Dim param As New NameValueCollection
        param.Add("external_branch_id", restaurantId)
        param.Add("active_status", "pending")

        Return Me.Post(getOrdersUrl, param)
    End Function

    Public Sub DownloadOrdersToFiles()
        Dim orderList As String = Me.DownloadOrdersAsJson
        StoreOrdersToFiles(orderList)
    End Sub

    ''' <summary>
    ''' Writes each entry of "data" to its own file. For example, id 1234 becomes "1234.json" in the
    ''' "tallelor_in" folder, whose setting must end with a separator. Text without '{' is ignored,
    ''' and non-numeric ids are skipped.
    ''' </summary>
    Public Sub StoreOrdersToFiles(orderList As String)
        ' Order Liste muss vorhanden sein
        If orderList IsNot Nothing AndAlso orderList.Contains("{") Then
            orderList = Me.CleanHeaders(orderList)
            Dim result = CType(JsonConvert.DeserializeObject(orderList), JObject)

            Dim orders As JArray = result.GetValue("data")

            For Each item In orders
                Dim order_item As JObject = item
                Dim id As String = order_item.GetValue("id").ToString

                ' Bestellung muss Zahlen enthalten
                If IsNumeric(id) Then

                    ' In BestellID.json wird die ganze Bestellung abgelegt.
                    Dim targetFilename As String = id & ".json"
                    Dim targetFilePath = settings.Read("tallelor_in") & targetFilename

                    If Not geladeneDataien.Contains(targetFilePath) Then

                        Dim content = order_item.ToString
                        If content.Length > 0 Then
                            File.WriteAllText(targetFilePath, content)
                        End If

                        ' Recorded even when nothing was written, so an empty order is not
                        ' retried.
                        geladeneDataien.Add(targetFilePath)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes all text before the first opening { 
    ''' </summary>
    ''' <param name="responseWithHeaders"></param>
    ''' <returns></returns>
    Public Function CleanHeaders(responseWithHeaders As String) As String
        ' For example, "HTTP/1.1 200 OK\r\n\r\n{"data":[]}" becomes "{"data":[]}".
        If responseWithHeaders.IndexOf("{") < 0 Then
            Call ModuleLog.WriteLog("Warning: Kein JSON " & responseWithHeaders)
            Return ""
        End If

        Return responseWithHeaders.Substring(responseWithHeaders.IndexOf("{"))
    End Function

    ''' <summary>
    ''' Numeric minutes give "preparing", otherwise "confirmed". "ZUGESTELLT" and "NICHT ZUGESTELLT"
    ''' override this with "delivered" or "cancelled". For example, ("55", "15") sends "preparing"
    ''' and ("55", "15", "ZUGESTELLT") sends "delivered". Failures are logged and Nothing is
    ''' returned.
    ''' </summary>
    Public Function SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU") As String
        Try
            Call ModuleLog.WriteLog("SendOrderStatus orderID :" & orderID & " Info: " & minuten & " Status: " & Status)

            Dim newStatus As String = "confirmed"
            Dim minutes As Integer = 0

            If IsNumeric(minuten) Then
                Try
                    ' A value that passes IsNumeric but overflows Integer, such as "99999999999",
                    ' throws here and leaves the status at "confirmed".
                    minutes = CType(minuten, Integer)
                    newStatus = "preparing"
                Catch ex As Exception

                End Try
            End If

            If Status = "ZUGESTELLT" Then
                newStatus = "delivered"
            ElseIf Status = "NICHT ZUGESTELLT" Then
                newStatus = "cancelled"
            End If

            Dim url = settings.Read("TalleLor_api_url") & "update_order_status"
            Dim param As New NameValueCollection

            param.Add("order_id", orderID)
            param.Add("status", newStatus)
            param.Add("rider_id", settings.Read("TalleLor_rider_id"))

            Dim r = Post(url, param)

            Call ModuleLog.WriteLog("SendOrderStatus OK. Response: " & r)
            Return r
        Catch ex As Exception
            Call ModuleLog.WriteLog("SendOrderStatus Fehler :" & ex.Message)
        End Try

        Return Nothing
    End Function


End Class
