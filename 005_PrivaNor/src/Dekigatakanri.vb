' Automates an AutoCAD Civil 3D check of built ground against design surfaces. The PrivaNor
' command opens a settings dialog. From there, grid volume surfaces are built between a base and a
' comparison TIN surface, one per site feature line and clipped to it. Each one then gets a fixed
' surface style and colored elevation bands, is sampled on a square grid and is scored by how many
' samples fall inside the tolerance limits and inside 80% and 50% of them. The tolerance pairs,
' GridInterval, the running counters and frmProgress are fields shared between steps.
' SetGridInterval and the limits must be set before surfaces are created or sampled, and
' CogoRetainPoint must run before CogoExportCSV. COGO point retention, export and deletion,
' feature line edits and view capture round out the helpers.
Imports System.IO
Imports System.Security
Imports System.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports System.Drawing.Imaging
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' AutoCAD creates an instance of this class when the assembly loads, because it implements
''' IExtensionApplication, and it creates instances to run its command methods. The first four
''' fields are therefore read when an instance is constructed. Most methods read MdiActiveDocument
''' again instead of using them.
''' </summary>
Public Class Dekigatakanri
    Implements IExtensionApplication
    ''' <summary>
    ''' Captured when the instance is constructed, so these refer to whichever document was active
    ''' at that moment, not necessarily the one active when a method later runs.
    ''' </summary>
    Public m_DocManager As DocumentCollection = Application.DocumentManager
    Public m_MdiActiveDoc As Document = m_DocManager.MdiActiveDocument
    ''' <summary>
    ''' Used only by promptForFeatureLine. The prompt therefore appears in the document that was
    ''' active at construction.
    ''' </summary>
    Public m_Editor As Editor = m_MdiActiveDoc.Editor
    Public m_CivilDoc As CivilDocument = CivilApplication.ActiveDocument
    ''' <summary>
    ''' Progress form created and shown by GetGridVolSurfaceData and disposed in its Finally block.
    ''' GetGridVolumeSurfaceElevation writes to it on every sample, so it must be assigned before
    ''' that method is called.
    ''' </summary>
    Public frmProgress As frmProcess

#Region "宣言"
    ''' <summary>
    ''' Folder that receives one CSV per sampled surface, named after the surface, when CSV output
    ''' is switched on.
    ''' </summary>
    Public OutFileFolderName As String
    Public KoushuType As Integer
    ''' <summary>
    ''' Tolerance pair 1 (lower and upper) and pair 2. A surface row whose flag column equals 1 uses
    ''' pair 1 and any other flag uses pair 2, both for the color bands and for the sample counts.
    ''' </summary>
    Public KanrichiL1 As Double
    Public KanrichiU1 As Double
    Public KanrichiL2 As Double
    Public KanrichiU2 As Double

    ''' <summary>
    ''' Sample counters reset and filled by GetGridVolumeSurfaceElevation for one surface at a time,
    ''' then copied into the result row by GetGridVolSurfaceData. KanriPoint100 counts samples
    ''' within the full limits, KanriPoint80 and KanriPoint50 count samples within the scaled
    ''' limits, and KanriPointAll counts every sample that lies on the surface.
    ''' </summary>
    Public KanriPoint80 As Integer
    Public KanriPoint50 As Integer
    Public KanriPoint100 As Integer
    Public KanriPointAll As Integer
    ''' <summary>
    ''' Sum of in-range elevations with their minimum and maximum. They start at the sentinels
    ''' 99999999.9999 and -99999999.9999 and keep those values if no sample is in range.
    ''' </summary>
    Public Total As Double
    Public zmin As Double
    Public zmax As Double

    Const INTERVAL As Double = 1
    ''' <summary>
    ''' Shared sampling and cell spacing, so every instance sees the value last set through
    ''' SetGridInterval. CreateGridVolumeSurface, GetGridVolumeSurfaceElevation and CalcGridArea all
    ''' read it.
    ''' </summary>
    Public Shared GridInterval As Double
    ''' <summary>
    ''' Eleven slots (0 to 10), but CreateElevationRegions reads only slots 0 to 9. Those must hold
    ''' colors before any elevation bands are built.
    ''' </summary>
    Public ColorIndex(10) As Autodesk.AutoCAD.Colors.Color
    ''' <summary>
    ''' Shared transaction referenced only by CopyFIle's error and cleanup paths, which abort and
    ''' dispose it when it is set.
    ''' </summary>
    Private Shared ts As Transaction

    ''' <summary>
    ''' Growable list of start and end corner boxes, extended one entry per call by
    ''' SetCogoExportCSVBound.
    ''' </summary>
    Dim m_aGridDoryoBaunds() As SURFACEBOUNDS = {}
    ''' <summary>
    ''' XYZ snapshot of kept COGO points taken by CogoRetainPoint. CogoExportCSV matches against it
    ''' by exact X and Y.
    ''' </summary>
    Dim m_colPoint As New Point3dCollection
#End Region

#Region "デフォルトの設定条件をセットします"
    ''' <summary>
    ''' Each run builds a fresh settings form, so no dialog state carries over between runs.
    ''' Clearing the design-area rows and showing only the first tab puts the form in its starting
    ''' layout.
    ''' </summary>
    <CommandMethod("PrivaNor")>
    Public Sub ShowDlg()
        Dim frm As New frmSetting()
        '追加されたフォーム設定前準備
        frm.dgvDesignArea.Rows.Clear()
        frm.TabPage4.Hide()
        frm.TabPage3.Hide()
        frm.TabPage2.Hide()
        frm.TabPage1.Show()
        ' The dialog is modeless, so the drawing stays usable while it is open. The methods the
        ' form calls therefore take their own document locks before writing.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frm)
    End Sub
#End Region

#Region "再生成"
    ''' <summary>
    ''' Forces a redraw without a full regen. It marks every model space entity on an unlocked layer
    ''' as graphics-modified, then flushes the queued graphics before committing. Entities on locked
    ''' layers are skipped because opening them for write would throw.
    ''' </summary>
    Public Sub RegenAll()
        Dim acCurDb As Database =
        Application.DocumentManager.MdiActiveDocument.Database

        ' レイヤがロックされているか主に行う
        Using acLckDoc As DocumentLock = Application.DocumentManager.MdiActiveDocument.LockDocument

            Try
                ' 編集開始
                Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()
                    Dim acEnt As Autodesk.AutoCAD.DatabaseServices.Entity
                    ' レイヤテーブルを取得
                    Dim acLyrTbl As LayerTable = acTrans.GetObject(acCurDb.LayerTableId, OpenMode.ForRead)

                    ' ブロックテーブルを取得
                    Dim acBlkTbl As BlockTable = acTrans.GetObject(acCurDb.BlockTableId, OpenMode.ForRead)

                    ' ブロックテーブルレコードを取得
                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                    Try
                        ' ブロックテーブルから全てのエンティティを走査
                        For Each entId As ObjectId In acBlkTblRec
                            ' オブジェクトをエンティティに変換
                            acEnt = entId.GetObject(OpenMode.ForRead)
                            ' レイヤから１つ取得
                            Dim strLyrName As String = acEnt.Layer
                            ' レイヤテーブルにある
                            If acLyrTbl.Has(strLyrName) Then
                                ' レイヤを取得
                                Dim acLyrTblRec As LayerTableRecord = acTrans.GetObject(acLyrTbl(strLyrName), OpenMode.ForRead)
                                ' ロックされていない
                                If acLyrTblRec.IsLocked = False Then
                                    ' 書き込みモードにしてエンティティを取得
                                    acEnt.UpgradeOpen()
                                    ' Flags the entity's display as stale and queues it, so
                                    ' FlushGraphics below redraws it without modifying any
                                    ' geometry.
                                    acEnt.RecordGraphicsModified(True)
                                    acTrans.TransactionManager.QueueForGraphicsFlush()
                                End If
                            End If
                        Next
                        ' 再生成
                        Application.DocumentManager.MdiActiveDocument.TransactionManager.FlushGraphics()
                        acTrans.Commit()
                    Catch
                        ' Errors are rethrown unchanged. The transaction is disposed without a
                        ' commit, which rolls back any upgrades.
                        Throw
                    End Try
                End Using
            Catch
                Throw
            End Try
        End Using
    End Sub
#End Region

