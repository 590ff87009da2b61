Imports System.Net
Imports System.Collections.Specialized
Imports IntraSell_Net_Base
Imports IntraSell_DLL
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Text

''' <summary>
''' Talks to the DeinRestaurant API. It fetches pending orders, stores each as a JSON file in the
''' configured input folder, and reports status changes back. Endpoint, partner id, rider id and API
''' key are read from ClassSettings on each call.
''' </summary>
Public Class DeinRestaurantClient
    Private settings As New ClassSettings
    ''' <summary>
    ''' Full paths of order files this instance has already handled. A repeated id is skipped only
    ''' while this object lives; a new instance writes the same file again.
    ''' </summary>
    Public geladeneDataien As New List(Of String)

    Public Function GetDeinRestaurantClient() As WebClient
        ' ServicePointManager is process-wide, so this protocol choice affects every later
        ' connection in the process. Each call builds a fresh WebClient carrying the bearer key.
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim client As New System.Net.WebClient
        client.Headers.Add("Authorization", "Bearer " & settings.Read("DeinRestaurant_api_key"))
        Return client
    End Function


    Function Post(url As String, parameters As NameValueCollection) As String
        ModuleLog.WriteLog("Call URL " & url)
        Dim client As WebClient = GetDeinRestaurantClient()
        client.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
        ' Parameters are sent as a form-encoded POST body. The response bytes are decoded as UTF-8
        ' regardless of any charset the server names, and HTTP errors reach the caller as
        ' WebException.
        Dim result() As Byte = client.UploadValues(url, "POST", parameters)
        Return Encoding.UTF8.GetString(result)
    End Function
    'Downloaded orderliste (alle aktiven Bestellungen)
    Public Function DownloadOrdersAsJson() As String
        Dim restUrl As String = settings.Read("DeinRestaurant_api_url")
        ' The configured base URL is joined without a separator, so it must already end with one;
        ' update_order_status below relies on the same rule.
        Dim url As String = restUrl & "get_orders"
        ModuleLog.WriteLog("DeinRestaurantClient Call " & url)
        Dim restaurant_id As String = settings.Read("DeinRestaurant_restaurant_id")
        Dim values As New NameValueCollection
        values.Add("partner_id", restaurant_id)
        ' Only orders with status "pending" for the configured partner id are requested.
        values.Add("active_status", "pending")

        Return Post(url, values)
    End Function


    'Liest die orderliste und downloaded jede bestellung
    Public Sub DownloadOrdersToFiles()
        ' No error handling here: a failed request leaves this method before anything is stored.
        Dim response As String = DownloadOrdersAsJson() 'Download all pending orders
        StoreOrdersToFiles(response) 'store every order in single file
    End Sub

    'Bestellliste in files speichern
    Public Sub StoreOrdersToFiles(orderList As String)
        ' Null responses or responses without "{" are ignored. Otherwise the text after cleaning
        ' must be an object with a "data" array of objects, each carrying an "id".
        If orderList Is Nothing Then Exit Sub
        If Not orderList.Contains("{") Then Exit Sub
        orderList = CleanHeaders(orderList)
        Dim o As JObject = JsonConvert.DeserializeObject(orderList)
        Dim orders As JArray = o.GetValue("data")
        For Each order As JToken In orders
            Dim item As JObject = order
            Dim id As String = item.GetValue("id").ToString
            'Monat ist nicht id, nur echte orders speichern
            If IsNumeric(id) Then
                ' Example: id "1234" is stored as "1234.json", appended directly to the
                ' DeinRestaurant_in setting, which must therefore end with a path separator. An
                ' existing file of that name is overwritten.
                Dim fileName As String = id & ".json"
                Dim fullPath As String = settings.Read("DeinRestaurant_in") & fileName
                If geladeneDataien.Contains(fullPath) Then
                    Continue For
                End If

                Dim content As String = item.ToString
                If content.Length > 0 Then
                    File.WriteAllText(fullPath, content)

                End If
                ' Marked after writing, so later responses to this instance skip the order even if
                ' its content changed.
                geladeneDataien.Add(fullPath)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns everything from the first "{" onward; for example, "abc{...}" becomes "{...}".
    ''' Without any brace, it logs a warning and returns an empty string.
    ''' </summary>
    Public Function CleanHeaders(responseWithHeaders As String) As String
        If responseWithHeaders.IndexOf("{") < 0 Then
            ModuleLog.WriteLog("Warning: Kein JSON " & responseWithHeaders)
            Return ""
        End If
        Return responseWithHeaders.Substring(responseWithHeaders.IndexOf("{"))
    End Function

    'Sendet nachricht and zustell dienst
    Public Function SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU") As String
        Try
            ModuleLog.WriteLog("SendOrderStatus orderID :" & orderID & " Info: " & minuten & " Status: " & Status)
            Dim newStatus As String = "confirmed"
            Dim gibtAn As Integer = 0
            ' Numeric minuten such as "20" switches the status to "preparing"; a value CInt cannot
            ' convert keeps "confirmed". The minutes are only logged and are not sent.
            If IsNumeric(minuten) Then
                Try
                    gibtAn = CInt(minuten)
                    newStatus = "preparing"
                Catch ex As Exception

                End Try
            End If
            ' These statuses override the minutes rule, so minuten "15" with "ZUGESTELLT" sends
            ' "delivered"; any other Status, including the default "NEU", leaves the earlier
            ' choice.
            If Status = "ZUGESTELLT" Then
                newStatus = "delivered"
            ElseIf Status = "NICHT ZUGESTELLT" Then
                newStatus = "cancelled"
            End If
            Dim url As String = settings.Read("DeinRestaurant_api_url") & "update_order_status"
            Dim parameters As New NameValueCollection
            parameters.Add("partner_id", settings.Read("DeinRestaurant_restaurant_id"))
            parameters.Add("order_id", orderID)
            parameters.Add("status", newStatus)
            parameters.Add("rider_id", settings.Read("DeinRestaurant_rider_id"))
            Dim response As String = Post(url, parameters)
            ModuleLog.WriteLog("SendOrderStatus OK. Response: " & response)
            Return response
        Catch ex As Exception
            ModuleLog.WriteLog("SendOrderStatus Fehler :" & ex.Message)
        End Try
        Return Nothing
    End Function

End Class


''' <summary>
''' Converts DeinRestaurant order JSON into Lieferservice XML files named after each order id. The
''' input is either a single order or a wrapper with a "data" array. Convert splits the input,
''' ConvertOrder fills the template, and the private list keeps this instance from converting an id
''' twice.
''' </summary>
Public Class DeinRestaurantJson2LieferserviceXML
    Private geladeneDataien As New List(Of String)

    Public Function Convert(targetFolder As String, inputJSONFile As String, system As Systems) As List(Of String)
        Dim result As New List(Of String)
        Try
            Dim rawJSONData As String = File.ReadAllText(inputJSONFile)
            ' The text is parsed once to test for "data" and again for use. A top-level value that
            ' is not an object fails the cast and ends in the Catch with an empty list.
            If CType(JsonConvert.DeserializeObject(rawJSONData), JObject).ContainsKey("data") Then
                Dim jObject As JObject = JsonConvert.DeserializeObject(rawJSONData)
                Dim orders As JToken = jObject("data")
                For Each order As JObject In orders
                    ' The list may hold Nothing for duplicate, invalid or failed orders. It may
                    ' also hold names of files that already existed and were not rewritten.
                    result.Add(ConvertOrder(targetFolder, order, system))
                Next
            Else
                Dim order As JObject = JsonConvert.DeserializeObject(rawJSONData)
                result.Add(ConvertOrder(targetFolder, order, system))
            End If
        Catch ex As Exception
            ' Errors are only logged, so Convert never throws; orders converted before the failure
            ' stay in the result.
            ModuleLog.WriteLog($"{system} Fehler beim Lesen der Datei: {ex.Message}")
            ModuleLog.WriteLog($"{system} " & ex.StackTrace)
        End Try
        Return result
    End Function

    Public Function ConvertOrder(targetFolder As String, order As JObject, system As Systems) As String
        Try
            ModuleLog.WriteLog($"{system} convert JSON to file in {targetFolder}")
            ' A trailing backslash is ensured so the id is joined as a file name inside
            ' targetFolder.
            If targetFolder.EndsWith("\") = False Then targetFolder &= "\" 'Prüfen ob folder endet mit \
            Dim id As String = order.Item("id").ToString
            If Not IsPlainFileName(id) Then
                ModuleLog.WriteLog($"{system} ungültige Order id {id}")
                Return Nothing
            End If
            Dim fileName As String = targetFolder & id & ".xml"
            Dim jsonName As String = targetFolder & id & ".json.debug"
            ' Called with the .json.debug path before the duplicate check, so it also runs for
            ' repeated notifications.
            FolderUtil.KopieSpeichernVonJson(jsonName, order)
            If geladeneDataien.Contains(fileName) Then
                Return Nothing 'Doppelte Notification ignorieren
            End If

            ' The name is recorded before any template work, so an order that fails further down
            ' still counts as done for this instance and is not retried.
            geladeneDataien.Add(fileName)
            ' The template is read from the working directory on every call, unlike the Mjam
            ' converter, which uses an embedded resource.
            Dim template As String = File.ReadAllText("empty_lieferservice_template.xml")

            template = template.Replace("@restaurantid", CStr(order("branch_id")))
            template = template.Replace("@newcustomer", "true")
            template = template.Replace("@source", "admin.DeinRestaurant.at")
            ' "cod" in any letter case maps to "Bar". A missing payment_method makes ToLower
            ' throw, and the order ends in the Catch with Nothing returned.
            template = template.Replace("@paymentmethod", MapPaymentMethod(order("payment_method")))
            template = template.Replace("@paysexact", "true")
            template = template.Replace("@alternativeamount", "0")
            ' Example: "COD" gives "False" and "card" gives "True".
            template = template.Replace("@electronicallypaid", (CStr(order("payment_method")).ToLower <> "cod").ToString)
            template = template.Replace("@customerbusinessname", "")
            template = template.Replace("@customername", CStr(order("username")))
            template = template.Replace("@firstname", "")
            template = template.Replace("@lastname", CStr(order("username")))
            template = template.Replace("@customertelephone", CStr(order("user_mobile")))
            template = template.Replace("@email", CStr(order("user_email")))
            ' The whole address string goes into @street; the finer address placeholders are
            ' emptied.
            template = template.Replace("@street", CStr(order("address")))
            template = template.Replace("@housenumber", "")
            template = template.Replace("@postcode", "")
            template = template.Replace("@deliveryarea", "")
            template = template.Replace("@city", "")
            template = template.Replace("@entrance", "")
            template = template.Replace("@stock", "")
            template = template.Replace("@door", "")

            template = template.Replace("@customerremarks", CStr(order("notes")))
            template = template.Replace("@serviceFee", CStr(order("serviceFee")))
            'Products
            Dim posProducts As New StringBuilder
            For Each item As JToken In order.Item("order_items")
                Dim posTemplate As String = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name@variant_name]]></name>
<price>@product_price</price>
<tax>@tax</tax>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
<sidedishesinfo>
@sidedishes
</sidedishesinfo>
</product>
"
                Dim lastCategory As String = "DeinRestaurant"
                posTemplate = posTemplate.Replace("@product_categoryname", lastCategory)
                posTemplate = posTemplate.Replace("@product_productid", CStr(item("product_id")))
                posTemplate = posTemplate.Replace("@product_name", CStr(item("product_name")))
                ' Example: product_name "Burger" with variant_name "Large" gives "Burger Large";
                ' without the variant property, the name stays "Burger".
                If item("variant_name") IsNot Nothing Then
                    posTemplate = posTemplate.Replace("@variant_name", " " & CStr(item("variant_name")))
                Else
                    posTemplate = posTemplate.Replace("@variant_name", "")
                End If
                posTemplate = posTemplate.Replace("@product_number", CStr(item("quantity")))
                posTemplate = posTemplate.Replace("@product_price", CStr(item("price")))
                posTemplate = posTemplate.Replace("@tax", CStr(item("tax_percent")))

                Dim posSideProduct As New StringBuilder
                ' Each add-on becomes one sidedish with its id, qty, title and price. Fragments
                ' are joined without line breaks.
                If item("add_ons") IsNot Nothing Then
                    For Each sideproduct As JToken In item("add_ons")
                        Dim posSideTemplate As String = "  <sidedish>
    <id>@sidedish_id</id>
    <count>@sidedish_count</count>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"
                        posSideTemplate = posSideTemplate.Replace("@sidedish_id", CStr(sideproduct("id")))
                        posSideTemplate = posSideTemplate.Replace("@sidedish_count", CStr(sideproduct("qty")))
                        posSideTemplate = posSideTemplate.Replace("@sidedish_name", CStr(sideproduct("title")))
                        posSideTemplate = posSideTemplate.Replace("@sidedish_price", CStr(sideproduct("price")))
                        posSideProduct.Append(posSideTemplate)

                    Next
                End If

                posTemplate = posTemplate.Replace("@sidedishes", posSideProduct.ToString)
                posProducts.Append(posTemplate)

            Next
            template = template.Replace("@products", posProducts.ToString)
            ' Subtotal, delivery costs and total come straight from total, delivery_charge and
            ' final_total. The discount is fixed at 0 and replaced before @total so the shorter
            ' placeholder cannot cut into it.
            template = template.Replace("@subtotal", CStr(order("total")))
            template = template.Replace("@deliverycosts", CStr(order("delivery_charge")))
            template = template.Replace("@totalDiscount", 0)
            template = template.Replace("@total", CStr(order("final_total")))
            ' The delivery time defaults to now. A pickup flag other than "0" selects
            ' self_pickup_time; otherwise delivery_time is used when FunctionsDB.IsNull does not
            ' report it as null. Any conversion failure is swallowed and the current time is kept.
            Dim deliveryTime As DateTime = Now
            Try
                If order("is_self_pick_up").ToString <> "0" OrElse Not FunctionsDB.IsNull(order("delivery_time")) Then
                    If order("is_self_pick_up").ToString <> "0" Then
                        deliveryTime = order("self_pickup_time")
                    Else
                        deliveryTime = order("delivery_time")
                    End If
                End If
            Catch ex As Exception
            Finally
                ' ToLocalTime leaves local values unchanged but treats values of unspecified kind
                ' as UTC and shifts them. The result is formatted in the current culture.
                template = template.Replace("@deliverytime", deliveryTime.ToLocalTime.ToString)
            End Try

            Dim orderDate As DateTime = Now

            Try
                ' A missing or unconvertible date_added keeps the current time.
                orderDate = order("date_added")

            Catch ex As Exception
            Finally
                template = template.Replace("@orderdate", orderDate.ToLocalTime.ToString)

            End Try
            Try
                ' @delivery becomes "True" when is_self_pick_up is "0" and "False" otherwise; a
                ' missing flag leaves the placeholder unchanged. It is replaced after
                ' @deliverytime and @deliverycosts, which start with the same text.
                Dim delivery As Boolean = order("is_self_pick_up").ToString <> "0"
                template = template.Replace("@delivery", Not delivery)
            Catch ex As Exception

            End Try

            ' An existing file is not overwritten, but its name is still returned.
            If Not Global.System.IO.File.Exists(fileName) Then
                ModuleLog.WriteLog("Lieferservice POSAPI Create File " & fileName)
                Global.System.IO.File.WriteAllText(fileName, template)
            Else
                ModuleLog.WriteLog("File exists " & fileName)
            End If
            Return fileName
        Catch ex As Exception
            ModuleLog.WriteLog(system & " Fehler beim Lesen der Datei " & ex.Message)
            ModuleLog.WriteLog(system & " " & ex.StackTrace)
        End Try
        Return Nothing
    End Function

    Private Function MapPaymentMethod(paymentMethod As String) As String
        If paymentMethod.ToLower = "cod" Then
            Return "Bar"
        End If
        Return paymentMethod
    End Function

    ''' <summary>
    ''' Unlike the Mjam converter, this has no separate backslash test; a backslash is rejected only
    ''' if the platform lists it as an invalid filename character.
    ''' </summary>
    Private Shared Function IsPlainFileName(name As String) As Boolean
        If String.IsNullOrEmpty(name) Then Return False
        If name = "." OrElse name = ".." Then Return False
        Return name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
    End Function
End Class
