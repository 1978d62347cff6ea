' Provides the context-menu actions of the GridTLQT control over TLData: running
' ResetHeSoDieuChinh, cutting and copying cells, switching the DVTinh of rows to another unit in
' the same group, and setting up the filter entries from the selected cell or edited text. The
' reset and cut actions wrap their change the same way: clone TLData.Data first, retry the clone
' after clearing the undo history if mDataTable reports OutOfMemory, apply the change, then pass
' the before item and an after clone to _UnRedo.Store. Copy writes the selection to the clipboard
' as tab- and line-separated text, and Cut reuses it before clearing the selection. Two helpers
' parse numbers whose separators may be mixed and shift row references inside a pasted formula.
Imports BrameNix
Imports MiraLio.WelroVan
Imports MiraLio
Imports MiraLio.EtaDataTable
Imports FenveVia.Compression
Imports Eta.WelroVan

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Only an OK result from frmResetHeSo changes anything; its three check boxes are passed
    ''' straight to ResetHeSoDieuChinh, and the before and after clones become one undo step.
    ''' </summary>
    Private Sub mnu_ResetHeSo_Click(sender As Object, e As System.EventArgs) Handles mnu_ResetHeSo.Click
        Dim f As New frmResetHeSo
        If f.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            With TLData
                Dim Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                Item = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", _
                    "", mDataTable.Clone(.Data, "GridTLQT"))

                ' If cloning set OutOfMemory, the whole undo history is cleared to free space and
                ' the snapshot is taken again, so the stored item always comes from a retried
                ' clone.
                If mDataTable.OutOfMemory Then
                    _UnRedo.Clear(True, True)
                    Item = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", _
                    "", mDataTable.Clone(.Data, "GridTLQT"))
                End If

                .ResetHeSoDieuChinh(f.chk_HSVL.Checked, f.chk_HSNC.Checked, f.chk_HSM.Checked)
                ' The recalculation must come before DanhDauSaiLechDG and before the after clone,
                ' so the marks and the redo state both see the reset values.
                .CalcSheet(-1)

                DanhDauSaiLechDG(False, 0)

                _UnRedo.Store(Item, mDataTable.Clone(.Data, "GridTLQT"))
            End With

            Me.Draw()
        End If
    End Sub
    Private Sub mnu_Cut_Click(sender As Object, e As System.EventArgs) Handles mnu_Cut.Click
        Cut()
        ' The flag on AppMain.MyGD is reset only after Cut has run.
        AppMain.MyGD.VL_CuocOto588_HasLoaded = False
    End Sub
    Private Sub mnu_DoiDonVi_DropDownOpening(sender As Object, e As System.EventArgs) Handles mnu_DoiDonVi.DropDownOpening
        Try
            mnu_DoiDonVi.DropDownItems.Clear()
            ' The current unit comes from the menu Tag with spaces removed and lower-cased, so a
            ' Tag of " M 2" is looked up as "m2".
            Dim strDonVi As String = ToStr(mnu_DoiDonVi.Tag, "").Trim.Replace(" ", "").ToLower
            If strDonVi = "" Then Return


            ' Each group is wrapped in commas so a lookup of ",m," matches only the first group
            ' and never ",m2," or ",10m,"; the first group that contains the unit wins.
            Dim strDVTinhs() As String = {",m,10m,100m,1000m,", ",m2,10m2,100m2,1000m2,", ",m3,10m3,100m3,1000m3,", ",kg,10kg,100kg,tấn,", ",viên,10viên,100viên,1000viên,", ",v,10v,100v,1000v,"}
            Dim strDVTinh As String = ""
            For i As Integer = 0 To strDVTinhs.Length - 1
                If strDVTinhs(i).Contains("," & strDonVi & ",") Then
                    strDVTinh = strDVTinhs(i)
                    Exit For
                End If
            Next

            If strDVTinh <> "" Then
                Dim strs() As String = Split(strDVTinh, ",")

                'bo phan tu dau va cuoi
                If strs.Length > 2 Then
                    ' Split leaves an empty first and last element because of the wrapping commas,
                    ' so the loop runs from 1 to Length - 2; for "m2" it offers 10m2, 100m2 and
                    ' 1000m2, skipping the current unit.
                    For i As Integer = 1 To strs.Length - 2
                        If strs(i).Trim.ToLower.Replace(" ", "") <> strDonVi Then
                            mnu_DoiDonVi.DropDownItems.Add("Đổi sang '" & strs(i).Trim & "'").Tag = strs(i).Trim()
                        End If
                    Next
                End If
            End If

            ' The separator is added only when conversion entries exist; the "all" entry is always
            ' added, carries a Name but no Tag.
            If mnu_DoiDonVi.DropDownItems.Count > 0 Then mnu_DoiDonVi.DropDownItems.Add(New ToolStripSeparator)

            mnu_DoiDonVi.DropDownItems.Add("Đổi đơn vị cho toàn bộ các công tác").Name = "mnu_DoiDonViAll"
        Catch ex As Exception
            mEEr.Report(ex, "mnu_DoiDonVi_DropDownOpening")
        End Try
    End Sub

    ''' <summary>
    ''' Converts every work row in the selected block whose DVTinh matches the menu's current unit
    ''' to the unit stored in the clicked item's Tag, then recalculates and redraws.
    ''' </summary>
    Private Sub mnu_DoiDonVi_DropDownItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_DoiDonVi.DropDownItemClicked
        Try
            CMS_Grid.Close()

            ' The separator is also a dropdown item and raises this event, so it is filtered out
            ' by type name.
            If e.ClickedItem.GetType.ToString.Contains("ToolStripSeparator") Then Return

            Dim Name As String = e.ClickedItem.Name


            ' The block starts at the row GetPrevCV returns for the top of the selection and ends
            ' at BottomRowIndex; if GetPrevCV returns Nothing, nothing is changed.
            Dim Row As DataRow = TLData.GetPrevCV(RangeSelected.RowIndex)
            If Not Row Is Nothing Then
                Dim Rows() As DataRow
                ' Rows with an empty MSCV or one of the marker values '#', 'Ñ' or '@' are
                ' excluded, and the result is ordered by RowIndex so conversions run top to
                ' bottom.
                Rows = TLData.Data.Select("(MSCV<>'')AND(MSCV<>'#')AND(MSCV<>'Ñ')AND(MSCV<>'@')AND(RowIndex>=" & Row("RowIndex") & ")AND(RowIndex<=" & RangeSelected.BottomRowIndex & ")", "RowIndex")
                If Rows Is Nothing Then Exit Sub
                If Rows.Length = 0 Then Exit Sub

                Dim DVOld As String = ToStr(mnu_DoiDonVi.Tag, "").Trim
                Dim DVNew As String = ToStr(e.ClickedItem.Tag, "").Trim

                Dim DVTinh As String = ""
                For I As Integer = 0 To Rows.Length - 1
                    DVTinh = GetCellValue(Rows(I), "DVTinh", "", False)
                    If DVTinh <> "" Then
                        ' The match ignores spaces and case on both sides; rows with an empty or
                        ' different unit are left untouched.
                        If DVTinh.Replace(" ", "").ToLower = DVOld.Trim.Replace(" ", "").ToLower Then
                            TLData.DoiDonViTinh(Rows(I), DVNew, True, True, True, True, -1)
                        End If
                    End If
                Next

                ' Formulas and the sheet are recalculated once after the whole loop rather than
                ' per row.
                TLData.TinhLaiCongThucDGKL("", False)
                TLData.CalcSheet(-1)
                DanhDauSaiLechDG(False, 0)

                Me.Draw()

                Rows = Nothing
            End If
        Catch ex As Exception
            mEEr.Report(ex, "mnu_DoiDonVi_DropDownItemClicked")
        End Try
    End Sub


