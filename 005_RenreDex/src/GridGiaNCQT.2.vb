' Paints the rows of a price grid onto a picture box and supplies the formula text behind each
' cell. Draw checks the picture size, clears the row map, draws the headers and then calls
' DrawData. DrawData picks rows from the StartRow index onward and passes each to DrawDataRow,
' which shares a ByRef top offset T so that each row lands below the last. All cell values sit as
' strings in the _Data table and are parsed while drawing; GetMyGridCellFormula and
' MouseInColumnRight read the same table and column widths when editing and when resizing columns.
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria.EtaData

Partial Public Class GridGiaNCQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Least height of a data row; a row whose measured name text is shorter is raised to this.
    ''' </summary>
    Friend DefaultRowHeight As Integer

    ''' <summary>
    ''' Dotted pen for the horizontal line drawn under each data row, across the data columns.
    ''' </summary>
    Dim GridDotPen As Pen

    ''' <summary>
    ''' Fill for "NC" rows whose price cells hold a value, marking them as input cells.
    ''' </summary>
    Friend EnableCellBrush As SolidBrush
    ''' <summary>
    ''' Fill for "NC" rows whose price cell formats to an empty string.
    ''' </summary>
    Friend ErrorCellBrush As SolidBrush


    ''' <summary>
    ''' Rounding digits passed to Converts.FormatDouble for every price column; the HSGiaTB column
    ''' uses the QuyetToans rounding setting instead.
    ''' </summary>
    Friend Round_LamTronGia As Byte
    ''' <summary>
    ''' The ColIndex_* fields index _Data positionally in DrawDataRow, so each must equal that
    ''' column's place in the order DataClear builds.
    ''' </summary>
    Friend ColIndex_State As Integer
    Friend ColIndex_STT As Integer
    Friend ColIndex_MSVT As Integer
    Friend ColIndex_TenVT As Integer
    Friend ColIndex_DVTinh As Integer
    Friend ColIndex_GiaGoc As Integer
    Friend ColIndex_GiaTB As Integer
    Friend ColIndex_HSGiaTB As Integer
    Friend ColIndex_GiaTBxHS As Integer
    Friend ColIndex_GiaHT As Integer

    ''' <summary>
    ''' Area of the painted data rows; after drawing, its height covers exactly the rows drawn.
    ''' </summary>
    Dim GridRec As Rectangle

    Dim GiaGoc_Brush As SolidBrush
    Dim GiaTB_Brush As SolidBrush
    Dim GiaHT_Brush As SolidBrush

    ''' <summary>
    ''' First RowIndex drawn; rows with a lower RowIndex are left out of the select in DrawData.
    ''' </summary>
    Public StartRow As Integer
    Public StartColumn As Integer
    ''' <summary>
    ''' Holds every grid row as strings plus the RowIndex and Height layout fields; DataClear
    ''' rebuilds it empty.
    ''' </summary>
    Dim _Data As DataTable

    ''' <summary>
    ''' Current selection; Draw paints it and aligns the edit box to it.
    ''' </summary>
    Public RangeSelected As Range
    Dim _IsEditing As Boolean


#Region "Grid draw"

    ''' <summary>
    ''' Draws one row: the row number in the header band, then each visible column from left to
    ''' right, then the row's bottom lines. L runs along the row. Each column adds the width of the
    ''' previous cell rectangle to L before drawing, then resets CellRec to the column's full
    ''' rectangle. The text rectangle may be inset (3 px for MSVT and TenVT), and without that reset
    ''' L would advance by the wrong amount. T is advanced by the row height so that the caller's
    ''' next row starts below this one.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
        Try
            Dim s As String
            Dim zRowIndex As Integer
            Dim ColIndex As Integer
            Dim CellRec As Rectangle
            Dim zHeight As Integer
            Dim L As Integer
            Dim frmGiaGoc, frmGiaTB, frmGiaHT As Double
            Dim VTBGBrush As SolidBrush = Brushes.White
            With DR
                ' A negative Height hides the row and leaves T unchanged. A zero Height means
                ' "measure": the TenVT text is wrapped to that column's width (layout height 100)
                ' and the result is kept at DefaultRowHeight or more.
                zHeight = .Item("Height") : If zHeight < 0 Then Exit Sub
                If zHeight = 0 Then
                    s = New Range(1, 1, Converts.ToStr(.Item(ColIndex_TenVT))).Value
                    If s <> "" Then zHeight = CInt(gr.MeasureString(s, mFonts.CellFont, New SizeF(Me(ColIndex_TenVT), 100)).Height)
                    If zHeight < DefaultRowHeight Then zHeight = DefaultRowHeight
                End If
                Dim zNhom As String = Converts.ToStr(.Item("Nhom"))
                ' Rows whose Nhom is exactly "Nhom" get the group background in every column and
                ' show no prices. Rows whose Nhom starts with "NC" get input and error fills.
                If zNhom = "Nhom" Then VTBGBrush = New SolidBrush(AppMain.Color_GroupBG)
                zRowIndex = .Item("RowIndex")
                CellRec = New Rectangle(-2, T, RowHeaderWidth + 4, zHeight)
                gr.DrawString(zRowIndex + 1, mFonts.HeaderFont, Brushes.Black, CellRec, mStringFormats.StrFormatBottomCenter)
                ' Records this row's header rectangle in SheetView, which Draw cleared beforehand,
                ' so the row map matches what is painted.
                SheetView.RowAdd(zRowIndex, New Rectangle(0, T, RowHeaderWidth, zHeight))
                ' CellRec starts empty so the first visible column adds 0 to L and begins right
                ' after the row header.
                L = RowHeaderWidth : CellRec = New Rectangle(0, 0, 0, 0)

                ColIndex = ColIndex_State
                ' The State column only gets its right border. If it is hidden, CellRec stays
                ' empty and STT starts at the row header.
                If ColWidths(ColIndex) > 0 Then 'State
                    CellRec = New Rectangle(L, T, Me(0), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If

                ColIndex = ColIndex_STT
                If ColWidths(ColIndex) > 0 Then 'STT
                    s = New Range(1, 1, Converts.ToStr(.Item(ColIndex))).Value
                    L += CellRec.Width : CellRec = New Rectangle(L, T + 1, Me(ColIndex), zHeight - 1)
                    If zNhom = "Nhom" Then gr.FillRectangle(VTBGBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    ' A row number of "0" is left blank.
                    If s <> "0" Then gr.DrawString(s, mFonts.CellFont, Brushes.Black, CellRec, mStringFormats.StrFormatTopCenter)

                    CellRec = New Rectangle(L, T, Me(ColIndex), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If

                ColIndex = ColIndex_MSVT
                If ColWidths(ColIndex) > 0 Then 'MSVT
                    s = New Range(1, 1, Converts.ToStr(.Item(ColIndex))).Value
                    L += CellRec.Width : CellRec = New Rectangle(L + 3, T + 1, Me(ColIndex) - 3, zHeight - 1)
                    If zNhom = "Nhom" Then gr.FillRectangle(VTBGBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    If s <> "" Then gr.DrawString(s, mFonts.CellFont, Brushes.Black, CellRec, mStringFormats.StrFormatTopLeft)
                    CellRec = New Rectangle(L, T, Me(ColIndex), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If

                ColIndex = ColIndex_TenVT
                If ColWidths(ColIndex) > 0 Then 'TenVT
                    s = New Range(1, 1, Converts.ToStr(.Item(ColIndex))).Value
                    L += CellRec.Width : CellRec = New Rectangle(L + 3, T + 1, Me(ColIndex) - 3, zHeight - 2)
                    If zNhom = "Nhom" Then gr.FillRectangle(VTBGBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    If s <> "" Then
                        ' Names of "NC" rows are drawn plain black. Other rows, such as group
                        ' rows, use bold blue.
                        If zNhom.StartsWith("NC") Then
                            gr.DrawString(s, mFonts.CellFont, Brushes.Black, CellRec, mStringFormats.StrFormatTopLeft)
                        Else
                            gr.DrawString(s, mFonts.CellFontBold, Brushes.Blue, CellRec, mStringFormats.StrFormatTopLeft)
                        End If
                    End If
                    CellRec = New Rectangle(L, T, Me(ColIndex), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If

                ColIndex = ColIndex_DVTinh
                If ColWidths(ColIndex) > 0 Then 'DVTinh
                    s = New Range(1, 1, Converts.ToStr(.Item(ColIndex))).Value
                    L += CellRec.Width : CellRec = New Rectangle(L, T + 1, Me(ColIndex), zHeight - 1)
                    If zNhom = "Nhom" Then gr.FillRectangle(VTBGBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    If s <> "" Then gr.DrawString(s, mFonts.CellFont, Brushes.Black, CellRec, mStringFormats.StrFormatTopCenter)

                    CellRec = New Rectangle(L, T, Me(ColIndex), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If

                ColIndex = ColIndex_GiaGoc
                ' GiaGoc is parsed before the visibility check because the GiaTB, GiaTBxHS and
                ' GiaHT colour rules compare against it even when its column is hidden. An
                ' unparsable value counts as 0.
                frmGiaGoc = Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item(ColIndex))).Value, 0)
                If ColWidths(ColIndex) > 0 Then 'GiaGoc
                    s = Converts.FormatDouble(frmGiaGoc, Round_LamTronGia, False, True)
                    L += CellRec.Width : CellRec = New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1)
                    ' Fill order: group rows get only the group fill. Rows with text get the input
                    ' fill when "NC", then the value. "NC" rows whose formatted value is empty get
                    ' the error fill.
                    If zNhom = "Nhom" Then
                        gr.FillRectangle(VTBGBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    ElseIf s <> "" Then
                        If zNhom.StartsWith("NC") Then gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                        gr.DrawString(s, mFonts.CellFont, GiaGoc_Brush, CellRec, mStringFormats.StrFormatTopRight)
                    ElseIf zNhom.StartsWith("NC") Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    End If
                    CellRec = New Rectangle(L, T, Me(ColIndex), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If

                ColIndex = ColIndex_GiaTB
                frmGiaTB = Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item(ColIndex))).Value, 0)
                If ColWidths(ColIndex) > 0 Then 'GiaTB
                    s = Converts.FormatDouble(frmGiaTB, Round_LamTronGia, False, True)
                    L += CellRec.Width : CellRec = New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1)
                    If zNhom = "Nhom" Then
                        gr.FillRectangle(VTBGBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    ElseIf s <> "" Then
                        If zNhom.StartsWith("NC") Then gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                        ' GiaTB colour relative to GiaGoc: below it draws Coral, equal draws
                        ' black, above draws GiaTB_Brush. For example, GiaGoc 100 and GiaTB 95
                        ' give Coral.
                        If frmGiaTB < frmGiaGoc Then
                            gr.DrawString(s, mFonts.CellFont, Brushes.Coral, CellRec, mStringFormats.StrFormatTopRight)
                        ElseIf frmGiaTB = frmGiaGoc Then
                            gr.DrawString(s, mFonts.CellFont, Brushes.Black, CellRec, mStringFormats.StrFormatTopRight)
                        Else
                            gr.DrawString(s, mFonts.CellFont, GiaTB_Brush, CellRec, mStringFormats.StrFormatTopRight)
                        End If
                    ElseIf zNhom.StartsWith("NC") Then
                        gr.FillRectangle(New SolidBrush(Color.FromArgb(255, 200, 200)), CellRec)
                    End If
                    CellRec = New Rectangle(L, T, Me(ColIndex), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If

                ColIndex = ColIndex_HSGiaTB
                ' The HS value goes through a number and back to text so that the formatting below
                ' always gets a numeric string, with 0 for anything unparsable.
                s = CStr(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item(ColIndex))).Value, 0))
                If ColWidths(ColIndex) > 0 Then 'HSGiaTB
                    s = Converts.FormatDouble(Converts.ToDbl(s, 0), AppMain.DA.QuyetToans.Round_HeSo, True, True)
                    L += CellRec.Width : CellRec = New Rectangle(L, T + 1, Me(ColIndex), zHeight - 1)
                    ' Only group and "NC" rows draw here. For other rows the coefficient cell is
                    ' left empty apart from its border.
                    If zNhom = "Nhom" Then
                        gr.FillRectangle(VTBGBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    ElseIf zNhom.StartsWith("NC") Then
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                        If s <> "" Then gr.DrawString(s, mFonts.CellFont, Brushes.Black, CellRec, mStringFormats.StrFormatTopCenter)
                    End If
                    CellRec = New Rectangle(L, T, Me(ColIndex), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If

                ColIndex = ColIndex_GiaTBxHS
                s = CStr(Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item(ColIndex))).Value, 0))
                If ColWidths(ColIndex) > 0 Then 'GiaTBxHS
                    s = Converts.FormatDouble(Converts.ToDbl(s, 0), Round_LamTronGia, False, True)
                    L += CellRec.Width : CellRec = New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1)
                    If zNhom = "Nhom" Then
                        gr.FillRectangle(VTBGBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    ElseIf s <> "" Then
                        ' The input fill is skipped for cells IsReadOnlyCell reports as read-only.
                        ' The colour that follows compares GiaTB with GiaGoc, not this column's
                        ' own value: equal uses GiaGoc_Brush, lower uses Coral, higher uses
                        ' GiaTB_Brush.
                        If Not IsReadOnlyCell(zRowIndex, ColIndex) AndAlso zNhom.StartsWith("NC") Then gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                        If frmGiaTB = frmGiaGoc Then
                            gr.DrawString(s, mFonts.CellFont, GiaGoc_Brush, CellRec, mStringFormats.StrFormatTopRight)
                        ElseIf frmGiaTB < frmGiaGoc Then
                            gr.DrawString(s, mFonts.CellFont, Brushes.Coral, CellRec, mStringFormats.StrFormatTopRight)
                        Else
                            gr.DrawString(s, mFonts.CellFont, GiaTB_Brush, CellRec, mStringFormats.StrFormatTopRight)
                        End If
                    ElseIf zNhom.StartsWith("NC") Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    End If
                    CellRec = New Rectangle(L, T, Me(ColIndex), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If

                ColIndex = ColIndex_GiaHT
                frmGiaHT = Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item(ColIndex))).Value, 0)
                If ColWidths(ColIndex) > 0 Then 'GiaHT
                    s = Converts.FormatDouble(frmGiaHT, Round_LamTronGia, False, True)
                    L += CellRec.Width : CellRec = New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1)
                    If zNhom = "Nhom" Then
                        gr.FillRectangle(VTBGBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    ElseIf s <> "" Then
                        If Not IsReadOnlyCell(zRowIndex, ColIndex) AndAlso zNhom.StartsWith("NC") Then gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                        ' GiaHT colour, checked in order. Below GiaTB or GiaGoc gives Coral. Equal
                        ' to GiaTB and above GiaGoc gives GiaTB_Brush. Equal to GiaGoc gives
                        ' GiaGoc_Brush. Otherwise GiaHT_Brush is used. For example, GiaGoc 80 and
                        ' GiaTB 100 give: GiaHT 90 is Coral, 100 is GiaTB_Brush, 120 is
                        ' GiaHT_Brush. With all three at 80, GiaGoc_Brush is used.
                        If frmGiaHT < frmGiaTB Or frmGiaHT < frmGiaGoc Then
                            gr.DrawString(s, mFonts.CellFont, Brushes.Coral, CellRec, mStringFormats.StrFormatTopRight)
                        ElseIf frmGiaHT = frmGiaTB And frmGiaHT > frmGiaGoc Then
                            gr.DrawString(s, mFonts.CellFont, GiaTB_Brush, CellRec, mStringFormats.StrFormatTopRight)
                        ElseIf frmGiaHT = frmGiaGoc Then
                            gr.DrawString(s, mFonts.CellFont, GiaGoc_Brush, CellRec, mStringFormats.StrFormatTopRight)
                        Else
                            gr.DrawString(s, mFonts.CellFont, GiaHT_Brush, CellRec, mStringFormats.StrFormatTopRight)
                        End If
                    ElseIf zNhom.StartsWith("NC") Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex) - 1, zHeight - 1))
                    End If
                    CellRec = New Rectangle(L, T, Me(ColIndex), zHeight)
                    gr.DrawLine(Pens.Black, CellRec.Right, CellRec.Top, CellRec.Right, CellRec.Bottom)
                End If
            End With
            ' L ends at the right edge of the last visible column, so the dotted row line spans
            ' exactly the drawn columns.
            T += zHeight : L += CellRec.Width
            gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, L, T)
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.DrawDataRow")
        End Try
    End Sub
    ''' <summary>
    ''' Draws every row whose RowIndex is at least StartRow, sorted by RowIndex. T is shared with
    ''' DrawDataRow, so on return it holds the bottom of the last row drawn.
    ''' </summary>
    Private Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
        Try
            If RowCount <= 0 Then Exit Sub

            ' Because the select sorts by RowIndex, rows appear in index order whatever order they
            ' were added in.
            Dim rows() As DataRow = _Data.Select("RowIndex>=" & StartRow, "RowIndex")
            If rows Is Nothing Then Exit Sub
            If rows.Length = 0 Then Exit Sub
            For X As Integer = 0 To rows.Length - 1
                DrawDataRow(gr, rows(X), T)
            Next
        Catch ex As Exception : mEEr.Report(ex, "GridGiaNC.DrawData")
        End Try
    End Sub


