' Builds and edits a freight-cost sheet stored in the DataTable _Data, with one row per material
' and columns for goods group, unit conversion, source, transport mode, distance, rate and total
' cost. _FillData rebuilds the sheet in a fixed order: it snapshots existing material rows with
' LuuLaiVTDaTinhCuoc, clears the table, adds the title and header rows, then adds one row per
' distinct material from the current item's material table and runs CalcAll. Settings such as the
' VAT rate, adjustment coefficient and interpolation method are kept in the shared string hash
' _Infos. Goods groups and transport modes are copied from the selected cost table _BangCuoc by
' InitNhomHang and InitHinhThucVC. The list of cost tables is read from text files on disk by
' RefreshDanhMucBangCuoc.
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.EtaUnReDo
Imports MiraLio.EtaDataTable
Imports MiraLio.Interfaces
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports BrameNix.ZentaLio

Namespace CuocTC
Partial Public Class cCuocTC_DongThap
    Inherits cCuocTCSheet
    Implements iSoltaVex


#Region "Properties"

#End Region

#Region "Columns Collections"


    'Các cột để lưu trữ thông tin cần thiết'

#End Region

#Region "Các control"
#End Region

#Region "Function hỗ trợ cho import từ file"
    ''' <summary>
    ''' Splits a block of serialized lines (rows separated by sp_oDataRow, cells by sp_iDataRow) and
    ''' appends each line to _Data. RowIndex is passed ByRef, so the caller's counter keeps
    ''' advancing across calls. Each line needs at least eight cells; a shorter line raises an
    ''' exception, which is caught and gives False, and rows added before it stay in the table.
    ''' </summary>
    Private Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
        Try
            ' An empty block adds no rows, leaves RowIndex unchanged and returns False.
            If (CuocLines = "") Then Return False
            Dim Lines() As String = Split(CuocLines, sp_oDataRow)
            Dim Items() As String
            Dim MSVT As String
            Dim TenVT As String
            Dim DVTinh As String
            Dim NhomHang As String
            Dim DonViNhomHang As String = ""
            Dim HSQuyDoiSangDVNhomHang As Double
            Dim i As Integer

            Dim aDataRow As String()
            For i = 0 To Lines.Length - 1
                Items = Split(Lines(i), sp_iDataRow)
                ' Slot 5 is read here as the material code; when it is empty, the same slot is
                ' overwritten below with the detected group, so lines that already carry a code
                ' are added with their cells untouched.
                MSVT = Items(5).Trim
                If Not MSVT = "" Then
                    GoTo NextLine
                End If
                'Trong trường hợp import không có mã vật liệu hoặc nhóm hàng thì tự Auto detect nhóm hàng'

                TenVT = Items(3)
                DVTinh = Items(4)

                ' The group is guessed from the material name; an empty result sends the line
                ' straight to NextLine, so it is still added but without group data.
                NhomHang = AutoDetectNhomHang(TenVT, NhomHangs)
                If NhomHang = "" Then
                    GoTo NextLine
                End If

                ' Groups are loaded lazily from _BangCuoc; when no cost table is set, the hash
                ' stays empty and every detected group fails the ContainsKey test below.
                If NhomHangs Is Nothing Then
                    InitNhomHang()
                End If

                If (NhomHangs.Count = 0) Then
                    InitNhomHang()
                End If

                If NhomHangs.ContainsKey(NhomHang) = False Then
                    GoTo NextLine
                End If
                ' A group entry is a tab-separated string whose second field is the group's unit;
                ' with fewer than two fields DonViNhomHang keeps the value from an earlier line,
                ' or "" on the first line.
                aDataRow = Split(BrameNix.Converts.ToStr(NhomHangs.Item(NhomHang)), vbTab)

                If aDataRow.Length >= 2 Then
                    DonViNhomHang = aDataRow(1).Trim
                End If


                ' The conversion factor from the material's own unit to the group unit is written
                ' back as text into slot 7, beside the group in slot 5 and the group unit in slot
                ' 6.
                HSQuyDoiSangDVNhomHang = MiraLio.Converts.HSQuyDoiDonVi(DVTinh, DonViNhomHang)

                Items(5) = NhomHang
                Items(6) = DonViNhomHang
                Items(7) = CStr(HSQuyDoiSangDVNhomHang)

