' Handlers on a pricing grid control for menu items, combo boxes and price-list dialogs that
' change how prices are worked out. Each handler writes a setting or price into the shared
' AppMain.MyGD, AppMain.MyCT or DGCollection stores. It then refills the grid data and redraws it,
' in that order, so the redraw shows the new values. The price-list dialogs are held in WithEvents
' fields, so their events reach the handlers below while the dialog is open.
Imports RenreDex.Zendaria.VatTus
Imports RenreDex.Zendaria.MNguyenLieu
Imports RenreDex.Zendaria.NhanCongs
Imports RenreDex.Zendaria.MTienLuongs
Imports RenreDex.Zendaria.Mays
Imports BrameNix
Imports BrameNix.mText

Partial Public Class GridTinhGiaMQT
    Inherits System.Windows.Forms.UserControl

    Private WithEvents UApGiaTBList As frmEtaGiaNL
    Private chk_ApDungTT062016TTBXD_MouseClick_Time As Date

    Private Sub mnu_CachTinhGiaHTTL_Click(sender As System.Object, e As System.EventArgs) Handles mnu_CachTinhGiaHTTL.Click
        Try
            Using frm As frmCachTinhGiaHTTL = New frmCachTinhGiaHTTL
            ' The dialog starts from the current method, so the stored value changes only when the
            ' user confirms with OK.
            frm.CachTinhGiaHTNCLaiMay = AppMain.MyGD.CachTinhGiaHTNCLaiMay
            If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                AppMain.MyGD.CachTinhGiaHTNCLaiMay = frm.CachTinhGiaHTNCLaiMay
                ' The data is refilled before drawing so the redraw shows prices under the newly
                ' chosen method.
                _FillData()
                _Draw()
                ToolBar.mToolBar.EnableSaveButton(True)
            End If
            End Using
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ucs_LuongNCs_SelectedIndexChanged() Handles ucs_LuongNCs.SelectedIndexChanged
        ' Code that fills the combo sets this lock so that setting its text does not trigger a
        ' recompute.
        If Lock_ucs_LuongNCs_SelectedIndexChanged Then Return
        Dim Luongs As String = ucs_LuongNCs.Text
        If Luongs = "" Then Exit Sub
        ' The displayed text is mapped back to a key, and text that matches no entry gives "" and
        ' leaves the setting untouched.
        Dim Key As String = mNhanCongs.VanbanGiaNCs_GetKey(Luongs)
        If Key = "" Then Exit Sub
        AppMain.MyGD.VanBanTinhGiaNCLaiMay = Key
        _FillData()
        Draw()
    End Sub
    Private Sub mnu_LoadGiaNL_Click(sender As Object, e As EventArgs) Handles mnu_LoadGiaNL.Click
        Try
            UApGiaTBList = New frmEtaGiaNL
            UApGiaTBList.ShowDialog(Me)
            UApGiaTBList.Dispose()
            ' The field is cleared once the dialog closes, so its event is only handled while the
            ' dialog is open.
            UApGiaTBList = Nothing
        Catch ex As Exception
            ReportError(ex, "GridTinhGiaM.mnu_LoadGiaNL_Click")
        End Try
    End Sub
    Private Sub UApGiaTBList_ApGiaMaxEvent(ByVal giaNLieu As GiaTBNhienLieu) Handles UApGiaTBList.ApGiaEvent
        Try
            ' The dialog raises Nothing when the file held no fuel price, and the stored prices
            ' then stay as they were.
            If giaNLieu Is Nothing Then
                MsgBox("Không tìm thấy giá NL nào trong file.")
                Return
            End If
            ' Each key is this prefix plus the fuel item's KeyGia, so a KeyGia of "X" stores its
            ' price under "GiaNLHT_X" at index 0.
            Dim s As String = "GiaNLHT_"
            AppMain.MyGD.SpecialGia(s & Dic_VatTu.DuongBo_Xang.KeyGia, 0) = giaNLieu.GiaXang
            AppMain.MyGD.SpecialGia(s & Dic_VatTu.DuongBo_Dau.KeyGia, 0) = giaNLieu.GiaDau
            AppMain.MyGD.SpecialGia(s & Dic_VatTu.DuongBo_Dien.KeyGia, 0) = giaNLieu.GiaDien

            FillAndDraw()
        Catch ex As Exception
            ReportError(ex, "GridBGCM.UApGiaTBList_ApGiaMaxEvent")
        End Try
    End Sub
    Private WithEvents UApGiaMayList As frmEtaGiaTBMay
    Private WithEvents UApGiaTBNCList As frmEtaGiaTBMay
    ''' <summary>The machines' original prices from a price list file (code, name, price).</summary>
    Private Sub mnu_GiaMFromEtaCloud_Click(sender As Object, e As EventArgs) Handles mnu_GiaMFromEtaCloud.Click
        ' This dialog and the labour dialog use the same form class, told apart by fileExt and by
        ' which field raises the event.
        UApGiaMayList = New frmEtaGiaTBMay With {.fileExt = "GMayx"}
        UApGiaMayList.ShowDialog(Me)
    End Sub
    ''' <summary>Each machine of the sheet the file lists takes the file's price as its typed original price does.</summary>
    Private Sub UApGiaMayList_ApGiaSelectedEvent(ByVal file As String) Handles UApGiaMayList.ApGiaSelectedEvent
        Try
            ' If the file fails to load, nothing is changed.
            If Not TT152019M.LoadData(file) Then Exit Sub
            ' The lookup uses the trimmed, upper-cased code, but the price is stored under the raw
            ' MSVT and suffixed with the current machine norm key. A code that is missing or
            ' priced at zero or below keeps its old price.
            For Each DR As DataRow In _Data.Select("Nhom='M'")
                Dim m As cGiaMay = TT152019M.GetGM(Converts.ToStr(DR("MSVT"), "").Trim.ToUpper)
                If m IsNot Nothing AndAlso m.Gia > 0 Then DGCollection.DGCollect.VTInfos(CStr(DR("MSVT")), "NguyenGia" & _VanBanTinhGiaCM) = CStr(m.Gia)
            Next
            ' The collection is saved once, after every row has been updated.
            DGCollection.DGCollect.Save("", True)
            FillAndDraw()
        Catch ex As Exception
            ReportError(ex, "GridTinhGiaM.UApGiaMayList_ApGiaSelectedEvent")
        End Try
    End Sub
    ''' <summary>The operators' labour prices from a price list file.</summary>
    Private Sub mnu_GiaNCFromEtaCloud_Click(sender As Object, e As EventArgs) Handles mnu_GiaNCFromEtaCloud.Click
        UApGiaTBNCList = New frmEtaGiaTBMay With {.fileExt = "GNCx"}
        UApGiaTBNCList.ShowDialog(Me)
    End Sub
    ''' <summary>
    ''' The file's labour prices become the item's labour average prices, which this sheet prices the operators by
    ''' (TheoGiaTBNC), as the labour sheet's loaded price file sets them.
    ''' </summary>
    Private Sub UApGiaTBNCList_ApGiaSelectedEvent(ByVal file As String) Handles UApGiaTBNCList.ApGiaSelectedEvent
        Try
            Dim Keys As String = "", Cancelled As Boolean
            Dim ht As Hashtable = GiaTBIO.mGiaTBIO.OpenFromFile(file, Keys, Cancelled)
            ' A cancelled dialog, a null table and an empty table are all treated as a file with
            ' no prices.
            If Cancelled OrElse ht Is Nothing OrElse ht.Count = 0 Then
                MsgBox("Không tìm thấy giá NC nào trong file.")
                Exit Sub
            End If
            With AppMain.MyGD
                ' All old labour prices are removed first, so codes absent from the new file do
                ' not keep stale prices.
                .GiaTBs_RemoveAllNC()
                For Each k As Object In ht.Keys
                    .GiaTBs(k) = ht(k)
                Next
                ' The method records the file's name without its extension, so "abc.GNCx" gives
                ' "TheoGiaTBNC: abc".
                .CachTinhGiaHTNCLaiMay = "TheoGiaTBNC: " & IO.Path.GetFileNameWithoutExtension(file)
            End With
            AppMain.DA.Changed = True
            FillAndDraw()
        Catch ex As Exception
            ReportError(ex, "GridTinhGiaM.UApGiaTBNCList_ApGiaSelectedEvent")
        End Try
    End Sub
    Private Sub ucs_DMHaoPhi_SelectedIndexChanged() Handles ucs_DMHaoPhi.SelectedIndexChanged
        ' This uses the same lock pattern as the labour combo.
        If Lock_ucs_DMHaoPhi_SelectedIndexChanged Then Return
        Dim s As String = ucs_DMHaoPhi.Text
        If s = "" Then Exit Sub
        Dim Key As String = mMays.VanbanGiaCMs_GetKey(s)
        If Key = "" Then Exit Sub
        AppMain.MyGD.VanBanTinhGiaCM = Key

        ' For this folder and key only, the machine norm string is cleared just once. A flag in
        ' MyCT.Infos marks that it was done, so later selections keep any changes made after the
        ' clear.
        If AppMain.TinhTP_FolderName = EtaConst.BacNinh AndAlso Key = EtaConst.MaTT62010 Then
            If AppMain.MyCT.Infos(EtaConst.ChuoiDinhMucMay_Cleared, "", True) = "" Then
                AppMain.MyCT.ChuoiDinhMucMay_Clear()
                AppMain.MyCT.Infos(EtaConst.ChuoiDinhMucMay_Cleared, "", True) = "True"
            End If
        End If
        _FillData()
        Draw()
    End Sub
    Private Sub ucs_DMHaoPhi_Load(sender As Object, e As EventArgs) Handles ucs_DMHaoPhi.Load
    End Sub
    Private Sub chk_ApDungTT062016TTBXD_MouseDown(sender As Object, e As MouseEventArgs) Handles chk_ApDungTT062016TTBXD.MouseDown
        ' This stores the moment the mouse went down on the checkbox.
        chk_ApDungTT062016TTBXD_MouseClick_Time = Now
    End Sub
    Private Sub chk_ApDungTT062016TTBXD_CheckedChanged(sender As Object, e As EventArgs) Handles chk_ApDungTT062016TTBXD.CheckedChanged
    End Sub

    Friend Delegate Sub RangeSelectionChangedEventHandler(RangeDescription As String, DR As DataRow, RangeSeleted As MiraLio.WelroVan.Range)
    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
End Class
