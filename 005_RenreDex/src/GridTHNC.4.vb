' Written for the build: what GridTHNC (the labour summary) needs from its first-commit files and its callers and the
' first commit lacks: the controls its designer creates but no part declares, the column indexes (the summary
' sheets' common layout, as GridTHMQT has it: GridFunctions links 'Tổng hợp nhân công'!L/Y/AA to TTGiaGoc/TTGiaHT/
' TTCLGiaHT), the set-up, the table (Data, DataRow, RowCount, LastRowIndex), its filling from the item's CTVT (labour
' rows added up per labour kind, one total row SUMVT), the header ranges its DrawHeaders paints, Draw (rows through the
' shared mSheetDraw), the view switches its handlers set, and the joining of the handlers nothing joins.
Imports System.Windows.Forms
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports RenreDex.Zendaria.WelroVan.GridFunctions

Partial Public Class GridTHNC

    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label2, Label3, Label4, Label6 As Label
    Friend WithEvents Panel2, Panel3, pn_Bottom, pn_Right As Panel
    Friend WithEvents VScrollBar1 As VScrollBar
    Friend WithEvents HScrollBar1 As HScrollBar
    Friend WithEvents txt_Focus As TextBox
    Friend WithEvents chk_AutoChangeColumnHeader, chk_AutoHideAHCot, chk_HienDVCV, chk_HienMSCV, chk_HienSTTCV As CheckBox
    Friend WithEvents mnu_BangDayDu, mnu_bangGiaHTChiTiet As ToolStripMenuItem
    Friend WithEvents pic_AnHienCot As PictureBox

    ''' <summary>
    ''' New assigns these the same positions GridTHMQT uses: 0 to 26 for the visible layout, with
    ''' MoreInfo at 32. The order of ColumnNames matches them.
    ''' </summary>
    Friend ColIndex_State, ColIndex_STT, ColIndex_MSVT, ColIndex_MSDM, ColIndex_TenVT, ColIndex_DVTinh, _
        ColIndex_KLDM, ColIndex_KLHS, ColIndex_KLVT, ColIndex_GiaGoc, ColIndex_TTGiaGoc, ColIndex_GiaTB, ColIndex_TTGiaTB, _
        ColIndex_CLGiaTB, ColIndex_TTCLGiaTB, ColIndex_HSGiaTB, ColIndex_GiaTBxHS, ColIndex_TTGiaTBxHS, ColIndex_CLGiaTBxHS, _
        ColIndex_TTCLGiaTBxHS, ColIndex_BuGia, ColIndex_TTBuGia, ColIndex_GiaHT, ColIndex_TTGiaHT As Integer
    ''' <summary>
    ''' StartRow is the first data row on screen: StartDataRow plus the vertical scroll value.
    ''' StartDataRow is 5, below the five header rows.
    ''' </summary>
    Friend StartRow As Integer, StartDataRow As Integer, DefaultRowHeight As Integer = 20
    ''' <summary>
    ''' Set as the last step of New. Draw and OnVisibleChanged do nothing until then.
    ''' </summary>
    Private MeLoadOK As Boolean
    ''' <summary>Show the works under each labour kind (chk_HienCV), and which of their columns.</summary>
    Friend HienChiTietKL As Boolean = False
    Friend HienSTTCV As Boolean = True, HienMSCV As Boolean = True, HienDVCV As Boolean = True
    Friend AutoChangeColumnHeader As Boolean = True
    ''' <summary>
    ''' When set, FillData repeats the mnu_ChiHienVTCoCL_Click handling after each refill.
    ''' </summary>
    Friend ChiHienVTCoCL As Boolean = False
    Private AnHienCot_MD As Point
    ''' <summary>
    ''' The current cell selection. A mouse down starts it, a left-button drag widens it, and Draw
    ''' paints it over the rows.
    ''' </summary>
    Private RangeSelected As Range
    Friend Event RangeSelectionChanged As RangeSelectionChangedEventHandler

    ''' <summary>
    ''' One name per column, 34 in index order. New creates the DataTable columns from this list, so
    ''' a column's ordinal in Data equals its ColIndex value.
    ''' </summary>
    Private Shared ReadOnly ColumnNames() As String = {"State", "STT", "MSVT", "MSDM", "TenVT", "DVTinh", "KLTC", "KLDM", "KLHS", "KLVT",
        "GiaGoc", "TTGiaGoc", "GiaTB", "TTGiaTB", "CLGiaTB", "TTCLGiaTB", "HSGiaTB", "GiaTBxHS", "TTGiaTBxHS", "CLGiaTBxHS",
        "TTCLGiaTBxHS", "BuGia", "TTBuGia", "GiaHT", "TTGiaHT", "CLGiaHT", "TTCLGiaHT", "LoaiHP", "LVL", "RowIndex", "Height",
        "LastTime", "MoreInfo", "TLRowIndex"}
    ''' <summary>
    ''' Titles for columns 0 to 26 only. InitHeaderRanges gives any column past the end of this list
    ''' an empty title.
    ''' </summary>
    Private Shared ReadOnly ColTitles() As String = {"", "STT", "Mã hiệu", "Mã ĐM", "Loại nhân công", "Đơn vị", "KL thi công",
        "KL định mức", "Hệ số", "Hao phí", "Giá gốc", "Thành tiền", "Giá TB", "Thành tiền", "Chênh lệch", "Thành tiền", "Hệ số",
        "Giá TB x HS", "Thành tiền", "Chênh lệch", "Thành tiền", "Bù giá", "Thành tiền", "Giá HT", "Thành tiền", "Chênh lệch",
        "Thành tiền"}

    Public Sub New()
        InitializeComponent()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSVT = 2 : ColIndex_MSDM = 3 : ColIndex_TenVT = 4 : ColIndex_DVTinh = 5
        ColIndex_KLTC = 6 : ColIndex_KLDM = 7 : ColIndex_KLHS = 8 : ColIndex_KLVT = 9
        ColIndex_GiaGoc = 10 : ColIndex_TTGiaGoc = 11 : ColIndex_GiaTB = 12 : ColIndex_TTGiaTB = 13
        ColIndex_CLGiaTB = 14 : ColIndex_TTCLGiaTB = 15
        ColIndex_HSGiaTB = 16 : ColIndex_GiaTBxHS = 17 : ColIndex_TTGiaTBxHS = 18 : ColIndex_CLGiaTBxHS = 19 : ColIndex_TTCLGiaTBxHS = 20
        ColIndex_BuGia = 21 : ColIndex_TTBuGia = 22 : ColIndex_GiaHT = 23 : ColIndex_TTGiaHT = 24
        ColIndex_CLGiaHT = 25 : ColIndex_TTCLGiaHT = 26 : ColIndex_MoreInfo = 32
        ' 34 widths. A width of 0 hides State, MSDM, columns 16 to 22 (coefficient and
        ' compensation) and everything from 27 on. This leaves the quantity, base, average and
        ' site price groups showing.
        ColWidths = New Integer() {0, 35, 70, 0, 220, 50, 80, 80, 60, 90, 90, 110, 90, 110, 90, 110, 0, 0, 0, 0, 0, 0, 0,
                                   90, 110, 90, 110, 0, 0, 0, 0, 0, 0, 0}
        RowHeights = New Integer() {30, 20, 20, 22, 22}
        StartDataRow = 5 : StartRow = StartDataRow
        RowHeaderWidth = 27 : ColumnHeaderHeight = 20
        HeaderBackColor = AppMain.ColumnTitleBackColor
        ColumnTitleBGBrush = New SolidBrush(AppMain.ColumnTitleBackColor)
        GridPen = New Pen(Color.Black)
        HeaderGridPen = New Pen(Color.FromArgb(172, 168, 153))
        txt_TieuDeBang = "BẢNG TỔNG HỢP NHÂN CÔNG"
        ReDim rTieuDeCot(ColIndex_MoreInfo)
        SheetView = New cSheetView With {.MyParent = Me}
        _Data = New DataTable("THNC")
        ' Column types are chosen by name. Counters and row numbers are Integer, codes and text
        ' are String, and every quantity, price and amount is Double.
        For Each c As String In ColumnNames
            Select Case c
                Case "STT", "RowIndex", "Height", "TLRowIndex" : _Data.Columns.Add(c, GetType(Integer))
                Case "State", "MSVT", "MSDM", "TenVT", "DVTinh", "LoaiHP", "LVL", "LastTime", "MoreInfo" : _Data.Columns.Add(c, GetType(String))
                Case Else : _Data.Columns.Add(c, GetType(Double))
            End Select
        Next
        ' RowIndex is the primary key, which lets the DataRow property use Rows.Find. Adding a row
        ' whose RowIndex is a duplicate or missing makes the table throw.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
        AddHandler chk_AutoChangeColumnHeader.CheckedChanged, AddressOf chk_AutoChangeColumnHeader_CheckedChanged
        AddHandler Label2.MouseDown, AddressOf Label2_MouseDown
        AddHandler Label2.MouseMove, AddressOf Label2_MouseMove
        AddHandler chk_HienKL.CheckedChanged, AddressOf chk_HienKL_CheckedChanged
        AddHandler chk_HienGG.CheckedChanged, AddressOf chk_HienGG_CheckedChanged
        AddHandler chk_HienGTB.CheckedChanged, AddressOf chk_HienGTB_CheckedChanged
        AddHandler chk_HienGHT.CheckedChanged, AddressOf chk_HienGHT_CheckedChanged
        AddHandler chk_HienCV.CheckedChanged, AddressOf chk_HienCV_CheckedChanged
        AddHandler chk_HienMSCV.CheckedChanged, AddressOf chk_HienMSCV_CheckedChanged
        AddHandler chk_HienSTTCV.CheckedChanged, AddressOf chk_HienSTTCV_CheckedChanged
        AddHandler chk_HienDVCV.CheckedChanged, AddressOf chk_HienDVCV_CheckedChanged
        AddHandler mnu_BangDayDu.Click, AddressOf mnu_BangDayDu_Click
        AddHandler mnu_bangGiaHTChiTiet.Click, AddressOf mnu_bangGiaHTChiTiet_Click
        AddHandler mnu_ChiHienVTCoCL.Click, AddressOf mnu_ChiHienVTCoCL_Click
        ' Set last, so nothing above can make Draw run on a half-built control.
        MeLoadOK = True
    End Sub

    Friend ReadOnly Property Data() As DataTable
        Get
            Return _Data
        End Get
    End Property

    Private ReadOnly Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            ' Returns Nothing when no row has that RowIndex.
            Return _Data.Rows.Find(RowIndex)
        End Get
    End Property

    Private ReadOnly Property RowCount() As Integer
        Get
            Return _Data.Rows.Count
        End Get
    End Property

    ''' <summary>The last row (the total row once filled); the row above the first data row while empty.</summary>
    Friend ReadOnly Property LastRowIndex() As Integer
        Get
            ' An empty table gives StartDataRow - 1, which is 4. Otherwise the result is the
            ' largest RowIndex, read through DataTable.Compute; for example, rows 5 to 12 give 12.
            If _Data.Rows.Count = 0 Then Return StartDataRow - 1
            Return CInt(_Data.Compute("MAX(RowIndex)", ""))
        End Get
    End Property

    ''' <summary>
    ''' The labour rows (LoaiHP NC) of the item's CTVT added up per labour kind (MSVT, name, unit): hao phí (KLVT) is the
    ''' sum of KL, prices are the kind's, each amount is quantity x price and each difference is the price less the base
    ''' price (giá gốc); a last row SUMVT holds the totals.
    ''' </summary>
    Friend Function FillData() As Boolean
        ' Cleared first, so every False return leaves an empty table rather than the previous
        ' item's rows.
        _Data.Rows.Clear()
        If CurentHM Is Nothing Then Return False
        ' A missing or empty CTVT is built once through TaoCTVT and then checked again. If it is
        ' still missing, there is nothing to fill.
        If CurentHM.CTVT Is Nothing OrElse CurentHM.CTVT.Data Is Nothing OrElse CurentHM.CTVT.Data.Rows.Count = 0 Then TaoCTVT()
        If CurentHM.CTVT Is Nothing OrElse CurentHM.CTVT.Data Is Nothing Then Return False
        ' Each labour kind with the works that use it below, which the export's totals of a kind add up (mExport_THNC).
        mTongHopVT.Fill(_Data, CurentHM.CTVT.Data, StartDataRow, New String()() {New String() {"LoaiHP='NC'", ""}}, False, False, "TỔNG NHÂN CÔNG", CurentHM.TLData.Data)
        ' Applies the filter for rows with a difference again, since the refill brought back every
        ' row.
        If ChiHienVTCoCL Then mnu_ChiHienVTCoCL_Click(Nothing, Nothing)
        ' One scroll step per row. With 10 rows the value runs 0 to 9, which puts StartRow at 5 to
        ' 14; an empty table gives a maximum of 0.
        VScrollBar1.Maximum = Math.Max(0, _Data.Rows.Count - 1)
        ' Horizontal scrolling moves one column per step, up to MoreInfo (32).
        HScrollBar1.Maximum = ColIndex_MoreInfo
        Return True
    End Function

    ''' <summary>The ranges of the title rows and the column titles (row 3 the groups, row 4 the grouped columns).</summary>
    Private Sub InitHeaderRanges()
        ' Needs both the item and the project for the title rows. Without them it exits and does
        ' not set InitHeaderRangesOK.
        If CurentHM Is Nothing OrElse MyCT Is Nothing Then Exit Sub
        Dim dx As Integer = RowHeaderWidth
        Dim w As Integer = ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - dx
        Dim dy As Integer = ColumnHeaderHeight
        rTieuDeBang = New Range(0, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(0), txt_TieuDeBang, "", TieuDeBangFont, StrFormatBottomCenter)
        dy += RowHeights(0)
        rTenCongTrinh = New Range(1, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(1), BeginCTHeader & MyCT.TenCT, "", TenCongTrinhFont, StrFormatMiddleLeft)
        dy += RowHeights(1)
        rTenHangMuc = New Range(2, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(2), BeginHMHeader & CurentHM.TenHM, "", TenHMFont, StrFormatMiddleLeft)
        dy += RowHeights(2)
        ' Six groups. The coefficient and compensation groups are left out because their columns
        ' have zero width in this sheet.
        Dim Groups()() As Integer = {New Integer() {ColIndex_KLTC, ColIndex_KLVT}, New Integer() {ColIndex_GiaGoc, ColIndex_TTGiaGoc},
            New Integer() {ColIndex_GiaTB, ColIndex_TTGiaTB}, New Integer() {ColIndex_CLGiaTB, ColIndex_TTCLGiaTB},
            New Integer() {ColIndex_GiaHT, ColIndex_TTGiaHT}, New Integer() {ColIndex_CLGiaHT, ColIndex_TTCLGiaHT}}
        Dim Texts() As String = {"Khối lượng", "Giá gốc", "Giá thông báo", "Chênh lệch giá TB", "Giá hiện trường", "Chênh lệch giá HT"}
        Dim R(Groups.Length - 1) As Range
        For g As Integer = 0 To Groups.Length - 1
            Dim gw As Integer = 0
            For c As Integer = Groups(g)(0) To Groups(g)(1)
                ' Only columns from StartColumn on are counted, so a group that is partly scrolled
                ' off shrinks. With StartColumn 8, the quantity group is 60 + 90 = 150 pixels wide
                ' instead of 310.
                If c >= StartColumn Then gw += ColWidths(c)
            Next
            R(g) = New Range(3, Groups(g)(0), 1, Groups(g)(1) - Groups(g)(0) + 1, ColumnLeft(Groups(g)(0), ColWidths, RowHeaderWidth, StartColumn),
                             dy, gw, RowHeights(3), Texts(g), "", TieuDeCotFont, StrFormatMiddleCenter)
        Next
        ' Assigned by position, so this order must follow Groups and Texts.
        rKhoiLuong = R(0) : rDonGiaGoc = R(1) : rDonGiaTB = R(2) : rCLGiaTB = R(3) : rDonGiaHT = R(4) : rCLGiaHT = R(5)
        Dim x As Integer = RowHeaderWidth
        For i As Integer = 0 To ColIndex_MoreInfo
            Dim cw As Integer = If(i >= StartColumn, ColWidths(i), 0)
            Dim t As String = If(i < ColTitles.Length, ColTitles(i), "")
            ' Grouped columns 6 to 26 get a title in row 4, under their group. The remaining
            ' columns span rows 3 and 4.
            If i >= ColIndex_KLTC AndAlso i <= ColIndex_TTCLGiaHT Then
                rTieuDeCot(i) = New Range(4, i, 1, 1, x, dy + RowHeights(3), cw, RowHeights(4), t, "", TieuDeCotFont, StrFormatMiddleCenter)
            Else
                rTieuDeCot(i) = New Range(3, i, 2, 1, x, dy, cw, RowHeights(3) + RowHeights(4), t, "", TieuDeCotFont, StrFormatMiddleCenter)
            End If
            x += cw
        Next
        InitHeaderRangesOK = True
    End Sub

    ''' <summary>Paints the sheet: title rows and column titles (DrawHeaders), the letters, then the rows.</summary>
    Friend Sub Draw()
        ' Nothing is drawn before New finishes, without an item, or when the picture box leaves no
        ' room below the top band.
        If Not MeLoadOK OrElse CurentHM Is Nothing Then Exit Sub
        PicSize = Pic_Main.Size
        If PicSize.Width < 1 OrElse PicSize.Height <= ColumnHeaderHeight Then Exit Sub
        Dim img As Image = Pic_Main.Image
        BitmapUtil.GetGraphics(gr, img, PicSize)
        SheetView.RowHeaderWidth = RowHeaderWidth : SheetView.ColumnHeaderHeight = ColumnHeaderHeight
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        ' SheetView's column geometry and rows are reset on every paint before anything is drawn,
        ' so its lookups follow the current scroll position.
        SheetView.RowClear()
        DrawHeaders()
        mSheetDraw.DrawLetters(gr, SheetView, ColWidths, RowHeaderWidth, ColumnHeaderHeight, StartColumn, ColIndex_MoreInfo, PicSize.Width, Pic_Main.Font)
        ' Data rows start below the top band and the five header rows: 20 + 30 + 20 + 20 + 22 + 22
        ' = 134 pixels.
        Dim Top As Integer = ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2) + RowHeights(3) + RowHeights(4)
        ' Math.Max keeps drawing from the first data row even if StartRow held a smaller value.
        mSheetDraw.DrawRows(gr, SheetView, _Data, ColWidths, RowHeaderWidth, DefaultRowHeight, Math.Max(StartRow, StartDataRow),
                            StartColumn, ColIndex_MoreInfo, Top, PicSize.Width, PicSize.Height, Pic_Main.Font)
        ' The selection is drawn last, so it sits on top of the cells.
        If RangeSelected IsNot Nothing AndAlso RangeSelected.RangeOK Then SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)
        Pic_Main.Image = img
        Pic_Main.Refresh()
    End Sub

    ''' <summary>Fills and paints the sheet when it comes into view.</summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        ' Refills on every show, once StartUpOK is set, so the totals follow changes to the item's
        ' CTVT.
        If Visible AndAlso MeLoadOK AndAlso StartUpOK Then
            FillData()
            Draw()
        End If
    End Sub

    Private Sub Pic_Main_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Pic_Main.Resize
        Draw()
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDown
        ' Focus moves to txt_Focus, whose MouseWheel is also handled below, so wheel scrolling
        ' keeps working after a click.
        txt_Focus.Focus()
        Dim r As Integer = SheetView.GetRowIndexFromY(e.Y)
        Dim c As Integer = SheetView.GetColumnIndexFromX(e.X)
        ' Clicks on the header rows or outside any column are ignored.
        If r < StartDataRow OrElse c < 0 Then Exit Sub
        RangeSelected = New Range(r, c, 1, 1)
        RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
        Draw()
        DoRangeSelectionChanged()
    End Sub

    Private Sub Pic_Main_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseWheel, txt_Focus.MouseWheel
        ' One wheel notch (Delta 120) moves three rows. The result is clamped to the scroll bar's
        ' range, and setting Value redraws through VScrollBar1_ValueChanged.
        Dim p As Integer = VScrollBar1.Value - e.Delta \ 40
        VScrollBar1.Value = Math.Min(Math.Max(0, p), Math.Max(0, VScrollBar1.Maximum))
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged
        ' A scroll value of 0 shows the first data row; a value of 3 starts the view at row 8.
        StartRow = StartDataRow + VScrollBar1.Value
        Draw()
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HScrollBar1.ValueChanged
        ' StartColumn is the first column drawn. InitHeaderRanges and SheetView.SetColumns read it
        ' on the next Draw.
        StartColumn = HScrollBar1.Value
        Draw()
    End Sub

    ''' <summary>Shows or hides the panel of column switches (pn_ShowHideColumns).</summary>
    Private Sub pic_AnHienCot_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pic_AnHienCot.Click
        pn_ShowHideColumns.Visible = Not pn_ShowHideColumns.Visible
        If pn_ShowHideColumns.Visible Then pn_ShowHideColumns.BringToFront()
    End Sub
    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseMove
        If e.Button <> MouseButtons.Left OrElse RangeSelected Is Nothing Then Exit Sub
        Dim r As Integer = SheetView.GetRowIndexFromY(e.Y, -1)
        Dim c As Integer = SheetView.GetColumnIndexFromX(e.X, -1)
        If r < StartDataRow OrElse c < 0 Then Exit Sub
        Dim R0 As Integer = RangeSelected.RowIndex, C0 As Integer = RangeSelected.ColumnIndex
        ' The new range runs from the smaller to the larger row and column, whichever way the
        ' mouse moved. An anchor at (7, 4) with the mouse at (5, 6) gives row 5, column 4, three
        ' rows by three columns.
        Dim N As New Range(Math.Min(R0, r), Math.Min(C0, c), Math.Abs(r - R0) + 1, Math.Abs(c - C0) + 1)
        ' Skips the redraw when the start row and both counts equal those of the current
        ' selection.
        If N.RowIndex = RangeSelected.RowIndex AndAlso N.RowCount = RangeSelected.RowCount AndAlso N.ColumnCount = RangeSelected.ColumnCount Then Exit Sub
        N.Rectangle = SheetView.GetRectangle(N)
        RangeSelected = N
        Draw()
    End Sub

    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseUp
        ' A change of selection is reported when the left button is released, as well as on mouse
        ' down.
        If e.Button = MouseButtons.Left Then DoRangeSelectionChanged()
    End Sub

    ''' <summary>A double click on the title changes the sheet's title (kept with the item).</summary>
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        ' Only a double click on row 0, the table title, opens the prompt.
        If SheetView.GetRowIndexFromY(e.Y, -1) <> 0 Then Exit Sub
        Dim s As String = InputBox("Tiêu đề bảng:", "Tổng hợp nhân công", txt_TieuDeBang)
        ' InputBox also returns an empty answer on Cancel, and an empty answer leaves the title
        ' unchanged.
        If s = "" Then Exit Sub
        ' The new title is stored keyed by the type name, and DA.Changed marks the data as
        ' modified.
        Zendaria.TelteTro.mTelteTro.TieuDeBang(Me.GetType.Name) = s
        txt_TieuDeBang = s
        DA.Changed = True
        Draw()
    End Sub

    Private Sub pn_ShowHideColumns_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pn_ShowHideColumns.Paint
        ' Width - 1 and Height - 1 keep the right and bottom edges inside the panel.
        e.Graphics.DrawRectangle(Pens.Gray, New Rectangle(0, 0, pn_ShowHideColumns.Width - 1, pn_ShowHideColumns.Height - 1))
    End Sub
End Class
