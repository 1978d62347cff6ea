' Holds one sheet variant's grid setup, toolbar, bottom-panel check boxes, row context menu and
' undo restore, all working on the shared _Data table, the _Infos settings hash and the
' RangeSelected selection. _SetControls must run first: it hands over the host panels and menu
' that _Initialize_ToolBar and _Initialize_CMS fill, and the toolbar builder exits without
' pn_ToolBar. The toolbar check boxes read _Infos, which MakeNew creates. Choosing a rate table in
' the combo loads its file, recalculates and redraws. Row deletion stores before and after table
' snapshots in _UnRedo, which FillEtaUnReDoItem later restores.
Namespace CuocTC
    Partial Public Class cCuocTC442
        Inherits CuocOto.cCuocOtoSheet
        Implements MiraLio.Interfaces.iSoltaVex

#Region " Properties... "


#End Region

        ''' <summary>
        ''' Restores _Data from an undo item and reports whether it did. It returns True only for a
        ''' "DataTable" item whose chosen snapshot exists. It assigns the result of
        ''' mDataTable.Clone, not the item's own table.
        ''' </summary>
        Private Function FillEtaUnReDoItem(ByVal Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
            Select Case Item.Type
                Case "DataTable"
                    Dim zDataTb As DataTable
                    ' Undo takes the snapshot from before the change and redo the one after,
                    ' matching the pair that mnu_XoaDong_Click stores.
                    If IsUndo Then
                        zDataTb = Item.DataBefore
                    Else
                        zDataTb = Item.DataAfter
                    End If
                    If zDataTb IsNot Nothing Then
                        _Data = MiraLio.EtaDataTable.mDataTable.Clone(zDataTb)
                        Return True
                    End If
                ' These item types have no handling. They, and a "DataTable" item with no
                ' snapshot, leave the function without a Return, so it yields the Boolean default
                ' False.
                Case "CellChanged"
                Case "RangeChanged"
                Case "DiscreteColumnsRangeChanged"
                Case "Sheet"
                Case "RowInsert"
                Case "RowRemove"
                Case "ColumnInsert"
                Case "ColumnRemove"
                Case Else
                    Return False
            End Select
        End Function

#Region " Xu ly form... "

        Private Sub MakeNew()
            Try
                ' Five row heights and 31 column widths, where index 0 is 0. The entries of 0 give
                ' those columns zero width.
                RowHeights = New Int32() {26, 20, 28, 20, 20}
                ColWidths = New Int32() {0, 35, 70, 100, 37, 48, 43, 45, 50, 120, 45, 50, 40, 40, 50, 55, _
                                        55, 0, 0, 0, 0, 0, 0, 60, 80, 0, 0, 0, 0, 0, 0}
                GridDotPen.DashStyle = Drawing2D.DashStyle.Dot

                SheetView = New MiraLio.cSheetView
                SheetView.RowHeaderWidth = RowHeaderWidth
                SheetView.ColumnHeaderHeight = ColumnHeaderHeight
                SheetView.StartDataRow = 0

                ' If startup failed, the method leaves before columns are set, _Infos is created
                ' or MeLoadOK is set.
                If AppMain.StartUpOK = False Then Exit Sub
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                ' _Infos starts with only "CotTongCuoc". The toolbar's lookups of "AnVTKoTinhCuoc"
                ' and "CoTinhChiPhiBocDo" therefore fall back to their False defaults.
                _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Add("CotTongCuoc", "Y")
                MeLoadOK = True
            Catch ex As Exception
                ' Errors are reported and not rethrown, so MeLoadOK stays unset after a failure.
                BrameNix.mEEr.Report(ex, "MakeNew")
            End Try
        End Sub

#End Region

#Region " Xu ly toolbar "

        ''' <summary>
        ''' The handlers below are bound through Handles on these WithEvents fields, so they fire
        ''' only while the fields hold the toolbar controls.
        ''' </summary>
        Dim WithEvents cb_CachTinhCuocTC As ComboBox
        ''' <summary>
        ''' Shadows hides any base-class member with the same name, so code in this class reaches
        ''' this field instead.
        ''' </summary>
        Private Shadows WithEvents cb_DSBangCuoc As ComboBox
        Dim WithEvents cmd_ThemBangCuoc As Button
        Dim WithEvents cmd_SuaBangCuoc As Button
        Dim WithEvents cmd_TaiBangCuoc As Button
        Dim WithEvents chk_AnVTKoTinhCuoc As CheckBox
        Dim WithEvents chk_TinhCPBocDo As CheckBox

        Private Sub _Initialize_ToolBar()
            Dim zRight As Int32
            ' Needs _SetControls to have supplied the toolbar panel first.
            If pn_ToolBar Is Nothing Then Exit Sub

            With pn_ToolBar
                ' The shared builder gets the toolbar controls and the display name for this
                ' sheet's calculation method.
                mCuocTC.Initialize_Controls_Base(pn_ToolBar, _
                cb_CachTinhCuocTC, cb_DSBangCuoc, cmd_ThemBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc, mCuocTC.GetTenCachTinhCuocTC("cCuocTC442"))
            End With

            RefreshDanhMucBangCuoc()
            cmd_TaiBangCuoc.Visible = True

            'Xoa control cu
            With pn_Bottom
                ' Names are gathered first and removed afterwards, so the Controls collection is
                ' not changed while it is being enumerated.
                Dim zListName As New List(Of String)

                For Each ctl As Control In .Controls
                    ' Controls whose AccessibleDescription is "FixedControl" stay. Every other
                    ' control is cleared, so rebuilding the toolbar does not stack duplicate check
                    ' boxes.
                    If ctl.AccessibleDescription <> "FixedControl" Then
                        zListName.Add(ctl.Name)
                    End If
                Next

                For Each str As String In zListName
                    .Controls.RemoveByKey(str)
                Next
            End With

            chk_AnVTKoTinhCuoc = New CheckBox
            With chk_AnVTKoTinhCuoc
                .Name = "chk_AnVTKoTinhCuoc"
                .Text = "Ẩn vật tư không tính cước"
                ' A missing or unconvertible setting gives False.
                .Checked = BrameNix.Converts.ToBool(_Infos.Item("AnVTKoTinhCuoc", False), False)
                .Location = New Point(12, 1)
                .Visible = True
                .AutoSize = True
            End With
            pn_Bottom.Controls.Add(chk_AnVTKoTinhCuoc)

            ' The check boxes are chained left to right. The next one starts 3 pixels past this
            ' one's right edge, so a Right of 150 puts it at X = 153.
            zRight = chk_AnVTKoTinhCuoc.Right

            chk_TinhCPBocDo = New CheckBox
            With chk_TinhCPBocDo
                .Name = "chk_TinhCPBocDo"
                .Text = "Có tính chi phí bốc dỡ"
                ' The stored setting goes into CoTinhChiPhiBocDo as well as the box. The value
                ' still applies even though the box is hidden below.
                CoTinhChiPhiBocDo = BrameNix.Converts.ToBool(_Infos.Item("CoTinhChiPhiBocDo", False), False)
                .Checked = CoTinhChiPhiBocDo
                .Location = New Point(zRight + 3, 1)
                .Visible = True
                .AutoSize = True
            End With
            pn_Bottom.Controls.Add(chk_TinhCPBocDo)
            zRight = chk_TinhCPBocDo.Right


            ' As the method ends, the add, load and cost-option controls are hidden.
            cmd_ThemBangCuoc.Visible = False
            cmd_TaiBangCuoc.Visible = False
            chk_TinhCPBocDo.Visible = False
        End Sub

        ''' <summary>
        ''' Copies the host form's controls into this sheet's fields. The toolbar and context-menu
        ''' builders use these fields, so this must run before them.
        ''' </summary>
        Private Sub _SetControls(ByVal zpic_Main As PictureBox, _
                                 ByVal ztxt_Focus As TextBox, _
                                 ByVal zcb_Focus As ComboBox, _
                                 ByVal zVScrollBar1 As VScrollBar, _
                                 ByVal zHScrollBar1 As HScrollBar, _
                                 ByVal zCMS_Main As ContextMenuStrip, _
                                 ByVal zpn_ToolBar As Panel, _
                                 ByVal zpn_Bottom As Panel, _
                                 ByVal zuFormulaBar1 As MiraLio.uFormulaBar)
            Pic_Main = zpic_Main
            txt_Focus = ztxt_Focus
            cb_Focus = zcb_Focus

            VScrollBar1 = zVScrollBar1
            HScrollBar1 = zHScrollBar1
            CMS_Main = zCMS_Main
            pn_ToolBar = zpn_ToolBar
            pn_Bottom = zpn_Bottom
            uFormulaBar1 = zuFormulaBar1
        End Sub

        ''' <summary>
        ''' Forwards the method combo's change to listeners of ToolBar_Item_SelectedIndexChanged.
        ''' </summary>
        Private Sub cb_CachTinhCuocTC_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_CachTinhCuocTC.SelectedIndexChanged
            RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
        End Sub

        Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
            Try
                ' While this flag is set, code can refill the combo without loading a table.
                If Lock_cb_DSBangCuoc_SelectedIndexChanged Then Exit Sub
                Dim zTenBangCuoc,
                    zPath As String
                ' With no selection the index is -1, so Items throws. The Catch below reports it.
                zTenBangCuoc = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)

                If zTenBangCuoc = "" Then Exit Sub
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                ' The name is saved to _Infos before the file check, so the selection is recorded
                ' even when the file is missing.
                _Infos.Item("TenBangCuocTC") = zTenBangCuoc

                ' For example, the name "A" gives PathData & "CuocVC\A.CVC".
                zPath = BrameNix.ZentaLio.PathData & "CuocVC\" & zTenBangCuoc & ".CVC"
                If IO.File.Exists(zPath) = False Then Exit Sub

                ' After loading, the three Init calls adjust the table, and it is saved back to
                ' the same file so those adjustments persist.
                _BangCuoc.Load(zPath)
                InitBacHang()
                InitLoaiDuong()
                InitHinhThucVC()
                _BangCuoc.Save(zPath)

                ' For table files whose path contains this text, the total-rate cell of DataRow(4)
                ' is zeroed before CalcAll runs.
                If zPath.Contains("CaoBang_QD01_") Then
                    Dim R As DataRow
                    R = DataRow(4)
                    If R IsNot Nothing Then
                        R.Item(ColIndex_TongCuoc) = 0
                    End If
                End If

                CalcAll()
                ' Draw is called with Nothing for the Graphics here and in the menu handlers
                ' below.
                Dim zG As Graphics = Nothing
                Draw(zG)

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocTC.cb_DSBangCuoc_SelectedIndexChanged")
            End Try
        End Sub

        Private Sub cmd_ThemBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_ThemBangCuoc.Click

        End Sub

        Private Sub cmd_SuaBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_SuaBangCuoc.Click

        End Sub

