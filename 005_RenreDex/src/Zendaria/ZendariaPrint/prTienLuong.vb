' Prints and previews the rows of the gTL sheet as a paginated table with a title block, a
' two-band column head and one line per row, with amounts formatted to the rounding settings. The
' constructor copies the sheet's data with CoTieuDe, which puts five caption rows in place of
' sheet rows 0 to 4. PagesBreak then fits the column widths with AutoColWidths and walks the
' printable rows on a scratch bitmap, measuring each with NeedRowHeight, to record the first
' RowIndex of every page in BreakIndexs. Draw renders one page: the title rows on page 0 only, the
' column heads on every page, and that page's RowIndex span through DrawData and DrawDataRow.
' PreView and Print both go through Draw, Print by way of the PrintPage handler and the
' PrintingPageIndex/PrintingToPage pair it advances, and each sets the style of GridDotPen first.
' Draw reads ColWidths, Data and BreakIndexs as PagesBreak left them.
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D


Namespace Zendaria.ZendariaPrint
''' <summary>
''' The Handles clauses in the Print region attach to the inherited PrintDoc, so that field must be
''' declared WithEvents in cPrintBase; the inherited ColWidths, Data, PageIndex and ContentArea are
''' written by PagesBreak and read back by Draw, so their values carry from one method to the next.
''' </summary>
Public Class prTienLuong
    Inherits cPrintBase
    ''' <summary>
    ''' The sheet whose header ranges, row heights and column widths are copied; the constructor
    ''' reaches it through the main form, so the form's sheet must exist when a print object is
    ''' built.
    ''' </summary>
    Private gTL As GridTLQT
    ''' <summary>
    ''' First RowIndex of each page, filled by PagesBreak: entry k is where page k starts, the array
    ''' length is the page count, and Draw ends page k at entry k+1 minus 1. With no printable rows
    ''' it holds only 5.
    ''' </summary>
    Private BreakIndexs As Integer()

    ''' <summary>
    ''' Column positions in Data: the table is read both by these indices and by column name (TenCV,
    ''' KL, RowIndex and the rest), so each value must equal the position of the like-named column
    ''' in the sheet's table; CoTieuDe places the caption ranges by position too.
    ''' </summary>
    Friend ColIndex_State As Integer = 0
    Friend ColIndex_STT As Integer = 1
    Friend ColIndex_MSCV As Integer = 2
    Friend ColIndex_TenCV As Integer = 3
    Friend ColIndex_DVTinh As Integer = 4
    Friend ColIndex_TenCK As Integer = 5
    Friend ColIndex_SoCK As Integer = 6
    Friend ColIndex_Dai As Integer = 7
    Friend ColIndex_Rong As Integer = 8
    Friend ColIndex_Cao As Integer = 9
    Friend ColIndex_HSPhu As Integer = 10
    Friend ColIndex_KLPhu As Integer = 11
    ''' <summary>
    ''' KL To DGM (12 to 16) and GTVL To GTM (17 to 20) are walked as index ranges by GetColumnType,
    ''' NeedRowHeight and Draw_TieuDeCot, so these columns must stay consecutive and in this order.
    ''' </summary>
    Friend ColIndex_KL As Integer = 12
    Friend ColIndex_DGVL As Integer = 13
    Friend ColIndex_DGVLp As Integer = 14
    Friend ColIndex_DGNC As Integer = 15
    Friend ColIndex_DGM As Integer = 16
    Friend ColIndex_GTVL As Integer = 17
    Friend ColIndex_GTVLp As Integer = 18
    Friend ColIndex_GTNC As Integer = 19
    Friend ColIndex_GTM As Integer = 20
    Friend ColIndex_HSVL As Integer = 21
    Friend ColIndex_HSNC As Integer = 22
    ''' <summary>
    ''' Last printed column: the width loops in DrawDataRow and Draw_TieuDeCot stop here and
    ''' MinColWidths ends here, so the columns after it are read by name only and never drawn.
    ''' </summary>
    Friend ColIndex_HSM As Integer = 23
    ''' <summary>
    ''' RowIndex and Height carry each row's sheet position and its stored height; a negative Height
    ''' marks a row that is not printed.
    ''' </summary>
    Friend ColIndex_RowIndex As Integer = 24
    Friend ColIndex_Height As Integer = 25
    Friend ColIndex_TenTinh As Integer = 26
    Friend ColIndex_TenDG As Integer = 27
    Friend ColIndex_DG_Goc As Integer = 28
    Friend ColIndex_DG_TB As Integer = 29
    Friend ColIndex_DG_HT As Integer = 30
    Friend ColIndex_VTs As Integer = 31
    Friend ColIndex_TienDo As Integer = 32
    Friend ColIndex_DGChietTinh As Integer = 33
    Friend ColIndex_Infos As Integer = 34
    Friend ColIndex_Nhom As Integer = 35
    Friend ColIndex_MoreInfo As Integer = 36

    ''' <summary>
    ''' Width floors by column index 0 to 23 (State to HSM); AutoColWidths raises any visible
    ''' measured width below its entry, and TenCV's 100 is also the floor when the table must shrink
    ''' to fit. An entry of 0 sets no floor.
    ''' </summary>
    Friend MinColWidths As Integer() = {0, 35, 85, 100, 65, 0, 0, 0, 0, 0,
    0, 0, 85, 80, 0, 80, 80, 0, 0, 0, 0, 0, 0, 0}

    ''' <summary>
    ''' Solid black line drawn under the last row of each page.
    ''' </summary>
    Private GridPen As New Pen(Color.FromArgb(0, 0, 0))
    ''' <summary>
    ''' Separator under every other data row; PreView makes it dotted at width 1 and Print solid at
    ''' 0.25 before drawing, so its look depends on which of the two ran last.
    ''' </summary>
    Private GridDotPen As New Pen(Color.FromArgb(0, 0, 0))

    Private MaxRightDrawed As Integer

    ''' <summary>
    ''' Order matters: gTL must be set before CoTieuDe reads its header ranges, and Data before
    ''' PagesBreak, which fits the widths and fills BreakIndexs from it. The report footer starts
    ''' hidden; Draw shows it only on the last page when CoInChuKy is set.
    ''' </summary>
    Public Sub New(Optional ByVal iData As DataTable = Nothing)
        Me.gTL = Form1.UMainContents1.UHMEditor1.UTienLuong1.GridTL1
        Me.Data = CoTieuDe(iData)

        ' Page breaks are computed once here, so a changed sheet needs a new object or another
        ' PagesBreak call before drawing.
        PagesBreak()

        ReportFooter.Visible = False
    End Sub

    ''' <summary>
    ''' The sheet's rows from RowIndex 5 under the title rows (Nhom 'TH', RowIndex 0 to 2: title, project and item,
    ''' each in STT) and the column-head rows (Nhom 'CH', RowIndex 3: the captions of the single columns and of the
    ''' groups over their first columns, RowIndex 4: those of the group columns) that Draw_TieuDeBang and Draw_TieuDeCot
    ''' read, as the sheet (gTL) shows them: the sheet keeps them on itself, not in its table. The amounts and
    ''' coefficients, numbers in the sheet's table, are text here, as the captions are.
    ''' </summary>
    Private Function CoTieuDe(ByVal iData As DataTable) As DataTable
        ' Without a source table nothing is copied and Data stays Nothing.
        If iData Is Nothing Then Return Nothing
        ' The header ranges are built on demand, so they may have to be created before they are
        ' read.
        If gTL.rTieuDeBang Is Nothing Then gTL.InitHeaderRanges()
        ' Clone copies the columns but no rows, which is what allows the column types to change on
        ' the next lines; a DataTable that already holds data refuses a DataType change.
        Dim D As DataTable = iData.Clone
        For Each C As DataColumn In D.Columns
            ' Double columns become String so caption rows can hold text in every column; copied
            ' amounts enter these columns as their string form.
            If C.DataType Is GetType(Double) Then C.DataType = GetType(String)
        Next
        ' Entry k is the range for title row k, taken by RowIndex in the loop below.
        Dim TieuDe() As MiraLio.WelroVan.Range = {gTL.rTieuDeBang, gTL.rTenCongTrinh, gTL.rTenHangMuc}
        ' Every range that may sit on column-head rows 3 or 4; each is placed by its own RowIndex
        ' and ColumnIndex, so a group caption lands in its group's first column.
        Dim TieuDeCot() As MiraLio.WelroVan.Range = gTL.rTieuDeCot.Concat({gTL.rDienGiaiKL, gTL.rDonGia, gTL.rThanhTien, gTL.rHeSoDieuChinh}).ToArray
        For RowIndex As Integer = 0 To 4
            Dim DR As DataRow = D.NewRow
            DR("RowIndex") = RowIndex
            ' The sheet's height for this row; Draw_TieuDeBang replaces it with a measured height
            ' when drawing the title rows.
            DR("Height") = gTL.RowHeights(RowIndex)
            If RowIndex < 3 Then
                DR("Nhom") = "TH"
                ' The whole range goes into STT as text from ToStrX; Draw_TieuDeBang rebuilds it
                ' with Range.FromStr to get its text, font and alignment back.
                DR("STT") = TieuDe(RowIndex).ToStrX
            Else
                DR("Nhom") = "CH"
                For Each R As MiraLio.WelroVan.Range In TieuDeCot
                    ' Ranges on the other head row are skipped, so each CH row receives only its
                    ' own captions, each in the column the range names.
                    If R.RowIndex = RowIndex Then DR(R.ColumnIndex) = R.Value
                Next
            End If
            D.Rows.Add(DR)
        Next
        ' Sheet rows 0 to 4 are left out because the five rows built above replace them; readers
        ' later sort by RowIndex, so the order of addition does not matter for layout.
        For Each DR As DataRow In iData.Select("RowIndex>=5")
            ' ItemArray copies values by position, so the source table and the clone must share
            ' column order; Double values are converted to text as they enter the String columns.
            D.Rows.Add(DR.ItemArray)
        Next
        Return D
    End Function
    ''' <summary>
    ''' Returns the pixel height a data row needs: 0 when its stored Height is negative, otherwise
    ''' the tallest wrapped text among the measured cells, never less than DefaultRowHeight. Heading
    ''' rows (MSCV HM, THM, * or T*) measure only TenCV across GroupDrawWidth; other rows measure
    ''' TenCV, DVTinh and KL to DGM, each in its own column width less the 3 px left inset the
    ''' drawing uses. Layout height is capped at 300 px.
    ''' </summary>
    Private Function NeedRowHeight(ByRef gr As Graphics, ByVal DR As DataRow,
    ByVal GroupDrawWidth As Integer) As Integer
        With DR
            Dim Height As Integer = .Item("Height")
            If Height < 0 Then Return 0
            '-----------------------------------------------------
            '-----------------------------------------------------
            '-----------------------------------------------------
            '-----------------------------------------------------
            Dim MaxH As Integer = 0
            Dim RowIndex As Integer = .Item("RowIndex")
            Dim Nhom As String
            '-----------------------------------------------------
            '-----------------------------------------------------
            '-----------------------------------------------------
            '-----------------------------------------------------
            Dim Range As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            Dim Str As String
            Dim strMCV As String
            '--------------------------
            Str = Converts.ToStr(.Item("MSCV"), "")
            ' Each cell holds a serialized range; FromStr loads it into Range so Value yields the
            ' text to show, and the same scratch Range serves every cell of the row.
            Range.FromStr(1, 1, Str)
            ' Trim and ToUpper let a code typed as " hm " count as the heading code HM.
            Str = Converts.ToStr(Range.Value, "").Trim.ToUpper
            '--------------------------
            If (Str = "HM") Or (Str = "THM") Or (Str = "*") Or (Str = "T*") Then
                'Tieu de CV
                '----------------------------------------------------------
                '----------------------------------------------------------
                Str = CType(.Item("TenCV"), String)
                Range.FromStr(1, 1, Str)
                Str = Converts.ToStr(Range.Value, "")
                ' MeasureString wraps the name within the given width, so a long name yields
                ' several lines of height; e.g. two lines of a 14 px font give MaxH about 28
                ' before the floor.
                MaxH = gr.MeasureString(Str, FontTimesBase,
                                                    New SizeF(GroupDrawWidth - 3, 300)).Height
            Else
                'Chi tiet cong tac
                Str = CType(.Item("TenCV"), String)
                Range.FromStr(1, 1, Str)
                Str = Converts.ToStr(Range.Value, "")
                ' Height is reused as scratch from here on; the stored value was only needed for
                ' the hidden-row test.
                Height = gr.MeasureString(Str, FontTimesBase,
                                            New SizeF(ColWidths(ColIndex_TenCV) - 3, 300)).Height
                If Height > MaxH Then MaxH = Height
                '----------------------------------------------------------
                '----------------------------------------------------------
                Str = CType(.Item("DVTinh"), String)
                Range.FromStr(1, 1, Str)
                Str = Converts.ToStr(Range.Value, "")
                Height = gr.MeasureString(Str, FontTimesBase,
                                            New SizeF(ColWidths(ColIndex_DVTinh) - 3, 300)).Height
                If Height > MaxH Then MaxH = Height
                '----------------------------------------------------------
                '----------------------------------------------------------
                For I As Integer = ColIndex_KL To ColIndex_DGM
                    Str = CType(.Item(I), String)
                    Range.FromStr(1, 1, Str)
                    Str = Converts.ToStr(Range.Value, "")
                    Height = gr.MeasureString(Str, FontTimesBase,
                                                New SizeF(ColWidths(I) - 3, 300)).Height
                    If Height > MaxH Then MaxH = Height
                Next
            End If
            '-----------------------------------------------------
            '-----------------------------------------------------
            '-----------------------------------------------------
            '-----------------------------------------------------
            If MaxH < DefaultRowHeight Then MaxH = DefaultRowHeight
            ' The floor keeps a short row at DefaultRowHeight; e.g. a row whose texts measure 12
            ' px still takes DefaultRowHeight.
            Return MaxH
        End With
    End Function

    ''' <summary>
    ''' Recomputes the column widths and splits the data rows into pages, storing each page's first
    ''' RowIndex in BreakIndexs. Data rows are those with RowIndex 5 or more and Height not
    ''' negative. Returns the page count, or 0 on failure. The drawing happens on a scratch bitmap
    ''' and only serves to measure. The widths are recomputed whatever the preview passes as ReAutoCelWidth.
    ''' </summary>
    Public Overrides Function PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Try
            ' Cleared so the ReDim Preserve below grows a fresh array from its first page.
            BreakIndexs = Nothing
            '-----------------------------------------
            ReDim ColWidths(0 To Form1.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.ColWidths.Length - 1)
            For I As Integer = 0 To Form1.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.ColWidths.Length - 1
                ColWidths(I) = Form1.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.ColWidths(I)
            Next
            ' Column 0 is never printed; zeroed before AutoColWidths it stays 0 there, since
            ' widths under 3 are treated as hidden.
            Me.ColWidths(0) = 0
            ' AutoColWidths changes the array it is given in place and returns it.
            Me.ColWidths = AutoColWidths(Me.Data, Me.ColWidths, MinColWidths)

            ' Page geometry comes from the shared print settings, so a change of paper or margins
            ' needs a new PagesBreak.
            Dim vPrintArea As Rectangle = mZendariaPrint.PrintSettings.PrintArea
            ' Scratch page: only its Graphics is used, so the header drawing code can run and
            ' advance T exactly as on a real page without printing anything.
            Dim bm As New Bitmap(mZendariaPrint.PrintSettings.PageWidth, mZendariaPrint.PrintSettings.PageHeight)
            Dim gr As Graphics = Graphics.FromImage(bm)
            '-----------------------------------------
            Dim T As Integer = ReportHeaderTop
            Me.ReportFooter.Visible = False
            '-----------------------------------------
            Me.ContentArea.Location = New Point(vPrintArea.Left, vPrintArea.Top)
            Me.ContentArea.Size = New Size(vPrintArea.Width, vPrintArea.Bottom - Me.ContentArea.Top)
            '-----------------------------------------
            Dim GroupDrawWidth As Integer = 0
            ' Sum of widths from STT (1) to DGM (16): the span NeedRowHeight wraps a heading's
            ' name in.
            For I As Integer = 1 To 16
                GroupDrawWidth = GroupDrawWidth + Me.ColWidths(I)
            Next
            '-----------------------------------------
            Draw_TieuDeBang(gr, T)
            '-----------------------------------------
            Dim Range As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            ' FstStrPagi marks that the next row opens a page, so its RowIndex is recorded and the
            ' column heads are counted before it. The title block was counted once above, before
            ' the first page only, as Draw draws it only on page 0.
            Dim FstStrPagi As Boolean = True
            Dim RowIndex As Integer = 5
            '-----------------------------------------
            Dim CoTH_TH As Boolean = False
            Me.Data.Select("Nhom='CH'", "RowIndex")
            '-----------------------------------------
            Dim Rows() As DataRow = Me.Data.Select("(RowIndex>=5)AND(Height>=0)", "RowIndex")
            ' With no printable row the single page starts at RowIndex 5 and the loop below does
            ' nothing, so the count returned is 1.
            If Rows Is Nothing OrElse Rows.Length = 0 Then
                ReDim BreakIndexs(0 To 0)
                BreakIndexs(0) = 5
            End If

            '-----------------------------------------
            '-----------------------------------------
            Dim H As Integer
            ' Each row's height is added to T; before moving on, the next row's height is
            ' measured, and if it would pass ContentArea.Bottom a new page begins with that row.
            ' E.g. with Bottom 1000, T at 985 after a row and a next row of 20 px, 1005 > 1000, so
            ' the next row opens the next page and T restarts at ReportHeaderTop.
            For I As Integer = 0 To Rows.Length - 1
                If FstStrPagi = True Then
                    ' Me.PageIndex serves as the page counter during the loop, so entry PageIndex
                    ' is the page now opening; the array grows by one per page and keeps the
                    ' earlier entries.
                    ReDim Preserve BreakIndexs(0 To Me.PageIndex)
                    BreakIndexs(Me.PageIndex) = Rows(I).Item("RowIndex")
                    '-----------------------------------------
                    Draw_TieuDeCot(gr, T)
                    '-----------------------------------------
                    FstStrPagi = False
                End If
                '-----------------------------------------
                H = NeedRowHeight(gr, Rows(I), GroupDrawWidth)
                ' A row taller than the remaining space is still placed on the current page, since
                ' the test runs only before the next row.
                T = T + H
                '-----------------------------------------
                If I < Rows.Length - 1 Then
                    H = NeedRowHeight(gr, Rows(I + 1), GroupDrawWidth)
                    If T + H > Me.ContentArea.Bottom Then
                        ' T restarts at ReportHeaderTop without the title block; the column heads
                        ' are counted again when the next row opens the page.
                        Me.PageIndex = Me.PageIndex + 1
                        FstStrPagi = True
                        '-----------------------------------------
                        T = ReportHeaderTop
                        '-----------------------------------------
                    End If
                End If
            Next
            ' Only the scratch bitmap and its Graphics are released; nothing drawn here is kept.
            gr.Dispose()
            bm.Dispose()

            ' Reset so preview and printing start on the first page.
            Me.PageIndex = 0
            ' Page count: one entry per page started.
            Return BreakIndexs.Length
        Catch ex As Exception
            ' On any error the page count is 0, and BreakIndexs may be Nothing or partly filled.
            EEr.Report(ex, "prTienLuong.PagesBreak", "")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reports whether the document spans more than one page: False for exactly one page, True
    ''' otherwise, 0 pages included; it recomputes nothing.
    ''' </summary>
    Public Function RePagesBreak() As Boolean
        Try
            If Me.PageCount = 1 Then Return False

            Return True
        Catch ex As Exception
            EEr.Report(ex, "prTienLuong.RePagesBreak", "")
            Return False
        End Try
    End Function
    '----------------------------------
    Private Function GetColumnType(ByVal ColumnIndex As Integer, ByRef Round_Digits As Byte) As String
        ' Classifies a column for AutoColWidths: numeric columns return "StringDouble" and set
        ' Round_Digits to their rounding setting (KL Round_KL, the four DG columns Round_DonGia,
        ' GTVL to GTM Round_ThanhTien); every other column, the HS columns included, is "String"
        ' and leaves Round_Digits as the caller passed it.
        Select Case ColumnIndex
            Case Me.ColIndex_MSCV, Me.ColIndex_TenCV, Me.ColIndex_STT, Me.ColIndex_State, Me.ColIndex_DVTinh
                Return "String"
                '--------------------------------------------------
            Case Me.ColIndex_KL
                Round_Digits = Round_KL
                Return "StringDouble"
                '--------------------------------------------------
            Case Me.ColIndex_DGVL, Me.ColIndex_DGNC, Me.ColIndex_DGVLp, Me.ColIndex_DGM
                Round_Digits = Round_DonGia
                Return "StringDouble"
                '--------------------------------------------------
            Case Me.ColIndex_GTVL To Me.ColIndex_GTM
                Round_Digits = Round_ThanhTien
                Return "StringDouble"
                '--------------------------------------------------
            Case Else
                Return "String"
        End Select
    End Function
    ''' <summary>
    ''' Measures each visible column, then fits the table to the print width: room to spare goes
    ''' mostly to TenCV, and any overflow is taken from TenCV alone. Returns the same array it was
    ''' given, changed in place.
    ''' </summary>
    Friend Function AutoColWidths(ByVal Data As DataTable, ByVal GridColWidths As Integer(), ByVal MinColWidths As Integer()) As Integer()
        Try
            Dim PrintWidth As Integer = mZendariaPrint.PrintSettings.PrintArea.Width
            Dim PrintHeigt As Integer = mZendariaPrint.PrintSettings.PrintArea.Height
            '-------------------------------------
            Dim ColWidths As Integer() = GridColWidths
            Dim AutoWidth As Integer = 0
            Dim Round_Digits As Byte = 0
            Dim ColType As String
            Dim TotalW As Integer = 0
            '-------------------------------------
            Dim ReDuce_ColIndex As Integer = 3
            Dim ReDuce_W As Integer
            For I As Integer = 0 To ColWidths.Length - 1
                ' Widths under 3 px count as hidden and become 0, so they are neither measured nor
                ' counted in TotalW, and they stay 0 through the spread below because 0 times
                ' anything is 0.
                If ColWidths(I) < 3 Then ColWidths(I) = 0
                If ColWidths(I) > 0 Then
                    ' Round_Digits is declared once for the whole loop, so a text column that
                    ' follows a numeric one passes on the digits of that numeric column.
                    ColType = GetColumnType(I, Round_Digits)
                    ' Measured over the sheet's rows that print (the title and head rows hold captions, not values).
                    ColWidths(I) = ColumnAutoWith(I, ColType, MinColWidths(I), Round_Digits, "", "(RowIndex>=5)AND(Height>=0)", 6)
                    ' Floor by index; the same minimum is also handed to the measure itself.
                    If ColWidths(I) < MinColWidths(I) Then ColWidths(I) = MinColWidths(I)
                    TotalW = TotalW + ColWidths(I)
                End If
            Next

            '-------------------------------------
            ReDuce_W = PrintWidth - TotalW

            ' Positive ReDuce_W is spare room: every column grows by its share of one eighth of
            ' it, in proportion to its width, and TenCV takes the other seven eighths. E.g.
            ' PrintWidth 1000, TotalW 800: spare 200; a 100 px column gets 100*200/800/8 = 3.125,
            ' CInt 103; TenCV at 120 gets 3.75 (CInt 124) and then 175 more, ending at 299.
            If ReDuce_W > 0 Then
                Dim TotalRatio As Integer = 8

                For I As Integer = 0 To ColWidths.Length - 1
                    ColWidths(I) = CInt(ColWidths(I) + (ColWidths(I) * ReDuce_W) / TotalW / TotalRatio)
                Next
                ' Integer division is avoided: the products are Doubles, and CInt rounds each
                ' result, so the finished table can differ from PrintWidth by a few pixels.
                ColWidths(ReDuce_ColIndex) = CInt(ColWidths(ReDuce_ColIndex) + ((TotalRatio - 1) * ReDuce_W) / TotalRatio)
            Else
                ' Zero or negative: the overflow comes off TenCV alone. E.g. TotalW 1060 on
                ' PrintWidth 1000 takes 60 off; a TenCV of 180 becomes 120, while one of 140 would
                ' become 80 and is raised back to its floor of 100, leaving the table 40 px wider
                ' than the print area.
                ColWidths(ReDuce_ColIndex) = ColWidths(ReDuce_ColIndex) + ReDuce_W
                If ColWidths(ReDuce_ColIndex) < MinColWidths(ReDuce_ColIndex) Then
                    ColWidths(ReDuce_ColIndex) = MinColWidths(ReDuce_ColIndex)
                End If
            End If
            '-------------------------------------
            Return ColWidths
        Catch ex As Exception
            EEr.Report(ex, "prTienLuong.AutoColWidths", "")
            ' Returns the input array, which may already hold some changed widths.
            Return GridColWidths
        End Try
    End Function

    ''' <summary>
    ''' Draws the TH rows, each across the combined width of columns 1 onward, and advances T past
    ''' them. Text, font and alignment come from the range stored in STT; each row's height is
    ''' measured from that text and raised to a floor by row: 26 px for row 0, 22 for row 1, one and
    ''' a half DefaultRowHeight for row 2. PagesBreak calls it on a scratch page only to advance T
    ''' by the same amount.
    ''' </summary>
    Private Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
        Try
            Dim RowHeight As Integer
            Dim Range As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            Dim Str As String
            '--------------------------------
            Dim Rows() As DataRow = Me.Data.Select("(Nhom='TH')", "RowIndex")
            Dim RowIndex, TotalWidth As Integer
            TotalWidth = 0
            ' Starts at 1 so the State column does not add to the title width.
            For I As Integer = 1 To Me.ColWidths.Length - 1
                TotalWidth = TotalWidth + Me.ColWidths(I)
            Next
            If Rows Is Nothing Then Return
            Dim R As Rectangle
            Dim L As Integer = mZendariaPrint.PrintSettings.PrintArea.Left
            For I As Integer = 0 To Rows.Length - 1
                With Rows(I)
                    RowIndex = .Item("RowIndex")
                    RowHeight = .Item("Height")
                    '---------------------------------------------------------------
                    Str = Converts.ToStr(.Item("STT"), "")
                    Range.FromStr(1, 1, Str)
                    Str = Converts.ToStr(Range.Value, "")

                    ' The stored Height is replaced by the height the text actually needs at this
                    ' width.
                    RowHeight = gr.MeasureString(Str, Range.Font, New SizeF(TotalWidth - 3, 100), Range.StringFormat).Height

                End With
                If RowIndex = 0 Then
                    If RowHeight < 26 Then RowHeight = 26
                ElseIf RowIndex = 1 Then
                    If RowHeight < 22 Then RowHeight = 22
                ElseIf RowIndex = 2 Then
                    ' A fractional floor is rounded when stored in the Integer; e.g.
                    ' DefaultRowHeight 17 gives 25.5, stored as 26.
                    If RowHeight < (DefaultRowHeight * 1.5) Then RowHeight = (DefaultRowHeight * 1.5)
                End If
                ' Text sits 3 px in from the left and 1 px below the row top; no border is drawn
                ' around the title.
                R = New Rectangle(L + 3, T + 1, TotalWidth - 3, RowHeight - 2)
                gr.DrawString(Str, Range.Font, New SolidBrush(Color.Black), R, Range.StringFormat)
                '-----------------------------------------------------
                R = New Rectangle(L, T, TotalWidth, RowHeight)
                '-----------------------------------------------------
                T = T + RowHeight
            Next
        Catch ex As Exception
            EEr.Report(ex, "GridTL.Draw_TieuDeBang", "")
        End Try
    End Sub

    ''' <summary>
    ''' Draws the two-band column head at T and advances T by its height H1 + H2. Rows(0) is CH row
    ''' 3 and Rows(1) CH row 4, taken by position after the RowIndex sort, so both rows must exist,
    ''' as CoTieuDe ensures. Single columns show their row-3 caption over both bands; each group
    ''' shows its row-3 caption in the upper band across its visible columns and each member's row-4
    ''' caption in the lower band. Columns are laid out left to right in index order, the order
    ''' DrawDataRow uses, so the head lines up with the rows.
    ''' </summary>
    Private Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
        Dim Rows() As DataRow = Me.Data.Select("Nhom='CH'", "RowIndex")
        If Rows Is Nothing OrElse Rows.Length = 0 Then Exit Sub
        '--------------------------------
        Dim H, H1, H2 As Integer
        Dim Range As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        Dim Str As String
        Dim W As Integer
        Dim R As Rectangle
        '--------------------------------
        Dim TienLuongH As Integer = 0
        Dim VLMayH As Integer = 0
        Dim s As SizeF
        '----------------------------------
        For I As Integer = 0 To Me.ColIndex_HSM
            '-----------------------------------------------------------------
            Str = Converts.ToStr(Rows(0)(I), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            '----------------------------------
            If Str <> "" Then
                W = 0
                ' Only the four group-start columns get a width here; for the rest W stays 0 and
                ' nothing is measured for the upper band.
                Select Case I
                    Case ColIndex_TenCK
                        W = Me.ColWidths(ColIndex_TenCK) +
                            Me.ColWidths(ColIndex_SoCK) +
                            Me.ColWidths(ColIndex_Dai) +
                            Me.ColWidths(ColIndex_Rong) +
                            Me.ColWidths(ColIndex_Cao) +
                            Me.ColWidths(ColIndex_HSPhu)
                    Case ColIndex_DGVL
                        W = Me.ColWidths(ColIndex_DGVL) +
                            Me.ColWidths(ColIndex_DGVLp) +
                            Me.ColWidths(ColIndex_DGNC) +
                            Me.ColWidths(ColIndex_DGM)
                    Case ColIndex_GTVL
                        W = Me.ColWidths(ColIndex_GTVL) +
                            Me.ColWidths(ColIndex_GTVLp) +
                            Me.ColWidths(ColIndex_GTNC) +
                            Me.ColWidths(ColIndex_GTM)
                    Case ColIndex_HSVL
                        W = Me.ColWidths(ColIndex_HSVL) +
                            Me.ColWidths(ColIndex_HSNC) +
                            Me.ColWidths(ColIndex_HSM)
                End Select

                If W > 0 Then
                    s = gr.MeasureString(Str, TieuDeCotFont, New SizeF(W, 100), StrFormatMiddleCenter)
                    H = CInt(s.Height)
                    If H > H1 Then H1 = H
                End If
            End If
            '----------------------------------
            '-----------------------------------------------------------------
            Str = Converts.ToStr(Rows(1)(I), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            If Str <> "" Then
                s = gr.MeasureString(Str, TieuDeCotFont, New SizeF(Me.ColWidths(I), 100), StrFormatMiddleCenter)
                H = CInt(s.Height)
                If H > H2 Then H2 = H
            End If
        Next

        '-----------------------------------------------------------------
        If H1 < DefaultRowHeight Then H1 = DefaultRowHeight
        ' Both bands are at least DefaultRowHeight, so the head is at least twice that tall; e.g.
        ' H1 18 and H2 40 with a floor of 20 give bands of 20 and 40, a 60 px head.
        If H2 < DefaultRowHeight Then H2 = DefaultRowHeight

        H = Rows(0).Item("Height")

        Dim ChieuCaoCot As Integer = 0
        Dim ChieuCaoD1 As Integer
        For I As Integer = 0 To Me.ColIndex_HSM
            '--------------------------------------------------------
            Str = Converts.ToStr(Rows(0)(I), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            If Str <> "" Then
                s = gr.MeasureString(Str, TieuDeCotFont, New SizeF(Me.ColWidths(I), 100), StrFormatMiddleCenter)
                ChieuCaoD1 = s.Height
                If ChieuCaoD1 > ChieuCaoCot Then
                    ChieuCaoCot = ChieuCaoD1
                End If
            End If
        Next
        H = ChieuCaoCot
        If H < DefaultRowHeight Then H = DefaultRowHeight
        '-----------------------------------------------------------------
        Dim L As Integer = mZendariaPrint.PrintSettings.PrintArea.Left
        ' Left border of the whole head, from the top of the upper band to the bottom of the lower
        ' one.
        gr.DrawLine(Pens.Black, L, T, L, T + H1 + H2)


        H = H1 + H2

        ' Single columns before the groups: caption centred over the full H1 + H2 height, then the
        ' cell's right border; L moves past each visible column.
        For I As Integer = 0 To Me.ColIndex_DVTinh
            If Me.ColWidths(I) > 0 Then
                '--------------------------------------------------------
                Str = Converts.ToStr(Rows(0)(I), "")
                Range.FromStr(1, 1, Str)
                Str = CType(Range.Value, String)
                R = New Rectangle(L, T + 1, Me.ColWidths(I), H - 1)
                gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
                R = New Rectangle(L, T, Me.ColWidths(I), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                L = L + R.Width
            End If
        Next
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        Dim Wd1 As Integer
        '------------------------------------------------
        '------------------------------------------------
        H = H2
        Wd1 = 0
        ' Lower band of the TenCK group: each visible member's row-4 caption and right border,
        ' with Wd1 summing their widths so the caption above can span them.
        For I As Integer = ColIndex_TenCK To ColIndex_HSPhu
            If ColWidths(I) > 0 Then
                Wd1 = Wd1 + ColWidths(I)
                Str = Converts.ToStr(Rows(1)(I), "")
                Range.FromStr(1, 1, Str)
                Str = CType(Range.Value, String)
                R = New Rectangle(L, T + H1 + 1, Me.ColWidths(I), H - 1)
                gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
                R = New Rectangle(L, T + H1, Me.ColWidths(I), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                L = L + R.Width
            End If
        Next
        ' The TenCK group's caption and dividing line are drawn when any member is visible; L
        ' steps back by Wd1 to the group's left edge to draw across it, then forward again.
        If Wd1 > 0 Then
            ' Divider between the two bands, only under this group.
            gr.DrawLine(Pens.Black, L - Wd1, T + H1, L, T + H1)
            '------------------------------------------------
            H = H1
            L = L - Wd1
            Str = Converts.ToStr(Rows(0)(ColIndex_TenCK), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            R = New Rectangle(L, T + 1, Wd1, H - 1)
            gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
            R = New Rectangle(L, T, Wd1, H)
            gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            '-----------------------------------------------------
            L = L + Wd1
        End If
        '------------------------------------------------
        If Me.ColWidths(ColIndex_KLPhu) > 0 Then
            ' KLPhu and KL stand alone between the groups, so their captions span both bands like
            ' the leading columns.
            H = H1 + H2
            Str = Converts.ToStr(Rows(0)(ColIndex_KLPhu), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            R = New Rectangle(L, T + 1, Me.ColWidths(ColIndex_KLPhu), H - 1)
            gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
            R = New Rectangle(L, T, Me.ColWidths(ColIndex_KLPhu), H)
            gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            '-----------------------------------------------------
            L = L + Me.ColWidths(ColIndex_KLPhu)
        End If
        '------------------------------------------------
        If Me.ColWidths(ColIndex_KL) > 0 Then
            H = H1 + H2
            Str = Converts.ToStr(Rows(0)(ColIndex_KL), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            R = New Rectangle(L, T + 1, Me.ColWidths(ColIndex_KL), H - 1)
            gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
            R = New Rectangle(L, T, Me.ColWidths(ColIndex_KL), H)
            gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            '-----------------------------------------------------
            L = L + Me.ColWidths(ColIndex_KL)
        End If
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        H = H2
        Wd1 = 0
        ' The three remaining groups follow the same pattern as TenCK's: lower band first, then
        ' the caption spanning Wd1.
        For I As Integer = ColIndex_DGVL To ColIndex_DGM
            If ColWidths(I) > 0 Then
                Wd1 = Wd1 + ColWidths(I)
                Str = Converts.ToStr(Rows(1)(I), "")
                Range.FromStr(1, 1, Str)
                Str = CType(Range.Value, String)
                R = New Rectangle(L, T + H1 + 1, Me.ColWidths(I), H - 1)
                gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
                R = New Rectangle(L, T + H1, Me.ColWidths(I), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                L = L + R.Width
            End If
        Next
        ' These groups test their first column rather than Wd1: the caption and divider appear
        ' only when that column is visible.
        If Me.ColWidths(ColIndex_DGVL) > 0 Then
            gr.DrawLine(Pens.Black, L - Wd1, T + H1, L, T + H1)
            '------------------------------------------------
            H = H1
            L = L - Wd1
            Str = Converts.ToStr(Rows(0)(ColIndex_DGVL), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            R = New Rectangle(L, T + 1, Wd1, H - 1)
            gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
            R = New Rectangle(L, T, Wd1, H)
            gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            '-----------------------------------------------------
            L = L + Wd1
        End If
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        H = H2
        Wd1 = 0
        For I As Integer = ColIndex_GTVL To ColIndex_GTM
            If ColWidths(I) > 0 Then
                Wd1 = Wd1 + ColWidths(I)
                Str = Converts.ToStr(Rows(1)(I), "")
                Range.FromStr(1, 1, Str)
                Str = CType(Range.Value, String)
                R = New Rectangle(L, T + H1 + 1, Me.ColWidths(I), H - 1)
                gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
                R = New Rectangle(L, T + H1, Me.ColWidths(I), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                L = L + R.Width
            End If
        Next
        If Me.ColWidths(ColIndex_GTVL) > 0 Then
            gr.DrawLine(Pens.Black, L - Wd1, T + H1, L, T + H1)
            '------------------------------------------------
            H = H1
            L = L - Wd1
            Str = Converts.ToStr(Rows(0)(ColIndex_GTVL), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            R = New Rectangle(L, T + 1, Wd1, H - 1)
            gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
            R = New Rectangle(L, T, Wd1, H)
            gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            '-----------------------------------------------------
            L = L + Wd1
        End If
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        H = H2
        Wd1 = 0
        For I As Integer = ColIndex_HSVL To ColIndex_HSM
            If ColWidths(I) > 0 Then
                Wd1 = Wd1 + ColWidths(I)
                Str = Converts.ToStr(Rows(1)(I), "")
                Range.FromStr(1, 1, Str)
                Str = CType(Range.Value, String)
                R = New Rectangle(L, T + H1 + 1, Me.ColWidths(I), H - 1)
                gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
                R = New Rectangle(L, T + H1, Me.ColWidths(I), H)
                gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                L = L + R.Width
            End If
        Next
        If Me.ColWidths(ColIndex_HSVL) > 0 Then
            gr.DrawLine(Pens.Black, L - Wd1, T + H1, L, T + H1)
            '------------------------------------------------
            H = H1
            L = L - Wd1
            Str = Converts.ToStr(Rows(0)(ColIndex_HSVL), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            R = New Rectangle(L, T + 1, Wd1, H - 1)
            gr.DrawString(Str, TieuDeCotFont, New SolidBrush(Color.Black), R, StrFormatMiddleCenter)
            R = New Rectangle(L, T, Wd1, H)
            gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
            '-----------------------------------------------------
            L = L + Wd1
        End If


        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        '------------------------------------------------
        gr.DrawLine(Pens.Black, mZendariaPrint.PrintSettings.PrintArea.Left, T, L, T)
        ' Top and bottom rules run from the print area's left to L, the right edge reached after
        ' the last visible column.
        gr.DrawLine(Pens.Black, mZendariaPrint.PrintSettings.PrintArea.Left, T + H1 + H2, L, T + H1 + H2)
        ' T now points at the top of the first data row.
        T = T + H1 + H2
    End Sub

    ''' <summary>
    ''' Draws one data row at T and advances T by its height. The height is measured again here from
    ''' TenCV, DVTinh and KL to DGM (a heading row's from its name alone), with a 100 px layout cap (NeedRowHeight uses 300) and
    ''' DefaultRowHeight as the minimum.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics,
    ByRef DR As DataRow, ByRef T As Integer, ByVal IsLastRowIndex As Boolean)
        Try
            Dim Range As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            Dim Str As String
            Dim arrStr() As String
            Dim H, FillColorIndex, L, RowIndex As Integer
            Dim MSCV As String

            Dim vColorIndex As Integer = 0
            Dim ColorIndex As Integer = 0

            ' Both fills are white, so heading rows are set apart by their lines and bold blue
            ' code and name rather than by colour.
            Dim vColor As Color = System.Drawing.Color.FromArgb(255, 255, 255)
            Dim Color As Color = System.Drawing.Color.FromArgb(255, 255, 255)
            Dim R As Rectangle
            '--------------------------------
            With mZendariaPrint.PrintSettings
                R = .PrintArea
            End With
            ' L is the table's left edge; every cell position is reached from it by adding widths.
            L = R.Left
            With DR
                ' A negative Height marks a hidden row: the sub returns before drawing and T does
                ' not move, so the next row takes its place.
                H = .Item("Height")
                '---------------------------------------------------------------------
                RowIndex = .Item("RowIndex")
                '---------------------------------------------------------------------
                '---------------------------------------------------------------------
                '---------------------------------------------------------------------
                '---------------------------------------------------------------------
                If H < 0 Then Exit Sub
                '---------------------------------------------------------------------
                '---------------------------------------------------------------------
                '---------------------------------------------------------------------
                '---------------------------------------------------------------------
                '---------------------------------------------------------------------
                Str = Converts.ToStr(.Item("MSCV"), "")
                Range.FromStr(1, 1, Str)
                Str = CType(Range.Value, String)
                ' MSCV is normalised once (trimmed, upper case, Ñ read as *); this value decides
                ' the row's style and is what the MSCV cell prints.
                MSCV = Trim(Str).ToUpper
                If MSCV = "Ñ" Then MSCV = "*"
            End With
            ' X first collects the table's right edge (sum of columns 1 to HSM) for the row's fill
            ' and lines; it is reset to L before the cells are drawn.
            Dim X As Integer = L
            '---------------------------------------------------
            Dim TenCVWidth As Integer = 0
            For I As Integer = 1 To Me.ColIndex_HSM
                X = X + Me.ColWidths(I)
                ' TenCVWidth spans TenCV to DGM, the cells a heading row's name covers in place of
                ' its own TenCV to DGM cells.
                If ((I >= Me.ColIndex_TenCV) And (I <= Me.ColIndex_DGM)) Then TenCVWidth = TenCVWidth + Me.ColWidths(I)
            Next
            '---------------------------------------------------
            '---------------------------------------------------
            Dim H1 As Integer = 0

            Str = Converts.ToStr(DR.Item("TenCV"), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)
            If Str <> "" Then
                If (MSCV = "HM") Or
                        (MSCV = "THM") Or
                        (MSCV = "*") Or
                        (MSCV = "T*") Then
                    H = gr.MeasureString(Str, FontTimesBase,
                                            New SizeF(TenCVWidth, 100)).Height
                    ' A heading draws its name alone over TenCV to DGM, so only the name is measured, as PagesBreak does.
                    H1 = H : GoTo SkipChieuCaoXX
                Else
                    ' Other rows wrap the name within TenCV's own width only.
                    H = gr.MeasureString(Str, FontTimesBase,
                                            New SizeF(ColWidths(ColIndex_TenCV), 100)).Height
                End If
            End If
            ' When TenCV is empty, H still holds the row's stored Height, which then becomes the
            ' starting height.
            If H > H1 Then H1 = H

            ' DVTinh is read here by index and below by name; both point at the same column.
            Str = Converts.ToStr(DR.Item(ColIndex_DVTinh), "")
            Range.FromStr(1, 1, Str)
            Str = CType(Range.Value, String)

            If Str <> "" Then
                H = gr.MeasureString(Str, FontTimesBase, New SizeF(Me.ColWidths(ColIndex_DVTinh), 100)).Height
                If H > H1 Then H1 = H
            End If

            If H1 < DefaultRowHeight Then H1 = DefaultRowHeight
            H = H1


            ' KL to DGM include the two-value cells; a line break in the text makes MeasureString
            ' count both lines, which leaves room for the second value drawn one DefaultRowHeight
            ' lower.
            For I As Integer = ColIndex_KL To Me.ColIndex_DGM
                Str = Converts.ToStr(DR.Item(I), "")
                Range.FromStr(1, 1, Str)
                Str = CType(Range.Value, String)
                If Str <> "" Then
                    H = gr.MeasureString(Str, FontTimesBase, New SizeF(Me.ColWidths(I), 100)).Height
                    If H > H1 Then H1 = H
                End If
            Next
            '---------------------------------------------------
            '===================================================
            '---------------------------------------------------
SkipChieuCaoXX:
            ' Both paths meet here; heading rows arrive with only the name measured.
            If H1 < DefaultRowHeight Then H1 = DefaultRowHeight
            H = H1
            ' R is the row's inside, 1 px in from the left border and the top line, across to the
            ' right edge X.
            R = New Rectangle(R.Left + 1, T + 1, X - R.Left - 1, H - 1)
            '---------------------------------------------------
            '---------------------------------------------------
            If ((MSCV = "HM") Or (MSCV = "THM")) Then
                ' HM and THM rows, then * rows, are painted and ruled across the full width above
                ' and below; T* rows, though headings elsewhere, get neither.
                gr.FillRectangle(New SolidBrush(vColor), R)
                gr.DrawLine(Pens.Black, R.Left - 1, T, X, T)
                gr.DrawLine(Pens.Black, R.Left - 1, T + H, X, T + H)
            ElseIf ((MSCV = "*") Or (MSCV = "Ñ")) Then
                gr.FillRectangle(New SolidBrush(Color), R)
                gr.DrawLine(Pens.Black, R.Left - 1, T, X, T)
                gr.DrawLine(Pens.Black, R.Left - 1, T + H, X, T + H)
            End If
            X = L
            '---------------------------------------------------
            '===================================================
            '---------------------------------------------------
            R = New Rectangle(0, 0, 0, 0)
            ' Left border of the row; R is emptied first so the first visible cell starts at X =
            ' L, because each cell steps X by the width of the previous cell's rectangle.
            gr.DrawLine(Pens.Black, X, T, X, T + H)


            With DR
                ' Nothing is drawn for State and X is not moved; PagesBreak keeps its width at 0.
                If Me.ColWidths(ColIndex_State) > 0 Then
                End If

                ' Every cell block must leave R as its full cell (X, T, width, H); a hidden column
                ' leaves R untouched, so the next visible cell steps X by the last drawn width
                ' exactly once.
                If Me.ColWidths(ColIndex_STT) > 0 Then
                    Str = Converts.ToStr(.Item("STT"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    X = X + R.Width
                    R = New Rectangle(X, T + 1, Me.ColWidths(ColIndex_STT), H - 1)
                    ' An STT of "0" prints as blank.
                    If (Str <> "0") Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R, StrFormatTopCenter)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_STT), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                If Me.ColWidths(ColIndex_MSCV) > 0 Then
                    Str = MSCV
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_MSCV) - 3, H - 1)
                    If Str <> "" Then
                        ' Heading codes print in bold blue; other codes in the cell's own font in
                        ' black.
                        If ((MSCV = "HM") Or (MSCV = "THM") Or (MSCV = "*") Or (MSCV = "T*")) Then
                            gr.DrawString(Str, FontTimes11Bold, Brushes.Blue, R, Range.StringFormat)
                        Else
                            gr.DrawString(Str, Range.Font, Brushes.Black, R, Range.StringFormat)
                        End If
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_MSCV), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                If Me.ColWidths(ColIndex_TenCV) > 0 Then
                    Str = Converts.ToStr(.Item("TenCV"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_TenCV) - 3, H - 1)
                    If Str <> "" Then
                        ' Rows without a code print their name in colour: brown when it ends in a
                        ' colon, blue otherwise.
                        If Trim(MSCV) = "" Then
                            If (Str.EndsWith(":")) Then
                                gr.DrawString(Str, Range.Font, Brushes.Brown, R, Range.StringFormat)
                            Else
                                gr.DrawString(Str, Range.Font, Brushes.Blue, R, Range.StringFormat)
                            End If
                        ElseIf ((MSCV = "HM") Or (MSCV = "THM") Or (MSCV = "*") Or (MSCV = "T*")) Then
                            ' A heading's name spans TenCVWidth and its right border is drawn at
                            ' the end of that span.
                            R = New Rectangle(X + 3, T + 1, TenCVWidth - 3, H - 1)
                            gr.DrawString(Str, FontTimes11Bold, Brushes.Blue, R, Range.StringFormat)
                            R = New Rectangle(X, T, TenCVWidth, H)
                            gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                            ' Jumps past DVTinh to DGM; since R now spans them all, the next cell
                            ' (GTVL) steps X by TenCVWidth and lands in its own column.
                            GoTo SkipThanhTienXX
                        Else
                            gr.DrawString(Str, Range.Font, Brushes.Black, R, Range.StringFormat)
                        End If
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_TenCV), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                If Me.ColWidths(ColIndex_DVTinh) > 0 Then
                    Str = Converts.ToStr(.Item("DVTinh"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    '---------------------------------------------------
                    arrStr = Split(Str, vbCrLf)
                    '---------------------------------------------------
                    '===================================================
                    '---------------------------------------------------
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_DVTinh) - 3, H - 1)
                    ' A DVTinh holding a line break prints as two values: the first struck through
                    ' in red at the top, the second in blue one DefaultRowHeight lower. Lines past
                    ' the second are not drawn.
                    If arrStr.Length = 1 Then
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Black, R, StrFormatTopCenter)
                        End If
                    Else
                        Str = arrStr(0)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Strikeout)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Red, R, StrFormatTopCenter)
                        End If
                        '------------------------------------------------------
                        Str = arrStr(1)
                        ' The second value's box is one DefaultRowHeight tall, starting one
                        ' DefaultRowHeight below the row top.
                        R = New Rectangle(X + 3, T + Me.DefaultRowHeight + 1, Me.ColWidths(ColIndex_DVTinh) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Regular)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Blue, R, StrFormatTopCenter)
                        End If
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_DVTinh), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                ' TenCK keeps the range's own alignment; the cells after it are right-aligned from
                ' the top.
                If Me.ColWidths(ColIndex_TenCK) > 0 Then
                    Str = Converts.ToStr(.Item("TenCK"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_TenCK) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R, Range.StringFormat)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_TenCK), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                If Me.ColWidths(ColIndex_SoCK) > 0 Then
                    Str = Converts.ToStr(.Item("SoCK"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_SoCK) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R, StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_SoCK), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
                If Me.ColWidths(ColIndex_Dai) > 0 Then
                    Str = Converts.ToStr(.Item("Dai"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_Dai) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                                StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_Dai), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If

                If Me.ColWidths(ColIndex_Rong) > 0 Then
                    Str = Converts.ToStr(.Item("Rong"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_Rong) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_Rong), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                If Me.ColWidths(ColIndex_Cao) > 0 Then
                    Str = Converts.ToStr(.Item("Cao"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_Cao) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_Cao), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                If Me.ColWidths(ColIndex_HSPhu) > 0 Then
                    Str = Converts.ToStr(.Item("HSPhu"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_HSPhu) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_HSPhu), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                If Me.ColWidths(ColIndex_KLPhu) > 0 Then
                    Str = Converts.ToStr(.Item("KLPhu"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    ' Numbers are parsed and reformatted to the rounding setting; text that is not
                    ' a number is read as 0.
                    Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_KL, False, True)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_KLPhu) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_KLPhu), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If

                If Me.ColWidths(ColIndex_KL) > 0 Then
                    Str = Converts.ToStr(.Item("KL"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    ' KL and the four DG columns accept the same two-value form as DVTinh, each
                    ' value parsed and formatted; the first value's box here is only one
                    ' DefaultRowHeight tall.
                    arrStr = Split(Str, vbCrLf)
                    If arrStr.Length = 1 Then
                        Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_KL, False, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_KL) - 3, H - 1)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                            StrFormatTopRight)
                        End If
                    Else
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(0), 0), Round_KL, True, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_KL) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Strikeout)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Red, R, StrFormatTopRight)
                        End If
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(1), 0), Round_KL, False, True)
                        R = New Rectangle(X + 3, T + Me.DefaultRowHeight + 1, Me.ColWidths(ColIndex_KL) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Regular)
                        If Str <> "" Then gr.DrawString(Str, Range.Font, Brushes.Blue, R, StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_KL), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
                If Me.ColWidths(ColIndex_DGVL) > 0 Then
                    Str = Converts.ToStr(.Item("DGVL"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    arrStr = Split(Str, vbCrLf)
                    If arrStr.Length = 1 Then
                        Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_DonGia, False, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_DGVL) - 3, H - 1)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                            StrFormatTopRight)
                        End If
                    Else
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(0), 0), Round_DonGia, True, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_DGVL) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Strikeout)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Red, R,
                                            StrFormatTopRight)
                        End If
                        '------------------------------------------------------------------------------------
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(1), 0), Round_DonGia, True, True)
                        R = New Rectangle(X + 3, T + Me.DefaultRowHeight + 1, Me.ColWidths(ColIndex_DGVL) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Regular)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Blue, R,
                                            StrFormatTopRight)
                        End If
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_DGVL), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
                If Me.ColWidths(ColIndex_DGVLp) > 0 Then
                    Str = Converts.ToStr(.Item("DGVLp"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    arrStr = Split(Str, vbCrLf)
                    If arrStr.Length = 1 Then
                        Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_DonGia, False, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_DGVLp) - 3, H - 1)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                            StrFormatTopRight)
                        End If
                    Else
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(0), 0), Round_DonGia, True, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_DGVLp) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Strikeout)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Red, R,
                                            StrFormatTopRight)
                        End If
                        '------------------------------------------------------------------------------------
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(1), 0), Round_DonGia, True, True)
                        R = New Rectangle(X + 3, T + Me.DefaultRowHeight + 1, Me.ColWidths(ColIndex_DGVLp) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Regular)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Blue, R,
                                            StrFormatTopRight)
                        End If
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_DGVLp), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                If Me.ColWidths(ColIndex_DGNC) > 0 Then
                    Str = Converts.ToStr(.Item("DGNC"), "")
                    Range.FromStr(1, 1, Str)
                    Str = Converts.ToStr(Range.Value, "")
                    arrStr = Split(Str, vbCrLf)
                    If arrStr.Length = 1 Then
                        Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_DonGia, False, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_DGNC) - 3, H - 1)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                            StrFormatTopRight)
                        End If
                    Else
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(0), 0), Round_DonGia, True, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_DGNC) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Strikeout)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Red, R,
                                            StrFormatTopRight)
                        End If
                        '------------------------------------------------------------------------------------
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(1), 0), Round_DonGia, True, True)
                        R = New Rectangle(X + 3, T + Me.DefaultRowHeight + 1, Me.ColWidths(ColIndex_DGNC) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Regular)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Blue, R,
                                            StrFormatTopRight)
                        End If
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_DGNC), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If


                If Me.ColWidths(ColIndex_DGM) > 0 Then
                    Str = Converts.ToStr(.Item("DGM"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    arrStr = Split(Str, vbCrLf)
                    If arrStr.Length = 1 Then
                        Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_DonGia, False, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_DGM) - 3, H - 1)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                            StrFormatTopRight)
                        End If
                    Else
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(0), 0), Round_DonGia, True, True)
                        X = X + R.Width
                        R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_DGM) - 3, Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Strikeout)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Red, R,
                                            StrFormatTopRight)
                        End If
                        '------------------------------------------------------------------------------------
                        Str = Converts.FormatDouble(Converts.ToDbl(arrStr(1), 0), Round_DonGia, True, True)
                        R = New Rectangle(X + 3,
                                T + Me.DefaultRowHeight + 1,
                                Me.ColWidths(ColIndex_DGM) - 3,
                                Me.DefaultRowHeight - 1)
                        Range.Font = New Drawing.Font(Range.Font, FontStyle.Regular)
                        If Str <> "" Then
                            gr.DrawString(Str, Range.Font, Brushes.Blue, R,
                                            StrFormatTopRight)
                        End If
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_DGM), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If

' Heading rows resume here with R spanning TenCV to DGM.
SkipThanhTienXX:
                '---------------------------------------------------
                '---------------------------------------------------
                If Me.ColWidths(ColIndex_GTVL) > 0 Then
                    ' The four GT columns hold single values only, formatted to Round_ThanhTien.
                    Str = Converts.ToStr(.Item("GTVL"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_ThanhTien, False, True)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_GTVL) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_GTVL), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
                If Me.ColWidths(ColIndex_GTVLp) > 0 Then
                    Str = Converts.ToStr(.Item("GTVLp"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_ThanhTien, False, True)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_GTVLp) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_GTVLp), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
                If Me.ColWidths(ColIndex_GTNC) > 0 Then
                    Str = Converts.ToStr(.Item("GTNC"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_ThanhTien, False, True)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_GTNC) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_GTNC), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
                If Me.ColWidths(ColIndex_GTM) > 0 Then
                    Str = Converts.ToStr(.Item("GTM"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_ThanhTien, False, True)
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_GTM) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_GTM), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
                If Me.ColWidths(ColIndex_HSVL) > 0 Then
                    Str = Converts.ToStr(.Item("HSVL"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)

                    ' A coefficient of exactly 1 is left blank so only adjustments show; e.g. 1
                    ' prints nothing while 1.05 prints formatted to Round_HeSo. An empty cell
                    ' parses as 0 and is formatted rather than blanked.
                    If (Converts.ToDbl(Str, 0) = 1) Then
                        Str = ""
                    Else
                        Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_HeSo, False, True)
                    End If
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_HSVL) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_HSVL), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
                '----------------------------
                If Me.ColWidths(ColIndex_HSNC) > 0 Then
                    Str = Converts.ToStr(.Item("HSNC"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    '-------------------------------------
                    If (Converts.ToDbl(Str, 0) = 1) Then
                        Str = ""
                    Else
                        Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_HeSo, False, True)
                    End If
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_HSNC) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_HSNC), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
                '----------------------------
                If Me.ColWidths(ColIndex_HSM) > 0 Then
                    Str = Converts.ToStr(.Item("HSM"), "")
                    Range.FromStr(1, 1, Str)
                    Str = CType(Range.Value, String)
                    '-------------------------------------
                    If (Converts.ToDbl(Str, 0) = 1) Then
                        Str = ""
                    Else
                        Str = Converts.FormatDouble(Converts.ToDbl(Str, 0), Round_HeSo, False, True)
                    End If
                    X = X + R.Width
                    R = New Rectangle(X + 3, T + 1, Me.ColWidths(ColIndex_HSM) - 3, H - 1)
                    If Str <> "" Then
                        gr.DrawString(Str, Range.Font, Brushes.Black, R,
                                        StrFormatTopRight)
                    End If
                    R = New Rectangle(X, T, Me.ColWidths(ColIndex_HSM), H)
                    gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                End If
            End With
            '-------------------------------------------------------------------
            T = T + H
            ' X + R.Width is the right edge of the last visible cell, where the row's bottom line
            ' ends.
            X = X + R.Width
            ' The last row of a page gets the solid GridPen so the table closes; rows above it get
            ' GridDotPen.
            If (IsLastRowIndex) Then
                gr.DrawLine(Me.GridPen, L + 1, T, X, T)
            Else
                gr.DrawLine(Me.GridDotPen, L + 1, T, X, T)
            End If
        Catch ex As Exception
            EEr.Report(ex, "GridTL.DrawDataRow", "")
        End Try
    End Sub

    ''' <summary>
    ''' Draws the rows with RowIndex from RowIndex1 to RowIndex2 inclusive, advancing T; returns
    ''' False when none match or on error.
    ''' </summary>
    Private Function DrawData(ByRef gr As Graphics, _
    ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, _
    ByVal ColWidths As Integer(), ByRef T As Integer) As Boolean
        Try
            ' Sorted by RowIndex so rows print in sheet order; hidden rows in the span are passed
            ' on and skipped by DrawDataRow.
            Dim DRs() As DataRow = Me.Data.Select("(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")", "RowIndex")
            If DRs Is Nothing Then Return False
            If DRs.Length = 0 Then Return False
            '----------------------------------------------------
            Dim N As Integer = DRs.Length - 1
            For I As Integer = 0 To N
                ' I = N marks the page's last row for the solid closing line.
                DrawDataRow(gr, DRs(I), T, I = N)
            Next
            Return True
        Catch ex As Exception
            EEr.Report(ex, "prTienLuong.DrawData", "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Renders page PageIndex on gr and disposes gr before returning, so callers must not draw on
    ''' that Graphics afterwards. PageIndex must be between 0 and the page count less 1, since it
    ''' indexes BreakIndexs.
    ''' </summary>
    Public Function Draw(ByRef gr As Graphics, _
    ByVal PageIndex As Integer) As Boolean
        '----------------------------------
        Me.ReportHeader.Visible = (PageIndex = 0)
        ' The footer shows only on the last page and only when CoInChuKy is set; it is decided
        ' before ContentArea is sized, which subtracts its height.
        Me.ReportFooter.Visible = (Me.CoInChuKy And (PageIndex = Me.BreakIndexs.Length - 1))
        '----------------------------------
        gr.Clear(Color.White)
        ' ClearType text with raised contrast is applied to the whole page, preview and printer
        ' alike.
        gr.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        gr.TextContrast = 10
        '---------------------------------------
        DrawPrintableBorder(gr)
        '---------------------------------------
        With Me.PageHeader
            .Top = PageHeaderTop
            .Left = mZendariaPrint.PrintSettings.LeftMargin
            .Width = mZendariaPrint.PrintSettings.PageWidth _
                    - mZendariaPrint.PrintSettings.HorizontalMargin
            If .Visible Then .Draw(gr, PageIndex)
        End With
        With Me
            ' ContentArea is rebuilt for each page from the page header's bottom, less the footer
            ' when shown.
            .ContentArea = New Rectangle(mZendariaPrint.PrintSettings.PrintArea.Left,
                                         .PageHeader.Rectangle.Bottom,
                                         mZendariaPrint.PrintSettings.PrintArea.Width,
                                         mZendariaPrint.PrintSettings.PrintArea.Height _
                                         - IIf(.ReportFooter.Visible, .ReportFooter.Height, 0) _
                                         - .GroupHeader.Rectangle.Bottom)
        End With
        '---------------------------------------
        Dim RowIndex1 As Integer = BreakIndexs(PageIndex)
        Dim RowIndex2 As Integer
        ' Page k covers BreakIndexs(k) to BreakIndexs(k+1) - 1, and the last page runs to
        ' LastRowIndex. E.g. breaks {5, 48, 93}: page 1 draws RowIndex 48 to 92, page 2 from 93 to
        ' LastRowIndex.
        If Me.BreakIndexs.Length - 1 = PageIndex Then
            RowIndex2 = Me.LastRowIndex
        Else
            RowIndex2 = BreakIndexs(PageIndex + 1) - 1
        End If
        ' Every page starts at ReportHeaderTop, where PagesBreak also restarts T for each new
        ' page.
        Dim T As Integer = ReportHeaderTop
        '----------------------------------
        If PageIndex = 0 Then Draw_TieuDeBang(gr, T)
        ' Column heads repeat on every page, the title block only on page 0, as PagesBreak assumed
        ' when placing the breaks.
        Draw_TieuDeCot(gr, T)
        DrawData(gr, RowIndex1, RowIndex2, Me.ColWidths, T)
        '----------------------------------
        With Me.PageFooter
            .Top = PageFooterTop
            .Left = mZendariaPrint.PrintSettings.LeftMargin
            .Width = mZendariaPrint.PrintSettings.PageWidth _
                    - mZendariaPrint.PrintSettings.HorizontalMargin
            If .Visible Then .Draw(gr, PageIndex)
        End With

        gr.Dispose()
        Return True
    End Function

#Region "Print"
    ''' <summary>
    ''' Next page PrintPage will draw; Print sets it to the first page of the range.
    ''' </summary>
    Private PrintingPageIndex As Integer
    ''' <summary>
    ''' Last page index to print, inclusive.
    ''' </summary>
    Private PrintingToPage As Integer

    Private Sub PrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint
    End Sub
    Private Sub PrintDoc_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings
    End Sub
    ''' <summary>
    ''' Raised once per sheet of paper while HasMorePages stays True: draws the current page, then
    ''' moves on. E.g. a range 2 to 3 draws page 2 with HasMorePages True, then page 3, after which
    ''' 4 &gt; 3 ends the job.
    ''' </summary>
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        Try
            ' Draw disposes e.Graphics at its end, and nothing else draws on it afterwards.
            Draw(e.Graphics, Me.PrintingPageIndex)
            Me.PrintingPageIndex = Me.PrintingPageIndex + 1
            e.HasMorePages = (Me.PrintingPageIndex <= Me.PrintingToPage)
        Catch ex As Exception
            EEr.Report(ex, "cGTB.PrintDoc_PrintPage", "")
        End Try
    End Sub
    Private Sub PrintDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint
    End Sub
#End Region
    ''' <summary>
    ''' Returns a page-sized bitmap of page iPageIndex, or of the current PageIndex when -1 is
    ''' passed; the caller owns the bitmap. Returns Nothing on error.
    ''' </summary>
    Public Overrides Function PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
        Try
            Dim _PageIndex As Integer
            If (iPageIndex = -1) Then _PageIndex = Me.PageIndex Else _PageIndex = iPageIndex
            '--------------------------------
            Dim bm As New Bitmap(mZendariaPrint.PrintSettings.PageWidth, mZendariaPrint.PrintSettings.PageHeight)
            Dim gr As Graphics = Graphics.FromImage(bm)


            ' On screen the row separators are 1 px dotted; Print switches them to a thin solid
            ' line, so this is set again before every preview.
            Me.GridDotPen.DashStyle = DashStyle.Dot
            Me.GridDotPen.Width = 1
            '--------------------------------
            Draw(gr, _PageIndex)
            ' The Graphics was disposed inside Draw; the bitmap itself stays usable.
            Return bm
        Catch ex As Exception
            EEr.Report(ex, "prTienLuong.PreView", "")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Maps the print dialog's range to zero-based page indices, clamps them, stores them for
    ''' PrintPage and starts the job.
    ''' </summary>
    Public Overrides Function Print() As Boolean
        Dim vFromPage As Integer
        Dim vToPage As Integer

        Try
            vFromPage = 0
            vToPage = 0
            '----------------------------
            Me.PrintDoc.PrinterSettings = mZendariaPrint.PrintSettings.ToPrinterSettings
            '----------------------------
            Select Case mZendariaPrint.PrintSettings.PrintRange
                ' All pages: indices 0 to PageCount - 1.
                Case Printing.PrintRange.AllPages
                    vFromPage = 0
                    vToPage = Me.PageCount - 1
                ' Current page and selection both print only the page in view.
                Case Printing.PrintRange.CurrentPage, Printing.PrintRange.Selection
                    vFromPage = Me.PageIndex
                    vToPage = Me.PageIndex
                Case Printing.PrintRange.SomePages
                    ' The dialog's pages count from 1, the indices here from 0, hence the minus 1.
                    vFromPage = Me.PrintDoc.PrinterSettings.FromPage - 1
                    vToPage = Me.PrintDoc.PrinterSettings.ToPage - 1
            End Select
            '-------------------------------------------
            Me.GridDotPen.DashStyle = DashStyle.Solid
            ' A 0.25 px solid separator for paper; PreView sets it back to dotted.
            Me.GridDotPen.Width = 0.25F
            ' FromPage and ToPage count from 1; a FromPage of 0 falls back to printing the current page only.
            If vFromPage < 0 Then
                Me.PrintingPageIndex = Me.PageIndex
                Me.PrintingToPage = Me.PageIndex
            Else
                ' A reversed range prints the single From page, and To is cut at the last page;
                ' e.g. pages 3 to 99 of a five-page document print indices 2 to 4.
                If vToPage < vFromPage Then vToPage = vFromPage
                If vToPage > Me.PageCount - 1 Then vToPage = Me.PageCount - 1
                Me.PrintingPageIndex = vFromPage
                Me.PrintingToPage = vToPage
            End If
            '-------------------------------------------
            Me.PrintDoc.Print()
            ' PrintDocument.Print runs the BeginPrint, PrintPage and EndPrint handlers before
            ' returning, so True means the job ran without an exception reaching here.
            Return True
        Catch ex As Exception
            EEr.Report(ex, "prTienLuong.Print", "")
            Return False
        End Try
    End Function
End Class
End Namespace
