' Paints a spreadsheet-like grid into the picture box's bitmap and starts in-place editing of its
' title row. _Draw gets a Graphics for the bitmap, clears SheetView's row list and draws the
' headers. It then calls DrawData, which selects and sorts the rows to show and hands each to
' DrawDataRow. A vertical position is passed ByRef through these calls, so each row starts where
' the previous one ended. _Draw repeats the whole pass until the row header width fits the largest
' visible row number, then adds the column letters and the selection overlay. BeginEdit places
' txt_Focus over the selected cell when that cell is in row 0.
Imports MiraLio
Imports RenreDex.Zendaria.Utils
Imports System.Drawing.Drawing2D
Imports BrameNix
Imports RenreDex.Zendaria.WelroVan
Imports FenveVia
Imports MivaTix
Imports BrameNix.TinhGiaNC

Partial Public Class GridPTVTQT
    Inherits UserControl

    ''' <summary>
    ''' Draws one data row with its top at T and adds the row height to T, which is how DrawData
    ''' learns where the next row starts. Any exception is reported and swallowed; if it happens
    ''' before T is advanced, the next row is drawn over the same place.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
        Try
            Dim s As String
            Dim RowIndex As Integer
            Dim RRH As Rectangle
            Dim RH As Integer
            Dim L As Integer
            Dim bRowDamMay As Boolean = True
            Dim RowID As Integer
            Dim RowBrush As SolidBrush
            Dim ValueFont As Drawing.Font
            Dim Rg As New WelroVan.Range(-1, -1)
            Dim bDongGhiChu As Boolean = False
            Dim RowBG As New SolidBrush(Color_GroupBG)
            Dim RowBGX As New SolidBrush(Color.White)
            ' Rows with a positive STT use CellFont; rows with STT zero or below use VTFont.
            RowID = DR("STT")

            If RowID > 0 Then
                ValueFont = CellFont
            Else
                ValueFont = VTFont
            End If

            s = DR("MSCV")
            ' Rows whose MSCV is exactly one of the four group codes are drawn in blue, and their
            ' code column is left blank further down.
            bRowDamMay = s = "VL" Or s = "VLP" Or s = "NC" Or s = "M"
            If bRowDamMay Then
                RowBrush = CType(Brushes.Blue, SolidBrush)
            Else
                RowBrush = CType(Brushes.Black, SolidBrush)
            End If

            With DR
                RH = .Item("Height")
                ' A negative Height hides the row: nothing is drawn, nothing is registered in
                ' SheetView, and T does not move.
                If RH < 0 Then Exit Sub
                ' Height 0 means auto-size. The TenCV text is measured wrapped to the TenCV column
                ' width, and the result is raised to at least DefaultRowHeight. The Single height
                ' is rounded when stored in the Integer, so a measured 34.4 gives 34.
                If RH = 0 Then 'AutoSize
                    s = .Item("TenCV")
                    Rg.FromStr(1, 1, s)
                    s = Rg.Value
                    If s <> "" Then
                        RH = gr.MeasureString(s, ValueFont, New SizeF(Me(ColIndex_TenCV), 100)).Height
                    End If
                    If RH < DefaultRowHeight Then RH = DefaultRowHeight
                End If
                RowIndex = .Item("RowIndex")
                ' The header shows RowIndex + 1, so row index 0 is labelled 1. The text rectangle
                ' starts 2 px left and is 4 px wider than the header so narrow headers still fit
                ' the digits.
                RRH = New Rectangle(-2, T, RowHeaderWidth + 4, RH)
                gr.DrawString(CStr(RowIndex + 1), HeaderFont, Brushes.Black, RRH, StrFormatBottomCenter)
                ' Records this row's header rectangle under its RowIndex. _Draw clears this list
                ' before each pass.
                SheetView.RowAdd(RowIndex, New Rectangle(0, T, RowHeaderWidth, RH))
                L = RowHeaderWidth
                ' Resetting RRH to empty makes the first visible column's L += RRH.Width add
                ' nothing when the State column is hidden.
                RRH = New Rectangle(0, 0, 0, 0)

                s = BrameNix.Converts.ToStr(DR.Item("MSCV")).Trim
                ' A trimmed MSCV starting with "#" marks a note row. Every cell of a note row gets
                ' the group background and the bold 10 font, and solid lines are drawn above and
                ' below it.
                bDongGhiChu = s.StartsWith("#")
                If bDongGhiChu Then RowBGX = RowBG : ValueFont = BaseFonts_10Bold

                ' The State column gets only a background and a right border, no text. L is not
                ' advanced here; the next column adds RRH.Width itself.
                If ColWidths(ColIndex_State) > 0 Then
                    RRH = New Rectangle(L, T, Me(0), RH)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_State) - 1, RH - 1))
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If


                'cot 0
                If ColWidths(ColIndex_STT) > 0 Then
                    ' An STT of 0 is left blank, so rows with RowID 0 show no number.
                    s = RowID
                    ' Each column follows the same steps. L is moved right by the previous
                    ' column's RRH width, and the background is filled with a 1 px inset. The text
                    ' goes in a slightly inset rectangle, then RRH is reset to the full cell to
                    ' draw the right border. A column with width 0 or less is skipped entirely, so
                    ' L does not move for it.
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_STT), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_STT) - 1, RH - 1))
                    If s <> "0" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopCenter)
                    RRH = New Rectangle(L, T, Me(ColIndex_STT), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If

                'cot 1
                If ColWidths(ColIndex_MSCV) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(DR.Item("MSCV")))
                    s = Rg.Value
                    ' For RowID 0 rows the code is hidden unless HienMSVT is set or it is a note
                    ' row. Group rows always hide it on the next line.
                    If Not HienMSVT AndAlso RowID = 0 And Not s.StartsWith("#") Then s = ""
                    If bRowDamMay Then s = ""

                    L += RRH.Width
                    ' The text rectangle is inset 3 px from the left edge so left-aligned text
                    ' does not touch the border.
                    RRH = New Rectangle(L + 3, T + 1, Me(ColIndex_MSCV) - 3, RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_MSCV) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopLeft)
                    RRH = New Rectangle(L, T, Me(ColIndex_MSCV), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If

                'cot 2
                If ColWidths(ColIndex_TenCV) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(DR.Item("TenCV")))
                    s = Rg.Value

                    L += RRH.Width
                    RRH = New Rectangle(L + 3, T + 1, Me(ColIndex_TenCV) - 3, RH - 2)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_TenCV) - 1, RH - 1))
                    If s <> "" Then
                        ' Plain RowID 0 rows (not group, not note) get a " - " prefix to show as
                        ' sub-items, so "Cement" is drawn as " - Cement".
                        If Not bRowDamMay And Not bDongGhiChu Then
                            If RowID = 0 Then s = " - " & s
                        End If
                        ' The name is vertically centred, unlike the other columns, which are
                        ' top-aligned; its rectangle is 2 px shorter than the row.
                        gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatMiddleLeft)
                    End If
                    RRH = New Rectangle(L, T, Me(ColIndex_TenCV), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If

                'cot 3
                If ColWidths(ColIndex_DVTinh) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(.Item("DVTinh")))
                    s = Rg.Value
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_DVTinh), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_DVTinh) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopCenter)
                    RRH = New Rectangle(L, T, Me(ColIndex_DVTinh), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If

                'cot 4
                If ColWidths(ColIndex_KLTC) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(DR.Item("KLTC")))
                    s = Rg.Value
                    ' The text is parsed with a default of 0, so empty or non-numeric values are
                    ' formatted as 0 with Round_KL decimals before display.
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), Round_KL, , True)
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_KLTC), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_KLTC) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_KLTC), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If

                'cot 5
                If ColWidths(ColIndex_KLDM) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(DR.Item("KLDM")))
                    s = Rg.Value
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), Round_KL, , True)
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_KLDM), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_KLDM) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_KLDM), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If

                If ColWidths(ColIndex_HeSo) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(DR.Item("HeSo")))
                    s = Rg.Value
                    ' The coefficient shows at least 4 decimals: Round_KL 2 gives 4 and Round_KL 5
                    ' gives 5. A raw value equal to 1 is blanked, since a coefficient of 1 changes
                    ' nothing.
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), Math.Max(Round_KL, 4), , True)
                    If BrameNix.Converts.ToDbl(Rg.Value, 0) = 1 Then s = ""
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_HeSo), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_HeSo) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_HeSo), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If
                'cot 6
                If ColWidths(ColIndex_KLVT) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(DR.Item("KLVT")))
                    s = Rg.Value
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), Round_KL, , True)
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_KLVT), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_KLVT) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_KLVT), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If

                'cot 7
                If ColWidths(ColIndex_GiaGoc) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(.Item("GiaGoc")))
                    s = Rg.Value
                    ' Price and amount columns from here on are all formatted with 0 decimals and
                    ' right-aligned.
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), 0, , True)
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_GiaGoc), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaGoc) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_GiaGoc), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If
                'cot 8
                If ColWidths(ColIndex_TTGiaGoc) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(.Item("TTGiaGoc")))
                    s = Rg.Value
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), 0, , True)
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_TTGiaGoc), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_TTGiaGoc) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_TTGiaGoc), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If
                'cot 9
                If ColWidths(ColIndex_GiaTB) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(.Item("GiaTB")))
                    s = Rg.Value
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), 0, , True)
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_GiaTB), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaTB) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_GiaTB), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If
                'cot 10
                If ColWidths(ColIndex_TTGiaTB) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(.Item("TTGiaTB")))
                    s = Rg.Value
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), 0, , True)
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_TTGiaTB), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_TTGiaTB) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_TTGiaTB), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If
                'cot 12
                If ColWidths(ColIndex_GiaHT) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(.Item("GiaHT")))
                    s = Rg.Value
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), 0, , True)
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_GiaHT), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaHT) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_GiaHT), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If
                'cot 14
                If ColWidths(ColIndex_TTGiaHT) > 0 Then
                    Rg = New Range(BrameNix.Converts.ToStr(.Item("TTGiaHT")))
                    s = Rg.Value
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), 0, , True)
                    L += RRH.Width
                    RRH = New Rectangle(L, T + 1, Me(ColIndex_TTGiaHT), RH - 1)
                    gr.FillRectangle(RowBGX, New Rectangle(L + 1, T + 1, Me(ColIndex_TTGiaHT) - 1, RH - 1))
                    If s <> "" Then gr.DrawString(s, ValueFont, RowBrush, RRH, StrFormatTopRight)
                    RRH = New Rectangle(L, T, Me(ColIndex_TTGiaHT), RH)
                    gr.DrawLine(Pens.Black, RRH.Right, RRH.Top, RRH.Right, RRH.Bottom)
                End If

            End With

            ' After the last column, L is the right edge of the drawn cells and T is the top of
            ' the next row. The short line under the header cell separates row numbers.
            T += RH
            L += RRH.Width
            gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            ' Note rows get solid lines on both edges. Other rows get a dotted bottom line, and a
            ' solid top line only when RowID is positive, so RowID 0 rows below a numbered row are
            ' separated by dots only.
            If bDongGhiChu Then
                gr.DrawLine(GridPen, RowHeaderWidth, T - RH, L, T - RH)
                gr.DrawLine(GridPen, RowHeaderWidth, T, L, T)
            Else
                If RowID > 0 Then gr.DrawLine(GridPen, RowHeaderWidth, T - RH, L, T - RH)
                gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, L, T)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.DrawDataRow")
        End Try

    End Sub

    ''' <summary>
    ''' Draws the visible data rows from StartRow downwards and leaves T at the bottom of the last
    ''' drawn row, then closes the grid with a line.
    ''' </summary>
    Private Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
        Dim DK As String
        If RowCount <= 0 Then Exit Sub
        ' Builds the DataTable.Select filter. For example, StartRow 5 with HienNC off gives
        ' "(RowIndex>=5)AND(Nhom<>'NC')". Rows are sorted by RowIndex.
        DK = "(RowIndex>=" & StartRow & ")"
        If Not HienVL Then DK += "AND(Nhom<>'VL')AND(Nhom<>'VLP')"
        If Not HienNC Then DK += "AND(Nhom<>'NC')"
        If Not HienMay Then DK += "AND(Nhom<>'M')"
        Dim aRows() As DataRow = _Data.Select(DK, "RowIndex")
        If aRows Is Nothing OrElse aRows.Length = 0 Then Exit Sub

        Dim i As Integer
        Dim s As String
        Dim bHienRow As Boolean

        For i = 0 To aRows.Length - 1
            bHienRow = True
            s = aRows(i).Item(ColIndex_MSCV)

            ' When HienTenNhomVatTu is off, group heading rows are skipped. They leave T unchanged
            ' and are not drawn.
            If Not HienTenNhomVatTu AndAlso (s = "VL" Or s = "VLP" Or s = "NC" Or s = "M") Then bHienRow = False
            If bHienRow Then

                DrawDataRow(gr, aRows(i), T)
                ' Drawing stops once T reaches the picture height, so the last row may be cut off.
                ' ViewDataRowCount is i + 1, a position in aRows that also counts skipped heading
                ' rows before it.
                If T >= Pic_Main.Height Then
                    ViewDataRowCount = i + 1
                    Exit For
                Else
                    ViewDataRowCount = i + 1
                End If
            End If
        Next

        ' Closes the grid with a line under the last drawn row, across to the grid's right edge.
        gr.DrawLine(Pens.Black, RowHeaderWidth, T, GridRec.Right, T)
    End Sub

    ''' <summary>
    ''' Public entry point; returns the same result as _Draw.
    ''' </summary>
    Public Function Draw() As Boolean
        Return _Draw()
    End Function
    Private Function _Draw() As Boolean
        ' Returns False without drawing until start-up has finished, or when the picture has no
        ' width or is no taller than the column header.
        If Not StartUpOK Then Return False
        Dim StartY As Integer
        Dim StartX As Integer
        Dim ColHeaderRect As Rectangle

        Dim i As Integer

        Try
            PicSize = Pic_Main.Size
            If PicSize.Width < 1 Or PicSize.Height <= ColumnHeaderHeight Then Return False

            ' Draws everything, then picks the header width for iMax, the last visible row index.
            ' If the width changed, the header ranges are rebuilt and the whole pass repeats. For
            ' example, StartRow 990 with 15 visible rows gives iMax 1004, which needs 34 px. If
            ' the width was 27, a second pass runs at 34 and then exits. An iMax of 10,000,000 or
            ' more keeps the current width.
            Do
                BitmapUtil.GetGraphics(gr, Pic_Main.Image, PicSize)
                SheetView.RowClear()
                gr.TextContrast = 10
                ' The grid width runs from the row header to the right edge of the MoreInfo column
                ' at the current StartColumn.
                GridRec.Width = ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - RowHeaderWidth

                DrawHeaders()

                'Vẽ phần bảng
                StartY = ColumnHeaderHeight
                StartX = RowHeaderWidth
                ' Data starts below the column header and the first five header rows drawn by
                ' DrawHeaders.
                StartY = ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2) + RowHeights(3) + RowHeights(4)
                GridRec = New Rectangle(RowHeaderWidth, StartY, GridRec.Width, 333)

                ' StartY is passed ByRef, so afterwards it holds the bottom of the last drawn row,
                ' which the line after the loop uses.
                DrawData(gr, StartY)

                Dim iMax As Integer = StartRow + ViewDataRowCount - 1
                If iMax < 1000 Then
                    If RowHeaderWidth = 27 Then Exit Do
                    RowHeaderWidth = 27 : SheetView.RowHeaderWidth = RowHeaderWidth : InitHeaderRanges()
                ElseIf iMax < 10000 Then
                    If RowHeaderWidth = 34 Then Exit Do
                    RowHeaderWidth = 34 : SheetView.RowHeaderWidth = RowHeaderWidth : InitHeaderRanges()
                ElseIf iMax < 100000 Then
                    If RowHeaderWidth = 40 Then Exit Do
                    RowHeaderWidth = 40 : SheetView.RowHeaderWidth = RowHeaderWidth : InitHeaderRanges()
                ElseIf iMax < 1000000 Then
                    If RowHeaderWidth = 47 Then Exit Do
                    RowHeaderWidth = 47 : SheetView.RowHeaderWidth = RowHeaderWidth : InitHeaderRanges()
                ElseIf iMax < 10000000 Then
                    If RowHeaderWidth = 54 Then Exit Do
                    RowHeaderWidth = 54 : SheetView.RowHeaderWidth = RowHeaderWidth : InitHeaderRanges()
                Else
                    Exit Do
                End If
            Loop

            gr.DrawLine(GridPen, GridRec.Left + 1, StartY, GridRec.Right, StartY)

            ' The letter comes from the column's own index i, hidden columns included, so each
            ' column keeps its letter when others are hidden. StartX moves only for visible
            ' columns.
            For i = 0 To ColWidths.Length - 1
                If ColWidths(i) <= 0 Then Continue For
                StartX += Me(i)
                gr.DrawLine(HeaderGridPen, StartX, 1, StartX, ColumnHeaderHeight - 1)
                ColHeaderRect = New Rectangle(StartX - Me(i), 0, Me(i), ColumnHeaderHeight)
                gr.DrawString(mMath.ABCHex(i), HeaderFont, Brushes.Black, ColHeaderRect, StrFormatMiddleCenter)
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.Draw")
            Return False
        Finally
            ' Runs on every exit from the Try, so the selection is drawn over the finished grid on
            ' each pass, including error returns.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)

        End Try

    End Function

    ''' <summary>
    ''' Only row 0, the table title, is edited here. txt_Focus is laid over the selected range
    ''' inside its border with the title text and font, centred, with the caret at the end, and
    ''' _IsEditing is set. The result is False when nothing is selected, an index is negative, the
    ''' range is locked, the row is not 0, or an error occurs. EditOnF2 is stored before these
    ''' checks, so it changes even when editing is refused.
    ''' </summary>
    Public Function BeginEdit(Optional ByVal OnF2 As Boolean = False) As Boolean
        Try
            EditOnF2 = OnF2

            If RangeSelected Is Nothing Then Exit Try
            If RangeSelected.RowIndex < 0 Then Exit Try
            If RangeSelected.ColumnIndex < 0 Then Exit Try
            If RangeSelected.Lock Then Exit Try

            If RangeSelected.RowIndex = 0 Then 'BEGIN EDIT
                With txt_Focus
                    .ForeColor = Color.Black
                    .Left = RangeSelected.Left + 1
                    .Top = RangeSelected.Top + 1
                    .Font = rTieuDeBang.Font
                    .Text = txt_TieuDeBang
                    .Width = RangeSelected.Width - 1
                    .Height = RangeSelected.Height - 1
                    .TextAlign = HorizontalAlignment.Center
                    If .Text <> "" Then
                        .SelectionStart = .Text.Length
                        .SelectionLength = 0
                    End If

                End With
                _IsEditing = True
                Return True
            End If
            Return False
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.BeginEdit")
            Return False
        End Try
    End Function
End Class
