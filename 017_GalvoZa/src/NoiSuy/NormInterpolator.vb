' Looks up a rate in one of several fixed tables and interpolates it against a scaled input value.
' A caller names the table with a LoaiDinhMucCPEnums value, which autoGetLoaiDinhMucCP can derive
' from a short cost key. The caller also passes free-text construction type, grade and design-step
' descriptions, which are resolved to enums. _GetTable builds or reuses the cached string table
' and picks a data row by matching those enums against the trailing row labels. The string
' overload of _NoiSuy then parses the header and that row into numbers, and the numeric overload
' clamps, steps or linearly interpolates. Each table is built on first use into a module-level
' list, and every later call shares that list.
Namespace NoiSuy
''' <summary>
''' As a Module, every field and function here is shared, so once a table list is built it stays set
''' for the rest of the run and is reused by every caller.
''' </summary>
Module NormInterpolator
    ''' <summary>
    ''' dữ liệu cho nội suy lấy từ QD 79/QĐ-BXD
    ''' </summary>

#Region "B01_QuanLyDuAn"
    ''' <summary>
    ''' Cache for the B01 table. It is Nothing until B01_QuanLyDuAn first runs, and after that the
    ''' function returns this same list. Every other _B and _BTT field below follows the same
    ''' pattern with its own builder.
    ''' </summary>
    Private _B01_QuanLyDuAn As List(Of String)
#End Region

#Region "B02_LapBCNghienCuuTienKhaThi"
    Private _B02_LapBCNghienCuuTienKhaThi As List(Of String)
#End Region

#Region "B03_LapBCNghienCuuKhaThi"
    Private _B03_LapBCNghienCuuKhaThi As List(Of String)
#End Region

#Region "B04_LapBCKinhTeKyThuat"
    Private _B04_LapBCKinhTeKyThuat As List(Of String)
#End Region

#Region "B05_DanDung_3Buoc_ThietKeKyThuat" '%
    ''' <summary>
    ''' The ten design tables from here to _B14 are checked against the design type in the main
    ''' _NoiSuy. Their rows are labelled by grade rather than by construction type.
    ''' </summary>
    Private _B05_DanDung_3Buoc_ThietKeKyThuat As List(Of String)
#End Region

#Region "B06_DanDung_2Buoc_ThietKeBanVeThiCong" '%
    Private _B06_DanDung_2Buoc_ThietKeBanVeThiCong As List(Of String)
#End Region

#Region "B07_CongNghiep_3Buoc_ThietKeKyThuat" '%
    Private _B07_CongNghiep_3Buoc_ThietKeKyThuat As List(Of String)
#End Region

#Region "B08_CongNghiep_2Buoc_ThietKeBanVeThiCong" '%
    Private _B08_CongNghiep_2Buoc_ThietKeBanVeThiCong As List(Of String)
#End Region

#Region "B09_GiaoThong_3Buoc_ThietKeKyThuat " '%
    Private _B09_GiaoThong_3Buoc_ThietKeKyThuat As List(Of String)
#End Region

#Region "B10_GiaoThong_2Buoc_ThietKeBanVeThiCong" '%
    Private _B10_GiaoThong_2Buoc_ThietKeBanVeThiCong As List(Of String)
#End Region

#Region "B11_NongNghiep_3Buoc_ThietKeKyThuat" '%
    Private _B11_NongNghiep_3Buoc_ThietKeKyThuat As List(Of String)
#End Region

#Region "B12_NongNghiep_2Buoc_ThietKeBanVeThiCong" '%
    Private _B12_NongNghiep_2Buoc_ThietKeBanVeThiCong As List(Of String)
#End Region

#Region "B13_HaTang_3Buoc_ThietKeKyThuat" '%
    Private _B13_HaTang_3Buoc_ThietKeKyThuat As List(Of String)
#End Region

#Region "B14_HaTang_2Buoc_ThietKeBanVeThiCong" '%
    Private _B14_HaTang_2Buoc_ThietKeBanVeThiCong As List(Of String)
#End Region

#Region "B15_ThamTraBCNghienCuuTienKhaThi"
    Private _B15_ThamTraBCNghienCuuTienKhaThi As List(Of String)
#End Region

#Region "B16_ThamTraBCNghienCuuKhaThi"
    Private _B16_ThamTraBCNghienCuuKhaThi As List(Of String)
#End Region

#Region "B17_ThamTraThietKeXD"
    Private _B17_ThamTraThietKeXD As List(Of String)
#End Region

#Region "B18_ThamTraDuToanXD"
    Private _B18_ThamTraDuToanXD As List(Of String)
#End Region

#Region "B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan"
    Private _B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan As List(Of String)
#End Region

#Region "B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD" '%
    Private _B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD As List(Of String)
#End Region

#Region "B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB"
    Private _B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB As List(Of String)
#End Region

#Region "B22_GiamSatThiCongXD"
    Private _B22_GiamSatThiCongXD As List(Of String)
#End Region

#Region "B23_GiamSatLapDatThietBi"
    Private _B23_GiamSatLapDatThietBi As List(Of String)
#End Region

#Region "B24_GiamSatCongTacKhaoSatXD"
    Private _B24_GiamSatCongTacKhaoSatXD As List(Of String)
#End Region

#Region "B25_QuyDoiVonDauTuXD"
    Private _B25_QuyDoiVonDauTuXD As List(Of String)
#End Region

#Region "BTT210_ThamDinhThietKe"
    Private _BTT210_ThamDinhThietKe As List(Of String)
#End Region

#Region "BTT210_ThamDinhDuToanXD"
    Private _BTT210_ThamDinhDuToanXD As List(Of String)
#End Region

#Region "BTT210_ThamDinhThietKe_MoiDVNgoai"
    Private _BTT210_ThamDinhThietKe_MoiDVNgoai As List(Of String)
#End Region

#Region "BTT210_ThamDinhDuToanXD_MoiDVNgoai"
    Private _BTT210_ThamDinhDuToanXD_MoiDVNgoai As List(Of String)
#End Region

#Region "BTT1762011_ThamDinhDuAnDTXD"
    Private _BTT1762011_ThamDinhDuAnDTXD As List(Of String)
#End Region

#Region "BTT2092016_ThamDinhDuAnDTXD"
    Private _BTT2092016_ThamDinhDuAnDTXD As List(Of String)
#End Region

#Region "BTT092016_ThamTraPheDuyetQT"
    Private _BTT092016_ThamTraPheDuyetQT As List(Of String)
#End Region

#Region "BTT092016_KiemToanDocLap"
    Private _BTT092016_KiemToanDocLap As List(Of String)
#End Region

#Region "BTT2182010_ThamDinhBCTacDongMoiTruong"
    ''' <summary>
    ''' Cached the same way as the others, but its cells are read as plain numbers with upper-bound
    ''' lookup rather than as percentages with interpolation.
    ''' </summary>
    Private _BTT2182010_ThamDinhBCTacDongMoiTruong As List(Of String)
#End Region

#Region "Nội suy từ X đến X trong List"
    ''' <summary>
    ''' Entry point for the rest of the program; it only forwards to the private _NoiSuy. Empty text
    ''' parameters resolve to DanDung, Cap1 and TK_1Buoc respectively.
    ''' </summary>
    Friend Function NoiSuy(GiaTri As Double,
                           LoaiDMCP As LoaiDinhMucCPEnums,
                           Optional LoaiCTText As String = "",
                           Optional CapCTText As String = "",
                           Optional LoaiTKText As String = "") As Double

        Return _NoiSuy(GiaTri, LoaiDMCP, LoaiCTText, CapCTText, LoaiTKText)

    End Function
#End Region

