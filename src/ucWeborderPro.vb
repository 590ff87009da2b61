' Imports order XML files from a configured incoming folder and plugs into the host through
' InterfaceSchnittstelle. The "VIP_" settings keys hold the folder, the restaurant ID, the API URL
' and the active flag. LoadConfig copies them into the form and points the FileSystemWatcher at
' the folder. A new file there, or a direct call from the host, runs FileImportCheck, which hands
' each XML file to ProcessFile. ProcessFile remembers every path it has taken, so a file is loaded
' at most once for the life of the control.
Imports System.IO
Imports IntraSell_DLL
Imports IntraSell_MQTT
Imports IntraSell_Net_Web_Data_DLL.WebOrderData
Public Class ucWeborderPro
    Implements InterfaceSchnittstelle

    ''' <summary>
    ''' Re-entry guard for FileImportCheck, so overlapping triggers don't scan the folder at the
    ''' same time.
    ''' </summary>
    Dim running As Boolean = False
    ''' <summary>
    ''' Paths already passed to the extractor. Nothing here clears the list, so a file that shows up
    ''' again under the same path is ignored.
    ''' </summary>
    Dim geladeneDataien As New List(Of String)
    Dim settings As ClassSettings = New ClassSettings

    Dim ExtractVorgangBradaVik As New ExtractVorgangBradaVik

    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.weborder
    End Function

    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("VIP_aktiv")
    End Function

    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.WriteBoolean("VIP_aktiv", aktiv)
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            ModuleLog.WriteLog("Lade VIP Service")

            LoadConfig()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
        End Try

    End Sub

    Public Sub LoadConfig()
        Try
            Dim incoming As String = settings.Read("VIP_in")

            CheckBoxAktiv.Checked = settings.ReadBoolean("VIP_aktiv")


            ' If the key yields Nothing, the text box's current value is used as the folder
            ' instead.
            If incoming IsNot Nothing Then
                TextBoxFolderIn.Text = incoming
            Else
                incoming = TextBoxFolderIn.Text
            End If

            Dim restorantID = settings.Read("VIP_restaurant_id")
            TextBoxRestaurantId.Text = restorantID
            ' A missing restaurant ID unticks the checkbox. That skips folder creation, disables
            ' the timer and makes FileImportCheck skip imports, while the stored VIP_aktiv flag is
            ' left as it was.
            If restorantID Is Nothing Then
                TextBoxRestaurantId.BackColor = Color.Red
                TextBoxRestaurantId.Text = "Ihre VIP Restaurant ID hier ..."
                CheckBoxAktiv.Checked = False
            End If

            Dim apiURL = settings.Read("VIP_api_url")
            ' A missing or empty URL falls back to the text box. A stored URL has its old host
            ' name replaced, but the rewritten value is only persisted when Save is pressed.
            If apiURL Is Nothing Or apiURL = "" Then
                apiURL = TextBoxAPIURL.Text
            Else
                apiURL = apiURL.Replace("vip-pizza.at", "weborder.pro")
                TextBoxAPIURL.Text = apiURL
            End If

            If CheckBoxAktiv.Checked Then
                FolderUtil.CreateWorkingFolders(incoming)
            End If

            ' If the folder does not exist, the watcher keeps whatever path it had before.
            If Directory.Exists(incoming) Then
                FileSystemWatcher1.Path = incoming
            End If

            TimerOnlineCheck.Enabled = CheckBoxAktiv.Checked

        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            ' This local instance hides the field. Lade then reads the values back through the
            ' field, so the saved entries flow back into the form and the watcher.
            Dim settings As New ClassSettings
            settings.Write("VIP_in", TextBoxFolderIn.Text)


            settings.Write("VIP_restaurant_id", TextBoxRestaurantId.Text)
            settings.Write("VIP_api_url", TextBoxAPIURL.Text)
            Lade()

            ButtonSave.ForeColor = Color.Black
        Catch ex As Exception

            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try
            If running Then Exit Sub
            running = True

            If CheckBoxAktiv.Checked Then
                LabelLastCheck.Text = "Letzte File Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green
                ' The folder comes from settings, not from the text box, so unsaved edits don't
                ' affect the scan.
                Dim incoming As String = settings.Read("VIP_in")
                Dim files() As String = ModuleDOS.ListFilesInFolder(incoming, False, "xml")
                If files IsNot Nothing Then
                    For Each file As String In files
                        ProcessFile(file)
                    Next
                End If
            Else
                LabelLastCheck.Text = "Keine File Prüfungen"
                LabelLastCheck.ForeColor = Color.Gray
            End If
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            LabelLastCheck.Text = "Fehler " & ex.Message
            LabelLastCheck.ForeColor = Color.Red
        Finally
            running = False
        End Try
    End Sub

    ''' <summary>
    ''' Bound to Click, so the flag is stored at once. Ticking also switches on the host's
    ''' online-order variables, but unticking does not switch them off.
    ''' </summary>
    Private Sub CheckBoxLieferservice_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        settings.WriteBoolean("VIP_aktiv", CheckBoxAktiv.Checked)
        If CheckBoxAktiv.Checked Then
            FunctionsVars.SetVarValueBool("Online Bestellungen_autostart", True)
            FunctionsVars.SetVarValueBool("Online Bestellungen_enabled", True)
        End If
    End Sub


    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs) Handles TimerOnlineCheck.Tick
        Try

        Catch ex As Exception
            ModuleLog.WriteLog(ex)
        End Try
    End Sub


    Private Sub ButtonImportfile_Click(sender As Object, e As EventArgs) Handles ButtonImportfile.Click
        Dim choofdlog = New OpenFileDialog()
        choofdlog.ShowDialog()

        Dim inputfile As String = choofdlog.FileName
        If File.Exists(inputfile) Then
            ' A manual import goes straight to ImportFile and bypasses ProcessFile's list of
            ' loaded paths. A cancelled dialog leaves FileName empty, and File.Exists then skips
            ' the import.
            Dim vorgang As buchvorgangRow = IntraSell_Net_Web_Data_DLL.ModuleImportVorgang.ImportFile(inputfile, "VIP")
        End If

    End Sub

    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click
        VIPClient.TestSendOrderStatus()
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
        ' NOK handling is delegated to NOKHandler, using the same incoming folder.
        Dim NOKHandler As New NOKHandler(settings.Read("VIP_in"))
        NOKHandler.FileNOKCheck()
    End Sub

    Public Sub OrderImportiert(letzteNeueBestellung As IntraSell_Net_Base.dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert

    End Sub

    Private Sub FileSystemWatcher1_Created(sender As Object, e As IO.FileSystemEventArgs) Handles FileSystemWatcher1.Created
        Try
            ' Watcher events arrive off the UI thread, and Invoke runs the scan on the UI thread
            ' because it updates labels. The one-second sleep blocks that thread before the scan
            ' begins.
            Invoke(New MethodInvoker(
             Sub()
                 Threading.Thread.Sleep(1000)
                 FileImportCheck()
             End Sub))
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub ProcessFile(fullPath As String)
        ' The path is recorded before loading, so a file that throws during LoadFile is not
        ' retried on later checks.
        If geladeneDataien.Contains(fullPath) Then Return
        If IO.File.Exists(fullPath) Then
            geladeneDataien.Add(fullPath)
            Try
                ExtractVorgangBradaVik.LoadFile(fullPath, Systems.VIP.ToString, Me, True)
            Catch ex As Exception
                ModuleLog.WriteLog(ex)
                ModuleMessages.HandleAppError(ex, Nothing, False)
            End Try
        End If


    End Sub
End Class
