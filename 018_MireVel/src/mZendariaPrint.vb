' Lays out and prints report pages from one set of page settings that every report shares.
' cPrintBase wraps a PrintDocument and works out where each report section sits on the page. It
' reads all margins and page sizes from mZendariaPrint.PrintSettings, a cPrintSettings object. Its
' BeginPrint handler clears mZendariaPrint.IsPrintPreview and its EndPrint handler sets it again,
' and the margin and section properties read that flag. As a result, the same property gives
' preview coordinates outside a print job and printer coordinates during one. cPrintSettings
' stores margins in centimetres, scales them by OnePointInCm and keeps the printable area in
' portrait, so landscape code reads that area's edges swapped.
Imports BrameNix

''' <summary>
''' Lays out a report page. Margins, page size and preview state are read from the shared
''' mZendariaPrint.PrintSettings, so all instances see the same values.
''' </summary>
Public Class cPrintBase
    ''' <summary>
    ''' The BeginPrint and EndPrint handlers of this document flip the shared IsPrintPreview flag,
    ''' which LeftMargin, TopMargin, PageHeaderTop and PageFooterTop all read, so geometry read
    ''' inside a print job differs from geometry read for preview.
    ''' </summary>
    Friend WithEvents PrintDoc As New Printing.PrintDocument

    Private _WS As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Nếu báo cáo là xem thì truyền worksheet vào để xác định vị trí thể hiện trên WS
    ''' </summary>
    ''' <remarks></remarks>
    Public Property WS() As SpreadsheetGear.IWorksheet
        Get
            Return _WS
        End Get
        Set(ByVal value As SpreadsheetGear.IWorksheet)
            _WS = value
        End Set
    End Property

    Private _PrintRange As SpreadsheetGear.IRange
    ''' <summary>
    ''' Nếu báo cáo là xem thì truyền PrintRange vào để xác định các trở ngại
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PrintRange() As SpreadsheetGear.IRange
        Get
            Return _PrintRange
        End Get
        Set(ByVal value As SpreadsheetGear.IRange)
            _PrintRange = value
        End Set
    End Property

    Private _BlackAndWhite As Boolean
    ''' <summary>
    ''' Tạo ra bộ lọc No color before Printing
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BlackAndWhite() As Boolean
        Get
            Return _BlackAndWhite
        End Get
        Set(ByVal value As Boolean)
            _BlackAndWhite = value
        End Set
    End Property

    ''' <summary>
    ''' Whole numbers: a Single passed to SetColWidths is rounded when stored here. ColLeft adds
    ''' these entries up in column order.
    ''' </summary>
    Public ColWidths() As Integer   ' so điểm của mỗi cột
    ''' <summary>
    ''' In the same units as TopMargin; RowTop adds them up from the top margin downward.
    ''' </summary>
    Public RowHeights() As Double   ' so điểm của mỗi dòng
    ''' <summary>
    ''' The table a report lays out (one row per printed line, ordered by its RowIndex column), for the
    ''' reports that print a sheet's table rather than a worksheet.
    ''' </summary>
    Public Data As DataTable
    ''' <summary>
    ''' The largest RowIndex in Data, -1 when Data is Nothing or empty.
    ''' </summary>
    Friend ReadOnly Property LastRowIndex() As Integer
        Get
            If Data Is Nothing OrElse Data.Rows.Count = 0 Then Return -1
            Return CInt(Data.Compute("MAX(RowIndex)", ""))
        End Get
    End Property
    Friend DefaultRowHeight As Integer = 20

    ''' <summary>
    ''' Số của trang đang in, chạy từ 0
    ''' </summary>
    ''' <remarks></remarks>
    Public PageIndex As Integer = 0
    ''' <summary>
    ''' Số trang của toàn bộ báo cáo dự tính sẽ in
    ''' </summary>
    ''' <remarks></remarks>
    Public PageCount As Integer = 1
    Public DrawMargin As Boolean = True

    ''' <summary>
    ''' Stores the width for col and, when a worksheet is attached, also sets that sheet's column
    ''' (reached through row 15) to the value divided by ColumnWidthEpsilon. A missing array or a
    ''' col past its end changes nothing. A negative col passes the length check, throws on indexing
    ''' and is reported by the catch.
    ''' </summary>
    Public Sub SetColWidths(ByVal col As Integer, ByVal value As Single)
        Try
            If ColWidths Is Nothing Then
                Exit Sub
            End If
            If ColWidths.Length <= col Then
                Exit Sub
            End If
            ColWidths(col) = value
            If WS IsNot Nothing Then
                Dim w = (WS.Cells(15, col).EntireColumn.Width / WS.Cells(15, col).EntireColumn.ColumnWidth)
                WS.Cells(15, col).EntireColumn.ColumnWidth = value / ColumnWidthEpsilon
            End If
        Catch ex As Exception
            mEEr.Report(ex, "cPrintBase.SetColWidths", "", Nothing)
        End Try

    End Sub
    Public Sub SetMargin(ByVal MM As DockStyle, ByVal value As Single)
        Try
            ' A page without a worksheet has no page setup: the shared PrintSettings hold its margins.
            If WS Is Nothing Then Exit Sub
            With WS.PageSetup
                ' Only the four edge DockStyle values are used; Fill and None change nothing.
                Select Case MM
                    Case DockStyle.Left
                        .LeftMargin = value
                    Case DockStyle.Right
                        .RightMargin = value
                    Case DockStyle.Top
                        .TopMargin = value
                    Case DockStyle.Bottom
                        .BottomMargin = value
                End Select
            End With
        Catch ex As Exception
            mEEr.Report(ex, "cPrintBase.SetMargin", "", Nothing)
        End Try
    End Sub

    Private _ScaleFactor As Single = 1
    ''' <summary>
    ''' Any value at or below 0.2 is held as 0.2, so every property that divides by ScaleFactor has
    ''' a positive divisor; e.g. setting 0 stores 0.2, and a 100-unit margin then becomes 500.
    ''' </summary>
    Public Property ScaleFactor() As Single
        Get
            If _ScaleFactor <= 0.2F Then _ScaleFactor = 0.2F
            Return _ScaleFactor
        End Get
        Set(ByVal value As Single)
            _ScaleFactor = value
            If _ScaleFactor <= 0.2F Then _ScaleFactor = 0.2F
        End Set
    End Property

    ''' <summary>
    ''' Read live from PrintDoc's page settings, not from the shared PrintSettings.PrintableArea
    ''' copy that PrinterName and BeginPrint store.
    ''' </summary>
    Public ReadOnly Property PrintableArea() As RectangleF
        Get
            Return PrintDoc.DefaultPageSettings.PrintableArea
        End Get
    End Property

    ''' <summary>
    ''' Seeds the document from the shared module state. Setting PrinterName here also rewrites the
    ''' shared printable area and hard margins, so creating a report changes what every other
    ''' instance then reads.
    ''' </summary>
    Public Sub New()
        PrintDoc.DefaultPageSettings.PaperSize = mZendariaPrint.PrintPaperSize
        PrinterName = mZendariaPrint.DefaultPrinterName
        PageHeader.Sections = mZendariaPrint.PrintSettings.HeaderStr
        PageFooter.Sections = mZendariaPrint.PrintSettings.FooterStr
    End Sub
    Public Property PrinterName() As String
        Get
            Return PrintDoc.PrinterSettings.PrinterName
        End Get
        Set(ByVal PrinterName As String)
            ' The inner Try lets the printable area and hard margins below still be copied when
            ' naming the printer fails; for the no-printer message only a warning box is shown. An
            ' empty name falls back to the module's default printer, and whatever name the
            ' document ends up with is written back to the shared settings.
            Try
                Try
                    If PrinterName = "" Then
                        PrintDoc.PrinterSettings.PrinterName = mZendariaPrint.DefaultPrinterName
                    Else
                        PrintDoc.PrinterSettings.PrinterName = PrinterName
                    End If
                    mZendariaPrint.PrintSettings.PrinterName = PrintDoc.PrinterSettings.PrinterName
                Catch ex As Exception
                    If ex.Message = "No printers are installed." Then
                        MsgBox("Không tìm thấy máy in nào.", MsgBoxStyle.Exclamation)
                    End If
                End Try
                With PrintDoc.DefaultPageSettings
                    mZendariaPrint.PrintSettings.PrintableArea = .PrintableArea
                    mZendariaPrint.PrintSettings.HardMarginX = .HardMarginX
                    mZendariaPrint.PrintSettings.HardMarginY = .HardMarginY
                End With
            Catch ex As Exception
                If ex.Message = "No printers are installed." Then
                    MsgBox("Không tìm thấy máy in nào.", MsgBoxStyle.Exclamation)
                End If
                mEEr.Report(ex, "cPrintBase.PrinterName SET", "", Nothing)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' In preview the header starts at HeaderTopMargin, which already includes the hard margin.
    ''' When printing, the printable area's offset is taken off, using Left in landscape because the
    ''' stored area is portrait, and the result is clamped at 0. E.g. HardMarginY 17 and
    ''' cmHeaderTopMargin 0 give 17 in preview and 17 - 17 = 0 when printing portrait; a ScaleFactor
    ''' of 0.5 would turn 17 into 34.
    ''' </summary>
    Friend ReadOnly Property PageHeaderTop() As Integer
        Get
            Dim V As Integer = mZendariaPrint.PrintSettings.HeaderTopMargin
            If Not mZendariaPrint.IsPrintPreview Then
                If mZendariaPrint.PrintSettings.Landscape Then
                    V = mZendariaPrint.PrintSettings.HeaderTopMargin - mZendariaPrint.PrintSettings.PrintableArea.Left
                Else
                    V = mZendariaPrint.PrintSettings.HeaderTopMargin - mZendariaPrint.PrintSettings.PrintableArea.Top
                End If
                If V < 0 Then V = 0
            End If
            Return V / Me.ScaleFactor
        End Get
    End Property
    ''' <summary>
    ''' E.g. cmTopMargin 0.5 gives 19.68; in portrait preview with HardMarginY 17 that is 36.68,
    ''' returned as 37 at scale 1, while during printing it is 19.68, returned as 20.
    ''' </summary>
    Friend ReadOnly Property ReportHeaderTop() As Integer
        Get
            Return mZendariaPrint.PrintSettings.TopMargin / Me.ScaleFactor
        End Get
    End Property
    ''' <summary>
    ''' Sections stack downward: the group header starts where the report header ends, or at
    ''' ReportHeaderTop itself when the report header is hidden and its height is 0.
    ''' </summary>
    Friend ReadOnly Property GroupHeaderTop() As Integer
        Get
            Return ReportHeaderTop + ReportHeaderHeight
        End Get
    End Property
    ''' <summary>
    ''' Measured upward from the page footer, so the report footer's bottom edge meets
    ''' PageFooterTop.
    ''' </summary>
    Friend ReadOnly Property ReportFooterTop() As Integer
        Get
            Return PageFooterTop - ReportFooterHeight
        End Get
    End Property
    ''' <summary>
    ''' Starts from the printable area's bottom edge (its Right in landscape, as the stored area is
    ''' portrait), less 20, less the hard margin when printing, less the footer margin. E.g.
    ''' portrait with Bottom 1152 and cmFooterBottomMargin 0 gives 1132 in preview and, with
    ''' HardMarginY 17, 1115 when printing. Negative results become 0.
    ''' </summary>
    Friend ReadOnly Property PageFooterTop() As Integer
        Get
            Dim V As Integer
            If mZendariaPrint.PrintSettings.Landscape Then
                V = mZendariaPrint.PrintSettings.PrintableArea.Right - 20 - IIf(mZendariaPrint.IsPrintPreview, 0, mZendariaPrint.PrintSettings.HardMarginX)
            Else
                V = mZendariaPrint.PrintSettings.PrintableArea.Bottom - 20 - IIf(mZendariaPrint.IsPrintPreview, 0, mZendariaPrint.PrintSettings.HardMarginY)
            End If
            V = V - mZendariaPrint.PrintSettings.cmFooterBottomMargin * mZendariaPrint.PrintSettings.OnePointInCm
            If V < 0 Then V = 0
            Return V / Me.ScaleFactor
        End Get
    End Property

    ''' <summary>
    ''' Each height property gives 0 for a hidden section, so the Top properties that add or
    ''' subtract them skip hidden sections without a special case.
    ''' </summary>
    Friend ReadOnly Property PageHeaderHeight() As Integer
        Get
            If PageHeader.Visible Then
                Return PageHeader.Height
            Else
                Return 0
            End If
        End Get
    End Property
    Friend ReadOnly Property ReportHeaderHeight() As Integer
        Get
            If ReportHeader.Visible Then
                Return ReportHeader.Height
            Else
                Return 0
            End If
        End Get
    End Property
    Friend ReadOnly Property GroupHeaderHeight() As Integer
        Get
            If GroupHeader.Visible Then
                Return GroupHeader.Height
            Else
                Return 0
            End If
        End Get
    End Property
    Friend ReadOnly Property ReportFooterHeight() As Integer
        Get
            If ReportFooter.Visible Then
                Return ReportFooter.Height
            Else
                Return 0
            End If
        End Get
    End Property
    Friend ReadOnly Property PageFooterHeight() As Integer
        Get
            If PageFooter.Visible Then
                Return PageFooter.Height
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Runs at the start of each print job: from here until EndPrint the shared margin properties
    ''' give printer coordinates.
    ''' </summary>
    Private Sub PrintDoc_BeginPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint
        Try
            mZendariaPrint.IsPrintPreview = False
            PrintDoc.DefaultPageSettings.PaperSize = mZendariaPrint.PrintPaperSize
            ' PrintableArea is read in portrait, before Landscape is applied below, so it matches
            ' the portrait mapping used by the margin properties.
            PrintDoc.DefaultPageSettings.Landscape = False
            mZendariaPrint.PrintSettings.PrintableArea = PrintDoc.DefaultPageSettings.PrintableArea

            With PrintDoc.DefaultPageSettings
                ' Zeroing the margins on both the document and the printer's page settings leaves
                ' all placement to the shared margin values that the layout adds itself.
                .Margins.Left = 0
                .Margins.Top = 0
                .Margins.Right = 0
                .Margins.Bottom = 0
                .Landscape = mZendariaPrint.PrintSettings.Landscape
            End With

            With PrintDoc.PrinterSettings
                .DefaultPageSettings.Margins.Left = 0
                .DefaultPageSettings.Margins.Top = 0
                .DefaultPageSettings.Margins.Right = 0
                .DefaultPageSettings.Margins.Bottom = 0
                .DefaultPageSettings.Landscape = mZendariaPrint.PrintSettings.Landscape

                ' The page range, page limits, copies and collation chosen in the shared settings
                ' are applied to this job's printer settings.
                .PrintRange = mZendariaPrint.PrintSettings.PrintRange
                .FromPage = mZendariaPrint.PrintSettings.FromPage
                .ToPage = mZendariaPrint.PrintSettings.ToPage
                .Copies = mZendariaPrint.PrintSettings.Copies
                .Collate = mZendariaPrint.PrintSettings.Collate
            End With
        Catch ex As Exception
            mEEr.Report(ex, "cPrintBase.PrintDoc_BeginPrint", "", Nothing)
        End Try
    End Sub

    Private Sub PrintDoc_QueryPageSettings(sender As Object, e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings

    End Sub

    Private Sub PrintDoc_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
    End Sub

    Private Sub PrintDoc_EndPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint
        Try
            ' Restores preview mode after the job, so later reads of LeftMargin, TopMargin and the
            ' section positions include the hard margins again.
            mZendariaPrint.IsPrintPreview = True
        Catch ex As Exception
            mEEr.Report(ex, "cPrintBase.PrintDoc_EndPrint", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Default property, so an instance indexed as report(col) gives the left edge of column col in
    ''' unscaled page units; col 0 gives the rounded LeftMargin alone.
    ''' </summary>
    Default Public ReadOnly Property ColLeft(ByVal col As Integer) As Double
        Get
            Dim V As Integer = mZendariaPrint.PrintSettings.LeftMargin
            For i As Integer = 0 To col - 1
                ' V is an Integer: LeftMargin is rounded once (78.72 becomes 79), then the whole
                ' column widths add up, e.g. 79 + 50 gives 129, then + 61 gives 190. ColWidths must
                ' hold at least col entries, or the loop throws.
                V = V + ColWidths(i)
            Next
            Return V
        End Get
    End Property

    Public ReadOnly Property RowTop(ByVal Row As Integer) As Double
        Get
            Dim V As Integer = mZendariaPrint.PrintSettings.TopMargin
            ' V is an Integer, so it is rounded after every row. RowHeights must hold at least Row
            ' entries.
            For i As Integer = 0 To Row - 1
                ' E.g. TopMargin 19.68 is stored as 20; heights 12.4 and 12.4 give 32.4, kept as
                ' 32, then 44.4, kept as 44, so row 2 starts at 44 rather than 44.48.
                V = V + RowHeights(i)
            Next
            Return V
        End Get
    End Property

    Public ReadOnly Property CellLocation(cell As SpreadsheetGear.IRange) As PointF
        Get
            ' Uses the range's Row and Column, so a multi-cell range is placed by its top-left
            ' cell.
            Return CellLocation(cell.Row, cell.Column)
        End Get
    End Property

    Public ReadOnly Property CellLocation(ByVal Row As Integer, ByVal Col As Integer) As PointF
        Get
            ' Throws, as ColLeft and RowTop do, when Col or Row is beyond the entries of ColWidths
            ' or RowHeights.
            Return New PointF(ColLeft(Col), RowTop(Row))
        End Get
    End Property
    Public CoInQuocHieu As Boolean = False
    Public CoInChuKy As Boolean = False

    ''' <summary>
    ''' Created with each instance; each section's Visible and Height drive the height properties
    ''' above, and the constructor loads the header and footer sections from the shared strings.
    ''' </summary>
    Public PageHeader As New cPageHeader
    Public ReportHeader As New cReportHeader
    Public GroupHeader As New cGroupHeader
    Public ReportFooter As New cReportFooter
    Public PageFooter As New cPageFooter
    Public ContentArea As Rectangle = New Rectangle()

    ''' <summary>
    ''' A negative ColumnIndex returns MinWidth at once. Any exception, for example from Data being
    ''' Nothing, is reported and MinWidth returned.
    ''' </summary>
    Friend Function ColumnAutoWith(ByVal ColumnIndex As Integer, ByVal ColType As String,
                                   ByVal MinWidth As Integer, Optional ByVal Round_Digits As Byte = 0,
                                   Optional ByVal SUMFilter As String = "",
                                   Optional ByVal ColumnFilter As String = "",
                                   Optional ByVal AddDeltaWidth As Integer = 6) As Integer
        If ColumnIndex < 0 Then
            Return MinWidth
        End If
        Try
            ' The widest of the column's values in Data as the report draws them (a "StringDouble" one as a number with
            ' Round_Digits decimals), in the font drawn (the cell's; the base font for the sum), on the rows ColumnFilter
            ' selects and, where SUMFilter is given, the column's sum over the rows it selects, plus AddDeltaWidth.
            Dim Width As Integer = MinWidth
            Dim Cell As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            Dim Sum As Double = 0
            ' A 1x1 bitmap supplies a Graphics used only to measure text.
            Dim gr As Graphics = Graphics.FromImage(New Bitmap(1, 1))
            Dim Fit = Sub(Value As Object, F As Font)
                          Dim Str As String = Converts.ToStr(Value, "")
                          If ColType = "StringDouble" Then Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_Digits, False, True)
                          ' Width starts at MinWidth, so the result is never narrower, and empty
                          ' strings never count. E.g. MinWidth 40 and a value measuring 52.3:
                          ' Ceiling gives 53, plus the default 6 is 59, which replaces 40.
                          If Str <> "" Then Width = Math.Max(Width, CInt(Math.Ceiling(gr.MeasureString(Str, F).Width)) + AddDeltaWidth)
                      End Sub
            ' An empty ColumnFilter makes Select return every row.
            For Each DR As DataRow In Data.Select(ColumnFilter)
                Cell.FromStr(1, 1, Converts.ToStr(DR(ColumnIndex), ""))
                Fit(Cell.Value, Cell.Font)
            Next
            If SUMFilter <> "" Then
                For Each DR As DataRow In Data.Select(SUMFilter)
                    Cell.FromStr(1, 1, Converts.ToStr(DR(ColumnIndex), ""))
                    Sum += Converts.ToDbl(Cell.Value, 0)
                Next
                ' The total is measured once, after the loop, so it widens the column only when
                ' its formatted text is wider than every single value.
                Fit(Sum, mFonts.BaseFonts_Base)
            End If
            gr.Dispose()
            Return Width
        Catch ex As Exception
            mEEr.Report(ex, "cPrintBase.ColumnAutoWith", "", Nothing)
            Return MinWidth
        End Try
    End Function

    ''' <summary>
    ''' Each report pages, draws and prints its own content: PagesBreak returns the page count
    ''' (0 when nothing could be laid out), PreView the image of a page (the current one for -1),
    ''' Print whether the print job started. The base lays out nothing.
    ''' </summary>
    Public Overridable Function PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Return 0
    End Function
    Public Overridable Function PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
        Return Nothing
    End Function
    Public Overridable Function Print() As Boolean
        Return False
    End Function

