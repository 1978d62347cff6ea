' Renders one DataRow of the GridTHM grid onto a Graphics surface. It paints a numbered row header
' first, then each visible column from left to right, each with its own number format and
' alignment. The caller passes the row's top edge T by reference and gets it back advanced by the
' row height, so calling DrawDataRow for consecutive rows stacks them vertically. Row styling
' (group background, bold font, blue text) is chosen from the State and MSVT fields before any
' cell is drawn. The class-level HasNhom flag set by group rows changes how a later ZM999 row is
' styled. Fonts and brushes created for the row are registered through Track and disposed once the
' row is finished.
Imports MiraLio
Imports BrameNix
Imports BrameNix.TinhGiaNC

Partial Public Class GridTHM
    Inherits UserControl

#Region "Nhũng phần chung của lưới thiết kế. Vẽ Lưới, Thêm, Xoá"


#Region " Vẽ datarow, draw row "

    ''' <summary>
    ''' Draws row DR with its top at T and adds the row height to T. IsVatTu picks VTFont with black
    ''' text or CVFont with gray text, and for non-VatTu rows it brings the Hien* visibility
    ''' switches into play. A column is drawn only when its ColWidths entry is positive and its
    ''' index is at or past StartColumn, so hidden and scrolled-off columns take no horizontal
    ''' space.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer, ByVal IsVatTu As Boolean, ByVal isVLMKhac As Boolean)
        Dim Val As String
        Dim RowIndex As Integer
        Dim IsNhom As Boolean = False

        Dim HCell As Rectangle
        Dim H, L As Integer
        Dim RName As String
        Dim FBrush As SolidBrush
        ' White is only a default: the background is filled only when IsNhom is set, so normal
        ' rows never paint it.
        Dim BGB As SolidBrush = Brushes.White
        Dim aRng As New WelroVan.Range(-1, -1, 0, 0)
        Dim F As Font
        ' Collects every font and brush built during this call so they can be disposed together at
        ' the end. Shared objects such as Brushes.*, VTFont, CVFont or ColumnTitleBGBrush never
        ' enter this list and are left alone.
        Dim Owned As New System.Collections.Generic.List(Of IDisposable)
        If IsVatTu Then
            F = VTFont
            FBrush = Brushes.Black
        Else
            F = CVFont
            FBrush = Brushes.Gray
        End If

        With DR
            ' The Height field drives the row. A negative value hides it entirely, with no header
            ' and no change to T. Zero means auto-size, and a positive value is a fixed pixel
            ' height.
            H = .Item("Height")
            'Bỏ qua dòng
            If H < 0 Then Exit Sub
            If H = 0 Then
                'tính chiều cao dòng
                Val = .Item("TenVT")
                If Val <> "" Then
                    ' Auto height is the height of the TenVT text wrapped to the TenVT column
                    ' width, measured in a 100 px tall layout box. An empty name leaves H at 0, so
                    ' the floor below applies.
                    H = gr.MeasureString(Val, F, New SizeF(Me.Item(ColIndex_TenVT), 100)).Height
                End If
                ' The floor keeps empty or single-line rows at DefaultRowHeight, so an auto-sized
                ' row is never thinner than a standard row.
                If H < DefaultRowHeight Then H = DefaultRowHeight
            End If
            ' Group rows get a filled background and blue text in a bold font. The bold font is
            ' derived from whichever of VTFont or CVFont was picked above and is tracked for
            ' disposal.
            If BrameNix.Converts.ToStr(.Item("State"), "") = "Nhom" Then
                BGB = Track(Owned, New SolidBrush(Color_GroupBG))
                FBrush = Brushes.Blue
                ' HasNhom is class state and is not reset here, so once any group row has been
                ' drawn it stays True for the ZM999 check on later rows.
                HasNhom = True
                F = Track(Owned, New Font(F, FontStyle.Bold))
                IsNhom = True
            End If
            RName = BrameNix.Converts.ToStr(.Item("MSVT"), "")

            ' ZM999 rows take the group look only if HasNhom is already True; otherwise they keep
            ' the plain style. SUMVT rows always get the column-title background with bold blue
            ' text.
            If RName = "ZM999" Then
                If HasNhom Then
                    BGB = Track(Owned, New SolidBrush(Color_GroupBG))
                    FBrush = Brushes.Blue
                    F = Track(Owned, New Font(F, FontStyle.Bold))
                    IsNhom = True
                End If
            ElseIf RName = "SUMVT" Then
                BGB = ColumnTitleBGBrush
                FBrush = Brushes.Blue
                F = Track(Owned, New Font(F, FontStyle.Bold))
                IsNhom = True
            End If

            ' RowIndex is zero-based in the data, hence the +1 in the header text. The text
            ' rectangle starts 2 px left of the control edge and is 4 px wider than
            ' RowHeaderWidth.
            RowIndex = .Item("RowIndex")
            HCell = New Rectangle(-2, T, RowHeaderWidth + 4, H)

            gr.DrawString(RowIndex + 1, HeaderFont, Brushes.Black, HCell, MiraLio.mStringFormats.StrFormatBottomCenter)
            ' Registers the header rectangle with SheetView under this RowIndex, without the
            ' padding used for the text.
            SheetView.RowAdd(RowIndex, New Rectangle(0, T, RowHeaderWidth, H))

            ' L is the running left edge for the next cell, and HCell is the last drawn
            ' full-height cell; each column adds HCell.Width to L before placing itself. Starting
            ' with an empty HCell makes the first visible column begin exactly at RowHeaderWidth.
            ' A skipped column leaves HCell untouched, so the next column still lands right after
            ' the last drawn one.
            L = RowHeaderWidth
            HCell = New Rectangle(0, 0, 0, 0)


            'vẽ cột Nhóm


            If ColWidths(ColIndex_State) > 0 AndAlso ColIndex_State >= StartColumn Then
                ' The State column draws only its right border, and its width comes from
                ' Me.Item(0).
                HCell = New Rectangle(L, T, Me.Item(0), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)

            End If

            Val = .Item("STT")

            'vẽ cột STT
            If ColWidths(ColIndex_STT) > 0 AndAlso ColIndex_STT >= StartColumn Then
                ' Non-VatTu rows show the number in parentheses only when HienSTTCV is on, e.g. 3
                ' becomes (3); otherwise the cell is blank.
                If Not IsVatTu Then
                    If HienSTTCV Then Val = "(" & Val & ")" Else Val = ""
                End If
                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_STT), H - 1)
                ' The fill is inset 1 px on the left and top so it leaves the previous column line
                ' and the row's top line visible. Every column below uses the same inset.
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_STT) - 1, H - 1))

                ' The check is on the text, so a bare 0 is hidden, while a "(0)" built for a
                ' non-VatTu row is still drawn.
                If Val <> "0" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopCenter)

                ' HCell goes back to the full-height cell so the border line and the next column's
                ' left edge use the unpadded width.
                HCell = New Rectangle(L, T, Me.Item(ColIndex_STT), H)

                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If

            Val = RName

            ' SUMVT and LVLChinhPhu rows switch to a 10 pt bold blue font for all remaining
            ' columns and blank their code cell. SUMVT also gets a horizontal rule along its top
            ' edge, running from the header to the right edge of GridRec.
            If RName = "SUMVT" Or RName = "LVLChinhPhu" Then
                FBrush = Brushes.Blue
                F = Track(Owned, New Font(VTFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point))
                If RName = "SUMVT" Then
                    gr.DrawLine(Pens.Black, RowHeaderWidth, T, GridRec.Right, T)
                End If
                Val = ""
            End If

            'vẽ cột mã vật tư
            If ColWidths(ColIndex_MSVT) > 0 AndAlso ColIndex_MSVT >= StartColumn Then
                ' For non-VatTu rows the code is hidden unless HienMSCV is on. This runs after the
                ' SUMVT/LVLChinhPhu blanking, so those rows stay blank either way.
                If Not IsVatTu AndAlso Not HienMSCV Then
                    Val = ""
                End If

                L = L + HCell.Width
                ' The text area is indented 3 px from the left border so left-aligned codes do not
                ' touch the line.
                HCell = New Rectangle(L + 3, T + 1, Me.Item(ColIndex_MSVT) - 3, H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_MSVT) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopLeft)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_MSVT), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)

            End If

            'vẽ cột tên vật tư
            If ColWidths(ColIndex_TenVT) > 0 AndAlso ColIndex_TenVT >= StartColumn Then
                Val = .Item("TenVT")
                L = L + HCell.Width
                ' SUMVT uses a shorter text box, 3 px in from the top and 4 px less in height, and
                ' the middle-left format below. Other rows keep top-left alignment and wrap inside
                ' the column width.
                If RName = "SUMVT" Then
                    HCell = New Rectangle(L + 3, T + 3, Me.Item(ColIndex_TenVT) - 3, H - 4)
                Else
                    HCell = New Rectangle(L + 3, T + 1, Me.Item(ColIndex_TenVT) - 3, H - 2)
                End If
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_TenVT) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, IIf(RName = "SUMVT", MiraLio.mStringFormats.StrFormatMiddleLeft, MiraLio.mStringFormats.StrFormatTopLeft))

                HCell = New Rectangle(L, T, Me.Item(ColIndex_TenVT), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
            'vẽ cột đơn vị tính
            If ColWidths(ColIndex_DVTinh) > 0 AndAlso ColIndex_DVTinh >= StartColumn Then
                Val = .Item("DVTinh")

                ' The unit is hidden for non-VatTu rows when HienDVCV is off, following the same
                ' pattern as the STT and MSVT switches.
                If Not IsVatTu AndAlso Not HienDVCV Then
                    Val = ""
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_DVTinh), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_DVTinh) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopCenter)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_DVTinh), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If

            'vẽ cột KLTC
            If ColWidths(ColIndex_KLTC) > 0 AndAlso ColIndex_KLTC >= StartColumn Then
                ' Quantities are formatted with 4 decimals through FormatDouble and drawn
                ' right-aligned; an empty result draws nothing.
                Val = BrameNix.Converts.FormatDouble(.Item("KLTC"), 4, False, True)

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_KLTC), H - 1)

                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_KLTC) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_KLTC), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)

            End If
            ''vẽ cột KLDinhmuc
            If ColWidths(ColIndex_KLDM) > 0 AndAlso ColIndex_KLDM >= StartColumn Then
                Val = BrameNix.Converts.FormatDouble(.Item("KLDM"), 4, False, True)

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_KLDM), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_KLDM) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_KLDM), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)

            End If

            ' khối lượng hao hụt
            If ColWidths(ColIndex_KLHS) > 0 AndAlso ColIndex_KLHS >= StartColumn Then
                Val = BrameNix.Converts.FormatDouble(.Item("KLHS"), 4, False, True)
                ' A KLHS of exactly 1 becomes an empty cell, so only factors other than 1 are
                ' displayed.
                If .Item("KLHS") = 1 Then Val = ""
                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_KLHS), H - 1)

                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_KLHS) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_KLHS), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)

            End If

            ' ''vẽ cột KL Dự toán'
            If ColWidths(ColIndex_KLVT) > 0 AndAlso ColIndex_KLVT >= StartColumn Then
                ' KLVT is read as text, wrapped in a WelroVan.Range at (1,1), and that Range's
                ' Value is what gets formatted, not the raw field.
                Val = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("KLVT"), "")).Value
                ' Decimal places follow Round_THM_KLVT but are capped at 4, e.g. a setting of 6
                ' formats with 4 decimals and a setting of 2 with 2.
                Val = BrameNix.Converts.FormatDouble(Val, IIf(Round_THM_KLVT > 4, 4, Round_THM_KLVT), False, True)

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_KLVT), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_KLVT) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_KLVT), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If

            ''giá gốc
            If ColWidths(ColIndex_GiaGoc) > 0 AndAlso ColIndex_GiaGoc >= StartColumn Then
                Val = .Item("GiaGoc")

                ' All money columns share one rule. Values under 1000 in magnitude get one
                ' decimal, with a trailing zero decimal stripped, and larger values get none. For
                ' example, 12.5 keeps .5, 12 loses its zero decimal and shows as 12, and 1500.7
                ' shows with no decimals. Text that ToDbl cannot read takes the fallback 0 passed
                ' to it, and so goes down the one-decimal branch.
                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    ' Cuts the last two characters, the Derchar and the 0, so whole amounts below
                    ' 1000 show without a decimal part.
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_GiaGoc), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_GiaGoc) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_GiaGoc), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
            ' The TTGiaGoc amount uses the same under-1000 decimal rule as GiaGoc.
            If ColWidths(ColIndex_TTGiaGoc) > 0 AndAlso ColIndex_TTGiaGoc >= StartColumn Then
                Val = .Item("TTGiaGoc")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_TTGiaGoc), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_TTGiaGoc) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_TTGiaGoc), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If

            ' ''giá tổng hợp
            If ColWidths(ColIndex_GiaTB) > 0 AndAlso ColIndex_GiaTB >= StartColumn Then
                Val = .Item("GiaTB")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_GiaTB), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_GiaTB) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_GiaTB), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
            If ColWidths(ColIndex_TTGiaTB) > 0 AndAlso ColIndex_TTGiaTB >= StartColumn Then
                Val = .Item("TTGiaTB")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_TTGiaTB), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_TTGiaTB) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_TTGiaTB), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
            ' The price-difference columns follow the same formatting and layout as the price
            ' columns before them.
            If ColWidths(ColIndex_CLGiaTB) > 0 AndAlso ColIndex_CLGiaTB >= StartColumn Then
                Val = .Item("CLGiaTB")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_CLGiaTB), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_CLGiaTB) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_CLGiaTB), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
            If ColWidths(ColIndex_TTCLGiaTB) > 0 AndAlso ColIndex_TTCLGiaTB >= StartColumn Then
                Val = .Item("TTCLGiaTB")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_TTCLGiaTB), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_TTCLGiaTB) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_TTCLGiaTB), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
            ''bu gia
            If ColWidths(ColIndex_BuGia) > 0 AndAlso ColIndex_BuGia >= StartColumn Then
                ' BuGia and TTBuGia reuse the under-1000 rule and top-right alignment.
                Val = .Item("BuGia")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_BuGia), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_BuGia) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_BuGia), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
            ''thành tiền bu gia
            If ColWidths(ColIndex_TTBuGia) > 0 AndAlso ColIndex_TTBuGia >= StartColumn Then
                Val = .Item("TTBuGia")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_TTBuGia), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_TTBuGia) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)

                HCell = New Rectangle(L, T, Me.Item(ColIndex_TTBuGia), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
            ''giá hiện trường
            If ColWidths(ColIndex_GiaHT) > 0 AndAlso ColIndex_GiaHT >= StartColumn Then
                ' GiaHT is formatted the same way; only its TT and TTCL amount columns below treat
                ' SUMVT specially.
                Val = .Item("GiaHT")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_GiaHT), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_GiaHT) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)
                HCell = New Rectangle(L, T, Me.Item(ColIndex_GiaHT), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If

            If ColWidths(ColIndex_TTGiaHT) > 0 AndAlso ColIndex_TTGiaHT >= StartColumn Then
                Val = .Item("TTGiaHT")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_TTGiaHT), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_TTGiaHT) - 1, H - 1))
                ' Only the SUMVT row centers this amount vertically, in line with its middle-left
                ' TenVT label; other rows stay top-right.
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, IIf(RName = "SUMVT", MiraLio.mStringFormats.StrFormatMiddleRight, MiraLio.mStringFormats.StrFormatTopRight))
                HCell = New Rectangle(L, T, Me.Item(ColIndex_TTGiaHT), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)

            End If
            ''chenh lech
            If ColWidths(ColIndex_CLGiaHT) > 0 AndAlso ColIndex_CLGiaHT >= StartColumn Then
                Val = .Item("CLGiaHT")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_CLGiaHT), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_CLGiaHT) - 1, H - 1))
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, MiraLio.mStringFormats.StrFormatTopRight)
                HCell = New Rectangle(L, T, Me.Item(ColIndex_CLGiaHT), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
            If ColWidths(ColIndex_TTCLGiaHT) > 0 AndAlso ColIndex_TTCLGiaHT >= StartColumn Then
                Val = .Item("TTCLGiaHT")

                If Math.Abs(BrameNix.Converts.ToDbl(Val, 0)) < 1000 Then
                    Val = BrameNix.Converts.FormatDouble(Val, 1, False, True)
                    If Val.EndsWith(Derchar & "0") Then Val = Val.Substring(0, Val.Length - 2)
                Else
                    Val = BrameNix.Converts.FormatDouble(Val, 0, False, True)
                End If

                L = L + HCell.Width
                HCell = New Rectangle(L, T + 1, Me.Item(ColIndex_TTCLGiaHT), H - 1)
                If IsNhom Then gr.FillRectangle(BGB, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_TTCLGiaHT) - 1, H - 1))
                ' Same SUMVT vertical centering as the TTGiaHT column.
                If Val <> "" Then gr.DrawString(Val, F, FBrush, HCell, IIf(RName = "SUMVT", MiraLio.mStringFormats.StrFormatMiddleRight, MiraLio.mStringFormats.StrFormatTopRight))
                HCell = New Rectangle(L, T, Me.Item(ColIndex_TTCLGiaHT), H)
                gr.DrawLine(Pens.Black, HCell.Right, HCell.Top, HCell.Right, HCell.Bottom)
            End If
        End With

        ' T is ByRef, so advancing it here hands the caller the top edge for the next row.
        T = T + H
        ' Adding the last drawn cell's width gives the right edge of the visible columns, which
        ' ends the bottom line.
        L = L + HCell.Width

        ' The bottom border is drawn in two pieces: the header part with HeaderGridPen, and the
        ' cell part with GridDotPen starting 2 px past the header.
        gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
        gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, L, T)

        ' Disposal runs after all drawing because F and BGB may refer to tracked objects up to the
        ' last column.
        For Each D As IDisposable In Owned
            D.Dispose()
        Next

    End Sub

    ''' <summary>
    ''' Adds Item to Owned and returns it unchanged with its own type. This lets a new Font or
    ''' SolidBrush be created, registered for disposal and assigned in one expression.
    ''' </summary>
    Private Shared Function Track(Of TItem As IDisposable)(ByVal Owned As System.Collections.Generic.List(Of IDisposable), ByVal Item As TItem) As TItem
        Owned.Add(Item)
        Return Item
    End Function

#End Region
#End Region
End Class
