Imports Microsoft.VisualBasic
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports IntraSell_DLL

Imports ZalmeDor.DeliveryHero
Imports ZalmeDor.BradaVikOrderStatusMessage


''' <summary>
''' Umsetzung der JSON Datei der Bestellung in XML-Dateien für den Lieferservice
''' </summary>
Public Class ClassDeliveryHeroToLieferservice

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Holds the target paths already written or found by this instance. Any repeat of a token within
  ''' the same instance is skipped. A new instance starts empty, so then only the File.Exists check
  ''' stops an overwrite.
  ''' </summary>
  Private geladeneDataien As New List(Of String)

  ''' <summary>
  ''' Konvertierung der DeliveryHero JSON Datei in einsknotige Datei, für den Import in Lieferservice notwendig
  ''' </summary>
  ''' <param name="targetFolder"></param>
  ''' <param name="inputJSONFilename"></param>
  ''' <returns></returns>
  Public Function Convert(targetFolder As String, inputJSONFilename As String) As List(Of String)

    Dim res As New List(Of String)


    ' Any exception is logged with its stack trace, and the list is returned in the state it had
    ' reached. This covers a missing file, a missing JSON key or a failed cast. The list is empty
    ' unless the failure came after the path was added.
    Try

      ModuleLog.WriteLog("DeliveryHero: Convert JSON to files in " & targetFolder)


      Dim json = System.IO.File.ReadAllText(inputJSONFilename)

      ' DeserializeObject returns a JObject for a JSON object. Any other top-level value fails the
      ' implicit cast and ends in the Catch.
      Dim obj As JObject = JsonConvert.DeserializeObject(json)


      ' The template is read from a path relative to the working directory. Every field is then
      ' filled by plain text replacement of its @ placeholder.
      Dim template = System.IO.File.ReadAllText("empty_lieferservice_template.xml")
      Dim uniqueID As String = obj("token").ToString

      ' The token becomes the file name, so a token with characters a file name cannot hold is
      ' rejected and an empty list is returned.
      If uniqueID.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
        ModuleLog.WriteLog("DeliveryHero: Ungültiger Token " & uniqueID)
        Return res
      End If


      Dim name As String = targetFolder + "\" + uniqueID + ".xml"

      ' The order token alone decides the file name, so a token already handled by this instance
      ' returns an empty list before anything is written.
      If geladeneDataien.Contains(name) Then
        Return res
      End If



      'Restaurantintern ID des Kunden
      template = template.Replace("@restaurantid", CStr(obj("platformRestaurant")("id")))


      template = template.Replace("@newcustomer", "true")
      template = template.Replace("@source", CStr(obj("localInfo")("platform")))
      template = template.Replace("@code", CStr(obj("code")))


      ' Without a payment object, the payment placeholders stay in the output unreplaced.
      If (obj("payment") IsNot Nothing) Then

        template = template.Replace("@paymentreference", CStr(obj("payment")("remoteCode")))

        template = template.Replace("@paymentmethod", CStr(obj("payment")("type")))

        ' A non-empty requiredMoneyChange means the customer needs change. For example, "50" gives
        ' paysexact false, and an empty value gives true.
        If obj("payment")("requiredMoneyChange") <> "" Then
          template = template.Replace("@paysexact", "false")
        Else
          template = template.Replace("@paysexact", "true")
        End If

        ' Boolean.ToString writes "True" or "False", with a capital letter.
        template = template.Replace("@electronicallypaid", (obj("payment")("type") = "paid").ToString())
      End If

      template = template.Replace("@alternativeamount", "0")


      template = template.Replace("@customerbusinessname", "-")
      template = template.Replace("@customername", CStr(obj("customer")("lastName")))
      template = template.Replace("@firstname", CStr(obj("customer")("firstName")))
      template = template.Replace("@lastname", CStr(obj("customer")("lastName")))
      template = template.Replace("@customertelephone", CStr(obj("customer")("mobilePhone")))
      template = template.Replace("@email", CStr(obj("customer")("email")))


      Dim hatBestellAdresse As Boolean = True

      ' A delivery address counts only if delivery is a JSON object whose address has at least one
      ' property. For example, "address": {} or a null delivery value lead to the blank branch.
      If TypeOf obj("delivery") Is JObject Then
        hatBestellAdresse = obj("delivery")("address") IsNot Nothing AndAlso obj("delivery")("address").Children().Any()
      Else
        hatBestellAdresse = False
      End If

      Dim adresseZusatzinfo As String = ""

      If hatBestellAdresse = True Then
        Dim adresse = obj("delivery")("address")
        template = template.Replace("@street", CStr(adresse("street")))
        template = template.Replace("@housenumber", CStr(adresse("number")))
        template = template.Replace("@postcode", CStr(adresse("postcode")))
        template = template.Replace("@deliveryarea", CStr(adresse("district"))) 'Stadtbezirk?
        template = template.Replace("@city", CStr(adresse("city")))
        template = template.Replace("@entrance", CStr(adresse("entrance")))
        template = template.Replace("@stock", CStr(adresse("floor")))
        template = template.Replace("@door", CStr(adresse("flatNumber")))
        adresseZusatzinfo = adresse("deliveryInstructions")
      Else
        ' Every address placeholder is blanked so that none of them is left in the output.
        template = template.Replace("@street", "")
        template = template.Replace("@housenumber", "")
        template = template.Replace("@postcode", "")
        template = template.Replace("@deliveryarea", "")
        template = template.Replace("@city", "")
        template = template.Replace("@entrance", "")
        template = template.Replace("@stock", "")
        template = template.Replace("@door", "")

      End If

      Dim zusatzinfo As String = obj("comments")("customerComment")

      ' Delivery instructions from the address, when present, are appended to the customer
      ' comment.
      If Not String.IsNullOrEmpty(adresseZusatzinfo) Then
        zusatzinfo = zusatzinfo & adresseZusatzinfo
      End If

      template = template.Replace("@customerremarks", zusatzinfo)


      Dim produkteXML As String = ""


      ' Each product becomes one product element. The fragments are joined and then put into the
      ' template as a single block at @products.
      For Each item In obj("products")

        Dim produktXML As String = "<product>" & vbCrLf _
        & "<productid>@product_productid</productid>" & vbCrLf _
        & "<number>@product_number</number>" & vbCrLf _
        & "<name><![CDATA[@product_name]]></name>" & vbCrLf _
        & "<price>@product_price</price>" & vbCrLf _
        & "<categoryname><![CDATA[@product_categoryname]]></categoryname>" & vbCrLf _
        & "<sidedishesinfo>" & vbCrLf _
        & "@sidedishes" & vbCrLf _
        & "</sidedishesinfo>" & vbCrLf _
        & "</product>" & vbCrLf


        Dim extrainfo As String = item("comment")

        produktXML = produktXML.Replace("@product_productid", CStr(item("id")))

        ' A quantity that is missing or not numeric is written as 1.
        If (IsNumeric(item("quantity"))) Then
          produktXML = produktXML.Replace("@product_number", CStr(item("quantity")))
        Else
          produktXML = produktXML.Replace("@product_number", "1")
        End If


        ' A product comment goes into the name in parentheses. For example, "Pizza" with "no
        ' onions" becomes "Pizza (no onions)".
        If extrainfo <> "" Then
          produktXML = produktXML.Replace("@product_name", CStr(item("name")) & " (" & extrainfo & ")")
        Else
          produktXML = produktXML.Replace("@product_name", CStr(item("name")))
        End If

        produktXML = produktXML.Replace("@product_price", CStr(item("unitPrice")))
        produktXML = produktXML.Replace("@product_categoryname", CStr(item("categoryName")))

        Dim beilagenXML As String = ""

        ' Selected choices and then selected toppings both become sidedish entries with an empty
        ' id, in that order.
        If item("selectedChoices") IsNot Nothing Then

          For Each extraitem In item("selectedChoices")
            Dim beilagenProduktXML = "  <sidedish>" & vbCrLf _
              & "    <id></id>" & vbCrLf _
              & "    <name><![CDATA[@sidedish_name]]></name>" & vbCrLf _
              & "    <price>@sidedish_price</price>" & vbCrLf _
              & "  </sidedish>"
            beilagenProduktXML = beilagenProduktXML.Replace("@sidedish_name", CStr(extraitem("name")))
            beilagenProduktXML = beilagenProduktXML.Replace("@sidedish_price", CStr(extraitem("price")))
            beilagenXML = beilagenXML + beilagenProduktXML
          Next

        End If

        If item("selectedToppings") IsNot Nothing Then
          For Each extraitem In item("selectedToppings")



            Dim beilagenProduktXML = "  <sidedish>" & vbCrLf _
              & "    <id></id>" & vbCrLf _
              & "    <name><![CDATA[@sidedish_name]]></name>" & vbCrLf _
              & "    <price>@sidedish_price</price>" & vbCrLf _
              & "  </sidedish>"
            beilagenProduktXML = beilagenProduktXML.Replace("@sidedish_name", CStr(extraitem("name")))
            beilagenProduktXML = beilagenProduktXML.Replace("@sidedish_price", CStr(extraitem("price")))
            beilagenXML = beilagenXML + beilagenProduktXML
          Next
        End If

        ' The product's placeholders were all replaced before this point, so only the finished
        ' side dishes go into @sidedishes.
        produktXML = produktXML.Replace("@sidedishes", beilagenXML)

        produkteXML = produkteXML + produktXML
      Next

      ' Every discount except the one skipped below is added as an extra product line with a
      ' negative price.
      Dim rabatte = obj("discounts")


      If rabatte IsNot Nothing Then

        For Each rabatt In rabatte


          Dim rabattProduktXML = "<product>" & vbCrLf _
          & "  <productid>@product_productid</productid>" & vbCrLf _
          & "  <number>@product_number</number>" & vbCrLf _
          & "  <name><![CDATA[@product_name]]></name>" & vbCrLf _
          & "  <price>@product_price</price>" & vbCrLf _
          & "  <categoryname><![CDATA[@product_categoryname]]></categoryname>" & vbCrLf _
          & "</product>" & vbCrLf

          Dim rabattBez As String = rabatt("name")

          If rabattBez = "Delivery Fee Discount" Then
            ' Enthalten in deliverycosts
          Else
            rabattProduktXML = rabattProduktXML.Replace("@product_productid", rabattBez)
            rabattProduktXML = rabattProduktXML.Replace("@product_number", 1)
            rabattProduktXML = rabattProduktXML.Replace("@product_name", rabattBez)
            ' The amount is negated by text prefixing. For example, an amount of 3 is written as
            ' -3.
            rabattProduktXML = rabattProduktXML.Replace("@product_price", "-" & CStr(rabatt("amount")))
            ' The category is the text of the Systems.mjam enum member.
            rabattProduktXML = rabattProduktXML.Replace("@product_categoryname", Systems.mjam.ToString())
            produkteXML = produkteXML + rabattProduktXML
          End If


        Next
      End If

      template = template.Replace("@products", produkteXML)

      template = template.Replace("@subtotal", CStr(obj("price")("subTotal")))

      ' All delivery fee values are added up. For example, fees of 2 and 1 give 3 at
      ' @deliverycosts.
      Dim lieferkostenItems = obj("price")("deliveryFees")

      Dim lieferkosten As Decimal = 0

      For Each lieferkostenItem In lieferkostenItems
        Dim lieferkostenValue As Decimal = Decimal.Parse(lieferkostenItem("value").ToString)
        lieferkosten = lieferkosten + lieferkostenValue
      Next

      ' The Decimal total is turned into text implicitly, using the current culture.
      template = template.Replace("@deliverycosts", lieferkosten)

      ' @totalDiscount has to be replaced before @total. Otherwise the shorter placeholder would
      ' also match the start of the longer one.
      template = template.Replace("@totalDiscount", 0)
      template = template.Replace("@total", CStr(obj("price")("grandTotal")))

      ' A delivery order takes the expected delivery time, a pickup order takes the pickup time,
      ' and an order with neither leaves the field blank.
      If TypeOf obj("delivery") Is JObject Then
        Dim expectedDeliveryTime = TimestampToDate(obj("delivery")("expectedDeliveryTime"))
        template = template.Replace("@deliverytime", expectedDeliveryTime)
      ElseIf obj("pickup") IsNot Nothing Then
        Dim pickupTime = TimestampToDate(obj("pickup")("pickupTime"))
        template = template.Replace("@deliverytime", pickupTime)
      Else
        template = template.Replace("@deliverytime", "")
      End If

      Dim createdAtTime As DateTime = TimestampToDate(obj("createdAt"))
      ' The DateTime is written as text in the current culture's date format.
      template = template.Replace("@orderdate", createdAtTime)


      Dim abholung As Boolean = (obj("expeditionType").ToString() = "pickup")

      ' A pickup order gives "False", and any other expeditionType gives "True". This runs after
      ' @deliverytime, @deliveryarea and @deliverycosts are replaced, because @delivery is a
      ' prefix of each of them.
      template = template.Replace("@delivery", Not abholung)

      ' The path is returned even when the file already exists on disk; only the write is skipped
      ' then.
      res.Add(name)

      If Not File.Exists(name) Then
        ModuleLog.WriteLog("DeliveryHero: Create File " & name)
        IO.File.WriteAllText(name, template)
      Else
        ModuleLog.WriteLog("DeliveryHero: File exists " & name)
      End If
      ' Only reached after a successful write or exists check, so a failed write does not block a
      ' later retry.
      geladeneDataien.Add(name)


    Catch ex As Exception
      ModuleLog.WriteLog("DeliveryHero: Fehler beim Lesen der Datei " & ex.Message)
      ModuleLog.WriteLog("DeliveryHero: " & ex.StackTrace)
    End Try

    ' Holds one path on success and none on rejection, a repeat, or an error.
    Return res
  End Function

  ''' <summary>
  ''' Converts the JSON value to a DateTime and then to local time. ToLocalTime treats a value whose
  ''' kind is unspecified as UTC.
  ''' </summary>
  Public Shared Function TimestampToDate(jToken As Object) As DateTime
    Return CDate(jToken).ToLocalTime
  End Function


End Class
