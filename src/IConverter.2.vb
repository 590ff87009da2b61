''' <summary>
''' Führt die Konvertierung von fügbarem JSON nach WOW-Cloud.Ergebnisdatei durch
''' </summary>
Public Interface IConverter
    Function Convert(targetFolder As String, inputJSONFilename As String, throwErros As Boolean) As List(Of String)
End Interface
