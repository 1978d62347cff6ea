' Paints a spreadsheet-like grid onto the Pic_Main image. _Draw gets a Graphics for the picture
' and lays out the headers, then passes a running top coordinate to DrawData. DrawData selects the
' visible rows from _Data and hands each one to DrawDataRow. DrawDataRow writes one row cell by
' cell from left to right and returns the next row's top through its ByRef argument. After the
' data pass, _Draw sizes the row header to the digit count of the last visible row and repeats the
' whole pass when that width changes. Once the Try block is entered, the selection overlay and
' scroll map are refreshed after every attempt, whether it succeeds or not.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports RenreDex.Zendaria.WelroVan
Imports RenreDex.Zendaria.Model

Partial Public Class GridBGCMQT
    Inherits UserControl

    ''' <summary>
    ''' Size of Pic_Main, captured at the start of each draw; a width below 1 or a height not larger
    ''' than ColumnHeaderHeight stops drawing.
    ''' </summary>
    Private PicSize As Size
    ''' <summary>
    ''' Width of the row-number column. _Draw resets it to 27, 34, 40, 47 or 54 pixels, depending on
    ''' how many digits the last visible row index has, and copies it into SheetView.
    ''' </summary>
    Friend RowHeaderWidth As Integer
    Friend ColumnHeaderHeight As Integer
    ''' <summary>
    ''' Minimum height for rows whose stored Height is 0 and whose TenVT text measures shorter than
    ''' this.
    ''' </summary>
    Friend DefaultRowHeight As Integer

    ''' <summary>
    ''' Background for editable cells that hold a usable value; it is painted before the text so the
    ''' text stays on top.
    ''' </summary>
    Friend EnableCellBrush As SolidBrush
    ''' <summary>
    ''' Background for editable cells whose value is empty, zero, not positive or listed in
    ''' ErrorCells, depending on the column.
    ''' </summary>
    Friend ErrorCellBrush As SolidBrush

    ''' <summary>
    ''' Dotted pen for the rule under each row's data cells; HeaderGridPen draws the matching rule
    ''' under the row number and the column separators in the header band.
    ''' </summary>
    Private GridDotPen As Pen
    Private HeaderGridPen As Pen

    ''' <summary>
    ''' Decimal places for the price columns, and for CLGia and BuGia values that are zero or at
    ''' least 1000.
    ''' </summary>
    Friend Round_LamTronGia As Byte
    ''' <summary>
    ''' Data area. Its width runs from the end of the row header to the right edge of the
    ''' ColIndex_MoreInfo column, and DrawData uses its right edge for the closing line.
    ''' </summary>
    Private GridRec As Rectangle
    ''' <summary>
    ''' Largest number of rows seen on screen across draws; DrawData only ever raises it.
    ''' </summary>
    Friend ViewDataRowCountMax As Integer
    ''' <summary>
    ''' When True, the MSVT code is still shown for rows whose STT cell is empty.
    ''' </summary>
    Friend HienMSThanhPhan As Boolean

    ''' <summary>
    ''' Draws one row at top T. If its Height is zero or more, the drawn height is added to T; a
    ''' negative Height skips the row and leaves T unchanged. A column is drawn only when its width
    ''' is above zero and its index is at least StartColumn. aa then moves right by the width of the
    ''' previously drawn column, which M still holds, so hidden columns take no space.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As System.Drawing.Graphics, ByVal DR As DataRow, ByRef T As Integer)
        Dim Cellselect As New Range(-1, -1, 0, 0)
        Dim Cell As String
        Dim CT As Integer, C As Integer
        Dim M As Rectangle
        Dim aa As Integer

        Dim Bright As SolidBrush = Brushes.Black
        Dim Fontchu As Font
        Dim HD As Boolean
        Dim loaiHP As String

        With DR

            Dim H As Integer = CInt(.Item("Height"))


            If H >= 0 Then
                loaiHP = CStr(.Item("LoaiHP"))

                ' Rows whose LoaiHP is "M" are written in bold, and the same font is used when
                ' measuring auto height.
                If loaiHP = "M" Then
                    Fontchu = mFonts.BaseFonts_BaseBold
                Else
                    Fontchu = mFonts.BaseFonts_Base
                End If


                ' A stored Height of 0 means auto size: the TenVT text is measured wrapped to that
                ' column's width, then raised to DefaultRowHeight. For example, one line measuring
                ' 14 against a default of 20 gives 20.
                If H = 0 Then
                    Cell = CStr(.Item("TenVT"))
                    If Cell <> "" Then H = CInt(gr.MeasureString(Cell, Fontchu, New SizeF(Me(Me.ColIndex_TenVT), 100)).Height)
                    If H < DefaultRowHeight Then
                        H = DefaultRowHeight
                    End If
                End If
                CT = CInt(.Item("RowIndex"))
                ' The row number is the 1-based RowIndex, drawn in a box slightly wider than the
                ' header so it spans its borders; SheetView records the header rectangle under the
                ' row's index.
                M = New Rectangle(-2, T, Me.RowHeaderWidth + 4, H)
                gr.DrawString(CStr(CT + 1), mFonts.HeaderFont, Brushes.Black, M, mStringFormats.StrFormatBottomCenter)
                SheetView.RowAdd(CT, New Rectangle(0, T, Me.RowHeaderWidth, H))

                aa = Me.RowHeaderWidth
                ' M starts empty so the first drawn column begins exactly at RowHeaderWidth.
                M = New Rectangle(0, 0, 0, 0)

                ' The state column gets only its right border, no text, and its width is taken
                ' from Me(0).
                C = Me.ColIndex_State
                If ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    M = New Rectangle(aa, T, Me(0), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                C = Me.ColIndex_STT
                Cell = Converts.ToStr(.Item(C), "")
                ' An empty STT cell sets HD. HD hides the MSVT code unless HienMSThanhPhan is set,
                ' and prefixes the TenVT text with " - ". An STT of "0" is left blank.
                HD = (Cell = "")
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    If Cell <> "0" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopCenter)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                C = Me.ColIndex_MSVT
                Cell = Converts.ToStr(.Item(C), "")
                If HD And Not HienMSThanhPhan Then Cell = ""
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    aa = aa + M.Width
                    ' Left-aligned text is inset 3 pixels, while the border below still uses the
                    ' full column width.
                    M = New Rectangle(aa + 3, T + 1, Me(C) - 3, H - 1)
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopLeft)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                'Tóm tắt công việc
                C = Me.ColIndex_TenVT
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    Cell = Converts.ToStr(.Item(C), "")
                    If HD Then Cell = " - " & Cell
                    aa = aa + M.Width
                    M = New Rectangle(aa + 3, T + 1, Me(C) - 3, H - 2)
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopLeft)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                C = Me.ColIndex_DVTinh
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    Cell = Converts.ToStr(.Item(C), "")
                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopCenter)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If


                ' Four decimals; an editable cell whose text is empty or "0" gets the error fill.
                C = Me.ColIndex_KLDM
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    Cell = Converts.FormatDouble(Converts.ToDbl(.Item(C), 0), 4, False, True)
                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    If Not Me.IsReadOnlyCell(CT, C) Then  'Bôi màu trước khi vẽ String
                        If Cell = "" Or Cell = "0" Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        End If
                    End If
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopRight)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                'Nhap lieu phu
                C = Me.ColIndex_NLPhu
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    ' An editable zero gets the error fill. A value of exactly 1 is shown blank,
                    ' so 1.25 appears but 1 shows nothing.
                    Cell = CStr(Converts.ToDbl(.Item(C), 0))
                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    If Not Me.IsReadOnlyCell(CT, C) Then
                        If CDbl(Cell) = 0 Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        End If
                    End If
                    If CDbl(Cell) = 1 Then Cell = "" Else Cell = Converts.FormatDouble(Cell, 4, False, True)
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopRight)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                'Tong
                C = Me.ColIndex_Tong
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    Cell = Converts.FormatDouble(.Item(C), 4, False, True)
                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopRight)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                'Gia Goc
                C = Me.ColIndex_GiaGoc
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    ' The cell text goes through a Range, and its Value is formatted with
                    ' Round_LamTronGia decimals. "NL" rows get the fill even when the cell is
                    ' read-only.
                    Cell = Converts.FormatDouble(New Range(1, 1, Converts.ToStr(.Item(C), "")).Value, Me.Round_LamTronGia, False, True)
                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    If Not Me.IsReadOnlyCell(CT, C) Or loaiHP = "NL" Then  'Bôi màu trước khi vẽ String
                        If Cell = "" Or Cell = "0" Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        End If
                    End If
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopRight)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                'He So
                C = Me.ColIndex_HeSo
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    Dim heso As Double = 1
                    ' The default of 1 is replaced at once; unreadable text becomes 0, and an
                    ' editable value at or below 0 gets the error fill.
                    heso = Converts.ToDbl(New Range(1, 1, Converts.ToStr(.Item(C), "")).Value, 0)
                    Cell = Converts.FormatDouble(heso, 4, False, True)
                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    If Not Me.IsReadOnlyCell(CT, C) Then  'Bôi màu trước khi vẽ String
                        If heso <= 0 Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        End If
                    End If
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopRight)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                'Gia hien tai
                C = Me.ColIndex_GiaHT
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    Cell = New Range(1, 1, Converts.ToStr(.Item(C), "")).Value
                    Cell = Converts.FormatDouble(Cell, Me.Round_LamTronGia, False, True)
                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    ' Like GiaGoc, "NL" rows are filled even when read-only. Besides an empty or
                    ' zero value, the error fill also appears when ErrorCells holds the column's
                    ' header label followed by the 1-based row number. The label is the same
                    ' ABCHex text that _Draw writes above the column.
                    If Not Me.IsReadOnlyCell(CT, C) Or loaiHP = "NL" Then  'Bôi màu trước khi vẽ String
                        If Cell = "" Or Cell = "0" Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        ElseIf Me.ErrorCells.ContainsKey(mMath.ABCHex(C) & (CT + 1)) Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(aa + 1, T + 1, Me(C) - 1, H - 1))
                        End If
                    End If
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopRight)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                'Chenh loech gia
                C = Me.ColIndex_CLGia
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    Dim clg As Double = Converts.ToDbl(.Item(C), 0)
                    ' Nonzero values below 1000, negatives included, get one decimal; zero and
                    ' values of 1000 or more use Round_LamTronGia, and "0" is shown blank. For
                    ' example, 12.34 shows one decimal while 2500 uses the price precision.
                    If clg < 1000 And clg <> 0 Then
                        Cell = Converts.FormatDouble(clg, 1, False, True)
                    Else
                        Cell = Converts.FormatDouble(clg, Me.Round_LamTronGia, False, True)
                    End If

                    If Cell = "0" Then Cell = ""

                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopRight)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If
                'Bu gia
                C = Me.ColIndex_BuGia
                If Me.ColWidths(C) > 0 AndAlso C >= StartColumn Then
                    Dim bg As Double = Converts.ToDbl(.Item(C), 0)
                    ' Same formatting rule as CLGia.
                    If bg < 1000 And bg <> 0 Then
                        Cell = Converts.FormatDouble(bg, 1, False, True)
                    Else
                        Cell = Converts.FormatDouble(bg, Me.Round_LamTronGia, False, True)
                    End If

                    If Cell = "0" Then Cell = ""

                    aa = aa + M.Width
                    M = New Rectangle(aa, T + 1, Me(C), H - 1)
                    If Cell <> "" Then gr.DrawString(Cell, Fontchu, Bright, M, mStringFormats.StrFormatTopRight)
                    M = New Rectangle(aa, T, Me(C), H)
                    gr.DrawLine(Pens.Black, M.Right, M.Top, M.Right, M.Bottom)
                End If

                ' T moves to the next row's top for the caller; aa plus the last drawn width is
                ' the row's right edge, where the dotted rule ends.
                T = T + H
                aa += M.Width
                gr.DrawLine(Me.HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                gr.DrawLine(Me.GridDotPen, RowHeaderWidth + 2, T, aa, T)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Selects rows with RowIndex at or after StartRow, ordered by RowIndex; when HienCongTac is
    ''' False, only rows with TLRowIndex below 0 are kept. It draws them downward from T until T
    ''' reaches the bottom of Pic_Main.
    ''' </summary>
    Private Sub DrawData(ByRef gr As System.Drawing.Graphics, ByRef T As Integer, Optional ByVal HienCongTac As Boolean = True)
        If Me.RowCount <= 0 Then Exit Sub

        'Them dieu kien
        Dim st As String = "(RowIndex>=" & StartRow & ")"

        If HienCongTac = False Then st &= " AND (TLRowIndex<0)"
        'Lay vat lieu
        Dim DRs As DataRow() = Me._Data.Select(st, "RowIndex")
        If DRs Is Nothing OrElse DRs.Length = 0 Then Exit Sub
        Dim X As Integer = Me.RowHeaderWidth
        For RI As Integer = 0 To DRs.Length - 1
            st = Converts.ToStr(DRs(RI).Item("MSVT"), "").ToUpper
            DrawDataRow(gr, DRs(RI), T)
            ' The row crossing the bottom edge counts as visible, so the count is RI + 1 there.
            ' Rows with negative Height still count. If rows run out first, ViewDataRowCount takes
            ' the running maximum, which can exceed the rows drawn on this pass.
            If T >= Pic_Main.Height Then
                Me.ViewDataRowCount = RI + 1
                Me.ViewDataRowCountMax = Math.Max(Me.ViewDataRowCountMax, Me.ViewDataRowCount)

                Exit For
            Else
                Me.ViewDataRowCountMax = Math.Max(Me.ViewDataRowCountMax, RI + 1)
                Me.ViewDataRowCount = Me.ViewDataRowCountMax
            End If

        Next RI
        ' Closing line under the last drawn row, across the width of GridRec.
        gr.DrawLine(Pens.Black, Me.RowHeaderWidth, T, Me.GridRec.Right, T)
    End Sub
    

