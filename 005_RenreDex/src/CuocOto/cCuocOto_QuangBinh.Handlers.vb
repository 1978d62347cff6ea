Namespace CuocOto
Partial Public Class cCuocOto_QuangBinh

    ''' <summary>
    ''' "Tải bảng cước": brings rate tables into the table folder, then lists them again.
    ''' </summary>
    Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
        Try
            Dim vF As New frm_DownloadCVC
            vF.ShowDialog()
            If vF.HasChanged Then RefreshDanhMucBangCuoc()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.cmd_TaiBangCuoc_Click", "", Nothing)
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
            BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.mnu_CopyCuoctuHM_DropDownItemClicked", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The three tables of the sheet (freight costs, price at the foot of the site, price at the
    ''' site): each tick shows or hides its table, kept in the sheet's Infos (HienBang1..3).
    ''' </summary>
    Private Sub chk_Bang_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Bang1.CheckedChanged, chk_Bang2.CheckedChanged, chk_Bang3.CheckedChanged
        Try
            If Not MeLoadOK OrElse _Infos Is Nothing Then Exit Sub
            Dim chk As CheckBox = CType(sender, CheckBox)
            _Infos.Item("HienBang" & chk.Name.Substring(chk.Name.Length - 1), "", True) = CStr(chk.Checked)
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.chk_Bang_CheckedChanged", "", Nothing)
        End Try
    End Sub
End Class
End Namespace
