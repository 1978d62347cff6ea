Imports Xunit
Imports BrameNix
Imports SpreadsheetGear

' The estimate export's short unit price summary (005 ExportExcel_QT mExport_DGTH.Write_DGTH_RutGon).
Public Class WritersTests

    ' Each row of "ĐGTH" comes over as links; a plain-layout row takes its price/amount from G/H, a row of the
    ' wide layout (materials, labour, machines apart) from K/P.
    <Fact>
    Public Sub DGTHRutGon_LinksPriceAndAmountByLayout()
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "Writers_DGTHRutGon.xlsx")
        Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
        v.ActiveWorkbook = Factory.GetWorkbookSet(ZentaLio.GetCultureInfos).Workbooks.Add()
        Dim src As IWorksheet = v.ActiveWorkbook.Worksheets.Add()
        src.Name = "ĐGTH"
        src.Cells("B6").Value = "1" : src.Cells("C6").Value = "AB.111" : src.Cells("D6").Value = "Đào đất" : src.Cells("E6").Value = "m3"
        src.Cells("F6").Value = 2 : src.Cells("G6").Value = 100 : src.Cells("H6").Formula = "=F6*G6"
        src.Cells("B7").Value = "2" : src.Cells("C7").Value = "AF.222" : src.Cells("D7").Value = "Bê tông" : src.Cells("E7").Value = "m3"
        src.Cells("F7").Value = 3 : src.Cells("G7").Value = 100 : src.Cells("H7").Value = 200 : src.Cells("K7").Formula = "=G7+H7" : src.Cells("P7").Formula = "=F7*K7"
        Assert.True(RenreDex.ExportExcel_QT.mExport_DGTH.Write_DGTH_RutGon(v))
        v.ActiveWorkbook.SaveAs(f, FileFormat.OpenXMLWorkbook)
        Dim ws As IWorksheet = Factory.GetWorkbook(f, ZentaLio.GetCultureInfos).Worksheets("ĐGTH rút gọn")
        Assert.Equal("AB.111", CStr(ws.Cells("B6").Value))
        Assert.Equal(200.0, Converts.ToDbl(ws.Cells("G6").Value, 0))
        Assert.Equal(300.0, Converts.ToDbl(ws.Cells("F7").Value, 0))
        Assert.Equal(900.0, Converts.ToDbl(ws.Cells("G7").Value, 0))
        Assert.True(ws.Cells("C5").Value Is Nothing OrElse CStr(ws.Cells("C5").Value) = "")
    End Sub
End Class
