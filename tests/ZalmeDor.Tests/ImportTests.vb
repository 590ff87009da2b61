Imports System.Text.RegularExpressions
Imports IntraSell_DLL
Imports IntraSell_Net_Base

''' <summary>
''' The standard import (an order file in an active plugin's in folder booked into IntraSell), the
''' pop-up, the import error dialog and mail, the NOK retry; the import's rules.
''' </summary>
Public Class ImportTests
    Implements IDisposable
    ''' <summary>
    ''' The VIP plugin's configured in folder, which FileImportChecks is run against.
    ''' </summary>
    Private ReadOnly folderIn As String
    ''' <summary>
    ''' An in folder that is not set as VIP_in. Files in it are booked only by calling LoadFile
    ''' directly.
    ''' </summary>
    Private ReadOnly direkt As String
    ''' <summary>
    ''' Not ReadOnly, because the retry test restarts the program and replaces the form.
    ''' </summary>
    Private form As FormStart

    ''' <summary>
    ''' VIP is made active with restaurant 4711 before the start, and that id comes back as
    ''' EXTERNE_RESTAURANT_ID. Pop-ups left from earlier tests are closed, so the counts of open
    ''' pop-ups begin at none.
    ''' </summary>
    Public Sub New()
        Init()
        folderIn = NewFolder("imp", "in")
        direkt = NewFolder("direkt", "in")
        Settings.Write("VIP_aktiv", True)
        Settings.Write("VIP_in", folderIn)
        Settings.Write("VIP_restaurant_id", "4711")
        form = StartProgram()
        CloseAll(Of PopUp)()
    End Sub

    ''' <summary>Pop-ups are no taskbar windows, so a restart of the program leaves them open.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll(Of PopUp)()
    End Sub

    <Fact>
    Public Sub OrderFileIsBookedWithCustomerArticlesAndPopUp()
        WriteOrder(folderIn, "1001", OrderXml())

        ' The check finds 1001.xml in the configured in folder and books it.
        Ui(Sub() form.FileImportChecks())

        Dim woher = "VIP:orderid:1001"
        ' The expected text is put into Unicode form KD, so the umlaut in "läuten" has to come
        ' back from the database in that decomposed form. delivery true gives Zustellung and CASH
        ' gives Bar, while electronicallypaid false gives Bezahlt 0.
        Assert.Equal("Neu|Zustellung|19:15|Bar|0|27.7000|Bitte läuten".Normalize(Text.NormalizationForm.FormKD), Scalar("SELECT CONCAT_WS('|', Status, TransportMethode, Zustellzeit, ZahlungsMethode, Bezahlt, SummeBrutto, Notiz) FROM buchVorgang WHERE Typ = 'AU' AND Woher = @p0", woher))
        ' Gross prices are split by rate. Pizza 9.90 at 10% gives 9 + 0.9, and Oliven 1.00 gives
        ' 0.9091 + 0.0909; side dishes take the pizza's count of 2. Cola 3.60 at 20% gives 3 +
        ' 0.6, the discount -2.00 gives -1.82 - 0.18, and delivery 3.30 gives 3 + 0.3. Gross sum:
        ' 19.80 + 2 + 1 + 3.60 − 2 + 3.30 = 27.70.
        Assert.Equal("Pizza Margherita 2 9 0.9 10; extra Oliven 2 0.9091 0.0909 10; extra Knoblauch 2 0.4545 0.0455 10; Cola 0,5l 1 3 0.6 20; Neukundenrabatt 1 -1.82 -0.18 10; Zustellgebühr 1 3 0.3 10",
                     Scalar("SELECT GROUP_CONCAT(CONCAT_WS(' ', a.Bezeichnung, CAST(Stk AS DOUBLE), CAST(Preis_Netto AS DOUBLE), CAST(a.MWST AS DOUBLE), CAST(MWSTSatz AS DOUBLE)) ORDER BY ID SEPARATOR '; ') FROM `buchvorgang-artikel` a JOIN buchVorgang v USING (Typ, Nummer) WHERE v.Woher = @p0", woher))
        ' All six lines have to match a stored article with the same number and name.
        Assert.Equal(6L, Scalar("SELECT COUNT(DISTINCT g.ArtNr) FROM `buchvorgang-artikel` a JOIN buchVorgang v USING (Typ, Nummer) JOIN grArtikel g ON g.ArtNr = a.ArtNr AND g.Bezeichnung = a.Bezeichnung WHERE v.Woher = @p0", woher))
        Assert.Equal("EXTERNE_REFERENZ=REF-1001; EXTERNE_RESTAURANT_ID=4711", Scalar("SELECT GROUP_CONCAT(CONCAT(Name, '=', Value) ORDER BY Name SEPARATOR '; ') FROM buchvorgaengeeigenschaften e JOIN buchVorgang v ON v.Typ = e.VorgangTyp AND v.Nummer = e.Nummer WHERE v.Woher = @p0", woher))
        ' Entrance, floor and door are appended to street and house number, and the customer gets
        ' BHReferenz VIP and the group Online.
        Assert.Equal("Huber|Hauptstraße 5, Eingang: 2, Stock: 3, Tür: 12|1010|VIP|Online".Normalize(Text.NormalizationForm.FormKD), Scalar("SELECT CONCAT_WS('|', a.Name, a.Adresse, a.PLZ, a.BHReferenz, s.Kundengruppe) FROM buchVorgang v JOIN ofAdressen a ON a.IDNR = v.KundNr JOIN `ofadressen-settings` s ON s.IDNR = a.IDNR WHERE v.Woher = @p0", woher))
        Assert.True(File.Exists(FileIn(folderIn, "1001", "ok")))
        Assert.False(File.Exists(FileIn(folderIn, "1001")))
        Dim nummer = Scalar("SELECT Nummer FROM buchVorgang WHERE Woher = @p0", woher)
        ' Exactly one pop-up. It shows the type and number, the Woher, and the transport with its
        ' time.
        Dim popUp = OpenForms(Of PopUp).Single()
        Assert.Equal($"AU {nummer}{vbCrLf}{woher}{vbCrLf}Zustellung 19:15", Ui(Function() popUp.Label.Text))
    End Sub

    <Fact>
    Public Sub SameOrderASecondTimeIsNotBookedAgain()
        ' The same file is written and loaded twice; the second load finds the Woher already
        ' booked.
        For i = 1 To 2
            WriteOrder(direkt, "1002", OrderXml())
            Ui(Sub() Call New ExtractVorgangBradaVik().LoadFile(direkt & "\1002.xml", "VIP", form.UcVIP1, False))
        Next

        Assert.Equal(1L, Scalar("SELECT COUNT(*) FROM buchVorgang WHERE Woher = 'VIP:orderid:1002'"))
        Assert.Single(OpenForms(Of PopUp))
        Assert.True(File.Exists(FileIn(direkt, "1002", "ok")))
        Assert.False(File.Exists(FileIn(direkt, "1002")))
    End Sub

    <Fact>
    Public Sub CustomerIsFoundByNamePhoneAndAddressElseCreated()
        Dim kunde = Function(name As String, tel As String)
                        WriteOrder(direkt, name, OrderXml(lastname:="Berger", tel:=tel))
                        Ui(Sub() Call New ExtractVorgangBradaVik().LoadFile(direkt & "\" & name & ".xml", "VIP", form.UcVIP1, False))
                        Return Scalar("SELECT KundNr FROM buchVorgang WHERE Woher = @p0", "VIP:orderid:" & name)
                    End Function

        ' The two phone numbers differ only in spaces and punctuation, and both have the digits
        ' 43155501. They match the same customer, while 55502 creates a new one.
        Dim first = kunde("1003", "+43 (1) 555-01")
        Assert.Equal(first, kunde("1004", "+43 1 55501"))
        Assert.NotEqual(first, kunde("1005", "+43 1 55502"))
        ' The stored phone takes the form of the latest matching order.
        Assert.Equal("+43 1 55501", Scalar("SELECT Tel FROM ofAdressen WHERE IDNR = @p0", first))
    End Sub

    <Fact>
    Public Sub FileOutsideAnInFolderIsNotBooked()
        ' The folder is named "eingang", not "in", so the file is refused before anything is
        ' booked.
        Dim folder = NewFolder("imp", "eingang")
        WriteOrder(folder, "1006", OrderXml())

        Ui(Sub() Call New ExtractVorgangBradaVik().LoadFile(folder & "\1006.xml", "VIP", form.UcVIP1, False))

        ' The refusal goes to the form's error list.
        Assert.Contains("ist nicht im Verzeichnis 'in'", Ui(Function() form.ListErrors.Single()))
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM buchVorgang WHERE Woher = 'VIP:orderid:1006'"))
    End Sub

    <Fact>
    Public Sub ZeroPricedSideDishTakesPriceAndRateOfItsStoredArticle()
        ' A stored VIP article "extra Speck" at 2.5 net, 3 gross and 20%.
        Scalar("INSERT INTO grArtikel (ArtNr, Bezeichnung, ExternesSystem, ExterneID, MWST, PreisATS, PreisATS_Brutto, ProduktAktivOnline) VALUES (9001, 'extra Speck', 'VIP', '', 20, 2.5, 3, 1)")
        WriteOrder(folderIn, "1007", OrderXml(products:=Product("P7", 1, "Pizza Speciale", "12.00", "Pizza", "Speck:0")))

        Ui(Sub() form.FileImportChecks())

        ' The order's 12.00 is split. The zero-priced side dish takes the stored 3 gross at 20%
        ' (2.5 + 0.5), and 9 is left for the pizza at 10%: 9 / 1.1 = 8.18 net and 0.82 VAT.
        Assert.Equal("Pizza Speciale 9 8.18 0.82 10; 9001 extra Speck 3 2.5 0.5 20",
                     Scalar("SELECT GROUP_CONCAT(CONCAT_WS(' ', IF(a.ArtNr = 9001, 9001, NULL), a.Bezeichnung, CAST(Preis_Brutto AS DOUBLE), CAST(Preis_Netto AS DOUBLE), CAST(a.MWST AS DOUBLE), CAST(MWSTSatz AS DOUBLE)) ORDER BY ID SEPARATOR '; ') FROM `buchvorgang-artikel` a JOIN buchVorgang v USING (Typ, Nummer) WHERE v.Woher = 'VIP:orderid:1007' AND a.Bezeichnung <> 'Zustellgebühr'"))
    End Sub

    <Fact>
    Public Sub TimerRefreshShowsOneQueuedOrderPerTickWithZustellzeit()
        ' Order 902 has no Zustellzeit on its row, so its time can only come from this property.
        Scalar("INSERT INTO buchvorgaengeeigenschaften (VorgangTyp, Nummer, Name, Value) VALUES ('AU', 902, 'Zustellzeit', '21:30')")
        Ui(Sub()
               ' The rows are only created, not added to the table; they travel in the queue
               ' inside ExternalOrder.
               Dim t As New dsVorgang.buchvorgangDataTable
               For Each n In {901, 902}
                   Dim row = t.NewTypedRow()
                   row.Typ = "AU"
                   row.Nummer = n
                   row.Woher = "VIP:orderid:" & n
                   row.TransportMethode = If(n = 901, "Abholung", "Zustellung")
                   If n = 901 Then row.Zustellzeit = "20:00"
                   form.ListPopUps.Add(New ExternalOrder With {.intraSellOrder = row, .interfaceSchnittstelle = form.UcVIP1, .system = "VIP"})
               Next
           End Sub)

        ' The first pop-up shows 901 while 902 is still queued; the next tick shows 902 and
        ' empties the queue.
        Assert.True(WaitFor(Function() OpenForms(Of PopUp).Any()))
        Assert.Equal(1, Ui(Function() form.ListPopUps.Count))
        Assert.Equal("AU 901" & vbCrLf & "VIP:orderid:901" & vbCrLf & "Abholung 20:00", Ui(Function() OpenForms(Of PopUp).Single().Label.Text))
        Assert.True(WaitFor(Function() OpenForms(Of PopUp).Count = 2))
        Assert.Equal("AU 902" & vbCrLf & "VIP:orderid:902" & vbCrLf & "Zustellung 21:30", Ui(Function() OpenForms(Of PopUp).Last().Label.Text))
        Assert.Equal(0, Ui(Function() form.ListPopUps.Count))
    End Sub

    <Fact>
    Public Sub OrderThatCannotBeShownDoesNotHoldUpThePopUpsAfterIt()
        Ui(Sub()
               Dim t As New dsVorgang.buchvorgangDataTable
               For Each n In {903, 904}
                   Dim row = t.NewTypedRow()
                   row.Typ = "AU"
                   row.Nummer = n
                   row.Woher = "VIP:orderid:" & n
                   ' Order 903 gets no TransportMethode and cannot be shown.
                   If n = 904 Then row.TransportMethode = "Zustellung"
                   form.ListPopUps.Add(New ExternalOrder With {.intraSellOrder = row, .interfaceSchnittstelle = form.UcVIP1, .system = "VIP"})
               Next
           End Sub)

        ' Order 904 still pops up and the queue empties, so 903 does not block it.
        Assert.True(WaitFor(Function() OpenForms(Of PopUp).Any(Function(p) p.Label.Text.StartsWith("AU 904"))))
        Assert.Equal(0, Ui(Function() form.ListPopUps.Count))
    End Sub

    <Fact>
    Public Sub FileThatCannotBeBookedGoesToNokWithErrorDialogAndMails()
        ' Ticks make the name unique, so mails from earlier runs do not match it.
        Dim name = "err" & Now.Ticks
        ' A total of "n/a" cannot be booked.
        WriteOrder(folderIn, name, OrderXml(total:="n/a"))

        Ui(Sub() form.FileImportChecks())

        Assert.True(File.Exists(FileIn(folderIn, name, "nok")))
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM buchVorgang WHERE Woher = @p0", "VIP:orderid:" & name))
        Assert.True(WaitFor(Function() OpenForms(Of Achtung).Any(Function(a) a.Text = "Import Fehler" AndAlso a.TextBoxText.Text.Contains($"{name}.xml vom System VIP konnte nicht verarbeitet werden"))))
        ' The failure goes to the Import Fehler dialog, not to the error list.
        Assert.Empty(Ui(Function() form.ListErrors))
        ' Two mails: the dialog's mail to the error-report recipient, and one that carries the
        ' file's XML.
        Assert.True(WaitFor(Function() Mails(name).Length = 2))
        Dim dialogMail = Mails(name).Single(Function(m) m.Contains(" Import Fehler" & vbLf))
        Assert.Contains("EmailAdresseEmpfaenger: errors@errorreports.example", dialogMail)
        Assert.Contains("<total>n/a</total>", Mails(name).Single(Function(m) m <> dialogMail))
    End Sub

    <Fact>
    Public Sub FileFailingAgainReplacesItsCopyInNokAndAFileGoneIsStillReported()
        Dim name = "err" & Now.Ticks
        ' An older copy with last name Alt already sits in nok.
        WriteOrder(NewFolder("direkt", "nok"), name, OrderXml(lastname:="Alt", total:="n/a"))
        WriteOrder(direkt, name, OrderXml(lastname:="Neu", total:="n/a"))

        Ui(Sub() Call New ExtractVorgangBradaVik().LoadFile(direkt & "\" & name & ".xml", "VIP", form.UcVIP1, False))
        ' A file that does not exist still has to produce an error mail naming it.
        Ui(Sub() Call New ExtractVorgangBradaVik().LoadFile(direkt & "\gone" & name & ".xml", "VIP", form.UcVIP1, False))

        Assert.False(File.Exists(FileIn(direkt, name)))
        ' The failed file replaces the older copy in nok.
        Assert.Contains("Neu", File.ReadAllText(FileIn(direkt, name, "nok")))
        Assert.True(WaitFor(Function() Mails("gone" & name).Any()))
    End Sub

    <Fact>
    Public Sub FileUnderAFolderStartingWithInGoesToTheOkBesideIn()
        Dim folder = NewFolder("inbox", "in")
        WriteOrder(folder, "1009", OrderXml())

        Ui(Sub() Call New ExtractVorgangBradaVik().LoadFile(folder & "\1009.xml", "VIP", form.UcVIP1, False))

        ' Only the folder named exactly "in" is swapped, so the file lands in inbox\ok, beside in.
        Assert.True(File.Exists(Path.Combine(Root, "inbox", "ok", "1009.xml")))
        Assert.False(File.Exists(FileIn(folder, "1009")))
    End Sub

    <Fact>
    Public Sub NokFilesGoBackToInOnRetryAndAreBooked()
        ' Under a folder whose name starts with "in", as in the other folder test.
        Dim folderIn = NewFolder("imp", "inbox", "in")
        Settings.Write("VIP_in", folderIn)
        ' An order left in nok beside the configured in folder.
        WriteOrder(NewFolder("imp", "inbox", "nok"), "1008", OrderXml())
        ' On start the program reports the nok folder in an Achtung dialog.
        form = StartProgram()
        ' No "okbox" may appear, which would come from swapping the "in" of "inbox".
        Assert.False(Directory.Exists(Path.Combine(Root, "imp", "okbox")))
        Dim dialog = Ui(Function() OpenForms(Of Achtung).Single(Function(a) a.TextBoxText.Text.Contains(folderIn.Replace("\inbox\in", "\inbox\nok"))))

        ' The dialog's action moves the nok file back to "in", where the next check books it.
        Click(dialog.ButtonAktion)

        Assert.True(File.Exists(FileIn(folderIn, "1008")))
        Ui(Sub() form.FileImportChecks())
        Assert.Equal(1L, Scalar("SELECT COUNT(*) FROM buchVorgang WHERE Woher = 'VIP:orderid:1008'"))
        Assert.True(File.Exists(FileIn(folderIn, "1008", "ok")))
    End Sub

    ''' <summary>The file's path in the in folder or the ok/nok folder beside it, for File IO.</summary>
    Private Shared Function FileIn(folder As String, name As String, Optional subFolder As String = "in") As String
        ' Adding "\" first lets only a whole "\in\" folder match. For example, folder
        ' imp\inbox\in, name 1008 and "nok" give imp/inbox/nok/1008.xml.
        Return ((folder & "\").Replace("\in\", "\" & subFolder & "\") & name & ".xml").Replace("\", "/")
    End Function

    ''' <summary>The texts of the error mails the ServiceSMS stand-in kept that name the text.</summary>
    Private Shared Function Mails(text As String) As String()
        ' Before any mail is kept the folder does not exist, and an empty array lets WaitFor keep
        ' polling.
        Dim folder = Path.Combine(StubData, "mail")
        If Not Directory.Exists(folder) Then Return {}
        Return Directory.GetFiles(folder).Select(Function(f) File.ReadAllText(f)).Where(Function(m) m.Contains(text)).ToArray()
    End Function
End Class

''' <summary>Order files in the template's format (empty_lieferservice_template.xml and Template's nodes), as the converters write them.</summary>
Public Module OrderFiles
    ''' <summary>
    ''' Anna Huber's order: two pizzas with two side dishes, a drink, a discount (a product with a
    ''' negative price, as the converters write it), delivery costs; total 27.70.
    ''' </summary>
    Public Function OrderXml(Optional lastname As String = "Huber", Optional tel As String = "+43 660 1234567", Optional total As String = "27.70", Optional products As String = Nothing) As String
        ' The defaults add up to 27.70: 2 × (9.90 + 1.00 + 0.50) + 3.60 − 2.00 + 3.30 delivery.
        products = If(products, Product("P1", 2, "Pizza Margherita", "9.90", "Pizza", "Oliven:1.00", "Knoblauch:0.50") &
                                Product("P2", 1, "Cola 0,5l", "3.60", "Getränke") &
                                Product("Neukundenrabatt", 1, "Neukundenrabatt", "-2.00", "VIP"))
        ' The template's placeholders not named in these pairs come out empty.
        Return Fill(File.ReadAllText("empty_lieferservice_template.xml"),
                    "orderdate", "2026-12-16 18:30:00", "code", "REF-1001", "source", "VIP", "delivery", "true", "deliverytime", "19:15",
                    "customerremarks", "Bitte läuten", "restaurantid", "4711", "firstname", "Anna", "lastname", lastname, "customertelephone", tel,
                    "email", "anna@example.at", "street", "Hauptstraße", "housenumber", "5", "postcode", "1010", "city", "Wien",
                    "entrance", "2", "stock", "3", "door", "12", "products", products, "deliverycosts", "3.30", "total", total,
                    "electronicallypaid", "false", "paymentmethod", "CASH")
    End Function

    ''' <summary>One product node; side dishes as "name:price".</summary>
    Public Function Product(id As String, number As Integer, name As String, price As String, category As String, ParamArray sideDishes() As String) As String
        ' The side-dish node is used only when side dishes are given. Each "name:price" is split
        ' at ":" and filled into its own node, and the nodes are joined as the sidedishes value.
        Return Fill(If(sideDishes.Any(), Template.DEFAULT_PRODUCT_NODE_WITH_SIDEDISHES, Template.DEFAULT_PRODUCT_NODE),
                    "product_productid", id, "product_number", number, "product_name", name, "product_price", price, "product_categoryname", category,
                    "sidedishes", String.Concat(sideDishes.Select(Function(s) Fill(Template.SIDEDISHES_NODE, "sidedish_name", s.Split(":"c)(0), "sidedish_price", s.Split(":"c)(1)))))
    End Function

    Public Sub WriteOrder(folder As String, name As String, xml As String)
        ' The file is named after the order and given the .xml extension.
        File.WriteAllText(Path.Combine(folder.Replace("\", "/"), name & ".xml"), xml)
    End Sub

    ''' <summary>Puts the values (pairs of placeholder name and value) in for the @placeholders; the others become empty.</summary>
    Private Function Fill(text As String, ParamArray pairs() As Object) As String
        ' The arguments are read as name and value pairs. A name given twice keeps its last value,
        ' and values are turned into strings with ToString.
        Dim values As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 1 Step 2
            values(pairs(i)) = pairs(i + 1).ToString()
        Next
        ' \w+ takes the whole placeholder name including underscores, so "@product_price" is never
        ' read as "@product". Inserted values are not scanned again, so any "@" in a value stays
        ' as it is.
        Return Regex.Replace(text, "@(\w+)", Function(m) If(values.ContainsKey(m.Groups(1).Value), values(m.Groups(1).Value), ""))
    End Function

End Module
