' Turns the rows of a sheet's DataTable into printed or previewed pages. Rows are grouped by their
' Nhom value: 'TH' title rows, a small 'LU' block of labelled values, exactly two 'CH'
' column-header rows, and all other rows as data. PagesBreak must run before any page is drawn. It
' sets the column widths through AutoColWidths, measures every data row on an offscreen bitmap,
' and fills RowHeights plus BreakIndexs, which holds the first RowIndex of each page. Draw then
' uses those arrays to paint one page, and PreView and the PrintDoc event handlers both call Draw.
' GridDotPen is shared state: PreView and Print restyle it before drawing.
Imports System.Drawing
Imports System.Drawing.Printing
Imports MiraLio
Imports BrameNix
Imports RenreDex.CuocOto

Namespace Zendaria.EtaPrint
    ''' <summary>
    ''' Print layout for a cCuocOto_KhanhHoa sheet. It relies on the inherited Data, ColWidths,
    ''' DefaultRowHeight, ScaleFactor, PageIndex and header/footer bands. All drawing coordinates
    ''' are in units divided by ScaleFactor, because _Draw scales the Graphics by ScaleFactor.
    ''' </summary>
    Public Class prVatLieu_cCuocOto_KhanhHoa
        Inherits cPrintBase
#Region "Constructor - Member"
        ''' <summary>
        ''' The source sheet. Its ColIndex_* properties give the positions used both to index
        ''' ColWidths and to read header cells by column number.
        ''' </summary>
        Private sheet As cCuocOto_KhanhHoa
        ''' <summary>
        ''' Read from sheet.Infos. When False, Draw_LU hides the 'LU' row whose RowIndex is 3. When
        ''' Infos is missing, the flag stays False.
        ''' </summary>
        Private CoTinhChiPhiBocDo As Boolean = False
        Public Sub New(ByVal isheet As MiraLio.Interfaces.iSoltaVex)
            MakeNew(isheet)
        End Sub
        ''' <summary>
        ''' Assigning isheet to the typed field is an implicit conversion, so an object of another
        ''' class throws InvalidCastException here.
        ''' </summary>
        Private Sub MakeNew(ByVal isheet As MiraLio.Interfaces.iSoltaVex)
            sheet = isheet
            If sheet Is Nothing Then
                ' With no sheet, Data and ColWidths are cleared and the method returns before the
                ' bands below are hidden.
                Me.Data = Nothing : Me.ColWidths = Nothing : Exit Sub
            Else
                Me.Data = sheet.Data
                Me.ColWidths = sheet.ColWidths
                ' Reset before reading, so a reused instance never keeps a True from an earlier
                ' sheet.
                CoTinhChiPhiBocDo = False
                If Not sheet.Infos Is Nothing Then
                    CoTinhChiPhiBocDo = ToBool(sheet.Infos("CoTinhChiPhiBocDo", False, False), False)
                End If
            End If
            ' All bands start hidden. _Draw recomputes ReportHeader and ReportFooter visibility
            ' for each page, and GroupHeader is never shown again.
            ReportHeader.Visible = False
            GroupHeader.Visible = False
            ReportFooter.Visible = False
        End Sub
#End Region
#Region "Lấy hết các thuộc tính về phục vụ in ấn"
        ''' <summary>
        ''' Holds, for each page, the RowIndex of its first data row, in page order. Its length is
        ''' the page count. _PagesBreak rebuilds it, and _Draw and the print code index it.
        ''' </summary>
        Private BreakIndexs() As Integer
        ''' <summary>
        ''' Per-column minimum widths. AutoColWidths receives this array but replaces it with one of
        ''' its own two tables before using it, so editing these values alone does not change the
        ''' printed widths.
        ''' </summary>
        Friend MinColWidths() As Integer = {0, 33, 40, 70, 37, 48, 40, 45, 50, 58, 45, 43, 40, 40, 47, 43, 47, 72, 57, 50, 62, 75, 0, 0, 0, 0, 0}
        ''' <summary>
        ''' Row heights indexed by RowIndex, sized 0..LastRowIndex in _PagesBreak. Rows that are
        ''' never measured, such as 'TH', 'LU' and 'CH' rows, stay 0. DrawDataRow takes each row's
        ''' height from here.
        ''' </summary>
        Private RowHeights() As Integer


        ''' <summary>
        ''' Draws the line under each data row. _PreView makes it dotted with width 1, and _Print
        ''' makes it solid with width 0.25.
        ''' </summary>
        Private GridDotPen As New Pen(Color.Black)
        ''' <summary>
        ''' Right edge of the last data row drawn. DrawData uses it to end the closing line under
        ''' the page's rows.
        ''' </summary>
        Private MaxRightDrawed As Integer

        Public Overrides Function PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
            Return _PagesBreak(ReAutoCelWidth)
        End Function
        ''' <summary>
        ''' Simulates page layout on a throwaway bitmap, tracking the same y positions that _Draw
        ''' will use. Returns the number of pages, or 0 when there are no data rows or an exception
        ''' occurs.
        ''' </summary>
        Private Function _PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
            Try
                Dim IsBreak As Boolean, PageNo As Integer, DR() As DataRow, ContentArea As Rectangle, Tmp As Rectangle, T As Integer, i As Integer, Str As String
                Dim DefaultRowHeight As Integer, RowIndex As Integer, MyRowHeight As Integer
                BreakIndexs = Nothing
                Tmp = mEtaPrint.PrintSettings.PrintArea
                ' A page-sized bitmap supplies a Graphics for measuring text. The headers drawn
                ' onto it during measuring are discarded.
                Dim Bmp As New Bitmap(mEtaPrint.PrintSettings.PageWidth, mEtaPrint.PrintSettings.PageHeight)
                Dim grr As Graphics = Graphics.FromImage(Bmp)
                RowIndex = 0
                PageNo = 0 : IsBreak = True
                ' T is the running y position in unscaled units. For example, a print-area top of
                ' 100 with ScaleFactor 2 gives T = 50.
                T = mEtaPrint.PrintSettings.PrintArea.Top / ScaleFactor
                ' Column widths must be final before the title, header and rows are measured, because
                ' their heights (TenVT's among them) depend on the widths, as _Draw draws them.
                If ReAutoCelWidth Then Me.ColWidths = AutoColWidths(Me.Data, sheet.ColWidths, MinColWidths)
                ' PageNo is still 0 at this point, so the title and 'LU' block always reduce the
                ' first page's space. _Draw likewise draws them on page 0 only.
                If PageNo = 0 Then
                    Draw_TieuDeBang(grr, T)
                    Draw_LU(grr, T)
                End If
                ' The column headers are measured for the first page here. Later pages measure
                ' them again when a break starts a new page.
                Draw_TieuDeCot(grr, T) 've tieu de cot
                ReportFooter.Visible = False
                ContentArea.Location = New Point(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor, T)
                ' The usable bottom edge is the print-area bottom minus ReportFooterHeight, so
                ' rows are never placed over the footer band.
                ContentArea.Size = New Size(mEtaPrint.PrintSettings.PrintArea.Width / ScaleFactor, mEtaPrint.PrintSettings.PrintArea.Bottom / ScaleFactor - ReportFooterHeight - ContentArea.Top)
                ' One slot per RowIndex from 0 to LastRowIndex.
                ReDim RowHeights(LastRowIndex)
                'fill header
                DR = Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
                ' With no data rows, BreakIndexs stays Nothing and 0 pages are reported.
                If DR Is Nothing OrElse DR.Length = 0 Then Return 0
                For stt As Integer = 0 To DR.Length - 1
                    With DR(stt)
                        ' RowIndex, not the loop position, identifies the row in RowHeights and
                        ' BreakIndexs.
                        RowIndex = ToInt(.Item("RowIndex")) 'dong dang xet
                        'lay chieu cao dong
                        DefaultRowHeight = ToInt(.Item("Height"))
                        If DefaultRowHeight >= 0 Then
                            ' An STT value that is not a plain number is run through
                            ' WelroVan.Range to get its value. The value "0" is then treated as
                            ' empty, so sothutu becomes 0.
                            Str = ToStr(.Item("STT")) : If Str <> "" And Not IsNumber(Str) Then Str = New MiraLio.WelroVan.Range(1, 1, Str).Value
                            If Str = "0" Then Str = ""
                            Dim sothutu As Integer = ToInt(Str)

                            ' IsBreak is True for the first row, and again after a look-ahead
                            ' decided that the next row would not fit. The current row then opens
                            ' a page and is marked "Break" in MoreInfo.
                            If IsBreak Then
                                .Item("MoreInfo") = "Break"
                                ' PageNo rises by one each time IsBreak is set, so this ReDim
                                ' Preserve adds exactly one slot per new page.
                                ReDim Preserve BreakIndexs(PageNo)
                                BreakIndexs(PageNo) = RowIndex 'bat dau trang
                                IsBreak = False  'da Add BreakIndex
                                ' On pages after the first, only the column headers are repeated,
                                ' so T restarts at the print-area top and advances past the
                                ' headers alone. This matches what _Draw does for page numbers
                                ' above 0.
                                If stt > 0 Then
                                    ContentArea.Location = New Point(ContentArea.Left, mEtaPrint.PrintSettings.PrintArea.Top / ScaleFactor + GroupHeaderHeight)
                                    ContentArea.Size = New Size(ContentArea.Width, mEtaPrint.PrintSettings.PrintArea.Bottom / ScaleFactor - ReportFooterHeight - ContentArea.Top)
                                    T = mEtaPrint.PrintSettings.PrintArea.Top / ScaleFactor 'bat dau vung in an
                                    Draw_TieuDeCot(grr, T) 've tieu de cot
                                End If
                            Else
                                .Item("MoreInfo") = ""
                            End If
                            ' Only rows with a positive STT take their height from the TenVT text.
                            ' Other rows keep the value from their Height column.
                            Str = "" : If sothutu > 0 Then Str = ToStr(.Item("TenVT"))
                            If Str <> "" Then
                                ' Only the text before the first sp_iCell separator is measured.
                                ' It is measured at the TenVT column width minus 3, with a cap of
                                ' 300 on the height.
                                Str = Split(Str, ConstDefinition.sp_iCell)(0)
                                If Str <> "" Then DefaultRowHeight = grr.MeasureString(Str, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_TenVT) - 3, 300)).Height
                            End If
                            ' Heights are floored at the class default. For example, a measured 14
                            ' with a default of 18 gives 18.
                            If DefaultRowHeight < Me.DefaultRowHeight Then DefaultRowHeight = Me.DefaultRowHeight
                            RowHeights(RowIndex) = DefaultRowHeight 'tra ve chieu cao dong T(-1)
                            ' T now points to the bottom of this row.
                            T += DefaultRowHeight
                            ' Looks ahead by computing the next row's height the same way. For
                            ' example, with T = 700, a next height of 40 and a bottom of 730, 740
                            ' >= 730 forces a break. Because the test is >=, a row that would end
                            ' exactly on the bottom edge also moves to the next page.
                            If stt < DR.Length - 1 Then
                                DefaultRowHeight = DR(stt + 1)("Height")
                                If DefaultRowHeight >= 0 Then
                                    Str = ToStr(DR(stt + 1)("STT")) : If Str <> "" And Not IsNumber(Str) Then Str = New MiraLio.WelroVan.Range(1, 1, Str).Value
                                    If Str = "0" Then Str = ""
                                    sothutu = ToInt(Str)
                                    Str = "" : If sothutu > 0 Then Str = ToStr(DR(stt + 1)("TenVT"))
                                    If Str <> "" Then
                                        Str = Split(Str, ConstDefinition.sp_iCell)(0)
                                        If Str <> "" Then DefaultRowHeight = grr.MeasureString(Str, mFonts.BaseFonts_Base, New SizeF(ColWidths(sheet.ColIndex_TenVT) - 3, 300)).Height
                                    End If
                                    If DefaultRowHeight < Me.DefaultRowHeight Then DefaultRowHeight = Me.DefaultRowHeight
                                    If T + DefaultRowHeight >= ContentArea.Bottom Then PageNo += 1 : IsBreak = True
                                Else
                                    If T + Me.DefaultRowHeight >= ContentArea.Bottom Then PageIndex += 1 : IsBreak = True
                                End If
                            Else
                                ' For the last row, the check uses the default height. A break set
                                ' here adds no entry, because no row follows to open the page.
                                If T + Me.DefaultRowHeight >= ContentArea.Bottom Then PageNo += 1 : IsBreak = True
                            End If
                        Else
                            If T + Me.DefaultRowHeight >= ContentArea.Bottom Then PageNo += 1 : IsBreak = True
                        End If
                    End With
                Next stt

                grr.Dispose() : grr = Nothing
                Bmp.Dispose()
                ' Keeps the current page index inside the new page count after a layout that
                ' produced fewer pages.
                If PageIndex > BreakIndexs.Length - 1 Then PageIndex = BreakIndexs.Length - 1
                Return BreakIndexs.Length
            Catch ex As Exception
                ' Errors are reported and give a page count of 0.
                BrameNix.mEEr.Report(ex, "prTienLuong.PagesBreak") : Return 0
            End Try
        End Function

        Public Function RePagesBreak() As Boolean
            Try
                If Me.PageCount = 1 Then Return False
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "prTienLuong.RePagesBreak") : Return False
            End Try
        End Function

        ''' <summary>
        ''' Columns up to ColIndex_TongCuLy count as "String" and all later columns as "Formula".
        ''' Round_Digits is always set to 0. The result is only passed to ColumnAutoWith.
        ''' </summary>
        Private Function GetColumnType(ByVal ColumnIndex As Integer, ByRef Round_Digits As Byte) As String
            Dim Rt As String = ""
            With sheet
                Round_Digits = 0
                If ColumnIndex <= .ColIndex_TongCuLy Then
                    Rt = "String"
                Else
                    Rt = "Formula" 'cac cot khac, dien Formula
                End If
            End With
            Return Rt
        End Function
