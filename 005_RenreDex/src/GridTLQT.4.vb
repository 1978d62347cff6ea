' Part of a grid user control that works out the screen position of columns and rows, reads and
' writes cell values in TLData, and paints group rows and small glyphs. Column positions are
' summed from StartColumn, so columns left of it count as scrolled away. Row positions come from
' the RowTops and RowHeights arrays: slots 0 to 4 always hold rows 0 to 4, and the later slots
' hold the rows from StartRow onward. CreateExpandCollapseImage must run before
' DrawTLDataGroupRow, which draws those images. Each group row drawn records its toggle box
' through ExpandRecAdd, and ExpandRecsMouseOn later hit-tests the pointer against those boxes.
Option Explicit On
Imports BrameNix

Imports MiraLio.WelroVan
Imports RenreDex.Zendaria.EtaGraphics
Imports MiraLio

Partial Public Class GridTLQT
    Inherits UserControl
    ''' <summary>
    ''' Returns the x coordinate of a column's right edge, or -1 when the column lies left of
    ''' StartColumn. An index past the end is treated as the last column. For example, with
    ''' RowHeaderWidth 40, StartColumn 2 and widths 50 and 60 for columns 2 and 3, ColumnRight(3) is
    ''' 40+50+60 = 150.
    ''' </summary>
    Friend ReadOnly Property ColumnRight(ByVal ColumnIndex As Integer) As Integer
        Get
            If ColumnIndex < StartColumn Then Return -1
            If ColumnIndex > Columns.Length - 1 Then ColumnIndex = Columns.Length - 1
            Dim R As Integer = RowHeaderWidth
            For I As Integer = StartColumn To ColumnIndex
                R += Columns(I).Width
            Next
            Return R
        End Get
    End Property

    ''' <summary>
    ''' Slots 0 to 4 map directly to rows 0 to 4. Rows from 5 up to StartRow-1 are scrolled out, so
    ''' they get the bottom of slot 4. Any other row goes to slot RowIndex-StartRow+5, so with
    ''' StartRow 20, row 22 reads slot 7. A row beyond the last slot returns the bottom edge of the
    ''' last slot, and any exception is reported and gives -1.
    ''' </summary>
    Friend ReadOnly Property RowTop(ByVal RowIndex As Integer) As Integer
        Get
            Try
                If RowIndex < 0 Then Return -1
                If RowIndex < 5 Then Return RowTops(RowIndex)
                If RowIndex < StartRow Then Return RowTops(4) + RowHeights(4)
                RowIndex = RowIndex - StartRow + 5
                If RowIndex < 0 Then Return RowTops(4) + RowHeights(4)
                If RowIndex > RowHeights.Length - 1 Then
                    RowIndex = RowHeights.Length - 1
                    Return RowTops(RowIndex) + RowHeights(RowIndex)
                End If
                Return RowTops(RowIndex)
            Catch ex As Exception
                mEEr.Report(ex, "GridTLQT.RowTop: RowIndex=" & RowIndex & " RowTops=" & ArrayInt2Str(RowTops, ","), "", Nothing)
                Return -1
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Uses the same slot mapping as RowTop but returns top plus height. It also returns -1 when
    ''' RowTops has not been built yet.
    ''' </summary>
    Friend ReadOnly Property RowBottom(ByVal RowIndex As Integer) As Integer
        Get
            Try
                If RowTops Is Nothing Then Return -1
                If RowIndex < 0 Then Return -1
                If RowIndex < 5 Then Return RowTops(RowIndex) + RowHeights(RowIndex)
                If RowIndex < StartRow Then Return RowTops(4) + RowHeights(4)
                RowIndex = RowIndex - StartRow + 5
                If RowIndex < 0 Then Return RowTops(4) + RowHeights(4)
                If RowIndex > RowHeights.Length - 1 Then RowIndex = RowHeights.Length - 1
                Return RowTops(RowIndex) + RowHeights(RowIndex)
            Catch ex As Exception
                mEEr.Report(ex, "GridTLQT.RowBottom: RowIndex=" & RowIndex & " RowTops=" & ArrayInt2Str(RowTops, ",") & " RowHeights=" & ArrayInt2Str(RowHeights, ","), "", Nothing)
                Return -1
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Paints a row header with the 1-based row number at the bottom centre. A zero-height row is
    ''' skipped so no empty rectangle is drawn.
    ''' </summary>
    Private Sub ReDrawRowHeaderCell(ByRef gr As Graphics, ByVal RowIndex As Integer, ByVal Top As Integer, ByVal RowHeaderWidth As Integer, ByVal Height As Integer)
        If Height = 0 Then Exit Sub
        Dim R As New Rectangle(0, Top, RowHeaderWidth, Height)
        Using HeaderBrush As New SolidBrush(HeaderBackColor)
            gr.FillRectangle(HeaderBrush, R)
        End Using
        Using HeaderPen As New Pen(HeaderGridColor)
            gr.DrawRectangle(HeaderPen, R)
        End Using
        ' Widens the text box by 2 px on each side so wide numbers are not clipped by the header
        ' border.
        R.Inflate(2, 0)
        gr.DrawString(RowIndex + 1, mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
    End Sub
    ''' <summary>
    ''' Indexes TLData by row, then reads or writes the item at the column index.
    ''' </summary>
    Public Property CellValue(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
        Get
            Return TLData(RowIndex).Item(ColumnIndex)
        End Get
        Set(ByVal value)
            TLData(RowIndex).Item(ColumnIndex) = value
        End Set
    End Property

    Friend Property CellValue(ByVal Range As Range)
        Get
            Return TLData(Range.RowIndex).Item(Range.ColumnIndex)
        End Get
        Set(ByVal value)
            TLData(Range.RowIndex).Item(Range.ColumnIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Draws a horizontal bar onto the picture box's image to form the expand glyph. A copy of it
    ''' with an added vertical bar becomes the collapse glyph, a plus sign.
    ''' </summary>
    Private Sub CreateExpandCollapseImage()
        Img_Expand = Pic_ExpandBG.Image
        Dim gr As Graphics = Graphics.FromImage(Img_Expand)
        gr.DrawLine(Pens.Black, 2, 4, 6, 4)
        gr.Dispose()

        Img_Collapse = New Bitmap(Img_Expand)
        gr = Graphics.FromImage(Img_Collapse)
        gr.DrawLine(Pens.Black, 4, 2, 4, 6)
        gr.Dispose()
    End Sub
    ''' <summary>
    ''' An array that was never allocated counts as empty, so callers need no null check.
    ''' </summary>
    Private ReadOnly Property ExpandRecCount() As Integer
        Get
            If ExpandRecs Is Nothing Then Return 0
            Return ExpandRecs.Length
        End Get
    End Property
    ''' <summary>
    ''' Grows the array by exactly one slot with ReDim Preserve and stores the rectangle at the new
    ''' last index.
    ''' </summary>
    Private Sub ExpandRecAdd(ByVal Rec As Rectangle)
        Dim iCount As Integer = ExpandRecCount
        ReDim Preserve ExpandRecs(iCount)
        ExpandRecs(iCount) = Rec
    End Sub
    ''' <summary>
    ''' Returns True as soon as the point lies in any recorded toggle box, and False when none are
    ''' recorded.
    ''' </summary>
    Private Function ExpandRecsMouseOn(ByVal p As Point) As Boolean
        Dim iCount As Integer = ExpandRecCount
        If iCount > 0 Then
            For i As Integer = 0 To iCount - 1
                If PointInRectangle(p, ExpandRecs(i)) Then Return True
            Next
        End If
        Return False
    End Function

#Region "DrawTL, PhiMoiGioi, DuTruThem, RSDuToan"

    ''' <summary>
    ''' Paints one group row, then returns its drawn height through rHeight. When the group is
    ''' collapsed, it also sets GotoRow to the row after the group's last row (DVTinh), so the
    ''' caller can skip the group's children.
    ''' </summary>
    Public Sub DrawTLDataGroupRow(ByRef gr As Graphics, ByRef DR As DataRow, ByVal Top As Integer, ByRef rHeight As Integer, ByRef GotoRow As Integer)
        Try
            Dim TextBrush As SolidBrush = Brushes.Black
            rHeight = ToInt(DR("Height"))
            ' A negative stored Height marks a collapsed group. This is read before rHeight is
            ' overwritten by the text measurement below.
            Dim bExpand As Boolean = rHeight >= 0

            Dim GroupLevel As Integer = ToInt(DR("STT"))
            Dim Text As String = ToStr(DR("TenCV"))
            If Text <> "" Then
                ' The measurement runs while column 3 is temporarily marked visible, and its
                ' earlier visibility is restored right after.
                Dim bKhoiLuongVisible As Boolean = Columns(3).Visible
                Columns(3).Visible = True
                ' Wraps the text to GroupDrawWidth within a 100 px layout height. The Single
                ' result is converted to Integer on assignment.
                rHeight = gr.MeasureString(Text, mFonts.CellFont, New SizeF(GroupDrawWidth, 100)).Height
                Columns(3).Visible = bKhoiLuongVisible
            End If
            If rHeight < DefaultRowHeight Then rHeight = DefaultRowHeight
            Dim GroupBrush As SolidBrush
            ' Levels 0 to 3 use their own colour, and any deeper level uses the last entry of
            ' GroupColor.
            Select Case GroupLevel
                Case 0 : GroupBrush = New SolidBrush(AppMain.GroupColor(0))
                Case 1 : GroupBrush = New SolidBrush(AppMain.GroupColor(1))
                Case 2 : GroupBrush = New SolidBrush(AppMain.GroupColor(2))
                Case 3 : GroupBrush = New SolidBrush(AppMain.GroupColor(3))
                Case Else : GroupBrush = New SolidBrush(AppMain.GroupColor(AppMain.GroupColor.Length - 1))
            End Select

            ' Inset by 1 px at the top and left so the fill does not cover the grid lines drawn
            ' afterwards.
            Dim R As New Rectangle(RowHeaderWidth + 1, Top + 1, LastColumnRight - RowHeaderWidth - 1, rHeight - 1)
            gr.FillRectangle(GroupBrush, R)
            GroupBrush.Dispose()

            Dim RowIndex As Integer = ToInt(DR("RowIndex"))
            Dim DVTinh As Integer = ToInt(DR("DVTinh"))
            Dim _RowFormats() As Range = Me.RowFormats(RowIndex)

            ' Text holds the row index as a string, so Text + 1 below adds numerically and draws
            ' the 1-based row number.
            Text = RowIndex
            R = New Rectangle(-2, Top, RowHeaderWidth + 4, rHeight)
            gr.DrawString(Text + 1, mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
            gr.DrawLine(AppMain.GridPen, 1, Top, LastColumnRight, Top)
            gr.DrawLine(AppMain.GridPen, 1, Top + rHeight, LastColumnRight, Top + rHeight)
            Dim Left As Integer = RowHeaderWidth
            If Columns(0).Width > 0 Then
                Left += Columns(0).Width
                gr.DrawLine(AppMain.GridPen, Left, Top, Left, Top + rHeight)
            End If
            ' A 9x9 toggle box indented 9 px per level. At level 2, for example, it starts 25 px
            ' right of column 0's edge.
            R = New Rectangle(Left + 7 + GroupLevel * 9, Top + 4, 9, 9)
            Me.ExpandRecAdd(R)
            If bExpand Then
                gr.DrawImage(Img_Expand, R.Location)
            Else
                gr.DrawImage(Img_Collapse, R.Location)
                ' DVTinh is the group's last row index, so the row after it is the next row to
                ' draw.
                GotoRow = ToInt(DR("DVTinh")) + 1
            End If
            R = New Rectangle(R.Right + 4, Top + 2, GroupDrawWidth, rHeight - 2)
            Text = ToStr(DR("TenCV"))

            If Text <> "" Then
                ' Uses the font set for column 3 in this row's formats.
                gr.DrawString(Text, _RowFormats(3).Font, Brushes.Black, R)
            End If

            'Draw ThanhTien
            Left = ColumnLeft(17)
            ' Draws the left edge of each column from 17 to 23. The line after the loop adds the
            ' right edge of column 23, giving eight lines in all.
            For i As Integer = 17 To 23
                gr.DrawLine(AppMain.GridPen, Left, Top, Left, Top + rHeight)
                Left += Columns(i).Width
            Next
            gr.DrawLine(AppMain.GridPen, Left, Top, Left, Top + rHeight)
            'Draw TongNhom
            If AppMain.TL_HienThiTongNhom Then
                Dim GroupWhere As String = "(RowIndex>" & RowIndex & ") AND (RowIndex<=" & DVTinh & ")"
                If GroupLevel > 0 Then
                    GroupWhere &= "AND(STT='" & (GroupLevel - 1) & "')"
                End If
                Left = ColumnLeft(17)
                R = New Rectangle(Left, Top, 0, rHeight)

                ' Each total is drawn right-aligned within its column, and R keeps that column's
                ' full rectangle. The next column adds R.Width to Left, and R starts with width 0,
                ' so hidden columns of width 0 leave the positions correct. For example,
                ' ColumnLeft(17)=500 with widths 80, 0 and 90 puts column 19 at 580.
                If Columns(17).Width > 0 Then
                    Text = FormatDouble(ToDbl(DR(17)), AppMain.DA.QuyetToans.Round_ThanhTien)
                    Left += 0
                    R = New Rectangle(Left, Top + 1, Columns(17).Width, rHeight - 1)
                    If Text <> "" Then gr.DrawString(Text, _RowFormats(17).Font, TextBrush, R, mStringFormats.StrFormatTopRight)
                    R = New Rectangle(Left, Top, Columns(17).Width, rHeight)
                End If

                If Columns(18).Width > 0 Then
                    Text = FormatDouble(ToDbl(DR(18)), AppMain.DA.QuyetToans.Round_ThanhTien)
                    Left += R.Width
                    R = New Rectangle(Left, Top + 1, Columns(18).Width, rHeight - 1)
                    If Text <> "" Then gr.DrawString(Text, _RowFormats(18).Font, TextBrush, R, mStringFormats.StrFormatTopRight)
                    R = New Rectangle(Left, Top, Columns(18).Width, rHeight)
                End If

                If Columns(19).Width > 0 Then
                    Text = FormatDouble(ToDbl(DR(19)), AppMain.DA.QuyetToans.Round_ThanhTien)
                    Left += R.Width
                    R = New Rectangle(Left, Top + 1, Columns(19).Width, rHeight - 1)
                    If Text <> "" Then gr.DrawString(Text, _RowFormats(19).Font, TextBrush, R, mStringFormats.StrFormatTopRight)
                    R = New Rectangle(Left, Top, Columns(19).Width, rHeight)
                End If

                If Columns(20).Width > 0 Then
                    Text = FormatDouble(ToDbl(DR(20)), AppMain.DA.QuyetToans.Round_ThanhTien)
                    Left += R.Width
                    R = New Rectangle(Left, Top + 1, Columns(20).Width, rHeight - 1)
                    If Text <> "" Then gr.DrawString(Text, _RowFormats(20).Font, TextBrush, R, mStringFormats.StrFormatTopRight)
                    R = New Rectangle(Left, Top, Columns(20).Width, rHeight)
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "DrawTLDataGroupRow")
        End Try
    End Sub
    ''' <summary>
    ''' Draws a blue upward arrow outline near the cell's right edge. Its tip sits 8 px in from the
    ''' right and 4 px below the top, the head is 10 px wide and 6 px tall, and the 4 px wide shaft
    ''' ends 3 px above the bottom.
    ''' </summary>
    Private Function DrawVCLenCao(ByRef gr As Graphics, ByVal CellRec As Rectangle) As Boolean
        Dim INUT_LEN As Integer = CellRec.Right - 8
        Dim mTop As Integer = CellRec.Top + 4
        Dim mKienHa As Integer = CellRec.Bottom - mTop - 3
        Dim BT As Integer = 5
        Dim Pt(6) As Point
        Pt(0) = New Point(INUT_LEN, mTop)
        Pt(1) = New Point(INUT_LEN + BT, mTop + 6)
        Pt(2) = New Point(INUT_LEN + 2, mTop + 6) 'Vuong Goc
        Pt(3) = New Point(INUT_LEN + 2, mTop + mKienHa)
        Pt(4) = New Point(INUT_LEN - 2, mTop + mKienHa)
        Pt(5) = New Point(INUT_LEN - 2, mTop + 6) 'Vuong Goc
        Pt(6) = New Point(INUT_LEN - BT, mTop + 6)

        ' Joins the seven points in order and closes the outline back to the tip.
        gr.DrawLine(Pens.Blue, Pt(0), Pt(1))
        gr.DrawLine(Pens.Blue, Pt(1), Pt(2))
        gr.DrawLine(Pens.Blue, Pt(2), Pt(3))
        gr.DrawLine(Pens.Blue, Pt(3), Pt(4))
        gr.DrawLine(Pens.Blue, Pt(4), Pt(5))
        gr.DrawLine(Pens.Blue, Pt(5), Pt(6))
        gr.DrawLine(Pens.Blue, Pt(6), Pt(0))
    End Function

#End Region

End Class
