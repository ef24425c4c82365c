' Automates AutoCAD and Civil 3D from one command class. It queues command-line macros through
' SendStringToExecute, builds point-on-grid commands from a bounds buffer, and moves and resizes
' document windows. It also zooms the view, imports LandXML surfaces through COM, writes point
' lists to text files, saves preview images, and turns picked polylines into offset feature lines.
' SetCreatePointOnGrid fills m_aGridDoryoBaunds, and CreatePointOnGrid reads it, so the buffer
' must be filled first. CreateOffsets picks the offset sign through CheckDirection, which relies
' on CalcArea. CreateOffsets2 goes through OffsetCurve instead.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.IO
''' <summary>
''' Several command methods here are instance methods, and AutoCAD creates one instance of such a
''' class per document. The instance fields, such as the grid bounds buffer, therefore belong to
''' each document separately.
''' </summary>
Public Class ACADVBDotNetCls

    <CommandMethod("Send_Make3DPolyline")> _
    Public Sub Send_Make3DPolyline()

        'サンプル
        '3Dポリライン
        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument
        ' The arguments mean: activate the document, do not wrap up an inactive document, and do
        ' not echo. The leading "._" asks for the built-in, non-localized command name. The
        ' trailing space acts as Enter. The text is queued and runs once this command has
        ' returned.
        doc.SendStringToExecute("._3dpoly ", True, False, False)
    End Sub

    <CommandMethod("Send_ISOLATEOBJECTS")> _
    Public Sub Send_ISOLATEOBJECTS()

        'サンプル
        'オブジェクト選択分を残して消す
        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument

        ' Here vbCr ends the input instead of a trailing space. Without the "._" prefix, any
        ' redefinition or local name of the command applies.
        doc.SendStringToExecute("ISOLATEOBJECTS" + vbCr, True, False, False)

    End Sub

    <CommandMethod("Send_Offset")> _
    Public Sub Send_Offset()

        'オフセットでポリラインのコピー作成指定
        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument

        ' Only the command is started, so the offset distance and the objects are then prompted
        ' from the user.
        doc.SendStringToExecute("._Offset ", True, False, False)
    End Sub
    <CommandMethod("Send_ConvertPlines")> _
    Public Sub Send_ConvertPlines()
        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument

        '２Ｄポリラインの作成　ブロック内環境だが
        doc.SendStringToExecute("._AeccConvertPlines ", True, False, False)
        ' Both strings are queued in order, so the zoom text reaches the command line after the
        ' conversion command's text.
        doc.SendStringToExecute("._zoom _all ", True, False, False)

    End Sub

    <CommandMethod("Send_Convert3DPlines")> _
    Public Sub Send_Convert3DPlines()

        '3Ｄポリラインの作成　現在フォーカス中のオブジェクトで使える
        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument
        ' This starts the 3D polyline conversion and leaves its prompts to the user.
        doc.SendStringToExecute("._AeccConvert3dPolys ", True, False, False)

    End Sub
    <CommandMethod("SendACommandToAutoCAD")> _
    Public Sub SendACommandToAutoCAD()
        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument
        ' On the command line, each space acts as Enter. This string gives the centre 2,2,0, then
        ' the radius 4, which draws a circle of radius 4 around (2,2).
        doc.SendStringToExecute("._circle 2,2,0 4 ", True, False, False)
        ' Zooming to all afterwards brings the new circle into view.
        doc.SendStringToExecute("._zoom _all ", True, False, False)
    End Sub

    ''' <summary>
    ''' This is not a registered command, so it is meant to be called from code with the path of the
    ''' file to import.
    ''' </summary>
    Public Sub Send_AeccLandXMLIn(ByVal filename As String)

        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument
        ' The "-" form runs the command-line version of the import, so the file name is read from
        ' the prompt. The path is sent unquoted, and a space on the command line ends an entry.
        doc.SendStringToExecute(".-AeccLandXMLIn " & filename & vbCr, True, False, False)
        doc = Nothing

    End Sub

    ''' <summary>
    ''' This attaches a point cloud file by sending the file name and then several Enter keystrokes.
    ''' </summary>
    Public Sub Send_POINTCLOUDATTACH(ByVal filename As String)

        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument
        doc.SendStringToExecute(".-POINTCLOUDATTACH " & filename, True, False, False)
        ' The Enter strings queued after the file name accept the default answers of the prompts
        ' that follow it.
        doc.SendStringToExecute(" " & vbCr, True, False, False)
        doc.SendStringToExecute(" " & vbCr, True, False, False)
        doc.SendStringToExecute("" + vbCr, True, False, False)
        doc = Nothing

    End Sub

    <CommandMethod("Send_SurfaceFromPointCloud")> _
    Public Sub Send_SurfaceFromPointCloud()

        Dim doc As Document
        doc = Application.DocumentManager.MdiActiveDocument
        ' This starts surface creation from a point cloud and leaves the selection and settings to
        ' the user.
        doc.SendStringToExecute("._AeccSurfaceFromPointCloud ", True, False, False)
        doc = Nothing

    End Sub

    ''' <summary>
    ''' Holds one start/end pair as read by CreatePointOnGrid: the first corner and the opposite
    ''' corner of one grid area.
    ''' </summary>
    Public Structure SURFACEBOUNDS
        Dim StartPoint As SURFACEPOINT
        Dim EndPoint As SURFACEPOINT

    End Structure
    ''' <summary>
    ''' A plain XYZ triple, kept as a value type, so copies inside the array are independent.
    ''' </summary>
    Public Structure SURFACEPOINT
        Dim X As Double
        Dim Y As Double
        Dim Z As Double

    End Structure

    ''' <summary>
    ''' Starts as an empty array, so its Length is 0 before the first SetCreatePointOnGrid call, and
    ''' CreatePointOnGrid then adds no areas.
    ''' </summary>
    Dim m_aGridDoryoBaunds() As SURFACEBOUNDS = {}

    ''' <summary>
    ''' Appends one start/end pair to the bounds buffer. When bFirst is True, the buffer is replaced
    ''' by a single entry. For example, with two stored entries, l is 2 and ReDim Preserve to index
    ''' 2 grows the array to three elements; the new pair lands at index 2.
    ''' </summary>
    <CommandMethod("SetCreatePointOnGrid")> _
    Public Sub SetCreatePointOnGrid(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal ex As Double, ByVal ey As Double, ByVal ez As Double, Optional ByVal bFirst As Boolean = False)
        Dim l As Integer
        l = m_aGridDoryoBaunds.Length

        If bFirst = True Then
            l = 0
            ' ReDim without Preserve drops earlier entries, so a call with bFirst starts a new
            ' list of one element.
            ReDim m_aGridDoryoBaunds(l)
        Else
            ReDim Preserve m_aGridDoryoBaunds(l)
        End If
        m_aGridDoryoBaunds(l).StartPoint.X = sx
        m_aGridDoryoBaunds(l).StartPoint.Y = sy
        m_aGridDoryoBaunds(l).StartPoint.Z = sz
        m_aGridDoryoBaunds(l).EndPoint.X = ex
        m_aGridDoryoBaunds(l).EndPoint.Y = ey
        m_aGridDoryoBaunds(l).EndPoint.Z = ez
    End Sub

    <CommandMethod("CreatePointOnGrid")> _
    Public Sub CreatePointOnGrid(ByVal interval As Double)

        ' The transaction below wraps the command send. If a SystemException occurs, it is aborted
        ' instead of committed.
        Dim acDb As Database = Application.DocumentManager.MdiActiveDocument.Database

        Using pTrans As Transaction = acDb.TransactionManager.StartTransaction

            Try
                Dim doc As Document
                doc = Application.DocumentManager.MdiActiveDocument
                ' The COM document is used because SendCommand belongs to the COM interface rather
                ' than to the managed Document.
                Dim acDoc As Autodesk.AutoCAD.Interop.AcadDocument = Application.AcadApplication.ActiveDocument

                Dim CmdStr As String
                CmdStr = "-CreatePointOnGrid "
                Dim i As Integer

                ' For each stored area, this appends "start 0 interval interval end n ". For
                ' example, start (0,0,0), end (10,10,0) and interval 5 add "0,0,0 0 5 5 10,10,0 n
                ' ". An empty buffer leaves only the command name.
                For i = 0 To m_aGridDoryoBaunds.Length - 1
                    Dim startstr As String
                    startstr = m_aGridDoryoBaunds(i).StartPoint.X & "," & m_aGridDoryoBaunds(i).StartPoint.Y & "," & m_aGridDoryoBaunds(i).StartPoint.Z
                    Dim Endstr As String
                    Endstr = m_aGridDoryoBaunds(i).EndPoint.X & "," & m_aGridDoryoBaunds(i).EndPoint.Y & "," & m_aGridDoryoBaunds(i).EndPoint.Z
                    CmdStr &= startstr & " 0 " & interval.ToString & " " & interval.ToString & " " & Endstr & " n "

                Next
                ' The extra space acts as a final Enter, closing the last prompt of the command.
                CmdStr &= " "
                acDoc.SendCommand(CmdStr)
                doc = Nothing

                pTrans.Commit()
            Catch ex As SystemException

                If pTrans IsNot Nothing Then
                    pTrans.Abort()
                End If
            End Try
        End Using

    End Sub

    <CommandMethod("SizeDocumentWindow")> _
    Public Sub SizeDocumentWindow()
        Dim doc As Document
        ' Get the current document
        doc = Application.DocumentManager.MdiActiveDocument

        ' Set the working window as normal
        doc.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Normal

        ' Set the position of the current window
        Dim p As System.Windows.Point
        p = New System.Windows.Point(0, 0)
        ' Device-independent units are used for the location, and (0,0) puts the window at the
        ' top-left corner of the application's client area.
        doc.Window.DeviceIndependentLocation = p

        ' Set the working window size
        Dim s As System.Windows.Size
        s = New System.Windows.Size(400, 400)
        doc.Window.DeviceIndependentSize = s

    End Sub

    <CommandMethod("MinMaxDocumentWindow")> _
    Public Sub MinMaxDocumentWindow()
        Dim doc As Document
        ' Get the current document
        doc = Application.DocumentManager.MdiActiveDocument

        ' Set the document window as minimized
        doc.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Minimized
        ' The system-modal message box pauses between the two state changes, so each state can be
        ' seen before the next one is applied.
        MsgBox("Minimized", MsgBoxStyle.SystemModal, "MinMax")

        ' Set the document window as maximized
        doc.Window.WindowState = Autodesk.AutoCAD.Windows.Window.State.Maximized
        MsgBox("Maximized", MsgBoxStyle.SystemModal, "MinMax")
    End Sub

    <CommandMethod("CurrentDocWindowState")> _
    Public Sub CurrentDocWindowState()

        Dim doc As Document
        ' Get the current document
        doc = Application.DocumentManager.MdiActiveDocument

        ' The WindowState enum value is converted to its name, for example "Maximized", and shown
        ' in the message.
        MsgBox("The document window is " + doc.Window.WindowState.ToString(), MsgBoxStyle.OkOnly, "Window State")
    End Sub

    <CommandMethod("AddLightweightPolyline")> _
    Public Sub AddLightweightPolyline()

        ' Get the current document and database
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database

        ' Start a transaction
        Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction()

            ' Open the Block table for read
            Dim acBlkTbl As BlockTable
            ' The block table is only read, to look up the model space record, so the read mode is
            ' enough.
            acBlkTbl = acTrans.GetObject(acCurDb.BlockTableId,
                                         OpenMode.ForRead)

            ' Open the Block table record Model space for
            ' write
            Dim acBlkTblRec As BlockTableRecord
            acBlkTblRec = acTrans.GetObject(acBlkTbl(BlockTableRecord.ModelSpace),
                                            OpenMode.ForWrite)

            ' Create a polyline with two segments (3 points)
            Using acPoly As Polyline = New Polyline()
                ' The bulge and both widths are 0, so the segments are straight and thin. The
                ' vertices (2,4), (4,2) and (6,4) form a V with its low point at (4,2).
                acPoly.AddVertexAt(0, New Point2d(2, 4), 0, 0, 0)
                acPoly.AddVertexAt(1, New Point2d(4, 2), 0, 0, 0)
                acPoly.AddVertexAt(2, New Point2d(6, 4), 0, 0, 0)

                ' Add the new object to the block table record and 
                ' the transaction
                acBlkTblRec.AppendEntity(acPoly)
                ' The entity is first appended to model space and then registered with the
                ' transaction, so that the commit makes it permanent. Disposing the polyline at
                ' the end of Using closes it; it does not delete it.
                acTrans.AddNewlyCreatedDBObject(acPoly, True)
            End Using

            ' Save the new object to the database
            acTrans.Commit()
        End Using
    End Sub

    ' Define this function with the starting view as an argument.
    Public Sub Zoom(pMin As Point3d, pMax As Point3d, pCenter As Point3d, dFactor As Double)

        Dim doc As Document
        ' Get the current document
        doc = Application.DocumentManager.MdiActiveDocument

        ' Get the current database and start a transaction
        Dim db As Database = doc.Database

        ' Check if the drawing is currently in
        ' tilemode, in paperspace of modelspace
        ' and set the extents points accordingly, if needed.

        Dim cVp As Integer = Convert.ToInt32(Application.GetSystemVariable("CVPORT"))
        ' In model space (TileMode True), zeroed corners take the model extents.
        If db.TileMode = True Then
            If pMin.Equals(New Point3d()) AndAlso
               pMax.Equals(New Point3d()) Then
                pMin = db.Extmin
                pMax = db.Extmax
            End If
        Else
            ' When CVPORT is 1, the paper space viewport itself is current, so the paper extents
            ' apply. Any other viewport on a layout shows model space and uses the model extents.
            If cVp = 1 Then
                If pMin.Equals(New Point3d()) AndAlso
                 pMax.Equals(New Point3d()) Then
                    pMin = db.Pextmin
                    pMax = db.Pextmax
                End If
            Else
                If pMin.Equals(New Point3d()) AndAlso
               pMax.Equals(New Point3d()) Then
                    pMin = db.Extmin
                    pMax = db.Extmax
                End If
            End If
        End If

        ' Start a transaction
        Using pTrans As Transaction = db.TransactionManager.StartTransaction()

            ' Get the current view
            Using pView As ViewTableRecord = doc.Editor.GetCurrentView()
                Dim pExt As Extents3d
                Dim matWcs2Dcs As Matrix3d
                ' The matrix is built from the view direction, the target offset and the negative
                ' twist, so it maps display coordinates to world coordinates. It is inverted
                ' further down before the extents are transformed.
                matWcs2Dcs =
                      Matrix3d.PlaneToWorld(pView.ViewDirection)
                matWcs2Dcs =
                  Matrix3d.Displacement(pView.Target - Point3d.Origin) *
                  matWcs2Dcs
                matWcs2Dcs =
                 Matrix3d.Rotation(-pView.ViewTwist,
                                   pView.ViewDirection,
                                   pView.Target) * matWcs2Dcs
                ' If a center point is specified, define the min and 
                ' max point of the extents
                ' for Center and Scale modes
                If Not pCenter.DistanceTo(Point3d.Origin) = 0 Then
                    ' In centre mode, the box is rebuilt around pCenter with the current view's
                    ' width and height. For example, centre (50,50) with a 20×10 view gives
                    ' (40,45) to (60,55).
                    pMin = New Point3d(pCenter.X - (pView.Width / 2),
                                       pCenter.Y - (pView.Height / 2),
                                       0)
                    pMax = New Point3d((pView.Width / 2) + pCenter.X,
                                       (pView.Height / 2) + pCenter.Y,
                                       0)
                End If

                ' Create an extents object using a line 
                Using acLine As Line = New Line(pMin, pMax)
                    ' A temporary line gives its bounds as an ordered min/max pair, even when pMin
                    ' and pMax were passed swapped.
                    pExt = New Extents3d(acLine.Bounds.Value.MinPoint,
                                         acLine.Bounds.Value.MaxPoint)
                End Using

                ' Calculate the ratio between the width and height of 
                ' the current view
                Dim dViewRatio As Double
                dViewRatio = (pView.Width / pView.Height)

                ' Tranform the extents of the view
                matWcs2Dcs = matWcs2Dcs.Inverse()
                ' After the inversion, the extents are in the view's own coordinate system, so
                ' their X and Y spans are the view's width and height.
                pExt.TransformBy(matWcs2Dcs)

                ' Calculate the new width and height of the current view
                Dim dWidth As Double
                Dim dHeight As Double
                Dim pNewCentPt As Point2d

                ' Get the center of the view
                If Not pCenter.DistanceTo(Point3d.Origin) = 0 Then
                    ' Calculate new width and height of current view
                    dWidth = pView.Width
                    dHeight = pView.Height
                    ' A zero factor in centre mode means the centre is taken as a world point and
                    ' converted into view coordinates. With a non-zero factor, pCenter is used as
                    ' it is.
                    If (dFactor = 0) Then
                        ' Get the center of the view
                        pCenter = pCenter.TransformBy(matWcs2Dcs)
                    End If

                    ' Set the new center point for the current view
                    pNewCentPt = New Point2d(pCenter.X,
                                             pCenter.Y)
                Else
                    ' Calculate new width and height of current view
                    dWidth = pExt.MaxPoint.X - pExt.MinPoint.X
                    ' In extents mode, the size and centre come from the transformed box.
                    dHeight = pExt.MaxPoint.Y - pExt.MinPoint.Y
                    ' Get the center of the view
                    pNewCentPt = New Point2d(((pExt.MaxPoint.X +
                                               pExt.MinPoint.X) * 0.5),
                                             ((pExt.MaxPoint.Y +
                                               pExt.MinPoint.Y) * 0.5))
                End If

                ' Check if the new width fits in current window
                If dWidth > (dHeight * dViewRatio) Then dHeight = dWidth / dViewRatio

                    ' Resize and position the view
                    If Not dFactor = 0 Then
                        ' A factor of 0 leaves the view size unchanged and only moves the centre.
                        pView.Height = dHeight * dFactor
                        pView.Width = dWidth * dFactor
                    End If
                pView.CenterPoint = pNewCentPt

                ' Set the current view
                doc.Editor.SetCurrentView(pView)
            End Using
            ' Commit the changes
            pTrans.Commit()

        End Using
    End Sub

    Public Sub ZoomExtents()
        ' All-zero corners select the drawing extents. The factor 1.01075 adds about one percent
        ' of margin, so extents 100 units wide give a view 101.075 wide.
        Zoom(New Point3d(), New Point3d(), New Point3d(), 1.01075)
    End Sub

    Public Sub ZoomLimits()
        Dim doc As Document
        ' Get the current document
        doc = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        ' The drawing limits are flattened to Z = 0 and passed as the corners, with factor 1 and
        ' no centre point.
        Zoom(New Point3d((db.Limmin.X), (db.Limmin.Y), 0),
                           New Point3d((db.Limmax.X),
                                       (db.Limmax.Y), 0),
                           New Point3d(), 1)
    End Sub

    ''' <summary>
    ''' These COM references are cached across one call of loadLandXML and cleared at its end, so
    ''' every call acquires them again.
    ''' </summary>
    Dim m_oAcadApp As Autodesk.AutoCAD.Interop.IAcadApplication
    Dim m_oAeccApp As Autodesk.AECC.Interop.UiLand.IAeccApplication
    Dim m_oAeccDb As Autodesk.AECC.Interop.Land.IAeccDatabase
    Dim m_nSLGIndex As Integer
    Dim m_sAcadProdID As String
    Dim m_sAeccAppProgId As String
    Dim m_sMessage As String
    Dim aecckTinSurface As Autodesk.AECC.Interop.Land.AeccSurfaceType

    Public OutFileFolderName As String
    Private ReadOnly oAeccDocument As Object
