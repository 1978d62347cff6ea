' Renders and edits a spreadsheet-like grid drawn onto the Pic_Main picture box. _Draw paints the
' column headers, the five fixed header rows and the data rows from _Data through DrawData. It
' then fits the row header width to the last visible row number and repeats the pass whenever that
' width changes. Mouse handlers keep RangeSelected up to date, resize columns by dragging an edge
' and raise RangeSelectionChanged. BeginEdit and EndEdit overlay txt_Focus on the title row or on
' some row-3 price headers and write the text back, and MeLoadOK, set at the end of GridTHVL_Load,
' gates drawing.
Imports BrameNix, MiraLio, RenreDex.Zendaria.WelroVan.GridFunctions, VeltaRa.KetNoi
Imports ZenriRen

Partial Public Class GridTHVLQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Hiện công tác nếu có
    ''' </summary>
    Private Sub DrawData(ByRef gr As Graphics, ByRef T As Integer, Optional ByVal HienCongTac As Boolean = True)
        'Vẽ dữ liệu
        If RowCount <= 0 Then Exit Sub
        ' Only rows at or after StartRow are taken, sorted by RowIndex, so drawing begins at the
        ' first scrolled-to row; when HienCongTac is False the extra condition keeps only rows
        ' whose TLRowIndex is negative.
        Dim flt As String = "(RowIndex>=" & StartRow & ")"
        If HienCongTac = False Then flt = flt & " AND (TLRowIndex<0)"
        Dim Rows() As DataRow = _Data.Select(flt, "RowIndex")
        ' With no rows past StartRow, T keeps its incoming value and no closing line is drawn.
        If Rows Is Nothing OrElse Rows.Length <= 0 Then
            Exit Sub
        End If
        'Vẽ từng dòng
        Dim TheoTT As Boolean
        ' IsLastTT is recomputed only on rows where TheoTT is true, so a row with TLRowIndex >= 0
        ' carries the value left by the last such row.
        Dim IsLastTT As Boolean = False
        Dim r As Integer
        For i As Integer = 0 To Rows.Length - 1
            ' TheoTT marks rows with a negative TLRowIndex; flt is reused to hold the row's MSVT
            ' uppercased (empty for null), so the match against ZV999 and ZM999 ignores case.
            TheoTT = Rows(i)("TLRowIndex") < 0
            r = i
            flt = BrameNix.Converts.ToStr(Rows(i)("MSVT"), "").ToUpper
            If TheoTT Then IsLastTT = (flt = "ZV999" Or flt = "ZM999")
            ' DrawDataRow gets T by reference, and T is then compared with the picture height, so
            ' after each call it stands for the top of the next row.
            DrawDataRow(gr, Rows(i), T, TheoTT, IsLastTT)
            ' Stop once drawing reaches the bottom of Pic_Main; the row just drawn counts even if
            ' clipped, so at i = 24 ViewDataRowCount becomes 25.
            If T >= Pic_Main.Height Then
                Me.ViewDataRowCount = r + 1
                ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, ViewDataRowCount)
                Exit For
            End If
            ' When the row fits, the visible count becomes the largest count seen so far;
            ' ViewDataRowCountMax is never lowered here, so it carries over between Draw calls.
            ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, r + 1)
            ViewDataRowCount = ViewDataRowCountMax
        Next
        ' Closing border under the last drawn row, from the row header edge to GridRec.Right,
        ' which _Draw sets before calling here.
        gr.DrawLine(Pens.Black, RowHeaderWidth, T, GridRec.Right, T)
        Rows = Nothing
    End Sub

    ''' <summary>
    ''' Entry point for the event handlers and EndEdit; returns False when startup or loading has
    ''' not finished, the picture is too small, or drawing threw.
    ''' </summary>
    Public Function Draw() As Boolean
        Return _Draw()
    End Function

    Private Function _Draw() As Boolean
        ' These two returns come before the Try, so the Finally that repaints the selection and
        ' scroll map does not run for them.
        If AppMain.StartUpOK = False Then Return False
        If Not MeLoadOK Then Return False
        Try
            PicSize = Pic_Main.Size
            ' A picture no taller than the column header leaves no room for rows; this return is
            ' inside the Try, so the Finally still runs.
            If PicSize.Width < 1 Or PicSize.Height <= ColumnHeaderHeight Then Return False
            Dim T As Integer
            Dim X As Integer
            ' Passes repeat until the row header width fits the last visible row number: a pass
            ' that changes RowHeaderWidth rebuilds the header ranges and draws again, and the next
            ' pass exits once the width already matches.
            Do
                BitmapUtil.GetGraphics(gr, Pic_Main.Image, PicSize)
                SheetView.RowClear()
                gr.TextContrast = 10

                ' GridRec spans from the row header edge to the right edge of the
                ' ColIndex_MoreInfo column, counted from StartColumn.
                GridRec.Width = ColumnRight(Me.ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - Me.RowHeaderWidth
                ' The rounding setting is reread on every pass, converted with 0 as the fallback.
                Me.Round_THVL_KLVT = BrameNix.Converts.ToInt(AppMain.MyGD.getProperties.Item("Round_THVL_KLVT", 4, False), 0)
                DrawHeaders()
                T = ColumnHeaderHeight
                X = RowHeaderWidth
                ' Data starts below the column header and the five fixed rows 0 to 4; this
                ' overwrites the earlier T, while X keeps RowHeaderWidth for the header labels
                ' drawn after the loop.
                T = ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2) + RowHeights(3) + RowHeights(4)
                GridRec = New Rectangle(RowHeaderWidth, T, GridRec.Width, 333)
                DrawData(gr, T, Me.HienChiTietKL)
                ' Worked case: StartRow 990 with 20 visible rows gives rowend 1009, which selects
                ' width 34; if the width was 27 the loop sets 34 and redraws, and the second pass
                ' finds 34 and exits.
                Dim rowend As Integer = Me.StartRow + Me.ViewDataRowCount - 1
                If rowend < 1000 Then
                    If Me.RowHeaderWidth = 27 Then Exit Do
                    Me.RowHeaderWidth = 27
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    Call InitHeaderRanges()
                ElseIf rowend < 10000 Then
                    If Me.RowHeaderWidth = 34 Then Exit Do
                    Me.RowHeaderWidth = 34
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    Call InitHeaderRanges()
                ElseIf rowend < 100000 Then
                    If Me.RowHeaderWidth = 40 Then Exit Do
                    Me.RowHeaderWidth = 40
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    Call InitHeaderRanges()
                ElseIf rowend < 1000000 Then
                    If Me.RowHeaderWidth = 47 Then Exit Do
                    Me.RowHeaderWidth = 47
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    Call InitHeaderRanges()
                ElseIf rowend < 10000000 Then
                    If Me.RowHeaderWidth = 54 Then Exit Do
                    Me.RowHeaderWidth = 54
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    Call InitHeaderRanges()
                Else
                    ' At ten million or more the current width is kept.
                    Exit Do
                End If
            Loop
            Dim rec As Rectangle
            ' Header labels: X advances from the final RowHeaderWidth by each visible column's
            ' Me.Item value, a separator is drawn at each right edge and the mMath.ABCHex text is
            ' centred in the cell; zero-width columns and those before StartColumn get nothing.
            For ci As Integer = 0 To ColWidths.Length - 1
                If ci >= StartColumn AndAlso ColWidths(ci) > 0 Then
                    X = X + Me.Item(ci)
                    gr.DrawLine(HeaderGridPen, X, 1, X, ColumnHeaderHeight - 1)
                    rec = New Rectangle(X - Me.Item(ci), 0, Me.Item(ci), Me.ColumnHeaderHeight)
                    gr.DrawString(mMath.ABCHex(ci), mFonts.HeaderFont, Brushes.Black, rec, mStringFormats.StrFormatMiddleCenter)
                End If
            Next
            Return True

        Catch ex As Exception
            ' Errors are reported, and the Finally block still repaints the selection.
            mEEr.Report(ex, "GridTHVL.Draw", "", Nothing)
            Return False
        Finally
            'Vẽ lại range selected
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, Me.StartRow, True, True)
            ' Runs after every pass that entered the Try, failures included, so the selection
            ' outline and scroll map match the new bitmap.
            RefreshScrollMap()
        End Try

    End Function

    ''' <summary>
    ''' Returns the formula for cell col of DR. A formula already in the cell text wins; otherwise
    ''' one is built, and the result is empty when no rule applies, DR is Nothing or an error is
    ''' reported.
    ''' </summary>
    Friend Function GetMyGridCellFormula(ByVal DR As DataRow, ByVal col As Integer) As String
        Try

            Dim Formula As String = ""
            If DR Is Nothing Then Return Formula

            ' The stored cell text is wrapped in a Range only to read its Formula; a plain value
            ' yields an empty formula and falls through to the rules below.
            Formula = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(DR(col), "")).Formula

            If Formula = "" Then
                Dim newFormula As String = ""
                ' TLRowIndex is a 0-based row of the 'Tiên lượng' sheet, hence the + 1 below; only
                ' values above 0 take this branch, and 0 or negative values go to the price-table
                ' lookup.
                Dim TLRowIndex As Integer = DR("TLRowIndex")
                'Lấy công thức từ tiên lượng nếu TL có công thức

                If TLRowIndex > 0 Then
                    ' The [col] placeholder is replaced per column, e.g. TLRowIndex 7 with
                    ' ColIndex_TenVT gives ='Tiên lượng'!D8.
                    newFormula = "='Tiên lượng'![col]" & TLRowIndex + 1

                    Select Case col
                        Case Me.ColIndex_TenVT
                            newFormula = newFormula.Replace("[col]", "D")
                        Case Me.ColIndex_DVTinh
                            newFormula = newFormula.Replace("[col]", "E")
                        Case Me.ColIndex_KLTC
                            newFormula = newFormula.Replace("[col]", "M")
                            'Kiểm tra xem mã vật tư có chứa phần trên và phần dưới ko ==> Nhân 
                            If AppMain.MyGD.CTVT.CVTongHopParentRowIndex.ContainsKey(TLRowIndex) Then
                                ' The map entry is split on ';' and its first part is read as a
                                ' parent row only when there are at least two parts; TLRowIndex 7
                                ' with entry 3;x gives ='Tiên lượng'!M4*'Tiên lượng'!M8, while a
                                ' one-part or non-numeric entry keeps the single M reference.
                                Dim parentRowIndex As Integer = -1
                                Dim strs() As String = Split(CStr(AppMain.MyGD.CTVT.CVTongHopParentRowIndex(TLRowIndex)), ";")
                                If strs.Length >= 2 Then parentRowIndex = BrameNix.Converts.ToInt(strs(0), -1)
                                If parentRowIndex > 0 Then
                                    newFormula = "='Tiên lượng'![col]" & (parentRowIndex + 1) & "*'Tiên lượng'![col]" & TLRowIndex + 1
                                    newFormula = newFormula.Replace("[col]", "M")
                                End If

                            End If

                        Case Me.ColIndex_KLHS

                            newFormula = newFormula.Replace("[col]", "V")


                        ' Other columns get no formula from this sheet.
                        Case Else
                            newFormula = ""
                    End Select

                Else
                    'Lấy theo giá gốc vật liệu 6_GiaVatLieu nếu có
                    Dim RowIndex As Integer = AppMain.MyGD.GiaVL_RowMaps_Find(MiraLio.Converts.GetCellValue(DR, "MSVT", "", False), MiraLio.Converts.GetCellValue(DR, "TenVT", "", False), MiraLio.Converts.GetCellValue(DR, "DVTinh", "", False), MiraLio.Converts.GetCellValue(DR, "GiaGoc", -1, True), MiraLio.Converts.GetCellValue(DR, "GiaTB", -1, True))
                    ' The price table is searched by MSVT, TenVT, DVTinh, GiaGoc and GiaTB, with
                    ' -1 as the default for the two prices; a positive result is a 0-based row of
                    ' the 'Giá vật liệu' sheet, used as row RowIndex + 1.
                    If RowIndex > 0 Then
                        newFormula = "='Giá vật liệu'![col]" & RowIndex + 1
                        ' DataRowIndex is this grid row's own 0-based index, so the same-row
                        ' formulas below use DataRowIndex + 1.
                        Dim DataRowIndex As Integer = DR("RowIndex")

                        Select Case col
                            Case Me.ColIndex_MSVT
                                newFormula = newFormula.Replace("[col]", "C") 'Nguồn
                            Case Me.ColIndex_TenVT
                                newFormula = newFormula.Replace("[col]", "E") 'Nguồn
                            Case Me.ColIndex_DVTinh
                                newFormula = newFormula.Replace("[col]", "F") 'Nguồn
                            Case Me.ColIndex_KLVT
                                'Ko thể tham chiếu tới bảng tiên lượng nhiều lần được vì có thể có mã vật tư lặp lại
                                newFormula = ""
                                ' Sums column J over the rows after this one: DataRowIndex 10 with
                                ' GetNextVTRowIndex returning 15 gives =SUM(J12:J15); a
                                ' non-positive result leaves the formula empty.
                                Dim tmp As String = GetNextVTRowIndex(DataRowIndex + 1)
                                If BrameNix.Converts.ToInt(tmp, 0) > 0 Then newFormula = "=SUM(J" & DataRowIndex + 2 & ":J" & tmp & ")"


                            Case Me.ColIndex_GiaGoc
                                newFormula = newFormula.Replace("[col]", "G") 'Nguồn
                            Case Me.ColIndex_TTGiaGoc
                                ' Replace is case-sensitive, so only the lowercase z changes:
                                ' DataRowIndex 10 turns =Jz*Kz into =J11*K11, and =Jz*Zz further
                                ' down into =J11*Z11.
                                newFormula = "=Jz*Kz".Replace("z", DataRowIndex + 1)
                            Case Me.ColIndex_GiaTB
                                newFormula = newFormula.Replace("[col]", "J") 'Nguồn
                            Case Me.ColIndex_TTGiaTB
                                newFormula = "=Jz*Mz".Replace("z", DataRowIndex + 1)
                            Case Me.ColIndex_CuocVC
                                newFormula = newFormula.Replace("[col]", "U") 'Nguồn
                            Case Me.ColIndex_GiaHT
                                newFormula = newFormula.Replace("[col]", "V") 'Nguồn

                            Case Me.ColIndex_TTGiaHT
                                newFormula = "=Jz*Wz".Replace("z", DataRowIndex + 1)
                            Case Me.ColIndex_CLGiaHT
                                newFormula = "=Xz-Kz".Replace("z", DataRowIndex + 1)
                            Case Me.ColIndex_TTCLGiaHT
                                newFormula = "=Jz*Zz".Replace("z", DataRowIndex + 1)

                            ' Columns not listed, and rows with no price-table match, end with an
                            ' empty formula.
                            Case Else
                                newFormula = ""
                        End Select

                    End If

                End If

                Formula = newFormula

            End If
            Return Formula

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL._GetMyGridCellFormula", "", Nothing)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Commits the txt_Focus text to the cell being edited and hides the box; returns False when
    ''' not editing or when nothing is selected, otherwise redraws and returns True.
    ''' </summary>
    Friend Function EndEdit() As Boolean
        If Me._IsEditing = False Then Return False
        ' Moving the box left by its own width plus 3 takes it out of view while it stays the
        ' focus target, the same way GridTHVL_Load parks it.
        txt_Focus.Left = 0 - txt_Focus.Width - 3
        Me._IsEditing = False

        If Me.RangeSelected Is Nothing Then Return False
        ' Row 0 holds the table title: the text goes to the field, to the rTieuDeBang range and to
        ' mTelteTro.TieuDeBang, keyed by this control's type name and -1.
        If Me.RangeSelected.RowIndex = 0 Then
            Me.txt_TieuDeBang = txt_Focus.Text
            rTieuDeBang.Value = Me.txt_TieuDeBang

            Zendaria.TelteTro.mTelteTro.TieuDeBang(Me.GetType.Name, -1) = Me.txt_TieuDeBang
        ElseIf Me.RangeSelected.RowIndex = 3 Then
            ' In row 3, only the GiaGoc, GiaTB and GiaHT headers are saved, to their range,
            ' ColHeadersText and txt_ColHeaders, and only while the paired TT column has width 0
            ' or less; the empty cases drop the text for every other column.
            Select Case Me.RangeSelected.ColumnIndex
                Case Me.ColIndex_STT, Me.ColIndex_MSVT, Me.ColIndex_TenVT, Me.ColIndex_DVTinh, Me.ColIndex_KLTC, ColIndex_KLDM, ColIndex_KLHS, ColIndex_KLVT
                Case Me.ColIndex_GiaGoc
                    If Me.ColWidths(Me.ColIndex_TTGiaGoc) <= 0 Then
                        rDonGiaGoc.Value = txt_Focus.Text

                        Me.ColHeadersText(ColIndex_GiaGoc) = txt_Focus.Text
                        Me.txt_ColHeaders(ColIndex_GiaGoc) = txt_Focus.Text

                    End If

                Case Me.ColIndex_TTGiaGoc
                Case Me.ColIndex_GiaTB

                    If Me.ColWidths(Me.ColIndex_TTGiaTB) <= 0 Then
                        rDonGiaTB.Value = txt_Focus.Text
                        Me.ColHeadersText(ColIndex_GiaTB) = txt_Focus.Text
                        Me.txt_ColHeaders(ColIndex_GiaTB) = txt_Focus.Text

                    End If

                Case Me.ColIndex_TTGiaTB, Me.ColIndex_CLGiaTB, Me.ColIndex_TTCLGiaTB, Me.ColIndex_GiaTBxHS, Me.ColIndex_TTGiaTBxHS, Me.ColIndex_CLGiaTBxHS, Me.ColIndex_TTCLGiaTBxHS, Me.ColIndex_CuocVC, Me.ColIndex_TTCuocVC
                Case Me.ColIndex_GiaHT
                    If Me.ColWidths(Me.ColIndex_TTGiaHT) <= 0 Then

                        rDonGiaHT.Value = txt_Focus.Text

                        Me.ColHeadersText(ColIndex_GiaHT) = txt_Focus.Text
                        Me.txt_ColHeaders(ColIndex_GiaHT) = txt_Focus.Text

                    End If

                Case Me.ColIndex_TTGiaHT
                Case Me.ColIndex_CLGiaHT
                Case Me.ColIndex_TTCLGiaHT

            End Select
        End If
        ' The box is cleared before redrawing, because BeginEdit sets Text only for the title and
        ' the editable price headers.
        Me.txt_Focus.Text = ""
        Me.Draw()
        Return True
    End Function

    ''' <summary>
    ''' Overlays txt_Focus on the selected cell when IsReadOnlyCell allows it, preloading the
    ''' current title or price header text.
    ''' </summary>
    Friend Function BeginEdit(Optional ByVal OnF2 As Boolean = False) As Boolean
        Try
            If Me.RangeSelected Is Nothing Then Return False
            If Me.RangeSelected.RowIndex < 0 Then Return False
            If Me.RangeSelected.ColumnIndex < 0 Then Return False
            If Me.RangeSelected.Lock Then Return False
            ' IsReadOnlyCell leaves editable only row 0 and the three row-3 price headers whose TT
            ' column is hidden, so the branches below cover every case that gets past here.
            If Me.IsReadOnlyCell(Me.RangeSelected.RowIndex, Me.RangeSelected.ColumnIndex) Then Return False
            With txt_Focus
                .ForeColor = Color.Black
                .CharacterCasing = CharacterCasing.Normal
                ' The +1 offsets and the -1 width and height keep the box inside the selection
                ' border.
                .Left = Me.RangeSelected.Left + 1
                .Top = Me.RangeSelected.Top + 1
                .Font = Me.RangeSelected.Font
                If Me.RangeSelected.RowIndex = 0 Then
                    .Text = Me.txt_TieuDeBang
                    .BackColor = Color.White
                ElseIf Me.RangeSelected.RowIndex = 3 Then
                    .BackColor = ColumnTitleBackColor
                    Select Case Me.RangeSelected.ColumnIndex
                        Case Me.ColIndex_STT, Me.ColIndex_MSVT, Me.ColIndex_TenVT, Me.ColIndex_DVTinh, Me.ColIndex_KLTC, ColIndex_KLDM, ColIndex_KLHS, ColIndex_KLVT
                        Case Me.ColIndex_GiaGoc
                            If Me.ColWidths(Me.ColIndex_TTGiaGoc) <= 0 Then
                                .Text = Me.rDonGiaGoc.Text
                            End If
                        Case Me.ColIndex_TTGiaGoc

                        Case Me.ColIndex_GiaTB
                            If Me.ColWidths(Me.ColIndex_TTGiaTB) <= 0 Then
                                .Text = Me.rDonGiaTB.Text
                            End If
                        Case Me.ColIndex_TTGiaTB, Me.ColIndex_CLGiaTB, Me.ColIndex_TTCLGiaTB, Me.ColIndex_GiaTBxHS, Me.ColIndex_TTGiaTBxHS, Me.ColIndex_CLGiaTBxHS, Me.ColIndex_TTCLGiaTBxHS, Me.ColIndex_CuocVC, Me.ColIndex_TTCuocVC

                        Case Me.ColIndex_GiaHT
                            If Me.ColWidths(Me.ColIndex_TTGiaHT) <= 0 Then
                                .Text = Me.rDonGiaHT.Text
                            End If
                        Case Me.ColIndex_TTGiaHT
                        Case Me.ColIndex_CLGiaHT
                        Case Me.ColIndex_TTCLGiaHT
                    End Select

                End If
                .Width = Me.RangeSelected.Width - 1
                .Height = Me.RangeSelected.Height - 1
                ' The caret goes to the end of any preloaded text instead of selecting it.
                If .Text <> "" Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If
            End With
            ' EndEdit checks _IsEditing before it commits anything.
            Me._IsEditing = True

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.BeginEdit", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Row 0 is editable; rows 1, 2, 4 and all data rows are read-only; in row 3 a price header is
    ''' editable only while its TT column has width 0 or less, e.g. ColIndex_GiaGoc with
    ''' ColWidths(ColIndex_TTGiaGoc) = 0 returns False.
    ''' </summary>
    Private Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        If RowIndex = 0 Then
            Return False
        ElseIf RowIndex = 1 Then
            Return True
        ElseIf RowIndex = 2 Then
            Return True
        ElseIf RowIndex = 3 Then
            If ColumnIndex = Me.ColIndex_GiaGoc Then
                If Me.ColWidths(Me.ColIndex_TTGiaGoc) <= 0 Then Return False
            ElseIf ColumnIndex = Me.ColIndex_GiaTB Then
                If Me.ColWidths(Me.ColIndex_TTGiaTB) <= 0 Then Return False
            ElseIf ColumnIndex = Me.ColIndex_GiaHT Then
                If Me.ColWidths(Me.ColIndex_TTGiaHT) <= 0 Then Return False '//sử dụng khi không chạy autosum
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The grid geometry goes to SheetView and txt_Focus is parked before the startup check, so
    ''' both are set even when AppMain is not ready; MeLoadOK becomes True only after the columns
    ''' and header ranges are set up, and until then Draw and the resize handler do nothing.
    ''' </summary>
    Private Sub GridTHVL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Pic_Main.Cursor = Skins.Cursors.Cursor_Cross
            Me.CMS_Grid.Renderer = New clsMenuRenderer()
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot

            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow

            With txt_Focus
                .BorderStyle = BorderStyle.None
                .Multiline = True
                .Left = 0 - .Width - 3
            End With
            If AppMain.StartUpOK = False Then Exit Sub
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

            InitHeaderRanges()
            Call pic_AnHienCot_MouseLeave(Nothing, Nothing)

            Call Me.TuDongXacDinhBangCanHienThi()
            MeLoadOK = True
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL_Load", "", Nothing)
        End Try
    End Sub

    Friend Sub TuDongXacDinhBangCanHienThi()
    End Sub

    ''' <summary>
    ''' Redraws on resize only once loading has finished.
    ''' </summary>
    Private Sub GridPTVT_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not MeLoadOK Then Return
        Me.Draw()
    End Sub


    ''' <summary>
    ''' Double-click asks BeginEdit for rows 0, 3 and 4; IsReadOnlyCell then refuses row 4, and the
    ''' editor text is centred.
    ''' </summary>
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        If Me.RangeSelected Is Nothing Then GoTo NEXT0
        If Me.RangeSelected.RowIndex = 0 Or Me.RangeSelected.RowIndex = 3 Or Me.RangeSelected.RowIndex = 4 Then
            BeginEdit()
            txt_Focus.TextAlign = HorizontalAlignment.Center
        End If
NEXT0:
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Try

#Region "Ẩn/hiện cột"
            ' With auto-hide checked, any click on the grid closes the column show/hide panel.
            If chk_AutoHideAHCot.Checked Then pn_ShowHideColumns.Visible = False
#End Region

            ' A right click inside the current selection returns before anything changes, keeping
            ' that selection.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim r As MiraLio.WelroVan.Range = Me.GetRange(e.Location, False)
                If Not RangeSelected Is Nothing AndAlso Me.RangeSelected.ContainsCell(r) Then Return
            End If

            ' An open edit is committed before the selection moves, because EndEdit writes to the
            ' cell that RangeSelected still points at.
            If _IsEditing Then
                Me.EndEdit()
            End If

            'Xóa Range cũ
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)

            ' Shift extends the selection from the anchor saved by the last plain click; otherwise
            ' the click becomes the new anchor.
            If My.Computer.Keyboard.ShiftKeyDown = True Then
                RangeSelected = Me.GetRange(StartSelectedCell, Me.GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = Me.GetRange(e.Location, False)
                If e.Y < ColumnHeaderHeight Then
                    ' MouseMove sets the resize cursor when the pointer is within 3 px of a
                    ' column's right edge; the column and its left edge are kept for MouseMove and
                    ' MouseUp, and the selection is left as it was.
                    If Pic_Main.Cursor = MiraLio.Skins.Cursors.Cursor_VE_SIZEB Then
                        MouseMode = "Resize Column"
                        Me.MouseDownColumn = Me.MouseInColumnRight(e.Location)
                        Me.MouseDownColumnLeft = ColumnLeft(Me.MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                        Exit Sub
                    End If
                End If
                RangeSelected = Me.GetRange(e.Location, False)
            End If
            'Vẽ Range mới
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)

            ' Focus moves to the parked txt_Focus so keystrokes go to it.
            txt_Focus.Focus()
            SheetView.GetRowIndexFromY(e.Y, -1)
            If _Data.Rows.Count <= 0 Then Return
            'Raise event
            If Not RangeSelected Is Nothing Then
                ' The event carries the absolute address, the DataRow of the selection's first row
                ' and the range itself; it is skipped when _Data has no rows.
                RaiseEvent RangeSelectionChanged(RangeSelected.Address(True), Me.DataRow(RangeSelected.RowIndex), RangeSelected)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.Pic_Main_MouseDown", "", Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' The event is passed to the control's own OnMouseMove before the resize guide, the header
    ''' cursor and the drag selection are handled.
    ''' </summary>
    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        Me.OnMouseMove(e)

        Try

            If MouseMode = "Resize Column" Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    Using gr As Graphics = Pic_Main.CreateGraphics
                        ' FrontX > 0 means a guide was drawn before, and Refresh erases it; a new
                        ' dotted guide is drawn only while the pointer is right of the column's
                        ' left edge.
                        If FrontX > 0 Then
                            Pic_Main.Refresh()
                        End If

                        If e.X > MouseDownColumnLeft Then
                            FrontX = e.X
                            gr.DrawLine(Me.GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                        End If
                    End Using
                    Exit Sub
                End If
            End If

            ' Over the column header the cursor shows whether a drag would resize (near a column
            ' edge) or not, and no selection is made there.
            If e.Y < ColumnHeaderHeight Then
                If Me.MouseInColumnRight(e.Location) >= 0 Then
                    If Pic_Main.Cursor <> Skins.Cursors.Cursor_VE_SIZEB Then
                        Pic_Main.Cursor = Skins.Cursors.Cursor_VE_SIZEB
                    End If
                Else
                    If Pic_Main.Cursor <> Skins.Cursors.Cursor_Down Then
                        Pic_Main.Cursor = Skins.Cursors.Cursor_Down
                    End If
                End If
                Exit Sub
            Else
                If Pic_Main.Cursor <> Skins.Cursors.Cursor_Cross Then Pic_Main.Cursor = Skins.Cursors.Cursor_Cross
            End If
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim R As MiraLio.WelroVan.Range = Me.GetRange(StartSelectedCell, Me.GetRange(e.Location, True))
                ' A single cell has RowCount + ColumnCount = 2 and is reported by address, the
                ' mMath.ABCHex column text followed by the 1-based row; larger ranges are reported
                ' as e.g. 3R x 2C; only ranges starting below row 4 raise the event.
                If R.ColumnCount + R.RowCount = 2 Then
                    If Me.RowCount > 0 Then
                        If R.RowIndex > 4 Then
                            RaiseEvent RangeSelectionChanged(mMath.ABCHex(R.ColumnIndex) & R.RowIndex + 1, Me.DataRow(R.RowIndex), R)
                        End If
                    End If
                Else
                    If Me.RowCount > 0 Then
                        If R.RowIndex > 4 Then
                            RaiseEvent RangeSelectionChanged(R.RowCount & "R x " & R.ColumnCount & "C", Me.DataRow(R.RowIndex), R)
                        End If
                    End If
                End If
                ' The selection is replaced only when its start or size changed, so moving within
                ' one cell causes no redraw.
                If Not RangeSelected Is Nothing AndAlso (Not (R.RowIndex = Me.RangeSelected.RowIndex) Or Not (R.RowCount = Me.RangeSelected.RowCount) Or Not (R.ColumnIndex = Me.RangeSelected.ColumnIndex) Or Not (R.ColumnCount = Me.RangeSelected.ColumnCount)) Then
                    ' A range starting in a data row above StartRow is scrolled out of view, so it
                    ' is assigned without drawing an outline.
                    If R.RowIndex > 4 And R.RowIndex < Me.StartRow Then
                        RangeSelected = R
                    Else
                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                        RangeSelected = R
                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                    End If
                    Pic_Main.Refresh()
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub

    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' The new width is the old width plus the horizontal drag: width 80, down at X
                    ' 300 and up at X 260 gives 40; up at X 200 gives -20, which is raised to the
                    ' 10 px minimum.
                    Dim newSize As Integer = Me.Item(MouseDownColumn) + e.X - MouseDownPoint.X 'Cộng thêm khoảng lệch từ điểm mouse down đến lúc mouse up
                    If newSize <= 10 Then newSize = 10
                    ColWidths(MouseDownColumn) = newSize
                    ' The new widths go to SheetView and the header ranges are rebuilt before Draw
                    ' reads ColWidths; clearing MouseMode last returns later moves to normal
                    ' selection.
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    InitHeaderRanges()
                    Draw()
                    MouseMode = ""
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.Pic_Main_MouseUp", "", Nothing)
        End Try
    End Sub

    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        If Not MeLoadOK Then Return
        ' Draws the panel's top and left borders in one grey; the top line stops at the horizontal
        ' scrollbar's left edge.
        Using p As New Pen(Color.FromArgb(172, 168, 153))
            e.Graphics.DrawLine(p, 0, 0, HScrollBar1.Left, 0)
            e.Graphics.DrawLine(p, 0, 0, 0, pn_Bottom.Height - 1)
        End Using
    End Sub

#Region "Khi mouse di chuyển biên cột = con trỏ"
    ''' <summary>
    ''' Returns the column whose right edge lies within 2 px of p.X, or -1 below the column header
    ''' or left of the row header. Edges accumulate from RowHeaderWidth: widths 40 and 60 from
    ''' StartColumn with RowHeaderWidth 27 give edges 67 and 127, so X 125 returns StartColumn + 1;
    ''' a zero-width column shares the edge before it, and the earlier column is returned.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Integer
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1

        Dim raiseright As Integer = RowHeaderWidth
        For ci As Integer = StartColumn To Me.ColIndex_MoreInfo
            If ci >= StartColumn Then
                raiseright += Me.Item(ci)
                If Math.Abs(raiseright - p.X) < 3 Then Return ci
            End If
        Next
        Return -1

    End Function

#End Region

#Region "Ẩn/hiện cột"
    ''' <summary>
    ''' Toggles the column show/hide panel. When it opens with auto-hide, it is placed 4 px from the
    ''' left and 3 px above the bottom of Pic_Main; otherwise it keeps its last position but is
    ''' pulled back inside its parent, with the right and top edges taking priority.
    ''' </summary>
    Private Sub pic_AnHienCot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.Click
        With pn_ShowHideColumns
            If Not .Visible Then
                If chk_AutoHideAHCot.Checked Then
                    .Left = 4
                    .Top = Pic_Main.Height - .Height - 3
                Else

                    'Set lại vị trí Panel
                    If .Right > .Parent.Width Then
                        .Left = .Parent.Width - .Width
                    ElseIf .Left < 0 Then
                        .Left = 0
                    End If

                    If .Top < 0 Then
                        .Top = 0
                    ElseIf .Bottom > .Parent.Height Then
                        .Top = .Parent.Height - .Height
                    End If
                End If
            End If
            .Visible = Not .Visible
        End With
    End Sub

#End Region
End Class
