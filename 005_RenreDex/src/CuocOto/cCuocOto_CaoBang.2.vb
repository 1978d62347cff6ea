' Holds the undo/redo, setup, toolbar, context-menu and toolbar-event code of a rate sheet whose
' rows live in the shared _Data table and whose settings live in the _Infos hash. _SetControls has
' to run before _Initialize_ToolBar and _Initialize_CMS, because they work on the pn_ToolBar,
' pn_Bottom and CMS_Main references it stores. Choosing an entry in cb_DSBangCuoc loads a .CVC
' file into _BangCuoc, rebuilds the lookups, recalculates and redraws. Deleting rows from the
' context menu stores before and after snapshots of _Data in _UnRedo. FillEtaUnReDoItem later
' copies one of those snapshots back into _Data.
Imports MiraLio
Namespace CuocOto
Partial Public Class cCuocOto_CaoBang
    Inherits cCuocOtoSheet
    Implements Interfaces.iSoltaVex

#Region " -----------------  Phục hồi: Undo - Redo - Save "
    ''' <summary>
    ''' Only "DataTable" items can be applied: undo takes DataBefore, redo takes DataAfter, and
    ''' _Data is replaced by mDataTable.Clone of that table. A missing snapshot returns False and
    ''' leaves _Data as it was. "CellChanged" leaves the Select without a Return, so the function
    ''' yields False, the Boolean default. Every other named type, and any unlisted type, also
    ''' yields False.
    ''' </summary>
    Private Function FillEtaUnReDoItem(Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, IsUndo As Boolean) As Boolean
        Select Case Item.Type
            Case "DataTable"
                Dim d As DataTable
                If IsUndo Then
                    d = Item.DataBefore
                Else
                    d = Item.DataAfter
                End If
                If d IsNot Nothing Then
                    _Data = EtaDataTable.mDataTable.Clone(d)
                Else
                    Return False
                End If
                Return True
            Case "CellChanged"
                'Nếu cell đã thay đổi thì không cho undo/redo nữa
                'Chỉ xử lý xóa dòng thêm dòng, hoặc xóa cột,thêm cột
            Case "RangeChanged", "DiscreteColumnsRangeChanged", "Sheet",
            "RowInsert", "RowRemove", "ColumnInsert", "ColumnRemove"
                Return False
        End Select

    End Function
#End Region

#Region " ---------------   Khởi động, đồng bộ dữ liệu "
    Private Sub MakeNew()
        Try
            ' There are five row heights and twenty-nine column widths; several trailing columns
            ' get width 0.
            RowHeights = New Integer() {26, 20, 28, 20, 20}
            ColWidths = New Integer() {0, 35, 70, 100, 37, 48, 60, 65, 50, 45, _
                                        80, 45, 60, 45, 45, 50, 50, 45, 50, 45, _
                                        50, 60, 65, 0, 0, 0, 0, 0, 0}
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot

            SheetView = New MiraLio.cSheetView
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = 0
            ' A freeze count above zero is what later makes chk_CoDinhTieuDe start checked.
            FreezeRowCount = 8

            ' If startup is not complete the sub returns before the columns are set and before
            ' _Infos is created, so MeLoadOK is not set here. The toolbar handler recreates _Infos
            ' when it finds it Nothing.
            If AppMain.StartUpOK = False Then Return
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)


            _Infos = New MiraLio.EtaData.StringHash

            ' Stores the column letter of the total-rate column under the key "CotTongCuoc".
            _Infos.Add("CotTongCuoc", "W")

            MeLoadOK = True

        Catch ex As Exception
            ' Exceptions are reported and swallowed, so a failure part-way leaves MeLoadOK unset.
            BrameNix.mEEr.Report(ex, "MakeNew")
        End Try
    End Sub

#End Region

#Region ": Tạo ToolBar "
    Private WithEvents cb_CachTinhCuocOto As System.Windows.Forms.ComboBox
    Private WithEvents cmd_SuaBangCuoc As System.Windows.Forms.Button
    Private WithEvents cmd_TaiBangCuoc As System.Windows.Forms.Button
    Private WithEvents chk_AnVTKoTinhCuoc As System.Windows.Forms.CheckBox
    Private WithEvents chk_TinhCPBocDo As System.Windows.Forms.CheckBox
    Private WithEvents chk_TinhCPHaoHut As System.Windows.Forms.CheckBox
    Private WithEvents chk_CoDinhTieuDe As System.Windows.Forms.CheckBox

    Private Sub _Initialize_ToolBar()
        If pn_ToolBar Is Nothing Then Return

        ' Replaces CachTinhCuocOto with the first list entry that contains it as a substring, so a
        ' partial stored value becomes the full entry text. If no entry matches, the value stays
        ' unchanged.
        For i = 0 To DSCachTinhCuocOto.Length - 1
            If DSCachTinhCuocOto(i).Contains(CachTinhCuocOto) Then
                CachTinhCuocOto = DSCachTinhCuocOto(i)
                Exit For
            End If
        Next
        Call Initialize_Controls_Base(pn_ToolBar, cb_CachTinhCuocOto, cb_DSBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc, CachTinhCuocOto)

        ' The rate-table list is refreshed before the bottom panel is rebuilt.
        RefreshDanhMucBangCuoc()
        cmd_TaiBangCuoc.Visible = True


        Dim pn_Bottom = Me.pn_Bottom
        ' Control names are collected first and removed in a second loop, because removing items
        ' from Controls while enumerating it would break the For Each. Controls tagged
        ' "FixedControl" in AccessibleDescription survive, so repeated calls do not stack
        ' duplicate checkboxes.
        Dim lstRemove As New List(Of String)
        For Each ctl As Control In pn_Bottom.Controls
            If ctl.AccessibleDescription <> "FixedControl" Then
                lstRemove.Add(ctl.Name)
            End If
        Next
        For Each item In lstRemove
            pn_Bottom.Controls.RemoveByKey(item)
        Next

        'chk_AnVTKoTinhCuoc
        Me.chk_AnVTKoTinhCuoc = New System.Windows.Forms.CheckBox()

        With Me.chk_AnVTKoTinhCuoc
            .Name = "chk_AnVTKoTinhCuoc"
            .Text = "Ẩn vật tư không tính cước"
            ' Reads "AnVTKoTinhCuoc" from _Infos with a default of False, then converts it to a
            ' Boolean with False as the fallback.
            .Checked = BrameNix.Converts.ToBool(_Infos("AnVTKoTinhCuoc", False), False)
            .Location = New System.Drawing.Point(12, 1)
            .Visible = True
            .AutoSize = True
        End With
        pn_Bottom.Controls.Add(Me.chk_AnVTKoTinhCuoc)
        ' Each checkbox is AutoSize, so its Right edge is only known after it is added. The next
        ' box goes 3 px further right. For example, a first box at x=12 that is 150 px wide ends
        ' at 162, so the next one starts at 165.
        Dim PosX = Me.chk_AnVTKoTinhCuoc.Right

        'chk_TinhCPBocDo
        Me.chk_TinhCPBocDo = New System.Windows.Forms.CheckBox()

        With Me.chk_TinhCPBocDo
            .Name = "chk_TinhCPBocDo"
            .Text = "Có tính chi phí bốc dỡ"
            .Checked = CoTinhChiPhiBocDo
            .Location = New System.Drawing.Point(PosX + 3, 1)
            .Visible = True
            .AutoSize = True
        End With
        pn_Bottom.Controls.Add(Me.chk_TinhCPBocDo)
        PosX = Me.chk_TinhCPBocDo.Right

        'chk_TinhCPHaoHut
        Me.chk_TinhCPHaoHut = New System.Windows.Forms.CheckBox()

        With Me.chk_TinhCPHaoHut
            .Name = "chk_TinhCPHaoHut"
            .Text = "Có tính chi phí hao hụt, bảo quản"
            .Checked = CoTinhChiPhiHaoHut
            .Location = New System.Drawing.Point(PosX + 3, 1)
            .Visible = True
            .AutoSize = True
        End With
        pn_Bottom.Controls.Add(Me.chk_TinhCPHaoHut)
        PosX = Me.chk_TinhCPHaoHut.Right

        'chk_CoDinhTieuDe
        Me.chk_CoDinhTieuDe = New System.Windows.Forms.CheckBox()

        With Me.chk_CoDinhTieuDe
            .Name = "chk_CoDinhTieuDe"
            .Text = "Cố định tiêu đề"
            ' After MakeNew sets FreezeRowCount to 8, this box starts checked.
            .Checked = FreezeRowCount > 0
            .Location = New System.Drawing.Point(PosX + 3, 1)
            .Visible = True
            .AutoSize = True
        End With
        pn_Bottom.Controls.Add(Me.chk_CoDinhTieuDe)
        PosX = Me.chk_CoDinhTieuDe.Right



    End Sub
#End Region

#Region " --------------  Thiết lập các control "
    ''' <summary>
    ''' Stores the host form's controls in this sheet's fields. These fields drive drawing,
    ''' scrolling, the toolbar and the context menu, and the init routines return or fail if they
    ''' are still Nothing.
    ''' </summary>
    Private Sub _SetControls( _
                            ByVal zpic_Main As System.Windows.Forms.PictureBox _
                            , ByVal ztxt_Focus As System.Windows.Forms.TextBox _
                            , ByVal zcb_Focus As System.Windows.Forms.ComboBox _
                            , ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar _
                            , ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar _
                            , ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip _
                            , ByVal zpn_ToolBar As System.Windows.Forms.Panel _
                            , ByVal zpn_Bottom As System.Windows.Forms.Panel _
                            , ByVal zuFormulaBar1 As MiraLio.uFormulaBar)

        pic_Main = zpic_Main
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

