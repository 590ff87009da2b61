Imports IntraSell_DLL

Public Class ucAppSmart
    Implements InterfaceSchnittstelle


    Private settings As New IntraSell_DLL.ClassSettings
    Private extractVorgangBradaVik As New ExtractVorgangBradaVik

    ' One converter for the whole session: it remembers the orders already written.
    Dim converter As New ClassAppSmartToLieferservice
    Dim client As New AppSmartClient


    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.appsmart
    End Function

    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("appsmart_aktiv")
    End Function

    Public Sub SetAktiv(ByVal aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.WriteBoolean("appsmart_aktiv", aktiv)
    End Sub

    Private Sub ucAppSmart_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Lade()
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            ModuleLog.WriteLog("LADE appsmart")
            LoadConfig()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
        End Try
    End Sub

    Public Sub LoadConfig()
        Try
            Dim folderIn As String
            Dim token As String
            Dim benutzer As String
            Dim passwort As String
            Dim apiURL As String
            Dim branch As String

            ' A missing or unreadable value is treated as inactive.
            Try
                CheckBoxAktiv.Checked = settings.ReadBoolean("appsmart_aktiv")
            Catch ex As Exception
                CheckBoxAktiv.Checked = False
            End Try

            folderIn = settings.Read("appsmart_in")
            If folderIn IsNot Nothing Then
                TextBoxFolderIn.Text = folderIn
            Else
                folderIn = TextBoxFolderIn.Text
            End If

            ' Token, Benutzer, Passwort and API URL are needed for every call. A missing one turns
            ' its box red and unchecks Aktiv; the stored "appsmart_aktiv" stays as it is.
            token = settings.Read("appsmart_token")
            TextBoxToken.Text = token
            If token Is Nothing Then
                TextBoxToken.BackColor = Color.Red
                TextBoxToken.Text = "AppSmart Token hier ..."
                CheckBoxAktiv.Checked = False
            End If

            benutzer = settings.Read("appsmart_benutzer")
            TextBoxUsername.Text = benutzer
            If benutzer Is Nothing Then
                TextBoxUsername.BackColor = Color.Red
                TextBoxUsername.Text = "AppSmart Benutzername hier ..."
                CheckBoxAktiv.Checked = False
            End If

            passwort = settings.Read("appsmart_passwort")
            TextBoxPassword.Text = passwort
            If passwort Is Nothing Then
                TextBoxPassword.BackColor = Color.Red
                TextBoxPassword.Text = "AppSmart Passwort hier ..."
                CheckBoxAktiv.Checked = False
            End If

            apiURL = settings.Read("appsmart_api_url")
            ' A missing or empty URL falls back to the designer default, as in the sibling plugins.
            If apiURL Is Nothing OrElse apiURL = "" Then
                apiURL = TextBoxAPIURL.Text
            Else
                TextBoxAPIURL.Text = apiURL
            End If

            ' The branch is optional (empty = all branches).
            branch = settings.Read("appsmart_branch")
            TextBoxBranch.Text = branch

            If CheckBoxAktiv.Checked Then
                FolderUtil.CreateWorkingFolders(folderIn)
            End If

            ' The timer runs only while the box is checked.
            TimerOnlineCheck.Enabled = CheckBoxAktiv.Checked

        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub ButtonSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSave.Click
        Try
            settings.Write("appsmart_in", TextBoxFolderIn.Text)
            settings.Write("appsmart_api_url", TextBoxAPIURL.Text)
            settings.Write("appsmart_token", TextBoxToken.Text)
            settings.Write("appsmart_benutzer", TextBoxUsername.Text)
            settings.Write("appsmart_passwort", TextBoxPassword.Text)
            settings.Write("appsmart_branch", TextBoxBranch.Text)
            ' Reload so the controls show the saved values and the active state is checked again.
            Lade()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try
            If CheckBoxAktiv.Checked Then

                Dim folderIn = settings.Read("appsmart_in")
                Dim files = ModuleDOS.ListFilesInFolder(folderIn, False, "xml")

                If files IsNot Nothing Then
                    For Each file In files
                        ' A listed file may have been moved or deleted before it is loaded.
                        If System.IO.File.Exists(file) Then
                            Try
                                extractVorgangBradaVik.LoadFile(file, Systems.appsmart.ToString, Me, True)
                            Catch ex As Exception
                                ModuleLog.WriteLog(ex)
                                ModuleMessages.HandleAppError(ex, Nothing, False)
                            End Try
                        End If
                        ' Only the first file per call; the others wait for the next check.
                        Exit For
                    Next
                End If

                LabelLastCheck.Text = "File Prüfung um " + Now
                LabelLastCheck.ForeColor = Color.Green
            Else
                LabelLastCheck.Text = "Keine File Prüfungen"
                LabelLastCheck.ForeColor = Color.Gray
            End If

        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Handles Click, not CheckedChanged, so LoadConfig setting Checked in code writes nothing.
    ''' </summary>
    Private Sub CheckBoxAktiv_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxAktiv.Click
        Try
            settings.WriteBoolean("appsmart_aktiv", CheckBoxAktiv.Checked)
            If CheckBoxAktiv.Checked Then
                FunctionsVars.SetVarValueBool("Online Bestellungen_autostart", True)
                FunctionsVars.SetVarValueBool("Online Bestellungen_enabled", True)
            End If
            Lade()
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, True)
        End Try

    End Sub

    Private Sub TimerOnlineCheck_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerOnlineCheck.Tick
        DownloadAndConvertXMLOrdersAsync()
    End Sub


    Private Sub HandleError(ex As Exception)
        ModuleLog.WriteLog(ex)
        LabelLastCheck.Text = "Fehler " + ex.Message
        LabelLastCheck.ForeColor = Color.Red
        LabelErrors.Text = ex.Message
        LabelErrors.ForeColor = Color.Red
    End Sub

    Public Sub FileNOKCheck() Implements InterfaceSchnittstelle.FileNOKCheck
        Dim nokHandler As New NOKHandler(settings.Read("appsmart_in"))
        nokHandler.FileNOKCheck()
    End Sub


    Private Sub ButtonTestDownload_Click(sender As Object, e As EventArgs) Handles ButtonTestDownload.Click
        Try
            DownloadAndConvertXMLOrdersAsync()
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) Handles ButtonConfirm.Click
        Try
            AppSmartClient.SendOrderStatus("566", "60", "NEU")
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Sub

    Public Sub OrderImportiert(letzteNeueBestellung As IntraSell_Net_Base.dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert
        ' AppSmart has a single instance, so there is nothing to tag on the order.
    End Sub


    Private Async Sub DownloadAndConvertXMLOrdersAsync()
        ' The timer is paused while the download is awaited, so a tick cannot start a second
        ' download; Finally puts back the state it had before, or, while another download has it
        ' paused, the checkbox's state that it follows.
        Dim wasEnabled = TimerOnlineCheck.Enabled OrElse CheckBoxAktiv.Checked
        Try
            If Me.CheckBoxAktiv.Checked Then
                TimerOnlineCheck.Enabled = False
                LabelLastCheck.Text = "Online Prüfung um " + Now
                LabelLastCheck.ForeColor = Color.Green

                ' Nothing comes back when the answer holds no order element.
                Dim ordersFile = Await client.GetOrderAsFileAsync("<order")
                If ordersFile IsNot Nothing Then
                    ' The converter writes one xml per order into the import folder, where
                    ' FileImportCheck picks it up. With True it throws after an error.
                    Dim orders = converter.Convert(Me.settings.Read("appsmart_in"), ordersFile, True)
                    If orders IsNot Nothing AndAlso orders.Count > 0 Then
                        LabelLastCheck.Text = CStr(orders.Count) + " order(s) konvertiert."
                        LabelLastCheck.ForeColor = Color.Blue
                        Me.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            HandleError(ex)
        Finally
            TimerOnlineCheck.Enabled = wasEnabled
        End Try

    End Sub

End Class
