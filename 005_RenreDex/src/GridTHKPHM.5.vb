' Written for the build: what GridTHKPHM (an item's cost summary) needs from its first-commit files, its callers
' (uTHKPHM, cChietTinhTheoTHKPHM, the item editor) and EVENTS.md and the first commit lacks: set-up, the header
' ranges, Draw (the shared mSheetDraw draws the lines), GetRange of a point, RefreshMe (the lines worked out from
' the item's totals, the template's coefficients and each other), scrolling, and the handlers of its menu, mouse and
' keys, editing through the shared cSheetEdit.
' Columns (DataClear): State, STT, KMCP, KyHieu, DienGiaiCongThuc, ThanhTien (F: the cells its formulas name),
' CongThuc, Height, RowIndex, MoreInfo. Rows 0-2 are the titles, 3-4 the column titles, the lines start at row 5.
Imports System.Windows.Forms
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports RenreDex.Zendaria.CalcFormula.CalcFormula

Partial Public Class GridTHKPHM

    Private components As System.ComponentModel.IContainer
    Private Edit As cSheetEdit
    Private MeLoadOK As Boolean
    ''' <summary>
    ''' Sizes in pixels: the row-header strip on the left, the column-letter strip on top, and the
    ''' height handed to DrawRows as DefaultRowHeight.
    ''' </summary>
    Friend RowHeaderWidth As Integer = 30, ColumnHeaderHeight As Integer = 20, DefaultRowHeight As Integer = 22
    ''' <summary>
    ''' Column positions in the table built by DataClear. ColIndex_ThanhTien (5) is set in New and
    ''' is also the last column drawn.
    ''' </summary>
    Friend ColIndex_KMCP As Integer = 2, ColIndex_KyHieu As Integer = 3, ColIndex_DienGiaiCongThuc As Integer = 4, ColIndex_MoreInfo As Integer = 9
    ''' <summary>
    ''' The number of line rows the last Draw painted, as mSheetDraw.DrawRows returns it.
    ''' </summary>
    Friend ViewDataRowCount As Integer
    Private PicSize As Size
    ''' <summary>
    ''' One title for each column 0..ColIndex_ThanhTien. InitHeaderRanges indexes this by column, so
    ''' its length must stay ColIndex_ThanhTien + 1.
    ''' </summary>
    Private Shared ReadOnly ColTitles() As String = {"", "STT", "Khoản mục chi phí", "Ký hiệu", "Cách tính", "Thành tiền"}

    Public Sub New()
        InitializeComponent()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_ThanhTien = 5
        ColWidths = New Integer() {0, 40, 320, 70, 260, 130, 0, 0, 0, 0}
        RowHeights = New Integer() {30, 22, 22, 22, 22}
        ' StartRow begins at the first line because _Draw draws rows 0-4 separately, and DrawRows
        ' is never started above row 5.
        StartDataRow = 5 : StartRow = StartDataRow : StartColumn = 0
        SheetView = New cSheetView With {.MyParent = Me}
        ' Six column-title ranges, indices 0-5, one for each drawn column, which InitHeaderRanges
        ' fills.
        ReDim rTieuDeCot(ColIndex_ThanhTien)
        DataClear()
        ' Same wiring as the project summary: the editor reads and replaces _Data through these
        ' two delegates.
        Edit = New cSheetEdit(Function() _Data, Sub(t) _Data = t)
        RangeSelected = New Range(StartDataRow, ColIndex_KMCP, 1, 1)
        MeLoadOK = True
    End Sub

    ''' <summary>The width of a column (as Me(i)).</summary>
    Friend ReadOnly Property Item(ByVal index As Integer) As Integer
        Get
            Return ColWidth(index)
        End Get
    End Property

    ''' <summary>
    ''' Fills the sheet from the item's template once it is shown, its lines worked out (RefreshMe). The panel's template
    ''' list, which both read, is filled first (a control loads before the panel around it).
    ''' </summary>
    Friend Sub GridTHKPHM_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Nothing is filled before start-up has finished or while no item is current.
        If Not StartUpOK OrElse AppMain.CurentHM Is Nothing Then Exit Sub
        If _MyParent IsNot Nothing Then _MyParent.uTHKPHM_Load(_MyParent, e)
        RefreshMe()
        DSMau2ContextMenu(mnu_MauChon)
    End Sub

