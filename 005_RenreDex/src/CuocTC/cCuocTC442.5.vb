' Sets up the lookup tables and column captions for a freight-cost grid drawn on Pic_Main, and
' drives all of its interaction. Mouse handlers share RangeSelected, StartSelectedCell,
' MouseDownPoint and MouseMode: MouseDown sets the anchor cell or enters "Resize Column",
' MouseMove extends the selection or draws a resize guide, and MouseUp applies the new width or
' raises RangeSelectionChanged, then clears the mode. txt_Focus turns keys into navigation,
' editing, clipboard and undo commands. cb_Focus writes a chosen item and its coefficient into the
' data row, which needs PhuongTiens and BacHangs filled beforehand, then runs CalcAll and Draw.
' Two check boxes save their state in _Infos, rebuild the scroll map and redraw.
#Region " Imports "

Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria.WelroVan.GridFunctions
Imports MiraLio.Skins

#End Region

Namespace CuocTC

#Region " Class cCuocTC442 "

    Partial Public Class cCuocTC442
        Inherits CuocOto.cCuocOtoSheet
        Implements MiraLio.Interfaces.iSoltaVex

        ''' <summary>
        ''' Fills PhuongTiens with vehicle coefficients from _BangCuoc.PhuongTien and publishes its
        ''' keys, sorted, as PhuongTiensArr. PhuongTiens keeps the key-to-number mapping that
        ''' cb_Focus_SelectedIndexChanged reads.
        ''' </summary>
        Friend Overrides Sub InitHinhThucVC()
            With PhuongTiens
                .Clear()

                Dim strValue() As String

                ' A Nothing or empty key list skips loading, so the defaults below are used.
                Dim arrKeys() As String = _BangCuoc.PhuongTien.Keys
                If arrKeys IsNot Nothing Then
                    If arrKeys.Length > 0 Then
                        Dim ii As Integer
                        For ii = 0 To arrKeys.Length - 1
                            ' Only the first part of each stored value, split on
                            ' ConstDefinition.sp_iCell, is used as the coefficient. Any later
                            ' parts are ignored here.
                            strValue = Split(_BangCuoc.PhuongTien(arrKeys(ii), "", True), ConstDefinition.sp_iCell)
                            ' A decimal comma is turned into a dot before conversion, so "1,15"
                            ' becomes "1.15". Text that cannot be converted gives 0.
                            strValue(0) = strValue(0).Replace(",", ".")
                            PhuongTiens.Add(arrKeys(ii), Converts.ToDbl(strValue(0), 0))
                        Next
                    End If
                    arrKeys = Nothing
                End If

                ' The five built-in vehicle types are used only when nothing was loaded from
                ' _BangCuoc.
                If .Count = 0 Then
                    .Clear()
                    .Add("Ô tô", 1)
                    .Add("Xe 3 cầu", 1.3)
                    .Add("Xe <3 tấn", 1.3)
                    .Add("Xe tự đổ, nâng hạ", 1.15)
                    .Add("Xe có hút xả", 1.2)
                End If

                ' Count is at least 5 at this point, so the upper bound Count - 1 is never
                ' negative. strValue is reused as the key buffer.
                ReDim strValue(PhuongTiens.Count - 1)
                PhuongTiens.Keys.CopyTo(strValue, 0)
                Array.Sort(strValue)
                PhuongTiensArr = strValue

            End With
        End Sub

        ''' <summary>
        ''' Loads six fixed road categories with empty values and publishes their keys, sorted, in
        ''' LoaiDuongsArr. Only the keys matter: choosing a road type in cb_Focus stores its text
        ''' and no coefficient.
        ''' </summary>
        Friend Overrides Sub InitLoaiDuong()
            LoaiDuongs.Clear()
            LoaiDuongs.Add("Loại 1", "")
            LoaiDuongs.Add("Loại 2", "")
            LoaiDuongs.Add("Loại 3", "")
            LoaiDuongs.Add("Loại 4", "")
            LoaiDuongs.Add("Loại 5", "")
            LoaiDuongs.Add("Loại 6", "")
            Dim arr(LoaiDuongs.Count - 1) As String
            LoaiDuongs.Keys.CopyTo(arr, 0)
            Array.Sort(arr)
            LoaiDuongsArr = arr
        End Sub

        ''' <summary>
        ''' The caption array is sized with ColIndex_Nhom as its upper bound, so ColIndex_Nhom must
        ''' be at least as large as every other column index assigned here. A larger index would
        ''' throw. Column indexes not listed keep a Nothing caption.
        ''' </summary>
        Friend Overrides Sub InitTieuDeCot()
            ReDim Me.txt_TieuDeCot(ColIndex_Nhom)

            Me.txt_TieuDeCot(ColIndex_State) = ""
            Me.txt_TieuDeCot(ColIndex_STT) = "STT"
            Me.txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
            Me.txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
            Me.txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"
            Me.txt_TieuDeCot(ColIndex_KLDonVi) = "Khối lượng đơn vị"
            Me.txt_TieuDeCot(ColIndex_BacHang) = "Bậc hàng"
            Me.txt_TieuDeCot(ColIndex_HSBacHang) = "Hệ số bậc hàng"
            Me.txt_TieuDeCot(ColIndex_NguonMua) = "Nguồn mua"
            Me.txt_TieuDeCot(ColIndex_PhuongTien) = "Phương tiện"
            Me.txt_TieuDeCot(ColIndex_HSPhuongTien) = "Hệ số P.tiện"
            Me.txt_TieuDeCot(ColIndex_LoaiDuong) = "Loại đường"
            Me.txt_TieuDeCot(ColIndex_CuLy) = "Cự ly"
            Me.txt_TieuDeCot(ColIndex_TongCuLy) = "Tổng cự ly"
            Me.txt_TieuDeCot(ColIndex_CuocCoBan) = "Cước cơ bản"
            Me.txt_TieuDeCot(ColIndex_CuocSauThue) = "Sau thuế"
            Me.txt_TieuDeCot(ColIndex_CuocTruocThue) = "Trước thuế"

            Me.txt_TieuDeCot(ColIndex_DMNCBocDo) = "ĐM NC bốc dỡ (công/tấn)"
            Me.txt_TieuDeCot(ColIndex_CuocNangHa) = "Cước nâng hạ (đ/tấn)"
            Me.txt_TieuDeCot(ColIndex_ThanhTienBocDo) = "Thành tiền"

            Me.txt_TieuDeCot(ColIndex_GiaTB) = "Giá TB"
            Me.txt_TieuDeCot(ColIndex_DMHaoHut) = "ĐM"
            Me.txt_TieuDeCot(ColIndex_TTHaoHut) = "Thành tiền"
            Me.txt_TieuDeCot(ColIndex_ChiPhiKhac) = "Chi phí khác (đ)"
            Me.txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước trước thuế"
            Me.txt_TieuDeCot(ColIndex_Nhom) = ""
        End Sub

#Region " Mouse Events "

        ''' <summary>
        ''' Opens the editor the same way F2 does, passing False, unlike typing a key, which passes
        ''' True. It then aligns the editor text with the selected cell's alignment.
        ''' </summary>
        Friend Overrides Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            BeginEdit(False)
            txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        End Sub

        ''' <summary>
        ''' Starts a selection, extends it, or begins a column resize. A right-click inside the
        ''' current selection returns at once, so the selection stays unchanged.
        ''' </summary>
        Friend Overrides Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Try
                If e.Button = System.Windows.Forms.MouseButtons.Right Then
                    Dim tmpRange As WelroVan.Range = GetRange(e.Location, False)
                    If RangeSelected IsNot Nothing Then
                        If Me.RangeSelected.ContainsCell(tmpRange) Then
                            Exit Sub
                        End If
                    End If
                End If

                If Me._IsEditing Then EndEdit()
                ' The current highlight is drawn with False before the selection changes and drawn
                ' again with True afterwards. MouseMove uses the same False-then-True pattern.
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, False)
                ' With Shift held, StartSelectedCell stays as the anchor and the range runs from
                ' it to the clicked cell.
                If My.Computer.Keyboard.ShiftKeyDown Then
                    Me.RangeSelected = Me.GetRange(Me.StartSelectedCell, GetRange(e.Location, False))
                Else
                    ' MouseDownPoint is recorded before the header test because MouseUp measures
                    ' the drag distance for a resize from it.
                    Me.MouseDownPoint = e.Location
                    Me.StartSelectedCell = Me.GetRange(e.Location, False)
                    'Click vào Header
                    If e.Y < Me.ColumnHeaderHeight AndAlso Me.Pic_Main.Cursor = Cursors.mCursors.Cursor_VE_SIZEB Then
                        Me.MouseMode = "Resize Column"
                        Me.MouseDownColumn = Me.MouseInColumnRight(e.Location)
                        Me.MouseDownColumnLeft = ColumnLeft(Me.MouseDownColumn, Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
                        Exit Sub
                    End If
                    Me.RangeSelected = Me.StartSelectedCell
                End If
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, False)
                Me.txt_Focus.Focus()
                Me.SheetView.GetRowIndexFromY(e.Y, -1)
                ' RangeSelectionChanged handling runs only when the data table has rows.
                If Me._Data.Rows.Count > 0 Then DoRangeSelectionChanged()
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseDown", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' In resize mode with the left button down, a dotted guide line follows the pointer.
        ''' Otherwise the handler updates the cursor or drags the selection.
        ''' </summary>
        Friend Overrides Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Try
                If Me.MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                    ' This local gr, created and disposed for each move, hides the field gr used
                    ' by the selection drawing below.
                    Using gr As Graphics = Me.Pic_Main.CreateGraphics
                    ' FrontX > 0 means a guide was drawn earlier, so Refresh erases it before the
                    ' next one is drawn.
                    If Me.FrontX > 0 Then Me.Pic_Main.Refresh()
                    ' The guide is drawn only to the right of the column's left edge.
                    If e.X > Me.MouseDownColumnLeft Then
                        Me.FrontX = e.X
                        gr.DrawLine(GridDotPen, e.X, 0, e.X, Me.Pic_Main.Height - 1)
                    End If
                    End Using
                    Exit Sub
                End If
                ' While editing, the cursor stays the same and dragging does not change the
                ' selection.
                If Me._IsEditing Then Exit Sub
                ' Over the header, the cursor becomes the resize cursor near a column's right edge
                ' and the down-arrow cursor elsewhere.
                If e.Y < Me.ColumnHeaderHeight Then
                    Dim ColIndex As Integer = MouseInColumnRight(e.Location)
                    If ColIndex >= 0 Then
                        If Me.Pic_Main.Cursor <> Cursors.mCursors.Cursor_VE_SIZEB Then Me.Pic_Main.Cursor = Cursors.mCursors.Cursor_VE_SIZEB
                    ElseIf Me.Pic_Main.Cursor <> Cursors.mCursors.Cursor_Down Then
                        Me.Pic_Main.Cursor = Cursors.mCursors.Cursor_Down
                    End If
                    Exit Sub
                End If
                If Me.Pic_Main.Cursor <> Cursors.mCursors.Cursor_Cross Then Me.Pic_Main.Cursor = Cursors.mCursors.Cursor_Cross

                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' The dragged range always runs from the anchor set in MouseDown to the cell
                    ' under the pointer.
                    Dim tmpRange As WelroVan.Range = Me.GetRange(Me.StartSelectedCell, Me.GetRange(e.Location, True))
                    If Me.RangeSelected IsNot Nothing Then
                        ' Row count plus column count equals 2 only for a single cell. The text is
                        ' then the ABCHex column label followed by the 1-based row, because +
                        ' binds tighter than &: RowIndex 9 gives label & "10". Rows 0 to 4 raise
                        ' no event.
                        If tmpRange.ColumnCount + tmpRange.RowCount = 2 Then
                            If Me.RowCount > 0 AndAlso tmpRange.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(ABCHex(tmpRange.ColumnIndex) & tmpRange.RowIndex + 1, Me.DataRow(tmpRange.RowIndex), tmpRange)
                            End If
                        Else
                            If Me.RowCount > 0 AndAlso tmpRange.RowIndex > 4 Then
                                ' For a block the text has the form "3R x 2C", meaning rows by
                                ' columns.
                                RaiseEvent RangeSelectionChanged(tmpRange.RowCount & "R x " & tmpRange.ColumnCount & "C", Me.DataRow(tmpRange.RowIndex), tmpRange)
                            End If
                        End If
                    End If
                    ' Redrawing happens only when the range's position or size actually changed.
                    If Me.RangeSelected IsNot Nothing AndAlso (tmpRange.RowIndex <> Me.RangeSelected.RowIndex Or tmpRange.RowCount <> Me.RangeSelected.RowCount Or tmpRange.ColumnIndex <> Me.RangeSelected.ColumnIndex Or tmpRange.ColumnCount <> Me.RangeSelected.ColumnCount) Then
                        ' For rows from 5 to just below StartRow, the selection is replaced
                        ' without the erase and draw calls. The Refresh below repaints in every
                        ' case.
                        If tmpRange.RowIndex > 4 And tmpRange.RowIndex < Me.StartRow Then
                            'Không di chuyển khu vực chọn nằm trong phần cố định
                            Me.RangeSelected = tmpRange
                        Else
                            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
                            Me.RangeSelected = tmpRange
                            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
                        End If
                        Me.Pic_Main.Refresh() 'Tạm thời vẽ mới lại
                    End If
                End If

            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseMove", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Ends a column resize, or reports the final selection on a plain left release.
        ''' </summary>
        Friend Overrides Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Try
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    If Me.MouseMode = "Resize Column" Then
                        ' New width = old width + (release X - press X). For example, width 80
                        ' pressed at x=300 and released at x=270 gives 50. Released at x=200 it
                        ' gives -20, which is raised to the 10 px minimum.
                        Dim CellWidth As Integer = Me.ColWidth(Me.MouseDownColumn) + e.X - Me.MouseDownPoint.X
                        If CellWidth <= 10 Then CellWidth = 10
                        Me.ColWidths(Me.MouseDownColumn) = CellWidth
                        ' SheetView gets the new widths before Draw so the layout and hit-testing
                        ' use them.
                        Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
                        Draw()
                        Me.MouseMode = ""
                        Exit Sub
                    End If
                    If Not My.Computer.Keyboard.ShiftKeyDown Then
                        If Me.RangeSelected IsNot Nothing Then
                            ' For a multi-cell selection, only its top-left cell is reported here,
                            ' in the label-plus-row form.
                            RaiseEvent RangeSelectionChanged(ABCHex(Me.RangeSelected.ColumnIndex) & Me.RangeSelected.RowIndex + 1, Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
                        End If
                    End If
                End If
                ' MouseMode is cleared on every path, including after an exception, so a failed
                ' resize does not leave the grid stuck in resize mode.
                Me.MouseMode = ""
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseUp", "", Nothing)
                Me.MouseMode = ""
            End Try
        End Sub

        Friend Overrides Sub Pic_Main_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            _Draw(Nothing, False)
        End Sub

#End Region

#Region " txt_Focus "

        ''' <summary>
        ''' Maps keys to grid commands. Ctrl turns an arrow key into a jump to the first or last row
        ''' or column, and Ctrl+Home or Ctrl+End goes to the grid's corners.
        ''' </summary>
        Friend Overrides Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                Dim ii As Integer
                Select Case e.KeyCode
                    Case System.Windows.Forms.Keys.Return : GotoCell_Down()
                    Case System.Windows.Forms.Keys.Down
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_LastRow()
                        Else
                            GotoCell_Down()
                        End If
                    Case System.Windows.Forms.Keys.Up
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_FirstRow()
                        Else
                            GotoCell_Up()
                        End If
                    Case System.Windows.Forms.Keys.Left
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_FirstColumn()
                        Else
                            GotoCell_Left()
                        End If
                    Case System.Windows.Forms.Keys.Right
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_LastColumn()
                        Else
                            GotoCell_Right()
                        End If
                    Case System.Windows.Forms.Keys.PageDown
                        ' PageDown works in scroll-map positions, not raw row indexes. For
                        ' example, a row at map position 10, with 20 rows in view and a map length
                        ' of 25, moves to min(30, 24) = 24, which VScrollMap turns back into a row
                        ' index.
                        ii = System.Math.Min(Me.SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) + Me.ViewDataRowCount, Me.SheetView.VScrollMapLength - 1)
                        Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(ii)
                        ' Assigning an unchanged Value raises no ValueChanged event, so Draw is
                        ' called directly in that case.
                        If Me.VScrollBar1.Value = ii Then
                            Draw()
                        Else
                            Me.VScrollBar1.Value = ii
                        End If
                    Case System.Windows.Forms.Keys.PageUp
                        ' Mirrors PageDown, moving back by one view and clamping at map position
                        ' 0.
                        ii = System.Math.Max(Me.SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) - Me.ViewDataRowCount, 0)
                        Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(ii)
                        If Me.VScrollBar1.Value = ii Then
                            Draw()
                        Else
                            Me.VScrollBar1.Value = ii
                        End If

                    Case System.Windows.Forms.Keys.Home
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_Home()
                        Else
                            GotoCell_FirstColumn()
                        End If
                    Case System.Windows.Forms.Keys.End
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_End()
                        Else
                            GotoCell_LastColumn()
                        End If

                    Case System.Windows.Forms.Keys.F2
                        e.SuppressKeyPress = True : BeginEdit(False)
                    Case System.Windows.Forms.Keys.F5
                        RefreshMe() : Exit Sub
                    Case System.Windows.Forms.Keys.F9
                        e.SuppressKeyPress = True
                        If e.Control Then CopyCungDuongTuHMKhac(AppMain.HMIndex - 1)
                    Case System.Windows.Forms.Keys.Escape
                        e.SuppressKeyPress = True : CancelEdit()
                    Case System.Windows.Forms.Keys.Delete
                        ' In a single-line If, every statement after Then separated by colons
                        ' belongs to it. The same holds for Cut and Paste below, so while editing
                        ' the key is left to the text box.
                        If Not _IsEditing Then e.SuppressKeyPress = True : ClearSelection() : RefreshMe()
                    Case System.Windows.Forms.Keys.Insert
                        e.SuppressKeyPress = True
                    Case System.Windows.Forms.Keys.F8
                        e.SuppressKeyPress = True
                    Case System.Windows.Forms.Keys.X
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Not _IsEditing Then e.SuppressKeyPress = True : Cut() : RefreshMe()
                        End If
                    Case System.Windows.Forms.Keys.C
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Not _IsEditing Then e.SuppressKeyPress = True : Copy()
                        End If
                    Case System.Windows.Forms.Keys.V
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Not _IsEditing Then
                                e.SuppressKeyPress = True : Paste() : RefreshMe()
                            End If
                        End If
                    Case System.Windows.Forms.Keys.Z
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Not _IsEditing Then
                                e.SuppressKeyPress = True
                                If Undo(True) Then RefreshMe()
                            End If
                        End If
                    Case System.Windows.Forms.Keys.Y
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Not _IsEditing Then
                                e.SuppressKeyPress = True
                                If Redo(True) Then RefreshMe()
                            End If
                        End If
                    ' A modifier or Caps Lock pressed alone is ignored so that it does not start
                    ' editing through Case Else.
                    Case Keys.ShiftKey, Keys.ControlKey
                    Case Keys.CapsLock
                    Case Keys.Shift, Keys.Control, Keys.Alt
                    Case Else

                        ' Any other key outside editing, with no Ctrl or Alt held, shrinks the
                        ' selection to its top-left cell, recomputes its rectangle and starts
                        ' editing with BeginEdit(True).
                        If Not Me.IsEditing Then
                            If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                            If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
                            Me.RangeSelected.Rectangle = Me.SheetView.GetRectangle(Me.RangeSelected)
                            Me.BeginEdit(True)
                        End If
                End Select
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.KeyDown", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' When the editor's Tag is "Number", only control characters below code 32 (such as
        ''' Backspace), digits and decimal marks get through. Either '.' or ',' becomes
        ''' AppMain.Derchar, and any other character is set to Nothing.
        ''' </summary>
        Friend Overrides Sub txt_Focus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
            If Me.txt_Focus.Tag = "Number" AndAlso e.KeyChar >= Chr(32) Then
                If "0123456789.,".Contains(e.KeyChar) Then
                    If ".,".Contains(e.KeyChar) Then
                        e.KeyChar = AppMain.Derchar
                    End If
                Else
                    e.KeyChar = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each 40 units of wheel delta scroll one row, so a standard 120-unit notch moves 3 rows,
        ''' upward for a positive delta. The result is clamped to 0..Maximum before it is assigned.
        ''' </summary>
        Friend Overrides Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim newValue As Integer = Me.VScrollBar1.Value
            newValue -= e.Delta \ 40
            If newValue > Me.VScrollBar1.Maximum Then
                newValue = Me.VScrollBar1.Maximum
            ElseIf newValue < 0 Then
                newValue = 0
            End If
            Me.VScrollBar1.Value = newValue
        End Sub

        ''' <summary>
        ''' Widens the in-cell editor as text is typed and never narrows it. The new width is the
        ''' larger of cell width - 1 and the measured text width + 16, with text wrapped at 500 px.
        ''' </summary>
        Private Sub txt_Focus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Focus.TextChanged
            Try
                If Me._IsEditing AndAlso Me.RangeSelected IsNot Nothing AndAlso Me.RangeSelected.ColumnIndex >= 0 Then
                    With Me.txt_Focus
                        Dim neww As Integer = Math.Max(Me.RangeSelected.Width - 1, Me.gr.MeasureString(.Text, .Font, New SizeF(500, Me.RangeSelected.Height - 1), Me.RangeSelected.StringFormat).Width + 16)
                        If neww > .Width Then
                            .Width = neww
                            ' A right-aligned editor is moved left as it grows, so its right edge
                            ' stays on the cell's right edge.
                            If .TextAlign = HorizontalAlignment.Right Then .Left = Me.RangeSelected.Right - neww
                        End If
                    End With
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Ignored while Lock_cb_Focus_SelectedIndexChanged is set or the combo is hidden. Only
        ''' rows above index 5, and only the three drop-down columns, are written.
        ''' </summary>
        Friend Overrides Sub cb_Focus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not Me.Lock_cb_Focus_SelectedIndexChanged Then
                Try
                    If Not Me.cb_Focus.Visible Then Exit Sub
                    If Me.RangeSelected Is Nothing OrElse Me.RangeSelected.RowIndex <= 5 Then Exit Sub
                    If Not (Me.RangeSelected.ColumnIndex = ColIndex_BacHang) And Not (Me.RangeSelected.ColumnIndex = ColIndex_PhuongTien) And Not (Me.RangeSelected.ColumnIndex = ColIndex_LoaiDuong) Then Exit Sub
                    Dim row As System.Data.DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                    If row Is Nothing Then Exit Sub
                    Dim strText As String = Me.cb_Focus.Text

                    ' The chosen text is stored first, then its coefficient is looked up. For
                    ' example, the default "Xe 3 cầu" writes 1.3 into ColIndex_HSPhuongTien. A
                    ' road type stores its text only.
                    row(Me.RangeSelected.ColumnIndex) = strText
                    Select Case Me.RangeSelected.ColumnIndex
                        Case ColIndex_BacHang
                            row(ColIndex_HSBacHang) = Converts.ToDbl(Me.BacHangs(strText), 0)
                        Case ColIndex_PhuongTien
                            row(ColIndex_HSPhuongTien) = Converts.ToDbl(Me.PhuongTiens(strText), 0)
                        Case ColIndex_LoaiDuong
                    End Select
                    ' Totals are recalculated before the redraw so the grid shows the new
                    ' coefficient's effect.
                    Me.CalcAll()
                    Me.Draw()
                Catch ex As Exception
                    mEEr.Report(ex, "GridCuocTCQN.cb_Focus_SelectedIndexChanged", "", Nothing)
                End Try
            End If
        End Sub

#End Region

#Region " Button, TextChanged, but on form "

        Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
            ' Changes are ignored until both the form and the application report loading complete
            ' and data exists.
            If Me.MeLoadOK AndAlso AppMain.StartUpOK AndAlso Me._Data Is Nothing = False Then
                Try
                    Me._Infos("AnVTKoTinhCuoc", "", True) = Me.chk_AnVTKoTinhCuoc.Checked

                    ' ShowHideVatTuKhongTinhCuoc returns True when something changed, and only
                    ' then are the scroll map and view rebuilt.
                    If Me.ShowHideVatTuKhongTinhCuoc(Me.chk_AnVTKoTinhCuoc.Checked) Then
                        Me.RefreshScrollMap()
                        Draw()
                    End If
                Catch ex As Exception
                    mEEr.Report(ex, "GridCuocTC.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Switches the three loading-cost columns between fixed widths (75, 60, 55) and zero
        ''' width. It also sets data row 3's Height to 0 when enabled and -1 when disabled, and
        ''' saves the choice in _Infos.
        ''' </summary>
        Private Sub chk_TinhCPBocDo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_TinhCPBocDo.CheckedChanged
            If Me.MeLoadOK AndAlso AppMain.StartUpOK AndAlso Me._Data Is Nothing = False Then
                Try
                    Me.CoTinhChiPhiBocDo = Me.chk_TinhCPBocDo.Checked

                    Me._Infos("CoTinhChiPhiBocDo", "", True) = Me.CoTinhChiPhiBocDo

                    If Me.CoTinhChiPhiBocDo Then
                        Me.ColWidths(Me.ColIndex_DMNCBocDo) = 75
                        Me.ColWidths(Me.ColIndex_CuocNangHa) = 60
                        Me.ColWidths(Me.ColIndex_ThanhTienBocDo) = 55
                        Me.DataRow(3).Item("Height") = 0
                    Else
                        Me.ColWidths(Me.ColIndex_DMNCBocDo) = 0
                        Me.ColWidths(Me.ColIndex_CuocNangHa) = 0
                        Me.ColWidths(Me.ColIndex_ThanhTienBocDo) = 0
                        Me.DataRow(3).Item("Height") = -1
                    End If
                    ' The scroll map is rebuilt before RefreshMe so that the redraw uses the new
                    ' row heights and column widths.
                    Me.RefreshScrollMap()
                    Me.RefreshMe()
                Catch ex As Exception
                    mEEr.Report(ex, "chk_TinhCPBocDo_CheckedChanged", "", Nothing)
                End Try
            End If
        End Sub