#Region ": Sự kiện Toolbar "

    Private Sub cb_CachTinhCuocOto_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cb_CachTinhCuocOto.SelectedIndexChanged
        ' The method choice is passed on to listeners unchanged; this class does not recalculate
        ' here.
        RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub cb_DSBangCuoc_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
        Try
            ' While the lock flag is set, programmatic changes to the list are ignored.
            If Lock_cb_DSBangCuoc_SelectedIndexChanged Then Return
            ' With no selection, SelectedIndex is -1, Items throws, and the exception ends in the
            ' Catch below.
            Dim BangCuoc As String = CStr(cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex))

            If BangCuoc = "" Then Return

            If _Infos Is Nothing Then _Infos = New EtaData.StringHash

            ' The chosen name is recorded before the file check, so a missing file still changes
            ' the stored name but loads nothing.
            _Infos("TenBangCuocOto") = BangCuoc

            ' The path is PathData followed by "CuocVC\", the name and ".CVC". For a name "X",
            ' that gives PathData & "CuocVC\X.CVC".
            BangCuoc = BrameNix.ZentaLio.PathData & "CuocVC\" & BangCuoc & ".CVC"
            If IO.File.Exists(BangCuoc) = False Then
                Return
            End If

            ' For paths containing "CaoBang_QD01_", the total-rate cell of DataRow(4) is zeroed
            ' before the new table is loaded.
            If BangCuoc.Contains("CaoBang_QD01_") Then
                Dim r = DataRow(4)
                If r IsNot Nothing Then
                    r(ColIndex_TongCuoc) = 0
                End If
            End If
            _BangCuoc.Load(BangCuoc)
            ' These two vehicle entries are added after every Load.
            _BangCuoc.PhuongTien.Add("Xe ben", "1–¹")
            _BangCuoc.PhuongTien.Add("Xe thùng", "1–¹")
            ' The lookups are rebuilt only after Load, so they read the newly loaded table, and
            ' CalcAll then uses them.
            InitBacHang()
            InitLoaiDuong()
            InitHinhThucVC()


            CalcAll()

            Dim g As Graphics = Nothing
            ' A Nothing Graphics is passed; the same call pattern is used after every edit in this
            ' class.
            Draw(g)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_89.cb_DSBangCuoc_SelectedIndexChanged")
        End Try

    End Sub

    Private Sub cmd_SuaBangCuoc_Click(sender As Object, e As System.EventArgs) Handles cmd_SuaBangCuoc.Click

    End Sub


