Public Class GBoringConvTests

    ''' <summary>
    ''' Holds the example delivery: INDEX_D.XML at its root and BORING\BORING.XML below it.
    ''' </summary>
    Private Shared ReadOnly Delivery As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "delivery")
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>
    ''' The method is looked up by name alone, so an overloaded name would throw
    ''' AmbiguousMatchException. ByRef parameters are written back into args, which
    ''' GetActiveFeatureProperty relies on below.
    ''' </summary>
    Private Shared Function Invoke(ByVal o As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, Flags).Invoke(o, args)
    End Function

    ''' <summary>Runs GBoringConv in a new drawing set to zone II on the host; the converter dialog it opened.</summary>
    Private Shared Function StartConverter(ByVal h As Host) As GBoringConv.Dialog1
        h.NewDocument()
        h.Load(GetType(GBoringConv.Com).Assembly)
        ' The projection is set after loading and before the command runs. Zone II is the frame
        ' the expected plane coordinates are in.
        Autodesk.Gis.Map.HostMapApplicationServices.Application.ActiveProject.Projection = "JGD2K-02-7P"
        h.RunLine("GBoringConv")
        Return Application.OpenForms.OfType(Of GBoringConv.Dialog1)().Last()
    End Function

    ''' <summary>
    ''' In the host, with the drawing on zone II: GBoringConv, then the dialog's SDF作成, one
    ''' 電子納品データ追加 per delivery and SDF更新 (its question to connect answered with the first
    ''' button, Yes). Returns the SDF's path.
    ''' </summary>
    Private Shared Function Convert(ByVal sdf As String, ByVal deliveries() As String) As String
        ' The queue order must match the handler order: Button_Create_Click takes the SDF path,
        ' then each Button_Add_Click takes the next INDEX_D.XML.
        Dim lines As New List(Of String) From {"@file " & sdf}
        For Each d As String In deliveries
            lines.Add("@file " & Path.Combine(d, "INDEX_D.XML"))
        Next
        Dim frm As GBoringConv.Dialog1 = StartConverter(New Host(New PeekableReader(lines), New StringWriter()))
        Invoke(frm, "Button_Create_Click", frm, EventArgs.Empty)
        For Each d As String In deliveries
            Invoke(frm, "Button_Add_Click", frm, EventArgs.Empty)
        Next
        Invoke(frm, "Button_Update_Click", frm, EventArgs.Empty)
        ' Hide, not Close, keeps the dialog alive. Several tests fetch it again from OpenForms
        ' after Convert and call its handlers.
        frm.Hide()
        Return sdf
    End Function

    Private Shared Function Rows(ByVal sdf As String, ByVal className As String) As List(Of Dictionary(Of String, Object))
        Return OSGeo.FDO.Sdf.SdfStore.Load(sdf).Find(className).Rows
    End Function

    Private Shared Function NewSdf() As String
        ' A fresh folder per call lets the file keep the fixed name FDO_1.sdf, which the class
        ' names "_FDO_1" and the layer group "FDO_1" are checked against.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "gboring-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, "FDO_1.sdf")
    End Function

    <Fact>
    Public Sub SdfUpdateWritesBothBoringsAtPlaneCoordinatesAndConnectsTwoLayers()
        Dim sdf As String = Convert(NewSdf(), {Delivery})

        Dim borings As List(Of Dictionary(Of String, Object)) = Rows(sdf, "ボーリング情報_FDO_1")
        Assert.Equal(2, borings.Count)
        Dim b1 As Dictionary(Of String, Object) = borings.Single(Function(r) CStr(r("ボーリング名")) = "B-1")
        ' 33°35'20" N 130°24'30" E on JGD2000, zone II (origin 33°N 131°E): worked out independently.
        Assert.Equal(-54917.803, CDbl(b1("東座標")), 2)
        Assert.Equal(65463.84, CDbl(b1("北座標")), 2)
        Assert.Equal("新測地系", b1("測地系"))
        ' Core photo counts differ per boring, 3 for B-1 and 2 for B-2, so each is matched to its
        ' own boring.
        Assert.Equal(3, b1("コア写真枚数"))
        Assert.Equal("博多駅周辺地質調査業務", b1("業務名称"))
        Assert.Equal(2, borings.Single(Function(r) CStr(r("ボーリング名")) = "B-2")("コア写真枚数"))
        Dim index As Dictionary(Of String, Object) = Rows(sdf, "電子納品情報_FDO_1").Single()
        Assert.Equal(1, index("id"))
        Assert.Equal("九州地質株式会社", index("受注者名"))

        ' Connected: the two layers in the group named after the file, one feature point per boring.
        Dim layers As MgLayerCollection = AcMapMap.GetCurrentMap().GetLayers()
        Assert.Equal({"ボーリング情報_FDO_1", "電子納品情報_FDO_1"}, layers.Cast(Of MgLayerBase)().Select(Function(l) l.Name).ToArray())
        Assert.True(layers.Cast(Of MgLayerBase)().All(Function(l) l.GetGroup().Name = "FDO_1"))
        ' Only this one SDF is reported as connected.
        Assert.Equal({sdf}, GBoringConv.Dialog1.GetConnectSDF().Cast(Of String)().ToArray())
        Dim pts As List(Of DBPoint) = Host.Current.Document.Database.AllObjects.OfType(Of DBPoint)().ToList()
        ' Connecting adds one DBPoint per boring, two in all.
        Assert.Equal(2, pts.Count)
    End Sub

    <Fact>
    Public Sub ContextMenuFindsTheBoringsFilesAndCorePhotos()
        Convert(NewSdf(), {Delivery})
        Dim db As Database = Host.Current.Document.Database
        ' The point with the smallest X is taken, and the assertions below expect it to be the
        ' boring with serial 1. It is set as the implied selection for the context menu to read.
        Dim b1 As DBPoint = db.AllObjects.OfType(Of DBPoint)().OrderBy(Function(p) p.Position.X).First()
        Host.Current.Document.Editor.SetImpliedSelection({b1.ObjectId})

        Dim menu As New GBoringConv.BoringContextMenu()
        ' GetActiveFeatureProperty fills this array through ByRef: index 1 receives the serial, 2
        ' the boring file name and 3 the class suffix.
        Dim args() As Object = {4, 0, "", "", -1}
        Assert.True(CBool(Invoke(menu, "GetActiveFeatureProperty", args)))
        Assert.Equal(1, args(1))
        Assert.Equal("BED0001.XML", args(2))
        Assert.Equal("_FDO_1", args(3))
        ' GetFilePath turns the serial and suffix into the delivery folder, and the boring file
        ' must exist under its BORING\DATA.
        Dim folder As String = CStr(Invoke(menu, "GetFilePath", args(1), args(3)))
        Assert.True(GBoringConv.Set_BaseMap.DoChkFileExist(GBoringConv.Set_BaseMap.JoinFilePath(folder, "BORING\DATA\" & CStr(args(2))), False, False))

        ' コア写真: the list of the delivery's core photos of this boring (serial 1) only.
        Invoke(menu, "_CorePict_Click", menu, EventArgs.Empty)
        Assert.Equal(1, GBoringConv.ShowListForm.CurrentId)
        Dim list As New GBoringConv.ShowListForm()
        Invoke(list, "ShowListForm_Load", list, EventArgs.Empty)
        Dim grid As DataGridView = CType(list.GetType().GetProperty("ListGridView", Flags).GetValue(list, Nothing), DataGridView)
        ' The grid's placeholder new row is skipped, so only real photo names are compared.
        Dim photos As List(Of String) = grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToList()
        Assert.Equal({"C0001001.JPG", "C0001002.JPG", "C0001003.JPG"}, photos.ToArray())
    End Sub

    <Fact>
    Public Sub DeliveryWithoutBoringXmlAddsOnlyItsIndexRecord()
        Dim bare As String = Path.Combine(Path.GetTempPath(), "gboring-bare-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(bare)
        ' Its own 業務名称 and 受注者名.
        Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        ' The file is read and written as Shift_JIS so the Japanese replacements match and the
        ' copy keeps the original encoding.
        File.WriteAllText(Path.Combine(bare, "INDEX_D.XML"), File.ReadAllText(Path.Combine(Delivery, "INDEX_D.XML"), sjis).Replace("博多駅周辺", "天神").Replace("九州地質", "福岡地質"), sjis)
        ' The bare delivery is added first and gets id 1; the example delivery gets id 2.
        Dim sdf As String = Convert(NewSdf(), {bare, Delivery})

        Dim borings As List(Of Dictionary(Of String, Object)) = Rows(sdf, "ボーリング情報_FDO_1")
        Assert.Equal(2, borings.Count)
        ' The borings belong to the second row's delivery record.
        Assert.True(borings.All(Function(r) CInt(r("電子納品情報ID")) = 2))
        Dim index As List(Of Dictionary(Of String, Object)) = Rows(sdf, "電子納品情報_FDO_1")
        Assert.Equal(2, index.Count)
        ' Each delivery record keeps the folder it was added from.
        Assert.StartsWith(bare, CStr(index.Single(Function(r) CInt(r("id")) = 1)("path")))
        Assert.Equal("天神地質調査業務", index.Single(Function(r) CInt(r("id")) = 1)("業務名称"))
        Assert.Equal("福岡地質株式会社", index.Single(Function(r) CInt(r("id")) = 1)("受注者名"))
    End Sub

    <Fact>
    Public Sub SelfClosingIndexAndBoringFieldsAreReadAsEmpty()
        ' A second delivery whose index has an empty 受注者名 and whose borings an empty 柱状図区分.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "gboring-empty-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "BORING"))
        Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        ' The whole element is replaced by a self-closing one, so the field is present but empty.
        File.WriteAllText(Path.Combine(dir, "INDEX_D.XML"), File.ReadAllText(Path.Combine(Delivery, "INDEX_D.XML"), sjis).Replace("<受注者名>九州地質株式会社</受注者名>", "<受注者名/>"), sjis)
        File.WriteAllText(Path.Combine(dir, "BORING", "BORING.XML"), File.ReadAllText(Path.Combine(Delivery, "BORING", "BORING.XML"), sjis).Replace("<柱状図区分>土質</柱状図区分>", "<柱状図区分/>"), sjis)
        ' Here the edited copy is added second and gets id 2, which the lookups below filter on.
        Dim sdf As String = Convert(NewSdf(), {Delivery, dir})

        ' An empty element is stored as "", not as a missing value.
        Assert.Equal("", Rows(sdf, "電子納品情報_FDO_1").Single(Function(r) CInt(r("id")) = 2)("受注者名"))
        Dim b1 As Dictionary(Of String, Object) = Rows(sdf, "ボーリング情報_FDO_1").Single(Function(r) CInt(r("電子納品情報ID")) = 2 AndAlso CStr(r("ボーリング名")) = "B-1")
        Assert.Equal("", b1("柱状図区分"))
        ' An empty field does not stop the other fields of that boring from being read.
        Assert.Equal("BED0001.XML", b1("ボーリング交換用データファイル名"))
    End Sub

    <Fact>
    Public Sub ConnectedSdfIsFoundBesideALayerWhoseSourceHasNoFile()
        Dim sdf As String = Convert(NewSdf(), {Delivery})
        Dim layers As MgLayerCollection = AcMapMap.GetCurrentMap().GetLayers()
        Dim rs As New MgResourceService()
        ' Writes the XML as UTF-8 bytes as the content of the resource named by id.
        Dim put As Action(Of String, String) = Sub(id, xml) rs.SetResource(New MgResourceIdentifier(id), New MgByteSource(System.Text.Encoding.UTF8.GetBytes(xml), System.Text.Encoding.UTF8.GetByteCount(xml)).GetReader(), Nothing)
        Dim source As String = layers.GetItem(0).GetFeatureSourceId()
        ' A layer over a second feature source, which then names a server instead of a file.
        put("Library://Other.FeatureSource", rs.GetResourceContent(New MgResourceIdentifier(source)).ToString())
        ' The layer definition is copied with its feature source reference redirected to the copy.
        put("Library://Other.LayerDefinition", rs.GetResourceContent(layers.GetItem(0).GetLayerDefinition()).ToString().Replace(source, "Library://Other.FeatureSource"))
        layers.Add(AcMapLayer.Create(New MgResourceIdentifier("Library://Other.LayerDefinition"), rs))
        ' Only after the layer exists is the copy's "File" parameter name rewritten to
        ' "FeatureServer", so that layer's source no longer names a file. GetConnectSDF must pass
        ' over it and still find the one SDF.
        put("Library://Other.FeatureSource", rs.GetResourceContent(New MgResourceIdentifier(source)).ToString().Replace("<Name>File</Name>", "<Name>FeatureServer</Name>"))

        Assert.Equal({sdf}, GBoringConv.Dialog1.GetConnectSDF().Cast(Of String)().ToArray())
    End Sub

    <Fact>
    Public Sub UpdateThatCannotConvertTheBoringsSaysSo()
        Dim output As New StringWriter()
        Dim frm As GBoringConv.Dialog1 = StartConverter(New Host(New PeekableReader(New List(Of String) From {"@file " & NewSdf(), "@file " & Path.Combine(Delivery, "INDEX_D.XML")}), output))
        ' A drawing on UTM: no plane rectangular zone to convert the latitudes and longitudes to.
        Autodesk.Gis.Map.HostMapApplicationServices.Application.ActiveProject.Projection = "UTM84-52N"
        Invoke(frm, "Button_Create_Click", frm, EventArgs.Empty)
        Invoke(frm, "Button_Add_Click", frm, EventArgs.Empty)
        Invoke(frm, "Button_Update_Click", frm, EventArgs.Empty)
        frm.Hide()
        ' The host writes message boxes to its output with a "[MessageBox]" prefix, which is how
        ' the update's message is detected.
        Assert.Contains("[MessageBox] SDFファイルの更新", output.ToString())
    End Sub

    <Fact>
    Public Sub ReconnectSkipsLayersAlreadyInTheMapBesideAnUngroupedOne()
        Dim sdf As String = Convert(NewSdf(), {Delivery})
        Dim layers As MgLayerCollection = AcMapMap.GetCurrentMap().GetLayers()
        ' Over the same definition, but renamed and not in any group.
        Dim loose As MgLayerBase = AcMapLayer.Create(layers.GetItem(0).GetLayerDefinition(), New MgResourceService())
        loose.SetName("その他")
        layers.Add(loose)
        Dim frm As GBoringConv.Dialog1 = Application.OpenForms.OfType(Of GBoringConv.Dialog1)().Last()
        ' Connecting again returns True but adds nothing: 3 layers are the original two plus the
        ' loose one.
        Assert.True(CBool(Invoke(frm, "SdfFileConnect", sdf)))
        Assert.Equal(3, layers.Count)
    End Sub

    <Fact>
    Public Sub ConnectAddsLayersOfCurvePolygonAndMixedClasses()
        Dim sdf As String = Convert(NewSdf(), {Delivery})
        Dim frm As GBoringConv.Dialog1 = Application.OpenForms.OfType(Of GBoringConv.Dialog1)().Last()
        Dim layers As MgLayerCollection = AcMapMap.GetCurrentMap().GetLayers()
        ' Curve and polygon, then point, curve and polygon together (the multi-geometry style).
        For Each types As Integer() In {New Integer() {2, 4}, New Integer() {7, 7}}
            Dim store As OSGeo.FDO.Sdf.SdfStore = OSGeo.FDO.Sdf.SdfStore.Load(sdf)
            store.Find("ボーリング情報_FDO_1").Properties.Single(Function(p) p.Kind = "geometry").GeometryTypes = types(0)
            store.Find("電子納品情報_FDO_1").Properties.Single(Function(p) p.Kind = "geometry").GeometryTypes = types(1)
            store.Save(sdf)
            For Each l As MgLayerBase In layers
                layers.Remove(l)
            Next
            Assert.True(CBool(Invoke(frm, "SdfFileConnect", sdf)))
            ' Each connect adds exactly two layers, one per class, whatever geometry types are
            ' stored.
            Assert.Equal(2, layers.Count)
        Next
    End Sub

    <Fact>
    Public Sub ReportListClosesWhenThereIsNoReportFolder()
        ' 報告書 on a delivery whose INDEX_D.XML is missing or names no report folder.
        Dim empty As String = Path.Combine(Path.GetTempPath(), "gboring-noreport-" & Guid.NewGuid().ToString("N") & ".XML")
        ' A report folder element that exists but is empty.
        File.WriteAllText(empty, "<?xml version=""1.0""?><業務管理ファイル><報告書フォルダ情報/></業務管理ファイル>")
        ' Two cases: a path that does not exist, and a file whose report folder information is
        ' empty.
        For Each index As String In {empty & ".missing", empty}
            GBoringConv.ShowListForm.CurrentCom = GBoringConv.BoringContextMenu.REPT
            ' Both shared fields must be set before the form is constructed, because its Load
            ' handler reads them.
            GBoringConv.ShowListForm.CurrentFile = index
            Dim list As New GBoringConv.ShowListForm()
            Invoke(list, "ShowListForm_Load", list, EventArgs.Empty)
            ' In both cases the Load handler disposes the form instead of showing an empty list.
            Assert.True(list.IsDisposed)
        Next
    End Sub

    <Fact>
    Public Sub HeaderClickKeepsTheDeliveriesOfTheCurrentDatabase()
        Dim sdf As String = Convert(NewSdf(), {Delivery})
        Dim frm As GBoringConv.Dialog1 = Application.OpenForms.OfType(Of GBoringConv.Dialog1)().Last()
        ' Row index -1 is a header click on column 0. The update after it must still write the
        ' same two borings to the current SDF.
        Invoke(frm, "DataGridView1_CellClick", frm, New DataGridViewCellEventArgs(0, -1))
        Invoke(frm, "Button_Update_Click", frm, EventArgs.Empty)
        Assert.Equal(2, Rows(sdf, "ボーリング情報_FDO_1").Count)
    End Sub

    <Fact>
    Public Sub NewDatabaseBecomesCurrentAndUpdateLeavesTheOtherOne()
        Dim sdf As String = NewSdf()
        ' The third line answers the second Button_Create_Click with FDO_2.sdf in the same folder.
        Dim h As New Host(New PeekableReader(New List(Of String) From {"@file " & sdf, "@file " & Path.Combine(Delivery, "INDEX_D.XML"), "@file " & Path.Combine(Path.GetDirectoryName(sdf), "FDO_2.sdf")}), New StringWriter())
        Dim frm As GBoringConv.Dialog1 = StartConverter(h)
        Invoke(frm, "Button_Create_Click", frm, EventArgs.Empty)
        Invoke(frm, "Button_Add_Click", frm, EventArgs.Empty)
        Invoke(frm, "Button_Update_Click", frm, EventArgs.Empty)
        h.RunLine(h.NextLine()) ' the Esc that SDF更新 sent to the command line
        ' SDF作成 of FDO_2, then SDF更新 of the current row: the new, empty database.
        Invoke(frm, "Button_Create_Click", frm, EventArgs.Empty)
        Invoke(frm, "Button_Update_Click", frm, EventArgs.Empty)
        frm.Hide()
        ' The second create made FDO_2.sdf, and updating it left both borings in FDO_1.sdf.
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(sdf), "FDO_2.sdf")))
        Assert.Equal(2, Rows(sdf, "ボーリング情報_FDO_1").Count)
    End Sub

    <Fact>
    Public Sub AutoSettingTakesTheZoneOfThePrefectureOfTheAreasCentre()
        ' ベースマップ設定 → 自動設定 on a delivery in Hiroshima city and one in Yamaguchi city: both
        ' prefectures are zone III (the nearest central meridians are IV's and II's).
        For Each area As String() In {New String() {"1322600", "1322900", "0342400", "0342200"}, New String() {"1312700", "1312900", "0341100", "0340900"}}
            Dim dir As String = Path.Combine(Path.GetTempPath(), "gboring-zone-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            ' Code page 28591 maps each byte to one character, so the ASCII area codes can be
            ' replaced without decoding the Shift_JIS text, and all other bytes are written back
            ' unchanged.
            Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
            Dim xml As String = File.ReadAllText(Path.Combine(Delivery, "INDEX_D.XML"), latin1)
            ' The four area codes of the example are swapped for the other area's four.
            File.WriteAllText(Path.Combine(dir, "INDEX_D.XML"), xml.Replace("1302420", area(0)).Replace("1302520", area(1)).Replace("0333540", area(2)).Replace("0333510", area(3)), latin1)
            Dim h As New Host(New PeekableReader(New List(Of String) From {"@file " & NewSdf(), "@file " & Path.Combine(dir, "INDEX_D.XML")}), New StringWriter())
            h.NewDocument()
            h.Load(GetType(GBoringConv.Com).Assembly)
            h.RunLine("GBoringConv")
            Dim frm As GBoringConv.Dialog1 = Application.OpenForms.OfType(Of GBoringConv.Dialog1)().Last()
            Invoke(frm, "Button_Create_Click", frm, EventArgs.Empty)
            Invoke(frm, "Button_Add_Click", frm, EventArgs.Empty)
            ' Btn_BMP_Click opens the WizardForm, whose Btn_1 runs 自動設定.
            Invoke(frm, "Btn_BMP_Click", frm, EventArgs.Empty)
            Dim wizard As GBoringConv.WizardForm = Application.OpenForms.OfType(Of GBoringConv.WizardForm)().Last()
            Invoke(wizard, "Btn_1_Click", wizard, EventArgs.Empty)
            wizard.Hide()
            frm.Hide()
            ' The projection is set to zone III by the wizard for both areas.
            Assert.Equal("JGD2K-03-7P", Autodesk.Gis.Map.HostMapApplicationServices.Application.ActiveProject.Projection)
        Next
    End Sub

    <Fact>
    Public Sub WatcherReportsACancelledCommand()
        Dim h As New Host(New PeekableReader(New String() {}), New StringWriter())
        Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = h.NewDocument()
        Dim watcher As New GBoringConv.CAD.AutoCAD.BoringBaseMapDbWatcher(doc)
        Dim ended As GBoringConv.CAD.AutoCAD.TelnenixCommandEventArgs = Nothing
        AddHandler watcher.CommandEnded, Sub(s, e) ended = e
        watcher.SendStringToExecute("_ADESETCRDSYS", False, True, False)
        ' The command is cancelled under its name without the leading underscore and the
        ' leading-underscore form sent above. CommandEnded must still fire, with Cancel set.
        doc.RaiseCommandCancelled("ADESETCRDSYS")
        Assert.NotNull(ended)
        Assert.True(ended.Cancel)
    End Sub
End Class
