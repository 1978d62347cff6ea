' Renders a row-based data table onto an off-screen bitmap shown in Pic_Main, maps the scrollbars
' to a starting row and column, and edits cells through the txt_Focus overlay. Scroll handlers set
' StartRow or StartColumn and call Draw. Draw rebuilds the bitmap, draws headers and titles, then
' DrawData paints rows until the picture height is filled. Its Finally block repaints the
' selection and moves the edit box. BeginEdit and EndEdit move txt_Focus over RangeSelected and
' write its text back into _Data through Range serialization. GridTL_Load must run first: it
' configures SheetView and sets MeLoadOK.
Imports Zendaria.Zendaria.WelroVan

Partial Friend Class GridTL
    Inherits System.Windows.Forms.UserControl

    '--> Dữ liệu


    '----> Editing

#Region " ---> Private Methods "
    ''' <summary>
    ''' Takes rows at or after StartRow, excluding Nhom TH and CH, ordered by RowIndex. A row is
    ''' kept if its Height is non-negative or its MSCV is HM or THM. T is passed by reference to
    ''' DrawDataRow and checked after each row, so the loop stops at the first row that reaches
    ''' Pic_Main.Height.
    ''' </summary>
    Private Sub DrawData(ByRef gr As Graphics, ByRef T As Int32)
        If _Data Is Nothing Then Return
        Dim Rows() As DataRow = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'CH')AND((Height>=0)OR(MSCV='HM')OR(MSCV='THM'))", "RowIndex")
        If (Rows Is Nothing) OrElse (Rows.Length = 0) Then Return
        Dim Rec As Rectangle
        Dim B As Int32 = RowHeaderWidth
        For iRow As Int32 = 0 To Rows.Length - 1
            DrawDataRow(gr, Rows(iRow), T)
            ' If the third row reaches the bottom, ViewDataRowCount becomes 3. ViewDataRowCountMax
            ' keeps the largest count seen across draws.
            If T >= Pic_Main.Height Then
                ViewDataRowCount = iRow + 1
                ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, ViewDataRowCount)
                Return
            Else
                ' When every selected row fits, ViewDataRowCount takes the running maximum rather
                ' than the current count.
                ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, iRow + 1)
                ViewDataRowCount = ViewDataRowCountMax
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns False before startup, when the picture is too small, or when there is no data. It
    ''' returns True only after the new bitmap is shown. Every exit inside Try still runs Finally,
    ''' so the selection is redrawn and the edit box repositioned even on failure.
    ''' </summary>
    Function Draw() As Boolean
        If Not StartUpOK Then Return False
        Dim Rec As Rectangle

        Try
            PicSize = Pic_Main.Size
            ' The height must exceed the column header so at least one pixel row remains for data.
            If (PicSize.Width < 1) Or (PicSize.Height <= ColumnHeaderHeight) Then Return False
            ' The old image is kept and disposed only after the new bitmap is assigned, so
            ' Pic_Main never displays a disposed image.
            Dim OldBmp As Image = bmp
            bmp = New Bitmap(Pic_Main.Width, Pic_Main.Height)
            If Not (gr Is Nothing) Then gr.Dispose()
            gr = Graphics.FromImage(bmp)
            gr.Clear(Color.White)
            gr.TextContrast = 10
            gr.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
            SheetView.RowClear()

            ' Sums every column width, including zero-width hidden columns, to get the full grid
            ' width.
            Dim B As Int32 = 0
            For kx As Int32 = 0 To ColWidths.Length - 1
                B += ColWidths(kx)
            Next
            GridRec.Width = B
            ' L starts at the bottom of the column header and is passed by reference through the
            ' title and data routines. It ends as the bottom of the last drawn row.
            Dim L As Int32 = ColumnHeaderHeight
            B = RowHeaderWidth

            DrawHeaders()

            If _Data Is Nothing Then Return False
            If _Data.Rows.Count = 0 Then Return False

            Draw_TieuDeBang(gr, L)
            Draw_TieuDeCot(gr, L)

            GridRec = New Rectangle(RowHeaderWidth, L, GridRec.Width, 333)
            DrawData(gr, L)
            ' The grid height is recomputed from the grid top to the final L, so GridRec covers
            ' only what was actually drawn.
            GridRec = New Rectangle(RowHeaderWidth, GridRec.Top, GridRec.Width, L - GridRec.Top)

            ' Only columns with width above zero get a divider at their right edge and a centred
            ' ABCHex label. With RowHeaderWidth 40 and widths 50, 0, 60, dividers fall at 90 and
            ' 150 and column 1 is skipped. LastVisibleColumn ends as the last nonzero column;
            ' LastViewColumn ends as the last one whose right edge is inside the bitmap.
            For kx As Int32 = 0 To ColWidths.Length - 1
                If ColWidths(kx) > 0 Then
                    B += ColWidths(kx)
                    gr.DrawLine(HeaderGridPen, B, 1, B, ColumnHeaderHeight - 1)
                    Rec = New Rectangle(B - ColWidths(kx), 0, ColWidths(kx), ColumnHeaderHeight)
                    gr.DrawString(ABCHex(kx), HeaderFont, Brushes.Black, Rec, StrFormatMiddleCenter)
                    LastVisibleColumn = kx
                    If B < bmp.Width Then
                        LastViewColumn = kx
                    End If
                End If
            Next
            gr.DrawLine(HeaderGridPen, RowHeaderWidth, 0, RowHeaderWidth, ColumnHeaderHeight)
            Pic_Main.Image = bmp
            ' The identity check avoids disposing the bitmap now being displayed.
            If (Not OldBmp Is Nothing) AndAlso (Not OldBmp Is bmp) Then OldBmp.Dispose()
            Return True
        Catch ex As Exception
            EEr.EEr.Report(ex, "GridGiaM.Draw", "")
            Return False
        Finally
            ' Runs on every path through Try, so an active edit box keeps following RangeSelected
            ' after each redraw.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            If _IsEditing Then
                If (Not RangeSelected Is Nothing) Then
                    txt_Focus.Location = RangeSelected.Location
                    txt_Focus.Size = RangeSelected.Size
                End If
            End If
        End Try
    End Function
    ''' <summary>
    ''' Walks rows with a non-empty MSCV in RowIndex order. Each MSCV string is parsed with
    ''' Range.FromStr and its Value is compared in upper case. HM opens a block and THM closes it.
    ''' Both get Height 0 if any ordinary row since the HM had Height &gt;= 0, otherwise -1.
    ''' Example: HM, a row with Height -1, a row with Height 20, THM gives both markers 0.
    ''' </summary>
    Private Sub AnHMRong()
        If _Data Is Nothing Then Return
        If _Data.Rows.Count = 0 Then Return
        Dim Rows() As DataRow
        Rows = _Data.Select("MSCV<>''", "RowIndex")
        ' At least two marked rows are needed for an HM/THM pair.
        If (Rows Is Nothing) OrElse (Rows.Length <= 1) Then Return

        Dim FirstHM As DataRow = Nothing
        Dim LastHM As DataRow = Nothing
        Dim FirstVisibled As Boolean = False
        Dim R As Range = New Range(-1, -1, 0, 0)
        Dim s As String
        With R
            For Ir As Int32 = 0 To Rows.Length - 1
                s = Converts.ToStr(Rows(Ir).Item("MSCV"), "")
                .FromStr(1, 1, s)
                s = Converts.ToStr(R.Value, "").Trim.ToUpper
                If s = "" Then
                ElseIf s = "HM" Then
                    FirstHM = Rows(Ir)
                    FirstVisibled = False
                ElseIf s = "THM" Then
                    LastHM = Rows(Ir)
                    If Not (FirstHM Is Nothing) Then
                        FirstHM.Item("Height") = IIf(FirstVisibled = True, 0, -1)
                    End If
                    If Not (LastHM Is Nothing) Then
                        LastHM.Item("Height") = IIf(FirstVisibled = True, 0, -1)
                    End If
                Else
                    If Rows(Ir).Item("Height") >= 0 Then
                        FirstVisibled = True
                    End If
                End If

            Next
        End With
        Rows = Nothing
    End Sub
#End Region

#Region " ---> Event "

#End Region

#Region " ---> Navigat "
    ''' <summary>
    ''' Returns the x position of a column's left edge after horizontal scrolling. Columns at or
    ''' before StartColumn all map to RowHeaderWidth. With StartColumn 2, widths 50 and 60 for
    ''' columns 2 and 3, and RowHeaderWidth 40, column 4 starts at 150.
    ''' </summary>
    Private Function ColumnLeft(ByVal ColIndex As Int32) As Int32
        If ColIndex < 0 Then
            Return RowHeaderWidth
        ElseIf ColIndex <= StartColumn Then
            Return RowHeaderWidth
        Else
            Dim Left As Int32 = RowHeaderWidth
            For iCol As Int32 = StartColumn To ColIndex - 1
                Left += ColWidths(iCol)
            Next
            Return Left
        End If
    End Function
    ''' <summary>
    ''' Hit-tests a point through SheetView and widens the cell into the merged block it belongs to.
    ''' Rows 0 to 2 span ColIndex_STT to ColIndex_HSM. In rows 3 and 4, columns up to ColIndex_KL
    ''' become a two-row block starting at row 3. Other columns on row 3 become a four-column block
    ''' from ColIndex_DGVL. Any error yields an empty range at -1.
    ''' </summary>
    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        Try
            Dim R As Range = New Range(-1, -1, 1, 1)
            R.RowIndex = SheetView.GetRowIndexFromY(p.Y, -1)
            R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, -1)

            If R.RowIndex <= 2 Then
                R.ColumnIndex = ColIndex_STT
                R.ColumnCount = ColIndex_HSM - ColIndex_STT + 1
            ElseIf R.RowIndex <= 4 Then
                If R.ColumnIndex <= ColIndex_KL Then
                    R.RowIndex = 3
                    R.RowCount = 2
                ElseIf R.RowIndex = 3 Then
                    R.ColumnIndex = ColIndex_DGVL
                    R.ColumnCount = 4
                End If
            ElseIf (R.ColumnIndex >= ColIndex_TenCV) And (R.ColumnIndex <= ColIndex_HSM) Then
                Dim Row As DataRow = Me.Item(R.RowIndex)
                If Not (Row Is Nothing) Then
                    Dim s As String = Converts.ToStr(Row.Item("MSCV"), "")
                    Dim RR As Range = New Range(-1, -1, 0, 0)
                    RR.FromStr(1, 1, s)
                    s = Converts.ToStr(RR.Value, "").ToUpper
                    If (s = "HM") Or (s = "THM") Or (s = "Ñ") Or (s = "*") Or (s = "T*") Then
                        R.ColumnIndex = ColIndex_TenCV
                        R.ColumnCount = ColIndex_HSM - ColIndex_TenCV + 1
                    End If
                End If
            End If
            R.Rectangle = SheetView.GetRectangle(R)
            Return R
        Catch ex As Exception
            EEr.EEr.Report(ex, "", "")
            Return New Range(-1, -1, 1, 1)
        End Try
    End Function
    ''' <summary>
    ''' Returns the bounding range of two ranges; if one is invalid, the other is returned
    ''' unchanged. Example: R1 at row 5, column 2, and R2 covering rows 7 to 8 in column 4 give row
    ''' 5, column 2, 4 rows by 3 columns.
    ''' </summary>
    Private Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1

        Dim iRow As Int32 = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim BRow As Int32 = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim iCol As Int32 = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim RCol As Int32 = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)

        Dim R As Range
        R = New Range(iRow, iCol, BRow - iRow + 1, RCol - iCol + 1)
        R.Rectangle = SheetView.GetRectangle(R)
        Return R
    End Function
    ''' <summary>
    ''' Returns an empty Rectangle for a missing or invalid range. Otherwise it spans from the first
    ''' row and column's top-left edges to the last row and column's bottom-right edges.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As Zendaria.WelroVan.Range) As Rectangle
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing
        Dim Left As Int32 = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim Right As Int32 = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim Top As Int32 = SheetView.RowTop(Range.RowIndex, -1)
        Dim Bottom As Int32 = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(Left, Top, Right - Left, Bottom - Top)
    End Function
