' Runs the road-freight sheet: it sets up the grid layout, builds the toolbar and bottom-panel
' checkboxes, loads a rate table picked from a combo box, builds the right-click menu and routes
' its clicks, and restores undo and redo snapshots of the sheet's data table. _SetControls must
' run first, because the toolbar and menu set-up read pn_ToolBar, pn_Bottom and CMS_Main. MakeNew
' creates _Infos, which the toolbar set-up reads when it sets the first checkbox. _Data is the
' shared table: the row-delete handler snapshots it with mDataTable.Clone before and after a
' change, and FillEtaUnReDoItem replaces it from those snapshots.
Imports VBA
Imports MiraLio.EtaData
Imports MiraLio.EtaEnums

Imports MiraLio.cVatGia
Imports MiraLio.XML_Tags
Imports MiraLio
Imports BrameNix

Namespace CuocOto
Partial Public Class cCuocOto_CaoBangThem
    Inherits cCuocOtoSheet
    Implements MiraLio.Interfaces.iSoltaVex

#Region "AAAAAAAAAAAAAAAAAAAAAAAA == HOMEMADE FUNCTION ==" '=============================================================================


#Region "BBBBBBBBBBBBBBBBBBBBBBBBBBBBB Homemade Function..."

    ''' <summary>
    ''' Applies only items whose Type is "DataTable". Undo uses DataBefore and redo uses DataAfter,
    ''' and _Data is replaced with mDataTable.Clone of that snapshot. Returns True only when a
    ''' snapshot was applied; a Nothing snapshot or any other type returns False.
    ''' </summary>
    Private Function FillEtaUnReDoItem(ByVal Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
        Dim zDt As DataTable
        Select Case Item.Type
            Case "DataTable"
                If IsUndo = True Then
                    zDt = Item.DataBefore
                Else
                    zDt = Item.DataAfter
                End If
                If zDt Is Nothing = False Then
                    _Data = MiraLio.EtaDataTable.mDataTable.Clone(zDt)
                    Return True
                End If
            Case Else
                Return False
        End Select
        Return False
    End Function
#End Region
#Region "BBBBBBBBBBBBBBBBBBBBBBBBBBBBB MakeNew Load..."
    Private Sub MakeNew()
        Try
            ' There are eight heights, matching the FreezeRowCount of 8 set below, so the frozen
            ' band covers exactly these rows.
            RowHeights = {26, 20, 28, 20, 20, 20, 20, 20} 'Nhieu khi dong đầu tiên là tiêu đề lớn. (Draw_LU and Draw_TieuDeCot keep the heights of rows 3 to 7.)
            ' There are thirty widths: index 0 and indices 24 to 29 are zero, and indices 1 to 23
            ' carry the visible widths.
            ColWidths = {0, 35, 70, 100, 37, 48, 60, 65, 50, 45, 80, 45, 60, 45, 45, 50, 50, 50, 45, 50, 45, 50, 60, 65, 0, 0, 0, 0, 0, 0}
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot

            SheetView = New MiraLio.cSheetView
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = 0
            FreezeRowCount = 8
            ' On a failed start-up this returns before SetColumns and before _Infos is created,
            ' and MeLoadOK stays unset. cb_DSBangCuoc_SelectedIndexChanged creates _Infos itself
            ' if it is still Nothing.
            If AppMain.StartUpOK = False Then Exit Sub
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

            _Infos = New MiraLio.EtaData.StringHash
            ' The key "CotTongCuoc" is stored with the value "W" in the sheet's settings hash.
            _Infos.Add("CotTongCuoc", "W")

            MeLoadOK = True
        Catch ex As Exception
            mEEr.Report(ex, "MakeNew")
        End Try
    End Sub
#End Region
#End Region '=================================================================================================================================================


#Region "CCCCCCCCCCCCCCCCCCCCCCCCCCCCC == ToolBar ==" '=========================================================================================================

    Private WithEvents cb_CachTinhCuocOto As ComboBox
    Private WithEvents cmd_SuaBangCuoc As Button
    Private WithEvents cmd_TaiBangCuoc As Button

    ' Checkboxes trong Botom 
    Private WithEvents chk_AnVTKoTinhCuoc As CheckBox
    Private WithEvents chk_TinhCPBocDo As CheckBox
    Private WithEvents chk_TinhCPHaoHut As CheckBox
    Private WithEvents chk_CoDinhTieuDe As CheckBox
#Region "CCCCCCCCCCCCCCCCCCCCCCCCCCCCC(+1) ++== Khoi Tao Va Thiet Lap Toolbar tren form ==++" '============================
    Private Sub _Initialize_ToolBar()
        If pn_ToolBar Is Nothing = False Then
            Dim J As Integer
            Dim zTop As Integer
            With pn_ToolBar
                ' Finds the first entry in DSCachTinhCuocOto that contains the current
                ' CachTinhCuocOto text and swaps in the full entry, so a partial stored value
                ' becomes an exact list item. For example, a stored "A" becomes "Cách A" if that
                ' is the first entry containing it. If nothing matches, the value stays as it was.
                For J = 0 To mCuocOto.DSCachTinhCuocOto.Length - 1
                    If mCuocOto.DSCachTinhCuocOto(J).Contains(CachTinhCuocOto) Then
                        CachTinhCuocOto = mCuocOto.DSCachTinhCuocOto(J)
                        Exit For
                    End If
                Next
                'xxxxxxxxxxxxxxxxxxxxx Khu vực bổ sung thêm dưới đây xxxxxxxxxxxxxxxxxxxx
                mCuocOto.Initialize_Controls_Base(pn_ToolBar, cb_CachTinhCuocOto, cb_DSBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc, CachTinhCuocOto)
                ' Runs after Initialize_Controls_Base, because that call sets up cb_DSBangCuoc,
                ' which this refresh fills.
                RefreshDanhMucBangCuoc()
                cmd_TaiBangCuoc.Visible = True
            End With
            '`````````` Khởi tạo nút...
            With pn_Bottom
                ' Names are collected first and removed in a second loop, so the Controls
                ' collection is not changed while For Each walks it.
                Dim R As New List(Of String)
                '```````````` Remove các control trong pn_Bottom, chỉ để lại Fixed Control 
                For Each Con As Control In .Controls
                    ' Only controls whose AccessibleDescription is "FixedControl" survive.
                    ' Everything else is rebuilt on each call, so calling this again does not
                    ' duplicate the checkboxes.
                    If Con.AccessibleDescription <> "FixedControl" Then R.Add(Con.Name)
                Next
                For Each zNm As String In R
                    .Controls.RemoveByKey(zNm) ' Remove tất cả controls trong Collection
                Next
                '---
                chk_AnVTKoTinhCuoc = New CheckBox()
                With chk_AnVTKoTinhCuoc
                    .Name = "chk_AnVTKoTinhCuoc"
                    .Text = "Ẩn vật tư không tính cước"
                    ' Reads "AnVTKoTinhCuoc" with a default of False, so a missing key leaves the
                    ' box unchecked; _Infos must already exist.
                    .Checked = Converts.ToBool(_Infos.Item("AnVTKoTinhCuoc", False))
                    .Location = New System.Drawing.Point(12, 1)
                    .Visible = True
                    .AutoSize = True
                End With
                pn_Bottom.Controls.Add(chk_AnVTKoTinhCuoc)
                ' Despite its name, zTop holds an x position. Each next checkbox starts 3 pixels
                ' right of the previous one's Right, keeping all four in one row at y = 1. For
                ' example, a Right of 150 puts the next box at x = 153.
                zTop = chk_AnVTKoTinhCuoc.Right
                '-----------

                chk_TinhCPBocDo = New CheckBox()
                With chk_TinhCPBocDo
                    .Name = "chk_TinhCPBocDo"
                    .Text = "Có tính chi phí bốc dỡ"
                    .Checked = CoTinhChiPhiBocDo
                    .Location = New System.Drawing.Point(zTop + 3, 1)
                    .Visible = True
                    .AutoSize = True
                End With
                pn_Bottom.Controls.Add(chk_TinhCPBocDo)
                zTop = chk_TinhCPBocDo.Right
                '-----------

                chk_TinhCPHaoHut = New CheckBox()
                With chk_TinhCPHaoHut
                    .Name = "chk_TinhCPHaoHut"
                    .Text = "Có tính chi phí hao hụt, bảo quản"
                    .Checked = CoTinhChiPhiHaoHut
                    .Location = New System.Drawing.Point(zTop + 3, 1)
                    .Visible = True
                    .AutoSize = True
                End With
                pn_Bottom.Controls.Add(chk_TinhCPHaoHut)
                zTop = chk_TinhCPHaoHut.Right
                '-----------
                'xxxxxxxxxxxxxxxxxxxxx Khu vực bổ sung thêm ở trên xxxxxxxxxxxxxxxxxxxx
                'xxxxxxxxxxxxxxxxxxxxx Khu vực bổ sung thêm dưới đây xxxxxxxxxxxxxxxxxxxx
                chk_CoDinhTieuDe = New CheckBox()
                With chk_CoDinhTieuDe
                    .Name = "chk_CoDinhTieuDe"
                    .Text = "Cố định tiêu đề"
                    ' With MakeNew's FreezeRowCount of 8, this box starts checked; a count of 0
                    ' would leave it clear.
                    .Checked = FreezeRowCount > 0
                    .Location = New System.Drawing.Point(zTop + 3, 1)
                    .Visible = True
                    .AutoSize = True
                End With
                pn_Bottom.Controls.Add(chk_CoDinhTieuDe)
                zTop = chk_CoDinhTieuDe.Right




                'xxxxxxxxxxxxxxxxxxxxx Khu vực bổ sung thêm ở trên xxxxxxxxxxxxxxxxxxxx
            End With


        End If
    End Sub

#End Region
#Region "CCCCCCCCCCCCCCCCCCCCCCCCCCCCC(+2)++== Khai bao Cac Control tren toolbar va thiet lap cac su kien ==++" '===============
    ''' <summary>
    ''' Stores the host form's controls in the sheet's fields. Both toolbar set-up and menu set-up
    ''' depend on these references, so this call has to come first.
    ''' </summary>
    Private Sub _SetControls(ByVal zpic_Main As PictureBox, _
                            ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox, _
                            ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, _
                            ByVal zCMS_Main As ContextMenuStrip, _
                            ByVal zpn_ToolBar As Panel, ByVal zpn_Bottom As Panel, _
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
#End Region


    Private Sub cb_CachTinhCuocOto_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_CachTinhCuocOto.SelectedIndexChanged
        ' Only forwards the change to the owner through ToolBar_Item_SelectedIndexChanged; no
        ' recalculation happens here.
        RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
    End Sub
#Region "DDDDDDDDDDDDDDDDDDDDDDDDDDDDD ======= Combobox Bang cuoc va cach tinh cuoc ======== DDDDDDDDDDDDDDDDDDDDDDDDDDDDD"
    Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
        Try
            ' The lock flag lets other code refill the combo without reloading a rate table for
            ' every index change.
            If Lock_cb_DSBangCuoc_SelectedIndexChanged = True Then Exit Sub
            Dim zTBC, Path As String
            zTBC = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
            If zTBC = "" Then Exit Sub
            If _Infos Is Nothing Then
                _Infos = New MiraLio.EtaData.StringHash
            End If
            ' The name is saved before the file check, so the choice is kept in _Infos even when
            ' no matching file exists.
            _Infos.Item("TenBangCuocOto") = zTBC

            ' The path is PathData plus "CuocVC\", the table name and ".CVC"; the name "X" gives
            ' PathData & "CuocVC\X.CVC".
            Path = BrameNix.ZentaLio.PathData & "CuocVC\" & zTBC & ".CVC"
            If IO.File.Exists(Path) = False Then Exit Sub
            Dim zRowCuocTBT As DataRow
            ' This step applies only to files whose path contains "CaoBang_QD01_". The total-cost
            ' cell of the row returned by DataRow(4) is set to 0 before the table loads, and only
            ' if that row exists.
            If Path.Contains("CaoBang_QD01_") Then
                zRowCuocTBT = DataRow(4) ' hang cuoc thanh buy tai coi chung la hang dat biet nhat
                If zRowCuocTBT Is Nothing = False Then zRowCuocTBT(ColIndex_TongCuoc) = 0
            End If

            _BangCuoc.Load(Path)
            ' After Load, both "Xe ben" and "Xe thùng" are registered in PhuongTien with the value
            ' "Xe thùng".
            _BangCuoc.PhuongTien.Add("Xe ben", "Xe thùng")
            _BangCuoc.PhuongTien.Add("Xe thùng", "Xe thùng")
            ' Order matters here: the lists are rebuilt from the newly loaded table, then CalcAll
            ' recomputes, then Draw repaints.
            InitBacHang()
            InitLoaiDuong()
            InitHinhThucVC()
            CalcAll()
            Draw(Nothing)

        Catch ex As Exception
            mEEr.Report(ex, "cCuocOto_89.cb_DSBangCuoc_SelectedIndexChanged")
        End Try
    End Sub

    Private Sub cmd_SuaBangCuoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_SuaBangCuoc.Click

    End Sub

#End Region

#End Region


#Region "=== Menu Popup ==="

    ''' <summary>
    ''' Base items come first from Initialize_CMS_Base, and this method appends its own. The Name
    ''' values set here are the ones CMS_Main_ItemClicked matches in lower case. The two copy items
    ''' get drop-down children, so clicks on them are ignored by that handler.
    ''' </summary>
    Private Sub _Initialize_CMS()
        Try
            Call mCuocOto.Initialize_CMS_Base(CMS_Main)
            With CMS_Main
                '---
                Dim zHanhMucItem As ToolStripMenuItem

                zHanhMucItem = New ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16)
                zHanhMucItem.Name = "mnu_RowAdd"

                ' ShortcutKeyDisplayString only shows the text "Ins" beside the item; it does not
                ' bind the key.
                zHanhMucItem.ShortcutKeyDisplayString = "Ins"
                .Items.Add(zHanhMucItem)
                '---
                zHanhMucItem = New ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16)
                zHanhMucItem.Name = "mnu_RowRemove"
                zHanhMucItem.ShortcutKeyDisplayString = "F8"
                .Items.Add(zHanhMucItem)

                .Items.Add(New ToolStripSeparator())
                '---------------

                mnu_CopyCuoctuHM = New ToolStripMenuItem("Sao chép cước từ HM khác...")
                With mnu_CopyCuoctuHM
                    .Name = "mnu_CopyCuoctuHM"
                    .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                End With
                .Items.Add(mnu_CopyCuoctuHM)
                '---------------
                mnu_CopyCungDuong = New ToolStripMenuItem("Sao chép cung đường của...")
                With mnu_CopyCungDuong
                    .Name = "mnu_CopyCungDuong"
                    .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                    .DropDownItems.Add(New ToolStripMenuItem("BBBBBBBBBBBBB"))
                End With
                .Items.Add(mnu_CopyCungDuong)
                '---------------
                .Items.Add(New ToolStripSeparator())
                '------------
                zHanhMucItem = New ToolStripMenuItem("Ẩn dòng")
                zHanhMucItem.Name = "mnu_RowHide"
                .Items.Add(zHanhMucItem)
                '---
                zHanhMucItem = New ToolStripMenuItem("Hiện dòng ẩn")
                zHanhMucItem.Name = "mnu_RowUnHide"
                .Items.Add(zHanhMucItem)
                '---
                .Items.Add(New ToolStripSeparator())
                '---------------
                zHanhMucItem = New ToolStripMenuItem("Phân tích lại toàn bộ bảng cước")
                zHanhMucItem.Name = "mnu_ReFillData"
                .Items.Add(zHanhMucItem)

            End With

        Catch ex As Exception
            mEEr.Report(ex, "_Initialize_CMS")
        End Try
    End Sub

    Private WithEvents mnu_CopyCungDuong As ToolStripMenuItem

    Private Sub CMS_Main_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
        ' Separators are screened out by type name before the cast below, which needs a
        ' ToolStripMenuItem.
        If e.ClickedItem().GetType.ToString.Contains("ToolStripSeparator") = True Then Exit Sub
        Dim zHangMucItem As ToolStripMenuItem = e.ClickedItem

        ' Parent items that have drop-down children are ignored, leaving the submenu open so a
        ' child can be chosen.
        If zHangMucItem.HasDropDownItems Then Exit Sub

        ' The menu is closed before the action runs, so confirmation boxes below appear with the
        ' menu already gone.
        CMS_Main.Close()

        ' Names are compared in lower case, so "mnu_RowAdd" matches "mnu_rowadd". A name with no
        ' matching case does nothing.
        Select Case zHangMucItem.Name.ToLower
            Case "mnu_cut"
                mnu_Cut_Click(sender, e)
            Case "mnu_copy"
                mnu_Copy_Click(sender, e)
            Case "mnu_paste"
                mnu_Paste_Click(sender, e)
            Case "mnu_rowadd"
                mnu_ChenDong_Click(sender, e)
            Case "mnu_rowremove"
                mnu_XoaDong_Click(sender, e)
            Case "mnu_rowhide"
                mnu_AnDong_Click(sender, e)
            Case "mnu_rowunhide"
                mnu_HienDong_Click(sender, e)
            Case "mnu_refilldata"
                ' Any answer other than Yes aborts. Yes clears the current data, fills it again
                ' and redraws, which discards the user's edits to the table.
                If MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf & _
                          "Bạn có chắc chắn muốn phân tích lại hay không?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Chú ý") <> MsgBoxResult.Yes Then Exit Sub
                DataClear()
                _FillData()
                _Draw(Nothing)

        End Select
    End Sub

    Private Sub mnu_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Cut changes the data and is followed by a redraw; Copy leaves the data unchanged and
        ' does not redraw.
        Cut()
        Draw(Nothing)
    End Sub

    Private Sub mnu_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Copy()
    End Sub

    Private Sub mnu_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Paste()
    End Sub

    '```````````````````````` Them/Xoa dong

    Private Sub mnu_ChenDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Inserts at the first row of the selection; with no selection, nothing happens.
        If RangeSelected Is Nothing = False Then
            ThemDongCuoc(RangeSelected.RowIndex, True)
        End If
    End Sub

    Private Sub mnu_XoaDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If RangeSelected Is Nothing Then Exit Sub
            Dim zFix As String = ""
            ' With more than one selected row, "những " is added so the question reads in the
            ' plural.
            If RangeSelected.RowCount > 1 Then zFix = "những "
            If MsgBox("Bạn có chắc chắn muốn xóa " & zFix & "dòng được chọn?  ", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Dự toán Eta") = MsgBoxResult.Yes Then
                Dim zUnReDo As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                ' The snapshot is taken before removal. After the delete, Store receives it
                ' together with a clone of the new _Data. Its type "DataTable" is the only one
                ' FillEtaUnReDoItem applies.
                zUnReDo = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", _
                                                              "DataTable", "", "", _
                                                              MiraLio.EtaDataTable.mDataTable.Clone(_Data), _
                                                              Nothing, Nothing)

                RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)
                ' The selection collapses to one row at the same start. Deleting rows 5 to 7
                ' (RowCount 3) leaves row 5 selected with a count of 1.
                RangeSelected.RowCount = 1

                ' The scroll map is refreshed because the row count changed before the redraw.
                RefreshScrollMap()
                Dim GridData = AppMain.CurentHM.GridData_CuocOto(True)
                Draw(Nothing)
                _UnRedo.Store(zUnReDo, MiraLio.EtaDataTable.mDataTable.Clone(_Data))

            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click")
        End Try
    End Sub

#End Region


End Class
End Namespace
