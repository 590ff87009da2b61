' Reads an embedded manifest resource into a string. The source is either the assembly that
' declares the instance's runtime type, or an assembly the caller passes in. GetEmbeddedResource2
' hands the executing assembly to the two-argument overload.
Imports System.IO
Imports System.Reflection

''' <summary>
''' Reads values from resources.
''' </summary>
Public Class ReadRessource

    Public Function GetEmbeddedResource(name As String) As String
        ' Me.GetType gives the runtime type, so a subclass declared in another assembly reads that
        ' assembly's resources instead.
        Dim assembly = System.Reflection.Assembly.GetAssembly(Me.GetType)
        Dim s As New IO.StreamReader(assembly.GetManifestResourceStream(name))
        Return s.ReadToEnd
    End Function

    ''' <summary>
    ''' Gets value from the exectuing assembly.
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    Function GetEmbeddedResource2(name As String) As String

        Return GetEmbeddedResource(System.Reflection.Assembly.GetExecutingAssembly, name)

    End Function

    Public Function GetEmbeddedResource(assembly As System.Reflection.Assembly, name As String) As String
        Dim result As String = ""
        ' GetManifestResourceStream returns Nothing for an unknown or wrongly cased name, and the
        ' StreamReader constructor then throws an ArgumentNullException.
        Using stream As Stream = assembly.GetManifestResourceStream(name)


            Using reader As StreamReader = New StreamReader(stream)
                result = reader.ReadToEnd()
                reader.Close()
            End Using
            stream.Close()
        End Using
        Return result
    End Function


End Class
