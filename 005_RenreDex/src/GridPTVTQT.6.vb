Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.WelroVan.GridFunctions

''' <summary>
''' Written for the build from the rest of GridPTVTQT (the first commit has no part with these): the table of the
''' analysis (its columns in the order NewRowArr and the drawing read them), the set-up of the grid, the header
''' ranges and their drawing, the drawing and mouse state, and FillTLRow, which writes one work of the
''' quantities with its materials, labour and machines through WriteVL_VLp_NC_M.
''' </summary>
Partial Public Class GridPTVTQT

    Private components As System.ComponentModel.IContainer
    Friend WithEvents mnu_BangSoSanhDG As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    ''' <summary>
    ''' The strip of this height at the top is painted as header background, and the title rows are
    ''' laid out starting just below it.
    ''' </summary>
    Friend ColumnHeaderHeight As Integer = 20
    Friend DefaultRowHeight As Integer = 20
    Private HeaderGridPen As New Pen(Color.FromArgb(172, 168, 153))
    Private GridRec As Rectangle
    Private PicSize As Size
    Friend MeLoadOK As Boolean
    Friend txt_TieuDeBang As String = "BẢNG PHÂN TÍCH VẬT TƯ"
    Private EditOnF2 As Boolean
    Friend AutoChangeColumnHeader As Boolean = True
    Friend HienVL As Boolean = True
    Friend HienNC As Boolean = True
    Friend HienMay As Boolean = True
    Friend HienTenNhomVatTu As Boolean = True
    Friend HienMSVT As Boolean = True

    Private MouseMode As String = ""
    Private MouseDownPoint As Point
    Private MouseDownColumn As Integer = -1
    Private MouseDownColumnLeft As Integer
    Private FrontX As Integer = -1
    Private StartSelectedCell As Range
    Private AnHienCot_MD As Point
    ''' <summary>
    ''' Set only once InitHeaderRanges has built every range, and DrawHeaders checks it before
    ''' drawing any of them.
    ''' </summary>
    Private InitHeaderRangesOK As Boolean

    ''' <summary>
    ''' InitializeComponent runs first because the AddHandler calls below need its menu items. The
    ''' column indexes are set before TaoMangTieuDeCot, and rTieuDeCot is sized before it is filled.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' These indexes follow the column order of ClearData and NewRowArr, so a column title, a
        ' width and a table column share one position.
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSCV = 2 : ColIndex_TenCV = 3 : ColIndex_DVTinh = 4
        ColIndex_KLTC = 5 : ColIndex_KLDM = 6 : ColIndex_HeSo = 7 : ColIndex_KLVT = 8
        ColIndex_GiaGoc = 9 : ColIndex_TTGiaGoc = 10 : ColIndex_GiaTB = 11 : ColIndex_TTGiaTB = 12 : ColIndex_GiaTBxHS = 13
        ColIndex_GiaHT = 15 : ColIndex_TTGiaHT = 16 : ColIndex_GiaHTxHS = 17 : ColIndex_TTGiaHTxHS = 18
        ColIndex_RowIndex = 20 : ColIndex_Height = 21 : ColIndex_ParentRow = 22 : ColIndex_GroupInfo = 23 : ColIndex_MoreInfo = 24
        ' Columns 14 (amount at the average price x coefficient) and 19 (group of the row) have no index of their own.
        ColWidths = New Integer() {0, 35, 80, 280, 50, 80, 80, 50, 80, 85, 85, 85, 85, 0, 0, 85, 85, 0, 0, 0, 0, 0, 0, 0, 0}
        ' There are five header rows: the title (30), the project (20), the item (20), and two
        ' rows of column titles (22 each). Together they make 114 pixels above the first data row.
        RowHeights = New Integer() {30, 20, 20, 22, 22}
        ' Rows 0 to 4 are the header rows, so data rows start at index 5.
        StartDataRow = 5
        StartRow = StartDataRow
        RowHeaderWidth = 27
        ' ReDim up to ColIndex_MoreInfo gives 25 slots, one title range per table column.
        ReDim rTieuDeCot(ColIndex_MoreInfo)
        TaoMangTieuDeCot()
        SheetView = New cSheetView
        SheetView.MyParent = Me
        ClearData()
        AddHandler Me.Load, AddressOf GridPTVT_Load
        AddHandler Me.SizeChanged, AddressOf GridPTVT_SizeChanged
        AddHandler mnu_BangSoSanhDG.Click, AddressOf mnu_BangSoSanhDG_Click
        AddHandler mnu_BangKhac.Click, AddressOf mnu_BangKhac_Click
        AddHandler mnu_HienVL.Click, AddressOf mnu_HienVL_Click
        AddHandler mnu_HienNC.Click, AddressOf mnu_HienNC_Click
        AddHandler mnu_HienM.Click, AddressOf mnu_HienM_Click
        ' The coefficient menu item is wired to mnu_AnCotHeSo_Click. These items and the checkbox
        ' are hooked up here instead of with Handles clauses.
        AddHandler mnu_HienCotHeSo.Click, AddressOf mnu_AnCotHeSo_Click
        AddHandler mnu_HienMSVT.Click, AddressOf mnu_HienMSVT_Click
        AddHandler mnu_HienTenNhomVT.Click, AddressOf mnu_HienTenNhomVT_Click
        AddHandler chk_HienCotHeSo.CheckedChanged, AddressOf chk_AnCotHeSo_CheckedChanged
    End Sub

    ''' <summary>
    ''' A hidden column (width 0) stays 0, so it takes no space. Any other column gets
    ''' cColumn.hightScreen added, so a stored 80 is laid out as 80 plus that amount.
    ''' </summary>
    Friend Default ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            If ColWidths(index) = 0 Then Return 0
            Return ColWidths(index) + cColumn.hightScreen
        End Get
    End Property

#Region "Data"
    Public ReadOnly Property Data() As DataTable
        Get
            Return _Data
        End Get
    End Property

    ''' <summary>
    ''' Replaces the whole table with an empty one. STT, RowIndex, Height and ParentRow are Integer
    ''' columns, and every other column holds strings.
    ''' </summary>
    Private Sub ClearData()
        _Data = New DataTable
        For Each c As String In New String() {"State", "STT", "MSCV", "TenCV", "DVTinh", "KLTC", "KLDM", "HeSo", "KLVT", _
                                              "GiaGoc", "TTGiaGoc", "GiaTB", "TTGiaTB", "GiaTBxHS", "TTGiaTBxHS", "GiaHT", "TTGiaHT", _
                                              "GiaHTxHS", "TTGiaHTxHS", "Nhom", "RowIndex", "Height", "ParentRow", "GroupInfo", "MoreInfo"}
            If c = "STT" OrElse c = "RowIndex" OrElse c = "Height" OrElse c = "ParentRow" Then
                _Data.Columns.Add(c, GetType(Integer))
            Else
                _Data.Columns.Add(c, GetType(String))
            End If
        Next
        ' RowIndex is the primary key, so the DataRow property can use Rows.Find, and adding a
        ' second row with the same RowIndex throws a ConstraintException.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub

    ''' <summary>The values of one row, in the table's column order.</summary>
    Private Function NewRowArr(ByVal State As Object, ByVal STT As Object, ByVal MSCV As Object, ByVal TenCV As Object, ByVal DVTinh As Object, _
                               ByVal KLTC As Object, ByVal KLDM As Object, ByVal HeSo As Object, ByVal KLVT As Object, _
                               ByVal GiaGoc As Object, ByVal TTGiaGoc As Object, ByVal GiaTB As Object, ByVal TTGiaTB As Object, _
                               ByVal GiaTBxHS As Object, ByVal TTGiaTBxHS As Object, ByVal GiaHT As Object, ByVal TTGiaHT As Object, _
                               ByVal GiaHTxHS As Object, ByVal TTGiaHTxHS As Object, ByVal Nhom As Object, ByVal RowIndex As Object, _
                               ByVal Height As Object, ByVal ParentRow As Object, ByVal GroupInfo As Object, ByVal MoreInfo As Object) As Object()
        ' Rows.Add maps values by position, so this order must match the column list in ClearData
        ' exactly.
        Return New Object() {State, STT, MSCV, TenCV, DVTinh, KLTC, KLDM, HeSo, KLVT, GiaGoc, TTGiaGoc, GiaTB, TTGiaTB, _
                             GiaTBxHS, TTGiaTBxHS, GiaHT, TTGiaHT, GiaHTxHS, TTGiaHTxHS, Nhom, RowIndex, Height, ParentRow, GroupInfo, MoreInfo}
    End Function

    Private ReadOnly Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            ' Returns Nothing when no row has this RowIndex.
            Return _Data.Rows.Find(RowIndex)
        End Get
    End Property

    Private ReadOnly Property RowCount() As Integer
        Get
            Return _Data.Rows.Count
        End Get
    End Property

    ''' <summary>The last row of the table; the row above the first data row while it is empty.</summary>
    Private ReadOnly Property LastRowIndex() As Integer
        Get
            ' On an empty table this returns 4, so the first row added gets index 5, which is
            ' StartDataRow.
            If _Data.Rows.Count = 0 Then Return StartDataRow - 1
            ' Takes the maximum instead of the last row, so the result does not depend on the
            ' order rows were added in.
            Return CInt(_Data.Compute("MAX(RowIndex)", ""))
        End Get
    End Property

    ''' <summary>
    ''' One row of the quantities: the work with its quantity in column F, then, for a work, its materials, auxiliary
    ''' materials, labour and machines (from its resources, VTs) with the coefficients of the quantities sheet.
    ''' Headings of the quantities come as rows without a number.
    ''' </summary>
    Private Function FillTLRow(ByVal TLRow As DataRow, ByRef STT As Integer) As Boolean
        ' Any failure is reported and gives False, but rows this call already added stay in the
        ' table.
        Try
            Dim MSCV As String = CStr(MiraLio.Converts.GetCellValue(TLRow, "MSCV", ""))
            Dim TLRowIndex As Integer = BrameNix.Converts.ToInt(TLRow("RowIndex"), -1)
            ' The new row goes one past the current maximum; on an empty table that is 5.
            Dim CVRowIndex As Integer = LastRowIndex + 1
            Dim KL As Double = MiraLio.Converts.GetCellValue(TLRow, "KL", 0, True)
            ' A work code has at least two characters and does not start with "#". "#1" is a
            ' heading and "A" is not a work, while "AB.123" is a work.
            Dim IsCV As Boolean = MSCV.Length >= 2 AndAlso Not MSCV.StartsWith("#")
            Dim iSTT As Integer = 0
            ' STT is passed ByRef, so only works use up a number and advance the caller's counter;
            ' headings are written with STT 0.
            If IsCV Then
                iSTT = STT
                STT += 1
            End If
            ' For a work, KLTC holds the quantity joined by sp_iCell to a formula that points at
            ' column M of the 'Tiên lượng' sheet, one row below TLRowIndex, so TLRowIndex 9 gives
            ' M10. The row is grouped "CV" with Height 0 and ParentRow -1.
            _Data.Rows.Add(NewRowArr("", iSTT, MSCV, CStr(MiraLio.Converts.GetCellValue(TLRow, "TenCV", "")), CStr(MiraLio.Converts.GetCellValue(TLRow, "DVTinh", "")), _
                                     IIf(IsCV, KL & sp_iCell & "='Tiên lượng'!M" & (TLRowIndex + 1), ""), "", "", "", _
                                     "", "", "", "", "", "", "", "", "", "", "CV", CVRowIndex, 0, -1, "", ""))
            ' A heading ends here with just its own row.
            If Not IsCV Then Return True
            ' The work's row here and its row of the quantities, by item, as the export's analysis sheet links them.
            mRowIndexs.PTVT_TienLuong.Item(AppMain.GDIndex & sp_iDataRow & CVRowIndex) = CStr(TLRowIndex)
            Dim VTs As String = BrameNix.Converts.ToStr(TLRow("VTs"), "")
            ' A work with no resources keeps only its own row.
            If VTs = "" Then Return True
            Dim HPCV As New cHPCV(VTs)
            ' Each coefficient is 1 when the quantities row does not give one.
            Dim HSVL As Double = MiraLio.Converts.GetCellValue(TLRow, "HSVL", 1, True)
            Dim HSNC As Double = MiraLio.Converts.GetCellValue(TLRow, "HSNC", 1, True)
            Dim HSM As Double = MiraLio.Converts.GetCellValue(TLRow, "HSM", 1, True)
            ' Main and auxiliary materials both use the material coefficient HSVL. The groups are
            ' written in order: materials, auxiliary materials, labour, then machines.
            WriteVL_VLp_NC_M(HPCV.VatLieuCs, "VL", KL, HSVL, CVRowIndex, TLRowIndex)
            WriteVL_VLp_NC_M(HPCV.VatLieuPs, "VLP", KL, HSVL, CVRowIndex, TLRowIndex)
            WriteVL_VLp_NC_M(HPCV.NhanCongs, "NC", KL, HSNC, CVRowIndex, TLRowIndex)
            WriteVL_VLp_NC_M(HPCV.Mays, "M", KL, HSM, CVRowIndex, TLRowIndex)
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.FillTLRow", "", Nothing)
            Return False
        End Try
    End Function
