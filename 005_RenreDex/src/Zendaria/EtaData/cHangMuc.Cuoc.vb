Namespace Zendaria.EtaData

    ''' <summary>
    ''' What the item keeps for its river, sea and manual-transport freight (written from the callers: cCuocSong,
    ''' ucCuocBien, cCuocBien_588, cCuocTC, cCuocTC_TT10, cCuocTC_TT12, FileCuoc588, FileCuocTT10, FileCuocTT12).
    ''' Values are held for the session; DataClass does not write them yet.
    ''' </summary>
    Partial Friend Class cHangMuc
        ''' <summary>The river method (mCuocSong.DSCachTinhCuocSong).</summary>
        Friend VL_CachTinhCuocSong As String = ""
        ''' <summary>Whether sea freight is added to material prices, and the sea template chosen ("Mẫu 1", "Mẫu 2").</summary>
        Friend VL_IsUseCuocBien As Boolean = False
        Friend VL_CuocBienCachTinh As String = ""
        ''' <summary>Per material key (and cells such as "H9LuongNC", "G6"): the 588 / TT10 / sea sheets' saved lines.</summary>
        Friend VL_CuocTC588 As New Hashtable
        Friend VL_CuocTCTT10 As New Hashtable
        Friend VL_CuocBien588 As New Hashtable
        ''' <summary>The road routes of the 588 and TT10 templates.</summary>
        Friend DataCuoc588 As New List(Of CuocUser)
        Friend DataCuocTT10 As New List(Of CuocUser)
        ''' <summary>Rates typed into the templates, by cell address.</summary>
        Friend DonGiaVanChuyen588 As New Hashtable
        Friend DonGiaVanChuyenTT10 As New Hashtable
        Friend GiaNhanCongLaiXeTT10 As New Hashtable
        Friend GiaNhienLieuLaiXeTT10 As New Hashtable
        ''' <summary>Addresses of the TT10 template's hidden columns.</summary>
        Friend HiddenColTT10 As New List(Of String)
    End Class

End Namespace
