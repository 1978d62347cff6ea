' Handles a grid sheet's editing, row visibility and keyboard navigation over the DataTable _Data,
' where each row carries RowIndex, Height, Nhom and STT columns. Edits that change _Data clone the
' table before and after the change and store both snapshots in _UnRedo, so one undo step covers
' the whole change. Rows with Height -1 are hidden and rows with Height 0 or more are visible.
' Navigation keeps RangeSelected, StartRow/StartColumn and both scroll bars in step through the
' SheetView scroll maps, which convert between scroll positions and row or column indexes. While a
' Lock_ flag is set, scroll bar changes make no redraw; unlocked changes redraw through the
' ValueChanged handlers.
Imports MiraLio.WelroVan
Imports BrameNix

Namespace CuocOto
Partial Public MustInherit Class cCuocOtoSheet
    Inherits MiraLio.cBaseSheet

#Region "Clear Cells"
    Public Sub ClearSelection()
        Try
            If RangeSelected Is Nothing Then Return

            ' The "before" snapshot must be cloned ahead of the loop so the undo item holds the
            ' cells as they were before clearing.
            Dim unR As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            unR = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            With RangeSelected
                For r As Integer = .RowIndex To .RowIndex + .RowCount - 1
                    For c As Integer = .ColumnIndex To .ColumnIndex + .ColumnCount - 1
                        ' Read-only cells inside the selection are left untouched, so a mixed
                        ' selection only partly clears.
                        If IsReadOnlyCell(r, c) Then Continue For
                        ClearCell(r, c)
                    Next
                Next
            End With

            ' Stores the before/after pair even when every cell in the selection was read-only and
            ' nothing changed.
            _UnRedo.Store(unR, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.ClearSelection", "", Nothing)
        End Try
    End Sub

#End Region

#Region "Show hide rows"
    Friend Sub ShowHideRows(RowIndex1 As Integer, RowIndex2 As Integer, IsHide As Boolean)
        Try
            ' Only the first bound is clamped to 0; a negative second bound means there is nothing
            ' to act on.
            If RowIndex1 < 0 Then RowIndex1 = 0
            If RowIndex2 < 0 Then Exit Sub

            ' The bounds may arrive in either order; for (8, 3) the filter becomes
            ' "(RowIndex>=3)AND(RowIndex<=8)", so the range is always low to high.
            Dim stmp As String = "(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")"
            If RowIndex1 > RowIndex2 Then
                stmp = "(RowIndex>=" & RowIndex2 & ")AND(RowIndex<=" & RowIndex1 & ")"
            End If
            If _Data Is Nothing Then Exit Sub

            Dim dr() As DataRow = _Data.Select(stmp)
            If dr Is Nothing Then Exit Sub

            ' The undo snapshot is taken only after rows are known to match, so an empty range
            ' leaves no undo entry.
            If dr.Length = 0 Then Exit Sub

            Dim unR As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            unR = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            For i As Integer = 0 To dr.Length - 1
                ' Height -1 marks a row hidden and 0 marks it shown.
                dr(i).Item("Height") = IIf(IsHide, -1, 0)
            Next
            dr = Nothing
            ' AcceptChanges is called before the "after" snapshot so the stored clone has no
            ' pending row states.
            _Data.AcceptChanges()

            _UnRedo.Store(unR, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.ShowHideRows", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Renumbers STT so that numbering follows only the visible VT rows in RowIndex order.
    ''' </summary>
    Friend Sub ResetSTT()
        If _Data Is Nothing Then Return

        ' Height>=0 keeps only visible rows, so hidden rows get no number and leave no gap.
        Dim drA As DataRow() = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
        If drA Is Nothing OrElse drA.Length = 0 Then Return

        Dim stt As Integer = 1
        For Each R As DataRow In drA
            With R
                ' Only VT rows are numbered; other selected groups keep their STT. For example,
                ' visible rows VT, XX, VT get STT 1, unchanged, 2.
                If Converts.ToStr(.Item("Nhom"), "") = "VT" Then
                    .Item("STT") = stt
                    stt += 1
                End If
            End With
        Next
        drA = Nothing

        _Data.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Returns True when row heights were changed and STT was renumbered. Returns False when there
    ''' is no data, no matching rows, or an exception was reported.
    ''' </summary>
    Friend Function ShowHideVatTuKhongTinhCuoc(IsHide As Boolean) As Boolean
        Try
            If _Data Is Nothing Then Return False

            Dim drA As DataRow() = Nothing
            ' Hiding works from the total in ColIndex_TongCuoc, while showing simply restores
            ' every hidden row outside the TH, LU and CH groups.
            If IsHide Then
                'Chi vat tu khong tinh cuoc, cac row thong tin van hien thi
                drA = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If drA Is Nothing Then Return False
                If drA.Length = 0 Then Return False

                Dim s As String
                Dim v As Double
                For i As Integer = 0 To drA.Length - 1
                    With drA(i)
                        If Converts.ToStr(.Item("Nhom"), "") = "VT" Then
                            v = 0
                            s = Converts.ToStr(.Item(ColIndex_TongCuoc), "")
                            If s <> "" Then
                                ' Only the part of the cell before the first sp_iCell separator is
                                ' read as the amount.
                                s = Split(s, BrameNix.ConstDefinition.sp_iCell)(0)
                                v = Converts.ToDbl(s, 0)
                            End If
                        End If
                        ' IIf turns v into a Boolean, so any nonzero total keeps the row shown
                        ' (Height 0) and a total of 0, or an empty cell, hides it (Height -1).
                        .Item("Height") = IIf(v, 0, -1)
                    End With
                Next
            Else
                ' Only rows currently hidden (Height = -1) are selected, so with nothing hidden
                ' the call returns False and STT is left as it was.
                drA = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height=-1)", "RowIndex")
                If drA Is Nothing Then Return False
                If drA.Length = 0 Then Return False

                For i As Integer = 0 To drA.Length - 1
                    drA(i).Item("Height") = 0
                Next

            End If

            drA = Nothing
            _Data.AcceptChanges()

            ' Visibility has just changed, so STT is recomputed to number the newly visible set of
            ' VT rows.
            ResetSTT()

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.ShowHideVatTuKoTinhCuoc", "", Nothing)
            Return False
        End Try

    End Function

#End Region

    Friend Sub VScrollBar1_ValueChanged(sender As Object, e As EventArgs) Handles VScrollBar1.ValueChanged
        ' The lock is checked first so that setting Value in code, as the navigation methods do,
        ' does not cause a second redraw.
        If Lock_VScrollBar1_ValueChanged Then Return
        Try
            If Not MeLoadOK Then Return
            ' The scroll position is an index into the vertical map, and the map entry at that
            ' index is the first row to draw.
            StartRow = SheetView.VScrollMap(VScrollBar1.Value)

            Dim GR As Graphics = Nothing
            Draw(GR)

        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Friend Sub HScrollBar1_ValueChanged(sender As Object, e As EventArgs) Handles HScrollBar1.ValueChanged
        If Not MeLoadOK Then Return
        If Lock_HScrollBar1_ValueChanged Then Return
        Try
            ' The horizontal map turns the scroll position into the first column to draw.
            StartColumn = SheetView.HScrollMap(HScrollBar1.Value)

            Dim GR As Graphics = Nothing
            Draw(GR)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.HScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

#Region "HScrollMap, VScrollMap"
    ''' <summary>
    ''' Rebuilds both scroll maps and resizes the scroll bars to fit them. Call this after rows or
    ''' column widths change, before the Goto methods rely on the maps.
    ''' </summary>
    Friend Sub RefreshScrollMap()
        Try
            If VScrollBar1 Is Nothing Then Return
            If HScrollBar1 Is Nothing Then Return
            If RowCount <= 0 Then Return

            ' Rows are passed in RowIndex order, so map positions follow the sheet's row order.
            Dim drA() As DataRow = _Data.Select("", "RowIndex")
            SheetView.MakeVScrollMap(drA)

            ' Setting Maximum or Value can raise ValueChanged; the lock stops the handler from
            ' redrawing part way through this update.
            Lock_VScrollBar1_ValueChanged = True
            ' With fewer than two map entries there is nowhere to scroll, so the bar is reset and
            ' disabled.
            If SheetView.VScrollMapLength < 2 Then
                VScrollBar1.Value = 0
                VScrollBar1.Maximum = 1
                VScrollBar1.Enabled = False
            Else
                ' Maximum is length - 1, so each scroll value matches one map entry, e.g. a map of
                ' 40 entries gives values 0 to 39.
                If VScrollBar1.Maximum <> SheetView.VScrollMapLength - 1 Then
                    VScrollBar1.Maximum = SheetView.VScrollMapLength - 1
                End If
                If Not VScrollBar1.Enabled Then VScrollBar1.Enabled = True
            End If
            Lock_VScrollBar1_ValueChanged = False

            SheetView.MakeHScrollMap(ColWidths)

            Lock_HScrollBar1_ValueChanged = True
            If SheetView.HScrollMapLength < 2 Then
                HScrollBar1.Value = 0
                HScrollBar1.Maximum = 1
                HScrollBar1.Enabled = False
            Else
                If HScrollBar1.Maximum <> SheetView.HScrollMapLength - 1 Then
                    HScrollBar1.Maximum = SheetView.HScrollMapLength - 1
                End If
                If Not HScrollBar1.Enabled Then HScrollBar1.Enabled = True
            End If
            Lock_HScrollBar1_ValueChanged = False

            ' Column layout is applied last, after the horizontal map exists, starting at the
            ' current StartColumn.
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.RefreshScrollMap", "", Nothing)
        End Try
    End Sub
#End Region

#Region "Goto Cell Left up, Right down..."

    Friend Sub GotoCell_Home()
        Try
            If _IsEditing Then EndEdit()

            ' Home selects the single cell at row 0 in ColIndex_State and scrolls both bars to the
            ' top left.
            RangeSelected.RowIndex = 0
            RangeSelected.ColumnIndex = ColIndex_State
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            StartRow = 0
            StartColumn = ColIndex_State

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False

            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub

    Friend Sub GotoCell_End()
        Try
            If _IsEditing Then EndEdit()

            ' The last vertical map entry gives the last row that can be navigated to.
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.ColumnIndex = LastVisibleColumn
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            ' Starting the view three map positions before the end keeps the last rows on screen.
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False

            Lock_HScrollBar1_ValueChanged = True
            ' HScrollMapIndexes is the inverse of HScrollMap: it turns a column index back into
            ' its scroll position.
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_End", "", Nothing)
        End Try
    End Sub

    Friend Sub GotoCell_FirstRow()
        Try
            If _IsEditing Then EndEdit()

            RangeSelected.RowIndex = 0
            StartRow = 0
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub

    Friend Sub GotoCell_LastRow()
        Try
            If _IsEditing Then EndEdit()

            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub

    Friend Sub GotoCell_Left()
        Try
            If _IsEditing Then EndEdit()

            If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Return

            ' Moves one map position to the left: column to position, minus one, then back to a
            ' column, so columns outside the map are skipped.
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)

            ' When the new column is left of the view, the view and the bar move back by one
            ' position together under the lock, and the redraw happens below.
            If RangeSelected.ColumnIndex < StartColumn Then
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)

                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value -= 1
                Lock_HScrollBar1_ValueChanged = False
            End If

            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub
    Friend Sub GotoCell_Right()
        Try
            If _IsEditing Then EndEdit()

            ' At the last mapped column the selection stays put; the bar is changed without the
            ' lock, so the handler scrolls and redraws.
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1) Then
                If HScrollBar1.Value < HScrollBar1.Maximum Then
                    HScrollBar1.Value += 1
                End If
                Return
            End If

            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) + 1)

            ' The view shifts by one column only when the new selection falls past the last
            ' visible column.
            If RangeSelected.ColumnIndex > LastViewColumn Then
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value += 1
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
                Lock_HScrollBar1_ValueChanged = False
            End If

            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            Draw(Nothing)

            ' Checked again after drawing. If the selection is still past the last visible column,
            ' the unlocked increment makes the handler redraw one column further.
            If LastViewColumn < RangeSelected.ColumnIndex Then HScrollBar1.Value += 1

            DoRangeSelectionChanged()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub
    Friend Sub GotoCell_Up()
        Try
            If _IsEditing Then EndEdit()

            If RangeSelected.RowIndex = 0 Then Return

            ' The old selection outline is erased first (the False argument) before RangeSelected
            ' changes.
            SheetView.DrawRangeSelected(Pic_Main, GR, RangeSelected, StartRow, False, True)
            RangeSelected.RowCount = 1
            With RangeSelected
                If .RowIndex > 0 Then
                    .RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(.RowIndex) - 1)
                    ' Rows 0 to 5 are selected as one block spanning ColIndex_STT to
                    ' ColIndex_TongCuoc, i.e. ColIndex_TongCuoc - ColIndex_STT + 1 columns; later
                    ' rows select a single cell.
                    If .RowIndex < 6 Then
                        .ColumnIndex = ColIndex_STT
                        .ColumnCount = ColIndex_TongCuoc - ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                Else
                    .RowIndex = 0
                    .ColumnCount = ColIndex_TongCuoc - ColIndex_STT + 1
                End If
                ' If the row moved above the view, the unlocked scroll bar change makes the
                ' handler move StartRow and redraw everything. Otherwise only the new outline is
                ' drawn.
                If RangeSelected.RowIndex < StartRow And StartRow > 0 Then
                    VScrollBar1.Value -= 1
                Else
                    RangeSelected.Rectangle = GetRectangle(RangeSelected)
                    SheetView.DrawRangeSelected(Pic_Main, GR, RangeSelected, StartRow, True, True)
                End If

            End With

            DoRangeSelectionChanged()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub
    Friend Sub GotoCell_Down()
        Try
            If _IsEditing Then EndEdit()

            ' On the last mapped row, moving down only scrolls, if the bar can still move.
            If RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
                If VScrollBar1.Value < VScrollBar1.Maximum Then
                    VScrollBar1.Value += 1
                End If
                Return
            End If

            SheetView.DrawRangeSelected(Pic_Main, GR, RangeSelected, StartRow, False, True)
            With RangeSelected

                If .RowIndex < LastRowIndex Then

                    ' The next row comes from the map, so rows outside the map are skipped.
                    .RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(.RowIndex) + 1)

                    If .RowIndex < 6 Then
                        .ColumnIndex = ColIndex_STT
                        .ColumnCount = ColIndex_TongCuoc - ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If

                End If

                .Rectangle = GetRectangle(RangeSelected)
                ' If the new row's bottom edge falls below the picture box, the view scrolls one
                ' step through the handler instead of drawing the outline off screen.
                If RangeSelected.Bottom >= Pic_Main.Height AndAlso VScrollBar1.Value < VScrollBar1.Maximum Then
                    VScrollBar1.Value += 1
                Else
                    .Rectangle = GetRectangle(RangeSelected)

                    SheetView.DrawRangeSelected(Pic_Main, GR, RangeSelected, StartRow, True, True)
                End If

            End With
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Down", "", Nothing)
        Finally
            ' In Finally, so listeners are told of the selection even after the early Return on
            ' the last row or after a reported exception.
            DoRangeSelectionChanged()
        End Try
    End Sub

    Friend Sub GotoCell_FirstColumn()
        Try
            If _IsEditing Then EndEdit()

            ' The first mapped column becomes both the view start and the selected column.
            StartColumn = SheetView.HScrollMap(0)
            RangeSelected.ColumnIndex = StartColumn
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn", "", Nothing)
        Finally
            DoRangeSelectionChanged()
        End Try
    End Sub
    Friend Sub GotoCell_LastColumn()
        Try
            If _IsEditing Then EndEdit()

            ' As in GotoCell_End, the view starts three map positions before the last column so
            ' the end stays in view.
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = SheetView.HScrollMapLength - 3
            Lock_HScrollBar1_ValueChanged = False

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastColumn", "", Nothing)
        Finally
            DoRangeSelectionChanged()
        End Try
    End Sub

#End Region

#Region "Get Range"
    ''' <summary>
    ''' Turns a point in the picture box into the range a click should select, widening it for rows
    ''' whose Nhom is TH or CH. Moving only changes the second argument passed to the SheetView hit
    ''' tests.
    ''' </summary>
    Friend Function GetRange(p As Point, Optional Moving As Boolean = False) As MiraLio.WelroVan.Range
        Dim R As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
        R.RowIndex = SheetView.GetRowIndexFromY(p.Y, IIf(Moving, -1, 0))

        Dim stmp As String = "", Idx As Integer
        ' A point outside any row leaves stmp empty, so it falls to the plain single-cell case.
        If R.RowIndex >= 0 Then
            stmp = Me.DataRow(R.RowIndex).Item("Nhom")
        End If

        ' A TH row is always selected whole, from ColIndex_STT to ColIndex_TongCuoc, whatever
        ' column was hit.
        If stmp = "TH" Then
            R.ColumnIndex = ColIndex_STT
            R.ColumnCount = ColIndex_TongCuoc - ColIndex_STT + 1
        ElseIf stmp = "CH" Then
            R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, IIf(Moving, -1, 0))
            Idx = R.ColumnIndex
            If Idx = ColIndex_PhuongTien OrElse Idx = ColIndex_HSPhuongTien Then
                ' On row 6 of a CH row, a hit on either column of a group selects the whole group
                ' from its first column. For example, a hit in ColIndex_CuLy gives ColumnIndex
                ' ColIndex_LoaiDuong with ColumnCount 3.
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_PhuongTien
                    R.ColumnCount = 2
                End If
            ElseIf Idx = ColIndex_LoaiDuong OrElse Idx = ColIndex_CuLy OrElse Idx = ColIndex_TongCuLy Then
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_LoaiDuong
                    R.ColumnCount = 3
                End If
            ElseIf Idx = ColIndex_CuocCoBan OrElse Idx = ColIndex_CuocSauThue OrElse Idx = ColIndex_CuocTruocThue Then
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_CuocCoBan
                    R.ColumnCount = 3
                End If
            ElseIf Idx = ColIndex_DMNCBocDo OrElse Idx = ColIndex_CuocNangHa OrElse Idx = ColIndex_ThanhTienBocDo Then
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_DMNCBocDo
                    R.ColumnCount = 3
                End If
            ElseIf Idx = ColIndex_DMHaoHut OrElse Idx = ColIndex_TTHaoHut Then
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_DMHaoHut
                    R.ColumnCount = 2
                End If
            Else
                ' Any other column of a CH row selects rows 6 and 7 together in the column that
                ' was hit.
                R.RowIndex = 6
                R.RowCount = 2
            End If
        Else
            R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, IIf(Moving, -1, 0))
        End If
        R.Rectangle = GetRectangle(R)
        Return R
    End Function

    ''' <summary>
    ''' Returns the smallest range that holds both ranges; if either is invalid, the other is
    ''' returned as it is.
    ''' </summary>
    Friend Function GetRange(R1 As Range, R2 As Range) As Range
        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1

        Dim iR1 As Integer, iR2 As Integer, iC1 As Integer, iC2 As Integer
        iR1 = Math.Min(R1.RowIndex, R2.RowIndex)
        iR2 = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        iC1 = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        iC2 = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
        ' For example, rows 2 to 4 with col 1, and row 3 with cols 5 to 6, give RowIndex 2,
        ' RowCount 3, ColumnIndex 1, ColumnCount 6.
        Dim R As New MiraLio.WelroVan.Range(iR1, iC1, iR2 - iR1 + 1, iC2 - iC1 + 1)
        R.Rectangle = GetRectangle(R)
        Return R
    End Function

    Friend Function GetRectangle(Range As MiraLio.WelroVan.Range) As Rectangle
        ' Nothing for a Rectangle return gives the empty rectangle (all zeros), which callers get
        ' for a missing or invalid range.
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing

        Dim xFrom As Integer, xTo As Integer, yFrom As Integer, yTo As Integer
        xFrom = SheetView.ColLeft(Range.ColumnIndex, -1)
        xTo = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        yFrom = SheetView.RowTop(Range.RowIndex, -1)
        yTo = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        ' Spans from the left of the first column to the right of the last, and from the top of
        ' the first row to the bottom of the last. For example, ColLeft 40, ColRight 160, RowTop
        ' 20, RowBottom 60 give Rectangle(40, 20, 120, 40).
        Return New Rectangle(xFrom, yFrom, xTo - xFrom, yTo - yFrom)

    End Function
#End Region
#Region "Goto cell"
    ''' <summary>
    ''' Negative indexes are ignored. Only the selection is replaced; StartRow, StartColumn and the
    ''' scroll bars are not changed.
    ''' </summary>
    Public Sub GotoCell(RowIndex As Integer, ColumnIndex As Integer, Optional ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Return
            If ColumnIndex < 0 Then Return

            RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            ' The rectangle comes from SheetView.GetRectangle, not from this class's GetRectangle.
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)

            ' With ReDraw False the caller must call Draw before the new selection is shown.
            If ReDraw Then
                Draw(Nothing)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_KhanhHoa.GotoCell", "", Nothing)
        End Try
    End Sub
#End Region

End Class
End Namespace
