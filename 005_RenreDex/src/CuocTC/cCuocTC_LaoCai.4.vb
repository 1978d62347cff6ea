' Handles mouse, keyboard and combo-box input for a freight-rate sheet grid and draws its fixed
' top rows: title rows, the LU summary row and the column-header row. Mouse handlers share the
' MouseMode string, which is set elsewhere and cleared on every mouse-up. Key handlers work on
' RangeSelected and translate scroll positions through SheetView's VScrollMap. Edits from the
' combo box are written straight into the DataRow, followed by CalcAll and a redraw. Each drawing
' method takes the vertical offset T by reference and adds the height it used, so the rows drawn
' after it start below, and it records its row rectangle with SheetView.
Imports MiraLio
Imports MiraLio.AppCode
Imports BrameNix

Namespace CuocTC
    Partial Public Class cCuocTC_LaoCai : Inherits cCuocTCSheet : Implements Interfaces.iSoltaVex

#Region "Các hàm khai báo mặc định"

#End Region

        ''' <summary>
        ''' Ends a mouse gesture: in "Resize Column" mode it applies the drag, otherwise it reports
        ''' the current selection unless Shift is held.
        ''' </summary>
        Friend Overrides Sub Pic_Main_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
            Try
                If e.Button = MouseButtons.Left Then
                    If MouseMode = "Resize Column" Then
                        ' New width is the column's width plus the horizontal drag since
                        ' MouseDownPoint, with a floor of 10 px; e.g. a 60 px column dragged 25 px
                        ' left becomes 35, dragged 55 px left becomes 10.
                        Dim newW As Integer = ColWidth(MouseDownColumn) + (e.X - MouseDownPoint.X)
                        If newW <= 10 Then newW = 10
                        ColWidths(MouseDownColumn) = newW
                        ' The new widths are handed to SheetView before Draw, so the redraw uses
                        ' the updated column layout.
                        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

                        Dim gr As System.Drawing.Graphics = Nothing
                        Draw(gr)
                        MouseMode = ""
                    Else
                        ' The address is built from mMath.ABCHex of the column index plus the
                        ' 1-based row, so row index 4 gives a suffix of "5".
                        If My.Computer.Keyboard.ShiftKeyDown = False Then
                            If RangeSelected Is Nothing = False Then
                                RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & CStr(RangeSelected.RowIndex + 1), Me.DataRow(RangeSelected.RowIndex), RangeSelected)
                            End If
                        End If
                    End If
                End If
                ' Cleared outside the button check so releasing any button ends the current mode.
                MouseMode = ""
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseUp", "", Nothing)
                ' Also cleared on failure so a broken resize cannot leave the grid stuck in resize
                ' mode.
                MouseMode = ""
            End Try

        End Sub

        Friend Overrides Sub Pic_Main_SizeChanged(sender As Object, e As EventArgs)
            Dim gr As System.Drawing.Graphics = Nothing
            _Draw(gr, False)
        End Sub


