' Handles combo-box and checkbox edits on a freight-cost grid and paints its three header bands.
' Picking a value writes it into the selected data row, derives a coefficient (and, for a vehicle
' with an "*L" suffix, a road type), then recomputes with CalcAll and repaints with Draw. The
' checkboxes save their state in _Infos, then show or hide rows or the loading-cost columns before
' refreshing. The Draw_ methods each select one group of _Data rows (TH, LU, CH), draw them
' starting at the running top T passed ByRef, record their row rectangles with SheetView and move
' T down so the next band starts below.
Option Explicit On
Option Strict On
Imports System.Math
Imports BrameNix.Converts
Imports BrameNix.UIElements
Imports BrameNix
Imports MiraLio
Imports MiraLio.EtaColors
Imports MiraLio.mFonts
Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition
Imports BrameNix.modCores
Imports BrameNix.GridUtils

Namespace CuocOto
    Partial Public Class cCuocOto_89
        Inherits cCuocOtoSheet
        Implements MiraLio.Interfaces.iSoltaVex

#Region "Data Members"

        ''' <summary>
        ''' Maps a vehicle name to a number, to "number*Lk" text, or to list text.
        ''' </summary>
        ''' <summary>
        ''' Indexes 0 to 5 hold the road types for suffixes L1 to L6.
        ''' </summary>

        ''' <summary>
        ''' Loại duong và Phượng Tiện có thể là "List"
        ''' </summary>
        ''' <remarks></remarks>
        Friend Overrides Sub cb_Focus_SelectedIndexChanged(sender As Object, e As EventArgs)
            ' While Lock_cb_Focus_SelectedIndexChanged is set, the change is ignored entirely, so
            ' nothing is written and no recalculation runs.
            If Lock_cb_Focus_SelectedIndexChanged Then Exit Sub
            Try
                If cb_Focus.Visible = False Then Exit Sub
                If RangeSelected Is Nothing Then Exit Sub
                ' Rows with RowIndex up to 5 are the title and LU bands drawn by Draw_TieuDeBang
                ' and Draw_LU, not editable data rows.
                If RangeSelected.RowIndex <= 5 Then Exit Sub
                ' Only the goods-class, vehicle and road-type columns are filled from this combo.
                If RangeSelected.ColumnIndex <> ColIndex_BacHang AndAlso _
                   RangeSelected.ColumnIndex <> ColIndex_PhuongTien AndAlso _
                   RangeSelected.ColumnIndex <> ColIndex_LoaiDuong Then Exit Sub

                Dim R As DataRow = DataRow(RangeSelected.RowIndex)
                If R Is Nothing Then Exit Sub

                Dim s As String
                Dim s1, s2 As String
                s = cb_Focus.Text
                ' The chosen text is stored in the edited column first; for the road-type column
                ' nothing more is derived before recalculation.
                R(RangeSelected.ColumnIndex) = s
                Select Case RangeSelected.ColumnIndex
                    Case ColIndex_BacHang
                        ' The goods-class choice is looked up in BacHangs, and the result goes
                        ' through ToDbl into the coefficient column.
                        R(ColIndex_HSBacHang) = ToDbl(BacHangs(s))

                    Case ColIndex_PhuongTien
                        ' vậy có dấu * thì Phương tiện là số. Ngược lại Là List
                        s1 = CStr(PhuongTiens(s))
                        '  Kiểm Tra Xem có Phải là Số không
                        If IsNumber(s1) Then s1 = CStr(ToDbl(s1))
                        '  Kiểm tra xem có Dấu * không? Nếu có Thì Nó là Số, tách riesng ra.
                        If s1.Contains("*L") Then
                            ' Example: "2.5*L3" splits into {"2.5", "L3"}; s1 becomes the numeric
                            ' part and LoaiDuongsArr(2) is written to the road-type column.
                            Dim a() As String = Split(s1, "*")
                            s1 = CStr(ToDbl(a(0)))
                            s2 = a(1).Trim
                            Select Case s2
                                Case "L1"
                                    R(ColIndex_LoaiDuong) = LoaiDuongsArr(0)
                                Case "L2"
                                    R(ColIndex_LoaiDuong) = LoaiDuongsArr(1)
                                Case "L3"
                                    R(ColIndex_LoaiDuong) = LoaiDuongsArr(2)
                                Case "L4"
                                    R(ColIndex_LoaiDuong) = LoaiDuongsArr(3)
                                Case "L5"
                                    R(ColIndex_LoaiDuong) = LoaiDuongsArr(4)
                                Case "L6"
                                    R(ColIndex_LoaiDuong) = LoaiDuongsArr(5)
                                ' Any suffix other than L1 to L6, such as "L7", falls back to
                                ' LoaiDuongsArr(4), the L5 road type.
                                Case Else
                                    R(ColIndex_LoaiDuong) = LoaiDuongsArr(4)
                            End Select
                        End If
                        ' s1 is the number when the mapped text was numeric or had an "*L" suffix;
                        ' otherwise it is the list text unchanged.
                        R(ColIndex_HSPhuongTien) = s1

                End Select

                ' Totals are recomputed only after both the chosen value and its derived columns
                ' are in the row, so CalcAll sees a consistent row.
                CalcAll()
                Draw()
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOtoQN.cb_Focus_SelectedIndexChanged", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Saves the checkbox state in _Infos under "AnVTKoTinhCuoc" as text, then asks
        ''' ShowHideVatTuKhongTinhCuoc to apply it. The scroll map refresh, redraw and
        ''' get_GridData_CuocOto(True) run only when that call returns True.
        ''' </summary>
        Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(sender As System.Object, e As System.EventArgs) _
       Handles chk_AnVTKoTinhCuoc.CheckedChanged
            ' Events raised while the form or the application is still loading are ignored, as are
            ' events that arrive before _Data exists.
            If Not MeLoadOK OrElse Not AppMain.StartUpOK Then Exit Sub
            If _Data Is Nothing Then Exit Sub

            Try
                _Infos.Item("AnVTKoTinhCuoc", "", True) = CStr(chk_AnVTKoTinhCuoc.Checked)
                If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                    RefreshScrollMap()
                    Draw()
                    AppMain.CurentHM.get_GridData_CuocOto(True)
                End If
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
            End Try

        End Sub
        ''' <summary>
        ''' Shows or hides the three loading-cost columns by setting their widths to 75, 60 and 55
        ''' or to 0, and saves the flag in _Infos.
        ''' </summary>
        Private Sub chk_TinhCPBocDo_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk_TinhCPBocDo.CheckedChanged

            If Not MeLoadOK OrElse Not AppMain.StartUpOK Then Exit Sub
            If _Data Is Nothing Then Exit Sub
            Try
                CoTinhChiPhiBocDo = chk_TinhCPBocDo.Checked
                _Infos.Item("CoTinhChiPhiBocDo", "", True) = CStr(CoTinhChiPhiBocDo)
                If CoTinhChiPhiBocDo Then
                    ColWidths(ColIndex_DMNCBocDo) = 75
                    ColWidths(ColIndex_CuocNangHa) = 60
                    ColWidths(ColIndex_ThanhTienBocDo) = 55
                    ' Row 3 is the loading-cost total in the LU band. In Draw_LU a Height of 0
                    ' still draws the row at DefaultRowHeight, while -1 skips it.
                    DataRow(3)("Height") = 0
                Else
                    ColWidths(ColIndex_DMNCBocDo) = 0
                    ColWidths(ColIndex_CuocNangHa) = 0
                    ColWidths(ColIndex_ThanhTienBocDo) = 0
                    DataRow(3)("Height") = -1
                End If
                ' The scroll map is rebuilt after the widths change, so scrolling uses the new
                ' column layout.
                RefreshScrollMap()
                RefreshMe()
            Catch ex As Exception
                mEEr.Report(ex, "chk_TinhCPBocDo_CheckedChanged", "", Nothing)
            End Try
        End Sub


        ''' <summary>
        ''' Returns the column whose right edge lies within 2 pixels of the pointer, but only inside
        ''' the column header and to the right of the row header. Edges are summed from
        ''' RowHeaderWidth starting at StartColumn, so columns scrolled off to the left are not hit.
        ''' Example: RowHeaderWidth 40 and widths 50 and 60 put edges at 90 and 150; X = 148 gives
        ''' |150 - 148| = 2, so the second column is returned. Otherwise -1.
        ''' </summary>
        Friend Overrides Function MouseInColumnRight(p As Point) As Integer
            If p.Y > ColumnHeaderHeight Then Return -1
            If p.X < RowHeaderWidth Then Return -1
            Dim T As Integer = RowHeaderWidth
            Dim t1 As Integer
            For i As Integer = StartColumn To ColIndex_MoreInfo
                T += ColWidth(i)
                t1 = Math.Abs(T - p.X)
                If t1 < 3 Then Return i
            Next
            Return -1
        End Function

