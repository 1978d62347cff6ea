' Paints one data row of a grid onto a Graphics surface, column by column, for this UserControl.
' DrawDataRow reads the row height, style markers and cell values from a DataRow, then picks font,
' text brush and background from the kind of row. It walks the visible columns left to right,
' carrying x from one cell to the next through the previous cell rectangle. It registers the row's
' header area with SheetView and advances the caller's T by the row height, so successive calls
' stack rows downward. Fonts and brushes built for a row are collected through Track and disposed
' once the row is drawn.
Imports MiraLio
Imports BrameNix

Partial Public Class GridTHMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Draws one row at vertical position T and, on return, leaves T at the top of the next row.
    ''' IsVatTu picks the material font and black text; otherwise the work-item font and gray text
    ''' are used, and several cells may be blanked by the Hien* switches. isVLMKhac is not read in
    ''' this method.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer, ByVal IsVatTu As Boolean, ByVal isVLMKhac As Boolean)

        Dim text, gt As String
        Dim rh, cIndex As Integer
        Dim IsNhom As Boolean = False
        Dim r As Rectangle
        Dim x, Wid As Integer
        Dim Nen As SolidBrush
        Dim b As SolidBrush = Brushes.White
        Dim MaDuToan As String
        Dim f As Font
        ' Every Font or SolidBrush made with New in this method goes through Track into this list,
        ' so that the loop at the end disposes it. Shared objects such as Brushes.Blue,
        ' ColumnTitleBGBrush and the mFonts fonts are never added, so they are not disposed here.
        Dim created As New List(Of IDisposable)
        Dim rg1 As MiraLio.WelroVan.Range
        rg1 = New WelroVan.Range(-1, -1, 0, 0)

        If IsVatTu Then
            f = mFonts.VTFont
            Nen = Brushes.Black
        Else
            f = mFonts.CVFont
            Nen = Brushes.Gray
        End If

        With DR
            ' Height holds the row height. A negative value means the row is not drawn at all: the
            ' method returns before anything is painted and T is not advanced. Zero means the
            ' height is measured from the name text.
            rh = CInt(.Item("Height"))
            If rh < 0 Then Exit Sub
            If rh = 0 Then
                text = CStr(.Item("TenVT"))
                If text <> "" Then
                    ' The name is measured wrapped to the TenVT column width, so a long name in a
                    ' narrow column gives a taller row.
                    rh = CInt(gr.MeasureString(text, f, New SizeF(Me(ColIndex_TenVT), 100)).Height)
                End If
                ' The minimum height: a measured 14 with a DefaultRowHeight of 20 gives 20. An
                ' empty name skips measuring and lands here with 0, so it also gets
                ' DefaultRowHeight.
                If rh < DefaultRowHeight Then rh = DefaultRowHeight
            End If
            ' A row whose State is "Nhom" is a group row. It gets the group background, blue bold
            ' text and IsNhom, which turns on the background fill of every cell below.
            If Converts.ToStr(.Item("State"), "") = "Nhom" Then
                b = Track(created, New SolidBrush(AppMain.Color_GroupBG))
                Nen = Brushes.Blue
                ' HasNhom is a class member, and this method only ever sets it to True. It
                ' therefore stays set for later rows and later calls, which is what the ZM999 test
                ' below depends on.
                HasNhom = True
                f = Track(created, New Font(f, FontStyle.Bold))
                IsNhom = True
            End If
            MaDuToan = Converts.ToStr(.Item("MSVT"), "")
            ' A ZM999 row is styled as a group only after some group row has set HasNhom.
            ' Otherwise it keeps the plain style.
            If MaDuToan = "ZM999" Then
                If HasNhom Then
                    b = Track(created, New SolidBrush(AppMain.Color_GroupBG))
                    Nen = Brushes.Blue
                    f = Track(created, New Font(f, FontStyle.Bold))
                    IsNhom = True
                End If
            ElseIf MaDuToan = "SUMVT" Then
                b = ColumnTitleBGBrush
                Nen = Brushes.Blue
                f = Track(created, New Font(f, FontStyle.Bold))
                IsNhom = True
            End If
            cIndex = CInt(.Item("RowIndex"))
            ' The header rectangle reaches 2 px left of 0 and 2 px past RowHeaderWidth, so the
            ' number is centered over the whole header band. The shown number is RowIndex plus
            ' one.
            r = New Drawing.Rectangle(-2, T, RowHeaderWidth + 4, rh)

            gr.DrawString(CStr(cIndex + 1), mFonts.HeaderFont, Brushes.Black, r, mStringFormats.StrFormatBottomCenter)

            ' Records the header rectangle for this row index in SheetView. It uses the unpadded
            ' bounds, unlike the drawing rectangle above.
            SheetView.RowAdd(cIndex, New Rectangle(0, T, RowHeaderWidth, rh))

            x = RowHeaderWidth
            ' r starts with zero width. Every column block begins with x += r.Width, so the first
            ' visible column starts exactly at RowHeaderWidth. Each block must end by setting r to
            ' its full cell rectangle, or the next column is placed wrongly.
            r = New Rectangle(0, 0, 0, 0)
            'Ô trạng thái
            If ColWidths(ColIndex_State) > 0 AndAlso ColIndex_State >= StartColumn Then
                ' This cell has no text. Only its right border is drawn, and its width comes from
                ' Me(0), not from ColIndex_State.
                r = New Drawing.Rectangle(x, T, Me(0), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If

            'Ô STT
            gt = CStr(.Item("STT"))
            If ColWidths(ColIndex_STT) > 0 AndAlso ColIndex_STT >= StartColumn Then
                ' For work-item rows the number is wrapped in parentheses when HienSTTCV is on, so
                ' "3" shows as "(3)". When it is off, the number is blanked.
                If IsVatTu = False Then
                    If HienSTTCV Then
                        gt = "(" & gt & ")"
                    Else
                        gt = ""
                    End If
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_STT), rh - 1)
                If IsNhom Then
                    ' Every fill starts 1 px right of and below the cell's corner, so it does not
                    ' paint over the left border or the top edge of the row.
                    gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_STT) - 1, rh - 1))
                End If
                ' A literal "0" is not drawn. An empty string reaches DrawString but shows
                ' nothing.
                If gt <> "0" Then
                    gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopCenter)
                End If
                r = New Rectangle(x, T, Me(ColIndex_STT), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            gt = MaDuToan
            ' This runs whether or not the MSVT column is visible. For SUMVT and LVLChinhPhu rows
            ' the code text is blanked and every later cell uses a 10 pt bold blue font. The STT
            ' cell above was already drawn with the earlier font.
            If MaDuToan = "SUMVT" Or MaDuToan = "LVLChinhPhu" Then
                Nen = Brushes.Blue
                f = Track(created, New Font(mFonts.VTFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point))
                If MaDuToan = "SUMVT" Then
                    ' An SUMVT row also gets a full-width line along its top edge, from the row
                    ' header to the grid's right edge.
                    gr.DrawLine(Pens.Black, RowHeaderWidth, T, GridRec.Right, T)
                End If
                gt = ""
            End If
            'Ô MSVT

            If ColWidths(ColIndex_MSVT) > 0 AndAlso ColIndex_MSVT >= StartColumn Then
                ' For work-item rows the code shows only when HienMSCV is on. Material rows always
                ' show it, unless it was blanked above.
                If IsVatTu = False Then
                    If HienMSCV = False Then
                        gt = ""
                    End If
                End If
                x += r.Width
                ' The text rectangle is inset 3 px from the left border and narrowed by 3 px, so
                ' left-aligned text does not touch the line.
                r = New Rectangle(x + 3, T + 1, Me(ColIndex_MSVT) - 3, rh - 1)
                If IsNhom Then
                    gr.FillRectangle(b, New Drawing.Rectangle(x + 1, T + 1, Me(ColIndex_MSVT) - 1, rh - 1))
                End If
                If gt <> "" Then
                    gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopLeft)
                End If
                r = New Drawing.Rectangle(x, T, Me(ColIndex_MSVT), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If

            'Ô TenVT
            If ColWidths(ColIndex_TenVT) > 0 AndAlso ColIndex_TenVT >= StartColumn Then
                gt = CStr(.Item("TenVT"))
                x += r.Width
                ' An SUMVT label uses a rectangle inset 3 px from the top and is centered
                ' vertically. The total cells at the end of the row are also middle-aligned for
                ' SUMVT, so the label and the totals sit on one line.
                If MaDuToan = "SUMVT" Then
                    r = New Rectangle(x + 3, T + 3, Me(ColIndex_TenVT) - 3, rh - 4)
                Else
                    r = New Rectangle(x + 3, T + 1, Me(ColIndex_TenVT) - 3, rh - 2)
                End If
                If IsNhom Then
                    gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_TenVT) - 1, rh - 1))
                End If
                If gt <> "" Then
                    gr.DrawString(gt, f, Nen, r, IIf(MaDuToan = "SUMVT", mStringFormats.StrFormatMiddleLeft, mStringFormats.StrFormatTopLeft))
                End If
                r = New Rectangle(x, T, Me(ColIndex_TenVT), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If

            'Ô DVTinh
            If ColWidths(ColIndex_DVTinh) > 0 AndAlso ColIndex_DVTinh >= StartColumn Then
                gt = CStr(.Item("DVTinh"))
                ' The unit is hidden on work-item rows unless HienDVCV is on.
                If IsVatTu = False Then
                    If HienDVCV = False Then
                        gt = ""
                    End If
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_DVTinh), rh - 1)

                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_DVTinh) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopCenter)
                r = New Rectangle(x, T, Me(ColIndex_DVTinh), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If

            'Ô KLTC         
            If ColWidths(ColIndex_KLTC) > 0 AndAlso ColIndex_KLTC >= StartColumn Then
                ' Quantities are formatted to 4 decimals and right-aligned.
                gt = Converts.FormatDouble(.Item("KLTC"), 4, False, True)

                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_KLTC), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_KLTC) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)

                r = New Drawing.Rectangle(x, T, Me(ColIndex_KLTC), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If

            'Ô KLDM
            If ColWidths(ColIndex_KLDM) > 0 AndAlso ColIndex_KLDM >= StartColumn Then
                gt = Converts.FormatDouble(.Item("KLDM"), 4, False, True)
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_KLDM), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_KLDM) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_KLDM), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If

            'Ô KLHS
            If ColWidths(ColIndex_KLHS) > 0 AndAlso ColIndex_KLHS >= StartColumn Then
                gt = Converts.FormatDouble(.Item("KLHS"), 4, False, True)
                ' A coefficient of exactly 1 is left blank, so only coefficients other than 1
                ' appear in this column.
                If (.Item("KLHS") = 1) Then gt = ""
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_KLHS), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_KLHS) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_KLHS), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            'Ô KL dự toán
            If ColWidths(ColIndex_KLVT) > 0 AndAlso ColIndex_KLVT >= StartColumn Then
                ' The raw KLVT text goes through an WelroVan.Range, and its Value is what gets
                ' formatted, not the column text itself.
                gt = New WelroVan.Range(1, 1, Converts.ToStr(.Item("KLVT"), "")).Value
                ' The number of decimals is Round_THM_KLVT, capped at 4: a setting of 6 gives 4
                ' decimals, and a setting of 2 gives 2.
                gt = Converts.FormatDouble(gt, CInt(IIf(Round_THM_KLVT > 4, 4, Round_THM_KLVT)), False, True)


                x += r.Width

                r = New Rectangle(x, T + 1, Me(ColIndex_KLVT), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_KLVT) - 1, rh - 1))

                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_KLVT), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If

            'Ô DGVL
            If ColWidths(ColIndex_GiaGoc) > 0 AndAlso ColIndex_GiaGoc >= StartColumn Then
                gt = CStr(.Item("GiaGoc"))
                ' Price and amount rule: a value whose magnitude is under 1000 is formatted with 1
                ' decimal, and a trailing Derchar followed by "0" is cut off. A value of 1000 or
                ' more is formatted with no decimals. Text that does not parse counts as 0, so it
                ' takes the under-1000 branch. The same rule repeats in each price column below,
                ' so a change here must be made in all of them.
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        ' Removes exactly two characters, the separator and the zero, so a
                        ' one-decimal result such as 12 followed by Derchar and "0" shows as 12. A
                        ' nonzero decimal is kept.
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_GiaGoc), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_GiaGoc) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_GiaGoc), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            'Ô TTDGVL
            If ColWidths(ColIndex_TTGiaGoc) > 0 AndAlso ColIndex_TTGiaGoc >= StartColumn Then
                gt = CStr(.Item("TTGiaGoc"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_TTGiaGoc), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_TTGiaGoc) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_TTGiaGoc), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If

            'Ô DGTB
            If ColWidths(ColIndex_GiaTB) > 0 AndAlso ColIndex_GiaTB >= StartColumn Then
                gt = CStr(.Item("GiaTB"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_GiaTB), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_GiaTB) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_GiaTB), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            'Ô TTDGTB
            If ColWidths(ColIndex_TTGiaTB) > 0 AndAlso ColIndex_TTGiaTB >= StartColumn Then
                gt = CStr(.Item("TTGiaTB"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_TTGiaTB), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_TTGiaTB) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_TTGiaTB), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            'Ô CLTB
            If ColWidths(ColIndex_CLGiaTB) > 0 AndAlso ColIndex_CLGiaTB >= StartColumn Then
                gt = CStr(.Item("CLGiaTB"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_CLGiaTB), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_CLGiaTB) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_CLGiaTB), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            'Ô TTCLTB
            If ColWidths(ColIndex_TTCLGiaTB) > 0 AndAlso ColIndex_TTCLGiaTB >= StartColumn Then
                gt = CStr(.Item("TTCLGiaTB"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_TTCLGiaTB), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_TTCLGiaTB) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_TTCLGiaTB), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If

            'Ô Bugia
            If ColWidths(ColIndex_BuGia) > 0 AndAlso ColIndex_BuGia >= StartColumn Then
                ' Unlike the other price columns, BuGia is read through Converts.ToStr with an
                ' empty default rather than CStr.
                gt = Converts.ToStr(.Item("BuGia"), "")
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_BuGia), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_BuGia) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_BuGia), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            'Ô thanh tien buGia
            If ColWidths(ColIndex_TTBuGia) > 0 AndAlso ColIndex_TTBuGia >= StartColumn Then
                gt = CStr(.Item("TTBuGia"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_TTBuGia), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_TTBuGia) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_TTBuGia), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            'Ô DgiaHT
            If ColWidths(ColIndex_GiaHT) > 0 AndAlso ColIndex_GiaHT >= StartColumn Then
                gt = CStr(.Item("GiaHT"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_GiaHT), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_GiaHT) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_GiaHT), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            'Ô ThanhtienHT
            If ColWidths(ColIndex_TTGiaHT) > 0 AndAlso ColIndex_TTGiaHT >= StartColumn Then
                gt = CStr(.Item("TTGiaHT"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_TTGiaHT), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_TTGiaHT) - 1, rh - 1))
                ' For SUMVT rows this total is middle-aligned, level with the middle-aligned label
                ' in the TenVT cell.
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, IIf(MaDuToan = "SUMVT", mStringFormats.StrFormatMiddleRight, mStringFormats.StrFormatTopRight))
                r = New Drawing.Rectangle(x, T, Me(ColIndex_TTGiaHT), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            ' The difference column for GiaHT follows the same format and layout as the price
            ' columns above it.
            If ColWidths(ColIndex_CLGiaHT) > 0 AndAlso ColIndex_CLGiaHT >= StartColumn Then
                gt = CStr(.Item("CLGiaHT"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_CLGiaHT), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_CLGiaHT) - 1, rh - 1))
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, mStringFormats.StrFormatTopRight)
                r = New Drawing.Rectangle(x, T, Me(ColIndex_CLGiaHT), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
            'Ô ThanhtienCLHT
            If ColWidths(ColIndex_TTCLGiaHT) > 0 AndAlso ColIndex_TTCLGiaHT >= StartColumn Then
                gt = CStr(.Item("TTCLGiaHT"))
                If Math.Abs(Converts.ToDbl(gt, 0)) < 1000 Then
                    gt = Converts.FormatDouble(gt, 1, False, True)
                    If gt.EndsWith(AppMain.Derchar & "0") Then
                        gt = gt.Substring(0, gt.Length - 2)
                    End If
                Else
                    gt = Converts.FormatDouble(gt, 0, False, True)
                End If
                x += r.Width
                r = New Rectangle(x, T + 1, Me(ColIndex_TTCLGiaHT), rh - 1)
                If IsNhom Then gr.FillRectangle(b, New Rectangle(x + 1, T + 1, Me(ColIndex_TTCLGiaHT) - 1, rh - 1))
                ' Middle-aligned for SUMVT rows, like the other total on this row.
                If gt <> "" Then gr.DrawString(gt, f, Nen, r, IIf(MaDuToan = "SUMVT", mStringFormats.StrFormatMiddleRight, mStringFormats.StrFormatTopRight))
                r = New Drawing.Rectangle(x, T, Me(ColIndex_TTCLGiaHT), rh)
                gr.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
            End If
        End With
        ' Advances the caller's position by the final row height, so the next call draws directly
        ' below this row.
        T += rh

        ' After the last visible cell, x is its right edge, because r still holds that cell's full
        ' rectangle. The dotted bottom border ends there.
        x += r.Width

        ' The bottom border is drawn in two parts: a header-style line under the row number, and a
        ' dotted line under the data cells from just past the header to x.
        gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
        gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, x, T)

        ' Disposes only the fonts and brushes this call created. The shared objects assigned to b,
        ' Nen and f are left alone.
        For Each d As IDisposable In created
            d.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Adds the item to the list and returns it with its own type, so a caller can write f =
    ''' Track(created, New Font(...)) and keep a Font while the list holds it as IDisposable.
    ''' </summary>
    Private Shared Function Track(Of TItem As IDisposable)(ByVal list As List(Of IDisposable), ByVal item As TItem) As TItem
        list.Add(item)
        Return item
    End Function

End Class
