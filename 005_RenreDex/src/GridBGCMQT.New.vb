' Lays out the machine price supplement sheet and keeps its row data. The constructor sets the
' column indexes, widths and header row heights, creates the empty table and attaches the menu and
' control handlers. TinhLaiBuGia recomputes one edited row and then its machine's total, reaching
' every row by RowIndex through the DataRow lookup. InitHeaderRanges turns MyGD, MyCT and the
' column titles into the rTieuDe ranges. DrawHeaders paints those ranges only after
' InitHeaderRanges has succeeded, which is what the InitHeaderRangesOK flag records.
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports RenreDex.Zendaria.WelroVan.GridFunctions

''' <summary>
''' Written for the build from the rest of GridBGCMQT (the first commit has no part with these): the machine price
''' supplement sheet's table (columns in the order its NewRowArr callers pass them), the set-up of the sheet, its
''' header ranges and their drawing, the mouse state of the other parts and the controls that GridBGCMQT.Designer
''' creates but no part declares. The menu handlers that have no Handles clause are joined here.
''' </summary>
Partial Public Class GridBGCMQT

    Private components As System.ComponentModel.IContainer
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chk_HienMSVT As System.Windows.Forms.CheckBox
    Friend WithEvents mnu_CachTinhGiaHTTL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LoadGiaNL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_NLThem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_NLXoa As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ReportErr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SaveGiaNL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TDNL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TinhGiaGocNCLaiMay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TuDongNoiSuyGiaGocNC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pn_Split_CheckBar As System.Windows.Forms.Panel

    Friend Property MyParent As uMayQT
    Friend txt_TieuDeBang As String = "BẢNG TÍNH BÙ GIÁ CA MÁY"
    Friend StartSelectedCell As Range
    Private MouseDownPoint As Point
    Private MouseMode As String = ""
    Private MouseDownColumn As Integer
    Private MouseDownColumnLeft As Integer
    Private FrontX As Integer
    ''' <summary>
    ''' Set only at the end of InitHeaderRanges, so it stays False while MyGD is Nothing and
    ''' DrawHeaders paints nothing until then.
    ''' </summary>
    Private InitHeaderRangesOK As Boolean

    Public Sub New()
        InitializeComponent()
        ' These indexes must follow the column order that DataClear adds and NewRowArr returns:
        ' State is 0 and MoreInfo is 17, so each per-column array needs 18 entries.
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSVT = 2 : ColIndex_TenVT = 3 : ColIndex_DVTinh = 4
        ColIndex_KLDM = 5 : ColIndex_NLPhu = 6 : ColIndex_Tong = 7 : ColIndex_GiaGoc = 8 : ColIndex_HeSo = 9
        ColIndex_GiaHT = 10 : ColIndex_CLGia = 11 : ColIndex_BuGia = 12 : ColIndex_LoaiHP = 13
        ColIndex_RowIndex = 14 : ColIndex_Height = 15 : ColIndex_LastTime = 16 : ColIndex_MoreInfo = 17
        ' A width of 0 hides State, HeSo, LoaiHP and the four bookkeeping columns; ColWidth reads
        ' this array directly, so it must keep one entry for each index from 0 to 17.
        ColWidths = New Integer() {0, 35, 70, 260, 50, 70, 60, 80, 90, 0, 90, 90, 100, 0, 0, 0, 0, 0}
        ' Indexed by header row: title 30, project 20, item 20, group titles 0 and column titles
        ' 24, so StartDataRow 5 is the first row after these five.
        RowHeights = New Integer() {30, 20, 20, 0, 24}
        StartDataRow = 5
        StartRow = StartDataRow
        RowHeaderWidth = 27
        ColumnHeaderHeight = 20
        DefaultRowHeight = 20
        EnableCellColor = Color.White
        EnableCellBrush = New SolidBrush(EnableCellColor)
        ErrorCellBrush = New SolidBrush(Color.FromArgb(255, 200, 200))
        GridDotPen = New Pen(Color.Gray)
        HeaderGridPen = New Pen(Color.FromArgb(172, 168, 153))
        ErrorCells = New Hashtable
        ' TaoMangTieuDeCot supplies txt_ColHeaders; ReDim to ColIndex_MoreInfo gives slots 0 to
        ' 17, the same bounds the header loops use.
        TaoMangTieuDeCot()
        ReDim rTieuDeCot(ColIndex_MoreInfo)
        ' The selection and its anchor both start on the first data row, in the code column.
        RangeSelected = New Range(StartDataRow, ColIndex_MSVT, 1, 1)
        StartSelectedCell = New Range(StartDataRow, ColIndex_MSVT, 1, 1)
        SheetView = New cSheetView
        SheetView.MyParent = Me
        ' Must run before any lookup so that the table exists with its RowIndex key; the RowCount
        ' and DataRow members still return 0 or Nothing when _Data is Nothing.
        DataClear()
        ' These members have no Handles clause, so each is attached once here; adding a Handles
        ' clause as well would run the handler twice per event.
        AddHandler Me.Load, AddressOf GridTHM_Load
        AddHandler Me.SizeChanged, AddressOf GridPTVT_SizeChanged
        AddHandler mnu_NLThem.Click, AddressOf mnu_NLThem_Click
        AddHandler chk_HienMSVT.CheckedChanged, AddressOf chk_HienMSVT_CheckedChanged
        AddHandler mnu_TDNL.Click, AddressOf mnu_TDNL_Click
        AddHandler Button1.Click, AddressOf Button1_Click
        AddHandler mnu_ReportErr.Click, AddressOf mnu_ReportErr_Click
        AddHandler mnu_TuDongNoiSuyGiaGocNC.CheckedChanged, AddressOf mnu_TuDongNoiSuyGiaGocNC_CheckedChanged
        AddHandler mnu_TuDongNoiSuyGiaGocNC.Click, AddressOf mnu_TuDongNoiSuyGiaGocNC_Click
        AddHandler mnu_CachTinhGiaHTTL.Click, AddressOf mnu_CachTinhGiaHTTL_Click
        AddHandler mnu_TinhGiaGocNCLaiMay.Click, AddressOf mnu_TinhGiaGocNCLaiMay_Click
        AddHandler mnu_LoadGiaNL.Click, AddressOf mnu_LoadGiaNL_Click
        AddHandler mnu_SaveGiaNL.Click, AddressOf mnu_SaveGiaNL_Click
        AddHandler ucs_LuongNCs.SelectedIndexChanged, AddressOf ucs_LuongNCs_SelectedIndexChanged
        AddHandler ucs_DMHaoPhi.SelectedIndexChanged, AddressOf ucs_DMHaoPhi_SelectedIndexChanged
    End Sub

    ''' <summary>Width of column index, 0 for a hidden one.</summary>
    Friend Default ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            ' There is no bounds check, so an index outside 0 to 17 throws
            ' IndexOutOfRangeException.
            Return ColWidths(index)
        End Get
    End Property

#Region "Data"
    Private Sub DataClear()
        ' Replaces the whole table, so any earlier rows and the references to it are dropped.
        _Data = New DataTable
        ' The fourteen shown columns are typed as String, and the arithmetic reads them back
        ' through ToDbl with a default.
        For Each c As String In New String() {"State", "STT", "MSVT", "TenVT", "DVTinh", "KLDM", "NLPhu", "Tong", "GiaGoc", "HeSo", "GiaHT", "CLGia", "BuGia", "LoaiHP"}
            _Data.Columns.Add(c, GetType(String))
        Next
        _Data.Columns.Add("RowIndex", GetType(Integer))
        _Data.Columns.Add("Height", GetType(Integer))
        _Data.Columns.Add("LastTime", GetType(String))
        _Data.Columns.Add("MoreInfo", GetType(String))
        ' The key on RowIndex is what Rows.Find uses; adding a second row with the same RowIndex
        ' raises a ConstraintException.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub

    Private Function NewRowArr(ByVal zState As String, ByVal zSTT As Object, ByVal zMSVT As String, ByVal zTenVT As String, ByVal zDVTinh As String _
                , ByVal zKLDM As Object, ByVal zNLPhu As Object, ByVal zTong As Object, ByVal zGiaGoc As Object, ByVal zHeSo As Object _
                , ByVal zGiaHT As Object, ByVal zCLGia As Object, ByVal zBuGia As Object, ByVal zLoaiHP As String _
                , ByVal zRowIndex As Integer, ByVal zHeight As Integer, ByVal zLastTime As String, ByVal zMoreInfo As String) As Object()
        ' Positions must match the columns from DataClear, for example zRowIndex at position 14,
        ' which is ColIndex_RowIndex.
        Return New Object() {zState, zSTT, zMSVT, zTenVT, zDVTinh, zKLDM, zNLPhu, zTong, zGiaGoc, zHeSo, zGiaHT, zCLGia, zBuGia, zLoaiHP,
                             zRowIndex, zHeight, zLastTime, zMoreInfo}
    End Function

    ''' <summary>The sheet's table (the item keeps a copy of it: cGiaiDoan.GridData_BuGiaCM).</summary>
    Friend ReadOnly Property Data As DataTable
        Get
            Return _Data
        End Get
    End Property


    ''' <summary>The row whose RowIndex is RowIndex, Nothing when there is none.</summary>
    Friend ReadOnly Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            If _Data Is Nothing Then Return Nothing
            ' Find returns Nothing when no row carries that key, and the callers test for this.
            Return _Data.Rows.Find(RowIndex)
        End Get
    End Property

    Friend ReadOnly Property RowCount As Integer
        Get
            If _Data Is Nothing Then Return 0
            Return _Data.Rows.Count
        End Get
    End Property

    Friend ReadOnly Property LastRowIndex As Integer
        Get
            ' It is -1 on an empty table, and it equals the highest RowIndex only when the
            ' RowIndex values run from 0 without gaps.
            Return RowCount - 1
        End Get
    End Property
#End Region

    ''' <summary>
    ''' After an edit of row RowIndex: its total quantity (norm x extra coefficient), its price difference (site price
    ''' less base price) and its supplement (total x difference), then the supplement of its machine (the sum of the
    ''' rows under it).
    ''' </summary>
    Private Sub TinhLaiBuGia(ByVal RowIndex As Integer)
        Dim dr As DataRow = DataRow(RowIndex)
        If dr Is Nothing Then Exit Sub
        ' Rows typed "M" are not recomputed from their own cells; they only receive the sum below.
        If BrameNix.Converts.ToStr(dr(ColIndex_LoaiHP), "") <> "M" Then
            ' A blank coefficient counts as 1. For example, KLDM 2.5, blank NLPhu, GiaHT 12000 and
            ' GiaGoc 10000 give Tong 2.5, CLGia 2000 and BuGia 5000.
            Dim Tong As Double = BrameNix.Converts.ToDbl(dr(ColIndex_KLDM), 0) * BrameNix.Converts.ToDbl(dr(ColIndex_NLPhu), 1)
            Dim CL As Double = BrameNix.Converts.ToDbl(dr(ColIndex_GiaHT), 0) - BrameNix.Converts.ToDbl(dr(ColIndex_GiaGoc), 0)
            dr(ColIndex_Tong) = Tong
            dr(ColIndex_CLGia) = CL
            dr(ColIndex_BuGia) = Tong * CL
        End If
        ' The machine row above RowIndex and the end of its block bound the sum; with no machine
        ' row the edit stays local.
        Dim may As DataRow = PrevMayRow(RowIndex)
        If may Is Nothing Then Exit Sub
        Dim mayIndex As Integer = CInt(may(ColIndex_RowIndex))
        Dim last As Integer = EndMayRowIndex(mayIndex)
        Dim sum As Double = 0
        ' Missing rows are skipped and blank supplements count as 0. For example, a machine at 10
        ' with rows 11 to 13 holding 5000, 3000 and blank totals 8000.
        For i As Integer = mayIndex + 1 To last
            Dim r As DataRow = DataRow(i)
            If r IsNot Nothing Then sum += BrameNix.Converts.ToDbl(r(ColIndex_BuGia), 0)
        Next
        ' The total is overwritten rather than added to, so repeated calls give the same value.
        may(ColIndex_BuGia) = sum
    End Sub

    ''' <summary>A fuel row is not edited in place: its price is set in the fuel price dialog.</summary>
    Private Sub Show_SuaGiaNL(ByVal sr As DataRow, ByVal MSNhienLieu As String)
        ' Neither argument is used: whichever row was chosen, the load-fuel-price menu handler
        ' runs with the sheet as sender.
        mnu_LoadGiaNL_Click(Me, EventArgs.Empty)
    End Sub

#Region "Headers"
    ''' <summary>The title, project and item rows over the whole width, and one title cell a column (row 4, as GetRange reads it; the group titles of row 3 take no height).</summary>
    Private Sub InitHeaderRanges()
        ' Without MyGD nothing is built and InitHeaderRangesOK stays False.
        If MyGD Is Nothing Then Exit Sub
        If txt_ColHeaders Is Nothing Then TaoMangTieuDeCot()
        Dim dx As Integer = RowHeaderWidth
        ' The width runs from the right edge of the row header to the right edge of the last
        ' column, so the banner rows span every visible column.
        Dim w As Integer = ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - dx
        Dim dy As Integer = ColumnHeaderHeight
        ' dy starts below the 20-pixel column header band, so the title sits at 20, the project at
        ' 50, the item at 70 and the column titles at 90; row 3 adds no height.
        rTieuDeBang = New Range(0, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(0), txt_TieuDeBang, "", TieuDeBangFont, StrFormatBottomCenter)
        dy += rTieuDeBang.Height
        rTenCongTrinh = New Range(1, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(1), BeginCTHeader & MyCT.TenCT, "", TenCongTrinhFont, StrFormatMiddleLeft)
        dy += rTenCongTrinh.Height
        rTenHangMuc = New Range(2, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(2), BeginHMHeader & MyGD.TenHM, "", TenHMFont, StrFormatMiddleLeft)
        dy += rTenHangMuc.Height
        Dim x As Integer = RowHeaderWidth
        For i As Integer = 0 To ColIndex_MoreInfo
            ' Me(i) is the ColWidth default property; columns left of StartColumn get width 0, so
            ' x reaches the first visible column at RowHeaderWidth.
            Dim cw As Integer = If(i >= StartColumn, Me(i), 0)
            rTieuDeCot(i) = New Range(4, i, 1, 1, x, dy, cw, RowHeights(4), txt_ColHeaders(i), "", TieuDeCotFont, StrFormatMiddleCenter)
            x += cw
        Next
        InitHeaderRangesOK = True
    End Sub

    ''' <summary>Paints the header band and the header rows.</summary>
    Private Sub DrawHeaders()
        If Not InitHeaderRangesOK Then Exit Sub
        Dim back As New SolidBrush(AppMain.ColumnTitleBackColor)
        ' The top band and the left strip are filled before any text is drawn, so the titles are
        ' painted over the title colour.
        gr.FillRectangle(back, New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight))
        gr.FillRectangle(back, New Rectangle(0, 0, RowHeaderWidth, PicSize.Height))
        gr.DrawLine(HeaderGridPen, 1, ColumnHeaderHeight, RowHeaderWidth - 1, ColumnHeaderHeight)
        For Each r As Range In New Range() {rTieuDeBang, rTenCongTrinh, rTenHangMuc}
            gr.DrawString(BrameNix.Converts.ToStr(r.Value, ""), r.Font, Brushes.Black, r.Rectangle, r.StringFormat)
        Next
        For i As Integer = 0 To ColIndex_MoreInfo
            Dim r As Range = rTieuDeCot(i)
            ' Hidden or scrolled-off columns have zero width and are skipped, so their titles are
            ' never painted.
            If r Is Nothing OrElse r.Width <= 0 Then Continue For
            gr.FillRectangle(back, r.Rectangle)
            gr.DrawRectangle(GridDotPen, r.Rectangle)
            gr.DrawString(BrameNix.Converts.ToStr(r.Value, ""), r.Font, Brushes.Black, r.Rectangle, r.StringFormat)
        Next
    End Sub
#End Region
End Class
