' Windows form that exposes file paths, a work-type code, surface and feature-line lists and a
' coordinate pair as public fields, and frees its designer components when disposed.
Partial Public Class frmSetting
    Inherits Form

    Dim DataSetFlag As Integer = 0        '設定ファイル読込済フラグ

    Public acadcls As New ACADVBDotNetCls
    Public DKanri As New Dekigatakanri

    Public TemplateFilename As String = ""        'テンプレート名称（フルパス）
    Public LegendTabalesINIFileName As String = ""         '凡例表リストのINIファイル名（フルパス）
    Public KanrichiINIFileName As String = ""      '各管理値のINIファイル名（フルパス）
    Public HelpFileName As String = ""  'HELPファイル名（フルパス）

    Public TaisyouKoushuCode As String = "01"        '計算対象工種分類（0:掘削,1:面整正,2:法整正,3:溝きり,4:置換土)工種コード

    '工種別設定
    Public surGridVolSurf As New SurfDataInfo        'サーフェスデーターリスト

    Public FlineList As New FlineDataInfo        'フィーチャーラインデータリスト

    '線形情報
    Public Gx As Double = -99999999999.999
    Public Gy As Double = -99999999999.999

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose (disposing True) and only if any
            ' were created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' In Finally, so the base Form disposal still runs if releasing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
