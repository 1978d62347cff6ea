' Keeps the sheet's rows in the DataTable _Data, where the Int32 column RowIndex is both the
' primary key and the row's position, so inserting or removing rows renumbers the rows after them.
' A material is identified by a key made of MSVT, TenVT and DVTinh joined with sp_iDataRow.
' LuuLaiVTDaTinhCuoc stores each material's consecutive rows as serialized text in VTDaTinhCuoc.
' FillDataRow restores those rows through FillDataRow_CuocLines, or builds one fresh row when
' nothing was stored. The copy operations take one material's rows, either from this sheet or from
' another item's compressed grid data, and pass them with each selected material's rows to
' GanCungDuong; they then run CalcAll, AcceptChanges and Draw and store before and after snapshots
' for undo.
Imports MiraLio.WelroVan
Imports MiraLio
Imports MiraLio.EtaUnReDo
Imports RenreDex.EtaMDB.MDBFunctions
Imports System.Windows.Forms

Namespace CuocSong
    Partial Public Class cCuocSong
        Inherits CuocTC.cCuocTCSheet
        Implements MiraLio.Interfaces.iSoltaVex

        ''' <summary>
        ''' Applies the rows held for the active row's material in another item (HangMucs index
        ''' iHMIndex) to every distinct material in the selected range, as one undoable step.
        ''' Returns False without changes when the index is negative, is the current item or is past
        ''' the last item, when nothing is selected, or when the other item has no row for that
        ''' material; returns True after the update.
        ''' </summary>
        Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Int32) As Boolean
            Try
                If iHMIndex < 0 Then Return False
                If iHMIndex = AppMain.HMIndex Then Return False
                If iHMIndex > AppMain.MyCT.HangMucs.Count - 1 Then Return False
                If Me.RangeSelected Is Nothing Then Return False

                Dim sArr() As String
                Dim MSVT_Selected As String
                Dim TenVT_Selected As String
                Dim DVTinh_Selected As String
                Dim tDataRow As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                If tDataRow Is Nothing Then Return False
                ' Key of the active row: MSVT is trimmed and upper-cased, while TenVT and DVTinh
                ' are only trimmed. DataTable filters compare strings case-insensitively unless
                ' CaseSensitive is set, so the upper-cased code still matches.
                MSVT_Selected = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(tDataRow.Item("MSVT"), "")).Value, "").Trim.ToUpper
                TenVT_Selected = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(tDataRow.Item("TenVT"), "")).Value, "").Trim
                DVTinh_Selected = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(tDataRow.Item("DVTinh"), "")).Value, "").Trim
                ' Single quotes are doubled so that names containing an apostrophe stay valid
                ' inside the filter literal.
                If Me._Data.Select("(MSVT='" & MSVT_Selected.Replace("'", "''") & "')AND(TenVT='" & TenVT_Selected.Replace("'", "''") & "')AND(DVTinh='" & DVTinh_Selected.Replace("'", "''") & "')", "RowIndex") Is Nothing Then Return False
                Dim tmpData As DataTable = Nothing

                If AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocSong(False) Is Nothing Then Return False
                ' The other item's grid is kept as a compressed string under "Data". It is
                ' decompressed and parsed back into a DataTable so it can be filtered with the
                ' same expression as the local table.
                tmpData = Str2DataTable(FenveVia.Compression.CompressFuns.DeCompressString(AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocSong(False).Item("Data", "", True), ""))
                If tmpData Is Nothing Then Return False
                Dim tDRS_Source() As DataRow = tmpData.Select("(MSVT='" & MSVT_Selected.Replace("'", "''") & "')AND(TenVT='" & TenVT_Selected.Replace("'", "''") & "')AND(DVTinh='" & DVTinh_Selected.Replace("'", "''") & "')", "RowIndex")
                If tDRS_Source Is Nothing Then Return False
                ' Source rows come sorted by RowIndex, so they reach GanCungDuong in sheet order;
                ' with no matching rows there is nothing to copy.
                If tDRS_Source.Length = 0 Then Return False

                ' Only rows with a non-blank STT between the selection's top and bottom row,
                ' inclusive, decide which materials receive the copy.
                Dim tDRS() As DataRow = Me._Data.Select("(STT<>'')AND(RowIndex>=" & Me.RangeSelected.RowIndex & ")AND(RowIndex<=" & Me.RangeSelected.BottomRowIndex & ")", "RowIndex")
                ' The Hashtable serves as a set of keys, so a material appearing on several
                ' selected rows is updated once. Example: selected rows with keys A, B, A give two
                ' keys.
                Dim DSVLCopy As Hashtable = New Hashtable
                Dim tKey As String
                If tDRS IsNot Nothing Then
                    For sdR As Integer = 0 To tDRS.Length - 1
                        With tDRS(sdR)
                            ' MSVT is trimmed and upper-cased here, but TenVT and DVTinh are taken
                            ' as stored and read by column index rather than by column name.
                            tKey = BrameNix.Converts.ToStr(Converts.GetCellValue(tDRS(sdR), Me.ColIndex_MSVT, "", False), "").Trim.ToUpper
                            tKey &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(Converts.GetCellValue(tDRS(sdR), Me.ColIndex_TenVT, "", False), "")
                            tKey &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(Converts.GetCellValue(tDRS(sdR), Me.ColIndex_DVTinh, "", False), "")
                            If Not DSVLCopy.ContainsKey(tKey) Then
                                DSVLCopy.Add(tKey, "")
                            End If
                        End With
                    Next
                End If
                '-------------------------------------------------------------------------------------
                Dim cue As cEtaUnReDoItem = Nothing
                ' Snapshot of the whole table before any change. It is paired at the end with a
                ' snapshot taken after CalcAll, so undo and redo swap whole tables.
                cue = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)

                For Each tKey In DSVLCopy.Keys
                    sArr = Split(tKey, BrameNix.ConstDefinition.sp_iDataRow)
                    If sArr.Length = 3 Then
                        ' Every row of that material in the sheet is passed as a target, not only
                        ' the selected rows.
                        tDRS = Me._Data.Select("(MSVT='" & sArr(0).Replace("'", "''") & "')AND(TenVT='" & sArr(1).Replace("'", "''") & "')AND(DVTinh='" & sArr(2).Replace("'", "''") & "')", "RowIndex")
                        Me.GanCungDuong(tDRS_Source, tDRS)
                    End If
                Next

                ' Recalculation runs before AcceptChanges and Draw, so both the redrawn grid and
                ' the stored after-snapshot include the derived values.
                Me.CalcAll()

                Me._Data.AcceptChanges()
                Me.Draw()

                Me._UnRedo.Store(cue, EtaDataTable.mDataTable.Clone(Me._Data, ""))

                tmpData = Nothing
                tDRS_Source = Nothing
                tDRS = Nothing

                Return True
            Catch ex As Exception
                ' Any exception is reported under this location name and the method returns False
                ' without storing an undo step.
                BrameNix.mEEr.Report(ex, "cCuoc89.CopyCungDuongTuHMKhac", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs when a material is picked from the copy sub-menu. The clicked item's Tag carries
        ''' the source material key written by the opening handler. That material's rows in this
        ''' sheet are applied through GanCungDuong to every distinct material in the selection, with
        ''' the same snapshot, recalc, redraw and undo sequence as CopyCungDuongTuHMKhac.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
            Dim Key As String
            Dim sArr() As String
            Dim iDataRow() As DataRow
            Dim tRowsTarget As DataRow
            Dim tRowsSource() As DataRow
            Dim DSVLCopy As Hashtable
            Dim cue As cEtaUnReDoItem

            Try
                CMS_Main.Close()
                If Me.RangeSelected Is Nothing Then Exit Sub
                Key = BrameNix.Converts.ToStr(e.ClickedItem.Tag, "")
                If Key = "" Then Exit Sub
                sArr = Split(Key, BrameNix.ConstDefinition.sp_iDataRow)
                ' A valid Tag splits into exactly three parts: MSVT, TenVT and DVTinh.
                If sArr.Length <> 3 Then Exit Sub
                If Me._Data Is Nothing Then Exit Sub

                ' Source rows are every row of the chosen material in this sheet, in RowIndex
                ' order.
                iDataRow = Me._Data.Select("(MSVT='" & sArr(0).Replace("'", "''") & "')AND(TenVT='" & sArr(1).Replace("'", "''") & "')AND(DVTinh='" & sArr(2).Replace("'", "''") & "')", "RowIndex")
                If iDataRow Is Nothing Then Exit Sub
                If iDataRow.Length = 0 Then Exit Sub

                tRowsTarget = Me.DataRow(Me.RangeSelected.RowIndex)
                If tRowsTarget Is Nothing Then Exit Sub
                If Me._Data.Select("(MSVT='" & tRowsTarget.Item("MSVT").ToString.Replace("'", "''") & "')AND(TenVT='" & tRowsTarget.Item("TenVT").ToString.Replace("'", "''") & "')AND(DVTinh='" & tRowsTarget.Item("DVTinh").ToString.Replace("'", "''") & "')", "RowIndex") Is Nothing Then Exit Sub

                '-------------------------------------------------------------------------------------
                tRowsSource = Me._Data.Select("(STT<>'')AND(RowIndex>=" & Me.RangeSelected.RowIndex & ")AND(RowIndex<=" & Me.RangeSelected.BottomRowIndex & ")", "RowIndex")
                DSVLCopy = New Hashtable
                If tRowsSource IsNot Nothing Then
                    For sdR As Integer = 0 To tRowsSource.Length - 1
                        With tRowsSource(sdR)
                            Key = BrameNix.Converts.ToStr(Converts.GetCellValue(tRowsSource(sdR), Me.ColIndex_MSVT, "", False), "").Trim.ToUpper
                            Key &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(Converts.GetCellValue(tRowsSource(sdR), Me.ColIndex_TenVT, "", False), "")
                            Key &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(Converts.GetCellValue(tRowsSource(sdR), Me.ColIndex_DVTinh, "", False), "")
                            If Not DSVLCopy.ContainsKey(Key) Then
                                DSVLCopy.Add(Key, "")
                            End If
                        End With
                    Next
                End If

                '-------------------------------------------------------------------------------------
                cue = Nothing
                ' Before-snapshot for undo, stored together with the after-snapshot at the end of
                ' the handler.
                cue = New cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(Me._Data, ""), Nothing, Nothing)

                For Each Key In DSVLCopy.Keys
                    sArr = Split(Key, BrameNix.ConstDefinition.sp_iDataRow)
                    If sArr.Length = 3 Then
                        tRowsSource = Me._Data.Select("(MSVT='" & sArr(0).Replace("'", "''") & "')AND(TenVT='" & sArr(1).Replace("'", "''") & "')AND(DVTinh='" & sArr(2).Replace("'", "''") & "')", "RowIndex")
                        ' iDataRow, the chosen material, is the source; the rows of each selected
                        ' material are the targets.
                        Me.GanCungDuong(iDataRow, tRowsSource)
                    End If
                Next

                Me.CalcAll()
                Me._Data.AcceptChanges()
                Me.Draw()

                Me._UnRedo.Store(cue, EtaDataTable.mDataTable.Clone(Me._Data, ""))
            Catch ex As Exception
                ' Errors are reported and the handler returns without storing an undo step.
                BrameNix.mEEr.Report(ex, "cCuoc89.mnu_CopyCungDuong_DropDownItemClicked", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the copy sub-menu each time it opens. It adds one entry per material key from
        ''' DSVLs, except the active row's own key, sorted by key, captioned with TenVT and tagged
        ''' with the full key.
        ''' </summary>
        Private Sub mnu_CopyCungDuong_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
            Dim sArr As String()
            Dim MSVT_Selected As String, TenVT_Selected As String, DVTinh_Selected As String
            Dim iRowData As DataRow
            Dim DSVLs As Hashtable

            Try
                ' The menu is cleared first so entries from an earlier selection never remain,
                ' even when an early exit leaves it empty.
                mnu_CopyCungDuong.DropDownItems.Clear()
                If Me.RangeSelected Is Nothing Then Exit Sub
                If Me.RangeSelected.RowIndex < 0 Then Exit Sub
                iRowData = Me.DataRow(Me.RangeSelected.RowIndex)
                If iRowData Is Nothing Then Exit Sub

                MSVT_Selected = BrameNix.Converts.ToStr(iRowData.Item("MSVT"), "").Trim.ToUpper
                TenVT_Selected = BrameNix.Converts.ToStr(iRowData.Item("TenVT"), "").Trim
                DVTinh_Selected = BrameNix.Converts.ToStr(iRowData.Item("DVTinh"), "").Trim
                '--------------------------------------------------------------------
                DSVLs = Me.DSVLs()
                If DSVLs Is Nothing Then Exit Sub
                ' With one material or none, there is nothing besides the active row's material to
                ' offer.
                If DSVLs.Count <= 1 Then Exit Sub
                '--------------------------------------------------------------------
                Dim arrKey(-1 + DSVLs.Count) As String
                DSVLs.Keys.CopyTo(arrKey, 0)
                ' The key starts with MSVT, so sorting the keys orders entries by material code
                ' first.
                Array.Sort(arrKey)
                '--------------------------------------------------------------------
                With mnu_CopyCungDuong.DropDownItems
                    For cnt As Integer = 0 To arrKey.Length - 1
                        ' The active row's key is rebuilt in the same MSVT, TenVT, DVTinh form so
                        ' that its own entry can be left out.
                        If arrKey(cnt) <> (MSVT_Selected & BrameNix.ConstDefinition.sp_iDataRow & TenVT_Selected & BrameNix.ConstDefinition.sp_iDataRow & DVTinh_Selected) Then
                            sArr = Split(arrKey(cnt), BrameNix.ConstDefinition.sp_iDataRow)
                            If sArr.Length = 3 Then
                                ' The caption shows only TenVT; the Tag keeps the whole key, which
                                ' the click handler splits again.
                                .Add(sArr(1)).Tag = arrKey(cnt)
                            End If
                        End If
                    Next
                End With
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Replaces _Data with an empty table of 22 columns, in the order NewRowArr fills them.
        ''' RowIndex and Height are Int32 and the rest are strings. RowIndex is the primary key, so
        ''' adding a second row with an existing RowIndex throws a ConstraintException.
        ''' </summary>
        Private Sub DataClear()
            _Data = New DataTable
            With _Data.Columns
                .Add("State", Type.GetType("System.String"))
                .Add("STT", Type.GetType("System.String"))
                .Add("MSVT", Type.GetType("System.String"))
                .Add("TenVT", Type.GetType("System.String"))
                .Add("DVTinh", Type.GetType("System.String"))
                .Add("KLDonVi", Type.GetType("System.String"))
                .Add("BacHang", Type.GetType("System.String"))
                .Add("NguonMua", Type.GetType("System.String"))
                .Add("LoaiSong", Type.GetType("System.String"))
                .Add("HSLoaiSong", Type.GetType("System.String"))
                .Add("CuLy", Type.GetType("System.String"))
                .Add("CuLyQuyDoi", Type.GetType("System.String"))
                .Add("TongCuLy", Type.GetType("System.String"))
                .Add("GiaCuoc", Type.GetType("System.String"))
                .Add("ChiPhiKhac", Type.GetType("System.String"))
                .Add("TongCuoc", Type.GetType("System.String"))

                .Add("Nhom", Type.GetType("System.String"))
                .Add("RowStyle", Type.GetType("System.String"))
                .Add("RowIndex", Type.GetType("System.Int32"))
                .Add("Height", Type.GetType("System.Int32"))
                .Add("LastTime", Type.GetType("System.String"))
                .Add("MoreInfo", Type.GetType("System.String"))
            End With
            Me._Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
        End Sub

        ''' <summary>
        ''' Builds the same schema into a caller-supplied variable, giving another table the sheet's
        ''' layout. The ByRef argument is replaced with a new table, not cleared.
        ''' </summary>
        Friend Sub DataClear(ByRef iData As DataTable)
            iData = New DataTable
            With iData.Columns
                .Add("State", Type.GetType("System.String"))
                .Add("STT", Type.GetType("System.String"))
                .Add("MSVT", Type.GetType("System.String"))
                .Add("TenVT", Type.GetType("System.String"))
                .Add("DVTinh", Type.GetType("System.String"))
                .Add("KLDonVi", Type.GetType("System.String"))
                .Add("BacHang", Type.GetType("System.String"))
                .Add("NguonMua", Type.GetType("System.String"))
                .Add("LoaiSong", Type.GetType("System.String"))
                .Add("HSLoaiSong", Type.GetType("System.String"))
                .Add("CuLy", Type.GetType("System.String"))
                .Add("CuLyQuyDoi", Type.GetType("System.String"))
                .Add("TongCuLy", Type.GetType("System.String"))
                .Add("GiaCuoc", Type.GetType("System.String"))
                .Add("ChiPhiKhac", Type.GetType("System.String"))
                .Add("TongCuoc", Type.GetType("System.String"))

                .Add("Nhom", Type.GetType("System.String"))
                .Add("RowStyle", Type.GetType("System.String"))
                .Add("RowIndex", Type.GetType("System.Int32"))
                .Add("Height", Type.GetType("System.Int32"))
                .Add("LastTime", Type.GetType("System.String"))
                .Add("MoreInfo", Type.GetType("System.String"))
            End With
            iData.PrimaryKey = New DataColumn() {iData.Columns("RowIndex")}
        End Sub

        ''' <summary>
        ''' Packs the 22 values into an array whose positions match the columns created by
        ''' DataClear, for Rows.Add. RowIndex and Height are converted to Int32 by the table when
        ''' the row is added, so they must hold integer text.
        ''' </summary>
        Friend Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iKLDonVi As String, _
                                ByVal iBacHang As String, ByVal iNguonMua As String, ByVal iLoaiSong As String, ByVal iHSLoaiSong As String, ByVal iCuLy As String, ByVal iCuLyQuyDoi As String, ByVal iTongCuLy As String, ByVal iGiaCuoc As String, _
                                ByVal iChiPhiKhac As String, ByVal iTongCuoc As String, ByVal iNhom As String, ByVal iRowStyle As String, ByVal iRowIndex As String, ByVal iHeight As String, _
                                ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()
            Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh, iKLDonVi, _
                    iBacHang, iNguonMua, iLoaiSong, iHSLoaiSong, iCuLy, iCuLyQuyDoi, iTongCuLy, iGiaCuoc,
                    iChiPhiKhac, iTongCuoc, iNhom, iRowStyle, iRowIndex, iHeight,
                    iLastTime, iMoreInfo}
        End Function

        ''' <summary>
        ''' Appends one blank row at LastRowIndex + 1, with all text empty and Height 0, and returns
        ''' that index.
        ''' </summary>
        Public Overrides Function RowAdd() As Int32
            Dim iRowIndex As Int32 = LastRowIndex + 1
            Me._Data.Rows.Add(Me.NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", iRowIndex, 0, "", ""))
            Me._Data.AcceptChanges()
            Return iRowIndex
        End Function

        ''' <summary>
        ''' Inserts rCount blank rows starting at RowIndex. Every row at or after that index is
        ''' first pushed down by rCount. Returns the new rows in order.
        ''' </summary>
        Public Overrides Function RowAdd(ByVal RowIndex As Int32, Optional ByVal rCount As Int32 = 1) As DataRow()
            Dim rowsADD() As DataRow = Nothing

            If Me._Data.Rows.Count > 0 Then
                Dim iDRS() As DataRow = Me._Data.Select("RowIndex>=" & RowIndex)
                If iDRS IsNot Nothing Then
                    ' Select without a sort returns rows in primary-key order, so walking from the
                    ' end moves the highest index first and no two rows ever share a RowIndex.
                    ' Example: with rows 5, 6, 7 and an insert at 5 with rCount 1, the moves are
                    ' 7→8, 6→7, 5→6; moving 5 first would collide with 6.
                    For cnt As Int32 = iDRS.Length - 1 To 0 Step -1
                        With iDRS(cnt)
                            .Item("RowIndex") += rCount
                        End With
                    Next
                    iDRS = Nothing
                End If
            End If
            ' An index past the end is clamped to just after the last row, so the inserted rows
            ' leave no gap.
            If RowIndex > LastRowIndex Then RowIndex = LastRowIndex + 1
            '----------------------------------------------------------------------------------------------------------
            ReDim rowsADD(-1 + rCount)
            For cnt As Int32 = 1 To rCount
                rowsADD(cnt - 1) = Me._Data.Rows.Add(Me.NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", RowIndex, 0, "", ""))
                RowIndex += 1
            Next
            '----------------------------------------------------------------------------------------------------------
            Me._Data.AcceptChanges()
            Return rowsADD
        End Function

        Public Sub RowRemove(ByVal RowIndex As Int32, Optional ByVal rCount As Int32 = 1)
            ' Deletes rows RowIndex through RowIndex + rCount - 1 inclusive, then closes the gap.
            ' Example: RowIndex 3 with rCount 2 deletes rows 3 and 4, and rows 5 and 6 become 3
            ' and 4.
            Dim iDRS() As DataRow = Me._Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & RowIndex + rCount - 1 & ")")
            If iDRS IsNot Nothing Then
                For cnt As Int32 = 0 To iDRS.Length - 1
                    iDRS(cnt).Delete()
                Next
            End If
            ' Select leaves out deleted rows, so only surviving rows after the gap are shifted.
            ' Ascending order works here because each row moves into an index that is already
            ' vacated.
            iDRS = Me._Data.Select("RowIndex>" & RowIndex + rCount - 1)
            If iDRS IsNot Nothing Then
                For cnt As Int32 = 0 To iDRS.Length - 1
                    With iDRS(cnt)
                        .Item("RowIndex") -= rCount
                    End With
                Next
                iDRS = Nothing
            End If
            ' AcceptChanges physically removes the rows marked as deleted.
            Me._Data.AcceptChanges()
        End Sub

        ''' <summary>
        ''' Tra ve row vat lieu truoc vi tri pos
        ''' </summary>
        Private Function PrevVLRow(ByVal RowIndex As Int32) As DataRow
            ' Sorting RowIndex descending makes the first match the nearest 'VT' row at or above
            ' the position; the row at the position counts if it is a 'VT' row itself.
            Dim iDRS() As DataRow
            '01. Kiem tra 
            If Me._Data Is Nothing Then Return Nothing
            '02. Tim row
            iDRS = Me._Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='VT')", "RowIndex DESC")
            If iDRS Is Nothing Then Return Nothing
            If iDRS.Length = 0 Then Return Nothing
            Return iDRS(0)
        End Function

        ''' <summary>
        ''' Adds the rows for one material at RowIndex and advances RowIndex past them through
        ''' ByRef. If LuuLaiVTDaTinhCuoc stored rows for this material, they are restored; otherwise
        ''' one fresh 'VT' row is built.
        ''' </summary>
        Private Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
            Dim tMSVT As String, tTenVT As String, tDVTinh As String, tTyTrong As Double = 1
            Dim tBacHang As String
            Dim strArr As String
            Try
                With DR
                    tMSVT = BrameNix.Converts.ToStr(.Item("MSVT"), "")
                    tTenVT = BrameNix.Converts.ToStr(.Item("TenVT"), "")
                    tDVTinh = BrameNix.Converts.ToStr(.Item("DVTinh"), "")

                    ' The key matches the LuuLaiVTDaTinhCuoc format: upper-cased MSVT, TenVT and
                    ' DVTinh joined by sp_iDataRow. The Hashtable lookup is exact, so any
                    ' difference in spacing or in TenVT case misses the stored rows.
                    strArr = tMSVT.ToUpper & BrameNix.ConstDefinition.sp_iDataRow & tTenVT & BrameNix.ConstDefinition.sp_iDataRow & tDVTinh
                    If Me.VTDaTinhCuoc.ContainsKey(strArr) Then
                        Return Me.FillDataRow_CuocLines(CStr(Me.VTDaTinhCuoc.Item(strArr)), STT, RowIndex)
                    Else
                        tBacHang = mCuocSong.AutoDetectBacHang(tTenVT)
                        ' KLDonVi becomes the factor from the unit to tonnes: tấn gives 1, kg
                        ' gives 1/1000 = 0.001, and gam or gram give 1/1000000. Any other unit
                        ' takes TyTrong from the material catalogue, or 0 when it is missing. The
                        ' unit is compared after ToLower, so case does not matter.
                        If tDVTinh.ToLower = "tấn" Then
                            tTyTrong = 1
                        ElseIf tDVTinh.ToLower = "kg" Then
                            tTyTrong = 1.0# / 1000.0#
                        ElseIf tDVTinh.ToLower = "gam" Then
                            tTyTrong = 1.0# / 1000000.0#
                        ElseIf tDVTinh.ToLower = "gram" Then
                            tTyTrong = 1.0# / 1000000.0#
                        Else
                            tTyTrong = BrameNix.Converts.ToDbl(DGCollection.DGCollect.VTInfos(tMSVT, "TyTrong"), 0)
                        End If

                        ' Fresh material row: STT as given, BacHang detected from the name,
                        ' LoaiSong "Loại 1" with coefficient 1, all distances and costs 0, and
                        ' Nhom "VT".
                        Me._Data.Rows.Add(Me.NewRowArr( _
                                          "", STT, _
                                          tMSVT, _
                                          tTenVT, _
                                          tDVTinh, _
                                          tTyTrong, _
                                          tBacHang, _
                                          "", _
                                          "Loại 1", _
                                          1, _
                                          0, 0, 0, 0, 0, 0, _
                                          "VT", "", RowIndex, 0, "", ""))
                        RowIndex += 1
                        Return True
                    End If

                End With
            Catch ex As Exception
                ' After reporting, the function returns False, the default Boolean value.
                BrameNix.mEEr.Report(ex, "GridCuocVC.FillDataRow", "", Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Restores stored lines. Lines are separated by sp_oDataRow and fields by sp_iDataRow, in
        ''' column order. Example: three stored lines at RowIndex 10 become rows 10, 11 and 12, and
        ''' the caller's RowIndex ends at 13.
        ''' </summary>
        Private Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
            Dim sArr() As String
            Dim sArrLine() As String
            Dim i As Integer

            Try
                If CuocLines = "" Then Return False
                sArr = Split(CuocLines, BrameNix.ConstDefinition.sp_oDataRow)

                '-------------------------------------
                For i = 0 To sArr.Length - 1
                    sArrLine = Split(sArr(i), BrameNix.ConstDefinition.sp_iDataRow)
                    If i = 0 Then
                        ' Only the first line, the material row, gets the new STT in column 1;
                        ' later lines keep the STT stored with them.
                        sArrLine(1) = STT
                    End If
                    ' The stored RowIndex is overwritten so the restored lines land at the current
                    ' insertion point rather than at their old positions.
                    sArrLine(ColIndex_RowIndex) = RowIndex
                    Me._Data.Rows.Add(sArrLine)

                    RowIndex += 1
                Next
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocSong_CaoBang.FillDataRow_CuocLines", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds VTDaTinhCuoc from the current table. Each run of consecutive rows sharing a
        ''' material key becomes one string of serialized rows, which FillDataRow later hands to
        ''' FillDataRow_CuocLines.
        ''' </summary>
        Friend Overrides Sub LuuLaiVTDaTinhCuoc()
            Dim sArr() As DataRow
            Dim MSVT As String, TenVT As String, DVTinh As String
            Dim VLKey As String, VLKey_Pre As String = ""

            Dim CuocLines As String = ""
            Try
                ' The cache is reset first, so any early exit leaves it empty and FillDataRow then
                ' builds fresh rows for every material.
                Me.VTDaTinhCuoc = New Hashtable

                If Me._Data Is Nothing Then Exit Sub
                ' Rows of groups TH, LU and CH are left out. The rest are read in sheet order, so
                ' each material's rows form runs.
                sArr = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")

                If sArr.Length = 0 Then Exit Sub
                ' With more than 50000 rows, the cache is left empty.
                If sArr.Length > 50000 Then Exit Sub

                For cnt As Int32 = 0 To sArr.Length - 1
                    MSVT = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(sArr(cnt).Item("MSVT"), "")).Value, "").Trim.ToUpper
                    ' Rows with a blank MSVT are skipped without closing the current run, so they
                    ' neither start a run nor join one.
                    If MSVT <> "" Then
                        TenVT = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(sArr(cnt).Item("TenVT"), "")).Value, "")
                        DVTinh = BrameNix.Converts.ToStr(New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(sArr(cnt).Item("DVTinh"), "")).Value, "")

                        VLKey = MSVT & BrameNix.ConstDefinition.sp_iDataRow & TenVT & BrameNix.ConstDefinition.sp_iDataRow & DVTinh
                        ' A key change closes the previous run. Only the first run of a key is
                        ' kept, so later runs of the same material are dropped. Example: keys A,
                        ' A, B, A give A two lines and B one line, and the last A is ignored.
                        If VLKey <> VLKey_Pre Then
                            If VLKey_Pre <> "" Then
                                If Not Me.VTDaTinhCuoc.ContainsKey(VLKey_Pre) Then
                                    Me.VTDaTinhCuoc.Add(VLKey_Pre, CuocLines)
                                End If
                            End If

                            ' Each row is serialized by DataRow2Str, and the lines of a run are
                            ' joined with sp_oDataRow, the separator FillDataRow_CuocLines splits
                            ' on.
                            CuocLines = Converts.DataRow2Str(sArr(cnt), -1)
                            VLKey_Pre = VLKey
                        Else
                            CuocLines &= BrameNix.ConstDefinition.sp_oDataRow & Converts.DataRow2Str(sArr(cnt), -1)
                        End If

                    End If
                Next

                ' The last run has no key change after it, so it is stored after the loop.
                If VLKey_Pre <> "" Then
                    If Not Me.VTDaTinhCuoc.ContainsKey(VLKey_Pre) Then
                        Me.VTDaTinhCuoc.Add(VLKey_Pre, CuocLines)
                    End If
                End If

            Catch ex As Exception
                ' Errors are reported, and whatever was stored before the error stays in the
                ' cache.
                BrameNix.mEEr.Report(ex, "cCuocSong.LuuLaiVTDaTinhCuoc", "", Nothing)
            End Try
        End Sub

    End Class
End Namespace
