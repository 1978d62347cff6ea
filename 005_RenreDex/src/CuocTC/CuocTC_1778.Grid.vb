' Draws a DataTable-backed cost sheet onto a bitmap shown in Pic_Main, and handles in-place
' editing, single-cell clipboard work, clearing and row hiding for it. _Draw paints the headers,
' then the title, LU and column-title rows, then DrawData walks the remaining rows from StartRow,
' and the pass repeats until the row-header width fits the last visible row number. Editing starts
' in BeginEdit, which checks IsReadOnlyCell and loads txt_Focus. EndEdit converts the text through
' GetCellValueFromText, writes it back, recalculates, redraws and stores an undo pair. Row indexes
' 0 to 6 get their own rules in the read-only, conversion and alignment checks, and RangeSelected,
' _IsEditing, _Data and _UnRedo are shared by all of these methods.
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.EtaDataTable
Imports MiraLio.EtaUnReDo
Imports MiraLio.mFonts
Imports BrameNix
Imports BrameNix.Converts

Namespace CuocTC
Partial Public Class cCuocTC_1778
    Inherits cCuocTCSheet
    Implements MiraLio.Interfaces.iSoltaVex

    '================================================
#Region " ***** Sheet columns collection. ***** "
    '================================================

#End Region '/ Sheet columns collection.

