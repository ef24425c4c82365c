' Builds a layered wall cross-section for a Civil 3D corridor on the side chosen by the Side
' parameter, made of several coded shapes. DrawImplement reads and checks the inputs, fills the
' dimension table U and the point, link and shape code arrays, then either draws a fixed outline
' in layout mode or dispatches to the fill or cut path. Each path walks the benched slope bench by
' bench until the wall fits against the limit given by data.Xrow and data.dRowOffset. It then
' works out where the wall meets the slope and draws the slope points and links. The
' AddMasonryPoint methods add the wall outline and write the cope level, slope toe and height
' outputs, and the AddMasonryLink methods close those points into shapes.
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

''' <summary>
''' Per-draw input lives in a fresh MasonryData created inside DrawImplement; the only instance
''' state is the table U, which SetMasonryDimension rewrites on every draw before any lookup.
''' </summary>
Public Class BlockMasonry
    Inherits SATemplate


    ''' <summary>
    ''' These defaults serve twice: when a parameter cannot be read in DrawImplement, and when a
    ''' read length or slope is negative. Side 0 is the unmirrored direction, because only Side 1
    ''' sets dFlip to -1.
    ''' </summary>
    Private Const c_nSideDefault As Integer = 0
    Private Const c_dblFrontSlopeDefault As Double = 0.5
    Private Const c_dblEmbedmentDefault As Double = 0.3
    Private Const c_dblBaseOverhangDefault As Double = 0.1
    ''' <summary>
    ''' Declared Double but stored in the Integer InnerMaterial field and registered through
    ''' ParamsLong; the value 1 selects material index 1 of U, one of the two material columns
    ''' SetMasonryDimension fills.
    ''' </summary>
    Private Const c_nInnerMaterialDefault As Double = 1
    Private Const c_dblEmbedmentSlopeDefault As Double = 0.5
    Private Const c_dblEmbedmentOffsetDefault As Double = 0.3

    ''' <summary>
    ''' Carries the parameter values, the mirroring sign and the code strings through every drawing
    ''' method; only DrawImplement and BlockMasonry_FillCodesFromTable write to it, although it is
    ''' passed ByRef.
    ''' </summary>
    Private Class MasonryData
        Public nSide As Integer
        Public FrontSlope As Double
        Public Embedment As Double
        Public BaseOverhang As Double
        Public InnerMaterial As Integer
        Public EmbedmentSlope As Double
        Public EmbedmentOffset As Double
        ''' <summary>
        ''' Sign applied to every horizontal step: -1 for Side 1 and 1 for any other value, so one
        ''' set of formulas draws both mirrored sides.
        ''' </summary>
        Public dFlip As Double

        ''' <summary>
        ''' Sized to index 9 and 7 but filled from index 1 by BlockMasonry_FillCodesFromTable, so
        ''' element 0 stays Nothing and all code lookups use 1-based slots.
        ''' </summary>
        Public sPointCodesArray(9) As String
        Public sLinkCodesArray(7) As String
        Public sShapeCodesArray(7) As String

    End Class


    ''' <summary>
    ''' Table values for one wall size. The drawing code sums a, B and c, divides by 1000 and
    ''' multiplies by Sqrt(1 + FrontSlope^2) to get horizontal widths, and tests B = 100 to pick the
    ''' footing profile.
    ''' </summary>
    Public Structure MasonryDimension
        Public a As Double
        Public B As Double
        Public c As Double
        Public d As Double
    End Structure


    ''' <summary>
    ''' Indexed (height band 1 to 9, InnerMaterial 1 to 2, FrontSlope index 1 to 3).
    ''' SetMasonryDimension fills only those ranges, so every entry with a zero index keeps all
    ''' fields at zero. Locals named U in the drawing methods hide this field, which is why the
    ''' lookups write Me.U.
    ''' </summary>
    Private U(9, 2, 3) As MasonryDimension


    ''' <summary>
    ''' Only delegates to the base class; this subassembly registers no logical names of its own.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        On Error GoTo ErrorHandler

        Return

ErrorHandler:
        RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Registers the seven inputs with their defaults. The names must match the strings
    ''' DrawImplement reads, since a failed read there falls back to the same constants.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        On Error GoTo ErrorHandler

        Dim iParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim iParamsDbl As ParamDoubleCollection = corridorState.ParamsDouble

        iParamsLong.Add("Side", c_nSideDefault)
        iParamsDbl.Add("FrontSlope", c_dblFrontSlopeDefault)
        iParamsDbl.Add("Embedment", c_dblEmbedmentDefault)
        iParamsDbl.Add("BaseOverhang", c_dblBaseOverhangDefault)
        iParamsLong.Add("InnerMaterial", c_nInnerMaterialDefault)
        iParamsDbl.Add("EmbedmentSlope", c_dblEmbedmentSlopeDefault)
        iParamsDbl.Add("EmbedmentOffset", c_dblEmbedmentOffsetDefault)

        Return


ErrorHandler:
        RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Declares the three outputs with a placeholder of 0. AddMasonryPointFill and
    ''' AddMasonryPointCut add them again under the same names with computed values, so all three
    ''' strings must stay in step.
    ''' </summary>
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)

        On Error GoTo ErrorHandler

        Dim oParamsDbl As ParamDoubleCollection = corridorState.ParamsDouble

        Dim oParamDbl As ParamDouble = oParamsDbl.Add("cope level", 0)
        If Not oParamDbl Is Nothing Then
            oParamDbl.Access = ParamAccessType.Output
        End If

        oParamDbl = oParamsDbl.Add("Slope toe", 0)
        If Not oParamDbl Is Nothing Then
            oParamDbl.Access = ParamAccessType.Output
        End If

        oParamDbl = oParamsDbl.Add("Height", 0)
        If Not oParamDbl Is Nothing Then
            oParamDbl.Access = ParamAccessType.Output
        End If

        Return

