' Loads a filtered set of job rows from MyGD.TLData into the grid's own _Data table, draws it
' through the cSheetView helper, and moves a selection Range around it with the keyboard and mouse
' wheel. GetRange converts a pixel point into a cell or a merged header block. MoveSelection and
' the key handler rely on that conversion or change row indices directly. The vertical position is
' held twice, in StartRow and in VScrollBar1, so every scrolling path updates both and then
' redraws or re-highlights. Rows 0 to 4 are header rows (title, project name, item name, two
' column-header rows), and data rows follow them.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports FenveVia
Imports RenreDex.AppMain
Imports System.Math
Partial Public Class GridPTVTQT
    Inherits UserControl
#Region "Khai báo"
    ''' <summary>
    ''' Graphics surface that every SheetView.DrawRangeSelected call paints the selection highlight
    ''' on.
    ''' </summary>
    Private gr As Graphics
    ''' <summary>
    ''' Lowest value StartRow returns to on Ctrl+Home, PageUp and F5, and the floor for scrolling up
    ''' with the Up key.
    ''' </summary>
    Private StartDataRow As Integer
    ''' <summary>
    ''' Entry 4 decides whether the quantity header is merged in GetRange, and the array length
    ''' defines the bottom-row case in MoveSelection.
    ''' </summary>
    Friend RowHeights() As Integer
    ''' <summary>
    ''' The End key scans this array from ColIndex_MoreInfo downward and stops at the first column
    ''' whose width is above 0.
    ''' </summary>
    Public ColWidths() As Integer
    Private SheetView As cSheetView
    ''' <summary>
    ''' Refreshed from MyCT.Round_KLDM at the start of every fill.
    ''' </summary>
    Private Round_KL As Byte
    ''' <summary>
    ''' txt_ColHeaders is sized by ColIndex_MoreInfo, so that index must be the highest of these for
    ''' every header assignment to fit.
    ''' </summary>
    Friend ColIndex_State, ColIndex_STT, ColIndex_MSCV, ColIndex_TenCV, ColIndex_DVTinh As Integer _
    , ColIndex_KLTC, ColIndex_KLDM, ColIndex_HeSo, ColIndex_KLVT, ColIndex_GiaGoc, ColIndex_TTGiaGoc, ColIndex_GiaTB, ColIndex_TTGiaTB, ColIndex_GiaTBxHS _
    , ColIndex_GiaHT, ColIndex_TTGiaHT, ColIndex_GiaHTxHS, ColIndex_TTGiaHTxHS, ColIndex_RowIndex, ColIndex_Height _
    , ColIndex_ParentRow, ColIndex_GroupInfo, ColIndex_MoreInfo As Integer
    Friend txt_ColHeaders() As String
    ''' <summary>
    ''' Prebuilt ranges for rows 0, 1 and 2. GetRange and MoveSelection return these same objects,
    ''' so changing fields on the returned selection changes them too.
    ''' </summary>
    Friend rTieuDeBang, rTenCongTrinh, rTenHangMuc As Range
    Friend rTieuDeCot() As Range
    ''' <summary>
    ''' First row shown below the headers. It moves together with VScrollBar1.Value by one on arrow
    ''' scrolling.
    ''' </summary>
    Public StartRow As Integer
    Public StartColumn As Integer
    Public RangeSelected As Range
    Private _ViewDataRowCount As Integer
    Private _IsEditing As Boolean
    ''' <summary>
    ''' Set True only for the moment MoveSelection changes VScrollBar1.Value itself.
    ''' </summary>
    Private Lock_VScrollBar1_ValueChanged As Boolean