#Region "Nhận sự kiện phím bấm"
        ''' <summary>
        ''' Keyboard dispatcher for the focus text box: arrows and Enter move one cell, Ctrl+arrow
        ''' and Home/End jump to edges, and the clipboard, undo and Delete keys do nothing while
        ''' _IsEditing is set, so the editor keeps them. Any other key without Ctrl or Alt starts an
        ''' edit.
        ''' </summary>
        Friend Overrides Sub txt_Focus_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
            Try

                Select Case e.KeyCode
                    Case Keys.Enter
                        GotoCell_Down()
                    Case Keys.Down
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_LastRow()
                        Else
                            GotoCell_Down()
                        End If
                    Case Keys.Up
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_FirstRow()
                        Else
                            GotoCell_Up()
                        End If
                    Case Keys.Left
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_FirstColumn()
                        Else
                            GotoCell_Left()
                        End If
                    Case Keys.Right
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_LastColumn()
                        Else
                            GotoCell_Right()
                        End If

                    Case Keys.PageDown
                        ' PageDown moves by scroll-map position, not raw row index: current
                        ' position plus the visible row count, clamped to the last entry; e.g.
                        ' position 10, 20 visible rows, map length 25 gives min(30, 24) = 24, then
                        ' the row index is looked up from VScrollMap(24).
                        Dim R As Integer = Math.Min(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                        RangeSelected.RowIndex = SheetView.VScrollMap(R)
                        ' Setting a scrollbar Value to the value it already has raises no change,
                        ' so that case calls Draw itself.
                        If VScrollBar1.Value = R Then
                            Dim gr As System.Drawing.Graphics = Nothing
                            Draw(gr)
                        Else
                            VScrollBar1.Value = R
                        End If
                    Case Keys.PageUp
                        ' Mirror of PageDown, clamped at map position 0; e.g. position 7 with 20
                        ' visible rows goes to 0.
                        Dim R As Integer = Math.Max(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - ViewDataRowCount, 0)
                        RangeSelected.RowIndex = SheetView.VScrollMap(R)
                        If VScrollBar1.Value = R Then
                            Dim gr As System.Drawing.Graphics = Nothing
                            Draw(gr)
                        Else
                            VScrollBar1.Value = R
                        End If
                    Case Keys.Home
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_Home()
                        Else
                            GotoCell_FirstColumn()
                        End If
                    Case Keys.End
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_End()
                        Else
                            GotoCell_LastColumn()
                        End If
                    Case Keys.F2
                        e.SuppressKeyPress = True
                        Me.BeginEdit(False)
                    Case Keys.F5
                        RefreshMe()
                    Case Keys.F9
                        e.SuppressKeyPress = True
                        ' Only Ctrl+F9 acts; it passes the index one below AppMain.HMIndex.
                        If e.Control = True Then CopyCungDuongTuHMKhac(AppMain.HMIndex - 1)
                    Case Keys.Escape
                        e.SuppressKeyPress = True
                        Me.CancelEdit()
                    Case Keys.Delete
                        ' While editing, Delete is left to the text box so it removes characters
                        ' instead of clearing cells.
                        If Me._IsEditing = True Then Exit Sub
                        e.SuppressKeyPress = True
                        ClearSelection()
                        RefreshMe()
                    Case Keys.Insert
                        e.SuppressKeyPress = True
                    Case Keys.F8
                        e.SuppressKeyPress = True
                    Case Keys.X
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Me._IsEditing = True Then Exit Sub
                            e.SuppressKeyPress = True
                            Me.Cut()
                            RefreshMe()
                        End If
                    Case Keys.C
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Me._IsEditing = True Then Exit Sub
                            e.SuppressKeyPress = True
                            Me.Copy()
                        End If
                    Case Keys.V
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Me._IsEditing = True Then Exit Sub
                            e.SuppressKeyPress = True
                            Me.Paste()
                            RefreshMe()
                        End If
                    Case Keys.Z
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Me._IsEditing = True Then Exit Sub
                            e.SuppressKeyPress = True
                            ' RefreshMe runs only when Undo reports that it did something; Redo
                            ' below follows the same rule.
                            If Me.Undo(True) = False Then Exit Sub
                            RefreshMe()
                        End If
                    Case Keys.Y
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Me._IsEditing = True Then Exit Sub
                            e.SuppressKeyPress = True
                            If Me.Redo(True) = False Then Exit Sub
                            RefreshMe()
                        End If
                    ' A modifier key pressed alone exits here so it cannot reach Case Else and
                    ' start an edit.
                    Case Keys.ShiftKey, Keys.ControlKey, Keys.CapsLock, Keys.Shift, Keys.Control, Keys.Alt
                        Exit Sub
                    Case Else
                        If Me.IsEditing = True Then
                            Exit Sub
                        Else
                            If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                            If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                            ' Typing over a multi-cell selection shrinks it to the one cell at its
                            ' row and column index, and its rectangle is recomputed so the editor
                            ' opens over that cell only.
                            Me.RangeSelected.RowCount = 1
                            Me.RangeSelected.ColumnCount = 1
                            Me.RangeSelected.Rectangle = SheetView.GetRectangle(Me.RangeSelected)
                            BeginEdit(True)
                        End If
                End Select

            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.KeyDown", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' For numeric editors ("Number" tag) characters below space, such as Backspace, pass
        ''' untouched; other characters except digits, '.' and ',' are replaced with Chr(0). Both
        ''' '.' and ',' become AppMain.Derchar, so either key types the configured decimal
        ''' separator.
        ''' </summary>
        Friend Overrides Sub txt_Focus_KeyPress(sender As Object, e As KeyPressEventArgs)
            If txt_Focus.Tag = "Number" Then
                If e.KeyChar >= " "c Then
                    If "0123456789.,".Contains(e.KeyChar) = False Then
                        e.KeyChar = Nothing
                    Else
                        If ".,".Contains(e.KeyChar) Then
                            e.KeyChar = CChar(AppMain.Derchar)
                        End If
                    End If
                End If
            End If

        End Sub


        ''' <summary>
        ''' Scrolls by e.Delta \ 40 positions, subtracted so a positive delta moves up; one standard
        ''' notch of 120 moves 3 positions, and the result is clamped to 0..Maximum before
        ''' assignment.
        ''' </summary>
        Friend Overrides Sub txt_Focus_MouseWheel(sender As Object, e As MouseEventArgs)
            Dim VScroll_Value As Integer = VScrollBar1.Value
            VScroll_Value -= e.Delta \ 40
            If VScroll_Value > VScrollBar1.Maximum Then
                VScroll_Value = VScrollBar1.Maximum
            ElseIf VScroll_Value < 0 Then
                VScroll_Value = 0
            End If
            VScrollBar1.Value = VScroll_Value
        End Sub


        ''' <summary>
        ''' While editing, widens the editor to fit its text: the larger of the cell width minus 1
        ''' and the measured text width (layout box 500 px wide) plus 16 px. E.g. an 80 px cell with
        ''' 120 px of text gives 136; a right-aligned editor then gets Left = cell Right - 136,
        ''' keeping its right edge fixed. This handler only grows the width and ignores errors.
        ''' </summary>
        Friend Overrides Sub txt_Focus_TextChanged(sender As Object, e As EventArgs)
            Try
                If Me._IsEditing = False Then Exit Sub
                If RangeSelected Is Nothing = True Then Exit Sub
                If RangeSelected.ColumnIndex < 0 Then Exit Sub

                With txt_Focus
                    Dim NewWidth As Integer = Math.Max(RangeSelected.Width - 1, gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16)
                    If NewWidth > .Width Then
                        .Width = NewWidth
                        If .TextAlign = HorizontalAlignment.Right Then
                            .Left = RangeSelected.Right - NewWidth
                        End If
                    End If
                End With
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Writes the combo's choice into the selected data row for three columns only, then runs
        ''' CalcAll and redraws. When Lock_cb_Focus_SelectedIndexChanged is set, or the combo is
        ''' hidden, or the row index is below 5, nothing is written.
        ''' </summary>
        Private Sub cb_Focus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Focus.SelectedIndexChanged
            If Lock_cb_Focus_SelectedIndexChanged = True Then Exit Sub

            Try
                If cb_Focus.Visible = False Then Exit Sub
                If RangeSelected Is Nothing Then Exit Sub
                If RangeSelected.RowIndex < 5 Then Exit Sub


                If RangeSelected.ColumnIndex <> ColIndex_NhomHang AndAlso _
                   RangeSelected.ColumnIndex <> ColIndex_HinhThucVC AndAlso _
                   RangeSelected.ColumnIndex <> ColIndex_CuocBocXep Then Exit Sub
                Dim r As DataRow = DataRow(RangeSelected.RowIndex)
                If r Is Nothing Then Exit Sub
                Dim Value As String = cb_Focus.Text


                ' Group and transport-type columns store the text; the loading-fee column stores 0
                ' when the trimmed lowercase text contains "không" and 1 for any other choice.
                If RangeSelected.ColumnIndex <> ColIndex_CuocBocXep Then
                    r(RangeSelected.ColumnIndex) = Value
                Else
                    If Value.Trim.ToLower.Contains("không") Then
                        r(RangeSelected.ColumnIndex) = 0
                    Else
                        r(RangeSelected.ColumnIndex) = 1
                    End If
                End If

                Dim newMaHieu As String = MiraLio.Converts.GetCellValue(r, ColIndex_TenVT, "", False)
                Dim newDvt As String = MiraLio.Converts.GetCellValue(r, ColIndex_DVTinh, "", False)
                Dim newNhom As String = ""
                Select Case RangeSelected.ColumnIndex
                    Case ColIndex_NhomHang
                        newNhom = MiraLio.Converts.GetCellValue(r, ColIndex_NhomHang, "", False)
                    Case ColIndex_HinhThucVC
                    Case ColIndex_CuocBocXep
                        ' After a loading-fee choice the combo is hidden; for the other two
                        ' columns it stays shown.
                        cb_Focus.Visible = False
                End Select

                ' Recalculation runs after the write and before Draw, so the redraw follows the
                ' new value.
                CalcAll()
                Dim gr As System.Drawing.Graphics = Nothing
                Draw(gr)
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTCQN.cb_Focus_SelectedIndexChanged", "", Nothing)
            End Try


        End Sub


#End Region

        ''' <summary>
        ''' Stores the checkbox state in _Infos under "AnVTKoTinhCuoc", then rebuilds the scroll map
        ''' and redraws only when ShowHideVatTuKhongTinhCuoc returns True. Nothing happens before
        ''' the form and the app have finished loading or while _Data is Nothing.
        ''' </summary>
        Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(sender As Object, e As EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
            If MeLoadOK = False Then Exit Sub
            If AppMain.StartUpOK = False Then Exit Sub
            If _Data Is Nothing Then Exit Sub

            Try
                _Infos("AnVTKoTinhCuoc", "", True) = chk_AnVTKoTinhCuoc.Checked

                If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                    ' The scroll map is rebuilt before Draw because scroll positions in this class
                    ' are translated through SheetView's VScrollMap.
                    Me.RefreshScrollMap()
                    Dim gr As System.Drawing.Graphics = Nothing
                    Me.Draw(gr)
                End If

            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
            End Try
        End Sub

        Private Sub chk_TinhCPBocDo_CheckedChanged(sender As Object, e As EventArgs) Handles chk_TinhCPBocDo.CheckedChanged
        End Sub

        ''' <summary>
        ''' Hit test for a column's right border, used only in the header band and right of the row
        ''' header. Widths are summed from StartColumn, and the first column whose right edge lies
        ''' within 2 px of X is returned; e.g. RowHeaderWidth 40 and widths 50, 60 give edges at 90
        ''' and 150, so X = 148 returns the second column. Columns past ColIndex_MoreInfo never
        ''' match, and a miss returns -1.
        ''' </summary>
        Friend Overrides Function MouseInColumnRight(p As System.Drawing.Point) As Integer
            If p.Y > ColumnHeaderHeight Then Return -1
            If p.X < RowHeaderWidth Then Return -1
            Dim T As Integer = RowHeaderWidth
            For i As Integer = StartColumn To ColIndex_MoreInfo
                T += ColWidth(i)

                If Math.Abs(T - CInt(p.X)) < 3 Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Draws title rows (Nhom 'TH') from StartRow on in RowIndex order, and nothing once
        ''' StartRow is past 2. Each title spans the full sheet width; its height is the measured
        ''' text height with minimums of 26, 20 and 24 px for row indexes 0, 1 and 2.
        ''' </summary>
        Friend Overrides Sub Draw_TieuDeBang(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
            Dim H As Integer

            If Me.StartRow > 2 Then Exit Sub
            ' Filtering on RowIndex >= StartRow drops title rows that are scrolled off the top.
            Dim dCs() As DataRow = _Data.Select("(RowIndex>=" & CStr(Me.StartRow) & ")AND(Nhom='TH')", "RowIndex")
            Dim X As Integer
            Dim W As Integer
            For i As Integer = 0 To Me.ColWidths.Length - 1
                W += Me.ColWidth(i)
            Next
            X = Me.RowHeaderWidth
            ' X is shifted left by the widths of the columns before StartColumn, and W is the total
            ' of all widths, so the title spans the whole sheet.
            For i As Integer = 0 To Me.StartColumn - 1
                X -= Me.ColWidth(i)
            Next
            Dim Rtemp As Integer
            For i As Integer = 0 To dCs.Length - 1
                Dim dr As DataRow = dCs(i)

                Rtemp = CInt(dr("RowIndex"))
                H = CInt(dr("Height"))

                If H >= 0 Then
                    Dim s As String = BrameNix.Converts.ToStr(dr("STT"), "")
                    Dim R As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                    ' The STT column holds a cell description that Range.FromStr parses; its
                    ' Value, Font and StringFormat drive the text drawn.
                    R.FromStr(1, 1, s)
                    s = CStr(R.Value)
                    If s <> "" Then
                        H = gr.MeasureString(s, R.Font, New SizeF(W - 3, 100), R.StringFormat).Height
                        If Rtemp = 0 Then
                            ' E.g. a one-line title measuring 18 px in row 0 is drawn 26 px tall.
                            If H < 26 Then H = 26
                        ElseIf Rtemp = 1 Then
                            If H < 20 Then H = 20
                        ElseIf Rtemp = 2 Then
                            If H < 24 Then H = 24
                        End If

                        Dim TextRect As New Rectangle(X + 3, T + 1, W - 3, H - 2)
                        gr.DrawString(s, R.Font, Brushes.Black, TextRect, R.StringFormat)
                    End If
                    Dim Rect As New Rectangle(X, T, W, H)
                End If
                Dim Rect2 As New Rectangle(-2, T, RowHeaderWidth + 4, H)
                gr.DrawString(CStr(Rtemp + 1), mFonts.HeaderFont, Brushes.Black, Rect2, mStringFormats.StrFormatBottomCenter)
                ' Each drawn row's header rectangle is recorded with SheetView, whether or not it
                ' has text.
                Me.SheetView.RowAdd(Rtemp, New Rectangle(0, T, Me.RowHeaderWidth, H))
                Me.SheetView.ReDrawRowHeaderCell(gr, Rtemp, T, Me.RowHeaderWidth, H)

                ' Rows with zero or negative height take no vertical space, so the next row starts
                ' at the same top.
                If H > 0 Then
                    T += H
                End If
                gr.DrawLine(HeaderGridPen, 1, T, Me.RowHeaderWidth - 1, T)

            Next


        End Sub

        ''' <summary>
        ''' Draws the first 'LU' row at or after StartRow, and nothing once StartRow is past 3 or
        ''' when the row's Height is negative. The height is always DefaultRowHeight. Optional
        ''' ChiPhiKhac text is drawn right-aligned, ending at the TongCuoc column. The TongCuoc
        ''' cell's format is chosen by the row index: 3, 4 or 5. A value of 0 or less fills it with
        ''' ErrorCellBrush.
        ''' </summary>
        Friend Overrides Sub Draw_LU(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
            If Me.StartRow > 3 Then Exit Sub

            Dim H As Integer

            Dim dr As DataRow = Nothing
            Dim dCs() As DataRow = _Data.Select("(RowIndex>=" & CStr(Me.StartRow) & ")AND(Nhom='LU')", "RowIndex")
            If dCs.Length = 0 Then Exit Sub
            dr = dCs(0)

            Dim R As Integer = CInt(dr("RowIndex"))
            H = CInt(dr("Height"))

            If H < 0 Then Exit Sub


            H = Me.DefaultRowHeight
            Dim s As String = BrameNix.Converts.ToStr(dr("ChiPhiKhac"), "")
            Dim Cw As Integer
            Dim L As Integer
            If s = "" = False Then
                ' Label width is the measured text width plus 8 px, and its box is placed so its
                ' right edge meets the left of the TongCuoc column.
                Cw = gr.MeasureString(s, mFonts.CellFont, New SizeF(500, 30)).Width + 8
                L = SheetView.ColLeft(ColIndex_TongCuoc, -1) - Cw
                Dim TextRect As New Rectangle(L + 3, T + 1, Cw - 3, H - 2)
                gr.DrawString(s, mFonts.CellFont, Brushes.Black, TextRect, mStringFormats.StrFormatMiddleRight)
                Dim Rect As New Rectangle(L, T, Cw, H)
                Dim Rect2 As New Rectangle(-2, T, RowHeaderWidth + 4, H)
                ' The row number is drawn only when ChiPhiKhac has text.
                gr.DrawString(CStr(R + 1), mFonts.HeaderFont, Brushes.Black, Rect2, mStringFormats.StrFormatBottomCenter)
            End If

            L = SheetView.ColLeft(ColIndex_TongCuoc, -1)
            Dim ColRect As New Rectangle(L, T + 1, ColWidth(ColIndex_TongCuoc), H - 1)
            s = BrameNix.Converts.ToStr(dr("TongCuoc"), "")
            Select Case R
                Case 3
                    If BrameNix.Converts.ToDbl(s, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, ColWidth(ColIndex_TongCuoc), H - 3))

                    ' Row 3 shows the value as a number passed through FormatDouble.
                    s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s, 0), 0, False, True)
                    If s <> "" Then gr.DrawString(s, mFonts.CellFont, Brushes.Black, ColRect, mStringFormats.StrFormatMiddleRight)
                Case 4
                    If BrameNix.Converts.ToDbl(s, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, ColWidth(ColIndex_TongCuoc), H - 3))

                    ' Row 4 shows a percentage: a stored fraction is multiplied by 100, e.g. 0.1
                    ' becomes "10%", while text already ending in "%" is drawn as stored.
                    If s.EndsWith("%") = False Then
                        s = CStr(100 * BrameNix.Converts.ToDbl(s, 0)) & "%"
                    End If

                    If s <> "" Then gr.DrawString(s, mFonts.CellFont, Brushes.Black, ColRect, mStringFormats.StrFormatMiddleRight)
                Case 5
                    If BrameNix.Converts.ToDbl(s, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, ColWidth(ColIndex_TongCuoc), H - 3))

                    s = CStr(BrameNix.Converts.ToDbl(s, 0))
                    ' Row 5 shows the plain number, with any '.' replaced by AppMain.Derchar to
                    ' match the separator that numeric typing produces.
                    s = s.Replace(".", AppMain.Derchar)
                    If s <> "" Then gr.DrawString(s, mFonts.CellFont, Brushes.Black, ColRect, mStringFormats.StrFormatMiddleRight)
            End Select

            SheetView.RowAdd(R, New Rectangle(0, T, RowHeaderWidth, H))
            SheetView.ReDrawRowHeaderCell(gr, R, T, RowHeaderWidth, H)
            If H > 0 Then T += H
            gr.DrawLine(HeaderGridPen, 1, T, Me.RowHeaderWidth - 1, T)

        End Sub

        ''' <summary>
        ''' Draws the column-header row (first 'CH' row at or after StartRow), and nothing once
        ''' StartRow is past 4. It makes two passes: the first measures bold header text to choose
        ''' one row height, and the second draws boxed headers from StartColumn. The height is then
        ''' added to T and stored in RowHeights(4).
        ''' </summary>
        Friend Overrides Sub Draw_TieuDeCot(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
            If Me.StartRow > 4 Then Exit Sub
            Dim r As DataRow = Nothing
            Dim dCs() As DataRow = _Data.Select("(Nhom='CH')AND(RowIndex>=" & CStr(Me.StartRow) & ")", "RowIndex")
            If dCs.Length = 0 Then Exit Sub
            r = dCs(0)
            Dim Ri As Integer = CInt(r("RowIndex"))
            Dim CaHeight As Integer = 0
            Dim H As Integer
            H = Me.DefaultRowHeight
            Dim CellValue As String
            ' Measurement covers every column from ColIndex_State wider than 7 px, not only the
            ' visible ones, so the row height does not change as the sheet scrolls sideways.
            For Ci As Integer = ColIndex_State To ColIndex_TongCuoc
                If Me.ColWidths(Ci) > 7 Then
                    Dim cCell As New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(r(Ci), ""))
                    CellValue = CStr(cCell.Value)
                    If CellValue <> "" Then
                        ' E.g. with a 20 px default, a header that wraps to two lines measuring 30
                        ' px raises the row to 30.
                        H = System.Math.Max(H, gr.MeasureString(CellValue, mFonts.BaseFonts_BaseBold, New Size(Me.ColWidth(Ci), 100)).Height)
                    End If
                End If
            Next
            Dim L As Integer = Me.RowHeaderWidth
            For Ci As Integer = StartColumn To ColIndex_TongCuoc
                If Me.ColWidths(Ci) > 1 Then
                    Dim cCell As New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(r(Ci), ""))
                    CellValue = CStr(cCell.Value)
                    If CellValue <> "" Then
                        Dim HRect As New Rectangle(L, T, Me.ColWidth(Ci), H)
                        gr.FillRectangle(AppMain.Brush_ColTitleBG, HRect)
                        gr.DrawRectangle(Pens.Black, HRect)
                        gr.DrawString(CellValue, mFonts.BaseFonts_BaseBold, Brushes.Black, HRect, mStringFormats.StrFormatMiddleCenter)
                    End If
                End If
                ' L advances for every column, including skipped or empty ones, so the drawn
                ' headers stay aligned with the columns.
                L += Me.ColWidth(Ci)
            Next
            Dim Rect2 As New Rectangle(-2, T, RowHeaderWidth + 4, H)
            gr.DrawString(CStr(Ri + 1), mFonts.HeaderFont, Brushes.Black, Rect2, mStringFormats.StrFormatBottomCenter)
            Me.SheetView.RowAdd(Ri, New Rectangle(0, T, Me.RowHeaderWidth, H))
            Me.SheetView.ReDrawRowHeaderCell(gr, Ri, T, Me.RowHeaderWidth, H)
            T += H
            Me.RowHeights(4) = H

        End Sub

    End Class
End Namespace
