Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats

''' <summary>
''' Written for the build from the rest of GridGiaVLQT (the first commit has no part with these): the set-up of the
''' material price sheet (column indexes in DataClear's order, widths, pens, its SheetView), the drawing of its rows
''' under the title and column headers that Draw_TieuDeBang / Draw_TieuDeCot paint, scrolling, cell selection and
''' editing (typed prices, the average price too), the recalculation of a row by the item's material price method,
''' the hand-over of the prices to the item's works, and the context menu commands (cut/copy/paste, load/save/reset
''' the average prices, sort by code or name) whose handlers the other parts lack.
''' </summary>
Partial Public Class GridGiaVLQT

    Private components As System.ComponentModel.IContainer
    Friend RowHeights() As Integer
    Friend ColIndex_Nhom, ColIndex_RowIndex, ColIndex_Height, ColIndex_LastTime, ColIndex_TLRowIndexes As Integer
    ''' <summary>Set when the display settings (column widths) changed and are to be kept.</summary>
    Friend ChangedDisp As Boolean
    Private StartDataRow As Integer = 4
    Private GridDotPen As Pen
    Private IsEditingCell As Boolean
    ''' <summary>The cell the left button was pressed on, while it is held (a drag selects from there).</summary>
    Private MouseDownRange As Range

    Public Sub New()
        InitializeComponent()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSVT = 2 : ColIndex_MSDM = 3 : ColIndex_TenVT = 4 : ColIndex_DVTinh = 5
        ColIndex_GiaGoc = 6 : ColIndex_HSGiaGoc = 7 : ColIndex_GiaGocxHS = 8 : ColIndex_GiaTB = 9 : ColIndex_HSGiaTB = 10
        ColIndex_GiaTBxHS = 11 : ColIndex_CuocOto = 12 : ColIndex_CuocDuongSong = 13 : ColIndex_CuocThoSo = 14
        ColIndex_CuocSucNguoi = 15 : ColIndex_CuocVCNoiBo = 16 : ColIndex_CuocTemp1 = 17 : ColIndex_CuocTemp2 = 18
        ColIndex_CuocKhac = 19 : ColIndex_TongCuocVC = 20 : ColIndex_GiaHT = 21 : ColIndex_LoaiHP = 22 : ColIndex_LVL = 23
        ColIndex_Nhom = 24 : ColIndex_RowIndex = 25 : ColIndex_Height = 26 : ColIndex_LastTime = 27 : ColIndex_MoreInfo = 28
        ColIndex_TLRowIndexes = 29
        ColWidths = New Integer() {0, 35, 70, 0, 260, 50, 90, 0, 0, 90, 0, 0, 70, 0, 0, 67, 0, 0, 0, 0, 80, 80, 0, 0, 0, 0, 0, 0, 0, 0}
        RowHeights = New Integer() {26, 20, 20, 24}
        StartRow = 0
        RowHeaderWidth = 27
        ColumnHeaderHeight = 20
        DefaultRowHeight = 20
        HeaderBackColor = AppMain.ColumnTitleBackColor
        ColumnTitleBGBrush = New SolidBrush(HeaderBackColor)
        HeaderGridPen = New Pen(Color.FromArgb(172, 168, 153))
        GridDotPen = New Pen(Color.Gray) With {.DashStyle = Drawing2D.DashStyle.Dot}
        txt_TieuDeBang = "BẢNG GIÁ VẬT LIỆU"
        TaoMangTieuDeCot()
        RangeSelected = New Range(StartDataRow, ColIndex_GiaTB, 1, 1)
        SheetView = New cSheetView
        SheetView.MyParent = Me
        DataClear()
        AddHandler Me.Load, AddressOf GridGiaVL_Load
        AddHandler Me.SizeChanged, AddressOf GridGiaVL_SizeChanged
    End Sub

    Private Sub GridGiaVL_Load(ByVal sender As Object, ByVal e As EventArgs)
        txt_Focus.Left = -txt_Focus.Width - 3
        SheetView.RowHeaderWidth = RowHeaderWidth
        SheetView.ColumnHeaderHeight = ColumnHeaderHeight
        SheetView.StartDataRow = StartDataRow
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        MeLoadOK = AppMain.StartUpOK
    End Sub

    Private Sub GridGiaVL_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        If MeLoadOK Then Draw()
    End Sub

