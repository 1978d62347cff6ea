' Partial sheet class for a road-freight cost table, covering redo, the initial layout, the
' toolbar and bottom panel, and the context menu. The host first hands over its controls through
' _SetControls; the toolbar and menu setup then build on those fields and on the _Infos store
' created in MakeNew. Picking a rate table in the combo box loads its file into _BangCuoc, runs
' the Init steps, saves the file, recalculates and redraws. Redo swaps the whole _Data table for a
' stored snapshot. Menu clicks are routed by item name to small handlers that edit the sheet and
' repaint it.
Namespace CuocOto
Partial Public Class cCuocOto_QuangBinh
    Inherits cCuocOtoSheet
    Implements MiraLio.Interfaces.iSoltaVex


#Region "Handles chung"
#Region "Send to parent"
#End Region

#Region "UnRedo"
    ''' <summary>
    ''' Returns False when _UnRedo has nothing to redo. Otherwise it applies the item's after-state,
    ''' with IsUndo set to False, and redraws only when that succeeds and DrawWhenOK is set, so a
    ''' caller can batch several redos and draw once.
    ''' </summary>
    Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Redo()
        If Item Is Nothing Then
            Return False
        ElseIf FillEtaUnReDoItem(Item, False) Then
            If DrawWhenOK Then Draw()
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Only a "DataTable" item with a non-null snapshot returns True. IsUndo picks DataBefore, and
    ''' False picks DataAfter. _Data is then replaced by what mDataTable.Clone returns for that
    ''' snapshot.
    ''' </summary>
    Private Function FillEtaUnReDoItem(ByVal Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
        Select Case Item.Type
            Case "DataTable"
                Dim tb As DataTable
                If IsUndo Then
                    tb = CType(Item.DataBefore, DataTable)
                Else
                    tb = CType(Item.DataAfter, DataTable)
                End If
                If tb IsNot Nothing Then
                    _Data = MiraLio.EtaDataTable.mDataTable.Clone(tb, "")
                    Return True
                End If
            ' These item types, like a null snapshot, fall through to the final Return False, the
            ' same result as an unknown type in Case Else.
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
        Return False
    End Function
#End Region

#Region "Khai bao bien"
#End Region

#Region "Lap trinh public"

#Region "New"
    Private Sub MakeNew()
        Try
            ' There are five row heights and 44 column widths, and the first and last six columns
            ' get width 0. SheetView.SetColumns below uses this array together with RowHeaderWidth
            ' and StartColumn.
            RowHeights = New Integer() {26, 20, 28, 20, 20}
            ColWidths = New Integer() {0, 35, 60, 133, 57, 48, 43, 45, 61, 77, 41, _
                              90, 44, 48, 36, 42, 47, 54, 51, 55, 38, 50, 47, 50, _
                              53, 71, 72, 41, 50, 45, 48, 71, 32, 39, 42, 49, _
                              50, 61, 0, 0, 0, 0, 0, 0}
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            SheetView = New MiraLio.cSheetView
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = 0
            ' When startup did not succeed, the sub leaves here, so the columns are not set,
            ' _Infos is not created and MeLoadOK is not set to True.
            If AppMain.StartUpOK = False Then Exit Sub
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

            ' _Infos is a string key/value store that the toolbar setup and the rate-table handler
            ' read and write later, so it must exist before _Initialize_ToolBar runs.
            _Infos = New MiraLio.EtaData.StringHash("")
            _Infos.Add("CotTongCuoc", "AL")

            ' With Can_Duoi here, the interpolation menu item starts unchecked, because
            ' _Initialize_CMS checks it only for TuyenTinh.
            PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.Can_Duoi

            ' This line is reached only when every step above ran without an exception. An
            ' exception skips it and is reported with the name "MakeNew".
            MeLoadOK = True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "MakeNew", "", Nothing)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The whole sub does nothing when no toolbar panel has been supplied through _SetControls.
    ''' </summary>
    Private Sub _Initialize_ToolBar()
        If pn_ToolBar IsNot Nothing Then
            Dim pn As Panel = pn_ToolBar
            ' Replaces CachTinhCuocOto with the first entry in DSCachTinhCuocOto that contains the
            ' current value as a substring. For example, when the value is part of the second
            ' entry's text, it becomes that full entry. If no entry matches, the value stays
            ' unchanged.
            For i As Int32 = 0 To mCuocOto.DSCachTinhCuocOto.Length - 1
                If mCuocOto.DSCachTinhCuocOto(i).Contains(CachTinhCuocOto) Then
                    CachTinhCuocOto = mCuocOto.DSCachTinhCuocOto(i)
                    Exit For
                End If
            Next
            mCuocOto.Initialize_Controls_Base(pn_ToolBar, cb_CachTinhCuocOto, cb_DSBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc, CachTinhCuocOto)
            RefreshDanhMucBangCuoc()
            cmd_TaiBangCuoc.Visible = True
            ' Remove these controls
            Dim oListControl As Panel = pn_Bottom
            ' Names are gathered first and removed in a second loop, because removing from
            ' Controls inside the For Each over it would break the enumeration. Controls whose
            ' AccessibleDescription is "FixedControl" are kept.
            Dim rc As New List(Of String)
            For Each control As Control In oListControl.Controls
                If control.AccessibleDescription <> "FixedControl" Then
                    rc.Add(control.Name)
                End If
            Next

            For Each ctrlName As String In rc
                oListControl.Controls.RemoveByKey(ctrlName)
            Next

            ' iLeft starts at 0 and becomes 3, so the first checkbox sits at x = 6. Each later one
            ' is placed 3 pixels to the right of the previous checkbox's Right edge, which
            ' AutoSize sets from its text.
            Dim iLeft As Integer
            iLeft += 3

            chk_Bang1 = New CheckBox
            With chk_Bang1
                .Name = "chk_Bang1"
                .Text = "Hiện bảng tính chi phí VC"
                ' The initial check state is read from _Infos under "HienBang1"; the other two
                ' boxes use "HienBang2" and "HienBang3".
                .Checked = BrameNix.Converts.ToBool(_Infos.Item("HienBang1", True, True), True)
                .Location = New Point(iLeft + 3, 1)
                .Visible = True
                .AutoSize = True
                .ForeColor = Color.Blue

            End With
            pn_Bottom.Controls.Add(chk_Bang1)

            iLeft = chk_Bang1.Right

            chk_Bang2 = New CheckBox
            With chk_Bang2
                .Name = "chk_Bang2"
                .Text = "Hiện bảng tính giá VL đến chân công trình"
                .Checked = BrameNix.Converts.ToBool(_Infos.Item("HienBang2", True, True), True)
                .Location = New Point(iLeft + 3, 1)
                .Visible = True
                .AutoSize = True
                .ForeColor = Color.Blue
            End With
            pn_Bottom.Controls.Add(chk_Bang2)

            iLeft = chk_Bang2.Right

            chk_Bang3 = New CheckBox
            With chk_Bang3
                .Name = "chk_Bang3"
                .Text = "Hiện bảng tính giá VL đến HT công trình"
                .Checked = BrameNix.Converts.ToBool(_Infos.Item("HienBang3", True, True), True)
                .Location = New Point(iLeft + 3, 1)
                .Visible = True
                .AutoSize = True
                .ForeColor = Color.Blue
            End With
            pn_Bottom.Controls.Add(chk_Bang3)

            iLeft = chk_Bang3.Right

        End If
    End Sub
    ''' <summary>
    ''' Stores the host's controls in the fields that the toolbar setup, the menu setup and the
    ''' event handlers below use. It must therefore run before those.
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