#Region "Hàm main Nội suy"
    ''' <param name="GiaTri">Giá trị để nội suy</param>
    ''' <param name="LoaiDMCP">Bảng định mức nào trong Sheet Bang()</param>
    ''' <param name="LoaiCTtext">Tự get Loại công trình</param>
    ''' <param name="CapCTText">tự get Cấp Công trình, trường hợp 2bước hay 3 bước</param>
    Private Function _NoiSuy(GiaTri As Double,
                             LoaiDMCP As LoaiDinhMucCPEnums,
                             Optional LoaiCTText As String = "",
                             Optional CapCTText As String = "",
                             Optional LoaiTKText As String = "") As Double

        ' Each text is resolved on its own. An omitted LoaiTKText gives TK_1Buoc, which makes any
        ' of the ten design tables return 0 below.
        Dim LoaiCT As LoaiCongTrinhEnum = _autoGetLoaiCT(LoaiCTText)
        Dim CapCT = _autoGetCapCT(CapCTText)
        Dim LoaiTK = _autoGetLoaiTK(LoaiTKText)
        Dim rowIndex As Integer = -1

        ' _GetTable returns the whole table and reports through rowIndex which data row fits. It
        ' leaves rowIndex at -1 when LoaiDMCP has no table, for example Other, or when the table
        ' holds only a header.
        Dim tbl As List(Of String) = _GetTable(LoaiDMCP, rowIndex, LoaiCT, CapCT, LoaiTK)

        ' This guard runs before any indexing into tbl: a -1 here means tbl is Nothing. Any table
        ' that is found gives a rowIndex of at least 1, because _GetTable falls back to the first
        ' data row.
        If rowIndex <= 0 Then Return 0

        ' Defaults are to interpolate between the two neighbouring columns and to divide the
        ' result by 100, turning a percentage into a fraction.
        Dim xLayCanTren As Boolean = False
        Dim xIsPercent As Boolean = True

        ' Only the environmental-report table uses stepwise lookup and returns its cell unchanged.
        ' Example: X = 1200 on the DanDung row lies between 1000 and 1500 and yields 65, not the
        ' interpolated 62.6.
        If LoaiDMCP = LoaiDinhMucCPEnums.BangTT2182010_ThamDinhBCTacDongMoiTruong Then
            xLayCanTren = True
            xIsPercent = False
        End If

        ' The design tables come in 3-step and 2-step pairs per construction type. If the chosen
        ' table does not match the resolved design type, the result is 0 instead of a rate, and
        ' TK_1Buoc matches neither group.
        Select Case LoaiDMCP
            Case LoaiDinhMucCPEnums.Bang05_DanDung_3Buoc_ThietKeKyThuat,
                 LoaiDinhMucCPEnums.Bang07_CongNghiep_3Buoc_ThietKeKyThuat,
                 LoaiDinhMucCPEnums.Bang09_GiaoThong_3Buoc_ThietKeKyThuat,
                 LoaiDinhMucCPEnums.Bang11_NongNghiep_3Buoc_ThietKeKyThuat,
                 LoaiDinhMucCPEnums.Bang13_HaTang_3Buoc_ThietKeKyThuat
                If LoaiTK <> LoaiThietKeEnum.TK_3Buoc Then Return 0

            Case LoaiDinhMucCPEnums.Bang06_DanDung_2Buoc_ThietKeBanVeThiCong,
                 LoaiDinhMucCPEnums.Bang08_CongNghiep_2Buoc_ThietKeBanVeThiCong,
                 LoaiDinhMucCPEnums.Bang10_GiaoThong_2Buoc_ThietKeBanVeThiCong,
                 LoaiDinhMucCPEnums.Bang12_NongNghiep_2Buoc_ThietKeBanVeThiCong,
                 LoaiDinhMucCPEnums.Bang14_HaTang_2Buoc_ThietKeBanVeThiCong
                If LoaiTK <> LoaiThietKeEnum.TK_2Buoc Then Return 0
        End Select

        ' GiaTri is divided by 1e9 to bring it onto the scale of the header values. Example for
        ' B01 on the DanDung row with GiaTri = 15,000,000,000: X = 15 lies between 10 and 20,
        ' giving 3.282 + 5 × (2.784 − 3.282) / 10 = 3.033, and 3.033 / 100 = 0.03033.
        Return _NoiSuy(GiaTri / 1000000000, tbl(0), tbl(rowIndex), 5, xLayCanTren, xIsPercent)

    End Function

    ''' <summary>
    ''' Turns a header line and a data line into parallel lists of numbers and hands them to the
    ''' numeric overload. Both lines must end with a label field. The data line must have at least
    ''' as many fields as the header, because indexes up to the header's second-to-last field are
    ''' read from both.
    ''' </summary>
    Private Function _NoiSuy(X As Double, strXs As String, strYs As String,
                             Optional RoundDigits As Integer = 5,
                             Optional LayCanTren As Boolean = False,
                             Optional IsPercent As Boolean = True) As Double

        ' A line separated only by tabs skips this clean-up entirely.
        If strXs.Contains(" ") Then
            ' The literals line up their columns with runs of spaces, sometimes mixed with tabs.
            ' Runs are shrunk to one space, spaces become tabs, and doubled tabs are merged so
            ' Split yields one field per value. An empty field left behind would make Double.Parse throw.
            strXs = strXs.Replace(Chr(32) & Chr(32) & Chr(32) & Chr(32), Chr(32))
            ' Example: "3.108 2.637   2.355" has a three-space run that becomes one space here,
            ' leaving single spaces ready for the swap to tabs. A run of five spaces is cut to two
            ' by the four-space replace and to one by the two-space replace.
            strXs = strXs.Replace(Chr(32) & Chr(32) & Chr(32), Chr(32))
            strXs = strXs.Replace(Chr(32) & Chr(32), Chr(32))
            strXs = strXs.Replace(Chr(32), vbTab)
            ' A space next to an existing tab has just become a second tab. Each pass halves a tab
            ' run, so these two passes bring up to four adjacent tabs down to one.
            strXs = strXs.Replace(vbTab & vbTab, vbTab)
            strXs = strXs.Replace(vbTab & vbTab, vbTab)
        End If

        ' The data line gets the same treatment, independently of the header, because either line
        ' may be the one with space-aligned columns, as in the B08 CapDB row.
        If strYs.Contains(" ") Then
            strYs = strYs.Replace(Chr(32) & Chr(32) & Chr(32) & Chr(32), Chr(32))
            strYs = strYs.Replace(Chr(32) & Chr(32) & Chr(32), Chr(32))
            strYs = strYs.Replace(Chr(32) & Chr(32), Chr(32))
            strYs = strYs.Replace(Chr(32), vbTab)
            strYs = strYs.Replace(vbTab & vbTab, vbTab)
            strYs = strYs.Replace(vbTab & vbTab, vbTab)
        End If

        ' After the clean-up each value is one tab-separated field, and the row label (GiaTri,
        ' DanDung, Cap1, DinhMuc and so on) is the last field.
        Dim arrX = Split(strXs, vbTab)
        Dim arrY = Split(strYs, vbTab)

        Dim XsList As New List(Of Double)
        Dim YsList As New List(Of Double)

        ' The upper bound Length − 2 drops that trailing label. Example: the B04 header becomes
        ' 1.0, 3.0, 7.0, 15, GiaTri, which is five fields, so r runs from 0 to 3 and four points
        ' are read.
        For r = 0 To arrX.Length - 2
            ' The tables use '.' decimals, so values are parsed with the invariant culture.
            XsList.Add(Double.Parse(arrX(r), System.Globalization.CultureInfo.InvariantCulture))
            ' A non-numeric field, or a data line shorter than the header, throws here, and
            ' nothing in this module catches it.
            YsList.Add(Double.Parse(arrY(r), System.Globalization.CultureInfo.InvariantCulture))
        Next

        ' The numeric overload needs Xs in ascending order, and every header literal in this
        ' module is written that way.
        Return _NoiSuy(X, XsList, YsList, 5, LayCanTren, IsPercent)

    End Function

    ''' <summary>
    ''' Piecewise-linear lookup on parallel lists. An input at or beyond either end clamps to that
    ''' end's value, an exact hit returns its cell, and any other input uses the neighbouring pair
    ''' found by a forward scan. Xs must be ascending and Ys at least as long. When IsPercent is
    ''' set, every result is divided by 100, including clamped and exact ones.
    ''' </summary>
    Private Function _NoiSuy(X As Double, Xs As List(Of Double), Ys As List(Of Double),
                             Optional RoundDigits As Integer = 5,
                             Optional LayCanTren As Boolean = False,
                             Optional IsPercent As Boolean = True) As Double

        ' IIf returns Object, so CInt converts the chosen 100 or 1 back to an integer divisor.
        Dim percent As Integer = CInt(IIf(IsPercent, 100, 1))

        ' Clamp below. With B02, any X of 15 or less returns the first column, for example 0.668 /
        ' 100 on the DanDung row.
        If X <= Xs(0) Then Return Ys(0) / percent

        ' Clamp above. B01 above 30000 gives 0.29 / 100 for DanDung. A NaN X fails both clamps and
        ' every comparison in the loop, so it reaches the final Return 0.
        If X >= Xs(Xs.Count - 1) Then Return Ys(Xs.Count - 1) / percent

        ' The clamps have already ruled out X ≤ Xs(0), so the first r where Xs(r) > X is at least
        ' 1, and Xs(r − 1) below stays in range.
        For r = 0 To Xs.Count - 1
            If X = Xs(r) Then Return Ys(r) / percent
            If Xs(r) > X Then
                ' Step lookup takes the cell of the next header above X, never the one below.
                ' Example: X = 7000.000005 on the environmental table returns the 7000.00001
                ' column.
                If LayCanTren Then
                    Return Ys(r) / percent
                Else
                    ' Linear interpolation between columns r − 1 and r, rounded before the percent
                    ' division. Example on the B05 Cap4 row: X = 750 lies between 500 (0.89) and
                    ' 1000 (0.00), giving 0.89 + 250 × (0 − 0.89) / 500 = 0.445, and 0.445 / 100 =
                    ' 0.00445.
                    Return Math.Round(Ys(r - 1) + (X - Xs(r - 1)) * (Ys(r) - Ys(r - 1)) / (Xs(r) - Xs(r - 1)), RoundDigits) / percent
                End If
            End If
        Next

        ' Reached only when no neighbouring pair is found, such as with a NaN X or a descending Xs
        ' list.
        Return 0

    End Function

    ''' <summary>
    ''' Maps a table enum to its cached string list and picks a data row. It first matches the
    ''' construction-type label, then the grade label, and if neither matches it uses the first data
    ''' row. rowIndex is an output: it stays −1 only when the table is missing or holds only a
    ''' header, and is otherwise at least 1.
    ''' </summary>
    Private Function _GetTable(LoaiDMCP As LoaiDinhMucCPEnums,
                               ByRef rowIndex As Integer,
                               LoaiCT As LoaiCongTrinhEnum,
                               CapCT As CapCongTrinhEnum,
                               LoaiTK As LoaiThietKeEnum) As List(Of String)

        rowIndex = -1

        Dim tbl As List(Of String) = Nothing
        ' Each builder returns its cached list once that list is filled, so repeated calls cost
        ' only the lookup. Enum members with no Case, such as Other, leave tbl as Nothing.
        Select Case LoaiDMCP
            Case LoaiDinhMucCPEnums.Bang01_QuanLyDuAn : tbl = B01_QuanLyDuAn()

            Case LoaiDinhMucCPEnums.Bang02_LapBCNghienCuuTienKhaThi : tbl = B02_LapBCNghienCuuTienKhaThi()
            Case LoaiDinhMucCPEnums.Bang03_LapBCNghienCuuKhaThi : tbl = B03_LapBCNghienCuuKhaThi()
            Case LoaiDinhMucCPEnums.Bang04_LapBCKinhTeKyThuat : tbl = B04_LapBCKinhTeKyThuat()
            Case LoaiDinhMucCPEnums.Bang05_DanDung_3Buoc_ThietKeKyThuat : tbl = B05_DanDung_3Buoc_ThietKeKyThuat()
            Case LoaiDinhMucCPEnums.Bang06_DanDung_2Buoc_ThietKeBanVeThiCong : tbl = B06_DanDung_2Buoc_ThietKeBanVeThiCong()
            Case LoaiDinhMucCPEnums.Bang07_CongNghiep_3Buoc_ThietKeKyThuat : tbl = B07_CongNghiep_3Buoc_ThietKeKyThuat()
            Case LoaiDinhMucCPEnums.Bang08_CongNghiep_2Buoc_ThietKeBanVeThiCong : tbl = B08_CongNghiep_2Buoc_ThietKeBanVeThiCong()
            Case LoaiDinhMucCPEnums.Bang09_GiaoThong_3Buoc_ThietKeKyThuat : tbl = B09_GiaoThong_3Buoc_ThietKeKyThuat()
            Case LoaiDinhMucCPEnums.Bang10_GiaoThong_2Buoc_ThietKeBanVeThiCong : tbl = B10_GiaoThong_2Buoc_ThietKeBanVeThiCong()
            Case LoaiDinhMucCPEnums.Bang11_NongNghiep_3Buoc_ThietKeKyThuat : tbl = B11_NongNghiep_3Buoc_ThietKeKyThuat()
            Case LoaiDinhMucCPEnums.Bang12_NongNghiep_2Buoc_ThietKeBanVeThiCong : tbl = B12_NongNghiep_2Buoc_ThietKeBanVeThiCong()
            Case LoaiDinhMucCPEnums.Bang13_HaTang_3Buoc_ThietKeKyThuat : tbl = B13_HaTang_3Buoc_ThietKeKyThuat()
            Case LoaiDinhMucCPEnums.Bang14_HaTang_2Buoc_ThietKeBanVeThiCong : tbl = B14_HaTang_2Buoc_ThietKeBanVeThiCong()

            Case LoaiDinhMucCPEnums.Bang15_ThamTraBCNghienCuuTienKhaThi : tbl = B15_ThamTraBCNghienCuuTienKhaThi()
            Case LoaiDinhMucCPEnums.Bang16_ThamTraBCNghienCuuKhaThi : tbl = B16_ThamTraBCNghienCuuKhaThi()
            Case LoaiDinhMucCPEnums.Bang17_ThamTraThietKeXD : tbl = B17_ThamTraThietKeXD()
            Case LoaiDinhMucCPEnums.Bang18_ThamTraDuToanXD : tbl = B18_ThamTraDuToanXD()

            Case LoaiDinhMucCPEnums.Bang19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan : tbl = B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan()

            Case LoaiDinhMucCPEnums.Bang20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD : tbl = B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD()
            Case LoaiDinhMucCPEnums.Bang21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB : tbl = B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB()
            Case LoaiDinhMucCPEnums.Bang22_GiamSatThiCongXD : tbl = B22_GiamSatThiCongXD()
            Case LoaiDinhMucCPEnums.Bang23_GiamSatLapDatThietBi : tbl = B23_GiamSatLapDatThietBi()
            Case LoaiDinhMucCPEnums.Bang24_GiamSatCongTacKhaoSatXD : tbl = B24_GiamSatCongTacKhaoSatXD()

            Case LoaiDinhMucCPEnums.Bang25_QuyDoiVonDauTuXD : tbl = B25_QuyDoiVonDauTuXD()

            Case LoaiDinhMucCPEnums.BangTT210_ThamDinhDuToanXD : tbl = BTT210_ThamDinhDuToanXD()
            Case LoaiDinhMucCPEnums.BangTT210_ThamDinhThietKe : tbl = BTT210_ThamDinhThietKe()

            Case LoaiDinhMucCPEnums.BangTT210_ThamDinhDuToanXD_MoiDVNgoai : tbl = BTT210_ThamDinhDuToanXD_MoiDVNgoai()
            Case LoaiDinhMucCPEnums.BangTT210_ThamDinhThietKe_MoiDVNgoai : tbl = BTT210_ThamDinhThietKe_MoiDVNgoai()

            Case LoaiDinhMucCPEnums.BangTT1762011_ThamDinhDuAnDTXD : tbl = BTT1762011_ThamDinhDuAnDTXD()

            Case LoaiDinhMucCPEnums.BangTT2092016_ThamDinhDuAnDTXD : tbl = BTT2092016_ThamDinhDuAnDTXD()

            Case LoaiDinhMucCPEnums.BangTT092016_ThamTraPheDuyetQT : tbl = BTT092016_ThamTraPheDuyetQT()
            Case LoaiDinhMucCPEnums.BangTT092016_KiemToanDocLap : tbl = BTT092016_KiemToanDocLap()

            Case LoaiDinhMucCPEnums.BangTT2182010_ThamDinhBCTacDongMoiTruong : tbl = BTT2182010_ThamDinhBCTacDongMoiTruong()

        End Select

        ' A table must hold the header plus at least one data row. Otherwise Nothing goes back
        ' with rowIndex still −1, which the main _NoiSuy turns into 0.
        If tbl Is Nothing OrElse tbl.Count <= 1 Then Return Nothing

        rowIndex = -1

        ' The texts matched below are the enum names from ToString, compared with the labels
        ' written at the end of each table row.
        Dim ctext As String = LoaiCT.ToString
        Dim capText As String = CapCT.ToString
        Dim tktext As String = LoaiTK.ToString

        ' A one-character result means ToString produced a bare number instead of a member name.
        ' These lines map 0 to 4 onto the row labels in the same order that _autoGetLoaiCT uses
        ' for digits.
        If ctext.Length = 1 Then
            If ctext = "0" Then ctext = "DanDung"
            If ctext = "1" Then ctext = "CongNghiep"
            If ctext = "2" Then ctext = "GiaoThong"
            If ctext = "3" Then ctext = "NongNghiep"
            If ctext = "4" Then ctext = "HaTang"
        End If

        ' Same numeric fallback for the grade, in the order used by _autoGetCapCT's digit branch.
        If capText.Length = 1 Then
            If capText = "0" Then capText = "Cap1"
            If capText = "1" Then capText = "Cap2"
            If capText = "2" Then capText = "Cap3"
            If capText = "3" Then capText = "Cap4"
            If capText = "4" Then capText = "CapDB"
        End If

        If tktext.Length = 1 Then
            If tktext = "0" Then tktext = "TK_1Buoc"
            If tktext = "1" Then tktext = "TK_2Buoc"
            If tktext = "2" Then tktext = "TK_3Buoc"
        End If

        ' First pass matches construction-type labels, as used by tables such as B01 to B04 and
        ' B15 to B24. Rows are scanned from 1 to skip the header, and the first match wins.
        For r = 1 To tbl.Count - 1
            If tbl(r).EndsWith(ctext) Then
                ' Requiring a space or tab before the label makes the whole last field match, not
                ' just its tail. The space case covers rows where the label follows spaces rather
                ' than a tab.
                If tbl(r).EndsWith(Chr(32) & ctext) OrElse tbl(r).EndsWith(vbTab & ctext) Then
                    rowIndex = r
                    Exit For
                End If
            End If
        Next

        ' Second pass runs only when no type label matched, as in the design tables B05 to B14
        ' whose rows are labelled CapDB and Cap1 to Cap4. Example: B05 with Cap2 finds no DanDung
        ' row, then matches row 3.
        If rowIndex < 0 Then
            For r = 1 To tbl.Count - 1
                If tbl(r).EndsWith(capText) Then
                    If tbl(r).EndsWith(Chr(32) & capText) OrElse tbl(r).EndsWith(vbTab & capText) Then
                        rowIndex = r
                        Exit For
                    End If
                End If
            Next
        End If

        ' Single-row DinhMuc tables match neither pass unless a type or grade name equals DinhMuc,
        ' so they land here and use their only data row. A multi-row table with no matching label
        ' also falls back to row 1.
        If rowIndex <= 0 Then
            rowIndex = 1
        End If

        Return tbl

    End Function

    ''' <summary>
    ''' Resolves free-text construction type to LoaiCongTrinhEnum by substring tests in a fixed
    ''' order; the first test that hits wins. Unrecognised text becomes DanDung. In VB a Nothing
    ''' string compares equal to "", so Nothing also returns DanDung.
    ''' </summary>
    Private Function _autoGetLoaiCT(LoaiCTText As String) As LoaiCongTrinhEnum

        If LoaiCTText = "" Then Return LoaiCongTrinhEnum.DanDung '"Dân dụng"

        ' Lower-casing lets later tests ignore case, and the accented tests below are written in
        ' lower case too.
        LoaiCTText = LoaiCTText.ToLower()

        ' Underscore and run-together forms are checked before the spaced Vietnamese names.
        ' thuy_loi and thuyloi fold into NongNghiep along with the agriculture spellings.
        If LoaiCTText.Contains("dan_dung") Then Return LoaiCongTrinhEnum.DanDung  '"Dân dụng"
        If LoaiCTText.Contains("cong_nghiep") Then Return LoaiCongTrinhEnum.CongNghiep  '"Công nghiệp"
        If LoaiCTText.Contains("giao_thong") Then Return LoaiCongTrinhEnum.GiaoThong  '"Giao thông"
        If LoaiCTText.Contains("nongnghiep") OrElse
           LoaiCTText.Contains("nong_nghiep") OrElse
           LoaiCTText.Contains("thuyloi") OrElse
           LoaiCTText.Contains("thuy_loi") Then Return LoaiCongTrinhEnum.NongNghiep  '"Nông nghiệp và Phát triển nông thôn"
        If LoaiCTText.Contains("hatang") OrElse
           LoaiCTText.Contains("ha_tang") Then Return LoaiCongTrinhEnum.HaTang  '"Hạ tầng kỹ thuật"

        ' Accented forms. Both 'thủy lợi' and 'thuỷ lợi' are accepted because the tone mark can
        ' sit on either vowel.
        If LoaiCTText.Contains("dân dụng") Then Return LoaiCongTrinhEnum.DanDung  '"Dân dụng"
        If LoaiCTText.Contains("công nghiệp") Then Return LoaiCongTrinhEnum.CongNghiep  '"Công nghiệp"
        If LoaiCTText.Contains("giao thông") Then Return LoaiCongTrinhEnum.GiaoThong  '"Giao thông"
        If LoaiCTText.Contains("nông nghiệp") OrElse
           LoaiCTText.Contains("thủy lợi") OrElse
           LoaiCTText.Contains("thuỷ lợi") Then Return LoaiCongTrinhEnum.NongNghiep  '"Nông nghiệp và Phát triển nông thôn"
        If LoaiCTText.Contains("hạ tầng") Then Return LoaiCongTrinhEnum.HaTang  '"Hạ tầng kỹ thuật"

        ' A single digit is read as a zero-based index, from 0 for DanDung to 4 for HaTang. Any
        ' other single character falls through to the default.
        If LoaiCTText.Length = 1 Then
            If LoaiCTText = "0" Then Return LoaiCongTrinhEnum.DanDung
            If LoaiCTText = "1" Then Return LoaiCongTrinhEnum.CongNghiep
            If LoaiCTText = "2" Then Return LoaiCongTrinhEnum.GiaoThong
            If LoaiCTText = "3" Then Return LoaiCongTrinhEnum.NongNghiep
            If LoaiCTText = "4" Then Return LoaiCongTrinhEnum.HaTang
        End If

        Return LoaiCongTrinhEnum.DanDung

    End Function

    ''' <summary>
    ''' Resolves grade text to CapCongTrinhEnum; empty or unrecognised text yields Cap1. A lone
    ''' digit is a zero-based index, so "1" gives Cap2, whereas longer text uses the digit
    ''' literally: "cấp 1" gives Cap1.
    ''' </summary>
    Private Function _autoGetCapCT(CapCTText As String) As CapCongTrinhEnum

        If CapCTText = "" Then Return CapCongTrinhEnum.Cap1

        ' Lower-casing lets Roman numerals such as 'III' match the 'iii' test.
        CapCTText = CapCTText.ToLower()

        If CapCTText.Length = 1 Then
            If CapCTText = "0" Then Return CapCongTrinhEnum.Cap1
            If CapCTText = "1" Then Return CapCongTrinhEnum.Cap2
            If CapCTText = "2" Then Return CapCongTrinhEnum.Cap3
            If CapCTText = "3" Then Return CapCongTrinhEnum.Cap4
            If CapCTText = "4" Then Return CapCongTrinhEnum.CapDB
        End If

        ' "db", "đb" and the full special-grade name are checked before the digits and Roman
        ' numerals so a special-grade text is not caught by the checks below.
        If CapCTText.Contains("db") OrElse CapCTText.Contains("đb") Then Return CapCongTrinhEnum.CapDB
        If CapCTText.Contains("đặc biệt") OrElse CapCTText.Contains("dac biet") Then Return CapCongTrinhEnum.CapDB
        ' Order matters because the Roman tests are substrings of one another: 'iv' is tested
        ' before 'i', and 'iii' before 'ii'. Example: 'cấp iii' holds neither 4 nor iv, so it
        ' matches 'iii' and returns Cap3. Any remaining text containing the letter i ends at Cap1.
        If CapCTText.Contains("4") OrElse CapCTText.Contains("iv") Then Return CapCongTrinhEnum.Cap4
        If CapCTText.Contains("3") OrElse CapCTText.Contains("iii") Then Return CapCongTrinhEnum.Cap3
        If CapCTText.Contains("2") OrElse CapCTText.Contains("ii") Then Return CapCongTrinhEnum.Cap2
        If CapCTText.Contains("1") OrElse CapCTText.Contains("i") Then Return CapCongTrinhEnum.Cap1

        Return CapCongTrinhEnum.Cap1

    End Function

    ''' <summary>
    ''' Resolves design-type text to LoaiThietKeEnum; empty or unrecognised text gives TK_1Buoc.
    ''' Unlike the other resolvers it does not lower-case, but after the single-character branch it
    ''' tests only digits.
    ''' </summary>
    Private Function _autoGetLoaiTK(LoaiTKText As String) As LoaiThietKeEnum

        If LoaiTKText = "" Then Return LoaiThietKeEnum.TK_1Buoc

        ' A single digit is zero-based: 1 means TK_2Buoc and 2 means TK_3Buoc.
        If LoaiTKText.Length = 1 Then
            If LoaiTKText = "0" Then Return LoaiThietKeEnum.TK_1Buoc
            If LoaiTKText = "1" Then Return LoaiThietKeEnum.TK_2Buoc
            If LoaiTKText = "2" Then Return LoaiThietKeEnum.TK_3Buoc
        End If

        ' For longer text the highest digit is tested first and the first hit wins. '2 bước' gives
        ' TK_2Buoc, and text holding both 2 and 3 gives TK_3Buoc.
        If LoaiTKText.Contains("3") Then Return LoaiThietKeEnum.TK_3Buoc
        If LoaiTKText.Contains("2") Then Return LoaiThietKeEnum.TK_2Buoc
        If LoaiTKText.Contains("1") Then Return LoaiThietKeEnum.TK_1Buoc

        Return LoaiThietKeEnum.TK_1Buoc

    End Function
#End Region

#Region "B01_QuanLyDuAn"
    ''' <summary>
    ''' Builds the table on its first call and returns the cached list afterwards. The header runs
    ''' from 10 to 30000 in 12 columns, and the five rows are labelled by construction type, so
    ''' _GetTable chooses among them from the type text.
    ''' </summary>
    Private Function B01_QuanLyDuAn() As List(Of String)
        ' Reuse check: Nothing, or a list holding only a header (Count ≤ 1), falls through to a
        ' fresh build that replaces the field with a new list.
        If _B01_QuanLyDuAn IsNot Nothing AndAlso _B01_QuanLyDuAn.Count > 1 Then
            Return _B01_QuanLyDuAn
        End If

        _B01_QuanLyDuAn = New List(Of String)
        With _B01_QuanLyDuAn
            ' Several rows mix tabs with runs of spaces before the label or between values; the
            ' string _NoiSuy normalises these before parsing.
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	10000	20000	30000   GiaTri")
            .Add("3.282	2.784	2.486	1.921	1.796	1.442	1.18	0.912	0.677	0.486	0.363	0.29    DanDung")
            .Add("3.453	2.93	2.616	2.021	1.89	1.518	1.242	1.071	0.713	0.512	0.382	0.305   CongNghiep")
            .Add("2.936	2.491	2.225	1.719	1.607	1.29	1.056	0.91	0.606	0.435	0.325	0.26    GiaoThong")
            .Add("3.108 2.637   2.355	1.819	1.701	1.366	1.118	0.964	0.642	0.461	0.344	0.275   NongNghiep")
            .Add("2.763	2.344	2.093	1.517	1.486	1.214	1.02    0.856	0.57	0.409	0.306	0.245   HaTang")
        End With
        Return _B01_QuanLyDuAn
    End Function
