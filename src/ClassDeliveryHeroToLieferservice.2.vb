Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports Newtonsoft.Json.Converters
Imports IntraSell.Controller
Imports IntraSell.Model
Imports IntraSell.Model.Settings
Imports IntraSell_DLL
Imports IntraSell

Public Class ClassDeliveryHeroToLieferservice
    Private geladeneDataien As New List(Of String)

    ''' <summary>
    ''' Returns the path of the XML file for the order, whether it was written now or already
    ''' existed. Any exception is only logged, and then the list is returned empty.
    ''' </summary>
    Public Function Convert(targetFolder As String, inputJSONFilename As String) As List(Of String)

        Dim erzeugteDateien As New List(Of String)

        Try

            ModuleLog.WriteLog("DeliveryHero: Convert JSON to files in " & targetFolder)

            Dim rawJson = File.ReadAllText(inputJSONFilename)
            Dim json As JObject = JsonConvert.DeserializeObject(rawJson)

            ' The template is read relative to the current working directory. Every "@name"
            ' placeholder in it is swapped by plain string Replace, so each occurrence of a
            ' placeholder is replaced.
            Dim template As String = File.ReadAllText("empty_lieferservice_template.xml")

            Dim token As String = json("token")
            Dim filename As String = targetFolder & "\" & token & ".xml"

            ' The token becomes part of the file name, so the full path must still lie inside the
            ' target folder. A token such as "..\x" resolves to the parent folder and is rejected
            ' here before anything is written.
            Dim baseFolder As String = Path.GetFullPath(targetFolder & "\")
            If Not Path.GetFullPath(filename).StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase) Then
                Throw New IOException("Invalid order token: " & token)
            End If

            ' The membership check runs on the instance's list of handled paths, not on the disk.
            ' A path can therefore be skipped here even if its file was later deleted.
            If Not geladeneDataien.Contains(filename) Then

                template = template.Replace("@restaurantid", json("platformRestaurant")("id"))
                template = template.Replace("@newcustomer", "true")
                template = template.Replace("@source", json("localInfo")("platform"))

                ' Without a payment object, the payment placeholders stay in the output
                ' unreplaced.
                If Not json("payment") Is Nothing Then
                    template = template.Replace("@paymentreference", json("payment")("remoteCode"))
                    template = template.Replace("@paymentmethod", json("payment")("type"))

                    ' A non-empty requiredMoneyChange means the customer needs change, so the
                    ' customer does not pay the exact amount.
                    If json("payment")("requiredMoneyChange") <> "" Then
                        template = template.Replace("@paysexact", "false")
                    Else
                        template = template.Replace("@paysexact", "true")
                    End If
                    ' The Boolean is turned into the text "True" or "False", with a capital
                    ' letter, unlike the lower-case literals used above.
                    template = template.Replace("@electronicallypaid", (json("payment")("type") = "paid"))
                End If

                template = template.Replace("@alternativeamount", "0")
                template = template.Replace("@customerbusinessname", "-")

                template = template.Replace("@customername", json("customer")("lastName"))
                template = template.Replace("@firstname", json("customer")("firstName"))
                template = template.Replace("@lastname", json("customer")("lastName"))

                template = template.Replace("@customertelephone", json("customer")("mobilePhone"))
                template = template.Replace("@email", json("customer")("email"))

                Dim liefern As Boolean = False
                ' The delivery value may be something other than an object, so its type is checked
                ' before any member is read.
                If TypeOf json("delivery") Is JObject Then
                    liefern = Not json("delivery")("address") Is Nothing
                End If

                ' An address object with no properties counts as a pickup, the same as a missing
                ' address.
                If liefern Then
                    ' Liefere
                    liefern = json("delivery")("address").Children().Any
                End If

                Dim adresseZusatzinfo As String = ""
                If liefern Then
                    Dim jsonAddress = json("delivery")("address")
                    template = template.Replace("@street", jsonAddress("street"))
                    template = template.Replace("@housenumber", jsonAddress("number"))
                    template = template.Replace("@postcode", jsonAddress("postcode"))
                    template = template.Replace("@deliveryarea", jsonAddress("district"))
                    template = template.Replace("@city", jsonAddress("city"))


                    template = template.Replace("@entrance", jsonAddress("entrance"))
                    template = template.Replace("@stock", jsonAddress("floor"))
                    template = template.Replace("@door", jsonAddress("flatNumber"))
                    ' The delivery instructions are held back and appended to the customer's
                    ' remarks further down.
                    adresseZusatzinfo = jsonAddress("deliveryInstructions")
                Else
                    ' Abholung
                    template = template.Replace("@street", "")
                    template = template.Replace("@housenumber", "")
                    template = template.Replace("@postcode", "")
                    template = template.Replace("@deliveryarea", "")
                    template = template.Replace("@city", "")
                    template = template.Replace("@entrance", "")
                    template = template.Replace("@stock", "")
                    template = template.Replace("@door", "")

                End If


                Dim customerremarks As String = json("comments")("customerComment")
                If Not String.IsNullOrEmpty(adresseZusatzinfo) Then
                    ' The text is joined directly, with no separator. For example, "Ring twice"
                    ' plus "2nd floor" gives "Ring twice2nd floor".
                    customerremarks &= adresseZusatzinfo
                End If


                template = template.Replace("@customerremarks", customerremarks)


                Dim products As String = ""
                ' Each product becomes one product element with its own sidedish list. All
                ' elements are collected into one string that replaces "@products".
                For Each jarticle In json("products")

                    Dim singleProduct As String = "<product>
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

                    Dim jcomment As String = jarticle("comment")

                    singleProduct = singleProduct.Replace("@product_productid", jarticle("id"))
                    ' A quantity that is missing or not numeric falls back to 1.
                    If IsNumeric(jarticle("quantity")) Then
                        singleProduct = singleProduct.Replace("@product_number", jarticle("quantity"))
                    Else
                        singleProduct = singleProduct.Replace("@product_number", "1")
                    End If

                    ' A product comment is shown in the name. For example, "Pizza" with the
                    ' comment "no onions" becomes "Pizza (no onions)".
                    If jcomment <> "" Then
                        singleProduct = singleProduct.Replace("@product_name", jarticle("name") & " (" & jcomment & ")")
                    Else
                        singleProduct = singleProduct.Replace("@product_name", jarticle("name"))
                    End If

                    singleProduct = singleProduct.Replace("@product_price", jarticle("unitPrice"))
                    singleProduct = singleProduct.Replace("@product_categoryname", jarticle("categoryName"))

                    ' SideDishes
                    Dim sidedishesList As String = ""
                    ' Choices and toppings are both written as sidedish entries with an empty id,
                    ' choices first.
                    If Not jarticle("selectedChoices") Is Nothing Then
                        For Each jSideDish In jarticle("selectedChoices")
                            Dim singleSidedish As String = "  <sidedish>
    <id></id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"
                            singleSidedish = singleSidedish.Replace("@sidedish_name", jSideDish("name"))
                            singleSidedish = singleSidedish.Replace("@sidedish_price", jSideDish("price"))
                            sidedishesList &= singleSidedish
                        Next
                    End If

                    If Not jarticle("selectedToppings") Is Nothing Then
                        For Each jSideDish In jarticle("selectedToppings")
                            Dim singleSidedish As String = "  <sidedish>
    <id></id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"
                            singleSidedish = singleSidedish.Replace("@sidedish_name", jSideDish("name"))
                            singleSidedish = singleSidedish.Replace("@sidedish_price", jSideDish("price"))
                            sidedishesList &= singleSidedish
                        Next
                    End If


                    singleProduct = singleProduct.Replace("@sidedishes", sidedishesList)
                    products &= singleProduct

                Next

                Dim jDiscounts = json("discounts")
                If Not jDiscounts Is Nothing Then
                    ' Each discount is added as an extra product line with quantity 1 and a
                    ' negative price. For example, an amount of 2.50 becomes "-2.50". The discount
                    ' name serves as both id and name.
                    For Each jdiscount In jDiscounts
                        Dim singleProduct As String = "<product>
  <productid>@product_productid</productid>
  <number>@product_number</number>
  <name><![CDATA[@product_name]]></name>
  <price>@product_price</price>
  <categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"
                        Dim name As String = jdiscount("name")
                        ' A discount named exactly "Delivery Fee Discount" is left out of the
                        ' product lines.
                        If name <> "Delivery Fee Discount" Then
                            singleProduct = singleProduct.Replace("@product_productid", name)
                            singleProduct = singleProduct.Replace("@product_number", 1)
                            singleProduct = singleProduct.Replace("@product_name", name)
                            singleProduct = singleProduct.Replace("@product_price", "-" & jdiscount("amount"))
                            singleProduct = singleProduct.Replace("@product_categoryname", Systems.mjam.ToString)
                            products &= singleProduct
                        End If

                    Next
                End If

                template = template.Replace("@products", products)

                template = template.Replace("@subtotal", json("price")("subTotal"))

                Dim jdeliverycosts = json("price")("deliveryFees")
                Dim deliverycosts As Decimal = 0
                ' All delivery fee values are added up into one total.
                For Each jdeliverycost In jdeliverycosts
                    deliverycosts += Decimal.Parse(jdeliverycost("value").ToString)
                Next
                ' The Decimal is converted to text using the current culture. Under a German
                ' culture, 2.5 is written as "2,5".
                template = template.Replace("@deliverycosts", deliverycosts)

                ' "@totalDiscount" has to be replaced before "@total". Otherwise "@total" would
                ' match the start of it and leave the text "Discount" behind.
                template = template.Replace("@totalDiscount", 0)
                template = template.Replace("@total", json("price")("grandTotal"))

                If TypeOf json("delivery") Is JObject Then
                    ' The expected delivery time is only read when delivery is an object.
                    ' Otherwise the placeholder is cleared.
                    Dim zeitl = TimestampToDate(json("delivery")("expectedDeliveryTime"))
                    template = template.Replace("@deliverytime", zeitl)
                Else
                    template = template.Replace("@deliverytime", "")
                End If

                Dim bestelldatum = TimestampToDate(json("createdAt"))
                template = template.Replace("@orderdate", bestelldatum)


                Dim abholung As Boolean = json("expeditionType").ToString() = "pickup"

                ' This runs after "@deliverycosts" and "@deliverytime" have been filled. Running
                ' it earlier would break those placeholders, because "@delivery" is their prefix.
                ' Only the expedition type "pickup" gives "False"; every other value gives "True".
                template = template.Replace("@delivery", Not abholung)




                Dim destinationFile As String = filename

                ' The path is returned even when the file already exists and is left untouched.
                erzeugteDateien.Add(destinationFile)
                If IO.File.Exists(destinationFile) = False Then
                    ' Die Datei existiert noch nicht, also exportieren
                    ModuleLog.WriteLog("DeliveryHero: Create File " & destinationFile)
                    File.WriteAllText(destinationFile, template)
                Else
                    ModuleLog.WriteLog("DeliveryHero: File exists " & destinationFile)
                End If
                ' Eintrag merken, damit bei einem zweiten Zugriff die Gerichte nicht doppelt ins xml geschrieben werden
                geladeneDataien.Add(filename)

            End If

        Catch ex As Exception
            ModuleLog.WriteLog("DeliveryHero: Fehler beim Lesen der Datei " & ex.Message)
            ModuleLog.WriteLog("DeliveryHero: " & ex.StackTrace)
        End Try

        Return erzeugteDateien

    End Function


    Shared Function TimestampToDate(jToken As Object) As Date
        ' The token is converted to a Date and shifted to local time. A value whose Kind is
        ' Unspecified is treated as UTC, and a value that is already Local stays unchanged.
        Return CDate(jToken).ToLocalTime()
    End Function

End Class
