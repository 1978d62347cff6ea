' Keyboard navigation and cell selection for a grid drawn onto Pic_Main, driven by key presses on
' txt_Focus. For arrow keys and Enter, txt_Focus_KeyDown ends any edit, erases the old highlight,
' calls MoveSelection, then draws the new highlight. MoveSelection finds the neighbouring cell by
' hit-testing a point 2 pixels past the current range's edge with GetRange, and scrolls by
' changing StartRow and VScrollBar1 itself. The GotoCell_ routines instead step through
' SheetView's scroll maps (VScrollMap, HScrollMap and their index tables) and redraw the whole
' view. All of them share RangeSelected, StartRow, StartColumn and the scroll bar values, and hold
' the Lock_ flags around programmatic scroll bar changes.
Imports MiraLio.WelroVan
Imports RenreDex.AppMain
Imports RenreDex.Zendaria
Imports MiraLio


Partial Public Class GridBGCMQT
	Inherits System.Windows.Forms.UserControl

	Private gr As Graphics
	''' <summary>
	''' MoveSelection treats RowIndex = RowHeights.Length - 1 + StartRow - 5 as the last row on
	''' screen; for example, 20 heights with StartRow 5 makes row 19 that row.
	''' </summary>
	Friend RowHeights() As Integer
	''' <summary>
	''' Raised at the start of MoveSelection unless the caller passes False, before RangeSelected is
	''' changed.
	''' </summary>
	Public Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
	''' <summary>
	''' Carries a size label such as "1R x 1C", the row's data and the range; it is raised only for
	''' rows above index 4.
	''' </summary>
	Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler

	''' <summary>
	''' While True, Delete and the Ctrl shortcuts in txt_Focus_KeyDown are left to the text box.
	''' </summary>
	Private _IsEditing As Boolean

	''' <summary>
	''' Number of scroll-map steps shown at once; GotoCell_Down scrolls when the selection reaches
	''' the map entry this many steps after StartRow.
	''' </summary>
	Private _ViewDataRowCount As Integer

	Public Property ViewDataRowCount() As Integer
		Get
			Return _ViewDataRowCount
		End Get
		Set(ByVal value As Integer)
			_ViewDataRowCount = value
		End Set
	End Property

	''' <summary>
	''' GotoCell_Right scrolls right when the selected column index goes past this value.
	''' </summary>
	Friend LastViewColumn As Integer
	''' <summary>
	''' Column that GotoCell_End selects.
	''' </summary>
	Friend LastVisibleColumn As Integer

	''' <summary>
	''' Returns False when the move would leave the grid, finds no cell (Width &lt;= 0), or throws.
	''' Otherwise it returns True. Neighbours are found by hit-testing 2 pixels beyond an edge, so
	''' the point lands inside the next cell, not on the shared border.
	''' </summary>
	Private Function MoveSelection(Optional ByVal Direction As DirectionEnum = DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
		Dim nextRange As Range
		Try
			If RaiseEventBeforeRangeSelectionChanged = True Then
				RaiseEvent BeforeRangeSelectionChanged()
			End If

			' With no selection or a negative row, the cell in column ColIndex_MSVT just below row
			' 4's bottom edge is selected.
			If RangeSelected Is Nothing Then
				RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2), False)
			Else
				If RangeSelected.RowIndex < 0 Then
					RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2), False)
				ElseIf RangeSelected.RowIndex = RowHeights.Length - 1 + StartRow - 5 Then
					Select Case Direction
						Case DirectionEnum.Up
							RangeSelected.RowIndex = -1
							RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
						Case DirectionEnum.Left
							If RangeSelected.ColumnIndex = 0 Then Return False
							RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
						Case DirectionEnum.Right
							' Column 23 is treated as the rightmost column on this row.
							If RangeSelected.ColumnIndex = 23 Then Return False
							nextRange = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
							If nextRange.Width <= 0 Then Return False
							RangeSelected = nextRange
						Case DirectionEnum.Down
							' Scrolls only while the row is still inside the data rows plus the 4
							' header rows. Each pass moves StartRow and the scroll bar by one,
							' redraws, then hit-tests below the range.
							If RangeSelected.RowIndex - 1 < MyGD.TLData.RowCount + 4 Then