#Region "Landxml　"

    ''' <summary>
    ''' Imports a LandXML file as a surface into the active Civil document through the COM API. It
    ''' first obtains the AutoCAD application object, then the Civil application object from it.
    ''' </summary>
    Public Sub loadLandXML(ByVal sFileName As String)
        m_sAcadProdID = "AutoCAD.Application"
        m_sAeccAppProgId = "AeccXUiLand.AeccApplication.10.4"
        Dim oAeccApp As Autodesk.AECC.Interop.UiLand.AeccApplication
        Dim m_oAeccDoc As Autodesk.AECC.Interop.UiLand.AeccDocument
        Dim oTinSurface As Autodesk.AECC.Interop.Land.AeccSurface
        Dim oAeccSurface As Autodesk.AECC.Interop.Land.AeccTinSurface
        Try
            If IsNothing(m_oAcadApp) Then
                ' Inside AutoCAD, the running application's COM object is taken directly. Creating
                ' an instance from the ProgID happens only if that access raises an AutoCAD
                ' runtime exception.
                m_oAcadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Dim oType As Type
            oType = Type.GetTypeFromProgID(m_sAcadProdID)
            m_oAcadApp = System.Activator.CreateInstance(oType, True)

            Dim sMessage As String = ex.Message.ToString
        End Try

        If Not IsNothing(m_oAcadApp) Then
            m_oAcadApp.Visible = True
        End If

        ' GetInterfaceObject loads the Civil COM application by its ProgID string. Its
        ' ActiveDocument is the drawing that receives the import.
        oAeccApp = m_oAcadApp.GetInterfaceObject("AeccXUiLand.AeccApplication.11.0")

        m_oAeccDoc = oAeccApp.ActiveDocument
        ' ImportXML reads the file and returns the created surface. Failures in it are not caught
        ' here and reach the caller.
        oTinSurface = m_oAeccDoc.Surfaces.ImportXML(sFileName)

        If oTinSurface.Type = aecckTinSurface Then
            oAeccSurface = oTinSurface

        End If

        '初期化処理
        m_oAcadApp = Nothing
        ' Clearing the fields at the end means that the next call does not reuse stale COM
        ' references.
        m_oAeccApp = Nothing
        m_oAeccDb = Nothing
        m_nSLGIndex = 0
        m_sAcadProdID = Nothing
        m_sAeccAppProgId = Nothing
        m_sMessage = Nothing

    End Sub
