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

  Private geladeneDataien As New List(Of String)

  ''' <summary>
  ''' Konvertierung der DeliveryHero JSON Datei in einsknotige Datei, für den Import in Lieferservice notwendig
  ''' </summary>
  ''' <param name="targetFolder"></param>
  ''' <param name="inputJSONFilename"></param>
  ''' <returns></returns>
  Public Function Convert(targetFolder As String, inputJSONFilename As String) As List(Of String)

    Dim res As New List(Of String)


    Try

      ModuleLog.WriteLog("DeliveryHero: Convert JSON to files in " & targetFolder)


      Dim json = System.IO.File.ReadAllText(inputJSONFilename)

      Dim obj As JObject = JsonConvert.DeserializeObject(json)


      Dim mglConfigXML = System.IO.File.ReadAllText("empty_lieferservice_template.xml")
      Dim uniqueID As String = obj("token").ToString

      If uniqueID.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
        ModuleLog.WriteLog("DeliveryHero: Ungültiger Token " & uniqueID)
        Return res
      End If


      Dim name As String = targetFolder + "\" + uniqueID + ".xml"

      If geladeneDataien.Contains(name) Then
        Return res
      End If



      'Restaurantintern ID des Kunden
      mglConfigXML = mglConfigXML.Replace("@restaurantid", CStr(obj("platformRestaurant")("id")))


      mglConfigXML = mglConfigXML.Replace("@newcustomer", "true")
      mglConfigXML = mglConfigXML.Replace("@source", CStr(obj("localInfo")("platform")))
      mglConfigXML = mglConfigXML.Replace("@code", CStr(obj("code")))


      If (obj("payment") IsNot Nothing) Then

        mglConfigXML = mglConfigXML.Replace("@paymentreference", CStr(obj("payment")("remoteCode")))

        mglConfigXML = mglConfigXML.Replace("@paymentmethod", CStr(obj("payment")("type")))

        If obj("payment")("requiredMoneyChange") <> "" Then
          mglConfigXML = mglConfigXML.Replace("@paysexact", "false")
        Else
          mglConfigXML = mglConfigXML.Replace("@paysexact", "true")
        End If

        mglConfigXML = mglConfigXML.Replace("@electronicallypaid", (obj("payment")("type") = "paid").ToString())
      End If

      mglConfigXML = mglConfigXML.Replace("@alternativeamount", "0")


      mglConfigXML = mglConfigXML.Replace("@customerbusinessname", "-")
      mglConfigXML = mglConfigXML.Replace("@customername", CStr(obj("customer")("lastName")))
      mglConfigXML = mglConfigXML.Replace("@firstname", CStr(obj("customer")("firstName")))
      mglConfigXML = mglConfigXML.Replace("@lastname", CStr(obj("customer")("lastName")))
      mglConfigXML = mglConfigXML.Replace("@customertelephone", CStr(obj("customer")("mobilePhone")))
      mglConfigXML = mglConfigXML.Replace("@email", CStr(obj("customer")("email")))


      Dim hatBestellAdresse As Boolean = True

      If TypeOf obj("delivery") Is JObject Then
        hatBestellAdresse = obj("delivery")("address") IsNot Nothing AndAlso obj("delivery")("address").Children().Any()
      Else
        hatBestellAdresse = False
      End If

      Dim adresseZusatzinfo As String = ""

      If hatBestellAdresse = True Then
        Dim adresse = obj("delivery")("address")
        mglConfigXML = mglConfigXML.Replace("@street", CStr(adresse("street")))
        mglConfigXML = mglConfigXML.Replace("@housenumber", CStr(adresse("number")))
        mglConfigXML = mglConfigXML.Replace("@postcode", CStr(adresse("postcode")))
        mglConfigXML = mglConfigXML.Replace("@deliveryarea", CStr(adresse("district"))) 'Stadtbezirk?
        mglConfigXML = mglConfigXML.Replace("@city", CStr(adresse("city")))
        mglConfigXML = mglConfigXML.Replace("@entrance", CStr(adresse("entrance")))
        mglConfigXML = mglConfigXML.Replace("@stock", CStr(adresse("floor")))
        mglConfigXML = mglConfigXML.Replace("@door", CStr(adresse("flatNumber")))
        adresseZusatzinfo = adresse("deliveryInstructions")
      Else
        mglConfigXML = mglConfigXML.Replace("@street", "")
        mglConfigXML = mglConfigXML.Replace("@housenumber", "")
        mglConfigXML = mglConfigXML.Replace("@postcode", "")
        mglConfigXML = mglConfigXML.Replace("@deliveryarea", "")
        mglConfigXML = mglConfigXML.Replace("@city", "")
        mglConfigXML = mglConfigXML.Replace("@entrance", "")
        mglConfigXML = mglConfigXML.Replace("@stock", "")
        mglConfigXML = mglConfigXML.Replace("@door", "")

      End If

      Dim zusatzinfo As String = obj("comments")("customerComment")

      If Not String.IsNullOrEmpty(adresseZusatzinfo) Then
        zusatzinfo = zusatzinfo & adresseZusatzinfo
      End If

      mglConfigXML = mglConfigXML.Replace("@customerremarks", zusatzinfo)


      Dim produkteXML As String = ""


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

        If (IsNumeric(item("quantity"))) Then
          produktXML = produktXML.Replace("@product_number", CStr(item("quantity")))
        Else
          produktXML = produktXML.Replace("@product_number", "1")
        End If


        If extrainfo <> "" Then
          produktXML = produktXML.Replace("@product_name", CStr(item("name")) & " (" & extrainfo & ")")
        Else
          produktXML = produktXML.Replace("@product_name", CStr(item("name")))
        End If

        produktXML = produktXML.Replace("@product_price", CStr(item("unitPrice")))
        produktXML = produktXML.Replace("@product_categoryname", CStr(item("categoryName")))

        Dim beilagenXML As String = ""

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

        produktXML = produktXML.Replace("@sidedishes", beilagenXML)

        produkteXML = produkteXML + produktXML
      Next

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
            rabattProduktXML = rabattProduktXML.Replace("@product_price", "-" & CStr(rabatt("amount")))
            rabattProduktXML = rabattProduktXML.Replace("@product_categoryname", Systems.mjam.ToString())
            produkteXML = produkteXML + rabattProduktXML
          End If


        Next
      End If

      mglConfigXML = mglConfigXML.Replace("@products", produkteXML)

      mglConfigXML = mglConfigXML.Replace("@subtotal", CStr(obj("price")("subTotal")))

      Dim lieferkostenItems = obj("price")("deliveryFees")

      Dim lieferkosten As Decimal = 0

      For Each lieferkostenItem In lieferkostenItems
        Dim lieferkostenValue As Decimal = Decimal.Parse(lieferkostenItem("value").ToString)
        lieferkosten = lieferkosten + lieferkostenValue
      Next

      mglConfigXML = mglConfigXML.Replace("@deliverycosts", lieferkosten)

      mglConfigXML = mglConfigXML.Replace("@totalDiscount", 0)
      mglConfigXML = mglConfigXML.Replace("@total", CStr(obj("price")("grandTotal")))

      If TypeOf obj("delivery") Is JObject Then
        Dim expectedDeliveryTime = TimestampToDate(obj("delivery")("expectedDeliveryTime"))
        mglConfigXML = mglConfigXML.Replace("@deliverytime", expectedDeliveryTime)
      ElseIf obj("pickup") IsNot Nothing Then
        Dim pickupTime = TimestampToDate(obj("pickup")("pickupTime"))
        mglConfigXML = mglConfigXML.Replace("@deliverytime", pickupTime)
      Else
        mglConfigXML = mglConfigXML.Replace("@deliverytime", "")
      End If

      Dim createdAtTime As DateTime = TimestampToDate(obj("createdAt"))
      mglConfigXML = mglConfigXML.Replace("@orderdate", createdAtTime)


      Dim abholung As Boolean = (obj("expeditionType").ToString() = "pickup")

      mglConfigXML = mglConfigXML.Replace("@delivery", Not abholung)

      res.Add(name)

      If Not File.Exists(name) Then
        ModuleLog.WriteLog("DeliveryHero: Create File " & name)
        IO.File.WriteAllText(name, mglConfigXML)
      Else
        ModuleLog.WriteLog("DeliveryHero: File exists " & name)
      End If
      geladeneDataien.Add(name)


    Catch ex As Exception
      ModuleLog.WriteLog("DeliveryHero: Fehler beim Lesen der Datei " & ex.Message)
      ModuleLog.WriteLog("DeliveryHero: " & ex.StackTrace)
    End Try

    Return res
  End Function

  Public Shared Function TimestampToDate(jToken As Object) As DateTime
    Return CDate(jToken).ToLocalTime
  End Function


End Class