#Region "レベルポイント入力"
    ''' <summary>
    ''' Builds ten descending elevation bands from eleven breakpoints: band i runs from breakpoint
    ''' i+1 up to breakpoint i and takes color ColorIndex(i). The bands depend only on the two
    ''' limits. The upper limit decides the branch, and the lower limit is used only when the upper
    ''' one is zero or negative.
    ''' </summary>
    Private Function CreateElevationRegions(gvSurface As GridVolumeSurface, MinRange As Double, MaxRange As Double, ColorIndex() As Color) As SurfaceAnalysisElevationData()
        Dim m_colorCount As Integer
        ' Twelve slots are declared, but only indices 0 to 10 are filled and read.
        Dim elevationRange(11) As Double
        Dim analysisData() As SurfaceAnalysisElevationData
        m_colorCount = 10

        ' Positive upper limit: the breakpoints are symmetric about zero. For example, MaxRange
        ' 0.05 gives 0.5, 0.05, 0.04, 0.025, 0.01, 0, -0.01, -0.025, -0.04, -0.05 and -0.5. Band 0
        ' is then 0.05 to 0.5 and band 9 is -0.5 to -0.05.
        If MaxRange > 0 Then
            elevationRange(0) = MaxRange * 10
            elevationRange(1) = MaxRange * 1
            elevationRange(2) = MaxRange * 0.8
            elevationRange(3) = MaxRange * 0.5
            elevationRange(4) = MaxRange * 0.2
            elevationRange(5) = MaxRange * 0
            elevationRange(6) = MaxRange * -0.2
            elevationRange(7) = MaxRange * -0.5
            elevationRange(8) = MaxRange * -0.8
            elevationRange(9) = MaxRange * -1
            elevationRange(10) = MaxRange * -10
        Else
            elevationRange(0) = MinRange * 0.0
            elevationRange(1) = MinRange * 0.1
            elevationRange(2) = MinRange * 0.2
            elevationRange(3) = MinRange * 0.3
            elevationRange(4) = MinRange * 0.4
            elevationRange(5) = MinRange * 0.5
            elevationRange(6) = MinRange * 0.6
            elevationRange(7) = MinRange * 0.7
            elevationRange(8) = MinRange * 0.8
            elevationRange(9) = MinRange * 1.0
            elevationRange(10) = MinRange * 10
        End If
        ' Ten bands, one per color slot 0 to 9.
        ReDim analysisData(m_colorCount - 1)

        For colorNo = 0 To m_colorCount - 1 '色設定

            Dim clr As Color = ColorIndex(colorNo)

            ' The constructor takes the minimum elevation, the maximum elevation and the color, so
            ' the lower breakpoint comes first.
            analysisData(colorNo) = _
                New SurfaceAnalysisElevationData(elevationRange(colorNo + 1),
                                                 elevationRange(colorNo),
                                                 clr)
        Next colorNo
        Return analysisData
    End Function
    ''' <summary>
    ''' Replaces the elevation analysis bands of one grid volume surface, given its id, with bands
    ''' built from the supplied limits and the shared colors. The id must refer to a
    ''' GridVolumeSurface, because the TryCast result is used directly.
    ''' </summary>
    Public Sub CreateElevationRanges(surfaceId As ObjectId, MinRange As Double, MaxRange As Double)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        Using lock As DocumentLock = doc.LockDocument()

            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim gvSurface As GridVolumeSurface = _
                    TryCast(surfaceId.GetObject(OpenMode.ForWrite), GridVolumeSurface)

                Dim analysisData() As SurfaceAnalysisElevationData = CreateElevationRegions(gvSurface,
                                                                                            MinRange,
                                                                                            MaxRange, ColorIndex)
                ' SetElevationData overwrites any bands the surface already had.
                gvSurface.Analysis.SetElevationData(analysisData)

                tr.Commit()
            End Using
        End Using
    End Sub
#End Region
#Region "サーフェス追加"
#Region "サーフェススタイル取得"
    ''' <summary>
    ''' Linear search of the surface styles by exact name. Returns the first match, or the null
    ''' ObjectId when no style matches or when enumeration throws, in which case an alert is shown.
    ''' </summary>
    Public Function GetSurfaceStyleID(SurfaceStyleName As String) As ObjectId

        Dim RtnObjectID As New ObjectId

        'スタイルの取得
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            'アクティブ土木ドキュメントを取得
            Dim currentCivilDoc As CivilDocument = CivilApplication.ActiveDocument
            Try
                Dim civilDoc As CivilDocument = CivilApplication.ActiveDocument

                'アクティブ土木ドキュメント内のサーフェススタイルコレクションを取得
                Dim surfaceStyles As SurfaceStyleCollection = CivilApplication.ActiveDocument.Styles.SurfaceStyles
                '各サーフェススタイルに対して実行
                For Each ObjID As ObjectId In surfaceStyles
                    Dim acSurStyl As SurfaceStyle = ObjID.GetObject(OpenMode.ForRead)
                    'サーフェススタイル名が指定された名前と等しい場合
                    If acSurStyl.Name = SurfaceStyleName Then
                        'そのサーフェススタイルのID を RtnObjectID に保存
                        RtnObjectID = acSurStyl.ObjectId

                        ' Stops at the first style with the name, so duplicate names resolve to
                        ' the earliest in the collection.
                        Exit For
                    End If
                Next
                tr.Commit()
            Catch ex As System.SystemException
                Application.ShowAlertDialog("Sample PerformProfileDemo Failed!")
                If Not tr Is Nothing Then tr.Abort()
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
            tr.Dispose()
        End Using
        Return RtnObjectID
    End Function
#End Region

#Region "サーフェススタイル登録"
    ''' <summary>
    ''' Adds a surface style with the given name and sets its display so that plan and model
    ''' triangles, the plan border (exterior boundary only) and plan elevations show. Contours,
    ''' directions, slopes, slope arrows and watersheds are hidden. CreateElevationRanges2 calls
    ''' this only after GetSurfaceStyleID found no style with the name.
    ''' </summary>
    Public Function SetDekigataSurfaceStyle(DekigataSurfaceStyleName As String) As ObjectId
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        ' The write to the style collection needs a document lock when called from the modeless
        ' dialog.
        Using lock As DocumentLock = doc.LockDocument()

            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()

                'サーフェススタイルコレクションにスタイルを加える
                Dim adddeStyleID As ObjectId = CivilApplication.ActiveDocument.Styles.SurfaceStyles.Add(DekigataSurfaceStyleName)

                'サーフェススタイルを取得
                Dim dekigataStyle As SurfaceStyle = _
                      TryCast(adddeStyleID.GetObject(OpenMode.ForWrite), SurfaceStyle)

                'サーフェス表示のプロパティ設定
                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.Triangles).Visible = True '平面三角形表示有効
                dekigataStyle.GetDisplayStyleModel(SurfaceDisplayStyleType.Triangles).Visible = True 'モデル三角形表示有効

                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.Border).Visible = True '境界表示有効

                ' Only the outer boundary is drawn, so holes inside a surface show no border.
                dekigataStyle.BoundaryStyle.DisplayExteriorBoundaries = True  '外部境界
                dekigataStyle.BoundaryStyle.DisplayInteriorBoundaries = False '内部境界

                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.MajorContour).Visible = False '主等高線無効
                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.MinorContour).Visible = False '副等高線無効
                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.UserContours).Visible = False 'ユーザ等高線無効
                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.Directions).Visible = False '方向無効
                ' Plan elevation display is the component that renders the analysis bands set by
                ' SetElevationData.
                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.Elevations).Visible = True '標高表示有効
                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.Slopes).Visible = False '勾配無効
                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.SlopeArrows).Visible = False '勾配矢印無効
                dekigataStyle.GetDisplayStylePlan(SurfaceDisplayStyleType.Watersheds).Visible = False '流域無効

                'トランザクションをコミット
                tr.Commit()
                ' Returns inside the Using blocks. The commit has already happened, and disposal
                ' still runs on the way out.
                Return adddeStyleID
            End Using
        End Using

    End Function
#End Region
#End Region

#Region "地形解析レベルポイントを作成する"
    ''' <summary>
    ''' Applies the check style and elevation bands to every surface listed in the table. Column 0
    ''' holds the grid surface name and column 1 the flag that selects tolerance pair 1 (value 1) or
    ''' pair 2. The style is looked up, or created, once before the loop.
    ''' </summary>
    Public Sub CreateElevationRanges2(ByVal GVSurfaceName(,) As String)
        '出来方確認のサーフェススタイルがない場合には出来方確認スタイルを作成する
        'まずスタイルの取得をする
        Dim DekigataSurfaceStyleID As New ObjectId

        ' The style name is a fixed string, so every checked surface shares one style.
        DekigataSurfaceStyleID = GetSurfaceStyleID("TALDENO_Dekigata_Style") 'スタイルの取得
        ' Comparing with Nothing tests for the default null ObjectId returned when no style
        ' matched.
        If DekigataSurfaceStyleID = Nothing Then
            DekigataSurfaceStyleID = SetDekigataSurfaceStyle("TALDENO_Dekigata_Style") 'スタイル作成
        End If

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        Using lock As DocumentLock = doc.LockDocument()

            ' UBound on a two-dimensional array returns the upper bound of the first dimension, so
            ' each table row is visited once.
            For sid = 0 To UBound(GVSurfaceName) - 0

                ' One transaction per row. A failure on a later row leaves earlier rows already
                ' committed.
                Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()

                    ' Type 1 makes GetSurfaceID match grid surface display names.
                    Dim GVSurfaceNameID As ObjectId = GetSurfaceID(1, GVSurfaceName(sid, 0))

                    Dim gvSurface As GridVolumeSurface = _
                        TryCast(GVSurfaceNameID.GetObject(OpenMode.ForWrite), GridVolumeSurface)
                    '出来方確認のサーフェススタイルに設定する
                    gvSurface.StyleId = DekigataSurfaceStyleID

                    Dim analysisData() As SurfaceAnalysisElevationData
                    ' The string flag is compared numerically under late binding, so text such as
                    ' "1" selects pair 1.
                    If GVSurfaceName(sid, 1) = 1 Then
                        analysisData = CreateElevationRegions(gvSurface, KanrichiL1,
                                                                KanrichiU1, ColorIndex)
                    Else
                        analysisData = CreateElevationRegions(gvSurface, KanrichiL2,
                                                              KanrichiU2, ColorIndex)
                    End If
                    gvSurface.Analysis.SetElevationData(analysisData)

                    tr.Commit()
                End Using
            Next
        End Using

    End Sub
