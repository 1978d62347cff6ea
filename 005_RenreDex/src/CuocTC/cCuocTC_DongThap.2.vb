' Builds the Đồng Tháp manual freight sheet: its grid geometry, the toolbar and bottom panel
' controls, and the right-click menu with its row commands. _SetControls must hand over the host
' controls first, because the toolbar and menu setup read pn_ToolBar, pn_Bottom and CMS_Main.
' Choosing a rate table loads a text file into _BangCuoc, rebuilds the goods groups and transport
' modes, recalculates and repaints. Menu clicks go through one handler that dispatches on the
' item's lower-cased Name. Row deletions are wrapped in undo snapshots of _Data, taken before and
' after.
Imports MiraLio
Imports MiraLio.EtaData
Imports MiraLio.WelroVan
Imports BrameNix
Imports BrameNix.Converts
Imports ZenriRen
Imports MiraLio.TelteTro
Imports BrameNix.mEEr
Imports System.IO
Imports SpreadsheetGear
Imports MiraLio.BaseLib
Imports MiraLio.Interfaces

Namespace CuocTC
    Partial Public Class cCuocTC_DongThap : Inherits cCuocTCSheet : Implements MiraLio.Interfaces.iSoltaVex

#Region "Data Members"

#End Region

#Region "New Initialize"
        Private Sub MakeNew()
            Try

                ' Grid geometry: one height per header row and one width per column, 21 columns in
                ' all. Zero widths give no visible space to the first column and the last six.
                RowHeights = New Integer() {26, 20, 28, 20, 20}
                ColWidths = New Integer() {0, 35, 65, 150, 37, 150, 50, 55, 65, 125, 65, 45, 65, 70, 75, 0, 0, 0, 0, 0, 0}
                GridDotPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot

                SheetView = New cSheetView()
                SheetView.RowHeaderWidth = Me.RowHeaderWidth
                SheetView.ColumnHeaderHeight = Me.ColumnHeaderHeight
                SheetView.StartDataRow = 0

                ' When start-up has failed the method stops here. SheetView then has no columns,
                ' _Infos is left as it was, and MeLoadOK is never set to True.
                If AppMain.StartUpOK = False Then Exit Sub

                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

                ' _Infos is replaced here, so any entries it held before are dropped. The toolbar
                ' later reads its settings from this hash.
                _Infos = New StringHash("")
                _Infos.Add("CotTongCuoc", "O")


                MeLoadOK = True


            Catch ex As Exception
                mEEr.Report(ex, "MakeNew", "", Nothing)
            End Try

        End Sub
#End Region