NextLine:

                ' Only the first line of a block receives the sequence number STT in slot 1, so a
                ' material spread over several lines shows a single number.
                If i = 0 Then
                    Items(1) = CStr(STT)
                End If

                Items(ColIndex_RowIndex) = CStr(RowIndex)
                _Data.Rows.Add(Items)
                RowIndex = RowIndex + 1
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cCuocTC_DongThap_CaoBang.FillDataRow_CuocLines")
            Return False
        End Try
       
    End Function
#End Region

#Region "Function Tách riêng phần xử lý lưu lại VTDaTinhCuoc"
    ''' <summary>
    ''' Caches the current material rows in VTDaTinhCuoc before the table is cleared, keyed by code,
    ''' name and unit joined with sp_iDataRow, each value being the serialized rows joined with
    ''' sp_oDataRow. Only consecutive rows (by RowIndex) with the same key form one entry: for keys
    ''' A, A, B, A the entry A holds the first two rows, B holds one, and the last A run is dropped
    ''' because A already exists.
    ''' </summary>
    Friend Overrides Sub LuuLaiVTDaTinhCuoc()
        'VTDaTinhCuoc: Lưu trữ danh sách các vật tư đã được tính cước'
        'VTDaTinhCuoc("MSVT<>TenVT<>DVTinh(Viết là MSVT<=>TenVT<=>DVTinh)")="RowData1<=>RowData2<=>...."'
        Try
            ' The hash is reset first, so an early exit leaves an empty cache rather than one from
            ' an earlier fill.
            VTDaTinhCuoc = New Collections.Hashtable
            'Init'
            If _Data Is Nothing Then Exit Sub
            ' Title (TH), blank (LU) and header (CH) rows are excluded; sorting by RowIndex keeps
            ' rows of the same material adjacent when they were entered together.
            Dim aRows() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            If aRows.Length = 0 Then Exit Sub

            Dim MSVT As String
            Dim TenVT As String
            Dim DVTinh As String
            Dim MaVTKey As String 'MaVTKey= MSVT & TenVT & DVTinh'
            Dim MaVTKey_Temp As String = "" 'Tìm trong hash đã lưu trước đó không'
            Dim RowData_Temp As String = ""
            Dim i As Integer
            For i = 0 To aRows.Length - 1
                ' Each cell is passed through WelroVan.Range and its Value read back, so the key
                ' uses the cell value; only the code is trimmed and upper-cased, so name or unit
                ' differing in case or spaces give separate keys.
                MSVT = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(aRows(i).Item("MSVT"))).Value).Trim.ToUpper
                ' A row with an empty code is skipped without closing the current run, so
                ' blank-code rows between two A rows do not split the A entry.
                If MSVT = "" Then GoTo NextRow
                TenVT = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(aRows(i).Item("TenVT"))).Value)
                DVTinh = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(aRows(i).Item("DVTinh"))).Value)
                MaVTKey = MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh
                ' On a key change the finished run is stored, then a new run starts with this row.
                If Not MaVTKey = MaVTKey_Temp Then
                    If Not MaVTKey_Temp = "" Then
                        If Not VTDaTinhCuoc.ContainsKey(MaVTKey_Temp) Then
                            VTDaTinhCuoc.Add(MaVTKey_Temp, RowData_Temp)
                        End If
                    End If
                    RowData_Temp = MiraLio.Converts.DataRow2Str(aRows(i))
                    MaVTKey_Temp = MaVTKey
                Else
                    RowData_Temp &= sp_oDataRow & MiraLio.Converts.DataRow2Str(aRows(i))
                End If
NextRow:
            Next

            ' The final run is never followed by a key change, so it is stored here.
            If Not MaVTKey_Temp = "" Then
                If Not VTDaTinhCuoc.ContainsKey(MaVTKey_Temp) Then
                    VTDaTinhCuoc.Add(MaVTKey_Temp, RowData_Temp)
                End If
            End If

        Catch ex As Exception
            mEEr.Report(ex, "cCuocTC_DongThap.LuuLaiVTDaTinhCuoc")
        End Try

    End Sub
#End Region

#Region "Các hàm riêng cho Công Trình"
    ''' <summary>
    ''' Each of these properties is stored in _Infos; the getter returns its default (0 here) when
    ''' _Infos is missing or the value does not convert, and the setter creates _Infos on first use.
    ''' </summary>
    Friend Overrides Property LuongNCBocXep As Double
        Get
            If _Infos Is Nothing Then Return 0
            Return BrameNix.Converts.ToDbl(_Infos("LuongNCBocXep", 0), 0)
        End Get
        Set(ByVal value As Double)
            If _Infos Is Nothing Then _Infos = New EtaData.StringHash("")
            _Infos("LuongNCBocXep") = value

        End Set
    End Property
    ''' <summary>
    ''' The default is 1, a neutral coefficient, unlike the 0 defaults of the other two properties.
    ''' </summary>
    Friend Overrides Property HSDieuChinhGiaCuoc As Double
        Get
            If _Infos Is Nothing Then Return 1
            Return BrameNix.Converts.ToDbl(_Infos("HSDieuChinhGiaCuoc", 1), 1)
        End Get
        Set(ByVal value As Double)
            If _Infos Is Nothing Then _Infos = New EtaData.StringHash("")
            _Infos("HSDieuChinhGiaCuoc") = value

        End Set
    End Property
    Friend Overrides Property ThueVAT As Double
        Get
            If _Infos Is Nothing Then Return 0
            Return BrameNix.Converts.ToDbl(_Infos("ThueVAT", 0), 0)
        End Get
        Set(ByVal value As Double)
            If _Infos Is Nothing Then _Infos = New EtaData.StringHash("")
            _Infos("ThueVAT") = value
        End Set
    End Property

