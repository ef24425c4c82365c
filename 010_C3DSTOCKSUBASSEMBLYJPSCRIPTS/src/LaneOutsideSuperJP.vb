' Builds one side of a layered lane cross-section for a corridor. It draws a top surface from the
' crown to the edge of the travel way and up to five stacked layers beneath it, with optional
' shoulder and lane break points. The base-class overrides register the logical target names, the
' input parameters with their defaults and an output slope. DrawImplement then reads those
' parameters and, outside Layout mode, replaces width, slope and outer elevation from targets and
' superelevation. It computes coordinates relative to the assembly origin and adds points, then
' links, then shapes, in that order, because links reference points and shapes reference links.
Imports System
Imports Autodesk
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Land
Imports Autodesk.Civil.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports System.Reflection

''' <summary>
''' Side 1 mirrors every x coordinate to negative offsets; any other Side value draws toward
''' positive offsets. The crown always sits at offset 0 relative to the origin.
''' </summary>
Public Class LaneOutsideSuperJP
    Inherits SATemplate
    'Default parameter values
    Private Const c_iSideDefault As Integer = 0
    Private Const c_dWidthDefault As Double = 3.5
    ''' <summary>
    ''' The defaults agree with each other: shoulder 0.5 plus the single lane 3.0 equals Width 3.5,
    ''' so the LaneWidthSolo sum check in DrawImplement passes with untouched parameters.
    ''' </summary>
    Private Const c_dRightShoulderWidthDefault As Double = 0.5
    Private Const c_sLaneWidthSoloDefault As String = "3.0"
    ''' <summary>
    ''' Slope is rise over run, so at the default width of 3.5 the edge sits 3.5 * -0.02 = -0.07
    ''' relative to the crown.
    ''' </summary>
    Private Const c_dDefaultSlopeDefault As Double = -0.02
    Private Const c_dPave1DepthDefault As Double = 0.05
    Private Const c_dPave2DepthDefault As Double = 0.05
    Private Const c_dPave3DepthDefault As Double = 0.05
    Private Const c_dBaseDepthDefault As Double = 0.1
    Private Const c_dSubbaseDepthDefault As Double = 0.2
    ''' <summary>
    ''' Horizontal distance from the crown at which the top surface is forced through elevation 0;
    ''' DrawImplement keeps it within 0..Width.
    ''' </summary>
    Private Const c_dBaseAxisOffsetDefault As Double = 0     ' Default to base coincident with axis

    'Parameters: alignment + station + offset 
    'Targets: offset + elevation by width for crown and ETW
    'Parameters: alignment + profile + station + offset 
    'Targets: offset + elevation for Crown and ETW lower layers that extend into the road
    Protected Overrides Sub GetLogicalNamesImplement(ByVal corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)

        ' From here on, any failure is logged through Utilities.RecordError instead of
        ' propagating; the base-class call above sits outside this handler.
        On Error GoTo epa
        With corridorState.ParamsLong
            ' The second argument is the target type number for each logical name; DrawImplement
            ' reads Width back as an offset target and Outside Elevation as a profile.
            .Add("Width", 4)
            .Add("Outside Elevation", 3)
        End With

        Exit Sub
epa:
        Utilities.RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)

        On Error GoTo epa
        Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim oParamsBool As ParamBoolCollection = corridorState.ParamsBool
        Dim oParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim oParamsString As ParamStringCollection = corridorState.ParamsString

        ' Side is read as 0 or 1; DrawImplement treats 1 as left and every other value as the
        ' default side.
        oParamsLong.Add("Side", c_iSideDefault)
        oParamsDouble.Add("Width", c_dWidthDefault)
        oParamsDouble.Add("RightShoulderWidth", c_dRightShoulderWidthDefault)
        ' LaneWidthSolo is a comma-separated list of lane widths, such as "1.5,1.5";
        ' RightShoulderWidth plus their sum must equal Width, or lane break points are dropped.
        oParamsString.Add("LaneWidthSolo", c_sLaneWidthSoloDefault)
        oParamsDouble.Add("DefaultSlope", c_dDefaultSlopeDefault)
        ' These three depths use the literal 0.05, which equals their named constants.
        oParamsDouble.Add("Pave1Depth", 0.05)
        oParamsDouble.Add("Pave2Depth", 0.05)
        oParamsDouble.Add("Pave3Depth", 0.05)
        oParamsDouble.Add("BaseDepth", c_dBaseDepthDefault)
        oParamsDouble.Add("SubBaseDepth", c_dSubbaseDepthDefault)
        oParamsDouble.Add("BaseAxisOffset", c_dBaseAxisOffsetDefault)

        Exit Sub
epa:
        Utilities.RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)

        On Error GoTo epa
        Dim dParam As ParamDouble
        With corridorState.ParamsDouble
            ' Registers the slope as an output parameter; DrawImplement adds it again with the
            ' superelevation value outside Layout mode.
            dParam = .Add("Lane Slope", c_dDefaultSlopeDefault)
            If (dParam IsNot Nothing) Then
                dParam.Access = ParamAccessType.Output
            End If
        End With

        Exit Sub
