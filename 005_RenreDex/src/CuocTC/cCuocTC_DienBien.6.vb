Imports MiraLio
Imports MiraLio.Interfaces

Imports BrameNix
Imports BrameNix.clsFile
Imports MiraLio.struct
Imports MiraLio.WelroVan
Imports MiraLio.utils

Namespace CuocTC
    Partial Public Class cCuocTC_DienBien
        Inherits cCuocTCSheet
        Implements iSoltaVex

#Region "Draw: LU, ChiPhiKhac, ChiPhiDuPhong"
        'Draw_LU :{LU,TongSBT+DTPS}, {Chi Phí Khác} riêng lẻ
#End Region

    End Class

End Namespace
