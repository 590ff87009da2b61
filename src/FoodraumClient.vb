' Downloads orders from a web API into JSON files and reports order status by posting JSON.
' DownloadOrdersToFiles gets a client from GetFoodraumClient and reads the merchant order list. It
' downloads the details of each numeric order id not fetched before in this process and writes
' them to the Maged_in folder as <id>.json, with CleanHeaders cutting everything before the first
' "{". SendOrderStatus maps its arguments to a status code and posts it through a client from
' GetVIPClient.
Imports IntraSell_DLL

Public Module FoodraumClient

    ''' <summary>
    ''' Shared by every member; URLs, keys and folders are read through it on each use.
    ''' </summary>
    Private settings As New ClassSettings
    Private geladeneOrders As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Module state, so it lasts for the whole process and each target path is requested at most
    ''' once per run.
    ''' </summary>
    Private geladeneDataien As New List(Of String)

    Function GetFoodraumClient() As Net.WebClient
        ' ServicePointManager is process-wide, so TLS 1.2 then applies to every later connection,
        ' including clients from GetVIPClient.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Dim client = New Net.WebClient
        client.Headers.Add("x-api-key:" & settings.Read("maged_restaurant_id"))
        Return client
    End Function

    ''' <summary>
    ''' Neither this nor DownloadOrdersToFiles catches, so an HTTP or network error reaches the
    ''' caller.
    ''' </summary>
    Function DownloadString(client As Net.WebClient, url As String) As String
        ModuleLog.WriteLog("Call URL " & url)
        Return client.DownloadString(url)
    End Function

    ''' <summary>
    ''' Downloaded von getPendingOrders JSON-orders in io Ordner.
    ''' </summary>
    Sub DownloadOrdersToFiles()

        Dim url_root = settings.Read("Maged_api_url")
        Dim url_alle = url_root & "getMerchantOrders?api_key={0}&merchant_id={1}"
        Dim url_detail = url_root & "getAdminOrderDetails?api_key={0}&order_id={1}"

        Dim client = GetFoodraumClient()

        ' Fills {0} with the API key and {1} with the merchant id.
        url_alle = String.Format(url_alle, settings.Read("Maged_api_key"), settings.Read("Maged_restaurant_id"))
        ModuleLog.WriteLog("FoodraumClient Call " & url_alle)
        Dim response = DownloadString(client, url_alle)

        ' A response without any "{" is ignored without a log entry, so no orders are fetched in
        ' that run.
        If (Not response Is Nothing) AndAlso (response.Contains("{")) Then
            response = CleanHeaders(response)

            ' Expects a root object with details.ids as an array of objects; another shape makes a
            ' DirectCast throw, and a missing key yields Nothing that throws on the next access.
            Dim restinfo = DirectCast(Newtonsoft.Json.JsonConvert.DeserializeObject(response), Newtonsoft.Json.Linq.JObject)
            Dim details = DirectCast(restinfo.GetValue("details"), Newtonsoft.Json.Linq.JObject)
            Dim idsListe = DirectCast(details.GetValue("ids"), Newtonsoft.Json.Linq.JArray)

            For Each id In idsListe
                Dim idData = DirectCast(id, Newtonsoft.Json.Linq.JObject)

                Dim orderid = idData.GetValue("id").ToString

                Dim status = idData.GetValue("status").ToString

                ' Only numeric ids are used for the URL and file name, e.g. "1234" gives
                ' "1234.json"; other ids are skipped silently.
                If IsNumeric(orderid) Then
                    Dim filename = orderid & ".json"
                    ' The setting is concatenated directly, so it must end with a path separator.
                    Dim target = settings.Read("Maged_in") & filename
                    If Not geladeneDataien.Contains(target) Then
                        Dim url_single = String.Format(url_detail, settings.Read("Maged_api_key"), orderid)
                        ModuleLog.WriteLog("FoodraumClient order Call " & url_single)
                        Dim order = DownloadString(client, url_single)
                        order = CleanHeaders(order)
                        ' A detail response without "{" becomes "" and no file is written, yet the
                        ' path is still marked below, so that order is not requested again in this
                        ' run.
                        If order.Length > 0 Then
                            IO.File.WriteAllText(target, order)
                        End If
                        geladeneDataien.Add(target)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' For example "HTTP/1.1 200 OK ... {"id":1}" becomes "{"id":1}".
    ''' </summary>
    Function CleanHeaders(responseWithHeaders As String) As String
        If responseWithHeaders.IndexOf("{") < 0 Then
            ModuleLog.WriteLog("Warning: Kein JSON " & responseWithHeaders)
            Return ""
        End If
        Return responseWithHeaders.Substring(responseWithHeaders.IndexOf("{"))
    End Function


    ''' <summary>
    ''' Ruft URL auf - ohne Hauptteides EXE läuft weiter
    ''' </summary>
    ''' <param name="orderID"></param>
    ''' <param name="Status"></param>
    Sub SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU")

        Try
            ModuleLog.WriteLog("SendOrderStatus orderID :" & orderID & " Info: " & minuten & " Status: " & Status)
            ' "1" is the default and "2" applies when minuten is numeric; ZUGESTELLT and NICHT
            ' ZUGESTELLT below override both with "3" and "4".
            Dim BestellStatus As String = "1"
            Dim number As Int16 = 0
            If IsNumeric(minuten) Then
                Try
                    ' A value beyond the Int16 range throws on assignment and is swallowed,
                    ' leaving "1": "15" gives 15 and "2", "40000" keeps "1".
                    number = CInt(minuten)
                    BestellStatus = "2"
                Catch ex As Exception

                End Try
            End If

            Dim uhrzeit = Format(Now.AddMinutes(number), "HH:mm")

            If Status = "ZUGESTELLT" Then
                BestellStatus = "3"
            ElseIf Status = "NICHT ZUGESTELLT" Then
                BestellStatus = "4"
            End If

            Dim client = GetVIPClient()
            Dim url = settings.Read("VIP_api_url") & "confirmorder"
            url = url.Replace("restaurant-shop.example", "order-service.example")

            ' GetVIPOrderNr turns "3_20190906_205325.xml" into "3", so the test call below posts
            ' {"order_id": "3","status": "3"}.
            Dim json = "{""order_id"": """ & GetVIPOrderNr(orderID) & """,""status"": """ & BestellStatus & """}"

            client.Headers.Item("content-type") = "application/json"
            ModuleLog.WriteLog("Call " & url & " , " & json)
            ' Any failure here is logged in the catch below and never reaches the caller.
            Dim response As String = client.UploadString(url, "post", json)
            ModuleLog.WriteLog("SendOrderStatus OK. Response: " & response)

        Catch ex As Exception
            ModuleLog.WriteLog("SendOrderStatus Fehler :" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Drops "&lt;/order" and keeps the text before the first underscore, the same rule as
    ''' GetVIPOrderNr.
    ''' </summary>
    Private Function GetOrderNr(oNr As String) As String
        Return oNr.Replace("</order", "").Split(CChar("_"))(0)
    End Function


    ''' <summary>
    ''' Sends a real request with fixed values: minutes 15 and status ZUGESTELLT, giving code "3".
    ''' </summary>
    Sub TestSendOrderStatus()
        SendOrderStatus("3_20190906_205325.xml", "15", "ZUGESTELLT")
    End Sub
End Module
