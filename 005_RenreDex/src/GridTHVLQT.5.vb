Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports BrameNix
Imports RenreDex.Zendaria.WelroVan.GridFunctions

''' <summary>
''' Written for the build from the rest of GridTHVLQT (the first commit has no part with these): the grid's set-up
''' (column order of DataClear, widths, header rows), the header ranges and their drawing, the drawing and mouse
''' state the other parts read, and the handlers of the show/hide column panel and the menu.
''' </summary>
Partial Public Class GridTHVLQT

    ''' <summary>
    ''' Drawing and mouse state shared by the parts of this grid; the heights and pens below are
    ''' used when the header band and grid lines are painted.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend ColumnHeaderHeight As Integer = 20
    Friend DefaultRowHeight As Integer = 20
    Private HeaderGridPen As New Pen(Color.FromArgb(172, 168, 153))
    Private GridDotPen As New Pen(Color.Gray)
    Private GridRec As Rectangle
    Private PicSize As Size
    Friend ViewDataRowCountMax As Integer
    ''' <summary>
    ''' Flags read when drawing the detailed works under each material; chk_HienMSCV_CheckedChanged
    ''' refreshes all three together.
    ''' </summary>
    Friend HienSTTCV As Boolean = True
    Friend HienMSCV As Boolean = True
    Friend HienDVCV As Boolean = True

    ''' <summary>
    ''' Mouse-drag state: where the press happened, which column was pressed and its left edge, and
    ''' the range the selection started from.
    ''' </summary>
    Private MouseMode As String = ""
    Private MouseDownPoint As Point
    Private MouseDownColumn As Integer = -1
    Private MouseDownColumnLeft As Integer
    Private FrontX As Integer = -1
    Private StartSelectedCell As Range
    ''' <summary>
    ''' Point inside Label2 where the drag of the show/hide column panel began; Label2_MouseMove
    ''' measures its movement from here.
    ''' </summary>
    Private AnHienCot_MD As Point

    ''' <summary>Widths of the columns when shown (DataClear's order); the check boxes hide a column by a zero width.</summary>
    Private DefaultColWidths() As Integer
    ''' <summary>
    ''' Group caption ranges of header row 3, rebuilt by InitHeaderRanges and painted by DrawHeaders
    ''' in this same order.
    ''' </summary>
    Private rKhoiLuong, rDonGiaGoc, rDonGiaTB, rCLGiaTB, rDonGiaTBxHS, rCLGiaTBxHS, rCuocVC, rDonGiaHT, rCLGiaHT As Range
    ''' <summary>
    ''' Set once InitHeaderRanges has completed a layout; DrawHeaders paints nothing until then.
    ''' </summary>
    Private InitHeaderRangesOK As Boolean

    Public Sub New()
        InitializeComponent()
        ' Column order of the material summary: identity and unit columns, quantities (6-9), then
        ' price and amount pairs (10-26), then the bookkeeping columns (27-33).
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSVT = 2 : ColIndex_MSDM = 3 : ColIndex_TenVT = 4 : ColIndex_DVTinh = 5
        ColIndex_KLTC = 6 : ColIndex_KLDM = 7 : ColIndex_KLHS = 8 : ColIndex_KLVT = 9
        ColIndex_GiaGoc = 10 : ColIndex_TTGiaGoc = 11 : ColIndex_GiaTB = 12 : ColIndex_TTGiaTB = 13
        ColIndex_CLGiaTB = 14 : ColIndex_TTCLGiaTB = 15
        ColIndex_HSGiaTB = 16 : ColIndex_GiaTBxHS = 17 : ColIndex_TTGiaTBxHS = 18 : ColIndex_CLGiaTBxHS = 19 : ColIndex_TTCLGiaTBxHS = 20
        ColIndex_CuocVC = 21 : ColIndex_TTCuocVC = 22 : ColIndex_GiaHT = 23 : ColIndex_TTGiaHT = 24
        ColIndex_CLGiaHT = 25 : ColIndex_TTCLGiaHT = 26
        ColIndex_LoaiHP = 27 : ColIndex_LVL = 28 : ColIndex_RowIndex = 29 : ColIndex_Height = 30 : ColIndex_LastTime = 31
        ColIndex_MoreInfo = 32 : ColIndex_TLRowIndex = 33
        ' One width per column index 0..33; indexes 0, 3 and 27-33 are 0, so those columns start
        ' hidden.
        DefaultColWidths = New Integer() {0, 35, 70, 0, 260, 50, 80, 80, 60, 90, _
                                          90, 110, 90, 110, 90, 110, _
                                          50, 90, 110, 90, 110, _
                                          90, 110, 90, 110, 90, 110, _
                                          0, 0, 0, 0, 0, 0, 0}
        ' A copy, so that hiding columns in ColWidths leaves the defaults intact for
        ' GetColWidthsFromChks to restore.
        ColWidths = DefaultColWidths.Clone
        ' Five header rows (title, project, item, group captions, column titles), so data begins
        ' at row 5; the band is 30+20+20+22+22 = 114 px tall.
        RowHeights = New Integer() {30, 20, 20, 22, 22}
        StartDataRow = 5
        StartRow = StartDataRow
        RowHeaderWidth = 27
        ' Column titles are held through ColIndex_TLRowIndex, but header ranges are laid out only
        ' through ColIndex_MoreInfo.
        ReDim txt_ColHeaders(ColIndex_TLRowIndex)
        ReDim rTieuDeCot(ColIndex_MoreInfo)
        SheetView = New cSheetView
        SheetView.MyParent = Me
        GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
        ' The default title applies only when no title was set before construction.
        If txt_TieuDeBang = "" Then txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU"
        ' The column indexes and DefaultColWidths above are already set when DataClear runs, since
        ' it uses this column order.
        DataClear()
        AddHandler Me.Load, AddressOf GridTHVL_Load
        AddHandler Me.SizeChanged, AddressOf GridPTVT_SizeChanged
    End Sub

    ''' <summary>Column widths, so that Me.Item(i) reads as Me(i).</summary>
    Friend ReadOnly Property Item(ByVal index As Integer) As Integer
        Get
            Return ColWidth(index)
        End Get
    End Property

#Region "Header"
    Private Sub InitHeaderRanges()
        ' Without a stage there is no item name to show, so no layout is made; a layout made
        ' earlier stays in use.
        If MyGD Is Nothing Then Exit Sub
        ' Column titles are built on first use, detected by an empty STT title.
        If txt_ColHeaders(ColIndex_STT) = "" Then TaoMangTieuDeCot()
        Dim dx As Integer = RowHeaderWidth
        ' The three title rows span from the row header to the right edge of column MoreInfo,
        ' whatever columns are scrolled or hidden.
        Dim w As Integer = ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - dx
        Dim dy As Integer = ColumnHeaderHeight
        rTieuDeBang = New Range(0, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(0), txt_TieuDeBang, "", TieuDeBangFont, StrFormatBottomCenter)
        dy += rTieuDeBang.Height
        rTenCongTrinh = New Range(1, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(1), BeginCTHeader & MyCT.TenCT, "", TenCongTrinhFont, StrFormatMiddleLeft)
        dy += rTenCongTrinh.Height
        rTenHangMuc = New Range(2, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(2), BeginHMHeader & MyGD.TenHM, "", TenHMFont, StrFormatMiddleLeft)
        dy += rTenHangMuc.Height

        ' Row 3 holds the group titles, row 4 the titles of the grouped columns; a column of no group spans both.
        Dim Groups()() As Integer = {New Integer() {ColIndex_KLTC, ColIndex_KLVT}, New Integer() {ColIndex_GiaGoc, ColIndex_TTGiaGoc}, _
            New Integer() {ColIndex_GiaTB, ColIndex_TTGiaTB}, New Integer() {ColIndex_CLGiaTB, ColIndex_TTCLGiaTB}, _
            New Integer() {ColIndex_HSGiaTB, ColIndex_TTGiaTBxHS}, New Integer() {ColIndex_CLGiaTBxHS, ColIndex_TTCLGiaTBxHS}, _
            New Integer() {ColIndex_CuocVC, ColIndex_TTCuocVC}, New Integer() {ColIndex_GiaHT, ColIndex_TTGiaHT}, _
            New Integer() {ColIndex_CLGiaHT, ColIndex_TTCLGiaHT}}
        ' GroupTexts(g) is the caption of Groups(g); both arrays must keep the same order and
        ' length.
        Dim GroupTexts() As String = {"Khối lượng", "Giá gốc", "Giá thông báo", "Chênh lệch giá TB", "Giá TB x hệ số", _
                                      "Chênh lệch giá TB x HS", "Cước vận chuyển", "Giá hiện trường", "Chênh lệch giá HT"}
        Dim GroupRanges(Groups.Length - 1) As Range
        For g As Integer = 0 To Groups.Length - 1
            ' A group's width is the sum of its columns' current widths. With the default widths,
            ' "Khối lượng" (columns 6-9) is 80+80+60+90 = 310 px and "Giá gốc" (10-11) is 90+110 =
            ' 200 px; a hidden column adds 0.
            Dim L As Integer = ColumnLeft(Groups(g)(0), ColWidths, RowHeaderWidth, StartColumn)
            Dim gw As Integer = 0
            For c As Integer = Groups(g)(0) To Groups(g)(1)
                gw += Me(c)
            Next
            GroupRanges(g) = New Range(3, Groups(g)(0), 1, Groups(g)(1) - Groups(g)(0) + 1, L, dy, gw, RowHeights(3), GroupTexts(g), "", TieuDeCotFont, StrFormatMiddleCenter)
        Next
        ' GroupRanges indexes follow the order of Groups, so these assignments depend on that
        ' order.
        rKhoiLuong = GroupRanges(0) : rDonGiaGoc = GroupRanges(1) : rDonGiaTB = GroupRanges(2) : rCLGiaTB = GroupRanges(3)
        rDonGiaTBxHS = GroupRanges(4) : rCLGiaTBxHS = GroupRanges(5) : rCuocVC = GroupRanges(6) : rDonGiaHT = GroupRanges(7) : rCLGiaHT = GroupRanges(8)

        Dim x As Integer = RowHeaderWidth
        For i As Integer = 0 To ColIndex_MoreInfo
            ' Columns scrolled off to the left (below StartColumn) get width 0, so x only advances
            ' over visible columns and the first visible one starts at the row header.
            Dim cw As Integer = If(i >= StartColumn, Me(i), 0)
            ' Columns inside the grouped span take row 4 under their group caption; the others
            ' take rows 3 and 4 together (22+22 = 44 px).
            If i >= ColIndex_KLTC AndAlso i <= ColIndex_TTCLGiaHT Then
                rTieuDeCot(i) = New Range(4, i, 1, 1, x, dy + RowHeights(3), cw, RowHeights(4), txt_ColHeaders(i), "", TieuDeCotFont, StrFormatMiddleCenter)
            Else
                rTieuDeCot(i) = New Range(3, i, 2, 1, x, dy, cw, RowHeights(3) + RowHeights(4), txt_ColHeaders(i), "", TieuDeCotFont, StrFormatMiddleCenter)
            End If
            x += cw
        Next
        InitHeaderRangesOK = True
    End Sub

    ''' <summary>Paints the header band and the five header rows, and registers each row with SheetView.</summary>
    Private Sub DrawHeaders()
        ' The layout is rebuilt on every paint, so widths, scrolling and titles changed since the
        ' last paint are picked up.
        Call InitHeaderRanges()
        If Not InitHeaderRangesOK Then Exit Sub
        ' Grey band above the sheet and grey strip for the row numbers, painted before the ranges
        ' that lie over them.
        gr.FillRectangle(New SolidBrush(ColumnTitleBackColor), New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight))
        gr.FillRectangle(New SolidBrush(ColumnTitleBackColor), New Rectangle(0, 0, RowHeaderWidth, PicSize.Height))
        gr.DrawLine(HeaderGridPen, 1, ColumnHeaderHeight, RowHeaderWidth - 1, ColumnHeaderHeight)

        ' _top starts below the column header band and runs down through the five header rows, in
        ' step with the ranges' own tops.
        Dim _top As Integer = ColumnHeaderHeight
        Dim Titles() As Range = {rTieuDeBang, rTenCongTrinh, rTenHangMuc}
        For r As Integer = 0 To 2
            Titles(r).Draw(gr, False)
            SheetView.ReDrawRowHeaderCell(gr, r, _top, RowHeaderWidth, Titles(r).Height)
            ' Each title row's rectangle is recorded with SheetView under its row number 0-2.
            SheetView.RowAdd(r, Titles(r).Rectangle)
            _top += Titles(r).Height
        Next
        For Each g As Range In New Range() {rKhoiLuong, rDonGiaGoc, rDonGiaTB, rCLGiaTB, rDonGiaTBxHS, rCLGiaTBxHS, rCuocVC, rDonGiaHT, rCLGiaHT}
            ' A group whose columns are all hidden has width 0 and is not painted.
            If g.Width > 0 Then
                gr.FillRectangle(Brush_ColTitleBG, g.Rectangle)
                g.Draw(gr, False)
                gr.DrawRectangle(GridPen, g.Rectangle)
            End If
        Next
        For i As Integer = 0 To ColIndex_MoreInfo
            If rTieuDeCot(i).Width > 0 Then
                gr.FillRectangle(Brush_ColTitleBG, rTieuDeCot(i).Rectangle)
                rTieuDeCot(i).Draw(gr, False)
                gr.DrawRectangle(GridPen, rTieuDeCot(i).Rectangle)
                ' LastVisibleColumn ends as the last column with a nonzero title width;
                ' LastViewColumn as the last one whose left edge lies inside the picture.
                LastVisibleColumn = i
                If rTieuDeCot(i).Left < PicSize.Width Then LastViewColumn = i
            End If
        Next
        ' Rows 3 and 4 are recorded with the full grid width, because they hold many separate
        ' ranges rather than one.
        SheetView.ReDrawRowHeaderCell(gr, 3, _top, RowHeaderWidth, RowHeights(3))
        SheetView.RowAdd(3, New Rectangle(RowHeaderWidth, _top, GridRec.Width, RowHeights(3)))
        _top += RowHeights(3)
        SheetView.ReDrawRowHeaderCell(gr, 4, _top, RowHeaderWidth, RowHeights(4))
        SheetView.RowAdd(4, New Rectangle(RowHeaderWidth, _top, GridRec.Width, RowHeights(4)))
    End Sub