#Region "Values"
    ''' <summary>Number of a cell, whose text may carry its formula after sp_iCell.</summary>
    Private Function So(ByVal v As Object) As Double
        Dim s As String = BrameNix.Converts.ToStr(v, "")
        Dim i As Integer = s.IndexOf(BrameNix.ConstDefinition.sp_iCell)
        If i >= 0 Then s = s.Substring(0, i)
        Return BrameNix.Converts.ToDbl(s, 0)
    End Function

    ''' <summary>
    ''' Works a material row out again by the item's price method: base price x coefficient, average price x
    ''' coefficient, freight total, and the site price (average price, + freight, x coefficient, or both).
    ''' </summary>
    Private Sub RefreshRow(ByVal RowIndex As Integer, ByVal CachTinh As BrameNix.mEnums.CachTinhGiaVLEnum)
        Dim DR As DataRow = DataRow(RowIndex)
        If DR Is Nothing OrElse BrameNix.Converts.ToStr(DR(ColIndex_MSVT), "") = "" Then Exit Sub
        Dim HSGoc As Double = If(BrameNix.Converts.ToStr(DR(ColIndex_HSGiaGoc), "") = "", 1, So(DR(ColIndex_HSGiaGoc)))
        Dim HSTB As Double = If(BrameNix.Converts.ToStr(DR(ColIndex_HSGiaTB), "") = "", 1, So(DR(ColIndex_HSGiaTB)))
        Dim GiaTB As Double = So(DR(ColIndex_GiaTB))
        DR(ColIndex_GiaGocxHS) = So(DR(ColIndex_GiaGoc)) * HSGoc
        DR(ColIndex_GiaTBxHS) = GiaTB * HSTB
        Dim Cuoc As Double = 0
        For c As Integer = ColIndex_CuocOto To ColIndex_CuocKhac
            Cuoc += So(DR(c))
        Next
        DR(ColIndex_TongCuocVC) = Cuoc
        Select Case CachTinh
            Case BrameNix.mEnums.CachTinhGiaVLEnum.CongCuocVC, BrameNix.mEnums.CachTinhGiaVLEnum.NhapTay : DR(ColIndex_GiaHT) = GiaTB + Cuoc
            Case BrameNix.mEnums.CachTinhGiaVLEnum.NhanHeSo : DR(ColIndex_GiaHT) = GiaTB * HSTB
            Case BrameNix.mEnums.CachTinhGiaVLEnum.NhanHeSoVaCongCuocVC : DR(ColIndex_GiaHT) = GiaTB * HSTB + Cuoc
            Case Else : DR(ColIndex_GiaHT) = GiaTB
        End Select
        DR(ColIndex_Height) = 0
    End Sub

    ''' <summary>Hands the prices of row RowIndex (every row for -1) to the materials of the item's works.</summary>
    Friend Function Update2TLData(Optional ByVal RowIndex As Integer = -1) As Boolean
        Try
            If _Data Is Nothing OrElse AppMain.MyGD Is Nothing Then Return False
            Dim DRs() As DataRow
            If RowIndex >= StartDataRow Then
                Dim r As DataRow = DataRow(RowIndex)
                If r Is Nothing Then Return False
                DRs = New DataRow() {r}
            Else
                DRs = _Data.Select("(RowIndex>=" & StartDataRow & ")AND(MSVT<>'')")
            End If
            For Each R As DataRow In DRs
                Dim MSVT As String = BrameNix.Converts.ToStr(R(ColIndex_MSVT), "")
                Dim TLRows As String = BrameNix.Converts.ToStr(R(ColIndex_TLRowIndexes), "")
                If MSVT = "" OrElse TLRows = "" Then Continue For
                For Each s As String In Split(TLRows, ",")
                    Dim tl As DataRow = AppMain.MyGD.TLData(BrameNix.Converts.ToInt(s, -1))
                    If tl Is Nothing Then Continue For
                    Dim HPCV As New cHPCV(BrameNix.Converts.ToStr(tl("VTs"), ""))
                    For Each HPs As cHP() In New cHP()() {HPCV.VatLieuCs, HPCV.VatLieuPs}
                        If HPs Is Nothing Then Continue For
                        For Each hp As cHP In HPs
                            If hp Is Nothing OrElse hp.MSVT <> MSVT Then Continue For
                            hp.GiaGoc = So(R(ColIndex_GiaGoc))
                            hp.GiaTB = So(R(ColIndex_GiaTB))
                            hp.HSGiaTB = If(BrameNix.Converts.ToStr(R(ColIndex_HSGiaTB), "") = "", 1, So(R(ColIndex_HSGiaTB)))
                            hp.GiaHT = So(R(ColIndex_GiaHT))
                            ' Freight typed under NhapTay stays with the material, where the sheet's fill reads it back.
                            If AppMain.MyGD.VL_CachTinhGiaVL = BrameNix.mEnums.CachTinhGiaVLEnum.NhapTay Then
                                hp.Properties.Item("CuocOto") = So(R(ColIndex_CuocOto)) : hp.Properties.Item("CuocSong") = So(R(ColIndex_CuocDuongSong))
                                hp.Properties.Item("CuocBo") = So(R(ColIndex_CuocSucNguoi)) : hp.Properties.Item("CuocNoiBo") = So(R(ColIndex_CuocVCNoiBo))
                            End If
                        Next
                    Next
                    For Each ge As BrameNix.mEnums.GiaEnum In New BrameNix.mEnums.GiaEnum() {BrameNix.mEnums.GiaEnum.GiaGoc, BrameNix.mEnums.GiaEnum.GiaTB, BrameNix.mEnums.GiaEnum.GiaHT}
                        HPCV.TinhGiaVLKC(ge)
                        HPCV.TinhGiaVLKP(ge)
                    Next
                    tl("VTs") = HPCV.ToStrX
                Next
            Next
            ' The item's materials list is made again from the works at its next reading (this sheet's fill, the
            ' summaries), as the labour sheet's UpdateData does.
            AppMain.MyGD.CTVT = Nothing
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.Update2TLData")
            Return False
        End Try
    End Function

    ''' <summary>Keeps the average prices with the item and hands the prices to its works. The fill does so too, so
    ''' the project is marked changed by the edits, not here, as the labour and machine sheets do.</summary>
    Friend Sub UpdateData(Optional ByVal RowIndex As Integer = -1)
        If _Data Is Nothing OrElse AppMain.MyGD Is Nothing Then Exit Sub
        AppMain.MyGD.UpdateGiaTBsFromDataTable(_Data, "MSVT", "TenVT", "DVTinh", "GiaGoc", "GiaTB")
        Update2TLData(RowIndex)
    End Sub

    ''' <summary>Hands the prices on, fills the sheet again from the item and draws it: the average prices taken change
    ''' the project.</summary>
    Public Sub RefreshMe()
        UpdateData()
        AppMain.DA.Changed = True
        FillData()
        RefreshScrollMap()
        Draw()
    End Sub

    ''' <summary>Takes the average prices of the items above this one for the materials that have one there.</summary>
    Friend Function TuDongLayGiaTBTuCacHMTren() As Boolean
        If GDIndex <= 0 OrElse _Data Is Nothing Then Return False
        Dim tHT As New Hashtable
        For i As Integer = 0 To GDIndex - 1
            Dim tB As Hashtable = DA.QuyetToans.GiaiDoans(i).GiaTBs
            If tB Is Nothing Then Continue For
            For Each k As Object In tB.Keys
                If Not tHT.ContainsKey(CStr(k).ToUpper) Then tHT.Add(CStr(k).ToUpper, tB(k))
            Next
        Next
        If tHT.Count = 0 Then Return False
        ' The prices go into the rows here, as the labour and machine sheets take theirs; the fill that calls this
        ' hands them on at its end (FillAndUpdateGiaTris's RefreshMe would fill the sheet again, and come back here).
        Dim Rows As String = GiaTBIO.mGiaTBIO.FillGiaTris(_Data, tHT, "MSVT", "GiaTB")
        For Each s As String In Split(Rows, ",")
            If BrameNix.Converts.ToInt(s, -1) >= StartDataRow Then RefreshRow(CInt(s), AppMain.MyGD.VL_CachTinhGiaVL)
        Next
        Return Rows <> ""
    End Function
#End Region

#Region "Draw, scroll, select"
    ''' <summary>The title rows, the column titles, then the material rows from StartRow on; the rows and columns drawn
    ''' go to SheetView, where GetRange finds the cell under the mouse, and the selection is framed by SheetView (as
    ''' GotoCell_Up and GotoCell_Down take the frame off and put it on again).</summary>
    Public Function Draw() As Boolean
        Try
            If _Data Is Nothing OrElse Pic_Main.Width <= 0 OrElse Pic_Main.Height <= 0 Then Return False
            PicSize = Pic_Main.Size
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            SheetView.RowClear()
            Dim bmp As New Bitmap(PicSize.Width, PicSize.Height)
            gr = Graphics.FromImage(bmp)
            gr.Clear(Color.White)
            gr.FillRectangle(ColumnTitleBGBrush, 0, 0, PicSize.Width, ColumnHeaderHeight)
            Dim T As Integer = ColumnHeaderHeight
            Draw_TieuDeBang(gr, T)
            Draw_TieuDeCot(gr, T)
            Dim sf As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            Dim shown As Integer = Math.Max(0, StartDataRow - StartRow)
            For Each DR As DataRow In _Data.Select("(RowIndex>=" & Math.Max(StartRow, StartDataRow) & ")", "RowIndex")
                Dim h As Integer = BrameNix.Converts.ToInt(DR(ColIndex_Height), 0)
                If h < 0 Then Continue For
                If h = 0 Then h = DefaultRowHeight
                Dim ri As Integer = BrameNix.Converts.ToInt(DR(ColIndex_RowIndex), 0)
                SheetView.RowAdd(ri, New Rectangle(0, T, RowHeaderWidth, h))
                gr.FillRectangle(ColumnTitleBGBrush, 0, T, RowHeaderWidth, h)
                gr.DrawRectangle(HeaderGridPen, 0, T, RowHeaderWidth, h)
                gr.DrawString(CStr(ri + 1), CellFont, Brushes.Black, New Rectangle(0, T, RowHeaderWidth, h), StrFormatMiddleCenter)
                Dim x As Integer = RowHeaderWidth
                For c As Integer = StartColumn To ColIndex_MoreInfo
                    Dim w As Integer = Me(c)
                    If w <= 0 Then Continue For
                    Dim r As New Rectangle(x, T, w, h)
                    gr.DrawRectangle(GridDotPen, r)
                    Dim s As String
                    If c >= ColIndex_GiaGoc AndAlso c <= ColIndex_GiaHT AndAlso BrameNix.Converts.ToStr(DR(c), "") <> "" Then
                        sf.Alignment = StringAlignment.Far
                        s = BrameNix.Converts.FormatDouble(So(DR(c)), If(c = ColIndex_HSGiaGoc OrElse c = ColIndex_HSGiaTB, 3, 0))
                    Else
                        sf.Alignment = StringAlignment.Near
                        s = BrameNix.Converts.ToStr(DR(c), "")
                    End If
                    gr.DrawString(s, CellFont, Brushes.Black, r, sf)
                    x += w
                    If x < PicSize.Width Then LastViewColumn = c
                Next
                T += h
                If T <= PicSize.Height Then shown += 1
                If T >= PicSize.Height Then Exit For
            Next
            ViewDataRowCount = shown
            Pic_Main.Image = bmp
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.Draw")
            Return False
        End Try
    End Function

    ''' <summary>The vertical bar runs over the rows shown, its title rows first (SheetView's map, as GotoCell_Up and
    ''' GotoCell_Down step it; StartRow, the first row shown, is the map's row at the bar's value, as the title drawing
    ''' reads it); the horizontal one over the columns shown (SheetView's map, as GotoCell_Left and GotoCell_Right step it).</summary>
    Private Sub RefreshScrollMap()
        If _Data IsNot Nothing Then SheetView.MakeVScrollMap(_Data.Select("Height>=0", "RowIndex"))
        Lock_VScrollBar1_ValueChanged = True
        VScrollBar1.Minimum = 0
        VScrollBar1.Maximum = Math.Max(0, SheetView.VScrollMapLength - 1)
        If VScrollBar1.Value > VScrollBar1.Maximum Then VScrollBar1.Value = VScrollBar1.Maximum
        Lock_VScrollBar1_ValueChanged = False
        SheetView.MakeHScrollMap(ColWidths)
        Lock_HScrollBar1_ValueChanged = True
        HScrollBar1.Minimum = 0
        HScrollBar1.Maximum = Math.Max(0, SheetView.HScrollMapLength - 1)
        Lock_HScrollBar1_ValueChanged = False
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged
        If Lock_VScrollBar1_ValueChanged Then Exit Sub
        StartRow = SheetView.VScrollMap(VScrollBar1.Value)
        Draw()
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HScrollBar1.ValueChanged
        If Lock_HScrollBar1_ValueChanged Then Exit Sub
        StartColumn = SheetView.HScrollMap(HScrollBar1.Value)
        Draw()
    End Sub

    Private Sub Pic_Main_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseWheel, txt_Focus.MouseWheel
        VScrollBar1.Value = Math.Max(VScrollBar1.Minimum, Math.Min(VScrollBar1.Maximum, VScrollBar1.Value - e.Delta \ 40))
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDown
        If RowCount = 0 Then Exit Sub
        If IsEditingCell Then EndEdit()
        Dim R As Range = GetRange(e.Location, False)
        If e.Button = MouseButtons.Right AndAlso RangeSelected IsNot Nothing AndAlso RangeSelected.ContainsCell(R) Then Exit Sub
        If R Is Nothing OrElse R.RowIndex < StartDataRow Then Exit Sub
        RangeSelected = R
        MouseDownRange = R
        txt_Focus.Focus()
        Draw()
    End Sub

    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        BeginEdit(True)
    End Sub

    ''' <summary>
    ''' With the left button held the selection runs from the cell pressed to the cell under the mouse; with no button
    ''' the note kept for the cell under the mouse (mnu_Comment) shows beside it.
    ''' </summary>
    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseMove
        If RowCount = 0 Then Exit Sub
        If e.Button = MouseButtons.Left AndAlso MouseDownRange IsNot Nothing Then
            Dim R As Range = GetRange(e.Location, True)
            If R Is Nothing OrElse R.RowIndex < StartDataRow Then Exit Sub
            RangeSelected = GetRange(MouseDownRange, R)
            Draw()
        ElseIf e.Button = MouseButtons.None Then
            Dim R As Range = GetRange(e.Location, False)
            Dim DR As DataRow = If(R.RowIndex < StartDataRow, Nothing, DataRow(R.RowIndex))
            Dim Comment As String = ""
            If DR IsNot Nothing AndAlso AppMain.MyGD IsNot Nothing Then Comment = AppMain.MyGD.VTComment(DR("MSVT") & AppMain.sp_iDataRow & DR("TenVT") & AppMain.sp_iDataRow & DR("DVTinh"), R.ColumnIndex)
            pn_Comment.Visible = (Comment <> "")
            If Comment = "" Then Exit Sub
            txt_Comment.Text = Comment
            pn_Comment.Location = New Point(R.Rectangle.Right + 8, R.Rectangle.Top - 8)
        End If
    End Sub

    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseUp
        MouseDownRange = Nothing
    End Sub

    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pn_Bottom.Paint
        If Not MeLoadOK Then Exit Sub
        e.Graphics.DrawLine(HeaderGridPen, 0, 0, HScrollBar1.Left, 0)
        e.Graphics.DrawLine(HeaderGridPen, 0, 0, 0, pn_Bottom.Height - 1)
    End Sub

    ''' <summary>The note's frame, with a shadow in the panel's right and bottom padding.</summary>
    Private Sub pn_Comment_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pn_Comment.Paint
        e.Graphics.DrawRectangle(Pens.Black, 0, 0, pn_Comment.Width - 4, pn_Comment.Height - 4)
        e.Graphics.FillRectangle(Brushes.DimGray, pn_Comment.Width - 3, 3, 3, pn_Comment.Height - 3)
        e.Graphics.FillRectangle(Brushes.DimGray, 3, pn_Comment.Height - 3, pn_Comment.Width - 3, 3)
    End Sub