#End Region

#Region " ---> Public Functions "
    ''' <summary>
    ''' Negative indices are ignored without changing the selection. Passing ReDraw False lets a
    ''' caller move the selection without repainting.
    ''' </summary>
    Public Sub GotoCell(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Return
            If ColumnIndex < 0 Then Return
            RangeSelected = New Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)

            If ReDraw Then Draw()
        Catch ex As Exception
            EEr.EEr.Report(ex, "GridTL.GotoCell", "")
        End Try
    End Sub
#End Region

#Region " ---> Scroll "
    ''' <summary>
    ''' Builds ScrollMap, the RowIndex list of rows with Height above -1 or MSCV Ñ. For a hidden Ñ
    ''' row, DVTinh holds a target RowIndex and the rows up to it are skipped. On an exact match the
    ''' target row is also skipped. If a larger RowIndex is met first, Ir steps back so Next resumes
    ''' at that row. Running out of rows ends the map there.
    ''' </summary>
    Friend Sub RefreshScrollMap()
        Dim Rows() As DataRow = _Data.Select("(Height>-1) OR (MSCV='Ñ')", "RowIndex")
        If (Rows Is Nothing) OrElse (Rows.Length = 0) Then Return
        Dim MapIndex As Int32 = 0
        For Ir As Int32 = 0 To Rows.Length - 1
            ReDim Preserve ScrollMap(MapIndex)
            ScrollMap(MapIndex) = Rows(Ir).Item("RowIndex")
            MapIndex += 1
            If (Rows(Ir).Item("MSCV") = "Ñ") AndAlso (Rows(Ir).Item("Height") < 0) Then
                Dim RowIndex_VTinh As Int32 = Converts.ToInt(Rows(Ir).Item("DVTinh"), 0)
                Dim RowIndex_Current As Int32
                Dim Ir_Start As Int32 = Ir
                Do
                    RowIndex_Current = Rows(Ir).Item("RowIndex")
                    If RowIndex_Current = RowIndex_VTinh Then
                        Exit Do
                    ElseIf RowIndex_Current > RowIndex_VTinh Then
                        If Ir > Ir_Start Then Ir -= 1
                        Exit Do
                    End If
                    Ir += 1
                    If Ir > Rows.Length - 1 Then
                        Return
                    End If
                Loop
            End If
        Next
    End Sub

    ''' <summary>
    ''' VScrollMap maps scroll positions 0 to n-1 to the RowIndex of rows with Height &gt;= 0.
    ''' Scrolling is enabled only with at least five entries. Value is lowered before Maximum,
    ''' because a scrollbar Value may not exceed its Maximum.
    ''' </summary>
    Friend Sub InitScrollBar(Optional ByVal iStartRow As Integer = -1)
        If Not StartUpOK Then Return
        Try
            VScrollMap = New Hashtable
            If (_Data Is Nothing) OrElse (_Data.Rows.Count <= 0) Then
            Else
                Dim Rows() As DataRow = _Data.Select("Height>=0", "RowIndex")
                If (Not Rows Is Nothing) AndAlso (Rows.Length > 0) Then
                    For Ir As Int32 = 0 To Rows.Length - 1
                        VScrollMap.Add(Ir, Rows(Ir).Item("RowIndex"))
                    Next
                End If
            End If

            VScrollBar1.Enabled = VScrollMap.Count >= 5 'CanScroll
            If VScrollBar1.Value > VScrollMap.Count - 1 Then
                ' The lock keeps VScrollBar1_ValueChanged from redrawing while the value is
                ' clamped.
                Lock_VScrollBar1_ValueChanged = True
                VScrollBar1.Value = VScrollMap.Count - 1
                Lock_VScrollBar1_ValueChanged = False
            End If
            VScrollBar1.Maximum = VScrollMap.Count - 1

        Catch ex As Exception
            ' Releases the lock so a failure while clamping does not leave the scroll handler
            ' blocked.
            Lock_VScrollBar1_ValueChanged = False
        End Try
    End Sub
    ''' <summary>
    ''' Each 40 units of wheel delta move one position, so a 120-unit notch scrolls three rows. A
    ''' positive delta moves up, and the result is clamped to 0 through Maximum. Setting Value
    ''' raises ValueChanged, which redraws.
    ''' </summary>
    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel
        Dim V As Int32 = VScrollBar1.Value
        V -= e.Delta \ 40
        If V > VScrollBar1.Maximum Then
            V = VScrollBar1.Maximum
        ElseIf V < 0 Then
            V = 0
        End If
        VScrollBar1.Value = V
    End Sub
    ''' <summary>
    ''' Skipped while locked, before Load has finished, or when the map is empty. A position missing
    ''' from the map leaves StartRow unchanged but still redraws.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        If Lock_VScrollBar1_ValueChanged Then Return
        Try
            If Not MeLoadOK Then Return
            If VScrollMap.Count = 0 Then Return
            If VScrollMap.ContainsKey(VScrollBar1.Value) Then
                StartRow = VScrollMap(VScrollBar1.Value)
            End If
            Draw()
        Catch ex As Exception
            EEr.EEr.Report(ex, "GridTinhGiaM.VScrollBar1_ValueChanged", "")
        End Try
    End Sub
    ''' <summary>
    ''' The horizontal scrollbar value is used directly as the first displayed column index.
    ''' </summary>
    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        Try
            StartColumn = HScrollBar1.Value
            Draw()
        Catch ex As Exception
            EEr.EEr.Report(ex, "GridTinhGiaNC.HScrollBar1_ValueChanged", "")
        End Try
    End Sub
