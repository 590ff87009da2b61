' Settings panel and order pipeline for one instance of an online-order interface, with every
' stored setting key suffixed by InstanzNr so several instances can coexist. Lade shows the stored
' configuration in the controls, subscribes to an MQTT topic built from the connection username
' and starts a login. An MQTT message, a timer tick or the test button runs
' DownloadAndConvertJSONOrders, which fetches order JSON through the client and has the converter
' write files into the configured input folder. FileImportCheck hands those XML files to the
' extractor for import, and OrderImportiert tags each imported order with the instance number.
' Downloads and file checks act only while CheckBoxAktiv is ticked.
Imports System.Text
Imports IntraSell_DLL
Imports System.IO
Imports Newtonsoft.Json
Imports System.Drawing.Text
Imports System.Data.Common
Imports IntraSell_Net_Base
Imports System.Drawing.Imaging

Public Class ucTakeaway_POSAPI
    Implements InterfaceSchnittstelle

    ''' <summary>
    ''' Single settings store behind every read and write here; each key is a fixed prefix followed
    ''' by InstanzNr.
    ''' </summary>
    Private settings As New ClassSettings
    Private extractVorgangBradaVik As New ExtractVorgangBradaVik
    Private converter As New ClassLieferserviceJSONToLieferserviceXML
    Private client As New TakeawayPOSAPIClient
    ''' <summary>
    ''' Suffix for every settings key and the value written onto imported orders; with the empty
    ''' default the unsuffixed keys are used and OrderImportiert tags nothing.
    ''' </summary>
    Public Property InstanzNr As String = ""
    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.Lieferservice_Posapi
    End Function

    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        ' Reads the stored flag, not the checkbox; the two can differ after LoadConfig unticks the
        ' box, because LoadConfig never writes the flag.
        Return settings.ReadBoolean("takeaway_POSAPI_aktiv" & InstanzNr)
    End Function

    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.Write("takeaway_POSAPI_aktiv" & InstanzNr, aktiv)
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            ModuleLog.WriteLog("LADE Takeaway POSAPI" & InstanzNr)
            LoadConfig()

            Dim takeawaySettings As TakeawaySettings = client.GetConnectionSettings(InstanzNr)

            ' The topic is derived from the username, so a username "abc" subscribes to
            ' "abc/takeaway/neworder".
            UcMqttSubscriber1.Konfiguriere("zalmedor", takeawaySettings.username, $"{takeawaySettings.username}/takeaway/neworder")
            UcMqttSubscriber1.Connect()
            ' Lade runs again on every save and Aktiv click; one handler, one download per message.
            RemoveHandler UcMqttSubscriber1.NewCommandDetected, AddressOf NewCommandDetected
            AddHandler UcMqttSubscriber1.NewCommandDetected, AddressOf NewCommandDetected
            ' Runs last, after the configuration is shown and the subscriber is connected; it only
            ' logs in when the stored flag is set.
            Login()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
        End Try
    End Sub

    Private Sub Login()
        Try
            Dim aktiv As Boolean = settings.ReadBoolean($"takeaway_POSAPI_aktiv{InstanzNr}")
            If aktiv = True Then
                Dim takeawaySettings As TakeawaySettings = client.GetConnectionSettings(InstanzNr)
                ' The task is started and not awaited, so Login returns before the login finishes
                ' and its result is not read here.
                Dim loginTask As Task(Of String) = client.Login(takeawaySettings)
            End If
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
        End Try
    End Sub
    Public Sub LoadConfig()
        Try
            Dim folder As String
            Dim restaurantId As String
            Dim remoteId As String
            Dim api_key As String
            Dim api_url As String

            Try
                ' If reading the flag throws, the box falls back to unticked.
                CheckBoxAktiv.Checked = settings.ReadBoolean($"takeaway_POSAPI_aktiv{InstanzNr}")
            Catch ex As Exception
                CheckBoxAktiv.Checked = False
            End Try
            folder = settings.Read($"takeaway_POSAPI_in{InstanzNr}")
            ' A missing folder setting keeps the text the designer put in the box, and that text
            ' is what the working folders are created from.
            If folder IsNot Nothing Then
                TextBoxFolderIn.Text = folder
            Else
                folder = TextBoxFolderIn.Text
            End If
            restaurantId = settings.Read($"takeaway_POSAPI_restaurant_id{InstanzNr}")
            TextBoxRestaurantId.Text = restaurantId
            ' The restaurant id must be numeric, so "12a" fails too; the box turns red, gets a
            ' placeholder and the checkbox is unticked for this session only, since the stored
            ' flag is left as it was.
            If restaurantId Is Nothing OrElse Not IsNumeric(restaurantId) Then
                TextBoxRestaurantId.BackColor = Color.Red
                TextBoxRestaurantId.Text = "Ihre BradaVik Restaurant ID hier ..."
                CheckBoxAktiv.Checked = False
            End If
            remoteId = settings.Read($"takeaway_POSAPI_remote_id{InstanzNr}")
            TextBoxRemoteId.Text = remoteId
            ' Without a stored remote id one is proposed from the FIRMA variable, lowercased with
            ' spaces as hyphens, so "My Shop" becomes "my-shop"; it is stored only when Save is
            ' clicked, and without FIRMA the checkbox is unticked.
            If remoteId Is Nothing Then
                TextBoxRemoteId.BackColor = Color.Red
                If FunctionsVars.ExistsVarValue("FIRMA") Then
                    TextBoxRemoteId.Text = FunctionsVars.VarValue("FIRMA").ToLower.Replace(" ", "-")
                Else
                    CheckBoxAktiv.Checked = False
                End If
            End If
            api_key = settings.Read($"takeaway_POSAPI_api_key{InstanzNr}")
            ' An empty or missing key or URL keeps the designer value in the box; otherwise the
            ' stored value is shown.
            If api_key Is Nothing OrElse api_key = "" Then
                api_key = TextBoxAPIKEY.Text
            Else
                TextBoxAPIKEY.Text = api_key
            End If
            api_url = settings.Read($"takeaway_POSAPI_api_url{InstanzNr}")
            If api_url Is Nothing OrElse api_url = "" Then
                api_url = TextBoxAPIURL.Text
            Else
                TextBoxAPIURL.Text = api_url
            End If
            ' Working folders are created only if the checkbox is still ticked after the checks
            ' above.
            If CheckBoxAktiv.Checked Then FolderUtil.CreateWorkingFolders(folder)
            ' The timer follows the stored flag, but its ticks download nothing while the checkbox
            ' is unticked.
            TimerOnlineCheck.Enabled = IsAktiv()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            ' All five boxes are written as they stand, so a placeholder or a proposed remote id
            ' becomes a stored value.
            settings.Write($"takeaway_POSAPI_in{InstanzNr}", TextBoxFolderIn.Text)
            settings.Write($"takeaway_POSAPI_api_key{InstanzNr}", TextBoxAPIKEY.Text)
            settings.Write($"takeaway_POSAPI_api_url{InstanzNr}", TextBoxAPIURL.Text)
            settings.Write($"takeaway_POSAPI_restaurant_id{InstanzNr}", TextBoxRestaurantId.Text)
            settings.Write($"takeaway_POSAPI_remote_id{InstanzNr}", TextBoxRemoteId.Text)

            ' Reloading re-validates the values, reconfigures the MQTT subscriber and logs in
            ' again.
            Lade()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try
            ModuleLog.WriteDebug("Takeaway:FileImportCheck")
            If CheckBoxAktiv.Checked Then
                Dim folder As String = settings.Read($"takeaway_POSAPI_in{InstanzNr}")
                Dim files = ModuleDOS.ListFilesInFolder(folder, False, "xml")
                If (files IsNot Nothing) Then
                    For Each file In files
                        If IO.File.Exists(file) Then
                            Try
                                ' A failing file is logged and reported here, so the status label
                                ' below is still updated.
                                extractVorgangBradaVik.LoadFile(file, Systems.takeawayposapi.ToString, Me, True)
                            Catch ex As Exception
                                ModuleLog.WriteLog(ex)
                                ModuleMessages.HandleAppError(ex, Nothing, False)
                            End Try
                        End If
                        ' Exit For sits outside the If, so the loop ends after the first listed
                        ' entry whether or not it exists; each call imports at most one file and
                        ' later files wait for later calls.
                        Exit For
                    Next
                End If
                LabelLastCheck.Text = "File Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green
            Else
                LabelLastCheck.Text = "Keine File Prüfungen"
                LabelLastCheck.ForeColor = Color.Gray
            End If
        Catch ex As Exception
            ' HandleError marshals onto the UI thread, so this path works from any thread.
            HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles Click, so only user clicks store the flag; ticking also switches on both
    ''' online-order variables, while unticking leaves them as they are.
    ''' </summary>
    Private Sub CheckBoxLieferservice_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        Try
            settings.Write("takeaway_POSAPI_aktiv" & InstanzNr, CheckBoxAktiv.Checked)
            If CheckBoxAktiv.Checked Then
                FunctionsVars.SetVarValueBool("Online Bestellungen_autostart", True)
                FunctionsVars.SetVarValueBool("Online Bestellungen_enabled", True)
            End If
            Lade()
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs) Handles TimerOnlineCheck.Tick
        ' Timer ticks share the download routine with MQTT messages and the test button.
        DownloadAndConvertJSONOrders()
    End Sub

    Private Sub HandleError(ex As Exception)
        ModuleLog.WriteLog("Takeaway POSAPI" & InstanzNr)
        ModuleLog.WriteLog(ex)
        ' Label updates are marshalled onto the UI thread because errors can come from background
        ' callbacks.
        Me.Invoke(Sub()
                      LabelLastCheck.Text = "Fehler " & ex.Message
                      LabelLastCheck.ForeColor = Color.Red
                      LabelErrors.Text = ex.Message
                      LabelErrors.ForeColor = Color.Red
                  End Sub)
    End Sub
    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
        ' The handler is given the same input folder that the import reads from.
        Dim nokHandler As New NOKHandler(settings.Read($"takeaway_POSAPI_in{InstanzNr}"))
        nokHandler.FileNOKCheck()
    End Sub

    ' ========================================
    ' Test Start
    ' ========================================
    Private Sub ButtonTestDownload_Click(sender As Object, e As EventArgs) Handles ButtonTestDownload.Click
        Try
            DownloadAndConvertJSONOrders()
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click
        Try
            ' Fixed test values; the message is sent through the client for this instance.
            Dim orderStatus As New TakeawayOrderStatusMessage
            ' Hier die tatsächlichen Daten eintragen
            orderStatus.id = "535fa85c-52d9-4b42-9b84-be9f815443bf"
            orderStatus.key = "YOUR_ORDER_KEY"
            orderStatus.status = "confirmed"
            orderStatus.changedDeliveryTime = "2025-09-09T19:45:00+02:00"

            client.SetOrderStatus(InstanzNr, orderStatus)
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub
    ' ========================================


    ' ========================================
    ' MQTT Start
    ' ========================================
    Public Sub OrderImportiert(letzteNeueBestellung As dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert
        Try
            ' With an empty InstanzNr the order is left untagged; otherwise the instance number is
            ' stored as an order property so the order can be traced back to this instance.
            If InstanzNr <> "" Then
                Dim vorgang As New IntraSellVorgang
                vorgang.Init(FunctionsDB.GetConnString())
                vorgang.SetVorgangEigenschaft(letzteNeueBestellung.Typ, letzteNeueBestellung.Nummer, "ZalmeDor:InstanzNr", InstanzNr)
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Private Async Sub DownloadAndConvertJSONOrders()
        ModuleLog.WriteDebug("Takeaway:DownloadAndConvertJSONOrders")
        ' The state is captured before the timer is switched off below, so Finally restores what
        ' was there before. The timer stays off during the awaited download so that further ticks
        ' cannot start overlapping downloads; while another download has it off, the stored flag
        ' that the timer follows is what was there before.
        Dim oldTimerState As Boolean = TimerOnlineCheck.Enabled OrElse IsAktiv()
        Try
            ' When the checkbox is unticked nothing is fetched, but Finally still runs and sets
            ' the timer from the captured state.
            If CheckBoxAktiv.Checked Then
                TimerOnlineCheck.Enabled = False
                LabelLastCheck.Text = "Online Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green
                Dim folder As String = settings.Read($"takeaway_POSAPI_in{InstanzNr}")
                ' As an Async Sub, callers cannot await this routine; errors are caught below and
                ' shown via HandleError instead.
                Dim takeawayJsonFromServer As String = Await client.GetOrderAsFileAsync(InstanzNr)

                ' Nothing from the client means there is nothing to convert; the label turns blue
                ' only when at least one file was converted, e.g. "2 Order(s) konvertiert.".
                If takeawayJsonFromServer IsNot Nothing Then
                    Dim convertedTakeawayFiles As List(Of String) = converter.Convert(folder, takeawayJsonFromServer, Systems.takeawayposapi)
                    If convertedTakeawayFiles.Count > 0 Then
                        LabelLastCheck.Text = convertedTakeawayFiles.Count & " Order(s) konvertiert."
                        LabelLastCheck.ForeColor = Color.Blue
                    End If
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        Finally
            TimerOnlineCheck.Enabled = oldTimerState
        End Try
    End Sub

    Private Async Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        Try
            Dim takeawaySettings As TakeawaySettings = client.GetConnectionSettings(InstanzNr)
            ' The result is logged and the button turns green only if the awaited login completes
            ' without throwing.
            Dim loginResult As String = Await client.Login(takeawaySettings)
            ModuleLog.WriteLog("Login: " & loginResult)
            btnLogin.BackColor = Color.Green
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Private Async Sub btnLogout_Click(sender As Object, e As EventArgs) Handles btnLogout.Click
        Try
            Dim takeawaySettings As TakeawaySettings = client.GetConnectionSettings(InstanzNr)
            ' Same pattern as login: green only after a logout that completes without throwing.
            Dim logoutResult As String = Await client.Logout(takeawaySettings)
            ModuleLog.WriteLog("Logout: " & logoutResult)
            btnLogout.BackColor = Color.Green
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Private Sub NewCommandDetected(topic As String, command As String)
        Try
            ModuleLog.WriteLog($"NewCommandDetected {topic} {command}")
            ' The event may arrive off the UI thread, so the download runs via Invoke; being Async
            ' Sub, Invoke returns at its first Await rather than when the download ends.
            Me.Invoke(Sub() DownloadAndConvertJSONOrders())
            ' A background task waits and then runs FileImportCheck on the UI thread to import
            ' what the download wrote; nothing signals the end of the download, so files written
            ' later are picked up by a later check.
            Task.Run(Async Sub()
                         Await Task.Delay(5000) ' 5 seconds delay
                         Me.Invoke(Sub() Me.FileImportCheck()) ' Call order in main session
                     End Sub)
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub
    ' ========================================
End Class
