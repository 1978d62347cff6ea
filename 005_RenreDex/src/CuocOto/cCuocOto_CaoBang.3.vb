' Fills and edits the road-freight grid of the current work item on top of the shared
' cCuocOtoSheet grid, with one row group per material. _FillData first snapshots the freight lines
' already entered (LuuLaiVTDaTinhCuoc into VTDaTinhCuoc) and clears the table. It then writes
' fixed title, parameter and header rows, and calls FillDataRow once per distinct material, which
' either restores the snapshot or builds a default row. Every row carries a Nhom tag (TH, LU, CH
' or VT) and a RowIndex giving its order, and the filters throughout depend on both. The selected
' freight table supplies grade coefficients and distance interpolation.
Option Strict Off
Option Explicit On

Imports RenreDex.Zendaria

Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.EtaData
Imports MiraLio.EtaUnReDo

Imports BrameNix
Imports BrameNix.mEnums


Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace CuocOto
Partial Public Class cCuocOto_CaoBang
    Inherits cCuocOtoSheet
    Implements Interfaces.iSoltaVex


#Region "Định nghĩa các cột trong bảng thống kê phương tiện vận chuyển. Theo thứ tự"
    ' The columns of this layout that the shared grid (cCuocOtoSheet) lacks; the others are its ColIndex_*, set in New.
    Friend ColIndex_ThanhTienVC As Integer = 16
    Friend ColIndex_DMBocDo As Integer = 17
    ''' <summary>
    ''' Positions 18 and 19 lie between these: in the rows FillDataRow builds, they hold the loading
    ''' amount and the loss norm.
    ''' </summary>
    Friend ColIndex_ThanhTienHaoHut As Integer = 20
    Friend ColIndex_CuocKhac As Integer = 21
#End Region

