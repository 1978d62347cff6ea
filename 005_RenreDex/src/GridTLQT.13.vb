' Editing commands for this grid control: pasting clipboard text, inserting and removing rows, and
' clearing the selected cells. Each command reads its position from RangeSelected and changes the
' rows held in TLData. Paste, RowInsert and RowRemove copy the table into an undo item before any
' change. They store that item with a second copy only after the recalculation and redraw are
' done, so undo returns the table whole. Each command marks AppMain.DA as changed, and each
' reports its exceptions instead of rethrowing them.
Imports MiraLio

Partial Public Class GridTLQT
    Inherits UserControl

    ''' <summary>
    ''' Pastes tab- and line-separated clipboard text starting at the selected cell. Rows are
    ''' written in RowIndex order, then the touched rows are recalculated, the touched groups
    ''' refreshed and the works numbered. One undo entry holds the table before and after.
    ''' </summary>
    Public Sub Paste(Optional ByVal iAutoConvertFont As Boolean = False)
        Try
            '=====================================================================
            If RangeSelected Is Nothing Then Exit Sub
            ' Both the range itself and its row are checked before any clipboard or table work, so
            ' an empty selection does nothing.
            If RangeSelected.RowIndex < 0 Then Exit Sub
            Dim RowIndex As Integer = RangeSelected.RowIndex
            Dim ColumnIndex As Integer = RangeSelected.ColumnIndex
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            '=====================================================================
            Dim cs As String = ""
            ' The list passed to the separator detection narrows as the start column moves right:
            ' from column 0 it holds three indexes, from column 2 one, and from column 3 on it
            ' stays empty.
            Select Case ColumnIndex
                Case 0
                    cs = ";0;1;2;"
                Case 1
                    cs = ";0;1;"
                Case 2
                    cs = ";0;"
            End Select
            '=====================================================================
            Dim CBText As String = ""
            Try
                CBText = Clipboard.GetText()
            Catch ex As Exception
                Exit Sub
            End Try
            ' Text with no line break, space, tab or row separator is tried as compressed data. If
            ' decompressing gives Nothing or "", the clipboard text is used unchanged.
            If CBText IsNot Nothing AndAlso CBText <> "" AndAlso (Not CBText.Contains(ControlChars.CrLf)) AndAlso (Not CBText.Contains(" ")) AndAlso (Not CBText.Contains(ControlChars.Tab)) AndAlso (Not CBText.Contains(BrameNix.ConstDefinition.sp_iDataRow)) Then
                Dim s As String = FenveVia.Compression.CompressFuns.DeCompressString(CBText, "CLIPBOARD_PASSWORD_PLACEHOLDER")
                If s IsNot Nothing AndAlso s <> "" Then CBText = s
            End If
            '=====================================================================
            If CBText Is Nothing Then Exit Sub
            If CBText = "" Then Exit Sub
            CBText = mMath.AutoDetect_Paste_DerSepChar(CBText, cs)
            If CBText = "" Then Exit Sub
            ' Text that still holds the row separator after detection is refused, so data in the
            ' grid's own row format is never pasted as plain cells.
            If CBText.Contains(BrameNix.ConstDefinition.sp_iDataRow) Then Exit Sub
            '=====================================================================
            Dim aEtaUnReDoItem As EtaUnReDo.cEtaUnReDoItem = Nothing
            ' The before-copy is taken before any rows are added. If cloning runs out of memory,
            ' the whole undo history is cleared and the clone is tried once more.
            aEtaUnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"), Nothing, Nothing)
            If EtaDataTable.mDataTable.OutOfMemory Then
                _UnRedo.Clear(True, True)
                aEtaUnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"), Nothing, Nothing)
            End If
            '=====================================================================
            Dim reRows() As String = Split(CBText, ControlChars.CrLf)
            ' A trailing line break would leave an empty last piece: "a\tb\r\nc\r\n" splits into
            ' three parts, and the last is dropped, leaving two rows.
            If reRows.Length > 1 AndAlso reRows(reRows.Length - 1).Trim = "" Then ReDim Preserve reRows(reRows.Length - 2)
            Dim reCells() As String = Nothing
            '-----------------
            Dim iExRowCount As Integer = TLData.LastRowIndex - (RangeSelected.RowIndex + reRows.Length)
            If iExRowCount < 0 Then TLData.RowAdd(RangeSelected.RowIndex + 1, -iExRowCount + 1)

            Dim _CalcRowList As New Hashtable()
            Dim _RefreshNNCGroups As New List(Of Integer)
            Dim aTable As DataTable = TLData.Data
            ' The group above the start row is refreshed too, since pasted rows may belong to it.
            _RefreshNNCGroups.Add(TLData.GetPrevCVIndex(RowIndex))
            ' Rows are matched to pasted lines by position in RowIndex order, so aRows(Row)
            ' receives reRows(Row).
            Dim aRows() As DataRow = aTable.Select("(RowIndex>=" & RowIndex & ")AND(RowIndex<=" & RowIndex + reRows.Length - 1 & ")", "RowIndex")
            If Not (aRows Is Nothing OrElse aRows.Length <= 0) Then
                Dim iColCV_Ordinal As Integer = aTable.Columns("RowIndex").Ordinal
                For Row As Integer = 0 To aRows.Length - 1
                    '=====================================================================
                    If Row > reRows.Length - 1 Then Exit For
                    '-----------------
                    RowIndex = CInt(aRows(Row)("RowIndex"))
                    '-----
                    reCells = Split(reRows(Row), ControlChars.Tab)
                    Dim soCot As Integer = -1
                    For i As Integer = 0 To reCells.Length - 1
                        ' soCot is read from the pasted cell that lands in the RowIndex column,
                        ' with -1 when it is not a number. It is passed to RepairFormulaOnPaste
                        ' for columns 13 to 16.
                        If (ColumnIndex + reCells.Length - 1) >= iColCV_Ordinal Then soCot = BrameNix.Converts.ToInt(reCells(iColCV_Ordinal - ColumnIndex), -1)
                        Dim DCot As Integer = ColumnIndex + i
                        Select Case DCot
                            Case 3, 4, 5
                                If iAutoConvertFont Then
                                    reCells(i) = BrameNix.Converts.AutoConvertFont(reCells(i))
                                Else
                                    reCells(i) = reCells(i)
                                End If
                        End Select
                        '============================================================================
                        If DCot > aTable.Columns.Count - 1 Then Exit For
                        Dim aDataColumn As DataColumn = aTable.Columns(DCot)
                        Dim sDataType As String = aDataColumn.DataType.ToString
                        Dim sColumnName As String = aDataColumn.ColumnName
                        If sDataType.EndsWith("String") Then
                            Select Case DCot
                                Case 3
                                    aRows(Row)(DCot) = reCells(i)
                                    ' Column 3 text causes a recalculation only on rows whose
                                    ' column 2 is empty.
                                    If BrameNix.Converts.ToStr(aRows(Row)(2), "") = "" AndAlso (Not _CalcRowList.ContainsKey(RowIndex)) Then _CalcRowList.Add(RowIndex, "")
                                Case 6, 7, 8, 9, 10, 11
                                    Dim val As Object
                                    ' A formula is evaluated on a copy with commas turned into
                                    ' dots. Example: "=2,5*4" evaluates "=2.5*4" to 10, and the
                                    ' cell stores 10, the cell separator, then the original
                                    ' "=2,5*4". A result that is not a number leaves the text
                                    ' unchanged.
                                    If reCells(i).StartsWith("=") Then
                                        val = mMath.TinhBieuThuc(reCells(i).Replace(",", "."), False)
                                        If MiraLio.Checks.IsNumber(val) Then reCells(i) = val & BrameNix.ConstDefinition.sp_iCell & reCells(i)
                                    Else '' 02.06.2012
                                        If MiraLio.Checks.IsNumber(reCells(i)) Then
                                            reCells(i) = reCells(i).Replace(",", ".")
                                        ElseIf reCells(i).Contains("+") Or reCells(i).Contains("-") Or reCells(i).Contains("*") Or reCells(i).Contains("/") Then
                                            reCells(i) = "=" & reCells(i)
                                            val = mMath.TinhBieuThuc(reCells(i).Replace(",", "."), False)
                                            If MiraLio.Checks.IsNumber(val) Then reCells(i) = val & BrameNix.ConstDefinition.sp_iCell & reCells(i)
                                        End If
                                    End If
                                    aRows(Row)(DCot) = reCells(i)
                                    ' Every row touched in columns 6 to 11 is queued for
                                    ' recalculation. The Hashtable key keeps each row in the queue
                                    ' once.
                                    If Not _CalcRowList.ContainsKey(RowIndex) Then _CalcRowList.Add(RowIndex, "")
                                Case 12
                                    ' Column 12 is always evaluated, whether or not the text
                                    ' starts with "=".
                                    Dim val As Object = mMath.TinhBieuThuc(reCells(i).Replace(",", "."), False)
                                    If MiraLio.Checks.IsNumber(val) Then reCells(i) = val & BrameNix.ConstDefinition.sp_iCell & reCells(i)
                                    aRows(Row)(DCot) = reCells(i)
                                    ''''''''''
                                Case 13, 14, 15, 16
                                    aRows(Row)(DCot) = RepairFormulaOnPaste(reCells(i), soCot, CInt(aRows(Row)("RowIndex")))
                                Case Else
                                    aRows(Row)(DCot) = reCells(i)
                            End Select
                        ElseIf sDataType.EndsWith("Double") Then
                            ' Double columns take 0 for text that does not convert. Integer
                            ' columns do the same, but RowIndex and RowID are left untouched so
                            ' row identity survives the paste. Columns of other types are skipped.
                            aRows(Row)(DCot) = BrameNix.Converts.ToDbl(reCells(i), 0)
                            '============================================================================
                        ElseIf (sDataType.EndsWith("Int32") Or sDataType.EndsWith("Integer")) AndAlso sColumnName <> "RowIndex" And sColumnName <> "RowID" Then   ''' bo sung 02.04.2013
                            aRows(Row)(DCot) = BrameNix.Converts.ToInt(reCells(i), 0)
                        End If
                    Next
                    ' Rows whose column 2 holds anything but "", "Ñ", "@" or "#" once pasted join the group
                    ' refresh list once each (their quantity SUM is set over their own detail rows).
                    Dim mCV As String = BrameNix.Converts.ToStr(aRows(Row)(2), "").Trim.ToUpper
                    If mCV <> "" AndAlso mCV <> "Ñ" AndAlso mCV <> "@" AndAlso mCV <> "#" AndAlso (Not _RefreshNNCGroups.Contains(RowIndex)) Then _RefreshNNCGroups.Add(RowIndex)
                Next Row
            End If
            aRows = Nothing
            aTable = Nothing
            '------------------------------------
            If _CalcRowList.Count > 0 Then
                For Each key As Integer In _CalcRowList.Keys
                    ' Each queued row is recalculated once, selected by its RowIndex value.
                    TLData.TinhLaiCongThucDGKL("RowIndex=" & key, False)
                Next
            End If
            '---------------
            If _RefreshNNCGroups.Count > 0 Then
                For Each iR As Integer In _RefreshNNCGroups
                    ' For each group, the quantity SUM formula is reset first and the group value
                    ' is recalculated after it.
                    TLData.DatLaiCongThucSUMKhoiLuong(iR, False, False)    ''' bo sung 22.07.2016
                    TLData.TinhLaiGT(BrameNix.mEnums.LoaiDGEnum.DGNC, iR)
                Next
            End If
            '=====================================================================
            reRows = Nothing
            reCells = Nothing
            AppMain.DA.Changed = True
            ' Renumbering comes before the sheet recalculation, scrollbar reset and redraw. The
            ' after-copy is stored last, so it holds the final state.
            TLData.AutoSTT(AppMain.MyGD, False)
            TLData.CalcSheet(-1)
            InitScrollBar(-1)
            Me.Draw()
            _UnRedo.Store(aEtaUnReDoItem, EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"))
            ToolBar.mToolBar.ResetUndoRedoEnable()
        Catch ex As Exception
            ' An exception is reported and swallowed. Any rows already written stay, and no undo
            ' entry is stored.
            BrameNix.mEEr.Report(ex, "GridTLQT.Paste", "", Nothing)
        End Try
    End Sub

    Friend Sub RowInsert(Optional ByVal NhieuDong As Boolean = False)
        Try
            ' Rows 0 to 4 cannot take insertions.
            If RangeSelected.RowIndex < 5 Then Exit Sub
            '=====================================================================
            Dim aEtaUnReDoItem As EtaUnReDo.cEtaUnReDoItem = Nothing
            aEtaUnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"), Nothing, Nothing)
            If EtaDataTable.mDataTable.OutOfMemory Then
                _UnRedo.Clear(True, True)
                aEtaUnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"), Nothing, Nothing)
            End If
            '=====================================================================
            If NhieuDong Then
                Using aFrom5 As New frmInsertRows
                ' Cancelling the dialog leaves the table unchanged, and the Using block still
                ' disposes the form.
                If aFrom5.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
                Dim _Above As Integer = 1
                ' With Above the new rows go at the selected row and push it down; otherwise they
                ' go after it. Example: selected row 10 without Above calls RowAdd(11, n).
                If aFrom5.Above = True Then _Above = 0
                TLData.RowAdd(RangeSelected.RowIndex + _Above, aFrom5.RowCount)
                End Using
            Else
                TLData.RowAdd(RangeSelected.RowIndex, 1)
            End If
            ' Group end rows are reset after the row count changes, before the scrollbars and
            ' redraw use them.
            TLData.ResetGroupsLastRow()
            InitScrollBar(-1)
            Draw()
            AppMain.DA.Changed = True
            _UnRedo.Store(aEtaUnReDoItem, EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"))
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.RowInsert", "", Nothing)
        End Try
    End Sub

    Friend Sub RowRemove()
        Try
            '=====================================================================
            Dim aEtaUnReDoItem As EtaUnReDo.cEtaUnReDoItem = Nothing
            aEtaUnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"), Nothing, Nothing)
            If EtaDataTable.mDataTable.OutOfMemory Then
                _UnRedo.Clear(True, True)
                aEtaUnReDoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"), Nothing, Nothing)
            End If
            '=====================================================================
            TLData.RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount)
            ' The selection shrinks to one row because the rows it covered are gone.
            RangeSelected.RowCount = 1

            TLData.ResetGroupsLastRow()
            ' Quantities, numbering and sheet totals are recomputed in this order after the
            ' removal.
            TLData.updateColKLuong()
            TLData.AutoSTT(AppMain.MyGD, False)
            TLData.CalcSheet(-1)
            InitScrollBar(-1)

            ' Listeners are told about the row that now sits at the selected index.
            RaiseEvent RangeSelectionChanged(RangeSelected.Description, TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)

            Draw()
            AppMain.DA.Changed = True
            _UnRedo.Store(aEtaUnReDoItem, EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"))
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.RowRemove", "", Nothing)
        End Try
    End Sub

    Public Sub ClearSelection()
        ' This return comes before the Try, so an absent selection does not mark the data as
        ' changed.
        If RangeSelected Is Nothing Then Exit Sub
        '---------------------------------------------------------------------
        Try
            Dim mCV As DataRow
            With TLData
                ' A column 1 selection on a row whose MSCV is "Ñ" clears the whole row and moves
                ' the selection to column 2. No per-cell clearing happens in that case.
                If RangeSelected.RowIndex > 4 AndAlso RangeSelected.ColumnIndex = 1 Then
                    mCV = .Row(RangeSelected.RowIndex)
                    If mCV IsNot Nothing AndAlso mCV("MSCV") = "Ñ" Then
                        .RowClear(RangeSelected.RowIndex)
                        .ResetGroupsLastRow()
                        RangeSelected.ColumnIndex = 2
                        RangeSelected.ColumnCount = 1
                        RangeSelected.Description = ""
                        RangeSelected.BackColor = Color.White
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                        Draw()
                        Exit Sub
                    End If
                End If
                '++++++++++++++++++++++++++++++++++++++++++++++++
                Dim _Calc As Boolean = False
                ' Whole rows (a click on the row header selects columns 0 to 36) are emptied as the
                ' "Ñ" rows above are, not cell by cell.
                Dim WholeRows As Boolean = RangeSelected.ColumnIndex = 0 AndAlso RangeSelected.ColumnCount >= 37
                ' Example: a selection from column 0 with ColumnCount 37 clears each row whole.
                ' The inner loop then runs to -1 and so does not run.
                For Row As Integer = 0 To RangeSelected.RowCount - 1
                    If WholeRows Then .RowClear(RangeSelected.RowIndex + Row) : _Calc = True
                    For Col As Integer = 0 To If(WholeRows, -1, RangeSelected.ColumnCount - 1)
                        ' Whether column 2 held a value is read before the cell is cleared, so
                        ' clearing it can tell if a recalculation is needed.
                        Dim bOldCV As Boolean = (.Cell(RangeSelected.RowIndex + Row, 2) <> "")
                        .ClearCell(RangeSelected.RowIndex + Row, RangeSelected.ColumnIndex + Col)
                        Select Case RangeSelected.ColumnIndex + Col
                            Case 2
                                .Cell(RangeSelected.RowIndex + Row, 2) = ""
                                ' Clearing column 2 also clears column 31. The sheet is
                                ' recalculated only if column 2 had a value.
                                .Cell(RangeSelected.RowIndex + Row, 31) = ""
                                If bOldCV Then _Calc = True
                            Case 3
                                ' Clearing column 3 also clears column 11 and refreshes the row. A
                                ' recalculation follows only when column 2 is empty.
                                .Cell(RangeSelected.RowIndex + Row, 11) = ""
                                .RefreshRow(RangeSelected.RowIndex + Row, True)
                                If .Cell(RangeSelected.RowIndex + Row, 2) = "" Then _Calc = True
                            Case 6, 7, 8, 9, 10
                                .RefreshRow(RangeSelected.RowIndex + Row, True)
                                .RefreshRow(RangeSelected.RowIndex + Row, True)
                                _Calc = True
                            Case 21
                                ' Clearing columns 21 to 23 resets the price-times-factor formula
                                ' in the columns each one feeds: 21 feeds 13 and 14, 22 feeds 15,
                                ' and 23 feeds 16.
                                .DatLaiCongThucDonGiaNhanHeSo(RangeSelected.RowIndex + Row, 13)
                                .DatLaiCongThucDonGiaNhanHeSo(RangeSelected.RowIndex + Row, 14)
                                _Calc = True
                            Case 22
                                .DatLaiCongThucDonGiaNhanHeSo(RangeSelected.RowIndex + Row, 15)
                                _Calc = True
                            Case 23
                                .DatLaiCongThucDonGiaNhanHeSo(RangeSelected.RowIndex + Row, 16)
                                _Calc = True
                        End Select
                    Next
                    mCV = .Row(RangeSelected.RowIndex + Row)
                    ' Column 25 is set to 0 on every selected row, then the group row above it is
                    ' refreshed.
                    If mCV IsNot Nothing Then mCV(25) = 0
                    .RefreshRow(.GetPrevCV(RangeSelected.RowIndex + Row), False)
                Next
                .AutoSTT(AppMain.MyGD, False)
                ' The sheet is recalculated only when some cleared cell feeds a calculation, while
                ' numbering always runs.
                If _Calc Then TLData.CalcSheet(-1)
            End With
            '=====================================================================
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.ClearSelection", "", Nothing)
        Finally
            ' The Finally block marks the data changed on every path inside the Try, including the
            ' "Ñ" early exit and a reported exception.
            AppMain.DA.Changed = True
        End Try
    End Sub

End Class
