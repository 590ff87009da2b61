' Hosts the order-import interfaces and shows their results to the user. On load it sets up
' logging, copies the stored connection string into the app configuration, opens the data layer,
' runs the database upgrade scripts and registers each plugin control, removing the tabs of
' inactive ones. Orders queued in ListPopUps and messages queued in ListErrors are drained by
' TimerRefresh, one of each per tick. TimerFileImport asks every active plugin to look for import
' files, while the NOK file check runs once, right after loading. Closing asks for confirmation
' because it stops all imports.
Imports IntraSell_Net_Base
Imports IntraSell_DLL
Imports IntraSell_DLL.ModuleLog

Public Class FormStart
    Inherits IntraSell_Net_Base.AbstractForm
    ''' <summary>
    ''' Used as a first-in-first-out queue: each tick shows and removes only the first order, so a
    ''' backlog of five orders needs five ticks.
    ''' </summary>
    Public ListPopUps As New List(Of ExternalOrder)
    ''' <summary>
    ''' Drained the same way as ListPopUps, one message per tick.
    ''' </summary>
    Public ListErrors As New List(Of String)
    Dim lastPopUp
    Dim settings As New ClassSettings
    ''' <summary>
    ''' Holds every plugin whose IsAktiv could be read, inactive ones included, so the file checks
    ''' test IsAktiv again on each call.
    ''' </summary>
    Dim ListPlugins As New List(Of InterfaceSchnittstelle)

    Dim UserInteraction As New IntraSellCommandListener

    Public Sub CheckAndShowVorgang()
        Try
            LabelLastUIUpdate.Text = "UI Update um " & Now()
            LabelLastUIUpdate.ForeColor = Color.Green

            If ListPopUps.Count > 0 Then
                Dim vorgang As IntraSell_Net_Base.dsVorgang.buchvorgangRow = ListPopUps.ElementAt(0).intraSellOrder
                Dim icon As Bitmap = ListPopUps.ElementAt(0).interfaceSchnittstelle.PopUpIcon
                Dim woher As String = vorgang.Woher.ToLower
                Dim zustellzeit As String = ""
                Dim myPopUp As IntraSell_Net_Base.PopUp
                ' If reading the column throws, zustellzeit stays empty and the order property
                ' lookup below is tried instead.
                Try
                    zustellzeit = vorgang.Zustellzeit
                Catch exZustellzeit As Exception
                End Try
                Try
                    If String.IsNullOrEmpty(zustellzeit) Then zustellzeit = CStr(intrasell.vorgang.GetVorgangEigenschaft(vorgang.Typ, CStr(vorgang.Nummer), "Zustellzeit"))
                Catch exEigenschaft As Exception
                End Try
                ' The detail line joins the transport method and the delivery time with a space,
                ' so "zu Fuss" with no delivery time becomes "zu Fuss ".
                myPopUp = IntraSell_Net_Base.PopUp.ShowPopUp(woher, vorgang.Woher, vorgang.Typ, CStr(vorgang.Nummer), vorgang.TransportMethode & " " & zustellzeit, icon)
                ' Removed once ShowPopUp returns. If anything above throws, the order is dropped below.
                ListPopUps.RemoveAt(0)
            End If
        Catch ex As Exception
            LabelLastUIUpdate.Text = ex.Message
            LabelLastUIUpdate.ForeColor = Color.Red
            ' An order that cannot be shown is dropped, so it does not block the orders after it.
            If ListPopUps.Count > 0 Then ListPopUps.RemoveAt(0)
        End Try
    End Sub

    ''' <summary>
    ''' Shows at most one queued error per call in an Achtung window and also mails it; a failed
    ''' mail is ignored.
    ''' </summary>
    Public Sub CheckImportErrors()
        If ListErrors.Count > 0 Then
            Dim Fehlermeldung As String = ListErrors.ElementAt(0)

            Dim achtung As New Achtung
            achtung.Show()
            achtung.ShowError("Import Fehler", Fehlermeldung, Nothing)
            ' Set after Show so the error window stays above other windows.
            achtung.TopMost = True

            ' Removed before mailing, so a mail that throws does not make the same message appear
            ' again on the next tick.
            ListErrors.RemoveAt(0)

            Try
                Dim kundenNotifizierung = New ServiceSMS.KundenNotifizierung With {
                    .EmailBetreff = FunctionsVars.VarValue("FIRMA") & " Import Fehler",
                    .Nachricht = Fehlermeldung
                }
                ErrorMailer.SendSync(kundenNotifizierung)
            Catch exInner As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads the same settings key that LoadConfig copies into the app configuration;
    ''' FormStart_Load passes the result to intrasell.Init.
    ''' </summary>
    Public Function GetConnString() As String
        Return settings.Read("intrasell_daten_2_ConnectionString")
    End Function


    ''' <summary>
    ''' A failing database upgrade is reported but loading goes on, while any other failure skips
    ''' the remaining steps. The Finally closes the connection either way. FileNOKChecks then runs
    ''' over whatever plugins were registered, even after a failed start.
    ''' </summary>
    Private Sub FormStart_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            Dim args As String()
            Dim mjam As Boolean
            Dim log As String
            Try
                args = Environment.GetCommandLineArgs
                mjam = args.Contains(Systems.mjam.ToString)
                IntraSell_DLL.ModuleLog.Init("zalmedor.log")


                log = "FormStart_Load"
                IntraSell_Net_Base.ModuleLog.Log(log)
                LoadConfig()

                log = "Config loaded"
                IntraSell_Net_Base.ModuleLog.Log(log)
                log = "After new IntraSellConn"
                IntraSell_Net_Base.ModuleLog.Log(log)

                intrasell.Init(GetConnString)

                ' Always ends with a backslash, so file names can be appended directly.
                appPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\"

                Try
                    log = "ProcessAllSQLFilesStatic"
                    IntraSell_Net_Base.ModuleLog.Log(log)
                    ClassDBUpgrade.ProcessAllSQLFilesStatic()
                    log = "SQL Files loaded"
                    IntraSell_Net_Base.ModuleLog.Log(log)
                Catch ex As Exception
                    log = "SQL Files could not be loaded, because of " & ex.Message
                    IntraSell_Net_Base.ModuleLog.Log(log)
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End Try

                ParentBindingNavigator.Visible = False

                LadePlugins()
                UserInteraction.Init()
            Catch ex As Exception
                log = "Exception during start " & ex.Message
                IntraSell_Net_Base.ModuleLog.Log(log)
                log = ex.StackTrace
                IntraSell_Net_Base.ModuleLog.Log(log)
                HandleAppError(ex, Nothing, False)
            End Try

        Finally
            intrasell.CloseConn()
        End Try

        Try
            FileNOKChecks()
        Catch exFile As Exception
            HandleAppError(exFile, Nothing, True)
        End Try


    End Sub

    Private Sub FormStart_Closing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.Closing
        If (MsgBox("Die IntraSell Schnittstellen werden somit beendet, es werden keine Orders importiert. Sicher?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then
        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Each control is paired with the tab that holds it, so an inactive plugin's tab can be
    ''' removed.
    ''' </summary>
    Private Sub LadePlugins()
        LadePlugin(UcLieferservice_POSAPI1, TabPageLieferservicePOSAPI)
        LadePlugin(UcLieferservice_POSAPI2, TabPageLieferservicePOSAPI2)
        LadePlugin(UcLieferservice_POSAPI3, TabPageLieferservicePOSAPI3)
        LadePlugin(UcDeliveryHeroPOSPlugin1, TabPageDeliveryHeroPOSPlugin)
        LadePlugin(UcVIP1, TabPageVIP)
        LadePlugin(UcAppSmart1, TabPageAppSmart)
        LadePlugin(UcHungryLama1, TabPageHungryLama)
        LadePlugin(UcECaupo1, TabPageECaupo)
        LadePlugin(UcAPro1, TabPageAPro)
        LadePlugin(UcTalleLor1, TabPageTalleLor)
    End Sub

    ''' <summary>
    ''' The plugin is added to ListPlugins before Lade runs, so a plugin whose Lade throws stays in
    ''' the file-check list but is not shown in the overview.
    ''' </summary>
    Sub LadePlugin(plugin As InterfaceSchnittstelle, tabPage As TabPage)
        Try
            Dim istAktiv = plugin.IsAktiv
            ListPlugins.Add(plugin)
            If istAktiv Then
                plugin.Lade()
            Else
                Try
                    ' A failure here is handled on its own, so the overview registration below
                    ' still runs.
                    TabControlPlugins.TabPages.Remove(tabPage)
                Catch ex As Exception
                    HandleAppError(ex, "LadePlugin", False)
                End Try
            End If

            UcSchnittstellenÜbersicht1.LadePlugin(plugin)
        Catch ex As Exception
            ' Load failures are only logged; the form keeps starting with the other plugins.
            Dim log = "Cannot load " & plugin.ToString & ", because of " & ex.Message
            IntraSell_Net_Base.ModuleLog.Log(log)
        End Try
    End Sub

    ''' <summary>
    ''' Ends every process with this name and waits for each one to exit. Processes that are already
    ''' gone or cannot be killed are skipped.
    ''' </summary>
    Sub KillZalmeDor()
        Dim proc As Process
        For Each proc In Process.GetProcessesByName("ZalmeDor")
            Try
                proc.Kill()
                proc.WaitForExit()
            Catch ex As System.ComponentModel.Win32Exception
            Catch exx As InvalidOperationException
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Does nothing if no connection string is stored. Otherwise it writes the value into the
    ''' application config, reloads My.Settings so they see it, shows it in the text box and applies
    ''' it with SetConnection.
    ''' </summary>
    Public Sub LoadConfig()
        Try
            Dim log = "LoadConfig"
            IntraSell_Net_Base.ModuleLog.Log(log)

            Dim connstring = settings.Read("intrasell_daten_2_ConnectionString")
            If FunctionsDB.IsNull(connstring) Then
                Return
            End If
            connstring = settings.Read("intrasell_daten_2_ConnectionString")

            AppConfigFileSettings.UpdateAppSettings("ZalmeDor.My.MySettings.intrasell_daten_2ConnectionString", connstring)
            My.Settings.Reload()
            TextBoxIntraSell.Text = connstring


            SetConnection(connstring)
        Catch ex As Exception
            Dim log = "Cannot load config, because of " & ex.Message
            IntraSell_Net_Base.ModuleLog.Log(log)
        End Try
    End Sub

    ''' <summary>
    ''' Writes to both stores. The ClassSettings value is what LoadConfig and GetConnString read on
    ''' the next start.
    ''' </summary>
    Private Sub ButtonSaveSettings_Click(sender As System.Object, e As System.EventArgs)
        Try
            My.Settings.intrasell_daten_2ConnectionString = TextBoxIntraSell.Text

            settings.Write("intrasell_daten_2_ConnectionString", TextBoxIntraSell.Text)
        Catch ex As Exception
            Dim log = "Cannot save config, because of " & ex.Message
            IntraSell_Net_Base.ModuleLog.Log(log)
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' At most one popup and one error window open per tick, so a burst of orders shows up one
    ''' after another.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles TimerRefresh.Tick
        CheckAndShowVorgang()
        CheckImportErrors()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        IntraSell_Net_Base.PopUp.ShowPopUp("vip", "woher", "AR", "123", "zu Fuss Zustellung 22.04.2022 15:33:35", My.Resources.weborder)
    End Sub

    ''' <summary>
    ''' Leaving only minimises the window, so the timers keep importing.
    ''' </summary>
    Private Sub FormStart_Verlassen() Handles Me.Verlassen
        Try
            WindowState = FormWindowState.Minimized
        Catch ex As Exception
            HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub ButtonBeenden_Click(sender As System.Object, e As System.EventArgs) Handles ButtonBeenden.Click
        Dim res = MessageBox.Show("Das wird alle Schnittstellen beenden. Sie bekommen keine Orders mehr!", "Beenden", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' Any answer other than Yes cancels; a Yes still passes through FormStart_Closing, which
        ' asks once more.
        If res <> DialogResult.Yes Then
            Return
        End If

        Me.Close()
    End Sub

    Private Sub ButtonZweiteMjamInstanz_Click(sender As Object, e As EventArgs)
        ' Starts a second instance with the mjam argument and does not wait for it.
        Shell("ZalmeDor.exe mjam", AppWinStyle.NormalFocus, False, -1)
    End Sub

    Private Sub TimerFileImport_Tick(sender As Object, e As EventArgs) Handles TimerFileImport.Tick
        FileImportChecks()
    End Sub

    ''' <summary>
    ''' An exception from one plugin ends the loop, so later plugins are skipped until the next
    ''' tick.
    ''' </summary>
    Public Sub FileImportChecks()
        Try
            For Each plugin In ListPlugins
                If plugin.IsAktiv Then
                    plugin.FileImportCheck()
                End If
            Next
        Catch ex As Exception
            HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same stop-on-first-error behaviour as FileImportChecks, for the NOK file check of each
    ''' active plugin.
    ''' </summary>
    Public Sub FileNOKChecks()
        Try
            For Each plugin In ListPlugins
                If plugin.IsAktiv Then
                    plugin.FileNOKCheck()
                End If
            Next
        Catch ex As Exception
            HandleAppError(ex, Nothing, True)
        End Try
    End Sub
End Class
