''' <summary>
''' Reads an embedded manifest resource and returns its whole text as a string. The two-argument
''' overload does the reading and disposes stream and reader; GetEmbeddedResource2 hands it the
''' executing assembly, while the one-argument version reads from the assembly of the object's
''' runtime type. An unknown name yields a Nothing stream, so the StreamReader constructor throws.
''' </summary>
Public Class ReadRessource
    Public Function GetEmbeddedResource(ByVal name As String) As String
        ' Me.GetType() is the runtime type, so a derived class declared in another assembly reads
        ' that assembly's resources.
        Dim a As Reflection.Assembly = Reflection.Assembly.GetAssembly(Me.GetType())
        Dim sr As New System.IO.StreamReader(a.GetManifestResourceStream(name))
        Return sr.ReadToEnd()
    End Function
    Public Function GetEmbeddedResource2(ByVal name As String) As String
        Return GetEmbeddedResource(Reflection.Assembly.GetExecutingAssembly(), name)
    End Function
    Public Function GetEmbeddedResource(ByVal assembly As Reflection.Assembly, ByVal name As String) As String
        '
        ' Stream abrufen, um Zugriff auf die Ressource zu bekommen
        '
        Dim str As String = ""
        Using stream As System.IO.Stream = assembly.GetManifestResourceStream(name)
            '
            ' Reader einrichten
            '
            Using reader As System.IO.StreamReader = New System.IO.StreamReader(stream)
                '
                ' Ressouce-Inhalt (Text) ins String einlesen
                '
                str = reader.ReadToEnd()
                reader.Close()
            End Using
            stream.Close()
        End Using
        Return str
    End Function
End Class
