Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition
Imports BrameNix.mEnums
Imports RenreDex.Zendaria.WelroVan.GridFunctions

' The 1778 sheet's settings, filling, rate-table list, headings and moving about, written for it from the Dien Bien
' sheet (the same kind of sheet, near the same columns) where the 1778 files call them.
Namespace CuocTC
Partial Public Class cCuocTC_1778

        ''' <summary>
        ''' Lưu lại những VT đã được tính cước => tiết kiệm thời gian FillData
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub LuuLaiVTDaTinhCuoc()
            Try
                ' The cache is rebuilt from scratch each time so lines from an earlier fill do not
                ' survive.
                VTDaTinhCuoc = New Hashtable
                If _Data Is Nothing Then Exit Sub
                ' TH, LU and CH are title, wage and column-header rows. Sorting by RowIndex keeps
                ' a material's extra lines next to its first line.
                Dim DRS() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If DRS.Length = 0 Then Exit Sub

                Dim CurentKey As String = ""
                Dim TempKey As String
                Dim CurentValue As String = ""

                Dim MSVT, TenVT, DonVi As String

                For i As Integer = 0 To DRS.Length - 1

                    With DRS(i)

                        'Key của Dic gồm : MSVT & sp_iDataRow & TenVT &sp_iDataRow & DVTinh
                        'chuyển về kiểu chữ IN để tránh xung đột với các kiểu chữ khác nhau
                        MSVT = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("MSVT"), "")).Value, "").Trim.ToUpper
                        'Nếu MSVT trống thì bỏ qua
                        If MSVT = "" Then Continue For

                        TenVT = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("TenVT"), "")).Value, "")
                        DonVi = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("DVTinh"), "")).Value, "")
                        TempKey = MSVT & sp_iDataRow & TenVT & sp_iDataRow & DonVi

                        'Nếu TempKey khác CurentKey thì thêm CurentKey và giá trị theo MSVT vào Hashtable
                        If TempKey <> CurentKey Then
                            'Nếu CurenKey rỗng lần đầu tiên chạy và tồn tại CurentKey trong Dic thì bỏ qua vì chưa có
                            'thêm nào được thay đổi giá trị
                            If CurentKey <> "" Then
                                If Not VTDaTinhCuoc.ContainsKey(CurentKey) Then
                                    VTDaTinhCuoc.Add(CurentKey, CurentValue)
                                End If
                            End If
                            ' The whole row is stored as one string so it can be re-added later
                            ' with all its cells.
                            CurentValue = MiraLio.Converts.DataRow2Str(DRS(i), -1)
                            'Lưu lại CurentKey để kiểm tra CurentKey và TempKey ở vòng lặp sau
                            CurentKey = TempKey
                        Else
                            'Nếu bằng CurentKey thì thêm dữ liệu từ CurentRow nối tiếp vào CurentValue
                            CurentValue &= sp_oDataRow & MiraLio.Converts.DataRow2Str(DRS(i), -1)
                        End If
                    End With
                Next

                'Add Curent vào Dic vì không add ở trong Loop
                If CurentKey <> "" Then
                    If Not VTDaTinhCuoc.ContainsKey(CurentKey) Then
                        VTDaTinhCuoc.Add(CurentKey, CurentValue)
                    End If
                End If
            Catch ex As Exception
                mEEr.Report(ex, "cCuocTC_DienBien.LuuLaiVTDaTinhCuoc", "", Nothing)
            End Try
        End Sub

        Private Property LuongNCBocXep As Double
            Get
                ' With no _Infos the wage reads 0. Setting it creates _Infos.
                If _Infos Is Nothing Then Return 0
                Return Converts.ToDbl(_Infos.Item("LuongNCBocXep", 0, False), 0)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("LuongNCBocXep", "", True) = value
            End Set
        End Property

        Private Property HSDieuChinhGiaCuoc As Double
            Get
                'Dựa vào _Infos hơn là gọi từ methods để tăng tứoc độ
                If _Infos Is Nothing Then Return 1
                Return Converts.ToDbl(_Infos.Item("HSDieuChinhGiaCuoc", 1, True), 1)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("HSDieuChinhGiaCuoc", "", True) = value
            End Set
        End Property

        Private Property ThueVAT As Double
            Get
                'Dựa vào _Infos hơn là gọi từ methods để tăng tứoc độ
                If _Infos Is Nothing Then Return 0
                Return Converts.ToDbl(_Infos.Item("ThueVAT", 0, True), 0)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("ThueVAT", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' Tính toán cước cho tất cả vật tư trong bảng tính, khi nạp bảng tính lên
        ''' </summary>
        ''' <remarks></remarks>
        Public Function _FillData() As Boolean
            If Not AppMain.StartUpOK Then Return False
            Try
                Dim OKBC As Boolean = False
                If _BangCuoc IsNot Nothing Then
                    If _BangCuoc.DataLines IsNot Nothing Then
                        OKBC = _BangCuoc.DataLines.Length > 0
                    End If
                End If
                ' With no rate-table lines loaded, setting SelectedIndex to 0 raises
                ' SelectedIndexChanged unless index 0 is already selected. This call then returns
                ' True without building any rows. With an empty list it carries on with no rate
                ' table.
                If Not OKBC Then
                    If cb_DSBangCuoc.Items.Count > 0 Then
                        cb_DSBangCuoc.SelectedIndex = 0
                        Return True
                    End If
                End If
                ' The cache is taken from the current grid, so it must run before DataClear
                ' empties _Data.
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

                ' Any stored wage below 1000 is treated as unset and replaced by the interpolated
                ' base labour wage, so a smaller user value does not survive a refill.
                If LuongNCBocXep < 1000 Then
                    LuongNCBocXep = DGCollection.DGCollect.NoiSuyGiaGocNC("N1257", AppMain.CurentHM.VanBanTinhGiaNC, 0, False)
                End If
                _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương nhân công bốc dỡ:", LuongNCBocXep, "LU", "", RowIndex, 20, "", ""))
                RowIndex += 1

                'Header
                Dim NewRowData(ColIndex_MoreInfo) As Object 'Chứa dữ liệu row 1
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

                ' A locked work item gets only the title and header rows, and the call returns
                ' False. Finally still runs.
                If AppMain.CurentHM.isLock Then Return False
                ' The material list is rebuilt when it is missing, has no table or has no rows.
                If AppMain.CurentHM.CTVT Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then
                    AppMain.TaoCTVT()
                End If

                ' Only VL materials are listed, leaving out ZV999 and group TT. Sorting by MSVT
                ' puts repeated entries of one material next to each other.
                DRS = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")

                'Fill Data
                If DRS IsNot Nothing Then
                    If DRS.Length > 0 Then
                        Dim CurentGroup As String = ""
                        Dim TempGroup As String
                        Dim STT As Integer = 1
                        For i As Integer = 0 To DRS.Length - 1
                            ' Rows with the same code, name and unit add one material and one
                            ' sequence number. Only the first row of each run is filled.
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
                    _Data.AcceptChanges()
                End If
                RefreshScrollMap()
            End Try
        End Function



        Friend Function DSVLs() As Hashtable
            If _Data Is Nothing Then
                Return Nothing
            End If

            ' With no material rows the result is Nothing, not an empty table.
            Dim DRS() As DataRow = _Data.Select("Nhom='VT'")

            If DRS Is Nothing Then
                Return Nothing
            ElseIf DRS.Length = 0 Then
                Return Nothing
            End If

            Dim DSVT As New Hashtable
            Dim Key As String

            For i As Integer = 0 To DRS.Length - 1

                With DRS(i)
                    ' Each distinct code, name and unit maps to the RowIndex of its first line.
                    ' Later lines of the same material are skipped.
                    Key = Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper & sp_iDataRow & Converts.ToStr(.Item("TenVT"), "").Trim & sp_iDataRow & Converts.ToStr(.Item("DVTinh"), "").Trim
                    If Not DSVT.ContainsKey(Key) Then
                        DSVT.Add(Key, .Item("RowIndex"))
                    End If
                End With
            Next
            DRS = Nothing
            _DSVLs = DSVT
            Return DSVT
        End Function

        Private Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
            Try
                ' The row to copy is the last material row at or above the clicked row. A click
                ' above all materials adds nothing and returns False.
                Dim DRS() As DataRow = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")

                If DRS Is Nothing Then Return False
                If DRS.Length = 0 Then Return False

                Dim DR As DataRow = DRS(DRS.Length - 1)

                Dim UrAction As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                ' The table is cloned before the insert so undo can restore it. The state after
                ' the change is stored as the redo snapshot.
                If UnReDo Then UrAction = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)
                DRS = RowAdd(RowIndex + 1, 1)
                If DRS IsNot Nothing Then
                    If DRS.Length > 0 Then
                        For i As Integer = 0 To DRS.Length - 1
                            With DRS(i)
                                ' The new row takes the same code, name and unit, so
                                ' LuuLaiVTDaTinhCuoc groups it with its source material as an
                                ' extra line.
                                .Item(ColIndex_MSVT) = DR.Item(ColIndex_MSVT)
                                .Item(ColIndex_TenVT) = DR.Item(ColIndex_TenVT)
                                .Item(ColIndex_DVTinh) = DR.Item(ColIndex_DVTinh)
                            End With
                        Next
                        CalcRow(RowIndex + 1)
                    End If
                End If
                ' The work item takes the transport-charge grid's data again.
                AppMain.CurentHM.get_GridData_CuocTC(True)
                RefreshScrollMap()
                Dim g As Graphics = Nothing
                Draw(g)
                If UnReDo Then _UnRedo.Store(UrAction, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click", "", Nothing)
            End Try

        End Function

        Friend Property PPNoiSuy() As PPNoiSuyEnum
            Get
                ' A stored value ending in "can_duoi" or "can_tren" selects that method. Anything
                ' else, or no value, gives linear interpolation.
                If _Infos Is Nothing Then Return PPNoiSuyEnum.TuyenTinh
                If _Infos.Count = 0 Then Return PPNoiSuyEnum.TuyenTinh
                If Not _Infos.ContainsKey("PPNoiSuy") Then Return PPNoiSuyEnum.TuyenTinh
                Dim TempStr As String = _Infos.Item("PPNoiSuy", "", True)
                If TempStr.ToLower.EndsWith("can_duoi") Then Return PPNoiSuyEnum.Can_Duoi
                If TempStr.ToLower.EndsWith("can_tren") Then Return PPNoiSuyEnum.Can_Tren
                Return PPNoiSuyEnum.TuyenTinh
            End Get
            Set(ByVal value As PPNoiSuyEnum)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                If _Infos.ContainsKey("PPNoiSuy") Then
                    _Infos.Item("PPNoiSuy", "", True) = value.ToString
                Else
                    _Infos.Add("PPNoiSuy", value.ToString)
                End If
            End Set
        End Property


        Friend Sub RefreshDanhMucBangCuoc()
            Try
                ' The lock flag is set while the list is cleared and refilled, so selection events
                ' raised during that are meant to be ignored.
                Lock_cb_DSBangCuoc_SelectedIndexChanged = True
                cb_DSBangCuoc.Items.Clear()
                ' The rate-table folders are created if missing. Each .txt file name, without
                ' extension, becomes one list entry.
                If Not IO.Directory.Exists(ZentaLio.PathData() & "CuocVCThuCong") Then MkDir(ZentaLio.PathData() & "CuocVCThuCong")
                If Not IO.Directory.Exists(ZentaLio.PathData() & "CuocVCThuCong\Mau_DienBien") Then MkDir(ZentaLio.PathData() & "CuocVCThuCong\Mau_DienBien")
                Dim files() As String = IO.Directory.GetFiles(ZentaLio.PathData() & "CuocVCThuCong\Mau_DienBien", "*.txt")
                If files Is Nothing Then Exit Sub
                If files.Length = 0 Then Exit Sub
                For i As Integer = 0 To files.Length - 1
                    cb_DSBangCuoc.Items.Add(IO.Path.GetFileNameWithoutExtension(files(i)))
                Next
                Lock_cb_DSBangCuoc_SelectedIndexChanged = False
                ' The saved name is applied after unlocking, so a matching entry raises the
                ' selection change.
                If _Infos IsNot Nothing Then
                    If _Infos.Item("TenBangCuocTC", "", True) <> "" Then
                        cb_DSBangCuoc.Text = _Infos.Item("TenBangCuocTC", "", True)
                    End If
                End If
            Catch ex As Exception
                mEEr.Report(ex, "RefreshDanhMucBangCuocTC", "", Nothing)
            End Try
        End Sub

        Friend Sub InitNhomHang()
            ' The lists are shared with _BangCuoc, not copied. With no rate table they are an
            ' empty Hashtable and Nothing.
            NhomHangs = New Hashtable
            NhomHangsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                NhomHangs = _BangCuoc.NhomHangs
                NhomHangsArr = _BangCuoc.NhomHangsArr
            End If
        End Sub

        Friend Sub InitHinhThucVC()
            HinhThucVCs = New Hashtable
            HinhThucVCsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                HinhThucVCs = _BangCuoc.HinhThucVCs
                HinhThucVCsArr = _BangCuoc.HinhThucVCsArr
            End If
        End Sub

        Friend Sub InitTieuDeCot()

            ' The array stops at ColIndex_Nhom. Columns after it get their header values in
            ' _FillData.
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

    Private Sub Draw_TieuDeBang(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
        If StartRow <= 2 Then
            Dim Hi As Integer
            Dim rw As System.Data.DataRow()
            ' Title rows are those with Nhom='TH' from StartRow on, in RowIndex order. They are
            ' drawn only while StartRow is 2 or less.
            rw = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='TH')", "RowIndex")
            Dim w As Integer
            ' The title text spans the total width of all columns.
            For j As Integer = 0 To (ColWidths.Length - 1)
                w += ColWidth(j)
            Next
            ' L starts left of the row header by the widths of columns 0 through StartColumn, both
            ' included. For example, RowHeaderWidth 40, StartColumn 0 and ColWidth(0) 30 give
            ' L=10.
            Dim L As Integer = (RowHeaderWidth) 'Bo cot
            For j As Integer = 0 To StartColumn
                L -= ColWidth(j)
            Next
            For j As Integer = 0 To rw.Length - 1
                With rw(j)
                    Dim idx As Integer = .Item("RowIndex")
                    Hi = .Item("Height")
                    ' A negative Height skips the title text and does not advance T.
                    If Hi >= 0 Then
                        Dim s As String = BrameNix.Converts.ToStr(.Item("STT"), "")
                        Dim d As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                        d.FromStr(1, 1, s)
                        s = d.Value
                        If s <> "" Then
                            ' Row height follows the wrapped text, with minimums of 26, 20 and 24
                            ' px for rows 0, 1 and 2.
                            Hi = gr.MeasureString(s, d.Font, New SizeF(w - 3, 100), d.StringFormat).Height
                            If idx = 0 Then
                                If Hi < 26 Then Hi = 26
                            ElseIf idx = 1 Then
                                If Hi < 20 Then Hi = 20
                            ElseIf idx = 2 Then
                                If Hi < 24 Then Hi = 24
                            End If
                            'viet stt
                            Dim r As Rectangle = New Rectangle(L + 3, T + 1, w - 3, Hi - 2)
                            gr.DrawString(s, d.Font, New System.Drawing.SolidBrush(System.Drawing.Color.Black), r, d.StringFormat)
                        End If
                        Dim rh As New Rectangle(L, T, w, Hi)
                    End If
                    'STT Cot
                    Dim r2 As Rectangle = New Rectangle(-2, T, RowHeaderWidth + 4, Hi)
                    gr.DrawString((idx + 1), mFonts.HeaderFont, Brushes.Black, r2, MiraLio.mStringFormats.StrFormatBottomCenter)
                    '----------------------------------------
                    SheetView.RowAdd(idx, New System.Drawing.Rectangle(0, T, RowHeaderWidth, Hi))
                    '--------------------------
                    SheetView.ReDrawRowHeaderCell(gr, idx, T, RowHeaderWidth, Hi)
                    '------------------------
                    If Hi > 0 Then T += Hi
                    gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                End With
            Next
        End If
    End Sub

        Private Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
            ' This row is near the top, so it is drawn only when the view starts at row 3 or
            ' earlier.
            If StartRow > 3 Then Return
            ' Only the first LU row at or after StartRow is drawn.
            Dim drs() As DataRow = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='LU')", "RowIndex")
            If drs.Length = 0 Then Return
            Dim dr As DataRow
            Dim ID As Integer
            Dim H As Integer, W As Integer
            Dim L As Integer, R As Rectangle

            'LU:
            dr = drs(0)
            ID = CInt(dr("RowIndex"))
            H = dr("Height")
            ' A negative stored height hides the row: nothing is drawn or recorded. Otherwise the
            ' default height is used.
            If H < 0 Then Return
            H = DefaultRowHeight
            Dim s As String = Converts.ToStr(dr("ChiPhiKhac"), "")
            If s <> "" Then
                Dim sz As SizeF = gr.MeasureString(s, mFonts.CellFont, New SizeF(500, 30))
                W = sz.Width + 8
                ' The extra-cost text sits right-aligned, ending at the left edge of the total
                ' column. Its width is the measured width plus 8 px padding.
                L = SheetView.ColLeft(ColIndex_TongCuoc, -1) - W
                R = New Rectangle(L + 3, T + 1, W - 3, H - 2)
                gr.DrawString(s, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                R = New Rectangle(L, T, W, H)
            End If

            'Draw Header Cell:
            R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
            ' The header shows the 1-based row number.
            gr.DrawString((ID + 1), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
            L = SheetView.ColLeft(ColIndex_TongCuoc, -1)
            R = New Rectangle(L, T + 1, MyBase.ColWidth(ColIndex_TongCuoc), H - 1)
            'Draw Chính:
            Dim Value As String = Converts.ToStr(dr("TongCuoc"), "")

            ' ID picks the display form: 3 and 13 as whole amounts, 4 as a percent, 5 as a plain
            ' factor.
            Select Case ID
                Case 3, 13
                    'Error cell for empty value:
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    Value = Converts.FormatDouble(Converts.ToDbl(Value, 0), 0, False, True)
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                Case 4
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    ' A fraction is shown as a percent, e.g. 0.05 becomes "5%". Text already
                    ' ending in "%" is kept as typed.
                    If Value.EndsWith("%") = False Then Value = (100 * Converts.ToDbl(Value, 0)) & "%"
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                Case 5
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    Value = Converts.ToDbl(Value, 0)
                    ' The decimal point is swapped for AppMain.Derchar so the factor uses the
                    ' app's decimal character.
                    Value = Value.Replace(".", AppMain.Derchar)
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
            End Select
            'ADD and DRAW LINE:
            SheetView.RowAdd(ID, New Rectangle(0, T, RowHeaderWidth, H))
            SheetView.ReDrawRowHeaderCell(gr, ID, T, RowHeaderWidth, H)
            ' T advances so the next row is drawn below this one.
            If H > 0 Then T += H
            gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)

        End Sub

        Private Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
            If StartRow > 4 Then Return
            Dim s As String
            Dim W As Integer, R As Rectangle
            Dim ID As Integer
            '=============================================================================
            Dim drs() As DataRow = _Data.Select("(Nhom='CH')AND(RowIndex>=" & StartRow & ")", "RowIndex")
            If drs.Length = 0 Then Return
            ID = CInt(drs(0)("RowIndex"))
            Dim H As Integer = 0

            '-----------------------------------------------
            H = DefaultRowHeight

            '------------------------------------------------------------------------
            For j As Integer = ColIndex_State To ColIndex_TongCuoc
                ' Only columns wider than 7 px count toward the title height.
                If ColWidths(j) > 7 Then
                    s = New Range(1, 1, Converts.ToStr(drs(0)(j), "")).Value
                    If s <> "" Then
                        ' The row grows to the tallest wrapped title but never drops below
                        ' DefaultRowHeight.
                        H = Math.Max(H, gr.MeasureString(s, mFonts.BaseFonts_BaseBold, New Size(MyBase.ColWidth(j), 100)).Height)
                    End If
                End If
            Next
            '------------------------------------------------------------------------
            W = RowHeaderWidth
            For j As Integer = StartColumn To ColIndex_TongCuoc
                If ColWidths(j) > 1 Then
                    s = New Range(1, 1, Converts.ToStr(drs(0)(j), "")).Value
                    If s <> "" Then
                        R = New Rectangle(W, T, MyBase.ColWidth(j), H)
                        gr.FillRectangle(AppMain.Brush_ColTitleBG, R)
                        gr.DrawRectangle(Pens.Black, R)
                        gr.DrawString(s, mFonts.BaseFonts_BaseBold, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                    End If
                End If
                ' W advances for every column, drawn or skipped, so later titles stay aligned with
                ' their columns.
                W += MyBase.ColWidth(j)
            Next
            ' The header strip is 5 px taller than the row.
            gr.FillRectangle(HeaderGridBrush, 0, T, RowHeaderWidth, H + 5)
            R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
            gr.DrawString((ID + 1), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)

            SheetView.RowAdd(ID, New Rectangle(0, T, RowHeaderWidth, H))
            SheetView.ReDrawRowHeaderCell(gr, ID, T, RowHeaderWidth, H)
            T += H
            ' The title row height is always stored in slot 4, whatever ID is.
            RowHeights(4) = H

        End Sub

    Public Property ViewDataRowCount As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property


    Private Sub GotoCell_Home()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = 0 : Me.RangeSelected.ColumnIndex = Me.ColIndex_State : Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.StartRow = 0 : Me.StartColumn = Me.ColIndex_State
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = 0 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = 0 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_End()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.RangeSelected.ColumnIndex = Me.LastVisibleColumn
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            ' This needs at least three entries in each scroll map, so the last rows and columns
            ' are placed in view. With shorter maps the index is negative, and the exception goes
            ' to the Catch.
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3) : Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = Me.SheetView.HScrollMapIndexes(Me.StartColumn) : Me.Lock_HScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_End", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_FirstRow()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = 0 : Me.StartRow = 0
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = 0 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_LastRow()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Left()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(0) Then Exit Sub
            ' HScrollMapIndexes gives a column's position in the scroll map, so position minus 1
            ' is the previous column in that map.
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) - 1)
            If Me.RangeSelected.ColumnIndex < Me.StartColumn Then
                Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.StartColumn) - 1)
                Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value -= 1 : Me.Lock_HScrollBar1_ValueChanged = False
            End If
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Right()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 1) Then
                ' At the last column only the scroll bar advances. This is unlocked, so the
                ' ValueChanged handler moves StartColumn and redraws.
                If Me.HScrollBar1.Value < Me.HScrollBar1.Maximum Then Me.HScrollBar1.Value += 1
                Exit Sub
            End If
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) + 1)
            If Me.RangeSelected.ColumnIndex > Me.LastViewColumn Then
                Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value += 1 : Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.StartColumn) + 1) : Me.Lock_HScrollBar1_ValueChanged = False
            End If
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.Draw()
            ' This is checked again after Draw. If the selection is still past LastViewColumn, it
            ' scrolls one more step through the unlocked handler.
            If Me.LastViewColumn < Me.RangeSelected.ColumnIndex Then Me.HScrollBar1.Value += 1
            Me.DoRangeSelectionChanged()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Up()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.RowIndex = 0 Then Exit Sub
            ' The current highlight is erased before RowIndex changes. The new one is drawn only
            ' when no scroll happens, because scrolling redraws everything.
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
            Me.RangeSelected.RowCount = 1
            With Me.RangeSelected
                If .RowIndex > 0 Then
                    .RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(.RowIndex) - 1)
                    ' Rows 0 to 5 are selected across the whole span from STT to TongCuoc instead
                    ' of as a single cell.
                    If .RowIndex < 6 Then
                        .ColumnIndex = Me.ColIndex_STT : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                Else
                    .RowIndex = 0 : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                End If
            End With
            If Me.RangeSelected.RowIndex < Me.StartRow And Me.StartRow > 0 Then
                Me.VScrollBar1.Value -= 1
            Else
                Me.RangeSelected.Rectangle = Me.GetRectangle(Me.RangeSelected)
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
            End If
            Me.DoRangeSelectionChanged()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Down()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1) Then
                If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then Me.VScrollBar1.Value += 1
                Exit Sub
            End If
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
            With Me.RangeSelected
                If .RowIndex < Me.LastRowIndex Then
                    .RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(.RowIndex) + 1)
                    If .RowIndex < 6 Then
                        .ColumnIndex = Me.ColIndex_STT : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                End If
            End With
            ' When the new selection reaches past the bottom of the picture, it scrolls instead of
            ' drawing, and the scroll handler repaints.
            If Me.RangeSelected.Bottom >= Me.Pic_Main.Height AndAlso Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then
                Me.VScrollBar1.Value += 1
            Else
                With Me.RangeSelected
                    .Rectangle = Me.GetRectangle(Me.RangeSelected)
                End With
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
            End If
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Down", "", Nothing)
        Finally
            ' Runs from Finally, so the event also fires after the early Exit Sub at the last row
            ' and after a reported exception.
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    Private Sub GotoCell_FirstColumn()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.StartColumn = Me.SheetView.HScrollMap(0)
            Me.RangeSelected.ColumnIndex = Me.StartColumn
            Me.RangeSelected.RowCount = 1
            Me.RangeSelected.ColumnCount = 1
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = 0 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn", "", Nothing)
        Finally
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    Private Sub GotoCell_LastColumn()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 1)
            Me.RangeSelected.RowCount = 1
            Me.RangeSelected.ColumnCount = 1
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = Me.SheetView.HScrollMapLength - 1 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastColumn", "", Nothing)
        Finally
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        Dim rg As New Range(-1, -1, 1, 1)
        rg.RowIndex = Me.SheetView.GetRowIndexFromY(p.Y, Moving)
        Dim Nhom As String = ""
        If rg.RowIndex >= 0 Then Nhom = Me.DataRow(rg.RowIndex)("Nhom")
        ' On TH rows the click X is ignored and the whole span from STT to TongCuoc is selected. A
        ' click above all rows leaves Nhom empty, and the column then comes from X.
        If Nhom = "TH" Then
            'TieuDe
            rg.ColumnIndex = Me.ColIndex_STT : rg.ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
        ElseIf Nhom = "CH" Then
            rg.ColumnIndex = Me.SheetView.GetColumnIndexFromX(p.X, Moving)
        Else
            rg.ColumnIndex = Me.SheetView.GetColumnIndexFromX(p.X, Moving)
        End If
        rg.Rectangle = Me.GetRectangle(rg)
        Return rg
    End Function

    ''' <summary>
    ''' Returns the bounding box of both ranges, or the other range when one is not valid. For
    ''' example, rows 3–4 with column 2, plus row 6 with column 5, gives Range(3, 2, 4, 4).
    ''' </summary>
    Private Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        If Not R1.RangeOK Then
            Return R2
        ElseIf Not R2.RangeOK Then
            Return R1
        Else
            Dim minRow As Integer = System.Math.Min(R1.RowIndex, R2.RowIndex)
            Dim maxRow As Integer = System.Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
            Dim minCol As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
            Dim maxCol As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
            Dim rg As New Range(minRow, minCol, maxRow - minRow + 1, maxCol - minCol + 1)
            rg.Rectangle = Me.GetRectangle(rg)
            Return rg
        End If
    End Function

    Private Function GetRectangle(ByVal Range As Range) As Rectangle
        ' Rectangle is a structure, so Nothing here yields an empty Rectangle at 0,0.
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing
        Dim l As Integer = Me.SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim r As Integer = Me.SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim t As Integer = Me.SheetView.RowTop(Range.RowIndex, -1)
        Dim b As Integer = Me.SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(l, t, r - l, b - t)
    End Function

    Private Sub RefreshScrollMap()
        Try
            If Me.VScrollBar1 Is Nothing Then Exit Sub
            If Me.HScrollBar1 Is Nothing Then Exit Sub
            If Me.RowCount <= 0 Then Exit Sub
            Dim rows() As DataRow = Me._Data.Select("", "RowIndex")
            Me.SheetView.MakeVScrollMap(rows)

            ' The lock stops ValueChanged from redrawing while Value and Maximum are set here.
            ' With fewer than two map entries the bar is disabled at Value 0.
            Me.Lock_VScrollBar1_ValueChanged = True
            If Me.SheetView.VScrollMapLength < 2 Then
                Me.VScrollBar1.Value = 0 : Me.VScrollBar1.Maximum = 1 : Me.VScrollBar1.Enabled = False
            Else
                If Me.VScrollBar1.Maximum <> Me.SheetView.VScrollMapLength - 1 Then Me.VScrollBar1.Maximum = Me.SheetView.VScrollMapLength - 1
                If Not Me.VScrollBar1.Enabled Then Me.VScrollBar1.Enabled = True
            End If
            Me.Lock_VScrollBar1_ValueChanged = False

            Me.SheetView.MakeHScrollMap(Me.ColWidths)
            Me.Lock_HScrollBar1_ValueChanged = True
            If Me.SheetView.HScrollMapLength < 2 Then
                Me.HScrollBar1.Value = 0 : Me.HScrollBar1.Maximum = 1 : Me.HScrollBar1.Enabled = False
            Else
                If Me.HScrollBar1.Maximum <> Me.SheetView.HScrollMapLength - 1 Then Me.HScrollBar1.Maximum = Me.SheetView.HScrollMapLength - 1
                If Not Me.HScrollBar1.Enabled Then Me.HScrollBar1.Enabled = True
            End If
            Me.Lock_HScrollBar1_ValueChanged = False

            Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHNC.RefreshScrollMap", "", Nothing)
        End Try
    End Sub

    Private Sub RefreshMe()
        Me.FillData()
        ' Recalculation and drawing come before the event, so the combo is placed using the new
        ' layout.
        Me.CalcAll() : Me.Draw() : Me.DoRangeSelectionChanged()
    End Sub

    ''' <summary>
    ''' Hide mode sets Height on every row outside TH, LU and CH. Only VT rows compute cuochehe.
    ''' Other rows reuse the value from the nearest earlier VT row, so they follow that material's
    ''' visibility. Before any VT row the value is 0, which hides them. Show mode only resets rows
    ''' at Height -1. Returns False when no row matched, and then STT is not renumbered.
    ''' </summary>
    Private Function ShowHideVatTuKhongTinhCuoc(ByVal IsHide As Boolean) As Boolean
        Try
            If Me._Data Is Nothing Then Return False
            Dim rows As DataRow()
            Dim cuochehe As Double, s As String
            If IsHide Then
                rows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If rows Is Nothing Then Return False
                If rows.Length = 0 Then Return False
                For Each r As DataRow In rows
                    If BrameNix.Converts.ToStr(r("Nhom"), "") = "VT" Then
                        cuochehe = 0
                        s = BrameNix.Converts.ToStr(r(Me.ColIndex_TongCuoc), "")
                        If s <> "" Then
                            ' Only the text before the first sp_iCell separator is read as the
                            ' freight total. An empty or non-numeric total gives 0, which hides
                            ' the row.
                            s = Split(s, BrameNix.ConstDefinition.sp_iCell)(0)
                            cuochehe = BrameNix.Converts.ToDbl(s, 0)
                        End If
                    End If
                    ' Height 0 shows a row and -1 hides it, the same convention ShowHideRows uses.
                    r("Height") = IIf(cuochehe <> 0, 0, -1)
                Next
            Else
                rows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height=-1)", "RowIndex")
                If rows Is Nothing Then Return False
                If rows.Length = 0 Then Return False
                For Each r As DataRow In rows
                    r("Height") = 0
                Next
            End If

            rows = Nothing
            Me._Data.AcceptChanges()
            ' Renumbering runs after the Height changes are accepted, because ResetSTT skips rows
            ' whose Height is negative.
            Me.ResetSTT()

            Return True
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.ShowHideVatTuKoTinhCuoc", "", Nothing)
            Return False
        End Try
    End Function

    Private Sub DoRangeSelectionChanged()
        ' The first argument is the selection size as text. For example, a 3-row by 2-column
        ' selection gives "3R x 2C".
        RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
        'Combobox
        Dim vi As Boolean = False
        Try
            ' The combo is offered only on the goods group, transport mode and terrain
            ' columns. It is hidden everywhere else.
            If Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_NhomHang) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_HinhThucVC) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_DiaHinh) Then
                If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                Exit Sub
            End If

            ' vi is still False on these early exits, so Finally hides the combo.
            If Me.RangeSelected.RowIndex < 5 Then Exit Sub
            Dim r As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
            If r Is Nothing Then Exit Sub

            If Me.RangeSelected.ColumnIndex = Me.ColIndex_NhomHang Then
                ' A goods group choice is offered only on rows whose STT is above 0, which
                ' ResetSTT gives only to visible VT rows.
                If MiraLio.Converts.GetCellValue(r, Me.ColIndex_STT, 0, True) <= 0 Then
                    If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                    Exit Sub
                End If
            End If

            vi = True

            ' The lock makes the SelectedIndexChanged handler ignore the item reload and text
            ' assignment below.
            Me.Lock_cb_Focus_SelectedIndexChanged = True
            With Me.cb_Focus
                .Items.Clear()
                Select Case Me.RangeSelected.ColumnIndex
                    Case Me.ColIndex_NhomHang : .Items.AddRange(Me.NhomHangsArr)
                    Case Me.ColIndex_HinhThucVC : .Items.AddRange(Me.HinhThucVCsArr)
                    Case Me.ColIndex_DiaHinh : .Items.AddRange(Me.DiaHinhsArr)
                End Select
                .Text = MiraLio.Converts.GetCellValue(r, Me.RangeSelected.ColumnIndex, "", False)
                .Location = Me.RangeSelected.Location
                Dim W As Integer = Me.RangeSelected.Width
                ' The width is at least the measured width of "Gánh vác bộ" plus 15, so a transport
                ' choice fits even in a narrow column.
                If Me.gr IsNot Nothing Then W = Math.Max(W, Me.gr.MeasureString("Gánh vác bộ", .Font, 100).Width + 15)
                .Size = New Size(W, Me.RangeSelected.Height)
            End With
            Me.Lock_cb_Focus_SelectedIndexChanged = False
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "cCuocTC_DienBien.DoRangeSelectionChanged", "", Nothing)
        Finally
            If Me.cb_Focus IsNot Nothing Then Me.cb_Focus.Visible = vi
        End Try
    End Sub

    ''' <summary>
    ''' Numbers only visible VT rows, consecutively from 1 in RowIndex order. For example, if the
    ''' second of three VT rows is hidden, the visible ones get 1 and 2. Rows of other groups keep
    ''' their STT.
    ''' </summary>
    Private Sub ResetSTT()
        If Me._Data Is Nothing Then Exit Sub
        Dim rows() As DataRow = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
        If rows Is Nothing Then Exit Sub
        If rows.Length = 0 Then Exit Sub

        Dim i As Integer = 1
        For Each r As DataRow In rows
            If BrameNix.Converts.ToStr(r("Nhom"), "") = "VT" Then
                r("STT") = i
                i += 1
            End If
        Next
        rows = Nothing
        Me._Data.AcceptChanges()
    End Sub

End Class
End Namespace
