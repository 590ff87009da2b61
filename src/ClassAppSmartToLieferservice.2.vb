' Turns an AppSmart order export into one delivery-service XML file per order. Convert loads the
' input XML and, for each order element, fills a fresh copy of empty_lieferservice_template.xml by
' plain text replacement of @-placeholders. It builds product and side-dish blocks from inline
' templates and gathers address, customer and item notes into one remarks text. The shared helpers
' parse amounts and dates and keep each output path inside the target folder. The instance list
' geladeneDataien remembers each path already handled, so repeated Convert calls on the same
' instance skip orders seen before.
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports System.Globalization
Imports IntraSell_DLL

Public Class ClassAppSmartToLieferservice
    Implements IConverter

#Region "IConverter"

    Public Sub New()
        geladeneDataien = New List(Of String)
    End Sub
    ''' <summary>
    ''' Full output paths of orders this instance has already built, whether written now or found on
    ''' disk. The list only grows, and Convert checks it before building an order.
    ''' </summary>
    Public geladeneDataien As List(Of String)
    ''' <summary>
    ''' Only newly written files are returned. Any exception is logged and thrown again when
    ''' throwErros is set, else the function returns Nothing; later orders in the same input are
    ''' dropped.
    ''' </summary>
    Function Convert(targetFolder As String, inputXMLFilename As String, throwErros As Boolean) As List(Of String) Implements IConverter.Convert
        Try
            ModuleLog.WriteLog("AppSmart convert XML to files in " + targetFolder + " from file " + inputXMLFilename)

            ' Created before any order is read, so the existence check and WriteAllText below have
            ' a folder to work in. An existing folder is left as it is.
            IO.Directory.CreateDirectory(targetFolder)
            Dim xmlDoc = New XmlDocument()
            xmlDoc.Load(inputXMLFilename)
            ' GetElementsByTagName finds order elements at any depth, not only direct children of
            ' the root.
            Dim orderList = xmlDoc.GetElementsByTagName("order")
            Dim createdFiles = New List(Of String)


            For Each order As XmlElement In orderList
                ' The template is read again for each order, from the current working directory,
                ' because newContent is consumed by the replacements below.
                Dim newContent = IO.File.ReadAllText("empty_lieferservice_template.xml")
                Dim orderRefID As String = order("id").InnerText
                ' The order id becomes the file name, e.g. id 4711 with target C:\out gives
                ' C:\out\4711.xml. This same string is the key checked in geladeneDataien.
                Dim newFile = targetFolder + "\" + orderRefID + ".xml"
                If geladeneDataien.Contains(newFile) Then
                    'schon geladen, nochmal ignorieren
                ElseIf Not IsInsideFolder(targetFolder, newFile) Then
                    ' Reached when the id holds path parts, e.g. id ..\x with target C:\out
                    ' resolves to C:\x.xml. The order is logged and skipped, and it is not marked
                    ' as loaded.
                    ModuleLog.WriteLog("AppSmart ungueltige Order-ID, Datei liegt ausserhalb von " + targetFolder + ": " + orderRefID)
                Else
                    ' Gathers address info, customer info and item wishes, each ending in a line
                    ' break. The result is placed into @customerremarks at the end.
                    Dim RemarksCollector As String = ""
                    Dim content As XmlElement = order
                    newContent = newContent.Replace("@restaurantid", "0")
                    newContent = newContent.Replace("@newcustomer", "true")
                    newContent = newContent.Replace("@source", order("broker").InnerText)

                    Dim paymentElement As XmlElement = order("payment")
                    newContent = newContent.Replace("@paymentreference", "")
                    Dim paymentType = paymentElement("type").InnerText
                    ' Codes 0, 1 and 3 become German payment names. Any other code is written
                    ' unchanged as the method text.
                    If paymentType = "0" Then paymentType = "Barzahlung"
                    If paymentType = "1" Then paymentType = "EC Karte (vor Ort)"
                    If paymentType = "3" Then paymentType = "Onlinezahlung"

                    newContent = newContent.Replace("@paymentmethod", paymentType)

                    newContent = newContent.Replace("@paysexact", "true")
                    newContent = newContent.Replace("@alternativeamount", "0")
                    ' Boolean.ToString gives True or False, so only type 3 marks the order as paid
                    ' online.
                    newContent = newContent.Replace("@electronicallypaid", (paymentType = "Onlinezahlung").ToString)


                    Dim customerElement As XmlElement = order("customer")
                    newContent = newContent.Replace("@customerbusinessname", customerElement("companyname").InnerText)
                    ' Unlike addressinfo and customerinfo below, these customer child elements are
                    ' read without a Nothing check, so a missing one throws.
                    newContent = newContent.Replace("@customername", customerElement("firstname").InnerText + " " + customerElement("lastname").InnerText)
                    newContent = newContent.Replace("@firstname", customerElement("firstname").InnerText)
                    newContent = newContent.Replace("@lastname", customerElement("lastname").InnerText)
                    newContent = newContent.Replace("@customertelephone", customerElement("phone").InnerText)
                    newContent = newContent.Replace("@deliveryarea", customerElement("department").InnerText)
                    newContent = newContent.Replace("@postcode", customerElement("zip").InnerText)
                    newContent = newContent.Replace("@city", customerElement("location").InnerText)
                    newContent = newContent.Replace("@street", customerElement("street").InnerText)
                    newContent = newContent.Replace("@housenumber", customerElement("house").InnerText)
                    newContent = newContent.Replace("@entrance", "")
                    newContent = newContent.Replace("@stock", "")
                    newContent = newContent.Replace("@door", "")

                    If Not IsNothing(customerElement("addressinfo")) Then
                        ' Text that is empty after trimming adds no line. When a line is added,
                        ' the untrimmed text is what goes into the remarks.
                        If customerElement("addressinfo").InnerText.Trim.ToString.Length > 0 Then
                            RemarksCollector = RemarksCollector + "Adressenbemerkung: " + customerElement("addressinfo").InnerText + vbNewLine
                        End If
                    End If

                    If Not IsNothing(customerElement("customerinfo")) Then
                        If customerElement("customerinfo").InnerText.Trim.ToString.Length > 0 Then
                            RemarksCollector = RemarksCollector + "Kundenbemerkung: " + customerElement("customerinfo").InnerText + vbNewLine
                        End If
                    End If

                    Dim itemList As String = ""
                    ' Each child element of itemlist is one product line, and articleno, count,
                    ' name and price are read from it without checks.
                    For Each product As XmlElement In order("itemlist")
                        Dim itemTempl = "<product>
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

                        itemTempl = itemTempl.Replace("@product_productid", product("articleno").InnerText)
                        itemTempl = itemTempl.Replace("@product_number", product("count").InnerText)
                        itemTempl = itemTempl.Replace("@product_name", product("name").InnerText)
                        itemTempl = itemTempl.Replace("@product_price", product("price").InnerText)
                        itemTempl = itemTempl.Replace("@product_categoryname", "")
                        If Not IsNothing(product("info")) Then
                            Dim infoTxt = product("info").InnerText
                            ' Only info longer than one character is kept. It is wrapped in ***
                            ' after the product name, e.g. Wunsch: Pizza***ohne Zwiebeln***.
                            If infoTxt IsNot Nothing AndAlso infoTxt.Length > 1 Then
                                RemarksCollector = RemarksCollector + "Wunsch: " + product("name").InnerText + "***" + infoTxt + "***" + vbNewLine
                            End If

                        End If
                        Dim sidedish As String = ""

                        If Not product("item") Is Nothing Then
                            ' GetElementsByTagName also finds item elements nested deeper in the
                            ' product. Items with an empty name are dropped, and the others become
                            ' sidedish blocks named like mit 2x Käse.
                            For Each additem As XmlElement In product.GetElementsByTagName("item")
                                If (additem("name").InnerText <> "") Then
                                    Dim sidedishTempl = "  <sidedish>
    <id></id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"
                                    sidedishTempl = sidedishTempl.Replace("@sidedish_name", "mit " + additem("count").InnerText + "x " + additem("name").InnerText)
                                    sidedishTempl = sidedishTempl.Replace("@sidedish_price", additem("price").InnerText)
                                    sidedish = sidedish + sidedishTempl
                                End If

                            Next
                        End If

                        itemTempl = itemTempl.Replace("@sidedishes", sidedish)
                        itemList = itemList + itemTempl
                    Next

                    ' add Orderdiscount to list and total
                    Dim orderDiscountEle As XmlElement = order("orderdiscount")
                    ' A missing or empty orderdiscount adds no Rabatt line.
                    If Not orderDiscountEle Is Nothing Then
                        If order("orderdiscount").InnerText <> "" Then
                            ' Iterates the child nodes of orderdiscount. A text-only element such
                            ' as <orderdiscount>-3.00</orderdiscount> has one text child, so one
                            ' Rabatt product with count 1 and price -3.00 is added.
                            For Each product In order("orderdiscount")
                                Dim itemTempl = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"
                                itemTempl = itemTempl.Replace("@product_productid", "Rabatt")
                                itemTempl = itemTempl.Replace("@product_number", 1)
                                itemTempl = itemTempl.Replace("@product_name", "Rabatt")
                                itemTempl = itemTempl.Replace("@product_price", order("orderdiscount").InnerText)
                                itemTempl = itemTempl.Replace("@product_categoryname", "")
                                itemList = itemList + itemTempl
                            Next
                        End If
                    End If

                    newContent = newContent.Replace("@products", itemList)

                    newContent = newContent.Replace("@subtotal", order("orderprice").InnerText)
                    newContent = newContent.Replace("@deliverycosts", order("deliverycosts").InnerText)
                    ' This must run before @total is replaced, since @total is a prefix of
                    ' @totalDiscount. With no discount element the value is Nothing, and
                    ' String.Replace then removes the placeholder.
                    newContent = newContent.Replace("@totalDiscount", orderDiscountEle?.InnerText)

                    Dim total = order("orderprice").InnerText
                    Try
                        ' Example: orderprice 20.00, deliverycosts 2.50 and discount -3.00 give
                        ' 19.50, written with a dot by the invariant culture. A missing discount
                        ' counts as 0, and if the sum throws, total keeps the raw orderprice text.
                        total = (ToDecimal(order("orderprice").InnerText) + ToDecimal(order("deliverycosts").InnerText) + ToDecimal(orderDiscountEle?.InnerText)).ToString(CultureInfo.InvariantCulture)
                    Catch ex As Exception
                        'gesamt nehmen
                    End Try

                    newContent = newContent.Replace("@total", total)

                    newContent = newContent.Replace("@deliverytime", TimestampToDate(order("deliverytime").InnerText))
                    newContent = newContent.Replace("@orderdate", TimestampToDate(order("ordertime").InnerText))

                    ' This runs after @deliverytime, @deliverycosts and @deliveryarea are gone,
                    ' because @delivery is a prefix of each of them. Notification 0 yields True.
                    newContent = newContent.Replace("@delivery", (order("notification").InnerText = "0").ToString)
                    newContent = newContent.Replace("@customerremarks", RemarksCollector)

                    ' An existing file is kept and not returned, but the order still counts as
                    ' loaded. The path is marked only once the order is built, so an order that
                    ' throws is tried again by a later Convert.
                    If Not File.Exists(newFile) Then
                        ModuleLog.WriteLog("AppSmart Create File " + newFile)
                        File.WriteAllText(newFile, newContent)
                        createdFiles.Add(newFile)
                    Else
                        ModuleLog.WriteLog("File exists " + newFile)
                    End If
                    geladeneDataien.Add(newFile)
                End If
            Next
            Return createdFiles
        Catch e As Exception
            ModuleLog.WriteLog("AppSmart Fehler beim lesen der Datei " + e.Message)
            ModuleLog.WriteLog("AppSmart " + e.StackTrace)
            If throwErros Then Throw
        End Try
    End Function

#End Region

#Region "helper"
    ''' <summary>
    ''' Parses with the invariant culture, so the decimal separator is a dot. Parentheses, signs,
    ''' currency symbols and exponents are accepted, e.g. (3.50) gives -3.5. Text that fails to
    ''' parse, including Nothing, gives 0 because TryParse zeroes its output.
    ''' </summary>
    Public Shared Function ToDecimal(ByVal dblStr As String) As Decimal
        Dim res As Decimal = 0
        Dim dblRes As Double = res
        Double.TryParse(dblStr, NumberStyles.AllowCurrencySymbol Or NumberStyles.AllowParentheses Or NumberStyles.AllowThousands Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowTrailingSign Or NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowExponent, CultureInfo.InvariantCulture, dblRes)
        res = CType(dblRes, Decimal)
        Return res
    End Function
    ''' <summary>
    ''' ASAP and any text DateTime.Parse rejects both map to the current local time. Parse failures
    ''' are logged, not thrown.
    ''' </summary>
    Public Shared Function TimestampToDate(dateStr As String) As DateTime
        Try
            If dateStr = "ASAP" Then
                Return Now
            End If
            Return DateTime.Parse(dateStr)
        Catch e As Exception
            ModuleLog.WriteLog("appsmart TimestampToDate  " + e.Message)

            Return Now
        End Try
    End Function

    ''' <summary>
    ''' Strips all curly braces, e.g. {abc} becomes abc.
    ''' </summary>
    Public Shared Function Clean(s As String)
        Return s.Replace("{", "").Replace("}", "")
    End Function

    Private Shared Function IsInsideFolder(folder As String, filePath As String) As Boolean
        ' The added trailing separator keeps a sibling such as C:\out2 from passing as inside
        ' C:\out. The comparison ignores case.
        Dim baseFull = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar
        Dim fileFull = Path.GetFullPath(filePath)
        Return fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

End Class
