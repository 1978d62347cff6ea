' Computes the pixel edges of grid columns from width arrays, paints selection and copy markers
' directly onto a Bitmap, copies a block of cells from a DataTable to the clipboard as
' tab-separated text, and moves the editor to a cell given as a spreadsheet-style address.
' Navigation runs from GotoGridCell through shorthand expansion, then splits the address into a
' sheet name and a cell, then dispatches on the lower-cased sheet name to a per-page handler. Each
' handler selects the editor tab, parses the cell with _GetCellRowCol, and selects and scrolls the
' grid. The handlers share MyHMEditor as state, and the shorthand expansion also reads CurentHM.
' Grids are reached late-bound as Object, with reflection checks before members that some grid
' types lack. Parsed points carry the zero-based row in X and the column in Y, and every handler
' passes them to Range and GotoCell in that order.
Imports MiraLio.WelroVan
Imports BrameNix
Imports MiraLio

Namespace Zendaria.WelroVan
Friend Module GridFunctions
    ''' <summary>
    ''' Takes the character at index 2 of tempM1, reads it as an integer and returns that value plus
    ''' one as text, so "AB7" gives "8". For CInt to succeed, the string needs at least three
    ''' characters and a digit at index 2.
    ''' </summary>
    Friend Function getp07(tempM1 As String) As String
        Return CStr(CInt(tempM1(2).ToString) + 1)
    End Function

    ''' <summary>
    ''' Returns the x coordinate of the left edge of column ColumnIndex: Left plus the widths of
    ''' columns StartColumn through ColumnIndex - 1. With widths 50, 80, 60 and Left 10, column 2
    ''' starts at 10 + 50 + 80 = 140. An index before StartColumn or past the last column gives -1,
    ''' and StartColumn itself gives Left unchanged.
    ''' </summary>
    Friend Function ColumnLeft(ColumnIndex As Integer, ColWidths() As cColumn, Left As Integer, Optional StartColumn As Integer = 0) As Integer
        If ColumnIndex < StartColumn Then Return -1
        If ColumnIndex > ColWidths.Length - 1 Then Return -1
        If ColumnIndex = StartColumn Then Return Left
        Dim WW As Integer = Left
        For i As Integer = StartColumn To ColumnIndex - 1
            WW += ColWidths(i).Width
        Next
        Return WW
    End Function
    ''' <summary>
    ''' Same computation as the cColumn overload, on plain integer widths, adding each width with
    ''' nothing extra.
    ''' </summary>
    Friend Function ColumnLeft(ColumnIndex As Integer, ColWidths() As Integer, Left As Integer, Optional StartColumn As Integer = 0) As Integer
        If ColumnIndex < StartColumn Then Return -1
        If ColumnIndex > ColWidths.Length - 1 Then Return -1
        If ColumnIndex = StartColumn Then Return Left
        Dim WW As Integer = Left
        For i As Integer = StartColumn To ColumnIndex - 1
            WW += ColWidths(i)
        Next
        Return WW
    End Function
    ''' <summary>
    ''' Returns the right edge of ColumnIndex: Left is taken as the left edge of StartColumn, and
    ''' the loop adds the widths of StartColumn through ColumnIndex inclusive. With widths 50, 80,
    ''' 60, Left 10 and column 2 the result is 200. The -1 rules match ColumnLeft, but StartColumn
    ''' is not special-cased because at least one width is always added.
    ''' </summary>
    Friend Function ColumnRight(ColumnIndex As Integer, ColWidths() As cColumn, Left As Integer, Optional StartColumn As Integer = 0) As Integer
        If ColumnIndex < StartColumn Then Return -1
        If ColumnIndex > ColWidths.Length - 1 Then Return -1
        Dim WW As Integer = Left
        For i As Integer = StartColumn To ColumnIndex
            WW += ColWidths(i).Width
        Next
        Return WW
    End Function
    ''' <summary>
    ''' Like the cColumn overload, except that each column with a positive width adds
    ''' cColumn.hightScreen on top of its width, while a zero or negative width adds only itself.
    ''' With widths 50, 0, 60 and Left 10, column 2 ends at 10 + 50 + hightScreen + 0 + 60 +
    ''' hightScreen.
    ''' </summary>
    Friend Function ColumnRight(ColumnIndex As Integer, ColWidths() As Integer, Left As Integer, Optional StartColumn As Integer = 0) As Integer
        If ColumnIndex < StartColumn Then Return -1
        If ColumnIndex > ColWidths.Length - 1 Then Return -1
        Dim WW As Integer = Left
        For i As Integer = StartColumn To ColumnIndex
            If 0 < ColWidths(i) Then
                WW += ColWidths(i) + cColumn.hightScreen
            Else
                WW += ColWidths(i)
            End If
        Next
        Return WW
    End Function
    ''' <summary>
    ''' Read-only indexed property: a negative RowIndex yields -1, while index 0 and any index past
    ''' the end of RowHeights both yield Top0.
    ''' </summary>
    Friend ReadOnly Property RowTop(RowIndex As Integer, RowHeights() As Integer, Top0 As Integer, StartRow As Integer) As Integer
        Get
            Dim Result As Integer
            If RowIndex < 0 Then
                Result = -1
            ElseIf RowIndex = 0 Then
                Result = Top0
            ElseIf RowIndex > RowHeights.Length - 1 Then
                Result = Top0
            End If
            Return Result
        End Get
    End Property

#Region "Vẽ"
    ''' <summary>
    ''' Inverts the colours of pixels in bands about three pixels thick along the edges of rec, plus
    ''' a few extra pixels near the bottom-right corner, reading and writing bm one pixel at a time.
    ''' Pixels beyond the bitmap's width or height are skipped, and XMin and YMin act as lower
    ''' clipping limits for the top, left and right bands.
    ''' </summary>
    Friend Function InvertColorRectangle(ByRef bm As Bitmap, rec As Rectangle, XMin As Integer, YMin As Integer) As Boolean
        ' A rectangle with zero or negative width or height paints nothing and returns False.
        If rec.Width <= 0 Then Return False
        If rec.Height <= 0 Then Return False
        Dim XX As Integer, YY As Integer
        Dim aColor As Color
        ' Vẽ 2 đường ngang
        For YY = rec.Top - 1 To rec.Top + 1
            ' Top band: rows Top-1 to Top+1 and columns Left+2 to Right+1. Rows above YMin or past
            ' the bitmap height are skipped, and the column loop stops at the bitmap's right edge.
            If YY >= YMin And YY < bm.Height Then
                For XX = rec.Left + 2 To rec.Right + 1
                    If XX >= bm.Width Then Exit For
                    aColor = bm.GetPixel(XX, YY)
                    aColor = Converts.InvertColor(aColor)
                    bm.SetPixel(XX, YY, aColor)
                Next
            End If
        Next

        ' Vẽ 2 đường ngang
        For YY = rec.Bottom - 1 To rec.Bottom + 1
            ' Bottom band: rows Bottom-1 to Bottom+1 and columns Left+2 to Right-4, so it stops
            ' short of the corner where the extra pixels below are painted. Only the bitmap height
            ' limits these rows.
            If YY < bm.Height Then
                For XX = rec.Left + 2 To rec.Right - 4
                    If XX >= bm.Width Then Exit For
                    aColor = bm.GetPixel(XX, YY)
                    aColor = Converts.InvertColor(aColor)
                    bm.SetPixel(XX, YY, aColor)
                Next
            End If
        Next
        ' Rectangles under 3 pixels high get only the two horizontal bands, and the function
        ' returns True.
        If rec.Height < 3 Then Return True

        ' Vẽ 2 đường dọc
        For XX = rec.Left - 1 To rec.Left + 1
            ' Left band: columns Left-1 to Left+1 that lie strictly right of XMin, running from
            ' row Top-1 to Bottom+1. Rows at or above YMin are skipped.
            If XX > XMin And XX < bm.Width Then
                For YY = rec.Top - 1 To rec.Bottom + 1
                    If YY <= YMin Then Continue For
                    If YY >= bm.Height Then Exit For
                    aColor = bm.GetPixel(XX, YY)
                    aColor = Converts.InvertColor(aColor)
                    bm.SetPixel(XX, YY, aColor)
                Next
            End If
        Next

        ' Vẽ 2 đường dọc
        For XX = rec.Right - 1 To rec.Right + 1
            ' Right band: columns Right-1 to Right+1 from row Top+2 to Bottom+2, with rows at or
            ' above YMin skipped. Here only the bitmap width limits the columns.
            If XX >= bm.Width Then Exit For
            For YY = rec.Top + 2 To rec.Bottom + 2
                If YY <= YMin Then Continue For
                If YY >= bm.Height Then Exit For
                aColor = bm.GetPixel(XX, YY)
                aColor = Converts.InvertColor(aColor)
                bm.SetPixel(XX, YY, aColor)
            Next
        Next

        ' Three extra pixels on row Bottom-3, across columns Right-1 to Right+1.
        YY = rec.Bottom - 3
        If YY < bm.Height AndAlso rec.Right - 2 < bm.Width Then
            For XX = rec.Right - 1 To rec.Right + 1
                If XX >= bm.Width Then Continue For
                aColor = bm.GetPixel(XX, YY)
                aColor = Converts.InvertColor(aColor)
                bm.SetPixel(XX, YY, aColor)
            Next
        End If

        ' A vertical run of five pixels, rows Bottom-2 to Bottom+2, in column Right-2.
        XX = rec.Right - 2
        If XX < bm.Width AndAlso rec.Bottom - 2 < bm.Height Then
            For YY = rec.Bottom - 2 To rec.Bottom + 2
                If YY >= bm.Height Then Exit For
                aColor = bm.GetPixel(XX, YY)
                aColor = Converts.InvertColor(aColor)
                bm.SetPixel(XX, YY, aColor)
            Next
        End If

        ' The matching five-pixel run in column Right+2, just outside the right band.
        XX = rec.Right + 2
        If XX < bm.Width AndAlso rec.Bottom - 2 < bm.Height Then
            For YY = rec.Bottom - 2 To rec.Bottom + 2
                If YY >= bm.Height Then Exit For
                aColor = bm.GetPixel(XX, YY)
                aColor = Converts.InvertColor(aColor)
                bm.SetPixel(XX, YY, aColor)
            Next
        End If
    End Function
    ''' <summary>
    ''' Draws a horizontal line of alternating 4-pixel black and white segments on row y from x1 to
    ''' x2. It also paints the opposite colour one pixel to the left on the row below. Segment n =
    ''' (X - x1) \ 4 is black when n Mod 2 equals StepMod: with x1 = 10, pixel 17 is in segment 1,
    ''' so it is black for StepMod 1 and white for StepMod 0.
    ''' </summary>
    Private Sub DrawAnimationLineH(ByRef bm As Bitmap, x1 As Integer, x2 As Integer, y As Integer, StepMod As Integer)
        For X As Integer = x1 To x2
            ' In Visual Basic, \ binds tighter than Mod, so this reads ((X - x1) \ 4) Mod 2. A
            ' StepMod other than 0 or 1 never matches, and the whole line comes out white with a
            ' black shadow.
            If (X - x1) \ 4 Mod 2 = StepMod Then
                bm.SetPixel(X, y, Color.Black)
                ' There is no bounds check, and Bitmap.SetPixel throws for coordinates outside the
                ' image, so x1 - 1 and y + 1 must both lie inside bm.
                bm.SetPixel(X - 1, y + 1, Color.White)
            Else
                bm.SetPixel(X, y, Color.White)
                bm.SetPixel(X - 1, y + 1, Color.Black)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Vertical counterpart: segments are counted from y1 down column x, and the opposite colour
    ''' goes one column to the right on the row above.
    ''' </summary>
    Private Sub DrawAnimationLineV(ByRef bm As Bitmap, x As Integer, y1 As Integer, y2 As Integer, StepMod As Integer)
        For Y As Integer = y1 To y2
            If (Y - y1) \ 4 Mod 2 = StepMod Then
                bm.SetPixel(x, Y, Color.Black)
                bm.SetPixel(x + 1, Y - 1, Color.White)
            Else
                bm.SetPixel(x, Y, Color.White)
                bm.SetPixel(x + 1, Y - 1, Color.Black)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Draws a dashed border for a copied range. The top line is on rec.Top and the bottom line on
    ''' rec.Bottom - 1, both running from Left + 2 to Right; the left and right lines are on columns
    ''' rec.Left and rec.Right - 1, both running from Top + 2 to Bottom. A different StepMod swaps
    ''' the segment colours on all four sides at once.
    ''' </summary>
    Friend Function CopyingAnimation(ByRef bm As Bitmap, rec As Rectangle, XMin As Integer, YMin As Integer, StepMod As Integer) As Boolean
        If rec.Width <= 0 Then Return False
        If rec.Height <= 0 Then Return False
        ' Vẽ đường ngang trên
        DrawAnimationLineH(bm, rec.Left + 2, rec.Right, rec.Top, StepMod)
        ' Vẽ đường ngang dưới
        DrawAnimationLineH(bm, rec.Left + 2, rec.Right, rec.Bottom - 1, StepMod)

        ' Vẽ đường dọc trái
        DrawAnimationLineV(bm, rec.Left, rec.Top + 2, rec.Bottom, StepMod)
        ' Vẽ đường dọc phải
        DrawAnimationLineV(bm, rec.Right - 1, rec.Top + 2, rec.Bottom, StepMod)

    End Function

#End Region

    ''' <summary>
    ''' Parses an address such as "B12". The returned Point holds the zero-based row in X and the
    ''' column from ABCHexU in Y, with (-1, -1) for a rejected address.
    ''' </summary>
    Public Function GetCellRowCol(CellAddress As String) As Point
        Return _GetCellRowCol(CellAddress)
    End Function
    Private Function _GetCellRowCol(CellAddress As String) As Point
        Dim d1 As Date = Now
        Try
            If CellAddress = "" Then Return New Point(-1, -1)

            ' Dollar signs of absolute references are dropped first, so "$C$7" parses like "C7". A
            ' space, a sheet separator "!", a quote or "%" rejects the address outright.
            CellAddress = CellAddress.Replace("$", "")
            If CellAddress.Contains(" ") Then Return New Point(-1, -1)
            If CellAddress.Contains("!") Then Return New Point(-1, -1)
            If CellAddress.Contains("'") Then Return New Point(-1, -1)
            If CellAddress.Contains("%") Then Return New Point(-1, -1)

            Dim index As Integer = -1 ' Vị trí của chữ số đầu tiên trong chuỗi

            ' The column letters end at the first digit, found by comparing each character between
            ' "0" and "9". An address with no digit, or one that starts with a digit, has no
            ' column part and is rejected.
            For i As Integer = 0 To CellAddress.Length - 1
                If "0" <= CellAddress(i) And CellAddress(i) <= "9" Then
                    index = i
                    Exit For
                End If
            Next

            If index = -1 Then Return New Point(-1, -1)
            If index = 0 Then Return New Point(-1, -1)

            ' The leading letters go to ABCHexU, and any negative result rejects the address.
            Dim XX As Integer = ABCHexU(CellAddress.Substring(0, index))
            If XX < 0 Then Return New Point(-1, -1)

            Dim sYY As String = CellAddress.Substring(index)

            If sYY = "" Then Return New Point(-1, -1)
            If sYY.Contains(" ") Then Return New Point(-1, -1)
            If sYY.Contains(")") Then Return New Point(-1, -1)
            If sYY.Contains("+") Then Return New Point(-1, -1)
            If sYY.Contains("""") Then Return New Point(-1, -1)
            If sYY.Contains("(") Then Return New Point(-1, -1)

            ' After the character filters above, the remaining text must also pass Checks.IsNumber
            ' to count as a row number.
            If Checks.IsNumber(sYY) = False Then Return New Point(-1, -1)

            ' Address rows are 1-based, so "B12" gives row 11, while row 0 becomes -1 and is
            ' rejected.
            Dim YY As Integer = BrameNix.Converts.ToInt(sYY) - 1
            If YY < 0 Then Return New Point(-1, -1)

            Return New Point(YY, XX)
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Puts a block of cells on the clipboard as text, with rows separated by line breaks and cells
    ''' by tabs, the layout spreadsheet programs paste back as a grid.
    ''' </summary>
    Friend Sub Copy(Data As DataTable, Range As MiraLio.WelroVan.Range)
        _Copy(Data, Range)
    End Sub
    Private Sub _Copy(Data As DataTable, Range As MiraLio.WelroVan.Range)
        Try
            If Data Is Nothing Then Return
            If Range Is Nothing Then Return
            Dim row As DataRow
            Dim Content As String = ""
            For YY As Integer = Range.RowIndex To Range.BottomRowIndex
                ' Rows.Find looks rows up by primary key, so Data needs a primary key whose values
                ' are the grid row numbers. A row number with no matching DataRow is left out of
                ' the text.
                row = Data.Rows.Find(YY)
                If row Is Nothing Then Continue For
                If YY <> Range.RowIndex Then Content += vbNewLine
                For XX As Integer = Range.ColumnIndex To Range.RightColumnIndex
                    If XX <> Range.ColumnIndex Then Content += vbTab
                    ' Columns are taken by position: grid column XX reads the DataTable column at
                    ' ordinal XX, converted to text with BrameNix.Converts.ToStr.
                    Content += BrameNix.Converts.ToStr(row(XX))
                Next
            Next
            Clipboard.SetText(Content)
        Catch ex As Exception
            ' Any exception, including one from the clipboard, is reported through mEEr.Report
            ' instead of reaching the caller.
            BrameNix.mEEr.Report(ex, "GridFunctions._Copy")
        End Try

    End Sub

    ''' <summary>
    ''' Moves the item editor to the cell named by a formula-style address such as ='Tiên
    ''' lượng'!R42, and returns the page handler's result, or False when the address has no usable
    ''' sheet or cell.
    ''' </summary>
    Friend Function GotoGridCell(cellFullAddress As String) As Boolean
        Return _GotoGridCell(cellFullAddress)
    End Function
    Private Function _GotoGridCell(cellFullAddress As String) As Boolean
        Try
            If cellFullAddress = "" Then Return False
            ' Named totals such as =TienLuong.GTVL are first expanded into a full address, so the
            ' parsing below only ever sees the quoted-sheet form.
            cellFullAddress = _GotoGridCell_RepairAddress(cellFullAddress)

            Dim sheetName As String = ""
            Dim cell As String = ""
            If cellFullAddress.StartsWith("=") Then cellFullAddress = cellFullAddress.Substring(1)
            ' Splits on the closing quote plus "!": "'Tiên lượng'!R42" gives "'Tiên lượng" and
            ' "R42", and Substring(1) drops the opening quote to leave the sheet name. A plain
            ' "R42" gives one part and no sheet name, which returns False. Three or more parts
            ' leave cell empty, which also returns False.
            Dim vs() As String = Split(cellFullAddress, "'!")
            If vs.Length = 1 Then
                cell = vs(0)
            ElseIf vs.Length = 2 Then
                sheetName = vs(0).Substring(1)
                cell = vs(1)
            End If
            If cell = "" Then Return False
            With MyHMEditor
                If sheetName = "" Then
                    Return False
                Else
                    ' Both sides are lower-cased, so sheet names match regardless of case. Each
                    ' group of names goes to the handler for the editor page that holds those
                    ' sheets, and an unmatched name reaches Return False.
                    Select Case sheetName.ToLower
                        Case "Tiên lượng".ToLower
                            Return _GotoGridCell_TienLuong(sheetName, cell)
                        Case "Giá vật liệu".ToLower, "Tổng hợp vật liệu".ToLower, "Cước ô tô".ToLower, "Cước sông".ToLower, "Cước TC".ToLower, "Cước bộ".ToLower
                            Return _GotoGridCell_VatLieu(sheetName, cell)
                        Case "Giá nhân công".ToLower, "Tổng hợp nhân công".ToLower, "Bảng tính giá NC".ToLower
                            Return _GotoGridCell_NhanCong(sheetName, cell)
                        Case "Giá ca máy".ToLower, "Tổng hợp máy".ToLower, "Bù giá CM".ToLower, "Bù giá ca máy".ToLower, "Bảng tính giá CM".ToLower
                            Return _GotoGridCell_May(sheetName, cell)
                        Case "Chiết tính".ToLower, "ĐG tổng hợp".ToLower
                            Return _GotoGridCell_DuThau(sheetName, cell)
                    End Select
                End If
                Return False
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "_GotoGridCell")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Expands fixed shorthand names for total cells into full addresses, and returns any other
    ''' input unchanged. The match is on the whole string, including the leading "=".
    ''' </summary>
    Private Function _GotoGridCell_RepairAddress(cellFullAddress As String) As String
        With MyHMEditor
            Select Case cellFullAddress
                Case "=TienLuong.GTVL"
                    ' In Visual Basic, + binds tighter than &, so with LastRowIndex 40 this builds
                    ' "='Tiên lượng'!R42". The Tiên lượng cases add 2 to
                    ' CurentHM.TLData.LastRowIndex, while the summary sheets below add 1 to their
                    ' own grid's LastRowIndex.
                    cellFullAddress = "='Tiên lượng'!R" & CurentHM.TLData.LastRowIndex + 2
                Case "=TienLuong.GTVLC"
                    cellFullAddress = "='Tiên lượng'!R" & CurentHM.TLData.LastRowIndex + 2
                Case "=TienLuong.GTVLP"
                    cellFullAddress = "='Tiên lượng'!S" & CurentHM.TLData.LastRowIndex + 2
                Case "=TienLuong.GTNC"
                    cellFullAddress = "='Tiên lượng'!T" & CurentHM.TLData.LastRowIndex + 2
                Case "=TienLuong.GTM"
                    cellFullAddress = "='Tiên lượng'!U" & CurentHM.TLData.LastRowIndex + 2

                Case "=THVL.TTGiaGoc"
                    cellFullAddress = "='Tổng hợp vật liệu'!L" & .UVatLieu1.GridTHVL1.LastRowIndex + 1
                Case "=THVL.TTGiaTB"
                    cellFullAddress = "='Tổng hợp vật liệu'!N" & .UVatLieu1.GridTHVL1.LastRowIndex + 1
                Case "=THVL.TTGiaHT"
                    cellFullAddress = "='Tổng hợp vật liệu'!Y" & .UVatLieu1.GridTHVL1.LastRowIndex + 1
                Case "=THVL.TTCLGiaHT"
                    cellFullAddress = "='Tổng hợp vật liệu'!AA" & .UVatLieu1.GridTHVL1.LastRowIndex + 1

                Case "=THNC.TTGiaGoc"
                    cellFullAddress = "='Tổng hợp nhân công'!L" & .UNhanCong1.GridTHNC1.LastRowIndex + 1
                Case "=THNC.TTGiaHT"
                    cellFullAddress = "='Tổng hợp nhân công'!Y" & .UNhanCong1.GridTHNC1.LastRowIndex + 1
                Case "=THNC.TTCLGiaHT"
                    cellFullAddress = "='Tổng hợp nhân công'!AA" & .UNhanCong1.GridTHNC1.LastRowIndex + 1

                Case "=THM.TTGiaGoc"
                    cellFullAddress = "='Tổng hợp máy'!L" & .UMay1.GridTHM1.LastRowIndex + 1
                Case "=THM.TTBuGia"
                    cellFullAddress = "='Tổng hợp máy'!W" & .UMay1.GridTHM1.LastRowIndex + 1
                Case "=THM.TTGiaHT"
                    cellFullAddress = "='Tổng hợp máy'!Y" & .UMay1.GridTHM1.LastRowIndex + 1
                Case "=THM.TTCLGiaHT"
                    cellFullAddress = "='Tổng hợp máy'!AA" & .UMay1.GridTHM1.LastRowIndex + 1
            End Select
        End With
        Return cellFullAddress
    End Function

    ''' <summary>
    ''' Shows page 0 and selects the single cell in GridTL1, returning True once the cell parses. An
    ''' unparsable cell returns the Boolean default False, after the tab has already switched.
    ''' </summary>
    Private Function _GotoGridCell_TienLuong(sheetName As String, cell As String) As Boolean
        With MyHMEditor
            .TabControl_Content.SelectedIndex = 0
            Dim pp As Point = _GetCellRowCol(cell)
            If pp.X >= 0 And pp.Y >= 0 Then
                With .UTienLuong1.GridTL1
                    .RangeSelected = New Range(pp.X, pp.Y)
                    ' Scrolls only forward, when the target row is at or past StartRow +
                    ' ViewDataRowCount. With StartRow 5, ViewDataRowCount 20 and row 41, 25 <= 41,
                    ' so StartRow becomes Max(5, 41 - 20 + 2) = 23. A target above StartRow leaves
                    ' StartRow unchanged.
                    If .StartRow + .ViewDataRowCount <= pp.X Then
                        .StartRow = Math.Max(5, pp.X - .ViewDataRowCount + 2)
                    End If
                    .Draw()
                End With
                Return True
            End If
        End With
    End Function
    ''' <summary>
    ''' Shows page 1, switches the materials sub-tab through SelectedTabChanged and picks the grid
    ''' for the sheet. A sheet name with no case here leaves tab empty and eGrid Nothing, and the
    ''' function then returns False.
    ''' </summary>
    Private Function _GotoGridCell_VatLieu(sheetName As String, cell As String) As Boolean
        With MyHMEditor
            .TabControl_Content.SelectedIndex = 1
            ' eGrid is late bound, so its members are resolved at run time. The type is matched by
            ' name string, and only SoltaVex takes GotoCell.
            Dim eGrid As Object = Nothing
            If sheetName <> "" Then
                Dim tab As String = ""
                Select Case sheetName.ToLower
                    Case "Giá vật liệu".ToLower : tab = "GiaVL" : eGrid = .UVatLieu1.GridGiaVL1
                    Case "Tổng hợp vật liệu".ToLower : tab = "THVL" : eGrid = .UVatLieu1.GridTHVL1
                    Case "Cước ô tô".ToLower : tab = "CuocOto" : eGrid = .UVatLieu1.es_CuocOto
                    Case "Cước sông".ToLower : tab = "CuocSong" : eGrid = .UVatLieu1.es_CuocSong
                    Case "Cước TC".ToLower : tab = "CuocBo" : eGrid = .UVatLieu1.es_CuocTC
                End Select
                .UVatLieu1.SelectedTabChanged(tab)
            End If
            Dim pp As Point = _GetCellRowCol(cell)
            If pp.X >= 0 And pp.Y >= 0 Then
                If Not eGrid Is Nothing Then
                    Dim tname As String = eGrid.GetType.Name
                    ' SoltaVex grids move their own selection through GotoCell, taking the row
                    ' first and then the column. Other grids get RangeSelected set and the same
                    ' forward-only scroll as the Tiên lượng page, applied only when the grid has a
                    ' ViewDataRowCount member.
                    If tname = "SoltaVex" Then
                        eGrid.GotoCell(pp.X, pp.Y)
                        eGrid.Draw()
                    Else
                        With eGrid

                            .RangeSelected = New Range(pp.X, pp.Y)
                            If ContainsMethodOrProperty(eGrid, "ViewDataRowCount") Then
                                If .StartRow + .ViewDataRowCount <= pp.X Then
                                    .StartRow = Math.Max(5, pp.X - .ViewDataRowCount + 2)
                                End If
                            End If
                            .Draw()
                        End With

                    End If
                    Return True
                End If
            End If
        End With


    End Function
    ''' <summary>
    ''' Shows page 2, sets the labour sub-tab by index 0, 1 or 2 according to the sheet, then
    ''' selects the cell the same way as the materials handler.
    ''' </summary>
    Private Function _GotoGridCell_NhanCong(sheetName As String, cell As String) As Boolean
        With MyHMEditor
            .TabControl_Content.SelectedIndex = 2
            Dim eGrid As Object = Nothing
            If sheetName <> "" Then
                Select Case sheetName.ToLower
                    Case "Giá nhân công".ToLower : .UNhanCong1.Tab_Main.SelectedIndex = 0 : eGrid = .UNhanCong1.GridGiaNC1
                    Case "Tổng hợp nhân công".ToLower : .UNhanCong1.Tab_Main.SelectedIndex = 1 : eGrid = .UNhanCong1.GridTHNC1
                    Case "Bảng tính giá NC".ToLower : .UNhanCong1.Tab_Main.SelectedIndex = 2 : eGrid = .UNhanCong1.GridTinhGiaNC1
                End Select
            End If
            Dim pp As Point = _GetCellRowCol(cell)
            If pp.X >= 0 And pp.Y >= 0 Then
                If Not eGrid Is Nothing Then
                    Dim tname As String = eGrid.GetType.Name
                    If tname = "SoltaVex" Then
                        eGrid.GotoCell(pp.X, pp.Y)
                        eGrid.Draw()
                    Else
                        With eGrid
                            .RangeSelected = New Range(pp.X, pp.Y)
                            If ContainsMethodOrProperty(eGrid, "ViewDataRowCount") Then
                                ' The Bảng tính giá NC grid is never scrolled here; it only gets
                                ' the selection and a redraw.
                                If sheetName.ToLower <> "Bảng tính giá NC".ToLower Then
                                    If .StartRow + .ViewDataRowCount <= pp.X Then
                                        .StartRow = Math.Max(5, pp.X - .ViewDataRowCount + 2)
                                    End If
                                End If
                            End If
                            .Draw()
                        End With
                    End If
                    Return True
                End If
            End If
        End With

    End Function
    ''' <summary>
    ''' Shows page 3, selects the machine sub-tab by name on InvTabControl1 and redraws the tabs
    ''' before selecting the cell. The last three named sheets all target GridTinhGiaM1, under
    ''' different tab names.
    ''' </summary>
    Private Function _GotoGridCell_May(sheetName As String, cell As String) As Boolean
        With MyHMEditor
            .TabControl_Content.SelectedIndex = 3
            Dim eGrid As Object = Nothing
            If sheetName <> "" Then
                Dim tab As String = ""
                Select Case sheetName.ToLower
                    Case "Giá ca máy".ToLower : tab = "GiaM" : eGrid = .UMay1.GridGiaM1
                    Case "Tổng hợp máy".ToLower : tab = "THM" : eGrid = .UMay1.GridTHM1
                    Case "Bù giá ca máy".ToLower, "Bù giá CM".ToLower : tab = "BGCM" : eGrid = .UMay1.GridBGCM1
                    Case "Bảng tính giá CM".ToLower : tab = "BangTinhGiaM" : eGrid = .UMay1.GridTinhGiaM1
                    Case "Tổng hợp thợ lái".ToLower : tab = "THTL" : eGrid = .UMay1.GridTinhGiaM1
                    Case "Tổng hợp NL".ToLower : tab = "THNL" : eGrid = .UMay1.GridTinhGiaM1
                End Select
                With .UMay1.InvTabControl1
                    .SelectedTabName = tab
                    .DrawTabs()
                End With
            End If

            Dim pp As Point = _GetCellRowCol(cell)
            If pp.X >= 0 And pp.Y >= 0 Then
                If Not eGrid Is Nothing Then
                    Dim tname As String = eGrid.GetType.Name
                    If tname = "SoltaVex" Then
                        eGrid.GotoCell(pp.X, pp.Y)
                        eGrid.Draw()
                    Else
                        With eGrid
                            .RangeSelected = New Range(pp.X, pp.Y)
                            If ContainsMethodOrProperty(eGrid, "ViewDataRowCount") Then
                                If .StartRow + .ViewDataRowCount <= pp.X Then
                                    .StartRow = Math.Max(5, pp.X - .ViewDataRowCount + 2)
                                End If
                            End If
                            ' After scrolling, a grid that has VScrollBar1 gets its bar value set
                            ' to the new StartRow, so the bar follows the view. A value the bar
                            ' rejects is swallowed by the empty Catch.
                            If ContainsMethodOrProperty(eGrid, "VScrollBar1") Then
                                Try
                                    .VScrollBar1.Value = .StartRow
                                Catch ex As Exception

                                End Try
                            End If
                            .Draw()
                        End With
                    End If
                    Return True
                End If
            End If
        End With

    End Function
    ''' <summary>Selects a cell of the unit price tab (page 4 of the item editor): the breakdown table or the unit price summary.</summary>
    Private Function _GotoGridCell_DuThau(sheetName As String, cell As String) As Boolean
        With MyHMEditor
            .TabControl_Content.SelectedIndex = 4
            ' tab is assigned to the tab control even for an unmatched sheet name; in that case it
            ' is empty, eGrid stays Nothing, and the check below returns False.
            Dim eGrid As Object = Nothing, tab As String = ""
            Select Case sheetName.ToLower
                Case "Chiết tính".ToLower : tab = "ChietTinh" : eGrid = .UDuThau1.GridChietTinh1.BangChietTinh
                Case "ĐG tổng hợp".ToLower : tab = "DGDuThau" : eGrid = .UDuThau1.GridDGTH1
            End Select
            .UDuThau1.InvTabControl1.SelectedTabName = tab
            Dim pp As Point = _GetCellRowCol(cell)
            ' Unlike the other page handlers, this one returns False explicitly for an unknown
            ' sheet or a bad address, and True after drawing.
            If eGrid Is Nothing OrElse pp.X < 0 OrElse pp.Y < 0 Then Return False
            With eGrid
                ' Of these sheets only the breakdown table cChietTinhTheoTHKPHM keeps a selection (RangeSelected);
                ' cChietTinhDoc and the unit price summary keep none, so they are only scrolled and redrawn.
                If ContainsMethodOrProperty(eGrid, "RangeSelected") Then .RangeSelected = New Range(pp.X, pp.Y)
                If ContainsMethodOrProperty(eGrid, "ViewDataRowCount") Then
                    If .StartRow + .ViewDataRowCount <= pp.X Then
                        .StartRow = Math.Max(5, pp.X - .ViewDataRowCount + 2)
                    End If
                End If
                .Draw()
            End With
            Return True
        End With
    End Function

    ''' <summary>True when the object's class has a member (property, method or field) of that name, for the late-bound grids.</summary>
    Private Function ContainsMethodOrProperty(ByVal o As Object, ByVal Name As String) As Boolean
        ' Searches instance members, public or not, so a private or protected member of the grid's
        ' class counts; Shared members are not searched, and Nothing gives False.
        If o Is Nothing Then Return False
        Return o.GetType.GetMember(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).Length > 0
    End Function

    Private Function _GotoGridCell_THKPHM(sheetName As String, cell As String) As Boolean

    End Function
    Private Function _GotoGridCell_PTVT(sheetName As String, cell As String) As Boolean

    End Function

    ''' <summary>
    ''' Fills a red marker in the cell's top-right corner through the points (Right-6, Top), (Right,
    ''' Top+6) and (Right, Top). FillClosedCurve with tension 0.5 bends the edges between these
    ''' points, so the mark is a rounded triangle about 6 pixels on a side rather than a
    ''' straight-edged one.
    ''' </summary>
    Friend Function DrawCommentConner(ByRef gr As Graphics, CellRec As Rectangle) As Boolean
        Dim Pnt1 As New Point(CellRec.Right - 6, CellRec.Top)
        Dim Pnt2 As New Point(CellRec.Right, CellRec.Top + 6)
        Dim Pnt3 As New Point(CellRec.Right, CellRec.Top)
        Dim ClosedCurvePoints() As Point = New Point() {Pnt1, Pnt2, Pnt3}
        gr.FillClosedCurve(Brushes.Red, ClosedCurvePoints, System.Drawing.Drawing2D.FillMode.Winding, 0.5F)
    End Function
End Module
End Namespace
