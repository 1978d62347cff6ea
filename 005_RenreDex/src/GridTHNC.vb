' Paints the fixed header area of a spreadsheet-like grid control onto the shared Graphics field
' gr, sized by PicSize. DrawHeaders first fills the top band and the left row-header band, then
' stacks three full-width title rows and the column-title cells below the column header strip.
' Each header row is also drawn in the row-header band and registered with SheetView by index 0 to
' 4. gr, PicSize, the sizes, pens, brushes and ranges must all be set before DrawHeaders runs.
Imports System.Drawing.Drawing2D
Imports MiraLio
Imports RenreDex.Zendaria.TelteTro
Imports MiraLio.WelroVan
Imports RenreDex.cTrangTHUtils

Partial Public Class GridTHNC
    Inherits UserControl

    ''' <summary>
    ''' Target surface for every drawing call in DrawHeaders; it is not created or disposed here.
    ''' </summary>
    Private gr As Graphics
    Private PicSize As Size                                        'Kích thước vùng pic ( vùng chứa Grid )
    Friend RowHeaderWidth As Integer                                            'Chiều rộng của cột tiêu đề dòng
    Friend ColumnHeaderHeight As Integer                                        'Chiều cao của dòng tiêu đề cột
    ''' <summary>
    ''' RowHeights is read at indices 0 to 4, so it needs at least five entries.
    ''' </summary>
    Friend RowHeights() As Integer, HeaderBackColor As Color, ColumnTitleBGBrush As SolidBrush
    Private GridPen, HeaderGridPen As Pen
    Private SheetView As cSheetView
    ' CÁC CHỈ SỐ CỘT, DÒNG
    Friend ColIndex_KLTC As Integer
    Friend ColIndex_MoreInfo As Integer
    Friend txt_TieuDeBang As String
    ' CÁC CELL DẠNG RANGE DÙNG TRONG HEADER
    Private rTieuDeBang, rTenCongTrinh, rTenHangMuc As MiraLio.WelroVan.Range
    ''' <summary>
    ''' Column title ranges indexed from 0 to ColIndex_MoreInfo; ColIndex_KLTC must also fall in
    ''' that range because row 4 is taken from it.
    ''' </summary>
    Private rTieuDeCot() As MiraLio.WelroVan.Range

    ' CÁC CELL SỬ DỤNG TRONG CHẾ ĐỘ HIỂN THỊ TRUNG BÌNH
    Private rKhoiLuong, rDonGiaGoc, rDonGiaTB, rCLGiaTB As MiraLio.WelroVan.Range
    ' CÁC CELL SỬ DỤNG TRONG CHẾ ĐỘ HIỂN THỊ HỆ THỐNG
    Private rDonGiaHT, rCLGiaHT As MiraLio.WelroVan.Range

    ''' <summary>
    ''' When False, DrawHeaders paints only the background bands and the texts and fonts, then stops
    ''' before drawing or registering any cells.
    ''' </summary>
    Private InitHeaderRangesOK As Boolean
    ''' <summary>
    ''' Index of the last drawn column whose left edge lies inside PicSize.Width; LastVisibleColumn
    ''' is the last drawn column, even if it lies off screen.
    ''' </summary>
    Friend LastViewColumn As Integer
    Friend LastVisibleColumn As Integer
    '================================================================================================
    ' Khởi tạo Header của Grid
    ' Header gồm hai phần
    '    1. Tiêu đề bên trên
    '    2. Các tên cột
    '================================================================================================
    Private Sub DrawHeaders()
        ' Đưa tiêu đề bảng tick
        Dim s As String = mTelteTro.TieuDeBang(Me.GetType.Name, -1)
        ' An empty title from TieuDeBang keeps the previous txt_TieuDeBang.
        If s <> "" Then
            Me.txt_TieuDeBang = s
            If rTieuDeBang IsNot Nothing Then rTieuDeBang.Value = Me.txt_TieuDeBang
        End If
        '-----------------
        InitHeaderRanges()
        ' ---- Tô phần Header (Background of  Header) ---
        Dim rBkColor As Rectangle = New Rectangle(0, 0, PicSize.Width, Me.ColumnHeaderHeight)
        ' The top band spans the whole picture width and the left band the whole height, so they
        ' overlap in the top-left corner.
        Using bkBrush As New SolidBrush(Me.HeaderBackColor)
            gr.FillRectangle(bkBrush, rBkColor)
        End Using
        gr.DrawRectangle(Me.HeaderGridPen, rBkColor)
        rBkColor = New Rectangle(0, 0, Me.RowHeaderWidth, PicSize.Height)
        Using bkBrush As New SolidBrush(Me.HeaderBackColor)
            gr.FillRectangle(bkBrush, rBkColor)
        End Using
        gr.DrawRectangle(Me.HeaderGridPen, rBkColor)
        ' ---------------------------------------------
        Dim cell_Top As Integer = Me.ColumnHeaderHeight
        ' Closes the column-header strip of the row-header band at the top of row 0.
        gr.DrawLine(Me.HeaderGridPen, 1, Me.ColumnHeaderHeight, Me.RowHeaderWidth - 1, Me.ColumnHeaderHeight)
        '=====================================================
        rTenCongTrinh.Value = BeginCTHeader & MyCT.TenCT
        rTenHangMuc.Value = BeginHMHeader & CurentHM.TenHM
        rTieuDeBang.Font = mFonts.TieuDeBangFont
        rTenCongTrinh.Font = mFonts.TenCongTrinhFont : rTenHangMuc.Font = mFonts.TenHMFont
        ' ============================================================================
        '(rTieuDeBang, rTenCongTrinh, rTenHangMuc) : Variables of Range like the excel range
        '===============================================================================
        If Me.InitHeaderRangesOK = False Then Exit Sub
        ' Rows 0 to 2 stack from ColumnHeaderHeight by each range's own height, e.g. header 20 and
        ' title height 30 put row 1 at top 50.
        rTieuDeBang.Draw(gr, False)
        Me.SheetView.ReDrawRowHeaderCell(gr, 0, cell_Top, Me.RowHeaderWidth, rTieuDeBang.Height)
        Me.SheetView.RowAdd(0, rTieuDeBang.Rectangle)
        '=================================
        rTenCongTrinh.Draw(gr, False)
        cell_Top += rTieuDeBang.Height
        Me.SheetView.ReDrawRowHeaderCell(gr, 1, cell_Top, Me.RowHeaderWidth, rTenCongTrinh.Height)
        Me.SheetView.RowAdd(1, rTenCongTrinh.Rectangle)
        '=================================
        rTenHangMuc.Draw(gr, False)
        cell_Top += rTenCongTrinh.Height
        Me.SheetView.ReDrawRowHeaderCell(gr, 2, cell_Top, Me.RowHeaderWidth, rTenHangMuc.Height)
        Me.SheetView.RowAdd(2, rTenHangMuc.Rectangle)
        '=================================
        For i As Integer = 0 To Me.ColIndex_MoreInfo
            rTieuDeCot(i).Font = mFonts.TieuDeCotFont
            ' Zero-width columns are skipped entirely and leave both column indices unchanged.
            If rTieuDeCot(i).Width > 0 Then
                gr.FillRectangle(Me.ColumnTitleBGBrush, rTieuDeCot(i).Rectangle)
                rTieuDeCot(i).Draw(gr, False)
                gr.DrawRectangle(Me.GridPen, rTieuDeCot(i).Rectangle)
                Me.LastVisibleColumn = i
                ' With PicSize.Width 800, a column from 750 to 850 still counts as in view, while
                ' one starting at 850 does not.
                If rTieuDeCot(i).Right >= PicSize.Width Then
                    If rTieuDeCot(i).Left < PicSize.Width Then Me.LastViewColumn = i
                Else
                    Me.LastViewColumn = i
                End If
            End If
        Next
        ' The six value-column titles are drawn the same way as column titles, each only when its
        ' width is positive, and they do not affect the column indices.
        If rKhoiLuong.Width > 0 Then
            gr.FillRectangle(Me.ColumnTitleBGBrush, rKhoiLuong.Rectangle)
            rKhoiLuong.Draw(gr, False)
            gr.DrawRectangle(Me.GridPen, rKhoiLuong.Rectangle)
        End If
        If rDonGiaGoc.Width > 0 Then
            gr.FillRectangle(Me.ColumnTitleBGBrush, rDonGiaGoc.Rectangle)
            rDonGiaGoc.Draw(gr, False)
            gr.DrawRectangle(Me.GridPen, rDonGiaGoc.Rectangle)
        End If
        If rDonGiaTB.Width > 0 Then
            gr.FillRectangle(Me.ColumnTitleBGBrush, rDonGiaTB.Rectangle)
            rDonGiaTB.Draw(gr, False)
            gr.DrawRectangle(Me.GridPen, rDonGiaTB.Rectangle)
        End If
        If rCLGiaTB.Width > 0 Then
            gr.FillRectangle(Me.ColumnTitleBGBrush, rCLGiaTB.Rectangle)
            rCLGiaTB.Draw(gr, False)
            gr.DrawRectangle(Me.GridPen, rCLGiaTB.Rectangle)
        End If
        If rDonGiaHT.Width > 0 Then
            gr.FillRectangle(Me.ColumnTitleBGBrush, rDonGiaHT.Rectangle)
            rDonGiaHT.Draw(gr, False)
            gr.DrawRectangle(Me.GridPen, rDonGiaHT.Rectangle)
        End If
        If rCLGiaHT.Width > 0 Then
            gr.FillRectangle(Me.ColumnTitleBGBrush, rCLGiaHT.Rectangle)
            rCLGiaHT.Draw(gr, False)
            gr.DrawRectangle(Me.GridPen, rCLGiaHT.Rectangle)
        End If
        ' The row-3 boundary is measured from rKhoiLuong.Top.
        gr.DrawLine(Me.HeaderGridPen, 1, rKhoiLuong.Top + Me.RowHeights(3), Me.RowHeaderWidth - 1, rKhoiLuong.Top + Me.RowHeights(3))
        ' From row 3 on, tops come from the RowHeights array rather than from the range heights
        ' used for rows 0 to 2.
        cell_Top = Me.ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2)
        Me.SheetView.ReDrawRowHeaderCell(gr, 3, cell_Top, Me.RowHeaderWidth, RowHeights(3))
        Me.SheetView.RowAdd(3, rKhoiLuong.Rectangle)
        gr.DrawLine(Me.HeaderGridPen, 1, rTieuDeCot(Me.ColIndex_KLTC).Bottom, Me.RowHeaderWidth - 1, rTieuDeCot(Me.ColIndex_KLTC).Bottom)
        cell_Top = Me.ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2) + RowHeights(3)
        Me.SheetView.ReDrawRowHeaderCell(gr, 4, cell_Top, Me.RowHeaderWidth, RowHeights(4))
        ' Row 4 is registered with the rectangle of the ColIndex_KLTC column title, and its
        ' divider line sits at that title's bottom.
        Me.SheetView.RowAdd(4, rTieuDeCot(Me.ColIndex_KLTC).Rectangle)
        cell_Top += RowHeights(4)

    End Sub

End Class
