Imports System.IO
Imports System.Text
Imports IntraSell_DLL
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Konvertiert Bestellungen der Lieferando/Takeaway POS API (JSON) nach XML im Lieferservice Format.
''' Die Datei hält eine Antwort mit vielen Bestellungen ({"orders":[...]} oder [...]) oder eine
''' einzelne Bestellung. Jede Bestellung wird zu "&lt;id&gt;_&lt;orderKey&gt;.xml", denn die
''' Statusmeldungen brauchen beide Werte.
''' </summary>
Public Class ClassLieferserviceJSONToLieferserviceXML
    ''' <summary>
    ''' Holds the full paths of the XML files this instance has already handled. It lives as long as
    ''' the instance, so a converter kept across calls skips any order it has seen before.
    ''' </summary>
    Private geladeneDataien As New List(Of String)

    ''' <summary>
    ''' Reads one downloaded JSON file, turns its content into a sequence of orders and passes each
    ''' order to ConvertOrder. It returns the paths of the XML files written in this call, in input
    ''' order.
    ''' </summary>
    Public Function Convert(targetFolder As String, inputJSONFile As String, system As Systems) As List(Of String)
        Dim result As New List(Of String)
        Try
            Dim json As JToken = JsonConvert.DeserializeObject(Of JToken)(File.ReadAllText(inputJSONFile))
            ' Eine leere Antwort (HTTP 204) heißt: keine neuen Bestellungen.
            If json Is Nothing Then Return result

            ' Three input shapes are accepted. {"orders":[a,b]} gives two orders, [a] gives one,
            ' and a single order object {"id":…} is wrapped as a one-element array.
            Dim orders As IEnumerable(Of JToken)
            If TypeOf json Is JArray Then
                orders = json
            ElseIf json("orders") IsNot Nothing Then
                orders = json("orders")
            Else
                orders = {json}
            End If

            ' Each element is cast to JObject, so an element that is not an object throws. The
            ' outer Catch then stops the loop, and the files written up to that point are still
            ' returned.
            For Each order As JObject In orders
                Dim createdFile As String = ConvertOrder(targetFolder, order, system)
                ' ConvertOrder returns Nothing for repeated, invalid, already existing or failed
                ' orders. Only real new files end up in the result.
                If createdFile IsNot Nothing Then result.Add(createdFile)
            Next
        Catch ex As Exception
            ModuleLog.WriteLog($"{system} Fehler beim Lesen der Datei: {ex.Message}")
            ModuleLog.WriteLog($"{system} " & ex.StackTrace)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the new file, or Nothing when the order was already converted or could not be.
    ''' </summary>
    Public Function ConvertOrder(targetFolder As String, order As JObject, system As Systems) As String
        Try
            ModuleLog.WriteLog($"{system} convert JSON to file in {targetFolder}")
            ' Names are appended to the folder by plain concatenation, so the folder needs a
            ' trailing separator: "C:\in" becomes "C:\in\".
            If Not targetFolder.EndsWith("\") Then targetFolder &= "\"

            ' For example, id 123 and orderKey "abc" give "123_abc". A missing field adds nothing,
            ' so the name would be "_abc".
            Dim name As String = CStr(order("id")) & "_" & CStr(order("orderKey"))
            ' Rejects ids that contain characters such as "\" or "/", so the name cannot leave
            ' targetFolder.
            If name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
                ModuleLog.WriteLog($"{system} ungültige Order id {name}")
                Return Nothing
            End If
            Dim fileName As String = targetFolder & name & ".xml"
            ' This call comes before the duplicate check, so it also runs for orders that are
            ' skipped below.
            FolderUtil.KopieSpeichernVonJson(targetFolder & name & ".json.debug", order)
            ' The full path is the key, so the same order written to a different folder counts as
            ' new.
            If geladeneDataien.Contains(fileName) Then
                Return Nothing 'Doppelte Bestellung ignorieren
            End If
            ' The name is recorded before the conversion is known to succeed. An order that fails
            ' further down is not tried again by this instance.
            geladeneDataien.Add(fileName)

            ' The template path is relative, so it is resolved against the current working
            ' directory on each call.
            Dim template As String = File.ReadAllText("empty_lieferservice_template.xml")
            ' A missing JSON field gives Nothing. String.Replace treats a Nothing replacement as
            ' empty, so the placeholder is simply removed.
            template = template.Replace("@restaurantid", CStr(order("restaurantId")))
            template = template.Replace("@code", CStr(order("publicReference")))
            template = template.Replace("@source", CStr(order("platform")))
            template = template.Replace("@newcustomer", "true")

            ' Bezahlung
            template = template.Replace("@paymentmethod", MapPaymentMethod(CStr(order("paymentMethod"))))
            template = template.Replace("@paymentreference", "")
            template = template.Replace("@paysexact", "true")
            template = template.Replace("@alternativeamount", "0")
            ' A boolean true from the JSON converts to "True". The comparison writes "True" or
            ' "False", and a missing field gives "False".
            template = template.Replace("@electronicallypaid", (CStr(order("isPaid")) = "True").ToString)

            ' Kunde und Adresse
            Dim customer As JToken = order("customer")
            ' If "customer" is missing, customer is Nothing and this line throws. The order is
            ' then logged as an error and no file is written.
            template = template.Replace("@customerbusinessname", CStr(customer("companyName")))
            template = template.Replace("@customername", CStr(customer("name")))
            template = template.Replace("@firstname", "")
            ' The full name is written to both @customername and @lastname, while @firstname stays
            ' empty.
            template = template.Replace("@lastname", CStr(customer("name")))
            template = template.Replace("@customertelephone", CStr(customer("phoneNumber")))
            template = template.Replace("@email", CStr(customer("email")))
            template = template.Replace("@street", CStr(customer("street")))
            template = template.Replace("@housenumber", CStr(customer("streetNumber")))
            template = template.Replace("@postcode", CStr(customer("postalCode")))
            template = template.Replace("@deliveryarea", CStr(customer("extraAddressInfo")))
            template = template.Replace("@city", CStr(customer("city")))
            template = template.Replace("@entrance", "")
            template = template.Replace("@stock", "")
            template = template.Replace("@door", "")
            template = template.Replace("@customerremarks", CStr(order("remark")))

            ' Produkte mit Beilagen
            Dim products As New StringBuilder
            ' A missing "products" array makes For Each throw, which leads to the error path
            ' below.
            For Each product As JToken In order("products")
                ' Each product starts from a fresh copy of the node text, so placeholders from
                ' earlier products cannot leak into this one.
                Dim productNode As String = ZalmeDor.Template.DEFAULT_PRODUCT_NODE_WITH_SIDEDISHES
                Dim productName As String = CStr(product("name"))
                ' A product remark is added to the name: "Pizza" with remark "scharf" becomes
                ' "Pizza (scharf)".
                If Not String.IsNullOrEmpty(CStr(product("remark"))) Then
                    productName &= " (" & CStr(product("remark")) & ")"
                End If
                productNode = productNode.Replace("@product_productid", CStr(product("id")))
                productNode = productNode.Replace("@product_number", CStr(product("count")))
                productNode = productNode.Replace("@product_name", productName)
                productNode = productNode.Replace("@product_price", CStr(product("price")))
                productNode = productNode.Replace("@product_categoryname", CStr(product("category")))

                Dim sidedishes As New StringBuilder
                ' Without side dishes the StringBuilder stays empty, and @sidedishes is replaced
                ' by nothing.
                If product("sideDishes") IsNot Nothing Then
                    For Each sidedish As JToken In product("sideDishes")
                        Dim sidedishNode As String = ZalmeDor.Template.SIDEDISHES_NODE
                        sidedishNode = sidedishNode.Replace("@sidedish_name", CStr(sidedish("name")))
                        sidedishNode = sidedishNode.Replace("@sidedish_price", CStr(sidedish("price")))
                        sidedishes.Append(sidedishNode)
                    Next
                End If
                productNode = productNode.Replace("@sidedishes", sidedishes.ToString)
                products.Append(productNode)
            Next

            ' Rabatte als eigene Produktzeilen mit negativem Preis
            If order("discounts") IsNot Nothing Then
                For Each discount As JToken In order("discounts")
                    ' Discounts use the node without side dishes. The discount name serves as both
                    ' product id and name.
                    Dim discountNode As String = ZalmeDor.Template.DEFAULT_PRODUCT_NODE
                    discountNode = discountNode.Replace("@product_productid", CStr(discount("name")))
                    discountNode = discountNode.Replace("@product_number", "1")
                    discountNode = discountNode.Replace("@product_name", CStr(discount("name")))
                    ' The minus sign is prefixed as text, so a price of "2.50" becomes "-2.50".
                    discountNode = discountNode.Replace("@product_price", "-" & CStr(discount("price")))
                    discountNode = discountNode.Replace("@product_categoryname", system.ToString())
                    products.Append(discountNode)
                Next
            End If
            template = template.Replace("@products", products.ToString)

            ' Kasse; "@totalDiscount" vor "@total", das sonst dessen Anfang ersetzt
            template = template.Replace("@subtotal", CStr(order("totalPrice")))
            template = template.Replace("@deliverycosts", CStr(order("deliveryCosts")))
            template = template.Replace("@serviceFee", "0")
            template = template.Replace("@totalDiscount", CStr(order("totalDiscount")))
            template = template.Replace("@total", CStr(order("totalPrice")))

            ' If orderDate is missing or cannot be converted, the catch writes a log line and the
            ' current local time stays as the order date.
            Dim orderDate As DateTime = Now
            Try
                orderDate = CDate(order("orderDate")).ToLocalTime
            Catch ex As Exception
                ModuleLog.WriteLog("Cannot parse date " & ex.Message)
            End Try
            ' DateTime.ToString uses the current culture, so the date format depends on the
            ' machine's settings.
            template = template.Replace("@orderdate", orderDate.ToString)

            ' "ASAP" bleibt als Text stehen, sonst die Wunschzeit in Ortszeit.
            Dim deliveryTime As String = CStr(order("requestedDeliveryTime"))
            Try
                ' If the conversion fails, the catch keeps the raw text from the JSON as the
                ' delivery time.
                If deliveryTime <> "ASAP" Then deliveryTime = CDate(order("requestedDeliveryTime")).ToLocalTime.ToString
            Catch ex As Exception
                ModuleLog.WriteLog("Cannot set deliverytime " & ex.Message)
            End Try
            template = template.Replace("@deliverytime", deliveryTime)

            ' Muss nach "@deliverycosts", "@deliverytime" und "@deliveryarea" stehen, die alle
            ' mit "@delivery" beginnen.
            template = template.Replace("@delivery", (CStr(order("orderType")) <> "pickup").ToString)

            ' This check still applies when the list is empty, for example for a new instance. A
            ' file already on disk is never overwritten, and the order is not reported as new.
            If File.Exists(fileName) Then
                ModuleLog.WriteLog("File exists " & fileName)
                Return Nothing
            End If
            ModuleLog.WriteLog($"{system} Create File " & fileName)
            File.WriteAllText(fileName, template)
            Return fileName
        Catch ex As Exception
            ' The error stays inside this order. Convert receives Nothing and carries on with the
            ' next order.
            ModuleLog.WriteLog(system & " Fehler beim Lesen der Datei " & ex.Message)
            ModuleLog.WriteLog(system & " " & ex.StackTrace)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The comparison ignores case, so "cash" and "CASH" both become "Bar". Any other value,
    ''' including Nothing, is passed through unchanged.
    ''' </summary>
    Private Function MapPaymentMethod(paymentMethod As String) As String
        If paymentMethod IsNot Nothing AndAlso paymentMethod.ToLower = "cash" Then
            Return "Bar"
        End If
        Return paymentMethod
    End Function
End Class