#End Region

#Region "B02_LapBCNghienCuuTienKhaThi"
    ''' <summary>
    ''' The header starts at 15, so any scaled value at or below 15 takes the first column. Rows are
    ''' keyed by construction type.
    ''' </summary>
    Private Function B02_LapBCNghienCuuTienKhaThi() As List(Of String)
        If _B02_LapBCNghienCuuTienKhaThi IsNot Nothing AndAlso _B02_LapBCNghienCuuTienKhaThi.Count > 1 Then
            Return _B02_LapBCNghienCuuTienKhaThi
        End If

        _B02_LapBCNghienCuuTienKhaThi = New List(Of String)
        With _B02_LapBCNghienCuuTienKhaThi
            .Add("15.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	10000	20000	30000   GiaTri")
            .Add("0.668	0.503	0.376	0.24	0.161	0.100	0.086	0.073	0.05	0.04	0.026	0.022   DanDung")
            .Add("0.757	0.612	0.441	0.294	0.206	0.163	0.141	0.11	0.074	0.057	0.034	0.027   CongNghiep")
            .Add("0.413	0.345	0.251	0.177	0.108	0.071	0.062	0.053	0.036	0.029	0.019	0.016   GiaoThong")
            .Add("0.566	0.472	0.343	0.216	0.144	0.096	0.082	0.07	0.048	0.039	0.025	0.021   NongNghiep")
            .Add("0.431	0.36	0.262	0.183	0.112	0.074	0.065	0.055	0.038	0.03	0.02    0.017   HaTang")
        End With
        Return _B02_LapBCNghienCuuTienKhaThi
    End Function
