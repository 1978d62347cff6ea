' Lays out a SpreadsheetGear worksheet as printed pages and paints them with GDI+ for preview and
' printing. The constructor copies margins, the print range and column widths from the worksheet.
' PagesBreak must run next: it measures every row, fills RowHeights and BreakIndexs, and collects
' the title rows. Only after that can Draw, PreView or Print use a page index. Draw paints any
' repeated title rows and then the page's own rows through _DrawDataRow. That method moves a
' shared vertical cursor down the page and records the ranges it has drawn, so a merged or
' overflowing span is painted once per page.
Imports MiraLio.Menus
Imports MiraLio.Details
Imports BrameNix


Imports SpreadsheetGear

Public Class prSGWorkSheet
    Inherits cPrintBase

#Region "_Properties & Variables"
    Public Property IsThamTraMode As Boolean = False
    ''' <summary>
    ''' Holds the last row index of each page, filled by _PagesBreak. Page k runs from entry k-1
    ''' plus one to entry k, so the array length is the page count.
    ''' </summary>
    Private BreakIndexs() As Integer
    Friend MinColWidths() As Double = New Double() {0, 37, 60, 100, 60, 70, 50, 50, 50, 50, 60, 62, 85, 70, 70, 80, 60, 70, 70, 80, 60, 40, 40, 40}
    ''' <summary>
    ''' Its style is switched before each output: dotted for PreView, solid at width 0.25 for Print.
    ''' </summary>
    Private GridDotPen As New Pen(Color.Black)
    Private MaxRightDrawed As Integer


    ''' <summary>
    ''' Set to ContentArea.Bottom in _PagesBreak. A row that would pass this line starts a new page,
    ''' and the page footer is placed 10 units below it.
    ''' </summary>
    Private FooterLine As Integer = -1  'Số dòng mà tại đó thể hiện Cuối trang

    ''' <summary>
    ''' Holds zero-based row indices parsed from the sheet's print-title setting. Duplicates are
    ''' skipped. On every page after the first these rows are drawn again above the page's own rows.
    ''' </summary>
    Private PrintTitleRows As New List(Of Integer)
    ''' <summary>
    ''' Sums the heights of the title rows met on the first page. _PagesBreak reserves this height
    ''' at the top of each later page.
    ''' </summary>
    Private PrintTitleRowsHeight As Double = 0

    Private PrintTitleRowsBM As Bitmap

    ''' <summary>
    ''' Cleared at the start of each Draw. A range address is added once it is painted, so a merged
    ''' or overflowing span that later columns or rows reach again is not repainted.
    ''' </summary>
    Private DrawedAddresses As New List(Of String)

    ''' <summary>
    ''' Bottom of the print range after it is clipped to the last row that holds data.
    ''' _GetAutoRowHeight and _DrawDataRow read it as LastRow and LastColumn.
    ''' </summary>
    Private LastRow As Integer
    Private LastColumn As Integer

    ''' <summary>
    ''' Together with PrintingToPage, forms the inclusive page window set by _Print.
    ''' PrintDoc_PrintPage advances through it.
    ''' </summary>
    Private PrintingPageIndex As Integer
    Private PrintingToPage As Integer
#End Region
    Public Sub New()
        Clear()
    End Sub
    ''' <summary>
    ''' Stores the worksheet and derives the layout settings from it at once. PagesBreak still has
    ''' to run before any page can be drawn.
    ''' </summary>
    Public Sub New(ByVal _WS As IWorksheet)
        WS = _WS
        MakeNew()
    End Sub

#Region "Kieu Excel muon in"
    ''' <summary>
    ''' Copies the page setup into PrintSettings and fixes the print range. It uses the sheet's
    ''' PrintArea when one is set, otherwise UsedRange. It then shrinks that range to the last row
    ''' and column holding data. An exception is reported, and the fields set before it keep their
    ''' values.
    ''' </summary>
    Public Sub MakeNew()
        Try
            If WS IsNot Nothing Then
                With WS
                    ' All bands except the page footer are hidden. Because ReportFooter is hidden,
                    ' _PagesBreak subtracts no ReportFooter height from the content area.
                    PageHeader.Visible = False
                    ReportHeader.Visible = False
                    GroupHeader.Visible = False

                    ReportFooter.Visible = False
                    PageFooter.Visible = True

                    With WS.PageSetup
                        ' The four page-setup margins pass through PrintSettings.OnePointInCm into
                        ' the cm margin fields.
                        PrintSettings.cmLeftMargin = .LeftMargin / PrintSettings.OnePointInCm
                        PrintSettings.cmRightMargin = .RightMargin / PrintSettings.OnePointInCm
                        PrintSettings.cmTopMargin = .TopMargin / PrintSettings.OnePointInCm
                        PrintSettings.cmBottomMargin = .BottomMargin / PrintSettings.OnePointInCm
                    End With

                    PrintSettings.PrintRangeAddr = WS.PageSetup.PrintArea
                    If WS.PageSetup.PrintArea <> "" Then
                        PrintRange = .Range(WS.PageSetup.PrintArea)
                    Else
                        PrintRange = .UsedRange
                    End If
                    ' Example: a range that starts at row 0 with 200 rows gives LastRow 199. If
                    ' GetLastRowWithData returns 150, the range is cut at row 150.
                    LastRow = PrintRange.Row + PrintRange.RowCount - 1
                    LastRow = Math.Min(LastRow, SG.SGearFuncs.GetLastRowWithData(WS))
                    LastColumn = PrintRange.Column + PrintRange.ColumnCount - 1
                    ' The last column with data is searched only up to the clipped LastRow. The
                    ' range is then rebuilt from both clipped bounds.
                    LastColumn = Math.Min(LastColumn, SG.SGearFuncs.GetLastColumnWithData(WS, 0, LastRow))
                    PrintRange = .Range(PrintRange.Row, PrintRange.Column, LastRow, LastColumn)

                    PrintSettings.PrintRangeAddr = PrintRange.Address
                    LastColumn = PrintRange.Column + PrintRange.ColumnCount - 1

                    ' Sized as LastColumn plus one so the array can be indexed by absolute column
                    ' number. Columns left of the print range stay zero.
                    ReDim ColWidths(LastColumn)
                    For c As Integer = PrintRange.Column To LastColumn
                        ' Each width is read from the cell in row 15 of that column through
                        ' EntireColumn. It is scaled by ColumnWidthEpsilon and divided by
                        ' ScaleFactor so it matches the units Draw uses after ScaleTransform.
                        ColWidths(c) = .Cells(15, c).EntireColumn.ColumnWidth * ColumnWidthEpsilon / ScaleFactor
                    Next

                    ' When this is set, _DrawDataRow ignores cell font and fill colours and keeps
                    ' black text on white.
                    BlackAndWhite = .PageSetup.BlackAndWhite

                End With
            End If
        Catch ex As Exception
            mEEr.Report(ex, "prSGWorkSheet.MakeNew", "", Nothing)
        End Try
    End Sub
    Public Sub Clear()
    End Sub
    ''' <summary>
    ''' Returns the page count, or 0 when measuring fails.
    ''' </summary>
    Public Overrides Function PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Return _PagesBreak(ReAutoCelWidth)
    End Function
    Private Function _PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        _PagesBreak = 0
        Try
            ' Cleared first so a run that fails leaves no page breaks from an earlier run.
            BreakIndexs = Nothing
            ' The bitmap only supplies a Graphics for MeasureString in _GetAutoRowHeight. Nothing
            ' drawn on it is kept.
            Using bm As New Bitmap(PrintSettings.PageWidth, PrintSettings.PageHeight), gr As Graphics = Graphics.FromImage(bm)

            If ReAutoCelWidth Then
                ' When asked, rescales the column widths so they fill the printable width; see
                ' AutoColWidths.
                ColWidths = AutoColWidths(ColWidths)
            End If

            ' Builds the content area in unscaled units. It starts below the group header
            ' rectangle and is shortened by the report footer height only when that band is
            ' visible.
            ContentArea = New Rectangle(PrintSettings.PrintArea.Left / ScaleFactor, GroupHeader.Rectangle.Bottom, PrintSettings.PrintArea.Width / ScaleFactor, PrintSettings.PrintArea.Height / ScaleFactor - IIf(ReportFooter.Visible, ReportFooter.Height, 0))

            FooterLine = ContentArea.Bottom

            PageFooter.Left = PrintSettings.PrintArea.Left / ScaleFactor
            PageFooter.Top = FooterLine + 10
            PageFooter.Width = ContentArea.Width

            Dim strs() As String
            With WS.PageSetup
                Dim str As String = .PrintTitleRows

                If str <> "" Then
                    ' Example: "$2:$2" becomes "2:2" and then the parts "2" and "2". Each part
                    ' becomes row index 1, and the second copy is skipped as a duplicate.
                    str = str.Replace("$", "")
                    strs = Split(str, ":")
                    For i As Integer = 0 To strs.Length - 1
                        ' A part that is not a number converts to 0 and is ignored. PrintTitleRows
                        ' is not cleared here, so the Contains check also stops repeated calls
                        ' from adding duplicates.
                        If Converts.ToInt(strs(i), 0) > 0 AndAlso Not PrintTitleRows.Contains(Converts.ToInt(strs(i), 0) - 1) Then
                            PrintTitleRows.Add(Converts.ToInt(strs(i), 0) - 1)
                        End If
                    Next
                End If
            End With


            ' This local shadows the field and uses the bottom of the whole print range.
            Dim LastRow As Integer = PrintRange.Row + PrintRange.RowCount - 1
            Dim BreakIndex As Integer

            ' RowHeights is indexed by absolute row number, like ColWidths is by column.
            ReDim RowHeights(LastRow)
            Dim T As Double 'Bien di chuyen theo tung dong
            T = PrintSettings.TopMargin
            BreakIndex = 0
            PrintTitleRowsHeight = 0

            For r As Integer = PrintRange.Row To LastRow
                RowHeights(r) = _GetAutoRowHeight(gr, r)

                ' A break is taken when the next row would pass FooterLine. The previous row ends
                ' the page, and the cursor restarts below the title rows that the new page will
                ' repeat. Example: TopMargin 50 and title height 40 put the cursor at 90 before
                ' the row's height is added.
                If T + RowHeights(r) > FooterLine Then
                    ReDim Preserve BreakIndexs(BreakIndex)
                    BreakIndexs(BreakIndex) = r - 1
                    BreakIndex += 1
                    T = PrintSettings.TopMargin + PrintTitleRowsHeight
                End If
                T += RowHeights(r)

                ' Title-row heights are summed only while still on the first page, because only
                ' the first page shows them in place.
                If BreakIndex = 0 AndAlso PrintTitleRows.Contains(r) Then
                    PrintTitleRowsHeight += RowHeights(r)
                End If
            Next

            'dong cuoi cung
            ReDim Preserve BreakIndexs(BreakIndex)
            ' The final entry closes the last page at LastRow, so a successful run returns at
            ' least one page.
            BreakIndexs(BreakIndex) = LastRow
            gr.Dispose()
            Return BreakIndexs.Length
            End Using
        Catch ex As Exception
            mEEr.Report(ex, "prSGWorkSheet.PagesBreak", "", Nothing)
            Return 0
        End Try
    End Function
    Public Function RePagesBreak() As Boolean
        Try
            If PageCount = 1 Then
                Return False
            End If
        Catch ex As Exception
            mEEr.Report(ex, "prSGWorkSheet.RePagesBreak", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tinh RowHeight de ve het va don vi là Point
    ''' </summary>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Private Function _GetAutoRowHeight(ByRef gr As Graphics, ByVal row As Integer) As Double
        ' Starts from the sheet's row height scaled by RowHeightEpsilon. Appending row + 1 to "A"
        ' turns the zero-based index into an A1 reference. A hidden or zero-height row returns 0,
        ' and _DrawDataRow then skips it.
        Dim H As Double = WS.Cells("A" & row + 1).EntireRow.RowHeight * RowHeightEpsilon

        If H <= 0 Then
            Return 0
        End If

        Dim H2 As Double
        Dim rge As IRange
        Dim str As String
        Dim strTT As String
        Dim fon As Font
        Dim TotalWidth As Double
        Dim HasTD As Boolean    'Has Text Drawed

        ' Each cell's measured text can only raise H, never lower it below the sheet height.
        For c As Integer = PrintRange.Column To LastColumn
            HasTD = False
            With WS.Cells(row, c)
                If .Font IsNot Nothing Then
                    With .Font.Color
                        ' HasTD is true for opaque white font text. If the first format condition
                        ' has formula "=1" and the cell value is 1, that condition's font colour
                        ' decides instead. White text counts as hidden only on an opaque white
                        ' fill. Hidden text is not measured.
                        HasTD = (.A = 255 And .R = 255 And .G = 255 And .B = 255)
                    End With

                    If Not HasTD AndAlso .FormatConditions.Count > 0 Then
                        With .FormatConditions(0)
                            If .Formula1 = "=1" AndAlso Converts.ToDbl(WS.Cells(row, c).Value, 0) = 1 Then
                                With .Font.Color
                                    HasTD = (.A = 255 And .R = 255 And .G = 255 And .B = 255)
                                End With
                            End If
                        End With

                    End If

                    If HasTD Then
                        With .Interior.Color
                            If Not (.A = 255 And .G = 255 And .R = 255 And .B = 255) Then
                                HasTD = False
                            End If
                        End With
                    End If
                End If
                If Not HasTD Then
                    ' Any _GetThamTraComment text is appended on a new line with the same leading
                    ' prefix, so its lines add to the measured height.
                    str = Converts.ToStr(WS.Cells(row, c).Text, "")
                    strTT = _GetThamTraComment(WS.Cells(row, c))    'Them ghi chu tham tra
                    If strTT <> "" Then
                        strTT = _GetPrefix(str) & strTT
                        str = str & vbCrLf & strTT
                    End If

                    If str <> "" Then
                        rge = WS.Cells(row, c).MergeArea
                        ' A single left-aligned cell can overflow into the empty cells to its
                        ' right. Example: at c = 2, with column 3 empty and column 4 filled, ci
                        ' stops at 4 and steps back to 3, so the span is columns 2 to 3.
                        If rge.CellCount = 1 AndAlso rge.HorizontalAlignment = SpreadsheetGear.HAlign.Left Then
                            With WS
                                Dim ci As Integer = c + 1
                                While ci <= LastColumn
                                    If Converts.ToStr(.Cells(row, ci).Text, "") <> "" Then
                                        ci -= 1 : Exit While
                                    End If
                                    ci += 1
                                End While
                                If ci > c Then
                                    rge = .Cells(row, c, row, ci)
                                End If
                            End With
                        End If
                        ' A span is measured only from its first column, and only when it covers
                        ' one row. Afterwards c skips the rest of the span, since VB allows
                        ' changing the loop variable.
                        If rge.Column = c Then
                            If rge.RowCount = 1 Then

                                TotalWidth = 0
                                For c0 As Integer = rge.Column To Math.Min(LastColumn, rge.Column + rge.ColumnCount - 1)
                                    TotalWidth += ColWidths(c0)
                                Next

                                ' Text is wrapped in the summed width with a height cap of 500.
                                ' The measured height is multiplied by 1.33 before it is compared
                                ' with H.
                                If TotalWidth > 3 Then
                                    fon = SG.SGearFuncs.GetFont(WS.Cells(row, c).Font, False)
                                    H2 = gr.MeasureString(str, fon, New SizeF(CSng(TotalWidth), 500)).Height * 1.33
                                    H = Math.Max(H, H2)
                                End If
                            End If
                            c += rge.ColumnCount - 1
                        End If
                    End If

                End If
            End With
        Next
        Return H
    End Function
    ''' <summary>
    ''' Divides the total column width by the print width, rounded to three decimals, and divides
    ''' every column by that ratio. Example: widths 300 and 500 against a print width of 400 give
    ''' ratio 2, so the widths become 150 and 250. Each new width is passed to SetColWidths. On an
    ''' exception the array is returned as it stands.
    ''' </summary>
    Friend Function AutoColWidths(ByVal GridColWidths() As Integer) As Integer()
        Try
            Dim PrintWidth As Double = PrintSettings.PrintArea.Width / ScaleFactor
            With GridColWidths
                Dim TWidth As Double = 0
                For col As Integer = 0 To .Length - 1
                    TWidth += GridColWidths(col)
                Next

                Dim ScaleRatio As Double = MiraLio.EtaMath.mMath.Round(TWidth / PrintWidth, 3)
                If ScaleRatio <> 1 Then
                    For col As Integer = 0 To .Length - 1
                        GridColWidths(col) = GridColWidths(col) / ScaleRatio
                        SetColWidths(col, GridColWidths(col))
                    Next col
                End If
                Return GridColWidths
            End With

        Catch ex As Exception
            mEEr.Report(ex, "prSGWorkSheet.AutoColWidths", "", Nothing)
            Return GridColWidths
        End Try
    End Function

#End Region

#Region "Thao tac in cu the"

    Public Function Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
        Return _Draw(gr, PageIndex)
    End Function
    Private Function _Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
        Dim fon As Font = New Font("Times New Roman", 11.25, FontStyle.Regular, GraphicsUnit.Point)

        gr.Clear(Color.White)

        ' After ScaleTransform all drawing coordinates are unscaled units, the same units as
        ' ColWidths and RowHeights.
        gr.ScaleTransform(ScaleFactor, ScaleFactor)
        gr.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

        DrawPrintableBorder(gr)


        Dim FirstRowIndex As Integer             'Index dong dau tien can in
        Dim LastRowIndex As Integer              'Index dong cuoi cung can in
        Dim T As Double = PrintSettings.TopMargin

        Dim TextBrush As SolidBrush = Brushes.Black
        Dim FillBrush As SolidBrush = Brushes.White
        DrawedAddresses.Clear()

        With WS
            Dim RangeWidth As Double = 0
            For c As Integer = PrintRange.Column To LastColumn
                With WS.Range(ZentaLio.ABCHex(c) & "16").EntireColumn
                    RangeWidth += .ColumnWidth * ColumnWidthEpsilon
                End With
            Next


            ' Example: with BreakIndexs {40, 85, 120}, page 0 starts at the print range's first
            ' row, and page 1 draws rows 41 to 85.
            FirstRowIndex = PrintRange.Row
            If PageIndex > 0 Then
                FirstRowIndex = BreakIndexs(PageIndex - 1) + 1
            End If
            LastRowIndex = BreakIndexs(PageIndex)


            ' On later pages the title rows are drawn first, and the cursor moves down by the
            ' height _PagesBreak reserved for them.
            If PageIndex > 0 AndAlso PrintTitleRowsHeight > 0 AndAlso PrintTitleRows.Count > 0 Then
                For Each r As Integer In PrintTitleRows
                    _DrawDataRow(gr, r, T)
                Next
            End If


            For row As Integer = FirstRowIndex To LastRowIndex
                _DrawDataRow(gr, row, T)
            Next

            PageFooter.Draw(gr, PageIndex)
        End With

        ' Draw disposes the Graphics it receives, so the caller must not use it after this call.
        gr.Dispose()
    End Function
    ''' <summary>
    ''' Draws one row from left to right at height T and moves T down by the row height through
    ''' ByRef. T also moves when an exception occurs, so the rows after it keep their places.
    ''' Returns False after an exception.
    ''' </summary>
    Private Function _DrawDataRow(ByRef gr As Graphics, ByVal row As Integer, ByRef T As Double) As Boolean
        Dim H As Double = 0
        Try
            H = RowHeights(row)

            Dim W As Double
            Dim CellH As Double
            Dim L As Integer
            Dim rect As Rectangle

            Dim rge As IRange

            Dim strV As String  'Trinh bay
            Dim strTT As String 'Tham tra

            Dim HasTD As Boolean 'Has Text Drawed
            Dim frm As StringFormat
            Dim pen As Pen

            Dim FillBrush As SolidBrush = Brushes.White
            Dim TextBrush As SolidBrush = Brushes.Black

            ' A zero-height row draws nothing and leaves T unchanged.
            If H > 0 Then
                L = PrintSettings.LeftMargin
                With WS
                    ' L starts at the left margin and grows by every column width, even for
                    ' skipped or already-drawn cells, so each cell lands in its own column.
                    For col As Integer = PrintRange.Column To PrintRange.Column + PrintRange.ColumnCount - 1
                        rge = .Cells(row, col).MergeArea
                        ' Uses the same overflow widening as _GetAutoRowHeight, but tests Value
                        ' instead of Text. A single left-aligned cell with no value is skipped
                        ' entirely, borders included.
                        If rge.CellCount = 1 AndAlso rge.HorizontalAlignment = SpreadsheetGear.HAlign.Left Then
                            If rge.Value Is Nothing Then
                                L += ColWidths(col)
                                Continue For
                            End If

                            Dim col2 As Integer = col + 1
                            While col2 <= LastColumn
                                If Converts.ToStr(.Cells(row, col2).Value, "") <> "" Then
                                    col2 -= 1 : Exit While
                                End If
                                col2 += 1
                            End While
                            rge = WS.Cells(row, col, row, col2)
                        End If
                        ' The width is summed over the span up to LastColumn. The height is summed
                        ' over the merged rows, so a vertical merge is drawn at its full height
                        ' from the first row that reaches it.
                        If rge.ColumnCount > 1 Then
                            W = 0
                            For c0 As Integer = rge.Column To Math.Min(LastColumn, rge.Column + rge.ColumnCount - 1)
                                W += ColWidths(c0)
                            Next
                        Else
                            W = ColWidths(col)
                        End If
                        If rge.RowCount > 1 Then
                            CellH = 0
                            For R0 As Integer = rge.Row To rge.Row + rge.RowCount - 1
                                CellH += RowHeights(R0)
                            Next
                        Else
                            CellH = RowHeights(rge.Row)
                        End If

                        If Not DrawedAddresses.Contains(rge.Address) Then

                            With WS.Cells(row, col)
                                strV = .Text
                                strTT = _GetThamTraComment(WS.Cells(row, col))    'Them ghi chu tham tra
                                If strTT <> "" Then
                                    strTT = _GetPrefix(strV) & strTT
                                End If

                                ' In colour mode the brushes come from the cell's font colour and
                                ' interior colour. In black-and-white mode they stay black text on
                                ' a white fill.
                                If Not BlackAndWhite Then
                                    TextBrush = Brushes.Black
                                    FillBrush = Brushes.White
                                    If .Font IsNot Nothing Then
                                        TextBrush = New SolidBrush(.Font.Color)
                                    End If
                                    FillBrush = New SolidBrush(.Interior.Color)
                                End If

                                ' Uses the same hidden-text test as _GetAutoRowHeight. Only the
                                ' plain-text branch below checks it.
                                If .Font IsNot Nothing Then
                                    With .Font.Color
                                        HasTD = (.A = 255 And .R = 255 And .G = 255 And .B = 255)
                                    End With

                                    If Not HasTD AndAlso .FormatConditions.Count > 0 Then
                                        With .FormatConditions(0)
                                            If .Formula1 = "=1" AndAlso Converts.ToDbl(WS.Cells(row, col).Value, 0) = 1 Then
                                                With .Font.Color
                                                    HasTD = (.A = 255 And .R = 255 And .G = 255 And .B = 255)
                                                End With
                                            End If
                                        End With
                                    End If

                                    If HasTD Then
                                        With .Interior.Color
                                            If Not (.A = 255 And .G = 255 And .R = 255 And .B = 255) Then
                                                HasTD = False
                                            End If
                                        End With
                                    End If
                                End If
                            End With


                            With rge
                                If W > 0 Then
                                    rect = New Rectangle(L, T, W, CellH)

                                    ' An opaque white fill is not painted. Other fills are inset
                                    ' by one unit so they do not cover the left and top border
                                    ' lines.
                                    With FillBrush.Color
                                        If Not (.A = 255 And .R = 255 And .G = 255 And .B = 255) Then
                                            gr.FillRectangle(FillBrush, New Rectangle(L + 1, T + 1, W - 1, CellH - 1))
                                        End If
                                    End With

                                    ' Each edge is drawn only when the pen made from that border
                                    ' has a non-zero alpha.
                                    pen = SG.SGearFuncs.GetPen(.Borders(SpreadsheetGear.BordersIndex.EdgeLeft))    'Left
                                    If pen.Color.A > 0 Then gr.DrawLine(pen, L, CSng(T), L, CSng(T + CellH))
                                    pen = SG.SGearFuncs.GetPen(.Borders(SpreadsheetGear.BordersIndex.EdgeRight))    'Right
                                    If pen.Color.A > 0 Then gr.DrawLine(pen, CSng(L + W), CSng(T), CSng(L + W), CSng(T + CellH))
                                    pen = SG.SGearFuncs.GetPen(.Borders(SpreadsheetGear.BordersIndex.EdgeTop))    'Top
                                    If pen.Color.A > 0 Then gr.DrawLine(pen, L, CSng(T), CSng(L + W), CSng(T))
                                    pen = SG.SGearFuncs.GetPen(.Borders(SpreadsheetGear.BordersIndex.EdgeBottom))    'Bottom
                                    If pen.Color.A > 0 Then gr.DrawLine(pen, L, CSng(T + CellH), CSng(L + W), CSng(T + CellH))

                                    ' Rows no taller than 25 units centre text vertically; taller
                                    ' rows use the range's own alignment. The value "#NAME?" is
                                    ' drawn in red.
                                    If strTT = "" Then
                                        If strV <> "" Then
                                            'canh giua dong
                                            If H <= 25 Then
                                                frm = SG.SGearFuncs.GetStringFormat(rge, Nothing, SpreadsheetGear.VAlign.Center)
                                            Else
                                                frm = SG.SGearFuncs.GetStringFormat(rge, Nothing, Nothing)
                                            End If
                                            If Not HasTD Then gr.DrawString(strV, SG.SGearFuncs.GetFont(.Font, strV = "#NAME?"), If(strV = "#NAME?", Brushes.Red, TextBrush), rect, frm)
                                        End If
                                    Else
                                        'canh giua dong/cot cua Text
                                        If H <= 25 Then
                                            frm = SG.SGearFuncs.GetStringFormat(rge, Nothing, SpreadsheetGear.VAlign.Center)
                                        Else
                                            frm = SG.SGearFuncs.GetStringFormat(rge, Nothing, SpreadsheetGear.VAlign.Bottom)
                                        End If
                                        ' When there is a comment, the cell text is drawn in red
                                        ' and its measured height Vh is kept. The comment is then
                                        ' drawn in blue in the space left below the text.
                                        Dim Vh As Double = 0
                                        If strV <> "" Then
                                            gr.DrawString(strV, SG.SGearFuncs.GetFont(.Font, True), Brushes.Red, rect, frm)
                                            Vh = gr.MeasureString(strV, SG.SGearFuncs.GetFont(.Font, False), rect.Size).Height
                                        End If
                                        gr.DrawString(strTT, MiraLio.mFonts.BaseFonts_Base, Brushes.Blue, New Rectangle(rect.Left, rect.Top + Vh, rect.Width, rect.Height - Vh), frm)
                                    End If

                                End If
                            End With

                            ' Only brushes created here are disposed, never the shared
                            ' Brushes.Black. In colour mode the fill brush is always a new one.
                            If Not BlackAndWhite Then
                                If TextBrush IsNot Brushes.Black Then TextBrush.Dispose()
                                FillBrush.Dispose()
                            End If
                            DrawedAddresses.Add(rge.Address)

                        End If

                        L += ColWidths(col)
                    Next col
                End With
                T += H
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "prSGWorkSheet._DrawDataRow", "", Nothing)
            T += H
            Return False
        End Try
    End Function
    Private Sub PrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint
    End Sub
    Private Sub PrintDoc_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings
    End Sub
    ''' <summary>
    ''' Draws the current page of the window and advances the index. HasMorePages stays true while
    ''' the index is within PrintingToPage, so a window of 2 to 4 prints three pages.
    ''' </summary>
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        Try
            Dim gr As Graphics = e.Graphics

            Me.Draw(gr, PrintingPageIndex)
            PrintingPageIndex += 1

            e.HasMorePages = PrintingPageIndex <= PrintingToPage


        Catch ex As Exception
            mEEr.Report(ex, "cGTB.PrintDoc_PrintPage", "", Nothing)
        End Try
    End Sub
    Private Sub PrintDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint
    End Sub


    ''' <summary>
    ''' Tra ra Comment chi neu Cell no mau Xanh, Vang, Do
    ''' </summary>
    ''' <param name="cell"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _GetThamTraComment(ByVal cell As IRange) As String
        Try
            Dim str As String = Converts.ToStr(cell.Comment, "").Trim
            If str = "" Then
                Return ""
            End If
            Dim clr As Color = cell.Interior.Color
            If clr <> AppMain.CellColor_OK AndAlso
                    clr <> AppMain.CellColor_Warning AndAlso
                    clr <> AppMain.CellColor_Error Then
                Return ""
            End If
            If str = "Mã hiệu này có chứa lỗi." Then Return ""
            If str.StartsWith("Không tìm thấy mã hiệu") Then Return ""
            If str = "Khối lượng bị lỗi." Then Return ""
            If str = "Tổng khối lượng bị lỗi." Then Return ""
            Return str
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Trả ra dấu [ +-] ở đầu
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function _GetPrefix(ByVal str As String) As String
        If str = "" Then
            Return ""
        End If
        Dim ret As String = ""
        For i As Integer = 0 To str.Length - 1
            If Not " +-".Contains(str(i).ToString) Then Exit For
            ret &= str(i).ToString
        Next
        Return ret
    End Function
