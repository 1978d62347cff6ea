' A grid sheet keeps its rows in the DataTable _Data, keyed by RowIndex, and this code handles its
' context-menu actions and row schema. The actions insert, delete, hide and show rows, copy the
' six route columns between material groups, and switch the interpolation method. A material is
' identified by the triple MSVT, TenVT, DVTinh, which is joined with sp_iDataRow into a key and
' used to filter _Data with Select. Each undoable edit follows the same order: clone _Data into a
' cEtaUnReDoItem before changing it, change it, then CalcAll or RefreshScrollMap, AcceptChanges,
' Draw, and finally store the clone of the new state in _UnRedo.
Imports BrameNix
Imports BrameNix.Converts
Imports MiraLio
Imports MiraLio.Interfaces
Imports MiraLio.EtaDataTable
Imports MiraLio.WelroVan
Imports MiraLio.EtaUnReDo
Imports MiraLio.Base64
Imports BrameNix.mEnums
Imports ElriNia.osLuongCB
Imports FenveVia.Selects
Imports FenveVia.Deletes
Imports FenveVia.Updates
Imports FenveVia.Inserts
Imports FenveVia.Compression.CompressFuns
Imports RenreDex.EtaMDB.MDBFunctions
Imports BrameNix.ConstDefinition
Imports SpreadsheetGear.Advanced.Cells
Namespace CuocOto
    Partial Public Class cCuocOto_89
        Inherits cCuocOtoSheet
        Implements iSoltaVex

