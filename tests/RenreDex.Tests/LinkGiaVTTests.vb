Imports SpreadsheetGear
Imports Xunit

' Form1's tool "Link giá VL từ bảng THVL sang Chiết tính, PTVT" (RenreDex.xlsTools.mLinkGiaVTFromTHVT).
Public Class LinkGiaVTTests

    ' A material line of "Chiết tính" and of "PTVT" gets its price from the THVL row of the same name and unit;
    ' a labour line (no THVL row) keeps its value.
    <Fact>
    Public Sub LinksMaterialLinesToTheirTHVLRowByNameAndUnit()
        Dim d = IO.Path.Combine(IO.Path.GetTempPath(), "lgv" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        Dim f = IO.Path.Combine(d, "x.xlsx")
        Dim wb = Factory.GetWorkbook()
        Dim th = wb.Worksheets(0) : th.Name = "THVL"
        th.Cells("A6").Value = "VT" : th.Cells("E6").Value = "Xi măng PC30" : th.Cells("F6").Value = "kg" : th.Cells("X6").Value = 1500
        Dim ct = wb.Worksheets.Add() : ct.Name = "Chiết tính"
        ct.Cells("E4").Value = " - Xi măng PC30" : ct.Cells("F4").Value = "kg" : ct.Cells("H4").Value = 1200
        ct.Cells("E5").Value = " - Nhân công 3/7" : ct.Cells("F5").Value = "công" : ct.Cells("H5").Value = 200
        Dim pt = wb.Worksheets.Add() : pt.Name = "PTVT"
        pt.Cells("D3").Value = " - Xi măng PC30" : pt.Cells("E3").Value = "KG" : pt.Cells("P3").Value = 1200
        wb.SaveAs(f, FileFormat.OpenXMLWorkbook)

        Assert.True(RenreDex.xlsTools.mLinkGiaVTFromTHVT.LinkGiaVTFromTHVT(f))
        Dim back = Factory.GetWorkbook(f)
        Assert.Equal("='THVL'!X6", back.Worksheets("Chiết tính").Cells("H4").Formula)
        Assert.Equal(1500.0, back.Worksheets("Chiết tính").Cells("H4").Value)
        Assert.Equal(200.0, back.Worksheets("Chiết tính").Cells("H5").Value)
        Assert.Equal("='THVL'!X6", back.Worksheets("PTVT").Cells("P3").Formula)
    End Sub
End Class
