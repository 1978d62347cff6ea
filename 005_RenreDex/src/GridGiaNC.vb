' A Windows Forms user control shows a price grid built from the _Data table, and its menu
' handlers rewrite the GiaGoc column in bulk. The new GiaGoc value comes from the row's GiaTB or
' GiaHT column, from a loaded .dge file, or from DGCollect. After the writes, each handler
' re-syncs and redraws the grid. A separate dialog path reads a price table from a file, merges it
' into the current HM's GiaTBs, and applies it through ApDungGiaTuBang. A suggestion handler
' writes one chosen price into the grid through the normal edit path.
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.NhanCongs
Imports MiraLio
Imports MiraLio.EtaTables
Imports BrameNix
Imports MivaTix
Imports ElriNia
Imports ElriNia.Eta.EtaData

Partial Public Class GridGiaNC
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' UGiaTBSuggest1_GiaTBSelected moves RangeSelected to this column before editing, so the
    ''' suggested price lands here and not in the user's current column.
    ''' </summary>
    Friend ColIndex_GiaTB As Integer


#Region " CAC THANH PHAN DUOC HIEN THI "
    ''' <summary>
    ''' mnuGiaTBFromEtaCloud_Click only checks that this list exists and is not empty before it
    ''' opens the dialog.
    ''' </summary>
    Private AllMSVTs As List(Of String)
    Private _Data As DataTable
    ''' <summary>
    ''' UGiaTBSuggest1_GiaTBSelected reads RowIndex from this range and changes ColumnIndex only for
    ''' the length of one edit.
    ''' </summary>
    Public RangeSelected As Range

#End Region


