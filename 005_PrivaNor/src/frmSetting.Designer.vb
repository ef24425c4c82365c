Partial Class frmSetting
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.lblNote1 = New System.Windows.Forms.Label()
        Me.btnKanriKijunFile = New System.Windows.Forms.Button()
        Me.txtKanriKijunFile = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnXLSXTemplate = New System.Windows.Forms.Button()
        Me.txtTemplateFolder = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btn_OpenCloudFile = New System.Windows.Forms.Button()
        Me.txtCloudFile = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btn_OpenLandXMLFile = New System.Windows.Forms.Button()
        Me.txtLandXMLFileName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.rdo_KasenEmbankmentHigh = New System.Windows.Forms.RadioButton()
        Me.txtTemplateFile = New System.Windows.Forms.TextBox()
        Me.rdo_KasenEmbankmentLow = New System.Windows.Forms.RadioButton()
        Me.rdo_DoroEmbankment = New System.Windows.Forms.RadioButton()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rdo_KasenDrilling = New System.Windows.Forms.RadioButton()
        Me.rdo_DoroDrilling = New System.Windows.Forms.RadioButton()
        Me.btnLegendTableIni = New System.Windows.Forms.Button()
        Me.txtLegendTableIni = New System.Windows.Forms.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.btnExportDataFolder = New System.Windows.Forms.Button()
        Me.txtExportFolder = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btnImportDataFolder = New System.Windows.Forms.Button()
        Me.txtImportFolder = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnSetLegendTableIni = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.GrpGridInterval = New System.Windows.Forms.GroupBox()
        Me.RbtnGrid100cm = New System.Windows.Forms.RadioButton()
        Me.RbtnGrid50cm = New System.Windows.Forms.RadioButton()
        Me.RbtnGrid10cm = New System.Windows.Forms.RadioButton()
        Me.btn_ConfirmationSurface = New System.Windows.Forms.Button()
        Me.txtPointXloudSurface = New System.Windows.Forms.TextBox()
        Me.txtDesignSurface = New System.Windows.Forms.TextBox()
        Me.btn_2DTrans = New System.Windows.Forms.Button()
        Me.btn_Make3D = New System.Windows.Forms.Button()
        Me.btn_GridSurface = New System.Windows.Forms.Button()
        Me.btn_Export = New System.Windows.Forms.Button()
        Me.btn_CreateChikei = New System.Windows.Forms.Button()
        Me.bnt_CreateTinSurface = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btn_ConfirmationDesignArea = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btn_DesignArea = New System.Windows.Forms.Button()
        Me.dgvDesignArea = New System.Windows.Forms.DataGridView()
        Me.FLno = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.btn_MakeCSV = New System.Windows.Forms.Button()
        Me.btn_Heatmap = New System.Windows.Forms.Button()
        Me.btn_MakeImage = New System.Windows.Forms.Button()
        Me.btn_OutputGouhi = New System.Windows.Forms.Button()
        Me.dgvGridVolSurface = New System.Windows.Forms.DataGridView()
        Me.No = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.dgvKanrikijunchi = New System.Windows.Forms.DataGridView()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.保存ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.保存ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.読込ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.終了ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZoomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.選択表示ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.設計サーフェスzoomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.イメージ出力ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.保存ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.書出ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.一時保管ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ヘルプ表示ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.バージョン情報ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TabControl1.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.GrpGridInterval.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.dgvDesignArea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.dgvGridVolSurface, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        CType(Me.dgvKanrikijunchi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Location = New System.Drawing.Point(12, 31)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(891, 474)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Panel8)
        Me.TabPage5.Controls.Add(Me.Panel7)
        Me.TabPage5.Location = New System.Drawing.Point(4, 25)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(883, 445)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "オプション"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Label13)
        Me.Panel8.Controls.Add(Me.CheckBox1)
        Me.Panel8.Location = New System.Drawing.Point(25, 285)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(836, 76)
        Me.Panel8.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label13.Location = New System.Drawing.Point(469, 26)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(279, 20)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "チェックするとcsv形式で出力します"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(29, 26)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(375, 24)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "出来形管理帳票確認時、メッシュ値の出力"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Controls.Add(Me.lblNote1)
        Me.Panel7.Controls.Add(Me.btnKanriKijunFile)
        Me.Panel7.Controls.Add(Me.txtKanriKijunFile)
        Me.Panel7.Controls.Add(Me.Label9)
        Me.Panel7.Controls.Add(Me.btnXLSXTemplate)
        Me.Panel7.Controls.Add(Me.txtTemplateFolder)
        Me.Panel7.Controls.Add(Me.Label4)
        Me.Panel7.Location = New System.Drawing.Point(25, 20)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(837, 235)
        Me.Panel7.TabIndex = 0
        '
        'lblNote1
        '
        Me.lblNote1.AutoSize = True
        Me.lblNote1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblNote1.Location = New System.Drawing.Point(7, 14)
        Me.lblNote1.Name = "lblNote1"
        Me.lblNote1.Size = New System.Drawing.Size(355, 20)
        Me.lblNote1.TabIndex = 0
        Me.lblNote1.Text = "この設定は、通常変更する必要はありません"
        '
        'btnKanriKijunFile
        '
        Me.btnKanriKijunFile.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnKanriKijunFile.ForeColor = System.Drawing.Color.Black
        Me.btnKanriKijunFile.Location = New System.Drawing.Point(793, 185)
        Me.btnKanriKijunFile.Name = "btnKanriKijunFile"
        Me.btnKanriKijunFile.Size = New System.Drawing.Size(32, 27)
        Me.btnKanriKijunFile.TabIndex = 5
        Me.btnKanriKijunFile.Text = "..."
        Me.btnKanriKijunFile.UseVisualStyleBackColor = True
        '
        'txtKanriKijunFile
        '
        Me.txtKanriKijunFile.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtKanriKijunFile.Location = New System.Drawing.Point(64, 185)
        Me.txtKanriKijunFile.Name = "txtKanriKijunFile"
        Me.txtKanriKijunFile.Size = New System.Drawing.Size(723, 27)
        Me.txtKanriKijunFile.TabIndex = 4
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label9.Location = New System.Drawing.Point(7, 152)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(225, 20)
        Me.Label9.TabIndex = 3
        Me.Label9.Text = "管理基準値設定ファイル名"
        '
        'btnXLSXTemplate
        '
        Me.btnXLSXTemplate.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnXLSXTemplate.ForeColor = System.Drawing.Color.Black
        Me.btnXLSXTemplate.Location = New System.Drawing.Point(793, 103)
        Me.btnXLSXTemplate.Name = "btnXLSXTemplate"
        Me.btnXLSXTemplate.Size = New System.Drawing.Size(32, 27)
        Me.btnXLSXTemplate.TabIndex = 2
        Me.btnXLSXTemplate.Text = "..."
        Me.btnXLSXTemplate.UseVisualStyleBackColor = True
        '
        'txtTemplateFolder
        '
        Me.txtTemplateFolder.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtTemplateFolder.Location = New System.Drawing.Point(64, 103)
        Me.txtTemplateFolder.Name = "txtTemplateFolder"
        Me.txtTemplateFolder.Size = New System.Drawing.Size(723, 27)
        Me.txtTemplateFolder.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(7, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(352, 20)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "出来形管理帳票テンプレートファイルフォルダ"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel2)
        Me.TabPage1.Controls.Add(Me.Panel4)
        Me.TabPage1.Controls.Add(Me.btnLegendTableIni)
        Me.TabPage1.Controls.Add(Me.txtLegendTableIni)
        Me.TabPage1.Controls.Add(Me.Panel6)
        Me.TabPage1.Controls.Add(Me.Panel5)
        Me.TabPage1.Controls.Add(Me.btnSetLegendTableIni)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(883, 445)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "設定"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btn_OpenCloudFile)
        Me.Panel2.Controls.Add(Me.txtCloudFile)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.btn_OpenLandXMLFile)
        Me.Panel2.Controls.Add(Me.txtLandXMLFileName)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(17, 210)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(838, 74)
        Me.Panel2.TabIndex = 2
        '
        'btn_OpenCloudFile
        '
        Me.btn_OpenCloudFile.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_OpenCloudFile.ForeColor = System.Drawing.Color.Black
        Me.btn_OpenCloudFile.Location = New System.Drawing.Point(791, 41)
        Me.btn_OpenCloudFile.Name = "btn_OpenCloudFile"
        Me.btn_OpenCloudFile.Size = New System.Drawing.Size(32, 27)
        Me.btn_OpenCloudFile.TabIndex = 5
        Me.btn_OpenCloudFile.Text = "..."
        Me.btn_OpenCloudFile.UseVisualStyleBackColor = True
        '
        'txtCloudFile
        '
        Me.txtCloudFile.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtCloudFile.Location = New System.Drawing.Point(217, 42)
        Me.txtCloudFile.Name = "txtCloudFile"
        Me.txtCloudFile.Size = New System.Drawing.Size(568, 27)
        Me.txtCloudFile.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(185, 20)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "出来形点群ファイル名"
        '
        'btn_OpenLandXMLFile
        '
        Me.btn_OpenLandXMLFile.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_OpenLandXMLFile.ForeColor = System.Drawing.Color.Black
        Me.btn_OpenLandXMLFile.Location = New System.Drawing.Point(791, 8)
        Me.btn_OpenLandXMLFile.Name = "btn_OpenLandXMLFile"
        Me.btn_OpenLandXMLFile.Size = New System.Drawing.Size(32, 27)
        Me.btn_OpenLandXMLFile.TabIndex = 2
        Me.btn_OpenLandXMLFile.Text = "..."
        Me.btn_OpenLandXMLFile.UseVisualStyleBackColor = True
        '
        'txtLandXMLFileName
        '
        Me.txtLandXMLFileName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtLandXMLFileName.Location = New System.Drawing.Point(218, 8)
        Me.txtLandXMLFileName.Name = "txtLandXMLFileName"
        Me.txtLandXMLFileName.Size = New System.Drawing.Size(568, 27)
        Me.txtLandXMLFileName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(204, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "設計LandXMLファイル名"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.rdo_KasenEmbankmentHigh)
        Me.Panel4.Controls.Add(Me.txtTemplateFile)
        Me.Panel4.Controls.Add(Me.rdo_KasenEmbankmentLow)
        Me.Panel4.Controls.Add(Me.rdo_DoroEmbankment)
        Me.Panel4.Controls.Add(Me.Label8)
        Me.Panel4.Controls.Add(Me.rdo_KasenDrilling)
        Me.Panel4.Controls.Add(Me.rdo_DoroDrilling)
        Me.Panel4.Location = New System.Drawing.Point(17, 295)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(838, 83)
        Me.Panel4.TabIndex = 3
        '
        'rdo_KasenEmbankmentHigh
        '
        Me.rdo_KasenEmbankmentHigh.AutoSize = True
        Me.rdo_KasenEmbankmentHigh.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_KasenEmbankmentHigh.Location = New System.Drawing.Point(609, 28)
        Me.rdo_KasenEmbankmentHigh.Name = "rdo_KasenEmbankmentHigh"
        Me.rdo_KasenEmbankmentHigh.Size = New System.Drawing.Size(222, 24)
        Me.rdo_KasenEmbankmentHigh.TabIndex = 5
        Me.rdo_KasenEmbankmentHigh.Text = "河川土工(盛土工>4割)"
        Me.rdo_KasenEmbankmentHigh.UseVisualStyleBackColor = True
        '
        'txtTemplateFile
        '
        Me.txtTemplateFile.Location = New System.Drawing.Point(129, 56)
        Me.txtTemplateFile.Name = "txtTemplateFile"
        Me.txtTemplateFile.Size = New System.Drawing.Size(687, 22)
        Me.txtTemplateFile.TabIndex = 6
        '
        'rdo_KasenEmbankmentLow
        '
        Me.rdo_KasenEmbankmentLow.AutoSize = True
        Me.rdo_KasenEmbankmentLow.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_KasenEmbankmentLow.Location = New System.Drawing.Point(353, 28)
        Me.rdo_KasenEmbankmentLow.Name = "rdo_KasenEmbankmentLow"
        Me.rdo_KasenEmbankmentLow.Size = New System.Drawing.Size(232, 24)
        Me.rdo_KasenEmbankmentLow.TabIndex = 4
        Me.rdo_KasenEmbankmentLow.Text = "河川土工(盛土工≦4割)"
        Me.rdo_KasenEmbankmentLow.UseVisualStyleBackColor = True
        '
        'rdo_DoroEmbankment
        '
        Me.rdo_DoroEmbankment.AutoSize = True
        Me.rdo_DoroEmbankment.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_DoroEmbankment.Location = New System.Drawing.Point(129, 28)
        Me.rdo_DoroEmbankment.Name = "rdo_DoroEmbankment"
        Me.rdo_DoroEmbankment.Size = New System.Drawing.Size(182, 24)
        Me.rdo_DoroEmbankment.TabIndex = 3
        Me.rdo_DoroEmbankment.Text = "道路土工(盛土工)"
        Me.rdo_DoroEmbankment.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.Location = New System.Drawing.Point(6, 13)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(89, 20)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "土工区分"
        '
        'rdo_KasenDrilling
        '
        Me.rdo_KasenDrilling.AutoSize = True
        Me.rdo_KasenDrilling.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_KasenDrilling.Location = New System.Drawing.Point(353, 7)
        Me.rdo_KasenDrilling.Name = "rdo_KasenDrilling"
        Me.rdo_KasenDrilling.Size = New System.Drawing.Size(182, 24)
        Me.rdo_KasenDrilling.TabIndex = 2
        Me.rdo_KasenDrilling.Text = "河川土工(掘削工)"
        Me.rdo_KasenDrilling.UseVisualStyleBackColor = True
        '
        'rdo_DoroDrilling
        '
        Me.rdo_DoroDrilling.AutoSize = True
        Me.rdo_DoroDrilling.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_DoroDrilling.Location = New System.Drawing.Point(129, 7)
        Me.rdo_DoroDrilling.Name = "rdo_DoroDrilling"
        Me.rdo_DoroDrilling.Size = New System.Drawing.Size(186, 24)
        Me.rdo_DoroDrilling.TabIndex = 1
        Me.rdo_DoroDrilling.Text = "道路土工(掘削工）"
        Me.rdo_DoroDrilling.UseVisualStyleBackColor = True
        '
        'btnLegendTableIni
        '
        Me.btnLegendTableIni.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnLegendTableIni.ForeColor = System.Drawing.Color.Black
        Me.btnLegendTableIni.Location = New System.Drawing.Point(810, 391)
        Me.btnLegendTableIni.Name = "btnLegendTableIni"
        Me.btnLegendTableIni.Size = New System.Drawing.Size(32, 27)
        Me.btnLegendTableIni.TabIndex = 6
        Me.btnLegendTableIni.Text = "..."
        Me.btnLegendTableIni.UseVisualStyleBackColor = True
        '
        'txtLegendTableIni
        '
        Me.txtLegendTableIni.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtLegendTableIni.Location = New System.Drawing.Point(132, 391)
        Me.txtLegendTableIni.Name = "txtLegendTableIni"
        Me.txtLegendTableIni.Size = New System.Drawing.Size(672, 27)
        Me.txtLegendTableIni.TabIndex = 5
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.btnExportDataFolder)
        Me.Panel6.Controls.Add(Me.txtExportFolder)
        Me.Panel6.Controls.Add(Me.Label10)
        Me.Panel6.Location = New System.Drawing.Point(17, 120)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(838, 81)
        Me.Panel6.TabIndex = 1
        '
        'btnExportDataFolder
        '
        Me.btnExportDataFolder.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnExportDataFolder.ForeColor = System.Drawing.Color.Black
        Me.btnExportDataFolder.Location = New System.Drawing.Point(791, 30)
        Me.btnExportDataFolder.Name = "btnExportDataFolder"
        Me.btnExportDataFolder.Size = New System.Drawing.Size(32, 27)
        Me.btnExportDataFolder.TabIndex = 2
        Me.btnExportDataFolder.Text = "..."
        Me.btnExportDataFolder.UseVisualStyleBackColor = True
        '
        'txtExportFolder
        '
        Me.txtExportFolder.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtExportFolder.Location = New System.Drawing.Point(204, 26)
        Me.txtExportFolder.Name = "txtExportFolder"
        Me.txtExportFolder.Size = New System.Drawing.Size(582, 27)
        Me.txtExportFolder.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 29)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(192, 20)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "出力データ格納フォルダ"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.btnImportDataFolder)
        Me.Panel5.Controls.Add(Me.txtImportFolder)
        Me.Panel5.Controls.Add(Me.Label5)
        Me.Panel5.Location = New System.Drawing.Point(17, 30)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(838, 81)
        Me.Panel5.TabIndex = 0
        '
        'btnImportDataFolder
        '
        Me.btnImportDataFolder.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnImportDataFolder.ForeColor = System.Drawing.Color.Black
        Me.btnImportDataFolder.Location = New System.Drawing.Point(792, 29)
        Me.btnImportDataFolder.Name = "btnImportDataFolder"
        Me.btnImportDataFolder.Size = New System.Drawing.Size(32, 27)
        Me.btnImportDataFolder.TabIndex = 2
        Me.btnImportDataFolder.Text = "..."
        Me.btnImportDataFolder.UseVisualStyleBackColor = True
        '
        'txtImportFolder
        '
        Me.txtImportFolder.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtImportFolder.Location = New System.Drawing.Point(204, 29)
        Me.txtImportFolder.Name = "txtImportFolder"
        Me.txtImportFolder.Size = New System.Drawing.Size(582, 27)
        Me.txtImportFolder.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 29)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(192, 20)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "読込データ格納フォルダ"
        '
        'btnSetLegendTableIni
        '
        Me.btnSetLegendTableIni.Location = New System.Drawing.Point(27, 388)
        Me.btnSetLegendTableIni.Name = "btnSetLegendTableIni"
        Me.btnSetLegendTableIni.Size = New System.Drawing.Size(99, 35)
        Me.btnSetLegendTableIni.TabIndex = 4
        Me.btnSetLegendTableIni.Text = "凡例の設定"
        Me.btnSetLegendTableIni.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel3)
        Me.TabPage2.Controls.Add(Me.Panel1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(883, 445)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "作成"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.GrpGridInterval)
        Me.Panel3.Controls.Add(Me.btn_ConfirmationSurface)
        Me.Panel3.Controls.Add(Me.txtPointXloudSurface)
        Me.Panel3.Controls.Add(Me.txtDesignSurface)
        Me.Panel3.Controls.Add(Me.btn_2DTrans)
        Me.Panel3.Controls.Add(Me.btn_Make3D)
        Me.Panel3.Controls.Add(Me.btn_GridSurface)
        Me.Panel3.Controls.Add(Me.btn_Export)
        Me.Panel3.Controls.Add(Me.btn_CreateChikei)
        Me.Panel3.Controls.Add(Me.bnt_CreateTinSurface)
        Me.Panel3.Location = New System.Drawing.Point(22, 64)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(385, 301)
        Me.Panel3.TabIndex = 1
        '
        'GrpGridInterval
        '
        Me.GrpGridInterval.Controls.Add(Me.RbtnGrid100cm)
        Me.GrpGridInterval.Controls.Add(Me.RbtnGrid50cm)
        Me.GrpGridInterval.Controls.Add(Me.RbtnGrid10cm)
        Me.GrpGridInterval.Location = New System.Drawing.Point(17, 176)
        Me.GrpGridInterval.Name = "GrpGridInterval"
        Me.GrpGridInterval.Size = New System.Drawing.Size(192, 68)
        Me.GrpGridInterval.TabIndex = 10
        Me.GrpGridInterval.TabStop = False
        Me.GrpGridInterval.Text = "Grid間隔"
        Me.GrpGridInterval.Visible = False
        '
        'RbtnGrid100cm
        '
        Me.RbtnGrid100cm.CheckAlign = System.Drawing.ContentAlignment.TopCenter
        Me.RbtnGrid100cm.Location = New System.Drawing.Point(128, 25)
        Me.RbtnGrid100cm.Name = "RbtnGrid100cm"
        Me.RbtnGrid100cm.Size = New System.Drawing.Size(44, 33)
        Me.RbtnGrid100cm.TabIndex = 14
        Me.RbtnGrid100cm.TabStop = True
        Me.RbtnGrid100cm.Text = "1m"
        Me.RbtnGrid100cm.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RbtnGrid100cm.UseVisualStyleBackColor = True
        '
        'RbtnGrid50cm
        '
        Me.RbtnGrid50cm.CheckAlign = System.Drawing.ContentAlignment.TopCenter
        Me.RbtnGrid50cm.Location = New System.Drawing.Point(71, 25)
        Me.RbtnGrid50cm.Name = "RbtnGrid50cm"
        Me.RbtnGrid50cm.Size = New System.Drawing.Size(44, 33)
        Me.RbtnGrid50cm.TabIndex = 13
        Me.RbtnGrid50cm.TabStop = True
        Me.RbtnGrid50cm.Text = "50cm"
        Me.RbtnGrid50cm.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RbtnGrid50cm.UseVisualStyleBackColor = True
        '
        'RbtnGrid10cm
        '
        Me.RbtnGrid10cm.CheckAlign = System.Drawing.ContentAlignment.TopCenter
        Me.RbtnGrid10cm.Location = New System.Drawing.Point(12, 25)
        Me.RbtnGrid10cm.Name = "RbtnGrid10cm"
        Me.RbtnGrid10cm.Size = New System.Drawing.Size(44, 33)
        Me.RbtnGrid10cm.TabIndex = 12
        Me.RbtnGrid10cm.TabStop = True
        Me.RbtnGrid10cm.Text = "10cm"
        Me.RbtnGrid10cm.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RbtnGrid10cm.UseVisualStyleBackColor = True
        '
        'btn_ConfirmationSurface
        '
        Me.btn_ConfirmationSurface.Location = New System.Drawing.Point(223, 50)
        Me.btn_ConfirmationSurface.Name = "btn_ConfirmationSurface"
        Me.btn_ConfirmationSurface.Size = New System.Drawing.Size(145, 33)
        Me.btn_ConfirmationSurface.TabIndex = 4
        Me.btn_ConfirmationSurface.Text = "サーフェスの確認"
        Me.btn_ConfirmationSurface.UseVisualStyleBackColor = True
        '
        'txtPointXloudSurface
        '
        Me.txtPointXloudSurface.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtPointXloudSurface.Location = New System.Drawing.Point(223, 100)
        Me.txtPointXloudSurface.Name = "txtPointXloudSurface"
        Me.txtPointXloudSurface.Size = New System.Drawing.Size(145, 27)
        Me.txtPointXloudSurface.TabIndex = 6
        '
        'txtDesignSurface
        '
        Me.txtDesignSurface.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtDesignSurface.Location = New System.Drawing.Point(223, 8)
        Me.txtDesignSurface.Name = "txtDesignSurface"
        Me.txtDesignSurface.Size = New System.Drawing.Size(145, 27)
        Me.txtDesignSurface.TabIndex = 1
        '
        'btn_2DTrans
        '
        Me.btn_2DTrans.Location = New System.Drawing.Point(17, 66)
        Me.btn_2DTrans.Name = "btn_2DTrans"
        Me.btn_2DTrans.Size = New System.Drawing.Size(192, 26)
        Me.btn_2DTrans.TabIndex = 3
        Me.btn_2DTrans.Text = "2D領域に変換"
        Me.btn_2DTrans.UseVisualStyleBackColor = True
        '
        'btn_Make3D
        '
        Me.btn_Make3D.Location = New System.Drawing.Point(17, 41)
        Me.btn_Make3D.Name = "btn_Make3D"
        Me.btn_Make3D.Size = New System.Drawing.Size(192, 26)
        Me.btn_Make3D.TabIndex = 2
        Me.btn_Make3D.Text = "3D領域の作成"
        Me.btn_Make3D.UseVisualStyleBackColor = True
        '
        'btn_GridSurface
        '
        Me.btn_GridSurface.Location = New System.Drawing.Point(17, 137)
        Me.btn_GridSurface.Name = "btn_GridSurface"
        Me.btn_GridSurface.Size = New System.Drawing.Size(192, 33)
        Me.btn_GridSurface.TabIndex = 7
        Me.btn_GridSurface.Text = "Grid土量サーフェスの作成"
        Me.btn_GridSurface.UseVisualStyleBackColor = True
        '
        'btn_Export
        '
        Me.btn_Export.Location = New System.Drawing.Point(17, 253)
        Me.btn_Export.Name = "btn_Export"
        Me.btn_Export.Size = New System.Drawing.Size(192, 38)
        Me.btn_Export.TabIndex = 9
        Me.btn_Export.Text = "標高較差の算出"
        Me.btn_Export.UseVisualStyleBackColor = True
        '
        'btn_CreateChikei
        '
        Me.btn_CreateChikei.Location = New System.Drawing.Point(17, 98)
        Me.btn_CreateChikei.Name = "btn_CreateChikei"
        Me.btn_CreateChikei.Size = New System.Drawing.Size(192, 33)
        Me.btn_CreateChikei.TabIndex = 5
        Me.btn_CreateChikei.Text = "点群サーフェスの作成"
        Me.btn_CreateChikei.UseVisualStyleBackColor = True
        '
        'bnt_CreateTinSurface
        '
        Me.bnt_CreateTinSurface.Location = New System.Drawing.Point(17, 9)
        Me.bnt_CreateTinSurface.Name = "bnt_CreateTinSurface"
        Me.bnt_CreateTinSurface.Size = New System.Drawing.Size(192, 33)
        Me.bnt_CreateTinSurface.TabIndex = 0
        Me.bnt_CreateTinSurface.Text = "設計サーフェスの作成"
        Me.bnt_CreateTinSurface.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.btn_ConfirmationDesignArea)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.btn_DesignArea)
        Me.Panel1.Controls.Add(Me.dgvDesignArea)
        Me.Panel1.Location = New System.Drawing.Point(413, 64)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(457, 301)
        Me.Panel1.TabIndex = 0
        Me.Panel1.Visible = False
        '
        'btn_ConfirmationDesignArea
        '
        Me.btn_ConfirmationDesignArea.Location = New System.Drawing.Point(10, 185)
        Me.btn_ConfirmationDesignArea.Name = "btn_ConfirmationDesignArea"
        Me.btn_ConfirmationDesignArea.Size = New System.Drawing.Size(127, 33)
        Me.btn_ConfirmationDesignArea.TabIndex = 2
        Me.btn_ConfirmationDesignArea.Text = "設計エリアの確認"
        Me.btn_ConfirmationDesignArea.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(7, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(131, 20)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "設計エリア指定"
        '
        'btn_DesignArea
        '
        Me.btn_DesignArea.Location = New System.Drawing.Point(10, 59)
        Me.btn_DesignArea.Name = "btn_DesignArea"
        Me.btn_DesignArea.Size = New System.Drawing.Size(127, 33)
        Me.btn_DesignArea.TabIndex = 1
        Me.btn_DesignArea.Text = "設計エリアの作成"
        Me.btn_DesignArea.UseVisualStyleBackColor = True
        '
        'dgvDesignArea
        '
        Me.dgvDesignArea.AllowUserToAddRows = False
        Me.dgvDesignArea.AllowUserToDeleteRows = False
        Me.dgvDesignArea.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDesignArea.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FLno, Me.Column2})
        Me.dgvDesignArea.Location = New System.Drawing.Point(144, 11)
        Me.dgvDesignArea.Name = "dgvDesignArea"
        Me.dgvDesignArea.RowHeadersVisible = False
        Me.dgvDesignArea.RowHeadersWidth = 51
        Me.dgvDesignArea.RowTemplate.Height = 24
        Me.dgvDesignArea.Size = New System.Drawing.Size(299, 244)
        Me.dgvDesignArea.TabIndex = 3
        Me.dgvDesignArea.Visible = False
        '
        'FLno
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.Format = "N0"
        DataGridViewCellStyle1.NullValue = False
        Me.FLno.DefaultCellStyle = DataGridViewCellStyle1
        Me.FLno.HeaderText = "天端選択"
        Me.FLno.MinimumWidth = 6
        Me.FLno.Name = "FLno"
        Me.FLno.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.FLno.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.FLno.Width = 94
        '
        'Column2
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.NullValue = Nothing
        Me.Column2.DefaultCellStyle = DataGridViewCellStyle2
        Me.Column2.HeaderText = "設計エリア名"
        Me.Column2.MinimumWidth = 6
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 200
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btn_MakeCSV)
        Me.TabPage3.Controls.Add(Me.btn_Heatmap)
        Me.TabPage3.Controls.Add(Me.btn_MakeImage)
        Me.TabPage3.Controls.Add(Me.btn_OutputGouhi)
        Me.TabPage3.Controls.Add(Me.dgvGridVolSurface)
        Me.TabPage3.Location = New System.Drawing.Point(4, 25)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(883, 445)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "結果"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btn_MakeCSV
        '
        Me.btn_MakeCSV.AutoSize = True
        Me.btn_MakeCSV.Location = New System.Drawing.Point(33, 380)
        Me.btn_MakeCSV.Name = "btn_MakeCSV"
        Me.btn_MakeCSV.Size = New System.Drawing.Size(171, 33)
        Me.btn_MakeCSV.TabIndex = 13
        Me.btn_MakeCSV.Text = "出来形評価用データ出力"
        Me.btn_MakeCSV.UseVisualStyleBackColor = True
        '
        'btn_Heatmap
        '
        Me.btn_Heatmap.Location = New System.Drawing.Point(33, 200)
        Me.btn_Heatmap.Name = "btn_Heatmap"
        Me.btn_Heatmap.Size = New System.Drawing.Size(170, 33)
        Me.btn_Heatmap.TabIndex = 14
        Me.btn_Heatmap.Text = "ヒートマップ作成"
        Me.btn_Heatmap.UseVisualStyleBackColor = True
        '
        'btn_MakeImage
        '
        Me.btn_MakeImage.Location = New System.Drawing.Point(33, 260)
        Me.btn_MakeImage.Name = "btn_MakeImage"
        Me.btn_MakeImage.Size = New System.Drawing.Size(170, 33)
        Me.btn_MakeImage.TabIndex = 15
        Me.btn_MakeImage.Text = "イメージ出力"
        Me.btn_MakeImage.UseVisualStyleBackColor = True
        '
        'btn_OutputGouhi
        '
        Me.btn_OutputGouhi.AutoSize = True
        Me.btn_OutputGouhi.Location = New System.Drawing.Point(33, 320)
        Me.btn_OutputGouhi.Name = "btn_OutputGouhi"
        Me.btn_OutputGouhi.Size = New System.Drawing.Size(170, 33)
        Me.btn_OutputGouhi.TabIndex = 5
        Me.btn_OutputGouhi.Text = "出来形合否判定表出力"
        Me.btn_OutputGouhi.UseVisualStyleBackColor = True
        '
        'dgvGridVolSurface
        '
        Me.dgvGridVolSurface.AllowUserToAddRows = False
        Me.dgvGridVolSurface.AllowUserToDeleteRows = False
        Me.dgvGridVolSurface.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvGridVolSurface.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.No, Me.Column9, Me.DataGridViewTextBoxColumn1, Me.Column3, Me.Column4, Me.Column5, Me.Column1, Me.Column16, Me.Column14, Me.Column15})
        Me.dgvGridVolSurface.Location = New System.Drawing.Point(9, 6)
        Me.dgvGridVolSurface.Name = "dgvGridVolSurface"
        Me.dgvGridVolSurface.ReadOnly = True
        Me.dgvGridVolSurface.RowHeadersVisible = False
        Me.dgvGridVolSurface.RowHeadersWidth = 51
        Me.dgvGridVolSurface.RowTemplate.Height = 24
        Me.dgvGridVolSurface.Size = New System.Drawing.Size(868, 164)
        Me.dgvGridVolSurface.TabIndex = 3
        '
        'No
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle3.Format = "N0"
        DataGridViewCellStyle3.NullValue = Nothing
        Me.No.DefaultCellStyle = DataGridViewCellStyle3
        Me.No.HeaderText = "No"
        Me.No.MinimumWidth = 6
        Me.No.Name = "No"
        Me.No.ReadOnly = True
        Me.No.Width = 50
        '
        'Column9
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.NullValue = Nothing
        Me.Column9.DefaultCellStyle = DataGridViewCellStyle4
        Me.Column9.HeaderText = "   名    称"
        Me.Column9.MinimumWidth = 6
        Me.Column9.Name = "Column9"
        Me.Column9.ReadOnly = True
        Me.Column9.Width = 110
        '
        'DataGridViewTextBoxColumn1
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.Format = "N3"
        DataGridViewCellStyle5.NullValue = Nothing
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewTextBoxColumn1.HeaderText = "平均値"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 80
        '
        'Column3
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.Format = "N3"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.Column3.DefaultCellStyle = DataGridViewCellStyle6
        Me.Column3.HeaderText = "最大値(差）"
        Me.Column3.MinimumWidth = 6
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 108
        '
        'Column4
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.Format = "N3"
        DataGridViewCellStyle7.NullValue = Nothing
        Me.Column4.DefaultCellStyle = DataGridViewCellStyle7
        Me.Column4.HeaderText = "最小値(差）"
        Me.Column4.MinimumWidth = 6
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Width = 108
        '
        'Column5
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle8.Format = "N0"
        DataGridViewCellStyle8.NullValue = Nothing
        Me.Column5.DefaultCellStyle = DataGridViewCellStyle8
        Me.Column5.HeaderText = "データ数"
        Me.Column5.MinimumWidth = 6
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        Me.Column5.Width = 90
        '
        'Column1
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle9.Format = "N0"
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle9
        Me.Column1.HeaderText = "平面領域"
        Me.Column1.MinimumWidth = 6
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Column1.Width = 125
        '
        'Column16
        '
        Me.Column16.HeaderText = "±100%範囲"
        Me.Column16.MinimumWidth = 6
        Me.Column16.Name = "Column16"
        Me.Column16.ReadOnly = True
        Me.Column16.Visible = False
        Me.Column16.Width = 125
        '
        'Column14
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column14.DefaultCellStyle = DataGridViewCellStyle10
        Me.Column14.HeaderText = "±80%範囲"
        Me.Column14.MinimumWidth = 6
        Me.Column14.Name = "Column14"
        Me.Column14.ReadOnly = True
        Me.Column14.Width = 108
        '
        'Column15
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column15.DefaultCellStyle = DataGridViewCellStyle11
        Me.Column15.HeaderText = "±50%範囲"
        Me.Column15.MinimumWidth = 6
        Me.Column15.Name = "Column15"
        Me.Column15.ReadOnly = True
        Me.Column15.Width = 108
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Label11)
        Me.TabPage4.Controls.Add(Me.dgvKanrikijunchi)
        Me.TabPage4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TabPage4.Location = New System.Drawing.Point(4, 25)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(883, 445)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "管理基準値"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(519, 31)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(245, 15)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "この表は、表示だけで編集はできません。"
        '
        'dgvKanrikijunchi
        '
        Me.dgvKanrikijunchi.AllowUserToAddRows = False
        Me.dgvKanrikijunchi.AllowUserToDeleteRows = False
        Me.dgvKanrikijunchi.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvKanrikijunchi.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column6, Me.Column7, Me.Column8, Me.Column10, Me.Column11, Me.Column12, Me.Column13})
        Me.dgvKanrikijunchi.Location = New System.Drawing.Point(109, 53)
        Me.dgvKanrikijunchi.Name = "dgvKanrikijunchi"
        Me.dgvKanrikijunchi.ReadOnly = True
        Me.dgvKanrikijunchi.RowHeadersVisible = False
        Me.dgvKanrikijunchi.RowHeadersWidth = 51
        Me.dgvKanrikijunchi.RowTemplate.Height = 24
        Me.dgvKanrikijunchi.Size = New System.Drawing.Size(655, 328)
        Me.dgvKanrikijunchi.TabIndex = 0
        '
        'Column6
        '
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column6.DefaultCellStyle = DataGridViewCellStyle12
        Me.Column6.HeaderText = "No"
        Me.Column6.MinimumWidth = 6
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        Me.Column6.Width = 50
        '
        'Column7
        '
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column7.DefaultCellStyle = DataGridViewCellStyle13
        Me.Column7.HeaderText = "土工区分"
        Me.Column7.MinimumWidth = 6
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        Me.Column7.Width = 125
        '
        'Column8
        '
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column8.DefaultCellStyle = DataGridViewCellStyle14
        Me.Column8.HeaderText = "工種区分"
        Me.Column8.MinimumWidth = 6
        Me.Column8.Name = "Column8"
        Me.Column8.ReadOnly = True
        Me.Column8.Width = 125
        '
        'Column10
        '
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column10.DefaultCellStyle = DataGridViewCellStyle15
        Me.Column10.HeaderText = "区分"
        Me.Column10.MinimumWidth = 6
        Me.Column10.Name = "Column10"
        Me.Column10.ReadOnly = True
        Me.Column10.Width = 125
        '
        'Column11
        '
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column11.DefaultCellStyle = DataGridViewCellStyle16
        Me.Column11.HeaderText = "対象"
        Me.Column11.MinimumWidth = 6
        Me.Column11.Name = "Column11"
        Me.Column11.ReadOnly = True
        Me.Column11.Width = 125
        '
        'Column12
        '
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column12.DefaultCellStyle = DataGridViewCellStyle17
        Me.Column12.HeaderText = "平均値"
        Me.Column12.MinimumWidth = 6
        Me.Column12.Name = "Column12"
        Me.Column12.ReadOnly = True
        Me.Column12.Width = 125
        '
        'Column13
        '
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column13.DefaultCellStyle = DataGridViewCellStyle18
        Me.Column13.HeaderText = "計測値"
        Me.Column13.MinimumWidth = 6
        Me.Column13.Name = "Column13"
        Me.Column13.ReadOnly = True
        Me.Column13.Width = 125
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.保存ToolStripMenuItem1, Me.ZoomToolStripMenuItem, Me.保存ToolStripMenuItem, Me.ToolStripMenuItem2})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(915, 28)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        '保存ToolStripMenuItem1
        '
        Me.保存ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.保存ToolStripMenuItem2, Me.読込ToolStripMenuItem, Me.ToolStripMenuItem1, Me.ToolStripMenuItem3, Me.ToolStripSeparator1, Me.終了ToolStripMenuItem})
        Me.保存ToolStripMenuItem1.Name = "保存ToolStripMenuItem1"
        Me.保存ToolStripMenuItem1.Size = New System.Drawing.Size(82, 24)
        Me.保存ToolStripMenuItem1.Text = "ファイル(F)"
        '
        '保存ToolStripMenuItem2
        '
        Me.保存ToolStripMenuItem2.Name = "保存ToolStripMenuItem2"
        Me.保存ToolStripMenuItem2.Size = New System.Drawing.Size(146, 26)
        Me.保存ToolStripMenuItem2.Text = "保存(S)"
        '
        '読込ToolStripMenuItem
        '
        Me.読込ToolStripMenuItem.Name = "読込ToolStripMenuItem"
        Me.読込ToolStripMenuItem.Size = New System.Drawing.Size(146, 26)
        Me.読込ToolStripMenuItem.Text = "読込(O)"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(143, 6)
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(146, 26)
        Me.ToolStripMenuItem3.Text = "オプション"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(143, 6)
        '
        '終了ToolStripMenuItem
        '
        Me.終了ToolStripMenuItem.Name = "終了ToolStripMenuItem"
        Me.終了ToolStripMenuItem.Size = New System.Drawing.Size(146, 26)
        Me.終了ToolStripMenuItem.Text = "終了(E)"
        '
        'ZoomToolStripMenuItem
        '
        Me.ZoomToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.選択表示ToolStripMenuItem, Me.設計サーフェスzoomToolStripMenuItem, Me.イメージ出力ToolStripMenuItem})
        Me.ZoomToolStripMenuItem.Name = "ZoomToolStripMenuItem"
        Me.ZoomToolStripMenuItem.Size = New System.Drawing.Size(97, 24)
        Me.ZoomToolStripMenuItem.Text = "イメージ出力"
        '
        '選択表示ToolStripMenuItem
        '
        Me.選択表示ToolStripMenuItem.Name = "選択表示ToolStripMenuItem"
        Me.選択表示ToolStripMenuItem.Size = New System.Drawing.Size(212, 26)
        Me.選択表示ToolStripMenuItem.Text = "選択表示"
        '
        '設計サーフェスzoomToolStripMenuItem
        '
        Me.設計サーフェスzoomToolStripMenuItem.Name = "設計サーフェスzoomToolStripMenuItem"
        Me.設計サーフェスzoomToolStripMenuItem.Size = New System.Drawing.Size(212, 26)
        Me.設計サーフェスzoomToolStripMenuItem.Text = "設計サーフェスzoom"
        '
        'イメージ出力ToolStripMenuItem
        '
        Me.イメージ出力ToolStripMenuItem.Name = "イメージ出力ToolStripMenuItem"
        Me.イメージ出力ToolStripMenuItem.Size = New System.Drawing.Size(212, 26)
        Me.イメージ出力ToolStripMenuItem.Text = "出力"
        '
        '保存ToolStripMenuItem
        '
        Me.保存ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.書出ToolStripMenuItem, Me.一時保管ToolStripMenuItem})
        Me.保存ToolStripMenuItem.Name = "保存ToolStripMenuItem"
        Me.保存ToolStripMenuItem.Size = New System.Drawing.Size(83, 24)
        Me.保存ToolStripMenuItem.Text = "一時保管"
        '
        '書出ToolStripMenuItem
        '
        Me.書出ToolStripMenuItem.Name = "書出ToolStripMenuItem"
        Me.書出ToolStripMenuItem.Size = New System.Drawing.Size(122, 26)
        Me.書出ToolStripMenuItem.Text = "書出"
        '
        '一時保管ToolStripMenuItem
        '
        Me.一時保管ToolStripMenuItem.Name = "一時保管ToolStripMenuItem"
        Me.一時保管ToolStripMenuItem.Size = New System.Drawing.Size(122, 26)
        Me.一時保管ToolStripMenuItem.Text = "削除"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ヘルプ表示ToolStripMenuItem, Me.ToolStripSeparator2, Me.バージョン情報ToolStripMenuItem})
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(58, 24)
        Me.ToolStripMenuItem2.Text = "ヘルプ"
        '
        'ヘルプ表示ToolStripMenuItem
        '
        Me.ヘルプ表示ToolStripMenuItem.Name = "ヘルプ表示ToolStripMenuItem"
        Me.ヘルプ表示ToolStripMenuItem.Size = New System.Drawing.Size(176, 26)
        Me.ヘルプ表示ToolStripMenuItem.Text = "ヘルプの表示"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(173, 6)
        '
        'バージョン情報ToolStripMenuItem
        '
        Me.バージョン情報ToolStripMenuItem.Name = "バージョン情報ToolStripMenuItem"
        Me.バージョン情報ToolStripMenuItem.Size = New System.Drawing.Size(176, 26)
        Me.バージョン情報ToolStripMenuItem.Text = "バージョン情報"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(915, 507)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(931, 545)
        Me.Name = "frmSetting"
        Me.Text = "出来形管理帳票作成 Ver1.0"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.GrpGridInterval.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.dgvDesignArea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.dgvGridVolSurface, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        CType(Me.dgvKanrikijunchi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
