Imports Xunit

' The quantities sheets of 005 (GridTLQT, the review sheet GridTLThamTra): out of the test build until the
' program's files compile (the sheets wait on AppMain and the data model, see NAMES-gridtl.md).
Public Class QuantitiesSheetTests

  <Fact>
  Public Sub InsertedRowsPushTheRowsBelowDownAndRemovedRowsCloseTheGap()
    Dim g As New RenreDex.GridTLThamTra
    For i As Integer = 0 To 7
      g.RowAdd()
    Next
    g(5)("MSCV") = "AB.11312"
    g(6)("MSCV") = "AF.11111"
    g.RowAdd(6, 2)
    Assert.Equal(10, g.RowCount)
    Assert.Equal("AB.11312", g(5)("MSCV"))
    Assert.Equal("", g(6)("MSCV"))
    Assert.Equal("AF.11111", g(8)("MSCV"))
    g.RowRemove(6, 2)
    Assert.Equal(8, g.RowCount)
    Assert.Equal("AF.11111", g(6)("MSCV"))
    Assert.Equal(7, g.LastRowIndex)
  End Sub

End Class
