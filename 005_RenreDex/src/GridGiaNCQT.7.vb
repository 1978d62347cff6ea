' Handles the menu and link actions of a labor-price grid control. One handler swaps the selected
' labor item for another picked in a lookup dialog. Others overwrite GiaGoc on the rows in _Data
' from GiaTB, from GiaHT, from a .dge price file, or from DGCollection. Some handlers load average
' prices from a file or from a dialog into MyGD.GiaTBs and pass them to ApplyGiaTBs. The handlers
' that edit rows push the changes back through UpdateData or Update2TLData and then call Draw, and
' most of them send exceptions to mEEr.Report.
Imports RenreDex.Zendaria.ZendariaData
Imports MiraLio
Imports BrameNix
Imports BrameNix.FileIO
Imports BrameNix.TinhGiaNC
Imports BrameNix.VatTuCls
Imports ElriNia

Partial Public Class GridGiaNCQT
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' The changed event carries a text description of the selected range, the row behind it, and
    ''' the column index.
    ''' </summary>
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal ColumnIndex As Integer)

#Region "MENU chun"
    Private Sub mnu_ThayNCKhac_Click(sender As Object, e As EventArgs) Handles mnu_ThayNCKhac.Click
        Try
            ' The "" default makes a null or DBNull MSVT count as empty, so a row without a code
            ' reaches the warning below.
            Dim msvtTiem As String = Converts.ToStr(Me.DataRow(Me.RangeSelected.RowIndex)("MSVT"), "")
            If (msvtTiem = "") Then
                MsgBox("Chưa có dòng nhân công nào được chọn.  ", MsgBoxStyle.Exclamation)
                Return
            End If
            Dim frm As New frmTraVT()
            frm.LoaiHP = "NC"
            ' The dialog is disposed on both the cancel path and the OK path, once its result has
            ' been read.
            If (frm.ShowDialog() <> DialogResult.OK) Then
                frm.Dispose()
                Exit Sub
            End If

            Dim nc As ElriNia.cVatTu

            nc = frm.ChuoiVTChon
            frm.Dispose()
            If nc Is Nothing Then
                Return
            End If

            ' The grid refreshes only when ThayVatTu returns True; a False result leaves
            ' everything as it was.
            If (MyGD.TLData.ThayVatTu(msvtTiem, nc.MSVT, mEnums.LoaiHPEnum.NC, "", -1, False)) Then
                MyGD.CTVT = Nothing
                ' The parent's second grid is refilled only in TinhTrucTiep mode; in other modes
                ' only this grid is refilled and redrawn.
                If (MyGD.NC_CachTinhGiaNC = mEnums.CachTinhGiaNCEnum.TinhTrucTiep) Then
                    Me._MyParent.GridTinhGiaNC_FillData()
                End If
                Me.FillData()
                Me.Draw()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.mnu_ThayNCKhac_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' After confirmation, copies GiaTB into GiaGoc on every row that has a code. AcceptChanges
    ''' commits the edits, UpdateData(-1) pushes them on, and FillData with Draw then rebuild the
    ''' display from the stored data.
    ''' </summary>
    Private Sub mnu_DatGiaGocBangGiaTB_Click(sender As Object, e As EventArgs) Handles mnu_DatGiaGocBangGiaTB.Click
        Try
            If (Me._Data Is Nothing) Then
                Exit Sub
            End If
            If (MsgBox("Bạn có chắc chắn muốn đặt giá gốc bằng giá thông báo hay không?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes) Then
                Exit Sub
            End If
            ' In a DataTable filter, a comparison with DBNull is not true, so rows whose MSVT is
            ' null are skipped along with empty codes.
            Dim drs As DataRow() = Me._Data.Select("MSVT<>''")
            If drs Is Nothing Then Exit Sub
            If drs.Length = 0 Then Exit Sub
            For i As Integer = 0 To drs.Length - 1
                drs(i)("GiaGoc") = drs(i)("GiaTB")
            Next
            drs = Nothing
            Me._Data.AcceptChanges()
            Me.UpdateData(-1)
            Me.FillData()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.mnu_DatGiaGocBangGiaTB_Click", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Does the same as the GiaTB handler above, but copies from GiaHT.
    ''' </summary>
    Private Sub mnu_DatGiaGocBangGiaHT_Click(sender As Object, e As EventArgs) Handles mnu_DatGiaGocBangGiaHT.Click
        Try
            If (Me._Data Is Nothing) Then
                Exit Sub
            End If
            If (MsgBox("Bạn có chắc chắn muốn đặt giá gốc bằng giá hiện trường hay không?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes) Then
                Exit Sub
            End If
            Dim drs As DataRow() = Me._Data.Select("MSVT<>''")
            If drs Is Nothing Then Exit Sub
            If drs.Length = 0 Then Exit Sub
            For i As Integer = 0 To drs.Length - 1
                drs(i)("GiaGoc") = drs(i)("GiaHT")
            Next
            drs = Nothing
            Me._Data.AcceptChanges()
            Me.UpdateData(-1)
            Me.FillData()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.mnu_DatGiaGocBangGiaHT_Click", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Loads a chosen .dge file and looks up each coded row from RowIndex 4 onward by its trimmed,
    ''' upper-cased MSVT. Only a positive GiaGoc overwrites the row. For example, with three rows
    ''' where one code is not found and one has GiaGoc 0, the count ends at 1 and the message
    ''' reports 1.
    ''' </summary>
    Private Sub mnu_LoadGiaFromDGE_Click(sender As Object, e As EventArgs) Handles mnu_LoadGiaFromDGE.Click
        Try

            '***cho phép load giá gốc từ đơn giá cũ
            Dim No_Updated As Integer = 0
            Dim dlg As New OpenFileDialog
            dlg.Filter = "File đơn giá Zendaria (*.dge)|*.dge"
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim DBDuToan As New cDonGia
                ' If Load returns False, no row is touched, the count stays 0 and no message
                ' appears.
                If DBDuToan.Load(dlg.FileName, TinhTP_FolderName) Then

                    Dim drVTs() As DataRow = Me._Data.Select("(RowIndex>=4)AND(MSVT<>'')", "RowIndex")
                    If Not (drVTs Is Nothing) AndAlso drVTs.Length > 0 Then
                        Dim MSVT As String
                        Dim GiaID As Double
                        For i As Integer = 0 To drVTs.Length - 1
                            MSVT = Converts.ToStr(drVTs(i)("MSVT"), "").Trim.ToUpper()
                            If (MSVT = "") Then Continue For
                            Dim VT As ElriNia.cVatTu = DBDuToan.GetVatTu(MSVT)
                            If VT Is Nothing Then Continue For
                            GiaID = Converts.ToDbl(VT.GiaGoc, 0)
                            If GiaID > 0 Then
                                drVTs(i)("GiaGoc") = GiaID
                                No_Updated = No_Updated + 1
                            End If
                        Next
                    End If
                    drVTs = Nothing
                End If
                DBDuToan = Nothing
            End If
            dlg = Nothing

            ' The rows were edited in place, so only Update2TLData and Draw run; when nothing
            ' changed, nothing is written back.
            If No_Updated > 0 Then
                Me.Update2TLData(-1)
                Me.Draw()
                MsgBox(No_Updated & " vật liệu đã được cập nhật giá gốc.", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.mnu_LoadGiaFromDGE_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_TraLaiGiaGoc_Click(sender As Object, e As EventArgs) Handles mnu_TraLaiGiaGoc.Click
        Try
            If (MsgBox("Bạn có chắc chắn muốn tra lại giá gốc hay không?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) <> MsgBoxResult.Yes) Then
                Exit Sub
            End If
            ' Same matching rules as the .dge load, but prices come from DGCollection, and no
            ' count message is shown.
            Dim drVTs() As DataRow = Me._Data.Select("(RowIndex>=4)AND(MSVT<>'')")

            If Not (drVTs Is Nothing) AndAlso drVTs.Length > 0 Then
                Dim sMSVT As String
                Dim DGGoc As Double
                Dim No_Update As Integer = 0
                For i As Integer = 0 To drVTs.Length - 1
                    sMSVT = Converts.ToStr(drVTs(i)("MSVT"), "").Trim.ToUpper()
                    If (sMSVT = "") Then Continue For
                    Dim VT As ElriNia.cVatTu = DGCollection.DGCollect.GetVT(sMSVT)
                    If VT Is Nothing Then Continue For
                    DGGoc = Converts.ToDbl(VT.GiaGoc, 0)
                    If DGGoc > 0 Then
                        drVTs(i)("GiaGoc") = DGGoc
                        No_Update = No_Update + 1
                    End If
                Next
                If No_Update > 0 Then
                    Me.Update2TLData(-1)
                    Me.Draw()
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "mnu_TraLaiGiaGoc_Click", "", Nothing)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Declared WithEvents so that the dialog's ApGiaSelectedEvent reaches the handler below while
    ''' the dialog is open.
    ''' </summary>
    Private WithEvents UApGiaTBList As frmZendariaGiaTBMay
    Private Sub mnuGiaTBFromZendariaCloud_Click(sender As System.Object, e As System.EventArgs) Handles mnuGiaTBFromEtaCloud.Click
        ' The dialog opens only when AllMSVTs holds at least one code; otherwise the user gets an
        ' information box instead.
        If (Me.AllMSVTs IsNot Nothing) AndAlso (Me.AllMSVTs.Count > 0) Then
            Me.UApGiaTBList = New frmZendariaGiaTBMay()
            Me.UApGiaTBList.fileExt = "GNC"
            Me.UApGiaTBList.ShowDialog(Me)
        Else
            MessageBox.Show("Không có vật liệu nào cần áp giá", "Zendaria", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    Private Sub UApGiaTBList_ApGiaMinEvent(file As String) Handles UApGiaTBList.ApGiaSelectedEvent
        ApDungGiaTB(file)
    End Sub
    ''' <summary>
    ''' Does nothing when the file is missing or when Failed is True after the read.
    ''' </summary>
    Private Sub ApDungGiaTB(file As String)
        If (IO.File.Exists(file)) Then
            Dim Password As String = ""
            Dim Failed As Boolean = False
            Dim GiaTBNCTiems As Hashtable = GiaTBIO.mGiaTBIO.OpenFromFile(file, Password, Failed)
            If (Not Failed) Then
                If Not (GiaTBNCTiems Is Nothing) AndAlso (GiaTBNCTiems.Count > 0) Then
                    With MyGD
                        ' Existing labor entries are removed first. The ContainsKey guard then
                        ' keeps any entry still present under the same key, so the file's value
                        ' for that key is skipped.
                        .GiaTBs_RemoveAllNC()
                        For Each msvt As Object In GiaTBNCTiems.Keys
                            If Not (.GiaTBs.ContainsKey(msvt)) Then
                                .GiaTBs.Add(msvt, GiaTBNCTiems(msvt))
                            End If
                        Next
                        ' Records where the prices came from. For example, a file named gia.gnc
                        ' gives "TheoGiaTBNC: gia".
                        .CachTinhGiaHTNCLaiMay = "TheoGiaTBNC: " & IO.Path.GetFileNameWithoutExtension(file)
                    End With
                End If
                ' Runs whenever the read did not fail, even if the table came back empty or
                ' Nothing.
                ApplyGiaTBs(GiaTBNCTiems, Password, "GiaTB")
            End If
        End If
    End Sub
    Private Sub lkTT262015_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lkTT262015.LinkClicked
        Dim nFrm As New frmTT262015
        nFrm.ShowDialog(Me)
        ' GiaNCs is read after the dialog closes whatever its result; a Nothing or empty table
        ' ends the handler before MyGD is touched.
        Dim xGiaTBs As Hashtable = nFrm.GiaNCs
        If (xGiaTBs Is Nothing) OrElse (xGiaTBs.Count = 0) Then Return
        If Not (xGiaTBs Is Nothing) AndAlso (xGiaTBs.Count > 0) Then
            With MyGD
                .GiaTBs_RemoveAllNC()
                For Each msvt As Object In xGiaTBs.Keys
                    If Not (.GiaTBs.ContainsKey(msvt)) Then
                        .GiaTBs.Add(msvt, xGiaTBs(msvt))
                    End If
                Next
                .CachTinhGiaHTNCLaiMay = "TheoGiaTBNC: " & "TT262015"
            End With
        End If
        ' Unlike the file path, the second argument here is the literal "MSVT".
        ApplyGiaTBs(xGiaTBs, "MSVT", "GiaTB")
    End Sub
    Private Sub UGiaTBSuggest1_ApGiaTBALL(ByVal VanBanId As Integer)
    End Sub

    ''' <summary>
    ''' Writes the chosen price by moving the selection to the ColIndex_GiaTB column and putting the
    ''' text through BeginEdit and EndEdit. The value therefore follows the grid's normal edit path
    ''' rather than being set on the row directly.
    ''' </summary>
    Private Sub UGiaTBSuggest1_GiaTBSelected(ByVal GiaTB As Double, ByVal VanBan As String)
        Try
            Dim sColIndex As Integer = Me.RangeSelected.ColumnIndex
            Me.RangeSelected.ColumnIndex = ColIndex_GiaTB
            Me.BeginEdit(False)
            Me.txt_Focus.Text = CStr(GiaTB)
            Me.EndEdit()
            ' Restores the column the user had selected, so the selection looks unchanged after
            ' the edit.
            Me.RangeSelected.ColumnIndex = sColIndex
            Dim DR As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
            ' If no row is behind the selection, the handler returns before Draw.
            If (DR Is Nothing) Then Return
            Dim RangeDes As String = DR("MSVT") & ConstDefinition.sp_iDataRow & DR("TenVT") & ConstDefinition.sp_iDataRow & DR("DVTinh")
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub
End Class
