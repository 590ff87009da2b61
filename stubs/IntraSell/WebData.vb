' Stand-in for the maker's IntraSell_Net_Web_Data_DLL library (WebOrderData, ModuleImportVorgang),
' which can't be had. ImportFile books one order file of the order XML format as an AU order with its customer and totals.
Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports IntraSell_Net_Base.dsVorgangTableAdapters
Imports MySql.Data.MySqlClient

Namespace IntraSell_Net_Web_Data_DLL
    Public Class WebOrderData
        Inherits dsVorgang
    End Class

    Public Module ModuleImportVorgang
        ''' <summary>Books the order of the file (Woher system:orderid:name) with its customer, products and totals; Nothing when it is booked already.</summary>
        Public Function ImportFile(fileName As String, system As String) As dsVorgang.buchvorgangRow
            Dim order As New DataSet
            order.ReadXml(fileName, XmlReadMode.InferSchema)
            Dim woher = system & ":orderid:" & Path.GetFileNameWithoutExtension(fileName)
            If FirstRow(Command("SELECT 1 FROM buchVorgang WHERE Typ = 'AU' AND Woher = @p0", woher)) IsNot Nothing Then Return Nothing
            Dim o = order.Tables("order").Rows(0)
            Dim ds As New WebOrderData
            Dim v = ds.buchvorgang.NewTypedRow()
            v.Typ = "AU"
            v.Nummer = New IntraSellVorgang().GetNewVorgangNummer("AU", 0)
            v.System = system
            v.Status = "Neu"
            v.KundNr = If(order.Tables("customer") Is Nothing, 0, Kunde(order, system))
            v.Woher = woher
            v.Datum = If(o.Table.Columns.Contains("orderdate"), CDate(o("orderdate")), Now)
            v.ErstelltAm = Now
            ds.buchvorgang.AddbuchvorgangRow(v)
            Dim products = order.Tables("product")
            For i = 0 To If(products Is Nothing, 0, products.Rows.Count) - 1
                Dim p = products.Rows(i)
                Dim a = ds._buchvorgang_artikel.NewTypedRow()
                a.Typ = v.Typ
                a.Nummer = v.Nummer
                a.ID = i + 1
                a.Bezeichnung = p("name").ToString()
                a.Stk = Val(p("number").ToString())
                a.Preis_Brutto = Val(p("price").ToString())
                a.ErstelltAm = Now
                ds._buchvorgang_artikel.Rows.Add(a)
            Next
            Using conn As New MySqlConnection(GetConnString())
                conn.Open()
                Dim trans = conn.BeginTransaction()
                Call New buchvorgangTableAdapter With {.Connection = conn}.Update(ds)
                Call New buchvorgang_artikelTableAdapter With {.Connection = conn}.Update(ds)
                intrasell.vorgang.SetSummeVorgang(v.Typ, v.Nummer, conn)
                trans.Commit()
            End Using
            Return v
        End Function

        ''' <summary>The customer in ofAdressen with the file's name and address, else a new one made from the file's customer and delivery address.</summary>
        Private Function Kunde(order As DataSet, system As String) As Integer
            Dim text = Function(table As String, column As String) If(order.Tables(table)?.Columns.Contains(column), order.Tables(table).Rows(0)(column).ToString(), "")
            Dim adresse = Trim(text("deliveryaddress", "street") & " " & text("deliveryaddress", "housenumber"))
            Dim found = FirstRow(Command("SELECT IDNR FROM ofAdressen WHERE Name = @p0 AND Adresse LIKE CONCAT(@p1, '%') ORDER BY IDNR", text("customer", "lastname"), adresse))
            If found IsNot Nothing Then Return CInt(found)
            Dim idnr = intrasell.vars.NextId("ofAdressen", "IDNR", "", True)
            FirstRow(Command("INSERT INTO ofAdressen (IDNR, Status, Firma, Name, Vorname, Tel, Email, AngelegtAn, BHReferenz, Adresse, PLZ, Ort) VALUES (@p0, 'Neu', @p1, @p2, @p3, @p4, @p5, NOW(), @p6, @p7, @p8, @p9)",
                             idnr, text("customer", "customerbusinessname"), text("customer", "lastname"), text("customer", "firstname"), text("customer", "customertelephone"),
                             text("customer", "email"), system, adresse, text("deliveryaddress", "postcode"), text("deliveryaddress", "city")))
            Return idnr
        End Function
    End Module
End Namespace

Namespace IntraSell_Net_Base
    Public Module ModuleBuchVorgangDaten
        ''' <summary>Fills ds with the order, its customer, its properties and its positions.</summary>
        Public Sub LadeVorgangNummer(ds As dsVorgaenge, typ As String, nummer As Integer)
            Using conn As New MySqlConnection(GetConnString())
                Call New dsVorgangTableAdapters.buchvorgangTableAdapter With {.Connection = conn}.FillWhere(ds.buchvorgang, "Typ = @p0 AND Nummer = @p1", typ, nummer)
                Call New dsVorgangTableAdapters.buchvorgaengeeigenschaftenTableAdapter With {.Connection = conn}.FillWhere(ds.buchvorgaengeeigenschaften, "VorgangTyp = @p0 AND Nummer = @p1", typ, nummer)
                Call New dsVorgangTableAdapters.buchvorgang_artikelTableAdapter With {.Connection = conn}.FillWhere(ds._buchvorgang_artikel, "Typ = @p0 AND Nummer = @p1 ORDER BY ID", typ, nummer)
                If ds.buchvorgang.Rows.Count > 0 Then
                    Call New dsAdressenTableAdapters.ofadressenTableAdapter With {.Connection = conn}.FillWhere(ds.ofadressen, "IDNR = @p0", ds.buchvorgang.Rows(0)("KundNr"))
                End If
            End Using
        End Sub
    End Module
End Namespace
