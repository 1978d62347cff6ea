' Lays out and prints a table drawn from the sheet's DataTable: column widths are fitted to the
' print area, data rows are split into pages by measured height, and each page is drawn with its
' header rows, a two-band column header, the data rows and an optional footer. Control runs from
' the constructor to PagesBreak, which fills ColWidths, RowHeights and BreakIndexs and writes
' "Break" into the MoreInfo column of each page's first row; Draw, PreView and Print then read
' those arrays. PagesBreak must therefore run before any page is drawn, since _Draw indexes
' BreakIndexs and DrawDataRow reads RowHeights. The two grid pens are shared state: PreView makes
' them dotted and Print makes them thin and solid before drawing.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports RenreDex.Zendaria.ZendariaPrint
Namespace Zendaria.ZendariaPrint
''' <summary>
''' Page renderer for one sheet type; all coordinates are computed in units divided by ScaleFactor,
''' because _Draw scales the Graphics by the same factor before anything is drawn.
''' </summary>
Public Class prCuocTC_1778
    Inherits cPrintBase
    ''' <summary>
    ''' Source of Data, the grid's ColWidths and the ColIndex_ positions that every layout routine
    ''' uses to find a column.
    ''' </summary>
    Private sheet As CuocTC.cCuocTC_1778
    ''' <summary>
    ''' One entry per page holding the RowIndex of that page's first data row; its length is the
    ''' page count, and page p covers rows BreakIndexs(p) up to BreakIndexs(p + 1) - 1.
    ''' </summary>
    Private BreakIndexs() As Integer
    ''' <summary>
    ''' Minimum widths indexed by column position, 24 entries; the trailing zeros give those columns
    ''' no floor.
    ''' </summary>
    Friend MinColWidths() As Integer = New Integer() {0, 35, 65, 150, 37, _
                                                             190, 50, 55, 120, 55, _
                                                             125, 42, 42, 42, 45, _
                                                             50, 70, 75, _
                                                             0, 0, 0, _
                                                             0, 0, 0}
    ''' <summary>
    ''' Measured height of each data row, indexed by RowIndex and sized in _PagesBreak; DrawDataRow
    ''' takes row heights only from here, so a row that was never measured keeps 0.
    ''' </summary>
    Private RowHeights() As Integer
    ''' <summary>
    ''' Pen for the line under each data row; its dash style and width are set by PreView or Print
    ''' just before drawing.
    ''' </summary>
    Private GridDotPen As New Pen(Color.Black)
    ''' <summary>
    ''' Pen for the line drawn above data rows whose Nhom is empty, styled together with GridDotPen.
    ''' </summary>
    Private GridDotPenSub As New Pen(Color.DimGray)
    Sub New(ByVal isheet As MiraLio.Interfaces.iSoltaVex)
        MakeNew(isheet)
    End Sub
    ''' <summary>
    ''' A null sheet leaves Data and ColWidths as Nothing, so the layout methods cannot run until a
    ''' sheet is supplied.
    ''' </summary>
    Private Sub MakeNew(ByVal isheet As MiraLio.Interfaces.iSoltaVex)
        sheet = isheet
        ' With 0.92, a print-area left edge of 46 becomes 46 / 0.92 = 50 units here, which the
        ' later ScaleTransform maps back to 46 on the page.
        ScaleFactor = 0.92
        If sheet Is Nothing Then
            Me.Data = Nothing
            Me.ColWidths = Nothing
        Else
            Me.Data = sheet.Data
            Me.ColWidths = sheet.ColWidths
        End If
        ' Report header and footer start hidden; _Draw turns them on per page (header on page 0,
        ' footer on the last page).
        Me.ReportHeader.Visible = False
        Me.GroupHeader.Visible = False
        Me.ReportFooter.Visible = False
    End Sub

    ''' <summary>
    ''' Returns the number of pages; pass False to keep the current ColWidths instead of recomputing
    ''' them.
    ''' </summary>
    Public Overrides Function PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Return _PagesBreak(ReAutoCelWidth)
    End Function
    ''' <summary>
    ''' Measures text on an off-screen bitmap the size of the page so heights match later drawing.
    ''' It first advances FromTop past the first page's title, LU and column-header rows exactly as
    ''' _Draw does, then walks the data rows in RowIndex order, stores each height and looks one row
    ''' ahead: when that next row would reach the content bottom, the next row opens a new page.
    ''' Returns BreakIndexs.Length, or 0 when there are no data rows or an exception occurs.
    ''' </summary>
    Private Function _PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Try
            ' Cleared first so an empty result leaves no stale breaks from an earlier run.
            BreakIndexs = Nothing
            Dim PrintArea As Rectangle = mZendariaPrint.PrintSettings.PrintArea

            Dim rBM As New Bitmap(mZendariaPrint.PrintSettings.PageWidth, mZendariaPrint.PrintSettings.PageHeight)
            Dim gr As Graphics = Graphics.FromImage(rBM)
            Dim RowHeight As Integer, RowIndex As Integer = 0, rStr As String
            Dim PageIndex As Integer = 0, NewPage As Boolean = True
            ' FromTop is the running vertical position; the Draw_ helpers take it ByRef and move
            ' it down by what they would draw.
            Dim FromTop As Integer = mZendariaPrint.PrintSettings.PrintArea.Top / ScaleFactor
            ' Widths are recomputed before any text is measured, because wrapped-text heights
            ' depend on column widths.
            If ReAutoCelWidth Then ColWidths = AutoColWidths(Me.Data, sheet.ColWidths, MinColWidths)

            ' The local PageIndex is still 0 here, so the first page always reserves room for the
            ' title and LU rows.
            If PageIndex = 0 Then
                Draw_TieuDeBang(gr, FromTop)
                Draw_LU(gr, FromTop)
            End If
            Draw_TieuDeCot(gr, FromTop)

            ReportFooter.Visible = False
            Dim ContentArea As Rectangle
            ' Local rectangle for the break test; its bottom keeps ReportFooterHeight free on
            ' every page. For example, a print-area bottom of 1104 gives 1200 units, and a footer
            ' height of 100 leaves a bottom of 1100.
            ContentArea.Location = New Point(mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor, FromTop)
            ContentArea.Size = New Size(mZendariaPrint.PrintSettings.PrintArea.Width / ScaleFactor, mZendariaPrint.PrintSettings.PrintArea.Bottom / ScaleFactor - ReportFooterHeight - ContentArea.Top)

            ' Sized LastRowIndex + 1 so any RowIndex up to LastRowIndex can be stored directly.
            ReDim RowHeights(LastRowIndex)

            ' TH, LU and CH rows are drawn by the header routines, and rows with a negative Height
            ' are hidden, so only visible data rows take part; sorting by RowIndex keeps pages in
            ' sheet order.
            Dim DRs() As DataRow = Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
            ' With no data rows, BreakIndexs stays Nothing and the page count is 0.
            If DRs Is Nothing Then Return 0
            If DRs.Length = 0 Then Return 0

            For i As Integer = 0 To DRs.Length - 1
                With DRs(i)
                    RowIndex = ToInt(.Item("RowIndex"), 0)
                    RowHeight = ToInt(.Item("Height"), 0)
                    If RowHeight >= 0 Then
                        ' A non-numeric STT is read through a Range to get its displayed value,
                        ' and "0" counts as blank, so NgaySt is positive only for numbered rows.
                        rStr = ToStr(.Item("STT"), "")
                        If rStr <> "" And Not IsNumber(rStr) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                        If rStr = "0" Then rStr = ""
                        Dim NgaySt As Integer = ToInt(rStr, 0)

                        ' NewPage starts True, so the first data row always opens page 0; the
                        ' MoreInfo column then carries the page breaks inside the DataTable as
                        ' well.
                        If NewPage = True Then
                            .Item("MoreInfo") = "Break"
                            ' Grows the array to PageIndex + 1 entries, keeping the earlier
                            ' breaks.
                            ReDim Preserve BreakIndexs(PageIndex)
                            BreakIndexs(PageIndex) = RowIndex
                            NewPage = False
                            ' Pages after the first have no title or LU rows: the content starts
                            ' below the group header and FromTop is reset to the print-area top
                            ' and moved past a fresh column-header band.
                            If i > 0 Then
                                ContentArea.Location = New Point(ContentArea.Left, mZendariaPrint.PrintSettings.PrintArea.Top / ScaleFactor + GroupHeaderHeight)
                                ContentArea.Size = New Size(ContentArea.Width, mZendariaPrint.PrintSettings.PrintArea.Bottom / ScaleFactor - ReportFooterHeight - ContentArea.Top)
                                FromTop = mZendariaPrint.PrintSettings.PrintArea.Top / ScaleFactor
                                Draw_TieuDeCot(gr, FromTop)
                            End If
                        Else
                            .Item("MoreInfo") = ""
                        End If

                        rStr = ""
                        ' Only numbered rows have their text measured; other rows keep their
                        ' stored Height, raised later to DefaultRowHeight.
                        If NgaySt > 0 Then
                            rStr = ToStr(.Item("TenVT"), "")
                            If rStr <> "" Then
                                ' Text containing sp_iCell is held in Range form, so its displayed
                                ' value is extracted before measuring.
                                If rStr.Contains(sp_iCell) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                                ' Measured at the column width less 3, the inset used when
                                ' drawing, with a 300-unit cap, so wrapped text returns its full
                                ' multi-line height; three lines of about 15 units give 45, which
                                ' beats a stored 20.
                                If rStr <> "" Then RowHeight = Math.Max(RowHeight, gr.MeasureString(rStr, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_TenVT) - 3, 300)).Height)
                            End If
                            rStr = ToStr(.Item("NhomHang"), "")
                            If rStr <> "" Then
                                If rStr.Contains(sp_iCell) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                                If rStr <> "" Then RowHeight = Math.Max(RowHeight, gr.MeasureString(rStr, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_NhomHang) - 3, 300)).Height)
                            End If
                            rStr = ToStr(.Item("DiaHinh"), "")
                            If rStr <> "" Then
                                If rStr.Contains(sp_iCell) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                                If rStr <> "" Then RowHeight = Math.Max(RowHeight, gr.MeasureString(rStr, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_DiaHinh) - 3, 300)).Height)
                            End If
                            rStr = ToStr(.Item("HinhThucVC"), "")
                            If rStr <> "" Then
                                If rStr.Contains(sp_iCell) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                                If rStr <> "" Then RowHeight = Math.Max(RowHeight, gr.MeasureString(rStr, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_HinhThucVC) - 3, 300)).Height)
                            End If
                        End If

                        ' Every row is at least DefaultRowHeight tall, whatever its stored Height.
                        If RowHeight < DefaultRowHeight Then RowHeight = DefaultRowHeight
                        ' DrawDataRow later draws this row at exactly this height, so the layout
                        ' here and on the page agree.
                        RowHeights(RowIndex) = RowHeight
                        FromTop += RowHeight
                        ' Look-ahead: the next row is measured the same way, and if FromTop plus
                        ' its height reaches ContentArea.Bottom, that row starts a new page. With
                        ' FromTop 1060, a next height of 45 and a bottom of 1100, 1105 >= 1100
                        ' forces a break; a row that would end exactly on the bottom also moves.
                        If i < DRs.Length - 1 Then
                            RowHeight = CInt(DRs(i + 1).Item("Height"))
                            If RowHeight >= 0 Then
                                rStr = ToStr(DRs(i + 1).Item("STT"), "")
                                If rStr <> "" And Not IsNumber(rStr) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                                If rStr = "0" Then rStr = ""
                                Dim NgaySt_Next As Integer = ToInt(rStr, 0)
                                rStr = ""
                                If NgaySt_Next > 0 Then
                                    rStr = ToStr(DRs(i + 1).Item("TenVT"), "")
                                    If rStr <> "" Then
                                        If rStr.Contains(sp_iCell) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                                        If rStr <> "" Then RowHeight = Math.Max(RowHeight, gr.MeasureString(rStr, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_TenVT) - 3, 300)).Height)
                                    End If
                                    rStr = ToStr(DRs(i + 1).Item("NhomHang"), "")
                                    If rStr <> "" Then
                                        If rStr.Contains(sp_iCell) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                                        If rStr <> "" Then RowHeight = Math.Max(RowHeight, gr.MeasureString(rStr, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_NhomHang) - 3, 300)).Height)
                                    End If
                                    rStr = ToStr(DRs(i + 1).Item("DiaHinh"), "")
                                    If rStr <> "" Then
                                        If rStr.Contains(sp_iCell) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                                        If rStr <> "" Then RowHeight = Math.Max(RowHeight, gr.MeasureString(rStr, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_DiaHinh) - 3, 300)).Height)
                                    End If
                                    rStr = ToStr(DRs(i + 1).Item("HinhThucVC"), "")
                                    If rStr <> "" Then
                                        If rStr.Contains(sp_iCell) Then rStr = CType(New Range(1, 1, rStr).Value, String)
                                        If rStr <> "" Then RowHeight = Math.Max(RowHeight, gr.MeasureString(rStr, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_HinhThucVC) - 3, 300)).Height)
                                    End If
                                End If
                                If RowHeight < DefaultRowHeight Then RowHeight = DefaultRowHeight
                                If FromTop + RowHeight >= ContentArea.Bottom Then
                                    PageIndex += 1
                                    NewPage = True
                                End If
                            Else
                                ' For a next row without a usable height, the default row height
                                ' is used for the fit test.
                                If FromTop + DefaultRowHeight >= ContentArea.Bottom Then
                                    Me.PageIndex += 1
                                    NewPage = True
                                End If
                            End If
                        Else
                            If FromTop + DefaultRowHeight >= ContentArea.Bottom Then
                                PageIndex += 1
                                NewPage = True
                            End If
                        End If
                    Else
                        If FromTop + DefaultRowHeight >= ContentArea.Bottom Then
                            PageIndex += 1
                            NewPage = True
                        End If
                    End If
                End With
            Next
            ' The measuring surfaces are only needed inside this method.
            gr.Dispose()
            rBM.Dispose()

            ' Keeps the current page in range when a re-break yields fewer pages; viewing index 4
            ' and getting 3 pages moves it to 2.
            If Me.PageIndex > BreakIndexs.Length - 1 Then Me.PageIndex = BreakIndexs.Length - 1
            Return BreakIndexs.Length
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.PagesBreak", "", Nothing)
            Return 0
        End Try
    End Function

    Public Function RePagesBreak() As Boolean
        Try
            If Me.PageCount = 1 Then
                Return False
            End If

        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.RePagesBreak", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a column position to the type tag and rounding digits that ColumnAutoWith uses for
    ''' measuring. Round_Digits is reset to 0 first so each call starts clean, the first matching
    ''' Case wins, and any column not listed is treated as "Formula".
    ''' </summary>
    Private Function GetColumnType(ByVal ColumnIndex As Integer, _
                                   ByRef Round_Digits As Byte) As String
        With sheet
            Round_Digits = 0
            Select Case ColumnIndex
                Case .ColIndex_State, .ColIndex_STT, _
                     .ColIndex_MSVT, .ColIndex_TenVT, _
                     .ColIndex_DVTinh, _
                     .ColIndex_NhomHang, .ColIndex_DVNhomHang, .ColIndex_DiaHinh, .ColIndex_HinhThucVC
                    Return "String"
                Case .ColIndex_HSQuyDoiDonVi, .ColIndex_DMBocXep, .ColIndex_DM10mDau, .ColIndex_DM10mTiep, .ColIndex_TongDM
                    ' Four decimals for these ratio and norm columns, so their widths allow for
                    ' the longer figures.
                    Round_Digits = 4
                    Return "StringDouble"
                Case .ColIndex_CuLy
                    Round_Digits = 0
                    Return "StringDouble"
                Case .ColIndex_ChiPhiKhac, .ColIndex_TongCuoc
                    Round_Digits = 0
                    Return "Formula"
                Case Else
                    Return "Formula"
            End Select
        End With
    End Function
    ''' <summary>
    ''' Each visible column (grid width above 1) gets a measured width raised to its minimum, and
    ''' the widths are summed. Spare print width is shared out: one eighth goes to every column in
    ''' proportion to its width, and the other seven eighths go to the TenVT column. When the
    ''' columns are too wide, the TenVT column alone absorbs the overflow, down to its minimum. On
    ''' an exception the grid widths come back unchanged.
    ''' </summary>
    Friend Function AutoColWidths(ByVal Data As DataTable, _
                                  ByVal GridColWidths() As Integer, _
                                  ByVal MinColWidths() As Integer) As Integer()
        Try
            ' The floors applied below come from this table, not from the array passed in.
            MinColWidths = New Integer() {0, 35, 55, 80, 37, _
                                          70, 50, 55, 70, 40, _
                                          70, 42, 42, 42, 42, _
                                          45, 50, 65, _
                                          0, 0, 0, _
                                          0, 0, 0}

            Dim PrintArea_width As Integer = mZendariaPrint.PrintSettings.PrintArea.Width / ScaleFactor
            Dim PrintArea_height As Integer = mZendariaPrint.PrintSettings.PrintArea.Height / ScaleFactor

            ' Columns that are not visible keep 0 here, and the proportional share below leaves
            ' them at 0 (0 times anything).
            Dim NewColWidths(GridColWidths.Length - 1) As Integer
            Dim round_digits As Byte = 0
            Dim Total As Integer = 0
            Dim TypeString As String
            Dim LeftSpaceCI As Integer = sheet.ColIndex_TenVT
            For i As Integer = 0 To NewColWidths.Length - 1
                ' A width of 0 or 1 means the column is hidden; the drawing routines use the same
                ' "> 1" test.
                If GridColWidths(i) > 1 Then

                    TypeString = GetColumnType(i, round_digits)
                    NewColWidths(i) = ColumnAutoWith(i, TypeString, MinColWidths(i), round_digits, "", "", 6)
                    If NewColWidths(i) < MinColWidths(i) Then NewColWidths(i) = MinColWidths(i)
                    Total += NewColWidths(i)
                End If
            Next

            ' Example: a print width of 1000 and a total of 800 leave dWidth 200, which is shared
            ' as described below.
            Dim dWidth As Integer = PrintArea_width - Total
            If dWidth > 0 Then
                Dim SpaceContainerCount As Integer = 8

                'Add to End Columns
                For i As Integer = 0 To NewColWidths.Length - 1
                    ' Floating-point share assigned back into an Integer, so it is rounded; a
                    ' column of 80 gets 80 * 200 / 800 / 8 = 2.5, rounded by Visual Basic's
                    ' rounding to even.
                    NewColWidths(i) += NewColWidths(i) * dWidth / Total / SpaceContainerCount
                Next

                ' With dWidth 200, the TenVT column gains 7 * 200 / 8 = 175.
                NewColWidths(LeftSpaceCI) += ((SpaceContainerCount - 1) * dWidth / (SpaceContainerCount))
            Else
                ' dWidth is zero or negative here, so the TenVT column shrinks by the overflow,
                ' but not below its minimum.
                NewColWidths(LeftSpaceCI) += dWidth
                If NewColWidths(LeftSpaceCI) < MinColWidths(LeftSpaceCI) Then NewColWidths(LeftSpaceCI) = MinColWidths(LeftSpaceCI)
            End If
            Return NewColWidths
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.AutoColWidths", "", Nothing)
            Return GridColWidths
        End Try
    End Function


    ''' <summary>
    ''' Draws the Nhom 'TH' rows across the full table width, taking each row's text, font and
    ''' alignment from the Range parsed out of its STT cell. T is ByRef and is moved down by each
    ''' row's height, so callers continue below the last row. Rows with text are sized to their
    ''' wrapped height, with floors of 26, 20 and 24 for RowIndex 0, 1 and 2; rows without text keep
    ''' their stored Height, and rows with a negative Height take no space.
    ''' </summary>
    Private Sub Draw_TieuDeBang(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
        Dim RowHeigh As Integer, rStr As String, TL As Range, RowIndex As Integer
        Dim w As Integer
        Dim RowRect As Rectangle
        Dim DRs() As DataRow = Data.Select("(Nhom='TH')", "RowIndex")
        ' The total covers every column, hidden ones adding 0, so the title spans the whole table.
        For i As Integer = 0 To ColWidths.Length - 1
            w += ColWidths(i)
        Next
        Dim L As Integer = PrintSettings.PrintArea.Left / ScaleFactor
        For i As Integer = 0 To DRs.Length - 1
            With DRs(i)
                RowIndex = ToInt(.Item("RowIndex"), 0)
                RowHeigh = ToInt(.Item("Height"), 0)
                If RowHeigh >= 0 Then
                    rStr = ToStr(.Item("STT"), "")
                    TL = New Range(-1, -1, 0, 0)
                    TL.FromStr(1, 1, rStr)
                    rStr = CType(TL.Value, String)
                    If rStr <> "" Then
                        ' Measured at the full width less the 3-unit left inset used when drawing.
                        RowHeigh = gr.MeasureString(rStr, TL.Font, New SizeF(w - 3, 100), TL.StringFormat).Height
                        If RowIndex = 0 Then
                            If RowHeigh < 26 Then RowHeigh = 26
                        ElseIf RowIndex = 1 Then
                            If RowHeigh < 20 Then RowHeigh = 20
                        ElseIf RowIndex = 2 Then
                            If RowHeigh < 24 Then RowHeigh = 24
                        End If
                        ' Text is inset 3 units from the left and 1 from the top, and is 2 units
                        ' shorter than the row.
                        RowRect = New Rectangle(L + 3, T + 1, w - 3, RowHeigh - 2)
                        gr.DrawString(rStr, TL.Font, New SolidBrush(Color.Black), RowRect, TL.StringFormat)
                    End If
                    RowRect = New Rectangle(L, T, w, RowHeigh)
                End If
                ' Zero-height rows leave T where it is.
                If RowHeigh > 0 Then
                    T += RowHeigh
                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Draws the Nhom 'LU' rows in a block aligned to the TongCuoc column: the ChiPhiKhac text is
    ''' right-aligned so it ends at that column's left edge, and for RowIndex 3 and 4 the TongCuoc
    ''' value is boxed inside the column. Every visible row takes DefaultRowHeight whatever its
    ''' stored Height, which _PagesBreak relies on when it calls this to advance FromTop.
    ''' </summary>
    Private Sub Draw_LU(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
        Dim RowHeigh As Integer, rStr As String, RowIndex As Integer
        Dim L As Integer, rW As Integer
        Dim RowRect As Rectangle
        Dim DRs() As DataRow = Data.Select("(Nhom='LU')", "RowIndex")
        L = PrintSettings.PrintArea.Left / ScaleFactor
        ' Adds the widths of all columns before TongCuoc to find its left edge.
        For i As Integer = 0 To sheet.ColIndex_TongCuoc - 1
            L += ColWidths(i)
        Next
        For i As Integer = 0 To DRs.Length - 1
            With DRs(i)
                RowIndex = ToInt(.Item("RowIndex"), 0)
                RowHeigh = ToInt(.Item("Height"), 0)
                If RowHeigh >= 0 Then

                    RowHeigh = DefaultRowHeight
                    rStr = ToStr(.Item("ChiPhiKhac"), "")
                    If rStr <> "" Then
                        ' The label's width plus 8 units of padding decides how far left of the
                        ' TongCuoc column the label starts.
                        rW = gr.MeasureString(rStr, mFonts.BaseFonts_11, New SizeF(500, 30)).Width + 8
                        RowRect = New Rectangle(L - rW + 3, T + 1, rW - 3, RowHeigh - 2)
                        gr.DrawString(rStr, mFonts.BaseFonts_11, Brushes.Black, RowRect, mStringFormats.StrFormatMiddleRight)

                        RowRect = New Rectangle(L, T, rW, RowHeigh)
                    End If

                    RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_TongCuoc), RowHeigh - 1)
                    rStr = ToStr(.Item("TongCuoc"), "")

                    ' Only RowIndex 3 and 4 get a box and a value; other LU rows show only their
                    ' label.
                    Select Case RowIndex
                        Case 3
                            gr.DrawRectangle(Pens.Black, New Rectangle(L, T, ColWidths(sheet.ColIndex_TongCuoc), RowHeigh - 3))
                            ' Whole number formatted by FormatDouble with 0 decimals.
                            rStr = FormatDouble(ToDbl(rStr, 0), 0, False, True)
                            If rStr <> "" Then
                                gr.DrawString(rStr, mFonts.BaseFonts_11, Brushes.Black, RowRect, mStringFormats.StrFormatMiddleRight)
                            End If

                        Case 4
                            gr.DrawRectangle(Pens.Black, New Rectangle(L, T, ColWidths(sheet.ColIndex_TongCuoc), RowHeigh - 3))
                            ' The number is turned into its default string and any "." is replaced
                            ' by Derchar.
                            rStr = ToDbl(rStr, 0)
                            rStr = rStr.Replace(".", Derchar)
                            If rStr <> "" Then
                                gr.DrawString(rStr, mFonts.BaseFonts_11, Brushes.Black, RowRect, mStringFormats.StrFormatMiddleRight)
                            End If

                    End Select
                End If
                If RowHeigh > 0 Then
                    T += RowHeigh
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Draws the column-header band from the first Nhom 'CH' row, whose cells 1 to
    ''' ColIndex_TongCuoc hold the captions. The band is RowHH + RowHD tall: RowHD is the tallest
    ''' bold caption, at least DefaultRowHeight, and RowHH is a 20-unit band placed over the
    ''' DMBocXep, DM10mDau and DM10mTiep columns. T is moved below the band; with no CH row nothing
    ''' is drawn and T is unchanged.
    ''' </summary>
    Private Sub Draw_TieuDeCot(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)

        Dim RowHeigh As Integer, rStr As String, TL As Range, RowIndex As Integer

        Dim RowRect As Rectangle

        Dim DRs() As DataRow = Data.Select("(Nhom='CH')", "RowIndex")
        If DRs Is Nothing Then Exit Sub
        If DRs.Length = 0 Then Exit Sub
        With DRs(0)
            RowIndex = .Item("RowIndex")

            Dim RowHH As Integer = 20
            Dim RowHD As Integer = DefaultRowHeight    'Tieu de 1
            ' Measures every visible caption so all header cells share one height.
            For C As Integer = 1 To sheet.ColIndex_TongCuoc
                If ColWidths(C) > 1 Then
                    TL = New Range(1, 1, ToStr(.Item(C), ""))
                    rStr = CType(TL.Value, String)
                    If rStr <> "" Then
                        RowHD = Math.Max(RowHD, gr.MeasureString(rStr, mFonts.BaseFonts_BaseBold, New Size(ColWidths(C), 100)).Height)
                    End If
                End If
            Next
            ' The group band is drawn only if at least one of its three columns is visible.
            Dim ChieuRongCotTong As Integer = ColWidths(sheet.ColIndex_DMBocXep) + ColWidths(sheet.ColIndex_DM10mDau) + ColWidths(sheet.ColIndex_DM10mTiep)
            If ChieuRongCotTong > 1 Then
                Dim ChieuDaiTruocCotBocXep As Integer = PrintSettings.PrintArea.Left / ScaleFactor
                ' Adds the widths of columns 1 up to the one before DMBocXep to find where the
                ' group band starts.
                For c As Integer = 1 To sheet.ColIndex_DMBocXep - 1
                    ChieuDaiTruocCotBocXep += ColWidths(c)
                Next
                RowRect = New Rectangle(ChieuDaiTruocCotBocXep, T, ChieuRongCotTong, RowHH)

                gr.FillRectangle(AppMain.Brush_ColTitleBG, RowRect)
                gr.DrawRectangle(Pens.Black, RowRect)
                gr.DrawString("Định mức", mFonts.BaseFonts_BaseBold, Brushes.Black, RowRect, mStringFormats.StrFormatMiddleCenter)
            End If


            RowIndex += 1
            Dim L As Integer = PrintSettings.PrintArea.Left / ScaleFactor
            ' Columns outside the group get one cell of full band height; grouped columns get a
            ' cell under the group band.
            For c As Integer = 1 To sheet.ColIndex_TongCuoc
                If ColWidths(c) > 1 Then
                    TL = New Range(1, 1, ToStr(.Item(c), ""))
                    rStr = CType(TL.Value, String)
                    If rStr <> "" Then
                        RowRect = New Rectangle(L, T, ColWidths(c), RowHH + RowHD)

                        ' Columns whose index lies between DMBocXep and DM10mTiep start RowHH
                        ' lower, under the "Định mức" band.
                        If c >= sheet.ColIndex_DMBocXep And c <= sheet.ColIndex_DM10mTiep Then
                            RowRect = New Rectangle(L, T + RowHH, ColWidths(c), RowHD + 0)
                        End If


                        gr.FillRectangle(AppMain.Brush_ColTitleBG, RowRect)
                        gr.DrawRectangle(Pens.Black, RowRect)
                        gr.DrawString(rStr, mFonts.BaseFonts_BaseBold, Brushes.Black, RowRect, mStringFormats.StrFormatMiddleCenter)
                    End If
                End If
                ' Advanced for every column, hidden or without a caption, so later columns stay
                ' aligned.
                L += ColWidths(c)
            Next

            ' Callers continue below the full two-row band.
            T += (RowHH + RowHD)

        End With
    End Sub


    ''' <summary>
    ''' Draws one data row left to right across the visible columns at the height stored in
    ''' RowHeights, so PagesBreak must have run. Before each column, L moves by the previous
    ''' column's RowRect width; the text box is inset 1 unit from the top and a vertical line closes
    ''' each column on the right. MSVT, TenVT and DVTinh show only when STT is non-blank; NhomHang,
    ''' DVNhomHang, HSQuyDoiDonVi and HSDiaHinh show only when Nhom is non-empty, and numeric zeros
    ''' are left blank.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As System.Drawing.Graphics, ByVal DR As System.Data.DataRow, ByRef T As Integer)
        Dim TL As New Range(-1, -1, 0, 0)
        Dim rStr As String, RowHeigh As Integer, RowIndex As Integer

        Dim RowRect As Rectangle
        Dim MyFont As Font = mFonts.BaseFonts_11
        Dim Nhom As String = CType(DR("Nhom"), String)
        With DR
            RowIndex = ToInt(.Item("RowIndex"), 0)
            RowHeigh = RowHeights(RowIndex)
            If RowHeigh >= 0 Then

                Dim L As Integer = mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor
                ' Left border of the row.
                gr.DrawLine(Pens.Black, L, T, L, T + RowHeigh)

                ' Zero-width start, so the first visible column begins at the left edge when the
                ' State column is hidden.
                RowRect = New Rectangle(0, 0, 0, 0)
                If ColWidths(sheet.ColIndex_State) > 1 Then

                    RowRect = New Rectangle(L, T, ColWidths(0), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If
                ' STT is kept to decide whether the item columns that follow show their text.
                rStr = New Range(1, 1, ToStr(.Item("STT"), "")).Value
                Dim STT As String = rStr
                If ColWidths(sheet.ColIndex_STT) > 1 Then
                    ' Example: a State column 35 wide at L = 50 puts the STT column at 85.
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_STT), RowHeigh - 1)
                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopCenter)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_STT), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If


                If ColWidths(sheet.ColIndex_MSVT) > 1 Then
                    rStr = New Range(1, 1, ToStr(.Item("MSVT"), "")).Value
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_MSVT), RowHeigh - 1)
                    If rStr <> "" And STT <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopLeft)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_MSVT), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If
                If ColWidths(sheet.ColIndex_TenVT) > 1 Then
                    rStr = New Range(1, 1, ToStr(.Item("TenVT"), "")).Value
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_TenVT), RowHeigh - 1)
                    If rStr <> "" And STT <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopLeft)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_TenVT), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_DVTinh) > 1 Then
                    rStr = New Range(1, 1, ToStr(.Item("DVTinh"), "")).Value
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_DVTinh), RowHeigh - 1)
                    If rStr <> "" And STT <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopCenter)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_DVTinh), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_NhomHang) > 1 Then
                    rStr = New Range(1, 1, ToStr(.Item("NhomHang"), "")).Value
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_NhomHang), RowHeigh - 1)
                    If Nhom <> "" And rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopLeft)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_NhomHang), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If
                If ColWidths(sheet.ColIndex_DVNhomHang) > 1 Then
                    rStr = New Range(1, 1, ToStr(.Item("DVNhomHang"), "")).Value
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_DVNhomHang), RowHeigh - 1)
                    If Nhom <> "" And rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopCenter)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_DVNhomHang), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_HSQuyDoiDonVi) > 1 Then
                    rStr = ToStr(.Item("HSQuyDoiDonVi"), "")
                    ' Formatted as a number, with "." replaced by Derchar; a value of 0 becomes
                    ' "0" and is then blanked.
                    rStr = ToDbl(rStr, 0)
                    rStr = rStr.Replace(".", Derchar)
                    If rStr = "0" Then rStr = ""
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_HSQuyDoiDonVi), RowHeigh - 1)
                    If Nhom <> "" And rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopCenter)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_HSQuyDoiDonVi), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If


                If ColWidths(sheet.ColIndex_DiaHinh) > 1 Then
                    rStr = ToStr(New Range(1, 1, ToStr(.Item("DiaHinh"), "")).Value, "")
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_DiaHinh), RowHeigh - 1)
                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopLeft)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_DiaHinh), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_HSDiaHinh) > 1 Then
                    rStr = ToStr(.Item("HSDiaHinh"), "")
                    rStr = ToDbl(rStr, 0)
                    rStr = rStr.Replace(".", Derchar)
                    If rStr = "0" Then rStr = ""
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_HSDiaHinh), RowHeigh - 1)
                    If Nhom <> "" And rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopCenter)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_HSDiaHinh), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If
                ' Captured for the CuLy rule below; it stays empty when the HinhThucVC column is
                ' hidden, and then that rule never blanks CuLy.
                Dim HinhThucVc As String = ""
                If ColWidths(sheet.ColIndex_HinhThucVC) > 1 Then
                    rStr = ToStr(New Range(1, 1, ToStr(.Item("HinhThucVC"), "")).Value, "")
                    HinhThucVc = rStr
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_HinhThucVC), RowHeigh - 1)
                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopLeft)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_HinhThucVC), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_DMBocXep) > 1 Then
                    rStr = CType(ToDbl(New Range(1, 1, ToStr(.Item("DMBocXep"), "")).Value, 0), String)
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_DMBocXep), RowHeigh - 1)
                    rStr = rStr.Replace(".", Derchar)
                    If rStr = "0" Then rStr = ""
                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopCenter)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_DMBocXep), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_DM10mDau) > 1 Then
                    rStr = CType(ToDbl(New Range(1, 1, ToStr(.Item("DM10mDau"), "")).Value, 0), String)
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_DM10mDau), RowHeigh - 1)
                    rStr = rStr.Replace(".", Derchar)
                    If rStr = "0" Then rStr = ""
                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopCenter)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_DM10mDau), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_DM10mTiep) > 1 Then
                    rStr = CType(ToDbl(New Range(1, 1, ToStr(.Item("DM10mTiep"), "")).Value, 0), String)
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_DM10mTiep), RowHeigh - 1)
                    rStr = rStr.Replace(".", Derchar)
                    If rStr = "0" Then rStr = ""
                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopCenter)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_DM10mTiep), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If


                If ColWidths(sheet.ColIndex_CuLy) > 1 Then
                    rStr = CType(ToDbl(New Range(1, 1, ToStr(.Item("CuLy"), "")).Value, 0), String)
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_CuLy), RowHeigh - 1)
                    rStr = rStr.Replace(".", Derchar)
                    If rStr = "0" Then rStr = ""

                    ' When the transport form, trimmed and lower-cased, equals one of these four
                    ' texts, the CuLy cell is left blank.
                    If HinhThucVc.Trim.ToLower = "bốc dỡ" Or HinhThucVc.Trim.ToLower = "bốc xếp" Or HinhThucVc.Trim.ToLower = "bốc lên" Or HinhThucVc.Trim.ToLower = "dỡ xuống" Then
                        rStr = ""
                    End If


                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopCenter)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_CuLy), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_TongDM) > 1 Then
                    rStr = CType(ToDbl(New Range(1, 1, ToStr(.Item("TongDM"), "")).Value, 0), String)
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_TongDM), RowHeigh - 1)
                    rStr = rStr.Replace(".", Derchar)
                    If rStr = "0" Then rStr = ""
                    ' Totals and amounts are right-aligned, unlike the centred norm columns.
                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopRight)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_TongDM), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_ChiPhiKhac) > 1 Then
                    rStr = CType(ToDbl(New Range(1, 1, ToStr(.Item("ChiPhiKhac"), "")).Value, 0), String)
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_ChiPhiKhac), RowHeigh - 1)
                    ' Whole-number amount formatted by FormatDouble with 0 decimals.
                    rStr = FormatDouble(ToDbl(rStr, 0), 0, False, True)
                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopRight)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_ChiPhiKhac), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If

                If ColWidths(sheet.ColIndex_TongCuoc) > 1 Then
                    ' FormatGiaVatTu decides how the TongCuoc value is shown.
                    rStr = FormatGiaVatTu(ToDbl(New Range(1, 1, ToStr(.Item("TongCuoc"), "")).Value, 0), False)
                    L += RowRect.Width : RowRect = New Rectangle(L, T + 1, ColWidths(sheet.ColIndex_TongCuoc), RowHeigh - 1)
                    If rStr <> "" Then gr.DrawString(rStr, MyFont, Brushes.Black, RowRect, mStringFormats.StrFormatTopRight)
                    RowRect = New Rectangle(L, T, ColWidths(sheet.ColIndex_TongCuoc), RowHeigh)
                    gr.DrawLine(Pens.Black, RowRect.Right, RowRect.Top, RowRect.Right, RowRect.Bottom)
                End If
                ' L is moved past the last column so the horizontal lines span exactly the drawn
                ' width.
                T += RowHeigh
                L += RowRect.Width
                ' Rows with an empty Nhom also get a line along their top edge, drawn with
                ' GridDotPenSub.
                If Nhom = "" Then
                    gr.DrawLine(GridDotPenSub, PrintSettings.PrintArea.Left / ScaleFactor, T - RowHeigh, L, T - RowHeigh)
                End If
                gr.DrawLine(GridDotPen, PrintSettings.PrintArea.Left / ScaleFactor, T, L, T)
                ' Right edge of the last drawn row; DrawData uses it for the page's closing line.
                Me.MaxRightDrawed = L
            End If
        End With
    End Sub

    Private MaxRightDrawed As Integer
    ''' <summary>
    ''' Draws the data rows whose RowIndex lies from RowIndex1 to RowIndex2, leaving out the TH, LU
    ''' and CH rows, starting at FromTop. ContentBottom is returned ByRef as the y below the last
    ''' row, and a solid closing line runs from the left edge to MaxRightDrawed. Returns False when
    ''' no rows match or drawing fails.
    ''' </summary>
    Private Function DrawData(ByRef gr As System.Drawing.Graphics, _
                                ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, _
                                ByVal ColWidths() As Integer, _
                                ByRef ContentBottom As Integer, ByVal FromTop As Integer) As Boolean
        Try
            ' The range is built into the filter text from the two integers, and sorting by
            ' RowIndex keeps rows in layout order.
            Dim DRs() As DataRow = Data.Select("(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")AND(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            If DRs Is Nothing Then Return False
            If DRs.Length = 0 Then Return False
            Dim T As Integer = FromTop

            For i As Integer = 0 To DRs.Length - 1
                DrawDataRow(gr, DRs(i), T)
            Next
            ContentBottom = T
            gr.DrawLine(Pens.Black, PrintSettings.PrintArea.Left / ScaleFactor + 1, T, Me.MaxRightDrawed, T)
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.DrawData", "", Nothing)
            Return False
        End Try
    End Function

    Public Overloads Function Draw(ByRef gr As System.Drawing.Graphics, ByVal PageIndex As Integer) As Boolean
        Return _Draw(gr, PageIndex)
    End Function
    ''' <summary>
    ''' Renders one page on an unscaled Graphics: clears it, applies ScaleFactor, then draws the
    ''' page header, the first-page title and LU rows, the column-header band, the page's rows and
    ''' the footers. The page's rows come from BreakIndexs, as set up by PagesBreak. For BreakIndexs
    ''' {5, 40, 77}, page 1 draws rows 40 to 76 and page 2 draws rows 77 to LastRowIndex.
    ''' </summary>
    Private Overloads Function _Draw(ByRef gr As System.Drawing.Graphics, ByVal PageIndex As Integer) As Boolean
        Me.ReportHeader.Visible = (PageIndex = 0)
        ' The report footer appears only on the last page, and only when CoInChuKy is set.
        Me.ReportFooter.Visible = (CoInChuKy And PageIndex = BreakIndexs.Length - 1)
        gr.Clear(Color.White)
        ' From here on every coordinate is in scaled units, which is why positions are divided by
        ' ScaleFactor.
        gr.ScaleTransform(ScaleFactor, ScaleFactor)
        Me.DrawPrintableBorder(gr)

        With PageHeader
            .Top = Me.PageHeaderTop
            .Left = mZendariaPrint.PrintSettings.LeftMargin / Me.ScaleFactor
            .Width = (mZendariaPrint.PrintSettings.PageWidth - mZendariaPrint.PrintSettings.HorizontalMargin) / Me.ScaleFactor
            If .Visible Then .Draw(gr, PageIndex)
        End With
        Dim FromTop As Integer, ContentBottom As Integer
        Dim RowIndex1 As Integer, RowIndex2 As Integer
        With mZendariaPrint.PrintSettings.PrintArea
            FromTop = .Top / ScaleFactor
            ' The same first-page blocks that _PagesBreak laid out, so rows land where the page
            ' breaks expect.
            If PageIndex = 0 Then
                Draw_TieuDeBang(gr, FromTop)
                Draw_LU(gr, FromTop)

            End If
            Draw_TieuDeCot(gr, FromTop)
            Me.ContentArea.Location = New Point(.Left / Me.ScaleFactor, FromTop)
            ' Footer height is reserved only on the page where the report footer is visible.
            Me.ContentArea.Size = New Size(.Width / Me.ScaleFactor, .Bottom / Me.ScaleFactor - IIf(Me.ReportFooter.Visible, Me.ReportFooter.Height, 0) - ContentArea.Top)

        End With
        RowIndex1 = BreakIndexs(PageIndex)
        ' The last page runs to LastRowIndex; other pages stop one row before the next page's
        ' first row.
        If BreakIndexs.Length - 1 = PageIndex Then
            RowIndex2 = LastRowIndex
        Else
            RowIndex2 = BreakIndexs(PageIndex + 1) - 1
        End If
        DrawData(gr, RowIndex1, RowIndex2, ColWidths, ContentBottom, FromTop)
        With ReportFooter
            ' The report footer sits 12 units below the last drawn row, so it follows the table
            ' rather than the page bottom.
            .Top = ContentBottom + 12
            .Left = mZendariaPrint.PrintSettings.LeftMargin / Me.ScaleFactor
            .Width = (mZendariaPrint.PrintSettings.PageWidth - mZendariaPrint.PrintSettings.HorizontalMargin) / Me.ScaleFactor
            If .Visible Then .Draw(gr, PageIndex)
        End With
        With Me.PageFooter
            .Top = Me.PageFooterTop
            .Left = mZendariaPrint.PrintSettings.LeftMargin / Me.ScaleFactor
            .Width = (mZendariaPrint.PrintSettings.PageWidth - mZendariaPrint.PrintSettings.HorizontalMargin) / Me.ScaleFactor

            If .Visible Then .Draw(gr, PageIndex)
        End With
    End Function

    Private Sub PrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint

    End Sub

    Private Sub PrintDoc_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings
    End Sub

    ''' <summary>
    ''' Index of the next page to draw while a print job runs; set by _Print before printing starts.
    ''' </summary>
    Private PrintingPageIndex As Integer
    ''' <summary>
    ''' Last page index to print, inclusive.
    ''' </summary>
    Private PrintingToPage As Integer
    ''' <summary>
    ''' Called once per printed page: draws the current index, moves on, and asks for more pages
    ''' while the index has not passed PrintingToPage. Printing pages 2 to 4 stops after page 4,
    ''' since 5 &gt; 4.
    ''' </summary>
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        Try
            Dim gr As Graphics = e.Graphics
            Draw(gr, PrintingPageIndex)
            PrintingPageIndex += 1
            e.HasMorePages = PrintingPageIndex <= PrintingToPage

        Catch ex As Exception
            mEEr.Report(ex, "cGTB.PrintDoc_PrintPage", "", Nothing)
        End Try
    End Sub

    Private Sub PrintDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint

    End Sub
    Public Overrides Function PreView(Optional ByVal iPageIndex As Integer = -1) As System.Drawing.Bitmap
        Return _PreView(iPageIndex)
    End Function
    ''' <summary>
    ''' -1 means the current page. Draws that page onto a new page-sized bitmap with dotted, 1-unit
    ''' grid pens, and returns Nothing on failure.
    ''' </summary>
    Private Function _PreView(Optional ByVal iPageIndex As Integer = -1) As System.Drawing.Bitmap
        Try
            If iPageIndex = -1 Then iPageIndex = Me.PageIndex
            Dim rBM As New Bitmap(mZendariaPrint.PrintSettings.PageWidth, mZendariaPrint.PrintSettings.PageHeight)
            Dim gr As Graphics = Graphics.FromImage(rBM)
            ' Preview grid lines are dotted; _Print switches them to thin solid lines.
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot : GridDotPen.Width = 1
            GridDotPenSub.DashStyle = Drawing2D.DashStyle.Dot : GridDotPenSub.Width = 1
            Draw(gr, iPageIndex)
            Return rBM
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.PreView", "", Nothing)
            Return Nothing
        End Try
    End Function
    Public Overrides Function Print() As Boolean
        Return _Print()

    End Function
    ''' <summary>
    ''' Turns the printer dialog's range into page indexes. Selection is treated the same as the
    ''' current page, and SomePages uses FromPage and ToPage less one (they count from 1). A negative start falls
    ''' back to the current page only. Otherwise the end is clamped to between the start and
    ''' PageCount - 1.
    ''' </summary>
    Private Function _Print() As Boolean
        Try
            Dim FromPageIndex As Integer = 0
            Dim ToPageIndex As Integer = 0
            ' Printer settings are rebuilt from mZendariaPrint on every call, so the range chosen
            ' in the dialog is read fresh each time.
            PrintDoc.PrinterSettings = mZendariaPrint.PrintSettings.ToPrinterSettings()
            Select Case PrintDoc.PrinterSettings.PrintRange
                Case Printing.PrintRange.AllPages
                    FromPageIndex = 0
                    ToPageIndex = Me.PageCount - 1
                Case Printing.PrintRange.CurrentPage
                    FromPageIndex = Me.PageIndex : ToPageIndex = Me.PageIndex
                Case Printing.PrintRange.Selection
                    FromPageIndex = Me.PageIndex : ToPageIndex = Me.PageIndex
                Case Printing.PrintRange.SomePages
                    FromPageIndex = PrintDoc.PrinterSettings.FromPage - 1
                    ToPageIndex = PrintDoc.PrinterSettings.ToPage - 1
            End Select

            ' Printed grid lines are solid and 0.25 wide, replacing the dotted preview style.
            GridDotPen.DashStyle = Drawing2D.DashStyle.Solid : GridDotPen.Width = 0.25
            GridDotPenSub.DashStyle = Drawing2D.DashStyle.Solid : GridDotPenSub.Width = 0.25
            If FromPageIndex < 0 Then
                Me.PrintingPageIndex = Me.PageIndex
                Me.PrintingToPage = Me.PageIndex
            Else
                ' Example: SomePages 3 to 10 on a 5-page report gives 2 to 9, and the end is then
                ' cut to 4.
                If ToPageIndex < FromPageIndex Then ToPageIndex = FromPageIndex
                If ToPageIndex > Me.PageCount - 1 Then ToPageIndex = Me.PageCount - 1
                Me.PrintingPageIndex = FromPageIndex
                Me.PrintingToPage = ToPageIndex
            End If
            ' Raises PrintPage once per page, starting at PrintingPageIndex.
            PrintDoc.Print()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "prVatLieu_CuocOto.Print", "", Nothing)
            Return False
        End Try
    End Function
End Class
End Namespace
