' Stand-in for the maker's IntraSell_DLL library (ClassSettings), which can't be had.
' Settings are kept as JSON in one file: $INTRASELL_SETTINGS, else
' <ApplicationData>/IntraSell/settings.json. Keys are case-insensitive; every Read looks at the file,
' so an instance sees what others wrote.
Imports Newtonsoft.Json

Namespace IntraSell_DLL
    Public Class ClassSettings
        Private Shared ReadOnly lockObj As New Object

        Public Shared ReadOnly Property FileName As String
            Get
                Dim f = Environment.GetEnvironmentVariable("INTRASELL_SETTINGS")
                If String.IsNullOrEmpty(f) Then f = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "IntraSell", "settings.json")
                Return f
            End Get
        End Property

        Private Shared Function Load() As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If File.Exists(FileName) Then
                For Each kv In JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(File.ReadAllText(FileName))
                    d(kv.Key) = kv.Value
                Next
            End If
            Return d
        End Function

        ''' <summary>Nothing when the key is absent.</summary>
        Public Function Read(key As String) As String
            SyncLock lockObj
                Dim v As String = Nothing
                Load().TryGetValue(key, v)
                Return v
            End SyncLock
        End Function

        Public Function ReadBoolean(key As String) As Boolean
            Dim v = Read(key)
            Return v IsNot Nothing AndAlso (v.Equals("True", StringComparison.OrdinalIgnoreCase) OrElse v = "1")
        End Function

        Public Sub Write(key As String, value As Object)
            SyncLock lockObj
                Dim d = Load()
                d(key) = If(value Is Nothing, Nothing, value.ToString())
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(FileName)))
                File.WriteAllText(FileName, JsonConvert.SerializeObject(d, Formatting.Indented))
            End SyncLock
        End Sub

        Public Sub WriteBoolean(key As String, value As Boolean)
            Write(key, value)
        End Sub
    End Class
End Namespace
