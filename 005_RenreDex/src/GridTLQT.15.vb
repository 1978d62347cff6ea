' A partial grid control that handles typing in the edit box, inserting work items picked in
' UTraCV1, snapshot-based undo and redo, and per-cell formats. When the picker raises CVSelected,
' the handler frees enough rows, writes each item with RaiCongTac, refreshes and recalculates the
' sheet, and stores clones of TLData.Data from before and after the change in _UnRedo. Undo and
' Redo put one of those stored tables back into TLData.Data. Cell formats live as
' "CellStr_<column>" entries of a StringHash that is kept compressed in each row's "Infos" column.
' Every format read decompresses that column, and every write compresses it again.
Imports System.Windows.Forms
Imports EtaEdit
Imports RenreDex.cWorkSheet
Imports MiraLio.WelroVan
Imports BrameNix
Imports BrameNix.mConstants
Imports RenreDex.mFile
Imports MiraLio.EtaVariables
Imports EtaDesigns.Delphi.Forms
Imports MiraLio.EtaInterfaces
Imports ElriNia.mdDA
Imports BrameNix.ConstDefinition
Imports BrameNix.mEEr
Imports MiraLio.EtaUnReDo

Imports MiraLio

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl


#Region "Nhập công việc"
    ''' <summary>
    ''' Acts only while _IsEditing. When the cell's alignment differs from the box's alignment, the
    ''' box is realigned and any selection collapses to its end, so the caret lands after the
    ''' highlighted text.
    ''' </summary>
    Private Sub txt_Focus_TextChanged(sender As Object, e As EventArgs) Handles txt_Focus.TextChanged
        Try
            If _IsEditing Then
                With txt_Focus
                    Dim newAlign As HorizontalAlignment = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                    If newAlign <> .TextAlign Then
                        .TextAlign = newAlign
                        If .SelectionLength > 0 Then
                            .SelectionStart += txt_Focus.SelectionLength
                            .SelectionLength = 0
                        End If
                    End If
                    If .Text = "" OrElse .Text Is Nothing Then

                    Else
                        ' Text that starts with "*" widens the box to span from the left edge of
                        ' column 2 to the right edge of column 3. It then returns early, so the
                        ' shortcut, formula, width and picker steps below are all skipped.
                        If .Text.StartsWith("*") Then
                            'we may type a big text into *
                            If .Width < ColumnRight(3) - ColumnLeft(2) - 1 Then .Width = ColumnRight(3) - ColumnLeft(2) - 1
                            Exit Sub
                        End If

                        ' In column 2, a lone "Â" or "À" is replaced by "AA" or "AF", with the
                        ' caret placed after both letters. ToUpper makes the lower-case forms
                        ' match as well.
                        If RangeSelected.ColumnIndex = 2 Then
                            Select Case .Text.ToUpper
                                Case "Â"
                                    .Text = "AA"
                                    .SelectionStart = 2

                                Case "À"
                                    .Text = "AF"
                                    .SelectionStart = 2

                            End Select
                        End If

                        ' In columns 3 to 16, formula text that ends with an operator, "(", "=" or
                        ' ":" sets InSelectCellIntoFormulaMode and returns early. For example,
                        ' "=A1+" sets the flag and "=A1+B" clears it. Text without a leading "="
                        ' leaves the flag untouched.
                        If RangeSelected.ColumnIndex >= 3 And RangeSelected.ColumnIndex <= 16 Then
                            Dim TextInCell As String = .Text.Trim

                            If TextInCell.StartsWith("=") Then
                                InSelectCellIntoFormulaMode = (TextInCell.EndsWith("=") Or TextInCell.EndsWith("+") Or TextInCell.EndsWith("-") Or _
                                                               TextInCell.EndsWith("*") Or TextInCell.EndsWith("/") Or TextInCell.EndsWith("(") Or _
                                                               TextInCell.EndsWith("^") Or TextInCell.EndsWith(":"))
                                If InSelectCellIntoFormulaMode Then Exit Sub

                            End If

                        End If

                        ' Columns 2 and 12 widen the box to the measured text width plus 16
                        ' pixels, measured within a 500-pixel limit. The width is never below the
                        ' cell width minus 1 and only grows while an edit lasts.
                        If (RangeSelected IsNot Nothing AndAlso RangeSelected.ColumnIndex = 2) Or RangeSelected.ColumnIndex = 12 Then
                            Dim newWidth As Integer = Math.Max(RangeSelected.Width - 1, gr.MeasureString(.Text, .Font, New Drawing.SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16)
                            If newWidth > .Width Then .Width = newWidth
                        End If
                    End If

                    ' Any column 2 text other than "#" opens the picker, and that includes empty
                    ' text.
                    If RangeSelected.ColumnIndex = 2 Then
                        If .Text = "#" Then

                        Else
                            ShowTraCV(True)
                        End If
                    End If

                End With
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.txt_Focus_TextChanged")
        End Try
    End Sub

    Private Sub UTraCV1_Suggest_LinkClicked(ByVal SuggestTenFileDG As String) Handles UTraCV1.Suggest_LinkClicked
        Try
            ShowTraCV(True)

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.UTraCV1_Suggest_LinkClicked")

        End Try
    End Sub

    ''' <summary>
    ''' Inserts the chosen items starting at the selected row.
    ''' </summary>
    Private Sub UTraCV1_CVSelected(ByVal Arr As System.Collections.Generic.List(Of ElriNia.CongViec)) Handles UTraCV1.CVSelected
        Try
            CancelEdit()
            MyGD.VL_CuocOto588_HasLoaded = False

            If RangeSelected Is Nothing Then Exit Sub
            Dim RowIndex As Integer = RangeSelected.RowIndex
            If RowIndex < 0 Then Exit Sub
            ' Stops when the count of work items has already reached the edition's maximum, and
            ' shows the edition name and limit.
            If TLData.SoCongTac >= FenveVia.mThongTinPB.SoCVMax Then
                MsgBox("Phiên bản " & FenveVia.mThongTinPB.TenPhienBan & " chỉ phân tích được tối đa " & FenveVia.mThongTinPB.SoCVMax & " công tác.")
                Exit Sub
            End If

            ' Takes the before snapshot. If the clone reports OutOfMemory, the undo history is
            ' cleared and the clone is taken again.
            Dim UnredoItem As cEtaUnReDoItem = Nothing
            UnredoItem = New cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(TLData.Data, Name), Nothing, Nothing)

            If MiraLio.EtaDataTable.mDataTable.OutOfMemory Then
                _UnRedo.Clear(True, True)
                UnredoItem = New cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(TLData.Data, Name), Nothing, Nothing)
            End If

            ' IsTHArray is set only when exactly one item is inserted and its MoreInfo contains
            ' sp_iDataRow followed by "TH^^^".
            Dim TongSoDongChen As Integer = RaiCongTac_CountNeedRow(Arr)
            Dim IsTHArray As Boolean = False
            If Arr.Count = 1 Then IsTHArray = Arr(0).MoreInfo.Contains(sp_iDataRow & "TH^^^")
            ' Walks down from the row below the selection while rows have both MSCV and TenCV
            ' empty. LastRowIndex ends one past the last empty row of that run. A Nothing row is
            ' passed over without ending the walk.
            Dim LastRowIndex As Integer = RangeSelected.RowIndex + 1
            For i As Integer = RangeSelected.RowIndex + 1 To TLData.LastRowIndex
                Dim DR As DataRow = Me.Row(i)
                If DR IsNot Nothing Then
                    If CStr(DR("MSCV")) <> "" OrElse CStr(DR("TenCV")) <> "" Then
                        Exit For
                    Else
                        LastRowIndex = i + 1
                    End If
                End If
            Next
            ' Example: the selection is row 10 and 3 rows are needed. If rows 11 and 12 are empty
            ' and row 13 is filled, the value is 13-(10+3-1)=1 and nothing is inserted. If only
            ' row 11 is empty, the value is 0 and the loop inserts one row. A value of -2 inserts
            ' three rows.
            Dim SoDongCanThemVao As Integer = LastRowIndex - (RangeSelected.RowIndex + TongSoDongChen - 1)
            If SoDongCanThemVao < 1 Then
                For i As Integer = 0 To -SoDongCanThemVao
                    TLData.RowAdd(RangeSelected.RowIndex + 1, 1)
                Next
            End If

            Dim StrMS As String

            Dim KL_CountedNum As Integer = 0
            Dim KL_Count As New Hashtable
            ' This runs only when the selection is below row 15, HexHID differs from the fixed
            ' value and more than seven items are inserted. It counts rows whose MSCV is not
            ' empty, "#", "@" or "Ñ". When there are more than 15 such rows, it tallies how many
            ' share each trimmed KL value.
            If RangeSelected.RowIndex > 15 AndAlso
                AppMain.HexHID <> "8A99D52" Then
                If Arr.Count > 7 Then
                    Dim DRS_CKL As DataRow() = TLData.Data.Select("(MSCV<>'')AND(MSCV<>'#')AND(MSCV<>'@')AND(MSCV<>'Ñ')")
                    If DRS_CKL IsNot Nothing AndAlso DRS_CKL.Length > 15 Then
                        KL_CountedNum = DRS_CKL.Length
                        For i As Integer = 0 To DRS_CKL.Length - 1
                            StrMS = Converts.ToStr(DRS_CKL(i)("KL"), "").Trim
                            If Not KL_Count.ContainsKey(StrMS) Then
                                KL_Count.Add(StrMS, 1)
                            Else
                                KL_Count(StrMS) += 1

                            End If
                        Next
                    End If
                End If
            End If
            ' The delay is 10 times the counted rows, divided by the number of distinct KL values
            ' using integer division. For example, 40 rows with 4 distinct values gives 100 ms per
            ' item. 20 rows with 10 distinct values gives 20, which is below 50 and becomes 0.
            Dim DelayRowTime As Integer = 0
            If KL_CountedNum > 0 And KL_Count.Count > 0 Then
                DelayRowTime = 10 * KL_CountedNum \ KL_Count.Count
                If DelayRowTime < 50 Then DelayRowTime = 0
            End If


            ' Each item is written into the next row down, starting at the selected row. RowIndex
            ' advances one row per item.
            Dim IsTHArr As Boolean = False
            If Arr.Count > 1 Then

                For Each ACV As ElriNia.CongViec In Arr
                    RaiCongTac(Me.Row(RowIndex), ACV, False, IsTHArr)
                    RowIndex += 1
                    If DelayRowTime > 0 Then
                        System.Threading.Thread.Sleep(DelayRowTime)
                    End If
                Next
            Else
                RaiCongTac(Me.Row(RowIndex), Arr(0), False, IsTHArr)
                RowIndex += 1
            End If


            ' The previous work row above the selection is refreshed when its column 12 holds a
            ' non-numeric value. Then the selected row is refreshed and the sheet is renumbered.
            Dim PrevCV As DataRow = TLData.GetPrevCV(RangeSelected.RowIndex - 1)
            If PrevCV IsNot Nothing Then
                If Not IsNumeric(PrevCV(12)) Then
                    TLData.RefreshRow(PrevCV, True)
                End If
                PrevCV = Nothing
            End If


            TLData.RefreshRow(RangeSelected.RowIndex)
            TLData.AutoSTT(MyGD)


            ' Caret placement after the insert. If the first item is "TT", the caret goes to
            ' column 3 of the row after the items. For several items it goes to column 12 of the
            ' first inserted row. For a single TH item it goes to column 12 of that row. In every
            ' other case MoveSelection is used.
            If Arr(0).MSCV = "TT" Then
                GotoCell(RowIndex, 3)
            Else
                If Arr.Count > 1 Then
                    GotoCell(RowIndex - Arr.Count, 12)
                Else
                    If IsTHArray = True Then
                        GotoCell(RowIndex - 1, 12)
                    Else
                        MoveSelection()
                    End If
                End If
            End If
            ' The address is the column letters from ABCHex followed by the 1-based row number.
            RaiseEvent RangeSelectionChanged(ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)

            TLData.CalcSheet()

            DanhDauSaiLechDG(False)

            ' The after snapshot is taken only after CalcSheet, so the table that redo restores
            ' already holds the calculated values.
            _UnRedo.Store(UnredoItem, MiraLio.EtaDataTable.mDataTable.Clone(TLData.Data, Name))
            RenreDex.ToolBar.mToolBar.ResetUndoRedoEnable()
            UTraCV1.CheckedRowIndex.Clear()
            DA.IsEmptyDA = False
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "UTraCV1_CVSelected")
        Finally
            CancelEdit()
            txt_Focus.Focus()
            DA.Changed = True
            InitScrollBar(-1)
            _Draw()
        End Try
    End Sub

    ''' <summary>
    ''' Returns one row per item. It adds extra rows for items whose MoreInfo starts with "TH^^^":
    ''' the rest of the string is Base64-decoded as UTF-8 and split on sp_iDataTable, and each piece
    ''' containing sp_iDataRow adds a row, matched case-insensitively. Items that contain the marker
    ''' without starting with it add nothing. Example: two items, one decoding to three pieces with
    ''' two matches, gives 4.
    ''' </summary>
    Private Function RaiCongTac_CountNeedRow(ByVal CVArr As List(Of ElriNia.CongViec)) As Integer
        If CVArr Is Nothing Then Return 0
        If CVArr.Count = 0 Then Return 0

        Dim ResultNum As Integer = CVArr.Count
        Dim MI As String()
        Dim lst As IEnumerable(Of ElriNia.CongViec) = CVArr.Where(Function(o) o.MoreInfo.Contains("TH^^^"))
        If lst.Count > 0 Then
            For Each ACV As ElriNia.CongViec In lst
                Dim aMoreInfo As String = ACV.MoreInfo
                If aMoreInfo.StartsWith("TH^^^") Then

                    aMoreInfo = aMoreInfo.Substring(5)
                    If aMoreInfo <> "" Then
                        aMoreInfo = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(aMoreInfo))
                        If aMoreInfo <> "" Then
                            MI = Split(aMoreInfo, sp_iDataTable)
                            MI = Filter(MI, sp_iDataRow, True, vbTextCompare)
                            ResultNum += MI.Length

                        End If
                    End If
                End If
            Next
        End If
        Return ResultNum
    End Function
#End Region



#Region "Undo Redo"
    Friend Property UnRedo() As MiraLio.EtaUnReDo.cEtaUnReDo
        Get
            Return _UnRedo
        End Get
        Set(value As MiraLio.EtaUnReDo.cEtaUnReDo)
            _UnRedo = value
        End Set
    End Property
    ''' <summary>
    ''' Returns False while no history object is attached, so callers can test it without a null
    ''' check.
    ''' </summary>
    Public ReadOnly Property CanUndo() As Boolean
        Get
            If _UnRedo Is Nothing Then Return False
            Return _UnRedo.CanUndo
        End Get
    End Property

    Public ReadOnly Property CanRedo() As Boolean
        Get
            If _UnRedo Is Nothing Then Return False
            Return _UnRedo.CanRedo
        End Get
    End Property

    Public Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Return _Undo(DrawWhenOK)
    End Function

    Public Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Return _Redo(DrawWhenOK)
    End Function

    ''' <summary>
    ''' Takes the next undo item and applies its DataBefore table. Returns True only when
    ''' FillEtaUnReDoItem applied it, and redraws only when DrawWhenOK is set.
    ''' </summary>
    Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim Item As cEtaUnReDoItem = _UnRedo.Undo
        If Item Is Nothing Then
            Return False
        Else
            If FillEtaUnReDoItem(Item, True) Then
                If DrawWhenOK Then Draw()
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Mirrors _Undo, but applies the item's DataAfter table.
    ''' </summary>
    Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim Item As cEtaUnReDoItem = _UnRedo.Redo
        If Item Is Nothing Then
            Return False
        Else
            If FillEtaUnReDoItem(Item, False) Then
                If DrawWhenOK Then Draw()
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Only "DataTable" items take effect. The chosen table is passed through mDataTable.Clone
    ''' before it replaces TLData.Data. If that clone comes back Nothing, the whole history is
    ''' cleared and True is still returned. Every other type, and a table that is Nothing, returns
    ''' False.
    ''' </summary>
    Private Function FillEtaUnReDoItem(ByVal Item As cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
        Select Case Item.Type
            Case "DataTable"
                Dim aDataTable As DataTable
                If IsUndo Then aDataTable = Item.DataBefore Else aDataTable = Item.DataAfter
                If aDataTable IsNot Nothing Then
                    aDataTable = MiraLio.EtaDataTable.mDataTable.Clone(aDataTable, "GridTLQT")

                    If aDataTable IsNot Nothing Then
                        TLData.Data = aDataTable
                    Else
                        _UnRedo.Clear(True, True)
                    End If

                    Return True
                End If

            Case "CellChanged"
            Case "RangeChanged"
            Case "DiscreteColumnsRangeChanged"
            Case "Sheet"
            Case "RowInsert"
            Case "RowRemove"
            Case "ColumnInsert"
            Case "ColumnRemove"
            Case Else
        End Select
        Return False
    End Function
#End Region

#Region "Get - Set"

    ''' <summary>
    ''' The getter returns Nothing when the row is missing. The setter rewrites the whole compressed
    ''' Infos value and keeps other columns' entries. It does nothing for a missing row.
    ''' </summary>
    Friend Property CellFormat(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
        Get
            Dim DR As DataRow = [Row](RowIndex)
            If DR Is Nothing Then Return Nothing
            Dim iTT As String = FenveVia.Compression.CompressFuns.DeCompressString(Converts.ToStr(DR("Infos")))
            Dim SH As New MiraLio.EtaData.StringHash(iTT)
            Return New Range(SH("CellStr_" & ColumnIndex))
        End Get
        Set(value As Range)
            Dim DR As DataRow = [Row](RowIndex)
            If DR IsNot Nothing Then
                Dim iTT As String = FenveVia.Compression.CompressFuns.DeCompressString(Converts.ToStr(DR("Infos")))
                Dim SH As New MiraLio.EtaData.StringHash(iTT)
                SH("CellStr_" & ColumnIndex) = value.ToStrX
                DR("Infos") = FenveVia.Compression.CompressFuns.CompressString(SH.ToStrX)
            End If
        End Set
    End Property


    Friend Property RowFormats(ByVal RowIndex As Integer) As Range()
        Get
            Return _GetRowFormats(RowIndex)
        End Get
        Set(value As Range())
            _SetRowFormats(RowIndex, value)
        End Set
    End Property

    Private Function _GetRowFormats(ByVal RowIndex As Integer) As Range()
        Return _GetRowFormats(Row(RowIndex))
    End Function

    ''' <summary>
    ''' Builds 24 Ranges for columns 0 to 23 from the row's decompressed Infos. Any Range without a
    ''' font gets MiraLio.mFonts.BaseFonts_Base. On an error it reports and returns Nothing.
    ''' </summary>
    Private Function _GetRowFormats(ByVal DR As DataRow) As Range()
        Try
            If DR Is Nothing Then Return Nothing
            Dim iTT As String = FenveVia.Compression.CompressFuns.DeCompressString(Converts.ToStr(DR("Infos")))
            Dim SH As New MiraLio.EtaData.StringHash(iTT)
            Dim aRowFormat(23) As Range
            For i As Integer = 0 To 23
                aRowFormat(i) = New Range(SH("CellStr_" & i))
                If aRowFormat(i).Font Is Nothing Then aRowFormat(i).Font = MiraLio.mFonts.BaseFonts_Base
            Next
            DR = Nothing
            SH = Nothing
            Return aRowFormat

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "_GetRowFormats")
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Writes one "CellStr_&lt;i&gt;" entry for each element of the array, keeps all other entries,
    ''' and compresses the result back into Infos. It returns False when the row is missing or an
    ''' error occurs.
    ''' </summary>
    Private Function _SetRowFormats(ByVal RowIndex As Integer, ByVal _RowFormats As Range()) As Boolean
        Try
            Dim DR As DataRow = [Row](RowIndex)
            If DR Is Nothing Then Return False
            Dim iTT As String = FenveVia.Compression.CompressFuns.DeCompressString(Converts.ToStr(DR("Infos")))
            Dim SH As New MiraLio.EtaData.StringHash(iTT)
            Dim aRowFormat(23) As Range
            For i As Integer = 0 To _RowFormats.Length - 1
                SH("CellStr_" & i) = _RowFormats(i).ToStrX
            Next
            DR("Infos") = FenveVia.Compression.CompressFuns.CompressString(SH.ToStrX)
            DR = Nothing
            SH = Nothing
            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "_GetRowFormats")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Each of the four font properties passes its own format name to _GetFormat and _SetFormat for
    ''' the given range.
    ''' </summary>
    Friend Property FontBold(ByVal Range As MiraLio.WelroVan.Range) As Boolean
        Get
            Return _GetFormat(Range, "FontBold")
        End Get
        Set(value As Boolean)
            _SetFormat(Range, "FontBold", value)
        End Set
    End Property


    Friend Property FontItalic(ByVal Range As MiraLio.WelroVan.Range) As Boolean
        Get
            Return _GetFormat(Range, "FontItalic")
        End Get
        Set(value As Boolean)
            _SetFormat(Range, "FontItalic", value)
        End Set
    End Property

    Friend Property FontStrikeout(ByVal Range As MiraLio.WelroVan.Range) As Boolean
        Get
            Return _GetFormat(Range, "FontStrikeout")
        End Get
        Set(value As Boolean)
            _SetFormat(Range, "FontStrikeout", value)
        End Set
    End Property

    Friend Property FontUnderline(ByVal Range As MiraLio.WelroVan.Range) As Boolean
        Get
            Return _GetFormat(Range, "FontUnderline")
        End Get
        Set(value As Boolean)
            _SetFormat(Range, "FontUnderline", value)
        End Set
    End Property

#End Region

End Class
