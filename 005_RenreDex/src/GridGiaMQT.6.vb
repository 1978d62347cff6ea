' Editing, scrolling and context-menu handling for a price grid whose cells live in the DataTable
' _Data and are drawn through SheetView. Paste and ClearSelection write cells, record the first
' price column changed in each touched row, and pass that table to UpdateData; Paste also stores
' before and after copies of _Data as an undo pair. Load sets up the geometry and headers and then
' sets MeLoadOK, which the resize, vertical-scroll and bottom-panel paint handlers wait for.
' RefreshScrollMap rebuilds the scroll maps while the lock flags are raised, and the vertical
' handler ignores changes during that time. The context menu is rebuilt each time it opens; its
' commands bring average prices in from earlier work items, another work item, an Excel sheet or a
' .gcm file, recalculate the rows and push the prices back through MyGD.
Imports MiraLio.Functions
Imports MiraLio
Imports MiraLio.EtaUnReDo
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports BrameNix
Partial Public Class GridGiaMQT
    Inherits System.Windows.Forms.UserControl

#Region "Chức năng của Lưới"
    ''' <summary>
    ''' Reads tab-separated clipboard text and writes it into the table from the selection's
    ''' top-left cell onward, one clipboard line per grid row and one tab field per column. It does
    ''' nothing on empty text, no selection, or a negative start row or column.
    ''' </summary>
    Public Sub Paste()
        Try
            Dim SData As String = Clipboard.GetText


            If SData = "" Then Exit Sub
            If IsNothing(RangeSelected) Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub

            Dim RowIndexP As Integer = RangeSelected.RowIndex
            Dim ColIndexP As Integer = RangeSelected.ColumnIndex

            If RowIndexP < 0 Then Exit Sub
            If ColIndexP < 0 Then Exit Sub

            'Store Undo Action
            Dim UnDoStoredItem As cEtaUnReDoItem = Nothing
            ' The snapshot is taken before any cell changes. Together with the copy taken after
            ' UpdateData it forms the undo pair, so taking it after the loop would make undo
            ' restore the pasted state.
            UnDoStoredItem = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)


            ' Lines are split on CR LF only, so text that uses bare LF line ends arrives as a
            ' single row.
            Dim Rows() As String = Strings.Split(SData, vbNewLine, , CompareMethod.Binary)
            Dim TabRs() As String
            Dim MaxColLen As Integer = 0
            Dim HTb As New Hashtable

            Dim Rw As DataRow

            '-----------------------------------------
            '========================================='
            For I As Integer = 0 To Rows.Length - 1
                'Ở Excel, Copy xong thì có xuống hàng nên nó bị dòng cuối cùng trống
                'Nên phải bỏ qua dòng cuối cùng trong trường hợp này.
                'Nếu không thì nó sẽ tự ghi đè 1 đoạn dữ liệu ko mong muốn.
                If I = Rows.Length - 1 AndAlso Rows.Length > 1 AndAlso Rows(I) = "" Then Exit For
                ' A grid row with no data row behind it is skipped, and the next clipboard line
                ' still goes to the next grid row.
                Rw = DataRow(RowIndexP + I)
                If Not Rw Is Nothing Then
                    TabRs = Split(Rows(I), vbTab, , CompareMethod.Binary)
                    ' MaxColLen is the widest line so far. A last line with a single field after
                    ' wider lines is treated as trailing clutter and dropped: the lines 'a<TAB>b'
                    ' then 'x' paste only the first.
                    MaxColLen = Math.Max(MaxColLen, TabRs.Length)
                    If I = Rows.Length - 1 AndAlso TabRs.Length = 1 AndAlso MaxColLen > 1 Then Exit For

                    ' The bound stops at ColIndex_GiaHT, so a paste starting two columns before it
                    ' uses at most three fields.
                    For K As Integer = 0 To Math.Min(TabRs.Length, ColIndex_GiaHT + 1 - ColIndexP) - 1
                        ' Only the price columns from GiaGoc to GiaHT are turned into dot-decimal
                        ' number text. Other columns take the pasted text unchanged.
                        If ColIndexP + K >= ColIndex_GiaGoc AndAlso ColIndexP + K <= ColIndex_GiaHT Then
                            TabRs(K) = TabRs(K).Replace(" ", "")
                            If ColIndexP + K = ColIndex_HSGiaTB Then
                                ' The coefficient column always reads a comma as the decimal
                                ' point, so '1,05' becomes '1.05' and '1.234' is kept as it is.
                                TabRs(K) = TabRs(K).Replace(",", ".")
                            ElseIf TabRs(K).Contains(".") And TabRs(K).Contains(",") Then
                                ' When both separators appear, the dot is taken as grouping and
                                ' the comma as the decimal point, so '1.234,5' becomes '1234.5'.
                                TabRs(K) = TabRs(K).Replace(".", "")
                                TabRs(K) = TabRs(K).Replace(",", ".")
                            ElseIf TabRs(K).Contains(",") Then
                                'Số 1,234,567,890
                                'Số 1,234
                                If (TabRs(K).Length - TabRs(K).Replace(",", "").Length) > 1 Then
                                    ' Two or more commas can only be grouping, so '1,234,567'
                                    ' becomes '1234567'.
                                    TabRs(K) = TabRs(K).Replace(",", "")
                                Else
                                    Dim tx() As String = Strings.Split(TabRs(K), ",")
                                    ' A single comma followed by exactly three characters is read
                                    ' as thousands ('1,234' gives '1234'). Any other tail length
                                    ' makes it a decimal point ('1,5' gives '1.5').
                                    If tx(tx.Length - 1).Length = 3 Then
                                        TabRs(K) = TabRs(K).Replace(",", "")
                                    Else
                                        TabRs(K) = TabRs(K).Replace(",", ".")
                                    End If
                                End If

                            ElseIf TabRs(K).Contains(".") Then
                                ' The dot rules mirror the comma ones: '1.234.567' and '1.234'
                                ' lose their dots, while '12.5' keeps its dot as the decimal
                                ' point.
                                If (TabRs(K).Length - TabRs(K).Replace(".", "").Length) > 1 Then
                                    TabRs(K) = TabRs(K).Replace(".", "")
                                Else
                                    Dim tx() As String = Strings.Split(TabRs(K), ".")
                                    If tx(tx.Length - 1).Length = 3 Then
                                        TabRs(K) = TabRs(K).Replace(".", "")
                                    Else
                                        TabRs(K) = TabRs(K).Replace(".", ".")
                                    End If
                                End If
                            End If
                            ' An emptied price field is written as 0 rather than an empty value.
                            If TabRs(K) = "" Then TabRs(K) = 0
                            ' Only the first price column touched in each row is recorded, so
                            ' UpdateData receives pairs of grid row index and column index.
                            If Not HTb.ContainsKey(RowIndexP + I) Then HTb.Add(RowIndexP + I, ColIndexP + K)
                        End If
                        ' Pasted fields past the GiaHT column, the last one shown, are not written.
                        Rw(ColIndexP + K) = TabRs(K)
                    Next
                End If
            Next


            Rows = Nothing
            TabRs = Nothing
            Rw = Nothing


            ' UpdateData runs before the after-snapshot is taken, so the stored undo target
            ' includes whatever UpdateData changes.
            UpdateData(HTb)

            'Store Undo Action
            _UnRedo.Store(UnDoStoredItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))

        Catch ex As Exception
            mEEr.Report(ex, "GridTL.Paste")
        End Try
    End Sub

    ''' <summary>
    ''' Empties the selected cells: price columns become 0 and other columns an empty string, and by
    ''' default read-only cells are left alone. Grid rows 0 to 3 are not data cells, and only the
    ''' selection's first row is checked for this. A range starting at row 0, 1 or 2 therefore
    ''' clears one header text and nothing else, and a range starting at row 3 does nothing.
    ''' </summary>
    Public Sub ClearSelection(Optional ByVal WithoutReadOnlyCells As Boolean = True)
        If IsNothing(RangeSelected) Then Exit Sub
        Select Case RangeSelected.RowIndex
            Case 3
                Exit Sub
            Case 0
                txt_TieuDeBang = ""
                Exit Sub
            Case 1
                ' A single space is stored, not an empty string, because the txt_GhiChu getter
                ' replaces an empty stored value with the default template text.
                txt_GhiChu = " "
                Exit Sub
            Case 2
                txt_DVTinhTien = ""
                Exit Sub
        End Select
        Dim HT As New Hashtable
        For I As Integer = 0 To RangeSelected.RowCount - 1
            For J As Integer = 0 To RangeSelected.ColumnCount - 1
                If WithoutReadOnlyCells Then
                    If Not IsReadOnlyCell(RangeSelected.RowIndex + I, RangeSelected.ColumnIndex + J) Then
                        ' Clearing the coefficient also zeroes GiaTBxHS in that row. Data rows are
                        ' addressed as grid row minus StartDataRow, so grid row StartDataRow + 2
                        ' is _Data row 2.
                        If RangeSelected.ColumnIndex + J = ColIndex_HSGiaTB Then _Data.Rows(RangeSelected.RowIndex + I - StartDataRow)(ColIndex_GiaTBxHS) = 0
                        Select Case RangeSelected.ColumnIndex + J
                            Case ColIndex_GiaGoc, ColIndex_GiaTB, ColIndex_GiaHT, ColIndex_HSGiaTB
                                _Data.Rows(RangeSelected.RowIndex + I - StartDataRow)(RangeSelected.ColumnIndex + J) = 0
                            Case Else
                                _Data.Rows(RangeSelected.RowIndex + I - StartDataRow)(RangeSelected.ColumnIndex + J) = ""
                        End Select
                    End If
                Else
                    ' When read-only cells are included, the same writes happen on every cell of
                    ' the range.
                    If RangeSelected.ColumnIndex + J = ColIndex_HSGiaTB Then _Data.Rows(RangeSelected.RowIndex + I - StartDataRow)(ColIndex_GiaTBxHS) = 0
                    Select Case RangeSelected.ColumnIndex + J
                        Case ColIndex_GiaGoc, ColIndex_GiaTB, ColIndex_GiaHT, ColIndex_HSGiaTB
                            _Data.Rows(RangeSelected.RowIndex + I - StartDataRow)(RangeSelected.ColumnIndex + J) = 0
                        Case Else
                            _Data.Rows(RangeSelected.RowIndex + I - StartDataRow)(RangeSelected.ColumnIndex + J) = ""
                    End Select
                End If
                ' A row is recorded for UpdateData when any selected column in GiaGoc..GiaHT lies
                ' in it, with the first such column as its value. This also happens for read-only
                ' cells that were skipped above.
                If RangeSelected.ColumnIndex + J >= ColIndex_GiaGoc AndAlso RangeSelected.ColumnIndex + J <= ColIndex_GiaHT AndAlso Not HT.ContainsKey(RangeSelected.RowIndex + I) Then HT.Add(RangeSelected.RowIndex + I, RangeSelected.ColumnIndex + J)
            Next
        Next

        UpdateData(HT)
    End Sub
#End Region
    
    ''' <summary>
    ''' Sets up drawing, the sheet geometry and the hidden focus box. Only when StartUpOK is set
    ''' does it go on to build the column headers, lay out the columns and raise MeLoadOK, which the
    ''' resize, vertical scroll and bottom-panel paint handlers wait for.
    ''' </summary>
    Private Sub GridGiaM_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            CMS_Grid.Renderer = New clsMenuRenderer

            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot

            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow

            Me.txt_Focus.BorderStyle = BorderStyle.None
            Me.txt_Focus.Multiline = True

            ' The focus box is moved wholly past the left edge, so it is not seen while it can
            ' still hold focus and receive mouse-wheel input.
            Me.txt_Focus.Left = -Me.txt_Focus.Width - 3

            If Not StartUpOK Then Exit Sub

            TaoMangTieuDeCot()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

            MeLoadOK = True

            ' TimerStartUp is enabled last, after MeLoadOK is already true.
            TimerStartUp.Enabled = True

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM_Load")
        End Try
    End Sub

    Private Sub GridGiaM_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If MeLoadOK Then Draw()
    End Sub

    ''' <summary>
    ''' The value is stored in MyGD's properties under 'GiaCM.GhiChuBangGia'. When the stored value
    ''' is empty, the getter returns a template whose two {0} slots get the year of one month ago,
    ''' so in January the previous year is shown. The template is not saved back.
    ''' </summary>
    Friend Property txt_GhiChu As String
        Get
            Dim _GhiChu As String = MyGD.getProperties.Item("GiaCM.GhiChuBangGia", "", True)
            If _GhiChu = "" Then
                Dim QuyetDinhSo As String = "Theo Quyết định số .../{0}/QĐ-UBND ngày .../.../{0} của UBND ..."
                _GhiChu = String.Format(QuyetDinhSo, Now.AddMonths(-1).Year)
            End If
            Return _GhiChu
        End Get
        Set(ByVal value As String)
            MyGD.getProperties.Item("GiaCM.GhiChuBangGia", "", True) = value
        End Set
    End Property

    Private Sub TaoMangTieuDeCot()
        ' ReDim gives ColIndex_MoreInfo + 1 slots, so every other ColIndex used below must be no
        ' larger, or the assignment throws.
        ReDim txt_ColHeaders(ColIndex_MoreInfo)

        txt_ColHeaders(ColIndex_State) = ""
        txt_ColHeaders(ColIndex_STT) = "STT"
        txt_ColHeaders(ColIndex_MSVT) = "MSVT"
        txt_ColHeaders(ColIndex_MSDM) = "MSDM"
        txt_ColHeaders(ColIndex_TenVT) = "Tên máy"
        txt_ColHeaders(ColIndex_DVTinh) = "Đơn vị"
        txt_ColHeaders(ColIndex_GiaGoc) = "Giá gốc"
        txt_ColHeaders(ColIndex_GiaTB) = "Giá TB"
        txt_ColHeaders(ColIndex_HSGiaTB) = "Hệ số"
        txt_ColHeaders(ColIndex_GiaTBxHS) = "Giá gốc x HS"
        txt_ColHeaders(ColIndex_BuGiaNG) = "Bù nguyên giá"
        txt_ColHeaders(ColIndex_BuGiaNC) = "Bù nhân công"
        txt_ColHeaders(ColIndex_BuGiaNL) = "Bù nhiên liệu"
        txt_ColHeaders(ColIndex_BuGia) = "Bù giá"
        txt_ColHeaders(ColIndex_GiaHT) = "Giá HT"
        txt_ColHeaders(ColIndex_LoaiHP) = "LoaiHP"
        txt_ColHeaders(ColIndex_LVL) = "LVL"
        txt_ColHeaders(ColIndex_Nhom) = "Nhóm"
        txt_ColHeaders(ColIndex_RowIndex) = "RowIndex"
        txt_ColHeaders(ColIndex_Height) = "RowHeight"
        txt_ColHeaders(ColIndex_LastTime) = "LastTime"
        txt_ColHeaders(ColIndex_MoreInfo) = "MoreInfo"
    End Sub

    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseWheel, txt_Focus.MouseWheel
        Dim d As Integer = Me.VScrollBar1.Value
        ' Integer division by 40 turns a standard 120-unit wheel notch into 3 scroll steps.
        ' Wheeling down gives a negative Delta and so a larger Value, and a delta smaller than 40
        ' in size moves nothing.
        d -= e.Delta \ 40
        If d > Me.VScrollBar1.Maximum Then
            d = Me.VScrollBar1.Maximum
        ElseIf d < 0 Then
            d = 0
        End If
        ' The value is clamped to 0..Maximum first, because an out-of-range Value throws. The
        ' assignment raises ValueChanged, which redraws.
        Me.VScrollBar1.Value = d
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        ' RefreshScrollMap sets this lock while it changes Value and Maximum, so those changes do
        ' not trigger a redraw here.
        If Lock_VScrollBar1_ValueChanged Then Exit Sub

        Try
            If Not MeLoadOK Then Exit Sub
            ' The scroll value is an offset from the first data row: value 0 puts StartDataRow at
            ' the top.
            StartRow = VScrollBar1.Value + StartDataRow
            Dim _start As System.DateTime = Now
            Draw()
            ' Debug.Print is compiled only into debug builds, so this timing output is absent from
            ' release builds.
            Debug.Print("Tổng thời gian: " & (Now - _start).TotalMilliseconds)
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.VScrollBar1_ValueChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both scroll maps, from the rows on show and from the column widths, then fits each
    ''' scrollbar to its map. A map shorter than 2 disables the bar at 0; otherwise Maximum becomes
    ''' length - 1 so each map entry is one position, e.g. a 50-entry map gives Maximum 49.
    ''' </summary>
    Private Sub RefreshScrollMap()
        Try
            If RowCount <= 0 Then Exit Sub
            Dim Rs() As DataRow = Nothing
            If chk_HienMKhac.Checked Then
                ' Rows are ordered by the RowIndex column. Unless chk_HienMKhac is checked, rows
                ' whose MSVT is ZM999 are left out of the map.
                Rs = _Data.Select("", "RowIndex")
            Else
                Rs = _Data.Select("MSVT<>'ZM999'", "RowIndex")
            End If

            SheetView.MakeVScrollMap(Rs)

            Lock_VScrollBar1_ValueChanged = True
            If SheetView.VScrollMapLength < 2 Then
                ' Value is set before Maximum so that it stays within range when Maximum is
                ' lowered to 1.
                VScrollBar1.Value = 0
                VScrollBar1.Maximum = 1
                VScrollBar1.Enabled = False
            Else
                If VScrollBar1.Maximum <> SheetView.VScrollMapLength - 1 Then VScrollBar1.Maximum = SheetView.VScrollMapLength - 1
                If VScrollBar1.Enabled = False Then VScrollBar1.Enabled = True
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
                If HScrollBar1.Enabled = False Then HScrollBar1.Enabled = True
            End If
            Lock_HScrollBar1_ValueChanged = False

        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.RefreshScrollMap")
        End Try
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged

        Try

            If HScrollBarValues.Count = 0 Then Exit Sub
            ' The scrollbar position indexes HScrollBarValues to get the first visible column. An
            ' empty list means nothing is drawn.
            StartColumn = HScrollBarValues(HScrollBar1.Value)

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaNC.HScrollBar1_ValueChanged")
        End Try
    End Sub

    Private Sub chk_HienMKhac_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienMKhac.CheckedChanged
        Try
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "chk_HienMKhac_CheckedChanged")
        End Try
    End Sub

    Private Sub pn_Bottom_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        If Not MeLoadOK Then Exit Sub
        ' Draws the top and left edges of the bottom panel in gray, the top line stopping where
        ' HScrollBar1 begins. The pen is disposed when the block ends.
        Using BorderPen As New Pen(Color.FromArgb(172, 168, 153))
            e.Graphics.DrawLine(BorderPen, 0, 0, HScrollBar1.Left, 0)
            e.Graphics.DrawLine(BorderPen, 0, 0, 0, pn_Bottom.Height - 1)
        End Using
    End Sub

    Private Sub Pic_Main_Click(sender As Object, e As EventArgs) Handles Pic_Main.Click

    End Sub

