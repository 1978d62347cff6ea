Imports MiraLio.WelroVan
Imports MiraLio.EtaMath.mMath
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.WelroVan.GridFunctions
Imports RenreDex.CuocOto

' The grid of the 442 sheet (drawing, editing, moving, clipboard, hiding rows, recalculation): the sheet has
' the columns and rules of the Khanh Hoa road sheet, and these members are that sheet's, written for it from
' cCuocOto_KhanhHoa where the 442 files call them.
Namespace CuocTC
Partial Public Class cCuocTC442

    ''' <summary>Row of each material's "VT" line by MSVT/TenVT/DVTinh key, rebuilt by CalcAll.</summary>
    Private RowMaps As New Hashtable

    Private Function BeginEdit(Optional ByVal EmptyCellValue As Boolean = False) As Boolean

        Try
            Dim CellValue As String
            If RangeSelected Is Nothing Then Return False
            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False
            If RangeSelected.Lock Then Return False

            Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Return False

            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

            Dim Range As New WelroVan.Range(-1, -1, 0, 0)

            Dim NhomTT As String = BrameNix.Converts.ToStr(DR.Item("Nhom"), "")
            With Me.txt_Focus
                .BackColor = Color.White
                .Font = mFonts.BaseFonts_Base
                .Text = ""
                .Tag = ""

                'Check cell number
                Select Case RangeSelected.ColumnIndex
                    Case ColIndex_KLDonVi, ColIndex_HSBacHang, ColIndex_HSPhuongTien, ColIndex_CuLy, _
                         ColIndex_DMNCBocDo, ColIndex_CuocNangHa

                        ' Only data rows get the "Number" tag; the same columns in rows 0-7 take
                        ' free text.
                        If RangeSelected.RowIndex > 7 Then
                            .Tag = "Number"
                        End If
                End Select

                If Not EmptyCellValue Then
                    Select Case NhomTT
                        Case "TH"
                            CellValue = BrameNix.Converts.ToStr(DR.Item("STT"), "")
                            Range.FromStr(1, 1, CellValue)
                            CellValue = Range.Value
                            .Text = CellValue
                            .TextAlign = Range.Alignment
                            .Font = Range.Font
                        Case "LU"
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            If RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                                .Text = CellValue
                                .TextAlign = Range.Right
                                .Font = mFonts.CellFont
                            ElseIf RangeSelected.ColumnIndex = ColIndex_TongCuoc Then

                                Select Case RangeSelected.RowIndex
                                    Case 3
                                        CellValue = BrameNix.Converts.ToDbl(CellValue, 0)
                                        ' The stored number is shown with AppMain.Derchar as the
                                        ' decimal separator. FormatedNumberToDbl reads it back in
                                        ' GetCellValueFromText.
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                    Case 4
                                        ' VAT is stored as a fraction but edited as a percent,
                                        ' e.g. 0.1 is shown as "10%". A value that already ends in
                                        ' "%" is shown unchanged.
                                        If Not CellValue.EndsWith("%") Then CellValue = (100 * BrameNix.Converts.ToDbl(CellValue, 0)) & "%"
                                        .Text = CellValue
                                    Case 5
                                        CellValue = BrameNix.Converts.ToDbl(CellValue, 0)
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                End Select
                                .TextAlign = Range.Right
                                .Font = mFonts.CellFont
                                .BackColor = AppMain.EnableCellColor
                            End If

                        Case "CH"
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            Range.FromStr(1, 1, CellValue)
                            CellValue = Range.Value
                            .Text = CellValue
                            .TextAlign = HorizontalAlignment.Center
                            .Font = mFonts.BaseFonts_11Bold
                            .BackColor = AppMain.ColumnTitleBackColor

                        Case Else
                            .BackColor = RangeSelected.BackColor
                            .ForeColor = Color.Black
                            If Not EmptyCellValue Then
                                Dim v As Object = (BrameNix.Converts.ToStr(Me.DataRow(RangeSelected.RowIndex).Item(RangeSelected.ColumnIndex), ""))
                                If v Is Nothing Then v = ""
                                Select Case RangeSelected.ColumnIndex
                                    Case ColIndex_KLDonVi, ColIndex_HSBacHang, ColIndex_HSPhuongTien, ColIndex_CuLy, _
                                       ColIndex_DMNCBocDo, ColIndex_CuocNangHa

                                        v = BrameNix.Converts.ToStr(BrameNix.Converts.ToDbl(v, 0), "")
                                        v = v.ToString.Replace(".", AppMain.Derchar)

                                End Select
                                .Text = v
                            End If

                    End Select
                End If

                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                ' On LU rows the ChiPhiKhac editor stretches from CuocCoBan through ChiPhiKhac.
                If NhomTT = "LU" And RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                    .Left = SheetView.ColLeft(ColIndex_CuocCoBan, -1)
                    .Width = SheetView.ColsWidth(ColIndex_CuocCoBan, ColIndex_ChiPhiKhac, 0)
                Else
                    .Width = RangeSelected.Width - 1
                End If
                .Height = RangeSelected.Height - 1

                ' The caret is placed at the end so typing adds to the existing text.
                If .Text <> "" Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If
                ' EndEdit compares against this value to skip unchanged edits.
                BeginEditValue = .Text
            End With


            _IsEditing = True


            Return True
        Catch ex As Exception
            cERR.ShowError(ex, "GridCuocOto.BeginEdit")
            Return False
        End Try
    End Function

    Private Function CancelEdit() As Boolean
        ' The editor is hidden by moving it past the left edge rather than by Visible.
        txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False

        txt_Focus.Text = ""
    End Function

    Private Function EndEdit() As Boolean
        If Not _IsEditing Then Return False
        Try
            Dim DR As DataRow
            ' The editor is moved out of view and the flag is cleared before anything else, so a
            ' second call returns at the first check.
            txt_Focus.Left = -txt_Focus.Width - 3
            _IsEditing = False

            ' Unchanged text writes nothing and stores no undo entry.
            If BeginEditValue = txt_Focus.Text Then
                CancelEdit()
                Return False
            End If

            DR = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Return False

            Dim Range As New WelroVan.Range(-1, -1, 0, 0)
            Dim CellValue As String
            Dim MSVT As String

            Dim TempValue As Object = GetCellValueFromText(txt_Focus.Text, RangeSelected)

            Dim u As EtaUnReDo.cEtaUnReDoItem = Nothing
            ' The undo snapshot must be cloned before the row is modified. The second clone, taken
            ' after CalcAll, is the redo state.
            u = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            With DR
                If RangeSelected.RowIndex <= 2 Then
                    ' Rows 0-2 keep text and format packed in STT. Only the value part is
                    ' replaced, so the formatting survives the edit.
                    CellValue = BrameNix.Converts.ToStr(.Item("STT"), "")
                    Range.FromStr(1, 1, CellValue)
                    Range.Value = TempValue
                    .Item("STT") = Range.ToStrX()
                Else
                    If CStr(.Item("Nhom")) = "VT" AndAlso RangeSelected.ColumnIndex = ColIndex_KLDonVi Then

                        MSVT = BrameNix.Converts.ToStr(.Item("MSVT"), "")

                        ' For material rows, editing KLDonVi also writes the density (TyTrong)
                        ' into the TDVT_User catalog. A catalog entry is created first if the code
                        ' is missing. The catalog is saved at once, so an undo of this sheet does
                        ' not take it back.
                        If DGCollection.DGCollect("TDVT_User").GetVatTu(MSVT) Is Nothing Then
                            Dim tmp As New ElriNia.cVatTu("")
                            DGCollection.DGCollect("TDVT_User").SetVatTu(New ElriNia.cVatTu("", MSVT, "", .Item("TenVT"), .Item("DVTinh"), "VL", "0", "", "", "", ""))
                        End If
                        DGCollection.DGCollect.VTInfos(MSVT, "TyTrong") = TempValue
                        DGCollection.DGCollect.Changed = True
                        DGCollection.DGCollect.Save("", True)
                    End If
                    ' A selection spanning several columns stores the value followed by sp_iCell
                    ' and the column count, which keeps the merged span with the cell.
                    If RangeSelected.ColumnCount > 1 Then TempValue = BrameNix.Converts.ToStr(TempValue, "") & BrameNix.ConstDefinition.sp_iCell & RangeSelected.ColumnCount

                    .Item(RangeSelected.ColumnIndex) = TempValue
                End If
            End With

            ' Rows 3, 4 and 5 of the TongCuoc column feed the sheet-wide LuongNCBocXep, ThueVAT
            ' and HSDieuChinhGiaCuoc. These must be set before CalcAll runs.
            If RangeSelected.ColumnIndex = ColIndex_TongCuoc Then
                Select Case RangeSelected.RowIndex

                    Case 3
                        LuongNCBocXep = BrameNix.Converts.ToDbl(TempValue, 0)
                    Case 4  ' Thue VAT

                        ThueVAT = BrameNix.Converts.ToDbl(TempValue, 0)

                    ' The rate adjustment factor must be above 0. A zero or negative entry is
                    ' replaced by 1 in both the row and HSDieuChinhGiaCuoc.
                    Case 5
                        If BrameNix.Converts.ToDbl(TempValue, 0) <= 0 Then
                            MsgBox("Hệ số điều chỉnh giá cước phải lớn hơn 0", MsgBoxStyle.Exclamation, "Chú ý")
                            TempValue = 1
                            DR.Item(RangeSelected.ColumnIndex) = TempValue
                        End If
                        HSDieuChinhGiaCuoc = BrameNix.Converts.ToDbl(TempValue, 0)

                End Select
            End If

            ' Totals are recalculated before changes are accepted and the sheet is redrawn.
            Me.CalcAll()
            _Data.AcceptChanges()
            AppMain.DA.Changed = True
            Dim gr As Graphics = Nothing
            Me.Draw(gr)

            _UnRedo.Store(u, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocOto.EndEdit", "", Nothing)
            Return False
        Finally
            AppMain.DA.Changed = True
            Me.txt_Focus.Text = ""

        End Try
    End Function

    Public Sub ClearSelection()
        Try
            If RangeSelected Is Nothing Then Return

            Dim unR As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            ' The whole table is copied before clearing, and Store gets the before and after
            ' copies. Read-only cells are skipped, so a range that is partly read-only is only
            ' partly cleared.
            unR = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            With RangeSelected
                For r As Integer = .RowIndex To .RowIndex + .RowCount - 1
                    For c As Integer = .ColumnIndex To .ColumnIndex + .ColumnCount - 1
                        If IsReadOnlyCell(r, c) Then Continue For
                        ClearCell(r, c)
                    Next
                Next
            End With

            _UnRedo.Store(unR, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.ClearSelection", "", Nothing)
        End Try
    End Sub

    Public Sub Copy()
        Dim DR As DataRow
        Dim str As String

        Try
            If RangeSelected Is Nothing Then Return
            ' Copy and paste work on exactly one cell; larger selections are ignored.
            If RangeSelected.RowCount <> 1 Then Exit Sub
            If RangeSelected.ColumnCount <> 1 Then Exit Sub

            DR = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub

            str = MiraLio.Converts.GetCellValue(DR, RangeSelected.ColumnIndex, "", False)
            ' An empty cell clears the clipboard, so an earlier value cannot be pasted by mistake.
            If str = "" Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(str)
            End If

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocOto.Copy", "", Nothing)
        End Try
    End Sub

    Public Sub Cut()
        Try
            Dim u As EtaUnReDo.cEtaUnReDoItem = Nothing
            ' Copy and clear share one undo entry, so a single undo restores the cut cell.
            u = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            Copy()
            ClearSelection()

            _UnRedo.Store(u, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_KhanhHoa.Cut", "", Nothing)
        End Try

    End Sub

    Public Sub Paste()
        Dim DR As DataRow
        Dim str As String
        Try
            If RangeSelected Is Nothing Then Return
            If RangeSelected.RowCount <> 1 Then Exit Sub
            If RangeSelected.ColumnCount <> 1 Then Exit Sub

            DR = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub

            str = BrameNix.Converts.ToStr(Clipboard.GetText(), "")

            ' An empty clipboard leaves the cell untouched and stores no undo entry.
            If str = "" Then Exit Sub

            Dim u As EtaUnReDo.cEtaUnReDoItem = Nothing
            u = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            ' Clipboard text is stored as is. No number conversion or CalcAll runs here.
            DR.Item(RangeSelected.ColumnIndex) = str
            _UnRedo.Store(u, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_KhanhHoa.Paste", "", Nothing)
        End Try

    End Sub

    Private Sub GotoCell_Home()
        Try
            If _IsEditing Then EndEdit()

            RangeSelected.RowIndex = 0
            RangeSelected.ColumnIndex = ColIndex_State
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            StartRow = 0
            StartColumn = ColIndex_State

            ' Bars are set under the lock so that the single Draw below is the only repaint.
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False

            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_End()
        Try
            If _IsEditing Then EndEdit()

            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.ColumnIndex = LastVisibleColumn
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            ' StartRow sits at the third-last map entry, matching the bar value below, so the last
            ' rows stay in view. This expects at least three map entries.
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False

            Lock_HScrollBar1_ValueChanged = True
            ' Converts the column back to its map position so the bar matches StartColumn.
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_End", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_FirstRow()
        Try
            If _IsEditing Then EndEdit()

            RangeSelected.RowIndex = 0
            StartRow = 0
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_LastRow()
        Try
            If _IsEditing Then EndEdit()

            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Left()
        Try
            If _IsEditing Then EndEdit()

            ' Movement follows HScrollMap, so only mapped columns are visited. At the first mapped
            ' column the selection stays put.
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Return

            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)

            ' When the cell passes the left edge, the view and the bar step back one together.
            If RangeSelected.ColumnIndex < StartColumn Then
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)

                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value -= 1
                Lock_HScrollBar1_ValueChanged = False
            End If

            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            DoRangeSelectionChanged()

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Right()
        Try
            If _IsEditing Then EndEdit()

            ' At the last column only the view scrolls. This is unlocked so ValueChanged redraws.
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1) Then
                If HScrollBar1.Value < HScrollBar1.Maximum Then
                    HScrollBar1.Value += 1
                End If
                Return
            End If

            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) + 1)

            If RangeSelected.ColumnIndex > LastViewColumn Then
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value += 1
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
                Lock_HScrollBar1_ValueChanged = False
            End If

            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            Draw(Nothing)

            ' Checked again after Draw. This step is unlocked and scrolls through ValueChanged.
            If LastViewColumn < RangeSelected.ColumnIndex Then HScrollBar1.Value += 1

            DoRangeSelectionChanged()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Up()
        Try
            If _IsEditing Then EndEdit()

            If RangeSelected.RowIndex = 0 Then Return

            ' The outline is drawn with False before the move and True after, so the old position
            ' is cleared first.
            SheetView.DrawRangeSelected(Pic_Main, GR, RangeSelected, StartRow, False, True)
            RangeSelected.RowCount = 1
            With RangeSelected
                If .RowIndex > 0 Then
                    .RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(.RowIndex) - 1)
                    ' Rows 0 to 5 are always selected across STT..TongCuoc. For example, STT at 1
                    ' and TongCuoc at 16 spans 16 columns.
                    If .RowIndex < 6 Then
                        .ColumnIndex = ColIndex_STT
                        .ColumnCount = ColIndex_TongCuoc - ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                Else
                    .RowIndex = 0
                    .ColumnCount = ColIndex_TongCuoc - ColIndex_STT + 1
                End If
                ' Scrolling goes through ValueChanged without the lock, which redraws the whole
                ' view. Otherwise only the selection outline is repainted.
                If RangeSelected.RowIndex < StartRow And StartRow > 0 Then
                    VScrollBar1.Value -= 1
                Else
                    RangeSelected.Rectangle = GetRectangle(RangeSelected)
                    SheetView.DrawRangeSelected(Pic_Main, GR, RangeSelected, StartRow, True, True)
                End If

            End With

            DoRangeSelectionChanged()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Down()
        Try
            If _IsEditing Then EndEdit()

            If RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
                If VScrollBar1.Value < VScrollBar1.Maximum Then
                    VScrollBar1.Value += 1
                End If
                Return
            End If

            SheetView.DrawRangeSelected(Pic_Main, GR, RangeSelected, StartRow, False, True)
            With RangeSelected

                If .RowIndex < LastRowIndex Then

                    .RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(.RowIndex) + 1)

                    If .RowIndex < 6 Then
                        .ColumnIndex = ColIndex_STT
                        .ColumnCount = ColIndex_TongCuoc - ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If

                End If

                ' Scrolls one step when the selection reaches past the bottom of Pic_Main and the
                ' bar can still move.
                If RangeSelected.Bottom >= Pic_Main.Height AndAlso VScrollBar1.Value < VScrollBar1.Maximum Then
                    VScrollBar1.Value += 1
                Else
                    .Rectangle = GetRectangle(RangeSelected)

                    SheetView.DrawRangeSelected(Pic_Main, GR, RangeSelected, StartRow, True, True)
                End If

            End With
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Down", "", Nothing)
        Finally
            ' In Finally, the selection change is raised even when the method returns early at the
            ' last row or throws.
            DoRangeSelectionChanged()
        End Try
    End Sub

    Private Sub GotoCell_FirstColumn()
        Try
            If _IsEditing Then EndEdit()

            StartColumn = SheetView.HScrollMap(0)
            RangeSelected.ColumnIndex = StartColumn
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn", "", Nothing)
        Finally
            DoRangeSelectionChanged()
        End Try
    End Sub

    Private Sub GotoCell_LastColumn()
        Try
            If _IsEditing Then EndEdit()

            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            RangeSelected.RowCount = 1
            RangeSelected.ColumnCount = 1

            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = SheetView.HScrollMapLength - 1
            Lock_HScrollBar1_ValueChanged = False

            Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastColumn", "", Nothing)
        Finally
            DoRangeSelectionChanged()
        End Try
    End Sub

    Private Function GetRange(p As Point, Optional Moving As Boolean = False) As MiraLio.WelroVan.Range
        Dim R As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
        R.RowIndex = SheetView.GetRowIndexFromY(p.Y, IIf(Moving, -1, 0))

        Dim stmp As String = "", Idx As Integer
        ' A point outside the rows leaves RowIndex at -1 and Nhom empty, so the column is
        ' hit-tested as usual.
        If R.RowIndex >= 0 Then
            stmp = Me.DataRow(R.RowIndex).Item("Nhom")
        End If

        ' TH rows are always selected across the full width, wherever the click lands.
        If stmp = "TH" Then
            R.ColumnIndex = ColIndex_STT
            R.ColumnCount = ColIndex_TongCuoc - ColIndex_STT + 1
        ElseIf stmp = "CH" Then
            R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, IIf(Moving, -1, 0))
            Idx = R.ColumnIndex
            If Idx = ColIndex_PhuongTien OrElse Idx = ColIndex_HSPhuongTien Then
                ' On row 6 these columns form one group and are selected as a block.
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_PhuongTien
                    R.ColumnCount = 2
                End If
            ElseIf Idx = ColIndex_LoaiDuong OrElse Idx = ColIndex_CuLy OrElse Idx = ColIndex_TongCuLy Then
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_LoaiDuong
                    R.ColumnCount = 3
                End If
            ElseIf Idx = ColIndex_CuocCoBan OrElse Idx = ColIndex_CuocSauThue OrElse Idx = ColIndex_CuocTruocThue Then
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_CuocCoBan
                    R.ColumnCount = 3
                End If
            ElseIf Idx = ColIndex_DMNCBocDo OrElse Idx = ColIndex_CuocNangHa OrElse Idx = ColIndex_ThanhTienBocDo Then
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_DMNCBocDo
                    R.ColumnCount = 3
                End If
            ElseIf Idx = ColIndex_DMHaoHut OrElse Idx = ColIndex_TTHaoHut Then
                If R.RowIndex = 6 Then
                    R.ColumnIndex = ColIndex_DMHaoHut
                    R.ColumnCount = 2
                End If
            Else
                ' Any other column on a CH row selects rows 6 and 7 together, whichever CH row was
                ' clicked.
                R.RowIndex = 6
                R.RowCount = 2
            End If
        Else
            R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, IIf(Moving, -1, 0))
        End If
        R.Rectangle = GetRectangle(R)
        Return R
    End Function

    Private Function GetRange(R1 As Range, R2 As Range) As Range
        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1

        Dim iR1 As Integer, iR2 As Integer, iC1 As Integer, iC2 As Integer
        iR1 = Math.Min(R1.RowIndex, R2.RowIndex)
        ' Bounding range of both. For example, rows 3-4 col 2 and row 5 cols 6-7 give rows 3..5 (3
        ' rows) and cols 2..7 (6 columns).
        iR2 = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        iC1 = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        iC2 = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
        Dim R As New MiraLio.WelroVan.Range(iR1, iC1, iR2 - iR1 + 1, iC2 - iC1 + 1)
        R.Rectangle = GetRectangle(R)
        Return R
    End Function

    Private Function GetRectangle(Range As MiraLio.WelroVan.Range) As Rectangle
        ' Nothing for a Rectangle is Rectangle.Empty, so callers get an empty rectangle rather
        ' than a null.
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing

        Dim xFrom As Integer, xTo As Integer, yFrom As Integer, yTo As Integer
        xFrom = SheetView.ColLeft(Range.ColumnIndex, -1)
        xTo = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        yFrom = SheetView.RowTop(Range.RowIndex, -1)
        yTo = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(xFrom, yFrom, xTo - xFrom, yTo - yFrom)

    End Function

    Public Sub GotoCell(RowIndex As Integer, ColumnIndex As Integer, Optional ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Return
            If ColumnIndex < 0 Then Return

            ' Only the selection changes. StartRow and StartColumn are left as they are, so the
            ' cell may lie outside the view. ReDraw False lets a caller change more and draw once.
            RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)

            If ReDraw Then
                Draw(Nothing)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_KhanhHoa.GotoCell", "", Nothing)
        End Try
    End Sub

        ''' <summary>
        ''' Data must be loaded before calculating, and calculated before drawing.
        ''' </summary>
        Private Sub RefreshMe()
            Call FillData()
            Call CalcAll()
            Call Draw(Nothing)
        End Sub

    Private Sub RefreshScrollMap()
        Try
            If VScrollBar1 Is Nothing Then Return
            If HScrollBar1 Is Nothing Then Return
            If RowCount <= 0 Then Return

            Dim drA() As DataRow = _Data.Select("", "RowIndex")
            SheetView.MakeVScrollMap(drA)

            ' Locked so that setting Value and Maximum does not redraw against a half-rebuilt map.
            Lock_VScrollBar1_ValueChanged = True
            ' With fewer than two entries there is nothing to scroll, so the bar is parked at 0
            ' and disabled.
            If SheetView.VScrollMapLength < 2 Then
                VScrollBar1.Value = 0
                VScrollBar1.Maximum = 1
                VScrollBar1.Enabled = False
            Else
                ' Maximum is length-1 so that each bar value is one map index. For example, 40
                ' entries give values 0..39.
                If VScrollBar1.Maximum <> SheetView.VScrollMapLength - 1 Then
                    VScrollBar1.Maximum = SheetView.VScrollMapLength - 1
                End If
                If Not VScrollBar1.Enabled Then VScrollBar1.Enabled = True
            End If
            Lock_VScrollBar1_ValueChanged = False

            SheetView.MakeHScrollMap(ColWidths)

            Lock_HScrollBar1_ValueChanged = True
            If SheetView.HScrollMapLength < 2 Then
                HScrollBar1.Value = 0
                HScrollBar1.Maximum = 1
                HScrollBar1.Enabled = False
            Else
                If HScrollBar1.Maximum <> SheetView.HScrollMapLength - 1 Then
                    HScrollBar1.Maximum = SheetView.HScrollMapLength - 1
                End If
                If Not HScrollBar1.Enabled Then HScrollBar1.Enabled = True
            End If
            Lock_HScrollBar1_ValueChanged = False

            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.RefreshScrollMap", "", Nothing)
        End Try
    End Sub

    Friend Sub ShowHideRows(RowIndex1 As Integer, RowIndex2 As Integer, IsHide As Boolean)
        Try
            If RowIndex1 < 0 Then RowIndex1 = 0
            If RowIndex2 < 0 Then Exit Sub

            ' The bounds are accepted in either order. A negative first bound is clamped to 0, and
            ' a negative second bound does nothing.
            Dim stmp As String = "(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")"
            If RowIndex1 > RowIndex2 Then
                stmp = "(RowIndex>=" & RowIndex2 & ")AND(RowIndex<=" & RowIndex1 & ")"
            End If
            If _Data Is Nothing Then Exit Sub

            Dim dr() As DataRow = _Data.Select(stmp)
            If dr Is Nothing Then Exit Sub

            If dr.Length = 0 Then Exit Sub

            Dim unR As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            unR = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            For i As Integer = 0 To dr.Length - 1
                ' Height -1 marks a hidden row and 0 a shown one. ResetSTT and
                ' ShowHideVatTuKhongTinhCuoc filter on the same values.
                dr(i).Item("Height") = IIf(IsHide, -1, 0)
            Next
            dr = Nothing
            _Data.AcceptChanges()

            ' An undo step is stored only when at least one row matched.
            _UnRedo.Store(unR, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.ShowHideRows", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when there is no table or no row to change, and True after heights and
    ''' numbering are updated.
    ''' </summary>
    Private Function ShowHideVatTuKhongTinhCuoc(IsHide As Boolean) As Boolean
        Try
            If _Data Is Nothing Then Return False

            Dim drA As DataRow() = Nothing
            If IsHide Then
                'Chi vat tu khong tinh cuoc, cac row thong tin van hien thi
                drA = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If drA Is Nothing Then Return False
                If drA.Length = 0 Then Return False

                Dim s As String
                Dim v As Double
                For i As Integer = 0 To drA.Length - 1
                    With drA(i)
                        If Converts.ToStr(.Item("Nhom"), "") = "VT" Then
                            v = 0
                            s = Converts.ToStr(.Item(ColIndex_TongCuoc), "")
                            If s <> "" Then
                                ' The total cell can hold several parts joined by sp_iCell. Only
                                ' the first part is read as the freight amount.
                                s = Split(s, BrameNix.ConstDefinition.sp_iCell)(0)
                                v = Converts.ToDbl(s, 0)
                            End If
                        End If
                        ' IIf tests the Double as a Boolean: any nonzero total freight gives
                        ' Height 0 (shown) and zero gives -1 (hidden). A blank total leaves v at
                        ' 0, so the row is hidden.
                        .Item("Height") = IIf(v, 0, -1)
                    End With
                Next
            Else
                ' Showing again touches only rows hidden with Height -1.
                drA = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height=-1)", "RowIndex")
                If drA Is Nothing Then Return False
                If drA.Length = 0 Then Return False

                For i As Integer = 0 To drA.Length - 1
                    drA(i).Item("Height") = 0
                Next

            End If

            drA = Nothing
            _Data.AcceptChanges()

            ' Renumbered after the heights change so that STT skips the hidden materials.
            ResetSTT()

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.ShowHideVatTuKoTinhCuoc", "", Nothing)
            Return False
        End Try

    End Function

    Public ReadOnly Property IsEditing() As Boolean
        Get
            Return Me._IsEditing
        End Get
    End Property

    Private Function _Draw(Optional ByRef igr As Graphics = Nothing, Optional ByVal isPrintPreview As Boolean = False) As Boolean
        Dim LeftLinePos As Integer, TopLinePos As Integer
        Dim i As Integer
        Dim ColText As String
        Dim RowText As Integer

        If Not AppMain.StartUpOK Then Return False

        Try
            If Pic_Main Is Nothing Then Return False

            PicSize = Pic_Main.Size
            ' A picture no taller than the column header has no room for data.
            If PicSize.Width < 1 Or PicSize.Height <= ColumnHeaderHeight Then Return False
            bmp = New Bitmap(Pic_Main.Width, Pic_Main.Height)

            ' With a caller's Graphics the sheet is drawn there. Otherwise it is drawn into a
            ' fresh bitmap, and that bitmap becomes Pic_Main's image either way.
            If igr Is Nothing Then
                gr = Graphics.FromImage(bmp)
            Else
                gr = igr
            End If
            Dim R As Rectangle
            Do
                gr.Clear(Color.White)
                SheetView.RowClear()
                gr.TextContrast = 10

                'Ve cac tieu de cot
                GridRec.Width = ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - RowHeaderWidth

                LeftLinePos = RowHeaderWidth
                GridRec = New Rectangle(RowHeaderWidth, TopLinePos, GridRec.Width, 333)
                've header
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                DrawHeaders()


                TopLinePos = ColumnHeaderHeight
                If _Data Is Nothing Then Return False

                Draw_TieuDeBang(gr, TopLinePos)
                Draw_LU(gr, TopLinePos)
                Draw_TieuDeCot(gr, TopLinePos)
                've Data
                DrawData(gr, TopLinePos)

                ' RowText is the number of the last row that fit on screen. The row header width
                ' follows its digit count, e.g. StartRow 995 with 10 rows in view gives 1005,
                ' which needs width 34 instead of 27. A new width shifts every column, so the
                ' whole pass is drawn again until the width stops changing.
                RowText = StartRow + ViewDataRowCount - 1 + 1
                If RowText < 1000 Then
                    If Me.RowHeaderWidth = 27 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 27
                    SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowText < 10000 Then
                    If Me.RowHeaderWidth = 34 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 34
                    SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowText < 100000 Then
                    If Me.RowHeaderWidth = 40 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 40
                    SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowText < 1000000 Then
                    If Me.RowHeaderWidth = 47 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 47
                    SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowText < 10000000 Then
                    If Me.RowHeaderWidth = 54 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 54
                    SheetView.RowHeaderWidth = RowHeaderWidth
                Else
                    Exit Do
                End If
            Loop
            'Ve duong ngang tren cung du lieu
            gr.DrawLine(GridPen, GridRec.Left + 1, TopLinePos, GridRec.Right, TopLinePos)


            ' Letters are drawn only from StartColumn on, and only for columns with width above 0.
            ' LastVisibleColumn is the last such column. LastViewColumn is the last one whose
            ' right edge lies inside the bitmap.
            For i = 0 To ColWidths.Length - 1
                If i < StartColumn Then Continue For
                If ColWidths(i) > 0 Then

                    LeftLinePos += ColWidths(i)

                    gr.DrawLine(HeaderGridPen, LeftLinePos, 1, LeftLinePos, ColumnHeaderHeight - 1)

                    R = New Rectangle(LeftLinePos - ColWidths(i), 0, ColWidths(i), ColumnHeaderHeight)
                    ColText = mMath.ABCHex(i)
                    gr.DrawString(ColText, mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)

                    LastVisibleColumn = i
                    If LeftLinePos < bmp.Width Then
                        LastViewColumn = i
                    End If
                End If
            Next
            Pic_Main.Image = bmp

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridGiaVL.Draw", "", Nothing)
            Return False
        Finally
            ' This runs even after an early Return False. It keeps the selection frame and any
            ' open editor or combo box aligned with the selected range after scrolling.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            If RangeSelected IsNot Nothing Then
                If _IsEditing Then

                    If txt_Focus IsNot Nothing Then
                        txt_Focus.Location = RangeSelected.Location
                        txt_Focus.Size = RangeSelected.Size
                    End If
                End If
                If cb_Focus IsNot Nothing Then
                    If cb_Focus.Visible Then
                        cb_Focus.Location = RangeSelected.Location
                        cb_Focus.Size = RangeSelected.Size
                    End If
                End If
            End If
            RefreshScrollMap()
        End Try
    End Function

    Private Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
        Dim i As Integer, RowLast As Integer
        Dim arrR() As DataRow
        Dim LeftX As Integer

        Try
            If RowCount <= 0 Then Return
            ' TH, LU and CH rows are left out here. Only the remaining groups are drawn row by
            ' row, starting from StartRow in RowIndex order.
            arrR = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            If arrR Is Nothing Then Return
            If arrR.Length <= 0 Then Return

            LeftX = RowHeaderWidth

            RowLast = arrR.Length - 1
            For i = 0 To RowLast
                ' DrawDataRow advances T by reference. The row that crosses the bottom edge is
                ' still drawn and counted in ViewDataRowCount.
                DrawDataRow(gr, arrR(i), T)
                If T >= Pic_Main.Height Then
                    ViewDataRowCount = i + 1
                    Exit For
                End If
                ViewDataRowCount = i + 1
            Next
            gr.DrawLine(Pens.Black, RowHeaderWidth, T, GridRec.Right, T)
        Catch ex As Exception
            cERR.ShowError(ex, "GridTienLuong.DrawData")
        End Try
    End Sub

    Private Sub DrawHeaders()
        'Ve o tren goc ben trai
        Dim R As New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight)
        gr.FillRectangle(New SolidBrush(HeaderBackColor), R)
        gr.DrawRectangle(HeaderGridPen, R)

        'Ve ben trai phia tren
        R = New Rectangle(0, 0, RowHeaderWidth, PicSize.Height)
        gr.FillRectangle(New SolidBrush(HeaderBackColor), R)
        gr.DrawRectangle(HeaderGridPen, R)

        'Ve tieu de cot
        Dim T As Integer = ColumnHeaderHeight
        gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
    End Sub

        Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            Dim s As String, R1 As Rectangle, c As Integer, RowIndex As Integer
            Dim DisableBrush As New SolidBrush(Color.FromArgb(238, 238, 238))
            Dim strFormat As New StringFormat
            ' One scratch Range serves every cell. FromStr loads the cell's raw text, and Value is
            ' what gets measured or drawn.
            Dim rg As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            Dim TextColor As Color = Color.Black, txtFont As Font = mFonts.CellFont
            'Lệnh CH,XX,NC
            Dim strNhom As String = DR("Nhom")
            'Chiều cao dòng
            Dim _rowHeight As Integer = DR("Height")
            Dim _culy As Double, check As String
            ' A negative height hides the row, and nothing is drawn or registered. Zero means size
            ' to content. A positive value is used as stored.
            If _rowHeight >= 0 Then
                RowIndex = DR("RowIndex")
                If RowIndex = 5 Then RowIndex = 5
                ' The computed height is local only and DR is not updated, so auto-sized rows are
                ' measured again on every paint.
                If _rowHeight = 0 Then
                    'Tinh do cao dong
                    If strNhom = "VT" Then
                        s = Converts.ToStr(DR("TenVT"))
                        rg.FromStr(1, 1, s)
                        s = rg.Value
                        ' Only VT rows are sized by their TenVT text; every row is sized by
                        ' NguonMua and PhuongTien. Text wraps at the column width. The Single
                        ' height is rounded into an Integer, e.g. 37.6 becomes 38.
                        If s <> "" Then _rowHeight = gr.MeasureString(s, rg.Font, New SizeF(Me.ColWidths(ColIndex_TenVT), 100)).Height
                    End If
                    s = Converts.ToStr(DR("NguonMua"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    If s <> "" Then _rowHeight = Math.Max(_rowHeight, gr.MeasureString(s, rg.Font, New SizeF(Me.ColWidths(ColIndex_NguonMua), 100)).Height)
                    s = Converts.ToStr(DR("PhuongTien"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    If s <> "" Then _rowHeight = Math.Max(_rowHeight, gr.MeasureString(s, rg.Font, New SizeF(Me.ColWidths(ColIndex_PhuongTien), 100)).Height)
                    ' Floor so short or empty rows keep the standard height.
                    If _rowHeight < DefaultRowHeight Then _rowHeight = DefaultRowHeight
                End If
                ' The header rectangle overhangs two pixels on each side. Rows are numbered from 1
                ' while RowIndex counts from 0.
                R1 = New Rectangle(-2, T, RowHeaderWidth + 4, _rowHeight)
                gr.DrawString(RowIndex + 1, mFonts.HeaderFont, Brushes.Black, R1, mStringFormats.StrFormatBottomCenter)
                ' Registers the header cell rectangle for this row index with SheetView.
                SheetView.RowAdd(RowIndex, New Rectangle(0, T, RowHeaderWidth, _rowHeight))
                c = RowHeaderWidth
                ' R1 is zeroed so the first visible data column starts at RowHeaderWidth. Each
                ' column adds the previous R1.Width to c and leaves R1 as its own full rectangle.
                ' A hidden column changes neither. A new column block must follow the same
                ' pattern, or every later column shifts.
                R1 = New Rectangle(0, 0, 0, 0)
                'Cot Lenh
                If Me.ColWidths(ColIndex_State) > 1 AndAlso ColIndex_State >= Me.StartColumn Then
                    R1 = New Rectangle(c, T, Me.ColWidths(0), _rowHeight)
                    ' CH rows are shaded grey in this column only.
                    If strNhom = "CH" Then gr.FillRectangle(DisableBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_State) - 1, _rowHeight - 1))
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot STT
                check = Converts.ToStr(DR("STT"))
                If Me.ColWidths(ColIndex_STT) > 1 AndAlso ColIndex_STT >= Me.StartColumn Then
                    s = check
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    ' The text area starts one pixel below T so it sits under the row's top grid
                    ' line. The fill at c + 1 with width - 1 leaves the left and right borders
                    ' unpainted.
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_STT), _rowHeight - 1)
                    ' An empty Nhom marks a blank row, and its cells are shaded with
                    ' DisableCellBrush.
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_STT) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    ' R1 is reset to the full cell so the border sits at its right edge and c
                    ' advances by the whole column width.
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_STT), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot MSVT
                If Me.ColWidths(ColIndex_MSVT) > 1 AndAlso ColIndex_MSVT >= Me.StartColumn Then
                    s = Converts.ToStr(DR("MSVT"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_MSVT), _rowHeight - 1)
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_MSVT) - 1, _rowHeight - 1))
                    End If
                    If s <> "" And check <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopLeft)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_MSVT), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot TenVT
                If Me.ColWidths(ColIndex_TenVT) > 1 AndAlso ColIndex_TenVT >= Me.StartColumn Then
                    s = Converts.ToStr(DR("TenVT"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_TenVT), _rowHeight - 1)
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_TenVT) - 1, _rowHeight - 1))
                    End If
                    If s <> "" And check <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopLeft)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_TenVT), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot DVTinh
                If Me.ColWidths(ColIndex_DVTinh) > 1 AndAlso ColIndex_DVTinh >= Me.StartColumn Then
                    s = Converts.ToStr(DR("DVTinh"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_DVTinh), _rowHeight - 1)
                    If strNhom = "" Then gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DVTinh) - 1, _rowHeight - 1))
                    If s <> "" And check <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_DVTinh), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot KLDonVi
                If Me.ColWidths(ColIndex_KLDonVi) > 1 AndAlso ColIndex_KLDonVi >= Me.StartColumn Then
                    s = Converts.ToStr(DR("KLDonVi"))
                    ' The number is shown with Derchar in place of ".", e.g. 2.5 becomes "2,5"
                    ' when Derchar is a comma. Zero becomes empty, so on a row with a Nhom a zero
                    ' weight shades as missing input.
                    s = Converts.ToDbl(s)
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_KLDonVi), _rowHeight - 1)
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_KLDonVi) - 1, _rowHeight - 1))
                    ElseIf s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_KLDonVi) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_KLDonVi) - 1, _rowHeight - 1))
                        gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_KLDonVi), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot BacHang
                If Me.ColWidths(ColIndex_BacHang) > 1 AndAlso ColIndex_BacHang >= Me.StartColumn Then
                    s = Converts.ToStr(DR("BacHang"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_BacHang), _rowHeight - 1)
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_BacHang) - 1, _rowHeight - 1))
                    ElseIf s <> "" Then
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_BacHang) - 1, _rowHeight - 1))
                        gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopLeft)
                    Else
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_BacHang) - 1, _rowHeight - 1))
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_BacHang), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot HSBacHang
                If Me.ColWidths(ColIndex_HSBacHang) > 1 AndAlso ColIndex_HSBacHang >= Me.StartColumn Then
                    s = Converts.ToStr(DR("HSBacHang"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_HSBacHang), _rowHeight - 1)
                    ' The parsed value is converted, not the raw text. Zero counts as missing, as
                    ' in KLDonVi.
                    s = Converts.ToDbl(s)
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSBacHang) - 1, _rowHeight - 1))
                    ElseIf s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSBacHang) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSBacHang) - 1, _rowHeight - 1))
                        gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_HSBacHang), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot NguonMua
                If Me.ColWidths(ColIndex_NguonMua) > 1 AndAlso ColIndex_NguonMua >= Me.StartColumn Then
                    s = Converts.ToStr(DR("NguonMua"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_NguonMua), _rowHeight - 1)
                    ' NguonMua is never flagged missing; an empty source is just left blank.
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_NguonMua) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_NguonMua) - 1, _rowHeight - 1))
                    End If

                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopLeft)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_NguonMua), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot PhuongTien
                If Me.ColWidths(ColIndex_PhuongTien) > 1 AndAlso ColIndex_PhuongTien >= Me.StartColumn Then
                    s = Converts.ToStr(DR("PhuongTien"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_PhuongTien), _rowHeight - 1)
                    ' PhuongTien and LoaiDuong ignore Nhom, so an empty value shades as missing
                    ' even on a blank row.
                    If s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_PhuongTien) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_PhuongTien) - 1, _rowHeight - 1))
                        gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopLeft)
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_PhuongTien), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot HSPhuongTien
                Dim HSPhuongTien As String = ""

                If Me.ColWidths(ColIndex_HSPhuongTien) > 1 AndAlso ColIndex_HSPhuongTien >= Me.StartColumn Then
                    s = Converts.ToStr(DR("HSPhuongTien"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    HSPhuongTien = s
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_HSPhuongTien), _rowHeight - 1)
                    ' The "*L" marker is tested on the raw text, before numeric conversion. A
                    ' marked coefficient is shaded locked and its text is not drawn. The LoaiDuong
                    ' cell later reads the same marker.
                    If s.Contains("*L") Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSPhuongTien) - 1, _rowHeight - 1))
                    Else
                        s = Converts.ToDbl(s)
                        s = s.Replace(".", Derchar)
                        If s = "0" Then s = ""
                        If s <> "" Then
                            gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSPhuongTien) - 1, _rowHeight - 1))
                            gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                        Else
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSPhuongTien) - 1, _rowHeight - 1))
                        End If

                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_HSPhuongTien), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot LoaiDuong
                If Me.ColWidths(ColIndex_LoaiDuong) > 1 AndAlso ColIndex_LoaiDuong >= Me.StartColumn Then
                    s = Converts.ToStr(DR("LoaiDuong"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_LoaiDuong), _rowHeight - 1)
                    If s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_LoaiDuong) - 1, _rowHeight - 1))
                    Else
                        ' HSPhuongTien is filled only when its own column was drawn. With that
                        ' column hidden it stays empty, so this cell always shades as editable.
                        If HSPhuongTien.Contains("*L") Then
                            gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_LoaiDuong) - 1, _rowHeight - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_LoaiDuong) - 1, _rowHeight - 1))
                        End If

                        ' The road type text is still drawn when the cell is locked by "*L".
                        gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopLeft)
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_LoaiDuong), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot Cu ly
                If Me.ColWidths(ColIndex_CuLy) > 1 AndAlso StartColumn <= ColIndex_CuLy Then
                    ' rg is replaced with a new Range here, and later columns reuse this instance
                    ' through FromStr.
                    rg = New Range(1, 1, Converts.ToStr(DR("CuLy"))) 'DO 1 la row 0
                    _culy = Converts.ToDbl(rg.Value)
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuLy), _rowHeight - 1)

                    ' Zero distance shows blank and shades as missing.
                    s = _culy
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""
                    If s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuLy) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuLy) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuLy), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot Tong Cu ly
                rg = New Range(1, 1, Converts.ToStr(DR("TongCuLy"))) 'DO 1 la row 0
                ' _culy is overwritten here with the total distance, whether or not the CuLy or
                ' TongCuLy column is visible. Every cost column after this point tests the total,
                ' not the per-leg distance read above.
                _culy = Converts.ToDbl(rg.Value)
                If Me.ColWidths(ColIndex_TongCuLy) > 1 AndAlso StartColumn <= ColIndex_TongCuLy Then

                    s = _culy
                    s = Converts.ToDbl(s)
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""

                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_TongCuLy), _rowHeight - 1)
                    ' This cell gets no fill except on a blank row with no total, which is greyed.
                    If strNhom = "" And s = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_TongCuLy) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_TongCuLy), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot CuocCoBan
                If Me.ColWidths(ColIndex_CuocCoBan) > 1 AndAlso ColIndex_CuocCoBan >= Me.StartColumn Then
                    s = Converts.ToStr(DR("CuocCoBan"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuocCoBan), _rowHeight - 1)
                    s = Converts.FormatDouble(Converts.ToDbl(s), 255)
                    ' The cell is locked only when the row is blank, the value is empty and the
                    ' total distance is zero. Otherwise the background is left unfilled, unlike
                    ' the editable cells.
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocCoBan) - 1, _rowHeight - 1))
                    End If
                    ' Amounts are right-aligned, while quantities and coefficients are centred.
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuocCoBan), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If


                'Cot CuocSauThue
                If Me.ColWidths(ColIndex_CuocSauThue) > 1 AndAlso ColIndex_CuocSauThue >= Me.StartColumn Then
                    s = Converts.ToStr(DR("CuocSauThue"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuocSauThue), _rowHeight - 1)
                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s))
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocSauThue) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuocSauThue), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If


                'Cot CuocTruocThue
                If Me.ColWidths(ColIndex_CuocTruocThue) > 1 AndAlso ColIndex_CuocTruocThue >= Me.StartColumn Then
                    s = Converts.ToStr(DR("CuocTruocThue"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuocTruocThue), _rowHeight - 1)
                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s))

                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocTruocThue) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuocTruocThue), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot DMNCBocDo
                If Me.ColWidths(ColIndex_DMNCBocDo) > 1 AndAlso ColIndex_DMNCBocDo >= Me.StartColumn Then
                    s = Converts.ToStr(DR("DMNCBocDo"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_DMNCBocDo), _rowHeight - 1)
                    s = Converts.ToDbl(s)
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""
                    ' Unlike the cost cells above, this one gets the editable shade whenever the
                    ' locked condition fails.
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DMNCBocDo) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DMNCBocDo) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_DMNCBocDo), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot CuocNangHa
                If Me.ColWidths(ColIndex_CuocNangHa) > 1 AndAlso ColIndex_CuocNangHa >= Me.StartColumn Then
                    s = Converts.ToStr(DR("CuocNangHa"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuocNangHa), _rowHeight - 1)

                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s))

                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocNangHa) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocNangHa) - 1, _rowHeight - 1))
                    End If

                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuocNangHa), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot ThanhTienBocDo
                If Me.ColWidths(ColIndex_ThanhTienBocDo) > 1 AndAlso ColIndex_ThanhTienBocDo >= Me.StartColumn Then
                    s = Converts.ToStr(DR("ThanhTienBocDo"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_ThanhTienBocDo), _rowHeight - 1)
                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s))
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_ThanhTienBocDo) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_ThanhTienBocDo), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot GiaTB
                If Me.ColWidths(ColIndex_GiaTB) > 1 AndAlso ColIndex_GiaTB >= Me.StartColumn Then
                    rg = New Range(1, 1, Converts.ToStr(DR("GiaTB")))
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_GiaTB), _rowHeight - 1)
                    s = Converts.FormatDouble(Converts.ToDbl(s), 255)
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_GiaTB) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_GiaTB) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_GiaTB), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot DMHaoHut
                If Me.ColWidths(ColIndex_DMHaoHut) > 1 AndAlso ColIndex_DMHaoHut >= Me.StartColumn Then
                    rg = New Range(1, 1, Converts.ToStr(DR("DMHaoHut")))
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_DMHaoHut), _rowHeight - 1)
                    s = Converts.ToDbl(s) 'DO 1 la row 0
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""

                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DMHaoHut) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DMHaoHut) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_DMHaoHut), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot TTHaoHut
                If Me.ColWidths(ColIndex_TTHaoHut) > 1 AndAlso ColIndex_TTHaoHut >= Me.StartColumn Then
                    rg = New Range(1, 1, Converts.ToStr(DR("TTHaoHut")))
                    s = rg.Value
                    c += R1.Width

                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_TTHaoHut), _rowHeight - 1)
                    s = Converts.FormatDouble(Converts.ToDbl(s), 255) 'DO 1 la row 0
                    ' TTHaoHut gets no fill at all, and a formatted "0" is blanked.
                    If s = "0" Then s = ""
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_TTHaoHut), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot ChiPhiKhac
                If Me.ColWidths(ColIndex_ChiPhiKhac) > 1 AndAlso ColIndex_ChiPhiKhac >= Me.StartColumn Then
                    s = Converts.ToStr(DR("ChiPhiKhac"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_ChiPhiKhac), _rowHeight - 1)
                    s = Converts.FormatDouble(Converts.ToDbl(s), 255)
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_ChiPhiKhac) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_ChiPhiKhac) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_ChiPhiKhac), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot TongCuoc
                If Me.ColWidths(ColIndex_TongCuoc) > 1 AndAlso ColIndex_TongCuoc >= Me.StartColumn Then
                    s = Converts.ToStr(DR("TongCuoc"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_TongCuoc), _rowHeight - 1)
                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s)) 'DO 1 la row 0
                    ' TongCuoc ignores the total distance: only blank rows with an empty value are
                    ' greyed.
                    If strNhom = "" And s = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_TongCuoc) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, New SolidBrush(TextColor), R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_TongCuoc), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                DR = Nothing
                ' This closes the last drawn column, so c is now the right edge of the row.
                c += R1.Width
                ' T is ByRef: the caller's top edge moves down by this row's height so the next
                ' row is drawn beneath it. A hidden row leaves T unchanged.
                T += _rowHeight
                ' The row's bottom line uses a solid pen under the header and is dotted from just
                ' past the header to the last column's right edge.
                gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, c, T)
            End If
        End Sub

        Private Function CalcAll() As Boolean
            Try
                If _Data Is Nothing Then Return False
                ' First pass: each "VT" row starts a route group, and each following row whose
                ' Nhom is empty adds its CuLy to that group's total distance. Rows with any other
                ' Nhom join the group but add nothing. The total is written into TongCuLy for
                ' every row of the group, so the second pass can price every leg by the full route
                ' length.
                Dim vRowsVC() As System.Data.DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If vRowsVC Is Nothing Then Return False
                If vRowsVC.Length = 0 Then Return False
                Dim DonVi As Double, HSBacHang As Double, BacHang As String
                Dim PhuongTien, PhuongTienOld As String
                Dim HSPhuongTien As Double
                ' RowMaps is rebuilt on every recalculation. For duplicate material keys, the
                ' first "VT" row wins.
                RowMaps = New System.Collections.Hashtable
                Dim vVatTuKey As String

                Dim LoaiDuong As String, Nhom As String = ""
                Dim CuLy As Double = 0
                Dim CuLyOld As Double = 0
                Dim TongCuLyRowIndex As Integer = -1
                Dim TongCuLy As Double
                Dim CuocCoBan As Double, CuocSauThue As Double, CuocTruocThue As Double
                Dim ThanhTienBocDo As Double, ChiPhiKhac As Double
                Dim vDr As System.Data.DataRow
                Dim RowIndex As Integer
                For i As Integer = 0 To vRowsVC.Length - 1
                    LoaiDuong = ToStr(vRowsVC(i)("Nhom"), "")
                    PhuongTienOld = ToStr(vRowsVC(i)("PhuongTien"), "")
                    CuLyOld = ToDbl(vRowsVC(i)("CuLy"), 0)
                    If LoaiDuong = "VT" Then
                        If TongCuLyRowIndex >= 0 Then
                            For ii As Integer = TongCuLyRowIndex To i - 1
                                vRowsVC(ii)("TongCuLy") = TongCuLy
                            Next
                        End If
                        TongCuLyRowIndex = i
                        TongCuLy = CuLyOld
                    ElseIf LoaiDuong = "" Then
                        TongCuLy += CuLyOld
                    End If
                Next
                ' The last group has no following "VT" row to close it, so its total is written
                ' here after the loop.
                If TongCuLyRowIndex >= 0 Then
                    For ii As Integer = TongCuLyRowIndex To vRowsVC.Length - 1
                        vRowsVC(ii)("TongCuLy") = TongCuLy
                    Next
                End If
                _Data.AcceptChanges()

                Dim TongCuoc As String = "", TongCuocVC As String = ""
                Dim TongCuocRow As Double = 0
                ' The rows are selected again after AcceptChanges so the second pass sees the
                ' TongCuLy values just written.
                vRowsVC = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If vRowsVC Is Nothing Then Return False
                If vRowsVC.Length = 0 Then Return False
                Dim RowIndexOld As Integer = -1
                Dim vTongCuocVCRowIndex As Integer = -1
                Dim vSTT As Integer
                For i As Integer = 0 To vRowsVC.Length - 1
                    vDr = vRowsVC(i)
                    Nhom = ToStr(vDr("Nhom"), "")
                    RowIndex = CInt(vDr("RowIndex"))
                    vSTT = ToDbl(MiraLio.Converts.CellValue(vRowsVC(i), ColIndex_STT, 0, True), 0)
                    If Nhom = "VT" Then
                        ' Meeting a new "VT" row closes the previous group. Its total formula
                        ' covers sheet rows from the previous "VT" row up to the row just above
                        ' this one. RowIndex is 0-based and sheet rows are 1-based, so RowIndex
                        ' itself is the last sheet row of that group. Example: previous "VT" at
                        ' RowIndex 9 and this one at 12 gives SUM(Q10:Q12).
                        If vTongCuocVCRowIndex >= 0 Then
                            If RowIndex - RowIndexOld = 1 Then
                                TongCuocVC = "=Q" & (RowIndexOld + 1) & "+T" & (RowIndexOld + 1) & "+X" & (RowIndexOld + 1)
                                If Not CoTinhChiPhiBocDo Then
                                    TongCuocVC = "=Q" & (RowIndexOld + 1) & "+X" & (RowIndexOld + 1)
                                End If
                            ElseIf RowIndex - RowIndexOld > 1 Then
                                TongCuocVC = "=SUM(Q" & (RowIndexOld + 1) & ":Q" & RowIndex & ")+SUM(T" & (RowIndexOld + 1) & ":T" & RowIndex & ")+SUM(X" & (RowIndexOld + 1) & ":X" & RowIndex & ")"
                                If Not CoTinhChiPhiBocDo Then
                                    TongCuocVC = "=SUM(Q" & (RowIndexOld + 1) & ":Q" & RowIndex & ")+SUM(X" & (RowIndexOld + 1) & ":X" & RowIndex & ")"
                                End If
                            End If

                            vRowsVC(vTongCuocVCRowIndex)(ColIndex_TongCuoc) = TongCuocRow & sp_iCell & TongCuocVC
                        End If
                        DonVi = ToDbl(vRowsVC(i)("KLDonVi"), 0)
                        HSBacHang = ToDbl(vRowsVC(i)("HSBacHang"), 0)
                        ' A factor of exactly 1 is taken to mean "not yet looked up". Only then is
                        ' the class name resolved through BacHangs and the result stored back on
                        ' the row. A class name ending in " 1" keeps factor 1. BacHangs must
                        ' already be filled, or this throws and the calculation stops.
                        If HSBacHang = 1 Then
                            BacHang = ToStr(vRowsVC(i)("BacHang"), "")
                            If Not BacHang.EndsWith(" 1") Then
                                If BacHangs.Count > 0 Then
                                    If BacHangs.ContainsKey(BacHang) Then
                                        HSBacHang = BacHangs(BacHang)
                                        vRowsVC(i)("HSBacHang") = HSBacHang
                                    End If
                                End If
                            End If
                        End If

                        vDr = vRowsVC(i)
                        RowIndexOld = RowIndex
                        vTongCuocVCRowIndex = i
                        TongCuocRow = 0

                        vVatTuKey = ToStr(MiraLio.Converts.GetCellValue(vRowsVC(i), "MSVT", ""), "").Trim.ToUpper & sp_iDataRow & _
                                ToStr(MiraLio.Converts.GetCellValue(vRowsVC(i), "TenVT", ""), "").Trim.ToLower & sp_iDataRow & _
             ToStr(MiraLio.Converts.GetCellValue(vRowsVC(i), "DVTinh", ""), "").Trim.ToLower

                        If Not vVatTuKey Is Nothing Then
                            If Not RowMaps.ContainsKey(vVatTuKey) Then
                                RowMaps.Add(vVatTuKey, RowIndex)
                            End If
                        End If
                    End If
                    LoaiDuong = ToStr(vRowsVC(i)("LoaiDuong"), "")

                    TongCuLy = ToDbl(vRowsVC(i)("TongCuLy"), 0)

                    ' A route with no distance is priced at zero. The cost cells from CuocCoBan
                    ' through ChiPhiKhac are cleared so stale values and formulas don't remain.
                    If TongCuLy <= 0 Then
                        For ii As Integer = ColIndex_CuocCoBan To ColIndex_ChiPhiKhac
                            vRowsVC(i)(ii) = 0
                        Next
                        CuocTruocThue = 0
                        ThanhTienBocDo = 0
                        ChiPhiKhac = 0
                    Else
                        PhuongTien = ToStr(vRowsVC(i)("PhuongTien"), "")
                        HSPhuongTien = ToDbl(vRowsVC(i)("HSPhuongTien"), 0)

                        CuLy = ToDbl(vRowsVC(i)("CuLy"), 0)

                        'Lay gia cuoc phu hop voi tong cu ly tuyen duong
                        CuocCoBan = nsCuoc(LoaiDuong, TongCuLy)

                        ' A vehicle whose table entry contains "*" is priced by the leg's own
                        ' distance instead of the total route distance.
                        If PhuongTien <> "" Then
                            If PhuongTiens.ContainsKey(PhuongTien) Then
                                If ToStr(PhuongTiens(PhuongTien), "").Contains("*") Then
                                    CuocCoBan = nsCuoc(LoaiDuong, CuLy)
                                End If
                            End If
                        End If
                        vRowsVC(i)("CuocCoBan") = CuocCoBan
                        ' Quantity and cargo-class factor come from the group's "VT" row, which is
                        ' why the formula takes F and H from RowIndexOld. Example: adjustment 1 ×
                        ' quantity 10 × class 1.1 × vehicle 1 × distance 5 × base rate 2000 =
                        ' 110000.
                        CuocSauThue = HSDieuChinhGiaCuoc * DonVi * HSBacHang * HSPhuongTien * CuLy * CuocCoBan

                        TongCuoc = "=Y6*F" & (RowIndexOld + 1) & "*H" & (RowIndexOld + 1) & "*K" & (RowIndex + 1) & "*M" & (RowIndex + 1) & "*O" & (RowIndex + 1)
                        ' Computed cells hold the value and the sheet formula joined by sp_iCell.
                        vRowsVC(i)("CuocSauThue") = CuocSauThue & sp_iCell & TongCuoc

                        ' The freight rate is treated as VAT-inclusive. With VAT 0.1, 110000 / 1.1
                        ' = 100000.
                        CuocTruocThue = CuocSauThue / (1 + ThueVAT)
                        TongCuoc = "=P" & (RowIndex + 1) & "/(1+Y5)"
                        vRowsVC(i)("CuocTruocThue") = CuocTruocThue & sp_iCell & TongCuoc

                        Dim iDMNC As Double, iNoneDMNC As Double
                        iDMNC = ToDbl(vRowsVC(i)("DMNCBocDo"), 0)
                        iNoneDMNC = ToDbl(vRowsVC(i)("CuocNangHa"), 0)
                        ' Example: wage 200000 × labour norm 0.05 + lifting charge 3000 = 13000
                        ' per unit. With quantity 10 this gives 130000.
                        ThanhTienBocDo = (LuongNCBocXep * iDMNC + iNoneDMNC) * DonVi
                        TongCuoc = "=(Y4*R" & (RowIndex + 1) & "+S" & (RowIndex + 1) & ")*F" & (RowIndexOld + 1)
                        vRowsVC(i)("ThanhTienBocDo") = ThanhTienBocDo & sp_iCell & TongCuoc

                        ChiPhiKhac = ToDbl(vRowsVC(i)("ChiPhiKhac"), 0)
                    End If
                    ' TongCuocRow restarts at each "VT" row and accumulates over the leg rows
                    ' under it. The group total is only written when the next "VT" row appears or
                    ' after the loop.
                    If Nhom = "VT" Then
                        TongCuocRow = CuocTruocThue + _
                                      IIf(CoTinhChiPhiBocDo, ThanhTienBocDo, 0) + _
                                      ChiPhiKhac
                    Else
                        TongCuocRow += CuocTruocThue + _
                              IIf(CoTinhChiPhiBocDo, ThanhTienBocDo, 0) + _
                              ChiPhiKhac
                    End If
                    vDr = Nothing
                Next
                If vTongCuocVCRowIndex >= 0 Then
                    ' Here RowIndex is the last data row, so a difference of 0 means the final
                    ' group is just its "VT" row. Otherwise the range must end at RowIndex + 1.
                    If RowIndex - RowIndexOld = 0 Then
                        TongCuocVC = "=Q" & (RowIndexOld + 1) & "+T" & (RowIndexOld + 1) & "+X" & (RowIndexOld + 1)
                        If Not CoTinhChiPhiBocDo Then
                            TongCuocVC = "=Q" & (RowIndexOld + 1) & "+X" & (RowIndexOld + 1)
                        End If
                    ElseIf RowIndex - RowIndexOld > 0 Then
                        TongCuocVC = "=SUM(Q" & (RowIndexOld + 1) & ":Q" & (RowIndex + 1) & ")+SUM(T" & (RowIndexOld + 1) & ":T" & (RowIndex + 1) & ")+SUM(X" & (RowIndexOld + 1) & ":X" & (RowIndex + 1) & ")"
                        If Not CoTinhChiPhiBocDo Then
                            TongCuocVC = "=SUM(Q" & (RowIndexOld + 1) & ":Q" & (RowIndex + 1) & ")+SUM(X" & (RowIndexOld + 1) & ":X" & (RowIndex + 1) & ")"
                        End If
                    End If

                    vRowsVC(vTongCuocVCRowIndex)(ColIndex_TongCuoc) = TongCuocRow & sp_iCell & TongCuocVC
                End If

                Dim vGridData As StringHash = AppMain.CurentHM.GridData_CuocTC(True)
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.CalcAll")
                Return False
            Finally
                ' This runs even when the calculation fails or returns early, so the price
                ' collection is always refreshed from the current data.
                If Not AppMain.CurentHM Is Nothing Then
                    With AppMain.CurentHM
                        .SetGiaCollections(.VL_CuocTC, Me._Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "TongCuoc")
                    End With
                End If
            End Try
        End Function

        ''' <summary>
        ''' The RowIndex argument is ignored. Group totals span several rows, so the whole sheet is
        ''' recalculated.
        ''' </summary>
        Private Function CalcRow(ByVal RowIndex As Integer) As Boolean
            Call CalcAll()
        End Function

        Private Sub DoRangeSelectionChanged()
            RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", _
                                     Me.DataRow(RangeSelected.RowIndex), RangeSelected)
            Dim vIsShowCombo As Boolean = False
            Try
                If (RangeSelected.ColumnIndex <> ColIndex_BacHang) And _
                    (RangeSelected.ColumnIndex <> ColIndex_PhuongTien) And _
                    (RangeSelected.ColumnIndex <> ColIndex_LoaiDuong) Then
                    If cb_Focus.Visible Then
                        cb_Focus.Visible = False
                    End If
                    Exit Sub
                End If

                ' Rows above 8 are header and settings rows, so they never get the drop-down.
                If Me.RangeSelected.RowIndex >= 8 Then
                    Dim drFocus As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                    If drFocus Is Nothing Then Exit Sub

                    If RangeSelected.ColumnIndex = ColIndex_BacHang Then
                        ' The cargo class can only be chosen on a material ("VT") row.
                        If MiraLio.Converts.CellValue(drFocus, ColIndex_Nhom) <> "VT" Then Exit Sub
                    ElseIf RangeSelected.ColumnIndex = ColIndex_LoaiDuong Then
                        If BrameNix.Converts.ToStr(MiraLio.Converts.CellValue(drFocus, ColIndex_HSPhuongTien, ""), "").Contains("*L") Then Exit Sub
                    End If

                    If BacHangsArr Is Nothing Then
                        InitBacHang()
                    End If
                    If PhuongTiensArr Is Nothing Then
                        InitHinhThucVC()
                    End If
                    If LoaiDuongsArr Is Nothing Then
                        InitLoaiDuong()
                    End If
                    vIsShowCombo = True
                    ' This flag lets the SelectedIndexChanged handler ignore changes made while
                    ' the list is being refilled and its text set.
                    Me.Lock_cb_Focus_SelectedIndexChanged = True
                    With Me.cb_Focus
                        .Items.Clear()
                        Select Case RangeSelected.ColumnIndex
                            Case ColIndex_BacHang
                                .Items.AddRange(BacHangsArr)
                            Case ColIndex_PhuongTien
                                .Items.AddRange(PhuongTiensArr)
                            Case ColIndex_LoaiDuong
                                .Items.AddRange(LoaiDuongsArr)
                        End Select
                        Dim vStr As String = MiraLio.Converts.CellValue(drFocus, RangeSelected.ColumnIndex, Nothing)
                        .Text = vStr
                        .Location = RangeSelected.Location
                        .Size = RangeSelected.Size
                    End With
                    Me.Lock_cb_Focus_SelectedIndexChanged = False
                End If
            Catch ex As Exception
                mEEr.Report(ex, "cCuocOto_KhanhHoa.DoRangeSelectionChanged")
            End Try

            ' Visibility is set outside the Try, so an error while filling the list still hides
            ' the combo.
            If Not cb_Focus Is Nothing Then
                cb_Focus.Visible = vIsShowCombo
            End If
        End Sub

    Private Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        ' Alignment follows the same row layout as IsReadOnlyCell: titles centered, rows 3-5
        ' right, rows 6-7 centered, and data rows centered except the text columns.
        If RowIndex <= 2 Then
            Return HorizontalAlignment.Center
        ElseIf RowIndex <= 5 Then
            Return HorizontalAlignment.Right
        ElseIf RowIndex <= 7 Then
            Return HorizontalAlignment.Center
        Else
            Select Case ColumnIndex
                Case ColIndex_NguonMua, ColIndex_PhuongTien, ColIndex_LoaiDuong
                    Return HorizontalAlignment.Left

            End Select
            Return HorizontalAlignment.Center
        End If
    End Function

    Private Function GetCellValueFromText(ByVal txt As String, ByVal Range As WelroVan.Range) As Object
        If Range Is Nothing Then Return Nothing
        If Range.RowIndex < 0 Then Return Nothing
        If Range.RowIndex <= 2 Then Return txt

        If Range.RowIndex = 3 Then
            If Range.ColumnIndex = ColIndex_TongCuoc Then
                Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
            Else
                Return txt
            End If
        End If

        ' Row 4 holds VAT as a fraction. A value of 1 or more is read as a percent, so 10 gives
        ' 0.1 and 1 gives 0.01. A value below 1 is kept as typed, so 0.1 stays 0.1. Zero,
        ' negatives and unreadable text give 0.
        If Range.RowIndex = 4 Then
            If BrameNix.Converts.ToDbl(txt, 0) <= 0 Then
                Return 0
            ElseIf BrameNix.Converts.ToDbl(txt, 0) < 1 Then
                Return BrameNix.Converts.ToDbl(txt, 0)
            ElseIf BrameNix.Converts.ToDbl(txt, 0) >= 1 Then
                Return BrameNix.Converts.ToDbl(txt, 0) / 100
            End If
        End If

        If Range.RowIndex = 5 Then
            If Range.ColumnIndex = ColIndex_TongCuoc Then
                Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
            Else
                Return txt
            End If
        End If


        If Range.RowIndex <= 7 Then Return txt

        Select Case Range.ColumnIndex
            Case ColIndex_HSBacHang, ColIndex_HSPhuongTien, ColIndex_KLDonVi, ColIndex_DMHaoHut, ColIndex_DMNCBocDo, ColIndex_CuLy, ColIndex_ChiPhiKhac
                ' In numeric data columns a leading "=" is dropped. Text that is not a plain
                ' number is passed to mMath.TinhBieuThuc, and a result that does not convert falls
                ' back to 0.
                If txt.StartsWith("=") Then txt = txt.Substring(1)
                If Not MiraLio.Checks.IsNumber(txt) Then
                    txt = MiraLio.EtaMath.mMath.TinhBieuThuc(txt)
                    txt = BrameNix.Converts.ToDbl(txt, 0).ToString.Replace(".", AppMain.Derchar)
                End If
        End Select


        Select Case Range.ColumnIndex
            Case ColIndex_NguonMua, ColIndex_BacHang, ColIndex_PhuongTien, ColIndex_LoaiDuong
                Return txt
            Case Else
                ' Text columns keep the typed string. Every other column stores a number, and
                ' empty text stores 0.
                If txt = "" Then Return 0

                Return (BrameNix.Converts.FormatedNumberToDbl(txt, 0))
        End Select

    End Function

    Private Sub ClearCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
        Dim DR As DataRow = DataRow(RowIndex)
        Me.ClearCell(DR, ColumnIndex)
    End Sub

    Private Sub ClearCell(ByRef DR As DataRow, ByVal ColumnIndex As Integer)
        If DR Is Nothing Then Exit Sub
        If ColumnIndex < 0 Then Exit Sub
        Dim CellValue As String
        Dim Range As New WelroVan.Range(-1, -1, 0, 0)

        ' TH rows clear only the value packed in STT and keep its format.
        Select Case CStr(DR.Item("Nhom"))
            Case "TH"
                CellValue = DR.Item("STT")
                Range.FromStr(1, 1, CellValue)
                Range.Value = ""
                DR.Item("STT") = Range.ToStrX()

            Case "LU"
                ' On LU rows only ChiPhiKhac and TongCuoc are cleared. TongCuoc resets to "0%" on
                ' the VAT row and to "0" elsewhere.
                If ColumnIndex = ColIndex_ChiPhiKhac Then
                    DR.Item(ColumnIndex) = ""
                ElseIf ColumnIndex = ColIndex_TongCuoc Then
                    If RangeSelected.RowIndex = 4 Then
                        DR.Item(ColumnIndex) = "0%"
                    Else
                        DR.Item(ColumnIndex) = "0"
                    End If
                End If

            Case "CH"
                DR.Item(ColumnIndex) = ""

            Case Else
                DR.Item(ColumnIndex) = ""

        End Select
    End Sub

    Friend Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        Try
            ' Row layout: rows 0-2 are editable in every column. Rows 3-5 are editable only in
            ' ChiPhiKhac and TongCuoc. Rows 6-7 are editable everywhere. Rows above 7 are data
            ' rows, ruled per column below. With no selection, a negative row or an exception, the
            ' cell counts as read-only.
            If RangeSelected Is Nothing Then Return True
            If RowIndex < 0 Then Return True
            If RowIndex <= 2 Then Return False
            If RowIndex <= 5 Then
                If ColumnIndex = ColIndex_ChiPhiKhac Then Return False
                If ColumnIndex = ColIndex_TongCuoc Then Return False
                Return True
            End If

            If RowIndex <= 7 Then Return False


            Select Case ColumnIndex
                Case ColIndex_KLDonVi, ColIndex_HSBacHang, ColIndex_NguonMua
                    ' Material columns are locked on rows without a material code.
                    Return (CStr(DataRow(RowIndex).Item("MSVT")) = "")
                Case ColIndex_HSPhuongTien
                    ' HSPhuongTien is editable only while its current value is numeric.
                    Return Not Checks.IsNumber(CStr(Me.DataRow(RowIndex).Item("HSPhuongTien")))

                Case ColIndex_PhuongTien, ColIndex_CuLy, ColIndex_DMNCBocDo, ColIndex_CuocNangHa, ColIndex_DMHaoHut, ColIndex_ChiPhiKhac
                    Return False
                Case Else
                    Return True
            End Select
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocOto.IsReadOnlyCell", "", Nothing)
            Return True
        End Try
    End Function

    Private Sub ResetSTT()
        If _Data Is Nothing Then Return

        ' Only VT rows still shown (Height>=0) are numbered, in RowIndex order, starting at 1. For
        ' example, VT rows at RowIndex 7, 9 and 12 with 9 hidden get STT 1 and 2. Rows of other
        ' groups that pass the filter keep their STT and do not use up a number.
        Dim drA As DataRow() = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
        If drA Is Nothing OrElse drA.Length = 0 Then Return

        Dim stt As Integer = 1
        For Each R As DataRow In drA
            With R
                If Converts.ToStr(.Item("Nhom"), "") = "VT" Then
                    .Item("STT") = stt
                    stt += 1
                End If
            End With
        Next
        drA = Nothing

        _Data.AcceptChanges()
    End Sub

    Private Sub VScrollBar1_ValueChanged(sender As Object, e As EventArgs) Handles VScrollBar1.ValueChanged
        ' Set while code moves the bar itself, so the caller draws once instead of this handler
        ' drawing too.
        If Lock_VScrollBar1_ValueChanged Then Return
        Try
            If Not MeLoadOK Then Return
            StartRow = SheetView.VScrollMap(VScrollBar1.Value)

            Dim GR As Graphics = Nothing
            Draw(GR)

        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Private Sub HScrollBar1_ValueChanged(sender As Object, e As EventArgs) Handles HScrollBar1.ValueChanged
        If Not MeLoadOK Then Return
        If Lock_HScrollBar1_ValueChanged Then Return
        Try
            StartColumn = SheetView.HScrollMap(HScrollBar1.Value)

            Dim GR As Graphics = Nothing
            Draw(GR)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.HScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

End Class
End Namespace
