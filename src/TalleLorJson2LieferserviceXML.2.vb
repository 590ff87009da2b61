Imports System.IO
Imports System.Text
Imports IntraSell_DLL
Imports Newtonsoft.Json.Linq

Public Class TalleLorJson2LieferserviceXML
    ''' <summary>
    ''' Full paths already handled by this instance; a repeated order id is not converted again.
    ''' </summary>
    Private geladeneDataien As New List(Of String)
    ''' <summary>
    ''' A root holding a data key is read as a container whose entries are each converted; any other
    ''' root object is treated as a single order. Errors are only logged, so the list built so far
    ''' is returned, and it can hold Nothing entries for orders that were skipped or failed.
    ''' </summary>
    Public Function Convert(targetfolder As String, inputJSONFile As String, system As Systems) As List(Of String)


        Dim files As New List(Of String)
        Try
            Dim json As String = IO.File.ReadAllText(inputJSONFile)
            ' A root that is not a JSON object fails this cast and goes straight to the Catch.
            If (CType(Newtonsoft.Json.JsonConvert.DeserializeObject(json), JObject).ContainsKey("data")) Then
                '' wenn es data enthält muss es ein container darunter sitzen
                Dim jsonOjb As JObject = Newtonsoft.Json.JsonConvert.DeserializeObject(json)
                Dim jArray As JToken = jsonOjb("data")

                For Each jorder In jArray
                    files.Add(ConvertOrder(targetfolder, jorder, system))
                Next
            Else
                Dim jsonOjb As JObject = Newtonsoft.Json.JsonConvert.DeserializeObject(json)
                files.Add(ConvertOrder(targetfolder, jsonOjb, system))

            End If
        Catch ex As Exception
            WriteLog($"{system} Fehler beim Lesen der Datei: {ex.Message}")
            WriteLog($"{system} " & ex.StackTrace)

        End Try

        Return files

    End Function
    ''' <summary>
    ''' Returns the XML path for the order, including when that file already existed, or Nothing
    ''' when the order was already handled or conversion failed.
    ''' </summary>
    Public Function ConvertOrder(targetfolder As String, order As JObject, system As Systems) As String
        Try
            WriteLog($"{system} convert JSON to file in {targetfolder}")
            ' Ensures the plain concatenation below produces a path inside the folder.
            If Not targetfolder.EndsWith("\") Then targetfolder += "\"
            Dim orderid As String = order("id")
            Dim filename = targetfolder & orderid & ".xml"
            Dim filenameDebug = targetfolder & orderid & ".json.debug"
            ' The debug copy is written on every call, before the duplicate check.
            FolderUtil.KopieSpeichernVonJson(filenameDebug, order)

            If Not geladeneDataien.Contains(filename) Then
                ' The path is recorded before conversion, so an order that fails is not retried by
                ' this instance.
                geladeneDataien.Add(filename)

                ' The relative template path is resolved against the process's current directory.
                Dim content As String = IO.File.ReadAllText("empty_lieferservice_template.xml")
                content = content.Replace("@restaurantid", order("branch_id"))
                content = content.Replace("@newcustomer", "true")
                content = content.Replace("@source", "admin.TalleLor.at")
                content = content.Replace("@paymentmethod", MapPaymentMethod(order("payment_method")))

                '' order_status=Online habe ich bisher nicht gesehen
                content = content.Replace("@paysexact", "true")
                content = content.Replace("@alternativeamount", 0)
                ' Any payment method other than cod, in any letter case, counts as paid
                ' electronically; the Boolean is inserted as True or False.
                content = content.Replace("@electronicallypaid", CStr(order("payment_method")).ToLower <> "cod")

                '        <customer>
                content = content.Replace("@customerbusinessname", "")
                content = content.Replace("@customername", order("username"))
                content = content.Replace("@firstname", "")
                content = content.Replace("@lastname", order("username"))
                content = content.Replace("@customertelephone", order("user_mobile"))

                content = content.Replace("@email", order("user_email"))

                '' <address type="delivery">
                content = content.Replace("@street", order("address"))
                content = content.Replace("@housenumber", "")
                content = content.Replace("@postcode", "")
                content = content.Replace("@deliveryarea", "")

                content = content.Replace("@city", "")
                content = content.Replace("@entrance", "")
                content = content.Replace("@stock", "")
                content = content.Replace("@door", "")

                content = content.Replace("@customerremarks", order("notes"))
                content = content.Replace("@serviceFee", order("serviceFee"))

                '    <products>
                Dim sbProducts As New StringBuilder
                For Each item In order("order_items")
                    Dim product As String = "<product>" & vbNewLine & "<productid>@product_productid</productid>" & vbNewLine & "<number>@product_number</number>" & vbNewLine & "<name><![CDATA[@product_name]]></name>" & vbNewLine & "<price>@product_price</price>" & vbNewLine & "<categoryname><![CDATA[@product_categoryname]]></categoryname>" & vbNewLine & "<sidedishesinfo>" & vbNewLine & "@sidedishes" & vbNewLine & "</sidedishesinfo>" & vbNewLine & "</product>" & vbNewLine
                    Dim productCategoryname = "TalleLor"

                    product = product.Replace("@product_categoryname", productCategoryname)
                    product = product.Replace("@product_productid", item("product_id"))
                    product = product.Replace("@product_name", item("product_name"))
                    product = product.Replace("@product_number", item("quantity"))
                    product = product.Replace("@product_price", item("price"))

                    '' HIER MODIFIERS EINFÜGEN IN SIDEDISHES
                    Dim sbSideDishes As New StringBuilder
                    If item("add_ons") IsNot Nothing Then
                        '' modifier können zugeordnet sein zu artikel
                        For Each addon In item("add_ons")
                            ' Unlike the Mjam format, each sidedish also carries its id and a
                            ' count.
                            Dim sidedishobj = "  <sidedish>" & vbNewLine &
"    <id>@sidedish_id</id>" & vbNewLine &
"    <count>@sidedish_count</count>" & vbNewLine &
"    <name><![CDATA[@sidedish_name]]></name>" & vbNewLine &
"    <price>@sidedish_price</price>" & vbNewLine &
"  </sidedish>"
                            sidedishobj = sidedishobj.Replace("@sidedish_id", addon("id"))
                            sidedishobj = sidedishobj.Replace("@sidedish_count", addon("qty"))
                            sidedishobj = sidedishobj.Replace("@sidedish_name", addon("title"))
                            sidedishobj = sidedishobj.Replace("@sidedish_price", addon("price"))
                            sbSideDishes.Append(sidedishobj)
                        Next
                    End If
                    product = product.Replace("@sidedishes", sbSideDishes.ToString)

                    sbProducts.Append(product)
                Next

                content = content.Replace("@products", sbProducts.ToString)

                '      '' BETRÄGE
                content = content.Replace("@subtotal", order("total"))
                content = content.Replace("@deliverycosts", order("delivery_charge"))
                ' Must come before @total because @total is a prefix of @totalDiscount.
                content = content.Replace("@totalDiscount", 0)
                content = content.Replace("@total", order("final_total"))

                'Delivery 	Self Pickup 	Fallback
                'delivery_time 	self_pickup_time 	date_added

                '' zeit
                Dim deliverytime = DateTime.Now
                Try
                    ' A self-pickup flag other than 0 selects self_pickup_time; otherwise
                    ' delivery_time is used when it is set, and the current time remains when
                    ' neither applies. A conversion error keeps whatever value was assigned last.
                    If order("is_self_pick_up").ToString <> "0" OrElse Not FunctionsDB.IsNull(order("delivery_time")) Then
                        If order("is_self_pick_up").ToString <> "0" Then
                            deliverytime = order("self_pickup_time")
                        Else
                            deliverytime = order("delivery_time")
                        End If
                    End If
                Catch ex As Exception

                Finally
                    ' ToLocalTime treats a value whose Kind is Unspecified as UTC, while
                    ' DateTime.Now passes through unchanged.
                    content = content.Replace("@deliverytime", deliverytime.ToLocalTime)
                End Try

                Dim orderdate = DateTime.Now
                Try
                    orderdate = order("date_added")
                Catch ex As Exception

                Finally
                    content = content.Replace("@orderdate", orderdate.ToLocalTime)
                End Try

                Try
                    ' The inverted value gives True for delivery orders (flag 0) and False for
                    ' self pickup; if the flag is missing, @delivery remains in the text.
                    Dim delivery = order("is_self_pick_up").ToString <> "0"
                    content = content.Replace("@delivery", Not delivery)
                Catch ex As Exception
                End Try

                If Not File.Exists(filename) Then
                    WriteLog("Lieferservice POSAPI Create File " & filename)
                    File.WriteAllText(filename, content)
                Else
                    WriteLog("File exists " & filename)
                End If


                Return filename
            End If


        Catch ex As Exception
            WriteLog(system & " Fehler beim Lesen der Datei " & ex.Message)
            WriteLog(system & " " & ex.StackTrace)
        End Try
        Return Nothing
    End Function

    Private Function MapPaymentMethod(paymentMethod As String)
        ' Only cod, in any letter case, is renamed to Bar; every other method passes through
        ' unchanged.
        If paymentMethod.ToLower = "cod" Then Return "Bar"
        Return paymentMethod
    End Function
End Class
