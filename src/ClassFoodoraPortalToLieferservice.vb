Imports System.Globalization
Imports IntraSell_DLL
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Turns one JSON order file, wrapped as data.orders.order, into one XML order file by filling the
''' placeholders of a template read from disk. Convert takes the billing node and the inner order
''' node. It derives the file name from orderId, replaces the payment, address and total
''' placeholders, and builds one product block per item with its options as side dishes before
''' writing into targetFolder. The instance keeps a list of file names already handled, so repeated
''' calls on the same object skip an order once it has been seen. The shared timestamp helpers turn
''' tokens into DateTime values.
''' </summary>
Public Class ClassFoodoraPortalToLieferservice
    Implements IConverter

    ' Dateinamen, die im Verlauf abgearbeitet wurden. Damit wird ein Duplikat vermieden, wenn die Daten auch schon weg sind.
    Dim geladeneDataien As New List(Of String)
    ' Converts the JSON order into an XML order file.
    Public Function Convert(targetFolder As String, inputJSONFilename As String, throwErros As Boolean) As List(Of String) Implements IConverter.Convert

        Dim fileNames As New List(Of String)
        Try
            ModuleLog.WriteLog("Mjam convert JSON to files in " & targetFolder)

            Dim inputjson = IO.File.ReadAllText(inputJSONFilename)
            Dim jsonContent As JObject = JsonConvert.DeserializeObject(inputjson)

            ' The template is read from disk every time, because it can change without the system being turned off
            Dim karteivorlage As String = IO.File.ReadAllText("empty_lieferservice_template.xml")


            ' billing is taken before jsonContent is rebound to the inner order node, because
            ' afterwards the outer path is no longer reachable through this variable. A missing
            ' level on either path throws and lands in the Catch.
            Dim billing = jsonContent("data")("orders")("order")("billing")
            jsonContent = jsonContent("data")("orders")("order")("order")

            Dim orderID As String = jsonContent("orderId")
            ' Example: targetFolder C:\out and orderId 123 give C:\out\123.xml, while an orderId
            ' such as ..\x resolves to C:\x and fails the prefix test below.
            Dim filename As String = targetFolder & "\" & orderID & ".xml"
            ' An orderId that would put the file outside targetFolder is skipped.
            If Not IO.Path.GetFullPath(filename).StartsWith(IO.Path.GetFullPath(targetFolder & "\"), StringComparison.OrdinalIgnoreCase) Then
                ModuleLog.WriteLog("Mjam ungültige orderId " & orderID)
                Return fileNames
            End If

            ' Checked before any template work. A name is only added after the write step, so an
            ' order that failed earlier is tried again on the next call.
            If geladeneDataien.Contains(filename) Then
                Return fileNames
            End If


            karteivorlage = karteivorlage.Replace("@restaurantid", jsonContent("vendorId"))

            karteivorlage = karteivorlage.Replace("@newcustomer", "true")
            karteivorlage = karteivorlage.Replace("@source", jsonContent("globalEntityId"))

            karteivorlage = karteivorlage.Replace("@paymentreference", jsonContent("billableStatus"))
            karteivorlage = karteivorlage.Replace("@paymentmethod", jsonContent("paymentMethod"))
            karteivorlage = karteivorlage.Replace("@paysexact", "false")
            karteivorlage = karteivorlage.Replace("@alternativeamount", "0")
            ' The comparison result is inserted as its text, which is True only when billingStatus
            ' is PAID.
            karteivorlage = karteivorlage.Replace("@electronicallypaid", billing("billingStatus") = "PAID")

            Dim delAddress = jsonContent("delivery")("location")
            ' The name and phone placeholders get fixed dashes, while the business name, house
            ' number, entrance, floor and door stay empty. The whole address text goes into
            ' street.
            karteivorlage = karteivorlage.Replace("@customerbusinessname", "")
            karteivorlage = karteivorlage.Replace("@customername", "-")
            karteivorlage = karteivorlage.Replace("@firstname", "-")
            karteivorlage = karteivorlage.Replace("@lastname", "-")
            karteivorlage = karteivorlage.Replace("@customertelephone", "-")
            karteivorlage = karteivorlage.Replace("@street", delAddress("AddressText"))
            karteivorlage = karteivorlage.Replace("@housenumber", "")
            karteivorlage = karteivorlage.Replace("@postcode", delAddress("postCode"))
            karteivorlage = karteivorlage.Replace("@deliveryarea", delAddress("district"))
            karteivorlage = karteivorlage.Replace("@city", delAddress("city"))
            karteivorlage = karteivorlage.Replace("@entrance", "")
            karteivorlage = karteivorlage.Replace("@stock", "")
            karteivorlage = karteivorlage.Replace("@door", "")


            karteivorlage = karteivorlage.Replace("@customerremarks", "")

            ' Produkte bauen
            Dim products_string As String = ""

            For Each orderitem In jsonContent("items")
                ' Category rule: start with the enum name of Systems.mjam, take parentName when it
                ' differs from the item's name, and let any name containing "pizza" in any case
                ' win. For example, name "Pizza Funghi" with parentName "Specials" ends as
                ' "Pizza".
                Dim product_categoryname As String = Systems.mjam.ToString
                Dim shortname As String = orderitem("name")
                If shortname <> orderitem("parentName") Then
                    product_categoryname = orderitem("parentName")
                End If

                If shortname.ToLower.Contains("pizza") Then
                    product_categoryname = "Pizza"
                End If


                Dim product_string As String = "<product>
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


                product_string = product_string.Replace("@product_productid", orderitem("id"))
                product_string = product_string.Replace("@product_number", orderitem("quantity"))
                ' The product name comes from shortName, while the category test above uses name.
                product_string = product_string.Replace("@product_name", orderitem("shortName"))
                product_string = product_string.Replace("@product_price", orderitem("unitPrice"))

                product_string = product_string.Replace("@product_categoryname", product_categoryname)


                Dim sidedishes = ""
                ' Items without an options array get an empty side-dish block.
                If orderitem("options") IsNot Nothing Then
                    For Each sidedish In orderitem("options")
                        Dim sidedish_info = "  <sidedish>
    <id>@sidedish_id</id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"


                        sidedish_info = sidedish_info.Replace("@sidedish_id", sidedish("id"))
                        sidedish_info = sidedish_info.Replace("@sidedish_name", sidedish("name"))
                        sidedish_info = sidedish_info.Replace("@sidedish_price", sidedish("unitPrice"))
                        sidedishes &= sidedish_info
                    Next
                End If

                product_string = product_string.Replace("@sidedishes", sidedishes)

                products_string &= product_string

            Next

            ' All product blocks, each with its side dishes, go into the single @products
            ' placeholder.
            karteivorlage = karteivorlage.Replace("@products", products_string)


            ' Subtotal and total both take orderValue, and delivery costs and discount are fixed
            ' at 0.
            karteivorlage = karteivorlage.Replace("@subtotal", jsonContent("orderValue"))
            karteivorlage = karteivorlage.Replace("@deliverycosts", 0)
            ' @totalDiscount must be replaced before @total. Otherwise the @total replacement
            ' would also hit the start of @totalDiscount and leave "Discount" behind the inserted
            ' value.
            karteivorlage = karteivorlage.Replace("@totalDiscount", 0)
            karteivorlage = karteivorlage.Replace("@total", jsonContent("orderValue"))
            ' Both the delivery time and the order date come from placedTimestamp.
            karteivorlage = karteivorlage.Replace("@deliverytime", TimestampToDate(jsonContent("placedTimestamp")))
            karteivorlage = karteivorlage.Replace("@orderdate", TimestampToDate(jsonContent("placedTimestamp")))

            ' True when provider is vendor_delivery, and @delivery then gets the negated value as
            ' text. It is replaced last so that @deliveryarea, @deliverycosts and @deliverytime
            ' are already gone and keep their own values.
            Dim hasDeliveryMan As Boolean = (jsonContent("delivery")("provider") = "vendor_delivery")

            karteivorlage = karteivorlage.Replace("@delivery", Not hasDeliveryMan)


            ' Schreiben der Datei
            If Not IO.File.Exists(filename) Then

                ' targetFolder is created on first use.
                If Not IO.Directory.Exists(targetFolder) Then
                    IO.Directory.CreateDirectory(targetFolder)
                End If

                ModuleLog.WriteLog("Mjam Create File " & filename)
                IO.File.WriteAllText(filename, karteivorlage)
                fileNames.Add(filename)
            Else
                ModuleLog.WriteLog("File exists " & filename)
            End If
            geladeneDataien.Add(filename)


        Catch ex As Exception
            ' Any failure, such as a missing JSON key or an I/O error, is logged with message and
            ' stack trace and rethrown only when throwErros is set. Otherwise the returned list is
            ' empty, since a name is added only after a successful write.
            ModuleLog.WriteLog("Mjam Fehler beim lesen der Datei " & ex.Message)
            ModuleLog.WriteLog("Mjam " & ex.StackTrace)
            If throwErros Then Throw ex
        End Try
        Return fileNames
    End Function


    ''' <summary>
    ''' Casts the token to DateTime and converts it to local time. In Convert the result is inserted
    ''' as text, so its format follows the current culture.
    ''' </summary>
    Public Shared Function TimestampToDate(jToken As Object) As DateTime
        Return CType(jToken, DateTime).ToLocalTime()
    End Function

    ''' <summary>
    ''' Strips braces and reads the rest as milliseconds after 1970-01-01 UTC. For example,
    ''' "{90000}" becomes 1970-01-01 00:01:30 UTC, which is then shifted to local time.
    ''' </summary>
    Public Shared Function TimestampToDate1(jToken As String) As DateTime
        Dim origin = DateTime.ParseExact("19700101", "yyyyMMdd", CultureInfo.InvariantCulture)
        Return DateTime.SpecifyKind(origin, DateTimeKind.Utc).AddMilliseconds(CType(Clean(jToken), Double)).ToLocalTime()
    End Function

    ''' <summary>
    ''' Converts the text to DateTime without any time-zone shift.
    ''' </summary>
    Public Shared Function TimestampToDate2(jToken As String) As DateTime
        Return CType(jToken, DateTime)
    End Function

    ''' <summary>
    ''' Removes every { and } so the remaining text can be cast to a number.
    ''' </summary>
    Public Shared Function Clean(s As String)
        s = s.Replace("{", "")
        s = s.Replace("}", "")
        Return s
    End Function

End Class