#Region " Xu ly muc Gia NC "
    ''' <summary>
    ''' After the user confirms, GiaTB is copied into GiaGoc on every row whose MSVT is not empty.
    ''' AcceptChanges then commits the edits before UpdateData(-1), FillData and Draw refresh the
    ''' grid.
    ''' </summary>
    Private Sub mnu_DatGiaGocBangGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (_Data Is Nothing) Then Exit Sub
            If (MsgBox("Bạn có chắc chắn muốn đặt giá gốc bằng giá thông báo hay không?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes) Then Exit Sub
            Dim Rows() As DataRow = _Data.Select("MSVT<>''")
            If (Rows Is Nothing) Then Exit Sub
            If (Rows.Length = 0) Then Exit Sub
            For I As Int32 = 0 To Rows.Length - 1
                Rows(I).Item("GiaGoc") = Rows(I).Item("GiaTB")
            Next
            Rows = Nothing
            _Data.AcceptChanges()

            Call UpdateData(-1)
            Call FillData()
            Call Draw()
        Catch ex As Exception
            Call mEEr.Report(ex, "GridGiaVL.mnu_DatGiaGocBangGiaTB_Click", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' This works the same way as the GiaTB copy above, except that the source column is GiaHT.
    ''' </summary>
    Private Sub mnu_DatGiaGocBangGiaHT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (_Data Is Nothing) Then Exit Sub
            If (MsgBox("Bạn có chắc chắn muốn đặt giá gốc bằng giá hiện trường hay không?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes) Then Exit Sub
            Dim Rows() As DataRow = _Data.Select("MSVT<>''")
            If (Rows Is Nothing) Then Exit Sub
            If (Rows.Length = 0) Then Exit Sub
            For I As Int32 = 0 To Rows.Length - 1
                Rows(I).Item("GiaGoc") = Rows(I).Item("GiaHT")
            Next
            Rows = Nothing
            _Data.AcceptChanges()

            Call UpdateData(-1)
            Call FillData()
            Call Draw()
        Catch ex As Exception
            Call mEEr.Report(ex, "GridGiaVL.mnu_DatGiaGocBangGiaHT_Click", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Rows below RowIndex 4 and rows with an empty MSVT are skipped, and the rest are visited in
    ''' RowIndex order. A row is updated only if its trimmed, upper-cased MSVT is found in the file
    ''' with a positive GiaGoc. For example, " ab1 " is looked up as "AB1", and a file price of 0
    ''' leaves the old price in place.
    ''' </summary>
    Private Sub mnu_LoadGiaFromDGE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim NumChanges As Int32 = 0
            Dim F As OpenFileDialog = New OpenFileDialog
            F.Filter = "File đơn giá Eta (*.dge)|*.dge"
            If (F.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                Dim DG As cDonGia = New cDonGia
                ' If Load returns False, nothing changes, NumChanges stays 0 and no refresh or
                ' message follows.
                If (DG.Load(F.FileName, TinhTP_FolderName) = True) Then
                    Dim Rows() As DataRow = _Data.Select("(RowIndex>=4)AND(MSVT<>'')", "RowIndex")
                    If (Rows IsNot Nothing) Then
                        If (Rows.Length > 0) Then
                            Dim MSVT As String
                            Dim Gia As Double
                            Dim VT As cVatTu
                            For I As Int32 = 0 To Rows.Length - 1
                                MSVT = Converts.ToStr(Rows(I).Item("MSVT"), "").Trim.ToUpper
                                If (MSVT = "") Then Continue For
                                VT = DG.GetVatTu(MSVT)
                                If (VT Is Nothing) Then Continue For
                                Gia = Converts.ToDbl(VT.GiaGoc, 0)
                                If (Gia <= 0) Then Continue For
                                Rows(I).Item("GiaGoc") = Gia
                                NumChanges += 1
                            Next
                        End If
                        Rows = Nothing
                    End If
                End If
                DG = Nothing
            End If
            F = Nothing
            ' Unlike the GiaTB and GiaHT copies, this path refreshes with Update2TLData(-1) and
            ' Draw and never calls AcceptChanges.
            If (NumChanges > 0) Then
                Call Update2TLData(-1)
                Call Draw()
                MsgBox(NumChanges & " vật liệu đã được cập nhật giá gốc.", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            Call mEEr.Report(ex, "GridGiaNC.mnu_LoadGiaFromDGE_Click", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' This uses the same lookup and filtering rules as the .dge import, but the prices come from
    ''' DGCollect.GetVT. It refreshes only when at least one row changed, and it shows no count.
    ''' </summary>
    Private Sub mnu_TraLaiGiaGoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (MsgBox("Bạn có chắc chắn muốn tra lại giá gốc hay không?", MsgBoxStyle.Information + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes) Then Exit Sub
            Dim Rows() As DataRow = _Data.Select("(RowIndex>=4)AND(MSVT<>'')")
            If (Rows Is Nothing) Then Exit Sub
            If (Rows.Length = 0) Then Exit Sub

            Dim MSVT As String
            Dim Gia As Double
            Dim numChange As Int32 = 0

            For I As Int32 = 0 To Rows.Length - 1
                MSVT = Converts.ToStr(Rows(I).Item("MSVT"), "").Trim.ToUpper
                If (MSVT = "") Then Continue For
                Dim VT As cVatTu = DGCollect.GetVT(MSVT)
                If (VT Is Nothing) Then Continue For
                Gia = Converts.ToDbl(VT.GiaGoc, 0)
                If (Gia <= 0) Then Continue For
                Rows(I).Item("GiaGoc") = Gia
                numChange += 1
            Next
            If (numChange > 0) Then
                Call Update2TLData(-1)
                Call Draw()
            End If
            Rows = Nothing
        Catch ex As Exception
            Call mEEr.Report(ex, "mnu_TraLaiGiaGoc_Click", "", Nothing)
        End Try
    End Sub
    Private WithEvents UApGiaTBList As frmEtaGiaTBMay
    ''' <summary>
    ''' The dialog opens only when opt_NhapTay is checked and AllMSVTs has entries. The file chosen
    ''' in the dialog reaches ApDungGiaTB through ApGiaSelectedEvent.
    ''' </summary>
    Private Sub mnuGiaTBFromEtaCloud_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Me.opt_NhapTay.Checked = False Then
            MessageBox.Show("Xin hãy chọn 'Nhập tay'", "Eta", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If AllMSVTs IsNot Nothing AndAlso AllMSVTs.Count > 0 Then
            UApGiaTBList = New frmEtaGiaTBMay
            UApGiaTBList.fileExt = "GNC"
            UApGiaTBList.ShowDialog(Me)
        Else
            MessageBox.Show("Không có vật liệu nào cần áp giá", "Eta", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub
    Private Sub UApGiaTBList_ApGiaMinEvent(ByVal file As String) Handles UApGiaTBList.ApGiaSelectedEvent
        ApDungGiaTB(file)
    End Sub
    ''' <summary>
    ''' The method exits quietly if the file does not exist or the reader sets IsError.
    ''' ApDungGiaTuBang is still called when the table read from the file is Nothing or empty; in
    ''' that case HM is left untouched.
    ''' </summary>
    Private Sub ApDungGiaTB(ByVal file As String)
        Dim VanBan As String
        Dim IsError As Boolean
        Dim GiaTBs As Hashtable
        Dim HM As cHangMuc
        Try
            If (IO.File.Exists(file) = False) Then Exit Sub
            VanBan = ""
            IsError = False
            GiaTBs = GiaTBIO.mGiaTBIO.OpenFromFile(file, VanBan, IsError)
            If (IsError) Then Exit Sub
            If (GiaTBs IsNot Nothing) AndAlso (GiaTBs.Count > 0) Then
                HM = AppMain.CurentHM
                ' RemoveAllNC runs before the merge, and only when the file produced at least one
                ' entry.
                HM.RemoveAllNC()
                If (HM.GiaTBs Is Nothing) Then
                    HM.GiaTBs = New Hashtable
                End If
                ' A key already in HM.GiaTBs keeps its existing value, so the file adds new keys
                ' but never overwrites old ones.
                For Each Key As Object In GiaTBs.Keys
                    If (HM.GiaTBs.ContainsKey(Key) = False) Then
                        HM.GiaTBs.Add(Key, GiaTBs(Key))
                    End If
                Next
                ' This records where the prices came from. For example, a file named Q1.gnc is
                ' stored as "TheoGiaTBNC: Q1".
                HM.CachTinhGiaHTNCLaiMay = "TheoGiaTBNC: " & IO.Path.GetFileNameWithoutExtension(file)
                HM = Nothing
            End If
            Call ApDungGiaTuBang(GiaTBs, VanBan, "GiaTB")
        Catch ex As Exception
            Call mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' The price is typed into txt_Focus between BeginEdit and EndEdit, so it goes through the
    ''' grid's normal edit commit rather than a direct DataRow write. The original column is
    ''' restored both when the row lookup fails and after a successful edit.
    ''' </summary>
    Private Sub UGiaTBSuggest1_GiaTBSelected(ByVal GiaTB As Double, ByVal VanBan As String)
        Try
            Dim lastIndex As Int32 = RangeSelected.ColumnIndex
            RangeSelected.ColumnIndex = ColIndex_GiaTB
            Me.BeginEdit(False)
            txt_Focus.Text = CStr(GiaTB)
            Me.EndEdit()

            Dim DR As DataRow = Me.DataRow(RangeSelected.RowIndex)
            If (DR Is Nothing) Then
                RangeSelected.ColumnIndex = lastIndex
                Exit Sub
            End If
            ' This fills the search box with MSVT, TenVT and DVTinh joined by sp_iDataRow.
            CB_ThongTinTimKiem.Text = "" & DR.Item("MSVT") & sp_iDataRow & DR.Item("TenVT") & sp_iDataRow & DR.Item("DVTinh")

            RangeSelected.ColumnIndex = lastIndex
            Me.Draw()

        Catch ex As Exception
            Call mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub
#End Region


#Region " GIA THONG BAO NHA CUNG CAP - PHAN MEM ETA"
    ''' <summary>
    ''' mnuGiaTBFromEtaCloud_Click refuses to open the price dialog unless this option is checked.
    ''' </summary>
    Friend WithEvents opt_NhapTay As RadioButton
#End Region


    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' This delegate passes the selection description together with the selected DataRow and its
    ''' column index.
    ''' </summary>
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal ColumnIndex As Integer)

End Class