#End Region

#Region "Selection changed"
    Private Sub DoRangeSelectionChanged()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            ' Describes the selection as, for example, "3R x 2C" and passes the data row of its
            ' first row; any failure here is swallowed so that it cannot break the selection.
            RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Me.DataRow(RangeSelected.RowIndex), RangeSelected)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Show/hide columns"
    ''' <summary>Gives each column its width when its check box (and its group's) is ticked, else 0, then saves the widths.</summary>
    Private Sub GetColWidthsFromChks()
        Try
            ' A data column counts as shown only when both its group's box and its own box are
            ' ticked; for example, unticking chk_HienGG hides both columns 10 and 11.
            Dim Shown As New Dictionary(Of Integer, Boolean) From {
                {ColIndex_KLTC, chk_HienKL.Checked And chk_HienKLTC.Checked}, {ColIndex_KLDM, chk_HienKL.Checked And chk_HienKLDM.Checked},
                {ColIndex_KLHS, chk_HienKL.Checked And chk_HienKLHS.Checked}, {ColIndex_KLVT, chk_HienKL.Checked And chk_HienKLVT.Checked},
                {ColIndex_GiaGoc, chk_HienGG.Checked And chk_HienGG_GiaGoc.Checked}, {ColIndex_TTGiaGoc, chk_HienGG.Checked And chk_HienGG_TT.Checked},
                {ColIndex_GiaTB, chk_HienGTB.Checked And chk_HienGTB_GiaTB.Checked}, {ColIndex_TTGiaTB, chk_HienGTB.Checked And chk_HienGTB_TT.Checked},
                {ColIndex_CLGiaTB, chk_HienCLGTB.Checked And chk_HienCLGTB_CL.Checked}, {ColIndex_TTCLGiaTB, chk_HienCLGTB.Checked And chk_HienCLGTB_TT.Checked},
                {ColIndex_HSGiaTB, chk_HienGTBxHS.Checked And chk_HienGTBxHS_HS.Checked}, {ColIndex_GiaTBxHS, chk_HienGTBxHS.Checked And chk_HienGTBxHS_Gia.Checked},
                {ColIndex_TTGiaTBxHS, chk_HienGTBxHS.Checked And chk_HienGTBxHS_TT.Checked},
                {ColIndex_CLGiaTBxHS, chk_HienCLGTBxHS.Checked And chk_HienCLGTBxHS_CL.Checked}, {ColIndex_TTCLGiaTBxHS, chk_HienCLGTBxHS.Checked And chk_HienCLGTBxHS_TT.Checked},
                {ColIndex_CuocVC, chk_HienCuocVC.Checked And chk_HienCuocVC_Cuoc.Checked}, {ColIndex_TTCuocVC, chk_HienCuocVC.Checked And chk_HienCuocVC_TT.Checked},
                {ColIndex_GiaHT, chk_HienGHT.Checked And chk_HienGHT_GiaHT.Checked}, {ColIndex_TTGiaHT, chk_HienGHT.Checked And chk_HienGHT_TT.Checked},
                {ColIndex_CLGiaHT, chk_HienCLGHT.Checked And chk_HienCLGHT_CL.Checked}, {ColIndex_TTCLGiaHT, chk_HienCLGHT.Checked And chk_HienCLGHT_TT.Checked}}
            ' Columns not in this dictionary keep their widths.
            For Each kv As KeyValuePair(Of Integer, Boolean) In Shown
                ' Hidden columns get width 0; a shown column gets its default back only when it
                ' was 0, so a width the user set stays as it is.
                If Not kv.Value Then
                    ColWidths(kv.Key) = 0
                ElseIf ColWidths(kv.Key) = 0 Then
                    ColWidths(kv.Key) = DefaultColWidths(kv.Key)
                End If
            Next
            ' Widths are saved only when a stage is open to hold them.
            If MyGD IsNot Nothing Then ColWidths_Save()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GetColWidthsFromChks", "", Nothing)
        End Try
    End Sub

    Private Sub chks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
        chk_HienKL.CheckedChanged, chk_HienKLTC.CheckedChanged, chk_HienKLDM.CheckedChanged, chk_HienKLHS.CheckedChanged, chk_HienKLVT.CheckedChanged,
        chk_HienGG.CheckedChanged, chk_HienGG_GiaGoc.CheckedChanged, chk_HienGG_TT.CheckedChanged,
        chk_HienGTB.CheckedChanged, chk_HienGTB_GiaTB.CheckedChanged, chk_HienGTB_TT.CheckedChanged,
        chk_HienCLGTB.CheckedChanged, chk_HienCLGTB_CL.CheckedChanged, chk_HienCLGTB_TT.CheckedChanged,
        chk_HienGTBxHS.CheckedChanged, chk_HienGTBxHS_Gia.CheckedChanged, chk_HienGTBxHS_HS.CheckedChanged, chk_HienGTBxHS_TT.CheckedChanged,
        chk_HienCLGTBxHS.CheckedChanged, chk_HienCLGTBxHS_CL.CheckedChanged, chk_HienCLGTBxHS_TT.CheckedChanged,
        chk_HienCuocVC.CheckedChanged, chk_HienCuocVC_Cuoc.CheckedChanged, chk_HienCuocVC_TT.CheckedChanged,
        chk_HienGHT.CheckedChanged, chk_HienGHT_GiaHT.CheckedChanged, chk_HienGHT_TT.CheckedChanged,
        chk_HienCLGHT.CheckedChanged, chk_HienCLGHT_CL.CheckedChanged, chk_HienCLGHT_TT.CheckedChanged
        ' The presets set many boxes with StartUpOK off and apply the widths once at their end.
        If Not AppMain.StartUpOK OrElse Not MeLoadOK Then Exit Sub
        Try
            ' The order matters: widths first, then SheetView's column edges, then the header
            ' ranges built from both, then the repaint.
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.chks_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienCV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienCV.CheckedChanged
        ' The code, STT and unit boxes of the detailed works only take effect with the detail
        ' shown, so they are enabled only then.
        HienChiTietKL = chk_HienCV.Checked
        chk_HienSTTCV.Enabled = HienChiTietKL
        chk_HienMSCV.Enabled = HienChiTietKL
        chk_HienDVCV.Enabled = HienChiTietKL
        If MeLoadOK Then Draw()
    End Sub

    Private Sub chk_HienMSCV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienMSCV.CheckedChanged, chk_HienSTTCV.CheckedChanged, chk_HienDVCV.CheckedChanged
        ' All three flags are reread whichever box fired, so a single handler serves the three
        ' boxes.
        HienMSCV = chk_HienMSCV.Checked
        HienSTTCV = chk_HienSTTCV.Checked
        HienDVCV = chk_HienDVCV.Checked
        If MeLoadOK Then Draw()
    End Sub

    Private Sub chk_AutoChangeColumnHeader_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_AutoChangeColumnHeader.CheckedChanged
        If MeLoadOK Then Draw()
    End Sub

    Private Sub mnu_TuyChonAnHienCot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_TuyChonAnHienCot.Click
        ' The menu item toggles the panel; BringToFront keeps the shown panel above the grid.
        pn_ShowHideColumns.Visible = Not pn_ShowHideColumns.Visible
        If pn_ShowHideColumns.Visible Then pn_ShowHideColumns.BringToFront()
    End Sub

    Private Sub pic_AnHienCot_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseEnter
        pic_AnHienCot.BackColor = Color.FromArgb(193, 210, 238)
    End Sub

    Private Sub pic_AnHienCot_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseLeave
        pic_AnHienCot.BackColor = SystemColors.Control
    End Sub

    Private Sub pn_ShowHideColumns_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_ShowHideColumns.Paint
        e.Graphics.DrawRectangle(Pens.Gray, New Rectangle(0, 0, pn_ShowHideColumns.Width - 1, pn_ShowHideColumns.Height - 1))
    End Sub

    ''' <summary>The panel's title bar (Label2) drags the panel.</summary>
    Private Sub Label2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseDown
        ' The press point is kept relative to Label2, and Label2 moves with the panel.
        AnHienCot_MD = e.Location
    End Sub

    Private Sub Label2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseMove
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub
        ' Each move shifts the panel by the pointer's offset from the press point; for example, a
        ' press at (10,5) followed by a move event at (14,5) moves the panel 4 px to the right.
        pn_ShowHideColumns.Top += e.Y - AnHienCot_MD.Y
        pn_ShowHideColumns.Left += e.X - AnHienCot_MD.X
    End Sub

    Private Sub HScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll
    End Sub
