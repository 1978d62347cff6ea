' Keeps the pixel layout of a grid view as rectangles keyed by row and column index, answers
' position, size and hit-test queries, and paints selection feedback onto the view's bitmap and
' header strips. Rows are stored one at a time through RowAdd, while SetColumns builds all column
' rectangles in one pass from a width array. GetRectangle combines the two tables into cell or
' range bounds, and DrawRangeSelected uses those bounds to invert a frame on the picture box image
' and then repaint the matching header cells. Two scroll maps translate between scroll positions
' and indexes: the vertical one from the "RowIndex" field of data rows, the horizontal one by
' skipping zero-width columns.
Namespace Zendaria
	Friend Class cSheetView

		Friend Property MyParent As Object

#Region "Rows"
		''' <summary>
		''' Maps a row index to its Rectangle. Keys can be sparse, and LastRowIndex holds the
		''' largest key added since the last RowClear.
		''' </summary>
		Private _RowsRec As New Hashtable
		''' <summary>
		''' Rows at or after this index that have no stored rectangle are placed by RowRec, RowTop
		''' and RowBottom at the bottom edge of row StartDataRow-1.
		''' </summary>
		Friend StartDataRow As Integer = 0
		Friend LastRowIndex As Integer = -1
		Friend RowHeaderWidth As Integer
		''' <summary>
		''' LastRowIndex goes back to -1 so the Math.Max in RowAdd starts fresh.
		''' </summary>
		Public Sub RowClear()
			_RowsRec = New Hashtable
			LastRowIndex = -1
		End Sub
		Public ReadOnly Property RowCount() As Integer
			Get
				If _RowsRec Is Nothing Then
					RowCount = 0
				Else
					RowCount = _RowsRec.Count
				End If
			End Get
		End Property
		''' <summary>
		''' A duplicate index is ignored, so the first rectangle stored for a row wins. LastRowIndex
		''' only grows; adding rows 5 then 2 leaves it at 5.
		''' </summary>
		Public Sub RowAdd(ByVal RowIndex As Integer, ByVal Rec As Rectangle)
			If Not _RowsRec.ContainsKey(RowIndex) Then
				_RowsRec.Add(RowIndex, Rec)
				LastRowIndex = Math.Max(LastRowIndex, RowIndex)
			End If
		End Sub
		''' <summary>
		''' A row with no stored rectangle, at or after a positive StartDataRow, gets a zero-size
		''' rectangle at the bottom of row StartDataRow-1.
		''' </summary>
		Public Function RowRec(ByVal RowIndex As Integer) As Rectangle
			If Not _RowsRec.ContainsKey(RowIndex) Then
				If RowIndex >= StartDataRow AndAlso StartDataRow > 0 Then
					' This needs row StartDataRow-1 to be stored, because its Bottom is read
					' directly from the table.
					RowRec = New Rectangle(0, _RowsRec(StartDataRow - 1).Bottom, 0, 0)
				Else
					RowRec = New Rectangle(0, 0, 0, 0)
				End If
			Else
				RowRec = CType(_RowsRec(RowIndex), Rectangle)
			End If
		End Function
		''' <summary>
		''' Unlike RowRec, a missing row before StartDataRow, or any missing row when StartDataRow
		''' is 0, returns DefaultValue. For example, with StartDataRow 2 and row 1 ending at y=40,
		''' RowTop(7) is 40 when row 7 is not stored.
		''' </summary>
		Public Function RowTop(ByVal RowIndex As Integer, Optional ByVal DefaultValue As Integer = -1) As Integer
			If Not _RowsRec.ContainsKey(RowIndex) Then
				If RowIndex >= StartDataRow Then
					If StartDataRow > 0 Then
						RowTop = _RowsRec(StartDataRow - 1).Bottom
					Else
						RowTop = DefaultValue
					End If
				Else
					RowTop = DefaultValue
				End If
			Else
				RowTop = _RowsRec(RowIndex).Top
			End If
		End Function
		''' <summary>
		''' Uses the same fallback as RowTop, so a missing data row reports equal top and bottom.
		''' RowHeight still returns DefaultValue for it rather than 0.
		''' </summary>
		Public Function RowBottom(ByVal RowIndex As Integer, Optional ByVal DefaultValue As Integer = -1) As Integer
			If Not _RowsRec.ContainsKey(RowIndex) Then
				If RowIndex >= StartDataRow Then
					If StartDataRow > 0 Then
						RowBottom = _RowsRec(StartDataRow - 1).Bottom
					Else
						RowBottom = DefaultValue
					End If
				Else
					RowBottom = DefaultValue
				End If
			Else
				RowBottom = _RowsRec(RowIndex).Bottom
			End If
		End Function
		''' <summary>
		''' Has no StartDataRow fallback; any row without a stored rectangle gives DefaultValue.
		''' </summary>
		Public Function RowHeight(ByVal RowIndex As Integer, Optional ByVal DefaultValue As Integer = -1) As Integer
			If Not _RowsRec.ContainsKey(RowIndex) Then
				Return DefaultValue
			Else
				Return _RowsRec(RowIndex).Height
			End If
		End Function
		''' <summary>
		''' Scans keys in Hashtable order, which is not index order. Rectangle.Bottom equals the
		''' next row's Top, so for rows (0,20,h20) and (1,40,h20) a y of 40 matches either row. A y
		''' outside every row returns LastRowIndex; DefaultValue is returned only when no rows are
		''' stored.
		''' </summary>
		Public Function GetRowIndexFromY(ByVal y As Integer, Optional ByVal DefaultValue As Integer = -1) As Integer
			Dim Rec As Rectangle
			If _RowsRec.Count = 0 Then Return DefaultValue
			Dim Keys(_RowsRec.Count - 1) As Integer
			_RowsRec.Keys.CopyTo(Keys, 0)
			For i As Integer = 0 To Keys.Length - 1
				Rec = _RowsRec(Keys(i))
				If Rec.Top <= y And Rec.Bottom >= y Then
					Return Keys(i)
				End If
			Next
			Return LastRowIndex
		End Function
#End Region

#Region "Cols"
		''' <summary>
		''' Maps a column index to its Rectangle. Only X and Width carry meaning, since SetColumns
		''' gives every column a height of 1.
		''' </summary>
		Private _ColsRec As New Hashtable
		Friend LastColumnIndex As Integer = -1
		Public Sub ColClear()
			_ColsRec = New Hashtable
			LastColumnIndex = -1
		End Sub
		Friend ColumnHeaderHeight As Integer
		Friend StartColumnIndex As Integer = 0
		Friend ColTitle() As String = Nothing
		''' <summary>
		''' The RowHeaderWidth parameter shadows the field and is only used as the starting x; the
		''' field is left unchanged. With widths {50,60,70}, header 30 and start 1, column 0 becomes
		''' (30, w0), column 1 spans 30-90 and column 2 spans 90-160. If ColWidths is Nothing, the
		''' table ends up empty and LastColumnIndex keeps its old value.
		''' </summary>
		Public Sub SetColumns(ByVal ColWidths() As Integer, ByVal RowHeaderWidth As Integer, ByVal iStartColumnIndex As Integer)
			Dim Rec As Rectangle
			Dim r As Integer
			StartColumnIndex = iStartColumnIndex
			_ColsRec = New Hashtable
			If ColWidths IsNot Nothing Then
				r = RowHeaderWidth
				For i As Integer = 0 To ColWidths.Length - 1
					If i < StartColumnIndex Then
						' Columns scrolled off to the left collapse to zero width at the current
						' x, so the first visible column begins right after the row header.
						Rec = New Rectangle(r, 0, 0, 1)
					Else
						Rec = New Rectangle(r, 0, ColWidths(i), 1)
						r = r + ColWidths(i)
					End If
					_ColsRec.Add(i, Rec)
				Next
				LastColumnIndex = ColWidths.Length - 1
			End If
		End Sub
		Public ReadOnly Property ColCount() As Integer
			Get
				If _ColsRec Is Nothing Then
					ColCount = 0
				Else
					ColCount = _ColsRec.Count
				End If
			End Get
		End Property
		''' <summary>
		''' Hashtable.Add throws on a duplicate index here, unlike RowAdd, which skips duplicates.
		''' </summary>
		Public Sub ColAdd(ByVal ColIndex As Integer, ByVal Rec As Rectangle)
			_ColsRec.Add(ColIndex, Rec)
			LastColumnIndex = Math.Max(LastColumnIndex, ColIndex)
		End Sub
		Public Function ColRec(ByVal ColIndex As Integer) As Rectangle
			If Not _ColsRec.ContainsKey(ColIndex) Then
				Return New Rectangle(0, 0, 0, 0)
			Else
				Return CType(_ColsRec(ColIndex), Rectangle)
			End If
		End Function
		Public Function ColLeft(ByVal ColIndex As Integer, Optional ByVal DefaultValue As Integer = -1) As Integer
			If Not _ColsRec.ContainsKey(ColIndex) Then
				Return DefaultValue
			Else
				Return _ColsRec(ColIndex).Left
			End If
		End Function
		Public Function ColRight(ByVal ColIndex As Integer, Optional ByVal DefaultValue As Integer = -1) As Integer
			If Not _ColsRec.ContainsKey(ColIndex) Then
				Return DefaultValue
			Else
				Return _ColsRec(ColIndex).Right
			End If
		End Function
		Public Function ColWidth(ByVal ColIndex As Integer, Optional ByVal DefaultValue As Integer = -1) As Integer
			If Not _ColsRec.ContainsKey(ColIndex) Then
				Return DefaultValue
			Else
				Return _ColsRec(ColIndex).Width
			End If
		End Function
		''' <summary>
		''' Measures from the left of the first column to the right of the last, so zero-width
		''' columns in between add nothing. In the SetColumns example, ColsWidth(1, 2) is 160 - 30 =
		''' 130.
		''' </summary>
		Public Function ColsWidth(ByVal ColIndex1 As Integer, ByVal ColIndex2 As Integer, Optional ByVal DefaultValue As Integer = 0) As Integer
			If ColIndex2 < ColIndex1 Then
				Return DefaultValue
			ElseIf Not _ColsRec.ContainsKey(ColIndex1) Then
				Return DefaultValue
			ElseIf Not _ColsRec.ContainsKey(ColIndex2) Then
				Return DefaultValue
			Else
				Return _ColsRec(ColIndex2).Right - _ColsRec(ColIndex1).Left
			End If
		End Function
		''' <summary>
		''' A zero-width column has Left equal to Right, so an x on that line can match it. An x on
		''' a shared boundary can match either neighbour, depending on Hashtable key order.
		''' </summary>
		Public Function GetColumnIndexFromX(ByVal x As Integer, Optional ByVal DefaultValue As Integer = -1) As Integer
			Dim Rec As Rectangle

			If _ColsRec.Count = 0 Then Return DefaultValue

			Dim Keys(_ColsRec.Count - 1) As Integer
			_ColsRec.Keys.CopyTo(Keys, 0)
			For i As Integer = 0 To Keys.Length - 1
				Rec = _ColsRec(Keys(i))
				If Rec.Left <= x And Rec.Right >= x Then
					Return Keys(i)
				End If
			Next

			' When x hits no column, falls back to the highest-indexed column with a positive
			' width. The fallback runs only when LastColumnIndex is above 0, so a single-column
			' layout returns DefaultValue instead.
			If LastColumnIndex > 0 Then
				For i As Integer = LastColumnIndex To 0 Step -1
					If ColWidth(i) > 0 Then
						Return i
					End If
				Next
			End If

			Return DefaultValue
		End Function
#End Region

		''' <summary>
		''' An unknown row or column contributes zero or fallback values through RowRec and ColRec
		''' rather than failing.
		''' </summary>
		Public Function GetRectangle(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Rectangle
			Dim Rec1 As Rectangle = RowRec(RowIndex)
			Dim Rec2 As Rectangle = ColRec(ColumnIndex)
			Return New Rectangle(Rec2.Left, Rec1.Top, Rec2.Width, Rec1.Height)
		End Function
		''' <summary>
		''' The top comes from the first row of the range that has a stored rectangle, and the
		''' bottom from the last such row. Returns an empty rectangle when no row of the range is
		''' stored.
		''' </summary>
		Public Function GetRectangle(ByVal Range As WelroVan.Range) As Rectangle
			If Range Is Nothing Then Return New Rectangle(0, 0, 0, 0)
			Dim iItemArea As Integer = -1
			Dim Rec1, Rec2, Rec3, Rec4 As Rectangle
			For i As Integer = 0 To Range.RowCount - 1
				If _RowsRec.ContainsKey(Range.RowIndex + i) Then
					iItemArea = Range.RowIndex + i
					Exit For
				End If
			Next
			If iItemArea = -1 Then Return New Rectangle(0, 0, 0, 0)
			Rec1 = CType(_RowsRec(iItemArea), Rectangle)
			' The first and last columns of the range are read straight from the table, so both
			' must be stored.
			Rec2 = CType(_ColsRec(Range.ColumnIndex), Rectangle)
			' Scanning backward always stops by iItemArea at the latest, which is known to be
			' stored, so Rec3 is always set. For rows 3-6 with only 4 and 5 stored, the top comes
			' from row 4 and the bottom from row 5.
			For i As Integer = Range.RowIndex + Range.RowCount - 1 To iItemArea Step -1
				If _RowsRec.ContainsKey(i) Then Rec3 = CType(_RowsRec(i), Rectangle) : Exit For
			Next
			Rec4 = CType(_ColsRec(Range.ColumnIndex + Range.ColumnCount - 1), Rectangle)
			GetRectangle = New Rectangle(Rec2.Left, Rec1.Top, Rec4.Right - Rec2.Left, Rec3.Bottom - Rec1.Top)
		End Function

		''' <summary>
		''' Draws a selection frame by inverting pixels in three-pixel bands along each edge of rec,
		''' plus a small mark at the bottom-right corner. It returns False and leaves the bitmap
		''' untouched when rec has no area. The top and left bands skip pixels inside the column and
		''' row headers, while the other bands are clipped only against the bitmap size.
		''' </summary>
		Friend Function InvertColorRectangle(ByRef bm As Bitmap, ByVal rec As Rectangle) As Boolean
			If rec.Width <= 0 Then Return False
			If rec.Height <= 0 Then Return False

			Dim i, j As Integer
			Dim cl As Color
			For i = rec.Top - 1 To rec.Top + 1
				If i > Me.ColumnHeaderHeight And i < bm.Height Then

					For j = rec.Left + 2 To rec.Right + 1
						If j >= bm.Width Then Exit For

						cl = bm.GetPixel(j, i)
						cl = Converts.InvertColor(cl)
						bm.SetPixel(j, i, cl)
					Next

				End If
			Next
			For i = rec.Bottom - 1 To rec.Bottom + 1
				If i < bm.Height Then
					For j = rec.Left + 2 To rec.Right - 4
						If j >= bm.Width Then Exit For
						cl = bm.GetPixel(j, i)
						cl = Converts.InvertColor(cl)
						bm.SetPixel(j, i, cl)
					Next
				End If
			Next

			' For a rectangle under 3 pixels tall, only the top and bottom bands are drawn.
			If rec.Height < 3 Then Return True

			For j = rec.Left - 1 To rec.Left + 1
				If j > Me.RowHeaderWidth And j < bm.Width Then
					For i = rec.Top - 1 To rec.Bottom + 1
						If i > Me.ColumnHeaderHeight Then
							If i >= bm.Height Then Exit For
							cl = bm.GetPixel(j, i)
							cl = Converts.InvertColor(cl)
							bm.SetPixel(j, i, cl)
						End If
					Next
				End If
			Next

			For j = rec.Right - 1 To rec.Right + 1
				If j >= bm.Width Then Exit For
				For i = rec.Top + 2 To rec.Bottom + 2
					If i > Me.ColumnHeaderHeight Then
						If i >= bm.Height Then Exit For
						cl = bm.GetPixel(j, i)
						cl = Converts.InvertColor(cl)
						bm.SetPixel(j, i, cl)
					End If
				Next
			Next

			' The corner mark is a short horizontal strip at Bottom-3 and vertical strips at
			' Right-2 and Right+2 running from Bottom-2 to Bottom+2.
			i = rec.Bottom - 3
			If i < bm.Height Then
				If rec.Right - 2 < bm.Width Then
					For j = rec.Right - 1 To rec.Right + 1
						If j < bm.Width Then
							cl = bm.GetPixel(j, i)
							cl = Converts.InvertColor(cl)
							bm.SetPixel(j, i, cl)
						End If
					Next
				End If
			End If

			j = rec.Right - 2
			If j < bm.Width Then
				If rec.Bottom - 2 < bm.Height Then
					For i = rec.Bottom - 2 To rec.Bottom + 2
						If i >= bm.Height Then Exit For
						cl = bm.GetPixel(j, i)
						cl = Converts.InvertColor(cl)
						bm.SetPixel(j, i, cl)
					Next
				End If
			End If

			j = rec.Right + 2
			If j < bm.Width Then
				If rec.Bottom - 2 < bm.Height Then
					For i = rec.Bottom - 2 To rec.Bottom + 2
						If i >= bm.Height Then Exit For
						cl = bm.GetPixel(j, i)
						cl = Converts.InvertColor(cl)
						bm.SetPixel(j, i, cl)
					Next
				End If
			End If

			Return True

		End Function
		''' <summary>
		''' Accepts the two indexes in either order. Fills the header area of the range with the
		''' active colours when IsSelect is set and the normal colours otherwise, then redraws each
		''' row number (index+1) and the grid line beneath it. Exceptions go to EEr.Report instead
		''' of propagating.
		''' </summary>
		Friend Sub DrawSelectedRowHeader(ByRef gr As Graphics, ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal StartRow As Integer, Optional ByVal IsSelect As Boolean = True)
			Dim Rec As Rectangle
			Dim i, j As Integer
			Dim pn As Pen
			Dim s1, s2 As Integer
			Try
				If RowHeaderWidth = 0 Then Exit Sub
				s1 = RowIndex1 : s2 = RowIndex2
				If s1 > s2 Then s1 = RowIndex2 : s2 = RowIndex1
				' For a range ending at a row above 4 but before StartRow, nothing is drawn. A
				' range starting in that span is clipped so it starts at StartRow.
				If s2 > 4 And s2 < StartRow Then Exit Sub
				If s1 > 4 And s1 < StartRow Then s1 = StartRow
				i = RowTop(s1)
				' Nothing is drawn when the first row's top is 0, which includes a missing row
				' that falls back to the default of -1.
				If i > 0 Then
					j = Me.RowBottom(s2)
					If j > i Then
						Rec = New Rectangle(1, i + 1, RowHeaderWidth - 1, j - i - 1)
						If IsSelect Then
							pn = New Pen(Me.HeaderActiveGridColor)
							Using br As New SolidBrush(Me.HeaderActiveBackColor)
								gr.FillRectangle(br, Rec)
							End Using
						Else
							pn = New Pen(Me.HeaderGridColor)
							Using br As New SolidBrush(Me.HeaderBackColor)
								gr.FillRectangle(br, Rec)
							End Using
						End If
						gr.DrawLine(pn, RowHeaderWidth, i + 1, RowHeaderWidth, j)
						' yPos advances only by rows that are stored and have positive height, so
						' skipped rows leave no gap between labels.
						Dim yPos As Integer = i
						For i = s1 To s2
							j = i
							If j > Me.LastRowIndex Then Continue For
							If Me.RowHeight(j) <= 0 Then Continue For
							Rec = New Rectangle(-2, yPos, RowHeaderWidth + 4, Me.RowHeight(j))
							gr.DrawString((i + 1).ToString, Me.HeaderFont, Brushes.Black, Rec, StrFormatBottomCenter)
							yPos = yPos + RowHeight(j)
							gr.DrawLine(pn, 1, yPos, RowHeaderWidth - 1, yPos)
						Next
						pn.Dispose()

					End If
				End If
			Catch ex As Exception
				EEr.Report(ex, "", "")
			End Try
		End Sub
		''' <summary>
		''' Works like DrawSelectedRowHeader but has no exception handler. Labels come from
		''' ColTitle(i) when ColTitle is set and from ABCHex(i) otherwise, and zero-width columns
		''' get no label or divider.
		''' </summary>
		Friend Sub DrawSelectedColumnHeader(ByRef gr As Graphics, ByVal ColumnIndex1 As Integer, ByVal ColumnIndex2 As Integer, Optional ByVal IsSelect As Boolean = True)
			Dim Rec As Rectangle
			Dim i, j As Integer
			Dim pn As Pen
			Dim s1, s2 As Integer
			If Me.ColumnHeaderHeight = 0 Then Exit Sub
			s1 = ColumnIndex1 : s2 = ColumnIndex2
			If s1 > s2 Then s1 = ColumnIndex2 : s2 = ColumnIndex1
			i = Me.ColLeft(s1)
			' The first column must be stored; ColLeft returns -1 otherwise, and then nothing is
			' drawn.
			If i >= 0 Then
				j = Me.ColRight(s2)
				If j > i Then
					Rec = New Rectangle(i + 1, 1, j - i - 1, Me.ColumnHeaderHeight - 1)
					If IsSelect Then
						pn = New Pen(Me.HeaderActiveGridColor)
						Using br As New SolidBrush(Me.HeaderActiveBackColor)
							gr.FillRectangle(br, Rec)
						End Using
					Else
						pn = New Pen(Me.HeaderGridColor)
						Using br As New SolidBrush(Me.HeaderBackColor)
							gr.FillRectangle(br, Rec)
						End Using
					End If
					gr.DrawLine(pn, i + 1, Me.ColumnHeaderHeight, j, Me.ColumnHeaderHeight)
					Dim NextPos As Integer = i
					For i = s1 To s2
						If Me.ColWidth(i) > 0 Then
							Rec = New Rectangle(NextPos, 0, Me.ColWidth(i), Me.ColumnHeaderHeight)
							If ColTitle Is Nothing Then
								gr.DrawString(ABCHex(i), Me.HeaderFont, Brushes.Black, Rec, StrFormatMiddleCenter)
							Else
								gr.DrawString(ColTitle(i), Me.HeaderFont, Brushes.Black, Rec, StrFormatMiddleCenter)
							End If
							NextPos = NextPos + Me.ColWidth(i)
							gr.DrawLine(pn, NextPos, 1, NextPos, Me.ColumnHeaderHeight - 1)
						End If
					Next
					pn.Dispose()

				End If
			End If
		End Sub
		''' <summary>
		''' With ReGetRectangle False, the rectangle cached on Range by an earlier call is reused
		''' instead of recomputed. Headers are repainted only along the dimensions in which the
		''' rectangle has positive size.
		''' </summary>
		Friend Sub DrawRangeSelected(ByRef Pic_Main As PictureBox, ByRef gr As Graphics, ByRef Range As WelroVan.Range, _
									ByVal iStartRow As Integer, Optional ByVal IsSelect As Boolean = True, Optional ByVal ReGetRectangle As Boolean = True)
			Dim r As Rectangle
			If Range Is Nothing Then Exit Sub
			If Pic_Main.Image Is Nothing Then Exit Sub
			If ReGetRectangle Then
				r = GetRectangle(Range) : Range.Rectangle = r
			Else
				r = Range.Rectangle
			End If
			If r.Height > 0 And r.Width > 0 Then
				With Pic_Main
					Dim bm As Bitmap = .Image
					InvertColorRectangle(bm, r)
					' The bitmap is assigned back to the picture box so the control shows the
					' inverted pixels.
					.Image = bm
					' gr is ByRef, so the caller receives this new Graphics on the updated image,
					' and the header drawing below paints onto that image.
					gr = Graphics.FromImage(Pic_Main.Image)
				End With
			End If
			If Me.ColumnHeaderHeight > 0 Then
				If r.Width > 0 Then
					DrawSelectedColumnHeader(gr, Range.ColumnIndex, Range.ColumnIndex + Range.ColumnCount - 1, IsSelect)
				End If
			End If
			If Me.RowHeaderWidth > 0 Then
				If r.Height > 0 Then
					DrawSelectedRowHeader(gr, Range.RowIndex, Range.RowIndex + Range.RowCount - 1, iStartRow, IsSelect)
				End If
			End If
		End Sub
		''' <summary>
		''' Paints one row header cell in the normal colours. The label box is shifted left by 2 and
		''' widened by 4, the same as in DrawSelectedRowHeader, so the numbers line up.
		''' </summary>
		Public Sub ReDrawRowHeaderCell(ByRef gr As Graphics, ByVal RowIndex As Integer, ByVal Top As Integer, ByVal RowHeaderWidth As Integer, ByVal Height As Integer)
			Dim Rec As Rectangle
			If Height = 0 Then Exit Sub
			Rec = New Rectangle(0, Top, RowHeaderWidth, Height)
			Using br As New SolidBrush(Me.HeaderBackColor)
				gr.FillRectangle(br, Rec)
			End Using
			Using hp As New Pen(Me.HeaderGridColor)
				gr.DrawRectangle(hp, Rec)
			End Using
			Rec = New Rectangle(-2, Top, RowHeaderWidth + 4, Height)
			gr.DrawString((RowIndex + 1).ToString, Me.HeaderFont, Brushes.Black, Rec, StrFormatBottomCenter)
		End Sub
		''' <summary>
		''' Styling shared by the header drawing methods; the Active colours are used when IsSelect
		''' is true.
		''' </summary>
		Friend HeaderFont As Font = New Font("Arial", 10, FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
		Friend DefaultGridColor As System.Drawing.Color = System.Drawing.Color.Black
		Friend HeaderBackColor As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(222, Byte), Integer))
		Friend HeaderGridColor As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(CType(126, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(104, Byte), Integer))
		Friend HeaderActiveBackColor As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(111, Byte), Integer))
		Friend HeaderActiveGridColor As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
		Friend HeaderSelectedColor As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(144, Byte), Integer))
		Friend SelectedCloudColor As System.Drawing.Color = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(182, Byte), Integer), CType(CType(202, Byte), Integer), CType(CType(234, Byte), Integer))

		Friend ColumnTitleBackColor As Color = Color.FromArgb(238, 238, 238)
		''' <summary>
		''' The brush is built from ColumnTitleBackColor when the object is created. Changing that
		''' colour afterwards does not update the brush.
		''' </summary>
		Friend ColumnTitleBGBrush As SolidBrush = New SolidBrush(Me.ColumnTitleBackColor)

