' Settings panel and polling loop for HungryLama orders. LoadConfig fills the boxes from the
' stored settings, unchecks Aktiv when a credential is missing, creates the working folders and
' starts the timer. Each timer tick downloads orders through HungryLamaClient and hands them to
' the converter together with the import folder, and FileImportCheck from InterfaceSchnittstelle
' passes xml files from that folder to ExtractVorgangBradaVik.LoadFile, one per call. The sandbox
' flag is stored under hungrylama_sandbox, which HungryLamaConfirm also reads.
Imports System.IO
Imports IntraSell_DLL


''' <summary>
''' Settings panel for the HungryLama connection. HungryLama sends orders in the POS API JSON
''' format, so they are converted like the Lieferservice POS API orders.
''' </summary>
Public Class ucHungryLama
    Implements InterfaceSchnittstelle
    Dim settings As New IntraSell_DLL.ClassSettings
    Dim extractVorgangBradaVik As New ExtractVorgangBradaVik
    ''' <summary>
    ''' One converter for the panel's lifetime; each download passes it the JSON and the import
    ''' folder.
    ''' </summary>
    Dim converter As New ClassLieferserviceJSONToLieferserviceXML
    ''' <summary>
    ''' The client serves both the timed download and the test confirm button.
    ''' </summary>
    Dim client As New HungryLamaClient

    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.hungrylama
    End Function

    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("hungrylama_aktiv")
    End Function

    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        ' Only the stored flag changes here; the checkbox and the timer follow it when Lade runs
        ' next.
        settings.Write("hungrylama_aktiv", aktiv)
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            Call ModuleLog.WriteLog("LADE HungryLama")
            LoadConfig()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
        End Try
    End Sub

    Sub LoadConfig()
        Try

            Try
                ' If reading the flag throws, the panel starts inactive instead of leaving
                ' LoadConfig.
                CheckBoxAktiv.Checked = settings.ReadBoolean("hungrylama_aktiv")
            Catch ex As Exception
                CheckBoxAktiv.Checked = False
            End Try
            Try
                CheckBoxSandbox.Checked = settings.ReadBoolean("hungrylama_sandbox")
                ' The test buttons are shown only while sandbox mode is on.
                TableLayoutPanelTests.Visible = CheckBoxSandbox.Checked
            Catch ex As Exception
                CheckBoxSandbox.Checked = False
            End Try

            Dim ordner_in = settings.Read("hungrylama_in")
            If ordner_in IsNot Nothing Then
                TextBoxFolderIn.Text = ordner_in
            Else
                ' Without a stored folder the designer's text is used, but it is stored only when
                ' Save is pressed.
                ordner_in = TextBoxFolderIn.Text
            End If

            Dim rest_id = settings.Read("hungrylama_restaurant_id")
            ' Each credential is checked for Nothing only; an empty stored string passes and keeps
            ' Aktiv checked.
            TextBoxRestaurantId.Text = rest_id
            If rest_id Is Nothing Then
                TextBoxRestaurantId.BackColor = Color.Red
                TextBoxRestaurantId.Text = "Ihre HungryLama Restaurant ID hier ..."
                CheckBoxAktiv.Checked = False
            End If

            Dim username = settings.Read("hungrylama_restaurant_username")
            TextBoxUsername.Text = username
            If username Is Nothing Then
                TextBoxUsername.BackColor = Color.Red
                TextBoxUsername.Text = "Ihre HungryLama Username hier ..."
                CheckBoxAktiv.Checked = False
            End If

            Dim password = settings.Read("hungrylama_restaurant_password")
            TextBoxPassword.Text = password
            If password Is Nothing Then
                TextBoxPassword.BackColor = Color.Red
                TextBoxPassword.Text = "Ihre HungryLama Passwort hier ..."
                CheckBoxAktiv.Checked = False
            End If

            ' A missing or empty URL falls back to the designer default, as in the sibling plugins.
            Dim api_url = settings.Read("hungrylama_api_url")
            If api_url Is Nothing OrElse api_url = "" Then
                api_url = TextBoxAPIURL.Text
            Else
                TextBoxAPIURL.Text = api_url
            End If

            ' Working folders are created only if Aktiv survived the checks above.
            If CheckBoxAktiv.Checked Then
                FolderUtil.CreateWorkingFolders(ordner_in)
            End If

            ' The timer follows the stored flag, but the download checks the checkbox. When
            ' values are missing the box is unchecked, so ticks do nothing.
            TimerOnlineCheck.Enabled = IsAktiv()

        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            ' Only folder, URL and credentials are saved here; the Aktiv and sandbox flags are
            ' written by their checkbox Click handlers.
            settings.Write("hungrylama_in", TextBoxFolderIn.Text)
            settings.Write("hungrylama_api_url", TextBoxAPIURL.Text)

            settings.Write("hungrylama_restaurant_id", TextBoxRestaurantId.Text)
            settings.Write("hungrylama_restaurant_username", TextBoxUsername.Text)
            settings.Write("hungrylama_restaurant_password", TextBoxPassword.Text)

            ' Reloading re-runs the checks and re-syncs the timer with the values just saved.
            Lade()

        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try

            If CheckBoxAktiv.Checked Then
                ' Errors from listing the folder reach HandleError and overwrite this stamp;
                ' errors from LoadFile are reported per file and leave it.
                LabelLastCheck.Text = "File Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green

                Dim folderIn As String = settings.Read("hungrylama_in")
                Dim dateien As String() = ModuleDOS.ListFilesInFolder(folderIn, False, "xml")
                If dateien IsNot Nothing Then
                    For Each datei In dateien
                        ' A listed file that no longer exists is skipped, and the loop still stops
                        ' after it.
                        If File.Exists(datei) Then
                            Try
                                extractVorgangBradaVik.LoadFile(datei, Systems.hungrylama.ToString(), Me, True)
                            Catch ex As Exception
                                ModuleLog.WriteLog(ex)
                                Call ModuleMessages.HandleAppError(ex, Nothing, False)
                            End Try
                        End If
                        ' Only the first listed file is handled per call; the others wait for
                        ' later calls.
                        Exit For
                    Next
                End If
            Else
                LabelLastCheck.Text = "Keine File Prüfungen"
                LabelLastCheck.ForeColor = Color.Gray

            End If

        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles Click rather than CheckedChanged, so setting Checked from code, as LoadConfig does,
    ''' never writes the stored flag.
    ''' </summary>
    Private Sub CheckBoxAktiv_Click(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        Try
            settings.Write("hungrylama_aktiv", CheckBoxAktiv.Checked)
            ' Turning the connection on also switches on the global online-order flags; turning it
            ' off leaves them as they are.
            If CheckBoxAktiv.Checked Then
                FunctionsVars.SetVarValueBool("Online Bestellungen_autostart", True)
                FunctionsVars.SetVarValueBool("Online Bestellungen_enabled", True)
            End If

            ' Lade re-runs the credential checks, so a click can leave the box unchecked again
            ' while the stored flag stays True.
            Lade()
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub CheckBoxSandbox_Click(sender As Object, e As EventArgs) Handles CheckBoxSandbox.Click
        Try
            settings.Write("hungrylama_sandbox", CheckBoxSandbox.Checked)
            ' Only the flag and the test panel change; a download already waiting keeps the
            ' sandbox value it was given.
            TableLayoutPanelTests.Visible = CheckBoxSandbox.Checked

        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs) Handles TimerOnlineCheck.Tick
        Call DownloadAndConvertJSONOrders()
    End Sub

    Private Sub HandleError(ex As Exception)
        ' The plugin name goes into its own log line ahead of the exception.
        ModuleLog.WriteLog("HungryLama")
        ModuleLog.WriteLog(ex)
        LabelLastCheck.Text = "Fehler " & ex.Message
        LabelLastCheck.ForeColor = Color.Red
        LabelErrors.Text = ex.Message
        LabelErrors.ForeColor = Color.Red
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
        ' The NOK handler works on the same in folder that FileImportCheck reads.
        Dim noKhandler = New NOKHandler(settings.Read("hungrylama_in"))
        noKhandler.FileNOKCheck()
    End Sub

    Private Sub ButtonTestDownload_Click(sender As Object, e As EventArgs) Handles ButtonTestDownload.Click
        Try
            ' Setting Checked from code does not raise Click, so hungrylama_sandbox is not written
            ' and HungryLamaConfirm keeps reading the stored value.
            CheckBoxSandbox.Checked = True
            ' As an Async Sub it returns at its first Await, so this Catch sees only errors raised
            ' before that; later ones go to HandleError inside it.
            DownloadAndConvertJSONOrders()
            TableLayoutPanelTests.Visible = CheckBoxSandbox.Checked
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click
        Try
            Dim status = New HungryLamaOrderStatusMessage()
            CheckBoxSandbox.Checked = True
            ' Sends a message whose fields are all unset to the sandbox, as a connection test.
            client.SendOrderStatus(CheckBoxSandbox.Checked, status)
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Public Sub OrderImportiert(letzteNeueBestellung As IntraSell_Net_Base.dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert
        ' HungryLama has a single instance, so there is nothing to tag on the order.
    End Sub

    ''' <summary>
    ''' Runs on the UI thread; the Await frees the UI during the download, and the code after it
    ''' resumes on the UI thread, so the labels can be set there.
    ''' </summary>
    Private Async Sub DownloadAndConvertJSONOrders()
        ' While another download has the timer off, the stored flag that the timer follows is restored.
        Dim restoreOnlinePruefung As Boolean = TimerOnlineCheck.Enabled OrElse IsAktiv()
        Try
            If CheckBoxAktiv.Checked Then
                TimerOnlineCheck.Enabled = False
                LabelLastCheck.Text = "Online Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green

                Dim folderIn As String = settings.Read("hungrylama_in")

                ' Nothing means there is nothing to convert; the checkbox state is passed as the
                ' sandbox flag.
                Dim jsonFile As String = Await client.GetOrderAsFileAsync(CheckBoxSandbox.Checked)
                If jsonFile IsNot Nothing Then
                    ' The converter gets the import folder, from which FileImportCheck loads the
                    ' xml files; with 2 orders the label reads "2 Order(s) konvertiert.".
                    Dim xmlDocs As List(Of String) = converter.Convert(folderIn, jsonFile, Systems.hungrylama)
                    If xmlDocs.Count > 0 Then
                        LabelLastCheck.Text = xmlDocs.Count & " Order(s) konvertiert."
                        LabelLastCheck.ForeColor = Color.Blue
                    End If
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        Finally
            ' Restores the timer state captured before the call.
            TimerOnlineCheck.Enabled = restoreOnlinePruefung
        End Try

    End Sub


End Class
