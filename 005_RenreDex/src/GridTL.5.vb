' Converts rows in the current selection, or every row from index 5 to the last data row, by
' passing each matching DataRow with the dialog's ToPC and LoaiVua values to ChuyenDoiPC_CongTac,
' then refreshes the grid.
Imports MiraLio.WelroVan

Partial Public Class GridTL
    Inherits UserControl

    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Friend Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)

    Private Sub mnu_DoiPCVua_Click(sender As Object, e As System.EventArgs)
        Try
            Using frm As New frmChuyenDoiPC
            If frm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            If frm.cbxSetDefaultVua.Checked Then
                CurentHM.LoaiVuaDefault = frm.ToPC
            End If

            Dim srg As Range = Me.RangeSelected
            If frm.DoiPCVuaAllCV Then
                ' Height is LastRowIndex - 5 + 1, so a last row of 12 gives rows 5 through 12 (8
                ' rows).
                srg = New Range(5, 0, CurentHM.TLData.LastRowIndex - 5 + 1, 1)
            End If
            ' Skips empty MSCV and the 'Ñ' value; results are ordered by RowIndex.
            Dim krs = CurentHM.TLData.Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')AND(RowIndex>=" & srg.RowIndex & ")AND(RowIndex<=" & srg.BottomRowIndex & ")", "RowIndex")
            If krs Is Nothing Then Exit Sub
            If krs.Length = 0 Then Exit Sub
            For i = 0 To krs.Length - 1
                PCVuas.mPCVuas.ChuyenDoiPC_CongTac(krs(i), frm.ToPC, frm.LoaiVua)
            Next
            ' Cleared so that data is loaded again after the conversion.
            CurentHM.VL_CuocOto588_HasLoaded = False
            DanhDauSaiLechDG(False, 0)
            Draw() : DoRangeSelectionChanged()
            End Using
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.mnu_DoiPCVua_Click", "", Nothing)
        End Try
    End Sub

End Class
