' Adds menu and combo handlers to a grid control; each one edits price settings on
' AppMain.CurentHM and then rebuilds the grid. Most handlers follow the same pattern. They read
' input from a dialog, a file or a combo's text, and write it into CurentHM's SpecialGia,
' NhanCongs or NhanCongGiaGocs, or into the default-value store. Then they call FillData/Draw or
' _FillData/_Draw to recompute. Whether the original or the current price column is targeted is
' decided by comparing RangeSelected.ColumnIndex with ColIndex_GiaGoc and ColIndex_GiaHT. Fuel
' prices go to and from disk as UTF-8 text compressed with a fixed key.
Imports System.IO
Imports BrameNix
Imports MiraLio
Imports RenreDex.Zendaria.NhanCongs
Imports RenreDex.Zendaria.Mays
Imports FenveVia.Compression
Imports DGCollection

Partial Public Class GridBGCM
    Inherits UserControl
#Region "Add => Sift+F11"
    ''' <summary>
    ''' The two checked-changed handlers return at once while this is False, so menu checks set
    ''' before it is True never reach CurentHM.
    ''' </summary>
    Friend MeLoadOK As Boolean

#End Region
    ''' <summary>
    ''' These are compared against RangeSelected.ColumnIndex to pick the original or current price.
    ''' When neither matches, each handler falls back differently: loading uses "GiaNLGoc_", saving
    ''' writes 0 and applying labour prices copies nothing.
    ''' </summary>
    Friend ColIndex_GiaGoc As Integer
    Friend ColIndex_GiaHT As Integer
    ''' <summary>
    ''' When True, the matching combo handler exits without touching the document or redrawing.
    ''' </summary>
    Private Lock_ucs_LuongNCs_SelectedIndexChanged As Boolean
    Private Lock_ucs_DMHaoPhi_SelectedIndexChanged As Boolean

    Friend WithEvents mnu_TuDongNoiSuyGiaGocNC As ToolStripMenuItem
    Friend WithEvents mnu_SuaThongSoBinhOnGia As ToolStripMenuItem
    Friend WithEvents mnu_TuDongNoiSuyNguyenGiaGoc As ToolStripMenuItem
    Friend WithEvents ucs_DMHaoPhi As uComboSelect
    Friend WithEvents ucs_LuongNCs As uComboSelect

#Region "Tu dong noi suy NC"
    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RangeSeleted As MiraLio.WelroVan.Range)
#End Region

