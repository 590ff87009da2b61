Imports Newtonsoft.Json
Imports IntraSell_DLL
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports System.Globalization

''' <summary>
''' Turns Mjam order notifications into XML files built from the empty Lieferservice template, one
''' file per order named after its externalId. The input JSON file holds either one order object or
''' an array of them. FilterTage and the list of handled filenames together decide whether an order
''' is written.
''' </summary>
Public Class ClassMjamRestaurantPartnerToLieferservice
    Implements IConverter


    ''' <summary>
    ''' Age window in days: an order is written only when its timestamp is later than midnight today
    ''' minus this many days. With 0, only orders after today's midnight qualify; with 2, orders
    ''' after midnight two days earlier qualify.
    ''' </summary>
    Public Property FilterTage As Integer = 0

    ''' <summary>
    ''' Target filenames this instance has already handled, whether written, skipped as too old or
    ''' found on disk. Repeated notifications of the same order are ignored, but only while this
    ''' object lives.
    ''' </summary>
    Private geladeneDataien As New List(Of String)

    'Entfernt Bytes mit value =0 ==> Konvertiert Text zu ASCII 
    Public Sub Clean0Chars(filename As String)
        ' Rewrites the file in place, keeping every byte except 0x00 in its original order. For
        ' UTF-16 text that contains only ASCII characters, this drops the zero high bytes and
        ' leaves single-byte text.
        Dim bytes As Byte() = File.ReadAllBytes(filename)
        Dim convBytes As New List(Of Byte)
        Dim counter As Integer = 0
        For Each oneByte In bytes
            'Find 0 Chars not in asscii
            counter += 1
            If oneByte = 0 Then
                Debug.Print("Found 0 at pos ", counter)
            Else
                convBytes.Add(oneByte)
            End If
        Next
        File.WriteAllBytes(filename, convBytes.ToArray)
    End Sub

    'Konvertiert eine Datei in Lieferservice Dateien und gibt die Filenames zurück
    Public Function Convert(targetFolder As String, inputJSONFilename As String, throwErros As Boolean) As List(Of String) Implements IConverter.Convert
        ' Any failure ends the whole file, including one thrown by ConvertOrder for a single
        ' order. The remaining orders are not converted, files already written stay on disk, and
        ' the caller gets Nothing unless throwErros asks for the exception.
        Try
            ModuleLog.WriteLog("Mjam convert JSON to files in " & targetFolder)
            Dim resultFiles As New List(Of String)
            Directory.CreateDirectory(targetFolder)
            ' The input file is cleaned on disk before it is read, so its zero bytes are gone even
            ' when conversion later fails.
            Clean0Chars(inputJSONFilename)
            Dim sJSON As String = File.ReadAllText(inputJSONFilename, System.Text.Encoding.UTF8)

            Dim settings As New JsonSerializerSettings()
            settings.DateFormatHandling = DateFormatHandling.IsoDateFormat
            ' With these settings, ISO date strings are read as dates and converted to local time;
            ' this shapes the text that ConvertOrder later passes to UTCToDate.
            settings.DateTimeZoneHandling = DateTimeZoneHandling.Local
            Dim obj As Object = JsonConvert.DeserializeObject(sJSON, settings)
            ' A top-level object is one order. Anything else is parsed again as an array whose
            ' elements must all be objects; otherwise the cast in the loop throws and the Catch
            ' below handles it.
            If TypeOf obj Is JObject Then
                ConvertOrder(obj, targetFolder, resultFiles)
            Else
                Dim orders As JArray = JsonConvert.DeserializeObject(sJSON, settings)
                For Each order As JObject In orders
                    ConvertOrder(order, targetFolder, resultFiles)
                Next
            End If
            Return resultFiles
        Catch ex As Exception
            ModuleLog.WriteLog("Mjam Fehler beim lesen der Datei " & ex.Message)
            ModuleLog.WriteLog("Mjam " & ex.StackTrace)
            If throwErros Then Throw ex
        End Try
        Return Nothing
    End Function

    'Konvertiert eine Order; eine geschriebene Datei kommt in resultFiles
    Public Sub ConvertOrder(order As JObject, targetFolder As String, resultFiles As List(Of String))
        Dim template As String = My.Resources.empty_lieferservice_template
        ' The id becomes part of the output path, so ".." or names with a backslash or other
        ' invalid filename characters are logged and skipped. Such orders touch neither
        ' resultFiles nor the duplicate list. A missing externalId throws and reaches Convert's
        ' Catch.
        Dim id As String = order.Item("externalId").ToString
        If Not IsPlainFileName(id) Then
            ModuleLog.WriteLog("Mjam ungültige externalId " & id)
            Exit Sub
        End If
        Dim filename As String = targetFolder & "\" & id & ".xml"
        ' The check compares full paths, so the same id under a different targetFolder counts as
        ' new.
        If geladeneDataien.Contains(filename) Then Exit Sub 'Doppelte Notification ignorieren

        ' CStr of a missing field yields Nothing, and String.Replace with Nothing removes the
        ' placeholder, so absent values leave empty text instead of failing.
        template = template.Replace("@restaurantid", CStr(order.Item("externalRestaurantId")))
        template = template.Replace("@newcustomer", "true")
        template = template.Replace("@source", CStr(order.Item("platformKey")))
        Dim payment As JToken = order("payment")
        Dim paymentType As String = (CStr(payment("paymentType")))
        Dim paymentMethod As String = CStr(payment("paymentMethod"))
        ' Example: paymentType "ONLINE" with no paymentMethod fills both @paymentreference and
        ' @paymentmethod with "ONLINE".
        If paymentMethod Is Nothing OrElse paymentMethod = "" Then
            paymentMethod = paymentType
        End If
        template = template.Replace("@paymentreference", paymentType)
        template = template.Replace("@paymentmethod", paymentMethod)

        template = template.Replace("@paysexact", "false")
        template = template.Replace("@alternativeamount", "0")

        ' Gives "True" only for the exact, case-sensitive paymentType "ONLINE", and "False" for
        ' any other or missing value.
        Dim electronicallyPaid As Boolean = CStr(payment("paymentType")) = "ONLINE"
        template = template.Replace("@electronicallypaid", electronicallyPaid.ToString)

        Dim customer As JToken = order("customer")
        ' Without a customer object, only a log line is written and the customer placeholders stay
        ' in the text unchanged; the address block below behaves the same way.
        If customer IsNot Nothing Then
            template = template.Replace("@customerbusinessname", CStr(order("customer")("company")))
            template = template.Replace("@customername", CStr(order("customer")("lastName")))
            template = template.Replace("@firstname", CStr(order("customer")("firstName")))
            template = template.Replace("@lastname", CStr(order("customer")("lastName")))

            template = template.Replace("@customertelephone", CStr(order("customer")("phone")))
        Else
            ModuleLog.WriteLog("Order ohne customer " & filename)
        End If
        Dim address As JToken = order("address")
        If address IsNot Nothing Then
            template = template.Replace("@street", CStr(order("address")("street")))
            template = template.Replace("@housenumber", CStr(order("address")("building")))
            template = template.Replace("@postcode", CStr(order("address")("zip")))
            template = template.Replace("@deliveryarea", CStr(order("address")("name")))
            template = template.Replace("@city", CStr(order("address")("city")))
            template = template.Replace("@entrance", CStr(order("address")("building")))
            template = template.Replace("@stock", CStr(order("address")("floor")))
            template = template.Replace("@door", CStr(order("address")("door")))
        Else
            ModuleLog.WriteLog("Order ohne address " & filename)
        End If
        Dim deliveryinfo As String = ""
        Try
            If order("address") IsNot Nothing Then deliveryinfo = CStr(order("address")("info"))
        Catch ex As Exception
        End Try

        ' orderComment and the address info are joined with no separator; either may be missing
        ' and then adds nothing.
        template = template.Replace("@customerremarks", CStr(order("orderComment")) & deliveryinfo)
        Dim sbProducts As New StringBuilder
        For Each item As JToken In order.Item("items")
            ' The category starts as the text of Systems.mjam for every item. Any item whose name
            ' contains "pizza" in any letter case moves to "Pizza": "Pizza Salami" gives "Pizza",
            ' while "Tiramisu" keeps the Systems.mjam text.
            Dim lastCategory As String = Systems.mjam.ToString
            Dim prodName As String = CStr((item.Item("name")))
            If prodName.ToLower.Contains("pizza") Then
                lastCategory = "Pizza" 'Alle Pizzen in eine Kategorie
            End If
            Dim sProduct As String = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
