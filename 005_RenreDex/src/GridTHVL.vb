' Draws a spreadsheet-style grid on a Graphics surface and handles the keyboard for it through a
' focus text box, txt_Focus. txt_Focus_KeyDown turns keys into cell moves, edit commit or cancel,
' data refresh (FillData then Draw), copying, and page scrolling through SheetView's vertical
' scroll map and VScrollBar1. DrawHeaders paints the top header band and the left row-header
' strip, fills the title ranges, and draws header rows 0 to 4, registering each row's rectangle
' with SheetView.RowAdd. Both routines share RangeSelected, _IsEditing, RowHeights and the header
' ranges, and header rows are drawn only once InitHeaderRangesOK is true.
Imports System.Drawing
Imports System.Windows.Forms.KeyEventArgs
Imports RenreDex.Zendaria.WelroVan.GridFunctions
Imports RenreDex.Zendaria.TelteTro.mTelteTro
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mConsts
Imports MiraLio.mFonts
Imports BrameNix.mEEr
Imports BrameNix.mFuncBuilders
Imports BrameNix.mGridCBs
Imports BrameNix.mIOProcs
Imports BrameNix.mStrFuncs
Imports BrameNix.mTextBoxBRs
Imports System.Windows.Forms

Partial Public Class GridTHVL
    Inherits UserControl

