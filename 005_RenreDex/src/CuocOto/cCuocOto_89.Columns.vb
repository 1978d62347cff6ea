' Written for the build: the members of the 89 sheet that its parts use and no part declares. The column
' indexes follow the columns of DataClear / NewRowArr (State 0 ... MoreInfo 30; TongCuoc 24 = column "Y", as
' MakeNew's CotTongCuoc says); the settings PPNoiSuy and ThueVAT live in _Infos as in the other freight sheets.
Namespace CuocOto
    Partial Public Class cCuocOto_89
        Friend ColIndex_STT As Integer = 1
        Friend ColIndex_KLDonVi As Integer = 5
        Friend ColIndex_NguonMua As Integer = 8
        Friend ColIndex_CuLy As Integer = 12
        Friend ColIndex_TongCuLy As Integer = 13
        Friend ColIndex_CuocCoBan As Integer = 14
        Friend ColIndex_CuocSauThue As Integer = 15
        Friend ColIndex_CuocTruocThue As Integer = 16
        Friend ColIndex_GiaTB As Integer = 20
        Friend ColIndex_DMHaoHut As Integer = 21
        Friend ColIndex_TTHaoHut As Integer = 22
        Friend ColIndex_ChiPhiKhac As Integer = 23
        Friend DisableCellBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(214, 214, 214))
        Private CachTinhCuocOto As String = "Theo QĐ 89"
        Private Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False
        Private _BangCuoc As New RenreDex.Zendaria.EtaData.cNoiSuyCuoc89

        ''' <summary>Stored in _Infos; a text ending in "can_duoi" / "can_tren" (any case) selects that method, else TuyenTinh.</summary>
        Friend Property PPNoiSuy() As BrameNix.mEnums.PPNoiSuyEnum
            Get
                If _Infos Is Nothing OrElse Not _Infos.ContainsKey("PPNoiSuy") Then Return BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                Dim zVal As String = _Infos.Item("PPNoiSuy", "", True)
                If zVal.ToLower.EndsWith("can_duoi") Then Return BrameNix.mEnums.PPNoiSuyEnum.Can_Duoi
                If zVal.ToLower.EndsWith("can_tren") Then Return BrameNix.mEnums.PPNoiSuyEnum.Can_Tren
                Return BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
            End Get
            Set(ByVal value As BrameNix.mEnums.PPNoiSuyEnum)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("PPNoiSuy", "", True) = value.ToString
            End Set
        End Property

        ''' <summary>Reads 0 when _Infos or the entry is missing.</summary>
        Private Property ThueVAT() As Double
            Get
                If _Infos Is Nothing Then Return 0
                Return BrameNix.Converts.ToDbl(_Infos.Item("ThueVAT", 0, True), 0)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("ThueVAT", "", True) = value
            End Set
        End Property
    End Class
End Namespace
