Namespace CuocOto
    ''' <summary>
    ''' The freight class and the loading and loss norms of a material by its name. The rules are
    ''' those of CuocSong.mCuocSong (written for the Cao Bằng road freight); this part hands on to
    ''' them.
    ''' </summary>
    Partial Friend Module mCuocOto

        Friend Function AutoDetectBacHang(ByVal TenVT As String) As String
            Return CuocSong.mCuocSong.AutoDetectBacHang(TenVT)
        End Function

        ''' <summary>
        ''' The group of a rate table that holds the material's freight class ("Bậc n"): the first
        ''' group whose name ends in that class number, else the first group.
        ''' </summary>
        Friend Function AutoDetectNhomHang(ByVal TenVT As String, ByVal NhomHangs As IEnumerable(Of String)) As String
            If NhomHangs Is Nothing Then Return ""
            Dim Bac As String = AutoDetectBacHang(TenVT).Replace("Bậc", "").Trim
            Dim First As String = ""
            For Each Nhom As String In NhomHangs
                If First = "" Then First = Nhom
                If Bac <> "" AndAlso Nhom.Trim.EndsWith(Bac) Then Return Nhom
            Next
            Return First
        End Function

        Friend Function AutoDetect_DMBocXep_CaoBang(ByVal TenVT As String, ByVal DVTinh As String) As Double
            Return CuocSong.mCuocSong.AutoDetect_DMBocXep_CaoBang(TenVT, DVTinh)
        End Function

        Friend Function AutoDetect_DMhaoHut_CaoBang(ByVal TenVT As String, ByVal DVTinh As String) As String
            Return CuocSong.mCuocSong.AutoDetect_DMhaoHut_CaoBang(TenVT, DVTinh)
        End Function

        ''' <summary>
        ''' The Cao Bằng Thêm sheet weighs every material in tonnes (TyTrong), so its norms are
        ''' those per tonne.
        ''' </summary>
        Friend Function AutoDetect_DMBocXep_CaoBangThem(ByVal TenVT As String) As Double
            Return AutoDetect_DMBocXep_CaoBang(TenVT, "tấn")
        End Function

        Friend Function AutoDetect_DMhaoHut_CaoBangThem(ByVal TenVT As String) As String
            Return AutoDetect_DMhaoHut_CaoBang(TenVT, "tấn")
        End Function

    End Module
End Namespace
