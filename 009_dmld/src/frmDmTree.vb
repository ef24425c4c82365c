' Lets the user pick a DM file, shows its element code names with counts as a checkable tree, and
' then draws only the checked codes into the active AutoCAD drawing. SelectDmfile reads the file
' once and builds the tree through LoadDMTreeView. LoadSingleFile then reads the same file again
' with geometry. For each element it asks CHECK_TF whether that code's node is checked, then picks
' a drawing routine by record type. oDmInfo and fDmOpt are shared across these steps, and the
' option menus change fDmOpt in place.
Imports System.IO

''' <summary>
''' DMファイルのレイヤ選択フォーム
''' </summary>
''' <remarks></remarks>
Public Class frmDmTree
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stays Nothing until a file is picked, which the layer option menu checks for; replaced by a
    ''' new instance on each pick and again inside LoadSingleFile.
    ''' </summary>
    Friend oDmInfo As CdmInfo = Nothing
    ''' <summary>
    ''' This form never creates it, yet LoadSingleFile and the folder menu dereference it unguarded,
    ''' so it must be set before either runs.
    ''' </summary>
    Friend fDmOpt As COptionDm = Nothing


    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' LoadSingleFile reads the path back from this box, so the path shown is the one that gets
        ' reloaded.
        txFileName.Text = ""

        '幅調節
        Me.ClientSize = New Size(txFileName.Width, Me.ClientSize.Height)

    End Sub

    '------------------------------------------------------------
    '簡易図ファイル選択から呼び出す場合
    '------------------------------------------------------------
    Private Sub SelectDmfile()
        Dim wkFolder As String


        ' Re-enabled only after a successful read, so cancelling the dialog leaves loading
        ' unavailable even if a file was loaded earlier.
        btn読込.Enabled = False
        With OpnDlg
            .Title = "DMファイルを選択"
            .Filter = "DM(*.dm;*.dmf;*.kih;*.sin)|*.dm;*.dmf;*.kih;*.sin|全て(*.*)|*.*"
            .FilterIndex = 0
        End With

        Dim dRet As DialogResult = OpnDlg.ShowDialog
        If dRet = Windows.Forms.DialogResult.OK Then

            'filename 保存
            wkFolder = OpnDlg.FileName()
            txFileName.Text = wkFolder
            oDmInfo = New CdmInfo
            ' This LayerMode is copied into the second read in LoadSingleFile, since the new
            ' instance there starts with defaults.
            oDmInfo.LayerMode = 2

            oDmInfo.ReadReal = False
            oDmInfo.ReadDMfile(wkFolder)

            LoadDMTreeView()

            btn読込.Enabled = True

            Me.Tag = "File"

        End If

    End Sub


    '読込ボタンをクリック
    Private Sub btn読込_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn読込.Click
        LoadSingleFile()
    End Sub

    Private Sub LoadSingleFile()

        ' The bar sits at the origin while drawing and is moved to X=248 once the loop ends.
        Dim pt As Point = New Point(0, 0)
        With ProgressBar
            .Minimum = 0
            ' Maximum comes from the first read's element list, before oDmInfo is replaced; the
            ' loop below steps once per element of the second read.
            .Maximum = oDmInfo.Elmnts.Count
            .Location = pt
        End With

        ' Any failure is only written to the AutoCAD command line, and the completion message is
        ' then skipped; for example, an empty tree makes Nodes(0) throw.
        Try
            '全要素のルートノード
            Dim TopNode2 As TreeNode = TrView.Nodes(0)

            Dim oDm As CdmInfo.ElemRec
            Dim LayName As String
            Dim strport As String
            Dim LayerMode As Integer = oDmInfo.LayerMode
            Dim ElmCode As Collection = oDmInfo.ElmCode


            ' The first read in SelectDmfile only listed codes for the tree. Here the file is read
            ' again with ReadReal on to get geometry. LayerMode and the layer list (ElmCode, as
            ' edited in 画層オプション) are carried across because the new instance starts with
            ' the defaults.
            oDmInfo = Nothing
            oDmInfo = New CdmInfo
            oDmInfo.LayerMode = LayerMode
            With oDmInfo
                .ReadReal = True
                .Options = fDmOpt
                .ReadDMfile(Me.txFileName.Text)
                ' Set after ReadDMfile, so any list the second read builds is replaced by the one
                ' captured before oDmInfo was recreated.
                .ElmCode = ElmCode

                Dim strTypeName As String
                CdmlUtil.CheckTextStyle()
                If fDmOpt.ShowOdFlag Then CdmlUtil.InitODTable()
                ' One lock covers the whole drawing loop, and Using releases it even when an
                ' exception leaves the loop.
                Using oDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument
                    For Each oDm In .Elmnts
                        ' strport is only the key for finding the tree node; the layer used for
                        ' drawing comes from a separate figCodeLayName lookup.
                        strport = .figCodeName(oDm.LayCode)
                        Select Case oDm.RecType
                            ' The type of the first figData item picks the routine: Point2d goes
                            ' to Lwply2DPoints with ContElv, Point3d goes to drw3dply, and any
                            ' other type draws nothing.
                            Case "E1", "E2", "E6"
                                If CHECK_TF(TopNode2.Nodes, strport) Then


                                    If oDm.figData Is Nothing OrElse oDm.figData.Count <= 0 Then
                                    Else

                                        ' Item(1) because a VB Collection is indexed from 1.
                                        strTypeName = oDm.figData.Item(1).GetType.Name
                                        LayName = oDmInfo.figCodeLayName(oDm.LayCode, oDm.ObjCode, oDm.FigureType, oDm.DivType)
                                        Select Case strTypeName
                                            Case "Point2d"
                                                Call CdmlUtil.Lwply2DPoints(oDm.figData, oDm.ContElv, LayName, 256, False, oDm, fDmOpt.ShowOdFlag)
                                            Case "Point3d"
                                                Call CdmlUtil.drw3dply(oDm.figData, LayName, 256, oDm, fDmOpt.ShowOdFlag)

                                        End Select
                                    End If

                                End If

                            ' Unlike E5 and E7, these cases pass figData on without a Nothing
                            ' check.
                            Case "E3"
                                If CHECK_TF(TopNode2.Nodes, strport) Then
                                    LayName = oDmInfo.figCodeLayName(oDm.LayCode, oDm.ObjCode, oDm.FigureType, oDm.DivType)
                                    Call CdmlUtil.drwCircle(oDm.figData, LayName, 256, oDm, fDmOpt.ShowOdFlag)

                                End If
                            Case "E4"
                                If CHECK_TF(TopNode2.Nodes, strport) Then
                                    LayName = oDmInfo.figCodeLayName(oDm.LayCode, oDm.ObjCode, oDm.FigureType, oDm.DivType)
                                    Call CdmlUtil.DrawThreePointArcs(oDm.figData, LayName, 256, oDm, fDmOpt.ShowOdFlag)
                                End If

                            Case "E5"   '図形シンボル
                                If CHECK_TF(TopNode2.Nodes, strport) Then
                                    If Not oDm.figData Is Nothing Then
                                        LayName = oDmInfo.figCodeLayName(oDm.LayCode, oDm.ObjCode, oDm.FigureType, oDm.DivType)
                                        Call CdmlUtil.dmSymbol(oDm.figData, oDm.LayCode, oDm.ObjCode, LayName, 256, oDmInfo.Options.MapSym, oDm, fDmOpt.ShowOdFlag, oDmInfo.LayerMode)
                                    End If
                                End If

                            Case "E7"   '文字
                                If CHECK_TF(TopNode2.Nodes, strport) Then
                                    If Not oDm.figData Is Nothing Then
                                        LayName = oDmInfo.figCodeLayName(oDm.LayCode, oDm.ObjCode, oDm.FigureType, oDm.DivType)
                                        Call CdmlUtil.dmDrwDescript(oDm.figData, oDm.LayCode, oDm.ObjCode, LayName, 256, oDmInfo.fheaders.version, oDm, fDmOpt.ShowOdFlag)
                                    End If
                                End If


                            Case Else
                        End Select
                        ' Advances for every element, including unchecked and unmatched ones, so
                        ' the bar fills only when both reads have the same element count.
                        Me.ProgressBar.Increment(1)
                        oDm = Nothing
                    Next
                End Using
                If fDmOpt.ShowOdFlag Then CdmlUtil.ClsODTable()
                pt.X = 248
                Me.ProgressBar.Location = pt
            End With
            ' Runs after the document lock has been released.
            CdmlUtil.AcUpdate()
            MsgBox("読み込み終了", MsgBoxStyle.Information, "DM読み込み")

        Catch ex As Exception
            CdmlUtil.AcadEditor.WriteMessage("LoadSingleFile:error! " & ex.Message & vbCrLf)
        End Try
    End Sub


    Private Sub LoadDMTreeView()

        ' Rebuilds from scratch: one root "全要素(n)" with a child "name(count)" for each code. For
        ' example, code "A" with 12 elements becomes "A(12)". Codes with zero count get no node,
        ' and no elements at all leaves the tree empty.
        TrView.Nodes.Clear()
        TrView.CheckBoxes = True


        Dim ndItem As TreeNode

        Dim xcdNm As CdmInfo.StElmCodeName

        If Me.oDmInfo.Elmnts.Count > 0 Then
            ndItem = New TreeNode("全要素(" & Me.oDmInfo.Elmnts.Count & ")")

            TrView.Nodes.Add(ndItem)
            '全ての要素コード名
            For Each xcdNm In Me.oDmInfo.ElmCode

                If xcdNm.Count > 0 Then
                    Dim ndSubItem As New TreeNode(xcdNm.Name & "(" & xcdNm.Count & ")")
                    ndItem.Nodes.Add(ndSubItem)
                End If

            Next xcdNm

            ' Only the root is expanded, so the code nodes are visible right away.
            ndItem.Expand()

        End If
    End Sub

    ''' <summary>
    ''' Copies a node's checked state to its direct children. Each child change raises AfterCheck
    ''' again, so the change spreads down the whole subtree.
    ''' </summary>
    Private Sub CheckMark(ByRef inNodes As TreeNode)
        Try
            '子ノードのチェックを親ノードに合わせます。

            Dim oNodes As TreeNode

            For Each oNodes In inNodes.Nodes
                oNodes.Checked = oNodes.Parent.Checked
            Next oNodes


        Catch ex As Exception
            CdmlUtil.AcadEditor.WriteMessage("CheckMark:error!" & ex.Message & vbCrLf)
        End Try
    End Sub

    ''' <summary>
    ''' Linear search of one node level that compares the text before the first "(" with the code
    ''' name. For "A(12)", InStr gives 2 and Left(...,1) gives "A". The first match returns its
    ''' Checked state.
    ''' </summary>
    Private Function CHECK_TF(ByVal inNodeColl As TreeNodeCollection, ByVal LayName As String) As Boolean
        Try
            Dim oTree As TreeNode

            For Each oTree In inNodeColl
                ' A text with no "(" makes InStr return 0, and Left with -1 throws; the catch logs
                ' it and the function returns False.
                If Strings.Left(oTree.Text, InStr(oTree.Text, "(") - 1) = LayName Then
                    CHECK_TF = oTree.Checked
                    Exit Function
                Else
                    oTree = Nothing
                End If
            Next


        Catch ex As Exception
            CdmlUtil.AcadEditor.WriteMessage("frmDmTree:CHECK_TF:error!" & ex.Message & vbCrLf)
        End Try

        ' Reached when no node matched, so a code with no node in the tree, such as one with zero
        ' count, is never drawn.
        CHECK_TF = False
    End Function

    Private Sub TrView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TrView.AfterCheck
        CheckMark(e.Node)
    End Sub

    Private Sub TrView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TrView.AfterSelect

        With Me.TrView
            ' The context menu is offered only for nodes whose text starts with "図郭"; every other
            ' selection clears it.
            If Strings.Left(Me.TrView.SelectedNode.Text, 2) = "図郭" Then
                .ContextMenu = Me.CntMnu
            Else
                .ContextMenu = Nothing
            End If

        End With
    End Sub

    Private Sub btn設定_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmListView As New frmListView
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmListView)
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFileSingle.Click
        SelectDmfile()
    End Sub

    ''' <summary>
    ''' The dialog gets this same oDmInfo instance, so its ElmCode edits are what LoadSingleFile
    ''' carries into the second read.
    ''' </summary>
    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuOptLay.Click
        Dim frmListView As New frmListView


        If oDmInfo Is Nothing Then
            MsgBox("ファイルがロードされていません", MsgBoxStyle.Information, "DM読み込み")
            Exit Sub
        End If

        ' A shared instance, not a copy, so edits apply without a separate read-back step.
        frmListView.objInfo = oDmInfo
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmListView)
    End Sub

    Private Sub MenuItem3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Dim frmAboutDmLoader As New frmAboutDmLoader
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmAboutDmLoader)
    End Sub

    Private Sub MenuItem4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Dim dmOptDlg As New frmOption
        ' GetData runs however the dialog was closed, so whatever state the dialog holds is copied
        ' back into fDmOpt.
        dmOptDlg.SetData(fDmOpt)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(dmOptDlg)
        dmOptDlg.GetData(fDmOpt)
    End Sub

    Private Sub MnuOptFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuOptFolder.Click
        Dim foptdlg As New frmFolderOpt
        With foptdlg
            ' Presets the radio buttons from the current FolderExt before the dialog is shown.
            Select Case fDmOpt.FolderExt
                Case COptionDm.eFolderSelct.DmFile
                    .optDm.Checked = True
                Case COptionDm.eFolderSelct.DmfFile
                    .DmfRadio.Checked = True
                Case COptionDm.eFolderSelct.SIN
                    .optSin.Checked = True
                Case COptionDm.eFolderSelct.KihFile
                    .KihRadio.Checked = True
                Case COptionDm.eFolderSelct.ALL
                    .optAll.Checked = True
            End Select
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(foptdlg)

            ' Read back in a fixed order after the dialog closes, whichever way it closed. If
            ' several buttons were checked, the last one tested wins. If none is checked,
            ' FolderExt keeps its old value.
            If .optDm.Checked Then
                fDmOpt.FolderExt = COptionDm.eFolderSelct.DmFile
            End If
            If .DmfRadio.Checked Then
                fDmOpt.FolderExt = COptionDm.eFolderSelct.DmfFile
            End If
            If .optSin.Checked Then
                fDmOpt.FolderExt = COptionDm.eFolderSelct.SIN
            End If
            If .KihRadio.Checked Then
                fDmOpt.FolderExt = COptionDm.eFolderSelct.KihFile
            End If
            If .optAll.Checked Then
                fDmOpt.FolderExt = COptionDm.eFolderSelct.ALL
            End If

        End With


    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Closing does not release oDmInfo or fDmOpt here; the FormClosing handler below is empty.
        Me.Close()
    End Sub

    Private Sub frmDmTree_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

End Class
