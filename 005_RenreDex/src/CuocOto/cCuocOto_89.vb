' A grid sheet for road freight charges that loads a chosen rate table from a .CVC file and
' recalculates its rows. MakeNew sets the grid's row and column sizes and creates _Infos, which
' the toolbar then reads for its check boxes. _SetControls must run before _Initialize_ToolBar and
' _Initialize_CMS, because those work on pn_ToolBar, pn_Bottom and CMS_Main. When a rate table is
' picked, the file is loaded, its lookups are rebuilt, it is saved back and table-specific tweaks
' are applied, then CalcAll and Draw refresh the sheet. Undo and redo restore a whole DataTable
' snapshot into _Data.
Imports RenreDex.CacChiPhi
Imports GalvoZa
Imports ZENDARIA.Forms

Namespace CuocOto
Partial Public Class cCuocOto_89
    Inherits cCuocOtoSheet
    Implements MiraLio.Interfaces.iSoltaVex

#Region " Form Events "
    ''' <summary>
    ''' Only "DataTable" items are applied: undo takes DataBefore, redo takes DataAfter, and the
    ''' result of mDataTable.Clone replaces _Data with a return of True. Every other listed type, an
    ''' unknown type, or a Nothing snapshot returns the Boolean default False.
    ''' </summary>
    Private Function FillZendariaUnReDoItem(ByVal Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
        Select Case Item.Type
            Case "DataTable"
                Dim dt As DataTable
                If IsUndo Then
                    dt = Item.DataBefore
                Else
                    dt = Item.DataAfter
                End If
                If dt IsNot Nothing Then
                    _Data = MiraLio.EtaDataTable.mDataTable.Clone(dt)
                    Return True
                End If
            Case "CellChanged"
            Case "RangeChanged"
            Case "DiscreteColumnsRangeChanged"
            Case "Sheet"
            Case "RowInsert"
            Case "RowRemove"
            Case "ColumnInsert"
            Case "ColumnRemove"
        End Select
    End Function

    Private Sub MakeNew()
        Try

            ' Five fixed heights for the top rows of the sheet.
            RowHeights = {26, 20, 28, 20, 20}

            ' 31 column widths, one per grid column, where entries of 0 give that column no width;
            ' SetColumns below consumes this array.
            ColWidths = {0, 35, 70, 100, 37, 48, 43, 45, 50, 120, 45, 50, 40, 40, 50, 55, 55, 0, 0, 0, 0, 0, 0, 60, 80, 0, 0, 0, 0, 0, 0}
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot

            SheetView = New MiraLio.cSheetView
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = 0

            ' If startup failed, SetColumns is not run, _Infos is not created here and MeLoadOK
            ' stays unset.
            If Not AppMain.StartUpOK Then Exit Sub

            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

            _Infos = New MiraLio.EtaData.StringHash
            ' _Infos holds the sheet's key/value settings, which the toolbar and the rate-table
            ' handler read and write.
            _Infos.Add("CotTongCuoc", "Y")

            ' Only the province text "Quảng Bình" switches interpolation to Can_Duoi; any other
            ' province keeps the current PPNoiSuy.
            Select Case Form1.UToolBar1.cb_TinhTP.Text
                Case "Quảng Bình"
                    PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.Can_Duoi
            End Select

            ' Reached only when nothing above threw; an exception is reported and leaves MeLoadOK
            ' unset.
            MeLoadOK = True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "MakeNew")
        End Try

    End Sub

#End Region

#Region " ToolBar"

    Private WithEvents cb_CachTinhCuocOto As ComboBox
    Private WithEvents cmd_SuaBangCuoc As Button
    Private WithEvents cmd_TaiBangCuoc As Button
    Private WithEvents chk_AnVTKoTinhCuoc As CheckBox
    Private WithEvents chk_TinhCPBocDo As CheckBox

    Private Sub _Initialize_ToolBar()
        Dim x As Integer
        If pn_ToolBar Is Nothing Then Exit Sub

        With pn_ToolBar
            Dim i As Integer
            ' Replaces a partial CachTinhCuocOto with the first full entry of DSCachTinhCuocOto
            ' that contains it; if none matches, the value is left as it was.
            For i = 0 To mCuocOto.DSCachTinhCuocOto.Length - 1
                If mCuocOto.DSCachTinhCuocOto(i).Contains(CachTinhCuocOto) Then
                    CachTinhCuocOto = mCuocOto.DSCachTinhCuocOto(i)
                    Exit For
                End If
            Next

            ' The shared helper builds the method combo, rate-table list and buttons on the
            ' toolbar panel, and the list is then filled by RefreshDanhMucBangCuoc.
            mCuocOto.Initialize_Controls_Base(pn_ToolBar, cb_CachTinhCuocOto, cb_DSBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc, CachTinhCuocOto)
            RefreshDanhMucBangCuoc()
            cmd_TaiBangCuoc.Visible = True


            With pn_Bottom
                ' Names are gathered first and removed afterwards, so the Controls collection is
                ' not changed while For Each walks it. Only controls marked "FixedControl"
                ' survive, which keeps repeated calls from stacking duplicate check boxes.
                Dim RemoveList As New List(Of String)
                For Each v As Control In .Controls
                    If v.AccessibleDescription <> "FixedControl" Then RemoveList.Add(v.Name)
                Next
                For Each item As String In RemoveList
                    .Controls.RemoveByKey(item)
                Next

                chk_AnVTKoTinhCuoc = New CheckBox
                With chk_AnVTKoTinhCuoc
                    .Name = "chk_AnVTKoTinhCuoc"
                    .Text = "Ẩn vật tư không tính cước"
                    ' The box starts from the flag stored in _Infos, converted with ToBool.
                    .Checked = BrameNix.Converts.ToBool(_Infos.Item("AnVTKoTinhCuoc", False, True))
                    .Location = New Point(12, 1)
                    .Visible = True
                    .AutoSize = True
                    pn_Bottom.Controls.Add(chk_AnVTKoTinhCuoc)
                    x = .Right
                End With

                chk_TinhCPBocDo = New CheckBox
                With chk_TinhCPBocDo
                    .Name = "chk_TinhCPBocDo"
                    .Text = "Có tính chi phí bốc dỡ"
                    ' The field is set from the same stored flag, so the calculation and the check
                    ' box start out agreeing.
                    CoTinhChiPhiBocDo = BrameNix.Converts.ToBool(_Infos.Item("CoTinhChiPhiBocDo", False, True))
                    .Checked = CoTinhChiPhiBocDo
                    ' Placed 3 pixels right of the first box, whose Right already reflects
                    ' AutoSize because it was added to the panel above.
                    .Location = New Point(chk_AnVTKoTinhCuoc.Right + 3, 1)
                    .Visible = True
                    .AutoSize = True
                    pn_Bottom.Controls.Add(chk_TinhCPBocDo)
                    x = .Right
                End With

            End With
        End With

    End Sub

    ''' <summary>
    ''' Takes the host form's controls and stores them in the sheet's own fields, which the toolbar
    ''' and menu initializers and the event handlers use.
    ''' </summary>
    Private Sub _SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox, _
                           ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, ByVal zCMS_Main As ContextMenuStrip, _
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

    Private Sub cb_CachTinhCuocOto_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_CachTinhCuocOto.SelectedIndexChanged
        ' Passes the method change on to whoever handles ToolBar_Item_SelectedIndexChanged.
        RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
        Try
            ' The lock lets code refill the combo without reloading a rate table on every index
            ' change.
            If Lock_cb_DSBangCuoc_SelectedIndexChanged Then Exit Sub
            ' With no selection, SelectedIndex is -1 and Items.Item throws, so the error is
            ' reported by the Catch below.
            Dim TenBangCuoc As String = CStr(cb_DSBangCuoc.Items.Item(cb_DSBangCuoc.SelectedIndex))
            If TenBangCuoc = "" Then Exit Sub
            If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash
            ' The chosen name is stored before the file check, so it is kept even when the file
            ' does not exist.
            _Infos.Item("TenBangCuocOto", , True) = TenBangCuoc

            ' For a table named "X" this builds PathData & "CuocVC\X.CVC".
            Dim PathSheet As String = BrameNix.ZentaLio.PathData & "CuocVC\" & TenBangCuoc & ".CVC"
            If Not System.IO.File.Exists(PathSheet) Then Exit Sub

            _BangCuoc.Load(PathSheet)

            ' These rebuild the cargo class, road type and transport mode data from the loaded
            ' table, and whatever state _BangCuoc then holds is saved back to the same file.
            InitBacHang()
            InitLoaiDuong()
            InitHinhThucVC()

            _BangCuoc.Save(PathSheet)

            ' This match is case-sensitive, while the BacKan check lowercases both sides and so
            ' ignores case. For the CaoBang table, data row 4 has its total charge set to 0 when
            ' that row exists.
            If PathSheet.Contains("CaoBang_QD01_") Then
                Dim r = DataRow(4)
                If r IsNot Nothing Then
                    r.Item(ColIndex_TongCuoc) = 0
                End If
            ElseIf PathSheet.ToLower.EndsWith("\BacKan_QD1682_2011.CVC".ToLower) Then
                ' VAT becomes 0.1 only while it is 0, so a non-zero rate already set is kept.
                If ThueVAT = 0 Then
                    ThueVAT = 0.1
                End If
            End If

            ' Recalculate before drawing so the grid shows values from the new table.
            CalcAll()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_89.cb_DSBangCuoc_SelectedIndexChanged")
        End Try
    End Sub

    Private Sub cmd_SuaBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_SuaBangCuoc.Click

    End Sub

#End Region

#Region "CMS"

    Private WithEvents mnu_CopyCungDuong As ToolStripMenuItem
    Private WithEvents mnu_NoiSuyGiaCuoc As ToolStripMenuItem
    Private WithEvents mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc As ToolStripMenuItem

    Private Sub _Initialize_CMS()
        Try
            mCuocOto.Initialize_CMS_Base(CMS_Main)
            With CMS_Main
                Dim mnu As ToolStripMenuItem

                ' Names matter: CMS_Main_ItemClicked dispatches on the lowercased Name, so
                ' "mnu_RowAdd" is handled as "mnu_rowadd".
                mnu = New Windows.Forms.ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16)
                mnu.Name = "mnu_RowAdd"
                mnu.ShortcutKeyDisplayString = "Ins"
                .Items.Add(mnu)

                mnu = New Windows.Forms.ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16)
                mnu.Name = "mnu_RowRemove"
                mnu.ShortcutKeyDisplayString = "F8"
                .Items.Add(mnu)

                .Items.Add(New System.Windows.Forms.ToolStripSeparator)

                mnu_CopyCuoctuHM = New ToolStripMenuItem("Sao chép cước từ HM khác...")
                With mnu_CopyCuoctuHM
                    .Name = "mnu_CopyCuoctuHM"
                    ' Giving the item a dropdown entry makes it open as a submenu, and ItemClicked
                    ' ignores items that have dropdown items.
                    .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                End With
                .Items.Add(mnu_CopyCuoctuHM)


                mnu_CopyCungDuong = New ToolStripMenuItem("Sao chép cung đường của...")
                With mnu_CopyCungDuong
                    .Name = "mnu_CopyCungDuong"
                    .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                    .DropDownItems.Add(New ToolStripMenuItem("BBBBBBBBBBBBB"))
                End With
                .Items.Add(mnu_CopyCungDuong)


                .Items.Add(New System.Windows.Forms.ToolStripSeparator)

                mnu = New Windows.Forms.ToolStripMenuItem("Ẩn dòng")
                mnu.Name = "mnu_RowHide"
                .Items.Add(mnu)
                mnu = New Windows.Forms.ToolStripMenuItem("Hiện dòng ẩn")
                mnu.Name = "mnu_RowUnHide"
                .Items.Add(mnu)

                .Items.Add(New System.Windows.Forms.ToolStripSeparator)

                mnu_NoiSuyGiaCuoc = New ToolStripMenuItem("Lấy giá cước theo phương pháp nội suy")
                With mnu_NoiSuyGiaCuoc
                    .Name = "mnu_NoiSuyGiaCuoc"
                    .CheckOnClick = True
                    ' Checked only for linear interpolation; after MakeNew picks Can_Duoi for
                    ' Quảng Bình, the item starts unchecked.
                    .Checked = PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                End With
                .Items.Add(mnu_NoiSuyGiaCuoc)

                mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc = New ToolStripMenuItem("Giữ nguyên giá cước các VL đã tính cước")
                With mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc
                    .Name = "mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc"
                    ' Its checked state is reloaded from the current project's properties every
                    ' time the menu opens.
                    .CheckOnClick = True
                End With
                .Items.Add(mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc)

                .Items.Add(New System.Windows.Forms.ToolStripSeparator)

                mnu = New Windows.Forms.ToolStripMenuItem("Phân tích lại toàn bộ bảng cước")
                mnu.Name = "mnu_ReFillData"
                .Items.Add(mnu)
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "_Initialize_CMS")
        End Try
    End Sub

    Private Sub CMS_Main_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CMS_Main.Opening
        Try
            ' The property is read as a string with "False" as its fallback, then converted by
            ' CBool.
            mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc.Checked = CBool(AppMain.CurentHM.getProperties.Item("GiuNguyenGiaCuocCacVLDaTinhCuoc", "False"))
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "CMS_Main_Opening")
        End Try
    End Sub

    Private Sub CMS_Main_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
        ' Separators are skipped by type name, because the cast below to ToolStripMenuItem fails
        ' for them.
        If e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") = False Then
            Dim mnu = CType(e.ClickedItem, ToolStripMenuItem)
            ' Only leaf items act; a click on a submenu parent just returns.
            If mnu.HasDropDownItems Then Exit Sub

            ' The menu closes before the chosen action runs.
            Me.CMS_Main.Close()

            Select Case mnu.Name.ToLower
                Case "mnu_cut" : mnu_Cut_Click(sender, e)
                Case "mnu_copy" : mnu_Copy_Click(sender, e)
                Case "mnu_paste" : mnu_Paste_Click(sender, e)
                Case "mnu_rowadd" : mnu_ChenDong_Click(sender, e)
                Case "mnu_rowremove" : mnu_XoaDong_Click(sender, e)
                Case "mnu_rowhide" : mnu_AnDong_Click(sender, e)
                Case "mnu_rowunhide" : mnu_HienDong_Click(sender, e)
                Case "mnu_refilldata"
                    ' Clearing and re-analysis happen only on Yes, because DataClear throws away
                    ' the user's edits to the table.
                    If MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf & "Bạn có chắc chắn muốn phân tích lại hay không?", vbYesNo + vbQuestion + vbCritical, "Chú ý") = MsgBoxResult.Yes Then
                        DataClear()
                        RefreshMe()
                    End If
            End Select
        End If
    End Sub

    Private Sub mnu_Cut_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The cut changes the sheet, so it is redrawn; Copy below leaves the data unchanged and
        ' does not redraw.
        Cut()
        Draw()
    End Sub
    Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Copy()
    End Sub
    Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Paste needs a selection. The whole sheet is recalculated afterwards, so every pasted
        ' row is updated.
        If RangeSelected Is Nothing Then Exit Sub
        Paste()
        CalcAll()
        Draw()
    End Sub


#End Region


End Class
End Namespace