#End Region

#Region " ---> Editing "
    Public ReadOnly Property IsEditing() As Boolean
        Get
            Return _IsEditing
        End Get
    End Property
    ''' <summary>
    ''' Only the ColIndex_State column is read-only; the row index is not consulted.
    ''' </summary>
    Private Function IsReadOnlyCell(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32) As Boolean

        Return ColumnIndex = ColIndex_State
    End Function
    ''' <summary>
    ''' The stored cell string is parsed with FromStr so the editor takes the cell's font, except
    ''' rows 3 and 4, which use bold. Only with OnF2 is the current value loaded into the text box.
    ''' Otherwise any text already typed is kept. Double and Single values have "." replaced with
    ''' DerChar. The caret is placed at the end, and _IsEditing makes Draw keep the box aligned.
    ''' </summary>
    Friend Function BeginEdit(Optional ByVal OnF2 As Boolean = False) As Boolean
        Try
            EditOnF2 = OnF2                                 'True nếu đang nhập dữ liệu trực tiếp bằng theo chế độ Edit
            If RangeSelected Is Nothing Then Return False
            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False
            If RangeSelected.Lock Then Return False           'Nếu đối tượng bị khóa

            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then
                Return False
            Else
                Dim R As Range = New Range(-1, -1, 0, 0)
                With txt_Focus
                    If RangeSelected.ColumnIndex = ColIndex_KL Then
                        .ForeColor = Color.Blue
                    Else
                        .ForeColor = Color.Black
                    End If
                    .CharacterCasing = CharacterCasing.Normal
                    .Left = RangeSelected.Left + 1
                    .Top = RangeSelected.Top + 1
                    .BackColor = RangeSelected.BackColor

                    Dim VStr As String = Me.Item(RangeSelected.RowIndex).Item(RangeSelected.ColumnIndex)
                    R.FromStr(1, 1, VStr)
                    If (RangeSelected.RowIndex = 3) Or (RangeSelected.RowIndex = 4) Then
                        .Font = FontTimesBaseBold
                    Else
                        .Font = R.Font
                    End If
                    If OnF2 Then
                        Dim VV As Object = R.Value
                        If VV Is Nothing Then
                            VV = ""

                        ElseIf VV.GetType.ToString.EndsWith("Double") Or _
                                VV.GetType.ToString.EndsWith("Single") Then
                            VV = VV.ToString
                            VV = VV.replace(".", DerChar)
                        End If

                        .Text = VV
                    End If
                    .Width = RangeSelected.Width - 1
                    .Height = RangeSelected.Height - 1
                    If Not (.Text = "") Then
                        .SelectionStart = .Text.Length
                        .SelectionLength = 0
                    End If
                End With
                _IsEditing = True
                Return True
            End If
        Catch ex As Exception
            EEr.EEr.Report(ex, "GridGiaM.BeginEdit", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Hides the editor by moving it just left of the control's visible area and discards its text
    ''' without touching the data.
    ''' </summary>
    Friend Function CancelEdit() As Boolean
        txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False
        txt_Focus.Text = ""
        Return True
    End Function
    ''' <summary>
    ''' Returns the text unchanged, so ColumnIndex has no effect on the stored value.
    ''' </summary>
    Private Function GetCellValueFromText(ByVal txt As String, ByVal ColumnIndex As Int32) As Object
        Dim O As Object
        O = txt
        Return O
    End Function
    ''' <summary>
    ''' Re-parses the cell's stored string so its formatting survives, replaces only its Value with
    ''' the edited text, writes it back with ToStrX, and redraws. Editing state is cleared before
    ''' the row lookup, so a missing row returns False with the edit already ended. When not
    ''' editing, it returns True with no change.
    ''' </summary>
    Friend Function EndEdit() As Boolean
        If _IsEditing Then
            txt_Focus.Left = -txt_Focus.Width - 3
            _IsEditing = False
            If RangeSelected Is Nothing Then Return False
            Dim Row As DataRow = Me.Item(RangeSelected.RowIndex)
            If Row Is Nothing Then Return False
            Dim s As String = Row.Item(RangeSelected.ColumnIndex)
            Dim R As Range = New Range(-1, -1, 0, 0)
            R.FromStr(1, 1, s)
            R.Value = GetCellValueFromText(txt_Focus.Text, RangeSelected.ColumnIndex)
            Row.Item(RangeSelected.ColumnIndex) = R.ToStrX
            txt_Focus.Text = ""
            Draw()
            Return True
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Rows 0 to 4 are always centred. Below them, alignment depends on the column and falls back
    ''' to right for any column not listed.
    ''' </summary>
    Private Function GetAlignment(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32) As HorizontalAlignment
        Select Case RowIndex
            Case 0 To 4
                Return HorizontalAlignment.Center
        End Select
        Select Case ColumnIndex
            Case ColIndex_STT, ColIndex_DVTinh
                Return HorizontalAlignment.Center
            Case ColIndex_State, ColIndex_MSCV, ColIndex_TenCV, ColIndex_TenCK
                Return HorizontalAlignment.Left
        End Select
        Return HorizontalAlignment.Right
    End Function
