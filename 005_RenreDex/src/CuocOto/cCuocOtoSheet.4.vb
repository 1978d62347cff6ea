' Lays out and drives a drawn spreadsheet of material transport costs, whose rows live in _Data.
' InitBacHang, InitHinhThucVC and InitLoaiDuong fill the hashtables BacHangs, PhuongTiens and
' LoaiDuongs, and their sorted key arrays, from the loaded rate table _BangCuoc.
' cb_Focus_SelectedIndexChanged reads them back to write a row's factors, then calls CalcAll.
' MouseDown, MouseMove and MouseUp share MouseMode, StartSelectedCell and MouseDownColumn, so a
' press either starts a selection or starts a column resize that the later events finish. nsCuoc
' turns a road label into the table's key and asks _BangCuoc for the rate at a distance.
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition
Imports ElriNia.ModMain
Imports RenreDex.Zendaria.WelroVan.GridFunctions

Namespace CuocOto
Partial Public MustInherit Class cCuocOtoSheet
    Inherits MiraLio.cBaseSheet

    ''' <summary>
    ''' Gives the rate for a road type at a total distance. A blank road type yields 0. Otherwise
    ''' the label is replaced by the table key DuongLoai1 to DuongLoai6 for the first of " 1" to "
    ''' 6" it contains, so "Loại 3" becomes DuongLoai3. Then _BangCuoc.NoiSuy is asked for TongCuLy
    ''' under that key, using the sheet's PPNoiSuy.
    ''' </summary>
    Friend Overridable Function nsCuoc(ByVal LoaiDuong As String, ByVal TongCuLy As Double) As Double
        If Trim(LoaiDuong) = "" Then
            Return 0
        Else
            ' The checks run from 1 to 6 and stop at the first match. A label that holds none of
            ' these is passed to NoiSuy unchanged.
            If LoaiDuong.Contains(" 1") Then
                LoaiDuong = "DuongLoai1"
            ElseIf LoaiDuong.Contains(" 2") Then
                LoaiDuong = "DuongLoai2"
            ElseIf LoaiDuong.Contains(" 3") Then
                LoaiDuong = "DuongLoai3"
            ElseIf LoaiDuong.Contains(" 4") Then
                LoaiDuong = "DuongLoai4"
            ElseIf LoaiDuong.Contains(" 5") Then
                LoaiDuong = "DuongLoai5"
            ElseIf LoaiDuong.Contains(" 6") Then
                LoaiDuong = "DuongLoai6"
            End If
            Return _BangCuoc.NoiSuy(TongCuLy, LoaiDuong, Me.PPNoiSuy)
        End If
    End Function
    ''' <summary>
    ''' Fills cb_DSBangCuoc with the file names, without extension, of the *.CVC files in
    ''' PathData\CuocVC, creating the folder when it is absent. It then selects the table name saved
    ''' in _Infos under TenBangCuocOto, or KhanhHoa_QD730_2014 when no name is saved.
    ''' </summary>
    Friend Overridable Sub RefreshDanhMucBangCuoc()
        Try
            ' The flag is held while the list is cleared and refilled. The Finally block releases
            ' it on every exit, including the early Exit Sub when no file is found.
            Lock_cb_DSBangCuoc_SelectedIndexChanged = True
            Me.cb_DSBangCuoc.Items.Clear()

            If Not System.IO.Directory.Exists(ZentaLio.PathData & "CuocVC") Then
                MkDir(ZentaLio.PathData & "CuocVC")
            End If
            Dim arr() As String = System.IO.Directory.GetFiles(ZentaLio.PathData & "CuocVC", "*.CVC")
            If arr Is Nothing Then Exit Sub
            If arr.Length = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To arr.Length - 1
                cb_DSBangCuoc.Items.Add(System.IO.Path.GetFileNameWithoutExtension(arr(i)))
            Next

            ' Released before Text is set, so that choosing the saved table is not screened out by
            ' the flag.
            Lock_cb_DSBangCuoc_SelectedIndexChanged = False

            If Me._Infos IsNot Nothing Then
                Dim s As String = _Infos.Item("TenBangCuocOto", "", True).Trim()
                If s = "" Then
                    s = "KhanhHoa_QD730_2014"
                End If
                cb_DSBangCuoc.Text = s
            End If

        Catch ex As Exception
            mEEr.Report(ex, "RefreshDanhMucBangCuocOto", "", Nothing)
        Finally
            Lock_cb_DSBangCuoc_SelectedIndexChanged = False
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds BacHangs from _BangCuoc.BacHang. Each key, with "Hàng bậc" shortened to "Bậc", maps
    ''' to the number in the first sp_iCell field of its value, and BacHangsArr receives the keys
    ''' sorted.
    ''' </summary>
    Friend Overridable Sub InitBacHang()
        Dim bh As Hashtable = BacHangs
        bh.Clear()
        Dim sa() As String
        Dim a() As String = _BangCuoc.BacHang.Keys()

        If a IsNot Nothing Then
            If a.Length > 0 Then
                For i As Integer = 0 To a.Length - 1
                    sa = Split(_BangCuoc.BacHang.Item(a(i), "", True), sp_iCell)
                    ' A comma becomes a dot before conversion, so a stored "1,2" is converted from
                    ' "1.2".
                    sa(0) = sa(0).Replace(",", ".")
                    a(i) = a(i).Replace("Hàng bậc", "Bậc")
                    ' Hashtable.Add throws on a duplicate key. Two table keys that become equal
                    ' after the renaming therefore end the method with an exception.
                    bh.Add(a(i), Converts.ToDbl(sa(0), 0))
                Next
            End If
            a = Nothing
        End If
        ' With an empty table Count is 0, and the bound of -1 yields an empty array, so
        ' BacHangsArr is empty rather than Nothing.
        sa = New String(BacHangs.Count - 1) {}
        BacHangs.Keys.CopyTo(sa, 0)
        System.Array.Sort(sa)

        BacHangsArr = sa
        bh = Nothing
    End Sub
    ''' <summary>
    ''' Rebuilds PhuongTiens from _BangCuoc.PhuongTien the same way as the grades. Here the first
    ''' field is kept as text rather than a number, because an entry may carry a road suffix such as
    ''' "*L3" that the dropdown handler splits off.
    ''' </summary>
    Friend Overridable Sub InitHinhThucVC()
        Dim itVC As Hashtable = PhuongTiens
        itVC.Clear()

        Dim a() As String = _BangCuoc.PhuongTien.Keys(),
            sa() As String
        If a IsNot Nothing Then
            If a.Length > 0 Then
                For i As Integer = 0 To a.Length - 1
                    sa = Split(_BangCuoc.PhuongTien.Item(a(i), "", True), sp_iCell)
                    sa(0) = sa(0).Replace(",", ".")
                    itVC.Add(a(i), sa(0))
                Next
            End If
            a = Nothing
        End If

        ' When the table names no vehicle, five built-in vehicle kinds with factors from 1 to 1.3
        ' are used, so the list is never empty. These values are Doubles while table values are
        ' strings; the dropdown handler turns either into text with CStr.
        If itVC.Count = 0 Then
            itVC.Clear()
            itVC.Add("Ô tô", 1)
            itVC.Add("Xe 3 cầu", 1.3)
            itVC.Add("Xe <3 tấn", 1.3)
            itVC.Add("Xe tự đổ, nâng hạ", 1.15)
            itVC.Add("Xe có hút xả", 1.2)
        End If

        ' The keys are sorted into PhuongTiensArr, the same way as BacHangsArr.
        sa = New String(PhuongTiens.Count - 1) {}
        PhuongTiens.Keys.CopyTo(sa, 0)
        System.Array.Sort(sa)
        PhuongTiensArr = sa
        itVC = Nothing
    End Sub
    ''' <summary>
    ''' Fixes the road types to Loại 1 through Loại 6. After sorting, LoaiDuongsArr(0) to (5) hold
    ''' them in that order, and the L1 to L6 suffixes of vehicle entries index them directly. Each
    ''' label contains the " 1" to " 6" that nsCuoc maps to a table key.
    ''' </summary>
    Friend Overridable Sub InitLoaiDuong()
        LoaiDuongs.Clear()
        LoaiDuongs.Add("Loại 1", "")
        LoaiDuongs.Add("Loại 2", "")
        LoaiDuongs.Add("Loại 3", "")
        LoaiDuongs.Add("Loại 4", "")
        LoaiDuongs.Add("Loại 5", "")
        LoaiDuongs.Add("Loại 6", "")
        Dim sa() As String = New String(LoaiDuongs.Count - 1) {}
        LoaiDuongs.Keys.CopyTo(sa, 0)
        System.Array.Sort(sa)
        LoaiDuongsArr = sa
    End Sub
    ''' <summary>
    ''' Sizes txt_TieuDeCot to ColIndex_Nhom + 1 entries. ColIndex_Nhom must therefore be the
    ''' highest index titled here; any column index above it has no title slot.
    ''' </summary>
    Friend Overridable Sub InitTieuDeCot()
        ReDim txt_TieuDeCot(ColIndex_Nhom)
        txt_TieuDeCot(ColIndex_State) = ""
        txt_TieuDeCot(ColIndex_STT) = "STT"
        txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
        txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
        txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"
        txt_TieuDeCot(ColIndex_KLDonVi) = "Khối lượng đơn vị"
        'Bậc hàng
        txt_TieuDeCot(ColIndex_BacHang) = "Bậc hàng"
        txt_TieuDeCot(ColIndex_HSBacHang) = "Hệ số bậc hàng"
        'Phương tiện
        txt_TieuDeCot(ColIndex_NguonMua) = "Nguồn mua"
        txt_TieuDeCot(ColIndex_PhuongTien) = "Phương tiện"
        txt_TieuDeCot(ColIndex_HSPhuongTien) = "Hệ số P.tiện"
        txt_TieuDeCot(ColIndex_LoaiDuong) = "Loại đường"
        txt_TieuDeCot(ColIndex_CuLy) = "Cự ly"
        txt_TieuDeCot(ColIndex_TongCuLy) = "Tổng cự ly"
        txt_TieuDeCot(ColIndex_CuocCoBan) = "Cước cơ bản"
        txt_TieuDeCot(ColIndex_CuocSauThue) = "Sau thuế"
        txt_TieuDeCot(ColIndex_CuocTruocThue) = "Trước thuế"
        'Bốc dỡ
        txt_TieuDeCot(ColIndex_DMNCBocDo) = "ĐM NC bốc dỡ (công/tấn)"
        txt_TieuDeCot(ColIndex_CuocNangHa) = "Cước nâng hạ (đ/tấn)"
        txt_TieuDeCot(ColIndex_ThanhTienBocDo) = "Thành tiền"

        txt_TieuDeCot(ColIndex_GiaTB) = "Giá TB"
        'Hao hụt
        txt_TieuDeCot(ColIndex_DMHaoHut) = "ĐM"
        txt_TieuDeCot(ColIndex_TTHaoHut) = "Thành tiền"

        'Chi phí khác
        txt_TieuDeCot(ColIndex_ChiPhiKhac) = "Chi phí khác (đ)"

        'Tổng cước trước thuế
        txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước trước thuế"
        'Nhóm
        txt_TieuDeCot(ColIndex_Nhom) = ""
    End Sub
    ''' <summary>
    ''' Double-click opens the selected cell for editing, then aligns the edit box to match the
    ''' cell's alignment.
    ''' </summary>
    Friend Overridable Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        Me.BeginEdit(False)
        txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
    End Sub
    Friend Overridable Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Try
            ' A right-click inside the current selection returns at once, so the whole selected
            ' range stays selected.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim r As Range = GetRange(e.Location, False)
                If Not Me.RangeSelected Is Nothing Then
                    If Me.RangeSelected.ContainsCell(r) Then Exit Sub
                End If
            End If
            If _IsEditing Then EndEdit()
            ' The old selection frame is drawn off before the selection changes, and the new frame
            ' is drawn on afterwards (the False/True flag).
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, False)
            ' With Shift held, the selection is extended from the anchor StartSelectedCell to the
            ' clicked cell. Otherwise the clicked cell becomes the new anchor.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)
                If e.Y < ColumnHeaderHeight Then
                    ' MouseMove sets this cursor when the pointer is near a header border, so it
                    ' marks a press on a border. The column and its left edge are kept for
                    ' MouseMove and MouseUp, and the selection is left as it was.
                    If Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                        MouseMode = "Resize Column"
                        MouseDownColumn = MouseInColumnRight(e.Location)
                        MouseDownColumnLeft = ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                        Exit Sub
                    End If
                End If
                RangeSelected = StartSelectedCell
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, False)
            txt_Focus.Focus()
            SheetView.GetRowIndexFromY(e.Y, -1)
            ' The selection-change step runs only when the grid holds data rows.
            If Not _Data.Rows.Count = 0 Then
                DoRangeSelectionChanged()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.Pic_Main_MouseDown", "", Nothing)
        End Try
    End Sub
    Friend Overridable Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        Try
            ' During a resize drag a guide line follows the pointer. Refresh erases the previous
            ' line once one has been drawn (FrontX > 0), and a new line is drawn only to the right
            ' of the column's left edge.
            If MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                Dim gr As Graphics = Pic_Main.CreateGraphics()
                If FrontX > 0 Then Pic_Main.Refresh()
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    gr.DrawLine(GridDotPen, e.X, 0, e.X, CInt(Pic_Main.Height - 1))
                End If
                gr.Dispose()
            Else
                ' Over the header, the cursor shows whether the pointer is within 2 pixels of a
                ' column's right border (resize cursor) or not. Over the body, the cursor is a
                ' cross.
                If e.Y < ColumnHeaderHeight Then
                    If Not MouseInColumnRight(e.Location) < 0 Then
                        If Not Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB
                    Else
                        If Not Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Down
                    End If
                Else
                    If Not Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        Dim NewSelected As Range = GetRange(StartSelectedCell, GetRange(e.Location, True))

                        If Not Me.RangeSelected Is Nothing Then
                            ' A single cell (1 row + 1 column) is reported by its address: column
                            ' letters from ABCHex plus the 1-based row, since RowIndex + 1 is
                            ' evaluated before the &. A larger range is reported as, for example,
                            ' "3R x 2C". Ranges starting in rows 0 to 4 are never reported.
                            If NewSelected.ColumnCount + NewSelected.RowCount = 2 Then
                                If Me.RowCount > 0 Then
                                    If NewSelected.RowIndex > 4 Then RaiseRangeSelectionChanged(mMath.ABCHex(NewSelected.ColumnIndex) & NewSelected.RowIndex + 1, Me.DataRow(NewSelected.RowIndex), NewSelected)
                                End If
                            Else
                                If Me.RowCount > 0 Then
                                    If NewSelected.RowIndex > 4 Then RaiseRangeSelectionChanged(NewSelected.RowCount & "R x " & NewSelected.ColumnCount & "C", Me.DataRow(NewSelected.RowIndex), NewSelected)
                                End If
                            End If

                        End If

                        If Not Me.RangeSelected Is Nothing AndAlso (Not NewSelected.RowIndex = Me.RangeSelected.RowIndex Or Not NewSelected.RowCount = Me.RangeSelected.RowCount Or Not NewSelected.ColumnIndex = Me.RangeSelected.ColumnIndex Or Not NewSelected.ColumnCount = Me.RangeSelected.ColumnCount) Then
                            ' When the new range starts above StartRow it is only assigned.
                            ' Otherwise the old frame is erased and the new one drawn. In both
                            ' cases the picture is then refreshed.
                            If NewSelected.RowIndex > 4 And NewSelected.RowIndex < StartRow Then
                                RangeSelected = NewSelected
                            Else
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected = NewSelected
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                            End If
                            Pic_Main.Refresh()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub
    Friend Overridable Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' The width changes by the horizontal drag distance, with a floor of 10
                    ' pixels. For example, width 80 pressed at X 300 and released at 260 gives 40;
                    ' released at 200 it gives -20, which is raised to 10.
                    Dim newWidth As Integer = ColWidths(MouseDownColumn) + e.X - MouseDownPoint.X
                    If newWidth <= 10 Then newWidth = 10
                    ColWidths(MouseDownColumn) = newWidth
                    ' SheetView receives the new widths before Draw repaints the grid with them.
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    Draw(CType(Nothing, Graphics))
                    MouseMode = ""
                Else
                    ' A plain release reports the final selection. With Shift held nothing is
                    ' raised here, because MouseDown already applied the extended range.
                    If Not My.Computer.Keyboard.ShiftKeyDown Then
                        If Not Me.RangeSelected Is Nothing Then
                            RaiseRangeSelectionChanged(mMath.ABCHex(Me.RangeSelected.ColumnIndex) & Me.RangeSelected.RowIndex + 1, Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
                        End If
                    End If
                End If
            End If
            ' MouseMode is cleared on every path, including after an error, so a failed resize
            ' does not leave the grid in resize mode.
            MouseMode = ""
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.Pic_Main_MouseUp", "", Nothing)
            MouseMode = ""
        End Try
    End Sub
    ''' <summary>
    ''' Repaints the grid whenever the picture box changes size.
    ''' </summary>
    Friend Overridable Sub Pic_Main_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pic_Main.SizeChanged
        _Draw(CType(Nothing, Graphics), False)
    End Sub
    ''' <summary>
    ''' Maps keys to navigation, editing and clipboard actions. Ctrl with an arrow key, Home or End
    ''' jumps to the sheet's edges.
    ''' </summary>
    Friend Overridable Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Select Case e.KeyCode
                Case Windows.Forms.Keys.Down
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastRow()
                    Else
                        Me.GotoCell_Down()
                    End If
                Case Windows.Forms.Keys.Up
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstRow()
                    Else
                        Me.GotoCell_Up()
                    End If
                Case Windows.Forms.Keys.Left
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstColumn()
                    Else
                        Me.GotoCell_Left()
                    End If
                Case Windows.Forms.Keys.Right
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastColumn()
                    Else
                        Me.GotoCell_Right()
                    End If
                Case Windows.Forms.Keys.Prior
                    ' Page Up moves ViewDataRowCount positions up the scroll map rather than by
                    ' raw row numbers. For example, with the selected row at map position 30 and
                    ' 12 visible rows, idx is 18 and the selection moves to the row at position
                    ' 18. The position never goes below 0.
                    Dim idx As Integer = System.Math.Max(SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) - Me.ViewDataRowCount, 0)
                    Me.RangeSelected.RowIndex = SheetView.VScrollMap(idx)
                    ' Setting the scroll bar to the Value it already has would change nothing, so
                    ' the grid is drawn directly in that case.
                    If VScrollBar1.Value = idx Then
                        Me.Draw(Nothing)
                    Else
                        VScrollBar1.Value = idx
                    End If
                Case Windows.Forms.Keys.Next
                    ' Page Down is the mirror step, capped at the last map position,
                    ' VScrollMapLength - 1.
                    Dim idx As Integer = System.Math.Min(SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) + Me.ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    Me.RangeSelected.RowIndex = SheetView.VScrollMap(idx)
                    If VScrollBar1.Value = idx Then
                        Me.Draw(Nothing)
                    Else
                        VScrollBar1.Value = idx
                    End If
                Case Windows.Forms.Keys.Home
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_Home()
                    Else
                        GotoCell_FirstColumn()
                    End If

                Case Windows.Forms.Keys.End
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_End()
                    Else
                        GotoCell_LastColumn()
                    End If

                Case Windows.Forms.Keys.F2
                    e.SuppressKeyPress = True
                    Me.BeginEdit(False)
                Case Windows.Forms.Keys.Enter
                    GotoCell_Down()
                Case Windows.Forms.Keys.F9
                    e.SuppressKeyPress = True
                    ' Plain F9 is swallowed. Only Ctrl+F9 acts, calling CopyCungDuongTuHMKhac with
                    ' the index before the item on screen (AppMain.HMIndex - 1).
                    If Not e.Control Then Exit Sub
                    Me.CopyCungDuongTuHMKhac(AppMain.HMIndex - 1)

                Case Windows.Forms.Keys.F5
                    Me.RefreshMe()
                Case Windows.Forms.Keys.Escape
                    e.SuppressKeyPress = True
                    Me.CancelEdit()
                Case Windows.Forms.Keys.Delete
                    ' While editing, Delete is left to the edit box. Otherwise the selected cells
                    ' are cleared and the sheet is refreshed.
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.ClearSelection()
                    Me.RefreshMe()
                Case Windows.Forms.Keys.Insert
                    ' Insert and F8 are swallowed and do nothing on this sheet.
                    e.SuppressKeyPress = True
                    Exit Sub
                Case Windows.Forms.Keys.F8
                    e.SuppressKeyPress = True
                    Exit Sub
                Case Windows.Forms.Keys.X
                    ' The clipboard and undo shortcuts act on the grid only when no cell is being
                    ' edited. During editing the key is not suppressed, so it reaches the edit
                    ' box.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Me.Cut()
                        Me.RefreshMe()
                        Exit Sub
                    End If
                Case Windows.Forms.Keys.C
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Me.Copy()
                        Exit Sub
                    End If
                Case Windows.Forms.Keys.V
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Me.Paste()
                        Me.RefreshMe()
                        Exit Sub
                    End If
                Case Windows.Forms.Keys.Z
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If Me.Undo(True) Then
                            Me.RefreshMe()
                        End If
                        Exit Sub
                    End If
                Case Windows.Forms.Keys.Y
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If Me.Redo(True) Then
                            Me.RefreshMe()
                        End If
                        Exit Sub
                    End If
                ' Modifier keys pressed alone end here, so they never start editing.
                Case Windows.Forms.Keys.ShiftKey, Windows.Forms.Keys.ControlKey, Windows.Forms.Keys.CapsLock, Windows.Forms.Keys.Shift, Windows.Forms.Keys.Control, Windows.Forms.Keys.Alt
                    Exit Sub
            End Select

            ' Keys that did not leave the sub above reach this step. While the dropdown is shown
            ' on screen (Left not negative), the digit keys 1 to 9 (key codes 49 to 57) pick items
            ' 0 to 8 when that many exist; for example, key 3 (code 51) selects index 2.
            If cb_Focus.Visible And Not cb_Focus.Left < 0 Then
                Dim kKey As Integer = e.KeyCode
                If kKey >= 49 And kKey <= 57 Then
                    If cb_Focus.Items.Count > kKey - 49 Then
                        cb_Focus.SelectedIndex = kKey - 49
                    End If
                End If
            Else
                ' Otherwise, unless a cell is already being edited or Ctrl or Alt is held, the
                ' selection shrinks to the one cell at its RowIndex and ColumnIndex. Its rectangle
                ' is then recomputed and BeginEdit(True) starts editing.
                If IsEditing Then Exit Sub
                If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                RangeSelected.RowCount = 1
                RangeSelected.ColumnCount = 1
                RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                Me.BeginEdit(True)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.KeyDown", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' In an edit box tagged "Number", printable characters other than digits, dot and comma are
    ''' dropped by setting KeyChar to 0. Dot and comma are both replaced by the first character of
    ''' AppMain.Derchar, so either key types the running culture's decimal separator. Control
    ''' characters such as Backspace pass unchanged.
    ''' </summary>
    Friend Overridable Sub txt_Focus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt_Focus.KeyPress
        If txt_Focus.Tag = "Number" Then
            If e.KeyChar >= " "c Then
                If Not "0123456789.,".Contains(e.KeyChar) Then
                    e.KeyChar = ChrW(0)
                    Exit Sub
                End If
                If ".,".Contains(e.KeyChar) Then
                    e.KeyChar = AppMain.Derchar
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each wheel event moves the scroll bar by Delta \ 40 positions, which is 3 per standard 120
    ''' notch. A negative Delta scrolls down, and the result is kept between 0 and Maximum.
    ''' </summary>
    Friend Overridable Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        Dim idx As Integer = VScrollBar1.Value
        idx -= (e.Delta \ 40)
        If idx > VScrollBar1.Maximum Then
            idx = VScrollBar1.Maximum
        ElseIf idx < 0 Then
            idx = 0
        End If
        VScrollBar1.Value = idx
    End Sub

        ''' <summary>
        ''' Appends one blank row with RowIndex LastRowIndex + 1 and Height 0, and returns that
        ''' index. AcceptChanges leaves the new row marked as unchanged in the table's change
        ''' tracking.
        ''' </summary>
        Public Overridable Overloads Function RowAdd() As Integer
            Dim iRowIndex As Integer = Me.LastRowIndex + 1
            Me._Data.Rows.Add(Me.NewRowArr("", "", "", "", "", _
                                            "", "", "", _
                                            "", "", "", "", _
                                            "", "", _
                                            "", "", "", _
                                            "", "", "", "", "", "", "", "", _
                                            "", "", iRowIndex, 0, "", ""))
            Me._Data.AcceptChanges()
            Return iRowIndex
        End Function
        ''' <summary>
        ''' Inserts rCount blank rows at RowIndex, first moving every existing row at or after
        ''' RowIndex down by rCount. For example, with rows 0 to 9, inserting 2 at 4 renumbers rows
        ''' 4 to 9 as 6 to 11 and adds rows 4 and 5, which are returned in that order.
        ''' </summary>
        Public Overridable Overloads Function RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1) As DataRow()
            Dim DataRows() As DataRow = Nothing
            If Me._Data.Rows.Count > 0 Then
                Dim tmpDRs() As DataRow = Me._Data.Select("RowIndex>=" & RowIndex)
                If Not tmpDRs Is Nothing Then
                    Dim tmp As DataRow
                    For i As Integer = tmpDRs.Length - 1 To 0 Step -1
                        tmp = tmpDRs(i)
                        With tmp
                            tmp("RowIndex") += rCount
                        End With
                    Next
                    tmpDRs = Nothing
                End If
            End If
            ' An index beyond the end is pulled back to LastRowIndex + 1, so appended rows follow
            ' the last row without a gap.
            If RowIndex > LastRowIndex Then
                RowIndex = LastRowIndex + 1
            End If
            ' An rCount of 0 gives an empty array and adds no row.
            ReDim DataRows(rCount - 1)
            For ri As Integer = 1 To rCount
                DataRows(ri - 1) = Me._Data.Rows.Add(Me.NewRowArr("", "", "", "", "", _
                                                "", "", "", _
                                                "", "", "", "", _
                                                "", "", _
                                                "", "", "", _
                                                "", "", "", "", "", "", "", "", _
                                                "", "", RowIndex, 0, "", ""))
                RowIndex += 1
            Next
            Me._Data.AcceptChanges()
            Return DataRows
        End Function

    ''' <summary>
    ''' The number of data rows that fit on screen; Page Up and Page Down move by this many scroll
    ''' positions.
    ''' </summary>
    Public Overridable Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal Value As Integer)
            _ViewDataRowCount = Value
        End Set
    End Property

        ''' <summary>
        ''' Packs one row's 31 values in the column order of _Data, because Rows.Add with an object
        ''' array fills the columns by position. Any change to the columns must be matched here and
        ''' in both RowAdd overloads.
        ''' </summary>
        Friend Overridable Overloads Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iKLDonVi As String, ByVal iBacHang As String, ByVal iHSBacHang As String _
                                            , ByVal iNguonMua As String, ByVal iPhuongTien As String, ByVal iHSPhuongTien As String, ByVal iLoaiDuong As String _
                                            , ByVal iCuLy As String, ByVal iTongCuLy As String _
                                            , ByVal iCuocCoBan As String, ByVal iCuocSauThue As String, ByVal iCuocTruocThue As String _
                                            , ByVal iDMNCBocDo As String, ByVal iCuocNangHa As String, ByVal iThanhTienBocDo As String, ByVal iGiaTB As String, ByVal iDMHaoHut As String, ByVal iTTHaoHut As String, ByVal iChiPhiKhac As String, ByVal iTongCuoc As String _
                                            , ByVal iNhom As String, ByVal iRowStyle As String, ByVal iRowIndex As String, ByVal iHeight As String _
                                            , ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()
            Return New Object() _
                                        {iState, iSTT, iMSVT, iTenVT, iDVTinh, iKLDonVi, iBacHang, iHSBacHang _
                                            , iNguonMua, iPhuongTien, iHSPhuongTien, iLoaiDuong _
                                            , iCuLy, iTongCuLy _
                                            , iCuocCoBan, iCuocSauThue, iCuocTruocThue _
                                            , iDMNCBocDo, iCuocNangHa, iThanhTienBocDo, iGiaTB, iDMHaoHut, iTTHaoHut, iChiPhiKhac, iTongCuoc _
                                            , iNhom, iRowStyle, iRowIndex, iHeight _
                                            , iLastTime, iMoreInfo}
        End Function

    ''' <summary>
    ''' Returns the column whose right border lies within 2 pixels of p.X, adding widths from
    ''' StartColumn to the right of the row header. It returns -1 below the header, over the row
    ''' header, or away from any border. For example, with RowHeaderWidth 40 and columns of 30 and
    ''' 50 from StartColumn 0, the borders are at 70 and 120, so X 118 gives column 1 and X 95 gives
    ''' -1.
    ''' </summary>
    Friend Overridable Function MouseInColumnRight(ByVal p As System.Drawing.Point) As Integer
        'trả lại chỉ số cột có chứa p
        If p.Y > Me.ColumnHeaderHeight Then Return -1
        If p.X < Me.RowHeaderWidth Then Return -1

        Dim T As Integer = Me.RowHeaderWidth
        For c As Integer = StartColumn To Me.ColIndex_MoreInfo
            T += Me.ColWidths(c)
            If Math.Abs(T - p.X) < 3 Then Return c
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Draws the sheet's title rows, those with Nhom 'TH', from StartRow downward, and advances the
    ''' ByRef T past each one so the caller goes on drawing below them. Nothing is drawn once
    ''' StartRow is past 2.
    ''' </summary>
    Friend Overridable Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
        '=========================================================================================
        If StartRow > 2 Then Exit Sub
        '=========================================================================================
        Dim RH As Integer
        Dim CRng As MiraLio.WelroVan.Range
        Dim txt As String
        Dim h As Integer
        Dim RIX As Integer
        Dim HD As DataRow

        Dim R As Rectangle
        Dim AllColW As Integer
        For C As Integer = 0 To Me.ColWidths.Length - 1
            AllColW += Me.ColWidths(C)
        Next
        ' RH is the x where column 0 would start: the row header width less the widths of the
        ' columns scrolled off to the left. The titles therefore move sideways with the grid.
        RH = Me.RowHeaderWidth
        For C As Integer = 0 To StartColumn - 1
            RH -= Me.ColWidths(C)
        Next
        For Each HD In _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='TH')", "RowIndex")
            RIX = Converts.ToInt(HD("RowIndex"))
            h = Converts.ToInt(HD("Height"))
            ' Rows with a negative Height are skipped entirely.
            If h >= 0 Then
                txt = Converts.ToStr(HD("STT"))
                CRng = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                ' STT holds the title cell stored as text. FromStr reads it into a Range, whose
                ' Value, Font and StringFormat are then used to draw it.
                CRng.FromStr(1, 1, txt)
                txt = CRng.Value
                If txt <> "" Then
                    ' A non-empty title takes its measured height when wrapped across all columns,
                    ' with minimums of 26, 20 and 24 pixels for rows 0, 1 and 2. An empty title
                    ' keeps the stored Height.
                    h = gr.MeasureString(txt, CRng.Font, New SizeF(AllColW - 3, 100), CRng.StringFormat).Height
                    If RIX = 0 Then
                        If h < 26 Then h = 26
                    ElseIf RIX = 1 Then
                        If h < 20 Then h = 20
                    ElseIf RIX = 2 Then
                        If h < 24 Then h = 24
                    End If
                    R = New Rectangle(RH + 3, T + 1, AllColW - 3, h - 2)
                    gr.DrawString(txt, CRng.Font, New SolidBrush(Color.Black), R, CRng.StringFormat)
                End If

                R = New Rectangle(RH, T, AllColW, h)
                R = New Rectangle(-2, T, RowHeaderWidth + 4, h)
                gr.DrawString(RIX + 1, MiraLio.mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
                ' The row's 1-based number is drawn in the row header, and its header rectangle is
                ' registered with SheetView under RIX.
                SheetView.RowAdd(RIX, New Rectangle(0, T, RowHeaderWidth, h))
                SheetView.ReDrawRowHeaderCell(gr, RIX, T, RowHeaderWidth, h)

                ' A zero height adds nothing to T, but the header line is still drawn at T.
                If h > 0 Then
                    T += h
                End If
                gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            End If
        Next
    End Sub

    Friend Overridable Sub cb_Focus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_Focus.SelectedIndexChanged
        If Lock_cb_Focus_SelectedIndexChanged Then Exit Sub

        Try
            If Not cb_Focus.Visible Then Exit Sub
            ' chạy từ dòng 6 trong cuocvc
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex <= 5 Then Exit Sub
            ' Only the grade, vehicle and road type columns take a choice from the dropdown, and
            ' the chosen text is written to the cell before any factor.
            If RangeSelected.ColumnIndex <> ColIndex_BacHang And RangeSelected.ColumnIndex <> ColIndex_PhuongTien And RangeSelected.ColumnIndex <> ColIndex_LoaiDuong Then Exit Sub
            Dim R As System.Data.DataRow = Me.DataRow(RangeSelected.RowIndex)
            If R Is Nothing Then Exit Sub
            Dim str As String
            str = cb_Focus.Text
            R(RangeSelected.ColumnIndex) = str
            Dim sHSPT As String
            Select Case RangeSelected.ColumnIndex
                Case ColIndex_BacHang
                    ' A grade writes the factor kept for it in BacHangs.
                    R(ColIndex_HSBacHang) = Converts.ToDbl(BacHangs(str), 0)
                Case ColIndex_PhuongTien
                    ' A vehicle entry is either a plain factor or a factor with a road suffix. For
                    ' example, "1.2*L3" writes 1.2 as the vehicle factor and LoaiDuongsArr(2),
                    ' "Loại 3", as the road type. A suffix other than L1 to L6 picks
                    ' LoaiDuongsArr(4), and a plain number is first rewritten through ToDbl.
                    sHSPT = CStr(PhuongTiens(str))
                    If Checks.IsNumber(sHSPT) Then sHSPT = CStr(Converts.ToDbl(sHSPT, 0))
                    If sHSPT.Contains("*L") Then
                        Dim arr() As String = Split(sHSPT, "*")
                        sHSPT = CStr(Converts.ToDbl(arr(0), 0))
                        Select Case arr(1).Trim()
                            Case "L1"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(0)
                            Case "L2"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(1)
                            Case "L3"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(2)
                            Case "L4"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(3)
                            Case "L5"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(4)
                            Case "L6"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(5)
                            Case Else
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(4)
                        End Select
                    End If
                    R(ColIndex_HSPhuongTien) = sHSPT
                Case ColIndex_LoaiDuong
            End Select

            ' Choosing a road type needs no extra step. In every case CalcAll runs and the grid is
            ' redrawn.
            CalcAll()
            Me.Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOtoQN.cb_Focus_SelectedIndexChanged", "", Nothing)
        End Try
    End Sub

End Class
End Namespace