#Region "Chuột phải"

    ''' <summary>
    ''' Rebuilds the submenu of work items from scratch, so repeated openings add no duplicates.
    ''' Each work item gets one entry tagged with its index, and the entry for the current item
    ''' (GDIndex) is disabled. The whole submenu is disabled when there is a single work item, and
    ''' the automatic option is enabled only when an earlier work item exists.
    ''' </summary>
    Private Sub Init_HMKhac()
        Dim CongTrinh As Zendaria.EtaData.cCongTrinh = DA.CongTrinh
        Me.mnu_LayGiaTBTuHMKhac.DropDownItems.Clear()
        Me.mnu_LayGiaTBTuHMKhac.Enabled = CongTrinh.HangMucs.Count > 1
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Checked = CongTrinh.TuDongLayGiaTBTuCacHMTren_M
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Enabled = GDIndex > 0

        Dim HMIndexM As Integer = GDIndex
        For I As Integer = 0 To CongTrinh.HangMucs.Count - 1
            Dim Item As ToolStripItem = Me.mnu_LayGiaTBTuHMKhac.DropDownItems.Add(CongTrinh.HangMucs(I).TenHM)
            Item.Tag = I
            Item.Enabled = Not I = HMIndexM
        Next

        CongTrinh = Nothing
    End Sub

    Private Sub InitCheckMenus()
        Me.mnuPP_NhapTay.Checked = Me.opt_NhapTay.Checked
        Me.mnuPP_BuGia.Checked = Me.opt_BuGia.Checked
        Me.mnuPP_TrucTiep.Checked = Me.opt_TrucTiep.Checked
        Me.mnuPP_NhanHeSo.Checked = Me.opt_NhanHeSo.Checked
        Me.mnuPP_NhanHeSoVaBuGia.Checked = Me.opt_NhanHeSoVaBuGia.Checked

        ' The detail option is available only while the BuGia column has a nonzero width.
        mnu_HienBuGiaChiTiet.Enabled = ColWidths(ColIndex_BuGia) > 0
    End Sub

    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        Try
            ' Both menus are rebuilt on every opening, so they always reflect the current project
            ' and option buttons.
            Init_HMKhac()
            InitCheckMenus()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.CMS_Grid_Opening")
        End Try
    End Sub

    Private Sub mnu_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Cut.Click
        ' Cut and Paste change data, so the grid is refreshed and redrawn after them; Copy does
        ' not change data.
        Cut()
        RefreshMe()
        Draw()
    End Sub

    Private Sub mnu_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Copy.Click
        Copy()
    End Sub

    Private Sub mnu_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Paste.Click
        Paste()
        RefreshMe()
        Draw()
    End Sub

    ''' <summary>
    ''' Fills GiaTB in this work item from the average price tables of the items before it (indexes
    ''' 0 to GDIndex - 1), matching rows by upper-cased, trimmed MSVT. Returns False when this is
    ''' the first item, when no row has RowIndex 4 or more with a code, or when the merged table is
    ''' empty. Otherwise it returns True, even if no row matched.
    ''' </summary>
    Friend Function TuDongLayGiaTBTuCacHMTren() As Boolean
        If GDIndex <= 0 Then Return False
        Dim Rs() As DataRow = _Data.Select("(RowIndex>=4)AND(MSVT<>'')")
        If Rs Is Nothing Then Return False
        If Rs.Length = 0 Then Return False


        Dim HashTabl_Ctr As New Hashtable
        Dim GiaTBs As New Hashtable
        Dim GTBs() As String


        Dim MSVT As String
        Dim GTB As Double
        Dim CongTrinh As Zendaria.EtaData.cCongTrinh = DA.CongTrinh
        ' Item 0's table is the starting set. Items 1 to GDIndex-1 only add codes it lacks, so the
        ' earliest work item holding a code wins. The starting set is a copy: item 0's own prices stay as they are.
        If CongTrinh.HangMucs(0).GiaTBs IsNot Nothing Then HashTabl_Ctr = New Hashtable(CongTrinh.HangMucs(0).GiaTBs)

        For I As Integer = 1 To GDIndex - 1
            GiaTBs = CongTrinh.HangMucs(I).GiaTBs
            If GiaTBs Is Nothing Then Continue For
            If GiaTBs.Count = 0 Then Continue For

            ReDim GTBs(GiaTBs.Count - 1)
            GiaTBs.Keys.CopyTo(GTBs, 0)
            For J As Integer = 0 To GTBs.Length - 1
                ' Keys from later items are upper-cased before the check and the insert, so 'm101'
                ' from item 1 is stored as 'M101' unless that code is already present.
                If Not HashTabl_Ctr.ContainsKey(GTBs(J).ToUpper) Then HashTabl_Ctr.Add(GTBs(J).ToUpper, GiaTBs(GTBs(J)))
            Next
        Next
        CongTrinh = Nothing
        GTBs = Nothing
        GiaTBs = Nothing

        If HashTabl_Ctr.Count = 0 Then Return False
        For I As Integer = 0 To Rs.Length - 1
            With Rs(I)
                MSVT = Converts.ToStr(.Item("MSVT")).ToUpper.Trim

                'Giá ca máy
                If MSVT <> "" Then
                    If HashTabl_Ctr.ContainsKey(MSVT) Then
                        ' The value is converted with CType, so a non-numeric entry throws, and
                        ' nothing in this method catches it.
                        GTB = CType(HashTabl_Ctr(MSVT), Double)
                        .Item("GiaTB") = GTB
                        ' The row's site price follows its new average price, and both go to the works.
                        RefreshRow(Rs(I), AppMain.MyGD.May_CachTinhGiaMay)
                    End If
                End If
            End With
        Next
        HashTabl_Ctr = Nothing
        Rs = Nothing
        ' UpdateData and Draw run once after all rows are done, not once per row.
        UpdateData()
        Draw()
        Return True
    End Function

    Private Sub mnu_TuDongLayGiaTBTuCacHMTren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_TuDongLayGiaTBTuCacHMTren.Click
        Try
            ' The project flag follows the menu state either way, but prices are pulled only when
            ' the option is turned on. Turning it off keeps the current GiaTB values.
            DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_M = mnu_TuDongLayGiaTBTuCacHMTren.Checked
            If mnu_TuDongLayGiaTBTuCacHMTren.Checked Then
                TuDongLayGiaTBTuCacHMTren()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "mnu_TuDongLayGiaTBTuCacHMTren_Click")
        End Try
    End Sub

    Private Sub mnu_LayGiaTBTuHMKhac_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_LayGiaTBTuHMKhac.DropDownItemClicked
        Try
            ' The tag is the work-item index set in Init_HMKhac. An item without a readable tag
            ' gives -1 and is ignored.
            Dim HMIndex As Integer = Converts.ToInt(e.ClickedItem.Tag, -1)
            If HMIndex < 0 Then Exit Sub
            ApDungBangGiaTB(DA.CongTrinh.HangMucs(HMIndex).GiaTBs, "MSVT", "GiaTB")
        Catch ex As Exception
            mEEr.Report(ex, "mnu_LayGiaTBTuHMKhac_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick an Excel file and its columns in frmGiaTri, then builds a key-to-price
    ''' table and applies it. The folder of the chosen file is remembered under '.xls' for the next
    ''' dialog.
    ''' </summary>
    Private Sub mnu_LoadGiaTBFromExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LoadGiaTBFromExcel.Click
        Try
            Dim opf As New OpenFileDialog
            opf.Filter = "File Excel (*.xls;*.xlsx)|*.xls;*.xlsx"
            If InitialDirectorys.ContainsKey(".xls") Then
                opf.InitialDirectory = InitialDirectorys.Item(".xls")
            End If
            If opf.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim ExcelPath As String = opf.FileName
            If InitialDirectorys.ContainsKey(".xls") Then
                InitialDirectorys.Item(".xls") = mSystem.FolderParent(ExcelPath)
            Else
                InitialDirectorys.Add(".xls", mSystem.FolderParent(ExcelPath))
            End If

            Dim FieldNames As String = ""
            Dim frm As New DalleRa.ExcelIO.frmGiaTri
            frm.ExcelFile = opf.FileName
            ' The form is disposed on both the cancel path and the OK path.
            If Not frm.ShowDialog(Me) = DialogResult.OK Then frm.Dispose() : Exit Sub
            Dim RowStrs As System.Collections.Generic.List(Of String) = frm.Values
            frm.Dispose()
            Dim GiaTBs As New Hashtable
            If Not RowStrs Is Nothing Then
                If RowStrs.Count > 0 Then
                    Dim Has_MSVT As Boolean = False
                    Dim Has_TenVT As Boolean = False
                    Dim Has_DVTinh As Boolean = False
                    ' The first row decides the key layout. Fields 0, 1 and 2 are code, name and
                    ' unit, each used only if it is non-empty in that row, and field 3 is the
                    ' price. FieldNames lists the used columns joined by ';', so name and unit
                    ' alone give 'TenVT;DVTinh'.
                    Dim Cols() As String = Split(RowStrs(0), ConstDefinition.sp_iDataRow)
                    Has_MSVT = Cols(0) <> ""
                    Has_TenVT = Cols(1) <> ""
                    Has_DVTinh = Cols(2) <> ""
                    If Has_MSVT Then FieldNames = "MSVT"
                    If Has_TenVT Then FieldNames &= ";TenVT"
                    If Has_DVTinh Then FieldNames &= ";DVTinh"
                    If FieldNames.StartsWith(";") Then FieldNames = FieldNames.Substring(1)

                    Dim KeyStr As String = ""
                    ' The first row is also read as data, not only used as a layout sample.
                    For Each RowStr As String In RowStrs
                        Cols = Split(RowStr, ConstDefinition.sp_iDataRow)
                        ' Rows with fewer than four fields are skipped.
                        If Cols.Length >= 4 Then
                            KeyStr = ""
                            If Has_MSVT Then KeyStr = Cols(0)
                            If Has_TenVT Then
                                If KeyStr = "" Then KeyStr = Cols(1) Else KeyStr &= ConstDefinition.sp_iDataRow & Cols(1)
                            End If
                            If Has_DVTinh Then KeyStr &= ConstDefinition.sp_iDataRow & Cols(2)
                            ' Keys are trimmed and upper-cased, and the first row with a given key
                            ' wins; later duplicates are dropped.
                            KeyStr = KeyStr.Trim.ToUpper
                            If Not GiaTBs.ContainsKey(KeyStr) Then
                                GiaTBs.Add(KeyStr, Converts.ToDbl(Cols(3)))
                            End If
                        End If
                    Next
                End If
            End If
            Dim GiaTB_Count As Integer = 0
            If Not GiaTBs Is Nothing Then GiaTB_Count = GiaTBs.Count
            If GiaTB_Count = 0 Then
                MsgBox("Không tìm thấy giá TB nào.", MsgBoxStyle.Exclamation)
            Else
                ApDungBangGiaTB(GiaTBs, FieldNames, "GiaTB")
            End If
        Catch ex As Exception
            mEEr.Report(ex, "mnu_LoadGiaTBFromExcel_Click")
        End Try
    End Sub

    Private Sub mnu_LoadGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LoadGiaTB.Click
        Try
            Dim Op As New OpenFileDialog
            ' Files are opened from a GiaTB subfolder of TinhTP_Path, which is created on first
            ' use.
            Dim GiaUVPath As String = TinhTP_Path & "GiaTB"
            If Not System.IO.Directory.Exists(GiaUVPath) Then System.IO.Directory.CreateDirectory(GiaUVPath)
            Op.InitialDirectory = GiaUVPath
            Op.Filter = "File giá ca máy|*.gcm;*.gcm"
            If Op.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub

            ApDungGiaTB(Op.FileName)

        Catch ex As Exception
            mEEr.Report(ex, "mnu_LoadGiaTB_Click")
        End Try
    End Sub

    Private Sub mnu_SaveGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_SaveGiaTB.Click
        GiaTBIO.mGiaTBIO.SaveGiaTB(Me._Data, "MSVT", "TenVT", "DVTinh", "GiaTB", "M")
    End Sub

    ''' <summary>
    ''' After a Yes/No confirmation, sets GiaTB back to GiaGoc on every row where the two differ. If
    ''' no row differs, the method exits at once, so BangGiaNhapTay and MyGD are left as they were.
    ''' </summary>
    Private Sub mnu_ResetGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ResetGiaTB.Click
        Try

            If MsgBox("Bạn có chắc chắn muốn xóa toàn bộ GiaTB máy và đặt nó bằng GiaGoc hay không?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Exit Sub

            Dim Rs() As DataRow = _Data.Select("GiaTB<>GiaGoc", "MSVT")
            If Rs Is Nothing Then Exit Sub
            If Rs.Length = 0 Then Exit Sub

            For I As Integer = 0 To Rs.Length - 1
                Rs(I).Item("GiaTB") = Rs(I).Item("GiaGoc")
            Next
            Rs = Nothing

            If MyGD.May_CachTinhGiaMay = mEnums.CachTinhGiaMayEnum.TinhTheoBuGia Then
                ' When the price method is TinhTheoBuGia, BangGiaNhapTay is also cleared.
                BangGiaNhapTay = ""
            End If
            ' AcceptChanges commits the edits as the table's current state before the prices are
            ' pushed to MyGD and the grid is refreshed.
            _Data.AcceptChanges()
            MyGD.UpdateGiaTBsFromDataTable(_Data, "MSVT", "TenVT", "DVTinh", "GiaGoc", "GiaTB")
            RefreshMe()

        Catch ex As Exception
            mEEr.Report(ex, "mnu_ResetGiaTB_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the prices in GiaTBs into col_GiaTB through FillGiaTris, which returns the touched
    ''' row indexes as a comma-separated string. Each of those rows is recalculated with the current
    ''' price method. Returns False if no row was filled, or on any exception, which is reported.
    ''' </summary>
    Private Function ApDungBangGiaTB(ByVal GiaTBs As Hashtable, ByVal KeyColumnName As String, ByVal col_GiaTB As String) As Boolean
        Try
            Dim RowIndexs As String = GiaTBIO.mGiaTBIO.FillGiaTris(_Data, GiaTBs, KeyColumnName, col_GiaTB)
            If RowIndexs = "" Then Return False
            Dim Rows() As String = Strings.Split(RowIndexs, ",")
            Dim RowIndex As Integer = -1
            Dim mCachTinh As mEnums.CachTinhGiaMayEnum = MyGD.May_CachTinhGiaMay
            For I As Integer = 0 To Rows.Length - 1
                RowIndex = Converts.ToInt(Rows(I), -1)
                ' Only indexes above 0 are refreshed, so an unparsable entry (read as -1) and
                ' index 0 are skipped; e.g. '3,x,7' refreshes rows 3 and 7.
                If RowIndex > 0 Then
                    RefreshRow(RowIndex, mCachTinh)
                End If
            Next
            ' After the rows are recalculated, the table's prices are pushed to MyGD, then
            ' UpdateData(-1) runs and the grid is refreshed.
            MyGD.UpdateGiaTBsFromDataTable(_Data, "MSVT", "TenVT", "DVTinh", "GiaGoc", "GiaTB")
            UpdateData(-1)
            RefreshMe()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "ApDungBangGiaTB")
            Return False
        End Try
    End Function

    Private Sub mnuPP_NhapTay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPP_NhapTay.Click
        ' The menu check marks are not set here; InitCheckMenus copies the option state when the
        ' menu next opens.
        Me.opt_NhapTay.Checked = True
    End Sub

#End Region

End Class
