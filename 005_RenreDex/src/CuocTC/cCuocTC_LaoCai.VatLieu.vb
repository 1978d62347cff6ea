' Partial code of a grid class whose rows live in the DataTable _Data, keyed by RowIndex. It lets
' the user copy the HinhThucVC, CuLy and related columns from one material's rows onto the rows of
' other materials. Both copy paths collect distinct material keys from the selected rows, where a
' key is MSVT, TenVT and DVTinh joined by sp_iDataRow. They then snapshot the table for undo, call
' GanCungDuong once per key, and finally recalculate, commit, redraw and store the after-snapshot.
' RowAdd and RowRemove shift RowIndex on later rows so the primary key stays unique, and
' FillDataRow adds a material row with default values.
Option Strict Off
Option Explicit On

Imports MiraLio
Imports BrameNix
Imports RenreDex.EtaMDB
Imports RenreDex.EtaMDB.MDBFunctions
Imports FenveVia.Compression

Namespace CuocTC


    Partial Public Class cCuocTC_LaoCai
        Inherits cCuocTCSheet
        Implements MiraLio.Interfaces.iSoltaVex

        ''' <summary>
        ''' Makes the target material's rows (VTDRs) match the source rows (NguonDRs) in count, then
        ''' copies column values row by row in RowIndex order. Example: with 3 target rows and 2
        ''' source rows, one surplus row is removed and the remaining two receive source rows 0 and
        ''' 1.
        ''' </summary>
        Private Sub GanCungDuong(ByVal NguonDRs() As System.Data.DataRow, ByVal VTDRs() As System.Data.DataRow)


            Try

                If VTDRs Is Nothing Then Exit Sub
                ' A positive difference means the target has surplus rows and a negative one means
                ' it has too few. A difference of zero skips straight to copying.
                Dim iDistance As Integer = VTDRs.Length - NguonDRs.Length
                If iDistance > 0 Then
                    ' Removes iDistance consecutive indexes, starting at the first target row past
                    ' the source count. For example, target rows at 10, 11 and 12 with 2 source
                    ' rows remove index 12 only.
                    RowRemove(VTDRs(NguonDRs.Length).Item("RowIndex"), iDistance)
                    ' The target material's extra rows have just been removed, and the selection
                    ' is reset to one row.
                    RangeSelected.RowCount = 1
                    RefreshScrollMap()
                ElseIf iDistance < 0 Then
                    ' For example, 1 target row and 3 source rows run this loop twice, each time
                    ' calling ThemDongCuoc at the first target row's index.
                    For jRowCount As Integer = 1 To -iDistance
                        ThemDongCuoc(VTDRs(0).Item("RowIndex"), False)
                    Next

                End If
                ' The VTDRs array is stale after rows were removed or added, so the material's
                ' rows are queried again by the first row's key. The single quotes are doubled so
                ' the value stays inside the filter's string literal.
                VTDRs = _Data.Select("(MSVT='" &
                                     BrameNix.Converts.ToStr(VTDRs(0).Item("MSVT"), "").Replace("'", "''") & "')AND(TenVT='" _
                                     & BrameNix.Converts.ToStr(VTDRs(0).Item("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & BrameNix.Converts.ToStr(VTDRs(0).Item("DVTinh"), "").Replace("'", "''") & "')", "RowIndex")
                If VTDRs Is Nothing Then Exit Sub
                ' Copying happens only when the fresh query returns exactly as many rows as the
                ' source; otherwise the method returns with nothing copied.
                If VTDRs.Length <> NguonDRs.Length Then Exit Sub
                For iRow As Integer = 0 To NguonDRs.Length - 1
                    With VTDRs(iRow)


                        ' The optional columns are copied only when both tables contain them, so a
                        ' schema without them, such as the one built by DataClear, still works.
                        ' HinhThucVC and CuLy are always copied.
                        If .Table.Columns.Contains("NguonMua") AndAlso NguonDRs(iRow).Table.Columns.Contains("NguonMua") Then .Item("NguonMua") = NguonDRs(iRow).Item("NguonMua")

                        .Item("HinhThucVC") = NguonDRs(iRow).Item("HinhThucVC")
                        If .Table.Columns.Contains("HSHinhThucVC") AndAlso NguonDRs(iRow).Table.Columns.Contains("HSHinhThucVC") Then .Item("HSHinhThucVC") = NguonDRs(iRow).Item("HSHinhThucVC")

                        If .Table.Columns.Contains("DiaHinh") AndAlso NguonDRs(iRow).Table.Columns.Contains("DiaHinh") Then .Item("DiaHinh") = NguonDRs(iRow).Item("DiaHinh")
                        If .Table.Columns.Contains("HSDiaHinh") AndAlso NguonDRs(iRow).Table.Columns.Contains("HSDiaHinh") Then .Item("HSDiaHinh") = NguonDRs(iRow).Item("HSDiaHinh")

                        .Item("CuLy") = NguonDRs(iRow).Item("CuLy")

                    End With
                Next
                ' Commits the edits so the later undo snapshot and recalculation see them as
                ' unchanged rows.
                _Data.AcceptChanges()

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.GanCungDuong")
            End Try
        End Sub
        ''' <summary>
        ''' Copies the rows of the active row's material, taken from another item's stored grid,
        ''' onto every material in the current selection. It returns False when the index is
        ''' negative, equals the current HMIndex, or is past the last item, when nothing is
        ''' selected, or when the source has no matching rows.
        ''' </summary>
        Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean

            Try

                Dim VTSplit() As String
                If iHMIndex < 0 Then Return False
                If iHMIndex = HMIndex Then Return False
                If iHMIndex > MyCT.HangMucs.Count - 1 Then Return False
                If RangeSelected Is Nothing Then Return False

                Dim iDR As DataRow = DataRow(RangeSelected.RowIndex)
                If iDR Is Nothing Then Return False
                ' MSVT is trimmed and upper-cased, while TenVT and DVTinh are only trimmed. The
                ' same normalisation is used when the selection keys are built below.
                Dim iMSVT As String = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(iDR.Item("MSVT"), "")).Value, "").Trim.ToUpper
                Dim iTenVT As String = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(iDR.Item("TenVT"), "")).Value, "").Trim
                Dim iDVTinh As String = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(iDR.Item("DVTinh"), "")).Value, "").Trim
                Dim iDRs() As DataRow = _Data.Select("(MSVT='" & iMSVT.Replace("'", "''") & "')" & "AND(TenVT='" & iTenVT.Replace("'", "''") & "')AND(DVTinh='" & iDVTinh.Replace("'", "''") & "')", "RowIndex")
                If iDRs Is Nothing Then Return False


                Dim _SourceData As DataTable = Nothing
                If MyCT.HangMucs.Item(iHMIndex).GridData_CuocTC Is Nothing Then Return False
                ' The other item's stored grid text is decompressed and parsed into a separate
                ' table, so reading the source never touches _Data.
                _SourceData = Str2DataTable(CompressFuns.DeCompressString(MyCT.HangMucs.Item(iHMIndex).GridData_CuocTC.Item("Data", "", True), ""))
                If _SourceData Is Nothing Then Return False

                Dim iSourceDRs() As DataRow = _SourceData.Select("(MSVT='" & iMSVT.Replace("'", "''") & "')" & "AND(TenVT='" & iTenVT.Replace("'", "''") & "')AND(DVTinh='" & iDVTinh.Replace("'", "''") & "')", "RowIndex")
                If iSourceDRs Is Nothing Then Return False
                If iSourceDRs.Length = 0 Then Return False


                Dim iDVT As String

                ' Only rows with a non-empty STT between the selection's top and bottom RowIndex
                ' contribute a material key.
                Dim iSelDRs() As DataRow = _Data.Select("(STT<>'')AND(RowIndex>=" &
                                       RangeSelected.RowIndex & ")AND(RowIndex<=" &
                                       RangeSelected.BottomRowIndex & ")", "RowIndex")
                ' Used as a set: each material appears once even if the selection covers several
                ' of its rows, so GanCungDuong runs once per material.
                Dim KeepVTCuoc As New Hashtable


                If Not iSelDRs Is Nothing Then
                    For I As Integer = 0 To iSelDRs.Length - 1
                        Dim iDR1 As DataRow = iSelDRs(I)
                        iDVT = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iSelDRs(I), ColIndex_MSVT, "", False), "").Trim.ToUpper
                        iDVT &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iSelDRs(I), ColIndex_TenVT, "", False), "")
                        iDVT &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iSelDRs(I), ColIndex_DVTinh, "", False), "")

                        If Not KeepVTCuoc.ContainsKey(iDVT) Then
                            KeepVTCuoc.Add(iDVT, "")
                        End If
                    Next
                End If

                Dim _UnRedoItem As EtaUnReDo.cEtaUnReDoItem = Nothing

                _UnRedoItem = New EtaUnReDo.cEtaUnReDoItem("", EtaUnReDo.enuType.DataTable, "", "", EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)
                For Each iDVT In KeepVTCuoc.Keys
                    VTSplit = Split(iDVT, BrameNix.ConstDefinition.sp_iDataRow)
                    ' A key that does not split into exactly three parts is skipped. This happens,
                    ' for example, when a name itself contains the separator.
                    If VTSplit.Length = 3 Then
                        iSelDRs = _Data.Select("(MSVT='" & VTSplit(0).Replace("'", "''") & "')" & "AND(TenVT='" & VTSplit(1).Replace("'", "''") & "')AND(DVTinh='" & VTSplit(2).Replace("'", "''") & "')", "RowIndex")
                        GanCungDuong(iSourceDRs, iSelDRs)
                    End If
                Next

                ' Recalculation runs only after all materials are copied, then the result is
                ' committed, redrawn and recorded for undo in that order.
                CalcAll()
                _Data.AcceptChanges()
                Draw()
                _UnRedo.Store(_UnRedoItem, EtaDataTable.mDataTable.Clone(_Data))
                _SourceData = Nothing
                iSourceDRs = Nothing
                iSelDRs = Nothing
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac")
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Does the same copy as CopyCungDuongTuHMKhac, but the source material comes from the
        ''' clicked submenu item's Tag and its rows are read from _Data itself. The Tag holds a full
        ''' three-part key set by the DropDownOpening handler.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownItemClicked(ByVal sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
            Try
                If RangeSelected Is Nothing Then Exit Sub
                Dim iRangeText As String = BrameNix.Converts.ToStr(e.ClickedItem.Tag, "")
                If iRangeText = "" Then Exit Sub
                Dim VTSplit() As String = Split(iRangeText, BrameNix.ConstDefinition.sp_iDataRow)
                If VTSplit.Length <> 3 Then Exit Sub
                If _Data Is Nothing Then Exit Sub

                Dim iSourceDRs() As DataRow = _Data.Select("(MSVT='" & VTSplit(0).Replace("'", "''") & "')AND(TenVT='" & VTSplit(1).Replace("'", "''") & "')AND(DVTinh='" & VTSplit(2).Replace("'", "''") & "')", "RowIndex")
                If iSourceDRs Is Nothing Then Exit Sub
                If iSourceDRs.Length = 0 Then Exit Sub
                Dim iDR As DataRow = DataRow(RangeSelected.RowIndex)
                If iDR Is Nothing Then Exit Sub
                ' This query only has to be non-null to continue; its rows are not used
                ' afterwards.
                Dim iDRs() As DataRow = _Data.Select("(MSVT='" & BrameNix.Converts.ToStr(iDR.Item("MSVT"), "").Replace("'", "''") & "')" & "AND(TenVT='" _
                & BrameNix.Converts.ToStr(iDR.Item("TenVT"), "").Replace("'", "''") & "')AND(DVTinh='" & BrameNix.Converts.ToStr(iDR.Item("DVTinh"), "").Replace("'", "''") & "')", "RowIndex")
                If iDRs Is Nothing Then Exit Sub


                Dim iDVT As String

                ' Collects each distinct material in the selection, using the same key format as
                ' the menu Tags and DSVLs.
                Dim iSelDRs() As DataRow = _Data.Select("(STT<>'')AND(RowIndex>=" &
                                       RangeSelected.RowIndex & ")AND(RowIndex<=" &
                                       RangeSelected.BottomRowIndex & ")", "RowIndex")
                Dim KeepVTCuoc As New Hashtable


                If Not iSelDRs Is Nothing Then
                    For I As Integer = 0 To iSelDRs.Length - 1
                        Dim iDR1 As DataRow = iSelDRs(I)
                        iDVT = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iSelDRs(I), ColIndex_MSVT, "", False), "").Trim.ToUpper
                        iDVT &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iSelDRs(I), ColIndex_TenVT, "", False), "")
                        iDVT &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(iSelDRs(I), ColIndex_DVTinh, "", False), "")

                        If Not KeepVTCuoc.ContainsKey(iDVT) Then
                            KeepVTCuoc.Add(iDVT, "")
                        End If
                    Next
                End If

                Dim _UnRedoItem As EtaUnReDo.cEtaUnReDoItem = Nothing

                ' The snapshot is taken before GanCungDuong adds or removes rows, so undo restores
                ' the whole table, including the row count.
                _UnRedoItem = New EtaUnReDo.cEtaUnReDoItem("", EtaUnReDo.enuType.DataTable, "", "", EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)
                For Each iDVT In KeepVTCuoc.Keys
                    VTSplit = Split(iDVT, BrameNix.ConstDefinition.sp_iDataRow)
                    If VTSplit.Length = 3 Then
                        iSelDRs = _Data.Select("(MSVT='" & VTSplit(0).Replace("'", "''") & "')" & "AND(TenVT='" & VTSplit(1).Replace("'", "''") & "')AND(DVTinh='" & VTSplit(2).Replace("'", "''") & "')", "RowIndex")
                        GanCungDuong(iSourceDRs, iSelDRs)
                    End If
                Next

                CalcAll()
                _Data.AcceptChanges()
                Draw()
                _UnRedo.Store(_UnRedoItem, EtaDataTable.mDataTable.Clone(_Data))

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuoc89.mnu_CopyCungDuong_DropDownItemClicked")
            End Try
        End Sub
        ''' <summary>
        ''' Rebuilds the submenu every time it opens. It lists each material from DSVLs() in sorted
        ''' key order, except the active row's own material.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownOpening(ByVal sender As Object, e As System.EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
            Dim mnuItem As ToolStripItem
            Try

                ' Clearing first means an early return leaves an empty submenu rather than stale
                ' entries.
                mnu_CopyCungDuong.DropDownItems.Clear()

                If RangeSelected Is Nothing Then Return
                If RangeSelected.RowIndex < 0 Then Return
                Dim iDR As DataRow = DataRow(RangeSelected.RowIndex)
                If iDR Is Nothing Then Return
                Dim iMSVT As String = BrameNix.Converts.ToStr(iDR.Item("MSVT"), "").Trim.ToUpper
                Dim iTenVT As String = BrameNix.Converts.ToStr(iDR.Item("TenVT"), "").Trim
                Dim iDVTinh As String = BrameNix.Converts.ToStr(iDR.Item("DVTinh"), "").Trim

                Dim iTable As Hashtable = DSVLs()

                If iTable Is Nothing Then Return
                ' With one entry or none, there is no other material to copy from, so the submenu
                ' stays empty.
                If iTable.Count <= 1 Then Return

                Dim iKeys(iTable.Count - 1) As String
                iTable.Keys.CopyTo(iKeys, 0)
                Array.Sort(iKeys)
                Dim VTSplit() As String
                With mnu_CopyCungDuong.DropDownItems

                    For I As Integer = 0 To iKeys.Length - 1
                        ' Skips the entry whose key equals the active row's normalised key, so a
                        ' material is never offered as its own source.
                        If iKeys(I) = iMSVT & BrameNix.ConstDefinition.sp_iDataRow & iTenVT & BrameNix.ConstDefinition.sp_iDataRow & iDVTinh Then Continue For
                        VTSplit = Split(iKeys(I), BrameNix.ConstDefinition.sp_iDataRow)
                        If VTSplit.Length = 3 Then
                            ' The item shows only TenVT, while the Tag keeps the full key that the
                            ' click handler splits back into three parts.
                            mnuItem = .Add(VTSplit(1))
                            mnuItem.Tag = iKeys(I)
                        End If
                    Next
                End With
            Catch ex As Exception
                ' Any error leaves the submenu as built so far, without reporting.
                Return
            End Try
        End Sub
        ''' <summary>
        ''' Ignored until both MeLoadOK and StartUpOK are set. Otherwise it closes the context menu,
        ''' copies the item's checked state into UseROUNDUP, then recalculates, redraws and
        ''' refreshes the selection state.
        ''' </summary>
        Private Sub mnu_UseROUNDUP_Click(sender As Object, e As EventArgs) Handles mnu_UseROUNDUP.Click
            Try
                If Not MeLoadOK Then Exit Sub
                If StartUpOK = False Then Exit Sub
                CMS_Main.Close()
                UseROUNDUP = mnu_UseROUNDUP.Checked
                CalcAll()
                Draw()
                DoRangeSelectionChanged()
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_Click")
            End Try
        End Sub

        ''' <summary>
        ''' Attached to the same item's CheckedChanged event but empty; the recalculation happens in
        ''' the Click handler.
        ''' </summary>
        Private Sub mnu_NoiSuyGiaCuoc_CheckedChanged(sender As Object, e As EventArgs) Handles mnu_UseROUNDUP.CheckedChanged

        End Sub

        ''' <summary>
        ''' Replaces _Data with an empty table of 23 columns. Rows.Add with an object array maps
        ''' values by position, so this order must match NewRowArr's argument order.
        ''' </summary>
        Private Sub DataClear()

            _Data = New DataTable
            With _Data.Columns
                .Add("State", System.Type.GetType("System.String"))
                .Add("STT", System.Type.GetType("System.String"))
                .Add("MSVT", System.Type.GetType("System.String"))
                .Add("TenVT", System.Type.GetType("System.String"))
                .Add("DVTinh", System.Type.GetType("System.String"))
                .Add("KLDonVi", System.Type.GetType("System.String"))
                .Add("NhomHang", System.Type.GetType("System.String"))
                .Add("HinhThucVC", System.Type.GetType("System.String"))
                .Add("CuLy", System.Type.GetType("System.String"))

                .Add("CuocBocXep", System.Type.GetType("System.String"))
                .Add("Cuoc10mDau", System.Type.GetType("System.String"))
                .Add("Cuoc10mTiepTheo", System.Type.GetType("System.String"))

                .Add("HSDoDoc", System.Type.GetType("System.String"))
                .Add("HSKhuVuc", System.Type.GetType("System.String"))
                .Add("ThanhTien", System.Type.GetType("System.String"))
                .Add("ChiPhiKhac", System.Type.GetType("System.String"))

                .Add("TongCuoc", System.Type.GetType("System.String"))
                .Add("Nhom", System.Type.GetType("System.String"))
                .Add("RowStyle", System.Type.GetType("System.String"))
                ' RowIndex and Height are the only integer columns; all others hold strings, so
                ' numeric values passed in are converted to text.
                .Add("RowIndex", System.Type.GetType("System.Int32"))
                .Add("Height", System.Type.GetType("System.Int32"))
                .Add("LastTime", System.Type.GetType("System.String"))
                .Add("MoreInfo", System.Type.GetType("System.String"))
            End With


            ' With RowIndex as the primary key, adding or renumbering a row onto an index already
            ' in use raises a constraint error. RowAdd and RowRemove order their updates with this
            ' in mind.
            _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
        End Sub
        ''' <summary>
        ''' Builds the same schema into the caller's variable; ByRef replaces the caller's
        ''' reference. Any column change must be made in both DataClear overloads and in NewRowArr.
        ''' </summary>
        Friend Sub DataClear(ByRef iData As DataTable)
            iData = New DataTable
            With iData.Columns
                .Add("State", System.Type.GetType("System.String"))
                .Add("STT", System.Type.GetType("System.String"))
                .Add("MSVT", System.Type.GetType("System.String"))
                .Add("TenVT", System.Type.GetType("System.String"))
                .Add("DVTinh", System.Type.GetType("System.String"))
                .Add("KLDonVi", System.Type.GetType("System.String"))
                .Add("NhomHang", System.Type.GetType("System.String"))
                .Add("HinhThucVC", System.Type.GetType("System.String"))
                .Add("CuLy", System.Type.GetType("System.String"))

                .Add("CuocBocXep", System.Type.GetType("System.String"))
                .Add("Cuoc10mDau", System.Type.GetType("System.String"))
                .Add("Cuoc10mTiepTheo", System.Type.GetType("System.String"))

                .Add("HSDoDoc", System.Type.GetType("System.String"))
                .Add("HSKhuVuc", System.Type.GetType("System.String"))
                .Add("ThanhTien", System.Type.GetType("System.String"))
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
        ''' Packs the 23 values into an array in the column order set by DataClear, ready for
        ''' _Data.Rows.Add.
        ''' </summary>
        Friend Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iKLDonVi As String,
                                                                    ByVal iNhomHang As String,
                              ByVal iHinhThucVC As String, ByVal iCuLy As String,
                              ByVal iCuocBocXep As String, ByVal iCuoc10mDau As String, ByVal iCuoc10mTiepTheo As String,
                              ByVal iHSDoDoc As String, ByVal iHSKhuVuc As String, ByVal iThanhTien As String, ByVal iChiPhiKhac As String,
                              ByVal iTongCuoc As String, ByVal iNhom As String, ByVal iRowStyle As String,
                              ByVal iRowIndex As String, ByVal iHeight As String, ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()

            Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh, iKLDonVi,
                            iNhomHang, iHinhThucVC, iCuLy, iCuocBocXep, iCuoc10mDau, iCuoc10mTiepTheo,
                                            iHSDoDoc, iHSKhuVuc, iThanhTien, iChiPhiKhac,
                                                                                    iTongCuoc, iNhom, iRowStyle,
                                                                                    iRowIndex, iHeight, iLastTime, iMoreInfo}
        End Function

        ''' <summary>
        ''' Appends one row after LastRowIndex with empty strings in the 19 text columns and a
        ''' Height of 0, and returns the new index.
        ''' </summary>
        Public Overrides Function RowAdd() As Integer
            Dim Index As Integer = LastRowIndex + 1

            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                        Index, 0, "", ""))

            _Data.AcceptChanges()
            RowAdd = Index
        End Function
        ''' <summary>
        ''' Inserts rCount empty rows at RowIndex and returns them. Every existing row at or after
        ''' RowIndex is moved down by rCount first.
        ''' </summary>
        Public Overrides Function RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1) As DataRow()

            Dim II As Integer

            Dim NewRowDRs() As DataRow = Nothing
            If _Data.Rows.Count > 0 Then
                Dim iDRs() As DataRow = _Data.Select("RowIndex>=" & RowIndex)
                If Not iDRs Is Nothing Then
                    ' Renumbers from the highest index downward to avoid primary key clashes. For
                    ' example, rows 5, 6 and 7 shifted by 1 become 8, then 7, then 6. Going upward
                    ' would move 5 onto the existing 6 and fail.
                    For I As Integer = iDRs.Length - 1 To 0 Step -1
                        With iDRs(I)
                            ' Option Strict Off lets the Object value from Item be added to an
                            ' Integer here.
                            iDRs(I).Item("RowIndex") = .Item("RowIndex") + rCount
                        End With
                    Next
                    iDRs = Nothing
                End If
            End If
            ' An index past the end is clamped so the new rows are appended directly after the
            ' last one.
            If RowIndex > LastRowIndex Then RowIndex = LastRowIndex + 1
            ' The array gets rCount slots; the loop fills them with consecutive indexes starting
            ' at RowIndex.
            ReDim NewRowDRs(rCount - 1)
            For II = 1 To rCount
                NewRowDRs(II - 1) = _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                                               RowIndex, 0, "", ""))


                RowIndex += 1
            Next
            _Data.AcceptChanges()

            Return NewRowDRs
        End Function
        ''' <summary>
        ''' Deletes the rows with indexes RowIndex to RowIndex + rCount - 1, then moves every later
        ''' row up by rCount to close the gap. For example, removing 2 rows at 5 turns rows 7 and 8
        ''' into 5 and 6.
        ''' </summary>
        Public Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)

            Dim iDRs() As DataRow
            iDRs = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & RowIndex + rCount - 1 & ")")
            If Not iDRs Is Nothing Then
                For I As Integer = 0 To iDRs.Length - 1
                    iDRs(I).Delete()
                Next
            End If
            iDRs = _Data.Select("RowIndex>" & RowIndex + rCount - 1)
            If Not iDRs Is Nothing Then
                For I As Integer = 0 To iDRs.Length - 1
                    With iDRs(I)
                        .Item("RowIndex") -= rCount
                    End With
                Next
                iDRs = Nothing
            End If
            ' Committing removes the deleted rows from the table for good and fixes the new
            ' indexes.
            _Data.AcceptChanges()


        End Sub


