''' <summary>
''' Shows and hides the pages of one TabControl by keeping every page present at construction, each
''' with a visibility flag. Each change clears the control and re-adds only the visible pages, so
''' indexes always mean construction order. Pages added to the control later are dropped at the next
''' change.
''' </summary>
Public Class TabPageManager

    Private _tabPageInfos As TabPageInfo() = Nothing
    Private _tabControl As TabControl = Nothing

    'タブページの表示・非表示を管理する
    Public Sub New(crl As TabControl)
        _tabControl = crl
        ' The upper bound is Count - 1, which gives one entry per page; a control with no pages
        ' gives an empty array.
        _tabPageInfos = New TabPageInfo(_tabControl.TabPages.Count - 1) {}
        Dim i As Integer
        For i = 0 To _tabControl.TabPages.Count - 1
            _tabPageInfos(i) = New TabPageInfo(_tabControl.TabPages(i), True)
        Next
    End Sub

    'タブページの表示・非表示を切り替える
    Public Sub ChangeTabPageVisible(index As Integer, v As Boolean)
        ' An index beyond the construction-time page count throws; a request that matches the
        ' current state returns before any layout work.
        If _tabPageInfos(index).Visible = v Then
            Return
        End If

        _tabPageInfos(index).Visible = v
        _tabControl.SuspendLayout()
        ' Pages are re-added in construction order, so a page shown again returns to its old
        ' position; the page that was selected is selected again.
        Dim SelectedPage As TabPage = _tabControl.SelectedTab
        _tabControl.TabPages.Clear()
        Dim i As Integer
        For i = 0 To _tabPageInfos.Length - 1
            If _tabPageInfos(i).Visible Then
                _tabControl.TabPages.Add(_tabPageInfos(i).TabPage)
            End If
        Next
        _tabControl.SelectedTab = SelectedPage
        _tabControl.ResumeLayout()
    End Sub

    Private Class TabPageInfo
        Public TabPage As System.Windows.Forms.TabPage
        Public Visible As Boolean

        Public Sub New(page As System.Windows.Forms.TabPage, v As Boolean)
            TabPage = page
            Visible = v
        End Sub
    End Class

End Class