#End Region

#Region " ---> Public Methods "
    Public Sub Cut()
        Try
            Copy()
            ClearSelection(True)
        Catch ex As Exception
            EEr.EEr.Report(ex, "GridTL.Cut", "")
        End Try
    End Sub
    Public Sub Copy()
        Try
            If RangeSelected Is Nothing Then Return
            If RangeSelected.RowIndex < 0 Then Return
            If RangeSelected.ColumnIndex < 0 Then Return
            If RangeSelected.RowCount < 1 Then Return
            If RangeSelected.ColumnCount < 1 Then Return

        Catch ex As Exception
            EEr.EEr.Report(ex, "GridGiaM.Copy", "")
        End Try
    End Sub
    ''' <summary>
    ''' Clipboard text is split into lines by CRLF and cells by tab, then written from the selected
    ''' cell. A grid row maps to a _Data row by subtracting StartDataRow. Cells past the last data
    ''' column are dropped. No redraw follows. A target row beyond the table throws into the Catch,
    ''' and rows already written stay.
    ''' </summary>
    Public Sub Paste()
        Try
            Dim s As String = Clipboard.GetText
            If s = "" Then Return
            If RangeSelected Is Nothing Then Return
            If RangeSelected.RowIndex < 0 Then Return
            Dim iRow As Int32 = RangeSelected.RowIndex
            Dim iCol As Int32 = RangeSelected.ColumnIndex
            If iRow < 0 Then Return
            If iCol < 0 Then Return
            Dim Rows() As String = Split(s, vbCrLf)
            Dim Child() As String
            Dim MaxCol As Int32 = 0
            For ir As Int32 = 0 To Rows.Length - 1
                Child = Split(Rows(ir), vbTab)
                MaxCol = Math.Max(MaxCol, Child.Length)
                ' Drops the empty trailing line left by text ending in CRLF. For example,
                ' "1\t2\r\n3\t4\r\n" yields three lines and the last one is not written.
                If ir = Rows.Length - 1 Then
                    If (Child.Length = 1) AndAlso ((MaxCol > 1) OrElse (Child(0) = "")) Then Exit For
                End If
                For ic As Int32 = 0 To Child.Length - 1
                    If iCol + ic > _Data.Columns.Count - 1 Then Exit For
                    _Data.Rows(iRow + ir - StartDataRow).Item(iCol + ic) = Child(ic)
                Next
            Next
            Rows = Nothing
            Child = Nothing

        Catch ex As Exception
            EEr.EEr.Report(ex, "GridTL.Paste", "")
        End Try
    End Sub
    Public Sub ClearSelection(Optional ByVal WithoutReadOnlyCells As Boolean = True)
        Try
        Catch ex As Exception
            EEr.EEr.Report(ex, "GridGiaM.ClearSelection", "")
        End Try
    End Sub
    Public Function Undo() As Boolean
        Return True
    End Function
    Public Function Redo() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Within the column header, returns the last visible column whose right edge lies within 2
    ''' pixels of x, or -1. Edges are summed from column 0 starting at RowHeaderWidth. A zero-width
    ''' column shares the previous edge, so it reports the column before it.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Int32
        If ColWidths Is Nothing Then Return -1
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim R As Int32 = RowHeaderWidth
        Dim LastVisible As Int32 = 0
        For kx As Int32 = 0 To ColWidths.Length - 1
            R += ColWidths(kx)
            If ColWidths(kx) > 0 Then LastVisible = kx

            If Math.Abs(R - p.X) < 3 Then
                Return LastVisible
            End If
        Next
        Return -1
    End Function
#End Region

    ''' <summary>
    ''' Passes header sizes, StartDataRow and column widths to SheetView before any hit-testing or
    ''' drawing. It also moves txt_Focus out of view. If a step throws, MeLoadOK stays False and the
    ''' vertical scroll handler does nothing.
    ''' </summary>
    Private Sub GridTL_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Pic_Main.BackColor = Color.White
            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
            CMS_Grid.Renderer = New clsMenuRenderer
            CMS_State.Renderer = New clsMenuRenderer

            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            txt_Focus.BorderStyle = System.Windows.Forms.BorderStyle.None
            txt_Focus.Multiline = True
            txt_Focus.Left = -txt_Focus.Width - 3
            MeLoadOK = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Draws a silver line along the top edge of the bottom panel.
    ''' </summary>
    Private Sub pn_Bottom_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        e.Graphics.DrawLine(Pens.Silver, 0, 0, pn_Bottom.Width, 0)
    End Sub
End Class
