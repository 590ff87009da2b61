<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormStart
    Inherits IntraSell_Net_Base.AbstractForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormStart))
        Me.TabControlPlugins = New System.Windows.Forms.TabControl()
        Me.TabPageLieferservicePOSAPI = New System.Windows.Forms.TabPage()
        Me.UcLieferservice_POSAPI1 = New ZalmeDor.ucLieferservice_POSAPI()
        Me.TabPageLieferservicePOSAPI2 = New System.Windows.Forms.TabPage()
        Me.UcLieferservice_POSAPI2 = New ZalmeDor.ucLieferservice_POSAPI()
        Me.TabPageLieferservicePOSAPI3 = New System.Windows.Forms.TabPage()
        Me.UcLieferservice_POSAPI3 = New ZalmeDor.ucLieferservice_POSAPI()
        Me.TabPageDeliveryHeroPOSPlugin = New System.Windows.Forms.TabPage()
        Me.UcDeliveryHeroPOSPlugin1 = New ZalmeDor.ucDeliveryHeroPOSPlugin()
        Me.TabPageAppSmart = New System.Windows.Forms.TabPage()
        Me.UcAppSmart1 = New ZalmeDor.ucAppSmart()
        Me.TabPageHungryLama = New System.Windows.Forms.TabPage()
        Me.UcHungryLama1 = New ZalmeDor.ucHungryLama()
        Me.TabPageVIP = New System.Windows.Forms.TabPage()
        Me.UcVIP1 = New ZalmeDor.ucVIP()
        Me.TabPageECaupo = New System.Windows.Forms.TabPage()
        Me.UcECaupo1 = New ZalmeDor.ucECaupo()
        Me.TabPageAPro = New System.Windows.Forms.TabPage()
        Me.UcAPro1 = New ZalmeDor.ucAPro()
        Me.TabPageSettings = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TextBoxIntraSell = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UcSchnittstellenÜbersicht1 = New ZalmeDor.UcSchnittstellenÜbersicht()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonBeenden = New System.Windows.Forms.Button()
        Me.TimerRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.LabelLastUIUpdate = New System.Windows.Forms.Label()
        Me.TimerFileImport = New System.Windows.Forms.Timer(Me.components)
        Me.TabPageTalleLor = New System.Windows.Forms.TabPage()
        Me.UcTalleLor1 = New ZalmeDor.ucTalleLor()
        Me.TabControlPlugins.SuspendLayout()
        Me.TabPageLieferservicePOSAPI.SuspendLayout()
        Me.TabPageLieferservicePOSAPI2.SuspendLayout()
        Me.TabPageLieferservicePOSAPI3.SuspendLayout()
        Me.TabPageDeliveryHeroPOSPlugin.SuspendLayout()
        Me.TabPageAppSmart.SuspendLayout()
        Me.TabPageHungryLama.SuspendLayout()
        Me.TabPageVIP.SuspendLayout()
        Me.TabPageECaupo.SuspendLayout()
        Me.TabPageAPro.SuspendLayout()
        Me.TabPageSettings.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabPageTalleLor.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonSchliessen
        '
        Me.ButtonSchliessen.Location = New System.Drawing.Point(935, 659)
        '
        '
        'TabControlPlugins
        '
        Me.TabControlPlugins.Controls.Add(Me.TabPageLieferservicePOSAPI)
        Me.TabControlPlugins.Controls.Add(Me.TabPageLieferservicePOSAPI2)
        Me.TabControlPlugins.Controls.Add(Me.TabPageLieferservicePOSAPI3)
        Me.TabControlPlugins.Controls.Add(Me.TabPageDeliveryHeroPOSPlugin)
        Me.TabControlPlugins.Controls.Add(Me.TabPageAppSmart)
        Me.TabControlPlugins.Controls.Add(Me.TabPageHungryLama)
        Me.TabControlPlugins.Controls.Add(Me.TabPageVIP)
        Me.TabControlPlugins.Controls.Add(Me.TabPageECaupo)
        Me.TabControlPlugins.Controls.Add(Me.TabPageAPro)
        Me.TabControlPlugins.Controls.Add(Me.TabPageTalleLor)
        Me.TabControlPlugins.Controls.Add(Me.TabPageSettings)
        Me.TabControlPlugins.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPlugins.ImageList = Me.ImageList1
        Me.TabControlPlugins.ItemSize = New System.Drawing.Size(200, 60)
        Me.TabControlPlugins.Location = New System.Drawing.Point(0, 39)
        Me.TabControlPlugins.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TabControlPlugins.Name = "TabControlPlugins"
        Me.TabControlPlugins.SelectedIndex = 0
        Me.TabControlPlugins.Size = New System.Drawing.Size(1264, 722)
        Me.TabControlPlugins.TabIndex = 3
        '
        'TabPageLieferservicePOSAPI
        '
        Me.TabPageLieferservicePOSAPI.Controls.Add(Me.UcLieferservice_POSAPI1)
        Me.TabPageLieferservicePOSAPI.ImageIndex = 0
        Me.TabPageLieferservicePOSAPI.Location = New System.Drawing.Point(4, 64)
        Me.TabPageLieferservicePOSAPI.Name = "TabPageLieferservicePOSAPI"
        Me.TabPageLieferservicePOSAPI.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageLieferservicePOSAPI.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageLieferservicePOSAPI.TabIndex = 8
        Me.TabPageLieferservicePOSAPI.ToolTipText = "Lieferservice POSAPI"
        Me.TabPageLieferservicePOSAPI.UseVisualStyleBackColor = True
        '
        'UcLieferservice_POSAPI1
        '
        Me.UcLieferservice_POSAPI1.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.UcLieferservice_POSAPI1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcLieferservice_POSAPI1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcLieferservice_POSAPI1.InstanzNr = ""
        Me.UcLieferservice_POSAPI1.Location = New System.Drawing.Point(3, 3)
        Me.UcLieferservice_POSAPI1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcLieferservice_POSAPI1.Name = "UcLieferservice_POSAPI1"
        Me.UcLieferservice_POSAPI1.Size = New System.Drawing.Size(1250, 648)
        Me.UcLieferservice_POSAPI1.TabIndex = 0
        '
        'TabPageLieferservicePOSAPI2
        '
        Me.TabPageLieferservicePOSAPI2.Controls.Add(Me.UcLieferservice_POSAPI2)
        Me.TabPageLieferservicePOSAPI2.Location = New System.Drawing.Point(4, 64)
        Me.TabPageLieferservicePOSAPI2.Name = "TabPageLieferservicePOSAPI2"
        Me.TabPageLieferservicePOSAPI2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageLieferservicePOSAPI2.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageLieferservicePOSAPI2.TabIndex = 12
        Me.TabPageLieferservicePOSAPI2.Text = "LS#2"
        Me.TabPageLieferservicePOSAPI2.UseVisualStyleBackColor = True
        '
        'UcLieferservice_POSAPI2
        '
        Me.UcLieferservice_POSAPI2.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.UcLieferservice_POSAPI2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcLieferservice_POSAPI2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcLieferservice_POSAPI2.InstanzNr = "2"
        Me.UcLieferservice_POSAPI2.Location = New System.Drawing.Point(3, 3)
        Me.UcLieferservice_POSAPI2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcLieferservice_POSAPI2.Name = "UcLieferservice_POSAPI2"
        Me.UcLieferservice_POSAPI2.Size = New System.Drawing.Size(1250, 648)
        Me.UcLieferservice_POSAPI2.TabIndex = 0
        '
        'TabPageLieferservicePOSAPI3
        '
        Me.TabPageLieferservicePOSAPI3.Controls.Add(Me.UcLieferservice_POSAPI3)
        Me.TabPageLieferservicePOSAPI3.Location = New System.Drawing.Point(4, 64)
        Me.TabPageLieferservicePOSAPI3.Name = "TabPageLieferservicePOSAPI3"
        Me.TabPageLieferservicePOSAPI3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageLieferservicePOSAPI3.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageLieferservicePOSAPI3.TabIndex = 13
        Me.TabPageLieferservicePOSAPI3.Text = "LS#3"
        Me.TabPageLieferservicePOSAPI3.UseVisualStyleBackColor = True
        '
        'UcLieferservice_POSAPI3
        '
        Me.UcLieferservice_POSAPI3.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.UcLieferservice_POSAPI3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcLieferservice_POSAPI3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcLieferservice_POSAPI3.InstanzNr = "3"
        Me.UcLieferservice_POSAPI3.Location = New System.Drawing.Point(3, 3)
        Me.UcLieferservice_POSAPI3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcLieferservice_POSAPI3.Name = "UcLieferservice_POSAPI3"
        Me.UcLieferservice_POSAPI3.Size = New System.Drawing.Size(1250, 648)
        Me.UcLieferservice_POSAPI3.TabIndex = 0
        '
        'TabPageDeliveryHeroPOSPlugin
        '
        Me.TabPageDeliveryHeroPOSPlugin.Controls.Add(Me.UcDeliveryHeroPOSPlugin1)
        Me.TabPageDeliveryHeroPOSPlugin.ImageIndex = 11
        Me.TabPageDeliveryHeroPOSPlugin.Location = New System.Drawing.Point(4, 64)
        Me.TabPageDeliveryHeroPOSPlugin.Name = "TabPageDeliveryHeroPOSPlugin"
        Me.TabPageDeliveryHeroPOSPlugin.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDeliveryHeroPOSPlugin.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageDeliveryHeroPOSPlugin.TabIndex = 11
        Me.TabPageDeliveryHeroPOSPlugin.UseVisualStyleBackColor = True
        '
        'UcDeliveryHeroPOSPlugin1
        '
        Me.UcDeliveryHeroPOSPlugin1.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.UcDeliveryHeroPOSPlugin1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcDeliveryHeroPOSPlugin1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcDeliveryHeroPOSPlugin1.InstanzNr = Nothing
        Me.UcDeliveryHeroPOSPlugin1.Location = New System.Drawing.Point(3, 3)
        Me.UcDeliveryHeroPOSPlugin1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcDeliveryHeroPOSPlugin1.Name = "UcDeliveryHeroPOSPlugin1"
        Me.UcDeliveryHeroPOSPlugin1.Size = New System.Drawing.Size(1250, 648)
        Me.UcDeliveryHeroPOSPlugin1.TabIndex = 0
        '
        'TabPageAppSmart
        '
        Me.TabPageAppSmart.Controls.Add(Me.UcAppSmart1)
        Me.TabPageAppSmart.ImageIndex = 7
        Me.TabPageAppSmart.Location = New System.Drawing.Point(4, 64)
        Me.TabPageAppSmart.Name = "TabPageAppSmart"
        Me.TabPageAppSmart.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAppSmart.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageAppSmart.TabIndex = 9
        Me.TabPageAppSmart.UseVisualStyleBackColor = True
        '
        'UcAppSmart1
        '
        Me.UcAppSmart1.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.UcAppSmart1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcAppSmart1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcAppSmart1.Location = New System.Drawing.Point(3, 3)
        Me.UcAppSmart1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcAppSmart1.Name = "UcAppSmart1"
        Me.UcAppSmart1.Size = New System.Drawing.Size(1250, 648)
        Me.UcAppSmart1.TabIndex = 0
        '
        'TabPageHungryLama
        '
        Me.TabPageHungryLama.Controls.Add(Me.UcHungryLama1)
        Me.TabPageHungryLama.ImageKey = "hungry lama 1.png"
        Me.TabPageHungryLama.Location = New System.Drawing.Point(4, 64)
        Me.TabPageHungryLama.Name = "TabPageHungryLama"
        Me.TabPageHungryLama.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageHungryLama.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageHungryLama.TabIndex = 10
        Me.TabPageHungryLama.UseVisualStyleBackColor = True
        '
        'UcHungryLama1
        '
        Me.UcHungryLama1.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.UcHungryLama1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcHungryLama1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcHungryLama1.Location = New System.Drawing.Point(3, 3)
        Me.UcHungryLama1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcHungryLama1.Name = "UcHungryLama1"
        Me.UcHungryLama1.Size = New System.Drawing.Size(1250, 648)
        Me.UcHungryLama1.TabIndex = 0
        '
        'TabPageVIP
        '
        Me.TabPageVIP.Controls.Add(Me.UcVIP1)
        Me.TabPageVIP.ImageIndex = 12
        Me.TabPageVIP.Location = New System.Drawing.Point(4, 64)
        Me.TabPageVIP.Name = "TabPageVIP"
        Me.TabPageVIP.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageVIP.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageVIP.TabIndex = 6
        Me.TabPageVIP.UseVisualStyleBackColor = True
        '
        'UcVIP1
        '
        Me.UcVIP1.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.UcVIP1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcVIP1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcVIP1.Location = New System.Drawing.Point(3, 3)
        Me.UcVIP1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcVIP1.Name = "UcVIP1"
        Me.UcVIP1.Size = New System.Drawing.Size(1250, 648)
        Me.UcVIP1.TabIndex = 0
        '
        'TabPageECaupo
        '
        Me.TabPageECaupo.Controls.Add(Me.UcECaupo1)
        Me.TabPageECaupo.ImageIndex = 9
        Me.TabPageECaupo.Location = New System.Drawing.Point(4, 64)
        Me.TabPageECaupo.Name = "TabPageECaupo"
        Me.TabPageECaupo.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageECaupo.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageECaupo.TabIndex = 14
        Me.TabPageECaupo.UseVisualStyleBackColor = True
        '
        'UcECaupo1
        '
        Me.UcECaupo1.BackColor = System.Drawing.Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(232, Byte), Integer))
        Me.UcECaupo1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcECaupo1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcECaupo1.Location = New System.Drawing.Point(3, 3)
        Me.UcECaupo1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcECaupo1.Name = "UcECaupo1"
        Me.UcECaupo1.Size = New System.Drawing.Size(1250, 648)
        Me.UcECaupo1.TabIndex = 0
        '
        'TabPageAPro
        '
        Me.TabPageAPro.Controls.Add(Me.UcAPro1)
        Me.TabPageAPro.ImageIndex = 10
        Me.TabPageAPro.Location = New System.Drawing.Point(4, 64)
        Me.TabPageAPro.Name = "TabPageAPro"
        Me.TabPageAPro.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAPro.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageAPro.TabIndex = 15
        Me.TabPageAPro.UseVisualStyleBackColor = True
        '
        'UcAPro1
        '
        Me.UcAPro1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcAPro1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcAPro1.Location = New System.Drawing.Point(3, 3)
        Me.UcAPro1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcAPro1.Name = "UcAPro1"
        Me.UcAPro1.Size = New System.Drawing.Size(1250, 648)
        Me.UcAPro1.TabIndex = 0
        '
        'TabPageSettings
        '
        Me.TabPageSettings.Controls.Add(Me.TableLayoutPanel1)
        Me.TabPageSettings.Location = New System.Drawing.Point(4, 64)
        Me.TabPageSettings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TabPageSettings.Name = "TabPageSettings"
        Me.TabPageSettings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TabPageSettings.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageSettings.TabIndex = 2
        Me.TabPageSettings.Text = "Settings"
        Me.TabPageSettings.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Button1, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TextBoxIntraSell, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.UcSchnittstellenÜbersicht1, 1, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1245, 547)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button1.Location = New System.Drawing.Point(725, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(517, 85)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Order PopUp konfigurieren"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TextBoxIntraSell
        '
        Me.TextBoxIntraSell.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxIntraSell.Location = New System.Drawing.Point(204, 5)
        Me.TextBoxIntraSell.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TextBoxIntraSell.Name = "TextBoxIntraSell"
        Me.TextBoxIntraSell.Size = New System.Drawing.Size(514, 26)
        Me.TextBoxIntraSell.TabIndex = 3
        Me.TextBoxIntraSell.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(4, 0)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(192, 91)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "IntraSell Server: "
        Me.Label2.Visible = False
        '
        'UcSchnittstellenÜbersicht1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.UcSchnittstellenÜbersicht1, 2)
        Me.UcSchnittstellenÜbersicht1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcSchnittstellenÜbersicht1.Location = New System.Drawing.Point(204, 96)
        Me.UcSchnittstellenÜbersicht1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcSchnittstellenÜbersicht1.Name = "UcSchnittstellenÜbersicht1"
        Me.TableLayoutPanel1.SetRowSpan(Me.UcSchnittstellenÜbersicht1, 5)
        Me.UcSchnittstellenÜbersicht1.Size = New System.Drawing.Size(1037, 446)
        Me.UcSchnittstellenÜbersicht1.TabIndex = 6
        '
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Lieferservice.png")
        Me.ImageList1.Images.SetKeyName(1, "mjam_logo.png")
        Me.ImageList1.Images.SetKeyName(2, "logo.png")
        Me.ImageList1.Images.SetKeyName(3, "essenservice-logo-min.png")
        Me.ImageList1.Images.SetKeyName(4, "VIP.png")
        Me.ImageList1.Images.SetKeyName(5, "Talnorio.png")
        Me.ImageList1.Images.SetKeyName(6, "logo.png")
        Me.ImageList1.Images.SetKeyName(7, "app-smart.png")
        Me.ImageList1.Images.SetKeyName(8, "hungry lama 1.png")
        Me.ImageList1.Images.SetKeyName(9, "ecaupo.png")
        Me.ImageList1.Images.SetKeyName(10, "apro.png")
        Me.ImageList1.Images.SetKeyName(11, "foodora.png")
        Me.ImageList1.Images.SetKeyName(12, "weborder_pro_logo2.gif")
        Me.ImageList1.Images.SetKeyName(13, "tallelor.png")
        '
        'ButtonBeenden
        '
        Me.ButtonBeenden.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBeenden.ForeColor = System.Drawing.Color.Red
        Me.ButtonBeenden.Location = New System.Drawing.Point(970, 692)
        Me.ButtonBeenden.Name = "ButtonBeenden"
        Me.ButtonBeenden.Size = New System.Drawing.Size(215, 63)
        Me.ButtonBeenden.TabIndex = 1
        Me.ButtonBeenden.Text = "Alle Schnittstellen beenden"
        Me.ButtonBeenden.UseVisualStyleBackColor = True
        '
        'TimerRefresh
        '
        Me.TimerRefresh.Enabled = True
        Me.TimerRefresh.Interval = 5000
        '
        'LabelLastUIUpdate
        '
        Me.LabelLastUIUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelLastUIUpdate.Location = New System.Drawing.Point(975, 5)
        Me.LabelLastUIUpdate.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.LabelLastUIUpdate.Name = "LabelLastUIUpdate"
        Me.LabelLastUIUpdate.Size = New System.Drawing.Size(285, 20)
        Me.LabelLastUIUpdate.TabIndex = 30
        Me.LabelLastUIUpdate.Text = "UI Update um ..."
        Me.LabelLastUIUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TimerFileImport
        '
        Me.TimerFileImport.Enabled = True
        Me.TimerFileImport.Interval = 30000
        '
        'TabPageTalleLor
        '
        Me.TabPageTalleLor.Controls.Add(Me.UcTalleLor1)
        Me.TabPageTalleLor.ImageIndex = 13
        Me.TabPageTalleLor.Location = New System.Drawing.Point(4, 64)
        Me.TabPageTalleLor.Name = "TabPageTalleLor"
        Me.TabPageTalleLor.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageTalleLor.Size = New System.Drawing.Size(1256, 654)
        Me.TabPageTalleLor.TabIndex = 16
        Me.TabPageTalleLor.UseVisualStyleBackColor = True
        '
        'UcTalleLor1
        '
        Me.UcTalleLor1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcTalleLor1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcTalleLor1.Location = New System.Drawing.Point(3, 3)
        Me.UcTalleLor1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.UcTalleLor1.Name = "UcTalleLor1"
        Me.UcTalleLor1.Size = New System.Drawing.Size(1250, 648)
        Me.UcTalleLor1.TabIndex = 0
        '
        'FormStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1264, 761)
        Me.Controls.Add(Me.ButtonBeenden)
        Me.Controls.Add(Me.LabelLastUIUpdate)
        Me.Controls.Add(Me.TabControlPlugins)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(43, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "FormStart"
        Me.Text = "IntraSell.net Schnittstellen für BradaVik, Mjam, APro, Vers. 13.02.2025"
        Me.Controls.SetChildIndex(Me.ButtonSchliessen, 0)
        Me.Controls.SetChildIndex(Me.TabControlPlugins, 0)
        Me.Controls.SetChildIndex(Me.LabelLastUIUpdate, 0)
        Me.Controls.SetChildIndex(Me.ButtonBeenden, 0)
        Me.TabControlPlugins.ResumeLayout(False)
        Me.TabPageLieferservicePOSAPI.ResumeLayout(False)
        Me.TabPageLieferservicePOSAPI2.ResumeLayout(False)
        Me.TabPageLieferservicePOSAPI3.ResumeLayout(False)
        Me.TabPageDeliveryHeroPOSPlugin.ResumeLayout(False)
        Me.TabPageAppSmart.ResumeLayout(False)
        Me.TabPageHungryLama.ResumeLayout(False)
        Me.TabPageVIP.ResumeLayout(False)
        Me.TabPageECaupo.ResumeLayout(False)
        Me.TabPageAPro.ResumeLayout(False)
        Me.TabPageSettings.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TabPageTalleLor.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
