' Draws one data row of the sheet onto a Graphics surface and moves the caller's vertical cursor
' past it. DrawDataRow first settles the row height. It takes the stored Height, or, when that is
' zero, measures the wrapped text of TenVT, NguonMua and PhuongTien. It then paints the one-based
' row number, registers the header rectangle with SheetView, and walks the columns from left to
' right, each visible cell starting where the previous one ended. Each cell's background
' (DisableCellBrush, ErrorCellBrush, EnableCellBrush or none) is chosen from the row's Nhom and
' from whether the value is empty or zero, and the closing grid lines are drawn at the new T.
Imports MiraLio
Imports MiraLio.Interfaces
Imports BrameNix
Imports RenreDex.CuocOto
Namespace CuocOto
Partial Public Class cCuocOto_89
    Inherits cCuocOtoSheet
    Implements iSoltaVex
   
    ''' <summary>
    ''' T is passed ByRef and is both input and output. On entry it is the row's top edge; on a
    ''' normal return it has been moved down by the row height, so the caller can stack rows by
    ''' calling this again with the same variable. A row with a negative Height is skipped and
    ''' leaves T unchanged.
    ''' </summary>
    Friend Overrides Sub DrawDataRow(ByRef gr As System.Drawing.Graphics, ByVal DR As DataRow, ByRef T As Integer)
        Dim S As String
        Dim R As Rectangle
        Dim H, X, RowIndex As Integer
        Dim Nhom, Stt As String
        Dim d As Double
        ' BrushPhu shades only the ColIndex_State cell of CH rows. Both brushes created here are
        ' disposed on the early Exit Sub and again at the end of the method.
        Dim BrushPhu As New SolidBrush(Color.FromArgb(238, 238, 238))
        Dim StrFmt As New StringFormat()
        ' R2 is filled again through FromStr or rebuilt with New before each read of its Value, so
        ' no cell reads a value left over from an earlier column.
        Dim R2 As New WelroVan.Range(-1, -1, 0, 0)
        Dim RowTextColor As Color = Color.Black
        Dim RowTextBrush As New SolidBrush(RowTextColor)
        Dim F As Font = mFonts.CellFont
        ' Nhom drives most shading decisions below. An empty Nhom greys out most cells, CH shades
        ' the state column, and VT adds TenVT to the height measurement.
        Nhom = DR!Nhom 'VT, CH ...
        With DR
            H = .Item("Height")
            ' A negative stored height marks a row that is not drawn at all. The brushes are
            ' disposed here because the disposal at the end of the method is never reached on this
            ' path.
            If H < 0 Then BrushPhu.Dispose() : RowTextBrush.Dispose() : Exit Sub
            RowIndex = .Item("RowIndex")
            If RowIndex = 5 Then RowIndex = 5
            ' A stored height of zero means auto-size. The row becomes as tall as the tallest
            ' measured text, each value measured in a box as wide as its own column and 100 high,
            ' and never shorter than DefaultRowHeight.
            If H = 0 Then
                ' TenVT counts toward the height only for VT rows, while NguonMua and PhuongTien
                ' are measured for every row. The measuring happens even when those columns are
                ' scrolled out of view.
                If Nhom = "VT" Then
                    S = Converts.ToStr(.Item("TenVT"))
                    R2.FromStr(1, 1, S) : S = R2.Value
                    If S <> "" Then
                        ' MeasureString returns a Single, and assigning it to the Integer H rounds
                        ' it; for example, 33.6 becomes 34.
                        H = gr.MeasureString(S, R2.Font, New SizeF(ColWidth(ColIndex_TenVT), 100I)).Height
                    End If
                End If
                S = Converts.ToStr(.Item("NguonMua"))
                R2.FromStr(1, 1, S) : S = R2.Value
                ' Math.Max keeps the largest measurement so far. For example, TenVT 34, NguonMua
                ' 51 and PhuongTien 17 give H = 51.
                If S <> "" Then H = Math.Max(H, gr.MeasureString(S, R2.Font, New SizeF(ColWidth(ColIndex_NguonMua), 100I)).Height)

                S = Converts.ToStr(.Item("PhuongTien"))
                R2.FromStr(1, 1, S) : S = R2.Value
                If S <> "" Then H = Math.Max(H, gr.MeasureString(S, R2.Font, New SizeF(ColWidth(ColIndex_PhuongTien), 100I)).Height)

                ' The floor keeps a row whose measured values are all empty from being drawn with
                ' zero height, since H would otherwise still be 0 here.
                If H < DefaultRowHeight Then H = DefaultRowHeight
            End If
            ' The header box starts at -2 and is RowHeaderWidth + 4 wide, so it overhangs both
            ' header edges by 2 pixels. RowIndex + 1 shows a one-based number, so RowIndex 0 is
            ' labelled 1.
            R = New Rectangle(-2, T, RowHeaderWidth + 4, H) : gr.DrawString(RowIndex + 1, mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
            ' The header rectangle is registered with the final height H, which is why this call
            ' comes after the auto-size step.
            SheetView.RowAdd(RowIndex, New Rectangle(0, T, RowHeaderWidth, H))

            ' X is the left edge of the next cell. R starts empty so that, if the state column is
            ' hidden, the first X += R.Width adds nothing.
            X = RowHeaderWidth : R = New Rectangle(0, 0, 0, 0)
            ' Every column block uses the same visibility test: a width above 1 and an index at or
            ' after StartColumn. Columns scrolled off to the left, or collapsed to width 0 or 1,
            ' are skipped and do not advance X.
            If ColWidths(ColIndex_State) > 1 AndAlso ColIndex_State >= StartColumn Then
                ' For this cell, the offset that the next column adds to X comes from ColWidth(0),
                ' the width of R.
                R = New Rectangle(X, T, ColWidth(0), H)
                If Nhom = "CH" Then
                    ' Fills start at X + 1, T + 1 and are one pixel smaller than the cell, so the
                    ' grid lines on the cell's left and top edges stay visible under the shading.
                    gr.FillRectangle(BrushPhu, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_State) - 1, H - 1))
                End If
                ' The right border sits at R.Right, which is exactly the next cell's X, so
                ' neighbouring cells share one vertical line.
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            ' Stt is read outside the column check because the MSVT, TenVT and DVTinh text is
            ' drawn only when Stt is non-empty, even when the STT column itself is hidden.
            Stt = Converts.ToStr(.Item("STT"))
            If ColWidths(ColIndex_STT) > 1 AndAlso ColIndex_STT >= StartColumn Then
                S = Stt : R2.FromStr(1, 1, S) : S = R2.Value
                ' Text rectangles start at T + 1 with height H - 1, which keeps text off the top
                ' grid line; border rectangles use the full T and H.
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_STT), H - 1)
                ' On an empty-Nhom row the cell gets the grey fill, but the STT text is still
                ' drawn on top of it.
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_STT) - 1, H - 1))
                End If
                If (S <> "") Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                End If
                ' R is rebuilt at the full row height so the right border spans T to T + H. Its
                ' width, which the next column adds to X, stays the same.
                R = New Rectangle(X, T, ColWidth(ColIndex_STT), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_MSVT) > 1 AndAlso ColIndex_MSVT >= StartColumn Then
                S = Converts.ToStr(.Item("MSVT"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_MSVT), H - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_MSVT) - 1, H - 1))
                End If
                ' Text is suppressed when Stt is empty. For example, an MSVT value on a row with a
                ' blank STT leaves the cell without text.
                If S <> "" And Stt <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopLeft)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_MSVT), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_TenVT) > 1 AndAlso ColIndex_TenVT >= StartColumn Then
                S = Converts.ToStr(.Item("TenVT"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_TenVT), H - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_TenVT) - 1, H - 1))
                End If
                ' TenVT follows the same rule: its text appears only when the row has an STT
                ' value, whatever Nhom is.
                If S <> "" And Stt <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopLeft)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_TenVT), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_DVTinh) > 1 AndAlso ColIndex_DVTinh >= StartColumn Then
                S = Converts.ToStr(.Item("DVTinh"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_DVTinh), H - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_DVTinh) - 1, H - 1))
                End If
                ' DVTinh is centred, while MSVT and TenVT are left-aligned.
                If S <> "" And Stt <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_DVTinh), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_KLDonVi) > 1 AndAlso ColIndex_KLDonVi >= StartColumn Then
                S = Converts.ToStr(.Item("KLDonVi"))
                ' Assigning the Double returned by ToDbl to the String S turns the number back
                ' into text by implicit conversion. Any '.' in that text is then replaced with
                ' Derchar, and a value that becomes "0" is treated as empty.
                S = Converts.ToDbl(S)
                S = S.Replace(".", Derchar)
                If S = "0" Then S = ""
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_KLDonVi), H - 1)
                ' The shading has three outcomes. An empty Nhom greys the cell, a missing or zero
                ' value gets ErrorCellBrush without text, and only a real value gets the enabled
                ' fill and its text. A zero weight therefore shows as an error cell, not as 0.
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_KLDonVi) - 1, H - 1))
                Else
                    If S = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_KLDonVi) - 1, H - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_KLDonVi) - 1, H - 1))
                        gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                    End If
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_KLDonVi), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_BacHang) > 1 AndAlso ColIndex_BacHang >= StartColumn Then
                S = Converts.ToStr(.Item("BacHang"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_BacHang), H - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_BacHang) - 1, H - 1))
                Else
                    ' BacHang stays text with no numeric conversion, so any non-empty value, "0"
                    ' included, counts as present and gets the enabled fill.
                    If S <> "" Then
                        gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_BacHang) - 1, H - 1))
                        gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopLeft)
                    Else
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_BacHang) - 1, H - 1))
                    End If
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_BacHang), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_HSBacHang) > 1 AndAlso ColIndex_HSBacHang >= StartColumn Then
                S = Converts.ToStr(.Item("HSBacHang"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_HSBacHang), H - 1)
                ' HSBacHang is converted after it passes through R2, whereas KLDonVi converts the
                ' raw row value. Both then follow the same empty, error and enabled rule.
                S = Converts.ToDbl(S)
                S = S.Replace(".", Derchar)
                If S = "0" Then S = ""
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_HSBacHang) - 1, H - 1))
                Else
                    If S = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_HSBacHang) - 1, H - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_HSBacHang) - 1, H - 1))
                        gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                    End If
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_HSBacHang), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_NguonMua) > 1 AndAlso ColIndex_NguonMua >= StartColumn Then
                S = Converts.ToStr(.Item("NguonMua"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_NguonMua), H - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_NguonMua) - 1, H - 1))
                Else
                    ' Any row with a Nhom gets the enabled fill even when NguonMua is empty,
                    ' because this column has no error fill. The text is drawn whenever it is
                    ' non-empty, greyed rows included.
                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_NguonMua) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopLeft)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_NguonMua), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_PhuongTien) > 1 AndAlso ColIndex_PhuongTien >= StartColumn Then
                S = Converts.ToStr(.Item("PhuongTien"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_PhuongTien), H - 1)
                ' PhuongTien ignores Nhom. An empty value gets the error fill on every row,
                ' including rows that the other columns grey out.
                If S = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_PhuongTien) - 1, H - 1))
                Else
                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_PhuongTien) - 1, H - 1))
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopLeft)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_PhuongTien), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            ' HSPT is read from the row whether or not the HSPhuongTien column is visible, so the
            ' road type's lock shading below does not depend on scrolling.
            Dim HSPT As String = ""
            R2.FromStr(1, 1, Converts.ToStr(.Item("HSPhuongTien"))) : HSPT = R2.Value
            If ColWidths(ColIndex_HSPhuongTien) > 1 AndAlso ColIndex_HSPhuongTien >= StartColumn Then
                S = Converts.ToStr(.Item("HSPhuongTien"))
                R2.FromStr(1, 1, S) : S = R2.Value
                ' When the column is visible, HSPT is assigned the same text it already received
                ' above, so LoaiDuong sees identical text either way.
                HSPT = S
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_HSPhuongTien), H - 1)
                ' A value containing "*L" greys the cell and draws no text. The same marker,
                ' through HSPT, greys the LoaiDuong cell further along the row.
                If S.Contains("*L") Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_HSPhuongTien) - 1, H - 1))
                Else
                    ' Only unmarked values are converted. A value that ends up empty or "0" gets
                    ' the error fill, and for example 1.2 is shown with Derchar in place of its
                    ' '.'.
                    S = Converts.ToDbl(S)
                    S = S.Replace(".", Derchar)
                    If S = "0" Then S = ""
                    If S = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_HSPhuongTien) - 1, H - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_HSPhuongTien) - 1, H - 1))
                        gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                    End If
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_HSPhuongTien), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_LoaiDuong) > 1 AndAlso ColIndex_LoaiDuong >= StartColumn Then
                S = Converts.ToStr(.Item("LoaiDuong"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_LoaiDuong), H - 1)
                ' An empty LoaiDuong is an error whatever HSPT holds. A non-empty value is greyed
                ' when HSPT carries "*L", but its text is still drawn over the grey.
                If S = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_LoaiDuong) - 1, H - 1))
                Else
                    If HSPT.Contains("*L") Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_LoaiDuong) - 1, H - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_LoaiDuong) - 1, H - 1))
                    End If
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopLeft)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_LoaiDuong), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If

            If ColWidths(ColIndex_CuLy) > 1 AndAlso ColIndex_CuLy >= StartColumn Then
                ' CuLy is converted straight from R2.Value. Unlike the columns before it, its fill
                ' ignores Nhom: the cell is an error when empty or zero and enabled otherwise.
                R2 = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("CuLy")))
                S = Converts.ToDbl(R2.Value)
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_CuLy), H - 1)
                S = S.Replace(".", Derchar)
                If S = "0" Then S = ""
                If S = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_CuLy) - 1, H - 1))
                Else
                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_CuLy) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_CuLy), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            ' TongCuLy is converted into d before the visibility test. The greyed-out fill of the
            ' cost columns that follow depends on d, so they see the same d whether or not
            ' TongCuLy is in view.
            R2 = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("TongCuLy")))
            d = Converts.ToDbl(R2.Value)
            If ColWidths(ColIndex_TongCuLy) > 1 AndAlso ColIndex_TongCuLy >= StartColumn Then
                ' S = d turns the Double into text, ToDbl parses that text back, and the result
                ' becomes text again before the '.' swap. A total of 0 shows as an empty cell.
                S = d : S = Converts.ToDbl(S) : S = S.Replace(".", Derchar)
                If S = "0" Then S = ""
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_TongCuLy), H - 1)
                ' The grey fill needs both an empty Nhom and an empty total. Otherwise no fill is
                ' drawn, so the cell keeps whatever background lies beneath it.
                If Nhom = "" And S = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_TongCuLy) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_TongCuLy), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If

            If ColWidths(ColIndex_CuocCoBan) > 1 AndAlso ColIndex_CuocCoBan >= StartColumn Then
                S = Converts.ToStr(.Item("CuocCoBan"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_CuocCoBan), H - 1)
                ' FormatDouble's result is tested against "" only, with no "0" check. Whether a
                ' zero is hidden therefore depends on what FormatDouble returns.
                S = Converts.FormatDouble(Converts.ToDbl(S), 255)
                ' From here on, a cost cell is greyed only when Nhom is empty, its value is empty
                ' and d is 0. For example, an empty-Nhom row with a TongCuLy of 12 keeps these
                ' cells ungreyed. CuocCoBan draws no fill in any other case.
                If Nhom = "" And S = "" And d = 0 Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_CuocCoBan) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopRight)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_CuocCoBan), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_CuocSauThue) > 1 AndAlso ColIndex_CuocSauThue >= StartColumn Then
                S = Converts.ToStr(.Item("CuocSauThue"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_CuocSauThue), H - 1)
                ' CuocSauThue and CuocTruocThue format through FormatGiaVatTu instead of
                ' FormatDouble. Like CuocCoBan, they get no fill unless the grey condition holds.
                S = Converts.FormatGiaVatTu(Converts.ToDbl(S))
                If Nhom = "" And S = "" And d = 0 Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_CuocSauThue) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopRight)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_CuocSauThue), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_CuocTruocThue) > 1 AndAlso ColIndex_CuocTruocThue >= StartColumn Then
                S = Converts.ToStr(.Item("CuocTruocThue"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_CuocTruocThue), H - 1)
                S = Converts.FormatGiaVatTu(Converts.ToDbl(S))
                If Nhom = "" And S = "" And d = 0 Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_CuocTruocThue) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopRight)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_CuocTruocThue), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_DMNCBocDo) > 1 AndAlso ColIndex_DMNCBocDo >= StartColumn Then
                S = Converts.ToStr(.Item("DMNCBocDo"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_DMNCBocDo), H - 1)
                S = Converts.ToDbl(S) : S = S.Replace(".", Derchar)
                If S = "0" Then S = ""
                ' DMNCBocDo, CuocNangHa, GiaTB, DMHaoHut and ChiPhiKhac have an Else branch, so
                ' every row that is not greyed gets EnableCellBrush in those cells.
                ' ThanhTienBocDo, TTHaoHut and TongCuoc have no such branch.
                If Nhom = "" And S = "" And d = 0 Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_DMNCBocDo) - 1, H - 1))
                Else
                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_DMNCBocDo) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_DMNCBocDo), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_CuocNangHa) > 1 AndAlso ColIndex_CuocNangHa >= StartColumn Then
                S = Converts.ToStr(.Item("CuocNangHa"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_CuocNangHa), H - 1)
                S = Converts.FormatGiaVatTu(Converts.ToDbl(S))
                If Nhom = "" And S = "" And d = 0 Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_CuocNangHa) - 1, H - 1))
                Else
                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_CuocNangHa) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopRight)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_CuocNangHa), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If

            If ColWidths(ColIndex_ThanhTienBocDo) > 1 AndAlso ColIndex_ThanhTienBocDo >= StartColumn Then
                S = Converts.ToStr(.Item("ThanhTienBocDo"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_ThanhTienBocDo), H - 1)
                ' ThanhTienBocDo uses the same grey rule as the other cost columns but has no
                ' enabled fill, so a non-greyed cell keeps its background.
                S = Converts.FormatGiaVatTu(Converts.ToDbl(S))
                If Nhom = "" And S = "" And d = 0 Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_ThanhTienBocDo) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopRight)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_ThanhTienBocDo), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If

            If ColWidths(ColIndex_GiaTB) > 1 AndAlso ColIndex_GiaTB >= StartColumn Then
                R2 = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("GiaTB")))
                S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_GiaTB), H - 1)
                ' GiaTB reads its value from a newly built R2 and is centred, while the other
                ' money columns are right-aligned.
                S = Converts.FormatDouble(Converts.ToDbl(S), 255)
                If Nhom = "" And S = "" And d = 0 Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_GiaTB) - 1, H - 1))
                Else
                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_GiaTB) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_GiaTB), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_DMHaoHut) > 1 AndAlso ColIndex_DMHaoHut >= StartColumn Then
                R2 = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("DMHaoHut")))
                S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_DMHaoHut), H - 1)
                S = Converts.ToDbl(S) : S = S.Replace(".", Derchar)
                If S = "0" Then S = ""
                If Nhom = "" And S = "" And d = 0 Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_DMHaoHut) - 1, H - 1))
                Else
                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_DMHaoHut) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_DMHaoHut), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_TTHaoHut) > 1 AndAlso ColIndex_TTHaoHut >= StartColumn Then
                R2 = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("TTHaoHut")))
                S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_TTHaoHut), H - 1)
                S = Converts.FormatDouble(Converts.ToDbl(S), 255)
                ' TTHaoHut is never filled on any row. Its "0" test runs on FormatDouble's output
                ' rather than on the raw converted number.
                If S = "0" Then S = ""

                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopCenter)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_TTHaoHut), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_ChiPhiKhac) > 1 AndAlso ColIndex_ChiPhiKhac >= StartColumn Then
                S = Converts.ToStr(.Item("ChiPhiKhac"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_ChiPhiKhac), H - 1)
                S = Converts.FormatDouble(Converts.ToDbl(S), 255)
                If Nhom = "" And S = "" And d = 0 Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_ChiPhiKhac) - 1, H - 1))
                Else
                    gr.FillRectangle(EnableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_ChiPhiKhac) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopRight)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_ChiPhiKhac), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
            If ColWidths(ColIndex_TongCuoc) > 1 AndAlso ColIndex_TongCuoc >= StartColumn Then
                S = Converts.ToStr(.Item("TongCuoc"))
                R2.FromStr(1, 1, S) : S = R2.Value
                X += R.Width : R = New Rectangle(X, T + 1, ColWidth(ColIndex_TongCuoc), H - 1)
                S = Converts.FormatGiaVatTu(Converts.ToDbl(S))
                ' TongCuoc's grey condition leaves out d. An empty-Nhom row with an empty total is
                ' therefore greyed here even when TongCuLy is non-zero, unlike the cost columns
                ' before it.
                If Nhom = "" And S = "" Then
                    gr.FillRectangle(DisableCellBrush, New Rectangle(X + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 1))
                End If
                If S <> "" Then
                    gr.DrawString(S, F, RowTextBrush, R, mStringFormats.StrFormatTopRight)
                End If
                R = New Rectangle(X, T, ColWidth(ColIndex_TongCuoc), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            End If
        End With
        ' This step brings X to the right edge of the last visible cell, which bounds the dotted
        ' row line. If no column is visible, R is still empty and X stays at RowHeaderWidth.
        X += R.Width
        ' T moves down by H here, and the caller sees this through ByRef. The solid header line
        ' and the dotted data line then mark the bottom of this row at the new T, and the dotted
        ' line starts 2 pixels past the header.
        T += H : gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
        gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, X, T)
        ' The brushes are disposed only after the last cell, since any cell block above may still
        ' draw with RowTextBrush.
        BrushPhu.Dispose()
        RowTextBrush.Dispose()
    End Sub


End Class
End Namespace
