' Part of the GridTL user control that handles looking up and inserting CongViec rows, horizontal
' and vertical scrolling, and the grid's context menu. Every command that edits data works on
' CurentHM.TLData, then redraws with Draw and usually marks the document changed through DA. Most
' edit commands wrap their work in an undo step: they clone the table before the edit, run the
' TLData operation over the selected range, then store the before and after clones in _UnRedo. The
' scroll handlers turn scroll-bar values into StartColumn and StartRow, which the drawing code
' reads.
Option Explicit On

Imports MiraLio.EtaDataTable
Imports MiraLio.EtaUnReDo
Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.mEnums
Imports ElriNia
Imports FenveVia
Imports RenreDex.Zendaria.EtaData


Partial Public Class GridTL
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents mnu_ColumnShow As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Pixel height of the column header band; GetRowTops starts its running total here and the
    ''' scroll handlers start their row-header redraw here.
    ''' </summary>
    Friend ColumnHeaderHeight As Integer
    ''' <summary>
    ''' Both scroll handlers do nothing until this is True, so scroll events raised during setup are
    ''' ignored.
    ''' </summary>
    Friend MeLoadOK As Boolean
    ''' <summary>
    ''' Index of the first column shown. Columns before it are hidden by HScrollBar1_ValueChanged,
    ''' and VScrollBar1_ValueChanged redraws the first row headers only when this is above 1.
    ''' </summary>
    Public StartColumn As Integer
    ''' <summary>
    ''' Cached Y position of each row's top edge, rebuilt by GetRowTops from RowHeights.
    ''' </summary>
    Private RowTops As Integer()
    ''' <summary>
    ''' Cached X position of each column's right edge, rebuilt by GetColumnRights from the column
    ''' widths.
    ''' </summary>
    Private ColumnRights As Integer()
    ''' <summary>
    ''' Undo/redo store that receives a before and an after clone of TLData.Data from each editing
    ''' menu command.
    ''' </summary>
    Private _UnRedo As MiraLio.EtaUnReDo.cEtaUnReDo

#Region "Form events"
    ''' <summary>
    ''' Fills the active row with a CongViec, then renumbers, recalculates and redraws. If the row's
    ''' MSCV code is found directly by DGCollect, it is inserted at once and no dialog opens.
    ''' Otherwise frmTraCV opens, filtered by that code, and each item the user checks goes on its
    ''' own row. Exit Sub inside the Try still passes through Finally, so the wait cursor is always
    ''' reset.
    ''' </summary>
    Friend Sub ShowfrmTraCV()
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim _Dr As DataRow = ActiveRow
            If _Dr Is Nothing Then Exit Sub

            Dim _MSCV As String = ToStr(GetCellValue(_Dr, "MSCV", Nothing, False), "")
            ' A row whose MSCV holds this marker character is left alone.
            If _MSCV = "Ñ" Then Exit Sub

            ' The number of CongViec rows already in TLData is capped at the limit in mThongTinPB;
            ' at or above it, only a message is shown.
            If CurentHM.TLData.SoCongTac >= mThongTinPB.SoCVMax Then
                MsgBox("Phiên bản " & mThongTinPB.TenPhienBan & " chỉ phân tích được tối đa " & mThongTinPB.SoCVMax & " công tác.")
                Exit Sub
            End If

            Dim _CongViec As CongViec
            Dim _MSDG As String
            Dim _PrevCV As DataRow

            _MSDG = _MSCV
            If _MSDG <> "" Then

                ' The cached VL_CuocOto588 data is flagged as stale before any row changes. Every
                ' editing command in this file does the same.
                CurentHM.VL_CuocOto588_HasLoaded = False

                _CongViec = DGCollection.DGCollect.getDonGias(_MSDG)

                If _CongViec IsNot Nothing Then
                    ' Direct path: the found CongViec is written into the active row, and the
                    ' method then exits before the dialog and before ResetUndoRedoEnable.
                    RaiCongTac(_Dr, _CongViec, False, False)

                    ' Looks up the CongViec before the selected row. If its column 12 is not
                    ' numeric, that row is refreshed so it reflects the newly inserted row.
                    _PrevCV = CurentHM.TLData.GetPrevCV(RangeSelected.RowIndex - 1)
                    If _PrevCV IsNot Nothing Then
                        If Not IsNumeric(_PrevCV(12)) Then  ' Neu la cong viec trong
                            CurentHM.TLData.RefreshRow(_PrevCV, True)
                        End If
                        _PrevCV = Nothing
                    End If

                    CurentHM.TLData.AutoSTT(CurentHM, False)

                    'Nếu là CV tách TT, thì chuyển đến ô MH
                    If _MSCV = "TT" Then
                        ' After a "TT" code the caret jumps to column 3 of the same row, instead
                        ' of the usual automatic move.
                        GotoCell(RangeSelected.RowIndex, 3, False)

                    Else
                        MoveSelection(DirectionEnum.Auto, True)

                    End If

                    ' Recalculates the whole sheet (-1) before the mismatch marking and the
                    ' redraw, so both see the new values.
                    CurentHM.TLData.CalcSheet(-1)

                    DanhDauSaiLechDG(False, 0)

                    Draw()
                    DA.IsEmptyDA = False

                    Exit Sub

                End If
            End If


            Dim frmTraCV As New frmTraCV

            frmTraCV.txt_Focus.Text = _MSCV
            frmTraCV.UTraCV1.Filter = _MSCV

            frmTraCV.TimerStartUp.Enabled = True

            If frmTraCV.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim _List As List(Of CongViec) = frmTraCV.CheckedData

                If _List IsNot Nothing AndAlso _List.Count > 0 Then

                    Dim _iRow As Integer
                    ' Insertion starts at the RowIndex stored in the active row, and each checked
                    ' item then goes on the next row.
                    _iRow = _Dr("RowIndex")

                    ' Spare rows below the selection, minus the rows the list needs. For example,
                    ' LastRowIndex 20, selection row 18 and 5 items give 20 - (18 + 5 - 1) = -2,
                    ' so 2 rows are added first.
                    Dim _DelRowCount As Integer = CurentHM.TLData.LastRowIndex - (RangeSelected.RowIndex + _List.Count - 1)
                    If _DelRowCount < 0 Then
                        Dim k = -_DelRowCount
                        For n = 1 To k
                            CurentHM.TLData.RowAdd()
                        Next
                    End If

                    Dim _VTdic As New Hashtable
                    Dim _VTcode As String
                    Dim _VTdrs As DataRow()
                    Dim _a As Integer
                    Dim _SleepTime As Integer

                    _a = 0
                    ' Throttling is worked out only for large inserts: the selection is past row
                    ' 15, more than 7 items are checked, and more than 15 filled rows exist.
                    If RangeSelected.RowIndex > 15 AndAlso _List.Count > 7 Then
                        ' Takes rows whose MSCV is not empty, '#' or '@', then counts how many
                        ' times each trimmed KL value occurs among them.
                        _VTdrs = CurentHM.TLData.Data.Select("(MSCV<>'')AND(MSCV<>'#')AND(MSCV<>'@')")
                        If _VTdrs IsNot Nothing AndAlso _VTdrs.Length > 15 Then
                            _a = _VTdrs.Length
                            For n = 0 To _VTdrs.Length - 1
                                _VTcode = ToStr(_VTdrs(n)("KL"), "").Trim
                                If Not _VTdic.ContainsKey(_VTcode) Then
                                    _VTdic.Add(_VTcode, 1)
                                Else
                                    _VTdic(_VTcode) += 1
                                End If
                            Next
                        End If
                    End If
                    _SleepTime = 0
                    If _a > 0 And _VTdic.Count > 0 Then
                        ' Delay per inserted row = matching rows × 10 / distinct KL values. For
                        ' example, 40 rows with 8 distinct values give 50 ms. With 10 distinct
                        ' values the result is 40, which falls under the 50 cutoff and becomes 0
                        ' (no sleep).
                        _SleepTime = _a * 10 / _VTdic.Count
                    End If
                    If _SleepTime < 50 Then _SleepTime = 0


                    For n = 0 To _List.Count - 1
                        ' Each pass fetches the grid row for the current index, so rows added
                        ' above are included.
                        _Dr = Me(_iRow)
                        RaiCongTac(_Dr, _List(n), False, False)
                        _iRow += 1

                        If _SleepTime > 0 Then Threading.Thread.Sleep(_SleepTime)
                    Next

                    ' As in the direct path, the CongViec before the insertion point is refreshed
                    ' when its column 12 is not numeric.
                    _PrevCV = CurentHM.TLData.GetPrevCV(RangeSelected.RowIndex - 1)

                    If _PrevCV IsNot Nothing Then
                        If Not IsNumeric(_PrevCV(12)) Then  ' Neu la cong viec trong
                            CurentHM.TLData.RefreshRow(_PrevCV, True)
                        End If
                    End If

                    CurentHM.TLData.AutoSTT(CurentHM, False)

                    MoveSelection(DirectionEnum.Auto, True)

                    ' The scroll bar is rebuilt because rows may have been added.
                    InitScrollBar(-1)
                    DanhDauSaiLechDG(False, 0)

                    Draw()

                    DA.IsEmptyDA = False
                End If
            End If

            ' The dialog is disposed whether or not the user confirmed.
            frmTraCV.Dispose()
            frmTraCV = Nothing
            ToolBar.mToolBar.ResetUndoRedoEnable()

        Catch ex As Exception
            mEEr.Report(ex, "GridTL.ShowfrmTraCV", "", Nothing)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Builds cumulative right edges starting after the row header. For example, RowHeaderWidth 40
    ''' and widths 60 and 80 give 100 and 180. Column visibility is not considered, so each entry
    ''' counts every earlier column.
    ''' </summary>
    Private Sub GetColumnRights()
        ReDim ColumnRights(Columns.Count - 1)
        Dim _Right As Integer = RowHeaderWidth
        For n = 0 To Columns.Count - 1

            _Right += ColWidth(n)
            ColumnRights(n) = _Right
        Next
    End Sub

    ''' <summary>
    ''' Builds each row's top as a running sum of the heights above it, starting below the column
    ''' header. For example, header 20 and heights 18, 18 give tops 20 and 38.
    ''' </summary>
    Private Sub GetRowTops()
        ReDim RowTops(RowHeights.Length - 1)
        Dim _Top As Integer = ColumnHeaderHeight
        For n = 0 To RowHeights.Length - 1
            RowTops(n) = _Top
            If RowHeights(n) = 0 Then RowHeights(n) = 0
            _Top += RowHeights(n)
        Next
    End Sub

    ''' <summary>
    ''' While True, horizontal scroll changes are ignored, so code can set HScrollBar1.Value without
    ''' triggering a redraw.
    ''' </summary>
    Friend Lock_HScrollBar1_ValueChanged As Boolean
    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HScrollBar1.ValueChanged
        If Lock_HScrollBar1_ValueChanged Then Exit Sub
        If Me.DesignMode OrElse MeLoadOK = False Then Exit Sub

        Try
            ' The scroll value is taken directly as the first visible column. Every column with a
            ' lower index is hidden, and header ranges are rebuilt before drawing.
            StartColumn = HScrollBar1.Value
            For n = 0 To Columns.Count - 1
                Columns.ColVisible(n) = (n >= StartColumn)
            Next
            InitHeaderRanges()
            Draw()

            Dim _Y As Integer

            _Y = ColumnHeaderHeight
            ' Row headers 0 to 4 are redrawn one after another, with _Y moving down by each row's
            ' height.
            ReDrawRowHeaderCell(gr, 0, _Y, RowHeaderWidth, RowHeights(0))
            _Y += RowHeights(0)
            ReDrawRowHeaderCell(gr, 1, _Y, RowHeaderWidth, RowHeights(1))
            _Y += RowHeights(1)
            ReDrawRowHeaderCell(gr, 2, _Y, RowHeaderWidth, RowHeights(2))
            _Y += RowHeights(2)
            ReDrawRowHeaderCell(gr, 3, _Y, RowHeaderWidth, RowHeights(3))
            _Y += RowHeights(3)
            ReDrawRowHeaderCell(gr, 4, _Y, RowHeaderWidth, RowHeights(4))
            _Y += RowHeights(4)


        Catch ex As Exception
            mEEr.Report(ex, "GridTL.HScrollBar1_Scroll", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Routes Scroll events through the same handler; it passes Nothing for both arguments because
    ''' the handler does not use them.
    ''' </summary>
    Private Sub HScrollBar1_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles HScrollBar1.Scroll
        HScrollBar1_ValueChanged(Nothing, Nothing)
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged
        If Me.DesignMode OrElse MeLoadOK = False Then Exit Sub
        If Lock_VScrollBar1_ValueChanged Then Exit Sub

        Try
            ' ScrollMap turns a scroll value into a row index. It is built lazily by InitScrollBar
            ' when missing.
            If CurentHM.TLData.ScrollMap Is Nothing Then
                InitScrollBar(-1)
            End If

            StartRow = CurentHM.TLData.ScrollMap(VScrollBar1.Value)
            Draw()

            ' The first five row headers are redrawn only when columns have been scrolled past,
            ' using the same stacking as the horizontal handler.
            If StartColumn > 1 Then
                Dim _H As Integer

                _H = ColumnHeaderHeight
                ReDrawRowHeaderCell(gr, 0, _H, RowHeaderWidth, RowHeights(0))
                _H += RowHeights(0)
                ReDrawRowHeaderCell(gr, 1, _H, RowHeaderWidth, RowHeights(1))
                _H += RowHeights(1)
                ReDrawRowHeaderCell(gr, 2, _H, RowHeaderWidth, RowHeights(2))
                _H += RowHeights(2)
                ReDrawRowHeaderCell(gr, 3, _H, RowHeaderWidth, RowHeights(3))
                _H += RowHeights(3)
                ReDrawRowHeaderCell(gr, 4, _H, RowHeaderWidth, RowHeights(4))
                _H += RowHeights(4)
            End If


        Catch ex As Exception
            mEEr.Report(ex, "GridTL.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub
#End Region

#Region "Context Menu"
    ''' <summary>
    ''' Resets the row and Vua items to disabled. CMS_Grid_Opening then enables only those that
    ''' apply.
    ''' </summary>
    Private Sub DisableCMS()
        mnu_RowInsert.Enabled = False
        mnu_RowRemove.Enabled = False
        mnu_ClearSelection.Enabled = False
        mnu_Vua.Enabled = False

    End Sub
    ''' <summary>
    ''' One-shot flag: when set, the next menu opening is cancelled and the flag is cleared again.
    ''' </summary>
    Private CMS_Grid_Cancel As Boolean
    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        If CMS_Grid_Cancel = True Then
            e.Cancel = True
            CMS_Grid_Cancel = False
            Exit Sub
        End If

        DisableCMS()
        ' With no selection, every item DisableCMS turned off stays disabled.
        If RangeSelected Is Nothing Then Exit Sub

        mnu_Paste.Enabled = Clipboard.GetText <> ""

        ' Row insert, remove and clear are offered only from row 5 down; mnu_RowRemove_Click
        ' repeats the same bound.
        If RangeSelected.RowIndex >= 5 Then
            mnu_RowInsert.Enabled = True
            mnu_RowRemove.Enabled = True
            mnu_ClearSelection.Enabled = True
        End If

        mnu_ThayTenCVKhiTraLaiDG.Checked = ThayTenCVKhiTraLaiCV

        'Kiểm tra công việc trước để bật tắt nút Chuyển đổi về VXM 
        Dim _Dr As DataRow
        Dim _PrevCV As cHPCV
        Dim _Vuas As cHP()

        ' mnu_Vua is enabled when the CongViec above the selection has Vuas entries in its VTs, or
        ' failing that a non-empty XiMangPC.
        _Dr = CurentHM.TLData.GetPrevCV(RangeSelected.RowIndex)
        If _Dr IsNot Nothing Then
            _PrevCV = New cHPCV(_Dr("VTs"))
            _Vuas = _PrevCV.Vuas
            If _Vuas IsNot Nothing AndAlso _Vuas.Length > 0 Then
                mnu_Vua.Enabled = True
            End If
            If mnu_Vua.Enabled = False AndAlso _PrevCV.XiMangPC <> "" Then
                mnu_Vua.Enabled = True
            End If
        End If

        _Dr = CurentHM.TLData(RangeSelected.RowIndex)
        If _Dr IsNot Nothing Then
            ' The Tag keeps the row's trimmed DVTinh, and the item is disabled when that value is
            ' empty or the row is missing.
            mnu_DoiDonVi.Tag = ToStr(_Dr("DVTinh"), "").Trim
            mnu_DoiDonVi.Enabled = Not ToStr(_Dr("DVTinh"), "").Trim = ""
        Else
            mnu_DoiDonVi.Tag = ""
            mnu_DoiDonVi.Enabled = False
        End If

        ' Rebuilds the show-column submenu each time the menu opens, with one item per hidden
        ' column. Its Tag holds that column's index in Columns.Cols.
        mnu_ColumnShow.DropDownItems.Clear()
        mnu_ColumnShow.Enabled = True
        For Each _c As MiraLio.cColumn In Columns.Cols
            If _c.Hidden Then
                mnu_ColumnShow.DropDownItems.Add(_c.Name).Tag = Array.IndexOf(Columns.Cols, _c)
            End If
        Next

    End Sub

    Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Copy.Click
        Copy()
    End Sub

    Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Paste.Click
        ' Holding Ctrl while choosing Paste passes True to Paste.
        If My.Computer.Keyboard.CtrlKeyDown Then
            Paste(True)

        Else
            Paste(False)

        End If
    End Sub

    Private Sub mnu_RowInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_RowInsert.Click
        RowInsert(False)
    End Sub
    Private Sub mnu_RowInsertMore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_RowInsertMore.Click
        RowInsert(True)
    End Sub

    Private Sub mnu_RowRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_RowRemove.Click
        Try

            If RangeSelected Is Nothing Then Exit Sub
            ' Rows above index 5 are never removed, matching the bound used when the menu opens.
            If RangeSelected.RowIndex < 5 Then Exit Sub

            Dim Dr = CurentHM.TLData(RangeSelected.RowIndex)
            If Dr Is Nothing Then Exit Sub

            Dim HasData As Boolean = False
            CurentHM.VL_CuocOto588_HasLoaded = False


            ' The row counts as holding data if any of columns 2, 3, 6, 7, 8, 9 is non-empty or
            ' column 11 is nonzero; only then is confirmation asked.
            If HasData = False AndAlso Dr(2) <> "" Then HasData = True
            If HasData = False AndAlso Dr(3) <> "" Then HasData = True
            If HasData = False AndAlso Dr(6) <> "" Then HasData = True
            If HasData = False AndAlso Dr(7) <> "" Then HasData = True
            If HasData = False AndAlso Dr(8) <> "" Then HasData = True
            If HasData = False AndAlso Dr(9) <> "" Then HasData = True
            If HasData = False AndAlso ToDbl(Dr(11), 0) <> 0 Then HasData = True

            If HasData Then
                ' Any answer other than Yes, including Cancel, keeps the row.
                If MsgBox("Bạn có chắc chắn muốn xóa dòng dữ liệu này?", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton1, "Chú ý") <> MsgBoxResult.Yes Then Exit Sub
            End If

            RowRemove()

        Catch ex As Exception
            mEEr.Report(ex, "GridTL.mnu_RowRemove_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_ClearSelection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_ClearSelection.Click
        CurentHM.VL_CuocOto588_HasLoaded = False
        Dim UnRedoItem As cEtaUnReDoItem = Nothing

        ' Snapshot of the table before the edit. If cloning reports out of memory, all undo
        ' history is cleared and the clone is taken again. Store then pairs this with the
        ' after-state clone.
        UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
        If mDataTable.OutOfMemory Then '' Kiểm tra không đủ bộ nhớ, thì xóa hết undo
            _UnRedo.Clear(True, True)
            UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
        End If

        ClearSelection()

        _UnRedo.Store(UnRedoItem, mDataTable.Clone(CurentHM.TLData.Data, "GridTL"))

    End Sub

    Private Sub mnu_ChuyenDoiPC_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        CurentHM.VL_CuocOto588_HasLoaded = False
        ToolBar.mToolBar.GridTL_mnu_ChuyenDoiPC_Click()
        DoRangeSelectionChanged()
    End Sub

    Private Sub mnu_ChuyenDoiPCForm_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub mnu_TraLaiDGDM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGDM.Click

    End Sub

    Friend ThayTenCVKhiTraLaiCV As Boolean
    Private Sub mnu_ThayTenCVKhiTraLaiDG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_ThayTenCVKhiTraLaiDG.Click
        CurentHM.VL_CuocOto588_HasLoaded = False
        ' The checkbox state is kept in the field read by the restore commands and saved under the
        ' TienLuong.ThayTenCVKhiTraLaiCV setting.
        ThayTenCVKhiTraLaiCV = mnu_ThayTenCVKhiTraLaiDG.Checked
        MyCT.Infos("TienLuong.ThayTenCVKhiTraLaiCV", "", True) = ThayTenCVKhiTraLaiCV
    End Sub

    Private Sub mnu_TraLaiDGDMOne_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGDMOne.Click
        Try
            CurentHM.VL_CuocOto588_HasLoaded = False
            Dim UnRedoItem As cEtaUnReDoItem = Nothing

            UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            If mDataTable.OutOfMemory Then '' Kiểm tra không đủ bộ nhớ, thì xóa hết undo
                _UnRedo.Clear(True, True)
                UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            End If

            With CurentHM
                ' Over the selected rows, DG is restored first, then DM, keeping CongViec and
                ' using the stored GiaTBs prices. Values are then recalculated and the range is
                ' redrawn.
                .TLData.TraLaiDG(RangeSelected.RowIndex, RangeSelected.BottomRowIndex, ThayTenCVKhiTraLaiCV, ThayTenCVKhiTraLaiCV, True, True, True, True)
                .TLData.TraLaiDM(RangeSelected.RowIndex, RangeSelected.BottomRowIndex, PCVuaEnum.GiuLaiCV, CurentHM.GiaTBs)
                .TLData.TinhLaiGT(LoaiDGEnum.cttct, -1)
            End With

            DanhDauSaiLechDG(False, 0)
            Draw()
            DoRangeSelectionChanged()
            DA.Changed = True

            _UnRedo.Store(UnRedoItem, mDataTable.Clone(CurentHM.TLData.Data, "GridTL"))
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.mnu_TraLaiDGDMOne_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Copies CTVT prices into GiaTBs, keyed by trimmed upper-case MSVT and skipping the TT group.
    ''' It creates CTVT first if needed, returns False when no rows match, and swallows any
    ''' exception.
    ''' </summary>
    Private Function GiaTBs_Save() As Boolean
        Try
            With CurentHM
                If .CTVT Is Nothing Then
                    TaoCTVT()
                End If

                Dim drs As DataRow() = .CTVT.Data.Select("VTGroup<>'TT'", "MSVT")
                If drs Is Nothing Then Return False
                If drs.Length = 0 Then Return False

                Dim _msvt As String
                Dim _giaGoc, _giaTB As Double

                For n = 0 To drs.Length - 1
                    Dim _dr As DataRow = drs(n)
                    _msvt = ToStr(_dr.Item("MSVT"), "").Trim.ToUpper
                    _giaGoc = ToDbl(_dr.Item("GiaGoc"), 0)
                    _giaTB = ToDbl(_dr.Item("GiaTB"), 0)
                    ' Only prices that differ from GiaGoc are recorded. An existing entry is
                    ' overwritten, and removed once the price matches GiaGoc again.
                    If _giaTB <> _giaGoc Then
                        If .GiaTBs.ContainsKey(_msvt) Then
                            .GiaTBs(_msvt) = _giaTB
                        Else
                            .GiaTBs.Add(_msvt, _giaTB)
                        End If
                    ElseIf .GiaTBs.ContainsKey(_msvt) Then
                        .GiaTBs.Remove(_msvt)
                    End If
                Next
            End With

        Catch ex As Exception

        End Try

    End Function
    Friend Sub mnu_TraLaiDGDMAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGDMAll.Click
        Try
            CurentHM.VL_CuocOto588_HasLoaded = False

            Dim _Frm As New frmTraLaiDGDMAll
            _Frm.chk_TraLaiTenCV.Checked = ThayTenCVKhiTraLaiCV
            ' Cancelling the dialog exits before GiaTBs_Save and before any undo snapshot, so
            ' nothing is recorded.
            If _Frm.ShowDialog <> Windows.Forms.DialogResult.OK Then
                _Frm.Dispose()
                Exit Sub
            End If

            ' GiaTBs is refreshed from CTVT before restoring, so the prices kept below match the
            ' current table.
            GiaTBs_Save()

            Dim UnRedoItem As cEtaUnReDoItem = Nothing

            UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            If mDataTable.OutOfMemory Then '' Kiểm tra không đủ bộ nhớ, thì xóa hết undo
                _UnRedo.Clear(True, True)
                UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            End If

            With CurentHM

                ' Each dialog checkbox picks what TraLaiDG_All restores: CongViec names, DVTinh
                ' and DG.
                .TLData.TraLaiDG_All(_Frm.chk_TraLaiTenCV.Checked, _Frm.chk_TraLaiDVTinh.Checked, _Frm.chk_TraLaiDG.Checked)

                If _Frm.chk_TraLaiDM.Checked Then
                    ' DM is restored only when asked. GiaTBs is passed only when the keep-price
                    ' box is checked; otherwise Nothing is passed.
                    If _Frm.chk_GiuLaiGiaTB.Checked Then
                        .TLData.TraLaiDM_All(PCVuaEnum.GiuLaiCV, .GiaTBs)
                    Else
                        .TLData.TraLaiDM_All(PCVuaEnum.GiuLaiCV, Nothing)
                    End If
                End If

                .TLData.TinhLaiGT(LoaiDGEnum.cttct, -1)
            End With
            _Frm.Dispose()

            DanhDauSaiLechDG(False, 0)
            Draw()

            DoRangeSelectionChanged()
            DA.Changed = True

            _UnRedo.Store(UnRedoItem, mDataTable.Clone(CurentHM.TLData.Data, "GridTL"))

        Catch ex As Exception
            mEEr.Report(ex, "GridTL.mnu_TraLaiDGDMAll_Click", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_TraLaiDGCT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGCT.Click
        Try
            CurentHM.VL_CuocOto588_HasLoaded = False
            Dim UnRedoItem As cEtaUnReDoItem = Nothing

            UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            If mDataTable.OutOfMemory Then '' Kiểm tra không đủ bộ nhớ, thì xóa hết undo
                _UnRedo.Clear(True, True)
                UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            End If

            ' Restores DG on the selected range. Recalculation and redraw happen only when
            ' TraLaiDG returns True, but the undo pair is stored either way.
            If CurentHM.TLData.TraLaiDG(RangeSelected.RowIndex, RangeSelected.BottomRowIndex, ThayTenCVKhiTraLaiCV, ThayTenCVKhiTraLaiCV, True, True, True, True) Then
                CurentHM.TLData.TinhLaiGT(LoaiDGEnum.cttct, -1)
                DanhDauSaiLechDG(False, 0)
                Draw()

                DA.Changed = True
            End If

            _UnRedo.Store(UnRedoItem, mDataTable.Clone(CurentHM.TLData.Data, "GridTL"))

            DoRangeSelectionChanged()

        Catch ex As Exception
            mEEr.Report(ex, "GridTL.mnu_TraLaiDGCT_Click", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_TraLaiDGAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Restores only DG (names and units off) for all rows, and recalculates only on success.
        If CurentHM.TLData.TraLaiDG_All(False, False, True) Then
            CurentHM.VL_CuocOto588_HasLoaded = False
            CurentHM.TLData.TinhLaiGT(LoaiDGEnum.cttct, -1)
            DA.Changed = True
            Draw()
        End If
    End Sub

    Private Sub mnu_TraLaiDMCT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDMCT.Click
        Try
            CurentHM.VL_CuocOto588_HasLoaded = False
            Dim UnRedoItem As cEtaUnReDoItem = Nothing

            UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            If mDataTable.OutOfMemory Then '' Kiểm tra không đủ bộ nhớ, thì xóa hết undo
                _UnRedo.Clear(True, True)
                UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            End If

            ' On success, RangeSelectionChanged is raised with the selected row's fresh data, and
            ' DanhDauSaiLechDG runs with True instead of calling Draw here.
            If CurentHM.TLData.TraLaiDM(RangeSelected.RowIndex, RangeSelected.BottomRowIndex, PCVuaEnum.GiuLaiCV, CurentHM.GiaTBs) Then
                RaiseEvent RangeSelectionChanged(RangeSelected.Description, CurentHM.TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                DanhDauSaiLechDG(True, 0)
                DA.Changed = True
            End If

            _UnRedo.Store(UnRedoItem, mDataTable.Clone(CurentHM.TLData.Data, "GridTL"))

        Catch ex As Exception
            mEEr.Report(ex, "mnu_TraLaiDMCT_Click", "", Nothing)
        End Try
    End Sub

#End Region

End Class