#End Region

#Region ": Xử lý CMS: chuột phải "


    Private WithEvents mnu_CopyCungDuong As System.Windows.Forms.ToolStripMenuItem


    ''' <summary>
    ''' The base items are added first and this sheet's items are appended after them.
    ''' CMS_Main_ItemClicked dispatches on each item's Name, so the Name values here must match its
    ''' Case labels in lower case.
    ''' </summary>
    Private Sub _Initialize_CMS()

        Try

            mCuocOto.Initialize_CMS_Base(CMS_Main)
            Dim cms = CMS_Main

            cms.Items.Add(New ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16) With {.Name = "mnu_RowAdd", .ShortcutKeyDisplayString = "Ins"})
            cms.Items.Add(New ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16) With {.Name = "mnu_RowRemove", .ShortcutKeyDisplayString = "F8"})
            cms.Items.Add(New ToolStripSeparator)


            mnu_CopyCuoctuHM = New ToolStripMenuItem("Sao chép cước từ HM khác...")
            With mnu_CopyCuoctuHM
                .Name = "mnu_CopyCuoctuHM"
                ' A drop-down entry makes HasDropDownItems True, so a click on this parent item is
                ' ignored by CMS_Main_ItemClicked.
                .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
            End With
            cms.Items.Add(mnu_CopyCuoctuHM)


            mnu_CopyCungDuong = New ToolStripMenuItem("Sao chép cung đường của...")
            With mnu_CopyCungDuong
                .Name = "mnu_CopyCungDuong"
                .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                .DropDownItems.Add(New ToolStripMenuItem("BBBBBBBBBBBBB"))
            End With
            cms.Items.Add(mnu_CopyCungDuong)


            cms.Items.Add(New ToolStripSeparator)
            cms.Items.Add(New ToolStripMenuItem("Ẩn dòng") With {.Name = "mnu_RowHide"})
            cms.Items.Add(New ToolStripMenuItem("Hiện dòng ẩn") With {.Name = "mnu_RowUnHide"})

            cms.Items.Add(New ToolStripSeparator)
            cms.Items.Add(New ToolStripMenuItem("Phân tích lại toàn bộ bảng cước") With {.Name = "mnu_ReFillData"})

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "_Initialize_CMS")
        End Try


    End Sub

    'XỬ LÝ KHI CONTEXTMENUSTRIP Bị CLICK 
    Private Sub CMS_Main_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
        ' Separators are filtered out by type name before the cast to ToolStripMenuItem.
        If e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") Then Return
        Dim ClickedItem = CType(e.ClickedItem, ToolStripMenuItem)
        ' Items that open a submenu do nothing when clicked.
        If ClickedItem.HasDropDownItems Then Return

        CMS_Main.Close()

        ' Names are lowercased before the match, so "mnu_RowAdd" matches "mnu_rowadd". Names that
        ' are not listed fall through with no action.
        Select Case ClickedItem.Name.ToLower

            Case "mnu_cut" : mnu_Cut_Click(sender, e)

            Case "mnu_copy" : mnu_Copy_Click(sender, e)

            Case "mnu_paste" : mnu_Paste_Click(sender, e)

            Case "mnu_rowadd" : mnu_ChenDong_Click(sender, e)

            Case "mnu_rowremove" : mnu_XoaDong_Click(sender, e)

            Case "mnu_rowhide" : mnu_AnDong_Click(sender, e)

            Case "mnu_rowunhide" : mnu_HienDong_Click(sender, e)

            Case "mnu_refilldata"
                ' Only on Yes is the sheet cleared, rebuilt from scratch by _FillData and redrawn
                ' with _Draw.
                If MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf & _
                      "Bạn có chắc chắn muốn phân tích lại hay không?" _
                      , MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "Chú ý") = MsgBoxResult.Yes Then
                    DataClear()
                    _FillData()
                    Dim g As Graphics = Nothing
                    _Draw(g, False)
                End If
        End Select

    End Sub


    'Thực hiện  các hàm xử lý tương ứng có trên contextmenustrip

    Private Sub mnu_Cut_Click(sender As Object, e As System.EventArgs)
        ' Cut changes the sheet, so it redraws; Copy and Paste below do not redraw here.
        Cut()
        Dim g As Graphics = Nothing
        Draw(g)
    End Sub
    Private Sub mnu_Copy_Click(sender As Object, e As System.EventArgs)
        Copy()
    End Sub

    Private Sub mnu_Paste_Click(sender As Object, e As System.EventArgs)
        Paste()
    End Sub
    Private Sub mnu_ChenDong_Click(sender As Object, e As System.EventArgs)
        ' Without a selection nothing is inserted; otherwise the row goes in at the first selected
        ' row index.
        If RangeSelected Is Nothing Then Return
        ThemDongCuoc(RangeSelected.RowIndex, True)

    End Sub
    Private Sub mnu_XoaDong_Click(sender As Object, e As System.EventArgs)

        Try
            If RangeSelected Is Nothing Then Return
            Dim c As String = ""
            ' The message switches to the plural wording when more than one row is selected.
            If RangeSelected.RowCount > 1 Then c = "những "
            If MsgBox("Bạn có chắc chắn muốn xóa " & c & "dòng được chọn?  ", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Dự toán Eta") = MsgBoxResult.Yes Then

                'Ghi nhận vô Undo List dùng cho Undo/Redo
                Dim UnReDoStoreItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

                ' The snapshot is taken before RowRemove so that undo restores the rows. It is the
                ' DataBefore that FillEtaUnReDoItem's "DataTable" case reads.
                UnReDoStoreItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data))

                RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)
                ' The selection shrinks to a single row so it does not span rows that no longer
                ' exist.
                RangeSelected.RowCount = 1
                RefreshScrollMap()
                Dim GridData = AppMain.CurentHM.GridData_CuocOto(True)
                Dim g As Graphics = Nothing
                ' The after-state is cloned and stored only after the removal and redraw, giving
                ' the redo side of the same undo item.
                Draw(g)
                'ĐỂ LƯU VÔ POPUPLIST
                _UnRedo.Store(UnReDoStoreItem, EtaDataTable.mDataTable.Clone(_Data))
            End If
        Catch ex As Exception
            ' A failure in the removal is reported and swallowed, and the undo item is then not
            ' stored.
            BrameNix.mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click")
        End Try
    End Sub

#End Region

End Class

End Namespace
