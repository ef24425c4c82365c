' Builds a corridor subassembly that places a retaining-wall cross-section on a benched fill or
' cut slope. The wall is a closed outline with a separate base slab under it. The registration
' overrides declare the inputs and three outputs. DrawImplement reads the inputs into a
' ReversTData, clamps negative values and loads the codes. It then either draws a fixed preview in
' layout mode or hands a BenchJPData to the fill or cut branch. Each branch searches the bench
' layers for where the wall top must sit, then adds slope, bench and wall points and links,
' keeping local coordinates minus CurrentSubassemblyOffset on every point.
Imports System.Runtime.InteropServices
Imports Autodesk.Civil.Settings
Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.DatabaseServices

Public Class ReversTtype
    Inherits SATemplate

    '共通のパラメーター
    Private Class ReversTData
        'A 側
        'B 最大法高
        'C 法先幅(0mは設定できないため）
        'H 擁壁根入れ深さ
        'I 擁壁底面幅
        'J 天端幅
        'K 控え擁壁基礎天端幅
        'L 擁壁前面基礎天端幅
        'M 基礎厚
        'N 基礎徳末(LからMの値にする）
        'F 根入れ法長
        'G　根入れ幅

        Public nSide As Integer '0 or 1 ；左側のときは　0から入ってくる　右側の時は　1から入ってくる
        ''' <summary>
        ''' Hmax is read only in the search threshold Hmax - Embedment - BottomWidth, which is 3.0 -
        ''' 0.7 - 0.4 = 1.9 with the defaults.
        ''' </summary>
        Public Hmax As Double
        ''' <summary>
        ''' BottomWide is the horizontal length of the wall bottom, and also the core of the base
        ''' slab width.
        ''' </summary>
        Public BottomWide As Double
        ''' <summary>
        ''' Embedment is the vertical drop from the wall toe or crown level down to the footing top.
        ''' </summary>
        Public Embedment As Double
        ''' <summary>
        ''' Despite its name, BottomWidth is used as a vertical thickness under the footing, not as
        ''' a horizontal width.
        ''' </summary>
        Public BottomWidth As Double
        ''' <summary>
        ''' CrownWidth is the horizontal run of the wall crown, and it is also subtracted from the
        ''' room available to the slope during the search.
        ''' </summary>
        Public CrownWidth As Double
        ''' <summary>
        ''' BackFootingWidth is the footing step on the slope side in the fill outline and the first
        ''' footing step in the cut outline.
        ''' </summary>
        Public BackFootingWidth As Double
        ''' <summary>
        ''' FrontFootingWidth is the footing step at the toe in the fill outline and the closing
        ''' footing step in the cut outline.
        ''' </summary>
        Public FrontFootingWidth As Double
        ''' <summary>
        ''' BaseThick is the vertical thickness of the base slab drawn under the wall.
        ''' </summary>
        Public BaseThick As Double
        ''' <summary>
        ''' BaseOverhang is how far the base slab reaches past the wall bottom at each end, so the
        ''' slab is BottomWide + 2 × BaseOverhang long.
        ''' </summary>
        Public BaseOverhang As Double
        ''' <summary>
        ''' The reciprocal of EmbedmentSlope is the slope handed to the surface intersection from
        ''' each slab end in the fill case.
        ''' </summary>
        Public EmbedmentSlope As Double '根入れ法
        ''' <summary>
        ''' EmbedmentOffset is the horizontal step from each slab corner to the point where that
        ''' surface search starts.
        ''' </summary>
        Public EmbedmentOffset As Double '根入れ幅


        ''' <summary>
        ''' dFlip is -1 when nSide is 1 and +1 for any other side value. Every horizontal step is
        ''' multiplied by it to mirror the drawing.
        ''' </summary>
        Public dFlip As Double

        ''' <summary>
        ''' ReversTtype_FillCodesFromTable fills positions 1 to 9 in a fixed order, and the drawing
        ''' code picks codes by those positions.
        ''' </summary>
        Public sPointCodesArray(9) As String '0 番は無視する
        ''' <summary>
        ''' ReversTtype_FillCodesFromTable fills positions 1 to 7, which the links read by position.
        ''' </summary>
        Public sLinkCodesArray(7) As String '0 番は無視する

        ''' <summary>
        ''' Position 1 codes the wall outline shape and position 2 codes the base slab shape.
        ''' </summary>
        Public sShapeCodesArray(2) As String '0 番は無視する
    End Class

    ''' <summary>
    ''' These defaults serve three purposes: they are registered as parameter defaults, used when a
    ''' read fails, and used for some of the negative-value resets.
    ''' </summary>
    Private Const c_nSideDefault As Integer = 0
    Private Const c_dblHmaxDefault As Double = 3.0#
    Private Const c_dblBottomWideDefault As Double = 2.0#
    Private Const c_dblEmbedmentDefault As Double = 0.7 '根入れ深さ
    Private Const c_dblBottomWidthDefault As Double = 0.4
    Private Const c_dblCrownWidthDefault As Double = 0.4 '天端幅
    Private Const c_dblBackFootingWidthDefault As Double = 1.2
    Private Const c_dblFrontFootingWidthDefault As Double = 0.4
    Private Const c_dblBaseThickDefault As Double = 0.3
    Private Const c_dblBaseOverhangDefault As Double = 0.1
    Private Const c_dblEmbedmentSlopeDefault As Double = 0.5
    Private Const c_dblEmbedmentOffsetDefault As Double = 0.3

    'サブアセンブリの各オリジンとポイントへの入り口
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        ' Only the base registration runs here. Any error is handed to RecordError instead of
        ' propagating to the caller.
        MyBase.GetLogicalNamesImplement(corridorState)
        On Error GoTo ErrorHandler

        ' Leaves before the label so that the success path does not fall into the handler.
        Exit Sub
ErrorHandler:
        RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    'パラメータを受取る
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        On Error GoTo ErrorHandler

        ' Each Add pairs a parameter name with its default. The names must match the strings read
        ' back in DrawImplement, or the draw silently uses the default constants.
        Dim iParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim iParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble

        ' Side is registered as a long. A value of 1 mirrors the wall through dFlip, and any other
        ' value draws it unmirrored.
        iParamsLong.Add("Side", c_nSideDefault)
        iParamsDouble.Add("Hmax", c_dblHmaxDefault)
        iParamsDouble.Add("BottomWide", c_dblBottomWideDefault)
        iParamsDouble.Add("Embedment", c_dblEmbedmentDefault) '根入れ深さ
        iParamsDouble.Add("BottomWidth", c_dblBottomWidthDefault)
        iParamsDouble.Add("CrownWidth", c_dblCrownWidthDefault) '天端幅
        iParamsDouble.Add("BackFootingWidth", c_dblBackFootingWidthDefault)
        iParamsDouble.Add("FrontFootingWidth", c_dblFrontFootingWidthDefault)
        iParamsDouble.Add("BaseThick", c_dblBaseThickDefault)
        iParamsDouble.Add("BaseOverhang", c_dblBaseOverhangDefault)
        iParamsDouble.Add("EmbedmentSlope", c_dblEmbedmentSlopeDefault)  '根入れ法
        iParamsDouble.Add("EmbedmentOffset", c_dblEmbedmentOffsetDefault)  '根入れ幅

        Exit Sub
