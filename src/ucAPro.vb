' A plug-in control for the host's import interface that keeps the APro inbound folder, API key
' and API URL in ClassSettings, mirrors them in its text boxes, and writes all three back whenever
' Save is clicked or any field is validated. When FileImportCheck runs while the control is active
' and a folder is stored, it starts an asynchronous download. AProClient loads its own settings
' and fetches the orders as JSON, AProToLieferservice writes them out as files, and each file goes
' to ExtractVorgangBradaVik tagged with the apro system name. Errors are logged and shown in
' LabelLastCheck.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports Newtonsoft.Json
Imports IntraSell_DLL
Imports IntraSell_DLL.FunctionsVars
Imports IntraSell_DLL.ModuleLog
Imports IntraSell_DLL.ModuleMessages
Imports IntraSell_Net_Base.dsVorgang
Public Class ucAPro
    Implements InterfaceSchnittstelle
    ''' <summary>
    ''' Persists the APro_aktiv, APro_in, APro_api_key and APro_api_url keys that the load, save and
    ''' check paths all read.
    ''' </summary>
    Private settings As New ClassSettings
    Private extractVorgangBradaVik As New ExtractVorgangBradaVik
    Private converter As New AProToLieferservice
    Private client As New AProClient

    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.apro
    End Function


    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("APro_aktiv")
    End Function

    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.Write("APro_aktiv", aktiv)
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            WriteLog("Lade APro Service")

            LoadConfig()
        Catch ex As Exception
            WriteLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A stored value replaces the text box content; a missing or empty stored value keeps whatever
    ''' the box already holds. Working folders are created only when active, under the stored folder
    ''' or, if none is stored, the box text.
    ''' </summary>
    Public Sub LoadConfig()
        Try
            Dim dir As String = settings.Read("APro_in")
            CheckBoxAktiv.Checked = settings.ReadBoolean("APro_aktiv")
            If dir IsNot Nothing Then
                TextBoxFolderIn.Text = dir
            Else
                dir = TextBoxFolderIn.Text
            End If


            Dim apikey As String = settings.Read("APro_api_key")
            If apikey Is Nothing Or apikey = "" Then
                apikey = TextBoxAPIKEY.Text
            Else
                TextBoxAPIKEY.Text = apikey
            End If


            Dim apiurl As String = settings.Read("APro_api_url")
            If apiurl Is Nothing OrElse apiurl = "" Then
                apiurl = TextBoxAPIURL.Text
            Else
                TextBoxAPIURL.Text = apiurl
            End If

            If CheckBoxAktiv.Checked Then
                FolderUtil.CreateWorkingFolders(dir)
            End If

        Catch ex As Exception
            WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub SaveConfig()
        settings.Write("APro_in", TextBoxFolderIn.Text)
        settings.Write("APro_api_key", TextBoxAPIKEY.Text)
        settings.Write("APro_api_url", TextBoxAPIURL.Text)
    End Sub

    ''' <summary>
    ''' Saving before Lade means LoadConfig reads back exactly the values just written and creates
    ''' the working folders if the control is active.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click

        Try
            SaveConfig()
            Lade()

        Catch ex As Exception
            WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only runs when the checkbox is ticked and APro_in has a stored value. Because
    ''' DownloadAndConvertJSONOrders is an Async Sub, this call returns at its first Await and its
    ''' later exceptions are caught inside it, not by this Try.
    ''' </summary>
    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try

            If CheckBoxAktiv.Checked Then
                LabelLastCheck.Text = "Letzte File Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green

                Dim dir As String = settings.Read("APro_in")
                If dir IsNot Nothing Then
                    DownloadAndConvertJSONOrders()
                End If
            Else
                LabelLastCheck.Text = "Keine File Prüfungen"
                LabelLastCheck.ForeColor = Color.Gray
            End If


        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Invoke runs the label update on the thread that owns the control, so this can be called from
    ''' any thread once the control's handle exists.
    ''' </summary>
    Private Sub HandleException(ex As Exception)
        WriteLog(ex)
        Invoke(New MethodInvoker(Sub()
                                     LabelLastCheck.Text = "Fehler " & ex.Message
                                     LabelLastCheck.ForeColor = Color.Red
                                 End Sub))
    End Sub

    ''' <summary>
    ''' Bound to Click, so it fires only on user clicks and not when LoadConfig sets Checked.
    ''' Ticking also sets the autostart variable; unticking leaves that variable unchanged.
    ''' </summary>
    Private Sub CheckBoxLieferservice_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        settings.Write("APro_aktiv", CheckBoxAktiv.Checked)
        If CheckBoxAktiv.Checked Then
            SetVarValue("Online Bestellungen Lieferservice.at_autostart", "true")
        End If
    End Sub

    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs)

        Try

            If CheckBoxAktiv.Checked Then

            End If
        Catch ex As Exception
            WriteLog(ex)
        End Try
    End Sub


    Private Sub ButtonImportfile_Click(sender As Object, e As EventArgs)
        Dim op As New OpenFileDialog()
        op.ShowDialog()
        Dim fileName As String = op.FileName

        If File.Exists(fileName) Then

        End If
    End Sub

    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click
        client.SendOrderStatus("6136259", "30", "NEU")
    End Sub

    Private Sub ButtonImportNow_Click(sender As Object, e As EventArgs) Handles ButtonImportieren.Click
        Try
            FileImportCheck()
        Catch ex As Exception

            HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck

    End Sub

    Public Sub OrderImportiert(ByVal letzteNeueBestellung As buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert

    End Sub

    ''' <summary>
    ''' Leaving any of the three fields saves all three and reloads the configuration.
    ''' </summary>
    Private Sub TextBoxFolderIn_Validated(sender As Object, e As EventArgs) Handles TextBoxFolderIn.Validated
        ButtonSave_Click(Nothing, Nothing)
    End Sub

    Private Sub TextBoxAPIKEY_Validated(sender As Object, e As EventArgs) Handles TextBoxAPIKEY.Validated
        ButtonSave_Click(Nothing, Nothing)
    End Sub

    Private Sub TextBoxAPIURL_Validated(sender As Object, e As EventArgs) Handles TextBoxAPIURL.Validated
        ButtonSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The local settings shadows the class field. FolderIn therefore comes from the client's
    ''' AProSettings, not from TextBoxFolderIn. Nothing is converted when the URL or key is Nothing
    ''' or the download returns Nothing.
    ''' </summary>
    Private Async Sub DownloadAndConvertJSONOrders()
        Try

            If CheckBoxAktiv.Checked Then
                LabelLastCheck.Text = "Online Prüfung um " & Now
                LabelLastCheck.ForeColor = Color.Green


                Dim settings As AProSettings = client.LoadSettings()
                If settings.ApiUrl IsNot Nothing AndAlso settings.ApiKey IsNot Nothing Then
                    Dim json As String = Await client.GetOrderAsFileAsync(settings)

                    If Not json Is Nothing Then
                        Dim vorgangList As List(Of String) = converter.Convert(settings.FolderIn, json, True)

                        ' The count replaces the "Online Prüfung" text only when at least one file
                        ' was produced, for example "3 Order(s) konvertiert.".
                        If vorgangList.Count > 0 Then
                            LabelLastCheck.Text = vorgangList.Count & " Order(s) konvertiert."
                            LabelLastCheck.ForeColor = Color.Blue

                        End If
                        For Each vorgangsFile As String In vorgangList
                            ' Files are loaded one after another in the order the converter
                            ' returned them, each with this control and the apro system name.
                            extractVorgangBradaVik.LoadFile(vorgangsFile, Systems.apro.ToString(), Me, True)

                        Next
                    End If

                End If

            End If

        Catch ex As Exception
            HandleException(ex)
        End Try

    End Sub
End Class
