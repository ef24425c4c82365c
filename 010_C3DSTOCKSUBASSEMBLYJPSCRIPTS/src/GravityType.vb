' Builds a retaining wall in a corridor cross section, either beside a benched fill slope or at
' the foot of a benched cut slope. The parameter hooks register Side, nine wall dimensions and
' three outputs. DrawImplement reads and range-checks the dimensions into a GravityData and fills
' its code arrays, then either draws a fixed preview in layout mode or hands off to DoGravityType.
' The fill and cut paths each search a BenchJPData's bench tables for the face or bench where the
' wall must start to fit inside the Xrow limit, solve for the wall top, and draw the benches and
' the wall. Both objects pass ByRef down the chain, so counters and flags set in one method are
' read by the next.
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports System

''' <summary>
''' Keeps no instance fields. Every draw builds fresh GravityData and BenchJPData objects, and the
''' code strings come from the shared g_AllCodes structure.
''' </summary>
Public Class GravityType
    Inherits SATemplate

    ' 擁壁。

    Private Class GravityData
        ''' <summary>
        ''' Per-draw holder that DrawImplement fills and passes ByRef to every drawing method. It
        ''' carries the nine dimensions after fallback and range checks, the side sign, and the code
        ''' strings copied from g_AllCodes.
        ''' </summary>
        Public nSide As Integer
        ''' <summary>
        ''' Used only as Hmax - Embedment. A slope or bench end becomes a candidate only once the
        ''' height left to |Yrow| is at most that value, which is 0.9 with the defaults.
        ''' </summary>
        Public Hmax As Double
        Public BottomWide As Double
        ''' <summary>
        ''' Front-face batter as horizontal run per unit of height: 0.02 over a 0.5 drop moves the
        ''' face 0.01. Unlike the other doubles, it gets no negative-value reset in DrawImplement.
        ''' </summary>
        Public FrontSlope As Double
        ''' <summary>
        ''' Depth of the wall's front toe below the |Yrow| level in fill, or below the origin in
        ''' cut.
        ''' </summary>
        Public Embedment As Double
        Public BaseThick As Double
        Public BaseOverhang As Double
        Public CrownWidth As Double
        ''' <summary>
        ''' Inverted (1 / EmbedmentSlope) to give the slope of the two fill cut lines run from the
        ''' base to the surface. A zero value passes the range check and yields an infinite slope.
        ''' </summary>
        Public EmbedmentSlope As Double
        ''' <summary>
        ''' Horizontal step out from each base corner before the fill cut lines start toward the
        ''' surface.
        ''' </summary>
        Public EmbedmentOffset As Double
        ''' <summary>
        ''' +1 for any Side other than 1 and -1 for Side 1. Every horizontal step is multiplied by
        ''' it, so one set of formulas serves both sides.
        ''' </summary>
        Public dFlip As Double
        ''' <summary>
        ''' Slot 0 of each array stays unset. GravityType_FillCodesFromTable writes slots 1 to 9, 1
        ''' to 7 and 1 to 2, which are the arrays' upper bounds.
        ''' </summary>
        Public sPointCodesArray(9) As String
        Public sLinkCodesArray(7) As String
        Public sShapeCodesArray(2) As String
    End Class

    ''' <summary>
    ''' These defaults are repeated as literals in DrawImplement's fallbacks and resets, and
    ''' DoLayoutMode draws from some of them directly, so changing a constant here does not change
    ''' those literals.
    ''' </summary>
    Const c_nSideDefault As Integer = 0
    Const c_dblHmaxDefault As Double = 1
    Const c_dblBottomWideDefault As Double = 0.6
    Const c_dblFrontSlopeDefault As Double = 0.02
    Const c_dblEmbedmentDefault As Double = 0.1
    Const c_dblBaseThickDefault As Double = 0.2
    Const c_dblBaseOverhangDefault As Double = 0.1
    Const c_dblCrownWidthDefault As Double = 0.4
    Const c_dblEmbedmentSlopeDefault As Double = 0.5
    Const c_dblEmbedmentOffsetDefault As Double = 0.3

    ''' <summary>
    ''' Contributes nothing beyond the base call. The error trap is set only after MyBase runs, so a
    ''' failure inside the base method is not recorded here; the other two parameter hooks follow
    ''' the same order.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)

        MyBase.GetLogicalNamesImplement(corridorState)

        On Error GoTo Err_

        Exit Sub

Err_:
        RecordError(Err.Number, Err.Description, Err.Source)

    End Sub

    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)

        MyBase.GetInputParametersImplement(corridorState)

        On Error GoTo Err_

        ' Side is the only long input. DrawImplement reads it back by this exact name and treats 1
        ' as the flipped side.
        Dim ParamsLong = corridorState.ParamsLong
        Dim ParamsDouble = corridorState.ParamsDouble

        ParamsLong.Add("Side", c_nSideDefault)

        ' DrawImplement looks each value up by these same strings; if a lookup throws, it falls
        ' back to a literal equal to the matching constant.
        ParamsDouble.Add("Hmax", c_dblHmaxDefault)
        ParamsDouble.Add("BottomWide", c_dblBottomWideDefault)
        ParamsDouble.Add("FrontSlope", c_dblFrontSlopeDefault)
        ParamsDouble.Add("Embedment", c_dblEmbedmentDefault)
        ParamsDouble.Add("BaseThick", c_dblBaseThickDefault)
        ParamsDouble.Add("BaseOverhang", c_dblBaseOverhangDefault)
        ParamsDouble.Add("CrownWidth", c_dblCrownWidthDefault)
        ParamsDouble.Add("EmbedmentSlope", c_dblEmbedmentSlopeDefault)
        ParamsDouble.Add("EmbedmentOffset", c_dblEmbedmentOffsetDefault)

        Exit Sub

Err_:
        RecordError(Err.Number, Err.Description, Err.Source)

    End Sub

    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)

        MyBase.GetOutputParametersImplement(corridorState)

        On Error GoTo Err_

        Dim ParamsDouble = corridorState.ParamsDouble
        Dim iParam As ParamDouble

        ' Registers cope level, Slope toe and Height as outputs starting at 0.0, setting Access
        ' only when Add returns a parameter. AddGravityPointFill and AddGravityPointCut add the
        ' same three names again with computed values.
        iParam = ParamsDouble.Add("cope level", 0.0)
        If Not iParam Is Nothing Then
            iParam.Access = ParamAccessType.Output
        End If

        iParam = ParamsDouble.Add("Slope toe", 0.0)
        If Not iParam Is Nothing Then
            iParam.Access = ParamAccessType.Output
        End If

        iParam = ParamsDouble.Add("Height", 0.0)
        If Not iParam Is Nothing Then
            iParam.Access = ParamAccessType.Output
        End If

        Exit Sub