ErrorHandler:
        RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Reads the inputs into a fresh MasonryData, validates them, loads the table and codes, then
    ''' dispatches on corridor mode. Any exception from the whole sequence, including one raised
    ''' deep in the drawing methods, ends in the outer Catch and is recorded instead of thrown.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        Try
            Dim data As BenchJPData = New BenchJPData()
            Dim dataman As MasonryData = New MasonryData()

            ' data starts out wired to corridorState so that layout mode can draw through
            ' data.oRwyState.
            data.oRwyState = corridorState
            data.iParamsLong = data.oRwyState.ParamsLong
            data.iParamsDouble = data.oRwyState.ParamsDouble
            data.iParamsBool = data.oRwyState.ParamsBool

            ' Each read has its own Try, so a missing or unreadable parameter falls back to its
            ' default without skipping the reads after it.
            Try
                dataman.nSide = data.iParamsLong.Value("Side")
            Catch ex As Exception
                dataman.nSide = c_nSideDefault
            End Try

            ' Example: Side 1 gives dFlip -1, so the layout point at 0.5 lands at -0.5; Side 0, 2
            ' or any other value keeps 1.
            dataman.dFlip = 1.0
            If dataman.nSide = 1 Then dataman.dFlip = -1.0

            Try
                dataman.FrontSlope = data.iParamsDouble.Value("FrontSlope")
            Catch ex As Exception
                dataman.FrontSlope = c_dblFrontSlopeDefault
            End Try

            Try
                dataman.Embedment = data.iParamsDouble.Value("Embedment")
            Catch ex As Exception
                dataman.Embedment = c_dblEmbedmentDefault
            End Try

            Try
                dataman.BaseOverhang = data.iParamsDouble.Value("BaseOverhang")
            Catch ex As Exception
                dataman.BaseOverhang = c_dblBaseOverhangDefault
            End Try

            Try
                dataman.InnerMaterial = data.iParamsLong.Value("InnerMaterial")
            Catch ex As Exception
                dataman.InnerMaterial = c_nInnerMaterialDefault
            End Try

            Try
                dataman.EmbedmentSlope = data.iParamsDouble.Value("EmbedmentSlope")
            Catch ex As Exception
                dataman.EmbedmentSlope = c_dblEmbedmentSlopeDefault
            End Try

            Try
                dataman.EmbedmentOffset = data.iParamsDouble.Value("EmbedmentOffset")
            Catch ex As Exception
                dataman.EmbedmentOffset = c_dblEmbedmentOffsetDefault
            End Try

            ' Negative lengths and slopes are logged and replaced by their defaults. Zero still
            ' passes, and FrontSlope and InnerMaterial get no check here. An EmbedmentSlope of
            ' zero later makes 1 / EmbedmentSlope positive infinity under .NET floating-point
            ' rules.
            If dataman.Embedment < 0 Then
                RecordError(vbObjectError + 20, "Embedment", "BlockMasonry")
                dataman.Embedment = c_dblEmbedmentDefault
            End If
            If dataman.BaseOverhang < 0 Then
                RecordError(vbObjectError + 20, "BaseOverhang", "BlockMasonry")
                dataman.BaseOverhang = c_dblBaseOverhangDefault
            End If
            If dataman.EmbedmentSlope < 0 Then
                RecordError(vbObjectError + 20, "EmbedmentSlope", "BlockMasonry")
                dataman.EmbedmentSlope = c_dblEmbedmentSlopeDefault
            End If
            If dataman.EmbedmentOffset < 0 Then
                RecordError(vbObjectError + 20, "EmbedmentOffset", "BlockMasonry")
                dataman.EmbedmentOffset = c_dblEmbedmentOffsetDefault
            End If

            ' Must run before the fill or cut search, which reads Me.U; it writes the same values
            ' on every draw.
            SetMasonryDimension()

            ' Must run before any drawing, because every Codes.Add call in this class reads these
            ' arrays by slot number.
            BlockMasonry_FillCodesFromTable(dataman.sPointCodesArray, dataman.sLinkCodesArray, dataman.sShapeCodesArray)

            ' Layout mode draws only a fixed outline: no table lookup, no bench search and no
            ' surface intersection.
            If data.oRwyState.Mode = CorridorMode.Layout Then
                DoLayoutMode(data, dataman)
                Exit Sub
            Else

                ' From here on data is a new BenchJPData, so the side check and the fill or cut
                ' paths read that object's own state.
                data = New BenchJPData()
                ' And binds tighter than Or in VB, so this reads: (Side 0 and looking right, or
                ' Side 1 and not looking right) and a wall is needed. Side values other than 0 and
                ' 1 never draw. And and Or do not short-circuit here, but each operand is a plain
                ' comparison.
                If (dataman.nSide = 0 And data.bLookRight = True Or dataman.nSide = 1 And data.bLookRight = False) And data.bNeedRetainingWall = True Then
                    DoBlockMasonry(data, dataman)
                End If


            End If

        Catch ex As Exception
            ' VB sets Err when a Catch block runs, so the exception's number, description and
            ' source reach RecordError.
            RecordError(Err.Number, Err.Description, Err.Source)
        End Try


    End Sub

    ''' <summary>
    ''' Draws a fixed four-point outline at (0, 0), (0.5, 0), (1.5, -3) and (1.0, -3) before
    ''' mirroring by dFlip. It is closed by four links but not turned into a shape.
    ''' </summary>
    Private Sub DoLayoutMode(ByRef data As BenchJPData, ByRef dataman As MasonryData)


        Dim iPoints As PointCollection
        iPoints = data.oRwyState.Points
        Dim X As Double = 0.0
        Dim Y As Double = 0.0
        Dim Point As Point
        Point = iPoints.Add(X, Y)
        ' Codes come from dataman: slot 2 on the origin point and slots 7 and 9 on the second
        ' point. Only the first link is coded.
        Point.Codes.Add(dataman.sPointCodesArray(2))
        X = 0.0 + 0.5 * dataman.dFlip
        Y = 0.0
        Dim Point1 As Point
        Point1 = iPoints.Add(X, Y)
        Point1.Codes.Add(dataman.sPointCodesArray(7))
        Point1.Codes.Add(dataman.sPointCodesArray(9))
        X = 0.0 + 1.5 * dataman.dFlip
        Y = -3.0
        Dim Point2 As Point
        Point2 = iPoints.Add(X, Y)
        X = 0.0 + 1.0 * dataman.dFlip
        Y = -3.0
        Dim Point3 As Point
        Point3 = iPoints.Add(X, Y)

        Dim iLinks As LinkCollection
        iLinks = data.oRwyState.Links
        Dim InputPoint(1) As Point
        Dim laLink(3) As Link
        InputPoint(0) = Point
        InputPoint(1) = Point1
        ' Each link is built from the two-element InputPoint array, which is overwritten between
        ' calls; the last link returns to Point to close the outline.
        laLink(0) = iLinks.Add(InputPoint)
        laLink(0).Codes.Add(dataman.sLinkCodesArray(1))
        laLink(0).Codes.Add(dataman.sLinkCodesArray(2))
        laLink(0).Codes.Add(dataman.sLinkCodesArray(3))
        InputPoint(0) = Point1
        InputPoint(1) = Point2
        laLink(1) = iLinks.Add(InputPoint)
        InputPoint(0) = Point2
        InputPoint(1) = Point3
        laLink(2) = iLinks.Add(InputPoint)
        InputPoint(0) = Point3
        InputPoint(1) = Point
        laLink(3) = iLinks.Add(InputPoint)

    End Sub


    ''' <summary>
    ''' Branches on data.bFillSituation: the fill path benches downward from the origin, and the cut
    ''' path benches upward.
    ''' </summary>
    Private Sub DoBlockMasonry(ByVal data As BenchJPData, ByRef dataman As MasonryData)
        If data.bFillSituation = True Then
            DoBlockMasonryFill(data, dataman)
        Else
            DoBlockMasonryCut(data, dataman)
        End If

    End Sub


    ''' <summary>
    ''' Finds the bench segment where the wall meets the fill slope, computes the meeting point
    ''' (dClaimX, dClaimY) and passes it to DoDrawFill. Each pass of the search runs two tests, one
    ''' at the foot of the bench's slope segment and one at the end of its bench, and stops at the
    ''' first that fits.
    ''' </summary>
    Private Sub DoBlockMasonryFill(ByVal data As BenchJPData, ByRef dataman As MasonryData)

        ' bLookRight on data is set from Side for the rest of this path.
        If dataman.nSide = 0 Then
            data.bLookRight = True
        Else
            data.bLookRight = False

        End If
        ' oOriginStart and oOrigin get the same station, offset and elevation. The offsets exclude
        ' the subassembly's own offset, matching the X - CurrentSubassemblyOffset convention used
        ' when points are added.
        data.oOriginStart.Station = data.oRwyState.CurrentStation
        data.oOriginStart.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOriginStart.Elevation = data.oRwyState.CurrentElevation

        data.oOrigin.Station = data.oRwyState.CurrentStation
        data.oOrigin.Offset = data.oRwyState.CurrentOffset - data.oRwyState.CurrentSubassemblyOffset
        data.oOrigin.Elevation = data.oRwyState.CurrentElevation

        Dim X As Double
        Dim Y As Double
        Dim TotalHmax As Double
        Dim TotalWidth As Double
        TotalWidth = 0.0
        TotalHmax = 0.0
        Dim U As MasonryDimension
        Dim AddU As MasonryDimension
        Dim dClaimX As Double
        Dim dClaimY As Double
        Dim bFirstSlope As Boolean = False
        Dim bSecondSlope As Boolean = False

        Dim i As Integer
        Dim j As Integer
        Dim nBenchNum As Integer
        Dim K As Double
        Dim H As Double

        ' Searches at most nFillMaxBenchs benches; the extra pass only raises the warning and
        ' leaves without drawing when no bench fitted. With nFillMaxBenchs = 0 the first pass
        ' warns at once.
        For nBenchNum = 1 To data.nFillMaxBenchs + 1
            If nBenchNum = (data.nFillMaxBenchs + 1) Then
                RecordWarning(data.oRwyState, vbObjectError + 5, "Maximum number of benches reached", True)
                Exit Sub
            End If
            j = 1
            TotalWidth = 0.0
            TotalHmax = 0.0
            ' Rebuilds the profile from the top on each pass. Slope j adds Hmax*Slope across and
            ' drops Hmax, and each earlier bench adds its width across and |width|*BenchSlope up.
            ' Example, pass 2 with Hmax 5, Slope 1.5, width 1.5 and BenchSlope 0.05: width 7.5 +
            ' 1.5 + 7.5 = 16.5, height -5 + 0.075 - 5 = -9.925.
            Do While j <= nBenchNum
                TotalWidth = TotalWidth + data.cFillHmax(j).dvalue * data.cFillSlope(j).dvalue * dataman.dFlip
                TotalHmax = TotalHmax - data.cFillHmax(j).dvalue

                If j < nBenchNum Then
                    TotalWidth = TotalWidth + data.cFillBenchWidth(j).dvalue * dataman.dFlip
                    TotalHmax = TotalHmax + System.Math.Abs(data.cFillBenchWidth(j).dvalue) * data.cFillBenchSlope(j).dvalue
                End If

                j = j + 1
            Loop

            ' Only FrontSlope values 0.3, 0.4 and 0.5 set i to 1, 2 or 3. Any other value leaves i
            ' as it was, which is 0 on the first pass, and a zero index selects an entry whose
            ' fields are all zero.
            If dataman.FrontSlope = 0.3 Then i = 1
            If dataman.FrontSlope = 0.4 Then i = 2
            If dataman.FrontSlope = 0.5 Then i = 3
            ' j is reused as the material index. InnerMaterial outside 0 to 2 falls outside U's
            ' bounds, so the lookup throws and DrawImplement's Catch records it.
            j = dataman.InnerMaterial

            ' X is the height still left between the bottom of the benched profile and data.Yrow.
            ' Adding Embedment picks a height band in 0.5 steps. Example: Yrow 6, TotalHmax -4.925
            ' and Embedment 0.3 give 1.375, which is band 2.
            X = Math.Abs(data.Yrow) - Math.Abs(TotalHmax)

            If (X + dataman.Embedment <= 1.0) Then
                U = Me.U(1, j, i)
            ElseIf (X + dataman.Embedment <= 1.5) Then
                U = Me.U(2, j, i)
            ElseIf (X + dataman.Embedment <= 2.0) Then
                U = Me.U(3, j, i)
            ElseIf (X + dataman.Embedment <= 2.5) Then
                U = Me.U(4, j, i)
            ElseIf (X + dataman.Embedment <= 3.0) Then
                U = Me.U(5, j, i)
            ElseIf (X + dataman.Embedment <= 3.5) Then
                U = Me.U(6, j, i)
            ElseIf (X + dataman.Embedment <= 4.0) Then
                U = Me.U(7, j, i)
            ElseIf (X + dataman.Embedment <= 4.5) Then
                U = Me.U(8, j, i)
            ElseIf (X + dataman.Embedment <= 100.0) Then
                U = Me.U(9, j, i)

            End If

            ' Horizontal extent the wall needs: dRowOffset, plus the batter X*FrontSlope, plus the
            ' scaled wall width. The next line turns it into the room left between the origin
            ' offset and data.Xrow, and the search stops once that room is smaller than the
            ' profile's width so far. Example: dRowOffset 1, X 1.075, FrontSlope 0.5 and a+B+c 650
            ' give 1 + 0.5375 + 0.7267 = 2.2642.
            Y = data.dRowOffset + X * dataman.FrontSlope + (U.a + U.B + U.c) * System.Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
            Y = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(Y)
            If Math.Abs(Y) < Math.Abs(TotalWidth) Then
                bFirstSlope = True
                AddU = U
                Exit For

            End If

            ' K and H hold the end of the last segment that did not stop the search. Dim starts
            ' them at zero, so a stop on the very first slope measures from the origin.
            K = TotalWidth
            H = TotalHmax

            ' Second test of the pass: the profile is extended by this bench and tested again with
            ' the same entry U. A stop here means the wall meets the bench rather than the slope.
            TotalWidth = TotalWidth + data.cFillBenchWidth(nBenchNum).dvalue * dataman.dFlip
            TotalHmax = TotalHmax + System.Math.Abs(data.cFillBenchWidth(nBenchNum).dvalue) * data.cFillBenchSlope(nBenchNum).dvalue

            X = Math.Abs(data.Yrow) - Math.Abs(TotalHmax)
            Y = data.dRowOffset + X * dataman.FrontSlope + (U.a + U.B + U.c) * System.Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
            Y = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(Y)
            If Math.Abs(Y) < Math.Abs(TotalWidth) Then
                bSecondSlope = True
                AddU = U
                Exit For

            End If

            K = TotalWidth
            H = TotalHmax

        Next

        ' Rejects the result when the start of the stopping segment, the origin offset, dRowOffset
        ' and the unscaled wall width (a+B+c)/1000 already reach data.Xrow; an error is recorded
        ' and nothing is drawn.
        If (Math.Abs(K) + Math.Abs(data.oOriginStart.Offset) + Math.Abs(data.dRowOffset) + Math.Abs(AddU.a + AddU.B + AddU.c) / 1000.0 >= Math.Abs(data.Xrow)) Then
            RecordError(0, "パラメーターが合わない", "LType")
            Exit Sub
        End If

        Dim BenchNum As Integer
        ' BenchNum is the pass on which the search stopped, so it names the bench whose slope or
        ' bench segment meets the wall.
        BenchNum = nBenchNum

        Dim dStoppedSlope As Double
        Dim WallWidth As Double

        ' Same width term as in the search, taken from the stored entry AddU.
        WallWidth = (AddU.a + AddU.B + AddU.c) * System.Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0

        ' Intersects the stopping slope, running down from (K, H) at dStoppedSlope across per unit
        ' of depth, with the wall line at WallWidth + dRowOffset inside data.Xrow leaning at
        ' FrontSlope. Solving both for depth gives the numerator over (dStoppedSlope -
        ' FrontSlope). Example: Xrow 6, origin offset 0, Yrow 5, FrontSlope 0.5, dRowOffset 1,
        ' WallWidth 0.7267, slope 1.5, K = H = 0: depth 1.7733, so dClaimY -1.7733 and dClaimX
        ' 2.66.
        If bFirstSlope = True Then
            dStoppedSlope = data.cFillSlope(BenchNum).dvalue


            dClaimY = (Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.Yrow) * dataman.FrontSlope - Math.Abs(data.dRowOffset) - WallWidth + Math.Abs(H) * dStoppedSlope - Math.Abs(K)) / (dStoppedSlope - dataman.FrontSlope)
            dClaimY = -System.Math.Abs(dClaimY)
            dClaimX = K - (dClaimY - H) * dStoppedSlope * dataman.dFlip

        ElseIf bSecondSlope = True Then
            ' A level bench would make -1 / BenchSlope infinite. So the meeting point takes the
            ' bench height H and the wall line's horizontal position at that depth.
            If data.cFillBenchSlope(BenchNum).dvalue = 0.0 Then
                dClaimY = H
                dClaimX = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.Yrow) * dataman.FrontSlope - Math.Abs(data.dRowOffset) - WallWidth + Math.Abs(H) * dataman.FrontSlope
                dClaimX = dClaimX * dataman.dFlip
            Else
                ' For a sloped bench, the negative reciprocal turns rise per unit across into
                ' across per unit of rise, which the same formula as the slope case then uses.
                ' Example: BenchSlope 0.05 gives -20.
                dStoppedSlope = -1 / data.cFillBenchSlope(BenchNum).dvalue
                dClaimY = (Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.Yrow) * dataman.FrontSlope - Math.Abs(data.dRowOffset) - WallWidth + Math.Abs(H) * dStoppedSlope - Math.Abs(K)) / (dStoppedSlope - dataman.FrontSlope)
                dClaimY = -System.Math.Abs(dClaimY)
                dClaimX = K - (dClaimY - H) * dStoppedSlope * dataman.dFlip

            End If
        End If


        ' With bFirstSlope, DoDrawFill reaches the claim point straight from the end of the
        ' previous bench; otherwise it first draws the full slope of BenchNum.
        If bFirstSlope = True Then
            DoDrawFill(data, dataman, True, BenchNum, AddU, dClaimX, dClaimY)
        ElseIf bSecondSlope = True Then
            DoDrawFill(data, dataman, False, BenchNum, AddU, dClaimX, dClaimY)
        End If

    End Sub

    ''' <summary>
    ''' Runs the same search for a cut, with three differences. The profile rises from the origin.
    ''' The cut arrays are read from index 2 for bench 1 (j + 1). The wall is later drawn at the
    ''' origin with the slope starting on top of it.
    ''' </summary>
    Private Sub DoBlockMasonryCut(ByVal data As BenchJPData, ByRef dataman As MasonryData)

        If dataman.nSide = 0 Then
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

        Dim X As Double
        Dim Y As Double
        Dim TotalHmax As Double
        Dim TotalWidth As Double
        TotalWidth = 0.0
        TotalHmax = 0.0
        Dim U As MasonryDimension
        Dim AddU As MasonryDimension
        Dim dClaimX As Double
        Dim dClaimY As Double
        Dim bFirstSlope As Boolean = False
        Dim bSecondSlope As Boolean = False

        Dim i As Integer
        Dim j As Integer
        Dim nBenchNum As Integer
        Dim K As Double
        Dim H As Double

        ' Same bench limit and warning as the fill path, using nCutMaxBenchs.
        For nBenchNum = 1 To data.nCutMaxBenchs + 1
            If nBenchNum = (data.nCutMaxBenchs + 1) Then
                RecordWarning(data.oRwyState, vbObjectError + 5, "Maximum number of benches reached", True)
                Exit Sub
            End If
            j = 1
            TotalWidth = 0.0
            TotalHmax = 0.0
            Do While j <= nBenchNum
                ' Heights add here because the cut profile goes up, and each bench's rise is
                ' subtracted. Every array index is shifted by one compared with the fill arrays.
                TotalWidth = TotalWidth + data.cCutHmax(j + 1).dvalue * data.cCutSlope(j + 1).dvalue * dataman.dFlip
                TotalHmax = TotalHmax + data.cCutHmax(j + 1).dvalue

                If j < nBenchNum Then
                    TotalWidth = TotalWidth + data.cCutBenchWidth(j + 1).dvalue * dataman.dFlip
                    TotalHmax = TotalHmax - System.Math.Abs(data.cCutBenchWidth(j + 1).dvalue) * data.cCutBenchSlope(j + 1).dvalue
                End If

                j = j + 1
            Loop

            If dataman.FrontSlope = 0.3 Then i = 1
            If dataman.FrontSlope = 0.4 Then i = 2
            If dataman.FrontSlope = 0.5 Then i = 3
            j = dataman.InnerMaterial

            X = Math.Abs(data.Yrow) - Math.Abs(TotalHmax)

            If (X + dataman.Embedment <= 1.0) Then
                U = Me.U(1, j, i)
            ElseIf (X + dataman.Embedment <= 1.5) Then
                U = Me.U(2, j, i)
            ElseIf (X + dataman.Embedment <= 2.0) Then
                U = Me.U(3, j, i)
            ElseIf (X + dataman.Embedment <= 2.5) Then
                U = Me.U(4, j, i)
            ElseIf (X + dataman.Embedment <= 3.0) Then
                U = Me.U(5, j, i)
            ElseIf (X + dataman.Embedment <= 3.5) Then
                U = Me.U(6, j, i)
            ElseIf (X + dataman.Embedment <= 4.0) Then
                U = Me.U(7, j, i)
            ElseIf (X + dataman.Embedment <= 4.5) Then
                U = Me.U(8, j, i)
            ElseIf (X + dataman.Embedment <= 8.0) Then
                U = Me.U(9, j, i)

            End If


            Y = data.dRowOffset + X * dataman.FrontSlope + (U.a + U.B + U.c) * System.Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
            Y = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(Y)
            If Math.Abs(Y) < Math.Abs(TotalWidth) Then

                bFirstSlope = True
                AddU = U
                Exit For

            End If

            K = TotalWidth
            H = TotalHmax

            TotalWidth = TotalWidth + data.cCutBenchWidth(nBenchNum + 1).dvalue * dataman.dFlip
            TotalHmax = TotalHmax - System.Math.Abs(data.cCutBenchWidth(nBenchNum + 1).dvalue) * data.cCutBenchSlope(nBenchNum + 1).dvalue

            X = Math.Abs(data.Yrow) - Math.Abs(TotalHmax)
            Y = data.dRowOffset + X * dataman.FrontSlope + (U.a + U.B + U.c) * System.Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
            Y = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(Y)
            If Math.Abs(Y) < Math.Abs(TotalWidth) Then
                bSecondSlope = True
                AddU = U
                Exit For
            End If

            K = TotalWidth
            H = TotalHmax

        Next

        If (Math.Abs(K) + Math.Abs(data.oOriginStart.Offset) + Math.Abs(data.dRowOffset) + Math.Abs(AddU.a + AddU.B + AddU.c) / 1000.0 >= Math.Abs(data.Xrow)) Then
            RecordError(0, "パラメーターが合わない", "LType")
            Exit Sub
        End If

        Dim BenchNum As Integer
        BenchNum = nBenchNum

        Dim dStoppedSlope As Double
        Dim WallWidth As Double

        ' T is the room from the end of the previous segment to data.Xrow, less the origin offset
        ' and dRowOffset. The wall height is (T - WallWidth) / (FrontSlope - slope), made
        ' positive. Example: T 6, WallWidth 0.7267, FrontSlope 0.5, slope 1.5: 5.2733 / -1 gives
        ' height 5.2733 after Abs, and dClaimX 2.6367 + 0.7267 = 3.3634.
        If bFirstSlope = True Then
            dStoppedSlope = data.cCutSlope(BenchNum + 1).dvalue
            Dim T As Double = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(K) - Math.Abs(data.dRowOffset)

            WallWidth = (AddU.a + AddU.B + AddU.c) * System.Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
            dClaimY = (T - WallWidth) / (dataman.FrontSlope - dStoppedSlope)
            dClaimY = Math.Abs(dClaimY)
            dClaimX = (Math.Abs(dClaimY) * dataman.FrontSlope + WallWidth) * dataman.dFlip


        ElseIf bSecondSlope = True Then
            ' A level cut bench would make -1 / BenchSlope infinite. So the height becomes |Yrow|
            ' - H and the horizontal position comes from Xrow, the origin offset, dRowOffset and
            ' |H|*FrontSlope.
            If data.cCutBenchSlope(BenchNum + 1).dvalue = 0.0 Then
                dClaimY = Math.Abs(data.Yrow) - H
                dClaimX = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(data.dRowOffset) + Math.Abs(H) * dataman.FrontSlope
                dClaimX = dClaimX * dataman.dFlip
            Else
                dStoppedSlope = -1 / data.cCutBenchSlope(BenchNum + 1).dvalue
                Dim T As Double = Math.Abs(data.Xrow) - Math.Abs(data.oOriginStart.Offset) - Math.Abs(K) - Math.Abs(data.dRowOffset)

                WallWidth = (AddU.a + AddU.B + AddU.c) * System.Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
                dClaimY = (T - WallWidth) / (dataman.FrontSlope - dStoppedSlope)
                dClaimY = Math.Abs(dClaimY)
                dClaimX = (Math.Abs(dClaimY) * dataman.FrontSlope + WallWidth) * dataman.dFlip
            End If
        End If


        ' The stop flag tells DoDrawCut whether the final point follows a slope directly or
        ' follows a fully drawn slope of bench BenchNum.
        If bFirstSlope = True Then
            DoDrawCut(data, dataman, True, BenchNum, AddU, dClaimX, dClaimY)
        ElseIf bSecondSlope = True Then
            DoDrawCut(data, dataman, False, BenchNum, AddU, dClaimX, dClaimY)
        End If

    End Sub

    ''' <summary>
    ''' Draws the fill profile from the origin down to the claim point, then builds the wall there.
    ''' Points are placed in local X and Y and stored as X - CurrentSubassemblyOffset. Links join
    ''' the last two points added, so the order of the Add calls decides which points are connected.
    ''' </summary>
    Private Sub DoDrawFill(ByRef data As BenchJPData, ByRef dataman As MasonryData, ByRef bStopSlope As Boolean, ByRef BenchNum As Integer, ByRef abcd As MasonryDimension, ByRef dClaimX As Double, ByRef dClaimY As Double)

        Dim iPoints As PointCollection
        iPoints = data.oRwyState.Points

        Dim iLinks As LinkCollection
        iLinks = data.oRwyState.Links

        Dim InputPoint(1) As Point

        Dim X As Double = 0.0
        Dim Y As Double = 0.0

        Dim Point As Point
        Point = iPoints.Add(0 - data.oRwyState.CurrentSubassemblyOffset, 0.0)
        Point.Codes.Add(data.sPointCodesArray(2))

        Dim Point1 As Point

        ' Draws full slope-and-bench pairs for the benches before BenchNum, continuing from
        ' data.nBenchCount and advancing it. These profile points take codes from
        ' data.sPointCodesArray, not from dataman.
        Do While data.nBenchCount < BenchNum - 1


            X = X + data.cFillHmax(data.nBenchCount + 1).dvalue * data.cFillSlope(data.nBenchCount + 1).dvalue * dataman.dFlip
            Y = Y - data.cFillHmax(data.nBenchCount + 1).dvalue
            Point = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            Point.Codes.Add(data.sPointCodesArray(4))
            AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(6))


            Dim basinPoint As Point = Nothing
            ' DoDrawFill is reached only from the fill path, so here only cFillNeedsDrain decides.
            ' A value of 1 calls AddBasinPoint with the slope foot, and the bench link then starts
            ' at basinPoint instead of the foot.
            If (data.bFillSituation = True And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1) Or (data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 1).dvalue = 1) Then
                AddBasinPoint(data, iPoints, Point, basinPoint)
            End If


            ' Bench width is measured along the bench, so its parts are width*cos(atan slope)
            ' across and width*sin(atan slope) up. Example: width 2 and slope 0.05 give 1.9975
            ' across and 0.0999 up.
            X = X + data.cFillBenchWidth(data.nBenchCount + 1).dvalue * System.Math.Cos(System.Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue)) * dataman.dFlip
            Y = Y + data.cFillBenchWidth(data.nBenchCount + 1).dvalue * System.Math.Sin(System.Math.Atan(data.cFillBenchSlope(data.nBenchCount + 1).dvalue))
            Point = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            Point.Codes.Add(data.sPointCodesArray(5))

            If (data.bFillSituation = True And data.cFillNeedsDrain(data.nBenchCount + 1).dvalue = 1) Or (data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 1).dvalue = 1) Then
                AddLink(iLinks, basinPoint, iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(6))
            Else
                AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(6))

            End If

            data.nBenchCount = data.nBenchCount + 1

        Loop

        ' Stop on a slope: the claim point is joined straight to the previous point. iPoints.Count
        ' - 2 is that previous point because Point1 has just been added.
        If bStopSlope = True Then
            X = dClaimX
            Y = dClaimY
            Point1 = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            AddLink(iLinks, iPoints(iPoints.Count - 2), Point1, dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(6))
        Else
            ' Stop on a bench: slope BenchNum is drawn in full first, then its foot is joined to
            ' the claim point along the bench.
            X = X + data.cFillHmax(BenchNum).dvalue * data.cFillSlope(BenchNum).dvalue * dataman.dFlip
            Y = Y - data.cFillHmax(BenchNum).dvalue
            Point = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            Point.Codes.Add(data.sPointCodesArray(4))
            AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(6))


            X = dClaimX
            Y = dClaimY
            Point1 = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            AddLink(iLinks, iPoints(iPoints.Count - 2), Point1, dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(6))

        End If

        ' The last point added is the claim point; it becomes sPoint and anchors the whole wall
        ' outline.
        AddMasonryPointFill(data, dataman, iPoints, abcd, dClaimX, dClaimY, iPoints(iPoints.Count - 1))


    End Sub

    ''' <summary>
    ''' Adds the wall outline points relative to the claim point sPoint, using the table widths,
    ''' FrontSlope, Embedment, BaseOverhang and fixed step heights. It then casts a line to the
    ''' surface, writes the outputs and hands the points to AddMasonryLinkFill. The Point(n) indices
    ''' are the names AddMasonryLinkFill joins, so renumbering one means changing both methods.
    ''' </summary>
    Private Sub AddMasonryPointFill(ByRef data As BenchJPData, ByRef dataman As MasonryData, ByRef iPoints As PointCollection, ByRef abcd As MasonryDimension, ByVal dClaimX As Double, ByVal dClaimY As Double, ByVal sPoint As Point)
        sPoint.Codes.Add(dataman.sPointCodesArray(2))

        Dim X As Double
        Dim Y As Double
        X = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        Y = sPoint.Elevation

        '斜面を決定する
        Dim g As Double
        Dim h As Double
        Dim U As Double
        Dim V As Double
        ' Footing profile chosen by the table's B. B = 100 (bands 1 to 5) takes g 0.52 and U 0.3,
        ' and B = 150 (bands 6 to 9) takes 0.55 and 0.35. h and V are both the BaseOverhang
        ' default constant, not the BaseOverhang parameter. This U is a local Double.
        If abcd.B = 100.0 Then
            g = 0.52
            h = c_dblBaseOverhangDefault
            U = 0.3
            V = c_dblBaseOverhangDefault
        Else
            g = 0.55
            h = c_dblBaseOverhangDefault
            U = 0.35
            V = c_dblBaseOverhangDefault
        End If

        '定数を設定する
        Dim D1 As Double = Math.Abs(data.Yrow) - Math.Abs(dClaimY) + dataman.Embedment
        ' D1 above is the height from the claim point down to data.Yrow plus Embedment. D2 is the
        ' full wall width, and D3 and D4 are the B and c parts, each scaled as in the search.
        ' Example: Yrow 5, dClaimY -1.7733 and Embedment 0.3 give D1 3.5267.
        Dim D2 As Double = (abcd.a + abcd.B + abcd.c) * Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
        Dim D3 As Double = abcd.B * Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
        Dim D4 As Double = abcd.c * Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0

        ' Indices 1 to 21 are used and element 0 stays Nothing; AddMasonryLinkFill connects these
        ' points by index.
        Dim Point(21) As Point

        '座標を確定する
        X = X + D2 * dataman.dFlip
        Y = Y
        ' Point(1) lies D2 beyond the claim point at the same height. Point(17) then follows
        ' FrontSlope down to data.Yrow, and Point(2) continues down by Embedment on the same
        ' batter.
        Point(1) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
        Point(1).Codes.Add(dataman.sPointCodesArray(4))

        X = X + (Math.Abs(data.Yrow) - Math.Abs(dClaimY)) * dataman.FrontSlope * dataman.dFlip
        Y = Y - (Math.Abs(data.Yrow) - Math.Abs(dClaimY))
        Point(17) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
        Point(17).Codes.Add(dataman.sPointCodesArray(7))
        Point(17).Codes.Add(dataman.sPointCodesArray(9))

        X = X + dataman.Embedment * dataman.FrontSlope * dataman.dFlip
        Y = Y - dataman.Embedment
        Point(2) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Point(3) to Point(6) step out h, down U, out BaseOverhang and down a fixed 0.2, so
        ' Point(6) ends U + 0.2 below Point(2).
        X = X + h * dataman.dFlip
        Y = Y
        Point(3) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X
        Y = Y - U
        Point(4) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X + dataman.BaseOverhang * dataman.dFlip
        Y = Y
        Point(5) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X
        Y = Y - 0.2
        Point(6) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)


        ' Point(20) sits EmbedmentOffset further out at Point(6)'s level and is where the line to
        ' the surface starts.
        Point(20) = iPoints.Add(X + dataman.EmbedmentOffset * dataman.dFlip - data.oRwyState.CurrentSubassemblyOffset, Y)


        Dim oPointInMem As PointInMem = New PointInMem()
        Dim oPointInMem1 As PointInMem = New PointInMem()
        ' IntersectSurface works in station, offset and elevation, so the local X and Y are
        ' shifted by oOriginStart's offset and elevation. beg1Slope is 1 / EmbedmentSlope, and the
        ' side flag passed is True unless Side is 1.
        Dim beg1Slope As Double = 1.0 / dataman.EmbedmentSlope
        oPointInMem1.Station = data.oOriginStart.Station
        oPointInMem1.Offset = data.oOriginStart.Offset + (X + dataman.EmbedmentOffset * dataman.dFlip)
        oPointInMem1.Elevation = data.oOriginStart.Elevation + Y

        oPointInMem = data.oRwyState.IntersectSurface(data.oTargetDTMID, data.oAlignmentID, oPointInMem1, dataman.nSide <> 1, beg1Slope)

        ' The hit point is brought back into the local frame by removing the origin offset and
        ' elevation, then the subassembly offset.
        Point(21) = iPoints.Add(oPointInMem.Offset - data.oOriginStart.Offset - data.oRwyState.CurrentSubassemblyOffset, oPointInMem.Elevation - data.oOriginStart.Elevation)
        Point(21).Codes.Add(dataman.sPointCodesArray(6))

        ' Point(7) lies at Point(6)'s level on a line from the claim point battered at FrontSlope
        ' minus the default overhang. D1 + U + 0.2 is the depth from the claim point to that
        ' level.
        X = dClaimX + (D1 + U + 0.2) * (dataman.FrontSlope - c_dblBaseOverhangDefault) * dataman.dFlip
        Y = Y
        Point(7) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Point(8) to Point(10) lie the default overhang below the claim point: Point(8) on that
        ' same batter, then D4 and D3 further out. Xtemp keeps Point(9)'s X for Point(19).
        X = dClaimX + c_dblBaseOverhangDefault * (dataman.FrontSlope - c_dblBaseOverhangDefault) * dataman.dFlip
        Y = dClaimY - c_dblBaseOverhangDefault
        Point(8) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X + D4 * dataman.dFlip
        Y = Y
        Point(9) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        Dim Xtemp As Double = X

        X = X + D3 * dataman.dFlip
        Y = Y
        Point(10) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Point(11) is at the same level, D2 plus the default overhang times FrontSlope beyond the
        ' claim point.
        X = dClaimX + D2 * dataman.dFlip + c_dblBaseOverhangDefault * dataman.FrontSlope * dataman.dFlip
        Y = dClaimY - c_dblBaseOverhangDefault
        Point(11) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Point(12) is at depth D1 + (U - V) below the claim point, on Point(1)'s side pulled back
        ' by g - h. Point(13) moves from it by B/(a+B) of (g - h) across and (U - V) up. Example:
        ' a 350, B 100, g - h 0.42 and U - V 0.2 give 0.0933 across and 0.0444 up.
        X = dClaimX + D1 * dataman.FrontSlope * dataman.dFlip + D2 * dataman.dFlip - (g - h) * dataman.dFlip
        Y = dClaimY - D1 - (U - V)
        Point(12) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        Dim offset As Double
        offset = abcd.B * (g - h) / (abcd.a + abcd.B)
        X = X + offset * dataman.dFlip
        offset = abcd.B * (U - V) / (abcd.a + abcd.B)
        Y = Y + offset
        Point(13) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Point(14) is BaseOverhang further back than Point(12), at depth D1 + U. Point(15)
        ' returns by BaseOverhang, and Point(16) sits 0.2 below Point(14).
        X = dClaimX + D1 * dataman.FrontSlope * dataman.dFlip + D2 * dataman.dFlip - (g - h + dataman.BaseOverhang) * dataman.dFlip
        Y = dClaimY - D1 - U
        Point(14) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X + dataman.BaseOverhang * dataman.dFlip
        Y = Y
        Point(15) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X - dataman.BaseOverhang * dataman.dFlip
        Y = Y - 0.2
        Point(16) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Point(18) is on the reduced batter at depth D1 - Embedment, which is data.Yrow.
        ' Point(19) starts from Xtemp and follows FrontSlope to that same level.
        X = dClaimX + (D1 - dataman.Embedment) * (dataman.FrontSlope - c_dblBaseOverhangDefault) * dataman.dFlip
        Y = dClaimY - (D1 - dataman.Embedment)
        Point(18) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = Xtemp + (D1 - dataman.Embedment - c_dblBaseOverhangDefault) * dataman.FrontSlope * dataman.dFlip
        Y = Y
        Point(19) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Outputs take the computed values. Height is the drop from Point(1) to Point(2), which
        ' equals D1, since Point(1) is level with the claim point.
        Dim oParamsDbl As ParamDoubleCollection = data.oRwyState.ParamsDouble

        Dim oParamDbl As ParamDouble = oParamsDbl.Add("cope level", Point(1).Elevation)
        If Not oParamDbl Is Nothing Then
            oParamDbl.Access = ParamAccessType.Output
        End If

        oParamDbl = oParamsDbl.Add("Slope toe", Point(17).Elevation)
        If Not oParamDbl Is Nothing Then
            oParamDbl.Access = ParamAccessType.Output
        End If

        Dim height As Double = Math.Abs(Point(1).Elevation - Point(2).Elevation)
        oParamDbl = oParamsDbl.Add("Height", height)
        If Not oParamDbl Is Nothing Then
            oParamDbl.Access = ParamAccessType.Output
        End If

        ' Shapes are built only after every point exists, because links join existing Point
        ' objects.
        AddMasonryLinkFill(data, dataman, Point, sPoint)
    End Sub

    ''' <summary>
    ''' Closes the Point indices into seven coded shapes and two free links. Each shape's links run
    ''' end to start around one loop, and an edge shared by two shapes is added again for each of
    ''' them. ReDim supplies a fresh array of the next loop's size.
    ''' </summary>
    Private Sub AddMasonryLinkFill(ByRef data As BenchJPData, ByRef dataman As MasonryData, ByVal omPoint() As Point, ByVal sPoint As Point)

        Dim iLinks As LinkCollection
        iLinks = data.oRwyState.Links
        Dim laLink(3) As Link

        ' First loop: claim point, Point(1), Point(11), Point(8). The edges from sPoint and
        ' Point(1) carry link slots 1 and 2, and the edge back to sPoint carries slot 3.
        laLink(0) = AddLink(iLinks, sPoint, omPoint(1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(2), "", "")
        laLink(1) = AddLink(iLinks, omPoint(1), omPoint(11), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(2), "", "")
        laLink(2) = AddLink(iLinks, omPoint(11), omPoint(8), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(8), sPoint, dataman.sLinkCodesArray(3), "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(1))

        ReDim laLink(4)

        ' Second loop through Point(10), Point(11), Point(17), Point(2) and Point(13); only the
        ' Point(11) to Point(17) edge is coded.
        laLink(0) = AddLink(iLinks, omPoint(10), omPoint(11), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(11), omPoint(17), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(2), "", "")
        laLink(2) = AddLink(iLinks, omPoint(17), omPoint(2), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(2), omPoint(13), "", "", "", "")
        laLink(4) = AddLink(iLinks, omPoint(13), omPoint(10), "", "", "", "")


        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(2))

        ReDim laLink(4)

        laLink(0) = AddLink(iLinks, omPoint(10), omPoint(9), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(9), omPoint(19), "", "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(19), omPoint(12), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(12), omPoint(13), "", "", "", "")
        laLink(4) = AddLink(iLinks, omPoint(13), omPoint(10), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(7))

        ReDim laLink(4)

        ' Loop along the bottom of the wall, from Point(2) through the footing steps to Point(12).
        laLink(0) = AddLink(iLinks, omPoint(2), omPoint(3), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(3), omPoint(4), "", "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(4), omPoint(15), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(15), omPoint(12), "", "", "", "")
        laLink(4) = AddLink(iLinks, omPoint(12), omPoint(2), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(3))

        ReDim laLink(3)

        laLink(0) = AddLink(iLinks, omPoint(5), omPoint(6), "", "", "", "")
        ' The edges Point(6) to Point(16) here and Point(16) to Point(7) below carry link slot 4,
        ' the same code as the two free links to Point(20) and the surface point.
        laLink(1) = AddLink(iLinks, omPoint(6), omPoint(16), dataman.sLinkCodesArray(4), "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(16), omPoint(14), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(14), omPoint(5), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(4))

        ReDim laLink(3)

        laLink(0) = AddLink(iLinks, omPoint(19), omPoint(18), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(18), omPoint(8), dataman.sLinkCodesArray(3), "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(8), omPoint(9), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(9), omPoint(19), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(5))

        ReDim laLink(6)

        laLink(0) = AddLink(iLinks, omPoint(19), omPoint(12), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(12), omPoint(15), "", "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(15), omPoint(14), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(14), omPoint(16), "", "", "", "")
        laLink(4) = AddLink(iLinks, omPoint(16), omPoint(7), dataman.sLinkCodesArray(4), "", "", "")
        laLink(5) = AddLink(iLinks, omPoint(7), omPoint(18), "", "", "", "")
        laLink(6) = AddLink(iLinks, omPoint(18), omPoint(19), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(6))

        ' These two links belong to no shape; they run from Point(6) through Point(20) to the
        ' surface hit Point(21).
        AddLink(iLinks, omPoint(6), omPoint(20), dataman.sLinkCodesArray(4), "", "", "")
        AddLink(iLinks, omPoint(20), omPoint(21), dataman.sLinkCodesArray(4), "", "", "")

    End Sub

    ''' <summary>
    ''' Builds the wall at the origin first, then draws the cut benches upward from the wall's back
    ''' top point, HiddenTrenchPoint. The profile ends at a point whose X comes from data.Xrow and
    ''' dRowOffset and whose Y comes from GetOffSetPointY.
    ''' </summary>
    Private Sub DoDrawCut(ByRef data As BenchJPData, ByRef dataman As MasonryData, ByRef bStopSlope As Boolean, ByRef BenchNum As Integer, ByRef abcd As MasonryDimension, ByRef dClaimX As Double, ByRef dClaimY As Double)

        Dim iPoints As PointCollection
        iPoints = data.oRwyState.Points

        Dim iLinks As LinkCollection
        iLinks = data.oRwyState.Links

        Dim InputPoint(1) As Point
        Dim HiddenTrenchPoint As Point = Nothing

        Dim X As Double = 0.0
        Dim Y As Double = 0.0

        Dim Point As Point
        ' The origin point is added uncoded; AddMasonryPointCut gives it point slots 7 and 9.
        Point = iPoints.Add(0 - data.oRwyState.CurrentSubassemblyOffset, 0.0)

        Dim Point1 As Point


        ' Must run before the bench loop, because it sets HiddenTrenchPoint, where the loop
        ' starts.
        AddMasonryPointCut(data, dataman, iPoints, abcd, dClaimX, dClaimY, Point, HiddenTrenchPoint)


        X = HiddenTrenchPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        Y = HiddenTrenchPoint.Elevation
        ' Each pass draws a slope and then a bench, going up. The first slope link starts at
        ' HiddenTrenchPoint rather than the previous point, because the last point added at that
        ' moment is a wall point.
        Do While data.nBenchCount < BenchNum - 1

            X = X + data.cCutHmax(data.nBenchCount + 2).dvalue * data.cCutSlope(data.nBenchCount + 2).dvalue * dataman.dFlip
            Y = Y + data.cCutHmax(data.nBenchCount + 2).dvalue
            Point = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            Point.Codes.Add(data.sPointCodesArray(4))

            If data.nBenchCount = 0 Then
                AddLink(iLinks, HiddenTrenchPoint, iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(7))
            Else
                AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(7))
            End If


            Dim basinPoint As Point = Nothing
            ' Only cCutNeedsDrain decides here. A value of 1 calls AddBasinPoint with the slope
            ' top, and the bench link then starts from basinPoint.
            If data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1 Then
                AddBasinPoint(data, iPoints, Point, basinPoint)
            End If


            ' The bench is measured along its length as in the fill path; its rise is subtracted,
            ' matching TotalHmax in the cut search.
            X = X + data.cCutBenchWidth(data.nBenchCount + 2).dvalue * System.Math.Cos(System.Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue)) * dataman.dFlip
            Y = Y - data.cCutBenchWidth(data.nBenchCount + 2).dvalue * System.Math.Sin(System.Math.Atan(data.cCutBenchSlope(data.nBenchCount + 2).dvalue))
            Point = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            Point.Codes.Add(data.sPointCodesArray(5))

            If data.bFillSituation = False And data.cCutNeedsDrain(data.nBenchCount + 2).dvalue = 1 Then
                AddLink(iLinks, basinPoint, iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(7))
            Else
                AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(7))

            End If

            data.nBenchCount = data.nBenchCount + 1

        Loop

        ' Stop on a slope: the end point is joined directly to the last profile point, or to
        ' HiddenTrenchPoint when no bench has been drawn, for the same reason as above.
        If bStopSlope = True Then
            ' The end point is data.Xrow less dRowOffset (mirrored by dFlip) and less the origin
            ' offset, at the height GetOffSetPointY returns; it takes slot 6 of data's point
            ' codes.
            X = data.Xrow - data.dRowOffset * dataman.dFlip - data.oOriginStart.Offset
            Y = GetOffSetPointY(data)

            Point1 = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            Point1.Codes.Add(data.sPointCodesArray(6))

            If data.nBenchCount = 0 Then
                AddLink(iLinks, HiddenTrenchPoint, Point1, dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(7))
            Else
                AddLink(iLinks, iPoints(iPoints.Count - 2), Point1, dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(7))
            End If

        Else
            ' Stop on a bench: cut index BenchNum + 1, the slope of bench BenchNum, is drawn
            ' first. The end point is then joined to its top.
            X = X + data.cCutHmax(BenchNum + 1).dvalue * data.cCutSlope(BenchNum + 1).dvalue * dataman.dFlip
            Y = Y + data.cCutHmax(BenchNum + 1).dvalue
            Point = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            Point.Codes.Add(data.sPointCodesArray(4))
            If data.nBenchCount = 0 Then
                AddLink(iLinks, HiddenTrenchPoint, iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(7))
            Else
                AddLink(iLinks, iPoints(iPoints.Count - 2), iPoints(iPoints.Count - 1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(7))

            End If

            X = data.Xrow - data.dRowOffset * dataman.dFlip - data.oOriginStart.Offset
            Y = GetOffSetPointY(data)
            Point1 = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
            Point1.Codes.Add(data.sPointCodesArray(6))
            AddLink(iLinks, iPoints(iPoints.Count - 2), Point1, dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(3), dataman.sLinkCodesArray(5), dataman.sLinkCodesArray(7))
        End If

    End Sub

    ''' <summary>
    ''' Adds the cut wall outline with its front foot at sPoint and height D1 = |dClaimY|, and hands
    ''' the back top point to DoDrawCut through ePoint. It then writes the outputs and passes the
    ''' points to AddMasonryLinkCut.
    ''' </summary>
    Private Sub AddMasonryPointCut(ByRef data As BenchJPData, ByRef dataman As MasonryData, ByRef iPoints As PointCollection, ByRef abcd As MasonryDimension, ByVal dClaimX As Double, ByVal dClaimY As Double, ByVal sPoint As Point, ByRef ePoint As Point)
        sPoint.Codes.Add(dataman.sPointCodesArray(7))
        sPoint.Codes.Add(dataman.sPointCodesArray(9))

        Dim X As Double
        Dim Y As Double
        X = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset
        Y = sPoint.Elevation

        '斜面を決定する
        Dim g As Double
        Dim h As Double
        Dim U As Double
        Dim V As Double
        ' Same footing profile choice as the fill case: B = 100 takes g 0.52 and U 0.3, B = 150
        ' takes 0.55 and 0.35, with h and V both the default overhang constant.
        If abcd.B = 100.0 Then
            g = 0.52
            h = c_dblBaseOverhangDefault
            U = 0.3
            V = c_dblBaseOverhangDefault
        Else
            g = 0.55
            h = c_dblBaseOverhangDefault
            U = 0.35
            V = c_dblBaseOverhangDefault
        End If

        '定数を設定する
        Dim D1 As Double = Math.Abs(dClaimY)
        ' D1 above is the wall height from the search. D2 is the full width, and D3, D4 and D5 are
        ' the a, B and c parts, each divided by 1000 and multiplied by Sqrt(1 + FrontSlope^2).
        Dim D2 As Double = (abcd.a + abcd.B + abcd.c) * Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
        Dim D3 As Double = abcd.a * Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
        Dim D4 As Double = abcd.B * Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0
        Dim D5 As Double = abcd.c * Math.Sqrt(1.0 + dataman.FrontSlope * dataman.FrontSlope) / 1000.0

        Dim Point(19) As Point

        '座標を確定する
        X = X + D1 * dataman.FrontSlope * dataman.dFlip
        ' Point(1) is D1 up and D1*FrontSlope out from sPoint. ePoint, also Point(2), is D2
        ' further out at the same height. Example: D1 5.2733 and FrontSlope 0.5 put Point(1)
        ' 2.6367 out and 5.2733 up.
        Y = Y + D1
        Point(1) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
        Point(1).Codes.Add(dataman.sPointCodesArray(4))

        X = X + D2 * dataman.dFlip
        Y = Y
        ePoint = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)
        Point(2) = ePoint
        Point(2).Codes.Add(dataman.sPointCodesArray(2))

        ' Point(3) drops from Point(2) by the wall height plus Embedment, U and 0.2, on a batter
        ' of FrontSlope minus the default overhang.
        X = X - (Math.Abs(dClaimY) + dataman.Embedment + U + 0.2) * (dataman.FrontSlope - c_dblBaseOverhangDefault) * dataman.dFlip
        Y = Y - Math.Abs(dClaimY) - dataman.Embedment - U - 0.2
        Point(3) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Point(4) starts behind sPoint, against the dFlip direction, by Embedment*FrontSlope plus
        ' h plus the default overhang. Point(5) to Point(8) then step up 0.2, out BaseOverhang, up
        ' U and out h, which leaves Point(8) at Embedment below sPoint.
        X = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset - (dataman.Embedment * dataman.FrontSlope + h + c_dblBaseOverhangDefault) * dataman.dFlip
        Y = Y
        Point(4) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X
        Y = Y + 0.2
        Point(5) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X + dataman.BaseOverhang * dataman.dFlip
        Y = Y
        Point(6) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X
        Y = Y + U
        Point(7) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X + h * dataman.dFlip
        Y = Y
        Point(8) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        Dim Xtemp As Double = X
        Dim Ytemp As Double = Y

        ' D3/(a+B)*1000 equals a*Sqrt(1 + FrontSlope^2)/(a+B). Example: a 350, B 100 and
        ' FrontSlope 0.5 give 0.8696, so with g - h 0.42 and U - V 0.2, Point(9) is 0.3652 across
        ' and 0.1739 down from Point(8).
        X = X + (g - h) * D3 / (abcd.a + abcd.B) * dataman.dFlip * 1000.0
        Y = Y - (U - V) * D3 / (abcd.a + abcd.B) * 1000.0
        Point(9) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Point(10) to Point(13) start again from Point(8): out g - h and down U - V, then down V,
        ' out 0.2 and down 0.2.
        X = Xtemp + (g - h) * dataman.dFlip
        Y = Ytemp - (U - V)
        Point(10) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X
        Y = Y - V
        Point(11) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X + 0.2 * dataman.dFlip
        Y = Y
        Point(12) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X
        Y = Y - 0.2
        Point(13) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        ' Point(14) lies on the front face the default overhang below the wall top. Point(15) and
        ' Point(16) step out D3 and D4, and Xtemp2 keeps Point(16)'s X.
        X = sPoint.Offset + data.oRwyState.CurrentSubassemblyOffset + (D1 - c_dblBaseOverhangDefault) * dataman.FrontSlope * dataman.dFlip
        Y = sPoint.Elevation + (D1 - c_dblBaseOverhangDefault)
        Point(14) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X + D3 * dataman.dFlip
        Y = Y
        Point(15) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X + D4 * dataman.dFlip
        Y = Y
        Point(16) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        Dim Xtemp2 As Double = X

        ' Point(17) is D5 plus default*FrontSlope minus default*(FrontSlope - default) beyond
        ' Point(16). Point(18) drops |dClaimY| from it on the reduced batter. Point(19) steps back
        ' from Point(16) along FrontSlope to Point(18)'s level.
        X = X + (D5 + c_dblBaseOverhangDefault * dataman.FrontSlope - c_dblBaseOverhangDefault * (dataman.FrontSlope - c_dblBaseOverhangDefault)) * dataman.dFlip
        Y = Y
        Point(17) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = X - Math.Abs(dClaimY) * (dataman.FrontSlope - c_dblBaseOverhangDefault) * dataman.dFlip
        Y = Y - Math.Abs(dClaimY)
        Point(18) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        X = Xtemp2 - (Math.Abs(dClaimY) - c_dblBaseOverhangDefault) * dataman.FrontSlope * dataman.dFlip
        Y = Y
        Point(19) = iPoints.Add(X - data.oRwyState.CurrentSubassemblyOffset, Y)

        Dim oParamsDbl As ParamDoubleCollection = data.oRwyState.ParamsDouble

        Dim oParamDbl As ParamDouble = oParamsDbl.Add("cope level", Point(1).Elevation)
        If Not oParamDbl Is Nothing Then
            oParamDbl.Access = ParamAccessType.Output
        End If

        ' Slope toe is sPoint's own elevation in the cut case.
        oParamDbl = oParamsDbl.Add("Slope toe", sPoint.Elevation)
        If Not oParamDbl Is Nothing Then
            oParamDbl.Access = ParamAccessType.Output
        End If


        ' Height runs from Point(1) down to Point(8). Point(8) sits Embedment below sPoint, so the
        ' result is D1 + Embedment.
        Dim height As Double = Math.Abs(Point(1).Elevation - Point(8).Elevation)
        oParamDbl = oParamsDbl.Add("Height", height)
        If Not oParamDbl Is Nothing Then
            oParamDbl.Access = ParamAccessType.Output
        End If

        AddMasonryLinkCut(data, dataman, Point, sPoint)
    End Sub

    ''' <summary>
    ''' Closes the cut outline into seven shapes with the same shape code slots as the fill case,
    ''' then adds one extra uncoded link from Point(15) to Point(9). As in the fill case, each shape
    ''' adds its own copy of any shared edge.
    ''' </summary>
    Private Sub AddMasonryLinkCut(ByRef data As BenchJPData, ByRef dataman As MasonryData, ByVal omPoint() As Point, ByVal sPoint As Point)

        Dim iLinks As LinkCollection
        iLinks = data.oRwyState.Links
        Dim laLink(3) As Link

        laLink(0) = AddLink(iLinks, omPoint(1), omPoint(2), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(2), "", "")
        laLink(1) = AddLink(iLinks, omPoint(2), omPoint(17), dataman.sLinkCodesArray(3), "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(17), omPoint(14), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(14), omPoint(1), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(2), "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(1))

        ReDim laLink(4)

        laLink(0) = AddLink(iLinks, omPoint(14), omPoint(15), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(15), omPoint(9), "", "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(9), omPoint(8), "", "", "", "")
        ' This loop passes through sPoint itself, joining Point(8) back to the front foot; its
        ' edge from sPoint carries link slots 1 and 2.
        laLink(3) = AddLink(iLinks, omPoint(8), sPoint, "", "", "", "")
        laLink(4) = AddLink(iLinks, sPoint, omPoint(14), dataman.sLinkCodesArray(1), dataman.sLinkCodesArray(2), "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(2))

        ReDim laLink(4)

        laLink(0) = AddLink(iLinks, omPoint(15), omPoint(16), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(16), omPoint(19), "", "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(19), omPoint(10), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(10), omPoint(9), "", "", "", "")
        laLink(4) = AddLink(iLinks, omPoint(9), omPoint(15), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(7))

        ReDim laLink(4)

        laLink(0) = AddLink(iLinks, omPoint(8), omPoint(10), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(10), omPoint(11), "", "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(11), omPoint(6), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(6), omPoint(7), "", "", "", "")
        laLink(4) = AddLink(iLinks, omPoint(7), omPoint(8), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(3))

        ReDim laLink(3)

        laLink(0) = AddLink(iLinks, omPoint(5), omPoint(12), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(12), omPoint(13), "", "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(13), omPoint(4), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(4), omPoint(5), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(4))

        ReDim laLink(6)

        laLink(0) = AddLink(iLinks, omPoint(19), omPoint(18), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(18), omPoint(3), "", "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(3), omPoint(13), "", "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(13), omPoint(12), "", "", "", "")
        laLink(4) = AddLink(iLinks, omPoint(12), omPoint(11), "", "", "", "")
        laLink(5) = AddLink(iLinks, omPoint(11), omPoint(10), "", "", "", "")
        laLink(6) = AddLink(iLinks, omPoint(10), omPoint(19), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(6))

        ReDim laLink(3)

        laLink(0) = AddLink(iLinks, omPoint(19), omPoint(16), "", "", "", "")
        laLink(1) = AddLink(iLinks, omPoint(16), omPoint(17), "", "", "", "")
        laLink(2) = AddLink(iLinks, omPoint(17), omPoint(18), dataman.sLinkCodesArray(3), "", "", "")
        laLink(3) = AddLink(iLinks, omPoint(18), omPoint(19), "", "", "", "")

        data.oRwyState.Shapes.Add(laLink, dataman.sShapeCodesArray(5))

        AddLink(iLinks, omPoint(15), omPoint(9), "", "", "", "")
    End Sub


    ''' <summary>
    ''' Fills U for height bands 1 to 9, materials 1 to 2 and FrontSlope indices 1 to 3. a is 350
    ''' and c is 200 throughout, and B is 100 for bands 1 to 5, the value the AddMasonryPoint
    ''' methods test. d is set per entry after the widths, and no zero-index entry is ever written.
    ''' </summary>
    Private Sub SetMasonryDimension()

        'メートル規格
        For m = 1 To 5
            For L = 1 To 2
                For k = 1 To 3

                    U(m, L, k).a = 350.0
                    U(m, L, k).B = 100.0
                    U(m, L, k).c = 200.0

                Next
            Next
        Next

        U(1, 1, 1).d = 344.0
        U(1, 1, 2).d = 339.0
        U(1, 1, 3).d = 334.0
        U(1, 2, 1).d = 444.0
        U(1, 2, 2).d = 439.0
        U(1, 2, 3).d = 434.0

        U(2, 1, 1).d = 392.0
        U(2, 1, 2).d = 386.0
        U(2, 1, 3).d = 379.0
        U(2, 2, 1).d = 492.0
        U(2, 2, 2).d = 486.0
        U(2, 2, 3).d = 479.0

        U(3, 1, 1).d = 0.0
        U(3, 1, 2).d = 432.0
        U(3, 1, 3).d = 424.0
        U(3, 2, 1).d = 0.0
        U(3, 2, 2).d = 532.0
        U(3, 2, 3).d = 524.0

        U(4, 1, 1).d = 0.0
        U(4, 1, 2).d = 479.0
        U(4, 1, 3).d = 468.0
        U(4, 2, 1).d = 0.0
        U(4, 2, 2).d = 579.0
        U(4, 2, 3).d = 568.0

        U(5, 1, 1).d = 0.0
        U(5, 1, 2).d = 525.0
        U(5, 1, 3).d = 513.0
        U(5, 2, 1).d = 0.0
        U(5, 2, 2).d = 625.0
        U(5, 2, 3).d = 613.0


        ' Bands 6 to 9 widen B to 150. At FrontSlope 0.5 that gives a+B+c 700 and a wall width of
        ' 0.7826, against 650 and 0.7267 for bands 1 to 5.
        For m = 6 To 9
            For L = 1 To 2
                For k = 1 To 3

                    U(m, L, k).a = 350.0
                    U(m, L, k).B = 150.0
                    U(m, L, k).c = 200.0

                Next
            Next
        Next

        U(6, 1, 1).d = 0.0
        U(6, 1, 2).d = 0.0
        U(6, 1, 3).d = 562.0
        U(6, 2, 1).d = 0.0
        U(6, 2, 2).d = 0.0
        U(6, 2, 3).d = 662.0

        U(7, 1, 1).d = 0.0
        U(7, 1, 2).d = 0.0
        U(7, 1, 3).d = 607.0
        U(7, 2, 1).d = 0.0
        U(7, 2, 2).d = 0.0
        U(7, 2, 3).d = 707.0

        U(8, 1, 1).d = 0.0
        U(8, 1, 2).d = 0.0
        U(8, 1, 3).d = 652.0
        U(8, 2, 1).d = 0.0
        U(8, 2, 2).d = 0.0
        U(8, 2, 3).d = 752.0

        U(9, 1, 1).d = 0.0
        U(9, 1, 2).d = 0.0
        U(9, 1, 3).d = 696.0
        U(9, 2, 1).d = 0.0
        U(9, 2, 2).d = 0.0
        U(9, 2, 3).d = 796.0

    End Sub

    ''' <summary>
    ''' Copies code strings from g_AllCodes into slots 1 to 9, 1 to 7 and 1 to 7 of the three
    ''' arrays. Every Codes.Add and Shapes.Add in this class reads these slots by number, so moving
    ''' a slot changes what each point, link or shape is coded with.
    ''' </summary>
    Private Sub BlockMasonry_FillCodesFromTable( _
    ByRef sPointCodeArray As String(), _
    ByRef sLinkCodeArray As String(), _
    ByRef sShapeCodeArray As Object)

        ' The global code structure is built only while its flag reads False, and the existing
        ' entries are reused otherwise.
        If (g_AllCodes.g_bCodesStructureFilled = False) Then
            CodesSpecific.FillCodeStructure()
        End If

        ' Point slot 1 and link slot 2 both take their code from g_sRW.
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

        ' sShapeCodeArray is typed Object, so these element assignments are late-bound, which VB
        ' allows only with Option Strict Off.
        sShapeCodeArray(1) = g_AllCodes.g_sTop_Con.sCode
        sShapeCodeArray(2) = g_AllCodes.g_sBlock.sCode
        sShapeCodeArray(3) = g_AllCodes.g_sBase_Con.sCode
        sShapeCodeArray(4) = g_AllCodes.g_sCobbel.sCode
        sShapeCodeArray(5) = g_AllCodes.g_sBackfilling1.sCode
        sShapeCodeArray(6) = g_AllCodes.g_sBackfilling2.sCode
        sShapeCodeArray(7) = g_AllCodes.g_sBackfilling_Con.sCode

    End Sub

End Class
