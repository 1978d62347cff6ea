' Turns groups of checkboxes into column widths for a sheet-style grid, lays the columns out again
' and redraws. Each group has a master checkbox and sub-checkboxes. The master checkbox can force
' the whole group to width 0, and it also enables or disables its sub-panel. Context-menu items
' act as presets: each sets many checkboxes at once while StartUpOK is False, then rebuilds the
' grid once. The preset's name is stored in CurentHM's properties through TenMnuBangDangXem, and
' an empty name marks a custom layout. The options panel can be dragged by its label, and a
' range-selection event reports the selection size.
Imports BrameNix
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports SpreadsheetGear

Partial Public Class GridTHM
    Inherits UserControl

#Region "Show Hide Column"
    ''' <summary>
    ''' Sets the width of each group's columns from the checkboxes. A cleared master checkbox zeroes
    ''' the whole group whatever its sub-checkboxes say; otherwise each column gets 85 px (60 px for
    ''' ColIndex_KLHS) if its sub-checkbox is checked, else 0. For example, the mnu_BangCLGiaTB
    ''' preset gives ColIndex_GiaGoc 85 and ColIndex_TTGiaGoc 0, GiaTB 85 and TTGiaTB 0, both CLGTB
    ''' columns 85, and 0 to the BuGia, GHT and CLGHT columns. Only ColWidths is changed here, so
    ''' callers must still call SheetView.SetColumns, InitHeaderRanges and Draw.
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

            ' Persists the new widths only after every group has been updated, so a partial set is
            ' never saved unless an exception stops the method first.
            ColWidths_Save()
        Catch ex As Exception
            ' Errors are reported rather than rethrown, so a failure leaves ColWidths partly
            ' updated and the callers go on to lay out and draw with it.
            mEEr.Report(ex, "GridTHM.GetColWidthsFromChks", "", Nothing)
        End Try
    End Sub

    Private Sub chk_AutoChangeColumnHeader_CheckedChanged(sender As Object, e As EventArgs)
        ' Ignores changes made while the control is starting up or while a preset is setting
        ' checkboxes in bulk.
        If StartUpOK = False Then Exit Sub
        AutoChangeColumnHeader = chk_AutoChangeColumnHeader.Checked
    End Sub

    Private Sub Label2_MouseDown(sender As Object, e As MouseEventArgs)
        ' Records where in the label the mouse was pressed, so the move handler can drag the panel
        ' by that same grab point.
        AnHienCot_MD = e.Location
    End Sub

    Private Sub Label2_MouseMove(sender As Object, e As MouseEventArgs)
        Try
            If e.Button <> MouseButtons.Left Then Exit Sub
            ' e is in label coordinates and the label moves with the panel, so the difference from
            ' the grab point is the distance the panel must move.
            Dim newTop As Integer = pn_ShowHideColumns.Top + e.Y - AnHienCot_MD.Y
            Dim newLeft As Integer = pn_ShowHideColumns.Left + e.X - AnHienCot_MD.X

            ' Keeps the panel's top between 0 and 20 px above the parent's bottom edge, so its
            ' title strip can always be reached.
            If newTop < 0 Then
                newTop = 0
            ElseIf newTop > pn_ShowHideColumns.Parent.Height - 20 Then
                newTop = pn_ShowHideColumns.Parent.Height - 20
            End If

            ' Keeps at least 30 px of the panel to the right of the parent's left edge. For
            ' example, a 200 px wide panel dragged to newLeft = -190 ends at -170, so its right
            ' edge sits at 30.
            If newLeft + pn_ShowHideColumns.Width < 30 Then
                newLeft = 30 - pn_ShowHideColumns.Width
            ElseIf newLeft > pn_ShowHideColumns.Parent.Width - 20 Then
                newLeft = pn_ShowHideColumns.Parent.Width - 20
            End If

            pn_ShowHideColumns.Location = New Point(newLeft, newTop)
            ' Repaints the main picture so that no trace of the panel is left behind at its old
            ' position.
            Me.Pic_Main.Refresh()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.Label2_MouseMove", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienKL_CheckedChanged(sender As Object, e As EventArgs)
        ' Runs before the StartUpOK guard, so the sub-panel's enabled state follows the master
        ' checkbox even while a preset is applying changes.
        pn_KL_Chks.Enabled = chk_HienKL.Checked
        If StartUpOK = False Then Exit Sub
        ' A manual column change means the grid no longer matches a named preset; clearing the
        ' name makes the context menu tick mnu_BangKhac instead.
        TenMnuBangDangXem = ""
        ' The rebuild order is the same in every handler here: widths from checkboxes, column
        ' layout, header ranges, then redraw.
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    ''' <summary>
    ''' Shared handler for the sub-checkboxes of the KL group; it does the same rebuild as the
    ''' master handlers but changes no panel state.
    ''' </summary>
    Private Sub chkKLs_CheckedChanged(sender As Object, e As EventArgs)
        If StartUpOK = False Then Exit Sub
        TenMnuBangDangXem = ""
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    Private Sub chk_HienGG_CheckedChanged(sender As Object, e As EventArgs)
        pn_GG_Chks.Enabled = chk_HienGG.Checked
        If StartUpOK = False Then Exit Sub
        TenMnuBangDangXem = ""
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    Private Sub chk_HienGTB_CheckedChanged(sender As Object, e As EventArgs)
        pn_GTB_Chks.Enabled = chk_HienGTB.Checked
        If StartUpOK = False Then Exit Sub
        TenMnuBangDangXem = ""
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    Private Sub chk_HienCLGTB_CheckedChanged(sender As Object, e As EventArgs)
        pn_CLGTB_Chks.Enabled = chk_HienCLGTB.Checked
        If StartUpOK = False Then Exit Sub
        TenMnuBangDangXem = ""
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    Private Sub chk_HienBuGia_CheckedChanged(sender As Object, e As EventArgs)
        pn_BuGia_Chks.Enabled = chk_HienBuGia.Checked
        If StartUpOK = False Then Exit Sub
        TenMnuBangDangXem = ""
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    Private Sub chk_HienGHT_CheckedChanged(sender As Object, e As EventArgs)
        pn_GHT_Chks.Enabled = chk_HienGHT.Checked
        If StartUpOK = False Then Exit Sub
        TenMnuBangDangXem = ""
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    ''' <summary>
    ''' Unlike the other master handlers in this region, this one is wired with a Handles clause.
    ''' </summary>
    Private Sub chk_HienCLGHT_CheckedChanged(sender As Object, e As EventArgs) Handles chk_HienCLGHT.CheckedChanged
        pn_CLGHT_Chks.Enabled = chk_HienCLGHT.Checked
        If StartUpOK = False Then Exit Sub
        TenMnuBangDangXem = ""
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        Me.InitHeaderRanges()
        Me.Draw()
    End Sub

    ''' <summary>
    ''' One handler for all the price-related sub-checkboxes; any of them toggling triggers a full
    ''' rebuild of widths, layout and headers.
    ''' </summary>
    Private Sub chks_CheckedChanged(sender As Object, e As EventArgs) _
        Handles chk_HienCLGHT_TT.CheckedChanged, chk_HienGHT_GiaHT.CheckedChanged,
        chk_HienCLGTB_CL.CheckedChanged, chk_HienCLGTB_TT.CheckedChanged, chk_HienCLGHT_CL.CheckedChanged,
        chk_HienGHT_TT.CheckedChanged, chk_HienGTB_GiaTB.CheckedChanged, chk_HienGG_GiaGoc.CheckedChanged,
        chk_HienGG_TT.CheckedChanged, chk_HienGTB_TT.CheckedChanged
        If StartUpOK = False Then Exit Sub
        TenMnuBangDangXem = ""
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub
#End Region
#Region "     ..Range Selection Changed .."
    Private Sub DoRangeSelectionChanged()
        Try
            ' Raises text such as "3R x 2C" for a three-row, two-column selection, together with
            ' the data row of the selection's first row. Any exception is swallowed, so listeners
            ' may simply get no event.
            If RangeSelected IsNot Nothing Then
                RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C",
                                                get_DataRow(RangeSelected.RowIndex), Nothing)
            End If
        Catch : End Try
    End Sub
