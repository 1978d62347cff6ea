Imports Xunit

Public Class cDMMayTests
  <Fact>
  Public Sub ParsedNormSortsEntriesAndFindsFuelByCode()
    Dim dm As New MivaTix.cDMMay("100;250;1;2;3;4///;M1;2;C;;;\\\;D;3;C;;;\\\;T7;1;C;NL;;")
    Assert.Equal(250, dm.SoCaTrenNam)
    Assert.Equal({";M1;2;C;;;"}, dm.ThoLais.ToArray())
    Assert.Equal(2, dm.NhienLieus.Count)
    ' Adding " d " fails and removing "t7" succeeds, so codes match regardless of case and outer
    ' spaces, and the output drops T7.
    Assert.False(dm.NhienLieus_Add(" d ", 5))
    Assert.False(dm.ThoLais_RemoveAt(-1))
    Assert.True(dm.NhienLieus_Remove("t7"))
    Assert.Equal("100;250;1;2;3;4///;M1;2;C;;;\\\;D;3;C;;;", dm.ToChuoiDinhMucMay())
  End Sub
End Class
