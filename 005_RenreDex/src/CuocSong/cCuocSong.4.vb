' Computes river freight on a sheet's rows, where each cell is written as a computed value, then
' sp_iCell, then a spreadsheet formula that reproduces it. Rows are grouped by consecutive runs of
' the same MSVT, TenVT and DVTinh key, and each group's totals go on its first row.
' CachTinhMauChung first converts each row's distance and sums the group, then prices that sum
' with TinhCuocVCSong. CachTinhMauCaMau prices each row with TinhCuocVCSongCaMau and then sums the
' group. The button handler reloads the rate list after the download dialog reports a change.
Imports MiraLio
Imports BrameNix

Namespace CuocSong
    Partial Public Class cCuocSong
        Inherits CuocTC.cCuocTCSheet
        Implements MiraLio.Interfaces.iSoltaVex
        ''' <summary>
        ''' Rows must arrive with equal keys next to each other, because only consecutive rows are
        ''' merged; a key that comes back later starts a new group. An empty array writes nothing.
        ''' </summary>
        Private Sub CachTinhMauChung(ByVal R() As DataRow)
            Dim iRow, iRowDauNhom As Integer
            iRowDauNhom = -1
            Dim val0 As String = "" 'MaVT Ten VT DVTinh
            Dim val1 As String 'hoac loai song
            Dim val2 As String = ""
            Dim BacHang As String = ""

            Dim KLVanChuyen As Double = 0.0#
            Dim HeSoSong As Double
            Dim CuLy, CuLyQuyDoiMotLan, TongCuLy As Double
            Dim GiaCuoc, ChiPhiKhac, TongCuoc As Double
            For iRD As Integer = 0 To R.Length - 1
                Dim Rd As DataRow = R(iRD)
                iRow = Rd("RowIndex")
                HeSoSong = MiraLio.Converts.GetCellValue(R(iRD), ColIndex_HSLoaiSong, 0, True)
                CuLy = MiraLio.Converts.GetCellValue(R(iRD), ColIndex_CuLy, 0, True)
                ' For example, HeSoSong 1.2 and CuLy 50 give 60, which is also added to the
                ' running group total.
                CuLyQuyDoiMotLan = HeSoSong * CuLy
                ' Formula rows are RowIndex + 1, so RowIndex is taken as zero-based against sheet
                ' rows.
                Rd(ColIndex_CuLyQuyDoi) = CuLyQuyDoiMotLan & sp_iCell & "=Jz*Kz".Replace("z", iRow + 1)


                val1 = BrameNix.Converts.ToStr(Rd("MSVT"), "") + sp_iDataRow + BrameNix.Converts.ToStr(Rd("TenVT"), "") + sp_iDataRow + BrameNix.Converts.ToStr(Rd("DVTinh"), "")
                ' The previous group is closed only when a different key appears, so the last
                ' group is closed after the loop.
                If val1 <> val0 Then 'dong dau cua nhom du lieu moi
                    If iRowDauNhom >= 0 Then
                        ' The previous group ended on the row before the current one, so the range
                        ' ends at sheet row iRow. For example, RowIndex 4, 5 and then a new key at
                        ' 6 give SUM(L5:L6).
                        R(iRowDauNhom)(ColIndex_TongCuLy) = TongCuLy & sp_iCell & "=SUM(Lz1:Lz2)".Replace("z1", R(iRowDauNhom)("RowIndex") + 1).Replace("z2", iRow)
                        BacHang = MiraLio.Converts.GetCellValue(R(iRowDauNhom), ColIndex_BacHang, "", False)
                        ' The rate is looked up from the group's summed distance and the first
                        ' row's BacHang, and val2 is written as the formula part of the price
                        ' cell.
                        GiaCuoc = _BangCuoc.TinhCuocVCSong(BacHang, TongCuLy, val2, R(iRowDauNhom)("RowIndex"))
                        R(iRowDauNhom)(ColIndex_GiaCuoc) = GiaCuoc & sp_iCell & val2

                        ChiPhiKhac = BrameNix.Converts.ToDbl(R(iRowDauNhom)(ColIndex_ChiPhiKhac), 0.0#)
                        KLVanChuyen = MiraLio.Converts.GetCellValue(R(iRowDauNhom), ColIndex_KLDonVi, 0, True)
                        ' For example, KLVanChuyen 10, GiaCuoc 2000 and ChiPhiKhac 500 give 20500.
                        TongCuoc = KLVanChuyen * GiaCuoc + ChiPhiKhac
                        R(iRowDauNhom)(ColIndex_TongCuoc) = TongCuoc & sp_iCell & "=Fz*Nz+Oz".Replace("z", R(iRowDauNhom)("RowIndex") + 1)
                    End If
                    val0 = val1
                    iRowDauNhom = iRD
                    TongCuLy = CuLyQuyDoiMotLan
                Else
                    TongCuLy += CuLyQuyDoiMotLan
                End If
            Next
            ' This closes the last group. Here iRow is the final row's own index, so the range
            ' ends at iRow + 1.
            If iRowDauNhom >= 0 Then
                R(iRowDauNhom)(ColIndex_TongCuLy) = TongCuLy & sp_iCell & "=SUM(Lz1:Lz2)".Replace("z1", R(iRowDauNhom)("RowIndex") + 1).Replace("z2", iRow + 1)
                BacHang = MiraLio.Converts.GetCellValue(R(iRowDauNhom), ColIndex_BacHang, "", False)
                GiaCuoc = _BangCuoc.TinhCuocVCSong(BacHang, TongCuLy, val2, R(iRowDauNhom)("RowIndex"))
                R(iRowDauNhom)(ColIndex_GiaCuoc) = GiaCuoc & sp_iCell & val2

                ChiPhiKhac = BrameNix.Converts.ToDbl(R(iRowDauNhom)(ColIndex_ChiPhiKhac), 0.0#)
                KLVanChuyen = MiraLio.Converts.GetCellValue(R(iRowDauNhom), ColIndex_KLDonVi, 0, True)
                TongCuoc = KLVanChuyen * GiaCuoc + ChiPhiKhac
                R(iRowDauNhom)(ColIndex_TongCuoc) = TongCuoc & sp_iCell & "=Fz*Nz+Oz".Replace("z", R(iRowDauNhom)("RowIndex") + 1)
            End If
        End Sub
        ''' <summary>
        ''' Unlike CachTinhMauChung, each row's distance is priced first. The group's sum of priced
        ''' rows then goes in the GiaCuoc column of its first row and is used as the price in the
        ''' total.
        ''' </summary>
        Private Sub CachTinhMauCaMau(ByVal R() As DataRow)


            Dim iRow, iRowDauNhom As Integer
            iRowDauNhom = -1
            Dim val0 As String = "" 'MaVT Ten VT DVTinh
            Dim val1 As String 'hoac loai song
            Dim val2 As String = ""
            Dim BacHang As String = ""

            Dim HeSoSong As Double
            Dim CuLy, CuLyQuyDoi, TongCuLy As Double
            Dim GiaCuoc, ChiPhiKhac, TongCuoc As Double
            For iRD As Integer = 0 To R.Length - 1
                Dim Rd As DataRow = R(iRD)
                iRow = Rd("RowIndex")
                HeSoSong = MiraLio.Converts.GetCellValue(R(iRD), ColIndex_HSLoaiSong, 0, True)
                CuLy = MiraLio.Converts.GetCellValue(R(iRD), ColIndex_CuLy, 0, True)
                ' The cargo class is read from the first row of each group and kept for its rows.
                val1 = BrameNix.Converts.ToStr(Rd("MSVT"), "") + sp_iDataRow + BrameNix.Converts.ToStr(Rd("TenVT"), "") + sp_iDataRow + BrameNix.Converts.ToStr(Rd("DVTinh"), "")
                If String.IsNullOrEmpty(BacHang) OrElse val1 <> val0 Then
                    BacHang = MiraLio.Converts.GetCellValue(R(iRD), ColIndex_BacHang, "", False)
                End If
                ' Each row is priced on its own distance with the group's BacHang, and val2
                ' becomes the formula part of the cell.
                CuLyQuyDoi = _BangCuoc.TinhCuocVCSongCaMau(BacHang, CuLy, val2, R(iRD)("RowIndex"))
                Rd(ColIndex_CuLyQuyDoi) = CuLyQuyDoi & sp_iCell & val2
                TongCuLy = CuLyQuyDoi * HeSoSong
                ' This per-row product is what the group sum in the GiaCuoc column adds up.
                Rd(ColIndex_TongCuLy) = TongCuLy & sp_iCell & "=Jz*Lz".Replace("z", iRow + 1)

                If val1 <> val0 Then 'dong dau cua nhom du lieu moi
                    If iRowDauNhom >= 0 Then
                        ' This writes the summed value of the finished group and uses the same
                        ' L-column range rule as the other method.
                        R(iRowDauNhom)(ColIndex_GiaCuoc) = GiaCuoc & sp_iCell & "=SUM(Lz1:Lz2)".Replace("z1", R(iRowDauNhom)("RowIndex") + 1).Replace("z2", iRow)

                        BacHang = MiraLio.Converts.GetCellValue(R(iRD), ColIndex_BacHang, "", False)

                        ChiPhiKhac = BrameNix.Converts.ToDbl(R(iRowDauNhom)(ColIndex_ChiPhiKhac), 0.0#)
                        TongCuoc = CDbl(MiraLio.Converts.GetCellValue(R(iRowDauNhom), ColIndex_KLDonVi, 0, True)) * GiaCuoc + ChiPhiKhac
                        R(iRowDauNhom)(ColIndex_TongCuoc) = TongCuoc & sp_iCell & "=Fz*Nz+Oz".Replace("z", R(iRowDauNhom)("RowIndex") + 1)
                    End If
                    val0 = val1
                    iRowDauNhom = iRD
                    ' The new group's sum starts with this row's value rather than adding to the
                    ' old one.
                    GiaCuoc = TongCuLy

                Else
                    GiaCuoc += TongCuLy
                End If
            Next
            ' This closes the last group, with the range ending at the final row's sheet row.
            If iRowDauNhom >= 0 Then
                R(iRowDauNhom)(ColIndex_GiaCuoc) = GiaCuoc & sp_iCell & "=SUM(Lz1:Lz2)".Replace("z1", R(iRowDauNhom)("RowIndex") + 1).Replace("z2", iRow + 1)

                BacHang = MiraLio.Converts.GetCellValue(R(iRowDauNhom), ColIndex_BacHang, "", False)

                ChiPhiKhac = BrameNix.Converts.ToDbl(R(iRowDauNhom)(ColIndex_ChiPhiKhac), 0.0#)
                TongCuoc = CDbl(MiraLio.Converts.GetCellValue(R(iRowDauNhom), ColIndex_KLDonVi, 0, True)) * GiaCuoc + ChiPhiKhac
                R(iRowDauNhom)(ColIndex_TongCuoc) = TongCuoc & sp_iCell & "=Fz*Nz+Oz".Replace("z", R(iRowDauNhom)("RowIndex") + 1)
            End If
        End Sub
        ''' <summary>
        ''' The dialog is modal, so HasChanged is read only after it closes, and the rate list is
        ''' refreshed only when that flag is set. Any exception is passed to mEEr.Report with this
        ''' method's name.
        ''' </summary>
        Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
            Try
                Dim _form As New frm_DownloadCSE
                _form.ShowDialog()
                If _form.HasChanged Then
                    RefreshDanhMucBangCuoc()
                End If
            Catch ex As Exception
                mEEr.Report(ex, "cCuocSong.cmd_TaiBangCuoc_Click")
            End Try
        End Sub
    End Class
End Namespace
