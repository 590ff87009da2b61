' Talks to an order API over HTTP: every request uses a WebClient with a bearer key from
' ClassSettings and sends form-encoded POST data. Pending orders for the configured branch are
' fetched as JSON, and each order in the "data" array is written to its own file in the
' tallelor_in folder. Status updates map internal status words to API status values.
' geladeneDataien keeps the file paths already written by this instance.
Imports System.Collections.Specialized
Imports System.Net
Imports System.Text
Imports IntraSell_DLL
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class TalleLorClient
    Dim settings As New ClassSettings
    ''' <summary>
    ''' Holds the paths written by this instance, so the same order file is not written again while
    ''' the instance lives.
    ''' </summary>
    Public geladeneDataien As New List(Of String)

    Public Function GetTalleLorClient() As WebClient

        ' This sets the protocol for the whole process, not just this client.
        System.Net.ServicePointManager.SecurityProtocol =
        Net.SecurityProtocolType.Tls12
        Dim wc As New WebClient
        ' A new WebClient is built, and the key read again, on every call.
        wc.Headers.Add("Authorization", "Bearer " + settings.Read("TalleLor_api_key"))

        Return wc

    End Function
    Public Function Post(url As String, parameters As System.Collections.Specialized.NameValueCollection) As String
        WriteLog("Call URL " & url)

        Dim wc = GetTalleLorClient()
        wc.Headers.Add("Content-Type",
                              "application/x-www-form-urlencoded")
        ' UploadValues sends the collection as a form-encoded body; the response bytes are decoded
        ' as UTF-8.
        Dim response_data As Byte() = wc.UploadValues(url, "POST", parameters)
        Return Encoding.UTF8.GetString(response_data)
    End Function
    Public Function DownloadOrdersAsJson()

        Dim base_url = settings.Read("TalleLor_api_url")

        ' The base URL is joined without a separator, so the setting must end with one.
        Dim url As String = base_url & "get_orders"
        WriteLog("TalleLorClient Call " + url)

        ' Daten die wir senden Müssen 
        Dim restaurantId As String = settings.Read("TalleLor_restaurant_id")

        Dim parameters As New NameValueCollection()

        parameters.Add("external_branch_id", restaurantId)
        'We could add more statusses but for now, oly pending
        parameters.Add("active_status", "pending")

        Return Post(url, parameters)

    End Function

    Public Sub DownloadOrdersToFiles()

        Dim Dataset = DownloadOrdersAsJson()
        StoreOrdersToFiles(Dataset)

    End Sub
    '*** Store Downloaded JSON OrderList as *.json-Files for later use by GetDownloadedOrders
    '*** Use CleanHeaders to cut off all non-JSON-Text
    ' ***
    Public Sub StoreOrdersToFiles(ByVal orderList As String)
        Dim Dataset As JObject
        Dim Data As JArray
        ' Responses without "{" are skipped; CleanHeaders drops any text before the first brace.
        If orderList IsNot Nothing AndAlso orderList.Contains("{") Then
            orderList = CleanHeaders(orderList)
            Dataset = CType(JsonConvert.DeserializeObject(orderList), JObject)
            ' Expects an object with a "data" array whose entries each carry an "id".
            Data = Dataset.GetValue("data")
            For Each Entry As JObject In Data
                Dim OrderID = Entry.GetValue("id").ToString
                ' Only numeric ids become files; "id.json" is appended directly to the tallelor_in
                ' path, so that setting must end with a separator.
                If IsNumeric(OrderID) Then
                    Dim ExtOrderID As String = OrderID & ".json"
                    Dim fn = settings.Read("tallelor_in") & ExtOrderID
                    If Not geladeneDataien.Contains(fn) Then
                        'Entry ist als JSON/JObject vorhanden
                        Dim OrderJSON As String = Entry.ToString
                        If OrderJSON.Length > 0 Then
                            ' WriteAllText replaces an existing file with the same name.
                            System.IO.File.WriteAllText(fn, OrderJSON)
                        End If
                        geladeneDataien.Add(fn)
                    End If
                End If
            Next
        End If
    End Sub
    '*** JSON-Daten von Zusatz-Header-Zeugs bereinigen
    Public Function CleanHeaders(responseWithHeaders As String) As String

        ' Returns "" when the text contains no JSON object start.
        If responseWithHeaders.IndexOf("{") < 0 Then
            WriteLog("Warning: Kein JSON " & responseWithHeaders)
            Return ""
        End If

        Dim pos As Integer = responseWithHeaders.IndexOf("{")

        Return responseWithHeaders.Substring(pos)

    End Function

    ''' <summary>
    ''' Numeric minutes give "preparing", otherwise "confirmed"; ZUGESTELLT and NICHT ZUGESTELLT
    ''' override this with "delivered" and "cancelled". For example, "15" with NEU gives
    ''' "preparing", and "abc" with ZUGESTELLT gives "delivered".
    ''' </summary>
    Function SendOrderStatus(orderID As String, minuten As String, Optional ByVal Status As String = "NEU")
        Try
            WriteLog("SendOrderStatus orderID :" & orderID & " Info: " & minuten & " Status: " & Status)

            Dim newStatus = "confirmed"
            Dim prepTime As Int16 = 0
            If IsNumeric(minuten) Then
                Try
                    ' prepTime is an Int16, so minutes above 32767 throw here; newStatus then
                    ' stays "confirmed".
                    prepTime = CInt(minuten)
                    newStatus = "preparing"
                Catch ex As Exception

                End Try
            End If
            If Status = "ZUGESTELLT" Then newStatus = "delivered" Else If Status = "NICHT ZUGESTELLT" Then newStatus = "cancelled"

            Dim url = settings.Read("TalleLor_api_url") + "update_order_status"

            Dim parameters As New NameValueCollection()

            parameters.Add("order_id", orderID)
            parameters.Add("status", newStatus)


            Dim Response As String = Post(url, parameters)

            WriteLog("SendOrderStatus OK. Response: " & Response)
            Return Response
        Catch ex As Exception
            WriteLog("SendOrderStatus Fehler :" & ex.Message)

        End Try
        Return Nothing
    End Function
End Class