#Region "Calculation"
    ''' <summary>Works the lines out again (see TinhToan), then redraws the sheet.</summary>
    Friend Sub RefreshMe()
        If AppMain.CurentHM Is Nothing Then Exit Sub
        ' Fills from the template only when there is no table or it is empty; a filled table is
        ' worked out as it stands, with its edits.
        If _Data Is Nothing OrElse _Data.Rows.Count = 0 Then FillDataFromMau()
        ' Checked again after filling, so a fill that produced no table stops here.
        If _Data Is Nothing Then Exit Sub
        TinhToan()
        RefreshScrollMap()
        Draw()
    End Sub

    ''' <summary>
    ''' Each line's amount (ThanhTien) from its formula, over the template's coefficients (hsCPC ...), the item's totals
    ''' (ThayThamChieuHM), the symbols (KyHieu) and cells (F..) of lines already worked out and the interpolated
    ''' rates; passes repeat while lines get worked out. A line whose formula can't be worked out keeps it. The item
    ''' keeps the totals its lines give (T direct cost, G before tax, GTGT its tax, Gxdlt temporary works), which the
    ''' project's summaries and the overhead rate's interpolation read.
    ''' </summary>
    Private Sub TinhToan()
        ' Works on the sheet's own table, so the amounts written back land in the rows shown, and
        ' the current item's totals are set from them.
        TinhToan(_Data, MauTHKPHM(True), AppMain.CurentHM)
    End Sub

    ''' <summary>
    ''' An item's cost summary worked out off screen (the project's summaries read every item's): its template's lines
    ''' laid in from row 5, as FillDataFromMau lays them, then worked out as the sheet works them out, over the item's
    ''' materials, labour and machines as its quantities give them now (CTVT built again, as AppMain.TaoCTVT does).
    ''' </summary>
    Friend Shared Sub TinhToan(ByVal HM As Zendaria.ZendariaData.cGiaiDoan)
        Dim Mau As Zendaria.cMauTHKPHM = HM.MauTHKPHM(True)
        ' With no template, or a template with no lines, the item's totals stay as they were.
        If Mau Is Nothing OrElse Mau.Lines Is Nothing Then Exit Sub
        HM.CTVT = Nothing
        Dim t As New DataTable
        ' Only the three columns the calculation reads: the symbol, the amount or formula, and the
        ' row index.
        t.Columns.Add("KyHieu", GetType(String)) : t.Columns.Add("ThanhTien", GetType(String)) : t.Columns.Add("RowIndex", GetType(Integer))
        For i As Integer = 0 To Mau.Lines.Length - 1
            ' Rows are numbered from 5, as on the sheet, so a formula naming F6 finds the first
            ' template line here too.
            t.Rows.Add(Mau.Lines(i).KyHieu, Mau.Lines(i).ThanhTien, 5 + i)
        Next
        TinhToan(t, Mau, HM)
    End Sub

    Private Shared Sub TinhToan(ByVal Data As DataTable, ByVal Mau As Zendaria.cMauTHKPHM, ByVal HM As Zendaria.ZendariaData.cGiaiDoan)
        ' htbOK maps names (template coefficients first, then line symbols) to values. OKCells
        ' maps cell names such as F6 to the amounts of lines already worked out.
        Dim htbOK As New Hashtable, OKCells As New Hashtable
        If Mau IsNot Nothing AndAlso Mau.HeSo IsNot Nothing Then
            For Each k As String In Mau.HeSo.Keys
                ' Only the part before the first "Æ" of a coefficient is evaluated. A coefficient
                ' that does not come out numeric is left out, and of two equal keys the first
                ' wins.
                Dim v As Object = mMath.TinhBieuThuc(FormulaRepair(Split(CStr(Mau.HeSo(k)), "Æ")(0)), False)
                If IsNumeric(v) AndAlso Not htbOK.ContainsKey(k) Then htbOK.Add(k, CDbl(v))
            Next
        End If
        Dim Todo As New List(Of DataRow)
        ' Only rows from 5 on (the lines) are taken, in RowIndex order, so title and column-title
        ' rows are never worked out.
        For Each DR As DataRow In Data.Select("RowIndex>=5", "RowIndex")
            ' The cell text is parsed into a Range so a formula can be told apart from a plain
            ' value.
            Dim r As New Range(1, 1, BrameNix.Converts.ToStr(DR("ThanhTien"), ""))
            If r.Formula = "" Then
                ' A line holding a plain number counts as known at once; an empty or non-numeric
                ' value is neither known nor queued.
                If BrameNix.Converts.ToStr(r.Value, "") <> "" AndAlso IsNumeric(r.Value) Then KnowLine(DR, CDbl(r.Value), htbOK, OKCells)
            Else
                Todo.Add(DR)
            End If
        Next
        ' Each pass goes over the lines still waiting. A pass that works none out ends the loop,
        ' so lines that can never be resolved keep their formulas instead of looping forever. A
        ' line worked out in one pass is available, by its symbol and its F cell, to every formula
        ' after it in that pass and in the next.
        Dim Found As Boolean = True
        Do While Found AndAlso Todo.Count > 0
            Found = False
            For Each DR As DataRow In Todo.ToArray
                Dim r As New Range(1, 1, BrameNix.Converts.ToStr(DR("ThanhTien"), ""))
                Dim f As String = r.Formula.TrimStart("="c)
                f = ThayThamChieuHM(f, HM)
                Dim t As String = oCellLone(f)
                ' While oCellLone still yields a piece of the formula, that piece is turned into a
                ' rate from the known values and written back as a percentage with three decimals.
                ' A piece that gives no number stops this loop and stays in the formula.
                Do While t <> ""
                    Dim rate As Object = Calc_HamNoiSuy(t, htbOK)
                    If rate Is Nothing OrElse Not IsNumeric(rate) Then Exit Do
                    f = f.Replace(t, BrameNix.Converts.ToPercentStr(CDbl(rate), 3, True))
                    t = oCellLone(f)
                Loop
                ' "SUM(" is looked for without regard to case, and FormulaReplaceSUM rewrites it
                ' before the known names are put in.
                If f.ToUpper.Contains("SUM(") Then f = FormulaReplaceSUM(f)
                ' Known symbols are put in first, then known cells.
                f = ThayBienOKCells(ThayBienOKKyHieu(f, htbOK), OKCells)
                Dim v As Object = mMath.TinhBieuThuc(FormulaRepair(f), False)
                If v IsNot Nothing AndAlso IsNumeric(v) Then
                    ' The worked value is written back into the row through the Range's ToStrX,
                    ' and the line then becomes known under its symbol and its cell.
                    r.Value = CDbl(v)
                    DR("ThanhTien") = r.ToStrX
                    KnowLine(DR, CDbl(v), htbOK, OKCells)
                    Todo.Remove(DR)
                    Found = True
                End If
            Next
        Loop
        Data.AcceptChanges()
        ' With no item, or an empty table, the item's totals are not touched.
        If HM Is Nothing OrElse Data.Rows.Count = 0 Then Exit Sub
        ' A total whose symbol no line or coefficient gives reads 0, so a template without a Gxdlt
        ' line gives no temporary works.
        Dim G As Func(Of String, Double) = Function(k) If(htbOK.ContainsKey(k), CDbl(htbOK(k)), 0)
        HM.ChiPhiTrucTiep = G("T") : HM.GiaTriXDTruocThue = G("G") : HM.GiaTriThueVAT = G("GTGT")
        ' After-tax is G plus its tax: G 1,000,000 and GTGT 100,000 give 1,100,000.
        HM.GiaTriXDSauThue = G("G") + G("GTGT") : HM.GiaTriXDLanTrai = G("Gxdlt")
    End Sub

    Private Shared Sub KnowLine(ByVal DR As DataRow, ByVal Value As Double, ByVal htbOK As Hashtable, ByVal OKCells As Hashtable)
        ' The symbol is read through a Range and trimmed, so " T " and "T" are the same key. An
        ' empty symbol registers only the cell.
        Dim k As String = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(DR("KyHieu"), "")).Value, "").Trim
        ' The first value for a name wins, so a line with the same symbol does not overwrite a
        ' template coefficient.
        If k <> "" AndAlso Not htbOK.ContainsKey(k) Then htbOK.Add(k, Value)
        ' Cell names are one-based as in a spreadsheet: RowIndex 5 is F6 and RowIndex 12 is F13.
        Dim cell As String = "F" & (CInt(DR("RowIndex")) + 1)
        If Not OKCells.ContainsKey(cell) Then OKCells.Add(cell, Value)
    End Sub
#End Region

#Region "Drawing"
    ''' <summary>The title ranges (rows 0-2) and the column titles (rows 3-4) from StartColumn on.</summary>
    Private Sub InitHeaderRanges()
        If AppMain.CurentHM Is Nothing OrElse MyCT Is Nothing Then Exit Sub
        Dim dx As Integer = RowHeaderWidth
        Dim w As Integer = 0
        ' Sums only the visible columns, so with StartColumn 2 the titles span 320 + 70 + 260 +
        ' 130 = 780 pixels.
        For c As Integer = StartColumn To ColIndex_ThanhTien
            w += ColWidths(c)
        Next
        Dim Title As String = Zendaria.TelteTro.mTelteTro.TieuDeBang("GridTHKPHM")
        ' Fallback title used when the title table gives none for this sheet.
        If Title = "" Then Title = "BẢNG TỔNG HỢP KINH PHÍ HẠNG MỤC"
        Dim dy As Integer = ColumnHeaderHeight
        ' Each title spans the six columns 0..5, starting after the row-header strip, and the
        ' three titles stack downward from below the letter strip.
        rTieuDeBang = New Range(0, 0, 1, ColIndex_ThanhTien + 1, dx, dy, w, RowHeights(0), Title, "", TieuDeBangFont, StrFormatBottomCenter)
        dy += RowHeights(0)
        rTenCongTrinh = New Range(1, 0, 1, ColIndex_ThanhTien + 1, dx, dy, w, RowHeights(1), BeginCTHeader & MyCT.TenCT, "", TenCongTrinhFont, StrFormatMiddleLeft)
        dy += RowHeights(1)
        rTenHangMuc = New Range(2, 0, 1, ColIndex_ThanhTien + 1, dx, dy, w, RowHeights(2), BeginHMHeader & AppMain.CurentHM.TenHM, "", TenHMFont, StrFormatMiddleLeft)
        dy += RowHeights(2)
        Dim x As Integer = RowHeaderWidth
        For i As Integer = 0 To ColIndex_ThanhTien
            ' Columns scrolled off to the left get width 0, and _Draw skips them.
            Dim cw As Integer = If(i >= StartColumn, ColWidths(i), 0)
            ' Each column title covers rows 3 and 4, so it is 22 + 22 = 44 pixels high.
            rTieuDeCot(i) = New Range(3, i, 2, 1, x, dy, cw, RowHeights(3) + RowHeights(4), ColTitles(i), "", TieuDeCotFont, StrFormatMiddleCenter)
            x += cw
        Next
    End Sub

    Private Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        Select Case ColumnIndex
            Case ColIndex_STT, ColIndex_KyHieu : Return HorizontalAlignment.Center
            Case ColIndex_ThanhTien : Return HorizontalAlignment.Right
            Case Else : Return HorizontalAlignment.Left
        End Select
    End Function

    Friend Sub Draw()
        _Draw()
    End Sub

    ''' <summary>Paints the titles, the column titles, the letters and the lines, and registers every row drawn.</summary>
    Private Sub _Draw()
        ' InitHeaderRanges reads both the current item and the project, so drawing waits for both.
        If Not MeLoadOK OrElse AppMain.CurentHM Is Nothing OrElse MyCT Is Nothing Then Exit Sub
        PicSize = Pic_Main.Size
        If PicSize.Width < 1 OrElse PicSize.Height <= ColumnHeaderHeight Then Exit Sub
        Dim img As Image = Pic_Main.Image
        BitmapUtil.GetGraphics(gr, img, PicSize)
        SheetView.RowHeaderWidth = RowHeaderWidth : SheetView.ColumnHeaderHeight = ColumnHeaderHeight
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        SheetView.RowClear()
        ' The header ranges are rebuilt on every draw, since their widths follow StartColumn.
        InitHeaderRanges()
        Using HeaderBrush As New SolidBrush(SheetView.HeaderBackColor)
            gr.FillRectangle(HeaderBrush, 0, 0, RowHeaderWidth, PicSize.Height)
        End Using
        Dim top As Integer = ColumnHeaderHeight
        Dim Titles() As Range = {rTieuDeBang, rTenCongTrinh, rTenHangMuc}
        ' Each title row is drawn and then registered with SheetView.RowAdd with its rectangle;
        ' rows 3 and 4 are registered the same way below.
        For r As Integer = 0 To 2
            Titles(r).Draw(gr, False)
            SheetView.ReDrawRowHeaderCell(gr, r, top, RowHeaderWidth, Titles(r).Height)
            SheetView.RowAdd(r, Titles(r).Rectangle)
            top += Titles(r).Height
        Next
        For i As Integer = 0 To ColIndex_ThanhTien
            If rTieuDeCot(i).Width <= 0 Then Continue For
            gr.FillRectangle(SheetView.ColumnTitleBGBrush, rTieuDeCot(i).Rectangle)
            rTieuDeCot(i).Draw(gr, False)
            gr.DrawRectangle(Pens.Gray, rTieuDeCot(i).Rectangle)
        Next
        ' Rows 3 and 4 share the column titles but are registered one by one, each with its own
        ' height.
        For r As Integer = 3 To 4
            SheetView.ReDrawRowHeaderCell(gr, r, top, RowHeaderWidth, RowHeights(r))
            SheetView.RowAdd(r, New Rectangle(RowHeaderWidth, top, rTieuDeBang.Width, RowHeights(r)))
            top += RowHeights(r)
        Next
        mSheetDraw.DrawLetters(gr, SheetView, ColWidths, RowHeaderWidth, ColumnHeaderHeight, StartColumn, ColIndex_ThanhTien, PicSize.Width, Pic_Main.Font)
        If _Data IsNot Nothing Then
            ' Lines start below the headers, which with the default heights is at 20 + 30 + 22 +
            ' 22 + 22 + 22 = 138 pixels, and never above row 5, whatever StartRow is.
            ViewDataRowCount = mSheetDraw.DrawRows(gr, SheetView, _Data, ColWidths, RowHeaderWidth, DefaultRowHeight,
                                                   Math.Max(StartRow, StartDataRow), StartColumn, ColIndex_ThanhTien, top,
                                                   PicSize.Width, PicSize.Height, Pic_Main.Font, AddressOf GetAlignment, "", {ColIndex_ThanhTien})
        End If
        If RangeSelected IsNot Nothing AndAlso RangeSelected.RangeOK Then
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, False)
        End If
        Pic_Main.Image = img
        Pic_Main.Refresh()
    End Sub

    Private Sub RefreshScrollMap()
        If _Data Is Nothing OrElse _Data.Rows.Count = 0 Then Exit Sub
        ' The vertical map is built from the rows sorted by RowIndex.
        SheetView.MakeVScrollMap(_Data.Select("", "RowIndex"))
        Lock_VScrollBar1_ValueChanged = True
        ' Maximum is kept at least 1, and a map with a single position disables the bar.
        VScrollBar1.Maximum = Math.Max(1, SheetView.VScrollMapLength - 1)
        VScrollBar1.Enabled = SheetView.VScrollMapLength > 1
        Lock_VScrollBar1_ValueChanged = False
        SheetView.MakeHScrollMap(ColWidths)
        Lock_HScrollBar1_ValueChanged = True
        HScrollBar1.Maximum = Math.Max(1, SheetView.HScrollMapLength - 1)
        HScrollBar1.Enabled = SheetView.HScrollMapLength > 1
        Lock_HScrollBar1_ValueChanged = False
    End Sub

    ''' <summary>The cell under a point (a title row takes its whole width).</summary>
    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        Dim R As New Range(-1, -1, 1, 1)
        R.RowIndex = SheetView.GetRowIndexFromY(p.Y, CInt(Moving))
        ' A point on a title or column-title row selects from STT to ThanhTien, 5 columns (1..5),
        ' so the whole row is taken.
        If R.RowIndex >= 0 AndAlso R.RowIndex < StartDataRow Then
            R.ColumnIndex = ColIndex_STT
            R.ColumnCount = ColIndex_ThanhTien - ColIndex_STT + 1
        Else
            R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, CInt(Moving))
        End If
        R.Rectangle = GetRectangle(R)
        Return R
    End Function