#End Region
#Region "Bang du toan kinh phi"

    'Event Handlers
    Private Sub chk_HienCV_CheckedChanged(sender As Object, e As EventArgs) Handles chk_HienCV.CheckedChanged
        ' This handler has no StartUpOK guard. When a preset changes chk_HienCV it redraws and
        ' clears the stored preset name right away, which is why each preset sets
        ' TenMnuBangDangXem after its checkboxes.
        Try
            HienChiTietKL = chk_HienCV.Checked
            ' The three detail checkboxes only make sense when detail rows are shown, so they
            ' follow chk_HienCV.
            chk_HienSTTCV.Enabled = HienChiTietKL
            chk_HienMSCV.Enabled = HienChiTietKL
            chk_HienDVCV.Enabled = HienChiTietKL
            TenMnuBangDangXem = ""
            ' Only Draw is called because these options change row content, not ColWidths; columns
            ' are not laid out again.
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.chk_HienCV_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienMSCV_CheckedChanged(sender As Object, e As EventArgs) Handles chk_HienMSCV.CheckedChanged
        Try
            HienMSCV = chk_HienMSCV.Checked
            TenMnuBangDangXem = ""
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.chk_HienMSCV_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienSTTCV_CheckedChanged(sender As Object, e As EventArgs) Handles chk_HienSTTCV.CheckedChanged
        Try
            HienSTTCV = chk_HienSTTCV.Checked
            TenMnuBangDangXem = ""
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.chk_HienSTTCV_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienDVCV_CheckedChanged(sender As Object, e As EventArgs) Handles chk_HienDVCV.CheckedChanged
        Try
            HienDVCV = chk_HienDVCV.Checked
            TenMnuBangDangXem = ""
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.chk_HienDVCV_CheckedChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Name of the preset menu item the current layout came from. It is stored per CurentHM under
    ''' "THM.TenMnuBangDangXem".
    ''' </summary>
    Friend Property TenMnuBangDangXem() As String
        Get
            ' With no current item there is nowhere to read from, so the default preset name is
            ' returned.
            If CurentHM Is Nothing Then Return "mnu_BangCLGiaHT"
            Dim x As String = Converts.ToStr(CurentHM.getProperties.Item("THM.TenMnuBangDangXem", , True))
            ' An empty stored value falls back to Settings_ini. A bare suffix gets the prefix
            ' added, so "GiaHT" becomes "mnu_BangGiaHT", while "mnu_BangGiaTB" is kept as it is.
            If x = "" AndAlso Settings_ini.ContainsKey("THM.TenMnuBangDangXem") Then
                x = Converts.ToStr(Settings_ini("THM.TenMnuBangDangXem")).Trim
                If x <> "" AndAlso x.StartsWith("mnu_Bang") = False Then x = "mnu_Bang" & x
            End If
            ' If both sources are empty, the default is "mnu_BangCLGiaHT". So the getter never
            ' returns an empty string, even just after a handler stored one.
            If x = "" Then x = "mnu_BangCLGiaHT"
            Return x
        End Get
        Set(value As String)
            ' Without a current item the value is dropped, so the getter's defaults apply
            ' afterwards.
            If CurentHM Is Nothing Then Exit Property
            CurentHM.getProperties.Item("THM.TenMnuBangDangXem", , True) = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the checkbox states into the menu each time it opens, so the menu never keeps a stale
    ''' state from an earlier opening.
    ''' </summary>
    Private Sub CMS_Grid_Opening(sender As Object, e As CancelEventArgs) Handles CMS_Grid.Opening
        Try
            mnu_HienKLChiTiet.Checked = chk_HienCV.Checked

            mnu_HienSTTCV.Enabled = chk_HienSTTCV.Enabled
            mnu_HienSTTCV.Checked = chk_HienSTTCV.Checked

            mnu_HienMSCV.Enabled = chk_HienMSCV.Enabled
            mnu_HienMSCV.Checked = chk_HienMSCV.Checked

            mnu_HienDVCV.Enabled = chk_HienDVCV.Enabled
            mnu_HienDVCV.Checked = chk_HienDVCV.Checked

            ' Reads the raw stored name, not the TenMnuBangDangXem getter, so an empty value is
            ' seen as empty and not replaced by a default.
            Dim tenBang As String = If(CurentHM Is Nothing, "", Converts.ToStr(CurentHM.getProperties.Item("THM.TenMnuBangDangXem", , True)))
            For i As Integer = 0 To CMS_Grid.Items.Count - 1
                ' Ticks only the mnu_Bang item whose name matches exactly. mnu_BangKhac is also
                ' unticked here, because no stored name equals it.
                If CMS_Grid.Items.Item(i).Name.StartsWith("mnu_Bang") Then
                    TryCast(CMS_Grid.Items.Item(i), ToolStripMenuItem).Checked = CMS_Grid.Items.Item(i).Name = tenBang
                End If
            Next
            ' An empty stored name means the layout was changed by hand, so the "other" item is
            ' ticked instead.
            If tenBang = "" Then mnu_BangKhac.Checked = True

            ' The two presets that show the BuGia columns are offered only when the current item's
            ' May_CachTinhGiaMay is Mot_Don_gia.
            mnu_BangBuGia.Enabled = CurentHM IsNot Nothing AndAlso CurentHM.May_CachTinhGiaMay = mEnums.CachTinhGiaMayEnum.Mot_Don_gia
            mnu_BangGiaHTDayDu.Enabled = mnu_BangBuGia.Enabled
            mnu_ChiHienVTCoCL.Checked = ChiHienVTCoCL

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.CMS_Grid_Opening", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_HienKLChiTiet_Click(sender As Object, e As EventArgs) Handles mnu_HienKLChiTiet.Click
        ' Setting Checked raises the checkbox's CheckedChanged only if the value changes, and that
        ' handler redraws.
        chk_HienCV.Checked = mnu_HienKLChiTiet.Checked
        ' Clears the name even if the click left the checkbox unchanged.
        TenMnuBangDangXem = ""
    End Sub

    Private Sub mnu_HienSTTCV_Click(sender As Object, e As EventArgs) Handles mnu_HienSTTCV.Click
        chk_HienSTTCV.Checked = mnu_HienSTTCV.Checked
        TenMnuBangDangXem = ""
    End Sub

    Private Sub mnu_HienMSCV_Click(sender As Object, e As EventArgs) Handles mnu_HienMSCV.Click
        chk_HienMSCV.Checked = mnu_HienMSCV.Checked
        TenMnuBangDangXem = ""
    End Sub

    Private Sub mnu_HienDVCV_Click(sender As Object, e As EventArgs) Handles mnu_HienDVCV.Click
        chk_HienDVCV.Checked = mnu_HienDVCV.Checked
        TenMnuBangDangXem = ""
    End Sub

    Private Sub mnu_TuyChonAnHienCot2_Click(sender As Object, e As EventArgs) Handles mnu_TuyChonAnHienCot.Click, mnu_BangKhac.Click
        ' Both menu items open the column-options panel by calling its click handler with no
        ' sender or args.
        pic_AnHienCot_Click(Nothing, Nothing)
    End Sub

    Private Sub mnu_BangKLVTChiTiet_Click(sender As Object, e As EventArgs) Handles mnu_BangKLVTChiTiet.Click
        Try
            ' Turns off the checkbox handlers' rebuild, so the many Checked assignments below
            ' cause one rebuild at the end instead of one per checkbox.
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = True
            chk_HienKLDM.Checked = True
            chk_HienKLHS.Checked = True
            chk_HienKLVT.Checked = True
            ' chk_HienCV's handler is not guarded by StartUpOK, so this line can trigger a redraw
            ' in the middle of the batch.
            chk_HienCV.Checked = True

            ' Only the master checkboxes are cleared. Their sub-checkboxes keep their old values,
            ' but GetColWidthsFromChks zeroes those columns anyway.
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            ' Set after the checkboxes so that the chk_HienCV handler, which clears the name,
            ' cannot undo it.
            TenMnuBangDangXem = "mnu_BangKLVTChiTiet"
            txt_TieuDeBang = "BẢNG TỔNG HỢP KHỐI LƯỢNG CA MÁY"

            ' Must be True before the rebuild. It is set again in Finally so an exception cannot
            ' leave every checkbox handler disabled.
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangKLVTChiTiet_Click", "", Nothing)
        Finally
            ' Forces True whatever the value was before entry.
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangKLVT_Click(sender As Object, e As EventArgs) Handles mnu_BangKLVT.Click
        Try
            StartUpOK = False

            chk_HienKL.Checked = True
            ' This preset keeps only ColIndex_KLVT among the KL columns, at 85 px; the other KL
            ' columns and all price groups get width 0.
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

            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangKLVT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangGiaGoc_Click(sender As Object, e As EventArgs) Handles mnu_BangGiaGoc.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False

            ' Both GiaGoc columns are shown, at 85 px each, next to ColIndex_KLVT.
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

            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangGiaGoc_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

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
            ' Same as the GiaGoc preset, but using the GTB group and both of its columns.
            chk_HienGTB.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTB_TT.Checked = True
            chk_HienCLGTB.Checked = False
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangGiaTB"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THEO GIÁ THÔNG BÁO"

            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangGiaTB_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangCLGiaTB_Click(sender As Object, e As EventArgs) Handles mnu_BangCLGiaTB.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False

            ' Shows the unit-price column of the GG and GTB groups but not their TT columns, plus
            ' both CLGTB columns. That gives five visible price-related columns plus
            ' ColIndex_KLVT.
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

            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangCLGiaTB_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Preset for the BuGia group. It has no Handles clause here, and the context menu enables it
    ''' only under the same pricing condition as mnu_BangGiaHTDayDu.
    ''' </summary>
    Private Sub mnu_BangBuGia_Click(sender As Object, e As EventArgs)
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
            chk_HienBuGia.Checked = True
            chk_HienBuGia_BG.Checked = True
            chk_HienBuGia_TT.Checked = True
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangBuGia"
            txt_TieuDeBang = "BẢNG TỔNG HỢP BÙ GIÁ CA MÁY"

            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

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
            chk_HienBuGia.Checked = False
            ' Shows both GHT columns and hides every other price group.
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangGiaHT"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THEO GIÁ HIỆN TRƯỜNG"

            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Combines the GiaGoc, BuGia and GiaHT unit-price columns with only the TTGiaHT total. It uses
    ''' the same title text as mnu_BangGiaHT but stores its own preset name, so the context menu can
    ''' tell the two apart.
    ''' </summary>
    Private Sub mnu_BangGiaHTDayDu_Click(sender As Object, e As EventArgs)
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
            chk_HienBuGia.Checked = True
            chk_HienBuGia_BG.Checked = True
            chk_HienBuGia_TT.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangGiaHTDayDu"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THEO GIÁ HIỆN TRƯỜNG"

            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub
#End Region
End Class
