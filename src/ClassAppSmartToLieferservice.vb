Option Explicit On
Imports System.Globalization
Imports System.Text
Imports System.Xml
Imports IntraSell_DLL

''' <summary>
''' Turns an AppSmart orders XML into one delivery-service XML file per order by filling
''' placeholders in a template file, and remembers the paths it has handled across calls.
''' </summary>
Public Class ClassAppSmartToLieferservice
    Implements ZalmeDor.IConverter

    ''' <summary>
    ''' Holds the output paths this instance has already handled, whether written or found existing.
    ''' The list only grows, so an order is skipped on later calls even if its file has since been
    ''' deleted.
    ''' </summary>
    Public geladeneDataien As New List(Of String)
    ''' <summary>
    ''' Returns the paths written in this call; files that already exist are neither overwritten nor
    ''' returned. Any exception, such as a missing required element, aborts the whole batch: it is
    ''' logged, rethrown when throwErros is set and otherwise answered with Nothing, while files
    ''' written so far stay on disk.
    ''' </summary>
    Public Function Convert(targetFolder As String, inputXMLFilename As String, throwErros As Boolean) As List(Of String) Implements ZalmeDor.IConverter.Convert
        Try

            ModuleLog.WriteLog("AppSmart convert XML to files in " & targetFolder & " from file " & inputXMLFilename)

            System.IO.Directory.CreateDirectory(targetFolder)

            Dim doc As XmlDocument = New XmlDocument()
            doc.Load(inputXMLFilename)
            Dim orders = doc.GetElementsByTagName("order")

            Dim generierteDateien As New List(Of String)

            For Each order As XmlElement In orders


                ' The template is read from the working directory for each order, so a missing
                ' template ends the whole conversion through the outer Catch.
                Dim tmplateService = System.IO.File.ReadAllText("empty_lieferservice_template.xml")


                ' Item returns the first child with that name or Nothing, so a missing required
                ' element such as id, broker or payment makes InnerText throw.
                Dim id As String = order.Item("id").InnerText
                Dim outFileName As String = targetFolder & "\" & id & ".xml"

                ' Comparing full paths against the folder plus a trailing separator rejects ids
                ' that escape it, such as "..\x". It also rejects sibling folders that share the
                ' prefix, such as C:\out2 when the target is C:\out.
                Dim targetFolderFull As String = System.IO.Path.GetFullPath(targetFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
                If Not System.IO.Path.GetFullPath(outFileName).StartsWith(targetFolderFull, StringComparison.OrdinalIgnoreCase) Then
                    ModuleLog.WriteLog("AppSmart ungueltige Order-ID " & id)
                    Continue For
                End If

                ' Duplicates are detected by the unnormalised path string, exactly as built from
                ' targetFolder and id.
                If geladeneDataien.Contains(outFileName) Then
                    Continue For
                End If


                Dim customerremark As New StringBuilder

                ' Replace is literal and replaces every occurrence, so a placeholder that is a
                ' prefix of others must be replaced after the longer ones, as @total and @delivery
                ' are below.
                tmplateService = tmplateService.Replace("@restaurantid", "0")
                tmplateService = tmplateService.Replace("@newcustomer", "true")

                tmplateService = tmplateService.Replace("@source", order.Item("broker").InnerText)
                Dim payed As XmlElement = order.Item("payment")
                tmplateService = tmplateService.Replace("@paymentreference", "")
                Dim paymethod = payed.Item("type").InnerText
                ' Known payment codes become readable text: 0 cash, 1 EC card on site, 3 online.
                ' Any other code, for example "2", is written unchanged.
                If paymethod = "0" Then
                    paymethod = "Barzahlung"
                ElseIf paymethod = "1" Then
                    paymethod = "EC Karte (vor Ort)"
                ElseIf paymethod = "3" Then
                    paymethod = "Onlinezahlung"
                End If
                tmplateService = tmplateService.Replace("@paymentmethod", paymethod)

                tmplateService = tmplateService.Replace("@paysexact", "true")
                tmplateService = tmplateService.Replace("@alternativeamount", "0")

                ' The Boolean is converted implicitly, so the placeholder becomes "True" or
                ' "False", capitalised unlike the literal "true" values above.
                tmplateService = tmplateService.Replace("@electronicallypaid", paymethod = "Onlinezahlung")

                Dim customer As XmlElement = order.Item("customer")

                tmplateService = tmplateService.Replace("@customerbusinessname", customer.Item("companyname").InnerText)
                tmplateService = tmplateService.Replace("@customername", customer.Item("firstname").InnerText & " " & customer.Item("lastname").InnerText)
                tmplateService = tmplateService.Replace("@firstname", customer.Item("firstname").InnerText)
                tmplateService = tmplateService.Replace("@lastname", customer.Item("lastname").InnerText)
                tmplateService = tmplateService.Replace("@customertelephone", customer.Item("phone").InnerText)
                tmplateService = tmplateService.Replace("@deliveryarea", customer.Item("department").InnerText)
                tmplateService = tmplateService.Replace("@postcode", customer.Item("zip").InnerText)
                tmplateService = tmplateService.Replace("@city", customer.Item("location").InnerText)
                tmplateService = tmplateService.Replace("@street", customer.Item("street").InnerText)
                tmplateService = tmplateService.Replace("@housenumber", customer.Item("house").InnerText)
                tmplateService = tmplateService.Replace("@entrance", "")
                tmplateService = tmplateService.Replace("@stock", "")
                tmplateService = tmplateService.Replace("@door", "")
                ' The address note and the customer note are added to the remarks only when not
                ' blank, one line each.
                If Not IsNothing(customer.Item("addressinfo")) AndAlso customer.Item("addressinfo").InnerText.Trim().ToString().Length > 0 Then
                    customerremark.AppendLine("Adressenbemerkung: " & customer.Item("addressinfo").InnerText)
                End If

                If Not IsNothing(customer.Item("customerinfo")) AndAlso customer.Item("customerinfo").InnerText.Trim().ToString().Length > 0 Then
                    customerremark.AppendLine("Kundenbemerkung: " & customer.Item("customerinfo").InnerText)
                End If

                Dim ProducsList As New StringBuilder
                ' Each child of itemlist becomes one product and must be an element carrying
                ' articleno, count, name and price.
                For Each item As XmlElement In order.Item("itemlist")

                    Dim product As String = "<product>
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
                    product = product.Replace("@product_productid", item.Item("articleno").InnerText)
                    product = product.Replace("@product_number", item.Item("count").InnerText)
                    product = product.Replace("@product_name", item.Item("name").InnerText)

                    product = product.Replace("@product_price", item.Item("price").InnerText)

                    product = product.Replace("@product_categoryname", "")

                    If Not IsNothing(item.Item("info")) Then
                        Dim info = item.Item("info").InnerText
                        ' Notes of one character or less are dropped; longer ones go into the
                        ' order remarks with the product name, for example "Wunsch: Pizza***ohne
                        ' Zwiebel***".
                        If info IsNot Nothing AndAlso info.Length > 1 Then
                            customerremark.AppendLine("Wunsch: " & item.Item("name").InnerText & "***" & info & "***")
                        End If
                    End If
                    Dim sidedishes As New StringBuilder
                    If item.Item("item") IsNot Nothing Then
                        ' GetElementsByTagName also finds nested item elements at any depth, and
                        ' each one with a non-empty name becomes a side dish such as "mit 2x
                        ' Käse".
                        For Each subitem As XmlElement In item.GetElementsByTagName("item")

                            If subitem.Item("name").InnerText <> "" Then
                                Dim sidedish = "  <sidedish>
    <id></id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"
                                sidedish = sidedish.Replace("@sidedish_name", "mit " & subitem.Item("count").InnerText & "x " & subitem.Item("name").InnerText)
                                sidedish = sidedish.Replace("@sidedish_price", subitem.Item("price").InnerText)
                                sidedishes.AppendLine(sidedish)
                            End If
                        Next
                    End If
                    product = product.Replace("@sidedishes", sidedishes.ToString())

                    ProducsList.AppendLine(product)
                Next
                Dim orderdiscount = order.Item("orderdiscount")
                If Not IsNothing(orderdiscount) AndAlso orderdiscount.InnerText <> "" Then

                    ' Enumerating orderdiscount walks its child nodes; a plain text value such as
                    ' -2.50 is a single text node, giving one "Rabatt" product priced -2.50.
                    For Each discountNode As Object In order.Item("orderdiscount")

                        Dim product As String = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"
                        product = product.Replace("@product_productid", "Rabatt")
                        ' The integer 1 is converted implicitly to the text "1".
                        product = product.Replace("@product_number", 1)
                        product = product.Replace("@product_name", "Rabatt")

                        product = product.Replace("@product_price", order.Item("orderdiscount").InnerText)

                        product = product.Replace("@product_categoryname", "")

                        ProducsList.AppendLine(product)
                    Next
                End If


                tmplateService = tmplateService.Replace("@products", ProducsList.ToString())
                tmplateService = tmplateService.Replace("@subtotal", order.Item("orderprice").InnerText)
                tmplateService = tmplateService.Replace("@deliverycosts", order.Item("deliverycosts").InnerText)
                ' With no orderdiscount element the value is Nothing, and Replace then removes the
                ' placeholder.
                tmplateService = tmplateService.Replace("@totalDiscount", orderdiscount?.InnerText)

                ' The raw orderprice text stays as the total if computing the sum throws, for
                ' example when deliverycosts is missing.
                Dim sum = order.Item("orderprice").InnerText
                Try
                    ' The discount is added, so it must be negative to lower the total: 20.00 +
                    ' 2.50 + -3.00 gives 19.50. Parts that cannot be parsed count as 0.
                    sum = (ToDecimal(order.Item("orderprice").InnerText) + ToDecimal(order.Item("deliverycosts").InnerText) + ToDecimal(orderdiscount?.InnerText)).ToString(CultureInfo.InvariantCulture)
                Catch ex As Exception

                End Try

                ' This runs after @totalDiscount has been filled; otherwise this replacement would
                ' also hit the start of that placeholder.
                tmplateService = tmplateService.Replace("@total", sum)

                ' Times are parsed and printed in the current culture, and ASAP or unparsable
                ' input becomes the current time.
                tmplateService = tmplateService.Replace("@deliverytime", TimestampToDate(order.Item("deliverytime").InnerText).ToString())
                tmplateService = tmplateService.Replace("@orderdate", TimestampToDate(order.Item("ordertime").InnerText).ToString())
                ' A notification of "0" yields "True". This runs after the longer @delivery
                ' placeholders are filled, so it does not corrupt them.
                tmplateService = tmplateService.Replace("@delivery", order.Item("notification").InnerText = "0")
                tmplateService = tmplateService.Replace("@customerremarks", customerremark.ToString())


                ' An existing file is left as it is but is still recorded below, so later calls
                ' skip that order too.
                If Not System.IO.File.Exists(outFileName) Then
                    ModuleLog.WriteLog("AppSmart Create File " & outFileName)
                    System.IO.File.WriteAllText(outFileName, tmplateService)
                    generierteDateien.Add(outFileName)
                Else
                    ModuleLog.WriteLog("File exists " & outFileName)
                End If
                geladeneDataien.Add(outFileName)

            Next
            Return generierteDateien
        Catch ex As Exception
            ModuleLog.WriteLog("AppSmart Fehler beim lesen der Datei " & ex.Message)
            ModuleLog.WriteLog("AppSmart " & ex.StackTrace)
            If throwErros Then Throw
        End Try

        Return Nothing

    End Function


    ''' <summary>
    ''' Parses with the invariant culture and NumberStyles.Any, so "." is the decimal point and
    ''' signs or currency symbols are accepted. Empty, Nothing or unparsable input gives 0.
    ''' </summary>
    Public Shared Function ToDecimal(ByVal dblStr As String) As Decimal

        ToDecimal = 0.0
        Decimal.TryParse(dblStr, NumberStyles.Any, CultureInfo.InvariantCulture, ToDecimal)

    End Function

    ''' <summary>
    ''' ASAP maps to the current time, and other strings go through Date.Parse in the current
    ''' culture. Any parse failure is logged and also yields the current time.
    ''' </summary>
    Public Shared Function TimestampToDate(dateStr As String) As Date
        Try
            If dateStr = "ASAP" Then Return DateAndTime.Now
            Return Date.Parse(dateStr)
        Catch ex As Exception
            ModuleLog.WriteLog("appsmart TimestampToDate  " & ex.Message)
            Return DateAndTime.Now()
        End Try
    End Function
    ''' <summary>
    ''' Removes every curly brace, so "{abc}" becomes "abc"; Nothing as input throws.
    ''' </summary>
    Public Shared Function Clean(s As String) As String
        Return s.Replace("{", "").Replace("}", "")
    End Function

End Class