#Region "Nhung Column Quan trong, can map"


        ''' <summary>
        ''' Inserts a row at the top row of the selection through ThemDongCuoc. Any exception is
        ''' swallowed without a report, so a failed insert leaves the grid unchanged and the user
        ''' sees nothing.
        ''' </summary>
        Private Sub mnu_ChenDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                If RangeSelected Is Nothing Then Return
                ThemDongCuoc(RangeSelected.RowIndex)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Asks for confirmation, then deletes every selected row as one undoable step; "những " is
        ''' added to the prompt only when more than one row is selected.
        ''' </summary>
        Private Sub mnu_XoaDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                If RangeSelected Is Nothing Then Return
                Dim s As String = ""
                If RangeSelected.RowCount > 1 Then
                    s = "những "
                End If
                If MsgBox("Bạn có chắc chắn muốn xóa " & s & "dòng được chọn?  ", MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Dự toán Eta") <> MsgBoxResult.Ok Then Return

                Dim iUnReDo As cEtaUnReDoItem = Nothing
                ' The snapshot is taken before RowRemove so the undo item holds the pre-delete
                ' table; the post-delete clone is added at the end.
                iUnReDo = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data), Nothing, Nothing)

                RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)

                ' The rows the selection covered no longer exist, so the selection collapses to a
                ' single row before the scroll map is rebuilt.
                RangeSelected.RowCount = 1
                RefreshScrollMap()
                Dim GridData = AppMain.CurentHM.GridData_CuocOto(True)
                Draw()

                _UnRedo.Store(iUnReDo, mDataTable.Clone(_Data))
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click")
            End Try
        End Sub

        ''' <summary>
        ''' Hides the inclusive range from the first to the last selected row; for example RowIndex
        ''' 5 with RowCount 3 hides rows 5 to 7.
        ''' </summary>
        Private Sub mnu_AnDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                If RangeSelected Is Nothing Then Return
                ShowHideRows(RangeSelected.RowIndex, RangeSelected.RowIndex + RangeSelected.RowCount - 1, True)
                RefreshScrollMap()
                Draw()
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.mnu_AnDong_Click")
            End Try

        End Sub

        Private Sub mnu_HienDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                ' If no row above the selection has Height>=0, the selection is stretched up to
                ' row 0 so hidden rows above it are shown too; for example RowIndex 4 with
                ' RowCount 2 becomes RowIndex 0 with RowCount 6.
                If (RangeSelected.RowIndex > 0) Then
                    Dim dRs() As DataRow = _Data.Select("(RowIndex<" & CStr(RangeSelected.RowIndex) & ")AND(Height>=0)")
                    If (dRs Is Nothing) Then
                        RangeSelected.RowCount += RangeSelected.RowIndex
                        RangeSelected.RowIndex = 0
                    ElseIf (dRs.Length = 0) Then
                        RangeSelected.RowCount += RangeSelected.RowIndex
                        RangeSelected.RowIndex = 0
                    End If
                End If
                Dim iStartRow As Integer = RangeSelected.RowIndex
                Dim iEndRow As Integer = RangeSelected.BottomRowIndex
                ' A short selection shows everything to the end of the sheet; for example start 3
                ' and bottom 5 gives 5 < 9, so rows 3 to LastRowIndex are shown.
                If (iEndRow < iStartRow + 6) Then
                    iEndRow = LastRowIndex
                End If
                ShowHideRows(iStartRow, iEndRow, False)
                RefreshScrollMap()
                Draw()
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.mnu_HienDong_Click")
            End Try

        End Sub

#Region "ContextMenu"

#Region "CopyCungDuong"
        ''' <summary>
        ''' Makes the target material's rows as many as the source rows, then copies NguonMua,
        ''' PhuongTien, HSPhuongTien, LoaiDuong, CuLy and ChiPhiKhac row by row in RowIndex order.
        ''' </summary>
        Private Sub GanCungDuong(ByVal NguonDRs() As DataRow, ByVal VTDRs() As DataRow)
            Try
                If VTDRs Is Nothing Then Return

                ' l is the target count minus the source count; for example 4 target rows and 2
                ' source rows give l = 2, so 2 rows following the first target row are removed.
                Dim l As Integer = VTDRs.Length - NguonDRs.Length
                If l > 0 Then
                    RowRemove(CInt(VTDRs(0)("RowIndex")) + 1, l)
                    RangeSelected.RowCount = 1
                    RefreshScrollMap()
                ElseIf l < 0 Then 'Se thuc hien ThemDong
                    ' When the source has more rows, -l blank rows are inserted at the first
                    ' target row's index; for example 1 target row and 3 source rows insert 2
                    ' rows.
                    For i As Integer = 1 To -l
                        ThemDongCuoc(VTDRs(0).Item("RowIndex"), False)
                    Next
                End If

                ' Removing or inserting rows shifts RowIndex values, so the target rows are
                ' selected again by their material triple instead of reusing the stale array.
                VTDRs = _Data.Select("(MSVT='" & ToStr(VTDRs(0).Item("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" & ToStr(VTDRs(0).Item("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & ToStr(VTDRs(0).Item("DVTinh"), "").Replace("'", "''") & "')", "RowIndex")
                If VTDRs Is Nothing Then Return

                ' Values are copied only when the counts now match; otherwise the rows are resized
                ' but no route data is copied.
                If VTDRs.Length = NguonDRs.Length Then
                    For i As Integer = 0 To NguonDRs.Length - 1
                        VTDRs(i).Item("NguonMua") = NguonDRs(i).Item("NguonMua")
                        VTDRs(i).Item("PhuongTien") = NguonDRs(i).Item("PhuongTien")
                        VTDRs(i).Item("HSPhuongTien") = NguonDRs(i).Item("HSPhuongTien")
                        VTDRs(i).Item("LoaiDuong") = NguonDRs(i).Item("LoaiDuong")
                        VTDRs(i).Item("CuLy") = NguonDRs(i).Item("CuLy")
                        VTDRs(i).Item("ChiPhiKhac") = NguonDRs(i).Item("ChiPhiKhac")
                    Next
                End If
                ' Commits the edits so these rows no longer count as modified; the callers commit
                ' once more after CalcAll.
                _Data.AcceptChanges()
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.GanCungDuong")
            End Try
        End Sub

        ''' <summary>
        ''' Copies route rows from another work item onto every material in the selection, as one
        ''' undo step. The source rows are the ones in that item that match the material under the
        ''' selection's top row. It returns False when nothing is done.
        ''' </summary>
        Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean
            Try
                'Kiem tra xem hang muc chon co phai la hang muc hien tai khong
                If iHMIndex < 0 Then Return False
                ' The source must be a different item than AppMain.HMIndex and must lie within 0
                ' to HangMucs.Count - 1.
                If iHMIndex = AppMain.HMIndex Then Return False
                If iHMIndex > AppMain.MyCT.HangMucs.Count - 1 Then Return False
                If RangeSelected Is Nothing Then Return False

                Dim dr As DataRow = DataRow(RangeSelected.RowIndex)
                If dr Is Nothing Then Return False
                ' MSVT is trimmed and upper-cased, while TenVT and DVTinh are only trimmed, after
                ' passing through a Range value. The same filter sCheck is then used on both the
                ' current table and the other item's table.
                Dim sMSVT As String = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(dr.Item("MSVT"))).Value).Trim.ToUpper
                Dim sTenVT As String = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(dr.Item("TenVT"))).Value).Trim
                Dim sDVTinh As String = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(dr.Item("DVTinh"))).Value).Trim
                Dim sCheck As String = "(MSVT='" & sMSVT.Replace("'", "''") & "')AND(TenVT='" & sTenVT.Replace("'", "''") & "')AND(DVTinh='" & sDVTinh.Replace("'", "''") & "')"
                Dim vtdrs() As DataRow = _Data.Select(sCheck, "RowIndex")
                If vtdrs Is Nothing Then Return False

                Dim DataVT As DataTable = Nothing
                If AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False) Is Nothing Then Return False
                ' The other item's grid data is read as a compressed string, decompressed, and
                ' rebuilt into a DataTable before its rows can be selected.
                DataVT = Str2DataTable(DeCompressString(AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False)("Data", "", True), ""))
                If DataVT Is Nothing Then Return False
                Dim nguondrs() As DataRow = DataVT.Select(sCheck, "RowIndex")
                If nguondrs Is Nothing Then Return False
                If nguondrs.Length = 0 Then Return False

                Dim sKey As String
                ' Only selected rows with a non-empty STT take part. The selection spans RowIndex
                ' to BottomRowIndex inclusive.
                Dim seROws() As DataRow = _Data.Select("(STT<>'')AND(RowIndex>=" & CStr(RangeSelected.RowIndex) & ")AND(RowIndex<=" & CStr(RangeSelected.BottomRowIndex) & ")", "RowIndex")
                Dim hshVTs As New Hashtable
                Dim sParts() As String

                If Not seROws Is Nothing Then
                    For i As Integer = 0 To seROws.Length - 1
                        ' The key is the upper-cased MSVT, the separator, the TenVT, the
                        ' separator, and the DVTinh. The Hashtable removes duplicates, so a
                        ' material with several selected rows is processed once.
                        sKey = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(seROws(i), ColIndex_MSVT)).Trim.ToUpper
                        sKey &= (sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(seROws(i), ColIndex_TenVT)))
                        sKey &= (sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(seROws(i), ColIndex_DVTinh)))
                        If Not hshVTs.ContainsKey(sKey) Then
                            hshVTs.Add(sKey, "")
                        End If
                    Next
                End If

                Dim iUnReDo As cEtaUnReDoItem = Nothing
                iUnReDo = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data), Nothing, Nothing)
                For Each sKey In hshVTs.Keys
                    sParts = Split(sKey, sp_iDataRow)
                    ' Split yields exactly three parts only when none of the three values contains
                    ' sp_iDataRow; other keys are skipped.
                    If sParts.Length = 3 Then
                        sCheck = "(MSVT='" & sParts(0).Replace("'", "''") & "')AND(TenVT='" & sParts(1).Replace("'", "''") & "')AND(DVTinh='" & sParts(2).Replace("'", "''") & "')"
                        seROws = _Data.Select(sCheck, "RowIndex")
                        ' The same source rows are applied to each selected material, so all of
                        ' them end up with the same route rows.
                        GanCungDuong(nguondrs, seROws)
                    End If
                Next
                ' Totals are recalculated once after all groups are copied, before commit, redraw
                ' and storing the after-state for undo.
                CalcAll()
                _Data.AcceptChanges()
                Draw()
                _UnRedo.Store(iUnReDo, mDataTable.Clone(_Data))

                DataVT = Nothing
                nguondrs = Nothing
                seROws = Nothing
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Applies the route rows of a material from this same sheet, chosen in the submenu, to
        ''' every material in the selection. The clicked item's Tag holds the full key that
        ''' DropDownOpening built.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
            Try
                If RangeSelected Is Nothing Then Return

                Dim sCheck As String = BrameNix.Converts.ToStr(e.ClickedItem.Tag)
                If sCheck = "" Then Return

                Dim sParts() As String = Split(sCheck, sp_iDataRow)
                ' A Tag that does not split into exactly three parts does not identify a material,
                ' so nothing happens.
                If sParts.Length <> 3 Then Return

                If _Data Is Nothing Then Return

                ' Single quotes are doubled so values such as a name with an apostrophe stay valid
                ' inside a DataTable.Select filter string.
                Dim nguondrs() As DataRow = _Data.Select("(MSVT='" & sParts(0).Replace("'", "''") & "')AND(TenVT='" & sParts(1).Replace("'", "''") & "')AND(DVTinh='" & sParts(2).Replace("'", "''") & "')", "RowIndex")
                If nguondrs Is Nothing Then Return
                If nguondrs.Length = 0 Then Return

                Dim dr As DataRow = DataRow(RangeSelected.RowIndex)
                If dr Is Nothing Then Return
                ' This lookup only stops the action when the row under the selection gives no
                ' result; the targets come from the selected rows below.
                Dim vtdrs() As DataRow = _Data.Select("(MSVT='" & ToStr(dr.Item("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" & ToStr(dr.Item("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & ToStr(dr.Item("DVTinh"), "").Replace("'", "''") & "')", "RowIndex")
                If vtdrs Is Nothing Then Return

                ' Targets are collected exactly as in CopyCungDuongTuHMKhac: selected rows with
                ' non-empty STT, deduplicated by their material key.
                Dim seROws() As DataRow = _Data.Select("(STT<>'')AND(RowIndex>=" & CStr(RangeSelected.RowIndex) & ")AND(RowIndex<=" & CStr(RangeSelected.BottomRowIndex) & ")", "RowIndex")
                Dim hshVTs As New Hashtable

                If Not seROws Is Nothing Then
                    For i As Integer = 0 To seROws.Length - 1
                        sCheck = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(seROws(i), ColIndex_MSVT)).Trim.ToUpper
                        sCheck &= (sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(seROws(i), ColIndex_TenVT)))
                        sCheck &= (sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(seROws(i), ColIndex_DVTinh)))
                        If Not hshVTs.ContainsKey(sCheck) Then
                            hshVTs.Add(sCheck, "")
                        End If
                    Next
                End If

                Dim iUnReDo As cEtaUnReDoItem = Nothing
                ' The snapshot is taken before any group is resized, so one undo restores every
                ' material changed by this click.
                iUnReDo = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data), Nothing, Nothing)

                For Each sCheck In hshVTs.Keys
                    sParts = Split(sCheck, sp_iDataRow)
                    If sParts.Length = 3 Then
                        seROws = _Data.Select("(MSVT='" & sParts(0).Replace("'", "''") & "')AND(TenVT='" & sParts(1).Replace("'", "''") & "')AND(DVTinh='" & sParts(2).Replace("'", "''") & "')", "RowIndex")
                        GanCungDuong(nguondrs, seROws)
                    End If
                Next
                CalcAll()
                _Data.AcceptChanges()
                Draw()
                _UnRedo.Store(iUnReDo, mDataTable.Clone(_Data))
            Catch ex As Exception
                mEEr.Report(ex, "cCuoc89.mnu_CopyCungDuong_DropDownItemClicked")
            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds the submenu each time it opens, so it lists the materials currently returned by
        ''' DSVLs. The material under the selection is left out.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
            Try

                mnu_CopyCungDuong.DropDownItems.Clear()

                'Kiem tra xem tren ToolTip vat tu da chon( Right click ) co phai la vat tu hay khong.

                If RangeSelected Is Nothing Then Return
                If RangeSelected.RowIndex < 0 Then Return
                Dim dr As DataRow = DataRow(RangeSelected.RowIndex)
                If dr Is Nothing Then Return
                Dim sMSVT As String = BrameNix.Converts.ToStr(dr.Item("MSVT"), "").Trim.ToUpper
                Dim sTenVT As String = BrameNix.Converts.ToStr(dr.Item("TenVT"), "").Trim
                Dim sDVTinh As String = BrameNix.Converts.ToStr(dr.Item("DVTinh"), "").Trim

                'Tinh tong cong tim kiem VT
                Dim hshVTs As Hashtable = DSVLs()
                If hshVTs Is Nothing Then Return

                '-----Hien thi cac Ten Vat tu da ton tai----------
                If hshVTs.Count <= 1 Then Return
                Dim sVTs(hshVTs.Count - 1) As String
                hshVTs.Keys.CopyTo(sVTs, 0)
                ' The keys are sorted as whole strings, so the items are ordered by MSVT first,
                ' then TenVT.
                Array.Sort(sVTs)

                Dim sParts() As String
                With mnu_CopyCungDuong.DropDownItems
                    For i As Integer = 0 To sVTs.Length - 1
                        ' The current material is skipped by comparing its rebuilt key, which uses
                        ' the trimmed and upper-cased MSVT, with each key.
                        If sVTs(i) <> (sMSVT & sp_iDataRow & sTenVT & sp_iDataRow & sDVTinh) Then
                            sParts = Split(sVTs(i), sp_iDataRow)
                            If sParts.Length = 3 Then
                                ' The item's caption is only the TenVT part. The full key goes
                                ' into Tag so the click handler can rebuild the filter.
                                .Add(sParts(1)).Tag = sVTs(i)
                            End If
                        End If
                    Next
                End With
            Catch ex As Exception

            End Try

        End Sub
#End Region

        ''' <summary>
        ''' Runs only after both the sheet and the application have finished loading. The chosen
        ''' method is stored in Infos as the enum name, then every row is recalculated and redrawn.
        ''' </summary>
        Private Sub mnu_NoiSuyGiaCuoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.Click
            Try
                If MeLoadOK = False Then Return
                If AppMain.StartUpOK = False Then Return
                CMS_Main.Close()
                ' Checked selects linear interpolation (TuyenTinh), and unchecked the lower row (Can_Duoi).
                If mnu_NoiSuyGiaCuoc.Checked = True Then
                    PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                Else
                    PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.Can_Duoi
                End If
                Infos("PPNoiSuy") = PPNoiSuy.ToString

                CalcAll()
                Draw()
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_Click")
            End Try
        End Sub
        ''' <summary>
        ''' Reacts to a change of the check mark only while the context menu is open. It sets
        ''' PPNoiSuy and recalculates like the click handler, but it does not write Infos.
        ''' </summary>
        Private Sub mnu_NoiSuyGiaCuoc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.CheckedChanged
            Try
                If MeLoadOK = False Then Return
                If AppMain.StartUpOK = False Then Return
                If CMS_Main.Visible = False Then Return
                CMS_Main.Close()
                If mnu_NoiSuyGiaCuoc.Checked = True Then
                    PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                Else
                    PPNoiSuy = BrameNix.mEnums.PPNoiSuyEnum.Can_Duoi
                End If
                CalcAll()
                Draw()
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_CheckedChanged")
            End Try
        End Sub


#End Region

#End Region

        ''' <summary>
        ''' Public entry to the key search in RowMaps; a result of 0 means no match.
        ''' </summary>
        Friend Function RowMaps_Find(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String) As Integer
            Return _RowMaps_Find(MSVT, TenVT, DVTinh)
        End Function

        ''' <summary>
        ''' Narrows a copy of the RowMaps keys with VB Filter, a case-sensitive substring match, for
        ''' each non-empty argument. It returns the value stored under the first key left, in
        ''' key-collection order.
        ''' </summary>
        Private Function _RowMaps_Find(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String) As Integer
            Try
                ' An empty or missing map returns 0, which is the same value as "not found" and as
                ' an error.
                If RowMaps Is Nothing Then Return 0
                If RowMaps.Count = 0 Then Return 0
                Dim sKeys() As String
                ReDim sKeys(RowMaps.Count - 1)
                RowMaps.Keys.CopyTo(sKeys, 0)

                If MSVT <> "" Then
                    ' MSVT is matched as given, followed by the separator, and is neither trimmed
                    ' nor lower-cased.
                    sKeys = Filter(sKeys, MSVT & sp_iDataRow, True, CompareMethod.Binary)
                End If
                If TenVT <> "" Then
                    ' TenVT is trimmed, lower-cased and wrapped in separators on both sides, so a
                    ' name that is only part of a longer TenVT segment does not match.
                    sKeys = Filter(sKeys, sp_iDataRow & TenVT.Trim.ToLower & sp_iDataRow, True, CompareMethod.Binary)
                End If
                If DVTinh <> "" Then
                    ' DVTinh is matched like TenVT. It needs a separator after it as well, so it
                    ' must be followed by another segment in the key.
                    sKeys = Filter(sKeys, sp_iDataRow & DVTinh.Trim.ToLower & sp_iDataRow, True, CompareMethod.Binary)
                End If
                If sKeys.Length > 0 Then
                    Return RowMaps.Item(sKeys(0))
                Else
                    Return 0
                End If
            Catch ex As Exception
                mEEr.Report(ex, "GridGiaVL._RowMaps_Find")
                Return 0
            End Try
        End Function


#Region "Data Clear"

        ''' <summary>
        ''' Replaces _Data with an empty table of 31 columns. All columns are String except RowIndex
        ''' and Height, which are Int32. Numeric amounts are therefore kept as text.
        ''' </summary>
        Friend Overloads Overrides Sub DataClear() 'Chi co luc khoi dong hoac tao ra tieu de SHow
            _Data = New DataTable
            With _Data.Columns
                'Ser cac thong tin anh huong den phan Tinh va Show
                'Check su thay doi thong qua thay doi cua Cu Ly ( Chieu dai doan duong)

                .Add("State", System.Type.GetType("System.String"))
                .Add("STT", System.Type.GetType("System.String"))
                .Add("MSVT", System.Type.GetType("System.String"))
                .Add("TenVT", System.Type.GetType("System.String"))
                .Add("DVTinh", System.Type.GetType("System.String"))
                .Add("KLDonVi", System.Type.GetType("System.String"))
                .Add("BacHang", System.Type.GetType("System.String"))
                .Add("HSBacHang", System.Type.GetType("System.String"))

                .Add("NguonMua", System.Type.GetType("System.String"))
                .Add("PhuongTien", System.Type.GetType("System.String"))
                .Add("HSPhuongTien", System.Type.GetType("System.String"))
                .Add("LoaiDuong", System.Type.GetType("System.String"))
                .Add("CuLy", System.Type.GetType("System.String"))
                .Add("TongCuLy", System.Type.GetType("System.String"))

                .Add("CuocCoBan", System.Type.GetType("System.String"))
                .Add("CuocSauThue", System.Type.GetType("System.String"))
                .Add("CuocTruocThue", System.Type.GetType("System.String"))

                .Add("DMNCBocDo", System.Type.GetType("System.String"))
                .Add("CuocNangHa", System.Type.GetType("System.String"))
                .Add("ThanhTienBocDo", System.Type.GetType("System.String"))
                .Add("GiaTB", System.Type.GetType("System.String"))
                .Add("DMHaoHut", System.Type.GetType("System.String"))
                .Add("TThaoHut", System.Type.GetType("System.String"))
                .Add("ChiPhiKhac", System.Type.GetType("System.String"))
                .Add("TongCuoc", System.Type.GetType("System.String"))

                .Add("Nhom", System.Type.GetType("System.String")) 'Danh rieng cho Bao gia nha cung cap, co the la Single, First, Second
                .Add("RowStyle", System.Type.GetType("System.String"))
                .Add("RowIndex", System.Type.GetType("System.Int32")) 'PK
                .Add("Height", System.Type.GetType("System.Int32"))

                .Add("LastTime", System.Type.GetType("System.String"))
                .Add("MoreInfo", System.Type.GetType("System.String"))
            End With
            Dim PKs(0) As DataColumn
            PKs(0) = _Data.Columns.Item("RowIndex")
            ' RowIndex is the primary key, so adding a second row with the same RowIndex throws,
            ' and a row can be looked up by its index.
            _Data.PrimaryKey = PKs
        End Sub

        ''' <summary>
        ''' Builds the same 31-column schema into the caller's variable. It must stay identical to
        ''' the parameterless overload so tables can be exchanged.
        ''' </summary>
        Friend Overloads Sub DataClear(ByRef iData As DataTable)
            iData = New DataTable
            With iData.Columns
                'Ser cac thong tin anh huong den phan Tinh va Show
                'Check su thay doi thong qua thay doi cua Cu Ly ( Chieu dai doan duong)

                .Add("State", System.Type.GetType("System.String"))
                .Add("STT", System.Type.GetType("System.String"))
                .Add("MSVT", System.Type.GetType("System.String"))
                .Add("TenVT", System.Type.GetType("System.String"))
                .Add("DVTinh", System.Type.GetType("System.String"))
                .Add("KLDonVi", System.Type.GetType("System.String"))
                .Add("BacHang", System.Type.GetType("System.String"))
                .Add("HSBacHang", System.Type.GetType("System.String"))

                .Add("NguonMua", System.Type.GetType("System.String"))
                .Add("PhuongTien", System.Type.GetType("System.String"))
                .Add("HSPhuongTien", System.Type.GetType("System.String"))
                .Add("LoaiDuong", System.Type.GetType("System.String"))
                .Add("CuLy", System.Type.GetType("System.String"))
                .Add("TongCuLy", System.Type.GetType("System.String"))

                .Add("CuocCoBan", System.Type.GetType("System.String"))
                .Add("CuocSauThue", System.Type.GetType("System.String"))
                .Add("CuocTruocThue", System.Type.GetType("System.String"))

                .Add("DMNCBocDo", System.Type.GetType("System.String"))
                .Add("CuocNangHa", System.Type.GetType("System.String"))
                .Add("ThanhTienBocDo", System.Type.GetType("System.String"))
                .Add("GiaTB", System.Type.GetType("System.String"))
                .Add("DMHaoHut", System.Type.GetType("System.String"))
                .Add("TThaoHut", System.Type.GetType("System.String"))
                .Add("ChiPhiKhac", System.Type.GetType("System.String"))
                .Add("TongCuoc", System.Type.GetType("System.String"))

                .Add("Nhom", System.Type.GetType("System.String")) 'Danh rieng cho Bao gia nha cung cap, co the la Single, First, Second
                .Add("RowStyle", System.Type.GetType("System.String"))
                .Add("RowIndex", System.Type.GetType("System.Int32")) 'PK
                .Add("Height", System.Type.GetType("System.Int32"))

                .Add("LastTime", System.Type.GetType("System.String"))
                .Add("MoreInfo", System.Type.GetType("System.String"))
            End With
            Dim PKs(0) As DataColumn
            PKs(0) = iData.Columns.Item("RowIndex")
            iData.PrimaryKey = PKs
        End Sub
        ''' <summary>
        ''' Packs 31 values in exactly the column order of DataClear, so position k fills column k.
        ''' Adding or reordering a column needs the same change here. RowIndex and Height arrive as
        ''' strings and must convert to Int32 when the array is added to the table.
        ''' </summary>
        Friend Overrides Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iKLDonVi As String, ByVal iBacHang As String, ByVal iHSBacHang As String, ByVal iNguonMua As String, ByVal iPhuongTien As String, ByVal iHSPhuongTien As String, ByVal iLoaiDuong As String, ByVal iCuLy As String, ByVal iTongCuLy As String, ByVal iCuocCoBan As String, ByVal iCuocSauThue As String, ByVal iCuocTruocThue As String, ByVal iDMNCBocDo As String, ByVal iCuocNangHa As String, ByVal iThanhTienBocDo As String, ByVal iGiaTB As String, ByVal iDMHaoHut As String, ByVal iTTHaoHut As String, ByVal iChiPhiKhac As String, ByVal iTongCuoc As String, ByVal iNhom As String, ByVal iRowStyle As String, ByVal iRowIndex As String, ByVal iHeight As String, ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()
            Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh, iKLDonVi, iBacHang, iHSBacHang, iNguonMua, iPhuongTien, iHSPhuongTien, iLoaiDuong, iCuLy, iTongCuLy, iCuocCoBan, iCuocSauThue, iCuocTruocThue, iDMNCBocDo, iCuocNangHa, iThanhTienBocDo, iGiaTB, iDMHaoHut, iTTHaoHut, iChiPhiKhac, iTongCuoc, iNhom, iRowStyle, iRowIndex, iHeight, iLastTime, iMoreInfo}
        End Function

#End Region

    End Class
End Namespace