#Region "Private Varibles"

    ''' <summary>
    ''' Surface that every DrawHeaders call paints on; PicSize gives its width and height, which
    ''' bound the header band, the row-header strip and the LastViewColumn test.
    ''' </summary>
    Private gr As Graphics
    Private PicSize As Size

    ''' <summary>
    ''' RowHeaderWidth is the width of the left strip and ColumnHeaderHeight the height of the top
    ''' band; header row 0 starts at y = ColumnHeaderHeight.
    ''' </summary>
    Friend RowHeaderWidth, ColumnHeaderHeight As Integer
    ''' <summary>
    ''' DrawHeaders reads indexes 0 to 4 and adds them up to place rows 3 and 4, so the array needs
    ''' at least five entries.
    ''' </summary>
    Friend RowHeights() As Integer
    Friend HeaderBackColor As Color
    Friend ColumnTitleBGBrush As SolidBrush

    Private GridPen, HeaderGridPen As Pen

    ''' <summary>
    ''' Holds the vertical scroll map: VScrollMap turns a scroll position into a data row index, and
    ''' VScrollMapIndexes turns a row index back into its scroll position.
    ''' </summary>
    Private SheetView As cSheetView
    Private _Data As DataTable

    ''' <summary>
    ''' Rows per page; PageUp and PageDown move the selection by this many scroll positions.
    ''' </summary>
    Private _ViewDataRowCount As Integer
    ''' <summary>
    ''' True while txt_Focus holds an unfinished edit; the navigation keys then fall through so the
    ''' text box handles them itself.
    ''' </summary>
    Private _IsEditing As Boolean

#End Region

#Region "Friend varibles"

    ''' <summary>
    ''' ColIndex_KLVT is the only column where Ctrl+plus/minus acts, ColIndex_KLTC's column title
    ''' becomes header row 4, and ColIndex_MoreInfo is the last rTieuDeCot index that DrawHeaders
    ''' draws.
    ''' </summary>
    Friend ColIndex_KLTC As Integer
    Friend ColIndex_KLVT As Integer
    Friend ColIndex_MoreInfo As Integer

    Friend txt_TieuDeBang As String
    Friend rTieuDeBang As Range
    Friend rTenCongTrinh As Range
    Friend rTenHangMuc As Range

    ''' <summary>
    ''' Column-title ranges indexed by column, so they need at least ColIndex_MoreInfo + 1 entries.
    ''' </summary>
    Friend rTieuDeCot() As Range
    Friend rKhoiLuong As Range
    Friend rDonGiaGoc As Range
    Friend rDonGiaTB As Range
    Friend rCLGiaTB As Range
    Friend rDonGiaTBxHS As Range
    Friend rCLGiaTBxHS As Range
    Friend rCuocVC As Range
    Friend rDonGiaHT As Range
    Friend rCLGiaHT As Range

    ''' <summary>
    ''' DrawHeaders draws the header rows and registers them only when this flag is True.
    ''' </summary>
    Private InitHeaderRangesOK As Boolean
    Public RangeSelected As Range

    ''' <summary>
    ''' LastViewColumn is the last drawn column whose left edge lies inside PicSize;
    ''' LastVisibleColumn is the last drawn column of nonzero width, wherever it sits.
    ''' </summary>
    Friend LastViewColumn As Integer
    Friend LastVisibleColumn As Integer
    ''' <summary>
    ''' Passed to FillData on every refresh.
    ''' </summary>
    Friend TachVLChinhPhu As Boolean

#End Region

#Region "Controls"

#End Region

#Region "Key Event handle"

    ''' <summary>
    ''' Enter ends an edit, or moves down when no edit is open; navigation keys act only when no
    ''' edit is open, and Ctrl switches them to the extreme row or column.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Enter
                    If _IsEditing Then
                        EndEdit()
                    Else
                        GotoCell_Down()
                    End If
                Case Keys.Escape
                    If _IsEditing Then
                        ' Escape cancels an edit without EndEdit, so nothing is committed: the box
                        ' is parked just off the left edge and its text is cleared.
                        txt_Focus.Left = -txt_Focus.Width - 3
                        _IsEditing = False
                        txt_Focus.Text = ""
                    End If
                Case Keys.F5
                    ' F5 reloads the rows and repaints.
                    FillData(TachVLChinhPhu)
                    Call Draw()
                Case Keys.Down
                    If _IsEditing Then Exit Select

                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastRow()
                    Else
                        GotoCell_Down()
                    End If
                Case Keys.Up
                    If _IsEditing Then Exit Select

                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstRow()
                    Else
                        GotoCell_Up()
                    End If
                Case Keys.Left
                    If _IsEditing Then Exit Select

                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstColumn()
                    Else
                        GotoCell_Left()
                    End If
                Case Keys.Right
                    If _IsEditing Then Exit Select
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastColumn()
                    Else
                        GotoCell_Right()
                    End If

                Case Keys.PageDown
                    If _IsEditing Then Exit Select
                    Dim newIndex As Integer
                    ' Example: the selected row sits at scroll position 10 and ViewDataRowCount is
                    ' 20, so newIndex is 30; with VScrollMapLength 25 it is clamped to 24, and the
                    ' row at that position becomes selected.
                    newIndex = SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + ViewDataRowCount
                    newIndex = Math.Min(newIndex, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(newIndex)
                    ' Draw is called directly only when the scroll bar already holds newIndex,
                    ' because assigning the same Value changes nothing.
                    If VScrollBar1.Value = newIndex Then
                        Call Draw()
                    Else
                        VScrollBar1.Value = newIndex
                    End If
                Case Keys.PageUp
                    If _IsEditing Then Exit Select
                    Dim newIndex As Integer
                    newIndex = SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - ViewDataRowCount
                    ' Example: position 5 minus 20 rows gives -15, which is clamped to the first
                    ' position, 0.
                    newIndex = Math.Max(newIndex, 0)
                    RangeSelected.RowIndex = SheetView.VScrollMap(newIndex)
                    If VScrollBar1.Value = newIndex Then
                        Call Draw()
                    Else
                        VScrollBar1.Value = newIndex
                    End If
                Case Keys.Home
                    If _IsEditing Then Exit Select

                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_Home()
                    Else
                        GotoCell_FirstColumn()
                    End If
                Case Keys.End
                    If _IsEditing Then Exit Select
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_End()
                    Else
                        GotoCell_LastColumn()
                    End If

                ' Ctrl+plus and Ctrl+minus do the same thing: on the KLVT column they refill the
                ' data, re-raise the selection change and repaint.
                Case Keys.Add, Keys.Oemplus
                    If e.Control Then
                        If RangeSelected IsNot Nothing Then
                            If RangeSelected.ColumnIndex = ColIndex_KLVT Then
                                Call FillData(TachVLChinhPhu)
                                Call DoRangeSelectionChanged()
                                Call Draw()
                            End If
                        End If
                    End If
                Case Keys.Subtract, Keys.OemMinus
                    If e.Control Then
                        If RangeSelected IsNot Nothing Then
                            If RangeSelected.ColumnIndex = ColIndex_KLVT Then
                                Call FillData(TachVLChinhPhu)
                                Call DoRangeSelectionChanged()
                                Call Draw()
                            End If
                        End If
                    End If
                Case Keys.C
                    If e.Control Then
                        ' SuppressKeyPress stops the C from being typed into txt_Focus while the
                        ' selected range is copied.
                        e.SuppressKeyPress = True
                        Call Copy(_Data, RangeSelected)
                    End If

                Case Keys.OemOpenBrackets
                    ' Ctrl+[ outside an edit jumps to the cell that the selected cell's formula
                    ' points at; nothing happens if the row lookup returns Nothing.
                    If My.Computer.Keyboard.CtrlKeyDown And Not _IsEditing Then
                        e.SuppressKeyPress = True
                        Dim r As System.Data.DataRow = DataRow(RangeSelected.RowIndex)
                        If r IsNot Nothing Then
                            Call GotoGridCell(GetMyGridCellFormula(r, RangeSelected.ColumnIndex))
                            r = Nothing
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Errors are reported with this handler's name instead of being thrown out of the key
            ' event.
            Report(ex, "GridTHVL.txt_Focus_KeyDown", "", Nothing)
        End Try
    End Sub

    Public Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property

#End Region

#Region "Draw Grid"

    Private Sub DrawHeaders()
        ' The title is looked up by this control's type name; an empty result keeps the previous
        ' txt_TieuDeBang.
        Dim tieude As String = TieuDeBang(Me.GetType.Name, -1)
        If tieude <> "" Then
            txt_TieuDeBang = tieude
            If rTieuDeBang IsNot Nothing Then
                rTieuDeBang.Value = txt_TieuDeBang
            End If
        End If

        Call InitHeaderRanges()

        ' The top band spans the full width and the row-header strip the full height; both use one
        ' brush, which Using disposes.
        Dim rectTieude As New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight)
        Using headerBrush As New SolidBrush(HeaderBackColor)
            gr.FillRectangle(headerBrush, rectTieude)
            gr.DrawRectangle(HeaderGridPen, rectTieude)
            rectTieude = New Rectangle(0, 0, RowHeaderWidth, PicSize.Height)
            gr.FillRectangle(headerBrush, rectTieude)
            gr.DrawRectangle(HeaderGridPen, rectTieude)
        End Using

        Dim _top As Integer = ColumnHeaderHeight
        gr.DrawLine(HeaderGridPen, 1, ColumnHeaderHeight, RowHeaderWidth - 1, ColumnHeaderHeight)

        ' The project and item names are written into their ranges on every draw, so they follow
        ' changes in MyCT and CurentHM.
        rTenCongTrinh.Value = BeginCTHeader & MyCT.TenCT
        rTenHangMuc.Value = BeginHMHeader & CurentHM.TenHM

        rTieuDeBang.Font = TieuDeBangFont
        rTenCongTrinh.Font = TenCongTrinhFont
        rTenHangMuc.Font = TenHMFont
        If InitHeaderRangesOK Then

            'Tiêu đề bảng
            rTieuDeBang.Draw(gr, False)

            ' Rows 0 to 2 stack from the band's bottom: with ColumnHeaderHeight 20 and a title
            ' height of 30, row 1 starts at 50.
            SheetView.ReDrawRowHeaderCell(gr, 0, _top, RowHeaderWidth, rTieuDeBang.Height)
            SheetView.RowAdd(0, rTieuDeBang.Rectangle)

            'Tên công trình
            rTenCongTrinh.Draw(gr, False)

            _top = _top + rTieuDeBang.Height
            SheetView.ReDrawRowHeaderCell(gr, 1, _top, RowHeaderWidth, rTenCongTrinh.Height)
            SheetView.RowAdd(1, rTenCongTrinh.Rectangle)

            'Tên hạng mục
            rTenHangMuc.Draw(gr, False)

            _top = _top + rTenCongTrinh.Height
            SheetView.ReDrawRowHeaderCell(gr, 2, _top, RowHeaderWidth, rTenHangMuc.Height)
            SheetView.RowAdd(2, rTenHangMuc.Rectangle)


            'Tiêu đề cột

            For i As Integer = 0 To ColIndex_MoreInfo
                rTieuDeCot(i).Font = TieuDeCotFont
                If rTieuDeCot(i).Width > 0 Then
                    gr.FillRectangle(ColumnTitleBGBrush, rTieuDeCot(i).Rectangle)
                    rTieuDeCot(i).Draw(gr, False)
                    gr.DrawRectangle(GridPen, rTieuDeCot(i).Rectangle)
                    LastVisibleColumn = i
                    If rTieuDeCot(i).Right >= PicSize.Width Then
                        If rTieuDeCot(i).Left < PicSize.Width Then
                            LastViewColumn = i
                        End If
                    Else
                        LastViewColumn = i
                    End If
                End If
            Next

            ' Value-group titles are drawn the same way as the column titles, each one only when
            ' its width is above zero.
            If rKhoiLuong.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rKhoiLuong.Rectangle)
                rKhoiLuong.Draw(gr, False)
                gr.DrawRectangle(GridPen, rKhoiLuong.Rectangle)
            End If
            If rDonGiaGoc.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rDonGiaGoc.Rectangle)
                rDonGiaGoc.Draw(gr, False)
                gr.DrawRectangle(GridPen, rDonGiaGoc.Rectangle)
            End If
            If rDonGiaTB.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rDonGiaTB.Rectangle)
                rDonGiaTB.Draw(gr, False)
                gr.DrawRectangle(GridPen, rDonGiaTB.Rectangle)
            End If
            If rCLGiaTB.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rCLGiaTB.Rectangle)
                rCLGiaTB.Draw(gr, False)
                gr.DrawRectangle(GridPen, rCLGiaTB.Rectangle)
            End If
            If rDonGiaTBxHS.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rDonGiaTBxHS.Rectangle)
                rDonGiaTBxHS.Draw(gr, False)
                gr.DrawRectangle(GridPen, rDonGiaTBxHS.Rectangle)
            End If
            If rCLGiaTBxHS.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rCLGiaTBxHS.Rectangle)
                rCLGiaTBxHS.Draw(gr, False)
                gr.DrawRectangle(GridPen, rCLGiaTBxHS.Rectangle)
            End If
            If rCuocVC.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rCuocVC.Rectangle)
                rCuocVC.Draw(gr, False)
                gr.DrawRectangle(GridPen, rCuocVC.Rectangle)
            End If
            If rDonGiaHT.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rDonGiaHT.Rectangle)
                rDonGiaHT.Draw(gr, False)
                gr.DrawRectangle(GridPen, rDonGiaHT.Rectangle)
            End If
            If rCLGiaHT.Width > 0 Then
                gr.FillRectangle(ColumnTitleBGBrush, rCLGiaHT.Rectangle)
                rCLGiaHT.Draw(gr, False)
                gr.DrawRectangle(GridPen, rCLGiaHT.Rectangle)
            End If


            ' Separator under header row 3 in the row-header strip, at rKhoiLuong.Top +
            ' RowHeights(3).
            gr.DrawLine(HeaderGridPen, 1, rKhoiLuong.Top + RowHeights(3), RowHeaderWidth - 1, rKhoiLuong.Top + RowHeights(3))

            ' Row 3's top is summed from RowHeights(0..2) rather than from the title-range heights
            ' used for _top above, so those entries must match the drawn heights.
            _top = ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2)
            SheetView.ReDrawRowHeaderCell(gr, 3, _top, RowHeaderWidth, RowHeights(3))
            SheetView.RowAdd(3, rKhoiLuong.Rectangle)

            ' Header row 4 is bounded by the KLTC column title, and its bottom is where the
            ' separator is drawn.
            gr.DrawLine(HeaderGridPen, 1, rTieuDeCot(ColIndex_KLTC).Bottom, RowHeaderWidth - 1, rTieuDeCot(ColIndex_KLTC).Bottom)

            _top = ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2) + RowHeights(3)
            SheetView.ReDrawRowHeaderCell(gr, 4, _top, RowHeaderWidth, RowHeights(4))
            SheetView.RowAdd(4, rTieuDeCot(ColIndex_KLTC).Rectangle)

            _top += RowHeights(4)

        End If


    End Sub

#End Region

End Class