#End Region
#Region "Vẽ bảng"
    ''' <summary>
    ''' FillData's result is ignored, so Draw runs even when the fill returned False and left the
    ''' grid cleared.
    ''' </summary>
    Public Sub FillAndDraw()
        FillData()
        Draw()
    End Sub
    Public Function FillData() As Boolean
        Return _FillData()
    End Function
    ''' <summary>
    ''' Clears the grid, copies every qualifying TLData row into it through FillTLRow in RowIndex
    ''' order, then fits the scrollbar to the new row count. It returns False when the data is
    ''' locked, when nothing qualifies, or when an exception is reported.
    ''' </summary>
    Private Function _FillData() As Boolean
        Dim mFrm As New frmProgressOne
        Try
            ClearData()
            ' ClearData has already run, so a locked document leaves an empty grid; the Finally
            ' block still accepts changes and disposes the progress form.
            If MyGD.isLock Then Return False
            Round_KL = MyCT.Round_KLDM

            Dim numHM As Integer
            Dim Rows() As DataRow = MyGD.TLData.Data.Select("MSCV='#'", "RowIndex")
            If Not Rows Is Nothing Then numHM = Rows.Length
            ' Bắt đầu đổ giá trị vào bảng
            ' Nhóm 1: hiển thị công trình, hạng mục
            Rows = MyGD.TLData.Data.Select("(MSCV<>'') AND (MSCV<>'Ñ')AND(MSCV<>'@')AND(State<>'TH')", "RowIndex")
            ' Rows with MSCV of '', 'Ñ' or '@', or with State 'TH', are excluded by the filter
            ' above. An empty result returns False here.
            If Rows Is Nothing Then Return False
            If Rows.Length = 0 Then Return False
            mFrm.Maximum = Rows.Length - 1
            mFrm.Title = "Đang chạy PTVT..."
            ' Fills of 50 rows or more show the progress window. Smaller fills still set its Value
            ' but never display it.
            If Rows.Length >= 50 Then mFrm.Show()
            ' Nhóm 2: hiển thị danh sách công tác
            Dim STT As Integer = 1
            Dim RowData As DataRow
            Dim mMSCV As String
            Dim nCV As Integer = 0
            ' STT is passed along with each row. The loop ends early once the job-row cap is
            ' reached.
            For Row As Integer = 0 To Rows.Length - 1
                FillTLRow(Rows(Row), STT)
                mFrm.Value = Row
                RowData = Rows(Row)
                mMSCV = CStr(RowData("MSCV"))
                ' Only MSCV values of 2 or more characters count toward the cap; shorter codes are
                ' filled but not counted.
                If Not (mMSCV = "" OrElse mMSCV.Length < 2) Then
                    nCV += 1
                    ' The check follows FillTLRow, so the row reaching the cap is still filled;
                    ' with SoCVMax 3 the loop stops right after the third counted row.
                    If nCV >= mThongTinPB.SoCVMax Then Exit For
                End If
            Next
            ' Value is pulled inside the new range before Maximum shrinks. For example, Value 40
            ' with 25 rows becomes 24 and then Maximum becomes 24.
            If VScrollBar1.Value > _Data.Rows.Count - 1 Then VScrollBar1.Value = _Data.Rows.Count - 1
            VScrollBar1.Maximum = _Data.Rows.Count - 1
            Rows = Nothing

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.FillData", "", Nothing)
            Return False
        Finally
            ' Runs on every exit path, including the early returns, so _Data never keeps pending
            ' changes from a fill.
            _Data.AcceptChanges()
            mFrm.Close()
            mFrm.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Builds the header text array indexed by the ColIndex_ fields. Hidden bookkeeping columns get
    ''' their internal names rather than display text.
    ''' </summary>
    Private Sub TaoMangTieuDeCot()
        ReDim txt_ColHeaders(ColIndex_MoreInfo)
        txt_ColHeaders(ColIndex_STT) = "STT"
        txt_ColHeaders(ColIndex_MSCV) = "Mã hiệu"
        txt_ColHeaders(ColIndex_TenCV) = "Tên công tác / vật tư"
        txt_ColHeaders(ColIndex_DVTinh) = "Đơn vị"

        txt_ColHeaders(ColIndex_State) = ""
        txt_ColHeaders(ColIndex_STT) = "STT"
        txt_ColHeaders(ColIndex_MSCV) = "Mã hiệu"
        txt_ColHeaders(ColIndex_TenCV) = "Tên công tác / vật tư"
        txt_ColHeaders(ColIndex_DVTinh) = "Đơn vị"

        txt_ColHeaders(ColIndex_KLTC) = "Thi công"
        txt_ColHeaders(ColIndex_KLDM) = "Định mức"
        txt_ColHeaders(ColIndex_HeSo) = "Hệ số"
        txt_ColHeaders(ColIndex_KLVT) = "Vật tư"

        txt_ColHeaders(ColIndex_GiaGoc) = "Giá gốc"
        txt_ColHeaders(ColIndex_TTGiaGoc) = "Thành tiền"
        txt_ColHeaders(ColIndex_GiaTB) = "Giá TB"
        txt_ColHeaders(ColIndex_TTGiaTB) = "Thành tiền"
        txt_ColHeaders(ColIndex_GiaTBxHS) = "Giá TB x HS"
        txt_ColHeaders(ColIndex_TTGiaTB) = "Thành tiền"
        txt_ColHeaders(ColIndex_GiaHT) = "Giá HT"
        txt_ColHeaders(ColIndex_TTGiaHT) = "Thành tiền"
        txt_ColHeaders(ColIndex_GiaHTxHS) = "Giá HT x HS"
        txt_ColHeaders(ColIndex_TTGiaHTxHS) = "Thành tiền"

        ' Các cột ẩn, note
        txt_ColHeaders(ColIndex_RowIndex) = "RowIndex"
        txt_ColHeaders(ColIndex_Height) = "Height"
        txt_ColHeaders(ColIndex_ParentRow) = "ParentRow"
        txt_ColHeaders(ColIndex_GroupInfo) = "GroupInfo"
        txt_ColHeaders(ColIndex_MoreInfo) = "MoreInfo"
    End Sub
#End Region
#Region "Scroll"
    ''' <summary>
    ''' A standard wheel notch has Delta 120, which moves 3 rows (120 \ 40); wheeling up lowers the
    ''' value. From Value 10 with Maximum 11, one notch down gives 13, which is clamped to 11.
    ''' </summary>
    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        Dim Value As Integer = VScrollBar1.Value
        Value -= e.Delta \ 40
        If Value > VScrollBar1.Maximum Then
            Value = VScrollBar1.Maximum
        ElseIf Value < 0 Then
            Value = 0
        End If
        VScrollBar1.Value = Value
    End Sub
#End Region
#Region "Xử lý kiện bàn phím"
#Region "Các sự kiện, thuộc tính nhiều sử dụng"
    Friend Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    Friend Event RangeSelectionChanged As RangeSelectionChangedEventHandler
#End Region
    ''' <summary>
    ''' Hit-tests a pixel point into a Range. Rows 0 to 2 map to their prebuilt ranges, and header
    ''' rows 3 and 4 widen into merged blocks. Any other point gives a 1x1 range with its rectangle
    ''' already computed.
    ''' </summary>
    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        ' Chỉ lấy group
        Dim R As New Range(-1, -1, 1, 1)
        ' CInt(True) is -1 and CInt(False) is 0, which is the form SheetView receives for the
        ' Moving flag.
        R.RowIndex = SheetView.GetRowIndexFromY(p.Y, CInt(Moving))
        R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, CInt(Moving))
        R.Rectangle = GetRectangle(R)
        With R
            Select Case .RowIndex
                Case 0
                    Return rTieuDeBang
                Case 1
                    Return rTenCongTrinh
                Case 2
                    Return rTenHangMuc
                Case 3, 4
                    ' The descriptive columns from ColIndex_State to ColIndex_DVTinh span both
                    ' header rows, so a hit on either row selects rows 3 and 4 together.
                    Select Case .ColumnIndex
                        Case ColIndex_State, ColIndex_STT, ColIndex_MSCV, ColIndex_TenCV, ColIndex_DVTinh
                            .RowIndex = 3
                            .RowCount = 2
                        Case ColIndex_KLTC, ColIndex_HeSo, ColIndex_KLDM, ColIndex_KLVT
                            ' On the upper header row, and only while row 4 is visible, the four
                            ' quantity columns share one heading and become a block of 4 columns
                            ' starting at ColIndex_KLTC.
                            If .RowIndex = 3 AndAlso RowHeights(4) > 0 Then
                                .ColumnIndex = ColIndex_KLTC
                                .ColumnCount = 4
                            End If
                    End Select
                    ' Recomputed because the row or column span may have been widened above.
                    .Rectangle = GetRectangle(R)
            End Select
            Return R
        End With
    End Function
    ''' <summary>
    ''' Returns the bounding range of two ranges. If one is not valid, the other is returned
    ''' unchanged. For example, 1x1 ranges at (5,2) and (8,4) give rows 5 to 8 and columns 2 to 4,
    ''' that is Range(5, 2, 4, 3).
    ''' </summary>
    Private Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1
        With R1
            Dim R3Row1 As Integer = Min(.RowIndex, R2.RowIndex)
            Dim R3Row2 As Integer = Max(.BottomRowIndex, R2.BottomRowIndex)
            Dim R3Col1 As Integer = Min(.ColumnIndex, R2.ColumnIndex)
            Dim R3Col2 As Integer = Max(.RightColumnIndex, R2.RightColumnIndex)
            Dim R3 As New Range(R3Row1, R3Col1, R3Row2 - R3Row1 + 1, R3Col2 - R3Col1 + 1)
            R3.Rectangle = GetRectangle(R3)
            Return R3
        End With
    End Function
    ''' <summary>
    ''' Pixel rectangle from the left edge of the first column to the right edge of the last, and
    ''' from the top of the first row to the bottom of the last. A missing or invalid range yields
    ''' an all-zero Rectangle.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As Range) As Rectangle
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing
        With Range
            Dim mLeft As Integer = SheetView.ColLeft(.ColumnIndex, -1)
            Dim mRight As Integer = SheetView.ColRight(.ColumnIndex + .ColumnCount - 1, -1)
            Dim mTop As Integer = SheetView.RowTop(.RowIndex, -1)
            Dim mBottom As Integer = SheetView.RowBottom(.RowIndex + .RowCount - 1, -1)

            Return New Rectangle(mLeft, mTop, mRight - mLeft, mBottom - mTop)
        End With
    End Function
    ''' <summary>
    ''' Negative indices are ignored. The rectangle here comes from SheetView.GetRectangle rather
    ''' than this class's GetRectangle, and ReDraw False lets callers batch several moves before one
    ''' Draw.
    ''' </summary>
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            RangeSelected = New Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then
                Draw()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.GotoCell", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the selection one step in Direction, mostly by hit-testing 2 pixels beyond an edge of
    ''' the current rectangle so that merged blocks are entered or left as a whole. It returns False
    ''' when the move is blocked or the target column has zero width.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As DirectionEnum = DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            Dim mRange As Range
            If RaiseEventBeforeRangeSelectionChanged Then
                RaiseEvent BeforeRangeSelectionChanged()
            End If
            If RangeSelected Is Nothing Then
                ' With no current cell, the selection lands on the first data row by hit-testing
                ' just below header row 4 inside the MSCV column.
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSCV, -1) + 2, SheetView.RowBottom(4, -1) + 2))
            ElseIf RangeSelected.RowIndex < 0 Then
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSCV, -1) + 2, SheetView.RowBottom(4, -1) + 2))
            ElseIf RangeSelected.RowIndex = RowHeights.Length - 1 + StartRow - 5 Then
                Select Case Direction
                    Case DirectionEnum.Up
                        ' Đi lên lưới
                        With RangeSelected
                            .RowIndex = -1
                        End With
                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                        ' Đi sang trái
                    Case DirectionEnum.Left
                        With RangeSelected
                            If .ColumnIndex = 0 Then Return False
                        End With
                        RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                        ' Đi sang phải
                    Case DirectionEnum.Right
                        With RangeSelected
                            ' Column 23 is treated as the right limit here. Past that, a target
                            ' with zero width also blocks the move.
                            If .ColumnIndex = 23 Then Return False
                        End With
                        mRange = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        If mRange.Width <= 0 Then Return False
                        RangeSelected = mRange
                    Case DirectionEnum.Down
                        ' Đi xuống dưới
                        If RangeSelected.RowIndex - 1 < MyGD.TLData.RowCount + 4 Then
