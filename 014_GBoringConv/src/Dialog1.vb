' Builds and maintains SDF feature stores of boring data inside the AutoCAD Map session.
' DataGridView1 lists the SDF files that GetConnectSDF finds behind the current map's layers.
' DataGridView2 lists the delivery folders attached to the selected SDF; the entries of the other
' SDFs wait in IMPList as ImpData values. Switching SDF rows calls SaveImpData, which moves the
' grid back into IMPList, then ShowImpData, which moves the new SDF's entries out of it.
' XmlIndexRead, XmlRead and XmlPicRead fill the shared ElemName2, ElemName1 and COREPIC arrays,
' and SdfFileAdd turns those values into feature inserts. Update runs SdfFileDelete and then
' SdfFileAdd on the chosen file, after which the user may connect the file to the map.
Imports Utility.CMath
Imports System.IO
Imports System.Xml
Imports OSGeo.FDO.Commands.DataStore
Imports OSGeo.FDO.ClientServices
Imports OSGeo.FDO.Commands.Feature
Imports OSGeo.FDO.Connections.Capabilities
Imports OSGeo.FDO.Connections
Imports OSGeo.FDO.Commands.Schema
Imports OSGeo.FDO.Schema
Imports OSGeo.FDO.Expression
Imports OSGeo.FDO.Geometry
Imports OSGeo.MapGuide
Imports Autodesk.Gis.Map.Platform

