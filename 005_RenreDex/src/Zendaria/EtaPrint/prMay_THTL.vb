' Lays out, previews and prints a paged table held in a DataTable whose rows carry a "Nhom" group
' tag, a "RowIndex" order and a "Height". The constructor optionally restores the table and column
' widths from a compressed hash and builds a three-row report header from the editor grid gTHTL.
' PagesBreak must run before any drawing: it recomputes ColWidths, measures each row's wrapped
' description against the printable height and records in BreakIndexs the RowIndex that starts
' each page. Draw renders one page from those breaks (header on page 0, column titles, data rows,
' totals on the last page, optional footer). PreView draws into a bitmap, and Print feeds the
' PrintDocument events through PrintingPageIndex and PrintingToPage.
Imports RenreDex.BrameNix, RenreDex.FenveVia.Compression
Imports RenreDex.MiraLio, RenreDex.MiraLio.WelroVan
Imports System.Drawing, System.Drawing.Printing, System.Threading, System.Drawing.Drawing2D

Namespace Zendaria.EtaPrint
Public Class prMay_THTL
    Inherits cPrintBase

    ''' <summary>
    ''' Source of column indices, header row heights, header text and on-screen column widths; taken
    ''' from the main form in MakeNew and read by every layout and drawing method.
    ''' </summary>
    Private gTHTL As GridTHTL
    Private HienCV As Boolean

    ''' <summary>
    ''' One entry per page, indexed by zero-based page number, holding the RowIndex of the first
    ''' visible row on that page; filled by _PagesBreak, read by _Draw, and its Length is the page
    ''' count PagesBreak returns.
    ''' </summary>
    Private BreakIndexs() As Integer

    ''' <summary>
    ''' Minimum printed width per column index, passed to AutoColWidths; _PagesBreak overwrites it
    ''' with slightly narrower values on every call, so these initial values only matter before the
    ''' first page break.
    ''' </summary>
    Friend MinColWidths() As Integer = {0, 40, 66, 150, 56, 66, 70, 0, 75, 70, 80, 70, 80, 80, 80, 0, 0, 0, 0, 0}
    ''' <summary>
    ''' Separator pen drawn under each non-final row; PreView makes it dotted with width 1 and Print
    ''' makes it solid with width 0.25, so whichever of the two ran last decides its look.
    ''' </summary>
    Private GridDotPen As New System.Drawing.Pen(System.Drawing.Color.Black)

    ''' <summary>
    ''' X of the right edge reached by the column-title row; set in _Draw_TieuDeCot and used by
    ''' DrawData and DrawDataRow as the right end of the closing line and of the shaded band, so
    ''' titles must be drawn before data on each page.
    ''' </summary>
    Private RealRigthDrawed As Integer

    ''' <summary>
    ''' Next zero-based page to print; set in _Print and advanced by PrintDoc_PrintPage after each
    ''' page.
    ''' </summary>
    Private PrintingPageIndex As Integer
    ''' <summary>
    ''' Last zero-based page of the print job, inclusive; PrintDoc_PrintPage stops requesting pages
    ''' once PrintingPageIndex passes it.
    ''' </summary>
    Private PrintingToPage As Integer

    ''' <summary>
    ''' With no hash, Data and ColWidths start as Nothing and must be supplied before PagesBreak.
    ''' </summary>
    Sub New(Optional ByVal iSH As MiraLio.EtaData.StringHash = Nothing)
        MakeNew(iSH)
    End Sub

