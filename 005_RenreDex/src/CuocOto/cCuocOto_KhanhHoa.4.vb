' Saves the chk_AnVTKoTinhCuoc state and, when ShowHideVatTuKhongTinhCuoc returns True, refreshes
' the scroll map and redraws the sheet.
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition
Imports ElriNia.ModMain
Imports RenreDex.Zendaria.WelroVan.GridFunctions

Namespace CuocOto
Partial Public Class cCuocOto_KhanhHoa
    Inherits cCuocOtoSheet
    Implements Interfaces.iSoltaVex

#Region "Cột tính toán"
#End Region

#Region "Bảng giá"

#Region "Bảng cước"
#End Region

#Region "Bậc hàng"
#End Region

#Region "Phương tiện vận chuyển"
#End Region

#Region "Loại đường"
#End Region


#End Region

#Region "Sheet"






    Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
        ' Skips events raised before loading and startup finish or before _Data exists.
        If Not (MeLoadOK AndAlso AppMain.StartUpOK AndAlso Not _Data Is Nothing) Then Exit Sub
        Try
            ' Stored as the string "True" or "False" under key AnVTKoTinhCuoc.
            _Infos.Item("AnVTKoTinhCuoc", "", True) = CStr(chk_AnVTKoTinhCuoc.Checked)
            If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                ' The scroll map is rebuilt before Draw so the redraw uses it.
                RefreshScrollMap()
                Draw(Nothing)
            End If
        Catch ex As Exception
            ' Reported rather than rethrown, so the event handler never propagates exceptions.
            mEEr.Report(ex, "GridCuocOto.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
        End Try
    End Sub
#End Region

End Class
End Namespace