MoveDown:
                            ' Scrolls one row before selecting: StartRow and the scrollbar both
                            ' advance, the grid is redrawn, and the rectangle is recomputed so the
                            ' hit-test below uses the shifted row positions.
                            StartRow += 1
                            Lock_VScrollBar1_ValueChanged = True
                            If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
                            Lock_VScrollBar1_ValueChanged = False
                            Draw()
                            ' The False call comes before the selection changes, matching the
                            ' pattern in the key handler, which uses False before a move and True
                            ' after it.
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected.Rectangle = GetRectangle(RangeSelected)
                            mRange = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                            If mRange.Width <= 0 Then Return False
                            RangeSelected = mRange
                        End If
                End Select
            Else
                Select Case Direction
                    ' Đi sang trái
                    Case DirectionEnum.Left
                        With RangeSelected
                            Select Case .ColumnIndex
                                Case 0
                                    Return False
                                Case Else
                                    RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                            End Select
                        End With
                        ' Đi sang phải
                    Case DirectionEnum.Right
                        mRange = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        If mRange.Width <= 0 Then Return False
                        RangeSelected = mRange
                        ' Đi lên trên
                    Case DirectionEnum.Up
                        With RangeSelected
                            Select Case .RowIndex
                                Case 0 : Return False
                                Case 1
                                    RangeSelected = rTieuDeBang
                                Case 2
                                    RangeSelected = rTenCongTrinh
                                Case 3
                                    RangeSelected = rTenHangMuc
                                Case Else
                                    If .RowIndex > 0 Then
                                        ' Leaving the top visible data row while StartRow is above
                                        ' 5 scrolls up one row first, mirroring the MoveDown
                                        ' steps.
                                        If .RowIndex = StartRow And StartRow > 5 Then
                                            StartRow -= 1
                                            Lock_VScrollBar1_ValueChanged = True
                                            If VScrollBar1.Value > 0 Then VScrollBar1.Value -= 1
                                            Lock_VScrollBar1_ValueChanged = False
                                            Draw()
                                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                            RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                            mRange = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                            If mRange.Width <= 0 Then Return False
                                            RangeSelected = mRange
                                        Else
                                            RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                        End If
                                    Else
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                    End If
                            End Select
                        End With
                        ' Đi xuống dưới
                    Case DirectionEnum.Down
                        With RangeSelected
                            Select Case .RowIndex
                                Case 0
                                    RangeSelected = rTenCongTrinh
                                Case 1
                                    RangeSelected = rTenHangMuc
                                Case 2
                                    RangeSelected = rTieuDeCot(2)
                                Case 3, 4
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                                ' The bottom row reuses the MoveDown steps. Its row-count limit
                                ' here is +5 rather than +4.
                                Case RowHeights.Length - 1
                                    If .RowIndex - 1 < MyGD.TLData.RowCount + 5 Then GoTo MoveDown
                                Case Else
                                    ' For a range described as "Group", the hit-test point is
                                    ' shifted right by Me(1) in addition to the usual 2 pixels.
                                    If RangeSelected.Description = "Group" Then
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + Me(1) + 2, RangeSelected.Bottom + 2))
                                    Else
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                                    End If
                            End Select
                        End With
                End Select
            End If
            ' The change is published only for data rows (index above 4) while TLData has rows.
            ' For a single cell the text is "1R x 1C", and the TLData row is looked up by the grid
            ' row index itself.
            If MyGD.TLData.RowCount > 0 AndAlso RangeSelected.RowIndex > 4 Then
                TL_RangeSelected = RangeSelected
                RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", MyGD.TLData(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Arrow and page keys end any edit and un-highlight the old cell. They then either scroll
    ''' through VScrollBar1 or repaint the highlight in place. Left and Right do nothing here.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown

        Try
            Select Case e.KeyCode
                Case Keys.Down, Keys.Enter
                    If _IsEditing Then EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    If RangeSelected.RowIndex < LastRowIndex Then RangeSelected.RowIndex += 1
                    ' With StartRow 5 and ViewDataRowCount 20, reaching row 24 scrolls by one
                    ' instead of repainting the highlight here; at the scrollbar's maximum the
                    ' highlight is repainted instead.
                    If RangeSelected.RowIndex >= StartRow + ViewDataRowCount - 1 AndAlso VScrollBar1.Value < VScrollBar1.Maximum Then
                        VScrollBar1.Value += 1
                    Else
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                    End If

                Case Keys.Up
                    If _IsEditing Then EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    If RangeSelected.RowIndex > 0 Then RangeSelected.RowIndex -= 1
                    ' The row may move above StartDataRow into the header rows. It scrolls only
                    ' while StartRow is still above StartDataRow.
                    If RangeSelected.RowIndex < StartRow And StartRow > StartDataRow Then
                        VScrollBar1.Value -= 1
                    Else
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                    End If
                Case Keys.PageDown
                    If _IsEditing Then EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    ' Jumps a full page but never past LastRowIndex. For example, row 10 with 20
                    ' visible rows and last row 25 goes to 25, and the scrollbar is clamped to its
                    ' maximum the same way.
                    RangeSelected.RowIndex = Min(RangeSelected.RowIndex + ViewDataRowCount, LastRowIndex)
                    VScrollBar1.Value = Min(VScrollBar1.Value + ViewDataRowCount, VScrollBar1.Maximum)
                    Draw()
                Case Keys.PageUp
                    If _IsEditing Then EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    ' Mirror of PageDown, floored at StartDataRow for the row and at 0 for the
                    ' scrollbar.
                    RangeSelected.RowIndex = Max(RangeSelected.RowIndex - ViewDataRowCount, StartDataRow)
                    VScrollBar1.Value = Max(VScrollBar1.Value - ViewDataRowCount, 0)
                    Draw()
                Case Keys.Left

                Case Keys.Right
                Case Keys.Home
                    If _IsEditing = False Then
                        ' Ctrl+Home also resets StartRow and needs a full Draw. Plain Home only
                        ' moves the column, so two highlight repaints are enough.
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            RangeSelected.RowIndex = StartDataRow
                            RangeSelected.ColumnIndex = ColIndex_State
                            StartRow = StartDataRow
                            Draw()
                        Else
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected.ColumnIndex = ColIndex_State
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                        End If
                    End If
                Case Keys.End
                    If _IsEditing = False Then
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            RangeSelected.RowIndex = LastRowIndex
                            Dim ColIndex As Integer
                            ' Finds the rightmost column with nonzero width. If every width is 0,
                            ' the loop finishes with ColIndex at -1.
                            For ColIndex = ColIndex_MoreInfo To 0 Step -1
                                If ColWidths(ColIndex) > 0 Then Exit For
                            Next
                            RangeSelected.ColumnIndex = ColIndex
                            ' Keeps three rows above the last one in view. For example,
                            ' LastRowIndex 40 gives StartRow 37, but never less than StartDataRow.
                            StartRow = Max(LastRowIndex - 3, StartDataRow)
                            Draw()
                        Else
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            Dim ColIndex As Integer
                            For ColIndex = ColIndex_MoreInfo To 0 Step -1
                                If ColWidths(ColIndex) > 0 Then Exit For
                            Next
                            RangeSelected.ColumnIndex = ColIndex
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                        End If
                    End If
                ' Resets the view origin and reloads the data from TLData before redrawing; it is
                ' skipped while a cell is being edited.
                Case Keys.F5
                    If _IsEditing = False Then
                        StartRow = StartDataRow
                        StartColumn = ColIndex_STT
                        FillData()
                        Draw()
                    End If
            End Select
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.txt_Focus_KeyDown", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Visible data row count, used as the page size for PageUp and PageDown and as the scroll
    ''' trigger for Down and Enter. It is kept only in the backing field.
    ''' </summary>
    Public Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property
#End Region
End Class
