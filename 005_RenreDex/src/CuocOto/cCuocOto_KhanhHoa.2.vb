' Partial class for a road-freight sheet, covering editing and setup. It restores the data table
' on undo/redo, builds the initial layout and the toolbar and bottom-panel controls, and fills the
' context menu, whose clicks are routed by item name to cut, copy, paste and row insert, delete
' and hide actions. Choosing a freight table in the combo box loads that table's file,
' reinitialises the lookups, recalculates and redraws. The handlers share _Data, _Infos,
' _BangCuoc, RangeSelected and _UnRedo. _SetControls must run first, because the toolbar and menu
' setup read the panels and the menu it stores.
Imports MiraLio, MiraLio.EtaDataTable
Imports MiraLio.EtaUnReDo
Imports MiraLio.Interfaces
Imports BrameNix, BrameNix.EnumLT
Imports System.Drawing.Drawing2D

Namespace CuocOto
    Partial Public Class cCuocOto_KhanhHoa
        Inherits cCuocOtoSheet
        Implements iSoltaVex


        ''' <summary>
        ''' Undo takes DataBefore and redo takes DataAfter. Only items of Type "DataTable" are
        ''' applied. Any other type, or a Nothing snapshot, returns False so the caller can tell
        ''' that nothing changed.
        ''' </summary>
        Private Function FillEtaUnReDoItem(ByVal Item As cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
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
                Case Else
                    Return False
            End Select
            Return False
        End Function

        Private Sub MakeNew()
            Try
                ' Pixel heights for the five fixed rows. The column widths below are matched to
                ' the numbered columns in the surrounding comments, and a width of 0 hides that
                ' column.
                RowHeights = New Integer() {26, 20, 28, 20, 20}
                '                                        1    2       3       4    5     6     7     8     9     10     11    12    13    14     15     16      
                ColWidths = New Integer() {0, 35, 70, 100, 37, 48, 43, 45, 50, 120, 45, 50, 40, 40, 50, 55, 55, 0, 0, 0, 0, 0, 0, 60, 80, 0, 0, 0, 0, 0, 0}
                '                          17  18  19  20  21  22  23  24  25  26  27  28  29  30  31  32  33  34  35  36  37  38  39  40  41  42  43  44  45  46 
                GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
                ' SheetView is created before the StartUpOK check, so it exists even when startup
                ' failed, but then its columns are never set.
                SheetView = New cSheetView
                SheetView.RowHeaderWidth = RowHeaderWidth
                SheetView.ColumnHeaderHeight = ColumnHeaderHeight
                SheetView.StartDataRow = 0

                ' On a failed startup this exits before _Infos is rebuilt, so MeLoadOK is not set
                ' to True.
                If StartUpOK = False Then Exit Sub
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

                ' _Infos is replaced rather than added to, so it starts with only CotTongCuoc set
                ' to "Y".
                _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Add("CotTongCuoc", "Y")
                MeLoadOK = True
            Catch ex As Exception
                ' The error is reported and swallowed, so MeLoadOK keeps whatever value it already
                ' had.
                BrameNix.mEEr.Report(ex, "MakeNew")
            End Try
        End Sub

        Private WithEvents cb_CachTinhCuocOto As ComboBox
        Private WithEvents cmd_SuaBangCuoc As Button
        Private WithEvents cmd_TaiBangCuoc As Button
        Private WithEvents chk_AnVTKoTinhCuoc As System.Windows.Forms.CheckBox
        Private WithEvents chk_TinhCPBocDo As System.Windows.Forms.CheckBox
        Private Sub _Initialize_ToolBar()
            ' This needs the panel stored by _SetControls and silently does nothing without it.
            If pn_ToolBar Is Nothing Then Exit Sub

            Dim ToolBar As Panel

            Dim i As Integer
            ' Normalises CachTinhCuocOto to the first list entry that contains the current value
            ' as a substring. For example, a stored "A" becomes "A - full text" if that is the
            ' first entry containing it. If no entry matches, the value is left unchanged.
            For i = 0 To mCuocOto.DSCachTinhCuocOto.Length - 1
                If mCuocOto.DSCachTinhCuocOto(i).Contains(CachTinhCuocOto) Then
                    CachTinhCuocOto = mCuocOto.DSCachTinhCuocOto(i)
                    Exit For
                End If
            Next

            ToolBar = pn_ToolBar
            mCuocOto.Initialize_Controls_Base(ToolBar, cb_CachTinhCuocOto, cb_DSBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc, CachTinhCuocOto)

            ' The local panel, after the base setup, is written back to pn_ToolBar.
            pn_ToolBar = ToolBar

            RefreshDanhMucBangCuoc()

            cmd_TaiBangCuoc.Visible = True

            Dim Xl As Integer

            With pn_Bottom
                Dim x As New List(Of String)
                Dim ctl As Control

                ' Names are collected first and removed afterwards, because removing from
                ' .Controls while enumerating it would break the loop. Controls whose
                ' AccessibleDescription is "FixedControl" are kept, so rerunning this only
                ' replaces the dynamic checkboxes.
                For Each ctl In .Controls
                    If ctl.AccessibleDescription <> "FixedControl" Then x.Add(ctl.Name)
                Next

                For Each s As String In x
                    .Controls.RemoveByKey(s)
                Next

                chk_AnVTKoTinhCuoc = New CheckBox
                With chk_AnVTKoTinhCuoc
                    .Name = "chk_AnVTKoTinhCuoc"
                    .Text = "Ẩn vật tư không tính cước"
                    ' The checked state is read from _Infos under AnVTKoTinhCuoc, with False as
                    ' the fallback.
                    .Checked = Converts.ToBool(_Infos.Item("AnVTKoTinhCuoc", False, True), False)
                    .Location = New Point(12, 1)
                    .Visible = True
                    .AutoSize = True
                    pn_Bottom.Controls.Add(chk_AnVTKoTinhCuoc)
                    ' Xl keeps the right edge of the auto-sized checkbox, so the next one is
                    ' placed 3 pixels after it whatever its text width.
                    Xl = .Right
                End With

                chk_TinhCPBocDo = New CheckBox
                With chk_TinhCPBocDo
                    .Name = "chk_TinhCPBocDo"
                    .Text = "Có tính chi phí bốc dỡ"
                    ' The field is loaded from _Infos first and the checkbox then copies it, so
                    ' both start in agreement.
                    CoTinhChiPhiBocDo = Converts.ToBool(_Infos.Item("CoTinhChiPhiBocDo", False, True), False)

                    .Checked = CoTinhChiPhiBocDo
                    .Location = New Point(Xl + 3, 1)
                    .Visible = True
                    .AutoSize = True
                    pn_Bottom.Controls.Add(chk_TinhCPBocDo)
                    Xl = .Right
                End With
            End With
        End Sub

        ''' <summary>
        ''' Stores the host form's controls. This must be called before _Initialize_ToolBar and
        ''' _Initialize_CMS, which read pn_ToolBar, pn_Bottom and CMS_Main.
        ''' </summary>
        Private Sub _SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox,
                                 ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, ByVal zCMS_Main As ContextMenuStrip,
                                 ByVal zpn_ToolBar As Panel, ByVal zpn_Bottom As Panel, ByVal zuFormulaBar1 As uFormulaBar)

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

        Private Sub cb_CachTinhCuocOto_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cb_CachTinhCuocOto.SelectedIndexChanged

            ' The choice of calculation method is not handled here; it is forwarded to whoever
            ' listens to ToolBar_Item_SelectedIndexChanged.
            RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
        End Sub

        Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
            Try
                ' The lock lets code refill the combo without triggering a file load.
                If Lock_cb_DSBangCuoc_SelectedIndexChanged Then Exit Sub
                ' A SelectedIndex of -1 throws here, and the Catch below reports it.
                Dim s As String = cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)
                If s = "" Then Exit Sub

                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                ' The name is stored before the file check, so it is kept even when the file is
                ' missing.
                _Infos.Item("TenBangCuocOto", "", True) = s

                ' Builds the table path. For example, the name "ABC" gives PathData +
                ' "CuocVC\ABC.CVC".
                s = BrameNix.ZentaLio.PathData + "CuocVC\" + s + ".CVC"
                If IO.File.Exists(s) = False Then Exit Sub

                _BangCuoc.Load(s)
                InitBacHang()
                InitLoaiDuong()
                InitHinhThucVC()

                ' Saves back to the same file after the three Init calls, so whatever they change
                ' in _BangCuoc is written to disk.
                _BangCuoc.Save(s)

                ' Per-file adjustments. A name containing CaoBang_QD01_ (a case-sensitive match)
                ' zeroes the total-freight cell of row 4. A file ending in BacKan_QD1682_2011.CVC
                ' (any case) sets ThueVAT to 0.1, but only when it is 0.
                If s.Contains("CaoBang_QD01_") Then
                    Dim r As DataRow = DataRow(4)
                    If r IsNot Nothing Then
                        r(ColIndex_TongCuoc) = 0
                    End If
                ElseIf s.ToLower.EndsWith("\BacKan_QD1682_2011.CVC".ToLower) Then
                    If ThueVAT = 0 Then ThueVAT = 0.1
                End If

                ' Totals are recalculated before drawing, so the grid shows the newly loaded
                ' rates.
                CalcAll()
                Draw()
            Catch ex As Exception
                mEEr.Report(ex, "cCuocOto_KhanhHoa.cb_DSBangCuoc_SelectedIndexChanged")
            End Try
        End Sub

        Private Sub cmd_SuaBangCuoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_SuaBangCuoc.Click

        End Sub
        Private WithEvents mnu_CopyCungDuong As ToolStripMenuItem
        Private WithEvents mnu_NoiSuyGiaCuoc As ToolStripMenuItem
        Private Sub _Initialize_CMS()
            Try
                ' The base items come first and the items below are appended after them. Each is
                ' given a Name, because CMS_Main_ItemClicked dispatches on that name.
                mCuocOto.Initialize_CMS_Base(CMS_Main)

                With CMS_Main
                    .Items.Add(New ToolStripMenuItem("Thêm dòng cước", My.Resources.row_add16) With {.Name = "mnu_RowAdd", .ShortcutKeyDisplayString = "Ins"})
                    .Items.Add(New ToolStripMenuItem("Xóa dòng cước", My.Resources.row_delete16) With {.Name = "mnu_RowRemove", .ShortcutKeyDisplayString = "F8"})

                    .Items.Add(New ToolStripSeparator)

                    mnu_CopyCuoctuHM = New ToolStripMenuItem("Sao chép cước từ HM khác...")
                    With mnu_CopyCuoctuHM
                        .Name = "mnu_CopyCuoctuHM"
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

                    .Items.Add(New ToolStripSeparator)

                    .Items.Add(New ToolStripMenuItem("Ẩn dòng") With {.Name = "mnu_RowHide"})
                    .Items.Add(New ToolStripMenuItem("Hiện dòng ẩn") With {.Name = "mnu_RowUnHide"})
                    .Items.Add(New ToolStripSeparator)
                    ' Starts checked only when PPNoiSuy is TuyenTinh. CheckOnClick lets the user
                    ' toggle it.
                    mnu_NoiSuyGiaCuoc = New ToolStripMenuItem("Lấy giá cước theo phương pháp nội suy") With {.Name = "mnu_NoiSuyGiaCuoc", .CheckOnClick = True, .Checked = PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh}
                    .Items.Add(mnu_NoiSuyGiaCuoc)

                    .Items.Add(New ToolStripSeparator)
                    .Items.Add(New ToolStripMenuItem("Phân tích lại toàn bộ bảng cước") With {.Name = "mnu_ReFillData"})
                End With


            Catch ex As Exception
                mEEr.Report(ex, "_Initialize_CMS")
            End Try
        End Sub

        Private Sub CMS_Main_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles CMS_Main.ItemClicked
            ' Separators are ignored. Items with drop-down children return early, so only leaf
            ' items run actions.
            If e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") Then Exit Sub
            Dim mnu As ToolStripMenuItem = e.ClickedItem
            If mnu.HasDropDownItems Then Exit Sub

            ' The menu is closed before any action runs, so it is not left open behind the
            ' confirmation dialogs.
            CMS_Main.Close()
            ' Names are compared in lower case, so "mnu_RowAdd" matches "mnu_rowadd". The cut,
            ' copy and paste names are not added in this file.
            Select Case mnu.Name.ToLower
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
                    ' Only a Yes answer clears the data and rebuilds it through RefreshMe. Any
                    ' other answer leaves the sheet as it is.
                    If MsgBox("Chú ý: việc phân tích lại sẽ không giữ lại những thay đổi của bạn với bảng cước vận chuyển ô tô này." + _
                              vbCrLf + "Bạn có chắc chắn muốn phân tích lại hay không?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + _
                               MsgBoxStyle.Critical, "Chú ý") = MsgBoxResult.Yes Then

                        DataClear()
                        RefreshMe()
                    End If
            End Select
        End Sub

        Private Sub mnu_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Cut changes cells, so the grid is redrawn. Copy and Paste do not redraw here.
            Cut()
            Draw()
        End Sub

        Private Sub mnu_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Copy()
        End Sub

        Private Sub mnu_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Paste()
        End Sub

        Private Sub mnu_ChenDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' A new freight row is inserted at the first selected row. Nothing happens when there
            ' is no selection.
            If RangeSelected Is Nothing Then Exit Sub

            ThemDongCuoc(RangeSelected.RowIndex, True)
        End Sub

        Private Sub mnu_XoaDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                If RangeSelected Is Nothing Then Exit Sub
                Dim s As String = ""
                ' The word "những" is added to the prompt when more than one row is selected,
                ' making the question plural.
                If RangeSelected.RowCount > 1 Then
                    s = "những "
                End If

                If MsgBox("Bạn có chắc chắn muốn xóa " + s + "dòng được chọn?  ", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Dự toán Eta") = MsgBoxResult.Yes Then

                    Dim UnRedoItem As cEtaUnReDoItem = Nothing
                    ' The table is snapshotted before the rows are removed. After the removal,
                    ' Store adds the after-snapshot, so undo and redo swap whole tables through
                    ' FillEtaUnReDoItem.
                    UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)


                    RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)

                    ' The selection shrinks to one row, because the rows it covered no longer
                    ' exist.
                    RangeSelected.RowCount = 1

                    RefreshScrollMap()
                    Dim GridData = CurentHM.GridData_CuocOto(True)
                    Draw()

                    _UnRedo.Store(UnRedoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click")
            End Try
        End Sub

        Private Sub mnu_AnDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                If RangeSelected Is Nothing Then Exit Sub

                ' Hides the inclusive range of selected rows. For example, RowIndex 5 with
                ' RowCount 3 hides rows 5 to 7. Unlike deletion, this is not recorded for undo.
                ShowHideRows(RangeSelected.RowIndex, RangeSelected.RowIndex + RangeSelected.RowCount - 1, True)

                RefreshScrollMap()
                Draw()
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocOto.mnu_AnDong_Click")
            End Try
        End Sub

    End Class
End Namespace