#Region "Xử lý dòng dữ liệu cho VTs"

    ''' <summary>
    ''' Adds the rows for one material and advances RowIndex by however many it added. A material
    ''' whose key (code, name, unit) was snapshotted before the grid was cleared gets its earlier
    ''' freight lines back, with only STT, GiaTB and RowIndex renewed. Any other material gets one
    ''' new row with car transport, coefficient 1 and road "Loại 1" as defaults. Errors are reported
    ''' and swallowed.
    ''' </summary>
    Friend Overrides Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
        Try
            Dim MSVT, TenVT, DVTinh As String
            Dim GiaTB, TyTrong As Double
            Dim _BacHang As String
            Dim _HeSoBacHang As Double
            Dim _Selection As String

            With DR
                MSVT = BrameNix.Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper
                TenVT = BrameNix.Converts.ToStr(.Item("TenVT"), "")
                DVTinh = BrameNix.Converts.ToStr(.Item("DVTinh"), "")
            End With

            ' Must be built the same way as the key in LuuLaiVTDaTinhCuoc, or restored lines are
            ' not found and the user's freight entries are replaced by defaults.
            _Selection = MSVT.ToUpper & sp_iDataRow & TenVT & sp_iDataRow & DVTinh
            GiaTB = BrameNix.Converts.ToDbl(New Range(1, 1, BrameNix.Converts.ToStr(DR.Item("GiaTB"), "")).Value, 0)

            '2 Xác định xem có nối dòng không ? Khi vật tư đã được tính bởi Ẩn tên Vật tư được tính trước đó

            If VTDaTinhCuoc.ContainsKey(_Selection) Then
                ' The restore path skips grade, unit-weight and norm detection entirely, so edits
                ' made before the refill survive it.
                Return FillDataRow_CuocLines(VTDaTinhCuoc(_Selection), STT, RowIndex, GiaTB)
            End If

            '5
            _BacHang = DGCollect.GetBacHang(MSVT)
            ' The grade coefficient is looked up only when the grade is detected from the name.
            ' BacHangs is filled on first need, and its keys are in the "Bậc N" form that
            ' InitBacHang produces. A detected "Bậc N" is also tried as "Hàng bậc N". The stored
            ' grade is then normalised, so "Hàng bậc 2" is shown as "Bậc 2".
            If _BacHang = "" Then
                _BacHang = mCuocOto.AutoDetectBacHang(TenVT)
                If _BacHang <> "" Then
                    If BacHangs.Count = 0 Then InitBacHang()
                    If BacHangs.ContainsKey(_BacHang) Then
                        _HeSoBacHang = BrameNix.Converts.ToDbl(BacHangs(_BacHang), 1)
                    ElseIf _BacHang.StartsWith("Bậc ") AndAlso BacHangs.ContainsKey(_BacHang.Replace("Bậc ", "Hàng bậc ")) Then
                        _HeSoBacHang = BrameNix.Converts.ToDbl(BacHangs(_BacHang.Replace("Bậc ", "Hàng bậc ")), 1)
                    End If
                    If _BacHang.StartsWith("Hàng bậc ") Then _BacHang = _BacHang.Replace("Hàng bậc ", "Bậc ")
                End If
            End If

            '6
            If DVTinh.ToLower = "tấn" Then
                ' TyTrong converts one unit of the material into tonnes: tấn is 1, kg 0.001, gam
                ' or gram 0.000001, so 500 kg weighs 0.5 t. Any other unit uses the per-material
                ' TyTrong from DGCollect, or 0 when none is found.
                TyTrong = 1
            ElseIf DVTinh.ToLower = "kg" Then
                TyTrong = 0.001
            ElseIf DVTinh.ToLower = "gam" Then
                TyTrong = 0.000001
            ElseIf DVTinh.ToLower = "gram" Then
                TyTrong = 0.000001
            Else
                TyTrong = BrameNix.Converts.ToDbl(DGCollect.VTInfos(MSVT, "TyTrong"), 0)
            End If


            '7 Tai cac dong Vat Tu va Nguoi, xac dinh cac tham so sau va luu vao VBase
            Dim DMBocXep As Double = mCuocOto.AutoDetect_DMBocXep_CaoBang(TenVT, DVTinh)
            Dim DMHaoHut As String = mCuocOto.AutoDetect_DMhaoHut_CaoBang(TenVT, DVTinh)

            ' Column 18 starts as the loading norm times the wage from GetLuongNC, before CalcAll
            ' runs; for example, a norm of 0.5 with a wage of 200000 gives 100000. The row is
            ' tagged VT and takes the current RowIndex and a height of 0.
            _Data.Rows.Add(NewRowArr("", STT, MSVT, TenVT, DVTinh, TyTrong, "", GiaTB, _BacHang, _HeSoBacHang, _
                                     "Ô tô", 1, "Loại 1", 0, 0, "0", "0", _
                                     DMBocXep, DMBocXep * GetLuongNC(), DMHaoHut, "0", "0", 0, "VT", "", RowIndex, 0, "", ""))
            RowIndex += 1
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocVC.FillDataRow", "", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds rows from a snapshot string: rows are separated by sp_oDataRow and cells by
    ''' sp_iDataRow, in the column order DataRow2Str wrote them. Only the first row of a group
    ''' receives the new STT and GiaTB. Every row gets a fresh consecutive RowIndex. An empty
    ''' snapshot adds nothing and returns False.
    ''' </summary>
    Friend Overrides Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer, ByVal GiaTB As Double) As Boolean
        Try
            If CuocLines = "" Then Return False

            Dim Lines() As String = Split(CuocLines, sp_oDataRow)
            Dim Values() As String
            For i As Integer = 0 To Lines.Length - 1
                Values = Split(Lines(i), sp_iDataRow)
                If i = 0 Then
                    Values(1) = STT
                    Values(ColIndex_GiaTB) = GiaTB
                End If
                Values(ColIndex_RowIndex) = RowIndex
                _Data.Rows.Add(Values)
                RowIndex += 1
            Next

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cCuocOto_CaoBang.FillDataRow_CuocLines", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Snapshots all material rows before _FillData clears the grid, keyed like FillDataRow. Rows
    ''' are read in RowIndex order, and consecutive rows with the same key form one group joined
    ''' into one string. Lines added by ThemDongCuoc copy their parent's key, so they stay in its
    ''' group. Rows with no code are passed over without ending the current group. If a key
    ''' reappears later in a separate run, only its first run is kept.
    ''' </summary>
    Friend Overrides Sub LuuLaiVTDaTinhCuoc()
        Try
            VTDaTinhCuoc = New Hashtable
            ' A missing table leaves an empty snapshot, so every material then gets default rows.
            If _Data Is Nothing Then Exit Sub


            ' Title, parameter and header rows are excluded so they are never restored as material
            ' lines.
            Dim DRs() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            If DRs.Length = 0 Then Exit Sub


            Dim MSVT, TenVT, DVTinh As String
            Dim LastVT As String = ""
            Dim Selection As String
            Dim Lines As String = ""
            For i As Integer = 0 To DRs.Length - 1
                MSVT = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(DRs(i).Item("MSVT"), "")).Value, "").Trim.ToUpper
                If MSVT = "" Then Continue For
                TenVT = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(DRs(i).Item("TenVT"), "")).Value, "")
                DVTinh = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(DRs(i).Item("DVTinh"), "")).Value, "")

                Selection = MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh
                If Not Selection = LastVT Then
                    If Not LastVT = "" Then
                        If VTDaTinhCuoc.ContainsKey(LastVT) = False Then
                            VTDaTinhCuoc.Add(LastVT, Lines)
                        End If
                    End If
                    Lines = MiraLio.Converts.DataRow2Str(DRs(i), -1)
                    LastVT = Selection
                Else
                    Lines &= sp_oDataRow & MiraLio.Converts.DataRow2Str(DRs(i), -1)
                End If
            Next

            ' The loop stores a group only when the key changes, so the final group is stored
            ' here.
            If Not LastVT = "" Then
                If VTDaTinhCuoc.ContainsKey(LastVT) = False Then
                    VTDaTinhCuoc.Add(LastVT, Lines)
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "cCuocOto_CaoBang.LuuLaiVTDaTinhCuoc", "", Nothing)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Kept in _Infos with the sheet's other settings; reads 0 when nothing is stored, which
    ''' _FillData treats as not yet computed.
    ''' </summary>
    Friend Overrides Property LuongNCBocXep() As Double
        Get
            If _Infos Is Nothing Then Return 0
            Return BrameNix.Converts.ToDbl(_Infos.Item("LuongNCBocXep", 0, False), 0)
        End Get
        Set(ByVal value As Double)
            If _Infos Is Nothing Then _Infos = New StringHash("")
            _Infos.Item("LuongNCBocXep", "", True) = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1, the neutral adjustment, when no value is stored.
    ''' </summary>
    Friend Overrides Property HSDieuChinhGiaCuoc() As Double
        Get
            If _Infos Is Nothing Then Return 1
            Return BrameNix.Converts.ToDbl(_Infos.Item("HSDieuChinhGiaCuoc", 1, False), 1)
        End Get
        Set(ByVal value As Double)
            If _Infos Is Nothing Then _Infos = New StringHash("")
            _Infos.Item("HSDieuChinhGiaCuoc", "", True) = value
        End Set
    End Property

#Region "Define ReFill Data"

    ''' <summary>
    ''' Rebuilds the whole grid. The snapshot must be taken before DataClear. The fixed rows are
    ''' written before the materials so that RowIndex keeps them on top. When the work item is
    ''' locked, it stops after the headers and returns False. AcceptChanges in Finally marks the
    ''' rebuilt table as unchanged whatever the outcome.
    ''' </summary>
    Public Overrides Function _FillData() As Boolean
        If StartUpOK = False Then Return False
        Try
            ToolBar.mToolBar.EnableSaveButton(True)
            ' Eight rows are frozen: the three title rows, the three parameter rows and the two
            ' column-header rows written below.
            FreezeRowCount = 8

            '1 Lưu lại phần dữ liệu đề chọn PP tính giá theo Khoản mục vật liệu

            LuuLaiVTDaTinhCuoc()
            StartRow = 0
            StartColumn = 0
            DataClear()
            Dim RowIndex As Integer = 0

            Dim RA As Range = New Range(-1, -1, 0, 0)


            ' A title from TelteTro replaces the current table title; an empty result keeps it.
            Dim TieuDeBang As String = TelteTro.mTelteTro.TieuDeBang("CuocOto", -1)
            If TieuDeBang <> "" Then txt_TieuDeBang = TieuDeBang

            ' Dòng tiêu đề
            RA = New Range(-1, -1, 0, 0)
            RA.Value = txt_TieuDeBang
            RA.Font = mFonts.TieuDeBangFont
            RA.Alignment = StringAlignment.Center

            ' Title rows put their formatted text in column 1 and are tagged TH. This one has
            ' height 26, and the project and item rows below use 20.
            _Data.Rows.Add(NewRowArr("", RA.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 26, "", ""))
            RowIndex += 1


            '1.2 Tên công trình
            RA = New Range(-1, -1, 0, 0)
            RA.Value = BeginCTHeader & MyCT.TenCT
            RA.Font = mFonts.TenCongTrinhFont
            RA.Alignment = StringAlignment.Center

            _Data.Rows.Add(NewRowArr("", RA.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
            RowIndex += 1

            '1.3 Hạng mục công trình
            RA = New Range(-1, -1, 0, 0)
            RA.Value = BeginHMHeader & CurentHM.TenHM
            RA.Font = mFonts.TenHMFont
            RA.Alignment = StringAlignment.Center

            _Data.Rows.Add(NewRowArr("", RA.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
            RowIndex += 1

            '2 Luong nhan cong boc dôc
            If LuongNCBocXep = 0 Then LuongNCBocXep = CurentHM.TinhGiaNC("N1307", CurentHM.VanBanTinhGiaNC, 0, False)
            ' The wage for code N1307 is taken from the work item first. If that still gives 0, it
            ' comes from the default price collection, rounded to whole units. Either value is
            ' stored back through the property, so later fills reuse it.
            If LuongNCBocXep = 0 Then LuongNCBocXep = EtaMath.mMath.Round(DGCollect("").TinhGiaNC("N1307", AppMain.CurentHM.VanBanTinhGiaNC, 0, False), 0)
            ' Parameter rows put the label in column 21 and the value in column 22, and are tagged
            ' LU.
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương nhân công bốc dỡ:", LuongNCBocXep, "LU", "", RowIndex, 20, "", ""))
            RowIndex += 1

            '2.1 Thue VAT

            Dim Thue_VAT As String = CurentHM.ThueVAT_VC & "%"
            ' VAT is shown as text with a percent sign, so 10 becomes "10%".
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Thuế VAT:", Thue_VAT, "LU", "", RowIndex, 20, "", ""))
            RowIndex += 1


            '2.2 He so dieu chinh gia cuoc
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Hệ số điều chỉnh:", HSDieuChinhGiaCuoc, "LU", "", RowIndex, 20, "", ""))
            RowIndex += 1

            '3 Dong Tieu de cot
            Dim Text As Object() = New Object(ColIndex_MoreInfo) {}
            ' The upper header row starts from the shared column titles. Where a title is followed
            ' by sp_iCell and a number, the number matches the count of columns grouped under it,
            ' and the grouped columns after it are set to Hide. For example, "Loại đường" with 3
            ' groups road type, distance and total distance.
            If txt_TieuDeCot Is Nothing Then InitTieuDeCot()
            For i As Integer = 0 To txt_TieuDeCot.Length - 1
                Text(i) = txt_TieuDeCot(i)
            Next
            Text(ColIndex_PhuongTien) = txt_TieuDeCot(ColIndex_PhuongTien) & sp_iCell & "2"
            Text(ColIndex_HSPhuongTien) = "Hide"
            Text(ColIndex_LoaiDuong) = txt_TieuDeCot(ColIndex_LoaiDuong) & sp_iCell & "3"
            Text(ColIndex_CuLy) = "Hide"
            Text(ColIndex_TongCuLy) = "Hide"
            Text(ColIndex_CuocCoBan) = "Chi phí vận chuyển" & sp_iCell & "2"
            Text(ColIndex_ThanhTienVC) = "Hide"
            Text(ColIndex_DMBocDo) = "Chi phí bốc dỡ" & sp_iCell & "2"
            Text(ColIndex_ThanhTienBocDo) = "Hide"
            Text(ColIndex_DMHaoHut) = "Hao hụt" & sp_iCell & "2"
            Text(ColIndex_ThanhTienHaoHut) = "Hide"

            Text(ColIndex_Nhom) = "CH"
            Text(ColIndex_RowIndex) = RowIndex
            ' This upper header row is taller than the rest. Its CH tag keeps it out of snapshots
            ' and material counts.
            Text(ColIndex_Height) = 38
            Text(ColIndex_LastTime) = ""
            Text(ColIndex_MoreInfo) = ""

            _Data.Rows.Add(Text)
            RowIndex += 1

            ' Dong Cọn
            Text = NewRowArr("Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Phương tiện", "Hệ số", "Loại đường", "Cự ly (km)", "Tổng cự ly", _
                             "Cước cơ bản", "Thành tiền", "Định mức", "Thành tiền", "Định mức", "Thành tiền", "Hide", "Hide", "CH", "", RowIndex, 0, "", "")
            ' The lower header row labels the sub-columns under each grouped title, and hides the
            ' first ten columns and the two after column 20.
            _Data.Rows.Add(Text)
            RowIndex += 1

            'X Đóng hàng dữ liệu phía trên được cố định
            If AppMain.CurentHM.isLock Then Return False

            '4 Xac dinh cac dong Vat tu va Nguoi
            If AppMain.CurentHM.CTVT Is Nothing Then
                ' The material list is generated when it is absent or empty, so the Select below
                ' has a table to read.
                AppMain.TaoCTVT()
            ElseIf AppMain.CurentHM.CTVT.Data Is Nothing Then
                AppMain.TaoCTVT()
            ElseIf AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then
                AppMain.TaoCTVT()
            End If
            ' Only VL items are taken, excluding code ZV999 and group TT. Sorting by code puts
            ' repeats of one material next to each other.
            Dim FoundRows() As DataRow = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")

            '4 Đổ Dữ liệu
            If Not FoundRows Is Nothing AndAlso FoundRows.Length > 0 Then
                Dim SelectionX As String = "", LastVT As String
                Dim STT As Integer = 1
                For i As Integer = 0 To FoundRows.Length - 1

                    ' Consecutive rows with the same code, name and unit are one material, so only
                    ' the first calls FillDataRow and STT rises once per material; codes A, A, B
                    ' give STT 1 and 2.
                    LastVT = FoundRows(i).Item("MSVT") & "<>" & FoundRows(i).Item("TenVT") & "<>" & FoundRows(i).Item("DVTinh")
                    If Not LastVT = SelectionX Then
                        FillDataRow(FoundRows(i), STT, RowIndex)
                        STT += 1
                        SelectionX = LastVT
                    End If
                Next
            End If

            '5 Updating Status of the grid
            CalcAll()
            ResetSTT()

            ' Copying freight from another work item is offered only when the project has more
            ' than one.
            mnu_CopyCuoctuHM.Enabled = AppMain.MyCT.HangMucs.Count > 1
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cCuocOto_CaoBang.FillData", "", Nothing)
            Return False
        Finally
            _Data.AcceptChanges()
            RefreshScrollMap()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Syncs the freight-table combo box with the name stored on the current work item. With
    ''' nothing selected, it shows the stored name, or the first entry when no name is stored. With
    ''' a selection, it switches only when the name differs ignoring case, and falls back to the
    ''' first entry when no name is stored.
    ''' </summary>
    Friend Overrides Sub InitTenBangCuoc()
        Dim SelectedItem As String = ""
        If Not AppMain.CurentHM Is Nothing Then SelectedItem = AppMain.CurentHM.VL_TenBangCuocOto

        If cb_DSBangCuoc.SelectedIndex = -1 Then
            If SelectedItem <> "" Then
                cb_DSBangCuoc.Text = SelectedItem
            ElseIf cb_DSBangCuoc.Items.Count > 0 Then
                cb_DSBangCuoc.SelectedIndex = 0
            End If
        Else
            If SelectedItem <> "" Then
                If CStr(cb_DSBangCuoc.Items.Item(cb_DSBangCuoc.SelectedIndex)).ToLower <> SelectedItem.ToLower Then
                    cb_DSBangCuoc.Text = SelectedItem
                End If
            Else
                cb_DSBangCuoc.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts material rows, extra freight lines included, since those are also tagged VT.
    ''' </summary>
    Friend Overrides Function VLCount() As Integer
        Dim R() As DataRow
        If _Data Is Nothing Then
            Return 0
        Else
            R = _Data.Select("Nhom='VT'")
            If R Is Nothing Then
                Return 0
            Else
                VLCount = R.Length
                R = Nothing
            End If
        End If
    End Function