#Region "Draw"

    ''' <summary>
    ''' Returns True only when the whole grid was drawn.
    ''' </summary>
    Public Function Draw() As Boolean
        Return _Draw()
    End Function

    Private Function _Draw() As Boolean
        ' This check sits outside Try, so the Finally refresh does not run when startup has not
        ' completed.
        If Not AppMain.StartUpOK Then Return False
        Try
            Me.PicSize = Me.Pic_Main.Size

            ' This return is inside Try, so the selection overlay and scroll map are still
            ' refreshed.
            If Me.PicSize.Width < 1 Or Me.PicSize.Height <= Me.ColumnHeaderHeight Then Return False


' Restart point when the row header width changes. The graphics are fetched again and the
' SheetView rows cleared, so rectangles from the discarded pass do not remain.
Redraw:
            BitmapUtil.GetGraphics(Me.gr, Me.Pic_Main.Image, Me.PicSize)
            SheetView.RowClear()

            gr.TextContrast = 10


            ' Data width is the right edge of the MoreInfo column minus the row header width.
            GridRec.Width = GridFunctions.ColumnRight(Me.ColIndex_MoreInfo, Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn) - Me.RowHeaderWidth
            InitHeaderRanges()
            DrawHeaders()

            Dim Y As Integer = ColumnHeaderHeight
            Dim X As Integer = RowHeaderWidth

            '###################################Ve du lieu###################################################
            Y = ColumnHeaderHeight + Me.RowHeights(0) + Me.RowHeights(1) + Me.RowHeights(2) + Me.RowHeights(3) + Me.RowHeights(4)
          
            ' Data begins below the column header band plus RowHeights(0) through RowHeights(4).
            GridRec = New Rectangle(RowHeaderWidth, Y, Me.GridRec.Width, 333)

            ' Y comes back as the bottom of the last drawn row; EndRow is the zero-based index of
            ' the last visible row.
            DrawData(gr, Y, True) 'Chi tiet
            Dim EndRow As Integer = StartRow + ViewDataRowCount - 1

            ' Row header width grows with the digit count of EndRow; for example, StartRow 995
            ' with 10 visible rows gives EndRow 1004, which selects 34. On a change, the headers
            ' are rebuilt and everything is redrawn from Redraw, and the next pass finds the width
            ' already matching. An EndRow of 10,000,000 or more keeps the current width.
            If EndRow < 1000 Then
                If Me.RowHeaderWidth <> 27 Then
                    RowHeaderWidth = 27 : SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                    GoTo Redraw
                End If
            ElseIf EndRow < 10000 Then
                If Me.RowHeaderWidth <> 34 Then
                    RowHeaderWidth = 34 : SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                    GoTo Redraw
                End If
            ElseIf EndRow < 100000 Then
                If Me.RowHeaderWidth <> 40 Then
                    RowHeaderWidth = 40 : SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                    GoTo Redraw
                End If
            ElseIf EndRow < 1000000 Then
                If Me.RowHeaderWidth <> 47 Then
                    RowHeaderWidth = 47 : SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                    GoTo Redraw
                End If
            ElseIf EndRow < 10000000 Then
                If Me.RowHeaderWidth <> 54 Then
                    RowHeaderWidth = 54 : SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                    GoTo Redraw
                End If
            End If

            ' Column separators and labels are drawn after the data. Only visible columns at or
            ' after StartColumn advance X, and each label is ABCHex of the column index.
            For I As Integer = 0 To Me.ColWidths.Length - 1
                If I >= Me.StartColumn AndAlso Me.ColWidths(I) > 0 Then
                    X = X + Me(I)
                    gr.DrawLine(Me.HeaderGridPen, X, 1, X, Me.ColumnHeaderHeight - 1)

                    Dim R As New Rectangle(X - Me(I), 0, Me(I), Me.ColumnHeaderHeight)
                    gr.DrawString(mMath.ABCHex(I), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                End If
            Next I
            Return True

        Catch ex As Exception
            ' Any failure is reported, and the method returns False without retrying.
            mEEr.Report(ex, "GridBGCM.Draw", "", Nothing)
            Return False
        Finally
            ' Runs after success, failure or the size check, overlaying the selection and updating
            ' the scroll map on whatever was drawn.
            SheetView.DrawRangeSelected(Me.Pic_Main, gr, RangeSelected, StartRow, True, True)
            RefreshScrollMap()
        End Try
    End Function


#End Region

End Class
