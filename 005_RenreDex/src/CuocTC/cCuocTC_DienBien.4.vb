' Builds and maintains the transport-charge grid for the current work item: one title block, a
' loading-labour wage row, a column-header row, then one or more charge lines per distinct
' material. _FillData drives a rebuild. It first calls LuuLaiVTDaTinhCuoc to save the lines
' already in the grid into VTDaTinhCuoc, keyed by code, name and unit. It then clears _Data and
' calls FillDataRow for each distinct material; a material found in that cache gets its saved
' lines back through FillDataRow_CuocLines. Rows are tagged in the Nhom column as TH (title), LU
' (wage), CH (header) or VT (material line). Group detection reads _BangCuoc and NhomHangsArr, so
' the rate table and InitNhomHang must be set up before a fill.
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports BrameNix.ConstDefinition.EtaDataRowsState
Imports BrameNix.ConstDefinition.EtaDataRows
Imports BrameNix.ConstDefinition.EtaError
Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition.Formats
Imports BrameNix.ConstDefinition.VLVC
Imports MiraLio.EtaFormats
Imports RenreDex.EtaglobeData
Imports BrameNix.mEnums

Namespace CuocTC
    Partial Public Class cCuocTC_DienBien
        Inherits cCuocTCSheet
        Implements MiraLio.Interfaces.iSoltaVex

#Region "Column Index Variables"

#End Region 'Column Index Variables

#Region "Data Manipulating"

