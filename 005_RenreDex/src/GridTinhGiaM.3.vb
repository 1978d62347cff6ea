' Lets the user pick the pricing documents and price sources that drive this grid, then rebuilds
' it. Two combo handlers turn the chosen text into a key, store it on CurentHM, and refill and
' redraw; boolean lock fields let those handlers be switched off. Three menu items each open a
' dialog held in a WithEvents field. That dialog's event handler writes fuel prices, labour data
' or machine prices into CurentHM and then calls FillAndDraw. Errors in the three dialog event
' handlers go to mEEr.Report and are not rethrown.
Imports SpreadsheetGear
Imports RenreDex.Zendaria.Mays
Imports MiraLio.WelroVan
Imports BrameNix

Partial Public Class GridTinhGiaM
    Inherits UserControl

    ''' <summary>
    ''' While True, selection changes in ucs_LuongNCs are ignored, so CurentHM.VanBanTinhGiaNCLaiMay
    ''' is not reset and the grid is not refilled.
    ''' </summary>
    Private Lock_ucs_LuongNCs_SelectedIndexChanged As Boolean
    Private Lock_ucs_DMHaoPhi_SelectedIndexChanged As Boolean
    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Friend Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RangeSeleted As Range)

    Private Sub ucs_LuongNCs_SelectedIndexChanged() Handles ucs_LuongNCs.SelectedIndexChanged
        If Lock_ucs_LuongNCs_SelectedIndexChanged Then Return

        Dim sText As String = ucs_LuongNCs.Text
        ' Empty text, or text with no matching key, leaves the current setting and the grid
        ' unchanged.
        If sText = "" Then Return
        Dim sKey As String = Zendaria.NhanCongs.mNhanCongs.VanbanGiaNCs_GetKey(sText)
        If sKey = "" Then Return
        CurentHM.VanBanTinhGiaNCLaiMay = sKey
        ' Data is refilled before Draw so the redraw reflects the newly selected document.
        _FillData()
        Draw()
    End Sub


    ''' <summary>
    ''' Declared WithEvents so ApGiaEvent, raised while the modal dialog is open, reaches
    ''' UApGiaTBList_ApGiaMaxEvent.
    ''' </summary>
    Dim WithEvents UApGiaTBList As frmZendariaGiaNL
    Private Sub mnu_LoadGiaNL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LoadGiaNL.Click
        Try
            UApGiaTBList = New frmZendariaGiaNL
            UApGiaTBList.ShowDialog(Me)
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_LoadGiaNL_Click")
        End Try
    End Sub
    Private Sub UApGiaTBList_ApGiaMaxEvent(ByVal giaNLieu As Zendaria.GiaOnLines.GiaTBNhienLieu) Handles UApGiaTBList.ApGiaEvent
        Try
            If giaNLieu Is Nothing Then
                MsgBox("Không tìm thấy giá NL nào trong file.")
                Return
            End If
            ' Each fuel price is stored in SpecialGia under this prefix joined to the fuel's
            ' identifier, so gasoline, diesel and electricity get three separate keys.
            Const PRE_KEY As String = "GiaNLHT_"
            CurentHM.SpecialGia(PRE_KEY & gdNLieu.NL_Xang) = giaNLieu.GiaXang
            CurentHM.SpecialGia(PRE_KEY & gdNLieu.NL_Dau) = giaNLieu.GiaDau
            CurentHM.SpecialGia(PRE_KEY & gdNLieu.NL_Dien) = giaNLieu.GiaDien

            FillAndDraw()
 
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.UApGiaTBList_ApGiaMaxEvent")
        End Try
    End Sub

    Dim WithEvents UApGiaTBNCList As frmZendariaGiaTBMay
    Private Sub mnu_GiaNCFromZendariaCloud_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_GiaNCFromZendariaCloud.Click
        UApGiaTBNCList = New frmZendariaGiaTBMay
        ' The labour and machine menus use the same dialog type; only fileExt differs, with "GNCx"
        ' here and "GMayx" for machines.
        UApGiaTBNCList.fileExt = "GNCx"
        UApGiaTBNCList.ShowDialog(Me)
    End Sub
    Private Sub UApGiaTBNCList_ApGiaMaxEvent(ByVal file As String) Handles UApGiaTBNCList.ApGiaSelectedEvent
        Try
            If Not IO.File.Exists(file) Then
                MsgBox("Không tìm thấy file: " & file)
                Return
            End If
            TT152019NC.LoadData(file)

            ' CurentHM.NhanCongs is emptied only after TT152019NC has loaded the file, and before
            ' the grid is refilled.
            CurentHM.NhanCongs.Clear()

            FillAndDraw()
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.UApGiaTBNCList_ApGiaMaxEvent")
        End Try
    End Sub


    Dim WithEvents UApGiaMayList As frmZendariaGiaTBMay
    Private Sub mnu_GiaMFromZendariaCloud_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_GiaMFromZendariaCloud.Click
        UApGiaMayList = New frmZendariaGiaTBMay
        UApGiaMayList.fileExt = "GMayx"
        UApGiaMayList.ShowDialog(Me)
    End Sub
    Private Sub UApGiaMayList_ApGiaMaxEvent(ByVal file As String) Handles UApGiaMayList.ApGiaSelectedEvent
        Try
            If Not IO.File.Exists(file) Then
                MsgBox("Không tìm thấy file: " & file)
                Return
            End If
            TT152019M.LoadData(file)


            ' The price dictionary is rebuilt from scratch. Nothing entries are skipped, and for a
            ' duplicate MaHieu only the first Gia is kept, so two items with one code priced 100
            ' and 120 leave 100.
            CurentHM.NguyenGiaMay.Clear()

            For Each itm In TT152019M.getListGM
                If itm Is Nothing Then Continue For
                With CurentHM.NguyenGiaMay
                    If Not .ContainsKey(itm.MaHieu) Then
                        .Add(itm.MaHieu, itm.Gia)
                    End If
                End With
            Next

            FillAndDraw()


        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.UApGiaTBNCList_ApGiaMaxEvent")
        End Try
    End Sub

    Private Sub ucs_DMHaoPhi_SelectedIndexChanged() Handles ucs_DMHaoPhi.SelectedIndexChanged
        ' While True, selection changes in ucs_DMHaoPhi are ignored and CurentHM.VanBanTinhGiaCM
        ' stays as it is.
        If Lock_ucs_DMHaoPhi_SelectedIndexChanged Then Return

        Dim sText As String = ucs_DMHaoPhi.Text
        If sText = "" Then Return
        Dim sKey As String = Zendaria.Mays.mMays.VanbanGiaCMs_GetKey(sText)
        If sKey = "" Then Return
        CurentHM.VanBanTinhGiaCM = sKey
        ' ChuoiDinhMucMay_Clear runs once per MyCT for this folder and key. Setting the
        ' "ChuoiDinhMucMay_Cleared" info to "True" makes later selections skip it.
        If TinhTP_FolderName = "BacNinh" AndAlso sKey = "TT062010" AndAlso MyCT.Infos("ChuoiDinhMucMay_Cleared", "", True) = "" Then
            MyCT.ChuoiDinhMucMay_Clear()
            MyCT.Infos("ChuoiDinhMucMay_Cleared", "", True) = "True"
        End If
        _FillData()
        Draw()
    End Sub


End Class