#Region "Tinh gia vat lieu"


        ''' <summary>
        ''' Returns the nearest row at or above RowIndex whose Nhom is 'VT', meaning a material row
        ''' such as the ones FillDataRow adds. It returns Nothing when there is none or _Data is not
        ''' set.
        ''' </summary>
        Private Function PrevVLRow(ByVal RowIndex As Integer) As DataRow
            If _Data Is Nothing Then Return Nothing
            Dim iDRs() As DataRow = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='VT')", "RowIndex DESC")
            If iDRs Is Nothing Then Return Nothing
            If iDRs.Length = 0 Then Return Nothing
            Return iDRs(0)
        End Function
        ''' <summary>
        ''' Adds one material row built from DR at RowIndex and advances the caller's RowIndex by
        ''' one. It returns False when an exception is reported.
        ''' </summary>
        Private Function FillDataRow(ByVal DR As System.Data.DataRow,
                                                 ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean




            Try


                Dim iKLDonVi As Double = 0

                Dim iMSVT As String
                Dim iTenVT As String
                Dim iDVTinh As String
                Dim iGiaTB As Double

                Dim iDVT As String
                With DR
                    iMSVT = BrameNix.Converts.ToStr(.Item("MSVT"), "")
                    iTenVT = BrameNix.Converts.ToStr(.Item("TenVT"), "")
                    iDVTinh = BrameNix.Converts.ToStr(.Item("DVTinh"), "")
                    iGiaTB = BrameNix.Converts.ToDbl(.Item("GiaTB"), 0.0#)
                End With

                ' KLDonVi is the unit's weight relative to "tấn" (1.0): kg gives 0.001, and gr or
                ' gram gives 0.000001. Any other unit takes DGCollect.TyTrong for the MSVT,
                ' falling back to 0.0.
                Select Case iDVTinh.Trim.ToLower
                    Case "kg"
                        iKLDonVi = 0.001
                    Case "gr"
                        iKLDonVi = 0.000001
                    Case "gram"
                        iKLDonVi = 0.000001
                    Case "tấn"
                        iKLDonVi = 1.0
                    Case Else
                        iKLDonVi = DGCollect.TyTrong(iMSVT, 0.0)
                End Select


                ' The key format matches the one used by the copy handlers and the submenu:
                ' upper-cased, trimmed MSVT, then TenVT and DVTinh as read.
                iDVT = iMSVT.Trim.ToUpper & BrameNix.ConstDefinition.sp_iDataRow & iTenVT & BrameNix.ConstDefinition.sp_iDataRow & iDVTinh
                ' If this material already appears in VTDaTinhCuoc, the row is built by
                ' FillDataRow_CuocLines from the stored value instead, and its result is returned.
                If VTDaTinhCuoc.ContainsKey(iDVT) Then
                    Return FillDataRow_CuocLines(VTDaTinhCuoc.Item(iDVT), STT, RowIndex)
                End If
                Dim iNhom, iNameTemp As String

                ' The group defaults to "Nhóm 2" and becomes "Nhóm 1" when the lower-cased name
                ' contains one of the listed words. For example, "Gạch đặc" becomes "Nhóm 1".
                iNhom = "Nhóm 2"
                iNameTemp = iTenVT.ToLower
                If iNameTemp.Contains("cát") Then
                    iNhom = "Nhóm 1"
                ElseIf iNameTemp.Contains("đá ") Or iNameTemp.EndsWith("đá") Then
                    iNhom = "Nhóm 1"
                ElseIf iNameTemp.Contains("sỏi") Then
                    iNhom = "Nhóm 1"
                ElseIf iNameTemp.Contains("đất") Then
                    iNhom = "Nhóm 1"

                ElseIf iNameTemp.Contains("gạch") Then
                    iNhom = "Nhóm 1"

                ElseIf iNameTemp.Contains("ngói") Then
                    iNhom = "Nhóm 1"

                ElseIf iNameTemp.Contains("xi măng") Then
                    iNhom = "Nhóm 1"

                ElseIf iNameTemp.Contains("bột") Then
                    iNhom = "Nhóm 1"

                ElseIf iNameTemp.Contains("vôi") Then
                    iNhom = "Nhóm 1"
                End If
                ' Units "thanh" or "tấm" force "Nhóm 2" even after a name match. For example, "Đá
                ' ốp lát" in "tấm" ends up in "Nhóm 2".
                If iDVTinh.Trim.ToLower = "thanh" Or iDVTinh.Trim.ToLower = "tấm" Then
                    iNhom = "Nhóm 2"
                End If
                ' The new row starts with "Gánh vác bộ" as HinhThucVC, with CuLy and the three
                ' charge columns at 0, both coefficients at 1 and the totals at "0". Nhom "VT"
                ' marks it as a material row for PrevVLRow.
                _Data.Rows.Add(NewRowArr("", STT, iMSVT, iTenVT, iDVTinh, iKLDonVi,
                                          iNhom, "Gánh vác bộ", 0, 0, 0, 0, 1, 1, "0", "0", _
                                                   "0", "VT", "", RowIndex, 0, "", ""))
                ' RowIndex is passed ByRef, so the caller's next row lands directly below this
                ' one.
                RowIndex = RowIndex + 1
                Return True

            Catch ex As Exception
                ' After reporting, the function reaches End Function and returns the Boolean
                ' default, False.
                BrameNix.mEEr.Report(ex, "GridCuocVC.FillDataRow")

            End Try

        End Function


#End Region

    End Class


End Namespace
