' Draws a spreadsheet-like grid into a bitmap shown in Pic_Main: lettered column headers, the
' title rows, and then the rows of the DataTable _Data from StartRow and StartColumn on. Draw is
' the central routine. The scroll bars, GotoCell and EndEdit change the view state and then call
' Draw again, and Draw finishes by letting SheetView paint RangeSelected. Each cell holds a
' serialized Range string, so cells are read with Range.FromStr and written back with ToStrX. A
' negative Height keeps a row out of the drawn rows (except HM and THM rows) and out of the
' vertical scroll map. Editing places txt_Focus over RangeSelected between BeginEdit and EndEdit
' or CancelEdit.
Imports MiraLio.EtaCont
Imports MiraLio.WelroVan
Imports MiraLio
Imports BrameNix
Partial Class GridTLThamTra
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar

    ''' <summary>
    ''' Draw rebuilds this bitmap and its Graphics on every call. The previous Graphics is disposed
    ''' first, and the previous image is disposed only after Pic_Main has been switched to the new
    ''' bitmap.
    ''' </summary>
    Private bmp As Bitmap
    Private gr As Graphics
    Private PicSize As Size

    ''' <summary>
    ''' Paste subtracts this value from a grid row index to find the row position inside _Data.Rows.
    ''' </summary>
    Friend StartDataRow As Integer 'Dòng bắt đẩu hiển thị dữ liệu
    ''' <summary>
    ''' While this is False, VScrollBar1_ValueChanged ignores scrolling.
    ''' </summary>
    Private MeLoadOK As Boolean 'Đánh dấu xem Màn hình đã đựơc nạp hay chưa
    ''' <summary>
    ''' Every entry counts toward the grid width. A width of 0 hides the column: it gets no header
    ''' letter, and MouseInColumnRight skips it.
    ''' </summary>
    Public ColWidths() As Integer

    Friend HeaderFont As Font
    Private HeaderGridPen As Pen
    Private SheetView As cSheetView

    ''' <summary>
    ''' These hold the positions of named columns. They drive cell merging in GetRange, alignment in
    ''' GetAlignment, the read-only State column and the blue text colour used when editing KL.
    ''' </summary>
    Friend ColIndex_State As Integer 'Cột trạng thái
    Friend ColIndex_STT As Integer
    Friend ColIndex_MSCV As Integer
    Friend ColIndex_TenCV As Integer
    Friend ColIndex_DVTinh As Integer
    Friend ColIndex_TenCK As Integer
    Friend ColIndex_KL As Integer
    Friend ColIndex_DGVL As Integer
    Friend ColIndex_HSM As Integer

    Private GridRec As Rectangle 'Vùng của Lưới
    ''' <summary>
    ''' Set by Draw to the last positive-width column whose right edge still lies inside the bitmap.
    ''' LastVisibleColumn ignores the edge and takes the last positive-width column from StartColumn
    ''' on.
    ''' </summary>
    Friend LastViewColumn As Integer 'Cột cuối cùng của vùng được nhìn thấy
    Friend LastVisibleColumn As Integer
    ''' <summary>
    ''' No code shown here resets this value, so it only grows across redraws.
    ''' </summary>
    Friend ViewDataRowCountMax As Integer 'Dòng cuối cùng nằm hoàn chỉnh trên Lưới - Giá trị lớn nhất trong quá trình vận hành
    Public RangeSelected As Range


    ''' <summary>
    ''' T is the running y position. It goes by reference into DrawDataRow, and after each row it is
    ''' compared with the picture height. Draw reads the final T back to size GridRec.
    ''' </summary>
    Private Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
        'Vẽ dữ liệu
        If _Data Is Nothing Then Return
        ' Rows are taken from StartRow on and sorted by RowIndex. Nhom groups TH and CH are
        ' dropped. Hidden rows (negative Height) are dropped too, except HM and THM rows, which
        ' are always drawn.
        Dim RowsView() As DataRow = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'CH')AND((Height>=0)OR(MSCV='HM')OR(MSCV='THM'))", "RowIndex")
        If RowsView Is Nothing Then Return
        If RowsView.Length = 0 Then Return

        Dim Left As Integer = RowHeaderWidth

        For I As Integer = 0 To RowsView.Length - 1
            DrawDataRow(gr, RowsView(I), T)
            ' If a row ends at or below the bottom of the picture, it counts as viewed and drawing
            ' stops. For example, when the row at I = 6 reaches the bottom, ViewDataRowCount
            ' becomes 7.
            If T >= Pic_Main.Height Then
                'Hết vùng để vẽ
                ViewDataRowCount = I + 1
                ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, ViewDataRowCount)
                Return
            Else
                ' While rows still fit, the count reported is the running maximum rather than the
                ' number drawn so far.
                ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, I + 1)
                ViewDataRowCount = ViewDataRowCountMax
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns False when startup has not finished, when the picture is too small, when _Data is
    ''' empty or when an exception occurs. The Finally block runs in every case, so the selection
    ''' and the edit box are refreshed even after an early return.
    ''' </summary>
    Public Function Draw() As Boolean
        'Vẽ Sheet
        If Not StartUpOK Then Return False
        Try
            PicSize = Pic_Main.Size
            ' The picture must be taller than the column header band, or there is no room for any
            ' row.
            If PicSize.Width < 1 Or PicSize.Height <= ColumnHeaderHeight Then Return False

            If gr IsNot Nothing Then gr.Dispose()
            ' The bitmap still shown in Pic_Main is not disposed here; it is released at the end,
            ' after the swap.
            If bmp IsNot Nothing AndAlso bmp IsNot Pic_Main.Image Then bmp.Dispose()
            bmp = New Bitmap(Pic_Main.Width, Pic_Main.Height)
            gr = Graphics.FromImage(bmp)
            gr.Clear(Color.White)
            gr.TextContrast = 10
            gr.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit

            SheetView.RowClear()

            ' Top is borrowed here as a total: it adds up the widths of all columns, including
            ' those scrolled off to the left.
            Dim Top As Integer = 0
            For I As Integer = 0 To ColWidths.Length - 1
                Top += ColWidths(I)
            Next
            GridRec.Width = Top

            ' From here on Top is the y cursor. The two title routines and DrawData each advance
            ' it by reference.
            Top = ColumnHeaderHeight
            Dim StartX As Integer = RowHeaderWidth
            ' Headers are drawn before the data checks. With no data, though, the method returns
            ' before the new bitmap is assigned to Pic_Main.
            DrawHeaders()
            If _Data Is Nothing Then Return False
            If _Data.Rows.Count = 0 Then Return False

            Draw_TieuDeBang(gr, Top)
            Draw_TieuDeCot(gr, Top)

            GridRec = New Rectangle(RowHeaderWidth, Top, GridRec.Width, 333)
            DrawData(gr, Top)
            ' The first rectangle is temporary. After the rows are drawn, its height becomes the
            ' distance the cursor has moved since the grid top.
            GridRec = New Rectangle(RowHeaderWidth, GridRec.Top, GridRec.Width, Top - GridRec.Top)

            Dim B As Rectangle
            ' Worked example: RowHeaderWidth 40, StartColumn 0 and widths 50, 0, 60 give separator
            ' lines at x = 90 and x = 150. Column 1 gets no letter and no line.
            For I As Integer = StartColumn To ColWidths.Length - 1
                If ColWidths(I) > 0 Then
                    StartX += ColWidths(I)
                    gr.DrawLine(HeaderGridPen, StartX, 1, StartX, ColumnHeaderHeight - 1)
                    B = New Rectangle(StartX - ColWidths(I), 0, ColWidths(I), ColumnHeaderHeight)
                    gr.DrawString(ABCHex(I), HeaderFont, Brushes.Black, B, mStringFormats.StrFormatMiddleCenter)
                    LastVisibleColumn = I

                    If StartX < bmp.Width Then
                        LastViewColumn = I
                    End If
                End If
            Next

            gr.DrawLine(HeaderGridPen, RowHeaderWidth, 0, RowHeaderWidth, ColumnHeaderHeight)


            Dim OldImage As Image = Pic_Main.Image
            ' The new image is assigned before the old one is disposed, so Pic_Main never holds a
            ' disposed image.
            Pic_Main.Image = bmp
            If OldImage IsNot Nothing AndAlso OldImage IsNot bmp Then OldImage.Dispose()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.Draw", "", Nothing)
            Return False
        Finally
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            If _IsEditing Then
                If Not RangeSelected Is Nothing Then
                    txt_Focus.Location = RangeSelected.Location
                    txt_Focus.Size = RangeSelected.Size
                End If
            End If
        End Try
    End Function


    ''' <summary>
    ''' Walks the rows that have a code in RowIndex order. An HM row opens a block, and the matching
    ''' THM row closes it. When the block has at least one visible row between them, both rows get
    ''' Height 0; otherwise both get -1, which keeps them out of the scroll map.
    ''' </summary>
    Private Sub AnHMRong()
        'Ẩn các dòng hạng mục rỗng (Chi phí)
        If _Data Is Nothing OrElse _Data.Rows.Count = 0 Then Return

        Dim R() As DataRow = _Data.Select("MSCV<>''", "RowIndex")
        ' With fewer than two coded rows, no HM/THM pair can exist.
        If R Is Nothing OrElse R.Length <= 1 Then Return

        Dim MSCV As String
        Dim Range As New Range(-1, -1, 0, 0)
        Dim RowHM As DataRow = Nothing
        Dim RowTHM As DataRow = Nothing
        Dim HasChild As Boolean = False

        For I As Integer = 0 To R.Length - 1
            MSCV = Converts.ToStr(R(I)!MSCV, "")
            ' The MSCV cell holds a serialized Range string. The code is its parsed Value, trimmed
            ' and upper-cased before it is compared.
            Range.FromStr(1, 1, MSCV)
            MSCV = Converts.ToStr(Range.Value, "").Trim.ToUpper
            If MSCV = "" Then Continue For

            If MSCV = "HM" Then
                'MSCV bình thường
                RowHM = R(I)
                HasChild = False
            ElseIf MSCV = "THM" Then
                RowTHM = R(I)
                If Not RowHM Is Nothing Then
                    RowHM!Height = IIf(HasChild, 0, -1)
                End If
                If Not RowTHM Is Nothing Then
                    RowTHM!Height = IIf(HasChild, 0, -1)
                End If
            Else
                ' Any other coded row with a non-negative Height counts as a visible child of the
                ' open block.
                If R(I)!Height >= 0 Then
                    'Lớp dưới đang hiển thị
                    HasChild = True
                End If
            End If
        Next

        R = Nothing
    End Sub

    ''' <summary>
    ''' Gives the left x of a column, counting from StartColumn. Columns at or before StartColumn
    ''' map to the row header edge. Example: RowHeaderWidth 40, StartColumn 2, widths(2) = 50 and
    ''' widths(3) = 70 give ColumnLeft(4) = 160.
    ''' </summary>
    Private Function ColumnLeft(ByVal ColIndex As Integer) As Integer
        If ColIndex < 0 Then Return RowHeaderWidth

        If ColIndex <= StartColumn Then Return RowHeaderWidth

        Dim L As Integer = RowHeaderWidth
        For I As Integer = StartColumn To ColIndex - 1
            L += ColWidths(I)
        Next

        Return L
    End Function
    ''' <summary>
    ''' Hit-tests a point and widens the cell to its merged area. Rows 0 to 2 span STT to HSM. In
    ''' rows 3 and 4, columns up to KL become a two-row cell. In row 3, columns right of KL become a
    ''' four-column block from DGVL. On failure the result is the invalid range (-1, -1).
    ''' </summary>
    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        'Phuong thuc de lay vung Range cua mot vi tri (Khuyen cao khong nen viet cac ham cu the giong nhu the nay, ma nen overload no ra, ben do co the truyen them dieu kien vao hoac tuy bien lai tuy theo muc dich su dung)
        Try
            Dim R As New Range(-1, -1, 1, 1)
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
            ElseIf R.ColumnIndex >= ColIndex_TenCV And R.ColumnIndex <= ColIndex_HSM Then
                Dim RowData As DataRow = Me(R.RowIndex)
                If Not RowData Is Nothing Then
                    'Dong Data
                    Dim v1 As String = Converts.ToStr(RowData!MSCV, "")
                    Dim R1 As New Range(-1, -1, 0, 0)
                    R1.FromStr(1, 1, v1)
                    v1 = Converts.ToStr(R1.Value, "").ToUpper
                    ' Rows whose code is HM, THM, Ñ, * or T* show one wide cell from TenCV to HSM.
                    If v1 = "HM" Or v1 = "THM" Or v1 = "Ñ" Or v1 = "*" Or v1 = "T*" Then
                        R.ColumnIndex = ColIndex_TenCV
                        R.ColumnCount = ColIndex_HSM - ColIndex_TenCV + 1
                    End If
                End If
            End If

            R.Rectangle = SheetView.GetRectangle(R)
            Return R
        Catch ex As Exception
            mEEr.Report(ex, "", "", Nothing)
            Return New Range(-1, -1, 1, 1)
        End Try

    End Function
    ''' <summary>
    ''' Returns the bounding range of both inputs; an invalid input yields the other one. Example:
    ''' rows 5 to 6 in column 2, together with row 8 in columns 1 to 3, give Range(5, 1, 4, 3).
    ''' </summary>
    Private Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        'Nổi Range
        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1
        Dim R3 As Range
        Dim Row1 As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim Row2 As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim Col1 As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim Col2 As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
        R3 = New Range(Row1, Col1, Row2 - Row1 + 1, Col2 - Col1 + 1)
        R3.Rectangle = SheetView.GetRectangle(R3)
        Return R3
    End Function
    ''' <summary>
    ''' Builds the pixel rectangle from the SheetView edges of the first and last cells. A missing
    ''' or invalid range gives an empty Rectangle.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As Range) As Rectangle
        'Phuong thuc tra ve mot Rectangle tu mot Range, viet san cho tien, khong the tai code
        If Range Is Nothing Then Return New Rectangle
        If Not Range.RangeOK Then Return New Rectangle
        Dim C1 As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim C2 As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim R1 As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim R2 As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(C1, R1, C2 - C1, R2 - R1)
    End Function
    ''' <summary>
    ''' Selects one cell. Negative indexes are ignored. Passing ReDraw False lets a caller change
    ''' more state before a single redraw.
    ''' </summary>
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Return
            If ColumnIndex < 0 Then Return
            RangeSelected = New Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.GotoCell", "", Nothing)
        End Try
    End Sub

    Private _ViewDataRowCount As Integer
    Public Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal Value As Integer)
            _ViewDataRowCount = Value
        End Set
    End Property

    Friend ScrollMap() As Integer
    ''' <summary>
    ''' Collects the RowIndex of each visible or Ñ row, growing the array by one slot per entry. A
    ''' hidden Ñ row jumps past the following rows up to the one whose RowIndex equals its DVTinh
    ''' number. If no such row exists, building stops.
    ''' </summary>
    Friend Sub RefreshScrollMap()
        Dim R() As DataRow = _Data.Select("(Height>-1) OR (MSCV='Ñ')", "RowIndex")
        If R Is Nothing OrElse R.Length = 0 Then Return
        Dim I2 As Integer = 0
        For I As Integer = 0 To R.Length - 1
            ReDim Preserve ScrollMap(I2)
            ScrollMap(I2) = R(I)!RowIndex
            I2 += 1
            If R(I)!MSCV = "Ñ" AndAlso R(I)!Height < 0 Then
                'Dong thu hai cua chi phi
                'Tim I cuoi cung
                Dim r1 As Integer = Converts.ToInt(R(I)!DVTinh, 0)
                Dim I1 As Integer
                Dim I0 As Integer = I
                Do
                    I1 = R(I)!RowIndex
                    Select Case I1
                        Case r1
                            Continue For
                        Case Is > r1
                            If I > I0 Then I = I - 1
                            Continue For
                    End Select
                    I += 1
                Loop While I <= R.Length - 1
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps each scroll position to the RowIndex of the row at that position among the rows with
    ''' Height &gt;= 0.
    ''' </summary>
    Private VScrollMap As Hashtable
    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Friend Sub InitScrollBar(Optional ByVal iStartRow As Integer = -1)
        If Not StartUpOK Then Return
        Try
            VScrollMap = New Hashtable
            If Not _Data Is Nothing AndAlso _Data.Rows.Count > 0 Then

                Dim R() As DataRow = _Data.Select("Height>=0", "RowIndex")
                If Not R Is Nothing AndAlso R.Length > 0 Then
                    For I As Integer = 0 To R.Length - 1
                        VScrollMap.Add(I, R(I)!RowIndex)
                    Next
                End If
            End If

            ' The bar is enabled only when at least five rows are mapped.
            VScrollBar1.Enabled = VScrollMap.Count >= 5
            ' The value is lowered under the lock before Maximum is reduced, so that this clamp
            ' does not trigger a scroll redraw. Any exception here is discarded silently.
            If VScrollBar1.Value > VScrollMap.Count - 1 Then
                Lock_VScrollBar1_ValueChanged = True
                VScrollBar1.Value = Math.Max(0, VScrollMap.Count - 1)
                Lock_VScrollBar1_ValueChanged = False
            End If
            VScrollBar1.Maximum = Math.Max(0, VScrollMap.Count - 1)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        Dim V As Integer = VScrollBar1.Value
        ' Integer division by 40 turns a standard 120-unit notch into three positions. Wheeling up
        ' (positive Delta) moves toward row 0, and the result is clamped to the bar's range.
        V = V - e.Delta \ 40
        If V > VScrollBar1.Maximum Then
            V = VScrollBar1.Maximum
        ElseIf V < 0 Then
            V = 0
        End If
        VScrollBar1.Value = V
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        ' The lock is set while InitScrollBar corrects the value itself.
        If Lock_VScrollBar1_ValueChanged Then Return

        Try
            If Not MeLoadOK Then Return
            If VScrollMap.Count = 0 Then Return
            If VScrollMap.ContainsKey(VScrollBar1.Value) Then
                ' An unmapped position keeps the current StartRow, but the grid is still redrawn.
                StartRow = VScrollMap(VScrollBar1.Value)
            End If
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        Try
            ' The bar's value is used directly as the first column drawn.
            StartColumn = HScrollBar1.Value
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaNC.HScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Private _IsEditing As Boolean
    Public ReadOnly Property IsEditing() As Boolean
        Get
            Return _IsEditing
        End Get
    End Property


    Private EditOnF2 As Boolean

    Private Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        ' Only the State column is read-only, on every row.
        Return ColumnIndex = ColIndex_State
    End Function


    ''' <summary>
    ''' Fails on a missing or locked selection, a negative index or the read-only State column.
    ''' Otherwise it overlays txt_Focus one pixel inside the selected cell and takes its font from
    ''' the cell's parsed Range; rows 3 and 4 use the bold base font instead.
    ''' </summary>
    Friend Function BeginEdit(Optional ByVal OnF2 As Boolean = False) As Boolean
        Try

            EditOnF2 = OnF2
            If RangeSelected Is Nothing Then Return False
            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False
            If RangeSelected.Lock Then Return False
            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

            Dim R As New Range(-1, -1, 0, 0)
            Dim v1 As String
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
                v1 = Converts.ToStr(Me(RangeSelected.RowIndex)(RangeSelected.ColumnIndex), "")
                R.FromStr(1, 1, v1)

                If RangeSelected.RowIndex = 3 Or RangeSelected.RowIndex = 4 Then
                    .Font = mFonts.BaseFonts_BaseBold
                Else
                    .Font = R.Font
                End If

                ' With F2 the box is loaded with the current value, and Double or Single values
                ' get Derchar as their decimal separator. Without F2 the box keeps whatever text
                ' it already holds.
                If OnF2 Then
                    Dim Obj As Object = R.Value
                    If Obj Is Nothing Then
                        Obj = ""
                    ElseIf Obj.GetType.ToString.EndsWith("Double") Or Obj.GetType.ToString.EndsWith("Single") Then
                        Obj = Obj.ToString
                        Obj = Obj.replace(".", Derchar)
                    End If

                    .Text = Obj
                End If
                .Width = RangeSelected.Width - 1
                .Height = RangeSelected.Height - 1
                ' The caret is placed after the last character so that typing appends.
                If .Text <> "" Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If

            End With
            _IsEditing = True
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.BeginEdit", "", Nothing)
            Return False
        End Try
    End Function
    Friend Function CancelEdit() As Boolean
        ' The box is moved just off the left edge rather than hidden. The text is dropped and the
        ' data is left unchanged.
        txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False
        txt_Focus.Text = ""
        Return True
    End Function
    Private Function GetCellValueFromText(ByVal txt As String, ByVal ColumnIndex As Integer) As Object
        Return txt
    End Function
    ''' <summary>
    ''' Returns True when no edit is active. Otherwise it re-parses the stored cell so that its
    ''' formatting survives, replaces only the value with the typed text, writes the serialized form
    ''' back and redraws. With no selection or no row, the edit flag is already cleared and False is
    ''' returned.
    ''' </summary>
    Friend Function EndEdit() As Boolean

        Dim OldValue As String
        If _IsEditing Then
            txt_Focus.Left = -txt_Focus.Width - 3
            _IsEditing = False
            If RangeSelected Is Nothing Then Return False

            Dim RowData As DataRow = Me(RangeSelected.RowIndex)
            If RowData Is Nothing Then Return False
            OldValue = Converts.ToStr(RowData(RangeSelected.ColumnIndex), "")
            Dim Rng As New Range(-1, -1, 0, 0)
            Rng.FromStr(1, 1, OldValue)

            Rng.Value = GetCellValueFromText(txt_Focus.Text, RangeSelected.ColumnIndex)
            RowData(RangeSelected.ColumnIndex) = Rng.ToStrX

            txt_Focus.Text = ""
            Draw()
            Return True
        Else
            Return True
        End If

    End Function

    Private Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        ' Rows 0 to 4 are the title and header rows, so they are always centred. Data rows are
        ' aligned by column.
        Select Case RowIndex
            Case 0, 1, 2, 3, 4
                Return HorizontalAlignment.Center
            Case Else
                If ColumnIndex = ColIndex_STT Or ColumnIndex = ColIndex_DVTinh Then
                    Return HorizontalAlignment.Center
                ElseIf ColumnIndex = ColIndex_State Or ColumnIndex = ColIndex_MSCV Or ColumnIndex = ColIndex_TenCV Or ColumnIndex = ColIndex_TenCK Then
                    Return HorizontalAlignment.Left
                Else
                    Return HorizontalAlignment.Right
                End If
        End Select

    End Function
    Public Sub Cut()
        Try
            Copy()
            ClearSelection()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.Cut", "", Nothing)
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
            mEEr.Report(ex, "GridGiaM.Copy", "", Nothing)
        End Try

    End Sub

    Public Sub Paste()

        Try
            Dim txt As String = Clipboard.GetText
            If txt = "" Then Return 'Khong co gi de dan ca
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub
            Dim R As Integer = RangeSelected.RowIndex
            Dim C As Integer = RangeSelected.ColumnIndex
            If R < 0 Then Exit Sub
            If C < 0 Then Exit Sub
            ' Lines are split on CRLF and cells on tabs; the paste starts at the selected cell.
            ' Example: "a<tab>b CRLF c<tab>d CRLF" writes a and b, then c and d, into two
            ' consecutive rows. Cells past the last column are dropped. A row past the end of
            ' _Data raises an error, which is reported, and rows already written stay changed.
            Dim RowData() As String = Split(txt, vbCrLf)
            Dim ColData() As String

            Dim MaxCol As Integer = 0
            For I As Integer = 0 To RowData.Length - 1
                ColData = Split(RowData(I), vbTab)
                MaxCol = Math.Max(MaxCol, ColData.Length)
                ' Skips a trailing single-cell line once earlier lines had several cells, or
                ' when it is empty. Clipboard text ending in CRLF leaves such a line.
                If I = RowData.Length - 1 AndAlso ColData.Length = 1 AndAlso (MaxCol > 1 OrElse ColData(0) = "") Then
                    'Dong cuoi cung, chi co mot Text
                    Exit For
                End If

                For J As Integer = 0 To ColData.Length - 1
                    If C + J > _Data.Columns.Count - 1 Then Exit For
                    _Data.Rows(R + I - StartDataRow)(C + J) = ColData(J)
                Next
            Next
            RowData = Nothing
            ColData = Nothing

        Catch ex As Exception
            mEEr.Report(ex, "GridTL.Paste", "", Nothing)
        End Try

    End Sub

    Public Sub ClearSelection(Optional ByVal WithoutReadOnlyCells As Boolean = True)
    End Sub

    Public Function Undo() As Boolean
        Return True
    End Function
    Public Function Redo() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Only applies in the header band. It returns the column whose right border lies within 2 px
    ''' of the mouse. A zero-width column reports the last positive-width column before it, because
    ''' both share the same border x.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Integer
        If ColWidths Is Nothing Then Return -1
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim L As Integer = RowHeaderWidth
        Dim ColumnRight As Integer = 0
        For I As Integer = StartColumn To ColWidths.Length - 1
            L += ColWidths(I)
            If ColWidths(I) > 0 Then
                ColumnRight = I
            End If
            If Math.Abs(L - p.X) < 3 Then
                Return ColumnRight
            End If
        Next
        Return -1
    End Function


End Class
