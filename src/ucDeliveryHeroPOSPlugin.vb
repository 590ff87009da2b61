' Connects the POS to an online ordering service: a timer fetches orders, converts them into files
' in an inbound folder, and the host's file check imports XML files from that folder. Every
' setting key is a fixed prefix followed by InstanzNr, so several instances keep separate
' settings, and InstanzNr must be set before Lade runs. Lade calls LoadConfig, which fills the
' controls from the settings and turns the timer on only when the active checkbox is ticked. Each
' timer tick runs DownloadAndConvertJSONOrders, which feeds the client's result into the
' converter; FileImportCheck later hands the folder's files to ExtractVorgangBradaVik.LoadFile.
Imports System.IO
Imports DeliveryHeroPOSPluginService
Imports IntraSell_DLL
Imports IntraSell_Net_Base.dsVorgang
Public Class ucDeliveryHeroPOSPlugin
    Implements InterfaceSchnittstelle

    ''' <summary>
    ''' This one settings store is read and written with keys that end in InstanzNr.
    ''' </summary>
    Dim settings As New ClassSettings
    Dim ExtractVorgangBradaVik As New ExtractVorgangBradaVik
    ''' <summary>
    ''' Appended to every settings key; if it is left as Nothing, the concatenation yields the bare
    ''' prefix as the key.
    ''' </summary>
    Public Property InstanzNr As String

    ''' <summary>
    ''' The converter and the client are created once and reused on every download.
    ''' </summary>
    Dim converter As New ClassDeliveryHeroToLieferservice()
    Dim client As New DeliveryHeroPOSPluginClient

    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.mjam_logo
    End Function

    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("DeliveryHero_POSPLUGIN_aktiv" & InstanzNr)
    End Function
    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.WriteBoolean("DeliveryHero_POSPLUGIN_aktiv" & InstanzNr, aktiv)
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            ModuleLog.WriteLog("LADE DeliveryHero" & InstanzNr)
            LoadConfig()
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucDeliveryHeroPOSPlugin:LoadConfig" & InstanzNr)
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Public Function GetInFolder() As String
        Return settings.Read("DeliveryHero_POSPLUGIN_in" & InstanzNr)
    End Function

    Sub LoadConfig()
        Try
            ModuleLog.WriteLog("LadeConfig" & InstanzNr)
            ' May be Nothing when no folder has been saved; the check below then skips creating
            ' the folder and leaves the textbox unchanged.
            Dim infolder = GetInFolder()
            Me.CheckBoxAktiv.Checked = settings.ReadBoolean("DeliveryHero_POSPLUGIN_aktiv" & InstanzNr)
            Me.CheckBoxSandbox.Checked = settings.ReadBoolean("DeliveryHero_POSPLUGIN_sandbox" & InstanzNr)
            Me.TextBoxRemoteId.Text = settings.Read("DeliveryHero_POSPLUGIN_restaurant_id" & InstanzNr)
            Me.MjamUsername.Text = settings.Read("DeliveryHero_POSPLUGIN_restaurant_username" & InstanzNr)
            Me.MjamPassword.Text = settings.Read("DeliveryHero_POSPLUGIN_restaurant_password" & InstanzNr)
            Me.TextBoxAPIUrl.Text = settings.Read("DeliveryHero_POSPLUGIN_api_url" & InstanzNr)
            If infolder IsNot Nothing Then
                FolderUtil.CreateWorkingFolders(infolder)
                Me.TextBoxFolderIn.Text = infolder
            End If
            ' Polling follows the active checkbox, so an inactive instance never downloads on its
            ' own.
            TimerOnlineCheck.Enabled = CheckBoxAktiv.Checked
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucDeliveryHeroPOSPlugin:LoadConfig" & InstanzNr)
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves only the folder, the id and the credentials; the active and sandbox flags and the API
    ''' URL are written by their checkbox handlers. A new ClassSettings instance is used here, not
    ''' the shared field.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            Dim mysettings As New ClassSettings
            mysettings.Write("DeliveryHero_POSPLUGIN_in" & InstanzNr, TextBoxFolderIn.Text)
            mysettings.Write("DeliveryHero_POSPLUGIN_restaurant_id" & InstanzNr, TextBoxRemoteId.Text)
            mysettings.Write("DeliveryHero_POSPLUGIN_restaurant_username" & InstanzNr, MjamUsername.Text)
            mysettings.Write("DeliveryHero_POSPLUGIN_restaurant_password" & InstanzNr, MjamPassword.Text)
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucDeliveryHeroPOSPlugin:ButtonSave_Click")
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub
    Private Sub FileSystemWatcher1_Changed(sender As Object, e As FileSystemEventArgs)
        Try
            ModuleLog.WriteLog("DeliveryHero: Neue Datei: " & e.FullPath)
            ' A file event is logged but ignored while the instance is inactive.
            If CheckBoxAktiv.Checked Then
                ModuleLog.WriteLog("DeliveryHero: Neue Datei wird verarbeitet: " & e.FullPath)
                Dim mFilename As String = e.FullPath
                If File.Exists(mFilename) Then
                    Try
                        ' The inner catch only logs a failed import, so the outer error handler is
                        ' never reached for it.
                        ExtractVorgangBradaVik.LoadFile(mFilename, Systems.mjam.ToString, Me, True)
                    Catch ex As Exception
                        ModuleLog.WriteLog(ex)
                    End Try
                End If
            End If
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucDeliveryHeroPOSPlugin:FileSystemWatcher1_Changed")
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try
            If CheckBoxAktiv.Checked Then
                LabelLastCheck.Text = " um " & Now()
                LabelLastCheck.ForeColor = Color.Green
                ' Only files with the xml extension are listed.
                Dim files() As String = ModuleDOS.ListFilesInFolder(GetInFolder(), False, "xml")
                If files IsNot Nothing Then
                    For Each mFilename As String In files
                        If File.Exists(mFilename) Then
                            Try
                                ExtractVorgangBradaVik.LoadFile(mFilename, Systems.mjam.ToString, Me, True)
                            Catch ex As Exception
                                ModuleLog.WriteLog(ex)
                            End Try
                        End If
                        ' The loop always stops after its first pass, so at most one file is
                        ' imported per call.
                        Exit For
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
        End Try

    End Sub

    Private Sub CheckBoxMjam_Click(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        Try
            ' Stores the state as "True" or "False", which IsAktiv reads back through ReadBoolean.
            settings.Write("DeliveryHero_POSPLUGIN_aktiv" & InstanzNr, CheckBoxAktiv.Checked.ToString)
            If CheckBoxAktiv.Checked Then
                ' Turning the instance on also sets the global online-order variables; turning it
                ' off leaves them unchanged.
                FunctionsVars.SetVarValueBool("Online Bestellungen_autostart", True)
                FunctionsVars.SetVarValueBool("Online Bestellungen_enabled", True)
            End If
            ' Reloads the configuration, which also switches the timer on or off to match the
            ' checkbox.
            Lade()
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucDeliveryHeroPOSPlugin:CheckBoxLieferservice_Click")
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            System.Diagnostics.Process.Start("https://web.eu.restaurant-partners.com")
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
        ' The handler is built on each call from the inbound folder setting as it currently
        ' stands.
        Dim handler As New NOKHandler(settings.Read("DeliveryHero_POSPLUGIN_in" & InstanzNr))
        handler.FileNOKCheck()
    End Sub

    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs) Handles TimerOnlineCheck.Tick
        DownloadAndConvertJSONOrders()
    End Sub
    ''' <summary>
    ''' Shows the message both in the last-check label and in the error label, both in red.
    ''' </summary>
    Private Sub HandleError(ex As Exception)
        ModuleLog.WriteLog(ex)
        LabelLastCheck.Text = "Fehler " & ex.Message
        LabelLastCheck.ForeColor = Color.Red
        LabelErrors.Text = ex.Message
        LabelErrors.ForeColor = Color.Red
    End Sub

    Private Sub CheckBoxSandbox_Click(sender As Object, e As EventArgs) Handles CheckBoxSandbox.Click
        Try
            ' The sandbox flag chooses which API URL is stored: a local endpoint when ticked, the
            ' vendor endpoint otherwise.
            If CheckBoxSandbox.Checked Then
                settings.Write("DeliveryHero_POSPLUGIN_api_url" & InstanzNr, "https://localhost:44398/")
            Else
                settings.Write("DeliveryHero_POSPLUGIN_api_url" & InstanzNr, "https://www.vendor.example/DeliveryHeroPOSPlugin/")
            End If
            settings.Write("DeliveryHero_POSPLUGIN_sandbox" & InstanzNr, CheckBoxSandbox.Checked.ToString)
            ' Reloading puts the newly stored URL into TextBoxAPIUrl.
            LoadConfig()
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub ButtonTestDownload_Click(sender As Object, e As EventArgs) Handles ButtonTestDownload.Click
        ' This manual trigger follows the same path as a tick, so it does nothing while the
        ' instance is inactive.
        DownloadAndConvertJSONOrders()
    End Sub

    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs)
    End Sub

    Public Sub OrderImportiert(letzteNeueBestellung As buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert
        Try
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Being Async Sub, callers cannot await it or catch its exceptions, so every failure is
    ''' handled inside through HandleError.
    ''' </summary>
    Private Async Sub DownloadAndConvertJSONOrders()
        ' Captures the timer state at entry, before the timer is switched off below, so the
        ' Finally can restore exactly that state. A call made while another download has the timer
        ' off restores the checkbox's state, which the timer follows.
        Dim timer_enabled As Boolean = TimerOnlineCheck.Enabled OrElse CheckBoxAktiv.Checked
        Try

            If CheckBoxAktiv.Checked Then

                ' The timer stays off while the request is awaited, so a tick cannot start a
                ' second download that overlaps this one.
                TimerOnlineCheck.Enabled = False
                LabelLastCheck.Text = "Online Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green
                ' Yields a file reference, or Nothing when there is no order; after the Await, the
                ' code resumes on the UI thread, so the labels can be set directly.
                Dim file As String = Await client.GetOrderAsFileAsync(CheckBoxSandbox.Checked, InstanzNr)
                If file IsNot Nothing Then
                    ' The converted order is written into the inbound folder, where
                    ' FileImportCheck picks it up.
                    converter.Convert(GetInFolder(), file)
                    LabelLastCheck.Text = file & " Order konvertiert."
                    LabelLastCheck.ForeColor = Color.Blue
                End If
            End If

        Catch ex As Exception
            HandleError(ex)
        Finally
            ' Example: a button click during another download sees the timer off but the checkbox
            ' ticked, so timer_enabled is True and polling resumes. When the instance is inactive
            ' and the timer is off, the value is False and the timer stays off.
            TimerOnlineCheck.Enabled = timer_enabled
        End Try
    End Sub
End Class
