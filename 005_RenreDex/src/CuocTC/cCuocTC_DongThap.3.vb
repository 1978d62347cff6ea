' Copies the NguonMua, HinhTHucVC, HSHinhTHucVC and CuLy values of one material's rows onto the
' rows of other selected materials, and switches PPNoiSuy between TuyenTinh and Can_Duoi. The
' source rows come either from another entry of AppMain.MyCT.HangMucs or from the same sheet. A
' material is identified by a key of MSVT (trimmed, upper-cased), TenVT and DVTinh joined by
' sp_iDataRow. Both copy handlers collect distinct keys from the selection, clone _Data for undo,
' call GanCungDuong per key, then run CalcAll, AcceptChanges and Draw before storing the undo
' pair. The rest keeps the _Data schema and its RowIndex primary key: positional row arrays,
' inserts and removals that renumber later rows, and a default row for materials without saved
' results.
Imports BrameNix
Imports RenreDex.EtaMDB
Imports MiraLio
Imports MiraLio.mDialog
Imports MiraLio.EtaDataTable
Imports MiraLio.EtaUnReDo

Namespace CuocTC
Partial Public Class cCuocTC_DongThap
    Inherits cCuocTCSheet
    Implements MiraLio.Interfaces.iSoltaVex


#Region "I. Business"


