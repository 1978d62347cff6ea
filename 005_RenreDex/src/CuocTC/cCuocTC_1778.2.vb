' Partial class for a freight-rate sheet with one fixed layout. It sets up the grid, the toolbar,
' the bottom-panel check boxes and the context menu. It also handles choosing and editing a rate
' table, inserting, deleting, hiding and showing rows, and copying route rows from one material to
' another. Choosing a table name loads a text file from the data folder, rebuilds the data derived
' from it, recalculates and redraws. Settings such as the table name and the check-box flags live
' in _Infos, rows live in _Data, and RangeSelected drives every row command. The initialisers work
' on the panels and menu handed in through _SetControls.
Imports MiraLio
Imports MiraLio.Interfaces
Imports MiraLio.EtaUnReDo
Imports BrameNix
Imports System.IO
Namespace CuocTC
Partial Public Class cCuocTC_1778 : Inherits cCuocTCSheet : Implements iSoltaVex

    Private Sub MakeNew()
        Try

            RowHeights = New Integer() {26, 20, 28, 20, 20}
            ' There are 24 widths, one per column; the first and the last six are zero width.
            ColWidths = New Integer() {0, 35, 65, 150, 37, 190, 50, 55, 120, 55, 125, 42, 42, 42, 45, 50, 65, 75, 0, 0, 0, 0, 0, 0}
            'Bắt đầu thiết lập bảng
            Me.GridDotPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot

            SheetView = New cSheetView
            SheetView.RowHeaderWidth = RowHeaderWidth ' tiêu đề dòng
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight 'cao của dòng tiêu đề cột
            SheetView.StartDataRow = 0

            ' Returning here skips SetColumns, so _Infos is not recreated and MeLoadOK is not set
            ' when startup has not completed.
            If Not AppMain.StartUpOK Then Exit Sub

            SheetView.SetColumns(ColWidths, Me.RowHeaderWidth, StartColumn)
            '' Thiết lập thông tin lưu trữ
            _Infos = New EtaData.StringHash("")
            ' _Infos is replaced by a fresh hash, so afterwards CotTongCuoc = "R" is the only
            ' stored setting; the toolbar and table handlers later read and write other keys in
            ' it.
            _Infos.Add("CotTongCuoc", "R")
            MeLoadOK = True
        Catch ex As Exception
            ' The error is reported and not rethrown, so a failure before MeLoadOK = True leaves
            ' the flag unset.
            mEEr.Report(ex, "MakeNew", "", Nothing)
        End Try
    End Sub