#End Region

#Region "...Preview"

    Public Overrides Function PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
        Return _PreView(iPageIndex)
    End Function
    ''' <summary>
    ''' A page index of -1 means the current PageIndex. The caller owns the returned page-size
    ''' bitmap. Any exception returns Nothing.
    ''' </summary>
    Private Function _PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
        Try
            If iPageIndex = -1 Then iPageIndex = PageIndex

            Dim bm As Bitmap = New Bitmap(PrintSettings.PageWidth, PrintSettings.PageHeight)
            Dim gr As Graphics = Graphics.FromImage(bm)
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            GridDotPen.Width = 1

            Me.Draw(gr, iPageIndex)

            Return bm
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Overrides Function Print() As Boolean
        Return _Print()
    End Function
    ''' <summary>
    ''' Picks the page window from the print range: all pages, the current page for CurrentPage or
    ''' Selection, or FromPage to ToPage made zero-based. A negative start falls back to the current
    ''' page. The end is kept no lower than the start and no higher than the last page. Example:
    ''' pages 3 to 10 of 6 pages become indices 2 to 5.
    ''' </summary>
    Private Function _Print() As Boolean
        Try
            Dim pi, pt As Integer
            pi = 0

            Me.PrintDoc.PrinterSettings = PrintSettings.ToPrinterSettings
            Select Case PrintSettings.PrintRange
                Case Printing.PrintRange.AllPages
                    pi = 0 : pt = PageCount - 1
                Case Printing.PrintRange.CurrentPage, Printing.PrintRange.Selection
                    pi = PageIndex : pt = PageIndex
                Case Printing.PrintRange.SomePages
                    pi = Me.PrintDoc.PrinterSettings.FromPage - 1
                    pt = Me.PrintDoc.PrinterSettings.ToPage - 1
            End Select

            GridDotPen.DashStyle = Drawing2D.DashStyle.Solid
            GridDotPen.Width = 0.25

            If pi < 0 Then
                PrintingPageIndex = PageIndex : PrintingToPage = PageIndex
            Else
                If pt < pi Then pt = pi
                If pt > PageCount - 1 Then pt = PageCount - 1
                PrintingPageIndex = pi : PrintingToPage = pt
            End If
            ' PrintDoc.Print raises PrintPage once for each page in the window. Returns False on
            ' any exception.
            PrintDoc.Print()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


#End Region

End Class