#End Region

#Region "グリッドボリュームサーフェス作成"
    ''' <summary>
    ''' Builds one grid volume surface per site feature line, each named after its feature line and
    ''' clipped to it, between the two named TIN surfaces. Every collected feature line is used
    ''' whatever its flag. Returns False when no feature lines were found, so nothing is created.
    ''' </summary>
    Public Function makeGridVolume2(ByVal baseSurfaceName As String, ByVal comparisonSurfaceName As String) As Boolean
        Dim FlineData As New FlineDataInfo
        Dim bsobjId As ObjectId = GetSurfaceID(0, baseSurfaceName)
        Dim csobjId As ObjectId = GetSurfaceID(0, comparisonSurfaceName)

        'フューチャーライン構成点の保持
        FlineData = GetFeauturelineList()
        If FlineData.FlineDataNo > 0 Then
            Dim ii As Integer
            For ii = 0 To FlineData.FlineDataNo - 1
                Dim Fname As String = FlineData.FlineData(ii).FlineName
                Dim objId As ObjectId = FlineData.FlineData(ii).FlineObjectId
                ' Each creation takes its own document lock and transaction and uses the shared
                ' GridInterval spacing.
                Call CreateGridVolumeSurface(Fname, bsobjId, csobjId, objId)
            Next ii
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same per-feature-line creation as makeGridVolume2, but in a single transaction without a
    ''' document lock and at a fixed 0.5 by 0.5 spacing. It records each new surface's name, mean,
    ''' maximum and minimum elevation and point count, with area and the three counts left at zero.
    ''' </summary>
    Public Function makeGridVolumeSurf(ByVal baseSurfaceName As String, ByVal comparisonSurfaceName As String) As SurfDataInfo
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()

            Dim ACADVBDotNet As New ACADVBDotNetCls
            Dim FlineData As New FlineDataInfo
            Dim bsobjId As ObjectId = GetSurfaceID(0, baseSurfaceName)
            Dim csobjId As ObjectId = GetSurfaceID(0, comparisonSurfaceName)

            'フューチャーライン構成点の保持
            FlineData = GetFeauturelineList()
            makeGridVolumeSurf = New SurfDataInfo
            Dim ii As Integer
            For ii = 0 To FlineData.FlineDataNo - 1
                Dim Fname As String = FlineData.FlineData(ii).FlineName
                Dim objId As ObjectId = FlineData.FlineData(ii).FlineObjectId
                Dim flineobjID() As ObjectId = {objId}
                ' Spacing is fixed at 0.5 in both directions with orientation 0, independent of
                ' GridInterval.
                Dim gsobjId As ObjectId = GridVolumeSurface.Create(Fname,
                                                                   bsobjId, csobjId,
                                                                   0.5, 0.5, 0.0)

                Dim objKanriSurface As GridVolumeSurface = gsobjId.GetObject(OpenMode.ForRead)
                Dim skoushinNo As Double = 1.0
                ' Adds the feature line as an outer boundary with a mid-ordinate distance of 1.0
                ' for tessellating curves and non-destructive clipping, so only the footprint
                ' inside the line remains.
                objKanriSurface.BoundariesDefinition.AddBoundaries(New ObjectIdCollection(flineobjID),
                                          skoushinNo,
                                          Autodesk.Civil.SurfaceBoundaryType.Outer,
                                          True)
                ' The rebuild must precede the property reads below, or they would not reflect the
                ' boundary.
                objKanriSurface.Rebuild()

                'サーフェス名を配列に記録
                Dim sPinfo As GeneralSurfaceProperties = objKanriSurface.GetGeneralProperties
                Dim sVinfo As VolumeSurfaceProperties = objKanriSurface.GetVolumeProperties
                makeGridVolumeSurf.Add(objKanriSurface.Name, _
                                    sPinfo.MeanElevation, sPinfo.MaximumElevation, sPinfo.MinimumElevation, _
                                    sPinfo.NumberOfPoints, 0.0, 0, 0, 0, True)

                flineobjID = Nothing
                objKanriSurface.Dispose()
            Next ii
            tr.Commit()
        End Using

        Return makeGridVolumeSurf
    End Function
#End Region

#Region "選択されたオブジェクトのカウント"
    ''' <summary>
    ''' Asks the user to pick the feature line that corresponds to fname and echoes its name and
    ''' area on the command line. Returns the picked feature line, or Nothing if the pick was
    ''' cancelled or rejected.
    ''' </summary>
    Public Function SelectFlineNameCommand(ByVal fname As String) As FeatureLine

        Dim fline As FeatureLine = Nothing
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            '地形線選択
            fline = SelectFautureLine(fname)

            ' Reached only when SelectFautureLine returned an object, meaning the pick succeeded.
            If (fline = Nothing) = False Then
                Dim strPrint As String = ""

                SelectFlineNameCommand = fline
                strPrint += vbLf & "Feauture Line(Name) : " & fline.Name & ", (Area) : " & Convert.ToString(fline.Area)

                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(strPrint)
            Else
                SelectFlineNameCommand = Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns the area of the feature line whose name matches, searching the feature lines of
    ''' every site. Exit For leaves only the inner loop, so a match in a later site overwrites an
    ''' earlier one. The result is 0.0 when nothing matches or an error occurs.
    ''' </summary>
    Public Function GetFeautureLineArea(ByVal FlineName As String) As Double
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            'アクティブ土木ドキュメントを取得
            Dim currentCivilDoc As CivilDocument = CivilApplication.ActiveDocument
            GetFeautureLineArea = 0.0
            Try
                Dim acCivilDoc As CivilDocument = CivilApplication.ActiveDocument
                '  まず、土木計画コレクションを取得し、コレクションの
                '  各オブジェクトを採用
                Dim sites As ObjectIdCollection = acCivilDoc.GetSiteIds()
                For Each id As ObjectId In sites
                    Dim siteObj As Site = id.GetObject(OpenMode.ForRead)
                    '各地形線を採用
                    For Each enty As ObjectId In siteObj.GetFeatureLineIds()
                        '各地形線を逐一閲覧します。
                        Dim acFline As FeatureLine = enty.GetObject(OpenMode.ForRead)
                        If (acFline.Name = FlineName) Then
                            GetFeautureLineArea = acFline.Area
                            Exit For
                        End If
                    Next
                Next
                tr.Commit()
            Catch ex As System.SystemException
                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("GetFeautureLineArea Failed!" + Convert.ToChar(10))
                GetFeautureLineArea = 0.0
                If Not tr Is Nothing Then tr.Abort()
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
        End Using
    End Function
#End Region

