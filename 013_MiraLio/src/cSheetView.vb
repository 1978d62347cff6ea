' Keeps the screen rectangle of each registered row and column, keyed by index, and uses them to
' find the row or column under a point, build cell and range rectangles, and paint a selection. A
' selected range is outlined by inverting pixels in the picture box's bitmap, and its row and
' column header cells are then repainted in the active colours. Rows are registered one at a time
' with RowAdd after RowClear. Columns are rebuilt all at once by SetColumns, or added one at a
' time with ColAdd. Both tables must describe the current view before any range rectangle is
' computed or drawn. The vertical and horizontal scroll maps translate, in both directions,
' between scroll positions and row or column indexes.
Imports BrameNix

Public Class cSheetView

    Public Property MyParent As Object
    ''' <summary>
    ''' Row index to Rectangle. Only rows passed to RowAdd are present, so any lookup has to cope
    ''' with a missing key.
    ''' </summary>
    Private _RowsRec As Hashtable = New Hashtable
    ''' <summary>
    ''' When above zero, an unregistered row at or after this index is treated as sitting at the
    ''' bottom of row StartDataRow - 1, with zero height.
    ''' </summary>
    Public StartDataRow As Integer = 0
    ''' <summary>
    ''' Highest index ever passed to RowAdd, and -1 while the table is empty. GetRowIndexFromY falls
    ''' back to it when no row contains y.
    ''' </summary>
    Public LastRowIndex As Integer = -1
    ''' <summary>
    ''' Width of the header strip at x = 0. Zero turns off row header drawing. The left band of the
    ''' selection outline skips pixel columns at or left of it.
    ''' </summary>
    Public RowHeaderWidth As Integer
    Private _ColsRec As Hashtable = New Hashtable
    ''' <summary>
    ''' Highest registered column index, -1 when none.
    ''' </summary>
    Public LastColumnIndex As Integer = -1
    ''' <summary>
    ''' Height of the header strip at y = 0. Zero turns off column header drawing. The selection
    ''' outline does not invert pixel rows at or above it.
    ''' </summary>
    Public ColumnHeaderHeight As Integer
    ''' <summary>
    ''' Columns before this index get zero width in SetColumns, so they collapse at the left edge.
    ''' </summary>
    Public StartColumnIndex As Integer = 0
    ''' <summary>
    ''' Header captions indexed by column index. While Nothing, headers show the text
    ''' ZentaLio.ABCHex builds from the index.
    ''' </summary>
    Public ColTitle() As String = Nothing

    Public DefaultGridColor As Color = Color.Black
    Public HeaderBackColor As Color = Color.FromArgb(239, 235, 222)

    Public HeaderGridColor As Color = Color.FromArgb(126, 125, 104)
    Public HeaderActiveBackColor As Color = Color.FromArgb(255, 192, 111)
    Public HeaderActiveGridColor As Color = Color.FromArgb(0, 0, 128)

    Public HeaderSelectedColor As Color = Color.FromArgb(0, 63, 144)
    ''' <summary>
    ''' Partly transparent, with alpha 150.
    ''' </summary>
    Public SelectedCloudColor As Color = Color.FromArgb(150, 182, 202, 234)

    Public ColumnTitleBackColor As Color = Color.FromArgb(238, 238, 238)
    ''' <summary>
    ''' Field initializers run in order, so the brush takes ColumnTitleBackColor's initial value.
    ''' Changing that colour later leaves the brush as it was.
    ''' </summary>
    Public ColumnTitleBGBrush As New SolidBrush(ColumnTitleBackColor)

    Public Sub RowClear()
        ' StartDataRow is left as it is, so the fallback in RowRec, RowTop and RowBottom still
        ' applies after a clear.
        _RowsRec = New Hashtable
        LastRowIndex = -1
    End Sub
    ''' <summary>
    ''' Counts registered rows, which can be fewer than LastRowIndex + 1 when indexes have gaps.
    ''' </summary>
    Public ReadOnly Property RowCount() As Integer
        Get
            If _RowsRec Is Nothing Then
                Return 0
            Else
                Return _RowsRec.Count
            End If
        End Get
    End Property
    Public Sub RowAdd(ByVal RowIndex As Integer, ByVal Rec As Rectangle)
        ' The first rectangle given for an index wins and later duplicates are silently ignored.
        ' LastRowIndex only ever grows.
        If Not _RowsRec.ContainsKey(RowIndex) Then
            _RowsRec.Add(RowIndex, Rec)
            LastRowIndex = Math.Max(LastRowIndex, RowIndex)
        End If
    End Sub
    ''' <summary>
    ''' Returning Nothing for this structure gives an all-zero Rectangle. For example, with
    ''' StartDataRow = 3, row 7 unregistered and row 2's Bottom at 60, the result is (0, 60, 0, 0).
    ''' </summary>
    Public Function RowRec(ByVal RowIndex As Integer) As Rectangle
        If Not _RowsRec.ContainsKey(RowIndex) Then
            If RowIndex >= StartDataRow And StartDataRow > 0 Then
                Return New Rectangle(0, _RowsRec.Item(StartDataRow - 1).Bottom, 0, 0)
            Else
                Return Nothing
            End If
        End If
        Return _RowsRec.Item(RowIndex)
    End Function
    ''' <summary>
    ''' Top and bottom share the same fallback, so an unregistered row at or after StartDataRow
    ''' reads as zero height at the bottom of row StartDataRow - 1. Any other missing row returns
    ''' DefaultValue.
    ''' </summary>
    Public Function RowTop(ByVal RowIndex As Integer,
                           Optional ByVal DefaultValue As Integer = -1) As Integer
        If Not _RowsRec.ContainsKey(RowIndex) Then
            If RowIndex >= StartDataRow Then
                If StartDataRow > 0 Then
                    Return _RowsRec.Item(StartDataRow - 1).Bottom
                Else
                    Return DefaultValue
                End If
            Else
                Return DefaultValue
            End If
        End If
        Return _RowsRec.Item(RowIndex).Top
    End Function
    Public Function RowBottom(ByVal RowIndex As Integer,
                               Optional ByVal DefaultValue As Integer = -1) As Integer
        If Not _RowsRec.ContainsKey(RowIndex) Then
            If RowIndex >= StartDataRow Then
                If StartDataRow > 0 Then
                    Return _RowsRec.Item(StartDataRow - 1).Bottom
                Else
                    Return DefaultValue
                End If
            Else
                Return DefaultValue
            End If
        End If
        Return _RowsRec.Item(RowIndex).Bottom
    End Function
    ''' <summary>
    ''' Has no StartDataRow fallback, so a missing row always yields DefaultValue.
    ''' </summary>
    Public Function RowHeight(ByVal RowIndex As Integer,
                              Optional ByVal DefaultValue As Integer = -1) As Integer
        If Not _RowsRec.ContainsKey(RowIndex) Then
            Return DefaultValue
        End If
        Return _RowsRec.Item(RowIndex).Height
    End Function
    ''' <summary>
    ''' Scans the keys in Hashtable order, which is unspecified. Both edges are inclusive, and
    ''' Rectangle.Bottom equals Top + Height. For a row with Top 20 and Height 18, the next row
    ''' starts at 38, so y = 38 matches whichever of the two is reached first.
    ''' </summary>
    Public Function GetRowIndexFromY(ByVal y As Integer,
                                     Optional ByVal DefaultValue As Integer = -1) As Integer
        Dim Rec As Rectangle
        Try
            '   Duyet bang Hashtable de tim RowIndex
            If _RowsRec.Count = 0 Then
                Return DefaultValue
            End If
            Dim KeyList(_RowsRec.Count - 1) As Integer
            _RowsRec.Keys.CopyTo(KeyList, 0)
            For i As Integer = 0 To KeyList.Length - 1
                Rec = _RowsRec.Item(KeyList(i))
                If Rec.Top <= y And Rec.Bottom >= y Then
                    Return KeyList(i)
                End If
            Next
            ' No row contains y, whether y lies above or below the rows, so the highest registered
            ' row is returned, not DefaultValue.
            Return LastRowIndex

        Catch ex As Exception
            mEEr.Report(ex, "cSheetView.GetRowIndexFromY", "", Nothing)
            ' An exception is reported and gives -1, whatever DefaultValue was passed.
            Return -1
        End Try
    End Function
    Public Sub ColClear()
        _ColsRec = New Hashtable
        LastColumnIndex = -1
    End Sub
    ''' <summary>
    ''' The RowHeaderWidth parameter hides the field of the same name, so the field is not updated
    ''' here. The height of 1 is a placeholder, because only horizontal extents are read. For
    ''' example, header 40, widths 50/60/70 and start 1 give column 0 at (40, width 0), column 1 at
    ''' (40, width 60) and column 2 at (100, width 70).
    ''' </summary>
    Public Sub SetColumns(ByVal Columns() As cColumn, ByVal RowHeaderWidth As Integer, ByVal iStartColumnIndex As Integer)
        Dim Rec As Rectangle
        Dim Left As Integer
        StartColumnIndex = iStartColumnIndex
        _ColsRec = New Hashtable
        If Columns IsNot Nothing Then
            Left = RowHeaderWidth
            For i As Integer = 0 To Columns.Length - 1
                If i < StartColumnIndex Then
                    Rec = New Rectangle(Left, 0, 0, 1)

                Else
                    Rec = New Rectangle(Left, 0, Columns(i).Width, 1)
                    Left += Columns(i).Width
                End If
                _ColsRec.Add(i, Rec)
            Next
            ' When Columns is Nothing, the table is emptied but LastColumnIndex keeps its previous
            ' value.
            LastColumnIndex = Columns.Length - 1
        End If
    End Sub
    ''' <summary>
    ''' Lays out columns the same way as the cColumn overload. A positive width is widened by
    ''' cColumn.hightScreen, while a zero width stays zero, so hidden columns keep no space.
    ''' </summary>
    Public Sub SetColumns(ByVal ColWidths() As Integer, ByVal RowHeaderWidth As Integer, ByVal iStartColumnIndex As Integer)
        Dim Rec As Rectangle
        Dim Left As Integer
        Dim iWidth As Integer
        StartColumnIndex = iStartColumnIndex
        _ColsRec = New Hashtable
        If ColWidths IsNot Nothing Then
            Left = RowHeaderWidth
            For i As Integer = 0 To ColWidths.Length - 1
                If i < StartColumnIndex Then
                    Rec = New Rectangle(Left, 0, 0, 1)
                Else
                    iWidth = ColWidths(i)
                    If iWidth > 0 Then
                        iWidth += cColumn.hightScreen
                    End If
                    Rec = New Rectangle(Left, 0, iWidth, 1)
                    Left += iWidth
                End If
                _ColsRec.Add(i, Rec)
            Next
            LastColumnIndex = ColWidths.Length - 1
        End If
    End Sub
    Public ReadOnly Property ColCount() As Integer
        Get
            If _ColsRec Is Nothing Then
                Return 0
            Else
                Return _ColsRec.Count
            End If
        End Get
    End Property
    ''' <summary>
    ''' Unlike RowAdd there is no duplicate check, so Hashtable.Add throws ArgumentException for an
    ''' index already present.
    ''' </summary>
    Public Sub ColAdd(ByVal ColIndex As Integer, ByVal Rec As Rectangle)
        _ColsRec.Add(ColIndex, Rec)
        LastColumnIndex = Math.Max(LastColumnIndex, ColIndex)
    End Sub
    ''' <summary>
    ''' A missing column gives an all-zero Rectangle.
    ''' </summary>
    Public Function ColRec(ByVal ColIndex As Integer) As Rectangle
        If Not _ColsRec.ContainsKey(ColIndex) Then
            Return Nothing
        End If
        Return _ColsRec.Item(ColIndex)
    End Function
    Public Function ColLeft(ByVal ColIndex As Integer,
                            Optional ByVal DefaultValue As Integer = -1) As Integer
        If Not _ColsRec.ContainsKey(ColIndex) Then
            Return DefaultValue
        End If
        Return _ColsRec.Item(ColIndex).Left
    End Function
    Public Function ColRight(ByVal ColIndex As Integer,
                            Optional ByVal DefaultValue As Integer = -1) As Integer
        If Not _ColsRec.ContainsKey(ColIndex) Then
            Return DefaultValue
        End If
        Return _ColsRec.Item(ColIndex).Right
    End Function
    Public Function ColWidth(ByVal ColIndex As Integer,
                             Optional ByVal DefaultValue As Integer = -1) As Integer
        If Not _ColsRec.ContainsKey(ColIndex) Then
            Return DefaultValue
        End If
        Return _ColsRec.Item(ColIndex).Width
    End Function
    ''' <summary>
    ''' Spans from the left of the first column to the right of the second, and zero-width columns
    ''' between them add nothing. For example, column 2 with Left 100 and column 4 with Right 280
    ''' give 180. A reversed or unregistered pair gives DefaultValue.
    ''' </summary>
    Public Function ColsWidth(ByVal ColIndex1 As Integer, ByVal ColIndex2 As Integer, Optional ByVal DefaultValue As Integer = 0) As Integer
        If ColIndex2 < ColIndex1 Then
            Return DefaultValue
        End If
        If Not _ColsRec.ContainsKey(ColIndex1) Then
            Return DefaultValue
        End If
        If Not _ColsRec.ContainsKey(ColIndex2) Then
            Return DefaultValue
        End If
        Return _ColsRec.Item(ColIndex2).Right - _ColsRec.Item(ColIndex1).Left
    End Function
    ''' <summary>
    ''' Edges are inclusive, as in GetRowIndexFromY.
    ''' </summary>
    Public Function GetColumnIndexFromX(ByVal x As Integer, Optional ByVal DefaultValue As Integer = -1) As Integer
        Dim Rec As Rectangle
        If _ColsRec.Count = 0 Then
            Return DefaultValue
        Else
            Dim KeyList(_ColsRec.Count - 1) As Integer
            _ColsRec.Keys.CopyTo(KeyList, 0)
            For i As Integer = 0 To KeyList.Length - 1
                Rec = _ColsRec.Item(KeyList(i))
                If Rec.Left <= x And Rec.Right >= x Then
                    Return KeyList(i)
                End If
            Next
            ' When x misses every column, the search walks back from the last column to the first
            ' with positive width. Missing columns read -1 and hidden ones read 0, so both are
            ' skipped. With LastColumnIndex at 0 this loop does not run and DefaultValue is
            ' returned.
            If LastColumnIndex > 0 Then
                For iColIndex As Integer = LastColumnIndex To 0 Step -1
                    If ColWidth(iColIndex) > 0 Then
                        Return iColIndex
                    End If
                Next
            End If
            Return DefaultValue
        End If
    End Function
    ''' <summary>
    ''' An unregistered row or column contributes zeros, or for rows the StartDataRow fallback, so
    ''' the result can have zero height or width.
    ''' </summary>
    Public Function GetRectangle(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Rectangle
        Dim RecRow As Rectangle = Me.RowRec(RowIndex)
        Dim RecCol As Rectangle = Me.ColRec(ColumnIndex)
        Return New Rectangle(RecCol.Left, RecRow.Top, RecCol.Width, RecRow.Height)
    End Function
    ''' <summary>
    ''' The top comes from the first row of the range that is registered, so a range partly scrolled
    ''' out of view starts at the first visible row. The bottom comes likewise from the last registered
    ''' row, and both end columns are looked up directly. Returns Nothing when no row of the range is
    ''' registered.
    ''' </summary>
    Public Function GetRectangle(ByVal Range As MiraLio.WelroVan.Range) As Rectangle
        If Range Is Nothing Then
            Return Nothing
        End If
        Dim _Row1, _Row2 As Rectangle
        Dim _Col1, _Col2 As Rectangle
        Dim tmpRowIndex As Integer = -1
        For i As Integer = 0 To Range.RowCount - 1
            If Me._RowsRec.ContainsKey(Range.RowIndex + i) Then
                tmpRowIndex = Range.RowIndex + i
                Exit For
            End If
        Next
        If tmpRowIndex = -1 Then
            Return Nothing
        End If
        _Row1 = _RowsRec.Item(tmpRowIndex)
        _Col1 = _ColsRec.Item(Range.ColumnIndex)
        Dim tmpLastRowIndex As Integer = tmpRowIndex
        ' The search walks back from the range's last row and stops at the first registered one.
        ' It cannot pass tmpRowIndex, which is known to exist. For example, range rows 5–12 with
        ' rows 8–30 registered give a top from row 8 and a bottom from row 12.
        For i As Integer = Range.RowIndex + Range.RowCount - 1 To tmpRowIndex Step -1
            If Me._RowsRec.ContainsKey(i) Then
                tmpLastRowIndex = i
                Exit For
            End If
        Next
        _Row2 = _RowsRec.Item(tmpLastRowIndex)
        _Col2 = _ColsRec.Item(Range.ColumnIndex + Range.ColumnCount - 1)
        Return New Rectangle(_Col1.Left, _Row1.Top, _Col2.Right - _Col1.Left, _Row2.Bottom - _Row1.Top)
    End Function
    Public Function InvertColorRectangle(ByRef bm As Bitmap, ByVal rec As Rectangle) As Boolean
        Return _InvertColorRectangle(bm, rec)
    End Function
    ''' <summary>
    ''' Outlines rec with bands about three pixels thick, centred on its edges, by inverting each
    ''' pixel with BrameNix.Converts.InvertColor. The top, bottom, left and right bands cover
    ''' separate pixels. Returns False only for an empty rectangle.
    ''' </summary>
    Private Function _InvertColorRectangle(ByRef bm As Bitmap, ByVal rec As Rectangle) As Boolean
        Dim iRow As Integer
        Dim iCol As Integer
        Dim Color As Color
        If rec.Width <= 0 Then
            Return False
        End If
        If rec.Height <= 0 Then
            Return False
        End If
        '   On top
        For iRow = rec.Top - 1 To rec.Top + 1
            If iRow > Me.ColumnHeaderHeight And iRow < bm.Height Then
                For iCol = rec.Left + 2 To rec.Right + 1
                    If iCol < bm.Width Then
                        Color = bm.GetPixel(iCol, iRow)
                        Color = BrameNix.Converts.InvertColor(Color)
                        bm.SetPixel(iCol, iRow, Color)
                    Else
                        Exit For
                    End If
                Next
            End If
        Next
        '   On bottom
        For iRow = rec.Bottom - 1 To rec.Bottom + 1
            If iRow < bm.Height Then
                For iCol = rec.Left + 2 To rec.Right - 4
                    If iCol < bm.Width Then
                        Color = bm.GetPixel(iCol, iRow)
                        Color = BrameNix.Converts.InvertColor(Color)
                        bm.SetPixel(iCol, iRow, Color)
                    Else
                        Exit For
                    End If
                Next
            End If
        Next
        '
        If rec.Height < 3 Then
            GoTo e_End
        End If
        'On left
        For iCol = rec.Left - 1 To rec.Left + 1
            If iCol > Me.RowHeaderWidth And iCol < bm.Width Then
                For iRow = rec.Top - 1 To rec.Bottom + 1
                    If iRow > Me.ColumnHeaderHeight Then
                        If iRow < bm.Height Then
                            Color = bm.GetPixel(iCol, iRow)
                            Color = BrameNix.Converts.InvertColor(Color)
                            bm.SetPixel(iCol, iRow, Color)
                        Else
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
        'On right
        For iCol = rec.Right - 1 To rec.Right + 1
            If iCol < bm.Width Then
                For iRow = rec.Top + 2 To rec.Bottom + 2
                    If iRow > Me.ColumnHeaderHeight Then
                        If iRow < bm.Height Then
                            Color = bm.GetPixel(iCol, iRow)
                            Color = BrameNix.Converts.InvertColor(Color)
                            bm.SetPixel(iCol, iRow, Color)
                        Else
                            Exit For
                        End If
                    End If
                Next
            Else
                Exit For
            End If
        Next
        '
        iRow = rec.Bottom - 3
        If iRow < bm.Height Then
            If rec.Right - 2 < bm.Width Then
                For iCol = rec.Right - 1 To rec.Right + 1
                    If iCol < bm.Width Then
                        Color = bm.GetPixel(iCol, iRow)
                        Color = BrameNix.Converts.InvertColor(Color)
                        bm.SetPixel(iCol, iRow, Color)
                    End If
                Next
            End If
        End If
        '
        '          ::::::::::
        '          ::    :::
        '          ::    ::
        '    ::::::::    ::
        '    :     ::     :
        '    :    :::     :
        '    :::::::::::::
        '----------------------------------------------------------

        iCol = rec.Right - 2
        If iCol < bm.Width Then
            If rec.Bottom - 2 < bm.Height Then
                For iRow = rec.Bottom - 2 To rec.Bottom + 2
                    If iRow < bm.Height Then
                        Color = bm.GetPixel(iCol, iRow)
                        Color = BrameNix.Converts.InvertColor(Color)
                        bm.SetPixel(iCol, iRow, Color)
                    Else
                        Exit For
                    End If
                Next
            End If
        End If
        iCol = rec.Right + 2
        If iCol < bm.Width Then
            If rec.Bottom - 2 < bm.Height Then
                For iRow = rec.Bottom - 2 To rec.Bottom + 2
                    If iRow < bm.Height Then
                        Color = bm.GetPixel(iCol, iRow)
                        Color = BrameNix.Converts.InvertColor(Color)
                        bm.SetPixel(iCol, iRow, Color)
                    Else
                        Exit For
                    End If
                Next
            End If
        End If
e_End:
        Return True
    End Function
    Public Sub DrawSelectedRowHeader(ByRef gr As Graphics, ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal StartRow As Integer, Optional ByVal IsSelect As Boolean = True)
        _DrawSelectedRowHeader(gr, RowIndex1, RowIndex2, StartRow, IsSelect)
    End Sub
    ''' <summary>
    ''' The two indexes may come in either order. Labels are stacked downward from the first row's
    ''' top by adding heights, so they assume the rows in between are laid out contiguously.
    ''' </summary>
    Private Sub _DrawSelectedRowHeader(ByRef gr As Graphics, ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal StartRow As Integer, Optional ByVal IsSelect As Boolean = True)
        Dim k As Integer
        Dim MyRowIndex As Integer
        Dim RowHeaderRec As Rectangle
        Dim tTop As Integer
        Dim tBottom As Integer
        Dim _Pen As Pen
        Try
            If Me.RowHeaderWidth = 0 Then
                Return
            End If
            Dim iRowIndex1 As Integer = RowIndex1
            Dim iRowIndex2 As Integer = RowIndex2
            If iRowIndex1 > iRowIndex2 Then
                iRowIndex1 = RowIndex2
                iRowIndex2 = RowIndex1
            End If
            ' Indexes up to 4 are exempt from these two checks. Above that, a range ending before
            ' StartRow draws nothing, and a range starting before it is clipped to start at
            ' StartRow.
            If iRowIndex2 > 4 And iRowIndex2 < StartRow Then
                Return
            End If
            If iRowIndex1 > 4 And iRowIndex1 < StartRow Then
                iRowIndex1 = StartRow
            End If

            tTop = RowTop(iRowIndex1)
            ' RowTop returns -1 for an unplaceable row, so a missing or zero top stops drawing
            ' here.
            If tTop <= 0 Then
                Return
            End If
            tBottom = RowBottom(iRowIndex2)
            If tBottom <= tTop Then
                Return
            End If
            ' The fill is inset one pixel from the left edge and from the row's top line, so that
            ' existing line is not painted over.
            RowHeaderRec = New Rectangle(1, tTop + 1, RowHeaderWidth - 1, tBottom - tTop - 1)
            If IsSelect Then
                _Pen = New Pen(Me.HeaderActiveGridColor)
                Using _Brush As New SolidBrush(Me.HeaderActiveBackColor)
                    gr.FillRectangle(_Brush, RowHeaderRec)
                End Using
            Else
                _Pen = New Pen(Me.HeaderGridColor)
                Using _Brush As New SolidBrush(Me.HeaderBackColor)
                    gr.FillRectangle(_Brush, RowHeaderRec)
                End Using
            End If
            gr.DrawLine(_Pen, RowHeaderWidth, tTop + 1, RowHeaderWidth, tBottom)
            '
            'Draw the Row index
            MyRowIndex = tTop
            ' Labels are 1-based, so row k shows k + 1. Rows past LastRowIndex or without a
            ' positive registered height are skipped and take no space. For example, rows 3–5,
            ' each 20 high, starting at y 60, are labelled 4, 5 and 6, with separators at 80, 100
            ' and 120.
            For i As Integer = iRowIndex1 To iRowIndex2
                k = i
                If k <= LastRowIndex Then
                    If RowHeight(k) > 0 Then
                        RowHeaderRec = New Rectangle(-2, MyRowIndex, RowHeaderWidth + 4, RowHeight(k))
                        gr.DrawString(k + 1, mFonts.HeaderFont, Brushes.Black, RowHeaderRec, mStringFormats.StrFormatBottomCenter)
                        MyRowIndex = MyRowIndex + RowHeight(k)
                        gr.DrawLine(_Pen, 1, MyRowIndex, RowHeaderWidth - 1, MyRowIndex)
                    End If
                End If
            Next
            _Pen.Dispose()
        Catch ex As Exception
            mEEr.Report(ex, "cSheetView.DrawSelectedRowHeader", "", Nothing)
        End Try
    End Sub
    Public Sub DrawSelectedColumnHeader(ByRef gr As Graphics, ByVal ColumnIndex1 As Integer, ByVal ColumnIndex2 As Integer, Optional ByVal IsSelect As Boolean = True)
        _DrawSelectedColumnHeader(gr, ColumnIndex1, ColumnIndex2, IsSelect)
    End Sub
    ''' <summary>
    ''' Mirrors the row header routine across columns. Here a left of 0 is still allowed, and
    ''' zero-width columns are skipped without advancing the x position.
    ''' </summary>
    Private Sub _DrawSelectedColumnHeader(ByRef gr As Graphics, ByVal ColumnIndex1 As Integer, ByVal ColumnIndex2 As Integer, Optional ByVal IsSelect As Boolean = True)
        Dim ColHeaderRec As Rectangle
        Dim _Pen As Pen
        Dim tLeft As Integer
        Dim tRight As Integer
        Dim MyColIndex As Integer
        Dim k, iColumnIndex1, iColumnIndex2 As Integer
        If ColumnHeaderHeight = 0 Then
            Return
        End If
        iColumnIndex1 = ColumnIndex1
        iColumnIndex2 = ColumnIndex2
        If iColumnIndex1 > iColumnIndex2 Then
            iColumnIndex1 = ColumnIndex2
            iColumnIndex2 = ColumnIndex1
        End If
        tLeft = ColLeft(iColumnIndex1)
        If tLeft < 0 Then
            Return
        End If
        tRight = ColRight(iColumnIndex2)
        If tRight <= tLeft Then
            Return
        End If

        ColHeaderRec = New Rectangle(tLeft + 1, 1, tRight - tLeft - 1, ColumnHeaderHeight - 1)
        If IsSelect Then
            _Pen = New Pen(Me.HeaderActiveGridColor)
            Using _Brush As New SolidBrush(Me.HeaderActiveBackColor)
                gr.FillRectangle(_Brush, ColHeaderRec)
            End Using
        Else
            _Pen = New Pen(Me.HeaderGridColor)
            Using _Brush As New SolidBrush(Me.HeaderBackColor)
                gr.FillRectangle(_Brush, ColHeaderRec)
            End Using
        End If
        gr.DrawLine(_Pen, tLeft + 1, Me.ColumnHeaderHeight, tRight, Me.ColumnHeaderHeight)
        MyColIndex = tLeft
        For iColIndex As Integer = iColumnIndex1 To iColumnIndex2
            k = iColIndex
            If ColWidth(k) > 0 Then
                ColHeaderRec = New Rectangle(MyColIndex, 0, ColWidth(k), ColumnHeaderHeight)
                If ColTitle Is Nothing Then
                    gr.DrawString(ZentaLio.ABCHex(k), mFonts.HeaderFont, Brushes.Black, ColHeaderRec, mStringFormats.StrFormatMiddleCenter)
                Else
                    ' ColTitle must have an entry for every index in the range.
                    gr.DrawString(ColTitle(k), mFonts.HeaderFont, Brushes.Black, ColHeaderRec, mStringFormats.StrFormatMiddleCenter)
                End If
                MyColIndex = MyColIndex + ColWidth(k)
                gr.DrawLine(_Pen, MyColIndex, 1, MyColIndex, ColumnHeaderHeight - 1)
            End If
        Next
        _Pen.Dispose()
    End Sub
    Public Sub DrawRangeSelected(ByRef Pic_Main As PictureBox, ByRef gr As Graphics, ByRef Range As WelroVan.Range, ByVal iStartRow As Integer, Optional ByVal IsSelect As Boolean = True, Optional ByVal ReGetRectangle As Boolean = True)
        _DrawRangeSelected(Pic_Main, gr, Range, iStartRow, IsSelect, ReGetRectangle)
    End Sub
    ''' <summary>
    ''' When ReGetRectangle is False, the rectangle cached in Range.Rectangle is reused as is,
    ''' without consulting the current row and column tables.
    ''' </summary>
    Private Sub _DrawRangeSelected(ByRef Pic_Main As PictureBox, ByRef gr As Graphics, ByRef Range As WelroVan.Range, ByVal iStartRow As Integer, Optional ByVal IsSelect As Boolean = True, Optional ByVal ReGetRectangle As Boolean = True)
        Dim bm As Bitmap
        Dim SelectRec As Rectangle
        If Range Is Nothing Then
            Return
        End If
        If Pic_Main.Image Is Nothing Then
            Return
        End If
        '------------------------------
        'Draw selected Range
        If ReGetRectangle Then
            SelectRec = Me.GetRectangle(Range)
            Range.Rectangle = SelectRec
        Else
            SelectRec = Range.Rectangle
        End If
        If SelectRec.Height > 0 And SelectRec.Width > 0 Then
            ' The inversion changes this bitmap in place. The caller's gr is then replaced,
            ' through ByRef, with a Graphics on the same image, so the header cells drawn next
            ' land on that bitmap.
            bm = Pic_Main.Image
            InvertColorRectangle(bm, SelectRec)
            Pic_Main.Image = bm
            gr = Graphics.FromImage(Pic_Main.Image)
        End If
        '------------------------------
        'Draw Selected column header cell
        If ColumnHeaderHeight > 0 Then
            If SelectRec.Width > 0 Then
                DrawSelectedColumnHeader(gr, Range.ColumnIndex, Range.ColumnIndex + Range.ColumnCount - 1, IsSelect)
            End If
        End If
        '------------------------------
        'Draw Selected row header cell
        If RowHeaderWidth > 0 Then
            If SelectRec.Height > 0 Then
                DrawSelectedRowHeader(gr, Range.RowIndex, Range.RowIndex + Range.RowCount - 1, iStartRow, IsSelect)
            End If
        End If
    End Sub
    '88888888888888888888888888888888888888888888888888888888
    '   Redraw row header cell
    '88888888888888888888888888888888888888888888888888888888
    Public Sub ReDrawRowHeaderCell(ByRef gr As Graphics, ByVal RowIndex As Integer, ByVal Top As Integer, ByVal RowHeaderWidth As Integer, ByVal Height As Integer)
        _ReDrawRowHeaderCell(gr, RowIndex, Top, RowHeaderWidth, Height)
    End Sub
    ''' <summary>
    ''' Repaints one row header in the unselected colours, with its label placed exactly as
    ''' _DrawSelectedRowHeader places it. The RowHeaderWidth parameter hides the field. A Height of
    ''' 0 draws nothing.
    ''' </summary>
    Private Sub _ReDrawRowHeaderCell(ByRef gr As Graphics, ByVal RowIndex As Integer, ByVal Top As Integer, ByVal RowHeaderWidth As Integer, ByVal Height As Integer)
        Dim RowHeaderRec As Rectangle
        If Height = 0 Then
            Return
        End If
        RowHeaderRec = New Rectangle(0, Top, RowHeaderWidth, Height)
        Using _Brush As New SolidBrush(Me.HeaderBackColor)
            gr.FillRectangle(_Brush, RowHeaderRec)
        End Using
        Using _Pen As New Pen(Me.HeaderGridColor)
            gr.DrawRectangle(_Pen, RowHeaderRec)
        End Using
        RowHeaderRec = New Rectangle(-2, Top, RowHeaderWidth + 4, Height)
        gr.DrawString(RowIndex + 1, mFonts.HeaderFont, Brushes.Black, RowHeaderRec, mStringFormats.StrFormatBottomCenter)
    End Sub
    ''' <summary>
    ''' Scroll position to row index, filled from each DataRow's "RowIndex" column in the order
    ''' given.
    ''' </summary>
    Public VScrollMap() As Integer

    ''' <summary>
    ''' The reverse of VScrollMap, mapping a row index to its scroll position.
    ''' </summary>
    Private _VScrollMapIndexes As New Hashtable
    Public Sub MakeVScrollMap(ByVal Rows() As System.Data.DataRow)
        _MakeVScrollMap(Rows)
    End Sub
    ''' <summary>
    ''' The array is sized for every row before filling. A repeated RowIndex value makes
    ''' Hashtable.Add throw. The error is then reported and the remaining slots stay 0.
    ''' </summary>
    Private Sub _MakeVScrollMap(ByVal Rows() As System.Data.DataRow)
        Try
            VScrollMap = Nothing
            _VScrollMapIndexes = New Hashtable
            If Rows Is Nothing Then
                Return
            End If
            If Rows.Length = 0 Then
                Return
            End If
            ReDim VScrollMap(Rows.Length - 1)
            For i As Integer = 0 To Rows.Length - 1
                VScrollMap(i) = Rows(i).Item("RowIndex")
                _VScrollMapIndexes.Add(VScrollMap(i), i)
            Next
        Catch ex As Exception
            mEEr.Report(ex, "cSheetView.MakeVScrollMap", "", Nothing)
        End Try
    End Sub
    Public ReadOnly Property VScrollMapLength() As Integer
        Get
            If VScrollMap Is Nothing Then
                Return 0
            End If
            Return VScrollMap.Length
        End Get
    End Property
    ''' <summary>
    ''' As the default property, an instance indexed by a row index returns that row's scroll
    ''' position, or -1 if the row is not in the map.
    ''' </summary>
    Default Public ReadOnly Property VScrollMapIndexes(ByVal RowIndex As Integer) As Integer
        Get
            If _VScrollMapIndexes Is Nothing Then
                Return -1
            End If
            If Not _VScrollMapIndexes.ContainsKey(RowIndex) Then
                Return -1
            End If
            Return _VScrollMapIndexes.Item(RowIndex)
        End Get
    End Property
    Public HScrollMap() As Integer
    Private _HScrollMapIndexes As New Hashtable

    Public Sub MakeHScrollMap(ByVal ColWidths() As cColumn)
        _MakeHScrollMap(ColWidths)
    End Sub
    ''' <summary>
    ''' Only columns with positive width get a scroll position, and the array grows one slot at a
    ''' time. Widths 50/0/70 give HScrollMap = {0, 2} and reverse entries 0→0 and 2→1. If every
    ''' width is zero, HScrollMap stays Nothing.
    ''' </summary>
    Private Sub _MakeHScrollMap(ByVal ColWidths() As cColumn)
        Dim j As Integer
        Try
            HScrollMap = Nothing
            _HScrollMapIndexes = New Hashtable
            If ColWidths Is Nothing Then
                Return
            End If
            If ColWidths.Length = 0 Then
                Return
            End If
            j = 0
            For i As Integer = 0 To ColWidths.Length - 1
                If ColWidths(i).Width > 0 Then
                    ReDim Preserve HScrollMap(j)
                    HScrollMap(j) = i
                    _HScrollMapIndexes.Add(i, j)
                    j = j + 1
                End If
            Next
        Catch ex As Exception
            mEEr.Report(ex, "cSheetView.MakeHScrollMap", "", Nothing)
        End Try
    End Sub
    Public Sub MakeHScrollMap(ByVal ColWidths() As Integer)
        _MakeHScrollMap(ColWidths)
    End Sub
    ''' <summary>
    ''' Same as the cColumn overload. Only the sign of each width matters here, and
    ''' cColumn.hightScreen is not added.
    ''' </summary>
    Private Sub _MakeHScrollMap(ByVal ColWidths() As Integer)
        Dim j As Integer
        Try
            HScrollMap = Nothing
            _HScrollMapIndexes = New Hashtable
            If ColWidths Is Nothing Then
                Return
            End If
            If ColWidths.Length = 0 Then
                Return
            End If
            j = 0
            For i As Integer = 0 To ColWidths.Length - 1
                If ColWidths(i) > 0 Then
                    ReDim Preserve HScrollMap(j)
                    HScrollMap(j) = i
                    _HScrollMapIndexes.Add(i, j)
                    j = j + 1
                End If
            Next
        Catch ex As Exception
            mEEr.Report(ex, "cSheetView.MakeHScrollMap", "", Nothing)
        End Try
    End Sub
    Public ReadOnly Property HScrollMapLength() As Integer
        Get
            If HScrollMap Is Nothing Then
                Return 0
            End If
            Return HScrollMap.Length
        End Get
    End Property
    ''' <summary>
    ''' Hidden or unknown columns return -1.
    ''' </summary>
    Public ReadOnly Property HScrollMapIndexes(ByVal ColIndex As Integer) As Integer
        Get
            If _HScrollMapIndexes Is Nothing Then
                Return -1
            End If
            If Not _HScrollMapIndexes.ContainsKey(ColIndex) Then
                Return -1
            End If
            Return _HScrollMapIndexes.Item(ColIndex)
        End Get
    End Property
End Class
