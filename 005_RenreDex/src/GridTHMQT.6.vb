' Controls which columns of the summary grid are shown, and redraws the grid when that changes.
' Group checkboxes and their sub-checkboxes are turned into the ColWidths array by
' GetColWidthsFromChks, and the handlers then pass that array through SheetView.SetColumns,
' InitHeaderRanges and Draw, in that order. The context-menu presets set many checkboxes at once
' while AppMain.StartUpOK is False, so the per-checkbox handlers skip their own redraws. Each
' preset then stores its menu name in TenMnuBangDangXem, sets the table title and redraws once. A
' manual checkbox or menu change clears that stored name, and the context menu then shows the
' "other" table item as chosen.
Imports EtaDuToan
Imports VeltaRa
Imports EtaDuToanOnline
Imports RenreDex.Grid
Imports SpreadsheetGear

Partial Public Class GridTHMQT
    Inherits System.Windows.Forms.UserControl

#Region "Vẽ Sheet"
    ''' <summary>
    ''' Builds the width of every optional column from the checkbox state. Each group has a master
    ''' checkbox and one or two sub-checkboxes, and a column is 0 wide unless both its master and
    ''' its own sub-checkbox are checked.
    ''' </summary>
    Private Sub GetColWidthsFromChks()
        Try
            ' When the master is off, the sub-checkboxes are ignored, so a preset can leave them
            ' in any state and the group still ends up at 0 width.
            If chk_HienKL.Checked = False Then
                ColWidths(ColIndex_KLTC) = 0
                ColWidths(ColIndex_KLDM) = 0
                ColWidths(ColIndex_KLHS) = 0
                ColWidths(ColIndex_KLVT) = 0
            Else
                ' Example: chk_HienKL on, chk_HienKLTC on and chk_HienKLDM off give
                ' ColWidths(ColIndex_KLTC) = 85 and ColWidths(ColIndex_KLDM) = 0.
                ColWidths(ColIndex_KLTC) = IIf(chk_HienKLTC.Checked, 85, 0)
                ColWidths(ColIndex_KLDM) = IIf(chk_HienKLDM.Checked, 85, 0)
                ' The KLHS column is narrower than the others, at 60 instead of 85.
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

            If chk_HienCLGTB.Checked = False Then
                ColWidths(ColIndex_CLGiaTB) = 0
                ColWidths(ColIndex_TTCLGiaTB) = 0
            Else
                ColWidths(ColIndex_CLGiaTB) = IIf(chk_HienCLGTB_CL.Checked, 85, 0)
                ColWidths(ColIndex_TTCLGiaTB) = IIf(chk_HienCLGTB_TT.Checked, 85, 0)
            End If

            If chk_HienBuGia.Checked = False Then
                ColWidths(ColIndex_BuGia) = 0
                ColWidths(ColIndex_TTBuGia) = 0
            Else
                ColWidths(ColIndex_BuGia) = IIf(chk_HienBuGia_BG.Checked, 85, 0)
                ColWidths(ColIndex_TTBuGia) = IIf(chk_HienBuGia_TT.Checked, 85, 0)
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
            ' Saves only after every group has been written, so the stored widths always come from
            ' one consistent checkbox state.
            ColWidths_Save()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GetColWidthsFromChks", "", Nothing)
        End Try
    End Sub
    Private Sub chk_AutoChangeColumnHeader_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_AutoChangeColumnHeader.CheckedChanged
        ' Before startup finishes, changes to this checkbox come from loading and are not copied
        ' back into AutoChangeColumnHeader.
        If AppMain.StartUpOK = True Then
            AutoChangeColumnHeader = chk_AutoChangeColumnHeader.Checked
        End If
    End Sub
    Private Sub Label2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseDown
        ' Stores the grab point inside Label2; MouseMove measures every drag step from this point.
        AnHienCot_MD = e.Location
    End Sub
    Private Sub Label2_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseMove
        Try
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                ' Label2 moves together with the panel, so e minus the grab point is the drag
                ' delta, and adding it to the panel's current position gives the new position.
                Dim yy As Integer = pn_ShowHideColumns.Top + e.Y - AnHienCot_MD.Y
                Dim xx As Integer = pn_ShowHideColumns.Left + e.X - AnHienCot_MD.X
                ' Keeps the panel's top edge between 0 and 20 px above the parent's bottom, so the
                ' drag bar can always be reached.
                If yy < 0 Then
                    yy = 0
                ElseIf yy > pn_ShowHideColumns.Parent.Height - 20 Then
                    yy = pn_ShowHideColumns.Parent.Height - 20
                End If
                ' Keeps at least 30 px of the panel inside the left edge. Example: width 200 and
                ' xx = -190 give xx + 200 = 10 < 30, so xx becomes -170. The left edge also stays
                ' at least 20 px inside the right edge.
                If xx + pn_ShowHideColumns.Width < 30 Then
                    xx = 30 - pn_ShowHideColumns.Width
                ElseIf xx > pn_ShowHideColumns.Parent.Width - 20 Then
                    xx = pn_ShowHideColumns.Parent.Width - 20
                End If
                pn_ShowHideColumns.Location = New Point(xx, yy)
                ' Repaints Pic_Main after each move of the panel.
                Pic_Main.Refresh()
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.Label2_MouseMove", "", Nothing)
        End Try
    End Sub
    Private Sub chk_HienKL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienKL.CheckedChanged
        ' The sub-checkbox panel follows the master checkbox before the MeLoadOK guard, so its
        ' enabled state stays correct during loading and during presets.
        pn_KL_Chks.Enabled = chk_HienKL.Checked
        ' During loading, and while a preset holds StartUpOK False, the checkbox state is changed
        ' but no layout or redraw is done here.
        If Not MeLoadOK Then Exit Sub
        If AppMain.StartUpOK = True Then
            ' A manual change means the layout no longer matches a named preset, so the stored
            ' preset name is cleared.
            TenMnuBangDangXem = ""
            ' Widths must be computed before SetColumns uses them, and header ranges are rebuilt
            ' from the new column layout before Draw.
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' These four checkboxes are also listed in chks_CheckedChanged, so both handlers run on each
    ''' of their changes.
    ''' </summary>
    Private Sub chkKLs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienKLTC.CheckedChanged, chk_HienKLDM.CheckedChanged, chk_HienKLHS.CheckedChanged, chk_HienKLVT.CheckedChanged
        If Not MeLoadOK Then Exit Sub
        If AppMain.StartUpOK = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    Private Sub chk_HienGG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGG.CheckedChanged
        pn_GG_Chks.Enabled = chk_HienGG.Checked
        If Not MeLoadOK Then Exit Sub
        If AppMain.StartUpOK = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    Private Sub chk_HienGTB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGTB.CheckedChanged
        pn_GTB_Chks.Enabled = chk_HienGTB.Checked
        If Not MeLoadOK Then Exit Sub
        If AppMain.StartUpOK = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    Private Sub chk_HienCLGTB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienCLGTB.CheckedChanged
        pn_CLGTB_Chks.Enabled = chk_HienCLGTB.Checked
        If Not MeLoadOK Then Exit Sub
        If AppMain.StartUpOK = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    Private Sub chk_HienBuGia_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienBuGia.CheckedChanged
        pn_BuGia_Chks.Enabled = chk_HienBuGia.Checked
        If Not MeLoadOK Then Exit Sub
        If AppMain.StartUpOK = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    Private Sub chk_HienGHT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGHT.CheckedChanged
        pn_GHT_Chks.Enabled = chk_HienGHT.Checked
        If Not MeLoadOK Then Exit Sub
        If AppMain.StartUpOK = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    Private Sub chk_HienCLGHT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienCLGHT.CheckedChanged
        pn_CLGHT_Chks.Enabled = chk_HienCLGHT.Checked
        If Not MeLoadOK Then Exit Sub
        If AppMain.StartUpOK = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' One handler for all sub-checkboxes. It recomputes every group's widths and does not look at
    ''' which checkbox raised the event.
    ''' </summary>
    Private Sub chks_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienCLGHT_TT.CheckedChanged, chk_HienGHT_GiaHT.CheckedChanged, chk_HienCLGTB_CL.CheckedChanged, chk_HienCLGTB_TT.CheckedChanged, chk_HienCLGHT_CL.CheckedChanged, chk_HienGHT_TT.CheckedChanged, chk_HienGTB_GiaTB.CheckedChanged, chk_HienGG_GiaGoc.CheckedChanged, chk_HienGG_TT.CheckedChanged, chk_HienGTB_TT.CheckedChanged, chk_HienKLTC.CheckedChanged, chk_HienKLDM.CheckedChanged, chk_HienKLHS.CheckedChanged, chk_HienKLVT.CheckedChanged, chk_HienBuGia_BG.CheckedChanged, chk_HienBuGia_TT.CheckedChanged
        If Not MeLoadOK Then Exit Sub
        If AppMain.StartUpOK = True Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub
    ''' <summary>
    ''' Reports the current selection to listeners. Example: a 3-row by 2-column range sends "3R x
    ''' 2C", the DataRow at the range's first row index, and the range itself.
    ''' </summary>
    Private Sub DoRangeSelectionChanged()
        Try
            ' When no range is selected, no event is raised.
            If RangeSelected Is Nothing Then Exit Sub
            ' Any exception here, such as from indexing DataRow, is swallowed and the event is not
            ' raised.
            RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", DataRow(RangeSelected.RowIndex), RangeSelected)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the column handlers, this one has no StartUpOK or MeLoadOK guard. It clears the
    ''' preset name and redraws even while a preset is running, which is why presets assign
    ''' TenMnuBangDangXem only after setting this checkbox.
    ''' </summary>
    Private Sub chk_HienCV_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienCV.CheckedChanged
        Try
            HienChiTietKL = chk_HienCV.Checked
            ' The three detail-row options only make sense when detail rows are shown, so they are
            ' enabled together with it.
            chk_HienSTTCV.Enabled = HienChiTietKL
            chk_HienMSCV.Enabled = HienChiTietKL
            chk_HienDVCV.Enabled = HienChiTietKL
            TenMnuBangDangXem = ""
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.chk_HienCV_CheckedChanged", "", Nothing)
        End Try
    End Sub
    Private Sub chk_HienMSCV_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienMSCV.CheckedChanged
        Try
            ' The flag and the cleared name are stored even before loading finishes; only the
            ' redraw waits for MeLoadOK.
            HienMSCV = chk_HienMSCV.Checked
            TenMnuBangDangXem = ""
            If Not MeLoadOK Then Exit Sub
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.chk_HienMSCV_CheckedChanged", "", Nothing)
        End Try
    End Sub
    Private Sub chk_HienSTTCV_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienSTTCV.CheckedChanged
        Try
            ' This handler redraws without a MeLoadOK check, unlike the MSCV and DVCV handlers.
            HienSTTCV = chk_HienSTTCV.Checked
            TenMnuBangDangXem = ""
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.chk_HienSTTCV_CheckedChanged", "", Nothing)
        End Try
    End Sub
    Private Sub chk_HienDVCV_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienDVCV.CheckedChanged
        Try
            HienDVCV = chk_HienDVCV.Checked
            TenMnuBangDangXem = ""
            If Not MeLoadOK Then Exit Sub
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.chk_HienDVCV_CheckedChanged", "", Nothing)
        End Try
    End Sub
