' Declares the enumerations of the NoiSuy namespace. They hold no logic. Each member's integer
' value comes from its position in the declaration, so inserting or reordering members changes the
' value of every later member.
Namespace NoiSuy
    ''' <summary>
    ''' Public, unlike the other enumerations, so code outside the assembly can see it. With no
    ''' explicit values, Cap1 is 0 and CapDB is 4.
    ''' </summary>
    Public Enum CapCongTrinhEnum
        Cap1
        Cap2
        Cap3
        Cap4
        CapDB
    End Enum

    Friend Enum LoaiThietKeEnum
        TK_1Buoc
        TK_2Buoc
        TK_3Buoc
    End Enum


    Friend Enum LoaiCongTrinhEnum
        DanDung
        CongNghiep
        GiaoThong
        NongNghiep
        HaTang
    End Enum


    Friend Enum LoaiDinhMucCPEnums
        ''' <summary>
        ''' The first member is pinned to 0 and each later member is one more than the one before.
        ''' So Bang25_QuyDoiVonDauTuXD is 24, BangTT210_ThamDinhThietKe is 25 and Other is 34.
        ''' </summary>
        Bang01_QuanLyDuAn = 0
        Bang02_LapBCNghienCuuTienKhaThi
        Bang03_LapBCNghienCuuKhaThi
        Bang04_LapBCKinhTeKyThuat
        Bang05_DanDung_3Buoc_ThietKeKyThuat
        Bang06_DanDung_2Buoc_ThietKeBanVeThiCong
        Bang07_CongNghiep_3Buoc_ThietKeKyThuat
        Bang08_CongNghiep_2Buoc_ThietKeBanVeThiCong
        Bang09_GiaoThong_3Buoc_ThietKeKyThuat
        Bang10_GiaoThong_2Buoc_ThietKeBanVeThiCong
        Bang11_NongNghiep_3Buoc_ThietKeKyThuat
        Bang12_NongNghiep_2Buoc_ThietKeBanVeThiCong
        Bang13_HaTang_3Buoc_ThietKeKyThuat
        Bang14_HaTang_2Buoc_ThietKeBanVeThiCong
        Bang15_ThamTraBCNghienCuuTienKhaThi
        Bang16_ThamTraBCNghienCuuKhaThi
        Bang17_ThamTraThietKeXD
        Bang18_ThamTraDuToanXD
        Bang19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan
        Bang20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD
        Bang21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB
        Bang22_GiamSatThiCongXD
        Bang23_GiamSatLapDatThietBi
        Bang24_GiamSatCongTacKhaoSatXD
        Bang25_QuyDoiVonDauTuXD

        BangTT210_ThamDinhThietKe
        BangTT210_ThamDinhDuToanXD
        BangTT210_ThamDinhThietKe_MoiDVNgoai
        BangTT210_ThamDinhDuToanXD_MoiDVNgoai
        BangTT1762011_ThamDinhDuAnDTXD
        BangTT2092016_ThamDinhDuAnDTXD
        BangTT092016_ThamTraPheDuyetQT
        BangTT092016_KiemToanDocLap

        BangTT2182010_ThamDinhBCTacDongMoiTruong
        Other
    End Enum

End Namespace
