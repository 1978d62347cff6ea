Imports Xunit
Imports BrameNix.ConstDefinition

' The reader of the program's earlier project files (005 DCR.GetStandard_ETA): the works of each item of work.
Public Class EtaReaderTests
  <Fact>
  Public Sub EtaFileGivesItsWorksAndQuantities()
    Dim cells(23) As String
    For i As Integer = 0 To 23 : cells(i) = "" : Next
    cells(2) = "AB.11111" : cells(3) = "Đào đất" : cells(4) = "m3" : cells(12) = "12.5" : cells(13) = "1000"
    Dim hm As String = "Ten" & sp_iHMInfos & "Nhà A" & sp_oHMInfos & "_TLData.DataClass" & sp_iHMInfos &
      String.Join(sp_iDataRow, cells) & sp_oDataRow & "short" & sp_iDataRow & "row"
    Dim txt As String = "v" & sp_iDuAn & "ct" & sp_iCongTrinh & hm
    Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "eta" & Guid.NewGuid().ToString("N") & ".telraren")
    IO.File.WriteAllBytes(f, FenveVia.Compression.CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(txt), "k2"))
    Dim keep() As String = RenreDex.AppMain.DAPs
    Try
      RenreDex.AppMain.DAPs = {"k1", "k2"}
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
