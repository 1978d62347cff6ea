' The Quảng Bình sheet's own part of the shared grid (cCuocOtoSheet): its settings rows (label in TenVT, value in
' DVTinh), its three column-title rows, the cells a user may type in, and its rule: the price of a material at the
' site (GiaVLDenHT, the column CotTongCuoc "AL" that the material price sheet takes as the site price).
'   A material is its "VT" row and the rows under it. A row with a source (NguonMua), and the "VT" row, starts a
'   source; the rows after it without a source are further legs of that source's route.
'   Each leg: CuocCoBan = the rate table at the route's total distance (TongCuLy) for the leg's road class (at the
'   leg's own distance for a vehicle marked "*"); ThanhTienVC = HSDieuChinh x KLDonVi x HSBacHang x HSPhuongTien x
'   CuLy x CuocCoBan / (1 + VAT) + CPKhac.
'   Each source, on its first row: TongChiPhiVC = its legs' ThanhTienVC; handling on the way (TC_): TTBocXep =
'   DMBocXep x wage x KLDonVi, TTHaoHut = DMHaoHut x (GiaMua + TongChiPhiVC); GiaVLDenChanCT = GiaMua + TongChiPhiVC +
'   TC_TongCP. The further legs are "Block" (no handling of their own).
'   The material, on its "VT" row: GiaVLBQDenChanCT = sum of TyLeKL x GiaVLDenChanCT over its sources; at the site
'   (HT_): TTBocXep = DMBocXep x wage x KLDonVi, TTHaoHut = DMHaoHut x GiaVLBQDenChanCT, ThanhTien = (DM10mDau +
'   DM10mTiep x each further 10 m begun) x wage x KLDonVi for a carry of HT_CuLy metres; GiaVLDenHT =
'   GiaVLBQDenChanCT + HT_CongCP. Its other rows are "Block" at the site.
Imports MiraLio
Imports MiraLio.WelroVan

