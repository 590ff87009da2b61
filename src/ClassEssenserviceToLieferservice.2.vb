' Turns a JSON file of delivery orders into one XML file per order by filling a Lieferservice
' template with each order's values. Convert reads the file and walks the "orders" array. For each
' order it uses LiegtImOrdner to check that the target path stays inside the target folder. It
' then replaces the template's @-placeholders, including a products block built from products,
' fees and discounts. The instance field geladeneDataien persists across calls, so later Convert
' calls on the same instance skip any path already marked. Replacements are plain text, so their
' order matters wherever one placeholder name begins another.
Imports System.IO
Imports IntraSell_DLL
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Konvertiert JSON nach XML in Lieferservice Format
''' </summary>
Public Class ClassEssenserviceToLieferservice

    ''' <summary>
    ''' Target paths already handled by this instance, compared as exact strings; never cleared, so
    ''' a later Convert on the same object skips those orders even if their files were removed in
    ''' between.
    ''' </summary>
    Private geladeneDataien As New List(Of String)

    ''' <summary>
    ''' No file list is returned. An exception in one order is logged and skips only that order;
    ''' one in reading the file ends the batch.
    ''' </summary>
    Sub Convert(targetFolder As String, inputJSON As String)
        Try
            ModuleLog.WriteLog("Essenservice convert JSON to files in " & targetFolder)
            Dim serializer As New JsonSerializer()

            Dim reader As String = File.ReadAllText(inputJSON)
            ' The result is assigned to JObject by implicit conversion, so a file whose root is an
            ' array or a plain value throws here and the outer catch ends the batch.
            Dim restinfo As JObject = JsonConvert.DeserializeObject(reader)
            ' GetValue gives Nothing when "orders" is missing; the For Each then throws, which
            ' also ends the batch through the outer catch.
            Dim liste As JArray = restinfo.GetValue("orders")
            For Each Zuordnung In liste
                Try
                    Dim order As JObject = Zuordnung
                    ' Read from the current working directory for each order; if the file is
                    ' missing, the inner catch logs and skips each order in turn instead of ending
                    ' the batch.
                    Dim templateStr = System.IO.File.ReadAllText("empty_lieferservice_template.xml")
                    Dim OrderID As String = order("orderKey")
                    ' For example folder "C:\out" and orderKey "A17" give "C:\out\A17.xml"; a key
                    ' such as "..\A17" resolves to "C:\A17.xml" and is rejected just below.
                    Dim target = targetFolder & "\" & OrderID & ".xml"
                    If Not LiegtImOrdner(targetFolder, target) Then
                        ModuleLog.WriteLog("Mjam ungueltige OrderID " & OrderID)
                        Continue For
                    End If

                    If Not geladeneDataien.Contains(target) Then
                        'Hier erzeugen

                        Dim addressInfo = order


                        ' Each field is looked up by exact key; a missing key yields Nothing,
                        ' which removes the placeholder, while a missing "customer" object makes
                        ' the nested lookups below throw and the inner catch skips the order.
                        templateStr = templateStr.Replace("@restaurantid", order("restaurantId"))
                        templateStr = templateStr.Replace("@newcustomer", "true")
                        templateStr = templateStr.Replace("@source", order("platform"))

                        templateStr = templateStr.Replace("@paymentreference", "")
                        templateStr = templateStr.Replace("@paymentmethod", order("paymentMethod"))

                        templateStr = templateStr.Replace("@paysexact", "true")

                        templateStr = templateStr.Replace("@alternativeamount", "0")
                        ' The Boolean becomes the text "True" or "False" by VB conversion, and the
                        ' test is case sensitive: "Online Payment" gives "True", "online" gives
                        ' "False".
                        templateStr = templateStr.Replace("@electronicallypaid", CStr(order("paymentMethod")).Contains("Online"))

                        templateStr = templateStr.Replace("@customerbusinessname", order("customer")("company"))
                        templateStr = templateStr.Replace("@customername", order("customer")("name"))
                        templateStr = templateStr.Replace("@firstname", "")
                        templateStr = templateStr.Replace("@lastname", "")
                        templateStr = templateStr.Replace("@customertelephone", order("customer")("phoneNumber"))


                        templateStr = templateStr.Replace("@deliveryarea", order("customer")("extraAddressInfo"))


                        templateStr = templateStr.Replace("@postcode", order("customer")("postalCode"))
                        templateStr = templateStr.Replace("@city", order("customer")("city"))

                        templateStr = templateStr.Replace("@street", order("customer")("street"))
                        templateStr = templateStr.Replace("@housenumber", order("customer")("streetNumber"))

                        templateStr = templateStr.Replace("@entrance", order("customer")("building"))
                        templateStr = templateStr.Replace("@stock", order("customer")("floor"))
                        templateStr = templateStr.Replace("@door", order("customer")("door"))

                        templateStr = templateStr.Replace("@customerremarks", order("remark"))

                        ' Collects the product nodes in a fixed order: products first, then fees,
                        ' then discounts.
                        Dim produkte As String = ""
                        'Produkte
                        '20180222 - geändern zu Array
                        For Each p In order("products")
                            ' Each product starts from a fresh copy of the node text, so values
                            ' replaced for one product never carry into the next.
                            Dim aktprodukt As String = DEFAULT_PRODUCT_NODE_WITH_SIDEDISHES
                            ' The id is XML-escaped because it is element text; the name below is
                            ' inserted unchanged.
                            aktprodukt = aktprodukt.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(p("name"))))
                            aktprodukt = aktprodukt.Replace("@product_number", p("count"))

                            aktprodukt = aktprodukt.Replace("@product_name", CStr(p("name")))
                            aktprodukt = aktprodukt.Replace("@product_price", CStr(p("price")))
                            aktprodukt = aktprodukt.Replace("@product_categoryname", CStr(p("category")))

                            Dim sidedishes As String = ""
                            ' Without a "sideDishes" key the string stays empty and "@sidedishes"
                            ' is replaced by nothing.
                            If p("sideDishes") IsNot Nothing Then
                                For Each s In p("sideDishes")
                                    Dim aktsd = SIDEDISHES_NODE
                                    aktsd = aktsd.Replace("@sidedish_name", CStr(s("name")))
                                    aktsd = aktsd.Replace("@sidedish_price", CStr(s("price")))
                                    sidedishes = sidedishes + aktsd
                                Next
                            End If
                            aktprodukt = aktprodukt.Replace("@sidedishes", sidedishes)

                            produkte = produkte + aktprodukt
                        Next


                        ' Fees are optional; each becomes a product line with count 1, its "value"
                        ' as price and the Systems.mjam name as category, so charges appear among
                        ' the products.
                        If (order("fees") IsNot Nothing) Then
                            For Each p In order("fees")
                                Dim aktprodukt As String = DEFAULT_PRODUCT_NODE
                                aktprodukt = aktprodukt.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(p("name"))))
                                aktprodukt = aktprodukt.Replace("@product_number", 1)
                                aktprodukt = aktprodukt.Replace("@product_name", CStr(p("name")))
                                aktprodukt = aktprodukt.Replace("@product_price", CStr(p("value")))
                                aktprodukt = aktprodukt.Replace("@product_categoryname", Systems.mjam.ToString)
                                produkte = produkte + aktprodukt
                            Next
                        End If

                        If (order("discounts") IsNot Nothing) Then
                            For Each p In order("discounts")
                                ' Discounts use an inline node without a side dish section; the id
                                ' is escaped because it is plain element text, while name and
                                ' category sit inside CDATA.
                                Dim aktprodukt As String = "<product>" & vbCrLf &
                                 "<productid>@product_productid</productid>" & vbCrLf &
                                 "<number>@product_number</number>" & vbCrLf &
                                 "<name><![CDATA[@product_name]]></name>" & vbCrLf &
                                 "<price>@product_price</price>" & vbCrLf &
                                 "<categoryname><![CDATA[@product_categoryname]]></categoryname>" & vbCrLf &
                                 "</product>" & vbCrLf
                                aktprodukt = aktprodukt.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(p("name"))))
                                aktprodukt = aktprodukt.Replace("@product_number", 1)
                                aktprodukt = aktprodukt.Replace("@product_name", CStr(p("name")))
                                aktprodukt = aktprodukt.Replace("@product_price", CStr(p("value")))
                                aktprodukt = aktprodukt.Replace("@product_categoryname", Systems.mjam.ToString)
                                produkte = produkte + aktprodukt
                            Next
                        End If


                        templateStr = templateStr.Replace("@products", produkte)

                        ' Subtotal and total both take "totalPrice", and delivery costs are always
                        ' 0 for this source.
                        templateStr = templateStr.Replace("@subtotal", order("totalPrice"))
                        templateStr = templateStr.Replace("@deliverycosts", 0)
                        ' "@totalDiscount" before "@total", which would otherwise replace its start.
                        templateStr = templateStr.Replace("@totalDiscount", order("totalDiscount"))
                        templateStr = templateStr.Replace("@total", order("totalPrice"))

                        templateStr = templateStr.Replace("@deliverytime", DateTimeUtils.TimestampToDate(order("requestedDeliveryTime")))
                        templateStr = templateStr.Replace("@orderdate", DateTimeUtils.TimestampToDate(order("orderDate")))

                        ' "@delivery" begins "@deliveryarea", "@deliverycosts" and
                        ' "@deliverytime", so it must stay after those replacements or it would
                        ' cut into them; the value is "True" only when orderType is exactly
                        ' "lieferung".
                        templateStr = templateStr.Replace("@delivery", CStr(order("orderType")) = "lieferung")

                        ' An existing file is left untouched and only logged.
                        If (Not File.Exists(target)) Then
                            ModuleLog.WriteLog("Mjam Create File " & target)
                            File.WriteAllText(target, templateStr)
                        Else
                            ModuleLog.WriteLog("File exists " & target)
                        End If
                        ' Marked once written or found, so an order that failed is tried again.
                        geladeneDataien.Add(target)
                    End If
                Catch ex As Exception
                    ' Catches any failure in one order, such as a missing nested object, a missing
                    ' template or an unwritable target, not only read errors as the message says.
                    ModuleLog.WriteLog("Mjam Fehler beim lesen der Datei " & ex.Message)
                    ModuleLog.WriteLog("Mjam " & ex.StackTrace)
                End Try
            Next
        Catch ex As Exception
            ' Reached for failures before the loop, such as an unreadable input file or a root
            ' without "orders"; nothing is rethrown, so the caller gets no signal of a failed
            ' batch.
            ModuleLog.WriteLog("Mjam Fehler beim lesen der Datei " & ex.Message)
            ModuleLog.WriteLog("Mjam " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The trailing backslash keeps a sibling folder such as "C:\out2" from matching "C:\out".
    ''' GetFullPath throws on invalid characters, skipping that order.
    ''' </summary>
    Private Shared Function LiegtImOrdner(targetFolder As String, target As String) As Boolean
        ' For example "C:\out" becomes "C:\out\", and "C:\out\..\x.xml" resolves to "C:\x.xml",
        ' which does not start with it; case is ignored, as Windows paths are.
        Dim basis = Path.GetFullPath(targetFolder & "\")
        Return Path.GetFullPath(target).StartsWith(basis, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
