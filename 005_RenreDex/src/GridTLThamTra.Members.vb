Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix

''' <summary>
''' Written for the build: the members the review sheet's files call but that stand in none of them
''' (event types, the row indexer, the header heights, the drawing of the header and data rows, the
''' context-menu handlers).
''' </summary>
Partial Class GridTLThamTra
    Inherits System.Windows.Forms.UserControl

    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Friend Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RangeSeleted As Range)

    ''' <summary>Heights of the header rows: title (0), project (1), item (2), column titles (3, 4).</summary>
    Friend RowHeights() As Integer = {26, 20, 20, 20, 20}

    ''' <summary>
    ''' Default property, so Me(i) returns the DataRow for grid row i by forwarding to
    ''' DataRow(RowIndex); Draw_TieuDeBang reads title rows 0 to 2 this way.
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal RowIndex As Integer) As DataRow
        Get
            Return DataRow(RowIndex)
        End Get
    End Property

    ''' <summary>The cell of DR in column ColIndex as the Range its encoded text holds.</summary>
    Private Function CellRange(ByVal DR As DataRow, ByVal RowIndex As Integer, ByVal ColIndex As Integer) As Range
        ' Starts as an empty range at (-1, -1). When DR is Nothing it is returned unparsed,
        ' carrying only the fallback font set below.
        Dim R As New Range(-1, -1, 0, 0)
        If DR IsNot Nothing Then R.FromStr(RowIndex, ColIndex, Converts.ToStr(DR(ColIndex), ""))
        ' The fallback font ensures Draw and MeasureString always have a font, even when the
        ' encoded text names none.
        If R.Font Is Nothing Then R.Font = mFonts.CellFont
        Return R
    End Function

    ''' <summary>
    ''' Sums the widths of columns c1 to c2 but starts no earlier than StartColumn, so scrolled-off
    ''' columns count as 0. Example: StartColumn 3, c1 1, c2 5 sums columns 3, 4 and 5. If c2 is
    ''' left of StartColumn, the loop does not run and 0 is returned.
    ''' </summary>
    Private Function ColumnWidth(ByVal c1 As Integer, ByVal c2 As Integer) As Integer
        Dim w As Integer = 0
        For i As Integer = Math.Max(c1, StartColumn) To c2
            w += ColWidths(i)
        Next
        Return w
    End Function

    ''' <summary>The grey strips of the column letters and of the row numbers.</summary>
    Private Sub DrawHeaders()
        ' The brush is disposed as soon as both header strips are filled.
        Dim HeaderBrush As New SolidBrush(Color.FromArgb(239, 235, 222))
        gr.FillRectangle(HeaderBrush, 0, 0, PicSize.Width, ColumnHeaderHeight)
        gr.FillRectangle(HeaderBrush, 0, 0, RowHeaderWidth, PicSize.Height)
        HeaderBrush.Dispose()
        gr.DrawLine(HeaderGridPen, 0, ColumnHeaderHeight, PicSize.Width, ColumnHeaderHeight)
        gr.DrawLine(HeaderGridPen, RowHeaderWidth, 0, RowHeaderWidth, PicSize.Height)
        ' The current widths and scroll position go to SheetView after the strips are drawn.
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
    End Sub

    ''' <summary>
    ''' Draws the 1-based row number in the header strip. It then registers row RowIndex with
    ''' SheetView as the full-width band right of that strip.
    ''' </summary>
    Private Sub DrawRowNumber(ByRef gr As Graphics, ByVal RowIndex As Integer, ByVal Top As Integer, ByVal Height As Integer)
        Dim r As New Rectangle(0, Top, RowHeaderWidth, Height)
        gr.DrawRectangle(HeaderGridPen, r)
        gr.DrawString(CStr(RowIndex + 1), HeaderFont, Brushes.Black, r, mStringFormats.StrFormatMiddleCenter)
        SheetView.RowAdd(RowIndex, New Rectangle(RowHeaderWidth, Top, PicSize.Width, Height))
    End Sub

    ''' <summary>Rows 0 to 2: the titles (the text in column TenCV of those rows), across STT..HSM.</summary>
    Private Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
        Dim fonts() As Font = {mFonts.TieuDeBangFont, mFonts.TenCongTrinhFont, mFonts.TenHMFont}
        ' The State column is skipped only while it is on screen; once scrolled past, the titles
        ' start right at the row header.
        Dim L As Integer = RowHeaderWidth + If(StartColumn <= ColIndex_State, ColWidths(ColIndex_State), 0)
        Dim W As Integer = ColumnWidth(ColIndex_STT, ColIndex_HSM)
        For i As Integer = 0 To 2
            Dim r As Range = CellRange(Me(i), i, ColIndex_TenCV)
            r.Font = fonts(i)
            ' Row 0 (the table title) is centred; the project and item rows are left-aligned.
            r.StringFormat = If(i = 0, mStringFormats.StrFormatMiddleCenter, mStringFormats.StrFormatMiddleLeft)
            r.Rectangle = New Rectangle(L, T, W, RowHeights(i))
            r.Draw(gr, False)
            DrawRowNumber(gr, i, T, RowHeights(i))
            T += RowHeights(i)
        Next
    End Sub

    ''' <summary>Rows 3 and 4: the column titles; the unit prices (DGVL..DGM) under one caption in row 3.</summary>
    Private Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
        ' Titles is indexed by column index, so its order must follow the ColIndex constants. Its
        ' 24 entries cover indexes 0 to 23.
        Dim Titles() As String = {"", "STT", "Mã hiệu", "Tên công việc", "Đơn vị", "Tên CK", "Số CK", "Dài", "Rộng", "Cao", "HS phụ", "KL phụ", "Khối lượng",
                                  "Vật liệu", "VL phụ", "Nhân công", "Máy", "Vật liệu", "VL phụ", "Nhân công", "Máy", "VL", "NC", "M"}
        Dim H3 As Integer = RowHeights(3), H4 As Integer = RowHeights(4)
        Dim L As Integer = RowHeaderWidth
        For i As Integer = StartColumn To ColWidths.Length - 1
            If ColWidths(i) > 0 Then
                Dim rc As Rectangle
                ' Columns up to KL and after DGM span both header rows. DGVL to DGM take only row
                ' 4, leaving row 3 for the shared caption below.
                If i <= ColIndex_KL OrElse i > ColIndex_DGM Then
                    rc = New Rectangle(L, T, ColWidths(i), H3 + H4)
                Else
                    rc = New Rectangle(L, T + H3, ColWidths(i), H4)
                End If
                gr.FillRectangle(Brushes.WhiteSmoke, rc)
                gr.DrawRectangle(Pens.Black, rc)
                gr.DrawString(Titles(i), mFonts.TieuDeCotFont, Brushes.Black, rc, mStringFormats.StrFormatMiddleCenter)
            End If
            ' L advances for hidden columns too, but by their width of 0.
            L += ColWidths(i)
        Next
        ' The caption starts where DGVL starts. If some price columns are scrolled off,
        ' ColumnWidth counts only the visible ones, so the caption shrinks to what is shown.
        Dim gL As Integer = RowHeaderWidth + ColumnWidth(StartColumn, ColIndex_DGVL - 1)
        Dim gW As Integer = ColumnWidth(ColIndex_DGVL, ColIndex_DGM)
        ' gW is 0 when every price column is hidden or scrolled past, and then no caption is
        ' drawn.
        If gW > 0 Then
            Dim rg As New Rectangle(gL, T, gW, H3)
            gr.FillRectangle(Brushes.WhiteSmoke, rg)
            gr.DrawRectangle(Pens.Black, rg)
            gr.DrawString("Đơn giá", mFonts.TieuDeCotFont, Brushes.Black, rg, mStringFormats.StrFormatMiddleCenter)
        End If
        ' Header rows 3 and 4 get separate row numbers, even though most header cells span both.
        DrawRowNumber(gr, 3, T, H3)
        DrawRowNumber(gr, 4, T + H3, H4)
        T += H3 + H4
    End Sub

    ''' <summary>
    ''' One data row at T: each shown column's cell with the colour the review gave it; the row
    ''' grows to the height its longest text needs. T moves to the row's bottom.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
        ' The grid row comes from the row's own RowIndex field, with 0 as the default.
        Dim RowIndex As Integer = Converts.ToInt(DR("RowIndex"), 0)
        Dim cells As New List(Of Range)
        Dim H As Integer = DefaultRowHeight
        Dim L As Integer = RowHeaderWidth
        ' First pass: build each visible cell and find the tallest wrapped text. The cells are
        ' drawn only in the second loop, once H is final for all of them.
        For i As Integer = StartColumn To ColWidths.Length - 1
            If ColWidths(i) > 0 Then
                Dim r As Range = CellRange(DR, RowIndex, i)
                ' Names, work codes and CK names are left-aligned; STT, unit and state are
                ' centred; all other columns, the numbers, are right-aligned.
                r.StringFormat = If(i = ColIndex_TenCV OrElse i = ColIndex_MSCV OrElse i = ColIndex_TenCK, mStringFormats.StrFormatMiddleLeft,
                                    If(i = ColIndex_STT OrElse i = ColIndex_DVTinh OrElse i = ColIndex_State, mStringFormats.StrFormatMiddleCenter, mStringFormats.StrFormatMiddleRight))
                If r.Value IsNot Nothing AndAlso CStr(r.Value) <> "" Then
                    ' The text wraps at the column width, and 4 px is added as padding. Example: a
                    ' name that measures 31.6 px becomes CInt 32 + 4 = 36, which beats the default
                    ' height.
                    H = Math.Max(H, CInt(gr.MeasureString(CStr(r.Value), r.Font, ColWidths(i)).Height) + 4)
                End If
                ' A height of 0 is a placeholder; the second loop sets the real height H.
                r.Rectangle = New Rectangle(L, T, ColWidths(i), 0)
                cells.Add(r)
            End If
            L += ColWidths(i)
        Next
        For Each r As Range In cells
            r.Rectangle = New Rectangle(r.Rectangle.Left, T, r.Rectangle.Width, H)
            ' Only a visible colour other than white is filled, so plain cells keep the control's
            ' background.
            If r.BackColor.A > 0 AndAlso r.BackColor <> Color.White Then
                Using CellBrush As New SolidBrush(r.BackColor)
                    gr.FillRectangle(CellBrush, r.Rectangle)
                End Using
            End If
            r.Draw(gr, False)
            gr.DrawRectangle(Pens.Silver, r.Rectangle)
        Next
        ' The row number is drawn after H is known, so it matches the height of the cells.
        DrawRowNumber(gr, RowIndex, T, H)
        T += H
    End Sub

    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        ' A right click on the state column opens CMS_State instead (Pic_Main_MouseDown).
        If CMS_Grid_Opening_Cancel Then
            ' The flag blocks this one opening only and is cleared here, so the next right click
            ' opens the menu normally.
            e.Cancel = True
            CMS_Grid_Opening_Cancel = False
            Return
        End If
        ' Rows 0 to 4 are the title and column-header rows. Editing commands need a selection that
        ' starts at row 5 or lower.
        Dim HasRange As Boolean = RangeSelected IsNot Nothing AndAlso RangeSelected.RowIndex >= 5
        mnu_Cut.Enabled = HasRange
        mnu_Copy.Enabled = HasRange
        mnu_Paste.Enabled = HasRange AndAlso Clipboard.ContainsText
        mnu_RowInsert.Enabled = HasRange
        mnu_RowRemove.Enabled = HasRange
    End Sub

    Private Sub mnu_Cut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Cut.Click
        Cut()
        ' Cut changes the cells, so the grid is redrawn. Copy changes nothing and needs no redraw.
        Draw()
    End Sub

    Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Copy.Click
        Copy()
    End Sub

    Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Paste.Click
        Paste()
        ' The scroll bar is rebuilt before redrawing, as in the row-removal handler.
        InitScrollBar(-1)
        Draw()
    End Sub

    Private Sub mnu_RowInsert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_RowInsert.Click
        RowInsert(False)
    End Sub

    Private Sub mnu_RowRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_RowRemove.Click
        ' The same row-5 rule used to enable the menu item is checked again before anything is
        ' removed.
        If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < 5 Then Return
        ' Removes RowCount rows, starting at the first row of the selection.
        RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)
        InitScrollBar(-1)
        Draw()
    End Sub
End Class
