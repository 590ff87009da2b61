''' <summary>
''' Implementations read the named JSON file from targetFolder and return a list of strings.
''' </summary>
Public Interface IConverter

    ''' <param name="targetFolder">Folder wo die MIME Json Files liegen</param>
    Function Convert(targetFolder As String, ByVal inputJSONFilename As String, ByVal throwErros As Boolean) As List(Of String)

End Interface
