' Converts a JSON export whose orders sit under API.OrderList into one Lieferservice XML file per
' order and returns the paths of the files it created. For each order, Convert first checks that
' the path derived from OrderID stays inside the target folder. It then passes the input file and
' that path to FolderUtil.KopieSpeichern. If the instance has not seen the path before, it fills
' the template's @-placeholders, including product and side dish nodes built from ArticleList. The
' instance list geladeneDataien marks a path before its XML is built, so an order that failed is
' not built again by the same instance.
Imports System.IO
Imports IntraSell_DLL
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Linq

Public Class ECaupoToLieferserviceXML
    Implements IConverter

    ''' <summary>
    ''' Target paths this instance has started on, kept across Convert calls and never cleared.
    ''' </summary>
    Private geladeneDataien As New List(Of String)

    ''' <summary>
    ''' Returns only files written by this call. Any exception ends the whole batch; it is logged
    ''' and thrown again when throwErros is set, else the files written so far are returned.
    ''' </summary>
    Public Function Convert(targetFolder As String, inputJSONFilename As String, throwErros As Boolean) As List(Of String) Implements IConverter.Convert
        ' Holds only paths written in this call; orders skipped, already marked or whose file
        ' already existed are left out.
        Dim rueckgabedateien = New List(Of String)
        Try
            ModuleLog.WriteLog("ecaupo convert JSON to files in " & targetFolder)
            Dim json As String = File.ReadAllText(inputJSONFilename)

            ' A root that is not a JSON object fails the implicit conversion, and a missing "API"
            ' or "OrderList" makes the next line throw; either ends the batch in the catch below.
            Dim restinfo As JObject = JsonConvert.DeserializeObject(json)

            For Each Zuordnung In restinfo("API")("OrderList")
                Dim order As JObject = Zuordnung

                ' Read from the working directory for each order; there is no per-order catch, so
                ' a missing template or any other failure in one order stops all later orders in
                ' the file.
                Dim templateStr = System.IO.File.ReadAllText("empty_lieferservice_template.xml")
                Dim OrderID As String = order("OrderID")
                Dim target = targetFolder & "\" & OrderID & ".xml"
                If Not LiegtImOrdner(targetFolder, target) Then
                    ModuleLog.WriteLog("ecaupo ungueltige OrderID " & OrderID)
                    Continue For
                End If

                Dim orig As String = inputJSONFilename
                ' Runs for every order that passes the folder check and before the seen-check, so
                ' it also runs for orders this instance has already converted.
                FolderUtil.KopieSpeichern(orig, target)

                If Not geladeneDataien.Contains(target) Then
                    ' Marked before building, so if this order throws, later calls on this
                    ' instance skip it instead of retrying.
                    geladeneDataien.Add(target)


                    ' The restaurant id is the fixed text "unbekannt", and paysexact is always
                    ' "false" for this source.
                    templateStr = templateStr.Replace("@restaurantid", "unbekannt")
                    templateStr = templateStr.Replace("@newcustomer", "true")
                    templateStr = templateStr.Replace("@source", CStr(order("AddInfo")("Frontend")))
                    templateStr = templateStr.Replace("@paymentreference", CStr(order("Payment")("PaymentTypeTxt")))
                    templateStr = templateStr.Replace("@paymentmethod", CStr(order("Payment")("PaymentTypeTxt")))
                    templateStr = templateStr.Replace("@paysexact", "false")
                    templateStr = templateStr.Replace("@alternativeamount", "0")
                    ' Any payment text other than exactly "Cash" counts as paid electronically:
                    ' "Card" and also "cash" give "True".
                    templateStr = templateStr.Replace("@electronicallypaid", CStr(CStr(order("Payment")("PaymentTypeTxt")) <> "Cash"))

                    templateStr = templateStr.Replace("@customerbusinessname", order("Customer")("Company"))
                    ' The customer name placeholder gets the last name only; first and last name
                    ' are filled separately below.
                    templateStr = templateStr.Replace("@customername", order("Customer")("LastName"))
                    templateStr = templateStr.Replace("@firstname", order("Customer")("FirstName"))
                    templateStr = templateStr.Replace("@lastname", order("Customer")("LastName"))
                    templateStr = templateStr.Replace("@customertelephone", order("Customer")("PhoneNo"))

                    templateStr = templateStr.Replace("@street", order("Customer")("Street"))
                    templateStr = templateStr.Replace("@housenumber", order("Customer")("LocationInfo"))

                    templateStr = templateStr.Replace("@postcode", order("Customer")("Zip"))
                    templateStr = templateStr.Replace("@deliveryarea", order("Customer")("name"))
                    templateStr = templateStr.Replace("@city", order("Customer")("City"))

                    templateStr = templateStr.Replace("@entrance", "")
                    templateStr = templateStr.Replace("@stock", "")
                    templateStr = templateStr.Replace("@door", "")
                    templateStr = templateStr.Replace("@email", CStr(order("Customer")("EMail")))

                    Dim ziel = ""
                    'das fehlt eventuell -wenn es abholung ist
                    Try
                        ziel = CStr(order("AddInfo")("DeliverType"))
                    Catch ex As Exception

                    End Try

                    templateStr = templateStr.Replace("@customerremarks", CStr(order("AddInfo")("Comment")))

                    Dim produkte As String = ""
                    '20180222 - geändern zu Array
                    For Each p In order("ArticleList")

                        ' The category defaults to the Systems.ecaupo name and becomes "Pizza"
                        ' when the article name contains "pizza" in any case, e.g. "PIZZA Salami".
                        Dim kategorie As String = Systems.ecaupo.ToString

                        Dim tempname As String = CStr(p("ArticleName"))
                        If tempname.ToLower.Contains("pizza") Then
                            kategorie = "Pizza"
                        End If


                        ' Each article gets a fresh node; side dishes go into a sidedishesinfo
                        ' wrapper, and name and category sit inside CDATA.
                        Dim aktprodukt As String = "<product>" & vbCrLf &
                         "<productid>@product_productid</productid>" & vbCrLf &
                         "<number>@product_number</number>" & vbCrLf &
                         "<name><![CDATA[@product_name]]></name>" & vbCrLf &
                         "<price>@product_price</price>" & vbCrLf &
                         "<categoryname><![CDATA[@product_categoryname]]></categoryname>" & vbCrLf &
                         "<sidedishesinfo>" & vbCrLf &
                         "@sidedishes" & vbCrLf &
                         "</sidedishesinfo>" & vbCrLf &
                         "</product>" & vbCrLf

                        aktprodukt = aktprodukt.Replace("@product_productid", p("ArticleNo"))
                        aktprodukt = aktprodukt.Replace("@product_number", p("Count"))


                        ' The display name joins article name, size and comment: "Salami", "30cm"
                        ' and "scharf" give "Salami 30cm (scharf)"; a missing size compares equal
                        ' to "" in VB and is left out.
                        Dim neuname As String = CStr(p("ArticleName"))
                        If CStr(p("ArticleSize")) <> "" Then
                            neuname = neuname & " " & CStr(p("ArticleSize"))
                        End If

                        If p("Comment") IsNot Nothing Then
                            If CStr(p("Comment")) <> "" Then
                                neuname = neuname & " (" & CStr(p("Comment")) & ")"
                            End If
                        End If

                        aktprodukt = aktprodukt.Replace("@product_name", neuname)

                        aktprodukt = aktprodukt.Replace("@product_price", CStr(p("Price")))
                        aktprodukt = aktprodukt.Replace("@product_categoryname", kategorie)

                        Dim sidedishes = ""
                        If p("SubArticleList") IsNot Nothing Then
                            For Each s In p("SubArticleList")
                                ' Side dish nodes are joined without a separator; an article
                                ' without "SubArticleList" gets an empty wrapper.
                                Dim aktsd = "  <sidedish>" & vbCrLf &
                                "    <id>@sidedish_id</id>" & vbCrLf &
                                "    <name><![CDATA[@sidedish_name]]></name>" & vbCrLf &
                                "    <price>@sidedish_price</price>" & vbCrLf &
                                "  </sidedish>"
                                aktsd = aktsd.Replace("@sidedish_id", CStr(s("ArticleNo")))

                                ' neuname is reused only after the product name was written into
                                ' the node, so overwriting it does not change the product.
                                neuname = CStr(s("ArticleName"))
                                If s("Comment") IsNot Nothing Then
                                    If CStr(s("Comment")) <> "" Then
                                        neuname = neuname & " (" & CStr(s("Comment")) & ")"
                                    End If
                                End If

                                aktsd = aktsd.Replace("@sidedish_name", neuname)
                                aktsd = aktsd.Replace("@sidedish_price", s("Price"))
                                sidedishes = sidedishes & aktsd
                            Next
                        End If
                        aktprodukt = aktprodukt.Replace("@sidedishes", sidedishes)

                        produkte = produkte & aktprodukt

                    Next

                    templateStr = templateStr.Replace("@products", produkte)
                    ' Subtotal and total both take Payment.Total; the discount is fixed at 0 and
                    ' replaced before "@total" for the same prefix reason as in the other
                    ' converter, and the service fee placeholder is removed.
                    templateStr = templateStr.Replace("@subtotal", order("Payment")("Total"))
                    templateStr = templateStr.Replace("@deliverycosts", order("Payment")("DeliveryTotal"))
                    templateStr = templateStr.Replace("@totalDiscount", 0)
                    templateStr = templateStr.Replace("@total", order("Payment")("Total"))
                    templateStr = templateStr.Replace("@serviceFee", "")

                    '2018-07-12T18:51:22.9723693  4:21 PM
                    Dim orderdate As Date = Date.Now
                    ' If CreateDateTime is missing or not a date, the order date stays at the
                    ' current local time and the failure is only logged, so the order is still
                    ' written.
                    Try
                        orderdate = TimestampToDate(order("ServerData")("CreateDateTime"))
                    Catch ex As Exception
                        ModuleLog.WriteLog("Cannot parse date" & ex.Message)
                    End Try

                    ' The Date is turned into text in the current culture's format by the implicit
                    ' conversion.
                    templateStr = templateStr.Replace("@orderdate", orderdate)
                    Try
                        ' The delivery date is not passed through TimestampToDate like the order
                        ' date; its token is converted to text as it stands.
                        templateStr = templateStr.Replace("@deliverytime", CStr(order("AddInfo")("DeliveryDate")))
                    Catch ex As Exception
                        ModuleLog.WriteLog("Cannot set deliverytime" & ex.Message)
                    End Try

                    ' Anything but exactly "Pickup" counts as delivery, including a missing
                    ' DeliverType; "@delivery" is replaced last because it begins
                    ' "@deliverycosts", "@deliverytime" and "@deliveryarea".
                    Dim delivery As Boolean = (CStr(order("AddInfo")("DeliverType")) <> "Pickup")
                    templateStr = templateStr.Replace("@delivery", delivery)

                    ' An existing file is kept, logged and not returned, though its path stays
                    ' marked.
                    If (Not File.Exists(target)) Then
                        ModuleLog.WriteLog("ecaupo Create File " & target)
                        File.WriteAllText(target, templateStr)
                        rueckgabedateien.Add(target)
                    Else
                        ModuleLog.WriteLog("File exists " & target)
                    End If
                End If
            Next
        Catch ex As Exception
            ModuleLog.WriteLog("ecaupo Fehler beim Lesen der Datei " & ex.Message)
            ModuleLog.WriteLog("ecaupo " & ex.StackTrace)
            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace.
            If throwErros Then Throw
        End Try

        Return rueckgabedateien
    End Function

    ''' <summary>
    ''' ToLocalTime treats a value of unspecified kind as UTC, so a time without offset such as
    ''' 18:51 is shifted by the machine's offset, e.g. to 20:51 at UTC+2.
    ''' </summary>
    Shared Function TimestampToDate(jToken As Object) As Date
        Return CDate(jToken).ToLocalTime
    End Function

    ''' <summary>
    ''' Removes every "{" and "}": "{ab}c" becomes "abc".
    ''' </summary>
    Shared Function Clean(s As String)
        Return s.Replace("{", "").Replace("}", "")
    End Function

    ''' <summary>
    ''' Same check as in the other converter: the resolved target must start with the resolved
    ''' folder plus a backslash, ignoring case.
    ''' </summary>
    Private Shared Function LiegtImOrdner(targetFolder As String, target As String) As Boolean
        Dim basis = Path.GetFullPath(targetFolder & "\")
        Return Path.GetFullPath(target).StartsWith(basis, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
