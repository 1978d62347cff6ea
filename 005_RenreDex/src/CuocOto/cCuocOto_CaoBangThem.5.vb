' Builds the lookup tables, column titles and input handling for a drawn grid sheet. It reads the
' loaded table _BangCuoc into BacHangs and PhuongTiens, adds a fixed six-entry LoaiDuongs, and
' copies each table's keys into a sorted array. It lists the *.CVC files of the CuocVC data folder
' in cb_DSBangCuoc. Pic_Main mouse handlers and the hidden txt_Focus key handlers share
' RangeSelected, StartSelectedCell, MouseMode, MouseDownColumn and ColWidths. MouseDown starts a
' selection or a column resize, MouseMove extends it or draws the resize guide, and MouseUp
' commits it and always resets MouseMode.
Imports MiraLio.Interfaces
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.Skins
Imports BrameNix

Imports RenreDex.Zendaria.WelroVan
Imports RenreDex.Zendaria.EtaData

Namespace CuocOto

Partial Public Class cCuocOto_CaoBangThem
    Inherits cCuocOtoSheet
    Implements iSoltaVex

    ''' <summary>
    ''' Rebuilds the list of .CVC files. The Lock_cb_DSBangCuoc_SelectedIndexChanged flag is raised
    ''' while the items are cleared and refilled. Finally lowers it again, so it is False on every
    ''' exit, including the early Exit Sub calls when no files are found.
    ''' </summary>
    Friend Overrides Sub RefreshDanhMucBangCuoc()
        Try
            Lock_cb_DSBangCuoc_SelectedIndexChanged = True
            cb_DSBangCuoc.Items.Clear()

            ' The folder path is PathData() followed directly by "CuocVC", so any separator must
            ' already be at the end of PathData(). Creating the folder first lets GetFiles run on
            ' a first start without an exception.
            If Not IO.Directory.Exists(ZentaLio.PathData() & "CuocVC") Then
                MkDir(ZentaLio.PathData() & "CuocVC")
            End If

            Dim s() As String = IO.Directory.GetFiles(ZentaLio.PathData() & "CuocVC", "*.CVC")
            If s Is Nothing Then
                Exit Sub
            End If
            ' An empty folder leaves the combo box empty and skips the default selection below.
            If s.Length = 0 Then Exit Sub

            ' Sorting the full paths of files in one folder orders them by file name, so the combo
            ' lists the tables alphabetically without extensions.
            Array.Sort(s)
            For i As Integer = 0 To s.Length - 1
                cb_DSBangCuoc.Items.Add(IO.Path.GetFileNameWithoutExtension(s(i)))
            Next i
            Lock_cb_DSBangCuoc_SelectedIndexChanged = False

            ' Picks the table name saved under "TenBangCuocOto", or "CaoBang_QD01_2012" when it is
            ' blank. Text is assigned after the lock is lowered, so any selection change it raises
            ' is not held back by the flag.
            If Not _Infos Is Nothing Then
                Dim sCuocOto As String = _Infos.Item("TenBangCuocOto", "", True).Trim
                If sCuocOto = "" Then
                    sCuocOto = "CaoBang_QD01_2012"
                End If
                cb_DSBangCuoc.Text = sCuocOto
            End If
            s = Nothing
        Catch ex As Exception
            mEEr.Report(ex, "RefreshDanhMucBangCuocOto")
        Finally
            Lock_cb_DSBangCuoc_SelectedIndexChanged = False
        End Try
    End Sub
    ''' <summary>
    ''' Loads the coefficient for each BacHang key of _BangCuoc. Each value is split on sp_iCell,
    ''' and only the first cell is used after its comma is turned into a dot. A value that does not
    ''' convert becomes 0. Example: key "Hàng bậc 2" with value "1,05" followed by more cells
    ''' becomes key "Bậc 2" with 1.05.
    ''' </summary>
    Friend Overrides Sub InitBacHang()
        Dim MaxIndex As Integer
        With BacHangs
            .Clear()
            Dim sKeys() As String = _BangCuoc.BacHang.Keys
            Dim sArr() As String

            If Not sKeys Is Nothing Then
                If sKeys.Length > 0 Then
                    MaxIndex = sKeys.Length - 1
                    For i As Integer = 0 To MaxIndex
                        sArr = Split(_BangCuoc.BacHang.Item(sKeys(i), "", True), sp_iCell)
                        sArr(0) = sArr(0).Replace(",", ".")
                        sKeys(i) = sKeys(i).Replace("Hàng bậc", "Bậc")
                        .Add(sKeys(i), Converts.ToDbl(sArr(0), 0))
                    Next
                End If
                sKeys = Nothing
            End If

            ' With no keys in the table, four default entries are added, here as strings rather
            ' than numbers.
            If .Count = 0 Then
                .Add("Bậc 1", "1")
                .Add("Bậc 2", "1.05")
                .Add("Bậc 3", "1.1")
                .Add("Bậc 4", "1.15")
            End If

            ' BacHangs always holds at least one entry at this point, so the ReDim size is never
            ' negative. The sort is textual, so "Bậc 10" would come before "Bậc 2".
            ReDim sArr(BacHangs.Count - 1)
            BacHangs.Keys.CopyTo(sArr, 0)
            Array.Sort(sArr)
            BacHangsArr = sArr
        End With
    End Sub
    ''' <summary>
    ''' Same steps as InitBacHang for _BangCuoc.PhuongTien, but the keys are kept unchanged. The
    ''' first cell of each value, with comma as dot, becomes the coefficient, and unconvertible text
    ''' becomes 0.
    ''' </summary>
    Friend Overrides Sub InitHinhThucVC()
        With PhuongTiens
            .Clear()

            Dim MaxIndex As Integer
            Dim sKeys() As String = _BangCuoc.PhuongTien.Keys

            Dim sArr() As String
            If Not sKeys Is Nothing Then
                If sKeys.Length > 0 Then
                    MaxIndex = sKeys.Length - 1
                    For i As Integer = 0 To MaxIndex
                        sArr = Split(_BangCuoc.PhuongTien.Item(sKeys(i), "", True), sp_iCell)
                        sArr(0) = sArr(0).Replace(",", ".")
                        .Add(sKeys(i), Converts.ToDbl(sArr(0), 0))
                    Next
                End If
                sKeys = Nothing
            End If
            ' Falls back to five fixed entries with numeric coefficients when the table has no
            ' keys.
            If .Count = 0 Then
                .Clear()
                .Add("Ô tô", 1)
                .Add("Xe 3 cầu", 1.3)
                .Add("Xe <3 tấn", 1.3)
                .Add("Xe tự đổ, nâng hạ", 1.15)
                .Add("Xe có hút xả", 1.2)
            End If

            ' Rebuilt from the keys after every load, so PhuongTiensArr stays in step with
            ' PhuongTiens. The order is textual, not by coefficient.
            ReDim sArr(PhuongTiens.Count - 1)
            PhuongTiens.Keys.CopyTo(sArr, 0)
            Array.Sort(sArr)
            PhuongTiensArr = sArr
        End With
    End Sub
    ''' <summary>
    ''' Unlike the two methods above, this one does not read _BangCuoc. It always creates the same
    ''' six keys with empty values.
    ''' </summary>
    Friend Overrides Sub InitLoaiDuong()
        With LoaiDuongs
            .Clear()
            .Add("Loại 1", "")
            .Add("Loại 2", "")
            .Add("Loại 3", "")
            .Add("Loại 4", "")
            .Add("Loại 5", "")
            .Add("Loại 6", "")


            ' Single-digit suffixes sort as "Loại 1" to "Loại 6", so the array keeps the insertion
            ' order.
            ReDim LoaiDuongsArr(LoaiDuongs.Count - 1)
            LoaiDuongs.Keys.CopyTo(LoaiDuongsArr, 0)
            Array.Sort(LoaiDuongsArr)
        End With
    End Sub

    ''' <summary>
    ''' Sizes the title array to ColIndex_Nhom + 1, so ColIndex_Nhom must be the highest column
    ''' index; any larger index below would throw. The State and Nhom columns get empty titles. The
    ''' three "Định mức"/"Thành tiền" pairs repeat the same text for different column groups.
    ''' </summary>
    Friend Overrides Sub InitTieuDeCot()
        ReDim txt_TieuDeCot(ColIndex_Nhom)
        txt_TieuDeCot(ColIndex_State) = ""
        txt_TieuDeCot(ColIndex_STT) = "STT"
        txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
        txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
        txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"
        txt_TieuDeCot(ColIndex_KLDonVi) = "Khối lượng đơn vị"
        txt_TieuDeCot(ColIndex_NguonMua) = "Nguồn mua"
        txt_TieuDeCot(ColIndex_GiaTB) = "Giá mua"
        txt_TieuDeCot(ColIndex_BacHang) = "Bậc hàng"
        txt_TieuDeCot(ColIndex_HSBacHang) = "Hệ số bậc hàng"
        txt_TieuDeCot(ColIndex_PhuongTien) = "Phương tiện"
        txt_TieuDeCot(ColIndex_HSPhuongTien) = "Hệ số P.tiện"
        txt_TieuDeCot(ColIndex_LoaiDuong) = "Loại đường"
        txt_TieuDeCot(ColIndex_CuLy) = "Cự ly"
        txt_TieuDeCot(ColIndex_TongCuLy) = "Tổng cự ly"
        txt_TieuDeCot(ColIndex_CuocCoBan) = "Cước cơ bản"
        txt_TieuDeCot(ColIndex_CuocThem) = "Cước được tăng/giảm thêm"
        txt_TieuDeCot(ColIndex_ThanhTienVC) = "Thành tiền"
        txt_TieuDeCot(ColIndex_DMBocDo) = "Định mức"
        txt_TieuDeCot(ColIndex_ThanhTienBocDo) = "Thành tiền"
        txt_TieuDeCot(ColIndex_DMHaoHut) = "Định mức"
        txt_TieuDeCot(ColIndex_ThanhTienHaoHut) = "Thành tiền"
        txt_TieuDeCot(ColIndex_CuocKhac) = "Chi phí khác (đ)"
        txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước"
        txt_TieuDeCot(ColIndex_Nhom) = ""
    End Sub

    ''' <summary>
    ''' Opens the editor on the current selection and aligns its text the way the selected cell is
    ''' aligned.
    ''' </summary>
    Friend Overrides Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        BeginEdit(False)
        txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
    End Sub
    ''' <summary>
    ''' A right click inside the current selection returns at once, so the selection and any open
    ''' edit stay as they are. Every other press ends the edit, erases the old highlight and then
    ''' sets the new selection.
    ''' </summary>
    Friend Overrides Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim newRangeSelected As Range
                newRangeSelected = GetRange(e.Location, False)
                If Not RangeSelected Is Nothing AndAlso RangeSelected.ContainsCell(newRangeSelected) Then
                    Exit Sub
                End If
            End If
            If (_IsEditing) Then
                EndEdit()
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, False)
            ' Shift extends the range from the previous anchor. A plain press makes the pressed
            ' cell the new anchor.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)
                ' A press in the header while the resize cursor shows enters resize mode. It
                ' records the column and its left edge, then returns before any selection is
                ' drawn. MouseMove and MouseUp read these values.
                If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor Is Cursors.Cursor_VE_SIZEB Then
                    ' Kiểm tra thay đổi độ rộng của cột
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                    Exit Sub
                End If
                RangeSelected = StartSelectedCell
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, False)

            ' Focus goes to txt_Focus so that its KeyDown and KeyPress handlers receive the keys
            ' typed next.
            txt_Focus.Focus()
            SheetView.GetRowIndexFromY(e.Y, -1)

            ' The selection change is reported only when the data has rows.
            If _Data.Rows.Count > 0 Then
                DoRangeSelectionChanged()
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.Pic_Main_MouseDown")
        End Try
    End Sub
    ''' <summary>
    ''' In resize mode with the left button down, Refresh wipes the previous guide line. FrontX &gt;
    ''' 0 means one was drawn. A dotted line is then drawn at the mouse X, but only right of the
    ''' column's left edge.
    ''' </summary>
    Friend Overrides Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try

            If MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                Dim LineGraphics As Graphics = Pic_Main.CreateGraphics

                If FrontX > 0 Then
                    Pic_Main.Refresh()
                End If

                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    LineGraphics.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If

                LineGraphics.Dispose()
                Exit Sub
            End If

            ' Over the header, the cursor shows the resize shape when the mouse is on a column's
            ' right border and the down arrow otherwise. Below the header it shows a cross.
            If e.Y < Me.ColumnHeaderHeight Then
                If Me.MouseInColumnRight(e.Location) >= 0 Then
                    If Pic_Main.Cursor Is Cursors.Cursor_VE_SIZEB = False Then
                        Pic_Main.Cursor = Cursors.Cursor_VE_SIZEB
                    End If
                Else
                    If Pic_Main.Cursor Is Cursors.Cursor_Down = False Then
                        Pic_Main.Cursor = Cursors.Cursor_Down
                    End If
                End If

            Else


                If Pic_Main.Cursor Is Cursors.Cursor_Cross = False Then
                    Pic_Main.Cursor = Cursors.Cursor_Cross
                End If

                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' Dragging builds a range from the anchor to the cell under the mouse.
                    ' RowCount + ColumnCount = 2 means a single cell, reported as column letters
                    ' plus the one-based row. Example: column index 2, row index 5 gives ABCHex(2)
                    ' & 6, since + binds before &. Larger ranges are reported like "3R x 2C". Rows
                    ' 0 to 4 raise no event.
                    Dim newRangeSelected As Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                    If Not RangeSelected Is Nothing Then
                        If newRangeSelected.ColumnCount + newRangeSelected.RowCount = 2 Then
                            If RowCount > 0 AndAlso newRangeSelected.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(ABCHex(newRangeSelected.ColumnIndex) & newRangeSelected.RowIndex + 1, DataRow(newRangeSelected.RowIndex), newRangeSelected)
                            End If
                        Else
                            If RowCount > 0 AndAlso newRangeSelected.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(newRangeSelected.RowCount & "R x " & newRangeSelected.ColumnCount & "C", DataRow(newRangeSelected.RowIndex), newRangeSelected)
                            End If
                        End If
                    End If
                    ' Redraws only when the range really changed. New ranges starting in rows 5 to
                    ' StartRow - 1 are just assigned before the final Refresh. Others first erase
                    ' the old highlight and draw the new one.
                    If Not RangeSelected Is Nothing AndAlso ((newRangeSelected.RowIndex <> RangeSelected.RowIndex) _
                        Or (newRangeSelected.RowCount <> RangeSelected.RowCount) _
                        Or (newRangeSelected.ColumnIndex <> RangeSelected.ColumnIndex) _
                        Or (newRangeSelected.ColumnCount <> RangeSelected.ColumnCount)) Then
                        If newRangeSelected.RowIndex > 4 And newRangeSelected.RowIndex < StartRow Then
                            RangeSelected = newRangeSelected
                        Else
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected = newRangeSelected
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                        End If
                        Pic_Main.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.Pic_Main_MouseMove")
        End Try
    End Sub
    ''' <summary>
    ''' Resize commit: the new width is the old width plus the horizontal drag distance, with a
    ''' floor of 10. Example: width 80, pressed at X 200, released at X 170 gives 50. Released at X
    ''' 100 gives -20, which becomes 10.
    ''' </summary>
    Friend Overrides Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    Dim newWidth As Integer = MyBase.ColWidth(MouseDownColumn) + e.X - MouseDownPoint.X
                    If newWidth <= 10 Then
                        newWidth = 10
                    End If
                    ColWidths(MouseDownColumn) = newWidth
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    Draw(Nothing)
                    MouseMode = ""
                Else
                    ' Without Shift, the release reports the selection's first cell address.
                    ' Shift-drags are not reported here.
                    If Not My.Computer.Keyboard.ShiftKeyDown Then
                        If Not RangeSelected Is Nothing Then
                            RaiseEvent RangeSelectionChanged(ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, DataRow(RangeSelected.RowIndex), RangeSelected)
                        End If
                    End If
                End If
            End If
            ' MouseMode is cleared on both the normal and the exception path, so a failure cannot
            ' leave the grid stuck in resize mode.
            MouseMode = ""
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.Pic_Main_MouseUp")
            MouseMode = ""
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the whole grid whenever the drawing surface changes size.
    ''' </summary>
    Private Shadows Sub Pic_Main_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        _Draw(Nothing, False)
    End Sub

    ''' <summary>
    ''' Navigation, edit and clipboard keys are handled and return early. Keys that reach the end of
    ''' the Select start typing into a cell. The X, C, V, Z and Y cases exit only when Ctrl is held,
    ''' so those letters alone fall through to the typing code.
    ''' </summary>
    Friend Overrides Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            Select Case e.KeyCode

                Case Windows.Forms.Keys.Enter
                    GotoCell_Down()
                    Exit Sub

                Case Windows.Forms.Keys.Down
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastRow()
                    Else
                        GotoCell_Down()
                    End If
                    Exit Sub
                Case Windows.Forms.Keys.Up
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstRow()
                    Else
                        GotoCell_Up()
                    End If
                    Exit Sub
                Case Windows.Forms.Keys.Left
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstColumn()
                    Else
                        GotoCell_Left()
                    End If
                    Exit Sub
                Case Windows.Forms.Keys.Right
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastColumn()
                    Else
                        GotoCell_Right()
                    End If
                    Exit Sub
                Case Windows.Forms.Keys.PageDown
                    ' Page moves work through the scroll map: VScrollMapIndexes gives a row's
                    ' scroll position and VScrollMap gives a position's row. Example: position 10,
                    ' ViewDataRowCount 20, map length 25 gives Min(30, 24) = 24. When the bar is
                    ' already at that position, Draw is called directly. Otherwise the redraw is
                    ' left to the scroll bar value change.
                    Dim v As Integer = Math.Min(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(v)
                    If VScrollBar1.Value = v Then
                        Draw(Nothing)
                    Else
                        VScrollBar1.Value = v
                    End If
                    Exit Sub

                Case Windows.Forms.Keys.PageUp
                    Dim v As Integer = Math.Max(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - ViewDataRowCount, 0)
                    RangeSelected.RowIndex = SheetView.VScrollMap(v)
                    If VScrollBar1.Value = v Then
                        Draw(Nothing)
                    Else
                        VScrollBar1.Value = v
                    End If
                    Exit Sub

                Case Windows.Forms.Keys.Home
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_Home()
                    Else
                        GotoCell_FirstColumn()
                    End If
                    Exit Sub
                Case Windows.Forms.Keys.End
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_End()
                    Else
                        GotoCell_LastColumn()
                    End If
                    Exit Sub
                Case Windows.Forms.Keys.F2
                    e.SuppressKeyPress = True
                    BeginEdit(False)
                    Exit Sub
                ' Ctrl+F5 asks for confirmation, then empties VTDaTinhCuoc and rebuilds all data
                ' from scratch. Plain F5 only refreshes.
                Case Windows.Forms.Keys.F5
                    If e.Control Then
                        If MsgBox("Bạn có chắc chắn muốn phân tích lại toàn bộ bảng cước hay không?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Chú ý") = MsgBoxResult.Yes Then
                            VTDaTinhCuoc = New Hashtable
                            DataClear()
                            _FillData()
                            _Draw(Nothing, False)
                        End If
                    Else
                        RefreshMe()
                    End If
                    Exit Sub
                Case Windows.Forms.Keys.F9
                    e.SuppressKeyPress = True
                    If e.Control Then
                        ' Copies from the entry one below the current AppMain.HMIndex.
                        CopyCungDuongTuHMKhac(AppMain.HMIndex - 1)
                    End If
                    Exit Sub
                Case Windows.Forms.Keys.Escape
                    e.SuppressKeyPress = True
                    CancelEdit()
                    Exit Sub
                Case Windows.Forms.Keys.Delete
                    ' Delete, cut, paste, undo and redo are ignored while a cell is being edited,
                    ' leaving those keys to the editor.
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    ClearSelection()
                    RefreshMe()
                    Exit Sub
                Case Windows.Forms.Keys.Insert
                    e.SuppressKeyPress = True
                    Exit Sub
                Case Windows.Forms.Keys.F8
                    e.SuppressKeyPress = True
                    Exit Sub
                Case Windows.Forms.Keys.X
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Cut()
                        RefreshMe()
                        Exit Sub
                    End If
                Case Windows.Forms.Keys.C
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Copy()
                        Exit Sub
                    End If
                Case Windows.Forms.Keys.V
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Paste()
                        RefreshMe()
                        Exit Sub
                    End If
                Case Windows.Forms.Keys.Z
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        ' When Undo or Redo returns False, the grid is not refreshed.
                        If Undo(True) = False Then Exit Sub
                        RefreshMe()
                        Exit Sub
                    End If
                Case Windows.Forms.Keys.Y
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If Redo(True) = False Then Exit Sub
                        RefreshMe()
                        Exit Sub
                    End If
                ' Modifier keys alone return here so they never start an edit.
                Case Windows.Forms.Keys.ShiftKey, Windows.Forms.Keys.ControlKey, Windows.Forms.Keys.CapsLock, Windows.Forms.Keys.Shift, Windows.Forms.Keys.Control, Windows.Forms.Keys.Alt
                    Exit Sub
            End Select

            ' While the drop-down editor is shown, the top-row digits 1 to 9 (key codes 49 to 57)
            ' pick items 0 to 8 if they exist. Example: "3" is code 51, which selects index 2.
            If cb_Focus.Visible And cb_Focus.Left >= 0 Then
                If e.KeyCode >= 49 And e.KeyCode <= 57 AndAlso cb_Focus.Items.Count > e.KeyCode - 49 Then
                    cb_Focus.SelectedIndex = e.KeyCode - 49
                End If
            ElseIf Not IsEditing Then
                If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                ' Any other key, without Ctrl or Alt, shrinks the selection to its first cell and
                ' starts an edit. It passes True, whereas F2 and double click pass False.
                RangeSelected.RowCount = 1
                RangeSelected.ColumnCount = 1
                RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                BeginEdit(True)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.KeyDown")
        End Try
    End Sub

    ''' <summary>
    ''' For a numeric editor, control characters below a space pass through. Digits are kept, and
    ''' both "." and "," are replaced by AppMain.Derchar. A first "%" is accepted and a second is
    ''' dropped. Any other character is dropped by setting KeyChar to ChrW(0).
    ''' </summary>
    Private Shadows Sub txt_Focus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If txt_Focus.Tag = "Number" Then
            If e.KeyChar >= " "c Then
                If "0123456789.,".Contains(e.KeyChar) = False Then
                    If CStr(e.KeyChar) = "%" Then
                        If txt_Focus.Text.Contains("%") Then
                            e.KeyChar = ChrW(0)
                        Else
                            Exit Sub
                        End If
                    End If
                    e.KeyChar = ChrW(0)
                ElseIf ".,".Contains(e.KeyChar) Then
                    e.KeyChar = AppMain.Derchar
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every 40 units of wheel delta is one scroll step, so a standard 120 notch moves 3 rows.
    ''' Wheel up lowers the value. Example: value 10 with delta 120 gives 7, and with -120 gives 13.
    ''' The result is clamped to 0 through Maximum.
    ''' </summary>
    Private Shadows Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim newVal As Integer = VScrollBar1.Value
        newVal -= e.Delta \ 40

        If newVal > VScrollBar1.Maximum Then
            newVal = VScrollBar1.Maximum
        ElseIf newVal < 0 Then
            newVal = 0
        End If
        VScrollBar1.Value = newVal
    End Sub

    ''' <summary>
    ''' Ignored until both load flags are set and data exists. The choice is stored under
    ''' "AnVTKoTinhCuoc". The grid is remapped and redrawn only when ShowHideVatTuKhongTinhCuoc
    ''' returns True.
    ''' </summary>
    Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
        If MeLoadOK = False OrElse AppMain.StartUpOK = False Then Exit Sub
        If _Data Is Nothing Then Exit Sub

        Try
            _Infos.Item("AnVTKoTinhCuoc", "", True) = chk_AnVTKoTinhCuoc.Checked
            If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                RefreshScrollMap()
                Draw(Nothing)
                Dim GridData = AppMain.CurentHM.GridData_CuocOto(True)  ' có thể k cần đâu
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.chk_AnVTKoTinhCuoc_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike its neighbours, this handler runs without the load checks and reports no errors.
    ''' </summary>
    Private Sub chk_CoDinhTieuDe_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_CoDinhTieuDe.CheckedChanged
        Try
            CoDinhTieuDe = chk_CoDinhTieuDe.Checked
            RefreshScrollMap()
            Draw(Nothing)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The choice is stored under "CoTinhChiPhiBocDo". Shown, the two columns get widths 70 and 55
    ''' and DataRow(3)'s Height is set to 0. Hidden, both widths become 0 and the Height becomes -1.
    ''' The scroll map is rebuilt before the refresh.
    ''' </summary>
    Private Sub chk_TinhCPBocDo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_TinhCPBocDo.CheckedChanged
        If MeLoadOK = False OrElse AppMain.StartUpOK = False Then Exit Sub
        If _Data Is Nothing Then Exit Sub

        Try
            CoTinhChiPhiBocDo = chk_TinhCPBocDo.Checked  ' có thể k cần đâu
            _Infos.Item("CoTinhChiPhiBocDo", "", True) = CoTinhChiPhiBocDo
            If CoTinhChiPhiBocDo Then
                ColWidths(ColIndex_DMBocDo) = 70
                ColWidths(ColIndex_ThanhTienBocDo) = 55
                DataRow(3).Item("Height") = 0
            Else
                ColWidths(ColIndex_DMBocDo) = 0
                ColWidths(ColIndex_ThanhTienBocDo) = 0
                DataRow(3).Item("Height") = -1
            End If

            RefreshScrollMap()
            RefreshMe()
        Catch ex As Exception
            mEEr.Report(ex, "chk_TinhCPBocDo_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern for the two columns stored under "CoTinhChiPhiHaoHut", with widths 45 and 50
    ''' when shown and 0 when hidden. No row height is changed here.
    ''' </summary>
    Private Sub chk_TinhCPHaoHut_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_TinhCPHaoHut.CheckedChanged
        If MeLoadOK = False OrElse AppMain.StartUpOK = False Then Exit Sub
        If _Data Is Nothing Then Exit Sub

        Try
            CoTinhChiPhiHaoHut = chk_TinhCPHaoHut.Checked  ' có thể k cần đâu
            _Infos.Item("CoTinhChiPhiHaoHut", "", True) = CoTinhChiPhiHaoHut
            If CoTinhChiPhiHaoHut Then
                ColWidths(ColIndex_DMHaoHut) = 45
                ColWidths(ColIndex_ThanhTienHaoHut) = 50
            Else
                ColWidths(ColIndex_DMHaoHut) = 0
                ColWidths(ColIndex_ThanhTienHaoHut) = 0
            End If

            RefreshScrollMap()
            RefreshMe()
        Catch ex As Exception
            mEEr.Report(ex, "chk_TinhCPHaoHut_CheckedChanged")
        End Try
    End Sub
End Class
End Namespace
