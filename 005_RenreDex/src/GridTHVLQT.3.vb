' Paints a single data row of the materials and price grid onto a Graphics surface, walking the
' visible columns from left to right and moving the caller's vertical cursor down by the row's
' height. The height comes from the row's Height field; when that is zero, it is measured from the
' wrapped name text and never falls below DefaultRowHeight. For each drawn column, the left edge L
' moves by the width of the previous drawn rectangle, the cell text is formatted and drawn, and a
' right border line follows. The row-header number is drawn too, and its rectangle is passed to
' SheetView through RowAdd. Because T is shared by reference, callers must pass the same variable
' to successive calls in row order, so each row starts where the previous one ended.
Imports System.Data.SqlClient
Imports System.Math
Imports RenreDex.GridTHTT
Imports RenreDex.GridPL
Imports RenreDex.EditBoxThem
Imports RenreDex.MaHieu
Imports MiraLio.mConstant
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports MiraLio
Imports BrameNix
Imports VeltaRa.ApiRequest.EtaKhoiTao
Imports ElriNia
Imports ElriNia.D_TaiSan

Partial Public Class GridTHVLQT
    Inherits System.Windows.Forms.UserControl

#Region "-----------------Grid"

    ''' <summary>
    ''' gr and T are passed by reference, and T is the top y of this row on entry and the top of the
    ''' next row on exit. IsVatTu picks the font and brush for the whole row. isVLMKhac only affects
    ''' the HSGiaTB column, which it leaves blank.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, DR As DataRow, ByRef T As Integer, IsVatTu As Boolean, isVLMKhac As Boolean)

        Dim CantId As String
        Dim RowIndex As Integer
        Dim rec As Rectangle
        Dim L, H As Integer
        Dim MaSo As String
        Dim f As Font, b As SolidBrush
        ' DataRange is reassigned only in the KLHS column, where its numeric value is needed after
        ' the text has been formatted.
        Dim DataRange As New WelroVan.Range(-1, -1, 0, 0)

        ' Rows flagged IsVatTu are drawn black in VTFont. All other rows are drawn gray in CVFont,
        ' unless the MSVT check below swaps in the bold blue style.
        If IsVatTu Then
            f = mFonts.VTFont : b = Brushes.Black
        Else
            f = mFonts.CVFont : b = Brushes.Gray
        End If

        With DR

            H = CInt(.Item("Height"))
            ' A negative height hides the row completely: nothing is drawn, SheetView gets no
            ' entry, and T is not advanced, so the next row takes this row's place.
            If H < 0 Then Exit Sub

            ' Zero means auto height. The name text is measured wrapped to the TenVT column width
            ' in a layout box 100 high. For example, a measured height of 34 with DefaultRowHeight
            ' 20 gives 34, while a one-line name measuring 12 is raised to 20.
            If H = 0 Then
                CantId = CStr(.Item("TenVT"))
                If CantId <> "" Then
                    H = CInt(gr.MeasureString(CantId, f, New SizeF(CSng(Me(ColIndex_TenVT)), 100)).Height)
                End If
                If H < Me.DefaultRowHeight Then H = Me.DefaultRowHeight
            End If

            ' RowIndex is zero-based and the header shows it plus one, so RowIndex 4 is labelled
            ' "5".
            RowIndex = CInt(.Item("RowIndex"))
            ' The label rectangle starts 2 pixels left of the header and is 4 pixels wider, giving
            ' the centred number a little room on both sides of the header band.
            rec = New Rectangle(-2, T, Me.RowHeaderWidth + 4, H)

            gr.DrawString(CStr(RowIndex + 1), mFonts.HeaderFont, Brushes.Black, rec, StrFormatBottomCenter)
            ' The rectangle given to SheetView spans exactly the header width at this row's top
            ' and height, unlike the padded label rectangle above.
            SheetView.RowAdd(RowIndex, New Rectangle(0, T, Me.RowHeaderWidth, H))

            ' L starts at the right edge of the row header. rec is zeroed so that, when the State
            ' column is not drawn, the first "L = L + rec.Width" adds nothing.
            L = Me.RowHeaderWidth
            rec = New Rectangle(0, 0, 0, 0)

            ' The State column draws only its right border and no text. L is not advanced before
            ' it because it is the first column after the header.
            If Me.ColWidths(ColIndex_State) > 0 AndAlso ColIndex_State >= StartColumn Then
                rec = New Rectangle(L, T, Me(0), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' STT is read before the visibility check, but it is only used inside it. On
            ' non-material rows it becomes "(n)" when HienSTTCV is set and is blank otherwise, so
            ' work item 3 shows as "(3)".
            CantId = CStr(.Item("STT"))
            If Me.ColWidths(ColIndex_STT) > 0 AndAlso ColIndex_STT >= StartColumn Then
                If Not IsVatTu Then
                    If HienSTTCV Then
                        CantId = "(" & CantId & ")"
                    Else
                        CantId = ""
                    End If
                End If

                ' Every column follows the same pattern. L moves past the previous drawn
                ' rectangle, the text box is inset by 1 pixel at the top, and the border box uses
                ' the full height. A hidden column leaves rec unchanged, so the next visible
                ' column still moves by the right width.
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_STT), H - 1)
                ' An STT of "0" is not drawn.
                If CantId <> "0" Then gr.DrawString(CantId, f, b, rec, StrFormatTopCenter)
                rec = New Rectangle(L, T, Me(ColIndex_STT), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            CantId = CStr(.Item("MSVT"))
            ' MaSo keeps the converted code for the whole method. It decides the TenVT padding,
            ' the separator line and the font disposal at the end.
            MaSo = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
            CantId = MaSo
            ' Rows coded SUMVT or LVLChinhPhu switch to blue bold 10 pt for every remaining column
            ' and hide their own code text. The font created here is the only one this method
            ' disposes.
            If MaSo = "SUMVT" Or MaSo = "LVLChinhPhu" Then
                b = Brushes.Blue
                f = New Font(mFonts.VTFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)
                ' SUMVT rows draw a line along their top from the row header to the grid's right
                ' edge, marking them off from the rows above.
                If MaSo = "SUMVT" Then gr.DrawLine(Pens.Black, RowHeaderWidth, T, GridRec.Right, T)
                CantId = ""
            End If

            If Me.ColWidths(ColIndex_MSVT) > 0 AndAlso ColIndex_MSVT >= StartColumn Then
                ' For non-material rows, the code shows only when HienMSCV is set. For the two
                ' special codes it is already blank.
                If Not IsVatTu AndAlso Not HienMSCV Then CantId = ""

                L = L + rec.Width
                rec = New Rectangle(L + 3, T + 1, Me(ColIndex_MSVT) - 3, H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopLeft)
                rec = New Rectangle(L, T, Me(ColIndex_MSVT), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If Me.ColWidths(ColIndex_TenVT) > 0 AndAlso ColIndex_TenVT >= StartColumn Then
                CantId = CStr(.Item("TenVT"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)

                L = L + rec.Width
                ' SUMVT rows get 3 pixels of top padding instead of 1, and 4 pixels less height
                ' instead of 2, so the name text clears the separator line drawn at T.
                If MaSo = "SUMVT" Then
                    rec = New Rectangle(L + 3, T + 3, Me(ColIndex_TenVT) - 3, H - 4)
                Else
                    rec = New Rectangle(L + 3, T + 1, Me(ColIndex_TenVT) - 3, H - 2)
                End If

                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopLeft)
                rec = New Rectangle(L, T, Me(ColIndex_TenVT), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If Me.ColWidths(ColIndex_DVTinh) > 0 AndAlso ColIndex_DVTinh >= StartColumn Then
                CantId = CStr(.Item("DVTinh"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                ' The unit is hidden on non-material rows unless HienDVCV is set.
                If Not IsVatTu AndAlso Not HienDVCV Then CantId = ""

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_DVTinh), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopCenter)
                rec = New Rectangle(L, T, Me(ColIndex_DVTinh), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If Me.ColWidths(ColIndex_KLTC) > 0 AndAlso ColIndex_KLTC >= StartColumn Then
                CantId = CStr(.Item("KLTC"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                ' KLTC is shown with a fixed 4 decimals and right-aligned, like the other quantity
                ' columns.
                CantId = Converts.FormatDouble(CantId, 4)

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_KLTC), H - 1)

                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_KLTC), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If Me.ColWidths(ColIndex_KLDM) > 0 AndAlso ColIndex_KLDM >= StartColumn Then
                ' This value is formatted straight from the row item, without the WelroVan.Range
                ' conversion the other columns use.
                CantId = Converts.FormatDouble(.Item("KLDM"), 4)

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_KLDM), H - 1)

                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_KLDM), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If Me.ColWidths(ColIndex_KLHS) > 0 AndAlso ColIndex_KLHS >= StartColumn Then
                CantId = CStr(.Item("KLHS"))
                DataRange = New MiraLio.WelroVan.Range(1, 1, CantId)
                CantId = CStr(DataRange.Value)
                CantId = Converts.FormatDouble(CantId, 4)
                ' The numeric value, not the formatted text, is compared with 1. A coefficient of
                ' exactly 1 leaves the cell blank, so only coefficients that change the quantity
                ' are shown.
                If Converts.ToDbl(DataRange.Value, 0) = 1 Then CantId = ""

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_KLHS), H - 1)

                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_KLHS), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If Me.ColWidths(ColIndex_KLVT) > 0 AndAlso ColIndex_KLVT >= StartColumn Then
                CantId = CType(New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("KLVT"))).Value, String)
                ' The decimal count follows Round_THVL_KLVT but is capped at 4. A setting of 6
                ' gives 4 decimals, and a setting of 3 gives 3.
                CantId = Converts.FormatDouble(CantId, CInt(IIf(Round_THVL_KLVT > 4, 4, Round_THVL_KLVT)))

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_KLVT), H - 1)

                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_KLVT), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If Me.ColWidths(ColIndex_GiaGoc) > 0 AndAlso ColIndex_GiaGoc >= StartColumn Then
                CantId = CStr(.Item("GiaGoc"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                ' Money values under 1000 in absolute size get one decimal, and a trailing decimal
                ' separator followed by "0" is then removed. So 250 becomes "250", 12.5 keeps one
                ' decimal, and 1500.7 is shown as a whole number. Text that does not convert
                ' counts as 0 and takes the under-1000 branch.
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    ' The trim removes two characters, the separator and the zero. This relies on
                    ' Derchar being one character long.
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_GiaGoc), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_GiaGoc), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' The total at base price uses the same under-1000 rule, so a small total keeps one
            ' decimal while larger totals are whole numbers.
            If Me.ColWidths(ColIndex_TTGiaGoc) > 0 AndAlso ColIndex_TTGiaGoc >= StartColumn Then
                CantId = CStr(.Item("TTGiaGoc"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_TTGiaGoc), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_TTGiaGoc), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If


            ' The average-price group (GiaTB, its total, the difference and the difference total)
            ' repeats the GiaGoc formatting. The columns are drawn in a fixed order because each
            ' left edge depends on the previous drawn column.
            If Me.ColWidths(ColIndex_GiaTB) > 0 AndAlso ColIndex_GiaTB >= StartColumn Then
                CantId = CStr(.Item("GiaTB"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_GiaTB), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_GiaTB), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' The line for the GiaTB total also reads its value through WelroVan.Range before
            ' formatting, as every money column does.
            If Me.ColWidths(ColIndex_TTGiaTB) > 0 AndAlso ColIndex_TTGiaTB >= StartColumn Then
                CantId = CStr(.Item("TTGiaTB"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_TTGiaTB), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_TTGiaTB), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If


            ' A negative difference uses its absolute size for the 1000 threshold. So -250 also
            ' gets the one-decimal form with the trailing zero removed.
            If Me.ColWidths(ColIndex_CLGiaTB) > 0 AndAlso ColIndex_CLGiaTB >= StartColumn Then
                CantId = CStr(.Item("CLGiaTB"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_CLGiaTB), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_CLGiaTB), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If


            ' This is the last column of the average-price group. Its border is also the left edge
            ' for the coefficient column that follows.
            If Me.ColWidths(ColIndex_TTCLGiaTB) > 0 AndAlso ColIndex_TTCLGiaTB >= StartColumn Then
                CantId = CStr(.Item("TTCLGiaTB"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_TTCLGiaTB), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_TTCLGiaTB), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            'drawline HeSoGiaTB
            If Me.ColWidths(ColIndex_HSGiaTB) > 0 AndAlso ColIndex_HSGiaTB >= StartColumn Then
                ' For isVLMKhac rows the coefficient is left blank but the column still takes its
                ' width, so the later columns stay aligned.
                If isVLMKhac Then
                    CantId = ""
                Else
                    ' Hệ số
                    CantId = Converts.FormatDouble(.Item("HSGiaTB"), AppMain.DA.CongTrinh.Round_HeSo, False)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_HSGiaTB), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_HSGiaTB), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If


            ' line GiaTBxHS
            If Me.ColWidths(ColIndex_GiaTBxHS) > 0 AndAlso ColIndex_GiaTBxHS >= StartColumn Then
                ' The coefficient-adjusted price and its totals return to the money formatting
                ' used above.
                CantId = CStr(.Item("GiaTBxHS"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_GiaTBxHS), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_GiaTBxHS), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            'drawline ThanhTienTBxHS
            If Me.ColWidths(ColIndex_TTGiaTBxHS) > 0 AndAlso ColIndex_TTGiaTBxHS >= StartColumn Then

                ' Same formatting as the adjusted price. Only the source field changes.
                CantId = CStr(.Item("TTGiaTBxHS"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_TTGiaTBxHS), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_TTGiaTBxHS), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' line ChenhLechGiaTBxHS
            If Me.ColWidths(ColIndex_CLGiaTBxHS) > 0 AndAlso ColIndex_CLGiaTBxHS >= StartColumn Then
                ' The adjusted-price difference can be negative, and the threshold test uses Abs
                ' to handle that.
                CantId = CStr(.Item("CLGiaTBxHS"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_CLGiaTBxHS), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_CLGiaTBxHS), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' dòng line ChenhLech Thanh Tien Gia TB xHS
            If Me.ColWidths(ColIndex_TTCLGiaTBxHS) > 0 AndAlso ColIndex_TTCLGiaTBxHS >= StartColumn Then
                ' This is the last column of the coefficient-adjusted group.
                CantId = CStr(.Item("TTCLGiaTBxHS"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_TTCLGiaTBxHS), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_TTCLGiaTBxHS), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' line CuocVC
            If Me.ColWidths(ColIndex_CuocVC) > 0 AndAlso ColIndex_CuocVC >= StartColumn Then
                ' Freight per unit follows the money formatting, so a freight of 80 with a zero
                ' decimal is shown as "80".
                CantId = CStr(.Item("CuocVC"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_CuocVC), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_CuocVC), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' line TTCuocVC
            If Me.ColWidths(ColIndex_TTCuocVC) > 0 AndAlso ColIndex_TTCuocVC >= StartColumn Then
                ' The freight total is formatted the same way and is placed right after the
                ' freight column.
                CantId = CStr(.Item("TTCuocVC"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_TTCuocVC), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_TTCuocVC), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' line Giá thực hiện
            If Me.ColWidths(ColIndex_GiaHT) > 0 AndAlso ColIndex_GiaHT >= StartColumn Then
                ' The execution-price group (GiaHT, its total, the difference and the difference
                ' total) closes the row with the same formatting.
                CantId = CStr(.Item("GiaHT"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_GiaHT), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_GiaHT), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If


            ' A large total such as 125000.4 goes to the whole-number branch and shows no
            ' decimals.
            If Me.ColWidths(ColIndex_TTGiaHT) > 0 AndAlso ColIndex_TTGiaHT >= StartColumn Then
                CantId = CStr(.Item("TTGiaHT"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_TTGiaHT), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_TTGiaHT), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If


            ' The difference for the execution price follows the same small-value trim.
            If Me.ColWidths(ColIndex_CLGiaHT) > 0 AndAlso ColIndex_CLGiaHT >= StartColumn Then
                CantId = CStr(.Item("CLGiaHT"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_CLGiaHT), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_CLGiaHT), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' line  Thành tiền chênh lệch giá HT
            If Me.ColWidths(ColIndex_TTCLGiaHT) > 0 AndAlso ColIndex_TTCLGiaHT >= StartColumn Then

                ' This is the rightmost column. The border drawn here sets the extent of the row's
                ' bottom line below.
                CantId = CStr(.Item("TTCLGiaHT"))
                CantId = CStr(New MiraLio.WelroVan.Range(1, 1, CantId).Value)
                If Abs(Converts.ToDbl(CantId, 0)) < 1000 Then
                    CantId = Converts.FormatDouble(CantId, 1)
                    If CantId.EndsWith(Derchar & "0") Then CantId = CantId.Substring(0, CantId.Length - 2)
                Else
                    CantId = Converts.FormatDouble(CantId, 0)
                End If

                L = L + rec.Width
                rec = New Rectangle(L, T + 1, Me(ColIndex_TTCLGiaHT), H - 1)
                If CantId <> "" Then gr.DrawString(CantId, f, b, rec, StrFormatTopRight)
                rec = New Rectangle(L, T, Me(ColIndex_TTCLGiaHT), H)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' T moves down by this row's height, so the next call draws directly beneath it.
            T += H

            ' After this step L is the right edge of the last drawn column. If no column after the
            ' header was drawn, rec is still empty and L stays at RowHeaderWidth.
            L += rec.Width

            ' The bottom edge is drawn in two parts: a solid header-pen line under the row number,
            ' and a dotted line that spans only the drawn columns.
            gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, L, T)
            ' Only the bold font created for SUMVT or LVLChinhPhu rows is disposed. The shared
            ' mFonts fonts are left alone because they outlive this call.
            If MaSo = "SUMVT" Or MaSo = "LVLChinhPhu" Then f.Dispose()

        End With

    End Sub

#End Region

End Class
