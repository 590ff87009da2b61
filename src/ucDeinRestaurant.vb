' Hosts the settings screen and the polling loop for online orders from the DeinRestaurant
' service, keeping every value in ClassSettings under keys prefixed "DeinRestaurant_". On Lade,
' LoadConfig copies the stored values into the text boxes and decides whether the channel may run,
' which also switches the timer. Each timer tick downloads the orders as JSON through the client,
' writes them into the inbound folder and hands that file to the converter. FileImportCheck then
' scans the same folder and passes the files, together with this control as the interface, to
' ExtractVorgangBradaVik for import.
Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports IntraSell_Net_Web_Data_DLL
Imports IntraSell_Net_Web_Data_DLL.WebOrderData

Public Class ucDeinRestaurant
    Implements InterfaceSchnittstelle


    ''' <summary>
    ''' Replaced by a fresh instance in each LoadConfig, so the timer and the file check read
    ''' whatever values were loaded last.
    ''' </summary>
    Dim settings As New ClassSettings
    Dim client As New DeinRestaurantClient
    Dim extractVorgangBradaVik As New ExtractVorgangBradaVik
    Dim converter As New DeinRestaurantJson2LieferserviceXML

    Public Sub New()

        InitializeComponent()

    End Sub

    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon

        Return My.Resources.DeinRestaurant ' Logo

    End Function

    ''' <summary>
    ''' Uses the same key as LoadConfig and the checkbox handler, so all three agree on the stored
    ''' active flag.
    ''' </summary>
    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("DeinRestaurant_aktiv")
    End Function

    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.WriteBoolean("DeinRestaurant_aktiv", aktiv)
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            WriteLog("Lade DeinRestaurant Service")
            LoadConfig()
        Catch ex As Exception
            WriteLog(ex)
        End Try
    End Sub

    Public Sub LoadConfig()
        Try

            settings = New ClassSettings() ' Auf neuestem Stand holen, wenn eine andere Komponente auch schon geändert hat
            Dim in_folder As String = settings.Read("DeinRestaurant_in")
            CheckBoxAktiv.Checked = settings.ReadBoolean("DeinRestaurant_aktiv")
            ' When no folder is stored, the text box's own default is used as the folder.
            If Not in_folder Is Nothing Then
                TextBoxFolderIn.Text = in_folder
            Else
                in_folder = TextBoxFolderIn.Text
            End If
            Dim restaurant_id As String = settings.Read("DeinRestaurant_restaurant_id")

            TextBoxRestaurantId.Text = restaurant_id
            ' A missing ID only clears the checkbox on screen; the stored active flag is not
            ' changed here.
            If restaurant_id Is Nothing Then
                TextBoxRestaurantId.BackColor = Color.Red
                TextBoxRestaurantId.Text = "Restaurant ID hier ..."
                CheckBoxAktiv.Checked = False
            End If
            Dim secret As String = settings.Read("DeinRestaurant_api_key")
            TextBoxAPIKEY.Text = secret
            If secret Is Nothing Then
                TextBoxAPIKEY.BackColor = Color.Red
                TextBoxAPIKEY.Text = "API KEY hier ..."
                CheckBoxAktiv.Checked = False
            End If

            Dim api_url As String = settings.Read("DeinRestaurant_api_url")
            ' An empty or missing URL leaves the text box default in place instead of overwriting
            ' it.
            If api_url Is Nothing Or api_url = "" Then
                api_url = TextBoxAPIURL.Text
            Else
                TextBoxAPIURL.Text = api_url
            End If


            ' Working folders are created only when the channel is still active after the ID and
            ' key checks above.
            If CheckBoxAktiv.Checked Then
                FolderUtil.CreateWorkingFolders(in_folder)
            End If
            TextBoxRiderId.Text = settings.Read("DeinRestaurant_rider_id")
            ' The timer follows the final checkbox state, so polling stops whenever the ID or key
            ' is missing.
            TimerOnlineCheck.Enabled = CheckBoxAktiv.Checked

        Catch ex As Exception
            WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            ' This local instance shadows the field. The following Lade rebuilds the field, so the
            ' new values take effect at once.
            Dim settings As New ClassSettings()
            settings.Write("DeinRestaurant_in", TextBoxFolderIn.Text)
            settings.Write("DeinRestaurant_api_key", TextBoxAPIKEY.Text)
            settings.Write("DeinRestaurant_restaurant_id", TextBoxRestaurantId.Text)
            settings.Write("DeinRestaurant_api_url", TextBoxAPIURL.Text)
            settings.Write("DeinRestaurant_rider_id", TextBoxRiderId.Text)
            Lade()
        Catch ex As Exception
            WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try
            If CheckBoxAktiv.Checked Then
                LabelLastCheck.Text = "Letzte File Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green
                Dim fileFolder As String = settings.Read("DeinRestaurant_in")

                ' Passes this control so the extractor can call back through
                ' InterfaceSchnittstelle.
                extractVorgangBradaVik.LoadAllFilesInFolder(fileFolder, Systems.DeinRestaurant.ToString, Me)
            Else
                LabelLastCheck.Text = "Keine File Prüfungen"
                LabelLastCheck.ForeColor = Color.Gray
            End If
        Catch ex As Exception
            WriteLog(ex)
            LabelLastCheck.Text = "Fehler " & ex.Message
            LabelLastCheck.ForeColor = Color.Red
        End Try
    End Sub

    ''' <summary>
    ''' Wired to Click, not CheckedChanged, so only a user click saves the flag. Programmatic
    ''' changes in LoadConfig do not save it.
    ''' </summary>
    Private Sub CheckBoxLieferservice_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        ' Aktiv Status
        settings.WriteBoolean("DeinRestaurant_aktiv", CheckBoxAktiv.Checked)

        If CheckBoxAktiv.Checked = True Then
            ' bei Aktiv BradaVik EN und Bestellung Download setzen, zur Sicherheit
            FunctionsVars.SetVarValueBool("Online Bestellungen_autostart", True)
            FunctionsVars.SetVarValueBool("Online Bestellungen_enabled", True)
        End If
        ' LoadConfig may clear the box again if the ID or key is missing, while the flag saved
        ' just above keeps the clicked value.
        Lade()

    End Sub

    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs) Handles TimerOnlineCheck.Tick
        Try
            ' Prüfen ob Daten neu vorhanden sind
            If CheckBoxAktiv.Checked Then

                Dim in_folder As String = settings.Read("DeinRestaurant_in")
                Dim jsonstring As String = client.DownloadOrdersAsJson
                ' The name is appended without a separator, so the folder setting must end with
                ' one. For example, "C:\in\" gives "C:\in\DeinRestaurant_orders.json".
                Dim jsonfile As String = in_folder & "DeinRestaurant_orders.json"

                ' Overwrites the same file on each tick, so only the latest download remains.
                System.IO.File.WriteAllText(jsonfile, jsonstring)
                ' The returned list is not used here. The import itself happens when
                ' FileImportCheck scans the folder.
                Dim newFiles As List(Of String) = converter.Convert(in_folder, jsonfile, Systems.DeinRestaurant)

            End If

        Catch ex As Exception
            WriteLog(ex)
        End Try


    End Sub


    Private Sub ButtonImportfile_Click(sender As Object, e As EventArgs) Handles ButtonImportfile.Click
        Dim dialog As New OpenFileDialog
        dialog.ShowDialog()
        Dim file As String = dialog.FileName
        ' A cancelled dialog leaves FileName empty, so File.Exists is false and nothing is
        ' imported.
        If IO.File.Exists(file) Then
            Dim row As buchvorgangRow = ModuleImportVorgang.ImportFile(file, Systems.DeinRestaurant.ToString())

        End If

    End Sub

    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click

    End Sub

    Private Sub ButtonImportNow_Click(sender As Object, e As EventArgs) Handles ButtonImportNow.Click
        Try
            ' FileImportCheck catches its own errors and shows them in the label, so this handler
            ' sees only errors raised outside that block.
            FileImportCheck()
        Catch ex As Exception
            HandleAppError(ex, Nothing, False)

        End Try
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
    End Sub

    Public Sub OrderImportiert(letzteNeueBestellung As dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert
    End Sub
End Class
