' Written for the build (the first commit has no such module): the drawing the summary sheets GridTHCPTB, GridTHNC,
' GridTHKP and GridTHKPHM share and their first-commit files call (Draw): column headers (letters and titles), then
' the table's rows in RowIndex order, each cell holding a Range string (Range.ToStrX) whose value is shown; every row
' drawn is registered in the sheet's cSheetView so the files' own hit-testing and selection work on it.
Imports System.Drawing
Imports System.Windows.Forms

Friend Module mSheetDraw

    Private ReadOnly fmtL As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
    Private ReadOnly fmtC As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
    Private ReadOnly fmtR As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}

    ''' <summary>The shown text of a cell that holds a Range string: numbers with thousands separators.</summary>
    Friend Function CellText(ByVal DR As DataRow, ByVal ColumnIndex As Integer) As String
        Dim v As Object = New MiraLio.WelroVan.Range(0, ColumnIndex, BrameNix.Converts.ToStr(DR(ColumnIndex), "")).Value
        If v IsNot Nothing AndAlso Not TypeOf v Is String AndAlso IsNumeric(v) Then Return CDbl(v).ToString("#,##0.###")
        Return BrameNix.Converts.ToStr(v, "")
    End Function

    ''' <summary>
    ''' Paints the sheet on Pic_Main: the letter row, one title row (ColTitles, by column index) and the rows from
    ''' StartRow on (rows with a negative Height are hidden). Columns from StartColumn to LastColumn with a width
    ''' above 0 are drawn. Align gives a cell's alignment (Nothing: text left, numbers right). Returns the rows drawn.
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
        LastColumn = Math.Min(LastColumn, ColWidths.Length - 1)
        SheetView.RowHeaderWidth = RowHeaderWidth
        SheetView.ColumnHeaderHeight = ColumnHeaderHeight
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        SheetView.RowClear()
        Dim HeaderBrush As New SolidBrush(SheetView.HeaderBackColor)
        Dim HeaderPen As New Pen(SheetView.HeaderGridColor)
        Dim fnt As Font = Pic_Main.Font

        ' letters and titles
        gr.FillRectangle(HeaderBrush, 0, 0, W, ColumnHeaderHeight)
        Dim TitleH As Integer = If(ColTitles Is Nothing, 0, DefaultRowHeight * 2)
        Dim x As Integer = RowHeaderWidth
        For c As Integer = StartColumn To LastColumn
            If ColWidths(c) <= 0 Then Continue For
            Dim rc As New Rectangle(x, 0, ColWidths(c), ColumnHeaderHeight)
            gr.DrawString(mMath.ABCHex(c), fnt, Brushes.Black, rc, fmtC)
            gr.DrawRectangle(HeaderPen, rc)
            If TitleH > 0 Then
                Dim rt As New Rectangle(x, ColumnHeaderHeight, ColWidths(c), TitleH)
                gr.FillRectangle(SheetView.ColumnTitleBGBrush, rt)
                If c < ColTitles.Length Then gr.DrawString(ColTitles(c), fnt, Brushes.Black, rt, fmtC)
                gr.DrawRectangle(Pens.Gray, rt)
            End If
            x += ColWidths(c)
            If x > W Then Exit For
        Next

        ' rows
        Dim n As Integer = 0
        Dim y As Integer = ColumnHeaderHeight + TitleH
        If Data IsNot Nothing AndAlso Data.Columns.Contains("RowIndex") Then
            Dim DK As String = "(RowIndex>=" & StartRow & ")"
            If Filter <> "" Then DK &= "AND(" & Filter & ")"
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
                x = RowHeaderWidth
                For c As Integer = StartColumn To LastColumn
                    If ColWidths(c) <= 0 Then Continue For
                    Dim rc As New Rectangle(x, y, ColWidths(c), rh)
                    Dim s As String = CellText(DR, c)
                    Dim f As StringFormat = fmtL
                    If Align IsNot Nothing Then
                        Select Case Align(RowIndex, c)
                            Case HorizontalAlignment.Center : f = fmtC
                            Case HorizontalAlignment.Right : f = fmtR
                        End Select
                    ElseIf s <> "" AndAlso IsNumeric(s) Then
                        f = fmtR
                    End If
                    gr.DrawString(s, fnt, Brushes.Black, rc, f)
                    gr.DrawRectangle(Pens.LightGray, rc)
                    x += ColWidths(c)
                    If x > W Then Exit For
                Next
                SheetView.RowAdd(RowIndex, New Rectangle(RowHeaderWidth, y, x - RowHeaderWidth, rh))
                n += 1
                y += rh
                If y > H Then Exit For
            Next
        End If
        HeaderBrush.Dispose() : HeaderPen.Dispose()
        Pic_Main.Image = img
        Pic_Main.Refresh()
        Return n
    End Function
End Module