#End Region

#Region " Xu ly Menu phai... "

        Dim WithEvents mnu_CopyCungDuong As ToolStripMenuItem
        Dim WithEvents mnu_NoiSuyGiaCuoc As ToolStripMenuItem

        ''' <summary>
        ''' Tao ToolStripItem
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub _Initialize_CMS()
            Dim zBlock As ToolStripSeparator
            Dim zMnu As ToolStripMenuItem
            Try
                ' The shared base items are added first and these are appended after them. Each
                ' Name set here is what CMS_Main_ItemClicked matches on after lowercasing.
                mCuocTC.Initialize_CMS_Base(CMS_Main)

                With CMS_Main
                    'Row
                    zMnu = New ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16)
                    zMnu.Name = "mnu_RowAdd"
                    zMnu.ShortcutKeyDisplayString = "Ins"
                    .Items.Add(zMnu)

                    zMnu = New ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16)
                    zMnu.Name = "mnu_RowRemove"
                    zMnu.ShortcutKeyDisplayString = "F8"
                    .Items.Add(zMnu)

                    zBlock = New ToolStripSeparator
                    .Items.Add(zBlock)

                    mnu_CopyCungDuong = New ToolStripMenuItem("Sao chép cung đường của...")
                    With mnu_CopyCungDuong
                        .Name = "mnu_CopyCungDuong"

                        Dim z As New ToolStripMenuItem("AAAAAAAAAAAA")
                        .DropDownItems.Add(z)

                        z = New ToolStripMenuItem("BBBBBBBBBBBBB")
                        .DropDownItems.Add(z)
                    End With

                    .Items.Add(mnu_CopyCungDuong)

                    zBlock = New ToolStripSeparator
                    .Items.Add(zBlock)

                    zMnu = New ToolStripMenuItem("Ẩn dòng")
                    zMnu.Name = "mnu_RowHide"
                    .Items.Add(zMnu)

                    zMnu = New ToolStripMenuItem("Hiện dòng ẩn")
                    zMnu.Name = "mnu_RowUnHide"
                    .Items.Add(zMnu)

                    zBlock = New ToolStripSeparator
                    .Items.Add(zBlock)

                    mnu_NoiSuyGiaCuoc = New ToolStripMenuItem("Lấy giá cước theo phương pháp nội suy")
                    With mnu_NoiSuyGiaCuoc
                        .Name = "mnu_NoiSuyGiaCuoc"
                        ' Its check state starts true only when PPNoiSuy is TuyenTinh, and clicks
                        ' toggle it.
                        .CheckOnClick = True
                        .Checked = PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                    End With
                    .Items.Add(mnu_NoiSuyGiaCuoc)

                    zBlock = New ToolStripSeparator
                    .Items.Add(zBlock)

                    zMnu = New ToolStripMenuItem("Phân tích lại toàn bộ bảng cước")
                    zMnu.Name = "mnu_ReFillData"
                    .Items.Add(zMnu)

                End With

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "_Initialize_CMS")
            End Try
        End Sub

        Private Sub CMS_Main_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
            ' Separators are skipped by type name before the cast, since they are not
            ' ToolStripMenuItem.
            If e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") Then Exit Sub
            Dim zMnu As ToolStripMenuItem = e.ClickedItem
            ' Items that only open a submenu, such as the copy-route entry, do nothing here.
            If zMnu.HasDropDownItems Then Exit Sub
            ' The menu is closed before the action runs, so any confirmation dialog appears
            ' without it.
            CMS_Main.Close()
            ' Names not listed here, including mnu_NoiSuyGiaCuoc, get no action in this handler.
            Select Case zMnu.Name.ToLower
                Case "mnu_cut" : mnu_Cut_Click(sender, e)
                Case "mnu_copy" : mnu_Copy_Click(sender, e)
                Case "mnu_paste" : mnu_Paste_Click(sender, e)
                Case "mnu_rowadd" : mnu_ChenDong_Click(sender, e)
                Case "mnu_rowremove" : mnu_XoaDong_Click(sender, e)
                Case "mnu_rowhide" : mnu_AnDong_Click(sender, e)
                Case "mnu_rowunhide" : mnu_HienDong_Click(sender, e)
                Case "mnu_refilldata"
                    ' Confirming clears the data and rebuilds the sheet, discarding the user's
                    ' edits to the table.
                    If MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf & _
                        "Bạn có chắc chắn muốn phân tích lại hay không?", _
                        MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, _
                        "Chú ý") = MsgBoxResult.Yes Then
                        DataClear()
                        RefreshMe()
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' After a cut the grid is redrawn. Copy and paste below do not redraw here.
        ''' </summary>
        Private Sub mnu_Cut_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Cut()
            Dim zG As Graphics = Nothing
            Draw(zG)
        End Sub

        Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Copy()
        End Sub

        Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Paste()
        End Sub

        Private Sub mnu_ChenDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Needs a selection. The new row goes at the selected row's index.
            If RangeSelected Is Nothing Then Exit Sub
            ThemDongCuoc(RangeSelected.RowIndex, True)
        End Sub

        Private Sub mnu_XoaDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim zMsg As String
                If RangeSelected Is Nothing Then Exit Sub
                zMsg = ""
                ' Adds a plural word to the prompt when more than one row is selected.
                If RangeSelected.RowCount > 1 Then zMsg = "những "
                If MsgBox("Bạn có chắc chắn muốn xóa " & zMsg & "dòng được chọn?  ", MsgBoxStyle.YesNo _
                          Or MsgBoxStyle.Question, "Dự toán Eta") = MsgBoxResult.Yes Then
                    Dim zItem As MiraLio.EtaUnReDo.cEtaUnReDoItem
                    ' A snapshot taken before removal becomes the item's before-state. It is
                    ' stored with the after-state snapshot once the rows are gone, so undo and
                    ' redo can each restore a whole table.
                    zItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                    RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)
                    ' After the deletion the selection shrinks to a single row.
                    RangeSelected.RowCount = 1
                    RefreshScrollMap()
                    Dim zGridData = AppMain.CurentHM.GridData_CuocTC(True)
                    Dim zG As Graphics = Nothing
                    Draw(zG)
                    _UnRedo.Store(zItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))

                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click")
            End Try
        End Sub

        Private Sub mnu_AnDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                If RangeSelected Is Nothing Then Exit Sub
                ' The end index is inclusive, so RowIndex 3 with RowCount 2 hides rows 3 and 4.
                ' The scroll map is refreshed afterwards to match the visible rows.
                ShowHideRows(RangeSelected.RowIndex, RangeSelected.RowIndex + RangeSelected.RowCount - 1, True)
                RefreshScrollMap()

                Dim zG As Graphics = Nothing
                Draw(zG)
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.mnu_AnDong_Click")
            End Try
        End Sub

#End Region


    End Class
End Namespace