#Region "VScrollMap"
		''' <summary>
		''' Maps a scroll position to a row index, in the order of the rows passed to
		''' MakeVScrollMap; _VScrollMapIndexes holds the reverse lookup.
		''' </summary>
		Friend VScrollMap() As Integer
		Private _VScrollMapIndexes As New Hashtable
		Friend Sub MakeVScrollMap(ByVal Rows() As DataRow)
			Try
				' Both maps are reset before the input is checked, so Nothing or an empty array
				' leaves the map with length 0.
				VScrollMap = Nothing
				_VScrollMapIndexes = New Hashtable
				If Rows Is Nothing Then Exit Sub
				If Rows.Length = 0 Then Exit Sub
				ReDim VScrollMap(Rows.Length - 1)
				For i As Integer = 0 To Rows.Length - 1
					VScrollMap(i) = Rows(i)("RowIndex")
					' A repeated RowIndex makes Add throw. The error is reported, and the
					' remaining slots of the already-sized array stay 0 and are not indexed.
					_VScrollMapIndexes.Add(VScrollMap(i), i)
				Next
			Catch ex As Exception
				EEr.Report(ex, "cSheetView.MakeVScrollMap", "")
			End Try
		End Sub
		Public ReadOnly Property VScrollMapLength() As Integer
			Get
				If VScrollMap Is Nothing Then Return 0 Else Return VScrollMap.Length
			End Get
		End Property
		''' <summary>
		''' Default property: indexing the instance with a row index gives that row's scroll
		''' position, or -1 when the row is not in the map.
		''' </summary>
		Default Public ReadOnly Property VScrollMapIndexes(ByVal RowIndex As Integer) As Integer
			Get
				If _VScrollMapIndexes Is Nothing Then Return -1
				If Not _VScrollMapIndexes.ContainsKey(RowIndex) Then Return -1
				Return CType(_VScrollMapIndexes(RowIndex), Integer)
			End Get
		End Property
