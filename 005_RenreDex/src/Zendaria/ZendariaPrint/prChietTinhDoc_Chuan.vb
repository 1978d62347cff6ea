' Lays out and renders a paged printout of a DataTable whose rows carry a Nhom tag, a RowIndex and
' a Height, drawing onto GDI+ surfaces for preview bitmaps and for a PrintDocument. The
' constructor restores Data and ColWidths from a StringHash and binds to the GridChietTinh on the
' main form, whose BangChietTinh supplies column indexes, rounding digits and grid widths.
' PagesBreak must run before any Draw call: it can recompute ColWidths, then fills RowHeights and
' BreakIndexs, and Draw uses those to pick each page's row range. Each page draws the 'TH' rows on
' page 0 only, the first 'CH' row on every page, then the data rows through DrawData and
' DrawDataRow. Print turns the printer dialog's range into PrintingPageIndex and PrintingToPage,
' and PrintDoc_PrintPage draws one page per event until that range is used up.
Imports MiraLio
Imports MiraLio.ZendariaData
Imports MiraLio.WelroVan
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports BrameNix.Converts
Imports FenveVia.Compression.CompressFuns
Imports RenreDex.EtaMDB.MDBFunctions
Namespace Zendaria.ZendariaPrint
Public Class prChietTinhDoc_Chuan
    Inherits cPrintBase
    ''' <summary>
    ''' Source grid bound in MakeNew; every column index, rounding setting and grid column width
    ''' used for layout and drawing is read from its BangChietTinh.
    ''' </summary>
    Private gChietTinh As GridChietTinh
    ''' <summary>
    ''' Copied once in MakeNew and passed to DrawDataRow, which blanks the MSVT cell text when it is
    ''' False but still draws the cell.
    ''' </summary>
    Private HienMSVT As Boolean = False
    Private Round_LamTronGia As Integer = 0
    ''' <summary>
    ''' RowIndex of the first row on each page, in ascending order; its length is the page count
    ''' that PagesBreak returns, and page p covers BreakIndexs(p) up to BreakIndexs(p + 1) - 1, with
    ''' the last page running to LastRowIndex.
    ''' </summary>
    Private BreakIndexs() As Integer
    ''' <summary>
    ''' Height of each row by RowIndex, sized to LastRowIndex + 1 by _PagesBreak; the header draw
    ''' methods write it in page-break mode, and DrawDataRow reads it to size and skip rows.
    ''' </summary>
    Private RowHeights() As Integer

    ''' <summary>
    ''' Per-column minimum print widths, by grid column index; _PagesBreak replaces this array on
    ''' every run before calling AutoColWidths, so the values set there are the ones that reach the
    ''' layout.
    ''' </summary>
    Friend MinColWidths() As Integer = {0, 36, 65, 0, 100, 55, 75, 65, 55, 85, 0, 0, 0, 0, 0, 0}
    Public Sub New(Optional ByVal iSH As StringHash = Nothing)
        MyBase.New()
        MakeNew(iSH)
    End Sub
    ''' <summary>
    ''' With no StringHash, Data and ColWidths stay Nothing and must be assigned before PagesBreak;
    ''' otherwise Data is decompressed from the "Data" entry and parsed into a DataTable, and
    ''' ColWidths is parsed from "ColWidths".
    ''' </summary>
    Private Sub MakeNew(Optional ByVal iSH As StringHash = Nothing)
        If iSH Is Nothing Then
            Data = Nothing
            ColWidths = Nothing
        Else
            Data = Str2DataTable(DeCompressString(iSH.Item("Data", "")))
            ColWidths = Str2IntArray(iSH.Item("ColWidths", ""))
        End If
        ' Reaches into the main form's editor for the live grid, so the form must already hold
        ' that control tree; the settings below are the grid's values at construction time.
        gChietTinh = Form1.UMainContents1.UHMEditor1.UDuThau1.GridChietTinh1
        Round_LamTronGia = gChietTinh.BangChietTinh.Round_DonGia
        HienMSVT = gChietTinh.BangChietTinh.HienMSVT
        ' All three sections start hidden; _Draw later sets ReportFooter.Visible for each page it
        ' draws.
        Me.ReportHeader.Visible = False
        Me.GroupHeader.Visible = False
        Me.ReportFooter.Visible = False
    End Sub
    ''' <summary>
    ''' Fills GroupHeader from a GridGiaMQT: the column names from 0 to ColIndex_LoaiHP, then one
    ''' row whose first three values are 0, the grid's row 3 height and an empty string, followed by
    ''' each header text tagged with sp_iCell and "1;1". For ColIndex_LoaiHP = 5 there are 6 names
    ''' and Values has 9 slots, with indexes 3 to 8 holding the headers.
    ''' </summary>
    Private Sub CreatGroupHeader(ByVal gChietTinh As GridGiaMQT)
        Try
            With gChietTinh
                Dim HeaderText(.ColIndex_LoaiHP) As String
                For i As Integer = 0 To HeaderText.Length - 1
                    HeaderText(i) = .Data.Columns(i).ColumnName
                Next i
                Dim Values(HeaderText.Length + 1 + 1) As Object
                Values(0) = 0
                Values(1) = gChietTinh.RowHeights(3)
                Values(2) = ""
                For i As Integer = 0 To HeaderText.Length - 1
                    Values(i + 3) = .txt_ColHeaders(i) & sp_iCell & "1;1"
                Next i
                With Me.GroupHeader
                    .CreateData(HeaderText)
                    .RowAdd(Values)
                End With
            End With
        Catch ex As Exception
            mEEr.Report(ex, "prNhanCong_GiaVL.CreatGroupHeader", "", Nothing)
        End Try
    End Sub
    Public Overrides Function PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Return _PagesBreak(ReAutoCelWidth)
    End Function
    ''' <summary>
    ''' Measures on an off-screen page-sized bitmap, so the heights share the unscaled units that
    ''' _Draw uses after its ScaleTransform. Only rows whose Nhom is neither 'TH' nor 'CH' are
    ''' paginated, in RowIndex order, and each one is placed by looking ahead at the height of the
    ''' next row. The result is the page count, or 0 when there are no such rows or an exception is
    ''' reported.
    ''' </summary>
    Private Function _PagesBreak(Optional ByVal ReAutoCelWidth As Boolean = True) As Integer
        Dim ContentArea As Rectangle
        Try
            MinColWidths = New Integer() {0, 38, 83, 55, 100, 55, 73, 60, 45, 80, 0, 0, 0, 0, 0, 0}
            ' Cleared so that the ReDim Preserve below builds the page list from scratch on every
            ' run.
            BreakIndexs = Nothing
            Dim PrintArea As Rectangle = mZendariaPrint.PrintSettings.PrintArea
            Dim B As New Bitmap(mZendariaPrint.PrintSettings.PageWidth, mZendariaPrint.PrintSettings.PageHeight)
            Dim gr As Graphics = Graphics.FromImage(B)

            Dim drNhanCong() As DataRow = Me.Data.Select("(Nhom<>'TH')AND(Nhom<>'CH')", "RowIndex")
            If drNhanCong Is Nothing Then Return 0
            If drNhanCong.Length = 0 Then Return 0
            Dim Height As Integer
            Dim RowIndex As Integer = 0
            Dim ThanhPhan As String
            Dim JJ As Integer = 0
            Dim IsBreak As Boolean = True
            ' A fresh array of zeros; entries are filled only for rows that get measured here or
            ' by the header methods.
            ReDim Me.RowHeights(Me.LastRowIndex)
            ' Widths are set before any measuring because the wrapped height of ThanhPhanHP
            ' depends on that column's width.
            If ReAutoCelWidth Then Me.ColWidths = AutoColWidths(Me.Data, gChietTinh.BangChietTinh.ColWidths, MinColWidths)
            ' In page-break mode the two header methods measure, record their heights in
            ' RowHeights and advance Top through ByRef, so the first page's rows start below both
            ' header blocks.
            Dim Top As Integer = PrintArea.Top / ScaleFactor
            Draw_TieuDeBang(gr, Top, True)
            Draw_TieuDeCot(gr, Top, True)
            ReportFooter.Visible = False

            ContentArea.Location = New Point(PrintArea.Left / ScaleFactor, Top)

            ' The bottom is the print-area bottom minus ReportFooterHeight on every page. With
            ' PrintArea.Bottom 1100, ScaleFactor 1, ReportFooterHeight 100 and Top 200, the height
            ' is 800 and ContentArea.Bottom is 1000.
            ContentArea.Size = New Size(PrintArea.Width / ScaleFactor, (PrintArea.Bottom / ScaleFactor) - Me.ReportFooterHeight - ContentArea.Top)
            For i As Integer = 0 To drNhanCong.Length - 1
                With drNhanCong(i)
                    RowIndex = .Item("RowIndex")
                    Height = .Item("Height")
                    ' A row with a negative stored Height is passed over completely: it gets no
                    ' RowHeights entry, cannot open a page and runs no overflow check.
                    If Height >= 0 Then
                        ' IsBreak starts True, so the first row that is kept opens page 0;
                        ' afterwards it is set only by an overflow found in the look-ahead below.
                        If IsBreak Then
                            .Item("MoreInfo") = "Break"
                            ' The array grows by one slot per page; JJ was already advanced when
                            ' the overflow was detected.
                            ReDim Preserve Me.BreakIndexs(JJ)
                            Me.BreakIndexs(JJ) = RowIndex
                            IsBreak = False
                            ' Later pages start over at the print-area top and redraw only the
                            ' column header to advance Top, because _Draw draws the 'TH' block on
                            ' page 0 only.
                            If i > 0 Then
                                ContentArea.Location = New Point(ContentArea.Left, (PrintArea.Top / ScaleFactor) + Me.GroupHeaderHeight)
                                ContentArea.Size = New Size(PrintArea.Width / ScaleFactor, (PrintArea.Bottom / ScaleFactor) - Me.ReportFooterHeight - ContentArea.Top)
                                Top = PrintArea.Top / ScaleFactor
                                Draw_TieuDeCot(gr, Top)
                            End If
                        Else
                            ' The page marker is written back into Data: "Break" on a page's first
                            ' row and empty on every other kept row.
                            .Item("MoreInfo") = ""
                        End If
                        ' When the text before the first sp_iCell separator is non-empty, the
                        ' measured wrapped height (column width minus 3, capped at 300 tall)
                        ' replaces the stored Height, even if it is smaller.
                        ThanhPhan = .Item("ThanhPhanHP")
                        If ThanhPhan <> "" Then
                            ThanhPhan = Split(ThanhPhan, sp_iCell)(0)
                            If ThanhPhan <> "" Then
                                Height = gr.MeasureString(ThanhPhan, mFonts.BaseFonts_Base, New SizeF(Me.ColWidths(gChietTinh.BangChietTinh.ColIndex_ThanhPhanHP) - 3, 300)).Height
                            End If
                        End If
                        If Height < Me.DefaultRowHeight Then Height = Me.DefaultRowHeight
                        ' The height after the DefaultRowHeight floor is recorded; _Draw later
                        ' uses it through DrawDataRow.
                        Me.RowHeights(RowIndex) = Height
                        Top += Height
                        ' Look-ahead: the next row's height is worked out the same way, and if it
                        ' would reach ContentArea.Bottom the next kept row opens a new page. With
                        ' Top 980, a next height of 25 and a bottom of 1000, 1005 >= 1000 sets the
                        ' break.
                        If i < drNhanCong.Length - 1 Then
                            Height = drNhanCong(i + 1).Item("Height")
                            If Height >= 0 Then
                                ThanhPhan = drNhanCong(i + 1).Item("ThanhPhanHP")
                                If ThanhPhan <> "" Then
                                    ThanhPhan = Split(ThanhPhan, sp_iCell)(0)
                                    If ThanhPhan <> "" Then
                                        Height = gr.MeasureString(ThanhPhan, mFonts.BaseFonts_Base, New SizeF(Me.ColWidths(gChietTinh.BangChietTinh.ColIndex_ThanhPhanHP) - 3, 300)).Height
                                    End If
                                End If
                                If Height < Me.DefaultRowHeight Then Height = Me.DefaultRowHeight
                                If Top + Height >= ContentArea.Bottom Then
                                    JJ += 1
                                    IsBreak = True
                                End If
                            Else
                                ' A next row with a negative Height is tested at DefaultRowHeight;
                                ' it is skipped on its own turn, so the break flag carries to the
                                ' following kept row.
                                If Top + Me.DefaultRowHeight >= ContentArea.Bottom Then
                                    JJ += 1
                                    IsBreak = True
                                End If
                            End If
                        ElseIf Top + Me.DefaultRowHeight >= ContentArea.Bottom Then
                            JJ += 1
                            IsBreak = True
                        End If
                    End If
                End With
            Next
            gr.Dispose()
            B.Dispose()
            ' When every selected row has a negative Height, BreakIndexs stays Nothing and this
            ' line throws, which the handler turns into a page count of 0.
            Return Me.BreakIndexs.Length
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.PagesBreak", "", Nothing)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Gives False when there is a single page; a reported exception also gives False.
    ''' </summary>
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
    ''' Chooses the cell type and rounding digits that ColumnAutoWith measures with: DinhMuc and
    ''' HeSo use 4 digits and DonGia and ThanhTien use 0, all as "StringDouble", and every other
    ''' column is "FormulaString". Round_Digits is reset first so that no earlier call's value
    ''' carries over.
    ''' </summary>
    Private Function GetColumnType(ByVal ColumnIndex As Integer, ByRef Round_Digits As Byte) As String
        Dim Type As String
        Dim BChiet As cBaseChietTinh = gChietTinh.BangChietTinh
        Round_Digits = 0

        Select Case ColumnIndex
            Case BChiet.ColIndex_DinhMuc, BChiet.ColIndex_HeSo
                Round_Digits = 4
                Type = "StringDouble"
            Case BChiet.ColIndex_DonGia, BChiet.ColIndex_ThanhTien
                Round_Digits = 0
                Type = "StringDouble"
            Case Else
                Type = "FormulaString"
        End Select
        Return Type
    End Function
    ''' <summary>
    ''' Builds one print width per grid column, then fits the total to the print-area width. When
    ''' there is spare room, every column grows by its share of one eighth of it and ThanhPhanHP
    ''' also takes the other seven eighths. With ContentWidth 800 and TotalWidth 640, Space is 160,
    ''' a 64-wide column becomes 66, and ThanhPhanHP gets 140 more beyond its own share. On error
    ''' the grid widths are returned unchanged.
    ''' </summary>
    Friend Function AutoColWidths(ByVal Data As DataTable, ByVal GridColWidths() As Integer, ByVal MinColWidths() As Integer) As Integer()
        Try
            Dim ContentWidth As Integer = CInt(mZendariaPrint.PrintSettings.PrintArea.Width / ScaleFactor)
            Dim ContentHeight As Integer = CInt(mZendariaPrint.PrintSettings.PrintArea.Height / ScaleFactor)

            Dim CW(GridColWidths.Length - 1) As Integer
            Dim Round_Digits As Byte = 0
            Dim TotalWidth As Integer = 0
            Dim Type As String
            Dim ColIndex_ThanhPhanHP As Integer = gChietTinh.BangChietTinh.ColIndex_ThanhPhanHP
            For i As Integer = 0 To CW.Length - 1
                ' Grid widths below 3 leave a print width of 0, which the draw methods treat as a
                ' hidden column that takes no space; such columns also stay out of TotalWidth.
                If GridColWidths(i) <= 1 Then
                Else
                    If GridColWidths(i) < 3 Then
                        CW(i) = 0
                    Else
                        Type = GetColumnType(i, Round_Digits)
                        ' The measured width is raised to the column's minimum before it is added
                        ' to TotalWidth, so MinColWidths needs at least as many entries as
                        ' GridColWidths.
                        CW(i) = Me.ColumnAutoWith(i, Type, MinColWidths(i), Round_Digits, "", "", 6)
                        If CW(i) < MinColWidths(i) Then CW(i) = MinColWidths(i)
                        TotalWidth += CW(i)
                    End If
                End If
            Next
            Dim Space As Integer = ContentWidth - TotalWidth
            If Space > 0 Then
                Dim KC As Integer = 8

                For i As Integer = 0 To CW.Length - 1
                    CW(i) += CW(i) * Space / TotalWidth / KC
                Next
                ' Because this adds to a column that already took its share in the loop, the new
                ' widths add up to about the print-area width, give or take integer rounding.
                CW(ColIndex_ThanhPhanHP) += (KC - 1) * Space / KC
            Else
                ' When the columns are already too wide, only ThanhPhanHP shrinks, by the whole
                ' overflow, and never below its minimum, so the table can still end up wider than
                ' the print area. With Space -50 and ThanhPhanHP at 200, it becomes 150.
                CW(ColIndex_ThanhPhanHP) += Space
                If CW(ColIndex_ThanhPhanHP) < MinColWidths(ColIndex_ThanhPhanHP) Then CW(ColIndex_ThanhPhanHP) = MinColWidths(ColIndex_ThanhPhanHP)
            End If
            Return CW
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.AutoColWidths", "", Nothing)
            Return GridColWidths
        End Try
    End Function


    ''' <summary>
    ''' Draws the rows whose Nhom is 'TH' as blocks spanning the whole table width W, the sum of
    ''' ColWidths, and advances T by each block's height. In page-break mode the stored Height seeds
    ''' RowHeights; otherwise RowHeights is read. Rows with non-empty text are measured again on
    ''' every call, so layout and drawing advance T by the same amount.
    ''' </summary>
    Private Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer, Optional ByVal InPageBreak As Boolean = False)
        Dim drTieuDeBang() As DataRow = Me.Data.Select("(Nhom='TH')", "RowIndex")

        Dim Text As String
        Dim H As Integer
        Dim W As Integer
        For i As Integer = 0 To Me.ColWidths.Length - 1
            W += Me.ColWidths(i)
        Next
        Dim Left As Integer = mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor

        Dim RowIndex As Integer
        For i As Integer = 0 To drTieuDeBang.Length - 1
            With drTieuDeBang(i)
                RowIndex = .Item("RowIndex")
                If InPageBreak Then
                    H = .Item("Height")
                    Me.RowHeights(RowIndex) = H
                Else

                    H = Me.RowHeights(RowIndex)
                End If

                Text = .Item("STT")
                Dim R As New Range(-1, -1, 0, 0)
                ' The STT cell carries its own formatting, which Range.FromStr parses into the
                ' value, font and string format used below.
                R.FromStr(1, 1, Text)
                Text = R.Value
                If Text <> "" Then
                    H = gr.MeasureString(Text, R.Font, New SizeF(W - 3, 100), R.StringFormat).Height

                    ' Minimum heights: 26 for RowIndex 0 and 20 for RowIndex 1 and 2; other rows
                    ' keep their measured height.
                    If RowIndex = 0 Then
                        If H < 26 Then H = 26
                    ElseIf RowIndex = 1 Then
                        If H < 20 Then H = 20
                    ElseIf RowIndex = 2 Then
                        If H < 20 Then H = 20
                    End If
                    ' Text is drawn inset 3 to the right and 1 down inside the block, matching the
                    ' W - 3 width it was measured at.
                    Dim bRect As Rectangle = New Rectangle(Left + 3, T + 1, W - 3, H - 2)
                    gr.DrawString(Text, R.Font, New SolidBrush(Color.Black), bRect, R.StringFormat)

                End If
                Dim Default_Rect As Rectangle = New Rectangle(Left, T, W, H)
                T += H
            End With
        Next
    End Sub
    ''' <summary>
    ''' Only the first 'CH' row is used as the column header. In page-break mode its height is the
    ''' tallest wrapped bold text among columns 0 to ColIndex_ThanhTien, at least 24, and is stored
    ''' in RowHeights; otherwise the stored height is read. It then draws a filled, centred,
    ''' bordered cell for each visible column and advances T.
    ''' </summary>
    Private Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer, Optional ByVal InPageBreak As Boolean = False)
        Dim dr() As DataRow = Me.Data.Select("(Nhom='CH')", "RowIndex")
        If dr Is Nothing Then Return
        If dr.Length = 0 Then Return
        Dim R As New Range(-1, -1, 0, 0)
        Dim rect As Rectangle
        With dr(0)
            Dim RowIndex As Integer = .Item("RowIndex")
            Dim Height As Integer
            If InPageBreak Then

                Height = .Item("Height")
                Dim W As Integer
                For J As Integer = 0 To gChietTinh.BangChietTinh.ColIndex_ThanhTien
                    Dim Text As String = .Item(J)

                    R.FromStr(1, 1, Text)
                    Text = R.Value
                    If Text <> "" Then
                        Height = gr.MeasureString(Text, mFonts.BaseFonts_BaseBold, New SizeF(ColWidths(J), 100), mStringFormats.StrFormatMiddleCenter).Height
                        ' W holds the running maximum of the measured heights, and it replaces
                        ' Height once the loop ends.
                        If Height > W Then W = Height

                    End If
                Next
                Height = W

                If Height < 24 Then Height = 24
                RowHeights(RowIndex) = Height
            Else
                Height = Me.RowHeights(RowIndex)
            End If
            Dim Left As Integer = mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor
            gr.DrawLine(Pens.Black, Left, T, Left, T + Height)

            For J As Integer = 0 To gChietTinh.BangChietTinh.ColIndex_ThanhTien

                ' Columns of width 0 or less are skipped without moving Left, so hidden columns
                ' leave no gap.
                If ColWidths(J) <= 0 Then
                Else
                    Dim Text As String = .Item(J)

                    R.FromStr(1, 1, Text)
                    Text = R.Value
                    rect = New Rectangle(Left, T + 1, ColWidths(J), Height - 1)
                    gr.FillRectangle(AppMain.Brush_ColTitleBG, New Rectangle(Left + 1, T + 1, ColWidths(J) - 1, Height - 1))

                    gr.DrawString(Text, mFonts.BaseFonts_BaseBold, New SolidBrush(Color.Black), rect, mStringFormats.StrFormatMiddleCenter)
                    rect = New Rectangle(Left, T, ColWidths(J), Height)
                    gr.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)

                    Left += rect.Width
                End If
            Next
            ' rect still holds the last visible column's cell, so these lines close the header's
            ' top and bottom edges from the print-area left to the final Left.
            gr.DrawLine(Pens.Black, mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor, rect.Top, Left, rect.Top)
            gr.DrawLine(Pens.Black, mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor, rect.Bottom, Left, rect.Bottom)
            T += Height
        End With
    End Sub
    ''' <summary>
    ''' Pen for the separator under ordinary data rows; _PreView makes it dotted and 1 wide and
    ''' _Print makes it solid and 0.25 wide, so it keeps whichever style was set last.
    ''' </summary>
    Dim GridDotPen As New Pen(Color.Black)
    ''' <summary>
    ''' Draws one data row across the fixed column order State, STT, MSCV, MSVT, ThanhPhanHP,
    ''' DVTinh, DinhMuc, DonGia, HeSo, ThanhTien, skipping columns of width 0 or less. Before each
    ''' visible cell, Left advances by the previous cell's width. The row's Nhom picks its font, and
    ''' its RowHeights entry gives its height; T moves down by that height unless the row returns
    ''' early.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer, Optional ByVal HienMSVT As Boolean = False, Optional ByVal IsLastRow As Boolean = False)
        Dim Text As String
        Dim RowIndex As Integer
        Dim DVTinh As String
        Dim bRect As Rectangle
        Dim Height As Integer
        Dim ColIndex As Integer
        Dim Left As Integer
        Dim R As New Range(-1, -1, 0, 0)
        Dim Font As Font = mFonts.BaseFonts_Base
        Dim VLChinh As Boolean = False
        Dim GroupBrush As New SolidBrush(AppMain.Color_GroupBG)
        Dim FillBrush As New SolidBrush(Color.White)

        Dim Nhom As String = DR.Item("Nhom")

        ' Group, machine and cost-summary rows are drawn in the bold 10 font and TongCP in the
        ' bold base font; the '#' check further down can still switch the font.
        If Nhom = "NhomVLC" Or Nhom = "NhomVLP" Or Nhom = "NhomNC" Or Nhom = "NhomM" Or Nhom = "HSCP:hsTTPK" Then
            Font = mFonts.BaseFonts_10Bold
        ElseIf Nhom = "M" Then
            Font = mFonts.BaseFonts_10Bold
        ElseIf Nhom = "TongCP" Then
            Font = mFonts.BaseFonts_BaseBold
        ElseIf Nhom = "CPTruocThue" Or Nhom = "CPSauThue" Then
            Font = mFonts.BaseFonts_10Bold
        ElseIf Nhom = "BuGia" Then
            ' 'BuGia' rows return without drawing or moving T unless HienChiTietBuGia is set, so
            ' the rows after them move up while _PagesBreak still counted their height.
            If gChietTinh.BangChietTinh.HienChiTietBuGia Then
            Else
                Return
            End If
        End If
        DVTinh = DR.Item("DVTinh")
        With DR
            RowIndex = .Item("RowIndex")
            Height = Me.RowHeights(RowIndex)
            ' A negative recorded height skips the row without moving T.
            If Height < 0 Then
                Return
            End If
            Left = mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor
            gr.DrawLine(Pens.Black, Left, T, Left, T + Height)

            ' A zero-sized start rectangle makes the first visible cell's Left += bRect.Width add
            ' nothing.
            bRect = New Rectangle(0, 0, 0, 0)
            '***Nền cho STT-DonVi
            If Nhom = "TH" Then
                '----Không xử lý-----

            ElseIf Nhom = "CH" Then
                ' 'CH' rows get the column-title background, 'TH' rows keep white, and other rows
                ' are shaded below by the MSCV prefix.
                FillBrush = AppMain.Brush_ColTitleBG
            Else
                ' An MSCV that starts with '#' after trimming marks the row for the group
                ' background, the bold 10 font and a full-width GridPen line underneath.
                VLChinh = ToStr(.Item("MSCV"), "").Trim.StartsWith("#")
                If VLChinh Then

                    FillBrush = GroupBrush
                    Font = mFonts.BaseFonts_10Bold
                Else
                    FillBrush = Brushes.White
                End If
            End If
            '****Thông tin chi tiết (Không kể các dòng Tiêu đề cột)************************
            '-----Trạng thái
            ColIndex = gChietTinh.BangChietTinh.ColIndex_State
            ' The state column gets only a background and a right border, with no text.
            If ColWidths(ColIndex) > 0 Then
                bRect = New Rectangle(Left, T, ColWidths(0), Height)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If

            ' ****************STT*******************
            ColIndex = gChietTinh.BangChietTinh.ColIndex_STT
            If ColWidths(ColIndex) > 0 Then

                Text = .Item("STT")

                R.FromStr(1, 1, Text)

                Text = R.Value
                ' An STT of "-7" prints blank, and "0" is not drawn at all.
                If Text = "-7" Then
                    Text = ""
                End If
                Left += bRect.Width
                ' Text is drawn in a rectangle one pixel lower and shorter; it is rebuilt at full
                ' height afterwards so the right border covers the whole row.
                bRect = New Rectangle(Left, T + 1, ColWidths(ColIndex), Height - 1)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))

                If Text <> "0" Then

                    gr.DrawString(Text, Font, Brushes.Black, bRect, mStringFormats.StrFormatTopCenter)
                End If
                bRect = New Rectangle(Left, T, ColWidths(ColIndex), Height)
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If

            '****Mã Hiệu-***************************************************************
            ColIndex = gChietTinh.BangChietTinh.ColIndex_MSCV

            If ColWidths(ColIndex) > 0 Then

                Text = .Item("MSCV")
                If Text <> "" Then
                    R.FromStr(1, 1, Text)
                    Text = R.Value
                End If

                Left += bRect.Width

                bRect = New Rectangle(Left, T + 1, ColWidths(ColIndex), Height - 1)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))

                If Text <> "" Then

                    gr.DrawString(Text, Font, Brushes.Black, bRect, mStringFormats.StrFormatTopLeft)
                End If
                bRect = New Rectangle(Left, T, ColWidths(ColIndex), Height)
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If
            '****Mã Vật tư***************************************************************
            ColIndex = gChietTinh.BangChietTinh.ColIndex_MSVT
            If ColWidths(ColIndex) > 0 Then

                Text = .Item("MSVT")
                R.FromStr(1, 1, Text)
                Text = R.Value
                ' The MSVT value is parsed but blanked unless HienMSVT, and the empty cell is
                ' still filled and bordered.
                If Not HienMSVT Then
                    Text = ""
                End If
                Left += bRect.Width

                bRect = New Rectangle(Left, T + 1, ColWidths(ColIndex), Height - 1)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))

                If Text <> "" Then

                    gr.DrawString(Text, Font, Brushes.Black, bRect, mStringFormats.StrFormatTopLeft)
                End If
                bRect = New Rectangle(Left, T, ColWidths(ColIndex), Height)
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If
            '****ThanhPhanHP***************************************************************
            ColIndex = gChietTinh.BangChietTinh.ColIndex_ThanhPhanHP
            If ColWidths(ColIndex) > 0 Then

                Text = .Item("ThanhPhanHP")
                R.FromStr(1, 1, Text)
                Text = R.Value
                Left += bRect.Width
                bRect = New Rectangle(Left, T + 1, ColWidths(ColIndex), Height - 1)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))

                If Text <> "" Then
                    ' When DVTinh is "GTGT", the ThanhPhanHP text uses BaseFonts_11 aligned
                    ' top-left; every other row is aligned middle-left in the row font.
                    If DVTinh = "GTGT" Then
                        gr.DrawString(Text, mFonts.BaseFonts_11, Brushes.Black, bRect, mStringFormats.StrFormatTopLeft)
                    Else
                        gr.DrawString(Text, Font, Brushes.Black, bRect, mStringFormats.StrFormatMiddleLeft)
                    End If
                End If
                bRect = New Rectangle(Left, T, ColWidths(ColIndex), Height)
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If
            '****DVTinh***************************************************************
            ColIndex = gChietTinh.BangChietTinh.ColIndex_DVTinh
            If ColWidths(ColIndex) > 0 Then

                Text = DVTinh
                R.FromStr(1, 1, Text)
                Text = R.Value
                Left += bRect.Width

                bRect = New Rectangle(Left, T + 1, ColWidths(ColIndex), Height - 1)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))

                If Text <> "" Then

                    gr.DrawString(Text, Font, Brushes.Black, bRect, mStringFormats.StrFormatTopCenter)
                End If
                bRect = New Rectangle(Left, T, ColWidths(ColIndex), Height)
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If
            '****DinhMuc***************************************************************
            ColIndex = gChietTinh.BangChietTinh.ColIndex_DinhMuc

            If ColWidths(ColIndex) > 0 Then

                Text = .Item("DinhMuc")
                R.FromStr(1, 1, Text)
                Text = R.Value
                Left += bRect.Width
                bRect = New Rectangle(Left, T + 1, ColWidths(ColIndex), Height - 1)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))

                ' DinhMuc values ending in "%" print as stored; anything else is parsed, taken as
                ' 0 if it does not parse, and formatted with Round_DinhMuc digits.
                If Not Text.EndsWith("%") Then
                    Text = FormatDouble(ToDbl(Text, 0), Me.gChietTinh.BangChietTinh.Round_DinhMuc, False, True)
                End If
                If Text <> "" Then
                    gr.DrawString(Text, Font, Brushes.Black, bRect, mStringFormats.StrFormatTopRight)
                End If
                bRect = New Rectangle(Left, T, ColWidths(ColIndex), Height)
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If
            '****DonGia***************************************************************
            ColIndex = gChietTinh.BangChietTinh.ColIndex_DonGia
            If ColWidths(ColIndex) > 0 Then

                Text = .Item("DonGia")
                R.FromStr(1, 1, Text)
                Text = R.Value
                Left += bRect.Width
                bRect = New Rectangle(Left, T + 1, ColWidths(ColIndex), Height - 1)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))
                ' Amounts of 1000 or more print with no decimals; smaller ones get one decimal,
                ' and a trailing decimal separator followed by 0 is removed, so 12.0 prints as
                ' "12" while 12.5 keeps its decimal.
                If ToDbl(Text, 0) >= 1000 Then
                    Text = FormatDouble(ToDbl(Text, 0), 0, False, True)
                Else
                    Text = FormatDouble(ToDbl(Text, 0), 1, False, True)
                    If Text.EndsWith(AppMain.Derchar & "0") Then
                        Text = Text.Replace(AppMain.Derchar & "0", "")
                    End If
                End If
                If Text <> "" Then

                    gr.DrawString(Text, Font, Brushes.Black, bRect, mStringFormats.StrFormatTopRight)
                End If
                bRect = New Rectangle(Left, T, ColWidths(ColIndex), Height)
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If
            '****HeSo***************************************************************
            ColIndex = gChietTinh.BangChietTinh.ColIndex_HeSo
            If ColWidths(ColIndex) > 0 Then

                Text = .Item("HeSo")
                R.FromStr(1, 1, Text)
                Text = R.Value
                Left += bRect.Width
                bRect = New Rectangle(Left, T + 1, ColWidths(ColIndex), Height - 1)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))

                If Text <> "" Then
                    ' A HeSo of exactly 1 is left blank, 0 prints as "0", and any other value uses
                    ' Round_HeSo digits; an empty cell draws nothing.
                    If ToDbl(Text, 0) = 1 Then
                        Text = ""
                    ElseIf ToDbl(Text, 0) = 0 Then
                        Text = "0"
                    Else

                        Text = FormatDouble(ToDbl(Text, 0), gChietTinh.BangChietTinh.Round_HeSo, False, True)
                    End If
                    If Text <> "" Then
                        gr.DrawString(Text, Font, Brushes.Black, bRect, mStringFormats.StrFormatTopRight)
                    End If
                End If
                bRect = New Rectangle(Left, T, ColWidths(ColIndex), Height)
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If
            '****ThanhTien***************************************************************
            ColIndex = gChietTinh.BangChietTinh.ColIndex_ThanhTien

            If ColWidths(ColIndex) > 0 Then

                Text = .Item("ThanhTien")
                R.FromStr(1, 1, Text)
                Text = R.Value
                Left += bRect.Width
                bRect = New Rectangle(Left, T + 1, ColWidths(ColIndex), Height - 1)
                gr.FillRectangle(FillBrush, New Rectangle(Left + 1, T + 1, ColWidths(ColIndex) - 1, Height - 1))
                If ToDbl(Text, 0) >= 1000 Then
                    Text = FormatDouble(ToDbl(Text, 0), 0, False, True)
                Else
                    Text = FormatDouble(ToDbl(Text, 0), 1, False, True)
                    If Text.EndsWith(AppMain.Derchar & "0") Then
                        Text = Text.Replace(AppMain.Derchar & "0", "")
                    End If
                End If

                ' The ThanhTien of a TongCP row is bold and underlined, and 'CV' rows show it in
                ' blue in the bold base font.
                If Nhom = "TongCP" Then
                    Font = New Font(Font, FontStyle.Bold Or FontStyle.Underline)
                End If

                If Text <> "" Then
                    If Nhom = "CV" Then
                        gr.DrawString(Text, mFonts.BaseFonts_BaseBold, Brushes.Blue, bRect, mStringFormats.StrFormatTopRight)
                    Else
                        gr.DrawString(Text, Font, Brushes.Black, bRect, mStringFormats.StrFormatTopRight)
                    End If
                End If
                bRect = New Rectangle(Left, T, ColWidths(ColIndex), Height)
                gr.DrawLine(Pens.Black, bRect.Right, bRect.Top, bRect.Right, bRect.Bottom)
            End If
        End With
        T += Height
        ' Left moves past the last cell so the bottom line ends at the right edge of the drawn
        ' table.
        Left += bRect.Width
        ' The group rows, TongCP and the page's last row are closed by a full-width GridPen line;
        ' other rows get GridDotPen starting after the widths of columns 1 and 2.
        If VLChinh Then
            gr.DrawLine(AppMain.GridPen, mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor, T, Left, T)
        ElseIf Nhom = "TongCP" Then
            gr.DrawLine(AppMain.GridPen, mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor, T, Left, T)
        ElseIf IsLastRow Then
            gr.DrawLine(AppMain.GridPen, mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor, T, Left, T)
        Else
            gr.DrawLine(GridDotPen, (mZendariaPrint.PrintSettings.PrintArea.Left / ScaleFactor) + Me.ColWidths(1) + Me.ColWidths(2), T, Left, T)
        End If
    End Sub
    ''' <summary>
    ''' Draws every row whose RowIndex lies between RowIndex1 and RowIndex2 inclusive, whatever its
    ''' Nhom, from FromTop down, and flags the last one so it gets a solid closing line.
    ''' ContentBottom receives the Y coordinate below that last row; on an empty range or a reported
    ''' error it is left unchanged and the result is False.
    ''' </summary>
    Private Function DrawData(ByRef gr As Graphics, ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal ColWidths() As Integer, ByRef ContentBottom As Integer, ByVal FromTop As Integer) As Boolean
        Try
            Dim drNhanCong() As DataRow = Me.Data.Select("(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")", "RowIndex")
            If drNhanCong Is Nothing Then Return False
            If drNhanCong.Length = 0 Then Return False

            Dim T As Integer = FromTop
            For J As Integer = 0 To drNhanCong.Length - 1
                DrawDataRow(gr, drNhanCong(J), T, HienMSVT, (J = drNhanCong.Length - 1))
            Next
            ContentBottom = T
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.DrawData", "", Nothing)
            Return False
        End Try
    End Function


    Public Overloads Function Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
        Return _Draw(gr, PageIndex)
    End Function
    ''' <summary>
    ''' Draws one page in unscaled units after applying ScaleFactor to gr. The signature block in
    ''' the report footer shows only when CoInChuKy is set and this is the last page. BreakIndexs
    ''' must already be filled by PagesBreak, and PageIndex must be below its length. The Graphics
    ''' passed in is disposed at the end, so callers must not use it afterwards.
    ''' </summary>
    Private Function _Draw(ByRef gr As Graphics, ByVal PageIndex As Integer) As Boolean
        Me.ReportFooter.Visible = (CoInChuKy And PageIndex = Me.BreakIndexs.Length - 1)
        gr.Clear(Color.White)
        gr.ScaleTransform(ScaleFactor, ScaleFactor)

        Me.DrawPrintableBorder(gr)

        Dim StartIndex As Integer
        Dim Top As Integer
        Dim Content__Bottom As Integer
        With PageHeader
            .Top = Me.PageHeaderTop
            .Left = mZendariaPrint.PrintSettings.LeftMargin / ScaleFactor
            .Width = (mZendariaPrint.PrintSettings.PageWidth - mZendariaPrint.PrintSettings.HorizontalMargin) / ScaleFactor
            If .Visible Then
                .Draw(gr, PageIndex)
            End If
        End With

        Top = mZendariaPrint.PrintSettings.PrintArea.Top / Me.ScaleFactor
        If PageIndex = 0 Then
            ' The 'TH' block goes on the first page only, matching the layout in _PagesBreak; Top
            ' advances past it through ByRef.
            Draw_TieuDeBang(gr, Top)
        End If

        Draw_TieuDeCot(gr, Top)

        ' Data rows start at ContentArea.Top; the height leaves out the visible report footer, the
        ' page footer and 4 more units.
        Me.ContentArea = New Rectangle(mZendariaPrint.PrintSettings.PrintArea.Left / Me.ScaleFactor, Top, mZendariaPrint.PrintSettings.PrintArea.Width / Me.ScaleFactor, mZendariaPrint.PrintSettings.PrintArea.Bottom / Me.ScaleFactor - IIf(Me.ReportFooter.Visible, Me.ReportFooter.Height, 0) - Me.PageFooter.Height - 4 - Top)

        ' With BreakIndexs {3, 40, 77} and LastRowIndex 100, page 1 draws rows 40 to 76 and page 2
        ' draws rows 77 to 100.
        StartIndex = Me.BreakIndexs(PageIndex)
        Dim EndIndex As Integer
        If Me.BreakIndexs.Length - 1 = PageIndex Then
            EndIndex = Me.LastRowIndex
        Else
            EndIndex = Me.BreakIndexs(PageIndex + 1) - 1
        End If
        DrawData(gr, StartIndex, EndIndex, Me.ColWidths, Content__Bottom, Me.ContentArea.Top)
        With Me.ReportFooter
            ' The report footer is placed 12 units below the last drawn row, not at a fixed spot
            ' on the page.
            .Top = Content__Bottom + 12
            .Left = mZendariaPrint.PrintSettings.LeftMargin / ScaleFactor
            .Width = (mZendariaPrint.PrintSettings.PageWidth - mZendariaPrint.PrintSettings.HorizontalMargin) / ScaleFactor
            If .Visible Then
                .Draw(gr, PageIndex)
            End If
        End With

        With Me.PageFooter
            .Top = Me.PageFooterTop
            .Left = mZendariaPrint.PrintSettings.LeftMargin / ScaleFactor
            .Width = (mZendariaPrint.PrintSettings.PageWidth - mZendariaPrint.PrintSettings.HorizontalMargin) / ScaleFactor
            If .Visible Then
                .Draw(gr, PageIndex)
            End If
        End With
        gr.Dispose()
    End Function


    Private Sub PrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint

    End Sub
    Private Sub PrintDoc_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings

    End Sub
    ''' <summary>
    ''' Next page index for PrintDoc_PrintPage to draw, zero-based; set by _Print and increased
    ''' after each page.
    ''' </summary>
    Private PrintingPageIndex As Integer
    ''' <summary>
    ''' Last page index to print, inclusive; set by _Print.
    ''' </summary>
    Private PrintingToPage As Integer
    ''' <summary>
    ''' Each PrintPage event draws the current index and asks for another page while the increased
    ''' index is still at most PrintingToPage. For pages 2 to 4, the events draw 2, 3 and 4, then
    ''' index 5 ends the job.
    ''' </summary>
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        Try
            Dim gr As Graphics = e.Graphics

            Me.Draw(gr, Me.PrintingPageIndex)

            PrintingPageIndex += 1

            e.HasMorePages = PrintingPageIndex <= Me.PrintingToPage
        Catch ex As Exception
            mEEr.Report(ex, "cGTB.PrintDoc_PrintPage", "", Nothing)
        End Try
    End Sub
    Private Sub PrintDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint

    End Sub

    Public Overrides Function PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
        Return _PreView(iPageIndex)
    End Function
    ''' <summary>
    ''' An index of -1 means the current PageIndex. The page is rendered into a new page-sized
    ''' bitmap with the dotted separator pen, and the bitmap goes to the caller; Draw disposes the
    ''' Graphics made for it.
    ''' </summary>
    Private Function _PreView(Optional ByVal iPageIndex As Integer = -1) As Bitmap
        Try
            If iPageIndex = -1 Then iPageIndex = Me.PageIndex
            Dim B As Bitmap = New Bitmap(mZendariaPrint.PrintSettings.PageWidth, mZendariaPrint.PrintSettings.PageHeight)

            Dim gr As Graphics = Graphics.FromImage(B)
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            GridDotPen.Width = 1
            Me.Draw(gr, iPageIndex)

            Return B
        Catch ex As Exception
            mEEr.Report(ex, "prTienLuong.PreView", "", Nothing)
            Return Nothing
        End Try
    End Function


    Public Overrides Function Print() As Boolean
        Return _Print()
    End Function
    ''' <summary>
    ''' Turns the print settings' range into zero-based first and last page indexes, sets the
    ''' print-style separator pen, stores the range for PrintDoc_PrintPage and starts the print job.
    ''' A reported exception gives False.
    ''' </summary>
    Private Function _Print() As Boolean
        Try

            Dim I_Page As Integer = 0
            Dim J_Page As Integer = 0

            Me.PrintDoc.PrinterSettings = mZendariaPrint.PrintSettings.ToPrinterSettings

            Select Case Me.PrintDoc.PrinterSettings.PrintRange
                Case Printing.PrintRange.AllPages
                    I_Page = 0
                    ' All pages means 0 to PageCount - 1, so PagesBreak must have set the page
                    ' count before printing.
                    J_Page = PageCount - 1
                Case Printing.PrintRange.Selection, Printing.PrintRange.CurrentPage
                    I_Page = Me.PageIndex
                    J_Page = Me.PageIndex
                Case Printing.PrintRange.SomePages
                    ' FromPage and ToPage are the dialog's page numbers, from 1; the indexes are one less.
                    I_Page = Me.PrintDoc.PrinterSettings.FromPage - 1
                    J_Page = Me.PrintDoc.PrinterSettings.ToPage - 1
            End Select
            GridDotPen.DashStyle = Drawing2D.DashStyle.Solid
            GridDotPen.Width = 0.25

            ' A negative first page, as from a FromPage of 0, falls back to printing just the
            ' current page.
            If I_Page < 0 Then
                Me.PrintingPageIndex = Me.PageIndex
                Me.PrintingToPage = Me.PageIndex
            Else
                ' The last page is raised to at least the first page and capped at PageCount - 1.
                If J_Page < I_Page Then J_Page = I_Page
                If J_Page > Me.PageCount - 1 Then J_Page = Me.PageCount - 1
                Me.PrintingPageIndex = I_Page
                Me.PrintingToPage = J_Page
            End If

            ' PrintDocument.Print raises the PrintPage events that draw the stored range one page
            ' at a time.
            Me.PrintDoc.Print()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "prMay_GiaMay.Print", "", Nothing)
            Return False
        End Try
    End Function

End Class
End Namespace
