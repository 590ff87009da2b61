' Imports an external order, delivered as a DataSet with tables such as order, customer, product
' and amounts, into IntraSell as an order record (Typ "AU") with its line items and properties.
' buchVorgang_Create_Auftrag first calls IsImportiert to skip orders already stored under the same
' Woher key. It then has Parse build an in-memory dsVorgang, and writes it through table adapters
' on one connection inside a transaction. Parse maps customer, products, side dishes, discounts
' and fees to positions, using AddPosition, GetDecimal and the article import helpers. It adds up
' net, tax and gross totals as it goes and compares the gross sum against the order total.
Imports System.ServiceModel
Imports IntraSell_Net_Base.dsVorgang
Imports IntraSell_Net_Base.dsVorgangTableAdapters
Imports IntraSell_DLL
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports IntraSell_Net_Base

Public Class ImportVorgang
    ''' <summary>
    ''' Settings source, read on each call to GetConnString; every connection and the
    ''' IntraSellVorgang helper in Parse take their connection string from here.
    ''' </summary>
    Dim settings As New ClassSettings()

    Function GetConnString() As String
        Return settings.Read("intrasell_daten_2_ConnectionString")
    End Function

    ''' <summary>
    ''' Returns the newly stored order row, or Nothing when IsImportiert finds the order already
    ''' imported. Any failure during import is logged, the transaction is rolled back if it was
    ''' started, and the exception is rethrown to the caller.
    ''' </summary>
    Public Function buchVorgang_Create_Auftrag(ByRef dsOrder As DataSet, ByRef ExtSystem As String, ByRef ExtSystemOrderId As String) As dsVorgang.buchvorgangRow
        ModuleLog.WriteLog("buchVorgang_Create_Auftrag ExtSystem:" & ExtSystem & ", ExtSystemOrderId:" & ExtSystemOrderId)
        Dim buchVorgang As dsVorgang.buchvorgangRow = Nothing

        ' The connection is disposed when the Using block ends, including after the early Exit Try
        ' for duplicates.
        Using conn As New MySql.Data.MySqlClient.MySqlConnection(GetConnString())
            Dim Trans As MySqlTransaction = Nothing
            Try
                ModuleLog.WriteLog("intrasell.MySQLConn.OPEN")
                conn.Open()
                'bereit Import ?

                If IsImportiert(ExtSystem, ExtSystemOrderId, conn) Then
                    'Bereits vorhanden, nichts tun
                    Exit Try
                End If

                Trans = conn.BeginTransaction()
                ' Parse only fills an in-memory dataset; nothing reaches the database until the
                ' adapter updates below.
                Dim ds As dsVorgang = Parse(dsOrder, ExtSystem, ExtSystemOrderId)
                ' Parse adds exactly one buchvorgang row, so row 0 is the order header whose Typ
                ' and Nummer are used for the totals step.
                buchVorgang = ds.Tables("buchVorgang").Rows(0)
            Dim buchVorgangAdapter As New buchvorgangTableAdapter
            Dim btArtikel As New buchvorgang_artikelTableAdapter
            Dim btEig As New buchvorgaengeeigenschaftenTableAdapter()
            ' All three adapters share the open connection so their updates run on the connection
            ' that holds the transaction.
            buchVorgangAdapter.Connection = conn
            btEig.Connection = conn
            btArtikel.Connection = conn
            ' The header is written before the articles and the properties, which all carry the
            ' same Typ/Nummer as the header.
            buchVorgangAdapter.Update(ds)
            btArtikel.Update(ds)
            btEig.Update(ds.buchvorgaengeeigenschaften)
            ' Recomputes the stored order totals from the written positions after all rows exist.
            intrasell.vorgang.SetSummeVorgang(buchVorgang.Typ, buchVorgang.Nummer, conn)

            'done
            Trans.Commit()
            ModuleLog.WriteLog("done IntraSell Auftrag for order_id " & ExtSystemOrderId)
        Catch ex As Exception
            ModuleLog.WriteLog("error IntraSell Auftrag for order_id " & ExtSystemOrderId)
            ModuleLog.WriteLog(ex)
            ' Trans stays Nothing when the failure happens before BeginTransaction, for example in
            ' conn.Open or the duplicate check.
            If Trans IsNot Nothing Then
                Trans.Rollback()
            End If
            Throw (ex)
        End Try
        End Using
        Return buchVorgang
    End Function

    Public Function IsImportiert(ExtSystem As String, ExtSystemOrderId As String, conn As MySqlConnection) As Boolean
        ' Same key format that Parse writes into Woher, e.g. ExtSystem "shop" with id "123" gives
        ' "shop:orderid:123".
        Dim Woher As String = ExtSystem & ":orderid:" & ExtSystemOrderId
        ' LIKE with a pattern that has no wildcard characters compares the whole Woher value; only
        ' orders of type AU are searched.
        Using Cmd As New MySqlCommand("select 'x' from buchVorgang where Typ=@Typ and Woher like @Woher")
            Cmd.Connection = conn
            Cmd.Parameters.AddWithValue("Typ", "AU")
            Cmd.Parameters.AddWithValue("Woher", Woher)
            Dim res
            res = FirstRow(Cmd)
            ' True only when the query yields the literal marker 'x'; an empty result falls
            ' through to False.
            If TypeOf res Is String AndAlso CStr(res) = "x" Then
                ModuleLog.WriteLog(String.Format("Order {0} bereits importiert.", Woher))
                Return True

            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Builds the complete order in memory from the external dataset: header, product lines,
    ''' side-dish options, discounts, delivery and service fees. Each of the tables read through
    ''' Rows(0) must have at least one row, or the lookup throws and the whole import fails.
    ''' </summary>
    Private Function Parse(dsOrder As DataSet, ExtSystem As String, ExtSystemOrderId As String) As dsVorgang
        Dim mIntraSell As New IntraSellVorgang
        mIntraSell.Init(GetConnString())
        Dim prow As DataRow = dsOrder.Tables("order").Rows(0)
        Dim rrow As DataRow = dsOrder.Tables("restaurant").Rows(0)
        Dim crow As DataRow = dsOrder.Tables("customer").Rows(0)
        Dim drow As DataRow = dsOrder.Tables("deliveryaddress").Rows(0)
        Dim arow As DataRow = dsOrder.Tables("amounts").Rows(0)
        Dim paymentrow As DataRow = dsOrder.Tables("paydetails").Rows(0)
        Dim paymentmethodrow As DataRow = dsOrder.Tables("paymentmethod").Rows(0)
        Dim tProd As DataTable = dsOrder.Tables("product")
        Dim tDiscount As DataTable = dsOrder.Tables("discount")

        ModuleLog.WriteLog(String.Format("Parse order {0} order_id {1}, date {2}", ExtSystem, prow("order_Id"), prow("orderdate")))

        Dim dsV As New dsVorgang
        Dim Woher As String = ExtSystem & ":orderid:" & ExtSystemOrderId

        'Import Adresse

        Dim KundNr As Integer = ImportAdressen.ImportCustomer(ExtSystem, crow, drow)

        Dim row As dsVorgang.buchvorgangRow = dsV.buchvorgang.NewRow
        row.System = ExtSystem
        row.Status = "Neu"
        row.KundNr = KundNr
        row.Typ = "AU"
        ' The order number is requested before anything is saved; properties and positions below
        ' reuse row.Nummer as their key.
        row.Nummer = mIntraSell.GetNewVorgangNummer("AU", KundNr)
        row.Woher = Woher
        row.Datum = prow("orderdate")
        row.Bezahlt = False
        row.Ausgedruckt = False
        row.Abgeschlossen = False
        row.ErstelltAm = Now

        ' The external reference is optional; a missing or non-string code only logs and leaves
        ' ExterneReferenz unset.
        Try
            Dim ExtReferenz As String = prow("code")
            If Not String.IsNullOrEmpty(ExtReferenz) Then
                row.ExterneReferenz = ExtReferenz
                Dim Ref As dsVorgang.buchvorgaengeeigenschaftenRow
                Ref = dsV.buchvorgaengeeigenschaften.NewRow
                Ref.VorgangTyp = "AU"
                Ref.Nummer = row.Nummer
                Ref.Name = "EXTERNE_REFERENZ"
                Ref.Value = ExtReferenz
                dsV.buchvorgaengeeigenschaften.Rows.Add(Ref)
            End If
        Catch ex As Exception
            ModuleLog.WriteLog("Ignored Exception1 " & ex.Message)
        End Try

        ' Same pattern as above, storing the restaurant id as a separate property row when
        ' present.
        Try
            Dim RestID As String = rrow("restaurantid")
            If Not String.IsNullOrEmpty(RestID) Then
                Dim Ref As dsVorgang.buchvorgaengeeigenschaftenRow
                Ref = dsV.buchvorgaengeeigenschaften.NewRow
                Ref.VorgangTyp = "AU"
                Ref.Nummer = row.Nummer
                Ref.Name = "EXTERNE_RESTAURANT_ID"
                Ref.Value = RestID
                dsV.buchvorgaengeeigenschaften.Rows.Add(Ref)
            End If
        Catch ex As Exception
            ModuleLog.WriteLog("Ignored Exception1 " & ex.Message)
        End Try
        Try
            ' "true" maps to Zustellung and "false" to Abholung, case-insensitively; any other
            ' text is copied as is. A DBNull value makes CStr throw, and the catch leaves
            ' TransportMethode unset.
            If CStr(prow("delivery")).ToLower = "true" Then
                row.TransportMethode = "Zustellung"
            ElseIf CStr(prow("delivery")).ToLower = "false" Then
                row.TransportMethode = "Abholung"
            Else
                row.TransportMethode = prow("delivery")
            End If
        Catch ex As Exception
            ModuleLog.WriteLog("Ignored Exception2 in buchVorgang_Create_Auftrag " & ex.Message)
        End Try
        If TypeOf prow("deliverytime") Is String Then row.Zustellzeit = prow("deliverytime").ToString
        If TypeOf prow("customerremarks") Is String Then row.Notiz = TextUtils.StripUnicodeCharactersFromString(prow("customerremarks").ToString)
        ' Net and tax totals start at zero and are accumulated position by position below; only
        ' the gross total comes straight from the order.
        row.Summe = 0
        row.SummeMWST = 0
        ' The dot is replaced by a comma before parsing with the current culture, e.g. "25.90"
        ' becomes "25,90".
        row.SummeBrutto = Decimal.Parse(Replace(arow("total").ToString, ".", ","))
        ' Running gross sum of all positions, compared against SummeBrutto at the end.
        Dim BruttoCheck As Decimal = 0
        Try
            If TypeOf paymentmethodrow("paymentmethod_text") Is String Then
                row.ZahlungsMethode = Translate(paymentmethodrow("paymentmethod_text").ToString)
            End If

        Catch e As Exception
            ModuleLog.WriteLog("WARNING: " & e.Message)
        End Try
        Try
            Dim elZahlung As String = ""
            ' If the field is not a string, elZahlung stays empty. That is not "NEIN", so the
            ' order is marked paid. Only an explicit "false" leaves Bezahlt False.
            If TypeOf paymentrow("electronicallypaid") Is String Then elZahlung = TranslateBool(paymentrow("electronicallypaid").ToString)
            If elZahlung <> "NEIN" Then
                row.Bezahlt = True
                row.ZahlungsMethode &= " Elektr.: " & elZahlung
            End If
        Catch e As Exception
            ModuleLog.WriteLog("WARNING: " & e.Message)
        End Try

        ' The header is added before the positions; the later changes to Summe and SummeMWST still
        ' apply because the row object is shared.
        dsV.buchvorgang.AddbuchvorgangRow(row)

        'import details
        Dim pos As Integer = 1
        If Not tProd Is Nothing Then
            ' pos starts at 1 and is incremented here and by AddPosition (ByRef), so position IDs
            ' run consecutively across products, options, discounts and fees.
            For Each produktRow As DataRow In tProd.Rows
                ' einfügen in die detailtabelle
                Dim artRow As dsVorgang._buchvorgang_artikelRow = dsV._buchvorgang_artikel.NewRow
                artRow.ID = pos
                artRow.Nummer = row.Nummer
                artRow.Typ = row.Typ
                artRow.Stk = produktRow("number")
                ' Placeholder text that stays on the position when the product name is empty.
                Dim Bezeichnung = String.Format("Bitte Bezeichnung von {0} eintragen für id: {1}", ExtSystem, produktRow("productid"))
                If produktRow("name").ToString.Length > 0 Then
                    Bezeichnung = Left(produktRow("name").ToString(), 255)
                    Bezeichnung = TextUtils.StripUnicodeCharactersFromString(Bezeichnung)
                End If
                Dim Kategorie As String = "nicht bekannt"
                If Not FunctionsDB.IsNull(produktRow("categoryname")) AndAlso produktRow("categoryname").ToString.Length > 0 Then Kategorie = produktRow("categoryname").ToString
                ' A category containing "klein" is appended to the name, which also changes the
                ' article hash and the tax lookup by name.
                If Kategorie.ToLower.Contains("klein") Then
                    Bezeichnung &= " " & Kategorie
                End If
                Dim Preis_netto As Decimal = GetDecimal(produktRow, "pricenetto", 0)
                Dim Preis_Brutto As Decimal = GetDecimal(produktRow, "price", 0)
                Dim MWST As Decimal = GetDecimal(produktRow, "salestax", 0)
                ' The tax rate defaults to 10, or to 20 in a category containing "Getränk". A rate
                ' still at 10 is raised to 20 when IstGetraenk recognises the name.
                Dim MWSTsatz As Decimal = GetDecimal(produktRow, "tax", 10)
                If Kategorie.Contains("Getränk") Then MWSTsatz = GetDecimal(produktRow, "tax", 20)
                If MWSTsatz = 10 AndAlso ModuleMWSTUtils.IstGetraenk(Bezeichnung) Then
                    MWSTsatz = 20
                End If
                ' A positive MWST on an article with a matching Bezeichnung overrides every rate
                ' chosen above.
                Using Cmd As New MySqlCommand("select MWST from grArtikel where Bezeichnung like @Bezeichnung")
                    Cmd.Parameters.AddWithValue("Bezeichnung", Bezeichnung)
                    Dim MWstXX
                    MWstXX = FirstRow(Cmd)
                    If IsNumeric(MWstXX) AndAlso CInt(MWstXX) > 0 Then
                        MWSTsatz = CInt(MWstXX)
                    End If
                End Using

                ' When only gross is given, net is derived from the rate, e.g. gross 11.00 at 10
                ' gives round(1100/110, 2) = 10.00 net and 1.00 tax.
                If Preis_netto = 0 AndAlso Preis_Brutto <> 0 Then
                    Preis_netto = Math.Round(100 * Preis_Brutto / (100 + MWSTsatz), 2)
                    MWST = Preis_Brutto - Preis_netto
                End If

                Dim ExternalId As String = ""
                If TypeOf produktRow("productid") Is String Then ExternalId = produktRow("productid").ToString
                ' The hash of external id, name and category serves as the external key, so the
                ' same product with a different name or category yields a different article.
                Dim Hash As String = ImportArtikel.MD5StringHash(ExternalId & Bezeichnung & Kategorie)
                artRow.ArtNr = ImportArtikel.ImportArtikel(ExtSystem, Hash, Bezeichnung, Kategorie, Preis_netto, Preis_Brutto, MWSTsatz, "", "", False, True, "", False, False)
                artRow.Bezeichnung = Bezeichnung
                artRow.Stk = produktRow("number")
                artRow.ErstelltAm = Now
                ' With a rate of 0, the rate comes from the article master and gross is recomputed
                ' from net, e.g. net 10.00 at 20 gives 12.00 gross and 2.00 tax.
                If MWSTsatz = 0 Then
                    MWSTsatz = CInt(intrasell.preise.GetMWSTArtikel(artRow.ArtNr, Nothing))
                    artRow.Preis_Netto = Math.Round(Preis_netto, 2, MidpointRounding.AwayFromZero)
                    artRow.Preis_Brutto = Math.Round(Preis_netto * (100 + MWSTsatz) / 100, 2, MidpointRounding.AwayFromZero)
                    artRow.MWST = artRow.Preis_Brutto - artRow.Preis_Netto
                    artRow.MWSTSatz = MWSTsatz
                Else
                    artRow.Preis_Netto = Preis_netto
                    artRow.MWST = MWST
                    artRow.Preis_Brutto = Preis_Brutto
                    artRow.MWSTSatz = MWSTsatz
                End If

                dsV._buchvorgang_artikel.Rows.Add(artRow)
                pos = pos + 1
                'Artikel Optionen
                Try
                    ' Side dishes come through the DataSet relations product_sidedishesinfo and
                    ' sidedishesinfo_sidedish; any failure in this block is logged and the product
                    ' line is still kept.
                    Dim categories As DataRow() = produktRow.GetChildRows("product_sidedishesinfo")
                    For Each cat As DataRow In categories
                        Dim options As DataRow() = cat.GetChildRows("sidedishesinfo_sidedish")
                        For Each opt As DataRow In options
                            Dim optName = TextUtils.StripUnicodeCharactersFromString(opt("name").ToString)
                            ' Option names get an "extra " prefix unless they already start with
                            ' "mit ".
                            If Not optName.StartsWith("mit ") Then
                                optName = "extra " & optName
                            End If
                            Dim MWST_optSatz As Integer = 10
                            Dim Brutto As Decimal = GetDecimal(opt, "price", 0)
                            ' Net is derived at 10 percent without rounding, e.g. 2.20 gross gives
                            ' 2.00 net.
                            Dim Netto As Decimal = Brutto * 100 / (100 + MWST_optSatz)
                            Dim StkOpt As Decimal = 1
                            ' A free option is looked up by name. If a matching active article has
                            ' a rate other than 10, its price and rate are used, and its gross
                            ' price is moved out of the main product. E.g. a product at 12.00
                            ' gross and 10 percent, with a 2.40 option, becomes 9.60 gross, 8.73
                            ' net and 0.87 tax.
                            If Brutto = 0 Then
                                Dim rowArtikel As DataRow = LadeArtikel(optName)
                                If Not rowArtikel Is Nothing AndAlso CInt(rowArtikel("MWST")) <> MWST_optSatz Then
                                    Brutto = CDec(rowArtikel("PreisATS_Brutto"))
                                    MWST_optSatz = CInt(rowArtikel("MWST"))
                                    Netto = rowArtikel("PreisATS")
                                    artRow.Preis_Brutto -= Brutto
                                    artRow.Preis_Netto = Math.Round(100 * artRow.Preis_Brutto / (100 + MWSTsatz), 2, MidpointRounding.AwayFromZero)
                                    artRow.MWST = artRow.Preis_Brutto - artRow.Preis_Netto
                                    artRow.MWSTSatz = MWSTsatz
                                End If
                            End If
                            ' Options follow the quantity of their product, so two pizzas give two
                            ' of each option.
                            If artRow.Stk > 1 Then
                                StkOpt = artRow.Stk
                            End If
                            AddPosition(ExtSystem, dsV, row, pos, Kategorie & " Optionen", opt("id").ToString, optName, StkOpt, Netto, MWST_optSatz, Brutto, BruttoCheck)
                        Next
                    Next
                Catch ex As Exception
                    ModuleLog.WriteLog("Warning during processing sidedishes for order_id " & ExtSystemOrderId)
                    ModuleLog.WriteLog(ex)
                End Try
                ' Totals use the position values after any side-dish adjustment. BruttoCheck uses
                ' the gross price read from the order.
                row.Summe = row.Summe + artRow.Preis_Netto * artRow.Stk
                row.SummeMWST = row.SummeMWST + artRow.MWST * artRow.Stk
                BruttoCheck = BruttoCheck + Preis_Brutto * artRow.Stk
            Next
        End If
        'import discounts
        If Not FunctionsDB.IsNull(tDiscount) Then
            For Each discountRow As DataRow In tDiscount.Rows
                ' einfügen in die detailtabelle
                Dim artRow As dsVorgang._buchvorgang_artikelRow = dsV._buchvorgang_artikel.NewRow
                artRow.ID = pos
                artRow.Nummer = row.Nummer
                artRow.Typ = row.Typ
                artRow.Stk = 1
                Dim Name As String = "Rabatt "
                If discountRow("discountname").ToString.Length > 0 Then
                    Name &= " " & TextUtils.StripUnicodeCharactersFromString(discountRow("discountname").ToString)
                End If
                Dim Kategorie As String = "Rabatt"
                ' A discount is stored as a negative position with equal net and gross and no tax,
                ' e.g. discountprice 3.00 gives -3.00.
                Dim Preis_netto As Decimal = -1 * GetDecimal(discountRow, "discountprice", 0)
                Dim Preis_Brutto As Decimal = -1 * GetDecimal(discountRow, "discountprice", 0)
                Dim mwst As Decimal = 0
                Dim MWSTsatz As Integer = 0
                ' Quantity is fixed at 1, so the amount is added once.
                row.Summe = row.Summe + Preis_netto
                row.SummeMWST = row.SummeMWST + mwst
                BruttoCheck = BruttoCheck + Preis_Brutto * artRow.Stk
                artRow.ArtNr = ImportArtikel.ImportArtikel(ExtSystem, Name, Name, Kategorie, Preis_netto, Preis_Brutto, MWSTsatz, "", "", False, True, "", False, False)
                artRow.Bezeichnung = Name
                artRow.ErstelltAm = Now
                ' Without a discount amount in the order, the net price comes from the customer
                ' price lookup for the imported article.
                If Preis_netto = 0 Then
                    Preis_netto = (intrasell.preise.GetPreis(KundNr, artRow.ArtNr, artRow.Stk, "", Nothing))
                End If
                If MWSTsatz < 0 Then
                    MWSTsatz = CInt(intrasell.preise.GetMWSTArtikel(artRow.ArtNr, Nothing))
                    artRow.Preis_Netto = Math.Round(Preis_netto, 2, MidpointRounding.AwayFromZero)
                    artRow.Preis_Brutto = Math.Round(Preis_netto * (100 + MWSTsatz) / 100, 2, MidpointRounding.AwayFromZero)
                    artRow.MWST = artRow.Preis_Brutto - artRow.Preis_Netto
                    artRow.MWSTSatz = MWSTsatz
                Else
                    ' Discount positions keep a tax rate of 0, whatever the article master holds.
                    artRow.Preis_Netto = Preis_netto
                    artRow.MWST = mwst
                    artRow.Preis_Brutto = Preis_Brutto
                    artRow.MWSTSatz = 0
                End If

                dsV._buchvorgang_artikel.Rows.Add(artRow)
                pos = pos + 1
            Next
        End If

        'einfügne deliverycosts
        Dim fdeliverycosts As Decimal = GetDecimal(arow, "deliverycosts", 0)
        ' Delivery costs become a position at 10 percent, e.g. 3.30 gross gives 3.00 net; zero or
        ' missing costs add nothing.
        If fdeliverycosts > 0 Then
            Dim MWST_ZU As Integer = 10
            Dim Preis_netto As Decimal = fdeliverycosts * 100 / (100 + MWST_ZU)
            AddPosition(ExtSystem, dsV, row, pos, "Rabatt", "deliverycosts", "Zustellgebühr", 1, Preis_netto, MWST_ZU, fdeliverycosts, BruttoCheck)
        End If
        'einfügne serviceFeeCosts
        Dim serviceFee As Decimal = GetDecimal(arow, "serviceFee", 0)
        ' The service fee is handled the same way at 20 percent, e.g. 1.20 gross gives 1.00 net.
        If serviceFee > 0 Then
            Dim MWST_ZU As Integer = 20
            Dim Preis_netto As Decimal = serviceFee * 100 / (100 + MWST_ZU)
            AddPosition(ExtSystem, dsV, row, pos, "Rabatt", "servicefee", "Servicegebühr", 1, Preis_netto, MWST_ZU, serviceFee, BruttoCheck)
        End If

        ' Any difference, even one cent, is only logged; the dataset is returned either way.
        If Math.Abs(BruttoCheck - row.SummeBrutto) > 0 Then
            Dim msg As String = String.Format("Warnung: Eine der Brutto Summen ist nicht korrekt. Soll={0} <> Ist={1}", BruttoCheck, row.SummeBrutto)
            ModuleLog.WriteLog(msg)
        End If
        Return dsV
    End Function

    ''' <summary>
    ''' Maps "true"/"false" case-insensitively to "JA"/"NEIN"; other text passes through unchanged.
    ''' </summary>
    Function TranslateBool(boolStr As String) As String
        If boolStr.ToLower = "true" Then Return "JA"
        If boolStr.ToLower = "false" Then Return "NEIN"
        Return boolStr
    End Function

    ''' <summary>
    ''' Adds one position and updates the caller's state through ByRef: pos moves to the next ID,
    ''' and the header totals and the gross check grow by the unit amounts times Stk.
    ''' </summary>
    Private Sub AddPosition(ExtSystem As String, ByRef auftrag As dsVorgang, ByRef r As dsVorgang.buchvorgangRow, ByRef pos As Integer,
                            Kategorie As String, ExternalId As String, Bezeichnung As String,
                            Stk As Decimal, Preis_Netto As Decimal, MWSTSatz As Integer, Preis_Brutto As Decimal, ByRef SummeBruttoCheck As Decimal)
        Dim artRow As dsVorgang._buchvorgang_artikelRow = auftrag._buchvorgang_artikel.NewRow
        artRow.ID = pos
        artRow.Nummer = r.Nummer
        artRow.Typ = r.Typ
        artRow.ErstelltAm = Now
        ' The article is created or matched through ExternalId, for example "deliverycosts" or an
        ' option id, under the given category.
        artRow.ArtNr = ImportArtikel.ImportArtikel(ExtSystem, ExternalId, Bezeichnung, Kategorie, Preis_Netto, Preis_Brutto, MWSTSatz, "", "", False, True, "", False, False)
        artRow.Bezeichnung = Bezeichnung
        artRow.Stk = Stk
        artRow.Preis_Netto = Preis_Netto
        artRow.Preis_Brutto = Preis_Brutto
        ' Tax is stored per unit as gross minus net, so a net value derived without rounding can
        ' leave more than two decimals.
        artRow.MWST = artRow.Preis_Brutto - artRow.Preis_Netto
        artRow.MWSTSatz = MWSTSatz

        auftrag._buchvorgang_artikel.Rows.Add(artRow)
        pos = pos + 1
        r.Summe = r.Summe + Preis_Netto * Stk
        r.SummeMWST = r.SummeMWST + (artRow.Preis_Brutto - artRow.Preis_Netto) * Stk
        SummeBruttoCheck = SummeBruttoCheck + Preis_Brutto * Stk
    End Sub


    ''' <summary>
    ''' Returns def when the column is missing, the value is null or DBNull, or parsing fails;
    ''' failures are logged. Dots are turned into commas before parsing, as for the order total.
    ''' </summary>
    Function GetDecimal(prod As DataRow, propname As String, Optional def As Decimal = 0) As Decimal
        Try
            Dim value = prod(propname)
            If Not value Is Nothing AndAlso Not IsDBNull(value) Then Return Decimal.Parse(Replace(value.ToString, ".", ","))
        Catch ex As Exception
            ModuleLog.WriteLog("GetDecimal Error for property " & propname & ": " & ex.Message)
        End Try
        Return def
    End Function

    ''' <summary>
    ''' Same fallback rules as GetDecimal, but converts with CInt, which rounds fractional values.
    ''' </summary>
    Function GetInteger(prod As DataRow, propname As String, def As Integer) As Integer
        Try
            Dim value = prod(propname)
            If Not value Is Nothing AndAlso Not IsDBNull(value) Then Return CInt(value)
        Catch ex As Exception
            ModuleLog.WriteLog("GetInteger Error for property " & propname & ": " & ex.Message)
        End Try
        Return def
    End Function
    ''' <summary>
    ''' Maps three known English payment texts to German labels; unknown text is returned unchanged.
    ''' </summary>
    Private Function Translate(english As String) As String
        If english = "ASAP" Then Return "SOFORT"
        If english = "CASH" Then Return "Bar"
        If english = "PIN AT DOORSTEP" Then Return "BANKOMAT"
        Return english
    End Function
    ''' <summary>
    ''' Sucht nach dem sideDishName in Bezeichnung und gibt das teuerste range als Rowresultat zurück
    ''' </summary>
    Private Function LadeArtikel(sideDishName As String) As DataRow
        ' Only articles with ProduktAktivOnline not zero are searched; sorting by gross price
        ' descending with limit 1 returns a single row.
        Using CmdArtikel As New MySqlCommand("select artnr, Bezeichnung, MWST, PreisATS, PreisATS_Brutto from grArtikel where Bezeichnung like @Bezeichnung and ProduktAktivOnline<>0 order by PreisATS_Brutto desc limit 1")
            CmdArtikel.Parameters.AddWithValue("Bezeichnung", sideDishName)
            Dim res As DataTable = ModuleCommons.OpenRecordsetInMemory(CmdArtikel)
            ' Returns Nothing when the query result is missing or has no rows, which the side-dish
            ' code treats as "no override".
            If Not res Is Nothing AndAlso res.Rows.Count > 0 Then
                Return res.Rows(0)
            End If
        End Using
        Return Nothing
    End Function


End Class