#End Region

    <CommandMethod("SelectObjectsOnscreen")> _
    Public Sub SelectObjectsOnscreen()
        Dim doc As Document
        ' Get the current document
        doc = Application.DocumentManager.MdiActiveDocument

        ' Get the current database
        Dim db As Database
        db = doc.Database

        Dim ed As Editor
        ' Get document editor
        ed = doc.Editor

        ' Changes every selected entity to colour index 3 inside one transaction.
        Using pTrans As Transaction =
            db.TransactionManager.StartTransaction()
            ' Ask user to select objects on screen
            Dim objs As PromptSelectionResult
            objs =
            ed.GetSelection()
            ' If nothing is selected then we stop processing
            If Not objs.Status = PromptStatus.OK Then
                ' Leaving the sub ends the Using block, so the transaction is disposed without a
                ' commit and nothing changes.
                Exit Sub
            End If
            ' Now we get the
            ' selected objects collection
            Dim obSet As SelectionSet
            obSet =
                objs.Value
            For Each obj As SelectedObject In obSet
                ' We open each object for write
                If Not IsDBNull(obj) Then
                    Dim qPolyline As Autodesk.AutoCAD.DatabaseServices.Entity
                    qPolyline =
                        pTrans.GetObject(obj.ObjectId, OpenMode.ForWrite)
                    ' Change its color
                    If Not IsDBNull(qPolyline) Then

                        ' ColorIndex 3 is ACI green. Setting an explicit index replaces a ByLayer
                        ' or ByBlock colour.
                        qPolyline.ColorIndex = 3
                    End If
                End If
            Next
            ' Commit the transaction
            pTrans.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Overwrites FileName with one "x,y," line per point, in Shift_JIS encoding. For example,
    ''' (1.5,2) is written as "1.5,2,". An empty collection leaves an empty file.
    ''' </summary>
    Public Shared Sub WriteTempFile2D(ByVal pnt2dList As Point2dCollection, ByVal FileName As String)
        Dim s As System.IO.StreamWriter
        s = New System.IO.StreamWriter(FileName, False, System.Text.Encoding.GetEncoding("shift_jis"))

        Dim i As Integer
        Dim j As Integer = 0
        For i = 0 To pnt2dList.Count - 1
            s.Write(pnt2dList(i).X & "," & pnt2dList(i).Y & "," & vbCrLf)

        Next
        s.Close()
    End Sub


    ''' <summary>
    ''' The append flag is the inverse of bFirst, so the first call of a series truncates the file
    ''' and later calls add to it. Each point is written as "x,y,z".
    ''' </summary>
    Public Shared Sub WriteTempFile3D(ByVal pnt3dList As Point3dCollection, ByVal FileName As String, Optional ByVal bFirst As Boolean = False)
        Dim s As System.IO.StreamWriter
        s = New System.IO.StreamWriter(FileName, Not bFirst, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim i As Integer
        Dim j As Integer = 0
        For i = 0 To pnt3dList.Count - 1
            s.Write(pnt3dList(i).X & "," & pnt3dList(i).Y & "," & pnt3dList(i).Z & vbCrLf)
        Next
        s.Close()
    End Sub

    ''' <summary>
    ''' Saves a snapshot of the active drawing window to an image file chosen by the user. It
    ''' returns quietly when there is no document or the dialog is cancelled.
    ''' </summary>
    Public Shared Sub CreatePreviewImage()
        Dim doc = Application.DocumentManager.MdiActiveDocument
        If doc Is Nothing Then
            Return
        End If

        Dim ed = doc.Editor

        ' Ask the user to specify the path and name of the image to create

        Dim sfo = New PromptSaveFileOptions(vbLf + "Select image location")
        sfo.Filter = "Bitmap (*.bmp)|*.bmp|GIF (*.gif)|*.gif|" + "JPEG (*.jpg)|*.jpg|PNG (*.png)|*.png|" +
                     "TIFF (*.tif)|*.tif"

        ' Start with either the current drawing path or Desktop
        Dim s As String = doc.Database.Filename
        ' The drawing's folder is offered only when the file name has an extension other than
        ' "dwt" and contains a path separator. Otherwise the dialog's own default directory
        ' applies.
        If s.Contains(".") Then
            Dim i As Int32 = s.LastIndexOf(".")
            If s.Substring(i + 1) <> "dwt" AndAlso s.Contains("\") Then
                sfo.InitialDirectory = IO.Path.GetDirectoryName(doc.Database.Filename)
            End If
        End If

        ' Exit if we fail to get a filename

        Dim pfnr = ed.GetFileNameForSave(sfo)
        If pfnr.Status <> PromptStatus.OK Then
            Return
        End If

        Dim FileName = pfnr.StringResult

        ' Capture the preview image for the current document

        Dim sz = doc.Window.DeviceIndependentSize
        ' The preview is captured at the window's device-independent size, so the image matches
        ' what the window shows.
        Using img = doc.CapturePreviewImage(Convert.ToUInt32(sz.Width), Convert.ToUInt32(sz.Height))

            ' Save it, indicating the format (based on the chosen filename)

            img.Save(FileName, GetFormat(FileName))
        End Using
    End Sub

    ''' <summary>
    ''' Maps a file extension to an image format, using PNG when there is no dot or the extension is
    ''' not recognised.
    ''' </summary>
    Public Shared Function GetFormat(ByVal filename As String) As System.Drawing.Imaging.ImageFormat
        ' We'll support a small selection of image formats - based on extension

        Dim fmt As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Png
        If filename.Contains(".") Then
            Dim ext As String =
                filename.Substring(filename.LastIndexOf(".") + 1)
            ' Only the first three letters of the extension are compared, case-insensitively. For
            ' example, "plan.TIFF" becomes "TIF", then "tif", then Tiff.
            If ext.Length > 3 Then
                ext = ext.Substring(0, 3)
            End If
            Select Case ext.ToLower()
                Case "bmp"
                    fmt = System.Drawing.Imaging.ImageFormat.Bmp
                Case "gif"
                    fmt = System.Drawing.Imaging.ImageFormat.Gif
                Case "jpg"
                    fmt = System.Drawing.Imaging.ImageFormat.Jpeg
                Case "tif"
                    fmt = System.Drawing.Imaging.ImageFormat.Tiff
                Case "wmf"
                    fmt = System.Drawing.Imaging.ImageFormat.Wmf
                Case Else
                    fmt = System.Drawing.Imaging.ImageFormat.Png
            End Select
        End If
        Return fmt
    End Function

    ''' <summary>
    ''' Asks the user to pick a polyline, offsets it by the given signed value through OffsetCurve,
    ''' and builds a feature line named FlineName from the offset in a site.
    ''' </summary>
    Public Sub CreateOffsets2(ByVal FlineName As String, ByVal OffsetValue As Double)
        Dim civildoc As Autodesk.Civil.ApplicationServices.
          CivilDocument
        civildoc = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        Dim ed As Editor =
            Autodesk.AutoCAD.ApplicationServices.Core.Application.
            DocumentManager.MdiActiveDocument.Editor
        Dim db As Database =
            Application.DocumentManager.MdiActiveDocument.Database
        Using pTrans As Transaction =
            Application.DocumentManager.MdiActiveDocument.
            Database.TransactionManager.StartTransaction
            Dim polyentopt As PromptEntityOptions
            polyentopt =
                New PromptEntityOptions(vbLf & "領域の2Dポリラインを選択:")
            polyentopt.SetRejectMessage(vbLf & "ポリラインではありません:" & vbLf)
            ' Passing False for exact match lets classes derived from Polyline be picked as well.
            polyentopt.AddAllowedClass(
                GetType(Polyline), False)
            Dim pPolyline2DPrompt As PromptEntityResult
            pPolyline2DPrompt = ed.GetEntity(polyentopt)

            If pPolyline2DPrompt.Status <> PromptStatus.OK Then
                Exit Sub
            End If
            Dim pPolylineObjectId As ObjectId = pPolyline2DPrompt.ObjectId

            ' The alignment style named "Offsets" is looked up from the document's styles.
            Dim idAlignmentStyle As ObjectId = civildoc.Styles.AlignmentStyles("Offsets")
            Dim pPolyline As Polyline = TryCast(pTrans.GetObject(pPolylineObjectId, OpenMode.ForRead), Polyline)

            ' OffsetCurve opens its own transaction, nested inside this one. It disposes the
            ' polyline passed to it, so pPolyline must not be used after this line.
            Dim offsetID As ObjectId = OffsetCurve(pPolyline, OffsetValue)
            Dim pOffsetPolyline As Polyline = TryCast(pTrans.GetObject(offsetID, OpenMode.ForRead), Polyline)
            Dim siteID = civildoc.GetSiteIds
            Dim newflineID As ObjectId
            ' When the drawing has no sites, one named "サイト1" is created to hold the feature line.
            If siteID.Count = 0 Then
                Dim newsiteID = Autodesk.Civil.DatabaseServices.Site.Create(civildoc, "サイト1")
                Autodesk.Civil.DatabaseServices.FeatureLine.Create(FlineName, pOffsetPolyline.ObjectId, newsiteID)
            Else
                For Each id In siteID
                    Dim biDL As ObjectId = id
                    Dim bidtm As Autodesk.Civil.DatabaseServices.Site = biDL.GetObject(
                 OpenMode.ForRead)

                    ' One feature line is created in every site with a non-empty name. With three
                    ' named sites, the same offset gives three feature lines.
                    If bidtm.Name <> "" Then
                        newflineID = Autodesk.Civil.DatabaseServices.FeatureLine.Create(FlineName, pOffsetPolyline.ObjectId, biDL)
                    End If
                Next
                ' An ObjectId compared with Nothing is its null value, which here means that no
                ' named site existed. A site with an empty name is then created for the feature
                ' line.
                If newflineID = Nothing Then
                    Dim newsiteID = Autodesk.Civil.DatabaseServices.Site.Create(civildoc, "")
                    Autodesk.Civil.DatabaseServices.FeatureLine.Create(FlineName, pOffsetPolyline.ObjectId, newsiteID)
                End If
            End If

            pTrans.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Turns the polygon's orientation into an offset sign. A positive shoelace area
    ''' (counter-clockwise) gives -1, a negative one gives 1, and a zero area gives 0. For example,
    ''' the unit square listed counter-clockwise has area +1 and so gives -1.
    ''' </summary>
    Public Function CheckDirection(pline As Polyline, FlineName As String) As Double
        Dim area As Double = CalcArea(pline, FlineName)
        If area = 0 Then Return 0
        If area > 0 Then
            Return -1

        Else
            Return 1
        End If
    End Function
    ''' <summary>
    ''' Closes the polyline, collects its vertices into a closed ring, optionally writes them to a
    ''' CSV file, and returns the signed shoelace area. Bulges are ignored, so arc segments count as
    ''' their chords.
    ''' </summary>
    Public Function CalcArea(pline As Polyline, FlineName As String) As Double
        'pline パラメータの 2D ポリラインの面積値を返します。
        Dim dArea As Double = 0
        Dim pnt2dList As Point2dCollection = New Point2dCollection()
        'if NOT to be closed, 
        If Not pline.Closed Then pline.Closed = True
        For i = 0 To pline.NumberOfVertices - 1
            pnt2dList.Add(pline.GetPoint2dAt(i))
        Next

        ' The first vertex is appended only when the last vertex differs from it. The loop below
        ' then always ends on the closing edge, and the closing edge is never added twice.
        If pnt2dList(pnt2dList.Count - 1).X = pnt2dList(0).X And pnt2dList(pnt2dList.Count - 1).Y = pnt2dList(0).Y Then
        Else
            pnt2dList.Add(pline.GetPoint2dAt(0))
        End If
        ' When the CsvOutput flag is set, the ring is written to "<FlineName>_Area.csv" in the
        ' export folder through WriteTempFile2D.
        If INITIALFILENAME.CsvOutput Then
            WriteTempFile2D(pnt2dList, INITIALFILENAME.ExportFolder & "\" & FlineName & "_Area.csv")
        End If
        dArea = 0.0
        For k As Integer = 0 To pnt2dList.Count - 2

            Debug.Print(pnt2dList(k).X & "," & pnt2dList(k).Y)
            ' Shoelace term x_k·y_{k+1} − x_{k+1}·y_k. For the ring (0,0),(1,0),(1,1),(0,1),(0,0),
            ' the terms are 0, 1, 1 and 0, giving a sum of 2, which is halved to 1.
            dArea = dArea + (pnt2dList(k).X * pnt2dList(k + 1).Y) - (pnt2dList(k + 1).X * pnt2dList(k).Y)
        Next
        dArea /= 2
        Return dArea
    End Function

    ''' <summary>
    ''' Asks the user to pick a polyline and offsets it by OffsetValue, with the sign from
    ''' CheckDirection. It creates a feature line from the offset, erases the temporary offset
    ''' polyline, and returns the feature line, or Nothing if the pick is cancelled.
    ''' </summary>
    Public Function CreateOffsets(ByVal FlineName As String, ByVal OffsetValue As Double) As Autodesk.Civil.DatabaseServices.FeatureLine
        Dim civildoc As Autodesk.Civil.ApplicationServices.
          CivilDocument
        civildoc = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        Dim ed As Editor =
            Autodesk.AutoCAD.ApplicationServices.Core.Application.
            DocumentManager.MdiActiveDocument.Editor
        Dim db As Database =
            Application.DocumentManager.MdiActiveDocument.Database
        Dim offsetCurveID As ObjectId
        Dim newflineID As ObjectId
        Dim createFline As Autodesk.Civil.DatabaseServices.FeatureLine
        createFline = Nothing
        ' The document lock allows writing to the database when this runs outside a command
        ' context. It stays held across both transactions.
        Using objdocumentlock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Application.DocumentManager.MdiActiveDocument.LockDocument
            Using pTrans As Transaction =
                db.TransactionManager.StartTransaction
                Dim polyentopt As PromptEntityOptions
                polyentopt =
                New PromptEntityOptions(vbLf & "領域の2Dポリラインを選択:")
                polyentopt.SetRejectMessage(vbLf & "ポリラインではありません:" & vbLf)
                polyentopt.AddAllowedClass(
                GetType(Polyline), False)
                Dim pPolyline2DPrompt As PromptEntityResult
                pPolyline2DPrompt = ed.GetEntity(polyentopt)

                If pPolyline2DPrompt.Status <> PromptStatus.OK Then
                    createFline = Nothing
                    ' The jump leaves both Using blocks, which disposes the transaction and
                    ' releases the lock before Nothing is returned.
                    GoTo RRR
                End If
                Dim pPolylineObjectId As ObjectId = pPolyline2DPrompt.ObjectId
                Dim pPolyline As Polyline = TryCast(pTrans.GetObject(pPolylineObjectId, OpenMode.ForWrite), Polyline)

                ' ccw multiplies the offset below. For example, a counter-clockwise polygon with
                ' OffsetValue 2 is offset by -2.
                Dim ccw As Double = CheckDirection(pPolyline, FlineName)
                Dim blockTable As BlockTable
                Dim blockTableRecord As BlockTableRecord
                blockTable = pTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
                blockTableRecord = pTrans.GetObject(blockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Using pPolyline
                    Dim dbCol As DBObjectCollection = pPolyline.GetOffsetCurves(ccw * OffsetValue)
                    For Each createcurve As Entity In dbCol
                        blockTableRecord.AppendEntity(createcurve)
                        pTrans.AddNewlyCreatedDBObject(createcurve, True)
                        ' When GetOffsetCurves returns several curves, only the last one's id is
                        ' kept and used for the feature line.
                        offsetCurveID = createcurve.ObjectId
                    Next
                End Using

                ' The offset curves must be committed first, so that the second transaction and
                ' FeatureLine.Create can open them by id.
                pTrans.Commit()
            End Using
            Using pTrans As Transaction =
                Application.DocumentManager.MdiActiveDocument.
            Database.TransactionManager.StartTransaction
                ' The offset polyline is opened for write so that it can be erased once the
                ' feature line exists.
                Dim pOffsetPolyline As Polyline = TryCast(pTrans.GetObject(offsetCurveID, OpenMode.ForWrite), Polyline)
                Dim siteID = civildoc.GetSiteIds
                If siteID.Count = 0 Then
                    Dim newsiteID = Autodesk.Civil.DatabaseServices.Site.Create(civildoc, "サイト1")
                    newflineID = Autodesk.Civil.DatabaseServices.FeatureLine.Create(FlineName, pOffsetPolyline.ObjectId, newsiteID)
                    createFline = newflineID.GetObject(OpenMode.ForRead)
                Else
                    For Each id In siteID
                        Dim biDL As ObjectId = id
                        Dim bidtm As Autodesk.Civil.DatabaseServices.Site = biDL.GetObject(
                 OpenMode.ForRead)

                        ' Every site with a non-empty name receives its own feature line.
                        ' createFline ends up holding the one created in the last such site.
                        If bidtm.Name <> "" Then
                            newflineID = Autodesk.Civil.DatabaseServices.FeatureLine.Create(FlineName, pOffsetPolyline.ObjectId, biDL)
                            createFline = newflineID.GetObject(OpenMode.ForRead)
                        End If
                    Next

                    If newflineID = Nothing Then
                        Dim newsiteID As ObjectId = Autodesk.Civil.DatabaseServices.Site.Create(civildoc, "")
                        createFline = Autodesk.Civil.DatabaseServices.FeatureLine.Create(FlineName, pOffsetPolyline.ObjectId, newsiteID).GetObject(OpenMode.ForRead)

                    End If

                End If
                ' The offset polyline served only as the source geometry, so it is removed once
                ' the feature lines are created.
                pOffsetPolyline.Erase(True)
                pTrans.Commit()
            End Using
        End Using
RRR:
        Return createFline

    End Function
    ''' <summary>
    ''' Adds the polyline's offset curves at Offsetvalue to model space. It returns the id of the
    ''' last one, or a null ObjectId when none is produced.
    ''' </summary>
    Public Shared Function OffsetCurve(Pline As Polyline, Offsetvalue As Double) As ObjectId
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim newflineID As New ObjectId
        Using pTrans As Transaction =
            db.TransactionManager.StartTransaction
            Dim blockTable As BlockTable
            Dim blockTableRecord As BlockTableRecord
            blockTable = pTrans.GetObject(db.BlockTableId, OpenMode.ForRead)
            blockTableRecord = pTrans.GetObject(blockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            ' The Using block disposes the caller's polyline when it ends, so callers must not use
            ' that object afterwards.
            Using Pline
                Dim dbCol As DBObjectCollection = Pline.GetOffsetCurves(Offsetvalue)
                For Each createcurve As Entity In dbCol
                    blockTableRecord.AppendEntity(createcurve)
                    pTrans.AddNewlyCreatedDBObject(createcurve, True)
                    newflineID = createcurve.ObjectId
                Next
            End Using

            pTrans.Commit()
        End Using
        Return newflineID
    End Function
    ''' <summary>
    ''' Tells which side of a curve a point lies on. The result is True when the point is to the
    ''' right of the tangent direction, seen from the plane normal.
    ''' </summary>
    Public Shared Function IsRightDirection(ByVal pCurv As Curve, ByVal p As Point3d, ByVal vDir As Vector3d) As Boolean
        'pCurv   パラメータにカーブオブジェクト
        'p       パラメータに x のコピーを追加するポイントを指定します。
        'vDir    パラメータにカーブの複製方向を指定します。
        Dim vNomPlane As New Vector3d(0, 0, 1)
        If pCurv.IsPlanar Then
            Dim pl As Plane = pCurv.GetPlane
            vNomPlane = pl.Normal()
            ' For a planar curve, the point is projected onto the curve's plane along vDir, and
            ' that plane's normal replaces the default +Z.
            p = p.Project(pl, vDir)
        End If
        ' Passing True extends the curve, so points beyond its ends still get a closest point and
        ' a tangent.
        Dim pc As Point3d = pCurv.GetClosestPointTo(p, True)
        Dim vTtoP As Vector3d = p - pc
        Dim vTangenta As Vector3d = pCurv.GetFirstDerivative(pc)


        ' Normal × tangent points to the left of the curve. For a curve along +X with a +Z normal,
        ' the cross product is (0,1,0), so the point (0,-1,0) gives a dot product of -1 and the
        ' result is True.
        If vNomPlane.CrossProduct(vTangenta).DotProduct(vTtoP) < 0.0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the middle of the bounding box of the first four vertices. The polyline
    ''' needs at least four vertices.
    ''' </summary>
    Public Shared Function CenterPointasPline(poly As Polyline) As Point2d
        ' An upper bound of 3 gives four-element arrays (indices 0 to 3), so exactly the first
        ' four vertices are read.
        Dim nNumData As Integer = 3
        Dim dPosX(nNumData) As Double
        Dim dPosY(nNumData) As Double
        Dim dMaxPosX As Double = -99999.99
        Dim dMinPosX As Double = 99999.99
        Dim dMaxPosY As Double = -99999.99
        Dim dMinPosY As Double = 99999.99
        For iMycnt As Integer = 0 To nNumData Step 1
            dPosX(iMycnt) = poly.GetPoint2dAt(iMycnt).X
            dPosY(iMycnt) = poly.GetPoint2dAt(iMycnt).Y
            If dPosX(iMycnt) > dMaxPosX Then dMaxPosX = dPosX(iMycnt)
            If dPosX(iMycnt) < dMinPosX Then dMinPosX = dPosX(iMycnt)
            If dPosY(iMycnt) > dMaxPosY Then dMaxPosY = dPosY(iMycnt)
            If dPosY(iMycnt) < dMinPosY Then dMinPosY = dPosY(iMycnt)
        Next
        Dim RetPoint As Point2d
        ' For example, the vertices (0,0), (4,0), (4,2) and (0,2) give X from 0 to 4 and Y from 0
        ' to 2, so the result is (2,1).
        RetPoint = New Point2d((dMaxPosX + dMinPosX) * 0.5, (dMaxPosY + dMinPosY) * 0.5)
        Return RetPoint
    End Function
End Class 'ACADVBDotNetCls
