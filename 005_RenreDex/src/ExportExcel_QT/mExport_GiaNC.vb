Imports RenreDex.SG
Imports MiraLio
Imports BrameNix

Namespace ExportExcel_QT
Module mExport_GiaNC
    Friend GiaNC_Map As New Hashtable                   'Map vào hàng chi tiết Giá NC
    Private CachTinhGiaNC As String = ""
    Friend Function GiaNC_Map_Find(ByVal iHMIndex As Integer, ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, ByVal GiaGoc As Double, ByVal GiaTB As Double, ByVal HSGiaTB As Double, ByVal GiaHT As Double) As Integer
        Try
            ' -1 means no row: the map is empty, no candidate is left, or an exception occurred.
            If GiaNC_Map Is Nothing Then Return -1
            If GiaNC_Map.Count = 0 Then Return -1
            'Must using Filter function
            Dim KeystriSelect() As String
            'Cách cũ cho tốc độ rất chậm, đưa Keys vào mảng cho sử dụng Filter
            ReDim KeystriSelect(GiaNC_Map.Count - 1)
            ' Each search text is wrapped in separators so only a whole field matches; for example
            ' "NC1" does not hit "NC12". CompareMethod.Text makes the match case-insensitive.
            GiaNC_Map.Keys.CopyTo(KeystriSelect, 0)

            'Bước 1: Lọc theo MSVT, Tên, Đơn vị tính nếu có
            If MSVT <> "" Then KeystriSelect = Filter(KeystriSelect, ConstDefinition.sp_iDataRow & MSVT & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
            If TenVT <> "" Then KeystriSelect = Filter(KeystriSelect, ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
            If DVTinh <> "" Then KeystriSelect = Filter(KeystriSelect, ConstDefinition.sp_iDataRow & DVTinh & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
            '-----------------Bước 1A: Kiểm tra xem còn bao nhiêu key
            If KeystriSelect.Length = 0 Then Return -1
            ' A single survivor of the text filters is returned without checking prices. In the
            ' price filters below, a negative argument (or an HSGiaTB of 0 or less) skips that
            ' filter. The numbers 4 to 7 passed there match the positions of GiaGoc, GiaTB,
            ' HSGiaTB and GiaHT in the map key.
            If KeystriSelect.Length = 1 Then Return CType(GiaNC_Map(KeystriSelect(0)), Integer)
            '****************************************************************************
            '-----------------Bước 2: Lọc Giá gốc nếu có với sai số Eps
            If GiaGoc >= 0 Then GiaVT_FilterNUM(KeystriSelect, GiaGoc, 2, 4, False)      'Bỏ qua trường ko biết giá gốc
            '-----------------Bước 3: Lọc Giá trung bình nếu có với sai số Eps
            If GiaTB >= 0 Then GiaVT_FilterNUM(KeystriSelect, GiaTB, 2, 5, False)        'Bỏ qua trường ko biết giá trung bình
            '-----------------Bước 4: Lọc Hệ số giá TB nếu có với sai số Eps
            If HSGiaTB > 0 Then GiaVT_FilterNUM(KeystriSelect, HSGiaTB, 6, 6, False)       'HS Giá trung bình
            '-----------------Bước 5: Lọc Giá hiện trường nếu có với sai số Eps
            If GiaHT >= 0 Then GiaVT_FilterNUM(KeystriSelect, GiaHT, 2, 7, True)      'Bỏ qua trường ko biết giá hiện trường
            '-----------------Bước 5A: Kiểm tra xem còn bao nhiêu key
            If KeystriSelect.Length = 0 Then Return -1
            If KeystriSelect.Length = 1 Then Return CType(GiaNC_Map(KeystriSelect(0)), Integer)
            '-----------------Bước 6: Tìm key đầu tiên Thuộc Hạng mục, nếu không có key nào thuộc Hạng mục thì lấy cái đầu tiên
            Dim KeySelect As String = KeystriSelect(0)
            Dim ArrLV() As String
            For Ind = 0 To KeystriSelect.Length - 1
                ArrLV = Split(KeystriSelect(Ind), ConstDefinition.sp_iDataRow)
                ArrLV = Split(ArrLV(0), ";")                        'Danh sách vị trí hạng mục được split bởi ";". vd: 8;9
                'Tìm key đầu tiên thuộc HM
                For Ind1 = 0 To ArrLV.Length - 1
                    If ArrLV(Ind1) = iHMIndex.ToString Then
                        GoTo Tim_tiep_theo
                    End If
                Next
                ' Candidates whose hạng mục list (field 0) lacks iHMIndex are overwritten by the
                ' marker and then removed by the excluding Filter below. The comparison is exact,
                ' so "18" does not match 8.
                KeystriSelect(Ind) = "AAAAAAAAAAAA"
Tim_tiep_theo:
            Next
            KeystriSelect = Filter(KeystriSelect, "AAAAAAAAAAAA", False, CompareMethod.Text)
            ' If no candidate belongs to the hạng mục, KeySelect keeps the first candidate saved
            ' before the loop.
            If KeystriSelect.Length > 0 Then KeySelect = KeystriSelect(0)
            '-----------------Bước 7: Lấy hàng chi tiết
            Return CInt(GiaNC_Map(KeySelect))
        Catch ex As Exception
            mEEr.Report(ex, "GiaNC_Map_Find", "", Nothing)
            Return -1
        End Try
    End Function

    Friend Function Write_GiaNC(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            Dim Row_Begin As Integer = 4                                        'Hàng bắt đầu
            'Lập "GiaNC_Map" để chức năng Nhập đơn giá tự động có thể tìm ra được 
            'CHỈ ÁP DỤNG CHO TÍNH CHẾ ĐỘ CHỌN VẬT TƯ 1 CẤP
            GiaNC_Map.Clear()
            Dim WSh As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets.Item("Giá NC")
            If WSh Is Nothing Then Return False
            '----------------------Nạp Giá NC vào bảng Keys
            Dim DataRows() As DataRow
            Dim dtGiaNC As DataTable
            Dim TmpStr As String
            Dim ArrKey() As String              'Các Key sẽ đc đưa vào đây để sort
            Dim MSVT As String
            Dim CachLapHM_VT_Keys As New Hashtable
            Dim KeyVT As String


            Dim LonHon1SC As Boolean = False    'Chỉ cần 1 hạng mục có mã trên 1 số ký tự thì cho toàn bộ là có (Print ra thì kiểm tra nguồn)
            For Ind = 0 To HMDatas.Length - 1
                dtGiaNC = HMDatas(Ind).Datas("GridGiaNC")                                     'Load giá NC trước.
                ' The pricing method belongs to the hạng mục and goes into every key built from
                ' its rows.
                CachTinhGiaNC = HMDatas(Ind).DatasInfos("GridGiaNC")
                If Not dtGiaNC Is Nothing Then
                    DataRows = dtGiaNC.Select("", "MSVT")                                   'Sắp xếp theo mã vật tư
                    If Not DataRows Is Nothing AndAlso DataRows.Length > 0 Then
                        For Dr_Ind = 0 To DataRows.Length - 1
                            'Bỏ qua dòng không có mã
                            MSVT = Converts.ToStr(DataRows(Dr_Ind).Item("MSVT"), "").Trim().ToUpper()
                            If MSVT = "" Then GoTo Ko_dua_vao_he_thong
                            'Tổng hợp Keys
                            KeyVT = DataRows(Dr_Ind).Item("MSVT") & ConstDefinition.sp_iDataRow & ConstDefinition.sp_iDataRow _
                                & DataRows(Dr_Ind).Item("TenVT") & ConstDefinition.sp_iDataRow _
                                & DataRows(Dr_Ind).Item("DVTinh") & ConstDefinition.sp_iDataRow _
                                & Checks.GetCellDouble(DataRows(Dr_Ind).Item("GiaGoc"), 0) & ConstDefinition.sp_iDataRow _
                                & Checks.GetCellDouble(DataRows(Dr_Ind).Item("GiaTB"), 0) & ConstDefinition.sp_iDataRow _
                                & Checks.GetCellDouble(DataRows(Dr_Ind).Item("HSGiaTB"), 0) & ConstDefinition.sp_iDataRow _
                                & "0" & ConstDefinition.sp_iDataRow _
                                & Checks.GetCellDouble(DataRows(Dr_Ind).Item("GiaHT"), 0) & ConstDefinition.sp_iDataRow _
                                & CachTinhGiaNC
                            'Nếu Key đã tồn tại thì nối thêm vị trí hạng mục dạng ";"
                            If Not CachLapHM_VT_Keys.ContainsKey(KeyVT) Then
                                ' KeyVT fields are: 0 MSVT, 1 empty, 2 name, 3 unit, 4 GiaGoc, 5
                                ' GiaTB, 6 HSGiaTB, 7 a fixed "0", 8 GiaHT, 9 pricing method.
                                ' Because the method is in the key, one item priced two ways gives
                                ' two rows. Because MSVT leads the key, Array.Sort orders rows by
                                ' code.
                                CachLapHM_VT_Keys.Add(KeyVT, Ind.ToString)
                            Else
                                ' Identical keys from several hạng mục share one row. For example,
                                ' a key found in hạng mục 0 and 3 gets the value "0;3", and only
                                ' the first index is used for linking.
                                CachLapHM_VT_Keys(KeyVT) &= ";" & Ind.ToString
                            End If
                            ' Only in QuanDoiMode: a single "QN" code in any hạng mục switches on
                            ' both group title rows.
                            If AppMain.QuanDoiMode AndAlso MSVT.StartsWith("QN") Then LonHon1SC = True
Ko_dua_vao_he_thong:
                        Next
                    End If
                End If
            Next
            With WSh
                .WindowInfo.DisplayZeros = False        'Hide zero values on worksheet
                ' With no labour rows, only the zero display is changed and True is returned.
                If CachLapHM_VT_Keys.Keys.Count = 0 Then Return True
                ReDim ArrKey(CachLapHM_VT_Keys.Keys.Count - 1)
                CachLapHM_VT_Keys.Keys.CopyTo(ArrKey, 0)
                Array.Sort(ArrKey)
                If LonHon1SC Then ArrKey = ArrKey.OrderBy(Function(k) k.Trim().ToUpper().StartsWith("QN")).ToArray()
                ' Text format keeps codes such as "0012" from turning into numbers.
                .Range("C5:C" & Row_Begin + ArrKey.Length).NumberFormat = "@"       'Chọn format là Text cho cột C
                Dim ArrCL() As String
                Dim LoaiVT As String, Ten_VT As String, DVTinh As String, GiaGoc As Double, GiaTB As Double, HSGiaTB As Double, GiaHT As Double
                Dim ViTriHMInd As Integer
                Dim Cot As Integer

                Dim Row_Begin_HM As Integer = Row_Begin         'Hàng bắt đầu dữ liệu
                Dim Ada As New WelroVan.Range(-1, -1, 0, 0)
                Dim CachTinhVisible(10) As Integer       'Chỉ xuất hiện cột ( cách tính giá ) nào nếu 1 trong các hạng mục có 
                'Xem có hạng mục nào sử dụng cách tính giá trực tiếp không
                Dim bExistCTGVT As Boolean = False

                'Chèn dòng tiêu đề Quân đội (nếu có)
                Dim ht_ThuongBinh As Boolean = False
                Dim dsQuanDoi As New List(Of Integer)
                ' The ordinary-labour title takes the first data row. The military title is
                ' written once, just before the first sorted key starting with "QN".
                If LonHon1SC Then 'Chèn một dòng tiêu đề
                    With WSh.Cells(Row_Begin, 4)
                        .Value = AppMain.QuanDoiMode_TenNhomNCThuong
                        .Font.Color = Color.Blue : .Font.Bold = True
                        dsQuanDoi.Add(Row_Begin)
                        Row_Begin += 1
                    End With
                End If

                For Ind = 0 To ArrKey.Length - 1
                    ArrCL = Split(ArrKey(Ind), ConstDefinition.sp_iDataRow)        'Tách các trường của Key

                    'Điền thông tin chung
                    MSVT = ArrCL(0)
                    'Nếu MSVT bắt đầu = QN thì chèn dòng tiêu đề nhóm quân đội (một lần)
                    If LonHon1SC And Not ht_ThuongBinh Then
                        If MSVT.Trim().ToUpper().StartsWith("QN") Then
                            With WSh.Cells(Row_Begin, 4)
                                .Value = AppMain.QuanDoiMode_TenNhomNCQuanDoi
                                .Font.Color = Color.Blue : .Font.Bold = True
                                dsQuanDoi.Add(Row_Begin)
                                Row_Begin += 1
                                ht_ThuongBinh = True
                            End With
                        End If
                    End If
                    '1. Loại vật tư
                    LoaiVT = ArrCL(1)
                    '2. Tên vật tư
                    Ten_VT = ArrCL(2)
                    '3. ĐVTính
                    DVTinh = ArrCL(3)
                    '4. Giá gốc
                    GiaGoc = Converts.ToDbl(ArrCL(4), 0)
                    '5. Giá trung bình
                    GiaTB = Converts.ToDbl(ArrCL(5), 0)
                    '6. Hệ số giá trung bình
                    HSGiaTB = Converts.ToDbl(ArrCL(6), 0)
                    '7. giá hiện trường = 0 vì nó được tính TT
                    Converts.ToDbl(ArrCL(7), 0)
                    '8. Giá hiện trường
                    GiaHT = Converts.ToDbl(ArrCL(8), 0)
                    ' Field 7 is the fixed "0" written into every key and is not used. The real
                    ' GiaHT is field 8 and the pricing method is field 9.
                    CachTinhGiaNC = ArrCL(9)

                    'Vị trí hạng mục đầu tiên chứa Key
                    ViTriHMInd = Converts.ToInt(Split(CachLapHM_VT_Keys(ArrKey(Ind)), ";")(0), 0)
                    ' Map key layout that GiaNC_Map_Find reads back. Field 0 is the ";"-joined
                    ' hạng mục indexes, then MSVT, name and unit, then GiaGoc and GiaTB rounded to
                    ' 2 decimals, HSGiaTB to 6 and GiaHT to 2. The stored value is the zero-based
                    ' sheet row.
                    TmpStr = CachLapHM_VT_Keys(ArrKey(Ind)) & ConstDefinition.sp_iDataRow _
                            & MSVT & ConstDefinition.sp_iDataRow _
                            & Ten_VT & ConstDefinition.sp_iDataRow _
                            & DVTinh & ConstDefinition.sp_iDataRow _
                            & EtaMath.mMath.Round(GiaGoc, 2) & ConstDefinition.sp_iDataRow _
                            & EtaMath.mMath.Round(GiaTB, 2) & ConstDefinition.sp_iDataRow _
                            & EtaMath.mMath.Round(HSGiaTB, 6) & ConstDefinition.sp_iDataRow _
                            & EtaMath.mMath.Round(GiaHT, 2)
                    ' When two rows produce the same lookup key, the first row is kept.
                    If Not GiaNC_Map.ContainsKey(TmpStr) Then GiaNC_Map.Add(TmpStr, Row_Begin)
                    .Cells(Row_Begin, 1).Value = Ind + 1
                    For Cot = 2 To 10
                        TmpStr = ArrCL(Cot - 2)
                        Ada = New WelroVan.Range(1, 1, TmpStr)
                        Select Case Cot
                            Case 2, 3, 4, 5
                                .Cells(Row_Begin, Cot).Value = Ada.Value
                            Case 6, 7
                                .Cells(Row_Begin, Cot).Value = Converts.ToDbl(Ada.Value, 0)
                            Case 8
                                ' The default 1 applies only when the coefficient text does not
                                ' convert to a number.
                                .Cells(Row_Begin, Cot).Value = Converts.ToDbl(Ada.Value, 1)     'Mặc định mọi loại là 100% hiện trường
                            Case 9
                                ' SpreadsheetGear Cells are zero-based but A1 formulas are
                                ' one-based, hence Row_Begin + 1. The first data row, index 4,
                                ' gives "=H5*I5".
                                .Cells(Row_Begin, Cot).Formula = "=Hz*Iz".Replace("z", Row_Begin + 1)
                            Case 10
                                Select Case CachTinhGiaNC
                                    Case "NhapTay"
                                        .Cells(Row_Begin, Cot).Formula = "=H" & Row_Begin + 1
                                    Case "TinhTrucTiep"
                                        GiaHT = Converts.ToDbl(Ada.Value, 0)
                                        .Cells(Row_Begin, Cot).Value = GiaHT
                                        mExport_TinhGiaNC.TinhGiaNC_SheetVisible = True
                                        'Rồi đi tìm thôi
                                        If mExport_TinhGiaNC.TinhGiaNC_VTMap.ContainsKey(ViTriHMInd & ">" & MSVT) Then
                                            TmpStr = mExport_TinhGiaNC.TinhGiaNC_CotGiaNC & (Converts.ToInt(mExport_TinhGiaNC.TinhGiaNC_VTMap(ViTriHMInd & ">" & MSVT), 0) + 1)
                                            If Math.Abs(Converts.ToDbl(WBV.ActiveWorkbook.Worksheets("Tính giá NC").Range(TmpStr).Value, 0) - GiaHT) <= 1 Then
                                                TmpStr = "='" & "Tính giá NC" & "'!" & TmpStr
                                                .Cells(Row_Begin, Cot).Formula = TmpStr
                                                .Cells(Row_Begin, Cot).Font.Color = Color.Blue
                                            Else
                                                .Cells(Row_Begin, Cot).Font.Color = mMath.getErrorColor
                                            End If
                                        ElseIf mExport_TinhGiaNC.TinhGiaNC_VTMap.ContainsKey(ViTriHMInd & ">" & MSVT & ">" & "XL") Then
                                            TmpStr = mExport_TinhGiaNC.TinhGiaNC_CotGiaNC & (Converts.ToInt(mExport_TinhGiaNC.TinhGiaNC_VTMap(ViTriHMInd & ">" & MSVT & ">" & "XL"), 0) + 1)
                                            If Math.Abs(Converts.ToDbl(WBV.ActiveWorkbook.Worksheets("Tính giá NC").Range(TmpStr).Value, 0) - GiaHT) <= 1 Then
                                                TmpStr = "='" & "Tính giá NC" & "'!" & TmpStr
                                                .Cells(Row_Begin, Cot).Formula = TmpStr
                                            End If
                                        Else
                                            .Cells(Row_Begin, Cot).Value = GiaHT        'Giá nhân công hiện tại
                                        End If
                                    Case "NhanHeSo"
                                        .Cells(Row_Begin, Cot).Formula = "=H" & Row_Begin + 1 & "*I" & Row_Begin + 1
                                End Select
                            Case Else
                                .Cells(Row_Begin, Cot).Value = Ada.Value
                        End Select
                    Next
                    ' CachTinhVisible is indexed by zero-based column (7 = H, 8 = I, 10 = K). A
                    ' column stays visible if any row's method uses it.
                    If CachTinhGiaNC = "NhapTay" Then
                        CachTinhVisible(7) = 1           'Để sau này ẩn cột "cách tính Visible"
                    ElseIf CachTinhGiaNC = "TinhTrucTiep" Then
                        CachTinhVisible(10) = 1           'Để sau này ẩn cột "cách tính Visible"
                        bExistCTGVT = True
                    ElseIf CachTinhGiaNC = "NhanHeSo" Then
                        CachTinhVisible(7) = 1           'Để sau này ẩn cột "cách tính Visible"
                        CachTinhVisible(8) = 1           'Để sau này ẩn cột "cách tính Visible"
                        CachTinhVisible(10) = 1           'Để sau này ẩn cột "cách tính Visible"
                    End If
                    Row_Begin += 1
                Next
                'Vẽ viền bảng dữ liệu
                mSGFunctions.SetBorders(.Range("A5:K" & Row_Begin), CType(0, SpreadsheetGear.BorderWeight), CType(6, SpreadsheetGear.LineStyle))
                .Range("B5:B" & Row_Begin).HorizontalAlignment = SpreadsheetGear.HAlign.Center     'Set chiều ngang là middle
                .Range("F5:F" & Row_Begin).HorizontalAlignment = SpreadsheetGear.HAlign.Center     'Set chiều ngang là middle
                mSGFunctions.SetNumberFormat(.Range("G5:G" & Row_Begin), "###,###,###,##0")    'Set Number Format
                mSGFunctions.SetNumberFormat(.Range("K5:K" & Row_Begin), "###,###,###,##0")    'Set Number Format
                mSGFunctions.SetNumberFormat(.Range("I5:I" & Row_Begin), "###,###,###.000")    'Set Number Format

                mSGFunctions.AnHeSoBang1(WSh, "I", 4, Row_Begin)             'ẩn cột a

                For Ind = 1 To 6      'Luôn hiện 6 cột đầu tiên
                    CachTinhVisible(Ind) = 1           'Để sau này ẩn cột "cách tính Visible"
                Next

                ' This must come after the loop above, which sets index 3 visible. Indexes 0 and 9
                ' are never set to 1, so columns A and J are always hidden.
                CachTinhVisible(3) = 0      'Ẩn cột C

                For Ind = 0 To CachTinhVisible.Length - 1
                    If CachTinhVisible(Ind) = 0 Then
                        .Range("[col]5:[col]5".Replace("[col]", mMath.ABCHex(Ind))).EntireColumn.Hidden = True
                    Else
                        .Range("[col]5:[col]5".Replace("[col]", mMath.ABCHex(Ind))).EntireColumn.Hidden = False
                    End If
                Next

                ' The calculation sheet is hidden unless at least one row uses TinhTrucTiep.
                If bExistCTGVT = False Then WBV.ActiveWorkbook.Worksheets("Tính giá NC").Visible = SpreadsheetGear.SheetVisibility.Hidden
                'Tô màu các ô nhập liệu
                .Range("G" & Row_Begin_HM + 1 & ":I" & Row_Begin).Interior.Color = AppMain.EnableCellColor
                .UsedRange.Font.Name = AppMain.DefaultFontName

                'Set trang in
                Dim ColIn_End As Integer = 7
                ' The print area ends at the last visible column. Columns 1 to 6 are always
                ' visible, so the start value 7 is always replaced.
                For Ind = 0 To CachTinhVisible.Length - 1
                    If CachTinhVisible(Ind) = 1 Then
                        ColIn_End = Ind
                    End If
                Next
                mSGFunctions.PageSetup(WSh, mMath.ABCHex(ColIn_End), False, 100, "Dự toán Eta 2012", "Trang &P", "", "", "", 1, 4, 54, 54)

                ' Row_Begin - 1 is the zero-based index of the last written row.
                mSGFunctions.FormatGiaVTColor(WSh, 2, 6, 7, 4, Row_Begin - 1)

            End With
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaNC.Write_GiaNC", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This gives the same output as Write_GiaNC; no per-hạng-mục split is done here.
    ''' </summary>
    Friend Function Write_GiaNC_TachHM(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Return Write_GiaNC(HMDatas, WBV)
    End Function

End Module
End Namespace
