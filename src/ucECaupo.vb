' A user control that configures and runs one online order channel. Lade, run on Load, fills the
' fields from stored settings and turns the timer on or off to match the active checkbox. Each
' tick downloads an order list through the client and converts it against the input folder.
' FileImportCheck then hands XML files from that same folder to the extractor. The shared settings
' object and the checkbox gate every step, and errors are logged and shown in labels instead of
' being rethrown.
Imports System.IO
Imports IntraSell_DLL

Public Class ucECaupo
    Implements InterfaceSchnittstelle


    ''' <summary>
    ''' Settings store read by every method. Keys prefixed with the channel name hold the folder,
    ''' credentials, API URL and active flag.
    ''' </summary>
    Private settings As New IntraSell_DLL.ClassSettings
    Private extractVorgangBradaVik As New ExtractVorgangBradaVik

    ''' <summary>
    ''' Long-lived converter and client, reused across timer ticks and button clicks.
    ''' </summary>
    Dim converter As New ECaupoToLieferserviceXML
    Dim client As New ECaupoClient


    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.ecaupo
    End Function

    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("ecaupo_aktiv")
    End Function

    Public Sub SetAktiv(ByVal aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.WriteBoolean("ecaupo_aktiv", aktiv)
    End Sub

    Private Sub ucecaupo_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Lade()
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            ModuleLog.WriteLog("LADE ecaupo")
            LoadConfig()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each missing credential gets a red box, placeholder text and an unchecked checkbox. Only the
    ''' checkbox on screen is changed, not the stored flag, so IsAktiv can still return True while
    ''' the timer stays off.
    ''' </summary>
    Public Sub LoadConfig()
        Try
            Dim folderIn As String
            Dim restaurantID As String
            Dim restaurantUsername As String
            Dim restaurantPassword As String
            Dim restaurantAPIURL As String

            Try
                CheckBoxAktiv.Checked = settings.ReadBoolean("ecaupo_aktiv")
            Catch ex As Exception
                CheckBoxAktiv.Checked = False
            End Try

            folderIn = settings.Read("ecaupo_in")
            ' With no stored folder, the text box's current content is used, so folder creation
            ' below still gets a path.
            If folderIn IsNot Nothing Then
                TextBoxFolderIn.Text = folderIn
            Else
                folderIn = TextBoxFolderIn.Text
            End If

            restaurantID = settings.Read("ecaupo_restaurant_id")
            If restaurantID Is Nothing Then
                TextBoxRestaurantId.BackColor = Color.Red
                TextBoxRestaurantId.Text = "ecaupo Restaurant Id hier ..."
                CheckBoxAktiv.Checked = False
            Else
                TextBoxRestaurantId.Text = restaurantID
            End If

            restaurantUsername = settings.Read("ecaupo_restaurant_username")
            ' The text is assigned before the null check, so the placeholder only shows when the
            ' stored value is missing.
            TextBoxUsername.Text = restaurantUsername
            If restaurantUsername Is Nothing Then
                TextBoxUsername.BackColor = Color.Red
                TextBoxUsername.Text = "ecaupo Benutzername hier ..."
                CheckBoxAktiv.Checked = False
            End If

            restaurantPassword = settings.Read("ecaupo_restaurant_password")
            TextBoxPassword.Text = restaurantPassword
            If restaurantPassword Is Nothing Then
                TextBoxPassword.BackColor = Color.Red
                TextBoxPassword.Text = "ecaupo Passwort hier ..."
                CheckBoxAktiv.Checked = False
            End If

            restaurantAPIURL = settings.Read("ecaupo_api_url")
            If restaurantAPIURL Is Nothing OrElse restaurantAPIURL = "" Then
                restaurantAPIURL = TextBoxAPIURL.Text
            Else
                TextBoxAPIURL.Text = restaurantAPIURL
            End If

            ' Working folders are only created when the channel ends up active after all
            ' credential checks.
            If CheckBoxAktiv.Checked Then
                FolderUtil.CreateWorkingFolders(folderIn)
            End If

            ' The timer follows the checkbox as it stands after the checks above, so any missing
            ' credential stops polling.
            TimerOnlineCheck.Enabled = CheckBoxAktiv.Checked

        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub ButtonSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSave.Click
        Try
            ' Writes go through a fresh settings instance, then Lade rereads everything through
            ' the field. The form then shows what was stored, including the red marks and the
            ' unchecked box.
            Dim settings = New ClassSettings
            settings.Write("ecaupo_restaurant_id", TextBoxRestaurantId.Text)
            settings.Write("ecaupo_in", TextBoxFolderIn.Text)
            settings.Write("ecaupo_api_url", TextBoxAPIURL.Text)
            settings.Write("ecaupo_restaurant_username", TextBoxUsername.Text)
            settings.Write("ecaupo_restaurant_password", TextBoxPassword.Text)
            Lade()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try
            If CheckBoxAktiv.Checked Then

                Dim folderIn = settings.Read("ecaupo_in")
                ' Only XML files in the configured input folder are listed.
                Dim files = ModuleDOS.ListFilesInFolder(folderIn, False, "xml")

                If files IsNot Nothing Then
                    For Each file In files
                        If System.IO.File.Exists(file) Then
                            Try
                                extractVorgangBradaVik.LoadFile(file, Systems.ecaupo.ToString, Me, True)
                            Catch ex As Exception
                                ModuleLog.WriteLog(ex)
                                ModuleMessages.HandleAppError(ex, Nothing, False)
                            End Try
                        End If
                        ' The loop leaves after its first pass, so each call looks at the first
                        ' listed file only. The remaining files wait for later calls.
                        Exit For
                    Next
                End If

                LabelLastCheck.Text = "File Prüfung um " + Now
                LabelLastCheck.ForeColor = Color.Green
            Else
                LabelLastCheck.Text = "Keine File Prüfungen"
                LabelLastCheck.ForeColor = Color.Gray
            End If

        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Fires on Click, not on every change. Turning the channel on also sets both program variables
    ''' for online orders. Lade then runs again and may uncheck the box if credentials are missing,
    ''' while the stored flag stays True.
    ''' </summary>
    Private Sub CheckBoxLieferservice_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxAktiv.Click
        Try
            settings.WriteBoolean("ecaupo_aktiv", CheckBoxAktiv.Checked)
            If CheckBoxAktiv.Checked Then
                FunctionsVars.SetVarValueBool("Online Bestellungen_autostart", True)
                FunctionsVars.SetVarValueBool("Online Bestellungen_enabled", True)
            End If
            Lade()
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try

    End Sub

    Private Sub TimerOnlineCheck_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerOnlineCheck.Tick
        ' Started without awaiting; the download method catches and reports its own errors.
        DownloadAndConvertJSONOrdersAsync()
    End Sub


    Private Sub HandleError(ex As Exception)
        ModuleLog.WriteLog(ex)
        LabelLastCheck.Text = "Fehler " + ex.Message
        LabelLastCheck.ForeColor = Color.Red
        LabelErrors.Text = ex.Message
        LabelErrors.ForeColor = Color.Red
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
        ' Files that failed are handled by a separate handler rooted in the same input folder.
        Dim nokHandler As New NOKHandler(settings.Read("ecaupo_in"))
        nokHandler.FileNOKCheck()
    End Sub


    Private Sub ButtonTestDownload_Click(sender As Object, e As EventArgs) Handles ButtonTestDownload.Click
        Try
            DownloadAndConvertJSONOrdersAsync()
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click
        Try
            ' Sends a status update for fixed values, used as a manual test from the confirm
            ' button.
            ECaupoClient.SendOrderStatus("566", "60", "NEU")
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Public Sub OrderImportiert(letzteNeueBestellung As IntraSell_Net_Base.dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert
        Try

        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub


    Private Async Sub DownloadAndConvertJSONOrdersAsync()
        ' The timer state is captured before it is paused so the Finally block can put it back. A
        ' download started while another one has the timer off puts back the checkbox's state,
        ' which the timer follows.
        Dim wasEnabled = TimerOnlineCheck.Enabled OrElse CheckBoxAktiv.Checked
        Try
            If Me.CheckBoxAktiv.Checked Then
                ' Pausing the timer keeps further ticks from starting a second download while the
                ' await below is pending.
                TimerOnlineCheck.Enabled = False
                LabelLastCheck.Text = "Online Prüfung um " + Now
                LabelLastCheck.ForeColor = Color.Green

                ' After the await the code resumes on the form's thread, so the labels can be set
                ' directly.
                Dim ordersFile = Await client.GetOrderAsFileAsync("OrderList")
                If ordersFile IsNot Nothing Then
                    ' Conversion is given the same input folder that FileImportCheck scans for XML
                    ' files, which links the download path to the import path.
                    Dim orders = converter.Convert(Me.settings.Read("ecaupo_in"), ordersFile, True)
                    ' With zero orders the label keeps the check time set above, so a quiet poll
                    ' still shows when it ran.
                    If orders.Count > 0 Then
                        LabelLastCheck.Text = CStr(orders.Count) + " order(s) konvertiert."
                        LabelLastCheck.ForeColor = Color.Blue
                        Me.Refresh()
                    End If
                End If
                TimerOnlineCheck.Enabled = False
            End If
        Catch ex As Exception
            HandleError(ex)
        Finally
            ' Runs after a success, an error or an inactive checkbox, so the timer always ends in
            ' the state captured at the start.
            TimerOnlineCheck.Enabled = wasEnabled
        End Try

    End Sub

End Class