#End Region

#Region "Handlers"
    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        ' Cut, Clear, Paste and the row commands are offered only while a line is selected.
        Dim HasRow As Boolean = RangeSelected IsNot Nothing AndAlso RangeSelected.RowIndex >= StartDataRow
        mnu_Cut.Enabled = HasRow : mnu_Clear.Enabled = HasRow : mnu_Paste.Enabled = HasRow
        mnu_RowDelete.Enabled = HasRow : mnu_RowHide.Enabled = HasRow : mnu_RowUnHide.Enabled = HasRow
        mnu_CoInChuKy.Checked = CoInChuKy
        DSMau2ContextMenu(mnu_MauChon)
        ' The project's items under "take the cost coefficients from item ...", each with its index in Tag as
        ' mnu_LayHSCPTuHMKhac_DropDownItemClicked reads it (the designer leaves one placeholder there).
        mnu_LayHSCPTuHMKhac.DropDownItems.Clear()
        For I As Integer = 0 To AppMain.MyCT.HangMucs.Count - 1
            Dim Item As ToolStripItem = mnu_LayHSCPTuHMKhac.DropDownItems.Add(AppMain.MyCT.HangMucs(I).TenHM)
            Item.Tag = I
            ' The item being edited is listed but disabled.
            Item.Enabled = I <> AppMain.HMIndex
        Next
    End Sub

    Private Sub Pic_Main_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Pic_Main.Resize
        Draw()
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDown
        If _IsEditing Then EndEdit()
        txt_Focus.Focus()
        Dim R As Range = GetRange(e.Location)
        If R.RowIndex < 0 OrElse R.ColumnIndex < 0 Then Exit Sub
        RaiseEvent BeforeRangeSelectionChanged()
        ' Shift with the left button extends the current selection to the clicked cell.
        If e.Button = MouseButtons.Left AndAlso My.Computer.Keyboard.ShiftKeyDown AndAlso RangeSelected IsNot Nothing Then R = GetRange(RangeSelected, R)
        RangeSelected = R
        Draw()
        RaiseEvent RangeSelectionChanged(R.RowCount & "R x " & R.ColumnCount & "C", DataRow(R.RowIndex), R.ColumnIndex)
    End Sub

    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseMove
        If e.Button <> MouseButtons.Left OrElse RangeSelected Is Nothing OrElse _IsEditing Then Exit Sub
        Dim R As Range = GetRange(e.Location, True)
        ' Dragging onto a header row leaves the selection unchanged.
        If R.RowIndex < StartDataRow OrElse R.ColumnIndex < 0 Then Exit Sub
        ' The drag is anchored at the selection's first cell.
        Dim Anchor As New Range(RangeSelected.RowIndex, RangeSelected.ColumnIndex, 1, 1)
        Anchor.Rectangle = GetRectangle(Anchor)
        Dim N As Range = GetRange(Anchor, R)
        ' Only a change in size redraws, so moving within the same cell does not repaint.
        If N.RowCount <> RangeSelected.RowCount OrElse N.ColumnCount <> RangeSelected.ColumnCount Then RangeSelected = N : Draw()
    End Sub

    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseUp
        If e.Button = MouseButtons.Right Then CMS_Grid.Show(Pic_Main, e.Location)
    End Sub

    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        BeginEdit(False, False)
    End Sub

    Private Sub Pic_Main_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseWheel
        If Not VScrollBar1.Enabled Then Exit Sub
        ' Same step as the project sheet: one notch (Delta 120) moves three positions, kept within
        ' 0..Maximum.
        VScrollBar1.Value = Math.Min(Math.Max(0, VScrollBar1.Value - e.Delta \ 40), VScrollBar1.Maximum)
    End Sub

    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txt_Focus.MouseWheel
        ' While editing, the wheel stays with the text box and does not scroll the sheet.
        If _IsEditing Then Exit Sub
        Pic_Main_MouseWheel(sender, e)
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged
        If Lock_VScrollBar1_ValueChanged OrElse SheetView.VScrollMapLength = 0 Then Exit Sub
        StartRow = SheetView.VScrollMap(VScrollBar1.Value)
        Draw()
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HScrollBar1.ValueChanged
        If Lock_HScrollBar1_ValueChanged OrElse SheetView.HScrollMapLength = 0 Then Exit Sub
        StartColumn = SheetView.HScrollMap(HScrollBar1.Value)
        Draw()
    End Sub

    ''' <summary>Keys: arrows move, Enter/F2/typing edit, Esc cancels, Del clears, Ctrl+C/X/V/Z/Y.</summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txt_Focus.KeyDown
        ' While editing, only Enter (commit, then move down) and Esc are handled here; all other
        ' keys go to the text box.
        If _IsEditing Then
            Select Case e.KeyCode
                Case Keys.Enter : e.SuppressKeyPress = True : EndEdit() : MoveSelection(AppMain.DirectionEnum.Down)
                Case Keys.Escape : e.SuppressKeyPress = True : CancelEdit()
            End Select
            Exit Sub
        End If
        Select Case e.KeyCode
            Case Keys.Up : e.SuppressKeyPress = True : MoveSelection(AppMain.DirectionEnum.Up)
            ' Outside editing, Enter only moves the selection down.
            Case Keys.Down, Keys.Enter : e.SuppressKeyPress = True : MoveSelection(AppMain.DirectionEnum.Down)
            Case Keys.Left : e.SuppressKeyPress = True : MoveSelection(AppMain.DirectionEnum.Left)
            Case Keys.Right : e.SuppressKeyPress = True : MoveSelection(AppMain.DirectionEnum.Right)
            ' F2 edits the cell's own text with it all selected, whereas typing starts on a
            ' cleared box.
            Case Keys.F2 : e.SuppressKeyPress = True : BeginEdit(False, True)
            Case Keys.F5 : e.SuppressKeyPress = True : RefreshMe()
            Case Keys.Delete : e.SuppressKeyPress = True : mnu_Clear_Click(Nothing, Nothing)
            Case Keys.Insert : e.SuppressKeyPress = True : mnu_RowAdd_Click(Nothing, Nothing)
            ' Without Ctrl, C, X, V, Z and Y are ordinary letters and start editing with the box
            ' cleared.
            Case Keys.C, Keys.X, Keys.V, Keys.Z, Keys.Y
                If e.Control Then
                    e.SuppressKeyPress = True
                    Select Case e.KeyCode
                        Case Keys.C : mnu_Copy_Click(Nothing, Nothing)
                        Case Keys.X : mnu_Cut_Click(Nothing, Nothing)
                        Case Keys.V : mnu_Paste_Click(Nothing, Nothing)
                        ' Undo and Redo are handled here directly, marking the project changed and
                        ' working the sheet out again when a step was taken.
                        Case Keys.Z : If Edit.Undo() Then AppMain.DA.Changed = True : RefreshMe()
                        Case Keys.Y : If Edit.Redo() Then AppMain.DA.Changed = True : RefreshMe()
                    End Select
                Else
                    BeginEdit(True, False)
                End If
            Case Else
                ' Any other letter, digit or the =/+ key, pressed without Ctrl or Alt, starts
                ' editing on a cleared cell, so a formula can be typed straight in.
                If Not e.Control AndAlso Not e.Alt AndAlso (Char.IsLetterOrDigit(ChrW(e.KeyValue)) OrElse e.KeyCode = Keys.Oemplus) Then BeginEdit(True, False)
        End Select
    End Sub

    Private Sub BeginEdit(ByVal ClearText As Boolean, ByVal SelectAll As Boolean)
        ' Lines only, and only the selection's first cell is edited even when several cells are
        ' selected.
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < StartDataRow Then Exit Sub
        Dim One As New Range(RangeSelected.RowIndex, RangeSelected.ColumnIndex, 1, 1)
        _IsEditing = Edit.BeginEdit(txt_Focus, One, GetRectangle(One), ClearText, SelectAll)
    End Sub

    Private Sub EndEdit()
        _IsEditing = False
        If Edit.EndEdit(txt_Focus) Then AppMain.DA.Changed = True : RefreshMe()
        txt_Focus.Focus()
    End Sub

    Private Sub CancelEdit()
        _IsEditing = False
        Edit.CancelEdit(txt_Focus)
        txt_Focus.Focus()
    End Sub

    Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Copy.Click
        Edit.Copy(RangeSelected)
    End Sub

    Private Sub mnu_Cut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Cut.Click
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < StartDataRow Then Exit Sub
        Edit.Cut(RangeSelected)
        AppMain.DA.Changed = True : RefreshMe()
    End Sub

    Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Paste.Click
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < StartDataRow Then Exit Sub
        If Edit.Paste(RangeSelected) Then AppMain.DA.Changed = True : RefreshMe()
    End Sub

    Private Sub mnu_Clear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Clear.Click
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < StartDataRow Then Exit Sub
        Edit.Clear(RangeSelected)
        AppMain.DA.Changed = True : RefreshMe()
    End Sub

    ''' <summary>An empty line above the selected one.</summary>
    Private Sub mnu_RowAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_RowAdd.Click
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < StartDataRow Then Exit Sub
        ' The undo point is saved before the change, so an undo brings back the lines as they
        ' were.
        Edit.SaveUndo()
        RowAdd(RangeSelected.RowIndex)
        AppMain.DA.Changed = True : RefreshMe()
    End Sub

    Private Sub mnu_RowDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_RowDelete.Click
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < StartDataRow Then Exit Sub
        Edit.SaveUndo()
        RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)
        AppMain.DA.Changed = True
    End Sub

    Private Sub mnu_RowHide_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_RowHide.Click
        Edit.HideRows(RangeSelected, True)
        AppMain.DA.Changed = True : RefreshScrollMap() : Draw()
    End Sub

    Private Sub mnu_RowUnHide_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_RowUnHide.Click
        Edit.HideRows(RangeSelected, False)
        AppMain.DA.Changed = True : RefreshScrollMap() : Draw()
    End Sub

    Private Sub mnu_CoInChuKy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_CoInChuKy.Click
        ' Flips the stored switch and shows its new state on the menu.
        CoInChuKy = Not CoInChuKy
        mnu_CoInChuKy.Checked = CoInChuKy
        AppMain.DA.Changed = True
    End Sub

    ''' <summary>Shows the panel of the general cost coefficient (hệ số chi phí chung) and how it is worked out.</summary>
    Private Sub mnu_HeSoCP_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_HeSoCP.Click
        ' Brought to the front so the panel shows over the sheet.
        pnPPTinh_hsCPC.Visible = True
        pnPPTinh_hsCPC.BringToFront()
    End Sub

    ''' <summary>A template of the list (its file in Tag), or "Open": a template file chosen by the user.</summary>
    Private Sub mnu_MauChon_DropDownItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles mnu_MauChon.DropDownItemClicked
        Dim File As String = BrameNix.Converts.ToStr(e.ClickedItem.Tag, "")
        ' An entry with no Tag does nothing, and the "Open" entry opens the file dialog instead.
        If File = "" Then Exit Sub
        If File = "Open" Then
            mnu_MauOpen_Click(sender, EventArgs.Empty)
            Exit Sub
        End If
        Dim Mau As New Zendaria.cMauTHKPHM()
        ' A file that does not open leaves the current template in place.
        If Not Mau.Open(File) Then Exit Sub
        MauTHKPHM = Mau
        AppMain.DA.Changed = True : RefreshMe()
    End Sub

    Private Sub mnu_MauOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_MauOpen.Click
        ' Starts in the MauTHKPHM folder under the data path and lists only .kphm files.
        Using dlg As New OpenFileDialog With {.Filter = "File mẫu THKPHM(*.kphm)|*.kphm", .InitialDirectory = BrameNix.ZentaLio.PathData & "MauTHKPHM"}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim Mau As New Zendaria.cMauTHKPHM()
            If Not Mau.Open(dlg.FileName) Then Exit Sub
            MauTHKPHM = Mau
        End Using
        AppMain.DA.Changed = True : RefreshMe()
    End Sub

    ''' <summary>Saves the item's template, its lines as the sheet has them now, to a template file.</summary>
    Private Sub mnu_MauSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_MauSave.Click
        Dim Mau As Zendaria.cMauTHKPHM = MauTHKPHM(True)
        If Mau Is Nothing OrElse _Data Is Nothing Then Exit Sub
        Dim Lines As New List(Of Zendaria.cMauTHKPHMLine)
        ' Only line rows, in RowIndex order, become template lines.
        For Each DR As DataRow In _Data.Select("RowIndex>=" & StartDataRow, "RowIndex")
            Lines.Add(New Zendaria.cMauTHKPHMLine(DR))
        Next
        Mau.Lines = Lines.ToArray
        Using dlg As New SaveFileDialog With {.Filter = "File mẫu THKPHM(*.kphm)|*.kphm", .InitialDirectory = BrameNix.ZentaLio.PathData & "MauTHKPHM"}
            ' Cancelling the dialog writes no file.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Mau.Save(dlg.FileName)
        End Using
    End Sub

    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pn_Bottom.Paint
        e.Graphics.DrawLine(Pens.Gray, 0, 0, pn_Bottom.Width, 0)
    End Sub

    ''' <summary>
    ''' Edits the item's two signature blocks of the cost summary (THKPHM1 and THKPHM2 of its signatures), each as its
    ''' date line, title, name and note.
    ''' </summary>
    Private Sub mnu_SignatureAreaEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_SignatureAreaEdit.Click
        If AppMain.MyGD Is Nothing Then Exit Sub
        Dim Signs As Zendaria.ZendariaData.cSignatureCollection = AppMain.MyGD.SignCollection
        ' Two blocks, each with four boxes kept in order in Boxes: block n's date, title, name and
        ' note are Boxes(n*4) to Boxes(n*4+3), so the second block uses boxes 4-7.
        Dim Names() As String = {"THKPHM1", "THKPHM2"}
        Dim Ctrls As New List(Of Control), Boxes As New List(Of TextBox)
        For Each Name As String In Names
            Dim S As Zendaria.ZendariaData.cSignature = Signs(Name)
            Dim Texts() As String = {S.txtNgayThang, S.txtChucDanh, S.txtHoTen, S.txtGhiChu}
            Dim Titles() As String = {"Ngày tháng", "Chức danh", "Họ tên", "Ghi chú"}
            For i As Integer = 0 To 3
                Boxes.Add(New TextBox With {.Text = Texts(i), .Width = 360})
                Ctrls.Add(New Label With {.Text = Name & " - " & Titles(i) & ":", .AutoSize = True})
                Ctrls.Add(Boxes(Boxes.Count - 1))
            Next
        Next
        Using frm As New Form With {.Text = mnu_SignatureAreaEdit.Text}
            mDialogLayout.Build(frm, Ctrls.ToArray)
            ' Cancelling leaves both signatures as they were.
            If frm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            For n As Integer = 0 To Names.Length - 1
                ' Each block is replaced by a new signature under the same name, built from its
                ' four boxes.
                Signs(Names(n)) = New Zendaria.ZendariaData.cSignature(Names(n), Boxes(n * 4).Text, Boxes(n * 4 + 1).Text, Boxes(n * 4 + 2).Text, Boxes(n * 4 + 3).Text)
            Next
        End Using
        AppMain.DA.Changed = True
    End Sub
#End Region
End Class