#End Region
#Region "Các hàm liên quan đến bảng"
    ''' <summary>
    ''' Name of the context-menu item for the table preset in view, kept in the MyGD properties. An
    ''' empty stored value marks a custom layout.
    ''' </summary>
    Friend Property TenMnuBangDangXem() As String
        Get
            ' With no MyGD, the getter returns the default preset name and the setter does
            ' nothing.
            If AppMain.MyGD Is Nothing Then Return "mnu_BangCLGiaHT"
            Dim oo As String = BrameNix.Converts.ToStr(AppMain.MyGD.getProperties()("THM.TenMnuBangDangXem", "", True), "")
            ' When MyGD holds no name, the value falls back to the Settings_ini entry, trimmed.
            If oo = "" AndAlso AppMain.Settings_ini.ContainsKey("THM.TenMnuBangDangXem") Then
                oo = BrameNix.Converts.ToStr(AppMain.Settings_ini("THM.TenMnuBangDangXem"), "").Trim
                ' Ini values may omit the prefix. Example: "GiaHT" becomes "mnu_BangGiaHT", so it
                ' matches a menu item name.
                If oo <> "" AndAlso Not oo.StartsWith("mnu_Bang") Then
                    oo = "mnu_Bang" & oo
                End If
            End If
            ' When neither source gives a name, the default preset "mnu_BangCLGiaHT" is used.
            If oo = "" Then
                oo = "mnu_BangCLGiaHT"
            End If
            Return oo
        End Get
        Set(ByVal value As String)
            If AppMain.MyGD Is Nothing Then Exit Property
            ' Setting "" stores an empty name. The getter then returns the ini or default name,
            ' but CMS_Grid_Opening reads the raw value and treats it as a custom table.
            AppMain.MyGD.getProperties()("THM.TenMnuBangDangXem", "", True) = value
        End Set
    End Property
    ''' <summary>
    ''' Copies the checkbox state into the menu each time the menu opens, so the menu always shows
    ''' the current layout.
    ''' </summary>
    Private Sub CMS_Grid_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        Try
            mnu_HienKLChiTiet.Checked = chk_HienCV.Checked
            mnu_HienSTTCV.Enabled = chk_HienSTTCV.Enabled
            mnu_HienSTTCV.Checked = chk_HienSTTCV.Checked
            mnu_HienMSCV.Enabled = chk_HienMSCV.Enabled
            mnu_HienMSCV.Checked = chk_HienMSCV.Checked
            mnu_HienDVCV.Enabled = chk_HienDVCV.Enabled
            mnu_HienDVCV.Checked = chk_HienDVCV.Checked
            ' Reads the stored value directly instead of through TenMnuBangDangXem, so an empty
            ' value stays empty here rather than turning into the default name.
            Dim tenBang As String = BrameNix.Converts.ToStr(AppMain.MyGD.getProperties()("THM.TenMnuBangDangXem", "", True), "")
            For i As Integer = 0 To CMS_Grid.Items.Count - 1
                ' Only items whose names start with "mnu_Bang" are preset items. Exactly the one
                ' whose name equals the stored value is checked, and all others are unchecked.
                If CMS_Grid.Items(i).Name.StartsWith("mnu_Bang") Then
                    TryCast(CMS_Grid.Items(i), System.Windows.Forms.ToolStripMenuItem).Checked = CMS_Grid.Items(i).Name = tenBang
                End If
            Next
            ' An empty stored value means the layout was changed by hand, so the "other" item is
            ' checked instead.
            If tenBang = "" Then
                mnu_BangKhac.Checked = True
            End If

            ' The bù giá presets can be chosen only when machine prices are computed by
            ' TinhTheoBuGia. The full site-price preset also shows the bù giá columns, so it follows
            ' the same rule.
            mnu_BangBuGia.Enabled = AppMain.MyGD.May_CachTinhGiaMay = BrameNix.mEnums.CachTinhGiaMayEnum.TinhTheoBuGia
            ' Follows the bù giá preset's enabled state, for the reason given above.
            mnu_BangGiaHTDayDu.Enabled = mnu_BangBuGia.Enabled
            mnu_ChiHienVTCoCL.Checked = ChiHienVTCoCL
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.CMS_Grid_Opening", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_HienKLChiTiet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HienKLChiTiet.Click
        ' Setting the checkbox runs its CheckedChanged handler, which does the redraw. The menu
        ' item only passes the value on.
        chk_HienCV.Checked = mnu_HienKLChiTiet.Checked
        TenMnuBangDangXem = ""
    End Sub
    Private Sub mnu_HienSTTCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HienSTTCV.Click
        chk_HienSTTCV.Checked = mnu_HienSTTCV.Checked
        TenMnuBangDangXem = ""
    End Sub
    Private Sub mnu_HienMSCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HienMSCV.Click
        chk_HienMSCV.Checked = mnu_HienMSCV.Checked
        TenMnuBangDangXem = ""
    End Sub
    Private Sub mnu_HienDVCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HienDVCV.Click
        chk_HienDVCV.Checked = mnu_HienDVCV.Checked
        TenMnuBangDangXem = ""
    End Sub
    ''' <summary>
    ''' Both the "other" table item and the column options item open the same show/hide column
    ''' panel.
    ''' </summary>
    Private Sub mnu_TuyChonAnHienCot2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangKhac.Click, mnu_TuyChonAnHienCot.Click
        pic_AnHienCot_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Preset: all four quantity columns plus the detail rows, with every price group hidden.
    ''' </summary>
    Private Sub mnu_BangKLVTChiTiet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangKLVTChiTiet.Click
        Try
            ' StartUpOK is False while the checkboxes are set, so each guarded CheckedChanged
            ' handler skips its redraw and does not clear the preset name.
            AppMain.StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = True
            chk_HienKLDM.Checked = True
            chk_HienKLHS.Checked = True
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = True
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False
            ' Assigned after all checkbox changes, so the chk_HienCV handler, which clears the
            ' name without a guard, cannot undo it.
            TenMnuBangDangXem = "mnu_BangKLVTChiTiet"
            txt_TieuDeBang = "BẢNG TỔNG HỢP KHỐI LƯỢNG CA MÁY"
            ' The flag is turned back on before the single recompute and redraw that follow.
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.mnu_BangKLVTChiTiet_Click", "", Nothing)
        Finally
            ' Restores the flag even if an exception is thrown, so later checkbox changes are not
            ' left without redraws.
            AppMain.StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: only the KLVT quantity column, with no detail rows and no price groups. It follows
    ''' the same StartUpOK pattern as the detailed preset.
    ''' </summary>
    Private Sub mnu_BangKLVT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangKLVT.Click
        Try
            AppMain.StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False
            TenMnuBangDangXem = "mnu_BangKLVT"
            txt_TieuDeBang = "BẢNG KHỐI LƯỢNG CA MÁY"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.mnu_BangKLVT_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: the KLVT column plus the original price and its total.
    ''' </summary>
    Private Sub mnu_BangGiaGoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangGiaGoc.Click
        Try
            AppMain.StartUpOK = False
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
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False
            TenMnuBangDangXem = "mnu_BangGiaGoc"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THEO GIÁ GỐC"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.mnu_BangGiaGoc_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: the KLVT column plus the announced price and its total.
    ''' </summary>
    Private Sub mnu_BangGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangGiaTB.Click
        Try
            AppMain.StartUpOK = False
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
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False
            TenMnuBangDangXem = "mnu_BangGiaTB"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THEO GIÁ THÔNG BÁO"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.mnu_BangGiaTB_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: the KLVT column, the original price and the announced price without their totals,
    ''' and the announced-price difference with its total.
    ''' </summary>
    Private Sub mnu_BangCLGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangCLGiaTB.Click
        Try
            AppMain.StartUpOK = False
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
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False
            TenMnuBangDangXem = "mnu_BangCLGiaTB"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY VÀ CHÊNH LỆCH GIÁ THÔNG BÁO"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.mnu_BangCLGiaTB_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: the KLVT column plus the bù giá value and its total. CMS_Grid_Opening enables this
    ''' preset only for the TinhTheoBuGia machine-price method.
    ''' </summary>
    Private Sub mnu_BangBuGia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangBuGia.Click
        Try
            AppMain.StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienBuGia.Checked = True
            chk_HienBuGia_BG.Checked = True
            chk_HienBuGia_TT.Checked = True
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False
            TenMnuBangDangXem = "mnu_BangBuGia"
            txt_TieuDeBang = "BẢNG TỔNG HỢP BÙ GIÁ CA MÁY"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: the KLVT column plus the site price and its total.
    ''' </summary>
    Private Sub mnu_BangGiaHT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangGiaHT.Click
        Try
            AppMain.StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = False
            TenMnuBangDangXem = "mnu_BangGiaHT"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THEO GIÁ HIỆN TRƯỜNG"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset: the KLVT column, the original price and the bù giá value without their totals, and
    ''' the site price with its total. It uses the same title as the plain site-price preset, and
    ''' CMS_Grid_Opening enables it only for the TinhTheoBuGia method.
    ''' </summary>
    Private Sub mnu_BangGiaHTDayDu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangGiaHTDayDu.Click
        Try
            AppMain.StartUpOK = False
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
            chk_HienBuGia.Checked = True
            chk_HienBuGia_BG.Checked = True
            chk_HienBuGia_TT.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = False
            TenMnuBangDangXem = "mnu_BangGiaHTDayDu"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THEO GIÁ HIỆN TRƯỜNG"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub

#End Region
End Class
