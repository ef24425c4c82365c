' Builds a leaning retaining wall with benched slopes as a corridor subassembly: input parameters
' for side, table number and five wall dimensions are registered, and three output values are
' registered alongside them. At draw time the inputs are read and range-checked into a
' LeaningData, and the class-level table U is filled for the chosen standard. Then, for the
' matching side, a fill or cut search walks slope and bench segments outward until a row of U fits
' the room left before the row point. The search passes the wall's top corner to DoDrawFill or
' DoDrawCut, which draw the benches and then call a point builder followed by a link-and-shape
' builder for the wall itself. Every horizontal step is multiplied by dFlip so side 1 mirrors side
' 0, and U must be filled before any search or drawing method reads it.
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Entity
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.Settings
Imports Autodesk.Aec.Land.Interop
Imports System.Math
Imports Autodesk.Aec.Interop
''' <summary>
''' Leaning Retaining Walls
''' </summary>
Public Class LeaningType
    Inherits C3DSTOCKSUBASSEMBLYJPSCRIPTS.SATemplate


    '----- JP_編集可能 Editable by JP

    Private Const c_nSideDefault As Int32 = 0 'J 側 Side Right 左右 0　1
    ''' <summary>
    ''' Selects the wall table in FillDimensionTable; 0 gives the single-row table, and
    ''' DrawImplement accepts only 0 through 9.
    ''' </summary>
    Private Const c_nUseStandardDefault As Int32 = 0
    ''' <summary>
    ''' Depth the wall continues below its toe; it is added under the exposed height in the point
    ''' builders and subtracted, with H1, from each row's H when a row is chosen.
    ''' </summary>
    Private Const c_dblEmbedmentDefault As Double = 0.7 '控長
    ''' <summary>
    ''' Thickness of the layer drawn under the wall step, the last shape in both point builders.
    ''' </summary>
    Private Const c_dblBaseThickDefault As Double = 0.3 '底面厚
    ''' <summary>
    ''' Horizontal projection of that layer past each side of the row's base width B, so the layer
    ''' is B plus twice this value wide.
    ''' </summary>
    Private Const c_dblBaseOverhangDefault As Double = 0.1 '底面張足
    ''' <summary>
    ''' Must stay above zero because its reciprocal is passed to the surface intersection in the
    ''' fill case.
    ''' </summary>
    Private Const c_dblEmbedmentSlopeDefault As Double = 0.5 'J 控長のすりつけ／Embedment Slope
    ''' <summary>
    ''' Horizontal step from the base layer's bottom corner omPoint(7) to the start of the line
    ''' traced to the surface; only the fill builder uses it.
    ''' </summary>
    Private Const c_dblEmbedmentOffsetDefault As Double = 0.3 '控長オフセット

    '----- JP_編集可能 Editable by JP
    Public Class LeaningData
        ''' <summary>
        ''' 0 or 1; 1 turns dFlip to -1 so every horizontal step is mirrored.
        ''' </summary>
        Public nSide As Int32 ' Side
        ''' <summary>
        ''' Table number 0 to 9 passed to FillDimensionTable; values outside that range are replaced
        ''' by the default in DrawImplement.
        ''' </summary>
        Public UseStandard As Int64
        Public Embedment As Double '控長
        Public BaseThick As Double '底面厚
        Public BaseOverhang As Double '底面張足
        Public EmbedmentSlope As Double 'J 控長のすりつけ／Embedment Slope
        Public EmbedmentOffset As Double '控長オフセット
        ''' <summary>
        ''' +1 for side 0 and -1 for side 1; multiplies every horizontal increment so the same
        ''' formulas draw either side.
        ''' </summary>
        Public dFlip As Double
        ''' <summary>
        ''' Filled at indexes 1 to 9 by LeaningType_FillCodesFromTable; index 0 is never written or
        ''' read.
        ''' </summary>
        Public sPointCodesArray(9) As String
        ''' <summary>
        ''' Indexes 1 to 7 hold link codes: 1 to 4 mark wall and cut-line links, and 1, 3, 5 with 6
        ''' in fill or 7 in cut mark slope and bench links.
        ''' </summary>
        Public sLinkCodesArray(7) As String
        ''' <summary>
        ''' Indexes 1 to 5 hold the codes for the five shapes each link builder adds, in the order
        ''' it adds them.
        ''' </summary>
        Public sShapeCodesArray(5) As String
    End Class


    ' LeaningTypeSub
    Public Structure LeaningDimension
        ''' <summary>
        ''' Horizontal run per unit height of the wall's exposed face: the search adds height * N1
        ''' to the wall width, and the point builders step the face by Embedment * N1.
        ''' </summary>
        Dim N1 As Double
        ''' <summary>
        ''' Run per unit height of the cap and backfill lines; 0.5 * Sqrt(1 + N2^2) is the
        ''' horizontal width of a band 0.5 thick measured square to such a line, e.g. 0.522 for N2 =
        ''' 0.3.
        ''' </summary>
        Dim N2 As Double
        ''' <summary>
        ''' Nominal row height; a row fits a height h only when h &lt;= H - H1 - |Embedment|, so
        ''' each table lists rows with rising limits for the first-match searches to pick the
        ''' smallest.
        ''' </summary>
        Dim H As Double
        ''' <summary>
        ''' Base width; the layer under it spans B + 2 * BaseOverhang.
        ''' </summary>
        Dim B As Double
        ''' <summary>
        ''' Height of the wall step between the embedment level and the base layer.
        ''' </summary>
        Dim H1 As Double
        ''' <summary>
        ''' Horizontal step at embedment depth from the face line to the corner above the base.
        ''' </summary>
        Dim B1 As Double
    End Structure

    ''' <summary>
    ''' Dimension table for the current draw; FillDimensionTable resizes it and fills indexes 1 to
    ''' UBound, leaving index 0 at zero, and every row search loops from 1.
    ''' </summary>
    Dim U As LeaningDimension()
    ''' <summary>
    ''' Adds nothing beyond the base class call; any error is passed to RecordError instead of being
    ''' thrown.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        On Error GoTo errorHandler

        '--- put logical names code for your subassembly here ---

        Exit Sub

errorHandler:
        ' Errors from the base call land here and are recorded with their number, text and source.
        RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Registers Side and UseStandard as long inputs and the five wall dimensions as double inputs
    ''' with their default constants; DrawImplement reads them back by these exact names.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        On Error GoTo errorHandler

        '--- put input parameter code for your subassembly here ---

        Dim longparams As ParamLongCollection = corridorState.ParamsLong
        Dim doubleparams As ParamDoubleCollection = corridorState.ParamsDouble

        ' Side 0 pairs with bLookRight True in DrawImplement; 1 mirrors every offset through
        ' dFlip.
        longparams.Add("Side", c_nSideDefault)
        '20200206 Add Leaning wall standard
        longparams.Add("UseStandard", c_nUseStandardDefault)
        '20200206
        doubleparams.Add("Embedment", c_dblEmbedmentDefault) ' (default is "0.7")
        doubleparams.Add("BaseThick", c_dblBaseThickDefault) ' (default is "0.3")
        doubleparams.Add("BaseOverhang", c_dblBaseOverhangDefault) ' (default is "0.1")
        doubleparams.Add("EmbedmentSlope", c_dblEmbedmentSlopeDefault) ' (default is "0.5")
        doubleparams.Add("EmbedmentOffset", c_dblEmbedmentOffsetDefault) ' (default is "0.3")

        Exit Sub

