' A settings-backed user control that acts as a TalleLor order source for the host through
' InterfaceSchnittstelle. Lade calls LoadConfig, which copies the stored inbound folder,
' restaurant id, API key and URL into the text boxes and switches the poll timer on or off to
' match the active checkbox. Saving and toggling the checkbox write settings and then call Lade
' again, so the screen and the timer always reflect the stored values. While active, each timer
' tick downloads orders as JSON into the inbound folder and hands that file to the converter, and
' FileImportCheck separately loads the files found in that same folder.
Imports System.IO
Imports System.Windows.Forms
Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports IntraSell_Net_Web_Data_DLL

Public Class ucTalleLor
    Implements InterfaceSchnittstelle

    Dim settings As New ClassSettings
    Dim client As New TalleLorClient()
    Dim extractVorgangBradaVik As New ExtractVorgangBradaVik
    Dim converter As New TalleLorJson2LieferserviceXML()

    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.tallelor
    End Function
    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("TalleLor_aktiv")
    End Function
    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.Write("TalleLor_aktiv", aktiv)
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try

            WriteLog("Lade TalleLor Service")
            LoadConfig()

        Catch ex As Exception
            WriteLog(ex)
        End Try
    End Sub
    Sub LoadConfig()
        Try

            Dim ordner As String = settings.Read("TalleLor_in")
            CheckBoxAktiv.Checked = settings.ReadBoolean("TalleLor_aktiv")

            ' A missing stored folder falls back to the designer text of the box, and that value
            ' is what CreateWorkingFolders receives below.
            If ordner IsNot Nothing Then
                TextBoxFolderIn.Text = ordner
            Else
                ordner = TextBoxFolderIn.Text
            End If

            Dim restaurant_id As String = settings.Read("TalleLor_restaurant_id")
            Me.TextBoxRestaurantId.Text = restaurant_id
            ' Unchecking here changes only the checkbox, not the stored TalleLor_aktiv value, so
            ' IsAktiv can still return True while the timer stays off.
            If restaurant_id Is Nothing Then
                TextBoxRestaurantId.BackColor = Color.Red
                TextBoxRestaurantId.Text = "Restaurant ID hier ..."
                CheckBoxAktiv.Checked = False
            End If

            Dim apikey As String = settings.Read("TalleLor_api_key")
            TextBoxAPIKEY.Text = apikey
            If apikey Is Nothing Then
                TextBoxAPIKEY.BackColor = Color.Red
                TextBoxAPIKEY.Text = "API KEY hier ..."
                CheckBoxAktiv.Checked = False
            End If

            Dim url As String = settings.Read("TalleLor_api_url")
            ' Because the comparison is a plain string comparison, Nothing also equals "". Either
            ' way, the URL box keeps its designer default.
            If url Is Nothing Or url = "" Then
                url = TextBoxAPIURL.Text
            Else
                TextBoxAPIURL.Text = url
            End If

            If CheckBoxAktiv.Checked Then
                ' Working folders are only created while the service is active, so an inactive
                ' setup never touches the file system.
                FolderUtil.CreateWorkingFolders(ordner)
            End If
            TimerOnlineCheck.Enabled = CheckBoxAktiv.Checked

        Catch ex As Exception
            WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            ' This local instance hides the class field for the rest of the handler.
            Dim settings As New ClassSettings
            settings.Write("TalleLor_in", TextBoxFolderIn.Text)
            settings.Write("TalleLor_api_key", TextBoxAPIKEY.Text)
            settings.Write("TalleLor_restaurant_id", TextBoxRestaurantId.Text)
            settings.Write("TalleLor_api_url", TextBoxAPIURL.Text)
            ' Reloading re-runs the id and key checks, so the red placeholders and the timer state
            ' update right away.
            Lade()
        Catch ex As Exception
            WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try

            ' The folder is read from settings rather than from the text box, so unsaved edits to
            ' the box are not used until Save is pressed.
            If CheckBoxAktiv.Checked Then
                LabelLastCheck.Text = "Letzte File Prüfung um " & Now
                LabelLastCheck.ForeColor = Color.Green

                Dim folder As String = settings.Read("TalleLor_in")
                extractVorgangBradaVik.LoadAllFilesInFolder(folder, Systems.TalleLor.ToString(), Me)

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
    ''' Handles Click, not CheckedChanged, so only user clicks store the state. The autostart
    ''' variable is set when checking but never cleared when unchecking.
    ''' </summary>
    Private Sub CheckBoxLieferservice_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        settings.Write("TalleLor_aktiv", CheckBoxAktiv.Checked)
        If CheckBoxAktiv.Checked Then
            FunctionsVars.SetVarValue("Online Bestellungen Lieferservice.at_autostart", "true")
        End If
        Lade()
    End Sub

    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs) Handles TimerOnlineCheck.Tick
        Try

            'Autocheck
            If CheckBoxAktiv.Checked Then

                ' Settings are re-read on every tick, so a saved folder change takes effect on the
                ' next tick without a restart.
                Dim folder As String = settings.Read("TalleLor_in")

                Dim data = client.DownloadOrdersAsJson()
                ' The path is built by plain concatenation, so the folder must end with "\". Each
                ' tick overwrites the same "tallelor_orders.json".
                Dim filename = folder & "tallelor_orders.json"
                File.WriteAllText(filename, data)
                Dim nr As List(Of String) = converter.Convert(folder, filename, Systems.TalleLor)

            End If

        Catch ex As Exception
            WriteLog(ex)
        End Try

    End Sub

    Private Sub ButtonImportfile_Click(sender As Object, e As EventArgs) Handles ButtonImportfile.Click
        Dim oDialog As New OpenFileDialog
        oDialog.ShowDialog()
        Dim oDateiname As String = oDialog.FileName

        ' Cancelling the dialog leaves FileName empty, so File.Exists fails and nothing is
        ' imported.
        If IO.File.Exists(oDateiname) Then
            Dim Buchvorgang = ModuleImportVorgang.ImportFile(oDateiname, Systems.TalleLor)
        End If
    End Sub


    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click

    End Sub

    Private Sub ButtonImportNow_Click(sender As Object, e As EventArgs) Handles ButtonImportNow.Click
        Try

            ' FileImportCheck catches its own errors and reports them in the label, so this
            ' handler only sees exceptions that escape it.
            FileImportCheck()

        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub
    Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck

    End Sub
    Sub OrderImportiert(letzteNeueBestellung As dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert

    End Sub
End Class