#Region "サーフェス名リストボックス出力"
    ''' <summary>
    ''' Lists each grid volume surface with its general properties. The area comes from the feature
    ''' line of the same name, which relies on the makeGridVolume2 naming. On error it shows an
    ''' alert and returns Nothing.
    ''' </summary>
    Public Function GetSurface() As SurfDataInfo
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            'アクティブ土木ドキュメントを取得
            Dim currentCivilDoc As CivilDocument = CivilApplication.ActiveDocument
            Try
                Dim acCivilDoc As CivilDocument = CivilApplication.ActiveDocument

                'アクティブ土木サーフェスコレクションを取得
                Dim surfaceIds As ObjectIdCollection = acCivilDoc.GetSurfaceIds()

                GetSurface = New SurfDataInfo

                For Each id As ObjectId In surfaceIds
                    Dim TargetSurface As Autodesk.Civil.DatabaseServices.Surface = id.GetObject(OpenMode.ForRead)
                    'ダイアログ用リストボックスのキー名を作成します。
                    Dim surfID As String = ""
                    ' The TIN branch is empty, so only grid volume surfaces reach the list.
                    If TypeOf TargetSurface Is TinSurface Then 'TINサーフェス

                    ElseIf TypeOf TargetSurface Is GridVolumeSurface Then 'グリッドボリューム
                        Dim ObjSurface As GridVolumeSurface = TargetSurface

                        Dim pinfo As GeneralSurfaceProperties = ObjSurface.GetGeneralProperties
                        Dim vinfo As VolumeSurfaceProperties = ObjSurface.GetVolumeProperties
                        ' Works only because grid volume surfaces were named after the feature
                        ' line that bounds them. Without a matching feature line the area is 0.0.
                        Dim Area As Double = GetFeautureLineArea(TargetSurface.Name)
                        GetSurface.Add(TargetSurface.Name,
                                   pinfo.MeanElevation,
                                   pinfo.MaximumElevation, pinfo.MinimumElevation,
                                   pinfo.NumberOfPoints, Area, 0, 0, 0, True)
                    End If
                Next
                tr.Commit()
            Catch ex As System.SystemException
                Application.ShowAlertDialog("Sample PerformProfileDemo Failed!")
                GetSurface = Nothing
                If Not tr Is Nothing Then tr.Abort()
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
            tr.Dispose()
        End Using
    End Function
#End Region

#Region "グリッドボリュームサーフェスの標高点を求める"
    ''' <summary>
    ''' Main measurement pass. For each table row it finds the grid surface, measures its plan area,
    ''' samples its elevations with the limit pair chosen by the row flag and adds one result row
    ''' holding the in-range mean, extremes and counts. A progress form is shown for the whole pass
    ''' and disposed at the end. On error it shows an alert and returns Nothing.
    ''' </summary>
    Public Function GetGridVolSurfaceData(ByVal GVSurfaceName(,) As String, ByVal Gx As Double, ByVal Gy As Double) As SurfDataInfo
        Using lock As DocumentLock = Application.DocumentManager.MdiActiveDocument.LockDocument()
            frmProgress = New frmProcess
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frmProgress)
            Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                'アクティブ土木ドキュメントを取得
                Dim currentCivilDoc As CivilDocument = CivilApplication.ActiveDocument
                ' Shows the total as "/ n", where n is the number of rows.
                frmProgress.lblGVSFNo.Text = "/ " & UBound(GVSurfaceName) + 1
                frmProgress.lblGVSFNo.Update()
                frmProgress.Label1.Update()
                frmProgress.Label2.Update()
                frmProgress.Label3.Update()
                frmProgress.Label4.Update()
                frmProgress.Label5.Update()

                Try
                    Dim acCivilDoc As CivilDocument = CivilApplication.ActiveDocument

                    'アクティブ土木サーフェスコレクションを取得
                    Dim surfaceIds As ObjectIdCollection = acCivilDoc.GetSurfaceIds()

                    GetGridVolSurfaceData = New SurfDataInfo

                    For sid = 0 To UBound(GVSurfaceName) - 0
                        Dim GVSurfaceNameID As Object = GetSurfaceID(1, GVSurfaceName(sid, 0))
                        Dim VoleshonFlg As Integer = GVSurfaceName(sid, 1)
                        ' Opened for write because Get2DArea temporarily reassigns the surface's
                        ' StyleId.
                        Dim TargetSurface As Autodesk.Civil.DatabaseServices.Surface = GVSurfaceNameID.GetObject(OpenMode.ForWrite)
                        'Surfaceから必要なサーフェースを取得します
                        'ダイアログ用リストボックスのキー名を作成します。
                        Dim surfID As String = ""
                        If TypeOf TargetSurface Is TinSurface Then 'TINサーフェス

                        ElseIf TypeOf TargetSurface Is TinVolumeSurface Then 'TINボリューム

                        ElseIf TypeOf TargetSurface Is GridSurface Then ' グリッドサーフェス

                        ElseIf TypeOf TargetSurface Is GridVolumeSurface Then 'グリッドボリューム
                            Dim ObjSurface As GridVolumeSurface = TargetSurface

                            Dim pinfo As GeneralSurfaceProperties = ObjSurface.GetGeneralProperties
                            Dim vinfo As VolumeSurfaceProperties = ObjSurface.GetVolumeProperties

                            '面積出力
                            Dim No As Boolean
                            ' No comes back True only if at least one boundary line segment was
                            ' found while exploding.
                            Dim area2D As Double = Get2DArea(ObjSurface, No)

                            frmProgress.txtNo.Text = sid + 1
                            frmProgress.txtNo.Update()
                            frmProgress.txtSurfaceName.Text = GVSurfaceName(sid, 0)
                            frmProgress.txtSurfaceName.Update()

                            Dim abAreaCollection As Point3dCollection
                            ' The flag column picks the limit pair exactly as in
                            ' CreateElevationRanges2, so the counts match the colored bands.
                            If GVSurfaceName(sid, 1) = 1 Then
                                abAreaCollection = GetGridVolumeSurfaceElevation(Gx, Gy, GVSurfaceName(sid, 0),
                                                                           KanrichiL1, KanrichiU1)
                            Else
                                abAreaCollection = GetGridVolumeSurfaceElevation(Gx, Gy, GVSurfaceName(sid, 0),
                                                                           KanrichiL2, KanrichiU2)
                            End If
                            ' The mean covers in-range samples only. For example, in-range values
                            ' 0.02, 0.03 and 0.04 give a Total of 0.09 / 3 = 0.03. The guard
                            ' leaves the mean at 0 when no sample was in range.
                            Dim KanriMeanElevation As Double = 0
                            If KanriPoint100 > 0 Then KanriMeanElevation = Total / KanriPoint100

                            ' zmax and zmin come from the shared fields just filled by
                            ' GetGridVolumeSurfaceElevation, so this call must directly follow
                            ' that one.
                            GetGridVolSurfaceData.Add(TargetSurface.Name,
                                       KanriMeanElevation,
                                       zmax, zmin, KanriPointAll, area2D, KanriPoint100, KanriPoint80, KanriPoint50, No)
                        End If
                    Next
                    tr.Commit()
                Catch ex As System.SystemException
                    Application.ShowAlertDialog("Sample PerformProfileDemo Failed!")
                    GetGridVolSurfaceData = Nothing
                    If Not tr Is Nothing Then tr.Abort()
                Finally
                    If Not tr Is Nothing Then
                        frmProgress.Dispose()
                        tr.Dispose()
                    End If
                End Try
            End Using
        End Using
    End Function
#End Region

#Region "管理点を発生サーフェスで一通り発生する"

    ''' <summary>
    ''' Samples the named grid volume surface at every GridInterval step across its bounding box,
    ''' starting at the minimum corner. Samples off the surface are skipped. It updates the shared
    ''' counters and extremes and returns the sampled points. An upper limit of 0 is treated as no
    ''' upper limit.
    ''' </summary>
    Function GetGridVolumeSurfaceElevation(ByVal GxCenter As Double, ByVal GyCenter As Double, ByVal TurgetVolSurfaceName As String,
                                           ByVal KanrichiL As Double, ByVal KanrichiU0 As Double) As Point3dCollection

        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            'アクティブ土木ドキュメントを取得
            Dim acCivilDoc As CivilDocument = CivilApplication.ActiveDocument
            Dim surfObj As ObjectId = GetSurfaceID(1, TurgetVolSurfaceName)
            Dim gObj As GridVolumeSurface = TryCast(surfObj.GetObject(OpenMode.ForRead), GridVolumeSurface)

            Dim surfaceProperties As GeneralSurfaceProperties = gObj.GetGeneralProperties()
            Dim minX As Double = surfaceProperties.MinimumCoordinateX
            Dim minY As Double = surfaceProperties.MinimumCoordinateY
            Dim maxX As Double = surfaceProperties.MaximumCoordinateX
            Dim maxY As Double = surfaceProperties.MaximumCoordinateY
            Dim KanrichiU As Double
            ' For example, an upper limit of 0 becomes 99999.99, so every sample at or above the
            ' lower limit counts as in range.
            If KanrichiU0 = 0 Then
                KanrichiU = 99999.99
            Else
                KanrichiU = KanrichiU0
            End If


            'surfaceの最小最大の2点を求める（正方形を対角線とする）
            Dim TargetRange As New Point2dCollection
            TargetRange.Add(New Point2d(minX, minY))
            TargetRange.Add(New Point2d(maxX, maxY))

            'このエリアの中に最大、最小点格子点を配置する（下記計算方法）
            Dim TargetGridList As New Point2dCollection

            ' A Double For loop includes the end value only when a step lands on it exactly. For
            ' example, minX 10, maxX 12.5 and interval 1 give x = 10, 11 and 12.
            For x = minX To maxX Step GridInterval
                For y = minY To maxY Step GridInterval
                    TargetGridList.Add(New Point2d(x, y))
                Next
            Next

            frmProgress.ProgressBar1.Minimum = 0
            frmProgress.ProgressBar1.Maximum = TargetGridList.Count - 1
            '座標点配列を定義する
            GetGridVolumeSurfaceElevation = New Point3dCollection
            ' The shared accumulators are reset on every call, so they always describe only the
            ' surface sampled last.
            Total = 0
            zmin = 99999999.9999
            zmax = -zmin
            KanriPoint80 = 0
            KanriPoint50 = 0
            KanriPoint100 = 0
            KanriPointAll = 0

            '格子点がICD内にあればTargetPoint3Dに加える。
            For TargetGridListi = 0 To TargetGridList.Count - 1
                frmProgress.ProgressBar1.Value = TargetGridListi
                ' GetElevationAtXY returns Nothing off the surface. Such points are left out of
                ' every count and of the returned points.
                Dim TargetPnt As Object = GetElevationAtXY(gObj, TargetGridList(TargetGridListi).X, TargetGridList(TargetGridListi).Y)
                If Not TargetPnt Is Nothing Then

                    '管理範囲の標高点かを計算する
                    If KanrichiL <= TargetPnt And TargetPnt <= KanrichiU Then
                        'データグリッド表示用の標高の平均点を求める
                        KanriPoint100 = KanriPoint100 + 1
                        If TargetPnt < zmin Then zmin = TargetPnt
                        If TargetPnt > zmax Then zmax = TargetPnt
                        Total = Total + TargetPnt
                    End If

                    ' Both limits are scaled. For example, -0.05 and 0.05 give -0.04 to 0.04 at
                    ' 80% and -0.025 to 0.025 at 50%. These tests run whether or not the
                    ' full-limit test passed.
                    If KanrichiL * 0.8 <= TargetPnt And TargetPnt <= KanrichiU * 0.8 Then KanriPoint80 = KanriPoint80 + 1
                    If KanrichiL * 0.5 <= TargetPnt And TargetPnt <= KanrichiU * 0.5 Then KanriPoint50 = KanriPoint50 + 1

                    ' Counts every sample that lies on the surface, in range or not.
                    KanriPointAll = KanriPointAll + 1
                    frmProgress.txtKanri50.Text = KanriPoint50
                    frmProgress.txtKanri50.Update()
                    frmProgress.txtKanri80.Text = KanriPoint80
                    frmProgress.txtKanri80.Update()

                    GetGridVolumeSurfaceElevation.Add(New Point3d(TargetGridList(TargetGridListi).X, TargetGridList(TargetGridListi).Y,
                                                             TargetPnt))
                End If
            Next
            ' The file is written only when the CSV option is on. A file of the same name in the
            ' output folder is overwritten.
            If INITIALFILENAME.CsvOutput = True Then WriteTempFile2(GetGridVolumeSurfaceElevation, OutFileFolderName & "\" & TurgetVolSurfaceName & ".csv")
        End Using
    End Function

#End Region

#Region "サーフェスID取得"
    ''' <summary>
    ''' Finds a surface by name and type. Type 0 accepts the localized or English TIN display name,
    ''' and any other value accepts the grid ones. Returns the null ObjectId when nothing matches.
    ''' An alert appears only when enumeration throws.
    ''' </summary>
    Public Function GetSurfaceID(ByVal SurfaceType As Integer, ByVal Surfacename As String) As ObjectId
        'サーフェスIDを取得する（タイプ、サーフェス名より）
        Dim SurfaceStyleName As String
        Dim SurfaceStyleName1 As String

        If SurfaceType = 0 Then 'TINサーフェス
            SurfaceStyleName = "TIN サーフェス"
            SurfaceStyleName1 = "TIN Surface"
        Else 'グリッドサーフェス
            SurfaceStyleName = "グリッド サーフェス"
            SurfaceStyleName1 = "Grid Surface"
        End If

        GetSurfaceID = New ObjectId

        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            'アクティブ土木ドキュメントを取得
            Dim currentCivilDoc As CivilDocument = CivilApplication.ActiveDocument
            Try
                Dim acCivilDoc As CivilDocument = CivilApplication.ActiveDocument

                'アクティブ土木サーフェスコレクションを取得
                Dim surfaceIds As ObjectIdCollection = acCivilDoc.GetSurfaceIds()
                For Each id As ObjectId In surfaceIds
                    Dim TargetSurface As Autodesk.Civil.DatabaseServices.Surface = id.GetObject(OpenMode.ForRead)
                    Dim surfID As String = ""
                    ' Both display name spellings are accepted, so lookups work in Japanese and
                    ' English installs.
                    If (TargetSurface.DisplayName = SurfaceStyleName Or TargetSurface.DisplayName = SurfaceStyleName1) And TargetSurface.Name = Surfacename Then
                        GetSurfaceID = TargetSurface.ObjectId
                        Exit For
                    End If
                Next
                tr.Commit()
            Catch ex As System.SystemException
                Application.ShowAlertDialog("サーフェス名(" & Surfacename & ")が見つかりませんでした。")
                If Not tr Is Nothing Then tr.Abort()
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
            tr.Dispose()
        End Using
    End Function
