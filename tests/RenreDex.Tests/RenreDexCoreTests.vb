Imports RenreDex.Zendaria.NhanCongs
Imports Xunit

Public Class RenreDexCoreTests

  <Fact>
  Public Sub ContainsNCFindsALabourEntryOnlyInItsGroupAndWithinThePriceTolerance()
    Dim ncs As New cNhanCongs
    ncs.NCs.Add(New RenreDex.Zendaria.NhanCongs.cNhanCong("N1337", "Nhân công 3,5/7", "công", 1000, 1200, 1, 1200, "Nhóm 1"))
    ncs.NCs.Add(New RenreDex.Zendaria.NhanCongs.cNhanCong("N1407", "Nhân công 4,0/7", "công", 2000, 2400, 1, 2400, "Nhóm 2"))
    Assert.True(ncs.ContainsNC(" n1337 ", "", "", GiaGoc:=1000.05, Nhom:="nhóm 1"))
    Assert.False(ncs.ContainsNC("N1337", "", "", Nhom:="Nhóm 2"))
    Assert.False(ncs.ContainsNC("N1407", "", "", GiaGoc:=2000.2))
    Assert.False(New cNhanCongs().ContainsNC("", "", ""))
  End Sub

  ' A machine's size in its name ("5 tấn", "10 tấn") moves its fuel class under TT01/2015: below 7.5 t to X1, below 25 t to X2.
  <Fact>
  Public Sub AMachinesTonnageInItsNameSetsItsFuelClass()
    Assert.Equal(";NLX1", RenreDex.Zendaria.Mays.mMays.AutoConvertNCTheoVanBan("TT012015", ";NLX3", "M1", "Ô tô tự đổ 5 tấn"))
    Assert.Equal(";NLX2", RenreDex.Zendaria.Mays.mMays.AutoConvertNCTheoVanBan("TT012015", ";NLX3", "M1", "Ô tô tự đổ 10 tấn"))
  End Sub

End Class
