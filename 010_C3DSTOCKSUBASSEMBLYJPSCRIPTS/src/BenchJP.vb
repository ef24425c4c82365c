' Grades a benched side slope for a Civil 3D corridor subassembly: it registers its targets and
' parameters, then at draw time loads them into one BenchJPData record, decides fill or cut from
' the ground at the origin, and builds the slope bench by bench. DoBenchJP runs one pass per
' bench. It intersects trial slopes with the target surface, calls AddSlopeAndBench while the
' height to daylight reaches Hmax, and calls AddSlope for the final slope to daylight. The shared
' BenchJPData carries the moving origin, the running offsets and heights measured from
' oOriginStart, the bench count, and the last bench end point, so each pass links onto the
' previous one. BenchJP_GetInputParameters must run before any geometry, because it sizes the
' per-bench arrays and derives the bench slopes. BenchJP_FillCodesFromTable must fill the code
' arrays before any point or link is coded.
Option Explicit On

Imports Autodesk.Civil
Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports System.Math

''' <summary>
''' The corridor calls the logical-name, input, output and draw overrides below, and each one calls
''' the SATemplate base first.
''' </summary>
Public Class BenchJP
    Inherits SATemplate


    ''' <summary>
    ''' Side 1 mirrors the geometry: DrawImplement turns it into dFlip = -1 and a left-looking
    ''' surface search. Any other value, including this default 0, grades toward positive offsets.
    ''' </summary>
    Private Const c_nSideDefault As Integer = 0
    Private Const c_nFillHmaxTypeDefault As Integer = 1
    Private Const c_nCutHmaxTypeDefault As Integer = 1
    ''' <summary>
    ''' Per-bench values arrive as text and BenchJpUtilities.GetDanDimension spreads them into
    ''' 1-based arrays; each default constant is also passed to it as the fallback text. A bench
    ''' starts once the height to daylight reaches Hmax: 5.0 in fill, 7.0 in cut.
    ''' </summary>
    Private Const c_sFillHmaxDefault As String = "A:5.0"
    Private Const c_sCutHmaxDefault As String = "A:7.0"
    ''' <summary>
    ''' Slopes are horizontal run per unit of rise: DoBenchJP turns 1.8 into -1/1.8 = -0.556 for
    ''' fill and 0.5 into 1/0.5 = 2.0 for cut. A fill Hmax of 5 at 1.8 therefore runs 9.0 outward.
    ''' </summary>
    Private Const c_sFillSlopeDefault As String = "A:1.8"
    Private Const c_sCutSlopeDefault As String = "A:0.5"
    ''' <summary>
    ''' Bench slopes pass through GetDrainDimension into the drain records rather than straight into
    ''' the bench-slope arrays. The slope actually used is derived later from the records' s1 field
    ''' divided by 100.
    ''' </summary>
    Private Const c_sFillBenchSlopeDefault As String = "A:0"
    Private Const c_sCutBenchSlopeDefault As String = "A:0"
    ''' <summary>
    ''' Horizontal bench width, added after each slope segment, times dFlip.
    ''' </summary>
    Private Const c_sFillBenchWidthDefault As String = "A:1.5"
    Private Const c_sCutBenchWidthDefault As String = "A:1.5"
    ''' <summary>
    ''' Caps the bench loop in DoBenchJP and sets the upper bound of every per-bench array (ReDim to
    ''' this value gives indexes 0 to 15).
    ''' </summary>
    Private Const c_nFillMaxBenchsDefault As Integer = 15
    Private Const c_nCutMaxBenchsDefault As Integer = 15
    ''' <summary>
    ''' Only a per-bench value of exactly 1 switches on the drain geometry and the drain-based bench
    ''' slope.
    ''' </summary>
    Private Const c_sFillNeedsDrainDefault As String = "A:0"
    Private Const c_sCutNeedsDrainDefault As String = "A:0"
    ''' <summary>
    ''' Parsed by a second GetDrainDimension pass into the same drain records as the bench slope.
    ''' Their B and H fields then give the ditch's horizontal width (B plus 0.1) and its depth.
    ''' </summary>
    Private Const c_sFillDrainSizeDefault As String = "A:0.3*0.3"
    Private Const c_sCutDrainSizeDefault As String = "A:0.3*0.3"
    ''' <summary>
    ''' Horizontal distance from the bottom of the slope to the near edge of the ditch on the bench.
    ''' </summary>
    Private Const c_sFillDrainOffsetDefault As String = "A:1.0"
    Private Const c_sCutDrainOffsetDefault As String = "A:1.0"
    ''' <summary>
    ''' Held as an Integer; DrawImplement only considers a retaining wall when the value is exactly
    ''' 1 and the TargetHA offset was found.
    ''' </summary>
    Private Const c_bUseRetainWallDefault As Integer = 0
    Private Const c_dblRowOffsetDefault As Double = 0.5
    Private Const PI As Double = 3.14159265
    ''' <summary>
    ''' Tiny step used to nudge the origin before a surface search and to move the station on the
    ''' cut retry search.
    ''' </summary>
    Private Const c_dFuzzyNumber As Double = 0.00001

    Public benchjp_benchJPData As BenchJPData = New BenchJPData

    Sub New()

    End Sub

    ''' <summary>
    ''' Declares the two targets. The names must match the keys read back in DrawImplement through
    ''' ParamsAlignment ("TargetHA") and ParamsSurface ("TargetDTM").
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        Try
            With corridorState.ParamsLong
                Call .Add("TargetHA", ParamLogicalNameType.Alignment)
                Call .Add("TargetDTM", ParamLogicalNameType.Surface)
            End With
        Catch ex As Exception
            ' Errors are recorded on the corridor state instead of being thrown, so one failing
            ' subassembly does not stop the corridor build; the same pattern closes every override
            ' here.
            Utilities.RecordError(corridorState, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Registers every input with its default. Each name must match the key read in
    ''' BenchJP_GetInputParameters, which falls back to the same constants when a read fails.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As CorridorState)

        MyBase.GetInputParametersImplement(corridorState)
        Try
            With corridorState

                Dim longs As ParamLongCollection = .ParamsLong
                Dim strings As ParamStringCollection = .ParamsString
                Dim bools As ParamBoolCollection = .ParamsBool
                Dim dbls As ParamDoubleCollection = .ParamsDouble

                ' Counts and flags are long parameters, the per-bench lists are strings that can
                ' carry several values, and RowOffset is the only double.
                Call longs.Add("Side", c_nSideDefault)
                Call longs.Add("FillHmaxType", c_nFillHmaxTypeDefault)
                Call longs.Add("CutHmaxType", c_nCutHmaxTypeDefault)
                Call strings.Add("FillHmax", c_sFillHmaxDefault)
                Call strings.Add("CutHmax", c_sCutHmaxDefault)
                Call strings.Add("FillSlope", c_sFillSlopeDefault)
                Call strings.Add("CutSlope", c_sCutSlopeDefault)
                Call strings.Add("FillBenchSlope", c_sFillBenchSlopeDefault)
                Call strings.Add("CutBenchSlope", c_sCutBenchSlopeDefault)
                Call strings.Add("FillBenchWidth", c_sFillBenchWidthDefault)
                Call strings.Add("CutBenchWidth", c_sCutBenchWidthDefault)
                Call longs.Add("FillMaxBenchs", c_nFillMaxBenchsDefault)
                Call longs.Add("CutMaxBenchs", c_nCutMaxBenchsDefault)
                Call strings.Add("FillNeedsDrain", c_sFillNeedsDrainDefault)
                Call strings.Add("CutNeedsDrain", c_sCutNeedsDrainDefault)
                Call strings.Add("FillDrainSize", c_sFillDrainSizeDefault)
                Call strings.Add("CutDrainSize", c_sCutDrainSizeDefault)
                Call strings.Add("FillDrainOffset", c_sFillDrainOffsetDefault)
                Call strings.Add("CutDrainOffset", c_sCutDrainOffsetDefault)
                Call longs.Add("UseRetainWall", c_bUseRetainWallDefault)
                Call dbls.Add("RowOffset", c_dblRowOffsetDefault)

            End With

        Catch ex As Exception
            Utilities.RecordError(corridorState, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the parameters a second time as outputs. Each returned parameter has its Access set to
    ''' ParamAccessType value 2; the Nothing check skips any Add that returns no object.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        Try
            With corridorState

                Dim longs As ParamLongCollection = .ParamsLong
                Dim strings As ParamStringCollection = .ParamsString
                Dim bools As ParamBoolCollection = .ParamsBool
                Dim dbls As ParamDoubleCollection = .ParamsDouble
                Dim oParamL As ParamLong
                Dim oParamS As ParamString
                Dim oParamD As ParamDouble

                oParamL = longs.Add("Side", c_nSideDefault)
                If Not oParamL Is Nothing Then oParamL.Access = CType(2, ParamAccessType)

                oParamL = longs.Add("FillHmaxType", c_nFillHmaxTypeDefault)
                If Not oParamL Is Nothing Then oParamL.Access = CType(2, ParamAccessType)

                oParamL = longs.Add("CutHmaxType", c_nCutHmaxTypeDefault)
                If Not oParamL Is Nothing Then oParamL.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("FillHmax", c_sFillHmaxDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("CutHmax", c_sCutHmaxDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("FillSlope", c_sFillSlopeDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("CutSlope", c_sCutSlopeDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("FillBenchSlope", c_sFillBenchSlopeDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("CutBenchSlope", c_sCutBenchSlopeDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("FillBenchWidth", c_sFillBenchWidthDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("CutBenchWidth", c_sCutBenchWidthDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamL = longs.Add("FillMaxBenchs", c_nFillMaxBenchsDefault)
                If Not oParamL Is Nothing Then oParamL.Access = CType(2, ParamAccessType)

                oParamL = longs.Add("CutMaxBenchs", c_nCutMaxBenchsDefault)
                If Not oParamL Is Nothing Then oParamL.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("FillNeedsDrain", c_sFillNeedsDrainDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("CutNeedsDrain", c_sCutNeedsDrainDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("FillDrainSize", c_sFillDrainSizeDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamS = strings.Add("CutDrainSize", c_sCutDrainSizeDefault)
                If Not oParamS Is Nothing Then oParamS.Access = CType(2, ParamAccessType)

                oParamL = longs.Add("UseRetainWall", c_bUseRetainWallDefault)
                If Not oParamL Is Nothing Then oParamL.Access = CType(2, ParamAccessType)

                ' RowOffset is the only double parameter, so ParamDouble carries the same Access
                ' setting as the long and string outputs.
                oParamD = dbls.Add("RowOffset", c_dblRowOffsetDefault)
                If Not oParamD Is Nothing Then oParamD.Access = CType(2, ParamAccessType)

            End With

        Catch ex As Exception
            Utilities.RecordError(corridorState, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the parameters, targets and origin, decides fill or cut from the ground at the origin, finds the
    ''' right-of-way point on TargetHA and grades the side bench by bench. With UseRetainWall 1 and a slope that
    ''' would run past the right-of-way, it leaves the slope to the retaining wall applied next, which draws it
    ''' from the data published here. Layout mode draws the first fill slope and bench.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        MyBase.DrawImplement(corridorState)
        ' Withdraw runs ahead of every early Exit Sub, while Publish is reached only at the end of
        ' the Try. Layout mode, a missing surface and any recorded exception therefore end with
        ' nothing published by this run.
        BenchJPData.Withdraw()
        Dim data As New BenchJPData
        Try
            ' Keeping the corridor state and its parameter collections on data lets every helper
            ' below work from the single record.
            data.oRwyState = corridorState
            data.iParamsLong = corridorState.ParamsLong
            data.iParamsDouble = corridorState.ParamsDouble
            data.iParamsString = corridorState.ParamsString
            data.iParamsBool = corridorState.ParamsBool
            Try
                ' A missing or unreadable Side falls back to 0, which grades to the right.
                data.nSide = corridorState.ParamsLong.Value("Side")
            Catch ex As Exception
                data.nSide = c_nSideDefault
            End Try
            ' Every horizontal distance added later is multiplied by dFlip. For example, a 1.5
            ' bench width moves the offset by +1.5, or by -1.5 when Side is 1.
            data.bLookRight = (data.nSide <> 1)
            data.dFlip = IIf(data.nSide = 1, -1, 1)
            data.bNeedRetainingWall = False
            ' Xrow and Yrow stay 0 unless a TargetHA offset is found below.
            data.nBenchCount = 0
            data.Xrow = 0
            data.Yrow = 0
            ' Parameters must be loaded before the codes and the geometry, because the drawing
            ' methods index the per-bench arrays by nBenchCount + 1.
            Call BenchJP_GetInputParameters(data)
            Call BenchJP_FillCodesFromTable(data.sPointCodesArray, data.sLinkCodesArray)

            ' oOriginStart stays the fixed reference; every point offset and height difference
            ' added later is measured from it.
            Call Utilities.GetAlignmentAndOrigin(corridorState, data.oAlignmentID, data.oOriginStart)
            ' oOrigin gets the values field by field and is then moved to each new bench end by
            ' AddSlopeAndBench, while oOriginStart keeps the starting values.
            data.oOrigin.Station = data.oOriginStart.Station
            data.oOrigin.Offset = data.oOriginStart.Offset
            data.oOrigin.Elevation = data.oOriginStart.Elevation

            ' Layout mode has no surface to intersect. It draws a single fill slope and bench at
            ' full Hmax from the origin and leaves without publishing.
            If corridorState.Mode = CorridorMode.Layout Then
                data.bFillSituation = True
                data.nBenchCount = 0
                Call AddSlopeAndBench(data)
                Exit Sub
            End If

            Try
                ' A failed read becomes a Null id, which ends the draw with a warning instead of
                ' an exception.
                data.oTargetDTMID = corridorState.ParamsSurface.Value("TargetDTM")
            Catch ex As Exception
                data.oTargetDTMID = Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            End Try
            If data.oTargetDTMID.IsNull Then
                Call Utilities.RecordWarning(corridorState, CorridorError.BenchDitchModifiableStockSubassembly_NoSURFACE, "TargetDTM", "BenchJP")
                Exit Sub
            End If
            ' Fill when the ground at the origin's offset is lower than the origin. For example,
            ' an origin at 100.0 with ground at 97.0 is fill, and ground at or above 100.0 is cut.
            data.bFillSituation = GroundElevation(data, data.oOriginStart.Offset) < data.oOriginStart.Elevation

            ' The right-of-way alignment is optional, so a failed read is swallowed and leaves the
            ' id Null, meaning no offset limit.
            Dim oRowId As Autodesk.AutoCAD.DatabaseServices.ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            Try
                oRowId = corridorState.ParamsAlignment.Value("TargetHA")
            Catch ex As Exception
            End Try
            Dim bRowFound As Boolean = False
            If Not oRowId.IsNull Then
                Dim dRowX As Double, dRowElev As Double
                ' Success is signalled only by a return value of exactly -1.0; any other value
                ' leaves bRowFound False and Yrow at 0.
                bRowFound = Utilities.CalcAlignmentOffsetToThisAlignment2(corridorState, data.oAlignmentID, data.oOriginStart.Station, New WidthOffsetTarget(oRowId), Utilities.GetSide(data.nSide), data.Xrow, dRowX, dRowElev) = -1.0
                If bRowFound Then data.Yrow = BenchJpUtilities.GetOffSetPointY(data)
            End If

            ' Runs in every non-layout case, before the retaining-wall check and DoBenchJP, so
            ' both see whatever it changes in data.
            Call BenchJpUtilities.AdjustHmax(data)
            ' The wall check is skipped unless both conditions hold. When GetSkipFlag returns
            ' True, DoBenchJP is not called and this subassembly adds no points or links.
            If bRowFound And data.bUseRetainWall = 1 Then
                data.bNeedRetainingWall = BenchJpUtilities.GetSkipFlag(data)
            End If
            If Not data.bNeedRetainingWall Then
                Call DoBenchJP(data)
            End If
            ' Publishes the record whether or not benches were drawn, including bNeedRetainingWall
            ' and the Xrow/Yrow values.
            data.Publish()
        Catch ex As Exception
            Utilities.RecordError(corridorState, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Elevation of the target surface at the origin's station and the given offset from the baseline.
    ''' </summary>
    Private Function GroundElevation(ByVal data As BenchJPData, ByVal dOffset As Double) As Double
        ' The point is located with the alignment at the origin's station, and the surface is then
        ' sampled at that XY. There is no Try here, so a failure propagates to DrawImplement's
        ' handler and is recorded there.
        Dim oSurface As Surface = data.oTargetDTMID.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
        Dim oAlignment As Alignment = data.oAlignmentID.GetObject(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
        Dim x As Double, y As Double
        oAlignment.PointLocation(data.oOriginStart.Station, dOffset, x, y)
        Return oSurface.FindElevationAtXY(x, y)
    End Function

    ''' <summary>
    ''' Reads every per-bench parameter with its fallback and sizes each array to nMax + 1, so
    ''' indexes 1 to nMax line up with bench numbers. It then derives the per-bench bench slopes
    ''' from the drain records.
    ''' </summary>
    Sub BenchJP_GetInputParameters(ByRef data As BenchJPData)
        Dim c As Integer
        Dim dOffset As Double, dHeight As Double

        Try
            data.nFillHmaxType = data.iParamsLong.Value("FillHmaxType")
        Catch ex As Exception
            data.nFillHmaxType = c_nFillHmaxTypeDefault
        End Try

        Try
            data.nCutHmaxType = data.iParamsLong.Value("CutHmaxType")
        Catch ex As Exception
            data.nCutHmaxType = c_nCutHmaxTypeDefault
        End Try

        Try
            data.nFillMaxBenchs = data.iParamsLong.Value("FillMaxBenchs")
        Catch ex As Exception
            data.nFillMaxBenchs = c_nFillMaxBenchsDefault
        End Try

        Try
            data.nCutMaxBenchs = data.iParamsLong.Value("CutMaxBenchs")
        Catch ex As Exception
            data.nCutMaxBenchs = c_nCutMaxBenchsDefault
        End Try

        Try
            data.bUseRetainWall = data.iParamsLong.Value("UseRetainWall")
        Catch ex As Exception
            data.bUseRetainWall = c_bUseRetainWallDefault
        End Try

        Try
            data.dRowOffset = data.iParamsDouble.Value("RowOffset")
        Catch ex As Exception
            data.dRowOffset = c_dblRowOffsetDefault
        End Try


        Try
            data.sFillHmax = data.iParamsString.Value("FillHmax")
        Catch ex As Exception
            data.sFillHmax = c_sFillHmaxDefault
        End Try
        ' ReDim must come before GetDanDimension, because the helper writes into the array it is
        ' given.
        ReDim data.cFillHmax(CInt(data.nFillMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cFillHmax, data.sFillHmax, data.nFillMaxBenchs, c_sFillHmaxDefault)

        Try
            data.sCutHmax = data.iParamsString.Value("CutHmax")
        Catch ex As Exception
            data.sCutHmax = c_sCutHmaxDefault
        End Try
        ReDim data.cCutHmax(CInt(data.nCutMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cCutHmax, data.sCutHmax, data.nCutMaxBenchs, c_sCutHmaxDefault)


        Try
            data.sFillSlope = data.iParamsString.Value("FillSlope")
        Catch ex As Exception
            data.sFillSlope = c_sFillSlopeDefault
        End Try
        ReDim data.cFillSlope(CInt(data.nFillMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cFillSlope, data.sFillSlope, data.nFillMaxBenchs, c_sFillSlopeDefault)


        Try
            data.sCutSlope = data.iParamsString.Value("CutSlope")
        Catch ex As Exception
            data.sCutSlope = c_sCutSlopeDefault
        End Try
        ReDim data.cCutSlope(CInt(data.nCutMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cCutSlope, data.sCutSlope, data.nCutMaxBenchs, c_sCutSlopeDefault)


        Try
            data.sFillBenchSlope = data.iParamsString.Value("FillBenchSlope")
        Catch ex As Exception
            data.sFillBenchSlope = c_sFillBenchSlopeDefault
        End Try
        ' cFillBechDrain is sized here only. Its second fill, from FillDrainSize further down,
        ' reuses this array and must stay after this ReDim.
        ReDim data.cFillBechDrain(CInt(data.nFillMaxBenchs))
        ReDim data.cFillBenchSlope(CInt(data.nFillMaxBenchs))
        ' The False pass reads the bench-slope text into the drain records; the True pass from the
        ' drain-size text adds the ditch dimensions to the same records.
        BenchJpUtilities.GetDrainDimension(data.cFillBechDrain, data.sFillBenchSlope, data.nFillMaxBenchs, False)


        Try
            data.sCutBenchSlope = data.iParamsString.Value("CutBenchSlope")
        Catch ex As Exception
            data.sCutBenchSlope = c_sCutBenchSlopeDefault
        End Try
        ReDim data.cCutBechDrain(CInt(data.nCutMaxBenchs))
        ReDim data.cCutBenchSlope(CInt(data.nCutMaxBenchs))
        BenchJpUtilities.GetDrainDimension(data.cCutBechDrain, data.sCutBenchSlope, data.nCutMaxBenchs, False)


        Try
            data.sFillBenchWidth = data.iParamsString.Value("FillBenchWidth")
        Catch ex As Exception
            data.sFillBenchWidth = c_sFillBenchWidthDefault
        End Try
        ReDim data.cFillBenchWidth(CInt(data.nFillMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cFillBenchWidth, data.sFillBenchWidth, data.nFillMaxBenchs, c_sFillBenchWidthDefault)


        Try
            data.sCutBenchWidth = data.iParamsString.Value("CutBenchWidth")
        Catch ex As Exception
            data.sCutBenchWidth = c_sCutBenchWidthDefault
        End Try
        ReDim data.cCutBenchWidth(CInt(data.nCutMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cCutBenchWidth, data.sCutBenchWidth, data.nCutMaxBenchs, c_sCutBenchWidthDefault)


        Try
            data.sFillNeedsDrain = data.iParamsString.Value("FillNeedsDrain")
        Catch ex As Exception
            data.sFillNeedsDrain = c_sFillNeedsDrainDefault
        End Try
        ReDim data.cFillNeedsDrain(CInt(data.nFillMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cFillNeedsDrain, data.sFillNeedsDrain, data.nFillMaxBenchs, c_sFillNeedsDrainDefault)


        Try
            data.sCutNeedsDrain = data.iParamsString.Value("CutNeedsDrain")
        Catch ex As Exception
            data.sCutNeedsDrain = c_sCutNeedsDrainDefault
        End Try
        ReDim data.cCutNeedsDrain(CInt(data.nCutMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cCutNeedsDrain, data.sCutNeedsDrain, data.nCutMaxBenchs, c_sCutNeedsDrainDefault)


        Try
            data.sFillDrainSize = data.iParamsString.Value("FillDrainSize")
        Catch ex As Exception
            data.sFillDrainSize = c_sFillDrainSizeDefault
        End Try
        ' No ReDim here, so this pass fills in the existing records instead of replacing the
        ' bench-slope values read earlier.
        BenchJpUtilities.GetDrainDimension(data.cFillBechDrain, data.sFillDrainSize, data.nFillMaxBenchs, True)


        Try
            data.sCutDrainSize = data.iParamsString.Value("CutDrainSize")
        Catch ex As Exception
            data.sCutDrainSize = c_sCutDrainSizeDefault
        End Try
        BenchJpUtilities.GetDrainDimension(data.cCutBechDrain, data.sCutDrainSize, data.nCutMaxBenchs, True)


        Try
            data.sFillDrainOffset = data.iParamsString.Value("FillDrainOffset")
        Catch ex As Exception
            data.sFillDrainOffset = c_sFillDrainOffsetDefault
        End Try
        ReDim data.cFillDrainOffset(CInt(data.nFillMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cFillDrainOffset, data.sFillDrainOffset, data.nFillMaxBenchs, c_sFillDrainOffsetDefault)


        Try
            data.sCutDrainOffset = data.iParamsString.Value("CutDrainOffset")
        Catch ex As Exception
            data.sCutDrainOffset = c_sCutDrainOffsetDefault
        End Try
        ReDim data.cCutDrainOffset(CInt(data.nCutMaxBenchs))
        BenchJpUtilities.GetDanDimension(data.cCutDrainOffset, data.sCutDrainOffset, data.nCutMaxBenchs, c_sCutDrainOffsetDefault)

        ' Bench slope per fill bench. With a drain, the bench falls at s1 percent to the ditch,
        ' crosses the ditch width B + 0.1, then runs at s2 percent to the bench end. The
        ' equivalent single slope is the total height change over the bench width, so
        ' AddSlopeAndBench's bench end meets the last drain segment.
        For c = 1 To data.nFillMaxBenchs
            If data.cFillNeedsDrain(c).dValue = 1 Then
                dOffset = data.cFillBenchWidth(c).dValue
                ' Example: width 1.5, drain offset 1.0, s1 2, s2 4, B 0.3 gives 1.0 × -0.02 + (1.5
                ' - 1.0 - 0.3 - 0.1) × 0.04 = -0.016, so the slope is -0.016 / 1.5 ≈ -0.0107.
                dHeight = (data.cFillDrainOffset(c).dValue * -data.cFillBechDrain(c).s1 / 100) + ((dOffset - data.cFillDrainOffset(c).dValue - data.cFillBechDrain(c).B - 0.1) * data.cFillBechDrain(c).s2 / 100)
                data.cFillBenchSlope(c).dValue = dHeight / dOffset
            Else
                ' Without a drain, the fill bench slope is s1 / 100 as given.
                data.cFillBenchSlope(c).dValue = data.cFillBechDrain(c).s1 / 100
            End If
        Next

        ' Same derivation for cut benches, drawn from the cut arrays.
        For c = 1 To data.nCutMaxBenchs
            If data.cCutNeedsDrain(c).dValue = 1 Then
                dOffset = data.cCutBenchWidth(c).dValue
                dHeight = (data.cCutDrainOffset(c).dValue * -data.cCutBechDrain(c).s1 / 100) + ((dOffset - data.cCutDrainOffset(c).dValue - data.cCutBechDrain(c).B - 0.1) * data.cCutBechDrain(c).s2 / 100)
                data.cCutBenchSlope(c).dValue = dHeight / dOffset
            Else
                ' Without a drain, the cut bench slope uses the negated s1 / 100, the opposite
                ' sign from the fill branch.
                data.cCutBenchSlope(c).dValue = -data.cCutBechDrain(c).s1 / 100
            End If
        Next

    End Sub


    ''' <summary>
    ''' Adds benches one pass at a time from the current oOrigin until a slope reaches the ground
    ''' within Hmax, the ground is met just past a bench, a surface search fails, or the bench limit
    ''' is hit.
    ''' </summary>
    Public Sub DoBenchJP(ByRef data As BenchJPData)
        Dim nMaxNumBenchs As Integer
        data.nBenchCount = 0

        ' The limit follows the fill/cut decision made once in DrawImplement; the situation never
        ' switches inside the loop.
        If data.bFillSituation Then
            nMaxNumBenchs = CInt(data.nFillMaxBenchs)
        Else
            nMaxNumBenchs = CInt(data.nCutMaxBenchs)
        End If

        Do While (data.nBenchCount < nMaxNumBenchs)

            'temp slope (if switching from fill to cut it is reversed because it is used only for first intersection).
            'At the end the slope of the added bench will be used for along slopes calculations.

            If data.bFillSituation Then
                ' Converts run-per-rise into the rise-per-run that IntersectSurface takes,
                ' negative for fill: 1.8 becomes -0.556. In cut, 0.5 becomes +2.0.
                data.dSlope = data.cFillSlope(data.nBenchCount + 1).dValue
                data.dSlope = -1 / data.dSlope
            Else
                data.dSlope = data.cCutSlope(data.nBenchCount + 1).dValue
                data.dSlope = 1 / data.dSlope
            End If

            ' The origin moves 0.00001 outward along the trial slope for the search and is moved
            ' back right after, so oOrigin is unchanged when the bench tests below read it.
            Dim dProtrOffset As Double = c_dFuzzyNumber * data.dFlip
            Dim dProtrElev As Double = Abs(dProtrOffset) * data.dSlope

            data.oOrigin.Offset = data.oOrigin.Offset + dProtrOffset
            data.oOrigin.Elevation = data.oOrigin.Elevation + dProtrElev

            ' Finds where a line from the current origin at dSlope meets the target surface;
            ' Nothing means no intersection was found on this side.
            data.oLocation = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, data.oOrigin, data.nSide <> 1, data.dSlope)

            data.oOrigin.Offset = data.oOrigin.Offset - dProtrOffset
            data.oOrigin.Elevation = data.oOrigin.Elevation - dProtrElev

            If data.oLocation Is Nothing Then
                ' The search failed, so the loop ends with nothing drawn for this pass; the
                ' bench-limit warning below only fires if the count already equals the limit.
                Call Utilities.RecordWarning(data.oRwyState, CType(-2147221499, CorridorError), "", True)
                Exit Do 'the While
            End If
            data.bBenchNeeded = False

            'The height of the road to which assembly is applied
            Dim dHeightDifference As Double = data.oLocation.Elevation - data.oOrigin.Elevation

            If data.bFillSituation Then
                ' Example: with fill Hmax 5, daylight 7.2 below the origin needs a bench, while
                ' 4.0 below is drawn as a single final slope.
                If Abs(dHeightDifference) >= Abs(data.cFillHmax(data.nBenchCount + 1).dValue) Then
                    'adds bench, and slope to the desired height Hmax to fall with interval (the slope is not followed).
                    'Than second slope, follow to defined height, then again new bench.
                    data.bBenchNeeded = True
                End If
            Else
                If Abs(dHeightDifference) >= Abs(data.cCutHmax(data.nBenchCount + 1).dValue) Then
                    data.bBenchNeeded = True
                End If

            End If

            Dim oBenchPointNew As New PointInMem    'a potential new bench point
            Dim oDaylightLastBench As New PointInMem  'intersection point between lastly added bench, and newly daylight slope
            Dim dDistance As Double = 0 'distance between foreseen bench point and offset point
            Dim bBenchtInOffsetRange As Boolean = False

            Dim oBenchStartTemp1 As New PointInMem
            Dim oBenchStartTemp2 As New PointInMem


            ' The trial bench starts Hmax below the origin and Hmax × slope outward: origin offset
            ' 0, Hmax 5 and slope 1.8 give offset 9.0 (or -9.0 on Side 1) at 5 lower.
            If data.bFillSituation And data.bBenchNeeded Then
                oBenchStartTemp1.Station = data.oOriginStart.Station
                'temporary bench startpoint 
                oBenchStartTemp1.Offset = data.oOrigin.Offset + data.cFillHmax(data.nBenchCount + 1).dValue * data.cFillSlope(data.nBenchCount + 1).dValue * data.dFlip
                oBenchStartTemp1.Elevation = data.oOrigin.Elevation - data.cFillHmax(data.nBenchCount + 1).dValue

                'temporary bench end point.
                On Error Resume Next
                ' On Error Resume Next stays active for the rest of this method. A call that
                ' throws skips its assignment, so the variable keeps its previous value rather
                ' than becoming Nothing.
                oBenchPointNew = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, oBenchStartTemp1, Not data.nSide = 1, data.cFillBenchSlope(data.nBenchCount + 1).dValue)

                If Not oBenchPointNew Is Nothing Then
                    ' True when the bench line from the trial start meets the ground within one
                    ' bench width horizontally, or within the bench's own height change. With a
                    ' bench slope of 0, only the width test can be true.
                    If (Abs(oBenchPointNew.Elevation - oBenchStartTemp1.Elevation) < Abs(data.cFillBenchWidth(data.nBenchCount + 1).dValue * data.cFillBenchSlope(data.nBenchCount + 1).dValue) Or _
                    Abs(oBenchPointNew.Offset - oBenchStartTemp1.Offset) < Abs(data.cFillBenchWidth(data.nBenchCount + 1).dValue)) Then
                        oBenchStartTemp2.Station = oBenchStartTemp1.Station + 0.0001
                        oBenchStartTemp2.Offset = oBenchStartTemp1.Offset + data.cFillBenchWidth(data.nBenchCount + 1).dValue * data.dFlip
                        oBenchStartTemp2.Elevation = oBenchStartTemp1.Elevation + data.cFillBenchWidth(data.nBenchCount + 1).dValue * data.cFillBenchSlope(data.nBenchCount + 1).dValue

                        'intersect with next slope
                        oDaylightLastBench = Nothing 'drop any previous value
                        ' Searches for the ground with the next slope from the trial bench end.
                        ' dDistance is the vertical drop from that bench end to where this slope
                        ' meets the ground.
                        oDaylightLastBench = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, oBenchStartTemp2, data.nSide <> 1, data.cFillSlope(data.nBenchCount + 1).dValue)

                        If Not oDaylightLastBench Is Nothing Then
                            dDistance = Abs(oDaylightLastBench.Elevation - oBenchStartTemp2.Elevation)
                            bBenchtInOffsetRange = True
                        End If
                    End If
                End If
            ElseIf Not data.bFillSituation And data.bBenchNeeded Then
                ' Cut mirror of the fill test: the trial bench starts Hmax above the origin, for
                ' example 3.5 out and 7.0 up for Hmax 7 and slope 0.5.
                oBenchStartTemp1.Station = data.oOriginStart.Station
                'Temp for bench end point. This is test used to avoid editing the road: extract height of a bench and see whether
                oBenchStartTemp1.Offset = data.oOrigin.Offset + data.cCutHmax(data.nBenchCount + 1).dValue * data.cCutSlope(data.nBenchCount + 1).dValue * data.dFlip
                oBenchStartTemp1.Elevation = data.oOrigin.Elevation + data.cCutHmax(data.nBenchCount + 1).dValue
                'whether intesection on this bench surface at assumed point is successful.
                'Temporary bench endpoint.
                On Error Resume Next
                oBenchPointNew = Nothing
                oBenchPointNew = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, oBenchStartTemp1, Not data.nSide = 1, data.cCutBenchSlope(data.nBenchCount + 1).dValue)

                If Not oBenchPointNew Is Nothing Then
                    ' A result at exactly zero offset and zero elevation is not accepted as is;
                    ' the search is repeated once, with the station moved by 0.00001.
                    If oBenchPointNew.Elevation = 0 And oBenchPointNew.Offset = 0 Then
                        oBenchStartTemp1.Station = data.oOriginStart.Station + c_dFuzzyNumber 'suspect offline!!!
                        oBenchStartTemp1.Offset = data.oOrigin.Offset + data.cCutHmax(data.nBenchCount + 1).dValue * data.cCutSlope(data.nBenchCount + 1).dValue * data.dFlip
                        oBenchStartTemp1.Elevation = data.oOrigin.Elevation + data.cCutHmax(data.nBenchCount + 1).dValue
                        oBenchPointNew = Nothing
                        oBenchPointNew = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, oBenchStartTemp1, Not data.nSide = 1, data.cCutBenchSlope(data.nBenchCount + 1).dValue)
                    End If
                End If

                If Not oBenchPointNew Is Nothing Then
                    If (Abs(oBenchPointNew.Elevation - oBenchStartTemp1.Elevation) < Abs(data.cCutBenchWidth(data.nBenchCount + 1).dValue * data.cCutBenchSlope(data.nBenchCount + 1).dValue) Or _
                        Abs(oBenchPointNew.Offset - oBenchStartTemp1.Offset) < Abs(data.cCutBenchWidth(data.nBenchCount + 1).dValue)) Then
                        oBenchStartTemp2.Station = oBenchStartTemp1.Station
                        oBenchStartTemp2.Offset = oBenchStartTemp1.Offset + data.cCutBenchWidth(data.nBenchCount + 1).dValue * data.dFlip
                        oBenchStartTemp2.Elevation = oBenchStartTemp1.Elevation + data.cCutBenchWidth(data.nBenchCount + 1).dValue * data.cCutBenchSlope(data.nBenchCount + 1).dValue

                        'intersect with next slope
                        oDaylightLastBench = Nothing
                        ' The next cut slope is searched with the negated cCutSlope value from the
                        ' trial bench end.
                        oDaylightLastBench = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, oBenchStartTemp2, data.nSide <> 1, -1 * data.cCutSlope(data.nBenchCount + 1).dValue)

                        If Not oDaylightLastBench Is Nothing Then
                            dDistance = Abs(oDaylightLastBench.Elevation - oBenchStartTemp2.Elevation)
                            bBenchtInOffsetRange = True
                        End If
                    End If
                End If
            End If


            ' Three outcomes: a bench whose ground contact is close ends the loop with that bench;
            ' a bench with no close contact is drawn full height and the loop continues; no bench
            ' needed draws the daylight slope and stops.
            If data.bBenchNeeded Then
                If bBenchtInOffsetRange Then
                    ' The bench's slope height is reduced by dDistance and the method returns at
                    ' once. No AddSlope follows, and the bench-limit warning is skipped.
                    Call AddSlopeAndBench(data, dDistance)
                    Exit Sub
                Else
                    ' Full-height bench. AddSlopeAndBench moves oOrigin to the bench end and
                    ' increments nBenchCount, which is what advances the loop.
                    Call AddSlopeAndBench(data)
                End If
            Else
                ' The final slope runs from the current origin to oLocation; nBenchCount is not
                ' incremented.
                Call AddSlope(data)
                Exit Do 'While
            End If

        Loop
        ' Only reached through the loop condition after the last allowed bench, so the final slope
        ' to daylight was not drawn.
        If data.nBenchCount = nMaxNumBenchs Then
            Call Utilities.RecordWarning(data.oRwyState, CType(-2147221499, CorridorError), "Maximum number of benches reached", True)
        End If

    End Sub

    ''' <summary>
    ''' Draws one slope segment followed by one bench, all in offsets and heights relative to
    ''' oOriginStart. With a drain, it also draws a ditch on the bench. It ends by moving oOrigin to
    ''' the bench end and incrementing nBenchCount.
    ''' </summary>
    Private Sub AddSlopeAndBench(ByRef data As BenchJPData, Optional ByVal dBenchHeight As Double = 0)
        Try
            ' The first bench starts at the origin itself (0, 0 relative); later ones start at the
            ' previous bench end stored in dBenchPoint2Offset and dBenchPoint2HeightDifference.
            If data.nBenchCount = 0 Then
                data.dSlopePoint1Offset = 0
                data.dSlopePoint1HeightDifference = 0
            Else
                data.dSlopePoint1Offset = data.dBenchPoint2Offset
                data.dSlopePoint1HeightDifference = data.dBenchPoint2HeightDifference
            End If

            Dim dSlope As Double
            Dim dHeight As Double
            ' Fill drops by Hmax and cut rises by Hmax. A nonzero dBenchHeight shortens the
            ' segment: fill Hmax 5 with dBenchHeight 1.2 gives -3.8.
            If data.bFillSituation Then
                dSlope = data.cFillSlope(data.nBenchCount + 1).dValue
                dSlope = (1 / dSlope) * -1     'Slope is reversed
                dHeight = -data.cFillHmax(data.nBenchCount + 1).dValue
                If dBenchHeight <> 0 Then dHeight = dHeight + dBenchHeight
            Else
                dSlope = data.cCutSlope(data.nBenchCount + 1).dValue
                dSlope = 1 / dSlope
                dHeight = data.cCutHmax(data.nBenchCount + 1).dValue
                If dBenchHeight <> 0 Then dHeight = dHeight - dBenchHeight
            End If


            ' The run is |dHeight| / |dSlope|. Fill Hmax 5 at slope 1.8 gives 5 / 0.556 = 9.0,
            ' added as -9.0 on Side 1; a zero slope falls back to a run equal to the height.
            If dSlope = 0 Then
                data.dSlopePoint2Offset = data.dSlopePoint1Offset + data.dFlip * Abs(dHeight)
            Else
                'Abs of height difference between new bench and intersection point. The result is slope from last point ()
                data.dSlopePoint2Offset = data.dSlopePoint1Offset + data.dFlip * (Abs(dHeight) / Abs(dSlope))
            End If

            'height is used for interval
            data.dSlopePoint2HeightDifference = data.dSlopePoint1HeightDifference + dHeight

            Dim dBenchSlope As Double
            Dim dBenchWidth As Double
            If data.bFillSituation Then
                dBenchSlope = data.cFillBenchSlope(data.nBenchCount + 1).dValue
                dBenchWidth = data.cFillBenchWidth(data.nBenchCount + 1).dValue
            Else
                dBenchSlope = data.cCutBenchSlope(data.nBenchCount + 1).dValue
                dBenchWidth = data.cCutBenchWidth(data.nBenchCount + 1).dValue
            End If

            ' The bench end is one bench width farther out. Its height changes by width × bench
            ' slope, for example 1.5 × -0.0107 ≈ -0.016.
            data.dBenchPoint2Offset = data.dSlopePoint2Offset + data.dFlip * Abs(dBenchWidth)

            If dBenchSlope = 0 Then
                data.dBenchPoint2HeightDifference = data.dSlopePoint2HeightDifference
            Else
                data.dBenchPoint2HeightDifference = data.dSlopePoint2HeightDifference + Abs(dBenchWidth) * dBenchSlope
            End If

            Dim oPCol As PointCollection = data.oRwyState.Points
            Dim oPoint1 As Point 'local point object(fill/cut, for whole double slopePoint1. First is onvercome using benches in fill.
            Dim oPoint2 As Point 'local point object(fill/cut, ultimate bench endpoint). Same point as onevercome bench start point (residual part of bench).

            ' Only the first bench creates a start point, coded as the fill or cut hinge plus
            ' daylight. Later benches reuse the previous bench end held in data.oPoint1, so the
            ' links join without duplicate points.
            If data.bFillSituation Then
                If data.nBenchCount > 0 Then
                    oPoint1 = data.oPoint1 'if more than one over bench row, assign  oPoint1 from last slope point (end of onovercome bench on previous row)
                Else
                    oPoint1 = oPCol.Add(data.dSlopePoint1Offset, data.dSlopePoint1HeightDifference, "")
                    oPoint1.Codes.Add(data.sPointCodesArray(2))
                    oPoint1.Codes.Add(data.sPointCodesArray(7))
                End If
                oPoint2 = oPCol.Add(data.dSlopePoint2Offset, data.dSlopePoint2HeightDifference, "")
                oPoint2.Codes.Add(data.sPointCodesArray(4))
                oPoint2.Codes.Add(data.sPointCodesArray(7))
            Else
                If data.nBenchCount > 0 Then
                    oPoint1 = data.oPoint1
                Else
                    oPoint1 = oPCol.Add(data.dSlopePoint1Offset, data.dSlopePoint1HeightDifference, "")
                    oPoint1.Codes.Add(data.sPointCodesArray(3))
                    oPoint1.Codes.Add(data.sPointCodesArray(7))
                End If
                oPoint2 = oPCol.Add(data.dSlopePoint2Offset, data.dSlopePoint2HeightDifference, "")
                oPoint2.Codes.Add(data.sPointCodesArray(10))
                oPoint2.Codes.Add(data.sPointCodesArray(7))
            End If

            Dim oPointA As Point = Nothing
            Dim oPointB As Point = Nothing
            Dim oPointC As Point = Nothing
            Dim oPointD As Point = Nothing
            Dim oPointE As Point = Nothing
            Dim oPointF As Point = Nothing
            Dim oPointG As Point = Nothing
            Dim oPointH As Point = Nothing
            Dim oPointI As Point = Nothing
            Dim oPointJ As Point = Nothing
            Dim oPointK As Point = Nothing
            Dim oPointL As Point = Nothing
            Dim oPointM As Point = Nothing


            ' Draws a ditch when NeedsDrain is 1 for this bench. Points are placed from the slope
            ' end, with A at the drain offset and lowered by offset × s1 / 100. A, B, E and F are
            ' the corners of a box B + 0.1 wide and H deep; C and D notch 0.06 below its bottom; G
            ' to M form an inner profile back to A.
            If (data.bFillSituation And data.cFillNeedsDrain(data.nBenchCount + 1).dValue = 1) Or (Not data.bFillSituation And data.cCutNeedsDrain(data.nBenchCount + 1).dValue = 1) Then
                Dim dDrainSlopePointOff As Double
                Dim dDrainSlopePointHgtDiff As Double
                Dim dDrainSlopePointSlope As Double


                Dim dDrainSlopePointSlopeRev As Double
                Dim dDrainBottom As Double
                Dim dDrainBottomOffset As Double

                If data.bFillSituation Then
                    dDrainSlopePointOff = data.cFillDrainOffset(data.nBenchCount + 1).dValue
                    dDrainBottomOffset = data.cFillBechDrain(data.nBenchCount + 1).B + 0.1
                    dDrainBottom = data.cFillBechDrain(data.nBenchCount + 1).H
                    dDrainSlopePointSlope = -data.cFillBechDrain(data.nBenchCount + 1).s1 / 100

                    dDrainSlopePointSlopeRev = data.cFillBechDrain(data.nBenchCount + 1).s2 / 100
                Else
                    dDrainSlopePointOff = data.cCutDrainOffset(data.nBenchCount + 1).dValue
                    dDrainBottomOffset = data.cCutBechDrain(data.nBenchCount + 1).B + 0.1
                    dDrainBottom = data.cCutBechDrain(data.nBenchCount + 1).H
                    dDrainSlopePointSlope = -data.cCutBechDrain(data.nBenchCount + 1).s1 / 100
                    dDrainSlopePointSlopeRev = data.cCutBechDrain(data.nBenchCount + 1).s2 / 100
                End If
                dDrainSlopePointHgtDiff = dDrainSlopePointOff * dDrainSlopePointSlope


                ' Example: drain offset 1.0 and s1 2 put A 1.0 outward and 0.02 below the slope
                ' end. With B 0.3, F lies 0.4 farther out at A's height.
                oPointA = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip), data.dSlopePoint2HeightDifference + dDrainSlopePointHgtDiff, "")
                oPointA.Codes.Add(data.sPointCodesArray(7))

                oPointB = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip), data.dSlopePoint2HeightDifference - dDrainBottom + dDrainSlopePointHgtDiff, "")
                oPointC = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + (0.05 * data.dFlip), data.dSlopePoint2HeightDifference - dDrainBottom - 0.06 + dDrainSlopePointHgtDiff, "")
                oPointD = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + ((dDrainBottomOffset - 0.05) * data.dFlip), data.dSlopePoint2HeightDifference - dDrainBottom - 0.06 + dDrainSlopePointHgtDiff, "")

                oPointE = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + (dDrainBottomOffset * data.dFlip), data.dSlopePoint2HeightDifference - dDrainBottom + dDrainSlopePointHgtDiff, "")
                oPointF = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + (dDrainBottomOffset * data.dFlip), data.dSlopePoint2HeightDifference + dDrainSlopePointHgtDiff, "")
                oPointF.Codes.Add(data.sPointCodesArray(7))

                oPointG = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + ((dDrainBottomOffset - 0.05) * data.dFlip), data.dSlopePoint2HeightDifference + dDrainSlopePointHgtDiff, "")
                oPointH = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + ((dDrainBottomOffset - 0.07) * data.dFlip), data.dSlopePoint2HeightDifference - dDrainBottom + 0.02 + dDrainSlopePointHgtDiff, "")

                oPointI = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + ((dDrainBottomOffset - 0.09) * data.dFlip), data.dSlopePoint2HeightDifference - dDrainBottom + dDrainSlopePointHgtDiff, "")
                oPointJ = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + ((dDrainBottomOffset / 2) * data.dFlip), data.dSlopePoint2HeightDifference - dDrainBottom + dDrainSlopePointHgtDiff, "")
                oPointK = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + (0.09 * data.dFlip), data.dSlopePoint2HeightDifference - dDrainBottom + dDrainSlopePointHgtDiff, "")

                oPointL = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + (0.07 * data.dFlip), data.dSlopePoint2HeightDifference - dDrainBottom + 0.02 + dDrainSlopePointHgtDiff, "")
                oPointM = oPCol.Add(data.dSlopePoint2Offset + (dDrainSlopePointOff * data.dFlip) + (0.05 * data.dFlip), data.dSlopePoint2HeightDifference + dDrainSlopePointHgtDiff, "")

            End If

            ' The bench end gets the bench-out fill or cut code plus daylight, and becomes
            ' data.oPoint1 for the next bench or for AddSlope.
            Dim oPoint3 As Point = oPCol.Add(data.dBenchPoint2Offset, data.dBenchPoint2HeightDifference, "") 'Bench endpoint is also a new enclosure startpoint
            If data.bFillSituation Then
                oPoint3.Codes.Add(data.sPointCodesArray(5))
            Else
                oPoint3.Codes.Add(data.sPointCodesArray(11))
            End If
            oPoint3.Codes.Add(data.sPointCodesArray(7))

            'this will always stay global (enclosure start point)
            data.oPoint1 = oPoint3

            ' Links use two-point arrays. The same array is refilled before each Add, so each link
            ' takes the two points assigned just before it.
            Dim oLCol As LinkCollection = data.oRwyState.Links

            Dim aLinkPoints(1) As Point 'link point array for each link.
            Dim oEnclosureLink(1) As Link

            ' With a drain, the chain runs slope start, slope end, A, the box down and back up to
            ' F, then F to the bench end. The inner profile closes from M back to A. The box sides
            ' A–B through E–F are the only links added without codes.
            If (data.bFillSituation And data.cFillNeedsDrain(data.nBenchCount + 1).dValue = 1) Or (Not data.bFillSituation And data.cCutNeedsDrain(data.nBenchCount + 1).dValue = 1) Then
                aLinkPoints(0) = oPoint1
                aLinkPoints(1) = oPoint2

                Dim oDrainLink(15) As Link

                If data.bFillSituation Then
                    oDrainLink(0) = oLCol.Add(aLinkPoints, "")
                Else
                    oDrainLink(0) = oLCol.Add(aLinkPoints, "")
                End If

                oDrainLink(0).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(0).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(0).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(0).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(0).Codes.Add(data.sLinkCodesArray(5))
                End If

                aLinkPoints(0) = oPoint2
                aLinkPoints(1) = oPointA
                oDrainLink(1) = oLCol.Add(aLinkPoints, "")
                oDrainLink(1).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(1).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(1).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(1).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(1).Codes.Add(data.sLinkCodesArray(5))
                End If


                aLinkPoints(0) = oPointA
                aLinkPoints(1) = oPointB
                oDrainLink(2) = oLCol.Add(aLinkPoints, "")
                aLinkPoints(0) = oPointB
                aLinkPoints(1) = oPointC
                oDrainLink(3) = oLCol.Add(aLinkPoints, "")
                aLinkPoints(0) = oPointC
                aLinkPoints(1) = oPointD
                oDrainLink(4) = oLCol.Add(aLinkPoints, "")
                aLinkPoints(0) = oPointD
                aLinkPoints(1) = oPointE
                oDrainLink(5) = oLCol.Add(aLinkPoints, "")
                aLinkPoints(0) = oPointE
                aLinkPoints(1) = oPointF
                oDrainLink(6) = oLCol.Add(aLinkPoints, "")

                aLinkPoints(0) = oPointF
                aLinkPoints(1) = oPointG
                oDrainLink(7) = oLCol.Add(aLinkPoints, "")
                oDrainLink(7).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(7).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(7).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(7).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(7).Codes.Add(data.sLinkCodesArray(5))
                End If
                aLinkPoints(0) = oPointG
                aLinkPoints(1) = oPointH
                oDrainLink(8) = oLCol.Add(aLinkPoints, "")
                oDrainLink(8).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(8).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(8).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(8).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(8).Codes.Add(data.sLinkCodesArray(5))
                End If

                aLinkPoints(0) = oPointH
                aLinkPoints(1) = oPointI
                oDrainLink(9) = oLCol.Add(aLinkPoints, "")
                oDrainLink(9).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(9).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(9).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(9).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(9).Codes.Add(data.sLinkCodesArray(5))
                End If

                aLinkPoints(0) = oPointI
                aLinkPoints(1) = oPointJ

                oDrainLink(10) = oLCol.Add(aLinkPoints, "")
                oDrainLink(10).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(10).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(10).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(10).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(10).Codes.Add(data.sLinkCodesArray(5))
                End If

                aLinkPoints(0) = oPointJ
                aLinkPoints(1) = oPointK
                oDrainLink(11) = oLCol.Add(aLinkPoints, "")
                oDrainLink(11).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(11).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(11).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(11).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(11).Codes.Add(data.sLinkCodesArray(5))
                End If

                aLinkPoints(0) = oPointK
                aLinkPoints(1) = oPointL
                oDrainLink(12) = oLCol.Add(aLinkPoints, "")
                oDrainLink(12).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(12).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(12).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(12).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(12).Codes.Add(data.sLinkCodesArray(5))
                End If

                aLinkPoints(0) = oPointL
                aLinkPoints(1) = oPointM
                oDrainLink(13) = oLCol.Add(aLinkPoints, "")
                oDrainLink(13).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(13).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(13).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(13).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(13).Codes.Add(data.sLinkCodesArray(5))
                End If

                aLinkPoints(0) = oPointM
                aLinkPoints(1) = oPointA
                oDrainLink(14) = oLCol.Add(aLinkPoints, "")
                oDrainLink(14).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(14).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(14).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(14).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(14).Codes.Add(data.sLinkCodesArray(5))
                End If

                aLinkPoints(0) = oPointF
                aLinkPoints(1) = oPoint3
                oDrainLink(15) = oLCol.Add(aLinkPoints, "")

                oDrainLink(15).Codes.Add(data.sLinkCodesArray(1))
                oDrainLink(15).Codes.Add(data.sLinkCodesArray(2))
                oDrainLink(15).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oDrainLink(15).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oDrainLink(15).Codes.Add(data.sLinkCodesArray(5))
                End If
            Else
                ' Without a drain, two links join the slope start, slope end and bench end, each
                ' coded top, datum, daylight and the fill or cut daylight code.
                aLinkPoints(0) = oPoint1
                aLinkPoints(1) = oPoint2
                oEnclosureLink(0) = oLCol.Add(aLinkPoints, "")
                oEnclosureLink(0).Codes.Add(data.sLinkCodesArray(1))
                oEnclosureLink(0).Codes.Add(data.sLinkCodesArray(2))
                oEnclosureLink(0).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oEnclosureLink(0).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oEnclosureLink(0).Codes.Add(data.sLinkCodesArray(5))
                End If
                aLinkPoints(0) = oPoint2
                aLinkPoints(1) = oPoint3
                oEnclosureLink(1) = oLCol.Add(aLinkPoints, "")
                oEnclosureLink(1).Codes.Add(data.sLinkCodesArray(1))
                oEnclosureLink(1).Codes.Add(data.sLinkCodesArray(2))
                oEnclosureLink(1).Codes.Add(data.sLinkCodesArray(3))
                If data.bFillSituation Then
                    oEnclosureLink(1).Codes.Add(data.sLinkCodesArray(4))
                Else
                    oEnclosureLink(1).Codes.Add(data.sLinkCodesArray(5))
                End If
            End If

            ' Absolute offset and elevation of the bench end become the origin for the next pass
            ' of DoBenchJP.
            data.oOrigin.Offset = (data.dBenchPoint2Offset + data.oOriginStart.Offset)
            data.oOrigin.Elevation = (data.oOriginStart.Elevation + data.dBenchPoint2HeightDifference) ' Because of the HeightDifference is in fact a height of a new origin;
            ' Incremented last, so an exception caught below leaves the count unchanged for that
            ' bench.
            data.nBenchCount += 1

        Catch ex As Exception
            Call Utilities.RecordError(data.oRwyState, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the final slope from the current origin to the daylight point in oLocation, both made
    ''' relative to oOriginStart. After benches, the start is the reused bench end in data.oPoint1,
    ''' so dOffset and dHeightDifference only matter when no bench was drawn.
    ''' </summary>
    Private Sub AddSlope(ByRef data As BenchJPData)
        Try
            Dim dOffset As Double = data.oOrigin.Offset - data.oOriginStart.Offset
            Dim dHeightDifference As Double = data.oOrigin.Elevation - data.oOriginStart.Elevation
            Dim dOffset2 As Double = data.oLocation.Offset - data.oOriginStart.Offset
            Dim dHeightDifference2 As Double = data.oLocation.Elevation - data.oOriginStart.Elevation
            Dim oPCol As PointCollection = data.oRwyState.Points
            Dim oPoint1 As Point
            Dim oPoint2 As Point
            If data.bFillSituation Then
                If data.nBenchCount > 0 Then
                    oPoint1 = data.oPoint1
                Else
                    oPoint1 = oPCol.Add(dOffset, dHeightDifference, "")
                    oPoint1.Codes.Add(data.sPointCodesArray(2))
                    oPoint1.Codes.Add(data.sPointCodesArray(7))
                End If

                ' The daylight end is coded slope toe, daylight and daylight fill; the cut branch
                ' below uses daylight cut instead.
                oPoint2 = oPCol.Add(dOffset2, dHeightDifference2, "")
                oPoint2.Codes.Add(data.sPointCodesArray(6))
                oPoint2.Codes.Add(data.sPointCodesArray(7))
                oPoint2.Codes.Add(data.sPointCodesArray(8))
            Else
                If data.nBenchCount > 0 Then
                    oPoint1 = data.oPoint1
                Else
                    oPoint1 = oPCol.Add(dOffset, dHeightDifference, "")
                    oPoint1.Codes.Add(data.sPointCodesArray(3))
                    oPoint1.Codes.Add(data.sPointCodesArray(7))
                End If

                oPoint2 = oPCol.Add(dOffset2, dHeightDifference2, "")
                oPoint2.Codes.Add(data.sPointCodesArray(6))
                oPoint2.Codes.Add(data.sPointCodesArray(7))
                oPoint2.Codes.Add(data.sPointCodesArray(9))
            End If

            Dim oLCol As LinkCollection
            Dim aLinkPoints(1) As Point
            Dim oEnclosureLink As Link

            ' The single link carries the same top, datum and daylight codes as the bench links,
            ' plus the fill or cut daylight code.
            oLCol = data.oRwyState.Links
            aLinkPoints(0) = oPoint1
            aLinkPoints(1) = oPoint2
            If data.bFillSituation Then
                oEnclosureLink = oLCol.Add(aLinkPoints, "")
            Else
                oEnclosureLink = oLCol.Add(aLinkPoints, "")
            End If
            oEnclosureLink.Codes.Add(data.sLinkCodesArray(1))
            oEnclosureLink.Codes.Add(data.sLinkCodesArray(2))
            oEnclosureLink.Codes.Add(data.sLinkCodesArray(3))
            If data.bFillSituation Then
                oEnclosureLink.Codes.Add(data.sLinkCodesArray(4))

            Else
                oEnclosureLink.Codes.Add(data.sLinkCodesArray(5))
            End If
        Catch ex As Exception
            Call Utilities.RecordError(data.oRwyState, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes code strings into indexes 1 to 11 of the point array and 1 to 5 of the link array.
    ''' Arrays are reference types, so these writes land in data's own arrays even though they are
    ''' passed ByVal. The shared code structure is built on first use.
    ''' </summary>
    Private Sub BenchJP_FillCodesFromTable(ByVal sPointCodeArray() As String, ByVal sLinkCodeArray() As String, Optional ByVal sShapeCodeArray As Object = 0)
        ' fills for the whole assembly
        If Not CodesSpecific.g_AllCodes.g_bCodesStructureFilled Then
            CodesSpecific.FillCodeStructure()
        End If

        sPointCodeArray(1) = CodesSpecific.g_AllCodes.g_sHinge.sCode
        sPointCodeArray(2) = CodesSpecific.g_AllCodes.g_sHinge_Fill.sCode

        sPointCodeArray(3) = CodesSpecific.g_AllCodes.g_sHinge_Cut.sCode

        sPointCodeArray(4) = CodesSpecific.g_AllCodes.g_sBench_In_Fill.sCode
        sPointCodeArray(5) = CodesSpecific.g_AllCodes.g_sBench_Out_Fill.sCode
        sPointCodeArray(6) = CodesSpecific.g_AllCodes.g_sSlope_toe.sCode

        sPointCodeArray(7) = CodesSpecific.g_AllCodes.g_sDaylight.sCode
        sPointCodeArray(8) = CodesSpecific.g_AllCodes.g_sDaylight_Fill.sCode
        sPointCodeArray(9) = CodesSpecific.g_AllCodes.g_sDaylight_Cut.sCode

        sPointCodeArray(10) = CodesSpecific.g_AllCodes.g_sBench_In_Cut.sCode
        sPointCodeArray(11) = CodesSpecific.g_AllCodes.g_sBench_Out_Cut.sCode

        sLinkCodeArray(1) = CodesSpecific.g_AllCodes.g_sTop.sCode
        sLinkCodeArray(2) = CodesSpecific.g_AllCodes.g_sDatum.sCode
        sLinkCodeArray(3) = CodesSpecific.g_AllCodes.g_sDaylight.sCode
        sLinkCodeArray(4) = CodesSpecific.g_AllCodes.g_sDaylight_Fill.sCode
        sLinkCodeArray(5) = CodesSpecific.g_AllCodes.g_sDaylight_Cut.sCode
    End Sub
End Class
