' Sets up and drives one hand-priced freight sheet variant. MakeNew fixes the row and column
' layout, builds the SheetView and creates the _Infos hash, which _Initialize_ToolBar later reads
' without a null check. The toolbar and bottom panel are filled from saved _Infos values. Picking
' a rate table loads its text file, recalculates and redraws. _Initialize_CMS adds this sheet's
' context-menu items after the base ones, and CMS_Main_ItemClicked routes clicks by lower-cased
' item name to the row handlers further down.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports MiraLio.Interfaces
Imports MiraLio.EtaUnReDo
Imports MiraLio
Imports MiraLio.EtaData
Imports MiraLio.WelroVan
Imports MiraLio.EtaDataTable
Imports BrameNix.CellFormat
Imports BrameNix
Imports BrameNix.UnitConverts
Imports BrameNix.Constants
Imports System.IO
Namespace CuocTC
Partial Public Class cCuocTC_LaoCai
    Inherits cCuocTCSheet
    Implements iSoltaVex
#Region " MakeNew "
    ''' <summary>
    ''' Layout values are pushed to the base class first, so they exist even when startup is
    ''' unfinished; the columns, _Infos and MeLoadOK are only set once AppMain.StartUpOK is true.
    ''' </summary>
    Private Sub MakeNew()
        Try
            'Khởi tạo giá trị ở class cha, bao gồm Gán giá trị Col Width và RowHeight và StartColumn
            MyBase.RowHeights = New Integer() {26, 20, 28, 20, 20}
            ' Twenty-three widths, one per column from A onward. Entries of 0 give those columns
            ' no width, so the trailing six columns and the first one take no screen space.
            MyBase.ColWidths = New Integer() {0, 35, 60, 200, 37, _
                48, 65, 90, _
                45, 50, 50, 50, 48, 48, 55, 55, 55, _
                0, 0, 0, _
                0, 0, 0}
            GridDotPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
            'object sheetview chứa tất cả thông số cột dòng của sheet name
            MyBase.SheetView = New MiraLio.cSheetView
            ' The header sizes are copied from the base class onto the fresh SheetView before
            ' SetColumns uses them to build the column positions.
            SheetView.RowHeaderWidth = MyBase.RowHeaderWidth
            SheetView.ColumnHeaderHeight = MyBase.ColumnHeaderHeight
            SheetView.StartDataRow = 0
            'Nếu chưa khởi động xong thì thoát
            If AppMain.StartUpOK = False Then
                ' Leaving here skips SetColumns, the creation of _Infos and MeLoadOK, so a later
                ' call is needed once startup completes.
                Exit Sub
            End If
            'Dựng SheetView
            SheetView.SetColumns(ColWidths, RowHeaderWidth, MyBase.StartColumn)
            'Khởi tạo các giá trị ở class này.
            _Infos = New MiraLio.EtaData.StringHash("")
            ' The total charge comes from column "Q" of the sheet (TongCuoc, column 16).
            _Infos.Add("CotTongCuoc", "Q")

            ' MeLoadOK is set only after every step above succeeds; an exception is reported and
            ' leaves it unchanged.
            MeLoadOK = True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "MakeNew")
        End Try
    End Sub
