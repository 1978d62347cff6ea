' Paints one data row of a grid user control onto a Graphics surface, as part of the
' GridTinhGiaMQT class. DrawDataRow reads the row's Nhom value to choose colours, fonts and a
' layout. TH rows draw one merged text span. CH rows draw gray, bold, centred header cells whose
' height is measured from their text. Other rows draw one cell per visible column and tint
' editable values with error or enable fills. Columns are placed left to right by adding up
' widths, and the caller's vertical offset grows by the row height so that consecutive calls stack
' rows; each drawn row also registers its row-header rectangle with SheetView.
Imports System.Data.SqlClient
Imports MiraLio
Imports BrameNix
Imports RenreDex.TinhGiaNC
Imports ElriNia
Imports MivaTix
Imports BrameNix.TinhGiaNC
Imports DalleRa.ExcelIO
Imports Eta.NhanCongs.LuongCB
Imports UnRARNET

Partial Public Class GridTinhGiaMQT
    Inherits System.Windows.Forms.UserControl

#Region " Inner Method "
    ''' <summary>
    ''' Draws DR at vertical position T. When the row's Height is zero or more, it adds the height
    ''' actually used to T, so the caller can draw the next row directly below. A row with negative
    ''' Height draws nothing and leaves T unchanged. HienMSVT lets MSVT text show for rows other
    ''' than M.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, DR As DataRow, ByRef T As Integer, Optional HienMSVT As Boolean = False)

        Dim strVal As String

        Dim _Cell As MiraLio.WelroVan.Range
        Dim _drawRect As Rectangle
        Dim MSVT As String
        Dim H As Integer
        Dim L As Integer

        Dim Nhom As String
        Dim ColorCell As Color = Color.Black

        Dim fn As System.Drawing.Font
        ' HeaderBrush2 and CellBrush are created on every call and disposed at the end; the fonts
        ' and brushes taken from mFonts, Brushes and the class are not disposed here.
        Dim HeaderBrush2 As New SolidBrush(Color.FromArgb(238, 238, 238))

        Dim _StrFormat As New StringFormat
        Dim oCellKLDM As MiraLio.WelroVan.Range = Nothing

        ColorCell = Color.Black

        fn = MiraLio.mFonts.CellFont

        Nhom = DR("Nhom")

        ' CT0, NC0 and NL0 rows get blue text and M rows get the bold base font; every other Nhom
        ' keeps black CellFont. fn is used for non-CH cells, while CH cells draw with the font of
        ' the range returned by Me.Cell.
        If Nhom = "CT0" Or Nhom = "NC0" Or Nhom = "NL0" Then
            ColorCell = Color.Blue
        ElseIf Nhom = "M" Then
            fn = MiraLio.mFonts.BaseFonts_BaseBold
        End If
        Dim CellBrush As New SolidBrush(ColorCell)

        With DR

            ' Height drives the layout: below zero hides the row, zero asks for a height measured
            ' from TenVT, and a positive value is used as stored, except for CH rows, which always
            ' measure.
            H = .Item("Height")

            If H >= 0 Then

                ' TH rows draw only the STT text, spread across the combined width from STT to
                ' ThanhTien, with no vertical separators and no grid line across the cells.
                If Nhom = "TH" Then

                    strVal = .Item("STT")
                    oCellKLDM = Me.Cell(DR, ColIndex_STT, strVal)

                    ' The text drawn is the range's Value, read back after Me.Cell has been given
                    ' the raw STT string.
                    strVal = oCellKLDM.Value

                    ' The span starts after the row header plus Me.Item(ColIndex_State), so the
                    ' text begins at the STT column.
                    L = RowHeaderWidth + Me.Item(ColIndex_State)
                    ' The rectangle is inset by 3 on the left and by 1 at the top and bottom, so
                    ' the text stays off the borders.
                    _drawRect = New Rectangle(L + 3, T + 1, SheetView.ColsWidth(ColIndex_STT, ColIndex_ThanhTien, 0) - 3, H - 2)
                    If strVal <> "" Then gr.DrawString(strVal, oCellKLDM.Font, CellBrush, _drawRect, oCellKLDM.StringFormat)

                    _drawRect = New Rectangle(L, T, SheetView.ColsWidth(ColIndex_STT, ColIndex_ThanhTien, 0), H)

                    Dim RowIndex As Integer
                    RowIndex = .Item("RowIndex")

                    _drawRect = New Rectangle(-2, T, RowHeaderWidth + 4, H)
                    ' The row header shows RowIndex + 1, so a RowIndex of 0 displays as 1; it is
                    ' bottom-centred in a box that reaches 2 pixels past each side of the header.
                    gr.DrawString(RowIndex + 1, mFonts.HeaderFont, Brushes.Black, _drawRect, mStringFormats.StrFormatBottomCenter)
                    ' SheetView receives the header rectangle for this RowIndex at the current T;
                    ' TH rows pass the stored H because they are never measured.
                    SheetView.RowAdd(RowIndex, New Rectangle(0, T, RowHeaderWidth, H))

                Else

                    ' CH rows measure six cells (TenVT, DVTinh, DinhMuc, Gia, SoCaTrenNam and
                    ' ThanhTien, but not HSPhu) and take the tallest text as the row height.
                    If Nhom = "CH" Then

                        Dim dH As Integer = 0

                        strVal = .Item("TenVT")
                        _Cell = Me.Cell(DR, ColIndex_TenVT, strVal)

                        strVal = _Cell.Value
                        If strVal <> "" Then
                            ' MeasureString wraps the text within the column width and a layout
                            ' height of 100, so a name that wraps onto several lines yields the
                            ' height of all those lines.
                            H = gr.MeasureString(strVal, _Cell.Font, New SizeF(Me.Item(ColIndex_TenVT), 100)).Height
                        End If

                        ' An empty cell skips measuring and leaves H at its previous value, so it
                        ' cannot lower the maximum; if TenVT is empty, the stored Height takes
                        ' part instead. Example: TenVT measures 30, DVTinh is empty so H stays 30,
                        ' DinhMuc measures 15, and dH stays 30.
                        If H > dH Then dH = H

                        strVal = .Item("DVTinh")
                        _Cell = Me.Cell(DR, ColIndex_DVTinh, strVal)

                        strVal = _Cell.Value
                        If strVal <> "" Then
                            H = gr.MeasureString(strVal, _Cell.Font, New SizeF(Me.Item(ColIndex_DVTinh), 100)).Height
                        End If

                        If H > dH Then dH = H

                        strVal = .Item("DinhMuc")
                        _Cell = Me.Cell(DR, ColIndex_DinhMuc, strVal)

                        strVal = _Cell.Value
                        If strVal <> "" Then
                            H = gr.MeasureString(strVal, _Cell.Font, New SizeF(Me.Item(ColIndex_DinhMuc), 100)).Height
                        End If

                        If H > dH Then dH = H

                        strVal = .Item("Gia")
                        _Cell = Me.Cell(DR, ColIndex_Gia, strVal)

                        strVal = _Cell.Value
                        If strVal <> "" Then
                            H = gr.MeasureString(strVal, _Cell.Font, New SizeF(Me.Item(ColIndex_Gia), 100)).Height
                        End If

                        If H > dH Then dH = H

                        strVal = .Item("SoCaTrenNam")
                        _Cell = Me.Cell(DR, ColIndex_SoCaTrenNam, strVal)

                        strVal = _Cell.Value
                        If strVal <> "" Then
                            H = gr.MeasureString(strVal, _Cell.Font, New SizeF(Me.Item(ColIndex_SoCaTrenNam), 100)).Height
                        End If

                        If H > dH Then dH = H

                        strVal = .Item("ThanhTien")
                        _Cell = Me.Cell(DR, ColIndex_ThanhTien, strVal)

                        strVal = _Cell.Value
                        If strVal <> "" Then
                            H = gr.MeasureString(strVal, _Cell.Font, New SizeF(Me.Item(ColIndex_ThanhTien), 100)).Height
                        End If

                        If H > dH Then dH = H

                        ' The measured maximum replaces the stored Height; no DefaultRowHeight
                        ' floor is applied to CH rows.
                        H = dH

                    ElseIf H = 0 Then

                        ' A Height of 0 means automatic: the height comes from TenVT measured in
                        ' its column width.
                        strVal = .Item("TenVT")
                        _Cell = Me.Cell(DR, ColIndex_TenVT, strVal)

                        strVal = _Cell.Value
                        If strVal <> "" Then
                            H = gr.MeasureString(strVal, _Cell.Font, New SizeF(Me.Item(ColIndex_TenVT), 100)).Height
                        End If

                        ' Short or empty names are raised to DefaultRowHeight. For example, if
                        ' DefaultRowHeight were 20 and TenVT measured 14, H would become 20, while
                        ' a two-line name measuring 28 keeps 28. An empty TenVT leaves H at 0,
                        ' which then becomes DefaultRowHeight.
                        If H < DefaultRowHeight Then H = DefaultRowHeight

                    End If

                    ' This RowIndex is also the row passed to IsReadOnlyCell in the DinhMuc column
                    ' below.
                    Dim RowIndex As Integer
                    RowIndex = .Item("RowIndex")
                    _drawRect = New Rectangle(-2, T, RowHeaderWidth + 4, H)
                    gr.DrawString(RowIndex + 1, mFonts.HeaderFont, Brushes.Black, _drawRect, mStringFormats.StrFormatBottomCenter)
                    SheetView.RowAdd(RowIndex, New Rectangle(0, T, RowHeaderWidth, H))

                    ' L is the running left edge. Each column block first adds the width of
                    ' _drawRect, which at that point holds the previous visible column's full
                    ' rectangle.
                    L = RowHeaderWidth
                    ' The zero-width rectangle makes the first visible column start exactly at
                    ' RowHeaderWidth. A hidden column leaves _drawRect untouched, so its width is
                    ' never added. Example: State hidden and STT width 40 puts STT at
                    ' RowHeaderWidth and MSVT at RowHeaderWidth + 40.
                    _drawRect = New Rectangle(0, 0, 0, 0)

                    'STATE
                    If ColWidths(ColIndex_State) > 0 Then
                        ' The State column carries no text; CH rows get the gray fill, and its
                        ' right border is drawn as a vertical separator.
                        _drawRect = New Rectangle(L, T, Me.Item(0), H)
                        If Nhom = "CH" Then
                            ' Fills start at L + 1 and T + 1 and are 1 smaller, so the separator
                            ' and grid lines stay visible; every column below uses the same inset.
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_State) - 1, H - 1))
                        End If
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    'STT
                    If ColWidths(ColIndex_STT) > 0 Then
                        strVal = .Item("STT")
                        _Cell = Me.Cell(DR, ColIndex_STT, strVal)
                        strVal = _Cell.Value
                        L += _drawRect.Width
                        _drawRect = New Rectangle(L, T + 1, Me.Item(ColIndex_STT), H - 1)
                        ' Setting VAlignment, Alignment and FontBold changes the range returned by
                        ' Me.Cell before its Font and StringFormat are read, so CH cells draw
                        ' centred, bold text on gray even when empty. Other rows draw STT
                        ' top-centred in fn, and only when it is non-empty.
                        If Nhom = "CH" Then
                            _Cell.VAlignment = Drawing.StringAlignment.Center
                            _Cell.Alignment = Drawing.StringAlignment.Center
                            _Cell.FontBold = True
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_STT) - 1, H - 1))
                            gr.DrawString(strVal, _Cell.Font, CellBrush, _drawRect, _Cell.StringFormat)
                        Else
                            If strVal <> "" Then
                                gr.DrawString(strVal, fn, CellBrush, _drawRect, mStringFormats.StrFormatTopCenter)
                            End If
                        End If
                        _drawRect = New Rectangle(L, T, Me.Item(ColIndex_STT), H)
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    'MSVT 
                    MSVT = BrameNix.Converts.ToStr(.Item("MSVT"), "")
                    ' MSVT is read even when its column is hidden, because the Gia and HSPhu tints
                    ' below test it.
                    If ColWidths(ColIndex_MSVT) > 0 Then
                        strVal = MSVT
                        _Cell = Me.Cell(DR, ColIndex_MSVT, strVal)
                        strVal = _Cell.Value
                        L += _drawRect.Width
                        _drawRect = New Rectangle(L + 3, T + 1, Me.Item(ColIndex_MSVT) - 3, H - 1)
                        If Nhom = "CH" Then
                            _Cell.VAlignment = Drawing.StringAlignment.Center
                            _Cell.Alignment = Drawing.StringAlignment.Center
                            _Cell.FontBold = True
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_MSVT) - 1, H - 1))
                            gr.DrawString(strVal, _Cell.Font, CellBrush, _drawRect, _Cell.StringFormat)
                        Else
                            ' The displayed code is blanked unless Nhom is M or HienMSVT is True,
                            ' and it is always blanked for CT rows. For example, an NL row shows
                            ' its code only with HienMSVT True, while a CT row never does; the
                            ' MSVT variable itself keeps its value.
                            If (Nhom <> "M" And HienMSVT = False) Or Nhom = "CT" Then strVal = ""
                            If strVal <> "" Then gr.DrawString(strVal, fn, CellBrush, _drawRect, _Cell.StringFormat)
                        End If
                        _drawRect = New Rectangle(L, T, Me.Item(ColIndex_MSVT), H)
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    'TenVT
                    If ColWidths(ColIndex_TenVT) > 0 Then
                        ' TenVT text is inset 3 pixels from the left and, outside CH rows, still
                        ' uses the range's StringFormat rather than a fixed alignment.
                        strVal = .Item("TenVT")
                        _Cell = Me.Cell(DR, ColIndex_TenVT, strVal)
                        strVal = _Cell.Value
                        L += _drawRect.Width
                        _drawRect = New Rectangle(L + 3, T + 1, Me.Item(ColIndex_TenVT) - 3, H - 2)
                        If Nhom = "CH" Then
                            _Cell.VAlignment = Drawing.StringAlignment.Center
                            _Cell.Alignment = Drawing.StringAlignment.Center
                            _Cell.FontBold = True
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_TenVT) - 1, H - 1))
                            gr.DrawString(strVal, _Cell.Font, CellBrush, _drawRect, _Cell.StringFormat)
                        Else
                            If strVal <> "" Then
                                gr.DrawString(strVal, fn, CellBrush, _drawRect, _Cell.StringFormat)
                            End If
                        End If
                        _drawRect = New Rectangle(L, T, Me.Item(ColIndex_TenVT), H)
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    'DVTinh
                    If ColWidths(ColIndex_DVTinh) > 0 Then
                        ' DVTinh is drawn top-centred for non-CH rows.
                        strVal = .Item("DVTinh")
                        _Cell = Me.Cell(DR, ColIndex_DVTinh, strVal)
                        strVal = _Cell.Value
                        L += _drawRect.Width
                        _drawRect = New Rectangle(L, T + 1, Me.Item(ColIndex_DVTinh), H - 1)
                        If Nhom = "CH" Then
                            _Cell.VAlignment = Drawing.StringAlignment.Center
                            _Cell.Alignment = Drawing.StringAlignment.Center
                            _Cell.FontBold = True
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_DVTinh) - 1, H - 1))
                            gr.DrawString(strVal, _Cell.Font, CellBrush, _drawRect, _Cell.StringFormat)
                        Else
                            If strVal <> "" Then
                                gr.DrawString(strVal, fn, CellBrush, _drawRect, mStringFormats.StrFormatTopCenter)
                            End If
                        End If
                        _drawRect = New Rectangle(L, T, Me.Item(ColIndex_DVTinh), H)
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    'DinhMuc
                    If ColWidths(ColIndex_DinhMuc) > 0 Then
                        strVal = .Item("DinhMuc")
                        _Cell = Me.Cell(DR, ColIndex_DinhMuc, strVal)
                        strVal = _Cell.Value
                        L += _drawRect.Width
                        _drawRect = New Rectangle(L, T + 1, Me.Item(ColIndex_DinhMuc), H - 1)

                        If Nhom = "CH" Then
                            _Cell.VAlignment = Drawing.StringAlignment.Center
                            _Cell.Alignment = Drawing.StringAlignment.Center
                            _Cell.FontBold = True
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_DinhMuc) - 1, H - 1))
                            gr.DrawString(strVal, _Cell.Font, CellBrush, _drawRect, _Cell.StringFormat)
                        Else
                            ' Editable DinhMuc cells are tinted with ErrorCellBrush when the text
                            ' is exactly "" or "0" and with EnableCellBrush otherwise, so a value
                            ' such as "0.0" counts as filled; read-only cells get no tint.
                            If Not Me.IsReadOnlyCell(RowIndex, ColIndex_DinhMuc) Then
                                If strVal = "" Or strVal = "0" Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_DinhMuc) - 1, H - 1))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_DinhMuc) - 1, H - 1))
                                End If
                            End If
                            If strVal <> "" Then
                                ' The decimal point is replaced with AppMain.Derchar only for
                                ' display, after the test above has run on the original text.
                                strVal = strVal.Replace(".", AppMain.Derchar)
                                gr.DrawString(strVal, fn, CellBrush, _drawRect, mStringFormats.StrFormatTopCenter)
                            End If
                        End If
                        _drawRect = New Rectangle(L, T, Me.Item(ColIndex_DinhMuc), H)
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    'Don Gia
                    If ColWidths(ColIndex_Gia) > 0 Then
                        strVal = .Item("Gia")
                        _Cell = Me.Cell(DR, ColIndex_Gia, strVal)
                        strVal = _Cell.Value
                        ' Numeric Gia text is reformatted with zero decimals before any check, so
                        ' the "" and "0" tests below see the formatted text, not the raw column
                        ' value.
                        If IsNumeric(strVal) Then strVal = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(strVal, 0), 0, False, True)
                        L += _drawRect.Width
                        _drawRect = New Rectangle(L, T + 1, Me.Item(ColIndex_Gia), H - 1)
                        If Nhom = "CH" Then
                            _Cell.VAlignment = Drawing.StringAlignment.Center
                            _Cell.Alignment = Drawing.StringAlignment.Center
                            _Cell.FontBold = True
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_Gia) - 1, H - 1))
                            gr.DrawString(strVal, _Cell.Font, CellBrush, _drawRect, _Cell.StringFormat)
                        Else
                            ' Gia tints depend on Nhom: NL rows unless MSVT is ZNL999, NC rows
                            ' unless chk_TuTinhGiaNC is both checked and enabled, and M rows whose
                            ' MSVT does not start with "QM". Other groups get no tint.
                            If Nhom = "NL" Then
                                If MSVT <> "ZNL999" Then
                                    If strVal = "" Or strVal = "0" Then
                                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_Gia) - 1, H - 1))
                                    Else
                                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_Gia) - 1, H - 1))
                                    End If
                                End If
                            ElseIf Nhom = "NC" Then
                                ' With the check box checked but disabled, the And gives False, so
                                ' NC prices are still tinted.
                                If (chk_TuTinhGiaNC.Checked And chk_TuTinhGiaNC.Enabled) = False Then
                                    If strVal = "" Or strVal = "0" Then
                                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_Gia) - 1, H - 1))
                                    Else
                                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_Gia) - 1, H - 1))
                                    End If
                                End If
                            ElseIf Nhom = "M" Then
                                If MSVT.StartsWith("QM") = False Then
                                    If strVal = "" Or strVal = "0" Then
                                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_Gia) - 1, H - 1))
                                    Else
                                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_Gia) - 1, H - 1))
                                    End If
                                End If
                            End If
                            If strVal <> "" Then
                                gr.DrawString(strVal, fn, CellBrush, _drawRect, mStringFormats.StrFormatTopRight)
                            End If
                        End If
                        _drawRect = New Rectangle(L, T, Me.Item(ColIndex_Gia), H)
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    'SoCaTrenNam
                    If ColWidths(ColIndex_SoCaTrenNam) > 0 Then
                        strVal = .Item("SoCaTrenNam")
                        _Cell = Me.Cell(DR, ColIndex_SoCaTrenNam, strVal)
                        strVal = _Cell.Value
                        L += _drawRect.Width
                        _drawRect = New Rectangle(L, T + 1, Me.Item(ColIndex_SoCaTrenNam), H - 1)
                        If Nhom = "CH" Then
                            _Cell.VAlignment = Drawing.StringAlignment.Center
                            _Cell.Alignment = Drawing.StringAlignment.Center
                            _Cell.FontBold = True
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_SoCaTrenNam) - 1, H - 1))
                            gr.DrawString(strVal, _Cell.Font, CellBrush, _drawRect, _Cell.StringFormat)
                        Else
                            ' Only M rows tint SoCaTrenNam, and the test runs on the raw text
                            ' before the zero-decimal formatting below.
                            If Nhom = "M" Then
                                If strVal = "" Or strVal = "0" Then
                                    gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_SoCaTrenNam) - 1, H - 1))
                                Else
                                    gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_SoCaTrenNam) - 1, H - 1))
                                End If
                            End If
                            If IsNumeric(strVal) Then strVal = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(strVal, 0), 0, False, True)
                            If strVal <> "" Then
                                gr.DrawString(strVal, fn, CellBrush, _drawRect, mStringFormats.StrFormatTopCenter)
                            End If
                        End If
                        _drawRect = New Rectangle(L, T, Me.Item(ColIndex_SoCaTrenNam), H)
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    'HSPhu
                    If ColWidths(ColIndex_HSPhu) > 0 Then
                        strVal = .Item("HSPhu")
                        _Cell = Me.Cell(DR, ColIndex_HSPhu, strVal)
                        strVal = _Cell.Value
                        L += _drawRect.Width
                        _drawRect = New Rectangle(L, T + 1, Me.Item(ColIndex_HSPhu), H - 1)
                        If Nhom = "CH" Then
                            _Cell.VAlignment = Drawing.StringAlignment.Center
                            _Cell.Alignment = Drawing.StringAlignment.Center
                            _Cell.FontBold = True
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_HSPhu) - 1, H - 1))
                            gr.DrawString(strVal, _Cell.Font, CellBrush, _drawRect, _Cell.StringFormat)
                        Else
                            If Nhom = "NL" Then
                                If MSVT <> "ZNL999" Then
                                    ' NL rows other than ZNL999 are tinted as errors for "", "0"
                                    ' or "1", so a factor of exactly "1" gets ErrorCellBrush while
                                    ' "1.0" does not, because the test uses the unformatted text.
                                    If strVal = "" Or strVal = "0" Or strVal = "1" Then
                                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_HSPhu) - 1, H - 1))
                                    Else
                                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_HSPhu) - 1, H - 1))
                                    End If
                                End If
                            ElseIf Nhom = "CT" Then
                                ' CT rows are tinted only when MSVT is CPKhauHao, and only "" or
                                ' "0" counts as an error.
                                If MSVT = "CPKhauHao" Then
                                    If strVal = "" Or strVal = "0" Then
                                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_HSPhu) - 1, H - 1))
                                    Else
                                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_HSPhu) - 1, H - 1))
                                    End If
                                End If
                            End If
                            ' The factor is formatted with AppMain.DA.CongTrinh.Round_HeSo
                            ' decimals; ZNL999 rows then have the factor hidden entirely.
                            If IsNumeric(strVal) Then strVal = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(strVal, 0), AppMain.DA.CongTrinh.Round_HeSo, False, True)
                            If MSVT = "ZNL999" Then strVal = ""
                            If strVal <> "" Then
                                gr.DrawString(strVal, fn, CellBrush, _drawRect, mStringFormats.StrFormatTopRight)
                            End If

                            ' In this column and in ThanhTien, the full-height rectangle is
                            ' rebuilt only for non-CH rows; for CH rows _drawRect keeps the inset
                            ' rectangle, whose width is the same, so the next L still lands on the
                            ' right edge.
                            _drawRect = New Rectangle(L, T, Me.Item(ColIndex_HSPhu), H)
                        End If
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    'ThanhTien
                    If ColWidths(ColIndex_ThanhTien) > 0 Then
                        strVal = .Item("ThanhTien")
                        _Cell = Me.Cell(DR, ColIndex_ThanhTien, strVal)
                        strVal = _Cell.Value
                        L += _drawRect.Width
                        _drawRect = New Rectangle(L, T + 1, Me.Item(ColIndex_ThanhTien), H - 1)
                        If Nhom = "CH" Then
                            _Cell.VAlignment = Drawing.StringAlignment.Center
                            _Cell.Alignment = Drawing.StringAlignment.Center
                            _Cell.FontBold = True
                            gr.FillRectangle(HeaderBrush2, New Rectangle(L + 1, T + 1, Me.Item(ColIndex_ThanhTien) - 1, H - 1))
                            gr.DrawString(strVal, _Cell.Font, CellBrush, _drawRect, _Cell.StringFormat)
                        Else
                            ' ThanhTien is formatted with Round_ThanhTien decimals and
                            ' right-aligned, like Gia and HSPhu.
                            If IsNumeric(strVal) Then strVal = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(strVal, 0), AppMain.DA.CongTrinh.Round_ThanhTien, False, True)
                            If strVal <> "" Then
                                gr.DrawString(strVal, fn, CellBrush, _drawRect, mStringFormats.StrFormatTopRight)
                            End If
                            _drawRect = New Rectangle(L, T, Me.Item(ColIndex_ThanhTien), H)
                        End If
                        If Nhom <> "TH" Then gr.DrawLine(Pens.Black, _drawRect.Right, _drawRect.Top, _drawRect.Right, _drawRect.Bottom)
                    End If

                    ' MoreInfo is not drawn as a column; an "ApDungVanBan: " note is drawn as a
                    ' label just to the right of the last visible column's rectangle.
                    strVal = BrameNix.Converts.ToStr(DR(Me.ColIndex_MoreInfo), "")
                    If strVal.StartsWith("ApDungVanBan: ") Then
                        Dim s() As String
                        s = Split(strVal, ":")
                        ' The split on ":" must give exactly two parts, so a value whose remainder
                        ' holds another colon draws nothing. Example: "ApDungVanBan: X" splits
                        ' into "ApDungVanBan" and " X", and the trimmed label is "X".
                        If s.Length = 2 Then
                            strVal = s(1).Trim
                            ' TT062010 is drawn in black, QD11342015 in blue and any other value
                            ' in red, in a 200-pixel-wide box aligned bottom-left, using the font
                            ' of the last cell fetched.
                            If strVal = "TT062010" Then
                                gr.DrawString(strVal, _Cell.Font, Brushes.Black, New Rectangle(_drawRect.Right + 3, _drawRect.Top, 200, _drawRect.Height), mStringFormats.StrFormatBottomLeft)
                            ElseIf strVal = "QD11342015" Then
                                gr.DrawString(strVal, _Cell.Font, Brushes.Blue, New Rectangle(_drawRect.Right + 3, _drawRect.Top, 200, _drawRect.Height), mStringFormats.StrFormatBottomLeft)
                            Else
                                gr.DrawString(strVal, _Cell.Font, Brushes.Red, New Rectangle(_drawRect.Right + 3, _drawRect.Top, 200, _drawRect.Height), mStringFormats.StrFormatBottomLeft)
                            End If
                        End If
                    End If

                End If

                ' For non-TH rows this adds the last visible column's width, so L becomes the
                ' right edge of the drawn cells and the end point of the grid lines below.
                L += _drawRect.Width
                ' T grows by the final H and returns to the caller through the ByRef parameter;
                ' for example, T = 100 with a measured CH height of 34 leaves T at 134.
                T += H
                ' A header grid line is drawn under the row number for every drawn row, TH rows
                ' included.
                gr.DrawLine(Me.HeaderGridPen, 1, T, RowHeaderWidth - 1, T)

                ' CH rows get solid GridPen lines at their top (T - H) and at their bottom. Other
                ' non-TH rows get only a dotted bottom line starting at RowHeaderWidth + 2, and TH
                ' rows get no line across the cells.
                If Nhom = "CH" Then
                    gr.DrawLine(Me.GridPen, RowHeaderWidth + 1, T - H, L, T - H)
                    gr.DrawLine(Me.GridPen, RowHeaderWidth + 1, T, L, T)
                ElseIf Nhom <> "TH" Then
                    gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, L, T)
                End If

            End If

        End With

        ' Only the two brushes created in this call are disposed; CellFont, HeaderFont and the
        ' class pens are left for their owners.
        HeaderBrush2.Dispose()
        CellBrush.Dispose()

    End Sub
#End Region


End Class