Namespace CuocOto
    Partial Public Class cCuocOto_QuangBinh

        ''' <summary>The sheet's page orientation when its Infos have none: landscape (its 38 columns).</summary>
        Private Const basePrinter As Boolean = True

        ''' <summary>The first data row: three title rows, three settings rows, three column-title rows.</summary>
        Private Const FirstDataRow As Integer = 9

        ''' <summary>True when the user typed the value of column ColumnIndex in this row (RowStyle lists such columns).</summary>
        Private Function CustomInput(ByVal RowStyle As Object, ByVal ColumnIndex As Integer) As Boolean
            ' The list and the index are both wrapped in commas, so only whole entries match. With
            ' RowStyle "3,12", column 12 matches but columns 1 and 2 do not. An empty or null
            ' RowStyle gives ",,", which matches no column.
            Return ("," & BrameNix.Converts.ToStr(RowStyle, "") & ",").Contains("," & ColumnIndex & ",")
        End Function

        ''' <summary>
        ''' RaiseEvent works only inside the class that declares the event. This override therefore
        ''' lets the shared grid code make the sheet raise its own RangeSelectionChanged event.
        ''' </summary>
        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub

        Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
            ' Changes made before the sheet has finished loading, before start-up has finished, or
            ' while there is no data neither touch the Infos nor redraw.
            If Not (MeLoadOK AndAlso AppMain.StartUpOK AndAlso Not _Data Is Nothing) Then Exit Sub
            Try
                ' The choice is stored in the Infos as "True" or "False" before the rows are shown
                ' or hidden, so it is kept even when no row changes.
                _Infos.Item("AnVTKoTinhCuoc", "", True) = CStr(chk_AnVTKoTinhCuoc.Checked)
                ' The scroll map is rebuilt and the sheet redrawn only when
                ' ShowHideVatTuKhongTinhCuoc returns True.
                If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                    RefreshScrollMap()
                    Draw(Nothing)
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
            End Try
        End Sub

#Region "Cells"
        Private Function IsPercentColumn(ByVal ColumnIndex As Integer) As Boolean
            ' These are the share of weight (TyLeKL) and the loss norms on the way and at the
            ' site. Their text goes through TyLe, and the editor shows them in the "40%" form.
            Return ColumnIndex = ColIndex_TyLeKL OrElse ColumnIndex = ColIndex_TC_DMHaoHut OrElse ColumnIndex = ColIndex_HT_DMHaoHut
        End Function

        Private Function IsTextColumn(ByVal ColumnIndex As Integer) As Boolean
            ' These columns are stored exactly as typed and drawn left-aligned. They are never
            ' tagged "Number" in the editor.
            Select Case ColumnIndex
                Case ColIndex_NguonMua, ColIndex_BacHang, ColIndex_PhuongTien, ColIndex_LoaiDuong, ColIndex_HT_HinhThuc
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>A share as a fraction: "40%" or 40 give 0.4, 0.4 stays 0.4 (as the VAT cell of the other sheets).</summary>
        Private Function TyLe(ByVal txt As String) As Double
            ' Zero, negative or unreadable text gives 0.
            Dim v As Double = BrameNix.Converts.ToDbl(txt, 0)
            If v <= 0 Then Return 0
            ' Text ending in "%" is returned just as BrameNix.Converts.ToDbl reads it, with no
            ' further scaling. A plain number below 1 is taken as a fraction already, so 0.4 stays
            ' 0.4.
            If txt.Trim.EndsWith("%") OrElse v < 1 Then Return v
            ' A plain number of 1 or more is a percent: 40 gives 0.4 and 1 gives 0.01. So a share
            ' below 1% has to be typed with "%".
            Return v / 100
        End Function

        Friend Overrides Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
            Try
                ' With no selection, or a row above the sheet, every cell is read-only. Any error
                ' below also returns read-only.
                If RangeSelected Is Nothing OrElse RowIndex < 0 Then Return True
                ' Rows 0 to 2 are the sheet titles, and any of their cells may be edited.
                If RowIndex <= 2 Then Return False
                ' Rows 3 to 5 are the settings (wage, VAT, rate adjustment). Only their value cell
                ' in DVTinh is editable, never the label.
                If RowIndex <= 5 Then Return ColumnIndex <> ColIndex_DVTinh
                ' Rows 6 to 8 are the column-title rows, and they stay editable.
                If RowIndex < FirstDataRow Then Return False
                Dim DR As DataRow = DataRow(RowIndex)
                If DR Is Nothing Then Return True
                Select Case ColumnIndex
                    ' The weight of a unit and the goods-class factor belong to the material, so
                    ' only its "VT" row takes them.
                    Case ColIndex_KLDonVi, ColIndex_HSBacHang
                        Return BrameNix.Converts.ToStr(DR.Item("Nhom"), "") <> "VT"
                    Case ColIndex_HSPhuongTien
                        ' The vehicle factor can be typed over only while the cell already holds a
                        ' number. A text value locks the cell.
                        Return Not Checks.IsNumber(BrameNix.Converts.ToStr(DR.Item("HSPhuongTien"), ""))
                    ' These are per-leg inputs, open on every data row.
                    Case ColIndex_NguonMua, ColIndex_GiaMua, ColIndex_TyLeKL, ColIndex_PhuongTien, ColIndex_CuLy, ColIndex_CPKhac
                        Return False
                    Case ColIndex_TC_DMBocXep, ColIndex_TC_DMHaoHut
                        ' Handling on the way belongs to a source's first row. TinhVatTu marks the
                        ' further legs "Block" in TongChiPhiVC, so these cells lock only after a
                        ' CalcAll.
                        Return BrameNix.Converts.ToStr(DR.Item("TongChiPhiVC"), "") = "Block"
                    Case ColIndex_HT_DMBocXep, ColIndex_HT_DMHaoHut, ColIndex_HT_CuLy, ColIndex_HT_DM10mDau, ColIndex_HT_DM10mTiep
                        ' Handling at the site belongs to the "VT" row. TinhVatTu marks every
                        ' other row of the material "Block" in GiaVLBQDenChanCT.
                        Return BrameNix.Converts.ToStr(DR.Item("GiaVLBQDenChanCT"), "") = "Block"
                    Case Else
                        ' All computed columns are read-only. HT_HinhThuc is among them too; its
                        ' value is chosen from the combo shown by DoRangeSelectionChanged instead.
                        Return True
                End Select
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.IsReadOnlyCell", "", Nothing)
                Return True
            End Try
        End Function

        Friend Overrides Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
            ' BeginEdit also uses this for the editor's TextAlign, so the editor lines up with the
            ' drawn text. Settings values are right-aligned as Draw_LU draws them.
            If RowIndex <= 2 Then Return HorizontalAlignment.Center
            If RowIndex <= 5 Then Return HorizontalAlignment.Right
            If RowIndex < FirstDataRow Then Return HorizontalAlignment.Center
            If IsTextColumn(ColumnIndex) Then Return HorizontalAlignment.Left
            Return HorizontalAlignment.Center
        End Function

        Friend Overrides Function GetCellValueFromText(ByVal txt As String, ByVal Range As WelroVan.Range) As Object
            ' The typed text is turned into the stored value by row region, in the same order as
            ' IsReadOnlyCell: titles, settings, column titles, then data.
            If Range Is Nothing OrElse Range.RowIndex < 0 Then Return Nothing
            If Range.RowIndex <= 2 Then Return txt
            If Range.RowIndex <= 5 Then
                If Range.ColumnIndex <> ColIndex_DVTinh Then Return txt
                ' Row 4 is VAT and is stored as a fraction: "10%" and 10 both end up as 0.1
                ' through TyLe. Rows 3 and 5 are stored as plain numbers.
                If Range.RowIndex = 4 Then Return TyLe(txt)
                Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
            End If
            If Range.RowIndex < FirstDataRow Then Return txt
            If IsTextColumn(Range.ColumnIndex) Then Return txt
            If IsPercentColumn(Range.ColumnIndex) Then Return TyLe(txt)
            ' As on the other sheets: a leading "=" is dropped and an expression is worked out.
            If txt.StartsWith("=") Then txt = txt.Substring(1)
            ' An empty entry, or a bare "=", stores 0 rather than a blank.
            If txt = "" Then Return 0
            If Not MiraLio.Checks.IsNumber(txt) Then
                ' Text that is not a number goes to mMath.TinhBieuThuc. Its result is read as a
                ' number, and "." is replaced by AppMain.Derchar so that FormatedNumberToDbl reads
                ' it with the app's decimal separator.
                txt = MiraLio.EtaMath.mMath.TinhBieuThuc(txt)
                txt = BrameNix.Converts.ToDbl(txt, 0).ToString.Replace(".", AppMain.Derchar)
            End If
            Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
        End Function

        Friend Overrides Function BeginEdit(Optional ByVal EmptyCellValue As Boolean = False) As Boolean
            Try
                ' The guards run cheapest first. Any of them returning False leaves no editor open
                ' and _IsEditing unchanged.
                If RangeSelected Is Nothing Then Return False
                If RangeSelected.RowIndex < 0 OrElse RangeSelected.ColumnIndex < 0 Then Return False
                If RangeSelected.Lock Then Return False
                Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
                If DR Is Nothing Then Return False
                If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

                ' This Range is scratch space, used only to unpack the format strings stored in
                ' title and column-title cells.
                Dim Range As New WelroVan.Range(-1, -1, 0, 0)
                Dim CellValue As String = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                With Me.txt_Focus
                    .BackColor = Color.White
                    .ForeColor = Color.Black
                    .Font = mFonts.BaseFonts_Base
                    .Text = ""
                    .Tag = ""
                    .TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                    ' Only numeric columns of data rows are tagged "Number". Settings values,
                    ' titles and percent cells are left untagged.
                    If RangeSelected.RowIndex >= FirstDataRow AndAlso Not IsTextColumn(RangeSelected.ColumnIndex) AndAlso Not IsPercentColumn(RangeSelected.ColumnIndex) Then .Tag = "Number"

                    ' When EmptyCellValue is True the editor starts blank, so the first key typed
                    ' replaces the value.
                    If Not EmptyCellValue Then
                        Select Case BrameNix.Converts.ToStr(DR.Item("Nhom"), "")
                            Case "TH"
                                ' A title row keeps its text and font packed in STT, whichever
                                ' column is selected. The editor shows that unpacked text in that
                                ' font.
                                Range.FromStr(1, 1, BrameNix.Converts.ToStr(DR.Item("STT"), ""))
                                .Text = Range.Value
                                .Font = Range.Font
                            Case "LU"
                                If RangeSelected.RowIndex = 4 Then
                                    ' VAT is shown as a percent: a stored 0.1 becomes "10%", while
                                    ' a stored "0%" (from ClearCell) is shown unchanged.
                                    If Not CellValue.EndsWith("%") Then CellValue = (100 * BrameNix.Converts.ToDbl(CellValue, 0)) & "%"
                                Else
                                    ' Wage and adjustment factor are shown as plain numbers with
                                    ' the app's decimal character, so GetCellValueFromText reads
                                    ' them back the same way.
                                    CellValue = CStr(BrameNix.Converts.ToDbl(CellValue, 0)).Replace(".", AppMain.Derchar)
                                End If
                                .Text = CellValue
                                .Font = mFonts.CellFont
                                .BackColor = AppMain.EnableCellColor
                            Case "CH"
                                ' A column title is stored as its caption, sp_iCell and a span.
                                ' Only the caption part is put in the editor.
                                Range.FromStr(1, 1, Split(CellValue, BrameNix.ConstDefinition.sp_iCell)(0))
                                .Text = Range.Value
                                .Font = mFonts.BaseFonts_11Bold
                                .BackColor = AppMain.ColumnTitleBackColor
                            Case Else
                                .BackColor = RangeSelected.BackColor
                                If IsPercentColumn(RangeSelected.ColumnIndex) Then
                                    ' A stored 0.4 is shown as "40%" and goes back through TyLe as
                                    ' 0.4. Text columns are shown as stored.
                                    If Not CellValue.EndsWith("%") Then CellValue = (100 * BrameNix.Converts.ToDbl(CellValue, 0)) & "%"
                                ElseIf Not IsTextColumn(RangeSelected.ColumnIndex) Then
                                    CellValue = CStr(BrameNix.Converts.ToDbl(CellValue, 0)).Replace(".", AppMain.Derchar)
                                End If
                                .Text = CellValue
                        End Select
                    End If

                    ' The editor sits one pixel inside the cell's border, so the drawn grid lines
                    ' stay visible.
                    .Left = RangeSelected.Left + 1
                    .Top = RangeSelected.Top + 1
                    .Width = RangeSelected.Width - 1
                    .Height = RangeSelected.Height - 1
                    If .Text <> "" Then
                        ' The caret goes to the end of the text so typing appends to it.
                        .SelectionStart = .Text.Length
                        .SelectionLength = 0
                    End If
                    ' EndEdit compares the editor's text with this value to tell whether anything
                    ' was changed.
                    BeginEditValue = .Text
                End With
                _IsEditing = True
                Return True
            Catch ex As Exception
                cERR.ShowError(ex, "cCuocOto_QuangBinh.BeginEdit")
                Return False
            End Try
        End Function

        Friend Overrides Function EndEdit() As Boolean
            If Not _IsEditing Then Return False
            Try
                ' The editor is moved just off the left edge, and the editing flag is cleared
                ' before any other step. A second call then returns False at once.
                txt_Focus.Left = -txt_Focus.Width - 3
                _IsEditing = False
                ' Unchanged text cancels the edit: no write, no recalculation and no undo entry.
                If BeginEditValue = txt_Focus.Text Then
                    CancelEdit()
                    Return False
                End If
                Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
                If DR Is Nothing Then Return False

                Dim TempValue As Object = GetCellValueFromText(txt_Focus.Text, RangeSelected)
                ' This snapshot of _Data before the write is the undo state. The matching
                ' after-state is stored at the end, once recalculation has filled every derived
                ' column.
                Dim u As New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)
                Dim Col As Integer = RangeSelected.ColumnIndex

                If RangeSelected.RowIndex <= 2 Then
                    ' The title keeps its format packed in STT; only its text changes.
                    Dim Range As New WelroVan.Range(-1, -1, 0, 0)
                    ' Only the title's text changes. Its format, unpacked from STT and packed
                    ' again with ToStrX, is kept.
                    Range.FromStr(1, 1, BrameNix.Converts.ToStr(DR.Item("STT"), ""))
                    Range.Value = TempValue
                    DR.Item("STT") = Range.ToStrX()
                ElseIf RangeSelected.RowIndex <= 5 Then
                    ' Only the DVTinh cell of rows 3 to 5 can reach here. Its value is also passed
                    ' to the property that TinhVatTu reads for every material.
                    Select Case RangeSelected.RowIndex
                        Case 3
                            LuongNCBocXep = BrameNix.Converts.ToDbl(TempValue, 0)
                        Case 4
                            ThueVAT = BrameNix.Converts.ToDbl(TempValue, 0)
                        Case 5
                            ' A factor of zero or less would zero or reverse every leg's freight,
                            ' so it is replaced by 1 after the warning.
                            If BrameNix.Converts.ToDbl(TempValue, 0) <= 0 Then
                                MsgBox("Hệ số điều chỉnh giá cước phải lớn hơn 0", MsgBoxStyle.Exclamation, "Chú ý")
                                TempValue = 1
                            End If
                            HSDieuChinhGiaCuoc = BrameNix.Converts.ToDbl(TempValue, 1)
                    End Select
                    DR.Item(Col) = TempValue
                Else
                    ' On a "VT" row the unit weight is also written as the material's TyTrong in
                    ' DGCollect, which is saved at once. If GetVatTuFromAll finds no material with
                    ' this code, a cVatTu is first registered in AppMain.TDVT.
                    If BrameNix.Converts.ToStr(DR.Item("Nhom"), "") = "VT" AndAlso Col = ColIndex_KLDonVi Then
                        ' As on the other sheets: the weight of a unit is kept as the material's density.
                        Dim MSVT As String = BrameNix.Converts.ToStr(DR.Item("MSVT"), "")
                        If DGCollection.DGCollect.GetVatTuFromAll(MSVT) Is Nothing Then
                            AppMain.TDVT.VatTu(MSVT) = New ElriNia.cVatTu("", MSVT, "", DR.Item("TenVT"), DR.Item("DVTinh"), "VL", "0", "", "", "", "")
                        End If
                        DGCollection.DGCollect.VTInfos(MSVT, "TyTrong") = TempValue
                        DGCollection.DGCollect.Changed = True
                        DGCollection.DGCollect.Save("", True)
                    End If
                    ' A typed purchase price is kept when the sheet is filled again (FillDataRow_CuocLines).
                    If Col = ColIndex_GiaMua AndAlso RangeSelected.RowIndex >= FirstDataRow AndAlso Not CustomInput(DR.Item("RowStyle"), Col) Then
                        ' The column index is appended once: an empty RowStyle becomes just the
                        ' index, and "5" becomes "5," followed by the index. The CustomInput check
                        ' above keeps it from being added twice.
                        Dim Style As String = BrameNix.Converts.ToStr(DR.Item("RowStyle"), "")
                        DR.Item("RowStyle") = IIf(Style = "", "", Style & ",") & Col
                    End If
                    DR.Item(Col) = TempValue
                End If

                ' The order matters: recalculate, accept changes, redraw, then store the undo
                ' pair, so that the redo snapshot holds the recalculated values.
                Me.CalcAll()
                _Data.AcceptChanges()
                Me.Draw(Nothing)
                _UnRedo.Store(u, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.EndEdit", "", Nothing)
                Return False
            Finally
                ' This runs on every exit from the Try, including the unchanged-text and
                ' missing-row returns. So the document is marked changed and the editor text is
                ' cleared each time.
                AppMain.DA.Changed = True
                Me.txt_Focus.Text = ""
            End Try
        End Function

        Friend Overrides Sub ClearCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
            Dim DR As DataRow = DataRow(RowIndex)
            ' Settings rows never reach the base clear. Their label cells are left as they are,
            ' and the value cell is reset to "0", or "0%" for VAT. Draw_LU then fills that cell
            ' with the error brush.
            If DR IsNot Nothing AndAlso BrameNix.Converts.ToStr(DR.Item("Nhom"), "") = "LU" Then
                If ColumnIndex = ColIndex_DVTinh Then DR.Item(ColumnIndex) = IIf(RowIndex = 4, "0%", "0")
                Exit Sub
            End If
            MyBase.ClearCell(RowIndex, ColumnIndex)
        End Sub

        ''' <summary>The carrying mode at the site (HT_HinhThuc) is chosen from its list like the other choice columns.</summary>
        Friend Overrides Sub DoRangeSelectionChanged()
            ' The HT_HinhThuc column of data rows is handled here in full, and the base handling
            ' is skipped for it.
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.ColumnIndex = ColIndex_HT_HinhThuc AndAlso RangeSelected.RowIndex >= FirstDataRow Then
                ' The selection event is raised before the combo is shown, so listeners see every
                ' selection in this column, including on locked rows.
                RaiseRangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Me.DataRow(RangeSelected.RowIndex), RangeSelected)
                Dim drFocus As DataRow = Me.DataRow(RangeSelected.RowIndex)
                ' The combo appears only on a material's "VT" row, the only row not marked "Block"
                ' at the site after CalcAll.
                Dim Show As Boolean = drFocus IsNot Nothing AndAlso BrameNix.Converts.ToStr(drFocus.Item("GiaVLBQDenChanCT"), "") <> "Block"
                If Show Then
                    ' The lock stops cb_Focus_SelectedIndexChanged from writing the row while the
                    ' list and text are being filled in.
                    Me.Lock_cb_Focus_SelectedIndexChanged = True
                    With Me.cb_Focus
                        .Items.Clear()
                        .Items.AddRange(HT_HinhThucsArr)
                        .Text = BrameNix.Converts.ToStr(drFocus.Item(ColIndex_HT_HinhThuc), "")
                        .Location = RangeSelected.Location
                        .Size = RangeSelected.Size
                    End With
                    Me.Lock_cb_Focus_SelectedIndexChanged = False
                End If
                ' On "Block" rows, and rows with no data, any combo left from an earlier cell is
                ' hidden.
                If cb_Focus IsNot Nothing Then cb_Focus.Visible = Show
                Exit Sub
            End If
            ' Every other column, and every row above the data, goes through the shared grid's
            ' handling.
            MyBase.DoRangeSelectionChanged()
            ' The column-title rows run to row 8 here, one more than on the other sheets.
            If RangeSelected.RowIndex < FirstDataRow AndAlso cb_Focus IsNot Nothing Then cb_Focus.Visible = False
        End Sub

        Friend Overrides Sub cb_Focus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' A change in HT_HinhThuc is taken only when it is made by the user, while the combo
            ' is visible, on a data row.
            If RangeSelected IsNot Nothing AndAlso RangeSelected.ColumnIndex = ColIndex_HT_HinhThuc Then
                If Lock_cb_Focus_SelectedIndexChanged OrElse Not cb_Focus.Visible OrElse RangeSelected.RowIndex < FirstDataRow Then Exit Sub
                Dim R As DataRow = Me.DataRow(RangeSelected.RowIndex)
                If R Is Nothing Then Exit Sub
                ' The chosen mode is written straight into the row, and then the sheet is
                ' recalculated and redrawn.
                R(ColIndex_HT_HinhThuc) = cb_Focus.Text
                CalcAll()
                Me.Draw(Nothing)
                Exit Sub
            End If
            ' Other combo columns go through the shared grid's handling.
            MyBase.cb_Focus_SelectedIndexChanged(sender, e)
        End Sub