ErrorHandler:
        RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        On Error GoTo ErrorHandler

        Dim iParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamDouble As ParamDouble
        ' The three outputs start at 0 here. During drawing, AddReversTPointFill or
        ' AddReversTPointCut adds them again under the same names with real elevations. The
        ' Nothing checks avoid setting Access when Add gives back no object.
        oParamDouble = iParamsDouble.Add("cope level", 0.0#)
        If Not oParamDouble Is Nothing Then
            oParamDouble.Access = ParamAccessType.Output
        End If
        oParamDouble = iParamsDouble.Add("Slope toe", 0.0#)
        If Not oParamDouble Is Nothing Then
            oParamDouble.Access = ParamAccessType.Output
        End If
        oParamDouble = iParamsDouble.Add("Height", 0.0#)
        If Not oParamDouble Is Nothing Then
            oParamDouble.Access = ParamAccessType.Output
        End If
        Exit Sub
ErrorHandler:
        RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        ' Reads and checks every input, loads the codes, then draws either the layout preview or
        ' the real wall. Any exception is recorded instead of being thrown to the corridor.
        Try
            'パラメーターのデータの取得　共通項目を作成する
            Dim data As BenchJPData = New BenchJPData()
            Dim datarev As ReversTData = New ReversTData()

            ' The corridor state and its parameter collections are kept on data so that the reads
            ' below go through one object.
            data.oRwyState = corridorState
            data.iParamsLong = data.oRwyState.ParamsLong
            data.iParamsDouble = data.oRwyState.ParamsDouble

            '左右情報の取得
            Try
                ' Every read below is wrapped in its own Try, so one missing or unreadable
                ' parameter falls back to its default constant without stopping the others.
                datarev.nSide = data.iParamsLong.Value("Side")
            Catch ex As Exception
                datarev.nSide = c_nSideDefault
            End Try

            ' For example, Side 1 gives dFlip -1, so a CrownWidth step of 0.4 becomes -0.4 in
            ' offset.
            datarev.dFlip = 1.0#
            If datarev.nSide = 1 Then
                datarev.dFlip = -1.0#
            End If

            'パラメーター；最大法高
            Try
                datarev.Hmax = data.iParamsDouble.Value("Hmax")
            Catch ex As Exception
                datarev.Hmax = c_dblHmaxDefault
            End Try
            'パラメーター：最大抑え盛土幅
            Try
                datarev.BottomWide = data.iParamsDouble.Value("BottomWide")
            Catch ex As Exception
                datarev.BottomWide = c_dblBottomWideDefault
            End Try
            'パラメーター；擁壁根入れ深さ
            Try
                datarev.Embedment = data.iParamsDouble.Value("Embedment")
            Catch ex As Exception
                datarev.Embedment = c_dblEmbedmentDefault
            End Try

            'パラメーター：擁壁底面幅
            Try
                datarev.BottomWidth = data.iParamsDouble.Value("BottomWidth")
            Catch ex As Exception
                datarev.BottomWidth = c_dblBottomWidthDefault
            End Try
            'パラメーター：小段の幅
            Try
                datarev.CrownWidth = data.iParamsDouble.Value("CrownWidth")
            Catch ex As Exception
                datarev.CrownWidth = c_dblCrownWidthDefault
            End Try
            'パラメーター：控え擁壁基礎天端幅

            Try
                datarev.BackFootingWidth = data.iParamsDouble.Value("BackFootingWidth")
            Catch ex As Exception
                datarev.BackFootingWidth = c_dblBackFootingWidthDefault
            End Try
            'パラメーター：前面擁壁基礎天端幅

            Try
                datarev.FrontFootingWidth = data.iParamsDouble.Value("FrontFootingWidth")
            Catch ex As Exception
                datarev.FrontFootingWidth = c_dblFrontFootingWidthDefault
            End Try
            'パラメーター：前面擁壁基礎厚
            Try
                datarev.BaseThick = data.iParamsDouble.Value("BaseThick")
            Catch ex As Exception
                datarev.BaseThick = c_dblBaseThickDefault
            End Try
            'パラメーター：徳末
            Try
                datarev.BaseOverhang = data.iParamsDouble.Value("BaseOverhang")
            Catch ex As Exception
                datarev.BaseOverhang = c_dblBaseOverhangDefault
            End Try
            'パラメーター：根入れ法
            Try
                datarev.EmbedmentSlope = data.iParamsDouble.Value("EmbedmentSlope")
            Catch ex As Exception
                datarev.EmbedmentSlope = c_dblEmbedmentSlopeDefault
            End Try
            'パラメーター：根入れ幅
            Try
                datarev.EmbedmentOffset = data.iParamsDouble.Value("EmbedmentOffset")
            Catch ex As Exception
                datarev.EmbedmentOffset = c_dblEmbedmentOffsetDefault
            End Try
            '----------

            '入力パラメータのチェック

            If datarev.Hmax < 0 Then
                ' A negative input is recorded under the parameter's name and replaced, and
                ' drawing goes on. Zero passes every check. Some resets use literals that equal
                ' the defaults rather than the constants.
                RecordError(-2147221484, "Hmax", "ReversTtype")
                datarev.Hmax = 3.0#
            End If
            If datarev.BottomWide < 0 Then
                RecordError(-2147221484, "BottomWide", "ReversTtype")
                datarev.BottomWide = 2.0#
            End If
            If datarev.Embedment < 0 Then
                RecordError(-2147221484, "Embedment", "ReversTtype")
                datarev.Embedment = c_dblEmbedmentDefault
            End If
            If datarev.BottomWidth < 0 Then
                RecordError(-2147221484, "BottomWidth", "ReversTtype")
                datarev.BottomWidth = 0.4
            End If
            If datarev.CrownWidth < 0 Then
                RecordError(-2147221484, "CrownWidth", "ReversTtype")
                datarev.CrownWidth = 0.4
            End If
            If datarev.BackFootingWidth < 0 Then
                RecordError(-2147221484, "BackFootingWidth", "ReversTtype")
                datarev.BackFootingWidth = c_dblBackFootingWidthDefault
            End If
            If datarev.FrontFootingWidth < 0 Then
                RecordError(-2147221484, "FrontFootingWidth", "ReversTtype")
                datarev.FrontFootingWidth = 0.4
            End If
            If datarev.BaseThick < 0 Then
                RecordError(-2147221484, "BaseThick", "ReversTtype")
                datarev.BaseThick = 0.3
            End If
            If datarev.BaseOverhang < 0 Then
                RecordError(-2147221484, "BaseOverhang", "ReversTtype")
                datarev.BaseOverhang = c_dblBaseOverhangDefault
            End If
            If datarev.EmbedmentSlope < 0 Then
                RecordError(-2147221484, "EmbedmentSlope", "ReversTtype")
                datarev.EmbedmentSlope = 0.5
            End If
            If datarev.EmbedmentOffset < 0 Then
                RecordError(-2147221484, "EmbedmentOffset", "ReversTtype")
                datarev.EmbedmentOffset = 0.3

            End If

            ' Codes are loaded before the mode test because both the layout preview and the real
            ' drawing read them.
            Me.ReversTtype_FillCodesFromTable(datarev.sPointCodesArray, datarev.sLinkCodesArray, datarev.sShapeCodesArray)

            ' In layout mode only the fixed preview is drawn and the method returns. There is no
            ' bench search and no surface intersection.
            If data.oRwyState.Mode = CorridorMode.Layout Then
                DoLayoutMode(corridorState, datarev)
                Exit Sub
            End If

            data = New BenchJPData()
            ' The wall is drawn only when nSide 0 meets bLookRight True, or nSide 1 meets
            ' bLookRight False, and bNeedRetainingWall is set. Otherwise nothing is added.
            If ((datarev.nSide = 0 And data.bLookRight = True) Or _
            (datarev.nSide = 1 And data.bLookRight = False)) And data.bNeedRetainingWall Then
                'Preparing data for shape draw operation
                DoReversTtype(data, datarev)
            End If

            Exit Sub
        Catch ex As Exception
            ' In VB the Catch fills the Err object, so the number, text and source reported here
            ' come from the caught exception.
            RecordError(Err.Number, Err.Description, Err.Source)
        End Try

    End Sub

    ''' <summary>
    ''' Draws a preview outline from literal sizes and ignores the parameter values. With dFlip +1
    ''' the points are (0,0), (0.4,0), (0.4,-2.6), (0.8,-2.6), (0.8,-3.0), (-1.2,-3.0), (-1.2,-2.6)
    ''' and (0,-2.6).
    ''' </summary>
    Private Sub DoLayoutMode(ByVal corridorState As CorridorState, ByRef datarev As ReversTData)
        Dim iPoints As PointCollection = corridorState.Points
        Dim dStationLP As Double
        Dim dOffsetLP As Double
        Dim sPoint(16) As Autodesk.Civil.DatabaseServices.Point

        ' Whatever their names, the first variable is passed as horizontal offset and the second
        ' as elevation.
        dStationLP = 0.0#
        dOffsetLP = 0.0#

        sPoint(0) = iPoints.Add(dStationLP, dOffsetLP, "")
        sPoint(0).Codes.Add(datarev.sPointCodesArray(2))

        ' The literals mirror the defaults: 0.4 matches CrownWidth, 2.6 + 0.4 gives the 3.0 Hmax
        ' and 2.0 matches BottomWide. The back step uses the BackFootingWidth constant, not the
        ' parameter.
        dStationLP = 0.0# + 0.4 * datarev.dFlip
        dOffsetLP = 0.0#
        sPoint(1) = iPoints.Add(dStationLP, dOffsetLP, "")
        sPoint(1).Codes.Add(datarev.sPointCodesArray(7))
        sPoint(1).Codes.Add(datarev.sPointCodesArray(9))

        dStationLP = dStationLP
        dOffsetLP = dOffsetLP - 2.6
        sPoint(2) = iPoints.Add(dStationLP, dOffsetLP, "")

        dStationLP = dStationLP + 0.4 * datarev.dFlip
        dOffsetLP = dOffsetLP
        sPoint(3) = iPoints.Add(dStationLP, dOffsetLP, "")

        dStationLP = dStationLP
        dOffsetLP = dOffsetLP - 0.4
        sPoint(4) = iPoints.Add(dStationLP, dOffsetLP, "")

        dStationLP = dStationLP - 2.0# * datarev.dFlip
        dOffsetLP = dOffsetLP
        sPoint(5) = iPoints.Add(dStationLP, dOffsetLP, "")

        dStationLP = dStationLP
        dOffsetLP = dOffsetLP + 0.4
        sPoint(6) = iPoints.Add(dStationLP, dOffsetLP, "")

        dStationLP = dStationLP + c_dblBackFootingWidthDefault * datarev.dFlip
        dOffsetLP = dOffsetLP
        sPoint(7) = iPoints.Add(dStationLP, dOffsetLP, "")

        ' The preview adds eight links in a closed ring from the first point back to itself. No
        ' shape is built from them.
        Dim iLinks As LinkCollection = corridorState.Links

        Dim oPs(1) As Autodesk.Civil.DatabaseServices.Point
        Dim oLinks(7) As Autodesk.Civil.DatabaseServices.Link
        oPs(0) = sPoint(0)
        oPs(1) = sPoint(1)
        oLinks(0) = iLinks.Add(oPs, "")
        ' Only the crown link carries codes, taken from link positions 1 and 3. The other seven
        ' links are uncoded.
        oLinks(0).Codes.Add(datarev.sLinkCodesArray(1))
        oLinks(0).Codes.Add(datarev.sLinkCodesArray(3))

        oPs(0) = sPoint(1)
        oPs(1) = sPoint(2)
        oLinks(1) = iLinks.Add(oPs, "")

        oPs(0) = sPoint(2)
        oPs(1) = sPoint(3)
        oLinks(2) = iLinks.Add(oPs, "")
        oPs(0) = sPoint(3)
        oPs(1) = sPoint(4)
        oLinks(3) = iLinks.Add(oPs, "")

        oPs(0) = sPoint(4)
        oPs(1) = sPoint(5)
        oLinks(4) = iLinks.Add(oPs, "")

        oPs(0) = sPoint(5)
        oPs(1) = sPoint(6)
        oLinks(5) = iLinks.Add(oPs, "")

        oPs(0) = sPoint(6)
        oPs(1) = sPoint(7)
        oLinks(6) = iLinks.Add(oPs, "")

        oPs(0) = sPoint(7)
        oPs(1) = sPoint(0)
        oLinks(7) = iLinks.Add(oPs, "")


    End Sub

    '盛り土法の終点がコリドーエリアを超えた場合  そこら辺の作成
    Private Sub DoReversTtype(ByRef data As BenchJPData, ByRef datarev As ReversTData)

        '土工区分を求める

        If data.bFillSituation = True Then
            ' bFillSituation decides between the two branches. It is set on the BenchJPData before
            ' this point and is not changed here.
            DoReversTtypeFill(data, datarev)
        Else
            DoReversTtypeCut(data, datarev)
        End If
    End Sub
    ''' <summary>
    ''' Searches the fill bench layers, which are indexed from 1, for the place where the wall crown
    ''' must sit. It then works out that point's local offset and elevation and passes both to
    ''' DoDrawFill.
    ''' </summary>
    Private Sub DoReversTtypeFill(ByRef data As BenchJPData, ByRef datarev As ReversTData)

        '----------

        '小段までの距離を求める

        '縦横ともに法小段を集計する

        '目標Ｚの地点を求める

        Dim dPreTotalSlope As Double
        Dim dPreTotalZHight As Double
        Dim dSlopeX As Double
        Dim dSlopeZ As Double

        ' bLookRight is recomputed from data.nSide, not from datarev.nSide.
        data.bLookRight = (data.nSide = 0)

        ' Offsets are taken relative to the subassembly origin by removing
        ' CurrentSubassemblyOffset. The later surface searches add local coordinates back onto
        ' oOriginStart.
        data.oOriginStart.Station = data.oRwyState.CurrentStation
        data.oOriginStart.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOriginStart.Elevation = data.oRwyState.CurrentElevation

        data.oOrigin.Station = data.oRwyState.CurrentStation
        data.oOrigin.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOrigin.Elevation = data.oRwyState.CurrentElevation

        '法長
        Dim TotalOffset As Double
        TotalOffset = 0.0#

        Dim isFind1 As Boolean = False
        Dim isFind2 As Boolean = False

        'ベンチデータを検索する
        Dim nBench As Integer
        Dim nLayer As Integer
        Dim dPreTotalSlopeByTotalZhigth As Double
        ' The extra pass, nBench = nFillMaxBenchs + 1, only warns and leaves, so the loop ends
        ' either through that exit or through Exit For with one flag set. After the loop, nBench
        ' is the layer that was found. When nFillMaxBenchs is 0, the first pass warns and exits.
        For nBench = 1 To data.nFillMaxBenchs + 1
            If nBench = (data.nFillMaxBenchs + 1) Then
                RecordWarning(data.oRwyState, -2147221499, "Maximum number of benches reached", True)
                Exit Sub
            End If
            TotalOffset = 0.0#
            dPreTotalSlopeByTotalZhigth = 0.0#
            For nLayer = 1 To nBench
                ' Runs through every layer up to nBench. Each layer adds its horizontal face run
                ' (Hmax × Slope) and drops Hmax. Each earlier layer's bench adds its width across
                ' and |width| × bench slope up. dPreTotalSlope and dPreTotalZHight keep the totals
                ' at the top of the last face.
                TotalOffset = TotalOffset + (data.cFillHmax(nLayer).dvalue * data.cFillSlope(nLayer).dvalue) * datarev.dFlip
                dPreTotalSlopeByTotalZhigth = dPreTotalSlopeByTotalZhigth - data.cFillHmax(nLayer).dvalue
                If nLayer < nBench Then
                    TotalOffset = TotalOffset + data.cFillBenchWidth(nLayer).dvalue * datarev.dFlip
                    dPreTotalSlopeByTotalZhigth = dPreTotalSlopeByTotalZhigth + System.Math.Abs(data.cFillBenchWidth(nLayer).dvalue) * data.cFillBenchSlope(nLayer).dvalue
                    dPreTotalSlope = TotalOffset
                    dPreTotalZHight = dPreTotalSlopeByTotalZhigth
                End If
            Next
            '根入れ地点のチェック
            If (System.Math.Abs(data.Yrow) - System.Math.Abs(dPreTotalSlopeByTotalZhigth)) <= (datarev.Hmax - datarev.Embedment - datarev.BottomWidth) Then
                '   法小段幅を検索する

                Dim Xc As Double
                Xc = datarev.CrownWidth

                ' Xc is the horizontal room left for the slope once the origin offset, dRowOffset
                ' and the crown are taken off Xrow. For example, Xrow 4.4 with zero offsets and
                ' crown 0.4 gives 4.0.
                Xc = System.Math.Abs(data.Xrow) - System.Math.Abs(data.oOriginStart.Offset) - System.Math.Abs(data.dRowOffset) - System.Math.Abs(Xc)
                ' The crown falls on this layer's face when the room is shorter than the run
                ' reached so far. For example, 4.0 against a 5 × 1.5 = 7.5 run sets isFind1.
                If System.Math.Abs(Xc) < System.Math.Abs(TotalOffset) Then
                    isFind1 = True
                    Exit For
                End If

            End If
            ' Keeps the totals at the foot of this face, so that a hit on the following bench is
            ' measured from there.
            dPreTotalSlope = TotalOffset
            dPreTotalZHight = dPreTotalSlopeByTotalZhigth

            ' Adds bench nBench and tests again. A hit here sets isFind2 and means the crown lies
            ' on the bench. For example, room 7.6 misses the 7.5 face but fits within 7.5 + 1.5 =
            ' 9.0.
            TotalOffset = TotalOffset + data.cFillBenchWidth(nBench).dvalue * datarev.dFlip
            dPreTotalSlopeByTotalZhigth = dPreTotalSlopeByTotalZhigth + System.Math.Abs(data.cFillBenchWidth(nBench).dvalue) * data.cFillBenchSlope(nBench).dvalue


            '根入れ地点のチェック
            If (System.Math.Abs(data.Yrow) - System.Math.Abs(dPreTotalSlopeByTotalZhigth)) <= (datarev.Hmax - datarev.Embedment - datarev.BottomWidth) Then

                Dim Xc As Double
                Xc = datarev.CrownWidth
                Xc = System.Math.Abs(data.Xrow) - System.Math.Abs(data.oOriginStart.Offset) - System.Math.Abs(data.dRowOffset) - System.Math.Abs(Xc)
                If System.Math.Abs(Xc) < System.Math.Abs(TotalOffset) Then
                    isFind2 = True
                    Exit For
                End If

            End If
            dPreTotalSlope = TotalOffset
            dPreTotalZHight = dPreTotalSlopeByTotalZhigth
        Next

        ' Stops with an error when the slope before the wall, plus the offsets and the crown,
        ' already reaches Xrow, which leaves no room for the wall.
        If System.Math.Abs(dPreTotalSlope) + System.Math.Abs(data.oOriginStart.Offset) + System.Math.Abs(data.dRowOffset) + System.Math.Abs(datarev.CrownWidth) >= System.Math.Abs(data.Xrow) Then
            RecordError(0, "パラメーターが合わない", "LType")
            Exit Sub
        End If

        Dim ParamLayer As Integer
        ParamLayer = nBench
        'パラメーター１ 「法面の勾配」　傾斜
        Dim dslope As Double
        ' On a face, the drop equals the horizontal distance divided by the face slope. For
        ' example, dSlopeX 4.0 at slope 1.5 from totals (0, 0) gives dSlopeZ = -4.0 / 1.5 ≈
        ' -2.667.
        If isFind1 = True Then
            dslope = data.cFillSlope(ParamLayer).dvalue
            dSlopeX = (System.Math.Abs(data.Xrow) - System.Math.Abs(data.oOriginStart.Offset) - data.dRowOffset - datarev.CrownWidth) * datarev.dFlip
            dSlopeZ = System.Math.Abs(dSlopeX - dPreTotalSlope) / dslope * (-1) + dPreTotalZHight

        ElseIf (isFind2 = True) Then
            ' On a bench, the rise equals the horizontal distance times the bench slope. A flat
            ' bench keeps the elevation of the face foot, so room 7.6 after a 7.5 × -5 face gives
            ' the point (7.6, -5).
            dslope = data.cFillBenchSlope(ParamLayer).dvalue
            If dslope = 0.0# Then
                dSlopeX = (System.Math.Abs(data.Xrow) - System.Math.Abs(data.oOriginStart.Offset) - data.dRowOffset - datarev.CrownWidth) * datarev.dFlip
                dSlopeZ = dPreTotalZHight
            Else
                dSlopeX = (System.Math.Abs(data.Xrow) - System.Math.Abs(data.oOriginStart.Offset) - data.dRowOffset - datarev.CrownWidth) * datarev.dFlip
                dSlopeZ = System.Math.Abs(dSlopeX - dPreTotalSlope) * dslope + dPreTotalZHight
            End If
        End If

        If isFind1 = True Then
            ' bStopSlope True tells DoDrawFill that the crown point lies on the face of BenchNum,
            ' so that face is not drawn to its full foot.
            DoDrawFill(data, datarev, True, ParamLayer, dSlopeX, dSlopeZ)
        ElseIf isFind2 = True Then
            DoDrawFill(data, datarev, False, ParamLayer, dSlopeX, dSlopeZ)
        End If


    End Sub
    ''' <summary>
    ''' Mirrors the fill search for the cut bench layers, whose arrays are read from index 2 so that
    ''' layer n uses entry n + 1. It computes the crown height and passes it to DoDrawCut.
    ''' </summary>
    Private Sub DoReversTtypeCut(ByRef data As BenchJPData, ByRef datarev As ReversTData)

        '----------

        '小段までの距離を求める

        '縦横ともに法小段を集計する

        '目標Ｚの地点を求める

        Dim dPreTotalSlope As Double
        Dim dPreTotalZHight As Double
        Dim dClaimx As Double
        Dim dClaimy As Double
        Dim Xc As Double

        data.bLookRight = (data.nSide = 0)

        data.oOriginStart.Station = data.oRwyState.CurrentStation
        data.oOriginStart.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOriginStart.Elevation = data.oRwyState.CurrentElevation

        data.oOrigin.Station = data.oRwyState.CurrentStation
        data.oOrigin.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOrigin.Elevation = data.oRwyState.CurrentElevation

        '法長
        Dim TotalOffset As Double
        TotalOffset = 0.0#

        Dim isFind1 As Boolean = False
        Dim isFind2 As Boolean = False

        'ベンチデータを検索する
        Dim nBench As Integer
        Dim nLayer As Integer
        Dim dPreTotalSlopeByTotalZhigth As Double
        ' The same loop rule as the fill search applies: the extra pass warns and exits, so after
        ' the loop nBench is the found layer.
        For nBench = 1 To data.nCutMaxBenchs + 1
            If nBench = (data.nCutMaxBenchs + 1) Then
                RecordWarning(data.oRwyState, -2147221499, "Maximum number of benches reached", True)
                Exit Sub
            End If
            TotalOffset = 0.0#
            dPreTotalSlopeByTotalZhigth = 0.0#
            For nLayer = 1 To nBench
                ' In cut, each face raises the total by Hmax and each earlier bench lowers it by
                ' |width| × bench slope, the reverse of the fill signs.
                TotalOffset = TotalOffset + (data.cCutHmax(nLayer + 1).dvalue * data.cCutSlope(nLayer + 1).dvalue) * datarev.dFlip
                dPreTotalSlopeByTotalZhigth = dPreTotalSlopeByTotalZhigth + data.cCutHmax(nLayer + 1).dvalue
                If nLayer < nBench Then
                    TotalOffset = TotalOffset + data.cCutBenchWidth(nLayer + 1).dvalue * datarev.dFlip
                    dPreTotalSlopeByTotalZhigth = dPreTotalSlopeByTotalZhigth - System.Math.Abs(data.cCutBenchWidth(nLayer + 1).dvalue) * data.cCutBenchSlope(nLayer + 1).dvalue
                    dPreTotalSlope = TotalOffset
                    dPreTotalZHight = dPreTotalSlopeByTotalZhigth
                End If
            Next
            '根入れ地点のチェック
            If (System.Math.Abs(data.Yrow) - System.Math.Abs(dPreTotalSlopeByTotalZhigth)) <= (datarev.Hmax - datarev.Embedment - datarev.BottomWidth) Then
                '   法小段幅を検索する

                Xc = System.Math.Abs(data.Xrow) - System.Math.Abs(data.oOriginStart.Offset) - System.Math.Abs(data.dRowOffset) - System.Math.Abs(datarev.CrownWidth)
                If System.Math.Abs(Xc) < System.Math.Abs(TotalOffset) Then
                    isFind1 = True
                    Exit For
                End If

            End If
            dPreTotalSlope = TotalOffset
            dPreTotalZHight = dPreTotalSlopeByTotalZhigth

            TotalOffset = TotalOffset + data.cCutBenchWidth(nBench + 1).dvalue * datarev.dFlip
            dPreTotalSlopeByTotalZhigth = dPreTotalSlopeByTotalZhigth - System.Math.Abs(data.cCutBenchWidth(nBench + 1).dvalue) * data.cCutBenchSlope(nBench + 1).dvalue


            '根入れ地点のチェック
            If (System.Math.Abs(data.Yrow) - System.Math.Abs(dPreTotalSlopeByTotalZhigth)) <= (datarev.Hmax - datarev.Embedment - datarev.BottomWidth) Then

                Xc = System.Math.Abs(data.Xrow) - System.Math.Abs(data.oOriginStart.Offset) - System.Math.Abs(data.dRowOffset) - System.Math.Abs(datarev.CrownWidth)
                If System.Math.Abs(Xc) < System.Math.Abs(TotalOffset) Then
                    isFind2 = True
                    Exit For
                End If

            End If
            dPreTotalSlope = TotalOffset
            dPreTotalZHight = dPreTotalSlopeByTotalZhigth
        Next

        ' Stops with an error when the slope before the wall, plus the offsets and the crown,
        ' already reaches Xrow.
        If System.Math.Abs(dPreTotalSlope) + System.Math.Abs(data.oOriginStart.Offset) + System.Math.Abs(data.dRowOffset) + System.Math.Abs(datarev.CrownWidth) >= System.Math.Abs(data.Xrow) Then
            RecordError(0, "パラメーターが合わない", "LType")
            Exit Sub
        End If

        Dim ParamLayer As Integer
        ParamLayer = nBench
        'パラメーター１ 「法面の勾配」　傾斜
        Dim dslope As Double
        Dim ddd As Double
        ' For example, with a first cut layer of Hmax 5 and slope 1.0, |Yrow| 6 and Xrow 4.4, the
        ' totals before it stay at 0. ddd = (4.4 - 0.4) / 1.0 = 4.0 and dClaimy = 6 - 0 - 4.0 =
        ' 2.0.
        If isFind1 = True Then

            dslope = data.cCutSlope(ParamLayer + 1).dvalue
            ' The horizontal claim is just the crown run, because in cut the wall is built at the
            ' subassembly origin and the slope starts beyond it.
            dClaimx = datarev.CrownWidth * datarev.dFlip
            ddd = (System.Math.Abs(data.Xrow) - System.Math.Abs(data.oOriginStart.Offset) - System.Math.Abs(data.dRowOffset) - datarev.CrownWidth - System.Math.Abs(dPreTotalSlope)) / System.Math.Abs(dslope)
            dClaimy = System.Math.Abs(data.Yrow) - (System.Math.Abs(dPreTotalZHight)) - System.Math.Abs(ddd)

        ElseIf (isFind2 = True) Then
            dslope = data.cCutBenchSlope(ParamLayer + 1).dvalue

            ' For a flat bench, dClaimy takes dPreTotalZHight as it is rather than its absolute
            ' value.
            If dslope = 0.0# Then
                dClaimx = datarev.CrownWidth * datarev.dFlip
                dClaimy = System.Math.Abs(data.Yrow) - (dPreTotalZHight)
            Else
                dClaimx = datarev.CrownWidth * datarev.dFlip
                ddd = (System.Math.Abs(data.Xrow) - System.Math.Abs(data.oOriginStart.Offset) - System.Math.Abs(data.dRowOffset) - datarev.CrownWidth - System.Math.Abs(dPreTotalSlope)) / System.Math.Abs(dslope)
                dClaimy = System.Math.Abs(data.Yrow) - (System.Math.Abs(dPreTotalZHight)) - System.Math.Abs(ddd)
            End If
        End If

        If isFind1 = True Then
            ' bStopSlope True means the crown height came from a face hit rather than a bench hit.
            DoDrawCut(data, datarev, True, ParamLayer, dClaimx, dClaimy)
        ElseIf isFind2 = True Then
            DoDrawCut(data, datarev, False, ParamLayer, dClaimx, dClaimy)

        End If

    End Sub

    ''' <summary>
    ''' Adds the fill slope from the subassembly origin down to the crown point, then has
    ''' AddReversTPointFill hang the wall off that point. data.nBenchCount counts the full layers
    ''' already drawn and is advanced here.
    ''' </summary>
    Private Sub DoDrawFill(ByRef data As BenchJPData, ByRef datarev As ReversTData, ByRef bStopSlope As Boolean, ByRef BenchNum As Integer, ByRef dClaimX As Double, ByRef dClaimY As Double)

        Dim iPoints As PointCollection = data.oRwyState.Points
        Dim dStationLP As Double
        Dim dOffsetLP As Double
        dStationLP = 0.0#
        dOffsetLP = 0.0#
        Dim LastPoint As Autodesk.Civil.DatabaseServices.Point
        ' The first point is the local origin. Every point stores the local offset minus
        ' CurrentSubassemblyOffset, and readers add it back.
        LastPoint = iPoints.Add(dStationLP - data.oRwyState.CurrentSubassemblyOffset, dOffsetLP, "")
        LastPoint.Codes.Add(data.sPointCodesArray(2))

        Dim iLinks As LinkCollection = data.oRwyState.Links


        Dim oPs(1) As Autodesk.Civil.DatabaseServices.Point
        Dim point1 As Autodesk.Civil.DatabaseServices.Point

        Dim dTotalSlope As Double
        Dim dTotalZhigth As Double
        dTotalSlope = 0.0#
        dTotalZhigth = 0.0#

        ' Draws each whole layer before BenchNum as a face followed by its bench. When nBenchCount
        ' is 0 and BenchNum is 1, nothing is added here.
        While (data.nBenchCount < (BenchNum - 1))
            '始点一覧
            dTotalSlope = (data.cFillHmax(data.nBenchCount + 1).dvalue * data.cFillSlope(data.nBenchCount + 1).dvalue) * datarev.dFlip + dTotalSlope
            dTotalZhigth = -data.cFillHmax(data.nBenchCount + 1).dvalue + dTotalZhigth
            point1 = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")
            point1.Codes.Add(data.sPointCodesArray(4))

            Call BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(6))
            '小段開始点（S)

            Dim BasinPoint As Autodesk.Civil.DatabaseServices.Point
            BasinPoint = Nothing
            ' When the layer needs a drain, AddBasinPoint supplies BasinPoint, and the bench link
            ' then starts from BasinPoint instead of the face foot.
            If (data.bFillSituation = True) And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1 Then
                '水叩き用のポイントの設定
                Call BenchJpUtilities.AddBasinPoint(data, iPoints, point1, BasinPoint)
            End If

            ' The bench width is measured along the sloped bench. For example, width 2 at slope
            ' 0.05 gives about 1.9975 across and 0.0999 vertically.
            dTotalSlope = data.cFillBenchWidth(data.nBenchCount + 1).dvalue * Math.Cos(Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue)) * datarev.dFlip + dTotalSlope
            dTotalZhigth = data.cFillBenchWidth(data.nBenchCount + 1).dvalue * Math.Sin(Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue)) + dTotalZhigth
            '小段幅をプラスしてポイントの追加
            point1 = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")
            point1.Codes.Add(data.sPointCodesArray(5))
            '前点とリンクを作成する
            '非盛土区間の判断と非盛土区間作成用のポイント／エレメントの追加
            If (data.bFillSituation = True) And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1 Then
                Call BenchJpUtilities.AddLink(iLinks, BasinPoint, iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(6))
            Else
                Call BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(6))
            End If
            ' The counter is kept on data, so a later caller sees how many layers were drawn.
            data.nBenchCount = data.nBenchCount + 1
        End While

        ' For a face hit, the face of BenchNum ends at the crown point instead of its full foot.
        If bStopSlope = True Then
            '小段開始点（S)
            dTotalSlope = dClaimX
            dTotalZhigth = dClaimY
            point1 = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")

            BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), point1, datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(6))


        Else

            ' For a bench hit, the whole face of BenchNum is drawn first and the crown point then
            ' sits on its bench. For example, the face ends at (7.5, -5) and the crown point is at
            ' (7.6, -5).
            dTotalSlope = (data.cFillHmax(BenchNum).dvalue * data.cFillSlope(BenchNum).dvalue) * datarev.dFlip + dTotalSlope
            dTotalZhigth = -data.cFillHmax(BenchNum).dvalue + dTotalZhigth
            point1 = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")
            point1.Codes.Add(data.sPointCodesArray(4))

            Call BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(6))
            '小段開始点（S)
            dTotalSlope = dClaimX
            dTotalZhigth = dClaimY
            point1 = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")

            BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), point1, datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(6))

        End If


        ' The crown point, being the newest point, becomes the start of the wall outline.
        AddReversTPointFill(data, datarev, iPoints, dClaimX, dClaimY, iPoints(iPoints.Count - 1))


    End Sub
    ''' <summary>
    ''' Builds the fill wall from the crown point down to the level of Yrow, adds the base slab and
    ''' its two ground ties, and writes the three outputs. With the example crown (4.0, -2.667),
    ''' |Yrow| 6 and the defaults, the wall runs from -2.667 down to a toe at -6.
    ''' </summary>
    Private Sub AddReversTPointFill(ByRef data As BenchJPData, ByRef datarev As ReversTData, ByRef iPoints As Autodesk.Civil.DatabaseServices.PointCollection, ByVal dClaimX As Double, ByVal dClaimY As Double, ByVal sPoint As Autodesk.Civil.DatabaseServices.Point)
        sPoint.Codes.Add(datarev.sPointCodesArray(2))

        Dim dXposition As Double
        Dim dYposition As Double

        Dim dZHeight As Double
        Dim omPoint(16) As Autodesk.Civil.DatabaseServices.Point

        ' This gives the wall face height: 6 - 2.667 ≈ 3.333 in the example.
        dZHeight = System.Math.Abs(data.Yrow) - System.Math.Abs(dClaimY)
        Dim dNext As Double

        ' dNext moves the toe 0.001 outward, so the face has a small horizontal run and its two
        ' ends never share one offset.
        dNext = 0.001


        ' Turns the stored offset back into a local one by adding CurrentSubassemblyOffset.
        dXposition = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dYposition = sPoint.Elevation

        dXposition = dXposition + datarev.CrownWidth * datarev.dFlip
        dYposition = dYposition
        ' In the example, the crown's outer corner sits at 4.0 + 0.4 = 4.4.
        omPoint(1) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")
        omPoint(1).Codes.Add(datarev.sPointCodesArray(4))


        '法高さの移動

        dXposition = dXposition + dNext * datarev.dFlip
        ' In the example, the toe lands at 4.401 and -6.0.
        dYposition = dYposition - dZHeight
        omPoint(2) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")
        omPoint(2).Codes.Add(datarev.sPointCodesArray(7))
        omPoint(2).Codes.Add(datarev.sPointCodesArray(9))


        dXposition = dXposition
        ' With the defaults, the footing top is at -6.7 and its underside, after BottomWidth, is
        ' at -7.1.
        dYposition = dYposition - datarev.Embedment
        omPoint(3) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        '法長起点の移動
        dXposition = dXposition + datarev.FrontFootingWidth * datarev.dFlip
        dYposition = dYposition
        omPoint(4) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        dXposition = dXposition
        dYposition = dYposition - datarev.BottomWidth
        omPoint(5) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        ' The wall bottom runs back by BottomWide, from 4.801 to 2.801 in the example, and the
        ' back footing returns to 4.001 before the outline closes on the crown point.
        dXposition = dXposition - datarev.BottomWide * datarev.dFlip
        dYposition = dYposition
        omPoint(6) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        dXposition = dXposition
        dYposition = dYposition + datarev.BottomWidth
        omPoint(7) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")


        dXposition = dXposition + datarev.BackFootingWidth * datarev.dFlip
        dYposition = dYposition
        omPoint(8) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        ' The slab corner is placed from the crown point rather than from the running position. In
        ' the example it sits at 4.0 + 0.4 + 0.4 + 0.1 = 4.9, at -7.1, level with the wall
        ' underside.
        dXposition = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset + (datarev.CrownWidth + datarev.FrontFootingWidth + datarev.BaseOverhang) * datarev.dFlip
        dYposition = sPoint.Elevation - dZHeight - datarev.Embedment - datarev.BottomWidth
        omPoint(9) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        dXposition = dXposition
        dYposition = dYposition - datarev.BaseThick
        omPoint(10) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        ' The first tie start lies EmbedmentOffset beyond the lower slab corner: 4.9 + 0.3 = 5.2
        ' in the example. It is at the same level as that corner, 7.4 below.
        omPoint(13) = iPoints.Add(dXposition + datarev.EmbedmentOffset * datarev.dFlip - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        '根入れポイントを求める
        Dim sIntersectionPoint As PointInMem

        Dim slope As Double
        Dim sFindPoint As PointInMem
        sIntersectionPoint = New PointInMem()

        ' The default EmbedmentSlope 0.5 gives slope 2. A zero value passes the negative check and
        ' makes this Double infinite.
        slope = 1 / datarev.EmbedmentSlope
        sFindPoint = New PointInMem()
        sFindPoint.Station = data.oOriginStart.Station
        ' The search point is absolute: the origin station, the origin offset plus the local x,
        ' and the origin elevation plus the local y.
        sFindPoint.Offset = data.oOriginStart.Offset + (dXposition + datarev.EmbedmentOffset * datarev.dFlip)
        sFindPoint.Elevation = data.oOriginStart.Elevation + dYposition
        ' The direction flag is nSide <> 1 here and nSide <> 0 for the second search, so the two
        ' ties search in opposite directions.
        sIntersectionPoint = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, sFindPoint, (data.nSide <> 1), slope)

        ' The surface hit is converted back to local coordinates by removing the origin and
        ' CurrentSubassemblyOffset.
        omPoint(14) = iPoints.Add(sIntersectionPoint.Offset - data.oOriginStart.Offset - data.oRwyState.CurrentSubassemblyOffset, sIntersectionPoint.Elevation - data.oOriginStart.Elevation, "")
        omPoint(14).Codes.Add(datarev.sPointCodesArray(6))


        ' The other slab end is BottomWide + 2 × BaseOverhang back: 4.9 - 2.2 = 2.7 in the
        ' example, with its tie start at 2.4.
        dXposition = dXposition - (datarev.BottomWide + datarev.BaseOverhang * 2) * datarev.dFlip
        dYposition = dYposition
        omPoint(11) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        omPoint(15) = iPoints.Add(dXposition - datarev.EmbedmentOffset * datarev.dFlip - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        slope = 1 / datarev.EmbedmentSlope
        sFindPoint.Station = data.oOriginStart.Station
        sFindPoint.Offset = data.oOriginStart.Offset + (dXposition - datarev.EmbedmentOffset * datarev.dFlip)
        sFindPoint.Elevation = data.oOriginStart.Elevation + dYposition
        sIntersectionPoint = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, sFindPoint, (data.nSide <> 0), slope)

        omPoint(16) = iPoints.Add(sIntersectionPoint.Offset - data.oOriginStart.Offset - data.oRwyState.CurrentSubassemblyOffset, sIntersectionPoint.Elevation - data.oOriginStart.Elevation, "")
        omPoint(16).Codes.Add(datarev.sPointCodesArray(5))


        dXposition = dXposition
        dYposition = dYposition + datarev.BaseThick
        ' The top corner at this end closes the slab, coming back up to -7.1 in the example.
        omPoint(12) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")


        Dim iPpointAry As Autodesk.Civil.Runtime.ParamDoubleCollection
        Dim iParam1 As Autodesk.Civil.Runtime.ParamDouble
        iPpointAry = data.oRwyState.ParamsDouble
        ' cope level is the crown elevation and Slope toe is the toe elevation, both as stored on
        ' the points.
        iParam1 = iPpointAry.Add("cope level", omPoint(1).Elevation)
        If Not iParam1 Is Nothing Then
            iParam1.Access = ParamAccessType.Output
        End If

        iParam1 = iPpointAry.Add("Slope toe", omPoint(2).Elevation)
        If Not iParam1 Is Nothing Then
            iParam1.Access = ParamAccessType.Output
        End If
        Dim btmHeight As Double
        ' Height runs from the crown to the footing underside: 3.333 + 0.7 + 0.4 ≈ 4.433 in the
        ' example.
        btmHeight = System.Math.Abs(omPoint(1).Elevation - omPoint(5).Elevation)
        iParam1 = iPpointAry.Add("Height", btmHeight)
        If Not iParam1 Is Nothing Then
            iParam1.Access = ParamAccessType.Output
        End If

        AddReversTLinkFill(data, datarev, omPoint, sPoint)

    End Sub
    ''' <summary>
    ''' Links the wall points into one coded shape and the slab points into a second shape, then
    ''' adds the two tie links from the slab to the surface.
    ''' </summary>
    Private Sub AddReversTLinkFill(ByRef data As BenchJPData, ByRef datarev As ReversTData, ByVal omPoint() As Autodesk.Civil.DatabaseServices.Point, ByVal sPoint As Autodesk.Civil.DatabaseServices.Point)
        Dim iLinks As LinkCollection = data.oRwyState.Links

        Dim oLinks(8) As Autodesk.Civil.DatabaseServices.Link


        'sPoint ,omPoint(1)
        oLinks(0) = BenchJpUtilities.AddLink(iLinks, sPoint, omPoint(1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(2), datarev.sLinkCodesArray(3), "")
        ' Both crown links carry link codes 1, 2 and 3. The links down the face and around the
        ' footing are uncoded.
        oLinks(1) = BenchJpUtilities.AddLink(iLinks, omPoint(1), omPoint(2), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(2), datarev.sLinkCodesArray(3), "")
        oLinks(2) = BenchJpUtilities.AddLink(iLinks, omPoint(2), omPoint(3), "", "", "", "")
        oLinks(3) = BenchJpUtilities.AddLink(iLinks, omPoint(3), omPoint(4), "", "", "", "")
        oLinks(4) = BenchJpUtilities.AddLink(iLinks, omPoint(4), omPoint(5), "", "", "", "")
        oLinks(5) = BenchJpUtilities.AddLink(iLinks, omPoint(5), omPoint(6), "", "", "", "")
        oLinks(6) = BenchJpUtilities.AddLink(iLinks, omPoint(6), omPoint(7), "", "", "", "")
        oLinks(7) = BenchJpUtilities.AddLink(iLinks, omPoint(7), omPoint(8), "", "", "", "")
        ' The ninth link returns to the crown point, so the nine links close the outline before it
        ' becomes a shape.
        oLinks(8) = BenchJpUtilities.AddLink(iLinks, omPoint(8), sPoint, "", "", "", "")

        data.oRwyState.Shapes.Add(oLinks, datarev.sShapeCodesArray(1))

        ' ReDim makes a new four-link array for the slab, so the wall shape keeps its own links.
        ReDim oLinks(3)
        oLinks(0) = BenchJpUtilities.AddLink(iLinks, omPoint(9), omPoint(10), "", "", "", "")
        ' Only the slab underside carries the position-4 link code.
        oLinks(1) = BenchJpUtilities.AddLink(iLinks, omPoint(10), omPoint(11), datarev.sLinkCodesArray(4), "", "", "")
        oLinks(2) = BenchJpUtilities.AddLink(iLinks, omPoint(11), omPoint(12), "", "", "", "")
        oLinks(3) = BenchJpUtilities.AddLink(iLinks, omPoint(12), omPoint(9), "", "", "", "")
        data.oRwyState.Shapes.Add(oLinks, datarev.sShapeCodesArray(2))


        '根入れポイント
        BenchJpUtilities.AddLink(iLinks, omPoint(10), omPoint(13), datarev.sLinkCodesArray(4), "", "", "")
        ' The ties run from each lower slab corner across to the tie start and then to the surface
        ' point. They use the position-4 code and belong to no shape.
        BenchJpUtilities.AddLink(iLinks, omPoint(13), omPoint(14), datarev.sLinkCodesArray(4), "", "", "")
        BenchJpUtilities.AddLink(iLinks, omPoint(11), omPoint(15), datarev.sLinkCodesArray(4), "", "", "")
        BenchJpUtilities.AddLink(iLinks, omPoint(15), omPoint(16), datarev.sLinkCodesArray(4), "", "", "")

    End Sub



    ''' <summary>
    ''' Draws the cut wall at the subassembly origin first, then climbs the cut benches from its
    ''' crown and ends at the point built from Xrow and GetOffSetPointY.
    ''' </summary>
    Private Sub DoDrawCut(ByRef data As BenchJPData, ByRef datarev As ReversTData, ByRef bStopSlope As Boolean, ByRef BenchNum As Integer, ByRef dClaimX As Double, ByRef dClaimY As Double)

        Dim iPoints As PointCollection = data.oRwyState.Points
        Dim dStationLP As Double
        Dim dOffsetLP As Double
        Dim FirstToe As Autodesk.Civil.DatabaseServices.Point = Nothing
        Dim dTotalSlope As Double
        Dim dTotalZhigth As Double

        Dim iLinks As LinkCollection = data.oRwyState.Links

        Dim oPs(1) As Autodesk.Civil.DatabaseServices.Point
        Dim LastPoint As Autodesk.Civil.DatabaseServices.Point


        dStationLP = 0.0#
        dOffsetLP = 0.0#
        ' This origin point becomes the wall toe and gets its codes in AddReversTPointCut.
        LastPoint = iPoints.Add(dStationLP - data.oRwyState.CurrentSubassemblyOffset, dOffsetLP, "")

        ' FirstToe comes back ByRef as the inner crown corner, where the slope starts.
        AddReversTPointCut(data, datarev, iPoints, dClaimX, dClaimY, LastPoint, FirstToe)

        ' Turns the stored offset back into a local one. In the earlier cut example, that gives
        ' 0.401 across and 2.0 up.
        dTotalSlope = FirstToe.Offset + data.oRwyState.CurrentSubassemblyOffset
        dTotalZhigth = FirstToe.Elevation


        ' Each layer before BenchNum climbs a face of Hmax and then steps across its bench,
        ' reading the arrays at nBenchCount + 2.
        While (data.nBenchCount < (BenchNum - 1))

            '始点一覧
            dTotalSlope = dTotalSlope + (data.cCutHmax(data.nBenchCount + 2).dvalue * data.cCutSlope(data.nBenchCount + 2).dvalue) * datarev.dFlip
            dTotalZhigth = dTotalZhigth + data.cCutHmax(data.nBenchCount + 2).dvalue
            LastPoint = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")
            LastPoint.Codes.Add(data.sPointCodesArray(4))

            ' The first face must start at FirstToe, because the newest points at that moment are
            ' slab corners, not the crown.
            If data.nBenchCount = 0 Then
                Call BenchJpUtilities.AddLink(iLinks, FirstToe, iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(7))
            Else
                Call BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(7))
            End If
            Dim BasinPoint As Autodesk.Civil.DatabaseServices.Point
            BasinPoint = Nothing
            ' When the layer needs a drain, AddBasinPoint supplies BasinPoint, and the bench link
            ' starts from it.
            If (data.bFillSituation = False) And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1 Then
                '水叩き用のポイントの設定
                Call BenchJpUtilities.AddBasinPoint(data, iPoints, LastPoint, BasinPoint)
            End If

            ' The bench width is measured along the sloped bench, and a positive bench slope
            ' lowers it.
            dTotalSlope = dTotalSlope + (data.cCutBenchWidth(data.nBenchCount + 2).dvalue * Math.Cos(Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue))) * datarev.dFlip
            dTotalZhigth = dTotalZhigth - (data.cCutBenchWidth(data.nBenchCount + 2).dvalue * Math.Sin(Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue)))

            '小段幅をプラスしてポイントの追加
            LastPoint = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")
            LastPoint.Codes.Add(data.sPointCodesArray(5))

            If (data.bFillSituation = False) And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1 Then
                Call BenchJpUtilities.AddLink(iLinks, BasinPoint, iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(7))
            Else
                Call BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(7))
            End If

            data.nBenchCount = data.nBenchCount + 1
        End While

        If bStopSlope = True Then
            ' For a face hit, the slope ends directly at the point built from Xrow, dRowOffset and
            ' the origin offset. In the cut example that is 4.4 across. Its height comes from
            ' GetOffSetPointY.
            dTotalSlope = (data.Xrow - data.dRowOffset * datarev.dFlip - data.oOriginStart.Offset)
            dTotalZhigth = BenchJpUtilities.GetOffSetPointY(data)
            LastPoint = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")
            LastPoint.Codes.Add(data.sPointCodesArray(6))

            If data.nBenchCount = 0 Then
                Call BenchJpUtilities.AddLink(iLinks, FirstToe, LastPoint, datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(7))
            Else
                Call BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), LastPoint, datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(7))
            End If

        Else

            ' For a bench hit, the full face of BenchNum is climbed first, and the end point then
            ' follows on its bench.
            dTotalSlope = dTotalSlope + (data.cCutHmax(BenchNum + 1).dvalue * data.cCutSlope(BenchNum + 1).dvalue) * datarev.dFlip
            dTotalZhigth = dTotalZhigth + data.cCutHmax(BenchNum + 1).dvalue

            LastPoint = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")
            LastPoint.Codes.Add(data.sPointCodesArray(4))

            If data.nBenchCount = 0 Then
                Call BenchJpUtilities.AddLink(iLinks, FirstToe, iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(7))
            Else
                Call BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), iPoints.Item(iPoints.Count - 1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(7))
            End If

            dTotalSlope = (data.Xrow - data.dRowOffset * datarev.dFlip - data.oOriginStart.Offset)
            dTotalZhigth = BenchJpUtilities.GetOffSetPointY(data)
            LastPoint = iPoints.Add(dTotalSlope - data.oRwyState.CurrentSubassemblyOffset, dTotalZhigth, "")
            LastPoint.Codes.Add(data.sPointCodesArray(6))
            Call BenchJpUtilities.AddLink(iLinks, iPoints.Item(iPoints.Count - 2), LastPoint, datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(3), datarev.sLinkCodesArray(5), datarev.sLinkCodesArray(7))
        End If


    End Sub
    ''' <summary>
    ''' Builds the cut wall from the origin point, taking dClaimY as the crown height, adds the
    ''' slab, and returns the inner crown corner through ePoint. With the defaults and dClaimY 2.0,
    ''' the outline is (0,0), (0.001,2.0), (0.401,2.0), (0.401,-0.7), (1.601,-0.7), (1.601,-1.1),
    ''' (-0.399,-1.1), (-0.399,-0.7) and (0.001,-0.7).
    ''' </summary>
    Private Sub AddReversTPointCut(ByRef data As BenchJPData, ByRef datarev As ReversTData, ByRef iPoints As Autodesk.Civil.DatabaseServices.PointCollection, ByVal dClaimX As Double, ByVal dClaimY As Double, ByVal sPoint As Autodesk.Civil.DatabaseServices.Point, ByRef ePoint As Autodesk.Civil.DatabaseServices.Point)
        ' The origin point is coded as the wall toe here rather than by the caller.
        sPoint.Codes.Add(datarev.sPointCodesArray(7))
        sPoint.Codes.Add(datarev.sPointCodesArray(9))

        Dim dXposition As Double
        Dim dYposition As Double

        Dim dNext As Double
        dNext = 0.001
        dXposition = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dYposition = sPoint.Elevation

        dXposition = dXposition + dNext * datarev.dFlip
        ' dClaimY sets the crown elevation directly, not as a step from the origin point.
        dYposition = dClaimY
        Dim omPoint(12) As Autodesk.Civil.DatabaseServices.Point
        omPoint(1) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")
        omPoint(1).Codes.Add(datarev.sPointCodesArray(4))


        '法高さの移動
        dXposition = dXposition + datarev.CrownWidth * datarev.dFlip
        dYposition = dYposition
        ' The inner crown corner is handed back as ePoint so that DoDrawCut can start the slope
        ' from it.
        ePoint = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")
        omPoint(2) = ePoint
        omPoint(2).Codes.Add(datarev.sPointCodesArray(2))

        dXposition = dXposition
        ' Subtracting dClaimY + Embedment puts the footing top at -Embedment whatever the crown
        ' height is. For example, 2.0 - (2.0 + 0.7) = -0.7.
        dYposition = dYposition - (dClaimY + datarev.Embedment)
        omPoint(3) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        '法長起点の移動
        dXposition = dXposition + datarev.BackFootingWidth * datarev.dFlip
        dYposition = dYposition
        omPoint(4) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        dXposition = dXposition
        dYposition = dYposition - datarev.BottomWidth
        omPoint(5) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        dXposition = dXposition - datarev.BottomWide * datarev.dFlip
        dYposition = dYposition
        omPoint(6) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        dXposition = dXposition
        dYposition = dYposition + datarev.BottomWidth
        omPoint(7) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")


        dXposition = dXposition + datarev.FrontFootingWidth * datarev.dFlip
        dYposition = dYposition
        omPoint(8) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        ' The slab is placed from the origin point. Its corner sits at 0 - (0.4 + 0.1) = -0.5 and
        ' -1.1 with the defaults, and its top is level with the wall underside.
        dXposition = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset - (datarev.FrontFootingWidth + datarev.BaseOverhang) * datarev.dFlip
        dYposition = sPoint.Elevation - datarev.Embedment - datarev.BottomWidth
        omPoint(9) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        dXposition = dXposition
        dYposition = dYposition - datarev.BaseThick
        omPoint(10) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")


        '=========================================根入れ
        dXposition = dXposition + (datarev.BaseOverhang * 2 + datarev.BottomWide) * datarev.dFlip
        ' The far slab end is 2 × 0.1 + 2.0 = 2.2 across, at 1.7. There are no ground ties in cut.
        dYposition = dYposition
        omPoint(11) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")

        dXposition = dXposition
        dYposition = dYposition + datarev.BaseThick
        omPoint(12) = iPoints.Add(dXposition - data.oRwyState.CurrentSubassemblyOffset, dYposition, "")


        Dim iPpointAry As Autodesk.Civil.Runtime.ParamDoubleCollection
        Dim iParam1 As Autodesk.Civil.Runtime.ParamDouble
        iPpointAry = data.oRwyState.ParamsDouble
        ' cope level takes the crown elevation, dClaimY, and Slope toe takes the origin point's
        ' elevation.
        iParam1 = iPpointAry.Add("cope level", omPoint(1).Elevation)
        If Not iParam1 Is Nothing Then
            iParam1.Access = ParamAccessType.Output
        End If

        iParam1 = iPpointAry.Add("Slope toe", sPoint.Elevation)
        If Not iParam1 Is Nothing Then
            iParam1.Access = ParamAccessType.Output
        End If
        Dim btmHeight As Double
        ' Height runs from the crown to the footing underside: 2.0 - (-1.1) = 3.1 in the example.
        btmHeight = System.Math.Abs(omPoint(1).Elevation - omPoint(5).Elevation)
        iParam1 = iPpointAry.Add("Height", btmHeight)
        If Not iParam1 Is Nothing Then
            iParam1.Access = ParamAccessType.Output
        End If

        AddReversTLinkCut(data, datarev, omPoint, sPoint)

    End Sub
    ''' <summary>
    ''' Links the cut wall and slab into two shapes in the same order as the fill version, but with
    ''' every slab link uncoded.
    ''' </summary>
    Private Sub AddReversTLinkCut(ByRef data As BenchJPData, ByRef datarev As ReversTData, ByVal omPoint() As Autodesk.Civil.DatabaseServices.Point, ByVal sPoint As Autodesk.Civil.DatabaseServices.Point)
        Dim iLinks As LinkCollection = data.oRwyState.Links

        Dim oLinks(8) As Autodesk.Civil.DatabaseServices.Link

        oLinks(0) = BenchJpUtilities.AddLink(iLinks, sPoint, omPoint(1), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(2), datarev.sLinkCodesArray(3), "")
        oLinks(1) = BenchJpUtilities.AddLink(iLinks, omPoint(1), omPoint(2), datarev.sLinkCodesArray(1), datarev.sLinkCodesArray(2), datarev.sLinkCodesArray(3), "")
        oLinks(2) = BenchJpUtilities.AddLink(iLinks, omPoint(2), omPoint(3), "", "", "", "")
        oLinks(3) = BenchJpUtilities.AddLink(iLinks, omPoint(3), omPoint(4), "", "", "", "")
        oLinks(4) = BenchJpUtilities.AddLink(iLinks, omPoint(4), omPoint(5), "", "", "", "")
        oLinks(5) = BenchJpUtilities.AddLink(iLinks, omPoint(5), omPoint(6), "", "", "", "")
        oLinks(6) = BenchJpUtilities.AddLink(iLinks, omPoint(6), omPoint(7), "", "", "", "")
        oLinks(7) = BenchJpUtilities.AddLink(iLinks, omPoint(7), omPoint(8), "", "", "", "")
        oLinks(8) = BenchJpUtilities.AddLink(iLinks, omPoint(8), sPoint, "", "", "", "")

        data.oRwyState.Shapes.Add(oLinks, datarev.sShapeCodesArray(1))

        ReDim oLinks(3)
        oLinks(0) = BenchJpUtilities.AddLink(iLinks, omPoint(9), omPoint(10), "", "", "", "")
        oLinks(1) = BenchJpUtilities.AddLink(iLinks, omPoint(10), omPoint(11), "", "", "", "")
        oLinks(2) = BenchJpUtilities.AddLink(iLinks, omPoint(11), omPoint(12), "", "", "", "")
        oLinks(3) = BenchJpUtilities.AddLink(iLinks, omPoint(12), omPoint(9), "", "", "", "")
        data.oRwyState.Shapes.Add(oLinks, datarev.sShapeCodesArray(2))

    End Sub


    'コードの定義を読み込む
    'パラメータの初期化
    Private Sub ReversTtype_FillCodesFromTable( _
                ByRef sPointCodeArray() As String, _
                ByRef sLinkCodeArray() As String, ByRef sShapeCodeArray() As String)

        ' The shared code table is filled on first use. Later calls reuse it while
        ' g_bCodesStructureFilled is True.
        If (g_AllCodes.g_bCodesStructureFilled = False) Then FillCodeStructure()

        ' The order here must match the positions the drawing methods read. Reordering these
        ' entries changes which code each point receives.
        sPointCodeArray(1) = g_AllCodes.g_sRW.sCode 'lPointCodeID符号（点）0番目は無視する
        sPointCodeArray(2) = g_AllCodes.g_sRW_In.sCode
        sPointCodeArray(3) = g_AllCodes.g_sRW_Edge.sCode
        sPointCodeArray(4) = g_AllCodes.g_sRW_Out.sCode
        sPointCodeArray(5) = g_AllCodes.g_sJN.sCode
        sPointCodeArray(6) = g_AllCodes.g_sJW.sCode
        sPointCodeArray(7) = g_AllCodes.g_sRW_Edge_OUT.sCode
        sPointCodeArray(8) = g_AllCodes.g_sRW_Edge_IN.sCode
        sPointCodeArray(9) = g_AllCodes.g_sSlope_toe.sCode

        sLinkCodeArray(1) = g_AllCodes.g_sTop.sCode '符号線(Linkコード)1番目は無視する
        sLinkCodeArray(2) = g_AllCodes.g_sRW.sCode
        sLinkCodeArray(3) = g_AllCodes.g_sDatum.sCode
        sLinkCodeArray(4) = g_AllCodes.g_sCut_Line.sCode
        sLinkCodeArray(5) = g_AllCodes.g_sDaylight.sCode
        sLinkCodeArray(6) = g_AllCodes.g_sDaylight_Fill.sCode
        sLinkCodeArray(7) = g_AllCodes.g_sDaylight_Cut.sCode

        ' Position 1 is applied to the wall outline shape and position 2 to the base slab shape.
        sShapeCodeArray(1) = g_AllCodes.g_sConcret.sCode
        sShapeCodeArray(2) = g_AllCodes.g_sCobbel.sCode


    End Sub

End Class
