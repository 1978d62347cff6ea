Namespace CuocOto
Partial Public Class cCuocOto_89

    ''' <summary>
    ''' "Tải bảng cước": brings rate tables into the table folder, then lists them again.
    ''' </summary>
    Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
        Try
            Dim vF As New frm_DownloadCVC
            vF.ShowDialog()
            If vF.HasChanged Then RefreshDanhMucBangCuoc()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_89.cmd_TaiBangCuoc_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the other work items; each entry's Tag holds the item's index.
    ''' </summary>
    Private Sub mnu_CopyCuoctuHM_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCuoctuHM.DropDownOpening
        Try
            mnu_CopyCuoctuHM.DropDownItems.Clear()
            With AppMain.MyCT
                For i As Integer = 0 To .HangMucs.Count - 1
                    If i <> AppMain.HMIndex Then mnu_CopyCuoctuHM.DropDownItems.Add(.HangMucs(i).TenHM).Tag = i
                Next
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_89.mnu_CopyCuoctuHM_DropDownOpening", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the routes of every material of this sheet that the chosen work item's freight
    ''' sheet also holds (same code, name and unit), then prices them again.
    ''' </summary>
    Private Sub mnu_CopyCuoctuHM_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCuoctuHM.DropDownItemClicked
        Try
            Dim iHMIndex As Integer = BrameNix.Converts.ToInt(e.ClickedItem.Tag, -1)
            If iHMIndex < 0 OrElse iHMIndex = AppMain.HMIndex OrElse _Data Is Nothing Then Exit Sub
            Dim GridData As MiraLio.EtaData.StringHash = AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False)
            If GridData Is Nothing OrElse Not GridData.ContainsKey("Data") Then Exit Sub
            Dim DataHM As DataTable = RenreDex.EtaMDB.MDBFunctions.Str2DataTable(Global.FenveVia.Compression.CompressFuns.DeCompressString(GridData.Item("Data", "", True), ""))
            If DataHM Is Nothing Then Exit Sub

            Dim Keys As New List(Of String)
            For Each dr As DataRow In _Data.Select("(Nhom='VT')AND(STT<>'')", "RowIndex")
                Dim sCheck As String = "(MSVT='" & BrameNix.Converts.ToStr(dr("MSVT"), "").Replace("'", "''") & _
                                       "')AND(TenVT='" & BrameNix.Converts.ToStr(dr("TenVT"), "").Replace("'", "''") & _
                                       "')AND(DVTinh='" & BrameNix.Converts.ToStr(dr("DVTinh"), "").Replace("'", "''") & "')"
                If Not Keys.Contains(sCheck) Then Keys.Add(sCheck)
            Next
            Dim iUnReDo As New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)
            Dim Num As Integer = 0
            For Each sCheck As String In Keys
                Dim NguonDRs() As DataRow = DataHM.Select(sCheck, "RowIndex")
                If NguonDRs.Length = 0 Then Continue For
                GanCungDuong(NguonDRs, _Data.Select(sCheck, "RowIndex"))
                Num += 1
            Next
            If Num = 0 Then Exit Sub
            CalcAll()
            _Data.AcceptChanges()
            Draw()
            _UnRedo.Store(iUnReDo, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_89.mnu_CopyCuoctuHM_DropDownItemClicked", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' "Giữ nguyên giá cước các VL đã tính cước" (the item ticks itself): the choice is kept with
    ''' the work item, where the menu reads it back when it opens.
    ''' </summary>
    Private Sub mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc.Click
        Try
            Dim p As MiraLio.EtaData.StringHash = AppMain.CurentHM.getProperties
            p.Item("GiuNguyenGiaCuocCacVLDaTinhCuoc", "", True) = CStr(mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc.Checked)
            AppMain.CurentHM.setProperties(p)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_89.mnu_GiuNguyenGiaCuocCacVLDaTinhCuoc_Click", "", Nothing)
        End Try
    End Sub
End Class
End Namespace
