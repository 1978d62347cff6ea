' Part of a grid sheet class backed by the DataTable _Data. It hides or shows rows by writing a
' Height marker, taking undo snapshots before and after. It also moves the selection to one cell
' and places the drop-down cb_Focus over three editable columns when the selection changes.
' GetLuongNC reads a total from a fixed row.
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan

Namespace CuocTC
Partial Public Class cCuocTC_LaoCai
    Inherits cCuocTCSheet
    Implements MiraLio.Interfaces.iSoltaVex

    Friend Overrides Sub ShowHideRows(ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal IsHide As Boolean)
        Try
            ' A negative start is clamped to 0, but a negative end exits with nothing changed.
            If RowIndex1 < 0 Then RowIndex1 = 0
            If RowIndex2 < 0 Then Exit Sub
            Dim s As String = "(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")"
            ' Reversed bounds are swapped, so 7 and 3 still select RowIndex 3 through 7.
            If RowIndex1 > RowIndex2 Then s = "(RowIndex>=" & RowIndex2 & ")AND(RowIndex<=" & RowIndex1 & ")"

            If Me._Data Is Nothing Then Exit Sub
            Dim rs() As DataRow = Me._Data.Select(s)

            If rs Is Nothing Then Exit Sub
            If rs.Length = 0 Then Exit Sub

            Dim uni As EtaUnReDo.cEtaUnReDoItem = Nothing
            ' This snapshot must be cloned before the loop edits any row, so that undo can restore
            ' the state before the change.
            uni = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)

            Dim i As Integer
            For i = 0 To rs.Length - 1
                ' Hiding writes -1 to Height, and showing writes 0.
                rs(i)("Height") = IIf(IsHide, -1, 0)
            Next
            rs = Nothing
            ' Changes are committed before the second clone is made, and that clone becomes the
            ' redo state paired with the earlier one.
            Me._Data.AcceptChanges()

            _UnRedo.Store(uni, EtaDataTable.mDataTable.Clone(Me._Data, ""))
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.ShowHideRows", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Selects a single cell and computes its screen rectangle from the sheet view. Passing False
    ''' for ReDraw lets a caller skip the repaint.
    ''' </summary>
    Public Overloads Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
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
        RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
        'Combobox
        Dim vi As Boolean = False
        Try
            ' The drop-down applies only to the NhomHang, HinhThucVC and CuocBocXep columns, and
            ' it is hidden for any other column.
            If Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_NhomHang) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_HinhThucVC) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_CuocBocXep) Then
                If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                Exit Sub
            End If

            ' For rows above index 5 or rows with no DataRow, vi stays False, so the Finally block
            ' hides the combo.
            If Me.RangeSelected.RowIndex < 5 Then Exit Sub
            Dim r As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
            If r Is Nothing Then Exit Sub

            If Me.RangeSelected.ColumnIndex = Me.ColIndex_NhomHang Then
                ' A NhomHang cell gets the drop-down only when its row's STT value is positive.
                If MiraLio.Converts.GetCellValue(r, Me.ColIndex_STT, 0, True) <= 0 Then
                    If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                    Exit Sub
                End If
            End If

            vi = True

            ' The lock flag stays set while the items and text are replaced, and it is cleared
            ' afterwards.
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
                        ' A positive numeric value shows "Có tính", and zero or a missing value
                        ' shows "Không tính".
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
                ' The width is widened to fit the longer label plus 15 pixels, whenever a graphics
                ' object is available.
                If Me.gr IsNot Nothing Then W = Math.Max(W, Me.gr.MeasureString("Không tính", .Font, 100).Width + 15)
                .Size = New Size(W, Me.RangeSelected.Height)
            End With
            Me.Lock_cb_Focus_SelectedIndexChanged = False
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "cCuocTC_LaoCai.DoRangeSelectionChanged", "", Nothing)
        Finally
            ' The combo is shown only if every check above passed.
            If Me.cb_Focus IsNot Nothing Then Me.cb_Focus.Visible = vi
        End Try
    End Sub

    ''' <summary>
    ''' Returns TongCuoc from the row whose RowIndex is 3. It returns 0 when there is no table, no
    ''' such row, or a value that cannot be converted.
    ''' </summary>
    Private Function GetLuongNC() As Double
        If Me._Data Is Nothing Then Return 0
        Dim rs() As DataRow = Me._Data.Select("(RowIndex=3)")
        If rs Is Nothing Then Return 0
        If rs.Length = 0 Then Return 0
        Return BrameNix.Converts.ToDbl(rs(0)("TongCuoc"), 0)
    End Function

End Class
End Namespace