' Also reached by GoTo from the Down case for the last row in RowHeights.
loop1:
								StartRow += 1
								' StartRow has already been advanced here, so the scroll bar is
								' moved with Lock_VScrollBar1_ValueChanged held True around the
								' change.
								Lock_VScrollBar1_ValueChanged = True
								If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
								Lock_VScrollBar1_ValueChanged = False
								Draw()
								SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
								' After scrolling, the same row sits one row higher on screen, so
								' its rectangle is rebuilt before the hit-test below it.
								RangeSelected.Rectangle = GetRectangle(RangeSelected)
								nextRange = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
								If nextRange.Width <= 0 Then Return False
								RangeSelected = nextRange
							End If
					End Select
				Else
					Select Case Direction
						Case DirectionEnum.Left
							Select Case RangeSelected.ColumnIndex
								Case 0
									Return False
								Case Else
									RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
							End Select
						Case DirectionEnum.Right
							nextRange = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
							If nextRange.Width <= 0 Then Return False
							RangeSelected = nextRange
						Case DirectionEnum.Up
							' Rows 0 to 3 are header rows. Up from rows 1 to 3 jumps to a fixed
							' header range, not a hit-tested one, and Up from row 0 fails.
							Select Case RangeSelected.RowIndex
								Case 0
									Return False
								Case 1
									RangeSelected = rTieuDeBang
								Case 2
									RangeSelected = rTenCongTrinh
								Case 3
									RangeSelected = rTenHangMuc
								Case Else
									If RangeSelected.RowIndex > 0 Then
										' On the top visible row with rows hidden above (StartRow
										' > 5), the view scrolls up one row first. The rectangle
										' is then rebuilt before hit-testing above it.
										If RangeSelected.RowIndex = StartRow And StartRow > 5 Then
											StartRow -= 1
											Lock_VScrollBar1_ValueChanged = True
											If VScrollBar1.Value > 0 Then VScrollBar1.Value -= 1
											Lock_VScrollBar1_ValueChanged = False
											Draw()
											SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
											RangeSelected.Rectangle = GetRectangle(RangeSelected)
											nextRange = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
											If nextRange.Width <= 0 Then Return False
											RangeSelected = nextRange
										Else
											RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
										End If
									Else
										RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
									End If
							End Select
						Case DirectionEnum.Down
							' Down through the headers follows fixed ranges; row 2 goes to
							' rTieuDeCot(2), and rows 3 and 4 use a normal hit-test.
							Select Case RangeSelected.RowIndex
								Case 0
									RangeSelected = rTenCongTrinh
								Case 1
									RangeSelected = rTenHangMuc
								Case 2
									RangeSelected = rTieuDeCot(2)
								Case 3, 4
									RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
								Case Else
									If RangeSelected.RowIndex = RowHeights.Length - 1 Then
										If RangeSelected.RowIndex - 1 < MyGD.TLData.RowCount + 5 Then
											GoTo loop1
										End If
									ElseIf RangeSelected.Description = "Group" Then
										RangeSelected = GetRange(New Point(RangeSelected.Left + ColWidths(1) + 2, RangeSelected.Bottom + 2), False)
									Else
										RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
									End If
							End Select
					End Select
				End If
			End If

			' Data rows start at index 5, and with no data rows no event is raised.
			' TL_RangeSelected is pointed at the same range object.
			If MyGD.TLData.RowCount > 0 AndAlso RangeSelected.RowIndex > 4 Then
				TL_RangeSelected = RangeSelected
				RaiseEvent RangeSelectionChanged(String.Concat(RangeSelected.RowCount, "R x ", RangeSelected.ColumnCount, "C"), MyGD.TLData(RangeSelected.RowIndex), RangeSelected)
			End If

			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' Resets the selection and the view to the first data row and column ColIndex_State, with both
	''' scroll bars at 0. Header ranges are rebuilt before Draw, and failures such as a null
	''' RangeSelected are ignored.
	''' </summary>
	Private Sub GotoCell_Home()
		Try
			RangeSelected.RowIndex = StartDataRow
			RangeSelected.ColumnIndex = ColIndex_State
			StartRow = StartDataRow
			StartColumn = ColIndex_State
			Lock_VScrollBar1_ValueChanged = True
			VScrollBar1.Value = 0
			Lock_VScrollBar1_ValueChanged = False
			Lock_HScrollBar1_ValueChanged = True
			HScrollBar1.Value = 0
			Lock_HScrollBar1_ValueChanged = False
			InitHeaderRanges()
			Draw()
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Selects the last VScrollMap row and LastVisibleColumn. The view starts three map entries
	''' before each end; with a map of length 50, the selected row is VScrollMap(49), StartRow is
	''' VScrollMap(47) and the scroll bar is 47. HScrollMapIndexes turns StartColumn back into its
	''' map position for HScrollBar1.
	''' </summary>
	Private Sub GotoCell_End()
		Try
			RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
			RangeSelected.ColumnIndex = LastVisibleColumn
			StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
			StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
			Lock_VScrollBar1_ValueChanged = True
			VScrollBar1.Value = SheetView.VScrollMapLength - 3
			Lock_VScrollBar1_ValueChanged = False
			Lock_HScrollBar1_ValueChanged = True
			HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
			Lock_HScrollBar1_ValueChanged = False
			InitHeaderRanges()
			Draw()
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Row-only form of GotoCell_Home; the column and horizontal scroll are unchanged.
	''' </summary>
	Private Sub GotoCell_FirstRow()
		Try
			RangeSelected.RowIndex = StartDataRow
			StartRow = StartDataRow
			Lock_VScrollBar1_ValueChanged = True
			VScrollBar1.Value = 0
			Lock_VScrollBar1_ValueChanged = False
			InitHeaderRanges()
			Draw()
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Row-only form of GotoCell_End; the column and horizontal scroll are unchanged.
	''' </summary>
	Private Sub GotoCell_LastRow()
		Try
			RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
			StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
			Lock_VScrollBar1_ValueChanged = True
			VScrollBar1.Value = SheetView.VScrollMapLength - 3
			Lock_VScrollBar1_ValueChanged = False
			InitHeaderRanges()
			Draw()
		Catch ex As Exception
		End Try
	End Sub
	''' <summary>
	''' Steps to the previous entry in HScrollMap, so columns missing from the map are skipped. If
	''' that column is left of StartColumn, the view shifts one map entry left. Finally raises
	''' RangeSelectionChanged even after the early exit.
	''' </summary>
	Private Sub GotoCell_Left()
		Try
			If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Exit Sub
			RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)
			If RangeSelected.ColumnIndex < StartColumn Then
				StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
				Lock_HScrollBar1_ValueChanged = True
				HScrollBar1.Value -= 1
				Lock_HScrollBar1_ValueChanged = False
			End If
			InitHeaderRanges()
			Draw()
		Catch ex As Exception
		Finally
			If RangeSelected IsNot Nothing Then
				If RangeSelected.RowIndex > 4 Then
					RaiseEvent RangeSelectionChanged(String.Concat(RangeSelected.RowCount, "R x ", RangeSelected.ColumnCount, "C"), DataRow(RangeSelected.RowIndex), RangeSelected)
				End If
			End If
		End Try
	End Sub
	Private Sub GotoCell_Right()
		Try
			If RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1) Then
				' At the last mapped column only the scroll bar is nudged, without the lock; the
				' selection does not change.
				If HScrollBar1.Value < HScrollBar1.Maximum Then HScrollBar1.Value += 1
				Exit Sub
			End If
			RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) + 1)
			If RangeSelected.ColumnIndex > LastViewColumn Then
				Lock_HScrollBar1_ValueChanged = True
				HScrollBar1.Value += 1
				StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
				Lock_HScrollBar1_ValueChanged = False
			End If
			InitHeaderRanges()
			Draw()
			' Checked again after Draw; if the column is still past LastViewColumn, the scroll bar
			' moves once more, this time without the lock.
			If LastViewColumn < RangeSelected.ColumnIndex Then HScrollBar1.Value += 1
		Catch ex As Exception
		Finally
			If RangeSelected IsNot Nothing Then
				If RangeSelected.RowIndex > 4 Then
					RaiseEvent RangeSelectionChanged(String.Concat(RangeSelected.RowCount, "R x ", RangeSelected.ColumnCount, "C"), DataRow(RangeSelected.RowIndex), RangeSelected)
				End If
			End If
		End Try
	End Sub
	''' <summary>
	''' Data rows step back one VScrollMap entry, skipping unmapped rows. Header rows step back by
	''' 1. The old highlight is erased first so only one stays drawn.
	''' </summary>
	Private Sub GotoCell_Up()
		Try
			If RangeSelected.RowIndex = 0 Then Exit Sub
			SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
			If RangeSelected.RowIndex > StartDataRow Then
				RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - 1)
			ElseIf RangeSelected.RowIndex > 0 Then
				RangeSelected.RowIndex -= 1
			End If
			' Moving above StartRow changes only the scroll bar, without the lock, and the
			' highlight is not redrawn in this branch.
			If RangeSelected.RowIndex < StartRow And StartRow > StartDataRow Then
				VScrollBar1.Value -= 1
			Else
				RangeSelected.Rectangle = GetRectangle(RangeSelected)
				SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
			End If
		Catch ex As Exception
		Finally
			If RangeSelected IsNot Nothing Then
				If RangeSelected.RowIndex > 4 Then
					RaiseEvent RangeSelectionChanged(String.Concat(RangeSelected.RowCount, "R x ", RangeSelected.ColumnCount, "C"), DataRow(RangeSelected.RowIndex), RangeSelected)
				End If
			End If
		End Try
	End Sub
	''' <summary>
	''' With no selection, a 1x1 range at StartDataRow, column ColIndex_MSVT is created and drawn.
	''' </summary>
	Private Sub GotoCell_Down()
		Try
			If RangeSelected Is Nothing Then
				RangeSelected = New Range(StartDataRow, ColIndex_MSVT, 1, 1)
			ElseIf RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
				If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
				Exit Sub
			Else
				SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
				If RangeSelected.RowIndex < LastRowIndex Then
					RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + 1)
				End If
				' Scrolls when the new row is at or past the first map entry below the view. For
				' example, StartRow at map index 10 with ViewDataRowCount 15 scrolls once the row
				' reaches VScrollMap(25).
				If SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount < SheetView.VScrollMapLength AndAlso _
				  RangeSelected.RowIndex >= SheetView.VScrollMap(SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount) Then
					VScrollBar1.Value += 1
					Exit Sub
				End If
			End If
			RangeSelected.Rectangle = GetRectangle(RangeSelected)
			SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
		Catch ex As Exception
		Finally
			If RangeSelected IsNot Nothing Then
				If RangeSelected.RowIndex > 4 Then
					RaiseEvent RangeSelectionChanged(String.Concat(RangeSelected.RowCount, "R x ", RangeSelected.ColumnCount, "C"), DataRow(RangeSelected.RowIndex), RangeSelected)
				End If
			End If
		End Try
	End Sub
	Private Sub GotoCell_FirstColumn()
		Try
			StartColumn = SheetView.HScrollMap(0)
			RangeSelected.ColumnIndex = StartColumn
			Lock_HScrollBar1_ValueChanged = True
			HScrollBar1.Value = 0
			Lock_HScrollBar1_ValueChanged = False
			InitHeaderRanges()
			Draw()
		Catch ex As Exception
		End Try
	End Sub
	Private Sub GotoCell_LastColumn()
		Try
			StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
			RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
			Lock_HScrollBar1_ValueChanged = True
			HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
			Lock_HScrollBar1_ValueChanged = False
			InitHeaderRanges()
			Draw()
		Catch ex As Exception
		End Try

	End Sub

	''' <summary>
	''' Enter behaves like Down. Each arrow key commits the edit, erases the old highlight (False),
	''' moves, then draws the new highlight (True).
	''' </summary>
	Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
		Try

			Select Case e.KeyCode
				Case Keys.Enter, Keys.Down
					With Me
						e.SuppressKeyPress = True
						EndEdit()
						SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
						MoveSelection(DirectionEnum.Down, True)
						SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
					End With
				Case Keys.Up
					With Me
						e.SuppressKeyPress = True
						EndEdit()
						SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
						MoveSelection(DirectionEnum.Up, True)
						SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
					End With
				Case Keys.Left
					With Me
						e.SuppressKeyPress = True
						EndEdit()
						SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
						MoveSelection(DirectionEnum.Left, True)
						SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
					End With
				Case Keys.Right
					With Me
						e.SuppressKeyPress = True
						EndEdit()
						SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
						MoveSelection(DirectionEnum.Right, True)
						SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
					End With

				Case Keys.F2
					e.SuppressKeyPress = True
					BeginEdit(False)

				Case Keys.F5
					' Ctrl+F5 first clears the values under the "GiaGocThoLai_" prefix; plain F5
					' only refreshes.
					If e.Control Then
						MyGD.SpecialGia_Clear("GiaGocThoLai_")
					End If
					RefreshMe()
					Exit Sub
				Case Keys.Escape
					e.SuppressKeyPress = True
					CancelEdit()

				Case Keys.Delete
					' While editing, Delete is not suppressed, so it reaches the text box.
					If _IsEditing Then Exit Sub

					e.SuppressKeyPress = True
					ClearSelection()
					RefreshMe()
				Case Keys.Insert
					e.SuppressKeyPress = True
				Case Keys.F8
					e.SuppressKeyPress = True
				Case Keys.X
					' Ctrl shortcuts act on the grid only when not editing; while editing, the
					' text box handles them.
					If My.Computer.Keyboard.CtrlKeyDown AndAlso _IsEditing = False Then
						e.SuppressKeyPress = True
						Cut()
						RefreshMe()
					End If
				Case Keys.C
					If My.Computer.Keyboard.CtrlKeyDown AndAlso _IsEditing = False Then
						e.SuppressKeyPress = True
						Copy()
					End If
				Case Keys.V
					If My.Computer.Keyboard.CtrlKeyDown AndAlso _IsEditing = False Then
						e.SuppressKeyPress = True
						Paste()
						RefreshMe()
					End If
				Case Keys.Z
					If My.Computer.Keyboard.CtrlKeyDown AndAlso _IsEditing = False Then
						e.SuppressKeyPress = True
						If Undo() Then
							RefreshMe()
						End If
					End If
				Case Keys.Y
					If My.Computer.Keyboard.CtrlKeyDown AndAlso _IsEditing = False Then
						e.SuppressKeyPress = True
						If Redo() Then
							RefreshMe()
						End If
					End If
				Case Keys.OemOpenBrackets
					' Passes the selected cell's value from GetMyGridCellFormula to GotoGridCell;
					' rows with no DataRow are ignored.
					If My.Computer.Keyboard.CtrlKeyDown And _IsEditing = False Then
						e.SuppressKeyPress = True
						Dim rowTag As DataRow = DataRow(RangeSelected.RowIndex)
						If rowTag Is Nothing Then Exit Sub
						Zendaria.WelroVan.GridFunctions.GotoGridCell(GetMyGridCellFormula(rowTag, RangeSelected.ColumnIndex))
						rowTag = Nothing
					End If

				' Modifier keys pressed alone are ignored.
				Case Keys.ShiftKey
				Case Keys.ControlKey
				Case Keys.CapsLock
				Case Keys.Shift
				Case Keys.Control
				Case Keys.Alt
					'Khong xử lý
				Case Else
					' Any other key starts editing with the typed key (BeginEdit(True), where F2
					' passes False). The selection is first collapsed to one cell and its
					' rectangle rebuilt; Ctrl and Alt combinations are ignored.
					If Me.IsEditing = True Then Exit Select
					If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
					If My.Computer.Keyboard.AltKeyDown Then Exit Sub
					RangeSelected.RowCount = 1
					RangeSelected.ColumnCount = 1
					RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
					BeginEdit(True)
			End Select
		Catch ex As Exception
			' Errors are reported with the handler's name, and the key press is not retried.
			mEEr.Report(ex, "GridBGCMQT.txt_Focus_KeyDown", "", Nothing)
		End Try
	End Sub
End Class
