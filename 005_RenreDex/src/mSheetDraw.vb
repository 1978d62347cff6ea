' Written for the build (the first commit has no such module): the drawing the summary sheets GridTHCPTB, GridTHNC,
' GridTHKP and GridTHKPHM share and their first-commit files call (Draw): the letter row, the table's rows in
' RowIndex order (a cell holds a number or a Range string, Range.ToStrX, whose value is shown); every row drawn is
' registered in the sheet's cSheetView, so the files' own hit-testing and selection work on it.
Imports System.Drawing
Imports System.Windows.Forms

Friend Module mSheetDraw

    Private ReadOnly fmtL As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
    Private ReadOnly fmtC As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
    Private ReadOnly fmtR As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}

    ''' <summary>The shown text of a cell: a number of a Double column with thousands separators (0 blank), else the
    ''' value of the Range string the cell holds; a number in an amount column (Amount) rounded to whole units with the
    ''' program's separators (FormatDouble, 0 blank), as the quantities sheet and the exports show amounts.</summary>
    Friend Function CellText(ByVal DR As DataRow, ByVal ColumnIndex As Integer, Optional ByVal Amount As Boolean = False) As String
        If DR.IsNull(ColumnIndex) Then Return ""
        If DR.Table.Columns(ColumnIndex).DataType Is GetType(Double) Then
            Dim d As Double = CDbl(DR(ColumnIndex))
            Return If(d = 0, "", d.ToString("#,##0.###"))
        End If
        Dim v As Object = New MiraLio.WelroVan.Range(0, ColumnIndex, BrameNix.Converts.ToStr(DR(ColumnIndex), "")).Value
        If Amount AndAlso BrameNix.Converts.ToStr(v, "") <> "" AndAlso IsNumeric(v) Then Return BrameNix.Converts.FormatDouble(CDbl(v), 0)
        Return BrameNix.Converts.ToStr(v, "")
    End Function

    ''' <summary>Paints the letter row (A, B, ...) of the columns StartColumn..LastColumn with a width above 0.</summary>
    Friend Sub DrawLetters(ByVal gr As Graphics, ByVal SheetView As MiraLio.cSheetView, ByVal ColWidths() As Integer,
                           ByVal RowHeaderWidth As Integer, ByVal ColumnHeaderHeight As Integer, ByVal StartColumn As Integer,
                           ByVal LastColumn As Integer, ByVal W As Integer, ByVal fnt As Font)
        Using HeaderBrush As New SolidBrush(SheetView.HeaderBackColor), HeaderPen As New Pen(SheetView.HeaderGridColor)
            gr.FillRectangle(HeaderBrush, 0, 0, W, ColumnHeaderHeight)
            Dim x As Integer = RowHeaderWidth
            For c As Integer = StartColumn To Math.Min(LastColumn, ColWidths.Length - 1)
                If ColWidths(c) <= 0 Then Continue For
                Dim rc As New Rectangle(x, 0, ColWidths(c), ColumnHeaderHeight)
                gr.DrawString(mMath.ABCHex(c), fnt, Brushes.Black, rc, fmtC)
                gr.DrawRectangle(HeaderPen, rc)
                x += ColWidths(c)
                If x > W Then Exit For
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Paints the table's rows from StartRow on, in RowIndex order, from Top down (a row with a negative Height is
    ''' hidden, 0 takes DefaultRowHeight), registering each in SheetView. Columns StartColumn..LastColumn with a width
    ''' above 0 are drawn. Align gives a cell's alignment (Nothing: numbers right, text left); the columns Amounts
    ''' show their numbers as amounts (CellText). Returns the rows drawn.
    ''' </summary>
    Friend Function DrawRows(ByVal gr As Graphics, ByVal SheetView As MiraLio.cSheetView, ByVal Data As DataTable,
                             ByVal ColWidths() As Integer, ByVal RowHeaderWidth As Integer, ByVal DefaultRowHeight As Integer,
                             ByVal StartRow As Integer, ByVal StartColumn As Integer, ByVal LastColumn As Integer,
                             ByVal Top As Integer, ByVal W As Integer, ByVal H As Integer, ByVal fnt As Font,
                             Optional ByVal Align As Func(Of Integer, Integer, HorizontalAlignment) = Nothing,
                             Optional ByVal Filter As String = "", Optional ByVal Amounts() As Integer = Nothing) As Integer
        If Data Is Nothing OrElse Not Data.Columns.Contains("RowIndex") Then Return 0
        LastColumn = Math.Min(LastColumn, ColWidths.Length - 1)
        Dim n As Integer = 0
        Dim y As Integer = Top
        Dim DK As String = "(RowIndex>=" & StartRow & ")"
        If Filter <> "" Then DK &= "AND(" & Filter & ")"
        Using HeaderBrush As New SolidBrush(SheetView.HeaderBackColor), HeaderPen As New Pen(SheetView.HeaderGridColor)
            For Each DR As DataRow In Data.Select(DK, "RowIndex")
                Dim rh As Integer = DefaultRowHeight
                If Data.Columns.Contains("Height") Then
                    rh = BrameNix.Converts.ToInt(DR("Height"), DefaultRowHeight)
                    If rh < 0 Then Continue For
                    If rh = 0 Then rh = DefaultRowHeight
                End If
                Dim RowIndex As Integer = CInt(DR("RowIndex"))
                Dim rHead As New Rectangle(0, y, RowHeaderWidth, rh)
                gr.FillRectangle(HeaderBrush, rHead)
                gr.DrawString(CStr(RowIndex + 1), fnt, Brushes.Black, rHead, fmtC)
                gr.DrawRectangle(HeaderPen, rHead)
                Dim x As Integer = RowHeaderWidth
                For c As Integer = StartColumn To LastColumn
                    If ColWidths(c) <= 0 Then Continue For
                    Dim rc As New Rectangle(x, y, ColWidths(c), rh)
                    Dim f As StringFormat = fmtL
                    If Align IsNot Nothing Then
                        Select Case Align(RowIndex, c)
                            Case HorizontalAlignment.Center : f = fmtC
                            Case HorizontalAlignment.Right : f = fmtR
                        End Select
                    ElseIf DR.Table.Columns(c).DataType Is GetType(Double) Then
                        f = fmtR
                    End If
                    gr.DrawString(CellText(DR, c, Amounts IsNot Nothing AndAlso Array.IndexOf(Amounts, c) >= 0), fnt, Brushes.Black, rc, f)
                    gr.DrawRectangle(Pens.LightGray, rc)
                    x += ColWidths(c)
                    If x > W Then Exit For
                Next
                SheetView.RowAdd(RowIndex, New Rectangle(RowHeaderWidth, y, x - RowHeaderWidth, rh))
                n += 1
                y += rh
                If y > H Then Exit For
            Next
        End Using
        Return n
    End Function

    ''' <summary>
    ''' Paints a whole sheet on Pic_Main: the letter row, one row of column titles (ColTitles by column index; none
    ''' when Nothing) and the rows (DrawRows). Returns the rows drawn.
    ''' </summary>
    Friend Function DrawTable(ByVal Pic_Main As PictureBox, ByRef gr As Graphics, ByVal SheetView As MiraLio.cSheetView,
                              ByVal Data As DataTable, ByVal ColWidths() As Integer, ByVal ColTitles() As String,
                              ByVal RowHeaderWidth As Integer, ByVal ColumnHeaderHeight As Integer, ByVal DefaultRowHeight As Integer,
                              ByVal StartRow As Integer, ByVal StartColumn As Integer, ByVal LastColumn As Integer,
                              Optional ByVal Align As Func(Of Integer, Integer, HorizontalAlignment) = Nothing,
                              Optional ByVal Filter As String = "") As Integer
        If Pic_Main Is Nothing OrElse Pic_Main.Width < 1 OrElse Pic_Main.Height <= ColumnHeaderHeight Then Return 0
        Dim img As Image = Pic_Main.Image
        BitmapUtil.GetGraphics(gr, img, Pic_Main.Size)
        Dim W As Integer = Pic_Main.Width, H As Integer = Pic_Main.Height
        Dim fnt As Font = Pic_Main.Font
        LastColumn = Math.Min(LastColumn, ColWidths.Length - 1)
        SheetView.RowHeaderWidth = RowHeaderWidth
        SheetView.ColumnHeaderHeight = ColumnHeaderHeight
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        SheetView.RowClear()
        DrawLetters(gr, SheetView, ColWidths, RowHeaderWidth, ColumnHeaderHeight, StartColumn, LastColumn, W, fnt)
        Dim TitleH As Integer = If(ColTitles Is Nothing, 0, DefaultRowHeight * 2)
        If TitleH > 0 Then
            Dim x As Integer = RowHeaderWidth
            For c As Integer = StartColumn To LastColumn
                If ColWidths(c) <= 0 Then Continue For
                Dim rt As New Rectangle(x, ColumnHeaderHeight, ColWidths(c), TitleH)
                gr.FillRectangle(SheetView.ColumnTitleBGBrush, rt)
                If c < ColTitles.Length Then gr.DrawString(ColTitles(c), fnt, Brushes.Black, rt, fmtC)
                gr.DrawRectangle(Pens.Gray, rt)
                x += ColWidths(c)
                If x > W Then Exit For
            Next
        End If
        Dim n As Integer = DrawRows(gr, SheetView, Data, ColWidths, RowHeaderWidth, DefaultRowHeight, StartRow, StartColumn,
                                    LastColumn, ColumnHeaderHeight + TitleH, W, H, fnt, Align, Filter)
        Pic_Main.Image = img
        Pic_Main.Refresh()
        Return n
    End Function
End Module
