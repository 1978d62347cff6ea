' Builds and prices the river freight sheet from the work item's materials and keeps the item in
' step with it. _FillData clears _Data and adds, in order, three title rows (Nhom "TH"), the
' loading wage row ("LU"), the column header ("CH") and one row per material, then calls CalcAll.
' CalcAll prices only the material rows and always hands the totals back to the item in its
' Finally block. RefreshDanhMucBangCuoc fills the table list under a lock flag. The drop-down
' handler writes a chosen class or river type into the row, then recalculates and redraws.
Imports MiraLio.WelroVan

Namespace CuocSong
    ''' <summary>
    ''' The river sheet's recalculation, row drawing, rate-table list and the lists its drop-downs offer, written
    ''' from their callers. The rates follow the river table (cBieuCuocSong) by the item's method (CachTinhMauChung
    ''' or CachTinhMauCaMau).
    ''' </summary>
    Partial Public Class cCuocSong

        ''' <summary>Prices every material group of the sheet by the item's method.</summary>
        Friend Overrides Function CalcAll() As Boolean
            Try
                If _Data Is Nothing Then Return False
                ' The filter skips the title, wage and header rows, so only material rows are
                ' priced, in sheet order.
                Dim R() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                ' Returning here still runs the Finally block, so the item's totals are rewritten
                ' even when the sheet has no material rows.
                If R.Length = 0 Then Return False
                ' Entry 1 of DSCachTinhCuocSong is the Ca Mau method. Any other value, including
                ' an empty one, uses the common method.
                If CurentHM.VL_CachTinhCuocSong = DSCachTinhCuocSong(1) Then
                    CachTinhMauCaMau(R)
                Else
                    CachTinhMauChung(R)
                End If
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocSong.CalcAll", "", Nothing)
                Return False
            Finally
                ' As the manual sheets, the item keeps the sheet (GridData_CuocSong, which File > Save writes) and each
                ' material's total goes to the material price sheet (VL_CuocSong, "price<>row").
                If AppMain.CurentHM IsNot Nothing Then AppMain.CurentHM.SetGiaCollections(AppMain.CurentHM.VL_CuocSong, _Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "TongCuoc") : LayLaiGridDataHM()
            End Try
        End Function

        Friend Overrides Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            ' Drawing is shared with the CuocTC sheets; this sheet only passes its own total
            ' column and the column indexes from unit weight to total.
            CuocTC.mCuocTC.DrawDataRow(Me, gr, DR, T, ColIndex_TongCuoc, New Integer() {ColIndex_KLDonVi, ColIndex_HSLoaiSong, ColIndex_CuLy, ColIndex_CuLyQuyDoi, ColIndex_TongCuLy, ColIndex_GiaCuoc, ColIndex_ChiPhiKhac, ColIndex_TongCuoc})
        End Sub

        ''' <summary>
        ''' Fills the list of river tables: the files of PathData\CuocVCSong with the method's extension (.csn for
        ''' the Ca Mau method, else .cse), then selects the sheet's table (TenBangCuocSong), else the first.
        ''' </summary>
        Friend Sub RefreshDanhMucBangCuoc()
            Try
                ' The flag keeps the selection handler quiet while the list is cleared and
                ' refilled. It is released before the final selection so that selection is
                ' handled, and the Finally block releases it again after an error.
                Lock_cb_DSBangCuoc_SelectedIndexChanged = True
                cb_DSBangCuoc.Items.Clear()
                Dim Folder As String = ZentaLio.PathData & "CuocVCSong"
                If Not IO.Directory.Exists(Folder) Then IO.Directory.CreateDirectory(Folder)
                Dim sExtent As String = "*.cse"
                ' Ca Mau tables are kept as .csn files, the others as .cse, so switching the
                ' method changes which tables are listed.
                If CurentHM.VL_CachTinhCuocSong = DSCachTinhCuocSong(1) Then sExtent = "*.csn"
                For Each f As String In IO.Directory.GetFiles(Folder, sExtent)
                    cb_DSBangCuoc.Items.Add(IO.Path.GetFileNameWithoutExtension(f))
                Next
                Lock_cb_DSBangCuoc_SelectedIndexChanged = False
                Dim Ten As String = ""
                If _Infos IsNot Nothing Then Ten = BrameNix.Converts.ToStr(_Infos.Item("TenBangCuocSong", "", True), "")
                ' Example: a saved name that is missing or no longer on disk gives -1 and falls
                ' back to 0. With no files, i stays -1 and the selection is cleared.
                Dim i As Integer = cb_DSBangCuoc.Items.IndexOf(Ten)
                If i < 0 AndAlso cb_DSBangCuoc.Items.Count > 0 Then i = 0
                cb_DSBangCuoc.SelectedIndex = i
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocSong.RefreshDanhMucBangCuoc", "", Nothing)
            Finally
                Lock_cb_DSBangCuoc_SelectedIndexChanged = False
            End Try
        End Sub

        ''' <summary>The cargo classes of the loaded table.</summary>
        Friend Sub InitBacHang()
            ' The array is the table's own, so _BangCuoc must be loaded first.
            BacHangsArr = _BangCuoc.BacHangsArr
        End Sub

        ''' <summary>The river types of the loaded table (shared with it, not copied).</summary>
        Friend Sub InitLoaiDuong()
            LoaiSongs = _BangCuoc.LoaiSongs
            LoaiSongsArr = _BangCuoc.LoaiSongsArr
        End Sub


        ''' <summary>
        ''' Tính toán cước cho tất cả vật tư trong bảng tính, khi nạp bảng tính lên
        ''' </summary>
        ''' <remarks></remarks>
        Public Function _FillData() As Boolean
            If Not AppMain.StartUpOK Then Return False
            Try
                ' OKBC is true only when a table is loaded and has at least one line.
                Dim OKBC As Boolean = False
                If _BangCuoc IsNot Nothing Then
                    If _BangCuoc.DataLines IsNot Nothing Then
                        OKBC = _BangCuoc.DataLines.Length > 0
                    End If
                End If
                If Not OKBC Then
                    ' Without a usable table but with tables listed, only the first table is
                    ' selected and True is returned; the sheet is not rebuilt here. With no tables
                    ' listed, building goes on.
                    If cb_DSBangCuoc.Items.Count > 0 Then
                        cb_DSBangCuoc.SelectedIndex = 0
                        Return True
                    End If
                End If
                ' Called before DataClear, while the previous rows still exist.
                LuuLaiVTDaTinhCuoc()

                StartRow = 0
                StartColumn = 0
                DataClear()
                'Thêm Tiêu đề bảng và các thông tin hạng mục công trình vào bảng tính
                Dim RowIndex As Integer = 0
                Dim rg As New Range(-1, -1, 0, 0)
                Dim DRS() As DataRow
                Dim TieuDeBang As String = RenreDex.Zendaria.TelteTro.mTelteTro.TieuDeBang("CuocTC", -1)
                If TieuDeBang <> "" Then txt_TieuDeBang = TieuDeBang
                rg = New Range(-1, -1, 0, 0)
                rg.Value = txt_TieuDeBang
                rg.Font = MiraLio.mFonts.TieuDeBangFont
                rg.Alignment = StringAlignment.Center
                ' The title rows carry Nhom "TH", which CalcAll's filter leaves out. Title rows
                ' are 26 high; the others are 20.
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 26, "", ""))
                RowIndex += 1

                rg = New Range(-1, -1, 0, 0)
                rg.Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
                rg.Font = MiraLio.mFonts.TenCongTrinhFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
                RowIndex += 1

                rg = New Range(-1, -1, 0, 0)
                rg.Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
                rg.Font = MiraLio.mFonts.TenHMFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
                RowIndex += 1

                ' A wage under 1000 counts as unset and is interpolated from the item's
                ' labour-price document. Any larger value is kept.
                If LuongNCBocXep < 1000 Then
                    LuongNCBocXep = DGCollection.DGCollect.NoiSuyGiaGocNC("N1257", AppMain.CurentHM.VanBanTinhGiaNC, 0, False)
                End If
                _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương nhân công bốc dỡ:", LuongNCBocXep, "LU", "", RowIndex, 20, "", ""))
                RowIndex += 1

                'Header
                Dim NewRowData(ColIndex_MoreInfo) As Object 'Chứa dữ liệu row 1
                ' txt_TieuDeCot only reaches ColIndex_Nhom, so the later columns are set by hand
                ' below and the header's Nhom is overwritten with "CH".
                If txt_TieuDeCot Is Nothing Then InitTieuDeCot()
                For i As Integer = 0 To txt_TieuDeCot.Length - 1
                    NewRowData(i) = txt_TieuDeCot(i)
                Next
                NewRowData(ColIndex_Nhom) = "CH"
                NewRowData(ColIndex_RowIndex) = RowIndex
                NewRowData(ColIndex_Height) = 38
                NewRowData(ColIndex_LastTime) = ""
                NewRowData(ColIndex_MoreInfo) = ""

                _Data.Rows.Add(NewRowData)

                'Tăng RowIndex để FillData cho Row1
                RowIndex += 1

                ' A locked item keeps only the five heading rows and returns False. The Finally
                ' block still accepts changes and refreshes the scroll map.
                If AppMain.CurentHM.isLock Then Return False
                ' The material list is rebuilt when it is missing, has no table, or has no rows.
                If AppMain.CurentHM.CTVT Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then
                    AppMain.TaoCTVT()
                End If

                ' Only VL rows are taken, without code ZV999 or group TT, sorted by MSVT so that
                ' equal materials sit next to each other.
                DRS = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")

                'Fill Data
                If DRS IsNot Nothing Then
                    If DRS.Length > 0 Then
                        Dim CurentGroup As String = ""
                        Dim TempGroup As String
                        Dim STT As Integer = 1
                        For i As Integer = 0 To DRS.Length - 1
                            ' Only consecutive rows with the same code, name and unit merge.
                            ' Example: A/x/kg, A/x/kg, A/y/kg gives two sheet rows, numbered 1 and
                            ' 2.
                            TempGroup = DRS(i).Item("MSVT") & "<>" & DRS(i).Item("TenVT") & "<>" & DRS(i).Item("DVTinh")
                            If TempGroup <> CurentGroup Then
                                FillDataRow(DRS(i), STT, RowIndex)
                                STT += 1
                                CurentGroup = TempGroup
                            End If
                        Next
                    End If
                End If

                'Tính toán lại toàn bộ Grid
                CalcAll()

                Dim DR10 As DataRow = Me.DataRow(10)
                If DR10 IsNot Nothing Then
                    If MiraLio.Converts.CellValue(DR10, ColIndex_CuLy, 0, True) = 0 Then
                    End If
                End If
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.FillData", "", Nothing)
                Return False
            Finally
                ' AcceptChanges marks every row Unchanged whether the build succeeded, stopped
                ' early or failed.
                If _Data IsNot Nothing Then
                    _Data.AcceptChanges()
                End If
                RefreshScrollMap()
            End Try
        End Function

        Friend Sub InitTieuDeCot()

            ' The array holds indexes 0 to ColIndex_Nhom; unset entries stay Nothing and give
            ' empty header cells.
            ReDim txt_TieuDeCot(ColIndex_Nhom)

            txt_TieuDeCot(ColIndex_State) = "State"
            txt_TieuDeCot(ColIndex_STT) = "STT"
            txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
            txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
            txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"

            txt_TieuDeCot(ColIndex_KLDonVi) = "KL đơn vị (tấn)"
            txt_TieuDeCot(ColIndex_BacHang) = "Bậc hàng"
            txt_TieuDeCot(ColIndex_NguonMua) = "Nguồn mua"
            txt_TieuDeCot(ColIndex_LoaiSong) = "Loại sông"
            txt_TieuDeCot(ColIndex_HSLoaiSong) = "HS loại sông"
            txt_TieuDeCot(ColIndex_CuLy) = "Cự ly (km)"
            txt_TieuDeCot(ColIndex_CuLyQuyDoi) = "Cự ly quy đổi"
            txt_TieuDeCot(ColIndex_TongCuLy) = "Tổng cự ly"
            txt_TieuDeCot(ColIndex_GiaCuoc) = "Giá cước"
            txt_TieuDeCot(ColIndex_ChiPhiKhac) = "Chi phí khác (đ)"

            txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước"
            txt_TieuDeCot(ColIndex_Nhom) = ""
        End Sub

    Private Sub cb_Focus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_Focus.SelectedIndexChanged
        ' The lock stops edits made while the combo is being filled from writing into the grid.
        If Lock_cb_Focus_SelectedIndexChanged Then Exit Sub
        Try
            If cb_Focus.Visible = False Then Exit Sub
            If RangeSelected Is Nothing Then Exit Sub
            ' Rows 0 to 4 are the three titles, the wage row and the header, so only material rows
            ' can be edited here.
            If RangeSelected.RowIndex < 5 Then Exit Sub
            If RangeSelected.ColumnIndex <> ColIndex_BacHang AndAlso RangeSelected.ColumnIndex <> ColIndex_LoaiSong Then Exit Sub
            Dim r As System.Data.DataRow = DataRow(RangeSelected.RowIndex)
            If r Is Nothing Then Exit Sub
            Dim s As String = cb_Focus.Text
            ' The text is written before any recalculation, so CalcAll sees the new class or river
            ' type.
            r(RangeSelected.ColumnIndex) = s
            Dim mavt As String = MiraLio.Converts.GetCellValue(r, ColIndex_MSVT, "", False)
            Dim tenvt As String = MiraLio.Converts.GetCellValue(r, ColIndex_TenVT, "", False)
            Dim dvT As String = MiraLio.Converts.GetCellValue(r, ColIndex_DVTinh, "", False)
            Select Case RangeSelected.ColumnIndex
                Case ColIndex_BacHang
                    ' The class is priced by the table; nothing else on the row follows it.
                Case ColIndex_LoaiSong
                    If LoaiSongs IsNot Nothing AndAlso LoaiSongs.ContainsKey(s) Then
                        ' A river type's stored value is its whole table line; the second tab
                        ' field is the coefficient, with a decimal comma read as a point. Example:
                        ' "X<tab>1,2" gives 1.2. A line without that field leaves the row's old
                        ' coefficient.
                        Dim sp() As String = Split(LoaiSongs(s), vbTab)
                        If sp.Length > 1 Then r(ColIndex_HSLoaiSong) = BrameNix.Converts.ToDbl(sp(1).Trim.Replace(",", "."), 0)
                    End If
            End Select
            ' The sheet is recalculated before it is redrawn, so the new values show.
            CalcAll()
            Draw(Nothing)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTCQN.cb_Focus_SelectedIndexChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
        If MeLoadOK = False Then Exit Sub
        If AppMain.StartUpOK = False Then Exit Sub
        If _Data Is Nothing Then Exit Sub
        Try
            ' The choice is kept in the sheet's Infos, so it goes with the saved sheet.
            _Infos.Item("AnVTKoTinhCuoc", "", True) = chk_AnVTKoTinhCuoc.Checked
            ' The sheet is redrawn only when ShowHideVatTuKhongTinhCuoc reports True.
            If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                RefreshScrollMap()
                Draw(Nothing)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
        End Try
    End Sub

        Public ReadOnly Property ColumnCount() As Integer
            Get
                ' Before the sheet has data it reports 0 columns instead of failing.
                If _Data Is Nothing Then
                    Return 0
                Else
                    Return _Data.Columns.Count
                End If
            End Get
        End Property

        ''' <summary>The work item takes the river grid's data again.</summary>
        Friend Overrides Sub LayLaiGridDataHM()
            Dim sh As StringHash = AppMain.CurentHM.GridData_CuocSong(True)
        End Sub

        ''' <summary>Raises the sheet's RangeSelectionChanged for the shared grid CuocTC.cCuocTCSheet.</summary>
        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub
    End Class
End Namespace
