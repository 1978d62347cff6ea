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





    Private Sub cb_Focus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_Focus.SelectedIndexChanged
        If Lock_cb_Focus_SelectedIndexChanged Then Exit Sub

        Try
            If Not cb_Focus.Visible Then Exit Sub
            ' chạy từ dòng 6 trong cuocvc
            If RangeSelected Is Nothing Then Exit Sub
            ' Rows with index 5 and below are not data rows for this handler.
            If RangeSelected.RowIndex <= 5 Then Exit Sub
            If RangeSelected.ColumnIndex <> ColIndex_BacHang And RangeSelected.ColumnIndex <> ColIndex_PhuongTien And RangeSelected.ColumnIndex <> ColIndex_LoaiDuong Then Exit Sub
            Dim R As System.Data.DataRow = Me.DataRow(RangeSelected.RowIndex)
            If R Is Nothing Then Exit Sub
            Dim str As String
            str = cb_Focus.Text
            R(RangeSelected.ColumnIndex) = str
            Dim sHSPT As String
            Select Case RangeSelected.ColumnIndex
                Case ColIndex_BacHang
                    ' The level coefficient is copied into the row, so it follows the level the
                    ' user picks.
                    R(ColIndex_HSBacHang) = Converts.ToDbl(BacHangs(str), 0)
                Case ColIndex_PhuongTien
                    sHSPT = CStr(PhuongTiens(str))
                    ' A plain number is normalised through ToDbl before it is stored.
                    If Checks.IsNumber(sHSPT) Then sHSPT = CStr(Converts.ToDbl(sHSPT, 0))
                    ' A vehicle value may carry a road class after an asterisk, e.g. "1.3*L2": the
                    ' part before it becomes the coefficient 1.3 and the row's road class is set
                    ' to LoaiDuongsArr(1), "Loại 2". Any other suffix after "*L" falls back to
                    ' index 4, "Loại 5".
                    If sHSPT.Contains("*L") Then
                        Dim arr() As String = Split(sHSPT, "*")
                        sHSPT = CStr(Converts.ToDbl(arr(0), 0))
                        Select Case arr(1).Trim()
                            Case "L1"
                                ' These indexes rely on InitLoaiDuong having filled LoaiDuongsArr
                                ' with six sorted names, so index 0 is "Loại 1" and index 5 is
                                ' "Loại 6".
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(0)
                            Case "L2"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(1)
                            Case "L3"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(2)
                            Case "L4"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(3)
                            Case "L5"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(4)
                            Case "L6"
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(5)
                            Case Else
                                R(ColIndex_LoaiDuong) = LoaiDuongsArr(4)
                        End Select
                    End If
                    R(ColIndex_HSPhuongTien) = sHSPT
                Case ColIndex_LoaiDuong
            End Select

            ' Every row is recalculated after any of the three choices, the road class included.
            CalcAll()
            Me.Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOtoQN.cb_Focus_SelectedIndexChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
        ' Changes raised while the sheet is still loading are ignored and do not overwrite the
        ' stored setting.
        If Not (MeLoadOK AndAlso AppMain.StartUpOK AndAlso Not _Data Is Nothing) Then Exit Sub
        Try
            _Infos.Item("AnVTKoTinhCuoc", "", True) = CStr(chk_AnVTKoTinhCuoc.Checked)
            ' The scroll map and drawing are rebuilt only when ShowHideVatTuKhongTinhCuoc returns
            ' True.
            If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                RefreshScrollMap()
                Draw(Nothing)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
        End Try
    End Sub
#End Region

End Class
End Namespace
