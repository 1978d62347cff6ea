' Paints two areas of a sheet onto a Graphics surface: a group of "LU" rows that show a label
' beside a total, and a two-row column header whose cells can span several columns or both rows.
' Both methods read rows from _Data, filtered by the Nhom group and by RowIndex >= StartRow and
' sorted by RowIndex. They draw at the running vertical offset T, which is passed ByRef and
' advanced by each drawn row's height, so the sections stack when a caller passes the same T
' through. Each drawn row's rectangle is registered with SheetView.RowAdd and its header cell is
' redrawn.
Imports MiraLio, VeltaRa
Imports MiraLio.Interfaces
Imports MiraLio.PrintObject.Cores
Imports RenreDex.PrintObject

Imports SpreadsheetGear
Namespace CuocTC

    Partial Public Class cCuocTC442
        Inherits CuocOto.cCuocOtoSheet
        Implements MiraLio.Interfaces.iSoltaVex

        Friend Overrides Sub Draw_LU(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
            ' Nothing is drawn and T is left unchanged once the view starts below row 5.
            If StartRow <= 5 Then

                Dim mColHeigh As Integer, mText As String
                Dim R As Rectangle, T0 As Integer, ItemWidth As Integer
                Dim mRowIdx As Integer

                'Draw LU

                Dim drs() As DataRow = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='LU')", "RowIndex")
                Dim N As Integer = drs.Length - 1
                For iRow As Integer = 0 To N
                    Dim Dr As DataRow = drs(iRow)
                    mRowIdx = CInt(Dr("RowIndex"))
                    mColHeigh = CInt(Dr("Height"))
                    ' Row 3 is hidden when CoTinhChiPhiBocDo is off. The height of -1 skips all
                    ' drawing and keeps T from advancing.
                    If mRowIdx = 3 AndAlso Not CoTinhChiPhiBocDo Then mColHeigh = -1
                    If mColHeigh >= 0 Then
                        ' The stored Height only decides whether the row is visible. Every visible
                        ' row is drawn at DefaultRowHeight.
                        mColHeigh = DefaultRowHeight
                        mText = BrameNix.Converts.ToStr(Dr("ChiPhiKhac"), "")
                        If mText <> "" Then
                            ' Measured width plus 8 px padding. For example, a label measuring
                            ' 92.4 px gives 100 after conversion to Integer.
                            ItemWidth = gr.MeasureString(mText, mFonts.CellFont, New SizeF(500, 30)).Width + 8
                            ' Right-aligns the label so that it ends exactly where the TongCuoc
                            ' column begins.
                            T0 = SheetView.ColLeft(ColIndex_TongCuoc, -1) - ItemWidth
                            R = New Rectangle(T0 + 3, T + 1, ItemWidth - 3, mColHeigh - 2)
                            gr.DrawString(mText, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                            R = New Rectangle(T0, T, ItemWidth, mColHeigh)

                            ' The row number is drawn in the header only for rows that have a
                            ' label.
                            R = New Rectangle(-2, T, RowHeaderWidth + 4, mColHeigh)
                            gr.DrawString(CStr(mRowIdx + 1), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
                        End If
                        'Draw Cell
                        T0 = SheetView.ColLeft(ColIndex_TongCuoc, -1)
                        ' Text box for the value, one pixel inside the cell's top edge.
                        R = New Rectangle(T0, T + 1, ColWidth(ColIndex_TongCuoc), mColHeigh - 1)
                        mText = BrameNix.Converts.ToStr(Dr("TongCuoc"), "")
                        Select Case mRowIdx
                            Case 3 '2.1 Chi phí bốc dỡ cho tuyến ngắn hoặc dưới 1000m 
                                ' A value that is empty, unparsable or not positive converts to 0
                                ' or less and gets the error background.
                                If BrameNix.Converts.ToDbl(mText, 0) <= 0 Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(T0 + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, mColHeigh - 3))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(T0 + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, mColHeigh - 3))
                                End If
                                gr.DrawRectangle(Pens.Black, New Rectangle(T0, T, ColWidth(ColIndex_TongCuoc), mColHeigh - 3))
                                ' Shown as a number with no decimals.
                                mText = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(mText, 0), 0, False, True)
                                If mText <> "" Then gr.DrawString(mText, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)

                            Case 4 'Cúới
                                If BrameNix.Converts.ToDbl(mText, 0) <= 0 Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(T0 + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, mColHeigh - 3))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(T0 + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, mColHeigh - 3))
                                End If
                                gr.DrawRectangle(Pens.Black, New Rectangle(T0, T, ColWidth(ColIndex_TongCuoc), mColHeigh - 3))
                                ' A fraction is turned into a percentage, for example 0.15 becomes
                                ' "15%". Passing it through Decimal keeps binary rounding noise
                                ' such as 15.000000000000002 out of the text. Text that already
                                ' ends in "%" is shown as it is.
                                If Not mText.EndsWith("%") Then mText = CDbl(100 * CDec(BrameNix.Converts.ToDbl(mText, 0))) & "%"
                                If mText <> "" Then gr.DrawString(mText, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)

                            Case 5 'Cộng chung
                                If BrameNix.Converts.ToDbl(mText, 0) <= 0 Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(T0 + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, mColHeigh - 3))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(T0 + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, mColHeigh - 3))
                                End If
                                gr.DrawRectangle(Pens.Black, New Rectangle(T0, T, ColWidth(ColIndex_TongCuoc), mColHeigh - 3))
                                mText = CStr(BrameNix.Converts.ToDbl(mText, 0))
                                ' The dot in the number text is swapped for AppMain.Derchar.
                                mText = mText.Replace(".", AppMain.Derchar)
                                If mText <> "" Then
                                    gr.DrawString(mText, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                                End If

                        End Select
                    End If
                    ' The row is registered even when hidden, with a height of -1. Rows other than
                    ' 3, 4 and 5 still get a label but no value cell.
                    SheetView.RowAdd(mRowIdx, New Rectangle(0, T, RowHeaderWidth, mColHeigh))
                    SheetView.ReDrawRowHeaderCell(gr, mRowIdx, T, RowHeaderWidth, mColHeigh)
                    If mColHeigh > 0 Then
                        T += mColHeigh
                    End If

                    ' Grid line under the row header at the new bottom edge.
                    gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Draws a header of exactly two "CH" rows in two passes. The first pass measures both
        ''' rows' wrapped text heights. The second pass draws each row and advances T by those
        ''' heights.
        ''' </summary>
        Friend Overrides Sub Draw_TieuDeCot(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
            If StartRow <= 7 Then 'Draw Column title'
                Dim mText As String
                Dim mRowIdx As Integer
                Dim R As Rectangle
                Dim X0 As Integer

                'Lien data lai
                Dim drs() As DataRow = _Data.Select("(Nhom='CH')AND(RowIndex>=" & StartRow & ")", "RowIndex")
                ' With no header rows from StartRow onward, the method returns and leaves T
                ' unchanged.
                If drs Is Nothing OrElse drs.Length = 0 Then Exit Sub
                'Xac dinh chieu cao 2 dong tieu de
                Dim Row0Height As Integer = 0
                ' Any row count other than two draws nothing and leaves T unchanged.
                If drs.Length = 2 Then
                    Dim orgH, co_Height As Integer, bW As Integer
                    orgH = DefaultRowHeight

                    ' Row 0's height is the tallest wrapped text among its cells that carry a span
                    ' count, never less than DefaultRowHeight.
                    For iCol As Integer = ColIndex_State To ColIndex_TongCuoc
                        mText = CStr(drs(0).Item(iCol))
                        If mText <> "" AndAlso mText <> "Hide" Then
                            ' A cell holds the caption, optionally followed by sp_iCell and the
                            ' number of columns it spans.
                            Dim ColTexts() As String = Split(mText, BrameNix.ConstDefinition.sp_iCell)
                            If ColTexts.Length > 1 Then
                                bW = ColWidth(iCol)
                                ' The width is summed across the spanned columns. For example, a
                                ' span of 3 over widths 60, 40 and 50 measures the text in 150 px.
                                If BrameNix.Converts.ToInt(ColTexts(1), 0) > 1 Then
                                    For n1 As Integer = 1 To BrameNix.Converts.ToInt(ColTexts(1), 0) - 1
                                        bW += ColWidth(iCol + n1)
                                    Next
                                End If
                                mText = ColTexts(0)
                                ' Columns of 8 px or narrower are not measured, because text
                                ' wrapped that narrow would inflate the height.
                                If bW > 8 Then
                                    co_Height = gr.MeasureString(mText, mFonts.TieuDeCotFont, New SizeF(bW, 500)).Height
                                    orgH = Math.Max(orgH, co_Height)
                                End If
                            End If
                        End If
                    Next
                    ' In row 1, every non-empty caption is measured, whether or not it has a span
                    ' count.
                    Dim orgH1 As Integer = DefaultRowHeight
                    For iCol As Integer = ColIndex_State To ColIndex_TongCuoc
                        mText = CStr(drs(1).Item(iCol))
                        If mText <> "" AndAlso mText <> "Hide" Then
                            Dim ColTexts() As String = Split(mText, BrameNix.ConstDefinition.sp_iCell)
                            mText = ColTexts(0)
                            If mText <> "" Then
                                bW = ColWidth(iCol)
                                If ColTexts.Length > 1 AndAlso BrameNix.Converts.ToInt(ColTexts(1), 0) > 1 Then
                                    For n1 As Integer = 1 To BrameNix.Converts.ToInt(ColTexts(1), 0) - 1
                                        bW += ColWidth(iCol + n1)
                                    Next
                                End If
                                If bW > 8 Then
                                    co_Height = gr.MeasureString(mText, mFonts.TieuDeCotFont, New SizeF(bW, 500)).Height
                                    orgH1 = Math.Max(orgH1, co_Height)
                                End If
                            End If
                        End If
                    Next

                    ' The drawing start is shifted left by the widths of the columns scrolled off
                    ' to the left. For example, RowHeaderWidth 40 with two hidden columns of 30
                    ' and 20 gives W0 = -10.
                    Dim W0 As Integer = RowHeaderWidth
                    For n1 As Integer = 0 To StartColumn - 1
                        W0 -= ColWidth(n1)
                    Next

                    'Draw tieu de cot
                    mRowIdx = CInt(drs(0).Item("RowIndex"))
                    X0 = W0
                    For iCol As Integer = ColIndex_State To ColIndex_TongCuoc
                        mText = CStr(drs(0).Item(iCol))
                        bW = ColWidth(iCol)
                        If mText <> "" And mText <> "Hide" Then
                            'Chia doi moi o
                            Dim ColTexts() As String = Split(mText, BrameNix.ConstDefinition.sp_iCell)
                            mText = ColTexts(0)
                            ' A caption without a span count fills the height of both header rows.
                            ' A spanned caption fills row 0 only but widens across its columns. An
                            ' empty cell keeps the Row0Height left by the previous column.
                            If ColTexts.Length = 1 Then
                                Row0Height = orgH + orgH1
                            Else
                                Row0Height = orgH
                                If BrameNix.Converts.ToInt(ColTexts(1), 0) > 1 Then
                                    For n1 As Integer = 1 To BrameNix.Converts.ToInt(ColTexts(1), 0) - 1
                                        bW += ColWidth(iCol + n1)
                                    Next
                                End If
                            End If
                        End If
                        ' A "Hide" cell draws nothing and adds no width, so columns covered by an
                        ' earlier span are not drawn twice. X0 moves once by the whole spanned
                        ' width.
                        If mText <> "Hide" AndAlso bW > 1 Then
                            R = New Rectangle(X0, T + 1, bW, Row0Height - 1)
                            gr.FillRectangle(ColumnTitleBGBrush, New Rectangle(X0 + 1, T + 1, bW - 1, Row0Height - 1))
                            gr.DrawString(mText, mFonts.TieuDeCotFont, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)

                            R = New Rectangle(X0, T, bW, Row0Height)
                            gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                            X0 += R.Width
                        End If
                    Next
                    R = New Rectangle(X0, T, bW, orgH)
                    ' Row 0 is registered and T is advanced by orgH alone, even when some cells
                    ' were drawn through row 1 as well.
                    Me.SheetView.RowAdd(mRowIdx, New Rectangle(0, T, RowHeaderWidth, orgH))
                    SheetView.ReDrawRowHeaderCell(gr, mRowIdx, T, RowHeaderWidth, orgH)
                    ' Top border across all drawn columns.
                    gr.DrawLine(Pens.Black, SheetView.ColLeft(ColIndex_State, -1), R.Top, X0, R.Top)
                    T += orgH

                    'Draw for row 2
                    mRowIdx = CInt(drs(1).Item("RowIndex"))
                    X0 = W0
                    ' Every row 1 cell uses the row's single measured height.
                    Row0Height = orgH1
                    For iCol As Integer = ColIndex_State To ColIndex_TongCuoc
                        mText = CStr(drs(1).Item(iCol))
                        bW = ColWidth(iCol)
                        ' Zero-width columns are skipped without moving X0.
                        If bW > 1 Then
                            If mText <> "" And mText <> "Hide" Then
                                'Chia doi moi o
                                Dim ColTexts() As String = Split(mText, BrameNix.ConstDefinition.sp_iCell)
                                mText = ColTexts(0)
                                ' Here the cell is drawn at its own column width. The span count
                                ' only affected the measurement.
                                R = New Rectangle(X0, T + 1, bW, Row0Height - 1)
                                gr.FillRectangle(ColumnTitleBGBrush, New Rectangle(X0 + 1, T + 1, bW - 1, Row0Height - 1))
                                gr.DrawString(mText, mFonts.TieuDeCotFont, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                            End If

                            R = New Rectangle(X0, T, bW, Row0Height)
                            ' A "Hide" cell in row 1 gets no borders but still advances X0. This
                            ' leaves open space under a row 0 caption that fills both rows.
                            If mText <> "Hide" Then
                                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                                gr.DrawLine(Pens.Black, R.Left, R.Top, R.Right, R.Top)
                            End If
                            X0 += R.Width
                        End If
                    Next
                    R = New Rectangle(X0, T, bW, Row0Height)
                    Me.SheetView.RowAdd(mRowIdx, New Rectangle(0, T, RowHeaderWidth, Row0Height))
                    SheetView.ReDrawRowHeaderCell(gr, mRowIdx, T, RowHeaderWidth, Row0Height)
                    ' Bottom border closing the header, drawn at T plus the row 1 height.
                    gr.DrawLine(Pens.Black, SheetView.ColLeft(ColIndex_State, -1), R.Bottom, X0, R.Bottom)
                    T += orgH1

                End If
            End If
        End Sub

    End Class
End Namespace
