' Handles keyboard input for the grid's focus text box and paints the grid's fixed header area. A
' key press can end an edit, move the selected cell through the GotoCell helpers, page through
' SheetView's scroll map, change the rounding stored on the current work item and refill the grid,
' or copy the selection from _Data. DrawHeaders fills the gray header strips and writes the table,
' project and work-item titles and the column titles. When InitHeaderRangesOK is True, it also
' registers header rows 0 through 4 with SheetView. Both paths share RangeSelected, _IsEditing and
' the drawing objects declared here.
Imports MiraLio
Imports BrameNix
Imports BrameNix.My.Resources
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria.TelteTro
Imports RenreDex.Zendaria.WelroVan


Partial Public Class GridTHM
    Inherits System.Windows.Forms.UserControl

#Region "Variables"

    Dim Round_THM_KLVT As Byte '28/03/2011

    ''' <summary>
    ''' Size of the drawing surface. DrawHeaders stretches the header strips to it and compares
    ''' column edges against its width to find the last column in view.
    ''' </summary>
    Dim PicSize As Size
    ''' <summary>
    ''' Width of the left row-header strip and height of the top column-header strip; header rows
    ''' are stacked starting at ColumnHeaderHeight.
    ''' </summary>
    Friend RowHeaderWidth As Integer
    Friend ColumnHeaderHeight As Integer

    Friend HeaderBackColor As Color
    ''' <summary>
    ''' Fill for each column-title cell, painted before the title text so the text stays on top;
    ''' GridPen then outlines the cell.
    ''' </summary>
    Friend ColumnTitleBGBrush As SolidBrush
    Dim GridPen As Pen
    Dim HeaderGridPen As Pen

    ''' <summary>
    ''' Source table passed to the Ctrl+C copy together with the selected range.
    ''' </summary>
    Dim _Data As DataTable

    ''' <summary>
    ''' Last index of rTieuDeCot drawn by DrawHeaders; the loop includes it.
    ''' </summary>
    Friend ColIndex_MoreInfo As Integer 'Cột phần mở rộng

    Friend txt_TieuDeBang As String
    ''' <summary>
    ''' Group header ranges above the data columns; each is filled, drawn and outlined only when its
    ''' width is above zero, so a zero width hides that group.
    ''' </summary>
    Dim rKhoiLuong As Range
    Dim rDonGiaGoc As Range 'Cột đơn giá gốc
    Dim rDonGiaTB As Range 'Cột đơn giá trước thuế
    Dim rCLGiaTB As Range 'Cột chênh lệch đơn giá Trung Bình
    Dim rBuGia As Range 'Cột bù giá
    Dim rDonGiaHT As Range 'Cột đơn giá Hiện tại
    Dim rCLGiaHT As Range 'Cột chênh lệch đơn giá Hiện tại
    ''' <summary>
    ''' DrawHeaders draws titles, column headers and header rows only while this is True.
    ''' </summary>
    Dim InitHeaderRangesOK As Boolean

#End Region

#Region " Code Check Keydown Update HV Nov 2016 "

''' <summary>
''' Any exception is passed to Report with the form and method names and is not rethrown, so a
''' failing key action does not reach the caller.
''' </summary>
Private Sub txt_Focus_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Try
            Select Case e.KeyCode

                Case Keys.Enter
                    ' Enter commits an active edit; otherwise it moves the selection down one
                    ' cell.
                    If Me._IsEditing Then
                        EndEdit()
                    Else
                        GotoCell_Down()
                    End If
                Case Keys.Down
                    ' While editing, arrow keys return early and are left to the text box; with
                    ' Ctrl they jump to the first or last row or column.
                    If Me._IsEditing = True Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastRow()
                    Else
                        GotoCell_Down()
                    End If
                Case Keys.Up
                    If Me._IsEditing = True Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstRow()
                    Else
                        GotoCell_Up()
                    End If
                Case Keys.Left
                    If Me._IsEditing = True Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstColumn()
                    Else
                        GotoCell_Left()
                    End If
                Case Keys.Right
                    If Me._IsEditing = True Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastColumn()
                    Else
                        GotoCell_Right()
                    End If
                Case Keys.PageDown

                    If Me._IsEditing Then Exit Sub
                    ' The page step counts scroll-map positions, which are translated back to row
                    ' indexes. Example: selected row at map position 10, ViewDataRowCount 20 and
                    ' map length 25 give min(30, 24) = 24, and the selection becomes
                    ' VScrollMap(24).
                    Dim Index As Integer = Math.Min(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + Me.ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(Index)

                    ' When the scrollbar already sits at Index, assigning the same Value raises no
                    ' ValueChanged, so the grid is redrawn directly instead.
                    If VScrollBar1.Value = Index Then
                        Draw()
                    Else
                        VScrollBar1.Value = Index
                    End If

                Case Keys.PageUp

                    If Me._IsEditing Then Exit Sub
                    ' Clamped at position 0: from position 10 with 20 rows per page the result is
                    ' max(-10, 0) = 0, the first mapped row.
                    Dim Index As Integer = Math.Max(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - Me.ViewDataRowCount, 0)
                    RangeSelected.RowIndex = SheetView.VScrollMap(Index)

                    If VScrollBar1.Value = Index Then
                        Draw()
                    Else
                        VScrollBar1.Value = Index
                    End If

                Case Keys.Home

                    If Me._IsEditing = True Then Exit Sub
                    ' Ctrl+Home and Ctrl+End go to the grid's first or last cell; plain Home and
                    ' End call the first and last column moves.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_Home()
                    Else
                        GotoCell_FirstColumn()
                    End If

                Case Keys.End

                    If Me._IsEditing = True Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_End()
                    Else
                        GotoCell_LastColumn()
                    End If

                Case Keys.Add, Keys.Oemplus

                    If e.Control = True Then
                        ' Ctrl+Plus raises the rounding of the ColIndex_KLVT column, stored as the
                        ' work item's Round_THM_KLVT property with 9 as the default, capped at 9.
                        ' Example: stored 3 gives 4; stored 9 gives 10, clamped back to 9.
                        If RangeSelected IsNot Nothing AndAlso RangeSelected.ColumnIndex = ColIndex_KLVT Then
                            Dim Round As Integer = ToDbl(AppMain.CurentHM.Properties("Round_THM_KLVT", 9, False), 9) + 1
                            If Round > 9 Then Round = 9
                            AppMain.CurentHM.Properties("Round_THM_KLVT", "") = Round
                            ' The grid is refilled with the new rounding first, then
                            ' selection-dependent state is refreshed, then everything is
                            ' repainted.
                            FillData(True)
                            DoRangeSelectionChanged()
                            Draw()
                        End If
                    End If

                Case Keys.Subtract, Keys.OemMinus

                    If e.Control = True Then
                        If RangeSelected IsNot Nothing AndAlso RangeSelected.ColumnIndex = ColIndex_KLVT Then
                            Dim Round As Integer = ToDbl(AppMain.CurentHM.Properties("Round_THM_KLVT", 9, False), 9)
                            ' Example: stored 9 becomes 4 then 3; stored 5 gives 4; stored 0 gives
                            ' -1, clamped to 0. Repeated presses from the default therefore walk
                            ' 9, 3, 2, 1, 0.
                            If Round = 9 Then
                                Round = 4 'Tru thi phai bat dau tu 4- vi dang o 9
                            End If
                            Round -= 1
                            If Round < 0 Then Round = 0
                            AppMain.CurentHM.Properties("Round_THM_KLVT", "") = Round
                            FillData(True)
                            DoRangeSelectionChanged()
                            Draw()
                        End If
                    End If

                Case Keys.C
                    'Copy
                    If e.Control = True Then
                        ' SuppressKeyPress keeps the letter from also being typed into the focus
                        ' text box while the cells in RangeSelected are copied from _Data.
                        e.SuppressKeyPress = True
                        Zendaria.WelroVan.GridFunctions.Copy(_Data, RangeSelected)
                    End If
                ' Modifier keys pressed on their own match these empty cases and do nothing.
                Case Keys.ControlKey
                Case Keys.LControlKey
                Case Keys.RControlKey
                Case Keys.Control
                Case Keys.Alt
            End Select
        Catch ex As Exception
            Report(ex, "Forms_Grid_GridTHM", "txt_Focus_KeyDown")
        End Try
    End Sub

    ''' <summary>
    ''' Rows per page, used as the PageUp and PageDown step.
    ''' </summary>
    Public Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal Value As Integer)
            _ViewDataRowCount = Value
        End Set
    End Property
    Private _ViewDataRowCount As Integer

