' Builds a shoulder drain cross-section for a Civil 3D corridor subassembly from two long
' parameters, Side and Type. DrawImplement picks one of four dimension rows by Type and mirrors X
' by Side. It then places fifteen points, joins them with seventeen links and groups some of those
' links into three shapes. Point, link and shape codes come from the shared g_AllCodes table
' through ShoulderDrain_FillCodesFromTable, which DrawImplement calls before it adds any point.
' Each override hands errors to RecordError.
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime

Public Class ShoulderDrain
    Inherits SATemplate

    Private Structure TYPEPARAMETER
        Public B As Double 'Lưng cống rãnh
        Public H As Double 'Bề rộng tấm đan
        Public B1 As Double 'Bề rộng cống rãnh đến lòng rãnh
        Public B2 As Double 'Kích thước từ tim đường đi ngược vào
        Public B3 As Double 'Tim đường đến tấm đan
        Public H2 As Double 'Độ sâu từ mép đường xuống đáy
    End Structure

    ''' <summary>
    ''' Default Side is 0, which leaves nLeftOrRight at 1 in DrawImplement so X values stay
    ''' positive.
    ''' </summary>
    Const c_nSide As Integer = 0
    ''' <summary>
    ''' Default Type is 1, the first filled row of the dimension table.
    ''' </summary>
    Const c_dblShoulderDrainTypeDefault As Integer = 1


    ''' <summary>
    ''' Adds no logical names beyond what the base call registers.
    ''' </summary>
    Protected Overrides Sub GetLogicalNamesImplement(corridorState As CorridorState)
        MyBase.GetLogicalNamesImplement(corridorState)
        On Error GoTo ErrorHandler


        Exit Sub
ErrorHandler:
        Call RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>
    ''' Side and Type are registered as long parameters, so a new instance draws type 1 with
    ''' unmirrored X.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(corridorState As CorridorState)
        MyBase.GetInputParametersImplement(corridorState)
        On Error GoTo ErrorHandler

        With corridorState.ParamsLong
            .Add("Side", c_nSide)
            .Add("Type", c_dblShoulderDrainTypeDefault)
        End With
        Exit Sub
ErrorHandler:
        Call RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    Protected Overrides Sub GetOutputParametersImplement(corridorState As CorridorState)
        MyBase.GetOutputParametersImplement(corridorState)
        On Error GoTo ErrorHandler

        With corridorState.ParamsLong
            ' Side and Type are registered again with Input access; a Nothing result is
            ' skipped.
            Dim param = .Add("Side", c_nSide)
            If Not param Is Nothing Then param.Access = ParamAccessType.Input
            param = .Add("Type", c_dblShoulderDrainTypeDefault)
            If Not param Is Nothing Then param.Access = ParamAccessType.Input
        End With
        Exit Sub
