' Rebuilds the labour price sheet in _Data for the current item CurentHM and returns True when
' rows were produced. It clears the table and NC_GiaTrucTieps, then adds three title rows. After
' that it takes one of two layouts. For VanBanTinhGiaNC "TT152019" or "TT132021", it lists each
' labour code once with a single direct price and records that price in NC_GiaTrucTieps.
' Otherwise, it writes wage and allowance header rows and passes each code to FillDataRow, either
' in two groups or in one list. Only the second path commits the rows and lays out the sheet view
' in its Finally block.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports BrameNix.GridData
Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.TelteTro

Partial Public Class GridTinhGiaNCQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' iMa numbers every added row in order, and the TT152019 path stores it in NC_GiaTrucTieps, so
    ''' rows must be added in sheet order; iSTT is the running number shown in the STT column.
    ''' </summary>
    Private Function _FillData() As Boolean
        Dim iMa As Integer = 0
        Dim cell As MiraLio.WelroVan.Range
        Dim iSTT As Integer = 1
        Dim rowsMaNC As DataRow()
        Dim s As String = ""
        Dim sTenVT As String = ""
        Dim sDVTinh As String = ""
        Dim listMaVT As New List(Of String)
        Dim listMaNCLM As New List(Of String)

        'TenTieuDe
        Dim tieudebang As String = mTelteTro.TieuDeBang(Me.GetType.Name, -1)
        ' Whether the table held no sheet before this fill.
        Dim bChuaCoDuLieu As Boolean = (_Data Is Nothing OrElse _Data.Rows.Count < 3)
        ' bChuaCoDuLieu is read before this call, because afterwards the table is empty and the
        ' test would always succeed.
        DataClear()
        CurentHM.NC_GiaTrucTieps.Clear()

        'TieuDeBang
        If tieudebang <> "" Then
            txt_TieuDeBang = tieudebang
        End If
        ' Each title is a Range whose value, font and alignment travel together through ToStrX
        ' into the second cell; "TH" marks these rows as titles.
        cell = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        cell.Value = txt_TieuDeBang
        cell.Font = MiraLio.mFonts.TieuDeBangFont
        cell.Alignment = StringAlignment.Center
        _Data.Rows.Add(NewRowArr("", cell.ToStrX(), "", "", "", _
                                 "", "", "", "", "", "", "", "", "", "", "", "", "TH", iMa, 26, "", ""))
        iMa += 1

        'TenCT
        cell = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        cell.Value = BeginCTHeader & MyCT.TenCT
        cell.Font = MiraLio.mFonts.TenCongTrinhFont
        cell.Alignment = StringAlignment.Center
        _Data.Rows.Add(NewRowArr("", cell.ToStrX(), "", "", "", _
                                 "", "", "", "", "", "", "", "", "", "", "", "", "TH", iMa, 20, "", ""))
        iMa += 1

        'TenHM
        cell = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        cell.Value = BeginHMHeader & CurentHM.TenHM
        cell.Font = MiraLio.mFonts.TenHMFont
        cell.Alignment = StringAlignment.Center
        _Data.Rows.Add(NewRowArr("", cell.ToStrX(), "", "", "", _
                                 "", "", "", "", "", "", "", "", "", "", "", "", "TH", iMa, 20, "", ""))
        iMa += 1

        'TT152019
        If CurentHM.VanBanTinhGiaNC = "TT152019" OrElse
            CurentHM.VanBanTinhGiaNC = "TT132021" Then
            ' This layout keeps the title rows, two blank "LU" rows and three "CH" header rows, so
            ' it has the same header height as the other layout.
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", _
                                     "", "", "", "", "", "", "", "", "", "", "", "LU", iMa, -1, "", ""))
            iMa += 1
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", _
                                     "", "", "", "", "", "", "", "", "", "", "", "LU", iMa, -1, "", ""))
            iMa += 1
            _Data.Rows.Add(NewRowArr("", "STT", "Mã NC", "Tên nhân công", "Đơn vị", "Hệ số lương", _
                                     "Lương cơ bản", "Các khoản phụ cấp", _
                                     "", "", "", "", _
                                     "", "", "", IIf(isTT012015orTT052016, "Lương tháng", "Tổng lương và phụ cấp"), "Lương ngày công", "CH", iMa, 20, "", ""))
            iMa += 1
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", _
                                     "", "", "", "", "", "", _
                                     "", "", "", "", "", "CH", iMa, 20, "", ""))
            iMa += 1
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", _
                                     "", "", "", "", "", "", _
                                     "", "", "", "", "", "CH", iMa, 20, "", ""))

            ' Only the unit column gets a width here; every wage and allowance column goes to
            ' zero, so just the code, name, unit and final price columns keep space.
            ColWidths(ColIndex_DVTinh) = 70
            ColWidths(ColIndex_HSLuong) = 0
            ColWidths(ColIndex_LuongCB) = 0
            ColWidths(ColIndex_PCKhuVuc) = 0
            ColWidths(ColIndex_PCLuuDong) = 0
            ColWidths(ColIndex_TrachNhiem) = 0
            ColWidths(ColIndex_DocHai) = 0


            ColWidths(ColIndex_LuongPhu) = 0
            ColWidths(ColIndex_KhoanTrucTiep) = 0
            ColWidths(ColIndex_KhongOnDinhSX) = 0
            ColWidths(ColIndex_PCThuHut) = 0
            ColWidths(ColIndex_TongLuong) = 0

            ' Labour lines (LoaiHP='NC') outside group 'TT' come back sorted by MSVT; a code that
            ' appears on several lines is kept once in listMaVT.
            rowsMaNC = CurentHM.CTVT.Data.Select("(LoaiHP='NC')AND(VTGroup<>'TT')", "MSVT")
            If rowsMaNC IsNot Nothing Then
                If rowsMaNC.Length > 0 Then
                    For i As Integer = 0 To rowsMaNC.Length - 1
                        s = CStr(rowsMaNC(i)("MSVT"))
                        If Not listMaVT.Contains(s) Then listMaVT.Add(s)
                    Next
                End If
            End If
            ' Codes that appear only in NCLaiMays are merged in, so they get a row even when no
            ' CTVT line uses them.
            With CurentHM.NCLaiMays
                If .Count > 0 Then
                    Dim a(.Count - 1) As String
                    .Keys.CopyTo(a, 0)
                    For i As Integer = 0 To a.Length - 1
                        s = a(i)
                        If Not listMaVT.Contains(s) Then listMaVT.Add(s)
                    Next
                End If
            End With
            If listMaVT.Count > 0 Then
                listMaVT.Sort()
                For Each mNC As String In listMaVT
                    ' gNC begins as 0, so a code with no stored price is written with price 0.
                    Dim gNC As Object = 0

                    sTenVT = ""
                    sDVTinh = ""
                    'Tra tên VT, DVTinh
                    If rowsMaNC IsNot Nothing Then
                        If rowsMaNC.Length > 0 Then
                            For i As Integer = 0 To rowsMaNC.Length - 1
                                s = CStr(rowsMaNC(i)("MSVT"))
                                If mNC = s Then
                                    sTenVT = CStr(rowsMaNC(i)("TenVT"))
                                    sDVTinh = CStr(rowsMaNC(i)("DVTinh"))
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' The stored value may be a cNhanCong, and then its Ten, DonVi and Gia are
                    ' read late-bound; any other stored value is used as the price unchanged.
                    With CurentHM.NhanCongs
                        If .ContainsKey(mNC) Then
                            gNC = .Item(mNC)
                            If TypeOf (gNC) Is cNhanCong Then
                                sTenVT = gNC.Ten
                                sDVTinh = gNC.DonVi
                                gNC = gNC.Gia
                            End If
                        End If
                    End With
                    ' Under these two CachTinhGiaHTNCLaiMay settings, a code containing "CI" takes
                    ' its price from GiaTBs and writes it back into NhanCongs, replacing any
                    ' cNhanCong object there with the bare price.
                    If (CurentHM.CachTinhGiaHTNCLaiMay = "TT152019NC" Or
                        CurentHM.CachTinhGiaHTNCLaiMay = "TheoGiaTBNC: TT262015") AndAlso mNC.Contains("CI") Then
                        gNC = CurentHM.GiaTBs.Item(mNC)
                        With CurentHM.NhanCongs
                            If .ContainsKey(mNC) Then
                                .Item(mNC) = gNC
                            Else
                                .Add(mNC, gNC)
                            End If
                        End With
                    End If

                    ' iMa is raised before the row is added, so each code row gets the next number
                    ' after the last header row.
                    iMa += 1
                    _Data.Rows.Add(NewRowArr("", iSTT, mNC, sTenVT, sDVTinh, "", _
                                             "", "", _
                                             "", "", "", "", _
                                             "", "", "", "", gNC, _
                                             "", iMa, 0, "", ""))
                    'Save gNC
                    Dim mKey As String = Converts.ToStr(mNC.Trim().ToUpper & ConstDefinition.sp_iDataRow & sTenVT & ConstDefinition.sp_iDataRow & sDVTinh, "")
                    If Not CurentHM.NC_GiaTrucTieps.ContainsKey(mKey) Then
                        ' The value is the price followed by ";Q" and iMa + 1; for example, a row
                        ' added with iMa = 7 stores "<price>;Q8". Only the first row for a key is
                        ' recorded.
                        CurentHM.NC_GiaTrucTieps.Add(mKey, gNC & ";Q" & (iMa + 1))
                    End If

                    iSTT += 1
                Next
            End If
            _FillData = True
        Else
            Try
                ' The header defaults below (input wage, region) are taken again only when the
                ' table held no sheet before this fill.
                Dim LoadDuLieu As Boolean = False
                If _Data Is Nothing Then
                    LoadDuLieu = True
                ElseIf bChuaCoDuLieu Then
                    LoadDuLieu = True
                End If

                'Tinh gia TT01 va TT05
                If isTT012015orTT052016 Then
                    _PCKhuVuc_TT012015 = CurentHM.PCKhuVuc_TT012015
                    _PCKhuVuc_TT012015_ColText = CurentHM.getProperties.Item("PCKhuVuc_TT012015_ColText", "Hệ số phụ cấp", False)
                End If
                ' The visible columns are set once the TT01/TT05 allowance values and caption
                ' above are in place.
                _ShowHideColumns()

                If LoadDuLieu AndAlso DGCollection.DGCollect("") IsNot Nothing Then
                    With DGCollection.DGCollect("")
                        ' An input wage the item lacks (zero or less) is taken from the shared
                        ' DGCollect("") entry.
                        If isTT012015orTT052016 AndAlso CurentHM.MucLuongDauVao <= 0 Then
                            CurentHM.MucLuongDauVao = .MucLuongDauVao
                        End If
                    End With
                End If

                'Lương vùng
                Dim LuongTTChung As Double = CurentHM.LuongTTChung
                Dim LuongTTVung As Double = CurentHM.LuongTTVung


                'Tinh tu QD1 2015 thi lay muc luong dau vao 2015
                If isTT012015orTT052016 Then
                    ' In TT01/TT05 mode the regional figure shown and passed on is the item's
                    ' MucLuongDauVao; when that is still zero or less, 2000000 is used and written
                    ' back to the item.
                    LuongTTVung = CurentHM.MucLuongDauVao
                    If LuongTTVung <= 0 Then
                        LuongTTVung = 2000000
                        CurentHM.MucLuongDauVao = LuongTTVung
                    End If
                End If

                'Lương TT chung
                _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương tối thiểu chung:", LuongTTChung, "LU", iMa, IIf(isTT012015orTT052016, -1, 20), "", ""))
                iMa += 1
                If isTT012015orTT052016 Then
                    Dim sVung As String = CurentHM.getProperties.Item("GridTinhGiaNC.Vung")
                    ' A region already stored in the properties wins. Otherwise the wage picks one
                    ' by exact match, for example 2150000 gives "II", and any other value keeps
                    ' "III". The choice is stored, so later fills reuse it even if the wage
                    ' changes.
                    If sVung = "" Then
                        sVung = "III"
                        Select Case LuongTTVung
                            Case 1900000
                                sVung = "IV"
                            Case 2000000
                                sVung = "III"
                            Case 2150000
                                sVung = "II"
                            Case 2350000
                                sVung = "I"
                        End Select
                        CurentHM.getProperties.Item("GridTinhGiaNC.Vung") = sVung
                    End If
                    _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Mức lương đầu vào: ", LuongTTVung, "LU", iMa, 20, "", ""))
                Else
                    _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương tối thiểu vùng:", LuongTTVung, "LU", iMa, 20, "", ""))
                End If
                iMa += 1
                ' These three "CH" rows make the column header: the main captions, then the
                ' allowance captions, then the item's allowance values in the same columns.
                _Data.Rows.Add(NewRowArr("", "STT", "Mã NC", "Tên nhân công", "Đơn vị", "Hệ số lương", _
                                         "Lương cơ bản", "Các khoản phụ cấp", _
                                         "", "", "", "", _
                                         "", "", "", IIf(isTT012015orTT052016, "Lương tháng", "Tổng lương và phụ cấp"), "Lương ngày công", "CH", iMa, 20, "", ""))
                iMa += 1
                _Data.Rows.Add(NewRowArr("", "", "", "", "", "", _
                                         "", "Phụ cấp khu vực", "Phụ cấp lưu động", "Trách nhiệm", "Độc hại", "Lương phụ", _
                                         "Khoán trực tiếp", "Không ổn định SX", "Thu hút", _
                                         "", "", "CH", iMa, 36, "", ""))
                iMa += 1
                With CurentHM
                    ' In TT01/TT05 mode the area-allowance cell shows PCKhuVuc_TT012015 instead of
                    ' PCKhuVuc.
                    _Data.Rows.Add(NewRowArr("", "", "", "", "", "", _
                                             "", IIf(isTT012015orTT052016, .PCKhuVuc_TT012015, .PCKhuVuc), .PCLuuDong, .TrachNhiem, .PCDocHai, .LuongPhu, _
                                             .KhoanTrucTiep, .KhongOnDinhSX, .PCThuHut, _
                                             "", "", "CH", iMa, 20, "", ""))
                    iMa += 1
                End With

                ' A locked item keeps only its header rows; Exit Function inside Try still runs
                ' the Finally block, so the rows are committed and the view is laid out.
                If CurentHM.isLock Then
                    _FillData = False
                    Exit Function
                End If

                'Nhung NC thuoc vat tu nhung ma chua co trong chi tiet nhan cong phu (NCLaiMay)
                rowsMaNC = CurentHM.CTVT.Data.Select("(LoaiHP='NC')AND(VTGroup<>'TT')", "MSVT")
                'Quoc phong: khong sinh sinh ra lenh goi nhan cong trong he thong
                If AppMain.QuanDoiMode Then rowsMaNC = CurentHM.CTVT.Data.Select("(MSVT NOT LIKE 'QN%')AND(LoaiHP='NC')AND(VTGroup<>'TT')", "MSVT")

                Dim sMaNC As String
                If rowsMaNC IsNot Nothing Then
                    If rowsMaNC.Length > 0 Then
                        For i As Integer = 0 To rowsMaNC.Length - 1
                            sMaNC = CStr(rowsMaNC(i)("MSVT") & ConstDefinition.sp_iDataRow & rowsMaNC(i)("TenVT") & ConstDefinition.sp_iDataRow & rowsMaNC(i)("DVTinh"))
                            If Not listMaVT.Contains(sMaNC) Then listMaVT.Add(sMaNC)
                        Next
                    End If
                End If

                'Stt
                iSTT = 1

                'Nhung NC thuoc CT NC Lai May

                With CurentHM.NCLaiMays
                    If .Count > 0 Then
                        Dim a(.Count - 1) As String
                        .Keys.CopyTo(a, 0)
                        Array.Sort(a)
                        For i As Integer = 0 To a.Length - 1
                            s = a(i)
                            ' The name and unit from DGCollect go into sTenVT and sDVTinh, so
                            ' NCLaiMays keys use the same composite form as the CTVT keys above.
                            DGCollection.DGCollect.Get_TenVT_DVTinh(s, sTenVT, sDVTinh)
                            sMaNC = s & ConstDefinition.sp_iDataRow & sTenVT & ConstDefinition.sp_iDataRow & sDVTinh
                            If Not listMaNCLM.Contains(sMaNC) Then listMaNCLM.Add(sMaNC)
                        Next
                    End If
                End With
                ' When the groups are split, a "NC0" marker row starts the construction group and
                ' a "NCL0" marker row starts the machine-operator group. The operator rows are
                ' filled only when VanBanTinhGiaNC equals VanBanTinhGiaNCLaiMay, and iSTT keeps
                ' counting across both groups.
                If TachNhomNC_XayLap_LaiMay Then
                    'PT chi teit
                    _Data.Rows.Add(NewRowArr("", "", "", "Nhân công xây lắp", "", "", _
                                                            "", "", "", "", "", "", _
                                                            "", "", "", "", "", "NC0", iMa, 0, "", ""))

                    iMa += 1
                    If listMaVT.Count > 0 Then
                        listMaVT.Sort()
                        For i As Integer = 0 To listMaVT.Count - 1
                            FillDataRow(listMaVT(i), iSTT, iMa, LuongTTChung, LuongTTVung, "NC")
                            iSTT += 1
                        Next
                    End If
                    _Data.Rows.Add(NewRowArr("", "", "", "Nhân công lái máy", "", "", _
                                                            "", "", "", "", "", "", _
                                                            "", "", "", "", "", "NCL0", iMa, 0, "", ""))
                    If CurentHM.VanBanTinhGiaNC = CurentHM.VanBanTinhGiaNCLaiMay Then
                        iMa += 1
                        If listMaNCLM.Count > 0 Then
                            listMaNCLM.Sort()
                            For i As Integer = 0 To listMaNCLM.Count - 1
                                FillDataRow(listMaNCLM(i), iSTT, iMa, LuongTTChung, LuongTTVung, "NCLaiMay")
                                iSTT += 1
                            Next
                        End If
                    End If
                Else
                    ' Without the split, operator keys join listMaVT, and matching composite keys
                    ' collapse into one row. All rows are then sorted together and filled as "NC".
                    If listMaNCLM.Count > 0 Then
                        For Each sKey As String In listMaNCLM
                            If Not listMaVT.Contains(sKey) Then listMaVT.Add(sKey)
                        Next
                    End If
                    If listMaVT.Count > 0 Then
                        listMaVT.Sort()
                        For i As Integer = 0 To listMaVT.Count - 1
                            FillDataRow(listMaVT(i), iSTT, iMa, LuongTTChung, LuongTTVung, "NC")
                            iSTT += 1
                        Next
                    End If
                End If
                ' The two menu handlers are called with no sender or arguments so that their
                ' current settings are applied to the rows just built.
                mnu_CoNCLM_Click(Nothing, Nothing)
                mnu_CoNCXL_Click(Nothing, Nothing)
                If _MyParent IsNot Nothing Then _MyParent.CanTaoLai_GridGiaNC = True
                _FillData = True
            Catch ex As Exception
                ' Any failure while building is reported under this context name and the method
                ' returns False; the rows added so far stay in the table.
                mEEr.Report(ex, "GridTinhGiaM.FillData", "", Nothing)
                _FillData = False
            Finally
                ' All added rows are committed as unchanged. The column widths are then pushed to
                ' SheetView and the scroll bars are set up again for the new size, whether or not
                ' the build succeeded.
                _Data.AcceptChanges()
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                InitScrollBars()
            End Try
        End If

    End Function

End Class