#End Region

#Region "HScrollMap"
		''' <summary>
		''' Lists only columns with positive width. For widths {50,0,70}, HScrollMap is {0,2} and
		''' HScrollMapIndexes maps 0 to 0 and 2 to 1, while column 1 gives -1.
		''' </summary>
		Friend HScrollMap() As Integer
		Private _HScrollMapIndexes As New Hashtable
		Friend Sub MakeHScrollMap(ByVal ColWidths() As Integer)
			Dim c As Integer
			Try
				HScrollMap = Nothing
				_HScrollMapIndexes = New Hashtable
				If ColWidths Is Nothing Then Exit Sub
				If ColWidths.Length = 0 Then Exit Sub
				c = 0
				For i As Integer = 0 To ColWidths.Length - 1
					If ColWidths(i) > 0 Then
						' The array grows by one for each visible column. If every width is 0,
						' HScrollMap stays Nothing and HScrollMapLength is 0.
						ReDim Preserve HScrollMap(c)
						HScrollMap(c) = i
						_HScrollMapIndexes.Add(i, c)
						c = c + 1
					End If
				Next
			Catch ex As Exception
				EEr.Report(ex, "cSheetView.MakeHScrollMap", "")
			End Try
		End Sub
		Public ReadOnly Property HScrollMapLength() As Integer
			Get
				If HScrollMap Is Nothing Then Return 0 Else Return HScrollMap.Length
			End Get
		End Property
		Public ReadOnly Property HScrollMapIndexes(ByVal ColIndex As Integer) As Integer
			Get
				If _HScrollMapIndexes Is Nothing Then Return -1
				If Not _HScrollMapIndexes.ContainsKey(ColIndex) Then Return -1
				Return CType(_HScrollMapIndexes(ColIndex), Integer)
			End Get
		End Property
#End Region

	End Class
End Namespace