#End Region
#Region "Minh họa chi tiết về AutoColWidths"
        ''' <summary>
        ''' Computes print widths in two steps. First, each column that is visible in the grid
        ''' (width &gt; 1) gets its auto width, floored at its minimum. Then the difference from the
        ''' print-area width is added or taken away, mostly at the TenVT column.
        ''' </summary>
        Friend Function AutoColWidths(ByVal Data As DataTable, ByVal GridColWidths() As Integer, ByVal MinColWidths() As Integer) As Integer()
            Try
                ' The current ColWidths, not GridColWidths, choose which minimum table applies.
                ' Both tables have 31 entries, so the grid may have at most 31 columns.
                If ColWidths(sheet.ColIndex_ThanhTienBocDo) > 1 Then
                    MinColWidths = {0, 35, 50, 80, 37, 48, 41, 41, 50, 58, 45, 48, 38, 40, 50, 50, 50, 48, 58, 50, 0, 0, 0, 45, 55, 0, 0, 0, 0, 0, 0}
                Else
                    MinColWidths = {0, 35, 70, 100, 37, 48, 43, 45, 50, 100, 45, 48, 40, 40, 50, 50, 50, 0, 0, 0, 0, 0, 0, 60, 80, 0, 0, 0, 0, 0, 0}
                End If
                Dim PrintAreaWidth As Integer = mEtaPrint.PrintSettings.PrintArea.Width / ScaleFactor 'width that khong phu thuoc zoom
                Dim PrintAreaHeight As Integer = mEtaPrint.PrintSettings.PrintArea.Height / ScaleFactor 'height that khong phu thuoc zoom
                ' Columns hidden in the grid stay 0 here. The drawing code skips any column whose
                ' width is not above 1.
                Dim MyColWidths(GridColWidths.Length - 1) As Integer
                Dim Round_Digits As Byte = 0, TotalWidth As Integer = 0
                Dim ColType As String
                Dim ColidxTenVT As Integer = sheet.ColIndex_TenVT
                For j As Integer = 0 To MyColWidths.Length - 1 'cot A->...
                    If GridColWidths(j) > 1 Then
                        ColType = GetColumnType(j, Round_Digits)
                        MyColWidths(j) = ColumnAutoWith(j, ColType, MinColWidths(j), Round_Digits, , , 6)
                        If MyColWidths(j) < MinColWidths(j) Then MyColWidths(j) = MinColWidths(j)
                        TotalWidth += MyColWidths(j)
                    End If
                Next j
                ' ConLaiDe is the spare width: positive when the columns are narrower than the
                ' print area, negative when wider.
                Dim ConLaiDe As Integer = PrintAreaWidth - TotalWidth
                Dim DeltaCot As Integer
                If ConLaiDe > 0 Then
                    ' One eighth of the spare width is spread across all columns in proportion to
                    ' their widths, and the other seven eighths go to TenVT. For example, with a
                    ' print width of 1000 and a total of 800, the spare is 200. A 40-wide column
                    ' gains 40*200/800/8 = 1.25, which rounds to 41, and TenVT also gains 175.
                    DeltaCot = 8
                    For j As Integer = 0 To MyColWidths.Length - 1 'cot A->...
                        ' Hidden columns stay 0 here because their own width is the multiplier. If
                        ' every column is hidden, TotalWidth is 0 and the division fails. The
                        ' exception is then caught and the grid widths are returned.
                        MyColWidths(j) += MyColWidths(j) * ConLaiDe / TotalWidth / DeltaCot
                    Next j
                    MyColWidths(ColidxTenVT) += (DeltaCot - 1) * ConLaiDe / DeltaCot
                Else
                    ' When the columns are too wide, TenVT alone absorbs the shortfall. It is
                    ' floored at its minimum, so the table can still be wider than the print area.
                    MyColWidths(ColidxTenVT) += ConLaiDe
                    If MyColWidths(ColidxTenVT) < MinColWidths(ColidxTenVT) Then MyColWidths(ColidxTenVT) = MinColWidths(ColidxTenVT)
                End If
                Return MyColWidths
            Catch ex As Exception
                ' On any error, the grid's own widths are used unchanged.
                BrameNix.mEEr.Report(ex, "prTienLuong.AutoColWidths") : Return GridColWidths
            End Try
        End Function
#End Region
#Region "In tiêu đề cột ứng với từng loại bảng in"
        ''' <summary>
        ''' Draws the 'TH' rows across the full table width and advances T by each row's height.
        ''' _PagesBreak calls it too, so it has to move T exactly as it does when printing.
        ''' </summary>
        Private Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
            Dim Height As Integer, r1 As MiraLio.WelroVan.Range, Str As String
            Dim RowIndex As Integer, GridWidth As Integer
            Dim Bound As Rectangle, X1 As Integer
            Dim DR() As DataRow = Data.Select("(Nhom='TH')", "RowIndex")
            ' GridWidth is the sum of all current column widths, which is the full width of the
            ' table.
            For i = 0 To ColWidths.Length - 1 : GridWidth += ColWidths(i) : Next
            X1 = mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor
            For stt As Integer = 0 To DR.Length - 1
                With DR(stt)
                    RowIndex = ToInt(.Item("RowIndex"))
                    Height = ToInt(.Item("Height"))
                    If Height < 0 Then GoTo NextRow

                    Str = ToStr(.Item("STT"))
                    ' The STT cell text is parsed by a Range, which also supplies the font and
                    ' string format used to draw it.
                    r1 = New MiraLio.WelroVan.Range(-1, -1, 0, 0) : r1.FromStr(1, 1, Str) : Str = r1.Value
                    If Str <> "" Then
                        ' The height comes from the wrapped text, with floors of 26, 20 and 24 for
                        ' RowIndex 0, 1 and 2. When the text is empty, the row's Height column
                        ' value is used as spacing instead.
                        Height = gr.MeasureString(Str, r1.Font, New SizeF(GridWidth - 3, 100), r1.StringFormat).Height 'thu mo dong
                        If RowIndex = 0 Then
                            If Height < 26 Then Height = 26
                        ElseIf RowIndex = 1 Then
                            If Height < 20 Then Height = 20
                        ElseIf RowIndex = 2 Then
                            If Height < 24 Then Height = 24
                        End If
                        Bound = New Rectangle(X1 + 3, T + 1, GridWidth - 3, Height - 2)
                        gr.DrawString(Str, r1.Font, New SolidBrush(Color.Black), Bound, r1.StringFormat)
                    End If
                    Bound = New Rectangle(X1, T, GridWidth, Height)
                End With
                ' Rows with a height of 0 or less do not move T.
                If Height > 0 Then T += Height
NextRow:    Next stt
        End Sub
        ''' <summary>
        ''' Draws the 'LU' rows as a narrow block. The value sits in the TongCuoc column, and its
        ''' label is right-aligned just to the left of that column.
        ''' </summary>
        Private Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
            Dim Height As Integer, Str As String, RowIndex As Integer, GridWidth As Integer
            Dim Bound As Rectangle, X1 As Integer, Width As Integer
            Dim DR() As DataRow = Data.Select("(Nhom='LU')", "RowIndex")
            X1 = mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor
            ' X1 becomes the left edge of the TongCuoc column: the print-area left plus the widths
            ' of every column before it.
            For i = 0 To sheet.ColIndex_TongCuoc - 1 : X1 += ColWidths(i) : Next
            For stt As Integer = 0 To DR.Length - 1
                With DR(stt)
                    RowIndex = ToInt(.Item("RowIndex"))
                    Height = ToInt(.Item("Height"))
                    ' RowIndex 3 is hidden unless CoTinhChiPhiBocDo is set, and then takes no
                    ' vertical space.
                    If RowIndex = 3 AndAlso Not Me.CoTinhChiPhiBocDo Then Height = -1
                    If Height < 0 Then GoTo NextRow
                    ' Every shown row uses the class default height, whatever its Height column
                    ' says.
                    Height = DefaultRowHeight
                    Str = ToStr(.Item("ChiPhiKhac"))
                    If Str <> "" Then
                        ' The label's width is measured and padded by 8. It is drawn so that it
                        ' ends at X1, which means it runs left over the preceding columns.
                        Width = gr.MeasureString(Str, mFonts.BaseFonts_11, New SizeF(500, 30)).Width + 8
                        Bound = New Rectangle(X1 - Width + 3, T + 1, Width - 3, Height - 2)
                        gr.DrawString(Str, mFonts.BaseFonts_11, Brushes.Black, Bound, mStringFormats.StrFormatMiddleRight)
                        Bound = New Rectangle(X1, T, Width, Height)
                    End If

                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_TongCuoc), Height - 1)
                    Str = ToStr(.Item("TongCuoc"))
                    ' The formatting depends on RowIndex. Row 3 is a whole number. Row 4 is a
                    ' percentage, where a value without "%" is multiplied by 100, so 0.5 becomes
                    ' "50%". Row 5 is a plain number with "." replaced by DerChar. Any other
                    ' RowIndex shows only its label.
                    Select Case RowIndex
                        Case 3 'chi phi boc do
                            gr.DrawRectangle(Pens.Black, New Rectangle(X1, T, ColWidths(sheet.ColIndex_TongCuoc), Height - 3))
                            Str = FormatDouble(ToDbl(Str), 0, , True)
                            ' The jump still advances T, because the NextRow label sits on the
                            ' line that moves T.
                            If Str = "" Then GoTo NextRow
                            gr.DrawString(Str, mFonts.BaseFonts_11, Brushes.Black, Bound, mStringFormats.StrFormatMiddleRight)
                        Case 4 'phan tram
                            gr.DrawRectangle(Pens.Black, New Rectangle(X1, T, ColWidths(sheet.ColIndex_TongCuoc), Height - 3))
                            If Not Str.EndsWith("%") Then Str = CStr(100 * ToDbl(Str)) & "%"
                            If Str = "" Then GoTo NextRow
                            gr.DrawString(Str, mFonts.BaseFonts_11, Brushes.Black, Bound, mStringFormats.StrFormatMiddleRight)
                        Case 5 'khoang cach
                            gr.DrawRectangle(Pens.Black, New Rectangle(X1, T, ColWidths(sheet.ColIndex_TongCuoc), Height - 3))
                            Str = CStr(ToDbl(Str))
                            Str = Str.Replace(".", DerChar)
                            If Str <> "" Then gr.DrawString(Str, mFonts.BaseFonts_11, Brushes.Black, Bound, mStringFormats.StrFormatMiddleRight)
                    End Select
                End With
NextRow:        If Height > 0 Then T += Height
            Next stt
        End Sub

        ''' <summary>
        ''' Draws the two 'CH' header rows, and only when exactly two exist; otherwise T is
        ''' unchanged. A first-row cell may have the form "text&lt;sp_iCell&gt;span". Such a cell
        ''' covers span columns and takes only the first-row height, while a cell without a
        ''' separator covers both rows. "Hide" marks a cell that is covered by another.
        ''' </summary>
        Private Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
            Dim Width As Integer, Height As Integer, Str As String, RowIndex As Integer, Bound As Rectangle, X1 As Integer
            Dim Arr() As String, HeightTD As Single
            Dim DR() As DataRow = Data.Select("(Nhom='CH')", "RowIndex")
            If DR Is Nothing OrElse DR.Length = 0 Then Exit Sub
            Dim HasStringOverCol As Boolean 'Xet xem cot nao co du lieu, ko phai rong thi sau do ve Line
            Dim TotalHeight As Integer = 0
            If DR.Length = 2 Then 'Co 2 dong tieu de: Gia VL, Chenh lech, ...
                Dim Height0 As Integer, Height1 As Integer
                ' Height0 is the greater of the default height and the bold text height of each
                ' first-row cell that has a span part, measured at the spanned width. Cells that
                ' cover both rows are not measured.
                Height0 = DefaultRowHeight : For j As Integer = sheet.ColIndex_State To sheet.ColIndex_TongCuoc
                    Str = CStr(DR(0)(j))
                    If Str <> "" AndAlso Str <> "Hide" Then
                        Arr = Split(Str, ConstDefinition.sp_iCell)
                        If Arr.Length > 1 Then
                            Width = ColWidths(j)
                            If ToInt(Arr(1)) > 1 Then
                                For jj As Integer = 1 To ToInt(Arr(1)) - 1
                                    ' Adds the widths of the columns the cell covers, so j plus
                                    ' span minus 1 must be a valid column index.
                                    Width += ColWidths(j + jj) '+1 de neu = 1 thi dau trong ma cac cot khac bang 1 la bang 0
                                Next
                            End If

                            Str = Arr(0)
                            ' Cells 8 units wide or less are not measured.
                            If Width > 8 Then
                                HeightTD = gr.MeasureString(Str, mFonts.BaseFonts_11Bold, New SizeF(CSng(Width), 500)).Height
                                Height0 = Math.Max(CSng(Height0), HeightTD) 'neu iContenWidth = 2 thi phai tinh chieu cao den do cua noi dung
                            End If
                        End If
                    End If
                Next j
                ' Height1 is measured the same way for the second row, but here every non-empty
                ' cell counts, spanned or not.
                Height1 = DefaultRowHeight : For j As Integer = sheet.ColIndex_State To sheet.ColIndex_TongCuoc
                    Str = CStr(DR(1)(j))
                    If Str <> "" AndAlso Str <> "Hide" Then
                        Arr = Split(Str, ConstDefinition.sp_iCell)
                        Str = Arr(0)
                        If Str <> "" Then
                            Width = ColWidths(j)
                            If Arr.Length > 1 AndAlso ToInt(Arr(1)) > 1 Then
                                For jj As Integer = 1 To ToInt(Arr(1)) - 1
                                    Width += ColWidths(j + jj) '+1 de neu = 1 thi dau trong
                                Next
                            End If
                            If Width > 8 Then HeightTD = gr.MeasureString(Str, mFonts.BaseFonts_11Bold, New SizeF(CSng(Width), 500)).Height : Height1 = Math.Max(CSng(Height1), HeightTD)
                        End If
                    End If
                Next j

                X1 = mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor
                gr.DrawLine(Pens.Black, X1, T, X1, T + Height0 + Height1)

                RowIndex = DR(0)("RowIndex")
                ' First pass: each drawn cell is filled, its text is centered, and its right
                ' border is drawn. X1 then advances by the cell's full (possibly spanned) width.
                ' Covered "Hide" cells are skipped, so their width is not added twice.
                For j As Integer = sheet.ColIndex_State To sheet.ColIndex_TongCuoc
                    Str = CStr(DR(0)(j)) : Width = ColWidths(j)
                    If Str <> "" And Str <> "Hide" Then
                        Arr = Split(Str, ConstDefinition.sp_iCell)
                        Str = Arr(0)
                        If Arr.Length = 1 Then
                            Height = Height0 + Height1
                        Else
                            Height = Height0
                            If ToInt(Arr(1)) > 1 Then
                                For jj As Integer = 1 To ToInt(Arr(1)) - 1 : Width += ColWidths(j + jj) : Next 'ngoai tru j=0 thi cac cot con lai neu =1 thi trong
                            End If
                        End If
                    End If
                    If Str <> "Hide" AndAlso Width > 1 Then
                        Bound = New Rectangle(X1, T + 1, Width, Height - 1)
                        gr.FillRectangle(AppMain.Brush_ColTitleBG, New Rectangle(X1 + 1, T + 1, Width - 1, Height - 1))
                        gr.DrawString(Str, mFonts.BaseFonts_11Bold, Brushes.Black, Bound, mStringFormats.StrFormatMiddleCenter)
                        Bound = New Rectangle(X1, T, Width, Height)
                        gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong tren
                        X1 += Bound.Width
                    End If
                Next j

                'hang thu 2
                Bound = New Rectangle(X1, T, Width, Height0)
                ' Top border of the header block, from the left edge to the end of the first row.
                gr.DrawLine(Pens.Black, mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor, Bound.Top, X1, Bound.Top) 'line tu PageWidth -> Chay de ve phan cuoi don gia VL, Nhan cong, ...
                ' The second row starts directly below the first row's height.
                T += Height0
                X1 = mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor
                RowIndex = DR(1)("RowIndex")
                Height = Height1
                ' Second pass: every column wider than 1 advances X1, including "Hide" cells, so
                ' the cells line up with the columns. A first-row cell that covers both rows needs
                ' "Hide" beneath it, or the fill here would paint over its lower half.
                For j As Integer = sheet.ColIndex_State To sheet.ColIndex_TongCuoc
                    Str = CStr(DR(1)(j))
                    Width = ColWidths(j)
                    If Width > 1 Then
                        If Str <> "Hide" Then gr.FillRectangle(AppMain.Brush_ColTitleBG, New Rectangle(X1 + 1, T + 1, Width - 1, Height - 1))
                        If Str <> "" And Str <> "Hide" Then
                            Arr = Split(Str, ConstDefinition.sp_iCell)
                            Str = Arr(0)
                            Bound = New Rectangle(X1, T + 1, Width, Height - 1)
                            gr.DrawString(Str, mFonts.BaseFonts_11Bold, Brushes.Black, Bound, mStringFormats.StrFormatMiddleCenter)
                        End If
                        Bound = New Rectangle(X1, T, Width, Height)
                        If Str <> "Hide" Then
                            gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                            gr.DrawLine(Pens.Black, Bound.Left, Bound.Top, Bound.Right, Bound.Top) 'original line
                        End If

                        X1 += Bound.Width
                    End If
                Next j
                Bound = New Rectangle(X1, T, Width, Height)
                ' Bottom border of the header block. T then moves below the second row, where the
                ' data rows start.
                gr.DrawLine(Pens.Black, mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor, Bound.Bottom, X1, Bound.Bottom)
                T += Height1
            End If

        End Sub

        ''' <summary>
        ''' Draws one data row from left to right. Each visible column draws its text 1 unit below
        ''' the row top and then its right border. X1 moves on by the previous column's Bound.Width,
        ''' so these blocks must stay in column order; a hidden column leaves Bound unchanged and so
        ''' adds nothing.
        ''' </summary>
        Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            Dim r1 As New MiraLio.WelroVan.Range(-1, -1, 0, 0), Str As String, STT As String
            Dim RowIndex As Integer, RowHeight As Integer, X1 As Integer, Bound As Rectangle
            'Xu ly to mau trước,xong thi ket vien sau
            Dim TienHS As Double, Width As Integer, myFont As Font = mFonts.BaseFonts_11
            Dim Nhom As String = DR("Nhom")
            With DR
                RowIndex = ToInt(.Item("RowIndex"))
                ' The height computed in _PagesBreak. A negative value draws nothing and leaves T
                ' unchanged.
                RowHeight = RowHeights(RowIndex)
                If RowHeight < 0 Then Exit Sub
                ' Left border of the row.
                X1 = mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor : gr.DrawLine(Pens.Black, X1, T, X1, T + RowHeight)
                ' An empty Bound means that, when the State column is hidden, the first X1 advance
                ' adds 0.
                Bound = New Rectangle(0, 0, 0, 0)
                If ColWidths(sheet.ColIndex_State) > 1 Then
                    Bound = New Rectangle(X1, T, ColWidths(0), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                ' The raw STT text decides whether MSVT, TenVT and DVTinh are printed: rows
                ' without an STT leave those cells blank.
                STT = ToStr(.Item("STT")) 'CHI CO 1 DONG DUY NHAT
                If ColWidths(sheet.ColIndex_STT) > 1 Then
                    Str = STT : r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_STT), RowHeight - 1)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopCenter)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_STT), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_MSVT) > 1 Then
                    Str = ToStr(.Item("MSVT"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_MSVT), RowHeight - 1)
                    If Str <> "" And STT <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopLeft)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_MSVT), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_TenVT) > 1 Then
                    Str = ToStr(.Item("TenVT"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_TenVT), RowHeight - 1)
                    If Str <> "" And STT <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopLeft)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_TenVT), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_DVTinh) > 1 Then
                    Str = ToStr(.Item("DVTinh"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_DVTinh), RowHeight - 1)
                    If Str <> "" And STT <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopCenter)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_DVTinh), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_KLDonVi) > 1 Then
                    Str = ToStr(.Item("KLDonVi"))
                    ' Numeric cells go through ToDbl and CStr, have "." swapped for DerChar, and
                    ' show a blank instead of "0".
                    Str = CStr(ToDbl(Str))
                    Str = Str.Replace(".", DerChar)
                    If Str = "0" Then Str = ""
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_KLDonVi), RowHeight - 1)
                    ' KLDonVi, BacHang and HSBacHang are printed only when the row's Nhom is not
                    ' empty.
                    If Nhom <> "" And Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopCenter)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_KLDonVi), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_BacHang) > 1 Then
                    Str = ToStr(.Item("BacHang"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_BacHang), RowHeight - 1)
                    If Nhom <> "" And Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopLeft)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_BacHang), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_HSBacHang) > 1 Then
                    Str = ToStr(.Item("HSBacHang"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_HSBacHang), RowHeight - 1)
                    Str = CStr(ToDbl(Str))
                    Str = Str.Replace(".", DerChar)
                    If Str = "0" Then Str = ""
                    If Nhom <> "" And Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopCenter)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_HSBacHang), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_NguonMua) > 1 Then
                    r1 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("NguonMua")))
                    Str = ToStr(r1.Value)
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_NguonMua), RowHeight - 1)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopLeft)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_NguonMua), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_PhuongTien) > 1 Then
                    Str = ToStr(.Item("PhuongTien"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_PhuongTien), RowHeight - 1)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopLeft)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_PhuongTien), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_HSPhuongTien) > 1 Then
                    Str = ToStr(.Item("HSPhuongTien"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_HSPhuongTien), RowHeight - 1)
                    Str = CStr(ToDbl(Str))
                    Str = Str.Replace(".", DerChar)
                    If Str = "0" Then Str = ""
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopCenter)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_HSPhuongTien), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_LoaiDuong) > 1 Then
                    Str = ToStr(.Item("LoaiDuong"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_LoaiDuong), RowHeight - 1)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopLeft)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_LoaiDuong), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If


                If ColWidths(sheet.ColIndex_CuLy) > 1 Then
                    r1 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("CuLy")))
                    Str = CStr(ToDbl(r1.Value))
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_CuLy), RowHeight - 1)
                    Str = Str.Replace(".", DerChar)
                    If Str = "0" Then Str = ""
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopCenter)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_CuLy), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If
                ' TongCuLy is read even when its column is hidden.
                r1 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TongCuLy")))
                Dim TongCuLy As Double = ToDbl(r1.Value) 'TUC MA + THEO CU LY
                If ColWidths(sheet.ColIndex_TongCuLy) > 1 Then
                    Str = CStr(TongCuLy)
                    Str = CStr(ToDbl(Str))
                    Str = Str.Replace(".", DerChar)
                    If Str = "0" Then Str = ""
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_TongCuLy), RowHeight - 1)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopCenter)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_TongCuLy), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If


                If ColWidths(sheet.ColIndex_CuocCoBan) > 1 Then
                    Str = ToStr(.Item("CuocCoBan"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_CuocCoBan), RowHeight - 1)
                    ' Money cells are right-aligned. CuocCoBan, CuocNangHa and ChiPhiKhac use
                    ' FormatDouble with 0 decimals, while the other money columns use
                    ' FormatGiaVatTu.
                    Str = FormatDouble(ToDbl(Str), 0, , True)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopRight)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_CuocCoBan), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_CuocSauThue) > 1 Then
                    r1 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("CuocSauThue")))
                    Str = FormatGiaVatTu(ToDbl(r1.Value), False)
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_CuocSauThue), RowHeight - 1)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopRight)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_CuocSauThue), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_CuocTruocThue) > 1 Then
                    r1 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("CuocTruocThue")))
                    Str = FormatGiaVatTu(ToDbl(r1.Value), False)
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_CuocTruocThue), RowHeight - 1)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopRight)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_CuocTruocThue), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_DMNCBocDo) > 1 Then
                    Str = ToStr(.Item("DMNCBocDo"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_DMNCBocDo), RowHeight - 1)
                    Str = CStr(ToDbl(Str))
                    Str = Str.Replace(".", DerChar)
                    If Str = "0" Then Str = ""
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopCenter)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_DMNCBocDo), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_CuocNangHa) > 1 Then
                    Str = ToStr(.Item("CuocNangHa"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_CuocNangHa), RowHeight - 1)
                    Str = FormatDouble(ToDbl(Str), 0, , True)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopRight)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_CuocNangHa), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_ThanhTienBocDo) > 1 Then
                    r1 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("ThanhTienBocDo")))
                    Str = FormatGiaVatTu(ToDbl(r1.Value), False)
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_ThanhTienBocDo), RowHeight - 1)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopRight)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_ThanhTienBocDo), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_ChiPhiKhac) > 1 Then
                    Str = ToStr(.Item("ChiPhiKhac"))
                    r1.FromStr(1, 1, Str) : Str = r1.Value
                    X1 += Bound.Width : Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_ChiPhiKhac), RowHeight - 1)
                    Str = FormatDouble(ToDbl(Str), 0, , True)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopRight)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_ChiPhiKhac), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If

                If ColWidths(sheet.ColIndex_TongCuoc) > 1 Then
                    r1 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TongCuoc")))
                    Str = FormatGiaVatTu(ToDbl(r1.Value), False)
                    X1 += Bound.Width
                    Bound = New Rectangle(X1, T + 1, ColWidths(sheet.ColIndex_TongCuoc), RowHeight - 1)
                    If Str <> "" Then gr.DrawString(Str, myFont, Brushes.Black, Bound, mStringFormats.StrFormatTopRight)
                    Bound = New Rectangle(X1, T, ColWidths(sheet.ColIndex_TongCuoc), RowHeight)
                    gr.DrawLine(Pens.Black, Bound.Right, Bound.Top, Bound.Right, Bound.Bottom) 'o dong dau tien la huong trong
                End If



                ' After the last column, T moves to the bottom of the row, and GridDotPen draws
                ' the row's bottom line from the left edge to the table's right edge.
                T += RowHeight : X1 += Bound.Width : gr.DrawLine(Me.GridDotPen, mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor, T, X1, T)
                ' Remembered so that DrawData can end the page's closing line at the same x.
                MaxRightDrawed = X1
            End With

        End Sub
        ''' <summary>
        ''' Draws the data rows whose RowIndex lies between RowIndex1 and RowIndex2, excluding
        ''' title, 'LU' and header rows, stacked down from FromTop. ContentBottom returns the y
        ''' below the last row. The ColWidths parameter shadows the field, but DrawDataRow reads the
        ''' field; _Draw passes the same array.
        ''' </summary>
        Private Function DrawData(ByRef gr As Graphics, ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal ColWidths() As Integer, ByRef ContentBottom As Integer, ByVal FromTop As Integer) As Boolean
            Try
                Dim DR() As DataRow = Data.Select("(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")AND(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If DR Is Nothing OrElse DR.Length = 0 Then Return False
                Dim T As Integer = FromTop
                For i As Integer = 0 To DR.Length - 1 : DrawDataRow(gr, DR(i), T) : Next
                ContentBottom = T
                ' A solid closing line drawn over the last row's GridDotPen line.
                gr.DrawLine(Pens.Black, mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor + 1, T, MaxRightDrawed, T)
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "prTienLuong.DrawData") : Return False
            End Try
        End Function
#End Region
#Region "In ấn thực sự, chú ý các lỗi"
        Public Function Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
            Return _Draw(gr, PageIndex)
        End Function

        ''' <summary>
        ''' Paints one page in the order _PagesBreak assumed: title and 'LU' block on page 0 only,
        ''' column headers on every page, then the page's rows. BreakIndexs must already be filled,
        ''' because it is indexed directly.
        ''' </summary>
        Private Function _Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
            ReportHeader.Visible = (PageIndex = 0)
            ' The footer is shown only on the last page, and only when CoInChuKy is set.
            ReportFooter.Visible = Me.CoInChuKy And PageIndex = BreakIndexs.Length - 1 'Chi ve ke khai neu la trang cuoi cung
            gr.Clear(Color.White)
            ' After this call, every coordinate below is given in units of 1/ScaleFactor.
            gr.ScaleTransform(ScaleFactor, ScaleFactor)
            DrawPrintableBorder(gr)
            '-------ve bang---------
            With PageHeader
                .Top = PageHeaderTop
                .Left = mEtaPrint.PrintSettings.LeftMargin / ScaleFactor
                .Width = (mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / ScaleFactor
                If .Visible Then .Draw(gr, PageIndex)
            End With
            Dim ContentBottom As Integer, RowIndex1 As Integer, RowIndex2 As Integer, T As Integer
            T = mEtaPrint.PrintSettings.PrintArea.Top / ScaleFactor 'bat dau vung in an
            If PageIndex = 0 Then 'tieu de bang
                Draw_TieuDeBang(gr, T)
                Draw_LU(gr, T)
            End If
            Draw_TieuDeCot(gr, T) 've tieu de cot

            ContentArea.Location = New Point(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor, T)
            ContentArea.Size = New Size(mEtaPrint.PrintSettings.PrintArea.Width / ScaleFactor, mEtaPrint.PrintSettings.PrintArea.Bottom / ScaleFactor - IIf(ReportFooter.Visible, ReportFooter.Height, 0) - ContentArea.Top)
            ' The page covers rows from its own break up to the row before the next page's break,
            ' or up to LastRowIndex on the last page. For example, with BreakIndexs {5, 40, 78},
            ' page 1 covers rows 40 to 77.
            RowIndex1 = BreakIndexs(PageIndex)
            If BreakIndexs.Length - 1 = PageIndex Then 'neu la trang cuoi cung hoac ko phan trang
                RowIndex2 = LastRowIndex
            Else
                RowIndex2 = BreakIndexs(PageIndex + 1) - 1 'le tren
            End If
            'dien noi dung
            DrawData(gr, RowIndex1, RowIndex2, ColWidths, ContentBottom, T)
            '----------------------
            'draw grid line
            With ReportFooter
                ' Dividing 12 by ScaleFactor places the footer 12 device units below the last row,
                ' whatever the scale.
                .Top = ContentBottom + 12 / ScaleFactor
                .Left = mEtaPrint.PrintSettings.LeftMargin / ScaleFactor
                .Width = (mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / ScaleFactor
                If .Visible Then .Draw(gr, PageIndex)
            End With

            '-----Draw PageFooter-----
            With PageFooter
                ' The page footer always sits at its fixed PageFooterTop, whatever the amount of
                ' content.
                .Top = PageFooterTop
                .Left = mEtaPrint.PrintSettings.LeftMargin / ScaleFactor
                .Width = (mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / ScaleFactor
                If .Visible Then .Draw(gr, PageIndex)
            End With
        End Function
#End Region

#Region "Xu ly su kien in  truc tiep"

        ''' <summary>
        ''' The zero-based page range of the current print job. _Print sets it before
        ''' PrintDoc.Print, and PrintDoc_PrintPage consumes it.
        ''' </summary>
        Private PrintingPageIndex As Integer
        Private PrintingToPage As Integer
        Private Sub PrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint

        End Sub

        Private Sub PrintDoc_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings

        End Sub

        ''' <summary>
        ''' Each page event draws PrintingPageIndex and then advances it. More pages are requested
        ''' while the index stays at or below PrintingToPage. For pages 2 to 3, page 2 is drawn with
        ''' more requested (3 &lt;= 3), then page 3 without (4 &lt;= 3 is False).
        ''' </summary>
        Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
            Try
                Draw(e.Graphics, PrintingPageIndex) : PrintingPageIndex += 1
                e.HasMorePages = PrintingPageIndex <= PrintingToPage
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cGTB.PrintDoc_PrintPage")
            End Try
        End Sub

        Private Sub PrintDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint

        End Sub

#End Region
#Region "PreView - Print"
        Public Overrides Function PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
            Return _PreView(iPageIndex)
        End Function
        ''' <summary>
        ''' -1 means the current PageIndex. The page-sized bitmap is returned to the caller, who
        ''' then owns it. Returns Nothing on error.
        ''' </summary>
        Private Function _PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
            Try
                If iPageIndex = -1 Then iPageIndex = PageIndex
                Dim Bmp As New Bitmap(mEtaPrint.PrintSettings.PageWidth, mEtaPrint.PrintSettings.PageHeight)
                Dim gr As Graphics = Graphics.FromImage(Bmp)
                ' The preview uses a dotted 1-unit grid line. This changes the shared pen until
                ' the next Print or PreView.
                GridDotPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot : GridDotPen.Width = 1
                Draw(gr, iPageIndex)
                gr.Dispose()
                Return Bmp
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "prTienLuong.PreView") : Return Nothing
            End Try
        End Function

        Public Overrides Function Print() As Boolean
            Return _Print()
        End Function
        ''' <summary>
        ''' Converts the printer's range into zero-based page bounds. AllPages prints everything,
        ''' CurrentPage and Selection print only the current page, and SomePages uses FromPage-1 to
        ''' ToPage-1. For example, FromPage 3 and ToPage 10 on a 5-page layout print indexes 2 to 4.
        ''' </summary>
        Private Function _Print() As Boolean
            Try
                Dim aPageIndex As Integer = 0, aToPage As Integer = 0
                PrintDoc.PrinterSettings = mEtaPrint.PrintSettings.ToPrinterSettings
                Select Case PrintDoc.PrinterSettings.PrintRange
                    Case Printing.PrintRange.AllPages : aPageIndex = 0 : aToPage = PageCount - 1 'print all
                    Case Printing.PrintRange.CurrentPage, Printing.PrintRange.Selection : aPageIndex = PageIndex : aToPage = PageIndex 'TU DONG QUA TRANG KE TIEP
                    Case Printing.PrintRange.SomePages : aPageIndex = PrintDoc.PrinterSettings.FromPage - 1 : aToPage = PrintDoc.PrinterSettings.ToPage - 1
                End Select
                ' Printing uses a thin solid grid line instead of the preview's dotted one.
                GridDotPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                GridDotPen.Width = 0.25
                ' A start below 0, as from a FromPage of 0, falls back to printing only the
                ' current page.
                If aPageIndex < 0 Then
                    PrintingPageIndex = PageIndex : PrintingToPage = PageIndex
                Else
                    ' The end is kept no earlier than the start and no later than the last page.
                    If aToPage < aPageIndex Then aToPage = aPageIndex
                    If aToPage > PageCount - 1 Then aToPage = PageCount - 1
                    PrintingPageIndex = aPageIndex : PrintingToPage = aToPage
                End If
                'END kiểm tra điều kiện in
                PrintDoc.Print()
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "prVatLieu_CuocOto.Print")
                Return False
            End Try
        End Function
#End Region
    End Class
End Namespace