#End Region

#Region "B03_LapBCNghienCuuKhaThi"
    ''' <summary>
    ''' Same header as B02, 15 to 30000 in 12 columns, with its own rows by construction type.
    ''' </summary>
    Private Function B03_LapBCNghienCuuKhaThi() As List(Of String)
        If _B03_LapBCNghienCuuKhaThi IsNot Nothing AndAlso _B03_LapBCNghienCuuKhaThi.Count > 1 Then
            Return _B03_LapBCNghienCuuKhaThi
        End If

        _B03_LapBCNghienCuuKhaThi = New List(Of String)
        With _B03_LapBCNghienCuuKhaThi
            .Add("15.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	10000	20000	30000   GiaTri")
            .Add("1.114	0.914	0.751	0.534	0.402	0.287	0.246	0.209	0.167	0.134	0.102	0.086   DanDung")
            .Add("1.261	1.112	0.882	0.654	0.515	0.466	0.404	0.315	0.248	0.189	0.135	0.107   CongNghiep")
            .Add("0.689	0.628	0.501	0.393	0.271	0.203	0.177	0.151	0.12	0.097	0.075	0.063   GiaoThong")
            .Add("0.943	0.858	0.685	0.480	0.361	0.273	0.234	0.201	0.161	0.129	0.100	0.084   NongNghiep")
            .Add("0.719	0.654	0.524	0.407	0.28	0.211	0.185	0.158	0.127	0.101	0.078	0.065   HaTang")
        End With
        Return _B03_LapBCNghienCuuKhaThi
    End Function
#End Region

#Region "B04_LapBCKinhTeKyThuat"
    ''' <summary>
    ''' The shortest table, with four points from 1.0 to 15. A scaled value of 2 on the DanDung row
    ''' interpolates to 6.5 + 1 × (4.7 − 6.5) / 2 = 5.6, then 0.056.
    ''' </summary>
    Private Function B04_LapBCKinhTeKyThuat() As List(Of String)
        If _B04_LapBCKinhTeKyThuat IsNot Nothing AndAlso _B04_LapBCKinhTeKyThuat.Count > 1 Then
            Return _B04_LapBCKinhTeKyThuat
        End If

        _B04_LapBCKinhTeKyThuat = New List(Of String)
        With _B04_LapBCKinhTeKyThuat
            .Add("1.0	3.0	7.0	15  GiaTri")
            .Add("6.5	4.7	4.2	3.6 DanDung")
            .Add("6.7	4.8	4.3	3.8 CongNghiep")
            .Add("5.4	3.6	2.7	2.5 GiaoThong")
            .Add("6.2	4.4	3.9	3.6 NongNghiep")
            .Add("5.8	4.2	3.4	3.0 HaTang")
        End With
        Return _B04_LapBCKinhTeKyThuat
    End Function
#End Region

#Region "B05_DanDung_3Buoc_ThietKeKyThuat" '%
    ''' <summary>
    ''' First of the design tables: the header runs from 10 to 10000 in 11 columns and rows are
    ''' keyed by grade. It is used only when the resolved design type is TK_3Buoc. The Cap4 row is
    ''' zero from 1000 on, so values at or past 1000 give 0, and values between 500 and 1000
    ''' interpolate toward 0.
    ''' </summary>
    Private Function B05_DanDung_3Buoc_ThietKeKyThuat() As List(Of String)
        If _B05_DanDung_3Buoc_ThietKeKyThuat IsNot Nothing AndAlso _B05_DanDung_3Buoc_ThietKeKyThuat.Count > 1 Then
            Return _B05_DanDung_3Buoc_ThietKeKyThuat
        End If

        _B05_DanDung_3Buoc_ThietKeKyThuat = New List(Of String)
        With _B05_DanDung_3Buoc_ThietKeKyThuat
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000   GiaTri")
            .Add("3.22	2.81	2.36	2.15	1.96	1.65	1.36	1.16	0.89	0.68	0.61    CapDB")
            .Add("2.93	2.55	2.14	1.94	1.78	1.50	1.22	1.05	0.80	0.61	0.55    Cap1")
            .Add("2.67	2.33	1.96	1.77	1.62	1.37	1.11	0.94	0.73	0.55	0.50    Cap2")
            .Add("2.36	2.07	1.74	1.57	1.43	1.21	0.98	0.83	0.64	0.48	0.44    Cap3")
            .Add("2.07	1.81	1.48	1.30	1.06	0.89	0.00	0.00	0.00	0.00	0.00    Cap4")
        End With
        Return _B05_DanDung_3Buoc_ThietKeKyThuat
    End Function
#End Region

#Region "B06_DanDung_2Buoc_ThietKeBanVeThiCong" '%
    ''' <summary>
    ''' Two-step counterpart of B05, with the same header and grade rows, requiring TK_2Buoc. Labels
    ''' here follow a single space, which the whitespace clean-up turns into a tab. Cap4 is zero
    ''' from 1000 on.
    ''' </summary>
    Private Function B06_DanDung_2Buoc_ThietKeBanVeThiCong() As List(Of String)
        If _B06_DanDung_2Buoc_ThietKeBanVeThiCong IsNot Nothing AndAlso _B06_DanDung_2Buoc_ThietKeBanVeThiCong.Count > 1 Then
            Return _B06_DanDung_2Buoc_ThietKeBanVeThiCong
        End If

        _B06_DanDung_2Buoc_ThietKeBanVeThiCong = New List(Of String)
        With _B06_DanDung_2Buoc_ThietKeBanVeThiCong
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000 GiaTri")
            .Add("4.66	4.05	3.41	3.10	2.83	2.39	1.93	1.65	1.28	0.99	0.91 CapDB")
            .Add("4.22	3.66	3.10	2.82	2.57	2.17	1.76	1.51	1.16	0.90	0.80 Cap1")
            .Add("3.85	3.33	2.80	2.54	2.34	1.98	1.61	1.36	1.06	0.82	0.72 Cap2")
            .Add("3.41	2.95	2.48	2.25	2.07	1.75	1.43	1.20	0.94	0.72	0.63 Cap3")
            .Add("2.92	2.55	2.12	1.86	1.51	1.30	0.00	0.00	0.00	0.00	0.00 Cap4")
        End With
        Return _B06_DanDung_2Buoc_ThietKeBanVeThiCong
    End Function
#End Region

#Region "B07_CongNghiep_3Buoc_ThietKeKyThuat" '%
    ''' <summary>
    ''' Three-step table for the CongNghiep type, chosen by the Gtkkt key. It has the same 11-column
    ''' header and grade rows, and Cap4 is zero from 1000 on.
    ''' </summary>
    Private Function B07_CongNghiep_3Buoc_ThietKeKyThuat() As List(Of String)
        If _B07_CongNghiep_3Buoc_ThietKeKyThuat IsNot Nothing AndAlso _B07_CongNghiep_3Buoc_ThietKeKyThuat.Count > 1 Then
            Return _B07_CongNghiep_3Buoc_ThietKeKyThuat
        End If

        _B07_CongNghiep_3Buoc_ThietKeKyThuat = New List(Of String)
        With _B07_CongNghiep_3Buoc_ThietKeKyThuat
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000   GiaTri")
            .Add("2.96	2.73	2.34	2.13	1.92	1.76	1.54	1.30	0.97	0.79	0.70    CapDB")
            .Add("2.47	2.27	1.93	1.77	1.60	1.46	1.28	1.09	0.80	0.65	0.58    Cap1")
            .Add("2.03	1.86	1.59	1.46	1.32	1.20	1.05	0.90	0.66	0.53	0.48    Cap2")
            .Add("1.78	1.65	1.40	1.27	1.17	1.06	0.93	0.79	0.58	0.47	0.42    Cap3")
            .Add("1.59	1.47	1.24	1.14	0.98	0.83	0.00	0.00	0.00	0.00	0.00    Cap4")
        End With
        Return _B07_CongNghiep_3Buoc_ThietKeKyThuat
    End Function
#End Region

