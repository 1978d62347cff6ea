Imports Xunit
Imports BrameNix
Imports RenreDex.Zendaria.EtaData

Public Class CuocOtoTests

    ' A rate table of the shape the .CVC files hold: distance (km) against rates per road class.
    Private Shared Function Bang() As cNoiSuyCuoc89
        Dim b As New cNoiSuyCuoc89
        b.RowAdd("", 1, 10000, 12000, 0, 0, 0, 0, "", 0)
        b.RowAdd("", 2, 6000, 7000, 0, 0, 0, 0, "", 1)
        b.RowAdd("", 4, 4000, 5000, 0, 0, 0, 0, "", 2)
        Return b
    End Function

    <Fact>
    Public Sub NoiSuyCuoc89_BetweenTableDistances()
        Dim b = Bang()
        ' 3 km lies between the 2 km and 4 km rows.
        Assert.Equal(5000.0, b.NoiSuy(3, "DuongLoai1", mEnums.PPNoiSuyEnum.TuyenTinh), 6)
        Assert.Equal(6000.0, b.NoiSuy(3, "DuongLoai1", mEnums.PPNoiSuyEnum.Can_Duoi), 6)
        Assert.Equal(5000.0, b.NoiSuy(3, "DuongLoai2", mEnums.PPNoiSuyEnum.Can_Tren), 6)
        ' Beyond the table the last row holds; below it the first; no distance, no rate.
        Assert.Equal(4000.0, b.NoiSuy(9, "DuongLoai1", mEnums.PPNoiSuyEnum.TuyenTinh), 6)
        Assert.Equal(10000.0, b.NoiSuy(0.5, "DuongLoai1", mEnums.PPNoiSuyEnum.TuyenTinh), 6)
        Assert.Equal(0.0, b.NoiSuy(0, "DuongLoai1", mEnums.PPNoiSuyEnum.Can_Duoi), 6)
    End Sub

    <Fact>
    Public Sub NoiSuyCuoc89_RateTableFileRoundTrip()
        Dim f As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "cuoc89_test.CVC")
        Dim b = Bang()
        b.Name = "Thử"
        b.BacHangAdd("Bậc 2", 1.1, "", "", "")
        Assert.True(b.Save(f))
        Dim r As New cNoiSuyCuoc89
        Assert.True(r.Load(f))
        Assert.Equal("Thử", r.Name)
        Assert.True(r.BacHang.ContainsKey("Bậc 2"))
        Assert.Equal(5000.0, r.NoiSuy(3, "DuongLoai1", mEnums.PPNoiSuyEnum.TuyenTinh), 6)
        System.IO.File.Delete(f)
    End Sub

    ' Upper bound: a distance that is a table's own distance takes that row's rate (2 km: 6000), not the next row's.
    <Fact>
    Public Sub NoiSuyCuoc89_UpperBoundAtATableDistanceTakesThatRow()
        Assert.Equal(6000.0, Bang().NoiSuy(2, "DuongLoai1", mEnums.PPNoiSuyEnum.Can_Tren), 6)
    End Sub

End Class