errorHandler:
        RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Registers cope level, Slope toe and Height as outputs holding 0; the point builders write
    ''' the real values under the same names after drawing.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)

        On Error GoTo errorHandler

        '--- put output parameter code for your subassembly here ---
        Dim pInput As ParamDouble
        Dim doubleparams As ParamDoubleCollection = corridorState.ParamsDouble

        ' The Nothing check guards the Access assignment against a missing result from Add.
        pInput = doubleparams.Add("cope level", 0.0)
        If Not pInput Is Nothing Then
            pInput.Access = ParamAccessType.Output
        End If

        pInput = doubleparams.Add("Slope toe", 0.0)
        If Not pInput Is Nothing Then
            pInput.Access = ParamAccessType.Output
        End If

        pInput = doubleparams.Add("Height", 0.0)
        If Not pInput Is Nothing Then
            pInput.Access = ParamAccessType.Output
        End If

        Exit Sub

errorHandler:
        RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Reads and range-checks the inputs, fills the code arrays, then either draws the layout
    ''' sketch or loads table U and, when the side matches, runs the fill or cut search.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        Try
            '--- put drawing code for your subassembly here ---

            Dim datajp As New BenchJPData
            Dim datalea As New LeaningData

            datajp.oRwyState = corridorState

            datajp.iParamsLong = datajp.oRwyState.ParamsLong
            datajp.iParamsDouble = datajp.oRwyState.ParamsDouble
            datajp.iParamsBool = datajp.oRwyState.ParamsBool

            '' New code during integration
            'Get the parameters 
            Try
                ' Each read sits in its own Try so a missing or unreadable parameter falls back to
                ' its default instead of ending the draw.
                datalea.nSide = datajp.iParamsLong.Value("Side")
            Catch
                datalea.nSide = c_nSideDefault ' right side 20200206
            End Try

            ' Only a side of exactly 1 gives -1; any other value keeps +1.
            datalea.dFlip = 1
            If datalea.nSide = 1 Then datalea.dFlip = -1

            '20200206 Add Leaning wall standard
            Try
                datalea.UseStandard = datajp.iParamsLong.Value("UseStandard")
            Catch ex As Exception
                datalea.UseStandard = 0 '20200206
            End Try

            Try
                ' Like the other reads, a failure here silently takes the default without an error
                ' record; only the range checks below record errors.
                datalea.Embedment = datajp.iParamsDouble.Value("Embedment")
            Catch ex As Exception
                datalea.Embedment = c_dblEmbedmentDefault
            End Try

            Try
                datalea.BaseThick = datajp.iParamsDouble.Value("BaseThick")
            Catch ex As Exception
                datalea.BaseThick = c_dblBaseThickDefault
            End Try

            Try
                datalea.BaseOverhang = datajp.iParamsDouble.Value("BaseOverhang")
            Catch ex As Exception
                datalea.BaseOverhang = c_dblBaseOverhangDefault
            End Try

            Try
                datalea.EmbedmentSlope = datajp.iParamsDouble.Value("EmbedmentSlope")
            Catch ex As Exception
                datalea.EmbedmentSlope = c_dblEmbedmentSlopeDefault
            End Try

            Try
                datalea.EmbedmentOffset = datajp.iParamsDouble.Value("EmbedmentOffset")
            Catch ex As Exception
                datalea.EmbedmentOffset = c_dblEmbedmentOffsetDefault
            End Try

            ' If the value passed in is out of bounds the default value is used and an error is reported
            If datalea.Embedment < 0 Then
                ' Negative embedment is reported with the parameter name and replaced by the
                ' default, so drawing continues with 0.7.
                RecordError(-2147221484, "Embedment", "LeaningType")
                datalea.Embedment = c_dblEmbedmentDefault
            End If

            If datalea.BaseThick < 0 Then
                RecordError(-2147221484, "BaseThick", "LeaningType")
                datalea.BaseThick = c_dblBaseThickDefault
            End If

            If datalea.BaseOverhang < 0 Then
                RecordError(-2147221484, "BaseOverhang", "LeaningType")
                datalea.BaseOverhang = c_dblBaseOverhangDefault
            End If

            ' Zero is rejected along with negatives because the fill builder divides 1.0 by this
            ' value.
            If datalea.EmbedmentSlope <= 0 Then
                RecordError(-2147221484, "EmbedmentSlope", "LeaningType")
                datalea.EmbedmentSlope = c_dblEmbedmentSlopeDefault
            End If

            If datalea.EmbedmentOffset < 0 Then
                RecordError(-2147221484, "EmbedmentOffset", "LeaningType")
                datalea.EmbedmentOffset = c_dblEmbedmentOffsetDefault
            End If

            ' Only 0 through 9 have tables; e.g. 12 is reported and drawn with table 0.
            If datalea.UseStandard < 0 Or datalea.UseStandard > 9 Then
                RecordError(-2147221484, "UseStandard", "LeaningType")
                datalea.UseStandard = c_nUseStandardDefault
            End If

            ' Both the layout sketch and the full drawing read these arrays, so they are filled
            ' before the mode branch.
            Call LeaningType_FillCodesFromTable(datalea.sPointCodesArray, datalea.sLinkCodesArray, datalea.sShapeCodesArray)

            ' Layout mode draws only the fixed sketch and returns before U is filled.
            If datajp.oRwyState.Mode = CorridorMode.Layout Then
                Call DoLayoutMode(corridorState, datalea)
                Exit Sub
            End If

            ' 20200206 Add Leaning wall standard
            Call FillDimensionTable(datalea.UseStandard, U)

            ' U has just been filled for the chosen table; a fresh BenchJPData then replaces the
            ' one built at the start, and the side and wall checks below read bLookRight and
            ' bNeedRetainingWall from it.
            datajp = New BenchJPData
            ' Side 0 draws only when bLookRight is True and side 1 only when it is False; any
            ' other pairing, or a side other than 0 or 1, leaves the section without a wall.
            If (datalea.nSide = 0 And datajp.bLookRight) Or (datalea.nSide = 1 And (Not datajp.bLookRight)) Then
                If datajp.bNeedRetainingWall Then
                    Call DoLeaningType(datajp, datalea)
                Else
                    ' Exit Try jumps past End Try, so nothing is drawn and no error is recorded.
                    Exit Try
                End If
            Else
                Exit Try
            End If

        Catch ex As Exception
            ' Exceptions from the reads, table fill, search or drawing all end here and are
            ' recorded against the corridor state.
            RecordError(corridorState, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a fixed outline from the origin: for dFlip +1 the points are (0,0), (0.2,0), (0.7,-1),
    ''' (1.1,-1), (1.1,-1.2) and (0.3,-1.2), joined in order and back to the origin; no input
    ''' dimension changes it.
    ''' </summary>
    Private Sub DoLayoutMode(ByVal corridorState As CorridorState,
                             ByRef datalea As LeaningData)
        Dim oPoint As Point
        Dim oPoints As PointCollection = corridorState.Points
        Dim oLinks As LinkCollection = corridorState.Links

        Dim a As Double = 0
        Dim b As Double = 0
        oPoint = oPoints.Add(a, b, "")
        oPoint.Codes.Add(datalea.sPointCodesArray(2))
        a = 0 + (0.2 * datalea.dFlip)
        b = 0
        Dim p1 As Point = oPoints.Add(a, b, "")
        ' p1 carries codes 7 and 9, the pair the fill builder gives the wall's toe point.
        p1.Codes.Add(datalea.sPointCodesArray(7))
        p1.Codes.Add(datalea.sPointCodesArray(9))
        a = a + (0.5 * datalea.dFlip)
        b = b - 1
        Dim p2 As Point = oPoints.Add(a, b, "")
        a = a + (0.4 * datalea.dFlip)
        b = b
        Dim p3 As Point = oPoints.Add(a, b, "")
        a = a
        b = b - 0.2
        Dim p4 As Point = oPoints.Add(a, b, "")
        a = a - (0.8 * datalea.dFlip)
        b = b
        Dim p5 As Point = oPoints.Add(a, b, "")

        Dim oPointArray(1) As Point
        Dim link(5) As Link

        oPointArray(0) = oPoint
        oPointArray(1) = p1
        ' Only this first link gets codes; the other five are added without any.
        link(0) = oLinks.Add(oPointArray, "")
        link(0).Codes.Add(datalea.sLinkCodesArray(1)) 'Top
        link(0).Codes.Add(datalea.sLinkCodesArray(2))   'RW

        oPointArray(0) = p1
        oPointArray(1) = p2
        link(1) = oLinks.Add(oPointArray, "")

        oPointArray(0) = p2
        oPointArray(1) = p3
        link(2) = oLinks.Add(oPointArray, "")

        oPointArray(0) = p3
        oPointArray(1) = p4
        link(3) = oLinks.Add(oPointArray, "")

        oPointArray(0) = p4
        oPointArray(1) = p5
        link(4) = oLinks.Add(oPointArray, "")

        oPointArray(0) = p5
        oPointArray(1) = oPoint
        ' The closing link completes the loop, but the link array is never added as a shape.
        link(5) = oLinks.Add(oPointArray, "")

    End Sub

    ''' <summary>
    ''' This Leaning Retaining Walls subassembly is only valid for the Right side. 20200206
    ''' </summary>
    Private Sub DoLeaningType(ByRef data As BenchJPData, ByRef datalea As LeaningData)

        ' Fill versus cut comes from the BenchJPData flag; both branches read U, which must
        ' already be filled.
        If data.bFillSituation = True Then
            Call DoLeaningTypeFill(data, datalea)
        Else
            Call DoLeaningTypeCut(data, datalea)
        End If

    End Sub

    ''' <summary>
    ''' This Leaning Retaining Walls subassembly is only valid for the Right side. 20200206
    ''' </summary>
    Private Sub DoLeaningTypeFill(ByRef data As BenchJPData, ByRef datalea As LeaningData)

        ' bLookRight is set here from BenchJPData's own nSide, not from LeaningData's.
        If data.nSide = 0 Then data.bLookRight = True Else data.bLookRight = False 'Right side
        data.oOriginStart.Station = data.oRwyState.CurrentStation
        ' Offset is taken relative to the subassembly's own offset; the searches subtract
        ' |oOriginStart.Offset| from |Xrow| to get the room for slopes and wall.
        data.oOriginStart.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOriginStart.Elevation = data.oRwyState.CurrentElevation

        data.oOrigin.Station = data.oRwyState.CurrentStation
        data.oOrigin.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOrigin.Elevation = data.oRwyState.CurrentElevation

        ' A          B            C             D
        '(Xs-X0) - (X1-X0)   (Yclaim-Y0) -  （H2-Y0-Y1) 
        Dim bDone As Boolean = False
        Dim bDone2 As Boolean = False

        ' Start search for last Retaining Wall Benching
        '// 掘削算段Ｘ
        '  A ← 0
        '  B ← 0
        '  C ← 0
        '  D ← 0
        '  開始段 ← 101

        '  完了 ← FALSE
        '  FOR D1 段 = 0 TO 18
        '     A ← A + cutHmax[h,開始段+1] * CutSlopes[g,開始段+1] * M
        '     B ← B + cutHmax[h,開始段+1]
        '     IF D1 < 開始段 THEN
        '        A ← A + CutBenchWidths[i,開始段+1] * M
        '        B ← B + ABS(CutBenchWidths[i,開始段+1]) * CutBenchSlopes[i,開始段+1]
        '        C ← A
        '        D ← B
        '     ENDIF
        '     E ← ABS(Yclaim) - ABS(B)
        '     IF Yclaim > B THEN
        '        E ← ABS(Yclaim) - ABS(D)
        '     ENDIF
        '     FOR F鉛準 = 1 TO 3
        '        IF E <= U[T][F鉛準].H - U[T][F鉛準].H1 - ABS(N) THEN
        '           N1 ← U[T][F鉛準].N1
        '           N2 ← U[T][F鉛準].N2
        '           H ← U[T][F鉛準].H
        '           B ← U[T][F鉛準].B
        '           H1 ← U[T][F鉛準].H1
        '           B1 ← U[T][F鉛準].B1
        '           完了 ← TRUE
        '           EXIT FOR
        '        ENDIF
        '     NEXT F鉛準

        '     IF 完了 = TRUE THEN
        '        P ← 0
        '        P ← E * N1 + 0.15 + 0.5 * SQR(1 + N2 * N2) - 0.15 * N2
        '        P ← ABS(X 1) - ABS(X 0) - ABS(Ｂ₁̶ｗ)  - ABS(P)
        '        IF ABS(P) < ABS(A) THEN
        '           掘削方法終了 ← TRUE
        '           EXIT FOR
        '        ENDIF
        '     ENDIF
        '     C ← A
        '     D ← B

        '     A ← A + CutBenchWidths[i,開始段+1] * M
        '     B ← B + ABS(CutBenchWidths[i,開始段+1]) * CutBenchSlopes[i,開始段+1]
        '     完了 ← FALSE

        '     E ← ABS(Yclaim) - ABS(B)
        '     IF Yclaim > B THEN
        '        E ← ABS(Yclaim) - ABS(D)
        '     ENDIF

        '     FOR F鉛準 = 1 TO 3
        '        IF E <= U[T][F鉛準].H - U[T][F鉛準].H1 - ABS(N) THEN
        '           N1 ← U[T][F鉛準].N1
        '           N2 ← U[T][F鉛準].N2
        '           H ← U[T][F鉛準].H
        '           B ← U[T][F鉛準].B
        '           H1 ← U[T][F鉛準].H1
        '           B1 ← U[T][F鉛準].B1
        '           完了 ← TRUE
        '           EXIT FOR
        '        ENDIF
        '     NEXT F鉛準

        '     IF 完了 = TRUE THEN
        '        P ← 0
        '        P ← E * N1 + 0.15 + 0.5 * SQR(1 + N2 * N2) - 0.15 * N2
        '        P ← ABS(X 1) - ABS(X 0) - ABS(Ｂ₁̶ｗ) - ABS(P)
        '        IF ABS(P) < ABS(A) THEN
        '           掘削方法終了 ← TRUE
        '           EXIT FOR
        '        ENDIF
        '     ENDIF

        '     C ← A
        '     D ← B

        '  NEXT D1
        '  IF ABS(C) + ABS(X 0) + ABS(Ｂ₁̶ｗ) + 1.0 >= ABS(X 1) THEN
        '     データ◁.処理◁ ← 6 「パラメーターが合わない」
        '     STOP
        '  END IF

        Dim bNeedRetainingWall As Boolean = False
        ' H_ receives the row that fits during the search; B_ receives the row chosen afterwards
        ' from the last totals.
        Dim H_, B_ As LeaningDimension
        Dim iBench As Integer
        ' dFinalTotalWidth and dFinalTotalDepth are running totals up to the segment being tested;
        ' dLastTotalWidth and dLastTotalDepth hold the totals one segment back, which the height
        ' rule and corner formulas use.
        Dim dFinalTotalWidth, dFinalTotalDepth, dHeight As Double
        Dim dLastTotalWidth As Double = 0
        Dim dLastTotalDepth As Double = 0
        Dim dCutSlope As Double
        Dim bStopSlope As Boolean
        Dim iLoop As Integer 'Search for last Retaining Wall Benching

        ' Each pass tests two candidates: slope iBench (wall top on the slope face, bDone) and
        ' then the bench after it (wall top on the bench, bDone2). The last pass only warns and
        ' exits, so with nFillMaxBenchs = 0 the warning fires at once and no wall is drawn.
        For iBench = 1 To (data.nFillMaxBenchs + 1) '//掘削数
            If iBench = data.nFillMaxBenchs + 1 Then
                RecordWarning(data.oRwyState, CType(2, CorridorError), "Maximum number of benches reached", CStr(True))
                Exit Sub
            End If

            ' Totals are rebuilt from zero on every pass, summing slopes 1 to iBench and benches 1
            ' to iBench - 1.
            dFinalTotalWidth = 0 : dFinalTotalDepth = 0 'A=dFinalTotalWidth B=dFinalTotalDepth
            For iLoop = 1 To iBench '// 掘削段
                dFinalTotalWidth = dFinalTotalWidth + (data.cFillHmax(iLoop).dvalue _
                                                       * data.cFillSlope(iLoop).dvalue) _
                                                       * datalea.dFlip
                ' Fill runs downward, so each slope height Hmax lowers the depth.
                dFinalTotalDepth = dFinalTotalDepth - data.cFillHmax(iLoop).dvalue
                If iLoop < iBench Then
                    dFinalTotalWidth += data.cFillBenchWidth(iLoop).dvalue _
                                       * datalea.dFlip
                    ' A bench adds its horizontal width and changes depth by |width| times its
                    ' slope; e.g. width 2 at slope 0.05 raises it by 0.1.
                    dFinalTotalDepth += (Math.Abs(data.cFillBenchWidth(iLoop).dvalue) _
                                        * data.cFillBenchSlope(iLoop).dvalue)
                    ' After the inner loop these hold the totals after bench iBench - 1, the top
                    ' of slope iBench; for iBench = 1 they stay 0.
                    dLastTotalWidth = dFinalTotalWidth
                    dLastTotalDepth = dFinalTotalDepth
                End If
            Next iLoop

            ' Wall height is the gap from Yrow to the slope's bottom; when Yrow lies above that
            ' bottom the gap is measured to the slope's top in dLastTotalDepth instead.
            dHeight = Math.Abs(data.Yrow) - Math.Abs(dFinalTotalDepth)
            If data.Yrow > dFinalTotalDepth Then
                dHeight = Math.Abs(data.Yrow) - Math.Abs(dLastTotalDepth)
            End If

            ' First match wins: the first row whose H - H1 - |Embedment| reaches dHeight. With
            ' table 1 and Embedment 0.7 the limits are 0.8, 1.25 and 1.7, so a height of 1.0 picks
            ' row 2 and 2.0 finds none.
            For iLoop = 1 To UBound(U) '//掘削の種類
                If dHeight <= (U(iLoop).H - U(iLoop).H1 - Math.Abs(datalea.Embedment)) Then
                    H_ = U(iLoop)
                    bNeedRetainingWall = True
                    Exit For
                End If
            Next iLoop

            '  IF 完了 = TRUE THEN
            If bNeedRetainingWall = True Then
                Dim dBuhen As Double
                ' Horizontal width the wall needs: height times N1 plus a fixed top width; table 0
                ' (N1 0.35, N2 0.3) at height 0.8 gives 0.28 + 0.45 + 0.522 - 0.045 = 1.207.
                dBuhen = (dHeight * H_.N1) + 0.45 +
                 (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) -
          (0.15 * H_.N2)

                ' P ← ABS(X 1) - ABS(X 0) - ABS(Ｂ₁̶ｗ)  - ABS(P)
                dBuhen = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) _
                          - Math.Abs(data.dRowOffset) - Math.Abs(dBuhen)


                '     IF ABS(P) < ABS(A) THEN
                '        掘削方法終了 ← TRUE
                '        EXIT FOR
                '     ENDIF
                If Math.Abs(dBuhen) < Math.Abs(dFinalTotalWidth) Then
                    ' The room left after the wall, e.g. |Xrow| 10 - start 0 - row offset 0.5 -
                    ' 1.207 = 8.293, is compared with the slopes' reach; once the reach is larger
                    ' the wall top lands on slope iBench and the search stops.
                    bDone = True
                    Exit For
                End If
            End If
            '     C ← A
            '     D ← B
            dLastTotalWidth = dFinalTotalWidth
            ' Saved as the bottom of slope iBench, which is the start of the bench tested next.
            dLastTotalDepth = dFinalTotalDepth

            '     A ← A + ABS(CutBenchWidths[i,開始段+1] * M
            '     B ← B + ABS(CutBenchWidths[i,開始段+1]) * CutBenchSlopes[iBench].dvalue
            '     完了 ← FALSE

            dFinalTotalWidth += data.cFillBenchWidth(iBench).dvalue * datalea.dFlip  'Next widths
            ' Adds bench iBench to the totals with the same horizontal-width rule as the inner
            ' loop.
            dFinalTotalDepth += Math.Abs(data.cFillBenchWidth(iBench).dvalue) _
                                * data.cFillBenchSlope(iBench).dvalue 'Next heights
            ' Cleared so the bench test starts without the slope test's match.
            bNeedRetainingWall = False


            '     E ← ABS(Yclaim) - ABS(B)
            '     IF Yclaim > B THEN
            '        E ← ABS(Yclaim) - ABS(D)
            '     ENDIF
            dHeight = Math.Abs(data.Yrow) - Math.Abs(dFinalTotalDepth)
            ' Same height rule as for the slope, now measured to the bench end or, if Yrow is
            ' above it, to the bench start.
            If data.Yrow > dFinalTotalDepth Then
                dHeight = Math.Abs(data.Yrow) - Math.Abs(dLastTotalDepth)
            End If

            '     FOR F = 1 TO 3 '//掘削の種類
            For iLoop = 1 To UBound(U)

                '   If E <= U(F).H - U(F).H1 - Math.Abs(N) Then
                If dHeight <= (U(iLoop).H - U(iLoop).H1 - Math.Abs(datalea.Embedment)) Then
                    '       N1 ← U[T][F鉛準].N1
                    '       N2 ← U[T][F鉛準].N2
                    '       H ← U[T][F鉛準].H
                    '       B ← U[T][F鉛準].B
                    '       H1 ← U[T][F鉛準].H1
                    '       B1 ← U[T][F鉛準].B1
                    H_ = U(iLoop)
                    '       完了 ← TRUE
                    bNeedRetainingWall = True
                    '       EXIT For
                    Exit For
                End If
            Next iLoop

            '  IF 完了 = TRUE THEN
            If bNeedRetainingWall = True Then
                '     P ← 0
                '     P ← E * N1 + 0.15 + 0.5 * SQR(1 + N2 * N2) - 0.15 * N2
                Dim dBuhen As Double
                dBuhen = (dHeight * H_.N1) + 0.45 +
                 (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) -
          (0.15 * H_.N2)

                '     P ← ABS(X 1) - ABS(X 0) - ABS(Ｂ₁̶ｗ)  - ABS(P)
                dBuhen = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) _
                          - Math.Abs(data.dRowOffset) - Math.Abs(dBuhen)
                If Math.Abs(dBuhen) < Math.Abs(dFinalTotalWidth) Then
                    ' A match here puts the wall top on bench iBench; dLastTotalWidth and
                    ' dLastTotalDepth still hold the bench start because they are updated only
                    ' after this check.
                    bDone2 = True
                    Exit For
                End If

            End If
            '     C ← A
            '     D ← B
            dLastTotalWidth = dFinalTotalWidth
            ' Carried into the next pass as the bench end, which is the top of the next slope.
            dLastTotalDepth = dFinalTotalDepth

        Next iBench ' NEXT D1

        '//座標点の作成
        '//法尻
        If (Math.Abs(dLastTotalWidth) + Math.Abs(data.oOriginStart.Offset) + Math.Abs(data.dRowOffset)) + 1.0 >= Math.Abs(data.Xrow) Then
            '     データ◁.処理◁ ← 6 「パラメーターが合わない」
            RecordError(0, "パラメーターが合わない", "LType")
            ' Reached when the last totals plus the start offset, row offset and a 1.0 margin meet
            ' or pass |Xrow|, e.g. 7 + 0.5 + 0.5 + 1.0 = 9 against |Xrow| 9; the Japanese message
            ' says the parameters do not match, and nothing is drawn.
            Exit Sub
        End If

        ' B_ is chosen from the height left below the last totals, falling back to the largest row
        ' when none fits; DoDrawFill assigns its own row before reading it.
        bNeedRetainingWall = False
        dHeight = Math.Abs(data.Yrow) - Math.Abs(dLastTotalDepth)

        For iLoop = 1 To UBound(U)
            If dHeight <= (U(iLoop).H - U(iLoop).H1 - Math.Abs(datalea.Embedment)) Then
                B_ = U(iLoop)
                bNeedRetainingWall = True
                Exit For
            End If
        Next iLoop
        If Not bNeedRetainingWall Then B_ = U(UBound(U))

        iBench = iBench
        Dim m_B As Double
        Dim m_A As Double

        If bDone = True Then
            ' Wall top on a slope face: the face slope of bench iBench enters the closed form
            ' below together with the row point, Yrow, the wall widths and the last totals.
            dCutSlope = data.cFillSlope(iBench).dvalue '20200206
            Dim dBuhen1, dBuhen2, dBuhen3, dBuhen4 As Double
            dBuhen1 = Math.Abs(data.Yrow) * H_.N1
            dBuhen2 = 0.45 + (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) _
                     - (0.15 * H_.N2) + Math.Abs(data.dRowOffset) + Math.Abs(data.oOriginStart.Offset) _
                     + Math.Abs(dLastTotalWidth) - Math.Abs(dLastTotalDepth * dCutSlope)
            dBuhen3 = Math.Abs(data.Xrow)
            dBuhen4 = Math.Abs(H_.N1) - Math.Abs(dCutSlope)
            ' The divisor is |N1| - |dCutSlope|; when the two are equal the Double division yields
            ' infinity or NaN rather than an exception.
            m_B = (dBuhen1 + dBuhen2 - dBuhen3) / (dBuhen4)  '(DH_bucL1 + DH_bucL2 - DH_bucL3) / DH_bucL4
            ' Forced negative because fill corners lie below the start elevation, whatever the
            ' sign of the quotient.
            m_B = -Math.Abs(m_B)
            ' Corner offset: the last totals plus the slope run for the extra depth below them,
            ' mirrored by BenchJPData's dFlip.
            m_A = dLastTotalWidth - ((m_B - dLastTotalDepth) * dCutSlope * data.dFlip) 'C - (DH_bucD4 * DH_bucGS(iBench) * M)

        ElseIf bDone2 = True Then

            ' Wall top on bench iBench; the bench's own slope chooses between the flat and the
            ' sloped corner formula.
            dCutSlope = data.cFillBenchSlope(iBench).dvalue
            If dCutSlope = 0 Then
                Dim dBuhen2, dBuhen3 As Double

                dBuhen2 = 0.45 + (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) _
                          - (0.15 * H_.N2)

                ' On a flat bench the corner depth is the bench elevation and the offset is worked
                ' back from the row point: Xrow 10, start 0, row offset 0.5, Yrow -3, bench depth
                ' -2.4, N1 0.35, N2 0.3 give 10 - 0.5 - 1.05 + 0.84 - 0.927 = 8.363.
                dBuhen3 = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) _
                    - Math.Abs(data.dRowOffset) _
                    - (Math.Abs(data.Yrow) * H_.N1) + (Math.Abs(dLastTotalDepth) * H_.N1) - dBuhen2

                m_B = dLastTotalDepth
                m_A = dBuhen3 * datalea.dFlip

            Else
                Dim dBuhen1, dBuhen2, dBuhen3, dBuhen4 As Double
                ' Sloped bench: the same closed form as the slope case, with the bench slope in
                ' place of the face slope.
                dBuhen1 = Math.Abs(data.Yrow) * H_.N1
                dBuhen2 = 0.45 + (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) _
                          - (0.15 * H_.N2) + Math.Abs(data.dRowOffset) + Math.Abs(data.oOriginStart.Offset) _
                          + Math.Abs(dLastTotalWidth) - Math.Abs(dLastTotalDepth * dCutSlope)
                dBuhen3 = Math.Abs(data.Xrow)
                dBuhen4 = Math.Abs(H_.N1) - Math.Abs(dCutSlope)
                m_B = (dBuhen1 + dBuhen2 - dBuhen3) / dBuhen4
                m_B = -Math.Abs(m_B)
                m_A = dLastTotalWidth - ((m_B - dLastTotalDepth) * dCutSlope * data.dFlip)

            End If
        End If
        '  IF 完了 = TRUE THEN
        If bDone = True Then
            ' bStopSlope True makes DoDrawFill end on the slope face at the corner; False draws
            ' the whole last slope first and ends on the bench.
            bStopSlope = True
            Call DoDrawFill(data, datalea, bStopSlope, iBench, B_, m_A, m_B)
        ElseIf bDone2 = True Then
            bStopSlope = False
            Call DoDrawFill(data, datalea, bStopSlope, iBench, B_, m_A, m_B)
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the fill search for cut: heights accumulate upward, each cut array is read one index
    ''' higher (slope iLoop uses element iLoop + 1), and the corner height comes out positive,
    ''' measured up from the start.
    ''' </summary>
    Private Sub DoLeaningTypeCut(ByRef data As BenchJPData, ByRef datalea As LeaningData)

        If data.nSide = 0 Then data.bLookRight = True Else data.bLookRight = False 'Right side
        data.oOriginStart.Station = data.oRwyState.CurrentStation
        data.oOriginStart.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOriginStart.Elevation = data.oRwyState.CurrentElevation

        data.oOrigin.Station = data.oRwyState.CurrentStation
        data.oOrigin.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOrigin.Elevation = data.oRwyState.CurrentElevation

        ' A          B            C              D
        '(Xs-X0) - (X1-X0)   (Yclaim-Y0) -  （H2-Y0-Y1) 
        Dim bDone As Boolean = False
        Dim bDone2 As Boolean = False

        ' Start search for last Retaining Wall Benching
        '// 掘削算段Ｘ
        Dim bNeedRetainingWall As Boolean = False
        Dim H_, B_ As LeaningDimension
        Dim iBench As Integer
        Dim dFinalTotalWidth, dFinalTotalDepth, dHeight As Double
        Dim dLastTotalWidth As Double = 0
        Dim dLastTotalDepth As Double = 0
        Dim dCutSlope As Double
        Dim bStopSlope As Boolean
        Dim iLoop As Integer 'Search for last Retaining Wall Benching

        ' As in fill, the final pass only warns and exits, so with nCutMaxBenchs = 0 nothing is
        ' drawn.
        For iBench = 1 To (data.nCutMaxBenchs + 1) '//掘削数
            If iBench = data.nCutMaxBenchs + 1 Then
                RecordWarning(data.oRwyState, CType(-2147221499, CorridorError), "Maximum number of benches reached", CStr(True))
                Exit Sub
            End If

            dFinalTotalWidth = 0 : dFinalTotalDepth = 0 'A=dFinalTotalWidth B=dFinalTotalDepth
            For iLoop = 1 To iBench '// 掘削段
                ' Element 1 of each cut array is skipped; the first slope tested is element 2.
                dFinalTotalWidth = dFinalTotalWidth + (data.cCutHmax(iLoop + 1).dvalue _
                                                       * data.cCutSlope(iLoop + 1).dvalue) _
                                                       * datalea.dFlip
                ' Cut rises, so slope heights add to the depth and benches subtract |width| times
                ' their slope.
                dFinalTotalDepth += data.cCutHmax(iLoop + 1).dvalue
                If iLoop < iBench Then
                    dFinalTotalWidth += data.cCutBenchWidth(iLoop + 1).dvalue _
                    * datalea.dFlip
                    dFinalTotalDepth -= Math.Abs(data.cCutBenchWidth(iLoop + 1).dvalue) _
                                       * data.cCutBenchSlope(iLoop + 1).dvalue
                    dLastTotalWidth = dFinalTotalWidth
                    dLastTotalDepth = dFinalTotalDepth
                End If
            Next iLoop

            dHeight = Math.Abs(data.Yrow) - Math.Abs(dFinalTotalDepth)
            ' Mirror of the fill rule: when the slope top is above Yrow the height is measured to
            ' the last totals instead.
            If dFinalTotalDepth > data.Yrow Then
                dHeight = Math.Abs(data.Yrow) - Math.Abs(dLastTotalDepth)
            End If

            For iLoop = 1 To UBound(U) '//掘削の種類
                If dHeight <= (U(iLoop).H - U(iLoop).H1 - Math.Abs(datalea.Embedment)) Then
                    H_ = U(iLoop)
                    bNeedRetainingWall = True
                    Exit For
                End If
            Next iLoop

            '  IF 完了 = TRUE THEN
            If bNeedRetainingWall = True Then
                Dim dBuhen As Double
                dBuhen = (dHeight * H_.N1) + 0.45 +
                 (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) -
          (0.15 * H_.N2)

                ' P ← ABS(X 1) - ABS(X 0) - ABS(Ｂ₁̶ｗ)  - ABS(P)
                dBuhen = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) _
                          - Math.Abs(data.dRowOffset) - Math.Abs(dBuhen)


                '     IF ABS(P) < ABS(A) THEN
                '        掘削方法終了 ← TRUE
                '        EXIT FOR
                '     ENDIF
                If Math.Abs(dBuhen) < Math.Abs(dFinalTotalWidth) Then
                    bDone = True
                    Exit For
                End If
            End If
            '     C ← A
            '     D ← B
            dLastTotalWidth = dFinalTotalWidth
            dLastTotalDepth = dFinalTotalDepth

            '     A ← A + ABS(CutBenchWidths[i,開始段+1] * M
            '     B ← B + ABS(CutBenchWidths[i,開始段+1]) * CutBenchSlopes[iBench].dvalue
            '     完了 ← FALSE

            dFinalTotalWidth += data.cCutBenchWidth(iBench + 1).dvalue * datalea.dFlip  'Next widths
            ' Adds bench element iBench + 1 to the totals before the bench test.
            dFinalTotalDepth -= Math.Abs(data.cCutBenchWidth(iBench + 1).dvalue) _
                                * data.cCutBenchSlope(iBench + 1).dvalue 'Next heights
            bNeedRetainingWall = False


            '     E ← ABS(Yclaim) - ABS(B)
            '     IF Yclaim > B THEN
            '        E ← ABS(Yclaim) - ABS(D)
            '     ENDIF
            dHeight = Math.Abs(data.Yrow) - Math.Abs(dFinalTotalDepth)
            If dFinalTotalDepth > data.Yrow Then
                dHeight = Math.Abs(data.Yrow) - Math.Abs(dLastTotalDepth)
            End If

            '     FOR F = 1 TO 3 '//掘削の種類
            For iLoop = 1 To UBound(U)

                '   If E <= U(F).H - U(F).H1 - Math.Abs(N) Then
                If dHeight <= (U(iLoop).H - U(iLoop).H1 - Math.Abs(datalea.Embedment)) Then
                    '       N1 ← U[T][F鉛準].N1
                    '       N2 ← U[T][F鉛準].N2
                    '       H ← U[T][F鉛準].H
                    '       B ← U[T][F鉛準].B
                    '       H1 ← U[T][F鉛準].H1
                    '       B1 ← U[T][F鉛準].B1
                    H_ = U(iLoop)
                    '       完了 ← TRUE
                    bNeedRetainingWall = True
                    '       EXIT For
                    Exit For
                End If
            Next iLoop

            '  IF 完了 = TRUE THEN
            If bNeedRetainingWall = True Then
                '     P ← 0
                '     P ← E * N1 + 0.15 + 0.5 * SQR(1 + N2 * N2) - 0.15 * N2
                Dim dBuhen As Double
                dBuhen = (dHeight * H_.N1) + 0.45 +
                 (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) -
          (0.15 * H_.N2)

                '     P ← ABS(X 1) - ABS(X 0) - ABS(Ｂ₁̶ｗ)  - ABS(P)
                dBuhen = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) _
                          - Math.Abs(data.dRowOffset) - Math.Abs(dBuhen)
                If Math.Abs(dBuhen) < Math.Abs(dFinalTotalWidth) Then
                    bDone2 = True
                    Exit For
                End If

            End If
            '     C ← A
            '     D ← B
            dLastTotalWidth = dFinalTotalWidth
            dLastTotalDepth = dFinalTotalDepth

        Next iBench ' NEXT D1

        '//座標点の作成
        '//法尻
        If (Math.Abs(dLastTotalWidth) + Math.Abs(data.oOriginStart.Offset) + Math.Abs(data.dRowOffset)) + 1.0 >= Math.Abs(data.Xrow) Then
            '     データ◁.処理◁ ← 6 「パラメーターが合わない」
            RecordError(0, "パラメーターが合わない", "LType")
            ' Same room check and Japanese error as in fill; nothing is drawn.
            Exit Sub
        End If

        bNeedRetainingWall = False
        dHeight = Math.Abs(data.Yrow) - Math.Abs(dLastTotalDepth)

        For iLoop = 1 To UBound(U)
            If dHeight <= (U(iLoop).H - U(iLoop).H1 - Math.Abs(datalea.Embedment)) Then
                B_ = U(iLoop)
                bNeedRetainingWall = True
                Exit For
            End If
        Next iLoop
        If Not bNeedRetainingWall Then B_ = U(UBound(U))

        iBench = iBench
        Dim m_B As Double
        Dim m_A As Double

        If bDone = True Then
            Dim dBuhen1, dBuhen2, dBuhen3 As Double
            ' Horizontal room past the last totals up to the row point.
            dBuhen1 = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) _
                      - Math.Abs(dLastTotalWidth) - Math.Abs(data.dRowOffset)
            dBuhen2 = 0.45 + (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) - (0.15 * H_.N2)
            ' Slope element iBench + 1 is the one the wall top landed on.
            dCutSlope = data.cCutSlope(iBench + 1).dvalue
            ' Adds to the wall's top width the slope run over the height between Yrow and the last
            ' totals.
            dBuhen3 = dBuhen2 + ((Math.Abs(data.Yrow) - Math.Abs(dLastTotalDepth)) * dCutSlope)
            ' Divisor N1 - dCutSlope; equal values give a Double infinity or NaN rather than an
            ' exception.
            m_B = (dBuhen1 - dBuhen3) / (H_.N1 - dCutSlope) '(DH_bucL1 + DH_bucL2 - DH_bucL3) / DH_bucL4
            ' Cut heights are kept positive.
            m_B = Math.Abs(m_B)
            ' Offset of the wall's top back corner, face run m_B * N1 plus the top width;
            ' AddLeaningPointCut places its returned corner at this same offset.
            m_A = (Math.Abs(m_B) * H_.N1 + dBuhen2) * datalea.dFlip 'C - (DH_bucD4 * DH_bucGS(iBench) 

        ElseIf bDone2 = True Then

            ' Wall top on bench element iBench + 1; its slope chooses the formula as in fill.
            dCutSlope = data.cCutBenchSlope(iBench + 1).dvalue
            If dCutSlope = 0 Then
                Dim dBuhen2, dBuhen3 As Double

                dBuhen2 = 0.45 + (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) _
                          - (0.15 * H_.N2)

                ' Flat bench: the same back-calculation from the row point as in fill, with the
                ' bench elevation as the corner height.
                dBuhen3 = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) _
                    - Math.Abs(data.dRowOffset) _
                    - (Math.Abs(data.Yrow) * H_.N1) + (Math.Abs(dLastTotalDepth) * H_.N1) - dBuhen2

                m_B = dLastTotalDepth
                m_A = dBuhen3 * datalea.dFlip

            Else
                Dim dBuhen1, dBuhen2, dBuhen3 As Double
                dBuhen1 = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) _
                         - Math.Abs(dLastTotalWidth) - Math.Abs(data.dRowOffset)

                dBuhen2 = 0.45 + (0.5 * (Math.Sqrt(1.0 + (H_.N2 * H_.N2)))) _
                          - (0.15 * H_.N2)

                dBuhen3 = dBuhen2 + ((Math.Abs(data.Yrow) - Math.Abs(dLastTotalDepth)) * dCutSlope)
                m_B = (dBuhen1 - dBuhen3) / (H_.N1 - dCutSlope) '(DH_bucL1 + DH_bucL2 - DH_bucL3) / DH_bucL4
                m_B = Math.Abs(m_B)
                m_A = (Math.Abs(m_B) * H_.N1 + dBuhen2) * datalea.dFlip 'C - (DH_bucD4 * DH_bucGS(iBench) 

            End If
        End If
        '  IF 完了 = TRUE THEN
        If bDone = True Then
            ' bStopSlope True ends the cut face on the slope; False draws the full next slope
            ' before the final point.
            bStopSlope = True
            Call DoDrawCut(data, datalea, bStopSlope, iBench, B_, m_A, m_B)
        ElseIf bDone2 = True Then
            bStopSlope = False
            Call DoDrawCut(data, datalea, bStopSlope, iBench, B_, m_A, m_B)
        End If

    End Sub

    ''' <summary>
    ''' Draws the fill face from the start point: slope-and-bench pairs while nBenchCount is below
    ''' BenchNum - 1, then either a short slope to the corner (bStopSlope) or the whole last slope
    ''' plus a bench to the corner, and finally the wall through AddLeaningPointFill.
    ''' </summary>
    Private Sub DoDrawFill(ByRef data As BenchJPData, ByRef datalea As LeaningData, _
                          ByRef bStopSlope As Boolean, _
                          ByRef BenchNum As Integer, _
                          ByRef abcd As LeaningDimension, _
                          ByRef dClaimX As Double, ByRef dClaimY As Double)


        Dim iPoints As PointCollection = data.oRwyState.Points
        Dim oPoint As Point '20200206 new code while integration Point  -->  oPoint
        Dim oPointArray(1) As Point

        Dim oLinks As LinkCollection = data.oRwyState.Links

        Dim dWidth As Double
        Dim dDepth As Double

        Dim i As Integer
        dWidth = 0
        dDepth = 0

        ' Start point at zero offset from the subassembly origin, coded from BenchJPData's own
        ' point array.
        oPoint = iPoints.Add(-data.oRwyState.CurrentSubassemblyOffset, 0 _
                                                , "")
        oPoint.Codes.Add(data.sPointCodesArray(2))


        ' Add the offsets
        Do While data.nBenchCount < BenchNum - 1

            ' Slope segment: run Hmax times slope, mirrored, with a drop of Hmax.
            dWidth = dWidth + (data.cFillHmax(data.nBenchCount + 1).dvalue * data.cFillSlope(data.nBenchCount + 1).dvalue) _
                * datalea.dFlip
            dDepth = dDepth - data.cFillHmax(data.nBenchCount + 1).dvalue

            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, _
                                                 dDepth, "")
            oPoint.Codes.Add(data.sPointCodesArray(4))

            ' The slope link joins the two newest points: the previous end and this slope point.
            AddLink(oLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1 _
                                                                 ), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5) _
                                                                 , datalea.sLinkCodesArray(6))

            Dim oDrainPoint As Point = Nothing
            ' A drain flag of exactly 1.0 adds a basin through AddBasinPoint, which returns
            ' oDrainPoint for the bench to start from.
            If data.bFillSituation = True And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1.0 Then

                AddBasinPoint(data, iPoints, oPoint, oDrainPoint)

            End If

            ' C & D are the next top points, E is the lowback line end pts, F is bench pts
            dWidth = dWidth + (data.cFillBenchWidth(data.nBenchCount + 1).dvalue * Math.Cos(Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue))) _
                 * datalea.dFlip

            ' Bench width is measured along the bench surface here: the run is width *
            ' cos(atan(slope)) and the rise width * sin(atan(slope)), e.g. width 2 at 0.05 gives
            ' 1.9975 and 0.0999.
            dDepth = dDepth + (data.cFillBenchWidth(data.nBenchCount + 1).dvalue * Math.Sin(Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue)))

            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, _
                                                 dDepth, "")
            oPoint.Codes.Add(data.sPointCodesArray(5))

            ' With a drain the bench link starts at oDrainPoint rather than at the point two
            ' places back.
            If data.bFillSituation = True And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1.0 Then
                AddLink(oLinks, oDrainPoint, iPoints(iPoints.Count - 1), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3) _
                           , datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(6))

            Else
                AddLink(oLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1 _
                                                                 ), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5) _
                                                                 , datalea.sLinkCodesArray(6))
            End If

            ' The counter lives on BenchJPData and ends the loop once BenchNum - 1 pairs are
            ' counted.
            data.nBenchCount = data.nBenchCount + 1

        Loop

        ' Corner on a slope face: the last point is the corner itself, linked from the previous
        ' end.
        If bStopSlope = True Then
            dWidth = dClaimX
            dDepth = dClaimY

            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, dDepth, "")

            AddLink(oLinks, iPoints(iPoints.Count - 2), oPoint, datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(6))
        Else
            ' Corner on a bench: the whole of slope BenchNum is drawn first.
            dWidth = dWidth + data.cFillHmax(BenchNum).dvalue * data.cFillSlope(BenchNum).dvalue _
                                                                * datalea.dFlip
            dDepth = dDepth - data.cFillHmax(BenchNum).dvalue

            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, dDepth, "")
            oPoint.Codes.Add(data.sPointCodesArray(4))

            AddLink(oLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1 _
                    ), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5) _
                    , datalea.sLinkCodesArray(6))

            ' The bench then runs from that slope foot straight to the corner.
            dWidth = dClaimX
            dDepth = dClaimY

            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, dDepth, "")
            AddLink(oLinks, iPoints(iPoints.Count - 2), oPoint, datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(6))
        End If

        ' The wall row is picked from the exposed height |Yrow| - |dClaimY|, with the largest row
        ' as fallback when none fits.
        abcd = U(UBound(U))
        For i = 1 To UBound(U)
            If Math.Abs(data.Yrow) - Math.Abs(dClaimY) <= (U(i).H - U(i).H1 - Math.Abs(datalea.Embedment)) Then
                abcd = U(i)
                Exit For
            End If
        Next i
        ' The newest point, the corner, becomes the wall's start point.
        Call AddLeaningPointFill(data, datalea, iPoints, abcd, dClaimX, dClaimY, iPoints(iPoints.Count - 1))

    End Sub
    ''' <summary>
    ''' This Leaning Retaining Walls subassembly is only valid for the Right side. 20200206
    ''' </summary>
    Private Sub AddLeaningPointFill(ByRef data As BenchJPData, ByRef datalea As LeaningData, _
                                    ByRef iPoints As PointCollection, _
                                    ByRef abcd As LeaningDimension, _
                                    dClaimX As Double, dClaimY As Double, _
                                    ByVal sPoint As Point)

        ' Adds the fill wall's points by walking dStartOffset and dStartElevation from the corner
        ' sPoint, writes the three outputs and passes the array to AddLeaningLinkFill; omPoint
        ' indexes 1 to 21 are all used, out of order, and index 0 stays empty.
        Dim dStartOffset As Double      'H鉛筆点 Start points
        Dim dStartElevation As Double   'H鉛筆点 '20200206
        Dim dBuhen, dCutBenchHalfHigh As Double
        Dim omPoint(21) As Point ' OP

        ' The corner gets point code 2 from LeaningData.
        sPoint.Codes.Add(datalea.sPointCodesArray(2)) '20200206

        ' Exposed wall height: the drop from the corner to Yrow.
        dBuhen = Math.Abs(data.Yrow) - Math.Abs(dClaimY)
        ' Half of the total height down to the base layer's bottom; e.g. 0.8 + 0.7 + 0.5 + 0.3 =
        ' 2.3 gives 1.15.
        dCutBenchHalfHigh = (Math.Abs(data.Yrow) - Math.Abs(dClaimY) _
                        + datalea.Embedment + abcd.H1 + datalea.BaseThick) / 2.0

        dStartOffset = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dStartElevation = sPoint.Elevation

        ' Cap top width 0.5 * Sqrt(1 + N2^2) - 0.15 * N2, e.g. 0.477 for N2 = 0.3; the following
        ' 0.45 step makes the whole top 0.927.
        dStartOffset += ((0.5 * Math.Sqrt(1.0 + (abcd.N2 * abcd.N2))) - (0.15 * abcd.N2)) _
                                               * datalea.dFlip

        omPoint(1) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                               dStartElevation, "")

        dStartOffset += 0.45 * datalea.dFlip
        omPoint(2) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                    dStartElevation, "")
        omPoint(2).Codes.Add(datalea.sPointCodesArray(4))

        ' Toe point on the row line less dRowOffset, at the exposed height below the corner; it is
        ' coded as wall edge and slope toe.
        dStartOffset = data.Xrow - data.oOriginStart.Offset _
                    - (data.dRowOffset) * datalea.dFlip
        dStartElevation -= dBuhen

        omPoint(17) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                   dStartElevation, "")
        omPoint(17).Codes.Add(datalea.sPointCodesArray(7))
        omPoint(17).Codes.Add(datalea.sPointCodesArray(9))

        ' Embedment below the toe, stepped Embedment * N1 further in the flip direction.
        dStartOffset = data.Xrow - data.oOriginStart.Offset _
                - (data.dRowOffset - datalea.Embedment * abcd.N1) * datalea.dFlip
        dStartElevation -= datalea.Embedment

        omPoint(3) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                    dStartElevation, "")

        ' From the embedment point: B1 across, H1 down, BaseOverhang across and BaseThick down,
        ' reaching the base layer's bottom corner omPoint(7).
        dStartOffset += (abcd.B1 * datalea.dFlip)
        omPoint(4) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                    dStartElevation, "")

        dStartElevation -= abcd.H1
        omPoint(5) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                 dStartElevation, "")

        dStartOffset += datalea.BaseOverhang * datalea.dFlip
        omPoint(6) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                          dStartElevation, "")
        dStartElevation -= datalea.BaseThick
        omPoint(7) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
               dStartElevation, "")
        '21.01.06 ADD
        omPoint(20) = iPoints.Add(dStartOffset + datalea.EmbedmentOffset * datalea.dFlip - data.oRwyState.CurrentSubassemblyOffset, _
                       dStartElevation, "")

        ' omPoint(20), added just above, lies EmbedmentOffset beyond omPoint(7); pntBtemp is that
        ' spot shifted by oOriginStart's station, offset and elevation for the surface search.
        Dim oPntTemp1 As New PointInMem
        Dim iPoint As PointInMem
        Dim pntBtemp As New PointInMem()
        Dim lsp As Double
        With data
            ' EmbedmentSlope is inverted before it goes to IntersectSurface, so 0.5 gives 2.0. The
            ' checks in DrawImplement keep it above zero.
            lsp = 1.0 / datalea.EmbedmentSlope
            pntBtemp.Station = .oOriginStart.Station
            pntBtemp.Offset = .oOriginStart.Offset + (dStartOffset + datalea.EmbedmentOffset * datalea.dFlip)
            pntBtemp.Elevation = .oOriginStart.Elevation + dStartElevation

            ' Searches toward the right unless BenchJPData's nSide is 1; if the call yields
            ' Nothing, reading iPoint.Offset throws and DrawImplement's Catch records it.
            iPoint = CType(.oRwyState.IntersectSurface(.oTargetDTMID, .oAlignmentID, pntBtemp, Not (.nSide = 1), lsp), PointInMem)

        End With

        ' The hit is shifted back by oOriginStart before it is added, so it shares the frame of
        ' the other points.
        omPoint(21) = iPoints.Add(iPoint.Offset - data.oOriginStart.Offset - data.oRwyState.CurrentSubassemblyOffset, iPoint.Elevation - data.oOriginStart.Elevation, "")
        omPoint(21).Codes.Add(datalea.sPointCodesArray(6))


        ' Back across the full layer width 2 * BaseOverhang + B; with defaults and table 0 that is
        ' 0.2 + 0.95 = 1.15.
        dStartOffset -= ((datalea.BaseOverhang * 2.0) + abcd.B) * datalea.dFlip
        omPoint(8) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                          dStartElevation, "")
        dStartElevation += datalea.BaseThick
        omPoint(9) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                      dStartElevation, "")


        ' Mirror steps up the other side: BaseOverhang in, H1 up, then up Embedment along the N2
        ' line to omPoint(18).
        dStartOffset += datalea.BaseOverhang * datalea.dFlip
        omPoint(10) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                          dStartElevation, "")
        dStartElevation += abcd.H1
        omPoint(11) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                  dStartElevation, "")

        dStartOffset -= datalea.Embedment * abcd.N2 * datalea.dFlip
        dStartElevation += datalea.Embedment
        omPoint(18) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                 dStartElevation, "")

        ' omPoint(12) and omPoint(13) sit 0.15 below the corner and, with sPoint and omPoint(1),
        ' form the cap.
        dStartOffset = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dStartOffset += (0.5 * Math.Sqrt(1.0 + (abcd.N2 * abcd.N2))) _
                                               * datalea.dFlip
        dStartElevation = sPoint.Elevation
        dStartElevation -= 0.15
        omPoint(12) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                           dStartElevation, "")

        dStartOffset = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dStartOffset += 0.15 * abcd.N2 * datalea.dFlip
        dStartElevation = sPoint.Elevation
        dStartElevation -= 0.15
        omPoint(13) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                           dStartElevation, "")

        ' omPoint(14) lies half the total height down the N2 line through the corner.
        dStartOffset = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dStartOffset += dCutBenchHalfHigh * abcd.N2 * datalea.dFlip
        dStartElevation = sPoint.Elevation
        dStartElevation -= dCutBenchHalfHigh
        omPoint(14) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                           dStartElevation, "")

        ' omPoint(15) steps back 0.5 * Sqrt(1 + N2^2) from there.
        dStartOffset -= 0.5 * Math.Sqrt(1.0 + (abcd.N2 * abcd.N2)) _
                                               * datalea.dFlip '20200206
        dStartElevation = dStartElevation
        omPoint(15) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                           dStartElevation, "")

        ' omPoint(19) and omPoint(16) continue down the N2 line; the two drops sum to the half
        ' height, so omPoint(16) ends level with the base layer's bottom, and the first drop is a
        ' rise when the exposed height is below Embedment + H1 + BaseThick.
        dStartOffset += (dCutBenchHalfHigh - datalea.Embedment - abcd.H1 - datalea.BaseThick) _
                        * abcd.N2 * datalea.dFlip
        dStartElevation -= dCutBenchHalfHigh - datalea.Embedment - abcd.H1 - datalea.BaseThick
        omPoint(19) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                               dStartElevation, "")


        dStartOffset += (datalea.Embedment + abcd.H1 + datalea.BaseThick) _
                        * abcd.N2 * datalea.dFlip
        dStartElevation -= (datalea.Embedment + abcd.H1 + datalea.BaseThick)
        omPoint(16) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                       dStartElevation, "")

        '///////// 形状集 Corridors State
        ' Add 3 RWs to the cope and slope toe
        Dim oParamColl As ParamDoubleCollection = data.oRwyState.ParamsDouble
        Dim oParam As ParamDouble

        ' Outputs go under the names registered in GetOutputParametersImplement: top level at
        ' omPoint(2) and toe level at omPoint(17).
        oParam = oParamColl.Add("cope level", omPoint(2).Elevation)
        If Not oParam Is Nothing Then
            oParam.Access = ParamAccessType.Output
        End If

        oParam = oParamColl.Add("Slope toe", omPoint(17).Elevation)
        If Not oParam Is Nothing Then
            oParam.Access = ParamAccessType.Output
        End If
        ' Height spans the top to the embedment level, exposed height plus Embedment; e.g. 0.8 +
        ' 0.7 = 1.5.
        Dim dTemp As Double = Math.Abs(omPoint(2).Elevation - omPoint(3).Elevation)

        oParam = oParamColl.Add("Height", dTemp)
        If Not oParam Is Nothing Then
            oParam.Access = ParamAccessType.Output
        End If
        Call AddLeaningLinkFill(data, datalea, omPoint, sPoint)

    End Sub

    ''' <summary>
    ''' This Leaning Retaining Walls subassembly is only valid for the Right side. 20200206
    ''' </summary>
    Private Sub AddLeaningLinkFill(ByRef data As BenchJPData, ByRef datalea As LeaningData, ByVal omPoint() As Point, ByVal sPoint As Point)

        ' Builds five closed link loops and adds each as a shape with codes 1 to 5 in order, plus
        ' two loose cut-line links; edges shared by two shapes are added as separate links.
        Dim oLinks As LinkCollection = data.oRwyState.Links
        Dim link() As Link
        '20200206 Add one part below

        ReDim link(3)
        ' Cap loop: corner, omPoint(1), omPoint(12), omPoint(13); only the top edge carries codes.
        link(0) = AddLink(oLinks, sPoint, omPoint(1), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(2), datalea.sLinkCodesArray(3), "")
        link(1) = AddLink(oLinks, omPoint(1), omPoint(12), "", "", "", "")
        link(2) = AddLink(oLinks, omPoint(12), omPoint(13), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(13), sPoint, "", "", "", "")
        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(1))

        ' Wall body: across the top, down the face to the toe and embedment point, around the step
        ' to omPoint(10) and omPoint(11), and back up the N2 side to omPoint(12).
        ReDim link(9)
        link(0) = AddLink(oLinks, omPoint(1), omPoint(2), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(2), datalea.sLinkCodesArray(3), "")
        link(1) = AddLink(oLinks, omPoint(2), omPoint(17), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(2), datalea.sLinkCodesArray(3), "")
        link(2) = AddLink(oLinks, omPoint(17), omPoint(3), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(3), omPoint(4), "", "", "", "")
        link(4) = AddLink(oLinks, omPoint(4), omPoint(5), "", "", "", "")
        link(5) = AddLink(oLinks, omPoint(5), omPoint(10), "", "", "", "")
        link(6) = AddLink(oLinks, omPoint(10), omPoint(11), "", "", "", "")
        link(7) = AddLink(oLinks, omPoint(11), omPoint(18), "", "", "", "")
        link(8) = AddLink(oLinks, omPoint(18), omPoint(12), "", "", "", "")
        link(9) = AddLink(oLinks, omPoint(12), omPoint(1), "", "", "", "")
        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(2))

        ' First backfill loop between the cap's lower edge, the mid-height points and omPoint(18).
        ReDim link(5)
        link(0) = AddLink(oLinks, omPoint(12), omPoint(13), "", "", "", "")
        link(1) = AddLink(oLinks, omPoint(13), omPoint(14), "", "", "", "")
        link(2) = AddLink(oLinks, omPoint(14), omPoint(15), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(15), omPoint(19), "", "", "", "")
        link(4) = AddLink(oLinks, omPoint(19), omPoint(18), "", "", "", "")
        link(5) = AddLink(oLinks, omPoint(18), omPoint(12), "", "", "", "")
        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(3))

        ' Second backfill loop down to the base layer; its bottom edge from omPoint(8) to
        ' omPoint(16) carries the cut-line code.
        ReDim link(6)
        link(0) = AddLink(oLinks, omPoint(18), omPoint(11), "", "", "", "")
        link(1) = AddLink(oLinks, omPoint(11), omPoint(10), "", "", "", "")
        link(2) = AddLink(oLinks, omPoint(10), omPoint(9), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(9), omPoint(8), "", "", "", "")
        link(4) = AddLink(oLinks, omPoint(8), omPoint(16), datalea.sLinkCodesArray(4), "", "", "")
        link(5) = AddLink(oLinks, omPoint(16), omPoint(19), "", "", "", "")
        link(6) = AddLink(oLinks, omPoint(19), omPoint(18), "", "", "", "")
        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(4))

        ' Base layer under the step, with its bottom edge coded as cut line.
        ReDim link(3)
        link(0) = AddLink(oLinks, omPoint(6), omPoint(7), "", "", "", "")
        link(1) = AddLink(oLinks, omPoint(7), omPoint(8), datalea.sLinkCodesArray(4), "", "", "")
        link(2) = AddLink(oLinks, omPoint(8), omPoint(9), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(9), omPoint(6), "", "", "", "")
        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(5))
        ' Cut line from the base corner through omPoint(20) to the surface hit, kept outside any
        ' shape.
        AddLink(oLinks, omPoint(7), omPoint(20), datalea.sLinkCodesArray(4), "", "", "")
        AddLink(oLinks, omPoint(20), omPoint(21), datalea.sLinkCodesArray(4), "", "", "")

    End Sub


    ''' <summary>
    ''' Draws the cut face: the wall goes in first at the start point, then slope-and-bench pairs
    ''' rise from the wall's top back corner, and the face ends on the row line at the elevation
    ''' from GetOffSetPointY.
    ''' </summary>
    Private Sub DoDrawCut(ByRef data As BenchJPData, ByRef datalea As LeaningData, _
                          ByRef bStopSlope As Boolean, _
                          ByRef BenchNum As Integer, _
                          ByRef abcd As LeaningDimension, _
                          ByRef dClaimX As Double, ByRef dClaimY As Double)
        Dim iPoints As PointCollection = data.oRwyState.Points
        Dim oPoint As Point '20200206 new code while integration Point  -->  oPoint
        Dim oEndPoint As Point
        Dim oPointArray(1) As Point

        Dim oLinks As LinkCollection = data.oRwyState.Links
        Dim i As Integer

        Dim dWidth As Double
        Dim dDepth As Double

        dWidth = 0
        dDepth = 0
        '20210131 Add
        oPoint = iPoints.Add(-data.oRwyState.CurrentSubassemblyOffset, 0 _
                                         , "")

        ' The wall row is chosen from the wall height |dClaimY|, with the largest row as fallback.
        abcd = U(UBound(U))

        For i = 1 To UBound(U)
            If Math.Abs(dClaimY) <= (U(i).H - U(i).H1 - Math.Abs(datalea.Embedment)) Then
                abcd = U(i)
                Exit For
            End If
        Next i

        '//覆工ランプ
        Call AddLeaningPointCut(data, datalea, iPoints, abcd, dClaimX, dClaimY, oPoint, oEndPoint)

        ' Add the offsets
        dWidth = oEndPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        ' Slopes start from oEndPoint, which AddLeaningPointCut sets through its ByRef argument,
        ' so that call must come first.
        dDepth = oEndPoint.Elevation

        Do While data.nBenchCount < BenchNum - 1

            '//掘削作図
            '// 掘削HmaxCut[h,B+2]
            dWidth = dWidth + (data.cCutHmax(data.nBenchCount + 2).dvalue * data.cCutSlope(data.nBenchCount + 2).dvalue) _
                                                                   * datalea.dFlip
            dDepth = dDepth + data.cCutHmax(data.nBenchCount + 2).dvalue

            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, _
                                                 dDepth, "")
            oPoint.Codes.Add(data.sPointCodesArray(4))

            ' On the first pair the newest point before this one is a wall point, so the link is
            ' tied to oEndPoint explicitly.
            If data.nBenchCount = 0 Then
                '20200206
                AddLink(oLinks, oEndPoint, iPoints(iPoints.Count - 1), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3) _
                           , datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(7))
                '20200206
            Else
                AddLink(oLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1 _
                                                                     ), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(7))
            End If

            Dim oDrainPoint As Point = Nothing
            ' A cut drain flag of exactly 1.0 adds a basin; the bench then starts from
            ' oDrainPoint.
            If data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1.0 Then
                AddBasinPoint(data, iPoints, oPoint, oDrainPoint)
            End If

            ' C & D are the next top points, E is the lowback line end pts, F is bench pts
            dWidth = dWidth + (data.cCutBenchWidth(data.nBenchCount + 2).dvalue * Math.Cos(Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue))) _
                * datalea.dFlip

            ' Bench measured along its surface as in fill, but in cut the rise lowers the
            ' elevation.
            dDepth = dDepth - (data.cCutBenchWidth(data.nBenchCount + 2).dvalue * Math.Sin(Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue)))

            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, _
                                                 dDepth, "")
            oPoint.Codes.Add(data.sPointCodesArray(5))

            If data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1.0 Then

                AddLink(oLinks, oDrainPoint, iPoints(iPoints.Count - 1), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3) _
                           , datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(7))

            Else
                AddLink(oLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1 _
                                                                 ), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(7))
            End If

            data.nBenchCount = data.nBenchCount + 1

        Loop

        If bStopSlope = True Then

            ' Final point on the row line less dRowOffset, with its elevation from GetOffSetPointY
            ' and point code 6.
            dWidth = data.Xrow - data.dRowOffset * datalea.dFlip - data.oOriginStart.Offset
            dDepth = GetOffSetPointY(data)
            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, _
                                                                dDepth, "")
            oPoint.Codes.Add(data.sPointCodesArray(6))

            ' With no pair drawn the last slope starts from oEndPoint; otherwise it starts from
            ' the point before the new one.
            If data.nBenchCount = 0 Then


                AddLink(oLinks, oEndPoint, oPoint, datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(7))

            Else

                AddLink(oLinks, iPoints(iPoints.Count - 2), oPoint, datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(7))

            End If


        Else
            ' Corner on a bench: slope element BenchNum + 1 is drawn in full before the final
            ' point.
            dWidth = dWidth + (data.cCutHmax(BenchNum + 1).dvalue * data.cCutSlope(BenchNum + 1).dvalue) _
                                                                * datalea.dFlip
            dDepth = dDepth + data.cCutHmax(BenchNum + 1).dvalue

            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, _
                                                  dDepth, "")
            oPoint.Codes.Add(data.sPointCodesArray(4))

            If data.nBenchCount = 0 Then

                AddLink(oLinks, oEndPoint, iPoints(iPoints.Count - 1 _
                       ), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(7))

            Else

                AddLink(oLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1 _
                        ), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(7))

            End If


            ' Final point as in the other branch, linked from the slope top just added.
            dWidth = data.Xrow - data.dRowOffset * datalea.dFlip - data.oOriginStart.Offset
            dDepth = GetOffSetPointY(data)

            oPoint = iPoints.Add(dWidth - data.oRwyState.CurrentSubassemblyOffset, _
                                                                dDepth, "")
            oPoint.Codes.Add(data.sPointCodesArray(6))
            AddLink(oLinks, iPoints(iPoints.Count - 2), oPoint, datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(3), datalea.sLinkCodesArray(5), datalea.sLinkCodesArray(7))

        End If

    End Sub
    ''' <summary>
    ''' This Leaning Retaining Walls subassembly is only valid for the Right side. 20200206
    ''' </summary>
    Private Sub AddLeaningPointCut(ByRef data As BenchJPData, ByRef datalea As LeaningData, _
                                    ByRef iPoints As PointCollection, _
                                    ByRef abcd As LeaningDimension, _
                                    dClaimX As Double, dClaimY As Double, _
                                    ByVal sPoint As Point, ByRef ePoint As Point)

        ' Builds the cut wall upward from the start point sPoint to height dClaimY, returns its
        ' top back corner through ePoint, writes the outputs and calls AddLeaningLinkCut; omPoint
        ' indexes 1 to 19 are used and index 0 stays empty.
        Dim dStartOffset As Double      'H鉛筆点 Start points
        Dim dStartElevation As Double   'H鉛筆点 '20200206
        Dim omPoint(19) As Point ' OP

        ' The start point becomes the wall's toe.
        sPoint.Codes.Add(datalea.sPointCodesArray(7))
        sPoint.Codes.Add(datalea.sPointCodesArray(9))

        dStartOffset = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        dStartElevation = sPoint.Elevation

        ' End points to claim corner
        Dim dBuhen, dCutBenchHalfHigh, dtempWidth As Double
        dBuhen = Math.Abs(data.Yrow) _
               - Math.Abs(dClaimY)
        ' Full height from the wall top to the base layer's bottom; the steps below use half of
        ' it.
        dCutBenchHalfHigh = (Math.Abs(dClaimY) _
                        + datalea.Embedment + abcd.H1 + datalea.BaseThick)
        ' Cap width term, 0.477 for N2 = 0.3.
        dtempWidth = (0.5 * Math.Sqrt(1.0 + (abcd.N2 * abcd.N2))) _
                                               - (0.15 * abcd.N2)

        ' Top of the face: dClaimY up and dClaimY * N1 across.
        dStartOffset += (dClaimY * abcd.N1 * datalea.dFlip)
        dStartElevation += dClaimY

        omPoint(1) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                 dStartElevation, "")
        omPoint(1).Codes.Add(datalea.sPointCodesArray(4))

        dStartOffset += (0.45 * datalea.dFlip)
        omPoint(2) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                dStartElevation, "")

        ' omPoint(19), 0.15 below omPoint(2) on the N2 line, is the cap's fourth corner.
        Dim dPointX As Double = dStartOffset - (0.15 * abcd.N2 * datalea.dFlip)
        Dim dPointY As Double = dStartElevation - 0.15
        omPoint(19) = iPoints.Add(dPointX - data.oRwyState.CurrentSubassemblyOffset, _
                                 dPointY, "")

        ' omPoint(3) closes the top, e.g. 0.45 + 0.477 = 0.927 wide for N2 = 0.3.
        dStartOffset += dtempWidth * datalea.dFlip
        '20200206 add ePoint to Offset
        omPoint(3) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                  dStartElevation, "")
        ' Returned to DoDrawCut as the start of the slopes.
        ePoint = omPoint(3)
        '20200206
        omPoint(3).Codes.Add(datalea.sPointCodesArray(2))

        dStartOffset -= (0.15 * abcd.N2 * datalea.dFlip)
        dStartElevation -= 0.15
        omPoint(4) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                   dStartElevation, "")

        ' omPoint(5) reaches half the total height below the top along the N2 line.
        dStartOffset -= ((dCutBenchHalfHigh / 2) - 0.15) * abcd.N2 * datalea.dFlip
        dStartElevation -= (dCutBenchHalfHigh / 2) - 0.15
        omPoint(5) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                        dStartElevation, "")

        ' omPoint(6) steps 0.5 * Sqrt(1 + N2^2) across from there.
        dStartOffset += 0.5 * Math.Sqrt(1.0 + (abcd.N2 * abcd.N2)) _
                                               * datalea.dFlip
        dStartElevation = dStartElevation
        omPoint(6) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                        dStartElevation, "")

        ' omPoint(7) and omPoint(8) continue down the N2 line; the drops sum to half the height,
        ' so omPoint(8) ends level with the base layer's bottom.
        dStartOffset -= (dCutBenchHalfHigh / 2 - datalea.Embedment - datalea.BaseThick - abcd.H1) _
                        * abcd.N2 * datalea.dFlip
        dStartElevation -= (dCutBenchHalfHigh / 2 - datalea.Embedment - datalea.BaseThick - abcd.H1)
        omPoint(7) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                   dStartElevation, "")

        dStartOffset -= (datalea.Embedment + datalea.BaseThick + abcd.H1) _
                        * abcd.N2 * datalea.dFlip
        dStartElevation -= (datalea.Embedment + datalea.BaseThick + abcd.H1)
        omPoint(8) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                dStartElevation, "")

        'End points to datum corner
        dStartOffset = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        ' Second chain from the toe: down Embedment along the N1 face, then B1, H1, BaseOverhang
        ' and BaseThick to the base layer's bottom corner omPoint(13).
        dStartOffset -= (datalea.Embedment * abcd.N1 * datalea.dFlip)
        dStartElevation = sPoint.Elevation
        dStartElevation -= datalea.Embedment

        omPoint(9) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                 dStartElevation, "")


        dStartOffset -= (abcd.B1 * datalea.dFlip)
        omPoint(10) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                 dStartElevation, "")

        dStartElevation -= abcd.H1
        omPoint(11) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                 dStartElevation, "")

        dStartOffset -= datalea.BaseOverhang * datalea.dFlip
        omPoint(12) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                 dStartElevation, "")

        dStartElevation -= datalea.BaseThick
        omPoint(13) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                  dStartElevation, "")

        ' Across the layer width 2 * BaseOverhang + B, then up the other side and up Embedment
        ' along the N2 line to omPoint(18).
        dStartOffset += ((datalea.BaseOverhang * 2.0) + abcd.B) * datalea.dFlip
        omPoint(14) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                 dStartElevation, "")

        dStartElevation += datalea.BaseThick
        omPoint(15) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                                 dStartElevation, "")

        dStartOffset -= datalea.BaseOverhang * datalea.dFlip
        omPoint(16) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                       dStartElevation, "")

        dStartElevation += abcd.H1
        omPoint(17) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                       dStartElevation, "")

        dStartOffset += datalea.Embedment * abcd.N2 * datalea.dFlip
        dStartElevation += datalea.Embedment
        omPoint(18) = iPoints.Add(dStartOffset - data.oRwyState.CurrentSubassemblyOffset, _
                       dStartElevation, "")

        '///////// 形状集 Corridors State
        ' Add 3 RWs to the cope and slope toe
        Dim oParamColl As ParamDoubleCollection = data.oRwyState.ParamsDouble
        Dim oParam As ParamDouble

        ' Outputs: top at omPoint(1), toe at the start point, and height from the top to the
        ' embedment level, dClaimY + Embedment.
        oParam = oParamColl.Add("cope level", omPoint(1).Elevation)
        If Not oParam Is Nothing Then
            oParam.Access = ParamAccessType.Output
        End If

        oParam = oParamColl.Add("Slope toe", sPoint.Elevation)
        If Not oParam Is Nothing Then
            oParam.Access = ParamAccessType.Output
        End If

        Dim dTemp As Double = Math.Abs(omPoint(1).Elevation - omPoint(9).Elevation)

        oParam = oParamColl.Add("Height", dTemp)
        If Not oParam Is Nothing Then
            oParam.Access = ParamAccessType.Output
        End If
        Call AddLeaningLinkCut(data, datalea, omPoint, sPoint)

    End Sub

    ''' <summary>
    ''' This Leaning Retaining Walls subassembly is only valid for the Right side. 20200206
    ''' </summary>
    Private Sub AddLeaningLinkCut(ByRef data As BenchJPData, ByRef datalea As LeaningData, _
                                  ByVal omPoint() As Point, ByVal sPoint As Point)

        ' Five closed link loops added as shapes with codes 1 to 5, in the same order as the fill
        ' builder; edges shared by two shapes are added as separate links.
        Dim oLinks As LinkCollection = data.oRwyState.Links
        Dim link() As Link


        ' Cap loop omPoint(2), omPoint(3), omPoint(4), omPoint(19); only the top edge is coded.
        ReDim link(3)
        link(0) = AddLink(oLinks, omPoint(2), omPoint(3), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(2), datalea.sLinkCodesArray(3), "")

        link(1) = AddLink(oLinks, omPoint(3), omPoint(4), "", "", "", "")
        link(2) = AddLink(oLinks, omPoint(4), omPoint(19), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(19), omPoint(2), "", "", "", "")
        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(1))

        ' Wall body: from the toe up the face, across the top, down the N2 side to omPoint(18),
        ' around the step to the embedment point and back to the toe.
        ReDim link(9)
        link(0) = AddLink(oLinks, sPoint, omPoint(1), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(2), datalea.sLinkCodesArray(3), "")
        link(1) = AddLink(oLinks, omPoint(1), omPoint(2), datalea.sLinkCodesArray(1), datalea.sLinkCodesArray(2), datalea.sLinkCodesArray(3), "")
        link(2) = AddLink(oLinks, omPoint(2), omPoint(19), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(19), omPoint(18), "", "", "", "")
        link(4) = AddLink(oLinks, omPoint(18), omPoint(17), "", "", "", "")
        link(5) = AddLink(oLinks, omPoint(17), omPoint(16), "", "", "", "")
        link(6) = AddLink(oLinks, omPoint(16), omPoint(11), "", "", "", "")
        link(7) = AddLink(oLinks, omPoint(11), omPoint(10), "", "", "", "")
        link(8) = AddLink(oLinks, omPoint(10), omPoint(9), "", "", "", "")
        link(9) = AddLink(oLinks, omPoint(9), sPoint, "", "", "", "")

        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(2))

        ' Backfill between the cap's lower edge, the mid-height points and omPoint(18).
        ReDim link(5)
        link(0) = AddLink(oLinks, omPoint(4), omPoint(5), "", "", "", "")
        link(1) = AddLink(oLinks, omPoint(5), omPoint(6), "", "", "", "")
        link(2) = AddLink(oLinks, omPoint(6), omPoint(7), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(7), omPoint(18), "", "", "", "")
        link(4) = AddLink(oLinks, omPoint(18), omPoint(19), "", "", "", "")
        link(5) = AddLink(oLinks, omPoint(19), omPoint(4), "", "", "", "")
        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(3))

        ' Lower backfill down to the base layer; only its first edge, omPoint(7) to omPoint(8), is
        ' coded, with link code 3.
        ReDim link(6)
        link(0) = AddLink(oLinks, omPoint(7), omPoint(8), datalea.sLinkCodesArray(3), "", "", "")
        link(1) = AddLink(oLinks, omPoint(8), omPoint(14), "", "", "", "")
        link(2) = AddLink(oLinks, omPoint(14), omPoint(15), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(15), omPoint(16), "", "", "", "")
        link(4) = AddLink(oLinks, omPoint(16), omPoint(17), "", "", "", "")
        link(5) = AddLink(oLinks, omPoint(17), omPoint(18), "", "", "", "")
        link(6) = AddLink(oLinks, omPoint(18), omPoint(7), "", "", "", "")
        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(4))

        ' Base layer, traversed through omPoint(15), omPoint(14), omPoint(13) and omPoint(12).
        ReDim link(3)
        link(0) = AddLink(oLinks, omPoint(15), omPoint(14), "", "", "", "")
        link(1) = AddLink(oLinks, omPoint(14), omPoint(13), "", "", "", "")
        link(2) = AddLink(oLinks, omPoint(13), omPoint(12), "", "", "", "")
        link(3) = AddLink(oLinks, omPoint(12), omPoint(15), "", "", "", "")
        data.oRwyState.Shapes.Add(link, datalea.sShapeCodesArray(5))

    End Sub

    ''' <summary>
    ''' AB:邸内ブロック擁壁種別一覧
    ''' </summary>
    Private Sub LeaningType_FillCodesFromTable(ByRef sPointCodeArray() As String, _
                                               ByRef sLinkCodeArray() As String, _
                                               ByRef sShapeCodeArray As Object)

        ' The shared code structure is filled once, guarded by its flag; later calls only copy
        ' from it.
        If CodesSpecific.g_AllCodes.g_bCodesStructureFilled = False Then Call FillCodeStructure()

        ' Point, link and shape slots start at 1; slot 0 of each array is not written.
        sPointCodeArray(1) = g_AllCodes.g_sRW.sCode
        sPointCodeArray(2) = g_AllCodes.g_sRW_In.sCode
        sPointCodeArray(3) = g_AllCodes.g_sRW_Edge.sCode
        sPointCodeArray(4) = g_AllCodes.g_sRW_Out.sCode
        sPointCodeArray(5) = g_AllCodes.g_sJN.sCode
        sPointCodeArray(6) = g_AllCodes.g_sJW.sCode
        sPointCodeArray(7) = g_AllCodes.g_sRW_Edge_OUT.sCode
        sPointCodeArray(8) = g_AllCodes.g_sRW_Edge_IN.sCode
        sPointCodeArray(9) = g_AllCodes.g_sSlope_toe.sCode

        sLinkCodeArray(1) = g_AllCodes.g_sTop.sCode
        sLinkCodeArray(2) = g_AllCodes.g_sRW.sCode
        sLinkCodeArray(3) = g_AllCodes.g_sDatum.sCode
        sLinkCodeArray(4) = g_AllCodes.g_sCut_Line.sCode
        sLinkCodeArray(5) = g_AllCodes.g_sDaylight.sCode
        sLinkCodeArray(6) = g_AllCodes.g_sDaylight_Fill.sCode
        sLinkCodeArray(7) = g_AllCodes.g_sDaylight_Cut.sCode

        ' The shape array parameter is typed Object, so these writes index it late-bound.
        sShapeCodeArray(1) = g_AllCodes.g_sTop_Con.sCode
        sShapeCodeArray(2) = g_AllCodes.g_sConcret.sCode
        sShapeCodeArray(3) = g_AllCodes.g_sBackfilling1.sCode
        sShapeCodeArray(4) = g_AllCodes.g_sBackfilling2.sCode
        sShapeCodeArray(5) = g_AllCodes.g_sCobbel.sCode

    End Sub

    ''' <summary>
    ''' Resizes U to the row count of table iNo and fills rows from 1; row 0 stays zero. In each
    ''' table H rises by 0.5 from 2.0 and H1 by 0.05, so the fit limit rises by 0.45 per row and
    ''' first-match searches pick the smallest fitting wall. The parameter shadows the field, and
    ''' DrawImplement passes the field by reference, so the ReDim replaces the field's array; a
    ''' number outside 0 to 9 leaves U unchanged.
    ''' </summary>
    Public Sub FillDimensionTable(ByVal iNo As Int64, _
                                   ByRef U() As LeaningDimension)
        If iNo = 0 Then
            ' ReDim without Preserve discards any previous table; table 0 has one row, which with
            ' Embedment 0.7 fits heights up to 0.8.
            ReDim U(1)
            U(1).N1 = 0.35
            U(1).N2 = 0.3
            U(1).H = 2.0
            U(1).B = 0.95
            U(1).H1 = 0.5
            U(1).B1 = 0.425
        ElseIf iNo = 1 Then
            'A型
            ReDim U(3)
            ' Table 1: N1 0.4 and N2 0.35 in three rows; with Embedment 0.7 the limits are 0.8,
            ' 1.25 and 1.7.
            U(1).N1 = 0.4
            U(1).N2 = 0.35
            U(1).H = 2.0
            U(1).B = 0.95
            U(1).H1 = 0.5
            U(1).B1 = 0.425
            U(2).N1 = 0.4
            U(2).N2 = 0.35
            U(2).H = 2.5
            U(2).B = 1.0
            U(2).H1 = 0.55
            U(2).B1 = 0.453

            U(3).N1 = 0.4
            U(3).N2 = 0.35
            U(3).H = 3.0
            U(3).B = 1.1
            U(3).H1 = 0.6
            U(3).B1 = 0.53
        ElseIf iNo = 2 Then
            'B型
            ReDim U(5)
            ' Table 2: five rows up to H 4.0; the top row fits heights up to 4.0 - 0.7 - 0.7 = 2.6
            ' with the default Embedment.
            U(1).N1 = 0.4
            U(1).N2 = 0.3
            U(1).H = 2.0
            U(1).B = 1.0
            U(1).H1 = 0.5
            U(1).B1 = 0.4
            U(2).N1 = 0.4
            U(2).N2 = 0.3
            U(2).H = 2.5
            U(2).B = 1.1
            U(2).H1 = 0.55
            U(2).B1 = 0.455

            U(3).N1 = 0.4
            U(3).N2 = 0.3
            U(3).H = 3.0
            U(3).B = 1.2
            U(3).H1 = 0.6
            U(3).B1 = 0.51

            U(4).N1 = 0.4
            U(4).N2 = 0.3
            U(4).H = 3.5
            U(4).B = 1.3
            U(4).H1 = 0.65
            U(4).B1 = 0.565

            U(5).N1 = 0.4
            U(5).N2 = 0.3
            U(5).H = 4.0
            U(5).B = 1.4
            U(5).H1 = 0.7
            U(5).B1 = 0.62
        ElseIf iNo = 3 Then
            'C型
            ReDim U(7)
            ' Table 3: seven rows up to H 5.0; the top row fits up to 5.0 - 0.8 - 0.7 = 3.5.
            U(1).N1 = 0.45
            U(1).N2 = 0.35
            U(1).H = 2.0
            U(1).B = 1.0
            U(1).H1 = 0.5
            U(1).B1 = 0.4
            U(2).N1 = 0.45
            U(2).N2 = 0.35
            U(2).H = 2.5
            U(2).B = 1.1
            U(2).H1 = 0.55
            U(2).B1 = 0.455

            U(3).N1 = 0.45
            U(3).N2 = 0.35
            U(3).H = 3.0
            U(3).B = 1.2
            U(3).H1 = 0.6
            U(3).B1 = 0.51

            U(4).N1 = 0.45
            U(4).N2 = 0.35
            U(4).H = 3.5
            U(4).B = 1.3
            U(4).H1 = 0.65
            U(4).B1 = 0.565

            U(5).N1 = 0.45
            U(5).N2 = 0.35
            U(5).H = 4.0
            U(5).B = 1.4
            U(5).H1 = 0.7
            U(5).B1 = 0.62

            U(6).N1 = 0.45
            U(6).N2 = 0.35
            U(6).H = 4.5
            U(6).B = 1.5
            U(6).H1 = 0.75
            U(6).B1 = 0.675

            U(7).N1 = 0.45
            U(7).N2 = 0.35
            U(7).H = 5.0
            U(7).B = 1.7
            U(7).H1 = 0.8
            U(7).B1 = 0.83
        ElseIf iNo = 4 Then
            'D型
            ReDim U(9)
            ' Table 4: nine rows up to H 6.0; the top row fits up to 6.0 - 0.9 - 0.7 = 4.4.
            U(1).N1 = 0.45
            U(1).N2 = 0.3
            U(1).H = 2.0
            U(1).B = 1.1
            U(1).H1 = 0.5
            U(1).B1 = 0.425

            U(2).N1 = 0.45
            U(2).N2 = 0.3
            U(2).H = 2.5
            U(2).B = 1.2
            U(2).H1 = 0.55
            U(2).B1 = 0.458

            U(3).N1 = 0.45
            U(3).N2 = 0.3
            U(3).H = 3.0
            U(3).B = 1.35
            U(3).H1 = 0.6
            U(3).B1 = 0.54

            U(4).N1 = 0.45
            U(4).N2 = 0.3
            U(4).H = 3.5
            U(4).B = 1.45
            U(4).H1 = 0.65
            U(4).B1 = 0.573

            U(5).N1 = 0.45
            U(5).N2 = 0.3
            U(5).H = 4.0
            U(5).B = 1.55
            U(5).H1 = 0.7
            U(5).B1 = 0.605

            U(6).N1 = 0.45
            U(6).N2 = 0.3
            U(6).H = 4.5
            U(6).B = 1.7
            U(6).H1 = 0.75
            U(6).B1 = 0.688

            U(7).N1 = 0.45
            U(7).N2 = 0.3
            U(7).H = 5.0
            U(7).B = 1.8
            U(7).H1 = 0.8
            U(7).B1 = 0.72

            U(8).N1 = 0.45
            U(8).N2 = 0.3
            U(8).H = 5.5
            U(8).B = 1.9
            U(8).H1 = 0.85
            U(8).B1 = 0.753

            U(9).N1 = 0.45
            U(9).N2 = 0.3
            U(9).H = 6.0
            U(9).B = 2.2
            U(9).H1 = 0.9
            U(9).B1 = 0.985
        ElseIf iNo = 5 Then
            'E型
            ReDim U(11)
            ' Table 5: eleven rows up to H 7.0; the top row fits up to 7.0 - 1.0 - 0.7 = 5.3.
            U(1).N1 = 0.5
            U(1).N2 = 0.35
            U(1).H = 2.0
            U(1).B = 1.1
            U(1).H1 = 0.5
            U(1).B1 = 0.425

            U(2).N1 = 0.5
            U(2).N2 = 0.35
            U(2).H = 2.5
            U(2).B = 1.2
            U(2).H1 = 0.55
            U(2).B1 = 0.458

            U(3).N1 = 0.5
            U(3).N2 = 0.35
            U(3).H = 3.0
            U(3).B = 1.35
            U(3).H1 = 0.6
            U(3).B1 = 0.54

            U(4).N1 = 0.5
            U(4).N2 = 0.35
            U(4).H = 3.5
            U(4).B = 1.45
            U(4).H1 = 0.65
            U(4).B1 = 0.573

            U(5).N1 = 0.5
            U(5).N2 = 0.35
            U(5).H = 4.0
            U(5).B = 1.55
            U(5).H1 = 0.7
            U(5).B1 = 0.605

            U(6).N1 = 0.5
            U(6).N2 = 0.35
            U(6).H = 4.5
            U(6).B = 1.7
            U(6).H1 = 0.75
            U(6).B1 = 0.688

            U(7).N1 = 0.5
            U(7).N2 = 0.35
            U(7).H = 5.0
            U(7).B = 1.8
            U(7).H1 = 0.8
            U(7).B1 = 0.72

            U(8).N1 = 0.5
            U(8).N2 = 0.35
            U(8).H = 5.5
            U(8).B = 1.9
            U(8).H1 = 0.85
            U(8).B1 = 0.753

            U(9).N1 = 0.5
            U(9).N2 = 0.35
            U(9).H = 6.0
            U(9).B = 2.05
            U(9).H1 = 0.9
            U(9).B1 = 0.835

            U(10).N1 = 0.5
            U(10).N2 = 0.35
            U(10).H = 6.5
            U(10).B = 2.15
            U(10).H1 = 0.95
            U(10).B1 = 0.868

            U(11).N1 = 0.5
            U(11).N2 = 0.35
            U(11).H = 7.0
            U(11).B = 2.25
            U(11).H1 = 1.0
            U(11).B1 = 0.9
        ElseIf iNo = 6 Then
            'F型
            ReDim U(13)
            ' Table 6: thirteen rows up to H 8.0; the top row fits up to 8.0 - 1.1 - 0.7 = 6.2.
            U(1).N1 = 0.5
            U(1).N2 = 0.3
            U(1).H = 2.0
            U(1).B = 1.15
            U(1).H1 = 0.5
            U(1).B1 = 0.4

            U(2).N1 = 0.5
            U(2).N2 = 0.3
            U(2).H = 2.5
            U(2).B = 1.3
            U(2).H1 = 0.55
            U(2).B1 = 0.46

            U(3).N1 = 0.5
            U(3).N2 = 0.3
            U(3).H = 3.0
            U(3).B = 1.45
            U(3).H1 = 0.6
            U(3).B1 = 0.52

            U(4).N1 = 0.5
            U(4).N2 = 0.3
            U(4).H = 3.5
            U(4).B = 1.6
            U(4).H1 = 0.65
            U(4).B1 = 0.58

            U(5).N1 = 0.5
            U(5).N2 = 0.3
            U(5).H = 4.0
            U(5).B = 1.75
            U(5).H1 = 0.7
            U(5).B1 = 0.64

            U(6).N1 = 0.5
            U(6).N2 = 0.3
            U(6).H = 4.5
            U(6).B = 1.85
            U(6).H1 = 0.75
            U(6).B1 = 0.65

            U(7).N1 = 0.5
            U(7).N2 = 0.3
            U(7).H = 5.0
            U(7).B = 2.0
            U(7).H1 = 0.8
            U(7).B1 = 0.71

            U(8).N1 = 0.5
            U(8).N2 = 0.3
            U(8).H = 5.5
            U(8).B = 2.15
            U(8).H1 = 0.85
            U(8).B1 = 0.77

            U(9).N1 = 0.5
            U(9).N2 = 0.3
            U(9).H = 6.0
            U(9).B = 2.3
            U(9).H1 = 0.9
            U(9).B1 = 0.83

            U(10).N1 = 0.5
            U(10).N2 = 0.3
            U(10).H = 6.5
            U(10).B = 2.45
            U(10).H1 = 0.95
            U(10).B1 = 0.89

            U(11).N1 = 0.5
            U(11).N2 = 0.3
            U(11).H = 7.0
            U(11).B = 2.55
            U(11).H1 = 1.0
            U(11).B1 = 0.9

            U(12).N1 = 0.5
            U(12).N2 = 0.3
            U(12).H = 7.5
            U(12).B = 2.7
            U(12).H1 = 1.05
            U(12).B1 = 0.96

            U(13).N1 = 0.5
            U(13).N2 = 0.3
            U(13).H = 8.0
            U(13).B = 2.85
            U(13).H1 = 1.1
            U(13).B1 = 1.02
        ElseIf iNo = 7 Then
            'G型
            ReDim U(1)

            ' Table 7: a single row with the same H and H1 as table 0 but N1 0.45 and B 1.1.
            U(1).N1 = 0.45
            U(1).N2 = 0.3
            U(1).H = 2.0
            U(1).B = 1.1
            U(1).H1 = 0.5
            U(1).B1 = 0.425
        ElseIf iNo = 8 Then
            'H型
            ReDim U(3)

            ' Table 8: three rows with N2 0.4, the steepest back run of any table.
            U(1).N1 = 0.5
            U(1).N2 = 0.4
            U(1).H = 2.0
            U(1).B = 1.0
            U(1).H1 = 0.5
            U(1).B1 = 0.4

            U(2).N1 = 0.5
            U(2).N2 = 0.4
            U(2).H = 2.5
            U(2).B = 1.1
            U(2).H1 = 0.55
            U(2).B1 = 0.455

            U(3).N1 = 0.5
            U(3).N2 = 0.4
            U(3).H = 3.0
            U(3).B = 1.25
            U(3).H1 = 0.6
            U(3).B1 = 0.56
        ElseIf iNo = 9 Then
            'I型
            ReDim U(5)

            ' Table 9: five rows with N2 0.25, giving a cap width term of 0.5 * Sqrt(1.0625) -
            ' 0.0375 = 0.478.
            U(1).N1 = 0.5
            U(1).N2 = 0.25
            U(1).H = 2.0
            U(1).B = 1.25
            U(1).H1 = 0.5
            U(1).B1 = 0.425

            U(2).N1 = 0.5
            U(2).N2 = 0.25
            U(2).H = 2.5
            U(2).B = 1.4
            U(2).H1 = 0.55
            U(2).B1 = 0.463

            U(3).N1 = 0.5
            U(3).N2 = 0.25
            U(3).H = 3.0
            U(3).B = 1.55
            U(3).H1 = 0.6
            U(3).B1 = 0.5

            U(4).N1 = 0.5
            U(4).N2 = 0.25
            U(4).H = 3.5
            U(4).B = 1.75
            U(4).H1 = 0.65
            U(4).B1 = 0.588

            U(5).N1 = 0.5
            U(5).N2 = 0.25
            U(5).H = 4.0
            U(5).B = 1.9
            U(5).H1 = 0.7
            U(5).B1 = 0.625
        End If
    End Sub

End Class
