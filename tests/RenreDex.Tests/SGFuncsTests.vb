Imports SpreadsheetGear
Imports Xunit

' The spreadsheet helpers of 003 (ZenriRen.SGFuncs), 011 (Zendaria.SG.mSGFuncs) and 008 (SG.mSGFuncs).
Public Class SGFuncsTests
    ''' <summary>
    ''' Tests SpreadsheetGear workbook helpers on workbooks built in memory or saved under the temp
    ''' path. Each test builds a source and, where needed, a destination, calls the helpers, then
    ''' reads cells back to check values, formula text, sheet names and row heights. When the
    ''' destination already holds a sheet of the same name, the copy is expected under that name
    ''' plus "(1)". NewDir gives each file-based test its own new folder.
    ''' </summary>
    Private Shared Function NewDir() As String
        Dim d = IO.Path.Combine(IO.Path.GetTempPath(), "sgf" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub WorkbookBytes_RoundTripKeepsFormulaAndReadsItWithCommaDecimals()
        ' The invariant culture writes the formula with a dot decimal; the read-back below expects
        ' a comma, so the restored workbook uses comma decimals.
        Dim wb = Factory.GetWorkbookSet(Globalization.CultureInfo.InvariantCulture).Workbooks.Add()
        wb.Worksheets(0).Cells("A1").Value = 4
        wb.Worksheets(0).Cells("A2").Formula = "=A1*2.5"
        Dim back = ZenriRen.SGFuncs.Workbook_From_Bytes(ZenriRen.SGFuncs.Workbook_To_Bytes(wb))
        Assert.Equal(10.0, back.Worksheets(0).Cells("A2").Value)
        Assert.Equal("=A1*2,5", back.Worksheets(0).Cells("A2").Formula)
        ' The byte round trip must leave no tmp.xls behind in the program's Data folder.
        Assert.False(IO.File.Exists(BrameNix.ZentaLio.PathData() & "tmp.xls"))
    End Sub

    <Fact>
    Public Sub CopySheet2WB_TakenNameGetsSuffixAndCrossSheetFormulaKeepsItsText()
        Dim src = Factory.GetWorkbook()
        Dim ws = src.Worksheets(0)
        ws.Name = "CT"
        src.Worksheets.Add().Name = "TH"
        src.Worksheets("TH").Cells("A1").Value = 7
        ws.Cells("A1").Value = 5
        ws.Cells("B1").Formula = "=TH!A1*2"
        Dim dst As IWorkbook = Factory.GetWorkbook()
        dst.Worksheets(0).Name = "CT"
        dst.Worksheets.Add().Name = "TH"
        dst.Worksheets("TH").Cells("A1").Value = 100
        ' The destination already has "CT", so with False the copy is expected as "CT(1)".
        Assert.True(ZenriRen.SGFuncs.CopySheet2WB(ws, "CT", dst, False))
        Dim c = dst.Worksheets("CT(1)")
        Assert.Equal(5.0, c.Cells("A1").Value)
        ' 200 is the destination's TH!A1 (100) times 2. The source's 7 would give 14, so the
        ' formula keeps its text and now reads the destination's TH sheet.
        Assert.Equal(200.0, c.Cells("B1").Value)
    End Sub

    <Fact>
    Public Sub AppendSheet2WB_ALaterBlockGetsItsCrossSheetFormulasAndRowHeightsOnItsOwnRows()
        Dim src = Factory.GetWorkbook()
        Dim ws = src.Worksheets(0)
        ws.Name = "Tổng hợp VT"
        src.Worksheets.Add().Name = "TH"
        ws.Cells("A1").Value = "Vật liệu"
        ws.Cells("B2").Formula = "=TH!A1*2"
        ws.Cells("A2").RowHeight = 30
        ws.Cells("A3").Value = "Cộng"
        Dim dst As IWorkbook = Factory.GetWorkbook()
        dst.Worksheets(0).Name = "TH"
        dst.Worksheets("TH").Cells("A1").Value = 100
        ' Both calls get this same variable. The check reads row 4, not the block's original row
        ' 2, so the later block sits lower with its formula and row height.
        Dim rowIndex = 1
        Assert.True(ZenriRen.SGFuncs.AppendSheet2WB(0, ws, "Tổng hợp VT", dst, rowIndex))
        Assert.True(ZenriRen.SGFuncs.AppendSheet2WB(1, ws, "Tổng hợp VT", dst, rowIndex))
        Dim t = dst.Worksheets("Tổng hợp VT")
        Assert.Equal("=TH!A1*2", t.Cells("B4").Formula)
        Assert.Equal(30.0, t.Cells("A4").RowHeight)
    End Sub

    <Fact>
    Public Sub CopySheet_FileToFileReplacesOrSuffixesAndSaves()
        Dim d = NewDir()
        Dim srcFile = IO.Path.Combine(d, "src.xlsx"), dstFile = IO.Path.Combine(d, "dst.xlsx")
        Dim src = Factory.GetWorkbook()
        src.Worksheets(0).Name = "DG"
        src.Worksheets(0).Cells("A1").Value = 2
        src.Worksheets(0).Cells("A2").Value = 3
        src.Worksheets(0).Cells("A3").Formula = "=A1*A2"
        src.SaveAs(srcFile, FileFormat.OpenXMLWorkbook)
        Dim dst = Factory.GetWorkbook()
        dst.Worksheets(0).Name = "DG"
        dst.Worksheets(0).Cells("A1").Value = "old"
        dst.SaveAs(dstFile, FileFormat.OpenXMLWorkbook)

        ' The first call puts the source's "DG" over the old one (A1 becomes 2, not "old"). The
        ' second, with False, adds "DG(1)".
        Assert.True(Global.Zendaria.SG.mSGFuncs.CopySheet("DG", srcFile, dstFile))
        Assert.True(Global.Zendaria.SG.mSGFuncs.CopySheet("DG", srcFile, dstFile, False))
        ' A missing sheet returns False and adds nothing, so the count stays 2.
        Assert.False(Global.Zendaria.SG.mSGFuncs.CopySheet("Missing", srcFile, dstFile))

        Dim back = Factory.GetWorkbook(dstFile)
        Assert.Equal(2, back.Worksheets.Count)
        Assert.Equal(2.0, back.Worksheets("DG").Cells("A1").Value)
        Assert.Equal(6.0, back.Worksheets("DG(1)").Cells("A3").Value)
        Assert.Equal("=A1*A2", back.Worksheets("DG(1)").Cells("A3").Formula)
    End Sub

    <Fact>
    Public Sub GetLastRow_FindsLastFilledRowOfTheGivenColumns()
        Dim ws = Factory.GetWorkbook().Worksheets(0)
        ws.Cells("C10").Value = "x"
        ws.Cells("H15").Value = 1
        ws.Cells("Z40").Value = "not looked at"
        ' Only C, D and H from row 4 on are searched. H15 gives 0-based row 14, and Z40 is
        ' ignored.
        Assert.Equal(14L, DalleRa.ExcelIO.SG.mSGFuncs.GetLastRow(ws, 4, "C", "D", "H"))
        ' Blank and "0" column names add nothing, so C10 gives 9. A Nothing sheet gives -1.
        Assert.Equal(9L, DalleRa.ExcelIO.SG.mSGFuncs.GetLastRow(ws, 4, "C", "", "0"))
        Assert.Equal(-1L, DalleRa.ExcelIO.SG.mSGFuncs.GetLastRow(Nothing, 4))
    End Sub
End Class
