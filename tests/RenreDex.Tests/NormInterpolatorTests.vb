Imports Xunit

Public Class NormInterpolatorTests
  <Fact>
  Public Sub RatesAreInterpolatedOnTheAmountEachTableTakes()
    Dim ws As SpreadsheetGear.IWorksheet = SpreadsheetGear.Factory.GetWorkbook().Worksheets(0)
    ws.Cells(4, 2).Value = "Gxd" : ws.Cells(4, 6).Value = 150000000000.0
    ws.Cells(5, 2).Value = "Gtb" : ws.Cells(5, 6).Value = 50000000000.0
    ws.Cells(6, 9).Value = "Gqlda"
    ws.Cells(7, 9).Value = "Ggstcxd"
    ws.Cells(8, 9).Value = "Ggsldtb"
    GalvoZa.aShare.LoaiCTText = "Giao thông"
    Try
      GalvoZa.aShare.Fill_HeSoNoiSuy(ws)
    Finally
      GalvoZa.aShare.LoaiCTText = ""
    End Try
    Assert.Equal(0.01607, CDbl(ws.Cells(6, 3).Value), 8) ' project management on Gxd + Gtb = 200 bn
    Assert.Equal(0.01493, CDbl(ws.Cells(7, 3).Value), 8) ' site supervision on Gxd = 150 bn, between 100 and 200
    Assert.Equal(0.00486, CDbl(ws.Cells(8, 3).Value), 8) ' equipment supervision on Gtb = 50 bn
  End Sub
End Class