#End Region

#Region "Drawing the settings and column-title rows"
        Friend Overrides Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
            ' Once the view has scrolled past row 5, no settings row shows, so nothing is drawn
            ' and T is left unchanged.
            If StartRow > 5 Then Exit Sub
            Dim h As Integer, RIX As Integer, X1 As Integer, W As Integer
            Dim txt As String
            ' Only settings rows at or below the first visible row are drawn, in RowIndex order.
            For Each HD As DataRow In _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='LU')", "RowIndex")
                RIX = BrameNix.Converts.ToInt(HD("RowIndex"))
                h = BrameNix.Converts.ToInt(HD("Height"))
                ' A negative Height hides the row. Any other stored height is replaced by
                ' DefaultRowHeight.
                If h < 0 Then Continue For
                h = DefaultRowHeight
                ' The label is written right-aligned against the value cell.
                txt = BrameNix.Converts.ToStr(HD("TenVT"), "")
                ' The label's right edge meets the value cell's left edge. Its width is the
                ' measured text plus 8 pixels of padding.
                X1 = SheetView.ColLeft(ColIndex_DVTinh)
                If txt <> "" Then
                    W = CInt(gr.MeasureString(txt, mFonts.CellFont, New SizeF(500, 30)).Width) + 8
                    gr.DrawString(txt, mFonts.CellFont, Brushes.Black, New Rectangle(X1 - W + 3, T + 1, W - 3, h - 2), mStringFormats.StrFormatMiddleRight)
                End If
                W = Me.ColWidths(ColIndex_DVTinh)
                txt = BrameNix.Converts.ToStr(HD("DVTinh"), "")
                ' A value of zero or less is filled with ErrorCellBrush. An empty or unreadable
                ' value counts as zero, and so does a 0% VAT.
                gr.FillRectangle(IIf(BrameNix.Converts.ToDbl(txt, 0) <= 0, ErrorCellBrush, EnableCellBrush), New Rectangle(X1 + 1, T + 1, W - 1, h - 3))
                gr.DrawRectangle(Pens.Black, New Rectangle(X1, T, W, h - 3))
                If RIX = 4 Then
                    ' VAT is shown as a percent, as in BeginEdit: 0.1 is drawn as "10%".
                    If Not txt.EndsWith("%") Then txt = CStr(100 * BrameNix.Converts.ToDbl(txt, 0)) & "%"
                Else
                    txt = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(txt, 0), 255)
                End If
                gr.DrawString(txt, mFonts.CellFont, Brushes.Black, New Rectangle(X1, T + 1, W, h - 1), mStringFormats.StrFormatMiddleRight)

                ' The row's header rectangle is registered with SheetView and the header cell
                ' drawn. T is ByRef, so the caller continues below this row.
                SheetView.RowAdd(RIX, New Rectangle(0, T, RowHeaderWidth, h))
                SheetView.ReDrawRowHeaderCell(gr, RIX, T, RowHeaderWidth, h)
                T += h
                gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            Next
        End Sub

        ''' <summary>
        ''' The three column-title rows. A caption followed by sp_iCell and n spans n columns, whose other cells hold
        ''' "Hide"; a "Hide" cell that no span of its own row covers belongs to the caption above it, which reaches
        ''' down over it.
        ''' </summary>
        Friend Overrides Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
            ' Once the view has scrolled past row 8, no column-title row shows, and T is left
            ' unchanged.
            If StartRow >= FirstDataRow Then Exit Sub
            Dim Rs() As DataRow = _Data.Select("(Nhom='CH')", "RowIndex")
            If Rs Is Nothing OrElse Rs.Length = 0 Then Exit Sub
            Dim N As Integer = Rs.Length, Last As Integer = ColIndex_GiaVLDenHT
            ' The tables run over the title rows (k) and the columns 0 to GiaVLDenHT, the sheet's
            ' last column.
            Dim Span(N - 1, Last) As Integer
            Dim Covered(N - 1, Last) As Boolean
            Dim Cap(N - 1, Last) As String
            Dim H(N - 1) As Integer
            Dim k As Integer, C As Integer, I As Integer, W As Integer

            For k = 0 To N - 1
                For C = 0 To Last
                    ' "caption" + sp_iCell + "3" gives the caption and a span of 3. A cell with no
                    ' separator spans 1, and a span below 1 is raised to 1.
                    Dim s() As String = Split(BrameNix.Converts.ToStr(Rs(k)(C), ""), BrameNix.ConstDefinition.sp_iCell)
                    Cap(k, C) = s(0)
                    Span(k, C) = If(s.Length > 1, Math.Max(1, BrameNix.Converts.ToInt(s(s.Length - 1))), 1)
                Next
                ' Covered marks the cells inside a span of the same row. A "Hide" there belongs to
                ' that span, not to the caption above.
                For C = 0 To Last
                    If Cap(k, C) <> "Hide" Then
                        For I = 1 To Span(k, C) - 1
                            If C + I <= Last Then Covered(k, C + I) = True
                        Next
                    End If
                Next
            Next

            ' A row's height fits the tallest caption that stays in that row.
            For k = 0 To N - 1
                H(k) = DefaultRowHeight
                For C = 0 To Last
                    If Cap(k, C) = "" OrElse Cap(k, C) = "Hide" Then Continue For
                    ' A caption that reaches down into the row below is not measured. It gets the
                    ' height of both rows.
                    If k < N - 1 AndAlso Cap(k + 1, C) = "Hide" AndAlso Not Covered(k + 1, C) Then Continue For
                    W = 0
                    For I = 0 To Span(k, C) - 1
                        ' The measuring width is the sum of the spanned columns, clipped at the
                        ' last column. Widths of 8 pixels or less are not measured.
                        If C + I <= Last Then W += Me.ColWidths(C + I)
                    Next
                    If W > 8 Then H(k) = Math.Max(H(k), CInt(gr.MeasureString(Cap(k, C), mFonts.TieuDeCotFont, New SizeF(W, 500)).Height))
                Next
            Next

            Dim Left(Last + 1) As Integer
            ' Left(C) is the x of column C. Scrolled-off columns shift it left of the row header,
            ' and Left(Last + 1) is the right edge of the last column.
            Left(0) = Me.RowHeaderWidth
            For C = 0 To StartColumn - 1
                Left(0) -= Me.ColWidths(C)
            Next
            For C = 1 To Last + 1
                Left(C) = Left(C - 1) + Me.ColWidths(C - 1)
            Next

            Dim Top As Integer = T
            For k = 0 To N - 1
                ' Title rows above StartRow are skipped for drawing, but their spans were still
                ' worked out above.
                If BrameNix.Converts.ToInt(Rs(k)("RowIndex")) >= StartRow Then
                    For C = StartColumn To Last
                        If Cap(k, C) = "Hide" OrElse Me.ColWidths(C) <= 1 Then Continue For
                        ' The width runs from the caption's column to the end of its span, clipped
                        ' at the sheet's right edge.
                        W = Left(Math.Min(C + Span(k, C), Last + 1)) - Left(C)
                        Dim hh As Integer = H(k)
                        ' The caption grows down over each following row whose cell is an
                        ' uncovered "Hide", and stops at the first that is not. If rows 7 and 8
                        ' are "Hide" under a caption in row 6, it is drawn H(6) + H(7) + H(8)
                        ' high.
                        For I = k + 1 To N - 1
                            If Cap(I, C) = "Hide" AndAlso Not Covered(I, C) Then hh += H(I) Else Exit For
                        Next
                        Dim R As New Rectangle(Left(C), Top, W, hh)
                        gr.FillRectangle(Me.ColumnTitleBGBrush, New Rectangle(R.X + 1, R.Y + 1, R.Width - 1, R.Height - 1))
                        gr.DrawString(Cap(k, C), mFonts.TieuDeCotFont, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                        gr.DrawRectangle(Pens.Black, R)
                    Next
                    ' The row header takes the row's own height, even where a caption reaches
                    ' further down.
                    SheetView.RowAdd(BrameNix.Converts.ToInt(Rs(k)("RowIndex")), New Rectangle(0, Top, RowHeaderWidth, H(k)))
                    SheetView.ReDrawRowHeaderCell(gr, BrameNix.Converts.ToInt(Rs(k)("RowIndex")), Top, RowHeaderWidth, H(k))
                    Top += H(k)
                End If
            Next
            ' T is passed back to the caller below the last title row drawn.
            T = Top
        End Sub
#End Region

#Region "The rule"
        Friend Overrides Function CalcAll() As Boolean
            Try
                If _Data Is Nothing Then Return False
                ' The data rows are everything but titles, settings and column titles, in RowIndex
                ' order. If there are none, CalcAll returns False.
                Dim Rows() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If Rows Is Nothing OrElse Rows.Length = 0 Then Return False
                ' RowMaps is rebuilt on each run, so it holds only the materials present now.
                RowMaps = New Hashtable
                Dim i As Integer = 0, j As Integer
                ' Each material runs from a "VT" row up to the next one. Rows VT, leg, leg, VT
                ' give TinhVatTu(0, 2) and then TinhVatTu(3, 3). A first group that starts without
                ' a "VT" row is still priced.
                While i < Rows.Length
                    j = i + 1
                    While j < Rows.Length AndAlso BrameNix.Converts.ToStr(Rows(j)("Nhom"), "") <> "VT"
                        j += 1
                    End While
                    TinhVatTu(Rows, i, j - 1)
                    i = j
                End While
                Dim vGridData As StringHash = AppMain.CurentHM.GridData_CuocOto(True)
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.CalcAll")
                Return False
            Finally
                If Not AppMain.CurentHM Is Nothing Then
                    With AppMain.CurentHM
                        ' This runs even when the calculation fails. The current work item's
                        ' VL_CuocOto then takes GiaVLDenHT of each "VT" row as that material's
                        ' price.
                        .SetGiaCollections(.VL_CuocOto, Me._Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "GiaVLDenHT")
                    End With
                End If
            End Try
        End Function

        ''' <summary>One material: rows First (its "VT" row) to Last.</summary>
        Private Sub TinhVatTu(ByVal Rows() As DataRow, ByVal First As Integer, ByVal Last As Integer)
            Dim VT As DataRow = Rows(First)
            ' Unit weight, goods class and factor are read from the group's first row and used for
            ' every leg.
            Dim DonVi As Double = BrameNix.Converts.ToDbl(VT("KLDonVi"), 0)
            Dim HSBacHang As Double = BrameNix.Converts.ToDbl(VT("HSBacHang"), 0)
            Dim BacHang As String = BrameNix.Converts.ToStr(VT("BacHang"), "")
            ' As on the other sheets, a factor of 1 with a class other than 1 takes the class's factor from the table.
            If HSBacHang = 1 AndAlso Not BacHang.EndsWith(" 1") AndAlso BacHangs.ContainsKey(BacHang) Then
                ' The factor from the table is written back, so the cell shows the factor that was
                ' actually used.
                HSBacHang = BrameNix.Converts.ToDbl(BacHangs(BacHang), 1)
                VT("HSBacHang") = HSBacHang
            End If
            If BrameNix.Converts.ToStr(VT("Nhom"), "") = "VT" Then
                ' The code is trimmed and upper-cased, the name and unit trimmed and lower-cased,
                ' all joined by sp_iDataRow. With duplicate keys, the first material's RowIndex is
                ' kept.
                Dim Key As String = BrameNix.Converts.ToStr(VT("MSVT"), "").Trim.ToUpper & BrameNix.ConstDefinition.sp_iDataRow & _
                                    BrameNix.Converts.ToStr(VT("TenVT"), "").Trim.ToLower & BrameNix.ConstDefinition.sp_iDataRow & _
                                    BrameNix.Converts.ToStr(VT("DVTinh"), "").Trim.ToLower
                If Not RowMaps.ContainsKey(Key) Then RowMaps.Add(Key, CInt(VT("RowIndex")))
            End If
            ' The settings are read once per material, so they apply to every leg alike.
            Dim Luong As Double = LuongNCBocXep, VAT As Double = ThueVAT, HSDC As Double = HSDieuChinhGiaCuoc
            Dim GiaBQ As Double = 0
            Dim s As Integer = First, e As Integer, k As Integer

            ' Each source runs from row s up to the next row with a NguonMua. Row s starts a
            ' source even when it has none, as the "VT" row may. With rows VT, leg, source Y, leg,
            ' the sources are [0, 1] and [2, 3].
            While s <= Last
                e = s + 1
                While e <= Last AndAlso BrameNix.Converts.ToStr(Rows(e)("NguonMua"), "") = ""
                    e += 1
                End While
                ' The source's legs s .. e - 1.
                Dim TongCuLy As Double = 0
                ' The total route distance is written to every leg of the source.
                For k = s To e - 1
                    TongCuLy += BrameNix.Converts.ToDbl(Rows(k)("CuLy"), 0)
                Next
                Dim TongCPVC As Double = 0
                For k = s To e - 1
                    Dim R As DataRow = Rows(k)
                    Dim CuLy As Double = BrameNix.Converts.ToDbl(R("CuLy"), 0)
                    Dim LoaiDuong As String = BrameNix.Converts.ToStr(R("LoaiDuong"), "")
                    Dim PhuongTien As String = BrameNix.Converts.ToStr(R("PhuongTien"), "")
                    Dim CuocCoBan As Double = 0
                    R("TongCuLy") = TongCuLy
                    ' With a total distance of 0, CuocCoBan stays 0, and a leg's ThanhTienVC is
                    ' just its CPKhac.
                    If TongCuLy > 0 Then
                        CuocCoBan = nsCuoc(LoaiDuong, TongCuLy)
                        If PhuongTien <> "" AndAlso PhuongTiens.ContainsKey(PhuongTien) AndAlso BrameNix.Converts.ToStr(PhuongTiens(PhuongTien), "").Contains("*") Then
                            ' A vehicle whose entry in PhuongTiens contains "*" is priced at its
                            ' own leg's distance rather than the route's.
                            CuocCoBan = nsCuoc(LoaiDuong, CuLy)
                        End If
                    End If
                    R("CuocCoBan") = CuocCoBan
                    ' With HSDC 1, DonVi 1.5, HSBacHang 1.1, HSPhuongTien 1, CuLy 20, CuocCoBan
                    ' 2000 and VAT 0.1, the freight is 66000 / 1.1 = 60000. With CPKhac 5000
                    ' added, ThanhTienVC is 65000.
                    Dim ThanhTienVC As Double = HSDC * DonVi * HSBacHang * BrameNix.Converts.ToDbl(R("HSPhuongTien"), 0) * CuLy * CuocCoBan / (1 + VAT) _
                                                + BrameNix.Converts.ToDbl(R("CPKhac"), 0)
                    R("ThanhTienVC") = ThanhTienVC
                    TongCPVC += ThanhTienVC
                Next

                Dim F As DataRow = Rows(s)
                Dim GiaMua As Double = BrameNix.Converts.ToDbl(F("GiaMua"), 0)
                ' With TC_DMBocXep 0.2, wage 50000 and DonVi 1.5, loading costs 15000. With
                ' TC_DMHaoHut 0.01 on 100000 + 65000, the loss is 1650, so GiaVLDenChanCT is
                ' 181650.
                Dim TTBocXep As Double = BrameNix.Converts.ToDbl(F("TC_DMBocXep"), 0) * Luong * DonVi
                Dim TTHaoHut As Double = BrameNix.Converts.ToDbl(F("TC_DMHaoHut"), 0) * (GiaMua + TongCPVC)
                Dim GiaDenChanCT As Double = GiaMua + TongCPVC + TTBocXep + TTHaoHut
                F("TongChiPhiVC") = TongCPVC
                F("TC_TTBocXep") = TTBocXep
                F("TC_TTHaoHut") = TTHaoHut
                F("TC_TongCP") = TTBocXep + TTHaoHut
                F("GiaVLDenChanCT") = GiaDenChanCT
                ' Each source adds its price times its share, and shares are used as entered.
                ' Shares of 0.6 and 0.4 give a weighted mean, but a total of 0.5 gives half of
                ' one.
                GiaBQ += BrameNix.Converts.ToDbl(F("TyLeKL"), 0) * GiaDenChanCT
                For k = s + 1 To e - 1
                    ' IsReadOnlyCell reads this "Block" to lock handling on the way for further
                    ' legs.
                    Rows(k)("TongChiPhiVC") = "Block"
                    Rows(k)("TC_TTBocXep") = ""
                    Rows(k)("TC_TTHaoHut") = ""
                    Rows(k)("TC_TongCP") = ""
                    Rows(k)("GiaVLDenChanCT") = ""
                Next
                s = e
            End While

            ' At the site.
            Dim HT_TTBocXep As Double = BrameNix.Converts.ToDbl(VT("HT_DMBocXep"), 0) * Luong * DonVi
            ' Loss at the site is taken on the weighted price at the foot of the site, not on any
            ' one source.
            Dim HT_TTHaoHut As Double = BrameNix.Converts.ToDbl(VT("HT_DMHaoHut"), 0) * GiaBQ
            Dim HT_CuLy As Double = BrameNix.Converts.ToDbl(VT("HT_CuLy"), 0)
            Dim HT_ThanhTien As Double = 0
            ' The first 10 m are carried at DM10mDau, and each further 10 m begun adds DM10mTiep.
            ' So 35 m gives DM10mDau + 3 × DM10mTiep, 10 m or less gives DM10mDau alone, and 0 m
            ' gives no carry cost.
            If HT_CuLy > 0 Then
                HT_ThanhTien = (BrameNix.Converts.ToDbl(VT("HT_DM10mDau"), 0) + _
                                BrameNix.Converts.ToDbl(VT("HT_DM10mTiep"), 0) * Math.Max(0, Math.Ceiling((HT_CuLy - 10) / 10))) * Luong * DonVi
            End If
            VT("GiaVLBQDenChanCT") = GiaBQ
            VT("HT_TTBocXep") = HT_TTBocXep
            VT("HT_TTHaoHut") = HT_TTHaoHut
            VT("HT_ThanhTien") = HT_ThanhTien
            VT("HT_CongCP") = HT_TTBocXep + HT_TTHaoHut + HT_ThanhTien
            ' GiaVLDenHT is the column that CalcAll hands on as the material's price at the site.
            VT("GiaVLDenHT") = GiaBQ + HT_TTBocXep + HT_TTHaoHut + HT_ThanhTien
            For k = First + 1 To Last
                ' IsReadOnlyCell and DoRangeSelectionChanged read this "Block" to lock every site
                ' input and the HT_HinhThuc combo on rows other than "VT".
                Rows(k)("GiaVLBQDenChanCT") = "Block"
                Rows(k)("HT_TTBocXep") = ""
                Rows(k)("HT_TTHaoHut") = ""
                Rows(k)("HT_ThanhTien") = ""
                Rows(k)("HT_CongCP") = ""
                Rows(k)("GiaVLDenHT") = ""
            Next
        End Sub
#End Region

    End Class
End Namespace