#Region "Margin and Printable grids"
    ''' <summary>
    ''' Draws nothing unless in preview with ShowMarginGrids set. Each margin becomes a full-length
    ''' blue line, scaled by ScaleFactor, at the same unscaled positions InitInMarginButtonRecs uses
    ''' for its hit rectangles.
    ''' </summary>
    Public Sub DrawMarginGrids(ByRef gr As Graphics)
        Try
            If mZendariaPrint.IsPrintPreview And mZendariaPrint.ShowMarginGrids Then
                Dim p1 As New Pen(Color.DarkBlue)
                Dim P3 As New Pen(Color.Blue)

                Dim V As Integer
                With mZendariaPrint.PrintSettings
                    Dim PrintableArea = .PrintableArea
                    Dim W As Integer = .PageWidth / Me.ScaleFactor
                    Dim H As Integer = .PageHeight / Me.ScaleFactor
                    ' The stored printable area is portrait, so in landscape its Top serves as the
                    ' left offset and its Left as the top one. E.g. cmLeftMargin 2 gives 78.72;
                    ' plus a PrintableArea.Left of 12 that is 90.72, stored as 91, then divided by
                    ' ScaleFactor.
                    V = .cmLeftMargin * .OnePointInCm + IIf(.Landscape, PrintableArea.Top, PrintableArea.Left)
                    V = V / Me.ScaleFactor
                    gr.DrawLine(P3, V, 0, V, H)
                    ' Five one-pixel lines, from V-2 to V+2 and 8 long, form a thick tick at each
                    ' end of the margin line.
                    For x As Integer = V - 2 To V + 2
                        gr.DrawLine(P3, x, 0, x, 8)
                        gr.DrawLine(P3, x, H - 8, x, H)
                    Next
                    ' The right line is measured inward from the printable area's right edge,
                    ' which is its Bottom in landscape.
                    V = -.cmRightMargin * .OnePointInCm + IIf(.Landscape, PrintableArea.Bottom, PrintableArea.Right)
                    V = V / Me.ScaleFactor
                    gr.DrawLine(P3, V, 0, V, H)
                    For x As Integer = V - 2 To V + 2
                        gr.DrawLine(P3, x, 0, x, 8)
                        gr.DrawLine(P3, x, H - 8, x, H)
                    Next

                    V = .cmTopMargin * .OnePointInCm + IIf(.Landscape, PrintableArea.Left, PrintableArea.Top)
                    V = V / Me.ScaleFactor
                    gr.DrawLine(P3, 0, V, mZendariaPrint.PrintSettings.PageWidth / Me.ScaleFactor, V)
                    For x As Integer = V - 2 To V + 2
                        gr.DrawLine(P3, 0, x, 8, x)
                        gr.DrawLine(P3, W - 8, x, W, x)
                    Next
                    ' The bottom line is measured upward from the printable area's bottom edge,
                    ' which is its Right in landscape.
                    V = -.cmBottomMargin * .OnePointInCm + IIf(.Landscape, PrintableArea.Right, PrintableArea.Bottom)
                    V = V / Me.ScaleFactor
                    gr.DrawLine(P3, 0, V, W, V)
                    For x As Integer = V - 2 To V + 2
                        gr.DrawLine(P3, 0, x, 8, x)
                        gr.DrawLine(P3, W - 8, x, W, x)
                    Next

                End With
                p1.Dispose()
                P3.Dispose()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "cPrintBase.DrawMarginGrids", "", Nothing)
        End Try
    End Sub
    Public Sub DrawPrintableBorder(ByRef gr As Graphics)
        Try
            ' Only the margin grid is drawn; the shown body adds no separate border.
            DrawMarginGrids(gr)
        Catch ex As Exception
            mEEr.Report(ex, "cPrintBase.DrawPrintableBorder", "", Nothing)
        End Try
    End Sub

#End Region


End Class
Public Class cPrintPage

End Class
Public Class cPrintSettings
    ''' <summary>
    ''' Every cm value in this class is multiplied by this to give page units.
    ''' </summary>
    Public OnePointInCm As Single = 39.360268
    Public cmLeftMargin As Single = 2
    Public cmTopMargin As Single = 0.5
    Public cmRightMargin As Single = 1
    Public cmBottomMargin As Single = 0.8
    Public cmHeaderTopMargin As Single = 0
    Public cmFooterBottomMargin As Single = 0
    Private _Landscape As Boolean = False
    ''' <summary>
    ''' Section strings that cPrintBase.New hands to PageHeader and PageFooter.
    ''' </summary>
    Public HeaderStr As String = ";;[Date]"
    Public FooterStr As String = ";Trang [Page];"
    Public HeaderStrList As String = ""
    Public FooterStrList As String = ""
    Public PageCount As Integer = 1
    Public frmPageSetup_SelectedTabIndex As Integer = 0
    ''' <summary>
    ''' Filled by InitInMarginButtonRecs with the hit rectangle of each margin line, keyed by name.
    ''' </summary>
    Public MarginButtonRecs As New Hashtable
    Public StartPageNum As Integer = 1
    Public IsDongGayDoc As Boolean = False

    Public PrinterName As String = ""
    Private _PrintableArea As New RectangleF
    Public PrintRange As Printing.PrintRange = Printing.PrintRange.CurrentPage
    Public HardMarginX As Single = 0
    Public HardMarginY As Single = 0

    Public FromPage As Integer = 0
    Public ToPage As Integer = 0
    Public Collate As Boolean = False
    Public Copies As Integer = 1
    Public PrintRangeAddr As String = ""

    Public ReadOnly Property LeftMargin() As Single
        Get
            ' The hard margin is added only in preview, with X and Y swapped in landscape. E.g. 2
            ' cm gives 78.72; in portrait preview with HardMarginX 12 that is 90.72, and during
            ' printing it is 78.72.
            Return cmLeftMargin * OnePointInCm + IIf(mZendariaPrint.IsPrintPreview, IIf(Landscape, HardMarginY, HardMarginX), 0)
        End Get
    End Property
    Public ReadOnly Property TopMargin() As Single
        Get
            ' Same rule as LeftMargin along the other axis: HardMarginY in portrait preview,
            ' HardMarginX in landscape preview, nothing when printing.
            Return cmTopMargin * OnePointInCm + IIf(mZendariaPrint.IsPrintPreview, IIf(Landscape, HardMarginX, HardMarginY), 0)
        End Get
    End Property
    Public ReadOnly Property RightMargin() As Single
        Get
            ' Adds the strip between the printable area's right edge (Bottom in landscape) and the
            ' paper's edge when it is positive. E.g. 1 cm gives 39.36, kept as 39; PageWidth 827
            ' with Right 810 adds 17, giving 56.
            Dim V As Integer = cmRightMargin * OnePointInCm
            If Landscape Then
                If PageWidth - PrintableArea.Bottom > 0 Then
                    V = V + (PageWidth - PrintableArea.Bottom)
                End If
            Else
                If PageWidth - PrintableArea.Right > 0 Then
                    V = V + (PageWidth - PrintableArea.Right)
                End If
            End If
            Return V
        End Get
    End Property
    Public ReadOnly Property BottomMargin() As Single
        Get
            ' E.g. 0.8 cm gives 31.49, kept as 31; PageHeight 1169 with Bottom 1152 adds 17,
            ' giving 48. Unlike the left and top margins, this does not depend on preview mode.
            Dim V As Integer = cmBottomMargin * OnePointInCm
            If Landscape Then
                If PageHeight - PrintableArea.Right > 0 Then
                    V = V + (PageHeight - PrintableArea.Right)
                End If
            Else
                If PageHeight - PrintableArea.Bottom > 0 Then
                    V = V + (PageHeight - PrintableArea.Bottom)
                End If
            End If
            Return V
        End Get
    End Property
    Public ReadOnly Property HeaderTopMargin() As Single
        Get
            ' The hard margin is always added here; PageHeaderTop removes the printable offset
            ' itself when printing.
            Dim V As Integer = cmHeaderTopMargin * OnePointInCm
            If Landscape Then
                V = V + HardMarginX
            Else
                V = V + HardMarginY
            End If
            Return V
        End Get
    End Property
    Public ReadOnly Property FooterBottomMargin() As Single
        Get
            Return cmFooterBottomMargin * OnePointInCm
        End Get
    End Property
    Public ReadOnly Property VerticalMargin() As Single
        Get
            Return TopMargin + BottomMargin
        End Get
    End Property
    Public ReadOnly Property HorizontalMargin() As Single
        Get
            Return LeftMargin + RightMargin
        End Get
    End Property
    Public Property Landscape() As Boolean
        Get
            Return _Landscape
        End Get
        Set(ByVal value As Boolean)
            _Landscape = value
        End Set
    End Property
    ''' <summary>
    ''' PageWidth and PageHeight swap the paper's sides in landscape; PageSize gives the same pair
    ''' as a Size.
    ''' </summary>
    Public ReadOnly Property PageWidth() As Integer
        Get
            If Landscape Then
                Return mZendariaPrint.PrintPaperSize.Height
            Else
                Return mZendariaPrint.PrintPaperSize.Width
            End If
        End Get
    End Property
    Public ReadOnly Property PageHeight() As Integer
        Get
            If Landscape Then
                Return mZendariaPrint.PrintPaperSize.Width
            Else
                Return mZendariaPrint.PrintPaperSize.Height
            End If
        End Get
    End Property
    Public ReadOnly Property PageSize() As Size
        Get
            If Landscape Then
                Return New Size(mZendariaPrint.PrintPaperSize.Height, mZendariaPrint.PrintPaperSize.Width)
            Else
                Return New Size(mZendariaPrint.PrintPaperSize.Width, mZendariaPrint.PrintPaperSize.Height)
            End If
        End Get
    End Property
    Public ReadOnly Property PrintArea() As Rectangle
        Get
            ' The Single margins are converted to whole numbers. E.g. portrait preview with paper
            ' 827 wide, LeftMargin 90.72 and RightMargin 56: left 91, width 827 - 146.72 = 680.28,
            ' kept as 680.
            Return New Rectangle(LeftMargin, TopMargin, PageWidth - HorizontalMargin, PageHeight - VerticalMargin)
        End Get
    End Property

    ''' <summary>
    ''' Builds 4-unit-thick rectangles starting 1 unit before each margin line, in unscaled page
    ''' units, at the same positions DrawMarginGrids draws. It reads the shared PrintSettings rather
    ''' than this instance.
    ''' </summary>
    Public Sub InitInMarginButtonRecs()
        Try
            Dim H As New Hashtable
            With mZendariaPrint.PrintSettings

                Dim PrintableArea = .PrintableArea
                Dim W As Integer = .PageWidth
                Dim Hi As Integer = .PageHeight

                Dim V As Integer = .cmHeaderTopMargin * .OnePointInCm + IIf(.Landscape, PrintableArea.Left, PrintableArea.Top)
                H.Add("Header", New Rectangle(0, V - 1, W, 4))
                ' The footer rectangle sits 20 units below the bottom margin line.
                V = -.cmBottomMargin * .OnePointInCm + 20 + IIf(.Landscape, PrintableArea.Right, PrintableArea.Bottom)
                H.Add("Footer", New Rectangle(0, V - 1, W, 4))
                V = .cmLeftMargin * .OnePointInCm + IIf(.Landscape, PrintableArea.Top, PrintableArea.Left)
                H.Add("LeftMargin", New Rectangle(V - 1, 0, 4, Hi))
                V = -.cmRightMargin * .OnePointInCm + IIf(.Landscape, PrintableArea.Bottom, PrintableArea.Right)
                H.Add("RightMargin", New Rectangle(V - 1, 0, 4, Hi))

                V = .cmTopMargin * .OnePointInCm + IIf(.Landscape, PrintableArea.Left, PrintableArea.Top)
                H.Add("TopMargin", New Rectangle(0, V - 1, W, 4))
                V = -.cmBottomMargin * .OnePointInCm + IIf(.Landscape, PrintableArea.Right, PrintableArea.Bottom)
                H.Add("BottomMargin", New Rectangle(0, V - 1, W, 4))
            End With
            ' The whole table is replaced, so no key from an earlier margin or orientation
            ' survives.
            mZendariaPrint.PrintSettings.MarginButtonRecs = H
        Catch ex As Exception
            mEEr.Report(ex, "ZendariaPrintPreview.InitInMarginButtonRecs", "", Nothing)
        End Try
    End Sub
    Public Property PrintableArea() As RectangleF
        Get
            ' Where no printer gives one (none installed), the page is the whole paper, as a printer without hard
            ' margins gives it; an empty area would leave no room for a row.
            If _PrintableArea.IsEmpty Then Return New RectangleF(0, 0, mZendariaPrint.PrintPaperSize.Width, mZendariaPrint.PrintPaperSize.Height)
            Return _PrintableArea
        End Get
        Set(ByVal value As RectangleF)
            _PrintableArea = value
        End Set
    End Property

    ''' <summary>
    ''' Copies only the printer name, collation, copies and page range; margins and orientation keep
    ''' the new object's defaults.
    ''' </summary>
    Public Function ToPrinterSettings() As Printing.PrinterSettings
        Return New Printing.PrinterSettings With {.PrinterName = PrinterName,
                                                  .Collate = Collate,
                                                  .Copies = Copies,
                                                  .PrintRange = PrintRange,
                                                  .FromPage = FromPage,
                                                  .ToPage = ToPage}
    End Function
End Class
