Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats

''' <summary>
''' Written for the build from the rest of GridTinhGiaNCQT (the first commit has no part with these): the labour price
''' calculation sheet's set-up (column indexes in DataClear's order, widths, pens, its SheetView), its drawing, its
''' scrolling and mouse selection, the allowance check boxes and menus (each shows or hides its allowance column,
''' kept with the item as GridTinhGiaNC_ColWidth_*) and the region choice (the base wage of the chosen region
''' becomes the item's regional minimum wage).
''' </summary>
Partial Public Class GridTinhGiaNCQT

    Private components As System.ComponentModel.IContainer
    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal ColumnIndex As Integer)

    Private _Data As DataTable
    Public ColWidths() As Integer
    Private StartDataRow As Integer = 0
    Public StartColumn As Integer
    Private PicSize As Size
    Private GridPen, GridDotPen, HeaderGridPen As Pen
    Friend RowHeaderWidth As Integer = 27
    Friend ColumnHeaderHeight As Integer = 20
    Friend ColIndex_State, ColIndex_TenVT, ColIndex_DVTinh, ColIndex_HSLuong, ColIndex_LuongCB, ColIndex_PCLuuDong, _
        ColIndex_TrachNhiem, ColIndex_DocHai, ColIndex_LuongPhu, ColIndex_KhoanTrucTiep, ColIndex_KhongOnDinhSX, _
        ColIndex_Nhom, ColIndex_RowIndex, ColIndex_Height, ColIndex_LastTime, ColIndex_MoreInfo As Integer
    Private _VanBanTinhGiaNC As String = ""
    Friend txt_TieuDeBang As String = "BẢNG TÍNH GIÁ NHÂN CÔNG"
    ''' <summary>Area allowance coefficient of the item under TT01/2015 and TT05/2016, and its column title.</summary>
    Private _PCKhuVuc_TT012015 As Double
    Private _PCKhuVuc_TT012015_ColText As String = ""
    Private Lock_ucs_LuongNCs_SelectedIndexChanged As Boolean
    Private Lock_ChonVung As Boolean
    ''' <summary>Where the tools panel's header was pressed, while the left button is held.</summary>
    Private ToolsHeaderDown As Point?
    ''' <summary>The cell the left button was pressed on, while it is held (a drag selects from there).</summary>
    Private MouseDownRange As Range
    Private MeLoadOK As Boolean
    Private ReadOnly ColTitles() As String = {"", "STT", "Mã hiệu", "Tên nhân công", "Đơn vị", "Hệ số lương", "Lương cơ bản", _
        "PC khu vực", "PC lưu động", "PC trách nhiệm", "PC độc hại", "Lương phụ", "Khoán trực tiếp", "PC không ổn định SX", _
        "PC thu hút", "Tổng lương", "Lương ngày công", "Nhóm", "RowIndex", "Height", "LastTime", "MoreInfo"}

    Public Sub New()
        InitializeComponent()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSVT = 2 : ColIndex_TenVT = 3 : ColIndex_DVTinh = 4 : ColIndex_HSLuong = 5
        ColIndex_LuongCB = 6 : ColIndex_PCKhuVuc = 7 : ColIndex_PCLuuDong = 8 : ColIndex_TrachNhiem = 9 : ColIndex_DocHai = 10
        ColIndex_LuongPhu = 11 : ColIndex_KhoanTrucTiep = 12 : ColIndex_KhongOnDinhSX = 13 : ColIndex_PCThuHut = 14
        ColIndex_TongLuong = 15 : ColIndex_LuongNgayCong = 16 : ColIndex_Nhom = 17 : ColIndex_RowIndex = 18 : ColIndex_Height = 19
        ColIndex_LastTime = 20 : ColIndex_MoreInfo = 21
        ColWidths = New Integer() {0, 35, 70, 250, 50, 60, 80, 0, 70, 0, 0, 70, 70, 70, 0, 90, 90, 0, 0, 0, 0, 0}
        RowHeights = New Integer() {20}
        GridPen = New Pen(Color.Silver)
        GridDotPen = New Pen(Color.Gray) With {.DashStyle = Drawing2D.DashStyle.Dot}
        HeaderGridPen = New Pen(Color.FromArgb(172, 168, 153))
        RangeSelected = New Range(0, ColIndex_MSVT, 1, 1)
        SheetView = New cSheetView
        SheetView.MyParent = Me
        DataClear()
        AddHandler Me.Load, AddressOf GridTinhGiaNC_Load
        AddHandler Me.SizeChanged, AddressOf GridTinhGiaNC_SizeChanged
        For Each c As CheckBox In New CheckBox() {chk_PC_KhuVuc, chk_PC_LuuDong, chk_PC_TrachNhiem, chk_PC_DocHai, chk_PC_LuongPhu, _
                                                 chk_PC_KhoanTT, chk_PC_KhongOnDinhSX, chk_PC_ThuHut}
            AddHandler c.CheckedChanged, AddressOf chk_PC_CheckedChanged
        Next
        For Each m As ToolStripMenuItem In New ToolStripMenuItem() {mnu_HienPCKV, mnu_HienPCLD, mnu_HienPCTN, mnu_HienPCDH, _
                                                                   mnu_HienLuongPhu, mnu_HienKhoanTT, mnu_HienPCKoOnDinhSX, mnu_HienPCThuHut}
            AddHandler m.Click, AddressOf mnu_HienPC_Click
        Next
    End Sub

    ''' <summary>Width of column index, 0 for a hidden one.</summary>
    Friend Default ReadOnly Property Item(ByVal index As Integer) As Integer
        Get
            Return ColWidth(index)
        End Get
    End Property

    Private Sub GridTinhGiaNC_Load(ByVal sender As Object, ByVal e As EventArgs)
        txt_Focus.Left = -txt_Focus.Width - 3
        SheetView.RowHeaderWidth = RowHeaderWidth
        SheetView.ColumnHeaderHeight = ColumnHeaderHeight
        SheetView.StartDataRow = StartDataRow
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        If AppMain.cbTinhTP IsNot Nothing Then cbLuongCBSelector.TinhTP = AppMain.cbTinhTP.Text
        MeLoadOK = AppMain.StartUpOK
    End Sub

    Private Sub GridTinhGiaNC_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        If MeLoadOK Then Draw()
    End Sub

#Region "Draw"
    ''' <summary>Paints the column titles and the rows from StartRow on (rows of Height -1 are hidden groups).</summary>
    Public Function Draw() As Boolean
        Try
            If Pic_Main.Width <= 0 OrElse Pic_Main.Height <= 0 Then Return False
            PicSize = Pic_Main.Size
            Dim bmp As New Bitmap(PicSize.Width, PicSize.Height)
            gr = Graphics.FromImage(bmp)
            gr.Clear(Color.White)
            Dim back As New SolidBrush(AppMain.ColumnTitleBackColor)
            Dim sf As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            ' Column titles.
            Dim x As Integer = RowHeaderWidth
            gr.FillRectangle(back, 0, 0, PicSize.Width, ColumnHeaderHeight)
            For c As Integer = StartColumn To ColIndex_MoreInfo
                Dim w As Integer = Me(c)
                If w <= 0 Then Continue For
                Dim r As New Rectangle(x, 0, w, ColumnHeaderHeight)
                gr.DrawRectangle(HeaderGridPen, r)
                gr.DrawString(ColTitles(c), TieuDeCotFont, Brushes.Black, r, StrFormatMiddleCenter)
                x += w
            Next
            ' Rows.
            Dim y As Integer = ColumnHeaderHeight
            Dim shown As Integer = 0
            If _Data IsNot Nothing Then
                For Each DR As DataRow In _Data.Select("RowIndex>=" & StartRow, "RowIndex")
                    Dim h As Integer = BrameNix.Converts.ToInt(DR(ColIndex_Height), 0)
                    If h < 0 Then Continue For
                    If h = 0 Then h = 20
                    Dim ri As Integer = BrameNix.Converts.ToInt(DR(ColIndex_RowIndex), 0)
                    gr.FillRectangle(back, 0, y, RowHeaderWidth, h)
                    gr.DrawRectangle(HeaderGridPen, 0, y, RowHeaderWidth, h)
                    gr.DrawString(CStr(ri + 1), CellFont, Brushes.Black, New Rectangle(0, y, RowHeaderWidth, h), StrFormatMiddleCenter)
                    x = RowHeaderWidth
                    For c As Integer = StartColumn To ColIndex_MoreInfo
                        Dim w As Integer = Me(c)
                        If w <= 0 Then Continue For
                        If BrameNix.Converts.ToStr(DR(ColIndex_Nhom), "") = "TH" Then
                            ' A title row spans STT to LuongNgayCong (as GetRange takes it): its packed cell's value in its font and alignment.
                            Dim t As New Range(1, 1, BrameNix.Converts.ToStr(DR(ColIndex_STT), ""))
                            gr.DrawString(BrameNix.Converts.ToStr(t.Value, ""), t.Font, Brushes.Black, New Rectangle(x, y, Enumerable.Range(c, Math.Max(0, ColIndex_LuongNgayCong - c + 1)).Sum(Function(i) Me(i)), h), t.StringFormat)
                            Exit For
                        End If
                        Dim r As New Rectangle(x, y, w, h)
                        If RangeSelected IsNot Nothing AndAlso ri >= RangeSelected.RowIndex AndAlso ri <= RangeSelected.BottomRowIndex AndAlso c >= RangeSelected.ColumnIndex AndAlso c <= RangeSelected.RightColumnIndex Then
                            gr.FillRectangle(Brushes.LightSteelBlue, r)
                        End If
                        gr.DrawRectangle(GridDotPen, r)
                        Dim v As Object = DR(c)
                        Dim s As String = BrameNix.Converts.ToStr(v, "")
                        Dim d As Double
                        If c > ColIndex_DVTinh AndAlso Double.TryParse(s, d) Then
                            sf.Alignment = StringAlignment.Far
                            s = BrameNix.Converts.FormatDouble(d, If(c = ColIndex_HSLuong, 2, 0))
                        Else
                            sf.Alignment = StringAlignment.Near
                        End If
                        gr.DrawString(s, CellFont, Brushes.Black, r, sf)
                        x += w
                    Next
                    y += h
                    shown += 1
                    If y >= PicSize.Height Then Exit For
                Next
            End If
            ViewDataRowCount = shown
            Pic_Main.Image = bmp
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaNC.Draw")
            Return False
        End Try
    End Function

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged
        If Lock_VScrollBar1_ValueChanged Then Exit Sub
        StartRow = StartDataRow + VScrollBar1.Value
        Draw()
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HScrollBar1.ValueChanged
        StartColumn = HScrollBar1.Value
        Draw()
    End Sub

    Private Sub Pic_Main_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseWheel, txt_Focus.MouseWheel
        Dim v As Integer = VScrollBar1.Value - e.Delta \ 40
        VScrollBar1.Value = Math.Max(VScrollBar1.Minimum, Math.Min(VScrollBar1.Maximum, v))
    End Sub

    Private Sub Pic_Main_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Pic_Main.SizeChanged
        If MeLoadOK Then Draw()
    End Sub

    ''' <summary>A click selects the cell under the mouse.</summary>
    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDown
        Dim R As Range = GetRange(e.Location, False)
        If R IsNot Nothing AndAlso R.RowIndex >= 0 Then
            RangeSelected = R
            MouseDownRange = R
            txt_Focus.Focus()
            Draw()
        End If
    End Sub

    ''' <summary>With the left button held the selection runs from the cell pressed to the cell under the mouse.</summary>
    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseMove
        If e.Button <> MouseButtons.Left OrElse MouseDownRange Is Nothing Then Exit Sub
        Dim R As Range = GetRange(e.Location, True)
        If R.RowIndex < 0 OrElse R.ColumnIndex < 0 Then Exit Sub
        RangeSelected = GetRange(MouseDownRange, R)
        Draw()
    End Sub

    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseUp
        MouseDownRange = Nothing
    End Sub

    ''' <summary>The entry wage cell (TT01/2015, TT05/2016) opens the region choice beside it; any other cell closes it.</summary>
    Private Sub Pic_Main_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Pic_Main.Click
        Dim Show As Boolean = isTT012015orTT052016 AndAlso RangeSelected IsNot Nothing AndAlso RangeSelected.RowIndex = 4 _
                              AndAlso RangeSelected.ColumnIndex = ColIndex_LuongNgayCong
        If Show Then
            Dim rec As Rectangle = GetRectangle(RangeSelected)
            pn_ChonVungDDEELL.Location = New Point(Math.Max(0, rec.Right - pn_ChonVungDDEELL.Width), rec.Bottom + 2)
            pn_ChonVungDDEELL.BringToFront()
        End If
        pn_ChonVungDDEELL.Visible = Show
    End Sub

    ''' <summary>
    ''' A double click on an allowance rate (the row under the allowance titles) asks for the item's new rate; the
    ''' sheet is worked out again with it.
    ''' </summary>
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        If CurentHM Is Nothing OrElse RangeSelected Is Nothing OrElse RangeSelected.RowIndex <> 7 Then Exit Sub
        Dim c As Integer = RangeSelected.ColumnIndex
        If c < ColIndex_PCKhuVuc OrElse c > ColIndex_PCThuHut OrElse BrameNix.Converts.ToStr(DataRow(7)("Nhom"), "") <> "CH" Then Exit Sub
        Dim s As String = InputBox(ColTitles(c) & ":", txt_TieuDeBang, BrameNix.Converts.ToStr(DataRow(7)(c), ""))
        If s.Trim = "" Then Exit Sub
        Dim v As Double = BrameNix.Converts.ToDbl(s, 0)
        With CurentHM
            Select Case c
                Case ColIndex_PCKhuVuc : If isTT012015orTT052016 Then .PCKhuVuc_TT012015 = v Else .PCKhuVuc = v
                Case ColIndex_PCLuuDong : .PCLuuDong = v
                Case ColIndex_TrachNhiem : .TrachNhiem = v
                Case ColIndex_DocHai : .PCDocHai = v
                Case ColIndex_LuongPhu : .LuongPhu = v
                Case ColIndex_KhoanTrucTiep : .KhoanTrucTiep = v
                Case ColIndex_KhongOnDinhSX : .KhongOnDinhSX = v
                Case Else : .PCThuHut = v
            End Select
        End With
        DA.Changed = True
        FillAndDraw()
    End Sub
#End Region

#Region "Allowances, region"
    ''' <summary>"Has machine operators" / "has construction labour": shows or hides that labour group's rows.</summary>
    Private Sub mnu_CoNCLM_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_CoNCLM.Click
        If sender IsNot Nothing Then mnu_CoNCLM.Checked = Not mnu_CoNCLM.Checked
        AnHienNhomNhanCong("NCLaiMay", mnu_CoNCLM.Checked)
        If sender IsNot Nothing Then Draw()
    End Sub

    Private Sub mnu_CoNCXL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_CoNCXL.Click
        If sender IsNot Nothing Then mnu_CoNCXL.Checked = Not mnu_CoNCXL.Checked
        AnHienNhomNhanCong("NC", mnu_CoNCXL.Checked)
        If sender IsNot Nothing Then Draw()
    End Sub

    ''' <summary>The vertical bar runs over the sheet's rows, the horizontal one over its columns.</summary>
    Private Sub InitScrollBars()
        Lock_VScrollBar1_ValueChanged = True
        VScrollBar1.Minimum = 0
        VScrollBar1.Maximum = Math.Max(0, RowCount - 1)
        If VScrollBar1.Value > VScrollBar1.Maximum Then VScrollBar1.Value = VScrollBar1.Maximum
        Lock_VScrollBar1_ValueChanged = False
        HScrollBar1.Minimum = 0
        HScrollBar1.Maximum = ColIndex_MoreInfo
    End Sub

    ''' <summary>Allowance column of each check box, and the item setting that keeps its width.</summary>
    Private Function PCColumn(ByVal chk As CheckBox, ByRef Key As String) As Integer
        Select Case chk.Name
            Case "chk_PC_KhuVuc" : Key = "PCKhuVuc" : Return ColIndex_PCKhuVuc
            Case "chk_PC_LuuDong" : Key = "LuuDong" : Return ColIndex_PCLuuDong
            Case "chk_PC_TrachNhiem" : Key = "TrachNhiem" : Return ColIndex_TrachNhiem
            Case "chk_PC_DocHai" : Key = "DocHai" : Return ColIndex_DocHai
            Case "chk_PC_LuongPhu" : Key = "LuongPhu" : Return ColIndex_LuongPhu
            Case "chk_PC_KhoanTT" : Key = "KhoanTrucTiep" : Return ColIndex_KhoanTrucTiep
            Case "chk_PC_KhongOnDinhSX" : Key = "KhongOnDinhSX" : Return ColIndex_KhongOnDinhSX
            Case Else : Key = "PCThuHut" : Return ColIndex_PCThuHut
        End Select
    End Function

    ''' <summary>
    ''' Ticking an allowance shows its column (70 wide unless it already has a width), clearing it hides the column;
    ''' the width is kept with the item, where _ShowHideColumns reads it back.
    ''' </summary>
    Private Sub chk_PC_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim chk As CheckBox = CType(sender, CheckBox)
        Dim Key As String = ""
        Dim col As Integer = PCColumn(chk, Key)
        If chk.Checked Then
            If ColWidths(col) <= 0 Then ColWidths(col) = 70
        Else
            ColWidths(col) = 0
        End If
        If CurentHM IsNot Nothing Then CurentHM.getProperties.Item("GridTinhGiaNC_ColWidth_" & Key) = ColWidths(col)
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        If MeLoadOK Then Draw()
    End Sub

    ''' <summary>The "show allowance" menus tick or clear the allowance's check box.</summary>
    Private Sub mnu_HienPC_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim chk As CheckBox
        Select Case CType(sender, ToolStripMenuItem).Name
            Case "mnu_HienPCKV" : chk = chk_PC_KhuVuc
            Case "mnu_HienPCLD" : chk = chk_PC_LuuDong
            Case "mnu_HienPCTN" : chk = chk_PC_TrachNhiem
            Case "mnu_HienPCDH" : chk = chk_PC_DocHai
            Case "mnu_HienLuongPhu" : chk = chk_PC_LuongPhu
            Case "mnu_HienKhoanTT" : chk = chk_PC_KhoanTT
            Case "mnu_HienPCKoOnDinhSX" : chk = chk_PC_KhongOnDinhSX
            Case Else : chk = chk_PC_ThuHut
        End Select
        If chk.Enabled Then chk.Checked = Not chk.Checked
    End Sub

    ''' <summary>The wage document chosen in the list becomes the item's; the sheet is worked out again by it.</summary>
    Private Sub ucs_LuongNCs_SelectedIndexChanged() Handles ucs_LuongNCs.SelectedIndexChanged
        If Lock_ucs_LuongNCs_SelectedIndexChanged OrElse AppMain.MyGD Is Nothing Then Exit Sub
        Dim Key As String = Zendaria.NhanCongs.mNhanCongs.VanbanGiaNCs_GetKey(ucs_LuongNCs.Text)
        If Key = "" OrElse Key = VanBanTinhGiaNC Then Exit Sub
        VanBanTinhGiaNC = Key
        DA.Changed = True
        FillAndDraw()
    End Sub

    ''' <summary>A user's tick puts the item's labour price on TT 01/2015; FillData shows it in the wage document list and
    ''' works the sheet and the allowance boxes out again. Only clicks react, as on Form1's box; an untick changes nothing.</summary>
    Private Sub chk_TinhTheoTT012015_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles chk_TinhTheoTT012015.MouseClick
        If Not chk_TinhTheoTT012015.Checked OrElse AppMain.MyGD Is Nothing Then Exit Sub
        VanBanTinhGiaNC = "TT012015" : DA.Changed = True
        FillData() : Draw()
    End Sub

    ''' <summary>Flat allowances on the regional instead of the general minimum wage, or back.</summary>
    Private Sub mnu_PCLuuDongTheoLuongTTVung_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_PCLuuDongTheoLuongTTVung.Click
        If AppMain.MyGD Is Nothing Then Exit Sub
        AppMain.MyGD.PCLuuDongTheoLuongTTVung = Not AppMain.MyGD.PCLuuDongTheoLuongTTVung
        DA.Changed = True
        FillAndDraw()
    End Sub

    ''' <summary>The menus show the state of the allowance columns and settings.</summary>
    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        mnu_HienPCKV.Checked = chk_PC_KhuVuc.Checked : mnu_HienPCLD.Checked = chk_PC_LuuDong.Checked
        mnu_HienPCTN.Checked = chk_PC_TrachNhiem.Checked : mnu_HienPCDH.Checked = chk_PC_DocHai.Checked
        mnu_HienLuongPhu.Checked = chk_PC_LuongPhu.Checked : mnu_HienKhoanTT.Checked = chk_PC_KhoanTT.Checked
        mnu_HienPCKoOnDinhSX.Checked = chk_PC_KhongOnDinhSX.Checked : mnu_HienPCThuHut.Checked = chk_PC_ThuHut.Checked
        If AppMain.MyGD IsNot Nothing Then mnu_PCLuuDongTheoLuongTTVung.Checked = AppMain.MyGD.PCLuuDongTheoLuongTTVung
        mnu_TachNCXLvaLM.Checked = TachNhomNC_XayLap_LaiMay
    End Sub

    ''' <summary>When the region choice opens: the provinces (those of the tools panel's province box), the item's one chosen.</summary>
    Private Sub pn_ChonVungDDEELL_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pn_ChonVungDDEELL.VisibleChanged
        If Not pn_ChonVungDDEELL.Visible OrElse CurentHM Is Nothing Then Exit Sub
        Lock_ChonVung = True
        cb_ChonVung_TinhTP.Items.Clear()
        For i As Integer = 1 To cb_TinhTP.Items.Count - 1
            cb_ChonVung_TinhTP.Items.Add(cb_TinhTP.Items(i))
        Next
        cb_ChonVung_TinhTP.SelectedIndex = cb_ChonVung_TinhTP.Items.IndexOf(CurentHM.MucLuongDauVao_TinhTP)
        Lock_ChonVung = False
    End Sub

    ''' <summary>
    ''' The region choice, province then district then commune, is kept with the item. The region of the province and
    ''' district (mDiaDiem.GetVung, by ND 103/2014: I to IV) gives the entry wage, and the sheet is worked out again by
    ''' it; a new province drops the district and commune chosen before.
    ''' </summary>
    Private Sub cb_ChonVung_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cb_ChonVung_TinhTP.SelectedIndexChanged,
                cb_ChonVung_QuanHuyen.SelectedIndexChanged, cb_ChonVung_XaPhuong.SelectedIndexChanged
        If Lock_ChonVung OrElse CurentHM Is Nothing Then Exit Sub
        If sender Is cb_ChonVung_TinhTP Then
            Lock_ChonVung = True
            cb_ChonVung_QuanHuyen.SelectedIndex = -1
            cb_ChonVung_XaPhuong.SelectedIndex = -1
            Lock_ChonVung = False
        End If
        CurentHM.MucLuongDauVao_TinhTP = cb_ChonVung_TinhTP.Text
        CurentHM.MucLuongDauVao_QuanHuyen = cb_ChonVung_QuanHuyen.Text
        CurentHM.MucLuongDauVao_XaPhuong = cb_ChonVung_XaPhuong.Text
        DA.Changed = True
        If sender Is cb_ChonVung_XaPhuong Then Exit Sub
        Dim Vung As Integer = DiaDiem.GetVung(cb_ChonVung_TinhTP.Text, cb_ChonVung_QuanHuyen.Text)
        If Vung < 1 OrElse Vung > 4 Then Exit Sub
        CurentHM.MucLuongDauVao = New Double() {2350000, 2150000, 2000000, 1900000}(Vung - 1)
        CurentHM.getProperties.Item("GridTinhGiaNC.Vung") = New String() {"I", "II", "III", "IV"}(Vung - 1)
        FillAndDraw()
    End Sub

    ''' <summary>The arrows move the selection a cell (over hidden rows and columns); Enter or F2 on an allowance rate asks for it.</summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txt_Focus.KeyDown
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < 0 Then Exit Sub
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down
                Dim r As Integer = RangeSelected.RowIndex
                Do
                    r += If(e.KeyCode = Keys.Up, -1, 1)
                Loop While DataRow(r) IsNot Nothing AndAlso BrameNix.Converts.ToInt(DataRow(r)("Height"), 0) < 0
                If DataRow(r) IsNot Nothing Then GotoCell(r, RangeSelected.ColumnIndex)
            Case Keys.Left, Keys.Right
                Dim c As Integer = RangeSelected.ColumnIndex
                Do
                    c += If(e.KeyCode = Keys.Left, -1, 1)
                Loop While c > ColIndex_STT AndAlso c < ColIndex_LuongNgayCong AndAlso ColWidths(c) <= 0
                If c >= ColIndex_STT AndAlso c <= ColIndex_LuongNgayCong Then GotoCell(RangeSelected.RowIndex, c)
            Case Keys.Enter, Keys.F2
                Pic_Main_MouseDoubleClick(Pic_Main, Nothing)
            Case Else
                Exit Sub
        End Select
        e.Handled = True
    End Sub

    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pn_Bottom.Paint
        If Not MeLoadOK Then Exit Sub
        e.Graphics.DrawLine(HeaderGridPen, 0, 0, HScrollBar1.Left, 0)
        e.Graphics.DrawLine(HeaderGridPen, 0, 0, 0, pn_Bottom.Height - 1)
    End Sub

    ''' <summary>The horizontal bar fills the bottom panel to the right of the allowance boxes.</summary>
    Private Sub pn_Bottom_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pn_Bottom.SizeChanged
        HScrollBar1.Width = Math.Max(0, pn_Bottom.Width - chk_PC_ThuHut.Right - pn_Bottom.Padding.Right - 4)
    End Sub

    ''' <summary>The frame of the panels that float over the sheet (the region choice, the tools).</summary>
    Private Sub pn_Floating_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pn_ChonVungDDEELL.Paint, pn_Tools.Paint
        Dim pn As Control = CType(sender, Control)
        e.Graphics.DrawRectangle(HeaderGridPen, 0, 0, pn.Width - 1, pn.Height - 1)
    End Sub

    ''' <summary>The tools panel is dragged by its header.</summary>
    Private Sub pn_ToolsHeader_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pn_ToolsHeader.MouseDown
        If e.Button = MouseButtons.Left Then ToolsHeaderDown = e.Location
    End Sub

    Private Sub pn_ToolsHeader_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pn_ToolsHeader.MouseMove
        If ToolsHeaderDown.HasValue Then pn_Tools.Location = New Point(pn_Tools.Left + e.X - ToolsHeaderDown.Value.X, pn_Tools.Top + e.Y - ToolsHeaderDown.Value.Y)
    End Sub

    Private Sub pn_ToolsHeader_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pn_ToolsHeader.MouseUp
        ToolsHeaderDown = Nothing
    End Sub

    ''' <summary>The base wage of the region chosen in the selector becomes the item's regional minimum wage.</summary>
    Private Sub cbLuongCBSelector_SelectedChanged(ByVal txt As String, ByVal MucLuong As Double) Handles cbLuongCBSelector.SelectedChanged
        If CurentHM Is Nothing OrElse MucLuong <= 0 Then Exit Sub
        CurentHM.LuongTTVung = MucLuong
        DA.Changed = True
        FillAndDraw()
    End Sub
#End Region
End Class
