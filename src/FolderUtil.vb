Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports IntraSell_DLL

Public Class FolderUtil
    Public Shared Sub CreateWorkingFolders(ByVal inFolder As String)
        If Not IO.Directory.Exists(inFolder) Then IO.Directory.CreateDirectory(inFolder)

        ' Every "\in\" is replaced, as the file moves do, e.g. "c:\bradavik\in\" gives "c:\bradavik\ok\" and "c:\bradavik\nok\".
        If Not IO.Directory.Exists((inFolder & "\").Replace("\in\", "\ok\")) Then IO.Directory.CreateDirectory((inFolder & "\").Replace("\in\", "\ok\"))
        If Not IO.Directory.Exists((inFolder & "\").Replace("\in\", "\nok\")) Then IO.Directory.CreateDirectory((inFolder & "\").Replace("\in\", "\nok\"))
    End Sub

    ''' <summary>
    ''' Speichert Json Inhalt als Debug Datei
    ''' </summary>
    ''' <param name="targetFilenameForDebug"></param>
    ''' <param name="order"></param>
    Public Shared Sub KopieSpeichernVonJson(targetFilenameForDebug As String, order As JObject)
        Try
            ' Errors are only logged, so a failed debug file never stops the caller; an existing
            ' file is overwritten.
            IO.File.WriteAllText(targetFilenameForDebug, JsonConvert.SerializeObject(order))
        Catch ex As Exception
            WriteLog("Warning: Fehler beim Erstellen der Debug Datei " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Kopie einer Datei speichern
    ''' </summary>
    ''' <param name="inputJSONFilename"></param>
    ''' <param name="targetFilename"></param>
    Public Shared Sub KopieSpeichern(ByVal inputJSONFilename As String, targetFilename As String)
        Try
            Dim targetFilenameForDebug = targetFilename.Replace(".xml", ".json.debug")
            ' An existing debug copy is kept, not replaced; "a.xml" becomes "a.json.debug".
            If Not IO.File.Exists(targetFilenameForDebug) Then IO.File.Copy(inputJSONFilename, targetFilenameForDebug)
        Catch ex As Exception
            WriteLog("Warning: Eine Kopie konnte NICHT gespeichert werden")
            WriteLog(ex)
        End Try
    End Sub


End Class
