Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports IntraSell_DLL.ModuleLog
Imports System.IO

''' <summary>
''' Turns a JSON array of orders into one XML file per order by filling placeholders in a template.
''' Each placeholder is replaced by the first Replace that reaches it, so the order of the steps
''' decides which source wins.
''' </summary>
Public Class AProToLieferservice
    Implements IConverter

    ''' <summary>
    ''' Target paths already handled by this instance, kept across Convert calls. An order seen
    ''' before is skipped while the object lives.
    ''' </summary>
    Public geladeneDataien As New List(Of String)

    ''' <summary>
    ''' Returns only the files actually written. Any exception is logged and ends the loop, and the
    ''' files written up to that point are still returned.
    ''' </summary>
    Public Function Convert(targetFolder As String, inputJSONFilename As String, throwErros As Boolean) As List(Of String) Implements IConverter.Convert
        Dim neueDateien As New List(Of String)

        Try
            Dim logstring1 = "APro convert JSON to files in " & targetFolder
            WriteLog(logstring1)

            Dim jsonstring = File.ReadAllText(inputJSONFilename)
            ' Input that is not a JSON array throws here and ends the whole conversion.
            Dim arrOrders As JArray = JsonConvert.DeserializeObject(Of JArray)((jsonstring))
            For Each jel In arrOrders

                Dim order As JObject = jel
                ' The template is read again for each order, so every order starts with all
                ' placeholders intact.
                Dim temp = File.ReadAllText("empty_lieferservice_template.xml")

                Dim orderid As String = order("orderID")
                Dim dst = targetFolder & "\" & orderid & ".xml"
                ' Rejects ids that would resolve outside the target folder, for example "..\x".
                ' The order is logged and skipped.
                If Not LiegtImOrdner(targetFolder, dst) Then
                    WriteLog("APro ungueltige orderID " & orderid)
                    Continue For
                End If
                ' Runs before the duplicate check, so it also runs for orders already handled.
                FolderUtil.KopieSpeichern(inputJSONFilename, dst)

                If Not geladeneDataien.Contains(dst) Then
                    geladeneDataien.Add(dst)
                Else
                    Continue For
                End If

                temp = temp.Replace("@restaurantid", CStr(order("locationName")))
                temp = temp.Replace("@code", orderid)
                temp = temp.Replace("@newcustomer", "true")
                temp = temp.Replace("@source", CStr(order("metaData")("appDetails")("appName")))

                'Kommentar
                Dim note As String = order("note")
                ' Splits any "]]>" so the remarks cannot close a CDATA section early. A null note
                ' passes Nothing to Replace, which removes the placeholder.
                temp = temp.Replace("@customerremarks", CStr(order("note"))?.Replace("]]>", "]]]]><![CDATA[>"))

                ' Once paymentDetails has filled @paymentmethod, the note rules below can no
                ' longer change it.
                If order("hasPaymentDetails") Then
                    temp = temp.Replace("@paymentreference", CStr(order("paymentDetails")))
                    temp = temp.Replace("@paymentmethod", CStr(order("paymentDetails")))
                Else
                    temp = temp.Replace("@paymentreference", "APro")
                End If
                If Not note Is Nothing Then
                    ' Becomes "True" or "False". A note containing "NICHT BEZAHLT" gets "Bar",
                    ' because that Replace runs first and uses up the placeholder.
                    temp = temp.Replace("@electronicallypaid", note.Contains("BEREITS BEZAHLT"))
                    If (note.Contains("NICHT BEZAHLT")) Then
                        temp = temp.Replace("@paymentmethod", "Bar")
                    End If
                    If (note.Contains("BEREITS BEZAHLT")) Then
                        temp = temp.Replace("@paymentmethod", "APro Online")
                    End If
                End If

                temp = temp.Replace("@paysexact", "false")
                temp = temp.Replace("@alternativeamount", "0")

                ' A nickname fills the name placeholders first, so the address block below cannot
                ' override them.
                If (order("hasNickname")) Then
                    Dim nickname As String = order("nickname")
                    temp = temp.Replace("@customerbusinessname", "")
                    temp = temp.Replace("@customername", nickname)
                    temp = temp.Replace("@firstname", "")
                    temp = temp.Replace("@lastname", nickname)
                End If
                ' The top-level telephone takes priority over the address PhoneNo.
                If Len(CStr(order("telephone"))) > 0 Then
                    temp = temp.Replace("@customertelephone", CStr(order("telephone")))
                End If
                temp = temp.Replace("@email", "")

                'Adresse

                If order("address").HasValues Then
                    Dim adr = order("address")
                    temp = temp.Replace("@customerbusinessname", CStr(adr("Company")))
                    temp = temp.Replace("@customername", CStr(adr("LastName")))
                    temp = temp.Replace("@firstname", CStr(adr("FirstName")))
                    temp = temp.Replace("@lastname", CStr(adr("LastName")))
                    temp = temp.Replace("@customertelephone", CStr(adr("PhoneNo")))
                    temp = temp.Replace("@street", CStr(adr("Street")))
                    temp = temp.Replace("@housenumber", CStr(adr("LocationInfo")))
                    temp = temp.Replace("@postcode", CStr(adr("Zip")))
                    temp = temp.Replace("@deliveryarea", CStr(adr("name")))
                    temp = temp.Replace("@city", CStr(adr("City")))
                    temp = temp.Replace("@entrance", "")
                    temp = temp.Replace("@stock", "")
                    temp = temp.Replace("@door", "")
                ElseIf Not order("formattedAddress") Is Nothing Then
                    Dim adr As String = order("formattedAddress")
                    If Not adr Is Nothing Then
                        temp = temp.Replace("@street", CStr(order("formattedAddress")))
                        temp = temp.Replace("@housenumber", "")
                        Dim addrLines = adr.Split(Chr(13))
                        Try
                            Dim plz = addrLines(1).Trim.Split(" ")(0)
                            temp = temp.Replace("@postcode", plz)
                            Dim ort = addrLines(1).Trim.Split(" ")(1)
                            temp = temp.Replace("@city", ort)
                        Catch ex As Exception

                        End Try
                    End If
                    temp = temp.Replace("@postcode", "")
                    temp = temp.Replace("@deliveryarea", "")
                    temp = temp.Replace("@city", "")
                    temp = temp.Replace("@entrance", "")
                    temp = temp.Replace("@stock", "")
                    temp = temp.Replace("@door", "")
                End If

                ' Clears any address placeholder left over from every branch, including orders
                ' with no address data at all.
                temp = temp.Replace("@street", "")
                temp = temp.Replace("@housenumber", "")
                temp = temp.Replace("@postcode", "")
                temp = temp.Replace("@deliveryarea", "")
                temp = temp.Replace("@city", "")

                ' Falls back to the current time when dateTime cannot be converted. The date is
                ' written in the default string form of DateTime.
                Dim timeStamp1 As DateTime = DateTime.Now

                Try
                    timeStamp1 = DateTimeUtils.TimestampToDate(order("dateTime"))
                Catch ex As Exception
                    WriteLog("Cannot parse date" & ex.Message)
                End Try
                temp = temp.Replace("@orderdate", timeStamp1)

                '--- Auftragszeit ---
                Try
                    ' "0" means as soon as possible. Otherwise the converted time minus two hours
                    ' is written. Any failure is only logged.
                    If (order("preOrderTime") = "0") Then
                        temp = temp.Replace("@deliverytime", "ASAP")
                    Else
                        Dim deliverTime As DateTime = DateTimeUtils.TimestampToDate(order("preOrderTime")).AddHours(-2)
                        temp = temp.Replace("@deliverytime", deliverTime)
                    End If
                Catch ex As Exception
                    WriteLog("Cannot set deliverytime" & ex.Message)
                End Try

                '--- Lieferart ---
                Dim lieferart = IIf(order("takeaway"), "Abholung", "Zustellung")
                ' orderType overrides the takeaway flag: takeaway true with type 8 still gives
                ' "Zustellung".
                If CInt(order("orderType")) = 4 Then
                    lieferart = "Abholung"
                End If
                If CInt(order("orderType")) = 8 Then
                    lieferart = "Zustellung"
                End If
                ' "@deliverycosts" must be replaced before "@delivery", because the shorter
                ' placeholder is a prefix of it.
                temp = temp.Replace("@deliverycosts", "0")
                temp = temp.Replace("@delivery", lieferart)

                '--- Products ---

                Dim p_str As String = ""
                For Each prd In order("entries")

                    ' The category defaults to the enum name. Any product whose name contains
                    ' "pizza", in any case, becomes "Pizza".
                    Dim p_tmp As String = Systems.apro.ToString
                    Dim productName As String = prd("productName")
                    If productName.ToLower.Contains("pizza") Then
                        p_tmp = "Pizza"
                    End If

                    Dim p As String = Template.DEFAULT_PRODUCT_NODE_WITH_SIDEDISHES
                    p = p.Replace("@product_productid", CStr(prd("productID")))
                    p = p.Replace("@product_number", CStr(prd("amount")))
                    ' The product note is appended directly to the name, with no separator.
                    p = p.Replace("@product_name", CStr(prd("productName")) & CStr(prd("note")))
                    p = p.Replace("@product_price", CStr(prd("price")))
                    p = p.Replace("@product_categoryname", p_tmp)


                    Dim sideDishesStr As String = ""
                    If Not prd("features") Is Nothing Then
                        For Each feature In prd("features")
                            Dim sideDish = Template.SIDEDISHES_NODE
                            sideDish = sideDish.Replace("@sidedish_id", CStr(feature("id")))
                            ' Each feature becomes a side dish named "feature:value", for example
                            ' "Size:Large".
                            Dim sideDish_name As String = CStr(feature("feature")) & ":" & CStr(feature("value"))
                            sideDish = sideDish.Replace("@sidedish_name", sideDish_name)
                            sideDish = sideDish.Replace("@sidedish_price", CStr(feature("price")))
                            sideDishesStr += sideDish
                        Next
                    End If
                    p = p.Replace("@sidedishes", sideDishesStr)

                    p_str &= p
                Next

                '--- Products ende ----

                temp = temp.Replace("@products", p_str)

                temp = temp.Replace("@subtotal", CStr(order("totalPrice")))
                ' "@totalDiscount" is replaced before "@total", which is its prefix. Subtotal and
                ' total both come from totalPrice.
                temp = temp.Replace("@totalDiscount", 0)
                temp = temp.Replace("@total", CStr(order("totalPrice")))
                temp = temp.Replace("@serviceFee", "")

                temp = temp.Replace(Template.COMMENT_NODE, "")

                ' An existing file is neither overwritten nor counted as new.
                If Not File.Exists(dst) Then
                    WriteLog("APro Create File " & dst)
                    File.WriteAllText(dst, temp)
                    neueDateien.Add(dst)
                Else
                    WriteLog("File exists " & dst)
                End If

            Next

        Catch ex As Exception
            WriteLog("APro Fehler beim Lesen der Datei " & ex.Message)
            WriteLog("APro " & ex.StackTrace)
        End Try

        Return neueDateien

    End Function

    Private Function LiegtImOrdner(folder As String, filePath As String) As Boolean
        Try
            ' The trailing separator stops "C:\out2\a.xml" from matching the base "C:\out". Paths
            ' that cannot be resolved throw and count as outside.
            Dim baseFull As String = Path.GetFullPath(folder & "\")
            Dim full As String = Path.GetFullPath(filePath)
            Return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function



End Class
