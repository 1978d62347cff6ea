' Builds and recalculates the 1778 manual-transport sheet, whose rows live in _Data and whose
' rates come from the loaded rate table _BangCuoc. _FillData clears the sheet, adds three title
' rows, a labour-price row and a column-header row, then adds one line per material of the item
' and runs CalcAll. CalcAll writes the norms and totals of the material lines and then passes each
' material's total on to the item's price collection. The combo-box handler writes the chosen
' group, mode or terrain into a line, derives its dependent cells, and then recalculates and
' redraws the sheet. The Init routines point the sheet's lookup lists at the rate table's own
' lists, and RefreshDanhMucBangCuoc fills the table list from the Mau_1778 folder, so a rate table
' has to be loaded before lines are calculated.
Namespace CuocTC
    ''' <summary>
    ''' The calculation of a material line of the 1778 manual-transport sheet and its two toolbar handlers, written
    ''' from their callers. A line's norms follow the rate table (cBieuCuocTC_1778) of its goods group.
    ''' </summary>
    Partial Public Class cCuocTC_1778

        ''' <summary>
        ''' For each material line: DMBocXep, DM10mDau and DM10mTiep take the group's norms times the transport
        ''' mode's coefficient; HSDiaHinh from the table when the line has none; TongDM = DMBocXep + DM10mDau +
        ''' further steps over CuLy x HSDiaHinh x DM10mTiep (every started step when the distance is not
        ''' interpolated, PPNoiSuy other than TuyenTinh), nothing but loading for CuLy 0; TongCuoc = TongDM x
        ''' HSQuyDoiDonVi x loading labour price x adjustment factor + ChiPhiKhac (per unit of the material).
        ''' </summary>
        Friend Overrides Function CalcAll() As Boolean
            Try
                ' Returning from inside the Try still runs the Finally block, so the
                ' price-collection update is attempted even when there is no sheet data.
                If _Data Is Nothing Then Return False
                ' TH, LU and CH tag the title, labour and header rows that _FillData writes, so
                ' this leaves only material lines, taken in display order.
                Dim drs() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                Dim LuongNC As Double = Me.LuongNCBocXep
                Dim HSDC As Double = Me.HSDieuChinhGiaCuoc
                ' Linear interpolation passes False; every other method makes DinhMuc count a
                ' started step as a whole one.
                Dim RoundUp As Boolean = (PPNoiSuy <> BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh)
                For Each r As DataRow In drs
                    Dim NhomHang As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_NhomHang, "", False), "").Trim
                    Dim HinhThucVC As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_HinhThucVC, "", False), "").Trim
                    Dim DiaHinh As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_DiaHinh, "", False), "").Trim
                    ' The sheet has no mode-coefficient column, so the coefficient is looked up
                    ' again from the mode name on every recalculation.
                    Dim HSHT As Double = _BangCuoc.HeSoHinhThucVC(HinhThucVC)
                    Dim HSDH As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSDiaHinh, 0, True), 0)
                    ' A zero or negative coefficient counts as unset: the terrain's table value
                    ' replaces it and is written back. A positive coefficient typed in, or one set
                    ' by picking a terrain, is kept.
                    If HSDH <= 0 Then HSDH = _BangCuoc.HeSoDiaHinh(DiaHinh) : r(ColIndex_HSDiaHinh) = HSDH
                    ' An empty conversion cell means the material is already in the goods group's
                    ' unit (factor 1).
                    Dim HSQD As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSQuyDoiDonVi, 1, True), 1)
                    Dim CuLy As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_CuLy, 0, True), 0)
                    Dim ChiPhiKhac As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_ChiPhiKhac, 0, True), 0)
                    ' The three displayed norms are all scaled by the mode coefficient, matching
                    ' the scaling of TongDM below.
                    r(ColIndex_DMBocXep) = _BangCuoc.DMBocXep(NhomHang) * HSHT
                    r(ColIndex_DM10mDau) = _BangCuoc.DMCuLyDau(NhomHang) * HSHT
                    r(ColIndex_DM10mTiep) = _BangCuoc.DMCuLyTiep(NhomHang) * HSHT
                    ' The terrain coefficient stretches the distance before the lookup. For
                    ' example, CuLy 25 with HSDiaHinh 1.2 is looked up as 30 m, and the resulting
                    ' norm is then multiplied by the mode coefficient.
                    Dim TongDM As Double = _BangCuoc.DinhMuc(NhomHang, CuLy * HSDH, True, RoundUp) * HSHT
                    r(ColIndex_TongDM) = TongDM
                    ' With TongDM 0.5, HSQD 1, LuongNC 200000, HSDC 1.1 and ChiPhiKhac 0, this
                    ' gives 0.5 x 1 x 200000 x 1.1 = 110000.
                    r(ColIndex_TongCuoc) = TongDM * HSQD * LuongNC * HSDC + ChiPhiKhac
                Next
                Return True
            Catch ex As Exception
                ' Any failure, including a call on a rate table that is not loaded, is reported
                ' here, and the lines already processed keep their new values.
                BrameNix.mEEr.Report(ex, "cCuocTC_1778.CalcAll", "", Nothing)
                Return False
            Finally
                ' As the other manual sheets, the item keeps the sheet (GridData_CuocTC, which File > Save writes) and each
                ' material's total goes to the material price sheet (VL_CuocTC, "price<>row").
                If AppMain.CurentHM IsNot Nothing Then AppMain.CurentHM.SetGiaCollections(AppMain.CurentHM.VL_CuocTC, _Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "TongCuoc") : LayLaiGridDataHM()
            End Try
        End Function

        ''' <summary>The terrains of the loaded rate table (shared with it, not copied).</summary>
        Friend Sub InitDiaHinhs()
            ' Starts from an empty table, so with no rate table loaded DiaHinhs is empty rather
            ' than Nothing and DiaHinhsArr is Nothing.
            DiaHinhs = New Hashtable
            DiaHinhsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                DiaHinhs = _BangCuoc.DiaHinhs
                DiaHinhsArr = _BangCuoc.DiaHinhsArr
            End If
        End Sub

        ''' <summary>Brings rate tables (.txt) into PathData\CuocVCThuCong\Mau_1778 and refreshes the list.</summary>
        Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
            ' The table list is rebuilt only when TaiBangCuoc reports that it brought something
            ' in.
            If mCuocTC.TaiBangCuoc("Mau_1778") Then RefreshDanhMucBangCuoc()
        End Sub

        ''' <summary>Hides (or shows again) the materials whose transport costs nothing.</summary>
        Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
            ' These guards skip the change raised while the form is loading, during startup, or
            ' with no sheet.
            If MeLoadOK = False Then Exit Sub
            If AppMain.StartUpOK = False Then Exit Sub
            If _Data Is Nothing Then Exit Sub
            Try
                ' The choice is stored in _Infos before it is applied, so it is kept even if
                ' showing or hiding the rows fails.
                _Infos.Item("AnVTKoTinhCuoc", "", True) = chk_AnVTKoTinhCuoc.Checked
                ' The scroll map and the drawing are refreshed only when the call reports a
                ' change.
                If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                    RefreshScrollMap()
                    Draw(Nothing)
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocTC_1778.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
            End Try
        End Sub

    Private Sub cb_Focus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_Focus.SelectedIndexChanged
        ' The flag suppresses this handler while code itself is setting the combo box.
        If Lock_cb_Focus_SelectedIndexChanged Then Exit Sub
        Try
            If cb_Focus.Visible = False Then Exit Sub
            If RangeSelected Is Nothing Then Exit Sub
            ' Rows 0 to 4 hold the title, labour and header rows that _FillData writes, so only
            ' rows from 5 onward are material lines.
            If RangeSelected.RowIndex < 5 Then Exit Sub
            ' Only the goods-group, transport-mode and terrain cells take their value from this
            ' combo box.
            If RangeSelected.ColumnIndex <> ColIndex_NhomHang AndAlso RangeSelected.ColumnIndex <> ColIndex_HinhThucVC _
                AndAlso RangeSelected.ColumnIndex <> ColIndex_DiaHinh Then Exit Sub
            Dim r As System.Data.DataRow = DataRow(RangeSelected.RowIndex)
            If r Is Nothing Then Exit Sub
            Dim s As String = cb_Focus.Text
            ' The raw combo text is stored, and the cases below derive the dependent cells from
            ' it.
            r(RangeSelected.ColumnIndex) = s
            Dim mavt As String = MiraLio.Converts.GetCellValue(r, ColIndex_MSVT, "", False)
            Dim tenvt As String = MiraLio.Converts.GetCellValue(r, ColIndex_TenVT, "", False)
            Dim dvT As String = MiraLio.Converts.GetCellValue(r, ColIndex_DVTinh, "", False)
            Select Case RangeSelected.ColumnIndex
                Case ColIndex_NhomHang
                    'tinh lai HSQuyDoiDonVi
                    Dim nhom As String = MiraLio.Converts.GetCellValue(r, ColIndex_NhomHang, "", False)
                    ' The rate table's default indexer gives the group's unit, which is also kept
                    ' in the DVNhomHang cell.
                    Dim dvNhom As String = _BangCuoc(nhom)
                    r(ColIndex_DVNhomHang) = dvNhom
                    ' Converts the material's own unit to the group's unit, giving 0 when no
                    ' conversion is known.
                    Dim quyDoi As Double = MiraLio.Converts.HSQuyDoiDonVi(dvT, dvNhom, 0, tenvt)
                    If quyDoi <= 0 AndAlso dvNhom.Trim.ToLower = "tấn" Then
                        'xu ly truong hop dac biet ton kem, ton xam: tinh quy doi
                        Dim vti As EtaData.StringHash = DGCollection.DGCollect.VTInfos(mavt)
                        If vti IsNot Nothing AndAlso vti.ContainsKey("TyTrong") Then
                            ' The material's TyTrong is used as the factor when the group is
                            ' measured in tonnes and no unit conversion exists.
                            quyDoi = BrameNix.Converts.ToDbl(vti("TyTrong", 0, False), 0)
                        End If
                    End If
                    ' The factor is stored even when it is still 0.
                    r(ColIndex_HSQuyDoiDonVi) = quyDoi
                Case ColIndex_HinhThucVC
                    ' The sheet has no coefficient column: CalcAll reads the mode's coefficient from the table.
                Case ColIndex_DiaHinh
                    If DiaHinhs IsNot Nothing AndAlso DiaHinhs.ContainsKey(s) Then
                        ' Each terrain entry is tab-separated, with its coefficient in the second
                        ' field. A comma is turned into a dot before parsing, so "1,5" becomes
                        ' 1.5, and CalcAll keeps the value because it is positive.
                        Dim sp() As String = Split(DiaHinhs(s), vbTab)
                        If sp.Length > 1 Then r(ColIndex_HSDiaHinh) = BrameNix.Converts.ToDbl(sp(1).Trim.Replace(",", "."), 0)
                    End If
            End Select
            ' Every line is recalculated, not just the edited one, and the totals are passed on
            ' again.
            CalcAll()
            Draw(Nothing)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTCQN.cb_Focus_SelectedIndexChanged", "", Nothing)
        End Try
    End Sub

        ''' <summary>
        ''' Tính toán cước cho tất cả vật tư trong bảng tính, khi nạp bảng tính lên
        ''' </summary>
        ''' <remarks></remarks>
        Public Function _FillData() As Boolean
            ' Nothing is built before startup has finished.
            If Not AppMain.StartUpOK Then Return False
            Try
                Dim OKBC As Boolean = False
                If _BangCuoc IsNot Nothing Then
                    If _BangCuoc.DataLines IsNot Nothing Then
                        ' A table counts as loaded only when it has at least one data line.
                        OKBC = _BangCuoc.DataLines.Length > 0
                    End If
                End If
                ' With no rate-table lines loaded, setting SelectedIndex to 0 raises
                ' SelectedIndexChanged unless index 0 is already selected, which loads the first
                ' table; the rows are then built on it. With an empty list it carries on with no
                ' rate table.
                If Not OKBC Then
                    If cb_DSBangCuoc.Items.Count > 0 Then
                        cb_DSBangCuoc.SelectedIndex = 0
                    End If
                End If
                ' This runs before DataClear, while the previous rows still exist.
                LuuLaiVTDaTinhCuoc()

                ' Resets the scroll start so the rebuilt sheet is shown from its first cell.
                StartRow = 0
                StartColumn = 0
                DataClear()
                'Thêm Tiêu đề bảng và các thông tin hạng mục công trình vào bảng tính
                Dim RowIndex As Integer = 0
                Dim rg As New Range(-1, -1, 0, 0)
                Dim DRS() As DataRow
                Dim TieuDeBang As String = RenreDex.Zendaria.TelteTro.mTelteTro.TieuDeBang("CuocTC", -1)
                ' A non-empty saved title replaces the current one; otherwise the current title is
                ' kept.
                If TieuDeBang <> "" Then txt_TieuDeBang = TieuDeBang
                rg = New Range(-1, -1, 0, 0)
                rg.Value = txt_TieuDeBang
                rg.Font = MiraLio.mFonts.TieuDeBangFont
                rg.Alignment = StringAlignment.Center
                ' The title is stored as a formatted Range string and tagged TH so that CalcAll
                ' skips it. This row gets height 26, and the next two title rows get 20.
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 26, "", ""))
                RowIndex += 1

                rg = New Range(-1, -1, 0, 0)
                rg.Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
                rg.Font = MiraLio.mFonts.TenCongTrinhFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
                RowIndex += 1

                rg = New Range(-1, -1, 0, 0)
                rg.Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
                rg.Font = MiraLio.mFonts.TenHMFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
                RowIndex += 1

                ' A labour price below 1000 counts as unset and is replaced by the interpolated
                ' base price for code N1257 under the item's labour pricing document.
                If LuongNCBocXep < 1000 Then
                    LuongNCBocXep = DGCollection.DGCollect.NoiSuyGiaGocNC("N1257", AppMain.CurentHM.VanBanTinhGiaNC, 0, False)
                End If
                ' The labour price sits in this LU row, and CalcAll reads it back through
                ' LuongNCBocXep.
                _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương nhân công bốc dỡ:", LuongNCBocXep, "LU", "", RowIndex, 20, "", ""))
                RowIndex += 1

                'Header
                Dim NewRowData(ColIndex_MoreInfo) As Object 'Chứa dữ liệu row 1
                ' The column titles are built on first use.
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

                ' For a locked item the sheet keeps only its title and header rows; the Finally
                ' block still accepts the changes and refreshes the scroll map.
                If AppMain.CurentHM.isLock Then Return False
                ' The material list is rebuilt when it is missing, has no table, or has no rows.
                If AppMain.CurentHM.CTVT Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then
                    AppMain.TaoCTVT()
                End If

                ' The rows are material lines, excluding code ZV999 and group TT, sorted by code.
                DRS = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")

                'Fill Data
                If DRS IsNot Nothing Then
                    If DRS.Length > 0 Then
                        Dim CurentGroup As String = ""
                        Dim TempGroup As String
                        Dim STT As Integer = 1
                        For i As Integer = 0 To DRS.Length - 1
                            ' Only the previous row is compared, so a run of rows with equal code,
                            ' name and unit yields one line. For example, A/x, A/x, A/y gives two
                            ' lines numbered 1 and 2.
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
                If _Data IsNot Nothing Then
                    ' This runs on every exit, including the locked early return, so the rebuilt
                    ' rows all start out unchanged.
                    _Data.AcceptChanges()
                End If
                RefreshScrollMap()
            End Try
        End Function

        Friend Sub RefreshDanhMucBangCuoc()
            Try
                ' The flag stops the clearing and refilling below from firing the list's change
                ' handler and loading a table.
                Lock_cb_DSBangCuoc_SelectedIndexChanged = True
                cb_DSBangCuoc.Items.Clear()
                ' Both folder levels are created when missing, so GetFiles always has a folder to
                ' read.
                If Not IO.Directory.Exists(ZentaLio.PathData() & "CuocVCThuCong") Then MkDir(ZentaLio.PathData() & "CuocVCThuCong")
                If Not IO.Directory.Exists(ZentaLio.PathData() & "CuocVCThuCong\Mau_1778") Then MkDir(ZentaLio.PathData() & "CuocVCThuCong\Mau_1778")
                Dim files() As String = IO.Directory.GetFiles(ZentaLio.PathData() & "CuocVCThuCong\Mau_1778", "*.txt")
                If files Is Nothing Then Exit Sub
                If files.Length = 0 Then Exit Sub
                For i As Integer = 0 To files.Length - 1
                    ' Items are file names without the .txt extension.
                    cb_DSBangCuoc.Items.Add(IO.Path.GetFileNameWithoutExtension(files(i)))
                Next
                ' The lock is lifted before the saved table name is restored, so that change can
                ' load the table through the list's handler.
                Lock_cb_DSBangCuoc_SelectedIndexChanged = False
                If _Infos IsNot Nothing Then
                    ' An empty saved name leaves the list with no selection.
                    If _Infos.Item("TenBangCuocTC", "", True) <> "" Then
                        cb_DSBangCuoc.Text = _Infos.Item("TenBangCuocTC", "", True)
                    End If
                End If
            Catch ex As Exception
                mEEr.Report(ex, "RefreshDanhMucBangCuocTC", "", Nothing)
            End Try
        End Sub

        Friend Sub InitNhomHang()
            ' Follows the same pattern as InitDiaHinhs: the lists are empty when no table is
            ' loaded, and otherwise the table's own lists are used.
            NhomHangs = New Hashtable
            NhomHangsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                NhomHangs = _BangCuoc.NhomHangs
                NhomHangsArr = _BangCuoc.NhomHangsArr
            End If
        End Sub

        Friend Sub InitHinhThucVC()
            ' Follows the same pattern as InitDiaHinhs, for the transport modes.
            HinhThucVCs = New Hashtable
            HinhThucVCsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                HinhThucVCs = _BangCuoc.HinhThucVCs
                HinhThucVCsArr = _BangCuoc.HinhThucVCsArr
            End If
        End Sub

        Friend Sub InitTieuDeCot()

            ' The titles cover indexes 0 to ColIndex_Nhom, and the Nhom title is left empty.
            ReDim txt_TieuDeCot(ColIndex_Nhom)

            txt_TieuDeCot(ColIndex_State) = "State"
            txt_TieuDeCot(ColIndex_STT) = "STT"
            txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
            txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
            txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"

            txt_TieuDeCot(ColIndex_NhomHang) = "Nhóm hàng"
            txt_TieuDeCot(ColIndex_DVNhomHang) = "Đơn vị nhóm hàng"
            txt_TieuDeCot(ColIndex_HSQuyDoiDonVi) = "HS quy đổi đơn vị"
            txt_TieuDeCot(ColIndex_DiaHinh) = "Địa hình"
            txt_TieuDeCot(ColIndex_HSDiaHinh) = "HS địa hình"
            txt_TieuDeCot(ColIndex_HinhThucVC) = "Hình thức VC"
            txt_TieuDeCot(ColIndex_DMBocXep) = "ĐM bốc xếp"
            txt_TieuDeCot(ColIndex_DM10mDau) = "ĐM 10m đầu"
            txt_TieuDeCot(ColIndex_DM10mTiep) = "ĐM 10m tiếp"
            txt_TieuDeCot(ColIndex_CuLy) = "Cự ly (m)"
            txt_TieuDeCot(ColIndex_TongDM) = "Tổng định mức"
            txt_TieuDeCot(ColIndex_ChiPhiKhac) = "Chi phí khác (đ)"

            txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước"
            txt_TieuDeCot(ColIndex_Nhom) = ""
        End Sub

        ''' <summary>Raises the sheet's RangeSelectionChanged for the shared grid cCuocTCSheet.</summary>
        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub
    End Class
End Namespace
