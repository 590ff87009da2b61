' Converts a JSON order export file into one XML file per order in a target folder, by filling
' placeholders in a template file read from the working directory. Convert walks the "orders"
' array and checks that each order key gives a file name directly inside the folder. It builds one
' product list from products, fees and discounts using node templates, and writes the file only if
' it does not exist yet. The instance remembers the file names it has handled, so repeated calls
' on the same object skip orders already converted.
Imports System.IO
Imports IntraSell_DLL
Imports IntraSell_DLL.ModuleLog
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Public Class ClassEssenserviceToLieferservice
    ''' <summary>
    ''' Grows for the lifetime of the instance and is never cleared; Contains scans it linearly.
    ''' </summary>
    Private geladeneDataien As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' inputJSON is read as a file path, not as JSON text. A failure outside a single order, such
    ''' as an unreadable file, invalid JSON or a missing "orders" array, is logged and ends the
    ''' whole run; nothing is thrown to the caller.
    ''' </summary>
    Public Sub Convert(ByVal targetFolder As String, ByVal inputJSON As String)
        Try
            WriteLog("Essenservice convert JSON to files in " + targetFolder)
            Dim serializer As JsonSerializer = New JsonSerializer()
            Dim essenServiceObject As JObject = JsonConvert.DeserializeObject(File.ReadAllText(inputJSON))
            Dim alleOrders As JArray = essenServiceObject.GetValue("orders")
            For Each orderObj As JObject In alleOrders
                Try
                    ' The template is read again for every order because each order fills its own
                    ' copy through Replace; a missing template file makes every order fail through
                    ' the inner Catch.
                    Dim template As String = File.ReadAllText("empty_lieferservice_template.xml")
                    ' A missing "orderKey" throws here; the Catch below skips only this order.
                    Dim essenservicenummer As String = orderObj.GetValue("orderKey").ToString()
                    ' The file name is the raw order key, e.g. key "4711" with folder "C:\out"
                    ' gives "C:\out\4711.xml"; IsInFolder rejects keys that would leave the folder
                    ' or nest below it.
                    Dim essensserviceFilename As String = targetFolder + "\" + essenservicenummer + ".xml"
                    If IsInFolder(targetFolder, essensserviceFilename) = False Then
                        WriteLog($"Mjam invalid orderKey {essenservicenummer}")
                        Continue For
                    End If
                    ' Within one instance, each order file name is converted at most once; it counts
                    ' once its file is written or found.
                    If geladeneDataien.Contains(essensserviceFilename) = False Then
                        ' https://restaurantpartner.mjam.net/de/api/v1/documentation
                        Dim jsonOrderObject = orderObj
                        ' String.Replace swaps every occurrence of a placeholder, and each JToken
                        ' value is converted to text on the way in.
                        template = template.Replace("@restaurantid", orderObj.Item("restaurantId"))
                        template = template.Replace("@newcustomer", "true")
                        template = template.Replace("@source", orderObj.Item("platform"))
                        template = template.Replace("@paymentreference", "")
                        template = template.Replace("@paymentmethod", orderObj.Item("paymentMethod")) 'Brauchen wir die snetrale Zahlungsmethode?     <paymentmethod>oderCard</paymentmethod>
                        template = template.Replace("@paysexact", "true")
                        template = template.Replace("@alternativeamount", "0")
                        ' Payment counts as electronic only when paymentMethod contains "Online"
                        ' with that exact casing; Boolean.ToString writes "True" or "False".
                        template = template.Replace("@electronicallypaid", CStr(orderObj.Item("paymentMethod")).Contains("Online").ToString)
                        template = template.Replace("@customerbusinessname", orderObj.Item("customer").Item("company"))

                        template = template.Replace("@customername", orderObj.Item("customer").Item("name"))
                        template = template.Replace("@firstname", "")
                        template = template.Replace("@lastname", "")
                        template = template.Replace("@customertelephone", orderObj.Item("customer").Item("phoneNumber"))
                        template = template.Replace("@deliveryarea", orderObj.Item("customer").Item("extraAddressInfo"))
                        template = template.Replace("@postcode", orderObj.Item("customer").Item("postalCode"))
                        template = template.Replace("@city", orderObj.Item("customer").Item("city"))
                        template = template.Replace("@street", orderObj.Item("customer").Item("street"))
                        template = template.Replace("@housenumber", orderObj.Item("customer").Item("streetNumber"))
                        template = template.Replace("@entrance", orderObj.Item("customer").Item("building"))
                        template = template.Replace("@stock", orderObj.Item("customer").Item("floor"))
                        template = template.Replace("@door", orderObj.Item("customer").Item("door"))
                        template = template.Replace("@customerremarks", orderObj.Item("remark"))
                        'Produkte
                        Dim products As String = ""
                        ' A missing "products" entry gives Nothing, and iterating over it throws,
                        ' so the inner Catch skips the order.
                        For Each product As JToken In orderObj.Item("products")
                            Dim productNode As String = ZalmeDor.Template.DEFAULT_PRODUCT_NODE_WITH_SIDEDISHES
                            ' The product name also serves as the id and is XML-escaped, e.g.
                            ' "Fish & Chips" becomes "Fish &amp; Chips".
                            productNode = productNode.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(product.Item("name"))))
                            productNode = productNode.Replace("@product_number", product.Item("count"))
                            productNode = productNode.Replace("@product_name", product.Item("name"))
                            productNode = productNode.Replace("@product_price", product.Item("price"))
                            productNode = productNode.Replace("@product_categoryname", product.Item("category"))
                            'Sidedishes
                            Dim sidedishes As String = ""
                            ' Side dishes are optional; without them "@sidedishes" is replaced by
                            ' an empty string.
                            If product.Item("sideDishes") IsNot Nothing Then
                                For Each sidedish As JToken In product.Item("sideDishes")
                                    Dim sidedishNode As String = ZalmeDor.Template.SIDEDISHES_NODE
                                    sidedishNode = sidedishNode.Replace("@sidedish_name", sidedish.Item("name"))
                                    sidedishNode = sidedishNode.Replace("@sidedish_price", sidedish.Item("price"))
                                    sidedishes = sidedishes & sidedishNode
                                Next
                            End If
                            productNode = productNode.Replace("@sidedishes", sidedishes)
                            products &= productNode
                        Next
                        ' Each fee becomes its own product line with count 1, its "value" as price
                        ' and the name of the Systems value as category; a missing "fees" entry
                        ' adds nothing.
                        Dim fees As JToken = orderObj.Item("fees")
                        If fees IsNot Nothing Then
                            For Each fee As JToken In orderObj.Item("fees")
                                Dim productNode As String = ZalmeDor.Template.DEFAULT_PRODUCT_NODE
                                productNode = productNode.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(fee.Item("name"))))
                                productNode = productNode.Replace("@product_number", 1)
                                productNode = productNode.Replace("@product_name", fee.Item("name"))
                                productNode = productNode.Replace("@product_price", fee.Item("value"))
                                productNode = productNode.Replace("@product_categoryname", Systems.mjam.ToString())
                                products = products & productNode
                            Next
                        End If
                        'TESTDATEN: 2020-07-02T08:00:00.0000000+02:00
                        'discounts
                        Dim discounts As JToken = orderObj.Item("discounts")
                        ' Discounts are appended to the same product list in the same way as fees,
                        ' using an inline node.
                        If discounts IsNot Nothing Then
                            For Each discount As JToken In orderObj.Item("discounts")
                                Dim discountNode As String = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"
                                ' The id is escaped because it is plain element text, while name
                                ' and category sit in CDATA in this node and go in unescaped.
                                discountNode = discountNode.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(discount.Item("name"))))
                                discountNode = discountNode.Replace("@product_number", 1)
                                discountNode = discountNode.Replace("@product_name", discount.Item("name"))
                                discountNode = discountNode.Replace("@product_price", discount.Item("value"))
                                discountNode = discountNode.Replace("@product_categoryname", Systems.mjam.ToString())
                                products = products & discountNode
                            Next
                        End If

                        ' Fees and discounts reach the output only as product lines;
                        ' "@deliverycosts" is fixed at 0, and subtotal and total both come from
                        ' totalPrice.
                        template = template.Replace("@products", products)
                        template = template.Replace("@subtotal", orderObj.Item("totalPrice"))
                        template = template.Replace("@deliverycosts", 0)
                        ' "@totalDiscount" before "@total", which would otherwise replace its start.
                        template = template.Replace("@totalDiscount", orderObj.Item("totalDiscount"))
                        template = template.Replace("@total", orderObj.Item("totalPrice"))
                        Dim dtDeliveryTime As DateTime = DateTimeUtils.TimestampToDate(orderObj.Item("requestedDeliveryTime"))
                        template = template.Replace("@deliverytime", dtDeliveryTime)
                        template = template.Replace("@orderdate", DateTimeUtils.TimestampToDate(orderObj.Item("orderDate")).ToString())
                        ' Delivery is "True" only when orderType is exactly "lieferung",
                        ' case-sensitive; any other type gives "False". This runs after
                        ' "@deliveryarea", "@deliverycosts" and "@deliverytime", which all start
                        ' with "@delivery" and would otherwise be cut into.
                        template = template.Replace("@delivery", (orderObj.Item("orderType").ToString = "lieferung").ToString())
                        ' An existing file is kept unchanged, yet its name is still recorded
                        ' below, so this instance will not rebuild it.
                        If File.Exists(essensserviceFilename) = False Then
                            ModuleLog.WriteLog("Mjam Create File " + essensserviceFilename)
                            File.WriteAllText(essensserviceFilename, template)
                        Else
                            WriteLog($"File exists {essensserviceFilename}")
                        End If
                        geladeneDataien.Add(essensserviceFilename)
                    End If
                Catch ex As Exception
                    WriteLog("Mjam Fehler beim lesen der Datei " + ex.Message)
                    WriteLog("Mjam " + ex.StackTrace)
                End Try
            Next
        Catch ex As Exception
            WriteLog("Mjam Fehler beim lesen der Datei " + ex.Message)
            WriteLog("Mjam " + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Both paths are resolved to absolute form, and the file must lie directly in the folder. With
    ''' folder "C:\out", key "..\x" resolves to "C:\x.xml" and fails the prefix test. Key "a\x"
    ''' gives "C:\out\a\x.xml", which passes the prefix test but fails the directory comparison.
    ''' </summary>
    Private Shared Function IsInFolder(folder As String, filename As String) As Boolean
        Dim basePath As String = Path.GetFullPath(folder + "\")
        Dim fullPath As String = Path.GetFullPath(filename)
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) AndAlso
            String.Equals(Path.GetDirectoryName(fullPath).TrimEnd(Path.DirectorySeparatorChar), basePath.TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase)
    End Function
End Class
