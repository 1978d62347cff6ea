' Handles keyboard navigation, mouse hit-testing and header painting for a material-price grid
' drawn onto Pic_Main, with row and column positions resolved through SheetView. Rows 0 to 2 hold
' table titles (Nhom 'TH'), row 3 holds the column captions (Nhom 'CH'), and data starts at row 4,
' so the navigation methods treat those indexes specially. Each move updates RangeSelected and
' StartRow/StartColumn, then either calls Draw or shifts a scroll bar. When a bar is set under a
' Lock_ flag, the method redraws itself; otherwise the bar's ValueChanged handling is left to run.
' The header painters take T by reference and advance it by each row's height, registering every
' row with SheetView.RowAdd as they go.
Partial Public Class GridGiaVLQT : Inherits System.Windows.Forms.UserControl
    Private gr As System.Drawing.Graphics
    Private PicSize As System.Drawing.Size

    Friend RowHeaderWidth As Integer
    Friend ColumnHeaderHeight As Integer
    Friend DefaultRowHeight As Integer
    ''' <summary>
    ''' Pixel width per column index. A width of zero or less hides the column: GotoCell_Right skips
    ''' such columns and the caption painter draws nothing for them. Draw_TieuDeBang sums every
    ''' entry to get the full title width.
    ''' </summary>
    Public ColWidths() As Integer
    Friend HeaderBackColor As System.Drawing.Color

    Friend ColumnTitleBGBrush As System.Drawing.SolidBrush
    Private HeaderGridPen As System.Drawing.Pen

    Private SheetView As MiraLio.cSheetView
    ''' <summary>
    ''' When True, the title and caption rows are painted whatever StartRow is, and every title row
    ''' is included rather than only those at or after StartRow.
    ''' </summary>
    Friend CoDinhTieuDe As Boolean
    Friend ColIndex_MoreInfo As Integer

    Friend txt_ColHeaders() As String
    Public RangeSelected As MiraLio.WelroVan.Range
    Friend LastViewColumn As Integer
    ''' <summary>
    ''' StartRow and StartColumn are the top row and leftmost column currently scrolled into view;
    ''' navigation compares the selection against them to decide whether to scroll or just repaint.
    ''' </summary>
    Public StartRow As Integer
    Public StartColumn As Integer
    ''' <summary>
    ''' Set True only around scroll-bar assignments made by methods that call Draw themselves
    ''' afterwards.
    ''' </summary>
    Private Lock_VScrollBar1_ValueChanged As Boolean
    Private Lock_HScrollBar1_ValueChanged As Boolean

    Friend Property txt_GhiChu As String
        Get
            ' An empty stored note falls back to a template filled with the year of the previous
            ' month, so in January the previous calendar year is used.
            Dim S As String = AppMain.MyGD.getProperties.Item("GiaVL.GhiChuBangGia", "", True)
            If S = "" Then
                Dim E As String = "Theo Công bố số .../{0}/CBGVL-LS ngày .../.../{0} của Liên Sở Xây dựng - Tài chính"
                Dim D As Date = Now
                D = D.AddMonths(-1)
                S = String.Format(E, D.Year)
            End If
            Return S
        End Get
        Set(ByVal value As String)
            AppMain.MyGD.getProperties.Item("GiaVL.GhiChuBangGia", "", True) = value
        End Set
    End Property
    Private Sub TaoMangTieuDeCot()
        ' The array is sized up to ColIndex_LVL, so that index must be the highest column index
        ' used below.
        ReDim txt_ColHeaders(ColIndex_LVL)
        txt_ColHeaders(ColIndex_State) = ""
        txt_ColHeaders(ColIndex_STT) = "STT"
        txt_ColHeaders(ColIndex_MSVT) = "Mã hiệu"
        txt_ColHeaders(ColIndex_MSDM) = ""
        txt_ColHeaders(ColIndex_TenVT) = "Tên vật liệu"
        txt_ColHeaders(ColIndex_DVTinh) = "Đơn vị"
        txt_ColHeaders(ColIndex_GiaGoc) = "Giá gốc"
        txt_ColHeaders(ColIndex_HSGiaGoc) = "Hệ số"
        txt_ColHeaders(ColIndex_GiaGocxHS) = "Giá gốc x HS"

        txt_ColHeaders(ColIndex_GiaTB) = "Giá TB"
        txt_ColHeaders(ColIndex_HSGiaTB) = "Hệ số"
        txt_ColHeaders(ColIndex_GiaTBxHS) = "Giá TB x HS"

        txt_ColHeaders(ColIndex_CuocOto) = "Cước ô tô"
        txt_ColHeaders(ColIndex_CuocDuongSong) = "Cước sông"
        txt_ColHeaders(ColIndex_CuocThoSo) = "Cước PT thô sơ"
        txt_ColHeaders(ColIndex_CuocSucNguoi) = "Cước TC"
        txt_ColHeaders(ColIndex_CuocVCNoiBo) = "Cước nội bộ"
        txt_ColHeaders(ColIndex_CuocTemp1) = "CuocTemp1"
        txt_ColHeaders(ColIndex_CuocTemp2) = "CuocTemp2"
        txt_ColHeaders(ColIndex_CuocKhac) = "Cước khác"
        txt_ColHeaders(ColIndex_TongCuocVC) = "Tổng cước"

        txt_ColHeaders(ColIndex_GiaHT) = "Giá HT"

        txt_ColHeaders(ColIndex_LoaiHP) = "LoaiHP"
        txt_ColHeaders(ColIndex_LVL) = "LVL"


        ' The defaults must be filled first: ColHeadersText falls back to the current array entry
        ' when no non-empty caption is saved. Only the columns listed here can be renamed; the
        ' rest always keep their built-in caption.
        txt_ColHeaders(ColIndex_MSVT) = ColHeadersText(ColIndex_MSVT)
        txt_ColHeaders(ColIndex_TenVT) = ColHeadersText(ColIndex_TenVT)
        txt_ColHeaders(ColIndex_DVTinh) = ColHeadersText(ColIndex_DVTinh)
        txt_ColHeaders(ColIndex_GiaGoc) = ColHeadersText(ColIndex_GiaGoc)
        txt_ColHeaders(ColIndex_GiaTB) = ColHeadersText(ColIndex_GiaTB)
        txt_ColHeaders(ColIndex_CuocOto) = ColHeadersText(ColIndex_CuocOto)
        txt_ColHeaders(ColIndex_CuocDuongSong) = ColHeadersText(ColIndex_CuocDuongSong)
        txt_ColHeaders(ColIndex_CuocSucNguoi) = ColHeadersText(ColIndex_CuocSucNguoi)
        txt_ColHeaders(ColIndex_CuocThoSo) = ColHeadersText(ColIndex_CuocThoSo)
        txt_ColHeaders(ColIndex_TongCuocVC) = ColHeadersText(ColIndex_TongCuocVC)
        txt_ColHeaders(ColIndex_GiaHT) = ColHeadersText(ColIndex_GiaHT)
    End Sub
    Private Property ColHeadersText(ByVal colIndex As Integer) As String
        Get
            ' The value starts as the built-in caption. A saved setting replaces it only when the
            ' key exists and its value is not empty.
            Dim S As String = txt_ColHeaders(colIndex)
            With AppMain.MyGD
                If .getProperties.ContainsKey("GiaVL.ColHeadersText_" & colIndex) Then
                    S = .getProperties.Item("GiaVL.ColHeadersText_" & colIndex, "", True)
                End If
                If S = "" Then
                    S = txt_ColHeaders(colIndex)
                End If
            End With
            Return S
        End Get
        Set(ByVal value As String)
            With AppMain.MyGD
                .getProperties.Item("GiaVL.ColHeadersText_" & colIndex, "", True) = value
            End With
        End Set
    End Property

    Private Sub GotoCell_Home()
        Try
            ' Row 4 is the first data row after the three title rows and the caption row. The
            ' scroll bars are set without their locks and no Draw is called here.
            Me.RangeSelected.RowIndex = 4
            Me.RangeSelected.ColumnIndex = Me.ColIndex_STT
            StartRow = 4
            StartColumn = Me.ColIndex_STT
            VScrollBar1.Value = 0
            HScrollBar1.Value = 0
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Home")
        End Try
    End Sub
    Private Sub GotoCell_End()
        Try
            Me.RangeSelected.RowIndex = Me.LastRowIndex
            Me.RangeSelected.ColumnIndex = Me.ColIndex_STT
            ' Leaves a few rows above the last one in view but never scrolls above the first data
            ' row; LastRowIndex 20 gives StartRow 17, and LastRowIndex 5 gives 4.
            StartRow = Math.Max(Me.LastRowIndex - 3, 4)
            StartColumn = Me.ColIndex_STT
            VScrollBar1.Value = VScrollBar1.Maximum
            HScrollBar1.Value = HScrollBar1.Maximum
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_End")
        End Try
    End Sub
    Private Sub GotoCell_FirstRow()
        Try
            Me.RangeSelected.RowIndex = 0
            ' VScrollMap lists the rows reachable by vertical scrolling, in order; entry 0 becomes
            ' the top row.
            StartRow = SheetView.VScrollMap(0)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstRow")
        End Try
    End Sub
    Private Sub GotoCell_LastRow()
        Try
            ' The selection goes to the last map entry and the view starts three entries earlier.
            ' This needs at least three entries in the map; otherwise the index error is caught
            ' and reported.
            Me.RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastRow")
        End Try
    End Sub
    Private Sub GotoCell_Left()
        Try
            If Me.RangeSelected Is Nothing Then Exit Sub
            ' HScrollMapIndexes gives a column's position in HScrollMap, so position minus one is
            ' the previous reachable column. Stops at the first entry.
            If Me.RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Exit Sub
            Me.RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) - 1)
            If Me.RangeSelected.ColumnIndex < StartColumn Then
                ' The view shifts left by one map entry only when the selection has moved past its
                ' left edge, and the bar steps back by one to match.
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value -= 1
                Lock_HScrollBar1_ValueChanged = False
            End If
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Left")
        End Try
    End Sub
    Private Sub GotoCell_Right()

        Try
            If Me.RangeSelected Is Nothing Then Exit Sub
            Dim R = Me.RangeSelected.ColumnIndex

            Dim S = Me.RangeSelected.ColumnIndex + 1
            ' Zero-width columns are hidden and skipped. If none remain to the right, the
            ' selection stays put and the bar scrolls one column shown (as GotoCell_Left steps it
            ' back), but only while StartColumn is left of the selected column.
            While ColWidths(S) <= 0
                ' Scanning stops at the first column with a positive width. For example, from
                ' column 5 with widths 0 at 6 and 7, S ends at 8.
                S += 1
                If S > ColWidths.Length - 1 Then
                    S = Me.RangeSelected.ColumnIndex
                    If StartColumn >= S Then Exit While
                    HScrollBar1.Value += 1
                    Exit While
                End If
            End While
            Me.RangeSelected.ColumnIndex = S
            ' Moving past the last visible column scrolls one step instead of drawing. At the
            ' bar's maximum, nothing is scrolled or drawn.
            If S > LastViewColumn Then
                If HScrollBar1.Value < HScrollBar1.Maximum Then
                    HScrollBar1.Value += 1
                End If
            Else
                Draw()
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Right")
        End Try
    End Sub
    Private Sub GotoCell_Up()
        Try
            If Me.RangeSelected Is Nothing Then Exit Sub
            If (Me.RangeSelected.RowIndex <= 0) Then Exit Sub

            ' The old selection frame is drawn with the False flag before the index changes, so
            ' its old position is repainted first.
            SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, StartRow, False, True)

            ' Rows 1 to 4 step up by plain decrement into the title and caption rows. Data rows
            ' below 4 step back through the scroll map so hidden rows are skipped.
            If Me.RangeSelected.RowIndex <= 4 And Me.RangeSelected.RowIndex > 0 Then
                Me.RangeSelected.RowIndex -= 1
            Else
                Me.RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) - 1)
            End If

            ' Scrolling happens only when the new row is a data row above the view. The caption
            ' row and title rows are fixed at the top and never trigger a scroll.
            If Me.RangeSelected.RowIndex >= 4 AndAlso Me.RangeSelected.RowIndex < StartRow AndAlso Me.VScrollBar1.Value > 0 Then
                Me.VScrollBar1.Value -= 1
            Else
                If Me.RangeSelected.RowIndex <= 2 Then 'con so dong dung truoc
                    Me.RangeSelected.ColumnIndex = ColIndex_STT
                    ' Title rows are selected across the whole span from STT to GiaHT inclusive,
                    ' the same span GetRange uses for 'TH' rows.
                    Me.RangeSelected.ColumnCount = ColIndex_GiaHT - ColIndex_STT + 1
                End If
                Me.RangeSelected.Rectangle = GetRectangle(Me.RangeSelected)
                SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, StartRow, True, True)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Up")
        End Try
    End Sub
    Private Sub GotoCell_Down()
        Try
            If Me.RangeSelected Is Nothing Then Exit Sub
            ' On the last mapped row the selection can't move further. The bar scrolls one step
            ' only if that row's frame runs past the bottom of Pic_Main.
            If Me.RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
                If Me.RangeSelected.Bottom < Pic_Main.Height Then Exit Sub
                If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then
                    Me.VScrollBar1.Value += 1
                End If
                Exit Sub
            End If

            SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, StartRow, False, True)
            If Me.RangeSelected.RowIndex < Me.LastRowIndex Then
                Me.RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) + 1)
            End If
            ' The first row below the view is the map entry ViewDataRowCount positions after
            ' StartRow. For example, with StartRow at map position 10 and ViewDataRowCount 20,
            ' reaching entry 30 scrolls one step. The length check keeps that lookup inside the
            ' map.
            If SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount < SheetView.VScrollMapLength AndAlso Me.RangeSelected.RowIndex >= SheetView.VScrollMap(SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount) Then

                Me.VScrollBar1.Value = Me.VScrollBar1.Value + 1
            Else
                Me.RangeSelected.Rectangle = GetRectangle(Me.RangeSelected)
                SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, StartRow, True, True)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridGiaVL.GotoCell_Down")
        End Try
    End Sub
    Private Sub GotoCell_FirstColumn()
        Try
            StartColumn = SheetView.HScrollMap(0)
            Me.RangeSelected.ColumnIndex = StartColumn
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn")
        End Try
    End Sub
    Private Sub GotoCell_LastColumn()
        Try
            ' As with GotoCell_LastRow, the view starts three map entries before the end, and the
            ' bar is set to StartColumn's map position. This needs at least three entries in the
            ' map.
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            Me.RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastColumn")
        End Try
    End Sub
    Friend Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    Friend Event RangeSelectionChanged As RangeSelectionChangedEventHandler
    Private Function GetRange(ByVal p As System.Drawing.Point, Optional ByVal Moving As Boolean = False) As MiraLio.WelroVan.Range
        Dim R As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
        ' CInt(Moving) passes -1 for True and 0 for False to the SheetView lookups. A negative row
        ' index leaves nhom empty and falls through to the column lookup.
        R.RowIndex = SheetView.GetRowIndexFromY(p.Y, CInt(Moving))
        Dim nhom As String = ""
        If R.RowIndex >= 0 Then nhom = CStr(DataRow(R.RowIndex)("Nhom"))
        ' A click on a title row selects the whole STT to GiaHT span instead of a single cell.
        If nhom = "TH" Then
            R.ColumnIndex = ColIndex_STT
            R.ColumnCount = ColIndex_GiaHT - ColIndex_STT + 1
            R.Rectangle = Me.GetRectangle(R)
        Else
            R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, CInt(Moving))
            R.Rectangle = Me.GetRectangle(R)
        End If
        Return R
    End Function
    Private Function GetRange(ByVal R1 As MiraLio.WelroVan.Range, ByVal R2 As MiraLio.WelroVan.Range) As MiraLio.WelroVan.Range
        ' An invalid range yields the other one unchanged. Otherwise the result is the bounding
        ' box: rows 5 to 6 at column 2 combined with row 8 at column 4 give Range(5, 2, 4, 3).
        If R1.RangeOK = False Then Return R2
        If R2.RangeOK = False Then Return R1
        Dim R1r As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim R2r As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim R1c As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim R2c As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
        Dim Result As New MiraLio.WelroVan.Range(R1r, R1c, R2r - R1r + 1, R2c - R1c + 1)
        Result.Rectangle = Me.GetRectangle(Result)
        Return Result
    End Function
    Private Function GetRectangle(ByVal Range As MiraLio.WelroVan.Range) As System.Drawing.Rectangle
        ' Return Nothing on a structure gives an empty Rectangle at the origin, not a null.
        If Range Is Nothing Then Return Nothing
        If Range.RangeOK = False Then Return Nothing
        ' The left edge comes from the first column and the right edge from the last column of the
        ' range; top and bottom are found the same way from its rows.
        Dim Left As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim Right As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim Top As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim Bottom As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New System.Drawing.Rectangle(Left, Top, Right - Left, Bottom - Top)
    End Function

    ''' <summary>
    ''' Negative indexes are ignored. The selection is always replaced by a new 1x1 range, and
    ''' ReDraw False lets callers batch several moves before one Draw.
    ''' </summary>
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            Me.RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            Me.RangeSelected.Rectangle = SheetView.GetRectangle(Me.RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridGiaVL.GotoCell")
        End Try
    End Sub
    ''' <summary>
    ''' Used by GotoCell_Down as the number of data rows that fit in the view.
    ''' </summary>
    Public Property ViewDataRowCount As Integer
    Private Sub Draw_TieuDeBang(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
        ' Title rows are drawn only while the view is scrolled to the top or while titles are
        ' fixed.
        If StartRow <= 2 Or CoDinhTieuDe Then
            'draw Tieu de bang
            Dim bRows() As DataRow
            If CoDinhTieuDe Then
                bRows = _Data.Select("(Nhom='TH')", "RowIndex")
            Else
                bRows = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='TH')", "RowIndex")
            End If
            Dim tWidth = 0
            ' Title text spans the sum of all column widths, so it is not clipped to a single
            ' cell.
            For i = 0 To ColWidths.Length - 1
                tWidth += Me.ColWidths(i)
            Next
            ' L0 is where column 0 would start after subtracting the widths scrolled off to the
            ' left, so it can be negative and the title scrolls horizontally with the grid.
            Dim L0 As Integer = Me.RowHeaderWidth
            If StartColumn > 0 Then
                For i = 0 To StartColumn - 1
                    L0 -= Me.ColWidths(i)
                Next
            End If
            Dim rIndex As Integer, H As Integer, S As String
            Dim ER As MiraLio.WelroVan.Range
            For i = 0 To bRows.Length - 1
                Dim R = bRows(i)
                rIndex = R("RowIndex") : H = R("Height")
                S = R("STT")
                ER = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                ' The STT cell stores a serialized cell; FromStr restores its text, font and
                ' string format, and these drive both the measurement and the drawing.
                ER.FromStr(1, 1, S)
                S = ER.Value
                If S <> "" Then
                    ' When there is text, the measured wrapped height replaces the stored Height,
                    ' with minimums of 26 px for row 0 and 20 px for rows 1 and 2. A row with
                    ' empty text keeps its stored Height.
                    H = gr.MeasureString(S, ER.Font, New System.Drawing.SizeF(tWidth - 3, 100), ER.StringFormat).Height
                    If rIndex = 0 Then
                        If H < 26 Then H = 26
                    ElseIf rIndex = 1 Then
                        If H < 20 Then H = 20 'khong hieu sao height dong nay sau khi submit xong, bi giam di 1
                    ElseIf rIndex = 2 Then
                        If H < 20 Then H = 20
                    End If

                    Dim r1 As New System.Drawing.Rectangle(L0 + 3, T + 1, tWidth - 3, H - 2)
                    gr.DrawString(S, ER.Font, Brushes.Black, r1, ER.StringFormat)
                End If
                Dim rc As New System.Drawing.Rectangle(L0, T, tWidth, H)
                rc = New System.Drawing.Rectangle(-2, T, RowHeaderWidth + 4, H)
                ' The row header shows a 1-based number, so row index 0 is labelled 1.
                gr.DrawString(rIndex + 1, MiraLio.mFonts.HeaderFont, Brushes.Black, rc, MiraLio.mStringFormats.StrFormatBottomCenter)

                ' The row's band at T is recorded in SheetView before T moves on, so later lookups
                ' see where this title row was drawn.
                SheetView.RowAdd(rIndex, New Rectangle(0, T, RowHeaderWidth, H))

                SheetView.ReDrawRowHeaderCell(gr, rIndex, T, RowHeaderWidth, H)
                T += H
                gr.DrawLine(Me.HeaderGridPen, 1, T, Me.RowHeaderWidth - 1, T)
            Next
            bRows = Nothing
        End If
    End Sub
    Private Sub Draw_TieuDeCot(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
        ' The caption row is row 3, so it stays visible until the view starts below it, or always
        ' when titles are fixed. With no 'CH' row nothing is drawn and T is unchanged.
        If StartRow <= 3 Or CoDinhTieuDe Then
            Dim bRows() As System.Data.DataRow = _Data.Select("Nhom='CH'", "RowIndex")
            If bRows Is Nothing OrElse bRows.Length = 0 Then Exit Sub
            Dim r As MiraLio.WelroVan.Range = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            Dim H0 As Integer
            Dim R0 = bRows(0)
            H0 = R0("Height")
            Dim H1 As Integer = 0, S As String
            ' First pass: the row height becomes the tallest wrapped caption among columns wider
            ' than 2 px. The stored Height read above is replaced by this value.
            For i = 0 To ColIndex_LVL
                If ColWidths(i) > 2 Then
                    r = New MiraLio.WelroVan.Range(1, 1, _
                    BrameNix.Converts.ToStr(R0(i), ""))
                    S = r.Value
                    If S <> "" Then
                        H0 = gr.MeasureString(S, MiraLio.mFonts.TieuDeCotFont, New System.Drawing.SizeF(Me.ColWidths(i), 100), MiraLio.mStringFormats.StrFormatMiddleCenter).Height
                        If H0 > H1 Then H1 = H0
                    End If
                End If
            Next
            H0 = H1
            ' Captions that are all empty still get DefaultRowHeight, so the row never collapses
            ' to zero.
            If H0 < Me.DefaultRowHeight Then H0 = Me.DefaultRowHeight

            Dim L As System.Drawing.Rectangle
            Dim L0 As Integer = Me.RowHeaderWidth
            ' Second pass: columns from StartColumn to ColIndex_MoreInfo with a positive width are
            ' painted left to right. Each fills its cell, centers its caption and draws its right
            ' border, and L0 advances by the width.
            For i = 0 To ColIndex_MoreInfo
                If i >= Me.StartColumn AndAlso ColWidths(i) > 0 Then

                    S = BrameNix.Converts.ToStr(R0(i), "")
                    r.FromStr(1, 1, S)
                    S = r.Value

                    L = New System.Drawing.Rectangle(L0, T + 1, Me.ColWidths(i), H0 - 1)
                    gr.FillRectangle(ColumnTitleBGBrush, New Rectangle(L0 + 1, T + 1, ColWidths(i) - 1, H0 - 1))

                    gr.DrawString(S, MiraLio.mFonts.TieuDeCotFont, Brushes.Black, L, MiraLio.mStringFormats.StrFormatMiddleCenter)

                    L = New System.Drawing.Rectangle(L0, T, Me.ColWidths(i), H0)
                    gr.DrawLine(Pens.Black, L.Right, L.Top, L.Right, L.Bottom)

                    L0 += L.Width
                End If
            Next
            SheetView.RowAdd(3, New Rectangle(0, T, RowHeaderWidth, H0))
            SheetView.ReDrawRowHeaderCell(gr, 3, T, RowHeaderWidth, H0)

            ' Top and bottom rules run from the left of the State column to where the last painted
            ' column ended.
            gr.DrawLine(Pens.Black, SheetView.ColLeft(ColIndex_State, -1), L.Top, L0, L.Top)
            gr.DrawLine(Pens.Black, SheetView.ColLeft(ColIndex_State, -1), L.Bottom, L0, L.Bottom)
            R0 = Nothing
            ' The strip from the top of the picture down to ColumnHeaderHeight is filled and
            ' outlined last, so it covers anything drawn there earlier.
            L = New System.Drawing.Rectangle(0, 0, Me.PicSize.Width, Me.ColumnHeaderHeight)
            gr.FillRectangle(ColumnTitleBGBrush, L)
            gr.DrawRectangle(Me.HeaderGridPen, L)

            ' T moves below the caption row so the caller continues drawing data rows from there.
            T += H0
            bRows = Nothing : r = Nothing
        End If
    End Sub
End Class
