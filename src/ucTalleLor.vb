' A Windows Forms control that imports TalleLor orders through InterfaceSchnittstelle. LoadConfig
' copies stored ClassSettings values into the text boxes and the active checkbox. The checkbox
' state then decides whether the timer runs and whether working folders are created. While the
' control is active, each timer tick downloads the orders as JSON into the input folder and
' converts them there. FileImportCheck passes that same folder to extractVorgangBradaVik for
' import. After any settings change, Lade must run again so that the settings field and the timer
' match the stored values.
Imports System.IO
Imports IntraSell_DLL
Imports IntraSell_DLL.FunctionsVars
Imports IntraSell_DLL.ModuleLog
Imports IntraSell_DLL.ModuleMessages
Imports IntraSell_Net_Base
Imports IntraSell_Net_Web_Data_DLL.ModuleImportVorgang
Imports IntraSell_Net_Web_Data_DLL.WebOrderData

Public Class ucTalleLor
    Implements InterfaceSchnittstelle

    ''' <summary>
    ''' LoadConfig replaces this instance on every Lade, so later reads in the tick and the file
    ''' check use freshly loaded settings.
    ''' </summary>
    Private settings As New ClassSettings
    Private client As New TalleLorClient
    Private extractVorgangBradaVik As New ExtractVorgangBradaVik
    Private converter As New TalleLorJson2LieferserviceXML
    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.tallelor
    End Function
    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("TalleLor_aktiv")
    End Function
    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.WriteBoolean("TalleLor_aktiv", aktiv)
    End Sub
    ''' <summary>
    ''' The host calls this, and so do the save button and the checkbox click; exceptions here are
    ''' only logged, not shown.
    ''' </summary>
    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            WriteLog("Lade TalleLor Service")
            LoadConfig()
        Catch ex As Exception
            WriteLog(ex)
        End Try
    End Sub
    Public Sub LoadConfig()
        Try
            settings = New ClassSettings
            Dim folder = settings.Read("TalleLor_in")

            Me.CheckBoxAktiv.Checked = settings.ReadBoolean("TalleLor_aktiv")
            ' If no folder is stored, the text box's current text becomes the folder used to
            ' create the working folders below.
            If folder IsNot Nothing Then
                TextBoxFolderIn.Text = folder
            Else

                folder = TextBoxFolderIn.Text
            End If

            Dim restaurant_id = settings.Read("TalleLor_restaurant_id")
            ' Setting Checked in code does not raise Click, so the stored TalleLor_aktiv flag is
            ' left as it was.
            TextBoxRestaurantId.Text = restaurant_id
            ' A missing restaurant id or API key shows red placeholder text and forces the box
            ' unchecked, which also keeps the timer disabled.
            If restaurant_id Is Nothing Then
                TextBoxRestaurantId.BackColor = Color.Red
                TextBoxRestaurantId.Text = "Restaurant ID hier ..."
                CheckBoxAktiv.Checked = False
            End If


            Dim key = settings.Read("TalleLor_api_key")
            TextBoxAPIKEY.Text = key
            If key Is Nothing Then
                TextBoxAPIKEY.BackColor = Color.Red
                TextBoxAPIKEY.Text = "API KEY hier ..."
                CheckBoxAktiv.Checked = False
            End If

            Dim api_url = settings.Read("TalleLor_api_url")

            ' A stored non-empty URL replaces the text box content; otherwise the text box keeps
            ' its current value.
            If api_url Is Nothing Or api_url = "" Then api_url = TextBoxAPIURL.Text Else TextBoxAPIURL.Text = api_url

            If Me.CheckBoxAktiv.Checked Then
                FolderUtil.CreateWorkingFolders(folder)
            End If


            TextBoxRiderId.Text = settings.Read("TalleLor_rider_id")

            ' This runs after the checks for required values, so the timer only starts when both
            ' the id and the key were found.
            TimerOnlineCheck.Enabled = CheckBoxAktiv.Checked
        Catch ex As Exception
            WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try


            ' These writes go to a fresh local instance; the Lade call below then reloads the
            ' field and the form from the stored values.
            Dim settings As New ClassSettings
            settings.Write("TalleLor_in", TextBoxFolderIn.Text)
            settings.Write("TalleLor_api_key", TextBoxAPIKEY.Text)
            settings.Write("TalleLor_restaurant_id", TextBoxRestaurantId.Text)
            settings.Write("TalleLor_api_url", TextBoxAPIURL.Text)
            settings.Write("TalleLor_rider_id", TextBoxRiderId.Text)

            Lade()

        Catch ex As Exception
            WriteLog(ex)
            MsgBox(ex.Message)

        End Try


    End Sub
    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try
            ' This tests the checkbox on the form rather than the stored flag, so it also reflects
            ' the forced unchecking done in LoadConfig.
            If CheckBoxAktiv.Checked Then
                LabelLastCheck.Text = "Letzte File Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green

                Dim strIntraSellOrderpfad As String = settings.Read("TalleLor_in")
                ' The folder is read again on every call, so a saved change takes effect without a
                ' restart.
                extractVorgangBradaVik.LoadAllFilesInFolder(strIntraSellOrderpfad, Systems.TalleLor.ToString, Me)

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
    ''' This handles Click rather than CheckedChanged, so only user clicks persist the flag.
    ''' </summary>
    Private Sub CheckBoxLieferservice_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        settings.WriteBoolean("TalleLor_aktiv", CheckBoxAktiv.Checked)

        'In diesem Fall wird die Bestellübernahme automatisch ein und eingeschaltet
        If CheckBoxAktiv.Checked Then
            ' Checking the box also switches on online order autostart and enabling; unchecking it
            ' leaves both values as they are.
            SetVarValueBool("Online Bestellungen_autostart", True)
            SetVarValueBool("Online Bestellungen_enabled", True)
        End If
        Lade()
    End Sub
    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs) Handles TimerOnlineCheck.Tick

        Try

            ' Ticks stay idle while the box is unchecked.
            If CheckBoxAktiv.Checked Then

                Dim strPathin = settings.Read("TalleLor_in")


                Dim strJsonFromAPI = client.DownloadOrdersAsJson()

                ' The folder is concatenated without a separator, so it must end with one:
                ' "C:\in\" gives "C:\in\tallelor_orders.json". Each tick overwrites this file.
                Dim strOrderFileJson = strPathin & "tallelor_orders.json"
                System.IO.File.WriteAllText(strOrderFileJson, strJsonFromAPI)

                ' The converter receives the same input folder, which FileImportCheck later scans.
                Dim newFiles = converter.Convert(strPathin, strOrderFileJson, Systems.TalleLor)


            End If
        Catch ex As Exception
            ' A failed download or conversion is only logged; the next tick tries again.
            WriteLog(ex)
        End Try

    End Sub

    Private Sub ButtonImportfile_Click(sender As Object, e As EventArgs) Handles ButtonImportfile.Click
        Dim f As New OpenFileDialog
        f.ShowDialog()
        Dim strfile = f.FileName

        ' A cancelled dialog leaves FileName empty, which File.Exists rejects, so nothing is
        ' imported.
        If File.Exists(strfile) Then
            Dim letzteNeueBestellung As buchvorgangRow = ImportFile(strfile, Systems.TalleLor.ToString)
        End If


    End Sub

    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click

    End Sub

    ''' <summary>
    ''' FileImportCheck already catches its own errors and shows them in LabelLastCheck, so this
    ''' handler rarely sees one.
    ''' </summary>
    Private Sub ButtonImportNow_Click(sender As Object, e As EventArgs) Handles ButtonImportNow.Click
        Try
            FileImportCheck()
        Catch ex As Exception
            HandleAppError(ex, Nothing, False)

        End Try
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
        'Wird nur vom Lieferservice benötigt

    End Sub

    Public Sub OrderImportiert(letzteNeueBestellung As dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert
        'Bestellung wurde geholt und kann nun bestätigt werden

    End Sub
End Class