#Region "B08_CongNghiep_2Buoc_ThietKeBanVeThiCong" '%
    ''' <summary>
    ''' Two-step CongNghiep table. Its CapDB row alone separates the label with spaces while the
    ''' other rows use tabs. Both forms parse, and both pass the space-or-tab label check in
    ''' _GetTable.
    ''' </summary>
    Private Function B08_CongNghiep_2Buoc_ThietKeBanVeThiCong() As List(Of String)
        If _B08_CongNghiep_2Buoc_ThietKeBanVeThiCong IsNot Nothing AndAlso _B08_CongNghiep_2Buoc_ThietKeBanVeThiCong.Count > 1 Then
            Return _B08_CongNghiep_2Buoc_ThietKeBanVeThiCong
        End If

        _B08_CongNghiep_2Buoc_ThietKeBanVeThiCong = New List(Of String)
        With _B08_CongNghiep_2Buoc_ThietKeBanVeThiCong
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000	GiaTri")
            .Add("4.70	4.27	3.66	3.32	3.01	2.75	2.40	2.03	1.52	1.21	1.04    CapDB")
            .Add("3.87	3.57	3.02	2.77	2.50	2.28	2.01	1.70	1.26	1.02	0.88	Cap1")
            .Add("3.13	2.90	2.43	2.24	2.03	1.90	1.66	1.42	1.04	0.82	0.72	Cap2")
            .Add("2.78	2.57	2.16	1.99	1.79	1.68	1.47	1.25	0.91	0.72	0.64	Cap3")
            .Add("2.46	2.25	1.89	1.72	1.47	1.22	0.00	0.00	0.00	0.00	0.00	Cap4")
        End With
        Return _B08_CongNghiep_2Buoc_ThietKeBanVeThiCong
    End Function
#End Region

#Region "B09_GiaoThong_3Buoc_ThietKeKyThuat" '%
    ''' <summary>
    ''' Three-step GiaoThong table. Here Cap4 keeps a value of 0.43 at 1000 and drops to zero from
    ''' 2000, so X = 1500 interpolates to 0.215 before the percent division.
    ''' </summary>
    Private Function B09_GiaoThong_3Buoc_ThietKeKyThuat() As List(Of String)
        If _B09_GiaoThong_3Buoc_ThietKeKyThuat IsNot Nothing AndAlso _B09_GiaoThong_3Buoc_ThietKeKyThuat.Count > 1 Then
            Return _B09_GiaoThong_3Buoc_ThietKeKyThuat
        End If

        _B09_GiaoThong_3Buoc_ThietKeKyThuat = New List(Of String)
        With _B09_GiaoThong_3Buoc_ThietKeKyThuat
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000	GiaTri")
            .Add("2.05	1.92	1.68	1.50	1.36	1.24	1.08	0.92	0.68	0.51	0.45	CapDB")
            .Add("1.44	1.39	1.13	1.05	0.95	0.81	0.68	0.58	0.44	0.34	0.28	Cap1")
            .Add("1.19	1.08	0.92	0.84	0.77	0.70	0.60	0.51	0.39	0.29	0.25	Cap2")
            .Add("1.05	0.93	0.81	0.74	0.68	0.58	0.48	0.43	0.32	0.25	0.21	Cap3")
            .Add("0.95	0.87	0.76	0.69	0.59	0.49	0.43	0.00	0.00	0.00	0.00	Cap4")
        End With
        Return _B09_GiaoThong_3Buoc_ThietKeKyThuat
    End Function
#End Region

#Region "B10_GiaoThong_2Buoc_ThietKeBanVeThiCong" '%
    ''' <summary>
    ''' Two-step GiaoThong table. Cap4 is zero from 1000 on, unlike in its three-step pair B09.
    ''' </summary>
    Private Function B10_GiaoThong_2Buoc_ThietKeBanVeThiCong() As List(Of String)
        If _B10_GiaoThong_2Buoc_ThietKeBanVeThiCong IsNot Nothing AndAlso _B10_GiaoThong_2Buoc_ThietKeBanVeThiCong.Count > 1 Then
            Return _B10_GiaoThong_2Buoc_ThietKeBanVeThiCong
        End If

        _B10_GiaoThong_2Buoc_ThietKeBanVeThiCong = New List(Of String)
        With _B10_GiaoThong_2Buoc_ThietKeBanVeThiCong
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000	GiaTri")
            .Add("3.01	2.76	2.36	2.15	1.95	1.78	1.52	1.32	1.02	0.75	0.66	CapDB")
            .Add("2.27	2.15	1.83	1.67	1.51	1.38	1.21	1.03	0.79	0.61	0.49	Cap1")
            .Add("1.67	1.55	1.32	1.20	1.10	1.01	0.85	0.72	0.56	0.42	0.36	Cap2")
            .Add("1.48	1.37	1.17	1.06	0.97	0.82	0.70	0.59	0.45	0.33	0.29	Cap3")
            .Add("1.37	1.26	1.08	0.98	0.83	0.71	0.00	0.00	0.00	0.00	0.00	Cap4")
        End With
        Return _B10_GiaoThong_2Buoc_ThietKeBanVeThiCong
    End Function
#End Region

#Region "B11_NongNghiep_3Buoc_ThietKeKyThuat" '%
    ''' <summary>
    ''' Three-step NongNghiep table. Cap4 runs to 0.64 at 1000 and is zero from 2000.
    ''' </summary>
    Private Function B11_NongNghiep_3Buoc_ThietKeKyThuat() As List(Of String)
        If _B11_NongNghiep_3Buoc_ThietKeKyThuat IsNot Nothing AndAlso _B11_NongNghiep_3Buoc_ThietKeKyThuat.Count > 1 Then
            Return _B11_NongNghiep_3Buoc_ThietKeKyThuat
        End If

        _B11_NongNghiep_3Buoc_ThietKeKyThuat = New List(Of String)
        With _B11_NongNghiep_3Buoc_ThietKeKyThuat
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000	GiaTri")
            .Add("2.98	2.60	2.20	1.98	1.83	1.54	1.30	1.13	0.85	0.66	0.58	CapDB")
            .Add("2.7	2.36	1.99	1.78	1.66	1.39	1.17	1.02	0.77	0.59	0.52	Cap1")
            .Add("2.48	2.14	1.80	1.61	1.51	1.22	1.05	0.87	0.67	0.49	0.42	Cap2")
            .Add("2.2	1.90	1.60	1.43	1.24	1.06	0.90	0.77	0.59	0.43	0.37	Cap3")
            .Add("1.74	1.52	1.27	1.12	1.01	0.80	0.64	0.00	0.00	0.00	0.00	Cap4")
        End With
        Return _B11_NongNghiep_3Buoc_ThietKeKyThuat
    End Function
#End Region

#Region "B12_NongNghiep_2Buoc_ThietKeBanVeThiCong" '%
    ''' <summary>
    ''' Two-step NongNghiep table, with Cap4 zero from 1000 on.
    ''' </summary>
    Private Function B12_NongNghiep_2Buoc_ThietKeBanVeThiCong() As List(Of String)
        If _B12_NongNghiep_2Buoc_ThietKeBanVeThiCong IsNot Nothing AndAlso _B12_NongNghiep_2Buoc_ThietKeBanVeThiCong.Count > 1 Then
            Return _B12_NongNghiep_2Buoc_ThietKeBanVeThiCong
        End If

        _B12_NongNghiep_2Buoc_ThietKeBanVeThiCong = New List(Of String)
        With _B12_NongNghiep_2Buoc_ThietKeBanVeThiCong
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000	GiaTri")
            .Add("4.29	3.75	3.17	2.85	2.60	2.21	1.87	1.58	1.22	0.95	0.83	CapDB")
            .Add("3.89	3.40	2.87	2.57	2.36	2.00	1.69	1.43	1.10	0.85	0.74	Cap1")
            .Add("3.53	3.11	2.62	2.34	2.15	1.73	1.48	1.25	0.96	0.69	0.58	Cap2")
            .Add("3.13	2.76	2.31	2.07	1.79	1.52	1.29	1.10	0.83	0.60	0.51	Cap3")
            .Add("2.48	2.19	1.82	1.61	1.41	1.14	0.00	0.00	0.00	0.00	0.00	Cap4")
        End With
        Return _B12_NongNghiep_2Buoc_ThietKeBanVeThiCong
    End Function
#End Region

#Region "B13_HaTang_3Buoc_ThietKeKyThuat" '%
    ''' <summary>
    ''' Three-step HaTang table. Cap4 runs to 0.58 at 1000 and is zero from 2000.
    ''' </summary>
    Private Function B13_HaTang_3Buoc_ThietKeKyThuat() As List(Of String)
        If _B13_HaTang_3Buoc_ThietKeKyThuat IsNot Nothing AndAlso _B13_HaTang_3Buoc_ThietKeKyThuat.Count > 1 Then
            Return _B13_HaTang_3Buoc_ThietKeKyThuat
        End If

        _B13_HaTang_3Buoc_ThietKeKyThuat = New List(Of String)
        With _B13_HaTang_3Buoc_ThietKeKyThuat
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000	GiaTri")
            .Add("2.22	1.94	1.63	1.48	1.36	1.14	0.97	0.83	0.61	0.48	0.43	CapDB")
            .Add("2.09	1.83	1.53	1.38	1.28	1.04	0.90	0.75	0.53	0.39	0.33	Cap1")
            .Add("1.86	1.62	1.36	1.22	1.13	0.91	0.78	0.66	0.47	0.34	0.29	Cap2")
            .Add("1.62	1.39	1.19	1.07	0.97	0.80	0.70	0.56	0.41	0.29	0.25	Cap3")
            .Add("1.45	1.23	1.01	0.92	0.80	0.70	0.58	0.00	0.00	0.00	0.00	Cap4")
        End With
        Return _B13_HaTang_3Buoc_ThietKeKyThuat
    End Function
#End Region

#Region "B14_HaTang_2Buoc_ThietKeBanVeThiCong" '%
    ''' <summary>
    ''' Two-step HaTang table, with Cap4 zero from 1000. Gtkbv maps to it only when the type
    ''' resolves to HaTang.
    ''' </summary>
    Private Function B14_HaTang_2Buoc_ThietKeBanVeThiCong() As List(Of String)
        If _B14_HaTang_2Buoc_ThietKeBanVeThiCong IsNot Nothing AndAlso _B14_HaTang_2Buoc_ThietKeBanVeThiCong.Count > 1 Then
            Return _B14_HaTang_2Buoc_ThietKeBanVeThiCong
        End If

        _B14_HaTang_2Buoc_ThietKeBanVeThiCong = New List(Of String)
        With _B14_HaTang_2Buoc_ThietKeBanVeThiCong
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000	2000	5000	8000	10000	GiaTri")
            .Add("3.23	2.79	2.35	2.13	1.95	1.64	1.39	1.19	0.90	0.70	0.63	CapDB")
            .Add("3.01	2.63	2.21	1.99	1.82	1.49	1.28	1.07	0.79	0.58	0.49	Cap1")
            .Add("2.68	2.33	1.97	1.77	1.58	1.32	1.14	0.92	0.70	0.51	0.43	Cap2")
            .Add("2.36	2.01	1.72	1.55	1.39	1.16	1.02	0.81	0.61	0.44	0.36	Cap3")
            .Add("2.07	1.76	1.49	1.35	1.15	0.98	0.00	0.00	0.00	0.00	0.00	Cap4")
        End With
        Return _B14_HaTang_2Buoc_ThietKeBanVeThiCong
    End Function
#End Region

#Region "B15_ThamTraBCNghienCuuTienKhaThi"
    ''' <summary>
    ''' Same 15 to 30000 header as B02, with rows by construction type. Rounding to five digits
    ''' happens before the division by 100, so results from these small cells can carry up to seven
    ''' decimals.
    ''' </summary>
    Private Function B15_ThamTraBCNghienCuuTienKhaThi() As List(Of String)
        If _B15_ThamTraBCNghienCuuTienKhaThi IsNot Nothing AndAlso _B15_ThamTraBCNghienCuuTienKhaThi.Count > 1 Then
            Return _B15_ThamTraBCNghienCuuTienKhaThi
        End If

        _B15_ThamTraBCNghienCuuTienKhaThi = New List(Of String)
        With _B15_ThamTraBCNghienCuuTienKhaThi
            .Add("15.0	20.0	50.0	100.0	200.0	500.0	1000	2000	5000	10000	20000	30000	GiaTri")
            .Add("0.071	0.059	0.048	0.034	0.025	0.016	0.014	0.012	0.009	0.007	0.005	0.004	DanDung")
            .Add("0.098	0.083	0.067	0.049	0.037	0.028	0.025	0.02	0.015	0.01	0.007	0.005	CongNghiep")
            .Add("0.054	0.049	0.039	0.03	0.02	0.013	0.011	0.009	0.007	0.005	0.004	0.003	GiaoThong")
            .Add("0.064	0.058	0.047	0.033	0.024	0.015	0.013	0.011	0.009	0.006	0.005	0.004	NongNghiep")
            .Add("0.056	0.051	0.041	0.032	0.021	0.013	0.012	0.01	0.008	0.005	0.004	0.003	HaTang")
        End With
        Return _B15_ThamTraBCNghienCuuTienKhaThi
    End Function
