' Context-menu actions for a grid whose rows live in the DataTable _Data, where RowIndex is the
' primary key and rows are grouped into items by the triple MSVT, TenVT and DVTinh, joined with
' sp_iDataRow. The two copy paths pick a source group, either from a menu entry built when the
' dropdown opens or from another HangMuc's stored grid data. They collect each distinct item group
' touched by the selection and hand each pair to GanCungDuong, which resizes the target group and
' copies six columns row by row. Each copy takes a full snapshot of _Data before any change, then
' runs CalcAll, AcceptChanges and Draw, and stores the before and after snapshots as one undo
' step. The remaining members show rows in a range, switch PPNoiSuy between two enum values, look
' up RowMaps by a partial item key, and build the empty table schema.
Imports System.Data.OleDb
Imports SpreadsheetGear
Imports MiraLio
Imports MiraLio.Views
Imports MiraLio.EtaUnReDo
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition
Imports FenveVia.Compression
Imports RenreDex.EtaMDB
Imports MiraLio.EtaJoin

Imports BrameNix
Imports BrameNix.OpenBooks

Imports RenreDex.Threads

Namespace CuocOto
    Partial Public Class cCuocOto_KhanhHoa
        Inherits cCuocOtoSheet
        Implements MiraLio.Interfaces.iSoltaVex

        ''' <summary>
        ''' Shows the rows of the current selection by passing False to ShowHideRows, after first
        ''' adjusting the range at its top and bottom ends.
        ''' </summary>
        Private Sub mnu_HienDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim m_startRowIndex As Integer
                Dim m_endRowIndex As Integer
                If Me.RangeSelected.RowIndex > 0 Then
                    ' When no row above the selection has Height zero or more, the selection is
                    ' stretched up to row 0 and RowCount grows by the old RowIndex. For example,
                    ' RowIndex 5 with RowCount 2 becomes RowIndex 0 with RowCount 7.
                    Dim dRows() As DataRow = Me._Data.Select(String.Concat("(RowIndex<", Me.RangeSelected.RowIndex, ")AND(Height>=0)"))
                    If dRows Is Nothing Then
                        Me.RangeSelected.RowCount += Me.RangeSelected.RowIndex
                        Me.RangeSelected.RowIndex = 0
                    Else
                        If dRows.Length = 0 Then
                            Me.RangeSelected.RowCount += Me.RangeSelected.RowIndex
                            Me.RangeSelected.RowIndex = 0
                        End If
                    End If
                End If
                m_startRowIndex = Me.RangeSelected.RowIndex
                m_endRowIndex = Me.RangeSelected.BottomRowIndex
                ' A selection ending above row 8 is widened down to LastRowIndex. A selection of
                ' rows 2 to 3 therefore acts on rows 2 through the last row.
                If m_endRowIndex < 8 Then
                    m_endRowIndex = Me.LastRowIndex
                End If
                Me.ShowHideRows(m_startRowIndex, m_endRowIndex, False)
                ' Row visibility has just changed, so the scroll map is rebuilt before the grid is
                ' drawn.
                Me.RefreshScrollMap()
                Me.Draw()
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.mnu_HienDong_Click")
            End Try
        End Sub
        ''' <summary>
        ''' Makes the target group VTDRs hold as many rows as the source group NguonDRs, then copies
        ''' NguonMua, PhuongTien, HSPhuongTien, LoaiDuong, CuLy and ChiPhiKhac from the i-th source
        ''' row to the i-th target row. Both arrays are expected in RowIndex order.
        ''' </summary>
        Private Sub GanCungDuong(ByVal NguonDRs As DataRow(), ByVal VTDRs As DataRow())
            Try
                If VTDRs Is Nothing Then Return
                ' Positive means the target has surplus rows and negative means it is short. With
                ' 3 source rows and 5 target rows the value is 2, so two rows are removed. With 4
                ' source rows and 2 target rows it is -2, so ThemDongCuoc runs twice.
                Dim SoDongNguon As Integer = VTDRs.Length - NguonDRs.Length
                If SoDongNguon > 0 Then
                    ' Surplus rows are removed starting just below the target group's first row,
                    ' so the group's rows are expected to be contiguous. The selection is then cut
                    ' to a single row.
                    Me.RowRemove(CInt(VTDRs(0)("RowIndex")) + 1, SoDongNguon)
                    Me.RangeSelected.RowCount = 1
                    Me.RefreshScrollMap()
                Else
                    If SoDongNguon < 0 Then
                        ' Each extra row is requested at the group's first RowIndex. The copy
                        ' below happens only if the new rows carry the group's MSVT, TenVT and
                        ' DVTinh, because otherwise the re-selected count will not match the
                        ' source count.
                        For ii As Integer = 1 To -SoDongNguon
                            Me.ThemDongCuoc(CInt(VTDRs(0)("RowIndex")), False)
                        Next
                    End If
                End If
                ' Removing or inserting rows shifts RowIndex values, so the group is selected
                ' again by its key, sorted by RowIndex. The key is read from VTDRs(0) first, which
                ' stays valid because removal starts just below it. Single quotes are doubled to
                ' fit the DataTable filter syntax.
                VTDRs = Me._Data.Select("(MSVT='" & ToStr(VTDRs(0)("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" & ToStr(VTDRs(0)("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & ToStr(VTDRs(0)("DVTinh"), "").Replace("'", "''") & "')", "RowIndex")
                If VTDRs Is Nothing Then Return
                ' Copying is skipped when the counts still differ after resizing, so the target
                ' group keeps its old values.
                If VTDRs.Length = NguonDRs.Length Then
                    For i As Integer = 0 To NguonDRs.Length - 1
                        VTDRs(i)("NguonMua") = NguonDRs(i)("NguonMua")
                        VTDRs(i)("PhuongTien") = NguonDRs(i)("PhuongTien")
                        VTDRs(i)("HSPhuongTien") = NguonDRs(i)("HSPhuongTien")
                        VTDRs(i)("LoaiDuong") = NguonDRs(i)("LoaiDuong")
                        VTDRs(i)("CuLy") = NguonDRs(i)("CuLy")
                        VTDRs(i)("ChiPhiKhac") = NguonDRs(i)("ChiPhiKhac")
                    Next
                End If
                ' Commits the edits so every row returns to the Unchanged state before the caller
                ' recalculates.
                Me._Data.AcceptChanges()
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.GanCungDuong")
            End Try
        End Sub
        ''' <summary>
        ''' Copies the six columns for the selected item from another HangMuc. The source rows are
        ''' those in that HangMuc's decompressed grid table that match the selected row's key. Every
        ''' distinct item group in the selection receives them. Returns False for a negative index,
        ''' the current HangMuc, an index past the last HangMuc, no selection, missing data, no
        ''' matching source rows or an exception.
        ''' </summary>
        Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean
            Dim VLID() As String
            Try
                If iHMIndex < 0 Then Return False
                If iHMIndex = AppMain.HMIndex Then Return False
                If iHMIndex > AppMain.MyCT.HangMucs.Count - 1 Then Return False
                If Me.RangeSelected Is Nothing Then Return False
                Dim _DataRowSelected As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                If _DataRowSelected Is Nothing Then Return False
                ' MSVT is trimmed and upper-cased, while TenVT and DVTinh are only trimmed. The
                ' source rows in the other table must hold exactly these texts to be found.
                Dim MSVT As String = ToStr(New MiraLio.WelroVan.Range(1, 1, ToStr(_DataRowSelected("MSVT"), "")).Value, "").Trim.ToUpper
                Dim TenVT As String = ToStr(New MiraLio.WelroVan.Range(1, 1, ToStr(_DataRowSelected("TenVT"), "")).Value, "").Trim
                Dim DVTinh As String = ToStr(New MiraLio.WelroVan.Range(1, 1, ToStr(_DataRowSelected("DVTinh"), "")).Value, "").Trim
                If Me._Data.Select(String.Concat("(MSVT='", MSVT.Replace("'", "''"), "')AND(TenVT='", TenVT.Replace("'", "''"), "')AND(DVTinh='", DVTinh.Replace("'", "''"), "')"), "RowIndex") Is Nothing Then Return False
                Dim _dTemp As DataTable = Nothing
                If AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False) Is Nothing Then Return False
                ' The other HangMuc keeps its grid as a compressed string under the Data item,
                ' which is decompressed and turned back into a DataTable before it can be
                ' filtered.
                _dTemp = MDBFunctions.Str2DataTable(CompressFuns.DeCompressString(AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False).Item("Data", "", True), ""))
                If _dTemp Is Nothing Then Return False
                Dim VTDRs() As DataRow = _dTemp.Select(String.Concat("(MSVT='", MSVT.Replace("'", "''"), "')AND(TenVT='", TenVT.Replace("'", "''"), "')AND(DVTinh='", DVTinh.Replace("'", "''"), "')"), "RowIndex")
                If VTDRs Is Nothing Then Return False
                If VTDRs.Length = 0 Then Return False
                Dim RowIDTemp As String
                ' Only rows with a non-empty STT inside the selection decide which item groups are
                ' targets.
                Dim DR_temp() As DataRow = Me._Data.Select(String.Concat("(STT<>'')AND(RowIndex>=", Me.RangeSelected.RowIndex, ")AND(RowIndex<=", Me.RangeSelected.BottomRowIndex, ")"), "RowIndex")
                ' The Hashtable serves as a set, so a group spanning several selected rows is
                ' handled once. Rows 10 to 14 covering two items give two keys.
                Dim htVLs As New Hashtable
                If DR_temp IsNot Nothing Then
                    For i As Integer = 0 To DR_temp.Length - 1
                        RowIDTemp = Trim(ToStr(MiraLio.Converts.GetCellValue(DR_temp(i), Me.ColIndex_MSVT, "", False), "").ToUpper)
                        RowIDTemp &= ConstDefinition.sp_iDataRow & ToStr(MiraLio.Converts.GetCellValue(DR_temp(i), Me.ColIndex_TenVT, "", False), "")
                        RowIDTemp &= ConstDefinition.sp_iDataRow & ToStr(MiraLio.Converts.GetCellValue(DR_temp(i), Me.ColIndex_DVTinh, "", False), "")
                        If Not htVLs.ContainsKey(RowIDTemp) Then
                            htVLs.Add(RowIDTemp, "")
                        End If
                    Next
                End If
                Dim _UndoItem As cEtaUnReDoItem = Nothing
                ' The snapshot is taken before any group is resized. The undo step stored at the
                ' end can then restore the whole table.
                _UndoItem = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)
                For Each RowIDTemp In htVLs.Keys
                    ' A key whose parts contain sp_iDataRow splits into more than three pieces and
                    ' is skipped.
                    VLID = Split(RowIDTemp, ConstDefinition.sp_iDataRow)
                    If VLID.Length = 3 Then
                        ' Each group is selected again just before its own copy, because resizing
                        ' an earlier group may have shifted this group's RowIndex values.
                        DR_temp = Me._Data.Select(String.Concat("(MSVT='", VLID(0).Replace("'", "''"), "')AND(TenVT='", VLID(1).Replace("'", "''"), "')AND(DVTinh='", VLID(2).Replace("'", "''"), "')"), "RowIndex")
                        Me.GanCungDuong(VTDRs, DR_temp)
                    End If
                Next
                ' Recalculation must follow the copies so derived columns reflect the new values.
                ' The after snapshot is cloned last so it includes the recalculated results.
                Me.CalcAll()
                Me._Data.AcceptChanges()
                Me.Draw()
                Me._UnRedo.Store(_UndoItem, EtaDataTable.mDataTable.Clone(Me._Data, ""))
                _dTemp = Nothing
                VTDRs = Nothing
                DR_temp = Nothing
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac")
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Copies the six columns from a group in this same grid to every item group in the
        ''' selection. The clicked menu item's Tag holds the source key that DropDownOpening built.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
            Dim VLID As String
            Dim acResults() As String
            Try
                If Me.RangeSelected Is Nothing Then Return
                VLID = ToStr(e.ClickedItem.Tag, "")
                If VLID = "" Then Return
                acResults = Split(VLID, ConstDefinition.sp_iDataRow)
                If acResults.Length <> 3 Then Return
                If Me._Data Is Nothing Then Return
                ' The source rows are captured once as DataRow references. Values are read from
                ' them during each copy even if later resizing moves their RowIndex.
                Dim NguonDRs() As DataRow = Me._Data.Select(String.Concat("(MSVT='", acResults(0).Replace("'", "''"), "')AND(TenVT='", acResults(1).Replace("'", "''"), "')AND(DVTinh='", acResults(2).Replace("'", "''"), "')"), "RowIndex")
                If NguonDRs Is Nothing Then Return
                If NguonDRs.Length = 0 Then Return
                Dim _DataRowSelected As DataRow
                _DataRowSelected = Me.DataRow(Me.RangeSelected.RowIndex)
                If _DataRowSelected Is Nothing Then Return
                If Me._Data.Select("(MSVT='" & ToStr(_DataRowSelected("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" & ToStr(_DataRowSelected("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & ToStr(_DataRowSelected("DVTinh"), "").Replace("'", "''") & "')", "RowIndex") Is Nothing Then Return
                ' The selection is grouped the same way as in CopyCungDuongTuHMKhac, by distinct
                ' key among rows with a non-empty STT.
                Dim VTDR() As DataRow = Me._Data.Select(String.Concat("(STT<>'')AND(RowIndex>=", Me.RangeSelected.RowIndex, ")AND(RowIndex<=", Me.RangeSelected.BottomRowIndex, ")"), "RowIndex")
                Dim htVLs As New Hashtable
                If VTDR IsNot Nothing Then
                    For i As Integer = 0 To VTDR.Length - 1
                        Dim temp As DataRow = VTDR(i)
                        VLID = Trim(ToStr(MiraLio.Converts.GetCellValue(VTDR(i), Me.ColIndex_MSVT, "", False), "").ToUpper)
                        VLID &= ConstDefinition.sp_iDataRow & ToStr(MiraLio.Converts.GetCellValue(VTDR(i), Me.ColIndex_TenVT, "", False), "")
                        VLID &= ConstDefinition.sp_iDataRow & ToStr(MiraLio.Converts.GetCellValue(VTDR(i), Me.ColIndex_DVTinh, "", False), "")
                        If Not htVLs.ContainsKey(VLID) Then
                            htVLs.Add(VLID, "")
                        End If
                    Next
                End If
                Dim _UndoItem As cEtaUnReDoItem = Nothing
                ' The before snapshot is taken ahead of the loop that resizes groups.
                _UndoItem = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)
                For Each VLID In htVLs.Keys
                    acResults = Split(VLID, ConstDefinition.sp_iDataRow)
                    If acResults.Length = 3 Then
                        VTDR = Me._Data.Select(String.Concat("(MSVT='", acResults(0).Replace("'", "''"), "')AND(TenVT='", acResults(1).Replace("'", "''"), "')AND(DVTinh='", acResults(2).Replace("'", "''"), "')"), "RowIndex")
                        Me.GanCungDuong(NguonDRs, VTDR)
                    End If
                Next
                Me.CalcAll()
                Me._Data.AcceptChanges()
                Me.Draw()

                ' Stores the before and after snapshots as one undo step, so a single undo reverts
                ' every group changed by this click.
                Me._UnRedo.Store(_UndoItem, EtaDataTable.mDataTable.Clone(Me._Data, ""))
            Catch ex As Exception
                mEEr.Report(ex, "cCuoc89.mnu_CopyCungDuong_DropDownItemClicked")
            End Try
        End Sub
        ''' <summary>
        ''' Rebuilds the dropdown on each opening from the keys returned by DSVLs, sorted with
        ''' Array.Sort. Each entry shows the TenVT part and keeps the full key in its Tag. With one
        ''' key or none, the menu is left empty. Exceptions are ignored, leaving any entries already
        ''' added.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
            Try
                mnu_CopyCungDuong.DropDownItems.Clear()
                If Me.RangeSelected Is Nothing Then Return
                If Me.RangeSelected.RowIndex < 0 Then Return
                Dim _DataRowSelected As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                If _DataRowSelected Is Nothing Then Return
                Dim MSVT As String = ToStr(_DataRowSelected("MSVT"), "").Trim.ToUpper
                Dim TenVT As String = ToStr(_DataRowSelected("TenVT"), "").Trim
                Dim DVTinh As String = ToStr(_DataRowSelected("DVTinh"), "").Trim
                Dim htVLs As Hashtable = Me.DSVLs()
                If htVLs Is Nothing Then Return
                If htVLs.Count <= 1 Then Return
                Dim acKeys(htVLs.Count - 1) As String
                htVLs.Keys.CopyTo(acKeys, 0)
                Array.Sort(acKeys)
                Dim Temp() As String
                With mnu_CopyCungDuong.DropDownItems
                    For i As Integer = 0 To acKeys.Length - 1
                        ' The selected row's own item is left out only when its trimmed,
                        ' upper-cased MSVT and trimmed TenVT and DVTinh equal the key text from
                        ' DSVLs exactly.
                        If acKeys(i) <> String.Concat(MSVT, ConstDefinition.sp_iDataRow, TenVT, ConstDefinition.sp_iDataRow, DVTinh) Then
                            Temp = Split(acKeys(i), ConstDefinition.sp_iDataRow)
                            If Temp.Length = 3 Then
                                .Add(Temp(1)).Tag = acKeys(i)
                            End If
                        End If
                    Next
                End With
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Sets PPNoiSuy from the check state, TuyenTinh when checked and Can_Duoi otherwise. It
        ''' also saves the choice in Infos, then recalculates and redraws. Nothing happens until
        ''' both the grid and the application have finished loading.
        ''' </summary>
        Private Sub mnu_NoiSuyGiaCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.Click
            Try
                If Not Me.MeLoadOK Then Return
                If Not AppMain.StartUpOK Then Return
                ' The context menu is closed first, so CheckedChanged, which returns while
                ' CMS_Main is hidden, does not repeat the switch.
                Me.CMS_Main.Close()
                If mnu_NoiSuyGiaCuoc.Checked Then
                    Me.PPNoiSuy = mEnums.PPNoiSuyEnum.TuyenTinh
                Else
                    Me.PPNoiSuy = mEnums.PPNoiSuyEnum.Can_Duoi
                End If
                ' The enum name, for example "TuyenTinh", is stored, so reading it back must parse by
                ' name.
                Infos.Item("PPNoiSuy", "", True) = Me.PPNoiSuy.ToString

                Me.CalcAll()
                Me.Draw()
            Catch ex As Exception
                mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_Click")
            End Try
        End Sub

        ''' <summary>
        ''' Applies the same switch as the click handler but does not save it to Infos. Because it
        ''' returns while CMS_Main is hidden, a change to Checked made while the menu is closed
        ''' triggers no recalculation.
        ''' </summary>
        Private Sub mnu_NoiSuyGiaCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.CheckedChanged
            Try
                If Not Me.MeLoadOK Then Return
                If Not AppMain.StartUpOK Then Return
                If Not Me.CMS_Main.Visible Then Return
                Me.CMS_Main.Close()
                If mnu_NoiSuyGiaCuoc.Checked Then
                    Me.PPNoiSuy = mEnums.PPNoiSuyEnum.TuyenTinh
                Else
                    Me.PPNoiSuy = mEnums.PPNoiSuyEnum.Can_Duoi
                End If
                Me.CalcAll()
                Me.Draw()
            Catch ex As Exception
                mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_CheckedChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Exposes the lookup to other classes in the assembly.
        ''' </summary>
        Friend Function RowMaps_Find(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String) As Integer
            Return Me._RowMaps_Find(MSVT, TenVT, DVTinh)
        End Function
        ''' <summary>
        ''' Narrows the RowMaps keys with VB Filter, a case-sensitive substring match, and returns
        ''' the value of the first key that remains. Any empty argument skips its own filter.
        ''' Returns 0 when RowMaps is missing or empty, when no key matches, or on an error.
        ''' </summary>
        Private Function _RowMaps_Find(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String) As Integer
            Try
                If Me.RowMaps Is Nothing Then Return 0
                If Me.RowMaps.Count = 0 Then Return 0
                Dim acKeys(Me.RowMaps.Count - 1) As String
                Me.RowMaps.Keys.CopyTo(acKeys, 0)
                ' MSVT is matched as given followed by the separator, with no trimming or case
                ' change. Callers must therefore pass it in the form stored in the keys.
                If MSVT <> "" Then acKeys = Filter(acKeys, String.Concat(MSVT, sp_iDataRow), True)
                ' TenVT and DVTinh are trimmed, lower-cased and wrapped in separators. TenVT " Cat
                ' " must appear as sp_iDataRow + "cat" + sp_iDataRow, so the stored key needs a
                ' separator after DVTinh as well.
                If TenVT <> "" Then acKeys = Filter(acKeys, String.Concat(sp_iDataRow, TenVT.Trim.ToLower, sp_iDataRow), True)
                If DVTinh <> "" Then acKeys = Filter(acKeys, String.Concat(sp_iDataRow, DVTinh.Trim.ToLower, sp_iDataRow), True)

                If acKeys.Length > 0 Then
                    Return CInt(Me.RowMaps(acKeys(0)))
                Else
                    Return 0
                End If
            Catch ex As Exception
                mEEr.Report(ex, "GridGiaVL._RowMaps_Find")
                Return 0
            End Try
        End Function
        ''' <summary>
        ''' Replaces _Data with an empty table of 31 columns. All columns are strings except
        ''' RowIndex and Height.
        ''' </summary>
        Friend Overloads Overrides Sub DataClear()
            Me._Data = New DataTable
            Me._Data.Columns.Add("State", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("STT", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("MSVT", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("TenVT", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("DVTinh", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("KLDonVi", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("BacHang", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("HSBacHang", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("NguonMua", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("PhuongTien", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("HSPhuongTien", System.Type.GetType("System.String"))

            Me._Data.Columns.Add("LoaiDuong", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("CuLy", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("TongCuLy", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("CuocCoBan", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("CuocSauThue", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("CuocTruocThue", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("DMNCBocDo", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("CuocNangHa", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("ThanhTienBocDo", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("GiaTB", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("DMHaoHut", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("TThaoHut", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("ChiPhiKhac", System.Type.GetType("System.String"))

            Me._Data.Columns.Add("TongCuoc", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("Nhom", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("RowStyle", System.Type.GetType("System.String"))
            ' RowIndex and Height are Int32, so filters such as (RowIndex<5) and (Height>=0)
            ' compare numbers. As strings, "10" would sort before "5".
            Me._Data.Columns.Add("RowIndex", System.Type.GetType("System.Int32"))
            Me._Data.Columns.Add("Height", System.Type.GetType("System.Int32"))
            Me._Data.Columns.Add("LastTime", System.Type.GetType("System.String"))
            Me._Data.Columns.Add("MoreInfo", System.Type.GetType("System.String"))

            ' RowIndex is the primary key, so two rows can never share an index, and adding a
            ' duplicate raises a ConstraintException.
            Me._Data.PrimaryKey = New DataColumn() {Me._Data.Columns("RowIndex")}
        End Sub
        ''' <summary>
        ''' Builds the same schema into the caller's variable. The column list must stay identical
        ''' to the other overload, or tables built by the two will differ.
        ''' </summary>
        Friend Overloads Sub DataClear(ByRef iData As DataTable)
            iData = New DataTable
            iData.Columns.Add("State", System.Type.GetType("System.String"))
            iData.Columns.Add("STT", System.Type.GetType("System.String"))
            iData.Columns.Add("MSVT", System.Type.GetType("System.String"))
            iData.Columns.Add("TenVT", System.Type.GetType("System.String"))
            iData.Columns.Add("DVTinh", System.Type.GetType("System.String"))
            iData.Columns.Add("KLDonVi", System.Type.GetType("System.String"))
            iData.Columns.Add("BacHang", System.Type.GetType("System.String"))
            iData.Columns.Add("HSBacHang", System.Type.GetType("System.String"))
            iData.Columns.Add("NguonMua", System.Type.GetType("System.String"))
            iData.Columns.Add("PhuongTien", System.Type.GetType("System.String"))
            iData.Columns.Add("HSPhuongTien", System.Type.GetType("System.String"))

            iData.Columns.Add("LoaiDuong", System.Type.GetType("System.String"))
            iData.Columns.Add("CuLy", System.Type.GetType("System.String"))
            iData.Columns.Add("TongCuLy", System.Type.GetType("System.String"))
            iData.Columns.Add("CuocCoBan", System.Type.GetType("System.String"))
            iData.Columns.Add("CuocSauThue", System.Type.GetType("System.String"))
            iData.Columns.Add("CuocTruocThue", System.Type.GetType("System.String"))
            iData.Columns.Add("DMNCBocDo", System.Type.GetType("System.String"))
            iData.Columns.Add("CuocNangHa", System.Type.GetType("System.String"))
            iData.Columns.Add("ThanhTienBocDo", System.Type.GetType("System.String"))
            iData.Columns.Add("GiaTB", System.Type.GetType("System.String"))
            iData.Columns.Add("DMHaoHut", System.Type.GetType("System.String"))
            iData.Columns.Add("TThaoHut", System.Type.GetType("System.String"))
            iData.Columns.Add("ChiPhiKhac", System.Type.GetType("System.String"))

            iData.Columns.Add("TongCuoc", System.Type.GetType("System.String"))
            iData.Columns.Add("Nhom", System.Type.GetType("System.String"))
            iData.Columns.Add("RowStyle", System.Type.GetType("System.String"))
            iData.Columns.Add("RowIndex", System.Type.GetType("System.Int32"))
            iData.Columns.Add("Height", System.Type.GetType("System.Int32"))
            iData.Columns.Add("LastTime", System.Type.GetType("System.String"))
            iData.Columns.Add("MoreInfo", System.Type.GetType("System.String"))

            ' The same RowIndex primary key as in the other overload, so rows in both tables are
            ' unique by RowIndex.
            iData.PrimaryKey = New DataColumn() {iData.Columns("RowIndex")}
        End Sub

    End Class
End Namespace
