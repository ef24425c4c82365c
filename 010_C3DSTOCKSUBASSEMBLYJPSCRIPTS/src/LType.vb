' Builds an L-shaped retaining wall with a concrete footing, and the cut or fill benches that lead
' to it, as corridor points, links and shapes. DrawImplement reads the input parameters into an
' LData, replaces missing or negative values with the defaults, fills the code arrays, and then
' either draws a fixed outline in layout mode or calls DoLType. DoLType picks the fill or cut
' path. In each path, a search loop walks the bench table to find where the wall fits. A draw
' method then adds the bench points, and the AddLPoint/AddLLink pair adds the wall and footing
' outlines and the output parameters. Every helper shares two objects passed ByRef: the
' BenchJPData (corridor state, bench tables, bench counter) and the LData (dimensions, dFlip,
' codes).
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

''' <summary>
''' The four Implement overrides are the only entry points; every other member is a private helper
''' reached from DrawImplement.
''' </summary>
Public Class LType
    Inherits SATemplate

#Region "Default Values"
    '==================================================
    ' default values: SubassemblyRetainingWallL-01
    Private Const c_nSideDefault As Integer = 0
    Private Const c_dblHmaxDefault As Double = 3.0#
    Private Const c_dblBottomWideDefault As Double = 2.0#
    Private Const c_dblEmbedmentDefault As Double = 0.7#
    Private Const c_dblCrownWidthDefault As Double = 0.4#
    Private Const c_dblBottomWidthDefault As Double = 0.4#
    Private Const c_dblBaseThickDefault As Double = 0.3#
    Private Const c_dblBaseOverhangDefault As Double = 0.1#
    Private Const c_dblEmbedmentSlopeDefault As Double = 0.5#
    Private Const c_dblEmbedmentOffsetDefault As Double = 0.3#
#End Region

    ''' <summary>
    ''' Holds one draw call's resolved dimensions, the side sign and the code arrays. DrawImplement
    ''' creates it, and it is passed ByRef through every drawing helper.
    ''' </summary>
    Private Class LData
        Public nSide As Integer
        Public Hmax As Double
        Public BottomWide As Double
        Public Embedment As Double
        Public CrownWidth As Double
        Public BottomWidth As Double
        Public BaseThick As Double
        Public BaseOverhang As Double
        Public EmbedmentSlope As Double
        Public EmbedmentOffset As Double
        '
        Public dFlip As Double
        '
        Public sPointCodesArray(9) As String
        ''' <summary>
        ''' Each code array is used from index 1 (points 1–9, links 1–7, shapes 1–2);
        ''' LType_FillCodesFromTable never fills index 0.
        ''' </summary>
        Public sLinkCodesArray(7) As String
        Public sShapeCodesArray(2) As String
    End Class

    ''' <summary>
    ''' Adds nothing beyond the base call. Any runtime error in it is passed to
    ''' Utilities.RecordError instead of being raised.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        On Error GoTo ErrorHandler
        Exit Sub
ErrorHandler:
        Utilities.RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' The names registered here must match the strings that DrawImplement reads back, or the reads
    ''' fall through to the Catch defaults.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        On Error GoTo ErrorHandler
        '
        Dim params As ParamLongCollection = corridorState.ParamsLong
        Dim paramD As ParamDoubleCollection = corridorState.ParamsDouble

        ' Side is the only integer parameter. DrawImplement treats 1 as the mirrored side, and any
        ' other value draws with dFlip +1.
        params.Add("Side", c_nSideDefault)
        paramD.Add("Hmax", c_dblHmaxDefault)
        paramD.Add("BottomWide", c_dblBottomWideDefault)
        paramD.Add("Embedment", c_dblEmbedmentDefault)
        paramD.Add("CrownWidth", c_dblCrownWidthDefault)
        paramD.Add("BottomWidth", c_dblBottomWidthDefault)
        paramD.Add("BaseThick", c_dblBaseThickDefault)
        paramD.Add("BaseOverhang", c_dblBaseOverhangDefault)
        paramD.Add("EmbedmentSlope", c_dblEmbedmentSlopeDefault)
        paramD.Add("EmbedmentOffset", c_dblEmbedmentOffsetDefault)
        Exit Sub
