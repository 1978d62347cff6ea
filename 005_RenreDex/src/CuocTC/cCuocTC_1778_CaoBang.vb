' Maintains a freight-cost grid held in the DataTable _Data, where each material is identified by
' its MSVT, TenVT and DVTinh values joined with sp_iDataRow. DataClear defines the table schema;
' NewRowArr, RowAdd, RowRemove, FillDataRow and FillDataRow_CuocLines build and reorder its rows,
' and all of them keep RowIndex unique because it is the primary key. The copy routines take one
' material's rows from this sheet or from another HangMuc, and GanCungDuong applies them to every
' material in the selected range. The interpolation menu handlers switch PPNoiSuy between its two
' modes. Every edit that changes data ends with CalcAll, AcceptChanges and Draw, and the copy
' edits also store before and after clones with _UnRedo.
Imports System.Data
Imports BrameNix
Imports MiraLio
Imports MiraLio.CustomControl
Imports MiraLio.Interfaces
Imports MiraLio.Converts
Imports MiraLio.EtaConst
Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition
Imports BrameNix.ConstClass
Imports BrameNix.mEnums
Imports System.Windows.Forms
Imports BrameNix.Converts

Namespace CuocTC
    Partial Public Class cCuocTC_1778
        Inherits cCuocTCSheet
        Implements iSoltaVex

        ''' <summary>
        ''' Copies route rows from the HangMuc at iHMIndex onto every distinct material in the
        ''' selected range, and returns True only when that work completes. It rejects a negative
        ''' index, the current HangMuc (AppMain.HMIndex), an index past the last HangMuc, and a
        ''' missing selection.
        ''' </summary>
        Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean
            Try
                If iHMIndex < 0 Then Return False
                If iHMIndex = AppMain.HMIndex Then Return False
                If iHMIndex > AppMain.MyCT.HangMucs.Count - 1 Then Return False
                If RangeSelected Is Nothing Then Return False

                Dim tMSVT As String
                Dim tTenVT As String
                Dim tDVTinh As String
                Dim tCurrVL As DataRow
                Dim tSelect As DataRow()
                tCurrVL = Me.DataRow(RangeSelected.RowIndex)
                If tCurrVL Is Nothing Then Return False


                ' The material's spec is read from the row at the top of the selection, with MSVT
                ' trimmed and uppercased and the other two fields trimmed, so the comparison is
                ' the same one the dropdown handler uses.
                tMSVT = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(tCurrVL.Item("MSVT"), "")).Value, "").Trim.ToUpper
                tTenVT = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(tCurrVL.Item("TenVT"), "")).Value, "").Trim
                tDVTinh = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(tCurrVL.Item("DVTinh"), "")).Value, "").Trim

                ' Single quotes are doubled so that a value such as O'Neil stays valid inside the
                ' Select filter literal.
                tSelect = _Data.Select("(MSVT='" & Replace(tMSVT, "'", "''") & "')AND(TenVT='" & Replace(tTenVT, "'", "''") & "')AND(DVTinh='" & Replace(tDVTinh, "'", "''") & "')", "RowIndex")
                If tSelect Is Nothing Then Return False

                Dim tData As DataTable = Nothing
                If AppMain.MyCT.HangMucs.Item(iHMIndex).GridData_CuocTC(False) Is Nothing Then Return False
                ' The other HangMuc keeps its grid as a compressed string under "Data". It is
                ' decompressed and rebuilt into a DataTable before it can be queried.
                tData = EtaMDB.MDBFunctions.Str2DataTable(FenveVia.Compression.CompressFuns.DeCompressString(AppMain.MyCT.HangMucs.Item(iHMIndex).GridData_CuocTC(False).Item("Data", "", True), ""))
                If tData Is Nothing Then Return False

                ' These source rows from the other HangMuc must exist for the material in the
                ' current row, otherwise nothing is copied and the method returns False.
                Dim tRows As DataRow() = tData.Select("(MSVT='" & Replace(tMSVT, "'", "''") & "')AND(TenVT='" & Replace(tTenVT, "'", "''") & "')AND(DVTinh='" & Replace(tDVTinh, "'", "''") & "')", "RowIndex")
                If tRows Is Nothing Then Return False
                If tRows.Length = 0 Then Return False

                Dim tSpec As String
                ' Only rows with a non-empty STT inside the selection are gathered, so there is
                ' one material head row for each material.
                Dim tSelectRows As DataRow() = _Data.Select("(STT<>'')AND(RowIndex>=" & Me.RangeSelected.RowIndex & ")AND(RowIndex<=" & Me.RangeSelected.BottomRowIndex & ")", "RowIndex")
                Dim tSelectSpecs As New Hashtable
                If tSelectRows IsNot Nothing Then
                    For I As Integer = 0 To tSelectRows.Length - 1
                        Dim tRowData As DataRow = tSelectRows(I)
                        tSpec = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(tSelectRows(I), ColIndex_MSVT, "", False), "").Trim.ToUpper
                        tSpec &= sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(tSelectRows(I), ColIndex_TenVT, "", False), "")
                        tSpec &= sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(tSelectRows(I), ColIndex_DVTinh, "", False), "")
                        ' The Hashtable removes duplicates, so a material whose spec appears more
                        ' than once in the selection is processed only once.
                        If tSelectSpecs.ContainsKey(tSpec) = False Then tSelectSpecs.Add(tSpec, "")
                    Next
                End If

                Dim tMapData() As String
                ' The table is snapshotted before any change, and that clone becomes the undo
                ' state paired with the after-clone stored at the end.
                Dim tUnReDoItem As New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)
                For Each key As String In tSelectSpecs.Keys
                    tSpec = key
                    tMapData = Split(tSpec, sp_iDataRow)
                    ' A key that does not split into exactly three parts is skipped, because
                    ' sp_iDataRow occurring inside a value would break the mapping.
                    If tMapData.Length = 3 Then
                        tSelect = _Data.Select("(MSVT='" & Replace(tMapData(0), "'", "''") & "')AND(TenVT='" & Replace(tMapData(1), "'", "''") & "')AND(DVTinh='" & Replace(tMapData(2), "'", "''") & "')", "RowIndex")
                        GanCungDuong(tRows, tSelect)
                    End If
                Next

                ' The sheet is recalculated before AcceptChanges and Draw so that the stored
                ' after-state and the screen both show the new totals.
                CalcAll()
                Me._Data.AcceptChanges()
                Dim WG As Graphics = Nothing
                Me.Draw(WG)
                _UnRedo.Store(tUnReDoItem, EtaDataTable.mDataTable.Clone(Me._Data, ""))
                tData = Nothing
                tRows = Nothing
                tSelectRows = Nothing
                Return True
            Catch ex As Exception
                ' Any exception is reported and turned into False, so a partly applied copy is not
                ' undone here.
                mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac", "", Nothing)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Applies the routes of a material chosen in this same sheet to each distinct material in
        ''' the selected range. The clicked item's Tag carries the source spec that the dropdown
        ''' built.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
            Try
                If RangeSelected Is Nothing Then Exit Sub
                Dim tSpecs As String = BrameNix.Converts.ToStr(e.ClickedItem.Tag, "")
                If tSpecs = "" Then Exit Sub
                Dim P() As String = Split(tSpecs, sp_iDataRow)
                If P.Length <> 3 Then Exit Sub
                If _Data Is Nothing Then Exit Sub
                ' sRows are the source material's rows in this sheet. An empty result ends the
                ' handler before any snapshot is taken.
                Dim sRows As DataRow() = _Data.Select("(MSVT='" & Replace(P(0), "'", "''") & "')AND(TenVT='" & Replace(P(1), "'", "''") & "')AND(DVTinh='" & Replace(P(2), "'", "''") & "')", "RowIndex")
                If sRows Is Nothing Then Exit Sub
                If sRows.Length = 0 Then Exit Sub

                Dim tDr As DataRow = Me.DataRow(RangeSelected.RowIndex)
                If tDr Is Nothing Then Exit Sub
                If _Data.Select("(MSVT='" & Replace(tDr.Item("MSVT") & "", "'", "''") & "')AND(TenVT='" & Replace(tDr.Item("TenVT") & "", "'", "''") & "')AND(DVTinh='" & Replace(tDr.Item("DVTinh") & "", "'", "''") & "')", "RowIndex") Is Nothing Then Exit Sub
                ' This gathers the targets the same way CopyCungDuongTuHMKhac does: one key per
                ' distinct spec among selected rows with a non-empty STT.
                Dim tSelectRows As DataRow() = _Data.Select("(STT<>'')AND(RowIndex>=" & Me.RangeSelected.RowIndex & ")AND(RowIndex<=" & Me.RangeSelected.BottomRowIndex & ")", "RowIndex")
                Dim tSelectSpecs As New Hashtable
                If tSelectRows IsNot Nothing Then
                    For I As Integer = 0 To tSelectRows.Length - 1
                        Dim tSpec As String
                        Dim tRowData As DataRow = tSelectRows(I)
                        tSpec = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(tSelectRows(I), ColIndex_MSVT, "", False), "").Trim.ToUpper
                        tSpec &= sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(tSelectRows(I), ColIndex_TenVT, "", False), "")
                        tSpec &= sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(tSelectRows(I), ColIndex_DVTinh, "", False), "")
                        If tSelectSpecs.ContainsKey(tSpec) = False Then tSelectSpecs.Add(tSpec, "")
                    Next
                End If

                Dim tMapData() As String
                ' Undo is recorded as a pair of whole-table clones, one before and one after, so a
                ' single undo reverts every material changed by this click.
                Dim tUnReDoItem As New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)
                For Each key As String In tSelectSpecs.Keys
                    tSpecs = key
                    tMapData = Split(tSpecs, sp_iDataRow)
                    If tMapData.Length = 3 Then
                        tSelectRows = _Data.Select("(MSVT='" & Replace(tMapData(0), "'", "''") & "')AND(TenVT='" & Replace(tMapData(1), "'", "''") & "')AND(DVTinh='" & Replace(tMapData(2), "'", "''") & "')", "RowIndex")
                        GanCungDuong(sRows, tSelectRows)
                    End If
                Next

                CalcAll()
                Me._Data.AcceptChanges()
                Dim WG As Graphics = Nothing
                Me.Draw(WG)
                _UnRedo.Store(tUnReDoItem, EtaDataTable.mDataTable.Clone(Me._Data, ""))
            Catch ex As Exception
                mEEr.Report(ex, "cCuoc89.mnu_CopyCungDuong_DropDownItemClicked", "", Nothing)
            End Try
        End Sub
        ''' <summary>
        ''' Rebuilds the dropdown each time it opens. It is cleared first so that an early exit
        ''' leaves an empty menu instead of stale entries.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
            Try
                mnu_CopyCungDuong.DropDownItems.Clear()

                If RangeSelected Is Nothing Then Exit Sub
                If RangeSelected.RowIndex < 0 Then Exit Sub

                Dim tRow As DataRow = Me.DataRow(RangeSelected.RowIndex)
                If tRow Is Nothing Then Exit Sub

                ' These are trimmed and MSVT is uppercased, so the current material's own key can
                ' be found and left out of the list.
                Dim tMSVT As String = BrameNix.Converts.ToStr(tRow.Item("MSVT"), "").Trim.ToUpper
                Dim tTenVT As String = BrameNix.Converts.ToStr(tRow.Item("TenVT"), "").Trim
                Dim tDVTinh As String = BrameNix.Converts.ToStr(tRow.Item("DVTinh"), "").Trim

                Dim DSVL As Hashtable = DSVLs()
                If DSVL Is Nothing Then Exit Sub
                ' With one material or none, there is nothing else to copy from, so the menu stays
                ' empty.
                If DSVL.Count <= 1 Then Exit Sub
                Dim tListCol(DSVL.Count - 1) As String
                DSVL.Keys.CopyTo(tListCol, 0)
                ' Keys are sorted with Array.Sort, so entries appear in the order of the spec
                ' string, which starts with MSVT.
                Array.Sort(tListCol)

                Dim tMapData() As String
                With mnu_CopyCungDuong.DropDownItems
                    'should be ordered
                    For I As Integer = 0 To tListCol.Length - 1
                        If tListCol(I) <> tMSVT & sp_iDataRow & tTenVT & sp_iDataRow & tDVTinh Then
                            tMapData = Split(tListCol(I), sp_iDataRow)
                            If tMapData.Length = 3 Then
                                ' Each item shows TenVT as its text and keeps the full three-part
                                ' key in Tag for DropDownItemClicked to split again.
                                .Add(tMapData(1)).Tag = tListCol(I)
                            End If
                        End If

                    Next
                End With
            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Sets the interpolation mode from the menu check state, TuyenTinh when checked and
        ''' Can_Duoi otherwise, and recalculates. This handler also saves the mode name in Infos
        ''' under "PPNoiSuy".
        ''' </summary>
        Private Sub mnu_NoiSuyGiaCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.Click
            Try
                ' Both flags must be set so that clicks during loading or startup do not trigger a
                ' recalculation.
                If MeLoadOK = False Then Exit Sub
                If AppMain.StartUpOK = False Then Exit Sub
                CMS_Main.Close()
                If mnu_NoiSuyGiaCuoc.Checked = True Then
                    Me.PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                Else
                    Me.PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.Can_Duoi
                End If
                Infos.Item("PPNoiSuy", "", True) = Me.PPNoiSuy.ToString
                Me.CalcAll()
                Dim WG As Graphics = Nothing
                Me.Draw(WG)
            Catch ex As Exception
                mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_Click", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the same mode switch when the check state changes, but only while CMS_Main is
        ''' visible. A change made from code with the menu hidden therefore does not recalculate,
        ''' and this path does not write to Infos.
        ''' </summary>
        Private Sub mnu_NoiSuyGiaCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.CheckedChanged
            Try
                If MeLoadOK = False Then Exit Sub
                If AppMain.StartUpOK = False Then Exit Sub
                If CMS_Main.Visible = False Then Exit Sub
                CMS_Main.Close()
                If mnu_NoiSuyGiaCuoc.Checked = True Then
                    Me.PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                Else
                    Me.PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.Can_Duoi
                End If
                Me.CalcAll()
                Dim WG As Graphics = Nothing
                Me.Draw(WG)
            Catch ex As Exception
                mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_CheckedChanged", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds _Data as an empty table with the sheet's 24 columns. All are strings except
        ''' RowIndex and Height, which are Int32. NewRowArr and FillDataRow_CuocLines rely on this
        ''' column order.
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
                .Add("HSQuyDoiDonVi", System.Type.GetType("System.String"))
                .Add("DiaHinh", System.Type.GetType("System.String"))
                .Add("HSDiaHinh", System.Type.GetType("System.String"))
                .Add("HinhThucVC", System.Type.GetType("System.String"))
                .Add("DMBocXep", System.Type.GetType("System.String"))
                .Add("DM10mDau", System.Type.GetType("System.String"))
                .Add("DM10mTiep", System.Type.GetType("System.String"))
                .Add("CuLy", System.Type.GetType("System.String"))
                .Add("TongDM", System.Type.GetType("System.String"))
                .Add("ChiPhiKhac", System.Type.GetType("System.String"))
                .Add("TongCuoc", System.Type.GetType("System.String"))
                .Add("Nhom", System.Type.GetType("System.String"))
                .Add("RowStyle", System.Type.GetType("System.String"))
                .Add("RowIndex", System.Type.GetType("System.Int32"))
                .Add("Height", System.Type.GetType("System.Int32"))
                .Add("LastTime", System.Type.GetType("System.String"))
                .Add("MoreInfo", System.Type.GetType("System.String"))
            End With
            ' RowIndex is the primary key, so two rows can never share a RowIndex, and every
            ' insert or removal must shift the other indices without creating a duplicate.
            _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
        End Sub

        ''' <summary>
        ''' Same schema as the private overload, but it replaces the caller's variable through ByRef
        ''' so another table can be prepared with this layout.
        ''' </summary>
        Friend Sub DataClear(ByRef iData As DataTable)
            iData = New DataTable
            With iData.Columns
                .Add("State", System.Type.GetType("System.String"))
                .Add("STT", System.Type.GetType("System.String"))
                .Add("MSVT", System.Type.GetType("System.String"))
                .Add("TenVT", System.Type.GetType("System.String"))
                .Add("DVTinh", System.Type.GetType("System.String"))
                .Add("NhomHang", System.Type.GetType("System.String"))
                .Add("DVNhomHang", System.Type.GetType("System.String"))
                .Add("HSQuyDoiDonVi", System.Type.GetType("System.String"))
                .Add("DiaHinh", System.Type.GetType("System.String"))
                .Add("HSDiaHinh", System.Type.GetType("System.String"))
                .Add("HinhThucVC", System.Type.GetType("System.String"))
                .Add("DMBocXep", System.Type.GetType("System.String"))
                .Add("DM10mDau", System.Type.GetType("System.String"))
                .Add("DM10mTiep", System.Type.GetType("System.String"))
                .Add("CuLy", System.Type.GetType("System.String"))
                .Add("TongDM", System.Type.GetType("System.String"))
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
        ''' Packs the values in exactly the column order of DataClear, because Rows.Add maps an
        ''' object array by position. RowIndex and Height arrive as strings and are converted to
        ''' Int32 by the table.
        ''' </summary>
        Friend Function NewRowArr(ByVal iState As String, _
                                    ByVal iSTT As String, _
                                    ByVal iMSVT As String, _
                                    ByVal iTenVT As String, _
                                    ByVal iDVTinh As String, _
                                    ByVal iNhomHang As String, _
                                    ByVal iDVNhomHang As String, _
                                    ByVal iHSQuyDoiDonVi As String, _
                                    ByVal iDiaHinh As String, _
                                    ByVal iHSDiaHinh As String, _
                                    ByVal iHinhThucVC As String, _
                                    ByVal iDMBocXep As String, _
                                    ByVal iDM10mDau As String, _
                                    ByVal iDM10mTiep As String, _
                                    ByVal iCuLy As String, _
                                    ByVal iTongDM As String, _
                                    ByVal iChiPhiKhac As String, _
                                    ByVal iTongCuoc As String, _
                                    ByVal iNhom As String, _
                                    ByVal iRowStyle As String, _
                                    ByVal iRowIndex As String, _
                                    ByVal iHeight As String, _
                                    ByVal iLastTime As String, _
                                    ByVal iMoreInfo As String) As Object()
            Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh, iNhomHang, iDVNhomHang, iHSQuyDoiDonVi, iDiaHinh, iHSDiaHinh, iHinhThucVC, iDMBocXep, iDM10mDau, iDM10mTiep, iCuLy, iTongDM, iChiPhiKhac, iTongCuoc, iNhom, iRowStyle, iRowIndex, iHeight, iLastTime, iMoreInfo}
        End Function

        ''' <summary>
        ''' Appends one blank row just after LastRowIndex and returns the new index.
        ''' </summary>
        Public Overrides Function RowAdd() As Integer
            Dim tRowIdx As Integer = LastRowIndex + 1
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", tRowIdx, 0, "", ""))
            _Data.AcceptChanges()
            Return tRowIdx
        End Function

        ''' <summary>
        ''' Inserts rCount blank rows starting at RowIndex and returns them. For example, with rows
        ''' 0 to 4, calling RowAdd(2, 2) moves rows 2, 3 and 4 to 4, 5 and 6, then adds blank rows
        ''' at 2 and 3.
        ''' </summary>
        Public Overrides Function RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1) As DataRow()
            Dim tRows As DataRow() = Nothing

            If _Data.Rows.Count > 0 Then
                Dim tChangingRows As DataRow() = _Data.Select("RowIndex>=" & RowIndex)
                If tChangingRows IsNot Nothing Then
                    ' The loop goes from the last element backwards, so with rows returned in
                    ' ascending RowIndex order each row moves into a slot the previous step
                    ' already vacated, and the primary key never sees a duplicate.
                    For I As Integer = tChangingRows.Length - 1 To 0 Step -1
                        With tChangingRows(I)
                            .Item("RowIndex") += rCount
                        End With
                    Next
                    tChangingRows = Nothing
                End If
            End If

            ' An index past the end is clamped so the new rows attach right after the last row
            ' instead of leaving a gap.
            If RowIndex > LastRowIndex Then RowIndex = LastRowIndex + 1

            ReDim tRows(rCount - 1)
            For I As Integer = 1 To rCount
                tRows(I - 1) = _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", RowIndex, 0, "", ""))
                RowIndex += 1
            Next
            _Data.AcceptChanges()
            Return tRows
        End Function
        ''' <summary>
        ''' Deletes rCount rows starting at RowIndex and closes the gap. For example, with rows 0 to
        ''' 6, calling RowRemove(2, 3) deletes 2, 3 and 4, and rows 5 and 6 become 2 and 3.
        ''' </summary>
        Public Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
            'Remove the selected Rows
            Dim tRows As DataRow() = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & (RowIndex + rCount - 1) & ")")
            If Not tRows Is Nothing Then
                For I As Integer = 0 To tRows.Length - 1
                    tRows(I).Delete()
                Next
            End If
            'Re-index the RowIndex gt the rows removed    
            tRows = _Data.Select("RowIndex>" & (RowIndex + rCount - 1))
            If Not tRows Is Nothing Then
                For I As Integer = 0 To tRows.Length - 1
                    With tRows(I)
                        .Item("RowIndex") -= rCount
                    End With
                Next
                tRows = Nothing
            End If
            ' AcceptChanges removes the rows marked as deleted from the table and commits the new
            ' indices.
            _Data.AcceptChanges()
        End Sub

        ''' <summary>
        ''' Returns the closest row at or above RowIndex whose Nhom is 'VT', that is, the material
        ''' head row that owns the given line. It returns Nothing when there is no such row or no
        ''' table.
        ''' </summary>
        Private Function PrevVLRow(ByVal RowIndex As Integer) As DataRow
            If _Data Is Nothing Then Return Nothing
            Dim tTongRows As DataRow() = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='VT')", "RowIndex DESC")
            If tTongRows Is Nothing Then
                Return Nothing
            Else
                If tTongRows.Length = 0 Then
                    Return Nothing
                Else
                    Return tTongRows(0)
                End If
            End If
        End Function

        ''' <summary>
        ''' Adds a material's rows to _Data at the ByRef RowIndex and advances that counter, so the
        ''' caller can keep filling in order. DR can come from any table that has the MSVT, TenVT
        ''' and DVTinh columns.
        ''' </summary>
        Private Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
            Dim tHSQuyDoi As Double
            Try
                Dim tMSVT As String
                Dim tTenVT As String
                Dim tDVTinh As String
                Dim tClassName As String = ""
                Dim tDR As DataRow = DR
                tMSVT = BrameNix.Converts.ToStr(tDR.Item("MSVT"), "")
                tTenVT = BrameNix.Converts.ToStr(tDR.Item("TenVT"), "")
                tDVTinh = BrameNix.Converts.ToStr(tDR.Item("DVTinh"), "")


                Dim tSpecs As String = tMSVT.ToUpper & sp_iDataRow & tTenVT & sp_iDataRow & tDVTinh
                ' If lines for this spec were already computed and stored in VTDaTinhCuoc, they
                ' are replayed as they are instead of creating a new default row.
                If VTDaTinhCuoc.ContainsKey(tSpecs) Then
                    Return FillDataRow_CuocLines(CStr(VTDaTinhCuoc.Item(tSpecs)), STT, RowIndex)
                End If

                ' NhomHang is inferred from TenVT. When a group is found, the second tab-separated
                ' field of its NhomHangs entry gives the group unit, and HSQuyDoiDonVi converts
                ' DVTinh to it. Without a group, the unit stays empty and tHSQuyDoi stays 0.
                Dim tNhomHang As String = AutoDetectNhomHang(tTenVT, NhomHangs)

                If tNhomHang <> "" Then
                    If NhomHangs Is Nothing Then InitNhomHang()
                    If NhomHangs.Count = 0 Then InitNhomHang()
                    If NhomHangs.ContainsKey(tNhomHang) Then
                        Dim tRowTinhCuoc() As String = Split(BrameNix.Converts.ToStr(NhomHangs(tNhomHang), ""), vbTab)
                        If tRowTinhCuoc.Length >= 2 Then tClassName = tRowTinhCuoc(1).Trim
                        tHSQuyDoi = MiraLio.Converts.HSQuyDoiDonVi(tDVTinh, tClassName, 0, "")
                    End If
                End If
                ' A new material row starts with the defaults "Bằng phẳng" with factor 1, "Gánh
                ' vác bộ", zero ChiPhiKhac and TongCuoc, and Nhom 'VT', which marks it as the head
                ' row that PrevVLRow looks for.
                _Data.Rows.Add(NewRowArr("", STT, tMSVT, tTenVT, tDVTinh, tNhomHang, tClassName, tHSQuyDoi, "Bằng phẳng", "1", "Gánh vác bộ", 0, 0, "", "", "", "0", "0", "VT", "", RowIndex, 0, "", ""))
                RowIndex += 1
                Return True
            Catch ex As Exception
                ' After a reported exception the function ends without an explicit Return, so it
                ' yields False and RowIndex is not advanced.
                mEEr.Report(ex, "GridCuocVC.FillDataRow", "", Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Replays stored lines: rows are separated by sp_oDataRow, and each row's fields by
        ''' sp_iDataRow in the column order of DataClear. Each row is added at the next RowIndex.
        ''' </summary>
        Private Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
            Try
                If CuocLines = "" Then Return False
                Dim Rows() As String = Split(CuocLines, ConstDefinition.sp_oDataRow)
                Dim values() As String
                Dim tTenVT As String
                Dim tDVTinh As String
                Dim tClassName As String
                Dim tDVNhomHang As String = ""

                For I As Integer = 0 To Rows.Length - 1
                    values = Split(Rows(I), ConstDefinition.sp_iDataRow)
                    tClassName = values(5).Trim
                    ' Only rows whose NhomHang field (index 5) is empty are completed: the group
                    ' is detected from TenVT and DVTinh, then fields 5, 6 and 7 are filled with
                    ' the group, its unit and the conversion factor.
                    If tClassName = "" Then
                        tTenVT = values(3)
                        tDVTinh = values(4)
                        tClassName = AutoDetectNhomHang(tTenVT, NhomHangs)

                        If tClassName <> "" Then
                            If NhomHangs Is Nothing Then InitNhomHang()
                            If NhomHangs.Count = 0 Then InitNhomHang()
                            If NhomHangs.ContainsKey(tClassName) Then
                                Dim tRowTinhCuoc() As String = Split(BrameNix.Converts.ToStr(NhomHangs(tClassName), ""), vbTab)
                                If tRowTinhCuoc.Length >= 2 Then tDVNhomHang = tRowTinhCuoc(1).Trim

                                Dim tHSQuyDoi As Double = MiraLio.Converts.HSQuyDoiDonVi(tDVTinh, tDVNhomHang, 0, "")

                                values(5) = tClassName
                                values(6) = tDVNhomHang
                                values(7) = tHSQuyDoi
                            End If
                        End If

                    End If
                    ' Only the first replayed row receives the STT, which marks it as the material
                    ' head, and the following lines keep whatever STT was stored.
                    If I = 0 Then values(1) = STT
                    ' Each row's stored RowIndex is overwritten with the running counter, so
                    ' replayed lines never collide with existing primary keys.
                    values(ColIndex_RowIndex) = RowIndex
                    _Data.Rows.Add(values)
                    RowIndex += 1
                Next

                Return True
            Catch ex As Exception
                mEEr.Report(ex, "cCuocTC_1778_CaoBang.FillDataRow_CuocLines", "", Nothing)
                Return False
            End Try
        End Function

    End Class
End Namespace