#Region "Lay ra gia NL tu mot bang gia nao do"

    ''' <summary>
    ''' The grid is refilled and redrawn after ShowForms_TDVT returns, so whatever that call changed
    ''' appears in the grid.
    ''' </summary>
    Private Sub mnu_TDNL_Click(sender As Object, e As EventArgs)
        Try
            AppMain.ShowForms_TDVT(3)
            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_TDNL_Click", "", Nothing)
        End Try
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        mnu_TDNL_Click(Nothing, Nothing)
    End Sub
    Private Sub mnu_ReportErr_Click(sender As Object, e As EventArgs)
        Try
            ' Any failure to open the page is ignored.
            Process.Start(ConstDefinition.HomePage)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub mnu_TuDongNoiSuyGiaGocNC_CheckedChanged(sender As Object, e As EventArgs)
        If MeLoadOK = False Then Exit Sub
        If Me.DesignMode = True Then Exit Sub
        Try
            If AppMain.CurentHM Is Nothing Then Exit Sub
            ' The menu check state becomes a document flag, and FillData/Draw then recompute with
            ' it.
            AppMain.CurentHM.TuDongNoiSuyGiaGocNC = mnu_TuDongNoiSuyGiaGocNC.Checked
            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_TuDongNoiSuyGiaGocNC_CheckedChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The Tag holds "code, sp_iDataRow, name". The stored default "hsBOG_" &amp; code holds three
    ''' sp_iCell-separated numbers: divisor, fee and fund fee. For example, if the stored value
    ''' splits into "2","500","300", the dialog opens with 2, 500 and 300. If it splits into
    ''' "0","500","300", the divisor resets to 1 and both fees stay 0.
    ''' </summary>
    Private Sub mnu_SuaThongSoBinhOnGia_Click(sender As Object, e As EventArgs)
        Try
            Dim str As String = Converts.ToStr(mnu_SuaThongSoBinhOnGia.Tag, "")
            If str = "" Then Exit Sub
            Dim strArr() As String
            strArr = Split(str, ConstDefinition.sp_iDataRow)
            ' The Tag needs at least two parts because strArr(1) is read below.
            If strArr.Length = 1 Then Exit Sub
            Dim msvt As String = strArr(0).Trim.ToUpper
            If msvt = "" Then Exit Sub
            Dim tenvt As String = strArr(1)
            Dim hsChia As Double = 1
            Dim LePhiNL As Double = 0
            Dim PhilapquyBOGNL As Double = 0
            ' Without exactly three parts, the defaults of 1, 0 and 0 are kept.
            str = AppMain.DefaultValue("hsBOG_" & msvt, Nothing)
            strArr = Split(str, ConstDefinition.sp_iCell)
            If strArr.Length = 3 Then
                hsChia = Converts.ToDbl(strArr(0), 0)
                If hsChia <> 0 Then
                    LePhiNL = Converts.ToDbl(strArr(1), 0)
                    PhilapquyBOGNL = Converts.ToDbl(strArr(2), 0)
                Else
                    hsChia = 1
                End If
            End If
            Using frm As New frmThongSoBinhOnGiaNL
            frm.MSVT = msvt
            frm.TenVT = tenvt
            frm.HeSoChia = hsChia
            frm.LePhiNL = LePhiNL
            frm.PhiLapQuyBOGNL = PhilapquyBOGNL

            If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' The value is written back in the same three-part order so the next open parses
                ' it. SaveDefaultValues then persists the store.
                AppMain.DefaultValue("hsBOG_" & msvt, Nothing) = frm.HeSoChia & ConstDefinition.sp_iCell & frm.LePhiNL & ConstDefinition.sp_iCell & frm.PhiLapQuyBOGNL
                AppMain.SaveDefaultValues()
                _FillData()
                _Draw()
            End If
            End Using

        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_SuaThongSoBinhOnGia_Click", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_CachTinhGiaHTTL_Click(sender As Object, e As EventArgs)
        Try
            Dim frm As New frmCachTinhGiaHTTL
            ' Pre-fills the dialog with the document's current setting; it is written back only on
            ' OK.
            frm.CachTinhGiaHTNCLaiMay = AppMain.CurentHM.CachTinhGiaHTNCLaiMay
            If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                AppMain.CurentHM.CachTinhGiaHTNCLaiMay = frm.CachTinhGiaHTNCLaiMay
                _FillData()
                _Draw()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub mnu_TinhGiaGocNCLaiMay_Click(sender As Object, e As EventArgs)
        Try
            Dim RowsLM() As DataRow

            ' Rows are sorted by RowIndex because the loop pairs each "NC" row with the nearest
            ' "M" row above it.
            RowsLM = _Data.Select("", "RowIndex")
            Dim lenLM As Integer = 0
            If RowsLM IsNot Nothing Then lenLM = RowsLM.Length
            If lenLM = 0 Then MsgBox("Chưa có nhân công lái máy nào trong bảng bù giá hiện tại", MsgBoxStyle.Information) : Exit Sub
            Dim frm As New frmTinhGiaGocNCLM
            ' The dialog starts from the collection's allowances and the user may change them. The
            ' values read back from frm are the ones used.
            frm.PCKhuVuc = DGCollect("").PhuCap(PhuCapNCEnum.xPCKhuVuc, 0)
            frm.PCLuuDong = DGCollect("").PhuCap(PhuCapNCEnum.xPCLuuDong, 0)
            frm.PCTrachNhiem = DGCollect("").PhuCap(PhuCapNCEnum.xPCTrachNhiem, 0)
            frm.PCDocHai = DGCollect("").PhuCap(PhuCapNCEnum.xPCDocHai, 0)
            frm.PCLuongPhu = DGCollect("").PhuCap(PhuCapNCEnum.yLuongPhu, 0)
            frm.PCKhoanTT = DGCollect("").PhuCap(PhuCapNCEnum.yPCKhoanTT, 0)
            frm.PCKoODSX = DGCollect("").PhuCap(PhuCapNCEnum.yPCKoOnDinhSX, 0)
            frm.PCThuHut = DGCollect("").PhuCap(PhuCapNCEnum.yPCThuHut, 0)
            If frm.ShowDialog(Me) <> DialogResult.OK Then
                Exit Sub
            End If

            Dim MsvtNC As String
            Dim GiaNC As Double
            Dim MSVTLM As String = ""
            ' Each "M" row updates MSVTLM, and later "NC" rows use that code until the next "M".
            ' For rows M1, NC-a, NC-b, M2, NC-c, NC-a and NC-b pair with M1 and NC-c pairs with
            ' M2. An "NC" row before any "M" pairs with "".
            For i As Integer = 0 To RowsLM.Length - 1
                MsvtNC = RowsLM(i)("MSVT")
                Dim LoaiHP As String = Converts.ToStr(RowsLM(i)("LoaiHP"), "")
                If LoaiHP = "M" Then
                    MSVTLM = MsvtNC
                ElseIf LoaiHP = "NC" Then
                    Dim MSVTNC_TT062010 As String
                    MSVTNC_TT062010 = MsvtNC

                    ' The code is remapped only when the current basis is TT012015 and the
                    ' original basis is neither TT012015 nor TT052016.
                    If _VanBanTinhGiaTL_HT = "TT012015" AndAlso _VanBanTinhGiaTL_Goc <> "TT012015" AndAlso _VanBanTinhGiaTL_Goc <> "TT052016" Then
                        MSVTNC_TT062010 = RenreDex.Zendaria.Mays.mMays.Get_MSNC_Theo_TT062010(MsvtNC, MSVTLM)
                    End If

                    ' The first four allowances go in as one summed argument and the last four as
                    ' another. The final flag is True when _VanBanTinhGiaCM_Goc is TT012015 or
                    ' TT052016.
                    GiaNC = DGCollect.TinhGiaNC(MSVTNC_TT062010, frm.LuongTTChung, frm.LuongTTVung, frm.PCKhuVuc + frm.PCLuuDong + frm.PCTrachNhiem + frm.PCDocHai, frm.PCLuongPhu + frm.PCKhoanTT + frm.PCKoODSX + frm.PCThuHut, _VanBanTinhGiaCM_Goc = "TT012015" Or _VanBanTinhGiaCM_Goc = "TT052016")
                    ' The key uses the possibly remapped code, so two rows that map to the same
                    ' code overwrite each other and the later row wins.
                    AppMain.CurentHM.SpecialGia("GiaGocThoLai_" & MSVTNC_TT062010, 0) = GiaNC
                End If
            Next
            FillData()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_TinhGiaGocNCLaiMay_Click", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_TuDongNoiSuyNguyenGiaGoc_CheckedChanged(sender As Object, e As EventArgs)
        If MeLoadOK = False Then Exit Sub
        If Me.DesignMode = True Then Exit Sub
        Try
            If AppMain.CurentHM Is Nothing Then Exit Sub
            AppMain.CurentHM.TuDongNoiSuyNguyenGiaGoc = mnu_TuDongNoiSuyNguyenGiaGoc.Checked
            FillData()
            Draw()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Decompresses the file, decodes it as UTF-8, splits it into rows on sp_oDataRow and each row
    ''' into fields on sp_iDataRow. It keeps only a non-empty uppercased code with a price above 0.
    ''' If the file is missing, decompression returns Nothing or the text is empty, the result is an
    ''' empty table. On duplicate codes the first wins: rows "x"→25000 then "X"→26000 give X=25000.
    ''' </summary>
    Private Function ReadGiaNLs(ByVal GNLFile As String) As Collections.Hashtable
        Dim HS As New Hashtable
        If Not File.Exists(GNLFile) Then Return HS
        Dim gByte() As Byte
        gByte = File.ReadAllBytes(GNLFile)
        gByte = CompressFuns.DecompressByte(gByte, "<GNL_FILE_PASSWORD>")
        If gByte Is Nothing Then Return HS
        Dim Str As String = System.Text.Encoding.UTF8.GetString(gByte)
        gByte = Nothing
        If Str = "" Then Return HS
        Dim srarr() As String = Split(Str, ConstDefinition.sp_oDataRow)
        Dim sr() As String
        Dim mSVT As String
        Dim Gia As Double
        For i As Integer = 0 To srarr.Length - 1
            sr = Split(srarr(i), ConstDefinition.sp_iDataRow)
            If sr.Length >= 2 Then
                mSVT = sr(0).Trim.ToUpper
                Gia = Converts.ToDbl(sr(1).Trim, 0)
                If mSVT <> "" And Gia > 0 Then
                    If Not HS.ContainsKey(mSVT) Then
                        HS.Add(mSVT, Gia)
                    End If
                End If
            End If
        Next
        Return HS
    End Function

    ''' <summary>
    ''' Declared WithEvents so the Handles clause below attaches to each new instance assigned here.
    ''' </summary>
    Private WithEvents UApGiaTBList As frmEtaGiaNL

    Private Sub mnu_LoadGiaNL_Click(sender As Object, e As EventArgs)
        Try
            Dim colGia As String = "GiaNLGoc_"

            If RangeSelected.ColumnIndex = ColIndex_GiaGoc Then
                colGia = "GiaNLGoc_"
            ElseIf RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                colGia = "GiaNLHT_"
            End If

            UApGiaTBList = New frmEtaGiaNL
            UApGiaTBList.colGia = colGia
            UApGiaTBList.ShowDialog(Me)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The target column is re-read from RangeSelected when the event fires, not taken from when
    ''' the dialog opened. Prices land in SpecialGia under the column prefix plus "X", "D" or "Đ".
    ''' </summary>
    Private Sub UApGiaTBList_ApGiaMaxEvent(giaNLieu As GiaTBNhienLieu) Handles UApGiaTBList.ApGiaEvent
        Try
            If giaNLieu Is Nothing Then
                MsgBox("Không tìm thấy giá NL nào trong file.")
                Exit Sub
            End If
            Dim colGia As String = "GiaNLGoc_"

            If RangeSelected.ColumnIndex = ColIndex_GiaGoc Then
                colGia = "GiaNLGoc_"
            ElseIf RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                colGia = "GiaNLHT_"
            End If

            AppMain.CurentHM.SpecialGia(colGia & "X", 0) = Convert.ToDouble(giaNLieu.GiaXang)
            AppMain.CurentHM.SpecialGia(colGia & "D", 0) = Convert.ToDouble(giaNLieu.GiaDau)
            AppMain.CurentHM.SpecialGia(colGia & "Đ", 0) = Convert.ToDouble(giaNLieu.GiaDien)

            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.UApGiaTBList_ApGiaMaxEvent", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_SaveGiaNL_Click(sender As Object, e As EventArgs)
        Dim sfdlg As New SaveFileDialog
        ' The GiaTB folder is created if missing so the dialog can open inside it.
        Dim Path As String = AppMain.TinhTP_Path & "GiaTB"
        If Not IO.Directory.Exists(Path) Then
            IO.Directory.CreateDirectory(Path)
        End If
        sfdlg.InitialDirectory = Path
        sfdlg.Filter = "File giá nhiên liệu(*.GNL)|*.GNL"
        If sfdlg.ShowDialog = DialogResult.OK Then
            Dim Rows() As DataRow
            ' Only "NL" rows are saved. If the dialog is cancelled or no such row exists, no file
            ' is written.
            Rows = _Data.Select("LoaiHP='NL'")
            If Rows Is Nothing OrElse Rows.Length = 0 Then Exit Sub
            Dim gNL As GiaTBNhienLieu = New GiaTBNhienLieu
            Dim mSVT As String
            For i As Integer = 0 To Rows.Length - 1
                Dim R As DataRow = Rows(i)
                mSVT = Converts.ToStr(R(ColIndex_MSVT), "").Trim.ToUpper
                If mSVT = "" Then Continue For
                Dim Gia As Double = 0
                If RangeSelected.ColumnIndex = ColIndex_GiaGoc Then
                    ' The cell text is turned into a value through a one-cell Range rather than
                    ' parsed directly.
                    Gia = Converts.ToDbl(New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(R(ColIndex_GiaGoc), "")).Value, 0)
                ElseIf RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                    Gia = Converts.ToDbl(New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(R(ColIndex_GiaHT), "")).Value, 0)
                End If

                ' Codes other than "X", "D" and "Đ" are skipped. If a code repeats, the later
                ' row's price replaces the earlier one.
                If mSVT = "X" Then
                    gNL.GiaXang = Gia
                End If
                If mSVT = "D" Then
                    gNL.GiaDau = Gia
                End If
                If mSVT = "Đ" Then
                    gNL.GiaDien = Gia
                End If

            Next
            ' The object is written as JSON through DecimalJsonConverter, then UTF-8 encoded and
            ' compressed with the same key that ReadGiaNLs uses.
            Dim BangGia As String = Newtonsoft.Json.JsonConvert.SerializeObject(gNL, New MiraLio.DecimalJsonConverter())
            Dim bytArr() As Byte = System.Text.Encoding.UTF8.GetBytes(BangGia)
            bytArr = CompressFuns.CompressByte(bytArr, "<GNL_FILE_PASSWORD>")
            File.WriteAllBytes(sfdlg.FileName, bytArr)
            bytArr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The combo text is mapped to a key through VanbanGiaNCs_GetKey. Empty text or an empty key
    ''' leaves the document unchanged and skips the redraw.
    ''' </summary>
    Private Sub ucs_LuongNCs_SelectedIndexChanged()
        If Lock_ucs_LuongNCs_SelectedIndexChanged Then Exit Sub
        Dim Van_ban As String = ucs_LuongNCs.Text
        If Van_ban = "" Then Exit Sub
        Dim VanBanGia As String = mNhanCongs.VanbanGiaNCs_GetKey(Van_ban)
        If VanBanGia = "" Then Exit Sub
        AppMain.CurentHM.VanBanTinhGiaNCLaiMay = VanBanGia
        _FillData()
        Draw()
    End Sub
    ''' <summary>
    ''' Mirrors the handler above, but sets VanBanTinhGiaCM through VanbanGiaCMs_GetKey.
    ''' </summary>
    Private Sub ucs_DMHaoPhi_SelectedIndexChanged()
        If Lock_ucs_DMHaoPhi_SelectedIndexChanged Then Exit Sub
        Dim Van_ban As String = ucs_DMHaoPhi.Text
        If Van_ban = "" Then Exit Sub
        Dim VanBanGia As String = mMays.VanbanGiaCMs_GetKey(Van_ban)
        If VanBanGia = "" Then Exit Sub
        AppMain.CurentHM.VanBanTinhGiaCM = VanBanGia
        _FillData()
        Draw()
    End Sub

    Private WithEvents UApGiaTBNCList As frmEtaGiaTBMay
    ''' <summary>
    ''' The list is limited to "GNCx" files; the choice is handled by ApGiaSelectedEvent below.
    ''' </summary>
    Private Sub mnu_GiaNCFromEtaCloud_Click(sender As Object, e As EventArgs)
        UApGiaTBNCList = New frmEtaGiaTBMay
        UApGiaTBNCList.fileExt = "GNCx"
        UApGiaTBNCList.ShowDialog(Me)
    End Sub
    ''' <summary>
    ''' After TT152019NC loads the file, each entry's MaHieu→Gia is inserted or overwritten in
    ''' NhanCongGiaGocs for the original column, or in NhanCongs for the current column. Existing
    ''' codes not in the file keep their values.
    ''' </summary>
    Private Sub UApGiaTBNCList_ApGiaMaxEvent(fileName As String) Handles UApGiaTBNCList.ApGiaSelectedEvent
        Try
            If Not File.Exists(fileName) Then
                MsgBox("Không tìm thấy giá NL nào trong file.")
                Exit Sub
            End If
            TT152019NC.LoadData(fileName)
            If RangeSelected.ColumnIndex = ColIndex_GiaGoc Then
                ' Only NhanCongGiaGocs is created here when it is Nothing; NhanCongs is used as it
                ' is.
                If AppMain.CurentHM.NhanCongGiaGocs Is Nothing Then
                    AppMain.CurentHM.NhanCongGiaGocs = New Hashtable
                End If
                For Each nc In TT152019NC.getListNC("")
                    If AppMain.CurentHM.NhanCongGiaGocs.ContainsKey(nc.MaHieu) Then
                        AppMain.CurentHM.NhanCongGiaGocs(nc.MaHieu) = nc.Gia
                    Else
                        AppMain.CurentHM.NhanCongGiaGocs.Add(nc.MaHieu, nc.Gia)
                    End If
                Next
            ElseIf RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                For Each nc In TT152019NC.getListNC("")
                    If AppMain.CurentHM.NhanCongs.ContainsKey(nc.MaHieu) Then
                        AppMain.CurentHM.NhanCongs(nc.MaHieu) = nc.Gia
                    Else
                        AppMain.CurentHM.NhanCongs.Add(nc.MaHieu, nc.Gia)
                    End If
                Next
            End If
            ' Runs even when neither column matched and nothing was copied.
            _FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.UApGiaTBNCList_ApGiaMaxEvent", "", Nothing)
        End Try
    End Sub
#End Region
End Class
