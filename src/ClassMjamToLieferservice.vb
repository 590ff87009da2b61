Imports System.Globalization
Imports IntraSell_DLL
Imports IntraSell_Net_Web_Data_DLL
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Turns a JSON array of orders into one XML order file per order by filling the placeholders of a
''' template that is reread from disk for each order. For every order, Convert derives the file name
''' from externalId and skips names outside targetFolder or already handled by this instance. It
''' then fills contact, address, payment and totals, and builds product blocks from items with their
''' modifiers, followed by one block per fee and per discount. Newly written file names are
''' returned, and the instance-level list of handled names spans calls. TimestampToDate turns epoch
''' milliseconds into local times.
''' </summary>
Public Class ClassMjamToLieferservice
    Implements IConverter

    ' Dateinamen, die im Verlauf abgearbeitet wurden. Damit wird ein Duplikat vermieden, wenn die Daten auch schon weg sind.
    Dim geladeneDataien As New List(Of String)
    ' Converts the JSON orders into XML order files.
    Public Function Convert(targetFolder As String, inputJSONFilename As String, throwErros As Boolean) As List(Of String) Implements IConverter.Convert

        Dim fileNames As New List(Of String)
        Try
            ModuleLog.WriteLog("Mjam convert JSON to files in " & targetFolder)

            Dim inputjson = IO.File.ReadAllText(inputJSONFilename)
            ' The top level must be an array of order objects; anything else fails the cast and
            ' goes to the Catch.
            Dim jsonContent As JArray = JsonConvert.DeserializeObject(inputjson)

            ' Iterate every JOrder
            For Each currentJToken As JObject In jsonContent

                ' The template is read from disk every time, because it can change without the system being turned off
                Dim karteivorlage As String = IO.File.ReadAllText("empty_lieferservice_template.xml")


                ' Example: externalId 4711 in C:\out gives C:\out\4711.xml. An id that resolves
                ' outside C:\out\ fails the test below, and only that order is skipped.
                Dim orderID As String = currentJToken("externalId")
                Dim filename As String = targetFolder & "\" & orderID & ".xml"
                ' An externalId that would put the file outside targetFolder is skipped.
                If Not IO.Path.GetFullPath(filename).StartsWith(IO.Path.GetFullPath(targetFolder & "\"), StringComparison.OrdinalIgnoreCase) Then
                    ModuleLog.WriteLog("Mjam ungültige externalId " & orderID)
                    Continue For
                End If

                If geladeneDataien.Contains(filename) Then
                    Continue For
                End If

                karteivorlage = karteivorlage.Replace("@restaurantid", currentJToken("externalRestaurantId"))

                karteivorlage = karteivorlage.Replace("@newcustomer", "true")
                karteivorlage = karteivorlage.Replace("@source", currentJToken("deliveryPlatform")("name"))

                karteivorlage = karteivorlage.Replace("@paymentreference", currentJToken("paymentType"))
                karteivorlage = karteivorlage.Replace("@paymentmethod", currentJToken("paymentMethod"))
                karteivorlage = karteivorlage.Replace("@paysexact", "false")
                karteivorlage = karteivorlage.Replace("@alternativeamount", "0")
                ' True only when paymentType is ONLINE. The same field also fills
                ' @paymentreference.
                karteivorlage = karteivorlage.Replace("@electronicallypaid", currentJToken("paymentType") = "ONLINE")


                karteivorlage = karteivorlage.Replace("@customerbusinessname", currentJToken("contact")("company"))
                ' Both @customername and @lastname take contact.lastName, and building fills both
                ' the house number and the entrance.
                karteivorlage = karteivorlage.Replace("@customername", currentJToken("contact")("lastName"))
                karteivorlage = karteivorlage.Replace("@firstname", currentJToken("contact")("firstName"))
                karteivorlage = karteivorlage.Replace("@lastname", currentJToken("contact")("lastName"))
                karteivorlage = karteivorlage.Replace("@customertelephone", currentJToken("contact")("phone"))
                karteivorlage = karteivorlage.Replace("@street", currentJToken("address")("street"))
                karteivorlage = karteivorlage.Replace("@housenumber", currentJToken("address")("building"))
                karteivorlage = karteivorlage.Replace("@postcode", currentJToken("address")("zip"))
                karteivorlage = karteivorlage.Replace("@deliveryarea", currentJToken("address")("name"))
                karteivorlage = karteivorlage.Replace("@city", currentJToken("address")("city"))
                karteivorlage = karteivorlage.Replace("@entrance", currentJToken("address")("building"))
                karteivorlage = karteivorlage.Replace("@stock", currentJToken("address")("floor"))
                karteivorlage = karteivorlage.Replace("@door", currentJToken("address")("door"))

                ' A failure reading address.info is swallowed so comment2 stays empty. The order
                ' comment and the info are joined with no separator.
                Dim comment2 = ""
                Try
                    comment2 = currentJToken("address")("info")
                Catch ex As Exception

                End Try
                karteivorlage = karteivorlage.Replace("@customerremarks", currentJToken("orderComment") & comment2)


                ' Produkte bauen
                Dim products_string As String = ""
                For Each orderitem In currentJToken("items")

                    ' The category starts as the enum name of Systems.mjam and becomes "Pizza"
                    ' when shortName contains "pizza" in any case, so "PIZZA Diavola" gives
                    ' "Pizza". A missing shortName throws at ToLower and, since the Catch is
                    ' outside the loop, ends the whole run.
                    Dim product_categoryname As String = Systems.mjam.ToString
                    Dim shortname As String = orderitem("shortName")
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


                    product_string = product_string.Replace("@product_productid", orderitem("article"))
                    product_string = product_string.Replace("@product_number", orderitem("amount"))
                    product_string = product_string.Replace("@product_name", orderitem("shortName"))
                    product_string = product_string.Replace("@product_price", orderitem("price"))

                    product_string = product_string.Replace("@product_categoryname", product_categoryname)


                    Dim sidedishes = ""
                    If orderitem("modifiers") IsNot Nothing Then
                        For Each sidedish In orderitem("modifiers")
                            ' Modifiers carry no id here, so the id element stays empty.
                            Dim sidedish_info = "  <sidedish>
    <id></id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"


                            sidedish_info = sidedish_info.Replace("@sidedish_name", sidedish("name"))
                            sidedish_info = sidedish_info.Replace("@sidedish_price", sidedish("price"))
                            sidedishes &= sidedish_info
                        Next
                    End If

                    product_string = product_string.Replace("@sidedishes", sidedishes)

                    products_string &= product_string

                Next

                ' Fees are appended after the items as extra products with quantity 1 and the
                ' platform category. The fee name doubles as the product id, and it is XML-escaped
                ' there because productid is not wrapped in CDATA, while the name element is.
                Dim ifHasFees = currentJToken("fees")
                If ifHasFees IsNot Nothing Then
                    For Each orderitem2 In currentJToken("fees")

                        Dim product_string As String = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"

                        product_string = product_string.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(orderitem2("name"))))
                        product_string = product_string.Replace("@product_number", 1)
                        product_string = product_string.Replace("@product_name", orderitem2("name"))
                        product_string = product_string.Replace("@product_price", orderitem2("value"))

                        product_string = product_string.Replace("@product_categoryname", Systems.mjam.ToString)

                        products_string &= product_string
                    Next
                End If
                ' Discounts follow the same pattern, with their value as the price; the value's
                ' sign is kept exactly as it comes in.
                Dim ifhasDiscount = currentJToken("discounts")
                If ifhasDiscount IsNot Nothing Then
                    For Each disc In currentJToken("discounts")

                        Dim product_string As String = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"


                        product_string = product_string.Replace("@product_productid", System.Security.SecurityElement.Escape(CStr(disc("name"))))
                        product_string = product_string.Replace("@product_number", 1)
                        product_string = product_string.Replace("@product_name", disc("name"))
                        product_string = product_string.Replace("@product_price", disc("value"))

                        product_string = product_string.Replace("@product_categoryname", Systems.mjam.ToString)

                        products_string &= product_string
                    Next
                End If

                karteivorlage = karteivorlage.Replace("@products", products_string)

                ' Subtotal and total both take the order's total, and delivery costs and discount
                ' are fixed at 0. @totalDiscount is replaced before @total so that the shorter
                ' placeholder does not consume the start of the longer one.
                karteivorlage = karteivorlage.Replace("@subtotal", currentJToken("total"))
                karteivorlage = karteivorlage.Replace("@deliverycosts", 0)
                karteivorlage = karteivorlage.Replace("@totalDiscount", 0)
                karteivorlage = karteivorlage.Replace("@total", currentJToken("total"))
                ' deliverAt and timestamp are both read as epoch milliseconds, and the resulting
                ' DateTime is inserted as culture-formatted text.
                Dim deliveryTime = TimestampToDate(currentJToken("deliverAt"))
                karteivorlage = karteivorlage.Replace("@deliverytime", deliveryTime)
                karteivorlage = karteivorlage.Replace("@orderdate", TimestampToDate(currentJToken("timestamp")))

                ' hasPickupTime is read as a Boolean, and @delivery receives its negation as text,
                ' so a pickup order gets False. @delivery is replaced after @deliveryarea,
                ' @deliverycosts and @deliverytime, so those keep their values.
                Dim hasDeliveryMan As Boolean = currentJToken("hasPickupTime")
                karteivorlage = karteivorlage.Replace("@delivery", Not hasDeliveryMan)


                ' Schreiben der Datei
                If Not IO.File.Exists(filename) Then
                    ' An existing file is left untouched and not returned, but its name is still
                    ' recorded below. Nothing here creates targetFolder, so a missing folder makes
                    ' the write throw into the Catch.
                    ModuleLog.WriteLog("Mjam Create File " & filename)
                    IO.File.WriteAllText(filename, karteivorlage)
                    fileNames.Add(filename)

                Else
                    ModuleLog.WriteLog("File exists " & filename)
                End If
                geladeneDataien.Add(filename)

            Next currentJToken

        Catch ex As Exception
            ' Because the Catch sits outside the loop, one failing order stops all later ones.
            ' Files written before it stay in the returned list unless throwErros rethrows.
            ModuleLog.WriteLog("Mjam Fehler beim lesen der Datei " & ex.Message)
            ModuleLog.WriteLog("Mjam " & ex.StackTrace)
            If throwErros Then Throw ex
        End Try
        Return fileNames
    End Function


    ''' <summary>
    ''' Strips braces, reads the rest as milliseconds after 1970-01-01 UTC and returns local time,
    ''' so 3600000 gives 1970-01-01 01:00 UTC before the shift. Text that is not a number throws.
    ''' </summary>
    Public Shared Function TimestampToDate(jToken As String) As DateTime
        Dim origin = DateTime.ParseExact("19700101", "yyyyMMdd", CultureInfo.InvariantCulture)
        Return DateTime.SpecifyKind(origin, DateTimeKind.Utc).AddMilliseconds(CType(Clean(jToken), Double)).ToLocalTime()
    End Function


    ''' <summary>
    ''' Removes every { and } so the token text can be cast to Double.
    ''' </summary>
    Public Shared Function Clean(s As String)
        s = s.Replace("{", "")
        s = s.Replace("}", "")
        Return s
    End Function

End Class