#End Region

#Region "B16_ThamTraBCNghienCuuKhaThi"
    ''' <summary>
    ''' Same layout as B15, with its own rows by construction type.
    ''' </summary>
    Private Function B16_ThamTraBCNghienCuuKhaThi() As List(Of String)
        If _B16_ThamTraBCNghienCuuKhaThi IsNot Nothing AndAlso _B16_ThamTraBCNghienCuuKhaThi.Count > 1 Then
            Return _B16_ThamTraBCNghienCuuKhaThi
        End If

        _B16_ThamTraBCNghienCuuKhaThi = New List(Of String)
        With _B16_ThamTraBCNghienCuuKhaThi
            .Add("15.0	20.0	50.0	100.0	200.0	500.0	1000	2000	5000	10000	20000	30000	GiaTri")
            .Add("0.204	0.168	0.138	0.097	0.07	0.046	0.041	0.034	0.026	0.019	0.015	0.012	DanDung")
            .Add("0.281	0.238	0.19	0.141	0.107	0.08	0.07	0.056	0.044	0.029	0.02	0.015	CongNghiep")
            .Add("0.153	0.139	0.112	0.087	0.058	0.036	0.032	0.026	0.02	0.014	0.01	0.009	GiaoThong")
            .Add("0.182	0.167	0.133	0.094	0.068	0.044	0.037	0.032	0.026	0.017	0.014	0.01	NongNghiep")
            .Add("0.16	0.145	0.116	0.092	0.06	0.037	0.034	0.029	0.022	0.015	0.01	0.009	HaTang")
        End With
        Return _B16_ThamTraBCNghienCuuKhaThi
    End Function
#End Region

#Region "B17_ThamTraThietKeXD"
    ''' <summary>
    ''' Header from 10 to 10000 in 11 columns, with rows by construction type. The keys Gttbcktkt_tk
    ''' and Gtttkkt both lead here.
    ''' </summary>
    Private Function B17_ThamTraThietKeXD() As List(Of String)
        If _B17_ThamTraThietKeXD IsNot Nothing AndAlso _B17_ThamTraThietKeXD.Count > 1 Then
            Return _B17_ThamTraThietKeXD
        End If

        _B17_ThamTraThietKeXD = New List(Of String)
        With _B17_ThamTraThietKeXD
            .Add("10.00	20.00	50.00	100.0	200.0	500.0	1000	2000	5000	8000	10000	GiaTri")
            .Add("0.258	0.223	0.172	0.143	0.108	0.083	0.068	0.044	0.033	0.028	0.026	DanDung")
            .Add("0.29	0.252	0.192	0.146	0.113	0.087	0.066	0.053	0.038	0.031	0.028	CongNghiep")
            .Add("0.17	0.147	0.113	0.084	0.073	0.055	0.042	0.035	0.024	0.02	0.017	GiaoThong")
            .Add("0.189	0.163	0.125	0.093	0.073	0.056	0.043	0.035	0.026	0.022	0.019	NongNghiep")
            .Add("0.197	0.172	0.133	0.099	0.076	0.059	0.046	0.04	0.029	0.024	0.021	HaTang")
        End With
        Return _B17_ThamTraThietKeXD
    End Function
#End Region

#Region "B18_ThamTraDuToanXD"
    ''' <summary>
    ''' Same layout as B17. It is reached from both Gttbcktkt_dt and Gttdt.
    ''' </summary>
    Private Function B18_ThamTraDuToanXD() As List(Of String)
        If _B18_ThamTraDuToanXD IsNot Nothing AndAlso _B18_ThamTraDuToanXD.Count > 1 Then
            Return _B18_ThamTraDuToanXD
        End If

        _B18_ThamTraDuToanXD = New List(Of String)
        With _B18_ThamTraDuToanXD
            .Add("10.00	20.00	50.0	100.0	200.0	500.0	1000	2000	5000	8000	10000	GiaTri")
            .Add("0.250	0.219	0.166	0.14	0.105	0.077	0.064	0.043	0.032	0.027	0.025	DanDung")
            .Add("0.282	0.244	0.185	0.141	0.108	0.083	0.062	0.05	0.034	0.03	0.027	CongNghiep")
            .Add("0.166	0.142	0.106	0.082	0.069	0.052	0.041	0.034	0.021	0.018	0.016	GiaoThong")
            .Add("0.183	0.158	0.119	0.092	0.07	0.053	0.04	0.034	0.024	0.021	0.018	NongNghiep")
            .Add("0.191	0.166	0.128	0.095	0.072	0.056	0.044	0.037	0.026	0.022	0.02	HaTang")
        End With
        Return _B18_ThamTraDuToanXD
    End Function
#End Region

#Region "B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan"
    ''' <summary>
    ''' A single data row labelled DinhMuc, with a header from 1 to 100, so _GetTable takes its
    ''' row-1 fallback. No key in autoGetLoaiDinhMucCP returns this table.
    ''' </summary>
    Private Function B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan() As List(Of String)
        If _B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan IsNot Nothing AndAlso _B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan.Count > 1 Then
            Return _B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan
        End If

        _B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan = New List(Of String)
        With _B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan
            .Add("1.00	3.00	5.00	10.00	20.00	50.00	100.0   GiaTri")
            .Add("0.816	0.583	0.505	0.389	0.311	0.176	0.114    DinhMuc")
        End With
        Return _B19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan
    End Function
#End Region

#Region "B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD" '%
    ''' <summary>
    ''' Eight columns up to 2000, with rows by construction type. Past 2000 the last column is
    ''' returned unchanged. Reached from the key Glcnt.
    ''' </summary>
    Private Function B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD() As List(Of String)
        If _B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD IsNot Nothing AndAlso _B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD.Count > 1 Then
            Return _B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD
        End If

        _B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD = New List(Of String)
        With _B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD
            .Add("10.00	20.00	50.0	100.0	200.0	500.0	1000	2000	GiaTri")
            .Add("0.432	0.346	0.195	0.127	0.078	0.057	0.04	0.032	DanDung")
            .Add("0.549	0.379	0.211	0.144	0.096	0.067	0.052	0.041	CongNghiep")
            .Add("0.346	0.237	0.151	0.09	0.057	0.043	0.029	0.023	GiaoThong")
            .Add("0.361	0.302	0.166	0.094	0.066	0.046	0.031	0.026	NongNghiep")
            .Add("0.388	0.325	0.172	0.106	0.069	0.052	0.038	0.028	HaTang")
        End With
        Return _B20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD
    End Function
#End Region

#Region "B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB"
    ''' <summary>
    ''' Same eight-column layout as B20, with its own rows. Reached from the key Glcldtb.
    ''' </summary>
    Private Function B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB() As List(Of String)
        If _B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB IsNot Nothing AndAlso _B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB.Count > 1 Then
            Return _B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB
        End If

        _B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB = New List(Of String)
        With _B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB
            .Add("10.00	20.0	50.0	100.0	200.0	500.0	1000	2000	GiaTri")
            .Add("0.367	0.346	0.181	0.113	0.102	0.081	0.055	0.043	DanDung")
            .Add("0.549	0.494	0.28	0.177	0.152	0.123	0.084	0.066	CongNghiep")
            .Add("0.261	0.23	0.131	0.084	0.074	0.056	0.04	0.032	GiaoThong")
            .Add("0.281	0.245	0.14	0.09	0.078	0.061	0.05	0.037	NongNghiep")
            .Add("0.302	0.26	0.156	0.102	0.087	0.069	0.054	0.041	HaTang")
        End With
        Return _B21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB
    End Function
#End Region

#Region "B22_GiamSatThiCongXD"
    ''' <summary>
    ''' Header from 10 to 10000, with rows by construction type. Reached from the key Ggstcxd.
    ''' </summary>
    Private Function B22_GiamSatThiCongXD() As List(Of String)
        If _B22_GiamSatThiCongXD IsNot Nothing AndAlso _B22_GiamSatThiCongXD.Count > 1 Then
            Return _B22_GiamSatThiCongXD
        End If

        _B22_GiamSatThiCongXD = New List(Of String)
        With _B22_GiamSatThiCongXD
            .Add("10.00	20.0	50.0	100.0	200.0	500.0	1000	2000	5000	8000	10000	GiaTri")
            .Add("3.285	2.853	2.435	1.845	1.546	1.188	0.797	0.694	0.62	0.53	0.478	DanDung")
            .Add("3.508	3.137	2.559	2.074	1.604	1.301	0.823	0.716	0.64	0.55	0.493	CongNghiep")
            .Add("3.203	2.70	2.356	1.714	1.272	1.003	0.731	0.636	0.55	0.48	0.438	GiaoThong")
            .Add("2.598	2.292	2.075	1.545	1.189	0.950	0.631	0.550	0.49	0.42	0.378	NongNghiep")
            .Add("2.566	2.256	1.984	1.461	1.142	0.912	0.584	0.509	0.452	0.39	0.350	HaTang")
        End With
        Return _B22_GiamSatThiCongXD
    End Function
#End Region