#End Region
#Region " Initialize_ToolBar "
    ''' <summary>
    ''' Does nothing when pn_ToolBar has not been assigned, for example before _SetControls has run.
    ''' </summary>
    Private Sub _Initialize_ToolBar()
        If pn_ToolBar Is Nothing = False Then
            With pn_ToolBar
                Call mCuocTC.Initialize_Controls_Base(pn_ToolBar, cb_CachTinhCuoc, cb_DSBangCuoc, cmd_ThemBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc, mCuocTC.GetTenCachTinhCuocTC("cCuocTC_LaoCai"))


                RefreshDanhMucBangCuoc()
                cmd_SuaBangCuoc.Visible = True
                cmd_TaiBangCuoc.Visible = True
                'Căn lại tất cả control ở panel dưới
                With pn_Bottom
                    ' Every bottom-panel control whose AccessibleDescription is not "FixedControl"
                    ' is dropped. Names are gathered first and removed in a second pass so the
                    ' Controls collection is not changed while it is being enumerated. This also
                    ' keeps repeated calls from stacking duplicate checkboxes.
                    Dim sLstCtl_RemoveByKey As New List(Of String)

                    For Each ctl As Control In .Controls
                        If ctl.AccessibleDescription <> "FixedControl" Then
                            sLstCtl_RemoveByKey.Add(ctl.Name)
                        End If
                    Next
                    For Each s As String In sLstCtl_RemoveByKey
                        .Controls.RemoveByKey(s)
                    Next

                    Dim X As Integer

                    Me.chk_AnVTKoTinhCuoc = New CheckBox
                    With Me.chk_AnVTKoTinhCuoc
                        .Name = "chk_AnVTKoTinhCuoc"
                        .Text = "Ẩn vật tư không tính cước"
                        ' The saved "AnVTKoTinhCuoc" value defaults to False when the key is
                        ' missing or cannot be converted.
                        .Checked = Converts.ToBool(_Infos.Item("AnVTKoTinhCuoc", False, True), False)
                        .Location = New System.Drawing.Point(12, 1)
                        .Visible = True
                        .AutoSize = True
                        pn_Bottom.Controls.Add(Me.chk_AnVTKoTinhCuoc)
                        ' X carries the right edge of the last checkbox so the next one is placed
                        ' 3 pixels after it, e.g. a box ending at 150 puts the next at 153.
                        X = .Right
                    End With

                    Me.chk_TinhCPBocDo = New CheckBox
                    With Me.chk_TinhCPBocDo
                        .Name = "chk_TinhCPBocDo"
                        .Text = "Có tính chi phí bốc dỡ"
                        ' The saved flag is copied both into CoTinhChiPhiBocDo and into the
                        ' checkbox, so the flag keeps its value even though the box is hidden
                        ' below.
                        CoTinhChiPhiBocDo = Converts.ToBool(_Infos.Item("CoTinhChiPhiBocDo", False, True), False)
                        .Checked = CoTinhChiPhiBocDo
                        .Location = New System.Drawing.Point(X + 3, 1)
                        .Visible = True
                        .AutoSize = True
                        pn_Bottom.Controls.Add(Me.chk_TinhCPBocDo)
                        X = .Right
                    End With
                End With
                ' These final visibility settings win over the earlier ones, so of the add, edit
                ' and load buttons only the edit button stays visible, and the handling-cost
                ' checkbox is hidden.
                Me.cmd_ThemBangCuoc.Visible = False
                Me.cmd_TaiBangCuoc.Visible = False
                Me.chk_TinhCPBocDo.Visible = False
            End With
        End If
    End Sub

#End Region
#Region " SetControls "
    ''' <summary>
    ''' Shadows hides the base member of the same name; each argument is stored into the matching
    ''' field used by the drawing and toolbar code.
    ''' </summary>
    Private Shadows Sub _SetControls(ByVal zpic_Main As System.Windows.Forms.PictureBox, ByVal ztxt_Focus As System.Windows.Forms.TextBox, ByVal zcb_Focus As System.Windows.Forms.ComboBox, ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, ByVal zpn_ToolBar As System.Windows.Forms.Panel, ByVal zpn_Bottom As System.Windows.Forms.Panel, ByVal zuFormulaBar1 As MiraLio.uFormulaBar)
        'dùng để khai báo tạm thời cho việc code, khi code xong nó sẽ chạy khai báo ở class cha. Vì vậy đừng lo lắng khi thấy dòng code sau nằm ở đây.
        Me.Pic_Main = zpic_Main
        Me.txt_Focus = ztxt_Focus
        Me.cb_Focus = zcb_Focus
        Me.VScrollBar1 = zVScrollBar1
        Me.HScrollBar1 = zHScrollBar1
        Me.CMS_Main = zCMS_Main
        Me.pn_ToolBar = zpn_ToolBar
        Me.pn_Bottom = zpn_Bottom
        Me.uFormulaBar1 = zuFormulaBar1
    End Sub
#End Region
#Region " Lock_cb_DSBangCuoc_SelectedIndexChanged "
    Private Sub cb_CachTinhCuoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_CachTinhCuoc.SelectedIndexChanged
        ' Passes the change on unchanged to whoever listens to ToolBar_Item_SelectedIndexChanged.
        RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Lock_cb_DSBangCuoc_SelectedIndexChanged lets code change the list without triggering a
    ''' reload.
    ''' </summary>
    Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
        Try
            'Nếu đã ở trạng thái khóa thì thoát
            If Me.Lock_cb_DSBangCuoc_SelectedIndexChanged Then Exit Sub

            ' With nothing selected, SelectedIndex is -1 and this lookup throws, which ends up in
            ' the Catch below.
            Dim s As String = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
            If s = "" Then Exit Sub
            If _Infos Is Nothing Then _Infos = New StringHash("")
            ' The name is saved to _Infos before the file check, so it is kept even if the file
            ' turns out to be missing.
            _Infos.Item("TenBangCuocTC", "") = s

            ' E.g. the name "A" becomes PathData() & "CuocVCThuCong\Mau_LaoCai\A.txt".
            s = PathData() & "CuocVCThuCong\Mau_LaoCai\" & s & ".txt"
            If IO.File.Exists(s) = False Then Exit Sub
            _BangCuoc.Load(s)

            ' Rows are rebuilt only while the sheet has 4 rows or fewer; a sheet with more rows
            ' keeps its entries and is only recalculated with the new table.
            If MyBase._RowCount <= 4 Then
                _FillData()
            End If
            CalcAll()
            Draw()

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocTC_LaoCai.cb_DSBangCuoc_SelectedIndexChanged")
        End Try
    End Sub
    Private Sub cmd_ThemBangCuoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_ThemBangCuoc.Click
    End Sub

    ''' <summary>
    ''' Uses the same path rule as the selection handler. The file is edited in a modal dialog owned
    ''' by Form1, and only the list is refreshed afterwards; _BangCuoc is not reloaded here.
    ''' </summary>
    Private Sub cmd_SuaBangCuoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_SuaBangCuoc.Click
        Try
            Dim s As String = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
            If s = "" Then Exit Sub
            s = PathData() & "CuocVCThuCong\Mau_LaoCai\" & s & ".txt"
            If IO.File.Exists(s) = False Then Exit Sub

            Using frmEditor As New frmTextFileEditor
                frmEditor.fileName = s
                frmEditor.ShowDialog(My.Forms.Form1)
            End Using
            RefreshDanhMucBangCuoc()
        Catch ex As Exception
            mEEr.Report(ex, "cCuocTC_LaoCai.cmd_SuaBangCuoc_Click")
        End Try
    End Sub
#End Region
#Region " Initialize_CMS "
    ''' <summary>
    ''' Base items are added first, then this sheet's items. Their Name values are what
    ''' CMS_Main_ItemClicked matches after lower-casing.
    ''' </summary>
    Private Sub _Initialize_CMS()

        Try
            'Khởi động cái chung nhất của Base
            mCuocTC.Initialize_CMS_Base(CMS_Main)

            'Khởi tạo CMS cho cuoc vc
            With CMS_Main
                Dim CMS_item As System.Windows.Forms.ToolStripMenuItem

                'Thêm dòng cước
                CMS_item = New System.Windows.Forms.ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16)
                CMS_item.Name = "mnu_RowAdd"
                CMS_item.ShortcutKeyDisplayString = "Ins"

                .Items.Add(CMS_item)

                'Xóa dòng cước
                CMS_item = New System.Windows.Forms.ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16)
                CMS_item.Name = "mnu_RowRemove"
                CMS_item.ShortcutKeyDisplayString = "F8"
                .Items.Add(CMS_item)

                .Items.Add(New System.Windows.Forms.ToolStripSeparator)

                ' Because this item has drop-down entries, CMS_Main_ItemClicked returns early when
                ' it is clicked and runs no action.
                Me.mnu_CopyCungDuong = New System.Windows.Forms.ToolStripMenuItem("Sao chép cung đường của...")
                With Me.mnu_CopyCungDuong
                    .Name = "mnu_CopyCungDuong"
                    .DropDownItems.Add(New System.Windows.Forms.ToolStripMenuItem("AAAAAAAAAAAA"))
                    .DropDownItems.Add(New System.Windows.Forms.ToolStripMenuItem("BBBBBBBBBBBBB"))
                End With
                .Items.Add(Me.mnu_CopyCungDuong)

                .Items.Add(New System.Windows.Forms.ToolStripSeparator)

                'Ẩn dòng
                CMS_item = New System.Windows.Forms.ToolStripMenuItem("Ẩn dòng")
                CMS_item.Name = "mnu_RowHide"
                .Items.Add(CMS_item)
                'Hiện dòng bị ẩn
                CMS_item = New System.Windows.Forms.ToolStripMenuItem("Hiện dòng ẩn")
                CMS_item.Name = "mnu_RowUnHide"
                .Items.Add(CMS_item)

                .Items.Add(New System.Windows.Forms.ToolStripSeparator)

                ' CheckOnClick lets the menu flip its own check mark. Its name has no case in
                ' CMS_Main_ItemClicked, so a click only changes the check state.
                Me.mnu_UseROUNDUP = New System.Windows.Forms.ToolStripMenuItem("Làm tròn ROUNDUP")
                With Me.mnu_UseROUNDUP
                    .Name = "mnu_UseROUNDUP"
                    .CheckOnClick = True
                    .Checked = Me.UseROUNDUP
                End With
                .Items.Add(Me.mnu_UseROUNDUP)


                .Items.Add(New System.Windows.Forms.ToolStripSeparator)
                'Phân tích lại toàn bộ bảng cước
                CMS_item = New System.Windows.Forms.ToolStripMenuItem("Phân tích lại toàn bộ bảng cước")
                CMS_item.Name = "mnu_ReFillData"
                .Items.Add(CMS_item)
            End With

        Catch ex As Exception
            mEEr.Report(ex, "_Initialize_CMS")
        End Try
    End Sub

    Private Sub CMS_Main_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
        ' Separators are filtered by type name first, because the DirectCast below only accepts
        ' ToolStripMenuItem.
        If e.ClickedItem.GetType().ToString.Contains("ToolStripSeparator") Then
            Exit Sub

        End If

        'Khởi động phần riêng của sheet này
        Dim mnu As System.Windows.Forms.ToolStripMenuItem = DirectCast(e.ClickedItem, ToolStripMenuItem)
        If mnu.HasDropDownItems Then
            Exit Sub
        Else
            CMS_Main.Close()
            ' E.g. "mnu_RowAdd" becomes "mnu_rowadd" and runs mnu_ChenDong_Click. Names without a
            ' case fall through and do nothing.
            Select Case mnu.Name.ToLower
                Case "mnu_cut" : mnu_Cut_Click(sender, e)
                Case "mnu_copy" : mnu_Copy_Click(sender, e)
                Case "mnu_paste" : mnu_Paste_Click(sender, e)
                Case "mnu_rowadd" : mnu_ChenDong_Click(sender, e)
                Case "mnu_rowremove" : mnu_XoaDong_Click(sender, e)
                Case "mnu_rowhide" : mnu_AnDong_Click(sender, e)
                Case "mnu_rowunhide" : mnu_HienDong_Click(sender, e)
                Case "mnu_refilldata"
                    If MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." & vbCrLf & _
                              "Bạn có chắc chắn muốn phân tích lại hay không?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Chú ý") = MsgBoxResult.Yes Then
                        ' Runs only after a Yes answer, because clearing the data discards the
                        ' user's edits before RefreshMe rebuilds the sheet.
                        Me.DataClear()
                        Me.RefreshMe()
                    End If
            End Select
        End If
    End Sub
    Private Sub mnu_Cut_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cut()
        Draw()
    End Sub

    Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Copy()
    End Sub

    Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Paste()
    End Sub
    Private Sub mnu_ChenDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.RangeSelected Is Nothing = False Then
            ' Inserts at the first selected row; a missing selection is ignored.
            Me.ThemDongCuoc(RangeSelected.RowIndex, True)
        End If
    End Sub
    Private Sub mnu_XoaDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.RangeSelected Is Nothing Then Exit Sub

            Dim s As String = ""
            If Me.RangeSelected.RowCount > 1 Then s = "những "
            If MsgBox("Bạn có chắc chắn muốn xóa " & s & "dòng được chọn?  ", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Dự toán Eta") = MsgBoxResult.Yes Then
                Dim Item As cEtaUnReDoItem = Nothing
                ' A clone of the table is taken before removal and paired with a clone taken
                ' afterwards, so undo can restore the rows as they were.
                Item = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(Me._Data, ""), Nothing, Nothing)

                Me.RowRemove(Me.RangeSelected.RowIndex, Me.RangeSelected.RowCount)
                ' The selection shrinks to one row so it no longer reaches past rows that were
                ' just deleted.
                Me.RangeSelected.RowCount = 1
                Me.RefreshScrollMap()
                Dim oCuocTC As Object = AppMain.CurentHM.GridData_CuocTC(True)
                Draw()

                Me._UnRedo.Store(Item, mDataTable.Clone(Me._Data, ""))
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click")
        End Try
    End Sub
    Private Sub mnu_AnDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If RangeSelected Is Nothing Then
                Exit Sub
            End If
            ' The hidden span runs from RowIndex to RowIndex + RowCount - 1, e.g. index 5 with
            ' count 3 hides rows 5 to 7.
            Me.ShowHideRows(Me.RangeSelected.RowIndex, Me.RangeSelected.RowIndex + Me.RangeSelected.RowCount - 1, True)
            Me.RefreshScrollMap()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.mnu_AnDong_Click")
        End Try
    End Sub

    Private Sub mnu_HienDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If RangeSelected.RowIndex > 0 Then
                Dim rM As System.Data.DataRow()
                ' Finds rows above the selection with Height >= 0, which this filter treats as
                ' shown. If there are none, the selection is stretched up to row 0 so that hidden
                ' rows at the top are included, e.g. index 3 with count 2 becomes index 0 with
                ' count 5.
                rM = Me._Data.Select("(RowIndex<" & Me.RangeSelected.RowIndex & ")AND(Height>=0)")
                If rM Is Nothing Then
                    Me.RangeSelected.RowCount += Me.RangeSelected.RowIndex
                    Me.RangeSelected.RowIndex = 0
                ElseIf rM.Length = 0 Then
                    Me.RangeSelected.RowCount += Me.RangeSelected.RowIndex
                    Me.RangeSelected.RowIndex = 0
                End If
            End If

            Dim X1 As Integer = RangeSelected.RowIndex
            Dim X2 As Integer = RangeSelected.BottomRowIndex
            ' When the selection ends above row 8, the range is widened to LastRowIndex, so every
            ' hidden row from X1 to the end is shown again.
            If X2 < 8 Then X2 = LastRowIndex
            Me.ShowHideRows(X1, X2, False)
            Me.RefreshScrollMap()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.mnu_HienDong_Click")
        End Try
    End Sub

#End Region
#Region " variable "
#End Region
End Class
End Namespace