#Region " ***** Draw Data Table to Bitmap. ***** "

    '----------------------------------------------------------------
    '----------------------------------------------------------------

    Friend Overrides Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
        ' With no rows nothing is drawn at all, not even the closing line at the bottom.
        If RowCount <= 0 Then Exit Sub
        '-------------------------------------------------------------------------
        Dim drs() As DataRow = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")

        If drs Is Nothing Then Exit Sub
        If drs.Length = 0 Then Exit Sub
        '-------------------------------------------------------------------------

        Dim Top As Integer = RowHeaderWidth
        ' T is passed by reference, so the caller sees where the last drawn row ended; the loop
        ' stops once T reaches the picture height.
        For I As Integer = 0 To drs.Length - 1
            DrawDataRow(gr, drs(I), T)

            ' The row that crosses the bottom edge is still counted: if the 20th row (I = 19)
            ' pushes T past the height, ViewDataRowCount becomes 20.
            If T >= Pic_Main.Height Then
                ViewDataRowCount = I + 1
                Exit For
                'REM GHI NHỚ DÒNG ĐƯỢC VẼ SAU CÙNG CỦA DỮ LIỆU TRÊN MÀN HÌNH
            End If

            ViewDataRowCount = I + 1
        Next
        ' Closing line across the grid width, under the last row drawn.
        gr.DrawLine(Pens.Black, RowHeaderWidth, T, GridRec.Right, T)
    End Sub

    Friend Overrides Sub DrawHeaders()
        '-----------------------------------------------------------------------
        ' VẼ CÁC KHUNG TIÊU ĐỀ CỘT VÀ TIÊU ĐỀ HÀNG
        '-----------------------------------------------------------------------
        Dim rec As New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight)

        ' The column-header strip spans the full picture width and the row-header strip its full
        ' height, so they overlap in the top-left corner.
        gr.FillRectangle(New SolidBrush(HeaderBackColor), rec)
        gr.DrawRectangle(HeaderGridPen, rec)

        rec = New Rectangle(0, 0, RowHeaderWidth, PicSize.Height)
        gr.FillRectangle(New SolidBrush(HeaderBackColor), rec)
        gr.DrawRectangle(HeaderGridPen, rec)

        Dim T As Integer = ColumnHeaderHeight


        ' Separator under the top-left corner cell, between the column-header strip and the
        ' row-header area.
        gr.DrawLine(HeaderGridPen, 1, ColumnHeaderHeight, RowHeaderWidth - 1, ColumnHeaderHeight)

        '-----------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Returns False when startup is not finished, there is no picture box, the picture is too
    ''' small or there is no data, and True once the bitmap is assigned. A Graphics passed in igr is
    ''' drawn on instead of the new bitmap, yet the bitmap is still created and assigned to
    ''' Pic_Main.
    ''' </summary>
    Friend Overrides Function _Draw(Optional ByRef igr As Graphics = Nothing, Optional ByVal isPrintPreview As Boolean = False) As Boolean
        ' This check sits outside the Try, so on this return the Finally block (selection, edit
        ' box, scroll map) does not run.
        If Not AppMain.StartUpOK Then Return False

        Dim T As Integer
        Try
            '---------------------------------------------------------------
            If Me.Pic_Main Is Nothing Then Return False

            PicSize = Me.Pic_Main.Size
            '---------------------------------------------------------------
            If (PicSize.Width < 1) Or (PicSize.Height <= ColumnHeaderHeight) Then Return False

            bmp = New Bitmap(Me.Pic_Main.Width, Me.Pic_Main.Height)

            If igr Is Nothing Then
                gr = Graphics.FromImage(bmp)
            Else
                gr = igr
            End If

            Dim Left As Integer
            ' Each pass redraws everything, then sets RowHeaderWidth from the digit count of the
            ' last visible row number. If the width had to change, the sheet is drawn again,
            ' because a wider header shifts the columns and can change how many rows fit. Example:
            ' StartRow 980 and 30 visible rows give EndRowIndex 1009; 1010 is not below 1000, so
            ' the width goes to 34 and a second pass runs, which exits if the width is still 34.
            While True
                gr.Clear(Color.White)
                ' Row positions are rebuilt on every pass.
                SheetView.RowClear()

                gr.TextContrast = 10

                ' GridRec width runs from the row header to the right edge of the
                ' ColIndex_MoreInfo column for the current StartColumn.
                GridRec = New Rectangle(GridRec.X, GridRec.Y, Zendaria.WelroVan.GridFunctions.ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - RowHeaderWidth, GridRec.Height)

                Left = RowHeaderWidth
                ' On the first pass T is still 0; on later passes it holds the bottom reached by
                ' the previous pass.
                GridRec = New Rectangle(RowHeaderWidth, T, GridRec.Width, 333)
                '-----------------------------------------------------------------------
                ' VẼ CÁC KHUNG TIÊU ĐỀ CỘT VÀ TIÊU ĐỀ HÀNG
                '-----------------------------------------------------------------------
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                DrawHeaders()

                T = ColumnHeaderHeight
                ' Headers are already drawn when this returns False, and the Finally block still
                ' runs.
                If _Data Is Nothing Then Return False

                ' Order matters: each call starts at T and moves it down, so the table title, the
                ' LU rows, the column titles and then the data rows stack in that order.
                Draw_TieuDeBang(gr, T)
                Draw_LU(gr, T)
                Draw_TieuDeCot(gr, T)

                DrawData(gr, T)

                Dim EndRowIndex As Integer = StartRow + ViewDataRowCount - 1
                If EndRowIndex + 1 < 1000 Then
                    If RowHeaderWidth <> 27 Then
                        RowHeaderWidth = 27
                        SheetView.RowHeaderWidth = RowHeaderWidth
                    Else
                        Exit While
                    End If
                ElseIf EndRowIndex + 1 < 10000 Then
                    If RowHeaderWidth <> 34 Then
                        RowHeaderWidth = 34
                        SheetView.RowHeaderWidth = RowHeaderWidth
                    Else
                        Exit While
                    End If
                ElseIf EndRowIndex + 1 < 100000 Then
                    If RowHeaderWidth <> 40 Then
                        RowHeaderWidth = 40
                        SheetView.RowHeaderWidth = RowHeaderWidth
                    Else
                        Exit While
                    End If
                ElseIf EndRowIndex + 1 < 1000000 Then
                    If RowHeaderWidth <> 47 Then
                        RowHeaderWidth = 47
                        SheetView.RowHeaderWidth = RowHeaderWidth
                    Else
                        Exit While
                    End If
                ElseIf EndRowIndex + 1 < 10000000 Then
                    If RowHeaderWidth <> 54 Then
                        RowHeaderWidth = 54
                        SheetView.RowHeaderWidth = RowHeaderWidth
                    Else
                        Exit While
                    End If
                Else
                    ' From 10,000,000 upward the width is left as it is.
                    Exit While
                End If
            End While
            ' Grid line at the final T left by the last pass.
            gr.DrawLine(GridPen, GridRec.Left + 1, T, GridRec.Right, T)

            Dim Rec As Rectangle
            Dim ColAbsoluteIndex As Integer

            ' Left still holds RowHeaderWidth from the last pass. Columns before StartColumn and
            ' columns of zero width are skipped, and each shown column gets a divider and its
            ' mMath.ABCHex label in the header.
            For ColAbsoluteIndex = 0 To Me.ColWidths.Length - 1
                If ColAbsoluteIndex >= StartColumn Then
                    If Me.ColWidths(ColAbsoluteIndex) > 0 Then
                        Left += MyBase.ColWidth(ColAbsoluteIndex)
                        gr.DrawLine(HeaderGridPen, Left, 1, Left, ColumnHeaderHeight - 1)

                        Rec = New Rectangle(Left - MyBase.ColWidth(ColAbsoluteIndex), 0, MyBase.ColWidth(ColAbsoluteIndex), Me.ColumnHeaderHeight)
                        gr.DrawString(mMath.ABCHex(ColAbsoluteIndex), mFonts.HeaderFont, Brushes.Black, Rec, mStringFormats.StrFormatMiddleCenter)

                        ' LastVisibleColumn ends as the last column with a positive width, even
                        ' past the bitmap; LastViewColumn is the last one whose right edge is
                        ' still inside the bitmap.
                        LastVisibleColumn = ColAbsoluteIndex
                        If Left < bmp.Width Then
                            LastViewColumn = ColAbsoluteIndex
                        End If

                    End If
                End If
            Next

            Me.Pic_Main.Image = bmp

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.Draw")
            Return False
        Finally
            ' Runs on every exit from the Try, including the early returns. It redraws the
            ' selection, lays txt_Focus over the selected cell while editing and cb_Focus while it
            ' is shown, then refreshes the scroll map.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            If Not RangeSelected Is Nothing Then
                If _IsEditing Then
                    If Not Me.txt_Focus Is Nothing Then
                        Me.txt_Focus.Location = RangeSelected.Location
                        Me.txt_Focus.Size = RangeSelected.Size
                    End If
                End If
                If Not Me.cb_Focus Is Nothing Then
                    If Me.cb_Focus.Visible Then
                        Me.cb_Focus.Location = RangeSelected.Location
                        Me.cb_Focus.Size = RangeSelected.Size
                    End If
                End If
            End If
            Me.RefreshScrollMap()
        End Try
    End Function