#Region "B23_GiamSatLapDatThietBi"
    ''' <summary>
    ''' Same layout as B22, with its own rows. Reached from the key Ggsldtb.
    ''' </summary>
    Private Function B23_GiamSatLapDatThietBi() As List(Of String)
        If _B23_GiamSatLapDatThietBi IsNot Nothing AndAlso _B23_GiamSatLapDatThietBi.Count > 1 Then
            Return _B23_GiamSatLapDatThietBi
        End If

        _B23_GiamSatLapDatThietBi = New List(Of String)
        With _B23_GiamSatLapDatThietBi
            .Add("10.00	20.00	50.0	100.0	200.0	500.0	1000	2000	5000	8000	10000	GiaTri")
            .Add("0.844	0.715	0.596	0.394	0.305	0.261	0.176	0.153	0.132	0.112	0.11	DanDung")
            .Add("1.147	1.005	0.958	0.811	0.49	0.422	0.356	0.309	0.27	0.23	0.21	CongNghiep")
            .Add("0.677	0.58	0.486	0.32	0.261	0.217	0.146	0.127	0.11	0.092	0.085	GiaoThong")
            .Add("0.718	0.585	0.52	0.344	0.276	0.232	0.159	0.138	0.12	0.098	0.091	NongNghiep")
            .Add("0.803	0.69	0.575	0.383	0.30	0.261	0.173	0.15	0.126	0.105	0.095	HaTang")
        End With
        Return _B23_GiamSatLapDatThietBi
    End Function
#End Region

#Region "B24_GiamSatCongTacKhaoSatXD"
    ''' <summary>
    ''' Five points from 1 to 50 and one DinhMuc row, which serves whatever type or grade is passed.
    ''' Above 50 the result stays at the last cell, 2.381 / 100. Reached from the key Ggsks.
    ''' </summary>
    Private Function B24_GiamSatCongTacKhaoSatXD() As List(Of String)
        If _B24_GiamSatCongTacKhaoSatXD IsNot Nothing AndAlso _B24_GiamSatCongTacKhaoSatXD.Count > 1 Then
            Return _B24_GiamSatCongTacKhaoSatXD
        End If

        _B24_GiamSatCongTacKhaoSatXD = New List(Of String)
        With _B24_GiamSatCongTacKhaoSatXD
            .Add("1.000	5.000	10.00	20.00	50.00   GiaTri")
            .Add("4.072	3.541	3.079	2.707	2.381    DinhMuc")
        End With
        Return _B24_GiamSatCongTacKhaoSatXD
    End Function
#End Region

#Region "B25_QuyDoiVonDauTuXD"
    ''' <summary>
    ''' The header starts at 100, so smaller scaled values return the first cell. There is a single
    ''' DinhMuc row, and no key in autoGetLoaiDinhMucCP returns this table.
    ''' </summary>
    Private Function B25_QuyDoiVonDauTuXD() As List(Of String)
        If _B25_QuyDoiVonDauTuXD IsNot Nothing AndAlso _B25_QuyDoiVonDauTuXD.Count > 1 Then
            Return _B25_QuyDoiVonDauTuXD
        End If

        _B25_QuyDoiVonDauTuXD = New List(Of String)
        With _B25_QuyDoiVonDauTuXD
            .Add("100.0	300.0	500.0	1000	2000	5000	10000   GiaTri")
            .Add("0.109	0.065	0.053	0.037	0.034	0.025	0.02    DinhMuc")
        End With
        Return _B25_QuyDoiVonDauTuXD
    End Function
#End Region

#Region "BTT210_ThamDinhThietKe"
    ''' <summary>
    ''' Nine columns from 15 to 8000, with rows by construction type. Reached from the key
    ''' Gtttk_BTC.
    ''' </summary>
    Private Function BTT210_ThamDinhThietKe() As List(Of String)
        If _BTT210_ThamDinhThietKe IsNot Nothing AndAlso _BTT210_ThamDinhThietKe.Count > 1 Then
            Return _BTT210_ThamDinhThietKe
        End If

        _BTT210_ThamDinhThietKe = New List(Of String)
        With _BTT210_ThamDinhThietKe
            .Add("15.0	50.0	100.0	200.0	500.0	1000	2000	5000	8000	GiaTri")
            .Add("0.165	0.11	0.085	0.065	0.05	0.041	0.029	0.022	0.019	DanDung")
            .Add("0.19	0.126	0.097	0.075	0.058	0.044	0.035	0.026	0.022	CongNghiep")
            .Add("0.109	0.072	0.055	0.043	0.033	0.025	0.021	0.016	0.014	GiaoThong")
            .Add("0.121	0.08	0.061	0.048	0.037	0.028	0.023	0.017	0.014	NongNghiep")
            .Add("0.126	0.085	0.065	0.05	0.039	0.03	0.026	0.019	0.017	HaTang")
        End With
        Return _BTT210_ThamDinhThietKe
    End Function
#End Region

#Region "BTT210_ThamDinhDuToanXD"
    ''' <summary>
    ''' Same header as BTT210_ThamDinhThietKe, with its own rows. Reached from the key Gttdt_BTC.
    ''' </summary>
    Private Function BTT210_ThamDinhDuToanXD() As List(Of String)
        If _BTT210_ThamDinhDuToanXD IsNot Nothing AndAlso _BTT210_ThamDinhDuToanXD.Count > 1 Then
            Return _BTT210_ThamDinhDuToanXD
        End If

        _BTT210_ThamDinhDuToanXD = New List(Of String)
        With _BTT210_ThamDinhDuToanXD
            .Add("15.0	50.0	100.0	200.0	500.0	1000	2000	5000	8000	GiaTri")
            .Add("0.16	0.106	0.083	0.062	0.046	0.038	0.028	0.021	0.018	DanDung")
            .Add("0.185	0.121	0.094	0.072	0.055	0.041	0.033	0.023	0.02	CongNghiep")
            .Add("0.106	0.068	0.054	0.041	0.031	0.024	0.02	0.014	0.012	GiaoThong")
            .Add("0.117	0.076	0.06	0.046	0.035	0.026	0.022	0.016	0.014	NongNghiep")
            .Add("0.122	0.082	0.062	0.047	0.037	0.029	0.024	0.017	0.014	HaTang")
        End With
        Return _BTT210_ThamDinhDuToanXD
    End Function
#End Region

#Region "BTT210_ThamDinhThietKe_MoiDVNgoai"
    ''' <summary>
    ''' Same header and row labels as BTT210_ThamDinhThietKe, with cells written to four decimals.
    ''' No key in autoGetLoaiDinhMucCP returns this table.
    ''' </summary>
    Private Function BTT210_ThamDinhThietKe_MoiDVNgoai() As List(Of String)
        If _BTT210_ThamDinhThietKe_MoiDVNgoai IsNot Nothing AndAlso _BTT210_ThamDinhThietKe_MoiDVNgoai.Count > 1 Then
            Return _BTT210_ThamDinhThietKe_MoiDVNgoai
        End If

        _BTT210_ThamDinhThietKe_MoiDVNgoai = New List(Of String)
        With _BTT210_ThamDinhThietKe_MoiDVNgoai
            .Add("15.000	50.000	100.000	200.00	500.00	1000	2000	5000	8000	GiaTri")
            .Add("0.0495	0.033	0.0255	0.0195	0.0150	0.0123	0.0087	0.0066	0.0057	DanDung")
            .Add("0.0570	0.0378	0.0291	0.0225	0.0174	0.0132	0.0105	0.0078	0.0066	CongNghiep")
            .Add("0.0327	0.0216	0.0165	0.0129	0.0099	0.0075	0.0063	0.0048	0.0042	GiaoThong")
            .Add("0.0363	0.024	0.0183	0.0144	0.0111	0.0084	0.0069	0.0051	0.0042	NongNghiep")
            .Add("0.0378	0.0255	0.0195	0.015	0.0117	0.009	0.0078	0.0057	0.0051	HaTang")
        End With
        Return _BTT210_ThamDinhThietKe_MoiDVNgoai
    End Function
#End Region

#Region "BTT210_ThamDinhDuToanXD_MoiDVNgoai"
    ''' <summary>
    ''' Counterpart of BTT210_ThamDinhDuToanXD with the same layout. Like the previous table, no key
    ''' maps to it.
    ''' </summary>
    Private Function BTT210_ThamDinhDuToanXD_MoiDVNgoai() As List(Of String)
        If _BTT210_ThamDinhDuToanXD_MoiDVNgoai IsNot Nothing AndAlso _BTT210_ThamDinhDuToanXD_MoiDVNgoai.Count > 1 Then
            Return _BTT210_ThamDinhDuToanXD_MoiDVNgoai
        End If

        _BTT210_ThamDinhDuToanXD_MoiDVNgoai = New List(Of String)
        With _BTT210_ThamDinhDuToanXD_MoiDVNgoai
            .Add("15.000	50.000	100.00	200.00	500.00	1000	2000	5000	8000	GiaTri")
            .Add("0.0480	0.0318	0.0249	0.0186	0.0138	0.0114	0.0084	0.0063	0.0054	DanDung")
            .Add("0.0555	0.0363	0.0282	0.0216	0.0165	0.0123	0.0099	0.0069	0.006	CongNghiep")
            .Add("0.0318	0.0204	0.0162	0.0123	0.0093	0.0072	0.006	0.0042	0.0036	GiaoThong")
            .Add("0.0351	0.0228	0.018	0.0138	0.0105	0.0078	0.0066	0.0048	0.00422	NongNghiep")
            .Add("0.0366	0.0246	0.0186	0.0141	0.0111	0.0087	0.0072	0.0051	0.0042	HaTang")
        End With
        Return _BTT210_ThamDinhDuToanXD_MoiDVNgoai
    End Function
#End Region

#Region "BTT1762011_ThamDinhDuAnDTXD"
    ''' <summary>
    ''' Ten points from 15 to 10000 with one DinhMuc row, so the same row serves every type and
    ''' grade. No key in autoGetLoaiDinhMucCP returns this table.
    ''' </summary>
    Private Function BTT1762011_ThamDinhDuAnDTXD() As List(Of String)
        If _BTT1762011_ThamDinhDuAnDTXD IsNot Nothing AndAlso _BTT1762011_ThamDinhDuAnDTXD.Count > 1 Then
            Return _BTT1762011_ThamDinhDuAnDTXD
        End If

        _BTT1762011_ThamDinhDuAnDTXD = New List(Of String)
        With _BTT1762011_ThamDinhDuAnDTXD
            .Add("15.00	25.00	50.00	100.0	200.0	500.0	1000	2000	5000	10000	GiaTri")
            .Add("0.019	0.017	0.015	0.0125	0.01	0.0075	0.0047	0.0025	0.002	0.001	DinhMuc")
        End With
        Return _BTT1762011_ThamDinhDuAnDTXD
    End Function
#End Region

#Region "BTT2092016_ThamDinhDuAnDTXD"
    ''' <summary>
    ''' Holds the same cell values as BTT1762011_ThamDinhDuAnDTXD. Its header writes 1000 as 1000.0,
    ''' which parses to the same number. Reached from the key GthamdinhSau.
    ''' </summary>
    Private Function BTT2092016_ThamDinhDuAnDTXD() As List(Of String)
        If _BTT2092016_ThamDinhDuAnDTXD IsNot Nothing AndAlso _BTT2092016_ThamDinhDuAnDTXD.Count > 1 Then
            Return _BTT2092016_ThamDinhDuAnDTXD
        End If

        _BTT2092016_ThamDinhDuAnDTXD = New List(Of String)
        With _BTT2092016_ThamDinhDuAnDTXD
            .Add("15.00	25.00	50.00	100.0	200.0	500.0	1000.0	2000	5000	10000	GiaTri")
            .Add("0.019	0.017	0.015	0.0125	0.01	0.0075	0.0047	0.0025	0.002	0.001	DinhMuc")
        End With
        Return _BTT2092016_ThamDinhDuAnDTXD
    End Function
#End Region

#Region "BTT092016_ThamTraPheDuyetQT"
    ''' <summary>
    ''' Seven points from 5 to 10000 with one DinhMuc row. Between 1000 and 10000 the result
    ''' interpolates across one wide gap: X = 5500 gives 0.15 + 4500 × (0.08 − 0.15) / 9000 = 0.115,
    ''' then 0.00115. Reached from the key GthamtraSau.
    ''' </summary>
    Private Function BTT092016_ThamTraPheDuyetQT() As List(Of String)
        If _BTT092016_ThamTraPheDuyetQT IsNot Nothing AndAlso _BTT092016_ThamTraPheDuyetQT.Count > 1 Then
            Return _BTT092016_ThamTraPheDuyetQT
        End If

        _BTT092016_ThamTraPheDuyetQT = New List(Of String)
        With _BTT092016_ThamTraPheDuyetQT
            .Add("5.00	10.0	50.0	100.0	500.0	1000	10000	GiaTri")
            .Add("0.95	0.65	0.475	0.375	0.225	0.15	0.08	DinhMuc")
        End With
        Return _BTT092016_ThamTraPheDuyetQT
    End Function
#End Region

#Region "BTT092016_KiemToanDocLap"
    ''' <summary>
    ''' Same header as BTT092016_ThamTraPheDuyetQT, with its own DinhMuc row. Reached from the key
    ''' GkiemtoanSau.
    ''' </summary>
    Private Function BTT092016_KiemToanDocLap() As List(Of String)
        If _BTT092016_KiemToanDocLap IsNot Nothing AndAlso _BTT092016_KiemToanDocLap.Count > 1 Then
            Return _BTT092016_KiemToanDocLap
        End If

        _BTT092016_KiemToanDocLap = New List(Of String)
        With _BTT092016_KiemToanDocLap
            .Add("5.00	10.0	50.0	100.0	500.0	1000	10000	GiaTri")
            .Add("1.6	1.075	0.75	0.575	0.325	0.215	0.115	DinhMuc")
        End With
        Return _BTT092016_KiemToanDocLap
    End Function
#End Region

#Region "BTT2182010_ThamDinhBCTacDongMoiTruong"
    ''' <summary>
    ''' The only table read as plain values with upper-bound steps. Its extra 7000.00001 column
    ''' gives anything just above 7000 the last cell, while exactly 7000 hits the 7000 column.
    ''' Reached from the key Gdgtdmt.
    ''' </summary>
    Private Function BTT2182010_ThamDinhBCTacDongMoiTruong() As List(Of String)
        If _BTT2182010_ThamDinhBCTacDongMoiTruong IsNot Nothing AndAlso _BTT2182010_ThamDinhBCTacDongMoiTruong.Count > 1 Then
            Return _BTT2182010_ThamDinhBCTacDongMoiTruong
        End If

        _BTT2182010_ThamDinhBCTacDongMoiTruong = New List(Of String)
        With _BTT2182010_ThamDinhBCTacDongMoiTruong
            ' This header and its rows are tab-separated throughout, so the space clean-up in the
            ' string _NoiSuy is skipped for them.
            .Add("10.00	20.00	50.00	100.00	200.00	500.00	1000.00	1500.00	2000.00	3000.00	5000.00	7000.00	7000.00001	GiaTri")
            .Add("8.00	12.50	21.00	37.50	41.50	54.00	61.00	65.00	67.00	70.00	72.50	77.00	84.00	DanDung")
            .Add("9.60	15.00	24.00	43.00	47.00	62.00	69.00	75.00	76.50	79.00	82.00	87.00	96.00	CongNghiep")
            .Add("9.20	14.00	23.00	41.00	45.00	59.00	66.00	72.00	73.50	76.00	79.00	84.00	92.00	GiaoThong")
            .Add("8.80	13.50	22.50	39.00	43.00	56.00	63.50	68.50	70.00	73.00	76.00	80.00	88.00	NongNghiep")
            .Add("8.60	13.00	22.00	38.00	42.00	55.00	62.00	67.00	68.00	71.00	74.00	78.00	86.00	HaTang")
        End With
        Return _BTT2182010_ThamDinhBCTacDongMoiTruong
    End Function
