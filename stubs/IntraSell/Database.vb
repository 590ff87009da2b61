' Stand-in for the maker's IntraSell_DLL library (FunctionsDB, FunctionsVars, ModuleCommons, ModuleDOS,
' IntraSellVorgang, IntraSellKunden, ClassDBUpgrade, AppConfigFileSettings and the intrasell object),
' which can't be had. Reads and writes IntraSell's MySQL/MariaDB database through MySql.Data.
Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace IntraSell_DLL
    Public Module FunctionsDB
        Public Function IsNull(value As Object) As Boolean
            Return value Is Nothing OrElse IsDBNull(value)
        End Function

        ''' <summary>The connection given to intrasell.Init, else the stored setting.</summary>
        Public Function GetConnString() As String
            If intrasell.ConnectionString IsNot Nothing Then Return intrasell.ConnectionString
            Return New ClassSettings().Read("intrasell_daten_2_ConnectionString")
        End Function

        ''' <summary>Runs cmd on its own connection, or on a new one when it has none.</summary>
        Friend Function Execute(Of T)(cmd As MySqlCommand, run As Func(Of MySqlCommand, T)) As T
            If cmd.Connection IsNot Nothing Then
                If cmd.Connection.State = ConnectionState.Open Then Return run(cmd)
                cmd.Connection.Open()
                Try
                    Return run(cmd)
                Finally
                    cmd.Connection.Close()
                End Try
            End If
            Using conn As New MySqlConnection(GetConnString())
                conn.Open()
                cmd.Connection = conn
                Try
                    Return run(cmd)
                Finally
                    cmd.Connection = Nothing
                End Try
            End Using
        End Function

        Friend Function Command(sql As String, ParamArray values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function
    End Module

    ''' <summary>IntraSell-wide variables, kept in the table grvariablen.</summary>
    Public Module FunctionsVars
        Public Function FirstRow(sql As String) As Object
            Using cmd As New MySqlCommand(sql)
                Return FirstRow(cmd)
            End Using
        End Function

        ''' <summary>First column of the first row; Nothing when there is no row.</summary>
        Public Function FirstRow(cmd As MySqlCommand) As Object
            Return Execute(cmd, Function(c) c.ExecuteScalar())
        End Function

        Public Function ExistsVarValue(name As String) As Boolean
            Return FirstRow(Command("SELECT 1 FROM grvariablen WHERE Name = @p0", name)) IsNot Nothing
        End Function

        Public Function VarValue_Default(name As String, defaultValue As String) As String
            Dim v = FirstRow(Command("SELECT Wert FROM grvariablen WHERE Name = @p0", name))
            Return If(IsNull(v), defaultValue, v.ToString())
        End Function

        Public Function VarValue(name As String) As String
            Return VarValue_Default(name, "")
        End Function

        Public Sub SetVarValue(name As String, value As String)
            FirstRow(Command("REPLACE INTO grvariablen (Name, Wert) VALUES (@p0, @p1)", name, value))
        End Sub

        Public Sub SetVarValueBool(name As String, value As Boolean)
            SetVarValue(name, value.ToString().ToLower())
        End Sub
    End Module

    Public Module ModuleCommons
        Public appPath As String = AppDomain.CurrentDomain.BaseDirectory

        Public Function OpenRecordsetInMemory(cmd As MySqlCommand) As DataTable
            Return Execute(cmd, Function(c)
                                    Dim t As New DataTable
                                    Using da As New MySqlDataAdapter(c)
                                        da.Fill(t)
                                    End Using
                                    Return t
                                End Function)
        End Function
    End Module

    Public Module ModuleDOS
        ''' <summary>Files with the extension, as folder & "\" & name; empty when the folder is missing.</summary>
        Public Function ListFilesInFolder(folder As String, recursive As Boolean, extension As String) As String()
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return New String() {}
            Dim opt = If(recursive, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)
            Return Directory.GetFiles(folder, "*." & extension, opt).OrderBy(Function(f) File.GetLastWriteTime(f)).
                Select(Function(f) folder.TrimEnd("\"c, "/"c) & "\" & Path.GetFileName(f)).ToArray()
        End Function
    End Module

    ''' <summary>The program's IntraSell connection and its services.</summary>
    Public NotInheritable Class intrasell
        Public Shared ConnectionString As String
        Public Shared MySQLConn As MySqlConnection
        Public Shared vorgang As New IntraSellVorgang
        Public Shared preise As New IntraSellPreise
        Public Shared vars As New IntraSellVars

        Public Shared Sub Init(connectionString As String)
            intrasell.ConnectionString = connectionString
            MySQLConn = New MySqlConnection(connectionString)
            MySQLConn.Open()
            vorgang.Init(connectionString)
        End Sub

        Public Shared Sub CloseConn()
            If MySQLConn IsNot Nothing Then MySQLConn.Close()
        End Sub
    End Class

    Public Class IntraSellVars
        Public Function FirstRow(cmd As MySqlCommand) As Object
            Return FunctionsVars.FirstRow(cmd)
        End Function

        ''' <summary>The next free number of a table's column.</summary>
        Public Function NextId(table As String, column As String, where As String, lockTable As Boolean) As Integer
            Return CInt(FunctionsVars.FirstRow($"SELECT COALESCE(MAX(`{column}`), 0) + 1 FROM `{table}`" & If(where = "", "", " WHERE " & where)))
        End Function
    End Class

    Public Class IntraSellPreise
        Public Function GetMWSTArtikel(artNr As Integer, datum As Object) As Decimal
            Dim v = FirstRow(Command("SELECT MWST FROM grArtikel WHERE ArtNr = @p0", artNr))
            Return If(IsNull(v), 0D, CDec(v))
        End Function

        Public Function GetPreis(kundNr As Integer, artNr As Integer, stk As Decimal, waehrung As String, datum As Object) As Decimal
            Dim v = FirstRow(Command("SELECT PreisATS FROM grArtikel WHERE ArtNr = @p0", artNr))
            Return If(IsNull(v), 0D, CDec(v))
        End Function
    End Class

    ''' <summary>Orders (Vorgänge): numbers, status, totals and properties.</summary>
    Public Class IntraSellVorgang
        Private connStr As String

        Public Sub Init(connectionString As String)
            connStr = connectionString
        End Sub

        Private Function Run(cmd As MySqlCommand) As Object
            Using conn As New MySqlConnection(If(connStr, GetConnString()))
                conn.Open()
                cmd.Connection = conn
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function GetNewVorgangNummer(typ As String, kundNr As Integer) As Integer
            Return CInt(Run(Command("SELECT COALESCE(MAX(Nummer), 0) + 1 FROM buchVorgang WHERE Typ = @p0", typ)))
        End Function

        ''' <summary>The property's value; Nothing when the order has no such property.</summary>
        Public Function GetVorgangEigenschaft(typ As String, nummer As Integer, name As String) As Object
            Return Run(Command("SELECT Value FROM buchvorgaengeeigenschaften WHERE VorgangTyp = @p0 AND Nummer = @p1 AND Name = @p2", typ, nummer, name))
        End Function

        Public Sub SetVorgangEigenschaft(typ As String, nummer As Integer, name As String, value As String)
            Run(Command("REPLACE INTO buchvorgaengeeigenschaften (VorgangTyp, Nummer, Name, Value) VALUES (@p0, @p1, @p2, @p3)", typ, nummer, name, value))
        End Sub

        Public Sub SetVorgangStatus(typ As String, nummer As Integer, status As String)
            Run(Command("UPDATE buchVorgang SET Status = @p2 WHERE Typ = @p0 AND Nummer = @p1", typ, nummer, status))
        End Sub

        ''' <summary>Sets the order's net, VAT and gross totals from its positions, on conn.</summary>
        Public Sub SetSummeVorgang(typ As String, nummer As Integer, conn As MySqlConnection)
            Using cmd = Command("UPDATE buchVorgang v SET " &
                                "Summe = (SELECT COALESCE(SUM(Stk * Preis_Netto), 0) FROM `buchvorgang-artikel` a WHERE a.Typ = v.Typ AND a.Nummer = v.Nummer), " &
                                "SummeMWST = (SELECT COALESCE(SUM(Stk * MWST), 0) FROM `buchvorgang-artikel` a WHERE a.Typ = v.Typ AND a.Nummer = v.Nummer), " &
                                "SummeBrutto = (SELECT COALESCE(SUM(Stk * Preis_Brutto), 0) FROM `buchvorgang-artikel` a WHERE a.Typ = v.Typ AND a.Nummer = v.Nummer) " &
                                "WHERE v.Typ = @p0 AND v.Nummer = @p1", typ, nummer)
                cmd.Connection = conn
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    Public Class IntraSellKunden
        ''' <summary>Adds the postcode and town to grplz unless they are there.</summary>
        Public Shared Sub GetPLZCreateIfNeeded(land As Integer, ort As String, plz As String)
            FirstRow(Command("INSERT IGNORE INTO grplz (Land, PLZ, Ort) VALUES (@p0, @p1, @p2)", land, plz, ort))
        End Sub
    End Class

    Public Class ClassDBUpgrade
        ''' <summary>Runs the upgrade scripts that ship inside this library (sql/*.sql), in name order, on the IntraSell database.</summary>
        Public Shared Sub ProcessAllSQLFilesStatic()
            Dim asm = GetType(ClassDBUpgrade).Assembly
            Using conn As New MySqlConnection(GetConnString())
                conn.Open()
                For Each name In asm.GetManifestResourceNames().Where(Function(n) n.EndsWith(".sql")).OrderBy(Function(n) n)
                    ModuleLog.WriteLog("SQL " & name)
                    Using reader As New StreamReader(asm.GetManifestResourceStream(name))
                        Call New MySqlScript(conn, reader.ReadToEnd()).Execute()
                    End Using
                Next
            End Using
        End Sub
    End Class

    Public Class AppConfigFileSettings
        ''' <summary>Writes a connection string into the program's .config file.</summary>
        Public Shared Sub UpdateAppSettings(key As String, value As String)
            Dim config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim cs = config.ConnectionStrings.ConnectionStrings(key)
            If cs Is Nothing Then
                config.ConnectionStrings.ConnectionStrings.Add(New ConnectionStringSettings(key, value))
            Else
                cs.ConnectionString = value
            End If
            config.Save(ConfigurationSaveMode.Modified)
            ConfigurationManager.RefreshSection("connectionStrings")
        End Sub
    End Class
End Namespace
