' Implements part of a sheet grid for freight charges: a combo-box editor for three lookup
' columns, hit-testing of column right edges in the header, and painting of the three header
' bands. The selection handler writes the chosen text into the underlying DataRow, fills the
' matching coefficient column from BacHangs or PhuongTiens, then calls CalcAll and Draw. Each
' Draw_ method picks its rows from _Data by Nhom ('TH', 'LU', 'CH') within the visible or frozen
' range. It paints them from the running top coordinate T, hands each row-header rectangle to
' SheetView, records RowHeights and advances T by reference. Because T is shared, the next band
' starts below the previous one, so call order fixes the vertical layout.
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.Interfaces
Imports MiraLio.BaseControl
Imports BrameNix
Imports BrameNix.Converts
Imports RenreDex.AppMain
Namespace CuocOto
Partial Public Class cCuocOto_CaoBangThem
    Inherits cCuocOtoSheet
#Region "Form load"
#End Region

#Region "ComboBox Event"
    ''' <summary>
    ''' Writes the combo text into the data row at the selected column. For BacHang the coefficient
    ''' goes to HSBacHang from BacHangs(s), and for PhuongTien to HSPhuongTien from PhuongTiens(s);
    ''' a value that does not convert becomes 0.0 through the ToDbl default. LoaiDuong stores the
    ''' text and sets no coefficient. CalcAll then recomputes dependent values before Draw(Nothing)
    ''' repaints, so derived cells never show stale numbers.
    ''' </summary>
    Friend Overrides Sub cb_Focus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' When the lock flag is set the handler does nothing, so setting the combo from code does
        ' not write back into the data.
        If Me.Lock_cb_Focus_SelectedIndexChanged Then Exit Sub

        Try
            If Not cb_Focus.Visible Then Exit Sub
            If RangeSelected Is Nothing Then Exit Sub
            ' Rows at index 5 or below are header rows painted by Draw_TieuDeBang and Draw_LU, so
            ' edits there are ignored.
            If RangeSelected.RowIndex <= 5 Then Exit Sub
            ' Only the BacHang, PhuongTien and LoaiDuong columns take their value from this combo;
            ' any other column exits without touching data.
            If (RangeSelected.ColumnIndex <> ColIndex_BacHang) And (RangeSelected.ColumnIndex <> ColIndex_PhuongTien) And (RangeSelected.ColumnIndex <> ColIndex_LoaiDuong) Then Exit Sub

            ' The sheet row index is mapped to its DataRow, and a row with no backing data is
            ' skipped.
            Dim dr As DataRow = DataRow(RangeSelected.RowIndex)
            If dr Is Nothing Then Exit Sub

            Dim s As String = cb_Focus.Text
            dr(RangeSelected.ColumnIndex) = s

            Select Case RangeSelected.ColumnIndex
                Case ColIndex_BacHang
                    dr(ColIndex_HSBacHang) = Converts.ToDbl(BacHangs(s), 0.0)
                Case ColIndex_PhuongTien
                    dr(ColIndex_HSPhuongTien) = Converts.ToDbl(PhuongTiens(s), 0.0)
                Case ColIndex_LoaiDuong

            End Select
            CalcAll()
            Draw(Nothing)
        Catch ex As Exception
            ' Exceptions are reported through mEEr instead of propagating out of the UI event.
            mEEr.Report(ex, "GridCuocOtoQN.cb_Focus_SelectedIndexChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking the combo starts editing of the current cell.
    ''' </summary>
    Private Sub cb_Focus_MouseDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_Focus.MouseDoubleClick
        BeginEdit(False)
    End Sub
#End Region

