' Draws and manages an estimate grid inside a Windows Forms UserControl, showing a table of work
' items with 24 fixed columns. The grid keeps no rows of its own. Every row read or write goes
' through TLData, which is the object held on AppMain.MyGD, so any code that replaces that object
' changes what the grid shows. Column geometry comes from the Columns array, where widths add up
' from StartColumn, and the header band comes from the five RowHeights entries. Extra per-row
' settings are kept as a compressed StringHash in each row's "Infos" field.
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.EtaData
Imports MiraLio.EtaUnReDo
Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition
Imports FenveVia.Compression.CompressFuns

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because the font adjustment works on this control, whose
        ' designer-created child controls exist only once InitializeComponent has run.
        mSystem.Changed_UI_Fonts_IfNeed(Me)
    End Sub

    ''' <summary>
    ''' Passes the current selection's description, its DataRow, and its row and column indexes to
    ''' subscribers of RangeSelectionChanged. It returns quietly when nothing is selected or
    ''' AppMain.MyGD is Nothing, because TLData reads through MyGD and would otherwise throw.
    ''' Exceptions are reported through mEEr.Report and are not rethrown.
    ''' </summary>
    Friend Sub DoRangeSelectionChanged()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If AppMain.MyGD Is Nothing Then Exit Sub
            RaiseEvent RangeSelectionChanged(RangeSelected.Description, TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.DoRangeSelectionChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the title and group labels to the same texts as their field initializers, then
    ''' rebuilds the header captions, header ranges, expand/collapse image and scroll bar.
    ''' </summary>
    Private Sub MakeNew()
        mStringFormats.MakeStrFormat()
        txt_TieuDeBang = "BẢNG DỰ TOÁN HẠNG MỤC CÔNG TRÌNH"
        txt_DienGiaiKL = "Diễn giải khối lượng"
        txt_DonGia = "Đơn giá"
        txt_ThanhTien = "Thành tiền"
        txt_HSDieuChinh = "Hệ số điều chỉnh"
        txt_CongHangMuc_XL = "CỘNG GIÁ TRỊ XÂY LẮP"
        txt_CongHangMuc_TB = "CỘNG GIÁ TRỊ THIẾT BỊ"
        txt_CongHangMuc = "CỘNG HẠNG MỤC"
        TaoMangTieuDeCot()
        InitHeaderRanges()
        CreateExpandCollapseImage()
        InitScrollBar(-1)
        ' Lays the option checkboxes out from left to right, each placed 2 px after the previous
        ' control's Right edge, with a 4 px gap around the separator panel. Each Left depends on
        ' the control placed just before it, so these lines must keep this order.
        chk_ShowCols_KichThuoc.Left = Label1.Right + 2
        chk_ShowCols_DonGia.Left = chk_ShowCols_KichThuoc.Right + 2
        chk_ShowCols_ThanhTien.Left = chk_ShowCols_DonGia.Right + 2
        chk_ShowCols_VLPhu.Left = chk_ShowCols_ThanhTien.Right + 2
        chk_ShowCols_HeSo.Left = chk_ShowCols_VLPhu.Right + 2
        pn_Split_CheckBar.Left = chk_ShowCols_HeSo.Right + 4
        chk_AnDienGiaiKL.Left = pn_Split_CheckBar.Right + 2
    End Sub

    ''' <summary>
    ''' Returns a new array of the widths in Columns order. Changing an element of the result does
    ''' not resize any column.
    ''' </summary>
    Public ReadOnly Property ColWidths() As Integer()
        Get
            Dim result(Columns.Length - 1) As Integer
            For i As Integer = 0 To Columns.Length - 1
                result(i) = Columns(i).Width
            Next
            Return result
        End Get
    End Property

    ''' <summary>The sheet's table (the item's quantities, TLData.Data), as callers that take any sheet read it late-bound (Form1's save of the sheet to a file).</summary>
    Public ReadOnly Property Data() As DataTable
        Get
            Return TLData.Data
        End Get
    End Property

    ''' <summary>
    ''' With the default RowHeights this is 26 + 20 + 28 = 74 px, the first three header rows.
    ''' </summary>
    Public ReadOnly Property ReportHeaderHeight() As Integer
        Get
            Return RowHeights(0) + RowHeights(1) + RowHeights(2)
        End Get
    End Property

    ''' <summary>
    ''' Covers header rows 3 and 4, which by default gives 20 + 20 = 40 px.
    ''' </summary>
    Public ReadOnly Property GroupHeaderHeight() As Integer
        Get
            Return RowHeights(3) + RowHeights(4)
        End Get
    End Property

    ''' <summary>
    ''' Has no backing field here: both the getter and the setter go straight to
    ''' AppMain.MyGD.TLData. Using it while MyGD is Nothing raises a NullReferenceException.
    ''' </summary>
    Friend Property TLData() As Zendaria.WelroVan.cTLData
        Set(ByVal value As Zendaria.WelroVan.cTLData)
            AppMain.MyGD.TLData = value
        End Set
        Get
            Return AppMain.MyGD.TLData
        End Get
    End Property

    ''' <summary>
    ''' Gives indexed access to a single row through the TLData indexer.
    ''' </summary>
    Private Property DataRow(ByVal RowIndex As Integer) As DataRow
        Set(ByVal value As DataRow)
            TLData(RowIndex) = value
        End Set
        Get
            DataRow = TLData(RowIndex)
        End Get
    End Property

    ''' <summary>
    ''' Only calls Draw; it does no separate fill step.
    ''' </summary>
    Public Sub FillAndDraw()
        Draw()
    End Sub

    ''' <summary>
    ''' Points at the row of the current selection. The getter returns Nothing when there is no
    ''' selection, and the setter does nothing in that case.
    ''' </summary>
    Public Property ActiveRow() As DataRow
        Get
            If RangeSelected Is Nothing Then
                Return Nothing
            Else
                Return TLData(RangeSelected.RowIndex)
            End If
        End Get
        Set(ByVal value As DataRow)
            If Not RangeSelected Is Nothing Then
                TLData(RangeSelected.RowIndex) = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Reads the field as text and returns DefaultValue when the text is empty. Text without the
    ''' sp_iCell marker is used as a literal and is converted with ToDbl when IsDouble is set. Text
    ''' with the marker is parsed into a Range, and that range's Value is returned instead. With
    ''' IsDouble and no default, CDbl(Nothing) gives 0 as the fallback. Any exception is reported
    ''' and DefaultValue is returned.
    ''' </summary>
    Private Function GetCellValue(ByVal DR As DataRow, ByVal ColumnName As String, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal IsDouble As Boolean = False) As Object
        Try
            Dim s As String = ToStr(DR(ColumnName), "")
            If s = "" Then Return DefaultValue
            If Not s.Contains(sp_iCell) Then
                If IsDouble Then Return ToDbl(s, CDbl(DefaultValue))
                Return s
            End If
            Dim refRange As New Range(1, 1, s)
            If IsDouble Then Return ToDbl(refRange.Value, CDbl(DefaultValue))
            Return refRange.Value
        Catch ex As Exception
            mEEr.Report(ex, "GetCellValue", "", Nothing)
            Return DefaultValue
        End Try
    End Function
    Friend Function FillDataIfNeed() As Boolean
        ' Returns False at once when no refill is pending.
        If Not NeedReFillData Then Return False

        AppMain.MyGD.CTVT = Nothing
    End Function

    ''' <summary>
    ''' The "Infos" field holds a StringHash serialized with ToStrX and then compressed. The getter
    ''' decompresses and parses it, and a Nothing row yields an empty hash. Edits to the returned
    ''' hash are stored only when the hash is assigned back through the setter, which serializes and
    ''' compresses the whole hash. A Nothing row is ignored.
    ''' </summary>
    Friend Property RowInfos(ByVal DR As DataRow) As StringHash
        Get
            Dim result As New StringHash("")
            If DR Is Nothing Then Return result

            Return New StringHash(DeCompressString(ToStr(DR("Infos"), ""), ""))
        End Get
        Set(ByVal value As StringHash)
            If DR Is Nothing Then Exit Property

            DR("Infos") = CompressString(value.ToStrX(), "")
        End Set
    End Property

    ''' <summary>
    ''' Reads one key from the row's hash, returning "" for a Nothing row or a missing key. Each
    ''' call decompresses and parses the entire "Infos" text.
    ''' </summary>
    Friend Property RowInfos(ByVal DR As DataRow, ByVal Key As String) As String
        Get
            If DR Is Nothing Then Return ""

            Dim SH As New StringHash(DeCompressString(ToStr(DR("Infos"), ""), ""))

            If SH.ContainsKey(Key) Then
                Return SH(Key, "", True)
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            If DR Is Nothing Then Exit Property

            ' Rebuilds the whole hash before changing one key, so the other keys survive when the
            ' field is written back.
            Dim SH As New StringHash(DeCompressString(ToStr(DR("Infos"), ""), ""))
            SH(Key, "", True) = value
            DR("Infos") = CompressString(SH.ToStrX(), "")
            SH.Clear()
            GC.SuppressFinalize(SH)
            SH = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Defines 24 columns, and their positions match txt_ColHeaders and rTieuDeCot (indexes 0 to
    ''' 23). The third argument is the field name in each row, such as "KL" at index 12. Because the
    ''' grid's columns are the elements of this array, any code that indexes by column number
    ''' depends on this order.
    ''' </summary>
    Friend Columns() As cColumn = {New cColumn(40, "State", "State", "System.String", False), New cColumn(35, "STT", "STT", "System.String", False), New cColumn(80, "MSCV", "MSCV", "System.String", False), New cColumn(300, "Tên công việc", "TenCV", "System.String", False), New cColumn(65, "Đơn vị", "DVTinh", "System.String", False), New cColumn(70, "Tên CK", "TenCK", "System.String", True), New cColumn(70, "Số CK", "SoCK", "System.String", True), New cColumn(70, "Dài", "Dai", "System.String", True), New cColumn(70, "Rộng", "Rong", "System.String", True), New cColumn(70, "Cao", "Cao", "System.String", True), New cColumn(70, "HS phụ", "HSPhu", "System.String", True), New cColumn(70, "KL phụ", "KLPhu", "System.String", True), New cColumn(80, "Khối lượng", "KL", "System.String", False), New cColumn(80, "Vật liệu", "DGVL", "System.String", False), New cColumn(70, "VL phụ", "DGVLp", "System.String", True), New cColumn(80, "Nhân công", "DGNC", "System.String", False), New cColumn(80, "Máy", "DGM", "System.String", False), New cColumn(80, "Vật liệu", "GTVL", "System.String", False), New cColumn(70, "VL phụ", "GTVLp", "System.String", True), New cColumn(80, "Nhân công", "GTNC", "System.String", False), New cColumn(80, "Máy", "GTM", "System.String", False), New cColumn(70, "VL", "HSVL", "System.String", True), New cColumn(70, "NC", "HSNC", "System.String", True), New cColumn(70, "M", "HSM", "System.String", True)}
    ''' <summary>
    ''' Heights of the five header rows. Indexes 0 to 2 make up ReportHeaderHeight and indexes 3 to
    ''' 4 make up GroupHeaderHeight.
    ''' </summary>
    Friend RowHeights() As Integer = {26, 20, 28, 20, 20}
    Friend RowHeaderWidth As Integer = 60
    Friend ColumnHeaderHeight As Integer = 18
    Friend DefaultColumnWidth As Integer = 64
    Friend DefaultRowHeight As Integer = 20
    Friend LastColumnRight As Integer = 0
    Friend MeLoadOK As Boolean = False
    Friend DefaultGridColor As Color = Color.Black
    Friend HeaderBackColor As Color = Color.FromArgb(239, 235, 222)
    Friend HeaderGridColor As Color = Color.FromArgb(126, 125, 104)
    Friend HeaderActiveBackColor As Color = Color.FromArgb(255, 192, 111)
    Friend HeaderActiveGridColor As Color = Color.FromArgb(0, 0, 128)
    Friend HeaderSelectedColor As Color = Color.FromArgb(0, 63, 144)
    Friend SelectedCloudColor As Color = Color.FromArgb(150, 182, 202, 234)
    Friend ColumnTitleBackColor As Color = Color.FromArgb(238, 238, 238)
    Friend ColumnTitleBGBrush As New SolidBrush(ColumnTitleBackColor)
    Friend HeaderGridPen As New Pen(HeaderGridColor)
    Friend MouseMode As String = ""
    Friend StartSelectedCell As New Range(-1, -1, 1, 1)
    Friend NeedReFillData As Boolean = True
    Public txt_TieuDeBang As String = "BẢNG DỰ TOÁN HẠNG MỤC CÔNG TRÌNH"
    ''' <summary>
    ''' In VB an upper bound of 23 gives 24 elements, one for each entry of Columns.
    ''' </summary>
    Public txt_ColHeaders(23) As String
    Public txt_DienGiaiKL As String = "Diễn giải khối lượng"
    Public txt_DonGia As String = "Đơn giá"
    Public txt_ThanhTien As String = "Thành tiền"
    Public txt_HSDieuChinh As String = "Hệ số điều chỉnh"
    Public txt_CongHangMuc_XL As String = "CỘNG GIÁ TRỊ XÂY LẮP"
    Public txt_CongHangMuc_TB As String = "CỘNG GIÁ TRỊ THIẾT BỊ"
    Public txt_CongHangMuc As String = "CỘNG HẠNG MỤC"
    ''' <summary>
    ''' Has one range per column, the same size as txt_ColHeaders.
    ''' </summary>
    Friend rTieuDeCot(23) As Range
    Friend GroupDrawWidth As Integer = 0
    Friend ColWidthsChangedDuringDraw As Boolean = False
    Friend SUM_RowCount As Integer = 1
    Friend ShowTenDG As Boolean = False
    Friend GhiChuDMSuaDoi As Boolean = True
    Friend StartRow As Integer = 5
    Friend StartColumn As Integer = 0
    Friend FrontX As Integer = -1
    Friend MouseDownColumn As Integer = -1
    Friend TimerAutoScroll_For As String = ""
    Friend OldRowFormats_RowIndex As Integer = -1
    Private _IsEditing As Boolean = False
    Private _EditOnF2 As Boolean = False
    Friend Lock_HScrollBar1_ValueChanged As Boolean = False
    Friend Lock_VScrollBar1_ValueChanged As Boolean = False
    Friend CMS_Grid_Cancel As Boolean = False
    Friend Filtered As Boolean = False
    Friend ThayTenCVKhiTraLaiCV As Boolean = True
    Friend InSelectCellIntoFormulaMode As Boolean = False
    Friend ThisEditForSelectCellIntoFormula As Boolean = False
    Private _UnRedo As New cEtaUnReDo()
    Friend DanhDauSaiLechDG_Auto As Boolean = True
    Friend DanhDauSaiLechDG_Epsilon As Integer = 10
    Friend DanhDauSaiLechDG_Color As Color = Color.FromArgb(255, 150, 150)
    Friend frmFindAndReplaceLocation As New Point(-1, -1)
    Friend CurrentLastRowIndex As Integer = 0
    Friend CurrentLastColumnIndex As Integer = 0
    ''' <summary>
    ''' Fills the header captions with the same texts as the Columns captions, index for index. A
    ''' caption changed in one place must also be changed in the other to keep them matching.
    ''' </summary>
    Private Sub TaoMangTieuDeCot()

        txt_ColHeaders(0) = "State"
        txt_ColHeaders(1) = "STT"
        txt_ColHeaders(2) = "MSCV"
        txt_ColHeaders(3) = "Tên công việc"
        txt_ColHeaders(4) = "Đơn vị"

        txt_ColHeaders(5) = "Tên CK"
        txt_ColHeaders(6) = "Số CK"
        txt_ColHeaders(7) = "Dài"
        txt_ColHeaders(8) = "Rộng"
        txt_ColHeaders(9) = "Cao"
        txt_ColHeaders(10) = "HS phụ"
        txt_ColHeaders(11) = "KL phụ"

        txt_ColHeaders(12) = "Khối lượng"

        txt_ColHeaders(13) = "Vật liệu"
        txt_ColHeaders(14) = "VL phụ"
        txt_ColHeaders(15) = "Nhân công"
        txt_ColHeaders(16) = "Máy"

        txt_ColHeaders(17) = "Vật liệu"
        txt_ColHeaders(18) = "VL phụ"
        txt_ColHeaders(19) = "Nhân công"
        txt_ColHeaders(20) = "Máy"
        txt_ColHeaders(21) = "VL"
        txt_ColHeaders(22) = "NC"
        txt_ColHeaders(23) = "M"

    End Sub


    ''' <summary>
    ''' The getter returns -1 for an index outside Columns, and the setter ignores such an index.
    ''' Callers should check for -1 before using a width in arithmetic.
    ''' </summary>
    Friend Property ColumnWidth(ByVal ColumnIndex As Integer) As Integer
        Get
            If ColumnIndex < 0 Then Return -1
            If ColumnIndex > Columns.Length - 1 Then Return -1
            Return Columns(ColumnIndex).Width
        End Get
        Set(ByVal value As Integer)
            If ColumnIndex < 0 Then Exit Property
            If ColumnIndex > Columns.Length - 1 Then Exit Property
            Columns(ColumnIndex).Width = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the x position of a column's left edge: RowHeaderWidth plus the widths of the columns
    ''' from StartColumn up to the one just before it. Columns scrolled off to the left of
    ''' StartColumn return -1. For example, with StartColumn = 0 and the default widths, column 3
    ''' starts at 60 + 40 + 35 + 80 = 215.
    ''' </summary>
    Friend ReadOnly Property ColumnLeft(ByVal ColumnIndex As Integer) As Integer
        Get
            If ColumnIndex < StartColumn Then Return -1
            If ColumnIndex > Columns.Length - 1 Then Return -1
            If ColumnIndex = StartColumn Then Return RowHeaderWidth

            Dim result As Integer = RowHeaderWidth
            For Col As Integer = StartColumn To ColumnIndex - 1
                result += Columns(Col).Width
            Next

            Return result
        End Get
    End Property
End Class
