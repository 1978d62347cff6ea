' This control shows a data table as a grid it draws itself. FillData builds a new DataTable with
' a fixed set of columns, passes it with a Hashtable of options to mTHVL.FillData to fill, loads
' column widths, and publishes the table to Zendaria.SheetLinks. Default header texts can be
' replaced by values from MyGD.getProperties. RefreshScrollMap builds vertical and horizontal
' scroll maps in SheetView from the filtered rows and ColWidths. The scroll bars turn positions
' into StartRow and StartColumn through those maps, and GetRange turns a mouse point into a cell
' range, joining the two header rows 3 and 4 when that fits.
Imports MiraLio
Imports BrameNix
Imports MiraLio.WelroVan
Imports MiraLio.EtaData
Imports Telraren.THVL

Partial Public Class GridTHVLQT
    Inherits UserControl

    ''' <summary>
    ''' Sắp xếp theo tên VT
    ''' </summary>
    ''' <remarks></remarks>
    Friend SapXepTheoTenVT As Boolean

    ''' <summary>
    ''' Dòng bắt đầu của bảng dữ liệu 
    ''' </summary>
    ''' <remarks></remarks>
    Friend StartDataRow As Int32

    ''' <summary>
    ''' The scroll bar handlers do nothing until this is True, so scroll events fired during setup
    ''' do not redraw a grid that is only half built.
    ''' </summary>
    Friend MeLoadOK As Boolean
    ''' <summary>
    ''' Grid rows 0 to 2 form the report header and rows 3 to 4 form the column header; the two
    ''' height properties below sum these entries.
    ''' </summary>
    Friend RowHeights() As Int32
    ''' <summary>
    ''' Indexed by the ColIndex_* values. A width of zero marks a hidden column: ColWidth keeps it
    ''' at zero, GetRange counts only columns with a positive width when joining header cells, and
    ''' MakeHScrollMap builds the horizontal map from these widths.
    ''' </summary>
    Public ColWidths() As Int32
    ''' <summary>
    ''' Supplies the row and column pixel positions and the scroll maps that link scroll bar values
    ''' to grid rows and columns.
    ''' </summary>
    Private SheetView As cSheetView

#Region " Cấu hình bảng THVL "

    Friend WithEvents mnu_SapXepTheoMSVT As ToolStripMenuItem
    Friend WithEvents mnu_SapXepTheoTenVT As ToolStripMenuItem

#End Region

#Region " Data "

    ''' <summary>
    ''' Stored as text under "THVL.ChiHienVTCoCL" in MyGD.getProperties. A read gives False when
    ''' MyGD or its property store is missing. A write is skipped in that case; otherwise it stores
    ''' the value's text and sets DA.Changed. FillData passes the current value on as the
    ''' "ChiHienVTCoCL" option.
    ''' </summary>
    Friend Property ChiHienVTCoCL As Boolean
        Get
            If MyGD Is Nothing Then Return False
            If MyGD.getProperties Is Nothing Then Return False
            Return ToBool(MyGD.getProperties.Item("THVL.ChiHienVTCoCL", False, False), False)
        End Get
        Set(ByVal value As Boolean)
            If MyGD IsNot Nothing AndAlso MyGD.getProperties IsNot Nothing Then
                MyGD.getProperties.Item("THVL.ChiHienVTCoCL") = value.ToString
                DA.Changed = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A hidden column (width 0) stays at 0; any other width gets cColumn.hightScreen added, so a
    ''' stored width of 80 draws as 80 + hightScreen.
    ''' </summary>
    Friend Default ReadOnly Property ColWidth(ByVal index As Int32) As Int32
        Get
            If ColWidths(index) = 0 Then Return ColWidths(index)
            Return ColWidths(index) + cColumn.hightScreen
        End Get
    End Property

    ''' <summary>
    ''' Example: row heights 30, 20 and 20 give a report header 70 pixels high.
    ''' </summary>
    Public ReadOnly Property ReportHeaderHeight As Int32
        Get
            Return RowHeights(0) + RowHeights(1) + RowHeights(2)
        End Get
    End Property

    ''' <summary>
    ''' Height of the two-row column header; GetRange joins cells across these same rows 3 and 4.
    ''' </summary>
    Public ReadOnly Property GroupHeaderHeight As Int32
        Get
            Return RowHeights(3) + RowHeights(4)
        End Get
    End Property

    ''' <summary>
    ''' Replaces _Data with an empty table and never reuses the old one. Any reference taken
    ''' earlier, such as the link set in FillData's Finally, still points at the old table until it
    ''' is set again.
    ''' </summary>
    Private Sub DataClear()

        _Data = New DataTable

        With _Data.Columns
            .Add("State", Type.GetType("System.String"))
            .Add("STT", Type.GetType("System.Int32"))
            .Add("MSVT", Type.GetType("System.String"))
            .Add("MSDM", Type.GetType("System.String"))
            .Add("TenVT", Type.GetType("System.String"))
            .Add("DVTinh", Type.GetType("System.String"))

            .Add("KLTC", Type.GetType("System.Double"))
            .Add("KLDM", Type.GetType("System.Double"))
            .Add("KLHS", Type.GetType("System.Double"))
            .Add("KLVT", Type.GetType("System.String"))

            .Add("GiaGoc", Type.GetType("System.Double"))
            .Add("TTGiaGoc", Type.GetType("System.Double"))
            .Add("GiaTB", Type.GetType("System.Double"))
            .Add("TTGiaTB", Type.GetType("System.Double"))
            .Add("CLGiaTB", Type.GetType("System.Double"))
            .Add("TTCLGiaTB", Type.GetType("System.Double"))

            .Add("HSGiaTB", Type.GetType("System.Double"))
            .Add("GiaTBxHS", Type.GetType("System.Double"))
            .Add("TTGiaTBxHS", Type.GetType("System.Double"))
            .Add("CLGiaTBxHS", Type.GetType("System.Double"))
            .Add("TTCLGiaTBxHS", Type.GetType("System.Double"))

            .Add("CuocVC", Type.GetType("System.Double"))
            .Add("TTCuocVC", Type.GetType("System.Double"))
            .Add("GiaHT", Type.GetType("System.Double"))
            .Add("TTGiaHT", Type.GetType("System.Double"))
            .Add("CLGiaHT", Type.GetType("System.Double"))
            .Add("TTCLGiaHT", Type.GetType("System.Double"))

            .Add("LoaiHP", Type.GetType("System.String"))
            .Add("LVL", Type.GetType("System.String"))

            .Add("RowIndex", Type.GetType("System.Int32"))
            .Add("Height", Type.GetType("System.Int32"))
            .Add("LastTime", Type.GetType("System.String"))
            .Add("MoreInfo", Type.GetType("System.String"))
            .Add("TLRowIndex", Type.GetType("System.Int32"))
        End With

        ' Making RowIndex the key lets the DataRow property use Rows.Find, and it makes adding two
        ' rows with the same RowIndex throw.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns.Item("RowIndex")}

    End Sub
    Private _Data As DataTable
    ''' <summary>
    ''' When a table with no primary key is assigned, the setter makes its RowIndex column the key,
    ''' so Rows.Find keeps working on tables built outside DataClear.
    ''' </summary>
    Public Property Data() As DataTable
        Get
            Return _Data
        End Get
        Set(ByVal Value As DataTable)
            _Data = Value
            If _Data IsNot Nothing Then
                Dim OK As Boolean = False
                If _Data.PrimaryKey IsNot Nothing Then OK = (_Data.PrimaryKey.Length > 0)
                If Not OK Then _Data.PrimaryKey = New DataColumn() {_Data.Columns.Item("RowIndex")}
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter gives Nothing when no row has that RowIndex key.
    ''' </summary>
    Private Property DataRow(ByVal RowIndex As Int32) As DataRow
        Get
            Return _Data.Rows.Find(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            Dim r As DataRow = _Data.Rows.Find(RowIndex)
        End Set
    End Property
    ''' <summary>
    ''' Gives 0 when no table has been built yet, so RefreshScrollMap exits early instead of reading
    ''' a missing table.
    ''' </summary>
    Private ReadOnly Property RowCount As Int32
        Get
            If _Data Is Nothing Then Return 0
            Return _Data.Rows.Count
        End Get
    End Property
    ''' <summary>
    ''' Data rows are taken to fill consecutive grid rows starting at StartDataRow. With
    ''' StartDataRow 5 and 10 rows the result is 5 + 10 - 1 = 14. It is -1 when there is no table or
    ''' no rows.
    ''' </summary>
    Friend ReadOnly Property LastRowIndex As Int32
        Get
            If _Data Is Nothing Then Return -1
            If _Data.Rows.Count = 0 Then Return -1
            Return StartDataRow + _Data.Rows.Count - 1
        End Get
    End Property

    ''' <summary>
    ''' Returns False without rebuilding when MyGD is locked or its CTVT source has no rows.
    ''' Otherwise DataClear must run first so mTHVL.FillData fills a fresh table, and
    ''' ColWidths_FromMyGD runs afterwards to reload column widths. Exceptions are reported and give
    ''' False.
    ''' </summary>
    Friend Function FillData(Optional ByVal CoTachVLChinhPhu As Boolean = False) As Boolean
        Try
            With MyGD
                If .isLock Then Return False
                If .CTVT Is Nothing Then Return False
                If .CTVT.Data Is Nothing Then Return False
                If .CTVT.Data.Rows.Count = 0 Then Return False
                ' Gathers the display settings of this control and MyGD into one Hashtable, which
                ' is passed to mTHVL.FillData together with the source tables and the property
                ' store.
                Dim ThongSo As New Hashtable
                ThongSo.Add("CachTinhGiaVL", .VL_CachTinhGiaVL.ToString)
                ThongSo.Add("ChiHienVTCoCL", ChiHienVTCoCL)
                ThongSo.Add("CoTachVLChinhPhu", CoTachVLChinhPhu)
                ThongSo.Add("CTVT_CVTongHopParentRowIndex", .CTVT.CVTongHopParentRowIndex)
                ThongSo.Add("SapXepTheoTenVT", SapXepTheoTenVT)
                ThongSo.Add("StartDataRow", StartDataRow)
                DataClear()
                Dim OK As Boolean = mTHVL.FillData(_Data, ThongSo, MyGD.TLData.Data, MyGD.CTVT.Data, MyGD.getProperties)
                ColWidths_FromMyGD()
                Return OK
            End With
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.FillData")
            Return False
        Finally
            ' A Finally block also runs on the early Returns and on exceptions, so the shared link
            ' always holds the current _Data. That is the old table when the method exits before
            ' DataClear, and the new, possibly half-filled, table after it.
            Zendaria.SheetLinks.mLinks.DataTHVL = _Data
        End Try
    End Function

    ''' <summary>
    ''' Refills only while NeedReFillData is set, and uses the current TachVLChinhPhu option. This
    ''' method does not clear the flag.
    ''' </summary>
    Friend Function FillDataIfNeed() As Boolean
        If Not NeedReFillData Then Return False
        Return FillData(TachVLChinhPhu)
    End Function

    ''' <summary>
    ''' Finds the smallest RowIndex at or after fromRowIndex whose TLRowIndex is 0 or less. Example:
    ''' from 10, with row 10 (TLRowIndex 3) and row 11 (TLRowIndex -1), the result is 11. It gives 0
    ''' when nothing matches, when there is no table, or on error, so a 0 result cannot be told
    ''' apart from a real row 0.
    ''' </summary>
    Friend Function GetNextVTRowIndex(ByVal fromRowIndex As Int32) As Int32
        Try
            If _Data Is Nothing Then Return 0
            Dim DS() As DataRow = _Data.Select("(RowIndex>=" & fromRowIndex & ")AND(TLRowIndex<=0)", "RowIndex")
            If DS Is Nothing Then Return 0
            Dim r As Int32 = 0
            If DS.Length > 0 Then r = CInt(DS(0)("RowIndex"))
            DS = Nothing
            Return r
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GetNextVTRowIndex")
            Return 0
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Read by FillDataIfNeed to decide whether a refill is needed.
    ''' </summary>
    Friend NeedReFillData As Boolean
    ''' <summary>
    ''' Hiển thị giá gốc tách riêng vl chính
    ''' </summary>
    ''' <remarks></remarks>
    Friend TachVLChinhPhu As Boolean
    ''' <summary>
    ''' Xem danh mục vật liệu / thi công theo phân đoạn
    ''' </summary>
    ''' <remarks></remarks>
    Friend HienChiTietKL As Boolean

    ' Data Colums Index 
    Friend ColIndex_State As Int32
    ''' <summary>
    ''' GetRange assumes that each of the columns GiaGoc, GiaTB, CuocVC, GiaHT and CLGiaHT has its
    ''' partner column at the next index (index + 1), and that KLTC through KLVT are four
    ''' consecutive indexes.
    ''' </summary>
    Friend ColIndex_STT As Int32
    Friend ColIndex_MSVT As Int32
    Friend ColIndex_MSDM As Int32
    Friend ColIndex_TenVT As Int32
    Friend ColIndex_DVTinh As Int32
    Friend ColIndex_KLTC As Int32
    Friend ColIndex_KLDM As Int32
    Friend ColIndex_KLHS As Int32
    Friend ColIndex_KLVT As Int32
    Friend ColIndex_GiaGoc As Int32
    Friend ColIndex_TTGiaGoc As Int32
    Friend ColIndex_GiaTB As Int32
    Friend ColIndex_TTGiaTB As Int32
    Friend ColIndex_CLGiaTB As Int32
    Friend ColIndex_TTCLGiaTB As Int32
    Friend ColIndex_HSGiaTB As Int32
    Friend ColIndex_GiaTBxHS As Int32
    Friend ColIndex_TTGiaTBxHS As Int32
    Friend ColIndex_CLGiaTBxHS As Int32
    Friend ColIndex_TTCLGiaTBxHS As Int32
    Friend ColIndex_CuocVC As Int32
    Friend ColIndex_TTCuocVC As Int32
    Friend ColIndex_GiaHT As Int32
    Friend ColIndex_TTGiaHT As Int32
    Friend ColIndex_CLGiaHT As Int32
    Friend ColIndex_TTCLGiaHT As Int32
    Friend ColIndex_LoaiHP As Int32
    Friend ColIndex_LVL As Int32
    Friend ColIndex_RowIndex As Int32
    Friend ColIndex_Height As Int32
    Friend ColIndex_LastTime As Int32
    Friend ColIndex_MoreInfo As Int32
    Friend ColIndex_TLRowIndex As Int32

    ''' <summary>
    ''' Sized by TaoMangTieuDeCot up to ColIndex_TLRowIndex, so that index must be the largest
    ''' column index or higher indexes would fall outside the array.
    ''' </summary>
    Friend txt_ColHeaders() As String

    ''' <summary>
    ''' GetRange returns these shared ranges for header rows 0, 1 and 2 whatever the column, so a
    ''' click anywhere in those rows selects the whole title range.
    ''' </summary>
    Friend rTieuDeBang As Range
    Friend rTenCongTrinh As Range
    Friend rTenHangMuc As Range

    ''' <summary>
    ''' Default texts must be in place before the last three lines run, because ColHeadersText falls
    ''' back to the default when no saved override exists or the saved value is empty.
    ''' </summary>
    Private Sub TaoMangTieuDeCot()
        ReDim txt_ColHeaders(ColIndex_TLRowIndex)
        txt_ColHeaders(ColIndex_State) = ""
        txt_ColHeaders(ColIndex_STT) = "STT"
        txt_ColHeaders(ColIndex_MSVT) = "Mã hiệu"
        txt_ColHeaders(ColIndex_MSDM) = "MSDM của vật tư"
        txt_ColHeaders(ColIndex_TenVT) = "Tên vật tư / công tác"

        txt_ColHeaders(ColIndex_DVTinh) = "Đơn vị"
        txt_ColHeaders(ColIndex_KLTC) = "Thi công"
        txt_ColHeaders(ColIndex_KLDM) = "Định mức"
        txt_ColHeaders(ColIndex_KLHS) = "Hệ số"
        txt_ColHeaders(ColIndex_KLVT) = "Vật tư"

        txt_ColHeaders(ColIndex_GiaGoc) = "Giá gốc"
        txt_ColHeaders(ColIndex_TTGiaGoc) = "Thành tiền"
        txt_ColHeaders(ColIndex_GiaTB) = "Giá TB"
        txt_ColHeaders(ColIndex_TTGiaTB) = "Thành tiền"
        txt_ColHeaders(ColIndex_CLGiaTB) = "Chênh lệch"
        txt_ColHeaders(ColIndex_TTCLGiaTB) = "Thành tiền"

        txt_ColHeaders(ColIndex_HSGiaTB) = "Hệ số"
        txt_ColHeaders(ColIndex_GiaTBxHS) = "Giá TB x HS"
        txt_ColHeaders(ColIndex_TTGiaTBxHS) = "Thành tiền"
        txt_ColHeaders(ColIndex_CLGiaTBxHS) = "Chênh lệch"
        txt_ColHeaders(ColIndex_TTCLGiaTBxHS) = "Thành tiền"

        txt_ColHeaders(ColIndex_CuocVC) = "Cước VC"
        txt_ColHeaders(ColIndex_TTCuocVC) = "Thành tiền"
        txt_ColHeaders(ColIndex_GiaHT) = "Giá HT"
        txt_ColHeaders(ColIndex_TTGiaHT) = "Thành tiền"
        txt_ColHeaders(ColIndex_CLGiaHT) = "Chênh lệch"
        txt_ColHeaders(ColIndex_TTCLGiaHT) = "Thành tiền"

        txt_ColHeaders(ColIndex_LoaiHP) = "LoaiHP"
        txt_ColHeaders(ColIndex_LVL) = "LVL"
        txt_ColHeaders(ColIndex_RowIndex) = "RowIndex"
        txt_ColHeaders(ColIndex_Height) = "Height"
        txt_ColHeaders(ColIndex_LastTime) = "LastTime"
        txt_ColHeaders(ColIndex_MoreInfo) = "MoreInfo"
        txt_ColHeaders(ColIndex_TLRowIndex) = "TLRowIndex"


        txt_ColHeaders(ColIndex_GiaGoc) = ColHeadersText(ColIndex_GiaGoc)
        txt_ColHeaders(ColIndex_GiaTB) = ColHeadersText(ColIndex_GiaTB)
        txt_ColHeaders(ColIndex_GiaHT) = ColHeadersText(ColIndex_GiaHT)
    End Sub
    ''' <summary>
    ''' The key is built from the column index; for index 10 it is "THVL.ColHeadersText_10". An
    ''' empty saved text falls back to the default in txt_ColHeaders. Both get and set need MyGD to
    ''' be non-null.
    ''' </summary>
    Private Property ColHeadersText(ByVal colIndex As Int32) As String
        Get
            Dim s As String = txt_ColHeaders(colIndex)
            With MyGD
                If .getProperties.ContainsKey("THVL.ColHeadersText_" & colIndex) Then s = .getProperties.Item("THVL.ColHeadersText_" & colIndex, "")
                If s = "" Then s = txt_ColHeaders(colIndex)
            End With
            Return s
        End Get
        Set(ByVal value As String)
            MyGD.getProperties.Item("THVL.ColHeadersText_" & colIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' One standard wheel notch (Delta 120) moves 120 \ 40 = 3 scroll map steps. Rolling forward
    ''' gives a positive delta and moves up. The result is clamped to 0..Maximum before being
    ''' assigned, so the assignment cannot throw.
    ''' </summary>
    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        Dim v As Int32 = VScrollBar1.Value
        v -= e.Delta \ 40
        If v > VScrollBar1.Maximum Then
            v = VScrollBar1.Maximum
        ElseIf v < 0 Then
            v = 0
        End If
        VScrollBar1.Value = v
    End Sub

    ''' <summary>
    ''' RefreshScrollMap sets this while it changes Value and Maximum in code, so those changes do
    ''' not trigger a redraw halfway through rebuilding the map.
    ''' </summary>
    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        If Not MeLoadOK Then Exit Sub
        If Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            ' The scroll bar value is an index into VScrollMap, not a row number; the map gives
            ' the grid row drawn first.
            Me.StartRow = Me.SheetView.VScrollMap(VScrollBar1.Value)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.VScrollBar1_ValueChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Works the same way as the vertical lock, for the horizontal scroll bar.
    ''' </summary>
    Friend Lock_HScrollBar1_ValueChanged As Boolean
    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        If Not MeLoadOK Then Exit Sub
        If Lock_HScrollBar1_ValueChanged Then Exit Sub
        Try
            ' InitHeaderRanges runs again after StartColumn changes and before Draw, so the header
            ' ranges are rebuilt for the new first column.
            Me.StartColumn = Me.SheetView.HScrollMap(HScrollBar1.Value)
            Me.InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.HScrollBar1_ValueChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Unless HienChiTietKL is set, only rows with a negative TLRowIndex go into the vertical map.
    ''' When a map has fewer than 2 entries its scroll bar is disabled at Value 0 and Maximum 1.
    ''' Otherwise Maximum is the map length minus 1, so 50 entries give scroll values 0 to 49.
    ''' Nothing changes when there are no rows.
    ''' </summary>
    Private Sub RefreshScrollMap()
        Try
            If RowCount <= 0 Then Exit Sub
            Dim filter As String = ""
            If Not HienChiTietKL Then filter = "TLRowIndex<0"
            Dim DS() As DataRow = _Data.Select(filter, "RowIndex")
            SheetView.MakeVScrollMap(DS)
            Lock_VScrollBar1_ValueChanged = True
            If SheetView.VScrollMapLength < 2 Then
                VScrollBar1.Value = 0
                VScrollBar1.Maximum = 1
                VScrollBar1.Enabled = False
            Else

                If VScrollBar1.Maximum <> SheetView.VScrollMapLength - 1 Then VScrollBar1.Maximum = SheetView.VScrollMapLength - 1
                If Not VScrollBar1.Enabled Then VScrollBar1.Enabled = True
            End If
            Lock_VScrollBar1_ValueChanged = False
            SheetView.MakeHScrollMap(ColWidths)
            Lock_HScrollBar1_ValueChanged = True
            If SheetView.HScrollMapLength < 2 Then
                HScrollBar1.Value = 0
                HScrollBar1.Maximum = 1
                HScrollBar1.Enabled = False
            Else
                If HScrollBar1.Maximum <> SheetView.HScrollMapLength - 1 Then HScrollBar1.Maximum = SheetView.HScrollMapLength - 1
                If Not HScrollBar1.Enabled Then HScrollBar1.Enabled = True
            End If
            Lock_HScrollBar1_ValueChanged = False
            DS = Nothing
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.RefreshScrollMap")
        End Try

    End Sub
    ''' <summary>
    ''' The first grid row and first grid column drawn; the scroll bar handlers set them from the
    ''' scroll maps.
    ''' </summary>
    Public StartRow As Int32, StartColumn As Int32
    Public RangeSelected As Range
    ''' <summary>
    ''' The point is turned into a row and a column by SheetView; a move passes -1 instead of 0 as
    ''' the second argument of those lookups. Rows 0 to 2 return the shared title ranges. Rows 3 and
    ''' 4 are the column header, and the cell there may cover both rows or several columns,
    ''' depending on which nearby columns are visible. Any other row gives a single cell.
    ''' </summary>
    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        Dim r As New Range(-1, -1, 1, 1)
        r.RowIndex = SheetView.GetRowIndexFromY(p.Y, IIf(Moving, -1, 0))
        r.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, IIf(Moving, -1, 0))
        r.Rectangle = GetRectangle(r)
        Select Case r.RowIndex
            Case 0
                Return rTieuDeBang
            Case 1
                Return rTenCongTrinh
            Case 2
                Return rTenHangMuc
            Case 3, 4
                r.Font = mFonts.TieuDeCotFont
                ' These columns have no sub-header, so their header cell always covers both rows 3
                ' and 4.
                If r.ColumnIndex = ColIndex_State _
                    OrElse r.ColumnIndex = ColIndex_STT _
                    OrElse r.ColumnIndex = ColIndex_MSVT _
                    OrElse r.ColumnIndex = ColIndex_TenVT _
                    OrElse r.ColumnIndex = ColIndex_DVTinh Then
                    r.RowIndex = 3
                    r.RowCount = 2
                ElseIf r.ColumnIndex = ColIndex_KLTC _
                    OrElse r.ColumnIndex = ColIndex_KLDM _
                    OrElse r.ColumnIndex = ColIndex_KLHS _
                    OrElse r.ColumnIndex = ColIndex_KLVT Then
                    If r.RowIndex = 3 Then
                        r.ColumnIndex = ColIndex_KLTC
                        r.ColumnCount = 4
                    End If
                    Dim NCH As Int32 = 0
                    If ColWidths(ColIndex_KLTC) > 0 Then NCH += 1
                    If ColWidths(ColIndex_KLDM) > 0 Then NCH += 1
                    If ColWidths(ColIndex_KLHS) > 0 Then NCH += 1
                    If ColWidths(ColIndex_KLVT) > 0 Then NCH += 1
                    If NCH = 1 Then
                        r.RowIndex = 3
                        r.RowCount = 2
                    Else
                        r.RowCount = 1
                    End If
                ElseIf r.ColumnIndex = ColIndex_GiaGoc _
                    OrElse r.ColumnIndex = ColIndex_GiaTB _
                    OrElse r.ColumnIndex = ColIndex_CuocVC _
                    OrElse r.ColumnIndex = ColIndex_GiaHT _
                    OrElse r.ColumnIndex = ColIndex_CLGiaHT Then
                    Dim NCH As Int32 = 0
                    If ColWidths(r.ColumnIndex) > 0 Then NCH += 1
                    If ColWidths(r.ColumnIndex + 1) > 0 Then NCH += 1
                    If NCH = 1 Then
                        r.RowIndex = 3
                        r.RowCount = 2
                    ElseIf NCH = 2 Then
                        If r.RowIndex = 3 Then
                            r.ColumnIndex = r.ColumnIndex
                            r.ColumnCount = 2
                            r.RowCount = 1
                        End If
                    End If
                ElseIf r.ColumnIndex = ColIndex_GiaGoc + 1 _
                    OrElse r.ColumnIndex = ColIndex_GiaTB + 1 _
                    OrElse r.ColumnIndex = ColIndex_CuocVC + 1 _
                    OrElse r.ColumnIndex = ColIndex_GiaHT + 1 _
                    OrElse r.ColumnIndex = ColIndex_CLGiaHT + 1 Then
                    Dim NCH As Int32 = 0
                    If ColWidths(r.ColumnIndex - 1) > 0 Then NCH += 1
                    If ColWidths(r.ColumnIndex) > 0 Then NCH += 1
                    If NCH = 1 Then
                        r.RowIndex = 3
                        r.RowCount = 2
                    ElseIf NCH = 2 Then
                        If r.RowIndex = 3 Then
                            r.ColumnIndex = r.ColumnIndex - 1
                            r.ColumnCount = 2
                            r.RowCount = 1
                        End If
                    End If
                Else
                    r.RowCount = 1
                End If
        End Select
        Return r
    End Function
    ''' <summary>
    ''' Returns the smallest range that holds both ranges; an invalid range gives the other one.
    ''' Example: R1 at row 5, column 2 (1x1) and R2 over rows 7 to 8 at column 4 give rows 5 to 8
    ''' and columns 2 to 4, which is 4 rows by 3 columns.
    ''' </summary>
    Private Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        Select Case True
            Case Not R1.RangeOK : Return R2
            Case Not R2.RangeOK : Return R1
            Case Else
                Dim rT As Int32 = Math.Min(R1.RowIndex, R2.RowIndex)
                Dim rB As Int32 = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
                Dim cL As Int32 = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
                Dim cR As Int32 = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
                Dim T As New Range(rT, cL, rB - rT + 1, cR - cL + 1)
                T.Rectangle = GetRectangle(T)
                Return T
        End Select
    End Function
    ''' <summary>
    ''' Spans from the left edge of the first column to the right edge of the last column, and from
    ''' the top of the first row to the bottom of the last row. For a null or invalid range, Return
    ''' Nothing gives an empty Rectangle, because Rectangle is a structure.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As Range) As Rectangle
        Dim L As Int32, T As Int32
        Dim R As Int32, B As Int32
        If Range Is Nothing Then
            Return Nothing
        End If
        If Not Range.RangeOK Then
            Return Nothing
        End If
        L = SheetView.ColLeft(Range.ColumnIndex)
        R = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1)
        T = SheetView.RowTop(Range.RowIndex)
        B = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1)
        Return New Rectangle(L, T, R - L, B - T)
    End Function
    ''' <summary>
    ''' Nhay den o co chi muc xac dinh. Dung voi Col va Row trong _Data
    ''' </summary>
    ''' <param name="RowIndex"></param>
    ''' <param name="ColumnIndex"></param>
    ''' <remarks></remarks>
    Friend Sub GotoCell(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32, Optional ByVal ReDraw As Boolean = True)
        ' Negative indexes are ignored and leave the selection as it was. Otherwise the selection
        ' becomes one cell, its rectangle comes from SheetView.GetRectangle rather than this
        ' class's GetRectangle, and the grid is redrawn unless ReDraw is False.
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            RangeSelected = New Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.GotoCell")
        End Try
    End Sub

End Class
