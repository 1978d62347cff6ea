' Implements the row commands of this freight-cost sheet: hiding and showing rows, copying a route
' from one material to others, and keeping the RowIndex-keyed DataTable consistent. Every row
' lives in _Data, and its RowIndex column is both the grid position and the primary key, so RowAdd
' and RowRemove renumber the rows after the insert or delete point. The copy-route commands group
' rows by the key MSVT, TenVT and DVTinh joined with sp_iDataRow. They resize each target group to
' the size of the source group, copy the route columns across, then run CalcAll and record an undo
' snapshot taken before and after the change.
Imports MiraLio
Imports MiraLio.Format
Imports MiraLio.Converts
Imports MiraLio.WelroVan
Imports MiraLio.EtaUnReDo
Imports MiraLio.EtaMath
Imports BrameNix
Imports BrameNix.Converts

Imports RenreDex.EtaMDB
Imports FenveVia.Compression
Namespace CuocOto
Partial Public Class cCuocOto_CaoBangThem
    Inherits cCuocOtoSheet
    Implements Interfaces.iSoltaVex

    ''' <summary>
    ''' Hides every row from the top to the bottom of the current selection, then rebuilds the
    ''' scroll map and redraws so the hidden rows drop out of the visible layout.
    ''' </summary>
    Private Sub mnu_AnDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If RangeSelected Is Nothing Then Exit Sub

            Call ShowHideRows(RangeSelected.RowIndex, RangeSelected.RowIndex + RangeSelected.RowCount - 1, True)
            Call RefreshScrollMap()
            Call Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.mnu_AnDong_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Shows rows again, widening the range first so rows hidden at the top of the sheet are not
    ''' left out.
    ''' </summary>
    Private Sub mnu_HienDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try


            Dim sR, eR As Integer
            ' When every row above the selection is hidden (Height below 0), the selection is
            ' stretched up to row 0. For example, with a selection of rows 3..5 and rows 0..2 all
            ' hidden, RowCount grows by 3 and RowIndex becomes 0, giving rows 0..5.
            If RangeSelected.RowIndex > 0 Then
                Dim sDRs As DataRow() = _Data.Select("(RowIndex<" & RangeSelected.RowIndex & ")AND(Height>=0)")

                If sDRs Is Nothing Then
                    RangeSelected.RowCount += RangeSelected.RowIndex
                    RangeSelected.RowIndex = 0

                Else
                    If sDRs.Length = 0 Then
                        RangeSelected.RowCount += RangeSelected.RowIndex
                        RangeSelected.RowIndex = 0

                    End If
                End If
            End If

            sR = RangeSelected.RowIndex
            eR = RangeSelected.BottomRowIndex

            ' When the bottom index is below 8, the end of the range becomes LastRowIndex, so in
            ' the example above rows 0 through the last row are all shown.
            If eR < 8 Then
                eR = LastRowIndex
            End If

            Call ShowHideRows(sR, eR, False)
            Call RefreshScrollMap()

            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.mnu_HienDong_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the rows of one target material match the source rows one for one, then copies the
    ''' route columns (NguonMua, PhuongTien, HSPhuongTien, LoaiDuong, CuLy, CuocKhac) by position in
    ''' RowIndex order.
    ''' </summary>
    Private Sub GanCungDuong(ByVal NguonDRs() As DataRow, ByVal VTDRs() As DataRow)
        Try
            If VTDRs Is Nothing Then Exit Sub
            ' A target made of a single hidden row (Height below 0) is left unchanged.
            If VTDRs.Length = 1 AndAlso ToInt(VTDRs(0)("Height"), 0) < 0 Then Exit Sub

            ' Positive means the target has extra rows and negative means it is short. With 5
            ' target rows starting at index 10 and 2 source rows, SoDong is 3 and RowRemove(11, 3)
            ' deletes rows 11..13, keeping the first target row.
            Dim SoDong As Integer = VTDRs.Length - NguonDRs.Length
            If SoDong > 0 Then
                Call RowRemove(CInt(VTDRs(0)("RowIndex")) + 1, SoDong)
                Me.RangeSelected.RowCount = 1

                Call RefreshScrollMap()
            ElseIf SoDong < 0 Then
                ' With 1 target row and 3 source rows, SoDong is -2, so ThemDongCuoc is called
                ' twice at the first target row.
                For i As Integer = 1 To -SoDong
                    Call ThemDongCuoc(VTDRs(0)("RowIndex"), False)
                Next
            End If
            ' Row indexes have moved after the insert or delete, so the target rows are looked up
            ' again by their three key columns and sorted by RowIndex to line them up with the
            ' source order.
            VTDRs = Me._Data.Select("(MSVT='" & ToStr(VTDRs(0)("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" & ToStr(VTDRs(0)("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & ToStr(VTDRs(0)("DVTinh"), "").Replace("'", "''") & "')", "RowIndex")

            If VTDRs Is Nothing Then Exit Sub
            ' Values are copied only when the counts now match. Otherwise the rows keep their
            ' resized layout but get no route values.
            If VTDRs.Length = NguonDRs.Length Then
                For i As Integer = 0 To NguonDRs.Length - 1
                    VTDRs(i)("NguonMua") = NguonDRs(i)("NguonMua")
                    VTDRs(i)("PhuongTien") = NguonDRs(i)("PhuongTien")
                    VTDRs(i)("HSPhuongTien") = NguonDRs(i)("HSPhuongTien")

                    VTDRs(i)("LoaiDuong") = NguonDRs(i)("LoaiDuong")
                    VTDRs(i)("CuLy") = NguonDRs(i)("CuLy")
                    VTDRs(i)("CuocKhac") = NguonDRs(i)("CuocKhac")
                Next
            End If
            Me._Data.AcceptChanges()
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.GanCungDuong", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the route of the material picked in the submenu onto every material in the selected
    ''' rows, as a single undoable step.
    ''' </summary>
    Private Sub mnu_CopyCungDuong_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
        Try

            CMS_Main.Close()

            If RangeSelected Is Nothing Then Exit Sub

            ' The item Tag holds the key "MSVT, TenVT, DVTinh" joined with sp_iDataRow, built by
            ' mnu_CopyCungDuong_DropDownOpening. Anything that does not split into exactly three
            ' parts is ignored.
            Dim sKey As String = ToStr(e.ClickedItem.Tag, "")
            If sKey = "" Then Exit Sub

            Dim sDat() As String = Split(sKey, sp_iDataRow)
            If sDat.Length <> 3 Then Exit Sub

            If Me._Data Is Nothing Then Exit Sub

            Dim NguonDRs() As DataRow = Me._Data.Select("(MSVT='" & sDat(0).Replace("'", "''") & "')AND(TenVT='" & sDat(1).Replace("'", "''") & "')AND(DVTinh='" & sDat(2).Replace("'", "''") & "')", "RowIndex")

            If NguonDRs Is Nothing Then Exit Sub
            If NguonDRs.Length = 0 Then Exit Sub

            'lay nhung dong can copy cung duong
            Dim VTDRs() As DataRow = _Data.Select("(STT<>'')AND(RowIndex>=" & RangeSelected.RowIndex & ")AND(RowIndex<=" & RangeSelected.BottomRowIndex & ")", "RowIndex")
            ' Distinct material keys found in the selected rows that have a non-empty STT. MSVT is
            ' trimmed and upper-cased here, while TenVT and DVTinh are kept as read.
            Dim VTCol As New Hashtable              'Cac vat tu currently
            If Not VTDRs Is Nothing Then
                For i As Integer = 0 To VTDRs.Length - 1
                    Dim VTDR As DataRow = VTDRs(i)

                    sKey = ToStr(GetCellValue(VTDRs(i), ColIndex_MSVT, "", False), "").Trim.ToUpper
                    sKey &= sp_iDataRow & ToStr(GetCellValue(VTDRs(i), ColIndex_TenVT, "", False), "")
                    sKey &= sp_iDataRow & ToStr(GetCellValue(VTDRs(i), ColIndex_DVTinh, "", False), "")

                    If Not VTCol.ContainsKey(sKey) Then
                        VTCol.Add(sKey, "")
                    End If
                Next
            End If

            Dim ut As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            ' The table is cloned before any change, so the undo item can restore the state from
            ' before the copy.
            ut = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)

            ' Each material is handled in its own pass, and its rows are looked up again each time
            ' because an earlier GanCungDuong call may have renumbered rows.
            For Each sK As String In VTCol.Keys
                sDat = Split(sK, sp_iDataRow)
                If sDat.Length <> 3 Then Continue For

                VTDRs = Me._Data.Select("(MSVT='" & sDat(0).Replace("'", "''") & "')AND(TenVT='" & sDat(1).Replace("'", "''") & "')AND(DVTinh='" & sDat(2).Replace("'", "''") & "')", "RowIndex")
                GanCungDuong(NguonDRs, VTDRs)
            Next

            CalcAll()
            _Data.AcceptChanges()
            Me.Draw()

            ' The undo entry pairs the earlier snapshot with a clone taken after CalcAll, so undo
            ' and redo cover the whole multi-material change.
            _UnRedo.Store(ut, EtaDataTable.mDataTable.Clone(Me._Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "cCuocOto_CaoBang.mnu_CopyCungDuong_DropDownItemClicked", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Copies route data for the selected materials from another item (hang muc) given by iHMIndex.
    ''' It returns True on success, and False for an invalid index, for the current item's own
    ''' index, or when a lookup fails.
    ''' </summary>
    Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean
        Try
            If iHMIndex < 0 Then Return False
            If iHMIndex = AppMain.HMIndex Then Return False
            If iHMIndex > AppMain.MyCT.HangMucs.Count - 1 Then Return False

            If Me.RangeSelected Is Nothing Then Return False

            Dim sDat() As String
            Dim sKey As String
            Dim VT_MSVT, VT_TenVT, VT_DVTinh As String

            'Lay cac vat tu hien tai
            Dim VTCol As New List(Of String)
            ' Collects the distinct keys of the materials in the selected rows, with MSVT trimmed
            ' and upper-cased and the other two parts trimmed.
            Dim r1 As Integer = Me.RangeSelected.RowIndex
            Dim r2 As Integer = Me.RangeSelected.BottomRowIndex
            Dim dr As DataRow
            For r As Integer = r1 To r2
                dr = Me.DataRow(r)
                If dr Is Nothing Then Continue For

                VT_MSVT = ToStr((New Range(1, 1, ToStr(dr("MSVT"), "")).Value), "").Trim.ToUpper
                VT_TenVT = ToStr((New Range(1, 1, ToStr(dr("TenVT"), "")).Value), "").Trim
                VT_DVTinh = ToStr((New Range(1, 1, ToStr(dr("DVTinh"), "")).Value), "").Trim

                If Not VTCol.Contains(VT_MSVT & sp_iDataRow & VT_TenVT & sp_iDataRow & VT_DVTinh) Then
                    VTCol.Add(VT_MSVT & sp_iDataRow & VT_TenVT & sp_iDataRow & VT_DVTinh)
                End If
            Next

            Dim ut As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            ' Snapshot taken before the change, for undo. Any Return False inside the loop below
            ' exits before CalcAll and _UnRedo.Store run, while the materials already processed
            ' stay changed.
            ut = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)

            For Each sK As String In VTCol
                sDat = Split(sK, sp_iDataRow)
                VT_MSVT = sDat(0)
                VT_TenVT = sDat(1)
                VT_DVTinh = sDat(2)

                If Me._Data.Select("(MSVT='" & VT_MSVT.Replace("'", "''") & "')AND(TenVT='" & VT_TenVT.Replace("'", "''") & "')AND(DVTinh='" & VT_DVTinh.Replace("'", "''") & "')", "RowIndex") Is Nothing Then Return False

                Dim NguonDT As DataTable = Nothing
                If AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False) Is Nothing Then Return False
                ' The other item's grid is stored as compressed text under the "Data" key. It is
                ' decompressed and turned back into a DataTable on each pass of the loop.
                NguonDT = MDBFunctions.Str2DataTable(DeCompressString(AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False).Item("Data", "", True), ""))
                If NguonDT Is Nothing Then Return False

                ' Source rows are the rows in the other item's table with the same three key
                ' values, in RowIndex order. If a material is missing there, the whole command
                ' stops with False.
                Dim NguonDRs() As DataRow = NguonDT.Select("(MSVT='" & VT_MSVT.Replace("'", "''") & "')AND(TenVT='" & VT_TenVT.Replace("'", "''") & "')AND(DVTinh='" & VT_DVTinh.Replace("'", "''") & "')", "RowIndex")
                If NguonDRs Is Nothing Then Return False
                If NguonDRs.Length = 0 Then Return False

                'Lay cac dong vat tu hien tai
                Dim VTDRs() As DataRow = Me._Data.Select("(STT<>'')AND(MSVT='" & VT_MSVT.Replace("'", "''") & "')AND(TenVT='" & VT_TenVT.Replace("'", "''") & "')AND(DVTinh='" & VT_DVTinh.Replace("'", "''") & "')", "RowIndex")
                ' Distinct keys of this material's current rows that have a non-empty STT. Each
                ' key is passed to GanCungDuong with the same source rows.
                Dim VTCol2 As New Hashtable              'Cac vat tu currently
                If Not VTDRs Is Nothing Then
                    For i As Integer = 0 To VTDRs.Length - 1
                        Dim VTDR As DataRow = VTDRs(i)
                        sKey = ToStr(GetCellValue(VTDRs(i), ColIndex_MSVT, "", False), "").Trim.ToUpper
                        sKey &= sp_iDataRow & ToStr(GetCellValue(VTDRs(i), ColIndex_TenVT, "", False), "")
                        sKey &= sp_iDataRow & ToStr(GetCellValue(VTDRs(i), ColIndex_DVTinh, "", False), "")

                        If Not VTCol2.ContainsKey(sKey) Then
                            VTCol2.Add(sKey, "")
                        End If
                    Next
                End If

                'Gan cung duong
                For Each j As String In VTCol2.Keys
                    sDat = Split(j, sp_iDataRow)
                    If sDat.Length <> 3 Then Continue For

                    VTDRs = Me._Data.Select("(MSVT='" & sDat(0).Replace("'", "''") & "')AND(TenVT='" & sDat(1).Replace("'", "''") & "')AND(DVTinh='" & sDat(2).Replace("'", "''") & "')", "RowIndex")
                    GanCungDuong(NguonDRs, VTDRs)
                Next
            Next

            ' The recalculation runs once, after all materials are updated, and comes before
            ' AcceptChanges and the after-snapshot so the stored state includes the computed
            ' totals.
            CalcAll()
            Me._Data.AcceptChanges()

            Me.Draw()
            Me._UnRedo.Store(ut, EtaDataTable.mDataTable.Clone(Me._Data, ""))

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac", "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the submenu each time it opens. It lists every other known material, sorted by key,
    ''' with TenVT as the item text and the full key as the Tag.
    ''' </summary>
    Private Sub mnu_CopyCungDuong_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
        Try
            mnu_CopyCungDuong.DropDownItems.Clear()
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub

            Dim dr As DataRow = Me.DataRow(RangeSelected.RowIndex)
            If dr Is Nothing Then Exit Sub

            Dim VT_MSVT As String = ToStr(dr("MSVT"), "").Trim.ToUpper
            Dim VT_TenVT As String = ToStr(dr("TenVT"), "").Trim
            Dim VT_DVTinh As String = ToStr(dr("DVTinh"), "").Trim

            Dim DSVLs As Hashtable = Me.DSVLs()
            If DSVLs Is Nothing Then Exit Sub
            ' With one material or none there is nothing to copy from, so the submenu stays empty.
            If DSVLs.Count <= 1 Then Exit Sub

            Dim DSKeys(DSVLs.Count - 1) As String
            DSVLs.Keys.CopyTo(DSKeys, 0)
            Array.Sort(DSKeys)

            Dim itxt As ToolStripItemCollection = mnu_CopyCungDuong.DropDownItems
            Dim s() As String
            For Each DSVLKey As String In DSKeys
                ' The material of the row at the top of the selection is left out, so a material
                ' cannot be copied onto itself.
                If DSVLKey <> VT_MSVT & sp_iDataRow & VT_TenVT & sp_iDataRow & VT_DVTinh Then
                    s = Split(DSVLKey, sp_iDataRow)
                    If s.Length <> 3 Then Continue For
                    itxt.Add(s(1)).Tag = DSVLKey
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces _Data with an empty table. The column order here must match the order of the values
    ''' in NewRowArr, because Rows.Add fills columns by position.
    ''' </summary>
    Friend Overrides Sub DataClear()
        _Data = New DataTable
        With _Data.Columns
            .Add("State", Type.GetType("System.String"))

            .Add("STT", Type.GetType("System.String"))
            .Add("MSVT", Type.GetType("System.String"))
            .Add("TenVT", Type.GetType("System.String"))
            .Add("DVTinh", Type.GetType("System.String"))
            .Add("KLDonVi", Type.GetType("System.String"))
            .Add("NguonMua", Type.GetType("System.String"))
            .Add("GiaTB", Type.GetType("System.String"))
            .Add("BacHang", Type.GetType("System.String"))
            .Add("HSBacHang", Type.GetType("System.String"))
            .Add("PhuongTien", Type.GetType("System.String"))
            .Add("HSPhuongTien", Type.GetType("System.String"))
            .Add("LoaiDuong", Type.GetType("System.String"))
            .Add("CuLy", Type.GetType("System.String"))
            .Add("TongCuLy", Type.GetType("System.String"))
            .Add("CuocCoBan", Type.GetType("System.String"))
            .Add("CuocThem", Type.GetType("System.String"))
            .Add("ThanhTienVC", Type.GetType("System.String"))
            .Add("DMBocDo", Type.GetType("System.String"))
            .Add("ThanhTienBocDo", Type.GetType("System.String"))
            .Add("DMHaoHut", Type.GetType("System.String"))
            .Add("ThanhTienHaoHut", Type.GetType("System.String"))
            .Add("CuocKhac", Type.GetType("System.String"))
            .Add("TongCuoc", Type.GetType("System.String"))
            .Add("Nhom", Type.GetType("System.String"))
            .Add("RowStyle", Type.GetType("System.String"))
            .Add("RowIndex", Type.GetType("System.Int32"))
            .Add("Height", Type.GetType("System.Int32"))

            .Add("LastTime", Type.GetType("System.String"))
            .Add("MoreInfo", Type.GetType("System.String"))
        End With



        ' RowIndex is the primary key, so two rows can never share a grid position. RowAdd and
        ' RowRemove renumber rows with this rule in mind.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub
    ''' <summary>
    ''' Returns the 30 column values in the same order as DataClear. iRowIndex and iHeight are
    ''' passed as text and converted by the DataTable to their Int32 columns.
    ''' </summary>
    Friend Overloads Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iKLDonVi As String, ByVal iNguonMua As String, ByVal iGiaTB As String, ByVal iBacHang As String, _
                               ByVal iHSBacHang As String, ByVal iPhuongTien As String, ByVal iHSPhuongTien As String, ByVal iLoaiDuong As String, _
                               ByVal iCuLy As String, ByVal iTongCuLy As String, ByVal iCuocCoBan As String, ByVal iCuocThem As String, ByVal iThanhTienVC As String, _
                               ByVal iDMBocDo As String, ByVal iThanhTienBocDo As String, ByVal iDMHaoHut As String, ByVal iThanhTienHaoHut As String, _
                               ByVal iCuocKhac As String, ByVal iTongCuoc As String, ByVal iNhom As String, ByVal iRowStyle As String, ByVal iRowIndex As String, ByVal iHeight As String, ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()

        Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh, iKLDonVi, iNguonMua, iGiaTB, iBacHang, _
                             iHSBacHang, iPhuongTien, iHSPhuongTien, iLoaiDuong, _
                             iCuLy, iTongCuLy, iCuocCoBan, iCuocThem, iThanhTienVC, _
                             iDMBocDo, iThanhTienBocDo, iDMHaoHut, iThanhTienHaoHut, _
                             iCuocKhac, iTongCuoc, iNhom, iRowStyle, iRowIndex, iHeight, iLastTime, iMoreInfo}
    End Function
    ''' <summary>
    ''' Appends one blank row below the current last row, with height 0, and returns its index.
    ''' </summary>
    Public Overrides Function RowAdd() As Integer
        Dim rIndex As Integer = LastRowIndex + 1

        _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", _
                                             "", "", "", "", "", "", "", "", "", _
                                             "", "", "", "", "", "", "", "", rIndex, 0, "", ""))
        _Data.AcceptChanges()
        Return rIndex
    End Function
    ''' <summary>
    ''' Inserts rCount blank rows at RowIndex and returns them. Rows at or after that index are
    ''' first moved down by rCount. For example, with rows 0..4, an insert at 2 with rCount 2 moves
    ''' rows 2..4 to 4..6, and the new rows take 2 and 3.
    ''' </summary>
    Public Overrides Function RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1) As DataRow()
        Dim nDRs(), drC() As DataRow

        nDRs = Nothing

        If _Data.Rows.Count > 0 Then
            drC = _Data.Select("RowIndex>=" & RowIndex)
            If Not drC Is Nothing Then
                Dim drD As DataRow
                ' The loop runs from the last element down. With rows in ascending RowIndex order,
                ' each row moves into an index that is already free, so the primary key never sees
                ' a duplicate.
                For i As Integer = drC.Length - 1 To 0 Step -1
                    drD = drC(i)
                    drD("RowIndex") += rCount
                Next
                drC = Nothing
            End If
        End If

        ' An index past the end is clamped so the new rows follow straight after the last row. For
        ' example, an insert at 9 into rows 0..4 adds rows at 5 onward.
        If RowIndex > LastRowIndex Then
            RowIndex = LastRowIndex + 1
        End If

        ReDim nDRs(rCount - 1)
        For i As Integer = 1 To rCount
            nDRs(i - 1) = _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", _
                                             "", "", "", "", "", "", "", "", "", _
                                             "", "", "", "", "", "", "", "", RowIndex, 0, "", ""))
            RowIndex += 1
        Next

        _Data.AcceptChanges()

        Return nDRs
    End Function

    ''' <summary>
    ''' Deletes rCount rows starting at RowIndex, then closes the gap. For example, with rows 0..6,
    ''' removing 2 rows at 3 deletes rows 3 and 4, and rows 5 and 6 become 3 and 4.
    ''' </summary>
    Public Overrides Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        Dim drD() As DataRow, drR As DataRow

        drD = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & RowIndex + rCount - 1 & ")")

        If Not drD Is Nothing Then
            Dim i As Integer
            For i = 0 To drD.Length - 1
                drD(i).Delete()
            Next
        End If

        ' Rows past the deleted block are moved up by rCount, so the row indexes stay continuous.
        ' AcceptChanges then commits the deletes and the renumbering together.
        drD = _Data.Select("RowIndex>" & RowIndex + rCount - 1)
        If Not drD Is Nothing Then
            For i As Integer = 0 To drD.Length - 1
                drR = drD(i)
                drR("RowIndex") -= rCount
            Next
            drD = Nothing
        End If

        _Data.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Returns the nearest row at or above RowIndex whose Nhom is 'VT', or Nothing when no such row
    ''' exists. The rows are sorted by RowIndex descending so the first match is the closest one.
    ''' </summary>
    Friend Overrides Function PrevVLRow(ByVal RowIndex As Integer) As DataRow
        If _Data Is Nothing Then Return Nothing

        Dim drs() As DataRow = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='VT')", "RowIndex DESC")
        If drs Is Nothing Then Return Nothing
        If drs.Length = 0 Then Return Nothing
        Return drs(0)
    End Function

End Class
End Namespace
