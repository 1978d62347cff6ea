' Adds context-menu handlers to the grid control. They recalculate prices, restore norms, analyse
' mortar, swap a work row's material code and convert units on AppMain.CurentHM.TLData, and a
' helper sets up the filter menu. Most editing handlers follow one sequence: clone TLData.Data
' into a cEtaUnReDoItem as the "before" state, perform the edit, mark price differences with
' DanhDauSaiLechDG, then call _UnRedo.Store with a fresh clone as the "after" state. Selection
' comes from RangeSelected and RangeSelectedColect. After an edit, listeners are refreshed through
' RangeSelectionChanged or DoRangeSelectionChanged, and the grid is repainted with Draw where
' needed.
Imports RenreDex.Zendaria.WelroVan
Imports RenreDex.Zendaria.EtaData
Imports MiraLio.WelroVan
Imports MiraLio.EtaController
Imports MiraLio.EtaUnReDo
Imports MiraLio.EtaDataTable
Imports ElriNia
Imports SpreadsheetGear
Imports BrameNix
Imports BrameNix.mEnums
Partial Public Class GridTL
    Inherits UserControl

    ''' <summary>
    ''' These three menu items get their drop-down entries rebuilt on every opening. Each entry
    ''' holds a cVatTu in its Tag, which mnu_DoiModule_DropDownItemClicked reads back.
    ''' </summary>
    Friend WithEvents mnu_DoiMacVua As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DoiDoSut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DoiDa As System.Windows.Forms.ToolStripMenuItem

#Region "   VL tự thêm - private variable"

    'Chọn hiện tại. Trường hợp chọn nhiều row
    Public RangeSelectedColect As List(Of Range)

#End Region