#Region "Tính toán cước"
#Region "GridVC"

        ''' <summary>
        ''' Fill Data cho 1 row trong Grid
        ''' </summary>
        ''' <param name="DR"></param>
        ''' <param name="RowIndex"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
            Try
                With DR
                    ' Missing cells become empty strings or 0, so a blank row still yields a key
                    ' and a row instead of failing.
                    Dim MSVT As String = Converts.ToStr(.Item("MSVT"), "")
                    Dim TenVT As String = Converts.ToStr(.Item("TenVT"), "")
                    Dim DVTinh As String = Converts.ToStr(.Item("DVTinh"), "")
                    Dim GiaTB As Double = Converts.ToDbl(.Item("GiaTB"), 0)
                    ' The key must be built the same way as in LuuLaiVTDaTinhCuoc, or a saved
                    ' material is never found again. Only the code is trimmed and upper-cased; the
                    ' name and unit are compared as stored.
                    Dim VTKey As String = MSVT.Trim.ToUpper & sp_iDataRow & TenVT & sp_iDataRow & DVTinh

                    ' A cache hit restores every line the user had for this material, edits
                    ' included, instead of a single default line.
                    If VTDaTinhCuoc.ContainsKey(VTKey) Then
                        Return FillDataRow_CuocLines(VTDaTinhCuoc.Item(VTKey), STT, RowIndex)
                    End If

                    ' The goods group is guessed from the material name against the rate table's
                    ' group list. Its unit then gives the conversion factor from the material's
                    ' own unit.
                    Dim NhomHang As String = AutoDetectNhomHang(TenVT, NhomHangsArr)
                    Dim DVNhomHang As String = _BangCuoc.Item(NhomHang)
                    Dim HSQuyDoiDV As Double = MiraLio.Converts.HSQuyDoiDonVi(DVTinh, DVNhomHang, 0, TenVT)

                    ' When no unit conversion is known and the group is weighed in tonnes, the
                    ' material's TyTrong entry from VTInfos is used as the factor instead, if
                    ' present.
                    If HSQuyDoiDV <= 0 Then
                        If DVNhomHang.Trim.ToLower = "tấn" Then
                            Dim VTInfos As MiraLio.EtaData.StringHash = DGCollection.DGCollect.VTInfos(MSVT)
                            If VTInfos IsNot Nothing Then
                                If VTInfos.ContainsKey("TyTrong") = True Then
                                    HSQuyDoiDV = Converts.ToDbl(VTInfos.Item("TyTrong", 0, False), 0)
                                End If
                            End If
                        End If
                    End If

                    If DVTinh.ToLower <> "tấn" AndAlso DVTinh.ToLower <> "kg" _
                        AndAlso DVTinh.ToLower <> "gam" AndAlso DVTinh.ToLower <> "gram" Then
                        Dim TyTrong As Double = Converts.ToDbl(DGCollection.DGCollect.VTInfos(MSVT, "TyTrong"), 0)
                    End If

                    ' A fresh line starts with the default transport method "Gánh bộ, khiêng vác"
                    ' and terrain "Bùn nước <=20cm", both with factor 1, and distance 0. It is
                    ' tagged VT and placed at the caller's RowIndex.
                    _Data.Rows.Add( _
                                       NewRowArr("", STT, MSVT, TenVT, DVTinh, NhomHang, DVNhomHang, HSQuyDoiDV, "", _
                                                 "Gánh bộ, khiêng vác", 1, _
                                                 "Bùn nước <=20cm", 1, 0, "0" _
                                                 , "0", "0", "0", "0", _
                                                 "VT", "", RowIndex, 0, "", "") _
                                             )
                    ' RowIndex is passed ByRef, so the caller's counter moves past the row just
                    ' added.
                    RowIndex += 1

                End With
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocVC.FillDataRow", "", Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Format của mỗi dòng CuocLines
        ''' STT<>Mã hiệu<>Tên VT/NC<>Đơn vị<>Nhóm hàng<>Đơn vị nhóm hàng<>HS quy đổi đơn vị<>Nguồn mua<>
        ''' Hình thức VC<>HS hình thức VC<>Địa hình<>HS địa hình<>Cự ly<>Cự ly quy đổi<>Định mức bốc dỡ<>
        ''' Định mức vận chuyển<><>
        ''' Tách ra thành mảng các phần tử và tiến hành add row cho đến khi hết CuocLine
        ''' </summary>
        ''' <param name="CuocLines"></param>
        ''' <param name="RowIndex"></param>
        ''' <remarks></remarks>
        Private Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
            ' Rebuilds a material's rows from the string made by LuuLaiVTDaTinhCuoc: lines joined
            ' by sp_oDataRow, cells within a line joined by sp_iDataRow.
            Try

                ' An empty cache entry adds nothing and reports False.
                If CuocLines = "" Then Return False
                'Tách thành mảng 1 chiều chứa các dòng giá trị
                Dim _DataCells() As String = Split(CuocLines, sp_oDataRow)
                Dim _DataRows() As String
                If _DataCells.Length > 0 Then
                    Dim TenVT As String
                    For i As Integer = 0 To _DataCells.Length - 1
                        'Tách thành mảng hai chiều chứa các giá trị
                        _DataRows = Split(_DataCells(i), sp_iDataRow)
                        ' Only the first restored line gets the new ordinal at position 1. Later
                        ' lines keep the value they were saved with, so one material shows one
                        ' number.
                        If i = 0 Then _DataRows(1) = STT
                        ' A line saved without a goods group is re-detected here, with its group
                        ' unit and conversion factor, as FillDataRow does for new lines.
                        If Converts.ToStr(_DataRows(ColIndex_NhomHang), "").Trim = "" Then
                            TenVT = _DataRows(ColIndex_TenVT)
                            _DataRows(ColIndex_NhomHang) = AutoDetectNhomHang(TenVT, NhomHangsArr)
                            _DataRows(ColIndex_DVNhomHang) = _BangCuoc.Item(_DataRows(ColIndex_NhomHang))
                            _DataRows(ColIndex_HSQuyDoiDV) = MiraLio.Converts.HSQuyDoiDonVi(_DataRows(ColIndex_DVTinh), _DataRows(ColIndex_DVNhomHang), 0, TenVT)
                        End If
                        ' Saved row positions are out of date after the rebuild, so each line
                        ' takes the running RowIndex. Example: a cached material with 3 lines
                        ' arriving at RowIndex 7 fills 7, 8 and 9 and leaves RowIndex at 10.
                        _DataRows(ColIndex_RowIndex) = RowIndex
                        _Data.Rows.Add(_DataRows)
                        RowIndex += 1
                    Next
                End If
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "cCuocTC_DienBien_CaoBang.FillDataRow_CuocLines", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Lưu lại những VT đã được tính cước => tiết kiệm thời gian FillData
        ''' </summary>
        ''' <remarks></remarks>
        Friend Overrides Sub LuuLaiVTDaTinhCuoc()
            Try
                ' The cache is recreated on every call, so it only ever holds what the grid shows
                ' at this moment.
                VTDaTinhCuoc = New Hashtable
                If _Data Is Nothing Then Exit Sub
                ' Title, wage and header rows are left out. Sorting by RowIndex puts all lines of
                ' one material next to each other, as the grouping below requires.
                Dim DRS() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If DRS.Length = 0 Then Exit Sub

                Dim CurentKey As String = ""
                Dim TempKey As String
                Dim CurentValue As String = ""

                Dim MSVT, TenVT, DonVi As String

                ' Consecutive rows with the same key are joined into one value. Example: rows
                ' keyed A, A, B give A holding two lines joined by sp_oDataRow and B holding one.
                For i As Integer = 0 To DRS.Length - 1

                    With DRS(i)

                        'Key của Dic gồm : MSVT & sp_iDataRow & TenVT &sp_iDataRow & DVTinh
                        'chuyển về kiểu chữ IN để tránh xung đột với các kiểu chữ khác nhau
                        MSVT = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("MSVT"), "")).Value, "").Trim.ToUpper
                        'Nếu MSVT trống thì bỏ qua
                        If MSVT = "" Then Continue For

                        ' Name and unit pass through a Range built from the stored cell text, as
                        ' the code does, so the key uses the cell's value rather than its raw
                        ' stored text.
                        TenVT = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("TenVT"), "")).Value, "")
                        DonVi = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("DVTinh"), "")).Value, "")
                        TempKey = MSVT & sp_iDataRow & TenVT & sp_iDataRow & DonVi

                        'Nếu TempKey khác CurentKey thì thêm CurentKey và giá trị theo MSVT vào Hashtable
                        If TempKey <> CurentKey Then
                            'Nếu CurenKey rỗng lần đầu tiên chạy và tồn tại CurentKey trong Dic thì bỏ qua vì chưa có
                            'thêm nào được thay đổi giá trị
                            If CurentKey <> "" Then
                                ' If the same key shows up again later, not next to its first run,
                                ' only the first run is kept; the later run is dropped.
                                If Not VTDaTinhCuoc.ContainsKey(CurentKey) Then
                                    VTDaTinhCuoc.Add(CurentKey, CurentValue)
                                End If
                            End If
                            ' A new key starts a fresh value from this row, serialized with all
                            ' its columns.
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
                    ' The last run is only added here, after the loop ends.
                    If Not VTDaTinhCuoc.ContainsKey(CurentKey) Then
                        VTDaTinhCuoc.Add(CurentKey, CurentValue)
                    End If
                End If
            Catch ex As Exception
                mEEr.Report(ex, "cCuocTC_DienBien.LuuLaiVTDaTinhCuoc", "", Nothing)
            End Try
        End Sub


        ''' <summary>
        ''' Tính toán cước cho tất cả vật tư trong bảng tính, khi nạp bảng tính lên
        ''' </summary>
        ''' <remarks></remarks>
        Public Function _FillData() As Boolean
            ' Nothing is built until the application has started up.
            If Not AppMain.StartUpOK Then Return False
            Try
                Dim OKBC As Boolean = False
                If _BangCuoc IsNot Nothing Then
                    If _BangCuoc.DataLines IsNot Nothing Then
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
                ' The cache must be taken before DataClear, since clearing wipes the rows it is
                ' read from.
                LuuLaiVTDaTinhCuoc()

                ' The view is scrolled back to the top-left before the rows are replaced.
                StartRow = 0
                StartColumn = 0
                DataClear()
                'Thêm Tiêu đề bảng và các thông tin hạng mục công trình vào bảng tính
                Dim RowIndex As Integer = 0
                Dim rg As New Range(-1, -1, 0, 0)
                Dim DRS() As DataRow
                Dim TieuDeBang As String = RenreDex.Zendaria.TelteTro.mTelteTro.TieuDeBang("CuocTC", -1)
                ' A title from the TelteTro settings overrides the one kept in txt_TieuDeBang; an
                ' empty one leaves it unchanged.
                If TieuDeBang <> "" Then txt_TieuDeBang = TieuDeBang
                rg = New Range(-1, -1, 0, 0)
                ' Styled cells are stored as the string from ToStrX, carrying value, font and
                ' alignment in one cell.
                rg.Value = txt_TieuDeBang
                rg.Font = MiraLio.mFonts.TieuDeBangFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 26, "", ""))
                RowIndex += 1

                rg = New Range(-1, -1, 0, 0)
                rg.Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
                rg.Font = MiraLio.mFonts.TenCongTrinhFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
                RowIndex += 1

                rg = New Range(-1, -1, 0, 0)
                rg.Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
                rg.Font = MiraLio.mFonts.TenHMFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
                RowIndex += 1

                ' Any stored wage under 1000 is replaced by the value NoiSuyGiaGocNC returns for
                ' N1257 under the work item's wage document.
                If LuongNCBocXep < 1000 Then
                    LuongNCBocXep = DGCollection.DGCollect.NoiSuyGiaGocNC("N1257", AppMain.CurentHM.VanBanTinhGiaNC, 0, False)
                End If
                _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương nhân công bốc dỡ:", LuongNCBocXep, "LU", "", RowIndex, 20, "", ""))
                RowIndex += 1

                'Header
                Dim NewRowData(ColIndex_MoreInfo) As Object 'Chứa dữ liệu row 1
                ' Captions fill the header row position by position. txt_TieuDeCot must not be
                ' longer than NewRowData, which ends at ColIndex_MoreInfo.
                If txt_TieuDeCot Is Nothing Then InitTieuDeCot()
                For i As Integer = 0 To txt_TieuDeCot.Length - 1
                    NewRowData(i) = txt_TieuDeCot(i)
                Next
                ' The header row's Nhom is forced to CH here, which is why InitTieuDeCot leaves
                ' the caption for that column empty.
                NewRowData(ColIndex_Nhom) = "CH"
                NewRowData(ColIndex_RowIndex) = RowIndex
                NewRowData(ColIndex_Height) = 38
                NewRowData(ColIndex_LastTime) = ""
                NewRowData(ColIndex_MoreInfo) = ""

                _Data.Rows.Add(NewRowData)

                'Tăng RowIndex để FillData cho Row1
                RowIndex += 1

                ' A locked work item ends the build with only the heading rows in place. The
                ' Finally block still accepts changes and refreshes the scroll map.
                If AppMain.CurentHM.isLock Then Return False
                ' The materials table is created when it is missing, has no data or has no rows,
                ' so the Select below always has a table to query.
                If AppMain.CurentHM.CTVT Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then
                    AppMain.TaoCTVT()
                End If

                ' Only VL rows are kept, leaving out code ZV999 and group TT. Sorting by code,
                ' name and unit places duplicates of one material next to each other.
                DRS = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT, TenVT, DVTinh")

                'Fill Data
                If DRS IsNot Nothing Then
                    If DRS.Length > 0 Then
                        Dim CurentGroup As String = ""
                        Dim TempGroup As String
                        Dim STT As Integer = 1
                        For i As Integer = 0 To DRS.Length - 1
                            TempGroup = DRS(i).Item("MSVT") & "<>" & DRS(i).Item("TenVT") & "<>" & DRS(i).Item("DVTinh")
                            ' Only the first row of each code/name/unit run is used, so a material
                            ' listed several times in the work item gets one ordinal. Example:
                            ' codes A, A, B give STT 1 for A and 2 for B.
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
                    ' Accepting changes marks every row unchanged, so the rows built here do not
                    ' count as user edits.
                    _Data.AcceptChanges()
                End If
                RefreshScrollMap()
            End Try
        End Function

#End Region 'GridVC

#Region "Programing Methods"

        ''' <summary>
        ''' Selects the rate table in the combo for the current work item. Assigning Text selects
        ''' the item with matching text, if any. If nothing is selected and the work item has no
        ''' stored name, the first entry is used; if a selection exists, it is replaced only when
        ''' its name differs from the stored one, ignoring case.
        ''' </summary>
        Private Sub InitTenBangCuoc()
            Dim DMTenBC As String = ""
            If AppMain.CurentHM IsNot Nothing Then
                DMTenBC = AppMain.CurentHM.VL_TenBangCuocTC
            End If
            If cb_DSBangCuoc.SelectedIndex = -1 Then
                If DMTenBC <> "" Then
                    cb_DSBangCuoc.Text = DMTenBC
                ElseIf cb_DSBangCuoc.Items.Count > 0 Then
                    cb_DSBangCuoc.SelectedIndex = 0
                End If
            Else
                If DMTenBC <> "" Then
                    If cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex).ToString.ToLower <> DMTenBC.ToLower Then
                        cb_DSBangCuoc.Text = DMTenBC
                    End If
                Else
                    ' With no stored name, the selection goes back to the first entry even when
                    ' another was already chosen.
                    cb_DSBangCuoc.SelectedIndex = 0
                End If
            End If

        End Sub
        ''' <summary>
        ''' Counts material lines (Nhom VT), including each extra line of a material, and returns 0
        ''' when the grid has no data.
        ''' </summary>
        Friend Function VLCount() As Integer
            If _Data Is Nothing Then
                Return 0
            Else
                Dim DRS() As DataRow = _Data.Select("Nhom='VT'")
                If DRS Is Nothing Then
                    Return 0
                Else
                    Dim i As Integer = DRS.Length
                    DRS = Nothing
                    Return i
                End If
            End If
        End Function

#End Region 'Programing Methods

#Region "RowAdd"
        ''' <summary>
        ''' Inserts one charge line below RowIndex for the nearest material line at or above it.
        ''' Example: with VT rows at 5 and 9, RowIndex 7 picks the row at 5 and inserts at 8.
        ''' </summary>
        Friend Overrides Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
            Try
                Dim DRS() As DataRow = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")

                If DRS Is Nothing Then Return False
                ' With no material line at or above RowIndex, such as on the heading rows, nothing
                ' is inserted.
                If DRS.Length = 0 Then Return False

                Dim DR As DataRow = DRS(DRS.Length - 1)

                Dim UrAction As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                ' The snapshot is cloned before any change, so undo returns the table to its state
                ' before the insert.
                If UnReDo Then UrAction = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)
                DRS = RowAdd(RowIndex + 1, 1)
                If DRS IsNot Nothing Then
                    If DRS.Length > 0 Then
                        For i As Integer = 0 To DRS.Length - 1
                            With DRS(i)
                                ' The new line copies the material's code, name and unit, so it
                                ' shares that material's key. When next to the material's other
                                ' lines, it is cached and restored with them on the next rebuild.
                                .Item(ColIndex_MSVT) = DR.Item(ColIndex_MSVT)
                                .Item(ColIndex_TenVT) = DR.Item(ColIndex_TenVT)
                                .Item(ColIndex_DVTinh) = DR.Item(ColIndex_DVTinh)
                            End With
                        Next
                        ' Only the inserted row is recalculated, not the whole grid.
                        CalcRow(RowIndex + 1)
                    End If
                End If
                ' The work item takes the transport-charge grid's data again.
                AppMain.CurentHM.get_GridData_CuocTC(True)
                RefreshScrollMap()
                Dim g As Graphics = Nothing
                ' Passing no Graphics leaves Draw to obtain its own surface.
                Draw(g)
                ' Before and after snapshots are stored together as one undo step.
                If UnReDo Then _UnRedo.Store(UrAction, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click", "", Nothing)
            End Try

        End Function


#End Region ' RowAdd


#End Region 'Tính toán cước


#End Region ' Data Manipulating
#Region "Properties"
        ''' <summary>
        ''' Reports 0 rather than failing before any data table exists.
        ''' </summary>
        Public ReadOnly Property ColumnCount() As Integer
            Get
                If _Data Is Nothing Then
                    Return 0
                Else
                    Return _Data.Columns.Count
                End If
            End Get
        End Property

        Friend Property BangCuoc() As cBieuCuocTC_DienBien
            Get
                Return _BangCuoc
            End Get
            Set(ByVal value As cBieuCuocTC_DienBien)
                _BangCuoc = value
            End Set
        End Property
        ''' <summary>
        ''' Lists the rate-table files, one combo entry per .txt file name without its extension.
        ''' The SelectedIndexChanged handler is locked while the list is cleared and refilled, so
        ''' those changes do not reload a table.
        ''' </summary>
        Friend Sub RefreshDanhMucBangCuoc()
            Try
                Lock_cb_DSBangCuoc_SelectedIndexChanged = True
                cb_DSBangCuoc.Items.Clear()
                ' The data folders are created when missing, so GetFiles does not fail on a fresh
                ' install.
                If Not IO.Directory.Exists(ZentaLio.PathData() & "CuocVCThuCong") Then MkDir(ZentaLio.PathData() & "CuocVCThuCong")
                If Not IO.Directory.Exists(ZentaLio.PathData() & "CuocVCThuCong\Mau_DienBien") Then MkDir(ZentaLio.PathData() & "CuocVCThuCong\Mau_DienBien")
                Dim files() As String = IO.Directory.GetFiles(ZentaLio.PathData() & "CuocVCThuCong\Mau_DienBien", "*.txt")
                If files Is Nothing Then Exit Sub
                If files.Length = 0 Then Exit Sub
                For i As Integer = 0 To files.Length - 1
                    cb_DSBangCuoc.Items.Add(IO.Path.GetFileNameWithoutExtension(files(i)))
                Next
                ' The lock is released before the saved name is applied, so selecting that name
                ' goes through the handler and loads its table.
                Lock_cb_DSBangCuoc_SelectedIndexChanged = False
                If _Infos IsNot Nothing Then
                    If _Infos.Item("TenBangCuocTC", "", True) <> "" Then
                        cb_DSBangCuoc.Text = _Infos.Item("TenBangCuocTC", "", True)
                    End If
                End If
            Catch ex As Exception
                mEEr.Report(ex, "RefreshDanhMucBangCuocTC", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Points the group lookups at the current rate table's own collections; with no table, the
        ''' hashtable is empty and the array is Nothing. AutoDetectNhomHang gets this array in the
        ''' fill methods.
        ''' </summary>
        Friend Sub InitNhomHang()
            NhomHangs = New Hashtable
            NhomHangsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                NhomHangs = _BangCuoc.NhomHangs
                NhomHangsArr = _BangCuoc.NhomHangsArr
            End If
        End Sub


        ''' <summary>
        ''' Same pattern as InitNhomHang for transport methods: shares the rate table's collections,
        ''' or leaves an empty hashtable and Nothing without one.
        ''' </summary>
        Friend Sub InitHinhThucVC()
            HinhThucVCs = New Hashtable
            HinhThucVCsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                HinhThucVCs = _BangCuoc.HinhThucVCs
                HinhThucVCsArr = _BangCuoc.HinhThucVCsArr
            End If
        End Sub


        ''' <summary>
        ''' Same pattern for terrain types: shares the rate table's collections, or leaves an empty
        ''' hashtable and Nothing without one.
        ''' </summary>
        Friend Sub InitDiaHinh()
            DiaHinhs = New Hashtable
            DiaHinhsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                DiaHinhs = _BangCuoc.DiaHinhs
                DiaHinhsArr = _BangCuoc.DiaHinhsArr
            End If
        End Sub

        ''' <summary>
        ''' The caption array ends at ColIndex_Nhom. Columns after it, such as RowIndex and height,
        ''' are filled directly by _FillData.
        ''' </summary>
        Friend Sub InitTieuDeCot()

            ReDim txt_TieuDeCot(ColIndex_Nhom)

            txt_TieuDeCot(ColIndex_State) = "State"
            txt_TieuDeCot(ColIndex_STT) = "STT"
            txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
            txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
            txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"

            txt_TieuDeCot(ColIndex_NhomHang) = "Nhóm hàng"
            txt_TieuDeCot(ColIndex_DVNhomHang) = "Đơn vị nhóm hàng"
            txt_TieuDeCot(ColIndex_HSQuyDoiDV) = "HS quy đổi đơn vị"

            txt_TieuDeCot(ColIndex_NguonMua) = "Nguồn mua"
            txt_TieuDeCot(ColIndex_HinhThucVC) = "Hình thức VC"
            txt_TieuDeCot(ColIndex_HSHinhThucVC) = "HS hình thức VC"
            txt_TieuDeCot(ColIndex_DiaHinh) = "Địa hình"
            txt_TieuDeCot(ColIndex_HSDiaHinh) = "HS địa hình"
            txt_TieuDeCot(ColIndex_CuLy) = "Cự ly (km)"
            txt_TieuDeCot(ColIndex_CuLyQuyDoi) = "Cự ly quy đổi"

            txt_TieuDeCot(ColIndex_DMBocDo) = "ĐM bốc dỡ"
            txt_TieuDeCot(ColIndex_DMVanChuyen) = "ĐM vận chuyển"
            txt_TieuDeCot(ColIndex_ChiPhiKhac) = "Chi phí khác (đ)"

            txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước"
            txt_TieuDeCot(ColIndex_Nhom) = ""
        End Sub
#End Region 'Properties

#Region "Controls"

#Region "Control Enventhandle"
        ''' <summary>
        ''' The edit box's text alignment is set after BeginEdit to the alignment of the selected
        ''' cell, so typed text lines up as the cell shows it.
        ''' </summary>
        Friend Overrides Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            BeginEdit(False)
            txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        End Sub

#End Region 'Control Enventhandle


#End Region

    End Class

End Namespace
