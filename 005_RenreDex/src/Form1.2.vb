' Handles the main form's menus, dock bars and project tree, and passes each action to the shared
' project data (DA, MyCT, CurentHM) or to the editor controls inside UMainContents1. A tree click
' first saves pending work on the node being left. It then switches the content tab and records
' the new node type in MyCT.ActiveNodeType, which the menu-opening handlers later read to enable
' or check their items. The docking handlers keep the width, Dock style and z-order of UDockBar1,
' ULeftPanel1 and UMainContents1 in step, so the left panel either floats over the content or sits
' fixed beside it. The edit commands all act on the item editor's GridTL1, and the Excel import
' and settings paths recalculate CurentHM.TLData before redrawing that grid.
Imports VBTreeView.Output
Imports RenreDex.Zendaria
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports BrameNix
Imports BrameNix.Converts
Imports FenveVia
Imports RenreDex.BrameNix
Imports System.Reflection
Imports RenreDex.Zendaria.classes
Imports RenreDex.GoiHamCode.PrintHelper
Imports RenreDex.My.Resources
Imports EtaTL.frm
Imports VBTreeView
Imports EtaImport.Eta.ImportData
Imports RenreDex.Zendaria.Init
Imports RenreDex.Zendaria.WelroVan
Imports RenreDex.Zendaria.Collections
Imports RenreDex.Zendaria.WinCores
Imports BrameNix.Core
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' In AutoHide mode the panel is undocked and floats against the right edge of a 20-pixel dock
    ''' bar at the same height, raised above the content. In Fix mode the dock bar collapses to zero
    ''' width and the panel docks left at its saved OldWidth.
    ''' </summary>
    Friend Sub ULeftPanel1_DockingModeChanged(ByVal DockingMode As BrameNix.mEnums.DockingModeEnum) Handles ULeftPanel1.DockingModeChanged
        Try
            If DockingMode = BrameNix.mEnums.DockingModeEnum.AutoHide Then
                UDockBar1.Width = 20
                ULeftPanel1.Dock = DockStyle.None
                ULeftPanel1.Left = UDockBar1.Right
                ULeftPanel1.Height = UDockBar1.Height
                ULeftPanel1.BringToFront()
            Else
                UDockBar1.Width = 0
                ULeftPanel1.Dock = DockStyle.Left
                ULeftPanel1.Width = ULeftPanel1.OldWidth
                ' WinForms lays out docked controls from the back of the z-order forward, so each
                ' control brought to the front here is placed after the previous one.
                ' UMainContents1 is raised last, so it is laid out after the left panel and the
                ' bottom bar.
                ULeftPanel1.BringToFront()
                ' The bottom bar is only raised when it has a height; a zero-height bar keeps its
                ' current place in the z-order.
                If UDockBarBottom1.Height > 0 Then
                    UDockBarBottom1.BringToFront()
                End If
                UMainContents1.BringToFront()
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "ULeftPanel1_DockingModeChanged", "", Nothing)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking swaps the panel between the left and right edges. Any Dock value other than
    ''' Left, including None in AutoHide mode, becomes Left.
    ''' </summary>
    Private Sub ULeftPanel1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ULeftPanel1.MouseDoubleClick
        Try
            If ULeftPanel1.Dock = DockStyle.Left Then
                ULeftPanel1.Dock = DockStyle.Right
            Else
                ULeftPanel1.Dock = DockStyle.Left
            End If
        Catch ex As Exception
            mEEr.Report(ex, "ULeftPanel1_MouseDoubleClick", "", Nothing)
        End Try
    End Sub

    Private Sub ULeftPanel1_NodeMouseClick(ByVal NodeName As String, iHMIndex As Integer, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ULeftPanel1.NodeMouseClick
        Try
            ' An empty node name leaves everything untouched, including the lock flag and the
            ' active node type.
            If NodeName = "" Then Exit Sub
            ' ActiveNodeType still holds the node being left, so this saves its pending edits. The
            ' HM editor refills its data if needed, and CPHMChung saves Excel additions only once
            ' its data has been initialised.
            Select Case MyCT.ActiveNodeType
                Case "HM"
                    If CurentHM IsNot Nothing Then
                        UMainContents1.UHMEditor1.FillDataIfNeed()
                    End If
                Case "CPHMChung"
                    With UMainContents1.UCPHMChung1
                        If .InitDataOK Then
                            .SaveExcelAdditions()
                        End If
                    End With
            End Select

            ' The lock flag stays raised while the node switches, and the checkbox is disabled
            ' unless an HM node re-enables it below. The Finally block lowers the flag even when
            ' an exception is reported.
            Lock_chk_TinhTheoTT012015_CheckedChanged = True
            chk_TinhTheoTT012015.Enabled = False
            ' Each fixed node maps to one tab index; index 1 is used only by HM nodes.
            ' n_congtrinh0 and n_thongtin share tab 0 but set different node types.
            Select Case NodeName.ToLower
                Case "n_congtrinh0"
                    UMainContents1.TabControl1.SelectedIndex = 0
                    MyCT.ActiveNodeType = "CongTrinh"
                Case "n_thongtin"
                    UMainContents1.TabControl1.SelectedIndex = 0
                    MyCT.ActiveNodeType = "ThongTinCongTrinh"
                Case "n_thgiaduthau"
                    UMainContents1.TabControl1.SelectedIndex = 2
                    MyCT.ActiveNodeType = "THGiaDT"
                Case "n_thcpxd"
                    UMainContents1.TabControl1.SelectedIndex = 3
                    MyCT.ActiveNodeType = "THCPXD"
                Case "n_thcptb"
                    UMainContents1.TabControl1.SelectedIndex = 4
                    MyCT.ActiveNodeType = "THCPTB"
                Case "n_cphmchung"
                    UMainContents1.TabControl1.SelectedIndex = 5
                    MyCT.ActiveNodeType = "CPHMChung"
                Case "n_ggtxd"
                    UMainContents1.TabControl1.SelectedIndex = 6
                    MyCT.ActiveNodeType = "GGTXD"
                Case "n_thkp"
                    UMainContents1.TabControl1.SelectedIndex = 7
                    MyCT.ActiveNodeType = "THKP"
                Case "n_bia"
                    UMainContents1.TabControl1.SelectedIndex = 8
                    MyCT.ActiveNodeType = "Bia"
                Case Else
                    ' Any name starting with n_hm opens an item. The item position comes from the
                    ' iHMIndex argument, not from the text of the name.
                    If NodeName.ToLower.StartsWith("n_hm") Then
                        chk_TinhTheoTT012015.Enabled = True
                        UMainContents1.TabControl1.SelectedIndex = 1
                        UMainContents1.UHMEditor1.GetInfos()
                        Dim sName As String = NodeName.ToLower
                        ' The grid of the item being left is saved only while the old HMIndex is
                        ' still a valid position. For example, with three items an old HMIndex of
                        ' 3 fails 3 <= 2 and is skipped.
                        If HMIndex <= DA.CongTrinh.HangMucs.Count - 1 Then _
                            CurentHM.GridData_SaveAll()
                        HMIndex = iHMIndex
                        UMainContents1.UHMEditor1.HM = DA.CongTrinh.HangMucs(HMIndex)
                        ' Items past the edition's SoHM limit open locked. With SoHM = 5, indexes
                        ' 0 to 4 are editable, and index 5 is locked and triggers the message.
                        Dim LockHangMuc As Boolean = HMIndex > mThongTinPB.SoHM - 1
                        UMainContents1.UHMEditor1.HM.isLock = LockHangMuc
                        If LockHangMuc Then
                            MsgBox_Security("Bản " & mThongTinPB.TenPhienBan & " chỉ sử dụng được tối đa " & mThongTinPB.SoHM & " hạng mục.", MsgBoxStyle.Information, 500)
                        End If
                        MyCT.ActiveNodeType = "HM"
                        ' Holding Ctrl selects tab 5 and then tab 4. Tab 4 is therefore always
                        ' reached through a real selection change, even if it was already
                        ' selected.
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            With UMainContents1.UHMEditor1
                                .TabControl_Content.SelectedIndex = 5
                                .TabControl_Content.SelectedIndex = 4
                            End With
                        End If
                    End If
            End Select
            ' Undo and redo availability is refreshed after every switch, because the active sheet
            ' may have changed.
            ToolBar.mToolBar.ResetUndoRedoEnable()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "ULeftPanel1_NodeMouseClick", "", Nothing)
        Finally
            Lock_chk_TinhTheoTT012015_CheckedChanged = False
        End Try
    End Sub

    ''' <summary>
    ''' The Excel-into-quantity item is enabled only when the active sheet's runtime type name is
    ''' exactly GridTLQT. A missing project or sheet leaves it disabled.
    ''' </summary>
    Private Sub mnu_File_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_File.DropDownOpening
        Try
            Dim EnableTL = False
            If MyCT IsNot Nothing AndAlso MyCT.ActiveSheet IsNot Nothing Then
                EnableTL = MyCT.ActiveSheet.GetType().Name = "GridTLQT"
            End If
            mnu_OpenExcelToCurTienLuong.Enabled = EnableTL
        Catch ex As Exception
            mEEr.Report(ex, "Form1.mnu_File_DropDownOpening", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A new project starts another process of the same executable, so the project open in this
    ''' window is left as it is.
    ''' </summary>
    Friend Sub mnu_NewCT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_NewCT.Click
        Try
            System.Diagnostics.Process.Start(Application.ExecutablePath)
        Catch ex As Exception
            mEEr.Report(ex, "Form1.mnu_NewCT_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' In LAN IO mode the open dialog is limited to the LAN project filter; otherwise all project
    ''' types are offered.
    ''' </summary>
    Friend Sub mnu_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Open.Click
        Try
            Dim filter As ImportData.FileFilterEnum = ImportData.FileFilterEnum.DuToan_All
            If aPublic.IOMode = aPublic.IOModeEnum.LAN Then filter = ImportData.FileFilterEnum.DuToan_EtaLAN
            ImportData.Import("", filter)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "Form1.mnu_Open_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Save passes False and Save As passes True to the same SaveDA routine.
    ''' </summary>
    Friend Sub mnu_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Save.Click
        Try
            Zendaria.IO.mIO.SaveDA(False)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_Save_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike Save, this call has no Try block, so an exception from SaveDA leaves the handler
    ''' unhandled here.
    ''' </summary>
    Private Sub mnu_SaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_SaveAs.Click
        Zendaria.IO.mIO.SaveDA(True)
    End Sub

    Private Sub mnu_OpenCurrentFolder_Click(sender As Object, e As EventArgs) Handles mnu_OpenCurrentFolder.Click
        DA.MoThuMuc("")
    End Sub

    ''' <summary>
    ''' Each "Open other" item calls the same Import with an empty path, differing only in the
    ''' filter that names the source format.
    ''' </summary>
    Private Sub mnu_OpenOther_G8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_OpenOther_G8.Click
        ImportData.Import("", ImportData.FileFilterEnum.DuToan_G8)
    End Sub

    Private Sub mnu_OpenOther_Escon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_OpenOther_Escon.Click
        ImportData.Import("", ImportData.FileFilterEnum.DuToan_Escon)
    End Sub

    Private Sub mnu_OpenOther_Delta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_OpenOther_Delta.Click
        ImportData.Import("", ImportData.FileFilterEnum.DuToan_Delta)
    End Sub


    Private Sub mnu_OpenOther_GXD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_OpenOther_GXD.Click
        ImportData.Import("", ImportData.FileFilterEnum.DuToan_Gxd)
    End Sub

    Private Sub mnu_OpenOther_ACITT_Click(sender As Object, e As EventArgs) Handles mnu_OpenOther_ACITT.Click
        ImportData.Import("", ImportData.FileFilterEnum.DuToan_Acitt)
    End Sub

    Private Sub mnu_OpenOther_ADTPro_Click(sender As Object, e As EventArgs) Handles mnu_OpenOther_ADTPro.Click
        ImportData.Import("", ImportData.FileFilterEnum.DuToan_ADTPro)
    End Sub

    Private Sub mnu_OpenOther_Other_Click(sender As Object, e As EventArgs) Handles mnu_OpenOther_Other.Click
        RenreDex.Zendaria.ImportData.ImportData.Import("", ImportData.FileFilterEnum.All_Files)
    End Sub

    ''' <summary>
    ''' Shared by two menu items. ImportExcelToHM writes into the grid's TLData.Data and returns
    ''' True only when data was taken, and only then does the follow-up dialog appear.
    ''' </summary>
    Private Sub mnu_OpenExcelToCurTienLuong_Click(sender As Object, e As EventArgs) Handles mnu_OpenExcelToCurTienLuong.Click, mnu_LienKet.Click
        Try
            With UMainContents1.UHMEditor1.UTienLuong1.GridTL1
                If ImportData.ImportExcelToHM("", .TLData.Data) Then
                    Dim msg As New MsgBoxYesNo()
                    msg.setTitle("Dự toán Eta")
                    msg.setLabel("Đã lấy dữ liệu từ vào thành công" & vbNewLine & "Vui lòng lựa chọn bước tiếp theo")
                    msg.setBtnYesText("Tra lại công tác")
                    msg.setBtnNoText("Giữ nguyên dữ liệu")
                    ' Yes reruns the grid's TraLaiDGDMAll handler on the imported rows; No keeps
                    ' them as imported. Either way the recalculation below runs.
                    If msg.ShowDialog() = DialogResult.Yes Then
                        .mnu_TraLaiDGDMAll_Click(Nothing, Nothing)
                    End If


                    ' The sheet data is rebuilt in this order before the grid is re-laid out:
                    ' numbering, surplus rows, group last rows, the quantity column, TinhLaiGT,
                    ' then the full sheet calculation. Header ranges and the scroll bar are set up
                    ' afterwards because the row set may have changed.
                    Dim tldata = CurentHM.TLData
                    tldata.AutoSTT(CurentHM, False)
                    tldata.XoaDuLieuThua()
                    tldata.ResetGroupsLastRow()
                    tldata.updateColKLuong()
                    tldata.TinhLaiGT(BrameNix.mEnums.LoaiDGEnum.All, -1)
                    tldata.CalcSheet(-1)
                    .InitHeaderRanges()
                    .InitScrollBar(-1)
                    .Draw()
                End If
            End With
        Catch ex As Exception
            mEEr.Report(ex, "mnu_OpenExcelToCurTienLuong_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the print preview; no project state is changed here.
    ''' </summary>
    Private Sub mnu_Print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Print.Click
        EtaPrint.mEtaPrint.ShowPreview()

    End Sub


    Private Sub mnu_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Exit.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Cancel returns with all panes still visible. Yes saves before hiding and No hides without
    ''' saving. If DA.Changed is False, no prompt is shown and the panes are hidden at once.
    ''' </summary>
    Private Sub CloseCongTrinh()
        If DA.Changed Then
            Dim result As MsgBoxResult = MsgBox("Công trình đã có sự thay đổi, bạn có muốn lưu lại hay không?    ", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, AppName)
            If result = MsgBoxResult.Cancel Then
                Exit Sub
            ElseIf result = MsgBoxResult.Yes Then
                DA.Save()
            End If
        End If
        UDockBar1.Visible = False
        ULeftPanel1.Visible = False
        UMainContents1.Visible = False
    End Sub
    ''' <summary>
    ''' Format Cells is enabled only for an HM node whose active sheet type name ends with GridTLQT.
    ''' The File menu, by contrast, compares the short type Name exactly.
    ''' </summary>
    Private Sub mnu_SoanThao_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_SoanThao.DropDownOpening
        Try
            Dim EnableFormatCell As Boolean = False
            ' If the node type is HM but CurentHM is Nothing, the exception is reported and the
            ' item keeps its previous Enabled state.
            If MyCT.ActiveNodeType = "HM" AndAlso CurentHM.ActiveSheet IsNot Nothing Then
                EnableFormatCell = CurentHM.ActiveSheet.GetType.ToString.EndsWith("GridTLQT")
            End If
            mnu_FormatCells.Enabled = EnableFormatCell
        Catch ex As Exception
            BrameNix.mEEr.Report(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The edit commands from here on go straight to GridTL1, whatever node is active in the tree.
    ''' </summary>
    Private Sub mnu_Undo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Undo.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Undo(True)
    End Sub

    Private Sub mnu_Redo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Redo.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Redo(True)
    End Sub

    Friend Sub mnu_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Cut.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Cut()
    End Sub

    Friend Sub mnu_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Copy.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Copy()
    End Sub

    Friend Sub mnu_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Paste.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Paste(False)
    End Sub

    Friend Sub mnu_ClearSelection_Click(sender As Object, e As EventArgs) Handles mnu_ClearSelection.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.ClearSelection()
    End Sub

    ''' <summary>
    ''' Mnu_ChenDong passes False and mnu_ChenNhieuDong passes True to the same RowInsert method.
    ''' </summary>
    Friend Sub Mnu_ChenDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mnu_ChenDong.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.RowInsert(False)
    End Sub

    Friend Sub mnu_ChenNhieuDong_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_ChenNhieuDong.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.RowInsert(True)
    End Sub

    Friend Sub mnu_XoaDong_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_XoaDong.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.RowRemove()
    End Sub

    Private Sub mnu_FormatCells_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_FormatCells.Click
        UMainContents1.UHMEditor1.UTienLuong1.GridTL1.ShowForm_FormatCells()
    End Sub

    ''' <summary>
    ''' The item's Checked state is stored in FormulaBar_Visible, which mnu_HienThi reads back to
    ''' set its check mark.
    ''' </summary>
    Private Sub mnu_ShowHideFormulaBar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ShowHideFormulaBar.Click
        FormulaBar_Visible = mnu_ShowHideFormulaBar.Checked
        ShowHideFormulaBar(FormulaBar_Visible)
    End Sub

    Private Sub mnu_ShowToolBar_Standard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ShowToolBar_Standard.Click
        UToolBar1.TS_Standard.Visible = mnu_ShowToolBar_Standard.Checked
    End Sub

    Private Sub mnu_ShowToolBar_DonGia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ShowToolBar_DonGia.Click
        UToolBar1.TS_DonGia.Visible = mnu_ShowToolBar_DonGia.Checked
    End Sub

    ''' <summary>
    ''' The check marks are taken from the toolbars' real visibility each time the menu opens, so
    ''' they cannot drift from it.
    ''' </summary>
    Private Sub mnu_ShowHideToolBar_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_ShowHideToolBar.DropDownOpening
        mnu_ShowToolBar_Standard.Checked = UToolBar1.TS_Standard.Visible
        mnu_ShowToolBar_DonGia.Checked = UToolBar1.TS_DonGia.Visible
    End Sub

    ''' <summary>
    ''' Nothing happens before StartUpOK. Checked fixes the panel docked left; unchecked puts it in
    ''' AutoHide at zero width, against the dock bar.
    ''' </summary>
    Friend Sub mnu_ShowHideProjectTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ShowHideProjectTree.Click
        If StartUpOK Then
            If mnu_ShowHideProjectTree.Checked Then
                ULeftPanel1.DockingMode = mEnums.DockingModeEnum.Fix
                UDockBar1.Width = 0
                UDockBarBottom1.BringToFront()
                UMainContents1.BringToFront()
                ' A saved width under 10 is replaced by 200, so a panel that was collapsed reopens
                ' wide enough to see. For example, OldWidth 0 becomes 200.
                If ULeftPanel1.OldWidth < 10 Then ULeftPanel1.OldWidth = 200
                ULeftPanel1.Width = ULeftPanel1.OldWidth
                ULeftPanel1.Dock = DockStyle.Left

            Else
                ULeftPanel1.DockingMode = mEnums.DockingModeEnum.AutoHide
                UDockBar1.Width = 20
                ULeftPanel1.Width = 0
                ULeftPanel1.Dock = DockStyle.None
                ULeftPanel1.Left = UDockBar1.Right
                ULeftPanel1.BringToFront()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only after StartUpOK. Checked selects AutoHide; unchecked selects Fix after restoring a
    ''' usable height.
    ''' </summary>
    Friend Sub mnu_ShowHideDMW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ShowHideDMW.Click
        If StartUpOK Then
            Try
                If mnu_ShowHideDMW.Checked Then
                    UMainContents1.UHMEditor1.UTienLuong1.pnDinhMuc.DockingMode = mEnums.DockingModeEnum.AutoHide
                Else
                    ' A saved height under 40 is raised to 80, and the current height is set to
                    ' match, so the fixed panel does not reopen nearly closed.
                    If UMainContents1.UHMEditor1.UTienLuong1.pnDinhMuc.OldHeight < 40 Then
                        UMainContents1.UHMEditor1.UTienLuong1.pnDinhMuc.OldHeight = 80
                        UMainContents1.UHMEditor1.UTienLuong1.pnDinhMuc.Height = 80
                    End If
                    UMainContents1.UHMEditor1.UTienLuong1.pnDinhMuc.DockingMode = mEnums.DockingModeEnum.Fix
                End If
                ' After the mode is set, the panel's dock-button handler is called directly with
                ' Nothing arguments, the same handler its own button runs.
                UMainContents1.UHMEditor1.UTienLuong1.pnDinhMuc.cmd_DockingMode_MouseDown(Nothing, Nothing)
            Catch ex As Exception
                mEEr.Report(ex, "Form1.mnu_ShowHideDMW_Click", "", Nothing)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Every check mark is taken from live state each time the menu opens: the docking modes, the
    ''' stored formula bar flag and the status bar's visibility.
    ''' </summary>
    Private Sub mnu_HienThi_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HienThi.DropDownOpening
        mnu_ShowHideProjectTree.Checked = ULeftPanel1.DockingMode = mEnums.DockingModeEnum.Fix
        mnu_ShowHideDMW.Checked = UMainContents1.UHMEditor1.UTienLuong1.pnDinhMuc.DockingMode = mEnums.DockingModeEnum.Fix
        mnu_ShowHideFormulaBar.Checked = FormulaBar_Visible
        mnu_ShowHideStatusBar.Checked = UBottomPanel1.Visible

    End Sub

    Private Sub mnu_ShowHideStatusBar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ShowHideStatusBar.Click
        UBottomPanel1.Visible = mnu_ShowHideStatusBar.Checked
    End Sub

    Private Sub mnu_ShowFullScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ShowFullScreen.Click
        FullScreenToggle()
    End Sub

    ''' <summary>
    ''' The three automatic average price switches show the project's values each time the menu opens, set under the
    ''' lock so that setting them stores nothing.
    ''' </summary>
    Private Sub mnu_CongTrinh_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CongTrinh.DropDownOpening
        ' The lock is raised before the three items are set and lowered in Finally, so the shared
        ' CheckedChanged handler neither writes these values back nor sets DA.Changed.
        Try
            Lock_mnu_TuDongCapNhatGiaTB_VT_CheckedChanged = True
            mnu_TuDongCapNhatGiaTB_VL.Checked = DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_VL
            mnu_TuDongCapNhatGiaTB_NC.Checked = DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_NC
            mnu_TuDongCapNhatGiaTB_M.Checked = DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_M
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "Form1.mnu_CongTrinh_DropDownOpening", "", Nothing)
        Finally
            Lock_mnu_TuDongCapNhatGiaTB_VT_CheckedChanged = False
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all three items and picks the project flag by the sender's Name. It reads
    ''' Name and Checked from the untyped sender through late binding.
    ''' </summary>
    Private Sub mnu_TuDongCapNhatGiaTB_VT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TuDongCapNhatGiaTB_VL.CheckedChanged, mnu_TuDongCapNhatGiaTB_NC.CheckedChanged, mnu_TuDongCapNhatGiaTB_M.CheckedChanged
        ' Changes made during startup, or while the menu-opening lock is raised, are ignored.
        If StartUpOK AndAlso Not Lock_mnu_TuDongCapNhatGiaTB_VT_CheckedChanged Then
            Try
                If DA Is Nothing Then Exit Sub
                If DA.CongTrinh Is Nothing Then Exit Sub
                Select Case sender.Name
                    Case "mnu_TuDongCapNhatGiaTB_VL"
                        DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_VL = sender.Checked
                    Case "mnu_TuDongCapNhatGiaTB_NC"
                        DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_NC = sender.Checked
                    Case "mnu_TuDongCapNhatGiaTB_M"
                        DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_M = sender.Checked
                End Select
                ' Any switch the user makes marks the project as changed, so CloseCongTrinh will
                ' ask to save it.
                DA.Changed = True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "Form1.mnu_TuDongCapNhatGiaTB_VT_CheckedChanged", "", Nothing)
            End Try
        End If

    End Sub

    Private Sub mnu_TienLuong_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TienLuong.DropDownOpening
        Try
            ' GhiChuDMSuaDoi is read from the current item's property set. Converts.ToBool falls
            ' back to False when the value cannot be read as a boolean.
            mnu_GhiChuDMSuaDoi.Checked = Converts.ToBool(CurentHM.getProperties.item("GhiChuDMSuaDoi", , True), False)
            mnu_ToMauDienGiaiKL.Checked = GridTL_DienGiaiColor
        Catch ex As Exception
            BrameNix.mEEr.Report(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The check state is written into the current item's properties and the grid is redrawn to
    ''' show it. A missing CurentHM ends in the reported exception.
    ''' </summary>
    Private Sub mnu_GhiChuDMSuaDoi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_GhiChuDMSuaDoi.Click
        Try
            CurentHM.getProperties().Item("GhiChuDMSuaDoi", , True) = mnu_GhiChuDMSuaDoi.Checked
            UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex)
        End Try
    End Sub

    ''' <summary>
    ''' GridTL_DienGiaiColor is a setting outside the current item. The redraw applies it to the
    ''' open grid right away.
    ''' </summary>
    Private Sub mnu_ToMauDienGiaiKL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_ToMauDienGiaiKL.Click
        Try
            GridTL_DienGiaiColor = mnu_ToMauDienGiaiKL.Checked
            UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.mnu_ToMauDienGiaiKL_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same handler as the toolbar's ThamTra button, with Nothing arguments.
    ''' </summary>
    Private Sub mnu_ThamTra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ThamTra.Click
        UToolBar1.cmd_ThamTra_Click(Nothing, Nothing)
    End Sub

    Private Sub mnu_TienDo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_TienDo.Click

    End Sub

    ''' <summary>
    ''' The About form is shown modally and is created anew on each click.
    ''' </summary>
    Private Sub mnu_AboutRenreDex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_AboutRenreDex.Click
        Try
            Dim frm As New frmAbout
            frm.ShowDialog()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_AboutRenreDex_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Hovering the VB_CongTrinh dock button starts the panel with a positive first argument; any
    ''' other button passes the negative value used by the other mouse handlers.
    ''' </summary>
    Private Sub UDockBar1_ButtonMouseMove(ByVal ButtonName As String) Handles UDockBar1.ButtonMouseMove
        If ButtonName = "VB_CongTrinh" Then
            ULeftPanel1.StartShowing(20, 5)
        Else

            ULeftPanel1.StartShowing(-20, 5)

        End If
    End Sub

    Private Sub UDockBar1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UDockBar1.MouseMove
        ' Only the left part of the dock bar triggers the call; the last 5 pixels do not. With a
        ' 20-pixel bar, X values 0 to 14 trigger it.
        If e.X < (UDockBar1.Width - 5) Then ULeftPanel1.StartShowing(-20, 5)
    End Sub


    Private Sub UMainContents1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UMainContents1.MouseMove
        ' Every mouse move over the main contents repeats the same StartShowing(-20, 5) call as
        ' the dock bar.
        ULeftPanel1.StartShowing(-20, 5)

    End Sub

    Private Sub mnu_ChuyenDoiPC30PC40_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' After the modal settings form closes, whatever its result, the current item's TLData is
    ''' recalculated in this order before redrawing: the quantity column, the price coefficient
    ''' formulas, TinhLaiGT for all price types, then the full sheet. A missing CurentHM reaches the
    ''' Catch after the dialog.
    ''' </summary>
    Private Sub mnu_Settings_Click(sender As Object, e As EventArgs) Handles mnu_Settings.Click
        Try
            Dim fSettings As New frmSettings
            fSettings.ShowDialog()
            Dim mData = CurentHM.TLData
            mData.updateColKLuong()
            mData.DatLaiCongThucDonGiaNhanHeSo_All()
            mData.TinhLaiGT(BrameNix.mEnums.LoaiDGEnum.All, -1)
            mData.CalcSheet(-1)
            UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "Form1.mnu_Settings_Click", "", Nothing)
        End Try
    End Sub

#Region "Others"
    ''' <summary>
    ''' Opens the import with the Excel file filter and an empty path, the same entry point as the
    ''' other Open items.
    ''' </summary>
    Private Sub mnu_OpenExcel_Click(sender As Object, e As EventArgs) Handles mnu_OpenExcel.Click
        ImportData.Import("", ImportData.FileFilterEnum.ExcelFiles)
    End Sub
#End Region

End Class
