Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports BrameNix
Imports RenreDex.Zendaria.WelroVan.GridFunctions

''' <summary>
''' Written for the build from the rest of GridTHMQT (the first commit has no part with these): the column indexes
''' the other parts lack (DataClear's order), the set-up of the grid, the header ranges and their drawing, and the
''' view state the other parts read.
''' </summary>
Partial Public Class GridTHMQT

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Indexes of the columns this part adds. The constructor gives them, together with the other
    ''' ColIndex_ fields, the positions 0 to 33 that ColWidths and the header ranges follow.
    ''' </summary>
    Friend ColIndex_MSDM, ColIndex_HSGiaTB, ColIndex_BuGia, ColIndex_TTBuGia, ColIndex_LoaiHP, ColIndex_LVL, _
        ColIndex_RowIndex, ColIndex_Height, ColIndex_LastTime, ColIndex_TLRowIndex As Integer
    Friend DefaultRowHeight As Integer = 20
    ''' <summary>Title of the price-compensation group, set by FillData from the stage's compensation settings.</summary>
    Friend txt_BuGia As String = "Bù giá ca máy"
    Friend rTenCongTrinh, rTenHangMuc As Range
    Friend rTieuDeCot() As Range
    Private rKhoiLuong, rCLGiaTB, rDonGiaTBxHS, rCLGiaTBxHS, rBuGia, rCLGiaHT As Range
    ''' <summary>
    ''' Set only at the end of a complete InitHeaderRanges run and never cleared in this class.
    ''' DrawHeaders therefore paints once ranges exist, and an early exit in a later call leaves the
    ''' earlier ranges in use.
    ''' </summary>
    Private InitHeaderRangesOK As Boolean
    ''' <summary>
    ''' Made once in New from ColumnTitleBackColor and used for the group and column title cells.
    ''' The top and left bands in DrawHeaders take a fresh brush from the colour on each call
    ''' instead.
    ''' </summary>
    Private ColumnTitleBGBrush As SolidBrush
    Friend HienSTTCV As Boolean = True
    Friend HienMSCV As Boolean = True
    Friend HienDVCV As Boolean = True
    Friend AutoChangeColumnHeader As Boolean = True
    Private AnHienCot_MD As Point

    ''' <summary>
    ''' Order matters here. Every column index is set before ColWidths is built, before rTieuDeCot
    ''' is sized from ColIndex_MoreInfo, and before DataClear runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSVT = 2 : ColIndex_MSDM = 3 : ColIndex_TenVT = 4 : ColIndex_DVTinh = 5
        ColIndex_KLTC = 6 : ColIndex_KLDM = 7 : ColIndex_KLHS = 8 : ColIndex_KLVT = 9
        ColIndex_GiaGoc = 10 : ColIndex_TTGiaGoc = 11 : ColIndex_GiaTB = 12 : ColIndex_TTGiaTB = 13
        ColIndex_CLGiaTB = 14 : ColIndex_TTCLGiaTB = 15
        ColIndex_HSGiaTB = 16 : ColIndex_GiaTBxHS = 17 : ColIndex_TTGiaTBxHS = 18 : ColIndex_CLGiaTBxHS = 19 : ColIndex_TTCLGiaTBxHS = 20
        ColIndex_BuGia = 21 : ColIndex_TTBuGia = 22 : ColIndex_GiaHT = 23 : ColIndex_TTGiaHT = 24
        ColIndex_CLGiaHT = 25 : ColIndex_TTCLGiaHT = 26
        ColIndex_LoaiHP = 27 : ColIndex_LVL = 28 : ColIndex_RowIndex = 29 : ColIndex_Height = 30 : ColIndex_LastTime = 31
        ColIndex_MoreInfo = 32 : ColIndex_TLRowIndex = 33
        ' One width per column, 34 entries for indexes 0 to 33. A width of 0 hides a column: here
        ' State (0), MSDM (3) and LoaiHP through TLRowIndex (27 to 33).
        ColWidths = New Integer() {0, 35, 70, 0, 260, 50, 80, 80, 60, 90, _
                                   90, 110, 90, 110, 90, 110, _
                                   50, 90, 110, 90, 110, _
                                   90, 110, 90, 110, 90, 110, _
                                   0, 0, 0, 0, 0, 0, 0}
        ' Heights of header rows 0 to 4: table title, project name, item name, group titles and
        ' column titles. Data starts at row 5, after them.
        RowHeights = New Integer() {30, 20, 20, 22, 22}
        StartDataRow = 5
        StartRow = StartDataRow
        RowHeaderWidth = 27
        ColumnHeaderHeight = 20
        ColumnTitleBackColor = AppMain.ColumnTitleBackColor
        ColumnTitleBGBrush = New SolidBrush(ColumnTitleBackColor)
        GridDotPen = New Pen(Color.Gray)
        HeaderGridPen = New Pen(Color.FromArgb(172, 168, 153))
        ' Keeps a title that was already given and falls back to the default only when it is
        ' empty.
        If txt_TieuDeBang = "" Then txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THI CÔNG"
        ' ColIndex_MoreInfo is 32, so the array has 33 slots (0 to 32). TLRowIndex, at 33, gets no
        ' title range.
        ReDim rTieuDeCot(ColIndex_MoreInfo)
        SheetView = New cSheetView
        SheetView.MyParent = Me
        DataClear()
        AddHandler Me.Load, AddressOf GridTHM_Load
        AddHandler Me.SizeChanged, AddressOf GridPTVT_SizeChanged
    End Sub

    ''' <summary>
    ''' Builds every header range from top to bottom, adding each row's height to dy. With the
    ''' constructor's heights the title spans y 20 to 50, the project row 50 to 70 and the item row
    ''' 70 to 90. Group titles start at 90 and grouped column titles at 112. Nothing is built, and
    ''' InitHeaderRangesOK is left unchanged, while MyGD is Nothing.
    ''' </summary>
    Private Sub InitHeaderRanges()
        If MyGD Is Nothing Then Exit Sub
        If txt_ColHeaders Is Nothing Then TaoMangTieuDeCot()
        Dim dx As Integer = RowHeaderWidth
        ' Width from the row header to the right edge of MoreInfo, so the three title rows span
        ' every column from StartColumn on.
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
            New Integer() {ColIndex_BuGia, ColIndex_TTBuGia}, New Integer() {ColIndex_GiaHT, ColIndex_TTGiaHT}, _
            New Integer() {ColIndex_CLGiaHT, ColIndex_TTCLGiaHT}}
        ' Parallel to Groups. Three entries read txt_ColHeaders, which the TaoMangTieuDeCot call
        ' above fills when it is missing.
        Dim GroupTexts() As String = {"Khối lượng", txt_ColHeaders(ColIndex_GiaGoc), txt_ColHeaders(ColIndex_GiaTB), "Chênh lệch giá TB", _
                                      "Giá TB x hệ số", "Chênh lệch giá TB x HS", txt_BuGia, txt_ColHeaders(ColIndex_GiaHT), "Chênh lệch giá HT"}
        Dim GroupRanges(Groups.Length - 1) As Range
        For g As Integer = 0 To Groups.Length - 1
            Dim L As Integer = ColumnLeft(Groups(g)(0), ColWidths, RowHeaderWidth, StartColumn)
            Dim gw As Integer = 0
            For c As Integer = Groups(g)(0) To Groups(g)(1)
                gw += Me(c)
            Next
            ' A group range starts at row 3 on its first column, is one row high and spans its
            ' column count; for GiaGoc, columns 10 to 11, that count is 2.
            GroupRanges(g) = New Range(3, Groups(g)(0), 1, Groups(g)(1) - Groups(g)(0) + 1, L, dy, gw, RowHeights(3), GroupTexts(g), "", TieuDeCotFont, StrFormatMiddleCenter)
        Next
        ' Each range is taken by position, so these assignments must follow the order of Groups
        ' and GroupTexts.
        rKhoiLuong = GroupRanges(0) : rDonGiaGoc = GroupRanges(1) : rDonGiaTB = GroupRanges(2) : rCLGiaTB = GroupRanges(3)
        rDonGiaTBxHS = GroupRanges(4) : rCLGiaTBxHS = GroupRanges(5) : rBuGia = GroupRanges(6) : rDonGiaHT = GroupRanges(7) : rCLGiaHT = GroupRanges(8)

        Dim x As Integer = RowHeaderWidth
        For i As Integer = 0 To ColIndex_MoreInfo
            ' Columns left of StartColumn get width 0. The first visible column therefore starts
            ' at the row header, and DrawHeaders skips the hidden ones.
            Dim cw As Integer = If(i >= StartColumn, Me(i), 0)
            ' Columns 6 to 26 belong to a group and take a one-row title in row 4, under the
            ' group. Any other column takes a single title spanning rows 3 and 4, 44 pixels high.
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
        ' The ranges are rebuilt on every paint, so the scroll position, widths and names in
        ' effect at that moment are used.
        Call InitHeaderRanges()
        If Not InitHeaderRangesOK Then Exit Sub
        ' Fills the top band and the left band before anything is drawn over them.
        gr.FillRectangle(New SolidBrush(ColumnTitleBackColor), New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight))
        gr.FillRectangle(New SolidBrush(ColumnTitleBackColor), New Rectangle(0, 0, RowHeaderWidth, PicSize.Height))
        gr.DrawLine(HeaderGridPen, 1, ColumnHeaderHeight, RowHeaderWidth - 1, ColumnHeaderHeight)
        Dim _top As Integer = ColumnHeaderHeight
        Dim Titles() As Range = {rTieuDeBang, rTenCongTrinh, rTenHangMuc}
        ' Each title row is drawn and registered with SheetView at its running top. This lets
        ' SheetView map a y position back to rows 0 to 2.
        For r As Integer = 0 To 2
            Titles(r).Draw(gr, False)
            SheetView.ReDrawRowHeaderCell(gr, r, _top, RowHeaderWidth, Titles(r).Height)
            SheetView.RowAdd(r, Titles(r).Rectangle)
            _top += Titles(r).Height
        Next
        For Each g As Range In New Range() {rKhoiLuong, rDonGiaGoc, rDonGiaTB, rCLGiaTB, rDonGiaTBxHS, rCLGiaTBxHS, rBuGia, rDonGiaHT, rCLGiaHT}
            ' A group whose width works out to 0 is not drawn.
            If g.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, g.Rectangle)
                g.Draw(gr, False)
                gr.DrawRectangle(GridPen, g.Rectangle)
            End If
        Next
        For i As Integer = 0 To ColIndex_MoreInfo
            If rTieuDeCot(i).Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rTieuDeCot(i).Rectangle)
                rTieuDeCot(i).Draw(gr, False)
                gr.DrawRectangle(GridPen, rTieuDeCot(i).Rectangle)
            End If
        Next
        ' Rows 3 and 4 have no single range. After their cells are drawn, they are registered as
        ' strips across the whole grid width.
        SheetView.ReDrawRowHeaderCell(gr, 3, _top, RowHeaderWidth, RowHeights(3))
        SheetView.RowAdd(3, New Rectangle(RowHeaderWidth, _top, GridRec.Width, RowHeights(3)))
        _top += RowHeights(3)
        SheetView.ReDrawRowHeaderCell(gr, 4, _top, RowHeaderWidth, RowHeights(4))
        SheetView.RowAdd(4, New Rectangle(RowHeaderWidth, _top, GridRec.Width, RowHeights(4)))
    End Sub

End Class
