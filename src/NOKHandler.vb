' Finds XML files that failed import in the "nok" sibling of the input folder and offers to retry
' them. FileNOKCheck derives that folder and counts its files, then shows an Achtung message whose
' action button is wired to NOKFilesReprocess. The handler moves each file back into the input
' folder.
Imports IntraSell_DLL

Public Class NOKHandler
    Private inFolder As String

    Public Sub New(inFolder As String)
        Me.inFolder = inFolder
    End Sub
    Public Sub FileNOKCheck()
        If inFolder Is Nothing Then Exit Sub
        Dim Folder As String = inFolder
        ' The added backslash lets a path ending in "\in" match; for example, C:\x\in becomes
        ' C:\x\nok. With no "\in\" segment, the input folder itself is checked.
        Folder = (Folder & "\").Replace("\in\", "\nok\").TrimEnd("\"c)
        If Not System.IO.Directory.Exists(Folder) Then Exit Sub
        Dim Files() As String = ModuleDOS.ListFilesInFolder(Folder, False, "xml")
        If Files IsNot Nothing Then
            If Files.Any Then
                Dim txt As String = String.Format("Es gibt {0} nicht importierte Dateien in Verzeichnis {1}. Wollen Sie noch einmal versuchen?", Files.Count, Folder)
                Dim Achtung As New Achtung()
                AddHandler Achtung.OnAktion, AddressOf NOKFilesReprocess
                Dim Aktion As New Aktion() With {.ButtonText = "Noch einmal versuchen"}
                Achtung.ShowMessage("Import Fehler", txt, Aktion)
                Achtung.Show()
                Achtung.TopMost = True
            End If
        End If
    End Sub

    Private Sub NOKFilesReprocess(ByRef Aktion As Aktion)
        Dim Folder As String = inFolder
        Dim FolderNOK As String = (Folder & "\").Replace("\in\", "\nok\")
        Dim Files() As String = ModuleDOS.ListFilesInFolder(FolderNOK, False, "xml")
        If Files IsNot Nothing Then
            For Each Datei In Files
                Dim NewFile As String = Datei.Replace("\nok\", "\in\")
                ' A file of the same name already waiting in the input folder wins, and the nok
                ' copy is discarded.
                If System.IO.File.Exists(NewFile) Then
                    System.IO.File.Delete(Datei)
                Else
                    System.IO.File.Move(Datei, NewFile)
                End If
            Next
        End If

    End Sub


End Class