ErrorHandler:
        Call RecordError(Err.Number, Err.Description, Err.Source)
    End Sub

    Protected Overrides Sub DrawImplement(corridorState As CorridorState)
        Try
            'Input parameters
            Dim l_TypeOfData(4) As TYPEPARAMETER
            ' Only rows 1 to 4 are filled, so Type maps straight onto a row index and row 0 stays
            ' all zero. B3 is not read anywhere below.
            l_TypeOfData(1).B = 0.25 : l_TypeOfData(1).H = 0.1 : l_TypeOfData(1).B1 = 0.35 : l_TypeOfData(1).B2 = 0 : l_TypeOfData(1).B3 = 0.45 : l_TypeOfData(1).H2 = 0.08
            l_TypeOfData(2).B = 0.25 : l_TypeOfData(2).H = 0.1 : l_TypeOfData(2).B1 = 0.45 : l_TypeOfData(2).B2 = 0.1 : l_TypeOfData(2).B3 = 0.55 : l_TypeOfData(2).H2 = 0.085
            l_TypeOfData(3).B = 0.3 : l_TypeOfData(3).H = 0.1 : l_TypeOfData(3).B1 = 0.5 : l_TypeOfData(3).B2 = 0.1 : l_TypeOfData(3).B3 = 0.6 : l_TypeOfData(3).H2 = 0.09
            l_TypeOfData(4).B = 0.35 : l_TypeOfData(4).H = 0.1 : l_TypeOfData(4).B1 = 0.55 : l_TypeOfData(4).B2 = 0.1 : l_TypeOfData(4).B3 = 0.65 : l_TypeOfData(4).H2 = 0.095
            With corridorState
                Dim nSide As Object
                ' If the parameter lookup throws, the default is used instead.
                Try
                    nSide = corridorState.ParamsLong.Value("Side")
                Catch ex As Exception
                    nSide = c_nSide
                End Try
                Dim nLeftOrRight As Double = 1
                ' Only Side = 1 flips the sign of every X offset below. Any other value keeps the
                ' positive direction.
                If nSide = 1 Then nLeftOrRight = -1

                Dim nType As Object
                Try
                    ' nType is used directly as the array index. A value past 4 throws, and the
                    ' outer Catch records it, ending the draw.
                    nType = corridorState.ParamsLong.Value("Type")
                Catch ex As Exception
                    nType = c_dblShoulderDrainTypeDefault
                End Try

                'Input codes from ShoulderDrain.xml
                Dim sPointCodeArray(5, 0) As String
                Dim sLinkCodeArray(2) As String
                Dim sShapeCodeArray(3) As String

                ' Must run before the points are added, because p1 to p5 take their codes from
                ' sPointCodeArray.
                Call ShoulderDrain_FillCodesFromTable(sPointCodeArray, sLinkCodeArray, sShapeCodeArray)

                'Define Value for create Points and Links
                Dim dblLenH1 As Double = 0.001

                Dim X As Double
                Dim Y As Double

                X = 0
                Y = 0
                ' p1 is the attachment origin. Its code is added after creation, while p2 to p5
                ' get their codes as an argument to Add.
                Dim p1 As Point = .Points.Add(X, Y, "")
                p1.Codes.Add(sPointCodeArray(1, 0))

                X = 0 + l_TypeOfData(nType).B2 * nLeftOrRight
                ' p2 drops by 5% of B2. For type 2 on Side 0, p2 lands at (0.1, -0.005).
                Y = -0 - l_TypeOfData(nType).B2 * 0.05
                Dim p2 As Point = .Points.Add(X, Y, sPointCodeArray(2, 0))

                X = 0 + l_TypeOfData(nType).B2 * nLeftOrRight + l_TypeOfData(nType).B * nLeftOrRight
                ' p3 sits 0.055 above the depth H2. For type 1 this gives -(0.08 - 0.055) = -0.025
                ' at X = 0.25.
                Y = -(l_TypeOfData(nType).H2 - 0.055)
                Dim p3 As Point = .Points.Add(X, Y, sPointCodeArray(3, 0))

                ' The extra dblLenH1 step of 0.001 keeps p4 just outside p3, so the p3-p4 link is
                ' not exactly vertical.
                X = 0 + l_TypeOfData(nType).B2 * nLeftOrRight + l_TypeOfData(nType).B * nLeftOrRight + dblLenH1 * nLeftOrRight
                ' p4 rises by H above p3. For type 1 it ends at (0.251, 0.075).
                Y = -(l_TypeOfData(nType).H2 - 0.055) + l_TypeOfData(nType).H
                Dim p4 As Point = .Points.Add(X, Y, sPointCodeArray(4, 0))

                ' p5 shares p4's height, so the p4-p5 link is level and ends at B1.
                X = 0 + l_TypeOfData(nType).B1 * nLeftOrRight
                Y = -(l_TypeOfData(nType).H2 - 0.055) + l_TypeOfData(nType).H
                Dim p5 As Point = .Points.Add(X, Y, sPointCodeArray(5, 0))

                ' p6 and p7 sit at depth H2 below B1 and the origin, so the outline can close back
                ' up to p1.
                X = 0 + l_TypeOfData(nType).B1 * nLeftOrRight
                Y = -(l_TypeOfData(nType).H2)
                Dim p6 As Point = .Points.Add(X, Y, "")

                X = 0
                Y = -(l_TypeOfData(nType).H2)
                Dim p7 As Point = .Points.Add(X, Y, "")

                X = 0
                Y = -(l_TypeOfData(nType).H2) - 0.02
                ' p8 and p9 lie 0.02 under p7 and p6, forming a thin strip beneath the outline.
                Dim p8 As Point = .Points.Add(X, Y, "")

                X = 0 + l_TypeOfData(nType).B1 * nLeftOrRight
                Y = -(l_TypeOfData(nType).H2) - 0.02
                Dim p9 As Point = .Points.Add(X, Y, "")

                ' p10 to p13 form a rectangle. It reaches 0.05 past 0 and past B1, and spans from
                ' 0.02 to 0.12 below H2.
                X = 0 - 0.05 * nLeftOrRight
                Y = -(l_TypeOfData(nType).H2) - 0.02
                Dim p10 As Point = .Points.Add(X, Y, "")

                X = 0 + (l_TypeOfData(nType).B1 + 0.05) * nLeftOrRight
                Y = -(l_TypeOfData(nType).H2) - 0.02
                Dim p11 As Point = .Points.Add(X, Y, "")

                X = 0 + (l_TypeOfData(nType).B1 + 0.05) * nLeftOrRight
                Y = -(l_TypeOfData(nType).H2) - 0.12
                Dim p12 As Point = .Points.Add(X, Y, "")

                X = 0 - 0.05 * nLeftOrRight
                Y = -(l_TypeOfData(nType).H2) - 0.12
                Dim p13 As Point = .Points.Add(X, Y, "")

                ' p14 and p15 sit on the rectangle's bottom edge, inset by dblLenH1 from 0 and
                ' from B1.
                X = 0 + dblLenH1 * nLeftOrRight
                Y = -(l_TypeOfData(nType).H2) - 0.12
                Dim p14 As Point = .Points.Add(X, Y, "")

                X = 0 + l_TypeOfData(nType).B1 * nLeftOrRight - dblLenH1 * nLeftOrRight
                Y = -(l_TypeOfData(nType).H2) - 0.12
                Dim p15 As Point = .Points.Add(X, Y, "")

                'Create Links
                Dim links As LinkCollection = .Links

                Dim pArrayLink(1) As Point

                Dim aLink(16) As Link
                ' Links 0 to 3 trace the top from p1 to p5 with the first link code. Links 4 to 6
                ' run down, across and back up to p1 with no code.
                pArrayLink(0) = p1 : pArrayLink(1) = p2 : aLink(0) = links.Add(pArrayLink, sLinkCodeArray(1))
                pArrayLink(0) = p2 : pArrayLink(1) = p3 : aLink(1) = links.Add(pArrayLink, sLinkCodeArray(1))
                pArrayLink(0) = p3 : pArrayLink(1) = p4 : aLink(2) = links.Add(pArrayLink, sLinkCodeArray(1))
                pArrayLink(0) = p4 : pArrayLink(1) = p5 : aLink(3) = links.Add(pArrayLink, sLinkCodeArray(1))
                pArrayLink(0) = p5 : pArrayLink(1) = p6 : aLink(4) = links.Add(pArrayLink, "")
                pArrayLink(0) = p6 : pArrayLink(1) = p7 : aLink(5) = links.Add(pArrayLink, "")
                pArrayLink(0) = p7 : pArrayLink(1) = p1 : aLink(6) = links.Add(pArrayLink, "")
                ' Links 7 to 9 together with link 5 enclose the strip p6-p7-p8-p9. Link 5 is
                ' therefore shared with the first shape.
                pArrayLink(0) = p9 : pArrayLink(1) = p6 : aLink(7) = links.Add(pArrayLink, "")
                pArrayLink(0) = p8 : pArrayLink(1) = p9 : aLink(8) = links.Add(pArrayLink, "")
                pArrayLink(0) = p7 : pArrayLink(1) = p8 : aLink(9) = links.Add(pArrayLink, "")
                ' Links 10 to 13 close the rectangle p10-p11-p12-p13.
                pArrayLink(0) = p10 : pArrayLink(1) = p11 : aLink(10) = links.Add(pArrayLink, "")
                pArrayLink(0) = p11 : pArrayLink(1) = p12 : aLink(11) = links.Add(pArrayLink, "")
                pArrayLink(0) = p12 : pArrayLink(1) = p13 : aLink(12) = links.Add(pArrayLink, "")
                pArrayLink(0) = p13 : pArrayLink(1) = p10 : aLink(13) = links.Add(pArrayLink, "")
                ' Links 14 and 15 join the strip's corners to the rectangle's top corners and
                ' belong to no shape.
                pArrayLink(0) = p8 : pArrayLink(1) = p10 : aLink(14) = links.Add(pArrayLink, "")
                pArrayLink(0) = p9 : pArrayLink(1) = p11 : aLink(15) = links.Add(pArrayLink, "")
                ' Link 16 runs along the rectangle's bottom with the second link code and belongs
                ' to no shape.
                pArrayLink(0) = p14 : pArrayLink(1) = p15 : aLink(16) = links.Add(pArrayLink, sLinkCodeArray(2))

                'Create shape(s)
                Dim shapes As ShapeCollection = .Shapes

                ' Shapes are stored from index 1, matching sShapeCodeArray, so index 0 stays
                ' empty.
                Dim aShape(3) As Shape
                Dim aArrayShape(6) As Link
                ' Links 0 to 6 are passed in order, walking the closed loop p1 through p7 and back
                ' to p1.
                aArrayShape(0) = aLink(0) : aArrayShape(1) = aLink(1) : aArrayShape(2) = aLink(2) : aArrayShape(3) = aLink(3) : aArrayShape(4) = aLink(4) : aArrayShape(5) = aLink(5) : aArrayShape(6) = aLink(6)
                aShape(1) = shapes.Add(aArrayShape, sShapeCodeArray(1))

                ' ReDim without Preserve drops the previous link references and gives four slots.
                ReDim aArrayShape(3)
                ' The order 7, 5, 9, 8 walks p9, p6, p7, p8 and back to p9 around the strip.
                aArrayShape(0) = aLink(7) : aArrayShape(1) = aLink(5) : aArrayShape(2) = aLink(9) : aArrayShape(3) = aLink(8)
                aShape(2) = shapes.Add(aArrayShape, sShapeCodeArray(2))

                ReDim aArrayShape(3)
                ' Links 10 to 13 walk the rectangle p10, p11, p12, p13 in order.
                aArrayShape(0) = aLink(10) : aArrayShape(1) = aLink(11) : aArrayShape(2) = aLink(12) : aArrayShape(3) = aLink(13)
                aShape(3) = shapes.Add(aArrayShape, sShapeCodeArray(3))

            End With

        Catch ex As Exception
            ' Any exception in the draw, including a bad Type index, ends here and is recorded
            ' like the other overrides' errors.
            Call RecordError(Err.Number, Err.Description, Err.Source)
        End Try
    End Sub