#End Region

#Region "Chức năng cơ bản"
''' <summary>
''' Returns False when startup did not finish, when the item is locked (after the title and header
''' rows are built) or on an exception; in every case but the startup check the Finally block still
''' runs.
''' </summary>
Public Function _FillData() As Boolean
    If AppMain.StartUpOK = False Then Return False
    Try
        Dim NewRow As System.Data.DataRow
        NewRow = Nothing

        ' With no table loaded, choosing the list's first table loads it (SelectedIndexChanged), as 1778 does; the rows
        ' are then built on it (the goods groups were empty, so a drop-down cell showed an error box).
        If (_BangCuoc.DataLines Is Nothing OrElse _BangCuoc.DataLines.Length = 0) AndAlso cb_DSBangCuoc.Items.Count > 0 Then cb_DSBangCuoc.SelectedIndex = 0

        ' The total-cost column is fixed to sheet column O for this sheet.
        _Infos("CotTongCuoc") = "O"

        ' Must run before DataClear, or the cache would be built from an already empty table.
        LuuLaiVTDaTinhCuoc()
        StartRow = 0
        StartColumn = 0

        DataClear()

        Dim CurRowIndex As Integer = 0

        Dim r As New WelroVan.Range
        'Add row tieu de bang'
        Dim TieuDe As String = Zendaria.TelteTro.mTelteTro.TieuDeBang("CuocTC")
        If Not TieuDe = "" Then
            txt_TieuDeBang = TieuDe
        End If
        r = New WelroVan.Range
        r.Value = txt_TieuDeBang
        r.Font = MiraLio.mFonts.TieuDeBangFont
        r.Alignment = StringAlignment.Center
        r.VAlignment = StringAlignment.Center
        ' Position 16 of NewRowArr is the Nhom marker TH and positions 18 and 19 are RowIndex and
        ' row height (26 here), so title rows are ignored by LuuLaiVTDaTinhCuoc, VLCount and
        ' DSVLs.
        _Data.Rows.Add(NewRowArr("", r.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", CurRowIndex, 26, "", ""))
        CurRowIndex += 1

        r = New WelroVan.Range
        r.Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
        r.Font = mFonts.TenCongTrinhFont
        r.Alignment = StringAlignment.Center
        _Data.Rows.Add(NewRowArr("", r.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", CurRowIndex, 20, "", ""))
        CurRowIndex += 1

        r = New WelroVan.Range
        r.Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
        r.Font = mFonts.TenHMFont
        r.Alignment = StringAlignment.Center
        _Data.Rows.Add(NewRowArr("", r.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", CurRowIndex, 20, "", ""))
        CurRowIndex += 1

        ' An empty TH row of height 14 separates the titles from the column header.
        _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", CurRowIndex, 14, "", ""))
        CurRowIndex += 1

        ' The row array has ColIndex_MoreInfo + 1 cells; the captions fill the first ColIndex_Nhom
        ' + 1 of them and the rest are set below.
        Dim aRowData(ColIndex_MoreInfo) As Object
        Dim i As Integer
        If txt_TieuDeCot Is Nothing Then
            InitTieuDeCot()
        End If
        For i = 0 To txt_TieuDeCot.Length - 1
            aRowData(i) = txt_TieuDeCot(i)
        Next

        ' CH marks the column-header row, which LuuLaiVTDaTinhCuoc excludes.
        aRowData(ColIndex_Nhom) = "CH"
        aRowData(ColIndex_RowIndex) = CurRowIndex
        aRowData(ColIndex_Height) = 38
        aRowData(ColIndex_LastTime) = ""
        aRowData(ColIndex_MoreInfo) = ""

        _Data.Rows.Add(aRowData)
        CurRowIndex += 1


        ' A locked item shows titles and headers only, with no material rows and no CalcAll.
        If (AppMain.CurentHM.isLock) Then
            Return False
        End If

        ' The material table is rebuilt when it is missing, has no data, or has zero rows.
        If AppMain.CurentHM.CTVT Is Nothing Then
            AppMain.TaoCTVT()
        Else
            If AppMain.CurentHM.CTVT.Data Is Nothing Then
                AppMain.TaoCTVT()
            Else
                If AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then
                    AppMain.TaoCTVT()
                End If
            End If
        End If

        ' Only materials of type VL are taken, excluding code ZV999 and group TT, sorted so that
        ' repeated materials sit next to each other.
        Dim aVLs() As DataRow = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT, TenVT, DVTinh")
        If aVLs Is Nothing Then GoTo NextActive
        If aVLs.Length = 0 Then GoTo NextActive
        Dim VTCurent As String = ""
        Dim cvCurent As String
        Dim STT As Integer = 1
        For i = 0 To aVLs.Length - 1
            cvCurent = aVLs(i).Item("MSVT") & "<>" & aVLs(i).Item("TenVT") & "<>" & aVLs(i).Item("DVTinh")
            ' Materials are sorted by MSVT, TenVT and DVTinh, and only the first row of each consecutive
            ' MSVT<>TenVT<>DVTinh run is filled. STT counts distinct materials, not source rows.
            If Not cvCurent = VTCurent Then
                FillDataRow(aVLs(i), STT, CurRowIndex)
                STT += 1
                VTCurent = cvCurent
            End If
        Next
NextActive:
        ' CalcAll runs even when no materials were found, because the empty cases jump to
        ' NextActive.
        CalcAll()

        NewRow = DataRow(10)
        If Not NewRow Is Nothing Then
            If MiraLio.Converts.CellValue(NewRow, ColIndex_CuLy, 0, True) = 0 Then

            End If

       
        End If

        Return True
    Catch ex As Exception
        mEEr.Report(ex, "GridCuocTC.FillData")
        Return False
    Finally
        ' Accepting changes on every exit path makes the rebuilt rows count as unmodified, and the
        ' scroll map follows the new row count.
        _Data.AcceptChanges()
        RefreshScrollMap()
    End Try
End Function
 
    Private Sub InitTenBangCuoc()
        Dim tenbangcuocTC_Current As String = ""
        If AppMain.CurentHM IsNot Nothing Then
            tenbangcuocTC_Current = AppMain.CurentHM.VL_TenBangCuocTC
        End If
        ' When the item has no saved table name, index 0 is selected if the list holds an entry.
        ' The name comparison ignores case.
        If cb_DSBangCuoc.SelectedIndex = -1 Then
            If Not tenbangcuocTC_Current = "" Then
                cb_DSBangCuoc.Text = tenbangcuocTC_Current
            ElseIf cb_DSBangCuoc.Items.Count > 0 Then
                cb_DSBangCuoc.SelectedIndex = 0
            End If
        Else
            If Not tenbangcuocTC_Current = "" Then
                ' A selection whose text differs from the saved name is replaced by the saved
                ' name.
                If Not CStr(cb_DSBangCuoc.Items.Item(cb_DSBangCuoc.SelectedIndex)).ToLower = tenbangcuocTC_Current.ToLower Then
                    cb_DSBangCuoc.Text = tenbangcuocTC_Current
                End If
            Else
                ' With a selection but no saved name, the list is reset to its first entry.
                cb_DSBangCuoc.SelectedIndex = 0
            End If
        End If
    End Sub
#End Region

#Region "Các hàm tiện ích"
    ''' <summary>
    ''' Counts material rows (Nhom 'VT'); title and header rows never count.
    ''' </summary>
    Friend Function VLCount() As Integer
        If _Data Is Nothing Then Return 0
        Dim aRows() As DataRow = _Data.Select("Nhom='VT'")
        If aRows Is Nothing Then Return 0
        Dim i As Integer = aRows.Length
        aRows = Nothing
        Return i
    End Function
    ''' <summary>
    ''' Maps each material key (upper-cased code, name and unit, all trimmed and joined with
    ''' sp_iDataRow) to the RowIndex of the first row met with that key, and caches the result in
    ''' _DSVLs. With no material rows it returns Nothing and leaves _DSVLs as it was.
    ''' </summary>
    Friend Overrides Function DSVLs() As Collections.Hashtable
        If _Data Is Nothing Then Return Nothing
        Dim aRows() As DataRow = _Data.Select("Nhom='VT'")
        If aRows Is Nothing Then Return Nothing
        If aRows.Length = 0 Then Return Nothing
        Dim aDSVLs As New Collections.Hashtable
        Dim i As Integer

        Dim MaVTKey As String
        For i = 0 To aRows.Length - 1
            With aRows(i)
                MaVTKey = BrameNix.Converts.ToStr(.Item("MSVT")).Trim.ToUpper & sp_iDataRow & BrameNix.Converts.ToStr(.Item("TenVT")).Trim & sp_iDataRow & BrameNix.Converts.ToStr(.Item("DVTinh")).Trim
                If Not aDSVLs.ContainsKey(MaVTKey) Then
                    aDSVLs.Add(MaVTKey, .Item("RowIndex"))
                End If
            End With
        Next
        aRows = Nothing
        _DSVLs = aDSVLs
        Return aDSVLs

    End Function
    ''' <summary>
    ''' Inserts one row just below RowIndex that repeats the code, name and unit of the nearest
    ''' material row at or above RowIndex. Example: with material rows at 8 and 10 and RowIndex 12,
    ''' the new row takes position 13 and copies row 10. Undo gets snapshots of the table before and
    ''' after the insertion.
    ''' </summary>
    Friend Overrides Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
        Try


            ' When no material row lies at or above RowIndex, nothing is inserted and the method
            ' returns False.
            Dim aVLRows() As DataRow = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")
            If aVLRows Is Nothing Then Return False
            If aVLRows.Length = 0 Then Return False
            Dim rowVT As DataRow = aVLRows(aVLRows.Length - 1)
            Dim item As cEtaUnReDoItem = Nothing
            If UnReDo Then item = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data))
            Dim i As Integer
            aVLRows = RowAdd(RowIndex + 1, 1)
            If Not aVLRows Is Nothing Then
                If aVLRows.Length > 0 Then
                    For i = 0 To aVLRows.Length - 1
                        With aVLRows(i)
                            .Item(ColIndex_MSVT) = rowVT.Item(ColIndex_MSVT)
                            .Item(ColIndex_TenVT) = rowVT.Item(ColIndex_TenVT)
                            .Item(ColIndex_DVTinh) = rowVT.Item(ColIndex_DVTinh)
                        End With
                    Next
                    ' Only the new row is recalculated, not the whole sheet.
                    CalcRow(RowIndex + 1)
                End If
            End If

            AppMain.CurentHM.get_GridData_CuocTC(True)
            RefreshScrollMap()
            Dim gr As System.Drawing.Graphics = Nothing
            Draw(gr)
            If UnReDo Then _UnRedo.Store(item, mDataTable.Clone(_Data))
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click")
        End Try
    End Function

#End Region


#Region "Các biến lưu trữ thêm cho hiển thị"
    ''' <summary>
    ''' Returns 0 when no table is loaded.
    ''' </summary>
    Public ReadOnly Property ColumnCount() As Integer
        Get
            If _Data Is Nothing Then Return 0
            Return _Data.Columns.Count

        End Get
    End Property
#End Region

#Region "Thay đổi tên bảng cước"


    ''' <summary>
    ''' The method is stored as its enum name; the getter matches by case-insensitive suffix, so any
    ''' text ending in "can_duoi" or "can_tren" selects that method and anything else, or no entry,
    ''' gives TuyenTinh.
    ''' </summary>
    Friend Overrides Property PPNoiSuy As mEnums.PPNoiSuyEnum
        Get
            If _Infos Is Nothing Then Return mEnums.PPNoiSuyEnum.TuyenTinh
            If _Infos.Count = 0 Then Return mEnums.PPNoiSuyEnum.TuyenTinh
            If _Infos.ContainsKey("PPNoiSuy") = False Then Return mEnums.PPNoiSuyEnum.TuyenTinh
            Dim s As String = _Infos.Item("PPNoiSuy")
            If s.ToLower.EndsWith("can_duoi") Then Return mEnums.PPNoiSuyEnum.Can_Duoi
            If s.ToLower.EndsWith("can_tren") Then Return mEnums.PPNoiSuyEnum.Can_Tren
            Return mEnums.PPNoiSuyEnum.TuyenTinh
        End Get
        Set(ByVal value As mEnums.PPNoiSuyEnum)
            If _Infos Is Nothing Then _Infos = New EtaData.StringHash("")
            If _Infos.ContainsKey("PPNoiSuy") Then
                _Infos.Item("PPNoiSuy") = value.ToString
            Else
                _Infos.Add("PPNoiSuy", value.ToString)
            End If
        End Set
    End Property


#End Region
    'Phiên bản bảng cước'


    Friend Property BangCuoc() As cBieuCuocTC_DongThap
        Get
            Return _BangCuoc
        End Get
        Set(ByVal value As cBieuCuocTC_DongThap)
            _BangCuoc = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the cost-table list from the .txt file names in PathData()\CuocVCThuCong\Mau_Chung,
    ''' creating both folders when absent. The selection handler is blocked while the list is
    ''' cleared and filled, then unblocked before the saved name TenBangCuocTC is applied, so that
    ''' the final selection reaches the handler.
    ''' </summary>
    Friend Sub RefreshDanhMucBangCuoc()
        Try
            Lock_cb_DSBangCuoc_SelectedIndexChanged = True

            cb_DSBangCuoc.Items.Clear()
            If Not System.IO.Directory.Exists(PathData() & "CuocVCThuCong") Then
                MkDir(PathData() & "CuocVCThuCong")
            End If
            If Not System.IO.Directory.Exists(PathData() & "CuocVCThuCong\Mau_Chung") Then
                MkDir(PathData() & "CuocVCThuCong\Mau_Chung")
            End If
            Dim fls() As String = System.IO.Directory.GetFiles(PathData() & "CuocVCThuCong\Mau_Chung", "*.txt")
            If fls Is Nothing Then Exit Sub
            If fls.Length = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To fls.Length - 1
                cb_DSBangCuoc.Items.Add(System.IO.Path.GetFileNameWithoutExtension(fls(i)))
            Next

            Lock_cb_DSBangCuoc_SelectedIndexChanged = False

            If Not _Infos Is Nothing Then
                If Not _Infos.Item("TenBangCuocTC", "") = "" Then
                    cb_DSBangCuoc.Text = _Infos.Item("TenBangCuocTC", "")
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "RefreshDanhMucBangCuocTC")
        End Try
    End Sub

    ''' <summary>
    ''' NhomHangs and NhomHangsArr take the cost table's own objects by reference; with no table
    ''' they become an empty hash and Nothing.
    ''' </summary>
    Friend Sub InitNhomHang()
        Try
            'Tham khảo bảng cước
            NhomHangs = New Collections.Hashtable
            NhomHangsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                NhomHangs = _BangCuoc.NhomHangs
                NhomHangsArr = _BangCuoc.NhomHangsArr
            End If
        Catch ex As Exception
            mEEr.Report(ex, "cCuocTC_DongThap.InitNhomHang")
        End Try
    End Sub
    'HinhThucVCs('MaHinhThucVC'<=>TenHinhThucVC)=HSDonGia'
    Friend Sub InitHinhThucVC()
        ' Same pattern as InitNhomHang: an empty hash and Nothing when no cost table is set,
        ' otherwise the table's own objects.
        HinhThucVCs = New Collections.Hashtable
        HinhThucVCsArr = Nothing

        If _BangCuoc IsNot Nothing Then
            HinhThucVCs = _BangCuoc.HinhThucVCs
            HinhThucVCsArr = _BangCuoc.HinhThucVCsArr
        End If
    End Sub
#Region "Các biến cục bộ cho màn hình"
    Friend Sub InitTieuDeCot()

        ' ReDim to ColIndex_Nhom gives ColIndex_Nhom + 1 captions, one per column up to the Nhom
        ' column, whose caption is left empty.
        ReDim txt_TieuDeCot(ColIndex_Nhom)
        'Bản cước đồng tháp'
        txt_TieuDeCot(ColIndex_State) = "State"

        txt_TieuDeCot(ColIndex_STT) = "STT"

        txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
        txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
        txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"
        txt_TieuDeCot(ColIndex_NhomHang) = "Nhóm hàng"
        txt_TieuDeCot(ColIndex_DVNhomHang) = "Đơn vị nhóm hàng"
        txt_TieuDeCot(ColIndex_HSQuyDoiDonVi) = "HS quy đổi đơn vị"
        txt_TieuDeCot(ColIndex_NguonMua) = "Nguồn mua"
        txt_TieuDeCot(ColIndex_HinhThucVC) = "Hình thức vận chuyển"
        txt_TieuDeCot(ColIndex_HSHinhThucVC) = "HS Hình thức VC"
        txt_TieuDeCot(ColIndex_CuLy) = "Cự ly (m)"
        txt_TieuDeCot(ColIndex_GiaCuoc) = "Giá cước"
        txt_TieuDeCot(ColIndex_ChiPhiKhac) = "Chi phí khác (đ)"
        txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước"
        txt_TieuDeCot(ColIndex_Nhom) = "" 'Nhom'


    End Sub


#End Region


    ''' <summary>
    ''' Opens the cell editor and aligns its text like the selected cell.
    ''' </summary>
    Friend Overrides Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        BeginEdit()
        txt_Focus.TextAlign = GetAlignment(Me.RangeSelected.RowIndex, Me.RangeSelected.ColumnIndex)
    End Sub
    Friend Overrides Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' A right-click inside the current selection returns at once and leaves the selection
            ' unchanged.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim r_temp As Range = GetRange(e.Location)
                If Not RangeSelected Is Nothing Then
                    If RangeSelected.ContainsCell(r_temp) Then Return
                End If
            End If
            If _IsEditing Then EndEdit()

            ' The old selection is drawn first; after the selection changes, the call below draws
            ' the new one with the last argument True.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)


            ' Shift extends the selection from the cell where the last plain click started;
            ' otherwise that start cell is reset to the clicked cell.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location)
                ' A press in the header band while the column-resize cursor shows switches to
                ' column resizing and exits before any selection is drawn or reported.
                If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = Zendaria.WelroVan.GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                    Exit Sub
                End If
                RangeSelected = StartSelectedCell

            End If

            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True)
            txt_Focus.Focus()

            SheetView.GetRowIndexFromY(e.Y)
            ' The selection-changed notice is raised only when the table has rows.
            If _Data.Rows.Count > 0 Then
                DoRangeSelectionChanged()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseDown")
        End Try
    End Sub

End Class
End Namespace
