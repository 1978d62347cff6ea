Imports Xunit

' Formulas of the quantities table between row numbers (B5) and row ids (B«id»), so that references follow their rows.
Public Class IDFormulaTests
  Private Shared Function Table() As DataTable
    Dim t As New DataTable
    t.Columns.Add("RowIndex", GetType(Integer))
    t.Columns.Add("RowID", GetType(Integer))
    t.PrimaryKey = {t.Columns("RowIndex")}
    For i As Integer = 0 To 2 : t.Rows.Add(i, 10 + i) : Next
    Return t
  End Function

  <Fact>
  Public Sub ReferencesFollowTheirRows()
    Dim t As DataTable = Table()
    Dim fml As String = RenreDex.IDFormula.mIDFormula.ConvertFormulaToIDFormula(t, "=B2*C3+SUM(D1:D3)")
    Assert.Equal("B«11»*C«12»+SUM(D«10»:D«12»)", fml)
    Assert.Equal("5+""A1""", RenreDex.IDFormula.mIDFormula.ConvertFormulaToIDFormula(t, "5+""A1"""))
    Assert.Equal("B2*C3+SUM(D1:D3)", RenreDex.IDFormula.mIDFormula.ConvertIDFormulaToFormula(t, fml))
    ' The rows of ids 11 and 12 change places: the formula now names their new rows.
    t.Rows(1)("RowIndex") = 99 : t.Rows(2)("RowIndex") = 1 : t.Rows(1)("RowIndex") = 2
    Assert.Equal("B3*C2+SUM(D1:D2)", RenreDex.IDFormula.mIDFormula.ConvertIDFormulaToFormula(t, fml))
    ' A reference to a row that is not in the table keeps its row number both ways.
    Assert.Equal("B2+E9", RenreDex.IDFormula.mIDFormula.ConvertIDFormulaToFormula(t, RenreDex.IDFormula.mIDFormula.ConvertFormulaToIDFormula(t, "B2+E9")))
  End Sub

  ' An id written with a leading zero names its row as the plain id does (the conversion never ended).
  <Fact>
  Public Sub AnIdWithALeadingZeroNamesItsRow()
    Dim t As DataTable = Table()
    Dim Conversion = Threading.Tasks.Task.Run(Function() RenreDex.IDFormula.mIDFormula.ConvertIDFormulaToFormula(t, "=B«011»*2"))
    Assert.True(Conversion.Wait(10000))
    Assert.Equal("B2*2", Conversion.Result)
  End Sub

End Class
