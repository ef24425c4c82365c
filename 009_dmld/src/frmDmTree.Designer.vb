Partial Class frmDmTree
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.OpnDlg = New System.Windows.Forms.OpenFileDialog()
        Me.TrView = New System.Windows.Forms.TreeView()
        Me.CntMnu = New System.Windows.Forms.ContextMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.txFileName = New System.Windows.Forms.Label()
        Me.btn読込 = New System.Windows.Forms.Button()
        Me.MainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.MnuFile = New System.Windows.Forms.MenuItem()
        Me.MnuFileSingle = New System.Windows.Forms.MenuItem()
        Me.MnuOpt = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MnuOptLay = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.MnuOptFolder = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'TrView
        '
        Me.TrView.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TrView.HideSelection = False
        Me.TrView.Location = New System.Drawing.Point(0, 16)
        Me.TrView.Name = "TrView"
        Me.TrView.Size = New System.Drawing.Size(248, 390)
        Me.TrView.TabIndex = 1
        '
        'CntMnu
        '
        Me.CntMnu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "情報..."
        '
        'txFileName
        '
        Me.txFileName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txFileName.Location = New System.Drawing.Point(0, 0)
        Me.txFileName.Name = "txFileName"
        Me.txFileName.Size = New System.Drawing.Size(248, 16)
        Me.txFileName.TabIndex = 2
        Me.txFileName.Text = "Label1"
        '
        'btn読込
        '
        Me.btn読込.Enabled = False
        Me.btn読込.Location = New System.Drawing.Point(0, 406)
        Me.btn読込.Name = "btn読込"
        Me.btn読込.Size = New System.Drawing.Size(200, 24)
        Me.btn読込.TabIndex = 4
        Me.btn読込.Text = "読み込み"
        Me.ToolTip1.SetToolTip(Me.btn読込, "DMの読み込みを実行します")
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MnuFile, Me.MnuOpt, Me.MenuItem2})
        '
        'MnuFile
        '
        Me.MnuFile.Index = 0
        Me.MnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MnuFileSingle})
        Me.MnuFile.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF
        Me.MnuFile.Text = "ファイル(&F)"
        '
        'MnuFileSingle
        '
        Me.MnuFileSingle.Index = 0
        Me.MnuFileSingle.Text = "ファイル選択(&S)..."
        '
        'MnuOpt
        '
        Me.MnuOpt.Index = 1
        Me.MnuOpt.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4, Me.MnuOptLay, Me.MenuItem8, Me.MnuOptFolder})
        Me.MnuOpt.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftO
        Me.MnuOpt.ShowShortcut = False
        Me.MnuOpt.Text = "オプション(&O)"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 0
        Me.MenuItem4.Text = "作図オプション(&D)..."
        '
        'MnuOptLay
        '
        Me.MnuOptLay.Index = 1
        Me.MnuOptLay.Text = "画層オプション(&L)..."
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 2
        Me.MenuItem8.Text = "-"
        '
        'MnuOptFolder
        '
        Me.MnuOptFolder.Index = 3
        Me.MnuOptFolder.Text = "拡張子選択オプション(&F)..."
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem3})
        Me.MenuItem2.Text = "情報(&I)"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 0
        Me.MenuItem3.Text = "バージョン情報(&V)"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(200, 406)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(48, 24)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "閉じる"
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(248, 0)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(248, 16)
        Me.ProgressBar.TabIndex = 8
        '
        'frmDmTree
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(389, 430)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.btn読込)
        Me.Controls.Add(Me.txFileName)
        Me.Controls.Add(Me.TrView)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu
        Me.MinimizeBox = False
        Me.Name = "frmDmTree"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DMファイル読み込み"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpnDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TrView As System.Windows.Forms.TreeView
    Friend WithEvents txFileName As System.Windows.Forms.Label
    Friend WithEvents btn読込 As System.Windows.Forms.Button
    Friend WithEvents CntMnu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MnuOpt As System.Windows.Forms.MenuItem
    Friend WithEvents MnuFileSingle As System.Windows.Forms.MenuItem
    Friend WithEvents MnuOptLay As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents MnuOptFolder As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
End Class
