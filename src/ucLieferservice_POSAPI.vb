' Settings panel and worker for one instance of an online order-pull connection, implementing the
' shared interface interface so the host can activate it, load it and poll it. Every setting key
' ends with InstanzNr, so several instances keep separate values and an empty number uses the bare
' keys. On each timer tick orders are fetched as JSON, converted into XML files in the input
' folder, and later picked up one file per FileImportCheck call by the extractor. Lade, which
' re-reads all settings into the controls, runs after saving and after toggling activation, so the
' form always reflects what is stored.
Imports System.IO
Imports IntraSell_Net_Base.dsVorgang
Imports IntraSell_DLL


Public Class ucLieferservice_POSAPI
    Implements InterfaceSchnittstelle
    ''' <summary>
    ''' One instance of each helper lives for the whole control, so repeated ticks and imports reuse
    ''' the same settings reader, extractor, converter and API client.
    ''' </summary>
    Dim settings As New IntraSell_DLL.ClassSettings
    Dim extractVorgangBradaVik As New ExtractVorgangBradaVik
    Dim converter As New ClassLieferserviceJSONToLieferserviceXML
    Dim client As New BradavikPOSAPIClient

    Public Property InstanzNr As String = ""

    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.Lieferservice
    End Function

    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("bradavik_POSAPI_aktiv" & InstanzNr)
    End Function

    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.Write("bradavik_POSAPI_aktiv" & InstanzNr, aktiv)
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            Call ModuleLog.WriteLog("LADE Lieferservice POSAPI" & InstanzNr)
            LoadConfig()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
        End Try
    End Sub

    Sub LoadConfig()
        Try

            Try

                ' A failing read counts as inactive rather than aborting the rest of the load.
                CheckBoxAktiv.Checked = settings.ReadBoolean("bradavik_POSAPI_aktiv" & InstanzNr)
            Catch ex As Exception
                CheckBoxAktiv.Checked = False
            End Try
            Try

                CheckBoxSandbox.Checked = settings.ReadBoolean("bradavik_POSAPI_sandbox" & InstanzNr)
                TableLayoutPanelTests.Visible = CheckBoxSandbox.Checked

            Catch ex As Exception
                CheckBoxSandbox.Checked = False
            End Try

            Dim ordner_in = settings.Read("bradavik_POSAPI_in" & InstanzNr)
            ' Without a stored folder, the designer's text box value is used, so
            ' CreateWorkingFolders below still gets a path.
            If ordner_in IsNot Nothing Then
                TextBoxFolderIn.Text = ordner_in
            Else
                ordner_in = TextBoxFolderIn.Text
            End If

            Dim rest_id = settings.Read("bradavik_POSAPI_restaurant_id" & InstanzNr)
            TextBoxRestaurantId.Text = rest_id
            ' A missing restaurant id, username or password paints its box red, puts a hint text
            ' in it, and unticks the checkbox for this load only; the stored active flag is not
            ' changed here.
            If rest_id Is Nothing Then
                TextBoxRestaurantId.BackColor = Color.Red
                TextBoxRestaurantId.Text = "Ihre BradaVik Restaurant ID hier ..."
                CheckBoxAktiv.Checked = False
            End If


            Dim username = settings.Read("bradavik_POSAPI_restaurant_username" & InstanzNr)
            TextBoxUsername.Text = username
            ' Older configurations with only a restaurant id get it copied and persisted as the
            ' username, so they do not fall into the red missing-username case below.
            If username Is Nothing And rest_id IsNot Nothing Then
                settings.Write("bradavik_POSAPI_restaurant_username" & InstanzNr, rest_id)
                username = rest_id
                TextBoxUsername.Text = username
            End If
            If username Is Nothing Then
                TextBoxUsername.BackColor = Color.Red
                TextBoxUsername.Text = "Ihre BradaVik Username hier ..."
                CheckBoxAktiv.Checked = False
            End If


            Dim password = settings.Read("bradavik_POSAPI_restaurant_password" & InstanzNr)
            TextBoxPassword.Text = password
            If password Is Nothing Then
                TextBoxPassword.BackColor = Color.Red
                TextBoxPassword.Text = "Ihre BradaVik Passwort hier ..."
                CheckBoxAktiv.Checked = False
            End If


            Dim api_key = settings.Read("bradavik_POSAPI_api_key" & InstanzNr)
            ' In VB Nothing compares equal to "", so both empty cases fall back to the text box
            ' value and api_url is never Nothing when used further down.
            If api_key Is Nothing Or api_key = "" Then
                api_key = TextBoxAPIKEY.Text
            Else
                TextBoxAPIKEY.Text = api_key
            End If

            Dim api_url = settings.Read("bradavik_POSAPI_api_url" & InstanzNr)
            If api_url Is Nothing Or api_url = "" Then
                api_url = TextBoxAPIURL.Text
            Else
                TextBoxAPIURL.Text = api_url
            End If

            If CheckBoxAktiv.Checked Then
                FolderUtil.CreateWorkingFolders(ordner_in)
            End If

            ' The timer follows the stored flag, not the checkbox, so with missing credentials it
            ' can still tick; DownloadAndConvertJSONOrders then does nothing because it checks the
            ' checkbox.
            TimerOnlineCheck.Enabled = IsAktiv()

            ' The radio buttons are derived from the URL text: a URL containing "1.1" ticks only
            ' rbVersion11, and a URL with neither version string leaves both unticked.
            rbVersion10.Checked = api_url.Contains("1.0")
            rbVersion11.Checked = api_url.Contains("1.1")


        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            settings.Write("bradavik_POSAPI_in" & InstanzNr, TextBoxFolderIn.Text)
            settings.Write("bradavik_POSAPI_api_key" & InstanzNr, TextBoxAPIKEY.Text)
            settings.Write("bradavik_POSAPI_api_url" & InstanzNr, TextBoxAPIURL.Text)

            settings.Write("bradavik_POSAPI_restaurant_id" & InstanzNr, TextBoxRestaurantId.Text)
            settings.Write("bradavik_POSAPI_restaurant_username" & InstanzNr, TextBoxUsername.Text)
            settings.Write("bradavik_POSAPI_restaurant_password" & InstanzNr, TextBoxPassword.Text)

            ' Reloading re-applies the red-box checks and timer state against the values just
            ' written.
            Lade()

        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try

            If CheckBoxAktiv.Checked Then
                LabelLastCheck.Text = "File Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green

                Dim folderIn As String = settings.Read("bradavik_POSAPI_in" & InstanzNr)
                ' Only files with the xml extension in the input folder are considered.
                Dim dateien As String() = ModuleDOS.ListFilesInFolder(folderIn, False, "xml")
                If dateien IsNot Nothing Then
                    For Each datei In dateien
                        If File.Exists(datei) Then
                            Try
                                ' The control passes itself so the extractor can call back into
                                ' this instance, such as OrderImportiert after a transaction is
                                ' created.
                                extractVorgangBradaVik.LoadFile(datei, Systems.bradavikposapi.ToString(), Me, True)
                            Catch ex As Exception
                                ModuleLog.WriteLog(ex)
                                Call ModuleMessages.HandleAppError(ex, Nothing, False)
                            End Try
                        End If
                        ' The loop stops after the first listed entry, so each call handles at
                        ' most one file and the remaining files wait for later calls.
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

    Private Sub CheckBoxLieferservice_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        Try
            ' Click fires after the checkbox has toggled, so the new state is what gets stored.
            settings.Write("bradavik_POSAPI_aktiv" & InstanzNr, CheckBoxAktiv.Checked)
            If CheckBoxAktiv.Checked Then
                'this is for not postponing the uploads, not waiting for other aktive pull fields,
                ' the delaying anyway as many fields are handled in one run
                Call FunctionsVars.SetVarValue("Online Bestellungen Lieferservice.at_autostart", "true")
            End If

            Lade()
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub

    Private Sub CheckBoxSandbox_Click(sender As Object, e As EventArgs) Handles CheckBoxSandbox.Click
        Try
            settings.Write("bradavik_POSAPI_sandbox" & InstanzNr, CheckBoxSandbox.Checked)
            TableLayoutPanelTests.Visible = CheckBoxSandbox.Checked

        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try
    End Sub
    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs) Handles TimerOnlineCheck.Tick
        ' All polling goes through DownloadAndConvertJSONOrders, which disables and restores this
        ' timer itself.
        Call DownloadAndConvertJSONOrders()
    End Sub

    Private Sub HandleError(ex As Exception)
        ModuleLog.WriteLog("Lieferservice POSAPI" & InstanzNr)
        ModuleLog.WriteLog(ex)
        LabelLastCheck.Text = "Fehler " & ex.Message
        LabelLastCheck.ForeColor = Color.Red
        LabelErrors.Text = ex.Message
        LabelErrors.ForeColor = Color.Red
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
        ' A handler is built per call from the stored input folder, so a changed folder takes
        ' effect without reloading.
        Dim noKhandler = New NOKHandler(settings.Read("bradavik_POSAPI_in" & InstanzNr))
        noKhandler.FileNOKCheck()
    End Sub

    Private Sub ButtonTestDownload_Click(sender As Object, e As EventArgs) Handles ButtonTestDownload.Click
        Try
            ' Setting Checked in code does not raise the Click handler, so the sandbox flag is
            ' only used for this request and is not written to the settings.
            CheckBoxSandbox.Checked = True
            DownloadAndConvertJSONOrders()

            TableLayoutPanelTests.Visible = CheckBoxSandbox.Checked
        Catch ex As Exception
            HandleError(ex)
        End Try


    End Sub

    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click
        Try
            Dim status = New BradaVikOrderStatusMessage()
            CheckBoxSandbox.Checked = True
            client.SetOrderStatus(CheckBoxSandbox.Checked, InstanzNr, status)
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Public Sub OrderImportiert(letzteNeueBestellung As IntraSell_Net_Base.dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert
        Try
            ' Transactions of the unnumbered instance are left without the InstanzNr property;
            ' numbered instances tag each imported transaction so it can be traced back.
            If InstanzNr <> "" Then
                Dim ivc = New IntraSellVorgang()
                ivc.Init(FunctionsDB.GetConnString())
                ivc.SetVorgangEigenschaft(letzteNeueBestellung.Typ, letzteNeueBestellung.Nummer, "ZalmeDor:InstanzNr", InstanzNr)
            End If
        Catch ex As Exception
            HandleError(ex)
        End Try

    End Sub

    'DOCS: https://developer.takeaway.com/integration-guide/getting-started/#available-environments
    'Base-URL	    = https://posapi.takeaway.com/1.0/ OR	https://pull-posapi.takeaway.com/1.1/
    'Endpoint-URL 	= orders/<restaurantID>
    Private Sub TextBoxAPIURL_Click(sender As Object, e As EventArgs) Handles TextBoxAPIURL.Click

    End Sub

    ''' <summary>
    ''' Picking a version rewrites the URL and saves immediately, and the reload then re-derives the
    ''' radio buttons from that URL.
    ''' </summary>
    Private Sub rbVersion1_0(sender As Object, e As EventArgs) Handles rbVersion10.Click
        TextBoxAPIURL.Text = "https://posapi.takeaway.com/1.0/orders/<RestaurantId>"
        ButtonSave_Click(Nothing, Nothing)
    End Sub

    Private Sub rbVersion1_1(sender As Object, e As EventArgs) Handles rbVersion11.Click
        TextBoxAPIURL.Text = "https://pull-posapi.takeaway.com/1.1/orders/<RestaurantId>"
        ButtonSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Async Sub: the timer tick returns at the first Await, and the timer stays off until Finally,
    ''' so a slow request cannot start a second overlapping download.
    ''' </summary>
    Private Async Sub DownloadAndConvertJSONOrders()

        'The endpoint returns up to 100 orders. To retrieve all available orders repeat the request until the endpoint returns an empty response with a HTTP status 204 (“No Content”).
        ' While another download has the timer off, the stored flag that the timer follows is restored.
        Dim restoreOnlinePruefung As Boolean = TimerOnlineCheck.Enabled OrElse IsAktiv()
        Try
            If CheckBoxAktiv.Checked Then
                TimerOnlineCheck.Enabled = False
                LabelLastCheck.Text = "Online Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green

                Dim folderIn As String = settings.Read("bradavik_POSAPI_in" & InstanzNr)

                ' The sandbox checkbox and instance number are passed so the client can choose its
                ' environment and credentials for this instance.
                Dim jsonString As String = Await client.GetOrderAsFileAsync(CheckBoxSandbox.Checked, InstanzNr)
                Dim xmlDocs As List(Of String)
                ' A Nothing response converts nothing and leaves the label at the time stamp;
                ' otherwise the converter writes XML files into folderIn, for example three orders
                ' show "3 Order(s) konvertiert.".
                If jsonString IsNot Nothing Then
                    xmlDocs = converter.Convert(folderIn, jsonString, Systems.bradavikposapi)
                    If xmlDocs.Count > 0 Then
                        LabelLastCheck.Text = xmlDocs.Count & " Order(s) konvertiert."
                        LabelLastCheck.ForeColor = Color.Blue
                    End If
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        Finally
            ' Restoring in Finally also re-enables polling after a failed request, so one error
            ' does not stop later ticks.
            TimerOnlineCheck.Enabled = restoreOnlinePruefung
        End Try

    End Sub


End Class