#Region "Lay DSVT"
    ''' <summary>
    ''' Maps each distinct material key (code upper-cased, name and unit trimmed) to the RowIndex of
    ''' the first row Select returns for it. The map is cached in _DSVLs and returned. Returns
    ''' Nothing when there are no material rows.
    ''' </summary>
    Friend Overrides Function DSVLs() As Hashtable
        If _Data Is Nothing Then Return Nothing
        Dim DRs() As DataRow = _Data.Select("Nhom='VT'")
        If DRs Is Nothing Then
            Return Nothing
        ElseIf DRs.Length = 0 Then
            Return Nothing
        End If

        Dim _VLs As New Hashtable
        Dim LineN As String
        For i As Integer = 0 To DRs.Length - 1
            With DRs(i)
                LineN = BrameNix.Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper & sp_iDataRow & _
                        BrameNix.Converts.ToStr(.Item("TenVT"), "").Trim & sp_iDataRow & _
                        BrameNix.Converts.ToStr(.Item("DVTinh"), "").Trim
                If Not _VLs.ContainsKey(LineN) Then _VLs.Add(LineN, .Item("RowIndex"))
            End With
        Next
        DRs = Nothing
        _DSVLs = _VLs
        Return _VLs
    End Function
#End Region

    ''' <summary>
    ''' Inserts one freight line directly below RowIndex for the nearest material row at or above
    ''' it. For example, on row 12 under material rows 9 and 11, it takes row 11's material. The
    ''' copied code, name and unit make the new line join that material's group, so
    ''' LuuLaiVTDaTinhCuoc keeps it on the next refill. With UnReDo, the table is cloned before and
    ''' after the change, and both clones are stored as one undo step.
    ''' </summary>
    Friend Overrides Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
        Try
            Dim DRs() As DataRow = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")
            If DRs Is Nothing Then Return False
            If DRs.Length = 0 Then Return False

            Dim DR As DataRow = DRs(DRs.Length - 1)

            Dim Act As cEtaUnReDoItem = Nothing

            If UnReDo Then
                Act = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.Clone(_Data, ""), Nothing, Nothing)
            End If

            DRs = RowAdd(RowIndex + 1, 1) 'Khong 'them' du lieu vao TSL
            If Not (DRs Is Nothing OrElse DRs.Length = 0) Then

                For i As Integer = 0 To DRs.Length - 1
                    With DRs(i)
                        .Item(ColIndex_MSVT) = DR.Item(ColIndex_MSVT)
                        .Item(ColIndex_TenVT) = DR.Item(ColIndex_TenVT)
                        .Item(ColIndex_DVTinh) = DR.Item(ColIndex_DVTinh)
                    End With
                Next

                ' CalcRow is given the same index RowAdd inserted at.
                CalcRow(RowIndex + 1)
            End If

            Dim GridData = AppMain.CurentHM.GridData_CuocOto(True)

            RefreshScrollMap()
            Draw()

            If UnReDo Then _UnRedo.Store(Act, EtaDataTable.Clone(_Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click", "", Nothing)
        End Try
    End Function

#Region "AutoSTT_CaoBang"
    ''' <summary>
    ''' Numbers material rows 1, 2, 3 in RowIndex order, passing over rows with negative Height,
    ''' which keep their previous STT.
    ''' </summary>
    Private Function AutoSTT() As Boolean
        Try
            If _Data Is Nothing Then Return False

            Dim STT As Integer = 0
            Dim DRs() As DataRow = _Data.Select("Nhom='VT'", "RowIndex")
            If DRs Is Nothing Then Return False
            If DRs.Length = 0 Then Return False

            For i As Integer = 0 To DRs.Length - 1
                With DRs(i)
                    If .Item("Height") >= 0 Then
                        STT += 1
                        .Item("STT") = STT
                    End If
                End With
            Next

        Catch ex As Exception
            mEEr.Report(ex, "cCuocOto_CaoBang_AutoSTT", "", Nothing)
            Return False
        End Try
    End Function
#End Region
#Region "Noi suy"

    Friend Overrides Property BangCuoc() As Zendaria.EtaData.cNoiSuyCuoc89
        Get
            Return _BangCuoc
        End Get
        Set(ByVal value As Zendaria.EtaData.cNoiSuyCuoc89)
            _BangCuoc = value
        End Set
    End Property

    ''' <summary>
    ''' Turns a road-type label into the freight table's column key by the first of " 1" to " 6" it
    ''' contains, checked from 1 upward, so "Loại 3" becomes DuongLoai3. A label containing none of
    ''' these passes through unchanged. The rate is then interpolated on total distance. A blank
    ''' label gives 0.
    ''' </summary>
    Friend Overrides Function nsCuoc(ByVal LoaiDuong As String, ByVal TongCuLy As Double) As Double
        If Trim(LoaiDuong) = "" Then Return 0
        If LoaiDuong.Contains(" 1") Then
            LoaiDuong = "DuongLoai1"
        ElseIf LoaiDuong.Contains(" 2") Then
            LoaiDuong = "DuongLoai2"
        ElseIf LoaiDuong.Contains(" 3") Then
            LoaiDuong = "DuongLoai3"
        ElseIf LoaiDuong.Contains(" 4") Then
            LoaiDuong = "DuongLoai4"
        ElseIf LoaiDuong.Contains(" 5") Then
            LoaiDuong = "DuongLoai5"
        ElseIf LoaiDuong.Contains(" 6") Then
            LoaiDuong = "DuongLoai6"
        End If
        ' The method is set to linear on each call, overwriting whatever PPNoiSuy held.
        PPNoiSuy = PPNoiSuyEnum.TuyenTinh
        Return _BangCuoc.NoiSuy(TongCuLy, LoaiDuong, PPNoiSuy)
    End Function

    ''' <summary>
    ''' Refills the freight-table combo from the *.CVC files in the CuocVC data folder, creating the
    ''' folder if needed. The names are sorted and shown without extension. The change handler is
    ''' locked while the items are cleared and added. Finally releases the lock on every exit,
    ''' including the early exits when no file exists.
    ''' </summary>
    Friend Overrides Sub RefreshDanhMucBangCuoc()
        Try
            Lock_cb_DSBangCuoc_SelectedIndexChanged = True
            cb_DSBangCuoc.Items.Clear()
            If Not System.IO.Directory.Exists(BrameNix.ZentaLio.PathData & "CuocVC") Then MkDir(BrameNix.ZentaLio.PathData & "CuocVC")
            Dim FileNames() As String = System.IO.Directory.GetFiles(BrameNix.ZentaLio.PathData & "CuocVC", "*.CVC")
            If FileNames Is Nothing Then Exit Sub
            If FileNames.Length = 0 Then Exit Sub

            Array.Sort(FileNames)
            For i As Integer = 0 To FileNames.Length - 1
                cb_DSBangCuoc.Items.Add(System.IO.Path.GetFileNameWithoutExtension(FileNames(i)))
            Next
            ' The lock is lifted before the stored name, or CaoBang_QD01_2012 when none is stored,
            ' is selected by text, so that selection does reach the handler.
            Lock_cb_DSBangCuoc_SelectedIndexChanged = False
            If _Infos Is Nothing Then
            Else
                Dim TenBangCuocOto As String = _Infos.Item("TenBangCuocOto", "", True).Trim
                If TenBangCuocOto = "" Then TenBangCuocOto = "CaoBang_QD01_2012"
                cb_DSBangCuoc.Text = TenBangCuocOto
            End If


            FileNames = Nothing
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "RefreshDanhMucBangCuocOto", "", Nothing)
        Finally
            Lock_cb_DSBangCuoc_SelectedIndexChanged = False
        End Try
    End Sub
    ''' <summary>
    ''' Reloads BacHangs, the grade-to-coefficient table, from the current freight table, then
    ''' refreshes the sorted grade list in BacHangsArr.
    ''' </summary>
    Friend Overrides Sub InitBacHang()
        Dim BacHangTable As Hashtable = BacHangs
        BacHangTable.Clear()
        Dim SearchItems() As String = _BangCuoc.BacHang.Keys
        Dim oValues() As String
        If Not SearchItems Is Nothing AndAlso SearchItems.Length > 0 Then
            For i As Integer = 0 To SearchItems.Length - 1
                ' Each entry's text is split on sp_iCell, and its first part, with a comma decimal
                ' changed to a point, becomes the coefficient. For example, key "Hàng bậc 2" with
                ' "1,05" is stored as "Bậc 2" with 1.05.
                oValues = Split(_BangCuoc.BacHang.Item(SearchItems(i), "", True), BrameNix.ConstDefinition.sp_iCell)
                oValues(0) = oValues(0).Replace(",", ".")
                SearchItems(i) = SearchItems(i).Replace("Hàng bậc", "Bậc")
                BacHangTable.Add(SearchItems(i), BrameNix.Converts.ToDbl(oValues(0), 0))
            Next
        End If

        SearchItems = Nothing

        ' When the freight table has no grades, four default grades from 1 to 1.15 in steps of
        ' 0.05 are used. They are stored as text and converted by ToDbl when read.
        If BacHangTable.Count = 0 Then
            BacHangTable.Add("Bậc 1", "1")
            BacHangTable.Add("Bậc 2", "1.05")
            BacHangTable.Add("Bậc 3", "1.1")
            BacHangTable.Add("Bậc 4", "1.15")
        End If


        ' BacHangsArr receives the grade names sorted as strings, such as Bậc 1, Bậc 2, Bậc 3, Bậc
        ' 4.
        Dim Res(BacHangs.Count - 1) As String
        BacHangs.Keys.CopyTo(Res, 0)
        System.Array.Sort(Res)
        BacHangsArr = Res

        BacHangTable = Nothing

    End Sub

#End Region
    
End Class
End Namespace