#End Region

    Public Function Draw() As Boolean
        Return _Draw()
    End Function
    ''' <summary>
    ''' Returns False when start-up has not finished, the picture is too small to show past the
    ''' column header, there is no data, or drawing throws. The selection overlay in Finally is
    ''' still painted for every return inside the Try.
    ''' </summary>
    Private Function _Draw() As Boolean
        If Not StartUpOK Then Return False
        Try
            PicSize = Pic_Main.Size
            If PicSize.Width < 1 Or PicSize.Height <= ColumnHeaderHeight Then Return False
            Call BitmapUtil.GetGraphics(gr, Pic_Main.Image, PicSize)
            ' The row map is cleared here because DrawDataRow adds every drawn row back through
            ' SheetView.RowAdd.
            SheetView.RowClear() : gr.TextContrast = 10
            Dim T As Integer
            Dim L As Integer
            Dim R As Rectangle

            ' Grid width runs from the row header to the right edge of the MoreInfo column, taking
            ' StartColumn into account.
            GridRec.Width = Zendaria.WelroVan.GridFunctions.ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - RowHeaderWidth
            Call DrawHeaders()
            If _Data Is Nothing Then Return False
            T = ColumnHeaderHeight : L = RowHeaderWidth
            ' Data starts below the column header plus the heights of rows 0 to 3. That earlier
            ' assignment of T is replaced.
            T = ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2) + RowHeights(3)
            GridRec = New Rectangle(RowHeaderWidth, T, GridRec.Width, 333)
            Call DrawData(gr, T)
            ' GridRec's height is set to the span the rows actually used, and a closing line is
            ' drawn at the bottom of the last row.
            GridRec = New Rectangle(RowHeaderWidth, GridRec.Top, GridRec.Width, T - GridRec.Top) : gr.DrawLine(GridPen, GridRec.Left + 1, T, GridRec.Right, T)
            ' Writes a letter label in the column header for each visible column. This loop adds
            ' widths from column 0, not from StartColumn.
            For X As Integer = 0 To ColWidths.Length - 1
                If ColWidths(X) > 0 Then
                    L += Me(X)
                    gr.DrawLine(HeaderGridPen, L, 1, L, ColumnHeaderHeight - 1) : R = New Rectangle(L - Me(X), 0, Me(X), ColumnHeaderHeight)
                    gr.DrawString(mMath.ABCHex(X), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                End If
            Next
            pnTinhGiaNC.Visible = False
            ' The price-calculation panel shows only in direct-calculation mode when the item
            ' flags a matching work type. It sits 5 px right of the GiaTB column, whose edge is
            ' the sum of the widths of columns 0 to ColIndex_GiaTB.
            If AppMain.MyGD.NC_CachTinhGiaNC = mEnums.CachTinhGiaNCEnum.TinhTrucTiep AndAlso AppMain.MyGD.CTVT.HasCVCongIchDoThi Then
                L = RowHeaderWidth
                For X As Integer = 0 To ColIndex_GiaTB
                    L += Me(X)
                Next
                pnTinhGiaNC.Left = L + 5
                pnTinhGiaNC.Visible = True
            End If
            ' In the other calculation modes the link sits just right of the GiaTB column and
            ' under row 2, using SheetView's recorded positions.
            If AppMain.MyGD.NC_CachTinhGiaNC <> mEnums.CachTinhGiaNCEnum.TinhTrucTiep Then
                lkTT262015.Left = SheetView.ColRight(ColIndex_GiaTB, -1) + 3
                lkTT262015.Top = SheetView.RowBottom(2, -1) + 2
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.Draw") : Return False
        Finally
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            ' While a cell is being edited, the edit box is moved and resized over the selection
            ' after every redraw, so it follows scrolling.
            If _IsEditing AndAlso RangeSelected IsNot Nothing Then
                txt_Focus.Location = RangeSelected.Location : txt_Focus.Size = RangeSelected.Size
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the text to show when editing a cell. In direct-calculation mode a GiaHT cell yields
    ''' a reference into the price sheet. Otherwise the cell's own formula is returned when it
    ''' starts with "=", and its value when it does not. A null row gives "".
    ''' </summary>
    Friend Function GetMyGridCellFormula(ByVal DR As DataRow, ByVal col As Integer) As String
        Try
            If DR Is Nothing Then Return ""
            Dim s As String = ""
            With AppMain.MyGD
                If col = ColIndex_GiaHT And .NC_CachTinhGiaNC = mEnums.CachTinhGiaNCEnum.TinhTrucTiep Then
                    ' The lookup key is the code (trimmed and upper-cased), the name and the unit,
                    ' joined by sp_iDataRow. So the same code with a different unit is a different
                    ' entry.
                    Dim KeyHLcode As String = Converts.ToStr(DR("MSVT")).Trim.ToUpper _
                                            & sp_iDataRow & Converts.ToStr(DR("TenVT")) _
                                            & sp_iDataRow & Converts.ToStr(DR("DVTinh"))

                    If .NC_GiaTrucTieps.ContainsKey(KeyHLcode) Then
                        ' Only the second ";"-separated part is used, as a cell address. For a
                        ' stored value "x;D12" the result is ='Bảng tính giá NC'!D12. Fewer than
                        ' two parts leave s empty, which falls through to the cell's own text.
                        Dim A() As String = Split(.NC_GiaTrucTieps(KeyHLcode), ";")
                        If A.Length >= 2 Then s = "='Bảng tính giá NC'!" & A(1)
                    ' Entries stored under the "XL" prefix are tried only when the plain key is
                    ' missing.
                    ElseIf .NC_GiaTrucTieps.ContainsKey("XL" & sp_iDataRow & KeyHLcode) Then
                        Dim A() As String = Split(.NC_GiaTrucTieps("XL" & sp_iDataRow & KeyHLcode), ";")
                        If A.Length >= 2 Then s = "='Bảng tính giá NC'!" & A(1)
                    End If
                End If
            End With
            If s = "" Then
                Dim mRange As New Range(1, 1, Converts.ToStr(DR(col)))
                s = mRange.Formula
                If Not s.StartsWith("=") Then s = mRange.Value
            End If
            Return s
        Catch ex As Exception : mEEr.Report(ex, "GridTinhGiaNC._GetMyGridCellFormula") : Return ""
        End Try
    End Function

    ''' <summary>
    ''' Used for column resizing. Returns the column whose right edge is within 2 px of the pointer
    ''' in the column header band, or -1. Pointers below the header or over the row header never
    ''' match. ColIndex changes only on columns with positive width, so a boundary hit on a hidden
    ''' column resolves to the last visible column before it.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Integer
        Try
            If ColWidths Is Nothing Then Return -1
            If p.Y > ColumnHeaderHeight Then Return -1
            If p.X < RowHeaderWidth Then Return -1
            Dim T As Integer = RowHeaderWidth
            Dim ColIndex As Integer = 0
            For X As Integer = StartColumn To ColWidths.Length - 1
                ' T is the running right edge from StartColumn. For example, with RowHeaderWidth
                ' 40 and a first width of 30, the edge is 70, and pointer X from 68 to 72 matches
                ' it.
                T += Me(X) : If ColWidths(X) > 0 Then ColIndex = X
                If Math.Abs(T - p.X) < 3 Then Return ColIndex
            Next
            Return -1
        Catch ex As Exception : mEEr.Report(ex, "GridGiaNC.MouseInColumnRight") : Return -1
        End Try
    End Function
#Region "Data Management"

    ''' <summary>
    ''' Replaces the table with an empty one of 16 columns. Every cell column is a string, and
    ''' RowIndex and Height are integers. NewRowArr and the positional reads in DrawDataRow depend
    ''' on this order.
    ''' </summary>
    Private Sub DataClear()
        _Data = New DataTable()
        With _Data.Columns
            .Add("State", Type.GetType("System.String"))
            .Add("STT", Type.GetType("System.String"))
            .Add("MSVT", Type.GetType("System.String"))
            .Add("TenVT", Type.GetType("System.String"))
            .Add("DVTinh", Type.GetType("System.String"))
            .Add("GiaGoc", Type.GetType("System.String"))
            .Add("GiaTB", Type.GetType("System.String"))
            .Add("HSGiaTB", Type.GetType("System.String"))
            .Add("GiaTBxHS", Type.GetType("System.String"))
            .Add("GiaHT", Type.GetType("System.String"))
            .Add("Nhom", Type.GetType("System.String"))
            .Add("RowIndex", Type.GetType("System.Int32"))
            .Add("Height", Type.GetType("System.Int32"))
            .Add("LastTime", Type.GetType("System.String"))
            .Add("MoreInfo", Type.GetType("System.String"))
            .Add("TLRowIndexes", Type.GetType("System.String"))

        End With
        ' RowIndex is the primary key, so two rows with the same index cannot coexist. It is also
        ' the sort and filter field in DrawData.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub
    ''' <summary>
    ''' Packs one row's values in exactly the column order DataClear creates, ready to use as a
    ''' row's item array. A Height of 0 asks DrawDataRow to measure the row, and a negative Height
    ''' hides it.
    ''' </summary>
    Private Function NewRowArr(ByVal zState As String, ByVal zSTT As String, ByVal zMSVT As String, ByVal zTenVT As String, ByVal zDVTinh As String _
                               , ByVal zGiaGoc As String, ByVal zGiaTB As String, ByVal zHSGiaTB As String, ByVal zGiaTBxHS As String, ByVal zGiaHT As String _
                               , ByVal zNhom As String, ByVal zRowIndex As Integer, ByVal zHeight As Integer, ByVal zLastTime As String _
                               , ByVal zMoreInfo As String, ByVal zTLRowIndexes As String) As Object()

        Return New Object() {zState, zSTT, zMSVT, zTenVT, zDVTinh _
                             , zGiaGoc, zGiaTB, zHSGiaTB, zGiaTBxHS, zGiaHT _
                             , zNhom, zRowIndex, zHeight, zLastTime _
                             , zMoreInfo, zTLRowIndexes}

    End Function

#End Region

End Class
