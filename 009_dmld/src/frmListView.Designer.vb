Imports System.Windows.Forms.ListView
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmListView
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents colClassCd As System.Windows.Forms.ColumnHeader
    Friend WithEvents ClassName As System.Windows.Forms.ColumnHeader
    Friend WithEvents LayerName As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rgpLayerList As System.Windows.Forms.RadioButton
    Friend WithEvents rgpKind As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PstdModeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents cmbLayList As System.Windows.Forms.ComboBox

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.colClassCd = New System.Windows.Forms.ColumnHeader()
        Me.ClassName = New System.Windows.Forms.ColumnHeader()
        Me.LayerName = New System.Windows.Forms.ColumnHeader()
        Me.cmbLayList = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rgpLayerList = New System.Windows.Forms.RadioButton()
        Me.rgpKind = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PstdModeRadio = New System.Windows.Forms.RadioButton()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colClassCd, Me.ClassName, Me.LayerName})
        Me.ListView1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.Location = New System.Drawing.Point(2, 107)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(270, 365)
        Me.ListView1.TabIndex = 0
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'colClassCd
        '
        Me.colClassCd.Text = "分類No."
        Me.colClassCd.Width = 68
        '
        'ClassName
        '
        Me.ClassName.Text = "分類名"
        Me.ClassName.Width = 88
        '
        'LayerName
        '
        Me.LayerName.Text = "画層名称"
        Me.LayerName.Width = 114
        '
        'cmbLayList
        '
        Me.cmbLayList.Location = New System.Drawing.Point(0, 359)
        Me.cmbLayList.Name = "cmbLayList"
        Me.cmbLayList.Size = New System.Drawing.Size(270, 20)
        Me.cmbLayList.TabIndex = 1
        Me.cmbLayList.Text = "ComboBox1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PstdModeRadio)
        Me.GroupBox1.Controls.Add(Me.rgpLayerList)
        Me.GroupBox1.Controls.Add(Me.rgpKind)
        Me.GroupBox1.Location = New System.Drawing.Point(2, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(270, 85)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "画層分類方法"
        '
        'rgpLayerList
        '
        Me.rgpLayerList.AutoSize = True
        Me.rgpLayerList.Location = New System.Drawing.Point(12, 40)
        Me.rgpLayerList.Name = "rgpLayerList"
        Me.rgpLayerList.Size = New System.Drawing.Size(123, 16)
        Me.rgpLayerList.TabIndex = 1
        Me.rgpLayerList.TabStop = True
        Me.rgpLayerList.Text = "画層設定一覧に従う"
        Me.rgpLayerList.UseVisualStyleBackColor = True
        '
        'rgpKind
        '
        Me.rgpKind.AutoSize = True
        Me.rgpKind.Location = New System.Drawing.Point(12, 18)
        Me.rgpKind.Name = "rgpKind"
        Me.rgpKind.Size = New System.Drawing.Size(213, 16)
        Me.rgpKind.TabIndex = 0
        Me.rgpKind.TabStop = True
        Me.rgpKind.Text = "大分類番号(画層が存在する場合のみ)"
        Me.rgpKind.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 92)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 12)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "画層設定一覧"
        '
        'PstdModeRadio
        '
        Me.PstdModeRadio.AutoSize = True
        Me.PstdModeRadio.Location = New System.Drawing.Point(12, 62)
        Me.PstdModeRadio.Name = "PstdModeRadio"
        Me.PstdModeRadio.Size = New System.Drawing.Size(134, 16)
        Me.PstdModeRadio.TabIndex = 2
        Me.PstdModeRadio.TabStop = True
        Me.PstdModeRadio.Text = "PSTDテンプレートに従う"
        Me.PstdModeRadio.UseVisualStyleBackColor = True
        '
        'frmListView
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(362, 494)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmbLayList)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmListView"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "画層オプション"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
