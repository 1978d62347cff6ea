Imports Xunit

' The TT15/2019 price tables (005 TT152019CM, TT152019NC) read through the program's own entry, mGiaTBIO.OpenFromFile,
' from a packed workbook file as the price-list download gives it (.gcmx / .gncx).
Public Class TT152019Tests
  Friend Shared Function PackedFile(ext As String, rows As Object()()) As String
    Dim ci As New Globalization.CultureInfo("en-US")
    ci.TextInfo.ListSeparator = ";"
    Dim wb As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbookSet(ci).Workbooks.Add()
    For r As Integer = 0 To rows.Length - 1
      For c As Integer = 0 To rows(r).Length - 1
        If rows(r)(c) IsNot Nothing Then wb.Worksheets(0).Cells(r, c).Value = rows(r)(c)
      Next
    Next
    Dim xlsx As String = IO.Path.GetTempFileName() & ".xlsx"
    wb.SaveAs(xlsx, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
    Dim file As String = IO.Path.ChangeExtension(xlsx, ext)
    IO.File.WriteAllBytes(file, FenveVia.Compression.CompressFuns.CompressByte(IO.File.ReadAllBytes(xlsx), FenveVia.DbContextObject.DbInfopass))
    Return file
  End Function

  <Fact>
  Public Sub ShiftAndLabourTablesGiveRoundedPricesByTrimmedUpperCode()
    If RenreDex.AppMain.MyCT Is Nothing Then RenreDex.AppMain.DA.CreateDefault()
    Dim keys As String = "", cancelled As Boolean = True
    ' Shift rates: code in column C, price in F; the first of two equal codes wins, a row without code is skipped.
    Dim cm As Hashtable = RenreDex.GiaTBIO.mGiaTBIO.OpenFromFile(PackedFile(".gcmx", {
      New Object() {"STT", "", "Mã", "Tên", "ĐV", "Giá"},
      New Object() {1.0, "", " m101.0001 ", "Máy đào", "ca", 1234.6},
      New Object() {2.0, "", "", "Trống", "ca", 99.0},
      New Object() {3.0, "", "M101.0001", "Máy đào", "ca", 5000.0}}), keys, cancelled)
    Assert.Equal("MSVT", keys)
    Assert.False(cancelled)
    Assert.Equal(1, cm.Count)
    Assert.Equal(1235.0, CDbl(cm("M101.0001")))
    ' Labour: code in column A, price in F (D and E are not read).
    Dim nc As Hashtable = RenreDex.GiaTBIO.mGiaTBIO.OpenFromFile(PackedFile(".gncx", {
      New Object() {"Mã", "Tên", "ĐV", "x", "y", "Giá"},
      New Object() {"n1307", "Nhân công 3,5/7", "công", 7.0, 8.0, 250000.4}}), keys, cancelled)
    Assert.Equal(250000.0, CDbl(nc("N1307")))
  End Sub
End Class
