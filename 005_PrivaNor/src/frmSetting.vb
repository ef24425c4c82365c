' Declares the controls of a Windows Forms settings window: path boxes with browse buttons for a
' template folder, a template file, a cloud file and a LandXML file, radio buttons for the kind of
' work and for a grid spacing, buttons for CSV, heatmap and image output, grid columns and menu
' entries. The DesignerGenerated attribute marks the class as kept by the form designer. Alongside
' the controls sit folder paths other code may set, a tab page manager, base names and extensions
' for three output files, and the chosen grid spacing.
Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml.Wordprocessing


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSetting
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each WithEvents field lets a method of this class attach to the control's events with a
    ''' Handles clause, and it stays Nothing until a control is assigned.
    ''' </summary>
    Friend WithEvents txtTemplateFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblNote1 As System.Windows.Forms.Label
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ヘルプ表示ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents バージョン情報ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents No As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ZoomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 設計サーフェスzoomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 選択表示ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents イメージ出力ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btn_OpenCloudFile As System.Windows.Forms.Button
    Friend WithEvents txtCloudFile As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btn_OpenLandXMLFile As System.Windows.Forms.Button
    Friend WithEvents txtLandXMLFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents rdo_KasenEmbankmentHigh As System.Windows.Forms.RadioButton
    Friend WithEvents txtTemplateFile As System.Windows.Forms.TextBox
    Friend WithEvents rdo_KasenEmbankmentLow As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_DoroEmbankment As System.Windows.Forms.RadioButton
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents rdo_KasenDrilling As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_DoroDrilling As System.Windows.Forms.RadioButton
    Friend WithEvents btn_MakeCSV As System.Windows.Forms.Button
    Friend WithEvents btn_Heatmap As System.Windows.Forms.Button
    Friend WithEvents btn_MakeImage As System.Windows.Forms.Button
    Friend WithEvents GrpGridInterval As System.Windows.Forms.GroupBox
    Friend WithEvents RbtnGrid100cm As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnGrid50cm As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnGrid10cm As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Dim at class level makes this field Private; it holds Nothing until an instance is assigned,
    ''' so calling through it earlier throws NullReferenceException.
    ''' </summary>
    Dim _tabPageManager As TabPageManager

    ''' <summary>
    ''' Any code holding the form can read and write these Public fields; they are Nothing until
    ''' set, so string work on them must allow for Nothing.
    ''' </summary>
    Public ImportFolder As String
    Public ExportFolder As String


    '出来形評価用帳票API追加 2025/09/22
    Const _OutputGouhi As String = "出来形合否判定出力表"
    ''' <summary>
    ''' Each output keeps its base name and extension in two Private constants, and the extension
    ''' carries its leading dot, so joining the pair directly gives a file name ending in .xlsx.
    ''' </summary>
    Const _OutputGouhiExtension As String = ".xlsx"

    'ヒートマップAPI追加 2025/09/22
    Const _OutputHeatMap As String = "ヒートマップ"
    ''' <summary>
    ''' Same pairing for the heatmap, giving a file name ending in .jpg.
    ''' </summary>
    Const _OutputHeatMapExtension As String = ".jpg"

    '出来形評価用データAPI追加 2025/09/22
    Const _OutputHyouka As String = "出来形評価用データ"
    ''' <summary>
    ''' Same pairing for the evaluation data, giving a file name ending in .csv.
    ''' </summary>
    Const _OutputHyoukaExtension As String = ".csv"

    ''' <summary>
    ''' Private Double with no initializer, so it reads 0.0 until a spacing is assigned; dividing by
    ''' it before then gives infinity or NaN, not an exception.
    ''' </summary>
    Dim GridInterval As Double

End Class
