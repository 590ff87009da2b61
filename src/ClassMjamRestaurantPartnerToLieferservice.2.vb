Imports System.IO
Imports System.Text
Imports IntraSell_DLL
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class ClassMjamRestaurantPartnerToLieferservice
    Implements IConverter


    ''' <summary>
    ''' Strips every zero byte from the file and writes the remainder back in place, so a later
    ''' UTF-8 read never sees NUL characters; the logged position counts from 1, so the first byte
    ''' of the file is reported as pos 1.
    ''' </summary>
    Public Sub Clean0Chars(filename As String)
        Dim tx = System.IO.File.ReadAllText(filename, System.Text.Encoding.UTF8)
        Dim b As Byte() = System.IO.File.ReadAllBytes(filename)
        Dim cleanB As List(Of Byte) = New List(Of Byte)
        Dim p = 0
        For Each a In b
            p = p + 1
            If a = 0 Then
                Debug.Print("Found 0 at pos {0}", p)
            Else
                cleanB.Add(a)
            End If
        Next

        System.IO.File.WriteAllBytes(filename, cleanB.ToArray)
    End Sub

    ''' <summary>
    ''' Accepts either a single order object or an array of orders and writes one XML file per new
    ''' order, returning the paths of the files created on this call. On any exception the error and
    ''' stack trace are logged; with throwErros False the function then falls through and the caller
    ''' receives Nothing rather than a list.
    ''' </summary>
    Public Function Convert(targetfolder As String, inputJSONFilename As String, throwErros As Boolean) As List(Of String) Implements IConverter.Convert
        Try
            WriteLog("Mjam convert JSON to files in " & targetfolder)

            Dim files As New List(Of String)
            ' Creating the folder first lets ConvertOrder write into it without checking.
            Directory.CreateDirectory(targetfolder)

            '' lösche 0 charakter, wenn vorhanden
            Clean0Chars(inputJSONFilename)
            Dim serializer = New JsonSerializer
            Dim orders As String = File.ReadAllText(inputJSONFilename, System.Text.Encoding.UTF8)
            '' deserialze
            Dim settings = New JsonSerializerSettings With {.DateFormatHandling = DateFormatHandling.IsoDateFormat, .DateTimeZoneHandling = DateTimeZoneHandling.Local}
            Dim [object] = JsonConvert.DeserializeObject(orders, settings)
            If TypeOf [object] Is JObject Then
                ConvertOrder([object], targetfolder, files)
            Else
                ' A root that is neither an object nor an array fails this conversion and ends up
                ' in the Catch.
                Dim jArray As JArray = JsonConvert.DeserializeObject(orders, settings)
                Dim order As JObject

                For Each order In jArray
                    ConvertOrder(order, targetfolder, files)
                Next

            End If

            Return files


        Catch ex As Exception
            WriteLog("Mjam Fehler beim lesen der Datei " & ex.Message)
            WriteLog("Mjam " & ex.StackTrace)
            If (throwErros) Then Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Full paths of the files this instance has already handled; an order whose path is listed is
    ''' skipped entirely, even when its earlier run wrote nothing because of the date filter or an
    ''' existing file.
    ''' </summary>
    Dim geladeneDataien As New List(Of String)
    ''' <summary>
    ''' Number of days back the date filter reaches; with the default 0 only orders placed after
    ''' midnight today are written.
    ''' </summary>
    Property FilterTage As Integer = 0

    ''' <summary>
    ''' Fills the lieferservice template by replacing @-placeholders with order fields, adds one
    ''' product block per item, fee and discount, then writes the file only when it passes the date
    ''' filter and does not exist yet. Placeholders without a matching field stay in the text.
    ''' </summary>
    Public Sub ConvertOrder(order As JObject, targetfolder As String, files As List(Of String))
        Dim content = My.Resources.empty_lieferservice_template
        Dim externalid As String = order.Item("externalId")
        Dim filename = targetfolder & "\" & externalid & ".xml"
        ' Both paths are normalised before comparing, so an externalId containing folder steps
        ' cannot place the file outside the target folder; for example, target C:\out with
        ' externalId ..\x resolves to C:\x.xml and is skipped.
        If Not Path.GetFullPath(filename).StartsWith(Path.GetFullPath(targetfolder & "\"), StringComparison.OrdinalIgnoreCase) Then
            WriteLog("Mjam ungültige externalId " & externalid)
            Exit Sub
        End If
        If Not geladeneDataien.Contains(filename) Then
            Dim jorder = order


            content = content.Replace("@restaurantid", order("externalRestaurantId"))
            content = content.Replace("@newcustomer", "true")
            content = content.Replace("@source", order("platformKey"))


            Dim payment = order("payment")

            '' APPLE PAY
            '' PRZELEWY24
            '' CASH
            '' CREDIT_CARD

            Dim paymentreference As String = payment("paymentType")
            Dim paymentmethod As String = payment("paymentMethod")
            ' Falls back to the paymentType value when paymentMethod is absent or empty.
            If paymentmethod Is Nothing Or paymentmethod = "" Then paymentmethod = paymentreference
            content = content.Replace("@paymentreference", paymentreference)
            content = content.Replace("@paymentmethod", paymentmethod)
            content = content.Replace("@paysexact", "false")


            content = content.Replace("@alternativeamount", 0)
            ' The comparison yields a Boolean, which is inserted as the text True or False.
            content = content.Replace("@electronicallypaid", payment("paymentType") = "ONLINE") ''type

            '        <customer>
            Dim a_customer = order("customer")
            If a_customer IsNot Nothing Then
                content = content.Replace("@customerbusinessname", order("customer")("company"))
                content = content.Replace("@customername", order("customer")("lastName"))
                content = content.Replace("@firstname", order("customer")("firstName"))
                content = content.Replace("@lastname", order("customer")("lastName"))
                content = content.Replace("@customertelephone", order("customer")("phone"))
            Else
                WriteLog("Order ohne customer " & filename)
            End If

            '' <address type="delivery">
            Dim a_address = order("address")
            If a_address IsNot Nothing Then
                content = content.Replace("@street", order("address")("street"))
                content = content.Replace("@housenumber", order("address")("building"))
                content = content.Replace("@postcode", order("address")("zip"))
                content = content.Replace("@deliveryarea", order("address")("name"))

                content = content.Replace("@city", order("address")("city"))
                content = content.Replace("@entrance", order("address")("building")) '' dieses feld ist von mjam  nicht bestimmt
                content = content.Replace("@stock", order("address")("floor"))
                content = content.Replace("@door", order("address")("door"))
            Else
                WriteLog("Order ohne address " & filename)
            End If


            '      <customerremarks></customerremarks>
            Dim customerremarks2 = ""
            ' Failures while reading the address info are swallowed, leaving the extra remark
            ' empty.
            Try
                If order("address") IsNot Nothing Then
                    customerremarks2 = order("address")("info")
                End If
            Catch ex As Exception

            End Try

            ' The order comment and the address info are joined with no separator.
            content = content.Replace("@customerremarks", order("orderComment") & customerremarks2)

            '    <products>
            Dim products = ""
            For Each item In order("items")
                Dim categoryname = Systems.mjam.ToString
                Dim name As String = item("name")
                ' The match ignores case, so any item whose name contains pizza is filed under
                ' Pizza; all others keep the Systems.mjam text as category.
                If name.ToLower.Contains("pizza") Then
                    categoryname = "Pizza"
                End If

                ' Name and category go into CDATA sections, so item text is inserted without
                ' escaping; the sidedishes placeholder is filled further down.
                Dim product As String = "<product>" & vbNewLine & "<productid>@product_productid</productid>" & vbNewLine & "<number>@product_number</number>" & vbNewLine & "<name><![CDATA[@product_name]]></name>" & vbNewLine & "<price>@product_price</price>" & vbNewLine & "<categoryname><![CDATA[@product_categoryname]]></categoryname>" & vbNewLine & "<sidedishesinfo>" & vbNewLine & "@sidedishes" & vbNewLine & "</sidedishesinfo>" & vbNewLine & "</product>" & vbNewLine
                product = product.Replace("@product_productid", item("article")) '' identifier

                product = product.Replace("@product_number", item("amount"))

                Dim subname As String = item("name")
                Try
                    Dim comment As String = item("comment")
                    If Len(comment) > 0 Then
                        ' An item comment is appended directly to the product name with no
                        ' separator.
                        subname += comment
                    End If
                Catch ex As Exception

                End Try

                product = product.Replace("@product_name", subname)
                product = product.Replace("@product_price", item("price"))
                product = product.Replace("@product_categoryname", categoryname)

                '' HIER MODIFIERS EINFÜGEN IN SIDEDISHES
                Dim sidedishes = ""
                If item("modifiers") IsNot Nothing Then
                    '' modifier können zugeordnet sein zu artikel
                    For Each modifier In item("modifiers")
                        ' Each modifier becomes one sidedish with an empty id; the blocks are
                        ' joined without line breaks between them.
                        Dim sidedishobj = "  <sidedish>" & vbNewLine & "    <id></id>" & vbNewLine &
"    <name><![CDATA[@sidedish_name]]></name>" & vbNewLine &
"    <price>@sidedish_price</price>" & vbNewLine & "  </sidedish>"
                        sidedishobj = sidedishobj.Replace("@sidedish_name", modifier("name"))
                        sidedishobj = sidedishobj.Replace("@sidedish_price", modifier("price"))
                        sidedishes += sidedishobj
                    Next
                End If
                product = product.Replace("@sidedishes", sidedishes)

                products += product
            Next

            '' gebühren bei kartenzahlung
            If order("fees") IsNot Nothing Then
                For Each item In order("fees")
                    ' Fees are written as products with quantity 1, their value as the price and
                    ' no sidedishesinfo element.
                    Dim product As String = "<product>" & vbNewLine & "<productid>@product_productid</productid>" & vbNewLine & "<number>@product_number</number>" & vbNewLine & "<name><![CDATA[@product_name]]></name>" & vbNewLine & "<price>@product_price</price>" & vbNewLine & "<categoryname><![CDATA[@product_categoryname]]></categoryname>" & vbNewLine & "</product>" & vbNewLine

                    ' The name is escaped here because productid is not inside CDATA, while the
                    ' name element below is.
                    product = product.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(item("name")))) '' identifier
                    product = product.Replace("@product_number", 1)
                    product = product.Replace("@product_name", item("name"))
                    product = product.Replace("@product_price", item("value"))
                    product = product.Replace("@product_categoryname", Systems.mjam.ToString)

                    products += product
                Next
            End If

            '' rabatte
            If order("discounts") IsNot Nothing Then
                ' Discounts use the same product shape as fees, with quantity 1 and the discount
                ' value as price.
                For Each item In order("discounts")
                    Dim product As String = "<product>" & vbNewLine & "<productid>@product_productid</productid>" & vbNewLine & "<number>@product_number</number>" & vbNewLine & "<name><![CDATA[@product_name]]></name>" & vbNewLine & "<price>@product_price</price>" & vbNewLine & "<categoryname><![CDATA[@product_categoryname]]></categoryname>" & vbNewLine & "</product>" & vbNewLine

                    product = product.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(item("name")))) '' identifier
                    product = product.Replace("@product_number", 1)
                    product = product.Replace("@product_name", item("name"))
                    product = product.Replace("@product_price", item("value"))
                    product = product.Replace("@product_categoryname", Systems.mjam.ToString)

                    products += product
                Next
            End If


            '      </product>
            Dim taxes = order("taxes")

            ''      </products>
            content = content.Replace("@products", products)

            '      '' BETRÄGE
            content = content.Replace("@subtotal", payment("total"))
            content = content.Replace("@deliverycosts", 0)
            ' Must run before the @total replacement, because @total is a prefix of @totalDiscount
            ' and would otherwise corrupt it.
            content = content.Replace("@totalDiscount", 0)
            content = content.Replace("@total", payment("total"))


            '' zeit
            Dim deliverytime = UTCToDate(order("deliverAt"))
            content = content.Replace("@deliverytime", deliverytime)
            Dim orderdate = UTCToDate(order("timestamp"))
            content = content.Replace("@orderdate", orderdate)

            Dim transport = order("transport")

            Dim delivery = False
            Try
                If transport IsNot Nothing Then
                    ' delivery becomes True for every transport type except RESTAURANT_DELIVERY;
                    ' an order without transport keeps False.
                    delivery = transport("type") <> "RESTAURANT_DELIVERY"
                End If
            Catch ex As Exception
                Throw ex
            End Try

            ' RESTAURANT_DELIVERY
            '      <delivery>true</delivery>
            content = content.Replace("@delivery", Not delivery)

            '' HERE Filter for date
            Dim AddMe = True
            Try
                ' With FilterTage 2 the order must be later than midnight two days before today.
                AddMe = (orderdate > Date.Today.AddDays(-1 * FilterTage))
            Catch ex As Exception
                Throw ex
            End Try
            If AddMe Then
                ' An existing file is left untouched and its path is not added to the returned
                ' list.
                If Not File.Exists(filename) Then
                    WriteLog("Mjam Create File " & filename)
                    File.WriteAllText(filename, content)
                    files.Add(filename)
                Else
                    WriteLog("File exists " & filename)
                End If

            End If
            geladeneDataien.Add(filename)
        End If
    End Sub

    ''' <summary>
    ''' Text containing a slash is read as month/day/year with a 24-hour time in invariant culture;
    ''' anything else goes to Date.Parse under the current culture.
    ''' </summary>
    Public Shared Function UTCToDate(jToken As String) As DateTime
        Try
            If jToken.Contains("/") Then
                ' "12/31/2020 23:00:00"
                Return UTCToDateMjam(jToken)
            End If
            Return Date.Parse(jToken)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Shared Function UTCToDateMjam(jToken As String) As DateTime
        Return DateTime.ParseExact(jToken, "MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Treats the text as milliseconds since the Unix epoch in UTC and returns local time; for
    ''' example {60000} becomes one minute past midnight UTC on the epoch day, shown in the local
    ''' zone.
    ''' </summary>
    Public Shared Function TimestampToDate(jToken As String) As DateTime
        Dim dt = DateTime.ParseExact("19700101", "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture)
        Return System.DateTime.SpecifyKind(dt, DateTimeKind.Utc).AddMilliseconds(Clean(jToken)).ToLocalTime

    End Function
    Public Shared Function Clean(s As String)
        ' Only curly braces are removed; any other characters are left for the caller's numeric
        ' conversion.
        Return s.Replace("{", "").Replace("}", "")
    End Function

End Class