#End Region

#Region "Edit"
    Private Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        Dim DR As DataRow = DataRow(RowIndex)
        If DR Is Nothing OrElse BrameNix.Converts.ToStr(DR(ColIndex_MSVT), "") = "" Then Return True
        Select Case ColumnIndex
            Case ColIndex_GiaGoc, ColIndex_HSGiaGoc, ColIndex_GiaTB, ColIndex_HSGiaTB, ColIndex_CuocOto To ColIndex_CuocKhac
                Return False
        End Select
        Return True
    End Function

    ''' <summary>Numbers right, text left.</summary>
    Private Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        If ColumnIndex >= ColIndex_GiaGoc AndAlso ColumnIndex <= ColIndex_GiaHT Then Return HorizontalAlignment.Right
        Return HorizontalAlignment.Left
    End Function

    ''' <summary>Opens the selected cell for typing (over the cell, with its value when KeepValue).</summary>
    Friend Function BeginEdit(ByVal KeepValue As Boolean) As Boolean
        If RangeSelected Is Nothing OrElse IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False
        Dim rec As Rectangle = SheetView.GetRectangle(RangeSelected)
        txt_Focus.SetBounds(rec.Left, rec.Top, Math.Max(rec.Width, 40), rec.Height)
        txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        txt_Focus.Text = If(KeepValue, CStr(So(DataRow(RangeSelected.RowIndex)(RangeSelected.ColumnIndex))), "")
        txt_Focus.SelectAll()
        IsEditingCell = True
        Return True
    End Function

    ''' <summary>Writes the typed number into the cell, works the row out again and hands it on.</summary>
    Friend Function EndEdit() As Boolean
        If Not IsEditingCell Then Return False
        IsEditingCell = False
        txt_Focus.Left = -txt_Focus.Width - 3
        Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
        If DR Is Nothing Then Return False
        Dim v As Double = BrameNix.Converts.ToDbl(EtaMath.mMath.TinhBieuThuc(txt_Focus.Text), 0)
        DR(RangeSelected.ColumnIndex) = v
        RefreshRow(RangeSelected.RowIndex, AppMain.MyGD.VL_CachTinhGiaVL)
        UpdateData(RangeSelected.RowIndex)
        AppMain.DA.Changed = True
        txt_Focus.Text = ""
        Draw()
        Return True
    End Function

    ''' <summary>Enter ends the edit, Escape drops it, the arrows move the selection (left and right over the columns
    ''' shown); typing starts an edit.</summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txt_Focus.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If IsEditingCell Then EndEdit()
                e.Handled = True
            Case Keys.Escape
                IsEditingCell = False
                txt_Focus.Left = -txt_Focus.Width - 3
                txt_Focus.Text = ""
            Case Keys.F2
                BeginEdit(True)
            Case Keys.Up, Keys.Down
                If IsEditingCell Then EndEdit()
                If e.KeyCode = Keys.Down Then GotoCell_Down() Else If RangeSelected.RowIndex > StartDataRow Then GotoCell_Up()
                e.Handled = True
            Case Keys.Left, Keys.Right
                If IsEditingCell Then EndEdit()
                If e.KeyCode = Keys.Left Then GotoCell_Left() Else GotoCell_Right()
                e.Handled = True
        End Select
    End Sub

    Private Sub txt_Focus_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txt_Focus.KeyPress
        If Not IsEditingCell AndAlso Not Char.IsControl(e.KeyChar) Then BeginEdit(False)
    End Sub
#End Region

#Region "Context menu"
    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        mnu_SapXepTheoMSVT.Checked = Not SapXepTheoTenVT
        mnu_SapXepTheoTenVT.Checked = SapXepTheoTenVT
        mnu_TuDongLayGiaTBTuCacHMTren.Enabled = GDIndex > 0
        mnu_LayGiaTBTuHMKhac.DropDownItems.Clear()
        If DA Is Nothing Then Exit Sub
        mnu_TuDongLayGiaTBTuCacHMTren.Checked = DA.QuyetToans.TuDongLayGiaTBTuCacHMTren_VL
        For I As Integer = 0 To DA.QuyetToans.GiaiDoans.Count - 1
            Dim Item As ToolStripItem = mnu_LayGiaTBTuHMKhac.DropDownItems.Add(DA.QuyetToans.GiaiDoans(I).TenHM)
            Item.Tag = I
            Item.Enabled = I <> GDIndex
        Next
    End Sub

    ''' <summary>Copies the selected cell's text; cut also clears a cell that may be typed in.</summary>
    Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Copy.Click, mnu_Cut.Click
        Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
        If DR Is Nothing Then Exit Sub
        Clipboard.SetText(BrameNix.Converts.ToStr(So(DR(RangeSelected.ColumnIndex)), "0"))
        If sender Is mnu_Cut AndAlso Not IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then
            DR(RangeSelected.ColumnIndex) = ""
            RefreshRow(RangeSelected.RowIndex, AppMain.MyGD.VL_CachTinhGiaVL)
            UpdateData(RangeSelected.RowIndex)
            AppMain.DA.Changed = True
            Draw()
        End If
    End Sub

    ''' <summary>Pastes a column of numbers from the selected cell down.</summary>
    Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Paste.Click
        Dim r As Integer = RangeSelected.RowIndex
        For Each line As String In Split(Clipboard.GetText.Replace(vbCr, ""), vbLf)
            If line = "" Then Continue For
            If DataRow(r) Is Nothing Then Exit For
            If Not IsReadOnlyCell(r, RangeSelected.ColumnIndex) Then
                DataRow(r)(RangeSelected.ColumnIndex) = BrameNix.Converts.ToDbl(Split(line, vbTab)(0), 0)
                RefreshRow(r, AppMain.MyGD.VL_CachTinhGiaVL)
            End If
            r += 1
        Next
        UpdateData()
        AppMain.DA.Changed = True
        Draw()
    End Sub

    ''' <summary>Loads average prices from a price file (read by mGiaTBIO, which also tells the key columns) into the sheet.</summary>
    Private Sub mnu_LoadGiaTB_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_LoadGiaTB.Click
        Using Op As New OpenFileDialog
            If Op.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim KeyColumnNames As String = "", Cancelled As Boolean = False
            Dim ht As Hashtable = GiaTBIO.mGiaTBIO.OpenFromFile(Op.FileName, KeyColumnNames, Cancelled)
            If Cancelled OrElse ht Is Nothing Then Exit Sub
            If KeyColumnNames = "" Then KeyColumnNames = "MSVT"
            FillAndUpdateGiaTris(ht, KeyColumnNames, "GiaTB")
        End Using
    End Sub

    ''' <summary>Saves the sheet's average prices to a price file (mGiaTBIO.SaveGiaTB asks where).</summary>
    Private Sub mnu_SaveGiaTB_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_SaveGiaTB.Click
        GiaTBIO.mGiaTBIO.SaveGiaTB(_Data, "MSVT", "TenVT", "DVTinh", "GiaTB", "VL")
    End Sub

    ''' <summary>Sets every average price back to the base price.</summary>
    Private Sub mnu_ResetGiaTB_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_ResetGiaTB.Click
        If MsgBox("Đặt lại giá TB bằng giá gốc?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
        For Each DR As DataRow In _Data.Select("(RowIndex>=" & StartDataRow & ")AND(MSVT<>'')")
            DR(ColIndex_GiaTB) = So(DR(ColIndex_GiaGoc))
            RefreshRow(CInt(DR(ColIndex_RowIndex)), AppMain.MyGD.VL_CachTinhGiaVL)
        Next
        UpdateData()
        AppMain.DA.Changed = True
        Draw()
    End Sub

    Private Sub mnu_SapXepTheoMSVT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_SapXepTheoMSVT.Click
        SapXepTheoTenVT = False
        FillData()
        RefreshScrollMap()
        Draw()
    End Sub

    Private Sub mnu_SapXepTheoTenVT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_SapXepTheoTenVT.Click
        SapXepTheoTenVT = True
        FillData()
        RefreshScrollMap()
        Draw()
    End Sub

    Private Sub mnu_TuDongLayGiaTBTuCacHMTren_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_TuDongLayGiaTBTuCacHMTren.Click
        DA.QuyetToans.TuDongLayGiaTBTuCacHMTren_VL = mnu_TuDongLayGiaTBTuCacHMTren.Checked
        If mnu_TuDongLayGiaTBTuCacHMTren.Checked AndAlso TuDongLayGiaTBTuCacHMTren() Then UpdateData() : AppMain.DA.Changed = True : Draw()
    End Sub

    Private Sub mnu_LayGiaTBTuHMKhac_DropDownItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles mnu_LayGiaTBTuHMKhac.DropDownItemClicked
        Dim i As Integer = BrameNix.Converts.ToInt(e.ClickedItem.Tag, -1)
        If i < 0 Then Exit Sub
        Dim ht As Hashtable = DA.QuyetToans.GiaiDoans(i).GiaTBs
        If ht IsNot Nothing Then FillAndUpdateGiaTris(ht, "MSVT", "GiaTB")
    End Sub

    Private Sub mnu_LoadGiaFromExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_LoadGiaFromExcel.Click
        LoadGiaTriFromExcel()
    End Sub
#End Region
End Class
