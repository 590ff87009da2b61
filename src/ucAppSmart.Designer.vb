<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucAppSmart
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelLastCheck = New System.Windows.Forms.Label()
        Me.CheckBoxAktiv = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxFolderIn = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxAPIURL = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxToken = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBoxUsername = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBoxPassword = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxBranch = New System.Windows.Forms.TextBox()
        Me.ButtonTestDownload = New System.Windows.Forms.Button()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonConfirm = New System.Windows.Forms.Button()
        Me.LabelErrors = New System.Windows.Forms.Label()
        Me.TimerOnlineCheck = New System.Windows.Forms.Timer(Me.components)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.LabelLastCheck, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxAktiv, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox1, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxFolderIn, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxAPIURL, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxToken, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxUsername, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxPassword, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxBranch, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonTestDownload, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonSave, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.ButtonConfirm, 2, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelErrors, 0, 8)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 9
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1018, 360)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'LabelLastCheck
        '
        Me.LabelLastCheck.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelLastCheck.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLastCheck.ForeColor = System.Drawing.Color.Gray
        Me.LabelLastCheck.Name = "LabelLastCheck"
        Me.LabelLastCheck.Text = "Keine Prüfung"
        '
        'CheckBoxAktiv
        '
        Me.CheckBoxAktiv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckBoxAktiv.Name = "CheckBoxAktiv"
        Me.CheckBoxAktiv.TabIndex = 1
        Me.CheckBoxAktiv.Text = "Aktiv"
        Me.CheckBoxAktiv.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = Global.ZalmeDor.My.Resources.Resources.appsmart
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Name = "PictureBox1"
        Me.TableLayoutPanel1.SetRowSpan(Me.PictureBox1, 2)
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Verzeichnis:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxFolderIn
        '
        Me.TextBoxFolderIn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxFolderIn.Enabled = False
        Me.TextBoxFolderIn.Name = "TextBoxFolderIn"
        Me.TextBoxFolderIn.TabIndex = 2
        Me.TextBoxFolderIn.Text = "c:\appsmart\in\"
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "API URL:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxAPIURL
        '
        Me.TextBoxAPIURL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxAPIURL.Name = "TextBoxAPIURL"
        Me.TextBoxAPIURL.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Token:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxToken
        '
        Me.TextBoxToken.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxToken.Name = "TextBoxToken"
        Me.TextBoxToken.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Benutzer:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxUsername
        '
        Me.TextBoxUsername.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxUsername.Name = "TextBoxUsername"
        Me.TextBoxUsername.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Passwort:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Branch ID (optional):"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxBranch
        '
        Me.TextBoxBranch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxBranch.Name = "TextBoxBranch"
        Me.TextBoxBranch.TabIndex = 7
        '
        'ButtonTestDownload
        '
        Me.ButtonTestDownload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonTestDownload.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonTestDownload.Name = "ButtonTestDownload"
        Me.ButtonTestDownload.TabIndex = 9
        Me.ButtonTestDownload.Text = "Download XML Orders"
        Me.ButtonTestDownload.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        Me.ButtonSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonSave.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.TabIndex = 8
        Me.ButtonSave.Text = "Speichern"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonConfirm
        '
        Me.ButtonConfirm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonConfirm.Margin = New System.Windows.Forms.Padding(1)
        Me.ButtonConfirm.Name = "ButtonConfirm"
        Me.ButtonConfirm.TabIndex = 10
        Me.ButtonConfirm.Text = "Test Confirm"
        Me.ButtonConfirm.UseVisualStyleBackColor = True
        '
        'LabelErrors
        '
        Me.LabelErrors.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.LabelErrors, 3)
        Me.LabelErrors.ForeColor = System.Drawing.Color.Gainsboro
        Me.LabelErrors.Name = "LabelErrors"
        Me.LabelErrors.Text = "Errors..."
        '
        'TimerOnlineCheck
        '
        Me.TimerOnlineCheck.Interval = 30000
        '
        'ucAppSmart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "ucAppSmart"
        Me.Size = New System.Drawing.Size(1024, 600)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents LabelLastCheck As Label
    Friend WithEvents CheckBoxAktiv As CheckBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBoxFolderIn As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TextBoxAPIURL As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TextBoxToken As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBoxUsername As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TextBoxPassword As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TextBoxBranch As TextBox
    Friend WithEvents ButtonTestDownload As Button
    Friend WithEvents ButtonSave As Button
    Friend WithEvents ButtonConfirm As Button
    Friend WithEvents LabelErrors As Label
    Friend WithEvents TimerOnlineCheck As Timer
End Class
