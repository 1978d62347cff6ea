Imports Xunit
Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.WelroVan

' The reader of the program's earlier project files (005 DCR.GetStandard_ETA): the works of each item of work.
Public Class EtaReaderTests
  <Fact>
  Public Sub EtaFileGivesItsWorksAndQuantities()
    ' A project as the program writes it (cDuAn.SaveAs), under the name the open-another-file menu reads it by.
    Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "eta" & Guid.NewGuid().ToString("N") & ".telraren")
    Dim da As New cDuAn
    da.CongTrinh.HangMucs(0).TenHM = "Nhà A"
    da.CongTrinh.HangMucs(0).TLData = New cTLData(0)
    Dim rows() As DataRow = da.CongTrinh.HangMucs(0).TLData.RowAdd(-1, 1)
    rows(0)("MSCV") = "AB.11111" : rows(0)("TenCV") = "Đào đất" : rows(0)("DVTinh") = "m3" : rows(0)("KL") = "12.5" : rows(0)("DGVL") = "1000"
    Assert.True(da.SaveAs(f))
    Dim keep() As String = RenreDex.AppMain.DAPs
    Try
      Dim b() As Byte = FenveVia.Compression.CompressFuns.DecompressByte(RenreDex.DCR.GetStandard_ETA(f), FenveVia.Paende.PAEnde.GS(""))
      Dim r = Split(System.Text.Encoding.UTF8.GetString(b), sp_oDataRow).Select(Function(x) Split(x, sp_iDataRow)).ToArray()
      ' An empty first piece, the item's heading, its works, the item's total.
      Assert.Equal(4, r.Length)
      Assert.Equal({"HM", "Nhà A"}, r(1).Take(2).ToArray())
      Assert.Equal({"AB.11111", "Đào đất", "m3", "", "", "", "", "", "12.5", "1000", "0", "0", "0", "1", "1", "1"}, r(2))
      Assert.Equal("THM", r(3)(0))
      ' No key of the file's program known: nothing is read.
      RenreDex.AppMain.DAPs = {}
      Assert.Null(RenreDex.DCR.GetStandard_ETA(f))
    Finally
      RenreDex.AppMain.DAPs = keep
      IO.File.Delete(f)
    End Try
  End Sub
End Class
