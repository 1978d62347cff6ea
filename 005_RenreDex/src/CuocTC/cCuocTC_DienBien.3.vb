' Edits a grid of transport-cost rows held in the _Data DataTable, where each row is keyed by
' RowIndex and rows form groups sharing the same MSVT, TenVT and DVTinh. Its handlers unhide rows,
' copy route fields (NguonMua, HinhThucVC, HSHinhThucVC, DiaHinh, HSDiaHinh, CuLy) into selected
' groups, and switch the interpolation method. It also defines the table schema and the row insert
' and remove routines that renumber RowIndex. Both copy paths snapshot _Data, run GanCungDuong
' once per distinct selected group, then CalcAll, AcceptChanges and Draw, and finally store the
' before and after clones in _UnRedo so the whole copy undoes as one step.
Imports MiraLio
Imports BrameNix
Imports BrameNix.mEnums
Imports MiraLio.Interfaces
Imports System.Object
Imports FenveVia.Compression.CompressFuns
Imports RenreDex.EtaMDB.MDBFunctions
Imports MiraLio.Converts

Namespace CuocTC
Partial Public Class cCuocTC_DienBien
    Inherits cCuocTCSheet
    Implements iSoltaVex

#Region "Bật tắt dòng"
    ''' <summary>
    ''' Unhides the selected rows. If no visible row (Height&gt;=0) lies above the selection, the
    ''' selection is stretched up to row 0 so leading hidden rows are included. For example,
    ''' RowIndex 3 with RowCount 2 and no visible row above becomes RowIndex 0 with RowCount 5.
    ''' </summary>
    Private Sub mnu_HienDong_Click(sender As Object, e As System.EventArgs)
        Try
            If RangeSelected.RowIndex > 0 Then
                Dim nRows() As DataRow = _Data.Select("(RowIndex<" & RangeSelected.RowIndex & ")AND(Height>=0)")
                If nRows Is Nothing Then
                    RangeSelected.RowCount += RangeSelected.RowIndex
                    RangeSelected.RowIndex = 0
                Else
                    If nRows.Length = 0 Then
                        RangeSelected.RowCount += RangeSelected.RowIndex
                        RangeSelected.RowIndex = 0
                    End If
                End If
            End If

            Dim StartRIndex As Integer = RangeSelected.RowIndex
            Dim EndRIndex As Integer = RangeSelected.BottomRowIndex
            ' When the selection ends above row index 8, the range runs on to the last row instead
            ' of stopping at the selection bottom.
            If EndRIndex < 8 Then
                EndRIndex = LastRowIndex
            End If
            ShowHideRows(StartRIndex, EndRIndex, False)
            ' Row heights have just changed, so the scroll map is rebuilt before redrawing.
            RefreshScrollMap()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.mnu_HienDong_Click")
        End Try
    End Sub
#End Region

#Region "Copy giá cước từ đường khác"
    ''' <summary>
    ''' Makes the target group VTDRs match the source group NguonDRs. It first evens out the row
    ''' count, then copies the six route columns row by row in RowIndex order.
    ''' </summary>
    Private Sub GanCungDuong(NguonDRs() As DataRow, VTDRs() As DataRow)
        Try
            If VTDRs Is Nothing Then Exit Sub
            Dim du As Integer = VTDRs.Length - NguonDRs.Length
            ' For a surplus, rows are removed starting just after the first target row, so
            ' VTDRs(0) stays valid for the re-query below. For example, 5 target rows and 3 source
            ' rows give du=2, and RowRemove deletes first+1 and first+2.
            If du > 0 Then
                RowRemove(CInt(VTDRs(0)("RowIndex")) + 1, du)
                ' Rows under the selection are gone, so the selection shrinks to one row.
                RangeSelected.RowCount = 1
                RefreshScrollMap()
            ElseIf du < 0 Then
                ' For a shortfall, -du rows are inserted at the first target row's index.
                For ir As Integer = 1 To -du
                    ThemDongCuoc(VTDRs(0)("RowIndex"), False)
                Next
            End If

            ' Inserting and removing rows renumbers RowIndex, so the group is selected again by
            ' its key, sorted by RowIndex, before values are copied.
            VTDRs = _Data.Select("(MSVT='" & BrameNix.Converts.ToStr(VTDRs(0)("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" & BrameNix.Converts.ToStr(VTDRs(0)("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & BrameNix.Converts.ToStr(VTDRs(0)("DVTinh"), "").Replace("'", "''") & "')", "RowIndex")
            If VTDRs Is Nothing Then Exit Sub
            ' Values are copied only when the counts now match. If they don't, the target keeps
            ' its old route values.
            If VTDRs.Length = NguonDRs.Length Then
                For i As Integer = 0 To NguonDRs.Length - 1
                    VTDRs(i)("NguonMua") = NguonDRs(i)("NguonMua")
                    VTDRs(i)("HinhThucVC") = NguonDRs(i)("HinhThucVC")
                    VTDRs(i)("HSHinhThucVC") = NguonDRs(i)("HSHinhThucVC")
                    VTDRs(i)("DiaHinh") = NguonDRs(i)("DiaHinh")
                    VTDRs(i)("HSDiaHinh") = NguonDRs(i)("HSDiaHinh")
                    VTDRs(i)("CuLy") = NguonDRs(i)("CuLy")
                Next
            End If
            _Data.AcceptChanges()

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.GanCungDuong")
        End Try
    End Sub

    ''' <summary>
    ''' Copies route values from the same-key group in another work item's stored grid into every
    ''' group touched by the selection. It returns False for an out-of-range index, for the current
    ''' work item, for a missing selection or row, or when that work item has no stored grid data or
    ''' no matching rows.
    ''' </summary>
    Friend Overrides Function CopyCungDuongTuHMKhac(iHMIndex As Integer) As Boolean
        Try
            If iHMIndex < 0 Then Return False
            If iHMIndex = RenreDex.AppMain.HMIndex Then Return False
            If iHMIndex > (RenreDex.AppMain.MyCT.HangMucs.Count - 1) Then Return False
            If RangeSelected Is Nothing Then Return False
            Dim Row As DataRow = DataRow(RangeSelected.RowIndex)
            If Row Is Nothing Then Return False
            ' MSVT is trimmed and upper-cased, while TenVT and DVTinh are only trimmed, so all
            ' three lookups below compare these normalised strings.
            Dim MSVT As String = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(Row("MSVT"), "")).Value, "").Trim.ToUpper
            Dim TenVT As String = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(Row("TenVT"), "")).Value, "").Trim
            Dim DVTinh As String = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(Row("DVTinh"), "")).Value, "").Trim

            Dim GVLRows() As DataRow = _Data.Select("(MSVT='" & MSVT.Replace("'", "''") & "')AND(TenVT='" & TenVT.Replace("'", "''") & "')AND(DVTinh='" & DVTinh.Replace("'", "''") & "')", "RowIndex")
            If GVLRows Is Nothing Then Return False

            Dim HMdt As System.Data.DataTable = Nothing
            If RenreDex.AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocTC Is Nothing Then Return False
            ' The other work item keeps its grid as a compressed string. It is decompressed and
            ' turned back into a DataTable before it is queried.
            HMdt = RenreDex.EtaMDB.MDBFunctions.Str2DataTable(DeCompressString(RenreDex.AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocTC.Item("Data", "", True)))
            If HMdt Is Nothing Then Return False
            Dim HMRows() As DataRow = HMdt.Select("(MSVT='" & MSVT.Replace("'", "''") & "')AND(TenVT='" & TenVT.Replace("'", "''") & "')AND(DVTinh='" & DVTinh.Replace("'", "''") & "')", "RowIndex")
            If HMRows Is Nothing Then Return False
            If HMRows.Length = 0 Then Return False

            Dim RngK As String
            Dim str() As String
            ' Only rows with a non-empty STT inside the selection count. Each row adds its key
            ' triple, joined with sp_iDataRow, to a Hashtable, so a group with several selected
            ' rows is processed once.
            Dim nRows() As System.Data.DataRow = _Data.Select("(STT<>'')AND(RowIndex>=" & RangeSelected.RowIndex & ")AND(RowIndex<=" & RangeSelected.BottomRowIndex & ")", "RowIndex")
            Dim HT As New Hashtable
            If nRows IsNot Nothing Then
                For iR As Integer = 0 To nRows.Length - 1
                    Dim oRow As System.Data.DataRow = nRows(iR)
                    RngK = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(nRows(iR), ColIndex_MSVT, ""), "").Trim.ToUpper
                    ' TenVT and DVTinh are added to the key without trimming, unlike MSVT.
                    RngK = RngK & ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(nRows(iR), ColIndex_TenVT, ""), "")
                    RngK = RngK & ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(nRows(iR), ColIndex_DVTinh, ""), "")
                    If Not HT.ContainsKey(RngK) Then HT.Add(RngK, "")
                Next
            End If

            Dim ori As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            ' Captures _Data before any change, so the undo step restores the state prior to the
            ' whole copy.
            ori = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

            For Each RngK In HT.Keys
                str = Split(RngK, ConstDefinition.sp_iDataRow)
                ' A key splits into three parts only if none of its values contains the separator.
                ' Any other key is skipped.
                If str.Length = 3 Then
                    nRows = _Data.Select("(MSVT='" & str(0).Replace("'", "''") & "')AND(TenVT='" & str(1).Replace("'", "''") & "')AND(DVTinh='" & str(2).Replace("'", "''") & "')", "RowIndex")
                    GanCungDuong(HMRows, nRows)
                End If
            Next

            ' Route values changed, so derived columns are recomputed before the changes are
            ' committed and drawn.
            CalcAll()

            _Data.AcceptChanges()
            Draw()

            _UnRedo.Store(ori, EtaDataTable.mDataTable.Clone(_Data))

            HMdt = Nothing
            HMRows = Nothing
            nRows = Nothing

            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same copy as CopyCungDuongTuHMKhac, but the source group comes from this table. The clicked
    ''' item's Tag holds the source key triple set in DropDownOpening.
    ''' </summary>
    Private Sub mnu_CopyCungDuong_DropDownItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
        Try
            If RangeSelected Is Nothing Then Exit Sub

            Dim vCopyTag As String = BrameNix.Converts.ToStr(e.ClickedItem.Tag, "")
            If vCopyTag = "" Then Exit Sub
            Dim str() As String = Split(vCopyTag, ConstDefinition.sp_iDataRow)
            If str.Length <> 3 Then Exit Sub
            If _Data Is Nothing Then Exit Sub
            Dim nRows() As DataRow = _Data.Select("(MSVT='" & str(0).Replace("'", "''") & "')AND(TenVT='" & str(1).Replace("'", "''") & "')AND(DVTinh='" & str(2).Replace("'", "''") & "')", "RowIndex")
            If nRows Is Nothing Then Exit Sub
            If nRows.Length = 0 Then Exit Sub

            Dim Row As DataRow = DataRow(RangeSelected.RowIndex)
            If Row Is Nothing Then Exit Sub
            If _Data.Select("(MSVT='" & BrameNix.Converts.ToStr(Row("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" & BrameNix.Converts.ToStr(Row("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & BrameNix.Converts.ToStr(Row("DVTinh"), "").Replace("'", "''") & "')", "RowIndex") Is Nothing Then Exit Sub

            ' Collects the distinct key triples of the selected numbered rows, as in
            ' CopyCungDuongTuHMKhac. vCopyTag is reused here as the key buffer.
            Dim oRows() As DataRow = _Data.Select("(STT<>'')AND(RowIndex>=" & RangeSelected.RowIndex & ")AND(RowIndex<=" & RangeSelected.BottomRowIndex & ")", "RowIndex")
            Dim orT As New Hashtable
            If oRows IsNot Nothing Then
                For iR As Integer = 0 To oRows.Length - 1
                    Dim oRow As System.Data.DataRow = oRows(iR)
                    vCopyTag = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(oRows(iR), ColIndex_MSVT, ""), "").Trim.ToUpper
                    vCopyTag = vCopyTag & ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(oRows(iR), ColIndex_TenVT, ""), "")
                    vCopyTag = vCopyTag & ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(oRows(iR), ColIndex_DVTinh, ""), "")
                    If Not orT.ContainsKey(vCopyTag) Then orT.Add(vCopyTag, "")
                Next
            End If

            Dim ori As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            ' Snapshot taken before the loop, so undo reverts every target group together.
            ori = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

            For Each vCopyTag In orT.Keys
                str = Split(vCopyTag, ConstDefinition.sp_iDataRow)
                If str.Length = 3 Then
                    oRows = _Data.Select("(MSVT='" & str(0).Replace("'", "''") & "')AND(TenVT='" & str(1).Replace("'", "''") & "')AND(DVTinh='" & str(2).Replace("'", "''") & "')", "RowIndex")
                    ' Every selected group receives the rows of the one source group nRows.
                    GanCungDuong(nRows, oRows)
                End If
            Next

            CalcAll()

            _Data.AcceptChanges()
            Draw()

            _UnRedo.Store(ori, EtaDataTable.mDataTable.Clone(_Data))

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuoc89.mnu_CopyCungDuong_DropDownItemClicked")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the submenu on every opening, so it always reflects the current groups and current
    ''' row. With fewer than two groups from DSVLs there is nothing to copy from, so the submenu
    ''' stays empty.
    ''' </summary>
    Private Sub mnu_CopyCungDuong_DropDownOpening(sender As Object, e As System.EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
        Try
            mnu_CopyCungDuong.DropDownItems.Clear()
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub

            Dim Row As DataRow = DataRow(RangeSelected.RowIndex)
            If Row Is Nothing Then Exit Sub
            Dim MSVT As String = BrameNix.Converts.ToStr(Row("MSVT"), "").Trim.ToUpper
            Dim TenVT As String = BrameNix.Converts.ToStr(Row("TenVT"), "").Trim
            Dim DVTinh As String = BrameNix.Converts.ToStr(Row("DVTinh"), "").Trim

            Dim VLs As Hashtable = DSVLs()
            If VLs Is Nothing Then Exit Sub
            If VLs.Count <= 1 Then Exit Sub
            Dim str(VLs.Count - 1) As String
            VLs.Keys.CopyTo(str, 0)
            ' Keys start with MSVT, so the items are ordered by code rather than by the TenVT
            ' caption.
            Array.Sort(str)
            Dim ss() As String
            With mnu_CopyCungDuong.DropDownItems
                For i As Integer = 0 To str.Length - 1
                    ' The current row's own group is left out by exact string comparison with its
                    ' trimmed key.
                    If str(i) = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & DVTinh Then Continue For
                    ss = Split(str(i), ConstDefinition.sp_iDataRow)
                    If ss.Length = 3 Then
                        ' The caption shows TenVT, and the Tag keeps the full key for the click
                        ' handler to split.
                        .Add(ss(1)).Tag = str(i)
                    End If
                Next
            End With

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Nội suy giá cước"

    ''' <summary>
    ''' Checked selects linear interpolation (TuyenTinh), unchecked selects Can_Duoi. The choice is
    ''' saved in Infos under "PPNoiSuy" as the enum name, and all values are recalculated with it.
    ''' </summary>
    Private Sub mnu_NoiSuyGiaCuoc_Click(sender As Object, e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.Click
        Try
            If MeLoadOK = False Then Exit Sub
            If AppMain.StartUpOK = False Then Exit Sub
            CMS_Main.Close()

            If mnu_NoiSuyGiaCuoc.Checked Then
                PPNoiSuy = PPNoiSuyEnum.TuyenTinh
            Else
                PPNoiSuy = PPNoiSuyEnum.Can_Duoi
            End If
            Infos("PPNoiSuy") = PPNoiSuy.ToString

            CalcAll()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same method switch but does not write Infos. The Visible guard limits it to
    ''' changes made while the context menu is open.
    ''' </summary>
    Private Sub mnu_NoiSuyGiaCuoc_CheckedChanged(sender As Object, e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.CheckedChanged
        Try
            If MeLoadOK = False Then Exit Sub
            If AppMain.StartUpOK = False Then Exit Sub
            If CMS_Main.Visible = False Then Exit Sub
            CMS_Main.Close()

            If mnu_NoiSuyGiaCuoc.Checked Then
                PPNoiSuy = PPNoiSuyEnum.TuyenTinh
            Else
                PPNoiSuy = PPNoiSuyEnum.Can_Duoi
            End If
            CalcAll()

            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_CheckedChanged")
        End Try
    End Sub


#End Region

#Region "Khai báo các cột dữ liệu"

    ''' <summary>
    ''' Creates an empty _Data with the sheet schema. Every column is a string except RowIndex and
    ''' Height, which are Int32. Making RowIndex the primary key forces each row index to be unique.
    ''' </summary>
    Private Sub DataClear()
        _Data = New DataTable
        With _Data.Columns
            .Add("State", System.Type.GetType("System.String"))
            .Add("STT", System.Type.GetType("System.String"))
            .Add("MSVT", System.Type.GetType("System.String"))
            .Add("TenVT", System.Type.GetType("System.String"))
            .Add("DVTinh", System.Type.GetType("System.String"))
            .Add("NhomHang", System.Type.GetType("System.String"))
            .Add("DVNhomHang", System.Type.GetType("System.String"))
            .Add("HSQuyDoiDV", System.Type.GetType("System.String"))
            .Add("NguonMua", System.Type.GetType("System.String"))
            .Add("HinhThucVC", System.Type.GetType("System.String"))
            .Add("HSHinhThucVC", System.Type.GetType("System.String"))
            .Add("DiaHinh", System.Type.GetType("System.String"))
            .Add("HSDiaHinh", System.Type.GetType("System.String"))
            .Add("CuLy", System.Type.GetType("System.String"))
            .Add("CuLyQuyDoi", System.Type.GetType("System.String"))
            .Add("DMBocDo", System.Type.GetType("System.String"))
            .Add("DMVanChuyen", System.Type.GetType("System.String"))
            .Add("ChiPhiKhac", System.Type.GetType("System.String"))
            .Add("TongCuoc", System.Type.GetType("System.String"))
            .Add("Nhom", System.Type.GetType("System.String"))
            .Add("RowStyle", System.Type.GetType("System.String"))
            .Add("RowIndex", System.Type.GetType("System.Int32"))
            .Add("Height", System.Type.GetType("System.Int32"))
            .Add("LastTime", System.Type.GetType("System.String"))
            .Add("MoreInfo", System.Type.GetType("System.String"))
        End With
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub

    ''' <summary>
    ''' Builds the same schema into the caller's variable. Its column order must stay identical to
    ''' the other DataClear and to NewRowArr.
    ''' </summary>
    Friend Sub DataClear(ByRef iData As System.Data.DataTable)
        iData = New System.Data.DataTable
        With iData.Columns
            .Add("State", System.Type.GetType("System.String"))
            .Add("STT", System.Type.GetType("System.String"))
            .Add("MSVT", System.Type.GetType("System.String"))
            .Add("TenVT", System.Type.GetType("System.String"))
            .Add("DVTinh", System.Type.GetType("System.String"))
            .Add("NhomHang", System.Type.GetType("System.String"))
            .Add("DVNhomHang", System.Type.GetType("System.String"))
            .Add("HSQuyDoiDV", System.Type.GetType("System.String"))
            .Add("NguonMua", System.Type.GetType("System.String"))
            .Add("HinhThucVC", System.Type.GetType("System.String"))
            .Add("HSHinhThucVC", System.Type.GetType("System.String"))
            .Add("DiaHinh", System.Type.GetType("System.String"))
            .Add("HSDiaHinh", System.Type.GetType("System.String"))
            .Add("CuLy", System.Type.GetType("System.String"))
            .Add("CuLyQuyDoi", System.Type.GetType("System.String"))
            .Add("DMBocDo", System.Type.GetType("System.String"))
            .Add("DMVanChuyen", System.Type.GetType("System.String"))
            .Add("ChiPhiKhac", System.Type.GetType("System.String"))
            .Add("TongCuoc", System.Type.GetType("System.String"))
            .Add("Nhom", System.Type.GetType("System.String"))
            .Add("RowStyle", System.Type.GetType("System.String"))
            .Add("RowIndex", System.Type.GetType("System.Int32"))
            .Add("Height", System.Type.GetType("System.Int32"))
            .Add("LastTime", System.Type.GetType("System.String"))
            .Add("MoreInfo", System.Type.GetType("System.String"))
        End With
        iData.PrimaryKey = New DataColumn() {iData.Columns("RowIndex")}
    End Sub

    ''' <summary>
    ''' Returns values in exactly the column order of DataClear, because Rows.Add assigns them by
    ''' position. Reordering either side would put values into the wrong columns.
    ''' </summary>
    Friend Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iNhomHang As String, ByVal iDVNhomHang As String, _
                               ByVal iHSQuyDoiDV As String, ByVal iNguonMua As String, ByVal iHinhThucVC As String, ByVal iHSHinhThucVC As String, ByVal iDiaHinh As String, ByVal iHSDiaHinh As String, _
                               ByVal iCuLy As String, ByVal iCuLyQuyDoi As String, ByVal iDMBocDo As String, ByVal iDMVanChuyen As String, ByVal iChiPhiKhac As String, ByVal iTongCuoc As String, _
                               ByVal iNhom As String, ByVal iRowStyle As String, ByVal iRowIndex As String, ByVal iHeight As String, ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()
        Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh, iNhomHang, iDVNhomHang, _
                               iHSQuyDoiDV, iNguonMua, iHinhThucVC, iHSHinhThucVC, iDiaHinh, iHSDiaHinh, _
                               iCuLy, iCuLyQuyDoi, iDMBocDo, iDMVanChuyen, iChiPhiKhac, iTongCuoc, _
                               iNhom, iRowStyle, iRowIndex, iHeight, iLastTime, iMoreInfo}
    End Function

    ''' <summary>
    ''' Appends one blank row after the last index with Height 0 and returns its new RowIndex.
    ''' </summary>
    Public Overrides Function RowAdd() As Integer
        Dim RowIndex As Integer = LastRowIndex + 1
        _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", RowIndex, 0, "", ""))
        _Data.AcceptChanges()
        Return RowIndex
    End Function

    ''' <summary>
    ''' Opens a gap of rCount rows at RowIndex and fills it with blank rows. For example, with rows
    ''' 0 to 4, RowAdd(2, 2) moves rows 2, 3 and 4 to 4, 5 and 6, then adds blank rows at 2 and 3.
    ''' </summary>
    Public Overrides Function RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1) As DataRow()
        Dim nRows() As DataRow = Nothing
        If _Data.Rows.Count > 0 Then
            nRows = _Data.Select("RowIndex>=" & RowIndex)
            If nRows IsNot Nothing Then
                ' Shifting runs from the last selected row back to the first, so a row is not
                ' moved onto an index another row still holds under the unique RowIndex key.
                For i As Integer = nRows.Length - 1 To 0 Step -1
                    With nRows(i)
                        .Item("RowIndex") += rCount
                    End With
                Next
                nRows = Nothing
            End If
        End If
        ' An index past the end is clamped to just after the last row, so appending leaves no gap
        ' in RowIndex.
        If RowIndex > LastRowIndex Then RowIndex = LastRowIndex + 1
        Dim NewRows(rCount - 1) As DataRow
        For i As Integer = 1 To rCount
            NewRows(i - 1) = _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", RowIndex, 0, "", ""))
            RowIndex += 1
        Next
        _Data.AcceptChanges()
        Return NewRows
    End Function

    ''' <summary>
    ''' Deletes rows RowIndex through RowIndex+rCount-1, then closes the gap. For example,
    ''' RowRemove(3, 2) deletes rows 3 and 4, and rows 5 and 6 become 3 and 4.
    ''' </summary>
    Public Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        Dim nRows() As DataRow = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & RowIndex + rCount - 1 & ")")
        If nRows IsNot Nothing Then
            For i As Integer = 0 To nRows.Length - 1
                nRows(i).Delete()
            Next
        End If

        nRows = _Data.Select("RowIndex>" & RowIndex + rCount - 1)
        If nRows IsNot Nothing Then
            For i As Integer = 0 To nRows.Length - 1
                With nRows(i)
                    .Item("RowIndex") -= rCount
                End With
            Next
            nRows = Nothing
        End If
        ' AcceptChanges drops the deleted rows from the table and commits the renumbering.
        _Data.AcceptChanges()
    End Sub
#End Region

    ''' <summary>
    ''' Returns the nearest row at or above RowIndex whose Nhom is 'VT', taking the first row of a
    ''' descending RowIndex sort. It returns Nothing when there is no table or no such row.
    ''' </summary>
    Private Function PrevVLRow(ByVal RowIndex As Integer) As DataRow
        If _Data Is Nothing Then Return Nothing
        Dim oRows() As DataRow = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='VT')", "RowIndex DESC")
        If oRows Is Nothing Then Return Nothing
        If oRows.Length = 0 Then Return Nothing
        Return oRows(0)
    End Function


End Class
End Namespace
