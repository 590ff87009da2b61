Imports System.IO
Imports IntraSell_Net_Base
Imports IntraSell_Net_Web_Data_DLL
Imports IntraSell_DLL
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports IntraSell_MQTT

Public Class ucNinja
    Implements InterfaceSchnittstelle

    Dim settings As ClassSettings = New ClassSettings
    Dim client As NinjaClient = New NinjaClient

    Private extractVorgang As ExtractVorgangBradaVik = New ExtractVorgangBradaVik


    Public Function PopUpIcon() As Bitmap Implements InterfaceSchnittstelle.PopUpIcon
        Return My.Resources.NINJAS_Logo_Black
    End Function

    Public Function IsAktiv() As Boolean Implements InterfaceSchnittstelle.IsAktiv
        Return settings.ReadBoolean("Ninja_aktiv")
    End Function

    Public Sub SetAktiv(aktiv As Boolean) Implements InterfaceSchnittstelle.SetAktiv
        settings.WriteBoolean("Ninja_aktiv", aktiv)
    End Sub

    Public Sub Lade() Implements InterfaceSchnittstelle.Lade
        Try
            ModuleLog.WriteLog("Lade Ninja Service")
            Call LoadConfig()
            Me.MqttListenerAktivieren
        Catch ex As Exception
            ModuleLog.WriteLog(ex)

        End Try

    End Sub

    ''' <summary>
    ''' The gate is the stored Ninja_aktiv flag, which is read from a fresh ClassSettings rather
    ''' than from CheckBoxAktiv. The subscription topic is built from the stored restaurant id, so
    ''' the id "R7" gives "R7/delivery/confirm".
    ''' </summary>
    Private Sub MqttListenerAktivieren()
        settings = new ClassSettings
        Dim isEnabled As Boolean = settings.ReadBoolean("Ninja_aktiv")
        If isEnabled Then
            Dim ninja_restaurant_id As String = settings.Read("Ninja_restaurant_id")
            UcMqttSubscriberZustellungen1.Konfiguriere("IntraSell_API", ninja_restaurant_id, $"{ninja_restaurant_id}/delivery/confirm")
            ' Lade runs again on every save; one handler, one status and pop-up per message.
            RemoveHandler UcMqttSubscriberZustellungen1.NewCommandDetected, AddressOf NewCommandDetected
            AddHandler UcMqttSubscriberZustellungen1.NewCommandDetected, AddressOf NewCommandDetected
        end if

    End Sub

    ''' <summary>
    ''' The payload is expected to be a JSON object with order_id and status. If either key is
    ''' missing, the parse fails, or the id is malformed, an exception is thrown, and the Catch
    ''' below passes it to HandleAppError, so no exception leaves the handler.
    ''' </summary>
    Private Sub NewCommandDetected(topic As String, command As String)
        Try
            ModuleLog.WriteLog($"UcMqttSubscriberZustellungen1_NewOrderDetected {topic}{command}")
            Dim o As JObject = JsonConvert.DeserializeObject(command)
            Dim p_order_id As String = o("order_id").ToString
            Dim p_status As String = o("status").ToString

            ' Only ids that contain a colon change anything. For those, the third colon-separated
            ' segment with "AU" removed is the document number. For example, "a:b:AU123" splits
            ' into three parts, "AU123" becomes "123", and CInt gives 123. An id with fewer than
            ' three segments, or a non-numeric remainder, throws.
            If p_order_id.Contains(":") Then
                ' Zerteilen
                Dim p_order_id_Array As String() = p_order_id.Split(":"c)
                Dim po_order_idoriginal As String = p_order_id_Array(2).Replace("AU", "")

                ' A new IntraSellVorgang is created and initialised with the connection string for
                ' each message, before the status of the AU document is set to the received status
                ' text.
                dim vg = new IntraSell_DLL.IntraSellVorgang
                vg.Init(FunctionsDB.GetConnString())
                vg.SetVorgangStatus("AU", CInt(po_order_idoriginal), p_status)
                ' The pop-up shows the full order id as received, not the extracted number.
                ZeigeBestätigungFuerUser(p_order_id, p_status)
            End If
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex)
        End Try
    End Sub

    Public Sub ZeigeBestätigungFuerUser(order As String, status As String)

        ' Invoke runs the lambda on the thread that owns this control and blocks the caller until
        ' it finishes. This lets the Achtung form be created and shown from the MQTT callback.
        Me.Invoke(Sub()
                      Dim ach = New Achtung
                      ach.BackgroundImage = My.Resources.NINJAS_Logo_Black
                      ach.BackgroundImageLayout = ImageLayout.Center
                      ach.ShowMessage("NINJA.Jetzt", "Ein NINJA Fahrer meldet Order " & order & " als " & status & "! " & vbCrLf & vbCrLf & vbCrLf & vbCrLf, Nothing)
                      ach.Show()
                  End Sub
            )
    End Sub

    ''' <summary>
    ''' A Nothing from settings.Read means the key was never stored. A missing restaurant id or API
    ''' key turns its text box red, fills it with a hint, and unchecks CheckBoxAktiv. That uncheck
    ''' changes only the UI, not the stored flag.
    ''' </summary>
    Public Sub LoadConfig()
        Try
            settings = New ClassSettings

            Dim inFolder As String = settings.Read("Ninja_in")
            CheckBoxAktiv.Checked = settings.ReadBoolean("Ninja_aktiv")
            ' When no folder is stored, the text already in TextBoxFolderIn is kept. That text is
            ' what CreateWorkingFolders receives below.
            If inFolder IsNot Nothing Then
                TextBoxFolderIn.Text = inFolder
            Else
                inFolder = TextBoxFolderIn.Text
            End If


            Dim ninja_restaurant_id As String = settings.Read("Ninja_restaurant_id")
            TextBoxRestaurantId.Text = ninja_restaurant_id
            If ninja_restaurant_id Is Nothing Then
                TextBoxRestaurantId.BackColor = Color.Red
                TextBoxRestaurantId.Text = "Restaurant ID hier ..."
                CheckBoxAktiv.Checked = False
            End If

            Dim ninja_api_key As String = settings.Read("Ninja_api_key")
            TextBoxAPIKEY.Text = ninja_api_key
            If ninja_api_key Is Nothing Then
                TextBoxAPIKEY.BackColor = Color.Red
                TextBoxAPIKEY.Text = "API KEY hier ..."
                CheckBoxAktiv.Checked = False
            End If

            Dim ninja_api_url As String = settings.Read("Ninja_api_url")
            ' An empty stored URL is treated like a missing one, so the text box keeps its current
            ' URL.
            if ninja_api_url is nothing or ninja_api_url = "" then
                ninja_api_url = TextBoxAPIURL.Text
            else
                TextBoxAPIURL.Text = ninja_api_url
            end if


            ' Paar Ordner checken, ob vorhanden, und ggf. anlegen
            If CheckBoxAktiv.Checked Then
                FolderUtil.CreateWorkingFolders(inFolder)
            End If


            ' The timer follows the checkbox state after the checks above, so missing credentials
            ' also stop it.
            TimerOnlineCheck.Enabled = CheckBoxAktiv.Checked
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' All five keys are written before Lade runs. Lade then reloads the form from the stored
    ''' values and reconfigures the MQTT listener with the new restaurant id.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            Dim classSettings As ClassSettings = New ClassSettings

            classSettings.WriteBoolean("Ninja_aktiv", CheckBoxAktiv.Checked)

            classSettings.Write("Ninja_in", TextBoxFolderIn.Text)

            classSettings.Write("Ninja_api_key", TextBoxAPIKEY.Text)

            classSettings.Write("Ninja_restaurant_id", TextBoxRestaurantId.Text)

            classSettings.Write("Ninja_api_url", TextBoxAPIURL.Text)

            Lade()
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only the status label is updated here. The timestamp uses Now() converted with the current
    ''' culture.
    ''' </summary>
    Public Sub FileImportCheck() Implements InterfaceSchnittstelle.FileImportCheck
        Try
            If CheckBoxAktiv.Checked Then
                LabelLastCheck.Text = "Letzte File Prüfung um " & Now()
                LabelLastCheck.ForeColor = Color.Green

                Dim inFolder As String = settings.Read("Ninja_in")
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

    ''' <summary>
    ''' This is wired to Click, so the flag is stored immediately without pressing Save. Checking
    ''' the box also switches on the general online-order autostart and enabled values. Unchecking
    ''' it leaves those two values as they are.
    ''' </summary>
    Private Sub CheckBoxLieferservice_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAktiv.Click
        settings.WriteBoolean("Ninja_aktiv", CheckBoxAktiv.Checked)
        If CheckBoxAktiv.Checked Then
            SetVarValueBool("Online Bestellungen_autostart", True)
            SetVarValueBool("Online Bestellungen_enabled", True)

        End If
    End Sub


    Private Sub TimerOnlineCheck_Tick(sender As Object, e As EventArgs) Handles TimerOnlineCheck.Tick

        Try
            If CheckBoxAktiv.Checked Then

            End If
        Catch ex As Exception
            ModuleLog.WriteLog(ex)
        End Try
    End Sub


    Private Sub ButtonImportfile_Click(sender As Object, e As EventArgs)
        Dim dialog As OpenFileDialog = New OpenFileDialog

        dialog.ShowDialog()
        Dim dFile As String = dialog.FileName

        If Not File.Exists(dFile) Then
            Exit Sub
        End If

        Dim letzteNeueBestellung As WebOrderData.buchvorgangRow = ImportFile(dFile, Systems.Ninja.ToString)

    End Sub

    ''' <summary>
    ''' The target is the AU document with the highest number in buchVorgang, taken to be the newest
    ''' one. The command asks for its status to be set to "WIRD ZUGESTELLT" and goes through
    ''' RequestCommandDirekt. Any failure, including a conversion failure in CInt, is handled by
    ''' HandleAppError.
    ''' </summary>
    Private Sub ButtonConfirm_Click(sender As Object, e As EventArgs) handles ButtonSendeAnNinja.Click
        Try
            Dim newRowNumber As Object = FirstRow("Select max(nummer) from buchVorgang where Typ='AU'")
            Dim newStatus = New IntraSellVorgangStatusCommand With {
                .command = IntraSellCommands.SetVorgangStatus,
                .Typ = "AU",
                .Nummer = CInt(newRowNumber),
                .Status = "WIRD ZUGESTELLT"
}

            RequestCommandDirekt(newStatus)
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex)
        End Try
    End Sub

    Public Sub FileNOKCheck() implements InterfaceSchnittstelle.FileNOKCheck

    End Sub

    Public Sub OrderImportiert(letzteNeueBestellung As dsVorgang.buchvorgangRow) Implements InterfaceSchnittstelle.OrderImportiert

    End Sub
End Class