#Region "ToolBar"

        Private WithEvents cb_CachTinhCuoc As System.Windows.Forms.ComboBox
        Private WithEvents cb_DSBangCuoc As System.Windows.Forms.ComboBox
        Private WithEvents cmd_ThemBangCuoc As System.Windows.Forms.Button
        Private WithEvents cmd_SuaBangCuoc As System.Windows.Forms.Button
        Private WithEvents cmd_TaiBangCuoc As System.Windows.Forms.Button
        Private WithEvents chk_AnVTKoTinhCuoc As System.Windows.Forms.CheckBox
        Private WithEvents chk_TinhCPBocDo As System.Windows.Forms.CheckBox


        Private Sub _Initialize_ToolBar()

            If (Not Me.pn_ToolBar Is Nothing) Then
                With Me.pn_ToolBar
                    ' The shared helper builds the combo boxes and buttons on pn_ToolBar. It is
                    ' given this sheet's calculation-method name, looked up by class name.
                    mCuocTC.Initialize_Controls_Base(pn_ToolBar, cb_CachTinhCuoc, cb_DSBangCuoc, cmd_ThemBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc, mCuocTC.GetTenCachTinhCuocTC("cCuocTC_DongThap"))

                    RefreshDanhMucBangCuoc()

                    Me.cmd_SuaBangCuoc.Visible = True
                    Me.cmd_TaiBangCuoc.Visible = True

                    'Xóa các control khác
                    With Me.pn_Bottom
                        ' Names are gathered first and removed in a second loop, because removing
                        ' controls while enumerating .Controls would change the collection
                        ' mid-loop. Only controls whose AccessibleDescription is "FixedControl"
                        ' survive.
                        Dim zLst As New List(Of String)
                        For Each C As System.Windows.Forms.Control In .Controls
                            If C.AccessibleDescription <> "FixedControl" Then zLst.Add(C.Name)
                        Next

                        For Each s As String In zLst
                            .Controls.RemoveByKey(s)
                        Next
                    End With

                    Dim X As Integer

                    'Tạo chk_AnVTKoTinhCuoc
                    Me.chk_AnVTKoTinhCuoc = New CheckBox
                    With Me.chk_AnVTKoTinhCuoc
                        .Name = "chk_AnVTKoTinhCuoc"
                        .Text = "Ẩn vật tư không tính cước"
                        ' Each saved flag is read from _Infos with False as the default, so a
                        ' missing key leaves the box unchecked.
                        .Checked = ToBool(_Infos.Item("AnVTKoTinhCuoc", False, True), False)
                        .Location = New System.Drawing.Point(12, 1)
                        .Visible = True
                        .AutoSize = True
                        pn_Bottom.Controls.Add(chk_AnVTKoTinhCuoc)
                        ' X tracks the right edge of the last control placed, so each new check
                        ' box starts 3 pixels to its right. For example, a first box ending at 160
                        ' puts the second one at 163.
                        X = .Right
                    End With

                    'Tạo chk_TinhCPBocDo
                    Me.chk_TinhCPBocDo = New CheckBox
                    With Me.chk_TinhCPBocDo
                        .Name = "chk_TinhCPBocDo"
                        .Text = "Có tính chi phí bốc dỡ"
                        ' The field CoTinhChiPhiBocDo takes the saved value as well as the check
                        ' box. It keeps that value even though the box is hidden a few lines
                        ' below.
                        CoTinhChiPhiBocDo = ToBool(_Infos.Item("CoTinhChiPhiBocDo", False, True), False)
                        .Checked = CoTinhChiPhiBocDo
                        .Location = New System.Drawing.Point(X + 3, 1)
                        .Visible = True
                        .AutoSize = True
                        pn_Bottom.Controls.Add(chk_TinhCPBocDo)
                        X = .Right
                    End With

                    Me.cmd_ThemBangCuoc.Visible = False
                    Me.cmd_TaiBangCuoc.Visible = False
                    Me.chk_TinhCPBocDo.Visible = False
                End With
            End If
        End Sub

        Private Sub _SetControls(ByVal zpic_Main As System.Windows.Forms.PictureBox, ByVal ztxt_Focus As System.Windows.Forms.TextBox, ByVal zcb_Focus As System.Windows.Forms.ComboBox, ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, ByVal zpn_ToolBar As System.Windows.Forms.Panel, ByVal zpn_Bottom As System.Windows.Forms.Panel, ByVal zuFormulaBar1 As MiraLio.uFormulaBar)
            ' Stores the host form's controls in this sheet's fields. Call it before
            ' _Initialize_ToolBar or _Initialize_CMS, since both use these fields.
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

        Private Sub cb_CachTinhCuoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_CachTinhCuoc.SelectedIndexChanged
            RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
        End Sub


        Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
            Try
                ' While the lock flag is set, a change of selection loads nothing.
                If Lock_cb_DSBangCuoc_SelectedIndexChanged Then Exit Sub

                ' A SelectedIndex of -1 makes this lookup throw. The Catch below reports the error
                ' and nothing is loaded.
                Dim FileName As String = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
                If FileName = "" Then Exit Sub

                If _Infos Is Nothing Then _Infos = New StringHash("")
                ' The chosen name is saved under TenBangCuocTC before the file is checked, so it
                ' is remembered even when the file does not exist.
                _Infos.Item("TenBangCuocTC", "", True) = FileName

                ' Rate tables are .txt files named after the list entry, in the
                ' CuocVCThuCong\Mau_Chung folder under the data path. For example, entry "A"
                ' resolves to PathData() & "CuocVCThuCong\Mau_Chung\A.txt".
                FileName = ZentaLio.PathData() & "CuocVCThuCong\Mau_Chung\" & FileName & ".txt"
                If File.Exists(FileName) = False Then Exit Sub

                _BangCuoc.Load(FileName)

                ' The order matters: groups and transport modes are rebuilt from the newly loaded
                ' table before CalcAll uses them, and the repaint comes last.
                InitNhomHang()
                InitHinhThucVC()

                CalcAll()

                Dim gr As System.Drawing.Graphics = Nothing
                Draw(gr)
            Catch ex As Exception
                mEEr.Report(ex, "cCuocTC_DongThap.cb_DSBangCuoc_SelectedIndexChanged", "", Nothing)
            End Try
        End Sub

        Private Sub cmd_ThemBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_ThemBangCuoc.Click

        End Sub

        Private Sub cmd_SuaBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_SuaBangCuoc.Click
            Try
                Dim FileName As String = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
                If FileName = "" Then Exit Sub

                FileName = ZentaLio.PathData() & "CuocVCThuCong\Mau_Chung\" & FileName & ".txt"
                If File.Exists(FileName) = False Then Exit Sub

                ' The editor runs modally and is disposed once it closes. The table already held
                ' in _BangCuoc is not reloaded here; only the list of table names is refreshed.
                Dim frm As New frmTextFileEditor
                frm.fileName = FileName
                frm.ShowDialog(My.Forms.Form1)
                frm.Dispose()

                'Refresh danh sách cước
                RefreshDanhMucBangCuoc()


            Catch ex As Exception
                mEEr.Report(ex, "cCuocTC_DongThap.cmd_SuaBangCuoc_Click", "", Nothing)
            End Try
        End Sub


