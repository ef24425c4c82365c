' Fills five DataGridView tables with in-situ test results read from an XML file. For each table,
' Load puts the element names (group keyword, "_", field) into sXmlProp and the record element
' name into sKeyWord, then adds columns and calls SetGridData. SetGridData empties the shared sXml
' list and calls XnlCreate. XnlCreate opens the first existing file in CurrentFile and gathers one
' string array per record through repeated XmlRead calls, and SetGridData then adds each array as
' a row. XmlRead reads both fields, so they must be set before each SetGridData call.
Imports System.Xml

Public Class TestInfoForm
    '■■ XMLファイル情報の表示
    Public Shared CurrentFile As String = ""    '検索対象のファイルパス
    ''' <summary>
    ''' Records gathered by XnlCreate for the table being filled, each a String array laid out like
    ''' sXmlProp.
    ''' </summary>
    Private sXml As New ArrayList
    ''' <summary>
    ''' Element names that XmlRead matches; the index of a match is also the column its value lands
    ''' in.
    ''' </summary>
    Private sXmlProp() As String = {}       '配列の大きさを決定して格納
    ''' <summary>
    ''' Name of the element that starts one record; XmlRead uses it to find where a record ends.
    ''' </summary>
    Private sKeyWord As String              '試験のキーワード

    '■■ [フォームの読み込み開始]
    Private Sub TestInfoForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '■ 検索キー作成
        ReDim sXmlProp(7 - 1)
        ' Each key is the full element name searched in the XML; headers drop the keyword prefix.
        sKeyWord = "孔内水平載荷試験"

        ''表のタイトル文字列の作成
        sXmlProp(0) = sKeyWord & "_試験深度"
        sXmlProp(1) = sKeyWord & "_試験方法"
        sXmlProp(2) = sKeyWord & "_初期圧"
        sXmlProp(3) = sKeyWord & "_降伏圧"
        sXmlProp(4) = sKeyWord & "_変形係数"
        sXmlProp(5) = sKeyWord & "_割線弾性係数"
        sXmlProp(6) = sKeyWord & "_接線弾性係数"

        Dim cm As Integer
        Dim So As String
        For cm = 0 To sXmlProp.Length - 1
            'キーワード部の文字列を削除
            So = sXmlProp(cm).Replace(sKeyWord & "_", "")
            '単位を付加
            If cm = 0 Then So &= "(m)"
            ' Index 1 (method) gets no unit, so index 0 becomes "試験深度(m)" and index 3
            ' "降伏圧(kN/m2)".
            If cm > 1 Then So &= "(kN/m2)"
            GridView0.Columns.Add(sXmlProp(cm), So)
        Next
        ' Columns must exist first, since each row array is placed by column position.
        SetGridData(GridView0, sXmlProp.Length)

        '初期化
        ReDim sXmlProp(2)
        sKeyWord = "透水試験"
        '表のタイトル文字列の作成
        sXmlProp(0) = sKeyWord & "_上端深度"
        sXmlProp(1) = sKeyWord & "_下端深度"
        sXmlProp(2) = sKeyWord & "_透水係数"
        For cm = 0 To sXmlProp.Length - 1
            'キーワード部の文字列を削除
            So = sXmlProp(cm).Replace(sKeyWord & "_", "")
            '単位を付加
            If cm < 2 Then So = "試験区間:" & So & "(m)"
            If cm = 2 Then So &= "(cm/sec)"
            GridView1.Columns.Add(sXmlProp(cm), So)
        Next
        SetGridData(GridView1, sXmlProp.Length)

        '初期化
        ReDim sXmlProp(3)
        sKeyWord = "P波試験"
        '表のタイトル文字列の作成
        sXmlProp(0) = ""
        ' The empty key at index 0 matches no element; XnlCreate(True) fills it with the keyword,
        ' so the first column names the P- or S-wave test.
        sXmlProp(1) = sKeyWord & "_上端深度"
        sXmlProp(2) = sKeyWord & "_下端深度"
        sXmlProp(3) = sKeyWord & "_速度"
        For cm = 0 To sXmlProp.Length - 1
            'キーワード部の文字列を削除
            So = sXmlProp(cm).Replace(sKeyWord & "_", "")
            '単位を付加
            If cm = 1 Or cm = 2 Then So = "試験区間:" & So & "(m)"
            If cm = 3 Then So &= "(cm/sec)"
            GridView2.Columns.Add(sXmlProp(cm), So)
        Next
        SetGridData(GridView2, sXmlProp.Length)

        ' S-wave rows reuse the four-slot array and the GridView2 columns; only the keywords
        ' change.
        sKeyWord = "S波試験"
        '表のタイトル文字列の作成
        sXmlProp(0) = ""
        sXmlProp(1) = sKeyWord & "_上端深度"
        sXmlProp(2) = sKeyWord & "_下端深度"
        sXmlProp(3) = sKeyWord & "_速度"
        ' badd True continues row numbering after the rows already in GridView2.
        SetGridData(GridView2, sXmlProp.Length, True)

        '初期化
        ReDim sXmlProp(3)
        sKeyWord = "その他原位置試験"
        '表のタイトル文字列の作成
        sXmlProp(0) = sKeyWord & "_試験名"
        sXmlProp(1) = sKeyWord & "_上端深度"
        sXmlProp(2) = sKeyWord & "_下端深度"
        sXmlProp(3) = sKeyWord & "_試験結果"
        For cm = 0 To sXmlProp.Length - 1
            'キーワード部の文字列を削除
            So = sXmlProp(cm).Replace(sKeyWord & "_", "")
            '単位を付加
            If cm = 1 Or cm = 2 Then So = "試験区間:" & So & "(m)"
            GridView3.Columns.Add(sXmlProp(cm), So)
        Next
        SetGridData(GridView3, sXmlProp.Length)

        ReDim sXmlProp(1)
        sKeyWord = "孔内水位"
        '表のタイトル文字列の作成
        sXmlProp(0) = sKeyWord & "_測定年月日"
        sXmlProp(1) = sKeyWord & "_孔内水位"
        For cm = 0 To sXmlProp.Length - 1
            'キーワード部の文字列を削除
            So = sXmlProp(cm).Replace(sKeyWord & "_", "")
            If cm = 1 Then So &= "(m)"
            GridView4.Columns.Add(sXmlProp(cm), So)
        Next
        SetGridData(GridView4, sXmlProp.Length)
    End Sub

    Public Function XnlCreate(Optional ByVal bPSLY As Boolean = False) As Boolean
        'XML作成
        'bPSLY   P波速度計測時の引数設定
        'False:読み込んだ値をそのまま格納
        'True:先頭要素にsKeyWordの値を格納
        Dim sSettings As New XmlReaderSettings
        ' DTDs inside the file are parsed, while a Nothing resolver keeps external resources from
        ' being fetched.
        sSettings.DtdProcessing = DtdProcessing.Parse
        sSettings.XmlResolver = Nothing
        Dim reader As XmlReader = Nothing


        Dim Afiles() As String
        Dim lo As Integer
        ' CurrentFile may list comma-separated paths; if none exists, False is returned and sXml
        ' stays empty.
        Afiles = CurrentFile.Split(","c)
        '存在する最初のファイルを開く
        For lo = 0 To Afiles.Length - 1
            If System.IO.File.Exists(Afiles(lo)) Then
                reader = XmlReader.Create(Afiles(lo), sSettings)
                Exit For
            End If
        Next
        If reader Is Nothing Then
            Return False
        End If

        Dim lastStr As String
        ' One slot per name in sXmlProp, cleared after each copy so values from one record never
        ' carry into the next.
        Dim sRead(sXmlProp.Length - 1) As String
        Try
        Do
            lastStr = XmlRead(reader, sRead)
            ' XmlRead returns "" at the start of the next record, "XML_READER_CLOSE" at end of
            ' file after reading values, and "XML_DATA_NOTHING" at end of file with none; in the
            ' close case the last record is still stored before the loop ends.
            If lastStr = "XML_DATA_NOTHING" Then
                'データが存在しない場合
                Exit Do
            ElseIf bPSLY Then
                'P波速度計測時
                Dim sDim(sRead.Length - 1) As String
                ' A copy is stored because sRead is cleared and refilled on the next pass.
                sRead.CopyTo(sDim, 0)
                sDim(0) = sKeyWord
                sXml.Add(sDim)
            Else
                Dim sDim(sRead.Length - 1) As String
                sRead.CopyTo(sDim, 0)
                sXml.Add(sDim)
            End If
            '配列の初期化
            Array.Clear(sRead, 0, sRead.Length)
        Loop Until lastStr = "XML_READER_CLOSE"
        Finally
            reader.Close()
        End Try


        Return True
    End Function
    Public Function XmlRead(ByVal reader As XmlReader, ByRef sProp() As String) As String
        '読み込み処理
        '取得した値をsPropの該当要素に格納する
        Dim sStr As String
        Dim bRead As Boolean = False
        Dim bData As Boolean = False
        Dim j As Integer
        Do While reader.Read()
            ' Empty elements carry no value and are skipped.
            If reader.IsStartElement Then  '要素ノードの開始
                '空要素は読み飛ばす
                If reader.IsEmptyElement Then

                Else

                    ''sXmlPropの個数分の項目をチェック
                    For j = 0 To sXmlProp.Length - 1
                        ' After Exit For, j keeps the matched index, so the value goes into that
                        ' slot.
                        If sXmlProp(j) = reader.Name Then
                            bRead = True
                            '要素が見つかった場合
                            Exit For
                        End If
                    Next

                    ''項目が一致したタグ名の場合
                    If bRead Then
                        '次のReadで値が取れる
                        reader.Read()
                        ' The extra Read moves onto the text node and ReadString returns its text;
                        ' an element absent from a record leaves its slot Nothing.
                        sStr = reader.ReadString()
                        '該当項目の配列要素に値格納
                        sProp(j) = sStr

                        ''値を取得したフラグ
                        bData = True
                        ' bData stays True, so the next start element named sKeyWord ends this
                        ' record; that tag is consumed and the next call continues inside the new
                        ' record.
                        bRead = False
                    End If


                    ' 検索キー(キーワード)が一致した場合は値があるため、戻り値を設定
                    If reader.Name = sKeyWord And bData Then
                        '戻り値を設定
                        Return ""
                    End If
                End If
            End If
        Loop
        '終端に達したらCloseする
        reader.Close()
        '一回でも値取得されているか
        If bData Then
            XmlRead = "XML_READER_CLOSE"
        Else
            ''値が見つからないまま一群の終端に達してしまった場合
            XmlRead = "XML_DATA_NOTHING"
        End If
    End Function

    Public Function SetGridData(ByVal GridView As System.Windows.Forms.DataGridView, ByVal nprops As Integer, Optional ByVal badd As Boolean = False) As Boolean
        '表に値を設定する

        Dim buff(nprops - 1) As String
        Dim i As Integer  'カウント用
        ' Without badd the row headers start at 1; with badd they start after the existing
        ' RowCount rows.
        If badd = False Then
            '初期化
            i = 0
        Else
            '追加の場合は前の行数を説定する
            i = GridView.RowCount
        End If


        ' sXml is shared across tables, so without this the previous table's rows would be added
        ' again.
        sXml.Clear()
        'XML読み込み
        If GridView Is GridView2 Then
            ' Only GridView2 passes True, so its first column gets the current keyword.
            XnlCreate(True)
        Else
            XnlCreate(False)
        End If
        If sXml.Count > 0 Then

            ' Each stored String array replaces buff and is passed to Rows.Add as cell values in
            ' column order.
            For Each buff In sXml
                '行追加
                GridView.Rows.Add(buff)
                '行インデックスヘッダーの設置用
                GridView.Rows(i).HeaderCell.Value = CStr(i + 1)
                ' Example without badd: the first record gets header "1", the second "2".
                i += 1
            Next
        End If
        '行インデックスヘッダーの幅を自動調整する
        GridView.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        '列幅を調整する
        GridView.AutoResizeColumns()
    End Function

End Class
