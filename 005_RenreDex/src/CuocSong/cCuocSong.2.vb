' Builds and drives a grid sheet that lists freight rows against a rate table loaded from disk,
' with its own toolbar, bottom options and right-click menu. MakeNew sets the grid geometry and
' seeds _Infos, and _SetControls stores the host's picture box, scroll bars, panels and menu.
' _Initialize_ToolBar and _Initialize_CMS then build on the panels and menu that _SetControls
' assigns. Choosing a rate table in the toolbar loads its file, rebuilds lookups, recalculates
' every row and redraws. Menu commands edit, hide or show rows, and GanCungDuong copies route
' fields from one material's rows onto another's after making their row counts equal.
Imports System.Windows.Forms
Imports MiraLio
Imports BrameNix

Namespace CuocSong
Partial Public Class cCuocSong
    Inherits CuocTC.cCuocTCSheet
    Implements MiraLio.Interfaces.iSoltaVex
   
    ''' <summary>
    ''' Sets the fixed layout: five row heights and 22 column widths, where the first column and the
    ''' last six have width zero. It also creates the sheet view and a fresh _Infos holding
    ''' CotTongCuoc = "P", and sets MeLoadOK once everything succeeds.
    ''' </summary>
    Private Sub MakeNew()
        Try
            RowHeights = {26, 20, 28, 20, 20}
            ColWidths = {0, 35, 60, 200, 40, 55, 55, 75, 50, 40, 45, 60, 45, 70, 70, 70, 0, 0, 0, 0, 0, 0}
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            SheetView = New cSheetView
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = 0
            ' When StartUpOK is false the method returns here, so SetColumns never runs, _Infos is
            ' not created and MeLoadOK keeps whatever value it had.
            If Not StartUpOK Then Exit Sub
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

            ' Each call replaces _Infos, so any settings stored in it earlier are dropped.
            _Infos = New MiraLio.EtaData.StringHash()
            _Infos.Add("CotTongCuoc", "P")

            MeLoadOK = True
        Catch ex As Exception
            mEEr.Report(ex, "MakeNew")
        End Try
    End Sub

#Region " Toolbar - Title "
    Private WithEvents cb_CachTinhCuocSong As System.Windows.Forms.ComboBox
    Private WithEvents cb_DSBangCuoc As System.Windows.Forms.ComboBox
    Private WithEvents cmd_ThemBangCuoc As System.Windows.Forms.Button
    Private WithEvents cmd_SuaBangCuoc As System.Windows.Forms.Button
    Private WithEvents cmd_TaiBangCuoc As System.Windows.Forms.Button
    Private WithEvents chk_AnVTKoTinhCuoc As System.Windows.Forms.CheckBox
    Private WithEvents chk_TinhCPBocDo As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Only runs when pn_ToolBar is set. It wires the toolbar combos and buttons, fills the
    ''' rate-table list, then rebuilds the bottom panel's option check boxes from the values saved
    ''' in _Infos.
    ''' </summary>
    Private Sub _Initialize_ToolBar()
        Dim Y As Integer
        If (pn_ToolBar Is Nothing = False) Then
            With pn_ToolBar
                Initialize_Controls_Base(pn_ToolBar, cb_CachTinhCuocSong, cb_DSBangCuoc, cmd_ThemBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc)
                RefreshDanhMucBangCuoc()
                cmd_ThemBangCuoc.Visible = False
                cmd_SuaBangCuoc.Visible = True
                cmd_TaiBangCuoc.Visible = True
            End With
            With pn_Bottom
                Dim iRemoves As New List(Of String)
                ' Names are collected first and removed in a second loop, because removing from
                ' Controls while enumerating it would break the enumeration. Only controls whose
                ' AccessibleDescription is "FixedControl" survive.
                For Each Ctrl As Control In .Controls
                    If Ctrl.AccessibleDescription <> "FixedControl" Then iRemoves.Add(Ctrl.Name)
                Next
                For Each iK As String In iRemoves
                    .Controls.RemoveByKey(iK)
                Next

                chk_AnVTKoTinhCuoc = New CheckBox
                With chk_AnVTKoTinhCuoc
                    .Name = "chk_AnVTKoTinhCuoc"
                    .Text = "Ẩn vật tư không tính cước"
                    ' A missing or unconvertible setting falls back to False, so the box starts
                    ' unchecked.
                    .Checked = Converts.ToBool(_Infos("AnVTKoTinhCuoc", False, True), False)
                    .Location = New Drawing.Point(12, 1)
                    .Visible = True
                    .AutoSize = True
                End With
                pn_Bottom.Controls.Add(chk_AnVTKoTinhCuoc)
                ' Y keeps the right edge of the last check box so the next one sits 3 pixels after
                ' it; if the first box ends at x = 160, the second starts at 163.
                Y = chk_AnVTKoTinhCuoc.Right

                chk_TinhCPBocDo = New CheckBox
                With chk_TinhCPBocDo
                    .Name = "chk_TinhCPBocDo"
                    .Text = "Có tính chi phí bốc dỡ"
                    ' The stored flag goes into CoTinhChiPhiBocDo as well as into the check box,
                    ' so the sheet's state matches the box before any click.
                    CoTinhChiPhiBocDo = Converts.ToBool(_Infos("CoTinhChiPhiBocDo", False, True), False)
                    .Checked = CoTinhChiPhiBocDo
                    .Location = New Drawing.Point(Y + 3, 1)
                    .Visible = True
                    .AutoSize = True
                End With
                pn_Bottom.Controls.Add(chk_TinhCPBocDo)
                Y = chk_TinhCPBocDo.Right

            End With
        End If
    End Sub

    ''' <summary>
    ''' Only stores references; the toolbar, bottom panel and menu builders read these fields, so
    ''' this has to run before them.
    ''' </summary>
    Private Sub _SetControls(ByVal zpic_Main As System.Windows.Forms.PictureBox, _
            ByVal ztxt_Focus As System.Windows.Forms.TextBox, _
            ByVal zcb_Focus As System.Windows.Forms.ComboBox, _
            ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, _
            ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, _
            ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, _
            ByVal zpn_ToolBar As System.Windows.Forms.Panel, _
            ByVal zpn_Bottom As System.Windows.Forms.Panel, _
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
    ''' Records the new calculation mode on CurentHM, then refills the rate-table list, since the
    ''' list and the file extension depend on that mode.
    ''' </summary>
    Private Sub cb_CachTinhCuocSong_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_CachTinhCuocSong.SelectedIndexChanged
        Try
            CurentHM.VL_CachTinhCuocSong = cb_CachTinhCuocSong.Text
            RefreshDanhMucBangCuoc()
        Catch ex As Exception
            mEEr.Report(ex, "cCuocSong.cb_DSBangCuoc_SelectedIndexChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Lock_cb_DSBangCuoc_SelectedIndexChanged lets other code change the selection without loading
    ''' a file. An empty name stops before _Infos is touched.
    ''' </summary>
    Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
        Try
            If Lock_cb_DSBangCuoc_SelectedIndexChanged Then Exit Sub
            Dim sName As String = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
            If sName = "" Then Exit Sub

            If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash()
            ' The chosen name is saved in _Infos even if the file turns out not to exist below.
            _Infos.Item("TenBangCuocSong") = sName
            Dim sExtent As String = ".cse"
            ' The extension is ".csn" only when the mode equals the second entry of
            ' DSCachTinhCuocSong, and ".cse" otherwise. For example, name "A" in that mode gives
            ' PathData & "CuocVCSong\A.csn".
            If CurentHM.VL_CachTinhCuocSong = DSCachTinhCuocSong(1) Then sExtent = ".csn"
            sName = ZentaLio.PathData & "CuocVCSong\" & sName & sExtent

            ' A missing file ends the handler silently, leaving the current table, calculations
            ' and drawing unchanged.
            If IO.File.Exists(sName) = False Then Exit Sub
            ' After the load, the two Init calls and CalcAll run in that order before the redraw,
            ' so every row is recalculated against the new table.
            _BangCuoc.Load(sName)
            InitBacHang()
            InitLoaiDuong()
            CalcAll()
            Dim zg As Drawing.Graphics = Nothing
            Draw(zg)
        Catch ex As Exception
            mEEr.Report(ex, "cCuocSong.cb_DSBangCuoc_SelectedIndexChanged")
        End Try
    End Sub

    Private Sub cmd_ThemBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_ThemBangCuoc.Click
    End Sub
    ''' <summary>
    ''' Builds the same path as the selection handler and opens the editor modally. It then calls
    ''' the selection handler directly so the edited file is reloaded, recalculated and redrawn.
    ''' </summary>
    Private Sub cmd_SuaBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_SuaBangCuoc.Click
        Try
            Dim sName As String = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
            If sName = "" Then Exit Sub
            Dim sExtent As String = ".cse"
            If CurentHM.VL_CachTinhCuocSong = DSCachTinhCuocSong(1) Then sExtent = ".csn"
            sName = ZentaLio.PathData() & "CuocVCSong\" & sName & sExtent
            If IO.File.Exists(sName) = False Then Exit Sub

            Dim f As New frmCuocSongEditorX
            f.fileName = sName
            f.ShowDialog()
            cb_DSBangCuoc_SelectedIndexChanged(Nothing, Nothing)

        Catch ex As Exception
            mEEr.Report(ex, "cCuocSong.cmd_SuaBangCuoc_Click")
        End Try
    End Sub
#End Region

#Region " CMS - Phần nhấp chuột phải "
    Private WithEvents mnu_CopyCungDuong As ToolStripMenuItem

    ''' <summary>
    ''' Item Name values matter: CMS_Main_ItemClicked dispatches on them in lower case, so a renamed
    ''' item stops working.
    ''' </summary>
    Private Sub _Initialize_CMS()
        Try
            Initialize_CMS_Base(CMS_Main)
            With CMS_Main
                Dim mnu As ToolStripMenuItem

                mnu = New ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16)
                mnu.Name = "mnu_RowAdd" : mnu.ShortcutKeyDisplayString = "Ins"
                .Items.Add(mnu)
                mnu = New ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16)
                mnu.Name = "mnu_RowRemove" : mnu.ShortcutKeyDisplayString = "F8"
                .Items.Add(mnu)

                .Items.Add(New ToolStripSeparator)
                'GANCUNGDUONG
                mnu_CopyCungDuong = New ToolStripMenuItem("Sao chép cung đường của...")
                With mnu_CopyCungDuong
                    .Name = "mnu_CopyCungDuong"
                    .DropDownItems.Add(New ToolStripMenuItem("AAAAAAAAAAAA"))
                    .DropDownItems.Add(New ToolStripMenuItem("BBBBBBBBBBBBB"))
                End With
                .Items.Add(mnu_CopyCungDuong)

                .Items.Add(New ToolStripSeparator)
                mnu = New ToolStripMenuItem("Ẩn dòng") : mnu.Name = "mnu_RowHide" : .Items.Add(mnu)
                mnu = New ToolStripMenuItem("Hiện dòng ẩn") : mnu.Name = "mnu_RowUnHide" : .Items.Add(mnu)

                .Items.Add(New ToolStripSeparator)
                mnu = New ToolStripMenuItem("Phân tích lại toàn bộ bảng cước") : mnu.Name = "mnu_ReFillData" : .Items.Add(mnu)
            End With
        Catch ex As Exception
            mEEr.Report(ex, "_Initialize_CMS")
        End Try
    End Sub

    ''' <summary>
    ''' Separators are skipped by type name, and items with drop-down children are ignored so
    ''' clicking them only opens the submenu. The menu is closed before the action runs, and the
    ''' dispatch compares the lower-cased Name, so "mnu_RowAdd" matches "mnu_rowadd".
    ''' </summary>
    Private Sub CMS_Main_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
        If e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") Then Exit Sub

        Dim oItem As ToolStripMenuItem = e.ClickedItem
        If oItem.HasDropDownItems Then Exit Sub

        CMS_Main.Close()
        Select Case oItem.Name.ToLower
            Case "mnu_cut" : mnu_Cut_Click(sender, e)
            Case "mnu_copy" : mnu_Copy_Click(sender, e)
            Case "mnu_paste" : mnu_Paste_Click(sender, e)
            Case "mnu_rowadd" : mnu_ChenDong_Click(sender, e)
            Case "mnu_rowremove" : mnu_XoaDong_Click(sender, e)
            Case "mnu_rowhide" : mnu_AnDong_Click(sender, e)
            Case "mnu_rowunhide" : mnu_HienDong_Click(sender, e)

            ' After the user confirms, DataClear followed by RefreshMe rebuilds the whole table
            ' and discards the user's edits.
            Case "mnu_refilldata"
                Dim sTB As String = "Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf _
                                    & "Bạn có chắc chắn muốn phân tích lại hay không?"
                If MsgBox(sTB, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "Chú ý") = vbYes Then
                    DataClear()
                    RefreshMe()
                End If

            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Cut changes the grid, so it is followed by a redraw; Copy and Paste below call no redraw
    ''' here.
    ''' </summary>
    Private Sub mnu_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Cut()
        Dim zg As Drawing.Graphics = Nothing
        Draw(zg)
    End Sub
    Private Sub mnu_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Copy()
    End Sub
    Private Sub mnu_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Paste()
    End Sub
    ''' <summary>
    ''' Inserts a rate row at the first selected row; nothing happens without a selection.
    ''' </summary>
    Private Sub mnu_ChenDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If RangeSelected Is Nothing Then Exit Sub
        ThemDongCuoc(RangeSelected.RowIndex)
    End Sub
    ''' <summary>
    ''' The confirmation wording turns plural when more than one row is selected. A clone of _Data
    ''' is taken before the removal and another after it, and the pair is stored in _UnRedo so the
    ''' deletion can be undone and redone.
    ''' </summary>
    Private Sub mnu_XoaDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If RangeSelected Is Nothing Then Exit Sub
            Dim s As String = ""
            If RangeSelected.RowCount > 1 Then s = "những "
            If MsgBox("Bạn có chắc chắn muốn xóa " & s & "dòng được chọn?  ", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Dự toán Eta") <> MsgBoxResult.Yes Then Exit Sub

            Dim zUnRedo As EtaUnReDo.cEtaUnReDoItem = Nothing
            zUnRedo = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

            RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)
            ' After the removal the selection shrinks to a single row so it cannot point past the
            ' remaining rows.
            RangeSelected.RowCount = 1

            RefreshScrollMap()
            Dim zGridData = CurentHM.GridData_CuocSong(True)
            Draw()

            _UnRedo.Store(zUnRedo, EtaDataTable.mDataTable.Clone(_Data))
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click")
        End Try
    End Sub

    Private Sub mnu_AnDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If RangeSelected Is Nothing Then Exit Sub
            ' Hides the rows from the selection's first row to its last, inclusive; with RowIndex
            ' 4 and RowCount 3 that is rows 4 to 6.
            ShowHideRows(RangeSelected.RowIndex, RangeSelected.RowIndex + RangeSelected.RowCount - 1, True)
            RefreshScrollMap()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocSong.mnu_AnDong_Click")
        End Try
    End Sub
    Private Sub mnu_HienDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' If no visible row (Height >= 0) lies above the selection, the selection is stretched
            ' up to row 0 so hidden rows at the top are shown too. For example, RowIndex 3 and
            ' RowCount 2 with rows 0-2 hidden becomes RowIndex 0 and RowCount 5.
            If RangeSelected.RowIndex > 0 Then
                Dim drs As DataRow() = _Data.Select("(RowIndex<" & RangeSelected.RowIndex & ")AND(Height>=0)")
                If drs Is Nothing Then
                    RangeSelected.RowCount += RangeSelected.RowIndex
                    RangeSelected.RowIndex = 0
                ElseIf drs.Length = 0 Then
                    RangeSelected.RowCount += RangeSelected.RowIndex
                    RangeSelected.RowIndex = 0
                End If
            End If

            Dim iTop As Integer = RangeSelected.RowIndex
            Dim iBot As Integer = RangeSelected.BottomRowIndex
            ' A bottom index below 8 is widened to LastRowIndex, so everything from iTop to the
            ' last row is shown.
            If iBot < 8 Then iBot = LastRowIndex
            ShowHideRows(iTop, iBot, False)
            RefreshScrollMap()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridCuocSong.mnu_HienDong_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Makes the target material's rows (VTDRs) as many as the source rows (NguonDRs). It then
    ''' copies NguonMua, LoaiSong, HSLoaiSong and CuLy pairwise in RowIndex order.
    ''' </summary>
    Private Sub GanCungDuong(ByVal NguonDRs() As DataRow, ByVal VTDRs() As DataRow)
        Try
            If VTDRs Is Nothing Then Exit Sub
            ' The sign of dLen picks the branch. For example, 5 target rows and 3 source rows give
            ' dLen = 2, so VTDRs(4) and VTDRs(3) are removed.
            Dim dLen As Integer = VTDRs.Length - NguonDRs.Length
            If dLen > 0 Then
                ' The target material's extra rows are removed from its end.
                For jj As Integer = VTDRs.Length - 1 To NguonDRs.Length Step -1
                    RowRemove(CInt(VTDRs(jj).Item("RowIndex")))
                Next
                RangeSelected.RowCount = 1
                RefreshScrollMap()
            ElseIf dLen < 0 Then
                ' When the target is short, -dLen rows are inserted at the first target row's
                ' RowIndex; 2 target rows and 4 source rows give two inserts.
                For jj As Integer = 1 To -dLen
                    Dim zRowIndex As Integer = VTDRs(0).Item("RowIndex")
                    ThemDongCuoc(zRowIndex, False)
                Next
            End If

            ' The target rows are fetched again because inserts and removals changed them,
            ' matching MSVT, TenVT and DVTinh with single quotes doubled for the filter syntax.
            ' Sorting by RowIndex lines them up with the source order.
            VTDRs = _Data.Select("(MSVT='" & VTDRs(0).Item("MSVT").ToString.Replace("'", "''") & "')AND(TenVT='" & VTDRs(0).Item("TenVT").ToString.Replace("'", "''") & "')AND(DVTinh='" & VTDRs(0).Item("DVTinh").ToString.Replace("'", "''") & "')", "RowIndex")
            If VTDRs Is Nothing Then Exit Sub
            ' If the counts still differ, nothing is copied, but AcceptChanges below still runs.
            If VTDRs.Length = NguonDRs.Length Then
                For jj As Integer = 0 To NguonDRs.Length - 1
                    VTDRs(jj).Item("NguonMua") = NguonDRs(jj).Item("NguonMua")
                    VTDRs(jj).Item("LoaiSong") = NguonDRs(jj).Item("LoaiSong")
                    VTDRs(jj).Item("HSLoaiSong") = NguonDRs(jj).Item("HSLoaiSong")
                    VTDRs(jj).Item("CuLy") = NguonDRs(jj).Item("CuLy")
                Next
            End If
            ' Commits all pending row changes in _Data, so none of them stays flagged as modified
            ' afterwards.
            _Data.AcceptChanges()
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocSong.GanCungDuong")
        End Try
    End Sub

#End Region

End Class
End Namespace