#End Region

    Private Sub DrawHeaders()

        ' A non-empty title looked up by this control's type name replaces the stored title; an
        ' empty result keeps the previous txt_TieuDeBang.
        Dim s As String = mTelteTro.TieuDeBang(Me.GetType.Name)
        If s <> "" Then
            txt_TieuDeBang = s
            If rTieuDeBang IsNot Nothing Then rTieuDeBang.Value = txt_TieuDeBang
        End If
        InitHeaderRanges() 'Tao cac range vi tri. Ko can dinh vi vi draw khong can vi tri

        Dim rIn As Rectangle
        Dim TopCols As Integer

        'To tat ca vung mau xam 
        rIn = New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight)
        ' The top strip spans the full width at ColumnHeaderHeight and the left strip the full
        ' height at RowHeaderWidth; after rIn is reassigned, the final outline goes around the
        ' left strip.
        Using HeaderBrush As New SolidBrush(HeaderBackColor)
            gr.FillRectangle(HeaderBrush, rIn)
            gr.DrawRectangle(HeaderGridPen, rIn)
            rIn = New Rectangle(0, 0, RowHeaderWidth, PicSize.Height)
            gr.FillRectangle(HeaderBrush, rIn)
        End Using
        gr.DrawRectangle(HeaderGridPen, rIn)

        TopCols = ColumnHeaderHeight
        ' Separator between the column-header strip and the first header row inside the row-header
        ' strip.
        gr.DrawLine(HeaderGridPen, 1, ColumnHeaderHeight, RowHeaderWidth - 1, ColumnHeaderHeight)


        'Ve dau bang
        rTenCongTrinh.Value = BeginCTHeader & MyCT.TenCT
        rTenHangMuc.Value = BeginHMHeader & CurentHM.TenHM

        If InitHeaderRangesOK Then
            'Ve
            With rTieuDeBang
                .Font = TieuDeBangFont
                .Draw(gr)
            End With
            With rTenCongTrinh
                .Font = TenCongTrinhFont
                .Draw(gr)
            End With
            With rTenHangMuc
                .Font = TenHMFont
                .Draw(gr)
            End With
            'Tao cac header
            SheetView.ReDrawRowHeaderCell(gr, 0, TopCols, RowHeaderWidth, rTieuDeBang.Height)
            SheetView.RowAdd(0, rTieuDeBang.Rectangle)
            TopCols += rTieuDeBang.Height
            SheetView.ReDrawRowHeaderCell(gr, 1, TopCols, RowHeaderWidth, rTenCongTrinh.Height)
            SheetView.RowAdd(1, rTenCongTrinh.Rectangle)
            TopCols += rTenCongTrinh.Height
            SheetView.ReDrawRowHeaderCell(gr, 2, TopCols, RowHeaderWidth, rTenHangMuc.Height)
            SheetView.RowAdd(2, rTenHangMuc.Rectangle)

            'Ve cac dau cot va ve truc tiep xuong duoi BaoCaoGia
            Dim r As Range
            ' LastVisibleColumn ends at the last column with a width; LastViewColumn ends at the
            ' last one whose left edge lies inside PicSize. Example: with a width of 800, a column
            ' from 750 to 900 counts as in view, while one from 820 to 950 does not.
            For i As Integer = 0 To ColIndex_MoreInfo
                r = rTieuDeCot(i)
                r.Font = TieuDeCotFont
                If r.Width > 0 Then
                    gr.FillRectangle(ColumnTitleBGBrush, r.Rectangle)
                    r.Draw(gr)
                    gr.DrawRectangle(GridPen, r.Rectangle)
                    LastVisibleColumn = i
                    If r.Right >= PicSize.Width Then
                        If r.Left < PicSize.Width Then LastViewColumn = i
                    Else
                        LastViewColumn = i
                    End If
                End If
            Next
            'Khoi luong
            If rKhoiLuong.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rKhoiLuong.Rectangle)
                rKhoiLuong.Draw(gr)
                gr.DrawRectangle(GridPen, rKhoiLuong.Rectangle)
            End If
            'Don gia goc
            If rDonGiaGoc.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rDonGiaGoc.Rectangle)
                rDonGiaGoc.Draw(gr)
                gr.DrawRectangle(GridPen, rDonGiaGoc.Rectangle)
            End If
            'Don gia trung binh
            If rDonGiaTB.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rDonGiaTB.Rectangle)
                rDonGiaTB.Draw(gr)
                gr.DrawRectangle(GridPen, rDonGiaTB.Rectangle)
            End If
            'Chenh lech gia trung binh
            If rCLGiaTB.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rCLGiaTB.Rectangle)
                rCLGiaTB.Draw(gr)
                gr.DrawRectangle(GridPen, rCLGiaTB.Rectangle)
            End If
            'Bu Gia 
            If rBuGia.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rBuGia.Rectangle)
                rBuGia.Draw(gr)
                gr.DrawRectangle(GridPen, rBuGia.Rectangle)
            End If
            'Don gia hien tai
            If rDonGiaHT.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rDonGiaHT.Rectangle)
                rDonGiaHT.Draw(gr)
                gr.DrawRectangle(GridPen, rDonGiaHT.Rectangle)
            End If
            'Chenh lech gia hien tai
            If rCLGiaHT.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rCLGiaHT.Rectangle)
                rCLGiaHT.Draw(gr)
                gr.DrawRectangle(GridPen, rCLGiaHT.Rectangle)
            End If

            ' The divider below header row 3 sits RowHeights(3) under the top of rKhoiLuong.
            gr.DrawLine(HeaderGridPen, 1, rKhoiLuong.Top + RowHeights(3), RowHeaderWidth - 1, rKhoiLuong.Top + RowHeights(3))

            'Re draw
            TopCols = ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2)
            ' Row 3's top is recomputed from RowHeights(0) to RowHeights(2) rather than from the
            ' title range heights, and rows 3 and 4 are registered with 1-pixel-wide rectangles.
            SheetView.ReDrawRowHeaderCell(gr, 3, TopCols, RowHeaderWidth, RowHeights(3))
            SheetView.RowAdd(3, New Rectangle(0, TopCols, 1, RowHeights(3)))

            ' Row 4's divider is drawn at the bottom of the ColIndex_KLTC column title.
            gr.DrawLine(HeaderGridPen, 1, rTieuDeCot(ColIndex_KLTC).Bottom, RowHeaderWidth - 1, rTieuDeCot(ColIndex_KLTC).Bottom)
            TopCols = ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2) + RowHeights(3)
            SheetView.ReDrawRowHeaderCell(gr, 4, TopCols, RowHeaderWidth, RowHeights(4))
            SheetView.RowAdd(4, New Rectangle(0, TopCols, 1, RowHeights(4)))


            TopCols += RowHeights(4)

        End If

    End Sub

#Region "Client Code"
    ''' <summary>
    ''' While True, Enter ends the edit and the navigation and paging keys do nothing, leaving them
    ''' to the text box.
    ''' </summary>
    Private _IsEditing As Boolean

#End Region

End Class