#End Region

#Region " Function Ho Tro "

        ''' <summary>
        ''' Returns the index of the column whose right edge lies within 2 px of the pointer X, or
        ''' -1 when the pointer is below the header or inside the row header. Edges are found by
        ''' adding widths to RowHeaderWidth starting at StartColumn. With RowHeaderWidth 40 and
        ''' widths 30 and 50, the edges are at 70 and 120, so x=118 matches the second column.
        ''' </summary>
        Friend Overrides Function MouseInColumnRight(ByVal p As Point) As Integer
            If p.Y > Me.ColumnHeaderHeight Then Return -1
            If p.X < Me.RowHeaderWidth Then Return -1
            Dim ColSum As Integer = Me.RowHeaderWidth
            Dim i As Integer
            For i = Me.StartColumn To Me.ColIndex_MoreInfo
                ColSum += Me.ColWidth(i)
                ' A zero-width column shares its edge with the column before it. The loop returns
                ' the first match, so the earlier column is the one that gets resized.
                If Math.Abs(ColSum - p.X) < 3 Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' The number of data rows in one view. PageUp and PageDown move by this amount.
        ''' </summary>
        Public Overrides Property ViewDataRowCount() As Integer
            Get
                Return _ViewDataRowCount
            End Get
            Set(ByVal value As Integer)
                _ViewDataRowCount = value
            End Set
        End Property

        ''' <summary>
        ''' Draws the 'TH' title rows from StartRow onward, sorted by RowIndex, only while StartRow
        ''' &lt;= 2. T comes in as the top Y and leaves below the last row drawn, so the caller
        ''' continues from there.
        ''' </summary>
        Friend Overrides Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
            If Me.StartRow <= 2 Then

                Dim tHeights As Integer
                Dim str As String
                Dim vrCell As WelroVan.Range
                Dim newRowIndex As Integer
                Dim newRowHeight As Integer
                Dim row As System.Data.DataRow
                Dim newRect As Rectangle
                Dim tmp As Integer

                Dim rows() As System.Data.DataRow = Me._Data.Select("(RowIndex>=" & Me.StartRow & ")AND(Nhom='TH')", "RowIndex")
                ' tHeights is the sum of all column widths, so each title spans the whole table
                ' width.
                For scol As Integer = 0 To Me.ColWidths.Length - 1
                    tHeights += Me.ColWidth(scol)
                Next

                ' tmp is RowHeaderWidth minus the widths of columns 0 through StartColumn, which
                ' gives the X where title text starts.
                tmp = Me.RowHeaderWidth
                For scol As Integer = 0 To Me.StartColumn
                    tmp -= Me.ColWidth(scol)
                Next

                For i As Integer = 0 To rows.Length - 1

                    row = rows(i)
                    newRowIndex = CInt(row("RowIndex"))
                    newRowHeight = CInt(row("Height"))

                    ' A negative Height skips the text. That row still gets a row-header number
                    ' and a SheetView entry, but T does not move for it.
                    If newRowHeight >= 0 Then
                        str = Converts.ToStr(row("STT"), "")

                        vrCell = New WelroVan.Range(-1, -1, 0, 0)

                        ' The STT value is parsed by FromStr into text plus the Font and
                        ' StringFormat used to measure and draw it.
                        vrCell.FromStr(1, 1, str)
                        str = vrCell.Value

                        If str <> "" Then

                            ' The height comes from the text wrapped to the table width minus 3.
                            ' Rows 0, 1 and 2 are kept at no less than 26, 20 and 24 px. With
                            ' empty text, the stored Height is used as it is.
                            newRowHeight = gr.MeasureString(str, vrCell.Font, New SizeF(tHeights - 3, 100), vrCell.StringFormat).Height
                            If newRowIndex = 0 Then
                                If newRowHeight < 26 Then newRowHeight = 26
                            ElseIf newRowIndex = 1 Then
                                If newRowHeight < 20 Then newRowHeight = 20
                            ElseIf newRowIndex = 2 Then
                                If newRowHeight < 24 Then newRowHeight = 24
                            End If

                            newRect = New Rectangle(tmp + 3, T + 1, tHeights - 3, newRowHeight - 2)
                            gr.DrawString(str, vrCell.Font, Brushes.Black, newRect, vrCell.StringFormat)
                        End If

                        newRect = New Rectangle(tmp, T, tHeights, newRowHeight)
                    End If

                    newRect = New Rectangle(-2, T, Me.RowHeaderWidth + 4, newRowHeight)
                    ' The 1-based row number (RowIndex 0 prints 1) is drawn in the row header.
                    gr.DrawString(newRowIndex + 1, mFonts.HeaderFont, Brushes.Black, newRect, mStringFormats.StrFormatBottomCenter)

                    ' The row's header rectangle is registered with SheetView at the current T.
                    Me.SheetView.RowAdd(newRowIndex, New Rectangle(0, T, Me.RowHeaderWidth, newRowHeight))

                    'Vẽ Cột Số thứ tự
                    Me.SheetView.ReDrawRowHeaderCell(gr, newRowIndex, T, Me.RowHeaderWidth, newRowHeight)

                    ' Only a positive height moves T, so zero-height and negative-height rows take
                    ' no vertical space.
                    If newRowHeight > 0 Then T += newRowHeight

                    ' The separator line is drawn across the row header at the row's new bottom.
                    gr.DrawLine(HeaderGridPen, 1, T, Me.RowHeaderWidth - 1, T)
                Next
            End If
        End Sub

#End Region

    End Class

#End Region


End Namespace
