Imports Xunit
Imports SpreadsheetGear
Imports System.Drawing

Public Class MireVelPrintTests
  Private Shared Function Sheet(ByVal Rows As Integer) As IWorksheet
    Dim ws As IWorksheet = Factory.GetWorkbook().Worksheets(0)
    For r As Integer = 0 To Rows - 1
      ws.Cells(r, 0).Value = r + 1
      ws.Cells(r, 1).Value = "Đào móng công trình " & r
      ws.Cells(r, 2).Value = 12.5 * r
    Next
    Return ws
  End Function

  ' No printer here: the page gets the printable area a printer without hard margins reports.
  Private Shared Function Paged(ByVal Rows As Integer) As MireVel.prSGWorkSheet
    Dim pr As New MireVel.prSGWorkSheet(Sheet(Rows))
    MireVel.mZendariaPrint.PrintSettings.PrintableArea = New RectangleF(0, 0, 827, 1169)
    Return pr
  End Function

  <Fact>
  Public Sub PagesBreakSplitsLongSheetsAndKeepsShortOnesOnOnePage()
    Assert.Equal(1, Paged(3).PagesBreak())
    Dim pages As Integer = Paged(300).PagesBreak()
    Assert.True(pages > 1)
    Assert.True(Paged(600).PagesBreak() > pages)
  End Sub

  <Fact>
  Public Sub PrintPreviewOpensOnASheet()
    Dim shown As MireVel.frmPrintPreview = Nothing
    Dim tm As New System.Windows.Forms.Timer With {.Interval = 300}
    AddHandler tm.Tick,
      Sub()
        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
          If TypeOf f Is MireVel.frmPrintPreview AndAlso f.Visible AndAlso f.Modal Then shown = f : f.Close() : Exit For
        Next
      End Sub
    tm.Start()
    Assert.True(MireVel.mZendariaPrint.ShowPreview(Sheet(120)))
    tm.Stop()
    Assert.NotNull(shown)
    Assert.True(shown.prPage.PageCount > 1)
  End Sub
End Class
