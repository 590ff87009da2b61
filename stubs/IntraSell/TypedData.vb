' Stand-in for the typed DataSets of the maker's IntraSell_Net_Base library, which can't be had:
' a typed table whose NewRow gives its typed row, and a table adapter that inserts the new rows of a
' table into the IntraSell table of the same name and fills a table from a query.
Imports System.Reflection
Imports MySql.Data.MySqlClient

Namespace IntraSell_Net_Base
    Public Class TypedTable(Of TRow As DataRow)
        Inherits DataTable

        ''' <summary>columns: "Name:Type" with Type one of String, Integer, Decimal, Date, Boolean.</summary>
        Public Sub New(name As String, columnList As String)
            MyBase.New(name)
            For Each c In columnList.Split(","c)
                Dim p = c.Trim().Split(":"c)
                Columns.Add(p(0), Type.GetType("System." & p(1).Replace("Integer", "Int32").Replace("Date", "DateTime")))
            Next
        End Sub

        Protected Overrides Function GetRowType() As Type
            Return GetType(TRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return Activator.CreateInstance(GetType(TRow), BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance, Nothing, {builder}, Nothing)
        End Function

        Public Function NewTypedRow() As TRow
            Return NewRow()
        End Function
    End Class

    ''' <summary>A typed row; reading an empty column throws, as in a generated row.</summary>
    Public Class TypedRow
        Inherits DataRow

        Protected Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
    End Class

    ''' <summary>Inserts added rows into the table's IntraSell table; fills a table from a query.</summary>
    Public Class TypedTableAdapter
        Public Property Connection As MySqlConnection
        Private ReadOnly tableName As String

        Public Sub New(tableName As String)
            Me.tableName = tableName
        End Sub

        Public Function Update(table As DataTable) As Integer
            Dim count = 0
            Dim wasClosed = Connection.State <> ConnectionState.Open
            If wasClosed Then Connection.Open()
            Try
                For Each row As DataRow In table.Rows
                    If row.RowState <> DataRowState.Added Then Continue For
                    Dim cols = table.Columns.Cast(Of DataColumn).Where(Function(c) Not row.IsNull(c)).ToList()
                    Using cmd As New MySqlCommand($"INSERT INTO `{tableName}` ({String.Join(",", cols.Select(Function(c) "`" & c.ColumnName & "`"))}) VALUES ({String.Join(",", cols.Select(Function(c, i) "@p" & i))})", Connection)
                        For i = 0 To cols.Count - 1
                            cmd.Parameters.AddWithValue("@p" & i, row(cols(i)))
                        Next
                        count += cmd.ExecuteNonQuery()
                    End Using
                    row.AcceptChanges()
                Next
            Finally
                If wasClosed Then Connection.Close()
            End Try
            Return count
        End Function

        Public Function Update(ds As DataSet) As Integer
            Return Update(ds.Tables(tableName))
        End Function

        ''' <summary>Fills the table's columns from the rows of the IntraSell table that match where.</summary>
        Public Function FillWhere(table As DataTable, where As String, ParamArray values() As Object) As Integer
            Dim cols = String.Join(",", table.Columns.Cast(Of DataColumn).Select(Function(c) "`" & c.ColumnName & "`"))
            Using cmd As New MySqlCommand($"SELECT {cols} FROM `{tableName}` WHERE {where}", Connection)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Using da As New MySqlDataAdapter(cmd)
                    Return da.Fill(table)
                End Using
            End Using
        End Function
    End Class
End Namespace