#Region "Tao moi"
    ''' <summary>
    ''' Restores state from the hash when given: the "Data" entry is decompressed and parsed into a
    ''' DataTable and "ColWidths" into an integer array; the header is built from the grid in either
    ''' case.
    ''' </summary>
    Private Sub MakeNew(Optional ByVal iSH As MiraLio.EtaData.StringHash = Nothing)
        If iSH Is Nothing Then
            Data = Nothing
            ColWidths = Nothing
        Else
            Data = RenreDex.EtaMDB.MDBFunctions.Str2DataTable(Global.FenveVia.Compression.CompressFuns.DeCompressString(iSH("Data")))
            ColWidths = BrameNix.Converts.Str2IntArray(iSH("ColWidths"))
        End If

        ' The editor grid must already exist on the main form when this object is constructed; its
        ' column layout drives every later width and drawing step.
        gTHTL = Form1.UMainContents1.UHMEditor1.UMay1.GridTHTL1

        'Tao so bo
        'ReportHeader
        With Me.ReportHeader
            .CreateData("TieuDe")
            Dim r As MiraLio.WelroVan.Range

            ' Each header row is a Range serialized with ToStrX and passed to RowAdd; its height
            ' comes from the grid row of the same number, so rows 0 to 2 of the grid fix the
            ' title, the TenCT line and the TenHM line heights.
            r = New MiraLio.WelroVan.Range(0, 1, 1, 23)
            r.Height = Me.gTHTL.RowHeights(0)
            r.Value = Me.gTHTL.txt_TieuDeBang
            r.Font = MiraLio.mFonts.TieuDeBangFont
            r.StringFormat = MiraLio.mStringFormats.StrFormatBottomCenter
            .RowAdd(0, Me.gTHTL.RowHeights(0), "", r.ToStrX)

            r = New MiraLio.WelroVan.Range(0, 1, 1, 23)
            r.Height = Me.gTHTL.RowHeights(1)
            ' The second line joins the BeginCTHeader prefix with TenCT; the third line below does
            ' the same with BeginHMHeader and TenHM.
            r.Value = BeginCTHeader & MyCT.TenCT
            r.Font = MiraLio.mFonts.TenCongTrinhFont
            r.StringFormat = MiraLio.mStringFormats.StrFormatMiddleCenter
            .RowAdd(1, Me.gTHTL.RowHeights(1), "", r.ToStrX)

            r = New MiraLio.WelroVan.Range(0, 1, 1, 23)
            r.Height = Me.gTHTL.RowHeights(2)
            r.Value = BeginHMHeader & CurentHM.TenHM
            r.Font = MiraLio.mFonts.TenHMFont
            r.StringFormat = MiraLio.mStringFormats.StrFormatMiddleCenter
            .RowAdd(2, Me.gTHTL.RowHeights(2), "", r.ToStrX)

            ' The total header height is taken from the grid, not summed from the three rows.
            .Height = Me.gTHTL.ReportHeaderHeight
        End With
        Call CreatGroupHeader(gTHTL)

        ' Hidden here; _Draw decides per page whether the footer is shown, so it never appears
        ' before drawing starts.
        Me.ReportFooter.Visible = False


    End Sub
    Private Sub CreatGroupHeader(ByVal gTHTL As GridTHTL)

    End Sub


#End Region

    ''' <summary>
    ''' Returns the number of pages, or 0 when the table is empty or an error is reported.
    ''' </summary>
    Public Overrides Function PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Return _PagesBreak(ReAutoCelWidth)
    End Function
    ''' <summary>
    ''' Walks every row in RowIndex order, adding each visible row's height to a running y (cH) and
    ''' deciding, by looking one row ahead, whether the next row still fits above
    ''' ContentArea.Bottom; when it does not, the next visible row is marked as the start of a new
    ''' page. Column widths are recomputed first because row heights depend on how wide the
    ''' description column is.
    ''' </summary>
    Private Function _PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Dim MeasureBmp As System.Drawing.Bitmap = Nothing
        Dim gr As Graphics = Nothing
        Try
            ' Reset on every call so repeated page breaks start from the same minimums and an
            ' empty break list.
            Me.MinColWidths = {0, 36, 63, 150, 52, 66, 70, 0, 66, 65, 80, 65, 80, 80, 80, 0, 0, 0, 0, 0}
            Me.BreakIndexs = Nothing

            Dim PrnArea As Rectangle = mEtaPrint.PrintSettings.PrintArea
            ' A page-sized scratch bitmap only supplies a Graphics for MeasureString; both objects
            ' are released in Finally.
            MeasureBmp = New System.Drawing.Bitmap(mEtaPrint.PrintSettings.PageWidth, mEtaPrint.PrintSettings.PageHeight)
            gr = Graphics.FromImage(MeasureBmp)
            Dim ContentArea As Rectangle
            Dim celText As String
            Dim cH As Integer

            ' An empty filter returns all rows, sorted by RowIndex; page breaks follow this order.
            Dim DRs() As DataRow = Me.Data.Select("", "RowIndex")
            If DRs Is Nothing Then Return 0
            If DRs.Length = 0 Then Return 0

            Dim celH As Integer
            Dim RowIndex As Integer = 0
            Dim iPage As Integer = 0

            Dim CheckNewPage As Boolean = True

            Me.ReportFooter.Visible = False

            'Thiết lập trang đầu tiên
            ContentArea.Location = New Point(mEtaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor, _
                                             mEtaPrint.PrintSettings.PrintArea.Top / Me.ScaleFactor + _
                                             Me.ReportHeaderHeight + Me.GroupHeaderHeight)
            ' The running y used for fitting starts at the scaled print-area top on the first
            ' page.
            cH = mEtaPrint.PrintSettings.PrintArea.Top / Me.ScaleFactor
            ContentArea.Size = New Size(mEtaPrint.PrintSettings.PrintArea.Width / Me.ScaleFactor, _
                                        mEtaPrint.PrintSettings.PrintArea.Bottom / Me.ScaleFactor - _
                                        Me.ReportFooterHeight - ContentArea.Top)
            ' Widths must be settled before measuring, since the description column width sets the
            ' wrap width of every measured row.
            If ReAutoCelWidth Then
                Me.ColWidths = AutoColWidths(Me.Data, gTHTL.ColWidths, Me.MinColWidths)
            End If

            For II As Integer = 0 To DRs.Length - 1
                With DRs(II)
                    RowIndex = CInt(.Item("RowIndex"))
                    celH = CInt(.Item("Height"))

                    If celH > 0 Then

                        ' The first visible row after a break is tagged "Break" in MoreInfo and
                        ' its RowIndex is stored at position iPage; ReDim Preserve grows
                        ' BreakIndexs to iPage + 1 entries. Every other visible row has MoreInfo
                        ' cleared.
                        If CheckNewPage Then
                            .Item("MoreInfo") = "Break"
                            ReDim Preserve Me.BreakIndexs(iPage)
                            Me.BreakIndexs(iPage) = RowIndex
                            CheckNewPage = False
                            ' From the second page on, content starts at the print-area top plus
                            ' the group header only, because the report header is drawn on page 0
                            ' alone; cH restarts at the same y.
                            If II > 0 Then
                                ContentArea.Location = New Point(ContentArea.Left, mEtaPrint.PrintSettings.PrintArea.Top / Me.ScaleFactor + Me.GroupHeaderHeight)
                                ContentArea.Size = New Size(ContentArea.Width, mEtaPrint.PrintSettings.PrintArea.Bottom / Me.ScaleFactor - Me.ReportFooterHeight - ContentArea.Top)
                                cH = mEtaPrint.PrintSettings.PrintArea.Top / Me.ScaleFactor + Me.GroupHeaderHeight
                            End If
                        Else
                            .Item("MoreInfo") = ""
                        End If

                        ' Only the first sp_iCell-separated part of TenVT is measured; no other
                        ' column affects row height.
                        celText = CStr(.Item("TenVT"))
                        If celText <> "" Then
                            celText = Split(celText, ConstDefinition.sp_iCell)(0)
                            If celText <> "" Then
                                'Chi do cao cua cot mo ta
                                If .Item("Nhom") = "TL" Or RowIndex <= 4 Then
                                    ' Wrap width is the description column minus 3, capped at 300
                                    ' units tall; the Single height is converted to Integer on
                                    ' assignment.
                                    celH = gr.MeasureString(celText, mFonts.BaseFonts_BaseBold, New SizeF(Me.ColWidths(Me.gTHTL.ColIndex_TenVT) - 3, 300)).Height
                                Else
                                    celH = gr.MeasureString(celText, mFonts.BaseFonts_Base, New SizeF(Me.ColWidths(Me.gTHTL.ColIndex_TenVT) - 3, 300)).Height
                                End If
                            End If
                        End If
                        ' A row is never shorter than DefaultRowHeight, even when its description
                        ' is empty.
                        If celH < Me.DefaultRowHeight Then celH = Me.DefaultRowHeight

                        cH = cH + celH

                        ' Look-ahead: the next row's height is measured (always with the regular
                        ' font) and a page break is scheduled when it would reach
                        ' ContentArea.Bottom. Example: cH 440, next row 25, bottom 460 gives 465 ≥
                        ' 460, so iPage becomes 1 and the next visible row starts page 1.
                        If II < DRs.Length - 1 Then
                            celH = CInt(DRs(II + 1).Item("Height"))
                            If celH > 0 Then
                                celText = CStr(DRs(II + 1).Item("TenVT"))
                                If celText <> "" Then
                                    celText = Split(celText, ConstDefinition.sp_iCell)(0)
                                    If celText <> "" Then
                                        celH = gr.MeasureString(celText, mFonts.BaseFonts_Base, New SizeF(Me.ColWidths(Me.gTHTL.ColIndex_TenVT) - 3, 300)).Height
                                    End If
                                End If
                                If celH < Me.DefaultRowHeight Then celH = Me.DefaultRowHeight
                                If cH + celH >= ContentArea.Bottom Then
                                    iPage = iPage + 1
                                    CheckNewPage = True
                                End If
                            Else
                                If cH + Me.DefaultRowHeight >= ContentArea.Bottom Then
                                    iPage = iPage + 1
                                    CheckNewPage = True
                                End If
                            End If
                        Else
                            ' On the last row there is nothing to look ahead to; a scheduled break
                            ' here increments iPage but no later row grows BreakIndexs, so it adds
                            ' no page.
                            If cH + Me.DefaultRowHeight >= ContentArea.Bottom Then
                                iPage = iPage + 1
                                CheckNewPage = True
                            End If
                        End If
                    Else
                        ' Hidden rows (Height 0 or less) add no height and are never tagged, but
                        ' can still schedule a break for the next visible row.
                        If cH + Me.DefaultRowHeight >= ContentArea.Bottom Then
                            iPage = iPage + 1
                            CheckNewPage = True
                        End If
                    End If


                End With
            Next

            gr.Dispose()
            ' The page count is the number of recorded breaks, not iPage; if no row has a positive
            ' Height, BreakIndexs stays Nothing, the Length access throws and the Catch returns 0.
            Return Me.BreakIndexs.Length

        Catch ex As Exception
            ' Any failure is reported and yields 0 pages, which callers see the same as an empty
            ' table.
            BrameNix.mEEr.Report(ex, "prTienLuong.PagesBreak", "", Nothing)
            Return 0
        Finally
            If gr IsNot Nothing Then gr.Dispose()
            If MeasureBmp IsNot Nothing Then MeasureBmp.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns False straight away for a single page, and False after reporting any error.
    ''' </summary>
    Public Function RePagesBreak() As Boolean
        Try
            If Me.PageCount = 1 Then Return False

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "prTienLuong.RePagesBreak", "", Nothing)
            Return False
        End Try
    End Function


