Namespace Zendaria.ZendariaData
    Partial Friend Class cGiaiDoan
        ''' <summary>
        ''' Fills one of the item's price collections (VL_CuocOto, ...) from a freight sheet: for each
        ''' row that Filter selects, the material's key (AppMain.GetVTKey of the key columns) takes
        ''' "price&lt;&gt;row", the form the price sheets (GridGiaVL) read. The last column named is
        ''' the price column; its cells hold the value before sp_iCell.
        ''' </summary>
        Friend Sub SetGiaCollections(ByVal Gias As Hashtable, ByVal Data As DataTable, ByVal Filter As String, _
                                     ByVal ParamArray Cols() As String)
            If Gias Is Nothing Then Exit Sub
            Gias.Clear()
            If Data Is Nothing OrElse Cols Is Nothing OrElse Cols.Length < 2 Then Exit Sub
            Dim KeyCols(Cols.Length - 2) As String
            Array.Copy(Cols, KeyCols, Cols.Length - 1)
            Dim ValueCol As String = Cols(Cols.Length - 1)
            For Each dr As DataRow In Data.Select(Filter, "RowIndex")
                Dim Key As String = AppMain.GetVTKey(dr, KeyCols)
                If Gias.ContainsKey(Key) Then Continue For
                Dim Gia As Double = BrameNix.Converts.ToDbl(Split(BrameNix.Converts.ToStr(dr(ValueCol), ""), BrameNix.ConstDefinition.sp_iCell)(0), 0)
                Gias.Add(Key, Gia & "<>" & BrameNix.Converts.ToStr(dr("RowIndex"), ""))
            Next
        End Sub
    End Class
End Namespace