#Region "Phương pháp nội suy"

    ''' <summary>
    ''' Makes the target rows (VTDRs, in RowIndex order) match the source rows one for one. First
    ''' the target row count is brought to NguonDRs.Length by removing or inserting rows. Then the
    ''' targets are queried again, and row by row they receive NguonMua, HinhTHucVC, HSHinhTHucVC
    ''' and CuLy from the source. Example: 3 source rows and 5 target rows give c = 2, so target
    ''' positions 4 and 3 are removed and the remaining three take the source values in order. Both
    ''' callers check that NguonDRs is not empty first.
    ''' </summary>
    Private Sub GanCungDuong(ByVal NguonDRs() As DataRow, ByVal VTDRs() As DataRow)
        Try
            If VTDRs Is Nothing Then Exit Sub
            ''SO sánh
            Dim c As Integer = VTDRs.Length - NguonDRs.Length
            If c > 0 Then
                ' The target's own last extra legs are removed, from the highest RowIndex down, and
                ' the selection is then collapsed to one row.
                For i As Integer = VTDRs.Length - 1 To NguonDRs.Length Step -1
                    ' RowIndex is read from the DataRow at call time, so it already reflects any
                    ' renumbering done by earlier RowRemove calls in this loop.
                    RowRemove(CInt(VTDRs(i)("RowIndex")), 1)
                Next i
                ' The selection is collapsed to one row because rows under it were removed, and
                ' RefreshScrollMap runs after the row count has changed.
                RangeSelected.RowCount = 1
                RefreshScrollMap()
            ElseIf c < 0 Then
                ' With fewer target rows than source rows, -c rows are inserted through
                ' ThemDongCuoc at the first target row's RowIndex. For example, 4 source rows and
                ' 1 target row give c = -3 and three insert calls.
                For i As Integer = 1 To -c
                    ThemDongCuoc(VTDRs(0)("RowIndex"), False)
                Next i
            End If
            ' The target set is queried again by its first row's key, ordered by RowIndex, because
            ' rows were inserted or removed. Values are copied only if this new set has exactly as
            ' many rows as the source; otherwise the targets keep their current values.
            VTDRs = _Data.Select("(MSVT='" & Replace(VTDRs(0)("MSVT") & "", "'", "''") & "')AND(TenVT='" & Replace(VTDRs(0)("TenVT") & "", "'", "''") & "')AND(DVTinh='" & Replace(VTDRs(0)("DVTinh") & "", "'", "''") & "')", "RowIndex")
            If VTDRs Is Nothing Then Exit Sub
            If VTDRs.Length = NguonDRs.Length Then
                ' The copy goes by position: target row i receives source row i's values, so both
                ' arrays must be in RowIndex order, which each Select here requests.
                For i As Integer = 0 To NguonDRs.Length - 1
                    VTDRs(i)("NguonMua") = NguonDRs(i)("NguonMua")
                    VTDRs(i)("HinhTHucVC") = NguonDRs(i)("HinhTHucVC")
                    VTDRs(i)("HSHinhTHucVC") = NguonDRs(i)("HSHinhTHucVC")
                    VTDRs(i)("CuLy") = NguonDRs(i)("CuLy")
                Next i

            End If
            ' AcceptChanges marks the copied values as committed and drops any rows deleted above
            ' from the table.
            _Data.AcceptChanges()
        Catch ex As Exception
            Call mEEr.Report(ex, "GridCuocTC.GanCungDuong", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Copies from the HangMucs entry at iHMIndex. The source rows are the rows in that entry's
    ''' stored CuocTC data whose key equals the current row's key. Each distinct material among the
    ''' selected rows with a non-empty STT then receives them through GanCungDuong. Returns False
    ''' when the index is out of range or equals AppMain.HMIndex, when nothing is selected, or when
    ''' the other entry has no rows for this material. Returns True after recalculating, redrawing
    ''' and storing one undo entry.
    ''' </summary>
    Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean

        Try
            ' Valid iHMIndex values run from 0 to HangMucs.Count - 1, excluding the current entry.
            ' Example: with 4 entries and HMIndex 1, only 0, 2 and 3 pass.
            If iHMIndex < 0 Then Return False
            If iHMIndex = AppMain.HMIndex Then Return False
            If iHMIndex > AppMain.MyCT.HangMucs.Count - 1 Then Return False
            If RangeSelected Is Nothing Then Return False

            Dim DR As DataRow = Me.DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Return False
            ' MSVT is trimmed and upper-cased, while TenVT and DVTinh are only trimmed. These
            ' strings filter both the current table and the other entry's table.
            Dim MSVT As String = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(DR("MSVT"), "")).Value, "").Trim.ToUpper
            Dim TenVT As String = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(DR("TenVT"), "")).Value, "").Trim
            Dim DVTinh As String = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(DR("DVTinh"), "")).Value, "").Trim

            Dim VTDRs() As DataRow = _Data.Select("(MSVT='" & Replace(MSVT, "'", "''") & "')AND(TenVT='" & Replace(TenVT, "'", "''") & "')AND(DVTinh='" & Replace(DVTinh, "'", "''") & "')", "RowIndex")
            If VTDRs Is Nothing Then Return False

            Dim DaTinhCuoc As DataTable = Nothing
            If AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocTC(False) Is Nothing Then Return False
            ' The other entry's grid data is stored compressed under its "Data" item. It is
            ' decompressed into a new DataTable, which is only read here and never written back.
            DaTinhCuoc = Str2DataTable(FenveVia.Compression.CompressFuns.DeCompressString(AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocTC(False).Item("Data", "", True), ""))

            If DaTinhCuoc Is Nothing Then Return False

            ' Source rows are ordered by RowIndex so that GanCungDuong can copy them by position.
            Dim NguonDRs() As DataRow = DaTinhCuoc.Select("(MSVT='" & Replace(MSVT, "'", "''") & "')AND(TenVT='" & Replace(TenVT, "'", "''") & "')AND(DVTinh='" & Replace(DVTinh, "'", "''") & "')", "RowIndex")
            If NguonDRs Is Nothing Then Return False
            If NguonDRs.Length = 0 Then Return False

            Dim FMSVT_FTenVT_FDVT As String
            '----------------------------------------
            Dim CounRows() As DataRow = Me._Data.Select("(STT<>'')" & _
                                                        "AND(RowIndex>=" & RangeSelected.RowIndex & ")" & _
                                                        "AND(RowIndex<=" & RangeSelected.BottomRowIndex & ")", "RowIndex")
            Dim VatTus As New Hashtable
            If Not (CounRows Is Nothing) Then
                For i As Integer = 0 To CounRows.Length - 1
                    Dim CounRow As DataRow = CounRows(i)
                    If CounRow Is Nothing Then Exit For

                    ' The key layout matches DRKey in FillDataRow: MSVT trimmed and upper-cased,
                    ' then TenVT and DVTinh as read, joined by sp_iDataRow.
                    FMSVT_FTenVT_FDVT = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(CounRows(i), Me.ColIndex_MSVT, "", False), "").Trim.ToUpper
                    FMSVT_FTenVT_FDVT &= sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(CounRows(i), Me.ColIndex_TenVT, "", False), "")
                    FMSVT_FTenVT_FDVT &= sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(CounRows(i), Me.ColIndex_DVTinh, "", False), "")

                    ' The Hashtable drops duplicates, so a material met in several selected rows
                    ' is processed once. Its keys are not enumerated in selection order.
                    If Not (VatTus.ContainsKey(FMSVT_FTenVT_FDVT)) Then
                        VatTus.Add(FMSVT_FTenVT_FDVT, "")
                    End If
                Next
            End If

            ' The undo item holds a clone of _Data taken before any change. The after-state clone
            ' is stored once every material is done, so the whole copy undoes as one step.
            Dim _UnRedoItem As New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data, ""), Nothing, Nothing)

            Dim KVTs() As String
            ' Each key is split back into three parts, and a key with any other part count is
            ' skipped. Target rows are queried per key at this point because earlier GanCungDuong
            ' calls may have inserted, removed or renumbered rows.
            For Each k As String In VatTus.Keys
                KVTs = Split(k, sp_iDataRow)
                If KVTs.Length = 3 Then
                    VTDRs = _Data.Select("(MSVT='" & Replace(KVTs(0), "'", "''") & "')AND(TenVT='" & Replace(KVTs(1), "'", "''") & "')AND(DVTinh='" & Replace(KVTs(2), "'", "''") & "')", "RowIndex")
                    GanCungDuong(NguonDRs, VTDRs)
                End If
            Next

            ' AcceptChanges after CalcAll commits anything CalcAll wrote before the after-state is
            ' cloned for undo.
            Me.CalcAll()
            _Data.AcceptChanges()
            Me.Draw(Nothing)
            '-------------------------------------------------------
            _UnRedo.Store(_UnRedoItem, mDataTable.Clone(_Data, ""))

            '-------------------------------------------------------
            DaTinhCuoc = Nothing
            NguonDRs = Nothing
            CounRows = Nothing

            Return True
        Catch ex As Exception
            Call mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles a choice in the copy submenu. The clicked item's Tag holds the key of another
    ''' material in this same sheet, as set in DropDownOpening. That material's rows in _Data become
    ''' the source for each distinct material among the selected rows with a non-empty STT. A
    ''' missing Tag, a key without three parts, a missing _Data or no source rows ends the handler
    ''' without changes.
    ''' </summary>
    Private Sub mnu_CopyCungDuong_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
        Try
            If RangeSelected Is Nothing Then Exit Sub
            Dim sKey As String = BrameNix.Converts.ToStr(e.ClickedItem.Tag, "")
            If sKey = "" Then Exit Sub

            Dim KVTs() As String = Split(sKey, sp_iDataRow)
            If KVTs.Length <> 3 Then Exit Sub
            If _Data Is Nothing Then Exit Sub

            ' The source rows live in the same table as the targets. They are held as DataRow
            ' references, so renumbering done by GanCungDuong changes neither which rows they are
            ' nor the values read from them.
            Dim NguonDRs() As DataRow = _Data.Select("(MSVT='" & Replace(KVTs(0), "'", "''") & "')AND(TenVT='" & Replace(KVTs(1), "'", "''") & "')AND(DVTinh='" & Replace(KVTs(2), "'", "''") & "')", "RowIndex")
            If NguonDRs Is Nothing Then Exit Sub
            If NguonDRs.Length = 0 Then Exit Sub


            Dim DR As DataRow = Me.DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub

            If _Data.Select("(MSVT='" & Replace(DR("MSVT") & "", "'", "''") & "')AND(TenVT='" & Replace(DR("TenVT") & "", "'", "''") & "')AND(DVTinh='" & Replace(DR("DVTinh") & "", "'", "''") & "')", "RowIndex") Is Nothing Then Exit Sub

            Dim FMSVT_FTenVT_FDVT As String
            Dim CounRows() As DataRow = Me._Data.Select("(STT<>'')" & _
                                                        "AND(RowIndex>=" & RangeSelected.RowIndex & ")" & _
                                                        "AND(RowIndex<=" & RangeSelected.BottomRowIndex & ")", "RowIndex")
            Dim VatTus As New Hashtable
            If Not (CounRows Is Nothing) Then
                For i As Integer = 0 To CounRows.Length - 1
                    Dim CounRow As DataRow = CounRows(i)
                    If CounRow Is Nothing Then Exit For

                    FMSVT_FTenVT_FDVT = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(CounRows(i), Me.ColIndex_MSVT, "", False), "").Trim.ToUpper
                    FMSVT_FTenVT_FDVT &= sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(CounRows(i), Me.ColIndex_TenVT, "", False), "")
                    FMSVT_FTenVT_FDVT &= sp_iDataRow & BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(CounRows(i), Me.ColIndex_DVTinh, "", False), "")

                    If Not (VatTus.ContainsKey(FMSVT_FTenVT_FDVT)) Then
                        VatTus.Add(FMSVT_FTenVT_FDVT, "")
                    End If
                Next
            End If

            ' Same undo pattern as CopyCungDuongTuHMKhac: the before-state clone is taken here and
            ' the after-state clone is stored at the end, giving one step for all materials.
            Dim _UnRedoItem As New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data, ""), Nothing, Nothing)

            Dim CounDRs() As DataRow
            For Each k As String In VatTus.Keys
                KVTs = Split(k, sp_iDataRow)
                If KVTs.Length = 3 Then
                    CounDRs = Me._Data.Select("(MSVT='" & Replace(KVTs(0), "'", "''") & "')AND(TenVT='" & Replace(KVTs(1), "'", "''") & "')AND(DVTinh='" & Replace(KVTs(2), "'", "''") & "')", "RowIndex")
                    GanCungDuong(NguonDRs, CounDRs)
                End If
            Next


            '--------------------------------------------------------------
            Me.CalcAll()
            _Data.AcceptChanges()
            Me.Draw(Nothing)
            '-------------------------------------------------------
            _UnRedo.Store(_UnRedoItem, mDataTable.Clone(_Data, ""))


        Catch ex As Exception
            Call mEEr.Report(ex, "cCuoc89.mnu_CopyCungDuong_DropDownItemClicked", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the submenu each time it opens, with one item per key returned by DSVLs, sorted,
    ''' leaving out the current row's own material. Item text is the TenVT part and Tag holds the
    ''' whole key, which DropDownItemClicked splits again. The list is cleared first, so any early
    ''' exit leaves it empty rather than showing the previous row's materials.
    ''' </summary>
    Private Sub mnu_CopyCungDuong_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
        Try
            '-------------------------------------------
            mnu_CopyCungDuong.DropDownItems.Clear()

            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub

            Dim DR As DataRow = Me.DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub

            Dim MSVT As String = BrameNix.Converts.ToStr(DR("MSVT"), "").Trim.ToUpper
            Dim TenVT As String = BrameNix.Converts.ToStr(DR("TenVT"), "").Trim
            Dim DVTinh As String = BrameNix.Converts.ToStr(DR("DVTinh"), "").Trim

            Dim Keys As Hashtable = DSVLs()
            If Keys Is Nothing Then Exit Sub
            ' With fewer than two keys the submenu stays empty.
            If Keys.Count <= 1 Then Exit Sub

            Dim KeyArr(Keys.Count - 1) As String
            Keys.Keys.CopyTo(KeyArr, 0)
            ' Sorting uses the whole key string, so items are ordered by its first part (MSVT),
            ' then by the rest.
            Array.Sort(KeyArr)

            Dim KVTs() As String
            With mnu_CopyCungDuong.DropDownItems
                For i As Integer = 0 To KeyArr.Length - 1
                    ' The current material is skipped by comparing full key strings. This matches
                    ' only if DSVLs builds keys with the same trimming and casing as here: MSVT
                    ' trimmed and upper-cased, TenVT and DVTinh trimmed.
                    If Not (KeyArr(i) = MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh) Then
                        KVTs = Split(KeyArr(i), sp_iDataRow)
                        If KVTs.Length = 3 Then
                            .Add(KVTs(1)).Tag = KeyArr(i)
                        End If
                    End If
                Next
            End With


        Catch ex As Exception
        End Try
    End Sub






    ''' <summary>
    ''' Sets PPNoiSuy from the menu check: checked gives TuyenTinh and unchecked gives Can_Duoi. The
    ''' choice is saved in Infos under "PPNoiSuy" as the enum name, then the sheet is recalculated
    ''' and redrawn. Nothing happens until both MeLoadOK and AppMain.StartUpOK are True.
    ''' </summary>
    Private Sub mnu_NoiSuyGiaCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.Click
        Try
            If Me.MeLoadOK = False Then Exit Sub
            If AppMain.StartUpOK = False Then Exit Sub

            Me.CMS_Main.Close()
            '-----------------------------------------------------
            If mnu_NoiSuyGiaCuoc.Checked = True Then
                Me.PPNoiSuy = mEnums.PPNoiSuyEnum.TuyenTinh
            Else
                Me.PPNoiSuy = mEnums.PPNoiSuyEnum.Can_Duoi
            End If
            Me.Infos.Item("PPNoiSuy", "", True) = Me.PPNoiSuy.ToString
            Call Me.CalcAll()
            '-----------------------------
            Call Me.Draw(Nothing)
        Catch ex As Exception
            Call mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same PPNoiSuy switch when Checked changes, but only while CMS_Main is open, so
    ''' changes to Checked made while the menu is closed cause no recalculation. Unlike the Click
    ''' handler, it does not write the choice to Infos.
    ''' </summary>
    Private Sub mnu_NoiSuyGiaCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_NoiSuyGiaCuoc.CheckedChanged
        Try

            If Me.MeLoadOK = False Then Exit Sub
            If AppMain.StartUpOK = False Then Exit Sub
            If Me.CMS_Main.Visible = False Then Exit Sub
            '---------------------
            Me.CMS_Main.Close()
            '-----------------------------------------------------
            If mnu_NoiSuyGiaCuoc.Checked = True Then
                Me.PPNoiSuy = mEnums.PPNoiSuyEnum.TuyenTinh
            Else
                Me.PPNoiSuy = mEnums.PPNoiSuyEnum.Can_Duoi
            End If
            Call Me.CalcAll()
            '-----------------------------
            Call Me.Draw(Nothing)
        Catch ex As Exception
            Call mEEr.Report(ex, "mnu_NoiSuyGiaCuoc_CheckedChanged", "", Nothing)
        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Resets _Data to a new empty table with the sheet's schema. The column order must match the
    ''' array from NewRowArr, because Rows.Add with an object array fills columns by position. Every
    ''' column is String except RowIndex and Height, which are Int32. RowIndex is the primary key,
    ''' so Rows.Add throws when a second row would get the same RowIndex.
    ''' </summary>
    Private Sub DataClear()
        _Data = New DataTable
        With _Data.Columns
            .Add("State", Type.GetType("System.String"))
            .Add("STT", Type.GetType("System.String"))
            .Add("MSVT", Type.GetType("System.String"))
            .Add("TenVT", Type.GetType("System.String"))
            .Add("DVTinh", Type.GetType("System.String"))
            .Add("NhomHang", Type.GetType("System.String"))
            .Add("DVNhomHang", Type.GetType("System.String"))
            .Add("HSQuyDoiDonVi", Type.GetType("System.String"))  'Ver1.0.3.1
            .Add("NguonMua", Type.GetType("System.String"))
            .Add("HinhThucVC", Type.GetType("System.String"))
            .Add("HSHinhThucVC", Type.GetType("System.String"))
            .Add("CuLy", Type.GetType("System.String"))
            .Add("GiaCuoc", Type.GetType("System.String"))
            .Add("ChiPhiKhac", Type.GetType("System.String"))
            .Add("TongCuoc", Type.GetType("System.String"))
            .Add("Nhom", Type.GetType("System.String"))
            '------------------------------------------------
            .Add("RowStyle", Type.GetType("System.String"))
            .Add("RowIndex", Type.GetType("System.Int32"))
            .Add("Height", Type.GetType("System.Int32"))

            .Add("LastTime", Type.GetType("System.String"))
            .Add("MoreInfo", Type.GetType("System.String"))
        End With
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub

    ''' <summary>
    ''' Builds the same schema into the caller's variable, replacing whatever it referred to. It
    ''' must stay identical to the parameterless DataClear, column for column.
    ''' </summary>
    Friend Sub DataClear(ByRef iData As DataTable)
        iData = New DataTable
        With iData.Columns
            .Add("State", Type.GetType("System.String"))
            .Add("STT", Type.GetType("System.String"))
            .Add("MSVT", Type.GetType("System.String"))
            .Add("TenVT", Type.GetType("System.String"))
            .Add("DVTinh", Type.GetType("System.String"))
            .Add("NhomHang", Type.GetType("System.String"))
            .Add("DVNhomHang", Type.GetType("System.String"))
            .Add("HSQuyDoiDonVi", Type.GetType("System.String"))  'Ver1.0.3.1
            .Add("NguonMua", Type.GetType("System.String"))
            .Add("HinhThucVC", Type.GetType("System.String"))
            .Add("HSHinhThucVC", Type.GetType("System.String"))
            .Add("CuLy", Type.GetType("System.String"))
            .Add("GiaCuoc", Type.GetType("System.String"))
            .Add("ChiPhiKhac", Type.GetType("System.String"))
            .Add("TongCuoc", Type.GetType("System.String"))
            .Add("Nhom", Type.GetType("System.String"))
            '----------------------------------------------
            .Add("RowStyle", Type.GetType("System.String"))
            .Add("RowIndex", Type.GetType("System.Int32"))
            .Add("Height", Type.GetType("System.Int32"))
            '---------------------------------------
            .Add("LastTime", Type.GetType("System.String"))
            .Add("MoreInfo", Type.GetType("System.String"))
        End With
        iData.PrimaryKey = New DataColumn() {iData.Columns("RowIndex")}
    End Sub

    ''' <summary>
    ''' Packs the 21 values in column order for Rows.Add. Numeric arguments from callers become
    ''' strings through the parameter types. The DataTable converts RowIndex and Height back to
    ''' Int32 when the row is added, and a non-numeric value there makes the add fail.
    ''' </summary>
    Friend Function NewRowArr(ByVal iState As String, ByVal iSTT As String, _
                            ByVal iMSVT As String, ByVal iTenVT As String, _
                            ByVal iDVTinh As String, _
                            ByVal iNhomHang As String, ByVal iDVNhomHang As String, ByVal iHSQuyDoiDonVi As String, _
                            ByVal iNguonMua As String, _
                            ByVal iHinhThucVC As String, ByVal iHSHinhThucVC As String, ByVal iCuLy As String, _
                            ByVal iGiaCuoc As String, ByVal iChiPhiKhac As String, ByVal iTongCuoc As String, _
                            ByVal iNhom As String, _
                            ByVal iRowStyle As String, ByVal iRowIndex As String, ByVal iHeight As String, _
                            ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()
        Return New Object() {iState, iSTT, _
                             iMSVT, iTenVT, iDVTinh, _
                             iNhomHang, iDVNhomHang, iHSQuyDoiDonVi, _
                             iNguonMua, _
                             iHinhThucVC, iHSHinhThucVC, iCuLy, _
                             iGiaCuoc, iChiPhiKhac, iTongCuoc, _
                             iNhom, _
                             iRowStyle, iRowIndex, iHeight, _
                             iLastTime, iMoreInfo}
    End Function

    ''' <summary>
    ''' Appends one empty row after the current LastRowIndex and returns its RowIndex; with
    ''' LastRowIndex 9, the new row gets 10. AcceptChanges leaves the new row in the unchanged
    ''' state.
    ''' </summary>
    Public Overrides Function RowAdd() As Integer
        Dim iRowIndex As Integer = Me.LastRowIndex + 1
        Me._Data.Rows.Add(Me.NewRowArr("", "", _
                                       "", "", "", _
                                       "", "", "", _
                                       "", _
                                       "", "", "", _
                                       "", "", "", _
                                       "", _
                                       "", iRowIndex, 0, _
                                       "", ""))

        Me._Data.AcceptChanges()
        Return iRowIndex
    End Function

    ''' <summary>
    ''' Inserts rCount empty rows starting at RowIndex and returns them. Existing rows at or after
    ''' RowIndex first move up by rCount, so the new RowIndex values are free in the primary key.
    ''' Example: with rows 0 to 9, RowAdd(3, 2) moves rows 3..9 to 5..11 and adds new rows at 3 and
    ''' 4. A RowIndex beyond LastRowIndex becomes LastRowIndex + 1, so RowAdd(15) on rows 0..9 adds
    ''' row 10. An rCount of 0 returns an empty array.
    ''' </summary>
    Public Overrides Function RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1) As DataRow()
        Dim iAddRows() As DataRow = Nothing
        If Me._Data.Rows.Count > 0 Then
            Dim drs() As DataRow = Me._Data.Select("RowIndex>=" & RowIndex)
            If Not (drs Is Nothing) Then
                For i As Integer = drs.Length - 1 To 0 Step -1
                    With drs(i)
                        .Item("RowIndex") += rCount
                    End With
                Next
                drs = Nothing
            End If
        End If
        If RowIndex > LastRowIndex Then
            RowIndex = LastRowIndex + 1
        End If
        ReDim iAddRows(rCount - 1)
        For i As Integer = 1 To rCount
            iAddRows(i - 1) = Me._Data.Rows.Add(Me.NewRowArr("", "", _
                                                 "", "", "", _
                                                 "", "", "", _
                                                 "", _
                                                 "", "", "", _
                                                 "", "", "", _
                                                 "", _
                                                 "", RowIndex, 0, _
                                                 "", ""))
            RowIndex += 1
        Next

        Me._Data.AcceptChanges()
        Return iAddRows
    End Function

    ''' <summary>
    ''' Deletes the rows with RowIndex from RowIndex to RowIndex + rCount - 1 and moves each later
    ''' row down by rCount. Example: with rows 0..9, RowRemove(3, 2) deletes rows 3 and 4 and
    ''' renumbers 5..9 to 3..7. The shift is always by rCount, even when fewer rows were found in
    ''' the range.
    ''' </summary>
    Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        Dim Drs() As DataRow = Me._Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & RowIndex + rCount - 1 & ")")
        If Not (Drs Is Nothing) Then
            For i As Integer = 0 To Drs.Length - 1
                Drs(i).Delete()
            Next
        End If
        '-----------------------------------
        Drs = Me._Data.Select("RowIndex>" & RowIndex + rCount - 1)
        If Not (Drs Is Nothing) Then
            For i As Integer = 0 To Drs.Length - 1
                Drs(i).Item("RowIndex") -= rCount
            Next
            Drs = Nothing
        End If
        Me._Data.AcceptChanges()
    End Sub


    ''' <summary>
    ''' Returns the row with the highest RowIndex not greater than the argument whose Nhom is 'VT',
    ''' or Nothing when there is none.
    ''' </summary>
    Private Function PrevVLRow(ByVal RowIndex As Integer) As DataRow
        If _Data Is Nothing Then Return Nothing

        Dim drs() As DataRow = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='VT')", "RowIndex DESC")
        If drs Is Nothing Then Return Nothing
        If drs.Length = 0 Then Return Nothing
        Return drs(0)
    End Function

    ''' <summary>
    ''' Writes the rows for one material starting at RowIndex and advances RowIndex past them
    ''' (ByRef), returning True on success. If VTDaTinhCuoc holds data for the material's key,
    ''' FillDataRow_CuocLines writes it and its result is returned. Otherwise one default row is
    ''' added, with NhomHang found from TenVT; when a group is found, the row also gets the group's
    ''' unit and HSQuyDoiDonVi computed from DVTinh and that unit. On an exception the error is
    ''' reported and False is returned.
    ''' </summary>
    Private Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
        Try
            Dim MSVT, TenVT, DVTinh, DRKey As String, VLDR As DataRow
            Dim NhomHang As String
            Dim DVNhomHang As String = ""
            Dim HSQuyDoiDonVi As Double

            With DR
                MSVT = BrameNix.Converts.ToStr(.Item("MSVT"), "")
                TenVT = BrameNix.Converts.ToStr(.Item("TenVT"), "")
                DVTinh = BrameNix.Converts.ToStr(.Item("DVTinh"), "")
            End With

            ' Same key layout as the copy handlers: MSVT trimmed and upper-cased, then TenVT and
            ' DVTinh as stored, joined by sp_iDataRow.
            DRKey = MSVT.Trim.ToUpper & sp_iDataRow & TenVT & sp_iDataRow & DVTinh
            If Me.VTDaTinhCuoc.ContainsKey(DRKey) Then
                Return FillDataRow_CuocLines(Me.VTDaTinhCuoc(DRKey), STT, RowIndex)
            '-----------------------------------------------------------------
            Else
                NhomHang = AutoDetectNhomHang(TenVT, Me.NhomHangs)
                ' When no NhomHang is detected, DVNhomHang stays empty and HSQuyDoiDonVi stays 0.
                If NhomHang = "" Then

                Else
                    ' NhomHangs is loaded on demand when it is missing or empty. Each entry is a
                    ' tab-separated string whose second field, trimmed, becomes DVNhomHang; an
                    ' entry with fewer than two fields leaves DVNhomHang empty.
                    If Me.NhomHangs Is Nothing Then Call InitNhomHang()
                    If Me.NhomHangs.Count = 0 Then Call InitNhomHang()
                    If Me.NhomHangs.ContainsKey(NhomHang) Then
                        Dim VTs() As String = Split(BrameNix.Converts.ToStr(Me.NhomHangs(NhomHang), ""), vbTab)
                        If VTs.Length >= 2 Then
                            DVNhomHang = VTs(1).Trim
                        End If
                        'Ver1.0.3.1 bắt đầu
                        HSQuyDoiDonVi = MiraLio.Converts.HSQuyDoiDonVi(DVTinh, DVNhomHang, 0, "")
                        'Ver1.0.3.1 kết thúc
                    End If
                End If
                '------------------------------------------------------------------------------------------

                _Data.Rows.Add(Me.NewRowArr("", STT, _
                                                MSVT, TenVT, DVTinh, _
                                                NhomHang, DVNhomHang, HSQuyDoiDonVi, _
                                                "", _
                                                "Phương tiện thô sơ", 1, 0, _
                                                0, "0", "0", _
                                                "VT", _
                                                "", RowIndex, 0, _
                                                "", ""))
                ' The row just added takes the current RowIndex with empty NguonMua, HinhThucVC
                ' "Phương tiện thô sơ", HSHinhThucVC 1, CuLy 0, zero costs and Nhom 'VT'.
                ' Advancing RowIndex lets the caller place the next material directly below it.
                RowIndex += 1
                Return True
            End If
        Catch ex As Exception
            Call mEEr.Report(ex, "GridCuocVC.FillDataRow", "", Nothing)
        End Try

    End Function

#End Region


End Class
End Namespace
