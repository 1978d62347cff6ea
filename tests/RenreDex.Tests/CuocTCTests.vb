Imports Xunit
Imports BrameNix
Imports RenreDex.DMBocXepVanChuyenVL

Public Class CuocTCTests

    ' The loading and carrying norms of materials (PathData\DMBocXepVanChuyenVL.txt): one row per material
    ' group in the module's order (0 sand ... 15 cement ... 20 precast concrete), columns: label, loading,
    ' carry 10 m first, carry 10 m next, cart 10 m first, cart 10 m next.
    <Fact>
    Public Sub DMBocXepVanChuyenVL_NormsByMaterialAndUnit()
        Dim f As String = ZentaLio.PathData() & "DMBocXepVanChuyenVL.txt"
        Dim Saved As String = Nothing
        If IO.File.Exists(f) Then Saved = IO.File.ReadAllText(f)
        Try
            Dim Rows As New List(Of String)
            For i As Integer = 0 To 20
                Rows.Add("Nhóm " & i & vbTab & (i + 1) & vbTab & "0,5" & vbTab & (i + 0.25).ToString(Globalization.CultureInfo.InvariantCulture) & vbTab & "3" & vbTab & "4")
            Next
            ' Ten rows are too few to count as a table.
            IO.File.WriteAllLines(f, Rows.GetRange(0, 10).ToArray)
            Assert.False(mDMBocXepVanChuyenVL.Load())
            IO.File.WriteAllLines(f, Rows.ToArray)
            Assert.True(mDMBocXepVanChuyenVL.Load())
            ' Sand by m3: row 0 as it stands; a decimal comma reads as a point.
            Assert.Equal(1.0, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Bốc_Xếp, "", "Cát vàng", "m3"), 9)
            Assert.Equal(0.5, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Gánh_Vác_Bộ_10m_Khởi_điểm, "", "Cát vàng", "m3"), 9)
            ' Cement (row 15) priced per kg: the per-tonne norm times 0.001.
            Assert.Equal(15.25 * 0.001, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Gánh_Vác_Bộ_10m_Tiếp_theo, "", "Xi măng PC30", "kg"), 9)
            ' Roofing sheets (row 14) per m2: the per-100 m2 norm times 0.01.
            Assert.Equal(4 * 0.01, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Phương_Tiện_Thô_Sơ_10m_Tiếp_theo, "", "Tấm lợp fibro", "m2"), 9)
            ' Sand not in m3 and a material of no group have no norm.
            Assert.Equal(0.0, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Bốc_Xếp, "", "Cát vàng", "kg"), 9)
            Assert.Equal(0.0, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Bốc_Xếp, "", "Sơn chống gỉ", "kg"), 9)
        Finally
            If Saved Is Nothing Then IO.File.Delete(f) Else IO.File.WriteAllText(f, Saved)
        End Try
    End Sub

End Class