#End Region

#Region "Scale Picturebox"
        Private WithEvents mnu_CopyCungDuong As ToolStripMenuItem
        Private WithEvents mnu_NoiSuyGiaCuoc As ToolStripMenuItem

        Private Sub _Initialize_CMS()
            Try
                ' The base items go in first. Every item added after them is named so that
                ' CMS_Main_ItemClicked can match it by its lower-cased Name.
                mCuocTC.Initialize_CMS_Base(Me.CMS_Main)

                Dim mnu_RowAdd As New ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16)
                mnu_RowAdd.Name = "mnu_RowAdd"
                mnu_RowAdd.ShortcutKeyDisplayString = "Ins"
                CMS_Main.Items.Add(mnu_RowAdd)
                Dim mnu_RowRemove As New ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16)
                mnu_RowRemove.Name = "mnu_RowRemove"
                mnu_RowRemove.ShortcutKeyDisplayString = "F8"
                CMS_Main.Items.Add(mnu_RowRemove)
                CMS_Main.Items.Add(New ToolStripSeparator)

                ' Clicking this parent item does nothing by itself, because the click handler
                ' ignores items that have drop-down children.
                mnu_CopyCungDuong = New ToolStripMenuItem("Sao chép cung đường của...")
                With mnu_CopyCungDuong
                    .Name = "mnu_CopyCungDuong"
                    With .DropDownItems
                        .Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                        .Add(New ToolStripMenuItem("BBBBBBBBBBBBB"))
                    End With
                End With

                CMS_Main.Items.Add(mnu_CopyCungDuong)

                CMS_Main.Items.Add(New ToolStripSeparator)

                Dim mnu_RowHide As New ToolStripMenuItem("Ẩn dòng")
                mnu_RowHide.Name = "mnu_RowHide"
                CMS_Main.Items.Add(mnu_RowHide)
                Dim mnu_RowUnHide As New ToolStripMenuItem("Hiện dòng ẩn")
                mnu_RowUnHide.Name = "mnu_RowUnHide"
                CMS_Main.Items.Add(mnu_RowUnHide)

                CMS_Main.Items.Add(New ToolStripSeparator)

                mnu_NoiSuyGiaCuoc = New ToolStripMenuItem("Lấy giá cước theo phương pháp nội suy")
                With mnu_NoiSuyGiaCuoc
                    .Name = "mnu_NoiSuyGiaCuoc"
                    ' CheckOnClick lets the item toggle its own tick. It starts ticked only when
                    ' PPNoiSuy is TuyenTinh. It has no case in the dispatch below, so a click
                    ' there only closes the menu.
                    .CheckOnClick = True
                    .Checked = (PPNoiSuy = mEnums.PPNoiSuyEnum.TuyenTinh)
                End With
                CMS_Main.Items.Add(mnu_NoiSuyGiaCuoc)

                CMS_Main.Items.Add(New ToolStripSeparator)
                Dim mnu_RefillData As New ToolStripMenuItem("Phân tích lại toàn bộ bảng cước")
                ' The mixed-case name "mnu_ReFillData" still matches the case "mnu_refilldata",
                ' because the handler lower-cases names before comparing.
                mnu_RefillData.Name = "mnu_ReFillData"
                CMS_Main.Items.Add(mnu_RefillData)
            Catch ex As Exception
                mEEr.Report(ex, "_Initialize_CMS", "", Nothing)
            End Try
        End Sub

        Private Sub CMS_Main_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
            ' Separators are skipped before the cast below, since they are not menu items.
            If e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") Then Exit Sub
            Dim tsmi As ToolStripMenuItem = e.ClickedItem
            If tsmi.HasDropDownItems Then Exit Sub

            ' The menu is closed before the action runs, so confirmation boxes do not open on top
            ' of it.
            CMS_Main.Close()
            Select Case tsmi.Name.ToLower
                Case "mnu_cut" : mnu_Cut_Click(sender, e)
                Case "mnu_copy" : mnu_Copy_Click(sender, e)
                Case "mnu_paste" : mnu_Paste_Click(sender, e)
                Case "mnu_rowadd" : mnu_ChenDong_Click(sender, e)
                Case "mnu_rowremove" : mnu_XoaDong_Click(sender, e)
                Case "mnu_rowhide" : mnu_AnDong_Click(sender, e)
                Case "mnu_rowunhide"
                    mnu_HienDong_Click(sender, e)
                Case "mnu_refilldata"
                    If MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf & "Bạn có chắc chắn muốn phân tích lại hay không?", MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo, "Chú ý") = MsgBoxResult.Yes Then
                        ' Only after the user confirms are the data cleared and the sheet rebuilt.
                        ' As the message warns, the user's changes to this rate table are lost.
                        DataClear()
                        RefreshMe()
                    End If
            End Select
        End Sub


        Private Sub mnu_Cut_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Cut changes the cells, so the sheet is repainted afterwards. Copy and Paste below
            ' call no repaint here.
            Cut()

            Dim gr As System.Drawing.Graphics = Nothing
            Draw(gr)
        End Sub


        Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Copy()
        End Sub

        Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Paste()
        End Sub


        Private Sub mnu_ChenDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            If RangeSelected Is Nothing Then Exit Sub

            ' The new row goes at the top row of the current selection.
            ThemDongCuoc(RangeSelected.RowIndex, True)
        End Sub

        Private Sub mnu_XoaDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            Try
                If RangeSelected Is Nothing Then Exit Sub

                Dim a As String = ""
                ' The prefix "những " makes the confirmation message plural when more than one row
                ' is selected.
                If RangeSelected.RowCount > 1 Then a = "những "

                If MsgBox("Bạn có chắc chắn muốn xóa " & a & "dòng được chọn?  ", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Dự toán Eta") <> MsgBoxResult.Yes Then Exit Sub

                Dim val As EtaUnReDo.cEtaUnReDoItem = Nothing
                ' A snapshot of _Data is taken before any row is removed. Together with the
                ' snapshot stored after the removal, it forms the undo item.
                val = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

                RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)
                ' The selection shrinks to one row, because the rows it covered are gone.
                RangeSelected.RowCount = 1
                RefreshScrollMap()
                Dim zGridData = AppMain.CurentHM.GridData_CuocTC(True)

                Dim gr As System.Drawing.Graphics = Nothing
                Draw(gr)

                _UnRedo.Store(val, EtaDataTable.mDataTable.Clone(_Data, ""))

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click", "", Nothing)
            End Try


        End Sub

        Private Sub mnu_AnDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                If RangeSelected Is Nothing Then Exit Sub

                ' The range is inclusive. For example, RowIndex 5 with RowCount 3 hides rows 5 to
                ' 7.
                ShowHideRows(RangeSelected.RowIndex, RangeSelected.RowIndex + RangeSelected.RowCount - 1, True)
                RefreshScrollMap()
                Dim gr As System.Drawing.Graphics = Nothing
                Draw(gr)
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.mnu_AnDong_Click", "", Nothing)
            End Try
        End Sub

        Private Sub mnu_HienDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Try

                ' When no row above the selection has Height >= 0, the selection grows upward to
                ' row 0. For example, RowIndex 3 with RowCount 2 becomes RowIndex 0 with RowCount
                ' 5.
                If RangeSelected.RowIndex > 0 Then
                    Dim arrRow As DataRow() = _Data.Select("(RowIndex<" & RangeSelected.RowIndex & ")AND(Height>=0)")
                    If arrRow Is Nothing Then
                        RangeSelected.RowCount += RangeSelected.RowIndex
                        RangeSelected.RowIndex = 0
                    ElseIf arrRow.Length = 0 Then
                        RangeSelected.RowCount += RangeSelected.RowIndex
                        RangeSelected.RowIndex = 0
                    End If
                End If

                Dim Row0 As Integer = RangeSelected.RowIndex
                Dim Row1 As Integer = RangeSelected.BottomRowIndex
                ' When the selection ends above row 8, the range runs to LastRowIndex. For
                ' example, a selection of rows 0 to 4 shows rows 0 through LastRowIndex.
                If Row1 < 8 Then Row1 = LastRowIndex


                ShowHideRows(Row0, Row1, False)
                RefreshScrollMap()
                Dim gr As System.Drawing.Graphics = Nothing
                Draw(gr)
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.mnu_HienDong_Click", "", Nothing)
            End Try
        End Sub


#End Region

    End Class
End Namespace
