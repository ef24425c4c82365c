' Shows records read from an XML file in a grid dialog, using a file path, category and boring ID
' that are set beforehand through the shared fields. Load chooses, by category, the element names
' to collect and the record element, and adds matching columns. XnlCreate then opens the first
' existing file and calls XmlRead repeatedly, each call filling one record. Rows go from sXml into
' the grid with numbered row headers. For reports, a first read takes a folder name and rewrites
' CurrentFile before the real read.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Public Class ShowListForm
    Public Shared CurrentCom As String = ""
    ''' <summary>
    ''' Comma-separated list of XML paths; XnlCreate reads only the first that exists, and the
    ''' report case replaces it with report file paths.
    ''' </summary>
    Public Shared CurrentFile As String = ""
    ''' <summary>
    ''' Boring serial number that core photo records must equal to be listed; -1 until set.
    ''' </summary>
    Public Shared CurrentId As Integer = -1
    Dim sXml As New ArrayList
    ''' <summary>
    ''' Element names whose text XmlRead copies into a record; a name's index is its field index.
    ''' </summary>
    Dim sXmlProp() As String = New String() {}
    ''' <summary>
    ''' Name of the element that starts each record.
    ''' </summary>
    Dim sKeyWord As String

    Private Sub ShowListForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim recordCount As Integer = 0 '件数取得
        Dim sXmlBf(sXmlProp.Length - 1) As String '一時レコード
        Dim iCount As Integer
        Dim sHead As String
        Dim iIndexVal As Integer = 0

        ' The Exit For at the bottom always leaves after the first pass, so the body runs once.
        For lCount As Integer = 0 To 1
            Select Case CurrentCom
                Case "コア写真"
                    ReDim sXmlProp(3)
                    sKeyWord = "デジタルコア写真情報"
                    sXmlProp(0) = "写真ファイル名"
                    sXmlProp(1) = "コア上端深度"
                    sXmlProp(2) = "コア下端深度"
                    sXmlProp(3) = "ボーリング連番" '最終列は常にレコードIDとする
                    ' The last entry gets no column, so the serial is used only for filtering;
                    ' depth headers become e.g. コア上端深度(m).
                    For iCount = 0 To sXmlProp.Length - 2
                        sHead = sXmlProp(iCount)
                        If iCount = 1 Or iCount = 2 Then
                            sHead = sHead & "(m)"
                        End If
                        Me.ListGridView.Columns.Add(sXmlProp(iCount), sHead)
                    Next
                Case "報告書"
                    ' sKeyWord is still unset here, so no start element matches it and XmlRead
                    ' reads the whole file into a single record.
                    ReDim sXmlProp(0)
                    sXmlProp(0) = "報告書フォルダ名"
                    If XnlCreate() = False OrElse sXml.Count = 0 Then
                        Me.Close()
                        Exit Sub
                    End If
                    sXmlBf = CType(Me.sXml.Item(0), String())
                    Dim sFolder As String = sXmlBf(0) 'レコードの第一フィールドはフォルダ名
                    'ファイルリストから報告書ファイル名一覧にする
                    Dim sBf() As String = CurrentFile.Split(","c)
                    CurrentFile = ""
                    Dim i As Integer
                    For i = 0 To sBf.Length - 1
                        ' Each path is cut to its directory, including the separator, and that
                        ' directory is passed with the folder's REPORT.XML to
                        ' Set_BaseMap.LocalPath; the results are joined with commas.
                        CurrentFile = CurrentFile & Set_BaseMap.LocalPath(sBf(i).Remove(sBf(i).LastIndexOf(IO.Path.DirectorySeparatorChar) + 1), sFolder & "\" & "REPORT.XML") & ","
                    Next
                    If CurrentFile.EndsWith(",") Then
                        CurrentFile = CurrentFile.Remove(CurrentFile.Length - 1)
                    End If
                    If Set_BaseMap.DoChkFileExist(CurrentFile, False, True) = False Then
                        Me.Close()
                        Exit Sub
                    End If
                    ' The folder record is discarded; the Clear below empties sXml before the
                    ' second read anyway.
                    sXml.RemoveAt(0)
                    ReDim sXmlProp(1)
                    sKeyWord = "報告書ファイル情報"
                    sXmlProp(0) = "報告書ファイル名"
                    sXmlProp(1) = "報告書名"
                    For iCount = 0 To sXmlProp.Length - 1
                        sHead = sXmlProp(iCount)
                        Me.ListGridView.Columns.Add(sXmlProp(iCount), sHead)
                    Next
                Case "その他の地質・土質調査成果"
                    ReDim sXmlProp(1)
                    sKeyWord = "その他電子情報"
                    sXmlProp(0) = "電子データファイル名"
                    sXmlProp(1) = "電子データファイル内容"
                    For iCount = 0 To sXmlProp.Length - 1
                        ' Strips the shared prefix, so 電子データファイル名 shows as ファイル名.
                        sHead = sXmlProp(iCount).Replace("電子データ", "")
                        Me.ListGridView.Columns.Add(sXmlProp(iCount), sHead)
                    Next
            End Select

            '有効レコードをコレクションに格納
            sXml.Clear()
            If Me.XnlCreate() = False Then
                Me.Close()
            End If

            If sXml.Count > 0 Then 'レコードなしならスキップ
                ' Each record's fields fill cells in column order, so the sXmlProp order must
                ' match the columns added above.
                For Each sXmlBf In Me.sXml
                    ListGridView.Rows.Add(sXmlBf) 'グリッドに行追加
                    'ヘッダセルに行番号を入れる
                    ListGridView.Rows(iIndexVal).HeaderCell.Value = (CStr(iIndexVal + 1))
                    iIndexVal += 1
                Next
            End If
            'ヘッダの幅を調整
            ListGridView.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)

            If lCount = 0 Then
                Exit For
            End If
        Next
        Me.Text = CurrentCom
        Me.ListGridView.AutoResizeColumns()
    End Sub

    ''' <summary>
    ''' Header clicks give RowIndex -1; the first cell holds a file name that is taken relative to
    ''' the directory of CurrentFile.
    ''' </summary>
    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ListGridView.CellDoubleClick
        Dim sFile As String = ""
        If e.RowIndex < 0 Then
            Exit Sub
        End If
        sFile = CStr(ListGridView.Rows.Item(e.RowIndex).Cells(0).Value)
        Dim NewCurrentFile As String = CurrentFile.Remove(CurrentFile.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        If sFile <> "" Then
            Set_BaseMap.DoChkFileExist(NewCurrentFile & sFile, True, True)
        End If
    End Sub


    ''' <summary>
    ''' Returns False only when no path in CurrentFile exists; otherwise appends one array to sXml
    ''' per record read.
    ''' </summary>
    Public Function XnlCreate() As Boolean
        Dim settings As New System.Xml.XmlReaderSettings
        ' DTDs are parsed, but with no resolver, external DTDs and entities are not fetched.
        settings.DtdProcessing = Xml.DtdProcessing.Parse
        settings.XmlResolver = Nothing
        Dim reader As System.Xml.XmlReader = Nothing
        Dim sFiles() As String = CurrentFile.Split(","c)
        Dim i As Integer
        For i = 0 To sFiles.Length - 1
            If System.IO.File.Exists(sFiles(i)) Then
                'リーダークリエート
                reader = System.Xml.XmlReader.Create(sFiles(i), settings)
                Exit For
            End If
        Next

        If reader Is Nothing Then
            Return False '1件も報告書ファイルがないことを確認済みなので
        Else
            Dim sRes As String
            ' The buffer is cleared after each copy, so a field missing from a record stays
            ' Nothing instead of keeping the previous value.
            Dim sXmlBf(sXmlProp.Length - 1) As String '一時レコード

            ' The loop ends on XML_DATA_NOTHING before adding anything, or on XML_READER_CLOSE
            ' after adding the file's last record.
            Do
                sRes = XmlRead(reader, sXmlBf)
                If sRes = "XML_DATA_NOTHING" Then
                    Exit Do
                End If
                If CurrentCom = "コア写真" Then
                    ' A serial of "2" with CurrentId 2 gives a row of file name and the two
                    ' depths; a non-numeric serial makes CDbl throw.
                    If CDbl(sXmlBf(3)) = CurrentId Then
                        Dim sKayaster() As String = New String() {sXmlBf(0), sXmlBf(1), sXmlBf(2)}
                        Me.sXml.Add(sKayaster)
                    End If
                Else
                    Dim sKayaster(sXmlBf.Length - 1) As String
                    sXmlBf.CopyTo(sKayaster, 0)
                    Me.sXml.Add(sKayaster) '２次元配列として、各行にプロパティをセット
                End If
                'フィールドをクリア
                Array.Clear(sXmlBf, 0, sXmlBf.Length)
            Loop Until sRes = "XML_READER_CLOSE"
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns "" when the next record element starts after a field was stored; at the end of the
    ''' document it closes the reader and returns XML_READER_CLOSE if this call stored a field, else
    ''' XML_DATA_NOTHING.
    ''' </summary>
    Public Function XmlRead(ByVal reader As System.Xml.XmlReader, ByRef sProp As String()) As String
        Dim bExistProp As Boolean = False 'その項目の属性を読込なら真
        Dim bPropLoop As Boolean = False 'これ以上求めるべき属性がないなら偽

        While reader.Read()
            If reader.IsStartElement AndAlso Not reader.IsEmptyElement Then
                Dim i As Integer
                ' After a match, i keeps the index of the matched name, which picks the slot in
                ' sProp.
                For i = 0 To sXmlProp.Length - 1
                    If sXmlProp(i) = reader.Name Then  '拾おうとしている要素が取得属性にあれば対象とする
                        bExistProp = True
                        Exit For
                    End If
                Next
                If bExistProp Then
                    reader.Read()  'ノードを読み始める
                    Dim TagValue As String

                    TagValue = reader.ReadString()
                    sProp(i) = TagValue
                    bPropLoop = True
                    bExistProp = False
                End If
                ' The element that triggers the return starts the next record, so the following
                ' call resumes inside that record; the first record element, met before any field,
                ' is passed over.
                If reader.Name = sKeyWord And bPropLoop = True Then
                    Return ""
                End If
            End If

        End While
        reader.Close()
        If bPropLoop = True Then
            Return "XML_READER_CLOSE"
        Else
            Return "XML_DATA_NOTHING"
        End If
    End Function
End Class