<sidedishesinfo>
@sidedishes
</sidedishesinfo>
</product>
"
            sProduct = sProduct.Replace("@product_productid", CStr(item.Item("article")))
            sProduct = sProduct.Replace("@product_number", CStr(item.Item("amount")))
            Dim product_name As String = CStr(item.Item("name"))
            Try
                Dim comment As String = CStr(item.Item("comment"))
                ' The comment is appended directly after the name. A missing comment has Len 0 and
                ' leaves the name as it is.
                If Len(comment) > 0 Then product_name &= comment
            Catch ex As Exception
            End Try
            sProduct = sProduct.Replace("@product_name", product_name)
            sProduct = sProduct.Replace("@product_price", CStr(item.Item("price")))
            sProduct = sProduct.Replace("@product_categoryname", lastCategory)

            Dim sbSide As New StringBuilder
            ' Each modifier becomes one sidedish with an empty id. An item without modifiers gets
            ' an empty sidedishesinfo block.
            If item.Item("modifiers") IsNot Nothing Then
                For Each modifier As JToken In item.Item("modifiers")
                    Dim sSide As String = "  <sidedish>
    <id></id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"
                    sSide = sSide.Replace("@sidedish_name", CStr(modifier("name")))
                    sSide = sSide.Replace("@sidedish_price", CStr(modifier("price")))

                    sbSide.AppendLine(sSide)
                Next
            End If
            sProduct = sProduct.Replace("@sidedishes", sbSide.ToString)
            sbProducts.AppendLine(sProduct)
        Next
        'Fees
        If order.Item("fees") IsNot Nothing Then
            For Each fee As JToken In order.Item("fees")
                Dim lastCategory As String = Systems.mjam.ToString
                Dim sProduct As String = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"
                ' The name is XML-escaped for productid because that element has no CDATA section;
                ' the same name goes unescaped into the CDATA name element.
                sProduct = sProduct.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(fee.Item("name"))))
                ' The Integer 1 is converted to the string "1" for Replace.
                sProduct = sProduct.Replace("@product_number", 1)
                sProduct = sProduct.Replace("@product_name", CStr(fee.Item("name")))
                sProduct = sProduct.Replace("@product_price", CStr(fee.Item("value")))
                sProduct = sProduct.Replace("@product_categoryname", lastCategory)
                sbProducts.AppendLine(sProduct)
            Next
        End If
        'Discounts
        If order.Item("discounts") IsNot Nothing Then
            For Each fee As JToken In order.Item("discounts")
                Dim lastCategory As String = Systems.mjam.ToString
                Dim sProduct As String = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"
                sProduct = sProduct.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(fee.Item("name"))))
                sProduct = sProduct.Replace("@product_number", 1)
                sProduct = sProduct.Replace("@product_name", CStr(fee.Item("name")))
                sProduct = sProduct.Replace("@product_price", CStr(fee.Item("value")))
                sProduct = sProduct.Replace("@product_categoryname", lastCategory)
                sbProducts.AppendLine(sProduct)
            Next
        End If
        template = template.Replace("@products", sbProducts.ToString)

        ' Subtotal and total both take payment.total, while delivery costs and total discount are
        ' fixed at 0.
        template = template.Replace("@subtotal", CStr(payment("total")))
        template = template.Replace("@deliverycosts", 0)
        ' @totalDiscount must be replaced before @total; otherwise the @total replacement would
        ' hit the start of @totalDiscount and leave "Discount" behind.
        template = template.Replace("@totalDiscount", 0)
        template = template.Replace("@total", CStr(payment("total")))
        ' A missing deliverAt or timestamp throws here and aborts the rest of the input file in
        ' Convert. The DateTime is then inserted as text in the current culture's default format.
        Dim deliveryTime As DateTime = UTCToDate(order.Item("deliverAt").ToString)

        template = template.Replace("@deliverytime", deliveryTime)
        Dim orderDate As DateTime = UTCToDate(order.Item("timestamp").ToString)


        template = template.Replace("@orderdate", orderDate.ToString)
        Dim transport As JToken = order.Item("transport")
        Dim delivery As Boolean = False
        ' delivery is True for any transport type other than RESTAURANT_DELIVERY. A transport
        ' object without a type throws and reaches Convert's Catch.
        Try
            If transport IsNot Nothing Then
                Dim transportType As String = transport("type").ToString
                delivery = transportType <> "RESTAURANT_DELIVERY"
            End If
        Catch ex As Exception
            Throw ex
        End Try

        ' Receives the negation of delivery. It is "True" for RESTAURANT_DELIVERY or no transport,
        ' and "False" otherwise. It is replaced after @deliverytime, @deliverycosts and
        ' @deliveryarea, because @delivery is a prefix of each of them.
        template = template.Replace("@delivery", Not delivery)

        Dim vergangen As Boolean = True
        Try
            vergangen = orderDate > Now.Date.AddDays(-1 * FilterTage)
        Catch ex As Exception
            Throw ex
        End Try

        ' Only recent orders whose file does not yet exist are written and reported in
        ' resultFiles; an existing file is never overwritten.
        If vergangen Then
            If Not File.Exists(filename) Then
                ModuleLog.WriteLog("Mjam Create File " & filename)
                File.WriteAllText(filename, template)
                resultFiles.Add(filename)
            Else
                ModuleLog.WriteLog("File exists " & filename)
            End If
        End If
        ' Recorded on every path that reaches this point, so an order skipped as too old or
        ' already on disk is also ignored on later calls to this instance.
        geladeneDataien.Add(filename)

    End Sub

    ''' <summary>
    ''' Text containing "/" goes to the fixed pattern of UTCToDateMjam; other text goes to
    ''' DateTime.Parse with the current culture. Text that neither accepts throws.
    ''' </summary>
    Public Shared Function UTCToDate(jToken As String) As DateTime
        Try
            If jToken.Contains("/") Then
                Return UTCToDateMjam(jToken)
            Else
                Return DateTime.Parse(jToken)
            End If
        Catch ex As Exception
            Throw ex

        End Try
    End Function
    Public Shared Function UTCToDateMjam(jToken As String) As DateTime
        Dim format As String
        format = "MM/dd/yyyy HH:mm:ss"
        ' Requires exactly month/day/year with 24-hour time, independent of machine culture. Other
        ' layouts throw FormatException, and no time-zone conversion is applied.
        Return DateTime.ParseExact(jToken, format, CultureInfo.InvariantCulture)


    End Function

    ''' <summary>
    ''' Konvertiert liquid timestamp in datum
    ''' </summary>
    ''' <param name="jToken"></param>
    ''' <returns></returns>
    Public Shared Function TimestampToDate(jToken As String) As DateTime
        ' The value counts milliseconds since 1970-01-01 UTC, and the result is shifted to local
        ' time. Example: "{1000}" gives one second after that instant.
        Dim BasisDatum As DateTime = DateTime.ParseExact("19700101", "yyyyMMdd",
           CultureInfo.InvariantCulture)
        BasisDatum = DateTime.SpecifyKind(BasisDatum, DateTimeKind.Utc)
        Return BasisDatum.AddMilliseconds(Clean(jToken)).ToLocalTime()
    End Function
    'Entfernt {}  aus "createdAt": "{1582630573107}",

    Shared Function Clean(s As String) As Double
        ' Only the braces are removed; any other non-numeric character makes Double.Parse throw.
        Return Double.Parse(s.Replace("{", "").Replace("}", ""))
    End Function

    ''' <summary>
    ''' The explicit backslash test applies even on platforms whose invalid filename characters do
    ''' not include it.
    ''' </summary>
    Private Shared Function IsPlainFileName(name As String) As Boolean
        If String.IsNullOrEmpty(name) Then Return False
        If name = "." OrElse name = ".." Then Return False
        If name.Contains("\") Then Return False
        Return name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
    End Function
End Class
