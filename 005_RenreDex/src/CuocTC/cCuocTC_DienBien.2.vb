' Part of a grid sheet class that restores whole-table undo snapshots, lays out the sheet, builds
' toolbar, bottom-panel and context-menu controls, and handles row commands. _SetControls must run
' first, because the toolbar and context-menu setup read the panels and CMS_Main it stores. The
' members share state: _Data (the grid table), _Infos (key/value settings), _BangCuoc,
' RangeSelected and _UnRedo. Row deletion saves before and after clones of _Data as a "DataTable"
' undo item, and FillEtaUnReDoItem later puts one of those clones back into _Data.
Imports MiraLio.EtaData
Imports BrameNix


Namespace CuocTC
    Partial Public Class cCuocTC_DienBien
        Inherits cCuocTCSheet
        Implements MiraLio.Interfaces.iSoltaVex

        ''' <summary>
        ''' Only a "DataTable" item with a non-null snapshot changes state. It takes DataBefore for
        ''' undo or DataAfter for redo and sets _Data to mDataTable.Clone of it, then returns True.
        ''' A null snapshot and every other type listed or not fall through to return False.
        ''' </summary>
        Private Function FillEtaUnReDoItem(ByVal Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
            Select Case Item.Type
                Case "DataTable"
                    Dim TempDataTable As DataTable
                    If IsUndo Then
                        TempDataTable = Item.DataBefore
                    Else
                        TempDataTable = Item.DataAfter
                    End If
                    If TempDataTable IsNot Nothing Then
                        _Data = MiraLio.EtaDataTable.mDataTable.Clone(TempDataTable)
                        Return True
                    End If
                ' These item types are matched but nothing is restored for them, so the caller
                ' gets False.
                Case "CellChanged"
                Case "RangeChanged"
                Case "DiscreteColumnsRangeChanged"
                Case "Sheet"
                Case "RowInsert"
                Case "RowRemove"
                Case "ColumnInsert"
                Case "ColumnRemove"
                Case Else
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Sets five row heights and 25 column widths. The first column and the last six are
        ''' zero-width.
        ''' </summary>
        Private Sub MakeNew()
            Try
                With Me
                    .RowHeights = New Integer() {26, 20, 28, 20, 20}
                    .ColWidths = New Integer() {0, 35, 55, 100, 37, 130, 43, 48, 50, 138, 42, 128, 42, 40, 50, 55, 55, 65, 65, 0, 0, 0, 0, 0, 0}

                    .GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
                    .SheetView = New MiraLio.cSheetView
                    .SheetView.RowHeaderWidth = .RowHeaderWidth
                    .SheetView.ColumnHeaderHeight = .ColumnHeaderHeight
                    .SheetView.StartDataRow = 0

                    ' If startup failed, the method stops here. Columns are then not set, _Infos
                    ' is not rebuilt and MeLoadOK stays unset.
                    If AppMain.StartUpOK = False Then Exit Sub

                    .SheetView.SetColumns(.ColWidths, .RowHeaderWidth, .StartColumn)

                    ' A new StringHash replaces any earlier _Infos, so earlier keys are dropped
                    ' and only "CotTongCuoc" = "S" is present.
                    ._Infos = New MiraLio.EtaData.StringHash("")
                    ._Infos.Add("CotTongCuoc", "S")
                    MeLoadOK = True
                End With
            Catch ex As Exception
                ' Errors are reported and swallowed, so a failed setup leaves MeLoadOK unset
                ' rather than throwing.
                Call BrameNix.mEEr.Report(ex, "MakeNew", "")
            End Try
        End Sub

        Private WithEvents cb_CachTinhCuoc As ComboBox
        Private WithEvents cb_DSBangCuoc As ComboBox
        Private WithEvents cmd_ThemBangCuoc As Button
        Private WithEvents cmd_SuaBangCuoc As Button
        Private WithEvents cmd_TaiBangCuoc As Button
        Private WithEvents chk_AnVTKoTinhCuoc As CheckBox
        Private WithEvents chk_TinhCPBocDo As CheckBox
        ''' <summary>
        ''' Needs pn_ToolBar from _SetControls, and exits silently without it. It rebuilds pn_Bottom
        ''' on each call.
        ''' </summary>
        Private Sub _Initialize_ToolBar()
            If pn_ToolBar Is Nothing Then Exit Sub
            With Me
                Call mCuocTC.Initialize_Controls_Base(pn_ToolBar, .cb_CachTinhCuoc, .cb_DSBangCuoc, .cmd_ThemBangCuoc, Me.cmd_SuaBangCuoc, Me.cmd_TaiBangCuoc, mCuocTC.GetTenCachTinhCuocTC("cCuocTC_DienBien"))

                Call .RefreshDanhMucBangCuoc()
                Me.cmd_SuaBangCuoc.Visible = True
                Me.cmd_TaiBangCuoc.Visible = True

                ' Removes every bottom-panel control except those whose AccessibleDescription is
                ' "FixedControl", then adds fresh checkboxes.
                Dim pnBottom = Me.pn_Bottom
                With pnBottom
                    ' Names are gathered first and removed in a second loop, because removing from
                    ' .Controls inside its own For Each would change the collection during
                    ' enumeration.
                    Dim lsControlsName As New List(Of String)
                    For Each ctl As Control In .Controls
                        If ctl.AccessibleDescription <> "FixedControl" Then
                            lsControlsName.Add(ctl.Name)
                        End If
                    Next

                    For Each ctlName As String In lsControlsName
                        ' Lookup and RemoveByKey both act on the first control with that name.
                        ' Each removed control is disposed.
                        Dim ctlRemoved As Control = .Controls(ctlName)
                        .Controls.RemoveByKey(ctlName)
                        If ctlRemoved IsNot Nothing Then ctlRemoved.Dispose()
                    Next

                    Me.chk_AnVTKoTinhCuoc = New CheckBox
                    With Me.chk_AnVTKoTinhCuoc
                        .Name = "chk_AnVTKoTinhCuoc"
                        .Text = "Ẩn vật tư không tính cước"
                        ' The checkbox state comes from the _Infos key "AnVTKoTinhCuoc", and a
                        ' missing or non-boolean value gives False.
                        .Checked = BrameNix.Converts.ToBool(Me._Infos.Item("AnVTKoTinhCuoc", False, True), False)
                        .Location = New System.Drawing.Point(12, 1)
                        .Visible = True
                        .AutoSize = True
                        pnBottom.Controls.Add(Me.chk_AnVTKoTinhCuoc)
                    End With
                    ' x holds the first checkbox's right edge so the next one starts 3 pixels
                    ' after it. AutoSize has already set the width at this point.
                    Dim x As Integer = Me.chk_AnVTKoTinhCuoc.Right

                    Me.chk_TinhCPBocDo = New CheckBox
                    With Me.chk_TinhCPBocDo
                        .Name = "chk_TinhCPBocDo"
                        .Text = "Có tính chi phí bốc dỡ"
                        ' Sets the CoTinhChiPhiBocDo field as well as the checkbox, using the same
                        ' False default.
                        Me.CoTinhChiPhiBocDo = BrameNix.Converts.ToBool(Me._Infos.Item("CoTinhChiPhiBocDo", False, True), False)
                        .Checked = Me.CoTinhChiPhiBocDo
                        .Location = New System.Drawing.Point(x + 3, 1)
                        .Visible = True
                        .AutoSize = True
                        pnBottom.Controls.Add(Me.chk_TinhCPBocDo)
                    End With
                    x = Me.chk_TinhCPBocDo.Right

                    ' cmd_TaiBangCuoc was made visible above and is hidden again here. Of the
                    ' buttons touched in this method, only cmd_SuaBangCuoc ends visible, and the
                    ' second checkbox ends hidden.
                    Me.cmd_ThemBangCuoc.Visible = False
                    Me.cmd_TaiBangCuoc.Visible = False
                    Me.chk_TinhCPBocDo.Visible = False
                End With
            End With
        End Sub
        ''' <summary>
        ''' Stores the host form's controls. CMS_Main is the target of a Handles clause, so
        ''' assigning it here attaches CMS_Main_ItemClicked.
        ''' </summary>
        Private Sub _SetControls(ByVal zpic_Main As System.Windows.Forms.PictureBox, ByVal ztxt_Focus As System.Windows.Forms.TextBox, ByVal zcb_Focus As System.Windows.Forms.ComboBox, ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, ByVal zpn_ToolBar As System.Windows.Forms.Panel, ByVal zpn_Bottom As System.Windows.Forms.Panel, ByVal zuFormulaBar1 As MiraLio.uFormulaBar)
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
        ''' Passes the selection change on to the host through ToolBar_Item_SelectedIndexChanged.
        ''' </summary>
        Private Sub cb_CachTinhCuoc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_CachTinhCuoc.SelectedIndexChanged
            RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
        End Sub
        Private Sub cb_DSBangCuoc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
            Try
                ' Returns at once while the lock flag is True.
                If Lock_cb_DSBangCuoc_SelectedIndexChanged = True Then Exit Sub
                ' With no selection, SelectedIndex is -1 and the lookup throws. The Catch below
                ' reports it.
                Dim TenBangCuoc As String = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
                If TenBangCuoc = "" Then Exit Sub
                If _Infos Is Nothing Then
                    _Infos = New MiraLio.EtaData.StringHash("")
                End If
                ' The name is written to _Infos before the file check, so it is recorded even when
                ' the file is missing.
                _Infos.Item("TenBangCuocTC", "", True) = TenBangCuoc
                ' For example, the name "A" becomes PathData & "CuocVCThuCong\Mau_DienBien\A.txt".
                TenBangCuoc = ZentaLio.PathData & "CuocVCThuCong\Mau_DienBien\" & TenBangCuoc & ".txt"
                If System.IO.File.Exists(TenBangCuoc) = False Then Exit Sub

                ' Load, the three Init calls and Save run in that order. Whatever the Init calls
                ' change in _BangCuoc is written back to the same file before recalculating.
                _BangCuoc.Load(TenBangCuoc)

                Call InitNhomHang()
                Call InitDiaHinh()
                Call InitHinhThucVC()

                _BangCuoc.Save(TenBangCuoc)

                ' Recalculates everything, then redraws by passing a Nothing Graphics to Draw.
                Call CalcAll()
                Dim g As Drawing.Graphics = Nothing
                Call Draw(g)
            Catch ex As Exception
                Call mEEr.Report(ex, "cCuocTC_DienBien.cb_DSBangCuoc_SelectedIndexChanged")
            End Try
        End Sub

        Private Sub cmd_ThemBangCuoc_Click(sender As Object, e As EventArgs) Handles cmd_ThemBangCuoc.Click

        End Sub
        ''' <summary>
        ''' Opens the selected table file in a modal text editor and disposes the editor after the
        ''' dialog closes. It then reloads the table list so edits to the files show.
        ''' </summary>
        Private Sub cmd_SuaBangCuoc_Click(sender As Object, e As EventArgs) Handles cmd_SuaBangCuoc.Click
            Try
                Dim TenBangCuoc As String = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
                If TenBangCuoc = "" Then Exit Sub
                TenBangCuoc = ZentaLio.PathData & "CuocVCThuCong\Mau_DienBien\" & TenBangCuoc & ".txt"
                If System.IO.File.Exists(TenBangCuoc) = False Then Exit Sub
                Dim frm As New frmTextFileEditor
                frm.fileName = TenBangCuoc
                frm.ShowDialog(Form1)
                frm.Dispose()

                Call RefreshDanhMucBangCuoc()
            Catch ex As Exception
                Call mEEr.Report(ex, "cCuocTC_DienBien.cmd_SuaBangCuoc_Click")
            End Try
        End Sub
        Private WithEvents mnu_CopyCungDuong As ToolStripMenuItem
        Private WithEvents mnu_NoiSuyGiaCuoc As ToolStripMenuItem
        ''' <summary>
        ''' Base items come from Initialize_CMS_Base, and this method appends to them. Each item's
        ''' Name is what CMS_Main_ItemClicked matches after lowercasing.
        ''' </summary>
        Private Sub _Initialize_CMS()
            Try
                With Me
                    Call mCuocTC.Initialize_CMS_Base(.CMS_Main)

                    With .CMS_Main.Items
                        Dim mnu As ToolStripMenuItem

                        mnu = New ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16)
                        mnu.Name = "mnu_RowAdd" : mnu.ShortcutKeyDisplayString = "Ins"
                        .Add(mnu)

                        mnu = New ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16)
                        mnu.Name = "mnu_RowRemove" : mnu.ShortcutKeyDisplayString = "F8"
                        .Add(mnu)

                        .Add(New ToolStripSeparator)

                        ' Because this item has drop-down items, clicking it is ignored by the
                        ' dispatcher. Its unnamed children match no case.
                        mnu_CopyCungDuong = New ToolStripMenuItem("Sao chép cung đường của...")
                        With mnu_CopyCungDuong
                            .Name = "mnu_CopyCungDuong"
                            .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                            .DropDownItems.Add(New ToolStripMenuItem("BBBBBBBBBBBBB"))
                        End With
                        .Add(mnu_CopyCungDuong)

                        .Add(New ToolStripSeparator)

                        mnu = New ToolStripMenuItem("Ẩn dòng") : mnu.Name = "mnu_RowHide"
                        .Add(mnu)
                        mnu = New ToolStripMenuItem("Hiện dòng ẩn") : mnu.Name = "mnu_RowUnHide"
                        .Add(mnu)

                        .Add(New ToolStripSeparator)

                        mnu = New ToolStripMenuItem("Phân tích lại toàn bộ bảng cước") : mnu.Name = "mnu_ReFillData"
                        .Add(mnu)

                    End With
                End With
            Catch ex As Exception
                Call mEEr.Report(ex, "_Initialize_CMS")
            End Try
        End Sub
        ''' <summary>
        ''' Separators, identified by type name, and parent items with drop-downs return early. Any
        ''' other item closes the menu before its action runs.
        ''' </summary>
        Private Sub CMS_Main_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
            If e.ClickedItem.GetType().ToString().Contains("ToolStripSeparator") Then
                Return
            End If
            Dim clickedItem As ToolStripMenuItem = CType(e.ClickedItem, ToolStripMenuItem)
            If clickedItem.HasDropDownItems Then
                Return
            End If
            CMS_Main.Close()
            ' The name is lowercased, so "mnu_RowAdd" matches "mnu_rowadd". Names with no case do
            ' nothing.
            Select Case clickedItem.Name.ToLower
                Case "mnu_cut"
                    Call mnu_Cut_Click(sender, e)
                Case "mnu_copy"
                    Call mnu_Copy_Click(sender, e)
                Case "mnu_paste"
                    Call mnu_Paste_Click(sender, e)
                Case "mnu_rowadd"
                    Call mnu_ChenDong_Click(sender, e)
                Case "mnu_rowremove"
                    Call mnu_XoaDong_Click(sender, e)
                Case "mnu_rowhide"
                    Call mnu_AnDong_Click(sender, e)
                Case "mnu_rowunhide"
                    Call mnu_HienDong_Click(sender, e)
                Case "mnu_refilldata"
                    ' Only after the Yes answer are DataClear and RefreshMe run, so No leaves the
                    ' data untouched.
                    If MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf & "Bạn có chắc chắn muốn phân tích lại hay không?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question, "Chú ý") = MsgBoxResult.Yes Then
                        Call DataClear()
                        RefreshMe()
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' Cut redraws afterwards. Copy leaves the grid unchanged, so it needs no redraw.
        ''' </summary>
        Private Sub mnu_Cut_Click(sender As Object, e As EventArgs)
            Call Cut()
            Call Draw()
        End Sub
        Private Sub mnu_Copy_Click(sender As Object, e As EventArgs)
            Call Copy()
        End Sub
        Private Sub mnu_Paste_Click(sender As Object, e As EventArgs)
            Call Paste()
        End Sub
        Private Sub mnu_ChenDong_Click(sender As Object, e As EventArgs)
            ' With no selection, nothing is inserted.
            If RangeSelected IsNot Nothing Then
                Call ThemDongCuoc(RangeSelected.RowIndex, True)
            End If
        End Sub
        Private Sub mnu_XoaDong_Click(sender As Object, e As EventArgs)
            Try
                If RangeSelected Is Nothing Then Exit Sub
                Dim s As String = "", Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

                ' The extra word is added to the prompt only when more than one row is selected.
                If RangeSelected.RowCount > 1 Then s = "những "
                If MsgBox("Bạn có chắc chắn muốn xóa " & s & "dòng được chọn?  ", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Dự toán Eta") = MsgBoxResult.Yes Then

                    ' The clone is taken before RowRemove so that the undo item keeps the
                    ' pre-deletion table as DataBefore.
                    Item = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data))

                    RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)
                    ' The selection shrinks to one row, because the rows it covered no longer
                    ' exist.
                    RangeSelected.RowCount = 1
                    RefreshScrollMap()
                    ' CurentHM.get_GridData_CuocTC(True) is called after the removal and before
                    ' the redraw.
                    CurentHM.get_GridData_CuocTC(True)
                    Call Draw()

                    ' The after-state clone is taken only once the removal is done, which pairs it
                    ' with the before-state for FillEtaUnReDoItem.
                    _UnRedo.Store(Item, MiraLio.EtaDataTable.mDataTable.Clone(_Data))

                End If
            Catch ex As Exception
                Call mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click")
            End Try
        End Sub
        Private Sub mnu_AnDong_Click(sender As Object, e As EventArgs)
            Try
                If RangeSelected Is Nothing Then Exit Sub

                ' The row range is inclusive. For example, RowIndex 4 with RowCount 3 hides rows
                ' 4, 5 and 6.
                ShowHideRows(RangeSelected.RowIndex, RangeSelected.RowIndex + RangeSelected.RowCount - 1, True)
                ' The scroll map is refreshed before drawing, after the rows are hidden.
                RefreshScrollMap()
                Call Draw()

            Catch ex As Exception
                Call mEEr.Report(ex, "GridCuocTC.mnu_AnDong_Click")
            End Try
        End Sub

    End Class
End Namespace
