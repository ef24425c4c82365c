Imports OSGeo.MapGuide
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports Autodesk.Gis.Map.Platform

Public Module Connection

    ''' <summary>
    ''' Shared by the feature source id, both class names and the layer group name, so it must hold
    ''' the cf file name before ConnectToSdfFile or AddAllToMap run.
    ''' </summary>
    Public CFName As String

    ''' <summary>
    ''' Starting ARGB values, one per geometry kind. GetColor hands out the current value and then
    ''' advances it by _delta, so successive layers of the same kind get different colours.
    ''' </summary>
    Public _polygonColor As Integer = &HFFFBAF5A
    Public _pointColor As Integer = &HFFFFF467
    Public _curveColor As Integer = &HFFF8000
    ''' <summary>
    ''' Added to a colour counter after each use. GetColor has a worked step.
    ''' </summary>
    Public _delta As Integer = &H208040

    '関数名:ConnectToSdfFile
    '機能:
    '引数:
    '返り値:Private Function   .  As String
    '備考:
    Public Function ConnectToSdfFile(ByVal libraryPath As String, ByVal dataFileRelativePath As String, ByVal sw As Boolean) As MgResourceIdentifier

        ' Plain concatenation, so libraryPath must already end with a path separator.
        Dim absolutePath As String = libraryPath + dataFileRelativePath

        Dim info As New FileInfo(absolutePath)

        If (Not info.Exists) Then
            Throw New FileNotFoundException(String.Format("The specified file {0} doesn't exist.", info.FullName))
        End If

        ' The comparison ignores case, so ".SDF" passes as well as ".sdf".
        If (String.Compare(info.Extension, ".sdf", True) <> 0) Then
            Throw New InvalidOperationException("Only SDF files are supported.")
        End If

        Dim featureSourceXml As String = CreateSdfFeatureSourceDefinition(info.FullName, sw)

        '保存フェーチャーソース名の生成
        Dim fsResourceId As New MgResourceIdentifier(PopulateFeatureSourceName(dataFileRelativePath))

        Dim buffer As Byte() = Nothing
        Dim featureSourceSource As MgByteSource = Nothing
        Dim Supportpth As String

        ' An empty support path ends the call with Nothing before anything is saved or registered,
        ' so callers must handle a Nothing id.
        Supportpth = Set_BaseMap.GetSupportPath()
        If Supportpth = "" Then
            MsgBox("Autodeskサポートフォルダが見つかりません。", MsgBoxStyle.Exclamation, "ファイルエラー")
            Return Nothing

        End If

        '保存フェーチャーソース名のサポートフォルダへの保存
        SaveXml(Supportpth & fsResourceId.Name & ".FeatureSource", featureSourceXml)

        '保存フェーチャーソース名設定
        buffer = StringToBytes(featureSourceXml)
        ' The bytes are the UTF-8 form of the XML produced by StringToBytes.
        featureSourceSource = New MgByteSource(buffer, buffer.Length)
        Dim resourceService As MgResourceService = CType(AcMapServiceFactory.GetService(MgServiceType.ResourceService), MgResourceService)
        ' Stores the definition in the Map resource repository under the CFName-based id, so
        ' repeated calls with the same CFName reuse the same id.
        resourceService.SetResource(fsResourceId, featureSourceSource.GetReader(), Nothing)

        ' This id is the input AddAllToMap expects.
        Return fsResourceId

    End Function

    '関数名:CreateSdfFeatureSourceDefinition
    '機能:
    '引数:
    '返り値:Public Function As String
    '備考:
    Public Function CreateSdfFeatureSourceDefinition(ByVal fileName As String, ByVal sw As Boolean) As String

        Dim parameters(1) As FeatureSource.NameValuePairType

        Dim info As New FileInfo(fileName)

        Dim sdfFeatureSource As New FeatureSource.FeatureSourceType()

        ' Only the .sdf extension is handled. Any other extension breaks into an attached debugger
        ' and throws NotSupportedException.
        If (String.Compare(info.Extension, ".sdf", True) = 0) Then
            sdfFeatureSource.Provider = "OSGeo.SDF.4.2"

            Dim paramReadOnly As New FeatureSource.NameValuePairType()
            paramReadOnly.Name = "ReadOnly"
            ' sw becomes the provider's ReadOnly parameter as the text "True" or "False".
            paramReadOnly.Value = sw.ToString

            Dim paramFile As New FeatureSource.NameValuePairType()
            paramFile.Name = "File"
            paramFile.Value = info.FullName

            sdfFeatureSource.Parameter = New FeatureSource.NameValuePairType() _
                                             {
                                                 paramFile,
                                                 paramReadOnly
                                             }

        Else
            System.Diagnostics.Debugger.Break()
            Throw New NotSupportedException("Not supported file type: " + info.Extension)
        End If


        ' XmlSerializer writes the object graph as XML into the string that is returned.
        Using writer As New StringWriter()
            Dim FeatureSourceSerializer As New XmlSerializer(sdfFeatureSource.GetType())
            FeatureSourceSerializer.Serialize(writer, sdfFeatureSource)
            Return writer.ToString()
        End Using

    End Function

    '関数名:PopulateFeatureSourceName
    '機能:
    '引数:
    '返り値:Public Function As String
    '備考:
    Public Function PopulateFeatureSourceName(ByVal relativePath As String) As String

        'フォルダトリム
        Dim ch(2) As Char
        Dim info As New FileInfo(relativePath)
        ch(0) = "."
        ch(1) = ("\")
        ch(2) = ("/")
        ' TrimStart removes a leading run of any of '.', '\' and '/', so "./data/a.sdf" becomes
        ' "data/a.sdf".
        relativePath = relativePath.TrimStart(ch)

        '区切り文字入れ替え処理
        relativePath = NormalizeResourceName(relativePath)

        '名前結合
        PopulateFeatureSourceName = "Library://" + CFName + ".FeatureSource"

    End Function

    '関数名:NormalizeResourceName
    '機能:
    '引数:
    '返り値:Public Function As String
    '備考:
    Public Function NormalizeResourceName(ByVal resourceName As String) As String

        ' Every forward slash becomes a backslash, so "data/a.sdf" gives "data\a.sdf".
        NormalizeResourceName = resourceName.Replace("/", "\")

    End Function

    '関数名:StringToBytes
    '機能:
    '引数:
    '返り値:Public Function As Byte()
    '備考:
    Function StringToBytes(ByVal buffer As String) As Byte()

        'Uni_Chr確保
        Dim Uni_Chr() As Byte = System.Text.Encoding.Unicode.GetBytes(buffer)

        'Utf16 → Utf8変換
        StringToBytes = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.UTF8, Uni_Chr)

    End Function

    ''' <summary>
    ''' Reparses the XML text and writes it to fileName as UTF-8, indented with four spaces.
    ''' </summary>
    Public Sub SaveXml(ByVal fileName As String, ByVal xml As String)

        Try
            ' Any parse or file error is only sent to Trace, so the caller carries on without
            ' knowing whether the file was written.
            Dim reader As XmlReader = XmlReader.Create(New StringReader(xml))
            Dim doc As XmlDocument = New XmlDocument()

            doc.Load(reader)

            ' The writer is declared As Object, so these property assignments are late-bound.
            Using writer As Object = New XmlTextWriter(fileName, Encoding.UTF8)
                writer.Formatting = Formatting.Indented
                writer.Indentation = 4
                writer.IndentChar = " "
                doc.Save(writer)
            End Using

            reader.Close()

        Catch ex As Exception

            Trace.WriteLine(ex.Message)

        End Try

    End Sub

    Public Function AddAllToMap(ByVal featureSourceId As MgResourceIdentifier) As MgStringCollection

        ' Collects the string form of each returned layer definition id. A call that returns
        ' Nothing is left out, so the collection ends up with zero to two entries.
        Dim layersAdded As New MgStringCollection()
        Dim layer As MgResourceIdentifier = Nothing, featureService As MgFeatureService = CType(AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
        Dim map As AcMapMap = AcMapMap.GetCurrentMap()

        ' The schema name and both class names must match the contents of the SDF, because
        ' GetGeometricType looks the class up by them.
        Dim schemaName As String = "スキーマ1"

        ' GroupName は利用されないのでcfファイルの名称を入れる
        Dim groupName As String = CFName

        'ボーリング情報
        Dim className As String 'クラス名
        ' With CFName "site" this gives "ボーリング情報_site".
        className = "ボーリング情報_" + CFName 'cfファイルの名称が入ります
        layer = AddToMap(featureSourceId, schemaName, className, groupName)

        If Not IsNothing(layer) Then
            layersAdded.Add(layer.ToString())
        End If

        '電子納品情報
        className = "電子納品情報_" + CFName 'cfファイルの名称が入ります
        layer = AddToMap(featureSourceId, schemaName, className, groupName)

        If Not IsNothing(layer) Then
            layersAdded.Add(layer.ToString())
        End If

        Return layersAdded
    End Function

    Public Function AddToMap(ByVal featureSourceId As MgResourceIdentifier, ByVal schemaName As String, ByVal className As String, ByVal groupName As String) As MgResourceIdentifier

        Dim resourceService As MgResourceService = CType(AcMapServiceFactory.GetService(MgServiceType.ResourceService), MgResourceService)
        Dim map As AcMapMap = AcMapMap.GetCurrentMap()
        Dim bufferString As String = featureSourceId.ToString()
        Dim index As Integer = bufferString.LastIndexOf("/")
        Dim layerDefFolder17 As String = bufferString.Substring(0, index + 1)
        ' PopulateUniqueLayerName returns its second argument as given, so the layer name equals
        ' className.
        Dim layerName As String = PopulateUniqueLayerName(map, className)

        Dim layerUri As String = layerDefFolder17 + layerName + ".LayerDefinition"

        Dim resource As New MgResourceIdentifier(layerUri)
        Dim layerDefXml As String = Nothing
        Dim geometryName As String = "ジオメトリ"
        ' The geometry type must be known before the XML is built, because it picks both the style
        ' shape and the colour counter. Each call here consumes one colour.
        Dim geometricType As Integer = GetGeometricType(featureSourceId, schemaName, className)

        layerDefXml = CreateLayerDefinitionXml(layerUri, featureSourceId, schemaName, className, geometryName, geometricType)

        Dim Supportpth As String

        ' This check comes after the colour has been consumed but before anything is saved or
        ' registered.
        Supportpth = Set_BaseMap.GetSupportPath()
        If Supportpth = "" Then
            MsgBox("Autodeskサポートフォルダが見つかりません。", MsgBoxStyle.Exclamation, "ファイルエラー")
            Return Nothing
        End If

        ' resource.Name is the name without folder or type, so the file is named like
        ' "ボーリング情報_site.layer".
        SaveXml(Supportpth + IO.Path.DirectorySeparatorChar + resource.Name + ".layer", layerDefXml)

        Dim buffer As Byte() = StringToBytes(layerDefXml)
        Dim byteSource = New MgByteSource(buffer, buffer.Length)
        ' Registers the definition, which AcMapLayer.Create then reads back from the resource
        ' service.
        resourceService.SetResource(resource, byteSource.GetReader(), Nothing)

        'Create the layer object from the layer definition we just created.
        Dim layer As MgLayerBase = AcMapLayer.Create(resource, resourceService)
        layer.SetName(layerName)
        layer.Name = layerName

        Dim layers As MgLayerCollection = map.GetLayers()

        ' Check to see if the layer is already part of the Map
        ' If so, then skip the add step.  This is needed to prevent any potential AutoCAD crashes
        ' when the re-drawing the screen.  This problem has resulted from an issue where the System.Managed.Mapping.Layer.Selectable
        ' property was set False and therefore the API method
        ' MgLayerCollection.Add(Layerbase P1) exhibits the behaviour that even if the layer
        ' is in the layer collection that the ADD method will try to add it as if it's a new layer.
        ' This is due to the way the internal layer indexing works as implemented by the API method
        ' .AcMapLayerCollection.GetLayerIndex(MgLayerBase P1),

        Dim bAlreadyExist As Boolean = False

        ' A layer counts as present only when it sits in a group named groupName with the same
        ' name. Ungrouped layers never match.
        For i As Integer = 0 To layers.GetCount() - 1
            If (layers(i).GetGroup() IsNot Nothing AndAlso layers(i).GetGroup().Name = groupName AndAlso layers(i).Name = layerName) Then
                bAlreadyExist = True
            End If
        Next

        If bAlreadyExist = False Then
            layers.Add(layer)
        End If

        ' An empty or Nothing CFName skips grouping entirely.
        Dim groupSpecified As Boolean = Not String.IsNullOrEmpty(groupName)

        If (groupSpecified) Then
            Dim groups As MgLayerGroupCollection = map.GetLayerGroups()
            Dim groupExists As Boolean = False
            Dim group As MgLayerGroup = Nothing

            ' An existing group of that name is reused, and a new one is created and added to the
            ' map only when the search fails.
            For i As Integer = 0 To groups.GetCount() - 1
                group = groups.GetItem(i)
                If (groupName = group.GetName()) Then
                    groupExists = True
                    Exit For
                End If
            Next

            If Not groupExists Then
                group = New AcMapLayerGroup(groupName)
                map.GetLayerGroups().Add(group)
            End If

            ' The group is set after the layer has been added, whether the add was skipped or not.
            layer.SetGroup(group)
        End If

        ' The result is the LayerDefinition id, not the layer object.
        Return resource

    End Function

    '関数名:PopulateUniqueLayerName
    '機能:
    '引数:map As AcmapMap, defaultName As String
    '返り値:Public Function As String
    '備考:
    Public Function PopulateUniqueLayerName(ByVal map As AcMapMap, ByVal defaultName As String) As String
        Dim layerNames As New MgStringCollection()
        For Each layer As MgLayerBase In map.GetLayers()
            layerNames.Add(layer.Name)
        Next
        ' The collected names do not affect the result, and defaultName comes back unchanged.
        Return defaultName
    End Function

    Public Function GetDefaultGeometryPropertyName(ByVal featureSourceId As MgResourceIdentifier, ByVal schemaName As String, ByVal className As String) As String

        Dim featureService As MgFeatureService = CType(AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
        ' Reads the class definition from the feature service and returns the name of its default
        ' geometry property.
        Return featureService.GetClassDefinition(featureSourceId, schemaName, className).DefaultGeometryPropertyName

    End Function

    Public Function CreateRasterLayerDefinitionXml(ByVal featureSourceId As MgResourceIdentifier, ByVal featureName As String) As String

        Dim layerDef As New LayerDefinition.LayerDefinitionType()
        Dim gridLayer As New LayerDefinition.GridLayerDefinitionType()

        layerDef.Item = gridLayer
        gridLayer.ResourceId = featureSourceId.ToString()
        gridLayer.FeatureName = featureName

        gridLayer.Geometry = "ジオメトリ"

        ' (1) declares two elements. Only element 0 is filled, and element 1 stays Nothing.
        gridLayer.GridScaleRange = New LayerDefinition.GridScaleRangeType(1) {}
        gridLayer.GridScaleRange(0) = New LayerDefinition.GridScaleRangeType()
        gridLayer.GridScaleRange(0).ColorStyle = New LayerDefinition.GridColorStylizationType()
        gridLayer.GridScaleRange(0).ColorStyle.ColorRule = New LayerDefinition.GridColorRuleType(1) {}
        gridLayer.GridScaleRange(0).ColorStyle.ColorRule(0) = New LayerDefinition.GridColorRuleType()
        gridLayer.GridScaleRange(0).ColorStyle.ColorRule(0).LegendLabel = ""
        gridLayer.GridScaleRange(0).ColorStyle.ColorRule(0).Color = New LayerDefinition.GridColorType()
        gridLayer.GridScaleRange(0).ColorStyle.ColorRule(0).Color.ItemElementName = LayerDefinition.ItemChoiceType.Band
        ' The colour rule takes its value from band "1" of the grid.
        gridLayer.GridScaleRange(0).ColorStyle.ColorRule(0).Color.Item = "1"

        '*** 表示倍率設定
        gridLayer.GridScaleRange(0).RebuildFactor = 1.0


        Using writer As New StringWriter()
            Dim gridLayerSerializer As New XmlSerializer(layerDef.GetType())
            gridLayerSerializer.Serialize(writer, layerDef)
            Return writer.ToString()
        End Using

    End Function

    Public Function GetGeometricType(ByVal featureSourceId As MgResourceIdentifier, ByVal schemaName As String, ByVal className As String) As Integer

        Dim featureService As MgFeatureService = CType(AcMapServiceFactory.GetService(MgServiceType.FeatureService), MgFeatureService)
        Dim classDef As MgClassDefinition = featureService.GetClassDefinition(featureSourceId, schemaName, className)
        Dim propDefCol As MgPropertyDefinitionCollection = classDef.GetProperties()

        ' DirectCast throws InvalidCastException if the default geometry property is not a
        ' geometric property definition.
        Dim geometricPropertyDef As MgGeometricPropertyDefinition = DirectCast(propDefCol.GetItem(GetDefaultGeometryPropertyName(featureSourceId, schemaName, className)), MgGeometricPropertyDefinition)

        ' GeometryTypes is a bit mask of MgFeatureGeometricType values (Point 1, Curve 2, Surface
        ' 4, Solid 8). A class that allows points and curves yields 3, which matches none of the
        ' single cases in GetColor and MakeDefaultStyle and so takes Case Else.
        Return geometricPropertyDef.GeometryTypes

    End Function

    Public Function CreateLayerDefinitionXml(ByVal layerDefName As String, ByVal featureSourceId As MgResourceIdentifier, ByVal schemaName As String, ByVal className As String, ByVal geometryName As String, ByVal geometricType As Integer) As String

        Dim layerDef As LayerDefinition.LayerDefinition = CreateLayerDefinitionObject(layerDefName, featureSourceId, schemaName, className, geometryName, geometricType)

        Using writer As New StringWriter()
            Dim vectorLayerSerializer As New XmlSerializer(layerDef.GetType())
            vectorLayerSerializer.Serialize(writer, layerDef)
            Return writer.ToString()
        End Using

    End Function

    '関数名:CreateLayerDefinitionObject
    '機能:
    '引数:
    '返り値:Public Function As LayerDefinition.LayerDefinition
    '備考: ファイル作成方式
    Public Function CreateLayerDefinitionObject(ByVal layerDefName As String, ByVal featureSourceId As MgResourceIdentifier, ByVal schemaName As String, ByVal className As String, ByVal geometryName As String, ByVal geometricType As Integer) As LayerDefinition.LayerDefinition

        ' The colour is fetched here, so each call to this function advances one of the shared
        ' counters.
        Dim vectorLayer As LayerDefinition.VectorLayerDefinitionType = MakeDefaultStyle(geometricType, New MgColor(GetColor(geometricType)))

        vectorLayer.ResourceId = featureSourceId.ToString()
        ' The feature name has the form "schema:class", for example "スキーマ1:ボーリング情報_site".
        vectorLayer.FeatureName = schemaName + ":" + className
        vectorLayer.Geometry = geometryName
        Dim layerDef As New LayerDefinition.LayerDefinition() With {.Item = vectorLayer, .version = "1.0.0"}

        Return layerDef

    End Function

    Public Function GetColor(ByVal geometricType As Integer) As String

        Dim intValue As Integer = 0

        Select Case geometricType

            ' Example: _pointColor &HFFFFF467 is returned as A0FFF467. Adding &H208040 wraps it to
            ' &H002074A7, and the Or raises it to &HFF2074A7 for the next call.
            Case MgFeatureGeometricType.Point
                intValue = _pointColor
                _pointColor += _delta
                ' The Or leaves the counter negative, so the next addition of the positive delta
                ' cannot overflow Int32.
                _pointColor = _pointColor Or &HFF000000

            Case MgFeatureGeometricType.Curve
                intValue = _curveColor
                _curveColor += _delta
                _curveColor = _curveColor Or &HFF000000

            Case MgFeatureGeometricType.Surface
                intValue = _polygonColor
                _polygonColor += _delta
                _polygonColor = _polygonColor Or &HFF000000

            Case MgFeatureGeometricType.Solid
                ' In the Solid case intValue stays 0, so the result is "A0000000".
                System.Diagnostics.Debugger.Break()

            Case Else
                intValue = _polygonColor
                _polygonColor += _delta
                _polygonColor = _polygonColor Or &HFF000000

        End Select

        intValue = intValue Or &HA0000000 'アルファー値として最上位バイトを常に 1010 に指定

        intValue = intValue And &HA0FFFFFF 'アルファー値の下位4ビットは 0を指定


        ' The top byte is always A0, so "X" yields eight uppercase hex digits such as "A0FFF467".
        GetColor = intValue.ToString("X")

    End Function

    Private Function MakeDefaultStyle(ByVal geometricType As Integer, ByVal defaultColor As MgColor) As LayerDefinition.VectorLayerDefinitionType

        Dim vectorLayer As LayerDefinition.VectorLayerDefinitionType = Nothing

        ' Matching is on the exact value, so any combined mask of geometry kinds goes to the
        ' multi-geometry style.
        Select Case geometricType

            Case MgFeatureGeometricType.Point
                vectorLayer = MakeDefaultStyleForPoint(defaultColor)

            Case MgFeatureGeometricType.Curve
                vectorLayer = MakeDefaultStyleForCurve(defaultColor)

            Case MgFeatureGeometricType.Surface
                vectorLayer = MakeDefaultStyleForSurface(defaultColor)

            Case MgFeatureGeometricType.Solid
                System.Diagnostics.Debugger.Break()

            Case Else
                vectorLayer = MakeDefaultStyleForMultiGeometry(defaultColor)

        End Select

        Return vectorLayer

    End Function

    ''' <summary>
    ''' Draws each point as a 0.3 cm square in device units, filled with the given colour and edged
    ''' in black.
    ''' </summary>
    Private Function MakeDefaultStyleForPoint(ByVal defaultColor As MgColor) As LayerDefinition.VectorLayerDefinitionType

        Dim fill As New LayerDefinition.FillType()
        fill.FillPattern = "Solid"
        fill.ForegroundColor = defaultColor.Color
        fill.BackgroundColor = "FF000000"
        Dim stroke As New LayerDefinition.StrokeType()
        stroke.LineStyle = "Solid"
        stroke.Thickness = "0.0"
        stroke.Color = "FF000000"
        stroke.Unit = LayerDefinition.LengthUnitType.Centimeters
        Dim markSymbol As New LayerDefinition.MarkSymbolType()
        markSymbol.Unit = LayerDefinition.LengthUnitType.Centimeters
        markSymbol.SizeContext = LayerDefinition.SizeContextType.DeviceUnits
        markSymbol.SizeX = "0.3"
        markSymbol.SizeY = "0.3"
        markSymbol.Rotation = "0"
        markSymbol.Shape = LayerDefinition.ShapeType.Square
        markSymbol.Fill = fill
        markSymbol.Edge = stroke
        Dim symbolization2d As New LayerDefinition.PointSymbolization2DType()
        symbolization2d.Item = markSymbol
        Dim pointRule As New LayerDefinition.PointRuleType()
        pointRule.LegendLabel = ""
        pointRule.Item = symbolization2d
        Dim pointTypeStyle As New LayerDefinition.PointTypeStyleType()
        pointTypeStyle.DisplayAsText = False
        pointTypeStyle.AllowOverpost = False
        pointTypeStyle.PointRule = New LayerDefinition.PointRuleType() {pointRule}
        Dim scaleRange As New LayerDefinition.VectorScaleRangeType()
        ' (1) creates two slots. Slot 0 first holds a placeholder that SetValue then replaces, and
        ' slot 1 stays Nothing.
        scaleRange.Items = New Object(1) {}
        scaleRange.Items(0) = New LayerDefinition.PointTypeStyleType()
        scaleRange.Items.SetValue(pointTypeStyle, 0)
        Dim vectorLayer As New LayerDefinition.VectorLayerDefinitionType()
        vectorLayer.VectorScaleRange = New LayerDefinition.VectorScaleRangeType(1) {}
        vectorLayer.VectorScaleRange(0) = New LayerDefinition.VectorScaleRangeType()
        ' SetValue replaces the placeholder in element 0, and element 1 of the two-element array
        ' stays Nothing.
        vectorLayer.VectorScaleRange.SetValue(scaleRange, 0)

        Return vectorLayer

    End Function

    ''' <summary>
    ''' Draws lines with a solid stroke in the given colour over every scale from 0 to
    ''' Double.MaxValue.
    ''' </summary>
    Private Function MakeDefaultStyleForCurve(ByVal defaultColor As MgColor) As LayerDefinition.VectorLayerDefinitionType

        Dim stroke As New LayerDefinition.StrokeType()
        stroke.LineStyle = "Solid"
        stroke.Thickness = "0.0"
        stroke.Color = defaultColor.Color
        stroke.Unit = LayerDefinition.LengthUnitType.Centimeters
        Dim lineRule As New LayerDefinition.LineRuleType()
        lineRule.Items = New LayerDefinition.StrokeType() {stroke}
        lineRule.Filter = ""
        Dim scaleRange As New LayerDefinition.VectorScaleRangeType()
        scaleRange.Items = New Object(1) {}
        scaleRange.Items(0) = New LayerDefinition.LineRuleType()
        scaleRange.Items.SetValue(New LayerDefinition.LineTypeStyleType() With {.LineRule = New LayerDefinition.LineRuleType() {lineRule}}, 0)
        scaleRange.MinScale = 0.0
        scaleRange.MaxScale = Double.MaxValue
        Dim vectorLayer As New LayerDefinition.VectorLayerDefinitionType()
        vectorLayer.VectorScaleRange = New LayerDefinition.VectorScaleRangeType(1) {}
        vectorLayer.VectorScaleRange(0) = New LayerDefinition.VectorScaleRangeType()
        vectorLayer.VectorScaleRange.SetValue(scaleRange, 0)

        Return vectorLayer

    End Function

    ''' <summary>
    ''' Fills areas with the given colour and outlines them in black. Unlike the curve and multi
    ''' styles, this one sets no MinScale or MaxScale.
    ''' </summary>
    Private Function MakeDefaultStyleForSurface(ByVal defaultColor As MgColor) As LayerDefinition.VectorLayerDefinitionType

        Dim fill As New LayerDefinition.FillType()
        fill.FillPattern = "Solid"
        fill.ForegroundColor = defaultColor.Color
        fill.BackgroundColor = "FF000000"
        Dim stroke As New LayerDefinition.StrokeType()
        stroke.LineStyle = "Solid"
        stroke.Thickness = "0.0"
        stroke.Color = "FF000000"
        stroke.Unit = LayerDefinition.LengthUnitType.Centimeters
        Dim areaSymbol As New LayerDefinition.AreaSymbolizationFillType()
        areaSymbol.Fill = fill
        areaSymbol.Stroke = stroke
        Dim areaRule As New LayerDefinition.AreaRuleType()
        areaRule.Item = areaSymbol
        areaRule.LegendLabel = ""
        Dim scaleRange As New LayerDefinition.VectorScaleRangeType()
        scaleRange.Items = New Object(1) {}
        scaleRange.Items.SetValue(New LayerDefinition.AreaTypeStyleType1() With {.AreaRule = New LayerDefinition.AreaRuleType() {areaRule}}, 0)
        Dim vectorLayer As New LayerDefinition.VectorLayerDefinitionType()
        vectorLayer.VectorScaleRange = New LayerDefinition.VectorScaleRangeType(1) {}
        vectorLayer.VectorScaleRange.SetValue(scaleRange, 0)

        Return vectorLayer

    End Function

    ''' <summary>
    ''' Puts line, area and point styles into one scale range, all using the same colour, so
    ''' features of any geometry kind in the class are drawn.
    ''' </summary>
    Private Function MakeDefaultStyleForMultiGeometry(ByVal defaultColor As MgColor) As LayerDefinition.VectorLayerDefinitionType

        Dim stroke As New LayerDefinition.StrokeType()
        stroke.LineStyle = "Solid"
        stroke.Thickness = "0.0"
        stroke.Color = defaultColor.Color
        stroke.Unit = LayerDefinition.LengthUnitType.Centimeters
        Dim lineRule As New LayerDefinition.LineRuleType()
        lineRule.Items = New LayerDefinition.StrokeType() {stroke}
        lineRule.Filter = ""
        Dim areaFill As New LayerDefinition.FillType()
        areaFill.FillPattern = "Solid"
        areaFill.ForegroundColor = defaultColor.Color
        areaFill.BackgroundColor = "FF000000"
        Dim areaStroke As New LayerDefinition.StrokeType()
        areaStroke.LineStyle = "Solid"
        areaStroke.Thickness = "0.0"
        areaStroke.Color = "FF000000"
        areaStroke.Unit = LayerDefinition.LengthUnitType.Centimeters
        Dim areaSymbol As New LayerDefinition.AreaSymbolizationFillType()
        areaSymbol.Fill = areaFill
        areaSymbol.Stroke = areaStroke
        Dim areaRule As New LayerDefinition.AreaRuleType()
        areaRule.Item = areaSymbol
        areaRule.LegendLabel = ""
        Dim pointFill As New LayerDefinition.FillType()
        pointFill.FillPattern = "Solid"
        pointFill.ForegroundColor = defaultColor.Color
        pointFill.BackgroundColor = "FF000000"
        Dim pointStroke As New LayerDefinition.StrokeType()
        pointStroke.LineStyle = "Solid"
        pointStroke.Thickness = "0.0"
        pointStroke.Color = "FF000000"
        pointStroke.Unit = LayerDefinition.LengthUnitType.Centimeters
        Dim markSymbol As New LayerDefinition.MarkSymbolType()
        markSymbol.Unit = LayerDefinition.LengthUnitType.Centimeters
        markSymbol.SizeContext = LayerDefinition.SizeContextType.DeviceUnits
        markSymbol.SizeX = "0.3"
        markSymbol.SizeY = "0.3"
        markSymbol.Rotation = "0"
        markSymbol.Shape = LayerDefinition.ShapeType.Square
        markSymbol.Fill = pointFill
        markSymbol.Edge = pointStroke
        Dim symbolization2d As New LayerDefinition.PointSymbolization2DType()
        symbolization2d.Item = markSymbol
        Dim pointRule As New LayerDefinition.PointRuleType()
        pointRule.LegendLabel = ""
        pointRule.Item = symbolization2d
        Dim pointTypeStyle As New LayerDefinition.PointTypeStyleType()
        pointTypeStyle.DisplayAsText = False
        pointTypeStyle.AllowOverpost = False
        pointTypeStyle.PointRule = New LayerDefinition.PointRuleType() {pointRule}
        Dim scaleRange As New LayerDefinition.VectorScaleRangeType()
        ' The slots hold the line style, then the area style, then the point style; the fourth slot
        ' stays Nothing.
        scaleRange.Items = New Object() {New Object, New Object,
            New Object, Nothing}
        ' Every style object here shares defaultColor, so one GetColor call colours all three
        ' kinds.
        scaleRange.Items(0) = New LayerDefinition.LineTypeStyleType() With {.LineRule = New LayerDefinition.LineRuleType() {lineRule}}
        scaleRange.Items(1) = New LayerDefinition.AreaTypeStyleType1() With {.AreaRule = New LayerDefinition.AreaRuleType() {areaRule}}
        scaleRange.Items(2) = pointTypeStyle
        scaleRange.MinScale = 0.0
        scaleRange.MaxScale = Double.MaxValue
        Dim vectorLayer As New LayerDefinition.VectorLayerDefinitionType()
        vectorLayer.VectorScaleRange = New LayerDefinition.VectorScaleRangeType(1) {}
        vectorLayer.VectorScaleRange(0) = New LayerDefinition.VectorScaleRangeType()
        vectorLayer.VectorScaleRange.SetValue(scaleRange, 0)

        Return vectorLayer

    End Function

End Module