#Region "Toolbar"
    Private WithEvents cb_CachTinhCuoc As System.Windows.Forms.ComboBox
    Private WithEvents cb_DSBangCuoc As System.Windows.Forms.ComboBox
    Private WithEvents cmd_ThemBangCuoc As System.Windows.Forms.Button
    Private WithEvents cmd_SuaBangCuoc As System.Windows.Forms.Button
    Private WithEvents cmd_TaiBangCuoc As System.Windows.Forms.Button
    Private WithEvents chk_AnVTKoTinhCuoc As System.Windows.Forms.CheckBox
    Private WithEvents chk_TinhCPBocDo As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Builds the shared toolbar controls through the common helper, passing this layout's display
    ''' name, then refreshes the table list. It then rebuilds pn_Bottom with two check boxes whose
    ''' states come from _Infos.
    ''' </summary>
    Private Sub _Initialize_ToolBar()
        If Me.pn_ToolBar Is Nothing Then Exit Sub
        With Me.pn_ToolBar
            Call mCuocTC.Initialize_Controls_Base(Me.pn_ToolBar, Me.cb_CachTinhCuoc, Me.cb_DSBangCuoc, Me.cmd_ThemBangCuoc, Me.cmd_SuaBangCuoc, Me.cmd_TaiBangCuoc, mCuocTC.GetTenCachTinhCuocTC("cCuocTC_1778"))
        End With
        '==================================================
        Me.RefreshDanhMucBangCuoc()
        Me.cmd_SuaBangCuoc.Visible = True ' Mớ ở đây thôi nhé

        Me.cmd_TaiBangCuoc.Visible = True
        'Lấy toàn bộ controls trên pn_Bottom
        Dim nCtrlToRemove As New List(Of String)
        With Me.pn_Bottom
            For Each ij As System.Windows.Forms.Control In .Controls
                If ij.AccessibleDescription <> "FixedControl" Then
                    nCtrlToRemove.Add(ij.Name)
                End If
            Next
            For Each nName As String In nCtrlToRemove
                .Controls.RemoveByKey(nName)
            Next
        End With

        Me.chk_AnVTKoTinhCuoc = New CheckBox
        With Me.chk_AnVTKoTinhCuoc
            .Name = "chk_AnVTKoTinhCuoc"
            .Text = "Ẩn vật tư không tính cước"
            ' A missing or unconvertible AnVTKoTinhCuoc setting falls back to False.
            .Checked = Converts.ToBool(Me._Infos.Item("AnVTKoTinhCuoc", False, True), False)
            .Location = New System.Drawing.Point(12, 1)
            .Visible = True
            .AutoSize = True
            Me.pn_Bottom.Controls.Add(chk_AnVTKoTinhCuoc)
            ' mLeft holds the right edge of the previous check box, so the next one is placed 3
            ' pixels to its right on the same row (y = 1).
            Dim mLeft As Integer = .Right
            Me.chk_TinhCPBocDo = New CheckBox
            With Me.chk_TinhCPBocDo
                .Name = "chk_TinhCPBocDo"
                .Text = "Có tính chi phí bốc dỡ"
                ' CoTinhChiPhiBocDo is restored from the stored settings here even though the
                ' check box itself ends up hidden below.
                Me.CoTinhChiPhiBocDo = Converts.ToBool(Me._Infos.Item("CoTinhChiPhiBocDo", False, True), False)
                .Checked = Me.CoTinhChiPhiBocDo

                .Location = New System.Drawing.Point(mLeft + 3, 1)
                .Visible = True
                .AutoSize = True
                Me.pn_Bottom.Controls.Add(chk_TinhCPBocDo)
                mLeft = .Right
            End With
        End With
        ' Final state: of the three table buttons only the edit button stays visible (TaiBangCuoc,
        ' shown above, is hidden again), and the handling-cost check box stays hidden.
        Me.cmd_ThemBangCuoc.Visible = False
        Me.cmd_TaiBangCuoc.Visible = False
        Me.chk_TinhCPBocDo.Visible = False
    End Sub

    ''' <summary>
    ''' Stores the host's picture box, editors, scroll bars, menu and panels; the toolbar and menu
    ''' initialisers work on these references.
    ''' </summary>
    Private Sub _SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox, ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, ByVal zCMS_Main As ContextMenuStrip, ByVal zpn_ToolBar As Panel, ByVal zpn_Bottom As Panel, ByVal zuFormulaBar1 As uFormulaBar)
        Me.Pic_Main = zpic_Main : Me.txt_Focus = ztxt_Focus : Me.cb_Focus = zcb_Focus : Me.VScrollBar1 = zVScrollBar1 : Me.HScrollBar1 = zHScrollBar1 : Me.CMS_Main = zCMS_Main : Me.pn_ToolBar = zpn_ToolBar : Me.pn_Bottom = zpn_Bottom : Me.uFormulaBar1 = zuFormulaBar1
    End Sub
    ''' <summary>
    ''' The method does no work of its own here; it only raises ToolBar_Item_SelectedIndexChanged
    ''' for the owner.
    ''' </summary>
    Private Sub cb_CachTinhCuoc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_CachTinhCuoc.SelectedIndexChanged
        RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
    End Sub

    ''' <summary>
    ''' The chosen name is saved under TenBangCuocTC before the file check, so it is remembered even
    ''' when its file is missing. For example, "A" resolves to PathData() &amp;
    ''' "CuocVCThuCong\Mau_1778\A.txt".
    ''' </summary>
    Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
        Try
            ' While this lock is set, changing the selection does not reload the table.
            If Me.Lock_cb_DSBangCuoc_SelectedIndexChanged Then Exit Sub
            Dim nName As String = Me.cb_DSBangCuoc.Items(Me.cb_DSBangCuoc.SelectedIndex)
            If nName = "" Then Exit Sub

            If Me._Infos Is Nothing Then Me._Infos = New EtaData.StringHash("")
            Me._Infos.Item("TenBangCuocTC", "", True) = nName
            nName = ZentaLio.PathData() & "CuocVCThuCong\Mau_1778\" & nName & ".txt"
            If Not IO.File.Exists(nName) Then Exit Sub

            Me._BangCuoc.Load(nName)

            ' These run after Load and before CalcAll, so the recalculation uses data rebuilt from
            ' the newly loaded table.
            Me.InitNhomHang()
            Me.InitDiaHinhs()
            Me.InitHinhThucVC()

            Call Me.CalcAll()
            Dim g As Graphics = Nothing
            Me.Draw(g)
        Catch ex As Exception
            mEEr.Report(ex, "cCuocTC_1778.cb_DSBangCuoc_SelectedIndexChanged", "", Nothing)
        End Try
    End Sub

    Private Sub cmd_ThemBangCuoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_ThemBangCuoc.Click
    End Sub

    ''' <summary>
    ''' Opens the selected table's file in a modal text editor owned by Form1, then refreshes the
    ''' table list. This method does not call _BangCuoc.Load, so the edits are read the next time
    ''' the table is loaded.
    ''' </summary>
    Private Sub cmd_SuaBangCuoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_SuaBangCuoc.Click
        Try
            Dim nName As String = Me.cb_DSBangCuoc.Items(Me.cb_DSBangCuoc.SelectedIndex)
            If nName = "" Then Exit Sub
            nName = ZentaLio.PathData() & "CuocVCThuCong\Mau_1778\" & nName & ".txt"
            If Not IO.File.Exists(nName) Then Exit Sub

            Dim mfr As New frmTextFileEditor
            mfr.fileName = nName
            mfr.ShowDialog(Form1)
            mfr.Dispose()
            RefreshDanhMucBangCuoc()
        Catch ex As Exception
            mEEr.Report(ex, "cCuocTC_1778.cmd_SuaBangCuoc_Click", "", Nothing)
        End Try
    End Sub
#End Region
#Region "CMS"
    Private WithEvents mnu_CopyCungDuong As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_NoiSuyGiaCuoc As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The shared base items are added first, then the row commands are appended. Their Name values
    ''' are what CMS_Main_ItemClicked matches in lower case. ShortcutKeyDisplayString only shows the
    ''' key text; it does not bind a key.
    ''' </summary>
    Private Sub _Initialize_CMS()
        Try
            Call mCuocTC.Initialize_CMS_Base(Me.CMS_Main)
            With Me.CMS_Main
                Dim mnu_RowAdd As New ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16)
                mnu_RowAdd.Name = "mnu_RowAdd"
                mnu_RowAdd.ShortcutKeyDisplayString = "Ins"
                .Items.Add(mnu_RowAdd)

                Dim mnu_RowRemove As New ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16)
                mnu_RowRemove.Name = "mnu_RowRemove"
                mnu_RowRemove.ShortcutKeyDisplayString = "F8"
                .Items.Add(mnu_RowRemove)

                Dim mnu_RowHide As New ToolStripMenuItem("Ẩn dòng")
                mnu_RowHide.Name = "mnu_RowHide"
                .Items.Add(mnu_RowHide)

                Dim mnu_RowUnHide As New ToolStripMenuItem("Hiện dòng ẩn")
                mnu_RowUnHide.Name = "mnu_RowUnHide"
                .Items.Add(mnu_RowUnHide)

                .Items.Add(New System.Windows.Forms.ToolStripSeparator)
                Dim mnu_ReFillData As New System.Windows.Forms.ToolStripMenuItem("Phân tích lại toàn bộ bảng cước")
                mnu_ReFillData.Name = "mnu_ReFillData"
                .Items.Add(mnu_ReFillData)
            End With
        Catch ex As Exception
            mEEr.Report(ex, "_Initialize_CMS", "", Nothing)
        End Try
    End Sub

    Private Sub CMS_Main_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
        ' Separators are ignored, and items with submenus only open their submenu. The menu is
        ' closed before the command runs, so any message box appears with the menu already gone.
        If e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") Then Return
        Dim mnu As System.Windows.Forms.ToolStripMenuItem = e.ClickedItem
        If mnu.HasDropDownItems Then Exit Sub
        CMS_Main.Close()

        Select Case mnu.Name.ToLower
            Case "mnu_cut" : Call mnu_Cut_Click(sender, e)
            Case "mnu_copy" : Call mnu_Copy_Click(sender, e)
            Case "mnu_paste" : Call mnu_Paste_Click(sender, e)

            Case "mnu_rowadd" : Call mnu_ChenDong_Click(sender, e)
            Case "mnu_rowremove" : Call mnu_XoaDong_Click(sender, e)
            Case "mnu_rowhide" : Call mnu_AnDong_Click(sender, e)
            Case "mnu_rowunhide" : Call mnu_HienDong_Click(sender, e)

            ' After confirmation, DataClear followed by RefreshMe rebuilds the table and drops the
            ' user's edits.
            Case "mnu_refilldata"
                Dim mConfirm As MsgBoxResult = MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf & "Bạn có chắc chắn muốn phân tích lại hay không?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Chú ý")
                If mConfirm = MsgBoxResult.Yes Then
                    Me.DataClear()
                    Me.RefreshMe()
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Cut changes cells, so the grid is redrawn; copy and paste do not redraw here.
    ''' </summary>
    Private Sub mnu_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Cut()
        Dim g As Graphics = Nothing
        Me.Draw(g)
    End Sub
    Private Sub mnu_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Copy()
    End Sub
    Private Sub mnu_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Paste()
    End Sub
    Private Sub mnu_ChenDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.RangeSelected Is Nothing Then Exit Sub
        ' The row is inserted at the top row of the selection.
        Me.ThemDongCuoc(Me.RangeSelected.RowIndex, True)
    End Sub

    Private Sub mnu_XoaDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.RangeSelected Is Nothing Then Exit Sub
            Dim nsdm As String = ""
            If Me.RangeSelected.RowCount > 1 Then nsdm = "những "
            If MsgBox("Bạn có chắc chắn muốn xóa " & nsdm & "dòng được chọn?  ", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Dự toán Eta") <> MsgBoxResult.Yes Then Exit Sub
            Dim mUnRedoItem As cEtaUnReDoItem = Nothing
            ' The snapshot is cloned before the removal so that undo can bring back the deleted
            ' rows; the after-state clone is stored alongside it at the end.
            mUnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing) ' tạo 1 trạng thái lưu trữ mới

            Call Me.RowRemove(Me.RangeSelected.RowIndex, Me.RangeSelected.RowCount)


            ' The selection is collapsed to one row because the rows it covered no longer exist.
            Me.RangeSelected.RowCount = 1
            Me.RefreshScrollMap()
            ' Refreshes the current document's freight grid data after rows are removed.
            AppMain.CurentHM.get_GridData_CuocTC(True)
            Dim g As Graphics = Nothing
            Me.Draw(g)
            Me._UnRedo.Store(mUnRedoItem, EtaDataTable.mDataTable.Clone(Me._Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_AnDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.RangeSelected Is Nothing Then Exit Sub
            ' The range is inclusive: with RowIndex 5 and RowCount 3, rows 5 to 7 are hidden.
            Call Me.ShowHideRows(Me.RangeSelected.RowIndex, Me.RangeSelected.RowIndex + Me.RangeSelected.RowCount - 1, True)
            Call Me.RefreshScrollMap()
            Dim g As Graphics = Nothing
            Call Me.Draw(g)
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.mnu_AnDong_Click", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Rows with Height &gt;= 0 count as shown. If no shown row lies above the selection, the
    ''' selection is stretched up to row 0 so hidden rows at the top are also shown. For example,
    ''' with RowIndex 4, RowCount 2 and rows 0–3 all hidden, the result is RowIndex 0 and RowCount
    ''' 6.
    ''' </summary>
    Private Sub mnu_HienDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.RangeSelected.RowIndex > 0 Then
                Dim rs As DataRow() = Me._Data.Select("(RowIndex<" & Me.RangeSelected.RowIndex & ")AND(Height>=0)")
                If rs Is Nothing Then
                    Me.RangeSelected.RowCount += Me.RangeSelected.RowIndex
                    Me.RangeSelected.RowIndex = 0

                ElseIf rs.Length = 0 Then
                    Me.RangeSelected.RowCount += Me.RangeSelected.RowIndex
                    Me.RangeSelected.RowIndex = 0

                End If
            End If
            Dim RowIndexMin As Integer = Me.RangeSelected.RowIndex
            Dim RowIndexMax As Integer = Me.RangeSelected.BottomRowIndex
            ' When the selection's bottom row index is below 8, the range runs to LastRowIndex
            ' instead.
            If RowIndexMax < 8 Then RowIndexMax = Me.LastRowIndex
            Call Me.ShowHideRows(RowIndexMin, RowIndexMax, False)
            Call Me.RefreshScrollMap()
            Dim g As Graphics = Nothing
            Call Me.Draw(g)
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.mnu_HienDong_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the target material's route rows match the source's row count, then copies DiaHinh,
    ''' HinhTHucVC and CuLy row by row in RowIndex order.
    ''' </summary>
    Private Sub GanCungDuong(ByVal NguonDRs() As DataRow, ByVal VTDRs() As DataRow)
        Try
            If VTDRs Is Nothing Then Return
            ' Positive g means the target material has more route rows than the source: the extras
            ' are removed from the end of the target's rows. For example, 3 target rows and 1
            ' source row give g = 2, and two rows are removed.
            Dim g As Integer = VTDRs.Length - NguonDRs.Length
            If g > 0 Then
                ' Walks backward from the last target row down to index NguonDRs.Length; with 3
                ' target rows and 1 source row, it removes i = 2 and then i = 1.
                For i As Integer = VTDRs.Length - 1 To NguonDRs.Length Step -1
                    Me.RowRemove(VTDRs(i)("RowIndex"))
                Next
                Me.RangeSelected.RowCount = 1
                Call Me.RefreshScrollMap()
            ElseIf g < 0 Then
                ' A shortfall inserts -g rows at the first target row. For example, 1 target row
                ' and 3 source rows give g = -2, so two rows are inserted.
                For i As Integer = 1 To 0 - g
                    Call Me.ThemDongCuoc(VTDRs(0)("RowIndex"), False)
                Next
            End If
            ' Rows are queried again because they were added or removed. The material is matched
            ' on MSVT, TenVT and DVTinh, with single quotes doubled for the filter expression, and
            ' the result is sorted by RowIndex.
            VTDRs = _Data.Select("(MSVT='" & Replace(VTDRs(0)("MSVT") & "", "'", "''") & "')AND(TenVT='" & Replace(VTDRs(0)("TenVT") & "", "'", "''") & "')AND(DVTinh='" & Replace(VTDRs(0)("DVTinh") & "", "'", "''") & "')", "RowIndex")
            If VTDRs Is Nothing Then Exit Sub
            ' Values are copied only when the counts now match; otherwise nothing is copied, but
            ' AcceptChanges still runs.
            If VTDRs.Length = NguonDRs.Length Then
                For i As Integer = 0 To NguonDRs.Length - 1
                    VTDRs(i)("DiaHinh") = NguonDRs(i)("DiaHinh")
                    VTDRs(i)("HinhTHucVC") = NguonDRs(i)("HinhTHucVC")
                    VTDRs(i)("CuLy") = NguonDRs(i)("CuLy")
                Next
            End If
            ' Commits the row edits so they no longer appear as pending changes in _Data.
            _Data.AcceptChanges()
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.GanCungDuong", "", Nothing)
        End Try
    End Sub
#End Region


End Class
End Namespace
