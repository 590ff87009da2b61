' Stand-in for the maker's IntraSell_Net_Base library (dsVorgang, dsVorgaenge, their table adapters,
' ModuleBuchVorgangDaten, VorgangInBearbeitung), which can't be had. Orders live in the IntraSell
' tables buchvorgang, buchvorgang-artikel and buchvorgaengeeigenschaften (stubs/IntraSell/sql).
Imports MySql.Data.MySqlClient

Namespace IntraSell_Net_Base
    ''' <summary>An order with its positions and properties.</summary>
    Public Class dsVorgang
        Inherits DataSet

        ''' <summary>The columns of the tables, shared with dsVorgaenge.</summary>
        Friend Const BuchvorgangSpalten = "System:String,Status:String,KundNr:Integer,Typ:String,Nummer:Integer,Woher:String,Datum:Date,Bezahlt:Boolean,Ausgedruckt:Boolean,Abgeschlossen:Boolean,ErstelltAm:Date,ExterneReferenz:String,TransportMethode:String,Zustellzeit:String,Notiz:String,Summe:Decimal,SummeMWST:Decimal,SummeBrutto:Decimal,ZahlungsMethode:String"
        Friend Const ArtikelSpalten = "ID:Integer,Nummer:Integer,Typ:String,Stk:Decimal,ArtNr:Integer,Bezeichnung:String,ErstelltAm:Date,Preis_Netto:Decimal,Preis_Brutto:Decimal,MWST:Decimal,MWSTSatz:Decimal"
        Friend Const EigenschaftenSpalten = "VorgangTyp:String,Nummer:Integer,Name:String,Value:String"

        Public Sub New()
            Tables.Add(New buchvorgangDataTable)
            Tables.Add(New _buchvorgang_artikelDataTable)
            Tables.Add(New buchvorgaengeeigenschaftenDataTable)
        End Sub

        Public ReadOnly Property buchvorgang As buchvorgangDataTable
            Get
                Return Tables("buchvorgang")
            End Get
        End Property
        Public ReadOnly Property _buchvorgang_artikel As _buchvorgang_artikelDataTable
            Get
                Return Tables("buchvorgang-artikel")
            End Get
        End Property
        Public ReadOnly Property buchvorgaengeeigenschaften As buchvorgaengeeigenschaftenDataTable
            Get
                Return Tables("buchvorgaengeeigenschaften")
            End Get
        End Property

        Public Class buchvorgangDataTable
            Inherits TypedTable(Of buchvorgangRow)

            Public Sub New()
                MyBase.New("buchvorgang", BuchvorgangSpalten)
            End Sub

            Public Sub AddbuchvorgangRow(row As buchvorgangRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class _buchvorgang_artikelDataTable
            Inherits TypedTable(Of _buchvorgang_artikelRow)

            Public Sub New()
                MyBase.New("buchvorgang-artikel", ArtikelSpalten)
            End Sub
        End Class

        Public Class buchvorgaengeeigenschaftenDataTable
            Inherits TypedTable(Of buchvorgaengeeigenschaftenRow)

            Public Sub New()
                MyBase.New("buchvorgaengeeigenschaften", EigenschaftenSpalten)
            End Sub
        End Class

        ''' <summary>
        ''' As with the customer rows, a property read on a DBNull column throws an
        ''' InvalidCastException, not the StrongTypingException of a generated typed row.
        ''' </summary>
        Public Class buchvorgangRow
            Inherits TypedRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
            Public Property System As String
                Get
                    Return Me("System")
                End Get
                Set(value As String)
                    Me("System") = value
                End Set
            End Property
            Public Property Status As String
                Get
                    Return Me("Status")
                End Get
                Set(value As String)
                    Me("Status") = value
                End Set
            End Property
            Public Property KundNr As Integer
                Get
                    Return Me("KundNr")
                End Get
                Set(value As Integer)
                    Me("KundNr") = value
                End Set
            End Property
            Public Property Typ As String
                Get
                    Return Me("Typ")
                End Get
                Set(value As String)
                    Me("Typ") = value
                End Set
            End Property
            Public Property Nummer As Integer
                Get
                    Return Me("Nummer")
                End Get
                Set(value As Integer)
                    Me("Nummer") = value
                End Set
            End Property
            Public Property Woher As String
                Get
                    Return Me("Woher")
                End Get
                Set(value As String)
                    Me("Woher") = value
                End Set
            End Property
            Public Property Datum As Date
                Get
                    Return Me("Datum")
                End Get
                Set(value As Date)
                    Me("Datum") = value
                End Set
            End Property
            Public Property Bezahlt As Boolean
                Get
                    Return Me("Bezahlt")
                End Get
                Set(value As Boolean)
                    Me("Bezahlt") = value
                End Set
            End Property
            Public Property Ausgedruckt As Boolean
                Get
                    Return Me("Ausgedruckt")
                End Get
                Set(value As Boolean)
                    Me("Ausgedruckt") = value
                End Set
            End Property
            Public Property Abgeschlossen As Boolean
                Get
                    Return Me("Abgeschlossen")
                End Get
                Set(value As Boolean)
                    Me("Abgeschlossen") = value
                End Set
            End Property
            Public Property ErstelltAm As Date
                Get
                    Return Me("ErstelltAm")
                End Get
                Set(value As Date)
                    Me("ErstelltAm") = value
                End Set
            End Property
            Public Property ExterneReferenz As String
                Get
                    Return Me("ExterneReferenz")
                End Get
                Set(value As String)
                    Me("ExterneReferenz") = value
                End Set
            End Property
            Public Property TransportMethode As String
                Get
                    Return Me("TransportMethode")
                End Get
                Set(value As String)
                    Me("TransportMethode") = value
                End Set
            End Property
            Public Property Zustellzeit As String
                Get
                    Return Me("Zustellzeit")
                End Get
                Set(value As String)
                    Me("Zustellzeit") = value
                End Set
            End Property
            Public Property Notiz As String
                Get
                    Return Me("Notiz")
                End Get
                Set(value As String)
                    Me("Notiz") = value
                End Set
            End Property
            Public Property Summe As Decimal
                Get
                    Return Me("Summe")
                End Get
                Set(value As Decimal)
                    Me("Summe") = value
                End Set
            End Property
            Public Property SummeMWST As Decimal
                Get
                    Return Me("SummeMWST")
                End Get
                Set(value As Decimal)
                    Me("SummeMWST") = value
                End Set
            End Property
            Public Property SummeBrutto As Decimal
                Get
                    Return Me("SummeBrutto")
                End Get
                Set(value As Decimal)
                    Me("SummeBrutto") = value
                End Set
            End Property
            Public Property ZahlungsMethode As String
                Get
                    Return Me("ZahlungsMethode")
                End Get
                Set(value As String)
                    Me("ZahlungsMethode") = value
                End Set
            End Property
        End Class

        Public Class _buchvorgang_artikelRow
            Inherits TypedRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
            Public Property ID As Integer
                Get
                    Return Me("ID")
                End Get
                Set(value As Integer)
                    Me("ID") = value
                End Set
            End Property
            Public Property Nummer As Integer
                Get
                    Return Me("Nummer")
                End Get
                Set(value As Integer)
                    Me("Nummer") = value
                End Set
            End Property
            Public Property Typ As String
                Get
                    Return Me("Typ")
                End Get
                Set(value As String)
                    Me("Typ") = value
                End Set
            End Property
            Public Property Stk As Decimal
                Get
                    Return Me("Stk")
                End Get
                Set(value As Decimal)
                    Me("Stk") = value
                End Set
            End Property
            Public Property ArtNr As Integer
                Get
                    Return Me("ArtNr")
                End Get
                Set(value As Integer)
                    Me("ArtNr") = value
                End Set
            End Property
            Public Property Bezeichnung As String
                Get
                    Return Me("Bezeichnung")
                End Get
                Set(value As String)
                    Me("Bezeichnung") = value
                End Set
            End Property
            Public Property ErstelltAm As Date
                Get
                    Return Me("ErstelltAm")
                End Get
                Set(value As Date)
                    Me("ErstelltAm") = value
                End Set
            End Property
            Public Property Preis_Netto As Decimal
                Get
                    Return Me("Preis_Netto")
                End Get
                Set(value As Decimal)
                    Me("Preis_Netto") = value
                End Set
            End Property
            Public Property Preis_Brutto As Decimal
                Get
                    Return Me("Preis_Brutto")
                End Get
                Set(value As Decimal)
                    Me("Preis_Brutto") = value
                End Set
            End Property
            Public Property MWST As Decimal
                Get
                    Return Me("MWST")
                End Get
                Set(value As Decimal)
                    Me("MWST") = value
                End Set
            End Property
            Public Property MWSTSatz As Decimal
                Get
                    Return Me("MWSTSatz")
                End Get
                Set(value As Decimal)
                    Me("MWSTSatz") = value
                End Set
            End Property
        End Class

        Public Class buchvorgaengeeigenschaftenRow
            Inherits TypedRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
            Public Property VorgangTyp As String
                Get
                    Return Me("VorgangTyp")
                End Get
                Set(value As String)
                    Me("VorgangTyp") = value
                End Set
            End Property
            Public Property Nummer As Integer
                Get
                    Return Me("Nummer")
                End Get
                Set(value As Integer)
                    Me("Nummer") = value
                End Set
            End Property
            Public Property Name As String
                Get
                    Return Me("Name")
                End Get
                Set(value As String)
                    Me("Name") = value
                End Set
            End Property
            Public Property Value As String
                Get
                    Return Me("Value")
                End Get
                Set(value As String)
                    Me("Value") = value
                End Set
            End Property
        End Class

    End Class

    ''' <summary>An order as loaded for print and export: head, customer, properties, positions.</summary>
    Public Class dsVorgaenge
        Inherits DataSet

        Public Sub New()
            Tables.Add(New buchvorgangDataTable)
            Tables.Add(New ofadressenDataTable)
            Tables.Add(New buchvorgaengeeigenschaftenDataTable)
            Tables.Add(New _buchvorgang_artikelDataTable)
        End Sub

        Public ReadOnly Property buchvorgang As buchvorgangDataTable
            Get
                Return Tables("buchvorgang")
            End Get
        End Property
        Public ReadOnly Property ofadressen As ofadressenDataTable
            Get
                Return Tables("ofadressen")
            End Get
        End Property
        Public ReadOnly Property buchvorgaengeeigenschaften As buchvorgaengeeigenschaftenDataTable
            Get
                Return Tables("buchvorgaengeeigenschaften")
            End Get
        End Property
        Public ReadOnly Property _buchvorgang_artikel As _buchvorgang_artikelDataTable
            Get
                Return Tables("buchvorgang-artikel")
            End Get
        End Property

        Public Class buchvorgangDataTable
            Inherits TypedTable(Of buchvorgangRow)

            Public Sub New()
                MyBase.New("buchvorgang", dsVorgang.BuchvorgangSpalten)
            End Sub
        End Class

        Public Class ofadressenDataTable
            Inherits TypedTable(Of ofadressenRow)

            Public Sub New()
                MyBase.New("ofadressen", IntraSell_DLL.dsAdressen.AdressenSpalten)
            End Sub
        End Class

        Public Class buchvorgaengeeigenschaftenDataTable
            Inherits TypedTable(Of buchvorgaengeeigenschaftenRow)

            Public Sub New()
                MyBase.New("buchvorgaengeeigenschaften", dsVorgang.EigenschaftenSpalten)
            End Sub
        End Class

        Public Class _buchvorgang_artikelDataTable
            Inherits TypedTable(Of _buchvorgang_artikelRow)

            Public Sub New()
                MyBase.New("buchvorgang-artikel", dsVorgang.ArtikelSpalten)
            End Sub
        End Class

        Public Class buchvorgangRow
            Inherits dsVorgang.buchvorgangRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
            Public Function IsSummeBruttoNull() As Boolean
                Return IsNull("SummeBrutto")
            End Function
            Public Function IsWoherNull() As Boolean
                Return IsNull("Woher")
            End Function
            Public Function IsTransportMethodeNull() As Boolean
                Return IsNull("TransportMethode")
            End Function
            Public Function IsZahlungsMethodeNull() As Boolean
                Return IsNull("ZahlungsMethode")
            End Function
            Public Function IsStatusNull() As Boolean
                Return IsNull("Status")
            End Function
            Public Function IsZustellzeitNull() As Boolean
                Return IsNull("Zustellzeit")
            End Function
        End Class

        Public Class ofadressenRow
            Inherits IntraSell_DLL.dsAdressen.ofadressenRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
            Public Function IsNameNull() As Boolean
                Return IsNull("Name")
            End Function
            Public Function IsVornameNull() As Boolean
                Return IsNull("Vorname")
            End Function
            Public Function IsEmailNull() As Boolean
                Return IsNull("Email")
            End Function
            Public Function IsTelNull() As Boolean
                Return IsNull("Tel")
            End Function
            Public Function IsMobilNull() As Boolean
                Return IsNull("Mobil")
            End Function
            Public Function IsFirmaNull() As Boolean
                Return IsNull("Firma")
            End Function
            Public Function IsOrtNull() As Boolean
                Return IsNull("Ort")
            End Function
            Public Function IsPLZNull() As Boolean
                Return IsNull("PLZ")
            End Function
            Public Function IsAdresseNull() As Boolean
                Return IsNull("Adresse")
            End Function
        End Class

        Public Class buchvorgaengeeigenschaftenRow
            Inherits dsVorgang.buchvorgaengeeigenschaftenRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
        End Class

        Public Class _buchvorgang_artikelRow
            Inherits dsVorgang._buchvorgang_artikelRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
        End Class

    End Class
End Namespace

Namespace IntraSell_Net_Base.dsVorgangTableAdapters
    ''' <summary>
    ''' The inherited Update sends only rows in the Added state, as INSERTs. Modified and deleted
    ''' rows are skipped and keep their state. A generated adapter's Update would also send their
    ''' UPDATE and DELETE statements. Connection must be assigned before any call, because nothing
    ''' here builds it from a connection string.
    ''' </summary>
    Public Class buchvorgangTableAdapter
        Inherits TypedTableAdapter

        Public Sub New()
            MyBase.New("buchVorgang")
        End Sub
    End Class

    ''' <summary>
    ''' Like the order adapter, this one inserts only added positions and fills without clearing the
    ''' target table first.
    ''' </summary>
    Public Class buchvorgang_artikelTableAdapter
        Inherits TypedTableAdapter

        Public Sub New()
            MyBase.New("buchvorgang-artikel")
        End Sub
    End Class

    Public Class buchvorgaengeeigenschaftenTableAdapter
        Inherits TypedTableAdapter

        Public Sub New()
            MyBase.New("buchvorgaengeeigenschaften")
        End Sub
    End Class
End Namespace