#Region "CMS_Ctrl_Grid"
    ''' <summary>
    ''' Each text condition is shown or hidden together with its negated twin, and its caption is
    ''' rebuilt from Value only when visible.
    ''' </summary>
    Private Sub VisibleFilterItems(ByVal IsNumberFilter As Boolean, ByVal Value As String, _
                                    ByVal EqualsVisible As Boolean, _
                                    ByVal BeginWithVisible As Boolean, _
                                    ByVal ContainsVisible As Boolean, _
                                    ByVal EndWithVisible As Boolean, _
                                    ByVal NUMEqualsVisible As Boolean, _
                                    ByVal NUMLessThanVisible As Boolean, _
                                    ByVal NUMGreaterThanVisible As Boolean)

        CMS_Ctrl_Grid.Items("rmnu_FilterEquals").Visible = EqualsVisible
        CMS_Ctrl_Grid.Items("rmnu_FilterNotEquals").Visible = EqualsVisible
        If EqualsVisible Then
            ' Text captions quote Value while the numeric captions below show it bare.
            CMS_Ctrl_Grid.Items("rmnu_FilterEquals").Text = "Bằng """ & Value & """"
            CMS_Ctrl_Grid.Items("rmnu_FilterNotEquals").Text = "Khác """ & Value & """"
        End If


        CMS_Ctrl_Grid.Items("rmnu_FilterBeginWith").Visible = BeginWithVisible
        CMS_Ctrl_Grid.Items("rmnu_FilterNotBeginWith").Visible = BeginWithVisible
        If BeginWithVisible Then
            CMS_Ctrl_Grid.Items("rmnu_FilterBeginWith").Text = "Bắt đầu với """ & Value & """"
            CMS_Ctrl_Grid.Items("rmnu_FilterNotBeginWith").Text = "Không bắt đầu với """ & Value & """"
        End If

        CMS_Ctrl_Grid.Items("rmnu_FilterContains").Visible = ContainsVisible
        CMS_Ctrl_Grid.Items("rmnu_FilterNotContains").Visible = ContainsVisible
        If ContainsVisible Then
            CMS_Ctrl_Grid.Items("rmnu_FilterContains").Text = "Có chứa """ & Value & """"
            CMS_Ctrl_Grid.Items("rmnu_FilterNotContains").Text = "Không chứa """ & Value & """"
        End If

        CMS_Ctrl_Grid.Items("rmnu_FilterEndWith").Visible = EndWithVisible
        CMS_Ctrl_Grid.Items("rmnu_FilterNotEndWith").Visible = EndWithVisible
        If EndWithVisible Then
            CMS_Ctrl_Grid.Items("rmnu_FilterEndWith").Text = "Kết thúc với """ & Value & """"
            CMS_Ctrl_Grid.Items("rmnu_FilterNotEndWith").Text = "Không kết thúc với """ & Value & """"
        End If

        CMS_Ctrl_Grid.Items("rmnu_FilterNUMEquals").Visible = NUMEqualsVisible
        CMS_Ctrl_Grid.Items("rmnu_FilterNUMNotEquals").Visible = NUMEqualsVisible
        If NUMEqualsVisible Then
            CMS_Ctrl_Grid.Items("rmnu_FilterNUMEquals").Text = "Bằng " & Value
            CMS_Ctrl_Grid.Items("rmnu_FilterNUMNotEquals").Text = "Khác " & Value
        End If

        CMS_Ctrl_Grid.Items("rmnu_FilterNUMLessThan").Visible = NUMLessThanVisible
        If NUMLessThanVisible Then CMS_Ctrl_Grid.Items("rmnu_FilterNUMLessThan").Text = "Nhỏ hơn " & Value

        CMS_Ctrl_Grid.Items("rmnu_FilterNUMGreaterThan").Visible = NUMGreaterThanVisible
        If NUMGreaterThanVisible Then CMS_Ctrl_Grid.Items("rmnu_FilterNUMGreaterThan").Text = "Lớn hơn " & Value

        Dim mnu As ToolStripMenuItem = CMS_Ctrl_Grid.Items("rmnu_FilterBy")
        ' The same submenu is relabelled for number or text filtering.
        mnu.Text = IIf(IsNumberFilter, "Lọc số...", "Lọc văn bản...")
        Dim subItem As Object
        For i As Integer = 0 To mnu.DropDownItems.Count - 1
            subItem = mnu.DropDownItems(i)
            If subItem.GetType.ToString.EndsWith("ToolStripMenuItem") Then
                ' And binds tighter than Or, so a sub-item is visible when it is tagged "Number"
                ' in number mode, or untagged-as-number in text mode; separators are skipped and
                ' keep their state.
                subItem.Visible = IsNumberFilter And subItem.Tag = "Number" Or Not IsNumberFilter And subItem.Tag <> "Number"
            End If
        Next
    End Sub
    ''' <summary>
    ''' Chooses which filter entries to show from the selected cell, or from the selection inside
    ''' the editor when a cell is being edited.
    ''' </summary>
    Private Sub CMS_Ctrl_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Ctrl_Grid.Opening
        Try
            If RangeSelected Is Nothing Then Exit Sub

            Dim IsNumberFilter As Boolean = True
            ' Columns 2 to 5, 26 and 27 get text filters; every other column gets the number
            ' filter submenu.
            Select Case RangeSelected.ColumnIndex
                Case 2, 3, 4, 5
                    IsNumberFilter = False
                Case 26, 27
                    IsNumberFilter = False
                Case Else
                    IsNumberFilter = True
            End Select

            Dim Value As String = ""
            Const ValueWidthMax As Integer = 30

            Dim IsWholeFound As Integer = -1 '-1: equals or not equals, 0: begin with or not begin with, 1: contains or not contains, 2: end with or not end with

            ' While editing, an empty selection means the whole text; whole text gives equals, a
            ' partial selection starting at 0 gives begins-with, one reaching the end gives
            ' ends-with, and anything else contains. For "ABCDEF", selecting "ABC" gives 0 and
            ' selecting "DEF" (start 3, length 3, 6 >= 6) gives 2.
            If _IsEditing = True Then
                Value = txt_Focus.SelectedText
                If Value = "" Then Value = txt_Focus.Text
                If Value = txt_Focus.Text Then
                    IsWholeFound = -1
                Else
                    If txt_Focus.SelectionStart = 0 Then
                        IsWholeFound = 0
                    ElseIf Value <> "" Then
                        If (txt_Focus.SelectionStart + txt_Focus.SelectionLength) >= txt_Focus.Text.Length Then
                            IsWholeFound = 2
                        Else
                            IsWholeFound = 1
                        End If
                    End If
                End If
            Else
                ' Outside editing the whole cell value is used, so only equals and contains apply.
                Value = ToStr(TLData(RangeSelected.RowIndex).Item(RangeSelected.ColumnIndex), "")
                IsWholeFound = -1
            End If
            CMS_Ctrl_Grid.Items("rmnu_FilterClear").Text = "Xóa điều kiện lọc của cột " & mMath.ABCHex(RangeSelected.ColumnIndex)
            CMS_Ctrl_Grid.Items("rmnu_FilterClear").Enabled = Filtered
            ' Captions are capped at 30 characters plus "..." so a long value cannot widen the
            ' menu.
            If Value.Length > ValueWidthMax Then Value = Value.Substring(0, ValueWidthMax) & "..."
            If IsWholeFound = -1 Then
                ' Every call here passes False for the three numeric flags, so those entries are
                ' hidden; contains is shown in every case.
                VisibleFilterItems(IsNumberFilter, Value, True, False, True, False, False, False, False)
            ElseIf IsWholeFound = 0 Then
                VisibleFilterItems(IsNumberFilter, Value, False, True, True, False, False, False, False)
            ElseIf IsWholeFound = 1 Then
                VisibleFilterItems(IsNumberFilter, Value, False, False, True, False, False, False, False)
            ElseIf IsWholeFound = 2 Then
                VisibleFilterItems(IsNumberFilter, Value, False, False, True, True, False, False, False)
            Else
                VisibleFilterItems(IsNumberFilter, Value, True, True, True, False, False, False, False)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.CMS_Ctrl_Grid_Opening")
        End Try
    End Sub
#End Region

#Region "filter"

#End Region

    ''' <summary>
    ''' Snapshot before, copy, clear the selection, then store the before and after clones so one
    ''' undo restores the cut cells.
    ''' </summary>
    Public Sub Cut()
        Try
            Dim Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
            Item = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", _
                "", mDataTable.Clone(TLData.Data, "GridTLQT"))

            If mDataTable.OutOfMemory Then
                _UnRedo.Clear(True, True)
                Item = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", _
                "", mDataTable.Clone(TLData.Data, "GridTLQT"))
            End If


            Me.Copy()
            Me.ClearSelection()

            _UnRedo.Store(Item, mDataTable.Clone(TLData.Data, "GridTLQT"))

            ' The toolbar refresh runs after Store so the undo button reflects the new item.
            ToolBar.mToolBar.ResetUndoRedoEnable()
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.Cut")
        End Try
    End Sub
    ''' <summary>
    ''' Invalid or empty selections leave the clipboard as it was; an empty result clears it.
    ''' </summary>
    Public Sub Copy()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub
            If RangeSelected.ColumnIndex < 0 Then Exit Sub
            If RangeSelected.RowCount < 1 Then Exit Sub
            If RangeSelected.ColumnCount < 1 Then Exit Sub

            Dim strTemp As String = ""
            Dim strTemp1 As String = ""
            If _IsEditing = True Then
                strTemp1 = txt_Focus.SelectedText
            Else
                For iRow As Integer = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                    strTemp = ""
                    ' Each cell is prefixed with a tab and each row with CRLF, then the leading
                    ' separator is cut off; a 2x2 block of a,b,c,d becomes "a" Tab "b" CRLF "c"
                    ' Tab "d".
                    For iCol As Integer = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                        strTemp = strTemp & Chr(9) & ToStr(TLData(iRow).Item(iCol))
                    Next
                    strTemp = strTemp.Substring(vbTab.Length)
                    strTemp1 = strTemp1 & vbCrLf & strTemp
                Next
                strTemp1 = strTemp1.Substring(vbCrLf.Length)
            End If
            If strTemp1 = "" Then
                Clipboard.Clear()
            Else
                ' More than 15 selected rows triggers compression of the text; the row count of
                ' the selection is tested even when the editor text is being copied.
                If RangeSelected.RowCount > 15 Then
                    strTemp1 = CompressFuns.CompressString(strTemp1, "<CLIPBOARD_COMPRESS_KEY>")
                End If

                Clipboard.Clear()
                Clipboard.SetText(strTemp1)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.Copy")
        End Try
    End Sub
    ''' <summary>
    ''' Counts matches of ch by searching again from one past each hit; for "1.234.567" with "." the
    ''' result is 2.
    ''' </summary>
    Private Function CountChar(ByVal str As String, ByVal ch As String) As Integer
        Dim Result As Integer = 0
        Dim Index As Integer = -1
        Do
            Index = str.IndexOf(ch, Index + 1)
            If Index < 0 Then Exit Do
            Result += 1
        Loop
        Return Result
    End Function
    ''' <summary>
    ''' Reads a number whose decimal and grouping separators may be either '.' or ','; empty input
    ''' returns the integer 0.
    ''' </summary>
    Private Function GetDoubleFromText(ByVal str As String) As Object
        If str = "" Then Return 0
        If str.Contains(".") Then
            If str.Contains(",") Then
                'chac la phan tach dong long nhau
                If str.IndexOf(".") < str.IndexOf(",") Then
                    str = str.Replace(".", "")
                    str = str.Replace(",", ".")
                Else
                    str = str.Replace(",", "")
                End If
                Return CDbl(str)
            End If
            Dim Count As Integer = CountChar(str, ".")
            If Count = 1 Then
                ' A single dot followed by exactly three digits is read as grouping, so "1.234"
                ' gives 1234 while "1.25" stays 1.25; two or more dots are all removed.
                If Split(str, ".")(1).Length = 3 Then str = str.Replace(".", "")
                Return CDbl(str)
            ElseIf Count > 1 Then
                str = str.Replace(".", "")
                Return CDbl(str)
            Else
                Return CDbl(str)
            End If
        Else
            Dim Count As Integer = CountChar(str, ",")
            ' A single comma is read as a decimal point, so "1,5" gives 1.5 and "1,234" gives
            ' 1.234; two or more commas are all removed.
            If Count = 1 Then
                str = str.Replace(",", ".")
                Return CDbl(str)
            ElseIf Count > 1 Then
                str = str.Replace(",", "")
                Return CDbl(str)
            Else
                Return CDbl(str)
            End If
        End If
    End Function

    ''' <summary>
    ''' Shifts the row references of a pasted formula by the distance between the source row and the
    ''' target row; non-formula cells and negative indices return the input unchanged.
    ''' </summary>
    Private Function RepairFormulaOnPaste(ByVal CellStr As String, ByVal OldRowIndex As Integer, ByVal NewRowIndex As Integer) As String
        If OldRowIndex < 0 Then Return CellStr
        If NewRowIndex < 0 Then Return CellStr
        If CellStr = "" Then Return CellStr
        Dim Cell As New MiraLio.WelroVan.Range(CellStr)
        If Cell.Formula = "" Then Return CellStr
        Dim Formula As String = Cell.Formula.Trim()
        If Formula = "" Then Return CellStr
        If Formula.StartsWith("=") = False Then Return CellStr
        ' In the converted formula each reference appears as an ID between « and », which is
        ' resolved to its current row index through GetRowIndex.
        Dim StrFormula As String = IDFormula.mIDFormula.ConvertFormulaToIDFormula(TLData.Data, Formula)
        Dim idx1 As Integer = -1
        Dim idx2 As Integer = -1
        Dim TempID As Integer = -1
        Dim TempRowIndex As Integer = -1
        Dim ChenhLech As Integer = NewRowIndex - OldRowIndex
        If StrFormula.Contains("«") = False Then Return CellStr
        Do
            idx1 = StrFormula.IndexOf("«")
            If idx1 < 0 Then Exit Do
            idx2 = StrFormula.IndexOf("»", idx1)
            If idx2 < 0 Then Exit Do
            Dim sID As String = StrFormula.Substring(idx1 + 1, idx2 - idx1 - 1)
            TempID = ToInt(sID, 0)
            TempRowIndex = IDFormula.mIDFormula.GetRowIndex(TLData.Data, TempID)
            ' Replace removes every copy of the token, so each pass consumes one ID and the loop
            ' ends; pasting from row 10 to row 14 gives a shift of 4, and an ID at row index 5
            ' becomes 5 + 4 + 1 = 10.
            StrFormula = StrFormula.Replace("«" & sID & "»", TempRowIndex + ChenhLech + 1)
        Loop
        ' The leading "=" is restored if the conversion dropped it before the formula is written
        ' back to the cell.
        If StrFormula.StartsWith("=") = False Then StrFormula = "=" & StrFormula
        Cell.Formula = StrFormula
        Return Cell.ToString
    End Function
End Class
