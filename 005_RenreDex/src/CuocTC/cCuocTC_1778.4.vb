Imports MiraLio.Interfaces
Imports RenreDex.ThuVien_HamDungChung
Imports MiraLio.ModChuyenDoiUniCodeTCVN3
Imports RenreDex.SuaChuaThuongXuyen.ThuVien_SuaChua
Imports RenreDex.SuaChuaThuongXuyen.ThuVien_NhanCong
Imports System.Windows.Forms
Namespace CuocTC
Partial Public Class cCuocTC_1778
    Inherits cCuocTCSheet
    Implements iSoltaVex
End Class
End Namespace
