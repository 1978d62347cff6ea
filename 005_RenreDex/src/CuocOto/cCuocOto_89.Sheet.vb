' The sheet's part of the shared grid cCuocOtoSheet: the event the grid raises for it.
Namespace CuocOto
    Partial Public Class cCuocOto_89
        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub
    End Class
End Namespace
