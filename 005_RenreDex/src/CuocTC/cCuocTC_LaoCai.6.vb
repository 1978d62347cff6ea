Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan

Namespace CuocTC
Partial Public Class cCuocTC_LaoCai
    Inherits cCuocTCSheet
    Implements MiraLio.Interfaces.iSoltaVex

    Friend Overrides Sub ShowHideRows(ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal IsHide As Boolean)
        Try
            ' A negative start is clamped to 0, but a negative end cancels the call. Reversed
            ' bounds are swapped below, so a range can be given in either order.
            If RowIndex1 < 0 Then RowIndex1 = 0
            If RowIndex2 < 0 Then Exit Sub
            Dim s As String = "(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")"
            If RowIndex1 > RowIndex2 Then s = "(RowIndex>=" & RowIndex2 & ")AND(RowIndex<=" & RowIndex1 & ")"

            If Me._Data Is Nothing Then Exit Sub
            Dim rs() As DataRow = Me._Data.Select(s)

            If rs Is Nothing Then Exit Sub
            If rs.Length = 0 Then Exit Sub

            Dim uni As EtaUnReDo.cEtaUnReDoItem = Nothing
            ' The snapshot is cloned before the Height edits, so undo restores the previous
            ' visibility. The after-state is cloned only once the changes are accepted.
            uni = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)

            Dim i As Integer
            For i = 0 To rs.Length - 1
                rs(i)("Height") = IIf(IsHide, -1, 0)
            Next
            rs = Nothing
            Me._Data.AcceptChanges()

            _UnRedo.Store(uni, EtaDataTable.mDataTable.Clone(Me._Data, ""))
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.ShowHideRows", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Numbers only visible VT rows, consecutively from 1 in RowIndex order. For example, if the
    ''' second of three VT rows is hidden, the visible ones get 1 and 2. Rows of other groups keep
    ''' their STT.
    ''' </summary>
    Friend Overrides Sub ResetSTT()
        If Me._Data Is Nothing Then Exit Sub
        Dim rows() As DataRow = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
        If rows Is Nothing Then Exit Sub
        If rows.Length = 0 Then Exit Sub

        Dim i As Integer = 1
        For Each r As DataRow In rows
            If BrameNix.Converts.ToStr(r("Nhom"), "") = "VT" Then
                r("STT") = i
                i += 1
            End If
        Next
        rows = Nothing
        Me._Data.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Hide mode sets Height on every row outside TH, LU and CH. Only VT rows compute cuochehe.
    ''' Other rows reuse the value from the nearest earlier VT row, so they follow that material's
    ''' visibility. Before any VT row the value is 0, which hides them. Show mode only resets rows
    ''' at Height -1. Returns False when no row matched, and then STT is not renumbered.
    ''' </summary>
    Friend Overrides Function ShowHideVatTuKhongTinhCuoc(ByVal IsHide As Boolean) As Boolean
        Try
            If Me._Data Is Nothing Then Return False
            Dim rows As DataRow()
            Dim cuochehe As Double, s As String
            If IsHide Then
                rows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If rows Is Nothing Then Return False
                If rows.Length = 0 Then Return False
                For Each r As DataRow In rows
                    If BrameNix.Converts.ToStr(r("Nhom"), "") = "VT" Then
                        cuochehe = 0
                        s = BrameNix.Converts.ToStr(r(Me.ColIndex_TongCuoc), "")
                        If s <> "" Then
                            ' Only the text before the first sp_iCell separator is read as the
                            ' freight total. An empty or non-numeric total gives 0, which hides
                            ' the row.
                            s = Split(s, BrameNix.ConstDefinition.sp_iCell)(0)
                            cuochehe = BrameNix.Converts.ToDbl(s, 0)
                        End If
                    End If
                    ' Height 0 shows a row and -1 hides it, the same convention ShowHideRows uses.
                    r("Height") = IIf(cuochehe <> 0, 0, -1)
                Next
            Else
                rows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height=-1)", "RowIndex")
                If rows Is Nothing Then Return False
                If rows.Length = 0 Then Return False
                For Each r As DataRow In rows
                    r("Height") = 0
                Next
            End If

            rows = Nothing
            Me._Data.AcceptChanges()
            ' Renumbering runs after the Height changes are accepted, because ResetSTT skips rows
            ' whose Height is negative.
            Me.ResetSTT()

            Return True
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.ShowHideVatTuKoTinhCuoc", "", Nothing)
            Return False
        End Try
    End Function

    Friend Overrides Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The lock flags are set when code assigns Value directly. That assignment has already
        ' positioned the view, so the handler must not remap StartRow.
        If Me.Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            If Not Me.MeLoadOK Then Exit Sub
            Me.StartRow = Me.SheetView.VScrollMap(Me.VScrollBar1.Value)
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.MeLoadOK Then Exit Sub
        If Me.Lock_HScrollBar1_ValueChanged Then Exit Sub
        Try
            Me.StartColumn = Me.SheetView.HScrollMap(Me.HScrollBar1.Value)
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHNC.HScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub RefreshScrollMap()
        Try
            If Me.VScrollBar1 Is Nothing Then Exit Sub
            If Me.HScrollBar1 Is Nothing Then Exit Sub
            If Me.RowCount <= 0 Then Exit Sub
            Dim rows() As DataRow = Me._Data.Select("", "RowIndex")
            Me.SheetView.MakeVScrollMap(rows)

            ' The lock stops ValueChanged from redrawing while Value and Maximum are set here.
            ' With fewer than two map entries the bar is disabled at Value 0.
            Me.Lock_VScrollBar1_ValueChanged = True
            If Me.SheetView.VScrollMapLength < 2 Then
                Me.VScrollBar1.Value = 0 : Me.VScrollBar1.Maximum = 1 : Me.VScrollBar1.Enabled = False
            Else
                If Me.VScrollBar1.Maximum <> Me.SheetView.VScrollMapLength - 1 Then Me.VScrollBar1.Maximum = Me.SheetView.VScrollMapLength - 1
                If Not Me.VScrollBar1.Enabled Then Me.VScrollBar1.Enabled = True
            End If
            Me.Lock_VScrollBar1_ValueChanged = False

            Me.SheetView.MakeHScrollMap(Me.ColWidths)
            Me.Lock_HScrollBar1_ValueChanged = True
            If Me.SheetView.HScrollMapLength < 2 Then
                Me.HScrollBar1.Value = 0 : Me.HScrollBar1.Maximum = 1 : Me.HScrollBar1.Enabled = False
            Else
                If Me.HScrollBar1.Maximum <> Me.SheetView.HScrollMapLength - 1 Then Me.HScrollBar1.Maximum = Me.SheetView.HScrollMapLength - 1
                If Not Me.HScrollBar1.Enabled Then Me.HScrollBar1.Enabled = True
            End If
            Me.Lock_HScrollBar1_ValueChanged = False

            Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHNC.RefreshScrollMap", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub GotoCell_Home()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = 0 : Me.RangeSelected.ColumnIndex = Me.ColIndex_State : Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.StartRow = 0 : Me.StartColumn = Me.ColIndex_State
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = 0 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = 0 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub GotoCell_End()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.RangeSelected.ColumnIndex = Me.LastVisibleColumn
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            ' This needs at least three entries in each scroll map, so the last rows and columns
            ' are placed in view. With shorter maps the index is negative, and the exception goes
            ' to the Catch.
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3) : Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = Me.SheetView.HScrollMapIndexes(Me.StartColumn) : Me.Lock_HScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_End", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub GotoCell_FirstRow()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = 0 : Me.StartRow = 0
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = 0 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub GotoCell_LastRow()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub GotoCell_Left()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(0) Then Exit Sub
            ' HScrollMapIndexes gives a column's position in the scroll map, so position minus 1
            ' is the previous column in that map.
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) - 1)
            If Me.RangeSelected.ColumnIndex < Me.StartColumn Then
                Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.StartColumn) - 1)
                Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value -= 1 : Me.Lock_HScrollBar1_ValueChanged = False
            End If
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub GotoCell_Right()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 1) Then
                ' At the last column only the scroll bar advances. This is unlocked, so the
                ' ValueChanged handler moves StartColumn and redraws.
                If Me.HScrollBar1.Value < Me.HScrollBar1.Maximum Then Me.HScrollBar1.Value += 1
                Exit Sub
            End If
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) + 1)
            If Me.RangeSelected.ColumnIndex > Me.LastViewColumn Then
                Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value += 1 : Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.StartColumn) + 1) : Me.Lock_HScrollBar1_ValueChanged = False
            End If
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.Draw()
            ' This is checked again after Draw. If the selection is still past LastViewColumn, it
            ' scrolls one more step through the unlocked handler.
            If Me.LastViewColumn < Me.RangeSelected.ColumnIndex Then Me.HScrollBar1.Value += 1
            Me.DoRangeSelectionChanged()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub GotoCell_Up()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.RowIndex = 0 Then Exit Sub
            ' The current highlight is erased before RowIndex changes. The new one is drawn only
            ' when no scroll happens, because scrolling redraws everything.
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
            Me.RangeSelected.RowCount = 1
            With Me.RangeSelected
                If .RowIndex > 0 Then
                    .RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(.RowIndex) - 1)
                    ' Rows 0 to 5 are selected across the whole span from STT to TongCuoc instead
                    ' of as a single cell.
                    If .RowIndex < 6 Then
                        .ColumnIndex = Me.ColIndex_STT : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                Else
                    .RowIndex = 0 : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                End If
            End With
            If Me.RangeSelected.RowIndex < Me.StartRow And Me.StartRow > 0 Then
                Me.VScrollBar1.Value -= 1
            Else
                Me.RangeSelected.Rectangle = Me.GetRectangle(Me.RangeSelected)
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
            End If
            Me.DoRangeSelectionChanged()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub GotoCell_Down()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1) Then
                If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then Me.VScrollBar1.Value += 1
                Exit Sub
            End If
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
            With Me.RangeSelected
                If .RowIndex < Me.LastRowIndex Then
                    .RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(.RowIndex) + 1)
                    If .RowIndex < 6 Then
                        .ColumnIndex = Me.ColIndex_STT : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                End If
            End With
            ' When the new selection reaches past the bottom of the picture, it scrolls instead of
            ' drawing, and the scroll handler repaints.
            If Me.RangeSelected.Bottom >= Me.Pic_Main.Height AndAlso Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then
                Me.VScrollBar1.Value += 1
            Else
                With Me.RangeSelected
                    .Rectangle = Me.GetRectangle(Me.RangeSelected)
                End With
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
            End If
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Down", "", Nothing)
        Finally
            ' Runs from Finally, so the event also fires after the early Exit Sub at the last row
            ' and after a reported exception.
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    Friend Overrides Sub GotoCell_FirstColumn()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.StartColumn = Me.SheetView.HScrollMap(0)
            Me.RangeSelected.ColumnIndex = Me.StartColumn
            Me.RangeSelected.RowCount = 1
            Me.RangeSelected.ColumnCount = 1
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = 0 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn", "", Nothing)
        Finally
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    Friend Overrides Sub GotoCell_LastColumn()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 1)
            Me.RangeSelected.RowCount = 1
            Me.RangeSelected.ColumnCount = 1
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = Me.SheetView.HScrollMapLength - 1 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastColumn", "", Nothing)
        Finally
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    Friend Overrides Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        Dim rg As New Range(-1, -1, 1, 1)
        rg.RowIndex = Me.SheetView.GetRowIndexFromY(p.Y, Moving)
        Dim Nhom As String = ""
        If rg.RowIndex >= 0 Then Nhom = Me.DataRow(rg.RowIndex)("Nhom")
        ' On TH rows the click X is ignored and the whole span from STT to TongCuoc is selected. A
        ' click above all rows leaves Nhom empty, and the column then comes from X.
        If Nhom = "TH" Then
            'TieuDe
            rg.ColumnIndex = Me.ColIndex_STT : rg.ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
        ElseIf Nhom = "CH" Then
            rg.ColumnIndex = Me.SheetView.GetColumnIndexFromX(p.X, Moving)
        Else
            rg.ColumnIndex = Me.SheetView.GetColumnIndexFromX(p.X, Moving)
        End If
        rg.Rectangle = Me.GetRectangle(rg)
        Return rg
    End Function

    ''' <summary>
    ''' Returns the bounding box of both ranges, or the other range when one is not valid. For
    ''' example, rows 3–4 with column 2, plus row 6 with column 5, gives Range(3, 2, 4, 4).
    ''' </summary>
    Friend Overrides Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        If Not R1.RangeOK Then
            Return R2
        ElseIf Not R2.RangeOK Then
            Return R1
        Else
            Dim minRow As Integer = System.Math.Min(R1.RowIndex, R2.RowIndex)
            Dim maxRow As Integer = System.Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
            Dim minCol As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
            Dim maxCol As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
            Dim rg As New Range(minRow, minCol, maxRow - minRow + 1, maxCol - minCol + 1)
            rg.Rectangle = Me.GetRectangle(rg)
            Return rg
        End If
    End Function

    Friend Overrides Function GetRectangle(ByVal Range As Range) As Rectangle
        ' Rectangle is a structure, so Nothing here yields an empty Rectangle at 0,0.
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing
        Dim l As Integer = Me.SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim r As Integer = Me.SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim t As Integer = Me.SheetView.RowTop(Range.RowIndex, -1)
        Dim b As Integer = Me.SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(l, t, r - l, b - t)
    End Function

    Public Overloads Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            ' Negative indexes are ignored and leave the current selection unchanged.
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            Me.RangeSelected = New Range(RowIndex, ColumnIndex, 1, 1)
            Me.RangeSelected.Rectangle = Me.SheetView.GetRectangle(Me.RangeSelected)
            If ReDraw Then Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTL.GotoCell", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub DoRangeSelectionChanged()
        ' The first argument is the selection size as text. For example, a 3-row by 2-column
        ' selection gives "3R x 2C".
        RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
        'Combobox
        Dim vi As Boolean = False
        Try
            ' The combo is offered only on the goods group, transport mode and handling charge
            ' columns. It is hidden everywhere else.
            If Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_NhomHang) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_HinhThucVC) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_CuocBocXep) Then
                If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                Exit Sub
            End If

            ' vi is still False on these early exits, so Finally hides the combo.
            If Me.RangeSelected.RowIndex < 5 Then Exit Sub
            Dim r As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
            If r Is Nothing Then Exit Sub

            If Me.RangeSelected.ColumnIndex = Me.ColIndex_NhomHang Then
                ' A goods group choice is offered only on rows whose STT is above 0, which
                ' ResetSTT gives only to visible VT rows.
                If MiraLio.Converts.GetCellValue(r, Me.ColIndex_STT, 0, True) <= 0 Then
                    If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                    Exit Sub
                End If
            End If

            vi = True

            ' The lock makes the SelectedIndexChanged handler ignore the item reload and text
            ' assignment below.
            Me.Lock_cb_Focus_SelectedIndexChanged = True
            With Me.cb_Focus
                .Items.Clear()
                Select Case Me.RangeSelected.ColumnIndex
                    Case Me.ColIndex_NhomHang : .Items.AddRange(Me.NhomHangsArr)
                    Case Me.ColIndex_HinhThucVC : .Items.AddRange(Me.HinhThucVCsArr)
                    Case Me.ColIndex_CuocBocXep : .Items.AddRange(Me.CoTinhCuocBocXepArr)
                End Select
                Select Case Me.RangeSelected.ColumnIndex
                    Case Me.ColIndex_CuocBocXep
                        ' A handling charge above 0 shows as "Có tính" and anything else as "Không
                        ' tính".
                        If MiraLio.Converts.CellValue(r, Me.RangeSelected.ColumnIndex, 0, True) > 0 Then
                            .Text = "Có tính"
                        Else
                            .Text = "Không tính"
                        End If
                        Exit Select
                    Case Else
                        .Text = MiraLio.Converts.GetCellValue(r, Me.RangeSelected.ColumnIndex, "", False)
                End Select
                .Location = Me.RangeSelected.Location
                Dim W As Integer = Me.RangeSelected.Width
                ' The width is at least the measured width of "Không tính" plus 15, so the longest
                ' choice fits even in a narrow column.
                If Me.gr IsNot Nothing Then W = Math.Max(W, Me.gr.MeasureString("Không tính", .Font, 100).Width + 15)
                .Size = New Size(W, Me.RangeSelected.Height)
            End With
            Me.Lock_cb_Focus_SelectedIndexChanged = False
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "cCuocTC_LaoCai.DoRangeSelectionChanged", "", Nothing)
        Finally
            If Me.cb_Focus IsNot Nothing Then Me.cb_Focus.Visible = vi
        End Try
    End Sub

    Friend Overrides Sub RefreshMe()
        Me.FillData()
        ' Recalculation and drawing come before the event, so the combo is placed using the new
        ' layout.
        Me.CalcAll() : Me.Draw() : Me.DoRangeSelectionChanged()
    End Sub

    Private Function GetLuongNC() As Double
        If Me._Data Is Nothing Then Return 0
        ' This reads TongCuoc by column name from the row whose RowIndex is 3. It gives 0 when
        ' there is no data, no such row, or a non-numeric value.
        Dim rs() As DataRow = Me._Data.Select("(RowIndex=3)")
        If rs Is Nothing Then Return 0
        If rs.Length = 0 Then Return 0
        Return BrameNix.Converts.ToDbl(rs(0)("TongCuoc"), 0)
    End Function

End Class
End Namespace