#End Region

#Region "Header"
    Private Sub InitHeaderRanges()
        ' Without MyGD nothing is built and the flag is not set by this call.
        If MyGD Is Nothing Then Exit Sub
        Dim dx As Integer = RowHeaderWidth
        ' w runs from the right edge of the row header to the right edge of the last column, so
        ' each title row spans the whole grid.
        Dim w As Integer = ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - dx
        Dim dy As Integer = ColumnHeaderHeight
        ' The three title rows are stacked from the top strip down, and each one moves dy by its
        ' height.
        rTieuDeBang = New Range(0, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(0), txt_TieuDeBang, "", TieuDeBangFont, StrFormatBottomCenter)
        dy += rTieuDeBang.Height
        rTenCongTrinh = New Range(1, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(1), BeginCTHeader & MyCT.TenCT, "", TenCongTrinhFont, StrFormatMiddleLeft)
        dy += rTenCongTrinh.Height
        rTenHangMuc = New Range(2, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(2), BeginHMHeader & MyGD.TenHM, "", TenHMFont, StrFormatMiddleLeft)
        dy += rTenHangMuc.Height
        ' The column titles take rows 3 and 4.
        Dim x As Integer = RowHeaderWidth
        For i As Integer = 0 To ColIndex_MoreInfo
            ' Columns left of StartColumn get width 0, so x starts at the row header edge with the
            ' first visible column. Other columns use the padded width from the default property.
            Dim cw As Integer = If(i >= StartColumn, Me(i), 0)
            ' Each column title spans rows 3 and 4, with a height of 22 + 22 = 44.
            rTieuDeCot(i) = New Range(3, i, 2, 1, x, dy, cw, RowHeights(3) + RowHeights(4), txt_ColHeaders(i), "", TieuDeCotFont, StrFormatMiddleCenter)
            x += cw
        Next
        InitHeaderRangesOK = True
    End Sub

    Private Sub DrawHeaders()
        ' The ranges are rebuilt on each draw, so the titles always follow the current widths and
        ' StartColumn.
        Call InitHeaderRanges()
        If Not InitHeaderRangesOK Then Exit Sub
        ' Paints the top strip and the left row-header strip in the header colour before anything
        ' is drawn over them.
        gr.FillRectangle(New SolidBrush(ColumnTitleBackColor), New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight))
        gr.FillRectangle(New SolidBrush(ColumnTitleBackColor), New Rectangle(0, 0, RowHeaderWidth, PicSize.Height))
        gr.DrawLine(HeaderGridPen, 1, ColumnHeaderHeight, RowHeaderWidth - 1, ColumnHeaderHeight)
        Dim _top As Integer = ColumnHeaderHeight
        Dim Titles() As Range = {rTieuDeBang, rTenCongTrinh, rTenHangMuc}
        For r As Integer = 0 To 2
            Titles(r).Draw(gr, False)
            ' Each title row draws its row header cell and registers its rectangle with SheetView,
            ' and _top moves down by that row's height.
            SheetView.ReDrawRowHeaderCell(gr, r, _top, RowHeaderWidth, Titles(r).Height)
            SheetView.RowAdd(r, Titles(r).Rectangle)
            _top += Titles(r).Height
        Next
        For i As Integer = 0 To ColIndex_MoreInfo
            ' Columns with zero width are skipped, so hidden columns draw no title or border.
            If rTieuDeCot(i).Width > 0 Then
                gr.FillRectangle(Brush_ColTitleBG, rTieuDeCot(i).Rectangle)
                rTieuDeCot(i).Draw(gr, False)
                gr.DrawRectangle(GridPen, rTieuDeCot(i).Rectangle)
            End If
        Next
        ' Rows 3 and 4 are registered one at a time, each as wide as GridRec, even though every
        ' column title spans both of them.
        SheetView.ReDrawRowHeaderCell(gr, 3, _top, RowHeaderWidth, RowHeights(3))
        SheetView.RowAdd(3, New Rectangle(RowHeaderWidth, _top, GridRec.Width, RowHeights(3)))
        _top += RowHeights(3)
        SheetView.ReDrawRowHeaderCell(gr, 4, _top, RowHeaderWidth, RowHeights(4))
        SheetView.RowAdd(4, New Rectangle(RowHeaderWidth, _top, GridRec.Width, RowHeights(4)))
    End Sub
#End Region

End Class