#End Region

        Public Property ViewDataRowCount As Integer
        ''' <summary>
        ''' Draws the TH title rows only while StartRow is 2 or less. Each title spans the full
        ''' width of all columns and starts at RowHeaderWidth minus the widths of the scrolled-off
        ''' columns.
        ''' </summary>
        Friend Overrides Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
            If StartRow > 2 Then Exit Sub
            Dim H1 As Integer
            Dim Acell As Range
            Dim s As String
            Dim RowIdx As Integer
            Dim W As Integer
            Dim T0 As Integer
            Dim R As Rectangle
            Dim rs() As DataRow
            ' The RowIndex filter leaves out rows already scrolled past, and the sort keeps them
            ' in drawing order.
            rs = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='TH')", "RowIndex")

            For i As Integer = 0 To ColWidths.Length - 1
                W += ColWidth(i)
            Next
            T0 = RowHeaderWidth
            For i As Integer = 0 To StartColumn - 1
                T0 -= ColWidth(i)
            Next

            For i As Integer = 0 To rs.Length - 1
                Dim R1 As DataRow = rs(i)
                RowIdx = CInt(R1("RowIndex"))
                H1 = CInt(R1("Height"))

                ' A negative Height skips the title text. The row number and the row registration
                ' still run, and T grows only for positive heights.
                If H1 >= 0 Then
                    s = ToStr(R1("STT"), "")
                    Acell = New Range(-1, -1, 0, 0)
                    ' The STT text is parsed into a Range, which supplies the displayed value and
                    ' its font and string format.
                    Acell.FromStr(1, 1, s)
                    s = CStr(Acell.Value)
                    If s <> "" Then
                        ' Height is measured wrapped to the title width. Rows 0, 1 and 2 then get
                        ' minimum heights of 26, 20 and 24 pixels.
                        H1 = CInt(gr.MeasureString(s, Acell.Font, New SizeF(W - 3, 100), Acell.StringFormat).Height)

                        If RowIdx = 0 Then
                            If H1 < 26 Then H1 = 26
                        ElseIf RowIdx = 1 Then
                            If H1 < 20 Then H1 = 20
                        ElseIf RowIdx = 2 Then
                            If H1 < 24 Then H1 = 24
                        End If
                        R = New Rectangle(T0 + 3, T + 1, W - 3, H1 - 2)
                        gr.DrawString(s, Acell.Font, Brushes.Black, R, Acell.StringFormat)
                    End If
                    R = New Rectangle(T0, T, W, H1)
                End If
                R = New Rectangle(-2, T, RowHeaderWidth + 4, H1)
                ' The row header shows the one-based row number, RowIdx + 1.
                gr.DrawString(CStr(RowIdx + 1), HeaderFont, Brushes.Black, R, StrFormatBottomCenter)


                SheetView.RowAdd(RowIdx, New Rectangle(0, T, RowHeaderWidth, H1))
                SheetView.ReDrawRowHeaderCell(gr, RowIdx, T, RowHeaderWidth, H1)
                If H1 > 0 Then
                    T += H1
                End If
                gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            Next

        End Sub

        ''' <summary>
        ''' Draws the LU rows, indexes 3 to 5, only while StartRow is 5 or less. Each visible row
        ''' uses DefaultRowHeight, whatever height is stored.
        ''' </summary>
        Friend Overrides Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
            Dim H As Integer
            Dim s As String
            Dim L As Integer
            Dim R As Rectangle
            If StartRow > 5 Then Exit Sub

            Dim rs() As DataRow
            rs = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='LU')", "RowIndex")
            Dim RowIdx As Integer
            For Each r1 As DataRow In rs
                RowIdx = CInt(r1("RowIndex"))
                H = CInt(r1("Height"))
                ' Row 3 is forced hidden when loading cost is off, even if its stored Height is
                ' not negative.
                If RowIdx = 3 AndAlso CoTinhChiPhiBocDo = False Then
                    H = -1
                End If
                ' Hidden rows jump to Next_r, so they are still registered with SheetView, but T
                ' does not move.
                If H < 0 Then GoTo Next_r
                H = DefaultRowHeight

                s = ToStr(r1("ChiPhiKhac"), "")
                If s <> "" Then

                    ' The ChiPhiKhac label is measured plus 8 pixels of padding and right-aligned
                    ' to end at the left edge of the TongCuoc column. The row number is drawn only
                    ' for rows that have this label.
                    Dim a0 As Integer = CInt(gr.MeasureString(s, CellFont, New SizeF(500, 30)).Width + 8)
                    Dim w As Integer = SheetView.ColLeft(ColIndex_TongCuoc, -1) - a0
                    R = New Rectangle(w + 3, T + 1, a0 - 3, H - 2)
                    gr.DrawString(s, CellFont, Brushes.Black, R, StrFormatMiddleRight)
                    R = New Rectangle(w, T, a0, H)

                    R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
                    gr.DrawString(CStr(RowIdx + 1), HeaderFont, Brushes.Black, R, StrFormatBottomCenter)
                End If

                L = SheetView.ColLeft(ColIndex_TongCuoc, -1)
                R = New Rectangle(L, T + 1, ColWidth(ColIndex_TongCuoc), H - 1)
                s = ToStr(r1("TongCuoc"), "")
                Select Case RowIdx
                    Case 3
                        ' In every LU row a TongCuoc value of zero or less gets ErrorCellBrush; a
                        ' positive value gets EnableCellBrush.
                        If ToDbl(s) <= 0 Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                        End If
                        gr.DrawRectangle(Pens.Black, New Rectangle(L, T, ColWidth(ColIndex_TongCuoc), H - 3))
                        ' Row 3 shows the total formatted with no decimals.
                        s = FormatDouble(ToDbl(s), 0, False, True)
                        If s = "" Then
                            GoTo Next_r
                        End If
                        gr.DrawString(s, CellFont, Brushes.Black, R, StrFormatMiddleRight)
                    Case 4
                        If ToDbl(s) <= 0 Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                        End If
                        gr.DrawRectangle(Pens.Black, New Rectangle(L, T, ColWidth(ColIndex_TongCuoc), H - 3))
                        If Not s.EndsWith("%") Then
                            ' Row 4 is a ratio shown as a percent: "0.25" becomes "25%". Text
                            ' already ending in "%" is shown as it is.
                            s = ToDbl(s) * 100 & "%"
                        End If
                        If s = "" Then
                            GoTo Next_r
                        End If
                        gr.DrawString(s, CellFont, Brushes.Black, R, StrFormatMiddleRight)
                    Case 5
                        If ToDbl(s) <= 0 Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                        End If
                        gr.DrawRectangle(Pens.Black, New Rectangle(L, T, ColWidth(ColIndex_TongCuoc), H - 3))
                        s = CStr(ToDbl(s))
                        ' Row 5 shows the plain number with "." replaced by AppMain.Derchar.
                        s = s.Replace(".", AppMain.Derchar)

                        If s <> "" Then
                            gr.DrawString(s, CellFont, Brushes.Black, R, StrFormatMiddleRight)
                        End If

                End Select
Next_r:
                ' All rows reach this point, including skipped ones, so every selected LU row is
                ' recorded with SheetView.
                SheetView.RowAdd(RowIdx, New Rectangle(0, T, RowHeaderWidth, H))
                SheetView.ReDrawRowHeaderCell(gr, RowIdx, T, RowHeaderWidth, H)
                If H > 0 Then
                    T += H
                End If
                gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            Next


        End Sub

        ''' <summary>
        ''' Draws the two-row column header only while StartRow is 7 or less and exactly two CH rows
        ''' are found. Each cell holds a caption, optionally followed by sp_iCell and a count of
        ''' columns it spans. A "Hide" cell is one covered by such a span.
        ''' </summary>
        Friend Overrides Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
            If StartRow > 7 Then Exit Sub
            Dim s As String
            Dim RowIdx As Integer
            Dim MaxH1 As Single
            Dim a1() As String
            Dim R As Rectangle
            Dim rs() As DataRow
            Dim BH1 As Integer
            Dim BH2 As Integer

            Dim L0 As Integer
            Dim L As Integer
            Dim W As Integer

            Dim BottomBorder As Integer

            rs = _Data.Select("(Nhom='CH')AND(RowIndex>=" & StartRow & ")", "RowIndex")
            If rs Is Nothing OrElse rs.Length = 0 Then Exit Sub
            'Tính Chiều Cao 1 Hàng
            If rs.Length = 2 Then
                BH1 = DefaultRowHeight
                For i As Integer = ColIndex_State To ColIndex_TongCuoc
                    s = CStr(rs(0)(i))
                    If s = "" Then Continue For
                    If s = "Hide" Then Continue For
                    a1 = Split(s, sp_iCell)
                    ' In the first row, a caption with no span part fills both header rows, so it
                    ' is left out of BH1.
                    If a1.Length = 1 Then Continue For
                    W = ColWidth(i)
                    ' Example: a span of 3 over widths 40, 50 and 60 measures the caption in 150
                    ' pixels.
                    If ToInt(a1(1), 0) > 1 Then
                        For j As Integer = 1 To ToInt(a1(1), 0) - 1
                            W += ColWidth(i + j)
                        Next
                    End If
                    s = a1(0)
                    ' Columns 8 pixels wide or less are hidden or too narrow, so they do not set
                    ' the row height.
                    If W <= 8 Then Continue For
                    MaxH1 = gr.MeasureString(s, TieuDeCotFont, New SizeF(W, 500)).Height
                    BH1 = CInt(Max(BH1, MaxH1))
                Next
                BH2 = DefaultRowHeight
                For i As Integer = ColIndex_State To ColIndex_TongCuoc
                    s = CStr(rs(1)(i))
                    If s = "" Then Continue For
                    If s = "Hide" Then Continue For
                    a1 = Split(s, sp_iCell)
                    s = a1(0)
                    If s = "" Then Continue For

                    W = ColWidth(i)
                    If a1.Length > 1 AndAlso ToInt(a1(1), 0) > 1 Then
                        For j As Integer = 1 To ToInt(a1(1), 0) - 1
                            W += ColWidth(i + j)
                        Next
                    End If
                    If W <= 8 Then Continue For
                    MaxH1 = gr.MeasureString(s, TieuDeCotFont, New SizeF(W, 500)).Height
                    BH2 = CInt(Max(BH2, MaxH1))
                Next
                ' L0 is the screen left of column 0 after horizontal scrolling, found the same way
                ' as T0 in Draw_TieuDeBang.
                L0 = RowHeaderWidth
                For i As Integer = 0 To StartColumn - 1
                    L0 -= ColWidth(i)
                Next

                RowIdx = CInt(rs(0)("RowIndex"))
                L = L0
                For i As Integer = ColIndex_State To ColIndex_TongCuoc
                    s = CStr(rs(0)(i))
                    W = ColWidth(i)

                    If s <> "" And s <> "Hide" Then
                        a1 = Split(s, sp_iCell)
                        s = a1(0)
                        ' A caption with no span part fills BH1 + BH2 vertically. A spanned
                        ' caption fills BH1 and the summed width.
                        If a1.Length = 1 Then
                            BottomBorder = BH1 + BH2
                        Else
                            BottomBorder = BH1
                            If ToInt(a1(1), 0) > 1 Then
                                For j As Integer = 1 To ToInt(a1(1), 0) - 1
                                    W += ColWidth(i + j)
                                Next
                            End If
                        End If
                    End If
                    ' "Hide" cells draw nothing and do not move L, because the spanning cell to
                    ' their left already covered their width.
                    If s <> "Hide" AndAlso W > 1 Then
                        R = New Rectangle(L, T + 1, W, BottomBorder - 1)
                        gr.FillRectangle(ColumnTitleBGBrush, New Rectangle(L + 1, T + 1, W - 1, BottomBorder - 1))
                        gr.DrawString(s, TieuDeCotFont, Brushes.Black, R, StrFormatMiddleCenter)
                        R = New Rectangle(L, T, W, BottomBorder)
                        gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                        L += R.Width
                    End If
                Next
                R = New Rectangle(L, T, W, BH1)
                SheetView.RowAdd(RowIdx, New Rectangle(0, T, RowHeaderWidth, BH1))
                SheetView.ReDrawRowHeaderCell(gr, RowIdx, T, RowHeaderWidth, BH1)
                ' The top border runs from the left of the State column to the right end of the
                ' drawn cells.
                gr.DrawLine(Pens.Black, SheetView.ColLeft(ColIndex_State, -1), R.Top, L, R.Top)
                T += BH1

                RowIdx = CInt(rs(1)("RowIndex"))
                L = L0
                BottomBorder = BH2
                For i As Integer = ColIndex_State To ColIndex_TongCuoc
                    s = CStr(rs(1)(i))
                    W = ColWidth(i)
                    ' In the second row, zero- or one-pixel columns are skipped without moving L.
                    If W <= 1 Then
                        Continue For
                    End If
                    If s <> "" And s <> "Hide" Then
                        a1 = Split(s, sp_iCell)
                        s = a1(0)
                        R = New Rectangle(L, T + 1, W, BottomBorder - 1)
                        gr.FillRectangle(ColumnTitleBGBrush, New Rectangle(L + 1, T + 1, W - 1, BottomBorder - 1))
                        gr.DrawString(s, TieuDeCotFont, Brushes.Black, R, StrFormatMiddleCenter)
                    End If

                    R = New Rectangle(L, T, W, BottomBorder)
                    ' In the second row, "Hide" cells get no borders, but L still moves by their
                    ' width so later cells stay aligned with their columns.
                    If s <> "Hide" Then
                        gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
                        gr.DrawLine(Pens.Black, R.Left, R.Top, R.Right, R.Top)
                    End If
                    L += R.Width
                Next
                R = New Rectangle(L, T, W, BH2)
                SheetView.RowAdd(RowIdx, New Rectangle(0, T, RowHeaderWidth, BH2))

                SheetView.ReDrawRowHeaderCell(gr, RowIdx, T, RowHeaderWidth, BH2)

                ' The bottom border closes the header before T moves past the second row.
                gr.DrawLine(Pens.Black, SheetView.ColLeft(ColIndex_State, -1), R.Bottom, L, R.Bottom)

                T += BH2
            End If


        End Sub

    End Class


End Namespace