#End Region

#Region "Menu"
    ''' <summary>
    ''' Name of the preset menu item whose layout is shown, kept with the stage under "THVL.TenMnuBangDangXem";
    ''' the price-difference table when none is kept.
    ''' </summary>
    Friend Property TenMnuBangDangXem() As String
        Get
            ' With no stage, or nothing kept for it, the price-difference table counts as the one
            ' being viewed.
            If MyGD Is Nothing Then Return "mnu_BangCLGiaHT"
            Dim sT As String = Converts.ToStr(MyGD.getProperties().Item("THVL.TenMnuBangDangXem", "", True), "")
            If sT = "" Then sT = "mnu_BangCLGiaHT"
            Return sT
        End Get
        Set(ByVal value As String)
            ' Without a stage the name is not kept.
            If MyGD Is Nothing Then Exit Property
            MyGD.getProperties().Item("THVL.TenMnuBangDangXem", "", True) = value
        End Set
    End Property

    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        ' The menu's ticks and enabled states are copied from the check boxes each time it opens,
        ' so the boxes remain the single source of these settings.
        mnu_HienKLChiTiet.Checked = chk_HienCV.Checked
        mnu_HienSTTCV.Checked = chk_HienSTTCV.Checked
        mnu_HienMSCV.Checked = chk_HienMSCV.Checked
        mnu_HienDVCV.Checked = chk_HienDVCV.Checked
        mnu_HienSTTCV.Enabled = chk_HienCV.Checked
        mnu_HienMSCV.Enabled = chk_HienCV.Checked
        mnu_HienDVCV.Enabled = chk_HienCV.Checked
    End Sub

    Private Sub mnu_HienKLChiTiet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HienKLChiTiet.Click
        ' Toggling the box runs its CheckedChanged handler, which sets the flags and redraws.
        chk_HienCV.Checked = Not chk_HienCV.Checked
    End Sub
    Private Sub mnu_HienSTTCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HienSTTCV.Click
        chk_HienSTTCV.Checked = Not chk_HienSTTCV.Checked
    End Sub
    Private Sub mnu_HienMSCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HienMSCV.Click
        chk_HienMSCV.Checked = Not chk_HienMSCV.Checked
    End Sub
    Private Sub mnu_HienDVCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HienDVCV.Click
        chk_HienDVCV.Checked = Not chk_HienDVCV.Checked
    End Sub
    Private Sub mnu_BangKhac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangKhac.Click
        ' "Other tables" opens the same show/hide column panel.
        mnu_TuyChonAnHienCot_Click(sender, e)
    End Sub

    ''' <summary>The presets of the quantities and base prices, in the way of the other presets (GridTHVLQT.4).</summary>
    Private Sub ApplyPreset(ByVal MnuName As String, ByVal TieuDe As String, ByVal KLChiTiet As Boolean, ByVal GiaGoc As Boolean)
        Try
            ' While StartUpOK is off, chks_CheckedChanged returns at once, so the many box changes
            ' below cost no per-box recalculation.
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = KLChiTiet
            chk_HienKLDM.Checked = KLChiTiet
            ' In these three presets the quantity coefficient column is always hidden and the
            ' material quantity always shown.
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = KLChiTiet
            chk_HienGG.Checked = GiaGoc
            chk_HienGG_GiaGoc.Checked = GiaGoc
            chk_HienGG_TT.Checked = GiaGoc
            ' Every price group other than the base price is turned off.
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienGTBxHS.Checked = False
            chk_HienCLGTBxHS.Checked = False
            chk_HienCuocVC.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False
            Me.TenMnuBangDangXem = MnuName
            txt_TieuDeBang = TieuDe
            StartUpOK = True
            ' After the boxes are set, the widths, SheetView's column edges, the header layout and
            ' the repaint are applied once, in the order chks_CheckedChanged uses.
            GetColWidthsFromChks()
            SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL." & MnuName & "_Click", "", Nothing)
        Finally
            ' StartUpOK is restored even when a step throws, so the boxes keep working after a
            ' failed preset.
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangKLVT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangKLVT.Click
        ' Quantities only: no detailed works and no base price columns.
        ApplyPreset("mnu_BangKLVT", "BẢNG TỔNG HỢP KHỐI LƯỢNG VẬT LIỆU", False, False)
    End Sub
    Private Sub mnu_BangKLVTChiTiet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangKLVTChiTiet.Click
        ' Quantities with the site and norm quantity columns and the detailed works under each
        ' material.
        ApplyPreset("mnu_BangKLVTChiTiet", "BẢNG TỔNG HỢP KHỐI LƯỢNG VẬT LIỆU CHI TIẾT", True, False)
    End Sub
    Private Sub mnu_BangGiaGoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangGiaGoc.Click
        ' Quantities with the base price and its amount columns.
        ApplyPreset("mnu_BangGiaGoc", "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ GỐC", False, True)
    End Sub
#End Region

End Class