#End Region

#Region "グリッドボリュームサーフェス作成"

    ''' <summary>
    ''' Creates a grid volume surface between two surfaces at GridInterval spacing in both
    ''' directions with orientation 0. It clips the surface to the given curve as a non-destructive
    ''' outer boundary, rebuilds it and returns its id. It locks the document itself, so it can be
    ''' called from the modeless dialog.
    ''' </summary>
    Public Function CreateGridVolumeSurface(ByVal surfName As String, ByVal baseSurfaceId As ObjectId,
                                            ByVal comparisonSurfaceId As ObjectId, ByVal curveId As ObjectId) As ObjectId
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        Using lock As DocumentLock = doc.LockDocument()

            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()

                Dim flineobjID() As ObjectId = {curveId}

                Dim gsobjId As ObjectId = GridVolumeSurface.Create(surfName,
                                                                   baseSurfaceId, comparisonSurfaceId,
                                                                   GridInterval, GridInterval, 0.0)

                Dim objKanriSurface As GridVolumeSurface = gsobjId.GetObject(OpenMode.ForRead)

                Dim skoushinNo As Double = 1.0
                objKanriSurface.BoundariesDefinition.AddBoundaries(New ObjectIdCollection(flineobjID),
                                          skoushinNo,
                                          Autodesk.Civil.SurfaceBoundaryType.Outer,
                                          True)
                objKanriSurface.Rebuild()

                CreateGridVolumeSurface = objKanriSurface.ObjectId
                tr.Commit()
            End Using
        End Using
    End Function
#End Region

#Region "サーフェス情報の取得"

    ''' <summary>
    ''' Collects each surface's name, id, display name, bounding box corners and a center snapped
    ''' down to a multiple of 0.5. The list object is assigned to the return value before the loop,
    ''' so an error still returns the entries added so far.
    ''' </summary>
    Public Function GetSurfaceData() As SURFACELISTINFO
        Dim SURFACEList As New SURFACELISTINFO
        GetSurfaceData = SURFACEList
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            'アクティブ土木ドキュメントを取得
            Dim currentCivilDoc As CivilDocument = CivilApplication.ActiveDocument
            Try
                Dim acCivilDoc As CivilDocument = CivilApplication.ActiveDocument

                'アクティブ土木サーフェスコレクションを取得
                Dim surfaceIds As ObjectIdCollection = acCivilDoc.GetSurfaceIds()

                For Each id As ObjectId In surfaceIds
                    Dim ObjSurface As Autodesk.Civil.DatabaseServices.Surface = id.GetObject(OpenMode.ForRead)
                    '分類地形名出力
                    Dim surfaceProperties As GeneralSurfaceProperties = ObjSurface.GetGeneralProperties()
                    Dim x1 As Double = surfaceProperties.MinimumCoordinateX
                    Dim y1 As Double = surfaceProperties.MinimumCoordinateY
                    Dim z1 As Double = surfaceProperties.MinimumElevation
                    Dim x2 As Double = surfaceProperties.MaximumCoordinateX
                    Dim y2 As Double = surfaceProperties.MaximumCoordinateY
                    Dim z2 As Double = surfaceProperties.MaximumElevation
                    ' Int floors toward negative infinity. For example, x1 100.2 and x2 101.5 give
                    ' 100.85, then 201.7, then 201, then 100.5.
                    Dim x As Double = Int((x1 + x2) * 0.5 / 0.5) * 0.5
                    Dim y As Double = Int((y1 + y2) * 0.5 / 0.5) * 0.5
                    Dim z As Double = Int((z1 + z2) * 0.5 / 0.5) * 0.5

                    SURFACEList.Add(ObjSurface.Name, ObjSurface.ObjectId, ObjSurface.DisplayName, x, y, z, x1, y1, z1, x2, y2, z2)

                Next
                GetSurfaceData = SURFACEList
                tr.Commit()
            Catch ex As System.SystemException
                Application.ShowAlertDialog("サーフェス情報が見つかりませんでした。")
                If Not tr Is Nothing Then tr.Abort()
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
        End Using

    End Function
#End Region

#Region "cogoポイント集計"
    ''' <summary>
    ''' Returns the number of COGO points in the drawing, or 0 if reading the collection throws.
    ''' </summary>
    Public Function GetCogoSum() As Integer
        'cogoの数を集計する
        GetCogoSum = 0
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim points As Point3dCollection = New Point3dCollection()

                Dim civilDoc As CivilDocument = CivilApplication.ActiveDocument
                Dim cogoPoints As CogoPointCollection = civilDoc.CogoPoints
                GetCogoSum = cogoPoints.Count
            Catch ex As System.SystemException
                If Not tr Is Nothing Then tr.Abort()
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
        End Using
    End Function
#End Region

#Region "すべてのcogoポイントを読む"
    ''' <summary>
    ''' Returns the document's COGO point collection, or Nothing if reading it throws.
    ''' </summary>
    Public Function GetCogoAllObjects() As CogoPointCollection
        'cogoポイントを取得する
        GetCogoAllObjects = Nothing
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim points As Point3dCollection = New Point3dCollection()

                Dim civilDoc As CivilDocument = CivilApplication.ActiveDocument
                Dim cogoPoints As CogoPointCollection = civilDoc.CogoPoints
                GetCogoAllObjects = cogoPoints
            Catch ex As System.SystemException
                If Not tr Is Nothing Then tr.Abort()
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
        End Using
    End Function
#End Region

#Region "COGOポイント削除"

    ''' <summary>
    ''' Removes every COGO point whose id is not in cogoIds, so cogoIds is the list of points to
    ''' keep. Returns False on any error, in which case nothing is committed and no point is
    ''' removed.
    ''' </summary>
    Public Function DeleteCogo(ByVal cogoIds() As ObjectId) As Boolean
        '削除対象配列を除くCOGOポイントを削除する
        Dim ret As Boolean = True
        Dim found As Boolean = True

        Using lock As DocumentLock = Application.DocumentManager.MdiActiveDocument.LockDocument()

            Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
                Try
                    Dim civilDoc As CivilDocument = CivilApplication.ActiveDocument
                    Dim cogoPoints As CogoPointCollection = civilDoc.CogoPoints
                    Dim RemoveNumbers As New List(Of UInteger)
                    ' Point numbers are gathered first and removed afterwards, so the collection
                    ' is not changed while it is being enumerated.
                    For Each cogoPointId As ObjectId In cogoPoints

                        Dim cogoPnt As CogoPoint =
                    TryCast(cogoPointId.GetObject(OpenMode.ForRead), CogoPoint)
                        found = True
                        For Each id As ObjectId In cogoIds
                            If cogoPnt.ObjectId = id Then
                                found = False
                                Exit For
                            End If
                        Next
                        ' Removal below goes by point number, so the number is recorded instead of
                        ' the id.
                        If found = True Then RemoveNumbers.Add(cogoPnt.PointNumber) '存在する場合
                    Next
                    For Each Number As UInteger In RemoveNumbers
                        cogoPoints.Remove(Number)
                    Next
                    tr.Commit()
                Catch ex As System.SystemException
                    If Not tr Is Nothing Then tr.Abort()
                    ret = False
                Finally
                    If Not tr Is Nothing Then tr.Dispose()
                End Try
            End Using
        End Using
        Return ret
    End Function
