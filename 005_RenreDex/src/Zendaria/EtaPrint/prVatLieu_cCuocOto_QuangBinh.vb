' Lays out and draws a multi-page printed table from the sheet's DataTable, where each row's Nhom
' value sets its role: 'TH' rows form a title block and 'LU' rows a labelled value block, both
' drawn only on the first page; the three 'CH' rows form a merged column header repeated on every
' page; the remaining rows are data rows. PagesBreak has to run before Draw, PreView or Print,
' because it fits the column widths to the print area, measures each data row into RowHeights and
' stores the first RowIndex of every page in BreakIndexs, which _Draw turns into a row range per
' page. All drawing works in page units divided by ScaleFactor, and _Draw applies ScaleTransform
' so those units map back to the page. Printing runs through PrintDoc: _Print sets
' PrintingPageIndex and PrintingToPage, and the PrintPage handler draws one page per event until
' that range is used up. The shared GridDotPen is dotted for previews and thin solid for printing.
Imports MiraLio
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports EtaImport.ExcelClass

Namespace Zendaria.EtaPrint
''' <summary>
''' Holds per-instance layout state (column widths, row heights, page starts) that PagesBreak fills
''' and the drawing methods read, so the layout reflects Data and the print settings as they were at
''' the last PagesBreak call.
''' </summary>
Public Class prVatLieu_cCuocOto_QuangBinh
    Inherits cPrintBase

    ''' <summary>
    ''' Source sheet; besides Data, ColWidths and Infos it supplies every ColIndex_ position used to
    ''' find a column, so the column order in ColWidths, in the header rows and in the data rows all
    ''' follows it.
    ''' </summary>
    Private sheet As CuocOto.cCuocOto_QuangBinh
    ''' <summary>
    ''' Set from the sheet's Infos in MakeNew; it stays False when Infos is Nothing, and ToBool
    ''' falls back to False for a value it cannot read.
    ''' </summary>
    Private CoTinhChiPhiBocDo As Boolean = False

    ''' <summary>
    ''' Page starts: entry n is the RowIndex of the first data row on page n, so the array length is
    ''' the page count. _PagesBreak rebuilds it from Nothing, and _Draw reads entries n and n+1 to
    ''' bound the rows of page n.
    ''' </summary>
    Private BreakIndexs() As Integer
    ''' <summary>
    ''' Minimum width per column position, ending in zeros for the trailing columns. It is passed to
    ''' AutoColWidths, which assigns its own table to that parameter before use, so the minimums
    ''' that take effect are the ones written there.
    ''' </summary>
    Friend MinColWidths() As Integer = New Integer() {0, 35, 60, 133, 57, 48, 43, 45, 61, 77, 41, 90, 44, 48, 36, 42, 47, 54, 51, 55, _
                                                      38, 50, 47, 50, 53, 71, 72, 41, 50, _
                                                      45, 48, 71, 32, 39, 42, 49, 50, 61, 0, _
                                                      0, 0, 0, 0, 0}
    ''' <summary>
    ''' Height of each data row, indexed by RowIndex and sized to LastRowIndex + 1 in _PagesBreak;
    ''' DrawDataRow reads it, so a row that was never measured there is drawn with height 0.
    ''' </summary>
    Private RowHeights() As Integer


    Public Sub New(ByVal isheet As MiraLio.Interfaces.iSoltaVex)
        MakeNew(isheet)
    End Sub

    ''' <summary>
    ''' With no sheet, Data and ColWidths are cleared and nothing else is set up. Otherwise Data and
    ''' ColWidths come from the sheet, and the report header, group header and report footer start
    ''' hidden.
    ''' </summary>
    Private Sub MakeNew(ByVal isheet As MiraLio.Interfaces.iSoltaVex)
        Dim i As Integer
        Dim R As DataRow

        sheet = isheet
        If sheet Is Nothing Then
            Me.Data = Nothing
            Me.ColWidths = Nothing
            Exit Sub
        End If
        Me.Data = sheet.Data
        Me.ColWidths = sheet.ColWidths

        CoTinhChiPhiBocDo = False
        If Not sheet.Infos Is Nothing Then
            CoTinhChiPhiBocDo = ToBool(sheet.Infos.Item("CoTinhChiPhiBocDo", CStr(False)), False)
        End If

        ' _Draw sets ReportHeader and ReportFooter visibility again for each page, so these two
        ' settings matter only until the first Draw; GroupHeader is not changed again in this
        ' class.
        Me.ReportHeader.Visible = False
        Me.GroupHeader.Visible = False
        Me.ReportFooter.Visible = False

    End Sub

    ''' <summary>
    ''' Public entry point; returns the page count that _PagesBreak computes.
    ''' </summary>
    Public Overrides Function PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Return _PagesBreak(ReAutoCelWidth)
    End Function

    ''' <summary>
    ''' Walks the data rows in RowIndex order, adding their heights from the top of the data area,
    ''' and starts a new page when the next row would reach the bottom of the content rectangle. The
    ''' offsets it starts from (title, labelled block and column header on page 0, the column header
    ''' alone afterwards) match what _Draw draws, so the breaks agree with the printed pages. It
    ''' returns the number of pages: 0 when there are no data rows, and 0 after an exception, which
    ''' is reported through mEEr.
    ''' </summary>
    Private Function _PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Dim SumRowHeight As Integer
        Dim g As Graphics
        Dim bm As Bitmap
        Dim dR As DataRow
        Dim STR As String
        Dim RH As Integer
        Dim PBIi As Integer
        Dim IsBreaked As Boolean
        Dim i As Integer 'First_Printed_Row_Index
        Dim r As Integer 'Last_Printed_Row_Index
        Dim T As Integer
        Dim RowHeight As Integer
        Dim ContentRowRec As Rectangle

        Try
            BreakIndexs = Nothing
            Dim PA As Rectangle = mEtaPrint.PrintSettings.PrintArea

            ' A page-sized bitmap provides a Graphics for MeasureString and for the header
            ' routines; nothing drawn on it is kept.
            bm = New Bitmap(mEtaPrint.PrintSettings.PageWidth, mEtaPrint.PrintSettings.PageHeight)
            g = Graphics.FromImage(bm)
            RH = 0
            PBIi = 0
            ' Starting with IsBreaked True makes the first data row open page 0 and become
            ' BreakIndexs(0).
            IsBreaked = True


            ' T is in unscaled units. For example, a print-area top of 100 with ScaleFactor 2
            ' gives T = 50; the title, labelled block and header routines then move T down by
            ' their own heights.
            T = CInt(mEtaPrint.PrintSettings.PrintArea.Top / ScaleFactor)
            ' Widths are settled before any measuring, the title and header included, because the
            ' wrap heights (the name column's among them) depend on ColWidths.
            If ReAutoCelWidth Then
                Me.ColWidths = AutoColWidths(Me.Data, sheet.ColWidths, MinColWidths)
            End If

            ' PBIi is 0 at this point, so the first page's title and labelled block are always
            ' included, as _Draw does for PageIndex 0.
            If PBIi = 0 Then
                Draw_TieuDeBang(g, T)
                Draw_LU(g, T)
            End If
            ' After this call T is the top of the first page's data area.
            Draw_TieuDeCot(g, T)
            Me.ReportFooter.Visible = False
            ' Content rectangle for the page being filled, from T down to the print-area bottom
            ' less ReportFooterHeight. Every break test compares against its Bottom.
            ContentRowRec.Location = New Point(CInt(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor), T)
            ContentRowRec.Size = New Size(CInt(mEtaPrint.PrintSettings.PrintArea.Width / ScaleFactor), _
                                          CInt((mEtaPrint.PrintSettings.PrintArea.Bottom / ScaleFactor - Me.ReportFooterHeight - ContentRowRec.Top)))
            ' ReDim with LastRowIndex gives LastRowIndex + 1 slots, so every data row's RowIndex
            ' must lie in 0..LastRowIndex.
            ReDim RowHeights(LastRowIndex)

            ' Only data rows with a non-negative Height take part, sorted by RowIndex; title,
            ' labelled block and header rows are measured by their own routines.
            Dim dRs() As DataRow = Me.Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
            ' With no data rows the method returns 0 and BreakIndexs stays Nothing.
            If dRs Is Nothing Then Return 0
            If dRs.Length = 0 Then Return 0

            For Index As Integer = 0 To dRs.Length - 1
                dR = dRs(Index)
                r = ToInt(dR.Item("RowIndex"), 0)
                RowHeight = ToInt(dR.Item("Height"), 0)
                If RowHeight < 0 Then
                    If T + DefaultRowHeight >= ContentRowRec.Bottom Then
                        PBIi = PBIi + 1
                        IsBreaked = True
                    End If
                    Continue For
                End If

                ' STT is stored as cell text; text that is not a plain number is parsed through a
                ' Range and its value used. A "0" and a non-numeric value both give nSTT 0.
                STR = ToStr(dR.Item("STT"), "")
                If STR <> "" And Not IsNumber(STR) Then
                    STR = CStr(New MiraLio.WelroVan.Range(1, 1, STR).Value)
                End If
                If STR = "0" Then STR = ""
                Dim nSTT As Integer = ToInt(STR, 0)
                '
                If IsBreaked = True Then
                    ' MoreInfo marks page-start rows with "Break" and clears the mark on every
                    ' other row, so marks left by an earlier run are overwritten.
                    dR.Item("MoreInfo") = "Break"
                    ' PBIi grows by one at each break, so ReDim Preserve extends the array by
                    ' exactly one entry and keeps the earlier page starts.
                    ReDim Preserve BreakIndexs(PBIi)
                    BreakIndexs(PBIi) = r
                    IsBreaked = False

                    'Vẽ lại tiêu đề cột
                    If Index > 0 Then
                        ' Pages after the first carry no title or labelled block, so T restarts at
                        ' the print-area top and only the column header is measured again. The
                        ' content rectangle is moved and its height recomputed so its Bottom stays
                        ' at the print-area bottom less the footer height.
                        ContentRowRec.Location = New Point(ContentRowRec.Left, CInt(mEtaPrint.PrintSettings.PrintArea.Top / ScaleFactor + Me.GroupHeaderHeight))
                        ContentRowRec.Size = New Size(ContentRowRec.Width, _
                                                  CInt((mEtaPrint.PrintSettings.PrintArea.Bottom / ScaleFactor - Me.ReportFooterHeight - ContentRowRec.Top)))
                        T = CInt(mEtaPrint.PrintSettings.PrintArea.Top / ScaleFactor)
                        Draw_TieuDeCot(g, T)
                    End If
                Else
                    dR.Item("MoreInfo") = ""
                End If

                '----------------------------
                STR = ""
                ' Only rows with a positive STT can grow beyond their stored Height; other rows
                ' keep the Height value, floored below.
                If nSTT > 0 Then
                    STR = ToStr(dR.Item("TenVT"), "")
                End If
                If STR <> "" Then
                    ' Only the text before the first sp_iCell separator is measured, which is the
                    ' part shown in the name column.
                    STR = Split(STR, sp_iCell, , CompareMethod.Binary)(0)
                    If STR <> "" Then
                        ' The wrap width is the name column less 3, and 300 caps the measured
                        ' height. For example, a name that wraps to three 15-unit lines gives 45;
                        ' the Single height is converted to Integer on assignment.
                        RowHeight = g.MeasureString(STR, BaseFonts_Base, _
                                    New SizeF(ColWidths(sheet.ColIndex_TenVT) - 3, 300)).Height
                    End If
                End If
                ' Floor: a row whose stored Height is 0 and that has no name still takes
                ' DefaultRowHeight.
                If RowHeight < DefaultRowHeight Then
                    RowHeight = DefaultRowHeight
                End If
                ' The height stored here is the one DrawDataRow uses, so measuring and drawing
                ' agree.
                RowHeights(r) = RowHeight
                T = T + RowHeight

                ' Look-ahead: the next row's height is worked out the same way as above, and if it
                ' would not fit below T the next row is flagged to start a new page. For example,
                ' with Bottom 700, T 680 and a next row of 25, 705 >= 700 starts a page.
                If Index < dRs.Length - 1 Then
                    RowHeight = CInt(dRs(Index + 1).Item("Height"))
                    If RowHeight >= 0 Then
                        STR = ToStr(dRs(Index + 1).Item("STT"), "")
                        If STR <> "" And Not IsNumber(STR) Then
                            STR = CStr(New MiraLio.WelroVan.Range(1, 1, STR).Value)
                        End If
                        If STR = "0" Then STR = ""
                        Dim nSTT_Next As Integer = ToInt(STR, 0)
                        '----------------------------
                        STR = ""
                        If nSTT_Next > 0 Then
                            STR = ToStr(dRs(Index + 1).Item("TenVT"), "")
                        End If
                        If STR <> "" Then
                            STR = Split(STR, sp_iCell, , CompareMethod.Binary)(0)
                            If STR <> "" Then
                                RowHeight = g.MeasureString(STR, BaseFonts_Base, _
                                            New SizeF(ColWidths(sheet.ColIndex_TenVT) - 3, 300)).Height
                            End If
                        End If
                        If RowHeight < DefaultRowHeight Then
                            RowHeight = DefaultRowHeight
                        End If
                        '----------------------------

                        If T + RowHeight >= ContentRowRec.Bottom Then
                            PBIi = PBIi + 1
                            IsBreaked = True
                        End If
                    Else
                        If T + DefaultRowHeight >= ContentRowRec.Bottom Then
                            Me.PageIndex += 1
                            IsBreaked = True
                        End If
                    End If

                Else

                    If T + DefaultRowHeight >= ContentRowRec.Bottom Then
                        PBIi = PBIi + 1
                        IsBreaked = True
                    End If
                End If

            Next

            g.Dispose()
            ' Keeps the current page valid when repagination gives fewer pages than before.
            If Me.PageIndex > BreakIndexs.Length - 1 Then Me.PageIndex = BreakIndexs.Length - 1

            ' The length of BreakIndexs is the page count.
            Return BreakIndexs.Length
        Catch ex As Exception
            ' After a reported error the function ends without a Return value, so the caller gets
            ' 0.
            mEEr.Report(ex, "prTienLuong.PagesBreak")
        Finally
            ' Finally releases the bitmap and its Graphics whether measuring succeeded or failed.
            If g IsNot Nothing Then g.Dispose()
            If bm IsNot Nothing Then bm.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns False when there is exactly one page; an exception while reading PageCount is
    ''' reported instead of thrown.
    ''' </summary>
    Public Function RePagesBreak() As Boolean
        Try
            If PageCount = 1 Then
                Return False
            End If
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.RePagesBreak")
        End Try
    End Function

    'Sub ---------------------------------------------------------------------
    Private Function GetColumnType(ByVal ColumnIndex As Integer, ByRef Round_Digits As Byte) As String
        ' Columns up to and including ColIndex_TongCuLy are treated as text and later columns as
        ' formulas, with Round_Digits always 0; AutoColWidths passes both to ColumnAutoWith.
        With Me.sheet
            Round_Digits = 0
            If ColumnIndex <= .ColIndex_TongCuLy Then
                Return "String"
            Else
                Return "Formula"
            End If
        End With
    End Function

    ''' <summary>
    ''' Computes print widths in three steps. Each visible column (grid width above 1) gets its
    ''' content width from ColumnAutoWith, raised to its minimum. The total is then compared with
    ''' the print-area width, and spare room is spread while a shortfall is taken from the name
    ''' column. Columns with grid width 0 or 1 stay at 0 and drop out of the sums, which is the same
    ''' test DrawDataRow uses to skip a column. On an exception the error is reported and the grid
    ''' widths are returned unchanged.
    ''' </summary>
    Friend Function AutoColWidths(ByVal Data As DataTable, _
                                  ByVal GridColWidths() As Integer, _
                                  ByVal MinColWidths() As Integer) As Integer()

        Try
            Dim ColWidths_Temp() As Integer
            Dim PATW As Integer, PATH As Integer
            Dim sumW As Integer, remW As Integer
            Dim T As String
            Dim i As Integer, k As Integer
            Dim Round_Digits As Byte
            Dim ColType As String

            ' This table replaces the caller's minimums. It matches MinColWidths except at
            ' positions 2, 3, 8, 9 and 11, where its minimums are lower, and it has 44 entries, so
            ' GridColWidths must not be longer.
            MinColWidths = New Integer() {0, 35, 50, 100, 57, 48, 43, 45, 50, 50, _
                                          41, 50, 44, 48, 36, 42, 47, 54, 51, 55, _
                                          38, 50, 47, 50, 53, 71, 72, 41, 50, _
                                          45, 48, 71, 32, 39, 42, 49, 50, 61, 0, _
                                          0, 0, 0, 0, 0}

            ' Print-area width in the same unscaled units as the column widths.
            PATW = CInt(mEtaPrint.PrintSettings.PrintArea.Width / ScaleFactor)
            PATH = CInt(mEtaPrint.PrintSettings.PrintArea.Height / ScaleFactor)
            ' The result has one entry per grid column, and each hidden column keeps 0.
            ReDim ColWidths_Temp(GridColWidths.Length - 1)

            Round_Digits = 0
            sumW = 0
            With Me.sheet
                For i = 0 To ColWidths_Temp.Length - 1
                    ' A grid width of 0 or 1 marks a hidden column.
                    If GridColWidths(i) > 1 Then
                        ColType = GetColumnType(i, Round_Digits)
                        ' The minimum is passed in and the result is still clamped on the next
                        ' line, so a visible column does not come out below its minimum here or in
                        ' the spreading step, which only adds width.
                        ColWidths_Temp(i) = ColumnAutoWith(i, ColType, MinColWidths(i), Round_Digits, , , 6)
                        If ColWidths_Temp(i) < MinColWidths(i) Then ColWidths_Temp(i) = MinColWidths(i)
                        sumW = sumW + ColWidths_Temp(i)
                    End If
                Next

                ' When no column is visible, sumW is 0 and the proportional share below becomes a
                ' non-number whose conversion to Integer fails, so the Catch returns
                ' GridColWidths.
                remW = PATW - sumW

                If remW > 0 Then
                    ' k = 8 splits the spare width: one eighth is shared by all columns in
                    ' proportion to their widths, and seven eighths go to the name column.
                    k = 8
                    For i = 0 To ColWidths_Temp.Length - 1
                        ' Worked example: a print width of 1000 and sumW of 800 leave remW 200, so
                        ' a 64-wide column gains 64 * 200 / 800 / 8 = 2, and all columns together
                        ' gain 25. The name column then gains another 175, and 800 + 25 + 175 =
                        ' 1000. Each result is rounded back to Integer, so the total can differ
                        ' from the print width by a few units.
                        ColWidths_Temp(i) += ColWidths_Temp(i) * remW / sumW / k
                    Next
                    ColWidths_Temp(.ColIndex_TenVT) += ((k - 1) * remW) / k

                Else
                    ' When the columns are already too wide, the name column gives up the excess.
                    ' For example, sumW 1100 against 1000 takes 100 off it; if that would push it
                    ' below its minimum it is held there, and the table stays wider than the print
                    ' area.
                    ColWidths_Temp(.ColIndex_TenVT) += remW
                    If ColWidths_Temp(.ColIndex_TenVT) < MinColWidths(.ColIndex_TenVT) Then ColWidths_Temp(.ColIndex_TenVT) = MinColWidths(.ColIndex_TenVT)
                End If

            End With

            Return ColWidths_Temp

        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.AutoColWidths")
            Return GridColWidths
        End Try
    End Function

    ''' <summary>
    ''' Draws the 'TH' rows as full-width text lines from T downward and moves T (ByRef) to the
    ''' bottom of the block. The text comes from each row's STT cell parsed into a Range, which also
    ''' supplies the font and string format used to measure and draw it.
    ''' </summary>
    Private Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
        Dim RowHeight As Integer
        Dim R As MiraLio.WelroVan.Range
        Dim STR As String
        Dim RowIndex As Integer, RTB_Width As Integer
        Dim RRowHeights(2) As Integer
        Dim Rec As Rectangle

        Dim dRs() As DataRow = Me.Data.Select("(Nhom='TH')", "RowIndex")

        ' The block spans the sum of every column width; hidden columns add 0.
        For j As Integer = 0 To ColWidths.Length - 1
            RTB_Width += ColWidths(j)
        Next

        Dim L As Integer = CInt(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor)
        For Index As Integer = 0 To dRs.Length - 1
            Dim dR As DataRow = dRs(Index)
            RowIndex = ToInt(dR.Item("RowIndex"), 0)
            RowHeight = ToInt(dR.Item("Height"), 0)
            ' Rows with a negative Height are skipped and do not move T.
            If RowHeight < 0 Then Continue For

            STR = ToStr(dR.Item("STT"), "")
            ' FromStr fills the Range from the stored cell text, so R.Value, R.Font and
            ' R.StringFormat describe the formatted cell.
            R = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            R.FromStr(1, 1, STR)
            STR = CStr(R.Value)

            If STR <> "" Then
                ' Measured within the block width less 3, capped at 100 units tall, then raised to
                ' a minimum that depends on RowIndex: 26 for row 0, 20 for row 1 and 24 for row 2.
                ' Other rows keep the measured height.
                RowHeight = CInt(gr.MeasureString(STR, R.Font, New SizeF(RTB_Width - 3, 100), R.StringFormat).Height)
                If RowIndex = 0 Then
                    If RowHeight < 26 Then RowHeight = 26
                ElseIf RowIndex = 1 Then
                    If RowHeight < 20 Then RowHeight = 20
                ElseIf RowIndex = 2 Then
                    If RowHeight < 24 Then RowHeight = 24
                End If
                ' The text rectangle is inset 3 units from the left and 1 from the top, and is 2
                ' units shorter than the row.
                Rec = New Rectangle(L + 3, T + 1, RTB_Width - 3, RowHeight - 2)
                gr.DrawString(STR, R.Font, New SolidBrush(Color.Black), Rec, R.StringFormat)
            End If

            Rec = New Rectangle(L, T, RTB_Width, RowHeight)
            ' A row whose text is empty keeps the Height value read from the data, so it still
            ' moves T by that amount when the value is positive.
            If RowHeight > 0 Then T = T + RowHeight
        Next

    End Sub

    ''' <summary>
    ''' Draws the 'LU' rows as a label and value pair per row, each DefaultRowHeight tall. The TenVT
    ''' label is right-aligned so that it ends at the left edge of the DVTinh column, and the DVTinh
    ''' value sits in a box in that column. RowIndex picks the value format: 3 is a whole number, 4
    ''' a percentage and 5 a plain number with the decimal mark swapped; other rows draw the label
    ''' only.
    ''' </summary>
    Private Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
        Dim i As Integer, LU_Width As Integer, RowHeight As Integer
        Dim R As MiraLio.WelroVan.Range
        Dim STR As String
        Dim RowIndex As Integer
        Dim Rec As Rectangle
        Dim TextWidth As Integer, TextRec As Rectangle
        Dim dRs() As DataRow = Me.Data.Select("(Nhom='LU')", "RowIndex")

        ' Left edge of the DVTinh column: the print-area left plus the widths of every column
        ' before it.
        LU_Width = CInt(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor)
        For k As Integer = 0 To Me.sheet.ColIndex_DVTinh - 1
            LU_Width += ColWidths(k)
        Next

        For Index As Integer = 0 To dRs.Length - 1
            Dim dR As DataRow = dRs(Index)
            RowIndex = ToInt(dR.Item("RowIndex"), 0)
            RowHeight = ToInt(dR.Item("Height"), 0)
            If RowHeight < 0 Then Continue For

            ' The stored Height only decides whether the row is skipped; the drawn height is
            ' always DefaultRowHeight.
            RowHeight = DefaultRowHeight

            STR = ToStr(dR.Item("TenVT"), "")
            If STR <> "" Then
                ' The label is measured within 500 by 30 and given 8 units of padding. For
                ' example, a label 92 units wide gives TextWidth 100 and a rectangle starting at
                ' LU_Width - 97 that is 97 wide.
                TextWidth = CInt(gr.MeasureString(STR, BaseFonts_11, New SizeF(500, 30)).Width + 8)
                TextRec = New Rectangle(LU_Width - TextWidth + 3, T + 1, TextWidth - 3, RowHeight - 2)
                gr.DrawString(STR, BaseFonts_11, Brushes.Black, TextRec, mStringFormats.StrFormatMiddleRight)
                TextRec = New Rectangle(LU_Width, T, TextWidth, RowHeight)
            End If

            '----------------------------------------------------------------------------------------------
            Rec = New Rectangle(LU_Width, T + 1, ColWidths(Me.sheet.ColIndex_DVTinh), RowHeight - 1)
            STR = ToStr(dR.Item("DVTinh"), "")
            Select Case RowIndex
                Case 3
                    ' The box is 3 units shorter than the row, which leaves a gap between the
                    ' stacked boxes.
                    gr.DrawRectangle(Pens.Black, New Rectangle(LU_Width, T, ColWidths(Me.sheet.ColIndex_DVTinh), RowHeight - 3))
                    ' Text that does not parse becomes 0 before FormatDouble formats it with 0
                    ' digits.
                    STR = FormatDouble(ToDbl(STR, 0), 0)
                    If STR <> "" Then
                        gr.DrawString(STR, BaseFonts_11, Brushes.Black, Rec, mStringFormats.StrFormatMiddleRight)
                    End If

                Case 4
                    gr.DrawRectangle(Pens.Black, New Rectangle(LU_Width, T, ColWidths(Me.sheet.ColIndex_DVTinh), RowHeight - 3))
                    ' A value not already ending in % is read as a fraction and scaled, so "0.25"
                    ' shows as 25%, while "15%" is drawn as stored. An empty value shows as 0%.
                    If Not STR.EndsWith("%") Then STR = CStr(100 * ToDbl(STR, 0)) & "%"
                    If STR <> "" Then
                        gr.DrawString(STR, BaseFonts_11, Brushes.Black, Rec, mStringFormats.StrFormatMiddleRight)
                    End If

                Case 5
                    gr.DrawRectangle(Pens.Black, New Rectangle(LU_Width, T, ColWidths(Me.sheet.ColIndex_DVTinh), RowHeight - 3))
                    ' The number is converted back to text and any '.' is replaced by
                    ' AppMain.Derchar, so the decimal mark follows that setting.
                    STR = CStr(ToDbl(STR, 0))
                    STR = STR.Replace(".", AppMain.Derchar)
                    If STR <> "" Then
                        gr.DrawString(STR, BaseFonts_11, Brushes.Black, Rec, mStringFormats.StrFormatMiddleRight)
                    End If

            End Select
            '----------------------------------------------------------------------------------------------

            If RowHeight > 0 Then
                ' Only a positive height moves T; here the height is DefaultRowHeight.
                T += RowHeight
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws the three 'CH' rows as a merged column header and moves T (ByRef) down by their
    ''' combined height; with any other number of 'CH' rows it draws nothing and leaves T unchanged.
    ''' A header cell holds its text, optionally followed by sp_iCell and the number of columns it
    ''' spans, and "Hide" marks a cell covered by a merge from the left or from above. One pass per
    ''' row finds its height h0, h1 or h2, each at least DefaultRowHeight; a second pass per row
    ''' draws the cells from left to right.
    ''' </summary>
    Private Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
        Dim dRs() As DataRow
        Dim STR As String
        Dim rL As Integer, rT As Integer
        Dim RowHs(2) As Integer
        Dim RowIndex1 As Integer, RowIndex2 As Integer
        Dim tRec As Rectangle
        Dim otRec As Rectangle
        Dim Strs() As String
        Dim Strs1() As String
        Dim W As Integer

        dRs = Data.Select("(Nhom='CH')", "RowIndex")
        If dRs Is Nothing Then Exit Sub
        If dRs.Length = 0 Then Exit Sub
        If dRs.Length <> 3 Then Exit Sub

        Dim h0 As Integer = DefaultRowHeight, _
            h1 As Integer = DefaultRowHeight, _
            h2 As Integer = DefaultRowHeight
        Dim maxH As Single
        With Me.sheet
            ' Row 0 is measured only for cells that carry a span count, over the combined width of
            ' the spanned columns. For example, a cell spanning 3 over columns 50, 40 and 60 wide
            ' is measured within 150.
            For c As Integer = .ColIndex_State To .ColIndex_GiaVLDenHT
                STR = CStr(dRs(0)(c))
                If STR = "" Then Continue For
                If STR = "Hide" Then Continue For

                Strs = Split(STR, sp_iCell)
                If Strs.Length <= 1 Then Continue For

                W = Me.ColWidths(c)
                For i As Integer = 1 To ToInt(Strs(1), 0) - 1
                    W += Me.ColWidths(c + i)
                Next

                STR = Strs(0)
                ' Spans of 8 units or less are skipped, so near-hidden columns do not make the row
                ' taller.
                If W <= 8 Then Continue For
                maxH = gr.MeasureString(STR, TieuDeCotFont, _
                                     New SizeF(W, 500)).Height
                h0 = CInt(Math.Max(h0, maxH))
            Next

            ' Row 1 is measured only for the columns listed below. Draw_TieuDeCot_GetMergeRec
            ' gives the merged width and also moves c past the columns the cell spans; the rL
            ' passed here does not affect the measured width.
            For c As Integer = .ColIndex_State To .ColIndex_GiaVLDenHT
                Select Case c
                    Case .ColIndex_HSBacHang, .ColIndex_CuLy, _
                         .ColIndex_TC_DMBocXep To .ColIndex_TC_TongCP - 1, _
                         .ColIndex_HT_DMBocXep To .ColIndex_HT_CongCP - 1
                        STR = CStr(dRs(1).Item(c))
                        If STR = "" Then Continue For
                        If STR = "Hide" Then Continue For

                        tRec = Draw_TieuDeCot_GetMergeRec(dRs, 1, c, rL, T, New Integer() {h0, h1, h2})

                        Strs = Split(STR, sp_iCell)
                        STR = Strs(0)

                        If STR = "" Then Continue For
                        If tRec.Width <= 8 Then Continue For
                        maxH = gr.MeasureString(STR, TieuDeCotFont, _
                                             New SizeF(tRec.Width, 500)).Height
                        h1 = CInt(Math.Max(h1, maxH))

                End Select
            Next

            ' Row 2 is measured for every column; a cell with a span count above 1 is measured
            ' over the spanned width.
            For c As Integer = .ColIndex_State To .ColIndex_GiaVLDenHT
                STR = CStr(dRs(2).Item(c))
                If STR = "" Then Continue For
                If STR = "Hide" Then Continue For

                Strs = Split(STR, sp_iCell)
                STR = Strs(0)
                If STR <> "" Then
                    W = Me.ColWidths(c)
                    If Strs.Length > 1 Then
                        If ToInt(Strs(1), 0) > 1 Then
                            For j As Integer = 1 To ToInt(Strs(1), 0) - 1
                                W += Me.ColWidths(c + j)
                            Next
                        End If
                    End If
                End If

                If W <= 8 Then Continue For
                If STR = "" Then Continue For
                maxH = gr.MeasureString(STR, TieuDeCotFont, _
                                     New SizeF(W, 500)).Height
                h2 = CInt(Math.Max(h2, maxH))

            Next
        End With

        Dim RowIndex0 As Integer = CInt(dRs(0).Item("RowIndex"))
        ' Drawing restarts at the print-area left for each header row.
        rL = CInt(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor)

        ' Row 0: each visible cell is filled with AppMain.Brush_ColTitleBG, framed and given
        ' centred text, and rL advances by the merged width. GetMergeRec moves c past the spanned
        ' columns so they are not drawn twice.
        For c As Integer = Me.sheet.ColIndex_State To Me.sheet.ColIndex_GiaVLDenHT
            Strs = Split(CStr(dRs(0).Item(c)), sp_iCell)
            STR = Strs(0)

            If STR <> "Hide" Then
                'vẽ dòng 1
                tRec = Draw_TieuDeCot_GetMergeRec(dRs, 0, c, rL, T, New Integer() {h0, h1, h2})
                If tRec.Width > 0 And tRec.Height > 0 Then
                    gr.FillRectangle(AppMain.Brush_ColTitleBG, tRec)
                    gr.DrawRectangle(Pens.Black, tRec)
                    gr.DrawString(STR, TieuDeCotFont, Brushes.Black, tRec, mStringFormats.StrFormatMiddleCenter)
                    gr.DrawLine(Pens.Black, tRec.Right, tRec.Top, tRec.Right, tRec.Bottom)
                End If
                If tRec.Width > 0 Then
                    rL += tRec.Width
                End If
            End If
        Next

        tRec = New Rectangle(rL, T, W, h0)
        ' T moves only by the row-0 height even where a cell spans downward, because that taller
        ' merged cell has already been drawn over the rows below.
        T = T + h0

        Dim RowIndex1_Temp As Integer = CInt(dRs(1).Item("RowIndex"))
        rL = CInt(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor)

        For c As Integer = Me.sheet.ColIndex_State To Me.sheet.ColIndex_GiaVLDenHT

            ' In rows 1 and 2 a "Hide" cell, covered by a cell above, is not drawn, but rL still
            ' moves by its column width so the cells to its right keep their positions.
            Strs = Split(CStr(dRs(1).Item(c)), sp_iCell)
            STR = Strs(0)
            If STR <> "Hide" Then
                tRec = Draw_TieuDeCot_GetMergeRec(dRs, 1, c, rL, T, New Integer() {h0, h1, h2})
                If tRec.Width > 0 And tRec.Height > 0 Then
                    gr.FillRectangle(AppMain.Brush_ColTitleBG, tRec)
                    gr.DrawRectangle(Pens.Black, tRec)
                    gr.DrawString(STR, TieuDeCotFont, Brushes.Black, tRec, mStringFormats.StrFormatMiddleCenter)
                    gr.DrawLine(Pens.Black, tRec.Right, tRec.Top, tRec.Right, tRec.Bottom)
                End If
                If tRec.Width > 0 Then
                    rL += tRec.Width
                End If
            Else
                rL += ColWidths(c)
            End If
        Next

        tRec = New Rectangle(rL, T, W, h1)
        ' T now sits at the top of header row 2.
        T = T + h1

        Dim RowIndex2_Temp As Integer = CInt(dRs(2).Item("RowIndex"))
        rL = CInt(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor)

        For c As Integer = Me.sheet.ColIndex_State To Me.sheet.ColIndex_GiaVLDenHT
            Strs = Split(CStr(dRs(2).Item(c)), sp_iCell)
            STR = Strs(0)

            If STR <> "Hide" Then
                tRec = Draw_TieuDeCot_GetMergeRec(dRs, 2, c, rL, T, New Integer() {h0, h1, h2})
                If tRec.Width > 0 And tRec.Height > 0 Then
                    gr.FillRectangle(AppMain.Brush_ColTitleBG, tRec)
                    gr.DrawRectangle(Pens.Black, tRec)
                    gr.DrawString(STR, TieuDeCotFont, Brushes.Black, tRec, mStringFormats.StrFormatMiddleCenter)
                    gr.DrawLine(Pens.Black, tRec.Right, tRec.Top, tRec.Right, tRec.Bottom)
                End If
                If tRec.Width > 0 Then
                    rL += tRec.Width
                End If
            Else
                rL += ColWidths(c)
            End If
        Next

        tRec = New Rectangle(rL, T, W, h2)
        ' T ends at the bottom of the header, where the data area starts.
        T = T + h2
    End Sub

    ''' <summary>
    ''' Finds the rectangle of a header cell, starting at (L, T). Its width adds the following
    ''' columns when the cell text splits into exactly a text and a span count. Its height adds the
    ''' heights of the rows below whose cell in the same column is "Hide". Col is ByRef and ends on
    ''' the last spanned column, so the caller's For loop resumes after the merge. Example: row 0,
    ''' column 5, span 2, with "Hide" in column 5 of rows 1 and 2, gives the widths of columns 5 and
    ''' 6, height h0 + h1 + h2, and Col 6.
    ''' </summary>
    Private Function Draw_TieuDeCot_GetMergeRec(ByVal R() As DataRow, ByVal RIndex As Integer, ByRef Col As Integer, _
                                                ByVal L As Integer, ByVal T As Integer, ByVal rHs() As Integer) As Rectangle

        Dim CL As Integer, CT As Integer, CW As Integer, CH As Integer, Count As Integer

        Dim rec As Rectangle = New Rectangle(L, T, ColWidths(Col), rHs(RIndex))
        Dim STR As String = CStr(R(RIndex).Item(Col))
        ' A "Hide" cell gets a one-column rectangle with its own row's height and leaves Col
        ' unchanged.
        If STR = "Hide" Then Return rec

        Dim Strs() As String = Split(STR, sp_iCell)

        Count = 1
        CW = ColWidths(Col)
        Dim rI As Integer
        If Strs.Length = 2 Then
            ' The span count is read as a number and rounded; a count of 1 or less adds nothing.
            For i As Integer = 1 To CInt(ToDbl(Strs(1), 0)) - 1
                CW += ColWidths(Col + i)
                Count += 1
            Next
        End If

        CH = rHs(RIndex)

        ' The vertical extension stops at the first row below that is not "Hide".
        For i As Integer = RIndex + 1 To R.Length - 1
            If R(i).Item(Col) = "Hide" Then
                CH += rHs(i)
            Else
                Exit For
            End If
        Next

        Col = Col + Count - 1
        rec.Size = New Size(CW, CH)
        Return rec

    End Function

    ''' <summary>
    ''' Draws one data row. Starting at the print-area left, each visible column (width above 1)
    ''' gets its text in a rectangle inset 1 unit from the top and a right border line, and L moves
    ''' by the previous column's width before each column. Hidden columns are skipped without moving
    ''' L. Afterwards T moves down by the row height, a line is drawn under the row with GridDotPen,
    ''' and MaxRightDrawed records the row's right edge for DrawData.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
        Dim STR As String
        Dim R0 As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        Dim RowIndex As Integer
        Dim RowHeight As Integer
        Dim rec As Rectangle
        Dim L As Integer
        Dim aD As Double
        Dim RData As String
        Dim font As Font = BaseFonts_11

        Dim Nhom As String = CStr(DR.Item("Nhom"))
        With DR
            RowIndex = ToInt(.Item("RowIndex"), 0)
            RowHeight = RowHeights(RowIndex)
            If RowHeight < 0 Then Exit Sub

            L = CInt(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor)
            ' Left border of the row.
            gr.DrawLine(Pens.Black, L, T, L, T + RowHeight)

            ' rec starts empty so that, if the state column is hidden, the next column begins at L
            ' itself.
            rec = New Rectangle(0, 0, 0, 0)

            ' The state column draws only its right border; its width is read from ColWidths(0).
            If ColWidths(sheet.ColIndex_State) > 1 Then
                rec = New Rectangle(L, T, ColWidths(0), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If


            ' RData keeps the raw STT text: the code, name and unit columns below are drawn only
            ' when it is not empty.
            RData = ToStr(.Item("STT"), "")
            If ColWidths(Me.sheet.ColIndex_STT) > 1 Then
                STR = RData
                ' The cell text is parsed into a Range and its value is shown, centred at the top.
                R0.FromStr(1, 1, STR)
                STR = CStr(R0.Value)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_STT), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_STT), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(sheet.ColIndex_MSVT) > 1 Then
                STR = ToStr(.Item("MSVT"), "")
                R0.FromStr(1, 1, STR)
                STR = CStr(R0.Value)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_MSVT), RowHeight - 1)
                If STR <> "" And RData <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopLeft)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_MSVT), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If


            If ColWidths(sheet.ColIndex_TenVT) > 1 Then
                STR = ToStr(.Item("TenVT"), "")
                R0.FromStr(1, 1, STR)
                STR = CStr(R0.Value)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_TenVT), RowHeight - 1)
                If STR <> "" And RData <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopLeft)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_TenVT), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_DVTinh) > 1 Then
                STR = ToStr(.Item("DVTinh"), "")
                R0.FromStr(1, 1, STR)
                STR = CStr(R0.Value)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_DVTinh), RowHeight - 1)
                If STR <> "" And RData <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_DVTinh), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(sheet.ColIndex_KLDonVi) > 1 Then
                STR = ToStr(.Item("KLDonVi"), "")
                ' The value is read as a number and turned back into text, and any '.' becomes
                ' AppMain.Derchar; a value of 0, or text that does not parse, leaves the cell
                ' blank.
                STR = CStr(ToDbl(STR, 0))
                STR = STR.Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_KLDonVi), RowHeight - 1)
                ' KLDonVi, BacHang and HSBacHang are drawn only for rows whose Nhom is not empty.
                If Nhom <> "" And STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_KLDonVi), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_BacHang) > 1 Then
                STR = ToStr(.Item("BacHang"), "")
                R0.FromStr(1, 1, STR)
                STR = CStr(R0.Value)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_BacHang), RowHeight - 1)
                If Nhom <> "" And STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopLeft)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_BacHang), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HSBacHang) > 1 Then
                R0.FromStr(1, 1, ToStr(.Item("HSBacHang"), ""))
                STR = CStr(ToDbl(R0.Value, 0))
                STR = STR.Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HSBacHang), RowHeight - 1)
                If Nhom <> "" And STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HSBacHang), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If


            If ColWidths(sheet.ColIndex_NguonMua) > 1 Then
                ' This column and several below build a new Range from the cell text, while others
                ' reuse R0 through FromStr; both give the parsed cell value.
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("NguonMua"), ""))
                STR = ToStr(R0.Value, "")
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_NguonMua), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopLeft)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_NguonMua), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(sheet.ColIndex_GiaMua) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("GiaMua"), ""))
                ' Right-aligned numeric columns use FormatDouble with 0 decimals.
                STR = FormatDouble(R0.Value, 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_GiaMua), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_GiaMua), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(sheet.ColIndex_TyLeKL) > 1 Then
                R0.FromStr(1, 1, ToStr(.Item("TyLeKL"), ""))
                ' Formatted by ToPercentStr, with '.' swapped for AppMain.Derchar and an exact "0"
                ' left blank.
                STR = ToPercentStr(ToDbl(R0.Value, 0), 0, True)
                STR = STR.Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_TyLeKL), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_TyLeKL), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_PhuongTien) > 1 Then
                STR = ToStr(.Item("PhuongTien"), "")
                R0.FromStr(1, 1, STR)
                STR = CStr(R0.Value)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_PhuongTien), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopLeft)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_PhuongTien), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HSPhuongTien) > 1 Then
                STR = ToStr(.Item("HSPhuongTien"), "")
                R0.FromStr(1, 1, STR)
                STR = CStr(R0.Value)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HSPhuongTien), RowHeight - 1)
                ' The value is read as a number again, so a 0 or an unparseable value leaves the
                ' cell blank.
                STR = CStr(ToDbl(STR, 0))
                STR = STR.Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HSPhuongTien), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_LoaiDuong) > 1 Then
                STR = ToStr(.Item("LoaiDuong"), "")
                R0.FromStr(1, 1, STR)
                STR = CStr(R0.Value)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_LoaiDuong), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopLeft)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_LoaiDuong), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(sheet.ColIndex_CuLy) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("CuLy"), ""))
                STR = CStr(ToDbl(R0.Value, 0))
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_CuLy), RowHeight - 1)
                STR = STR.Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_CuLy), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ' The TongCuLy value is parsed before the width test, and aD holds it as a number.
            R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TongCuLy"), ""))
            aD = ToDbl(R0.Value, 0)
            If ColWidths(Me.sheet.ColIndex_TongCuLy) > 1 Then
                STR = CStr(aD)
                STR = CStr(ToDbl(STR, 0))
                STR = STR.Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_TongCuLy), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_TongCuLy), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            ''''''''''
            If ColWidths(Me.sheet.ColIndex_CuocCoBan) > 1 Then
                R0.FromStr(1, 1, ToStr(.Item("CuocCoBan"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_CuocCoBan), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_CuocCoBan), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_CPKhac) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("CPKhac"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_CPKhac), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_CPKhac), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_ThanhTienVC) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("ThanhTienVC"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_ThanhTienVC), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_ThanhTienVC), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_TongChiPhiVC) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TongChiPhiVC"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_TongChiPhiVC), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_TongChiPhiVC), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If
            '''''''''''''''''''''

            If ColWidths(Me.sheet.ColIndex_TC_DMBocXep) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TC_DMBocXep"), ""))
                ' The cell value is shown as text with '.' swapped, without numeric formatting;
                ' only an exact "0" is left blank.
                STR = ToStr(R0.Value, "").Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_TC_DMBocXep), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_TC_DMBocXep), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_TC_TTBocXep) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TC_TTBocXep"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_TC_TTBocXep), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_TC_TTBocXep), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_TC_DMHaoHut) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TC_DMHaoHut"), ""))
                STR = ToPercentStr(ToDbl(R0.Value, 0), 3, False)
                ' Formatted by ToPercentStr; a result equal to "0%" is left blank.
                If STR = "0%" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_TC_DMHaoHut), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_TC_DMHaoHut), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_TC_TTHaoHut) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TC_TTHaoHut"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_TC_TTHaoHut), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_TC_TTHaoHut), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_TC_TongCP) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TC_TongCP"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_TC_TongCP), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_TC_TongCP), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_GiaVLDenChanCT) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("GiaVLDenChanCT"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_GiaVLDenChanCT), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_GiaVLDenChanCT), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_GiaVLBQDenChanCT) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("GiaVLBQDenChanCT"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_GiaVLBQDenChanCT), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_GiaVLBQDenChanCT), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_DMBocXep) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_DMBocXep"), ""))
                STR = ToStr(R0.Value, "").Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_DMBocXep), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_DMBocXep), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_TTBocXep) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_TTBocXep"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_TTBocXep), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_TTBocXep), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_DMHaoHut) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_DMHaoHut"), ""))
                STR = ToPercentStr(ToDbl(R0.Value, 0), 3, False)
                If STR = "0%" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_DMHaoHut), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_DMHaoHut), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_TTHaoHut) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_TTHaoHut"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_TTHaoHut), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_TTHaoHut), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_HinhThuc) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_HinhThuc"), ""))
                STR = ToStr(R0.Value, "")
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_HinhThuc), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopLeft)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_HinhThuc), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_CuLy) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_CuLy"), ""))
                STR = ToDbl(R0.Value, 0).ToString.Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_CuLy), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_CuLy), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_DM10mDau) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_DM10mDau"), ""))
                STR = ToDbl(R0.Value, 0).ToString.Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_DM10mDau), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_DM10mDau), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_DM10mTiep) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_DM10mTiep"), ""))
                STR = ToDbl(R0.Value, 0).ToString.Replace(".", AppMain.Derchar)
                If STR = "0" Then STR = ""
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_DM10mTiep), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopCenter)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_DM10mTiep), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_ThanhTien) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_ThanhTien"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_ThanhTien), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_ThanhTien), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_HT_CongCP) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("HT_CongCP"), ""))
                STR = FormatDouble(ToDbl(R0.Value, 0), 0)
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_HT_CongCP), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_HT_CongCP), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

            If ColWidths(Me.sheet.ColIndex_GiaVLDenHT) > 1 Then
                R0 = New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("GiaVLDenHT"), ""))
                ' The last column is formatted by FormatGiaVatTu rather than FormatDouble.
                STR = FormatGiaVatTu(ToDbl(R0.Value, 0))
                L = L + rec.Width
                rec = New Rectangle(L, T + 1, ColWidths(Me.sheet.ColIndex_GiaVLDenHT), RowHeight - 1)
                If STR <> "" Then
                    gr.DrawString(STR, font, Brushes.Black, rec, mStringFormats.StrFormatTopRight)
                End If
                rec = New Rectangle(L, T, ColWidths(Me.sheet.ColIndex_GiaVLDenHT), RowHeight)
                gr.DrawLine(Pens.Black, rec.Right, rec.Top, rec.Right, rec.Bottom)
            End If

        End With
        ' T moves to the bottom of the row so the next row starts there, and L becomes the right
        ' edge of the last visible column.
        T = T + RowHeight
        L = L + rec.Width
        ' GridDotPen is dotted in previews and thin solid when printing; _PreView and _Print set
        ' it before drawing.
        gr.DrawLine(GridDotPen, mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor, T, L, T)
        ' DrawData uses this as the right end of the closing line under the page's rows.
        MaxRightDrawed = L

    End Sub

    ''' <summary>
    ''' Draws the data rows whose RowIndex runs from RowIndex1 to RowIndex2 inclusive, starting at
    ''' FromTop, and returns in ContentBottom (ByRef) the y just below the last row. It returns
    ''' False when the range holds no data rows or an exception is reported, and True otherwise.
    ''' </summary>
    Private Function DrawData(ByRef gr As Graphics, ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, _
                              ByVal ColWidths() As Integer, ByRef ContentBottom As Integer, ByVal FromTop As Integer) As Boolean
        Dim R As Integer, T As Integer
        Dim STR As String
        Dim LTB_Width As Integer


        Try

            ' The range filter is built from the two integers; title, labelled block and header
            ' rows are left out, as in _PagesBreak.
            Dim dRs() As DataRow = Me.Data.Select("(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")AND(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            If dRs Is Nothing Then Return False
            If dRs.Length = 0 Then Return False
            T = FromTop
            For i As Integer = 0 To dRs.Length - 1
                Dim dR As DataRow = dRs(i)
                DrawDataRow(gr, dR, T)
            Next
            ContentBottom = T
            ' Closing line under the last row, from just right of the print-area left to
            ' MaxRightDrawed.
            gr.DrawLine(Pens.Black, mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor + 1, T, MaxRightDrawed, T)
            Return True

        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.DrawData")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Public entry point for drawing one page onto gr; it needs BreakIndexs from PagesBreak.
    ''' </summary>
    Public Function Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
        Return _Draw(gr, PageIndex)
    End Function

    ''' <summary>
    ''' Draws page PageIndex in a fixed order: clear, scale, border and page header, then the title
    ''' and labelled block on page 0 only, the column header, the page's data rows, the report
    ''' footer below them and the page footer. PageIndex must be a valid index into BreakIndexs.
    ''' </summary>
    Private Function _Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
        ' The report header is visible on page 0 only.
        Me.ReportHeader.Visible = (PageIndex = 0)
        ' The report footer shows only on the last page, and only when CoInChuKy is set.
        Me.ReportFooter.Visible = Me.CoInChuKy _
                                  And (PageIndex = BreakIndexs.Length - 1)
        gr.Clear(Color.White)
        ' From here on, coordinates are in page units divided by ScaleFactor, which is why
        ' positions taken from PrintSettings are divided by it.
        gr.ScaleTransform(Me.ScaleFactor, Me.ScaleFactor)
        Me.DrawPrintableBorder(gr)
        With Me.PageHeader
            .Top = Me.PageHeaderTop
            .Left = CInt(mEtaPrint.PrintSettings.LeftMargin / ScaleFactor)
            .Width = CInt((mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / ScaleFactor)
            If .Visible Then
                .Draw(gr, PageIndex)
            End If
        End With

        Dim R As Rectangle
        Dim L As Integer, T As Integer, RowH As Integer, R1 As Integer, R2 As Integer
        R = mEtaPrint.PrintSettings.PrintArea
        T = CInt(R.Top / ScaleFactor)
        ' These are the same first-page blocks that _PagesBreak measured, so the rows placed on
        ' this page fit the space it planned.
        If PageIndex = 0 Then
            Draw_TieuDeBang(gr, T)
            Draw_LU(gr, T)
        End If
        Draw_TieuDeCot(gr, T)

        ' ContentArea records the data area, from T to the print-area bottom less the report
        ' footer height when that footer is shown.
        ContentArea.Location = New Point(CInt(mEtaPrint.PrintSettings.PrintArea.Left / ScaleFactor), T)
        ContentArea.Size = New Size(CInt(mEtaPrint.PrintSettings.PrintArea.Width / ScaleFactor), _
                                      CInt((mEtaPrint.PrintSettings.PrintArea.Bottom / ScaleFactor - IIf(Me.ReportFooter.Visible, Me.ReportFooter.Height, 0) - ContentArea.Top)))
        ' Row range for this page: from its start to one before the next page's start, or to
        ' LastRowIndex on the last page. With BreakIndexs {0, 12, 27}, page 1 covers rows 12 to 26
        ' and page 2 covers rows 27 to LastRowIndex.
        R1 = BreakIndexs(PageIndex)
        If BreakIndexs.Length - 1 = PageIndex Then
            R2 = Me.LastRowIndex
        Else
            R2 = BreakIndexs(PageIndex + 1) - 1
        End If
        ' RowH receives the y just below the last data row.
        Me.DrawData(gr, R1, R2, ColWidths, RowH, T)

        With Me.ReportFooter
            ' The report footer starts 12 page units below the data, since 12 is divided by
            ' ScaleFactor before the scale is applied.
            .Top = RowH + CInt(12 / Me.ScaleFactor)
            .Left = CInt(mEtaPrint.PrintSettings.LeftMargin / Me.ScaleFactor)
            .Width = CInt((mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / Me.ScaleFactor)
            If .Visible Then _
             .Draw(gr, PageIndex)
        End With

        With Me.PageFooter
            ' The page header and footer take their positions from PageHeaderTop and PageFooterTop
            ' and span the page width less HorizontalMargin.
            .Top = Me.PageFooterTop
            .Left = CInt(mEtaPrint.PrintSettings.LeftMargin / Me.ScaleFactor)
            .Width = CInt((mEtaPrint.PrintSettings.PageWidth - mEtaPrint.PrintSettings.HorizontalMargin) / Me.ScaleFactor)
            If .Visible Then _
             .Draw(gr, PageIndex)
        End With

    End Function

    'Printings Procedure -----------------------------------------------------
    Private MaxRightDrawed As Integer
    ''' <summary>
    ''' Shared pen for the line under each data row; _PreView or _Print sets its style and width
    ''' before drawing.
    ''' </summary>
    Private GridDotPen As New Pen(Color.Black)

    'Printer Handlers ----------------------------------------------------
    Private PrintingPageIndex As Integer
    ''' <summary>
    ''' Together with PrintingPageIndex, this is the inclusive page range that PrintPage works
    ''' through; _Print sets both.
    ''' </summary>
    Private PrintingToPage As Integer

    Private Sub PrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint

    End Sub

    Private Sub PrintDoc_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings

    End Sub

    ''' <summary>
    ''' Runs once per printed page: draws PrintingPageIndex, then asks for another page while the
    ''' index has not passed PrintingToPage. For the range 1 to 3 it draws pages 1, 2 and 3 and
    ''' stops once the index reaches 4. If Draw throws, the error is reported and HasMorePages keeps
    ''' its default False, so printing ends.
    ''' </summary>
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        Try

            Draw(e.Graphics, PrintingPageIndex)
            PrintingPageIndex += 1
            e.HasMorePages = PrintingPageIndex <= PrintingToPage
        Catch ex As Exception
            mEEr.Report(ex, "cGTB.PrintDoc_PrintPage")
        End Try

    End Sub

    Private Sub PrintDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint

    End Sub

    Public Overrides Function PreView(Optional ByVal iPageIndex As Integer = -1) As System.Drawing.Bitmap
        Return _PreView(iPageIndex)
    End Function

    Private Function _PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
        Try
            ' -1 means the current PageIndex.
            If iPageIndex = -1 Then iPageIndex = Me.PageIndex
            Dim bm As New Bitmap(mEtaPrint.PrintSettings.PageWidth, mEtaPrint.PrintSettings.PageHeight)
            Dim g As Graphics
            g = Graphics.FromImage(bm)
            ' Dotted grid lines, 1 unit wide, for the screen.
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            GridDotPen.Width = 1
            Draw(g, iPageIndex)
            g.Dispose()
            ' A new bitmap is made on each call, and the caller owns it.
            Return bm
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.PreView")
            ' After a reported error no image is returned.
            Return Nothing
        End Try

    End Function

    Public Overrides Function Print() As Boolean
        Return _Print()
    End Function

    ''' <summary>
    ''' Works out the page range from the printer settings. Selection and CurrentPage both print
    ''' only the current page. SomePages takes FromPage and ToPage, the dialog's page numbers from 1,
    ''' less one. A negative start prints the current page only. Otherwise ToPage is held between FromPage and
    ''' the last page. Returns True once Print returns; if an error is reported, returns False.
    ''' </summary>
    Private Function _Print() As Boolean
        Dim FromPage As Integer
        Dim ToPage As Integer
        Try

            Dim C As Integer, R As Integer

            FromPage = 0
            ToPage = 0
            ' The print range and page numbers read below come from these settings.
            Me.PrintDoc.PrinterSettings = mEtaPrint.PrintSettings.ToPrinterSettings

            Select Case Me.PrintDoc.PrinterSettings.PrintRange
                Case Printing.PrintRange.AllPages
                    FromPage = 0
                    ToPage = Me.PageCount - 1
                Case Printing.PrintRange.Selection
                    FromPage = Me.PageIndex
                    ToPage = Me.PageIndex
                Case Printing.PrintRange.CurrentPage
                    FromPage = Me.PageIndex
                    ToPage = Me.PageIndex
                Case Printing.PrintRange.SomePages
                    FromPage = Me.PrintDoc.PrinterSettings.FromPage - 1
                    ToPage = Me.PrintDoc.PrinterSettings.ToPage - 1
            End Select
            ' Printing uses a solid pen 0.25 units wide, thinner than the dotted preview line.
            GridDotPen.DashStyle = Drawing2D.DashStyle.Solid
            GridDotPen.Width = 0.25

            If FromPage < 0 Then
                Me.PrintingPageIndex = Me.PageIndex
                Me.PrintingToPage = Me.PageIndex

            Else
                If ToPage < FromPage Then ToPage = FromPage
                If ToPage > Me.PageCount - 1 Then ToPage = Me.PageCount - 1
                Me.PrintingPageIndex = FromPage
                Me.PrintingToPage = ToPage
            End If
            ' PrintDoc.Print raises the print events, including PrintPage once per page, which
            ' draws the range chosen here.
            Me.PrintDoc.Print()

            Return True

        Catch ex As Exception
            mEEr.Report(ex, "prVatLieu_CuocOto.Print")
        End Try

    End Function

End Class
End Namespace
