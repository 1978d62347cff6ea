' Keeps a cost grid's rows in a DataTable keyed by an integer RowIndex, and handles its
' context-menu actions: showing rows, copying route fields (NguonMua, PhuongTien, HSPhuongTien,
' LoaiDuong, CuLy) between material groups, and switching the interpolation method. A material
' group is all rows sharing the same MSVT, TenVT and DVTinh. Both copy handlers follow the same
' path: collect the distinct groups in the selection, snapshot _Data for undo, and call
' GanCungDuong once per group. GanCungDuong resizes each group through RowRemove or ThemDongCuoc
' and then copies the fields. The handlers then run CalcAll, AcceptChanges and Draw, and store the
' undo pair. RowAdd and RowRemove shift neighbouring RowIndex values so that the primary key stays
' unique.
Imports MiraLio
Imports BrameNix
Namespace CuocTC
Partial Public Class cCuocTC442
    Inherits CuocOto.cCuocOtoSheet

#Region "Grid Events & Menus"
    ''' <summary>
    ''' Shows the rows of the current selection, first widening it upward when no earlier row has a
    ''' non-negative Height, then refreshes the scroll map and repaints.
    ''' </summary>
    Private Sub mnu_HienDong_Click(sender As Object, e As EventArgs)
        Try
            Dim RowIndex As Integer, BottomRowIndex As Integer, DRs() As DataRow

            ' Widening keeps the bottom fixed: RowIndex 3 with RowCount 2 (rows 3..4) becomes
            ' RowIndex 0 with RowCount 5, still ending at row 4.
            If RangeSelected.RowIndex > 0 Then
                DRs = _Data.Select("(RowIndex<" & RangeSelected.RowIndex & ")AND(Height>=0)")
                ' A Nothing result and an empty array are treated the same: both mean no earlier
                ' row qualifies.
                If DRs Is Nothing Then
                    RangeSelected.RowCount += RangeSelected.RowIndex
                    RangeSelected.RowIndex = 0
                Else
                    If DRs.Length = 0 Then
                        RangeSelected.RowCount += RangeSelected.RowIndex
                        RangeSelected.RowIndex = 0
                    End If
                End If
            End If
            RowIndex = RangeSelected.RowIndex
            BottomRowIndex = RangeSelected.BottomRowIndex
            ' When the bottom row is below 8, ShowHideRows is called over everything from RowIndex
            ' to LastRowIndex.
            If BottomRowIndex < 8 Then BottomRowIndex = LastRowIndex
            ShowHideRows(RowIndex, BottomRowIndex, False)
            RefreshScrollMap()
            ' Draw is given a Nothing Graphics object here, as in the other repaint calls of this
            ' file.
            Dim e1 As System.Drawing.Graphics = Nothing
            Draw(e1)


        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.mnu_HienDong_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Makes the target group VTDRs the same length as the source NguonDRs, then copies the five
    ''' route fields from source to target row by row, in RowIndex order.
    ''' </summary>
    Private Sub GanCungDuong(NguonDRs() As DataRow, VTDRs() As DataRow)
        Try

            ' NguonDRs is not checked, so callers must pass a non-null source array.
            If VTDRs Is Nothing Then Exit Sub

            ' With a 2-row source and a 4-row target, d = 2 and VTDRs(3) then VTDRs(2) are
            ' removed, keeping the first two. With a 3-row source and a 1-row target, d = -2 and
            ' two rows are inserted.
            Dim d As Integer = VTDRs.Length - NguonDRs.Length
            If d > 0 Then
                ' The target group's surplus rows are removed from its end, and the selection is
                ' then cut to a single row.
                For i = VTDRs.Length - 1 To NguonDRs.Length Step -1
                    RowRemove(CInt(VTDRs(i).Item("RowIndex")))
                Next
                RangeSelected.RowCount = 1
                RefreshScrollMap()
            ElseIf d < 0 Then
                ' Every insertion is made at the first target row's current RowIndex, with False
                ' as the second argument.
                For i = 1 To -d
                    ThemDongCuoc(VTDRs(0).Item("RowIndex"), False)
                Next
            End If
            ' The group is queried again because the removals and insertions changed its rows and
            ' their RowIndex values. The stored VTDRs array no longer matches the table.
            VTDRs = _Data.Select("(MSVT='" & Convert.ToString(VTDRs(0).Item("MSVT")).Replace("'", "''") & "')AND(TenVT='" & Convert.ToString(VTDRs(0).Item("TenVT")).Replace("'", "''") & "')AND(DVTinh='" & Convert.ToString(VTDRs(0).Item("DVTinh")).Replace("'", "''") & "')", "RowIndex")
            If VTDRs Is Nothing Then Exit Sub
            ' Fields are copied only when the re-queried group now has exactly as many rows as the
            ' source. Otherwise nothing is assigned.
            If VTDRs.Length = NguonDRs.Length Then
                For i = 0 To NguonDRs.Length - 1
                    VTDRs(i).Item("NguonMua") = NguonDRs(i).Item("NguonMua")
                    VTDRs(i).Item("PhuongTien") = NguonDRs(i).Item("PhuongTien")
                    VTDRs(i).Item("HSPhuongTien") = NguonDRs(i).Item("HSPhuongTien")
                    VTDRs(i).Item("LoaiDuong") = NguonDRs(i).Item("LoaiDuong")
                    VTDRs(i).Item("CuLy") = NguonDRs(i).Item("CuLy")
                Next
            End If
            ' AcceptChanges here commits each group's edit at once. Callers therefore rely on
            ' their own undo snapshot, not on DataTable change tracking.
            _Data.AcceptChanges()
        Catch EX As Exception
            mEEr.Report(EX, "GridCuocTC.GanCungDuong")
        End Try
    End Sub
    ''' <summary>
    ''' Copies route data from another work item (by index into AppMain.MyCT.HangMucs) onto every
    ''' material group in the selection. The source rows are those whose key matches the selected
    ''' row. Returns True only after the copy completes.
    ''' </summary>
    Friend Overrides Function CopyCungDuongTuHMKhac(iHMIndex As Integer) As Boolean
        Try
            ' The index must be in range and must not be the current item, AppMain.HMIndex.
            If iHMIndex < 0 Then Return False
            If iHMIndex = AppMain.HMIndex Then Return False
            If iHMIndex > AppMain.MyCT.HangMucs.Count - 1 Then Return False
            If RangeSelected Is Nothing Then Return False
            Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Return False
            ' Each key value is wrapped in a WelroVan.Range at (1,1) and read back through Value.
            ' MSVT is then trimmed and upper-cased; TenVT and DVTinh are only trimmed.
            Dim MSVT As String = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(DR.Item("MSVT"), "")).Value, "").Trim.ToUpper
            Dim TenVT As String = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(DR.Item("TenVT"), "")).Value, "").Trim
            Dim DVTinh As String = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(DR.Item("DVTinh"), "")).Value, "").Trim

            Dim DRs() As DataRow = _Data.Select("(MSVT='" & MSVT.Replace("'", "''") & "')AND(TenVT='" & TenVT.Replace("'", "''") & "')AND(DVTinh='" & DVTinh.Replace("'", "''") & "')", "RowIndex")
            'Nếu Không phải là vật liệu, hoặc dữ liệu vật liệu click vào chưa có trong nguồn dữ liệu mới
            If DRs Is Nothing Then Return False

            Dim iData As DataTable = Nothing
            If AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocTC Is Nothing Then Return False
            ' The other item's grid is stored as a compressed string under "Data". It is
            ' decompressed and rebuilt into a DataTable, and a missing entry or failed rebuild
            ' returns False.
            iData = RenreDex.EtaMDB.MDBFunctions.Str2DataTable(FenveVia.Compression.CompressFuns.DeCompressString(AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocTC.Item("Data")))
            If iData Is Nothing Then Return False
            ' At least one matching row must exist in the other item's table to act as the source
            ' group.
            Dim fiDRs() As DataRow = iData.Select("(MSVT='" & MSVT.Replace("'", "''") & "')AND(TenVT='" & TenVT.Replace("'", "''") & "')AND(DVTinh='" & DVTinh.Replace("'", "''") & "')", "RowIndex")
            If fiDRs Is Nothing Then Return False
            If fiDRs.Length = 0 Then Return False


            Dim A As String
            Dim iSplit() As String
            ' Only rows with a non-empty STT inside the selected range (RowIndex to BottomRowIndex
            ' inclusive) choose which groups are updated.
            Dim iDRs() As DataRow = _Data.Select("(STT<>'')AND(RowIndex>=" & RangeSelected.RowIndex & ")AND(RowIndex<=" & RangeSelected.BottomRowIndex & ")", "RowIndex")
            Dim UniqDic As New Hashtable
            Dim i As Integer
            If iDRs IsNot Nothing Then
                For i = 0 To iDRs.Length - 1
                    ' The key is MSVT (trimmed, upper-cased) + sp_iDataRow + TenVT + sp_iDataRow +
                    ' DVTinh. The Hashtable acts as a set, so a group with several selected rows
                    ' is processed once.
                    A = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iDRs(i), ColIndex_MSVT), "").Trim.ToUpper
                    A &= ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iDRs(i), ColIndex_TenVT), "")
                    A &= ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iDRs(i), ColIndex_DVTinh), "")

                    If UniqDic.ContainsKey(A) = False Then
                        UniqDic.Add(A, "")
                    End If
                Next
            End If
            ' The snapshot is taken before any group changes, because GanCungDuong commits with
            ' AcceptChanges and the table cannot roll itself back.
            Dim UnReDoItem As EtaUnReDo.cEtaUnReDoItem = Nothing
            'Lưu thay đổi vào cơ sở : Chế độ UnDo
            UnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data))
            Dim Keys As Collections.IEnumerator = UniqDic.Keys.GetEnumerator
            Do While Keys.MoveNext
                A = Keys.Current
                iSplit = Split(A, ConstDefinition.sp_iDataRow)
                ' A key splits into exactly three parts only when no value contains the separator.
                ' Any other count is skipped.
                If iSplit.Length = 3 Then
                    ' DataTable.Select compares strings case-insensitively by default, so the
                    ' upper-cased MSVT still matches rows stored in another case.
                    iDRs = _Data.Select("(MSVT='" & iSplit(0).Replace("'", "''") & "')AND(TenVT='" & iSplit(1).Replace("'", "''") & "')AND(DVTinh='" & iSplit(2).Replace("'", "''") & "')", "RowIndex")
                    GanCungDuong(fiDRs, iDRs)
                End If
            Loop
            ' Totals are recalculated once, after all groups are resized and filled, not per
            ' group.
            CalcAll()
            _Data.AcceptChanges()
            Draw()
            ' The undo entry pairs the clone taken before the loop with a clone of the final
            ' state.
            _UnRedo.Store(UnReDoItem, EtaDataTable.mDataTable.Clone(_Data))

            iData = Nothing : fiDRs = Nothing : iDRs = Nothing

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies the route of the material picked from the submenu onto every material group in the
    ''' selection, as one undoable step.
    ''' </summary>
    Private Sub mnu_CopyCungDuong_DropDownItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
        Try
            If RangeSelected Is Nothing Then Exit Sub
            ' The Tag holds the full three-part key that DropDownOpening stored on the item. Items
            ' without a Tag are ignored.
            Dim VLsID As String = BrameNix.Converts.ToStr(e.ClickedItem.Tag, "")
            If VLsID = "" Then Exit Sub

            Dim VLs() As String = Split(VLsID, ConstDefinition.sp_iDataRow)

            If VLs.Length <> 3 Then Exit Sub

            If _Data Is Nothing Then Exit Sub

            ' The chosen material's rows become the source for every group, so they must exist in
            ' the current table.
            Dim VTDRs() As DataRow = _Data.Select("(MSVT='" & VLs(0).Replace("'", "''") & "')AND(TenVT='" & VLs(1).Replace("'", "''") & "')AND(DVTinh='" & VLs(2).Replace("'", "''") & "')", "RowIndex")

            If VTDRs Is Nothing Then Exit Sub
            If VTDRs.Length = 0 Then Exit Sub

            Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub
            Dim NguonDRs() As DataRow = _Data.Select("(MSVT='" & Convert.ToString(DR.Item("MSVT")).Replace("'", "''") & "')AND(TenVT='" & Convert.ToString(DR.Item("TenVT")).Replace("'", "''") & "')AND(DVTinh='" & Convert.ToString(DR.Item("DVTinh")).Replace("'", "''") & "')", "RowIndex")
            'Nếu Không phải là vật liệu, hoặc dữ liệu vật liệu click vào chưa có trong nguồn dữ liệu mới
            If NguonDRs Is Nothing Then Exit Sub

            Dim A As String
            Dim iSplit() As String
            ' Groups are collected exactly as in CopyCungDuongTuHMKhac: distinct keys of rows with
            ' a non-empty STT inside the selected range.
            Dim iDRs() As DataRow = _Data.Select("(STT<>'')AND(RowIndex>=" & RangeSelected.RowIndex & ")AND(RowIndex<=" & RangeSelected.BottomRowIndex & ")", "RowIndex")
            Dim UniqDic As New Hashtable
            Dim i As Integer
            If iDRs IsNot Nothing Then
                For i = 0 To iDRs.Length - 1
                    A = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iDRs(i), ColIndex_MSVT), "").Trim.ToUpper
                    A &= ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iDRs(i), ColIndex_TenVT), "")
                    A &= ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iDRs(i), ColIndex_DVTinh), "")

                    If UniqDic.ContainsKey(A) = False Then
                        UniqDic.Add(A, "")
                    End If
                Next
            End If
            ' As in CopyCungDuongTuHMKhac, the before-clone must be taken before any GanCungDuong
            ' call commits changes.
            Dim UnReDoItem As EtaUnReDo.cEtaUnReDoItem = Nothing
            'Lưu thay đổi vào cơ sở : Chế độ UnDo
            UnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data))
            Dim Keys As Collections.IEnumerator = UniqDic.Keys.GetEnumerator
            Do While Keys.MoveNext
                A = Keys.Current
                iSplit = Split(A, ConstDefinition.sp_iDataRow)
                If iSplit.Length = 3 Then
                    iDRs = _Data.Select("(MSVT='" & iSplit(0).Replace("'", "''") & "')AND(TenVT='" & iSplit(1).Replace("'", "''") & "')AND(DVTinh='" & iSplit(2).Replace("'", "''") & "')", "RowIndex")
                    ' Each selected group takes its size and route fields from the picked
                    ' material's rows.
                    GanCungDuong(VTDRs, iDRs)
                End If
            Loop
            CalcAll()
            _Data.AcceptChanges()
            Draw()
            _UnRedo.Store(UnReDoItem, EtaDataTable.mDataTable.Clone(_Data))
        Catch ex As Exception
            mEEr.Report(ex, "cCuoc89.mnu_CopyCungDuong_DropDownItemClicked")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the submenu each time it opens, listing every material known to DSVLs except the
    ''' selected row's own.
    ''' </summary>
    Private Sub mnu_CopyCungDuong_DropDownOpening(sender As Object, e As EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
        Try
            ' Clearing first stops items from an earlier opening from building up. Every early
            ' exit below leaves the submenu empty.
            mnu_CopyCungDuong.DropDownItems.Clear()
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub
            Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub
            Dim MSVT As String = BrameNix.Converts.ToStr(DR.Item("MSVT"), "").Trim.ToUpper
            Dim TenVT As String = BrameNix.Converts.ToStr(DR.Item("TenVT"), "").Trim
            Dim DVTinh As String = BrameNix.Converts.ToStr(DR.Item("DVTinh"), "").Trim

            Dim D As Hashtable = DSVLs()
            If D Is Nothing Then Exit Sub
            ' With one key or none, only the current material could be listed, so no items are
            ' added.
            If D.Count <= 1 Then Exit Sub

            Dim it(D.Count - 1) As String
            D.Keys.CopyTo(it, 0)
            ' Sorting the full key strings orders the entries by MSVT first, then TenVT, then
            ' DVTinh.
            Array.Sort(it)
            Dim VLs() As String 'ID --> [MSVT][sp_iDataRow][TenVT][sp_iDataRow][DVTinh]
            With mnu_CopyCungDuong.DropDownItems
                For i = 0 To it.Length - 1
                    ' The selected row's key is built the same way as the DSVLs keys are compared
                    ' (MSVT trimmed and upper-cased), so the row's own material is left out.
                    If it(i) <> MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & DVTinh Then
                        VLs = Split(it(i), ConstDefinition.sp_iDataRow)
                        If VLs.Length = 3 Then
                            ' The item shows only TenVT. The full key goes into Tag for the click
                            ' handler to split.
                            .Add(VLs(1)).Tag = it(i)
                        End If
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Nội suy giá cước theo lũy tiến
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub mnu_NoiSuyGiaCuoc_Click(sender As Object, e As EventArgs) Handles mnu_NoiSuyGiaCuoc.Click
        Try
            ' These guards keep Checked changes made while loading from triggering a
            ' recalculation.
            If MeLoadOK = False Then Exit Sub
            If AppMain.StartUpOK = False Then Exit Sub
            CMS_Main.Close()
            ' A checked item selects TuyenTinh; unchecked selects Can_Duoi.
            If mnu_NoiSuyGiaCuoc.Checked = True Then
                PPNoiSuy = mEnums.PPNoiSuyEnum.TuyenTinh
            Else
                PPNoiSuy = mEnums.PPNoiSuyEnum.Can_Duoi
            End If
            ' The choice is stored in Infos as the enum member's name string.
            Infos.Item("PPNoiSuy") = PPNoiSuy.ToString()
            CalcAll()
            Dim e1 As System.Drawing.Graphics = Nothing
            Draw(e1)
        Catch ex As Exception
            mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same method switch when Checked changes, but only while CMS_Main is visible.
    ''' Unlike the Click handler, it does not write PPNoiSuy into Infos.
    ''' </summary>
    Private Sub mnu_NoiSuyGiaCuoc_CheckedChanged(sender As Object, e As EventArgs) Handles mnu_NoiSuyGiaCuoc.CheckedChanged
        Try
            If MeLoadOK = False Then Exit Sub
            If AppMain.StartUpOK = False Then Exit Sub
            If CMS_Main.Visible = False Then Exit Sub
            CMS_Main.Close()
            If mnu_NoiSuyGiaCuoc.Checked = True Then
                PPNoiSuy = mEnums.PPNoiSuyEnum.TuyenTinh
            Else
                PPNoiSuy = mEnums.PPNoiSuyEnum.Can_Duoi
            End If
            CalcAll()
            Dim e1 As System.Drawing.Graphics = Nothing
            Draw(e1)
        Catch ex As Exception
            mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_CheckedChanged")
        End Try
    End Sub


    ''' <summary>
    ''' Phục hồi tức thời toàn bộ Data về trạng thái ban đầu
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overloads Overrides Sub DataClear()
        ' Replaces _Data with an empty table. The column order must match the array order of
        ' NewRowArr, because Rows.Add(Object()) assigns values by position (31 columns in both).
        _Data = New DataTable
        _Data.Columns.Add("State", Type.GetType("System.String"))
        _Data.Columns.Add("STT", Type.GetType("System.String"))
        _Data.Columns.Add("MSVT", Type.GetType("System.String"))

        _Data.Columns.Add("TenVT", Type.GetType("System.String"))
        _Data.Columns.Add("DVTinh", Type.GetType("System.String"))
        _Data.Columns.Add("KLDonVi", Type.GetType("System.String"))

        _Data.Columns.Add("BacHang", Type.GetType("System.String"))
        _Data.Columns.Add("HSBacHang", Type.GetType("System.String"))
        _Data.Columns.Add("NguonMua", Type.GetType("System.String"))

        _Data.Columns.Add("PhuongTien", Type.GetType("System.String"))
        _Data.Columns.Add("HSPhuongTien", Type.GetType("System.String"))
        _Data.Columns.Add("LoaiDuong", Type.GetType("System.String"))
        _Data.Columns.Add("CuLy", Type.GetType("System.String"))

        _Data.Columns.Add("TongCuLy", Type.GetType("System.String")) 'Tổng cự ly cước chuyển
        _Data.Columns.Add("CuocCoBan", Type.GetType("System.String"))
        _Data.Columns.Add("CuocSauThue", Type.GetType("System.String"))

        _Data.Columns.Add("CuocTruocThue", Type.GetType("System.String"))
        _Data.Columns.Add("DMNCBocDo", Type.GetType("System.String"))
        'Lưu vết để đồng bộ với baogia442
        _Data.Columns.Add("CuocNangHa", Type.GetType("System.String"))

        _Data.Columns.Add("ThanhTienBocDo", Type.GetType("System.String"))

        _Data.Columns.Add("GiaTB", Type.GetType("System.String"))
        _Data.Columns.Add("DMHaoHut", Type.GetType("System.String"))
        _Data.Columns.Add("TThaoHut", Type.GetType("System.String"))

        _Data.Columns.Add("ChiPhiKhac", Type.GetType("System.String"))
        _Data.Columns.Add("TongCuoc", Type.GetType("System.String"))

        _Data.Columns.Add("Nhom", Type.GetType("System.String"))
        _Data.Columns.Add("RowStyle", Type.GetType("System.String"))
        ' RowIndex is the only Int32 key column and the primary key, so two rows can never share
        ' an index. RowAdd and RowRemove shift rows to respect this.
        _Data.Columns.Add("RowIndex", Type.GetType("System.Int32"))
        _Data.Columns.Add("Height", Type.GetType("System.Int32"))
        _Data.Columns.Add("LastTime", Type.GetType("System.String"))
        _Data.Columns.Add("MoreInfo", Type.GetType("System.String"))
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub
    ''' <summary>
    ''' Builds the same schema into the caller's variable, leaving _Data untouched.
    ''' </summary>
    Friend Overloads Sub DataClear(ByRef iData As DataTable)
        iData = New DataTable
        iData.Columns.Add("State", Type.GetType("System.String"))
        iData.Columns.Add("STT", Type.GetType("System.String"))
        iData.Columns.Add("MSVT", Type.GetType("System.String"))
        iData.Columns.Add("TenVT", Type.GetType("System.String"))
        iData.Columns.Add("DVTinh", Type.GetType("System.String"))
        iData.Columns.Add("KLDonVi", Type.GetType("System.String"))

        iData.Columns.Add("BacHang", Type.GetType("System.String"))
        iData.Columns.Add("HSBacHang", Type.GetType("System.String"))
        iData.Columns.Add("NguonMua", Type.GetType("System.String"))

        iData.Columns.Add("PhuongTien", Type.GetType("System.String"))
        iData.Columns.Add("HSPhuongTien", Type.GetType("System.String"))
        iData.Columns.Add("LoaiDuong", Type.GetType("System.String"))
        iData.Columns.Add("CuLy", Type.GetType("System.String"))

        iData.Columns.Add("TongCuLy", Type.GetType("System.String")) 'Tổng cự ly cước chuyển
        iData.Columns.Add("CuocCoBan", Type.GetType("System.String"))
        iData.Columns.Add("CuocSauThue", Type.GetType("System.String"))

        iData.Columns.Add("CuocTruocThue", Type.GetType("System.String"))
        iData.Columns.Add("DMNCBocDo", Type.GetType("System.String"))
        'Lưu vết để đồng bộ với baogia442
        iData.Columns.Add("CuocNangHa", Type.GetType("System.String"))

        iData.Columns.Add("ThanhTienBocDo", Type.GetType("System.String"))

        iData.Columns.Add("GiaTB", Type.GetType("System.String"))
        iData.Columns.Add("DMHaoHut", Type.GetType("System.String"))
        iData.Columns.Add("TThaoHut", Type.GetType("System.String"))

        iData.Columns.Add("ChiPhiKhac", Type.GetType("System.String"))
        iData.Columns.Add("TongCuoc", Type.GetType("System.String"))

        iData.Columns.Add("Nhom", Type.GetType("System.String"))
        iData.Columns.Add("RowStyle", Type.GetType("System.String"))
        iData.Columns.Add("RowIndex", Type.GetType("System.Int32"))
        iData.Columns.Add("Height", Type.GetType("System.Int32"))
        iData.Columns.Add("LastTime", Type.GetType("System.String"))
        iData.Columns.Add("MoreInfo", Type.GetType("System.String"))
        iData.PrimaryKey = New DataColumn() {iData.Columns("RowIndex")}
    End Sub

    ''' <summary>
    ''' Packs the 31 values in the column order set by DataClear. RowIndex and Height are passed as
    ''' strings and converted to Int32 by the DataTable when the row is added.
    ''' </summary>
    Friend Shadows Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, iTenVT As String, _
                    ByVal iDVTinh As String, ByVal iKLDonVi As String, ByVal iBacHang As String, ByVal iHSBacHang As String, ByVal iNguonMua As String, _
                    ByVal iPhuongTien As String, ByVal iHSPhuongTien As String, ByVal iLoaiDuong As String, _
                    ByVal iCuLy As String, iTongCuLy As String, ByVal iCuocCoBan As String, ByVal iCuocSauThue As String, ByVal iCuocTruocThue As String, _
                    ByVal iDMNCBocDo As String, iCuocNangHa As String, iThanhTienBocDo As String, ByVal iGiaTB As String, _
                    ByVal iDMHaoHut As String, ByVal iTTHaoHut As String, ByVal iChiPhiKhac As String, ByVal iTongCuoc As String, _
                    ByVal iNhom As String, ByVal iRowStyle As String, ByVal iRowIndex As String, ByVal iHeight As String, Optional ByVal iLastTime As String = "", Optional iMoreInfo As String = "") As Object()

        Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh, iKLDonVi, iBacHang, iHSBacHang, iNguonMua, _
                            iPhuongTien, iHSPhuongTien, iLoaiDuong, iCuLy, iTongCuLy, iCuocCoBan, iCuocSauThue, iCuocTruocThue, _
                            iDMNCBocDo, iCuocNangHa, iThanhTienBocDo, iGiaTB, _
                            iDMHaoHut, iTTHaoHut, iChiPhiKhac, iTongCuoc, _
                            iNhom, iRowStyle, iRowIndex, iHeight, iLastTime, iMoreInfo}
    End Function
    ''' <summary>
    ''' Thêm dòng trong [_Data] va trả về RowIndex của dòng được thêm
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function RowAdd() As Integer
        ' Appends one empty row with Height 0 after the highest existing RowIndex, and returns the
        ' new index.
        Dim RowIndex As Integer = LastRowIndex + 1
        _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", RowIndex, 0, "", ""))
        _Data.AcceptChanges()
        Return RowIndex
    End Function
    ''' <summary>
    ''' Thêm dòng vào [_Data] xung quanh dòng [RowIndex] được chỉ định
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function RowAdd(RowIndex As Integer, Optional ByVal rCount As Integer = 1) As DataRow()
        ' Opens a gap of rCount indices starting at RowIndex, fills it with empty rows, and
        ' returns them in index order.
        Dim DRs() As DataRow = Nothing
        If _Data.Rows.Count > 0 Then
            DRs = _Data.Select("RowIndex>=" & RowIndex)
            If DRs IsNot Nothing Then
                Dim i As Integer
                ' Select returns rows in primary-key order, so walking backward moves the highest
                ' index first. For rows 3, 4, 5 shifted by 1, 5 becomes 6 before 4 becomes 5, so
                ' no move collides with an existing key.
                For i = DRs.Length - 1 To 0 Step -1
                    With DRs(i)
                        .Item("RowIndex") += rCount
                    End With
                Next
                DRs = Nothing
            End If
        End If
        ' A RowIndex past the end is pulled back to the end: with LastRowIndex 10 and a request
        ' for 15, the new rows start at 11. Nothing was shifted in that case.
        If RowIndex > LastRowIndex Then
            RowIndex = LastRowIndex + 1
        End If
        ' With rCount 0, the array is empty and no rows are added.
        ReDim DRs(rCount - 1)
        For i = 1 To rCount
            DRs(i - 1) = _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", RowIndex, 0, "", ""))
            RowIndex += 1
        Next
        _Data.AcceptChanges()
        Return DRs
    End Function
    ''' <summary>
    ''' Deletes the rows RowIndex to RowIndex + rCount - 1, then shifts later rows down by rCount to
    ''' close the gap.
    ''' </summary>
    Public Overrides Sub RowRemove(RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        Dim DRs() As DataRow = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & RowIndex + rCount - 1 & ")")
        Dim i As Integer
        If DRs IsNot Nothing Then
            For i = 0 To DRs.Length - 1
                DRs(i).Delete()
            Next
        End If
        ' Walking forward in primary-key order avoids collisions. After deleting 4 and 5 with rows
        ' 6 and 7 left, 6 becomes 4 and then 7 becomes 5. Deleted rows no longer hold their keys.
        DRs = _Data.Select("RowIndex>" & RowIndex + rCount - 1)
        If DRs IsNot Nothing Then
            For i = 0 To DRs.Length - 1
                With DRs(i)
                    .Item("RowIndex") -= rCount
                End With
            Next
            DRs = Nothing
        End If
        ' AcceptChanges permanently removes the deleted rows from the table.
        _Data.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Tìm ngược từ dòng hiện tại ->1, để lấy dòng vật liệu liền trước
    ''' </summary>
    ''' <param name="RowIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overrides Function PrevVLRow(RowIndex As Integer) As DataRow
        If _Data Is Nothing Then Return Nothing
        ' Sorting descending makes the first match the nearest row at or above RowIndex whose Nhom
        ' is 'VT', counting the row itself. Nothing is returned when no such row exists.
        Dim DRs() As DataRow = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='VT')", "RowIndex DESC")
        If DRs Is Nothing Then Return Nothing
        If DRs.Length = 0 Then Return Nothing
        Return DRs(0)
    End Function

#End Region




End Class
End Namespace