#End Region

#Region "CSV出力範囲の指定"
    ''' <summary>
    ''' Records one bounding box in m_aGridDoryoBaunds. With bFirst the list is reset to this single
    ''' box. Otherwise the box is appended.
    ''' </summary>
    Public Sub SetCogoExportCSVBound(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal ex As Double, ByVal ey As Double, ByVal ez As Double, Optional bFirst As Boolean = False)
        '範囲を指定します。
        Dim nPoints As Integer = m_aGridDoryoBaunds.Length

        ' On the append path, the old Length becomes the new last index. For example, with two
        ' boxes stored, ReDim Preserve to index 2 gives three slots and the box goes into slot 2.
        If bFirst Then
            nPoints = 0
            ReDim m_aGridDoryoBaunds(nPoints)
        Else
            ReDim Preserve m_aGridDoryoBaunds(nPoints)
        End If

        m_aGridDoryoBaunds(nPoints).StartPoint.X = sx
        m_aGridDoryoBaunds(nPoints).StartPoint.Y = sy
        m_aGridDoryoBaunds(nPoints).StartPoint.Z = sz
        m_aGridDoryoBaunds(nPoints).EndPoint.X = ex
        m_aGridDoryoBaunds(nPoints).EndPoint.Y = ey
        m_aGridDoryoBaunds(nPoints).EndPoint.Z = ez

    End Sub
#End Region

#Region "座標の記憶"
    ''' <summary>
    ''' Snapshots the XYZ of every COGO point not listed in cogoIds into m_colPoint, replacing any
    ''' earlier snapshot. If an error occurs the snapshot is left empty, so a later CogoExportCSV
    ''' writes no points.
    ''' </summary>
    Public Sub CogoRetainPoint(ByVal cogoIds() As ObjectId)
        '削除対象配列を除くCOGOポイントを記憶する
        m_colPoint = New Point3dCollection
        Dim found As Boolean = True

        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim civilDoc As CivilDocument = CivilApplication.ActiveDocument
                Dim cogoPoints As CogoPointCollection = civilDoc.CogoPoints
                For Each cogoPointId As ObjectId In cogoPoints

                    Dim cogoPnt As CogoPoint =
                    TryCast(cogoPointId.GetObject(OpenMode.ForRead), CogoPoint)
                    found = True
                    For Each id As ObjectId In cogoIds
                        If cogoPnt.ObjectId = id Then
                            found = False
                            Exit For
                        End If
                    Next
                    If found = True Then '存在する場合
                        Dim pnt3D As New Point3d(cogoPnt.Location.X, cogoPnt.Location.Y, cogoPnt.Location.Z)
                        m_colPoint.Add(pnt3D)
                    End If
                Next
                tr.Commit()
            Catch ex As System.SystemException
                If Not tr Is Nothing Then tr.Abort()
                m_colPoint = New Point3dCollection
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
        End Using

    End Sub
#End Region

#Region "対象地盤高CSVファイル出力"
    ''' <summary>
    ''' Writes the COGO points not listed in cogoIds whose X and Y exactly equal a point retained by
    ''' CogoRetainPoint. Each is written with its current Z. The bFirst flag is passed through to
    ''' the writer. Returns False on any error.
    ''' </summary>
    Public Function CogoExportCSV(ByVal cogoIds() As ObjectId, ByVal outputFileName As String, Optional bFirst As Boolean = False) As Boolean
        '削除対象配列を除くCOGOポイントを出力対象とする

        Dim ret As Boolean = True
        Dim found As Boolean = True
        Dim pnt3dList As Point3dCollection

        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                pnt3dList = New Point3dCollection

                Dim civilDoc As CivilDocument = CivilApplication.ActiveDocument
                Dim cogoPoints As CogoPointCollection = civilDoc.CogoPoints
                For Each cogoPointId As ObjectId In cogoPoints

                    Dim cogoPnt As CogoPoint =
                    TryCast(cogoPointId.GetObject(OpenMode.ForRead), CogoPoint)
                    found = True
                    For Each id As ObjectId In cogoIds
                        If cogoPnt.ObjectId = id Then
                            found = False
                            Exit For
                        End If
                    Next
                    If found = True Then '存在する場合
                        '記憶した座標と一致するポイントを格納する
                        For i = 0 To m_colPoint.Count - 1

                            'このポイントは出力対象か？
                            If cogoPnt.Location.X = m_colPoint.Item(i).X And cogoPnt.Location.Y = m_colPoint.Item(i).Y Then
                                Dim pnt3D As New Point3d(cogoPnt.Location.X, cogoPnt.Location.Y, cogoPnt.Location.Z)
                                pnt3dList.Add(pnt3D)
                                ' Stops at the first match, so duplicate retained coordinates do
                                ' not add a point twice.
                                Exit For
                            End If
                        Next i
                    End If
                Next
                ACADVBDotNetCls.WriteTempFile3D(pnt3dList, outputFileName, bFirst)
                tr.Commit()
            Catch ex As System.SystemException
                If Not tr Is Nothing Then tr.Abort()
                ret = False
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
        End Using
        Return ret
    End Function
#End Region

#Region "オブジェクトが地形線が"
    ''' <summary>
    ''' Prompts with msg and accepts only a FeatureLine exactly, not derived classes. Returns
    ''' ObjectId.Null when the user cancels or the pick fails. It uses the editor captured at
    ''' construction.
    ''' </summary>
    Private Function promptForFeatureLine(ByVal msg As String) As ObjectId

        ' Define what to select
        Dim opts As New PromptEntityOptions(vbLf & msg)
        opts.SetRejectMessage(vbLf & "The selected object is not a FeatureLine.")
        opts.AddAllowedClass(GetType(FeatureLine), False)

        ' Prompt for object selection
        Dim res As PromptEntityResult = m_Editor.GetEntity(opts)
        If res.Status = PromptStatus.OK Then

            ' Return the ObjectId of the selected object
            Return res.ObjectId
        End If

        ' No object selected or an error occurred
        Return ObjectId.Null
    End Function
#End Region

#Region "地形名取得"
    'この関数は地形を選択させ、そのIDを取得します。
    Private Function promptForTinSurface(ByVal txtString As String) As ObjectId

        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

        ' "サーフェスを選択してください"プロンプトを設定します。
        Dim opts As New PromptEntityOptions(vbLf & "Select a TIN Surface: ")
        opts.SetRejectMessage(vbLf & "The selected object is not a TIN Surface.")
        opts.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.Surface), False)

        'プロンプトが表示され、オブジェクトの選択が求められます。
        Dim res As PromptEntityResult = ed.GetEntity(opts)
        If res.Status = PromptStatus.OK Then

            ' 選択されたオブジェクトの ObjectID を返します
            Return res.ObjectId
        End If

        ' オブジェクトが選択されていないか、またはエラーが発生しました。
        Return ObjectId.Null
    End Function
#End Region

#Region "４．３次元ポイントグループファイル出力:ヘッダーと列数指定"
    'ファイル中にヘッダーをつけたり、列数を変えることができる。
    Public Shared Sub WriteTempFile2(ByVal pnt3dList As Point3dCollection, ByVal FileName As String)
        Dim SW = New System.IO.StreamWriter(FileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim i As Integer
        Dim recCount As Integer = 0
        For i = 0 To pnt3dList.Count - 1
            SW.Write(pnt3dList(i).X & "," & pnt3dList(i).Y & "," & pnt3dList(i).Z & "," & vbCrLf)
        Next
        SW.Close()
    End Sub
#End Region

#Region "フューチャーラインリスト集録"

    ''' <summary>
    ''' Collects every feature line reached through the drawing's sites. The flag is True when a
    ''' feature line's Description equals a fixed marker string, which SetFeautureLineByName can
    ''' assign. On error the entries gathered so far are returned, because the list was assigned
    ''' first.
    ''' </summary>
    Public Function GetFeauturelineList() As FlineDataInfo
        Dim flineList As New FlineDataInfo
        GetFeauturelineList = flineList
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            'アクティブ土木ドキュメントを取得
            Dim currentCivilDoc As CivilDocument = CivilApplication.ActiveDocument
            flineList.FlineDataNo = 0
            Try
                Dim acCivilDoc As CivilDocument = CivilApplication.ActiveDocument
                '  まず、土木計画コレクションを取得し、コレクションの
                '  各オブジェクトを採用
                Dim sites As ObjectIdCollection = acCivilDoc.GetSiteIds()
                For Each id As ObjectId In sites
                    Dim siteObj As Site = id.GetObject(OpenMode.ForRead)
                    '各地形線を採用
                    For Each enty As ObjectId In siteObj.GetFeatureLineIds()
                        '各地形線を逐一閲覧します。
                        Dim acFline As FeatureLine = enty.GetObject(OpenMode.ForRead)

                        If acFline.Description = "TENBA" Then
                            flineList.Add(acFline.Name, True, acFline, 0)
                        Else
                            flineList.Add(acFline.Name, False, acFline, 0)
                        End If
                    Next
                Next
                tr.Commit()
            Catch ex As System.SystemException
                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("Sample PerformProfileDemo Failed!" + Convert.ToChar(10))
                If Not tr Is Nothing Then tr.Abort()
            Finally
                If Not tr Is Nothing Then tr.Dispose()
            End Try
        End Using
    End Function

#End Region

#Region "フューチャーラインタイプセット"
    ''' <summary>
    ''' Sets the Description of the feature line with the given name and returns True if one
    ''' matched. Exit For leaves only the inner loop, so same-named feature lines in several sites
    ''' are all updated.
    ''' </summary>
    Public Function SetFeautureLineByName(ByVal FlineName As String, ByVal DescString As String) As Boolean
        SetFeautureLineByName = False
        Using lock As DocumentLock = Application.DocumentManager.MdiActiveDocument.LockDocument()
            Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()

                'アクティブ土木ドキュメントを取得
                Dim currentCivilDoc As CivilDocument = CivilApplication.ActiveDocument
                Try
                    Dim acCivilDoc As CivilDocument = CivilApplication.ActiveDocument
                    '  まず、土木計画コレクションを取得し、コレクションの
                    '  各オブジェクトを採用
                    Dim sites As ObjectIdCollection = acCivilDoc.GetSiteIds()
                    For Each id As ObjectId In sites
                        Dim siteObj As Site = id.GetObject(OpenMode.ForWrite)
                        '各地形線を採用
                        For Each enty As ObjectId In siteObj.GetFeatureLineIds()
                            '各地形線を逐一閲覧します。
                            Dim acFline As FeatureLine = enty.GetObject(OpenMode.ForWrite)

                            If acFline.Name = FlineName Then
                                acFline.Description = DescString
                                SetFeautureLineByName = True
                                Exit For
                            End If
                        Next
                    Next
                    tr.Commit()
                Catch ex As System.SystemException
                    Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("Sample PerformProfileDemo Failed!" + Convert.ToChar(10))
                    If Not tr Is Nothing Then tr.Abort()
                Finally
                    If Not tr Is Nothing Then tr.Dispose()
                End Try
            End Using
        End Using
    End Function
