Imports Xunit

Public Class DGTHTests
  <Fact>
  Public Sub DGTHSheetGivesItemSectionsRowsAndTotals()
    Dim wb As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook()
    ' The C formulas below point at this sheet, so it has to carry exactly this name for them to
    ' resolve.
    wb.Worksheets(0).Name = "Tiên lượng"
    Dim ws As SpreadsheetGear.IWorksheet = wb.Worksheets.Add()
    ws.Name = "ĐGTH"
    ws.Cells("A5").Value = "HẠNG MỤC: Nhà A"
    ws.Cells("C6").Formula = "='Tiên lượng'!C12" : ws.Cells("G6").Formula = "=E6*F6"
    ws.Cells("A8").Value = "HẠNG MỤC: Nhà B"
    ws.Cells("C9").Formula = "='Tiên lượng'!C20" : ws.Cells("G9").Formula = "=E9*F9"
    ' Each "HẠNG MỤC:" heading becomes "HM¥" plus the item's name. Each work gives the source row
    ' from its C formula, less one (C12 gives 11, C20 gives 19), followed by its G formula as
    ' text. Each section closes with "THM¥TỔNG CỘNG".
    Assert.Equal({"HM¥Nhà A", "11¥=E6*F6", "THM¥TỔNG CỘNG", "HM¥Nhà B", "19¥=E9*F9", "THM¥TỔNG CỘNG"},
                 RensaRix.TT862011.Sheets.DGTH.mshDGTH.ListForPL03a(wb).ToArray())
  End Sub
End Class
