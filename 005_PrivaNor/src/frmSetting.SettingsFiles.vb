Partial Public Class frmSetting

    '一時保管の設定ファイル名（%TEMP%に置く）
    Const SettingTmpFileName As String = "Degigata.tmp"

    'フォーム読込時：タブページ管理の作成と初期表示
    Private Sub frmSetting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The tab manager must exist before anything below calls ChangeTabPageVisible, including
        ' the tab calls made from ApplySettings and ReadKanriKijun.
        _tabPageManager = New TabPageManager(TabControl1)

        '作成・結果・管理基準値のタブは設定が揃うまで表示しない
        _tabPageManager.ChangeTabPageVisible(4, False)
        ' Tabs 2 and 3 return through ShowWorkTabs once DataSetFlag exceeds 4. Tab 4 returns only
        ' when ReadKanriKijun accepts at least one row.
        _tabPageManager.ChangeTabPageVisible(3, False)
        _tabPageManager.ChangeTabPageVisible(2, False)

        'Grid間隔と設計エリア指定の欄を表示する
        GrpGridInterval.Visible = True
        Panel1.Visible = True
        dgvDesignArea.Visible = True

        '格子間隔の初期値
        GridInterval = GetGridIntervalFromView()
        ' Sends the interval to DKanri at load so it matches the radio buttons even if the user
        ' never touches them; with none checked it is 1.
        DKanri.SetGridInterval(GridInterval)

        '一時保管した設定があれば読み込む。なければこのセッションで設定済みのファイル・フォルダと土工区分・Grid間隔を引き継ぐ
        If File.Exists(Path.GetTempPath() & SettingTmpFileName) Then
            ' A temp settings file takes precedence. The session values are used only when no temp
            ' file exists and at least one of the five paths is non-empty.
            Call ReadSettingFile(Path.GetTempPath() & SettingTmpFileName)
        ElseIf INITIALFILENAME.TemplateFolder <> "" OrElse INITIALFILENAME.KanrichiINIFileName <> "" OrElse INITIALFILENAME.ImportFolder <> "" OrElse
               INITIALFILENAME.ExportFolder <> "" OrElse INITIALFILENAME.LegendTabalesINIFileName <> "" Then
            ' Session values go through the same ApplySettings path as a file. Keys left out here,
            ' such as LandXMLFileName, CloudFile, DesignSurface and PointCloudSurface, come back
            ' as "" and so clear those boxes.
            Call ApplySettings(New Dictionary(Of String, String) From {
                {"TemplateFolder", INITIALFILENAME.TemplateFolder}, {"KanrichiINIFileName", INITIALFILENAME.KanrichiINIFileName},
                {"ImportFolder", INITIALFILENAME.ImportFolder}, {"ExportFolder", INITIALFILENAME.ExportFolder},
                {"LegendTabalesINIFileName", INITIALFILENAME.LegendTabalesINIFileName}, {"CsvOutput", INITIALFILENAME.CsvOutput.ToString()},
                {"TaisyouKoushuCode", INITIALFILENAME.TaisyouKoushuCode}, {"GridInterval", INITIALFILENAME.GridInterval}})
        End If
    End Sub

    'フォルダ選択ダイアログ（キャンセル時は""を返す）
    Private Function FolderSelectDialog(ByVal Dmes As String, ByVal DefaultFolder As String) As String
        ' Stays "" when the dialog is cancelled. The callers treat "" as a cancel and restore the
        ' last accepted value.
        FolderSelectDialog = ""
        Using dlg As New OpenFileDialog()
            dlg.Title = Dmes
            ' An open-file dialog serves as a folder picker. Turning off the existence and name
            ' checks lets the user accept the placeholder file name in the folder they want.
            dlg.CheckFileExists = False
            dlg.ValidateNames = False
            dlg.FileName = "フォルダ選択"
            If DefaultFolder <> "" AndAlso Directory.Exists(DefaultFolder) Then dlg.InitialDirectory = DefaultFolder
            If dlg.ShowDialog() = DialogResult.OK Then
                ' A chosen directory is returned as is. Otherwise the placeholder's parent is
                ' used, e.g. "C:\Data\フォルダ選択" gives "C:\Data".
                If Directory.Exists(dlg.FileName) Then
                    FolderSelectDialog = dlg.FileName
                Else
                    FolderSelectDialog = Path.GetDirectoryName(dlg.FileName)
                End If
            End If
        End Using
    End Function

    'ファイル選択ダイアログ（Mode 0:開く、それ以外:保存　キャンセル時は""を返す）
    Private Function FileDIalog(ByVal Mode As Integer, ByVal DefaultFile As String, ByVal StrFilter As String, ByVal Dmes As String) As String
        FileDIalog = ""
        Dim dlg As System.Windows.Forms.FileDialog
        ' Mode 0 opens an open dialog, and any other value opens a save dialog.
        If Mode = 0 Then
            dlg = New OpenFileDialog()
        Else
            dlg = New SaveFileDialog()
        End If
        Using dlg
            dlg.Title = Dmes
            dlg.Filter = StrFilter
            If DefaultFile <> "" Then
                ' For a bare file name GetDirectoryName returns "", which does not exist, so only
                ' the file name is preset.
                If Directory.Exists(Path.GetDirectoryName(DefaultFile)) Then dlg.InitialDirectory = Path.GetDirectoryName(DefaultFile)
                dlg.FileName = Path.GetFileName(DefaultFile)
            End If
            If dlg.ShowDialog() = DialogResult.OK Then FileDIalog = dlg.FileName
        End Using
    End Function

    '管理基準値ファイルの読込
    '1行1件、カンマ区切り：土工区分コード,土工区分,工種区分,区分,対象,平均値,計測値下限,計測値上限（m）
    '#で始まる行と空行は読み飛ばす。区分が「法面」の行はL2/U2、それ以外（平場・天端）はL1/U1に選択中の土工区分の値を設定する
    Private Sub ReadKanriKijun()
        Dim LineNo As Integer = 0
        Dim No As Integer = 0
        Dim BadLines As String = ""
        Dim Lines() As String

        Try
            ' A read failure exits before the grid and limits are cleared, so the previously
            ' loaded values stay in effect.
            Lines = File.ReadAllLines(KanrichiINIFileName, System.Text.Encoding.UTF8)
        Catch ex As System.Exception
            ShowAlertDialog("管理基準値設定ファイルを読めませんでした。" & vbCr & KanrichiINIFileName)
            Exit Sub
        End Try

        ' All four limits are zeroed first, so a code with no matching rows leaves them at 0.
        dgvKanrikijunchi.Rows.Clear()
        DKanri.KanrichiL1 = 0 : DKanri.KanrichiU1 = 0
        DKanri.KanrichiL2 = 0 : DKanri.KanrichiU2 = 0

        For Each Line As String In Lines
            LineNo = LineNo + 1
            ' Skipped blank and # lines are still counted, so the numbers in the bad-line message
            ' match the file's own lines.
            If Line.Trim() = "" OrElse Line.TrimStart().StartsWith("#") Then Continue For

            ' Splits on every comma with no quoting, so a field containing a comma gives more than
            ' 8 items and the line is rejected.
            Dim Items() As String = Line.Split(","c)
            Dim Heikin, KanriL, KanriU As Double
            ' A line is rejected if it lacks exactly 8 fields, if fields 5 to 7 are not
            ' invariant-culture numbers, or if the lower limit exceeds the upper. For example,
            ' -0.05 and 0.05 pass, while 0.1 and 0.05 fail.
            If Items.Length <> 8 OrElse
               Not Double.TryParse(Items(5).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, Heikin) OrElse
               Not Double.TryParse(Items(6).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, KanriL) OrElse
               Not Double.TryParse(Items(7).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, KanriU) OrElse
               KanriL > KanriU Then
                ' Builds a space-separated list such as " 3 7" for the message after the loop.
                BadLines = BadLines & " " & LineNo
                Continue For
            End If

            ' Counts only accepted rows, so the first grid column reads 1, 2, 3 even when lines
            ' were skipped.
            No = No + 1
            ' The upper bound always shows its sign and the lower only a minus. For example, -0.05
            ' and 0.05 display as "-0.050 ～ +0.050", and a mean of 0.05 as "±0.050".
            dgvKanrikijunchi.Rows.Add(No, Items(1).Trim(), Items(2).Trim(), Items(3).Trim(), Items(4).Trim(),
                                      "±" & Heikin.ToString("0.000"), KanriL.ToString("0.000") & " ～ " & KanriU.ToString("+0.000;-0.000"))

            ' Only rows for the current TaisyouKoushuCode set limits. A later matching row
            ' overwrites an earlier one in the same group.
            If Items(0).Trim() = TaisyouKoushuCode Then
                If Items(3).Trim() = "法面" Then
                    DKanri.KanrichiL2 = KanriL
                    DKanri.KanrichiU2 = KanriU
                Else
                    DKanri.KanrichiL1 = KanriL
                    DKanri.KanrichiU1 = KanriU
                End If
            End If
        Next

        If BadLines <> "" Then
            ShowAlertDialog("管理基準値設定ファイルの次の行は読み込みませんでした。行:" & BadLines)
        End If
        ' Shows tab 4 but never hides it, so a file with no valid rows leaves the tab as it was.
        If No > 0 Then _tabPageManager.ChangeTabPageVisible(4, True)
    End Sub

    '凡例設定ファイルの読込（Color0～Color9 = AutoCADの色番号、上の帯から順に。;で始まる行と[ ]の行は読み飛ばす）
    Private Function ReadLegendTable() As Boolean
        ' Returns True only if all ten colours are found.
        ReadLegendTable = False
        Dim Colors(9) As Autodesk.AutoCAD.Colors.Color
        Dim Lines() As String
        Try
            Lines = File.ReadAllLines(LegendTabalesINIFileName, System.Text.Encoding.UTF8)
        Catch ex As System.Exception
            ShowAlertDialog("凡例設定ファイルを読めませんでした。" & vbCr & LegendTabalesINIFileName)
            Exit Function
        End Try

        For Each Line As String In Lines
            ' Lines that do not split into exactly two parts are ignored, which drops section
            ' headers; ";Color1=3" fails the "Color" prefix test below.
            Dim Items() As String = Line.Split("="c)
            Dim ColorNo, Aci As Integer
            ' The key must be "Color" followed by a number from 0 to 9, and the value an ACI index
            ' from 1 to 255. "Color3 = 30" sets Colors(3), and a repeated key is overwritten by
            ' the later one.
            If Items.Length = 2 AndAlso Items(0).Trim().StartsWith("Color") AndAlso
               Integer.TryParse(Items(0).Trim().Substring(5), ColorNo) AndAlso ColorNo >= 0 AndAlso ColorNo <= 9 AndAlso
               Integer.TryParse(Items(1).Trim(), Aci) AndAlso Aci >= 1 AndAlso Aci <= 255 Then
                Colors(ColorNo) = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, Aci)
            End If
        Next

        ' All ten are checked before any are copied, so one missing entry leaves DKanri.ColorIndex
        ' unchanged.
        For i = 0 To 9
            If Colors(i) Is Nothing Then
                ShowAlertDialog("凡例設定ファイルにColor" & i & "がありません。")
                Exit Function
            End If
        Next
        For i = 0 To 9
            DKanri.ColorIndex(i) = Colors(i)
        Next
        ReadLegendTable = True
    End Function

    '5つの設定が揃ったら作成・結果のタブを表示する
    Private Sub ShowWorkTabs()
        ' DataSetFlag counts the five path settings that have been filled, so only all five reveal
        ' the tabs; this never hides them.
        If DataSetFlag > 4 Then       ' Check@=5で最後のチェック
            _tabPageManager.ChangeTabPageVisible(2, True)
            _tabPageManager.ChangeTabPageVisible(3, True)
        End If
    End Sub

    '出力データ格納フォルダ
    Private Sub btnExportDataFolder_Click(sender As Object, e As EventArgs) Handles btnExportDataFolder.Click
        txtExportFolder.Text = FolderSelectDialog("出力するフォルダを指定してください", txtExportFolder.Text)

        If Me.txtExportFolder.Text <> "" Then
            If INITIALFILENAME.ExportFolder <> Me.txtExportFolder.Text Then
                If INITIALFILENAME.ExportFolder = "" Then
                    DataSetFlag = DataSetFlag + 1
                End If
                INITIALFILENAME.ExportFolder = Me.txtExportFolder.Text
            End If
            ' Unlike the stored setting, DKanri's folder is set on every accepted pick, even when
            ' it is unchanged.
            DKanri.OutFileFolderName = Me.txtExportFolder.Text
            Call ShowWorkTabs()
        Else
            txtExportFolder.Text = INITIALFILENAME.ExportFolder
        End If
    End Sub

    '凡例設定ファイル
    Private Sub btnLegendTableIni_Click(sender As Object, e As EventArgs) Handles btnLegendTableIni.Click
        txtLegendTableIni.Text = FileDIalog(0, txtLegendTableIni.Text, "凡例設定ファイル|*.ini|すべてのファイル|*.*", "凡例設定ファイルを設定してください")

        If Me.txtLegendTableIni.Text <> "" Then
            If INITIALFILENAME.LegendTabalesINIFileName <> Me.txtLegendTableIni.Text Then
                If INITIALFILENAME.LegendTabalesINIFileName = "" Then
                    DataSetFlag = DataSetFlag + 1
                End If
                INITIALFILENAME.LegendTabalesINIFileName = Me.txtLegendTableIni.Text
                LegendTabalesINIFileName = Me.txtLegendTableIni.Text
                ' The result is ignored; a failed read only shows its message, while the path
                ' stays accepted and counted.
                Call ReadLegendTable()
            End If
            Call ShowWorkTabs()
        Else
            txtLegendTableIni.Text = INITIALFILENAME.LegendTabalesINIFileName
        End If
    End Sub

    '凡例の設定：凡例設定ファイルを読み直して色を設定する
    Private Sub btnSetLegendTableIni_Click(sender As Object, e As EventArgs) Handles btnSetLegendTableIni.Click
        ' Uses the box text directly, without updating INITIALFILENAME or DataSetFlag.
        LegendTabalesINIFileName = txtLegendTableIni.Text
        If ReadLegendTable() Then ShowAlertDialog("凡例を設定しました。")
    End Sub

    '設計LandXMLファイル
    Private Sub btn_OpenLandXMLFile_Click(sender As Object, e As EventArgs) Handles btn_OpenLandXMLFile.Click
        Dim FileName As String = FileDIalog(0, txtLandXMLFileName.Text, "LandXMLファイル|*.xml|すべてのファイル|*.*", "設計LandXMLファイルを指定してください")
        ' A cancelled dialog leaves the previous name in the box.
        If FileName <> "" Then txtLandXMLFileName.Text = FileName
    End Sub

    '出来形点群ファイル
    Private Sub btn_OpenCloudFile_Click(sender As Object, e As EventArgs) Handles btn_OpenCloudFile.Click
        Dim FileName As String = FileDIalog(0, txtCloudFile.Text, "点群ファイル|*.txt;*.xyz;*.csv|すべてのファイル|*.*", "出来形点群ファイルを指定してください")
        If FileName <> "" Then txtCloudFile.Text = FileName
    End Sub

    '土工区分
    Private Sub rdo_Dokou_CheckedChanged(sender As Object, e As EventArgs) Handles rdo_DoroDrilling.CheckedChanged, rdo_DoroEmbankment.CheckedChanged,
            rdo_KasenDrilling.CheckedChanged, rdo_KasenEmbankmentLow.CheckedChanged, rdo_KasenEmbankmentHigh.CheckedChanged
        ' CheckedChanged fires for both the button turning off and the one turning on. Returning
        ' for the unchecked one lets the body run once per change.
        If Not CType(sender, RadioButton).Checked Then Exit Sub
        ' Starting from the current code keeps it unchanged if no button is checked.
        Dim Code As String = TaisyouKoushuCode
        If rdo_DoroDrilling.Checked Then Code = "01"
        If rdo_DoroEmbankment.Checked Then Code = "02"
        If rdo_KasenDrilling.Checked Then Code = "11"
        If rdo_KasenEmbankmentLow.Checked Then Code = "12"
        If rdo_KasenEmbankmentHigh.Checked Then Code = "13"
        ' The shared setting is always written, but the limits are re-read only when the code
        ' changes and the criteria file exists.
        INITIALFILENAME.TaisyouKoushuCode = Code
        If Code <> TaisyouKoushuCode Then
            TaisyouKoushuCode = Code
            '管理基準値を選択した土工区分の値に読み直す
            If KanrichiINIFileName <> "" AndAlso File.Exists(KanrichiINIFileName) Then Call ReadKanriKijun()
        End If
    End Sub

    'Grid間隔
    Private Sub RbtnGrid_CheckedChanged(sender As Object, e As EventArgs) Handles RbtnGrid10cm.CheckedChanged, RbtnGrid50cm.CheckedChanged, RbtnGrid100cm.CheckedChanged
        ' Runs for both buttons in a change. Each call reads all three buttons, so the final value
        ' is the same.
        GridInterval = GetGridIntervalFromView()
        DKanri.SetGridInterval(GridInterval)
        ' Invariant formatting yields "0.1", "0.5" or "1", which are the exact strings
        ' ApplySettings matches.
        INITIALFILENAME.GridInterval = GridInterval.ToString(CultureInfo.InvariantCulture)
    End Sub

    '保存
    Private Sub 保存ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles 保存ToolStripMenuItem2.Click
        ' Mode 1 gives a save dialog with nothing preset.
        Dim FileName As String = FileDIalog(1, "", "設定ファイル|*.txt|すべてのファイル|*.*", "設定を保存するファイルを指定してください")
        If FileName <> "" Then Call WriteSettingFile(FileName)
    End Sub

    '読込
    Private Sub 読込ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 読込ToolStripMenuItem.Click
        Dim FileName As String = FileDIalog(0, "", "設定ファイル|*.txt|すべてのファイル|*.*", "読み込む設定ファイルを指定してください")
        If FileName <> "" Then Call ReadSettingFile(FileName)
    End Sub

    '一時保管→書出
    Private Sub 書出ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 書出ToolStripMenuItem.Click
        ' GetTempPath ends with a separator, so the same path is checked at form load.
        Call WriteSettingFile(Path.GetTempPath() & SettingTmpFileName)
        ShowAlertDialog("Templateファイル " & SettingTmpFileName & " に書き出しました。")
    End Sub

    '終了
    Private Sub 終了ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 終了ToolStripMenuItem.Click
        Me.Close()
    End Sub

    '設定をファイルに書き出す（1行1項目：名前=値）
    Private Sub WriteSettingFile(ByVal FileName As String)
        ' Writes one name=value line per setting, using the same keys that ApplySettings looks up.
        Dim Lines As New List(Of String) From {
            "TemplateFolder=" & txtTemplateFolder.Text,
            "KanrichiINIFileName=" & txtKanriKijunFile.Text,
            "ImportFolder=" & txtImportFolder.Text,
            "ExportFolder=" & txtExportFolder.Text,
            "LegendTabalesINIFileName=" & txtLegendTableIni.Text,
            "LandXMLFileName=" & txtLandXMLFileName.Text,
            "CloudFile=" & txtCloudFile.Text,
            "TaisyouKoushuCode=" & TaisyouKoushuCode,
            "GridInterval=" & GridInterval.ToString(CultureInfo.InvariantCulture),
            "CsvOutput=" & CheckBox1.Checked.ToString(),
            "DesignSurface=" & txtDesignSurface.Text,
            "PointCloudSurface=" & txtPointXloudSurface.Text}
        ' Any existing file is replaced.
        File.WriteAllLines(FileName, Lines, System.Text.Encoding.UTF8)
    End Sub

    '設定ファイルを読み込み、各設定を反映する
    Private Sub ReadSettingFile(ByVal FileName As String)
        Dim Values As New Dictionary(Of String, String)
        For Each Line As String In File.ReadAllLines(FileName, System.Text.Encoding.UTF8)
            ' Splits at the first "=" only, so a value may contain "=". Lines with no "=" or a
            ' leading "=" are skipped, and a repeated key keeps its last value.
            Dim p As Integer = Line.IndexOf("="c)
            If p > 0 Then Values(Line.Substring(0, p).Trim()) = Line.Substring(p + 1).Trim()
        Next
        Call ApplySettings(Values)
    End Sub

    '設定（名前→値）をフォームと管理値に反映する
    Private Sub ApplySettings(ByVal Values As Dictionary(Of String, String))
        ' Missing keys and Nothing values both read as "".
        Dim V = Function(Key As String) If(Values.ContainsKey(Key) AndAlso Values(Key) IsNot Nothing, Values(Key), "")
        'ファイル・フォルダ名は完全パスにする（相対パスは現在のフォルダから）
        Dim F = Function(Key As String) If(V(Key) = "", "", Path.GetFullPath(V(Key)))

        txtTemplateFolder.Text = F("TemplateFolder")
        txtKanriKijunFile.Text = F("KanrichiINIFileName")
        txtImportFolder.Text = F("ImportFolder")
        txtExportFolder.Text = F("ExportFolder")
        txtLegendTableIni.Text = F("LegendTabalesINIFileName")
        txtLandXMLFileName.Text = F("LandXMLFileName")
        txtCloudFile.Text = F("CloudFile")
        txtDesignSurface.Text = V("DesignSurface")
        txtPointXloudSurface.Text = V("PointCloudSurface")
        ' Only the exact text "True" checks the box. The checkbox handler then copies the state
        ' into INITIALFILENAME.CsvOutput when it changes.
        CheckBox1.Checked = (V("CsvOutput") = "True")

        ' Later browse buttons compare against these values to decide whether a pick is a change
        ' or a first fill.
        INITIALFILENAME.TemplateFolder = txtTemplateFolder.Text
        INITIALFILENAME.KanrichiINIFileName = txtKanriKijunFile.Text
        INITIALFILENAME.ImportFolder = txtImportFolder.Text
        INITIALFILENAME.ExportFolder = txtExportFolder.Text
        INITIALFILENAME.LegendTabalesINIFileName = txtLegendTableIni.Text
        KanrichiINIFileName = txtKanriKijunFile.Text
        LegendTabalesINIFileName = txtLegendTableIni.Text
        DKanri.OutFileFolderName = txtExportFolder.Text

        ' Recounted from scratch: one per non-empty path. Four filled paths give 4, and the work
        ' tabs stay hidden.
        DataSetFlag = 0
        For Each Setting As String In {txtTemplateFolder.Text, txtKanriKijunFile.Text, txtImportFolder.Text, txtExportFolder.Text, txtLegendTableIni.Text}
            If Setting <> "" Then DataSetFlag = DataSetFlag + 1
        Next

        ' Setting the code before checking a radio button means rdo_Dokou_CheckedChanged sees no
        ' change and skips its re-read. The limits are then loaded once, by the ReadKanriKijun
        ' call below.
        If V("TaisyouKoushuCode") <> "" Then TaisyouKoushuCode = V("TaisyouKoushuCode")
        Select Case V("TaisyouKoushuCode")
            Case "01" : rdo_DoroDrilling.Checked = True
            Case "02" : rdo_DoroEmbankment.Checked = True
            Case "11" : rdo_KasenDrilling.Checked = True
            Case "12" : rdo_KasenEmbankmentLow.Checked = True
            Case "13" : rdo_KasenEmbankmentHigh.Checked = True
        End Select

        ' An unrecognised value leaves the radio buttons as they were, and the interval is then
        ' read back from them.
        Select Case V("GridInterval")
            Case "0.1" : RbtnGrid10cm.Checked = True
            Case "0.5" : RbtnGrid50cm.Checked = True
            Case "1" : RbtnGrid100cm.Checked = True
        End Select
        GridInterval = GetGridIntervalFromView()
        DKanri.SetGridInterval(GridInterval)

        ' Needs TaisyouKoushuCode set above so the right rows fill the limits.
        If KanrichiINIFileName <> "" Then Call ReadKanriKijun()
        If LegendTabalesINIFileName <> "" Then Call ReadLegendTable()
        Call ShowWorkTabs()
    End Sub

    '計測（点群）TINサーフェス：名前が点群サーフェス欄と一致するサーフェス（見つからない時はSurfaceNameが空）
    Private Function GetTinSurface() As SURFACELISTINFO.SURFACEDATADEF
        ' Returns the first surface whose name equals the point-cloud box.
        Dim SurfaceDataList As SURFACELISTINFO = DKanri.GetSurfaceData()
        For Sno = 0 To SurfaceDataList.SurfaceDataNo - 1
            If SurfaceDataList.SurfaceData(Sno).SurfaceName = txtPointXloudSurface.Text Then
                Return SurfaceDataList.SurfaceData(Sno)
            End If
        Next
        ' With no match only SurfaceName is set, to "", which btn_MakeCSV_Click treats as not
        ' found.
        GetTinSurface.SurfaceName = ""
    End Function

    'Grid土量サーフェス（グリッドボリュームサーフェス）の一覧
    Private Function GetGridDoryoSurface() As SURFACELISTINFO
        Dim SurfaceDataList As SURFACELISTINFO = DKanri.GetSurfaceData()
        ' Starts from a new list and adds only the surfaces that pass the type test below.
        GetGridDoryoSurface = New SURFACELISTINFO
        Using tr As Transaction = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction()
            For Sno = 0 To SurfaceDataList.SurfaceDataNo - 1
                ' Each surface is opened read-only just to test whether it is a GridVolumeSurface.
                If TypeOf tr.GetObject(SurfaceDataList.SurfaceData(Sno).SurfaceID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead) Is Autodesk.Civil.DatabaseServices.GridVolumeSurface Then
                    GetGridDoryoSurface.Add(SurfaceDataList.SurfaceData(Sno))
                End If
            Next
            ' The transaction only reads, and it is committed before the Using block disposes it.
            tr.Commit()
        End Using
    End Function

End Class