#End Region

#Region "フューチャーライン削除"
    ''' <summary>
    ''' Erases the feature line with the given name and returns True if one matched. As with the
    ''' description setter, a match in each site is erased, not just the first.
    ''' </summary>
    Public Function EraseFeautureLineByName(ByVal FlineName As String) As Boolean
        EraseFeautureLineByName = False
        Using lock As DocumentLock = Application.DocumentManager.MdiActiveDocument.LockDocument()
            Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()

                'アクティブ土木ドキュメントを取得
                Dim currentCivilDoc As CivilDocument = CivilApplication.ActiveDocument
                Try
                    Dim acCivilDoc As CivilDocument = CivilApplication.ActiveDocument
                    '  まず、土木計画コレクションを取得し、コレクションの
                    '  各オブジェクトを採用
                    Dim sites As ObjectIdCollection = acCivilDoc.GetSiteIds()
                    For Each id As ObjectId In sites
                        Dim siteObj As Site = id.GetObject(OpenMode.ForWrite)
                        '各地形線を採用
                        For Each enty As ObjectId In siteObj.GetFeatureLineIds()
                            '各地形線を逐一閲覧します。
                            Dim acFline As FeatureLine = enty.GetObject(OpenMode.ForWrite)

                            If acFline.Name = FlineName Then
                                acFline.Erase(True)
                                EraseFeautureLineByName = True
                                Exit For
                            End If
                        Next
                    Next
                    tr.Commit()
                Catch ex As System.SystemException
                    Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("Erase Futureline Failed!" + Convert.ToChar(10))
                    If Not tr Is Nothing Then tr.Abort()
                Finally
                    If Not tr Is Nothing Then tr.Dispose()
                End Try
            End Using
        End Using
    End Function
#End Region

#Region "地形線選択"
    ''' <summary>
    ''' Prompts for a feature line, with fname in the message, and accepts only exact FeatureLine
    ''' objects. Returns the object opened in a short transaction, or Nothing on cancel.
    ''' </summary>
    Public Function SelectFautureLine(ByVal fname As String) As FeatureLine
        Dim promptOptions As New PromptEntityOptions(vbLf & "DS> " & fname & "に対応する計画線を選択してください: ")
        Dim objEditor As Editor =
            Application.DocumentManager.MdiActiveDocument.Editor
        promptOptions.SetRejectMessage(vbLf & "DS> 計画線ではありません !")
        promptOptions.AddAllowedClass(GetType(FeatureLine), True)

        Dim promptResult As PromptEntityResult = objEditor.GetEntity(promptOptions)
        If PromptStatus.OK = promptResult.Status Then
            Dim idPolyline As ObjectId = promptResult.ObjectId
            Dim currentDb As Database = Application.DocumentManager.MdiActiveDocument.Database
            Using trans As Transaction = currentDb.TransactionManager.StartTransaction()
                Dim objPline As FeatureLine = DirectCast(idPolyline.GetObject(OpenMode.ForWrite), FeatureLine)
                trans.Commit()
                Return objPline
            End Using
        End If
        Return Nothing
    End Function
#End Region

#Region "各種ファイル操作"
    ''' <summary>
    ''' Returns the Name of the active document.
    ''' </summary>
    Public Function GetActiveAcadDocumentName() As String
        'アクティブドキュメント名を取得する
        Dim dm As DocumentCollection = Application.DocumentManager
        Dim tmpAcadDoc As Document = dm.MdiActiveDocument
        Return tmpAcadDoc.Name
    End Function

    ''' <summary>
    ''' Copies the template over any existing target, then stamps the copy's creation, write and
    ''' access times with the current time. On failure it shows an alert.
    ''' </summary>
    Public Sub CopyFIle(ByVal orgFIleName As String, ByVal toFileName As String)
        ' ファイルをコピーする
        Try
            My.Computer.FileSystem.CopyFile(orgFIleName, toFileName, True)
            FileDateUpdate(toFileName)
        Catch ex As System.SystemException
            Application.ShowAlertDialog("出力ファイルの作成に失敗しました!　テンプレートファイルを確認してください。")
            If Not ts Is Nothing Then ts.Abort()
        Finally
            If Not ts Is Nothing Then ts.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' DateTime.Now is read three times, so the three stamps can differ by a few ticks.
    ''' </summary>
    Public Sub FileDateUpdate(ByVal txtFileName As String)
        'ファイルの更新日付を更新する
        System.IO.File.SetCreationTime(txtFileName, DateTime.Now) 'ファイルの作成日時を現在の日時に設定
        System.IO.File.SetLastWriteTime(txtFileName, DateTime.Now) 'ファイルの更新日時を現在の日時に設定
        System.IO.File.SetLastAccessTime(txtFileName, DateTime.Now) 'ファイルの最終アクセス日時を現在の日時に設定

    End Sub

#End Region

