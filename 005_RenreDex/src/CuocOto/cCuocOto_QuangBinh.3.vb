' Implements the context-menu actions of a transport-cost grid whose rows live in the DataTable
' _Data: deleting, hiding and showing rows, copying a route from one material group to others,
' switching the interpolation method, and rebuilding the empty table schema. A material group is
' the set of rows sharing the same MSVT, TenVT and DVTinh values, found with DataTable.Select
' filters in which single quotes are doubled so that names containing apostrophes still parse.
' Actions that change data clone _Data first, make the change, and then store the before and after
' clones in _UnRedo as one undo step. After data changes, CalcAll runs where values depend on
' them, and every action ends with Draw. RowIndex is the table's primary key and the position used
' by RowRemove, ShowHideRows and the selection.
Imports MiraLio
Imports BrameNix
Imports BrameNix.Converts
Imports MiraLio.Interfaces
Imports MiraLio.EtaUnReDo
Imports MiraLio.EtaDataTable
Imports MiraLio.WelroVan
Imports BrameNix.mEnums
Imports BrameNix.EnumDefinition

Namespace CuocOto
    Partial Public Class cCuocOto_QuangBinh
        Inherits cCuocOtoSheet
        Implements iSoltaVex
#Region "Declare"

#End Region

#Region "Menu"

        ''' <summary>
        ''' Deletes the selected rows after a Yes/No confirmation. The table is cloned before the
        ''' removal so the deletion can be undone as a single step.
        ''' </summary>
        Private Sub mnu_XoaDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try

                If Me.RangeSelected Is Nothing Then Exit Sub
                Dim xCauThongBao As String = ""
                ' Adds the plural word to the prompt only when more than one row is selected.
                If Me.RangeSelected.RowCount > 1 Then xCauThongBao = "những "
                If MsgBox("Bạn có chắc chắn muốn xóa " & xCauThongBao & "dòng được chọn?  ", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Dự toán Eta") = MsgBoxResult.Yes Then

                    Dim UnReDo As cEtaUnReDoItem = Nothing

                    ' This before-image must be taken before RowRemove runs. It is paired with the
                    ' after-image stored at the end of the method.
                    UnReDo = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)

                    Me.RowRemove(Me.RangeSelected.RowIndex, Me.RangeSelected.RowCount)
                    ' Collapses the selection to one row because the rows it covered no longer
                    ' exist.
                    Me.RangeSelected.RowCount = 1
                    Me.RefreshScrollMap()

                    Dim GridData = AppMain.CurentHM.GridData_CuocOto(True)

                    Dim f As Graphics = Nothing
                    Me.Draw(f)

                    Me._UnRedo.Store(UnReDo, EtaDataTable.mDataTable.Clone(Me._Data, ""))
                End If
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocVC.mnu_XoaDong_Click", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Hides the selected rows. For example, RowIndex 5 with RowCount 3 gives the inclusive
        ''' range 5 to 7. This handler passes True to ShowHideRows, where mnu_HienDong_Click passes
        ''' False, and it changes no cell values, so no undo step is stored and CalcAll is not
        ''' called.
        ''' </summary>
        Private Sub mnu_AnDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                Me.ShowHideRows(Me.RangeSelected.RowIndex, Me.RangeSelected.RowIndex + Me.RangeSelected.RowCount - 1, True)
                Me.RefreshScrollMap()

                Dim f As Graphics = Nothing
                Me.Draw(f)
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.mnu_AnDong_Click", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Shows rows again. It can widen the range upward and downward so that hidden rows at the
        ''' edges of the selection are included.
        ''' </summary>
        Private Sub mnu_HienDong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                ' If no visible row (Height >= 0) lies above the selection, the selection is
                ' stretched up to row 0. For example, RowIndex 3 with RowCount 2 and only hidden
                ' rows above becomes RowIndex 0 with RowCount 5, so the hidden rows above are
                ' shown too.
                If Me.RangeSelected.RowIndex > 0 Then
                    Dim xDRs() As DataRow = _Data.Select("(RowIndex<" & Me.RangeSelected.RowIndex & ")AND(Height>=0)")
                    If xDRs Is Nothing Then
                        Me.RangeSelected.RowCount += Me.RangeSelected.RowIndex
                        Me.RangeSelected.RowIndex = 0
                    ElseIf xDRs.Length = 0 Then
                        Me.RangeSelected.RowCount += Me.RangeSelected.RowIndex
                        Me.RangeSelected.RowIndex = 0
                    End If
                End If

                Dim xFromRowIndex As Integer = Me.RangeSelected.RowIndex
                Dim xToRowIndex As Integer = Me.RangeSelected.BottomRowIndex
                ' When the selection ends before row 8, the range is extended to LastRowIndex
                ' instead.
                If xToRowIndex < 8 Then xToRowIndex = Me.LastRowIndex
                Me.ShowHideRows(xFromRowIndex, xToRowIndex, False)
                Me.RefreshScrollMap()

                Dim f As Graphics = Nothing
                Me.Draw(f)
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.mnu_HienDong_Click", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Makes the target group VTDRs take the route of the source group NguonDRs. It first
        ''' resizes the target group to the source's row count, then copies NguonMua, PhuongTien,
        ''' HSPhuongTien, LoaiDuong and CuLy row by row in RowIndex order.
        ''' </summary>
        Private Sub GanCungDuong(ByVal NguonDRs() As DataRow, ByVal VTDRs() As DataRow)
            Try
                If VTDRs Is Nothing Then Exit Sub

                ' Makes the target group the same length as the source group. For example, 4
                ' target rows and 2 source rows give 2, so the group's last two rows are
                ' removed; 2 target rows and 5 source rows give -3, so three rows are added.
                Dim xChenhLech As Integer = VTDRs.Length - NguonDRs.Length
                If xChenhLech > 0 Then
                    ' Removes the surplus rows, working from the group's last row back to index
                    ' NguonDRs.Length, so the first rows of the group are the ones kept.
                    For i As Integer = VTDRs.Length - 1 To NguonDRs.Length Step -1
                        Me.RowRemove(CInt(VTDRs(i)("RowIndex")), 1)
                    Next
                    Me.RangeSelected.RowCount = 1
                    Me.RefreshScrollMap()
                ElseIf xChenhLech < 0 Then
                    For i As Integer = 1 To -xChenhLech
                        ' Each missing row is inserted at the group's first RowIndex by
                        ' ThemDongCuoc.
                        Me.ThemDongCuoc(CInt(VTDRs(0)("RowIndex")), False)
                    Next
                End If
                ' The group is queried again because the inserts and removals have changed which
                ' rows exist. Sorting by RowIndex lets the i-th target row pair with the i-th
                ' source row, which the source queries also sort by RowIndex.
                VTDRs = Me._Data.Select("(MSVT='" & ToStr(VTDRs(0)("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" & ToStr(VTDRs(0)("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & ToStr(VTDRs(0)("DVTinh"), "").Replace("'", "''") & "')", "RowIndex")

                If VTDRs Is Nothing Then Exit Sub
                ' Values are copied only when the sizes now match. Otherwise the group is left
                ' with its new row count but its old route values.
                If VTDRs.Length = NguonDRs.Length Then
                    For i As Integer = 0 To NguonDRs.Length - 1
                        VTDRs(i)("NguonMua") = NguonDRs(i)("NguonMua")
                        VTDRs(i)("PhuongTien") = NguonDRs(i)("PhuongTien")
                        VTDRs(i)("HSPhuongTien") = NguonDRs(i)("HSPhuongTien")
                        VTDRs(i)("LoaiDuong") = NguonDRs(i)("LoaiDuong")
                        VTDRs(i)("CuLy") = NguonDRs(i)("CuLy")
                    Next
                End If
                ' Commits the edits so the rows no longer show as modified. Callers run
                ' AcceptChanges again after CalcAll.
                Me._Data.AcceptChanges()
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.GanCungDuong", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Copies the route of the selected material from another work item, iHMIndex, into this
        ''' grid. It returns False for a negative index, the current item, an index past the end of
        ''' HangMucs, no selection, no stored data, or no matching source rows. It returns True once
        ''' the copy has been attempted, even if no group changed.
        ''' </summary>
        Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean
            Try
                If iHMIndex < 0 Then Return False
                If iHMIndex = AppMain.HMIndex Then Return False
                If iHMIndex > AppMain.MyCT.HangMucs.Count - 1 Then Return False

                If Me.RangeSelected Is Nothing Then Return False

                Dim xDR As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                If xDR Is Nothing Then Return False

                ' Each key part is passed through WelroVan.Range before use. MSVT is trimmed and
                ' upper-cased, while TenVT and DVTinh are only trimmed.
                Dim xMSVT As String = ToStr((New WelroVan.Range(1, 1, ToStr(xDR("MSVT"), ""))).Value, "").Trim.ToUpper
                Dim xTenVT As String = ToStr((New WelroVan.Range(1, 1, ToStr(xDR("TenVT"), ""))).Value, "").Trim
                Dim xDVTinh As String = ToStr((New WelroVan.Range(1, 1, ToStr(xDR("DVTinh"), ""))).Value, "").Trim

                Dim xVTDRs() As DataRow = Me._Data.Select("(MSVT='" & xMSVT.Replace("'", "''") & "')AND(TenVT='" & xTenVT.Replace("'", "''") & "')AND(DVTinh='" & xDVTinh.Replace("'", "''") & "')", "RowIndex")
                If xVTDRs Is Nothing Then Return False

                Dim xDataTable As DataTable = Nothing
                If AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False) Is Nothing Then Return False
                ' The other item's stored grid data is a compressed string. It is decompressed and
                ' rebuilt into a separate DataTable, so that item's own grid is only read here.
                xDataTable = EtaMDB.MDBFunctions.Str2DataTable(FenveVia.Compression.CompressFuns.DeCompressString(AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False)("Data", "", True), ""))
                If xDataTable Is Nothing Then Return False

                ' Source rows are the other item's rows with the same MSVT, TenVT and DVTinh,
                ' ordered by RowIndex.
                Dim xNguonDRs() As DataRow = xDataTable.Select("(MSVT='" & xMSVT.Replace("'", "''") & "')AND(TenVT='" & xTenVT.Replace("'", "''") & "')AND(DVTinh='" & xDVTinh.Replace("'", "''") & "')", "RowIndex")
                If xNguonDRs Is Nothing Then Return False
                If xNguonDRs.Length = 0 Then Return False

                Dim xKey As String
                ' Collects the numbered rows (STT not empty) inside the selection and records each
                ' distinct material key once. A material spanning several selected rows is
                ' therefore processed once rather than once per row.
                xVTDRs = Me._Data.Select("(STT<>'')AND(RowIndex>=" & Me.RangeSelected.RowIndex & ")AND(RowIndex<=" & Me.RangeSelected.BottomRowIndex & ")", "RowIndex")
                Dim xHash As New Hashtable

                Dim xSplit() As String
                If xVTDRs IsNot Nothing Then
                    For i As Integer = 0 To xVTDRs.Length - 1
                        Dim xDataRow As DataRow = xVTDRs(i)
                        xKey = ToStr(MiraLio.Converts.GetCellValue(xVTDRs(i), Me.ColIndex_MSVT, "", False), "").Trim.ToUpper
                        ' The key joins upper-cased MSVT, TenVT and DVTinh with sp_iDataRow, the
                        ' same separator that is split on below.
                        xKey = xKey & ConstDefinition.sp_iDataRow & ToStr(MiraLio.Converts.GetCellValue(xVTDRs(i), Me.ColIndex_TenVT, "", False), "")
                        xKey = xKey & ConstDefinition.sp_iDataRow & ToStr(MiraLio.Converts.GetCellValue(xVTDRs(i), Me.ColIndex_DVTinh, "", False), "")
                        If Not xHash.ContainsKey(xKey) Then xHash.Add(xKey, "")
                    Next i
                End If

                Dim xUnReDo As cEtaUnReDoItem = Nothing
                ' Snapshot before any group is changed, so all the groups copied by this call undo
                ' together.
                xUnReDo = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)

                For Each xKey In xHash.Keys
                    xSplit = Split(xKey, ConstDefinition.sp_iDataRow)
                    ' A key whose parts contain the separator splits into more than three pieces
                    ' and is skipped.
                    If xSplit.Length = 3 Then
                        xVTDRs = Me._Data.Select("(MSVT='" & xSplit(0).Replace("'", "''") & "')AND(TenVT='" & xSplit(1).Replace("'", "''") & "')AND(DVTinh='" & xSplit(2).Replace("'", "''") & "')", "RowIndex")
                        Me.GanCungDuong(xNguonDRs, xVTDRs)
                    End If
                Next
                ' Recalculates once, after all groups have been resized and filled, rather than
                ' once per group.
                Me.CalcAll()
                Me._Data.AcceptChanges()

                Dim f As Graphics = Nothing
                Me.Draw(f)

                Me._UnRedo.Store(xUnReDo, EtaDataTable.mDataTable.Clone(Me._Data, ""))

                xDataTable = Nothing
                xNguonDRs = Nothing
                xVTDRs = Nothing
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copies a route within this grid. The source is the material named in the clicked item's
        ''' Tag, which mnu_CopyCungDuong_DropDownOpening sets to the MSVT, TenVT and DVTinh key. The
        ''' targets are every distinct material with numbered rows inside the selection, handled the
        ''' same way as in CopyCungDuongTuHMKhac.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                Dim xKey As String = ToStr(e.ClickedItem.Tag, "")
                If xKey = "" Then Exit Sub
                Dim xSplit() As String = Split(xKey, ConstDefinition.sp_iDataRow)

                ' Tags that do not split into exactly three parts are ignored.
                If xSplit.Length <> 3 Then Exit Sub

                If Me._Data Is Nothing Then Exit Sub
                Dim xNguonDRs() As DataRow = Me._Data.Select("(MSVT='" & xSplit(0).Replace("'", "''") & "')AND(TenVT='" & xSplit(1).Replace("'", "''") & "')AND(DVTinh='" & xSplit(2).Replace("'", "''") & "')", "RowIndex")
                If xNguonDRs Is Nothing Then Exit Sub
                If xNguonDRs.Length = 0 Then Exit Sub

                Dim xDR As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                If xDR Is Nothing Then Exit Sub

                Dim xVTDRs() As DataRow = Me._Data.Select("(MSVT='" & ToStr(xDR("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" & ToStr(xDR("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & ToStr(xDR("DVTinh"), "").Replace("'", "''") & "')", "RowIndex")
                If xVTDRs Is Nothing Then Exit Sub
                ' Target groups come from the selected range, not from the single material at the
                ' selection's first row.
                xVTDRs = Me._Data.Select("(STT<>'')AND(RowIndex>=" & Me.RangeSelected.RowIndex & ")AND(RowIndex<=" & Me.RangeSelected.BottomRowIndex & ")", "RowIndex")
                Dim xHash As New Hashtable

                If xVTDRs IsNot Nothing Then
                    For i As Integer = 0 To xVTDRs.Length - 1
                        Dim xDataRow As DataRow = xVTDRs(i)
                        xKey = ToStr(MiraLio.Converts.GetCellValue(xVTDRs(i), Me.ColIndex_MSVT, "", False), "").Trim.ToUpper
                        xKey = xKey & ConstDefinition.sp_iDataRow & ToStr(MiraLio.Converts.GetCellValue(xVTDRs(i), Me.ColIndex_TenVT, "", False), "")
                        xKey = xKey & ConstDefinition.sp_iDataRow & ToStr(MiraLio.Converts.GetCellValue(xVTDRs(i), Me.ColIndex_DVTinh, "", False), "")
                        If Not xHash.ContainsKey(xKey) Then xHash.Add(xKey, "")
                    Next i
                End If

                Dim xUnReDo As cEtaUnReDoItem = Nothing
                xUnReDo = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)
                ' If the selection includes the source material itself, GanCungDuong receives that
                ' group as both source and target.
                For Each xKey In xHash.Keys
                    xSplit = Split(xKey, ConstDefinition.sp_iDataRow)
                    If xSplit.Length = 3 Then
                        xVTDRs = Me._Data.Select("(MSVT='" & xSplit(0).Replace("'", "''") & "')AND(TenVT='" & xSplit(1).Replace("'", "''") & "')AND(DVTinh='" & xSplit(2).Replace("'", "''") & "')", "RowIndex")
                        Me.GanCungDuong(xNguonDRs, xVTDRs)
                    End If
                Next
                Me.CalcAll()
                Me._Data.AcceptChanges()

                Dim f As Graphics = Nothing
                Me.Draw(f)

                Me._UnRedo.Store(xUnReDo, EtaDataTable.mDataTable.Clone(Me._Data, ""))
            Catch ex As Exception
                mEEr.Report(ex, "cCuoc89.mnu_CopyCungDuong_DropDownItemClicked", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the drop-down each time it opens, with one item per entry in DSVLs except the
        ''' material at the selected row. Each item shows TenVT as its text and carries the full key
        ''' in Tag for the click handler.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
            Try
                mnu_CopyCungDuong.DropDownItems.Clear()
                If Me.RangeSelected Is Nothing Then Exit Sub
                If Me.RangeSelected.RowIndex < 0 Then Exit Sub

                Dim xDR As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                If xDR Is Nothing Then Exit Sub
                Dim xMSVT As String = ToStr(xDR("MSVT"), "").Trim.ToUpper
                Dim xTenVT As String = ToStr(xDR("TenVT"), "").Trim
                Dim xDVTinh As String = ToStr(xDR("DVTinh"), "").Trim

                Dim xDSVLCT As Hashtable = Me.DSVLs

                Dim xKeys() As String

                If xDSVLCT Is Nothing Then Exit Sub
                ' With one entry or none there is no material other than the current one to copy
                ' from.
                If xDSVLCT.Count <= 1 Then Exit Sub

                ReDim xKeys(xDSVLCT.Count - 1)
                xDSVLCT.Keys.CopyTo(xKeys, 0)
                ' Keys are sorted so that the menu order stays stable, since Hashtable key order
                ' is not defined.
                Array.Sort(xKeys)

                Dim xSplit() As String
                With mnu_CopyCungDuong.DropDownItems
                    For i As Integer = 0 To xKeys.Length - 1
                        ' The current row's key is built as trimmed upper MSVT, TenVT and DVTinh
                        ' joined by sp_iDataRow, and any DSVLs key equal to it is left out.
                        If xKeys(i) <> xMSVT & ConstDefinition.sp_iDataRow & xTenVT & ConstDefinition.sp_iDataRow & xDVTinh Then
                            xSplit = Split(xKeys(i), ConstDefinition.sp_iDataRow)
                            If xSplit.Length = 3 Then
                                .Add(xSplit(1)).Tag = xKeys(i)
                            End If
                        End If
                    Next i
                End With
            Catch ex As Exception

            End Try
        End Sub

        Friend Function RowMaps_Find(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String) As Integer
            Return _RowMaps_Find(MSVT, TenVT, DVTinh)
        End Function

        ''' <summary>
        ''' Looks up a value in RowMaps by narrowing its keys with VB Filter, which keeps keys
        ''' containing a substring. MSVT is matched as MSVT followed by the separator. TenVT and
        ''' DVTinh are trimmed, lower-cased and wrapped in separators on both sides. An empty
        ''' argument skips its filter, so with all three empty the first key's value is returned.
        ''' </summary>
        Private Function _RowMaps_Find(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String) As Integer
            Try
                If Me.RowMaps Is Nothing Then Return 0
                If Me.RowMaps.Count = 0 Then Return 0
                Dim xKeys() As String
                ReDim xKeys(Me.RowMaps.Count - 1)
                Me.RowMaps.Keys.CopyTo(xKeys, 0)
                If MSVT <> "" Then
                    xKeys = Filter(xKeys, MSVT & ConstDefinition.sp_iDataRow, True)
                End If
                If TenVT <> "" Then
                    xKeys = Filter(xKeys, ConstDefinition.sp_iDataRow & TenVT.Trim.ToLower & ConstDefinition.sp_iDataRow, True)
                End If
                If DVTinh <> "" Then
                    xKeys = Filter(xKeys, ConstDefinition.sp_iDataRow & DVTinh.Trim.ToLower & ConstDefinition.sp_iDataRow, True)
                End If
                ' Takes the first surviving key in Hashtable order. If several keys match, which
                ' one is returned is not defined. The method returns 0 when none match, when
                ' RowMaps is empty, or on error.
                If xKeys.Length > 0 Then
                    Return CInt(Me.RowMaps(xKeys(0)))
                Else
                    Return 0
                End If
            Catch ex As Exception
                mEEr.Report(ex, "GridGiaVL._RowMaps_Find", "", Nothing)
                Return 0
            End Try
        End Function
#End Region

        ''' <summary>
        ''' Switches the rate interpolation method from the menu check state, saves it, recalculates
        ''' and redraws. It does nothing until both the sheet and the application have finished
        ''' loading.
        ''' </summary>
        Private Sub mnu_NoiSuyGiaCuoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.Click
            Try
                If Me.MeLoadOK = False Then Exit Sub
                If AppMain.StartUpOK = False Then Exit Sub
                Me.CMS_Main.Close()
                If mnu_NoiSuyGiaCuoc.Checked Then
                    ' Checked selects TuyenTinh; unchecked selects Can_Duoi.
                    Me.PPNoiSuy = mEnums.PPNoiSuyEnum.TuyenTinh
                Else
                    Me.PPNoiSuy = mEnums.PPNoiSuyEnum.Can_Duoi
                End If
                ' Saves the enum's name under PPNoiSuy in Infos. The CheckedChanged handler sets
                ' the method without saving it.
                Me.Infos("PPNoiSuy", "", True) = Me.PPNoiSuy.ToString()

                Me.CalcAll()

                Dim f As Graphics = Nothing
                Me.Draw(f)
            Catch ex As Exception
                mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_Click", "", Nothing)
            End Try
        End Sub

        Private Sub mnu_NoiSuyGiaCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.CheckedChanged
            Try
                If Me.MeLoadOK = False Then Exit Sub
                If AppMain.StartUpOK = False Then Exit Sub
                ' Acts only while the context menu is open, so check-state changes made from code
                ' while the menu is closed do not trigger a recalculation.
                If Me.CMS_Main.Visible = False Then Exit Sub
                Me.CMS_Main.Close()
                If mnu_NoiSuyGiaCuoc.Checked Then
                    Me.PPNoiSuy = mEnums.PPNoiSuyEnum.TuyenTinh
                Else
                    Me.PPNoiSuy = mEnums.PPNoiSuyEnum.Can_Duoi
                End If

                Me.CalcAll()

                Dim f As Graphics = Nothing
                Me.Draw(f)
            Catch ex As Exception
                mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_CheckedChanged", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces _Data with a new, empty table that has this sheet's column set, dropping all
        ''' rows. Every column holds strings except RowIndex and Height, which are Int32 so that
        ''' filters such as RowIndex &lt; n and Height &gt;= 0, and sorting by RowIndex, compare
        ''' numbers.
        ''' </summary>
        Friend Overrides Sub DataClear()
            Me._Data = New DataTable
            With Me._Data.Columns
                .Add("State", Type.GetType("System.String"))
                .Add("STT", Type.GetType("System.String"))
                .Add("MSVT", Type.GetType("System.String"))
                .Add("TenVT", Type.GetType("System.String"))
                .Add("DVTinh", Type.GetType("System.String"))
                .Add("KLDonVi", Type.GetType("System.String"))

                .Add("BacHang", Type.GetType("System.String"))
                .Add("HSBacHang", Type.GetType("System.String"))
                .Add("NguonMua", Type.GetType("System.String"))
                .Add("GiaMua", Type.GetType("System.String"))
                .Add("TyLeKL", Type.GetType("System.String"))

                .Add("PhuongTien", Type.GetType("System.String"))
                .Add("HSPhuongTien", Type.GetType("System.String"))
                .Add("LoaiDuong", Type.GetType("System.String"))
                .Add("CuLy", Type.GetType("System.String"))
                .Add("TongCuLy", Type.GetType("System.String"))
                .Add("CuocCoBan", Type.GetType("System.String"))

                .Add("CPKhac", Type.GetType("System.String"))
                .Add("ThanhTienVC", Type.GetType("System.String"))
                .Add("TongChiPhiVC", Type.GetType("System.String"))
                .Add("TC_DMBocXep", Type.GetType("System.String"))
                .Add("TC_TTBocXep", Type.GetType("System.String"))
                .Add("TC_DMHaoHut", Type.GetType("System.String"))
                .Add("TC_TTHaoHut", Type.GetType("System.String"))
                .Add("TC_TongCP", Type.GetType("System.String"))

                .Add("GiaVLDenChanCT", Type.GetType("System.String"))
                .Add("GiaVLBQDenChanCT", Type.GetType("System.String"))

                .Add("HT_DMBocXep", Type.GetType("System.String"))
                .Add("HT_TTBocXep", Type.GetType("System.String"))
                .Add("HT_DMHaoHut", Type.GetType("System.String"))
                .Add("HT_TTHaoHut", Type.GetType("System.String"))
                .Add("HT_HinhThuc", Type.GetType("System.String"))
                .Add("HT_CuLy", Type.GetType("System.String"))
                .Add("HT_DM10mDau", Type.GetType("System.String"))
                .Add("HT_DM10mTiep", Type.GetType("System.String"))
                .Add("HT_ThanhTien", Type.GetType("System.String"))
                .Add("HT_CongCP", Type.GetType("System.String"))

                .Add("GiaVLDenHT", Type.GetType("System.String"))
                .Add("Nhom", Type.GetType("System.String"))
                .Add("RowStyle", Type.GetType("System.String"))
                .Add("RowIndex", Type.GetType("System.Int32"))
                .Add("Height", Type.GetType("System.Int32"))
                .Add("LastTime", Type.GetType("System.String"))
                .Add("MoreInfo", Type.GetType("System.String"))
            End With
            ' With RowIndex as the primary key, no two rows can share a RowIndex. Adding a
            ' duplicate throws an exception.
            Me._Data.PrimaryKey = New DataColumn() {Me._Data.Columns("RowIndex")}
        End Sub
    End Class
End Namespace
