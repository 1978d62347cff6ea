Imports Xunit
Imports Telraren.TinhGiaNC

Public Class TinhGiaNCTests
  <Fact>
  Public Sub LabourWageIsBaseTimesMinimumWageRatioPlusRegionalAllowance()
    Dim ci As New Globalization.CultureInfo("en-US")
    ci.TextInfo.ListSeparator = ";" ' as the program opens its workbooks: the formulas are written with ";"
    Dim ws As SpreadsheetGear.IWorksheet = SpreadsheetGear.Factory.GetWorkbookSet(ci).Workbooks.Add().Worksheets(0)
    ' One labour row in group XL; its coefficient 2.16 is the one the wage formula below
    ' multiplies by 1.26.
    Dim xl As New List(Of Telraren.TinhGiaNC.cNhanCong) From {New Telraren.TinhGiaNC.cNhanCong("N1307", "Nhân công 3,5/7", "công", 2.16, "XL")}
    Dim infos As New MiraLio.EtaData.StringHash("")
    Dim prices As New Hashtable
    ' Every first-chance exception in the process, caught or not, is appended to a file, so an
    ' error that _FillData handles itself still leaves a trace.
    AddHandler AppDomain.CurrentDomain.FirstChanceException, Sub(o, e) IO.File.AppendAllText("/tmp/fce.txt", e.Exception.ToString() & vbLf)
    Assert.True(TinhGiaNC_NhanHeSo.mTinhGiaNC_NhanHeSo._FillData(ws, 1, xl, Nothing, infos, prices))
    ' 730000*(0.4+2.16*1.26)/26 = 87645; 1550000/730000 = 2.123; 1550000*0.3/26 = 17885; 87645*2.123+17885 = 203955
    Assert.Equal(203955.0, CDbl(ws.Cells("N11").Value))
    ' The price table's key joins group, code, name and unit with the sp_iDataRow separator.
    Dim key As String = "XL" & BrameNix.ConstDefinition.sp_iDataRow & "N1307" & BrameNix.ConstDefinition.sp_iDataRow &
                        "Nhân công 3,5/7" & BrameNix.ConstDefinition.sp_iDataRow & "công"
    ' The stored value is the rounded wage, then the cell that holds it, joined by ";".
    Assert.Equal("203955;N11", prices(key))
  End Sub
End Class
