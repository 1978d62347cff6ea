' Declares the contract for an object that holds boolean flags, a CachTinhGiaMayEnum choice, two
' Hashtables, a cTLData and a cMauTHKPHM, with its settings also readable and writable as a single
' StringHash.
Imports RenreDex.SGSheets
Imports RenreDex.Zendaria.WelroVan
Imports BrameNix
Imports ElriNia
Imports MiraLio
Imports RenreDex.Zendaria

Namespace Zendaria

    Public Interface cBasicHMuc

        ''' <summary>
        ''' getProperties and setProperties pass state as one StringHash, so callers can copy or
        ''' store it without touching each property.
        ''' </summary>
        Function getProperties() As MiraLio.EtaData.StringHash
        Sub setProperties(ByVal sh As MiraLio.EtaData.StringHash)
        Property CanPhanTichLai() As Boolean
        Property May_CoBuNguyenGia() As Boolean
        Property May_CoBuGiaNC() As Boolean
        Property May_CoBuGiaNL() As Boolean
        Property isLock() As Boolean
        Property CachTinhGiaMay() As BrameNix.mEnums.CachTinhGiaMayEnum
        ''' <summary>
        ''' Both are untyped Hashtables, so their key and value types are set by each implementer.
        ''' </summary>
        Property THM_CLGiaMayKhac() As System.Collections.Hashtable
        Property Mays() As System.Collections.Hashtable
        Property TLData() As RenreDex.Zendaria.WelroVan.cTLData
        ''' <summary>
        ''' Khi lay MauTHKPHM nhung chua gan hsdt thi goi sai thanh ra lay TKPHM khac
        ''' </summary>
        Property MauTHKPHM(Optional ByVal Hasappmtpll As Boolean = True) As cMauTHKPHM

        Property ChietTinh_MoiHSVT1Dong() As Boolean
        Property ChietTinh_MauChietTinh() As String

    End Interface
End Namespace