#Region "Fill codes from table"
    'When Modify codes then Modify ShoulderDrain.xml
    Private Sub ShoulderDrain_FillCodesFromTable(ByRef sPointCodeArray As String(,), ByRef sLinkCodeArray As String(), ByRef sShapeCodeArray As String())
        ' The shared code structure is filled once on first use, and later calls skip this step.
        If Not g_AllCodes.g_bCodesStructureFilled Then FillCodeStructure()

        ' Codes go into indexes 1 and up, matching the indexes DrawImplement reads. Index 0 of
        ' each array is never set.
        sPointCodeArray(1, 0) = g_AllCodes.g_sEod_S1.sCode
        sPointCodeArray(2, 0) = g_AllCodes.g_sEod_S2.sCode
        sPointCodeArray(3, 0) = g_AllCodes.g_sEod_S3.sCode
        sPointCodeArray(4, 0) = g_AllCodes.g_sEod_S4.sCode
        sPointCodeArray(5, 0) = g_AllCodes.g_sEod_S5.sCode

        ' Index 1 is used for the top-outline links and index 2 for link 16.
        sLinkCodeArray(1) = g_AllCodes.g_sTop.sCode
        sLinkCodeArray(2) = g_AllCodes.g_sDatum.sCode

        ' The shape codes follow the order in which DrawImplement adds the shapes: the outline,
        ' then the strip, then the rectangle.
        sShapeCodeArray(1) = g_AllCodes.g_sCurb.sCode
        sShapeCodeArray(2) = g_AllCodes.g_sLuc.sCode
        sShapeCodeArray(3) = g_AllCodes.g_sCobblstone.sCode
    End Sub
#End Region
End Class
