' Hosts the order-import interface plugins (InterfaceSchnittstelle controls), showing each active
' one in its own tab and listing every one in an overview panel. At load it reads the database
' connection string, runs the database upgrade scripts, then builds ListPlugins, which both
' file-check timers walk. Incoming orders queued in the public ListPopUps and error texts queued
' in ListErrors are handled head-first, one item per TimerRefresh tick; a NewOrderLoaded event
' pops up an order at once. Plugins toggled in the overview trigger a full rebuild of the plugin
' list and tabs.
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.IO
Imports System.Net.Mime.MediaTypeNames
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.Windows.Forms.LinkLabel
Imports System.Xml.Serialization
Imports IntraSell
Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports IntraSell_Net_Base.dsVorgang
Imports IntraSell_Net_Web_Data_DLL
Imports MySql.Data.MySqlClient


Public Class FormStart
    Inherits IntraSell_Net_Base.AbstractForm


    ''' <summary>
    ''' Both queues are public so other code can add to them; only index 0 is read and removed, so
    ''' items are handled in insertion order.
    ''' </summary>
    Public ListPopUps As New List(Of ExternalOrder)
    Public ListErrors As New List(Of String)
    Dim settings As New ClassSettings
    ''' <summary>
    ''' Rebuilt from scratch by LadePlugins and holds inactive plugins too, so every user checks
    ''' IsAktiv again.
    ''' </summary>
    Dim ListPlugins As New List(Of InterfaceSchnittstelle)
    ' Takeaway instances 2 to 4 have no designer tab; they are made once, as the designer's are.
    Dim UcTakeaway_POSAPI2 As New ucTakeaway_POSAPI With {.InstanzNr = "2"}
    Dim UcTakeaway_POSAPI3 As New ucTakeaway_POSAPI With {.InstanzNr = "3"}
    Dim UcTakeaway_POSAPI4 As New ucTakeaway_POSAPI With {.InstanzNr = "4"}
    Dim UserInteraction As New ZalmeDor.IntraSellCommandListener


    Public Function GetConnString() As String
        ' Read fresh from the settings store on each call rather than cached.
        Return settings.Read("intrasell_daten_2_ConnectionString")
    End Function

    Public Sub PushLog(logline As String)
        Try
            ' Invoke runs the update on the UI thread, so PushLog can be subscribed to LogEvent
            ' from any thread; any failure is swallowed so logging never throws back to the
            ' caller.
            txtLog.Invoke(
                    Sub()
                        If txtLog.Text.Length > 10000 Then
                            ' Trims the log so that after the append it is about 10000 characters:
                            ' with 10050 characters and a 50-character line, the last 9950 are
                            ' kept and 50 appended, giving 10000.
                            txtLog.Text = Strings.Right(txtLog.Text, 10000 - logline.Length)
                        End If

                        txtLog.AppendText(logline)
                    End Sub)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub FormStart_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ModuleLog.Init("zalmedor.log")
            ' Subscribed before the first WriteLog so the startup lines reach txtLog.
            AddHandler LogEvent, AddressOf PushLog

            ModuleLog.WriteLog("FormStart_Load")


            ' LoadConfig also copies the stored string into the app config and My.Settings, so it
            ' runs before intrasell.Init and the upgrade scripts.
            Me.LoadConfig()
            ModuleLog.WriteLog("Config loaded")

            intrasell.Init(GetConnString)
            ModuleCommons.appPath = IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath) & "\"

            ' Own Try block so a failed upgrade is reported but plugins still load.
            Try
                ModuleLog.WriteLog("ProcessAllSQLFilesStatic Start")
                ClassDBUpgrade.ProcessAllSQLFilesStatic()
                ModuleLog.WriteLog("ProcessAllSQLFilesStatic Done")
            Catch ex As Exception
                ModuleLog.WriteLog("SQL Files could not be loaded, because of " & ex.Message)
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try

            ParentBindingNavigator.Visible = False
            LadePlugins()

            UserInteraction.Init()

            ' Attached only after LadePlugins, so a new-order event does not arrive before the
            ' plugin tabs exist.
            AddHandler ExtractVorgangBradaVik.NewOrderLoaded, AddressOf NewOrderLoaded
            AddHandler UcSchnittstellenÜbersicht1.AktiviertChanged, AddressOf AktiviertChanged
        Catch ex As Exception
            ModuleLog.WriteLog("Exception during start " & ex.Message)
            ModuleLog.WriteLog(ex.StackTrace)
            HandleAppError(ex, Nothing, False)
        Finally
            ' The connection opened for start-up is closed whether start-up succeeded or not.
            intrasell.CloseConn()
        End Try
        ' Separate from the start-up Try, so FileNOKChecks runs on whatever plugins made it into
        ' ListPlugins even if start-up failed.
        Try
            FileNOKChecks()
        Catch ex As Exception
            HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub AktiviertChanged(plugin As InterfaceSchnittstelle, aktiv As Boolean)
        ' An activated plugin gets a new tab here; a deactivated one has its tab removed by the
        ' LadePlugin call inside LadePlugins.
        If aktiv Then
            Dim t As New TabPage
            t.Controls.Add(plugin)
            ' For example, "ZalmeDor.ucAPro" becomes "APro". Every "uc" in the name is
            ' removed.
            t.Text = plugin.GetType().ToString().Replace("ZalmeDor.", "").Replace("uc", "")
            TabControlPlugins.TabPages.Add(t)

        End If
        LadePlugins()
    End Sub

    Private Sub NewOrderLoaded(order As ExternalOrder)
        ' hier wird UI update angestossen
        ModuleLog.WriteDebug($"Process NewOrderLoaded Event von {order.system} von Datei {order.externalFile} ")
        Try
            ' Shows the head of ListPopUps now instead of waiting for the next TimerRefresh tick.
            CheckAndShowVorgang()

        Catch ex As Exception
            HandleAppError(ex, Nothing, True)
        End Try
    End Sub


    Private Sub FormStart_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If MsgBox("Die IntraSell Schnittstellen werden somit beendet, es werden keine Orders importiert. Sicher?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
            ' Closing is cancelled for every answer except Yes.
            e.Cancel = True
        End If
    End Sub


    Private Sub LadePlugins()
        ' Panel and list are cleared first so repeated calls from AktiviertChanged do not add
        ' duplicates; the call order below sets the order in ListPlugins and in the panel.
        Me.UcSchnittstellenÜbersicht1.FlowLayoutPanel1.Controls.Clear()
        ListPlugins.Clear()

        LadePlugin(UcLieferservice_POSAPI1, TabPageLieferservicePOSAPI)
        LadePlugin(UcLieferservice_POSAPI2, TabPageLieferservicePOSAPI2)
        LadePlugin(UcLieferservice_POSAPI3, TabPageLieferservicePOSAPI3)
        LadePlugin(UcTakeaway_POSAPI1, TabPageTakeaway1)

        ' Instances 2 to 4 have no designer tab; their tab is the one LadePlugin or AktiviertChanged
        ' made for them (their parent), if any. Instance 1 is the designer control with InstanzNr "".
        LadePlugin(UcTakeaway_POSAPI2, UcTakeaway_POSAPI2.Parent)

        LadePlugin(UcTakeaway_POSAPI3, UcTakeaway_POSAPI3.Parent)

        LadePlugin(UcTakeaway_POSAPI4, UcTakeaway_POSAPI4.Parent)

        LadePlugin(UcDeliveryHeroPOSPlugin1, TabPageDeliveryHeroPOSPlugin)
        LadePlugin(UcVIP1, TabPageVIP)
        LadePlugin(UcAppSmart1, TabPageAppSmart)
        LadePlugin(UcHungryLama1, TabPageHungryLama)
        LadePlugin(UcECaupo1, TabPageECaupo)
        LadePlugin(UcAPro1, TabPageAPro)
        LadePlugin(UcTalleLor1, TabPageTalleLor)
        LadePlugin(UcDeinRestaurant1, TabPageDeinRestaurant)

    End Sub

    Sub LadePlugin(plugin As InterfaceSchnittstelle, tabPage As TabPage)
        Try
            ' IsAktiv is read once; if it throws, the outer Catch only logs and the plugin is left
            ' out of ListPlugins and the overview.
            Dim aktiv = plugin.IsAktiv()
            ListPlugins.Add(plugin)

            If aktiv Then
                ' A tab is built only when none is passed in, which for takeaway instances 2 to 4
                ' means their control has no parent yet.
                If tabPage Is Nothing Then
                    Try
                        Dim ctr = CType(plugin, Control)
                        ctr.Dock = DockStyle.Fill

                        tabPage = New TabPage()
                        tabPage.Controls.Add(ctr)

                        ' Each new tab appends another icon, and its ImageIndex points at that
                        ' last entry: with 3 images, the new one gets index 2.
                        ImageList1.Images.Add(plugin.PopUpIcon())
                        tabPage.ImageIndex = ImageList1.Images.Count - 1

                        TabControlPlugins.TabPages.Add(tabPage)
                    Catch ex As Exception
                        HandleAppError(ex, "LadePlugin", False)
                    End Try
                End If
                ' Lade runs for an active plugin even if building its tab failed.
                plugin.Lade()
            Else
                Try
                    If Not tabPage Is Nothing Then
                        TabControlPlugins.TabPages.Remove(tabPage)
                    End If
                Catch ex As Exception
                    HandleAppError(ex, "LadePlugin", False)
                End Try
            End If
            UcSchnittstellenÜbersicht1.LadePlugin(plugin)
        Catch ex As Exception
            ModuleLog.WriteLog("Cannot load " & plugin.ToString() & ", because of " & ex.Message)
        End Try

    End Sub

    Sub KillZalmeDor()
        ' Each process with this name is killed and waited for; one that has already exited or
        ' cannot be accessed is skipped.
        For Each p As Process In Process.GetProcessesByName("ZalmeDor")
            Try
                p.Kill()
                p.WaitForExit()
            Catch e As Win32Exception
            Catch e As InvalidOperationException
            End Try
        Next
    End Sub

    Sub LoadConfig()
        Try
            ModuleLog.WriteLog("LoadConfig")

            ' Only a non-null stored string is applied; otherwise the app config, My.Settings and
            ' the text box keep their current values.
            If Not FunctionsDB.IsNull(settings.Read("intrasell_daten_2_ConnectionString")) Then
                Dim constr = settings.Read("intrasell_daten_2_ConnectionString")
                AppConfigFileSettings.UpdateAppSettings("ZalmeDor.My.MySettings.intrasell_daten_2ConnectionString", constr)
                ' Reload makes My.Settings pick up the value just written to the config file.
                My.Settings.Reload()
                TextBoxIntraSell.Text = constr
                SetConnection(constr)
            End If

        Catch ex As Exception
            ModuleLog.WriteLog("Cannot load config, because of " & ex.Message)
        End Try
    End Sub


    Private Sub ButtonSaveSettings_Click(sender As Object, e As EventArgs)
        Try
            My.Settings.intrasell_daten_2ConnectionString = TextBoxIntraSell.Text
            ' The settings store is what LoadConfig and GetConnString read at the next start.
            settings.Write("intrasell_daten_2_ConnectionString", TextBoxIntraSell.Text)
        Catch ex As Exception
            ModuleLog.WriteLog("Cannot save config, because of " & ex.Message)
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles TimerRefresh.Tick
        ' At most one popup and one import error are handled per tick.
        CheckAndShowVorgang()
        CheckImportErrors()
    End Sub

    Sub CheckAndShowVorgang()
        Try
            ' The timestamp and green colour show the refresh is running; the Catch turns the
            ' label red with the error text.
            Me.LabelLastUIUpdate.Text = "UI Update um " & Now()
            LabelLastUIUpdate.ForeColor = Color.Green

            If Me.ListPopUps.Count > 0 Then
                ' Daten für PopUp holen
                Dim vorgang As dsVorgang.buchvorgangRow = ListPopUps(0).intraSellOrder

                Dim bmp = ListPopUps(0).interfaceSchnittstelle.PopUpIcon()

                Dim qsystem = vorgang.Woher.ToLower()
                Dim zustellzeit As String = ""
                ' Reading Zustellzeit off the typed row can throw, so it falls back to the stored
                ' order property with the same name.
                Try
                    zustellzeit = vorgang.Zustellzeit
                Catch ex As Exception
                End Try
                Try
                    If String.IsNullOrEmpty(zustellzeit) Then zustellzeit = intrasell.vorgang.GetVorgangEigenschaft(vorgang.Typ, vorgang.Nummer, "Zustellzeit")
                Catch ex As Exception
                End Try
                ' The last text shown is TransportMethode, a space, then the delivery time, which
                ' is empty if both lookups failed.
                IntraSell_Net_Base.PopUp.ShowPopUp(qsystem, vorgang.Woher, vorgang.Typ, vorgang.Nummer, vorgang.TransportMethode & " " & zustellzeit, bmp)
                ' The entry is removed once ShowPopUp returns. If anything above throws, the head
                ' entry is dropped below.
                Me.ListPopUps.RemoveAt(0)
            End If
        Catch ex As Exception
            LabelLastUIUpdate.Text = ex.Message
            LabelLastUIUpdate.ForeColor = Color.Red
            ' An entry that cannot be shown is dropped, so it does not block the orders after it.
            If Me.ListPopUps.Count > 0 Then Me.ListPopUps.RemoveAt(0)
        End Try
    End Sub

    Sub CheckImportErrors()

        If Me.ListErrors.Count > 0 Then
            Dim text As String = Me.ListErrors(0)

            Dim frm2 As New IntraSell_DLL.Achtung()
            frm2.Show()
            frm2.ShowError("Import Fehler", text, Nothing)
            frm2.TopMost = True
            ' Removed before mailing, so a failing mail neither repeats the dialog nor stops the
            ' next error; mail errors are ignored.
            Me.ListErrors.RemoveAt(0)

            Try
                Dim nachricht As New ServiceSMS.KundenNotifizierung
                nachricht.EmailBetreff = FunctionsVars.VarValue("FIRMA") & " Import Fehler"
                nachricht.Nachricht = text

                ErrorMailer.SendSync(nachricht)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Shows a popup with fixed sample values without touching ListPopUps.
        IntraSell_Net_Base.PopUp.ShowPopUp("vip", "woher", "AR", 123, "zu Fuss Zustellung 22.04.2022 15:33:35", My.Resources.weborder)
    End Sub

    Private Sub FormStart_Verlassen() Handles Me.Verlassen
        Try
            ' Leaving the form minimizes it, so the interfaces keep running.
            Me.WindowState = FormWindowState.Minimized
        Catch ex As Exception
            HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub ButtonBeenden_Click(sender As Object, e As EventArgs) Handles ButtonBeenden.Click
        If MessageBox.Show("Das wird alle Schnittstellen beenden. Sie bekommen keine Orders mehr!", "Beenden", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Close raises FormStart_Closing, so the user is asked a second time.
            Me.Close()
        End If
    End Sub

    Private Sub TimerFileImport_Tick(sender As Object, e As EventArgs) Handles TimerFileImport.Tick
        FileImportChecks()
    End Sub

    Public Sub FileImportChecks()
        Try

            ' An exception from one plugin ends the loop for this tick, so plugins later in
            ' ListPlugins are skipped until the next tick.
            For Each plugin As InterfaceSchnittstelle In ListPlugins
                If plugin.IsAktiv() Then
                    plugin.FileImportCheck()
                End If
            Next

        Catch ex As Exception
            HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Public Sub FileNOKChecks()
        Try

            ' Same pattern as FileImportChecks; here it runs once, at the end of FormStart_Load.
            For Each plugin As InterfaceSchnittstelle In ListPlugins
                If plugin.IsAktiv() Then
                    plugin.FileNOKCheck()
                End If
            Next

        Catch ex As Exception
            HandleAppError(ex, Nothing, True)
        End Try
    End Sub


End Class