#Region "   VL tự thêm - sub và function"
    ''' <summary>
    ''' Runs TraLaiDM_All over the whole table, wrapped in an undo snapshot. VL_CuocOto588_HasLoaded
    ''' is cleared first, as in the other editing handlers.
    ''' </summary>
    Private Sub mnu_TraLaiDMAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDMAll.Click
        Try
            AppMain.CurentHM.VL_CuocOto588_HasLoaded = False
            Dim NewItem As cEtaUnReDoItem = Nothing
            '
            NewItem = New cEtaUnReDoItem("", _
                                        "DataTable", "", "", _
                                        mDataTable.Clone(AppMain.CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            ' If cloning ran out of memory, the undo history is discarded and the clone is taken
            ' again, so the "before" snapshot is complete rather than partial.
            If mDataTable.OutOfMemory Then
                _UnRedo.Clear(True, True)
                NewItem = New cEtaUnReDoItem("", _
                                                "DataTable", "", "", _
                                                mDataTable.Clone(AppMain.CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            End If
            '
            If AppMain.CurentHM.TLData.TraLaiDM_All(PCVuaEnum.PhanTich, AppMain.CurentHM.GiaTBs) Then
                ' Listeners are re-sent the selected row only when a selection exists, because the
                ' event arguments are read from RangeSelected.
                If Me.RangeSelected IsNot Nothing Then RaiseEvent RangeSelectionChanged(Me.RangeSelected.Description, AppMain.CurentHM.TLData(Me.RangeSelected.RowIndex), Me.RangeSelected.RowIndex, Me.RangeSelected.ColumnIndex)
                DanhDauSaiLechDG(True)
                DA.Changed = True
            End If
            ' Runs whether or not TraLaiDM_All reported a change, so an undo step is recorded even
            ' when before and after are identical.
            _UnRedo.Store(NewItem, mDataTable.Clone(AppMain.CurentHM.TLData.Data, "GridTL"))
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_TraLaiDMAll_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Friend, so other code can also trigger the dialog. The group index and previous-work index
    ''' default to -1 and are looked up only when there is a selection.
    ''' </summary>
    Friend Sub mnu_TraLaiDGDMForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGDMForm.Click
        Try
            AppMain.CurentHM.VL_CuocOto588_HasLoaded = False
            Dim gd As Integer = -1
            Dim cvd As Integer = -1
            If Not (Me.RangeSelected Is Nothing) Then
                gd = AppMain.CurentHM.TLData.GetParentGroup(Me.RangeSelected.RowIndex)
                cvd = AppMain.CurentHM.TLData.GetPrevCVIndex(Me.RangeSelected.RowIndex)
            End If
            Dim f As New frmTraLaiDGDM()
            ' An option is enabled only for an index above zero. With no selection both stay -1,
            ' so both options are disabled; an index of 0 also disables the option.
            f.opt_TraLaiNhom.Enabled = (gd > 0)
            f.opt_TraLaiCT.Enabled = (cvd > 0)
            ' The snapshot is taken only after OK, so cancelling leaves the undo history
            ' untouched.
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim NewItem As cEtaUnReDoItem = Nothing
                '
                NewItem = New cEtaUnReDoItem("", _
                                        "DataTable", "", "", _
                                        mDataTable.Clone(AppMain.CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
                If mDataTable.OutOfMemory Then
                    _UnRedo.Clear(True, True)
                    NewItem = New cEtaUnReDoItem("", _
                                            "DataTable", "", "", _
                                            mDataTable.Clone(AppMain.CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
                End If
                '
                Me.DanhDauSaiLechDG(True, 0)
                ' Pairs the pre-dialog snapshot with the state after the differences have been
                ' marked.
                _UnRedo.Store(NewItem, mDataTable.Clone(AppMain.CurentHM.TLData.Data, "GridTL"))
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.mnu_TraLaiDGDMForm_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The menu item and the link below both delegate to TinhLaiDGCT, so the two entry points
    ''' behave identically.
    ''' </summary>
    Private Sub mnu_TinhLaiDG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TinhLaiDG.Click
        Me.TinhLaiDGCT()
    End Sub

    Private Sub lk_CalAgain_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Me.TinhLaiDGCT()
    End Sub

    ''' <summary>
    ''' Recalculates unit prices for the whole sheet or for the selected range, using the price
    ''' source and price components picked in frmTinhLaiDG. The "before" snapshot is taken ahead of
    ''' the dialog but is only stored if the user presses OK.
    ''' </summary>
    Friend Sub TinhLaiDGCT()
        Try
            AppMain.CurentHM.VL_CuocOto588_HasLoaded = False
            Dim NewItem As cEtaUnReDoItem = Nothing
            '
            NewItem = New cEtaUnReDoItem("", _
                                    "DataTable", "", "", _
                                    mDataTable.Clone(AppMain.CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            If mDataTable.OutOfMemory Then
                _UnRedo.Clear(True, True)
                NewItem = New cEtaUnReDoItem("", _
                                        "DataTable", "", "", _
                                        mDataTable.Clone(AppMain.CurentHM.TLData.Data, "GridTL"), Nothing, Nothing)
            End If
            '
            Dim f As New frmTinhLaiDG()
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Defaults to DinhMuc. If both radio options were checked, opt_GiaTB would win
                ' because it is tested first.
                Dim opt As GiaEnum = GiaEnum.DinhMuc
                If f.opt_GiaTB.Checked Then
                    opt = GiaEnum.TrungBinh
                ElseIf f.opt_GiaHT.Checked Then
                    opt = GiaEnum.HienTai
                End If
                ' pkq records success. The inner Try swallows calculation errors, so the undo step
                ' below is still stored even when the recalculation threw.
                Dim pkq As Boolean = False
                Try
                    With AppMain.CurentHM.TLData
                        If f.isTinhLaiDGAll Then
                            ' The whole-sheet path recomputes totals once with LoaiDGEnum.Tong and
                            ' row -1 after TinhLaiDG_All succeeds.
                            If .TinhLaiDG_All(AppMain.DA.CongTrinh, opt, f.chk_DGVL.Checked, f.chk_DGVLp.Checked, f.chk_DGNC.Checked, f.chk_DGM.Checked) Then
                                .TinhLaiGT(LoaiDGEnum.Tong, -1)
                                pkq = True
                            End If

                        Else
                            Dim RowIndexColect As List(Of Integer) = Nothing
                            ' The range path gets back the affected row indexes in RowIndexColect.
                            ' Each of those rows is recomputed only for the components ticked in
                            ' the dialog.
                            Dim pFlag As Boolean = .TinhLaiDG_Range(AppMain.DA.CongTrinh, RangeSelected, opt, f.chk_DGVL.Checked, f.chk_DGVLp.Checked, f.chk_DGNC.Checked, f.chk_DGM.Checked, RowIndexColect)
                            If pFlag Then
                                If RowIndexColect.Count > 0 Then
                                    ' With VL and NC ticked and rows {5, 7}, this makes four
                                    ' calls: (VL,5), (NC,5), (VL,7), (NC,7).
                                    For Each r As Integer In RowIndexColect
                                        If f.chk_DGVL.Checked Then .TinhLaiGT(LoaiDGEnum.VL, r)
                                        If f.chk_DGVLp.Checked Then .TinhLaiGT(LoaiDGEnum.VLP, r)
                                        If f.chk_DGNC.Checked Then .TinhLaiGT(LoaiDGEnum.NC, r)
                                        If f.chk_DGM.Checked Then .TinhLaiGT(LoaiDGEnum.M, r)
                                    Next
                                End If
                                pkq = True
                            End If
                        End If
                    End With
                Catch ex As Exception
                    BrameNix.mEEr.Report(ex, "", "", Nothing)
                End Try
                ' Marking, redraw, the document dirty flag and the selection refresh happen only
                ' after a successful recalculation.
                If pkq Then
                    DanhDauSaiLechDG(False, 0)
                    Me.Draw()
                    DA.Changed = True
                    Me.DoRangeSelectionChanged()
                End If
                ' Stored inside the OK branch, regardless of pkq.
                _UnRedo.Store(NewItem, mDataTable.Clone(AppMain.CurentHM.TLData.Data, "GridTL"))
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.mnu_TinhLaiDGCT_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_TinhLaiDGAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Runs the mortar analysis on the selection with flag True; the variant handler below passes
    ''' False. Neither the single-row nor the whole-table versions take an undo snapshot. Listeners
    ''' are refreshed only when the call returns True.
    ''' </summary>
    Private Sub mnu_PhanTichVua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_PhanTichVua.Click
        If AppMain.CurentHM.TLData.PhanTichVua(RangeSelected, True) Then
            Me.DoRangeSelectionChanged()
        End If
    End Sub
    ''' <summary>
    ''' Whole-table version of the analysis with flag True; listeners are refreshed only on a True
    ''' result.
    ''' </summary>
    Private Sub mnu_PhanTichVuaAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_PhanTichVuaAll.Click
        If AppMain.CurentHM.TLData.PhanTichVua_All(True) Then
            Me.DoRangeSelectionChanged()
        End If
    End Sub
    ''' <summary>
    ''' Same call as above on the selection, with flag False.
    ''' </summary>
    Private Sub mnu_VuaThuongPham_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_VuaThuongPham.Click
        If AppMain.CurentHM.TLData.PhanTichVua(RangeSelected, False) Then
            Me.DoRangeSelectionChanged()
        End If
    End Sub
    ''' <summary>
    ''' Whole-table version with flag False.
    ''' </summary>
    Private Sub mnu_VuaThuongPhamAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_VuaThuongPhamAll.Click
        If AppMain.CurentHM.TLData.PhanTichVua_All(False) Then
            Me.DoRangeSelectionChanged()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list of alternative materials for the selected row. Clearing happens after the
    ''' Enabled check, so a disabled menu keeps its previous entries. An enabled one is emptied even
    ''' when it then returns early for a missing selection or an empty list.
    ''' </summary>
    Private Sub mnu_DoiMacVua_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not Me.mnu_DoiMacVua.Enabled Then Return
            Me.mnu_DoiMacVua.DropDownItems.Clear()
            If RangeSelected Is Nothing Then Return
            If RangeSelected.RowIndex < 0 Then Return
            ' The key string passed to getVTArr decides which material list is returned. The two
            ' handlers below differ only in their menu item and key.
            Dim dsVT As List(Of cVatTu) = AppMain.CurentHM.TLData.getVTArr(RangeSelected, "macVua")
            If dsVT Is Nothing Then Return
            If dsVT.Count = 0 Then Return
            With Me.mnu_DoiMacVua.DropDownItems
                For Each vt As cVatTu In dsVT
                    ' The label is MSVT, four spaces, then TenVT. The cVatTu object itself is kept
                    ' in Tag for the click handler.
                    .Add(vt.MSVT + "    " + vt.TenVT).Tag = vt
                Next
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.mnu_DoiMacVua_DropDownOpening", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Same rebuild as mnu_DoiMacVua_DropDownOpening, using the key "doSut".
    ''' </summary>
    Private Sub mnu_DoiDoSut_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not Me.mnu_DoiDoSut.Enabled Then Return
            Me.mnu_DoiDoSut.DropDownItems.Clear()
            If RangeSelected Is Nothing Then Return
            If RangeSelected.RowIndex < 0 Then Return
            Dim dsVT As List(Of cVatTu) = AppMain.CurentHM.TLData.getVTArr(RangeSelected, "doSut")
            If dsVT Is Nothing Then Return
            If dsVT.Count = 0 Then Return
            With Me.mnu_DoiDoSut.DropDownItems
                For Each vt As cVatTu In dsVT
                    .Add(vt.MSVT + "    " + vt.TenVT).Tag = vt
                Next
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.mnu_DoiDoSut_DropDownOpening", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Same rebuild as mnu_DoiMacVua_DropDownOpening, using the key "coDa".
    ''' </summary>
    Private Sub mnu_DoiDa_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not Me.mnu_DoiDa.Enabled Then Return
            Me.mnu_DoiDa.DropDownItems.Clear()
            If RangeSelected Is Nothing Then Return
            If RangeSelected.RowIndex < 0 Then Return
            Dim dsVT As List(Of cVatTu) = AppMain.CurentHM.TLData.getVTArr(RangeSelected, "coDa")
            If dsVT Is Nothing Then Return
            If dsVT.Count = 0 Then Return
            With Me.mnu_DoiDa.DropDownItems
                For Each vt As cVatTu In dsVT
                    .Add(vt.MSVT + "    " + vt.TenVT).Tag = vt
                Next
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.mnu_DoiDa_DropDownOpening", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the clicked material code to the work row that precedes each selected row. The
    ''' result is written back as a serialized string, without an undo snapshot. Codes shorter than
    ''' two characters are ignored.
    ''' </summary>
    Private Sub mnu_DoiModule_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs)
        Try
            Dim vt As cVatTu = e.ClickedItem.Tag
            If vt Is Nothing Then Return
            Dim Ma As String = vt.MSVT
            If Ma.Length < 2 Then Return
            If Me.RangeSelected Is Nothing Then Return
            If Me.RangeSelected.RowIndex < 0 Then Return
            ' A non-empty multi-selection takes precedence: each range in it is processed, and
            ' RangeSelected is used only when the collection is empty.
            If 0 < Me.RangeSelectedColect.Count Then
                Dim drCV As DataRow
                Dim _Hp As cHPCV
                For Each r As Range In Me.RangeSelectedColect
                    ' The grid row is first mapped to its data row, whose "RowIndex" column value
                    ' is what GetPrevCV receives here.
                    drCV = AppMain.CurentHM.TLData.GetPrevCV(AppMain.CurentHM.TLData(r.RowIndex)("RowIndex"))
                    ' ChuyenMaVua returns a cHPCV for the new code. Its consumption columns are
                    ' updated, then the object is serialized with ToStrX into column 31 of the
                    ' work row.
                    _Hp = PCVuas.mPCVuas.ChuyenMaVua(drCV, Ma)
                    _Hp.UpdateColHaoPhi()
                    drCV(31) = _Hp.ToStrX()
                Next
            Else
                Dim drCV As DataRow = AppMain.CurentHM.TLData.GetPrevCV(AppMain.CurentHM.TLData(Me.RangeSelected.RowIndex)("RowIndex"))
                Dim _Hp As cHPCV = PCVuas.mPCVuas.ChuyenMaVua(drCV, Ma)
                _Hp.UpdateColHaoPhi()
                drCV(31) = _Hp.ToStrX()
            End If
            ' Only the primary selection is reported to listeners, even when several ranges were
            ' changed.
            RaiseEvent RangeSelectionChanged(Me.RangeSelected.Description, AppMain.CurentHM.TLData(Me.RangeSelected.RowIndex), Me.RangeSelected.RowIndex, Me.RangeSelected.ColumnIndex)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_LinkDonGiaTuChietTinh_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the menu's check state into the current item's setting and redraws so the grid
    ''' reflects the linked prices.
    ''' </summary>
    Private Sub mnu_LinkDonGiaTuChietTinh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LinkDonGiaTuChietTinh.Click
        Try
            AppMain.CurentHM.LinkDonGiaTuChietTinh = mnu_LinkDonGiaTuChietTinh.Checked
            Me.Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_LinkDonGiaTuChietTinh_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the adjustment coefficients chosen in frmResetHeSo and records an undo step; there is
    ''' no Try here, so exceptions reach the caller. The snapshot is taken only after OK.
    ''' </summary>
    Private Sub mnu_ResetHeSo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_ResetHeSo.Click
        Dim frm As New frmResetHeSo()
        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            'Save redo
            Dim TLData As cTLData = AppMain.CurentHM.TLData
            Dim NewItem As cEtaUnReDoItem = Nothing
            '
            NewItem = New cEtaUnReDoItem("", _
                                        "DataTable", "", "", _
                                        mDataTable.Clone(TLData.Data, "GridTL"), Nothing, Nothing)
            If mDataTable.OutOfMemory Then
                _UnRedo.Clear(True, True)
                NewItem = New cEtaUnReDoItem("", _
                                                "DataTable", "", "", _
                                                mDataTable.Clone(TLData.Data, "GridTL"), Nothing, Nothing)
            End If
            '
            TLData.ResetHeSoDieuChinh(frm.chk_HSVL.Checked, frm.chk_HSNC.Checked, frm.chk_HSM.Checked)
            ' The sheet is recalculated before marking and before the "after" clone, so the stored
            ' state includes totals based on the reset coefficients.
            TLData.CalcSheet(-1)
            DanhDauSaiLechDG(False, 0)
            _UnRedo.Store(NewItem, mDataTable.Clone(TLData.Data, "GridTL"))
            '
            TLData = Nothing
            Me.Draw()
        End If
    End Sub

    ''' <summary>
    ''' The flag is cleared after the cut, unlike the other handlers, which clear it before editing.
    ''' </summary>
    Private Sub mnu_Cut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Cut.Click
        Me.Cut()
        AppMain.CurentHM.VL_CuocOto588_HasLoaded = False
    End Sub

    ''' <summary>
    ''' Builds the unit-conversion submenu from the unit held in the menu's Tag, normalised by
    ''' trimming, removing spaces and lower-casing.
    ''' </summary>
    Private Sub mnu_DoiDonVi_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_DoiDonVi.DropDownOpening
        Try
            mnu_DoiDonVi.DropDownItems.Clear()
            Dim Donvi As String = BrameNix.Converts.ToStr(mnu_DoiDonVi.Tag, "").Trim.Replace(" ", "").ToLower
            ' With an empty unit the submenu stays empty, because the "all works" entry further
            ' down is never reached.
            If Donvi = "" Then Return
            ' Each group is wrapped in commas so the search below matches whole tokens: "m" finds
            ' ",m," in the first group and cannot match "m2".
            Dim DSS() As String = _
                {",m,10m,100m,1000m,", ",m2,10m2,100m2,1000m2,", ",m3,10m3,100m3,1000m3,", ",kg,10kg,100kg,tấn,", ",viên,10viên,100viên,1000viên,", ",v,10v,100v,1000v,"}
            Dim arrDSS As String = ""
            For i As Integer = 0 To DSS.Length - 1
                If DSS(i).Contains("," & Donvi & ",") Then
                    arrDSS = DSS(i)
                    Exit For
                End If
            Next
            ' Example: Tag " M2" becomes "m2" and matches the second group. Split gives {"", "m2",
            ' "10m2", "100m2", "1000m2", ""}, so the loop adds 10m2, 100m2 and 1000m2, skipping
            ' the current unit.
            If arrDSS <> "" Then
                Dim arrDS() As String = Split(arrDSS, ",")
                ' The first and last split elements are the empty strings from the outer commas,
                ' hence j runs from 1 to Length-2.
                If arrDS.Length > 2 Then
                    For j As Integer = 1 To arrDS.Length - 2
                        If arrDS(j).Trim.ToLower.Replace(" ", "") <> Donvi Then
                            mnu_DoiDonVi.DropDownItems.Add("Đổi sang '" & arrDS(j).Trim & "'").Tag = arrDS(j).Trim
                        End If
                    Next
                End If
            End If
            ' A separator is added only when conversion entries exist, keeping it from sitting
            ' alone above the final entry.
            If mnu_DoiDonVi.DropDownItems.Count > 0 Then
                mnu_DoiDonVi.DropDownItems.Add(New ToolStripSeparator())
            End If
            ' The Name set here is what the click handler tests to tell this entry apart from the
            ' per-unit entries.
            mnu_DoiDonVi.DropDownItems.Add("Đổi đơn vị cho toàn bộ các công tác").Name = "mnu_DoiDonViAll"

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_DoiDonVi_DropDownOpening", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the context menu before any dialog opens or the grid is recalculated.
    ''' </summary>
    Private Sub mnu_DoiDonVi_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_DoiDonVi.DropDownItemClicked
        Try
            Me.CMS_Grid.Close()

            ' Separators are recognised by type name and ignored.
            If e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") Then Return
            ' frmDoiDonVi gets a reference to this grid so it can work on it directly.
            If e.ClickedItem.Name = "mnu_DoiDonViAll" Then
                Dim FrmDonVi As New frmDoiDonVi()
                FrmDonVi._GridTL = Me
                FrmDonVi.ShowDialog(Me)
            Else
                ' Here GetPrevCV receives the grid row index itself, whereas
                ' mnu_DoiModule_DropDownItemClicked passes the data row's "RowIndex" value.
                Dim drCV As DataRow = AppMain.CurentHM.TLData.GetPrevCV(Me.RangeSelected.RowIndex)
                If drCV IsNot Nothing Then
                    ' Selects rows from the preceding work row down to the bottom of the
                    ' selection, sorted by RowIndex. Rows with an empty MSCV or one of the three
                    ' marker values are excluded.
                    Dim DSCT() As DataRow = _
                        AppMain.CurentHM.TLData.Data.Select("(MSCV<>'')AND(MSCV<>'#')AND(MSCV<>'Ñ')AND(MSCV<>'@')AND(RowIndex>=" & drCV("RowIndex") & ")AND(RowIndex<=" & Me.RangeSelected.BottomRowIndex & ")", "RowIndex")
                    If DSCT Is Nothing Then Return
                    If DSCT.Length = 0 Then Return
                    ' This Tag value is not normalised here; the comparison below strips spaces
                    ' and lower-cases both sides before comparing.
                    Dim Donvi As String = BrameNix.Converts.ToStr(mnu_DoiDonVi.Tag, "").Trim
                    Dim DVchuyen As String = BrameNix.Converts.ToStr(e.ClickedItem.Tag, "").Trim

                    Dim tText As String
                    For i As Integer = 0 To DSCT.Length - 1
                        tText = GetCellValue(DSCT(i), "DVTinh", "", False)
                        If tText <> "" Then
                            If tText.Replace(" ", "").ToLower = Donvi.Trim.Replace(" ", "").ToLower Then
                                ' Only rows whose DVTinh equals the original unit are converted to
                                ' the chosen unit; rows with other units or an empty DVTinh are
                                ' left alone.
                                AppMain.CurentHM.TLData.DoiDonViTinh(DSCT(i), DVchuyen, True, True, True, True, -1.0)
                            End If
                        End If
                    Next

                    ' After all conversions, the formulas are recomputed, the sheet is
                    ' recalculated, differences are marked and the grid is redrawn, in that order.
                    ' No undo snapshot is taken.
                    AppMain.CurentHM.TLData.TinhLaiCongThucDGKL("", False)

                    AppMain.CurentHM.TLData.CalcSheet(-1)
                    DanhDauSaiLechDG(False, 0)
                    Me.Draw()
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_DoiDonVi_DropDownItemClicked", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Shows and labels the filter commands in CMS_Ctrl_Grid for the clicked value. Each
    ''' positive/negative pair is toggled together.
    ''' </summary>
    Private Sub VisibleFilterItems(ByVal IsNumberFilter As Boolean, ByVal Value As String, _
                                   ByVal EqualsVisible As Boolean, ByVal BeginWithVisible As Boolean, _
                                   ByVal ContainsVisible As Boolean, ByVal EndWithVisible As Boolean, _
                                   ByVal NUMEqualsVisible As Boolean, ByVal NUMLessThanVisible As Boolean, _
                                   ByVal NUMGreaterThanVisible As Boolean)
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterEquals").Visible = EqualsVisible
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterNotEquals").Visible = EqualsVisible
        If EqualsVisible = True Then
            ' Labels are set only for visible items, so hidden items keep their previous text.
            ' Text filters quote the value, while the numeric ones further down append it
            ' unquoted.
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterEquals").Text = "Bằng ""{0}""".Replace("{0}", Value)
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterNotEquals").Text = "Khác ""{0}""".Replace("{0}", Value)
        End If
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterBeginWith").Visible = BeginWithVisible
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterNotBeginWith").Visible = BeginWithVisible
        If BeginWithVisible = True Then
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterBeginWith").Text = "Bắt đầu với ""{0}""".Replace("{0}", Value)
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterNotBeginWith").Text = "Không bắt đầu với ""{0}""".Replace("{0}", Value)
        End If
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterContains").Visible = ContainsVisible
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterNotContains").Visible = ContainsVisible
        If ContainsVisible = True Then
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterContains").Text = "Có chứa ""{0}""".Replace("{0}", Value)
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterNotContains").Text = "Không chứa ""{0}""".Replace("{0}", Value)
        End If
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterEndWith").Visible = EndWithVisible
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterNotEndWith").Visible = EndWithVisible
        If EndWithVisible = True Then
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterEndWith").Text = "Kết thúc với ""{0}""".Replace("{0}", Value)
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterNotEndWith").Text = "Không kết thúc với ""{0}""".Replace("{0}", Value)
        End If
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterNUMEquals").Visible = NUMEqualsVisible
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterNUMNotEquals").Visible = NUMEqualsVisible
        If NUMEqualsVisible = True Then
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterNUMEquals").Text = "Bằng " & Value
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterNUMNotEquals").Text = "Khác " & Value
        End If
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterNUMLessThan").Visible = NUMLessThanVisible
        If NUMLessThanVisible = True Then
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterNUMLessThan").Text = "Nhỏ hơn " & Value
        End If
        Me.CMS_Ctrl_Grid.Items("rmnu_FilterNUMGreaterThan").Visible = NUMGreaterThanVisible
        If NUMGreaterThanVisible = True Then
            Me.CMS_Ctrl_Grid.Items("rmnu_FilterNUMGreaterThan").Text = "Lớn hơn " & Value
        End If
        ' The submenu header switches between the number and text wording according to
        ' IsNumberFilter.
        Dim rmnu_Filter As ToolStripMenuItem = Me.CMS_Ctrl_Grid.Items("rmnu_FilterBy")
        rmnu_Filter.Text = IIf(IsNumberFilter = True, "Lọc số...", "Lọc văn bản...")
        Dim item As Object
        ' Children tagged "Number" are shown only in number mode, and all other menu items only in
        ' text mode. Separators are skipped by the type-name check and keep their visibility.
        For Each item In rmnu_Filter.DropDownItems
            If item.GetType.ToString.EndsWith("ToolStripMenuItem") Then
                item.Visible = (IsNumberFilter = True And item.Tag = "Number") Or (IsNumberFilter = False And item.Tag <> "Number")
            End If
        Next
    End Sub

#End Region

End Class
