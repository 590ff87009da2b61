<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDeliveryHeroPOSPlugin
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucDeliveryHeroPOSPlugin))
        Me.Label4 = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.CheckBoxAktiv = New System.Windows.Forms.CheckBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.TextBoxFolderIn = New System.Windows.Forms.TextBox()
        Me.MjamUsername = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.MjamPassword = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LabelLastCheck = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TextBoxRemoteId = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LabelErrors = New System.Windows.Forms.Label()
        Me.CheckBoxSandbox = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxAPIUrl = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanelTests = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonTestDownload = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TimerOnlineCheck = New System.Windows.Forms.Timer(Me.components)
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanelTests.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(615, 163)
        Me.Label4.Name = "Label4"
        Me.TableLayoutPanel1.SetRowSpan(Me.Label4, 3)
        Me.Label4.Size = New System.Drawing.Size(403, 120)
        Me.Label4.TabIndex = 56
        Me.Label4.Text = resources.GetString("Label4.Text")
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.CheckBoxAktiv)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(206, 6)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(403, 34)
        Me.FlowLayoutPanel1.TabIndex = 55
        '
        'CheckBoxAktiv
        '
        Me.CheckBoxAktiv.AutoSize = True
        Me.CheckBoxAktiv.Location = New System.Drawing.Point(3, 3)
        Me.CheckBoxAktiv.Name = "CheckBoxAktiv"
        Me.CheckBoxAktiv.Size = New System.Drawing.Size(62, 24)
        Me.CheckBoxAktiv.TabIndex = 33
        Me.CheckBoxAktiv.Text = "Aktiv"
        Me.CheckBoxAktiv.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkLabel1.Location = New System.Drawing.Point(615, 83)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(403, 40)
        Me.LinkLabel1.TabIndex = 53
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Restaurant Partner (neu)"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBoxFolderIn
        '
        Me.TextBoxFolderIn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxFolderIn.Location = New System.Drawing.Point(206, 46)
        Me.TextBoxFolderIn.Name = "TextBoxFolderIn"
        Me.TextBoxFolderIn.Size = New System.Drawing.Size(403, 26)
        Me.TextBoxFolderIn.TabIndex = 26
        Me.TextBoxFolderIn.Text = "c:\deliveryheroposplugin\in\"
        '
        'MjamUsername
        '
        Me.MjamUsername.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MjamUsername.Location = New System.Drawing.Point(206, 86)
        Me.MjamUsername.Name = "MjamUsername"
        Me.MjamUsername.Size = New System.Drawing.Size(403, 26)
        Me.MjamUsername.TabIndex = 46
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(6, 126)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(194, 34)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Passwort:"
        '
        'MjamPassword
        '
        Me.MjamPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MjamPassword.Location = New System.Drawing.Point(206, 126)
        Me.MjamPassword.Name = "MjamPassword"
        Me.MjamPassword.Size = New System.Drawing.Size(403, 26)
        Me.MjamPassword.TabIndex = 48
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(6, 86)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(194, 34)
        Me.Label2.TabIndex = 47
        Me.Label2.Text = "Benutzername:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(6, 46)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(194, 34)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "Verzeichnis:"
        '
        'ButtonSave
        '
        Me.ButtonSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonSave.Location = New System.Drawing.Point(206, 246)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(403, 34)
        Me.ButtonSave.TabIndex = 30
        Me.ButtonSave.Text = "Speichern"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(616, 8)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.TableLayoutPanel1.SetRowSpan(Me.PictureBox1, 2)
        Me.PictureBox1.Size = New System.Drawing.Size(401, 70)
        Me.PictureBox1.TabIndex = 31
        Me.PictureBox1.TabStop = False
        '
        'LabelLastCheck
        '
        Me.LabelLastCheck.AutoEllipsis = True
        Me.LabelLastCheck.AutoSize = True
        Me.LabelLastCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLastCheck.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelLastCheck.Location = New System.Drawing.Point(6, 6)
        Me.LabelLastCheck.Margin = New System.Windows.Forms.Padding(3)
        Me.LabelLastCheck.Name = "LabelLastCheck"
        Me.LabelLastCheck.Size = New System.Drawing.Size(194, 34)
        Me.LabelLastCheck.TabIndex = 44
        Me.LabelLastCheck.Text = "Letzte File Prüfung um ..."
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxRemoteId, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelErrors, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelLastCheck, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox1, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonSave, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.MjamPassword, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.MjamUsername, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxFolderIn, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LinkLabel1, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxSandbox, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxAPIUrl, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanelTests, 2, 7)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(3)
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1024, 600)
        Me.TableLayoutPanel1.TabIndex = 53
        '
        'TextBoxRemoteId
        '
        Me.TextBoxRemoteId.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxRemoteId.Location = New System.Drawing.Point(206, 206)
        Me.TextBoxRemoteId.Name = "TextBoxRemoteId"
        Me.TextBoxRemoteId.Size = New System.Drawing.Size(403, 26)
        Me.TextBoxRemoteId.TabIndex = 62
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label6.Location = New System.Drawing.Point(6, 203)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(194, 20)
        Me.Label6.TabIndex = 61
        Me.Label6.Text = "RemoteId:"
        '
        'LabelErrors
        '
        Me.LabelErrors.AutoSize = True
        Me.LabelErrors.ForeColor = System.Drawing.Color.Gainsboro
        Me.LabelErrors.Location = New System.Drawing.Point(6, 283)
        Me.LabelErrors.Name = "LabelErrors"
        Me.LabelErrors.Size = New System.Drawing.Size(64, 20)
        Me.LabelErrors.TabIndex = 58
        Me.LabelErrors.Text = "Errors..."
        '
        'CheckBoxSandbox
        '
        Me.CheckBoxSandbox.AutoSize = True
        Me.CheckBoxSandbox.Location = New System.Drawing.Point(6, 246)
        Me.CheckBoxSandbox.Name = "CheckBoxSandbox"
        Me.CheckBoxSandbox.Size = New System.Drawing.Size(91, 24)
        Me.CheckBoxSandbox.TabIndex = 57
        Me.CheckBoxSandbox.Text = "Sandbox"
        Me.CheckBoxSandbox.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label5.Location = New System.Drawing.Point(6, 163)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(194, 20)
        Me.Label5.TabIndex = 59
        Me.Label5.Text = "API Url:"
        '
        'TextBoxAPIUrl
        '
        Me.TextBoxAPIUrl.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBoxAPIUrl.Location = New System.Drawing.Point(206, 166)
        Me.TextBoxAPIUrl.Name = "TextBoxAPIUrl"
        Me.TextBoxAPIUrl.Size = New System.Drawing.Size(403, 26)
        Me.TextBoxAPIUrl.TabIndex = 60
        Me.TextBoxAPIUrl.Text = "https://www.vendor.example/DeliveryHeroPOSPlugin/"
        '
        'TableLayoutPanelTests
        '
        Me.TableLayoutPanelTests.ColumnCount = 1
        Me.TableLayoutPanelTests.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelTests.Controls.Add(Me.ButtonTestDownload, 0, 1)
        Me.TableLayoutPanelTests.Controls.Add(Me.Label7, 0, 3)
        Me.TableLayoutPanelTests.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelTests.Location = New System.Drawing.Point(615, 286)
        Me.TableLayoutPanelTests.Name = "TableLayoutPanelTests"
        Me.TableLayoutPanelTests.RowCount = 4
        Me.TableLayoutPanelTests.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelTests.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelTests.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelTests.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelTests.Size = New System.Drawing.Size(403, 308)
        Me.TableLayoutPanelTests.TabIndex = 63
        '
        'ButtonTestDownload
        '
        Me.ButtonTestDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonTestDownload.Location = New System.Drawing.Point(1, 1)
        Me.ButtonTestDownload.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonTestDownload.Name = "ButtonTestDownload"
        Me.ButtonTestDownload.Size = New System.Drawing.Size(401, 28)
        Me.ButtonTestDownload.TabIndex = 54
        Me.ButtonTestDownload.Text = "Download JSON Orders"
        Me.ButtonTestDownload.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label7.Location = New System.Drawing.Point(3, 30)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(397, 278)
        Me.Label7.TabIndex = 55
        Me.Label7.Text = resources.GetString("Label7.Text")
        '
        'TimerOnlineCheck
        '
        Me.TimerOnlineCheck.Interval = 51000
        '
        'ucDeliveryHeroPOSPlugin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucDeliveryHeroPOSPlugin"
        Me.Size = New System.Drawing.Size(1024, 600)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanelTests.ResumeLayout(False)
        Me.TableLayoutPanelTests.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label4 As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents LabelLastCheck As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents ButtonSave As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents MjamPassword As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents MjamUsername As TextBox
    Friend WithEvents TextBoxFolderIn As TextBox
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents CheckBoxAktiv As CheckBox
    Friend WithEvents CheckBoxSandbox As CheckBox
    Friend WithEvents TimerOnlineCheck As Timer
    Friend WithEvents LabelErrors As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents TextBoxAPIUrl As TextBox
    Friend WithEvents TextBoxRemoteId As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TableLayoutPanelTests As TableLayoutPanel
    Friend WithEvents ButtonTestDownload As Button
    Friend WithEvents Label7 As Label
End Class
