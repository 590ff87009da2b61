Imports System.IO
Imports System.Net
Imports System.Text
Imports IntraSell_DLL
Imports Newtonsoft.Json.Linq

Public Class AProSettings
	Public Property ApiUrl As String
	Public Property ApiKey As String
	Public Property FolderIn As String
End Class

Public Class AProClient
	''' <summary>
	''' Sets the process-wide protocol to TLS 1.2, then returns a fresh client with UTF-8 encoding
	''' and the API key header. Because every caller gets its own client, headers added afterwards,
	''' such as Content-Type in SendOrderStatus, stay on that one client.
	''' </summary>
	Public Function GetWebClient(settings As AProSettings) As WebClient
		ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
		Dim aClient = New WebClient()
		aClient.Encoding = Encoding.UTF8
		aClient.Headers("x-api-key") = settings.ApiKey
		Return aClient
	End Function

	''' <summary>
	''' Reads the three keys through ClassSettings on every call, so SendOrderStatus picks up the
	''' current configuration each time it runs.
	''' </summary>
	Public Function LoadSettings() As AProSettings
		Dim cs As New ClassSettings
		Return New AProSettings With {
			.ApiKey = cs.Read("APro_api_key"),
			.ApiUrl = cs.Read("APro_api_url"), .FolderIn = cs.Read("APro_in")
		}
	End Function

	''' <summary>
	''' Informiert Apro über die Dauer
	''' deprecated
	''' </summary>
	''' <param name="orderID"></param>
	''' <returns></returns>
	Public Function SendOrderStatus(orderID As String, minuten As String, Optional Status As String = "NEU") As String
		' All failures, network errors included, are caught and returned as text starting with
		' "SendOrderStatus Fehler :". Callers never see an exception; they get that text, an
		' "SendOrderStatus OK." text, or Nothing.
		Try
			ModuleLog.WriteLog("SendOrderStatus orderID: " & orderID & " Info: " & minuten & " Status: " & Status)
			Dim min = 0
			' Non-numeric input leaves min at 0. A numeric string too large for Integer makes CInt
			' throw; the empty Catch swallows it, min stays 0, and nothing is sent.
			If IsNumeric(minuten) Then
				Try
					min = CInt(minuten)
				Catch ex As Exception

				End Try
			End If

			If min <= 0 Then
				ModuleLog.WriteLog("SendOrderStatus wird nicht geschickt, weil min<=0 ")
				Return Nothing
			End If

			Dim settings = LoadSettings()

			Dim aClient = GetWebClient(settings)

			' URL derivation example: a configured ".../orders/state/pending" with orderID "A17"
			' becomes ".../orders/{orderId}/state" and then ".../orders/A17/state". The second
			' Replace also fills any "{orderId}" already present in the configured URL; @Min and
			' @Reply change the URL only if it contains them.
			Dim url As String = settings.ApiUrl
			url = url.Replace("state/pending", "{orderId}/state")
			url = url.Replace("{orderId}", orderID)
			If min > 0 Then
				' Wenn angegeben, dann einsetzen
				url = url.Replace("@Min", min.ToString)
			Else
				' Wenn nicht, dann löschen
				url = url.Replace("&m=@Min%20Minuten", "")
			End If
			url = url.Replace("@Reply", "Accepted")
			ModuleLog.WriteLog("Call " & url)

			' Muss mit Post versendet werden
			aClient.Headers("Content-Type") = "application/json"

			' The status is sent as a POST with an empty JSON object as body.
			Dim resp As String = aClient.UploadString(url, "POST", "{}")

			resp = "SendOrderStatus OK. Response: " & resp
			ModuleLog.WriteLog(resp)

			Return resp
		Catch ex As Exception
			Dim s As String
			s = "SendOrderStatus Fehler :" & ex.Message
			ModuleLog.WriteLog(s)
			Return s
		End Try


	End Function
	''' <summary>
	''' Issues a GET on ApiUrl exactly as configured and returns the raw body. Download errors are
	''' not caught here and reach the awaiting caller.
	''' </summary>
	Public Async Function GetOrdersAsync(settings As AProSettings) As Task(Of String)


		Dim aClient = GetWebClient(settings)


		ModuleLog.WriteLog("APro call " & settings.ApiUrl)
		Return Await aClient.DownloadStringTaskAsync(settings.ApiUrl)
	End Function

	Public Async Function GetOrderAsFileAsync(settings As AProSettings) As Task(Of String)
		Dim resp = Await GetOrdersAsync(settings)
		' The body is kept only if it contains "orderID". Otherwise Nothing is returned and no
		' file is written. The file name is relative, so it lands in the current working directory
		' and is overwritten on each call.
		If resp.Contains("orderID") Then
			Dim name As String = "apro_tmp.json"
			System.IO.File.WriteAllText(name, resp)
			Return name
		End If
		Return Nothing
	End Function

End Class

Public Class AProToLieferservice : Implements IConverter

	''' <summary>
	''' Holds target paths already handled by this instance. An order repeated in the same input, or
	''' in a later call on the same instance, is skipped before any XML is built.
	''' </summary>
	Public geladeneDataien As List(Of String)

	Sub New()
		Me.geladeneDataien = New List(Of String)

	End Sub

	''' <summary>
	''' Each order in the JSON array fills the template by plain string replacement, and each new
	''' file is written as &lt;orderID&gt;.xml. Replace substitutes every occurrence and leaves
	''' nothing to fill afterwards, so the first value written for a placeholder wins. Any exception
	''' ends the whole loop; the files written so far are still returned.
	''' </summary>
	Function Convert(targetFolder As String, inputJSONFilename As String, throwErros As Boolean) As List(Of String) Implements IConverter.Convert
		Dim result As New List(Of String)

		Try
			ModuleLog.WriteLog("APro convert JSON to files in " & targetFolder)
			Dim response As String
			response = File.ReadAllText(inputJSONFilename)
			' Json-String an Objekt übergeben
			Dim jsonObject As JArray = Newtonsoft.Json.JsonConvert.DeserializeObject(Of JArray)(response)

			' Durchlaufen aller Bestellungen
			For Each order As JObject In jsonObject
				' Definiert eine XML-Datei zur Befüllung
				Dim xml As String = File.ReadAllText("empty_lieferservice_template.xml")
				' If an order lacks orderID, the ToString call throws and processing of the
				' remaining orders stops in the outer Catch.
				Dim ordernumber = order("orderID").ToString()

				Dim f = targetFolder + "\" + ordernumber + ".xml"

				' Example: targetFolder "C:\in" with orderID "..\x" resolves to "C:\x.xml", which
				' lies outside "C:\in\". Such an order is logged and skipped.
				If Not LiegtImOrdner(targetFolder, f) Then
					ModuleLog.WriteLog("APro ungueltige Bestellnummer " & ordernumber)
					Continue For
				End If

				' Json in Ordner Speichern
				FolderUtil.KopieSpeichern(inputJSONFilename, f)

				If Not Me.geladeneDataien.Contains(f) Then
					Me.geladeneDataien.Add(f)

					' Befüllen von "restaurantid"
					xml = xml.Replace("@restaurantid", CType(order("locationName"), String))
					' Befüllen der Bestellnummer "code"
					xml = xml.Replace("@code", ordernumber)
					' Übergibt Wert an "newcustomer" zur Erstellung von Kunden
					xml = xml.Replace("@newcustomer", "true")
					' Befüllen der Bestellquelle "source"
					xml = xml.Replace("@source", CType(order("metaData")("appDetails")("appName"), String))
					Dim notes = CType(order("note"), String)

					' Befüllen der Kundenhinweise "customerremarks"
					xml = xml.Replace("@customerremarks", CType(order("note"), String)?.Replace("]]>", "]]]]><![CDATA[>"))
					' Prüfen auf Zahlung "paymentreference" und "paymentmethod"
					If CBool(order("hasPaymentDetails")) Then
						' When payment details exist, both placeholders receive the same string.
						' The note-based rules below then find no @paymentmethod left to fill.
						xml = xml.Replace("@paymentreference", CType(order("paymentDetails"), String))
						' Befüllen der Zahlungsart "paymentomethod"
						xml = xml.Replace("@paymentmethod", CType(order("paymentDetails"), String))
					Else
						xml = xml.Replace("@paymentreference", "APro")
					End If
					' Befüllen von "paymentomethod", sowie "electronicallypaid"
					If Not notes Is Nothing Then
						' Boolean.ToString gives "True" or "False". A note containing both phrases
						' gets "Bar", because that replacement runs first.
						xml = xml.Replace("@electronicallypaid", notes.Contains("BEREITS BEZAHLT").ToString)
						If notes.Contains("NICHT BEZAHLT") Then
							xml = xml.Replace("@paymentmethod", "Bar")
						End If
						If notes.Contains("BEREITS BEZAHLT") Then
							xml = xml.Replace("@paymentmethod", "APro Online")
						End If

					End If

					xml = xml.Replace("@paysexact", "false")
					xml = xml.Replace("@alternativeamount", "0")
					' "firstname" sowie "lastname" aus "nickname"
					If CBool(order("hasNickname")) Then
						Dim nickname As String = CType(order("nickname"), String)
						xml = xml.Replace("@customerbusinessname", "")
						xml = xml.Replace("@customername", nickname)
						xml = xml.Replace("@firstname", "")
						xml = xml.Replace("@lastname", nickname)
					End If
					' Befüllen von "customertelephone" ( braucht man nicht aber kann leer sein befüllen
					If Len(CType(order("telephone"), String)) > 0 Then
						xml = xml.Replace("@customertelephone", CType(order("telephone"), String))
					End If

					' Befüllen der Email
					xml = xml.Replace("@email", "")
					If (order("address").HasValues) Then
						Dim address As JToken = order("address")
						' Befüllen von "customer"
						xml = xml.Replace("@customerbusinessname", CType(address("Company"), String))
						xml = xml.Replace("@customername", CType(address("LastName"), String))
						xml = xml.Replace("@firstname", CType(address("FirstName"), String))
						xml = xml.Replace("@lastname", CType(address("LastName"), String))
						' Befüllen von "customertelephone"
						xml = xml.Replace("@customertelephone", CType(address("PhoneNo"), String))
						' Befüllen der Adressdaten im XML
						'  Street,Location ,floor:
						xml = xml.Replace("@street", CType(address("Street"), String))
						xml = xml.Replace("@housenumber", CType(address("LocationInfo"), String))
						xml = xml.Replace("@postcode", CType(address("Zip"), String))
						xml = xml.Replace("@deliveryarea", CType(address("name"), String))
						xml = xml.Replace("@city", CType(address("City"), String))
						xml = xml.Replace("@entrance", "")
						xml = xml.Replace("@stock", "")
						xml = xml.Replace("@door", "")
					ElseIf Not order("formattedAddress") Is Nothing Then

						' OLD Style
						Dim formattedAddress = CType(order("formattedAddress"), String)

						If Not formattedAddress Is Nothing Then
							xml = xml.Replace("@street", CType(order("formattedAddress"), String))

							xml = xml.Replace("@housenumber", "")

							' Old-style example: "Hauptstr. 1" & vbCr & "1010 Wien" gives parts(1)
							' "1010 Wien", then postcode "1010" and city "Wien". Only the first
							' word after the postcode is used as city. A single-line address
							' throws inside the Try, and both fields are blanked below.
							Dim addressparts = formattedAddress.Split(vbCr)
							Try
								Dim postcode = addressparts(1).Trim.Split(" "c)(0)
								xml = xml.Replace("@postcode", postcode)
								Dim city = addressparts(1).Trim.Split(" "c)(1)
								xml = xml.Replace("@city", city)
							Catch ex As Exception

							End Try
						End If

						xml = xml.Replace("@postcode", "")
						xml = xml.Replace("@deliveryarea", "")
						xml = xml.Replace("@city", "")
						xml = xml.Replace("@entrance", "")
						xml = xml.Replace("@stock", "")
						xml = xml.Replace("@door", "")

					End If
					' Final blanking of the address placeholders, whichever branch ran or if
					' neither did.
					xml = xml.Replace("@street", "")
					xml = xml.Replace("@housenumber", "")
					xml = xml.Replace("@postcode", "")
					xml = xml.Replace("@deliveryarea", "")
					xml = xml.Replace("@city", "")

					' Befüllen des Datums der Bestellung "orderdate"

					Dim d = DateTime.Now

					Try
						' If the conversion fails, the order date stays at the current local time.
						d = DateTimeUtils.TimestampToDate(order("dateTime"))
					Catch ex As Exception
						ModuleLog.WriteLog("Cannot parse date" & ex.Message)
					End Try

					xml = xml.Replace("@orderdate", d.ToString())

					Try
						' "0" means as soon as possible. Any other value is converted and moved
						' back two hours, e.g. 14:30 becomes 12:30. A missing preOrderTime throws
						' on ToString; it is logged and @deliverytime stays unreplaced.
						If order("preOrderTime").ToString = "0" Then
							' falls 0, dann ASAP
							xml = xml.Replace("@deliverytime", "ASAP")
						Else
							Dim t = DateTimeUtils.TimestampToDate(order("preOrderTime"))
							t = t.AddHours(-2)
							xml = xml.Replace("@deliverytime", t.ToString)
						End If
					Catch ex As Exception
						ModuleLog.WriteLog("Cannot set deliverytime" & ex.Message)
					End Try

					' Prüfung "takeaway" oder "delivery"
					Dim lieferoption = (IIf(order("takeaway"), "Abholung", "Zustellung")).ToString()
					' Abholung = Takeaway = 4
					' Zustellung  = delivery = 8
					If CType(order("orderType"), Integer) = 4 Then
						lieferoption = "Abholung"
					End If
					If CType(order("orderType"), Integer) = 8 Then
						lieferoption = "Zustellung"
					End If

					xml = xml.Replace("@deliverycosts", "0")
					' @delivery must be replaced after @deliverycosts, @deliverytime and
					' @deliveryarea. It is a prefix of each, and replacing it first would corrupt
					' those placeholders.
					xml = xml.Replace("@delivery", lieferoption)


					' Befüllen der Produkte etc.
					' beginnen mit einem Leerstring

					Dim strProductList2 As String = ""
					' Produkte und Beilagen befüllen
					For Each entry As JToken In order("entries")
						' The category defaults to the text of Systems.apro. It becomes "Pizza"
						' when the product name contains "pizza" in any letter case.
						Dim category = Systems.apro.ToString
						Dim productname = CType(entry("productName"), String)
						If productname.ToLower.Contains("pizza") Then
							' Pizza erkennen
							category = "Pizza"
						End If
						Dim productnode = Template.DEFAULT_PRODUCT_NODE_WITH_SIDEDISHES
						productnode = productnode.Replace("@product_productid", CType(entry("productID"), String))
						productnode = productnode.Replace("@product_number", CType(entry("amount"), String))
						' The name and the entry note are joined with no separator, e.g.
						' "Margherita" and "scharf" give "Margheritascharf". A missing note leaves
						' just the name.
						productnode = productnode.Replace("@product_name", CType(entry("productName"), String) & CType(entry("note"), String))

						'  EINEN PRODUKT DATENSATZ MIT QUANTITÄT hinzufügen
						productnode = productnode.Replace("@product_price", CType(entry("price"), String))
						productnode = productnode.Replace("@product_categoryname", category)

						Dim sidedishlist As String = ""
						If Not entry("features") Is Nothing Then
							For Each sidedish In entry("features")
								Dim sidedishnode = Template.SIDEDISHES_NODE
								sidedishnode = sidedishnode.Replace("@sidedish_id", CType(sidedish("id"), String))
								' Each side dish is named "feature:value", and the nodes are
								' concatenated in input order.
								Dim sidedishname As String = CType(sidedish("feature"), String) & ":" & CType(sidedish("value"), String)
								sidedishnode = sidedishnode.Replace("@sidedish_name", sidedishname)
								sidedishnode = sidedishnode.Replace("@sidedish_price", CType(sidedish("price"), String))
								sidedishlist = sidedishlist & sidedishnode

							Next
						End If


						' Zugriff auf Beilagen innerhalb "features"
						productnode = productnode.Replace("@sidedishes", sidedishlist)

						strProductList2 = strProductList2 & productnode

					Next

					xml = xml.Replace("@products", strProductList2)
					' Befüllen von "subtotal" und "total"
					xml = xml.Replace("@subtotal", CType(order("totalPrice"), String))
					' The Integer 0 is converted to the string "0". This must run before @total is
					' replaced, or "@totalDiscount" would become the total followed by "Discount".
					xml = xml.Replace("@totalDiscount", 0)
					xml = xml.Replace("@total", CType(order("totalPrice"), String))
					xml = xml.Replace("@serviceFee", "")

					' Entfernen des Comment-Knotens
					xml = xml.Replace(Template.COMMENT_NODE, "")

					' An existing file is never overwritten and is not returned. Its path is
					' already in geladeneDataien, so this instance does not try it again.
					If Not File.Exists(f) Then
						ModuleLog.WriteLog("APro Create File " & f)

						System.IO.File.WriteAllText(f, xml)

						result.Add(f)
					Else
						ModuleLog.WriteLog("File exists " & f)

					End If
				End If

			Next
		Catch ex As Exception
			ModuleLog.WriteLog("APro Fehler beim Lesen der Datei " & ex.Message)
			ModuleLog.WriteLog("APro " & ex.StackTrace)
		End Try

		Return result

	End Function

	''' <summary>
	''' GetFullPath resolves ".." segments before the prefix test. The trailing separator keeps
	''' "C:\in2\a.xml" from passing for folder "C:\in". The comparison ignores letter case.
	''' </summary>
	Private Shared Function LiegtImOrdner(folder As String, file As String) As Boolean
		Dim basis = Path.GetFullPath(folder & "\")
		If Not basis.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
			basis &= Path.DirectorySeparatorChar
		End If
		Return Path.GetFullPath(file).StartsWith(basis, StringComparison.OrdinalIgnoreCase)
	End Function


End Class
