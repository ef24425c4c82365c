' Handles the settings form's tabs, menus and output buttons. Choosing the template folder, the
' management-standard file or the import folder stores the choice in INITIALFILENAME. It adds one
' to DataSetFlag the first time that value goes from empty to set, and once DataSetFlag exceeds 4
' it reveals tab pages 2 and 3 through _tabPageManager. Selecting the tab at position 1 sets the
' work-type radio buttons from TaisyouKoushuCode and copies the path boxes into INITIALFILENAME.
' Other handlers delete the temporary settings file, show the version dialog and PDF help, zoom to
' the design surface, and write a heat-map image or a CSV of grid points.
Imports System.IO                                           'StreamReader/StreamWriter を使用するために必要
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application

Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices.CivilDocument
Partial Public Class frmSetting
    Inherits System.Windows.Forms.Form

    '2021/10/20

    '2022/01/26
    '2022/03/22
    '2022/03/28
    '2022/05/28


    '2021/10/20
    Private Sub TabControl1_Selected(sender As Object, e As TabControlEventArgs) Handles TabControl1.Selected
        ' TabPageIndex is the page's current position in the control, and TabPageManager rebuilds
        ' the page list when pages are hidden, so position 1 need not be the same page in every
        ' session state.
        If e.TabPageIndex.ToString() = "1" Then
            ' A code with no matching case leaves every radio button as it was.
            Select Case TaisyouKoushuCode
                Case "01"
                    rdo_DoroDrilling.Checked = True

                Case "02"
                    rdo_DoroEmbankment.Checked = True

                Case "11"
                    rdo_KasenDrilling.Checked = True

                Case "12"
                    rdo_KasenEmbankmentLow.Checked = True

                Case "13"
                    rdo_KasenEmbankmentHigh.Checked = True

            End Select

            txtTemplateFile.Text = TemplateFilename     'テンプレートファイル名を表示
            ' The value is copied from the text box into INITIALFILENAME, not shown in it; the
            ' template file name and legend INI name go the other way, from the variables into the
            ' boxes.
            INITIALFILENAME.TemplateFolder = txtTemplateFolder.Text     'テンプレートファイルを格納しているフォルダ名を表示
            txtLegendTableIni.Text = LegendTabalesINIFileName 'Legendテーブル


            INITIALFILENAME.LegendTabalesINIFileName = LegendTabalesINIFileName
            INITIALFILENAME.ImportFolder = txtImportFolder.Text
            INITIALFILENAME.ExportFolder = txtExportFolder.Text


            ' The text box wins here: whatever it holds overwrites both KanrichiINIFileName and
            ' the stored INITIALFILENAME value, even if it is empty.
            KanrichiINIFileName = txtKanriKijunFile.Text

            INITIALFILENAME.KanrichiINIFileName = KanrichiINIFileName


        End If



    End Sub


    '2021/10/20
    'テンプレートフォルダ設定
    Private Sub btnXLSXTemplate_Click(sender As Object, e As EventArgs) Handles btnXLSXTemplate.Click
        'テンプレートフォルダの設定（必要なテンプレートは下記の3つのエクセルファイル）
        '　表紙_まとめヘッダー欄.xlsx」
        '　平場_測定表.xlsx」 「法面_測定表.xlsx」
        Dim Dmes As String
        Dmes = "テンプレートファイルを格納しているフォルダを指定してください"
        ' An empty result is treated as a cancel by the Else branch below, which puts the
        ' previously stored folder back into the box.
        txtTemplateFolder.Text = FolderSelectDialog(Dmes, txtTemplateFolder.Text)


        If Me.txtTemplateFolder.Text <> "" Then
            'テンプレートフォルダに変更があったか？
            If INITIALFILENAME.TemplateFolder <> Me.txtTemplateFolder.Text Then
                ' DataSetFlag only grows when the stored value was empty, so choosing a different
                ' folder later does not count the same setting twice.
                If INITIALFILENAME.TemplateFolder = "" Then
                    DataSetFlag = DataSetFlag + 1
                End If

                INITIALFILENAME.TemplateFolder = Me.txtTemplateFolder.Text
            End If

            Select Case TaisyouKoushuCode
                Case "01"
                    rdo_DoroDrilling.Checked = True

                Case "02"
                    rdo_DoroEmbankment.Checked = True

                Case "11"
                    rdo_KasenDrilling.Checked = True

                Case "12"
                    rdo_KasenEmbankmentLow.Checked = True

                Case "13"
                    rdo_KasenEmbankmentHigh.Checked = True

            End Select


            ' ChangeTabPageVisible indexes by construction order and returns early for pages
            ' already shown, so repeating this after the threshold is reached does nothing more.
            If DataSetFlag > 4 Then       ' Check@=5で最後のチェック
                _tabPageManager.ChangeTabPageVisible(2, True)       'index = 2は対象表スタイル設定
                _tabPageManager.ChangeTabPageVisible(3, True)       'index = 3は管理基準設定
            End If

        Else            '設定をキャンセルした時の処理
            txtTemplateFolder.Text = INITIALFILENAME.TemplateFolder
        End If
    End Sub

    '2021/10/20
    '管理基準設定ボタン　クリック動作
    Private Sub btnKanriKijunFile_Click(sender As Object, e As EventArgs) Handles btnKanriKijunFile.Click

        '管理基準設定ファイルの設定（下記ファイルの設定）
        '　管理基準値.txt

        Dim StrFilter As String
        Dim Dmes As String
        StrFilter = "管理基準設定ファイル|*.txt|すべてのファイル|*.*"
        Dmes = "管理基準値設定ファイルを設定してください"
        ' An empty return is handled like the folder pickers: the Else branch restores the stored
        ' file name.
        txtKanriKijunFile.Text = FileDIalog(0, txtKanriKijunFile.Text, StrFilter, Dmes)
        If Me.txtKanriKijunFile.Text <> "" Then
            '管理基準設定ファイル(iniファイル)に変更があったか？
            If INITIALFILENAME.KanrichiINIFileName <> Me.txtKanriKijunFile.Text Then
                If INITIALFILENAME.KanrichiINIFileName = "" Then
                    DataSetFlag = DataSetFlag + 1
                End If
                INITIALFILENAME.KanrichiINIFileName = Me.txtKanriKijunFile.Text
                KanrichiINIFileName = txtKanriKijunFile.Text

                ' The standard values are reloaded only when the file name actually changes;
                ' picking the same file again does not reread it.
                Call ReadKanriKijun()
            End If       '条件チェック

            If DataSetFlag > 4 Then       ' Check@=5で最後のチェック
                _tabPageManager.ChangeTabPageVisible(2, True)       'index = 2は対象表スタイル設定
                _tabPageManager.ChangeTabPageVisible(3, True)       'index = 3は管理基準設定
            End If

        Else            '設定をキャンセルした時の処理
            txtKanriKijunFile.Text = INITIALFILENAME.KanrichiINIFileName
        End If

    End Sub

    ''' <summary>
    ''' Same empty-means-cancel and count-once pattern as the template folder, for the import folder
    ''' only.
    ''' </summary>
    Private Sub btnDataFolder_Click(sender As Object, e As EventArgs) Handles btnImportDataFolder.Click
        'データフォルダ

        txtImportFolder.Text = FolderSelectDialog("読み込むフォルダを指定してください", txtImportFolder.Text)

        If Me.txtImportFolder.Text <> "" Then
            '変更があったかどうかのチェック
            If INITIALFILENAME.ImportFolder <> Me.txtImportFolder.Text Then
                If INITIALFILENAME.ImportFolder = "" Then
                    DataSetFlag = DataSetFlag + 1
                End If
                INITIALFILENAME.ImportFolder = Me.txtImportFolder.Text
            End If
            If DataSetFlag > 4 Then       ' Check@=5で最後のチェック
                _tabPageManager.ChangeTabPageVisible(2, True)       'index = 2は対象表スタイル設定
                _tabPageManager.ChangeTabPageVisible(3, True)       'index = 3は管理基準設定
            End If
        Else
            txtImportFolder.Text = INITIALFILENAME.ImportFolder
        End If
    End Sub


    Private Sub 一時保管ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 一時保管ToolStripMenuItem.Click
        '----------------------------------- '設定値を格納している　"Degigata.tmp"を削除する
        Dim SettingTmpFile As String
        ' GetTempPath returns a path ending in a directory separator, so appending the file name
        ' directly forms a full path.
        SettingTmpFile = System.IO.Path.GetTempPath()

        If System.IO.File.Exists(SettingTmpFile & "Degigata.tmp") = True Then
            System.IO.File.Delete(SettingTmpFile & "Degigata.tmp")
            ShowAlertDialog("Templateファイル Degigata.tmp を削除しました。")
        Else
            'ファイルが存在しないときは、その他の処理
            ShowAlertDialog("Templateファイルはありません。")
        End If

    End Sub

    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem3.Click
        ' Index 0 is the first page in construction order, whatever its current position.
        _tabPageManager.ChangeTabPageVisible(0, True)
    End Sub


    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        'CheckBox1 Click
        INITIALFILENAME.CsvOutput = CheckBox1.Checked       'CSV出力フラグ
    End Sub

    '2022/01/26
    Private Sub バージョン情報ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles バージョン情報ToolStripMenuItem.Click

        Dim frm As New frmVersion()

        ' AutoCAD's ShowModalDialog shows the version form modally, owned by the AutoCAD main
        ' window.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm)


    End Sub

    Private Sub ヘルプ表示ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ヘルプ表示ToolStripMenuItem.Click

        Dim p As New System.Diagnostics.ProcessStartInfo
        'プロセス起動を行うProcessオブジェクトを作成する
        Dim pcs As New System.Diagnostics.Process
        'アプリケーションの情報を設定する
        p.CreateNoWindow = False
        p.WindowStyle = ProcessWindowStyle.Normal
        Dim A_Start As String
        Dim A_End As String
        Dim Extent As String
        'アプリケーションエクステンション
        '非常に重要なセパレータである"."を含む
        Extent = ".pdf"

        Dim HelpMenu As String
        HelpMenu = "操作説明書"

        Dim args As New ArrayList()
        Dim Assm As Reflection.Assembly

        Assm = Reflection.Assembly.GetExecutingAssembly     '実行中のアセンブリファイル名を取得
        A_Start = Assm.Location

        Dim DirectoryPath() As String
        ' The assembly path is cut at the first occurrence of "Contents", e.g.
        ' X\Contents\Win\a.dll gives X\, so the help file becomes X\Contents\操作説明書.pdf; a path
        ' without "Contents" leaves the whole DLL path in DirectoryPath(0).
        DirectoryPath = Split(A_Start, "Contents")
        A_End = DirectoryPath(0)
        HelpFileName = A_End & "Contents\" & HelpMenu & Extent 'ヘルプファイルのファイル名を設定

        ' Only InvalidOperationException is caught, so other exceptions from Start leave this
        ' handler. When the viewer starts, the handler returns without waiting for the viewer to
        ' close.
        Try         'ヘルプファイルを開く
            With p
                'ヘルプファイルのパスを指定する
                .FileName = HelpFileName
            End With
            'アプリケーションの情報を設定する
            pcs.StartInfo = p
            'アプリケーションを起動する

            If pcs.Start() Then
                '起動したプロセスの参照を解放する（終了は待機しない）
                pcs.Dispose()
            Else
                'アプリケーションの起動に失敗した時の処理
            End If
            'InvalidOperationExceptionが発生した時
        Catch ioe As InvalidOperationException

        End Try


    End Sub

    Private Sub ZoomToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZoomToolStripMenuItem.Click

    End Sub


    Private Sub 選択表示ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 選択表示ToolStripMenuItem.Click

        ' The three strings are queued to the active document in order: plan view of the current
        ' UCS, a visual style, then zoom extents; the trailing space in each acts as Enter.
        Dim Doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

        '                   ※最初に正面に表示
        Doc.SendStringToExecute("._Plan c ", True, False, True) '平面表示（カレントUCS)
        Doc.SendStringToExecute(".-VISUALSTYLES c 2 ", True, False, True)
        Doc.SendStringToExecute("._zoom e ", True, False, True)

        ' 2022/01/28 

        Dim SurfaceDataList As SURFACELISTINFO
        SurfaceDataList = DKanri.GetSurfaceData()

        Dim Sno As Integer
        Dim Bx1 As Point3d
        Dim By1 As Point3d
        Dim BasePt As Point3d

        ' The first surface whose name equals txtDesignSurface wins; if none matches, Bx1 and By1
        ' stay at the Point3d default (0,0,0) and Zoom is given that point as both corners.
        For Sno = 0 To SurfaceDataList.SurfaceDataNo - 1
            If SurfaceDataList.SurfaceData(Sno).SurfaceName = txtDesignSurface.Text Then
                Bx1 = New Point3d(SurfaceDataList.SurfaceData(Sno).GxMin, SurfaceDataList.SurfaceData(Sno).GyMin, 0)
                By1 = New Point3d(SurfaceDataList.SurfaceData(Sno).GxMax, SurfaceDataList.SurfaceData(Sno).GyMax, 0)
                BasePt = New Point3d(SurfaceDataList.SurfaceData(Sno).Gx, SurfaceDataList.SurfaceData(Sno).Gy, 0)
                Exit For
            End If
        Next
        ' Zooms to the matched surface's extents with factor 1.2, before the user is asked to pick
        ' the area to isolate.
        acadcls.Zoom(Bx1, By1, New Point3d, 1.2)

        ShowAlertDialog("表示したい範囲を指定して、enterを押してください。")
        acadcls.Send_ISOLATEOBJECTS()       'オブジェクトを表示するコマンドを実行する

        Doc = Nothing
        SurfaceDataList = Nothing
        Bx1 = Nothing
        By1 = Nothing
        BasePt = Nothing

    End Sub

    Private Sub 設計サーフェスzoomToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 設計サーフェスzoomToolStripMenuItem.Click

        Dim SurfaceDataList As SURFACELISTINFO
        SurfaceDataList = DKanri.GetSurfaceData()

        Dim Sno As Integer
        Dim Bx1 As Point3d
        Dim By1 As Point3d
        Dim BasePt As Point3d

        ' Same lookup as the selective display handler, but the zoom below uses 1.01075 instead of
        ' 1.2 and nothing is isolated.
        For Sno = 0 To SurfaceDataList.SurfaceDataNo - 1
            If SurfaceDataList.SurfaceData(Sno).SurfaceName = txtDesignSurface.Text Then
                Bx1 = New Point3d(SurfaceDataList.SurfaceData(Sno).GxMin, SurfaceDataList.SurfaceData(Sno).GyMin, 0)
                By1 = New Point3d(SurfaceDataList.SurfaceData(Sno).GxMax, SurfaceDataList.SurfaceData(Sno).GyMax, 0)
                BasePt = New Point3d(SurfaceDataList.SurfaceData(Sno).Gx, SurfaceDataList.SurfaceData(Sno).Gy, 0)
                Exit For
            End If

        Next

        acadcls.Zoom(Bx1, By1, New Point3d, 1.01075)
        SurfaceDataList = Nothing
        Bx1 = Nothing
        By1 = Nothing
        BasePt = Nothing
    End Sub

    ''' <summary>
    ''' The menu item and the image button share this handler.
    ''' </summary>
    Private Sub イメージ出力ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles イメージ出力ToolStripMenuItem.Click, btn_MakeImage.Click
        Call OutputHeatMap()
    End Sub



    Private Sub txtPointXloudSurface_TextChanged(sender As Object, e As EventArgs) Handles txtPointXloudSurface.TextChanged

    End Sub

    Private Sub btn_MakeCSV_Click(sender As Object, e As EventArgs) Handles btn_MakeCSV.Click
        '　input:なし　return なし
        '　詳細　CSV出力
        'PointObjectをCSVファイルに出力する
        'TINで格子状点群データを作成して出力する

        Dim Meas As Boolean

        Dim CogoFlag As Boolean
        Dim MaxPointNo As Integer     '基準サーフェスの点群数
        Dim TinSurface As SURFACELISTINFO.SURFACEDATADEF        'TINサーフェス
        Dim NewTinSurface As SURFACELISTINFO
        ' An empty SurfaceName from GetTinSurface means no measurement surface was found, and the
        ' export stops before any point is created.
        TinSurface = GetTinSurface()                    '計測TINサーフェスのデータを取得

        NewTinSurface = GetGridDoryoSurface()        '格子状点群データの数を取得

        If TinSurface.SurfaceName = "" Then
            ShowAlertDialog("計測サーフェスが見つかりませんでした。")
            Exit Sub
        Else

            ' Count of Cogo points before any grid generation; each generation is judged a failure
            ' when the count afterwards still equals this baseline, and the whole export stops.
            MaxPointNo = DKanri.GetCogoSum()                    'Cogoの数を取得
            Dim PointCollection As CogoPointCollection
            PointCollection = DKanri.GetCogoAllObjects()        '全てのPointCollectionをコレクトし、Objectidの配列を作成

            ' Records the points that existed before generation; this array is the pre-existing
            ' set given to CogoRetainPoint, DeleteCogo and CogoExportCSV. Its upper bound is
            ' Count, so one more slot than there are points exists and keeps the default ObjectId.
            Dim IDCollection(PointCollection.Count) As ObjectId
            Dim Pos As Integer
            Pos = 0

            For Each ID As ObjectId In PointCollection
                IDCollection(Pos) = ID
                Pos = Pos + 1
            Next


            Dim CSVFolderFile As String
            CSVFolderFile = txtExportFolder.Text & "\出来形評価用データ.csv"
            Dim bOutport As Boolean
            bOutport = True

            Dim GridAcadCls As ACADVBDotNetCls    '2022/04/14
            GridAcadCls = New ACADVBDotNetCls()
            Dim i As Integer
            Dim IDCollection2(0) As ObjectId
            ' Each grid surface is handled in two passes over its own extents: points are
            ' generated on the grid surface, retained and deleted, then generated again on the
            ' measurement surface, exported and deleted.
            For i = 0 To NewTinSurface.SurfaceDataNo - 1
                IDCollection2(0) = NewTinSurface.SurfaceData(i).SurfaceID
                'VB.netでメソッドを呼び出す時には、変数や配列を経由しないと"オブジェクト変数または With 変数が設定されていません"とエラーメッセージが表示される
                Autodesk.AutoCAD.Internal.Utils.SelectObjects(IDCollection2)

                GridAcadCls.SetCreatePointOnGrid(NewTinSurface.SurfaceData(i).GxMin, NewTinSurface.SurfaceData(i).GyMin, NewTinSurface.SurfaceData(i).GzMin, NewTinSurface.SurfaceData(i).GxMax, NewTinSurface.SurfaceData(i).GyMax, NewTinSurface.SurfaceData(i).GzMax, True)
                ' GridInterval is the spacing in drawing units passed to the grid point generator
                ' for both passes.
                GridAcadCls.CreatePointOnGrid(GridInterval)
                Dim Count2 As Integer
                Count2 = DKanri.GetCogoSum()
                If MaxPointNo = Count2 Then         'Cogo数が増えていなければ、作成出来なかったとみなす
                    ShowAlertDialog("ポイントデータが作成されませんでした。" & vbCr & vbCr &
                                        "もう一度[計測データ出力]ボタンを押下してください。")
                    Exit Sub
                End If

                DKanri.CogoRetainPoint(IDCollection)         'インポート時の数を引いて、新規に生成されたCogoだけ残し、割合に指定した個数分に間引く

                Meas = DKanri.DeleteCogo(IDCollection)
                If Meas = False Then
                    ShowAlertDialog("ポイントデータ削除に失敗しました。")
                End If

                IDCollection2(0) = TinSurface.SurfaceID                     '計測サーフェス
                Autodesk.AutoCAD.Internal.Utils.SelectObjects(IDCollection2)
                GridAcadCls.SetCreatePointOnGrid(NewTinSurface.SurfaceData(i).GxMin, NewTinSurface.SurfaceData(i).GyMin, NewTinSurface.SurfaceData(i).GzMin, NewTinSurface.SurfaceData(i).GxMax, NewTinSurface.SurfaceData(i).GyMax, NewTinSurface.SurfaceData(i).GzMax, True)
                GridAcadCls.CreatePointOnGrid(GridInterval)
                Count2 = DKanri.GetCogoSum()
                If MaxPointNo = Count2 Then         'Cogo数が増えていなければ、作成出来なかったとみなす
                    ShowAlertDialog("ポイントデータが作成されませんでした。" & vbCr & vbCr &
                                    "もう一度[計測データ出力]ボタンを押下してください。")
                    Exit Sub
                End If


                ' The export bound is the full measurement surface extent, while generation used
                ' only the current grid surface's extent.
                Call DKanri.SetCogoExportCSVBound(TinSurface.GxMin, TinSurface.GyMin, TinSurface.GzMin, TinSurface.GxMax, TinSurface.GyMax, TinSurface.GzMax, True)
                CogoFlag = DKanri.CogoExportCSV(IDCollection, CSVFolderFile, bOutport)        '基準TINサーフェスと交差する格子状点群データを出力

                Meas = DKanri.DeleteCogo(IDCollection)
                If Meas = False Then
                    ShowAlertDialog("ポイントデータ削除に失敗しました。")
                End If

                If CogoFlag = False Then         'データがなくなった時は全てデータが出力されたのでフラグをFalseにして抜けている）
                    Exit For
                End If
                ' bOutport is True only for the first export call and False for every later
                ' surface.
                bOutport = False

            Next

            ' With zero grid surfaces the loop never runs, CogoFlag stays False and the failure
            ' message shows; a later pass that returns False also ends here with the failure
            ' message, even if earlier passes exported.
            If CogoFlag = True Then
                ShowAlertDialog("計測データを出力しました。")
            Else
                ShowAlertDialog("計測データは出力できませんでした。")
            End If

        End If

    End Sub

    Private Sub OutputHeatMap()
        Dim FolderAndFile As String
        Dim IsSetPreviewImage As Boolean
        ' A fixed file name inside the export folder. An empty folder box puts it at the root.
        FolderAndFile = txtExportFolder.Text & Path.DirectorySeparatorChar & "ヒートマップ.jpg"

        ' The message depends only on CreatePreviewImage's Boolean result.
        IsSetPreviewImage = DKanri.CreatePreviewImage(FolderAndFile)
        If IsSetPreviewImage Then
            ShowAlertDialog("イメージファイルを出力しました。")
        Else
            ShowAlertDialog("イメージファイルに出力できませんでした。")
        End If

    End Sub
    ''' <summary>
    ''' Selects every entity whose DXF type name (group code 0, e.g. "LINE") equals typeClassName,
    ''' makes them the current selection, and sends the hideobjects command through the COM
    ''' document. When nothing matches, SelectAll does not return OK and the handler does nothing.
    ''' </summary>
    Private Sub HideWithTypeValue(typeClassName As String)
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document
        doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor
        ed = doc.Editor
        Dim acadDoc As Autodesk.AutoCAD.Interop.AcadDocument
        acadDoc = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument
        'Get Selection set and get objectIds by typeClassName.
        Dim filterType As TypedValue() = New TypedValue(0) {}
        filterType(0) = New TypedValue(CInt(DxfCode.Start), typeClassName)
        Dim filter As SelectionFilter
        filter = New SelectionFilter(filterType)
        Dim selResult As PromptSelectionResult
        selResult = ed.SelectAll(filter)


        'If user is not canceled and the objects is existed.
        If selResult.Status = PromptStatus.OK Then
            Using trans As Transaction = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                Dim myObjIDs As New List(Of ObjectId)
                For Each selID As ObjectId In selResult.Value.GetObjectIds
                    myObjIDs.Add(selID)
                Next
                ' The command acts on the current selection, so the ids must be selected before it
                ' is sent.
                Call Autodesk.AutoCAD.Internal.Utils.SelectObjects(myObjIDs.ToArray())
                Dim com As String
                com = "hideobjects "
                acadDoc.SendCommand(com)
                trans.Commit()
            End Using

        End If
    End Sub


    ''' <summary>
    ''' Returns 0.1, 0.5 or 1 by which grid radio button is checked; with none checked the starting
    ''' value 1 is returned.
    ''' </summary>
    Private Function GetGridIntervalFromView() As Double
        '格子点群の間隔を取得する
        Dim GridInterval As Double
        GridInterval = 1        '初期値は1mに設定

        '格子点群の間隔の設定
        If RbtnGrid10cm.Checked = True Then
            GridInterval = 0.1
        ElseIf RbtnGrid50cm.Checked = True Then
            GridInterval = 0.5
        ElseIf RbtnGrid100cm.Checked = True Then
            GridInterval = 1
        End If

        '格子点群間隔の取得

        GetGridIntervalFromView = GridInterval

    End Function

End Class
