' These grid-control handlers let the user set per-material parameters, choose how labour and
' machine prices are computed, compute base wages for machine-operator labour, and load or save
' fuel prices. Most handlers follow one pattern. They read current values from AppMain defaults or
' AppMain.MyGD, show a modal dialog, and write the confirmed values back to the same store. They
' then call the fill routine and then the draw routine, so the grid is rebuilt from the changed
' settings. Exceptions are either passed to mEEr.Report or ignored.
Imports System.IO
Imports System.Text
Imports SpreadsheetGear
Imports System.Drawing.Printing
Imports VBSpeedWords
Imports Newtonsoft.Json
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports FenveVia

Imports RenreDex.Zendaria.HaoPhis
Imports RenreDex.Zendaria.Mays
Imports RenreDex.Zendaria.Vuots
Imports RenreDex.Zendaria.NhanCongs
Imports RenreDex.Zendaria.ChartOfAccounts
Imports RenreDex.Zendaria.DinhMucs
Imports MivaTix

Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.VatLieus

Partial Public Class GridBGCMQT
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents mnu_SuaThongSoBinhOnGia As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The menu item's Tag holds the material code and name joined by sp_iDataRow. A missing or
    ''' one-part tag, or a blank code, ends the handler before any dialog is shown.
    ''' </summary>
    Private Sub mnu_SuaThongSoBinhOnGia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim s As String = Converts.ToStr(mnu_SuaThongSoBinhOnGia.Tag, "")
            If s = "" Then Exit Sub

            Dim strs As String() = Split(s, sp_iDataRow)
            If strs.Length = 1 Then Exit Sub

            ' The code is trimmed and upper-cased, so the "hsBOG_" key is the same whatever case
            ' the Tag used.
            Dim MSVT As String = strs(0).Trim.ToUpper
            If MSVT = "" Then Exit Sub
            Dim TenVT As String = strs(1)

            Dim hsChia As Double = 1.0
            Dim LePhiNL As Double = 0
            Dim PhiLapQuyBOGNL As Double = 0

            ' The stored setting is three numbers joined by sp_iCell: divisor, fuel fee and fund
            ' fee. Any other part count keeps the defaults 1, 0, 0. A zero divisor is reset to 1
            ' and both fees are ignored. For example, parts 2, 100, 50 load as given, while parts
            ' 0, 100, 50 load as 1, 0, 0.
            s = AppMain.DefaultValue("hsBOG_" & MSVT, Nothing)
            strs = Split(s, sp_iCell)
            If strs.Length = 3 Then
                hsChia = Converts.ToDbl(strs(0), 0)
                If hsChia <> 0 Then
                    LePhiNL = Converts.ToDbl(strs(1), 0)
                    PhiLapQuyBOGNL = Converts.ToDbl(strs(2), 0)
                Else
                    hsChia = 1.0
                End If
            End If

            ' The Using block disposes the form even when Cancel exits early. An early exit also
            ' skips the grid refresh.
            Using frm As New frmThongSoBinhOnGiaNL
            frm.MSVT = MSVT
            frm.TenVT = TenVT
            frm.HeSoChia = hsChia
            frm.LePhiNL = LePhiNL
            frm.PhiLapQuyBOGNL = PhiLapQuyBOGNL
            If Not frm.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then Exit Sub

            ' The values are written back in the same three-part format and persisted at once,
            ' before the grid is rebuilt with them.
            AppMain.DefaultValue("hsBOG_" & MSVT, Nothing) = frm.HeSoChia & sp_iCell & frm.LePhiNL & sp_iCell & frm.PhiLapQuyBOGNL
            AppMain.SaveDefaultValues()
            End Using

            Me._FillData()
            Me._Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_SuaThongSoBinhOnGia_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_CachTinhGiaHTTL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The current method is copied into the dialog and only committed on OK. Any exception
            ' is swallowed without a report.
            Dim frm As New frmCachTinhGiaHTTL
            frm.CachTinhGiaHTNCLaiMay = AppMain.MyGD.CachTinhGiaHTNCLaiMay
            If frm.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                AppMain.MyGD.CachTinhGiaHTNCLaiMay = frm.CachTinhGiaHTNCLaiMay
                Me._FillData()
                Me._Draw()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_TinhGiaGocNCLaiMay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            'Kiểm tra -----------------------------------------
            Dim drs As DataRow() = _Data.Select("", "RowIndex")
            Dim cRow As Integer = 0
            If drs IsNot Nothing Then cRow = drs.Length
            ' An empty table shows a message and stops before the dialog opens.
            If cRow = 0 Then MsgBox("Chưa có nhân công lái máy nào trong bảng bù giá hiện tại", MsgBoxStyle.Information) : Exit Sub

            Dim frm As New frmTinhGiaGocNCLM
            ' The allowance fields are prefilled from the default entry of DGCollect. The user may
            ' edit them before the wages are computed.
            frm.PCKhuVuc = DGCollect("").PhuCap(PhuCapNCEnum.xPCKhuVuc, 0)
            frm.PCLuuDong = DGCollect("").PhuCap(PhuCapNCEnum.xPCLuuDong, 0)
            frm.PCTrachNhiem = DGCollect("").PhuCap(PhuCapNCEnum.xPCTrachNhiem, 0)
            frm.PCDocHai = DGCollect("").PhuCap(PhuCapNCEnum.xPCDocHai, 0)

            frm.PCLuongPhu = DGCollect("").PhuCap(PhuCapNCEnum.yLuongPhu, 0)
            frm.PCKhoanTT = DGCollect("").PhuCap(PhuCapNCEnum.yPCKhoanTT, 0)
            frm.PCKoODSX = DGCollect("").PhuCap(PhuCapNCEnum.yPCKoOnDinhSX, 0)
            frm.PCThuHut = DGCollect("").PhuCap(PhuCapNCEnum.yPCThuHut, 0)
            If Not frm.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then Exit Sub

            Dim MSNC As String
            '---------------------------------------------
            Dim MSNCLM As String = ""

            ' MSNCLM keeps the last machine code ("M") seen so far. Rows that are not labour
            ' ("NC") only update it and are otherwise skipped.
            For i As Integer = 0 To drs.Length - 1
                Dim mvt As String = CStr(drs(i)("MSVT"))
                Dim LoaiHP As String = Converts.ToStr(drs(i)("LoaiHP"), "")
                If LoaiHP = "M" Then MSNCLM = mvt
                If LoaiHP <> "NC" Then Continue For

                MSNC = mvt

                Dim MSNC_Def As String = MSNC
                ' The labour code is remapped through mMays.Get_MSNC_Theo_TT062010, using the
                ' paired machine code, only under one condition. The current document must be
                ' TT012015, and the original document must be neither TT012015 nor TT052016.
                ' Otherwise the code is used unchanged.
                If _VanBanTinhGiaTL_HT = "TT012015" AndAlso _VanBanTinhGiaTL_Goc <> "TT012015" AndAlso _VanBanTinhGiaTL_Goc <> "TT052016" Then
                    'Nếu tính giá theo VB mới thì xác định lại MSNC
                    MSNC_Def = mMays.Get_MSNC_Theo_TT062010(MSNC, MSNCLM)
                End If

                ' The eight allowances are summed into two groups: the first four and the last
                ' four. The final argument is True when the original machine-price document is
                ' TT012015 or TT052016.
                Dim GiaGoc As Double = DGCollect.TinhGiaNC(MSNC_Def, frm.LuongTTChung, frm.LuongTTVung,
                                                           frm.PCKhuVuc + frm.PCLuuDong + frm.PCTrachNhiem + frm.PCDocHai,
                                                           frm.PCLuongPhu + frm.PCKhoanTT + frm.PCKoODSX + frm.PCThuHut, _VanBanTinhGiaCM_Goc = "TT012015" Or _VanBanTinhGiaCM_Goc = "TT052016")
                ' The result is stored under "GiaGocThoLai_" plus the possibly remapped code. Two
                ' labour rows that map to the same code overwrite each other, and the later row in
                ' RowIndex order wins.
                AppMain.MyGD.SpecialGia("GiaGocThoLai_" & MSNC_Def, 0) = GiaGoc
            Next

            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_TinhGiaGocNCLaiMay_Click", "", Nothing)
        End Try
    End Sub

    Friend WithEvents mnu_TuDongNoiSuyNguyenGiaGoc As System.Windows.Forms.ToolStripMenuItem

    Private Sub mnu_TuDongNoiSuyNguyenGiaGoc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The guard keeps a check change during loading or in the designer from writing to
        ' settings and redrawing.
        If MeLoadOK AndAlso Not Me.DesignMode Then
            Try
                If AppMain.MyGD Is Nothing Then Exit Sub
                AppMain.MyGD.TuDongNoiSuyNguyenGiaGoc = mnu_TuDongNoiSuyNguyenGiaGoc.Checked

                Me.FillData()
                Me.Draw()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Đọc nội dung file Giá Nhiên liệu theo khu vực
    ''' </summary>
    ''' <param name="GNLFile">File Giá nhiên liệu</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadGiaNLs(ByVal GNLFile As String) As Hashtable
        ' The result maps each upper-cased material code to a positive price. It is empty when the
        ' file is absent, when decompression returns Nothing, or when the text is empty.
        Dim Founds As New Hashtable

        If Not File.Exists(GNLFile) Then Return Founds

        Dim FileContent As Byte() = File.ReadAllBytes(GNLFile)
        FileContent = FenveVia.Compression.CompressFuns.DecompressByte(FileContent, "9238u&0_aHAlask^8a")
        If FileContent IsNot Nothing Then

            Dim Text As String = Encoding.UTF8.GetString(FileContent)
            FileContent = Nothing
            If Text = "" Then Return Founds

            ' Rows are split by sp_oDataRow and fields by sp_iDataRow. Only the first two fields
            ' of a row are used.
            Dim Strs As String() = Split(Text, sp_oDataRow)
            For i As Integer = 0 To Strs.Length - 1
                Dim strs2 As String() = Split(Strs(i), sp_iDataRow)
                If strs2.Length >= 2 Then
                    Dim MSVT As String = strs2(0).Trim.ToUpper
                    Dim Gia As Double = Converts.ToDbl(strs2(1).Trim, 0)
                    ' The first occurrence of a code wins. Zero, negative or unparsable prices are
                    ' dropped; for example, a price of "abc" converts to 0 and is skipped.
                    If MSVT <> "" And Gia > 0 AndAlso Not Founds.ContainsKey(MSVT) Then Founds.Add(MSVT, Gia)
                End If
            Next
        End If

        Return Founds
    End Function

    ''' <summary>
    ''' This field is declared WithEvents so that the ApGiaEvent of the dialog created on each click
    ''' reaches the handler below.
    ''' </summary>
    Private WithEvents UApGiaTBList As frmEtaGiaNL
    Private Sub mnu_LoadGiaNL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            UApGiaTBList = New frmEtaGiaNL
            UApGiaTBList.ShowDialog(Me)
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_LoadGiaNL_Click", "", Nothing)
        End Try
    End Sub

    Private Sub UApGiaTBList_ApGiaMaxEvent(ByVal giaNLieu As GiaTBNhienLieu) Handles UApGiaTBList.ApGiaEvent
        Try
            If giaNLieu Is Nothing Then
                MsgBox("Không tìm thấy giá NL nào trong file.")
                Exit Sub
            End If

            ' The prefix depends on the selected column: the base-price column gives "GiaNLGoc_"
            ' and the current-price column gives "GiaNLHT_". Any other column falls back to the
            ' base prefix.
            Dim s As String = "GiaNLGoc_"
            If Me.RangeSelected.ColumnIndex = ColIndex_GiaGoc Then
                s = "GiaNLGoc_"
            ElseIf Me.RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                s = "GiaNLHT_"
            End If
            ' The three prices are stored under the prefix plus the codes X, D and Đ. These are
            ' the same codes that the save handler reads from the grid.
            AppMain.MyGD.SpecialGia(s & "X", 0) = giaNLieu.GiaXang
            AppMain.MyGD.SpecialGia(s & "D", 0) = giaNLieu.GiaDau
            AppMain.MyGD.SpecialGia(s & "Đ", 0) = giaNLieu.GiaDien

            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.UApGiaTBList_ApGiaMaxEvent", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_SaveGiaNL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim saveFile As New SaveFileDialog

        Dim saveDir As String = AppMain.TinhTP_Path & "GiaTB"
        ' The folder is created on first use so the dialog can open in it.
        If Not Directory.Exists(saveDir) Then Directory.CreateDirectory(saveDir)

        saveFile.InitialDirectory = saveDir
        saveFile.Filter = "File giá nhiên liệu(*.GNL)|*.GNL"
        If Not saveFile.ShowDialog = System.Windows.Forms.DialogResult.OK Then Exit Sub

        ' Only fuel rows ("NL") are collected. If there are none, the handler returns after the
        ' dialog without writing a file.
        Dim rws As DataRow() = _Data.Select("LoaiHP='NL'")
        If rws Is Nothing OrElse rws.Length = 0 Then Exit Sub

        Dim GTB As New GiaTBNhienLieu
        For j As Integer = 0 To rws.Length - 1
            Dim dr As DataRow = rws(j)
            Dim MSVT As String = BrameNix.Converts.ToStr(dr(ColIndex_MSVT), "").Trim.ToUpper
            If MSVT = "" Then Continue For

            Dim Gia As Double = 0
            If Me.RangeSelected.ColumnIndex = ColIndex_GiaGoc Then
                ' The cell text is wrapped in a Range and its Value is converted. Text that cannot
                ' be converted gives 0. When the selected column is neither price column, every
                ' price stays 0.
                Gia = Converts.ToDbl(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(dr(ColIndex_GiaGoc), "")).Value, 0)
            ElseIf Me.RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                Gia = Converts.ToDbl(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(dr(ColIndex_GiaHT), "")).Value, 0)
            End If

            ' Only X, D and Đ are kept, and other fuel codes are ignored. A later row with the
            ' same code overwrites an earlier one.
            If MSVT = "X" Then GTB.GiaXang = Gia
            If MSVT = "D" Then GTB.GiaDau = Gia
            If MSVT = "Đ" Then GTB.GiaDien = Gia

            dr = Nothing
        Next

        ' The prices are serialized to JSON with DecimalJsonConverter, encoded as UTF-8, and
        ' compressed with the same string that ReadGiaNLs passes to decompression.
        Dim Text As String = JsonConvert.SerializeObject(GTB, New DecimalJsonConverter)
        Dim FileContent As Byte() = System.Text.Encoding.UTF8.GetBytes(Text)
        FileContent = FenveVia.Compression.CompressFuns.CompressByte(FileContent, "9238u&0_aHAlask^8a") 'Nén lại 
        File.WriteAllBytes(saveFile.FileName, FileContent)

        FileContent = Nothing
    End Sub

    Private Sub ucs_LuongNCs_SelectedIndexChanged()
        ' While the lock flag is set, selection changes are ignored.
        If Lock_ucs_LuongNCs_SelectedIndexChanged Then Exit Sub

        Dim Text As String = ucs_LuongNCs.Text
        If Text = "" Then Exit Sub

        ' The displayed text is mapped to a document key. Unknown text gives an empty key and
        ' leaves the settings and the grid unchanged.
        Dim VanBanTinhGiaNCLaiMay = mNhanCongs.VanbanGiaNCs_GetKey(Text)
        If VanBanTinhGiaNCLaiMay = "" Then Exit Sub

        AppMain.MyGD.VanBanTinhGiaNCLaiMay = VanBanTinhGiaNCLaiMay
        Me._FillData()
        Me.Draw()
    End Sub

    Private Sub ucs_DMHaoPhi_SelectedIndexChanged()
        ' This follows the same lock, lookup and refresh steps as the labour list, but it sets the
        ' machine-price document instead.
        If Lock_ucs_DMHaoPhi_SelectedIndexChanged Then Exit Sub

        Dim Text As String = ucs_DMHaoPhi.Text
        If Text = "" Then Exit Sub

        Dim VanBanTinhGiaCM = mMays.VanbanGiaCMs_GetKey(Text)
        If VanBanTinhGiaCM = "" Then Exit Sub

        AppMain.MyGD.VanBanTinhGiaCM = VanBanTinhGiaCM
        Me._FillData()
        Me.Draw()
    End Sub

    Private Sub ucs_LuongNCs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    '--------------------------------------------------

    Private Sub txt_Focus_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_Focus.TextChanged

    End Sub

    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' Handlers receive a description of the selection, the data row under it and the selected
    ''' range.
    ''' </summary>
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RangeSeleted As MiraLio.WelroVan.Range)

End Class
