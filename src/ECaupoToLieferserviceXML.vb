' Converts a JSON order list file into one XML file per order, filling placeholders in a template
' file from the working directory, and returns the names of the files it newly wrote. Convert
' walks API.OrderList and validates the file name built from each OrderID. It hands the input file
' and that name to FolderUtil.KopieSpeichern, then builds product lines with nested side dishes
' from ArticleList. Each handled file name is recorded before the order is built, so a later call
' on the same object skips that order even if building it failed.
Imports System.IO
Imports IntraSell_DLL
Imports IntraSell_DLL.ModuleLog
Imports IntraSell_Net_Base

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class ECaupoToLieferserviceXML
    Implements IConverter
    Private geladeneDataien As List(Of String) = New List(Of String)()


    ''' <summary>
    ''' There is no per-order Catch: an exception in any order ends the loop, and the later orders
    ''' in the file are not converted in that call.
    ''' </summary>
    Public Function Convert(targetFolder As String, inputJSONFilename As String, throwErros As Boolean) As List(Of String) Implements IConverter.Convert
        Dim result As New List(Of String)
        Try
            WriteLog("ecaupo convert JSON to files in " & targetFolder)

            Dim text As String = File.ReadAllText(inputJSONFilename)
            Dim ro As JObject = JsonConvert.DeserializeObject(text)

            ' A missing API or OrderList entry throws on the chained Item calls and ends the run
            ' in the outer Catch.
            For Each oeArray As JObject In ro.Item("API").Item("OrderList")
                Dim template As String = File.ReadAllText("empty_lieferservice_template.xml")
                Dim ecaupoOrderID As String = oeArray.Item("OrderID")
                Dim ecaupoFilename As String = targetFolder + "\" + ecaupoOrderID + ".xml"
                If IsInFolder(targetFolder, ecaupoFilename) = False Then
                    WriteLog($"ecaupo invalid OrderID {ecaupoOrderID}")
                    Continue For
                End If
                ' Runs before the duplicate check, so it is called for every order with a valid
                ' name, including orders this instance already handled.
                FolderUtil.KopieSpeichern(inputJSONFilename, ecaupoFilename)
                If geladeneDataien.Contains(ecaupoFilename) = False Then
                    geladeneDataien.Add(ecaupoFilename)
                    'Daten ersetzen
                    template = template.Replace("@restaurantid", "unbekannt")
                    template = template.Replace("@newcustomer", "true")
                    template = template.Replace("@source", CStr(oeArray("AddInfo")("Frontend")))
                    template = template.Replace("@code", CStr(oeArray("OrderID")))
                    ' The payment type text fills both the payment reference and the payment
                    ' method.
                    template = template.Replace("@paymentreference", CStr(oeArray("Payment")("PaymentTypeTxt")))
                    template = template.Replace("@paymentmethod", CStr(oeArray("Payment")("PaymentTypeTxt"))) 'Brauchen wir die snetrale Zahlungsmethode?     <paymentmethod>oderCard</paymentmethod>
                    template = template.Replace("@paysexact", "false")
                    template = template.Replace("@alternativeamount", "0")
                    ' Counts as paid electronically unless the payment type is exactly "Cash"; the
                    ' Boolean is written as "True" or "False".
                    Dim payed As Boolean = If(oeArray("Payment")("PaymentTypeTxt") = "Cash", False, True)
                    template = template.Replace("@electronicallypaid", payed)
                    template = template.Replace("@customerbusinessname", CStr(oeArray("Customer")("Company")))

                    ' The customer name field gets only the last name, while first and last name
                    ' also fill their own fields.
                    template = template.Replace("@customername", CStr(oeArray("Customer")("LastName")))
                    template = template.Replace("@firstname", CStr(oeArray("Customer")("FirstName")))
                    template = template.Replace("@lastname", CStr(oeArray("Customer")("LastName")))
                    template = template.Replace("@customertelephone", CStr(oeArray("Customer")("PhoneNo")))
                    template = template.Replace("@street", CStr(oeArray("Customer")("Street")))
                    ' LocationInfo is used as the house number, and the delivery area below takes
                    ' the customer's lowercase "name" key.
                    template = template.Replace("@housenumber", CStr(oeArray("Customer")("LocationInfo"))) '<housenumber>12</housenumber>
                    template = template.Replace("@postcode", CStr(oeArray("Customer")("Zip")))
                    template = template.Replace("@deliveryarea", CStr(oeArray("Customer")("name")))
                    template = template.Replace("@city", CStr(oeArray("Customer")("City")))
                    template = template.Replace("@entrance", "") ' <entrance>d</entrance>
                    template = template.Replace("@stock", "") ' <stock>d</stock>
                    template = template.Replace("@door", "") '<door>d</door>
                    template = template.Replace("@email", CStr(oeArray("Customer")("EMail")))

                    Dim deliverType As String = ""
                    Try
                        deliverType = oeArray("AddInfo")("DeliverType")
                    Catch ex As Exception

                    End Try

                    template = template.Replace("@customerremarks", CStr(oeArray("AddInfo")("Comment")))


                    Dim products As String = ""
                    ' Each article becomes one product node. Its category is "Pizza" when the name
                    ' contains "pizza" in any casing, e.g. "Pizza Salami", and otherwise the name
                    ' of the Systems value. A missing ArticleName makes ToLower throw and ends the
                    ' run.
                    For Each arti As JToken In oeArray("ArticleList")
                        Dim categoryName As String = Systems.ecaupo.ToString()
                        Dim articleName As String = arti.Item("ArticleName")
                        'Test ob pizza als Kategorie funktioniert
                        If articleName.ToLower.Contains("pizza") Then
                            categoryName = "Pizza"
                        End If

                        Dim productNode = "<product>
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

                        'Produkt
                        productNode = productNode.Replace("@product_productid", CStr(arti("ArticleNo")))
                        productNode = productNode.Replace("@product_number", CStr(arti("Count")))
                        Dim productName As String = arti("ArticleName")
                        ' Size and comment are appended to the name: "Pizza Salami" with size
                        ' "32cm" and comment "no onions" gives "Pizza Salami 32cm (no onions)".
                        If arti("ArticleSize") <> "" Then
                            productName = productName & " " & CStr(arti("ArticleSize"))
                        End If
                        If arti("Comment") IsNot Nothing Then
                            If arti("Comment") <> "" Then
                                productName = productName & " (" & CStr(arti("Comment")) & ")"
                            End If
                        End If
                        productNode = productNode.Replace("@product_name", productName)
                        productNode = productNode.Replace("@product_price", CStr(arti("Price")))
                        productNode = productNode.Replace("@product_categoryname", categoryName)


                        'Sidedishes in CDATA von xml aufspalten
                        Dim alleSidedishes As String = ""
                        ' Side dishes are concatenated into the product's "@sidedishes" slot; a
                        ' product without SubArticleList gets an empty slot.
                        If arti("SubArticleList") IsNot Nothing Then
                            For Each sidedish As JToken In arti("SubArticleList")
                                Dim sidedishNode As String =
                                "  <sidedish>
    <id>@sidedish_id</id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"
                                ' Without ArticleNo, the id placeholder stays in the node as
                                ' written.
                                If sidedish.Item("ArticleNo") IsNot Nothing Then
                                    sidedishNode = sidedishNode.Replace("@sidedish_id", CStr(sidedish.Item("ArticleNo")))
                                End If

                                ' productName is reused for the side-dish name; the product's own
                                ' name was already placed into productNode, so this does not
                                ' change it.
                                productName = sidedish.Item("ArticleName")
                                If sidedish.Item("Comment") IsNot Nothing Then
                                    If sidedish.Item("Comment") <> "" Then
                                        productName = productName & " (" & CStr(sidedish.Item("Comment")) & ")"
                                    End If
                                End If
                                sidedishNode = sidedishNode.Replace("@sidedish_name", productName)
                                sidedishNode = sidedishNode.Replace("@sidedish_price", CStr(sidedish.Item("Price")))
                                alleSidedishes = alleSidedishes & sidedishNode
                            Next
                        End If
                        productNode = productNode.Replace("@sidedishes", alleSidedishes)

                        products = products & productNode
                    Next
                    template = template.Replace("@products", products)
                    ' Subtotal and total both come from Payment.Total, and the discount is fixed
                    ' at 0. "@totalDiscount" is replaced before "@total" because the shorter
                    ' placeholder is a prefix of the longer one.
                    template = template.Replace("@subtotal", CStr(oeArray("Payment")("Total")))
                    template = template.Replace("@deliverycosts", CStr(oeArray("Payment")("DeliveryTotal")))
                    template = template.Replace("@totalDiscount", 0)
                    template = template.Replace("@total", CStr(oeArray("Payment")("Total")))
                    template = template.Replace("@serviceFee", "") '<servicefee unit="€">3</servicefee>

                    ' The order date falls back to the current local time when CreateDateTime is
                    ' missing or cannot be converted.
                    Dim dtOrderDate As DateTime = Date.Now
                    Try
                        dtOrderDate = TimestampToDate(oeArray("ServerData")("CreateDateTime"))
                    Catch ex As Exception
                        WriteLog("Cannot parse date" & ex.Message)
                    End Try
                    template = template.Replace("@orderdate", dtOrderDate.ToString())
                    Try
                        ' DeliveryDate is copied as raw text, not converted like the order date;
                        ' on failure the placeholder is left in place and the error is only
                        ' logged.
                        template = template.Replace("@deliverytime", CStr(oeArray("AddInfo")("DeliveryDate")))
                    Catch ex As Exception
                        WriteLog("Cannot set deliverytime" & ex.Message)
                    End Try

                    ' Anything other than exactly "Pickup" counts as delivery, and a missing
                    ' DeliverType throws here and ends the run. "@delivery" is replaced last
                    ' because "@deliverytime", "@deliverycosts" and "@deliveryarea" all start with
                    ' it.
                    Dim isDelivery As Boolean = oeArray("AddInfo")("DeliverType").ToString <> "Pickup"
                    template = template.Replace("@delivery", isDelivery)
                    ' Only newly created files go into the result; an existing file is left as is
                    ' and is not returned.
                    If File.Exists(ecaupoFilename) = False Then
                        WriteLog("ecaupo Create File " & ecaupoFilename)
                        File.WriteAllText(ecaupoFilename, template)
                        result.Add(ecaupoFilename)
                    Else
                        WriteLog($"File exists {ecaupoFilename}")
                    End If
                End If
            Next
        Catch ex As Exception
            WriteLog("ecaupo Fehler beim Lesen der Datei " & ex.Message)
            WriteLog("ecaupo " & ex.StackTrace)
            If throwErros Then Throw
        End Try
        ' Errors are logged and, with throwErros, thrown again; else the list holds the files
        ' written before the failure.
        Return result
    End Function

    ''' <summary>
    ''' CDate converts the JSON value, then ToLocalTime shifts a UTC or unspecified-kind value to
    ''' local time; a value already marked local stays unchanged.
    ''' </summary>
    Public Shared Function TimestampToDate(jToken As Object) As Date
        Return CDate(jToken).ToLocalTime()

    End Function

    ''' <summary>
    ''' Removes every curly brace, e.g. "{A1}" becomes "A1".
    ''' </summary>
    Public Shared Function Clean(s As String) As String
        Return s.Replace("{", "").Replace("}", "")
    End Function

    ''' <summary>
    ''' The resolved file must sit directly in the folder: with folder "out", OrderID "sub\7"
    ''' resolves inside "out\sub" and is rejected.
    ''' </summary>
    Private Shared Function IsInFolder(folder As String, filename As String) As Boolean
        Dim basePath As String = Path.GetFullPath(folder + "\")
        Dim fullPath As String = Path.GetFullPath(filename)
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) AndAlso
            String.Equals(Path.GetDirectoryName(fullPath).TrimEnd(Path.DirectorySeparatorChar), basePath.TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase)
    End Function


End Class
