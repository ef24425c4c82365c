' Edits a CdmInfo's element-code table and layer mode. On first activation it fills the list with
' one row per ElmCode entry (code, name, layer) and checks the radio button matching LayerMode. It
' also fills a layer combo with the active drawing's layer names. Double-clicking a row floats
' that combo over it, and picking a layer writes into the row's layer column. On closing, the rows
' and radio state are written back into the same objInfo, so the caller must set objInfo before
' showing the form and read it after.
Imports System.Windows.Forms.ListView
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Common
Public Class frmListView
    ''' <summary>
    ''' Shared with the caller. It is read on first activation and overwritten on closing.
    ''' </summary>
    Public objInfo As CdmInfo
    Private listLoaded As Boolean

    ''' <summary>
    ''' AutoCAD errors caught in each handler are reported on the active document's command line
    ''' through this editor.
    ''' </summary>
    Private Shared ReadOnly Property AcadEditor As Editor
        Get
            Return Core.Application.DocumentManager.MdiActiveDocument.Editor
        End Get
    End Property

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' Fixed start size, set after the designer so it wins over the designer's value.
        Me.Size = New Size(274, 352)
        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        Dim SelItems As ListView.SelectedListViewItemCollection = sender.SelectedItems
        Dim objItems As ListViewItem
        Try
            ' Hiding the combo on every selection change keeps it from staying over a row it no
            ' longer belongs to.
            cmbLayList.Visible = False
            If SelItems.Count > 0 Then
                objItems = SelItems.Item(0)
                ' Column 2 holds the layer name added in the Activated handler, so the combo
                ' starts on the row's current layer.
                cmbLayList.Text = objItems.SubItems(2).Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            AcadEditor.WriteMessage("frmListView ListView1_SelectedIndexChanged:error!" & ex.Message & vbCrLf)
        End Try
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        Dim SelItems As ListView.SelectedListViewItemCollection = sender.SelectedItems
        Dim objItems As ListViewItem = SelItems.Item(0)
        Dim P As Point = Nothing
        P.X = 0
        Try
            P.X = ListView1.Left
            ' Row placement assumes 14-pixel rows plus a header offset. For example, index 0 gives
            ' Top + 2*14 + 8 = Top + 36, and index 3 gives Top + 78.
            P.Y = ListView1.Top + (objItems.Index + 2) * 14 + 8
            cmbLayList.Location = P


            cmbLayList.Visible = True


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            AcadEditor.WriteMessage("frmListView frmListView_DoubleClick:error!" & ex.Message & vbCrLf)
        End Try
    End Sub

    Private Sub frmListView_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Dim o_Stinfo As CdmInfo.StElmCodeName
        Dim oItems As ListViewItem
        Dim objs As ListView.ListViewItemCollection

        If listLoaded Then Exit Sub
        listLoaded = True
        Try

            objs = ListView1.Items
            ' Activated fires on every refocus, but the list is built from objInfo on the first
            ' activation only, so edits made since are kept.
            objs.Clear()

            For Each o_Stinfo In objInfo.ElmCode
                oItems = New ListViewItem(o_Stinfo.Code)

                oItems.SubItems.Add(o_Stinfo.Name)
                oItems.SubItems.Add(o_Stinfo.LayerName)
                objs.Add(oItems)
            Next
            objs = Nothing
            ' A LayerMode of 0 checks rgpKind and 1 checks rgpLayerList. Any other value checks
            ' PstdModeRadio, which the Closing handler writes back as 2.
            If objInfo.LayerMode = 0 Then
                rgpKind.Checked = True
                rgpLayerList.Checked = False
                PstdModeRadio.Checked = False
            ElseIf objInfo.LayerMode = 1 Then
                rgpKind.Checked = False
                rgpLayerList.Checked = True
                PstdModeRadio.Checked = False
            Else
                rgpKind.Checked = False
                rgpLayerList.Checked = False
                PstdModeRadio.Checked = True
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            AcadEditor.WriteMessage("frmListView frmListView_Activated1:error!" & ex.Message & vbCrLf)
        End Try


        Try

            ' This runs once because of the listLoaded guard. A second call would append every
            ' layer name again.
            initLayerListCombo(cmbLayList)

            If ListView1.TopItem IsNot Nothing Then
                cmbLayList.Text = ListView1.TopItem.SubItems.Item(2).Text
            End If
            cmbLayList.MaxDropDownItems = 30

            cmbLayList.Visible = False
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            AcadEditor.WriteMessage("frmListView frmListView_Activated2:error!" & ex.Message & vbCrLf)
        End Try
    End Sub

    Private Sub initLayerListCombo(ByRef cmbLayLst As System.Windows.Forms.ComboBox)
        Dim acDB As Database = Core.Application.DocumentManager.MdiActiveDocument.Database

        Using objTrans As Transaction = acDB.TransactionManager.StartTransaction()

            Try
                ' レイヤテーブルを開く
                Dim acLyrTbl As LayerTable
                ' The transaction only reads the layer table. Committing it just ends the
                ' transaction without changes.
                acLyrTbl = objTrans.GetObject(acDB.LayerTableId, OpenMode.ForRead)

                ' レイヤテーブルのレコードまで来た
                Dim objLyrId As ObjectId
                Dim objLyrTblRcd As LayerTableRecord

                For Each objLyrId In acLyrTbl
                    objLyrTblRcd = objTrans.GetObject(objLyrId, OpenMode.ForRead)
                    cmbLayLst.Items.Add(objLyrTblRcd.Name)
                Next

                objTrans.Commit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                AcadEditor.WriteMessage("frmListView initLayerListCombo:error!" & ex.Message & vbCrLf)
            End Try
        End Using


    End Sub

    Private Sub cmbLayList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLayList.SelectedIndexChanged
        Dim cmbLayLst As System.Windows.Forms.ComboBox = sender

        Try
            ' Column 2 of the selected row receives the chosen layer. That row is the one that was
            ' double-clicked to show the combo.
            ListView1.SelectedItems.Item(0).SubItems.Item(2).Text = cmbLayLst.Text

            cmbLayList.Visible = False

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            AcadEditor.WriteMessage("frmListView cmbLayList_SelectedIndexChanged:error!" & ex.Message & vbCrLf)
        End Try

    End Sub

    Private Sub ListView1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.Resize


    End Sub

    Private Sub frmListView_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim objIte As ListViewItem
        Dim ElmColl As New Collection
        Dim st As CdmInfo.StElmCodeName
        Try

            ' Rebuilds ElmCode from scratch, so rows appear in list order. The Name is used as the
            ' collection key, and a duplicate Name makes Add raise an exception.
            For Each objIte In ListView1.Items
                st.Code = CdmlUtil.TryStrToInt(objIte.Text)
                st.Name = objIte.SubItems(1).Text
                st.LayerName = objIte.SubItems(2).Text
                ElmColl.Add(st, st.Name)
            Next
            objInfo.ElmCode = ElmColl
            ' The inverse of the mapping in Activated: rgpKind gives 0, rgpLayerList gives 1, and
            ' anything else gives 2.
            If rgpKind.Checked Then
                objInfo.LayerMode = 0
            ElseIf rgpLayerList.Checked Then
                objInfo.LayerMode = 1
            Else
                objInfo.LayerMode = 2
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            AcadEditor.WriteMessage("frmListView frmListView_Closing:error!" & ex.Message & vbCrLf)
        End Try

    End Sub
End Class