#Region "Ve"


    ''' <summary>
    ''' Maps a column index to the type string ColumnAutoWith expects and sets Round_Digits by
    ''' reference: 4 for the quantity columns, 0 for price and formula columns, 1 for any other
    ''' index. The String case leaves Round_Digits untouched, so in AutoColWidths it keeps the value
    ''' from the previous column.
    ''' </summary>
    Private Function GetColumnType(ByVal ColumnIndex As Integer, ByRef Round_Digits As Byte) As String
        With gTHTL
            Select Case ColumnIndex
                Case .ColIndex_State, .ColIndex_STT, .ColIndex_MSVT, .ColIndex_TenVT, .ColIndex_DVTinh
                    Return "String"
                Case .ColIndex_KLTC, .ColIndex_DinhMuc, .ColIndex_HeSo, .ColIndex_HaoPhi
                    Round_Digits = 4
                    Return "StringDouble"
                Case .ColIndex_GiaGoc, .ColIndex_GiaHT
                    Round_Digits = 0
                    Return "StringDouble"
                Case .ColIndex_TTGiaGoc, .ColIndex_TTGiaHT, .ColIndex_CLGiaHT, .ColIndex_TTCLGiaHT
                    Round_Digits = 0
                    Return "Formula"
                Case Else
                    Round_Digits = 1
                    Return "StringDouble"
            End Select
        End With
    End Function

    ''' <summary>
    ''' Returns new printed widths: each column shown on the grid (grid width above 1) gets a
    ''' content-based width floored at its minimum, while other columns stay 0. Leftover page width
    ''' is then spread, or an overflow is taken out of the description column alone.
    ''' </summary>
    Friend Function AutoColWidths(ByVal Data As DataTable, _
                                  ByVal GridColWidths() As Integer, _
                                  ByVal MinColWidths() As Integer) As Integer()

        Try
            Dim PrintPageWith As Integer = mEtaPrint.PrintSettings.PrintArea.Width / Me.ScaleFactor
            Dim PrintPageHeight As Integer = mEtaPrint.PrintSettings.PrintArea.Height / Me.ScaleFactor
            ' The result has one entry per grid column; MinColWidths must have at least that many
            ' entries, since it is indexed by the same position.
            Dim NewColWidths(GridColWidths.Length - 1) As Integer
            Dim ColType As String
            Dim Round_Digits As Byte = 0
            Dim AllColWith As Integer = 0

            'Do rong yeu cau
            For II As Integer = 0 To NewColWidths.Length - 1
                If GridColWidths(II) > 1 Then
                    ColType = GetColumnType(II, Round_Digits)
                    ' The width is measured by the base class from the column's content, using the
                    ' type and digit count chosen above.
                    NewColWidths(II) = Me.ColumnAutoWith(II, ColType, MinColWidths(II), Round_Digits, "", "", 6)
                    If NewColWidths(II) < MinColWidths(II) Then
                        NewColWidths(II) = MinColWidths(II)
                    End If
                    AllColWith = AllColWith + NewColWidths(II)
                End If
            Next

            'Do rong du (Con trong)
            Dim RemainedW As Integer = PrintPageWith - AllColWith

            ' One eighth of the spare width is shared among all columns in proportion to their
            ' width, and the other seven eighths go to the description column. Example: page 800,
            ' columns 720, spare 80: an 80-wide column gains 80*80/720/8 ≈ 1.1, rounded to 1 on
            ' assignment, and TenVT gains 7*80/8 = 70.
            If RemainedW > 0 Then
                Dim FullRowLevel As Integer = 8

                For II As Integer = 0 To NewColWidths.Length - 1
                    NewColWidths(II) += NewColWidths(II) * RemainedW / AllColWith / FullRowLevel
                Next
                NewColWidths(Me.gTHTL.ColIndex_TenVT) += (FullRowLevel - 1) * RemainedW / FullRowLevel

            Else
                ' When the columns are too wide, only TenVT shrinks, by the overflow, and never
                ' below its minimum, so the table can still exceed the page. Example: total 850 on
                ' a 800 page takes 50 from TenVT.
                NewColWidths(Me.gTHTL.ColIndex_TenVT) += RemainedW
                If NewColWidths(Me.gTHTL.ColIndex_TenVT) < MinColWidths(Me.gTHTL.ColIndex_TenVT) Then _
                    NewColWidths(Me.gTHTL.ColIndex_TenVT) = MinColWidths(Me.gTHTL.ColIndex_TenVT)
            End If

            Return NewColWidths

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "prTienLuong.AutoColWidths", "", Nothing)
            ' On error the grid's own widths are used unchanged.
            Return GridColWidths
        End Try

    End Function

    ''' <summary>
    ''' Draws one zero-based page; BreakIndexs must already be filled by PagesBreak. The Graphics
    ''' passed in is disposed at the end, so callers must not draw with it afterwards.
    ''' </summary>
    Public Function Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
        Return _Draw(gr, PageIndex)
    End Function
    Private Function _Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
        ' The report header appears only on page 0; the footer only on the last page and only when
        ' CoInChuKy is set.
        Me.ReportHeader.Visible = PageIndex = 0
        Me.ReportFooter.Visible = Me.CoInChuKy And PageIndex = Me.BreakIndexs.Length - 1

        gr.Clear(Color.White)
        ' From here on coordinates are in unscaled units, which is why every PrintSettings value
        ' below is divided by ScaleFactor.
        gr.ScaleTransform(Me.ScaleFactor, Me.ScaleFactor)

        Me.DrawPrintableBorder(gr)

        Dim cH As Integer

        With Me.PageHeader
            .Top = Me.PageHeaderTop
            .Left = mEtaPrint.PrintSettings.LeftMargin / Me.ScaleFactor
            .Width = (mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / Me.ScaleFactor
            If .Visible Then .Draw(gr, PageIndex)
        End With

        With Me.ReportHeader
            .Top = Me.ReportHeaderTop
            .Left = mEtaPrint.PrintSettings.LeftMargin / Me.ScaleFactor
            .Width = (mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / Me.ScaleFactor
            ' Later pages set the header height to 0, so no header space is reserved above their
            ' content.
            If PageIndex = 0 Then
                .Height = Me.gTHTL.ReportHeaderHeight
                If .Visible Then .Draw(gr, PageIndex)
            Else
                .Height = 0
            End If
        End With

        cH = ReportHeader.Rectangle.Bottom
        ' The content area is rebuilt per page; its height subtracts the footer only on pages
        ' where the footer is visible.
        Me.ContentArea = New Rectangle(mEtaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor, cH, _
                                  mEtaPrint.PrintSettings.PrintArea.Width / Me.ScaleFactor, _
                                  mEtaPrint.PrintSettings.PrintArea.Bottom / Me.ScaleFactor - IIf(Me.ReportFooter.Visible, Me.ReportFooter.Height, 0) - cH)

        With Me.ContentArea
            Dim R1, R2 As Integer

            ' The page covers rows from its own break RowIndex up to one before the next page's
            ' break, or up to LastRowIndex on the last page. Example: BreakIndexs {5, 40, 77}:
            ' page 1 draws 40 to 76 and page 2 draws 77 to LastRowIndex.
            R1 = Me.BreakIndexs(PageIndex)
            If Me.BreakIndexs.Length - 1 = PageIndex Then
                R2 = Me.LastRowIndex
            Else
                R2 = Me.BreakIndexs(PageIndex + 1) - 1
            End If

            'Cac dong tieu de cuoi
            '----------------------------------------------------------------------------
            _Draw_TieuDeCot(gr, cH)
            ' cH is passed by reference, so the title rows, data rows and totals each start where
            ' the previous part ended; the title call must come first because it sets
            ' RealRigthDrawed.
            DrawData(gr, R1, R2, Me.ColWidths, cH)
            ' The totals row follows the data only on the last page.
            If PageIndex = Me.PageCount - 1 Then Draw_SUM(gr, cH)

            'ReportFooter
            With Me.ReportFooter
                ' The footer sits 12 units below the last drawn row rather than at the page
                ' bottom.
                .Top = cH + 12
                .Left = mEtaPrint.PrintSettings.LeftMargin / Me.ScaleFactor
                .Width = (mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / Me.ScaleFactor
                If .Visible Then .Draw(gr, PageIndex)
            End With

        End With

        With Me.PageFooter
            .Top = Me.PageFooterTop
            .Left = mEtaPrint.PrintSettings.LeftMargin / Me.ScaleFactor
            .Width = (mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / Me.ScaleFactor
            If .Visible Then .Draw(gr, PageIndex)
        End With

        gr.Dispose()
    End Function

    ''' <summary>
    ''' Draws every visible TH row as one line of text centered across the full content width, using
    ''' the font and value carried in its State cell's Range; T advances by each row's height.
    ''' </summary>
    Private Function _Draw_TieuDebang(ByRef gr As Graphics, ByRef T As Integer) As Boolean
        Try

            Dim DRs() As DataRow = Me.Data.Select("(Nhom='TH')", "RowIndex")

            If DRs Is Nothing Then Return False
            If DRs.Length = 0 Then Return False

            Dim celH As Integer
            Dim Cell As MiraLio.WelroVan.Range
            Dim celContent As String
            Dim CellRect As Rectangle
            Dim celX As Integer = mEtaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor

            For II As Integer = 0 To DRs.Length - 1
                With DRs(II)
                    celH = CInt(.Item("Height"))
                    If celH > 0 Then
                        Cell = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("State"), ""))
                        celContent = Converts.ToStr(Cell.Value, "")
                        If celContent <> "" Then
                            CellRect = New Rectangle(celX, T, Me.ContentArea.Width, celH)
                            gr.DrawString(celContent, Cell.Font, Brushes.Black, CellRect, mStringFormats.StrFormatMiddleCenter)
                        End If
                        T = T + celH
                    End If
                End With
            Next

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHTL._Draw_TieuDe", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws each visible CH row as a strip of title cells, one per column with positive printed
    ''' width; the cell text is read from the data column at the same index, so the DataTable
    ''' columns must follow the grid's column order.
    ''' </summary>
    Private Function _Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer) As Boolean
        Try
            Dim DRs() As DataRow = Me.Data.Select("(Nhom='CH')", "RowIndex")
            If DRs Is Nothing Then Return False
            If DRs.Length = 0 Then Return False

            Dim celH As Integer
            Dim celContent As String
            Dim CellRect As Rectangle
            Dim celX As Integer

            For II As Integer = 0 To DRs.Length - 1
                With DRs(II)
                    celH = CInt(.Item("Height"))
                    If celH > 0 Then
                        celX = mEtaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor

                        For J As Integer = 0 To Me.ColWidths.Length - 1
                            If Me.ColWidths(J) > 0 Then
                                'Cot mo ta
                                celContent = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item(J), "")).Value, "")

                                ' Empty titles draw nothing, but x still advances so later titles
                                ' stay aligned under their columns.
                                If celContent <> "" Then
                                    CellRect = New Rectangle(celX, T, Me.ColWidths(J), celH)
                                    gr.FillRectangle(Brush_ColTitleBG, CellRect)
                                    gr.DrawRectangle(Pens.Black, CellRect)
                                    gr.DrawString(celContent, mFonts.BaseFonts_BaseBold, Brushes.Black, CellRect, mStringFormats.StrFormatMiddleCenter)
                                End If
                                celX = celX + Me.ColWidths(J)
                            End If
                        Next
                        T = T + celH
                    End If
                End With
            Next

            ' Records where the title strip ended; when there are no CH rows the method returns
            ' earlier and the previous value is kept.
            Me.RealRigthDrawed = celX

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHTL._Draw_TieuDe", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws the TL, TTL and M rows whose RowIndex lies in the page's range, in RowIndex order,
    ''' then closes the table with a line at the final y; T is advanced past all drawn rows.
    ''' </summary>
    Private Function DrawData(ByRef gr As Graphics, _
                              ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, _
                              ByVal ColWidths() As Integer, _
                              ByRef T As Integer) As Boolean
        Try
            Dim CoHienMay As Boolean = False
            Dim SearchStr As String
            Dim DRs() As DataRow

            ' The presence of any visible M row anywhere in the table decides whether TL rows are
            ' drawn in bold.
            DRs = Me.Data.Select("(Nhom='M')AND(Height>0)")
            If DRs IsNot Nothing Then CoHienMay = (DRs.Length > 0)

            ' The RowIndex bounds are inlined into the filter text; TH, CH and SUM rows are
            ' excluded because other methods draw them.
            SearchStr = "(RowIndex>=" & RowIndex1 & ")AND" & _
                        "(RowIndex<=" & RowIndex2 & ")AND" & _
                        "((Nhom='TL')OR(Nhom='TTL')OR(Nhom='M'))"

            DRs = Me.Data.Select(SearchStr, "RowIndex")
            If DRs Is Nothing Then Return False
            If DRs.Length = 0 Then Return False

            Dim tmpI As Integer = -1

            For II As Integer = 0 To DRs.Length - 1
                ' Every row with RowIndex at least -1 passes; only the last selected row is
                ' flagged so it gets the solid closing separator.
                If CInt(DRs(II).Item("RowIndex")) >= tmpI Then _
                    DrawDataRow(gr, DRs(II), T, CoHienMay, II = DRs.Length - 1)
            Next

            ' The closing line runs from just right of the print-area left edge to the right edge
            ' reached by the title strip.
            gr.DrawLine(GridPen, mEtaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor + 1, T, Me.RealRigthDrawed, T)

            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "prTienLuong.DrawData", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws one data row: the height is recomputed from the whole TenVT text with the row's font
    ''' and floored at DefaultRowHeight, then the cells are drawn left to right in a fixed column
    ''' order, each skipped when its printed width is 0. Each cell's text is inset 1 unit from the
    ''' top and followed by a vertical divider at its right edge.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer, ByVal CoHienMay As Boolean, Optional ByVal IsLastRow As Boolean = False)

        Dim celText As String
        Dim CellRect As Rectangle
        Dim cH As Integer
        Dim Cell As Range = New Range(-1, -1, 0, 0)
        Dim curFont As Font = mFonts.BaseFonts_Base
        Dim RowType As String
        Dim XX As Integer

        With DR
            cH = CInt(.Item("Height"))
            If cH > 0 Then
                Dim RowIndex As Integer = CInt(.Item("RowIndex"))
                RowType = Converts.ToStr(.Item("Nhom"), "")
                ' Bold is used for TL rows only when the table has a visible M row; TTL rows
                ' switch to bold further down.
                If CoHienMay Then
                    If RowType = "TL" Then
                        curFont = mFonts.BaseFonts_BaseBold
                    Else
                        curFont = mFonts.BaseFonts_Base
                    End If
                Else
                    curFont = mFonts.BaseFonts_Base
                End If

                If cH > 0 Then
                    celText = CStr(.Item("TenVT"))
                    If celText <> "" Then
                        'Chi do cao cua cot mo ta
                        cH = gr.MeasureString(celText, curFont, New SizeF(ColWidths(Me.gTHTL.ColIndex_TenVT) - 3, 300)).Height
                    End If
                    If cH < Me.DefaultRowHeight Then cH = Me.DefaultRowHeight
                End If

                XX = mEtaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor

                ' CellRect starts empty so the first visible column's x advance adds nothing and
                ' it starts at the left edge.
                CellRect = New Rectangle(0, 0, 0, 0)
                ' Left border of the row, drawn before any cells.
                gr.DrawLine(Pens.Black, XX, T, XX, T + cH)

                ' TTL rows get a WhiteSmoke band across to the title strip's right edge and bold
                ' text.
                If RowType = "TTL" Then
                    curFont = mFonts.BaseFonts_BaseBold
                    gr.FillRectangle(Brushes.WhiteSmoke, New Rectangle(XX + 1, T + 1, Me.RealRigthDrawed - XX, cH))
                End If

                If Me.ColWidths(Me.gTHTL.ColIndex_State) > 0 Then
                    celText = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("State"), "")).Value, "")
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_State), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopCenter)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_State), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_STT) > 0 Then
                    celText = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("STT"), "")).Value, "")
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_STT), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopCenter)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_STT), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_MSVT) > 0 Then
                    celText = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("MSVT"), "")).Value, "")
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_MSVT), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopLeft)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_MSVT), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_TenVT) > 0 Then
                    celText = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("TenVT"), "")).Value, "")
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_TenVT), cH - 1)

                    If celText <> "" Then
                        ' A TTL description is drawn in a box twice the column width so it can run
                        ' into the DVTinh cell; the dividers after TenVT and DVTinh are left out
                        ' for TTL rows so that overflowing text is not crossed by a line.
                        If RowType = "TTL" Then
                            gr.DrawString(celText, curFont, Brushes.Black, New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_TenVT) * 2, cH - 1), mStringFormats.StrFormatTopLeft)
                        Else
                            gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopLeft)
                        End If
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_TenVT), cH)
                    If RowType <> "TTL" Then _
                        gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_DVTinh) > 0 Then
                    celText = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("DVTinh"), "")).Value, "")
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_DVTinh), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopCenter)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_DVTinh), cH)
                    If RowType <> "TTL" Then _
                        gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_KLTC) > 0 Then
                    ' Quantity columns (KLTC, DinhMuc, HeSo, HaoPhi) show the Range value as a
                    ' number with 4 digits, right-aligned; text that does not convert falls back
                    ' to 0.
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("KLTC"), "")).Value, 0), 4, False, True)

                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_KLTC), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_KLTC), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If

                If Me.ColWidths(Me.gTHTL.ColIndex_DinhMuc) > 0 Then
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("DinhMuc"), "")).Value, 0), 4, False, True)

                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_DinhMuc), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_DinhMuc), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_HeSo) > 0 Then
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("HeSo"), "")).Value, 0), 4, False, True)

                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_HeSo), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_HeSo), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_HaoPhi) > 0 Then
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("HaoPhi"), "")).Value, 0), 4, False, True)

                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_HaoPhi), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_HaoPhi), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_GiaGoc) > 0 Then
                    ' Price and amount columns from GiaGoc on are formatted with 0 digits.
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("GiaGoc"), "")).Value, 0), 0, False, True)
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_GiaGoc), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_GiaGoc), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_TTGiaGoc) > 0 Then
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("TTGiaGoc"), "")).Value, 0), 0, False, True)
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_TTGiaGoc), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_TTGiaGoc), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_GiaHT) > 0 Then
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("GiaHT"), "")).Value, 0), 0, False, True)
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_GiaHT), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_GiaHT), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_TTGiaHT) > 0 Then
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("TTGiaHT"), "")).Value, 0), 0, False, True)
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_TTGiaHT), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_TTGiaHT), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_CLGiaHT) > 0 Then
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("CLGiaHT"), "")).Value, 0), 0, False, True)
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_CLGiaHT), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_CLGiaHT), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If
                If Me.ColWidths(Me.gTHTL.ColIndex_TTCLGiaHT) > 0 Then
                    celText = Converts.FormatDouble(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item("TTCLGiaHT"), "")).Value, 0), 0, False, True)
                    XX = XX + CellRect.Width
                    CellRect = New Rectangle(XX, T + 1, Me.ColWidths(Me.gTHTL.ColIndex_TTCLGiaHT), cH - 1)
                    If celText <> "" Then
                        gr.DrawString(celText, curFont, Brushes.Black, CellRect, mStringFormats.StrFormatTopRight)
                    End If
                    CellRect = New Rectangle(XX, T, Me.ColWidths(Me.gTHTL.ColIndex_TTCLGiaHT), cH)
                    gr.DrawLine(Pens.Black, CellRect.Right, CellRect.Top, CellRect.Right, CellRect.Bottom)
                End If

                ' T moves down by this row's height, and XX is moved past the last visible cell so
                ' the separator ends at the table's right edge.
                T = T + cH
                XX = XX + CellRect.Width

                ' The page's last row gets the solid GridPen; other rows get GridDotPen, whose
                ' style depends on whether PreView or Print set it last.
                If IsLastRow Then
                    gr.DrawLine(GridPen, mEtaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor, T, XX, T)
                Else
                    gr.DrawLine(Me.GridDotPen, mEtaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor, T, XX, T)
                End If

            End If
        End With

    End Sub

    ''' <summary>
    ''' Draws the first SUM row as shaded, boxed cells in blue bold, right-aligned, but only when at
    ''' least one of the TTGiaGoc, TTGiaHT or TTCLGiaHT columns is printed. Errors are ignored
    ''' without a report.
    ''' </summary>
    Private Function Draw_SUM(ByRef gr As Graphics, ByRef T As Integer) As Boolean
        Try
            If Me.ColWidths(Me.gTHTL.ColIndex_TTGiaGoc) > 0 Or _
               Me.ColWidths(Me.gTHTL.ColIndex_TTGiaHT) > 0 Or Me.ColWidths(Me.gTHTL.ColIndex_TTCLGiaHT) > 0 Then

                ' DataTable.Select returns an empty array when nothing matches, so the Length test
                ' is enough.
                Dim DRs() As DataRow = Me.Data.Select("(Nhom='SUM')")
                If DRs.Length > 0 Then
                    With DRs(0)
                        Dim cH As Integer = CInt(.Item("Height"))
                        If cH > 0 Then
                            Dim cX As Integer = mEtaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor
                            Dim Cell As Rectangle
                            Dim celText As String
                            For II As Integer = 0 To Me.ColWidths.Length - 1
                                If Me.ColWidths(II) > 0 Then
                                    Cell = New Rectangle(cX, T, Me.ColWidths(II), cH)
                                    gr.FillRectangle(Brush_ColTitleBG, Cell)
                                    gr.DrawRectangle(Pens.Black, Cell)
                                    celText = Converts.ToStr(.Item(II), "")
                                    If celText <> "" Then
                                        celText = Converts.ToStr(New Range(1, 1, celText).Value, "")
                                        If celText <> "" Then
                                            ' Columns at or after the GiaGoc index get 0 digits
                                            ' and HaoPhi gets 4; any other column shows the Range
                                            ' value as it is. This relies on the price columns
                                            ' having the highest indices.
                                            If II >= Me.gTHTL.ColIndex_GiaGoc Then
                                                celText = Converts.FormatDouble(Converts.ToDbl(celText, 0), 0, False, True)
                                            ElseIf II = Me.gTHTL.ColIndex_HaoPhi Then
                                                celText = Converts.FormatDouble(Converts.ToDbl(celText, 0), 4, False, True)
                                            End If
                                            If celText <> "" Then gr.DrawString(celText, mFonts.BaseFonts_BaseBold, Brushes.Blue, Cell, mStringFormats.StrFormatMiddleRight)
                                        End If
                                    End If
                                    cX = cX + Me.ColWidths(II)
                                End If
                            Next
                            T = T + cH
                        End If
                    End With
                End If
            End If

        Catch ex As Exception

        End Try
    End Function

    Private Sub PrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint

    End Sub

    Private Sub PrintDoc_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings

    End Sub

    ''' <summary>
    ''' Draws the current print page and asks for another while the next index is still within the
    ''' range. Example: pages 2 to 3: after page 2 the index is 3, so HasMorePages is True; after
    ''' page 3 it is 4, so printing stops.
    ''' </summary>
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        Try
            Me.Draw(e.Graphics, PrintingPageIndex)
            PrintingPageIndex += 1
            e.HasMorePages = PrintingPageIndex <= PrintingToPage
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cGTB.PrintDoc_PrintPage", "", Nothing)
        End Try
    End Sub

    Private Sub PrintDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint


    End Sub

#End Region

    ''' <summary>
    ''' Passing -1 previews the current PageIndex.
    ''' </summary>
    Public Overrides Function PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
        Return _PreView(iPageIndex)
    End Function
    ''' <summary>
    ''' Renders one page into a new page-sized bitmap with the screen-style dotted separator pen;
    ''' the caller owns the returned bitmap, and Nothing is returned on error.
    ''' </summary>
    Private Function _PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
        Try
            If iPageIndex = -1 Then iPageIndex = Me.PageIndex

            Dim PrnPreView As New Bitmap(mEtaPrint.PrintSettings.PageWidth, mEtaPrint.PrintSettings.PageHeight)
            Dim gr As Graphics = Graphics.FromImage(PrnPreView)

            Me.GridDotPen.DashStyle = DashStyle.Dot
            Me.GridDotPen.Width = 1

            Me.Draw(gr, iPageIndex)
            gr.Dispose()

            Return PrnPreView

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "prTienLuong.PreView", "", Nothing)
            Return Nothing
        End Try
    End Function

    Public Overrides Function Print() As Boolean
        Return _Print()
    End Function
    ''' <summary>
    ''' Converts the dialog's print range into zero-based pages, clamps it to the page count,
    ''' switches the separator pen to a thin solid line and starts the PrintDocument, whose
    ''' PrintPage handler then draws each page.
    ''' </summary>
    Private Function _Print() As Boolean
        Try
            Dim FromPage As Integer = 0
            Dim ToPage As Integer = 0

            Me.PrintDoc.PrinterSettings = mEtaPrint.PrintSettings.ToPrinterSettings

            Select Case Me.PrintDoc.PrinterSettings.PrintRange
                Case Printing.PrintRange.AllPages
                    FromPage = 0
                    ToPage = Me.PageCount - 1

                Case Printing.PrintRange.CurrentPage, Printing.PrintRange.Selection
                    FromPage = Me.PageIndex
                    ToPage = Me.PageIndex

                Case Printing.PrintRange.SomePages
                    ' The printer settings count pages from 1, so both ends are shifted down by
                    ' one.
                    FromPage = Me.PrintDoc.PrinterSettings.FromPage - 1
                    ToPage = Me.PrintDoc.PrinterSettings.ToPage - 1
            End Select

            Me.GridDotPen.DashStyle = DashStyle.Solid
            Me.GridDotPen.Width = 0.25

            ' A negative start, such as a FromPage of 0 in the settings, falls back to printing
            ' only the current page.
            If FromPage < 0 Then
                Me.PrintingPageIndex = Me.PageIndex
                Me.PrintingToPage = Me.PageIndex
            Else
                ' The end is kept between the start and the last page. Example: SomePages 3 to 10
                ' on a 5-page report gives pages 2 to 4.
                If ToPage < FromPage Then ToPage = FromPage
                If ToPage > Me.PageCount - 1 Then ToPage = Me.PageCount - 1
                Me.PrintingPageIndex = FromPage
                Me.PrintingToPage = ToPage
            End If

            Me.PrintDoc.Print()
            Return True

        Catch ex As Exception
            ' Any failure is reported and False is returned.
            BrameNix.mEEr.Report(ex, "prNhanCong_THNC.Print", "", Nothing)
            Return False
        End Try
    End Function


End Class
End Namespace