epa:
        Utilities.RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Reads and validates the parameters, resolves width, slope and edge elevation from targets
    ''' when the corridor is not in Layout mode, computes twelve layer points plus shoulder, lane
    ''' and axis points, and links them into up to five shapes. The branches on Pave2Depth and
    ''' Pave3Depth decide which middle layers exist.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        Dim i As Integer
        Try
            With corridorState
                Dim oParamsOffsetTarget As ParamOffsetTargetCollection = .ParamsOffsetTarget
                Dim oParamsProfile As ParamProfileCollection = .ParamsProfile
                Dim oParamsLong As ParamLongCollection = corridorState.ParamsLong
                Dim oParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
                Dim oParamsBool As ParamBoolCollection = corridorState.ParamsBool
                Dim oParamsString As ParamStringCollection = corridorState.ParamsString

                ' These are declared without a type, so they are Object and hold whatever Value
                ' returns; the comparisons and arithmetic below are late-bound.
                Dim v1, v2, v4, v5, v6, v7, v8, v9, v10
                Dim v3 As String
                ' Each read falls back to its named constant when the parameter is missing or the
                ' read throws.
                Try : v1 = oParamsDouble.Value("Width") : Catch ex As Exception : v1 = c_dWidthDefault : End Try
                Try : v2 = oParamsDouble.Value("RightShoulderWidth") : Catch ex As Exception : v2 = c_dRightShoulderWidthDefault : End Try
                Try : v3 = oParamsString.Value("LaneWidthSolo") : Catch ex As Exception : v3 = c_sLaneWidthSoloDefault : End Try
                Try : v4 = oParamsDouble.Value("DefaultSlope") : Catch ex As Exception : v4 = c_dDefaultSlopeDefault : End Try
                Try : v5 = oParamsDouble.Value("Pave1Depth") : Catch ex As Exception : v5 = c_dPave1DepthDefault : End Try
                Try : v6 = oParamsDouble.Value("Pave2Depth") : Catch ex As Exception : v6 = c_dPave2DepthDefault : End Try
                Try : v7 = oParamsDouble.Value("Pave3Depth") : Catch ex As Exception : v7 = c_dPave3DepthDefault : End Try
                Try : v8 = oParamsDouble.Value("BaseDepth") : Catch ex As Exception : v8 = c_dBaseDepthDefault : End Try
                Try : v9 = oParamsDouble.Value("SubBaseDepth") : Catch ex As Exception : v9 = c_dSubbaseDepthDefault : End Try
                Try : v10 = oParamsDouble.Value("BaseAxisOffset") : Catch ex As Exception : v10 = c_dBaseAxisOffsetDefault : End Try

                ' When Utilities.GetVersion returns "R2005", the slope is divided by 100, so an
                ' entered -2 becomes -0.02.
                If Utilities.GetVersion(corridorState) = "R2005" Then v4 = v4 / 100   ' 2017-02-28

                ' Validate parameters
                If v1 < 0 Then Utilities.RecordError(-2147221484, "Width", "LaneOutsideSuperJP") : v1 = c_dWidthDefault
                If v2 < 0 Then Utilities.RecordError(-2147221484, "RightShoulderWidth", "LaneOutsideSuperJP") : v2 = c_dRightShoulderWidthDefault
                ' Also trims v3 in place through ByRef; an empty or blank list gives n = 0.
                Dim n As Integer = GetLaneWidthSoloNumber(v3)
                Dim aLaneWidthSolo() As Double
                If n > 0 Then
                    ' Allocates indexes 0..n; the lane widths are stored from index 1.
                    ReDim aLaneWidthSolo(n)
                    GetLaneWidthSoloArray(v3, aLaneWidthSolo)
                    ' The sum starts from the shoulder width so that it can be compared with the
                    ' full Width.
                    Dim dWidth As Double = v2
                    For i = 1 To n
                        dWidth += aLaneWidthSolo(i)
                    Next
                    ' The shoulder width plus all listed lane widths must equal Width, within
                    ' 0.000001. The defaults pass: 0.5 + 3.0 = 3.5. On a mismatch n is
                    ' set to 0, so no lane break points are drawn. The error is reported only
                    ' outside Layout mode.
                    If Math.Abs(dWidth - v1) > 0.000001 Then
                        If .Mode <> CorridorMode.Layout Then Utilities.RecordError(corridorState, CType(-2147221480, CorridorError), "LaneWidthSoloパラメーター設定エラー", "LaneOutsideSuperJP")
                        n = 0
                    End If
                Else
                    ' With an empty list the array still exists with one usable slot, n stays 0
                    ' and no lane points are drawn.
                    ReDim aLaneWidthSolo(1)
                End If
                If v5 < 0 Then Utilities.RecordError(-2147221484, "Pave1Depth", "LaneOutsideSuperJP") : v5 = c_dPave1DepthDefault
                If v6 < 0 Then Utilities.RecordError(-2147221484, "Pave2Depth", "LaneOutsideSuperJP") : v6 = c_dPave2DepthDefault
                If v7 < 0 Then Utilities.RecordError(-2147221484, "Pave3Depth", "LaneOutsideSuperJP") : v7 = c_dPave3DepthDefault
                If v8 < 0 Then Utilities.RecordError(-2147221484, "BaseDepth", "LaneOutsideSuperJP") : v8 = c_dBaseDepthDefault
                If v9 < 0 Then Utilities.RecordError(-2147221484, "SubBaseDepth", "LaneOutsideSuperJP") : v9 = c_dSubbaseDepthDefault
                ' BaseAxisOffset must lie between 0 and Width; it is checked against the Width
                ' parameter before any width target can change v1.
                If (v10 < 0 Or v10 > v1) Then Utilities.RecordError(-2147221484, "BaseAxisOffset", "LaneOutsideSuperJP") : v10 = c_dBaseAxisOffsetDefault

                ' Get the top width target values if they exist
                Dim oOriginalWidth As WidthOffsetTarget = Nothing
                ' Stays False in Layout mode; outside it, it turns False only when a Width offset
                ' target is assigned, and that False value triggers the width recomputation below.
                Dim b1stPassForInitialOffset As Boolean
                If .Mode <> CorridorMode.Layout Then     ' The Drawing mode will allow this code to work like we want
                    b1stPassForInitialOffset = True
                    Try
                        oOriginalWidth = oParamsOffsetTarget.Value("Width")
                        If oOriginalWidth IsNot Nothing Then b1stPassForInitialOffset = False
                    Catch ex As Exception
                    End Try
                End If

                ' Get the alignment and station from which to compute the leg offset
                Dim v12 = Nothing
                Try : v12 = oParamsLong.Value("Side") : Catch ex As Exception : v12 = c_iSideDefault : End Try
                ' Multiplier for x coordinates only; y values use unsigned distances, so the slope
                ' keeps its sign on either side.
                Dim iPMSide As Double = 1
                If v12 = 1 Then iPMSide = -1 ' "Left"
                ' Arrays are filled from index 1 (points 1..15, links 1..7 with a second column
                ' for link 1, shapes 1..5); index 0 of the first dimension is left empty.
                Dim aCodes(15, 0) As String
                Dim aLinkCodes(7, 1) As String
                Dim aShapeCodes(5) As String
                LaneOutsideSuperJP_FillCodesFromTable(aCodes, aLinkCodes, aShapeCodes)

                ' Get the Alignment and Point for this assembly
                Dim oPointMem As PointInMem = New PointInMem
                Dim alignmentId As ObjectId
                ' Supplies the origin's station, offset and elevation; every coordinate below is
                ' relative to this point.
                Call Utilities.GetAlignmentAndOrigin(corridorState, alignmentId, oPointMem)

                ' Find the offset that gives us the original width
                Dim dXOffset, dXElev, curPMStaOffset As Double
                If .Mode <> CorridorMode.Layout Then
                    If b1stPassForInitialOffset = False Then
                        ' A return of -1.0 leads to the width being taken from the target;
                        ' curPMStaOffset receives the target's offset at this station.
                        If Utilities.CalcAlignmentOffsetToThisAlignment2(corridorState, alignmentId, oPointMem.Station, oOriginalWidth, Utilities.GetSide(v12), curPMStaOffset, dXOffset, dXElev) = -1.0 Then
                            ' The target must lie strictly on the drawing side: for Side 1 its
                            ' offset must be smaller than the origin's, for Side 0 larger. A
                            ' coincident or opposite target logs an error and draws nothing.
                            If (curPMStaOffset = oPointMem.Offset) Or
                                   (curPMStaOffset > oPointMem.Offset And v12 = 1) Or
                                   (curPMStaOffset < oPointMem.Offset And v12 = 0) Then
                                Utilities.RecordError(corridorState, CType(-2147221482, CorridorError), "Width alignment", "LaneOutsideSuperJP")
                                Exit Sub
                            End If
                            ' For example, an origin offset of 5.0 and a target at 8.5 on side 0
                            ' give a width of 3.5.
                            v1 = Math.Abs(curPMStaOffset - oPointMem.Offset)
                        Else
                            ' Any other return is logged, and the Width parameter stays in use.
                            Utilities.RecordError(corridorState, CType(-2147221500, CorridorError), "Width", "LaneOutsideSuperJP")
                        End If
                    End If

                    ' Superelevation replaces DefaultSlope at this station outside Layout mode;
                    ' the cross-segment type passed is 1 for the left side and 6 otherwise.
                    If (v12 = 1) Then
                        v4 = Utilities.SuperelevationAtStation(oPointMem.Station, alignmentId, CType(1, Autodesk.AECC.Interop.Land.AeccSuperElevCrossSegType))
                    Else
                        v4 = Utilities.SuperelevationAtStation(oPointMem.Station, alignmentId, CType(6, Autodesk.AECC.Interop.Land.AeccSuperElevCrossSegType))
                    End If
                End If

                If .Mode <> CorridorMode.Layout Then
                    ' Publishes the slope actually used so that it can be read as Lane Slope.
                    Dim dParam As ParamDouble = oParamsDouble.Add("Lane Slope", CDbl(v4))
                    If (dParam IsNot Nothing) Then dParam.Access = ParamAccessType.Output
                End If

                ' Profiles
                Dim bGetElevFromParamsProf As Boolean = True
                If .Mode <> CorridorMode.Layout Then
                    ' Success below is judged by Err.Number, so a stale error from earlier must be
                    ' cleared first, or it would force the warning path.
                    Err.Clear()
                    Try
                        Dim surProfId As ObjectId = oParamsProfile.Value("Outside Elevation")
                        If surProfId <> ObjectId.Null Then
                            Dim oTransMan As TransactionManager = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase.TransactionManager
                            Dim oProfile As Profile = oTransMan.GetObject(surProfId, OpenMode.ForRead, False, False)
                            Dim alignmentId1 As ObjectId = oProfile.AlignmentId
                            Dim oAlignment1 As Autodesk.AECC.Interop.Land.AeccAlignment = CObj(oTransMan.GetObject(alignmentId1, OpenMode.ForRead, False, False))
                            Dim dProfileOffset As Double
                            Dim dProfileStation As Double
                            ' Yields the station on the profile's own alignment that corresponds
                            ' to the current station; that station is then used to sample the
                            ' profile.
                            Utilities.DistanceToAlignment(oPointMem.Station, alignmentId, oAlignment1, dProfileOffset, dProfileStation) ' Range issue for offset
                            If Err.Number = 0 Then
                                Dim dOutsideElev As Double = oProfile.ElevationAt(dProfileStation)
                                ' This absolute elevation overrides the slope-based edge elevation
                                ' in dYCRD(2).
                                dXElev = dOutsideElev
                                bGetElevFromParamsProf = False
                            Else
                                Utilities.RecordWarning(corridorState, CType(-2147221500, CorridorError), "Outside Elevation", "LaneOutsideSuperJP")
                            End If
                        End If
                    Catch ex As Exception
                        ' Error - no Profile
                    End Try
                End If

                Dim dDefaultSlopeOffset As Double = 0
                ' Shifts the whole section so that the top surface reaches elevation 0 at
                ' horizontal distance v10: v10 * v4 - v10 * v4 = 0. With v10 = 1.0 and v4 = -0.02,
                ' the offset is +0.02 and the crown sits 0.02 above the origin.
                dDefaultSlopeOffset = v10 * v4 * (-1)

                ' dXCRDn and dYCRD use indexes 1..12 for the layer corner points, while dX and dY
                ' use 0 for the shoulder end and 1..n for the lane ends.
                Dim dXCRDn(12), dYCRD(12), dX(n + 1), dY(n + 1) As Double
                'counters axis
                Dim Layer_Depth_Sum As Double = v5 + v6 + v7 + v8 + v9
                ' Largest horizontal inset between stacked layer corners; lower layers move inward
                ' by growing fractions of it, so their corners never coincide with the ones above.
                Dim dElevDiff As Double = 0.001

                'Crown - fixed offset
                dXCRDn(1) = oPointMem.Offset - oPointMem.Offset
                dYCRD(1) = oPointMem.Elevation - oPointMem.Elevation + dDefaultSlopeOffset
                dXCRDn(2) = (iPMSide) * v1
                If bGetElevFromParamsProf Then
                    ' With the defaults, 3.5 * -0.02 + 0 = -0.07.
                    dYCRD(2) = (v1 * v4) + dDefaultSlopeOffset
                Else
                    ' Converts the profile's absolute elevation into an elevation relative to the
                    ' origin.
                    dYCRD(2) = dXElev - oPointMem.Elevation
                End If

                'ETW - fixed offset

                dX(0) = 0
                If v2 > 0 Then
                    ' The shoulder end sits on the top slope line; for example, 0.5 * -0.02 =
                    ' -0.01 when v10 is 0.
                    dX(0) = (iPMSide) * v2
                    dY(0) = (v2 * v4) + dDefaultSlopeOffset
                End If
                ' Only a list with at least two lanes produces break points.
                If (n > 1) Then
                    Dim curPMStaOffset2 As Double = dX(0)
                    For i = 1 To n
                        ' Abs is needed because dX(0) is negative on the left side. With shoulder
                        ' 0.5 and lanes "1.5,1.5", this gives 2.0 and then 3.5, the second
                        ' matching the edge at Width.
                        curPMStaOffset2 = Math.Abs(curPMStaOffset2) + aLaneWidthSolo(i)
                        dX(i) = iPMSide * curPMStaOffset2
                        dY(i) = curPMStaOffset2 * v4 + dDefaultSlopeOffset
                    Next
                End If


                Dim dPave1Dept As Double
                Dim dLayerDiff As Double
                'Pave1 Left
                dPave1Dept = Layer_Depth_Sum - v5
                ' The inset grows with the depth already stacked above. With the default depths
                ' (sum 0.45), the remaining depth is 0.40, giving 0.001 * 0.05 / 0.45 ≈ 0.000111;
                ' the later bands give ≈ 0.000222, 0.000333 and 0.000556.
                dLayerDiff = dElevDiff - (dElevDiff * dPave1Dept / Layer_Depth_Sum)
                ' Crown-side corners step toward the edge and edge-side corners step toward the
                ' crown, so each lower band is slightly narrower than the one above.
                dXCRDn(3) = dXCRDn(1) + iPMSide * dLayerDiff
                dYCRD(3) = dYCRD(1) - v5
                'Pave1 Right
                dXCRDn(4) = dXCRDn(2) - iPMSide * dLayerDiff
                dYCRD(4) = dYCRD(2) - v5

                'Pave2 Left
                dPave1Dept = Layer_Depth_Sum - v5 - v6
                dLayerDiff = dElevDiff - (dElevDiff * dPave1Dept / Layer_Depth_Sum)
                dXCRDn(5) = dXCRDn(1) + iPMSide * dLayerDiff
                dYCRD(5) = dYCRD(3) - v6
                'Pave2 Right
                dXCRDn(6) = dXCRDn(2) - iPMSide * dLayerDiff
                dYCRD(6) = dYCRD(4) - v6

                'Pave3 Left
                dPave1Dept = Layer_Depth_Sum - v5 - v6 - v7
                dLayerDiff = dElevDiff - (dElevDiff * dPave1Dept / Layer_Depth_Sum)
                dXCRDn(7) = dXCRDn(1) + iPMSide * dLayerDiff
                dYCRD(7) = dYCRD(5) - v7
                'Pave3 Right
                dXCRDn(8) = dXCRDn(2) - iPMSide * dLayerDiff
                dYCRD(8) = dYCRD(6) - v7

                'BaseCrown

                dPave1Dept = Layer_Depth_Sum - v5 - v6 - v7 - v8
                ' Uses the remaining depth after Pave1, Pave2, Pave3 and BaseDepth, which is
                ' SubBaseDepth alone.
                dLayerDiff = dElevDiff - (dElevDiff * dPave1Dept / Layer_Depth_Sum)
                dXCRDn(9) = dXCRDn(1) + iPMSide * dLayerDiff
                dYCRD(9) = dYCRD(7) - v8
                dXCRDn(10) = dXCRDn(2) - iPMSide * dLayerDiff
                dYCRD(10) = dYCRD(8) - v8

                'subCrown
                dXCRDn(11) = dXCRDn(1) + iPMSide * dElevDiff
                dYCRD(11) = dYCRD(9) - v9
                dXCRDn(12) = dXCRDn(2) - iPMSide * dElevDiff
                dYCRD(12) = dYCRD(10) - v9

                ' Get collections
                Dim oPoints As PointCollection = .Points
                Dim oLinks As LinkCollection = .Links
                Dim oShapes As ShapeCollection = .Shapes

                ' Point slots match the coordinate indexes; slots whose depth is 0 stay Nothing
                ' and are never linked.
                Dim aPoints(12) As Point    ' 12 点を取得(OK!)
                Dim aLinks(16) As Link
                Dim aShapes(5) As Shape

                ' Add Points
                aPoints(1) = oPoints.Add(dXCRDn(1), dYCRD(1), aCodes(1, 0))
                aPoints(2) = oPoints.Add(dXCRDn(2), dYCRD(2), aCodes(2, 0))
                ' After validation v5 is never negative, so points 3 and 4 always exist, even at
                ' zero depth.
                If v5 >= 0.0 Then
                    aPoints(3) = oPoints.Add(dXCRDn(3), dYCRD(3), aCodes(3, 0))
                    aPoints(4) = oPoints.Add(dXCRDn(4), dYCRD(4), aCodes(4, 0))
                End If
                If v6 > 0.0 Then
                    aPoints(5) = oPoints.Add(dXCRDn(5), dYCRD(5), aCodes(5, 0))
                    aPoints(6) = oPoints.Add(dXCRDn(6), dYCRD(6), aCodes(6, 0))
                End If
                If v7 > 0.0 Then
                    aPoints(7) = oPoints.Add(dXCRDn(7), dYCRD(7), aCodes(7, 0))
                    aPoints(8) = oPoints.Add(dXCRDn(8), dYCRD(8), aCodes(8, 0))
                End If
                ' Points 9 and 10 take the Base codes from slots 11 and 12, and points 11 and 12
                ' take the Sub codes from slots 9 and 10, matching the upper and lower of these
                ' two levels.
                aPoints(9) = oPoints.Add(dXCRDn(9), dYCRD(9), aCodes(11, 0))
                aPoints(10) = oPoints.Add(dXCRDn(10), dYCRD(10), aCodes(12, 0))
                aPoints(11) = oPoints.Add(dXCRDn(11), dYCRD(11), aCodes(9, 0))
                aPoints(12) = oPoints.Add(dXCRDn(12), dYCRD(12), aCodes(10, 0))

                If v2 > 0 Then oPoints.Add(dX(0), dY(0), aCodes(13, 0))
                If (n > 1) Then
                    ' Stops at n - 1 because the last lane end lands on point 2. The lane code
                    ' gets the index appended, so with the code L the first break point is coded
                    ' L1.
                    For i = 1 To n - 1
                        oPoints.Add(dX(i), dY(i), aCodes(14, 0) & i)
                    Next
                End If
                'right BaseAxisOffset point 2005.03.03
                If v12 = 1 Then
                    ' Because of dDefaultSlopeOffset, this point at (±v10, 0) lies on the top
                    ' surface.
                    oPoints.Add(v10 * (-1), 0, aCodes(15, 0))
                Else
                    oPoints.Add(v10, 0, aCodes(15, 0))
                End If

                ' oTempLinks keeps the uncoded partner links made when only one of Pave2 or Pave3
                ' is present; oTempPTs is refilled before every Add.
                Dim oTempLinks(2) As Link
                Dim oTempPTs(1) As Point
                oTempPTs(0) = aPoints(1)
                oTempPTs(1) = aPoints(2)
                aLinks(1) = oLinks.Add(oTempPTs, aLinkCodes(1, 0))
                ' The top link carries two codes: the Top code and the Pave code.
                aLinks(1).Codes.Add(aLinkCodes(1, 1))

                oTempPTs(0) = aPoints(4)
                oTempPTs(1) = aPoints(3)
                ' The Pave1 bottom runs from edge to crown, opposite to the top link.
                aLinks(2) = oLinks.Add(oTempPTs, aLinkCodes(2, 0))
                ' Four cases follow: both middle bands present, neither present, only Pave3, or
                ' only Pave2. Link and shape numbering stays fixed across all four cases, so a
                ' missing band leaves its slots empty.
                If v6 > 0.0 And v7 > 0.0 Then
                    oTempPTs(0) = aPoints(5)
                    oTempPTs(1) = aPoints(6)
                    aLinks(3) = oLinks.Add(oTempPTs, aLinkCodes(3, 0))
                    oTempPTs(0) = aPoints(8)
                    oTempPTs(1) = aPoints(7)
                    aLinks(4) = oLinks.Add(oTempPTs, aLinkCodes(4, 0))
                Else
                    If v6 <= 0.0 And v7 <= 0.0 Then

                    Else
                        If v6 <= 0.0 And v7 > 0.0 Then
                            oTempPTs(0) = aPoints(7)
                            oTempPTs(1) = aPoints(8)
                            ' When only Pave3 exists, a second uncoded link joins points 7 and 8
                            ' in the opposite order; each of the two links borders a different
                            ' shape below.
                            oTempLinks(1) = oLinks.Add(oTempPTs, "")
                            oTempPTs(0) = aPoints(8)
                            oTempPTs(1) = aPoints(7)
                            aLinks(4) = oLinks.Add(oTempPTs, aLinkCodes(4, 0))
                        Else ' v6 > 0.0 And v7 <= 0.0 Then
                            oTempPTs(0) = aPoints(6)
                            oTempPTs(1) = aPoints(5)
                            ' When only Pave2 exists, the uncoded link from 6 to 5 later closes
                            ' shape 4, while the coded link 3 closes shape 2.
                            oTempLinks(2) = oLinks.Add(oTempPTs, "")
                            oTempPTs(0) = aPoints(5)
                            oTempPTs(1) = aPoints(6)
                            aLinks(3) = oLinks.Add(oTempPTs, aLinkCodes(3, 0))
                        End If
                    End If
                End If

                ' The Base link joins points 9 and 10; the bottom link from 12 to 11 gets the
                ' Subbase and Datum codes.
                oTempPTs(0) = aPoints(9)
                oTempPTs(1) = aPoints(10)
                aLinks(5) = oLinks.Add(oTempPTs, aLinkCodes(5, 0))
                oTempPTs(0) = aPoints(12)
                oTempPTs(1) = aPoints(11)
                aLinks(6) = oLinks.Add(oTempPTs, aLinkCodes(6, 0))
                aLinks(6).Codes.Add(aLinkCodes(7, 0))

                ' These short, nearly vertical links close the sides of the top band between the
                ' surface and the Pave1 bottom.
                oTempPTs(0) = aPoints(3)
                oTempPTs(1) = aPoints(1)
                aLinks(7) = oLinks.Add(oTempPTs, "")    ' Collapsed link

                oTempPTs(0) = aPoints(2)
                oTempPTs(1) = aPoints(4)
                aLinks(8) = oLinks.Add(oTempPTs, "")  ' Collapsed link

                ' Side links connect each existing band bottom to the next existing one, down to
                ' points 9 and 10.
                If v6 > 0.0 And v7 > 0.0 Then
                    oTempPTs(0) = aPoints(3)
                    oTempPTs(1) = aPoints(5)
                    aLinks(9) = oLinks.Add(oTempPTs, "")    ' Collapsed link

                    oTempPTs(0) = aPoints(6)
                    oTempPTs(1) = aPoints(4)
                    aLinks(10) = oLinks.Add(oTempPTs, "")  ' Collapsed link

                    oTempPTs(0) = aPoints(7)
                    oTempPTs(1) = aPoints(5)
                    aLinks(11) = oLinks.Add(oTempPTs, "")

                    oTempPTs(0) = aPoints(6)
                    oTempPTs(1) = aPoints(8)
                    aLinks(12) = oLinks.Add(oTempPTs, "")

                    oTempPTs(0) = aPoints(7)
                    oTempPTs(1) = aPoints(9)
                    aLinks(13) = oLinks.Add(oTempPTs, "")

                    oTempPTs(0) = aPoints(10)
                    oTempPTs(1) = aPoints(8)
                    aLinks(14) = oLinks.Add(oTempPTs, "")
                Else
                    If v6 <= 0.0 And v7 <= 0.0 Then
                        ' With no middle bands, the sides run straight from the Pave1 bottom to
                        ' points 9 and 10.
                        oTempPTs(0) = aPoints(3)
                        oTempPTs(1) = aPoints(9)
                        aLinks(13) = oLinks.Add(oTempPTs, "")
                        oTempPTs(0) = aPoints(10)
                        oTempPTs(1) = aPoints(4)
                        aLinks(14) = oLinks.Add(oTempPTs, "")
                    Else
                        If v6 <= 0.0 And v7 > 0.0 Then
                            ' Points 5 and 6 are absent here, so the sides go from 3 and 4 to 7
                            ' and 8, then on to 9 and 10.
                            oTempPTs(0) = aPoints(3)
                            oTempPTs(1) = aPoints(7)
                            aLinks(11) = oLinks.Add(oTempPTs, "")  ' Collapsed link
                            oTempPTs(0) = aPoints(8)
                            oTempPTs(1) = aPoints(4)
                            aLinks(12) = oLinks.Add(oTempPTs, "")  ' Collapsed link
                            oTempPTs(0) = aPoints(7)
                            oTempPTs(1) = aPoints(9)
                            aLinks(13) = oLinks.Add(oTempPTs, "")  ' Collapsed link
                            oTempPTs(0) = aPoints(10)
                            oTempPTs(1) = aPoints(8)
                            aLinks(14) = oLinks.Add(oTempPTs, "")  ' Collapsed link
                        Else  ' v6 > 0.0 And v7 <= 0.0
                            ' Points 7 and 8 are absent here, so the sides go from 3 and 4 to 5
                            ' and 6, then on to 9 and 10.
                            oTempPTs(0) = aPoints(3)
                            oTempPTs(1) = aPoints(5)
                            aLinks(9) = oLinks.Add(oTempPTs, "")  ' Collapsed link
                            oTempPTs(0) = aPoints(6)
                            oTempPTs(1) = aPoints(4)
                            aLinks(10) = oLinks.Add(oTempPTs, "")  ' Collapsed link
                            oTempPTs(0) = aPoints(5)
                            oTempPTs(1) = aPoints(9)
                            aLinks(13) = oLinks.Add(oTempPTs, "")  ' Collapsed link
                            oTempPTs(0) = aPoints(10)
                            oTempPTs(1) = aPoints(6)
                            aLinks(14) = oLinks.Add(oTempPTs, "")  ' Collapsed link
                        End If
                    End If
                End If

                ' Sides of the lowest band, from points 9 and 10 down to 11 and 12.
                oTempPTs(0) = aPoints(11)
                oTempPTs(1) = aPoints(9)
                aLinks(15) = oLinks.Add(oTempPTs, "")

                oTempPTs(0) = aPoints(10)
                oTempPTs(1) = aPoints(12)
                aLinks(16) = oLinks.Add(oTempPTs, "")
                '2011.06.24
                Dim oTempLinks1(3) As Link
                oTempLinks1(0) = aLinks(1)
                oTempLinks1(1) = aLinks(8)
                oTempLinks1(2) = aLinks(2)
                oTempLinks1(3) = aLinks(7)
                ' Shape 1 is the band between the top surface and the Pave1 bottom (depth v5),
                ' bounded by links 1, 8, 2 and 7.
                aShapes(1) = oShapes.Add(oTempLinks1, aShapeCodes(1))
                '2014.03.04
                If v6 > 0.0 And v7 > 0.0 Then
                    oTempLinks1(0) = aLinks(2)
                    oTempLinks1(1) = aLinks(9)
                    oTempLinks1(2) = aLinks(3)
                    oTempLinks1(3) = aLinks(10)
                    aShapes(2) = oShapes.Add(oTempLinks1, aShapeCodes(2))
                    oTempLinks1(0) = aLinks(3)
                    oTempLinks1(1) = aLinks(12)
                    oTempLinks1(2) = aLinks(4)
                    oTempLinks1(3) = aLinks(11)
                    aShapes(3) = oShapes.Add(oTempLinks1, aShapeCodes(3))
                    oTempLinks1(0) = aLinks(4)
                    oTempLinks1(1) = aLinks(13)
                    oTempLinks1(2) = aLinks(5)
                    oTempLinks1(3) = aLinks(14)
                    aShapes(4) = oShapes.Add(oTempLinks1, aShapeCodes(4))

                Else
                    If v6 <= 0.0 And v7 <= 0.0 Then
                        ' With no middle bands, shape 4 spans from the Pave1 bottom down to points
                        ' 9 and 10.
                        oTempLinks1(0) = aLinks(2)
                        oTempLinks1(1) = aLinks(13)
                        oTempLinks1(2) = aLinks(5)
                        oTempLinks1(3) = aLinks(14)
                        aShapes(4) = oShapes.Add(oTempLinks1, aShapeCodes(4))

                    Else
                        If v6 <= 0.0 And v7 > 0.0 Then
                            ' Shape 3 spans points 3 and 4 down to 7 and 8, closed by the uncoded
                            ' 7-to-8 link, and shape 4 uses the coded link 4.
                            oTempLinks1(0) = aLinks(2)
                            oTempLinks1(1) = aLinks(11)
                            oTempLinks1(2) = oTempLinks(1)
                            oTempLinks1(3) = aLinks(12)
                            aShapes(3) = oShapes.Add(oTempLinks1, aShapeCodes(3))
                            oTempLinks1(0) = aLinks(4)
                            oTempLinks1(1) = aLinks(13)
                            oTempLinks1(2) = aLinks(5)
                            oTempLinks1(3) = aLinks(14)
                            aShapes(4) = oShapes.Add(oTempLinks1, aShapeCodes(4))
                        Else  ' v6 > 0.0 And v7 <= 0.0 Then
                            oTempLinks1(0) = aLinks(2)
                            oTempLinks1(1) = aLinks(9)
                            oTempLinks1(2) = aLinks(3)
                            oTempLinks1(3) = aLinks(10)
                            aShapes(2) = oShapes.Add(oTempLinks1, aShapeCodes(2))
                            ' Shape 4 is closed by the uncoded 6-to-5 link, while shape 2 above
                            ' uses the coded link 3.
                            oTempLinks1(0) = oTempLinks(2)
                            oTempLinks1(1) = aLinks(13)
                            oTempLinks1(2) = aLinks(5)
                            oTempLinks1(3) = aLinks(14)
                            aShapes(4) = oShapes.Add(oTempLinks1, aShapeCodes(4))
                        End If
                    End If
                End If

                oTempLinks1(0) = aLinks(5)
                oTempLinks1(1) = aLinks(16)
                oTempLinks1(2) = aLinks(6)
                oTempLinks1(3) = aLinks(15)
                ' The lowest band, between points 9 and 10 and points 11 and 12, takes the fifth
                ' shape code.
                aShapes(5) = oShapes.Add(oTempLinks1, aShapeCodes(5))

            End With
        Catch ex As Exception
            ' Any exception, including a lane width field that cannot be parsed, ends the drawing
            ' here and is logged.
            Utilities.RecordError(Err.Number, Err.Description, Err.Source)
        End Try
    End Sub

    ''' <summary>
    ''' Copies code strings from the shared CodesSpecific table into the arrays DrawImplement
    ''' indexes; the structure is filled on first use and reused afterwards.
    ''' </summary>
    Private Sub LaneOutsideSuperJP_FillCodesFromTable(ByRef sPointCodeArray(,) As String, ByRef sLinkCodeArray(,) As String, ByRef sShapeCodeArray() As String)
        If CodesSpecific.g_AllCodes.g_bCodesStructureFilled = False Then CodesSpecific.FillCodeStructure()

        sPointCodeArray(1, 0) = CodesSpecific.g_AllCodes.g_sCrown.sCode ' Ａ
        sPointCodeArray(2, 0) = CodesSpecific.g_AllCodes.g_sETW.sCode ' Ｂ
        sPointCodeArray(3, 0) = CodesSpecific.g_AllCodes.g_sCrown_Pave1.sCode ' Ｃ 
        sPointCodeArray(4, 0) = CodesSpecific.g_AllCodes.g_sETW_Pave1.sCode   ' Ｄ 
        sPointCodeArray(5, 0) = CodesSpecific.g_AllCodes.g_sCrown_Pave2.sCode ' Ｅ 
        sPointCodeArray(6, 0) = CodesSpecific.g_AllCodes.g_sETW_Pave2.sCode   ' Ｆ 
        sPointCodeArray(7, 0) = CodesSpecific.g_AllCodes.g_sCrown_Pave3.sCode ' Ｇ 
        sPointCodeArray(8, 0) = CodesSpecific.g_AllCodes.g_sETW_Pave3.sCode   ' Ｈ 
        ' Slot 9 holds the Sub code and slot 11 the Base code; DrawImplement reads them crosswise
        ' for points 9 and 11.
        sPointCodeArray(9, 0) = CodesSpecific.g_AllCodes.g_sCrown_Sub.sCode   ' Ｉ 
        sPointCodeArray(10, 0) = CodesSpecific.g_AllCodes.g_sETW_Sub.sCode    ' Ｊ 
        sPointCodeArray(11, 0) = CodesSpecific.g_AllCodes.g_sCrown_Base.sCode ' Ｋ 
        sPointCodeArray(12, 0) = CodesSpecific.g_AllCodes.g_sETW_Base.sCode   ' Ｌ 
        sPointCodeArray(13, 0) = CodesSpecific.g_AllCodes.g_sSH_In.sCode
        sPointCodeArray(14, 0) = CodesSpecific.g_AllCodes.g_sLane.sCode
        sPointCodeArray(15, 0) = CodesSpecific.g_AllCodes.g_sBaseAxisOffset.sCode

        sLinkCodeArray(1, 0) = CodesSpecific.g_AllCodes.g_sTop.sCode
        ' Link 1 takes a second code in column 1; every other link uses column 0 only.
        sLinkCodeArray(1, 1) = CodesSpecific.g_AllCodes.g_sPave.sCode
        sLinkCodeArray(2, 0) = CodesSpecific.g_AllCodes.g_sPave1.sCode
        sLinkCodeArray(3, 0) = CodesSpecific.g_AllCodes.g_sPave2.sCode
        sLinkCodeArray(4, 0) = CodesSpecific.g_AllCodes.g_sPave3.sCode
        sLinkCodeArray(5, 0) = CodesSpecific.g_AllCodes.g_sBase.sCode
        sLinkCodeArray(6, 0) = CodesSpecific.g_AllCodes.g_sSubbase.sCode
        sLinkCodeArray(7, 0) = CodesSpecific.g_AllCodes.g_sDatum.sCode

        sShapeCodeArray(1) = CodesSpecific.g_AllCodes.g_sPave.sCode ' {Pave}
        sShapeCodeArray(2) = CodesSpecific.g_AllCodes.g_sPave1.sCode ' {P1} 
        sShapeCodeArray(3) = CodesSpecific.g_AllCodes.g_sPave2.sCode ' {P2} 
        sShapeCodeArray(4) = CodesSpecific.g_AllCodes.g_sPave3.sCode ' {P3} 
        sShapeCodeArray(5) = CodesSpecific.g_AllCodes.g_sBase.sCode ' {B}（王冠部）
    End Sub

    ''' <summary>
    ''' Counts the comma-separated fields after trimming, and writes the trimmed text back to the
    ''' caller through ByRef. For example, "3.0" gives 1 and "1.5,2.0" gives 2. Empty text gives 0,
    ''' and a single trailing comma, as in "1.5,", adds no field.
    ''' </summary>
    Private Function GetLaneWidthSoloNumber(ByRef sLaneWidthSolo As String) As Integer
        sLaneWidthSolo = Trim(sLaneWidthSolo)
        If Len(sLaneWidthSolo) = 0 Then
            GetLaneWidthSoloNumber = 0
        Else
            Dim i As Integer = 1
            Dim j As Integer
            Dim n As Integer = 1
            Do
                If InStr(i, sLaneWidthSolo, ",") > 0 Then
                    j = InStr(i, sLaneWidthSolo, ",")
                Else
                    j = Len(sLaneWidthSolo)
                End If
                ' The loop ends when the comma found, or the end of text, is the last character.
                If j = Len(sLaneWidthSolo) Then Exit Do
                n = n + 1
                i = j + 1
            Loop
            GetLaneWidthSoloNumber = n
        End If
    End Function

    ''' <summary>
    ''' Fills indexes 1..n of the array with the fields, using the same scan as
    ''' GetLaneWidthSoloNumber so the two agree on n. CDbl throws on an empty or non-numeric field,
    ''' such as the gap in "1.5,,2".
    ''' </summary>
    Private Sub GetLaneWidthSoloArray(ByRef sLaneWidthSolo As String, ByRef oLaneWidthSoloArray As Double())
        sLaneWidthSolo = Trim(sLaneWidthSolo)
        Dim i As Integer = 1
        Dim j As Integer
        Dim n As Integer = 1
        Do
            If InStr(i, sLaneWidthSolo, ",") > 0 Then
                j = InStr(i, sLaneWidthSolo, ",")
                ' Takes the text between the current start and the comma, excluding the comma.
                oLaneWidthSoloArray(n) = CDbl(Mid(sLaneWidthSolo, i, j - i)) '-- this is length
            Else
                j = Len(sLaneWidthSolo)
                ' The last field runs from the current start to the end of the text.
                oLaneWidthSoloArray(n) = CDbl(Mid(sLaneWidthSolo, i, Len(sLaneWidthSolo) - i + 1)) '-- this is length
            End If
            If j = Len(sLaneWidthSolo) Then Exit Do
            n = n + 1
            i = j + 1
        Loop
    End Sub

End Class
