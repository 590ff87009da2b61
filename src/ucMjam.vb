' A settings panel for one instance of the mjam order import. It keeps its options in
' ClassSettings under keys suffixed with InstanzNr, so instance "2" reads "mjam_aktiv2". Lade
' copies the stored values into the controls and then starts or stops the MjamBrowser process to
' match the "mjambrowser_aktiv" flag. FileImportCheck polls the configured input folder and passes
' xml files to ExtractVorgangBradaVik.LoadFile with the mjam system name. The checkbox handlers
' write their flag first and then rerun Lade or StartEndRestaurantPartner, which read the flag
' back from settings.
Imports System.ComponentModel
Imports System.IO
Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports IntraSell_Net_Base.dsVorgang

Public Class ucMjam
    Implements InterfaceSchnittstelle

    ''' <summary>
    ''' Shared by the methods below. The "mjam_in" folder read through this instance is the one
    ''' polled by FileImportCheck and handed to NOKHandler.
    ''' </summary>
    Private settings As New ClassSettings
    Private ExtractVorgangBradaVik As New ExtractVorgangBradaVik()
    ''' <summary>
    ''' Must be set before Lade, because every settings key and log line appends it; an empty value
    ''' makes all instances share the unsuffixed keys.
    ''' </summary>
    Public Property InstanzNr As String

    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.mjam_logo
    End Function

    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("mjam_aktiv" + InstanzNr)
    End Function

    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.WriteBoolean("mjam_aktiv" + InstanzNr, aktiv)
    End Sub

    Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            ' Passes the instance number on to the embedded MjamStart1 control before anything is
            ' loaded.
            MjamStart1.InstanzNr = InstanzNr
            ModuleLog.WriteLog("LADE Mjam" + InstanzNr)
            LoadConfig()
            ' Runs after LoadConfig so the browser state follows the stored "mjambrowser_aktiv"
            ' flag, which was just shown in cbAktivMjamBrowser.
            Me.StartEndRestaurantPartner()
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucMjam:LoadConfig" + InstanzNr)
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the flag from settings, not from the checkbox, so callers must save the checkbox state
    ''' first.
    ''' </summary>
    Public Sub StartEndRestaurantPartner()
        If Me.IsRestaurantPartnerAktiv() Then
            ModuleLog.WriteLog("Start MjamBrowser\MjamBrowser.exe" + InstanzNr)
            ' Killing any running MjamBrowser before launching leaves at most one process started
            ' from here.
            KillMjamBrowser()
            Dim _MjamBrowser As String = FunctionsVars.VarValue_Default("MJAM_BROWSER_EXE", "MjamBrowser\MjamBrowser.exe")
            ' If the stored or default path does not exist, the user is asked to pick the exe.
            ' Cancelling leaves FileName empty, so Contains fails, nothing is saved and nothing is
            ' launched.
            If Not IO.File.Exists(_MjamBrowser) Then
                Dim dlg = New OpenFileDialog
                MessageBox.Show("Bitte Mjam Browser auswählen", "Mjam Browser nicht gefunden")
                dlg.ShowDialog()
                ' Only a chosen file whose path contains "MjamBrowser.exe" is stored in
                ' "MJAM_BROWSER_EXE" and reused by later calls.
                If dlg.FileName.Contains("MjamBrowser.exe") Then
                    _MjamBrowser = dlg.FileName
                    FunctionsVars.SetVarValue("MJAM_BROWSER_EXE", _MjamBrowser)
                End If
            End If
            ' Checked again because the dialog may have been skipped or cancelled.
            If IO.File.Exists(_MjamBrowser) Then
                Shell(_MjamBrowser, AppWinStyle.NormalFocus)
            End If
        Else
            KillMjamBrowser()
        End If
    End Sub

    Sub KillMjamBrowser()
        Dim processlist = Process.GetProcessesByName("MjamBrowser")
        For Each proc As Process In processlist
            ' The per-process Try lets one failed Kill be reported while the loop goes on to the
            ' remaining processes.
            Try
                proc.Kill()
                ' Blocks until the process has exited, so a browser launched right after does not
                ' overlap the old one.
                proc.WaitForExit()
            Catch ex1 As Win32Exception
                ModuleMessages.HandleAppError(ex1, "KillMjamBrowser", True)
            Catch ex2 As InvalidOperationException
                ModuleMessages.HandleAppError(ex2, "KillMjamBrowser", True)
            End Try
        Next
    End Sub

    Sub LoadConfig()
        Try
            ModuleLog.WriteLog("LadeConfig" + InstanzNr)
            Dim verz As String = settings.Read("mjam_in" + InstanzNr)
            CheckBoxMjam.Checked = settings.ReadBoolean("mjam_aktiv" + InstanzNr)
            MjamUsername.Text = settings.Read("mjam_username" + InstanzNr)
            MjamPassword.Text = settings.Read("mjam_passwort" + InstanzNr)
            ' Working folders are created for the input path before it is shown; with no stored
            ' path, the folder box keeps its current text.
            If verz IsNot Nothing Then
                FolderUtil.CreateWorkingFolders(verz)
                TextBoxFolderIn.Text = settings.Read("mjam_in" + InstanzNr)
            End If
            ' A non-numeric stored day count is ignored, so TextBoxTage keeps its designer value.
            If IsNumeric(settings.Read("mjam_tage" + InstanzNr)) Then
                TextBoxTage.Text = settings.Read("mjam_tage" + InstanzNr)
            End If
            Me.cbAktivMjamBrowser.Checked = settings.ReadBoolean("mjambrowser_aktiv" + InstanzNr)
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucMjam:LoadConfig" + InstanzNr)
            ModuleMessages.HandleAppError(ex, Nothing, False)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            Dim settings As New IntraSell_DLL.ClassSettings
            settings.Write("mjam_in" + InstanzNr, TextBoxFolderIn.Text)
            settings.Write("mjam_username" + InstanzNr, MjamUsername.Text)
            settings.Write("mjam_passwort" + InstanzNr, MjamPassword.Text)
            ' Same rule as in LoadConfig: only numeric day counts are persisted, and anything else
            ' keeps the previous stored value.
            If IsNumeric(TextBoxTage.Text) Then
                settings.Write("mjam_tage" + InstanzNr, TextBoxTage.Text)
            End If
            settings.WriteBoolean("mjambrowser_aktiv" + InstanzNr, cbAktivMjamBrowser.Checked)
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucMjam:ButtonSave_Click")
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    Private Sub FileSystemWatcher1_Changed(sender As Object, e As FileSystemEventArgs)
        Try
            ModuleLog.WriteLog("Mjam Neue Datei: " + e.FullPath)
            ' A file event is only logged while the import checkbox is off; the file is loaded
            ' only when it is on.
            If CheckBoxMjam.Checked Then
                ModuleLog.WriteLog("Mjam Neue Datei wird verarbeitet: " + e.FullPath)
                Dim datei As String = e.FullPath
                If IO.File.Exists(datei) Then
                    Try
                        ' LoadFile errors are logged here so they do not reach the outer handler
                        ' and its error dialog.
                        ExtractVorgangBradaVik.LoadFile(datei, Systems.mjam.ToString(), Me, True)
                    Catch ex2 As Exception
                        ModuleLog.WriteLog(ex2)
                    End Try
                End If
            End If
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucMjam:FileSystemWatcher1_Changed")
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    Private Sub TimerFileImport_Tick(sender As Object, e As EventArgs)
        FileImportCheck()
    End Sub

    ''' <summary>
    ''' Called by the host as well as by the timer. The label shows either the last check time or
    ''' why no check ran.
    ''' </summary>
    Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try
            If CheckBoxMjam.Checked Then
                LabelLastCheck.Text = " um " & Now
                LabelLastCheck.ForeColor = Color.Green
                Dim Folder As String = settings.Read("mjam_in" & InstanzNr)
                ' Lists the xml files in the stored "mjam_in" folder. A Nothing result skips the
                ' loop without an error.
                Dim dateien() As String = ModuleDOS.ListFilesInFolder(Folder, False, "xml")
                If dateien IsNot Nothing Then
                    For Each datei As String In dateien
                        If IO.File.Exists(datei) Then
                            Try
                                ExtractVorgangBradaVik.LoadFile(datei, Systems.mjam.ToString(), Me, True)
                            Catch ex2 As Exception
                                ModuleLog.WriteLog(ex2)
                            End Try
                        End If
                        ' Exit For stops after the first listed entry, so each call handles at
                        ' most one file; further files wait for later calls.
                        Exit For
                    Next
                End If
            Else
                LabelLastCheck.Text = "Keine File Prüfungen"
                LabelLastCheck.ForeColor = Color.Gray
            End If
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            LabelLastCheck.Text = "Fehler " + ex.Message
            LabelLastCheck.ForeColor = Color.Red
        End Try
    End Sub

    Private Sub CheckBoxMjam_Click(sender As Object, e As EventArgs) Handles CheckBoxMjam.Click
        Try
            ModuleLog.WriteLog("mjam_aktiv is " & CheckBoxMjam.Checked)
            ' Persisted first, because Lade and the host's IsAktiv read the flag back from
            ' settings.
            settings.WriteBoolean("mjam_aktiv" + InstanzNr, CheckBoxMjam.Checked)
            If CheckBoxMjam.Checked = True Then
                ' Turning the import on also sets the shared "Online Bestellungen" autostart and
                ' enabled flags; turning it off leaves them unchanged.
                FunctionsVars.SetVarValueBool("Online Bestellungen_autostart", True)
                FunctionsVars.SetVarValueBool("Online Bestellungen_enabled", True)
            End If

            ' Reloads the configuration and re-evaluates the browser process for this instance.
            Lade()
        Catch ex As Exception
            ModuleLog.WriteLog("Fehler in ucMjam:CheckBoxLieferservice_Click")
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelMjamOnline.LinkClicked
        Try
            Process.Start("https://pos.9cookies.com/login")
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            Process.Start("https://web.eu.restaurant-partners.com")
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
        ' A new NOKHandler is built on every call from the currently stored input folder, so a
        ' changed folder takes effect without reloading.
        Dim nokHandler As New NOKHandler(settings.Read("mjam_in" + InstanzNr))
        nokHandler.FileNOKCheck()
    End Sub


    Public Sub OrderImportiert(letzteNeueBestellung As buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert
    End Sub

    Private Function IsRestaurantPartnerAktiv() As Boolean
        Return settings.ReadBoolean("mjambrowser_aktiv" + InstanzNr)
    End Function

    Private Sub cbAktivMjamBrowser_Click(sender As Object, e As EventArgs) Handles cbAktivMjamBrowser.Click
        ' Saved before StartEndRestaurantPartner, which reads this flag from settings to decide
        ' between launching and killing the browser.
        settings.WriteBoolean("mjambrowser_aktiv" + InstanzNr, cbAktivMjamBrowser.Checked)
        Me.StartEndRestaurantPartner()
    End Sub
End Class
