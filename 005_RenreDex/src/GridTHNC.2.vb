' Controls which columns of the grid are visible, using a panel of checkboxes and a set of table
' presets in the context menu. Every checkbox handler and every preset ends with the same rebuild:
' GetColWidthsFromChks turns checkbox states into the ColWidths array, then SheetView.SetColumns
' applies it, and InitHeaderRanges and Draw follow. The name of the preset being viewed is stored
' in the current item's property bag under THNC.TenMnuBangDangXem. A manual change clears that
' name, and the context menu reads it back to tick the matching preset. The column panel can be
' dragged around by Label2.
Imports BrameNix
Imports BrameNix.mEnums
Imports RenreDex.ModMainDT
Imports RenreDex.mdlMain
Imports MivaTix
Imports SpreadsheetGear
Partial Public Class GridTHNC
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds ColWidths from the checkboxes. Each column group has a master checkbox; when it is
    ''' off, every column in the group gets width 0. When it is on, each column takes its own
    ''' sub-checkbox: 85 when checked (60 for the KLHS and HSGiaTB columns), else 0. For example,
    ''' with chk_HienGHT on, chk_HienGHT_GiaHT checked and chk_HienGHT_TT unchecked, GiaHT is 85 and
    ''' TTGiaHT is 0. Sub-checkbox values are read only while their master is on.
    ''' </summary>
    Private Sub GetColWidthsFromChks()
        Try
            If chk_HienKL.Checked = False Then
                ColWidths(ColIndex_KLTC) = 0
                ColWidths(ColIndex_KLDM) = 0
                ColWidths(ColIndex_KLHS) = 0
                ColWidths(ColIndex_KLVT) = 0
            Else
                ColWidths(ColIndex_KLTC) = IIf(chk_HienKLTC.Checked, 85, 0)
                ColWidths(ColIndex_KLDM) = IIf(chk_HienKLDM.Checked, 85, 0)
                ColWidths(ColIndex_KLHS) = IIf(chk_HienKLHS.Checked, 60, 0)
                ColWidths(ColIndex_KLVT) = IIf(chk_HienKLVT.Checked, 85, 0)
            End If
            If chk_HienGG.Checked = False Then
                ColWidths(ColIndex_GiaGoc) = 0
                ColWidths(ColIndex_TTGiaGoc) = 0
            Else
                ColWidths(ColIndex_GiaGoc) = IIf(chk_HienGG_GiaGoc.Checked, 85, 0)
                ColWidths(ColIndex_TTGiaGoc) = IIf(chk_HienGG_TT.Checked, 85, 0)
            End If
            If chk_HienGTB.Checked = False Then
                ColWidths(ColIndex_GiaTB) = 0
                ColWidths(ColIndex_TTGiaTB) = 0
            Else
                ColWidths(ColIndex_GiaTB) = IIf(chk_HienGTB_GiaTB.Checked, 85, 0)
                ColWidths(ColIndex_TTGiaTB) = IIf(chk_HienGTB_TT.Checked, 85, 0)
            End If
            ' Ẩn cột Hệ Số Giá Thông Báo
            'ẩn hiện cột hệ số theo điều kiện hiện giá thông báo và theo check box cột hệ số
            If chk_HienCotHeSo.Checked = False Then
                ColWidths(ColIndex_HSGiaTB) = 0
            Else
                ColWidths(ColIndex_HSGiaTB) = IIf(chk_HienGTB_GiaTB.Checked, 60, 0)
            End If
            If chk_HienCLGTB.Checked = False Then
                ColWidths(ColIndex_CLGiaTB) = 0
                ColWidths(ColIndex_TTCLGiaTB) = 0
            Else
                ColWidths(ColIndex_CLGiaTB) = IIf(chk_HienCLGTB_CL.Checked, 85, 0)
                ColWidths(ColIndex_TTCLGiaTB) = IIf(chk_HienCLGTB_TT.Checked, 85, 0)
            End If
            If chk_HienGHT.Checked = False Then
                ColWidths(ColIndex_GiaHT) = 0
                ColWidths(ColIndex_TTGiaHT) = 0
            Else
                ColWidths(ColIndex_GiaHT) = IIf(chk_HienGHT_GiaHT.Checked, 85, 0)
                ColWidths(ColIndex_TTGiaHT) = IIf(chk_HienGHT_TT.Checked, 85, 0)
            End If
            If chk_HienCLGHT.Checked = False Then
                ColWidths(ColIndex_CLGiaHT) = 0
                ColWidths(ColIndex_TTCLGiaHT) = 0
            Else
                ColWidths(ColIndex_CLGiaHT) = IIf(chk_HienCLGHT_CL.Checked, 85, 0)
                ColWidths(ColIndex_TTCLGiaHT) = IIf(chk_HienCLGHT_TT.Checked, 85, 0)
            End If
            ' The finished array is passed to ColWidths_Save before the caller hands the same
            ' array to SheetView.SetColumns.
            ColWidths_Save()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.GetColWidthsFromChks", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' While StartUpOK is False, as it is during a menu preset, this checkbox leaves
    ''' AutoChangeColumnHeader unchanged.
    ''' </summary>
    Private Sub chk_AutoChangeColumnHeader_CheckedChanged(sender As Object, e As EventArgs)
        If StartUpOK = False Then Exit Sub
        AutoChangeColumnHeader = chk_AutoChangeColumnHeader.Checked
    End Sub

    ''' <summary>
    ''' Stores the grab point in Label2's own coordinates; Label2_MouseMove measures each drag step
    ''' from it.
    ''' </summary>
    Private Sub Label2_MouseDown(sender As Object, e As MouseEventArgs)
        AnHienCot_MD = e.Location
    End Sub
    ''' <summary>
    ''' Moves the panel by the cursor's offset from the grab point. Because the label moves with the
    ''' panel, the grab point stays under the cursor. The result is clamped so the panel cannot go
    ''' above the parent's top or within 20 px of its bottom. At least 30 px of the panel stays
    ''' right of the parent's left edge. For example, with width 200 and a computed left of -180,
    ''' -180+200=20 is under 30, so left becomes -170.
    ''' </summary>
    Private Sub Label2_MouseMove(sender As Object, e As MouseEventArgs)
        Try
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                Dim nY As Integer = pn_ShowHideColumns.Top + e.Y - AnHienCot_MD.Y
                Dim nL As Integer = pn_ShowHideColumns.Left + e.X - AnHienCot_MD.X
                If nY < 0 Then
                    nY = 0
                ElseIf nY > pn_ShowHideColumns.Parent.Height - 20 Then
                    nY = pn_ShowHideColumns.Parent.Height - 20
                End If
                If nL + pn_ShowHideColumns.Width < 30 Then
                    nL = 30 - pn_ShowHideColumns.Width
                ElseIf nL > pn_ShowHideColumns.Parent.Width - 20 Then
                    nL = pn_ShowHideColumns.Parent.Width - 20
                End If
                pn_ShowHideColumns.Location = New System.Drawing.Point(nL, nY)
                ' Pic_Main is repainted after every move step.
                Pic_Main.Refresh()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.Label2_MouseMove", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the KL group. The sub-checkbox panel is enabled only while the master is on.
    ''' TenMnuBangDangXem is cleared because the layout no longer matches a named preset. The
    ''' rebuild runs only once the checkbox has a window handle, so changes made before that do not
    ''' redraw.
    ''' </summary>
    Private Sub chk_HienKL_CheckedChanged(sender As Object, e As EventArgs)
        pn_KL_Chks.Enabled = chk_HienKL.Checked
        If chk_HienKL.IsHandleCreated = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            ' Widths must be rebuilt first, because SetColumns takes the ColWidths array that
            ' GetColWidthsFromChks just filled.
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' Shared handler for the four KL sub-checkboxes. It uses the same clear-then-rebuild sequence
    ''' as the master handler.
    ''' </summary>
    Private Sub chkKLs_CheckedChanged(sender As Object, e As EventArgs) Handles chk_HienKLTC.CheckedChanged, chk_HienKLDM.CheckedChanged, chk_HienKLHS.CheckedChanged, chk_HienKLVT.CheckedChanged
        If chk_HienKLVT.IsHandleCreated = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as the KL master, for the GG (GiaGoc) column group.
    ''' </summary>
    Private Sub chk_HienGG_CheckedChanged(sender As Object, e As EventArgs)
        pn_GG_Chks.Enabled = chk_HienGG.Checked
        If chk_HienGG.IsHandleCreated = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the GTB group. Turning it off also zeroes the group's two columns, whatever
    ''' their sub-checkboxes say.
    ''' </summary>
    Private Sub chk_HienGTB_CheckedChanged(sender As Object, e As EventArgs)
        pn_GTB_Chks.Enabled = chk_HienGTB.Checked
        If chk_HienGTB.IsHandleCreated = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the CLGTB pair.
    ''' </summary>
    Private Sub chk_HienCLGTB_CheckedChanged(sender As Object, e As EventArgs) Handles chk_HienCLGTB.CheckedChanged
        pn_CLGTB_Chks.Enabled = chk_HienCLGTB.Checked
        If chk_HienCLGTB.IsHandleCreated = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the GHT group.
    ''' </summary>
    Private Sub chk_HienGHT_CheckedChanged(sender As Object, e As EventArgs)
        pn_GHT_Chks.Enabled = chk_HienGHT.Checked
        If chk_HienGHT.IsHandleCreated = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the CLGHT pair.
    ''' </summary>
    Private Sub chk_HienCLGHT_CheckedChanged(sender As Object, e As EventArgs) Handles chk_HienCLGHT.CheckedChanged
        pn_CLGHT_Chks.Enabled = chk_HienCLGHT.Checked
        If chk_HienCLGHT.IsHandleCreated = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' Common handler for every sub-checkbox. It checks the control's own handle, not the sender's,
    ''' before clearing the preset name and rebuilding.
    ''' </summary>
    Private Sub chks_CheckedChanged(sender As Object, e As EventArgs) Handles chk_HienGG_GiaGoc.CheckedChanged, chk_HienGG_TT.CheckedChanged, chk_HienGTB_GiaTB.CheckedChanged, chk_HienGTB_TT.CheckedChanged, chk_HienCLGTB_CL.CheckedChanged, chk_HienCLGTB_TT.CheckedChanged, chk_HienGHT_GiaHT.CheckedChanged, chk_HienGHT_TT.CheckedChanged, chk_HienCLGHT_CL.CheckedChanged, chk_HienCLGHT_TT.CheckedChanged, chk_HienKLTC.CheckedChanged, chk_HienKLDM.CheckedChanged, chk_HienKLHS.CheckedChanged, chk_HienKLVT.CheckedChanged
        If Me.IsHandleCreated = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub

    ''' <summary>
    ''' Raises RangeSelectionChanged with a size text, the data row of the range's first row and its
    ''' first column. For example, a range of 3 rows and 2 columns gives "3R x 2C". Nothing is
    ''' raised when no range is selected, and errors here are dropped without a report.
    ''' </summary>
    Private Sub DoRangeSelectionChanged()
        Try
            If RangeSelected Is Nothing Then Return
            RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Me.DataRow(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Detail-row options change no column widths, so only Draw is called. The three sub-options
    ''' (STT, MS, DV) can be used only while the detail option is on.
    ''' </summary>
    Private Sub chk_HienCV_CheckedChanged(sender As Object, e As EventArgs)
        Try
            HienChiTietKL = chk_HienCV.Checked
            chk_HienSTTCV.Enabled = HienChiTietKL
            chk_HienMSCV.Enabled = HienChiTietKL
            chk_HienDVCV.Enabled = HienChiTietKL
            TenMnuBangDangXem = ""
            If chk_HienCV.IsHandleCreated Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.chk_HienCV_CheckedChanged", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the flag that Draw reads, and clears the preset name because the view now differs
    ''' from any preset.
    ''' </summary>
    Private Sub chk_HienMSCV_CheckedChanged(sender As Object, e As EventArgs)
        Try
            HienMSCV = chk_HienMSCV.Checked
            TenMnuBangDangXem = ""
            If chk_HienMSCV.IsHandleCreated Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.chk_HienMSCV_CheckedChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the MS option, for the HienSTTCV flag.
    ''' </summary>
    Private Sub chk_HienSTTCV_CheckedChanged(sender As Object, e As EventArgs)
        Try
            HienSTTCV = chk_HienSTTCV.Checked
            TenMnuBangDangXem = ""
            If chk_HienSTTCV.IsHandleCreated Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.chk_HienSTTCV_CheckedChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the MS option, for the HienDVCV flag.
    ''' </summary>
    Private Sub chk_HienDVCV_CheckedChanged(sender As Object, e As EventArgs)
        Try
            HienDVCV = chk_HienDVCV.Checked
            TenMnuBangDangXem = ""
            If chk_HienDVCV.IsHandleCreated Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.chk_HienDVCV_CheckedChanged", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Name of the preset menu item in view. It is resolved from the current item's property bag
    ''' first, then from Settings_ini, then from the default "mnu_BangCLGiaHT". An ini value without
    ''' the "mnu_Bang" prefix gets it added, so "GiaHT" becomes "mnu_BangGiaHT". With no current
    ''' item the getter returns the default and the setter does nothing.
    ''' </summary>
    Friend Property TenMnuBangDangXem As String
        Get
            If CurentHM Is Nothing Then Return "mnu_BangCLGiaHT"
            Dim bg As String = Converts.ToStr(CurentHM.getProperties().Item("THNC.TenMnuBangDangXem"))
            ' The ini fallback is used only when the stored value is missing or empty, which is
            ' the state after any manual change sets it to "".
            If (bg Is Nothing OrElse bg = "") AndAlso Settings_ini.ContainsKey("THNC.TenMnuBangDangXem") Then
                bg = Converts.ToStr(Settings_ini("THNC.TenMnuBangDangXem")).Trim
                If bg <> "" AndAlso bg.StartsWith("mnu_Bang") = False Then
                    bg = "mnu_Bang" & bg
                End If
            End If
            If bg <> "" Then
                Return bg
            Else
                Return "mnu_BangCLGiaHT"
            End If
        End Get
        Set(value As String)
            If CurentHM Is Nothing Then Exit Property
            CurentHM.getProperties().Item("THNC.TenMnuBangDangXem") = value
        End Set
    End Property
    ''' <summary>
    ''' Syncs the context menu with the panel before it shows. The detail items copy the checkboxes'
    ''' Checked and Enabled states. Exactly the preset item whose name equals the stored value gets
    ''' ticked.
    ''' </summary>
    Private Sub CMS_Grid_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        Try
            mnu_HienKLChiTiet.Checked = chk_HienCV.Checked
            mnu_HienSTTCV.Enabled = chk_HienSTTCV.Enabled
            mnu_HienSTTCV.Checked = chk_HienSTTCV.Checked
            mnu_HienMSCV.Enabled = chk_HienMSCV.Enabled
            mnu_HienMSCV.Checked = chk_HienMSCV.Checked
            mnu_HienDVCV.Enabled = chk_HienDVCV.Enabled
            mnu_HienDVCV.Checked = chk_HienDVCV.Checked
            ' Reads the raw stored value, not the property getter, so after a manual change it is
            ' "" rather than the ini value or default.
            Dim tenBang As String = Converts.ToStr(CurentHM.getProperties().Item("THNC.TenMnuBangDangXem"))
            For i As Integer = 0 To CMS_Grid.Items.Count - 1
                ' StartsWith is case-sensitive, so mnu_bangGiaHTChiTiet, with a lowercase b, is
                ' not touched by this loop. mnu_BangKhac matches the prefix, so it is unticked
                ' here and then re-ticked below only when no preset name is stored.
                If CMS_Grid.Items.Item(i).Name.StartsWith("mnu_Bang") Then
                    TryCast(CMS_Grid.Items(i), ToolStripMenuItem).Checked = (CMS_Grid.Items(i).Name = tenBang)
                End If
            Next
            If tenBang = "" Then
                mnu_BangKhac.Checked = True
            End If
            ' The detailed site-price view is enabled only when labour price is calculated by the
            ' TinhTrucTiep method.
            mnu_bangGiaHTChiTiet.Enabled = (CurentHM.NC_CachTinhGiaNC = CachTinhGiaNCEnum.TinhTrucTiep)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.CMS_Grid_Opening", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Setting the checkbox raises its CheckedChanged handler when the value changes, and that
    ''' handler redraws. The menu itself only records that the view is now custom.
    ''' </summary>
    Private Sub mnu_HienKLChiTiet_Click(sender As Object, e As EventArgs) Handles mnu_HienKLChiTiet.Click
        chk_HienCV.Checked = mnu_HienKLChiTiet.Checked
        TenMnuBangDangXem = ""
    End Sub

    ''' <summary>
    ''' Same pattern as the detail item, for the STT checkbox.
    ''' </summary>
    Private Sub mnu_HienSTTCV_Click(sender As Object, e As EventArgs) Handles mnu_HienSTTCV.Click
        chk_HienSTTCV.Checked = mnu_HienSTTCV.Checked
        TenMnuBangDangXem = ""
    End Sub

    ''' <summary>
    ''' Same pattern as the detail item, for the MS checkbox.
    ''' </summary>
    Private Sub mnu_HienMSCV_Click(sender As Object, e As EventArgs) Handles mnu_HienMSCV.Click
        chk_HienMSCV.Checked = mnu_HienMSCV.Checked
        TenMnuBangDangXem = ""
    End Sub

    ''' <summary>
    ''' Same pattern as the detail item, for the DV checkbox.
    ''' </summary>
    Private Sub mnu_HienDVCV_Click(sender As Object, e As EventArgs) Handles mnu_HienDVCV.Click
        chk_HienDVCV.Checked = mnu_HienDVCV.Checked
        TenMnuBangDangXem = ""
    End Sub

    ''' <summary>
    ''' Both the column-options item and the "other table" item open the column panel by calling its
    ''' picture's click handler with no sender or arguments.
    ''' </summary>
    Private Sub mnu_TuyChonAnHienCot2_Click(sender As Object, e As EventArgs) Handles _
        mnu_TuyChonAnHienCot.Click, mnu_BangKhac.Click
        pic_AnHienCot_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Preset: every KL column plus detail rows, with all price groups off. The checkbox handlers
    ''' clear TenMnuBangDangXem as the boxes change, so the preset name is stored only after all
    ''' boxes are set. Widths are rebuilt once at the end.
    ''' </summary>
    Private Sub mnu_BangKLVTChiTiet_Click(sender As Object, e As EventArgs) Handles mnu_BangKLVTChiTiet.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = True
            chk_HienKLDM.Checked = True
            chk_HienKLHS.Checked = True
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = True
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False
            TenMnuBangDangXem = "mnu_BangKLVTChiTiet"
            txt_TieuDeBang = "BẢNG TỔNG HỢP KHỐI LƯỢNG NHÂN CÔNG"
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.mnu_BangKLVTChiTiet_Click", "", Nothing)
        Finally
            ' StartUpOK is restored here as well, so an exception in the preset cannot leave it
            ' False.
            StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: only the KLVT volume column, with no detail rows and no price groups. The
    ''' sub-checkboxes of groups turned off are left as they were; GetColWidthsFromChks ignores them
    ''' while their master is off.
    ''' </summary>
    Private Sub mnu_BangKLVT_Click(sender As Object, e As EventArgs) Handles mnu_BangKLVT.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangKLVT"
            txt_TieuDeBang = "BẢNG KHỐI LƯỢNG NHÂN CÔNG"
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.mnu_BangKLVT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: the KLVT column plus both GG columns (price and amount).
    ''' </summary>
    Private Sub mnu_BangGiaGoc_Click(sender As Object, e As EventArgs) Handles mnu_BangGiaGoc.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = True
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangGiaGoc"
            txt_TieuDeBang = "BẢNG TỔNG HỢP NHÂN CÔNG THEO GIÁ GỐC"
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.mnu_BangGiaGoc_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Preset: the KLVT column plus both GTB columns. Because chk_HienGTB_GiaTB is turned on, the
    ''' coefficient column also appears if chk_HienCotHeSo is checked.
    ''' </summary>
    Private Sub mnu_BangGiaTB_Click(sender As Object, e As EventArgs) Handles mnu_BangGiaTB.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTB_TT.Checked = True
            chk_HienCLGTB.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangGiaTB"
            txt_TieuDeBang = "BẢNG TỔNG HỢP NHÂN CÔNG THEO GIÁ THÔNG BÁO"
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.mnu_BangGiaTB_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: the KLVT column, GG and GTB prices without their amount columns, and both CLGTB
    ''' columns.
    ''' </summary>
    Private Sub mnu_BangCLGiaTB_Click(sender As Object, e As EventArgs) Handles mnu_BangCLGiaTB.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = False
            chk_HienGTB.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTB_TT.Checked = False
            chk_HienCLGTB.Checked = True
            chk_HienCLGTB_CL.Checked = True
            chk_HienCLGTB_TT.Checked = True
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangCLGiaTB"
            txt_TieuDeBang = "BẢNG TỔNG HỢP NHÂN CÔNG VÀ CHÊNH LỆCH GIÁ THÔNG BÁO"
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.mnu_BangCLGiaTB_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: the KLVT column plus both GHT columns.
    ''' </summary>
    Private Sub mnu_BangGiaHT_Click(sender As Object, e As EventArgs) Handles mnu_BangGiaHT.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangGiaHT"
            txt_TieuDeBang = "BẢNG TỔNG HỢP NHÂN CÔNG THEO GIÁ HIỆN TRƯỜNG"
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset matching the property's default name: the KLVT column, GG and GHT prices without
    ''' their amount columns, and both CLGHT columns.
    ''' </summary>
    Private Sub mnu_BangCLGiaHT_Click(sender As Object, e As EventArgs) Handles mnu_BangCLGiaHT.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = False
            chk_HienCLGHT.Checked = True
            chk_HienCLGHT_CL.Checked = True
            chk_HienCLGHT_TT.Checked = True

            TenMnuBangDangXem = "mnu_BangCLGiaHT"
            txt_TieuDeBang = "BẢNG TỔNG HỢP NHÂN CÔNG VÀ CHÊNH LỆCH GIÁ"
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.mnu_BangCLGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Preset: every KL column, detail rows with all three sub-options, and the GG, GHT and CLGHT
    ''' groups with both columns each. The GTB and CLGTB groups stay off.
    ''' </summary>
    Private Sub mnu_BangDayDu_Click(sender As Object, e As EventArgs)
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = True
            chk_HienKLDM.Checked = True
            chk_HienKLHS.Checked = True
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = True
            chk_HienSTTCV.Checked = True
            chk_HienMSCV.Checked = True
            chk_HienDVCV.Checked = True
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = True
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = True
            chk_HienCLGHT_CL.Checked = True
            chk_HienCLGHT_TT.Checked = True

            ' Stored after the checkbox changes for the same reason as in the other presets: each
            ' change clears the name.
            TenMnuBangDangXem = "mnu_BangDayDu"
            txt_TieuDeBang = "BẢNG TỔNG HỢP NHÂN CÔNG"
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.mnu_BangDayDu_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub
End Class
