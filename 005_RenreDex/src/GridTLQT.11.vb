' Handles the grid's right-click menu: CMS_Grid_Opening enables items from the selected row and
' the CV row before it, and each click handler passes the selection or the whole sheet to TLData
' or ToolBar.mToolBar. Handlers that change many values follow one order: reset
' AppMain.MyGD.VL_CuocOto588_HasLoaded, clone TLData.Data into a cEtaUnReDoItem, run the TLData
' call, recompute with TinhLaiGT, run DanhDauSaiLechDG, Draw and DoRangeSelectionChanged, set
' AppMain.DA.Changed, then Store the before and after clones in _UnRedo. Rows below index 5 are
' kept out of row insert, remove and clear, and out of the whole-sheet PC ranges.
Imports MiraLio.WelroVan
Imports BrameNix
Imports RenreDex.Zendaria.WelroVan.WelroVan0
Imports RenreDex.Zendaria.EtaData.EtaData0

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

#Region "Grid"

    Private Sub CMS_Grid_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles CMS_Grid.Closed
    End Sub

    ''' <summary>
    ''' When CMS_Grid_Cancel is set, this opening is cancelled and the flag is cleared, so it blocks
    ''' one opening only and the next right-click opens normally.
    ''' </summary>
    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        If Me.CMS_Grid_Cancel = True Then
            e.Cancel = True
            Me.CMS_Grid_Cancel = False
            Exit Sub
        End If

        ' DisableCMS runs before the no-selection exit, so with nothing selected the menu opens
        ' with whatever state DisableCMS leaves.
        Me.DisableCMS()

        If Me.RangeSelected Is Nothing Then Exit Sub

        ' Paste is offered only when the clipboard holds non-empty text.
        mnu_Paste.Enabled = (My.Computer.Clipboard.GetText <> "")

        ' Index 5 is the first row that can be inserted, removed or cleared; a selection starting
        ' at row 4 leaves these three items in the state DisableCMS gave them. mnu_RowRemove_Click
        ' repeats the same check.
        If (Me.RangeSelected.RowIndex >= 5) Then

            mnu_RowInsert.Enabled = True
            mnu_RowRemove.Enabled = True
            mnu_ClearSelection.Enabled = True
        End If

        ' The check mark shows the ThayTenCVKhiTraLaiCV field, which
        ' mnu_ThayTenCVKhiTraLaiDG_Click writes back when the item is toggled.
        mnu_ThayTenCVKhiTraLaiDG.Checked = Me.ThayTenCVKhiTraLaiCV

        ' mnu_Vua depends on the CV row above the selection. Its VTs text is parsed by cHPCV, and
        ' the item is enabled when Vuas is a non-empty array. With no previous CV row the item
        ' keeps its state from DisableCMS.
        Dim PrevCVRow As DataRow = Me.TLData.GetPrevCV(Me.RangeSelected.RowIndex)
        If PrevCVRow IsNot Nothing Then
            Dim PrevCV_VTs As New Zendaria.EtaData.cHPCV(CStr(PrevCVRow("VTs")))

            If (Not PrevCV_VTs.Vuas Is Nothing AndAlso PrevCV_VTs.Vuas.Length > 0) Then
                mnu_Vua.Enabled = True
            End If

            ' XiMangPC is checked only as a fallback when Vuas did not already enable the item.
            If mnu_Vua.Enabled = False AndAlso PrevCV_VTs.XiMangPC <> "" Then
                mnu_Vua.Enabled = True
            End If
        End If

        ' The trimmed DVTinh unit is kept in the item's Tag so its click handler can read it. For
        ' example, " m3 " gives Tag "m3" and an enabled item, and a blank unit gives Tag "" and a
        ' disabled one.
        Dim drv = Me.TLData(Me.RangeSelected.RowIndex)
        If drv IsNot Nothing Then
            Me.mnu_DoiDonVi.Tag = Converts.ToStr(drv("DVTinh"), "").Trim
            Me.mnu_DoiDonVi.Enabled = Converts.ToStr(drv("DVTinh"), "").Trim <> ""
        Else
            Me.mnu_DoiDonVi.Tag = ""
            Me.mnu_DoiDonVi.Enabled = False
        End If
    End Sub

    Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Copy.Click
        Me.Copy()
    End Sub

    Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Paste.Click
        ' Ctrl held while clicking Paste passes True to Paste, and a plain click passes False.
        If My.Computer.Keyboard.CtrlKeyDown Then
            Me.Paste(True)
        Else
            Me.Paste(False)
        End If
    End Sub

    ''' <summary>
    ''' Insert passes False to RowInsert, and mnu_RowInsertMore_Click passes True.
    ''' </summary>
    Private Sub mnu_RowInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_RowInsert.Click
        Me.RowInsert(False)
    End Sub

    Private Sub mnu_RowInsertMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_RowInsertMore.Click
        Me.RowInsert(True)
    End Sub

    Private Sub mnu_RowRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_RowRemove.Click
        Try
            If Me.RangeSelected Is Nothing Then Exit Sub
            ' These are the same header guards that CMS_Grid_Opening uses, repeated because the
            ' handler can run without the menu having checked them.
            If Me.RangeSelected.RowIndex < 5 Then Exit Sub

            Dim drs As DataRow = Me.TLData.Item(Me.RangeSelected.RowIndex)
            If (drs Is Nothing) Then Exit Sub

            Dim MsgBox_Show As Boolean = False

            ' The flag is reset before the prompt, so it stays reset even if the user then
            ' declines the removal.
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False

            ' Each test runs only while no earlier field has triggered the prompt. A row whose
            ' text fields are all blank and whose DonGia converts to 0 is removed without asking.
            If (Not MsgBox_Show AndAlso drs(eD.IDX) <> "") Then MsgBox_Show = True
            If (Not MsgBox_Show AndAlso drs(eD.MSHieu) <> "") Then MsgBox_Show = True
            If (Not MsgBox_Show AndAlso drs(eD.MaHieuVT) <> "") Then MsgBox_Show = True
            If (Not MsgBox_Show AndAlso drs(eD.TenCVVT) <> "") Then MsgBox_Show = True
            If (Not MsgBox_Show AndAlso drs(eD.Val0s) <> "") Then MsgBox_Show = True
            If (Not MsgBox_Show AndAlso drs(eD.Val0Ex) <> "") Then MsgBox_Show = True
            If (Not MsgBox_Show AndAlso Converts.ToDbl(drs(eD.DonGia), 0) <> 0) Then MsgBox_Show = True

            If MsgBox_Show Then
                ' OkCancel (1) Or AbortRetryIgnore (2) gives 3, which is the YesNoCancel button
                ' set, so the dialog can return Yes. Both No and Cancel leave the row in place.
                If MsgBox("Bạn có chắc chắn muốn xóa dòng dữ liệu này?", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, "Chú ý") <> MsgBoxResult.Yes Then Exit Sub
            End If

            Me.RowRemove()
        Catch ex As Exception
            ' Any exception is reported through mEEr.Report, tagged with the handler name, and the
            ' grid is left as it was at that point.
            mEEr.Report(ex, "GridTLQT.mnu_RowRemove_Click", "", Nothing)
        End Try

    End Sub

    Private Sub mnu_ClearSelection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_ClearSelection.Click
        AppMain.MyGD.VL_CuocOto588_HasLoaded = False

        Dim U As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

        ' The "before" snapshot is taken ahead of ClearSelection so the undo item holds the
        ' content before it was cleared.
        U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
        ' If the clone reports OutOfMemory, the undo history is cleared to free its stored tables
        ' and the clone is tried again. The same retry appears in every handler that takes a
        ' snapshot.
        If MiraLio.EtaDataTable.mDataTable.OutOfMemory = True Then
            Me._UnRedo.Clear(True, True)
            U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
        End If
        Me.ClearSelection()

        ' Store pairs the earlier snapshot U with a fresh clone taken after the change, giving the
        ' two states undo and redo switch between.
        Me._UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"))
    End Sub

    ''' <summary>
    ''' Both PC-conversion items share this handler. The work is done by ToolBar.mToolBar, and
    ''' DoRangeSelectionChanged then refreshes what depends on the current selection.
    ''' </summary>
    Private Sub mnu_ChuyenDoiPC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_DoiPCVua.Click, mnu_DoiPCVua222.Click
        AppMain.MyGD.VL_CuocOto588_HasLoaded = False
        ToolBar.mToolBar.GridTL_mnu_ChuyenDoiPC_Click()
        Me.DoRangeSelectionChanged()
    End Sub

    Private Sub mnu_ChuyenDoiPCForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub mnu_TraLaiDGDM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGDM.Click

    End Sub

    Private Sub mnu_ThayTenCVKhiTraLaiDG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ThayTenCVKhiTraLaiDG.Click
        AppMain.MyGD.VL_CuocOto588_HasLoaded = False
        Me.ThayTenCVKhiTraLaiCV = Me.mnu_ThayTenCVKhiTraLaiDG.Checked
        ' The setting is saved as CStr text ("True" or "False") under the key
        ' "TienLuong.ThayTenCVKhiTraLaiCV", so it is stored with the project data.
        AppMain.DA.QuyetToans.Infos.Item("TienLuong.ThayTenCVKhiTraLaiCV", "", True) = CStr(Me.ThayTenCVKhiTraLaiCV)
    End Sub

    ''' <summary>
    ''' Works on the selected rows from RowIndex to BottomRowIndex. The return values of TraLaiDG
    ''' and TraLaiDM are not checked, so the redraw, the Changed flag and the undo Store run
    ''' whenever no exception occurs.
    ''' </summary>
    Private Sub mnu_TraLaiDGDMOne_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGDMOne.Click
        Try
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False
            Dim U As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

            U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            If MiraLio.EtaDataTable.mDataTable.OutOfMemory = True Then
                Me._UnRedo.Clear(True, True)
                U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            End If

            With AppMain.MyGD
                ' Prices are restored before norms, and TinhLaiGT runs with LoaiDGEnum.All only
                ' after both. The recalculation therefore sees the restored values.
                ' ThayTenCVKhiTraLaiCV is passed for both of its two parameters.
                .TLData.TraLaiDG(Me.RangeSelected.RowIndex, _
                                 Me.RangeSelected.BottomRowIndex, _
                                 Me.ThayTenCVKhiTraLaiCV, _
                                 Me.ThayTenCVKhiTraLaiCV, True, True, True, True)
                ' GiaTBs is passed as it stands here. Only mnu_TraLaiDGDMAll_Click refreshes it
                ' first through GiaTBs_Save.
                .TLData.TraLaiDM(Me.RangeSelected.RowIndex, _
                                 Me.RangeSelected.BottomRowIndex, _
                                 BrameNix.PCVuaEnum.TheoMacDinh, _
                                 AppMain.MyGD.GiaTBs)

                .TLData.TinhLaiGT(BrameNix.LoaiDGEnum.All, -1)

                ' DanhDauSaiLechDG runs after TinhLaiGT, so it works on the recomputed rows.
                Me.DanhDauSaiLechDG(False, 0)
                Me.Draw()
                Me.DoRangeSelectionChanged()

                AppMain.DA.Changed = True

                ' The after-clone is taken last, after every change in this handler, so redo
                ' restores the full result.
                Me._UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"))
            End With

        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.mnu_TraLaiDGDMOne_Click", "", Nothing)
        End Try

    End Sub


    ''' <summary>
    ''' For every CTVT row whose VTGroup is not 'TT', this copies GiaTB into AppMain.MyGD.GiaTBs
    ''' under the trimmed, upper-cased MSVT, but only when GiaTB differs from GiaGoc. For example,
    ''' MSVT " xm01 " with GiaGoc 1000 and GiaTB 1200 gives GiaTBs("XM01") = 1200. If GiaTB were
    ''' 1000, an existing entry would be removed. Existing keys are overwritten. With no
    ''' matching rows it returns False, and exceptions are swallowed.
    ''' </summary>
    Private Function GiaTBs_Save() As Boolean
        Try
            With AppMain.MyGD
                ' The rows come sorted by MSVT, which decides which row is processed last when two
                ' rows share a key.
                Dim drs() As DataRow = .CTVT.Data.Select("VTGroup<>'TT'", "MSVT")
                If drs Is Nothing Then : Return False : End If
                If drs.Length = 0 Then : Return False : End If

                Dim MSVT As String
                Dim GiaGoc As Double
                Dim GiaTB As Double

                For i As Integer = 0 To drs.Length - 1
                    With drs(i)
                        ' Keys are trimmed and upper-cased, so " xm01" and "XM01 " share one
                        ' entry. The row processed later wins, and if that row's prices are equal
                        ' it removes the entry the earlier row added.
                        MSVT = Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper
                        GiaGoc = Converts.ToDbl(.Item("GiaGoc"), 0)
                        GiaTB = Converts.ToDbl(.Item("GiaTB"), 0)

                        ' The two prices are compared as exact Doubles, so any tiny difference
                        ' counts as changed.
                        If GiaTB <> GiaGoc Then
                            If AppMain.MyGD.GiaTBs.ContainsKey(MSVT) = False Then
                                AppMain.MyGD.GiaTBs.Add(MSVT, GiaTB)
                            Else
                                AppMain.MyGD.GiaTBs(MSVT) = GiaTB
                            End If
                        ElseIf AppMain.MyGD.GiaTBs.ContainsKey(MSVT) Then
                            AppMain.MyGD.GiaTBs.Remove(MSVT)
                        End If

                    End With
                Next
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' The dialog is created in a Using block, so it is disposed on every exit, including Cancel.
    ''' On Cancel only the VL_CuocOto588_HasLoaded reset has happened.
    ''' </summary>
    Friend Sub mnu_TraLaiDGDMAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGDMAll.Click
        Try
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False
            Using f As New frmTraLaiDGDMAll
            ' The dialog starts from the saved setting, but its choice is used only for this run
            ' and is not written back to ThayTenCVKhiTraLaiCV.
            f.chk_TraLaiTenCV.Checked = Me.ThayTenCVKhiTraLaiCV
            If f.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

            ' GiaTBs_Save changes AppMain.MyGD.GiaTBs before the snapshot is taken. The undo item
            ' covers only TLData.Data, so undo does not roll back GiaTBs.
            Me.GiaTBs_Save()

            Dim U As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

            U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            If MiraLio.EtaDataTable.mDataTable.OutOfMemory = True Then
                Me._UnRedo.Clear(True, True)
                U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            End If

            With AppMain.MyGD

                ' The three checkboxes go straight to TraLaiDG_All. Its result is ignored, and
                ' TinhLaiGT below runs even when nothing was changed.
                .TLData.TraLaiDG_All( _
                                     f.chk_TraLaiTenCV.Checked, _
                                     f.chk_TraLaiDVTinh.Checked, _
                                     f.chk_TraLaiDG.Checked)

                If f.chk_TraLaiDM.Checked Then
                    ' With chk_GiuLaiGiaTB ticked, the dictionary just refreshed by GiaTBs_Save is
                    ' passed. Otherwise Nothing is passed in its place.
                    If f.chk_GiuLaiGiaTB.Checked Then
                        .TLData.TraLaiDM_All(BrameNix.PCVuaEnum.TheoMacDinh, .GiaTBs)
                    Else
                        .TLData.TraLaiDM_All(BrameNix.PCVuaEnum.TheoMacDinh, Nothing)
                    End If
                End If

                .TLData.TinhLaiGT(BrameNix.LoaiDGEnum.All, -1)

            End With

            Me.DanhDauSaiLechDG(False, 0)

            Me.Draw()
            Me.DoRangeSelectionChanged()

            AppMain.DA.Changed = True

            Me._UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"))
            End Using

        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.mnu_TraLaiDGDMAll_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_TraLaiDGCT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGCT.Click
        Try
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False

            Dim U As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

            U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            If MiraLio.EtaDataTable.mDataTable.OutOfMemory = True Then
                Me._UnRedo.Clear(True, True)
                U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            End If

            ' Only a True result from TraLaiDG triggers the recompute, the marking, the redraw and
            ' the Changed flag.
            If Me.TLData.TraLaiDG(Me.RangeSelected.RowIndex, _
                                  Me.RangeSelected.BottomRowIndex, _
                                  Me.ThayTenCVKhiTraLaiCV, _
                                  Me.ThayTenCVKhiTraLaiCV, True, True, True, True) Then

                Me.TLData.TinhLaiGT(BrameNix.LoaiDGEnum.All, -1)

                Me.DanhDauSaiLechDG(False, 0)
                Me.Draw()
                AppMain.DA.Changed = True
            End If

            ' Store and DoRangeSelectionChanged run even when TraLaiDG returns False. A call that
            ' changes nothing still adds an undo step whose two states are the same.
            Me._UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"))

            Me.DoRangeSelectionChanged()

        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.mnu_TraLaiDGCT_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_TraLaiDGAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.TLData.TraLaiDG_All(False, False, True) = True Then
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False
            Me.TLData.TinhLaiGT(BrameNix.LoaiDGEnum.All, -1)
            AppMain.DA.Changed = True
            Me.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the DG handlers, no TinhLaiGT or Draw follows TraLaiDM here, and DanhDauSaiLechDG
    ''' gets True instead of False.
    ''' </summary>
    Private Sub mnu_TraLaiDMCT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDMCT.Click
        Try
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False
            Dim U As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

            U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            If MiraLio.EtaDataTable.mDataTable.OutOfMemory = True Then
                Me._UnRedo.Clear(True, True)
                U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            End If

            If Me.TLData.TraLaiDM(Me.RangeSelected.RowIndex, _
                                  Me.RangeSelected.BottomRowIndex, _
                                  BrameNix.PCVuaEnum.TheoMacDinh, _
                                  AppMain.MyGD.GiaTBs) Then

                Me.DoRangeSelectionChanged()
                Me.DanhDauSaiLechDG(True, 0)
                AppMain.DA.Changed = True
            End If

            Me._UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"))

        Catch ex As Exception
            mEEr.Report(ex, "mnu_TraLaiDMCT_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' This is the whole-sheet form of mnu_TraLaiDMCT_Click, with the same follow-up and the same
    ''' unconditional Store.
    ''' </summary>
    Private Sub mnu_TraLaiDMAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDMAll.Click
        Try
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False
            Dim U As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

            U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            If MiraLio.EtaDataTable.mDataTable.OutOfMemory = True Then
                Me._UnRedo.Clear(True, True)
                U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
            End If

            If Me.TLData.TraLaiDM_All(BrameNix.PCVuaEnum.TheoMacDinh, _
                                      AppMain.MyGD.GiaTBs) Then

                Me.DoRangeSelectionChanged()
                Me.DanhDauSaiLechDG(True, 0)
                AppMain.DA.Changed = True
            End If

            Me._UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"))

        Catch ex As Exception
            mEEr.Report(ex, "mnu_TraLaiDMAll_Click", "", Nothing)
        End Try
    End Sub

    Friend Sub mnu_TraLaiDGDMForm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiDGDMForm.Click
        Try
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False

            ' With no selection both indexes stay -1. An option is enabled only for an index above
            ' 0, so index 0 disables it too.
            Dim ParentGroup As Integer = -1
            Dim PrevCV As Integer = -1
            If Me.RangeSelected IsNot Nothing Then
                ParentGroup = Me.TLData.GetParentGroup(Me.RangeSelected.RowIndex)
                PrevCV = Me.TLData.GetPrevCVIndex(Me.RangeSelected.RowIndex)
            End If

            Dim f As New frmTraLaiDGDM
            f.opt_TraLaiNhom.Enabled = (ParentGroup > 0)
            f.opt_TraLaiCT.Enabled = (PrevCV > 0)

            ' On OK, only DanhDauSaiLechDG runs between the two snapshots taken below. On any
            ' other result nothing is stored.
            Dim D As DialogResult = f.ShowDialog
            If D = Windows.Forms.DialogResult.OK Then
                Dim U As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

                U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
                If MiraLio.EtaDataTable.mDataTable.OutOfMemory = True Then
                    Me._UnRedo.Clear(True, True)
                    U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
                End If

                Me.DanhDauSaiLechDG(True, 0)
                Me._UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"))

            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.mnu_TraLaiDGDMForm_Click", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' The menu item forwards to TinhLaiDGCT, which is Friend so other code can start the same
    ''' recalculation.
    ''' </summary>
    Private Sub mnu_TinhLaiDG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TinhLaiDG.Click
        Me.TinhLaiDGCT()
    End Sub
    Private Sub mnu_TinhLaiDGCT_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Friend Sub TinhLaiDGCT()
        Try
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False

            Dim U As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            ' The snapshot is taken before the dialog opens. Store runs only when the dialog is
            ' confirmed, also when the recalculation fails.
            U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTL"), Nothing, Nothing)
            If MiraLio.EtaDataTable.mDataTable.OutOfMemory = True Then
                Me._UnRedo.Clear(True, True)
                U = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTL"), Nothing, Nothing)
            End If


            Dim F As New frmTinhLaiDG
            ' If the dialog is not confirmed, the snapshot U is simply dropped.
            Dim D As DialogResult = F.ShowDialog
            If D = Windows.Forms.DialogResult.OK Then
                ' The price source defaults to GiaGoc (opt_GiaTT, the announced price). opt_GiaTB is tested before opt_GiaHT, so it
                ' takes precedence.
                Dim DG As BrameNix.GiaEnum = BrameNix.GiaEnum.GiaGoc
                If F.opt_GiaTB.Checked Then
                    DG = BrameNix.GiaEnum.GiaTB
                ElseIf F.opt_GiaHT.Checked Then
                    DG = BrameNix.GiaEnum.GiaHT
                End If

                Dim TinhLai_OK As Boolean = False
                Try
                    With Me.TLData
                        ' For the whole sheet, one TinhLaiGT call with LoaiDGEnum.All follows.
                        ' For a range, each row listed in M is recomputed only for the price kinds
                        ' ticked in the dialog.
                        If F.isTinhLaiDGAll = True Then

                            If .TinhLaiDG_All(AppMain.DA.CongTrinh, DG, F.chk_DGVL.Checked, F.chk_DGVLp.Checked, F.chk_DGNC.Checked, F.chk_DGM.Checked) = True Then
                                .TinhLaiGT(BrameNix.LoaiDGEnum.All, -1)

                                TinhLai_OK = True
                            End If
                        Else
                            ' M starts as Nothing and is read only after TinhLaiDG_Range returns
                            ' True. If it is still Nothing then, M.Count throws and the inner
                            ' Catch reports it, leaving TinhLai_OK False.
                            Dim M As List(Of Integer) = Nothing

                            If .TinhLaiDG_Range(AppMain.DA.CongTrinh, RangeSelected, DG, F.chk_DGVL.Checked, F.chk_DGVLp.Checked, F.chk_DGNC.Checked, F.chk_DGM.Checked, M) = True Then
                                If M.Count > 0 Then
                                    ' Example: with M = {12, 15} and only DGVL and DGNC ticked,
                                    ' four calls run, in this order: (DGVL,12), (DGNC,12),
                                    ' (DGVL,15), (DGNC,15).
                                    For Each RowIndex As Integer In M
                                        If F.chk_DGVL.Checked = True Then
                                            .TinhLaiGT(BrameNix.LoaiDGEnum.DGVL, RowIndex)
                                        End If
                                        If F.chk_DGVLp.Checked = True Then
                                            .TinhLaiGT(BrameNix.LoaiDGEnum.DGVLP, RowIndex)
                                        End If
                                        If F.chk_DGNC.Checked = True Then
                                            .TinhLaiGT(BrameNix.LoaiDGEnum.DGNC, RowIndex)
                                        End If
                                        If F.chk_DGM.Checked = True Then
                                            .TinhLaiGT(BrameNix.LoaiDGEnum.DGM, RowIndex)
                                        End If
                                    Next
                                End If
                                ' The flag is set even when M is empty, so an empty range still
                                ' redraws and marks the project changed.
                                TinhLai_OK = True
                            End If
                        End If
                    End With
                Catch ex As Exception
                    ' The inner Catch keeps the flow going, so the Store below still records any
                    ' partial changes made before the exception.
                    mEEr.Report(ex, "", "", Nothing)
                End Try

                If TinhLai_OK = True Then
                    Me.DanhDauSaiLechDG(False, 0)
                    Me.Draw()
                    AppMain.DA.Changed = True

                    Me.DoRangeSelectionChanged()
                End If

                ' Store runs for every confirmed dialog, whether or not the recalculation
                ' succeeded, so a failed run can still be undone.
                Me._UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTL"))
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridTL.mnu_TinhLaiDGCT_Click", "", Nothing)
        End Try

    End Sub

#Region "Phan tich vua"
    ''' <summary>
    ''' The selection handlers pass the current range to PhanTichVua, and the "All" handlers call
    ''' PhanTichVua_All. True is used for the PhanTichVua items and False for the VuaThuongPham
    ''' items. These handlers take no undo snapshot and set no Changed flag, and only
    ''' DoRangeSelectionChanged follows a True result.
    ''' </summary>
    Private Sub mnu_PhanTichVua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_PhanTichVua.Click
        If Me.TLData.PhanTichVua(Me.RangeSelected, True) = True Then
            Me.DoRangeSelectionChanged()
        End If
    End Sub

    Private Sub mnu_PhanTichVuaAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_PhanTichVuaAll.Click
        If Me.TLData.PhanTichVua_All(True) = True Then
            Me.DoRangeSelectionChanged()
        End If
    End Sub

    Private Sub mnu_VuaThuongPham_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_VuaThuongPham.Click
        If Me.TLData.PhanTichVua(Me.RangeSelected, False) Then
            Me.DoRangeSelectionChanged()
        End If
    End Sub

    Private Sub mnu_VuaThuongPhamAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_VuaThuongPhamAll.Click
        If Me.TLData.PhanTichVua_All(False) = True Then
            Me.DoRangeSelectionChanged()
        End If
    End Sub

    Private Sub mnu_DungPC30_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_DungPC30.Click
        Try
            ' The selection handlers pass True and
            ' the "All" handlers pass False. VL_CuocOto588_HasLoaded is reset only when the
            ' conversion reports a change.
            If Me.TLData.ChuyenDoiPC_CongTac(Me.RangeSelected, BrameNix.PCVuaEnum.PC30, True) Then

                ' After a conversion the grid is re-marked, redrawn and the selection refreshed
                ' before the flag is reset.
                Me.DanhDauSaiLechDG(False, 0)
                Me.Draw()
                Me.DoRangeSelectionChanged()

                AppMain.MyGD.VL_CuocOto588_HasLoaded = False
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.mnu_DungPC30_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_DungPC40_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_DungPC40.Click
        Try
            If Me.TLData.ChuyenDoiPC_CongTac(Me.RangeSelected, BrameNix.PCVuaEnum.PC40, True) Then

                Me.DanhDauSaiLechDG(False, 0)
                Me.Draw()
                Me.DoRangeSelectionChanged()

                AppMain.MyGD.VL_CuocOto588_HasLoaded = False
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.mnu_DungPC30_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_DungPC30All_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_DungPC30All.Click
        ' The range covers rows 5 through LastRowIndex. With LastRowIndex 20, the third argument
        ' is 20 - 5 + 1 = 16, which is the count of rows 5 to 20.
        Dim LastRowIndex As Integer = Me.TLData.LastRowIndex
        Dim r As New Range(5, 0, LastRowIndex - 5 + 1, 1)
        If Me.TLData.ChuyenDoiPC_CongTac(r, BrameNix.PCVuaEnum.PC30, False) Then

            Me.DanhDauSaiLechDG(False, 0)
            Me.Draw()
            Me.DoRangeSelectionChanged()

            AppMain.MyGD.VL_CuocOto588_HasLoaded = False
        End If
    End Sub

    Private Sub mnu_DungPC40All_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_DungPC40All.Click
        Dim LastRowIndex As Integer = Me.TLData.LastRowIndex
        ' This builds the same whole-sheet range as mnu_DungPC30All_Click, with PC40 instead of
        ' PC30.
        Dim r As New Range(5, 0, LastRowIndex - 5 + 1, 1)

        If Me.TLData.ChuyenDoiPC_CongTac(r, BrameNix.PCVuaEnum.PC40, False) Then

            Me.DanhDauSaiLechDG(False, 0)
            Me.Draw()
            Me.DoRangeSelectionChanged()

            AppMain.MyGD.VL_CuocOto588_HasLoaded = False
        End If
    End Sub

#End Region

    Private Sub mnu_LinkDonGiaTuChietTinh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_LinkDonGiaTuChietTinh.Click
        Try
            ' The option is stored on AppMain.MyGD, and FillAndDraw reloads the grid so the new
            ' setting shows. No undo step is stored and the project is not marked changed.
            AppMain.MyGD.LinkDonGiaTuChietTinh = Me.mnu_LinkDonGiaTuChietTinh.Checked
            Me.FillAndDraw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_LinkDonGiaTuChietTinh_Click", "", Nothing)
        End Try

    End Sub

    Private Sub mnu_SetBackColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_SetBackColor.Click
        Try
            Dim f As New ColorDialog
            ' The color picker always opens on White, not on the cell's current color.
            f.Color = Color.White
            Dim D As Windows.Forms.DialogResult = f.ShowDialog(Me)
            If D = Windows.Forms.DialogResult.OK Then
                ' The chosen color is applied to the current selection through _SetFormat under
                ' the "BackColor" key, and Draw then repaints the grid.
                Me._SetFormat(Me.RangeSelected, "BackColor", f.Color, True)
                Me.Draw()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "mnu_SetBackColor_Click", "", Nothing)
        End Try
    End Sub
#End Region

#Region "UnRedo"
#End Region
End Class
