' Stand-in for the maker's customer DataSet (dsAdressen and its table adapters), which can't be had.
' Customers live in the IntraSell tables ofadressen, ofadressen-settings and ofadressen-weitere.
Imports IntraSell_Net_Base

Namespace IntraSell_DLL
    Public Class dsAdressen
        Inherits DataSet

        ''' <summary>The columns of ofadressen, shared with dsVorgaenge.</summary>
        Friend Const AdressenSpalten = "IDNR:Integer,Status:String,Firma:String,Name:String,Vorname:String,Tel:String,Mobil:String,Email:String,AngelegtAn:Date,BHReferenz:String,Adresse:String,PLZ:String,Ort:String"

        Public Sub New()
            Tables.Add(New ofadressenDataTable)
            Tables.Add(New _ofadressen_settingsDataTable)
            Tables.Add(New _ofadressen_weitereDataTable)
        End Sub

        Public ReadOnly Property ofadressen As ofadressenDataTable
            Get
                Return Tables("ofadressen")
            End Get
        End Property
        Public ReadOnly Property _ofadressen_settings As _ofadressen_settingsDataTable
            Get
                Return Tables("ofadressen-settings")
            End Get
        End Property
        Public ReadOnly Property _ofadressen_weitere As _ofadressen_weitereDataTable
            Get
                Return Tables("ofadressen-weitere")
            End Get
        End Property

        Public Class ofadressenDataTable
            Inherits TypedTable(Of ofadressenRow)

            Public Sub New()
                MyBase.New("ofadressen", AdressenSpalten)
            End Sub

            Public Function NewofadressenRow() As ofadressenRow
                Return NewRow()
            End Function
        End Class

        Public Class _ofadressen_settingsDataTable
            Inherits TypedTable(Of _ofadressen_settingsRow)

            Public Sub New()
                MyBase.New("ofadressen-settings", "IDNR:Integer,Kundengruppe:String")
            End Sub

            Public Function New_ofadressen_settingsRow() As _ofadressen_settingsRow
                Return NewRow()
            End Function
        End Class

        Public Class _ofadressen_weitereDataTable
            Inherits TypedTable(Of _ofadressen_weitereRow)

            Public Sub New()
                MyBase.New("ofadressen-weitere", "IDNR:Integer")
            End Sub
        End Class

        Public Class ofadressenRow
            Inherits TypedRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
            ''' <summary>
            ''' The getters convert the stored value by late binding, so reading a DBNull column
            ''' throws an InvalidCastException. A Visual Studio generated row throws a
            ''' StrongTypingException instead, so code that catches only that exception will not see
            ''' this one.
            ''' </summary>
            Public Property IDNR As Integer
                Get
                    Return Me("IDNR")
                End Get
                Set(value As Integer)
                    Me("IDNR") = value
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
            Public Property Firma As String
                Get
                    Return Me("Firma")
                End Get
                Set(value As String)
                    Me("Firma") = value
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
            Public Property Vorname As String
                Get
                    Return Me("Vorname")
                End Get
                Set(value As String)
                    Me("Vorname") = value
                End Set
            End Property
            Public Property Tel As String
                Get
                    Return Me("Tel")
                End Get
                Set(value As String)
                    Me("Tel") = value
                End Set
            End Property
            Public Property Mobil As String
                Get
                    Return Me("Mobil")
                End Get
                Set(value As String)
                    Me("Mobil") = value
                End Set
            End Property
            Public Property Email As String
                Get
                    Return Me("Email")
                End Get
                Set(value As String)
                    Me("Email") = value
                End Set
            End Property
            Public Property AngelegtAn As Date
                Get
                    Return Me("AngelegtAn")
                End Get
                Set(value As Date)
                    Me("AngelegtAn") = value
                End Set
            End Property
            Public Property BHReferenz As String
                Get
                    Return Me("BHReferenz")
                End Get
                Set(value As String)
                    Me("BHReferenz") = value
                End Set
            End Property
            Public Property Adresse As String
                Get
                    Return Me("Adresse")
                End Get
                Set(value As String)
                    Me("Adresse") = value
                End Set
            End Property
            Public Property PLZ As String
                Get
                    Return Me("PLZ")
                End Get
                Set(value As String)
                    Me("PLZ") = value
                End Set
            End Property
            Public Property Ort As String
                Get
                    Return Me("Ort")
                End Get
                Set(value As String)
                    Me("Ort") = value
                End Set
            End Property
        End Class

        Public Class _ofadressen_settingsRow
            Inherits TypedRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
            Public Property IDNR As Integer
                Get
                    Return Me("IDNR")
                End Get
                Set(value As Integer)
                    Me("IDNR") = value
                End Set
            End Property
            Public Property Kundengruppe As String
                Get
                    Return Me("Kundengruppe")
                End Get
                Set(value As String)
                    Me("Kundengruppe") = value
                End Set
            End Property
        End Class

        Public Class _ofadressen_weitereRow
            Inherits TypedRow

            Protected Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub
            Public Property IDNR As Integer
                Get
                    Return Me("IDNR")
                End Get
                Set(value As Integer)
                    Me("IDNR") = value
                End Set
            End Property
        End Class

    End Class
End Namespace

Namespace IntraSell_Net_Base.dsAdressenTableAdapters
    ''' <summary>
    ''' Connection stays Nothing until a caller sets it. A generated table adapter builds its own
    ''' connection from the application's connection string when none is set. Here FillByIDNR and
    ''' Update fail unless a connection is assigned first.
    ''' </summary>
    Public Class ofadressenTableAdapter
        Inherits TypedTableAdapter

        Public Sub New()
            MyBase.New("ofAdressen")
        End Sub

        ''' <summary>
        ''' FillWhere appends to the rows already in the table. A generated Fill clears the table
        ''' first while ClearBeforeFill is True, which is its default. Filling the same table twice
        ''' here leaves the customer in it twice, since no primary key is set to merge on.
        ''' </summary>
        Public Function FillByIDNR(table As IntraSell_DLL.dsAdressen.ofadressenDataTable, idnr As Integer) As Integer
            Return FillWhere(table, "IDNR = @p0", idnr)
        End Function
    End Class

    Public Class ofadressen_settingsTableAdapter
        Inherits TypedTableAdapter

        Public Sub New()
            MyBase.New("ofadressen-settings")
        End Sub
    End Class

    Public Class ofadressen_weitereTableAdapter
        Inherits TypedTableAdapter

        Public Sub New()
            MyBase.New("ofadressen-weitere")
        End Sub
    End Class
End Namespace