#Region "グラフィック スクリーンショット作成"
    ''' <summary>
    ''' Captures the active document's view at its window size and saves it in the format implied by
    ''' the file extension. Returns False when no document is active.
    ''' </summary>
    Public Function CreatePreviewImage(ByVal fileName As String) As Boolean
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        If doc Is Nothing Then
            Return False
        End If
        Using img As Object = DocumentExtension.CapturePreviewImage(doc,
            Convert.ToUInt32(doc.Window.DeviceIndependentSize.Width),
            Convert.ToUInt32(doc.Window.DeviceIndependentSize.Height))
            img.Save(fileName, GetFormat(fileName))
            Return True
        End Using
    End Function
    ''' <summary>
    ''' Takes the text after the last dot, cut to three characters and compared case-insensitively,
    ''' and uses PNG when nothing matches. For example, "a.tiff" gives "tif", so TIFF, and "a.jpeg"
    ''' gives "jpe", so PNG. A name without a dot also gives PNG.
    ''' </summary>
    Public Shared Function GetFormat(filename As String) As ImageFormat
        Dim imgFormat As ImageFormat = ImageFormat.Png
        If filename.Contains(".") Then
            Dim ext As String = filename.Substring(filename.LastIndexOf(".") + 1)
            If ext.Length > 3 Then
                ext = ext.Substring(0, 3)
            End If
            Select Case ext.ToLower()
                Case "bmp"
                    imgFormat = ImageFormat.Bmp
                    Exit Select
                Case "gif"
                    imgFormat = ImageFormat.Gif
                    Exit Select
                Case "jpg"
                    imgFormat = ImageFormat.Jpeg
                    Exit Select
                Case "tif"
                    imgFormat = ImageFormat.Tiff
                    Exit Select
                Case "wmf"
                    imgFormat = ImageFormat.Wmf
                    Exit Select
                Case Else
                    imgFormat = ImageFormat.Png
                    Exit Select
            End Select
        End If
        Return imgFormat
    End Function

#End Region

#Region "https://forums.autodesk.com/t5/civil-3d-customization/how-to-find-the-area-of-a-grid-volume-surface-via-vb-net-api/m-p/7813938　で作成された新しいCalcGridArea関数"
    ''' <summary>
    ''' Returns the nodes of a GridInterval grid anchored at (Gx, Gy) that covers the bounding box
    ''' of PntCol with an extra cell beyond each edge. For example, with Gx 0, interval 1 and x from
    ''' 2.3 to 5.6: Int(-2.3) is -3, plus 1 gives -2, so xMin1 is 2. Int(5.6) plus 1 gives 6, so
    ''' xMax1 is 6, yielding columns 2, 3, 4, 5 and 6.
    ''' </summary>
    Public Shared Function CalcGridArea(ByVal Gx As Double, ByVal Gy As Double, ByVal PntCol As Point2dCollection) As Point2dCollection
        ' 領域の設定, 対角線の点を求める
        Dim TargetList As Point2dCollection = New Point2dCollection
        Dim i As Integer
        Dim xMin As Double = 99999999.99
        Dim yMin As Double = 99999999.99
        Dim xMax As Double = -99999999.99
        Dim yMax As Double = -99999999.99
        For i = 0 To PntCol.Count - 1
            xMin = Math.Min(xMin, PntCol.Item(i).X)
            yMin = Math.Min(yMin, PntCol.Item(i).Y)
            xMax = Math.Max(xMax, PntCol.Item(i).X)
            yMax = Math.Max(yMax, PntCol.Item(i).Y)
        Next i

        ' The +1 always adds a cell, even when an edge already lies on a grid line. For example,
        ' xMin 3 with Gx 0 still gives xMin1 2.
        Dim xMin1 As Double = Gx - (Int((Gx - xMin) / GridInterval) + 1) * GridInterval
        Dim yMin1 As Double = Gy - (Int((Gy - yMin) / GridInterval) + 1) * GridInterval
        Dim xMax1 As Double = Gx + (Int((xMax - Gx) / GridInterval) + 1) * GridInterval
        Dim yMax1 As Double = Gy + (Int((yMax - Gy) / GridInterval) + 1) * GridInterval 'フォームでの指示数に修正

        ' The cell counts are whole numbers because both ends sit on grid lines anchored at Gx and
        ' Gy.
        Dim x As Integer = (xMax1 - xMin1) / GridInterval
        Dim y As Integer = (yMax1 - yMin1) / GridInterval

        Dim LockOutOff As Double = GridInterval / 2
        Dim DownOutOff As Double = GridInterval / 2
        ' Both offsets end at zero, so the nodes lie on the grid lines themselves rather than at
        ' cell centers.
        LockOutOff = 0
        DownOutOff = 0

        Dim DX As Double = xMin1 + LockOutOff
        ' The loops run inclusively, giving (x+1) times (y+1) nodes.
        For i = 0 To x
            Dim dY As Double = yMin1 + DownOutOff
            For j = 0 To y
                TargetList.Add(New Point2d(DX, dY))
                dY = dY + GridInterval
            Next
            DX = DX + GridInterval
        Next
        Return TargetList

    End Function
#End Region

#Region "グリッドボリュームサーフェスから座標点の標高を求める関数"
    ''' <summary>
    ''' Returns the surface elevation at (x, y) as a boxed Double. Returns Nothing when the point is
    ''' off the surface or the lookup throws for any other reason. Callers test for Nothing to skip
    ''' the point.
    ''' </summary>
    Public Shared Function GetElevationAtXY(ByVal TargetGridVolSurface As GridVolumeSurface, ByVal x As Double, ByVal y As Double) As Object
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim elev As Double = TargetGridVolSurface.FindElevationAtXY(x, y)
                GetElevationAtXY = elev
                Exit Function

            Catch InvErr As InvalidOperationException
                ' This exception will be thrown if the
                ' (x,y) is outside the surface.
                GetElevationAtXY = Nothing
            Catch e As System.Exception
                GetElevationAtXY = Nothing
            End Try
        End Using
    End Function
#End Region

#Region "グリッドボリュームサーフェスから座標点の勾配を求める関数"
    ''' <summary>
    ''' Same pattern as GetElevationAtXY but returns the slope, with Nothing for points off the
    ''' surface or on any failure.
    ''' </summary>
    Public Shared Function GetSlopeAtXY(ByVal TargetGridVolSurface As GridVolumeSurface, ByVal x As Double, ByVal y As Double) As Object
        Using tr As Transaction = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            Try
                Dim Slop As Double = TargetGridVolSurface.FindSlopeAtXY(x, y)
                GetSlopeAtXY = Slop
                Exit Function

            Catch InvErr As InvalidOperationException
                ' This exception will be thrown if the
                ' (x,y) is outside the surface.
                GetSlopeAtXY = Nothing
            Catch e As System.Exception
                GetSlopeAtXY = Nothing
            End Try
        End Using
    End Function
#End Region

#Region "グリッドボリュームサーフェス平面2D面積を求める関数"
    ''' <summary>
    ''' Measures the surface's plan area. It temporarily switches the surface to a border style
    ''' found by fixed name (the last match wins), explodes it through blocks and 3D polylines down
    ''' to lines, and rebuilds each 3D polyline as a 2D polyline. It then sums their areas and
    ''' restores the original style. The surface must be open for write. Result becomes True only if
    ''' some line was found.
    ''' </summary>
    Public Shared Function Get2DArea(ByVal TargetGridVolSurface As GridVolumeSurface, ByRef Result As Boolean) As Double
        Get2DArea = 0.0
        Result = False

        ' Get the surface styles.
        Dim surfaceStyles As SurfaceStyleCollection =
              CivilApplication.ActiveDocument.Styles.SurfaceStyles

        Dim surfStyleID As ObjectId = TargetGridVolSurface.StyleId

        ' 境界表示用のスタイルを一時的に設定する
        For Each styleID As ObjectId In surfaceStyles
            Dim surfStyle As SurfaceStyle =
               styleID.GetObject(OpenMode.ForRead)
            ' If no style has this name, the surface keeps its own style for the explode.
            If surfStyle.Name = "MLIT-境界@サーフェス" Then
                TargetGridVolSurface.StyleId = styleID
            End If
        Next

        Dim dbObjColl As New DBObjectCollection
        TargetGridVolSurface.Explode(dbObjColl)
        For Each dbObj As Autodesk.AutoCAD.DatabaseServices.DBObject In dbObjColl
            Dim dbObj_dbObjColl As New DBObjectCollection
            If TypeOf (dbObj) Is BlockReference Then
            Else
                Continue For
            End If
            Dim blkRef As BlockReference
            blkRef = dbObj
            blkRef.Explode(dbObj_dbObjColl)
            For Each dbObj_dbObj As Autodesk.AutoCAD.DatabaseServices.DBObject In dbObj_dbObjColl
                Dim dbObj_dbObj_dbObjColl As New DBObjectCollection
                If TypeOf (dbObj_dbObj) Is Polyline3d Then
                Else
                    Continue For
                End If
                'もう少し詳しく、var.ExplodeToOwnerSpace();で展開されたラインを取得し、頂点を求めて、面積を2Dポリラインとしてコピーしてみた。
                Dim pLine3d As Polyline3d
                pLine3d = dbObj_dbObj
                pLine3d.Explode(dbObj_dbObj_dbObjColl)
                Dim i As Integer = 0
                Dim pLine As New Polyline
                For Each dbObj_dbObj_dbObj As Autodesk.AutoCAD.DatabaseServices.DBObject In dbObj_dbObj_dbObjColl
                    If TypeOf (dbObj_dbObj_dbObj) Is Line Then
                    Else
                        Continue For
                    End If
                    Result = True
                    Dim target As Line
                    target = dbObj_dbObj_dbObj
                    ' The first line adds both its start and end points, and later lines add only
                    ' their end, so segments are assumed to connect end to start. For example, a
                    ' 10 by 5 rectangle gives vertices (0,0), (10,0), (10,5), (0,5) and (0,0), and
                    ' an area of 50.
                    If i = 0 Then
                        pLine.AddVertexAt(i, New Point2d(target.StartPoint.X, target.StartPoint.Y), 0, 0, 0)
                        i += 1
                    End If
                    pLine.AddVertexAt(i, New Point2d(target.EndPoint.X, target.EndPoint.Y), 0, 0, 0)
                    i += 1
                Next
                ' Every exploded boundary adds its area, so the total is the sum over all boundary
                ' polylines.
                Get2DArea += pLine.Area
            Next
        Next

        ' Puts back the style captured before the swap, so the displayed style is unchanged after
        ' the call.
        TargetGridVolSurface.StyleId = surfStyleID

    End Function
#End Region

#Region "格子間隔を求める"

    ''' <summary>
    ''' Sets the shared spacing used for grid volume creation, sampling and CalcGridArea. It must be
    ''' called before any of them.
    ''' </summary>
    Public Sub SetGridInterval(ByVal interval As Double)
        GridInterval = interval
    End Sub

#End Region

    ''' <summary>
    ''' AutoCAD calls these on load and unload. They do nothing, so all setup happens when the
    ''' command runs.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize

    End Sub
    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub

End Class
