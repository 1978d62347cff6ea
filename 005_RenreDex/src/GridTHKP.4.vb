' Written for the build: what GridTHKP (the project's cost summary) needs from its first-commit files and its callers
' and the first commit lacks: set-up (controls, column layout, table), the rows by index (Me(RowIndex)), Data,
' CoInChuKy, the filling from the project's template (MyCT.MauTHKP) under the title rows, RefreshMe (the summary's
' own calculation, ThietLapCacMucDefault_2i, then drawing), Draw through the shared mSheetDraw, and the editing its
' keys and menus call, through the shared cSheetEdit.
' Columns as the THKP export writes them (A..I): State, STT, KMCP (cost item), KyHieu (symbol), DienGiaiCongThuc,
' TyLe, ThanhTien (G, before tax: the cells its formulas name), ThueVAT (H), ThanhTienSauThue (I); then Nhom, Height,
' RowIndex, MoreInfo. Rows 0-2 hold the title lines, row 3 the column titles, the lines start at row 4.
Imports System.Windows.Forms
Imports MiraLio

Partial Public Class GridTHKP

    ''' <summary>
    ''' Kept off screen at (-200,-200) so it can hold keyboard focus for the sheet. Its KeyDown is
    ''' the sheet's key handler, and BeginEdit hands it to cSheetEdit together with the selected
    ''' cell's rectangle as the editing box.
    ''' </summary>
    Friend WithEvents txt_Focus As TextBox
    Private Edit As cSheetEdit
    ''' <summary>
    ''' Set only at the end of New. Draw and OnVisibleChanged do nothing before then, so a Resize or
    ''' Visible change raised while the controls are being added cannot draw or fill a half-built
    ''' sheet.
    ''' </summary>
    Private MeLoadOK As Boolean
    Friend DefaultRowHeight As Integer = 22
    ''' <summary>
    ''' The table's columns in order, so a column's position here is the index that the ColIndex_
    ''' fields and ColWidths use: ThanhTien 6, ThueVAT 7, ThanhTienSauThue 8.
    ''' </summary>
    Private Shared ReadOnly ColumnNames() As String = {"State", "STT", "KMCP", "KyHieu", "DienGiaiCongThuc", "TyLe", "ThanhTien",
        "ThueVAT", "ThanhTienSauThue", "Nhom", "Height", "RowIndex", "MoreInfo"}
    ''' <summary>
    ''' Header texts for the first nine columns only; the helper columns from Nhom on have no title
    ''' and get width 0.
    ''' </summary>
    Private Shared ReadOnly ColTitles() As String = {"", "STT", "Khoản mục chi phí", "Ký hiệu", "Cách tính", "Tỷ lệ",
        "Giá trị trước thuế", "Thuế GTGT", "Giá trị sau thuế"}

    Public Sub New()
        Pic_Main = New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        VScrollBar1 = New VScrollBar With {.Dock = DockStyle.Right}
        HScrollBar1 = New HScrollBar With {.Dock = DockStyle.Bottom}
        txt_Focus = New TextBox With {.Location = New Point(-200, -200), .Size = New Size(10, 10), .BorderStyle = BorderStyle.FixedSingle}
        Controls.Add(txt_Focus) : Controls.Add(Pic_Main) : Controls.Add(VScrollBar1) : Controls.Add(HScrollBar1)
        ' No ColIndex_ field is set for TyLe (5) or ThueVAT (7), so GetAlignment and Draw name
        ' those two columns by number.
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_KMCP = 2 : ColIndex_KyHieu = 3 : ColIndex_DienGiaiCongThuc = 4
        ColIndex_ThanhTien = 6 : ColIndex_ThanhTienSauThue = 8 : ColIndex_Nhom = 9 : ColIndex_RowIndex = 11 : ColIndex_MoreInfo = 12
        ColWidths = New Integer() {0, 40, 320, 70, 240, 60, 130, 110, 130, 0, 0, 0, 0}
        ' Heights of rows 0-3 above the lines. FillData copies them into the Height of the title
        ' rows and of the column-title row.
        RowHeights = New Integer() {30, 22, 22, 40}
        RowHeaderWidth = 30 : ColumnHeaderHeight = 20 : StartDataRow = 4 : StartRow = 0
        HeaderBackColor = AppMain.ColumnTitleBackColor
        HeaderGridPen = New Pen(Color.FromArgb(172, 168, 153))
        SheetView = New MiraLio.cSheetView With {.MyParent = Me}
        OKCells = New Hashtable
        HighLightKMCP_UntilSelect = New List(Of Integer)
        ' The table must exist before cSheetEdit is built, because the editor reads it through the
        ' getter below.
        DataClear()
        ' The editor gets a getter and a setter for _Data rather than the table itself, so it
        ' always works on the current table and can put another one in its place.
        Edit = New cSheetEdit(Function() _Data, Sub(t) _Data = t)
        ' The selection starts on the KMCP cell of the first line (row 4), not on a title row.
        RangeSelected = New MiraLio.WelroVan.Range(StartDataRow, ColIndex_KMCP, 1, 1)
        AddHandler txt_Focus.KeyDown, AddressOf txt_Focus_KeyDown
        MeLoadOK = True
    End Sub

    Private Sub DataClear()
        _Data = New DataTable("THKP")
        For Each c As String In ColumnNames
            ' Height and RowIndex are Integer so that RowIndex filters and sorts compare numbers
            ' (10 after 9); every other column holds text.
            _Data.Columns.Add(c, If(c = "Height" OrElse c = "RowIndex", GetType(Integer), GetType(String)))
        Next
        ' RowIndex as the primary key is what Item's Rows.Find looks up. Two rows with the same
        ' RowIndex would break the key, which is why row inserts and deletes renumber in a set
        ' order.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub

    ''' <summary>The row of the table with this RowIndex (Nothing for none).</summary>
    Default Friend ReadOnly Property Item(ByVal RowIndex As Integer) As DataRow
        Get
            Return _Data.Rows.Find(RowIndex)
        End Get
    End Property

    Friend ReadOnly Property Data() As DataTable
        Get
            Return _Data
        End Get
    End Property

    ''' <summary>Print the signatures under the summary (kept with the project, True until set).</summary>
    Friend Property CoInChuKy() As Boolean
        Get
            ' With no project open the switch reads True. A project that never stored the key also
            ' reads True, through the default given both to Item and to ToBool.
            If MyCT Is Nothing Then Return True
            Return BrameNix.Converts.ToBool(MyCT.Infos.Item("THKP.CoInChuKy", CStr(True), False), True)
        End Get
        Set(ByVal value As Boolean)
            ' Stored as the text "True" or "False", which the getter turns back into a Boolean
            ' with ToBool.
            MyCT.Infos.Item("THKP.CoInChuKy", "", True) = value.ToString
        End Set
    End Property

    Private ReadOnly Property RowCount() As Integer
        Get
            Return _Data.Rows.Count
        End Get
    End Property

    Private ReadOnly Property LastRowIndex() As Integer
        Get
            ' With no rows this gives 3, one below the first line row, so a caller adding after it
            ' lands at StartDataRow.
            If _Data.Rows.Count = 0 Then Return StartDataRow - 1
            Return CInt(_Data.Compute("MAX(RowIndex)", ""))
        End Get
    End Property

    ''' <summary>
    ''' The title lines (the summary's title, the project) and the column titles, then one row for each line of the
    ''' project's summary template (MyCT.MauTHKP), its formulas as the template has them.
    ''' </summary>
    Friend Function FillData() As Boolean
        ' The table is cleared before the project check, so with no project open the sheet is left
        ' empty and the call returns False.
        DataClear()
        If MyCT Is Nothing Then Return False
        ' The construction costs its lines name (#CPXDTruocThue ...), worked out from the items as they are now.
        GridTHCPXD.TinhCPXD()
        Dim Title As String = Zendaria.TelteTro.mTelteTro.TieuDeBang("GridTHKP")
        ' Fallback title used when the title table gives none for this sheet.
        If Title = "" Then Title = "BẢNG TỔNG HỢP KINH PHÍ"
        AddTitleRow(0, Title)
        AddTitleRow(1, BeginCTHeader & MyCT.TenCT)
        AddTitleRow(2, "")
        Dim h As DataRow = _Data.NewRow
        For c As Integer = 0 To ColTitles.Length - 1
            h(c) = ColTitles(c)
        Next
        ' Nhom "CH" marks the column-title row and "TH" (set by AddTitleRow) marks the title rows;
        ' lines get an empty Nhom.
        h("Nhom") = "CH" : h("Height") = RowHeights(3) : h("RowIndex") = 3
        _Data.Rows.Add(h)
        Dim Mau As Zendaria.cMauTHKP = MyCT.MauTHKP
        ' A project without a template, or with a template that has no lines, gets just the four
        ' header rows.
        If Mau IsNot Nothing AndAlso Mau.Lines IsNot Nothing Then
            For i As Integer = 0 To Mau.Lines.Length - 1
                Dim L As Zendaria.cMauTHKPHMLine = Mau.Lines(i)
                Dim r As DataRow = _Data.NewRow
                r("State") = L.State : r("STT") = L.STT : r("KMCP") = L.KMCP : r("KyHieu") = L.KyHieu
                r("DienGiaiCongThuc") = L.DienGiaiCongThuc : r("ThanhTien") = L.ThanhTien
                r("Nhom") = "" : r("Height") = L.Height : r("RowIndex") = StartDataRow + i : r("MoreInfo") = ""
                _Data.Rows.Add(r)
            Next
        End If
        ' Marks every freshly filled row as unchanged, so the rows read as loaded rather than
        ' edited.
        _Data.AcceptChanges()
        Return True
    End Function

    Private Sub AddTitleRow(ByVal RowIndex As Integer, ByVal Text As String)
        Dim r As DataRow = _Data.NewRow
        r("STT") = Text : r("Nhom") = "TH" : r("Height") = RowHeights(RowIndex) : r("RowIndex") = RowIndex
        _Data.Rows.Add(r)
    End Sub

    ''' <summary>Works the summary out again (ThietLapCacMucDefault_2i), then redraws it.</summary>
    Friend Sub RefreshMe()
        ' Fills first when the table is empty, so RefreshMe also works before any FillData call.
        If _Data.Rows.Count = 0 Then FillData()
        ThietLapCacMucDefault_2i()
        _Data.AcceptChanges()
        RefreshScrollMap()
        Draw()
    End Sub

    Private Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        ' Title and column-title rows (0-3) are centred whatever the column.
        If RowIndex < StartDataRow Then Return HorizontalAlignment.Center
        Select Case ColumnIndex
            Case ColIndex_STT, ColIndex_KyHieu, 5 : Return HorizontalAlignment.Center
            Case ColIndex_ThanhTien, 7, ColIndex_ThanhTienSauThue : Return HorizontalAlignment.Right
            Case Else : Return HorizontalAlignment.Left
        End Select
    End Function

    Friend Sub Draw()
        If Not MeLoadOK Then Exit Sub
        PicSize = Pic_Main.Size
        ' A picture no taller than the column-letter strip leaves no room for rows, so nothing is
        ' drawn.
        If PicSize.Width < 1 OrElse PicSize.Height <= ColumnHeaderHeight Then Exit Sub
        Dim img As Image = Pic_Main.Image
        BitmapUtil.GetGraphics(gr, img, PicSize)
        SheetView.RowHeaderWidth = RowHeaderWidth : SheetView.ColumnHeaderHeight = ColumnHeaderHeight
        SheetView.RowClear()
        DrawHeaders()
        mSheetDraw.DrawLetters(gr, SheetView, ColWidths, RowHeaderWidth, ColumnHeaderHeight, StartColumn, ColIndex_ThanhTienSauThue, PicSize.Width, Pic_Main.Font)
        ' The three amount columns (G, H, I), the same ones GetAlignment right-aligns, go to
        ' DrawRows in its last argument. The count it returns is kept in ViewDataRowCount.
        ViewDataRowCount = mSheetDraw.DrawRows(gr, SheetView, _Data, ColWidths, RowHeaderWidth, DefaultRowHeight, StartRow, StartColumn,
                                               ColIndex_ThanhTienSauThue, ColumnHeaderHeight, PicSize.Width, PicSize.Height, Pic_Main.Font,
                                               AddressOf GetAlignment, "", {ColIndex_ThanhTien, 7, ColIndex_ThanhTienSauThue})
        If RangeSelected IsNot Nothing AndAlso RangeSelected.RangeOK Then
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, False)
        End If
        Pic_Main.Image = img
        Pic_Main.Refresh()
    End Sub

#Region "Editing"
    Private Sub BeginEdit(ByVal ClearText As Boolean, ByVal SelectAll As Boolean)
        If RangeSelected Is Nothing Then Exit Sub
        _IsEditing = Edit.BeginEdit(txt_Focus, RangeSelected, GetRectangle(RangeSelected), ClearText, SelectAll)
        ' EditOnF2 is True only when editing began on the cell's own text, not on a cleared box.
        EditOnF2 = _IsEditing AndAlso Not ClearText
    End Sub

    Private Sub EndEdit()
        If Not _IsEditing Then Exit Sub
        _IsEditing = False
        ' Only an edit that Edit.EndEdit reports as taken marks the project changed and works the
        ' summary out again.
        If Edit.EndEdit(txt_Focus) Then
            AppMain.DA.Changed = True
            RefreshMe()
        End If
        txt_Focus.Focus()
    End Sub

    Private Sub CancelEdit()
        _IsEditing = False
        Edit.CancelEdit(txt_Focus)
        txt_Focus.Focus()
    End Sub

    Friend ReadOnly Property CanUndo() As Boolean
        Get
            Return Edit.CanUndo
        End Get
    End Property

    Friend ReadOnly Property CanRedo() As Boolean
        Get
            Return Edit.CanRedo
        End Get
    End Property

    ''' <summary>
    ''' Passing DrawWhenOK False lets a caller undo several steps and draw once at the end.
    ''' </summary>
    Friend Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        If Not Edit.Undo() Then Return False
        RefreshScrollMap()
        If DrawWhenOK Then Draw()
        Return True
    End Function

    Friend Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        If Not Edit.Redo() Then Return False
        RefreshScrollMap()
        If DrawWhenOK Then Draw()
        Return True
    End Function

    Friend Sub Copy()
        Edit.Copy(RangeSelected)
    End Sub

    Friend Sub Cut()
        Edit.Cut(RangeSelected)
        RefreshMe()
    End Sub

    Friend Sub Paste()
        If Edit.Paste(RangeSelected) Then AppMain.DA.Changed = True : RefreshMe()
    End Sub

    Friend Sub Bold()
        Edit.ToggleFontStyle(RangeSelected, FontStyle.Bold)
    End Sub

    Friend Sub Italic()
        Edit.ToggleFontStyle(RangeSelected, FontStyle.Italic)
    End Sub

    Friend Sub Underline()
        Edit.ToggleFontStyle(RangeSelected, FontStyle.Underline)
    End Sub

    ''' <summary>Inserts an empty line above the selected one (lines only, below the titles).</summary>
    Private Sub mnu_RowAdd_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Lines are only inserted at a line row; with the selection on rows 0-3 nothing happens.
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < StartDataRow Then Exit Sub
        Edit.SaveUndo()
        Dim At As Integer = RangeSelected.RowIndex
        ' Rows are renumbered from the bottom up so that no row takes a RowIndex still held by
        ' another. With lines at 4, 5 and 6 and At = 5, row 6 becomes 7 first, then 5 becomes 6,
        ' and the new row takes 5.
        For Each r As DataRow In _Data.Select("RowIndex>=" & At, "RowIndex DESC")
            r("RowIndex") = CInt(r("RowIndex")) + 1
        Next
        Dim n As DataRow = _Data.NewRow
        n("Nhom") = "" : n("Height") = 0 : n("RowIndex") = At : n("MoreInfo") = ""
        _Data.Rows.Add(n)
        AppMain.DA.Changed = True
        RefreshMe()
    End Sub

    ''' <summary>Deletes the selected lines (not the title rows) and closes the gap.</summary>
    Private Sub mnu_RowDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < StartDataRow Then Exit Sub
        Edit.SaveUndo()
        Dim At As Integer = RangeSelected.RowIndex, n As Integer = RangeSelected.RowCount
        ' With At = 5 and two rows selected, rows 5 and 6 are deleted.
        For Each r As DataRow In _Data.Select("(RowIndex>=" & At & ")AND(RowIndex<" & (At + n) & ")")
            r.Delete()
        Next
        ' The rows below then move up by n in ascending order, each into a slot already freed: 7
        ' becomes 5, then 8 becomes 6.
        For Each r As DataRow In _Data.Select("RowIndex>=" & (At + n), "RowIndex")
            r("RowIndex") = CInt(r("RowIndex")) - n
        Next
        ' Commits the deletions so the deleted rows leave the table before it is worked out again.
        _Data.AcceptChanges()
        AppMain.DA.Changed = True
        RefreshMe()
    End Sub

    Private Sub mnu_RowHide_Click(ByVal sender As Object, ByVal e As EventArgs)
        Edit.HideRows(RangeSelected, True)
        RefreshScrollMap() : Draw()
    End Sub

    Private Sub mnu_RowUnHide_Click(ByVal sender As Object, ByVal e As EventArgs)
        Edit.HideRows(RangeSelected, False)
        RefreshScrollMap() : Draw()
    End Sub

    Private Sub mnu_Clear_Click(ByVal sender As Object, ByVal e As EventArgs)
        Edit.Clear(RangeSelected)
        AppMain.DA.Changed = True
        RefreshMe()
    End Sub
#End Region

#Region "Mouse, scrolling"
    Private Sub Pic_Main_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Pic_Main.Resize
        Draw()
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDown
        If _IsEditing Then EndEdit()
        txt_Focus.Focus()
        Dim R As MiraLio.WelroVan.Range = GetRange(e.Location)
        If R.RowIndex < 0 OrElse R.ColumnIndex < 0 Then Exit Sub
        RaiseEvent BeforeRangeSelectionChanged()
        RangeSelected = R
        Draw()
        ' Me(R.RowIndex) is the row at that index, found through Item.
        RaiseEvent RangeSelectionChanged(R.RowCount & "R x " & R.ColumnCount & "C", Me(R.RowIndex), R.ColumnIndex)
    End Sub

    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        BeginEdit(False, False)
    End Sub

    Private Sub Pic_Main_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseWheel, txt_Focus.MouseWheel
        If Not VScrollBar1.Enabled Then Exit Sub
        ' One wheel notch (Delta 120) moves three positions, for example from 10 up to 7 or down
        ' to 13, kept within 0..Maximum.
        Dim p As Integer = VScrollBar1.Value - e.Delta \ 40
        VScrollBar1.Value = Math.Min(Math.Max(0, p), VScrollBar1.Maximum)
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged
        ' The lock flags are set while the scroll maps are rebuilt, so a change of Maximum does
        ' not redraw using a stale map.
        If Lock_VScrollBar1_ValueChanged OrElse SheetView.VScrollMapLength = 0 Then Exit Sub
        ' The map turns the bar's position into the row that is drawn first.
        StartRow = SheetView.VScrollMap(VScrollBar1.Value)
        Draw()
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HScrollBar1.ValueChanged
        If Lock_HScrollBar1_ValueChanged OrElse SheetView.HScrollMapLength = 0 Then Exit Sub
        StartColumn = SheetView.HScrollMap(HScrollBar1.Value)
        Draw()
    End Sub

    ''' <summary>Fills and works out the summary when it comes into view.</summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        ' Rebuilds the table from the template and works it out again each time the sheet comes
        ' into view, but only once it is loaded, after start-up, and with a project open.
        If Visible AndAlso MeLoadOK AndAlso StartUpOK AndAlso MyCT IsNot Nothing Then
            FillData()
            RefreshMe()
        End If
    End Sub
#End Region
End Class
