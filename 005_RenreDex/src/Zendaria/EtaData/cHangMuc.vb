Imports BrameNix.ConstDefinition
Imports MiraLio.EtaData
Imports RenreDex.Zendaria.ZendariaData
Imports Newtonsoft.Json

Namespace Zendaria.EtaData

    ''' <summary>
    ''' An item of work of the works (cCongTrinh.HangMucs). It holds what a settlement stage (cGiaiDoan) holds:
    ''' quantities (TLData), prices, labour and machine settings, summaries, all written by DataClass and read
    ''' back by New(HMStr) in the same layout; and the transport-cost data of the TT10/2020 and 588 sheets, which
    ''' DataClass appends as entries named "cHangMuc.*" (tables as StringHash, road lists and the TT 10/TT 12 manual
    ''' lines as JSON).
    ''' </summary>
    <Serializable()> Friend Class cHangMuc
        Inherits cGiaiDoan

        ' Transport costs by TT10 (road lists, cell values of the sheet, hidden columns, prices of the sheet cells).
        Friend DataCuocTT10 As New List(Of CuocUser)
        Friend VL_CuocTCTT10 As New Hashtable
        Friend HiddenColTT10 As New List(Of String)
        Friend GiaNhienLieuLaiXeTT10 As New Hashtable
        Friend GiaNhanCongLaiXeTT10 As New Hashtable
        Friend DonGiaVanChuyenTT10 As New Hashtable
        ' Transport costs by 588 (road lists, sea and manual transport cells, prices of the sheet cells).
        Friend DataCuoc588 As New List(Of CuocUser)
        Friend VL_CuocTC588 As New Hashtable
        Friend VL_CuocBien588 As New Hashtable
        Friend DonGiaVanChuyen588 As New Hashtable
        Friend VL_IsUseCuocBien As Boolean = False
        Friend VL_CuocBienCachTinh As String = ""
        Friend VL_CachTinhCuocSong As String = ""
        ' Base labour prices by code, and machine base prices by name, of the price sheets.
        Friend NhanCongGiaGocs As New Hashtable
        Friend NguyenGiaMay As New Hashtable

        Private Shared ReadOnly TableNames() As String = {"GiaNhienLieuLaiXeTT10", "GiaNhanCongLaiXeTT10", "DonGiaVanChuyenTT10",
            "VL_CuocTC588", "VL_CuocBien588", "DonGiaVanChuyen588", "NhanCongGiaGocs", "NguyenGiaMay"}

        Friend Sub New(Optional ByVal HMStr As String = "")
            MyBase.New(HMStr)
            For Each entry As String In Split(HMStr, sp_oHMInfos)
                Dim s() As String = Split(entry, sp_iHMInfos)
                If s.Length < 2 OrElse Not s(0).StartsWith("cHangMuc.") Then Continue For
                Dim name As String = s(0).Substring(9)
                Select Case name
                    Case "DataCuocTT10"
                        DataCuocTT10 = JsonConvert.DeserializeObject(Of List(Of CuocUser))(s(1))
                    Case "DataCuoc588"
                        DataCuoc588 = JsonConvert.DeserializeObject(Of List(Of CuocUser))(s(1))
                    Case "VL_CuocTCTT10"
                        ' The TT 10/TT 12 manual lines (CuocTC588 by the material's key) and the wage kept with them (H9LuongNC).
                        VL_CuocTCTT10 = New Hashtable
                        If s(1).StartsWith("{") Then
                            For Each p As Linq.JProperty In Linq.JObject.Parse(s(1)).Properties
                                VL_CuocTCTT10(p.Name) = If(p.Value.Type = Linq.JTokenType.Object, p.Value.ToObject(Of CuocTC588)(), DirectCast(p.Value, Linq.JValue).Value)
                            Next
                        End If
                    Case "HiddenColTT10"
                        HiddenColTT10 = New List(Of String)(Split(s(1), sp_iDataRow))
                        HiddenColTT10.RemoveAll(Function(c) c = "")
                    Case "VL_IsUseCuocBien"
                        VL_IsUseCuocBien = BrameNix.Converts.ToBool(s(1), False)
                    Case "VL_CuocBienCachTinh"
                        VL_CuocBienCachTinh = s(1)
                    Case "VL_CachTinhCuocSong"
                        VL_CachTinhCuocSong = s(1)
                    Case Else
                        If Array.IndexOf(TableNames, name) >= 0 Then Table(name) = New StringHash(s(1)).ToHashtable
                End Select
            Next
        End Sub

        Private Property Table(ByVal name As String) As Hashtable
            Get
                Select Case name
                    Case "GiaNhienLieuLaiXeTT10" : Return GiaNhienLieuLaiXeTT10
                    Case "GiaNhanCongLaiXeTT10" : Return GiaNhanCongLaiXeTT10
                    Case "DonGiaVanChuyenTT10" : Return DonGiaVanChuyenTT10
                    Case "VL_CuocTC588" : Return VL_CuocTC588
                    Case "VL_CuocBien588" : Return VL_CuocBien588
                    Case "DonGiaVanChuyen588" : Return DonGiaVanChuyen588
                    Case "NhanCongGiaGocs" : Return NhanCongGiaGocs
                    Case "NguyenGiaMay" : Return NguyenGiaMay
                End Select
                Return Nothing
            End Get
            Set(ByVal value As Hashtable)
                Select Case name
                    Case "GiaNhienLieuLaiXeTT10" : GiaNhienLieuLaiXeTT10 = value
                    Case "GiaNhanCongLaiXeTT10" : GiaNhanCongLaiXeTT10 = value
                    Case "DonGiaVanChuyenTT10" : DonGiaVanChuyenTT10 = value
                    Case "VL_CuocTC588" : VL_CuocTC588 = value
                    Case "VL_CuocBien588" : VL_CuocBien588 = value
                    Case "DonGiaVanChuyen588" : DonGiaVanChuyen588 = value
                    Case "NhanCongGiaGocs" : NhanCongGiaGocs = value
                    Case "NguyenGiaMay" : NguyenGiaMay = value
                End Select
            End Set
        End Property

        ''' <summary>The transport table data of the item (the GridData_CuocOto / GridData_CuocTC getters, by the names callers use).</summary>
        Friend Function get_GridData_CuocOto(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Return GridData_CuocOto(ReGetFromGrid)
        End Function
        Friend Function get_GridData_CuocTC(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Return GridData_CuocTC(ReGetFromGrid)
        End Function

        ''' <summary>The item's string: cGiaiDoan's layout followed by the transport-cost entries.</summary>
        Friend Shadows Function DataClass() As String
            Dim st As String = MyBase.DataClass()
            If st = "" Then Return ""
            If DataCuocTT10 IsNot Nothing Then st &= sp_oHMInfos & "cHangMuc.DataCuocTT10" & sp_iHMInfos & JsonConvert.SerializeObject(DataCuocTT10)
            If DataCuoc588 IsNot Nothing Then st &= sp_oHMInfos & "cHangMuc.DataCuoc588" & sp_iHMInfos & JsonConvert.SerializeObject(DataCuoc588)
            If VL_CuocTCTT10 IsNot Nothing Then st &= sp_oHMInfos & "cHangMuc.VL_CuocTCTT10" & sp_iHMInfos & JsonConvert.SerializeObject(VL_CuocTCTT10)
            st &= sp_oHMInfos & "cHangMuc.HiddenColTT10" & sp_iHMInfos & String.Join(sp_iDataRow, HiddenColTT10.ToArray)
            st &= sp_oHMInfos & "cHangMuc.VL_IsUseCuocBien" & sp_iHMInfos & VL_IsUseCuocBien.ToString
            st &= sp_oHMInfos & "cHangMuc.VL_CuocBienCachTinh" & sp_iHMInfos & VL_CuocBienCachTinh
            st &= sp_oHMInfos & "cHangMuc.VL_CachTinhCuocSong" & sp_iHMInfos & VL_CachTinhCuocSong
            For Each name As String In TableNames
                Dim h As Hashtable = Table(name)
                If h IsNot Nothing AndAlso h.Count > 0 Then st &= sp_oHMInfos & "cHangMuc." & name & sp_iHMInfos & New StringHash(h, True).ToStrX
            Next
            Return st
        End Function
        ''' <summary>
        ''' Which column of PathData\mapMaMayTT.txt gives the machine codes shown (MapFileMaMayTT.GetMaTT): 0 = the codes
        ''' of the norms themselves; kept in the item's properties.
        ''' </summary>
        Friend Property MaMayTheoTT() As Integer
            Get
                Return BrameNix.Converts.ToInt(getProperties().Item("MaMayTheoTT", "0", False), 0)
            End Get
            Set(ByVal value As Integer)
                getProperties().Item("MaMayTheoTT", "", True) = value.ToString
            End Set
        End Property

        ''' <summary>The VAT rate of transport in percent (the freight sheets add it), kept in the item's properties; 10 unless set.</summary>
        Friend Property ThueVAT_VC() As Double
            Get
                Return BrameNix.Converts.ToDbl(getProperties().Item("ThueVAT_VC", "10", False), 10)
            End Get
            Set(ByVal value As Double)
                getProperties().Item("ThueVAT_VC", "", True) = value.ToString
            End Set
        End Property

    End Class

End Namespace
