<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucTakeaway_POSAPI
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucTakeaway_POSAPI))
        Me.TextBoxFolderIn = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.TextBoxAPIKEY = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CheckBoxAktiv = New System.Windows.Forms.CheckBox()
        Me.LabelLastCheck = New System.Windows.Forms.Label()
        Me.TimerOnlineCheck = New System.Windows.Forms.Timer(Me.components)
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxAPIURL = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ButtonConfirm = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelErrors = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxRestaurantId = New System.Windows.Forms.TextBox()
        Me.LabelAktivierung = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBoxRemoteId = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ButtonTestDownload = New System.Windows.Forms.Button()
        Me.TableLayoutPanelTests = New System.Windows.Forms.TableLayoutPanel()
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.btnLogout = New System.Windows.Forms.Button()
        Me.UcMqttSubscriber1 = New IntraSell_MQTT.ucMqttSubscriber()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanelTests.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBoxFolderIn
        '
        Me.TextBoxFolderIn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxFolderIn.Location = New System.Drawing.Point(203, 41)
        Me.TextBoxFolderIn.Name = "TextBoxFolderIn"
        Me.TextBoxFolderIn.Size = New System.Drawing.Size(403, 26)
        Me.TextBoxFolderIn.TabIndex = 33
        Me.TextBoxFolderIn.Text = "c:\takeaway\in\"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 41)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(194, 32)
        Me.Label1.TabIndex = 35
        Me.Label1.Text = "Verzeichnis:"
        '
        'ButtonSave
        '
        Me.ButtonSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonSave.Location = New System.Drawing.Point(201, 267)
        Me.ButtonSave.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(407, 36)
        Me.ButtonSave.TabIndex = 34
        Me.ButtonSave.Text = "Speichern"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'TextBoxAPIKEY
        '
        Me.TextBoxAPIKEY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxAPIKEY.Location = New System.Drawing.Point(203, 79)
        Me.TextBoxAPIKEY.Name = "TextBoxAPIKEY"
        Me.TextBoxAPIKEY.Size = New System.Drawing.Size(403, 26)
        Me.TextBoxAPIKEY.TabIndex = 36
        Me.TextBoxAPIKEY.Text = "YOUR_API_KEY"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(3, 79)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(194, 32)
        Me.Label2.TabIndex = 37
        Me.Label2.Text = "Api Key: "
        '
        'CheckBoxAktiv
        '
        Me.CheckBoxAktiv.AutoSize = True
        Me.CheckBoxAktiv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxAktiv.Location = New System.Drawing.Point(203, 3)
        Me.CheckBoxAktiv.Name = "CheckBoxAktiv"
        Me.CheckBoxAktiv.Size = New System.Drawing.Size(403, 32)
        Me.CheckBoxAktiv.TabIndex = 41
        Me.CheckBoxAktiv.Text = "Aktiv"
        Me.CheckBoxAktiv.UseVisualStyleBackColor = True
        '
        'LabelLastCheck
        '
        Me.LabelLastCheck.AutoSize = True
        Me.LabelLastCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLastCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLastCheck.ForeColor = System.Drawing.Color.Gray
        Me.LabelLastCheck.Location = New System.Drawing.Point(3, 3)
        Me.LabelLastCheck.Margin = New System.Windows.Forms.Padding(3)
        Me.LabelLastCheck.Name = "LabelLastCheck"
        Me.LabelLastCheck.Size = New System.Drawing.Size(194, 32)
        Me.LabelLastCheck.TabIndex = 45
        Me.LabelLastCheck.Text = "Keine Prüfung"
        '
        'TimerOnlineCheck
        '
        Me.TimerOnlineCheck.Interval = 30000
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Location = New System.Drawing.Point(3, 117)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(194, 32)
        Me.Label4.TabIndex = 47
        Me.Label4.Text = "API URL:"
        '
        'TextBoxAPIURL
        '
        Me.TextBoxAPIURL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxAPIURL.Enabled = False
        Me.TextBoxAPIURL.Location = New System.Drawing.Point(203, 117)
        Me.TextBoxAPIURL.Name = "TextBoxAPIURL"
        Me.TextBoxAPIURL.Size = New System.Drawing.Size(403, 26)
        Me.TextBoxAPIURL.TabIndex = 46
        Me.TextBoxAPIURL.Text = "https://www.talsavik.example/DeliveryHeroPOSPlugin/takeaway/order/<remoteId>"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = My.Resources.Lieferservice_Posapi
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(612, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.TableLayoutPanel1.SetRowSpan(Me.PictureBox1, 2)
        Me.PictureBox1.Size = New System.Drawing.Size(403, 70)
        Me.PictureBox1.TabIndex = 40
        Me.PictureBox1.TabStop = False
        '
        'ButtonConfirm
        '
        Me.ButtonConfirm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonConfirm.Location = New System.Drawing.Point(1, 42)
        Me.ButtonConfirm.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonConfirm.Name = "ButtonConfirm"
        Me.ButtonConfirm.Size = New System.Drawing.Size(404, 39)
        Me.ButtonConfirm.TabIndex = 49
        Me.ButtonConfirm.Text = "Test Confirm"
        Me.ButtonConfirm.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxAPIURL, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelErrors, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox1, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxAPIKEY, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxFolderIn, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxAktiv, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelLastCheck, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxRestaurantId, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonSave, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelAktivierung, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 2, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxRemoteId, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.UcMqttSubscriber1, 0, 6)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 10
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1018, 400)
        Me.TableLayoutPanel1.TabIndex = 50
        '
        'LabelErrors
        '
        Me.LabelErrors.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.LabelErrors, 3)
        Me.LabelErrors.ForeColor = System.Drawing.Color.Gainsboro
        Me.LabelErrors.Location = New System.Drawing.Point(3, 304)
        Me.LabelErrors.Name = "LabelErrors"
        Me.LabelErrors.Size = New System.Drawing.Size(64, 20)
        Me.LabelErrors.TabIndex = 56
        Me.LabelErrors.Text = "Errors..."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 152)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(194, 38)
        Me.Label5.TabIndex = 50
        Me.Label5.Text = "Restaurant ID:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxRestaurantId
        '
        Me.TextBoxRestaurantId.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxRestaurantId.Location = New System.Drawing.Point(203, 155)
        Me.TextBoxRestaurantId.Name = "TextBoxRestaurantId"
        Me.TextBoxRestaurantId.Size = New System.Drawing.Size(403, 26)
        Me.TextBoxRestaurantId.TabIndex = 52
        '
        'LabelAktivierung
        '
        Me.LabelAktivierung.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.LabelAktivierung, 2)
        Me.LabelAktivierung.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAktivierung.Location = New System.Drawing.Point(3, 342)
        Me.LabelAktivierung.Name = "LabelAktivierung"
        Me.TableLayoutPanel1.SetRowSpan(Me.LabelAktivierung, 2)
        Me.LabelAktivierung.Size = New System.Drawing.Size(506, 48)
        Me.LabelAktivierung.TabIndex = 57
        Me.LabelAktivierung.Text = resources.GetString("LabelAktivierung.Text")
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(612, 342)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(294, 33)
        Me.Label7.TabIndex = 58
        Me.Label7.Text = "Tel: 01-2345-678-900"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 190)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(194, 38)
        Me.Label3.TabIndex = 59
        Me.Label3.Text = "Remote ID:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxRemoteId
        '
        Me.TextBoxRemoteId.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxRemoteId.Location = New System.Drawing.Point(203, 193)
        Me.TextBoxRemoteId.Name = "TextBoxRemoteId"
        Me.TextBoxRemoteId.Size = New System.Drawing.Size(403, 26)
        Me.TextBoxRemoteId.TabIndex = 60
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(612, 190)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(241, 20)
        Me.Label8.TabIndex = 61
        Me.Label8.Text = "Remote ID is nur TALSAVIK Intern"
        '
        'ButtonTestDownload
        '
        Me.ButtonTestDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonTestDownload.Location = New System.Drawing.Point(1, 1)
        Me.ButtonTestDownload.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonTestDownload.Name = "ButtonTestDownload"
        Me.ButtonTestDownload.Size = New System.Drawing.Size(404, 39)
        Me.ButtonTestDownload.TabIndex = 54
        Me.ButtonTestDownload.Text = "Download JSON Orders"
        Me.ButtonTestDownload.UseVisualStyleBackColor = True
        '
        'TableLayoutPanelTests
        '
        Me.TableLayoutPanelTests.ColumnCount = 1
        Me.TableLayoutPanelTests.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelTests.Controls.Add(Me.ButtonTestDownload, 0, 0)
        Me.TableLayoutPanelTests.Controls.Add(Me.ButtonConfirm, 0, 1)
        Me.TableLayoutPanelTests.Controls.Add(Me.btnLogin, 0, 2)
        Me.TableLayoutPanelTests.Controls.Add(Me.btnLogout, 0, 3)
        Me.TableLayoutPanelTests.Location = New System.Drawing.Point(615, 421)
        Me.TableLayoutPanelTests.Name = "TableLayoutPanelTests"
        Me.TableLayoutPanelTests.RowCount = 4
        Me.TableLayoutPanelTests.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelTests.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelTests.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelTests.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanelTests.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelTests.Size = New System.Drawing.Size(406, 166)
        Me.TableLayoutPanelTests.TabIndex = 57
        '
        'btnLogin
        '
        Me.btnLogin.Location = New System.Drawing.Point(3, 85)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(203, 35)
        Me.btnLogin.TabIndex = 55
        Me.btnLogin.Text = "Login"
        Me.btnLogin.UseVisualStyleBackColor = True
        '
        'btnLogout
        '
        Me.btnLogout.Location = New System.Drawing.Point(3, 126)
        Me.btnLogout.Name = "btnLogout"
        Me.btnLogout.Size = New System.Drawing.Size(203, 37)
        Me.btnLogout.TabIndex = 56
        Me.btnLogout.Text = "Logout"
        Me.btnLogout.UseVisualStyleBackColor = True
        '
        'UcMqttSubscriber1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.UcMqttSubscriber1, 2)
        Me.UcMqttSubscriber1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcMqttSubscriber1.Location = New System.Drawing.Point(4, 233)
        Me.UcMqttSubscriber1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcMqttSubscriber1.Name = "UcMqttSubscriber1"
        Me.UcMqttSubscriber1.Size = New System.Drawing.Size(601, 28)
        Me.UcMqttSubscriber1.TabIndex = 62
        '
        'ucTakeaway_POSAPI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.Controls.Add(Me.TableLayoutPanelTests)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucTakeaway_POSAPI"
        Me.Size = New System.Drawing.Size(1024, 600)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanelTests.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TextBoxFolderIn As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents ButtonSave As Button
    Friend WithEvents TextBoxAPIKEY As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CheckBoxAktiv As CheckBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents LabelLastCheck As Label
    Friend WithEvents TimerOnlineCheck As Timer
    Friend WithEvents Label4 As Label
    Friend WithEvents TextBoxAPIURL As TextBox
    Friend WithEvents ButtonConfirm As Button
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label5 As Label
    Friend WithEvents TextBoxRestaurantId As TextBox
    Friend WithEvents ButtonTestDownload As Button
    Friend WithEvents LabelErrors As Label
    Friend WithEvents TableLayoutPanelTests As TableLayoutPanel
    Friend WithEvents LabelAktivierung As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBoxRemoteId As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents UcMqttSubscriber1 As IntraSell_MQTT.ucMqttSubscriber
    Friend WithEvents btnLogin As Button
    Friend WithEvents btnLogout As Button
End Class
