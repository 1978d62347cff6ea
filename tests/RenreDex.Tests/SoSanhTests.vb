Imports Xunit

' The settlement export's check of each section's unit price total in the workbook against the program's
' (005 ExportExcel_QT.mSoSanhKQua.SoSanhKQ). It runs on a thread with a timeout: a flagged difference shows a dialog.
Public Class SoSanhTests
  <Fact>
  Public Sub DifferenceUnderOneAndSectionsBeyondTheProjectAreNotFlagged()
    If RenreDex.AppMain.MyCT Is Nothing Then RenreDex.AppMain.DA.CreateDefault()
    Dim n As Integer = RenreDex.AppMain.MyCT.HangMucs.Count
    Dim wb As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbookSet(New Globalization.CultureInfo("en-US")).Workbooks.Add()
    Dim t As Hashtable = RenreDex.ExportExcel_QT.mSoSanhKQua.SUM_DGTH
    t.Clear()
    t("InExcel_0") = "1000.4;9;30" : t("InSoft_0") = "1000"
    t("InExcel_" & n) = "5;9;30" : t("InSoft_" & n) = "900" ' no such section: not compared
    Dim result As Boolean = False
    Dim th As New Threading.Thread(Sub() result = RenreDex.ExportExcel_QT.mSoSanhKQua.SoSanhKQ(wb))
    th.IsBackground = True
    th.Start()
    Dim done As Boolean = th.Join(20000)
    t.Clear()
    Assert.True(done, "a difference was flagged (dialog shown)")
    Assert.True(result)
  End Sub
End Class
