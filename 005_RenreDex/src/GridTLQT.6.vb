' Renders a quantity and cost grid into the picture box's bitmap and maps mouse positions back to
' grid cells. _Draw repeatedly gets a Graphics, draws the headers and calls DrawTLData. DrawTLData
' paints data rows from StartRow until the picture is full and, once the last row is reached,
' appends one or three total rows through Draw_SUM. _Draw then widens the row header to fit the
' last visible row number and redraws if the width changed. Its Finally block rebuilds the column
' rights and row tops that GetRowIndexFromY, GetColumnIndexFromX and GetRange use for hit testing.
' RowHeights is shared state: slots 0 to 4 belong to header rows, and drawn data rows start at
' slot 5.
Imports System.ComponentModel
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

#Region "Draw Code"
    ''' <summary>
    ''' Draws the data rows starting at StartRow, with Top as the y of the first data row. Each
    ''' row's drawn height goes into RowHeights, and ViewDataRowCount and LastViewRowIndex are
    ''' updated. If no data row exists, one is added first so the grid is never empty. Nothing is
    ''' drawn when StartRow is past the last row.
    ''' </summary>
    Public Sub DrawTLData(ByRef gr As Graphics, Top As Integer)
        Dim Rows() As DataRow, Cols() As DataRow
        Dim r As Integer, i As Integer
        Dim ColIndex As Integer, RowIndex As Integer
        Dim T As Integer
        Dim DrawH As Integer

        With TLData
            If .Data Is Nothing Then
                .RowAdd()
            Else
                If .Data.Rows.Count = 0 Then
                    .RowAdd()
                End If
            End If

            If StartRow > .LastRowIndex Then Return
        End With

        ExpandRecs = Nothing

        'Delete Old Row Index = 4
        Rows = TLData.Data.Select("RowIndex<=4", "RowIndex")
        If Not Rows Is Nothing Then
            For i = 0 To Rows.Length - 1
                Rows(i).Delete()
            Next
        End If
        ' AcceptChanges commits the deletions, so the removed rows leave the table before it is
        ' selected again.
        TLData.Data.AcceptChanges()
        Rows = TLData.Data.Select("RowIndex>=" & StartRow, "RowIndex")
        If Rows Is Nothing Then Return

        Dim xT As Integer
        xT = Top
        Dim xR As Integer
        xR = RowHeaderWidth
        Dim vRowDraw As Integer
        vRowDraw = 0
        Dim LastRowSumDraw As Integer = -1
        ViewDataRowCount = 0
        For r = 0 To Rows.Length - 1
            RowIndex = CInt(Rows(r)("RowIndex"))
            If RowIndex >= 11 Then RowIndex = RowIndex
            vRowDraw += 1

            DrawH = 0
            ' LastRowSumDraw starts at -1, so the first row is always drawn. A row whose index is
            ' below LastRowSumDraw is not drawn and keeps DrawH at 0, so it adds no height and
            ' does not count as viewed.
            If RowIndex >= LastRowSumDraw Then DrawTLDataRow(gr, Rows(r), xT, DrawH, LastRowSumDraw)

            ' The first drawn row uses slot 5, after the five header slots; for example, the third
            ' drawn row writes slot 7. The array grows by one each pass, and its contents are
            ' kept.
            ReDim Preserve RowHeights(5 + vRowDraw - 1)
            If DrawH > 0 Then
                xT += DrawH
                RowHeights(5 + vRowDraw - 1) = DrawH
                ViewDataRowCount += 1
            End If

            ' Stops at the first row whose bottom reaches the picture height. That row is still
            ' recorded as the last viewed row, even though it may be cut off.
            If xT >= PicSize.Height Then
                LastViewRowIndex = RowIndex
                Exit For
            End If

            LastViewRowIndex = RowIndex
        Next
        vRowDraw += 1
        xR = LastColumnRight
        gr.DrawLine(Pens.Black, 1, xT, xR, xT)

        ' vRowDraw equals Rows.Length + 1 only when the loop reached the final row, either by
        ' finishing or by exiting on that row. Totals are therefore drawn only when the end of the
        ' data is on screen.
        If vRowDraw = Rows.Length + 1 Then
            ' Totals are drawn only when at least one of the value columns 17 to 20 has a nonzero
            ' width.
            If Columns(17).Width + Columns(18).Width + Columns(19).Width + Columns(20).Width > 0 Then
                Dim filter As String
                ' The main totals leave out rows whose MSCV starts with '@' or '#', rows whose
                ' MSCV is 'Ñ' (the group rows, see GetRange), and rows with a negative STT.
                ' Compute's result goes through ToDbl with 0 as the default.
                filter = "(MSCV NOT LIKE '@*') AND (MSCV<>'Ñ')AND(MSCV NOT LIKE '#*')AND(STT>=0)"
                Dim GTVL As Double, GTVLp As Double, GTNC As Double, GTM As Double
                GTVL = ToDbl(TLData.Data.Compute("Sum(GTVL)", filter), 0)
                GTVLp = ToDbl(TLData.Data.Compute("Sum(GTVLp)", filter), 0)
                GTNC = ToDbl(TLData.Data.Compute("Sum(GTNC)", filter), 0)
                GTM = ToDbl(TLData.Data.Compute("Sum(GTM)", filter), 0)

                Dim GTVL_TB As Double, GTVLp_TB As Double, GTNC_TB As Double, GTM_TB As Double
                ' The second set of sums covers only the rows whose MSCV starts with '@'.
                filter = "(MSCV LIKE '@*')"
                GTVL_TB = ToDbl(TLData.Data.Compute("Sum(GTVL)", filter), 0)
                GTVLp_TB = ToDbl(TLData.Data.Compute("Sum(GTVLp)", filter), 0)
                GTNC_TB = ToDbl(TLData.Data.Compute("Sum(GTNC)", filter), 0)
                GTM_TB = ToDbl(TLData.Data.Compute("Sum(GTM)", filter), 0)

                ' With the flag on and any '@' sum nonzero, three rows are drawn: the combined
                ' total, the non-'@' total, then the '@' total. For example, GTVL 100 and GTVL_TB
                ' 20 show 120, then 100, then 20. Otherwise one total row is drawn.
                If AppMain.GridTL_SUMTB And (GTVL_TB <> 0 Or GTVLp_TB <> 0 Or GTNC_TB <> 0 Or GTM_TB <> 0) Then
                    SUM_RowCount = 3
                    ' Draw_SUM advances xT and RowIndex by reference and returns the row height in
                    ' DrawH. That height goes into the next RowHeights slot after the data rows.
                    Draw_SUM(gr, xT, RowIndex, txt_CongHangMuc, GTVL + GTVL_TB, GTVLp + GTVLp_TB, GTNC + GTNC_TB, GTM + GTM_TB, mFonts.THMFont, Color.Blue, AppMain.Color_ColTitleBG, DrawH)
                    ReDim Preserve RowHeights(5 + vRowDraw - 1)
                    RowHeights(5 + vRowDraw - 1) = DrawH
                    vRowDraw += 1
                    Draw_SUM(gr, xT, RowIndex, txt_CongHangMuc_XL, GTVL, GTVLp, GTNC, GTM, mFonts.BaseFonts_10Bold, Color.Black, Color.FromArgb(250, 250, 250), DrawH)
                    ReDim Preserve RowHeights(5 + vRowDraw - 1)
                    RowHeights(5 + vRowDraw - 1) = DrawH
                    vRowDraw += 1
                    Draw_SUM(gr, xT, RowIndex, txt_CongHangMuc_TB, GTVL_TB, GTVLp_TB, GTNC_TB, GTM_TB, mFonts.BaseFonts_10Bold, Color.Black, Color.FromArgb(250, 250, 250), DrawH)
                    ReDim Preserve RowHeights(5 + vRowDraw - 1)
                    RowHeights(5 + vRowDraw - 1) = DrawH
                    vRowDraw += 1
                Else
                    SUM_RowCount = 1
                    Draw_SUM(gr, xT, RowIndex, txt_CongHangMuc, GTVL, GTVLp, GTNC, GTM, mFonts.THMFont, Color.Blue, AppMain.Color_ColTitleBG, DrawH)
                    ReDim Preserve RowHeights(5 + vRowDraw - 1)
                    RowHeights(5 + vRowDraw - 1) = DrawH
                    vRowDraw += 1
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws one fixed 22-pixel total row at T. The label fills the combined width of columns 0 to
    ''' 16, and the four values sit in columns 17 to 20, each followed by a separator line. On
    ''' return, T is moved below the row and RowIndex is raised by one. Any exception is caught and
    ''' ignored.
    ''' </summary>
    Private Function Draw_SUM(ByRef gr As Graphics, ByRef T As Integer, ByRef RowIndex As Integer, _
                              Text As String, GTVL As Double, GTVLp As Double, GTNC As Double, GTM As Double, _
                              Font As Font, ForeColor As Color, BGColor As Color, ByRef rH As Integer) As Boolean

        Try
            If TLData Is Nothing Then Return False

            Dim B As New SolidBrush(ForeColor)
            Dim L As Integer
            Dim W As Integer
            Dim R As Rectangle

            rH = 22

            L = RowHeaderWidth
            W = 0
            ' The label area is the sum of ColWidths 0 to 16, so the label sits right-aligned just
            ' left of the first value column.
            For c = 0 To 16
                W += ColWidths(c)
            Next

            ' This slot is indexed by the row number, not by the draw slot that DrawTLData writes.
            ReDim Preserve RowHeights(RowIndex + 1)
            RowHeights(RowIndex + 1) = rH

            R = New Rectangle(L + 1, T + 1, W + Columns(17).Width + Columns(18).Width + Columns(19).Width + Columns(20).Width - 1, rH - 1)
            Using BGBrush As New SolidBrush(BGColor)
                gr.FillRectangle(BGBrush, R)
            End Using

            R = New Rectangle(L, T, W, rH)
            gr.DrawString(Text, Font, B, R, StrFormatMiddleRight)

            gr.DrawLine(Pens.Black, L + W, T, L + W, T + rH)
            L += W
            W = ColWidths(17)
            R = New Rectangle(L, T, W, rH)
            ' A zero-width column gets no text, but its separator is still drawn at the same x, so
            ' the lines stay aligned.
            If W > 0 Then gr.DrawString(FormatDouble(GTVL, 0, False, True), Font, B, R, StrFormatMiddleRight)

            gr.DrawLine(Pens.Black, L + W, T, L + W, T + rH)
            L += W
            W = ColWidths(18)
            R = New Rectangle(L, T, W, rH)
            If W > 0 Then gr.DrawString(FormatDouble(GTVLp, 0, False, True), Font, B, R, StrFormatMiddleRight)

            gr.DrawLine(Pens.Black, L + W, T, L + W, T + rH)
            L += W
            W = ColWidths(19)
            R = New Rectangle(L, T, W, rH)
            If W > 0 Then gr.DrawString(FormatDouble(GTNC, 0, False, True), Font, B, R, StrFormatMiddleRight)

            gr.DrawLine(Pens.Black, L + W, T, L + W, T + rH)
            L += W
            W = ColWidths(20)
            R = New Rectangle(L, T, W, rH)
            If W > 0 Then gr.DrawString(FormatDouble(GTM, 0, False, True), Font, B, R, StrFormatMiddleRight)

            gr.DrawLine(Pens.Black, L + W, T, L + W, T + rH)

            ' Raising RowIndex first numbers this total row after the row above it. Consecutive
            ' total rows therefore get consecutive header numbers.
            RowIndex += 1
            ReDrawRowHeaderCell(gr, RowIndex, T, RowHeaderWidth, R.Height)

            T += rH
            gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            gr.DrawLine(Pens.Black, RowHeaderWidth + 1, T, L + W, T)
            B.Dispose()

        Catch ex As Exception
        End Try

    End Function

    Public Function Draw() As Boolean
        Return _Draw()
    End Function
    ''' <summary>
    ''' Returns False, without drawing, before startup has finished, when the header ranges are not
    ''' yet built, or when the picture is no wider than 0 or no taller than the column header. The
    ''' Finally block still runs on those early returns from inside the Try.
    ''' </summary>
    Private Function _Draw() As Boolean
        If Not AppMain.StartUpOK Then Return False

        Dim T As Integer

        Try
            ' A default row height of 1 shows an error tooltip, but drawing still goes on.
            If DefaultRowHeight = 1 Then
                ToolTip1.ToolTipIcon = ToolTipIcon.Error
                ToolTip1.ShowAlways = True
                ToolTip1.ToolTipTitle = "Lỗi phần mềm"
                ToolTip1.Show("Bạn vui lòng cài đặt lại phần mềm.", Me, Me.Width / 2, Me.Height / 2)
            End If

            If rTieuDeBang Is Nothing Then Return False

            PicSize = Pic_Main.Size
            If PicSize.Width < 1 Or PicSize.Height <= ColumnHeaderHeight Then Return False

            Dim L As Integer
            Dim Txt As String

            Dim EndCol As Integer
            Dim EndRow As Integer

            ' Each pass redraws the whole grid. The pass then picks a row header width from the
            ' digit count of the last visible row number: 27, 34, 40, 47 or 54 pixels. If the
            ' width changes, the header ranges are rebuilt and the grid is drawn again. For
            ' example, StartRow 990 with 15 viewed rows gives EndRow 1004, which needs 34 pixels,
            ' so a first pass at 27 forces a second pass.
            Do
                ColWidthsChangedDuringDraw = False

                BitmapUtil.GetGraphics(gr, Pic_Main.Image, PicSize)
                GridRec = New Rectangle(RowHeaderWidth, RowBottom(4), ColumnRight(23) - RowHeaderWidth, 0)

                AppMain.GridDotPen.DashStyle = Drawing2D.DashStyle.Dot

                gr.TextContrast = 10

                LastColumnRight = ColumnRight(23)
                ShowTenDG = Form1.mnu_ShowTenDG.Checked

                DrawHeaders()

                T = ColumnHeaderHeight
                T = RowBottom(4)

                ' Columns 1 to 16 are the span that group rows cover; GetRange gives group ranges
                ' this same span.
                GroupDrawWidth = 0
                For i = 1 To 16
                    GroupDrawWidth += ColWidths(i)
                Next

                GhiChuDMSuaDoi = ToBool(AppMain.MyGD.getProperties().Item("GhiChuDMSuaDoi", "", True), True)

                DrawTLData(gr, T)

                ' Uses the count of rows actually drawn, so rows skipped by DrawTLData do not
                ' widen the header.
                EndRow = StartRow + ViewDataRowCount - 1

                If EndRow < 1000 Then
                    If RowHeaderWidth <> 27 Then
                        RowHeaderWidth = 27
                        InitHeaderRanges()
                    Else
                        Exit Do
                    End If
                ElseIf EndRow < 10000 Then
                    If RowHeaderWidth <> 34 Then
                        RowHeaderWidth = 34
                        InitHeaderRanges()
                    Else
                        Exit Do
                    End If
                ElseIf EndRow < 100000 Then
                    If RowHeaderWidth <> 40 Then
                        RowHeaderWidth = 40
                        InitHeaderRanges()
                    Else
                        Exit Do
                    End If
                ElseIf EndRow < 1000000 Then
                    If RowHeaderWidth <> 47 Then
                        RowHeaderWidth = 47
                        InitHeaderRanges()
                    Else
                        Exit Do
                    End If
                ElseIf EndRow < 10000000 Then
                    If RowHeaderWidth <> 54 Then
                        RowHeaderWidth = 54
                        InitHeaderRanges()
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop

            ' Draws the column letters and vertical separators. A column of zero width is skipped
            ' entirely and does not advance L.
            L = RowHeaderWidth
            T = RowTop(3)

            For i = 0 To Columns.Length - 1
                If Columns(i).Width <= 0 Then Continue For

                L += Columns(i).Width
                If Columns(i).Visible AndAlso Columns(i).Width > 0 Then
                    gr.DrawLine(HeaderGridPen, L, 1, L, ColumnHeaderHeight - 1)
                    Select Case i
                        ' These columns lie inside a merged title in header row 3 but are not the
                        ' last column of their group. Their separator starts below row 3, so the
                        ' merged title cell is not cut.
                        Case 5, 6, 7, 8, 9, 13, 14, 15, 17, 18, 19, 21, 22
                            gr.DrawLine(AppMain.GridPen, L, T + RowHeights(3), L, GridRec.Bottom)
                        Case Else
                            gr.DrawLine(AppMain.GridPen, L, T, L, GridRec.Bottom)
                    End Select
                    Txt = mMath.ABCHex(i)
                    Dim r As Rectangle
                    r = New Rectangle(L - Columns(i).Width, 0, Columns(i).Width, ColumnHeaderHeight)
                    gr.DrawString(Txt, mFonts.HeaderFont, Brushes.Black, r, StrFormatMiddleCenter)
                End If
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.Draw", "", Nothing)
            Return False
        Finally
            ' Runs even after an early return or an error, so the hit-test arrays, TLArea, the
            ' selection outline and the editor box always follow the latest geometry.
            GetColumnRights()
            GetRowTops()

            TLArea = New Rectangle(RowHeaderWidth, T, ColumnRight(23) - RowHeaderWidth, RowBottom(RowHeights.Length - 1) - T)

            If Not RangeSelected Is Nothing Then DrawRangeSelected(RangeSelected, True)

            ' While editing, the focus textbox is placed exactly over the selected range.
            If _IsEditing Then
                txt_Focus.Location = RangeSelected.Location
                txt_Focus.Size = RangeSelected.Size
            End If

            If UTraCV1.Visible Then ShowTraCV(False)
        End Try

    End Function
    ''' <summary>
    ''' The number of rows drawn with a nonzero height in the last DrawTLData pass. _Draw uses it to
    ''' find the last visible row number.
    ''' </summary>
    Public Property ViewDataRowCount As Integer
#End Region

    ''' <summary>
    ''' Rebuilds the scroll map, clamps the scroll value, and sets the maximum to the map length
    ''' minus 3 when the map has more than 3 entries. For example, length 10 gives a maximum of 7.
    ''' With iStartRow above 4, the value becomes the first map position whose row is at least
    ''' iStartRow, but only if that position is below the maximum.
    ''' </summary>
    Public Sub InitScrollBar(Optional iStartRow As Integer = -1)
        Try
            If Not AppMain.StartUpOK Then Return
            If AppMain.MyGD Is Nothing Then Return
            If TLData Is Nothing Then Return

            TLData.MakeScrollMap()

            If VScrollBar1.Value > TLData.ScrollMap.Length - 1 Then
                VScrollBar1.Value = TLData.ScrollMap.Length - 1
            End If
            If TLData.ScrollMap.Length > 3 Then
                VScrollBar1.Maximum = TLData.ScrollMap.Length - 3
            Else
                VScrollBar1.Maximum = TLData.ScrollMap.Length - 1
            End If
            If iStartRow > 4 Then
                For i = 0 To TLData.ScrollMap.Length - 1
                    If TLData.ScrollMap(i) >= iStartRow Then
                        If i < VScrollBar1.Maximum Then
                            VScrollBar1.Value = i
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.InitScrollBar", "", Nothing)
        End Try
    End Sub

    Friend Sub ScrollToRow(RowIndex As Integer)
        Return
    End Sub

    ''' <summary>
    ''' Sets up the renderers, the cursor and the table title, then creates a new table and cancels
    ''' any edit. Row tops and column rights are computed before GotoCell, so the move runs on
    ''' current geometry.
    ''' </summary>
    Friend Sub GridTL_Load()
        If Not AppMain.StartUpOK Then Return
        If Me.DesignMode Then Return

        txt_Focus.BorderStyle = BorderStyle.None

        CMS_Grid.Renderer = New clsMenuRenderer
        CMS_Ctrl_Grid.Renderer = New clsMenuRenderer
        CMS_State.Renderer = New clsMenuRenderer
        CMS_Filter_State.Renderer = New clsMenuRenderer

        Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross

        Dim TieuDeBang As String
        TieuDeBang = CStr(AppMain.DefaultValue("TieuDeBang_TienLuong", ""))
        If TieuDeBang <> "" Then txt_TieuDeBang = TieuDeBang

        MeLoadOK = True

        MakeNew()

        CancelEdit()

        GetRowTops()
        GetColumnRights()
        GotoCell(5, 2, True)
    End Sub

    Private Sub GridTL_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' AllowDrop is set before the design-mode check, so it applies in every mode.
        Pic_Main.AllowDrop = True
        If Me.DesignMode Then Return
        If Not AppMain.StartUpOK Then Return

        GridTL_Load()
    End Sub

    Private Sub GridTL_Scroll(sender As Object, e As ScrollEventArgs) Handles Me.Scroll

    End Sub

    Private Sub GridTL_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        If Me.DesignMode Then Return
        If Not AppMain.StartUpOK Then Return
        Draw()
    End Sub

    ''' <summary>
    ''' Only the first dropped file is imported. Any failure shows a generic message.
    ''' </summary>
    Private Sub Pic_Main_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles Pic_Main.DragDrop
        Try
            Zendaria.ImportData.ImportData.Import(DirectCast(e.Data.GetData(DataFormats.FileDrop), Array).GetValue(0).ToString, Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All)
        Catch
            MessageBox.Show("Error Doing Drag/Drop")
        End Try
    End Sub

    ''' <summary>
    ''' Only file drops get the Copy effect. For any other data the effect is left unset, and the
    ''' drop is not accepted.
    ''' </summary>
    Private Sub Pic_Main_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles Pic_Main.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub pn_Bottom_Paint(sender As Object, e As PaintEventArgs) Handles pn_Bottom.Paint
        Dim P As New Pen(Color.FromArgb(172, 168, 153))
        e.Graphics.DrawLine(P, 0, 0, 0, pn_Bottom.Height)
        ' Draws the panel's left border and a top border that runs only up to the horizontal
        ' scroll bar.
        e.Graphics.DrawLine(P, 0, 0, HScrollBar1.Left, 0)
        P.Dispose()
    End Sub

    Private Sub pn_Bottom_SizeChanged(sender As Object, e As EventArgs) Handles pn_Bottom.SizeChanged
        Try
            ' Stretches the scroll bar across the space right of the checkbox, less the right
            ' padding and 4 pixels.
            HScrollBar1.Width = pn_Bottom.Width - chk_AnDienGiaiKL.Right - pn_Bottom.Padding.Right - 4
        Catch EX As Exception
            mEEr.Report(EX, "GridTLQT.pn_Bottom_SizeChanged", "", Nothing)
        End Try
    End Sub

    Private Sub txt_Focus_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txt_Focus.KeyPress

    End Sub

    ''' <summary>
    ''' When Shift is released, raises RangeSelectionChanged with a cell address made of the column
    ''' label and the 1-based row number. For example, RowIndex 5 gives the label followed by "6".
    ''' The event also carries the data row and both indices.
    ''' </summary>
    Private Sub txt_Focus_KeyUp(sender As Object, e As KeyEventArgs) Handles txt_Focus.KeyUp
        If UTraCV1.Visible Then Return

        Select Case e.KeyCode
            Case Keys.ShiftKey, Keys.LShiftKey, Keys.RShiftKey, Keys.Shift
                If TLData.RowCount <= 0 Then Return

                RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & CStr(RangeSelected.RowIndex + 1), TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        End Select
    End Sub

    Private Sub txt_Focus_MouseWheel(sender As Object, e As MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        Try
            If UTraCV1.Visible Then Return
            Dim V As Integer
            V = VScrollBar1.Value
            ' Each 40 delta units is one scroll step, so a standard 120-unit notch moves 3 steps.
            ' The result is then clamped between 0 and Maximum.
            V -= (e.Delta \ 40)
            If V > VScrollBar1.Maximum Then
                V = VScrollBar1.Maximum
            ElseIf V < 0 Then
                V = 0
            End If
            VScrollBar1.Value = V
        Catch EX As Exception
            mEEr.Report(EX, "GridTLQT.txt_Focus_MouseWheel", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of the column boundary within 2 pixels of the point. This applies only
    ''' inside the column header band and right of the row header; anywhere else it returns -1.
    ''' </summary>
    Private Function MouseInColumnRight(p As Point) As Integer
        If ColumnRights Is Nothing Then Return -1
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1

        Dim i As Integer

        For i = 0 To ColumnRights.Length - 1
            If Math.Abs(ColumnRights(i) - p.X) < 3 Then
                Return i
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Returns the first column whose right edge is past x. Past every edge, it returns the last
    ''' column with a nonzero width. While dragging left of the row header with columns scrolled
    ''' away, it returns the column before StartColumn so the selection can move left.
    ''' </summary>
    Private Function GetColumnIndexFromX(x As Integer, Optional Moving As Boolean = False) As Integer
        If Moving AndAlso x < RowHeaderWidth And StartColumn > 0 Then Return StartColumn - 1

        Dim i As Integer, j As Integer
        Dim vColIndex As Integer
        vColIndex = -1
        If ColumnRights Is Nothing Then Return -1

        For i = 0 To ColumnRights.Length - 1
            If ColumnRights(i) > x Then
                vColIndex = i
                Exit For
            End If
        Next
        If vColIndex = -1 Then
            For j = Columns.Length - 1 To 0 Step -1
                If Columns(j).Width > 0 Then
                    vColIndex = j
                    Exit For
                End If
            Next
        End If
        Return vColIndex
    End Function

    ''' <summary>
    ''' RowTops(i) is the first top below y, so the point lies in slot i - 1. Slots up to 5 map
    ''' straight to rows 0 to 5. Later slots are offset so that slot 5 is StartRow: with StartRow
    ''' 20, slot 7 gives row 22. A point below every top maps to the last slot, and a point above
    ''' RowTops(0) gives -1.
    ''' </summary>
    Private Function GetRowIndexFromY(y As Integer, Optional Moving As Boolean = False) As Integer
        If RowTops Is Nothing Then Return -1

        ' While dragging above the first data row with rows scrolled away, returns the row before
        ' StartRow.
        If Moving AndAlso y < RowTops(5) And StartRow > 5 Then Return StartRow - 1

        Dim vRowIndex As Integer = -2
        Dim i As Integer

        For i = 0 To RowTops.Length - 1

            ' Checking Row of Position
            If RowTops(i) > y Then
                If i < 6 Then
                    vRowIndex = i - 1
                Else
                    vRowIndex = i - 1 + StartRow - 5
                End If
                Exit For
            End If

        Next

        If vRowIndex = -2 Then
            vRowIndex = RowHeights.Length - 1 + StartRow - 5
        End If

        Return vRowIndex
    End Function

    ''' <summary>
    ''' Builds a one-cell range under the point, then widens it for special areas. A row header
    ''' click spans 37 columns. A row past the data in columns below 17 covers the total-label area,
    ''' columns 0 to 16. Rows 0 to 4 return the stored header ranges; in row 3, columns are grouped
    ''' into the merged titles. A data row whose MSCV is 'Ñ' becomes a "Group" range over columns 1
    ''' to 16.
    ''' </summary>
    Private Function GetRange(p As Point, Optional Moving As Boolean = False) As Range
        Dim aRange As New Range(-1, -1, 1, 1)

        aRange.RowIndex = GetRowIndexFromY(p.Y, Moving)
        aRange.ColumnIndex = GetColumnIndexFromX(p.X, Moving)
        If p.X < RowHeaderWidth Then
            aRange.ColumnCount = 37
            aRange.RowCount = 1
        End If

        aRange.Rectangle = GetRectangle(aRange)
        If aRange.RowIndex >= TLData.LastRowIndex + 1 AndAlso aRange.ColumnIndex < 17 Then
            aRange.ColumnIndex = 0
            aRange.ColumnCount = 17
        End If

        Select Case aRange.RowIndex
            Case 0
                Return rTieuDeBang.Clone
            Case 1
                Return rTenCongTrinh.Clone
            Case 2
                Return rTenHangMuc.Clone
            Case 3, 4
                If aRange.RowIndex = 3 Then
                    Select Case aRange.ColumnIndex
                        Case 5, 6, 7, 8, 9, 10
                            Return rDienGiaiKL.Clone
                        Case 13, 14, 15, 16
                            Return rDonGia.Clone
                        Case 17, 18, 19, 20
                            Return rThanhTien.Clone
                        Case 21, 22, 23
                            Return rHeSoDieuChinh.Clone
                        Case Else
                            If aRange.ColumnIndex <= 0 Then Return aRange
                            Return rTieuDeCot(aRange.ColumnIndex).Clone
                    End Select
                End If
                If aRange.ColumnIndex < 0 Then Return aRange
                Return rTieuDeCot(aRange.ColumnIndex).Clone
            Case Else
                If (aRange.ColumnIndex >= 1 And aRange.ColumnIndex <= 16) Then '' Dien giai
                    Dim R As DataRow
                    R = TLData(aRange.RowIndex)
                    If Not R Is Nothing Then
                        If CStr(R("MSCV")) = "Ñ" Then
                            aRange.ColumnIndex = 1
                            aRange.ColumnCount = 16
                            aRange.Description = "Group"
                            Dim tb As Integer = ToInt(R("STT"), 0)
                            ' An STT past the end of GroupColor leaves the range's back color
                            ' unchanged.
                            If tb <= AppMain.GroupColor.Length - 1 Then
                                aRange.BackColor = AppMain.GroupColor(tb)
                            End If
                        End If
                    End If
                End If
        End Select

        Return aRange
    End Function

    ''' <summary>
    ''' Returns the bounding range of both inputs; if either is not valid, the other is returned.
    ''' For example, rows 5 to 6 and columns 2 to 3, joined with row 8 column 1, give rows 5 to 8
    ''' and columns 1 to 3, which is Range(5, 1, 4, 3).
    ''' </summary>
    Private Function GetRange(R1 As Range, R2 As Range) As Range
        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1

        ' Top Left Coord
        Dim R1_T As Integer = System.Math.Min(R1.RowIndex, R2.RowIndex)
        Dim R1_B As Integer = System.Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim R1_L As Integer = System.Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim R1_R As Integer = System.Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)

        Dim aRange As New Range(R1_T, R1_L, R1_B - R1_T + 1, R1_R - R1_L + 1)
        aRange.Rectangle = GetRectangle(aRange)

        GetRange = aRange
    End Function

End Class