ErrorHandler:
        Utilities.RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Registers the three outputs with placeholder zeros. AddLPointFill or AddLPointCut add them
    ''' again under the same names with values measured from the drawn points.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        On Error GoTo ErrorHandler
        '
        Dim outputParams As ParamDoubleCollection = corridorState.ParamsDouble
        Dim op As ParamDouble

        op = outputParams.Add("cope level", 0.0)
        ' Add can return Nothing here, so Access is set only when an object came back.
        If Not op Is Nothing Then
            op.Access = ParamAccessType.Output
        End If
        op = outputParams.Add("Slope toe", 0.0)
        If Not op Is Nothing Then
            op.Access = ParamAccessType.Output
        End If
        op = outputParams.Add("Height", 0.0)
        If Not op Is Nothing Then
            op.Access = ParamAccessType.Output
        End If
        Exit Sub
ErrorHandler:
        Utilities.RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Resolves every input, clamps bad values, fills codes, then branches on the corridor mode.
    ''' Any exception in the whole sequence is recorded and swallowed, so a failed draw leaves
    ''' whatever points were already added.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        Try
            Dim data As New BenchJPData
            Dim datal As New LType.LData
            '
            data.oRwyState = corridorState
            '
            data.iParamsLong = data.oRwyState.ParamsLong
            data.iParamsDouble = data.oRwyState.ParamsDouble
            'long - int
            Try
                ' Each read has its own Try, so one missing or mistyped parameter falls back to
                ' its default without losing the others.
                datal.nSide = data.iParamsLong.Value("Side")
            Catch ex As Exception
                datal.nSide = c_nSideDefault
            End Try
            '
            datal.dFlip = 1.0#
            ' dFlip multiplies every horizontal step in the helpers. With Side = 1, a step of +0.4
            ' becomes -0.4, which mirrors the whole section.
            If datal.nSide = 1 Then datal.dFlip = -1.0#
            'doubles
            Try
                datal.Hmax = data.iParamsDouble.Value("Hmax")
            Catch ex As Exception
                datal.Hmax = c_dblHmaxDefault
            End Try
            Try
                datal.BottomWide = data.iParamsDouble.Value("BottomWide")
            Catch ex As Exception
                datal.BottomWide = c_dblBottomWideDefault
            End Try
            Try
                datal.Embedment = data.iParamsDouble.Value("Embedment")
            Catch ex As Exception
                datal.Embedment = c_dblEmbedmentDefault
            End Try
            Try
                datal.CrownWidth = data.iParamsDouble.Value("CrownWidth")
            Catch ex As Exception
                datal.CrownWidth = c_dblCrownWidthDefault
            End Try
            Try
                datal.BottomWidth = data.iParamsDouble.Value("BottomWidth")
            Catch ex As Exception
                datal.BottomWidth = c_dblBottomWidthDefault
            End Try
            Try
                datal.BaseThick = data.iParamsDouble.Value("BaseThick")
            Catch ex As Exception
                datal.BaseThick = c_dblBaseThickDefault
            End Try
            Try
                datal.BaseOverhang = data.iParamsDouble.Value("BaseOverhang")
            Catch ex As Exception
                datal.BaseOverhang = c_dblBaseOverhangDefault
            End Try
            Try
                datal.EmbedmentSlope = data.iParamsDouble.Value("EmbedmentSlope")
            Catch ex As Exception
                datal.EmbedmentSlope = c_dblEmbedmentSlopeDefault
            End Try
            Try
                datal.EmbedmentOffset = data.iParamsDouble.Value("EmbedmentOffset")
            Catch ex As Exception
                datal.EmbedmentOffset = c_dblEmbedmentOffsetDefault
            End Try

            ' check input double value
            If datal.Hmax < 0 Then
                ' Only negative values are rejected; zero passes. A zero EmbedmentSlope later
                ' feeds 1.0 / 0, which gives an infinite double rather than an exception.
                Utilities.RecordError(&H80040214, "Hmax", "LType")
                datal.Hmax = c_dblHmaxDefault
            End If
            If datal.BottomWide < 0 Then
                Utilities.RecordError(&H80040214, "BottomWide", "LType")
                datal.BottomWide = c_dblBottomWideDefault
            End If
            If datal.Embedment < 0 Then
                Utilities.RecordError(&H80040214, "Embedment", "LType")
                datal.Embedment = c_dblEmbedmentDefault
            End If
            If datal.CrownWidth < 0 Then
                Utilities.RecordError(&H80040214, "CrownWidth", "LType")
                datal.CrownWidth = c_dblCrownWidthDefault
            End If
            If datal.BottomWidth < 0 Then
                Utilities.RecordError(&H80040214, "BottomWidth", "LType")
                datal.BottomWidth = c_dblBottomWidthDefault
            End If
            If datal.BaseThick < 0 Then
                Utilities.RecordError(&H80040214, "BaseThick", "LType")
                datal.BaseThick = c_dblBaseThickDefault
            End If
            If datal.BaseOverhang < 0 Then
                Utilities.RecordError(&H80040214, "BaseOverhang", "LType")
                datal.BaseOverhang = c_dblBaseOverhangDefault
            End If
            If datal.EmbedmentSlope < 0 Then
                Utilities.RecordError(&H80040214, "EmbedmentSlope", "LType")
                datal.EmbedmentSlope = c_dblEmbedmentSlopeDefault
            End If
            If datal.EmbedmentOffset < 0 Then
                Utilities.RecordError(&H80040214, "EmbedmentOffset", "LType")
                datal.EmbedmentOffset = c_dblEmbedmentOffsetDefault
            End If

            '
            LType_FillCodesFromTable(datal.sPointCodesArray, datal.sLinkCodesArray, datal.sShapeCodesArray)
            '
            If data.oRwyState.Mode = CorridorMode.Layout Then
                ' Codes are filled before the mode branch because both DoLayoutMode and the
                ' fill/cut helpers read them from datal.
                DoLayoutMode(corridorState, datal)
            Else
                ' The side test and the wall test read relData, and relData is what DoLType
                ' receives.
                Dim relData = New BenchJPData
                '
                If (datal.nSide = 0 And relData.bLookRight Or datal.nSide = 1 And Not relData.bLookRight) And relData.bNeedRetainingWall Then
                    DoLType(relData, datal)
                End If
                '
            End If
        Catch ex As Exception
            Utilities.RecordError(Err.Number, Err.Description, Err.Source)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a fixed closed outline from literals that equal the default CrownWidth (0.4), Hmax
    ''' (3.0), BottomWide (2) and BottomWidth (0.4), not from the parameters. With dFlip = 1 the
    ''' points are (0,0), (0.4,0), (0.4,-3), (-1.6,-3), (-1.6,-2.6) and (0,-2.6).
    ''' </summary>
    Private Sub DoLayoutMode(ByVal corridorState As CorridorState, ByRef datal As LData)
        Dim iPoints As Autodesk.Civil.DatabaseServices.PointCollection = corridorState.Points
        Dim x As Double = 0.0#
        Dim y As Double = 0.0#
        Dim oPlus0 As Point
        Dim oPlus1 As Point
        Dim oPlus2 As Point
        Dim oPlus3 As Point
        Dim oPlus4 As Point
        Dim oPoint As Point
        '
        oPlus0 = iPoints.Add(x, y, "")
        ' Only the first point gets a code, taken from point code index 2.
        oPlus0.Codes.Add(datal.sPointCodesArray(2))
        x = 0.0# + 0.4 * datal.dFlip
        y = 0.0#

        ' Each step below moves from the previous x and y, so the order of these assignments
        ' defines the outline.
        oPlus1 = iPoints.Add(x, y, "")
        y = y - 3.0#
        x = x
        oPlus2 = iPoints.Add(x, y, "")
        x = x - 2 * datal.dFlip
        y = y
        oPlus3 = iPoints.Add(x, y, "")
        x = x
        y = y + 0.4
        oPlus4 = iPoints.Add(x, y, "")
        x = 0.0#
        y = y
        oPoint = iPoints.Add(x, y, "")

        Dim oLinks As LinkCollection = corridorState.Links
        ' Six links join consecutive points, and the last one returns to oPlus0, closing the loop.
        Dim oLink(5) As Link
        Dim oPointList(1) As Point

        oPointList(0) = oPlus0 : oPointList(1) = oPlus1
        oLink(0) = oLinks.Add(oPointList, "")
        ' Only the top link carries codes; the remaining five are added uncoded.
        oLink(0).Codes.Add(datal.sLinkCodesArray(1)) 'Top
        oLink(0).Codes.Add(datal.sLinkCodesArray(3)) 'Datum

        oPointList(0) = oPlus1 : oPointList(1) = oPlus2
        oLink(1) = oLinks.Add(oPointList, "")

        oPointList(0) = oPlus2 : oPointList(1) = oPlus3
        oLink(2) = oLinks.Add(oPointList, "")

        oPointList(0) = oPlus3 : oPointList(1) = oPlus4
        oLink(3) = oLinks.Add(oPointList, "")

        oPointList(0) = oPlus4 : oPointList(1) = oPoint
        oLink(4) = oLinks.Add(oPointList, "")

        oPointList(0) = oPoint : oPointList(1) = oPlus0
        oLink(5) = oLinks.Add(oPointList, "")

    End Sub

    ''' <summary>
    ''' The only place the fill and cut paths split, decided by data.bFillSituation.
    ''' </summary>
    Private Sub DoLType(ByRef data As BenchJPData, ByRef datal As LType.LData)
        If data.bFillSituation Then
            DoLTypeFill(data, datal)
        Else
            DoLTypeCut(data, datal)
        End If
    End Sub
    '
    Private Sub DoLTypeFill(ByRef data As BenchJPData, ByRef datal As LType.LData)
        ' bLookRight is set from data.nSide here, overwriting whatever value DrawImplement tested.
        If data.nSide = 0 Then
            data.bLookRight = True
        Else
            data.bLookRight = False
        End If
        data.oOriginStart.Station = data.oRwyState.CurrentStation
        ' Subtracting CurrentSubassemblyOffset gives the origin's offset without this
        ' subassembly's own shift. The draw helpers later add points with the same shift removed.
        data.oOriginStart.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOriginStart.Elevation = data.oRwyState.CurrentElevation

        data.oOrigin.Station = data.oRwyState.CurrentStation
        data.oOrigin.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset 'FIND_A_HOZ
        data.oOrigin.Elevation = data.oRwyState.CurrentElevation 'FIND_A_VERTICAL

        '
        'Variable Declaration
        Dim dXcoord As Double
        Dim dYcoord As Double
        Dim dXcoordPrev As Double = 0.0#
        Dim dYcoordPrev As Double = 0.0#
        Dim bStopSlope0_99 As Boolean = False
        Dim bStopBench As Boolean = False
        Dim BenchCountLoop As Integer
        Dim nBenchNum As Integer
        Dim dSlope As Double

        ' Tries one more bench per pass until the wall fits. The extra pass at nFillMaxBenchs + 1
        ' only records a warning and leaves without drawing. So after the loop, one of the two
        ' stop flags is set whenever the loop body ran.
        For BenchCountLoop = 1 To data.nFillMaxBenchs + 1
            If BenchCountLoop = data.nFillMaxBenchs + 1 Then
                ' Leaving here means no benches and no wall are drawn for this station.
                Utilities.RecordWarning(data.oRwyState, (-2147221499), "Maximum number of benches reached", CStr(True))
                Exit Sub
            End If

            Dim BenchCount As Integer = 1
            Dim BenchWiseOffset As Double = 0.0#
            Dim BenchWiseHeight As Double = 0.0#

            ' Rebuilds from zero the cumulative offset and height of BenchCountLoop slope faces,
            ' plus the benches between them. Every face descends by its Hmax, and every bench
            ' except the last one in the run is added.
            Do Until BenchCount > BenchCountLoop
                ' Example: with cFillHmax(1) = 5, cFillSlope(1) = 1.5 and dFlip = 1, the first
                ' pass gives BenchWiseOffset 7.5 and BenchWiseHeight -5. The slope table is read
                ' as horizontal per unit of height.
                BenchWiseOffset = BenchWiseOffset + data.cFillHmax(BenchCount).dvalue * data.cFillSlope(BenchCount).dvalue * datal.dFlip
                BenchWiseHeight = BenchWiseHeight - data.cFillHmax(BenchCount).dvalue
                ' Benches before the current face are added here. The prev values then hold the
                ' end of the last full bench, which is where the current face starts.
                If BenchCount < BenchCountLoop Then
                    BenchWiseOffset = BenchWiseOffset + data.cFillBenchWidth(BenchCount).dvalue * datal.dFlip
                    BenchWiseHeight = BenchWiseHeight + Math.Abs(data.cFillBenchWidth(BenchCount).dvalue) * data.cFillBenchSlope(BenchCount).dvalue
                    dXcoordPrev = BenchWiseOffset
                    dYcoordPrev = BenchWiseHeight
                End If
                BenchCount = BenchCount + 1
            Loop

            ' The wall fits on the current face when two things hold. The height still left to
            ' Yrow must be no more than Hmax - Embedment - BottomWidth (1.9 with the defaults).
            ' The horizontal room left to Xrow after the origin offset, dRowOffset and the crown
            ' must also be less than the face's cumulative offset.
            If Math.Abs(data.Yrow) - Math.Abs(BenchWiseHeight) <= datal.Hmax - datal.Embedment - datal.BottomWidth AndAlso Math.Abs(Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - Math.Abs(datal.CrownWidth)) < Math.Abs(BenchWiseOffset) Then
                bStopSlope0_99 = True
                Exit For
            End If
            dXcoordPrev = BenchWiseOffset
            dYcoordPrev = BenchWiseHeight
            ' Adds the current bench horizontally, with its rise equal to width × bench slope.
            ' Example: width 1 and slope 0.04 lift the height from -5 to -4.96.
            BenchWiseOffset = BenchWiseOffset + data.cFillBenchWidth(BenchCountLoop).dvalue * datal.dFlip
            BenchWiseHeight = BenchWiseHeight + Math.Abs(data.cFillBenchWidth(BenchCountLoop).dvalue) * data.cFillBenchSlope(BenchCountLoop).dvalue
            ' Same test as above, now measured at the far end of the bench. A pass here means the
            ' wall sits on this bench rather than on the face.
            If Math.Abs(data.Yrow) - Math.Abs(BenchWiseHeight) <= datal.Hmax - datal.Embedment - datal.BottomWidth AndAlso Math.Abs(Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - Math.Abs(datal.CrownWidth)) < Math.Abs(BenchWiseOffset) Then
                bStopBench = True
                Exit For
            End If
            dXcoordPrev = BenchWiseOffset
            dYcoordPrev = BenchWiseHeight
        Next
        '
        If Math.Abs(dXcoordPrev) + Math.Abs(data.oOriginStart.Offset) + Math.Abs(data.dRowOffset) + Math.Abs(datal.CrownWidth) >= Math.Abs(data.Xrow) Then
            ' Reached when the last full bench already ends at or past Xrow once the origin
            ' offset, dRowOffset and crown are added. The error is recorded and nothing is drawn.
            Utilities.RecordError(0, "パラメーターが合わない", "LType")
            Exit Sub
        End If
        '
        nBenchNum = BenchCountLoop
        ' nBenchNum is the bench index at which the search stopped. Its face or bench slope sets
        ' the height of the wall's claim point.
        If bStopSlope0_99 Then
            dSlope = data.cFillSlope(nBenchNum).dvalue
            ' The claim x is the horizontal room left for the wall, signed by dFlip. Example:
            ' |Xrow| 12, origin offset 1, dRowOffset 0.6 and CrownWidth 0.4 give 10.
            dXcoord = (Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - data.dRowOffset - datal.CrownWidth) * datal.dFlip
            ' The face slope is horizontal per vertical, so the height drop is the run divided by
            ' the slope. Example: x 10, prev (8.5, -4.96) and slope 1.5 give -1 - 4.96 = -5.96.
            dYcoord = Math.Abs(dXcoord - dXcoordPrev) / dSlope * -1.0# + dYcoordPrev
        ElseIf bStopBench Then
            dSlope = data.cFillBenchSlope(nBenchNum).dvalue
            ' A flat bench keeps the claim at the bench's starting height.
            If dSlope = 0 Then
                dXcoord = (Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - data.dRowOffset - datal.CrownWidth) * datal.dFlip
                dYcoord = dYcoordPrev
            Else
                dXcoord = (Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - data.dRowOffset - datal.CrownWidth) * datal.dFlip
                ' The bench slope is vertical per horizontal, so here the run is multiplied rather
                ' than divided. Example: run 1 at 0.04 raises the height by 0.04.
                dYcoord = Math.Abs(dXcoord - dXcoordPrev) * dSlope + dYcoordPrev
            End If
        End If
        '
        If bStopSlope0_99 Then
            ' True makes DoDrawFill end on the face, and False on the bench. Both then hand the
            ' claim point to AddLPointFill.
            DoDrawFill(data, datal, True, nBenchNum, dXcoord, dYcoord)
            Exit Sub
        End If
        If bStopBench Then
            DoDrawFill(data, datal, False, nBenchNum, dXcoord, dYcoord)
        End If
    End Sub
    '
    Private Sub DoLTypeCut(ByRef data As BenchJPData, ByRef datal As LType.LData)
        ' Mirrors DoLTypeFill for cut. Heights rise instead of fall, benches lower the height, and
        ' the wall's claim point is computed differently below.
        If data.nSide = 0 Then
            data.bLookRight = True
        Else
            data.bLookRight = False
        End If
        data.oOriginStart.Station = data.oRwyState.CurrentStation
        data.oOriginStart.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOriginStart.Elevation = data.oRwyState.CurrentElevation

        data.oOrigin.Station = data.oRwyState.CurrentStation
        data.oOrigin.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset 'FIND_A_HOZ
        data.oOrigin.Elevation = data.oRwyState.CurrentElevation 'FIND_A_VERTICAL

        '
        'Variable Declaration
        Dim dXcoord As Double
        Dim dYcoord As Double
        Dim dXcoordPrev As Double = 0.0#
        Dim dYcoordPrev As Double = 0.0#
        Dim bStopSlope0_99 As Boolean = False
        Dim bStopBench As Boolean = False
        Dim BenchCountLoop As Integer
        Dim nBenchNum As Integer
        Dim dSlope As Double
        Dim dHorizontal As Double

        'bStopSlope0_99 := Stop Slope Becuase Width of Bench is crossed 0.99 Rule
        'bStopBench := Stop Bench Slope Becuase Last Bench Crossed the 0.99 Rule
        'BenchCountLoop := Bench Count Loop for Col F to Col Y

        For BenchCountLoop = 1 To data.nCutMaxBenchs + 1
            ' Same cap as in fill, but against nCutMaxBenchs.
            If BenchCountLoop = data.nCutMaxBenchs + 1 Then
                Utilities.RecordWarning(data.oRwyState, (-2147221499), "Maximum number of benches reached", CStr(True))
                Exit Sub
            End If

            Dim BenchCount As Integer = 1
            Dim BenchWiseOffset As Double = 0.0#
            Dim BenchWiseHeight As Double = 0.0#

            Do Until BenchCount > BenchCountLoop
                ' The cut tables are read one index higher than the bench number, so bench 1 uses
                ' entry 2. The draw helpers keep the same +1 (DoDrawCut reads nBenchCount + 2 for
                ' the next bench).
                BenchWiseOffset = BenchWiseOffset + data.cCutHmax(BenchCount + 1).dvalue * data.cCutSlope(BenchCount + 1).dvalue * datal.dFlip
                ' Cut faces climb, so Hmax is added. Example: Hmax 5 at slope 1.5 gives offset 7.5
                ' and height +5.
                BenchWiseHeight = BenchWiseHeight + data.cCutHmax(BenchCount + 1).dvalue
                If BenchCount < BenchCountLoop Then
                    BenchWiseOffset = BenchWiseOffset + data.cCutBenchWidth(BenchCount + 1).dvalue * datal.dFlip
                    ' A bench lowers the cut height by width × slope. Width 1 at slope 0.04 takes
                    ' +5 to +4.96.
                    BenchWiseHeight = BenchWiseHeight - Math.Abs(data.cCutBenchWidth(BenchCount + 1).dvalue) * data.cCutBenchSlope(BenchCount + 1).dvalue
                    dXcoordPrev = BenchWiseOffset
                    dYcoordPrev = BenchWiseHeight
                End If
                BenchCount = BenchCount + 1
            Loop

            ' Same fit test as fill. Because heights are positive here, |Yrow| - |height| is the
            ' rise still left above the benches.
            If Math.Abs(data.Yrow) - Math.Abs(BenchWiseHeight) <= datal.Hmax - datal.Embedment - datal.BottomWidth AndAlso Math.Abs(Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - Math.Abs(datal.CrownWidth)) < Math.Abs(BenchWiseOffset) Then
                bStopSlope0_99 = True
                Exit For
            End If
            dXcoordPrev = BenchWiseOffset
            dYcoordPrev = BenchWiseHeight
            ' The bench after the current face is added using the same +1 table index.
            BenchWiseOffset = BenchWiseOffset + data.cCutBenchWidth(BenchCountLoop + 1).dvalue * datal.dFlip
            BenchWiseHeight = BenchWiseHeight - Math.Abs(data.cCutBenchWidth(BenchCountLoop + 1).dvalue) * data.cCutBenchSlope(BenchCountLoop + 1).dvalue
            If Math.Abs(data.Yrow) - Math.Abs(BenchWiseHeight) <= datal.Hmax - datal.Embedment - datal.BottomWidth AndAlso Math.Abs(Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - Math.Abs(datal.CrownWidth)) < Math.Abs(BenchWiseOffset) Then
                bStopBench = True
                Exit For
            End If
            dXcoordPrev = BenchWiseOffset
            dYcoordPrev = BenchWiseHeight
        Next
        '
        If Math.Abs(dXcoordPrev) + Math.Abs(data.oOriginStart.Offset) + Math.Abs(data.dRowOffset) + Math.Abs(datal.CrownWidth) >= Math.Abs(data.Xrow) Then
            ' Same room check as in fill: no geometry when the benches alone already use up the
            ' width to Xrow.
            Utilities.RecordError(0, "パラメーターが合わない", "LType")
            Exit Sub
        End If
        '
        nBenchNum = BenchCountLoop
        If bStopSlope0_99 Then
            ' In cut, the face slope also comes from entry nBenchNum + 1.
            dSlope = data.cCutSlope(nBenchNum + 1).dvalue
            ' The cut claim x is just the crown width, because the wall stands at the origin and
            ' the benches start from its top.
            dXcoord = datal.CrownWidth * datal.dFlip
            ' The room left after the benches, divided by the face slope, gives the rise across
            ' that room. Example: room 3 at slope 1.5 gives 2.
            dHorizontal = (Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - datal.CrownWidth - Math.Abs(dXcoordPrev)) / Math.Abs(dSlope)
            ' The claim y is the wall height: what remains of |Yrow| after the bench height and
            ' that rise. Example: Yrow 10, prev 5 and rise 2 give 3.
            dYcoord = Math.Abs(data.Yrow) - Math.Abs(dYcoordPrev) - Math.Abs(dHorizontal)
        ElseIf bStopBench Then
            dSlope = data.cCutBenchSlope(nBenchNum + 1).dvalue
            If dSlope = 0 Then
                dXcoord = datal.CrownWidth * datal.dFlip
                ' For a flat bench, only the bench height is taken from Yrow here, without
                ' Math.Abs on the previous height.
                dYcoord = Math.Abs(data.Yrow) - dYcoordPrev
            Else
                dXcoord = datal.CrownWidth * datal.dFlip
                dHorizontal = (Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) - datal.CrownWidth - Math.Abs(dXcoordPrev)) / Math.Abs(dSlope)
                dYcoord = Math.Abs(data.Yrow) - Math.Abs(dYcoordPrev) - Math.Abs(dHorizontal)
            End If
        End If
        '
        If bStopSlope0_99 Then
            ' Passes the wall height as dClaimY. AddLPointCut puts the wall top at that elevation.
            DoDrawCut(data, datal, True, nBenchNum, dXcoord, dYcoord)
            Exit Sub
        End If
        If bStopBench Then
            DoDrawCut(data, datal, False, nBenchNum, dXcoord, dYcoord)
        End If
    End Sub
    '
    ' Draw Benches and Endslope for Fill
    Private Sub DoDrawFill(ByRef data As BenchJPData, ByRef datal As LType.LData, ByRef bStopSlope As Boolean, ByRef BenchNum As Integer, ByRef dClaimX As Double, ByRef dClaimY As Double)
        ' Draws the fill benches from the origin down to the claim point, then calls AddLPointFill
        ' with the last added point as the wall's inner top. It advances data.nBenchCount, so a
        ' second call on the same data continues from where the counter stands.
        Dim iPoints As Autodesk.Civil.DatabaseServices.PointCollection = data.oRwyState.Points
        Dim sPoint As Point
        Dim ePoint As Point
        Dim dXcoord As Double
        Dim dYcoord As Double
        '
        'Adding Link at geometry to geometry
        Dim oLinks As LinkCollection = data.oRwyState.Links
        Dim oPointStart(0 To 1) As Point
        '
        dXcoord = 0.0#
        dYcoord = 0.0#
        '
        'Adding first point
        sPoint = iPoints.Add((0.0# - data.oRwyState.CurrentSubassemblyOffset), 0.0#, "")
        ' This origin code comes from data's point code array, not from datal's.
        sPoint.Codes.Add(data.sPointCodesArray(2))
        '
        Do While data.nBenchCount < BenchNum - 1
            'Bench Hmax
            dXcoord = dXcoord + data.cFillHmax(data.nBenchCount + 1).dvalue * data.cFillSlope(data.nBenchCount + 1).dvalue * datal.dFlip
            ' Draws each full bench before BenchNum as a face point and then a bench point, linked
            ' in sequence. It stops when data.nBenchCount reaches BenchNum - 1.
            dYcoord = dYcoord - data.cFillHmax(data.nBenchCount + 1).dvalue
            sPoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
            sPoint.Codes.Add(data.sPointCodesArray(4)) 'RW_OUT
            ' Linking Count - 2 to Count - 1 depends on points being appended in order, so a new
            ' point must not be added between the Add above and this link.
            BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(6))
            'For Basin as per rule 0.601
            Dim sPointLeft As Point = Nothing
            ' The face point gets a basin only in fill and only when that bench's drain entry is
            ' exactly 1.
            If data.bFillSituation And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1 Then
                BenchJpUtilities.AddBasinPoint(data, iPoints, sPoint, sPointLeft)
            End If
            'Bench width
            dXcoord = dXcoord + data.cFillBenchWidth(data.nBenchCount + 1).dvalue * Math.Cos(Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue)) * datal.dFlip
            ' Unlike the search loop, the bench width is measured along its slope here. Width 2 at
            ' slope 0.05 gives 2 × cos(atan 0.05) ≈ 1.9975 across and 2 × sin(atan 0.05) ≈ 0.0999
            ' up, against 2 and 0.1 in DoLTypeFill.
            dYcoord = dYcoord + data.cFillBenchWidth(data.nBenchCount + 1).dvalue * Math.Sin(Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue))
            sPoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
            sPoint.Codes.Add(data.sPointCodesArray(5)) 'JN
            'Link at JN
            If data.bFillSituation And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1 Then
                ' With a basin, the bench link starts at sPointLeft rather than at the previous
                ' point in the collection.
                BenchJpUtilities.AddLink(oLinks, sPointLeft, (iPoints(iPoints.Count - 1)), data.sLinkCodesArray(1), datal.sLinkCodesArray(3), data.sLinkCodesArray(5), data.sLinkCodesArray(6))
            Else
                BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(6))
            End If
            'Bench Counter
            data.nBenchCount = data.nBenchCount + 1
        Loop
        '
        If bStopSlope Then
            ' The claim lies on the face, so one link runs from the last bench point straight to
            ' it.
            dXcoord = dClaimX
            dYcoord = dClaimY
            ePoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
            BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), ePoint, datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(6))
        Else
            'Bench Hmax
            dXcoord = dXcoord + data.cFillHmax(BenchNum).dvalue * data.cFillSlope(BenchNum).dvalue * datal.dFlip
            ' The claim lies on a bench, so the face of BenchNum is drawn in full first and the
            ' claim point is then linked on from its foot.
            dYcoord = dYcoord - data.cFillHmax(BenchNum).dvalue
            sPoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
            sPoint.Codes.Add(data.sPointCodesArray(4)) 'RW_OUT
            BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(6))
            '
            dXcoord = dClaimX
            dYcoord = dClaimY
            ' In both branches the claim point is the last point added, which is why AddLPointFill
            ' receives iPoints(Count - 1).
            ePoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
            BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), ePoint, datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(6))
        End If
        ' Add L points
        AddLPointFill(data, datal, iPoints, dClaimX, dClaimY, iPoints(iPoints.Count - 1))
    End Sub

    ' Add L points
    Private Sub AddLPointFill(ByRef data As BenchJPData, ByRef datal As LType.LData, ByRef iPoints As Autodesk.Civil.DatabaseServices.PointCollection, _
        ByVal dClaimX As Double, ByVal dClaimY As Double, ByVal sPoint As Autodesk.Civil.DatabaseServices.Point)
        ' sPoint is the fill claim point, treated as the wall's inner top. The wall face drops
        ' from here by the height left to Yrow, the footing goes below it, and embedment lines
        ' reach from both footing corners to the target surface.
        sPoint.Codes.Add(datal.sPointCodesArray(2)) 'RW_IN
        ' The wall face height is what remains of |Yrow| below the claim. Example: Yrow 7.96 and a
        ' claim at -5.96 give 2.
        Dim dHeight As Double = (CDbl(Math.Abs(data.Yrow)) - Math.Abs(dClaimY))

        Dim dXcoord As Double = 0.0#
        Dim dYcoord As Double = 0.0#

        Dim oPoint(15) As Point
        ' Adding back CurrentSubassemblyOffset undoes the subtraction made when the points were
        ' added, so dXcoord works in the same frame as the draw helpers.
        dXcoord = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dYcoord = sPoint.Elevation
        '
        dXcoord = dXcoord + datal.CrownWidth * datal.dFlip
        dYcoord = dYcoord
        oPoint(1) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        oPoint(1).Codes.Add(datal.sPointCodesArray(4)) 'RW_OUT
        '
        Dim dClimbingInc As Double = 0.001
        ' Each vertical drop also moves 0.001 outward, so the face points do not share one offset
        ' with the point above them.
        dXcoord = dXcoord + dClimbingInc * datal.dFlip
        dYcoord = dYcoord - dHeight
        oPoint(2) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        oPoint(2).Codes.Add(datal.sPointCodesArray(7)) 'RW_EDGE_OUT
        oPoint(2).Codes.Add(datal.sPointCodesArray(9)) 'SLOPE_TOE
        '
        dXcoord = dXcoord + dClimbingInc * datal.dFlip
        ' Continues below the toe by Embedment plus BottomWidth, which is the underside of the
        ' wall's heel.
        dYcoord = dYcoord - datal.Embedment - datal.BottomWidth
        oPoint(3) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")

        dXcoord = dXcoord - datal.BottomWide * datal.dFlip
        dYcoord = dYcoord
        oPoint(4) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        '
        dXcoord = dXcoord
        dYcoord = dYcoord + datal.BottomWidth
        oPoint(5) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        '
        dXcoord = dXcoord + (datal.BottomWide - datal.CrownWidth) * datal.dFlip
        dYcoord = dYcoord
        ' With the defaults, dHeight 2 and the claim at (0,0), points 1–6 are (0.4,0), (0.401,-2),
        ' (0.402,-3.1), (-1.598,-3.1), (-1.598,-2.7) and (0.002,-2.7). Point 6 ends 0.002 outward
        ' of sPoint.
        oPoint(6) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        '
        dXcoord = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset + (datal.CrownWidth + datal.BaseOverhang) * datal.dFlip
        dYcoord = sPoint.Elevation - dHeight - datal.Embedment - datal.BottomWidth
        'Footing Top R
        oPoint(7) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        dXcoord = dXcoord
        dYcoord = dYcoord - datal.BaseThick
        'Footing Bottom R
        oPoint(8) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        '
        'Embed R
        oPoint(11) = iPoints.Add((dXcoord + datal.EmbedmentOffset * datal.dFlip) - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        Dim iPointMem1 As New PointInMem
        Dim iPointMem2 As New PointInMem
        ' EmbedmentSlope is inverted before being passed to IntersectSurface. Zero passes the
        ' input check and yields an infinite value here.
        Dim dEmbedSlopeR As Double = 1.0# / datal.EmbedmentSlope
        iPointMem2.Station = data.oOriginStart.Station
        ' The surface search works in absolute offset and elevation, so the start point is shifted
        ' by oOriginStart.
        iPointMem2.Offset = data.oOriginStart.Offset + (dXcoord + datal.EmbedmentOffset * datal.dFlip)
        iPointMem2.Elevation = data.oOriginStart.Elevation + dYcoord
        ' The right-side search passes data.nSide <> 1 and the left-side search passes data.nSide
        ' <> 0, so the two calls always use opposite flag values.
        iPointMem1 = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, iPointMem2, data.nSide <> 1, dEmbedSlopeR)
        ' The hit is brought back to this subassembly's relative frame by removing the origin and
        ' the subassembly offset.
        oPoint(12) = iPoints.Add(iPointMem1.Offset - data.oOriginStart.Offset - data.oRwyState.CurrentSubassemblyOffset, iPointMem1.Elevation - data.oOriginStart.Elevation, "")
        oPoint(12).Codes.Add(datal.sPointCodesArray(6)) 'JW
        '
        '
        dXcoord = dXcoord - (datal.BottomWide + datal.BaseOverhang * 2) * datal.dFlip
        dYcoord = dYcoord
        'Footing Bottom L
        oPoint(9) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        'Embed L
        oPoint(13) = iPoints.Add((dXcoord - datal.EmbedmentOffset * datal.dFlip) - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        dEmbedSlopeR = 1.0# / datal.EmbedmentSlope
        iPointMem2.Station = data.oOriginStart.Station
        iPointMem2.Offset = data.oOriginStart.Offset + (dXcoord - datal.EmbedmentOffset * datal.dFlip)
        iPointMem2.Elevation = data.oOriginStart.Elevation + dYcoord
        ' Same search as the right side, starting from the left embedment point with the opposite
        ' direction flag.
        iPointMem1 = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, iPointMem2, data.nSide <> 0, dEmbedSlopeR)
        oPoint(14) = iPoints.Add(iPointMem1.Offset - data.oOriginStart.Offset - data.oRwyState.CurrentSubassemblyOffset, iPointMem1.Elevation - data.oOriginStart.Elevation, "")
        ' The left surface hit is coded with point code index 5, and the right hit with index 6.
        oPoint(14).Codes.Add(datal.sPointCodesArray(5))
        '
        dXcoord = dXcoord
        dYcoord = dYcoord + datal.BaseThick
        'Footing Top L
        oPoint(10) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")

        ' Output parameters
        Dim oParamsDouble As ParamDoubleCollection = data.oRwyState.ParamsDouble
        ' The outputs are measured from the drawn points. Cope level is the crown's outer top, and
        ' Slope toe is the toe elevation.
        Dim oParamDouble As Autodesk.Civil.Runtime.ParamDouble = oParamsDouble.Add("cope level", oPoint(1).Elevation)
        If oParamDouble IsNot Nothing Then
            oParamDouble.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
        End If
        oParamDouble = oParamsDouble.Add("Slope toe", oPoint(2).Elevation)
        If oParamDouble IsNot Nothing Then
            oParamDouble.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
        End If
        Dim dHeight_ As Double
        ' Height runs from the crown down to the heel underside, so it equals dHeight + Embedment
        ' + BottomWidth. Defaults with dHeight 2 give 3.1.
        dHeight_ = Math.Abs(oPoint(1).Elevation - oPoint(3).Elevation)
        oParamDouble = oParamsDouble.Add("Height", dHeight_)
        If oParamDouble IsNot Nothing Then
            oParamDouble.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
        End If
        ' oPoint holds the points at fixed slots 1–14. AddLLinkFill depends on those slots, and
        ' slot 0 and slot 15 stay empty.
        AddLLinkFill(data, datal, oPoint, sPoint)
    End Sub
    '
    ' Add L Link
    Private Sub AddLLinkFill(ByRef data As BenchJPData, ByRef datal As LType.LData, ByVal omPoint() As Point, ByVal sPoint As Point)
        ' Joins the points from AddLPointFill into two closed shapes: the wall body from sPoint
        ' through slots 1–6, and the footing from slots 7–10. It then adds the open embedment
        ' lines to the surface hits.
        Dim oLinks As LinkCollection = data.oRwyState.Links
        Dim oLink(6) As Link

        oLink(0) = BenchJpUtilities.AddLink(oLinks, sPoint, omPoint(1), datal.sLinkCodesArray(1), datal.sLinkCodesArray(2), datal.sLinkCodesArray(3), "")
        oLink(1) = BenchJpUtilities.AddLink(oLinks, omPoint(1), omPoint(2), datal.sLinkCodesArray(1), datal.sLinkCodesArray(2), datal.sLinkCodesArray(3), "")
        oLink(2) = BenchJpUtilities.AddLink(oLinks, omPoint(2), omPoint(3), "", "", "", "")
        oLink(3) = BenchJpUtilities.AddLink(oLinks, omPoint(3), omPoint(4), "", "", "", "")
        oLink(4) = BenchJpUtilities.AddLink(oLinks, omPoint(4), omPoint(5), "", "", "", "")
        oLink(5) = BenchJpUtilities.AddLink(oLinks, omPoint(5), omPoint(6), "", "", "", "")
        ' This link back to sPoint closes the seven-link loop that Shapes.Add needs for the wall
        ' body.
        oLink(6) = BenchJpUtilities.AddLink(oLinks, omPoint(6), sPoint, "", "", "", "")
        ' add Shape
        data.oRwyState.Shapes.Add(oLink, datal.sShapeCodesArray(1)) 'CONCRET

        'shape Footing and end slope
        ReDim oLink(3)
        ' ReDim without Preserve clears the array. The wall links stay in the collection; only the
        ' local references are dropped.
        oLink(0) = BenchJpUtilities.AddLink(oLinks, omPoint(7), omPoint(8), "", "", "", "")
        ' Only the footing underside carries a code, link code index 4, which is also used on the
        ' embedment lines below.
        oLink(1) = BenchJpUtilities.AddLink(oLinks, omPoint(8), omPoint(9), datal.sLinkCodesArray(4), "", "", "")
        oLink(2) = BenchJpUtilities.AddLink(oLinks, omPoint(9), omPoint(10), "", "", "", "")
        oLink(3) = BenchJpUtilities.AddLink(oLinks, omPoint(10), omPoint(7), "", "", "", "")
        data.oRwyState.Shapes.Add(oLink, datal.sShapeCodesArray(2)) 'COBBEL
        ' Add Embedment
        BenchJpUtilities.AddLink(oLinks, omPoint(8), omPoint(11), datal.sLinkCodesArray(4), "", "", "")
        BenchJpUtilities.AddLink(oLinks, omPoint(11), omPoint(12), datal.sLinkCodesArray(4), "", "", "")

        ' Each side has two links: from the footing bottom corner out to the embedment point, then
        ' to the surface hit (8→11→12 on the right, 9→13→14 on the left).
        BenchJpUtilities.AddLink(oLinks, omPoint(9), omPoint(13), datal.sLinkCodesArray(4), "", "", "")
        BenchJpUtilities.AddLink(oLinks, omPoint(13), omPoint(14), datal.sLinkCodesArray(4), "", "", "")

    End Sub
    '
    '
    ' Draw Benches and Endslope for Cut
    Private Sub DoDrawCut(ByRef data As BenchJPData, ByRef datal As LType.LData, ByRef bStopSlope As Boolean, ByRef BenchNum As Integer, ByRef dClaimX As Double, ByRef dClaimY As Double)
        ' In cut, the wall is built first at the origin through AddLPointCut. The benches then
        ' climb from the wall's top inner point (ePoint) to an end point at Xrow.
        Dim iPoints As Autodesk.Civil.DatabaseServices.PointCollection = data.oRwyState.Points
        Dim sPoint As Point
        Dim ePoint As Point = Nothing
        Dim eRPoint As Point
        Dim dXcoord As Double
        Dim dYcoord As Double
        '
        'Adding Link at geometry to geometry
        Dim oLinks As LinkCollection = data.oRwyState.Links
        Dim oPointStart(0 To 1) As Point
        '
        dXcoord = 0.0#
        dYcoord = 0.0#
        'Adding first point
        sPoint = iPoints.Add((0.0# - data.oRwyState.CurrentSubassemblyOffset), 0.0#, "")
        '
        'Add point as per rule 0.981
        AddLPointCut(data, datal, iPoints, dClaimX, dClaimY, sPoint, ePoint)
        'Set starting point for bench and ES
        dXcoord = ePoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        ' ePoint is set by AddLPointCut through its ByRef parameter, and the bench chain starts
        ' from its position.
        dYcoord = ePoint.Elevation
        '
        Do While data.nBenchCount < BenchNum - 1
            'Bench Hmax
            dXcoord = dXcoord + data.cCutHmax(data.nBenchCount + 2).dvalue * data.cCutSlope(data.nBenchCount + 2).dvalue * datal.dFlip
            ' Cut faces climb by Hmax, and the table entry is nBenchCount + 2 to keep the +1 shift
            ' of the cut tables.
            dYcoord = dYcoord + data.cCutHmax(data.nBenchCount + 2).dvalue
            sPoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
            sPoint.Codes.Add(data.sPointCodesArray(4)) 'RW_OUT
            'Link at RW_OUT
            If data.nBenchCount = 0 Then
                ' On the first bench, the last points in the collection belong to the footing. The
                ' face therefore links explicitly from ePoint instead of from Count - 2.
                BenchJpUtilities.AddLink(oLinks, ePoint, (iPoints(iPoints.Count - 1)), datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(7)) 'daylight - cut daylight
            Else
                BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), (iPoints(iPoints.Count - 1)), datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(7)) 'daylight - cut daylight
            End If
            ' For Basin as per rule 0.601
            Dim sPointLeft As Point = Nothing
            ' A basin is added only in cut and only when the drain entry is exactly 1.
            If Not data.bFillSituation And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1 Then
                BenchJpUtilities.AddBasinPoint(data, iPoints, sPoint, sPointLeft)
            End If
            'Bench width
            dXcoord = dXcoord + data.cCutBenchWidth(data.nBenchCount + 2).dvalue * Math.Cos(Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue)) * datal.dFlip
            ' The bench width is projected along its slope as in fill, but here the height is
            ' lowered.
            dYcoord = dYcoord - data.cCutBenchWidth(data.nBenchCount + 2).dvalue * Math.Sin(Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue))
            ' This bench point is the only one in the file added with the name "P" instead of an
            ' empty string.
            sPoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "P")
            sPoint.Codes.Add(data.sPointCodesArray(5)) 'JN
            'Link at JN
            If Not data.bFillSituation And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1 Then
                BenchJpUtilities.AddLink(oLinks, sPointLeft, (iPoints(iPoints.Count - 1)), datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(7))
            Else
                BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), (iPoints(iPoints.Count - 1)), datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(7))
            End If
            'Bench Counter
            data.nBenchCount = data.nBenchCount + 1
        Loop
        '
        If bStopSlope Then
            ' The end point's x comes from Xrow, with dRowOffset removed on the drawn side and the
            ' origin offset subtracted. Its y comes from BenchJpUtilities.GetOffSetPointY.
            dXcoord = data.Xrow - data.dRowOffset * datal.dFlip - data.oOriginStart.Offset
            dYcoord = BenchJpUtilities.GetOffSetPointY(data)
            eRPoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
            eRPoint.Codes.Add(data.sPointCodesArray(6)) 'JW
            ' If no full bench was drawn, the end link starts at the wall top, for the same reason
            ' as the first face link.
            If data.nBenchCount = 0 Then
                BenchJpUtilities.AddLink(oLinks, ePoint, eRPoint, datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(7))
            Else
                BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), eRPoint, datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(7))
            End If
        Else
            'Bench Hmax
            dXcoord = dXcoord + data.cCutHmax(BenchNum + 1).dvalue * data.cCutSlope(BenchNum + 1).dvalue * datal.dFlip
            ' The final face of BenchNum uses entry BenchNum + 1.
            dYcoord = dYcoord + data.cCutHmax(BenchNum + 1).dvalue
            sPoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
            sPoint.Codes.Add(data.sPointCodesArray(4)) 'RW_OUT
            If data.nBenchCount = 0 Then
                BenchJpUtilities.AddLink(oLinks, ePoint, (iPoints(iPoints.Count - 1)), datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(7)) 'daylight - cut daylight
            Else
                BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), (iPoints(iPoints.Count - 1)), datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(7)) 'daylight - cut daylight
            End If
            '
            dXcoord = data.Xrow - data.dRowOffset * datal.dFlip - data.oOriginStart.Offset
            dYcoord = BenchJpUtilities.GetOffSetPointY(data)
            ' The end point is coded with point code index 6, as the surface hits are in fill.
            eRPoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
            eRPoint.Codes.Add(data.sPointCodesArray(6)) 'JW
            BenchJpUtilities.AddLink(oLinks, iPoints(iPoints.Count - 2), eRPoint, datal.sLinkCodesArray(1), datal.sLinkCodesArray(3), datal.sLinkCodesArray(5), datal.sLinkCodesArray(7))
        End If
    End Sub
    '
    ' Add L points
    Private Sub AddLPointCut(ByRef data As BenchJPData, ByRef datal As LType.LData, ByRef iPoints As Autodesk.Civil.DatabaseServices.PointCollection, _
                ByVal dClaimX As Double, ByVal dClaimY As Double, ByVal sPoint As Autodesk.Civil.DatabaseServices.Point, ByRef ePoint As Autodesk.Civil.DatabaseServices.Point)
        ' Builds the cut wall with its toe at the origin, its top at dClaimY, and a footing under
        ' the heel, then records the outputs. ePoint returns the wall's inner top so that
        ' DoDrawCut can start the benches there.
        sPoint.Codes.Add(datal.sPointCodesArray(7)) 'RW_EDGE_OUT
        sPoint.Codes.Add(datal.sPointCodesArray(9)) 'SLOPE_TOE
        '
        Dim dXcoord As Double = 0.0#
        Dim dYcoord As Double = 0.0#
        Dim dClimbingInc As Double = 0.001
        '
        Dim oPoint(10) As Point
        dXcoord = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dYcoord = sPoint.Elevation
        ' add L points
        dXcoord = dXcoord + dClimbingInc * datal.dFlip
        ' The wall top is placed at the claim height, 0.001 outward of the toe.
        dYcoord = dClaimY
        oPoint(1) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        oPoint(1).Codes.Add(datal.sPointCodesArray(4)) 'RW_OUT
        '
        dXcoord = dXcoord + datal.CrownWidth * datal.dFlip
        dYcoord = dYcoord
        ' ePoint is both returned to the caller and kept in slot 2, so it belongs to both the wall
        ' shape and the bench chain.
        ePoint = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        oPoint(2) = ePoint
        oPoint(2).Codes.Add(datal.sPointCodesArray(2)) 'RW_IN
        '
        dXcoord = dXcoord
        ' Dropping by dClaimY + Embedment puts this point at -Embedment, below the origin whatever
        ' the wall height.
        dYcoord = dYcoord - (dClaimY + datal.Embedment)
        oPoint(3) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        '
        dXcoord = dXcoord + (datal.BottomWide - datal.CrownWidth) * datal.dFlip
        dYcoord = dYcoord
        oPoint(4) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        '
        dXcoord = dXcoord
        dYcoord = dYcoord - datal.BottomWidth
        oPoint(5) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        '
        dXcoord = dXcoord - datal.BottomWide * datal.dFlip
        dYcoord = dYcoord
        ' With the defaults, a claim height of 3 and the toe at (0,0), points 1–6 are (0.001,3),
        ' (0.401,3), (0.401,-0.7), (2.001,-0.7), (2.001,-1.1) and (0.001,-1.1). The closing link
        ' back to sPoint forms the front face.
        oPoint(6) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        'Footing Top L
        dXcoord = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset - datal.BaseOverhang * datal.dFlip
        dYcoord = sPoint.Elevation - datal.Embedment - datal.BottomWidth
        ' The footing top lies at the heel underside (-1.1 with the defaults). It starts one
        ' overhang behind the toe, at -0.1.
        oPoint(7) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        'Footing Top R
        dXcoord = dXcoord + (datal.BottomWide + datal.BaseOverhang * 2) * datal.dFlip
        dYcoord = dYcoord
        ' The footing spans BottomWide plus two overhangs, so with the defaults it reaches 2.1. It
        ' is BaseThick deep (bottom at -1.4).
        oPoint(8) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        'Footing Bottom R
        dXcoord = dXcoord
        dYcoord = dYcoord - datal.BaseThick
        oPoint(9) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        'Footing Bottom L
        dXcoord = dXcoord - (datal.BottomWide + datal.BaseOverhang * 2) * datal.dFlip
        dYcoord = dYcoord
        oPoint(10) = iPoints.Add(dXcoord - data.oRwyState.CurrentSubassemblyOffset, dYcoord, "")
        '
        ' Output parameters
        Dim oParamsDouble As ParamDoubleCollection = data.oRwyState.ParamsDouble
        ' Cope level is the wall top, and Slope toe is the origin point's elevation.
        Dim oParamDouble As Autodesk.Civil.Runtime.ParamDouble = oParamsDouble.Add("cope level", oPoint(1).Elevation)
        If oParamDouble IsNot Nothing Then
            oParamDouble.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
        End If
        oParamDouble = oParamsDouble.Add("Slope toe", sPoint.Elevation)
        If oParamDouble IsNot Nothing Then
            oParamDouble.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
        End If
        Dim dHeight As Double
        ' Height runs from the wall top to the heel underside: dClaimY + Embedment + BottomWidth,
        ' which is 4.1 with a claim of 3.
        dHeight = Math.Abs(oPoint(1).Elevation - oPoint(5).Elevation)
        oParamDouble = oParamsDouble.Add("Height", dHeight)
        If oParamDouble IsNot Nothing Then
            oParamDouble.Access = Autodesk.Civil.Runtime.ParamAccessType.Output
        End If
        '
        AddLLinkCut(data, datal, oPoint, sPoint)
    End Sub
    '
    ' Add L Link
    Private Sub AddLLinkCut(ByRef data As BenchJPData, ByRef datal As LType.LData, ByVal omPoint() As Point, ByVal sPoint As Point)
        ' Same two shapes as AddLLinkFill, with the same slot layout. The cut footing has no coded
        ' underside and no embedment lines.
        Dim oLinks As LinkCollection = data.oRwyState.Links
        Dim oLink(6) As Link
        '
        oLink(0) = BenchJpUtilities.AddLink(oLinks, sPoint, omPoint(1), datal.sLinkCodesArray(1), datal.sLinkCodesArray(2), datal.sLinkCodesArray(3), "")
        oLink(1) = BenchJpUtilities.AddLink(oLinks, omPoint(1), omPoint(2), datal.sLinkCodesArray(1), datal.sLinkCodesArray(2), datal.sLinkCodesArray(3), "")
        oLink(2) = BenchJpUtilities.AddLink(oLinks, omPoint(2), omPoint(3), "", "", "", "")
        oLink(3) = BenchJpUtilities.AddLink(oLinks, omPoint(3), omPoint(4), "", "", "", "")
        oLink(4) = BenchJpUtilities.AddLink(oLinks, omPoint(4), omPoint(5), "", "", "", "")
        oLink(5) = BenchJpUtilities.AddLink(oLinks, omPoint(5), omPoint(6), "", "", "", "")
        oLink(6) = BenchJpUtilities.AddLink(oLinks, omPoint(6), sPoint, "", "", "", "")
        ' add Shape
        data.oRwyState.Shapes.Add(oLink, datal.sShapeCodesArray(1)) 'CONCRET
        'shape Footing and end slope
        ReDim oLink(3)
        ' The footing loop runs 7→8→9→10→7. Cut fills slots 7–10 in that order around the
        ' rectangle, so the same link pattern closes it.
        oLink(0) = BenchJpUtilities.AddLink(oLinks, omPoint(7), omPoint(8), "", "", "", "")
        oLink(1) = BenchJpUtilities.AddLink(oLinks, omPoint(8), omPoint(9), "", "", "", "")
        oLink(2) = BenchJpUtilities.AddLink(oLinks, omPoint(9), omPoint(10), "", "", "", "")
        oLink(3) = BenchJpUtilities.AddLink(oLinks, omPoint(10), omPoint(7), "", "", "", "")
        data.oRwyState.Shapes.Add(oLink, datal.sShapeCodesArray(2)) 'COBBEL
    End Sub
    '
    Private Sub LType_FillCodesFromTable(ByRef sPointCodeArray() As String, ByRef sLinkCodeArray() As String, ByRef sShapeCodeArray As Object)
        ' The shared code structure is filled once, the first time its flag reads False. Later
        ' calls copy from it directly.
        If CodesSpecific.g_AllCodes.g_bCodesStructureFilled = False Then
            CodesSpecific.FillCodeStructure()
        End If
        ' Point code slots follow the member order shown: 1 RW, 2 RW_In, 4 RW_Out, 5 JN, 6 JW, 7
        ' RW_Edge_OUT and 9 Slope_toe. The draw helpers rely on these fixed indexes.
        sPointCodeArray(1) = CodesSpecific.g_AllCodes.g_sRW.sCode
        sPointCodeArray(2) = CodesSpecific.g_AllCodes.g_sRW_In.sCode
        sPointCodeArray(3) = CodesSpecific.g_AllCodes.g_sRW_Edge.sCode
        sPointCodeArray(4) = CodesSpecific.g_AllCodes.g_sRW_Out.sCode
        sPointCodeArray(5) = CodesSpecific.g_AllCodes.g_sJN.sCode
        sPointCodeArray(6) = CodesSpecific.g_AllCodes.g_sJW.sCode
        sPointCodeArray(7) = CodesSpecific.g_AllCodes.g_sRW_Edge_OUT.sCode
        sPointCodeArray(8) = CodesSpecific.g_AllCodes.g_sRW_Edge_IN.sCode
        sPointCodeArray(9) = CodesSpecific.g_AllCodes.g_sSlope_toe.sCode
        '
        sLinkCodeArray(1) = CodesSpecific.g_AllCodes.g_sTop.sCode
        sLinkCodeArray(2) = CodesSpecific.g_AllCodes.g_sRW.sCode
        sLinkCodeArray(3) = CodesSpecific.g_AllCodes.g_sDatum.sCode
        sLinkCodeArray(4) = CodesSpecific.g_AllCodes.g_sCut_Line.sCode
        sLinkCodeArray(5) = CodesSpecific.g_AllCodes.g_sDaylight.sCode
        sLinkCodeArray(6) = CodesSpecific.g_AllCodes.g_sDaylight_Fill.sCode
        sLinkCodeArray(7) = CodesSpecific.g_AllCodes.g_sDaylight_Cut.sCode
        '
        sShapeCodeArray(1) = CodesSpecific.g_AllCodes.g_sConcret.sCode
        sShapeCodeArray(2) = CodesSpecific.g_AllCodes.g_sCobbel.sCode
        '
    End Sub


End Class