Err_:
        RecordError(Err.Number, Err.Description, Err.Source)

    End Sub

    ''' <summary>
    ''' Reads inputs into a GravityData, then either draws the fixed layout sketch or runs the bench
    ''' search. The search runs only when the side and the bench data's flags agree.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        ' Anything thrown outside the per-parameter Try blocks, including during drawing, ends in
        ' this outer Catch and is recorded. Points and links already added before the failure stay
        ' in the collections.
        Try
            '--------------------------------------------------------------------------------
            ' ベンチマクロを読み込み
            Dim data As New BenchJPData
            '--------------------------------------------------------------------------------
            ' データクラス生成
            Dim datagra As New GravityData
            ' パラメータ読み込み
            ' 背面形状
            ' Shapeパラメータ取り込み LongParameter
            data.oRwyState = corridorState
            ' Parameter collections are taken from this first BenchJPData. The object is replaced
            ' before non-layout drawing, so these references serve only the read step.
            data.iParamsLong = data.oRwyState.ParamsLong
            data.iParamsDouble = data.oRwyState.ParamsDouble

            ' Each read has its own Try, so one missing or unreadable parameter falls back to its
            ' default without skipping the remaining reads.
            Try
                datagra.nSide = data.iParamsLong.Value("Side")
            Catch ex As Exception
                datagra.nSide = 0
            End Try

            ' Side 1 flips every horizontal step; any other value, including out-of-range ones,
            ' keeps +1.
            datagra.dFlip = 1.0#
            If datagra.nSide = 1 Then
                datagra.dFlip = -1.0#
            End If

            Try
                datagra.Hmax = data.iParamsDouble.Value("Hmax")
            Catch ex As Exception
                datagra.Hmax = 1
            End Try
            Try
                datagra.BottomWide = data.iParamsDouble.Value("BottomWide")
            Catch ex As Exception
                datagra.BottomWide = 0.6
            End Try
            Try
                datagra.FrontSlope = data.iParamsDouble.Value("FrontSlope")
            Catch ex As Exception
                datagra.FrontSlope = 0.02
            End Try
            Try
                datagra.Embedment = data.iParamsDouble.Value("Embedment")
            Catch ex As Exception
                datagra.Embedment = 0.1
            End Try
            Try
                datagra.BaseThick = data.iParamsDouble.Value("BaseThick")
            Catch ex As Exception
                datagra.BaseThick = 0.2
            End Try
            Try
                datagra.BaseOverhang = data.iParamsDouble.Value("BaseOverhang")
            Catch ex As Exception
                datagra.BaseOverhang = 0.1
            End Try
            Try
                datagra.CrownWidth = data.iParamsDouble.Value("CrownWidth")
            Catch ex As Exception
                datagra.CrownWidth = 0.4
            End Try

            Try
                datagra.EmbedmentSlope = data.iParamsDouble.Value("EmbedmentSlope")
            Catch ex As Exception
                datagra.EmbedmentSlope = 0.5
            End Try
            Try
                datagra.EmbedmentOffset = data.iParamsDouble.Value("EmbedmentOffset")
            Catch ex As Exception
                datagra.EmbedmentOffset = 0.3
            End Try
            ' Negative dimensions are logged as ParamError and replaced with the default, while
            ' zero passes. For example, BaseThick = -0.2 is logged and drawn as 0.2. FrontSlope
            ' has no such check.
            If datagra.Hmax < 0.0# Then
                RecordError(CorridorError.ParamError, "Hmax", "GravityType")
                datagra.Hmax = 1
            End If
            If datagra.BottomWide < 0.0# Then
                RecordError(CorridorError.ParamError, "BottomWide", "GravityType")
                datagra.BottomWide = 0.6
            End If
            If datagra.Embedment < 0.0# Then
                RecordError(CorridorError.ParamError, "Embedment", "GravityType")
                datagra.Embedment = 0.1
            End If
            If datagra.BaseThick < 0.0# Then
                RecordError(CorridorError.ParamError, "BaseThick", "GravityType")
                datagra.BaseThick = 0.2
            End If
            If datagra.BaseOverhang < 0.0# Then
                RecordError(CorridorError.ParamError, "BaseOverhang", "GravityType")
                datagra.BaseOverhang = 0.1
            End If
            If datagra.CrownWidth < 0.0# Then
                RecordError(CorridorError.ParamError, "CrownWidth", "GravityType")
                datagra.CrownWidth = 0.4
            End If
            If datagra.EmbedmentSlope < 0.0# Then
                RecordError(CorridorError.ParamError, "EmbedmentSlope", "GravityType")
                datagra.EmbedmentSlope = 0.5
            End If
            If datagra.EmbedmentOffset < 0.0# Then
                RecordError(CorridorError.ParamError, "EmbedmentOffset", "GravityType")
                datagra.EmbedmentOffset = 0.3
            End If
            ' Codes must be in place before either branch, since both branches index these arrays.
            Call GravityType_FillCodesFromTable(datagra.sPointCodesArray, datagra.sLinkCodesArray, datagra.sShapeCodesArray)
            ' Layout mode draws a fixed preview and never consults bench data or the surface.
            If data.oRwyState.Mode = CorridorMode.Layout Then
                DoLayoutMode(corridorState, datagra)
            Else
                '--------------------------------------------------------------------------------
                ' ベンチデータを取得
                data = New BenchJPData
                ' The freshly constructed BenchJPData supplies bLookRight, bNeedRetainingWall and
                ' every table the search reads. The wall is drawn only when Side 0 meets
                ' bLookRight = True, or Side 1 meets False, and a wall is needed; any other Side
                ' draws nothing. VB's And and Or evaluate both operands.
                If ((datagra.nSide = 0 And data.bLookRight = True) Or (datagra.nSide = 1 And data.bLookRight = False)) And data.bNeedRetainingWall Then
                    Call DoGravityType(data, datagra)
                End If
            End If
        Catch ex As Exception
            '--------------------------------------------------------------------------------
            ' エラー処理
            RecordError(Err.Number, Err.Description, Err.Source)
        End Try

    End Sub

    ''' <summary>
    ''' Draws a fixed outline from the default constants and hard-coded 1, 0.1 and 0.8 steps, using
    ''' only dFlip and the codes from the GravityData. With dFlip = 1 the points are (0,0), (0.4,0),
    ''' (0.42,-1), (0.52,-1), (0.52,-1.2), (-0.28,-1.2), (-0.28,-1) and (-0.18,-1).
    ''' </summary>
    Private Sub DoLayoutMode(ByVal corridorState As CorridorState, ByRef datagra As GravityData)

        Dim Points As PointCollection = corridorState.Points
        Dim dOffSet As Double
        Dim dElev As Double
        Dim RwyOut As Point
        dOffSet = 0
        dElev = 0
        RwyOut = Points.Add(dOffSet, dElev)
        ' Only the first two points carry codes: slot 2 on the start, and slots 7 and 9 on the
        ' crown's far corner.
        RwyOut.Codes.Add(datagra.sPointCodesArray(2))

        dOffSet += c_dblCrownWidthDefault * datagra.dFlip
        dElev = 0
        Dim RwyOut_IN As Point
        RwyOut_IN = Points.Add(dOffSet, dElev)
        RwyOut_IN.Codes.Add(datagra.sPointCodesArray(7))
        RwyOut_IN.Codes.Add(datagra.sPointCodesArray(9))

        dOffSet += c_dblFrontSlopeDefault * datagra.dFlip
        ' The front face drops a fixed 1, matching the Hmax default, while moving out only
        ' FrontSlope (0.02).
        dElev = dElev - 1
        Dim RwyOut_Slope_Toe As Point
        RwyOut_Slope_Toe = Points.Add(dOffSet, dElev)

        dOffSet += 0.1 * datagra.dFlip
        dElev = dElev
        Dim RwyOut_Slope_Toe_Down As Point
        RwyOut_Slope_Toe_Down = Points.Add(dOffSet, dElev)

        dOffSet = dOffSet
        dElev = dElev - c_dblBaseThickDefault
        Dim RwyOut_Base_In As Point
        RwyOut_Base_In = Points.Add(dOffSet, dElev)

        ' 0.8 equals BottomWide + 2 × BaseOverhang at their defaults (0.6 + 0.2). The base
        ' therefore reaches 0.1 past the toe on one side and 0.1 past the back face on the other.
        dOffSet -= 0.8 * datagra.dFlip
        dElev = dElev
        Dim RwyOut_Base_Out As Point
        RwyOut_Base_Out = Points.Add(dOffSet, dElev)

        dOffSet = dOffSet
        dElev = dElev + c_dblBaseThickDefault
        Dim RwyOut_OM As Point
        RwyOut_OM = Points.Add(dOffSet, dElev)

        dOffSet += 0.1 * datagra.dFlip
        dElev = dElev
        Dim RwyOut_OM_IN As Point
        RwyOut_OM_IN = Points.Add(dOffSet, dElev)


        Dim Links As LinkCollection = corridorState.Links
        Dim apoint(1) As Point
        ' Nine links are made. Eight walk the outline back to RwyOut, and the last joins
        ' RwyOut_Slope_Toe to RwyOut_OM_IN, splitting the wall body from the base slab. apoint is
        ' reused, with both slots overwritten before each Add.
        Dim oLinks(8) As Link


        apoint(0) = RwyOut
        apoint(1) = RwyOut_IN
        oLinks(0) = Links.Add(apoint)
        ' Only this first link, across the crown, gets codes (link slots 1 and 3).
        oLinks(0).Codes.Add(datagra.sLinkCodesArray(1))
        oLinks(0).Codes.Add(datagra.sLinkCodesArray(3))

        apoint(0) = RwyOut_IN
        apoint(1) = RwyOut_Slope_Toe
        oLinks(1) = Links.Add(apoint)

        apoint(0) = RwyOut_Slope_Toe
        apoint(1) = RwyOut_Slope_Toe_Down
        oLinks(2) = Links.Add(apoint)

        apoint(0) = RwyOut_Slope_Toe_Down
        apoint(1) = RwyOut_Base_In
        oLinks(3) = Links.Add(apoint)

        apoint(0) = RwyOut_Base_In
        apoint(1) = RwyOut_Base_Out
        oLinks(4) = Links.Add(apoint)

        apoint(0) = RwyOut_Base_Out
        apoint(1) = RwyOut_OM
        oLinks(5) = Links.Add(apoint)

        apoint(0) = RwyOut_OM
        apoint(1) = RwyOut_OM_IN
        oLinks(6) = Links.Add(apoint)

        apoint(0) = RwyOut_OM_IN
        apoint(1) = RwyOut
        oLinks(7) = Links.Add(apoint)

        apoint(0) = RwyOut_Slope_Toe
        apoint(1) = RwyOut_OM_IN
        oLinks(8) = Links.Add(apoint)
    End Sub


    ''' <summary>
    ''' Chooses the fill or cut path from data.bFillSituation.
    ''' </summary>
    Private Sub DoGravityType(ByRef data As BenchJPData, ByRef datagra As GravityData)

        If data.bFillSituation Then
            DoGravityTypeFill(data, datagra)
        Else
            DoGravityTypeCut(data, datagra)
        End If

    End Sub

    ''' <summary>
    ''' Walks a benched fill slope down from the origin and finds the first face or bench end that
    ''' is low enough and far enough out for the wall to take over. It then solves for the wall top
    ''' and calls DoDrawFill. Fill faces descend, so elevations are negative, down toward -|Yrow|.
    ''' </summary>
    Private Sub DoGravityTypeFill(ByRef data As BenchJPData, ByRef datagra As GravityData)

        ' Sets data.bLookRight from data.nSide, the bench object's own side, not GravityData's.
        If data.nSide = 0 Then
            data.bLookRight = True
        Else
            data.bLookRight = False
        End If

        ' Both origins take the current station, the current elevation, and the offset less the
        ' subassembly offset. Later absolute conversions use oOriginStart.
        data.oOriginStart.Station = data.oRwyState.CurrentStation
        data.oOriginStart.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOriginStart.Elevation = data.oRwyState.CurrentElevation
        data.oOrigin.Station = data.oRwyState.CurrentStation
        data.oOrigin.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOrigin.Elevation = data.oRwyState.CurrentElevation
        Dim dOffset As Double
        Dim dElev As Double
        dOffset = 0.0#
        dElev = 0.0#
        Dim bStopFoundSituations As Boolean
        Dim bStopFoundSituati As Boolean
        bStopFoundSituations = False
        bStopFoundSituati = False
        Dim Benchk As Integer
        Dim bench As Integer
        Dim BenchNum As Integer
        Dim dOffset_Slope As Double
        Dim dElev_Slope As Double
        Dim dRightLimitChainage_Bench_Slope As Double
        Dim dRightLimitChainage As Double
        ' 限界線以内に法面があたるかの確認
        ' 法面の法長を求める。
        ' 求めた法長が、1枠目の法長より大きいか否か
        For Benchk = 1 To data.nFillMaxBenchs + 1
            ' This extra pass exists only to report the limit. If nothing qualified within
            ' nFillMaxBenchs, a warning is recorded and nothing is drawn.
            If Benchk = data.nFillMaxBenchs + 1 Then
                RecordWarning(data.oRwyState, CorridorError.TooManyBenches, "Maximum number of benches reached", True)
                Exit Sub
            End If
            ' Rebuilds the profile from scratch for each Benchk. Face k drops cFillHmax(k) and
            ' moves Hmax × Slope out, and each bench before Benchk adds its width and rises
            ' |width| × BenchSlope. Example: faces of 3 at 1.5 with a flat 1-wide bench give, for
            ' Benchk = 2, dOffset_Slope = 10 and dElev_Slope = -6, while dOffset = 5.5 and dElev =
            ' -3 mark the outer end of bench 1.
            bench = 1
            dOffset_Slope = 0.0#
            dElev_Slope = 0.0#
            Do While bench <= Benchk
                dOffset_Slope = dOffset_Slope + data.cFillHmax(bench).dvalue * data.cFillSlope(bench).dvalue * datagra.dFlip
                dElev_Slope = dElev_Slope - data.cFillHmax(bench).dvalue
                If bench < Benchk Then
                    dOffset_Slope += data.cFillBenchWidth(bench).dvalue * datagra.dFlip
                    dElev_Slope += Math.Abs(data.cFillBenchWidth(bench).dvalue) * data.cFillBenchSlope(bench).dvalue
                    dOffset = dOffset_Slope
                    dElev = dElev_Slope
                End If
                bench += 1
            Loop
            ' ベンチ判定
            Dim dRemainderArea As Double
            ' Height left between the foot of face Benchk and |Yrow|. It goes negative once the
            ' slope passes that level (5 - 6 = -1 in the example).
            dRemainderArea = Math.Abs(data.Yrow) - Math.Abs(dElev_Slope)

            If dRemainderArea <= datagra.Hmax - datagra.Embedment Then

                ' Horizontal room is |Xrow| less the origin and row offsets, the crown width, and
                ' the batter over the remaining height. If the slope already runs further out than
                ' this room, the wall starts on this face. Example: Xrow 8.16 and remainder -1
                ' give 8.16 - 0.42 = 7.74, which is less than 10, so the search stops.
                dRightLimitChainage_Bench_Slope = datagra.CrownWidth + Math.Abs(dRemainderArea * datagra.FrontSlope)
                dRightLimitChainage_Bench_Slope = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - Math.Abs(dRightLimitChainage_Bench_Slope)

                If Math.Abs(dRightLimitChainage_Bench_Slope) < Math.Abs(dOffset_Slope) Then
                    bStopFoundSituations = True
                    Exit For
                End If
            End If
            '--------------------------------------------------------
            ' 前場所データ
            dOffset = dOffset_Slope
            ' Keeps the face's foot as the last accepted position before stepping across bench
            ' Benchk.
            dElev = dElev_Slope

            dOffset_Slope += data.cFillBenchWidth(Benchk).dvalue * datagra.dFlip
            dElev_Slope += Math.Abs(data.cFillBenchWidth(Benchk).dvalue) * data.cFillBenchSlope(Benchk).dvalue

            dRemainderArea = Math.Abs(data.Yrow) - Math.Abs(dElev_Slope)
            ' Same test at the bench's outer end; the empty Then limits it to remainders within
            ' Hmax - Embedment. Passing means the wall starts on this bench, with dOffset and
            ' dElev left at the face foot before it.
            If dRemainderArea > datagra.Hmax - datagra.Embedment Then
            Else

                dRightLimitChainage_Bench_Slope = datagra.CrownWidth + Math.Abs(dRemainderArea * datagra.FrontSlope)
                dRightLimitChainage_Bench_Slope = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - Math.Abs(dRightLimitChainage_Bench_Slope)

                If Math.Abs(dRightLimitChainage_Bench_Slope) < Math.Abs(dOffset_Slope) Then
                    bStopFoundSituati = True
                    Exit For
                End If
            End If
            '--------------------------------------------------------
            ' 前場所データ
            dOffset = dOffset_Slope
            dElev = dElev_Slope
        Next Benchk

        ' パラメータが合わない場合
        If Math.Abs(dOffset) + Math.Abs(data.oOriginStart.Offset) + Math.Abs(data.dRowOffset) + Math.Abs(datagra.CrownWidth) >= Math.Abs(data.Xrow) Then
            ' Reached when the last accepted position plus the origin and row offsets and a crown
            ' already reach |Xrow|. The error is recorded and nothing is drawn.
            RecordError(0, "パラメーターが合わない", "LType")
            Exit Sub
        End If

        ' After Exit For, Benchk keeps its value, so BenchNum is the face or bench on which the
        ' wall begins.
        BenchNum = Benchk

        Dim dSlopeSlope As Double
        Dim dWallTopElev As Double
        Dim dWallTopOffset As Double
        Dim dRemainderAreaSlope As Double
        Dim dRightLimitChainageSlope As Double
        Dim dRightLimitChainageSlopeAlignment As Double
        If bStopFoundSituations = True Then
            ' The wall top lies on face BenchNum at the depth where the face's run from (dOffset,
            ' dElev), plus crown, plus front batter down to |Yrow|, equals the room. Example: room
            ' 8.16 - 5.5 = 2.66, dElev -3, slope 1.5 gives (2.66 + 4.5 - 0.1 - 0.4) / (1.5 - 0.02)
            ' = 4.5.
            dSlopeSlope = data.cFillSlope(BenchNum).dvalue
            dRemainderAreaSlope = Math.Abs(data.Yrow) * datagra.FrontSlope
            dRightLimitChainageSlope = datagra.CrownWidth
            dRightLimitChainage = Math.Abs(data.Xrow) - Math.Abs(dOffset) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset)
            dRightLimitChainageSlopeAlignment = Math.Abs(dElev * dSlopeSlope)
            dWallTopElev = (dRightLimitChainage + dRightLimitChainageSlopeAlignment - dRemainderAreaSlope - dRightLimitChainageSlope) / (Math.Abs(dSlopeSlope) - Math.Abs(datagra.FrontSlope))
            ' Forced negative because the fill wall top lies below the origin. Equal magnitudes of
            ' the slope and FrontSlope would make the denominator above zero.
            dWallTopElev = -Math.Abs(dWallTopElev)
            ' Walks down the face from its top to the wall-top depth, signed by data.dFlip. The
            ' example gives 5.5 + 1.5 × 1.5 = 7.75, and 7.75 + 0.4 + 0.5 × 0.02 puts the front toe
            ' at 8.16.
            dWallTopOffset = dOffset - (dWallTopElev - dElev) * dSlopeSlope * data.dFlip
        ElseIf bStopFoundSituati = True Then
            dSlopeSlope = data.cFillBenchSlope(BenchNum).dvalue
            ' On a flat bench, the wall top keeps the bench level dElev. Its offset is the room
            ' less the batter over |Yrow| - |dElev| and the crown. Example: Xrow 10, Yrow 5, dElev
            ' -4 gives 10 - 0.1 + 0.08 - 0.4 = 9.58.
            If dSlopeSlope = 0.0# Then
                dRightLimitChainageSlope = datagra.CrownWidth
                dWallTopElev = dElev
                dWallTopOffset = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - Math.Abs(data.Yrow) * datagra.FrontSlope + Math.Abs(dElev) * datagra.FrontSlope - dRightLimitChainageSlope
                dWallTopOffset = dWallTopOffset * datagra.dFlip
            Else
                ' A sloped bench uses the same intersection formula as a face, with the bench
                ' slope in place of the face slope.
                dRemainderAreaSlope = Math.Abs(data.Yrow) * datagra.FrontSlope
                dRightLimitChainageSlope = datagra.CrownWidth
                dRightLimitChainage = Math.Abs(data.Xrow) - Math.Abs(dOffset) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset)
                dRightLimitChainageSlopeAlignment = Math.Abs(dElev * dSlopeSlope)
                dWallTopElev = (dRightLimitChainage + dRightLimitChainageSlopeAlignment - dRemainderAreaSlope - dRightLimitChainageSlope) / (Math.Abs(dSlopeSlope) - Math.Abs(datagra.FrontSlope))
                dWallTopElev = -Math.Abs(dWallTopElev)
                dWallTopOffset = dOffset - (dWallTopElev - dElev) * dSlopeSlope * datagra.dFlip
            End If
        End If

        ' Both flags false means the loop never ran, so nothing is drawn. DoDrawFill takes the
        ' offset before the elevation.
        If bStopFoundSituations Then
            ' 最後の下場所要素格納
            DoDrawFill(data, datagra, True, BenchNum, dWallTopOffset, dWallTopElev)
        ElseIf bStopFoundSituati Then
            ' 最後の下場所要素格納
            DoDrawFill(data, datagra, False, BenchNum, dWallTopOffset, dWallTopElev)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the fill search for a cut, with two differences. Faces rise from the origin, so
    ''' elevations grow positive, and tables are read one slot higher (index bench + 1), so the
    ''' search starts at index 2. The solved values are the wall height and a horizontal distance,
    ''' handed to DoDrawCut.
    ''' </summary>
    Private Sub DoGravityTypeCut(ByRef data As BenchJPData, ByRef datagra As GravityData)

        If data.nSide = 0 Then
            data.bLookRight = True
        Else
            data.bLookRight = False
        End If

        data.oOriginStart.Station = data.oRwyState.CurrentStation
        data.oOriginStart.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOriginStart.Elevation = data.oRwyState.CurrentElevation
        data.oOrigin.Station = data.oRwyState.CurrentStation
        data.oOrigin.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOrigin.Elevation = data.oRwyState.CurrentElevation


        Dim dOffset As Double
        Dim dElev As Double
        dOffset = 0.0#
        dElev = 0.0#
        Dim bStopFoundSituations As Boolean
        Dim bStopFoundSituati As Boolean
        bStopFoundSituations = False
        bStopFoundSituati = False
        Dim Benchk As Integer
        Dim bench As Integer
        Dim BenchNum As Integer
        Dim dOffset_Slope As Double
        Dim dElev_Slope As Double
        Dim dRightLimitChainage_Bench_Slope As Double
        Dim dRightLimitChainage As Double
        ' 限界線以内に法面があたるかの確認
        ' 法面の法長を求める。
        ' 求めた法長が、1枠目の法長と比較 一枠目、Slopeかどうか
        ' 求めた法長が、1枠目の法長より大きいか否か
        For Benchk = 1 To data.nCutMaxBenchs + 1
            If Benchk = data.nCutMaxBenchs + 1 Then
                RecordWarning(data.oRwyState, CorridorError.TooManyBenches, "Maximum number of benches reached", True)
                Exit Sub
            End If
            bench = 1
            dOffset_Slope = 0.0#
            dElev_Slope = 0.0#
            ' Example: for Benchk = 1, with face 2 of height 5 at slope 1.5, this gives
            ' dOffset_Slope 7.5 and dElev_Slope 5, while dOffset and dElev stay 0.
            Do While bench <= Benchk
                dOffset_Slope = dOffset_Slope + data.cCutHmax(bench + 1).dvalue * data.cCutSlope(bench + 1).dvalue * datagra.dFlip
                dElev_Slope = dElev_Slope + data.cCutHmax(bench + 1).dvalue
                If bench < Benchk Then
                    dOffset_Slope += data.cCutBenchWidth(bench + 1).dvalue * datagra.dFlip
                    dElev_Slope -= Math.Abs(data.cCutBenchWidth(bench + 1).dvalue) * data.cCutBenchSlope(bench + 1).dvalue
                    dOffset = dOffset_Slope
                    dElev = dElev_Slope
                End If
                bench += 1
            Loop
            Dim dRemainderArea As Double
            dRemainderArea = Math.Abs(data.Yrow) - Math.Abs(dElev_Slope)
            ' 幅判定
            ' ベンチ判定
            If dRemainderArea <= datagra.Hmax - datagra.Embedment Then

                ' Same candidate test as in fill. Example: Yrow 5 leaves remainder 0 (at most
                ' 0.9), and room 4.94 - 0.4 = 4.54 is less than 7.5, so the wall starts on face 1.
                dRightLimitChainage_Bench_Slope = datagra.CrownWidth + Math.Abs(dRemainderArea * datagra.FrontSlope)
                dRightLimitChainage_Bench_Slope = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - Math.Abs(dRightLimitChainage_Bench_Slope)

                If Math.Abs(dRightLimitChainage_Bench_Slope) < Math.Abs(dOffset_Slope) Then
                    bStopFoundSituations = True
                    Exit For
                End If
            End If
            '--------------------------------------------------------
            ' 前場所データ
            dOffset = dOffset_Slope
            dElev = dElev_Slope

            dOffset_Slope += data.cCutBenchWidth(Benchk + 1).dvalue * datagra.dFlip
            ' A cut bench lowers the running elevation by |width| × BenchSlope, the opposite sign
            ' to the fill search.
            dElev_Slope -= Math.Abs(data.cCutBenchWidth(Benchk + 1).dvalue) * data.cCutBenchSlope(Benchk + 1).dvalue

            dRemainderArea = Math.Abs(data.Yrow) - Math.Abs(dElev_Slope)
            If dRemainderArea > datagra.Hmax - datagra.Embedment Then
            Else

                dRightLimitChainage_Bench_Slope = datagra.CrownWidth + Math.Abs(dRemainderArea * datagra.FrontSlope)
                dRightLimitChainage_Bench_Slope = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - Math.Abs(dRightLimitChainage_Bench_Slope)

                If Math.Abs(dRightLimitChainage_Bench_Slope) < Math.Abs(dOffset_Slope) Then
                    bStopFoundSituati = True
                    Exit For
                End If
            End If
            '--------------------------------------------------------
            ' 前場所データ
            dOffset = dOffset_Slope
            dElev = dElev_Slope
        Next Benchk

        ' パラメータが合わない場合
        If Math.Abs(dOffset) + Math.Abs(data.oOriginStart.Offset) + Math.Abs(data.dRowOffset) + Math.Abs(datagra.CrownWidth) >= Math.Abs(data.Xrow) Then
            RecordError(0, "パラメーターが合わない", "LType")
            Exit Sub
        End If

        BenchNum = Benchk

        Dim dSlopeSlope As Double
        Dim dWallTopElev As Double
        Dim dWallTopOffset As Double
        Dim dRightLimitChainageSlope As Double
        If bStopFoundSituations = True Then
            dSlopeSlope = data.cCutSlope(BenchNum + 1).dvalue
            ' The code computes (room - crown - (|Yrow| - |dElev|) × s) / (FS - s) and keeps its
            ' magnitude as the wall height. Example: room 4.94, s 1.5, dElev 0 gives (4.94 - 0.4 -
            ' 7.5) / (0.02 - 1.5) = 2.
            dRightLimitChainage = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(dOffset) - Math.Abs(data.dRowOffset)
            dRightLimitChainageSlope = datagra.CrownWidth + (Math.Abs(data.Yrow) - Math.Abs(dElev)) * dSlopeSlope
            dWallTopOffset = (dRightLimitChainage - dRightLimitChainageSlope) / (datagra.FrontSlope - dSlopeSlope)
            dWallTopOffset = Math.Abs(dWallTopOffset)
            ' dWallTopElev holds a horizontal distance here: height × FrontSlope plus crown, which
            ' is 2 × 0.02 + 0.4 = 0.44 in the example, signed by dFlip.
            dWallTopElev = (Math.Abs(dWallTopOffset) * datagra.FrontSlope + datagra.CrownWidth) * datagra.dFlip
        ElseIf bStopFoundSituati = True Then
            dSlopeSlope = data.cCutBenchSlope(BenchNum + 1).dvalue
            If dSlopeSlope = 0.0# Then
                ' On a flat bench, the height is |Yrow| - dElev, and the horizontal value is the
                ' room plus |dElev| × FrontSlope, signed by dFlip.
                dWallTopOffset = Math.Abs(data.Yrow) - dElev
                dWallTopElev = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) + Math.Abs(dElev) * datagra.FrontSlope
                dWallTopElev = dWallTopElev * datagra.dFlip
            Else
                dRightLimitChainage = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(dOffset) - Math.Abs(data.dRowOffset)
                dRightLimitChainageSlope = datagra.CrownWidth + (Math.Abs(data.Yrow) - Math.Abs(dElev)) * dSlopeSlope
                dWallTopOffset = (dRightLimitChainage - dRightLimitChainageSlope) / (datagra.FrontSlope - dSlopeSlope)
                dWallTopOffset = Math.Abs(dWallTopOffset)
                dWallTopElev = (Math.Abs(dWallTopOffset) * datagra.FrontSlope + datagra.CrownWidth) * datagra.dFlip
            End If
        End If

        ' DoDrawCut's parameters are (dClaimX, dClaimY), so the horizontal value goes first and
        ' the height second. AddGravityPointCut builds the wall from dClaimY.
        If bStopFoundSituations Then
            ' 最後の下場所要素格納
            DoDrawCut(data, datagra, True, BenchNum, dWallTopElev, dWallTopOffset)
        ElseIf bStopFoundSituati Then
            ' 最後の下場所要素格納
            DoDrawCut(data, datagra, False, BenchNum, dWallTopElev, dWallTopOffset)
        End If
    End Sub

    ''' <summary>
    ''' Draws the fill profile from the origin in three stages. First come complete face-and-bench
    ''' pairs before BenchNum, then the last face or part face down to the wall top (dClaimX,
    ''' dClaimY), then the wall through AddGravityPointFill. Every Add subtracts
    ''' CurrentSubassemblyOffset, so points sit relative to the subassembly.
    ''' </summary>
    Private Sub DoDrawFill(ByRef data As BenchJPData, ByRef datagra As GravityData, ByRef bStopSlope As Boolean, ByRef BenchNum As Integer, ByRef dClaimX As Double, ByRef dClaimY As Double)

        Dim iPoints As PointCollection
        iPoints = data.oRwyState.Points
        Dim AddPoint As Point
        Dim sPoint As Point
        Dim dOffSet_Slope As Double
        Dim dElev_Slope As Double

        Dim iLinks As LinkCollection = data.oRwyState.Links
        Dim LinkArray(1) As Point
        Dim LinkF As Link

        dOffSet_Slope = 0.0#
        dElev_Slope = 0.0#
        AddPoint = iPoints.Add(0.0# - data.oRwyState.CurrentSubassemblyOffset, 0.0#)
        ' Point codes in this method come from data.sPointCodesArray, the bench object's own
        ' array; link codes come from GravityData.
        AddPoint.Codes.Add(data.sPointCodesArray(2))
        ' Runs while data.nBenchCount is below BenchNum - 1 and increments it each pass, reading
        ' the tables at nBenchCount + 1. The count left in data afterward reflects the benches
        ' drawn.
        Do While data.nBenchCount < BenchNum - 1
            ' 1枠目
            dOffSet_Slope = dOffSet_Slope + data.cFillHmax(data.nBenchCount + 1).dvalue * data.cFillSlope(data.nBenchCount + 1).dvalue * datagra.dFlip
            dElev_Slope = dElev_Slope - data.cFillHmax(data.nBenchCount + 1).dvalue
            AddPoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            AddPoint.Codes.Add(data.sPointCodesArray(4))
            ' Links the two newest points, which form the face just drawn.
            LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(6))
            Dim sAddPointBasin As Point = Nothing
            ' A drain flag of exactly 1 for this bench, in the table matching bFillSituation, adds
            ' a basin point through AddBasinPoint. The bench link then starts from the
            ' sAddPointBasin it returns instead of from the face foot.
            If (data.bFillSituation = True And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1 _
                    Or (data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 1).dvalue = 1)) Then
                BenchJpUtilities.AddBasinPoint(data, iPoints, AddPoint, sAddPointBasin)
            End If
            ' Bench width is applied along the bench slope. Horizontal gets width ×
            ' cos(atan(slope)) and vertical gets width × sin(atan(slope)); for width 1 and slope
            ' 0.05, that is about 0.9988 out and 0.0499 up.
            dOffSet_Slope = dOffSet_Slope + data.cFillBenchWidth(data.nBenchCount + 1).dvalue * Math.Cos(Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue)) * datagra.dFlip
            dElev_Slope = dElev_Slope + data.cFillBenchWidth(data.nBenchCount + 1).dvalue * Math.Sin(Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue))
            AddPoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            AddPoint.Codes.Add(data.sPointCodesArray(5))
            If (data.bFillSituation = True And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1 _
                    Or (data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 1).dvalue = 1)) Then
                LinkF = BenchJpUtilities.AddLink(iLinks, sAddPointBasin, iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(6))
            Else
                LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(6))
            End If

            data.nBenchCount += 1
        Loop

        ' 勾配線部分までの下場所は作成
        If bStopSlope = True Then
            ' The wall starts on the face. The partial face runs straight from the previous point,
            ' Count - 2 after the add, to the wall top.
            dOffSet_Slope = dClaimX
            dElev_Slope = dClaimY
            sPoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), sPoint, datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(6))
        Else

            ' 1枠分作成
            dOffSet_Slope = dOffSet_Slope + data.cFillHmax(BenchNum).dvalue * data.cFillSlope(BenchNum).dvalue * datagra.dFlip
            ' The wall starts on the bench, so the whole face BenchNum is drawn first. A link then
            ' runs from its foot along the bench to the wall top.
            dElev_Slope = dElev_Slope - data.cFillHmax(BenchNum).dvalue
            AddPoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            AddPoint.Codes.Add(data.sPointCodesArray(4))
            LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(6))
            dOffSet_Slope = dClaimX
            dElev_Slope = dClaimY
            sPoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), sPoint, datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(6))
        End If
        ' The wall top, now the newest point in the collection, is passed on as sPoint.
        AddGravityPointFill(data, datagra, iPoints, dClaimX, dClaimY, iPoints(iPoints.Count - 1))
    End Sub

    ''' <summary>
    ''' Builds the wall from its top back corner, sPoint: across the crown, down the battered front
    ''' to |Yrow|, down Embedment, back along the underside, then the base slab and two cut lines to
    ''' the surface. Example with dFlip 1, zero offsets, sPoint (7.75, -4.5), Yrow 5 and defaults:
    ''' omPoint 1 to 8 are (8.15,-4.5), (8.16,-5), (8.162,-5.1), (7.562,-5.1), (7.462,-5.1),
    ''' (7.462,-5.3), (8.262,-5.3), (8.262,-5.1).
    ''' </summary>
    Private Sub AddGravityPointFill(ByRef data As BenchJPData, ByRef datagra As GravityData, ByRef iPoints As PointCollection, dClaimX As Double, dClaimY As Double, ByVal sPoint As Point)
        sPoint.Codes.Add(datagra.sPointCodesArray(2))
        ' Exposed height of the front face: 5 - 4.5 = 0.5 in the example.
        Dim tempOffSet As Double = Math.Abs(data.Yrow) - Math.Abs(dClaimY)
        ' The working offset adds CurrentSubassemblyOffset back so the steps accumulate on one
        ' base; each Add subtracts it again.
        Dim dOffSet As Double = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        Dim dElev As Double = sPoint.Elevation
        Dim omPoint(12) As Point
        'データの場所、上場所右1
        dOffSet += datagra.CrownWidth * datagra.dFlip
        dElev = dElev
        omPoint(1) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)
        omPoint(1).Codes.Add(datagra.sPointCodesArray(4))

        'データの場所、上場所右2
        dOffSet += tempOffSet * datagra.FrontSlope * datagra.dFlip
        ' This front-face point at the |Yrow| level carries codes 7 and 9, the same pair the cut
        ' wall puts on its toe.
        dElev -= tempOffSet
        omPoint(2) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)
        omPoint(2).Codes.Add(datagra.sPointCodesArray(7))
        omPoint(2).Codes.Add(datagra.sPointCodesArray(9))

        'データの場所、上場所右3
        dOffSet += datagra.Embedment * datagra.FrontSlope * datagra.dFlip
        dElev -= datagra.Embedment
        omPoint(3) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)

        'データの場所、上場所右4
        dOffSet -= datagra.BottomWide * datagra.dFlip
        ' The underside steps back BottomWide to omPoint 4, the body's back-bottom corner, then
        ' BaseOverhang further to omPoint 5, where the slab begins.
        dElev = dElev
        omPoint(4) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)

        'データの場所、上場所右5
        dOffSet -= datagra.BaseOverhang * datagra.dFlip
        dElev = dElev
        omPoint(5) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)

        'データの場所、上場所右6
        dOffSet = dOffSet
        ' The slab's back-bottom corner; omPoint 11 is then placed EmbedmentOffset further back at
        ' this level (7.162 in the example).
        dElev -= datagra.BaseThick
        omPoint(6) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)

        'データの場所、上場所右11
        omPoint(11) = iPoints.Add((dOffSet - datagra.EmbedmentOffset * datagra.dFlip) - data.oRwyState.CurrentSubassemblyOffset, dElev)

        Dim iAligmentPoint As PointInMem
        Dim oIntersectionPoint As PointInMem
        oIntersectionPoint = New PointInMem
        iAligmentPoint = New PointInMem
        Dim dSlopeSlope As Double

        ' The line from omPoint 11 to the surface rises at 1 / EmbedmentSlope, which is 2 for the
        ' default 0.5.
        dSlopeSlope = 1 / datagra.EmbedmentSlope

        iAligmentPoint.Station = data.oOriginStart.Station
        ' The search start is made absolute by adding oOriginStart's station, offset and
        ' elevation; the hit is converted back by subtracting them and the subassembly offset.
        iAligmentPoint.Offset = data.oOriginStart.Offset + (dOffSet - datagra.EmbedmentOffset * datagra.dFlip)
        iAligmentPoint.Elevation = data.oOriginStart.Elevation + dElev

        ' The boolean is data.nSide <> 0 here and data.nSide <> 1 for the front line, so for Side
        ' 0 or 1 the two surface searches are given opposite flags.
        oIntersectionPoint = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, iAligmentPoint, data.nSide <> 0, dSlopeSlope)

        omPoint(12) = iPoints.Add(oIntersectionPoint.Offset - data.oOriginStart.Offset - data.oRwyState.CurrentSubassemblyOffset, _
                                    oIntersectionPoint.Elevation - data.oOriginStart.Elevation)
        omPoint(12).Codes.Add(datagra.sPointCodesArray(6))
        'データの場所、上場所左1
        dOffSet += (datagra.BottomWide + datagra.BaseOverhang * 2) * datagra.dFlip
        ' omPoint 7 is the slab's front-bottom corner, reached from omPoint 6 by BottomWide + 2 ×
        ' BaseOverhang (0.8 with defaults). omPoint 9 sits EmbedmentOffset beyond it.
        dElev = dElev
        omPoint(7) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)
        omPoint(9) = iPoints.Add((dOffSet + datagra.EmbedmentOffset * datagra.dFlip) - data.oRwyState.CurrentSubassemblyOffset, dElev)

        dSlopeSlope = 1 / datagra.EmbedmentSlope

        iAligmentPoint.Station = data.oOriginStart.Station
        iAligmentPoint.Offset = data.oOriginStart.Offset + (dOffSet + datagra.EmbedmentOffset * datagra.dFlip)
        iAligmentPoint.Elevation = data.oOriginStart.Elevation + dElev

        oIntersectionPoint = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, iAligmentPoint, data.nSide <> 1, dSlopeSlope)

        omPoint(10) = iPoints.Add(oIntersectionPoint.Offset - data.oOriginStart.Offset - data.oRwyState.CurrentSubassemblyOffset, _
                                    oIntersectionPoint.Elevation - data.oOriginStart.Elevation)
        ' The back surface hit (omPoint 12) carries code 6 and the front hit (omPoint 10) carries
        ' code 5.
        omPoint(10).Codes.Add(datagra.sPointCodesArray(5))

        'データの場所、上場所左6
        dOffSet = dOffSet
        ' omPoint 8 closes the slab at the underside level.
        dElev += datagra.BaseThick
        omPoint(8) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)
        Dim dParamDoubleValue As Double
        Dim pd As ParamDouble
        Dim iPDC As ParamDoubleCollection = data.oRwyState.ParamsDouble
        ' Outputs are added under the names registered in GetOutputParametersImplement. Cope level
        ' is the crown's elevation and Slope toe the front face at |Yrow|. Height is the drop from
        ' crown to embedded toe, 0.5 + 0.1 = 0.6 in the example.
        pd = iPDC.Add("cope level", omPoint(1).Elevation)
        If Not pd Is Nothing Then
            pd.Access = ParamAccessType.Output
        End If
        pd = iPDC.Add("Slope toe", omPoint(2).Elevation)
        If Not pd Is Nothing Then
            pd.Access = ParamAccessType.Output
        End If
        dParamDoubleValue = Math.Abs(omPoint(1).Elevation - omPoint(3).Elevation)

        pd = iPDC.Add("Height", dParamDoubleValue)
        If Not pd Is Nothing Then
            pd.Access = ParamAccessType.Output
        End If
        AddGravityLinkFill(data, datagra, omPoint, sPoint)
    End Sub

    ''' <summary>
    ''' Turns the points into two closed shapes and four cut-line links. The wall body loops sPoint,
    ''' 1, 2, 3, 4 and back to sPoint; only its two top links carry link codes 1, 2 and 3.
    ''' </summary>
    Private Sub AddGravityLinkFill(ByRef data As BenchJPData, ByRef datagra As GravityData, ByVal omPoint() As Point, ByVal sPoint As Point)
        Dim Links As LinkCollection = data.oRwyState.Links
        Dim AddLinks(4) As Link

        '既設　タイ
        AddLinks(0) = BenchJpUtilities.AddLink(Links, sPoint, omPoint(1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(2), _
                           datagra.sLinkCodesArray(3))
        AddLinks(1) = BenchJpUtilities.AddLink(Links, omPoint(1), omPoint(2), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(2), _
                           datagra.sLinkCodesArray(3))
        AddLinks(2) = BenchJpUtilities.AddLink(Links, omPoint(2), omPoint(3))
        AddLinks(3) = BenchJpUtilities.AddLink(Links, omPoint(3), omPoint(4))
        AddLinks(4) = BenchJpUtilities.AddLink(Links, omPoint(4), sPoint)
        ' The body gets shape code slot 1. A new four-slot array is then created, so the array
        ' already handed to Shapes.Add is not overwritten.
        data.oRwyState.Shapes.Add(AddLinks, datagra.sShapeCodesArray(1))
        AddLinks = New Link(3) {}
        'コンクリート　ブロック
        AddLinks(0) = BenchJpUtilities.AddLink(Links, omPoint(5), omPoint(6))
        ' The base slab loops 5, 6, 7, 8 and back to 5, and only its underside (6 to 7) carries
        ' the cut-line code.
        AddLinks(1) = BenchJpUtilities.AddLink(Links, omPoint(6), omPoint(7), datagra.sLinkCodesArray(4))
        AddLinks(2) = BenchJpUtilities.AddLink(Links, omPoint(7), omPoint(8))
        AddLinks(3) = BenchJpUtilities.AddLink(Links, omPoint(8), omPoint(5))

        data.oRwyState.Shapes.Add(AddLinks, datagra.sShapeCodesArray(2))
        ' Cut lines run from each slab bottom corner through the offset points 11 and 9 to the
        ' surface hits 12 and 10.
        BenchJpUtilities.AddLink(Links, omPoint(6), omPoint(11), datagra.sLinkCodesArray(4))
        BenchJpUtilities.AddLink(Links, omPoint(11), omPoint(12), datagra.sLinkCodesArray(4))

        BenchJpUtilities.AddLink(Links, omPoint(7), omPoint(9), datagra.sLinkCodesArray(4))
        BenchJpUtilities.AddLink(Links, omPoint(9), omPoint(10), datagra.sLinkCodesArray(4))
    End Sub

    ''' <summary>
    ''' Draws the cut profile outward from the wall. The origin becomes the wall's front toe,
    ''' AddGravityPointCut draws the wall and returns its crown back corner in sPoint, and the
    ''' benched slope runs from there to an end point at the Xrow limit.
    ''' </summary>
    Private Sub DoDrawCut(ByRef data As BenchJPData, ByRef datagra As GravityData, ByRef bStopSlope As Boolean, ByRef BenchNum As Integer, ByRef dClaimX As Double, ByRef dClaimY As Double)
        Dim iPoints As PointCollection
        iPoints = data.oRwyState.Points
        Dim AddPoint As Point
        Dim sPoint As Point = Nothing
        Dim ePoint As Point
        Dim dOffSet_Slope As Double
        Dim dElev_Slope As Double

        Dim iLinks As LinkCollection = data.oRwyState.Links
        Dim LinkArray(1) As Point
        Dim LinkF As Link
        dOffSet_Slope = 0.0#
        dElev_Slope = 0.0#
        AddPoint = iPoints.Add(0.0# - data.oRwyState.CurrentSubassemblyOffset, 0.0#)
        ' sPoint is Nothing until this call returns it as the crown back corner. The slope profile
        ' continues from its coordinates.
        AddGravityPointCut(data, datagra, iPoints, dClaimX, dClaimY, AddPoint, sPoint)
        dOffSet_Slope = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dElev_Slope = sPoint.Elevation


        ' Faces and benches are read at nBenchCount + 2, matching the search's bench + 1 indexing.
        Do While data.nBenchCount < BenchNum - 1
            ' 1枠目
            dOffSet_Slope = dOffSet_Slope + data.cCutHmax(data.nBenchCount + 2).dvalue * data.cCutSlope(data.nBenchCount + 2).dvalue * datagra.dFlip
            dElev_Slope = dElev_Slope + data.cCutHmax(data.nBenchCount + 2).dvalue
            AddPoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            AddPoint.Codes.Add(data.sPointCodesArray(4))
            ' The first face must start at sPoint explicitly, because the wall's lower points were
            ' added after it and Count - 2 would pick one of those.
            If data.nBenchCount = 0 Then
                LinkF = BenchJpUtilities.AddLink(iLinks, sPoint, iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(7))
            Else
                LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(7))
            End If
            Dim sAddPointBasin As Point = Nothing
            ' Only the cut drain table is consulted here, and only when bFillSituation is false.
            If (data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1) Then
                BenchJpUtilities.AddBasinPoint(data, iPoints, AddPoint, sAddPointBasin)
            End If
            dOffSet_Slope = dOffSet_Slope + data.cCutBenchWidth(data.nBenchCount + 2).dvalue * Math.Cos(Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue)) * datagra.dFlip
            ' A cut bench lowers the elevation by width × sin(atan(slope)), while horizontally it
            ' adds width × cos(atan(slope)).
            dElev_Slope = dElev_Slope - data.cCutBenchWidth(data.nBenchCount + 2).dvalue * Math.Sin(Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue))
            AddPoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            AddPoint.Codes.Add(data.sPointCodesArray(5))
            If (data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1) Then
                LinkF = BenchJpUtilities.AddLink(iLinks, sAddPointBasin, iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(7))
            Else
                LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(7))
            End If
            data.nBenchCount += 1
        Loop

        ' 勾配線部分までの下場所は作成
        If bStopSlope = True Then
            ' The end point lies at Xrow less the dFlip-signed row offset and the origin offset,
            ' at the elevation GetOffSetPointY returns. It carries slot 6 of data's point codes.
            dOffSet_Slope = data.Xrow - data.dRowOffset * datagra.dFlip - data.oOriginStart.Offset
            dElev_Slope = BenchJpUtilities.GetOffSetPointY(data)
            ePoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            ePoint.Codes.Add(data.sPointCodesArray(6))
            If data.nBenchCount = 0 Then
                LinkF = BenchJpUtilities.AddLink(iLinks, sPoint, ePoint, datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(7))
            Else
                LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), ePoint, datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(7))
            End If
        Else
            ' 1枠分作成
            dOffSet_Slope = dOffSet_Slope + data.cCutHmax(BenchNum + 1).dvalue * data.cCutSlope(BenchNum + 1).dvalue * datagra.dFlip
            ' The wall stops on a bench, so the full face BenchNum + 1 is drawn before the end
            ' point.
            dElev_Slope = dElev_Slope + data.cCutHmax(BenchNum + 1).dvalue
            AddPoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            AddPoint.Codes.Add(data.sPointCodesArray(4))
            If data.nBenchCount = 0 Then
                LinkF = BenchJpUtilities.AddLink(iLinks, sPoint, iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(7))
            Else
                LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(7))
            End If
            dOffSet_Slope = data.Xrow - data.dRowOffset * datagra.dFlip - data.oOriginStart.Offset
            dElev_Slope = BenchJpUtilities.GetOffSetPointY(data)
            ePoint = iPoints.Add(dOffSet_Slope - data.oRwyState.CurrentSubassemblyOffset, dElev_Slope)
            ePoint.Codes.Add(data.sPointCodesArray(6))
            ' After the end point is added, Count - 2 is the face top, so this link runs along the
            ' bench to the end point.
            LinkF = BenchJpUtilities.AddLink(iLinks, iPoints(iPoints.Count - 2), ePoint, datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(3), datagra.sLinkCodesArray(5), datagra.sLinkCodesArray(7))
        End If
    End Sub

    ''' <summary>
    ''' Draws the cut wall with its front toe at sPoint and returns the crown back corner in ePoint.
    ''' Example with height 2, dFlip 1, zero offsets and defaults: omPoint 1 to 8 are (0.04,2),
    ''' (0.44,2), (0.6,-0.1), (0,-0.1), (-0.1,-0.1), (-0.1,-0.3), (0.7,-0.3), (0.7,-0.1).
    ''' </summary>
    Private Sub AddGravityPointCut(ByRef data As BenchJPData, ByRef datagra As GravityData, ByRef iPoints As PointCollection, dClaimX As Double, dClaimY As Double, ByVal sPoint As Point, ByRef ePoint As Point)

        sPoint.Codes.Add(datagra.sPointCodesArray(7))
        sPoint.Codes.Add(datagra.sPointCodesArray(9))
        Dim dOffSet As Double = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        Dim dElev As Double = sPoint.Elevation
        Dim omPoint(8) As Point
        'データの場所、上場所右1
        dOffSet = dClaimY * datagra.FrontSlope * datagra.dFlip
        ' The front face rises to height dClaimY with batter FrontSlope, measured from offset 0
        ' rather than from sPoint's stored offset.
        dElev = dClaimY
        omPoint(1) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)
        omPoint(1).Codes.Add(datagra.sPointCodesArray(4))

        'データの場所、上場所右2
        dOffSet += datagra.CrownWidth * datagra.dFlip
        dElev = dElev
        ' ePoint and omPoint(2) are the same point, the one DoDrawCut continues the slope from.
        ePoint = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)
        omPoint(2) = ePoint
        omPoint(2).Codes.Add(datagra.sPointCodesArray(2))

        'データの場所、上場所右3
        dOffSet += (datagra.BottomWide - datagra.CrownWidth - dClaimY * datagra.FrontSlope) * datagra.dFlip
        ' This step brings the back-bottom corner to BottomWide from the origin: 0.44 + (0.6 - 0.4
        ' - 0.04) = 0.6. The elevation drops by height + Embedment to -Embedment.
        dElev -= dClaimY + datagra.Embedment
        omPoint(3) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)

        'データの場所、上場所右4
        dOffSet -= datagra.BottomWide * datagra.dFlip
        ' Stepping back BottomWide lands at offset 0, directly below the toe.
        dElev = dElev
        omPoint(4) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)

        'データの場所、上場所右5
        dOffSet -= datagra.BaseOverhang * datagra.dFlip
        dElev = dElev
        omPoint(5) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)

        'データの場所、上場所右6
        dOffSet = dOffSet
        dElev -= datagra.BaseThick
        omPoint(6) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)

        'データの場所、上場所左1
        dOffSet += (datagra.BaseOverhang * 2 + datagra.BottomWide) * datagra.dFlip
        ' The slab bottom spans BottomWide + 2 × BaseOverhang, from -0.1 to 0.7 in the example.
        dElev = dElev
        omPoint(7) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)

        'データの場所、上場所左6
        dOffSet = dOffSet
        dElev += datagra.BaseThick
        omPoint(8) = iPoints.Add(dOffSet - data.oRwyState.CurrentSubassemblyOffset, dElev)
        Dim dParamDoubleValue As Double
        Dim pd As ParamDouble
        Dim iPDC As ParamDoubleCollection = data.oRwyState.ParamsDouble
        pd = iPDC.Add("cope level", omPoint(1).Elevation)
        If Not pd Is Nothing Then
            pd.Access = ParamAccessType.Output
        End If
        ' In cut, Slope toe reports the toe's own elevation. Height is 2 - (-0.1) = 2.1 in the
        ' example.
        pd = iPDC.Add("Slope toe", sPoint.Elevation)
        If Not pd Is Nothing Then
            pd.Access = ParamAccessType.Output
        End If
        dParamDoubleValue = Math.Abs(omPoint(1).Elevation - omPoint(3).Elevation)

        pd = iPDC.Add("Height", dParamDoubleValue)
        If Not pd Is Nothing Then
            pd.Access = ParamAccessType.Output
        End If

        AddGravityLinkCut(data, datagra, omPoint, sPoint)
    End Sub

    ''' <summary>
    ''' Builds the same two shapes as the fill wall: body sPoint, 1, 2, 3, 4 and slab 5, 6, 7, 8. No
    ''' link in the slab gets a code, and no cut lines are added.
    ''' </summary>
    Private Sub AddGravityLinkCut(ByRef data As BenchJPData, ByRef datagra As GravityData, ByVal omPoint() As Point, ByVal sPoint As Point)
        Dim Links As LinkCollection = data.oRwyState.Links
        Dim AddLinks(4) As Link

        '既設　タイ
        AddLinks(0) = BenchJpUtilities.AddLink(Links, sPoint, omPoint(1), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(2), _
                           datagra.sLinkCodesArray(3))
        AddLinks(1) = BenchJpUtilities.AddLink(Links, omPoint(1), omPoint(2), datagra.sLinkCodesArray(1), datagra.sLinkCodesArray(2), _
                           datagra.sLinkCodesArray(3))
        AddLinks(2) = BenchJpUtilities.AddLink(Links, omPoint(2), omPoint(3))
        AddLinks(3) = BenchJpUtilities.AddLink(Links, omPoint(3), omPoint(4))
        AddLinks(4) = BenchJpUtilities.AddLink(Links, omPoint(4), sPoint)
        data.oRwyState.Shapes.Add(AddLinks, datagra.sShapeCodesArray(1))
        AddLinks = New Link(3) {}
        'コンクリート　ブロック
        AddLinks(0) = BenchJpUtilities.AddLink(Links, omPoint(5), omPoint(6))
        AddLinks(1) = BenchJpUtilities.AddLink(Links, omPoint(6), omPoint(7))
        AddLinks(2) = BenchJpUtilities.AddLink(Links, omPoint(7), omPoint(8))
        AddLinks(3) = BenchJpUtilities.AddLink(Links, omPoint(8), omPoint(5))

        data.oRwyState.Shapes.Add(AddLinks, datagra.sShapeCodesArray(2))
    End Sub

    ''' <summary>
    ''' Copies code strings from the global g_AllCodes into slots 1 upward of the three arrays,
    ''' filling the global first if its flag says it is empty. sShapeCodeArray is typed Object, so
    ''' indexing into it is late-bound.
    ''' </summary>
    Private Sub GravityType_FillCodesFromTable(ByRef sPointCodeArray() As String, ByRef sLinkCodeArray() As String, ByRef sShapeCodeArray As Object)

        If (g_AllCodes.g_bCodesStructureFilled = False) Then
            Call FillCodeStructure()
        End If
        '--------------------------------------------------------------------------------------------------
        ' ポイントの"コード"取得。
        sPointCodeArray(1) = g_AllCodes.g_sRW.sCode
        sPointCodeArray(2) = g_AllCodes.g_sRW_In.sCode
        sPointCodeArray(3) = g_AllCodes.g_sRW_Edge.sCode
        sPointCodeArray(4) = g_AllCodes.g_sRW_Out.sCode
        sPointCodeArray(5) = g_AllCodes.g_sJN.sCode
        sPointCodeArray(6) = g_AllCodes.g_sJW.sCode
        sPointCodeArray(7) = g_AllCodes.g_sRW_Edge_OUT.sCode
        sPointCodeArray(8) = g_AllCodes.g_sRW_Edge_IN.sCode
        sPointCodeArray(9) = g_AllCodes.g_sSlope_toe.sCode

        ' Link slots 1 and 3 go on every slope and bench link, joined by 5 with 6 in fill or 5
        ' with 7 in cut. Slot 2 joins them on wall tops, and slot 4 marks cut lines.
        sLinkCodeArray(1) = g_AllCodes.g_sTop.sCode
        sLinkCodeArray(2) = g_AllCodes.g_sRW.sCode
        sLinkCodeArray(3) = g_AllCodes.g_sDatum.sCode
        sLinkCodeArray(4) = g_AllCodes.g_sCut_Line.sCode
        sLinkCodeArray(5) = g_AllCodes.g_sDaylight.sCode
        sLinkCodeArray(6) = g_AllCodes.g_sDaylight_Fill.sCode
        sLinkCodeArray(7) = g_AllCodes.g_sDaylight_Cut.sCode
        '
        ' 部分のシェイプコード
        sShapeCodeArray(1) = g_AllCodes.g_sConcret.sCode
        ' Slot 1 goes on the wall body shape and slot 2 on the base slab.
        sShapeCodeArray(2) = g_AllCodes.g_sCobbel.sCode

    End Sub

End Class
