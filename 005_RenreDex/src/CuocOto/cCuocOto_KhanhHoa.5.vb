' Handles the CoTinhChiPhiBocDo checkbox and paints two fixed blocks of the sheet: the 'LU' rows
' and the two-row column title block marked 'CH'. The checkbox handler stores the option in
' CoTinhChiPhiBocDo and _Infos, widens or collapses three columns, sets row 3's Height and then
' asks for a repaint. Draw_LU reads the same flag, so row 3 disappears while the option is off.
' Both draw methods read rows from the shared _Data table starting at StartRow, register each
' drawn row with SheetView, and advance T by reference so the caller keeps drawing below them.
Imports MiraLio
Imports MiraLio.Interfaces
Imports MiraLio.WelroVan
Imports MiraLio.SoltaVexs
Imports BrameNix

Namespace CuocOto
Partial Public Class cCuocOto_KhanhHoa
    Inherits cCuocOtoSheet
    Implements iSoltaVex

    Private Sub chk_TinhCPBocDo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_TinhCPBocDo.CheckedChanged
        ' Changes made while the sheet is still loading or starting up, or before data exists, are
        ' ignored, so they do not resize columns.
        If MeLoadOK AndAlso StartUpOK AndAlso (Me._Data IsNot Nothing) Then
            Try
                CoTinhChiPhiBocDo = chk_TinhCPBocDo.Checked
                Me._Infos("CoTinhChiPhiBocDo") = CoTinhChiPhiBocDo

                ' When the option is on, the three columns get widths of 75, 60 and 55 and row 3's
                ' Height becomes 0. When it is off, the columns collapse to width 0 and the Height
                ' becomes -1, which Draw_LU treats as a hidden row.
                If CoTinhChiPhiBocDo Then
                    Me.ColWidths(ColIndex_DMNCBocDo) = 75
                    Me.ColWidths(ColIndex_CuocNangHa) = 60
                    Me.ColWidths(ColIndex_ThanhTienBocDo) = 55
                    Me.DataRow(3)("Height") = 0
                Else
                    Me.ColWidths(ColIndex_DMNCBocDo) = 0
                    Me.ColWidths(ColIndex_CuocNangHa) = 0
                    Me.ColWidths(ColIndex_ThanhTienBocDo) = 0
                    Me.DataRow(3)("Height") = -1
                End If

                ' The scroll map is rebuilt before the repaint because column widths and row
                ' visibility have just changed.
                Me.RefreshScrollMap()
                Me.RefreshMe()
            Catch ex As Exception
                ' Exceptions are reported and swallowed, so the checkbox event never propagates an
                ' error.
                mEEr.Report(ex, "chk_TinhCPBocDo_CheckedChanged")
            End Try
        End If
    End Sub




    Friend Overrides Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
        '=========================================================================================
        If StartRow > 5 Then Exit Sub
        '=========================================================================================
        Dim RH As Integer
        Dim h As Integer
        Dim HD As DataRow
        Dim RIX As Integer
        Dim txt As String
        Dim X1 As Integer
        Dim R As Rectangle
        ' The filter string is built from StartRow and sorted by RowIndex, so rows are drawn top
        ' to bottom from the first visible one.
        For Each HD In _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='LU')", "RowIndex")
            RIX = Converts.ToInt(HD("RowIndex"))
            h = Converts.ToInt(HD("Height"))
            ' Row 3 is hidden whenever the option is off, whatever Height is stored in the table.
            If RIX = 3 AndAlso CoTinhChiPhiBocDo = False Then h = -1

            ' Any Height of 0 or more is drawn at DefaultRowHeight; the stored value only decides
            ' whether the row shows. For example, the Height of 0 set by the checkbox handler
            ' still yields a full-height row.
            If h >= 0 Then
                h = DefaultRowHeight
                'tinhs ChiPhi khac
                txt = Converts.ToStr(HD("ChiPhiKhac"))
                If txt <> "" Then
                    ' The label width is the measured text width plus 8 pixels of padding. The
                    ' label's right edge ends at the left edge of the TongCuoc column, so it sits
                    ' directly before that cell.
                    RH = gr.MeasureString(txt, mFonts.CellFont, New SizeF(500, 30)).Width + 4 * 2
                    X1 = SheetView.ColLeft(Me.ColIndex_TongCuoc) - RH
                    R = New Rectangle(X1 + 3, T + 1, RH - 3, h - 2)
                    gr.DrawString(txt, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                    R = New Rectangle(X1, T, RH, h)
                    ' The row number RIX + 1 is drawn in the row-header area, but only for rows
                    ' that have ChiPhiKhac text.
                    R = New Rectangle(-2, T, RowHeaderWidth + 4, h)
                    gr.DrawString(RIX + 1, MiraLio.mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
                End If


                'Cột Dự toán
                X1 = SheetView.ColLeft(Me.ColIndex_TongCuoc)
                R = New Rectangle(X1, T + 1, Me.ColWidths(Me.ColIndex_TongCuoc), h - 1)
                txt = Converts.ToStr(HD("TongCuoc"))
                ' Only rows 3, 4 and 5 get a value cell. A value that is 0 or less, or that is not
                ' numeric (ToDbl falls back to 0), is filled with ErrorCellBrush; otherwise the
                ' cell uses EnableCellBrush.
                Select Case RIX
                    Case 3
                        'tinhs ChiPhi bóc dỡ
                        If Converts.ToDbl(txt, 0) <= 0 Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(X1 + 1, T + 1, Me.ColWidths(Me.ColIndex_TongCuoc) - 1, h - 3))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(X1 + 1, T + 1, Me.ColWidths(Me.ColIndex_TongCuoc) - 1, h - 3))
                        End If
                        gr.DrawRectangle(Pens.Black, New Rectangle(X1, T, Me.ColWidths(Me.ColIndex_TongCuoc), h - 3))

                        ' The value is formatted through FormatDouble with the argument 255. An
                        ' empty result leaves the cell without text.
                        txt = Converts.FormatDouble(Converts.ToDbl(txt, 0), 255)
                        If txt = "" Then Exit Select
                        gr.DrawString(txt, MiraLio.mFonts.CellFont, Brushes.Black, R, MiraLio.mStringFormats.StrFormatMiddleRight)
                    Case 4
                        'thuế GTGT
                        If Converts.ToDbl(txt, 0) <= 0 Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(X1 + 1, T + 1, Me.ColWidths(Me.ColIndex_TongCuoc) - 1, h - 3))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(X1 + 1, T + 1, Me.ColWidths(Me.ColIndex_TongCuoc) - 1, h - 3))
                        End If
                        gr.DrawRectangle(Pens.Black, New Rectangle(X1, T, Me.ColWidths(Me.ColIndex_TongCuoc), h - 3))

                        ' A stored fraction is shown as a percentage, so 0.1 becomes "10%". Text
                        ' that already ends in "%" is shown unchanged.
                        If txt.EndsWith("%") = False Then
                            txt = CStr(100 * Converts.ToDbl(txt, 0)) & "%"
                        End If
                        If txt = "" Then Exit Select
                        gr.DrawString(txt, MiraLio.mFonts.CellFont, Brushes.Black, R, MiraLio.mStringFormats.StrFormatMiddleRight)
                    Case 5 'Giá trị Thuế GTGT
                        If Converts.ToDbl(txt, 0) <= 0 Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(X1 + 1, T + 1, Me.ColWidths(Me.ColIndex_TongCuoc) - 1, h - 3))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(X1 + 1, T + 1, Me.ColWidths(Me.ColIndex_TongCuoc) - 1, h - 3))
                        End If
                        gr.DrawRectangle(Pens.Black, New Rectangle(X1, T, Me.ColWidths(Me.ColIndex_TongCuoc), h - 3))

                        ' No grouping is applied here. Each "." in the CStr result is replaced
                        ' with Derchar.
                        txt = CStr(Converts.ToDbl(txt, 0))
                        txt = txt.Replace(".", Derchar)
                        If txt = "" Then Exit Select
                        gr.DrawString(txt, MiraLio.mFonts.CellFont, Brushes.Black, R, MiraLio.mStringFormats.StrFormatMiddleRight)
                End Select


                ' The row's rectangle is registered with SheetView, and its header cell is redrawn
                ' at the same height.
                SheetView.RowAdd(RIX, New Rectangle(0, T, RowHeaderWidth, h))
                SheetView.ReDrawRowHeaderCell(gr, RIX, T, RowHeaderWidth, h)

                ' T moves down by the row height. The grid line is then drawn at the new T, under
                ' the row just drawn.
                If h > 0 Then T += h
                gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            End If
        Next
    End Sub

    ' dòng Tiêu đề cột
    Friend Overrides Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
        '=========================================================================================
        If StartRow > 7 Then Exit Sub
        '=========================================================================================
        Dim txt As String
        ' Title cell text is either plain text or text plus a span count separated by
        ' ConstDefinition.sp_iCell. A cell reading "Hide" marks space that a neighbouring cell
        ' already covers.
        Dim Stxt() As String
        Dim RH As Integer
        Dim R As Rectangle
        Dim X As Integer
        Dim RIX As Integer
        Dim CBKH0 As Integer
        Dim CBKH1 As Integer

        Dim h As Integer
        Dim W As Integer

        Dim Rs() As DataRow = _Data.Select("(Nhom='CH')AND(RowIndex>=" & StartRow & ")", "RowIndex")
        If Rs Is Nothing OrElse Rs.Length = 0 Then Exit Sub

        Dim ch As Single
        CBKH1 = 0


        ' The block is drawn only when exactly two title rows are visible; otherwise nothing is
        ' drawn and T is unchanged.
        If Rs.Length <> 2 Then Exit Sub
        CBKH0 = Me.DefaultRowHeight
        ' CBKH0, the first title row's height, is the larger of DefaultRowHeight and the wrapped
        ' text heights of the row-0 cells that carry a span count. For example, a default of 20
        ' and a measured 34 gives 34. Columns 8 pixels wide or less are not measured.
        For C As Integer = Me.ColIndex_State To Me.ColIndex_TongCuoc
            txt = Rs(0)(C)
            If txt <> "" AndAlso txt <> "Hide" Then
                Stxt = Split(txt, ConstDefinition.sp_iCell)
                ' Row-0 cells without a span count are left out, because they are drawn across
                ' both title rows.
                If Stxt.Length > 1 Then
                    W = Me.ColWidths(C)
                    If Converts.ToInt(Stxt(1)) > 1 Then
                        For I As Integer = 1 To Converts.ToInt(Stxt(1)) - 1
                            W += Me.ColWidths(C + I)
                        Next
                    End If
                    txt = Stxt(0)
                    If W > 8 Then
                        ch = gr.MeasureString(txt, MiraLio.mFonts.TieuDeCotFont, New SizeF(W, 500)).Height
                        CBKH0 = Math.Max(CBKH0, ch)
                    End If
                End If
            End If
        Next

        ' CBKH1 measures every non-empty second-row cell in the same way, with a span count only
        ' widening the measuring box.
        CBKH1 = Me.DefaultRowHeight
        For C As Integer = Me.ColIndex_State To Me.ColIndex_TongCuoc
            txt = Rs(1)(C)
            If txt <> "" AndAlso txt <> "Hide" Then
                Stxt = Split(txt, ConstDefinition.sp_iCell)
                txt = Stxt(0)
                If txt <> "" Then
                    W = Me.ColWidths(C)
                    If Stxt.Length > 1 Then
                        If Converts.ToInt(Stxt(1)) > 1 Then
                            For I As Integer = 1 To Converts.ToInt(Stxt(1)) - 1
                                W += Me.ColWidths(C + I)
                            Next
                        End If
                    End If
                    If W > 8 Then
                        ch = gr.MeasureString(txt, MiraLio.mFonts.TieuDeCotFont, New SizeF(W, 500)).Height
                        CBKH1 = Math.Max(CBKH1, ch)
                    End If
                End If
            End If
        Next


        ' RH starts at RowHeaderWidth minus the widths of the columns scrolled off to the left, so
        ' the drawn cells line up with the current horizontal scroll.
        RH = Me.RowHeaderWidth
        For C As Integer = 0 To StartColumn - 1
            RH -= Me.ColWidths(C)
        Next

        '=========================================================================================
        'RowIndexHang Tieu de 1
        RIX = Converts.ToInt(Rs(0)("RowIndex"))
        X = RH
        For C As Integer = Me.ColIndex_State To Me.ColIndex_TongCuoc
            txt = Rs(0)(C)
            W = Me.ColWidths(C)
            If txt <> "" And txt <> "Hide" Then
                Stxt = Split(txt, ConstDefinition.sp_iCell)
                txt = Stxt(0)
                ' A cell without a span count is CBKH0 + CBKH1 tall and covers both title rows. A
                ' cell with span count n is CBKH0 tall and as wide as n columns; for example,
                ' widths 75, 60 and 55 with n = 3 give 190.
                If Stxt.Length = 1 Then
                    h = CBKH0 + CBKH1
                Else
                    h = CBKH0
                    If Converts.ToInt(Stxt(1)) > 1 Then
                        For I As Integer = 1 To Converts.ToInt(Stxt(1)) - 1
                            W += Me.ColWidths(C + I)
                        Next
                    End If
                End If
            End If
            ' "Hide" cells draw nothing and do not advance X, because the spanning cell to their
            ' left already took their width.
            If txt <> "Hide" AndAlso W > 1 Then
                R = New Rectangle(X, T + 1, W, h - 1)
                gr.FillRectangle(Me.ColumnTitleBGBrush, New Rectangle(X + 1, T + 1, W - 1, h - 1))
                gr.DrawString(txt, MiraLio.mFonts.TieuDeCotFont, New SolidBrush(Color.Black), R, MiraLio.mStringFormats.StrFormatMiddleCenter)
                R = New Rectangle(X, T, W, h)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                X += R.Width
            End If
        Next
        ' Only the first row's top edge is used from R. The row is registered at height CBKH0, and
        ' the top border is drawn from the State column's left edge to the final X.
        R = New Rectangle(X, T, W, CBKH0)
        SheetView.RowAdd(RIX, New Rectangle(0, T, RowHeaderWidth, CBKH0))
        SheetView.ReDrawRowHeaderCell(gr, RIX, T, RowHeaderWidth, CBKH0)
        gr.DrawLine(Pens.Black, SheetView.ColLeft(Me.ColIndex_State), R.Top, X, R.Top)

        T += CBKH0

        '=========================================================================================
        'RowIndexHang Tieu de 2
        RIX = Converts.ToInt(Rs(1)("RowIndex"))
        X = RH
        h = CBKH1
        ' In the second row, every column wider than 1 pixel advances X by its own width,
        ' including "Hide" columns, so the cells stay aligned with the columns.
        For C As Integer = Me.ColIndex_State To Me.ColIndex_TongCuoc
            txt = Rs(1)(C)
            W = Me.ColWidths(C)
            If W > 1 Then
                If txt <> "" And txt <> "Hide" Then
                    Stxt = Split(txt, ConstDefinition.sp_iCell)
                    txt = Stxt(0)
                    R = New Rectangle(X, T + 1, W, h - 1)
                    gr.FillRectangle(Me.ColumnTitleBGBrush, New Rectangle(X + 1, T + 1, W - 1, h - 1))
                    gr.DrawString(txt, MiraLio.mFonts.TieuDeCotFont, New SolidBrush(Color.Black), R, MiraLio.mStringFormats.StrFormatMiddleCenter)
                End If
                R = New Rectangle(X, T, W, h)
                ' "Hide" cells get no borders, so a tall first-row cell above them shows through
                ' unbroken.
                If txt <> "Hide" Then
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                    gr.DrawLine(Pens.Black, R.Left, R.Top, R.Right, R.Top)
                End If
                X += R.Width
            End If
        Next
        R = New Rectangle(X, T, W, h)
        SheetView.RowAdd(RIX, New Rectangle(0, T, RowHeaderWidth, h))
        SheetView.ReDrawRowHeaderCell(gr, RIX, T, RowHeaderWidth, h)

        ' The bottom border closes the title block, and T then moves below both title rows.
        gr.DrawLine(Pens.Black, SheetView.ColLeft(Me.ColIndex_State), R.Bottom, X, R.Bottom)

        T += CBKH1
    End Sub
End Class
End Namespace
