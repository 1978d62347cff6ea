' Context-menu commands for this price grid rewrite the GiaGoc column of the shared _Data table
' from other sources: the row's own GiaTB or GiaHT, a chosen .dge price file, or the DGCollection
' lookup. A price table file picked in a dialog can also be applied to the GiaTB column. Each bulk
' command selects rows with a non-empty MSVT, changes them in place, then pushes the edits through
' UpdateData or Update2TLData and repaints with Draw. One handler shows or hides the BuGia detail
' columns according to flags on AppMain.MyGD. Every handler catches its own exceptions and passes
' them to mEEr.Report.
Imports GIATHANHTOAN
Imports RensaRix.TT862011
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports RenreDex.GiaTBIO
Imports RenreDex.Zendaria.EtaData

Partial Public Class GridGiaMQT
    Inherits UserControl
    ''' <summary>
    ''' Only read here: the price-table dialog opens only when this list exists and holds at least
    ''' one entry.
    ''' </summary>
    Private AllMSVTs As List(Of String)

    ''' <summary>
    ''' When checked, each of the three BuGia columns gets a fixed width only if the current
    ''' cGiaiDoan enables that kind, and otherwise width 0 hides it. For example, with May_CoBuGiaNC
    ''' False the NC column stays hidden even when checked. Unchecking hides all three.
    ''' </summary>
    Public Sub mnu_HienBuGiaChiTiet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_HienBuGiaChiTiet.Click
        Try
            Dim gd As cGiaiDoan = AppMain.MyGD
            If mnu_HienBuGiaChiTiet.Checked Then
                ColWidths(ColIndex_BuGiaNG) = IIf(gd.May_CoBuNguyenGia, 85, 0)
                ColWidths(ColIndex_BuGiaNC) = IIf(gd.May_CoBuGiaNC, 80, 0)
                ColWidths(ColIndex_BuGiaNL) = IIf(gd.May_CoBuGiaNL, 80, 0)
            Else
                ColWidths(ColIndex_BuGiaNG) = 0
                ColWidths(ColIndex_BuGiaNC) = 0
                ColWidths(ColIndex_BuGiaNL) = 0
            End If

            ' Width changes take effect only after SetColumns re-applies the whole ColWidths
            ' array, and Draw then repaints with the new layout.
            SheetView.SetColumns(ColWidths, RowHeaderWidth, Me.StartColumn)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_HienBuGiaChiTiet_Click", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Copies GiaTB into GiaGoc on every row whose MSVT is not empty, but only after the user
    ''' answers Yes.
    ''' </summary>
    Private Sub mnu_DatGiaGocBangGiaTB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_DatGiaGocBangGiaTB.Click
        Try
            If _Data Is Nothing Then Exit Sub
            Dim result As MsgBoxResult = MsgBox("Bạn có chắc chắn muốn đặt giá gốc bằng giá thông báo hay không?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
            If result <> MsgBoxResult.Yes Then Exit Sub
            Dim rows As DataRow() = _Data.Select("MSVT<>''")
            If rows Is Nothing Then Exit Sub
            If rows.Length = 0 Then
                Exit Sub
            End If
            For i As Integer = 0 To rows.Length - 1
                rows(i)("GiaGoc") = rows(i)("GiaTB")
            Next
            rows = Nothing
            ' Order matters: AcceptChanges commits the copied values first, UpdateData(-1) then
            ' runs on the whole table, and FillData and Draw refresh the display from the result.
            _Data.AcceptChanges()
            UpdateData(-1)
            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.mnu_DatGiaGocBangGiaTB_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the GiaTB command above, but the source column is GiaHT.
    ''' </summary>
    Private Sub mnu_DatGiaGocBangGiaHT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_DatGiaGocBangGiaHT.Click
        Try
            If _Data Is Nothing Then Exit Sub
            Dim result As MsgBoxResult = MsgBox("Bạn có chắc chắn muốn đặt giá gốc bằng giá hiện trường hay không?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
            If result <> MsgBoxResult.Yes Then Exit Sub
            Dim rows As DataRow() = _Data.Select("MSVT<>''")
            If rows Is Nothing Then Exit Sub
            If rows.Length = 0 Then
                Exit Sub
            End If
            For i As Integer = 0 To rows.Length - 1
                rows(i)("GiaGoc") = rows(i)("GiaHT")
            Next
            rows = Nothing
            _Data.AcceptChanges()
            UpdateData(-1)
            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.mnu_DatGiaGocBangGiaHT_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a cDonGia from the chosen .dge file and looks up each row's MSVT, trimmed and
    ''' upper-cased. A row is overwritten only when the code is found and its GiaGoc is positive.
    ''' For example, with three rows where one code is missing and one has price 0, Changed ends at
    ''' 1.
    ''' </summary>
    Private Sub mnu_LoadGiaFromDGE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_LoadGiaFromDGE.Click
        Try
            Dim Changed As Integer = 0
            Dim FileDialog As New OpenFileDialog
            FileDialog.Filter = "File đơn giá Eta (*.dge)|*.dge"
            ' Cancelling the dialog exits before any file is read or any row is touched.
            If FileDialog.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            Dim DG As New cDonGia
            If DG.Load(FileDialog.FileName, AppMain.TinhTP_FolderName) = False Then Exit Sub
            ' Only rows at RowIndex 4 or above are considered, processed in RowIndex order.
            Dim Rows As DataRow() = _Data.Select("(RowIndex>=" & 4 & ")AND(MSVT<>'')", "RowIndex")
            If Rows Is Nothing Then Exit Sub
            If Rows.Length = 0 Then Exit Sub
            Dim MSVT As String
            Dim DonGia As Double
            For i As Integer = 0 To Rows.Length - 1
                MSVT = ToStr(Rows(i)!MSVT, "").Trim.ToUpper
                If MSVT <> "" Then
                    Dim DGOBJ = DG.GetVatTu(MSVT)
                    If DGOBJ IsNot Nothing Then
                        DonGia = ToDbl(DGOBJ.GiaGoc, 0)
                        If DonGia > 0 Then
                            Rows(i)("GiaGoc") = DonGia
                            Changed += 1
                        End If
                    End If
                End If
            Next
            Rows = Nothing
            DG = Nothing
            FileDialog = Nothing
            ' With no changes, the data is not pushed, the grid is not redrawn and no message is
            ' shown. Otherwise Update2TLData is used, without the AcceptChanges and FillData steps
            ' of the GiaTB and GiaHT commands.
            If Changed > 0 Then
                Update2TLData(-1)
                Draw()
                MsgBox(Changed & " vật liệu đã được cập nhật giá gốc.", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.mnu_LoadGiaFromDGE_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same row filter and positive-price rule as the .dge import, but the prices come from the
    ''' global DGCollection.DGCollect, and no count is reported.
    ''' </summary>
    Private Sub mnu_TraLaiGiaGoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TraLaiGiaGoc.Click
        Try
            Dim result As MsgBoxResult = MsgBox("Bạn có chắc chắn muốn tra lại giá gốc hay không?", MsgBoxStyle.Information + MsgBoxStyle.YesNo)
            If result = MsgBoxResult.Yes Then
                Dim Rows As DataRow() = _Data.Select("(RowIndex>=" & 4 & ")AND(MSVT<>'')")
                If Rows Is Nothing Then Exit Sub
                If Rows.Length = 0 Then Exit Sub
                Dim MSVT As String
                Dim DonGia As Double
                Dim Changed As Integer = 0
                For i As Integer = 0 To Rows.Length - 1
                    MSVT = ToStr(Rows(i)("MSVT"), "").Trim.ToUpper
                    If MSVT <> "" Then
                        Dim DG = DGCollection.DGCollect.GetVT(MSVT)
                        If DG IsNot Nothing Then
                            DonGia = ToDbl(DG.GiaGoc, 0)
                            If DonGia > 0 Then
                                Rows(i)("GiaGoc") = DonGia
                                Changed += 1
                            End If
                        End If
                    End If
                Next
                If Changed > 0 Then
                    Update2TLData(-1)
                    Draw()
                End If
                Rows = Nothing
            End If
        Catch ex As Exception
            mEEr.Report(ex, "mnu_TraLaiGiaGoc_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the file does not exist or mGiaTBIO flags an error. Otherwise the
    ''' returned hashtable and the TenCongTac filled in by the read are applied to the GiaTB column.
    ''' </summary>
    Friend Function ApDungGiaTB(ByVal file As String) As Boolean
        If IO.File.Exists(file) = False Then Return False

        Dim TenCongTac As String = ""
        Dim bError As Boolean = False
        Dim HstNewGiaTB As Hashtable
        HstNewGiaTB = mGiaTBIO.OpenFromFile(file, TenCongTac, bError)
        If bError Then
            Return False
        End If

        ApDungBangGiaTB(HstNewGiaTB, TenCongTac, "GiaTB")
        ' The province is compared exactly with the combo box text. The file name and prefix are
        ' both lower-cased, so the prefix match ignores case. On a match, four SpecialGia entries
        ' on MyGD are set to fixed values.
        If AppMain.cbTinhTP.Text = "Bình Định" AndAlso IO.Path.GetFileName(file).ToLower.StartsWith("GiaCM_2015.05_2101".ToLower) Then
            AppMain.MyGD.SpecialGia("GiaNLGoc_Đ", 0) = 1518
            AppMain.MyGD.SpecialGia("GiaNLGoc_D", 0) = 14536
            AppMain.MyGD.SpecialGia("GiaNLGoc_X", 0) = 16018
            AppMain.MyGD.SpecialGia("GiaNLGoc_M", 0) = 10202.49
        End If
        Return True

    End Function
    ''' <summary>
    ''' Declared WithEvents so ApGiaSelectedEvent from the dialog reaches the handler below while
    ''' the dialog is still open modally.
    ''' </summary>
    Private WithEvents UApGiaTBList As frmEtaGiaTBMay

    ''' <summary>
    ''' The dialog is given the "GCM" extension before it is shown and is disposed once it closes.
    ''' </summary>
    Private Sub mnuGiaTBFromEtaCloud_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGiaTBFromEtaCloud.Click
        If AllMSVTs IsNot Nothing AndAlso AllMSVTs.Count > 0 Then
            UApGiaTBList = New frmEtaGiaTBMay
            UApGiaTBList.fileExt = "GCM"
            UApGiaTBList.ShowDialog(Me)
            UApGiaTBList.Dispose()
        Else
            MessageBox.Show("Không có vật liệu nào cần áp giá", "Eta", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' The Boolean result is not checked here, so a missing or unreadable file leaves the grid
    ''' unchanged without any message.
    ''' </summary>
    Private Sub UApGiaTBList_ApGiaMinEvent(ByVal file As String) Handles UApGiaTBList.ApGiaSelectedEvent
        ApDungGiaTB(file)

    End Sub
    Private Sub UGiaTBSuggest1_ApGiaTBALL(ByVal VanBanId As Integer)
    End Sub
    ''' <summary>
    ''' Writes the value into the GiaTB cell of the selected row through BeginEdit, txt_Focus and
    ''' EndEdit, so the grid's normal edit path handles it. The selection is moved to that column
    ''' for the edit, and Si keeps the user's column so it is restored on both exit paths.
    ''' </summary>
    Private Sub UGiaTBSuggest1_GiaTBSelected(ByVal GiaTB As Double, ByVal VanBan As String)
        Try
            Dim Si As Integer = RangeSelected.ColumnIndex
            RangeSelected.ColumnIndex = ColIndex_GiaTB
            BeginEdit(False)
            txt_Focus.Text = GiaTB
            EndEdit()
            Dim dr As DataRow = DataRow(RangeSelected.RowIndex)
            ' If the selected row has no DataRow, the column is restored and the method returns
            ' without redrawing.
            If dr Is Nothing Then
                RangeSelected.ColumnIndex = Si
                Exit Sub
            End If
            ToStr(dr("MSVT") & ConstDefinition.sp_iDataRow & dr("TenVT") & ConstDefinition.sp_iDataRow & dr("DVTinh"))
            RangeSelected.ColumnIndex = Si
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub

    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RangeSeleted As MiraLio.WelroVan.Range)
    Private Sub cmdEnableSuggestGiaTB_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub InitShow_cmdEnableSuggestGiaTB()
    End Sub

End Class
