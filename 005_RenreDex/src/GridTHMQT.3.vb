' Keyboard navigation for a grid control drawn onto Pic_Main: each GotoCell method moves
' RangeSelected and, when needed, the scroll origin (StartRow, StartColumn) and the scroll bars.
' txt_Focus_KeyDown sends each key to one of these methods. SheetView's scroll maps turn a scroll
' position into a sheet row or column (VScrollMap, HScrollMap) and back again (VScrollMapIndexes,
' HScrollMapIndexes). Moves tied to a scroll bar set the bar's Value inside the matching lock
' flag, then call InitHeaderRanges and Draw themselves. Up and Down repaint only the selection,
' unless the view has to scroll.
Imports MiraLio
Imports BrameNix
Imports MiraLio.WelroVan

Partial Public Class GridTHMQT
    Inherits System.Windows.Forms.UserControl

    Private Round_THM_KLVT As Byte
    Dim gr As System.Drawing.Graphics
    Dim SheetView As MiraLio.cSheetView
    ''' <summary>
    ''' Column indexes that the key handler compares with RangeSelected.ColumnIndex: ColIndex_State
    ''' is the home column, and ColIndex_KLVT enables the Ctrl+Plus and Ctrl+Minus rounding keys.
    ''' </summary>
    Friend ColIndex_State As Integer
    Friend ColIndex_KLVT As Integer
    ''' <summary>
    ''' These are sheet row and column indexes, not scroll positions; convert them with
    ''' VScrollMapIndexes or HScrollMapIndexes before comparing them with a scroll bar Value.
    ''' </summary>
    Public StartRow As Integer
    Public StartColumn As Integer
    ''' <summary>
    ''' Set just before a scroll bar Value is assigned in code and cleared just after, so the flag
    ''' is up while that bar's ValueChanged event runs.
    ''' </summary>
    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Friend Lock_HScrollBar1_ValueChanged As Boolean
    Public RangeSelected As Range
    Friend LastViewColumn As Integer
    Friend LastVisibleColumn As Integer
    Private _IsEditing As Boolean

    Private _ViewDataRowCount As Integer
    ''' <summary>
    ''' Number of data rows that fit in the view; PageUp, PageDown and GotoCell_Down step or test by
    ''' this many scroll positions.
    ''' </summary>
    Public Property ViewDataRowCount As Integer
        Set(ByVal value As Integer)
            _ViewDataRowCount = value
        End Set
        Get
            Return _ViewDataRowCount
        End Get
    End Property


    ''' <summary>
    ''' Resets the selection and origin to StartDataRow and ColIndex_State, with both bars at 0.
    ''' </summary>
    Private Sub GotoCell_Home()
        Try
            RangeSelected.RowIndex = StartDataRow
            RangeSelected.ColumnIndex = ColIndex_State
            StartRow = StartDataRow
            StartColumn = ColIndex_State
            Me.Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Me.Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_End()
        Try
            ' The selection goes to the last mapped row, but the origin goes to the third-to-last
            ' map entry. For example, with VScrollMapLength 50 the view starts at VScrollMap(47),
            ' the bar is set to 47, and VScrollMap(49) is selected.
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.ColumnIndex = LastVisibleColumn
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True
            ' The bar takes the scroll position of StartColumn, which is the same position
            ' StartColumn was read from just above.
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Me.Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_End", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_FirstRow()
        Try
            RangeSelected.RowIndex = StartDataRow
            StartRow = StartDataRow
            Me.Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Me.Lock_VScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_LastRow()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Me.Lock_VScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Left()
        Try
            ' At the first mapped column nothing happens. Otherwise the selection steps back one
            ' map entry: with HScrollMap {2,3,5,7}, column 5 sits at position 2, so position 1
            ' gives column 3.
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Exit Sub
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)
            ' The view scrolls only when the selection leaves it on the left: the origin moves
            ' back one map entry and the bar moves down by one to match.
            If RangeSelected.ColumnIndex < StartColumn Then
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
                Me.Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value -= 1
                Me.Lock_HScrollBar1_ValueChanged = False
            End If
            InitHeaderRanges()
            Draw()
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Right()
        Try
            ' At the last mapped column the selection stays put, and only the bar moves one step
            ' if it is below Maximum. That assignment is not locked, so the move goes through the
            ' bar's ValueChanged event.
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1) Then
                If HScrollBar1.Value < HScrollBar1.Maximum Then
                    HScrollBar1.Value += 1
                End If
                Exit Sub
            End If
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) + 1)
            If RangeSelected.ColumnIndex > LastViewColumn Then
                Me.Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value += 1
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
                Me.Lock_HScrollBar1_ValueChanged = False
            End If
            InitHeaderRanges()
            Draw()
            ' LastViewColumn is checked again after Draw; if the selection still lies past it, the
            ' bar advances one more step.
            If LastViewColumn < RangeSelected.ColumnIndex Then
                HScrollBar1.Value += 1
            End If
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Up()
        Try
            If RangeSelected.RowIndex = 0 Then Exit Sub
            ' The current selection is drawn with the fifth argument False before RowIndex
            ' changes, then with True once the new position is known.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            ' Rows past StartDataRow step by one mapped row. Rows between 0 and StartDataRow step
            ' by one raw row, because they are not reached through the scroll map.
            If RangeSelected.RowIndex > StartDataRow Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - 1)
            ElseIf RangeSelected.RowIndex > 0 Then
                RangeSelected.RowIndex -= 1
            End If
            ' Scroll up only if the selection went above the origin and the origin can still move
            ' back. Otherwise the new rectangle is computed and drawn in place, without a full
            ' Draw.
            If RangeSelected.RowIndex < StartRow And StartRow > StartDataRow Then
                VScrollBar1.Value -= 1
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            End If
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Down()
        Try
            ' On the last mapped row, Down only nudges the bar if it has room.
            If RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
                If VScrollBar1.Value < VScrollBar1.Maximum Then
                    VScrollBar1.Value += 1
                End If
                Exit Sub
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            If RangeSelected.RowIndex < LastRowIndex Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + 1)
            End If
            ' The first test keeps the map lookup in range. Example: the origin is at position 10
            ' and ViewDataRowCount is 20, so when the selection reaches the row at position 30 it
            ' is below the view and the bar moves down by one.
            If SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount < SheetView.VScrollMapLength AndAlso RangeSelected.RowIndex >= SheetView.VScrollMap(SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount) Then
                VScrollBar1.Value += 1
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            End If
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Down", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_FirstColumn()
        Try
            StartColumn = SheetView.HScrollMap(0)
            RangeSelected.ColumnIndex = StartColumn
            Me.Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Me.Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_LastColumn()
        Try
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            Me.Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Me.Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastColumn", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' While an edit is active, every navigation key except Enter is ignored; Enter commits the
    ''' edit instead of moving down.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Enter
                    If _IsEditing Then
                        EndEdit()
                    Else
                        GotoCell_Down()
                    End If
                Case Keys.Down
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastRow()
                    Else
                        GotoCell_Down()
                    End If
                Case Keys.Up
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstRow()
                    Else
                        GotoCell_Up()
                    End If
                Case Keys.Left
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstColumn()
                    Else
                        GotoCell_Left()
                    End If
                Case Keys.Right
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastColumn()
                    Else
                        GotoCell_Right()
                    End If
                Case Keys.PageDown
                    If _IsEditing Then Exit Sub
                    ' The target position is clamped to the map. From position 10 with 20 rows per
                    ' page and a map length of 25, min(30, 24) = 24.
                    Dim i As Integer = Math.Min(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(i)
                    ' Assigning an equal Value raises no ValueChanged event, so Draw is called
                    ' directly only when the bar is already at the target.
                    If VScrollBar1.Value = i Then
                        Draw()
                    Else
                        VScrollBar1.Value = i
                    End If
                Case Keys.PageUp
                    If _IsEditing Then Exit Sub
                    ' PageUp works the same way, clamped at 0: from position 5 with 20 rows per
                    ' page it goes to 0.
                    Dim i As Integer = Math.Max(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - ViewDataRowCount, 0)
                    RangeSelected.RowIndex = SheetView.VScrollMap(i)
                    If VScrollBar1.Value = i Then
                        Draw()
                    Else
                        VScrollBar1.Value = i
                    End If
                Case Keys.Home
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_Home()
                    Else
                        GotoCell_FirstColumn()
                    End If
                Case Keys.End
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_End()
                    Else
                        GotoCell_LastColumn()
                    End If
                Case Keys.Add, Keys.Oemplus
                    If e.Control AndAlso RangeSelected IsNot Nothing Then
                        If RangeSelected.ColumnIndex = ColIndex_KLVT Then
                            ' The stored rounding is read with 9 as the default for both the
                            ' lookup and the conversion, then incremented and capped at 9; for
                            ' example 8 becomes 9 and 9 stays 9.
                            Dim iRound As Integer = CInt(Converts.ToDbl(AppMain.MyGD.getProperties().Item("Round_THM_KLVT", CStr(9), False), 9) + 1)
                            If iRound > 9 Then iRound = 9
                            AppMain.MyGD.getProperties().Item("Round_THM_KLVT", "", True) = CStr(iRound)
                            ' After the setting is saved, the data is refilled, the selection
                            ' change is raised and the grid is redrawn, so the column shows the
                            ' new rounding straight away.
                            FillData(True)
                            DoRangeSelectionChanged()
                            Draw()
                        End If
                    End If
                Case Keys.Subtract, Keys.OemMinus
                    If e.Control AndAlso RangeSelected IsNot Nothing Then
                        If RangeSelected.ColumnIndex = ColIndex_KLVT Then
                            Dim iRound As Integer = CInt(Converts.ToDbl(AppMain.MyGD.getProperties().Item("Round_THM_KLVT", CStr(9), False), 9))
                            ' A stored 9 drops to 3, not 8. Other values go down by one and stop
                            ' at 0: 3 becomes 2, and 0 stays 0.
                            If iRound = 9 Then iRound = 4
                            iRound -= 1
                            If iRound < 0 Then iRound = 0
                            AppMain.MyGD.getProperties().Item("Round_THM_KLVT", "", True) = CStr(iRound)
                            FillData(True)
                            DoRangeSelectionChanged()
                            Draw()
                        End If
                    End If
                Case Keys.C
                    If e.Control Then
                        ' SuppressKeyPress keeps the C from reaching txt_Focus as typed text while
                        ' the selection is copied.
                        e.SuppressKeyPress = True
                        Zendaria.WelroVan.GridFunctions.Copy(_Data, RangeSelected)
                    End If

                ' Pressing Ctrl or Alt on its own matches these empty cases and does nothing.
                Case Keys.Control, Keys.ControlKey, Keys.LControlKey, Keys.RControlKey
                Case Keys.Alt
            End Select
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTHM.txt_Focus_KeyDown", "", Nothing)
        End Try
    End Sub

End Class