#End Region 'Draw Data Table to Bitmap.

#Region " ***** Inplace edition ***** "

    Public Overrides ReadOnly Property IsEditing() As Boolean
        Get
            Return _IsEditing
        End Get
    End Property

    ''' <summary>
    ''' True means the cell may not be edited. With no selection, a negative row or an exception,
    ''' every cell counts as read-only.
    ''' </summary>
    Friend Overrides Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        Try
            If RangeSelected Is Nothing Then Return True
            If RowIndex < 0 Then Return True
            ' Rows 0 to 2 are editable in every column.
            If RowIndex <= 2 Then Return False

            ' In rows 3 and 4, only columns whose index lies from ColIndex_ChiPhiKhac to
            ' ColIndex_TongCuoc are editable.
            If RowIndex <= 4 Then Return Not (ColumnIndex >= ColIndex_ChiPhiKhac And ColumnIndex <= ColIndex_TongCuoc)

            If RowIndex <= 6 Then Return False

            Dim Nhom As String = ""

            ' Select Case takes the first Case that matches, so ColIndex_HSQuyDoiDonVi follows the
            ' Nhom rule here and never reaches the next Case. Those four columns are read-only on
            ' rows whose Nhom is empty.
            Select Case ColumnIndex
                Case ColIndex_NhomHang, ColIndex_DVNhomHang, ColIndex_HSQuyDoiDonVi, ColIndex_DiaHinh
                    Nhom = ToStr(DataRow(RowIndex).Item("Nhom"), "")
                    Return Nhom = ""
                Case ColIndex_HSQuyDoiDonVi, ColIndex_HSDiaHinh, ColIndex_DMBocXep, ColIndex_DM10mDau, ColIndex_DM10mTiep, ColIndex_ChiPhiKhac
                    Return False
                Case ColIndex_CuLy
                    Dim HinhThucVC As String
                    HinhThucVC = ToStr(DataRow(RowIndex).Item("HinhThucVC"), "")
                    ' Distance is locked when the trimmed, lower-cased HinhThucVC is one of the
                    ' four listed handling values, and editable otherwise.
                    If (HinhThucVC.Trim.ToLower = "bốc dỡ" Or HinhThucVC.Trim.ToLower = "bốc xếp" Or HinhThucVC.Trim.ToLower = "bốc lên" Or HinhThucVC.Trim.ToLower = "dỡ xuống") Then
                        Return True
                    End If
                    Return False
            End Select

            ' Any column not named above is read-only from row 7 down.
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.IsReadOnlyCell")
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns False without touching the edit state if there is no usable selection, the selection
    ''' is locked, the row is missing or the cell is read-only. On success txt_Focus is filled and
    ''' sized to the cell, and BeginEditValue holds its starting text.
    ''' </summary>
    Friend Overrides Function BeginEdit(Optional ByVal EmptyCellValue As Boolean = False) As Boolean
        Try
            If RangeSelected Is Nothing Then Return False
            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False
            If RangeSelected.Lock Then Return False

            Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Return False

            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

            Dim sValue As String
            Dim TmpRange As Range = New Range(-1, -1, 0, 0)

            Dim NhomHang As String = ToStr(DR("Nhom"), "")

            With txt_Focus
                .BackColor = Color.White
                .Font = BaseFonts_Base
                .Text = ""
                .Tag = ""

                Select Case RangeSelected.ColumnIndex
                    Case ColIndex_HSQuyDoiDonVi, ColIndex_HSDiaHinh, ColIndex_DMBocXep, ColIndex_DM10mDau, ColIndex_DM10mTiep, ColIndex_CuLy, ColIndex_ChiPhiKhac
                        ' The Number tag applies only from row 7 down, matching the rows where
                        ' GetCellValueFromText parses these columns as numbers.
                        If RangeSelected.RowIndex >= 7 Then
                            .Tag = "Number"
                        End If
                End Select
                If Not EmptyCellValue Then
                    ' A TH row keeps its text in STT as a string parsed by Range.FromStr, which
                    ' also supplies the alignment and font shown in the box.
                    If NhomHang = "TH" Then
                        sValue = ToStr(DR("STT"), "")
                        TmpRange.FromStr(1, 1, sValue)
                        sValue = TmpRange.Value
                        .Text = sValue
                        .TextAlign = TmpRange.Alignment
                        .Font = TmpRange.Font

                    ElseIf NhomHang = "LU" Then
                        ' On LU rows only ColIndex_ChiPhiKhac and ColIndex_TongCuoc load a value;
                        ' any other column starts with an empty box.
                        sValue = ToStr(DR(RangeSelected.ColumnIndex), "")
                        If RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                            .Text = sValue
                            .TextAlign = TmpRange.Right
                            .Font = CellFont
                        ElseIf RangeSelected.ColumnIndex = ColIndex_TongCuoc Then
                            Select Case RangeSelected.RowIndex
                                Case 3
                                    ' The stored value is turned into a number and back to text,
                                    ' and its "." is replaced by AppMain.Derchar, so the box shows
                                    ' the decimal separator that EndEdit later converts back.
                                    sValue = ToDbl(sValue, 0)
                                    sValue = sValue.Replace(".", AppMain.Derchar)
                                    .Text = sValue

                                Case 4

                                    sValue = ToDbl(sValue, 0)
                                    sValue = sValue.Replace(".", AppMain.Derchar)

                                    .Text = sValue


                            End Select
                            .TextAlign = TmpRange.Right
                            .Font = CellFont
                            .BackColor = AppMain.EnableCellColor
                        End If

                    ElseIf NhomHang = "CH" Then
                        sValue = ToStr(DR(RangeSelected.ColumnIndex), "")
                        TmpRange.FromStr(1, 1, sValue)
                        sValue = TmpRange.Value
                        .Text = sValue
                        .TextAlign = HorizontalAlignment.Center
                        .Font = BaseFonts_11Bold
                        .BackColor = AppMain.ColumnTitleBackColor
                    Else
                        ' Plain data rows keep the selection colour; cells tagged Number are shown
                        ' through the same number round trip, and an empty or non-numeric value
                        ' becomes the ToDbl default of 0.
                        .BackColor = RangeSelected.BackColor
                        .ForeColor = Color.Black
                        If Not EmptyCellValue Then
                            Dim Value As Object = ToStr(DataRow(RangeSelected.RowIndex)(RangeSelected.ColumnIndex), "")
                            If Value Is Nothing Then Value = ""
                            If ToStr(.Tag, "") = "Number" Then
                                Value = ToStr(ToDbl(Value, 0), "")
                                Value = Value.ToString.Replace(".", AppMain.Derchar)
                            End If
                            .Text = Value
                        End If
                    End If

                End If

                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                ' For the LU row's ColIndex_ChiPhiKhac cell the box keeps its current width
                ' instead of the cell width.
                If Not (NhomHang = "LU" And RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac) Then
                    .Width = RangeSelected.Width - 1
                End If
                .Height = RangeSelected.Height - 1
                ' Puts the caret at the end of the loaded text, so typing adds to it.
                If .Text <> "" Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If

                ' EndEdit compares against this value to tell whether anything changed.
                BeginEditValue = .Text
            End With


            _IsEditing = True
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.BeginEdit")
            Return False
        End Try
    End Function

    Friend Overrides Function CancelEdit() As Boolean
        ' Moves the box off-screen to the left instead of hiding it.
        txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False
        txt_Focus.Text = ""

    End Function

    ''' <summary>
    ''' Converts edited text to the value stored in the cell, following the same row bands as
    ''' IsReadOnlyCell. Example: in row 4, ColIndex_TongCuoc text is parsed as a number; in rows 5
    ''' and 6 every column stays text.
    ''' </summary>
    Friend Overrides Function GetCellValueFromText(ByVal txt As String, ByVal Range As Range) As Object
        If Range Is Nothing Then Return Nothing
        If Range.RowIndex < 0 Then Return Nothing

        If Range.RowIndex <= 2 Then Return txt
        If Range.RowIndex <= 4 Then
            If Range.ColumnIndex = ColIndex_TongCuoc Then
                Return FormatedNumberToDbl(txt, 0)
            Else
                Return txt
            End If
        End If
        If Range.RowIndex <= 6 Then Return txt

        Select Case Range.ColumnIndex
            Case ColIndex_HSQuyDoiDonVi, ColIndex_HSDiaHinh, ColIndex_DMBocXep, ColIndex_DM10mDau, ColIndex_DM10mTiep, ColIndex_CuLy, ColIndex_ChiPhiKhac
                ' In rows from 7 down the numeric columns store 0 for empty text rather than an
                ' empty string.
                If txt = "" Then
                    Return 0
                Else
                    Return FormatedNumberToDbl(txt, 0)
                End If
            Case Else
                Return txt
        End Select
    End Function

    ''' <summary>
    ''' Returns True only when a changed value was written; unchanged text goes through CancelEdit
    ''' and returns False. The Finally block marks the document changed and clears the box on every
    ''' exit, including those early returns.
    ''' </summary>
    Friend Overrides Function EndEdit() As Boolean
        If Not _IsEditing Then Return False
        Try
            ' The box is moved away and the flag cleared before the write, so a redraw during the
            ' update does not place it over the cell again.
            txt_Focus.Left = -txt_Focus.Width - 3
            _IsEditing = False

            If BeginEditValue = txt_Focus.Text Then
                CancelEdit()
                Return False
            End If
            '------------------------------------------------------------------

            Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Return False

            Dim sValue As String
            Dim TmpRange As Range = New Range(-1, -1, 0, 0)

            Dim NewValue As Object = GetCellValueFromText(txt_Focus.Text, RangeSelected)

            Dim UnReItem As cEtaUnReDoItem = Nothing
            ' A copy of the table is taken before the change; after CalcAll and Draw a second copy
            ' is stored with it as one undo step.
            UnReItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data), Nothing, Nothing)
            With DR
                ' Rows 0 to 2 do not write to the selected column: the value goes into the Range
                ' parsed from STT and is written back to STT as a string.
                If RangeSelected.RowIndex <= 2 Then
                    sValue = ToStr(DR("STT"), "")
                    TmpRange.FromStr(1, 1, sValue)
                    TmpRange.Value = NewValue
                    .Item("STT") = TmpRange.ToStrX
                ElseIf RangeSelected.RowIndex = 3 Then
                    Select Case RangeSelected.ColumnIndex
                        Case ColIndex_ChiPhiKhac


                        Case ColIndex_TongCuoc
                            ' Thousands separators are removed and the decimal separator turned
                            ' into "." before parsing. Example: with SepChar "." and Derchar ",",
                            ' "1.250,5" becomes "1250.5". The result also goes into LuongNCBocXep.
                            NewValue = ToDbl(NewValue.ToString.Replace(AppMain.SepChar, "").Replace(AppMain.Derchar, "."), 0)
                            Me.LuongNCBocXep = NewValue
                    End Select

                    .Item(RangeSelected.ColumnIndex) = NewValue
                ElseIf RangeSelected.RowIndex = 4 Then
                    Select Case RangeSelected.ColumnIndex
                        Case ColIndex_ChiPhiKhac

                        Case ColIndex_TongCuoc

                            ' In row 4 the total column also sets HSDieuChinhGiaCuoc, taken from
                            ' the number GetCellValueFromText parsed.
                            HSDieuChinhGiaCuoc = CType(NewValue, Double)

                    End Select
                    .Item(RangeSelected.ColumnIndex) = NewValue
                Else

                    .Item(RangeSelected.ColumnIndex) = NewValue
                End If

            End With

            ' Recalculation runs before AcceptChanges, so the derived cells are committed together
            ' with the edit.
            CalcAll()
            _Data.AcceptChanges()

            AppMain.DA.Changed = True

            Draw()
            _UnRedo.Store(UnReItem, mDataTable.Clone(_Data))

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.EndEdit")
            Return False
        Finally
            AppMain.DA.Changed = True
            txt_Focus.Text = ""
        End Try
    End Function

#End Region '/ Inplace edition

    ''' <summary>
    ''' Rows 0 to 2 are centred, rows 3 and 4 right-aligned and row 5 centred in every column; from
    ''' row 6 down the alignment depends on the column.
    ''' </summary>
    Friend Overrides Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        If RowIndex <= 2 Then Return HorizontalAlignment.Center
        If RowIndex <= 4 Then Return HorizontalAlignment.Right
        If RowIndex = 5 Then Return HorizontalAlignment.Center

        Select Case ColumnIndex
            Case ColIndex_STT, ColIndex_DVTinh, ColIndex_DVNhomHang, ColIndex_HSQuyDoiDonVi, ColIndex_CuLy
                Return HorizontalAlignment.Center
            Case ColIndex_TongDM, ColIndex_ChiPhiKhac, ColIndex_TongCuoc
                Return HorizontalAlignment.Right
            Case Else
                Return HorizontalAlignment.Left
        End Select
    End Function

#Region " ***** ClipBoard Methods ***** "

    Public Overrides Sub Cut()
        Try
            ' Only the one cell that Copy takes is cut; any other selection stays as it is.
            If RangeSelected Is Nothing OrElse RangeSelected.RowIndex <> 1 OrElse RangeSelected.RowCount <> 1 OrElse RangeSelected.ColumnCount <> 1 Then Exit Sub
            Dim UnReItem As cEtaUnReDoItem = Nothing
            ' Copy and ClearSelection run between the two table copies, so this undo step holds
            ' the whole cut; ClearSelection also stores its own step.
            UnReItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data), Nothing, Nothing)

            Copy()
            ClearSelection()

            _UnRedo.Store(UnReItem, mDataTable.Clone(_Data))
        Catch ex As Exception
            mEEr.Report(ex, "cCuocOto_89.Cut")
        End Try
    End Sub

    ''' <summary>
    ''' Only a single column of row 1 is copied; an empty cell value clears the clipboard rather
    ''' than leaving older content on it.
    ''' </summary>
    Public Overrides Sub Copy()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex <> 1 Then Exit Sub
            If RangeSelected.ColumnCount <> 1 Then Exit Sub
            Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub

            Dim txt As String = MiraLio.Converts.GetCellValue(DR, RangeSelected.ColumnIndex, "", False)
            If txt = "" Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(txt)
            End If

            '-------------------------------------------------------
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.Copy")
        End Try
    End Sub

    ''' <summary>
    ''' Pastes only into a single column of row 1. Empty clipboard text changes nothing, and
    ''' otherwise the text is stored as is, without GetCellValueFromText, recalculation or a redraw.
    ''' </summary>
    Public Overrides Sub Paste()
        Try
            '-------------------------------------------------------
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex <> 1 Then Exit Sub
            If RangeSelected.ColumnCount <> 1 Then Exit Sub
            Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub

            Dim txt As String = ToStr(Clipboard.GetText, "")
            If txt = "" Then Exit Sub


            '-------------------------------------------------------
            Dim UnReItem As cEtaUnReDoItem = Nothing
            UnReItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data), Nothing, Nothing)

            DR(RangeSelected.ColumnIndex) = txt

            _UnRedo.Store(UnReItem, mDataTable.Clone(_Data))
        Catch ex As Exception
            mEEr.Report(ex, "cCuocOto_89.Paste")
        End Try
    End Sub

#End Region '/ ClipBoard Methods

#Region " ***** Clear Data in Range ***** "

    ''' <summary>
    ''' Every cell in the selected block that IsReadOnlyCell allows is cleared through ClearCell,
    ''' and the block is stored as one undo step.
    ''' </summary>
    Public Overrides Sub ClearSelection()
        Try
            If RangeSelected Is Nothing Then Exit Sub

            '----------------------------------------
            Dim UnReItem As cEtaUnReDoItem = Nothing
            UnReItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data), Nothing, Nothing)

            For RowIndex As Integer = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                For ColumnIndex As Integer = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                    If Not IsReadOnlyCell(RowIndex, ColumnIndex) Then
                        ClearCell(RowIndex, ColumnIndex)
                    End If
                Next
            Next

            _UnRedo.Store(UnReItem, mDataTable.Clone(_Data))
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.ClearSelection")
        End Try
    End Sub

#End Region '/ Clear Data in Range

#Region " ***** RowHeight. ***** "
    ''' <summary>
    ''' Sets Height to -1 to hide or 0 to show on every row whose RowIndex lies between the two
    ''' bounds, in either order. Example: (5, 2, True) hides rows 2 to 5. A negative first bound
    ''' becomes 0, and a negative second bound does nothing.
    ''' </summary>
    Friend Overrides Sub ShowHideRows(ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal IsHide As Boolean)
        Try
            If RowIndex1 < 0 Then RowIndex1 = 0
            If RowIndex2 < 0 Then Exit Sub

            Dim SelectString As String = "(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")"
            If RowIndex1 > RowIndex2 Then SelectString = "(RowIndex>=" & RowIndex2 & ")AND(RowIndex<=" & RowIndex1 & ")"
            If _Data Is Nothing Then Exit Sub
            Dim drs() As DataRow = _Data.Select(SelectString)
            If drs Is Nothing Then Exit Sub
            If drs.Length = 0 Then Exit Sub

            '--------------------------------------------------------------------
            Dim UnReItem As cEtaUnReDoItem = Nothing
            UnReItem = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data), Nothing, Nothing)
            For I As Integer = 0 To drs.Length - 1
                drs(I).Item("Height") = IIf(IsHide, -1, 0)
            Next
            drs = Nothing

            ' Changes are committed before the after-copy is taken for the undo step.
            _Data.AcceptChanges()
            _UnRedo.Store(UnReItem, mDataTable.Clone(_Data))
            '--------------------------------------------------------------------

        Catch ex As Exception
            mEEr.Report(ex, "GridCuocTC.ShowHideRows")
        End Try
    End Sub
#End Region

End Class
End Namespace
