' Backs a spreadsheet-style user control that edits a price table held in the DataTable _Data.
' Grid rows 0 to 2 are header rows for the title, the note and the txt_DVTinhTien text, and row 3
' is left alone. Data rows start at StartDataRow and map to _Data rows by subtracting it. EndEdit,
' Paste and ClearSelection write into _Data and recompute the derived price columns. They then
' pass changed rows through UpdateData and Update2TLData, which rewrite the matching "VTs" strings
' in MyGD.TLData and clear MyGD.CTVT. Mutating operations store a before/after pair of table
' clones in _UnRedo, and Undo or Redo assigns one of them back to Data.
Imports MiraLio
Imports BrameNix
Imports BrameNix.Texts
Imports BrameNix.Numbers
Imports ZenriRen
Imports SpreadsheetGear
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Imports RenreDex.Zendaria

Partial Public Class GridGiaNCQT
    Inherits UserControl

    ''' <summary>
    ''' Grid row index that corresponds to _Data row 0: Copy and ClearSelection subtract it, and
    ''' Update2TLData treats any smaller index as "all rows".
    ''' </summary>
    Private StartDataRow As Int32
    ''' <summary>
    ''' Set only at the end of a successful Load, so SizeChanged skips drawing before headers and
    ''' columns exist.
    ''' </summary>
    Private MeLoadOK As Boolean

    ''' <summary>
    ''' Column of the data row that EndEdit resets to 0 after every cell edit.
    ''' </summary>
    Friend ColIndex_Height As Integer


    ''' <summary>
    ''' Undo/redo store whose items hold the whole table before and after an operation, never single
    ''' cells.
    ''' </summary>
    Private _UnRedo As EtaUnReDo.cEtaUnReDo
    ''' <summary>
    ''' Text for header row 2: Copy returns it for that row and ClearSelection empties it.
    ''' </summary>
    Friend txt_DVTinhTien As String

    ''' <summary>
    ''' Commits the in-place text box to the selected cell and returns True. It returns False when
    ''' an exception is reported, and also when no edit is in progress, because the function then
    ''' falls through with the Boolean default.
    ''' </summary>
    Private Function EndEdit() As Boolean
        Try
            If _IsEditing Then
                ToolBar.mToolBar.EnableSaveButton(True)
                ' Hides the text box by moving it just past the control's left edge rather than
                ' toggling Visible; Load uses the same offset.
                txt_Focus.Left = -txt_Focus.Width - 3
                _IsEditing = False
                Dim UnReDoItem As EtaUnReDo.cEtaUnReDoItem = Nothing

                ' The "before" snapshot is taken ahead of any write, so Undo restores the table
                ' exactly as it was before this edit; the "after" snapshot follows at the end.
                UnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

                Select Case RangeSelected.RowIndex
                    Case 0
                        txt_TieuDeBang = txt_Focus.Text
                        rTieuDeBang.Value = txt_TieuDeBang

                        ' The title is kept in three places: the field, the rTieuDeBang range and
                        ' TelteTro's TieuDeBang entry keyed by "GridGiaNC" and -1.
                        Zendaria.TelteTro.mTelteTro.TieuDeBang("GridGiaNC", -1) = txt_TieuDeBang
                    Case 1
                        rGhiChu.Value = txt_Focus.Text
                        txt_GhiChu = txt_Focus.Text
                        ' An empty note is stored as one space; ClearSelection clears the note to
                        ' the same single space.
                        If txt_GhiChu = "" Then
                            txt_GhiChu = " "
                        End If
                    Case 2
                        rDVTinhTien.Value = txt_Focus.Text
                    Case 3

                    Case Else
                        Dim NewTextValue As String = Trim(txt_Focus.Text)
                        ' The raw text is converted according to the target column by
                        ' GetCellValueFromText, so numeric columns get numbers rather than
                        ' strings.
                        Dim NewValue As Object = GetCellValueFromText(txt_Focus.Text, RangeSelected.ColumnIndex)

                        Dim MSVT As String
                        Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
                        With DR
                            ' MSVT is read before the new value is written, so when the code
                            ' column itself is edited the check below still uses the old code.
                            MSVT = BrameNix.Converts.ToStr(.Item(ColIndex_MSVT), "")

                            .Item(RangeSelected.ColumnIndex) = NewValue
                            .Item(ColIndex_Height) = 0  'resfresh height

                            Select Case RangeSelected.ColumnIndex
                                Case ColIndex_GiaGoc
                                    ' In the NhanHeSo mode the product is rebuilt from GiaTB, not
                                    ' from the edited GiaGoc. With GiaTB 200000 and HSGiaTB 1.2,
                                    ' GiaTBxHS and GiaHT both become 240000.
                                    If MyGD.NC_CachTinhGiaNC = CachTinhGiaNCEnum.NhanHeSo Then
                                        .Item(ColIndex_GiaTBxHS) = BrameNix.Converts.ToDbl(.Item(ColIndex_GiaTB), 0) * BrameNix.Converts.ToDbl(.Item(ColIndex_HSGiaTB), 0)
                                        .Item(ColIndex_GiaHT) = BrameNix.Converts.ToDbl(.Item(ColIndex_GiaTBxHS), 0)
                                    End If
                                    ' The code and new GiaGoc go to
                                    ' DGCollection.DGCollect.UpdateGiaGocIfZero; a conversion
                                    ' error here lands in the Catch and the edit reports False.
                                    DGCollection.DGCollect.UpdateGiaGocIfZero(MSVT, CDbl(NewValue))
                                Case ColIndex_HSGiaTB
                                    If MyGD.NC_CachTinhGiaNC = CachTinhGiaNCEnum.NhanHeSo Then
                                        .Item(ColIndex_GiaTBxHS) = BrameNix.Converts.ToDbl(.Item(ColIndex_GiaTB), 0) * BrameNix.Converts.ToDbl(.Item(ColIndex_HSGiaTB), 0)
                                        .Item(ColIndex_GiaHT) = BrameNix.Converts.ToDbl(.Item(ColIndex_GiaTBxHS), 0)
                                    End If
                                Case ColIndex_GiaTB
                                    ' Commits pending changes in the whole table, so every row
                                    ' state is Unchanged, before this row is handed to MyGD by
                                    ' column name.
                                    _Data.AcceptChanges()
                                    MyGD.UpdateGiaTBsFromDataRow(DR, "MSVT", "TenVT", "DVTinh", "GiaGoc", "GiaTB")
                                Case ColIndex_GiaHT ' Nếu sua GiaHT thì cũng sửa luôn GiáTB nếu nhóm NCQ
                                    ' Outside QuanDoiMode, or for other groups, only the GiaHT
                                    ' cell written above changes.
                                    If AppMain.QuanDoiMode Then
                                        If BrameNix.Converts.ToStr(.Item("Nhom"), "") = "NCQ" Then
                                            .Item(ColIndex_GiaTB) = NewValue
                                            .Item(ColIndex_GiaHT) = NewValue
                                        End If
                                    End If
                            End Select

                            ' This runs in every mode. In the NhapTay mode, editing HSGiaTB to 2
                            ' with GiaTB 100000 sets GiaTBxHS to 200000, while GiaHT is left
                            ' unchanged.
                            If RangeSelected.ColumnIndex = ColIndex_HSGiaTB Then
                                .Item(ColIndex_GiaTBxHS) = BrameNix.Converts.ToDbl(.Item(ColIndex_GiaTB), 0) * BrameNix.Converts.ToDbl(NewValue, 0)
                            End If
                        End With

                        ' Rows with no code are not pushed to TLData or refilled, but they are
                        ' still redrawn and recorded for undo below.
                        If MSVT <> "" Then
                            UpdateData(RangeSelected.RowIndex)
                            FillData()
                        End If
                End Select
                txt_Focus.Text = ""
                Draw()

                ' Pairs the earlier snapshot with the post-edit table, then flags the document as
                ' changed.
                _UnRedo.Store(UnReDoItem, EtaDataTable.mDataTable.Clone(_Data, ""))
                AppMain.DA.Changed = True
                Return True
            End If
        Catch ex As Exception
            ' On failure no undo item is stored, and _IsEditing has already been cleared, so the
            ' edit cannot be resumed.
            mEEr.Report(ex, "GridGiaNC.EndEdit", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Title and note rows are centred and header row 2 is right-aligned. Row 3 falls through and
    ''' yields the enum default, Left. Data cells are aligned by column: index, unit and coefficient
    ''' centred, code and name left, prices right.
    ''' </summary>
    Private Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As System.Windows.Forms.HorizontalAlignment
        Select Case RowIndex
            Case 0
                Return HorizontalAlignment.Center
            Case 1
                Return HorizontalAlignment.Center
            Case 2
                Return HorizontalAlignment.Right
            Case 3

            Case Else
                Select Case ColumnIndex
                    Case ColIndex_STT, ColIndex_DVTinh, ColIndex_HSGiaTB
                        Return HorizontalAlignment.Center
                    Case ColIndex_MSVT, ColIndex_TenVT
                        Return HorizontalAlignment.Left
                    Case Else
                        Return HorizontalAlignment.Right
                End Select
        End Select
    End Function

    ''' <summary>
    ''' ClearSelection stores no undo item of its own, so Cut wraps Copy plus clear in one
    ''' before/after pair; read-only cells keep their values.
    ''' </summary>
    Sub Cut()
        Try
            Dim UnReDoItem As EtaUnReDo.cEtaUnReDoItem = Nothing

            UnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            Copy()
            ClearSelection(True)

            _UnRedo.Store(UnReDoItem, EtaDataTable.mDataTable.Clone(_Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.Cut", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Puts the selection on the clipboard as tab-separated text. The header rows give their own
    ''' text, and row 3 gives nothing, so the clipboard is cleared.
    ''' </summary>
    Sub Copy()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub
            If RangeSelected.ColumnIndex < 0 Then Exit Sub
            If RangeSelected.RowCount < 1 Then Exit Sub
            If RangeSelected.ColumnCount < 1 Then Exit Sub

            Dim RowText As String = ""
            Dim Result As String = ""

            Select Case RangeSelected.RowIndex
                Case 0
                    Result = txt_TieuDeBang
                Case 1
                    Result = txt_GhiChu
                Case 2
                    Result = txt_DVTinhTien
                Case 3
                Case Else
                    ' While editing, only the text highlighted inside the text box is copied, not
                    ' whole cells.
                    If _IsEditing Then
                        Result = txt_Focus.SelectedText
                    Else
                        Dim CellText As String
                        For i As Integer = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                            RowText = ""
                            For j As Integer = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                                CellText = BrameNix.Converts.ToStr(_Data.Rows(i - StartDataRow).Item(j), "")
                                ' The price columns are taken as the contiguous index range GiaGoc
                                ' through GiaHT, so this relies on their column order.
                                If j >= ColIndex_GiaGoc And j <= ColIndex_GiaHT Then
                                    CellText = CellText.Replace(".", Derchar) ' Dau cham xem la dau ,
                                End If
                                RowText = RowText & Chr(9) & CellText
                            Next
                            ' Each cell is prefixed with a tab and each row with CRLF, and the
                            ' leading separator is cut off afterwards. A 2×2 selection a, b / c, d
                            ' becomes "a<TAB>b<CR><LF>c<TAB>d".
                            RowText = RowText.Substring(Chr(9).ToString.Length)
                            Result = Result & vbCrLf & RowText
                        Next

                        Result = Result.Substring(vbCrLf.Length)
                    End If
            End Select

            If Result = "" Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(Result)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.Copy", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Writes clipboard text into data rows starting at the selected cell. Rows split on CRLF and
    ''' cells on tab, and price rows are then propagated to TLData. The whole operation is one undo
    ''' step.
    ''' </summary>
    Sub Paste()
        Try
            Dim ClipboardText As String = Clipboard.GetText
            If ClipboardText = "" Then Exit Sub
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub

            Dim StartRowIndex As Integer = RangeSelected.RowIndex
            Dim StartColumnIndex As Integer = RangeSelected.ColumnIndex

            If StartRowIndex < 0 Then Exit Sub
            If StartColumnIndex < 0 Then Exit Sub

            Dim UnReDoItem As EtaUnReDo.cEtaUnReDoItem = Nothing

            UnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            Dim Rows() As String
            Dim Cells() As String
            Rows = Split(ClipboardText, vbCrLf)

            Dim MaxColCount As Integer = 0
            Dim RowsHaveChanged As New Hashtable
            Dim DR As DataRow
            Dim ColIndex As Integer

            For i As Integer = 0 To Rows.Length - 1
                ' Spreadsheets end copied text with CRLF, which leaves an empty last element; it
                ' is dropped only when there is more than one line.
                If i = Rows.Length - 1 And Rows.Length > 1 AndAlso Rows(i) = "" Then Exit For

                ' Target rows for which DataRow returns Nothing, such as rows past the end of the
                ' table, are skipped.
                DR = DataRow(StartRowIndex + i)

                If Not DR Is Nothing Then
                    Cells = Split(Rows(i), Chr(9))

                    MaxColCount = Math.Max(MaxColCount, Cells.Length)
                    ' A final one-cell line after earlier multi-cell lines is ignored. For
                    ' "1<TAB>2<CR><LF>3" only the first line is pasted.
                    If i = Rows.Length - 1 AndAlso Cells.Length = 1 AndAlso MaxColCount > 1 Then Exit For

                    ' The cell count is capped so nothing lands beyond GiaHT. Starting at GiaHT
                    ' with three cells writes one; starting to the right of GiaHT writes none.
                    For j As Integer = 0 To Math.Min(Cells.Length, ColIndex_GiaHT + 1 - StartColumnIndex) - 1
                        ColIndex = StartColumnIndex + j
                        If ColIndex >= ColIndex_GiaGoc AndAlso ColIndex <= ColIndex_GiaHT Then
                            'remove dau phan cach hang ngan
                            Cells(j) = Cells(j).Replace(" ", "")

                            ' Either way spaces and dots go as thousands separators and a comma
                            ' becomes the decimal point, so "1.234,5" becomes "1234.5" and "12
                            ' 500" becomes "12500".
                            If Cells(j).Contains(",") And Cells(j).Contains(".") Then
                                Cells(j) = Cells(j).Replace(".", "")
                                Cells(j) = Cells(j).Replace(",", ".")
                            Else
                                Cells(j) = Cells(j).Replace(".", "")
                                Cells(j) = Cells(j).Replace(",", ".")
                            End If

                            ' Each grid row is recorded once, with the first price column changed;
                            ' rows where only text columns were pasted are not propagated to
                            ' TLData.
                            If Not RowsHaveChanged.ContainsKey(StartRowIndex + i) Then
                                RowsHaveChanged.Add(StartRowIndex + i, StartColumnIndex + j)
                            End If
                        End If

                        ' The text is assigned as a string and the column's type converts it.
                        ' Fields past the GiaHT column, the last one shown, are not written.
                        DR(ColIndex) = Cells(j)
                    Next
                End If
            Next
            Rows = Nothing
            Cells = Nothing
            DR = Nothing

            ' Propagation happens before the "after" snapshot, so the stored table matches what
            ' was pushed.
            UpdateData(RowsHaveChanged)
            _UnRedo.Store(UnReDoItem, EtaDataTable.mDataTable.Clone(_Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.Paste", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the selected cells. By default it skips cells IsReadOnlyCell reports as read-only;
    ''' price and coefficient cells become 0 and other cells become empty strings. No undo item is
    ''' stored here.
    ''' </summary>
    Sub ClearSelection(Optional ByVal WithoutReadOnlyCells As Boolean = True)
        Try
            Select Case RangeSelected.RowIndex
                Case 0
                    txt_TieuDeBang = ""
                Case 1
                    txt_GhiChu = " "
                Case 2
                    txt_DVTinhTien = ""
                Case 3
                Case Else
                    Dim RowsHaveChanged As New Hashtable

                    For i As Integer = 0 To RangeSelected.RowCount - 1
                        For j As Integer = 0 To RangeSelected.ColumnCount - 1
                            If WithoutReadOnlyCells Then
                                If IsReadOnlyCell(RangeSelected.RowIndex + i, RangeSelected.ColumnIndex + j) = False Then
                                    ' Clearing HSGiaTB also zeroes GiaTBxHS, but GiaHT is not
                                    ' recomputed.
                                    If RangeSelected.ColumnIndex + j = ColIndex_HSGiaTB Then _Data.Rows(RangeSelected.RowIndex + i - StartDataRow).Item(ColIndex_GiaTBxHS) = 0
                                    Select Case RangeSelected.ColumnIndex + j
                                        Case ColIndex_GiaGoc, ColIndex_GiaTB, ColIndex_GiaHT, ColIndex_HSGiaTB
                                            _Data.Rows(RangeSelected.RowIndex + i - StartDataRow).Item(RangeSelected.ColumnIndex + j) = 0
                                        Case Else
                                            _Data.Rows(RangeSelected.RowIndex + i - StartDataRow).Item(RangeSelected.ColumnIndex + j) = ""
                                    End Select
                                End If
                            Else
                                If RangeSelected.ColumnIndex + j = ColIndex_HSGiaTB Then _Data.Rows(RangeSelected.RowIndex + i - StartDataRow).Item(ColIndex_GiaTBxHS) = 0
                                Select Case RangeSelected.ColumnIndex + j
                                    Case ColIndex_GiaGoc, ColIndex_GiaTB, ColIndex_GiaHT, ColIndex_HSGiaTB
                                        _Data.Rows(RangeSelected.RowIndex + i - StartDataRow).Item(RangeSelected.ColumnIndex + j) = 0
                                    Case Else
                                        _Data.Rows(RangeSelected.RowIndex + i - StartDataRow).Item(RangeSelected.ColumnIndex + j) = ""
                                End Select
                            End If
                            ' This check sits outside the read-only test, so a selected read-only
                            ' price cell still queues its row for propagation.
                            If RangeSelected.ColumnIndex + j >= ColIndex_GiaGoc And RangeSelected.ColumnIndex + j <= ColIndex_GiaHT AndAlso _
                                    Not RowsHaveChanged.ContainsKey(RangeSelected.RowIndex + i) Then
                                RowsHaveChanged.Add(RangeSelected.RowIndex + i, RangeSelected.ColumnIndex + j)
                            End If

                        Next
                    Next

                    UpdateData(RowsHaveChanged)
            End Select
        Catch ex As Exception
            mEEr.Report(ex, "ClearSelection", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the HP tree depth first and overwrites name, unit and the four prices on every node
    ''' whose MSVT matches, at any depth. It returns True when at least one node matched, and False
    ''' for a Nothing or empty array. Children are searched even below a matching node, so
    ''' duplicates in separate branches are all updated.
    ''' </summary>
    Private Function FillHPs(ByRef HPs() As ElriNia.cHP, ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, ByVal GiaGoc As Double, ByVal GiaTB As Double, ByVal HSGiaTB As Double, ByVal GiaHT As Double) As Boolean
        If HPs Is Nothing Then Return False
        If HPs.Length = 0 Then Return False

        Dim IsExistFill As Boolean = False
        With Me
            For i As Integer = 0 To HPs.Length - 1
                If Not HPs(i) Is Nothing Then
                    With HPs(i)
                        If .MSVT = MSVT Then
                            .TenVT = TenVT
                            .DVTinh = DVTinh
                            .GiaGoc = GiaGoc
                            .GiaTB = GiaTB
                            .HSGiaTB = HSGiaTB
                            .GiaHT = GiaHT
                            IsExistFill = True
                        End If
                        If Not .HP Is Nothing Then IsExistFill = IsExistFill Or FillHPs(.HP, MSVT, TenVT, DVTinh, GiaGoc, GiaTB, HSGiaTB, GiaHT)
                    End With
                End If
            Next
        End With

        Return IsExistFill
    End Function

    ''' <summary>
    ''' Pushes one grid row, or every row when the index is -1, to TLData, then clears MyGD.CTVT.
    ''' </summary>
    Friend Function UpdateData(Optional ByVal RowIndex As Integer = -1) As Boolean
        Update2TLData(RowIndex)
        MyGD.CTVT = Nothing
    End Function
    ''' <summary>
    ''' Keys are grid row indexes sorted ascending before pushing; the stored column values are not
    ''' used here. MyGD.CTVT is cleared once after all rows.
    ''' </summary>
    Friend Sub UpdateData(ByVal htRowIndexs As Hashtable)
        If _Data Is Nothing Then Exit Sub
        If htRowIndexs Is Nothing Then Exit Sub
        If htRowIndexs.Count = 0 Then Exit Sub
        Dim KeysArr(0 To htRowIndexs.Count - 1) As Integer
        htRowIndexs.Keys.CopyTo(KeysArr, 0)
        Array.Sort(KeysArr)
        For i As Integer = 0 To KeysArr.Length - 1
            Update2TLData(KeysArr(i))
        Next
        MyGD.CTVT = Nothing
    End Sub
    ''' <summary>
    ''' An index at or beyond StartDataRow selects one row; anything smaller, including the default
    ''' -1, selects every row of _Data.
    ''' </summary>
    Friend Function Update2TLData(Optional ByVal RowIndex As Integer = -1) As Boolean
        Try
            If _Data Is Nothing Then Return False
            Dim DRs() As System.Data.DataRow
            If RowIndex >= StartDataRow Then
                ReDim DRs(0 To 0)
                DRs(0) = DataRow(RowIndex)
                If DRs(0) Is Nothing Then Return False
            Else
                DRs = _Data.Select
            End If
            If DRs Is Nothing Then Return False
            If DRs.Length = 0 Then Return False
            Dim CK As String
            Dim ArrCK() As String
            Dim TLDR As System.Data.DataRow
            With Me
                Dim cHPCV As Zendaria.EtaData.cHPCV
                For i As Integer = 0 To DRs.Length - 1
                    Dim VL As String = CStr(DRs(i).Item(.ColIndex_MSVT))
                    ' TLRowIndexes holds comma-separated indexes into MyGD.TLData; "3,7" updates
                    ' TLData(3) and TLData(7). Rows with an empty list are skipped.
                    CK = BrameNix.Converts.ToStr((DRs(i))("TLRowIndexes"), "")
                    If CK = "" Then Continue For
                    ArrCK = Split(CK, ",")
                    For j As Integer = 0 To ArrCK.Length - 1
                        TLDR = MyGD.TLData(CInt(ArrCK(j)))
                        If Not TLDR Is Nothing Then
                            ' Each linked row's "VTs" text is parsed into a cHPCV, its NhanCongs
                            ' tree is filled with this row's values, and the result is written
                            ' back through ToStrX. The write-back happens even when FillHPs found
                            ' no match.
                            cHPCV = New Zendaria.EtaData.cHPCV(BrameNix.Converts.ToStr(TLDR("VTs"), ""))
                            If Not cHPCV Is Nothing Then
                                FillHPs(cHPCV.NhanCongs, CStr(MiraLio.Converts.CellValue(DRs(i), .ColIndex_MSVT, Nothing, False)), CStr(MiraLio.Converts.CellValue(DRs(i), .ColIndex_TenVT, Nothing, False)), CStr(MiraLio.Converts.CellValue(DRs(i), .ColIndex_DVTinh, Nothing, False)), CDbl(MiraLio.Converts.CellValue(DRs(i), .ColIndex_GiaGoc, 0, True)), CDbl(MiraLio.Converts.CellValue(DRs(i), .ColIndex_GiaTB, 0, True)), CDbl(MiraLio.Converts.CellValue(DRs(i), .ColIndex_HSGiaTB, 1, True)), CDbl(MiraLio.Converts.CellValue(DRs(i), .ColIndex_GiaHT, 0, True)))
                                TLDR("VTs") = cHPCV.ToStrX()
                            End If
                        End If
                    Next
                Next
            End With
            TLDR = Nothing
            DRs = Nothing
            Return True
        Catch ex As Exception
            ' Any failure aborts the remaining rows and reports under the UpdateData label; rows
            ' already written stay changed.
            mEEr.Report(ex, "GridGiaNC.UpdateData", "", Nothing)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Full resync: every row is pushed to TLData, MyGD.CTVT is cleared, the grid is refilled from
    ''' the data, then redrawn.
    ''' </summary>
    Friend Sub RefreshMe()
        Try
            Update2TLData(-1)
            MyGD.CTVT = Nothing
            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.RefreshMe", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the DataRow for a grid index and defers to the DataRow overload.
    ''' </summary>
    Private Sub RefreshRow(ByVal RowIndex As Integer, ByVal CachTinhGiaNC As CachTinhGiaNCEnum)
        Call RefreshRow(DataRow(RowIndex), CachTinhGiaNC)
    End Sub
    ''' <summary>
    ''' Rebuilds GiaHT from GiaTB and HSGiaTB. Each is read as text, parsed through a WelroVan.Range
    ''' at 1,1 and converted to Double with 0 as the fallback. In the NhanHeSo mode GiaTB 150000
    ''' with 1.1 gives 165000 for both GiaTBxHS and GiaHT. NhapTay copies GiaTB, and other modes
    ''' leave the row untouched.
    ''' </summary>
    Private Sub RefreshRow(ByVal DR As System.Data.DataRow, ByVal CachTinhGiaNC As CachTinhGiaNCEnum)
        Try
            Dim MyRange As New WelroVan.Range(-1, -1, 0, 0)
            Dim PriceString As String
            Dim GiaTB As Double, HSGiaDC As Double

            With DR
                Dim RowIndex As Integer = CInt(.Item("RowIndex"))

                PriceString = BrameNix.Converts.ToStr(.Item("GiaTB"), "")
                MyRange.FromStr(1, 1, PriceString)
                GiaTB = BrameNix.Converts.ToDbl(MyRange.Value, 0)

                PriceString = BrameNix.Converts.ToStr(.Item("HSGiaTB"), "")
                MyRange.FromStr(1, 1, PriceString)
                HSGiaDC = BrameNix.Converts.ToDbl(MyRange.Value, 0)

                Select Case CachTinhGiaNC
                    Case CachTinhGiaNCEnum.NhapTay
                        .Item("GiaHT") = GiaTB
                    Case CachTinhGiaNCEnum.NhanHeSo
                        .Item("GiaTBxHS") = GiaTB * HSGiaDC
                        .Item("GiaHT") = GiaTB * HSGiaDC
                End Select
            End With
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.RefreshRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Visual setup runs first. If AppMain.StartUpOK is False, loading stops before header ranges
    ''' and columns are built, and MeLoadOK stays False. The final SizeChanged call performs the
    ''' first Draw.
    ''' </summary>
    Private Sub GridGiaNC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            CMS_Grid.Renderer = New clsMenuRenderer
            GridDotPen.DashStyle = DashStyle.Dot
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow

            txt_Focus.BorderStyle = BorderStyle.None
            txt_Focus.Multiline = True
            txt_Focus.Left = -txt_Focus.Width - 3

            If AppMain.StartUpOK = False Then
                Exit Sub
            End If

            InitHeaderRanges()

            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

            MeLoadOK = True
            GridGiaNC_SizeChanged(Nothing, Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC_Load", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Resizes before Load completes are ignored, since drawing needs the header ranges and columns
    ''' set up in Load.
    ''' </summary>
    Private Sub GridGiaNC_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MeLoadOK = False Then Exit Sub
        Draw()
    End Sub

    ''' <summary>
    ''' The store can be replaced from outside the control; CanUndo and CanRedo report False while
    ''' it is Nothing.
    ''' </summary>
    Friend Property UnRedo() As EtaUnReDo.cEtaUnReDo
        Get
            Return _UnRedo
        End Get
        Set(ByVal value As EtaUnReDo.cEtaUnReDo)
            _UnRedo = value
        End Set
    End Property

    Public ReadOnly Property CanUndo() As Boolean
        Get
            If _UnRedo Is Nothing Then
                Return False
            Else
                Return _UnRedo.CanUndo
            End If
        End Get
    End Property
    Public ReadOnly Property CanRedo() As Boolean
        Get
            If _UnRedo Is Nothing Then
                Return False
            Else
                Return _UnRedo.CanRedo
            End If
        End Get
    End Property
    Public Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Return _Undo(DrawWhenOK)
    End Function
    Public Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Return _Redo(DrawWhenOK)
    End Function
    ''' <summary>
    ''' Returns False when the store has nothing to undo; otherwise it restores the snapshot and
    ''' optionally redraws.
    ''' </summary>
    Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim Item As EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo

        If Item Is Nothing Then
            Return False
        ElseIf FillEtaUnReDoItem(Item, True) Then
            If DrawWhenOK Then Draw()
            Return True
        End If
    End Function
    Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim Item As EtaUnReDo.cEtaUnReDoItem = _UnRedo.Redo

        If Item Is Nothing Then
            Return False
        ElseIf FillEtaUnReDoItem(Item, False) Then
            If DrawWhenOK Then Draw()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Only "DataTable" items are handled: Undo takes DataBefore and Redo takes DataAfter. The
    ''' snapshot goes through EtaDataTable.mDataTable.Clone before being assigned to Data. A Nothing
    ''' snapshot or another item type yields False.
    ''' </summary>
    Private Function FillEtaUnReDoItem(ByVal Item As EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
        Select Case Item.Type
            Case "DataTable"
                Dim DT As DataTable
                If IsUndo Then
                    DT = Item.DataBefore
                Else
                    DT = Item.DataAfter
                End If

                If Not DT Is Nothing Then
                    Data = EtaDataTable.mDataTable.Clone(DT, "")
                    Return True
                End If
            Case Else
                Return False
        End Select

    End Function

End Class
