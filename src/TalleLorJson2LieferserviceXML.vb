Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports IntraSell_DLL
Imports IntraSell_Net_Base.dsExterneDaten
Imports IntraSell_Net_Base.ModuleGlobal
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Konvertiert TalleLor JSON Daten nach XML
''' </summary>
Public Class TalleLorJson2LieferserviceXML
    ''' <summary>
    ''' XML paths already handled by this instance. Repeat calls for the same order return Nothing
    ''' instead of a path.
    ''' </summary>
    Private geladeneDataien As New List(Of String)

    ''' <summary>
    ''' A top-level object with "data" is treated as a list of orders, and anything else as a single
    ''' order. Each ConvertOrder result is added, including Nothing for skipped or failed orders. On
    ''' a read or parse error the list built so far is returned.
    ''' </summary>
    Public Function Convert(targetFolder As String, inputJSONFile As String, system As Systems) As List(Of String)
        ' Ergebnisliste
        Dim result As New List(Of String)

        Try
            Dim jsonData As String = File.ReadAllText(inputJSONFile)

            ' Enthält die Datei ein Datenfeld?
            If CType(JsonConvert.DeserializeObject(jsonData), JObject).ContainsKey("data") Then
                Dim tmp = CType(JsonConvert.DeserializeObject(jsonData), JObject)

                Dim orders = tmp("data")
                For Each order In orders
                    Dim createdFile As String = Me.ConvertOrder(targetFolder, order, system)
                    result.Add(createdFile)
                Next
            Else
                Dim order = CType(JsonConvert.DeserializeObject(jsonData), JObject)
                Dim createdFile As String = Me.ConvertOrder(targetFolder, order, system)
                result.Add(createdFile)
            End If

        Catch ex As Exception
            ModuleLog.WriteLog(String.Format("{0} Fehler beim Lesen der Datei: {1}", system, ex.Message))
            Call ModuleLog.WriteLog(String.Format("{0} ", system) & ex.StackTrace)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Konvertiert eine bestimmte Bestellung
    ''' </summary>
    ''' <param name="targetFolder"></param>
    ''' <param name="order"></param>
    ''' <param name="system"></param>
    ''' <returns></returns>
    Public Function ConvertOrder(targetFolder As String, order As JObject, system As Systems) As String
        ' Fills empty_lieferservice_template.xml, read from the working directory, and writes it
        ' as <id>.xml in the target folder. Returns that path, or Nothing for an invalid id, a
        ' repeat or an error.
        Try
            ModuleLog.WriteLog(String.Format("{0} convert JSON to file in {1}", system, targetFolder))

            ' Ordner kontrollieren
            If Not targetFolder.EndsWith("\") Then targetFolder &= "\"

            Dim deliveryID = order("id").ToString
            ' The id becomes part of file names, so an empty id or one with characters not allowed
            ' in file names is rejected.
            If String.IsNullOrEmpty(deliveryID) OrElse deliveryID.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
                ModuleLog.WriteLog(String.Format("{0} Ungültige Bestell-ID: {1}", system, deliveryID))
                Return Nothing
            End If
            Dim targetFileXML As String = targetFolder & deliveryID & ".xml"
            Dim targetFileDebug As String = targetFolder & deliveryID & ".json.debug"

            ' Store original order JSON to debug file
            Call FolderUtil.KopieSpeichernVonJson(targetFileDebug, order)

            ' The debug copy is written on every call, but the XML only on the first call per
            ' instance. The path is recorded before conversion, so an order whose conversion
            ' throws is not attempted again by this instance.
            If Not geladeneDataien.Contains(targetFileXML) Then
                geladeneDataien.Add(targetFileXML)
                Dim template As String = File.ReadAllText("empty_lieferservice_template.xml")
                template = template.Replace("@restaurantid", CStr(order("branch_id")))

                template = template.Replace("@newcustomer", "true")
                template = template.Replace("@source", "admin.TalleLor.at")

                ' "cod" in any letter case becomes "Bar", and other methods pass through
                ' unchanged. Only "cod" counts as not electronically paid, written as "True" or
                ' "False".
                template = template.Replace("@paymentmethod", MapPaymentMethod(order("payment_method")))
                template = template.Replace("@paysexact", "true")
                template = template.Replace("@alternativeamount", "0")
                template = template.Replace("@electronicallypaid", (CStr(order("payment_method")).ToLower <> "cod").ToString)

                ' Kunde
                template = template.Replace("@customerbusinessname", "")
                ' The single user name fills both customer name and last name, and the first name
                ' stays empty.
                template = template.Replace("@customername", CStr(order("username")))
                template = template.Replace("@firstname", "")
                template = template.Replace("@lastname", CStr(order("username")))
                template = template.Replace("@customertelephone", CStr(order("user_mobile")))
                template = template.Replace("@email", CStr(order("user_email")))

                ' Adresse
                template = template.Replace("@street", CStr(order("address")))
                template = template.Replace("@housenumber", "")
                template = template.Replace("@postcode", "")
                template = template.Replace("@deliveryarea", "")
                template = template.Replace("@city", "")
                template = template.Replace("@entrance", "")
                template = template.Replace("@stock", "")
                template = template.Replace("@door", "")

                ' Notizen
                template = template.Replace("@customerremarks", CStr(order("notes")))
                template = template.Replace("@serviceFee", CStr(order("serviceFee")))

                Dim sbProducts As New StringBuilder
                ' Item Schleife
                For Each item In order("order_items")
                    ' Fragments are built per item. Names go into CDATA sections, while ids,
                    ' quantities and prices are inserted as plain text.
                    Dim productXML As String = "<product>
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
                    Dim product_categoryname As String = "TalleLor"
                    productXML = productXML.Replace("@product_categoryname", product_categoryname)
                    productXML = productXML.Replace("@product_productid", CStr(item.Item("product_id")))
                    productXML = productXML.Replace("@product_name", CStr(item.Item("product_name")))
                    productXML = productXML.Replace("@product_number", CStr(item.Item("quantity")))
                    productXML = productXML.Replace("@product_price", CStr(item.Item("price")))

                    ' sidedishesinfo
                    Dim sbSidishes As New StringBuilder
                    ' Items without an "add_ons" key get an empty sidedishesinfo.
                    If item.Item("add_ons") IsNot Nothing Then
                        For Each sideDish In item.Item("add_ons")
                            Dim sidedishXML = "  <sidedish>
    <id>@sidedish_id</id>
    <count>@sidedish_count</count>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"
                            sidedishXML = sidedishXML.Replace("@sidedish_id", CStr(sideDish.Item("id")))
                            sidedishXML = sidedishXML.Replace("@sidedish_count", CStr(sideDish.Item("qty")))
                            sidedishXML = sidedishXML.Replace("@sidedish_name", CStr(sideDish.Item("title")))
                            sidedishXML = sidedishXML.Replace("@sidedish_price", CStr(sideDish.Item("price")))

                            sbSidishes.Append(sidedishXML)
                        Next
                    End If
                    productXML = productXML.Replace("@sidedishes", sbSidishes.ToString)
                    sbProducts.Append(productXML)
                Next

                template = template.Replace("@products", sbProducts.ToString)

                ' Kasse
                template = template.Replace("@subtotal", CStr(order("total")))
                template = template.Replace("@deliverycosts", CStr(order("delivery_charge")))
                ' '@totalDiscount' must be replaced before '@total', because Replace changes every
                ' occurrence and would otherwise leave the total followed by "Discount". For the
                ' same reason '@delivery' comes after '@deliveryarea', '@deliverycosts' and
                ' '@deliverytime'.
                template = template.Replace("@totalDiscount", 0)
                template = template.Replace("@total", CStr(order("final_total")))

                ' For self pick-up (any value other than "0") self_pickup_time is used, otherwise
                ' delivery_time if present. If neither applies or conversion fails, the current
                ' time is kept. Finally always replaces the placeholder.
                Dim deliveryTime As DateTime = DateTime.Now
                Try
                    If order("is_self_pick_up").ToString <> "0" OrElse Not FunctionsDB.IsNull(order("delivery_time")) Then

                        If order("is_self_pick_up").ToString <> "0" Then
                            deliveryTime = order("self_pickup_time")
                        Else
                            deliveryTime = order("delivery_time")
                        End If

                    End If
                Catch ex As Exception
                Finally
                    ' ToLocalTime treats an unspecified-kind value as UTC, so a parsed time
                    ' without an offset is shifted by the local offset. DateTime.Now stays
                    ' unchanged. The text uses the current culture's format.
                    template = template.Replace("@deliverytime", deliveryTime.ToLocalTime.ToString)
                End Try
                Dim orderDate As DateTime = DateTime.Now
                Try
                    orderDate = order("date_added")
                Catch ex As Exception
                Finally
                    template = template.Replace("@orderdate", orderDate.ToLocalTime.ToString)
                End Try

                Try
                    ' '@delivery' becomes "True" for delivery and "False" for self pick-up. If
                    ' reading the flag fails, the placeholder stays in the output.
                    Dim delivery As Boolean = order("is_self_pick_up").ToString <> "0"
                    template = template.Replace("@delivery", Not delivery)
                Catch ex As Exception

                End Try


                ' An existing file is not overwritten, but its path is still returned.
                If Not File.Exists(targetFileXML) Then
                    Call ModuleLog.WriteLog("Lieferservice POSAPI Create File " & targetFileXML)
                    File.WriteAllText(targetFileXML, template)
                Else
                    Call ModuleLog.WriteLog("File exists " & targetFileXML)
                End If
                Return targetFileXML
            End If

        Catch ex As Exception
            ModuleLog.WriteLog(system & " Fehler beim Lesen der Datei " & ex.Message)
            Call ModuleLog.WriteLog(system & " " & ex.StackTrace)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Compares case-insensitively, so "COD" also maps to "Bar".
    ''' </summary>
    Private Function MapPaymentMethod(paymentMethod As String) As String
        If paymentMethod.ToLower = "cod" Then
            Return "Bar"
        Else
            Return paymentMethod
        End If
    End Function
End Class
