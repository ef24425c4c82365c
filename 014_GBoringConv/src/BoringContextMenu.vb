' Adds a "ボーリング詳細情報" submenu to the right-click menu of AutoCAD entities and uses it to reach the
' electronic-delivery files of one selected boring feature. Init registers the menu and Terminate
' removes it. Each Popup event shows the submenu only when the implied selection filters down to
' exactly one "id=" term across all layers whose names contain "ボーリング情報". Each click handler calls
' GetActiveFeatureProperty to read the feature's delivery ID, layer-name suffix and one chosen
' attribute. GetFilePath then turns the ID and suffix into a root folder, and the handler appends
' a fixed BORING subpath and file name.
Imports System.Collections.Specialized
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Gis.Map.Platform
Imports Autodesk.Gis.Map.Platform.Interop
Imports OSGeo.MapGuide
Imports GBoringConv.Set_BaseMap

''' <summary>
''' ボーリングオブジェクト用コンテキストメニュー
''' </summary>
''' <remarks></remarks>
Public Class BoringContextMenu
    ''' <summary>
    ''' A single extension instance is shared by Init, Terminate and the Popup handler, so the same
    ''' MenuItem objects keep their Visible and Enabled state from one popup to the next.
    ''' </summary>
    Private WithEvents _acContextMenuBoring As New ContextMenuExtension

    ' Declare Menu Headers/Popup Menu Items
    Private WithEvents _muiBoring As MenuItem ' Parent Header Menu
    ' 2008.01.18デバッグ用追記
    Private WithEvents _BoringLog As MenuItem 'ボーリング柱状図
    Private WithEvents _sBoringLog As MenuItem '簡略柱状図
    Private WithEvents _CorePict As MenuItem ' コア写真
    Private WithEvents _TestInfo As MenuItem ' 試験情報
    Private WithEvents _BoringExchangeDat As MenuItem 'ボーリング交換用データ
    Private _line As MenuItem ' Menu separator

    Private WithEvents _Report As MenuItem ' Report
    Private WithEvents _TestResultPreview As MenuItem ' サンプリング位置及び試験名一覧
    Private WithEvents _OtherReports As MenuItem ' Other reports

    Private WithEvents _IndexD_Xml As MenuItem ' INDEX_DファイルXML
    Private WithEvents _Boring_Xml As MenuItem ' BORINGファイルXML

    Private Const BORING As String = "BORING"
    Private Const DATA As String = "\DATA" ' ファイル階層
    Private Const LOG As String = "\LOG" ' ファイル階層
    Private Const DRA As String = "\DRA" ' ファイル階層
    Private Const PIC As String = "\PIC" ' ファイル階層
    Private Const TEST As String = "\TEST" ' ファイル階層
    Private Const OTHRS As String = "\OTHRS" ' ファイル階層
    Public Const CPIC As String = "コア写真" 'ファイル名
    Public Const REPT As String = "報告書" 'ファイル名
    Public Const OREP As String = "その他の地質・土質調査成果" 'ファイル名
    ''' <summary>
    ''' Attribute names read from the boring layer. Index 0 fills the serial-number out parameter
    ''' and index 1 fills the ID out parameter. GetActiveFeatureProperty reads index iMode+1 as the
    ''' requested value, so modes 1 to 4 select the four file and count columns.
    ''' </summary>
    Private BoringInfo() As String = New String() {"ボーリング連番", "電子納品情報ID", "電子柱状図ファイル名", "電子簡略柱状図ファイル名", "コア写真枚数", "ボーリング交換用データファイル名"}
    Private Const INDEX_FILE As String = "INDEX_D.XML" ' ボーリングINDEXファイルXML
    Public Const CORPIC_FILE As String = "COREPIC.XML" ' コア写真INDEXファイルXML
    Public Const REPORT_FILE As String = "REPORT.XML" ' 報告書INDEXファイルXML
    Public Const STLIST_FILE As String = "STLIST.PDF" ' 土質試験結果一覧表ファイル
    Public Const OTHR_FILE As String = "OTHRFLS.XML" ' その他INDEXファイルXML
    Private Const BORING_FILE As String = "BORING.XML" ' BORING XML
    Private xxxx As PromptSelectionResult

    ''' <summary>
    ''' Builds the submenu in display order and attaches it to the Entity RX class, so it is offered
    ''' on any entity's context menu. Any exception is swallowed, which leaves the menu unregistered
    ''' without notice.
    ''' </summary>
    Public Sub Init()
        Try

            _muiBoring = New MenuItem("ボーリング詳細情報") ' parent header popup menu
            _BoringLog = New MenuItem("電子柱状図")
            _sBoringLog = New MenuItem("電子簡略柱状図")
            _CorePict = New MenuItem(CPIC)
            _TestInfo = New MenuItem("試験情報他")
            _BoringExchangeDat = New MenuItem("ボーリング交換用データ")
            ' A MenuItem with empty text is used as the separator between the per-boring files and
            ' the report-level entries.
            _line = New MenuItem("") ' separator
            _Report = New MenuItem(REPT)
            _TestResultPreview = New MenuItem("土質試験結果一覧表")
            _OtherReports = New MenuItem(OREP)
            _IndexD_Xml = New MenuItem("業務管理ファイル")
            _Boring_Xml = New MenuItem("地質情報管理ファイル")

            _muiBoring.MenuItems.Add(_BoringLog)
            _muiBoring.MenuItems.Add(_sBoringLog)
            _muiBoring.MenuItems.Add(_CorePict)
            _muiBoring.MenuItems.Add(_TestInfo)
            _muiBoring.MenuItems.Add(_BoringExchangeDat)
            _muiBoring.MenuItems.Add(_line)
            _muiBoring.MenuItems.Add(_Report)
            _muiBoring.MenuItems.Add(_TestResultPreview)
            _muiBoring.MenuItems.Add(_OtherReports)
            _muiBoring.MenuItems.Add(_IndexD_Xml)
            _muiBoring.MenuItems.Add(_Boring_Xml)
            _acContextMenuBoring.MenuItems.Add(_muiBoring)

            ' Registration must use the same RXClass and extension object that Terminate passes,
            ' or the removal there will not match.
            Application.AddObjectContextMenuExtension(Autodesk.AutoCAD.Runtime.RXClass.GetClass(GetType(Entity)), _acContextMenuBoring)

        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the field after removal makes a second Terminate call do nothing.
    ''' </summary>
    Public Sub Terminate()
        If _acContextMenuBoring IsNot Nothing Then
            Application.RemoveObjectContextMenuExtension(Autodesk.AutoCAD.Runtime.RXClass.GetClass(GetType(Entity)), _acContextMenuBoring)
            _acContextMenuBoring = Nothing
        End If
    End Sub
    ''' <summary>
    ''' アクティブフィーチャを取得する  
    ''' 複数選択はエラー
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>プレビュー処理でもこの処理を噛ますことになる</remarks>
    Private Function GetFeatureSelection() As MgSelectionBase
        ' Returns the Map feature selection from the first pre-selected object whose entity type
        ' is neither 0 nor 1, or Nothing when there is none.
        Dim ID As DocumentCollection = Core.Application.DocumentManager ' ドキュメントコレクション
        Dim DW As Document = ID.MdiActiveDocument ' ドキュメント

        ' SelectImplied reads the objects the user had already picked before opening the context
        ' menu, so no prompt is shown.
        Dim psr As PromptSelectionResult = DW.Editor.SelectImplied

        'キャンセルの場合は何もしない
        If psr.Status = PromptStatus.Cancel Or psr.Status = PromptStatus.Error Then
            Return Nothing
        End If

        Dim sst As SelectionSet = psr.Value
        For Each obj As SelectedObject In sst
            Dim iEntityType As Integer = AcMapFeatureEntityService.GetEntityType(obj.ObjectId)
            ' Scanning stops at the first qualifying object, so with several qualifying objects
            ' only the first one's subentities are converted.
            If iEntityType <> 0 And 1 <> iEntityType Then
                Return AcMapFeatureEntityService.GetFeatures(obj.GetSubentities)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' メニュ表示直前の動作（ポップアップイベント） 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _acContextMenuBoring_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles _acContextMenuBoring.Popup
        ' The submenu is item 0 of the extension because Init adds exactly one top-level item.
        Dim cm As MenuItem = DirectCast(sender, ContextMenuExtension).MenuItems(0)
        Dim DL As DocumentLock = Core.Application.DocumentManager.MdiActiveDocument.LockDocument() ' ドキュメントロック

        Try
            Dim oLayers As MgLayerCollection = AcMapMap.GetCurrentMap.GetLayers ' レイヤコレクション
            Dim BoringList As New StringCollection ' ボーリング情報レイヤコレクション

            ' レイヤより必要なレイヤを抽出する
            ' ボーリング情報ポイントレイヤアイテムが無い場合は終了
            Dim i As Integer
            For i = 0 To oLayers.Count - 1
                ' Matching uses Contains, so any layer whose name includes "ボーリング情報" anywhere
                ' counts as a boring layer.
                If oLayers.Item(i).Name.Contains("ボーリング情報") Then BoringList.Add(oLayers.Item(i).Name)
            Next i

            ' ボーリング情報ポイントレイヤアイテムが無い場合は終了
            If BoringList.Count < 1 Then
                cm.Visible = False
                Exit Sub
            End If

            Dim msb As MgSelectionBase = Nothing    ' 選択セットベース
            Dim filter As String = ""               ' 選択セットでフィルタかけたクエリ（")"で始まる）
            Dim oLayer As MgLayerBase = Nothing     ' レイヤベースクラス
            Dim strFeatClassName As String = ""     ' フィーチャクラス名
            Dim strClassCode As String = ""         ' ボーリング種別コード付きクエリ
            ' 選択セットでフィルタがかけられた場所を指し示す，文字列("id=9990 OR "})の作成
            msb = GetFeatureSelection()
            If msb Is Nothing Then
                cm.Visible = False
            Else
                For k As Integer = 0 To BoringList.Count - 1
                    oLayer = oLayers.GetItem(BoringList(k))
                    strFeatClassName = oLayer.GetFeatureClassName
                    filter = msb.GenerateFilter(oLayer, strFeatClassName)
                    ' Filters from every boring layer are concatenated, so a feature selected on
                    ' two layers yields two "id=" terms and hides the menu below.
                    strClassCode &= filter
                Next
            End If

            If strClassCode = "" Then
                cm.Visible = False
            ElseIf Not strClassCode.Remove(strClassCode.LastIndexOf("id="), 3).Contains("id=") Then
                cm.Enabled = True
                cm.Visible = True

                ' コア写真データがあるなら，メニューを有効にする
                Dim DrawingCode As String = ""
                Dim PDFfnam_NoExt As String = ""
                Dim boringID As Integer
                ' Mode 3 reads "コア写真枚数" as an integer converted to text, so Val gives the photo
                ' count and a count of 0 or a missing column disables the core-photo item.
                Call GetActiveFeatureProperty(3, boringID, DrawingCode, PDFfnam_NoExt)
                If Val(DrawingCode) > 0 Then
                    _CorePict.Enabled = True
                Else
                    _CorePict.Enabled = False
                End If

            Else
                cm.Visible = False  ' 該当するマークした点が複数，あるいは全く選択されていないときにはメニュアイテムを表示しない
            End If
        Catch ex As System.Exception
            ' On any failure the submenu is disabled but keeps its previous visibility.
            cm.Enabled = False
        Finally
            ' The lock taken at the start is released in Finally, so an early Exit Sub still
            ' disposes it.
            DL.Dispose()

        End Try
        Exit Sub

    End Sub

    ''' <summary>
    ''' 柱状図表示処理
    ''' </summary>
    ''' <param name="Sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _BoringLog_OnClick(ByVal Sender As Object, ByVal e As EventArgs) Handles _BoringLog.Click
        Dim bd As String = ""
        Dim path As String = ""
        Dim id As Integer
        ' Mode 1 returns "電子柱状図ファイル名" in bd and the layer suffix in path. GetFilePath then
        ' resolves the delivery root, and the log file lives under BORING\LOG.
        Call GetActiveFeatureProperty(1, id, bd, path)
        Dim bf As String = GetFilePath(id, path)
        bf = JoinFilePath(bf, BORING & LOG & "\" & bd)
        DoChkFileExist(bf, True, True)
    End Sub

    ''簡略柱状図表示処理
    Private Sub _sBoringLog_OnClick(ByVal Sender As Object, ByVal e As EventArgs) Handles _sBoringLog.Click
        Dim bd As String = ""
        Dim path As String = ""
        Dim id As Integer
        ' Mode 2 returns "電子簡略柱状図ファイル名", which is looked up under BORING\DRA.
        Call GetActiveFeatureProperty(2, id, bd, path)
        Dim bf As String = GetFilePath(id, path)
        bf = JoinFilePath(bf, BORING & DRA & "\" & bd)
        DoChkFileExist(bf, True, True)
    End Sub

    ''' <summary>
    ''' コア写真一覧表示処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _CorePict_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _CorePict.Click
        'コア写真一覧作成
        Dim id As Integer
        Dim boringNo As Integer
        Dim CorePicture As String = ""
        Dim Path As String = ""
        ' Mode 3 also fills boringNo from "ボーリング連番". The photo count that arrives in CorePicture
        ' is not used here, because the list is driven by COREPIC.XML.
        Call GetActiveFeatureProperty(3, id, CorePicture, Path, boringNo)

        Try
            Dim sPath As String                                     ' フルパス付きコア写真一覧ファイル名
            sPath = GetFilePath(id, Path)

            ' Builds root + "BORING\PIC\COREPIC.XML"; an empty root from a failed lookup still
            ' yields a relative path that DoChkFileExist is left to reject.
            sPath = JoinFilePath(sPath, BORING & PIC & "\" & CORPIC_FILE)
            If Not DoChkFileExist(sPath, False, True) Then Exit Sub       ' ファイル存在確認

            ' ShowListForm is configured through shared properties before the instance is created;
            ' CurrentCom tells the form which list this is.
            ShowListForm.CurrentCom = CPIC                          ' コマンド名設定
            ShowListForm.CurrentFile = sPath                        ' データファイル名設定
            ' The boring serial number is passed here, while the report and other-report lists
            ' pass -1 instead.
            ShowListForm.CurrentId = boringNo                       ' コマンドにより処理の違いがあるため設定

            Dim frm As New ShowListForm()
            ShowModalDialog(frm)

            SetActiveForm(frm.Text)
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub _Testinfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _TestInfo.Click
        '表示処理
        Dim DrawingCode As String = ""
        Dim PDFfnam_NoExt As String = ""
        Dim sFilePath As String = ""
        Dim id As Integer
        ' Mode 4 returns "ボーリング交換用データファイル名", the same column used by the exchange-data item. The
        ' file under BORING\DATA is passed to TestInfoForm instead of being opened directly.
        Call GetActiveFeatureProperty(4, id, DrawingCode, PDFfnam_NoExt)
        Try
            sFilePath = GetFilePath(id, PDFfnam_NoExt)
            sFilePath = JoinFilePath(sFilePath, BORING & DATA & "\" & DrawingCode)
            If Not DoChkFileExist(sFilePath, False, True) Then Exit Sub       ' ファイル存在確認

            TestInfoForm.CurrentFile = sFilePath
            Dim frm As New TestInfoForm()
            ShowModalDialog(frm)
            Call SetActiveForm(frm.Text)
        Catch ex As System.Exception
        End Try
    End Sub

    ''ボーリング交換用データ
    Private Sub _BoringExchangeDat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _BoringExchangeDat.Click
        Dim sBFileName As String = ""
        Dim path As String = ""
        Dim id As Integer
        ' Same mode-4 lookup as the test-info item, but the file is handed straight to
        ' DoChkFileExist.
        Call GetActiveFeatureProperty(4, id, sBFileName, path)
        Try
            Dim bf As String = GetFilePath(id, path)
            bf = JoinFilePath(bf, BORING & DATA & "\" & sBFileName)
            DoChkFileExist(bf, True, True)
        Catch ex As System.Exception
        End Try

    End Sub

    ''作成した報告書一覧
    Private Sub _Report_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Report.Click
        '報告書リストファイル読込
        Dim id As Integer
        Dim DrawingCode As String = ""
        Dim PDFfnam_NoExt As String = ""
        ' Mode 0 sets only the ID and layer suffix; the report index is INDEX_D.XML at the
        ' delivery root.
        Call GetActiveFeatureProperty(0, id, DrawingCode, PDFfnam_NoExt)
        Try
            Dim sPath As String                                     ' フルパス付きファイル名
            sPath = GetFilePath(id, PDFfnam_NoExt)
            sPath = JoinFilePath(sPath, INDEX_FILE)
            If Not DoChkFileExist(sPath, False, True) Then Exit Sub       ' ファイル存在確認

            ShowListForm.CurrentCom = REPT                          ' コマンド名設定
            ShowListForm.CurrentFile = sPath                        ' データファイル名設定
            ' -1 marks that no particular boring applies to the report list.
            ShowListForm.CurrentId = -1                             ' コマンドにより処理の違いがあるため設定

            Dim frm As New ShowListForm()
            ShowModalDialog(frm)

            SetActiveForm(frm.Text)
        Catch ex As System.Exception
        End Try
        Exit Sub
    End Sub

    ''サンプリング位置及び試験名一覧    バイナリなのでプレビュー
    Private Sub _TestResultPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _TestResultPreview.Click
        'PDFをプレビュー．
        Dim bd As String = ""
        Dim path As String = ""
        Dim id As Integer
        ' In this call path receives the unused mode-0 property and bd receives the layer suffix,
        ' so bd is what GetFilePath needs.
        Call GetActiveFeatureProperty(0, id, path, bd)
        Dim bf As String = GetFilePath(id, bd)
        ' The soil test result list is a fixed PDF name under BORING\TEST, the same for every
        ' boring.
        bf = JoinFilePath(bf, BORING & TEST & "\" & STLIST_FILE)
        DoChkFileExist(bf, True, True)
    End Sub

    ''その他の地質・土質試験成果一覧表
    Private Sub _OtherReports_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _OtherReports.Click
        'その他ファイルリストファイル読込
        Dim id As Integer
        Dim DrawingCode As String = ""
        Dim PDFfnam_NoExt As String = ""
        Call GetActiveFeatureProperty(0, id, DrawingCode, PDFfnam_NoExt)
        Try
            Dim sPath As String                                     ' フルパス付きファイル名
            sPath = GetFilePath(id, PDFfnam_NoExt)
            ' The index of other survey results lives under BORING\OTHRS as OTHRFLS.XML.
            sPath = JoinFilePath(sPath, BORING & OTHRS & "\" & OTHR_FILE)
            If Not DoChkFileExist(sPath, False, True) Then Exit Sub       ' ファイル存在確認

            ShowListForm.CurrentCom = OREP                          ' コマンド名設定
            ShowListForm.CurrentFile = sPath                        ' データファイル名設定
            ShowListForm.CurrentId = -1                             ' コマンドにより処理の違いがあるため新規設定

            Dim frm As New ShowListForm()
            ShowModalDialog(frm)

            SetActiveForm(frm.Text)
        Catch ex As System.Exception
        End Try
        Exit Sub
    End Sub

    ''INDEX_D.XML
    Private Sub _IndexD_Xml_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _IndexD_Xml.Click
        Dim bd As String = ""
        Dim path As String = ""
        Dim id As Integer
        Call GetActiveFeatureProperty(0, id, path, bd)
        Try
            ' The index file is joined to the delivery root with a leading separator, unlike the
            ' report handler.
            DoChkFileExist(JoinFilePath(GetFilePath(id, bd), "\" & INDEX_FILE), True, True)
        Catch ex As System.Exception
        End Try

    End Sub

    ''BORING.XML
    Private Sub _Boring_Xml_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Boring_Xml.Click
        Dim bd As String = ""
        Dim path As String = ""
        Dim id As Integer
        Call GetActiveFeatureProperty(0, id, path, bd)
        Try
            ' The geology management file sits directly in the BORING folder of the delivery root.
            DoChkFileExist(JoinFilePath(GetFilePath(id, bd), BORING & "\" & BORING_FILE), True, True)
        Catch ex As System.Exception
        End Try

    End Sub

    ''' <summary>
    ''' IDからパスを取得する
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="sClassCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFilePath(ByVal id As Integer, ByVal sClassCode As String) As String
        ' Returns the "path" attribute of the row whose id matches, or an empty string when the
        ' layer is missing, no row matches or the query fails.
        Dim ret As String = ""  ' 戻り値

        Dim DL As DocumentLock = Core.Application.DocumentManager.MdiActiveDocument.LockDocument() ' ドキュメントロック
        Try
            Dim map As AcMapMap = AcMapMap.GetCurrentMap    ' 現在のマップ
            Dim FS As MgFeatureService = DirectCast(AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService) ' フィーチャーサービス

            ' The suffix taken from the boring layer name selects the paired delivery layer. For
            ' example, a boring layer "ボーリング情報X" gives suffix "X" and so "電子納品情報X".
            Dim oLayer As MgLayerBase = map.GetLayers.GetItem("電子納品情報" & sClassCode) ' レイヤデータベースより目的レイヤオブジェクト取得
            Dim strFeatClassName As String = oLayer.GetFeatureClassName                     ' フィーチャークラス
            Dim foq As New MgFeatureQueryOptions()
            ' With id 12 the filter text is "id = 12", applied to the delivery layer's own feature
            ' class.
            foq.SetFilter("id = " & id)
            Dim fr As MgFeatureReader = FS.SelectFeatures(New MgResourceIdentifier(oLayer.GetFeatureSourceId), strFeatClassName, foq)

            Dim sPath As String = ""
            While fr.ReadNext()
                id = fr.GetInt32("id")

                ' If several rows match, the last one read wins.
                sPath = fr.GetString("path")
            End While
            ' The reader is closed before the lock is released in Finally.
            fr.Close()
            ret = sPath
        Catch ex As System.Exception
        Finally
            DL.Dispose()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' クリックされたアクティブフィーチャの情報取得する
    ''' </summary>
    ''' <param name="id">ボーリングID(取得情報)</param>
    ''' <param name="sProp">プロパティ値(取得情報)</param>
    ''' <param name="sClassCode"></param>
    ''' <returns>True: 成功，　False: 失敗</returns>
    ''' <remarks></remarks>
    Private Function GetActiveFeatureProperty(ByVal iMode As Integer,
            ByRef id As Integer,
            ByRef sProp As String,
            Optional ByRef sClassCode As String = "",
            Optional ByRef sProp1 As Integer = -1) As Boolean
        'result
        Dim ret As Boolean
        Dim iNo As Integer
        ' The lock covers both the selection filter and the feature query.
        Dim DL As DocumentLock = Core.Application.DocumentManager.MdiActiveDocument.LockDocument() ' ドキュメントロック
        Try
            Dim map As AcMapMap = AcMapMap.GetCurrentMap    ' 現在のマップ
            Dim FS As MgFeatureService = DirectCast(AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService) ' フィーチャーサービス
            Dim oLayers As MgLayerCollection = map.GetLayers    ' レイヤコレクション
            Dim BoringList As New StringCollection              ' ボーリング情報レイヤコレクション

            ' レイヤより必要なレイヤを抽出する
            ' ボーリング情報ポイントレイヤアイテムが無い場合は終了
            For iNo = 0 To oLayers.Count - 1
                If oLayers.Item(iNo).Name.Contains("ボーリング情報") Then BoringList.Add(oLayers.Item(iNo).Name)
            Next iNo

            ' ボーリング情報ポイントレイヤアイテムが無い場合は終了
            If BoringList.Count < 1 Then Exit Try

            Dim oLayer As MgLayerBase = Nothing             ' レイヤベースクラス
            Dim strFeatClassName As String = ""             ' フィーチャクラス名
            Dim bExistRecord As Boolean = False             ' 有効なレコードがあるか否か
            Dim strClassCode As String = ""                 ' ボーリング種別コード付きクエリ

            ' 選択セットでフィルタがかけられた場所を指し示す，文字列("id=9990 OR "})の作成
            Dim msb As MgSelectionBase = GetFeatureSelection()

            If msb Is Nothing Then
                bExistRecord = False
            Else
                ' Unlike Popup, this loop stops at the first boring layer whose filter is
                ' non-empty, so that layer alone is queried.
                For iNo = 0 To BoringList.Count - 1
                    oLayer = oLayers.GetItem(BoringList(iNo))
                    strFeatClassName = oLayer.GetFeatureClassName
                    strClassCode = msb.GenerateFilter(oLayer, strFeatClassName)
                    ' 抽出条件があれば
                    If strClassCode <> "" Then
                        ' Strips the marker text from the layer name, leaving only the suffix that
                        ' GetFilePath prefixes with "電子納品情報".
                        sClassCode = BoringList(iNo).Replace("ボーリング情報", "")
                        bExistRecord = True
                        Exit For
                    End If
                Next
            End If

            If bExistRecord Then
                Dim foq As New MgFeatureQueryOptions()      ' フィーチャークエリーオプション       
                foq.SetFilter(strClassCode)
                Dim fr As MgFeatureReader = FS.SelectFeatures(New MgResourceIdentifier(oLayer.GetFeatureSourceId), strFeatClassName, foq)
                Dim AllProperty As New StringCollection
                ' Property names are collected first so that each column is read only if this
                ' layer's class actually defines it.
                For iNo = 0 To fr.GetPropertyCount - 1
                    AllProperty.Add(fr.GetPropertyName(iNo))
                Next

                ' BoringInfo has six entries, so iMode must stay between 0 and 4.
                Dim sPropName As String = BoringInfo(iMode + 1)
                While fr.ReadNext()
                    ' Each row overwrites the out values, so with several matched rows the last
                    ' row's values are returned.
                    If AllProperty.Contains(BoringInfo(0)) Then
                        sProp1 = fr.GetInt32(BoringInfo(0))
                    End If
                    If AllProperty.Contains(BoringInfo(1)) Then
                        id = fr.GetInt32(BoringInfo(1))
                    End If

                    ' プロパティ名の追加 
                    If iMode = 3 And AllProperty.Contains(sPropName) Then
                        ' Mode 3 reads the photo count as Int32 and returns it as text, because
                        ' sProp is a string.
                        sProp = CStr(fr.GetInt32(sPropName))
                    ElseIf iMode > 0 And AllProperty.Contains(sPropName) Then
                        ' Mode 0 falls through both branches, so sProp keeps whatever the caller
                        ' passed in.
                        sProp = fr.GetString(sPropName)
                    End If
                End While
                fr.Close()

                ret = True
            Else
                ret = False
            End If

        Catch ex As System.Exception
            ret = False
        Finally
            ' Released in Finally so the document is unlocked on every path, including Exit Try
            ' and exceptions.
            DL.Dispose()
        End Try

        Return ret
    End Function
End Class
