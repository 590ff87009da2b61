' Prepares the in/ok/nok folder triple and saves JSON copies of orders for diagnostics.
' CreateWorkingFolders derives the ok and nok folders by rewriting "\in\" in the path. An inFolder
' with no "\in\" segment therefore makes all three the same folder. Both save methods log failures
' instead of throwing, so a failed debug copy never stops the caller.
Imports System.IO
Imports System.Xml
Imports Newtonsoft.Json
Imports IntraSell_DLL

Public Class FolderUtil


    Public Shared Sub CreateWorkingFolders(inFolder)
        If Not Directory.Exists(inFolder) Then Directory.CreateDirectory(inFolder)

        ' Every "\in\" is replaced, as the file moves do, e.g. "c:\bradavik\in\" gives "c:\bradavik\ok\" and "c:\bradavik\nok\".
        If Not Directory.Exists((inFolder & "\").Replace("\in\", "\ok\")) Then Directory.CreateDirectory((inFolder & "\").Replace("\in\", "\ok\"))

        If Not Directory.Exists((inFolder & "\").Replace("\in\", "\nok\")) Then Directory.CreateDirectory((inFolder & "\").Replace("\in\", "\nok\"))

    End Sub


    ''' <summary>
    ''' Kopie speichern von JSON für debug Zwecke...
    ''' </summary>
    Public Shared Sub KopieSpeichernVonJson(targetFilenameForDebug As String, order As Newtonsoft.Json.Linq.JObject)
        Try
            File.WriteAllText(targetFilenameForDebug, JsonConvert.SerializeObject(order))
        Catch ex As Exception
            ModuleLog.WriteLog("Warning: Fehler beim Erstellen der Debug Datei " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Kopie speichern der JSON fuer Diagnosezwecke
    ''' </summary>
    Public Shared Sub KopieSpeichern(inputJSONFilename As String, targetFilename As String)
        Try
            ' The copy sits beside the target XML, so "a.xml" becomes "a.json.debug". An existing
            ' copy is kept, not overwritten.
            Dim targetFilenameForDebug As String = targetFilename.Replace(".xml", ".json.debug")
            If Not File.Exists(targetFilenameForDebug) Then
                File.Copy(inputJSONFilename, targetFilenameForDebug)
            End If
        Catch e As Exception
            ModuleLog.WriteLog("Warning: Eine Kopie konnte NICHT gespeichert werden")
            ModuleLog.WriteLog(e)
        End Try
    End Sub

End Class