#Region "Mouse"
    ''' <summary>
    ''' Returns the column whose right edge lies within 2 pixels of p.X, or -1. The point must be
    ''' inside the column-header band and right of the row header. Edges are accumulated from
    ''' RowHeaderWidth over the visible columns from StartColumn up to ColIndex_MoreInfo. Example:
    ''' RowHeaderWidth 40 with widths 50 and 80 gives edges at 90 and 170, so p.X = 168 returns
    ''' column 1.
    ''' </summary>
    Friend Overrides Function MouseInColumnRight(p As Point) As Integer
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim W As Integer = RowHeaderWidth
        For j As Integer = StartColumn To Math.Min(Me.ColIndex_MoreInfo, ColWidths.Length - 1)
            W += Me.ColWidth(j)
            If Math.Abs(W - p.X) < 3 Then
                Return j
            End If
        Next
        Return -1
    End Function
#End Region

#Region "Draw Control"

#Region "Data View"
    ''' <summary>
    ''' Shadows the base property of the same name and is backed directly by _ViewDataRowCount.
    ''' </summary>
    Public Shadows Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Runs when the TH rows (indices 0 to 2) can be on screen, either scrolled to the top or held
    ''' by frozen rows. The filter keeps rows at or after StartRow plus all frozen rows, ordered by
    ''' RowIndex. Example: StartRow 4 and FreezeRowCount 3 keep rows 0 to 2 and any TH row from 4
    ''' on.
    ''' </summary>
    Friend Overrides Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
        If Me.StartRow <= 2 Or FreezeRowCount > 2 Then
            Dim drs() As DataRow = _Data.Select("((RowIndex>=" & Me.StartRow & ")OR(RowIndex<" & Me.FreezeRowCount & "))AND(Nhom='TH')", "RowIndex")
            'Tính chiều rộng ô
            Dim W As Integer = 0
            ' W is the width of every column combined, because each title row spans the whole
            ' sheet.
            For j As Integer = 0 To ColWidths.Length - 1
                W += Me.ColWidth(j)
            Next

            '**********************************************************************************
            'I. Tính tọa độ X
            Dim X As Integer = RowHeaderWidth
            ' X starts at the row header's right edge and moves left by the widths of scrolled-off
            ' columns, so titles scroll horizontally with the grid. Example: RowHeaderWidth 40,
            ' first widths 100 and 60, StartColumn 2 gives X = -120.
            For j As Integer = 0 To StartColumn - 1
                X -= Me.ColWidth(j)
            Next
            '**********************************************************************************
            'II. Báo toàn bộ hàng bị ẩn
            Dim r As Integer, rH As Integer
            Dim msvt As String
            Dim r_Rect As Rectangle
            Dim rg As MiraLio.WelroVan.Range
            For I As Integer = 0 To drs.Length - 1
                With drs(I)
                    r = .Item("RowIndex")
                    rH = .Item("Height")
                    ' A negative stored Height marks a hidden row: no text is drawn and T is not
                    ' advanced, but the row header is still registered and the negative height is
                    ' recorded.
                    If rH >= 0 Then
                        'Khởi tạo vùng lớn nhất có thể chiếm hữu
                        msvt = Converts.ToStr(.Item("STT"), "")
                        ' The STT field is parsed by Range.FromStr, and the resulting Value, Font
                        ' and StringFormat decide what is measured and drawn.
                        rg = New MiraLio.WelroVan.Range(-1, -1, 0, 0) 'Vùng lớn nhất có thể chiếm hữu
                        rg.FromStr(1, 1, msvt)

                        'Xác định vùng là không rỗng
                        msvt = rg.Value
                        If msvt <> "" Then
                            ' The height is measured with wrapping at W - 3 and capped at 100 by
                            ' the layout box. Rows 0, 1 and 2 then get minimums of 26, 20 and 24;
                            ' a measured 18 on row 1 becomes 20. When the value is empty the
                            ' stored Height is used unchanged.
                            rH = gr.MeasureString(msvt, rg.Font, New SizeF(W - 3, 100), rg.StringFormat).Height

                            If r = 0 Then
                                If rH < 26 Then rH = 26
                            ElseIf r = 1 Then
                                If rH < 20 Then rH = 20
                            ElseIf r = 2 Then
                                If rH < 24 Then rH = 24
                            End If

                            'Kích thước vùng
                            r_Rect = New Rectangle(X + 3, T + 1, W - 3, rH - 2)
                            gr.DrawString(msvt, rg.Font, Brushes.Black, r_Rect, rg.StringFormat)
                        End If
                        r_Rect = New Rectangle(X, T, W, rH)
                    End If
                    r_Rect = New Rectangle(-2, T, RowHeaderWidth + 4, rH)
                    ' Draws the one-based row number in the row header.
                    gr.DrawString(r + 1, mFonts.HeaderFont, Brushes.Black, r_Rect, mStringFormats.StrFormatBottomCenter)
                    SheetView.RowAdd(r, New Rectangle(0, T, RowHeaderWidth, rH))
                    SheetView.ReDrawRowHeaderCell(gr, r, T, RowHeaderWidth, rH)
                    ' Advancing T by reference lets the following band start right under this row.
                    If rH > 0 Then T += rH
                    'Vẽ dòng chân
                    gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                    ' RowHeights keeps the height actually drawn, which can differ from the stored
                    ' Height after measuring.
                    RowHeights(r) = rH
                End With
            Next
        End If
    End Sub
    ''' <summary>
    ''' Paints the LU rows. Row 4 is always forced hidden, and other visible rows use
    ''' DefaultRowHeight whatever their stored Height. Each row can show a caption ending at the
    ''' left edge of the TenVT column with a value inside it, and a CuocKhac caption ending at the
    ''' left edge of the TongCuoc column with the TongCuoc value inside it.
    ''' </summary>
    Friend Overrides Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
        If Me.StartRow <= 5 Or FreezeRowCount > 5 Then
            Dim drs() As DataRow = _Data.Select("((RowIndex>=" & Me.StartRow & ")OR(RowIndex<" & Me.FreezeRowCount & "))AND(Nhom='LU')", "RowIndex")
            Dim r As Integer
            Dim msvt As String
            Dim r_Rect As Rectangle
            Dim rH, X, w2 As Integer


            For I As Integer = 0 To drs.Length - 1
                With drs(I)
                    r = .Item("RowIndex")
                    rH = .Item("Height")

                    '***************************************************************
                    'I. Khu vực hiển thị MSVT
                    If r = 4 Then rH = -1
                    If rH >= 0 Then
                        rH = DefaultRowHeight
                        'A. Khung của cột MSVT (ko tồn tại cột MSVT nên phải đặt kiểu ẩn)
                        msvt = Converts.ToStr(.Item("MSVT"), "")

                        'B. Khung hiển thị chú thích MSVT
                        If msvt <> "" Then
                            ' The caption width is the measured text plus 8 pixels, placed so it
                            ' ends at the TenVT column's left edge. Example: text 60 wide gives w2
                            ' = 68; with the column at 300, X = 232 and the text box runs from 235
                            ' to 300.
                            w2 = gr.MeasureString(msvt, mFonts.CellFont, New SizeF(500, 30)).Width + 8
                            X = SheetView.ColLeft(Me.ColIndex_TenVT, -1) - w2
                            r_Rect = New Rectangle(X + 3, T + 1, w2 - 3, rH - 2)
                            gr.DrawString(msvt, mFonts.CellFont, Brushes.Black, r_Rect, mStringFormats.StrFormatMiddleRight)
                            r_Rect = New Rectangle(X, T, w2, rH)
                            r_Rect = New Rectangle(-2, T, RowHeaderWidth + 4, rH)
                            gr.DrawString(r + 1, mFonts.HeaderFont, Brushes.Black, r_Rect, mStringFormats.StrFormatBottomCenter)
                        End If

                        'C. Khung của cột tên vật tư
                        X = SheetView.ColLeft(Me.ColIndex_TenVT, -1)
                        r_Rect = New Rectangle(X, T + 1, Me.ColWidth(Me.ColIndex_TenVT), rH - 1)
                        msvt = Converts.ToStr(.Item("TenVT"), "")
                        Select Case r
                            Case 3
                                ' Negative values get ErrorCellBrush; zero and text that does not
                                ' parse (read as 0.0) are filled as normal cells in this column.
                                If Converts.ToDbl(msvt, 0.0) < 0.0 Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TenVT) - 1, rH - 3))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TenVT) - 1, rH - 3))
                                End If
                                gr.DrawRectangle(Pens.Black, New Rectangle(X, T, Me.ColWidth(Me.ColIndex_TenVT), rH - 3))

                                ' The stored text is parsed and reformatted through
                                ' Converts.FormatDouble before drawing.
                                msvt = Converts.FormatDouble(Converts.ToDbl(msvt, 0.0), 0, False, True)
                                If msvt <> "" Then gr.DrawString(msvt, mFonts.CellFont, Brushes.Black, r_Rect, mStringFormats.StrFormatMiddleRight)
                            Case 5 'Files Sán xuất
                                If Converts.ToDbl(msvt, 0.0) < 0.0 Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TenVT) - 1, rH - 3))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TenVT) - 1, rH - 3))
                                End If
                                gr.DrawRectangle(Pens.Black, New Rectangle(X, T, Me.ColWidth(Me.ColIndex_TenVT), rH - 3))

                                msvt = Converts.FormatDouble(Converts.ToDbl(msvt, 0.0), 0, False, True)
                                If msvt <> "" Then gr.DrawString(msvt, mFonts.CellFont, Brushes.Black, r_Rect, mStringFormats.StrFormatMiddleRight)
                        End Select

                        '***************************************************************
                        'II. Khu vực hiển thị đơn giá
                        'A. Khung hiển thị chú thích MSVT
                        msvt = Converts.ToStr(.Item("CuocKhac"), "")
                        If msvt <> "" Then
                            w2 = gr.MeasureString(msvt, mFonts.CellFont, New SizeF(500, 30)).Width + 8
                            ' Same layout as the MSVT caption, but measured against the left edge
                            ' of the TongCuoc column.
                            X = SheetView.ColLeft(Me.ColIndex_TongCuoc, -1) - w2
                            r_Rect = New Rectangle(X + 3, T + 1, w2 - 3, rH - 2)
                            gr.DrawString(msvt, mFonts.CellFont, Brushes.Black, r_Rect, mStringFormats.StrFormatMiddleRight)
                            r_Rect = New Rectangle(X, T, w2, rH)
                            r_Rect = New Rectangle(-2, T, RowHeaderWidth + 4, rH)
                            gr.DrawString(r + 1, mFonts.HeaderFont, Brushes.Black, r_Rect, mStringFormats.StrFormatBottomCenter)
                        End If
                        '***************************************************************
                        'III. Khung giá trị của đơn giá
                        X = SheetView.ColLeft(Me.ColIndex_TongCuoc, -1)
                        r_Rect = New Rectangle(X, T + 1, Me.ColWidth(Me.ColIndex_TongCuoc), rH - 1)
                        msvt = Converts.ToStr(.Item("TongCuoc"), "")
                        Select Case r
                            Case 3 'Thành tiền
                                ' In the TongCuoc column zero is also marked as an error, so an
                                ' empty or unparsable value is flagged here.
                                If Converts.ToDbl(msvt, 0.0) <= 0.0 Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TongCuoc) - 1, rH - 3))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TongCuoc) - 1, rH - 3))
                                End If
                                gr.DrawRectangle(Pens.Black, New Rectangle(X, T, Me.ColWidth(Me.ColIndex_TongCuoc), rH - 3))

                                msvt = Converts.FormatDouble(Converts.ToDbl(msvt, 0.0), 0, False, True)
                                ' Jumping to TiepTuc skips the text but still registers the row
                                ' header and advances T.
                                If msvt = "" Then GoTo TiepTuc
                                gr.DrawString(msvt, mFonts.CellFont, Brushes.Black, r_Rect, mStringFormats.StrFormatMiddleRight)
                            Case 4 'Đơn giá
                                If Converts.ToDbl(msvt, 0.0) <= 0.0 Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TongCuoc) - 1, rH - 3))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TongCuoc) - 1, rH - 3))
                                End If
                                gr.DrawRectangle(Pens.Black, New Rectangle(X, T, Me.ColWidth(Me.ColIndex_TongCuoc), rH - 3))

                                If msvt = "" Then GoTo TiepTuc
                                gr.DrawString(msvt, mFonts.CellFont, Brushes.Black, r_Rect, mStringFormats.StrFormatMiddleRight)
                            Case 5 'File sản xuất
                                If Converts.ToDbl(msvt, 0.0) <= 0.0 Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TongCuoc) - 1, rH - 3))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, Me.ColWidth(Me.ColIndex_TongCuoc) - 1, rH - 3))
                                End If
                                gr.DrawRectangle(Pens.Black, New Rectangle(X, T, Me.ColWidth(Me.ColIndex_TongCuoc), rH - 3))

                                ' Row 5 shows the number as converted by CStr under the current
                                ' culture, then every "." is replaced by AppMain.Derchar, instead
                                ' of going through FormatDouble.
                                msvt = CStr(Converts.ToDbl(msvt, 0.0))
                                msvt = msvt.Replace(".", AppMain.Derchar)
                                If msvt = "" Then GoTo TiepTuc
                                gr.DrawString(msvt, mFonts.CellFont, Brushes.Black, r_Rect, mStringFormats.StrFormatMiddleRight)
                        End Select
                    End If
