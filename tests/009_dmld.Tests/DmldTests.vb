''' <summary>
''' Drives the DMLD loader through the test host. Each load test starts a new document, loads the
''' command's assembly, runs DMLD and takes the newest frmDmTree. It changes that form's option
''' object, then fires the file-menu handler, which reads the example path queued in the host's
''' reader. Tests then check tree nodes, fire the load button, close the form and inspect the
''' entities and summary properties in the host database. Private handlers and fields are reached by
''' reflection through Member and Handler, so renaming them breaks these tests. The last test calls
''' the three-point arc helper directly on a bare document.
''' </summary>
Public Class DmldTests

    Private Shared ReadOnly Sample As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.dm")
    ''' <summary>
    ''' Public and non-public instance members are both needed to reach designer fields and private
    ''' event handlers; Shared members are not found with these flags.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>
    ''' A field is tried first, then a property of the same name. If neither exists, GetProperty
    ''' returns Nothing and the call throws NullReferenceException, failing the test.
    ''' </summary>
    Private Shared Function Member(ByVal o As Object, ByVal name As String) As Object
        Dim f As FieldInfo = o.GetType().GetField(name, Flags)
        If f IsNot Nothing Then Return f.GetValue(o)
        Return o.GetType().GetProperty(name, Flags).GetValue(o, Nothing)
    End Function

    ''' <summary>
    ''' The handler is called with the form itself as sender and EventArgs.Empty, as a click would
    ''' call it, without showing the form. An exception inside surfaces wrapped in
    ''' TargetInvocationException.
    ''' </summary>
    Private Shared Sub Handler(ByVal frm As Form, ByVal name As String)
        frm.GetType().GetMethod(name, Flags).Invoke(frm, New Object() {frm, EventArgs.Empty})
    End Sub

    ''' <summary>DMLD opens the loader; its ファイル選択 menu handler picks the example through the file dialog.</summary>
    Private Shared Function OpenSample(ByVal host As Host, ByVal setOptions As Action(Of COptionDm)) As frmDmTree
        host.NewDocument()
        host.Load(GetType(CmdDmld).Assembly)
        host.RunLine("DMLD")
        ' If several frmDmTree instances are open, Last takes the one DMLD has just added.
        Dim frm As frmDmTree = Application.OpenForms.OfType(Of frmDmTree)().Last()
        ' The options are changed in place on the form's fDmOpt object before the file is picked
        ' and before any load reads them.
        setOptions(CType(Member(frm, "fDmOpt"), COptionDm))
        Handler(frm, "MenuItem4_Click")
        Return frm
    End Function

    ''' <summary>
    ''' Only X and Y are compared, each to 6 decimal places; Z is ignored. The expected values come
    ''' in drawing order, east first.
    ''' </summary>
    Private Shared Sub Near(ByVal x As Double, ByVal y As Double, ByVal p As Point3d)
        Assert.Equal(x, p.X, 6)
        Assert.Equal(y, p.Y, 6)
    End Sub

    <Fact>
    Public Sub LoadDrawsEachClassOnItsCodeLayerAndStoresTheFrameProperties()
        Dim host As New Host(New PeekableReader({"@file " & Sample}), New StringWriter())
        Dim frm As frmDmTree = OpenSample(host, Sub(o)
                                                    o.MapSym = COptionDm.eMapSymbole.Circle
                                                    o.ShowOdFlag = True
                                                End Sub)
        CType(Member(frm, "TrView"), TreeView).Nodes(0).Checked = True
        Handler(frm, "btn読込_Click")
        frm.Close()

        Dim db As Database = host.Document.Database
        Dim ents As List(Of Entity) = db.AllObjects.OfType(Of Entity)().Where(Function(e) Not e.IsErased).ToList()
        ' File X is north (drawing Y), file Y east (drawing X); the lower left is (X 1000, Y 2000).
        Dim frame As Polyline = ents.OfType(Of Polyline)().Single(Function(p) p.Layer = "0")
        Assert.True(frame.Closed)
        ' File (X 1000, Y 2000) becomes drawing (2000, 1000), so vertex 2 is the opposite corner,
        ' 400 east and 300 north of it.
        Near(2000, 1000, frame.GetPoint3dAt(0))
        Near(2400, 1300, frame.GetPoint3dAt(2))
        Dim road As Polyline = ents.OfType(Of Polyline)().Single(Function(p) p.Layer = "2111010")
        Assert.Equal(3, road.NumberOfVertices)
        Near(2250, 1100, road.GetPoint3dAt(2))
        Dim manhole As Circle = ents.OfType(Of Circle)().Single(Function(c) c.Layer = "4111010")
        Near(2300, 1150, manhole.Center)
        Assert.Equal(5, manhole.Radius, 6)
        Dim arc As Arc = ents.OfType(Of Arc)().Single()
        Assert.Equal("2211010", arc.Layer)
        Near(2200, 1150, arc.Center)
        ' A total angle of π shows the arc was drawn as a half circle, not as its complement.
        Assert.Equal(Math.PI, arc.TotalAngle, 6)
        Dim od As Autodesk.Gis.Map.ObjectData.Table = Autodesk.Gis.Map.HostMapApplicationServices.Application.ActiveProject.ODTables("DMODTable")
        ' The first record of the arc in DMODTable must hold "E4" in its first field; ShowOdFlag
        ' set above is what enables writing it.
        Assert.Equal("E4", od.GetObjectTableRecords(0, arc.ObjectId, Autodesk.Gis.Map.ObjectData.Constants.OpenMode.OpenForRead, False)(0)(0).StrValue)
        ' No block 730100 in the drawing, so the symbol falls back to a circle of half the text size.
        Dim symbol As Circle = ents.OfType(Of Circle)().Single(Function(c) c.Layer = "7301010")
        Near(2300, 1200, symbol.Center)
        Assert.Equal(db.Textsize / 2, symbol.Radius, 6)
        Dim txt As DBText = ents.OfType(Of DBText)().Single()
        Assert.Equal("8111010", txt.Layer)
        Assert.Equal("サンプル道路", txt.TextString)
        Near(2050, 1100, txt.Position)
        Assert.Equal(3.0, txt.Height, 6)

        Dim props As List(Of KeyValuePair(Of String, String)) = db.SummaryInfo.Custom
        ' All 21 custom properties are stored. Values keep their fixed-width padding, which is why
        ' only 図郭名称 is trimmed and 左下座標 is compared with its leading spaces.
        Assert.Equal(21, props.Count)
        Assert.Equal("サンプル図郭", props.Single(Function(kv) kv.Key = "図郭名称").Value.Trim())
        Assert.Equal("500", props.Single(Function(kv) kv.Key = "地図情報レベル").Value)
        Assert.Equal("   1000   2000", props.Single(Function(kv) kv.Key = "左下座標").Value)
    End Sub

    <Fact>
    Public Sub TreeHasOneNodePerClassAndOnlyCheckedClassesLoad()
        Dim host As New Host(New PeekableReader({"@file " & Sample}), New StringWriter())
        Dim frm As frmDmTree = OpenSample(host, Sub(o) o.MapSym = COptionDm.eMapSymbole.Circle)
        Dim root As TreeNode = CType(Member(frm, "TrView"), TreeView).Nodes(0)
        Assert.Equal("全要素(5)", root.Text)
        Assert.Equal({"道路(1)", "道路施設(1)", "公共小物体(1)", "基準点(1)", "注記(1)"}, root.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())

        ' Only the first class is checked. The frame on layer "0" is still drawn, so the expected
        ' layers are the frame and the road.
        root.Nodes(0).Checked = True
        Handler(frm, "btn読込_Click")
        frm.Close()
        Dim layers As String() = host.Document.Database.AllObjects.OfType(Of Entity)().Select(Function(e) e.Layer).ToArray()
        ' The arrays are compared in order, so the frame must be created before the road.
        Assert.Equal({"0", "2111010"}, layers)
    End Sub

    <Fact>
    Public Sub LayerPicksMadeIn画層オプションAreUsedByTheLoad()
        ' 道路 (row 1) goes to layer "0" under 画層設定一覧に従う; the other classes keep their "dm" names.
        Dim host As New Host(New PeekableReader({"@file " & Sample, "@select ListView1=1", "@set cmbLayList=0", "@click rgpLayerList", "@close"}), New StringWriter())
        Dim frm As frmDmTree = OpenSample(host, Sub(o) o.MapSym = COptionDm.eMapSymbole.NoSymbol)
        Handler(frm, "MenuItem6_Click")
        CType(Member(frm, "TrView"), TreeView).Nodes(0).Checked = True
        Handler(frm, "btn読込_Click")
        frm.Close()
        Dim ents As List(Of Entity) = host.Document.Database.AllObjects.OfType(Of Entity)().ToList()
        ' The road is found as the only polyline with three vertices; the frame has more.
        Assert.Equal("0", ents.OfType(Of Polyline)().Single(Function(p) p.NumberOfVertices = 3).Layer)
        Assert.Equal("dm道路施設", ents.OfType(Of Arc)().Single().Layer)
    End Sub

    <Fact>
    Public Sub LayerEditsIn画層オプションOutlastTheFormsNextActivation()
        Dim host As New Host(New PeekableReader({"@file " & Sample}), New StringWriter())
        Dim frm As frmDmTree = OpenSample(host, Sub(o) o.MapSym = COptionDm.eMapSymbole.NoSymbol)
        Dim options As New frmListView
        ' objInfo must be set before activation, because the Activated handler fills the list and
        ' combo from it.
        options.objInfo = CType(Member(frm, "oDmInfo"), CdmInfo)
        Handler(options, "frmListView_Activated")
        Dim rows As ListView = CType(Member(options, "ListView1"), ListView)
        Dim layers As ComboBox = CType(Member(options, "cmbLayList"), ComboBox)
        ' On activation the combo shows the layer column of row 0.
        Assert.Equal(rows.Items(0).SubItems(2).Text, layers.Text)
        Dim count As Integer = layers.Items.Count
        rows.Items(1).SubItems(2).Text = "0"
        ' A second activation must keep the edit to row 1 and must not add the layer names to the
        ' combo a second time.
        Handler(options, "frmListView_Activated")
        Assert.Equal("0", rows.Items(1).SubItems(2).Text)
        Assert.Equal(count, layers.Items.Count)
        frm.Close()
    End Sub

    <Fact>
    Public Sub ThreePointArcsThroughTheMinusXDirectionKeepTheirHalfTurn()
        Dim host As New Host(New PeekableReader(New String() {}), New StringWriter())
        host.NewDocument()
        Dim c As New Point3d(10, 20, 0)
        Dim e As New Vector3d(5, 0, 0), n As New Vector3d(0, 5, 0)
        ' east → north → west, then west → south → east
        For Each pts As Point3d() In {New Point3d() {c + e, c + n, c - e}, New Point3d() {c - e, c - n, c + e}}
            Dim coll As New Collection
            For Each p As Point3d In pts
                coll.Add(p)
            Next
            ' Each call draws one arc on layer "arcs", so Last below is the arc from the current
            ' set of points.
            CdmlUtil.DrawThreePointArcs(coll, "arcs", 256, New CdmInfo.ElemRec, False)
            Dim arc As Arc = host.Document.Database.AllObjects.OfType(Of Arc)().Last()
            Assert.Equal(Math.PI, arc.TotalAngle, 6)
            ' StartAngle + π/2 is the middle of a half turn. It must equal the middle input point,
            ' e.g. (10, 25) for the first set, which proves the arc runs through that point and
            ' not the other way round.
            Near(pts(1).X, pts(1).Y, arc.GetPointAtParameter(arc.StartAngle + Math.PI / 2))
        Next
    End Sub

End Class