''' <summary>
''' SDFList index, DataGridView1 row index and ImpData.SdfId all refer to the same SDF file. The row
''' order therefore follows the sorted list that GetConnectSDF returns.
''' </summary>
Public Class Dialog1
    ''' <summary>
    ''' The XML constants are paths relative to a delivery folder, and Set_BaseMap.LocalPath joins
    ''' them onto the folder held in DataGridView2 column 3.
    ''' </summary>
    Public Const XmlIndexFile As String = "INDEX_D.xml"
    Public Const XmlBoringFile As String = "BORING\BORING.xml"
    Public Const XmlPicFile As String = "BORING\PIC\COREPIC.xml"
    ''' <summary>
    ''' Button_Create reads the number after this prefix in the last listed file name, as in
    ''' "FDO_3.sdf".
    ''' </summary>
    Public Const SdfFile As String = "FDO_"
    ''' <summary>
    ''' Combined with SchemaNo, as in "スキーマ1". SdfFileAdd and SdfFileDelete write the class prefix
    ''' as the literal "スキーマ1:", so they address the same classes only while SchemaNo is 1.
    ''' </summary>
    Public Const SchemaName As String = "スキーマ"
    Public Const ClassName1 As String = "ボーリング情報"
    Public Const ClassName2 As String = "電子納品情報"
    Public SdfFileNo As Integer = 1
    Public SchemaNo As Integer = 1
    ''' <summary>
    ''' Running delivery number. SdfFileAdd restarts it at 1 and adds one after each delivery row,
    ''' and it is stored in the boring features as 電子納品情報ID. Button_Add shows its current value in
    ''' the id column.
    ''' </summary>
    Public IdNo As Integer = 1
    ''' <summary>
    ''' Each row is {element or property name, type code, current value}. SdfCreate maps code "0" to
    ''' String, "1" to Int32, "2" to Double and "3" to a point geometry. XmlRead fills column 2 for
    ''' one boring at a time. Row positions matter: XmlRead uses row 0 (ボーリング名) to detect a finished
    ''' record, and SdfFileAdd reads row 12 (ボーリング連番) directly.
    ''' </summary>
    Public ElemName1(,) As String = {{"ボーリング名", "0", ""},
                                     {"業務名称", "0", ""},
                                     {"業務略称", "0", ""},
                                     {"受注者名", "0", ""},
                                     {"孔口標高", "2", ""},
                                     {"掘進長", "2", ""},
                                     {"柱状図区分", "0", ""},
                                     {"測地系", "0", ""},
                                     {"コア写真枚数", "1", ""},
                                     {"ボーリング交換用データファイル名", "0", ""},
                                     {"電子柱状図ファイル名", "0", ""},
                                     {"電子簡略柱状図ファイル名", "0", ""},
                                     {"ボーリング連番", "1", ""},
                                     {"東座標", "2", ""},
                                     {"北座標", "2", ""},
                                     {"経度_度", "0", ""},
                                     {"経度_分", "0", ""},
                                     {"経度_秒", "0", ""},
                                     {"緯度_度", "0", ""},
                                     {"緯度_分", "0", ""},
                                     {"緯度_秒", "0", ""},
                                     {"電子納品情報ID", "1", ""},
                                     {"ジオメトリ", "3", ""}}

    ''' <summary>
    ''' Values for one delivery, filled by XmlIndexRead from INDEX_D.xml. The code reads them by
    ''' position: 1 業務名称, 2 業務略称, 3 受注者名, 4 path, 5 メディア番号, 6 メディア総枚数. Rows whose code is "2" are
    ''' left out of both the fc2 schema and its inserts; all other rows become string properties.
    ''' </summary>
    Public ElemName2(,) As String = {{"電子納品情報ID", "2", ""},
                                     {"業務名称", "1", ""},
                                     {"業務略称", "1", ""},
                                     {"受注者名", "1", ""},
                                     {"path", "0", ""},
                                     {"メディア番号", "1", ""},
                                     {"メディア総枚数", "1", ""}}

    ''' <summary>
    ''' One entry per core photo record, holding its ボーリング連番 as a number. SdfFileAdd counts the
    ''' entries equal to a boring's number to get that boring's photo count.
    ''' </summary>
    Public COREPIC() As Integer     'コア写真読み込み用
    ''' <summary>
    ''' File names without folders, kept parallel to SDFList by SetForm.
    ''' </summary>
    Public SdfFileName() As String
    ''' <summary>
    ''' Folder of the last INDEX_D.XML the user picked, including the trailing separator.
    ''' </summary>
    Public IndexPath As String = ""
    Public XmlFilePath As String = "disk1\"
    ''' <summary>
    ''' Full SDF paths, with the index used as the SdfId.
    ''' </summary>
    Public SDFList As ArrayList
    ''' <summary>
    ''' ImpData entries of every SDF except the one currently shown in DataGridView2. A shown entry
    ''' lives only in the grid until SaveImpData puts it back.
    ''' </summary>
    Public IMPList As ArrayList

    ''' <summary>
    ''' One delivery row of DataGridView2: Count is media text such as "1/2", fPath is the delivery
    ''' folder, and id is display text.
    ''' </summary>
    Private Structure ImpData
        Dim SdfId As Integer
        Dim Name As String
        Dim sName As String
        Dim Count As String
        Dim fPath As String
        Dim id As String
    End Structure

    ''' <summary>
    ''' DataGridView1 row whose deliveries are currently in DataGridView2. SaveImpData tags the grid
    ''' rows with this value before the selection changes.
    ''' </summary>
    Public iCurrentRow As Integer = -1

    ''' <summary>
    ''' The order of steps matters. SDFList must exist before SetForm builds the rows, every SDF's
    ''' deliveries are loaded into IMPList, and then the first SDF's deliveries are moved into
    ''' DataGridView2.
    ''' </summary>
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナに必要です。
        InitializeComponent()

        SDFList = New ArrayList
        ' The empty list is replaced by the result of GetConnectSDF, which returns an empty list
        ' rather than Nothing when no file is found or an error occurs.
        SDFList = GetConnectSDF()

        Call SetForm()

        IMPList = New ArrayList

        Dim isdf As Integer
        ' An SDF that fails to open is reported by SetImpData and contributes no entries.
        For isdf = 0 To SDFList.Count - 1                           'SDFファイル毎
            Call SetImpData(SDFList.Item(isdf), isdf)
        Next

        ' Row 0 exists even when no SDF is connected, because SetForm keeps at least 5 rows. A
        ' blank row 0 means there is nothing to show.
        If Trim(DataGridView1.Rows(0).Cells(0).Value) <> "" Then
            Call ShowImpData(0)
        End If
        iCurrentRow = 0
        DataGridView1.Rows(0).Cells(0).Selected = True

        ' The single column takes the grid width minus the row headers and a 6 pixel margin.
        DataGridView1.Columns(0).Width = DataGridView1.Width - DataGridView1.RowHeadersWidth - 6
    End Sub

    ''' <summary>
    ''' Rebuilds DataGridView1 from SDFList. It also cuts DataGridView2 to 5 rows, so callers save
    ''' or clear the delivery grid before calling it.
    ''' </summary>
    Private Sub SetForm()
        Dim irow As Integer = 0
        ' Cells are blanked before RowCount changes, so rows past the last file stay empty. Code
        ' elsewhere treats an empty name cell as the end of the list.
        Call ClearCell(DataGridView1)

        '行数設定（最低5行)
        DataGridView1.RowCount = 5
        If Not SDFList Is Nothing AndAlso SDFList.Count > 5 Then
            DataGridView1.RowCount = SDFList.Count
        End If
        ' Any DataGridView2 rows beyond the fifth are dropped here.
        DataGridView2.RowCount = 5

        Dim mString As String
        If Not SDFList Is Nothing Then
            ReDim SdfFileName(SDFList.Count - 1)
            For Each mString In SDFList
                ' Keeps only the file name, so "C:\db\FDO_1.sdf" becomes "FDO_1.sdf". The full
                ' path is kept as the tooltip.
                SdfFileName(irow) = mString.Remove(0, mString.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                DataGridView1.Rows(irow).Cells(0).Value = SdfFileName(irow)
                DataGridView1.Rows(irow).Cells(0).ToolTipText = mString
                DataGridView1.Rows(irow).Cells(0).Selected = True
                ' The last file's row ends selected here, but Selected does not move the current
                ' row. The constructor then selects row 0 again.
                iCurrentRow = irow
                irow += 1
            Next
        End If

        ' Header numbers run from 1 up to RowCount, which includes the blank rows.
        For irow = 0 To DataGridView1.RowCount - 1
            DataGridView1.Rows(irow).HeaderCell.Value = CStr(irow + 1)
        Next
        For irow = 0 To DataGridView2.RowCount - 1
            DataGridView2.Rows(irow).HeaderCell.Value = CStr(irow + 1)
        Next
    End Sub

    ''' <summary>
    ''' SDF作成（スキーマ定義付き）
    ''' </summary>
    ''' <param name="sdfFilePath">作成するSDFファイル名</param>
    Private Sub SdfCreate(ByVal sdfFilePath As String)
        ' Creates the SDF file at the given path, replacing any existing file of that name. It
        ' defines one schema holding a boring class built from ElemName1 and a delivery class
        ' built from ElemName2. Both class names end with the file name minus its last four
        ' characters. Any exception is caught here and ends the method without a message.
        Dim iMode As Integer
        Dim DmsPositionX As New DmsValue
        Dim DmsPositionY As New DmsValue
        Dim PositionXY As New Vector3D

        Try
            Dim oFileInfo As New FileInfo(sdfFilePath)
            ' Deleting first means the data store is created fresh, so no features from an earlier
            ' file of the same name remain.
            If oFileInfo.Exists Then
                oFileInfo.Delete()
            End If
            ' Resolves a relative name to a full path before it is given to the provider.
            sdfFilePath = oFileInfo.FullName

            '''データソース作成''''''''''''''''
            ' '' データストア作成						
            Dim providerName As String = "OSGeo.SDF.4.2"

            ' Get Connection
            Dim connection As OSGeo.FDO.Connections.IConnection = OSGeo.FDO.ClientServices.FeatureAccessManager.GetConnectionManager().CreateConnection(providerName)

            '' 接続情報の設定
            connection.ConnectionInfo.ConnectionProperties.SetProperty("File", sdfFilePath)

            ' Create DataStore Command
            Dim createDataStoreCmd As OSGeo.FDO.Commands.DataStore.ICreateDataStore = CType(connection.CreateCommand(OSGeo.FDO.Commands.CommandType.CommandType_CreateDataStore), OSGeo.FDO.Commands.DataStore.ICreateDataStore)
            ' The file path is set both on the connection and on the create command, which needs
            ' the path of the store it makes.
            createDataStoreCmd.DataStoreProperties.SetProperty("File", sdfFilePath)

            ' Create DataStore (an SDF file)
            createDataStoreCmd.Execute()

            ' データストアを開く
            If (connection.Open() = OSGeo.FDO.Connections.ConnectionState.ConnectionState_Open) Then		'Open
                'データストアスキーマ作成

                'フィーチャクラス定義の作成
                ' ボーリングデータのフィーチャクラス定義を作成
                Dim fc1 As OSGeo.FDO.Schema.FeatureClass = New OSGeo.FDO.Schema.FeatureClass(ClassName1 + "_" + Mid(oFileInfo.Name, 1, Len(oFileInfo.Name) - 4), "")

                ' IDプロパティの作成
                Dim dpd As OSGeo.FDO.Schema.DataPropertyDefinition = New OSGeo.FDO.Schema.DataPropertyDefinition("id", "")
                ' The id is an Int32 that the provider generates (IsAutoGenerated). The inserts in
                ' SdfFileAdd never set it, and SetImpData reads it back.
                dpd.DataType = OSGeo.FDO.Schema.DataType.DataType_Int32
                dpd.IsAutoGenerated = True
                fc1.Properties.Add(dpd)
                ' このフィーチャクラスによって表されるオブジェクトのインスタンスを一意に識別するプロパティは、
                ' このフィーチャクラスの識別プロパティのコレクションに追加する必要がある
                ' IDプロパティはこのフィーチャクラスの識別プロパティで成されているので、コレクションに追加
                ' IDプロパティ設定
                fc1.IdentityProperties.Add(dpd)

                ' Geometryプロパティの作成
                Dim gpd As OSGeo.FDO.Schema.GeometricPropertyDefinition

                ' 小数プロパティの作成
                Dim dpdDate As OSGeo.FDO.Schema.DataPropertyDefinition
                ' テキストプロパティの作成
                Dim dpdTexr As OSGeo.FDO.Schema.DataPropertyDefinition
                ' 数値プロパティの作成
                Dim dpdNum As OSGeo.FDO.Schema.DataPropertyDefinition

                Dim schema As OSGeo.FDO.Schema.FeatureSchema

                ' UBound over dimension 1 gives the last row index, 22 for ElemName1, so every
                ' property row is visited.
                Dim iLen As Integer = UBound(ElemName1, 1)
                Dim Code1 As String
                ' プロパティ
                For iMode = 0 To iLen
                    ' Codes outside "0" to "3" match no branch and create no property.
                    Code1 = ElemName1(iMode, 1)
                    'テキスト==0,数値==1,小数==2,
                    If Code1 = CStr(0) Then
                        dpdTexr = New OSGeo.FDO.Schema.DataPropertyDefinition(ElemName1(iMode, 0), "")
                        dpdTexr.DataType = OSGeo.FDO.Schema.DataType.DataType_String
                        fc1.Properties.Add(dpdTexr)

                    ElseIf Code1 = CStr(1) Then
                        dpdNum = New OSGeo.FDO.Schema.DataPropertyDefinition(ElemName1(iMode, 0), "")
                        dpdNum.DataType = OSGeo.FDO.Schema.DataType.DataType_Int32
                        fc1.Properties.Add(dpdNum)

                    ElseIf Code1 = CStr(2) Then
                        dpdDate = New OSGeo.FDO.Schema.DataPropertyDefinition(ElemName1(iMode, 0), "")
                        dpdDate.DataType = OSGeo.FDO.Schema.DataType.DataType_Double
                        fc1.Properties.Add(dpdDate)

                    ElseIf Code1 = CStr(3) Then
                        ' Geometryプロパティを作成
                        gpd = New OSGeo.FDO.Schema.GeometricPropertyDefinition(ElemName1(iMode, 0), "")
                        ' The geometry accepts points only, which matches the single point that
                        ' SdfFileAdd inserts per boring.
                        gpd.GeometryTypes = OSGeo.FDO.Schema.GeometricType.GeometricType_Point
                        fc1.Properties.Add(gpd)

                        ' Geometryプロパティ設定
                        fc1.GeometryProperty = gpd
                    End If
                Next

                'フィーチャクラス定義の作成
                ' 電子納品データのフィーチャクラス定義を作成
                Dim fc2 As OSGeo.FDO.Schema.FeatureClass = New OSGeo.FDO.Schema.FeatureClass(ClassName2 + "_" + Mid(oFileInfo.Name, 1, Len(oFileInfo.Name) - 4), "")

                ' IDプロパティの作成
                dpd = New OSGeo.FDO.Schema.DataPropertyDefinition("id", "")
                dpd.DataType = OSGeo.FDO.Schema.DataType.DataType_Int32
                dpd.IsAutoGenerated = True
                fc2.Properties.Add(dpd)
                ' このフィーチャクラスによって表されるオブジェクトのインスタンスを一意に識別するプロパティは、
                ' このフィーチャクラスの識別プロパティのコレクションに追加する必要がある
                ' IDプロパティはこのフィーチャクラスの識別プロパティで成されているので、コレクションに追加
                ' IDプロパティ設定
                fc2.IdentityProperties.Add(dpd)

                ' Geometryプロパティを作成
                gpd = New OSGeo.FDO.Schema.GeometricPropertyDefinition("ジオメトリ", "")
                ' The delivery class also gets a point geometry, although SdfFileAdd never sets a
                ' value for it.
                gpd.GeometryTypes = OSGeo.FDO.Schema.GeometricType.GeometricType_Point
                fc2.Properties.Add(gpd)

                ' Geometryプロパティ設定
                fc2.GeometryProperty = gpd

                ' Second pass, over ElemName2. Only rows whose code is not "2" become properties.
                iLen = UBound(ElemName2, 1)
                ' プロパティ（２）
                For iMode = 0 To iLen
                    If ElemName2(iMode, 1) <> CStr(2) Then
                        ' Row 0 is the only row with this name, and its code is "2", so this Int32
                        ' branch is not reached with the current table.
                        If ElemName2(iMode, 0) = "電子納品情報ID" Then
                            dpdNum = New OSGeo.FDO.Schema.DataPropertyDefinition(ElemName2(iMode, 0), "")
                            dpdNum.DataType = OSGeo.FDO.Schema.DataType.DataType_Int32
                            fc2.Properties.Add(dpdNum)
                        Else
                            dpdTexr = New OSGeo.FDO.Schema.DataPropertyDefinition(ElemName2(iMode, 0), "")
                            dpdTexr.DataType = OSGeo.FDO.Schema.DataType.DataType_String
                            fc2.Properties.Add(dpdTexr)
                        End If
                    End If
                Next

                ' Apply Schema to DataStore
                Dim applySchema As OSGeo.FDO.Commands.Schema.IApplySchema = CType(connection.CreateCommand(OSGeo.FDO.Commands.CommandType.CommandType_ApplySchema), OSGeo.FDO.Commands.Schema.IApplySchema)

                ' スキーマ名
                schema = New OSGeo.FDO.Schema.FeatureSchema(SchemaName + Format(SchemaNo), "")

                ' ｽｷｰﾏにフィーチャクラスを設定する（スキーマオブジェクトに複数のフィーチャクラスを定義できる）
                schema.Classes.Add(fc1)
                ' Both classes go into one schema named SchemaName plus SchemaNo; Button_Create
                ' sets SchemaNo to 1 first.
                schema.Classes.Add(fc2)

                ' ApplySchema Command にフィーチャスキーマを設定する
                applySchema.FeatureSchema = schema

                ' スキーマ作成
                applySchema.Execute()

                '' 閉じる
                connection.Close()
            Else
                ' Failure to open is reported through Response.Write and nothing more is done.
                Response.Write(sdfFilePath & " との接続に失敗しました。")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Indexファイル読み込み
    ''' </summary>
    Public Sub XmlIndexRead(ByVal fName As String)

        ' Streams through INDEX_D.xml. For each start element whose name matches an ElemName2 row,
        ' it stores the element's text in column 2. Rows with no matching element keep the values
        ' from the previous read, and a later element with the same name overwrites an earlier
        ' one.
        Try
            Dim xsetting As New System.Xml.XmlReaderSettings
            ' DTDs are parsed, but with no XmlResolver external resources are not loaded.
            xsetting.DtdProcessing = System.Xml.DtdProcessing.Parse
            xsetting.XmlResolver = Nothing

            Dim reader As XmlReader = XmlReader.Create(fName, xsetting)

            Dim ElmString As String = ""
            Dim iMode As Integer
            Do While reader.Read()

                If reader.IsStartElement() Then

                    ' An empty element such as <受注者名/> stores "".
                    If reader.IsEmptyElement Then
                        For iMode = 0 To UBound(ElemName2, 1)
                            If reader.Name = ElemName2(iMode, 0) Then
                                ElmString = "" '空要素は空文字列とする。
                                ElemName2(iMode, 2) = ElmString
                                Exit For
                            End If
                        Next
                    Else
                        For iMode = 0 To UBound(ElemName2, 1)
                            If reader.Name = ElemName2(iMode, 0) Then
                                ' Moves onto the element's content; ReadString then returns the
                                ' text up to the end tag.
                                reader.Read()
                                reader.IsStartElement()
                                ElmString = reader.ReadString()
                                ElemName2(iMode, 2) = ElmString
                                Exit For
                            End If
                        Next
                    End If
                End If
            Loop
            ' When an exception occurs, control goes to the empty Catch and this Close is skipped.
            reader.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends to COREPIC the ボーリング連番 of every デジタルコア写真情報 child of the root, across one path or a
    ''' comma-separated list of paths. Files that do not exist are skipped. The caller must first
    ''' set COREPIC to an empty array (ReDim COREPIC(-1)); otherwise UBound throws and the empty
    ''' Catch ends the read.
    ''' </summary>
    Public Sub XmlPicRead(ByVal fName As String)
        Dim selectSinglenode As XmlNode
        Dim xDoc As New XmlDocument
        Dim ElmString As String
        Dim iMode As Integer
        Try
            Dim NodeList As XmlNodeList

            Dim aryFNames() As String
            If fName.Contains(",") = True Then
                ' Splitting on "," gives one path per media folder, the form SdfFileAdd builds for
                ' multi-media deliveries.
                aryFNames = fName.Split(",")
            Else
                ReDim aryFNames(0)
                aryFNames(0) = fName
            End If
            For iMode = 0 To aryFNames.Length - 1
                If Not (New FileInfo(aryFNames(iMode))).Exists Then
                    Continue For
                End If

                xDoc.Load(aryFNames(iMode))
                '全体要素
                Dim xParent As XmlElement = xDoc.DocumentElement
                '個別要素へアクセス
                selectSinglenode = xParent.SelectSingleNode(".")  'カレントノード

                '子ノードへアクセス
                NodeList = xParent.SelectNodes("./デジタルコア写真情報")
                For Each xObject As XmlNode In NodeList
                    '必要なインデックス要素を全て取得する

                    ElmString = xObject.SelectSingleNode("./ボーリング連番").InnerText
                    ' Grows by one each time: after COREPIC(-1), the first photo sets COREPIC(0)
                    ' and the second sets COREPIC(1).
                    ReDim Preserve COREPIC(UBound(COREPIC) + 1) 'コア写真枚数取得
                    ' Val turns text that is not numeric into 0, so such photos count toward the
                    ' boring whose number is 0.
                    COREPIC(UBound(COREPIC)) = Val(ElmString)
                Next
            Next iMode

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Xmlファイルオープン
    ''' </summary>
    Public Function XnlCreate(ByVal fName As String) As XmlReader
        ' Opens BORING.xml with the same settings as XmlIndexRead. The reader belongs to the
        ' caller and is passed repeatedly to XmlRead, which closes it on its final False.
        Dim xsetting As New System.Xml.XmlReaderSettings     'XMLリーダーの作成
        xsetting.DtdProcessing = System.Xml.DtdProcessing.Parse
        xsetting.XmlResolver = Nothing

        Return XmlReader.Create(fName, xsetting)

    End Function

    ''' <summary>
    ''' Xmlファイル読込
    ''' </summary>
    Public Function XmlRead(ByVal reader As XmlReader) As Boolean
        ' Reads one boring record from the shared reader into ElemName1 column 2. Trace with three
        ' records: the first record's start tag finds ボーリング名 empty and reading continues. The
        ' second record's start tag returns True holding record 1. The next call returns True on
        ' the third start tag holding record 2. At end of file, ElementFlag returns True for
        ' record 3. The call after that reads nothing and returns False.
        Dim ElmString As String
        Dim iMode As Integer

        ElmString = ""
        ' Only ボーリング名 is cleared. Any other field missing from a record keeps the previous
        ' boring's value.
        ElemName1(0, 2) = "" 'ボーリング１件毎にクリア

        Dim ElementFlag As Boolean = False
        Do While reader.Read()

            If reader.IsStartElement() Then

                For iMode = 0 To UBound(ElemName1, 1)
                    If reader.Name = ElemName1(iMode, 0) Then
                        ElmString = "" '空要素は空文字列とする。
                        ' Empty elements keep ""; otherwise the reader steps into the content and
                        ' ReadString takes its text.
                        If Not reader.IsEmptyElement Then
                            reader.Read()
                            reader.IsStartElement()
                            ElmString = reader.ReadString()
                        End If
                        ElemName1(iMode, 2) = ElmString
                        ElementFlag = True
                        Exit For
                    End If
                Next
                ' A new ClassName1 start tag after a named boring marks the end of the previous
                ' record. That tag has already been read, so the next call continues inside the
                ' new record.
                If reader.Name = ClassName1 AndAlso ElemName1(0, 2) <> "" Then 'ボーリング名（ＤＢのよみとり）
                    Return True
                End If
            End If
        Loop
        ' ElementFlag is True if this call stored at least one field before end of file; that
        ' covers the last record.
        If ElementFlag = True Then
            Return True
        Else
            ' The reader is closed only on this path, the call after the final record.
            reader.Close()
            Return False
        End If

    End Function

    ''' <summary>
    ''' SDF読込
    ''' </summary>
    ''' <param name="sdfFilePath">SDFファイル名</param>
    Private Sub SdfFileRead(ByVal sdfFilePath As String)

        ' Fills DataGridView2 directly from the delivery class features of one SDF. MediaNum and
        ' MediaCount are not changed after they are set, so every row shows "1/1".
        Dim oFileInfo As New FileInfo(sdfFilePath)

        Dim providerName As String = "OSGeo.SDF.4.2"
        Dim connection As IConnection = FeatureAccessManager.GetConnectionManager().CreateConnection(providerName)

        ' Configure SDF connection
        connection.ConnectionInfo.ConnectionProperties.SetProperty("File", sdfFilePath)

        If connection.Open() = ConnectionState.ConnectionState_Open Then		'Open

            ' Select features

            Dim select1 As ISelect = CType(connection.CreateCommand(OSGeo.FDO.Commands.CommandType.CommandType_Select), ISelect)
            ' The class name follows SdfCreate. For "FDO_1.sdf" with SchemaNo 1 it gives
            ' "スキーマ1:電子納品情報_FDO_1".
            select1.SetFeatureClassName(SchemaName + Format(SchemaNo) + ":" + ClassName2 + "_" + Mid(oFileInfo.Name, 1, Len(oFileInfo.Name) - 4))

            ' Perform select and display results  SDF結果データの取得
            Dim reader As IFeatureReader = select1.Execute()

            Dim strName As String
            Dim igyo As Integer = 0

            Dim MediaNum As Integer = 1
            Dim MediaCount As Integer = 1
            Dim ID As Integer

            DataGridView2.RowCount = 5

            While reader.ReadNext()

                ' Rows grow one at a time once more than five features exist.
                If DataGridView2.RowCount < igyo + 1 Then
                    DataGridView2.RowCount = igyo + 1
                End If

                strName = reader.GetString("業務名称")
                DataGridView2.Rows(igyo).Cells(0).Value = strName
                strName = reader.GetString("業務略称")
                DataGridView2.Rows(igyo).Cells(1).Value = strName
                DataGridView2.Rows(igyo).Cells(2).Value = Format(MediaNum) + "/" + Format(MediaCount)
                strName = reader.GetString("path")
                DataGridView2.Rows(igyo).Cells(3).Value = strName
                ID = reader.GetInt32("id")
                DataGridView2.Rows(igyo).Cells(4).Value = ID

                ' Only rows without a header get a number, so existing headers are kept.
                If DataGridView2.Rows(igyo).HeaderCell.Value = "" Then
                    DataGridView2.Rows(igyo).HeaderCell.Value = CStr(igyo + 1)
                End If

                igyo += 1
            End While

            reader.Close()

            ' データストアを閉じる
            connection.Close()
        Else
            Response.Write(sdfFilePath & " との接続に失敗しました。")
        End If

    End Sub

    Private Sub SetImpData(ByVal sdfFilePath As String, ByVal isdf As Integer)
        ' Copies each delivery feature of one SDF into IMPList, tagged with its list index isdf,
        ' so ShowImpData can later move it into the grid. It resets DataGridView2 to 5 rows but
        ' writes no cells.
        Dim mProvider As String = "OSGeo.SDF.4.2"
        Dim mConnection As IConnection = FeatureAccessManager.GetConnectionManager().CreateConnection(mProvider)
        ' ImpData is a structure, so each Add stores a boxed copy and reusing mImpData does not
        ' change earlier entries.
        Dim mImpData As New ImpData
        Dim oFileInfo As New FileInfo(sdfFilePath)

        mConnection.ConnectionInfo.ConnectionProperties.SetProperty("File", sdfFilePath)   'SDF接続情報

        If mConnection.Open() = ConnectionState.ConnectionState_Open Then		'SDF Open

            ' 電子納品データの読込
            Dim mSelect As ISelect = CType(mConnection.CreateCommand(OSGeo.FDO.Commands.CommandType.CommandType_Select), ISelect)
            mSelect.SetFeatureClassName(SchemaName + Format(SchemaNo) + ":" + ClassName2 + "_" + Mid(oFileInfo.Name, 1, Len(oFileInfo.Name) - 4))

            ' Perform select and display results  SDF結果データの取得
            Dim mReader As IFeatureReader = mSelect.Execute()

            Dim MediaNum As Integer = 1
            Dim MediaCount As Integer = 1

            DataGridView2.RowCount = 5

            While mReader.ReadNext()

                mImpData.Name = mReader.GetString("業務名称")
                mImpData.sName = mReader.GetString("業務略称")
                ' The media numbers are stored as strings and converted to Integer implicitly.
                ' Text that is not numeric throws, and this method has no Catch of its own.
                MediaNum = mReader.GetString("メディア番号")
                MediaCount = mReader.GetString("メディア総枚数")
                ' Rebuilds the media text, such as "2/3", that DataGridView2 column 2 shows.
                mImpData.Count = Format(MediaNum) + "/" + Format(MediaCount)
                mImpData.fPath = mReader.GetString("path")
                ' Multi-media rows store several folders joined by commas (see SdfFileAdd). Only
                ' the first is kept, so "D:\m1\,D:\m2\" becomes "D:\m1\".
                If mImpData.fPath.Contains(",") Then
                    mImpData.fPath = mImpData.fPath.Remove(mImpData.fPath.IndexOf(","))
                End If

                ' id is the provider-generated identity, converted to text for display.
                mImpData.id = mReader.GetInt32("id")

                mImpData.SdfId = isdf
                Me.IMPList.Add(mImpData)
            End While

            mReader.Close()
            ' データストアを閉じる
            mConnection.Close()
        Else
            Response.Write(sdfFilePath & " との接続に失敗しました。")
        End If
    End Sub

    Private Sub ShowImpData(ByVal SdfId As Integer)
        ' Appends every IMPList entry of one SDF below the filled rows of DataGridView2, then
        ' removes those entries from IMPList, since a shown entry lives only in the grid.
        ' RemoveRange takes iDel entries from the first match, so the entries of one SdfId must
        ' sit in one contiguous run. Each caller appends one SDF's entries as a single block.
        Dim imcount As Integer = 0
        Dim ImpDat As ImpData
        Dim iAdd As Integer = -1
        Dim iDel As Integer = 0             '削除数
        Dim iRow As Integer = 0

        ' Counts rows whose column 0 is filled, assuming they come before the blank ones. With 2
        ' filled rows and 3 matching entries, the entries go to rows 2, 3 and 4.
        For imcount = 0 To DataGridView2.RowCount - 1
            ' A cell value of Nothing compares equal to "" here, so cells that were never set
            ' count as blank.
            If Not (DataGridView2.Rows(imcount).Cells(0).Value = "") Then
                iRow += 1
            End If
        Next
        imcount = 0

        For Each ImpDat In Me.IMPList
            If ImpDat.SdfId = SdfId Then
                Call ShowImpDataToDGV(ImpDat, iRow + iDel)
                If iAdd = -1 Then
                    iAdd = imcount
                End If
                iDel += 1

            End If
            imcount += 1
        Next
        If iDel > 0 Then
            Me.IMPList.RemoveRange(iAdd, iDel)
        End If

    End Sub

    ''' <summary>
    ''' Writes one entry into a given row. Because ShowImpData passes consecutive row numbers,
    ''' adding a single row is enough when irow equals RowCount, and the new row gets the next
    ''' header number.
    ''' </summary>
    Private Sub ShowImpDataToDGV(ByVal ImpDat As ImpData, ByVal irow As Integer)

        If DataGridView2.RowCount < irow + 1 Then
            DataGridView2.RowCount = irow + 1
            DataGridView2.Rows(DataGridView2.RowCount - 1).HeaderCell.Value = CStr(DataGridView2.RowCount)
        End If

        '業務名称
        DataGridView2.Rows(irow).Cells(0).Value = ImpDat.Name
        '業務略称
        DataGridView2.Rows(irow).Cells(1).Value = ImpDat.sName
        '枚数
        DataGridView2.Rows(irow).Cells(2).Value = ImpDat.Count
        'パス
        DataGridView2.Rows(irow).Cells(3).Value = ImpDat.fPath
        'ID
        DataGridView2.Rows(irow).Cells(4).Value = ImpDat.id

        ' The last written row stays selected, and Getfolderpath reads the first selected cell.
        DataGridView2.Rows(irow).Selected = True

    End Sub

    ''' <summary>
    ''' Copies every row whose column 0 is filled back into IMPList under Sdfid. The caller then
    ''' clears the grid; if it did not, a later ShowImpData would append the same entries a second
    ''' time.
    ''' </summary>
    Private Sub SaveImpData(ByVal Sdfid As Integer)
        Dim imcount As Integer = 0
        Dim ImpDat As New ImpData
        For imcount = 0 To DataGridView2.RowCount - 1
            If Not (DataGridView2.Rows(imcount).Cells(0).Value = "") Then
                ImpDat.Name = DataGridView2.Rows(imcount).Cells(0).Value
                ImpDat.sName = DataGridView2.Rows(imcount).Cells(1).Value
                ImpDat.Count = DataGridView2.Rows(imcount).Cells(2).Value
                ImpDat.fPath = DataGridView2.Rows(imcount).Cells(3).Value
                ImpDat.id = DataGridView2.Rows(imcount).Cells(4).Value
                ImpDat.SdfId = Sdfid
                Me.IMPList.Add(ImpDat)
            End If
        Next
    End Sub

    ''' <summary>
    ''' SDFファイル追加（スキーマ定義書込み）
    ''' </summary>
    ''' <param name="sdfFilePath">追加するSDFファイル名</param>
    Private Function SdfFileAdd(ByVal sdfFilePath As String) As Boolean
        ' Inserts into an already opened SDF one boring feature per BORING.xml record and one
        ' delivery feature per row of DataGridView2. It stops at the first row with an empty
        ' folder. The class prefix is the literal "スキーマ1:". Any exception returns False, and
        ' features inserted before it remain in the file.
        Dim AddSuccess As Boolean = False
        Dim iMode As Integer = 0
        Dim DmsPositionX As New DmsValue
        Dim DmsPositionY As New DmsValue
        Dim PositionXY As New Vector3D
        Dim Srid As Integer

        Try
            Dim oFileInfo As New FileInfo(sdfFilePath)
            sdfFilePath = oFileInfo.FullName

            '''「個別」のデータソースに接続''''''''''''''''
            Dim providerName As String = "OSGeo.SDF.4.2"
            ' Get Connection
            Dim connection As OSGeo.FDO.Connections.IConnection = OSGeo.FDO.ClientServices.FeatureAccessManager.GetConnectionManager().CreateConnection(providerName)
            ' 接続情報の設定
            connection.ConnectionInfo.ConnectionProperties.SetProperty("File", sdfFilePath)

            ' データストアを開く
            If (connection.Open() = OSGeo.FDO.Connections.ConnectionState.ConnectionState_Open) Then		'Open

                ' １．インデックスのデータをスキーマにいれこんでいく
                Dim insert As IInsert
                Dim insertValue As OSGeo.FDO.Expression.StringValue
                Dim insertValueInt As OSGeo.FDO.Expression.Int32Value
                Dim insertValueDouble As OSGeo.FDO.Expression.DoubleValue
                Dim reader As XmlReader
                Dim ElmString As String
                Dim GValue As String

                'Xmlからボーリング情報を読み込む
                Dim WBoringX, WBoringY, WAngleX, WAngleY, PicCount As Integer
                Dim SBoringX As Double

                Dim SBoringY As Double
                Dim fgFctry As New OSGeo.FDO.Geometry.FgfGeometryFactory
                Dim pos As OSGeo.FDO.Geometry.IDirectPosition
                Dim pnt As OSGeo.FDO.Geometry.IPoint
                Dim Pnt_geom As OSGeo.FDO.Expression.GeometryValue
                Dim vArray2 As New ArrayList

                ' Gathers the rows that belong to a multi-media set: media text neither blank nor
                ' "1/1", such as rows showing "1/2" and "2/2".
                For iMode = 0 To DataGridView2.RowCount - 1
                    If CStr(DataGridView2.Rows(iMode).Cells(2).Value) <> "" AndAlso CStr(DataGridView2.Rows(iMode).Cells(2).Value) <> "1/1" Then
                        vArray2.Add(iMode)
                    End If
                Next

                ' Delivery numbering restarts with each rebuild, so the first row becomes 1.
                IdNo = 1
                For SheetNo = 0 To DataGridView2.RowCount - 1

                    ' A blank folder cell ends the rows, so rows after a gap are not written.
                    If Trim(DataGridView2.Rows(SheetNo).Cells(3).Value) = "" Then Exit For

                    ' Column 3 holds the delivery's folder (see Button_Add); Set_BaseMap.LocalPath
                    ' joins it with the file's relative path in the file system's own form.
                    XmlIndexRead(Set_BaseMap.LocalPath(DataGridView2.Rows(SheetNo).Cells(3).Value, XmlIndexFile))
                    ' XmlIndexRead fills the index values first, also for a delivery without
                    ' BORING.XML. The ID and 業務略称 are then replaced with IdNo and the grid's
                    ' editable 略称 cell.
                    ElemName2(0, 2) = Format(IdNo)
                    ' The 略称 comes from the grid cell the user can edit, not from INDEX_D.xml.
                    ElemName2(2, 2) = DataGridView2.Rows(SheetNo).Cells(1).Value
                    ' Without BORING.xml the row still produces its delivery feature below, but no
                    ' boring features.
                    If System.IO.File.Exists(Set_BaseMap.LocalPath(DataGridView2.Rows(SheetNo).Cells(3).Value, XmlBoringFile)) Then

                        reader = XnlCreate(Set_BaseMap.LocalPath(DataGridView2.Rows(SheetNo).Cells(3).Value, XmlBoringFile))
                        ' Empties COREPIC as XmlPicRead requires, so photo counts do not carry
                        ' over between rows.
                        ReDim COREPIC(-1)
                        ' A single-media delivery reads only its own COREPIC.xml.
                        If DataGridView2.Rows(SheetNo).Cells(2).Value = "1/1" Then
                            XmlPicRead(Set_BaseMap.LocalPath(DataGridView2.Rows(SheetNo).Cells(3).Value, XmlPicFile)) 'コア写真枚数取得
                        Else
                            Dim aryPath As String = ""

                            ' A multi-media row reads the COREPIC.xml of every row in the set, for
                            ' example "D:\m1\BORING\PIC\COREPIC.xml,D:\m2\BORING\PIC\COREPIC.xml".
                            ' Photos stored on another medium are then counted too.
                            For iMode = 0 To vArray2.Count - 1
                                aryPath = aryPath & Set_BaseMap.LocalPath(DataGridView2.Rows(vArray2(iMode)).Cells(3).Value, XmlPicFile) & ","
                            Next
                            If aryPath.EndsWith(",") = True Then
                                aryPath = aryPath.Remove(aryPath.Length - 1)
                            End If
                            XmlPicRead(aryPath)
                        End If

                        GValue = ""

                        ' Each True from XmlRead is one boring record, and each produces one
                        ' insert.
                        Do While XmlRead(reader)

                            'インサートオブジェクトのインスタンス取得
                            insert = CType(connection.CreateCommand(OSGeo.FDO.Commands.CommandType.CommandType_Insert), OSGeo.FDO.Commands.Feature.IInsert)
                            insert.SetFeatureClassName("スキーマ1:" + ClassName1 + "_" + Mid(oFileInfo.Name, 1, Len(oFileInfo.Name) - 4))

                            ' The degree, minute and second parts start at 0, so a missing
                            ' coordinate field contributes 0.
                            WBoringX = 0
                            WBoringY = 0
                            SBoringX = 0.0
                            WAngleX = 0
                            WAngleY = 0
                            SBoringY = 0.0

                            For iMode = 0 To UBound(ElemName1, 1)
                                ' Coordinates and geometry are skipped in this loop and are added
                                ' after the transform below.
                                If ElemName1(iMode, 0) <> "ジオメトリ" AndAlso ElemName1(iMode, 0) <> "東座標" AndAlso ElemName1(iMode, 0) <> "北座標" Then
                                    GValue = ElemName1(iMode, 0)
                                    ElmString = ""
                                    ' 業務名称, 業務略称 and 受注者名 are taken from the delivery's index
                                    ' values, not from BORING.xml.
                                    If GValue = "業務名称" Then
                                        ElmString = ElemName2(1, 2)
                                        insertValue = New OSGeo.FDO.Expression.StringValue(ElmString)
                                        insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValue))

                                    ElseIf GValue = "業務略称" Then
                                        ElmString = ElemName2(2, 2)
                                        insertValue = New OSGeo.FDO.Expression.StringValue(ElmString)
                                        insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValue))

                                    ElseIf GValue = "受注者名" Then
                                        ElmString = ElemName2(3, 2)
                                        insertValue = New OSGeo.FDO.Expression.StringValue(ElmString)
                                        insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValue))

                                    ElseIf GValue = "電子納品情報ID" Then
                                        ' Links the boring to its delivery by the running delivery
                                        ' number of this row.
                                        insertValueInt = New OSGeo.FDO.Expression.Int32Value(IdNo)
                                        insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValueInt))

                                    ElseIf GValue = "コア写真枚数" Then
                                        ' Counts the photos whose ボーリング連番 equals this boring's
                                        ' number, ignoring the count written in BORING.xml. With
                                        ' COREPIC {1, 1, 2} and 連番 "1", the result is 2.
                                        PicCount = 0
                                        For ic = 0 To UBound(COREPIC, 1)
                                            If COREPIC(ic) = Val(ElemName1(12, 2)) Then
                                                PicCount += 1
                                            End If
                                        Next
                                        insertValueInt = New OSGeo.FDO.Expression.Int32Value(PicCount)
                                        insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValueInt))

                                    ElseIf GValue <> "ジオメトリ" AndAlso GValue <> "東座標" AndAlso GValue <> "北座標" Then

                                        ElmString = ElemName1(iMode, 2)
                                        Select Case ElemName1(iMode, 1)
                                            Case CStr(0)
                                                ' "0" is stored as 旧測地系 and any other value as 新測地系.
                                                ' The numeric value, for example 0 or 1, becomes
                                                ' Srid for the transform.
                                                If GValue = "測地系" Then
                                                    If ElmString = "0" Then
                                                        insertValue = New OSGeo.FDO.Expression.StringValue("旧測地系")
                                                    Else
                                                        insertValue = New OSGeo.FDO.Expression.StringValue("新測地系")
                                                    End If
                                                    insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValue))
                                                    Srid = Val(ElmString)

                                                Else
                                                    insertValue = New OSGeo.FDO.Expression.StringValue(ElmString)
                                                    insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValue))
                                                    ' The 経度 parts go into WBoringX, WBoringY and
                                                    ' SBoringX, and the 緯度 parts into WAngleX, WAngleY
                                                    ' and SBoringY. They are still stored as text
                                                    ' properties as well.
                                                    If GValue = "経度_度" Then
                                                        WBoringX = Val(ElmString)
                                                    ElseIf GValue = "経度_分" Then
                                                        WBoringY = Val(ElmString)
                                                    ElseIf GValue = "経度_秒" Then
                                                        SBoringX = Val(ElmString)
                                                    ElseIf GValue = "緯度_度" Then
                                                        WAngleX = Val(ElmString)
                                                    ElseIf GValue = "緯度_分" Then
                                                        WAngleY = Val(ElmString)
                                                    ElseIf GValue = "緯度_秒" Then
                                                        SBoringY = Val(ElmString)
                                                    End If
                                                End If
                                            Case CStr(1)
                                                ' Val reads the leading number of the text, so ""
                                                ' gives 0 and "12m" gives 12.
                                                insertValueInt = New OSGeo.FDO.Expression.Int32Value(Val(ElmString))
                                                insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValueInt))

                                            Case CStr(2)
                                                insertValueDouble = New OSGeo.FDO.Expression.DoubleValue(Val(ElmString))
                                                insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValueDouble))

                                        End Select
                                    End If
                                End If
                            Next

                            ' DmsPositionX receives the 緯度 parts and DmsPositionY the 経度 parts.
                            ' Both go to GetXYZOnWorkSpace with Srid, which fills PositionXY.
                            DmsPositionX.Degree = WAngleX
                            DmsPositionX.Minute = WAngleY
                            DmsPositionX.Second = SBoringY

                            DmsPositionY.Degree = WBoringX
                            DmsPositionY.Minute = WBoringY
                            DmsPositionY.Second = SBoringX

                            Dim Tlist As New Utility.Transformer

                            Dim flg As Object = Tlist.GetXYZOnWorkSpace(DmsPositionX, DmsPositionY, Srid, PositionXY)
                            ' A False result stops the whole rebuild and the function returns
                            ' False. Features already inserted stay in the file.
                            If flg = False Then Return False

                            insertValueDouble = New OSGeo.FDO.Expression.DoubleValue(PositionXY.X)
                            ' The transformed X and Y are stored as 東座標 and 北座標 and also form the
                            ' point geometry.
                            insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue("東座標", insertValueDouble))

                            insertValueDouble = New OSGeo.FDO.Expression.DoubleValue(PositionXY.Y)
                            insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue("北座標", insertValueDouble))

                            pos = fgFctry.CreatePositionXY(PositionXY.X, PositionXY.Y)
                            pnt = fgFctry.CreatePoint(pos)
                            ' The factory encodes the point in FGF form, which GeometryValue takes
                            ' as the property value.
                            Pnt_geom = New OSGeo.FDO.Expression.GeometryValue(fgFctry.GetFgf(pnt))
                            insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue("ジオメトリ", Pnt_geom))

                            insert.Execute()
                        Loop
                    End If

                    GValue = ""
                    '' pathでＤＢファイル名を取得
                    If DataGridView2.Rows(SheetNo).Cells(2).Value = "1/1" Then
                        ElemName2(4, 2) = DataGridView2.Rows(SheetNo).Cells(3).Value
                    Else
                        ElemName2(4, 2) = DataGridView2.Rows(SheetNo).Cells(3).Value
                        For iMode = 0 To vArray2.Count - 1
                            If Not (vArray2(iMode) = SheetNo) Then
                                ElemName2(4, 2) = ElemName2(4, 2) + "," & DataGridView2.Rows(vArray2(iMode)).Cells(3).Value
                            End If
                        Next
                    End If
                    '全体要素

                    ElmString = DataGridView2.Rows(SheetNo).Cells(2).Value
                    ' Splits the media text: "2/3" gives 2 for メディア番号 and 3 for メディア総枚数. Text
                    ' without "/" makes Remove throw, and the function returns False.
                    ElemName2(5, 2) = ElmString.Remove(ElmString.IndexOf("/"))
                    ElemName2(6, 2) = ElmString.Remove(0, ElmString.IndexOf("/") + 1)

                    'インサートオブジェクトのインスタンス取得
                    insert = CType(connection.CreateCommand(OSGeo.FDO.Commands.CommandType.CommandType_Insert), OSGeo.FDO.Commands.Feature.IInsert)
                    insert.SetFeatureClassName("スキーマ1:" + ClassName2 + "_" + Mid(oFileInfo.Name, 1, Len(oFileInfo.Name) - 4))

                    ' All values go in as strings, matching the String properties SdfCreate
                    ' defines for these rows.
                    For iMode = 0 To UBound(ElemName2, 1)
                        If ElemName2(iMode, 1) <> CStr(2) Then
                            GValue = ElemName2(iMode, 0)
                            ElmString = ElemName2(iMode, 2)
                            insertValue = New OSGeo.FDO.Expression.StringValue(ElmString)
                            insert.PropertyValues.Add(New OSGeo.FDO.Commands.PropertyValue(GValue, insertValue))
                        End If
                    Next

                    insert.Execute()
                    IdNo += 1
                Next
                ' 閉じる
                connection.Close()
                ' Success means every row was processed, including rows without BORING.xml.
                AddSuccess = True
            Else
                Response.Write(sdfFilePath & " との接続に失敗しました。")
            End If
            Return AddSuccess
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' SDFファイル削除
    ''' </summary>
    ''' <param name="sdfFilePath">削除するSDFファイル名</param>
    Private Sub SdfFileDelete(ByVal sdfFilePath As String)
        ' Removes the features of both classes of one SDF. The delete commands set no filter, so
        ' they apply to every feature of each class. The schema itself is kept, so SdfFileAdd can
        ' insert again right afterwards.
        Dim oFileInfo As New FileInfo(sdfFilePath)
        sdfFilePath = oFileInfo.FullName
        Dim providerName As String = "OSGeo.SDF.4.2"
        Dim Connection As IConnection = OSGeo.FDO.ClientServices.FeatureAccessManager.GetConnectionManager().CreateConnection(providerName)
        ' Configure SDF connection
        Connection.ConnectionInfo.ConnectionProperties.SetProperty("File", sdfFilePath)

        If Connection.Open() = ConnectionState.ConnectionState_Open Then		'Open
            ' Uses the current DataGridView2 row. With no current row this throws, and the
            ' caller's Catch ends the update before any delete.
            IdNo = DataGridView2.CurrentRow.Index + 1     'デリート
            '削除
            Dim idel As IDelete
            idel = CType(Connection.CreateCommand(OSGeo.FDO.Commands.CommandType.CommandType_Delete), IDelete)
            idel.SetFeatureClassName("スキーマ1:" + ClassName1 + "_" & Mid(oFileInfo.Name, 1, Len(oFileInfo.Name) - 4))

            idel.Execute()

            Dim idel2 As IDelete
            idel2 = CType(Connection.CreateCommand(OSGeo.FDO.Commands.CommandType.CommandType_Delete), IDelete)
            idel2.SetFeatureClassName("スキーマ1:" + ClassName2 + "_" & Mid(oFileInfo.Name, 1, Len(oFileInfo.Name) - 4))
            idel2.Execute()

            Connection.Close()
        End If

    End Sub

    Private Function SdfFileConnect(ByVal sdfFilePath As String) As Boolean
        ' The active document stays locked until the Finally block disposes the lock, whether or
        ' not the connection succeeds.
        Dim DBLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument
        Try

            Dim Success As Boolean = False

            Dim oFileInfo As New FileInfo(sdfFilePath)

            sdfFilePath = oFileInfo.FullName

            Dim providerName As String = "OSGeo.SDF.4.2"


            Dim fdoConnection As OSGeo.FDO.Connections.IConnection = OSGeo.FDO.ClientServices.FeatureAccessManager.GetConnectionManager().CreateConnection(providerName)

            '' 接続情報の設定
            fdoConnection.ConnectionInfo.ConnectionProperties.SetProperty("File", sdfFilePath)

            '' データストアを開く
            If (fdoConnection.Open() = OSGeo.FDO.Connections.ConnectionState.ConnectionState_Open) Then		'Open
                Dim fPath As String
                Dim fName As String

                'SDFファイル名からcfnameを生成する
                fPath = sdfFilePath.Remove(sdfFilePath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                fName = sdfFilePath.Remove(0, sdfFilePath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                Connection.CFName = fName.Remove(fName.LastIndexOf("."))

                Connection.AddAllToMap(Connection.ConnectToSdfFile(fPath, fName, False))

                '' 閉じる
                fdoConnection.Close()

                Success = True
                Dim spath As String
                ' The support folder is joined to the file names directly, so it must end with a
                ' separator.
                spath = Set_BaseMap.GetSupportPath
                'ＳＤＦファイルをマップファイルにセットできない

                If File.Exists(spath + Connection.CFName + ".FeatureSource") Then
                    File.Delete(spath + Connection.CFName + ".FeatureSource")
                End If
                If File.Exists(spath + "ボーリング情報_" + Connection.CFName + ".layer") Then
                    File.Delete(spath + "ボーリング情報_" + Connection.CFName + ".layer")
                End If
                If File.Exists(spath + "電子納品情報_" + Connection.CFName + ".layer") Then
                    File.Delete(spath + "電子納品情報_" + Connection.CFName + ".layer")
                End If

            Else
                Response.Write(sdfFilePath & " との接続に失敗しました。")
            End If
            ' Remains False when the SDF could not be opened.
            Return Success
        Catch ex As Exception
            Response.Write(sdfFilePath & " との接続時に例外が発生しました。：" & ex.Message.ToString)
            Return False
        Finally
            DBLock.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' 終了
    ''' </summary>
    Private Sub Button_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Close.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' SDF作成
    ''' </summary>
    Private Sub Button_Create_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Create.Click
        Try
            Dim iMode As Integer = 0
            Dim sInitialDirectory As String = ""
            Dim isdf As Integer
            Dim FileName As String

            If SDFList.Count > 0 Then
                ' Starts the save dialog in the folder of the first connected SDF, when one
                ' exists.
                sInitialDirectory = SDFList.Item(0).Remove(SDFList.Item(0).LastIndexOf(IO.Path.DirectorySeparatorChar))
            End If

            For iMode = 0 To DataGridView1.RowCount - 1
                If Trim(DataGridView1.Rows(iMode).Cells(0).Value) = "" Then
                    Exit For
                End If
            Next
            If iMode <> 0 Then
                isdf = Val(Mid(DataGridView1.Rows(iMode - 1).Cells(0).Value, Len(SdfFile) + 1)) + 1.0#
            End If
            With SaveFileDialog1
                .Title = "ボーリングDBの作成"
                .Filter = "ボーリングDB(*.sdf)|*.sdf"
                .FileName = ""
                .InitialDirectory = sInitialDirectory
                If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
                FileName = .FileName
            End With

            ' Compares exact path strings with the connected files; the create is refused only on
            ' an exact match.
            If SDFList.Contains(FileName) Then    '同名ファイルがあれば処理終了
                MsgBox("接続中のファイルと同じファイルは作成できません。", MsgBoxStyle.Exclamation, "エラー")
                Exit Sub
            End If

            ' SDFList gets the new file at the end, so its index matches the last filled row
            ' SetForm builds, which is made the current row. The current grid rows are saved under
            ' the old iCurrentRow before SetForm and ClearCell wipe the grids.
            SDFList.Add(FileName)   '行追加
            Call SaveImpData(iCurrentRow)
            Call SetForm()
            DataGridView1.CurrentCell = DataGridView1.Rows(SDFList.Count - 1).Cells(0)
            iCurrentRow = DataGridView1.CurrentRow.Index
            ' The new SDF has no deliveries yet, so its grid starts empty.
            Call ClearCell(DataGridView2)


            ' Resets the numbering so the schema is named "スキーマ1", matching the literal prefix
            ' used by SdfFileAdd and SdfFileDelete.
            SchemaNo = 1
            IdNo = 1

            Call SdfCreate(FileName)    ' ＳＤＦファイル＋スキーマ定義

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "エラー")
        End Try
    End Sub

    ''' <summary>
    ''' 電子納品データ追加
    ''' </summary>
    Private Sub Button_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Add.Click
        Try
            Dim ImpDat As ImpData
            Dim iMode As Integer
            Dim irow As Integer

            If DataGridView1.CurrentCell.Value = "" Then
                MsgBox("SDFファイル名が未入力です。", MsgBoxStyle.Exclamation, "ファイルエラー")
                Exit Sub
            End If
            With OpenFileDialog1
                .Filter = "電子納品ファイル(INDEX_D.XML)|INDEX_D.XML"
                .FileName = "INDEX_D.XML"
                If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
                ' Keeps the folder with its trailing separator, so "D:\disk1\INDEX_D.XML" gives
                ' "D:\disk1\".
                IndexPath = .FileName.Remove(.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                XmlFilePath = IndexPath
            End With

            irow = -1
            For iMode = 0 To DataGridView2.RowCount - 1
                If Not (Trim(DataGridView2.Rows(iMode).Cells(0).Value) = "") Then
                    irow += 1
                End If
            Next

            ' Fills ElemName2 with this delivery's index values, which the ImpData fields below
            ' copy.
            XmlIndexRead(Set_BaseMap.LocalPath(IndexPath, XmlIndexFile))

            ImpDat.SdfId = DataGridView1.CurrentRow.Index
            ImpDat.Name = ElemName2(1, 2)
            ' The 略称 starts blank for the user to type in the grid. SdfFileAdd reads it from
            ' there.
            ImpDat.sName = ""
            ' Media text such as "1/2", built from メディア番号 and メディア総枚数.
            ImpDat.Count = ElemName2(5, 2) + "/" + ElemName2(6, 2)
            ImpDat.fPath = IndexPath
            ' Display text only; SdfFileAdd renumbers every row when the file is rebuilt.
            ImpDat.id = Format(IdNo)

            Me.IMPList.Add(ImpDat)
            ' The new entry has the current SdfId, so ShowImpData moves it straight into the grid
            ' and out of IMPList.
            Call ShowImpData(DataGridView1.CurrentRow.Index)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' SDF更新
    ''' </summary>
    Private Sub Button_Update_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Update.Click
        Try
            Dim sdfFile As String
            sdfFile = SDFList.Item(DataGridView1.CurrentRow.Index)
            Dim imcount As Integer
            Dim snum As Integer = 0     'シート数
            Dim scount As Integer = 0   'シート数
            Dim sname As String = ""    '業務名称

            For imcount = 0 To DataGridView2.RowCount - 1
                If CStr(DataGridView2.Rows(imcount).Cells(2).Value) <> "" AndAlso CStr(DataGridView2.Rows(imcount).Cells(2).Value) <> "1/1" Then
                    If snum = 0 Then
                        ' Takes the total after the last "/", so "1/3" gives 3.
                        snum = CInt(CStr(DataGridView2.Rows(imcount).Cells(2).Value).Remove(0, CStr(DataGridView2.Rows(imcount).Cells(2).Value).LastIndexOf("/") + 1))
                        sname = DataGridView2.Rows(imcount).Cells(0).Value
                    End If
                    If CStr(DataGridView2.Rows(imcount).Cells(0).Value) = sname Then
                        scount += 1
                    Else
                        ' A row with a different 業務名称 ends the update with no message.
                        Exit Sub    '業務名称が違っていると更新できない。
                    End If
                End If
            Next

            If snum > scount Then
                MsgBox("メディア枚数が不足しています。SDFファイルを更新できません。", MsgBoxStyle.Exclamation, "SDFファイルの更新")
                Exit Sub

            ElseIf snum < scount Then   'メディア枚数が多い。
                MsgBox("メディア枚数が正しくありません。SDFファイルを更新できません。", MsgBoxStyle.Exclamation, "SDFファイルの更新")
                Exit Sub
            End If

            ''ここでSDFファイルの再書き込みを行う。
            Call SdfFileDelete(sdfFile)
            If SdfFileAdd(sdfFile) = True Then
                Response.Write("SDFファイル " & sdfFile & " を更新しました。")

                ' Sends an Escape character to the AutoCAD command line of the active document.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(Chr(27), True, False, False)

                Dim rtArray As New ArrayList
                rtArray = GetConnectSDF()
                ' A file already behind a map layer needs no new connection; only the success
                ' message is shown.
                If rtArray.Contains(sdfFile) Then
                    MsgBox("SDFファイルを更新しました。" + vbCrLf + sdfFile, MsgBoxStyle.OkOnly, "SDFファイルの更新")
                    Exit Sub
                End If

                If MsgBox("SDFファイルを更新しました。" + vbCrLf + sdfFile + vbCrLf + vbCrLf + "SDFファイルに接続しますか？", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SDFファイル接続") = MsgBoxResult.Yes Then
                    If SdfFileConnect(sdfFile) = True Then

                        Dim aDoc As Autodesk.AutoCAD.Interop.AcadApplication
                        aDoc = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication()
                        ' Regenerates the active viewport so the newly connected layers are drawn.
                        aDoc.ActiveDocument.Regen(Autodesk.AutoCAD.Interop.Common.AcRegenType.acActiveViewport)

                    End If
                End If
                rtArray.Clear()
                rtArray = Nothing
            Else
                MsgBox("SDFファイルを更新できませんでした。" + vbCrLf + sdfFile, MsgBoxStyle.Exclamation, "SDFファイルの更新")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Saves the shown deliveries under the previous row, then loads the clicked SDF's deliveries.
    ''' Header clicks (RowIndex -1) are ignored. Clicking a blank row still makes it current and
    ''' leaves the delivery grid empty. Clicking the same row again saves and reloads the same
    ''' entries.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        If e.RowIndex < 0 Then
            Exit Sub
        End If
        Try
            Call SaveImpData(iCurrentRow)
            iCurrentRow = e.RowIndex
            Call ClearCell(DataGridView2)
            If Trim(DataGridView1.Rows(e.RowIndex).Cells(0).Value) = "" Then
                Exit Sub
            End If
            Call ShowImpData(e.RowIndex)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The Delete key removes the current delivery row when its folder cell is filled. Shown rows
    ''' are not held in IMPList, so the entry is gone until it is added again. The grid is then kept
    ''' at 5 rows or more and its headers are renumbered.
    ''' </summary>
    Private Sub DataGridView2_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView2.KeyUp
        If e.KeyCode = Keys.Delete Then
            If Trim(DataGridView2.Rows(DataGridView2.CurrentRow.Index).Cells(3).Value) = "" Then Exit Sub
            DataGridView2.Rows.RemoveAt(DataGridView2.CurrentCell.RowIndex)

            If DataGridView2.RowCount < 5 Then
                DataGridView2.RowCount = 5
            End If
            Dim iMode As Integer
            For iMode = 0 To DataGridView2.RowCount - 1
                DataGridView2.Rows(iMode).HeaderCell.Value = CStr(iMode + 1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Requires a filled first SDF row, not the current one. The folder comes from the selected
    ''' delivery row. Both shared WizardForm fields are set before the wizard instance is created
    ''' and shown modeless.
    ''' </summary>
    Private Sub Btn_BMP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_BMP.Click

        If DataGridView1.Rows(0).Cells(0).Value = "" Then
            MsgBox("SDFファイル名が未入力です。", MsgBoxStyle.Exclamation, "ファイルエラー")
            Exit Sub
        End If

        Dim iPath As String = ""

        iPath = Getfolderpath()
        If iPath = "" Then
            MsgBox("電子納品フォルダ名が未入力です。", MsgBoxStyle.Exclamation, "ファイルエラー")
            Exit Sub
        End If

        WizardForm.FolderPath = iPath
        WizardForm.Dialog1Form = Me

        Set_BaseMap.ShowModelessDialog(New WizardForm)

    End Sub

    ''' <summary>
    ''' Returns column 3 of the first selected DataGridView2 row, or of row 0 when nothing is
    ''' selected. An exception gives "". A cell holding Nothing also compares equal to "" at the
    ''' caller.
    ''' </summary>
    Private Function Getfolderpath() As String
        Dim rt As String = ""
        Dim igyo As Integer = -1

        Try
            If DataGridView2.SelectedCells.Count > 0 Then
                igyo = DataGridView2.SelectedCells.Item(0).RowIndex
            Else
                igyo = 0
            End If
            rt = DataGridView2(3, igyo).Value
        Catch ex As Exception
            rt = ""
        End Try
        Return rt

    End Function

    Private Sub Dialog1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Sends Escape to the command line and brings the AutoCAD main window, found by its title,
        ' to the front when the dialog closes.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(Chr(27), True, False, False)
        AppActivate(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text)
    End Sub

    ''' <summary>
    ''' Sets every cell to "" and keeps the row count. The blank checks elsewhere rely on "" marking
    ''' an empty row.
    ''' </summary>
    Private Sub ClearCell(ByVal DataGridView As DataGridView)      '全てのセルをブランクにする
        Dim irow As Integer = 0
        Dim icol As Integer

        For irow = 0 To DataGridView.RowCount - 1
            For icol = 0 To DataGridView.ColumnCount - 1
                DataGridView.Rows(irow).Cells(icol).Value = ""
            Next
        Next irow
    End Sub

    ''' <summary>
    ''' Lists the SDF files behind the current map's layers. For each layer it reads the feature
    ''' source XML through the resource service and takes its File value. The result is
    ''' de-duplicated and sorted, and that order fixes the SdfId of each file. It returns an empty
    ''' list when there are no layers or when an error occurs. The active document is locked for the
    ''' duration.
    ''' </summary>
    Public Shared Function GetConnectSDF() As ArrayList
        Dim DBLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument
        Dim rtArray As New ArrayList

        Try
            Dim oLayers As OSGeo.MapGuide.MgLayerCollection = Autodesk.Gis.Map.Platform.AcMapMap.GetCurrentMap.GetLayers

            ' An empty map returns the empty list; the Finally block still releases the lock.
            If oLayers.Count < 1 Then
                Return rtArray
            End If

            Dim resIdentstr As String

            For Each oLayer As MgLayerBase In oLayers
                '選択されたレイヤのFeatureSourceIDに対するFDO接続情報を取得する
                resIdentstr = oLayer.GetFeatureSourceId
                Dim resId As New MgResourceIdentifier(resIdentstr)

                Dim value As String = (CType(AcMapServiceFactory.GetService(MgServiceType.ResourceService), MgResourceService)).GetResourceContent(resId).ToString

                ' Takes the File property from the feature source XML. For example,
                ' "<Name>File</Name><Value>C:\db\FDO_1.sdf</Value>" gives "C:\db\FDO_1.sdf". A
                ' layer without that tag is skipped.
                If value.IndexOf("<Name>File</Name>") < 0 Then Continue For
                value = value.Remove(0, value.IndexOf("<Name>File</Name>"))
                value = value.Remove(0, value.IndexOf("<Value>") + 7)
                value = value.Remove(value.IndexOf("</Value>"))
                ' Several layers can share one feature source, such as the two classes of one SDF,
                ' so each path is listed once.
                If rtArray.Contains(value) = False Then
                    rtArray.Add(value)
                End If
            Next
            ' The ArrayList default string comparison orders the paths, so the row order may
            ' differ from the order of the layers.
            rtArray.Sort()
            Return rtArray

        Catch ex As System.Exception
            Response.Write("PROMPT: Failed to get SDF file:")
            rtArray = New ArrayList
            Return rtArray
        Finally
            DBLock.Dispose()
        End Try

    End Function

    Private Sub Dialog1_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        ' Column 3 takes the width that remains after the row headers and the first three columns,
        ' minus a 6 pixel margin.
        DataGridView2.Columns(3).Width = (DataGridView2.Width - (DataGridView2.RowHeadersWidth + _
                                                                DataGridView2.Columns(0).Width + _
                                                                DataGridView2.Columns(1).Width + _
                                                                DataGridView2.Columns(2).Width) - 6)
    End Sub

    Private Sub DataGridView2_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView2.CellContentClick

    End Sub
End Class