' Hidden rows also reach this point with rH = -1, so their header is registered but T does not
' move.
TiepTuc:
                    '***************************************************************
                    'IV. Khung số thứ tự dòng
                    SheetView.RowAdd(r, New Rectangle(0, T, RowHeaderWidth, rH))
                    SheetView.ReDrawRowHeaderCell(gr, r, T, RowHeaderWidth, rH)

                    If rH > 0 Then T += rH
                    'Vẽ dòng chân
                    gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                    RowHeights(r) = rH
                End With
            Next

        End If
    End Sub
    ''' <summary>
    ''' Paints the two column-title rows of group CH. A cell holds a title, optionally followed by
    ''' ConstDefinition.sp_iCell and a count of columns it spans, and "Hide" marks a column already
    ''' covered by a spanning cell. A first pass sets h1 and h2 to the tallest wrapped title in each
    ''' row, at least DefaultRowHeight. A second pass fills, writes and outlines the cells.
    ''' </summary>
    Friend Overrides Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
        If Me.StartRow <= 7 Or FreezeRowCount > 7 Then
            Dim drs() As DataRow = _Data.Select("((RowIndex>=" & Me.StartRow & ")OR(RowIndex<" & Me.FreezeRowCount & "))AND(Nhom='CH')", "RowIndex")
            Dim s As String
            Dim as_S() As String
            ' With no CH rows selected the method exits before touching T.
            If drs Is Nothing OrElse drs.Length = 0 Then Exit Sub
            '*************************************************************************
            'I. Tính toán chiều cao, tọa độ và kích thước của các dòng
            Dim r_Rect As Rectangle

            'Tính chiều rộng ô
            Dim W As Integer
            Dim rowIdx As Integer
            Dim h1, h2 As Integer
            Dim h As Single
            rowIdx = 0
            ' Painting happens only when exactly two CH rows were selected; if scrolling leaves
            ' one of them out, nothing is drawn and T stays put.
            If drs.Length = 2 Then
                h1 = Me.DefaultRowHeight
                For j As Integer = ColIndex_State To ColIndex_TongCuoc
                    s = drs(0)(j)
                    If s <> "" AndAlso s <> "Hide" Then
                        as_S = Split(s, ConstDefinition.sp_iCell)
                        If as_S.Length > 1 Then
                            W = ColWidth(j)
                            ' A span count above 1 widens the measuring box over the following
                            ' columns. Example: a title spanning 3 columns of widths 50, 60 and 70
                            ' is measured at width 180.
                            If Converts.ToInt(as_S(1), 0) > 1 Then
                                For j2 As Integer = 1 To Converts.ToInt(as_S(1), 0) - 1
                                    W += ColWidth(j + j2)
                                Next
                            End If
                            s = as_S(0)
                            ' Columns 8 pixels wide or less are too narrow to measure and do not
                            ' raise the row height.
                            If W > 8 Then
                                h = gr.MeasureString(s, mFonts.TieuDeCotFont, New SizeF(W, 500)).Height
                                h1 = Math.Max(h1, h)
                            End If
                        End If
                    End If
                Next

                h2 = Me.DefaultRowHeight
                For j As Integer = ColIndex_State To ColIndex_TongCuoc
                    s = drs(1)(j)
                    If s <> "" AndAlso s <> "Hide" Then
                        as_S = Split(s, ConstDefinition.sp_iCell)
                        s = as_S(0)
                        If s <> "" Then
                            W = ColWidth(j)
                            If as_S.Length > 1 AndAlso Converts.ToInt(as_S(1), 0) > 1 Then
                                For j2 As Integer = 1 To Converts.ToInt(as_S(1), 0) - 1
                                    W += ColWidth(j + j2)
                                Next
                            End If
                            If W > 8 Then
                                h = gr.MeasureString(s, mFonts.TieuDeCotFont, New SizeF(W, 500)).Height
                                h2 = Math.Max(h2, h)
                            End If
                        End If
                    End If
                Next

                'I. Tính tọa độ X
                Dim X As Integer = RowHeaderWidth
                For j As Integer = 0 To StartColumn - 1
                    X -= Me.ColWidth(j)
                Next

                Dim r As Integer

                '**********************************************************************************
                'II. Ghi tên cột của nhóm TH
                r = drs(0)("RowIndex")
                Dim X1 As Integer = X
                For j As Integer = ColIndex_State To ColIndex_TongCuoc
                    s = drs(0)(j)
                    W = ColWidth(j)
                    If s <> "" And s <> "Hide" Then
                        'Tính vùng bao quanh rowIdx
                        as_S = Split(s, ConstDefinition.sp_iCell)
                        s = as_S(0)

                        'Tính chiều cao của rowIdx. Tức H1
                        If as_S.Length = 1 Then 'Gọp dòng
                            rowIdx = h1 + h2
                        Else
                            rowIdx = h1
                            If Converts.ToInt(as_S(1), 0) > 1 Then
                                For j2 As Integer = 1 To Converts.ToInt(as_S(1), 0) - 1
                                    W += ColWidth(j + j2)
                                Next
                            End If
                        End If
                    End If
                    ' "Hide" cells draw nothing and do not move X1, because the spanning cell's
                    ' width already covered them.
                    If s <> "Hide" AndAlso W > 1 Then
                        r_Rect = New Rectangle(X1, T + 1, W, rowIdx - 1)
                        gr.FillRectangle(ColumnTitleBGBrush, New Rectangle(X1 + 1, T + 1, W - 1, rowIdx - 1))
                        gr.DrawString(s, mFonts.TieuDeCotFont, Brushes.Black, r_Rect, mStringFormats.StrFormatMiddleCenter)
                        r_Rect = New Rectangle(X1, T, W, rowIdx)
                        gr.DrawLine(Pens.Black, r_Rect.Right, r_Rect.Top, r_Rect.Right, r_Rect.Bottom)
                        X1 += r_Rect.Width
                    End If
                Next
                r_Rect = New Rectangle(X1, T, W, h1)
                SheetView.RowAdd(r, New Rectangle(0, T, RowHeaderWidth, h1))
                SheetView.ReDrawRowHeaderCell(gr, r, T, RowHeaderWidth, h1)
                ' The top border runs from the left of the State column to where the last drawn
                ' cell ended.
                gr.DrawLine(Pens.Black, SheetView.ColLeft(Me.ColIndex_State, -1), r_Rect.Top, X1, r_Rect.Top)
                T += h1

                '**********************************************************************************
                'III. Vẽ nhóm cột Tiêu đề cột ở dòng Tiêu đề cột
                r = drs(1)("RowIndex")
                X1 = X
                rowIdx = h2
                For j As Integer = ColIndex_State To ColIndex_TongCuoc
                    s = drs(1)(j)
                    W = ColWidth(j)
                    ' In the second row each column is drawn on its own. Empty cells still get
                    ' borders, and "Hide" cells get no borders but still advance X1, so the cells
                    ' to their right stay aligned.
                    If W > 1 Then
                        If s <> "" And s <> "Hide" Then
                            as_S = Split(s, ConstDefinition.sp_iCell)
                            s = as_S(0)
                            r_Rect = New Rectangle(X1, T + 1, W, rowIdx - 1)
                            gr.FillRectangle(ColumnTitleBGBrush, New Rectangle(X1 + 1, T + 1, W - 1, rowIdx - 1))
                            gr.DrawString(s, mFonts.TieuDeCotFont, Brushes.Black, r_Rect, mStringFormats.StrFormatMiddleCenter)
                        End If
                        r_Rect = New Rectangle(X1, T, W, rowIdx)
                        If s <> "Hide" Then
                            gr.DrawLine(Pens.Black, r_Rect.Right, r_Rect.Top, r_Rect.Right, r_Rect.Bottom)
                            gr.DrawLine(Pens.Black, r_Rect.Left, r_Rect.Top, r_Rect.Right, r_Rect.Top)
                        End If
                        X1 += r_Rect.Width
                    End If
                Next
                r_Rect = New Rectangle(X1, T, W, rowIdx)
                SheetView.RowAdd(r, New Rectangle(0, T, RowHeaderWidth, rowIdx))
                SheetView.ReDrawRowHeaderCell(gr, r, T, RowHeaderWidth, rowIdx)
                ' The bottom border closes the title block under the second row.
                gr.DrawLine(Pens.Black, SheetView.ColLeft(Me.ColIndex_State, -1), r_Rect.Bottom, X1, r_Rect.Bottom)
                T += h2

                ' The two heights are stored at fixed indices 6 and 7, not at the RowIndex values
                ' read from the data.
                RowHeights(6) = h1
                RowHeights(7) = h2
            End If
        End If

    End Sub
#End Region


End Class
End Namespace