#End Region

#Region "Handles rieng"

#Region "Khai bao control"

    Private WithEvents cb_CachTinhCuocOto As System.Windows.Forms.ComboBox
    Private WithEvents cmd_SuaBangCuoc As System.Windows.Forms.Button
    Private WithEvents cmd_TaiBangCuoc As System.Windows.Forms.Button
    Private WithEvents chk_AnVTKoTinhCuoc As System.Windows.Forms.CheckBox
    Private WithEvents chk_Bang1 As System.Windows.Forms.CheckBox
    Private WithEvents chk_Bang2 As System.Windows.Forms.CheckBox
    Private WithEvents chk_Bang3 As System.Windows.Forms.CheckBox
#End Region

    ''' <summary>
    ''' Raises ToolBar_Item_SelectedIndexChanged with the same sender and arguments, so the owner of
    ''' this sheet handles a change of calculation method.
    ''' </summary>
    Private Sub cb_CachTinhCuocOto_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_CachTinhCuocOto.SelectedIndexChanged
        RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
    End Sub
    Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
        Try
            ' While this flag is set, selection changes are ignored, so a list that is being
            ' refilled in code does not trigger loading a file.
            If Lock_cb_DSBangCuoc_SelectedIndexChanged Then Exit Sub

            ' With no selection, SelectedIndex is -1 and the indexer throws. The Catch below
            ' reports that exception instead of letting it escape.
            Dim NameBangCuoc$ = CType(cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex), String)
            If NameBangCuoc = "" Then Exit Sub
            If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
            ' The chosen name is stored before the file check, so _Infos keeps it even when the
            ' file does not exist.
            _Infos.Item("TenBangCuocOto", "", True) = NameBangCuoc
            ' For a table named X, the path is PathData followed by "CuocVC\X.CVC". A missing file
            ' leaves the sheet untouched.
            Dim FilePath As String = BrameNix.ZentaLio.PathData & "CuocVC\" & NameBangCuoc & ".CVC"
            If IO.File.Exists(FilePath) Then
                _BangCuoc.Load(FilePath)

                InitBacHang()
                InitLoaiDuong() 'can dung BangCuoc._DonGias de xac dinh Loai duong duoc su dung va gan vao VungMien
                InitHinhThucVC()
                ' Writes _BangCuoc back to the same file after the three Init steps, then
                ' recalculates and redraws in that order so the drawing shows the new results.
                _BangCuoc.Save(FilePath)
                CalcAll()
                Draw()
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.cb_DSBangCuoc_SelectedIndexChanged", "", Nothing)
        End Try
    End Sub

    Private Sub cmd_SuaBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_SuaBangCuoc.Click
    End Sub

    Private WithEvents mnu_CopyCungDuong As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_NoiSuyGiaCuoc As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Adds the shared base items first and then this sheet's own items. CMS_Main_ItemClicked later
    ''' finds these items by their Name, not by reference.
    ''' </summary>
    Private Sub _Initialize_CMS()
        Try
            mCuocOto.Initialize_CMS_Base(CMS_Main)
            With CMS_Main
                .Items.Add(New ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16) With {.Name = "mnu_RowAdd", _
                                                                                                 .ShortcutKeyDisplayString = "Ins"})
                .Items.Add(New ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16) With {.Name = "mnu_RowRemove", _
                                                                                                 .ShortcutKeyDisplayString = "F8"})
                .Items.Add(New ToolStripSeparator)
                ' Each of the two copy menus gets child items, so it shows as a submenu and
                ' CMS_Main_ItemClicked skips it when it is clicked.
                mnu_CopyCuoctuHM = New System.Windows.Forms.ToolStripMenuItem("Sao chép cước từ HM khác...")
                With mnu_CopyCuoctuHM
                    .Name = "mnu_CopyCuoctuHM"
                    .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                End With
                .Items.Add(mnu_CopyCuoctuHM)
                mnu_CopyCungDuong = New System.Windows.Forms.ToolStripMenuItem("Sao chép cung đường của...")
                With mnu_CopyCungDuong
                    .Name = "mnu_CopyCungDuong"
                    .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                    .DropDownItems.Add(New ToolStripMenuItem("BBBBBBBBBBBBB"))
                End With
                .Items.Add(mnu_CopyCungDuong)
                .Items.Add(New ToolStripSeparator)
                .Items.Add(New ToolStripMenuItem("Ẩn dòng") With {.Name = "mnu_RowHide"})
                .Items.Add(New ToolStripMenuItem("Hiện dòng ẩn") With {.Name = "mnu_RowUnHide"})
                .Items.Add(New ToolStripSeparator)
                mnu_NoiSuyGiaCuoc = New System.Windows.Forms.ToolStripMenuItem("Lấy giá cước theo phương pháp nội suy")
                With mnu_NoiSuyGiaCuoc
                    .Name = "mnu_NoiSuyGiaCuoc"
                    .CheckOnClick = True
                    .Checked = PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                End With
                .Items.Add(mnu_NoiSuyGiaCuoc)
                .Items.Add(New ToolStripSeparator)
                .Items.Add(New ToolStripMenuItem("Phân tích lại toàn bộ bảng cước") With {.Name = "mnu_ReFillData"})
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "_Initialize_CMS", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Separators are filtered by type name, and items with children are left to other handlers.
    ''' The menu is closed before the action runs. Names are compared in lower case, so "mnu_RowAdd"
    ''' matches "mnu_rowadd".
    ''' </summary>
    Private Sub CMS_Main_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
        If Not e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") Then
            Dim item As ToolStripMenuItem = e.ClickedItem
            If item.HasDropDownItems Then ' Xử lý ở sự kiện khác
                Exit Sub
            Else ' Xử lý ở đây
                CMS_Main.Close()
                Select Case item.Name.ToLower()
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
                        ' Only a Yes answer clears the data and refreshes the sheet. Any other
                        ' answer leaves the current table as it is.
                        Dim ketqua As MsgBoxResult = MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf & "Bạn có chắc chắn muốn phân tích lại hay không?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "Chú ý")
                        If ketqua = MsgBoxResult.Yes Then
                            DataClear()
                            RefreshMe()
                        End If
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Cut changes the sheet, so it is followed by a repaint; copy does not change it and does no
    ''' redraw.
    ''' </summary>
    Private Sub mnu_Cut_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Cut()
        Draw()
    End Sub
    Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Copy()
    End Sub
    Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Paste()
    End Sub
    Private Sub mnu_ChenDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Inserts at the RowIndex of the current selection and passes True as the second argument.
        ' Without a selection, nothing happens.
        If RangeSelected IsNot Nothing Then ThemDongCuoc(RangeSelected.RowIndex, True)
    End Sub

#End Region



#End Region

End Class
End Namespace