#End Region

    ''' <summary>
    ''' Entry point that turns a cost key into a table enum by forwarding to _autoGetLoaiDinhMucCP.
    ''' An Other result makes NoiSuy return 0.
    ''' </summary>
    Friend Function autoGetLoaiDinhMucCP(KyHieu As String) As LoaiDinhMucCPEnums
        Return _autoGetLoaiDinhMucCP(KyHieu)
    End Function

    ''' <summary>
    ''' Maps a trimmed cost key to the table enum. Every unlisted key, and every listed key without
    ''' a table, returns Other. Only Gtkkt and Gtkbv depend on the construction type, which comes
    ''' from aShare.LoaiCTText rather than from a parameter.
    ''' </summary>
    Private Function _autoGetLoaiDinhMucCP(KyHieu As String) As LoaiDinhMucCPEnums

        ' An empty key, or Nothing, which VB compares equal to "", returns Other before aShare is
        ' read.
        If KyHieu = "" Then Return LoaiDinhMucCPEnums.Other

        ' The construction type is resolved from shared text with the usual defaults, so empty
        ' text gives DanDung.
        Dim m_LoaiCongTrinh As LoaiCongTrinhEnum = _autoGetLoaiCT(aShare.LoaiCTText)
        Dim m_CapCongTrinh = _autoGetCapCT(aShare.CapCTText)
        Dim m_LoaiThietKe = _autoGetLoaiTK(aShare.LoaiThietKeText)

        ' Trim drops surrounding whitespace, so ' Gqlda ' matches Gqlda.
        Select Case KyHieu.Trim()

            Case "Gxd" : Return LoaiDinhMucCPEnums.Other
            Case "Gtb" : Return LoaiDinhMucCPEnums.Other
            Case "Gqlda" : Return LoaiDinhMucCPEnums.Bang01_QuanLyDuAn
            Case "Gtv" : Return LoaiDinhMucCPEnums.Other
            Case "Gks" : Return LoaiDinhMucCPEnums.Other

            Case "Glnvks" : Return LoaiDinhMucCPEnums.Other
            Case "Ggsks" : Return LoaiDinhMucCPEnums.Bang24_GiamSatCongTacKhaoSatXD
            Case "Glapda" : Return LoaiDinhMucCPEnums.Other
            Case "Ghqkt" : Return LoaiDinhMucCPEnums.Other
            Case "Gdgtdmt" : Return LoaiDinhMucCPEnums.BangTT2182010_ThamDinhBCTacDongMoiTruong
            Case "Gbcnctkt" : Return LoaiDinhMucCPEnums.Bang02_LapBCNghienCuuTienKhaThi
            Case "Gbcnckt" : Return LoaiDinhMucCPEnums.Bang03_LapBCNghienCuuKhaThi
            Case "Gbcktkt" : Return LoaiDinhMucCPEnums.Bang04_LapBCKinhTeKyThuat
            Case "Gttbcnctkt" : Return LoaiDinhMucCPEnums.Bang15_ThamTraBCNghienCuuTienKhaThi
            Case "Gttbcnckt" : Return LoaiDinhMucCPEnums.Bang16_ThamTraBCNghienCuuKhaThi
            Case "Gtttkcn" : Return LoaiDinhMucCPEnums.Other
            Case "Gttbcktkt_tk" : Return LoaiDinhMucCPEnums.Bang17_ThamTraThietKeXD
            Case "Gttbcktkt_dt" : Return LoaiDinhMucCPEnums.Bang18_ThamTraDuToanXD

            Case "Gktruc" : Return LoaiDinhMucCPEnums.Other
            ' Gtkkt picks the three-step table for the resolved type. _NoiSuy still returns 0 for
            ' it unless the caller's own LoaiTKText resolves to TK_3Buoc, because that check does
            ' not use aShare.
            Case "Gtkkt"
                Select Case m_LoaiCongTrinh
                    Case LoaiCongTrinhEnum.DanDung : Return LoaiDinhMucCPEnums.Bang05_DanDung_3Buoc_ThietKeKyThuat
                    Case LoaiCongTrinhEnum.CongNghiep : Return LoaiDinhMucCPEnums.Bang07_CongNghiep_3Buoc_ThietKeKyThuat
                    Case LoaiCongTrinhEnum.GiaoThong : Return LoaiDinhMucCPEnums.Bang09_GiaoThong_3Buoc_ThietKeKyThuat
                    Case LoaiCongTrinhEnum.NongNghiep : Return LoaiDinhMucCPEnums.Bang11_NongNghiep_3Buoc_ThietKeKyThuat
                    Case LoaiCongTrinhEnum.HaTang : Return LoaiDinhMucCPEnums.Bang13_HaTang_3Buoc_ThietKeKyThuat
                    ' Reached only for an enum value outside the five named members.
                    Case Else : Return LoaiDinhMucCPEnums.Other
                End Select

            ' Two-step counterpart of Gtkkt; it needs TK_2Buoc at interpolation time or the result
            ' is 0.
            Case "Gtkbv"
                Select Case m_LoaiCongTrinh
                    Case LoaiCongTrinhEnum.DanDung : Return LoaiDinhMucCPEnums.Bang06_DanDung_2Buoc_ThietKeBanVeThiCong
                    Case LoaiCongTrinhEnum.CongNghiep : Return LoaiDinhMucCPEnums.Bang08_CongNghiep_2Buoc_ThietKeBanVeThiCong
                    Case LoaiCongTrinhEnum.GiaoThong : Return LoaiDinhMucCPEnums.Bang10_GiaoThong_2Buoc_ThietKeBanVeThiCong
                    Case LoaiCongTrinhEnum.NongNghiep : Return LoaiDinhMucCPEnums.Bang12_NongNghiep_2Buoc_ThietKeBanVeThiCong
                    Case LoaiCongTrinhEnum.HaTang : Return LoaiDinhMucCPEnums.Bang14_HaTang_2Buoc_ThietKeBanVeThiCong
                    Case Else : Return LoaiDinhMucCPEnums.Other
                End Select

            ' Leads to the same table as Gttbcktkt_tk.
            Case "Gtttkkt" : Return LoaiDinhMucCPEnums.Bang17_ThamTraThietKeXD
            Case "Gtttktc" : Return LoaiDinhMucCPEnums.Other

            ' Leads to the same table as Gttbcktkt_dt.
            Case "Gttdt" : Return LoaiDinhMucCPEnums.Bang18_ThamTraDuToanXD
            Case "GXDgtxd" : Return LoaiDinhMucCPEnums.Other
            Case "Ggtxd" : Return LoaiDinhMucCPEnums.Other
            Case "Glcnt" : Return LoaiDinhMucCPEnums.Bang20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD

            Case "Glhsmqt" : Return LoaiDinhMucCPEnums.Other
            Case "Gtdhsmqt" : Return LoaiDinhMucCPEnums.Other
            Case "Glhsmt" : Return LoaiDinhMucCPEnums.Other
            Case "Gtdhsmt" : Return LoaiDinhMucCPEnums.Other
            Case "Gdghsqt" : Return LoaiDinhMucCPEnums.Other
            Case "Gdghsdt" : Return LoaiDinhMucCPEnums.Other
            Case "Gtdkqnt" : Return LoaiDinhMucCPEnums.Other
            Case "Ghdtvgqkn" : Return LoaiDinhMucCPEnums.Other

            Case "Ggstcxd" : Return LoaiDinhMucCPEnums.Bang22_GiamSatThiCongXD
            Case "Glcldtb" : Return LoaiDinhMucCPEnums.Bang21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB
            Case "Glhsmqt79" : Return LoaiDinhMucCPEnums.Other
            Case "Glhsyc79" : Return LoaiDinhMucCPEnums.Other
            Case "Ggsldtb" : Return LoaiDinhMucCPEnums.Bang23_GiamSatLapDatThietBi
            Case "Gk" : Return LoaiDinhMucCPEnums.Other

            Case "Gbommin" : Return LoaiDinhMucCPEnums.Other
            Case "Ghmc" : Return LoaiDinhMucCPEnums.Other

            ' These two keys pick the BTT210 tables; the _MoiDVNgoai variants have no key here.
            Case "Gtttk_BTC" : Return LoaiDinhMucCPEnums.BangTT210_ThamDinhThietKe
            Case "Gttdt_BTC" : Return LoaiDinhMucCPEnums.BangTT210_ThamDinhDuToanXD

            Case "Gthamdinh" : Return LoaiDinhMucCPEnums.Other
            Case "Gthamtra" : Return LoaiDinhMucCPEnums.Other
            Case "Gkiemtoan" : Return LoaiDinhMucCPEnums.Other
            Case "Gbaohiem" : Return LoaiDinhMucCPEnums.Other

            Case "Gdp" : Return LoaiDinhMucCPEnums.Other
            Case "Gdp1" : Return LoaiDinhMucCPEnums.Other
            Case "Gdp2" : Return LoaiDinhMucCPEnums.Other
            Case "Gtmdt1" : Return LoaiDinhMucCPEnums.Other

            Case "Gkt" : Return LoaiDinhMucCPEnums.Other

            ' The Sau-suffixed keys pick tables, while the plain Gthamdinh, Gthamtra and Gkiemtoan
            ' above return Other.
            Case "GthamdinhSau" : Return LoaiDinhMucCPEnums.BangTT2092016_ThamDinhDuAnDTXD
            Case "GthamtraSau" : Return LoaiDinhMucCPEnums.BangTT092016_ThamTraPheDuyetQT
            Case "GkiemtoanSau" : Return LoaiDinhMucCPEnums.BangTT092016_KiemToanDocLap

            Case "Gtmdt2" : Return LoaiDinhMucCPEnums.Other
            Case "Gtmdt" : Return LoaiDinhMucCPEnums.Other

            ' Unknown keys return Other, which NoiSuy answers with 0.
            Case Else : Return LoaiDinhMucCPEnums.Other

        End Select

    End Function

End Module
End Namespace
