' Builds and drives a summary grid that a WinForms user control draws onto a picture box through a
' SheetView helper, and handles selection, arrow-style movement and scrolling. FillData makes sure
' the CTVT source table exists, passes display settings to mTHM.FillData in a Hashtable to build
' _Data, then copies two totals back into stored properties. The GetRange overloads turn a pixel
' point into a cell range, merging header cells in rows 3 and 4. MoveSelection uses them to step
' the selection, moving StartRow and the vertical scroll bar when the selection reaches the
' visible edge. The scroll handlers map bar values to StartRow and StartColumn through maps
' rebuilt in RefreshScrollMap, and the Lock_ flags mute those handlers while code sets the bars
' itself.
Imports MiraLio
Imports MiraLio.EtaData
Imports MiraLio.WelroVan
Imports BrameNix
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Xml.Serialization



Partial Public Class GridTHMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised at the start of MoveSelection, before the selection changes, unless the caller passes
    ''' False.
    ''' </summary>
    Friend Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler

    ''' <summary>
    ''' Returns False when the grid is locked, when CTVT still has no rows after rebuilding, or on
    ''' an exception; otherwise returns what mTHM.FillData returns.
    ''' </summary>
    Friend Function FillData(Optional ByVal CoUpdate2TLData As Boolean = True) As Boolean
        Try
            With MyGD
                ' Each missing state (no CTVT, no Data table, zero rows) leads to the same
                ' rebuild, and the ElseIf chain keeps .Data from being read on a Nothing CTVT.
                If .CTVT Is Nothing Then
                    TaoCTVT()
                ElseIf .CTVT.Data Is Nothing Then
                    TaoCTVT()
                ElseIf .CTVT.Data.Rows.Count = 0 Then
                    TaoCTVT()
                End If
            End With

            ' The parent falls back to a control reached through the form's getInstance, and the
            ' next line assumes that object is a uMayQT.
            If _MyParent Is Nothing Then _MyParent = FrmQuyetToan.getInstance.UMainContentsQT1.UGDEditor1.UMay1
            Dim mMay As uMayQT = _MyParent
            ' GridGiaM1 is refilled only while the flag is set, and the flag is cleared afterwards
            ' so later calls skip the refill.
            If mMay.CanTaoLai_GridGiaM Then mMay.GridGiaM1.FillData() : mMay.CanTaoLai_GridGiaM = False
            ' With the default True, GridGiaM1 data is pushed with an argument of -1 and CTVT is
            ' rebuilt again, so the checks below see the refreshed table.
            If CoUpdate2TLData Then mMay.GridGiaM1.Update2TLData(-1) : TaoCTVT()

            With MyGD
                ' The checks run again after the rebuilds; an early False leaves _Data as it was,
                ' but the Finally block still publishes it.
                If .isLock Then Return False
                If .CTVT Is Nothing Then Return False
                If .CTVT.Data Is Nothing Then Return False
                If .CTVT.Data.Rows.Count = 0 Then Return False

                txt_BuGia = "Bù giá ca máy"
                ' The specific label is used only when exactly one option is on; for example, with
                ' both NguyenGia and NC on the count is 2 and the generic label set above stays.
                Dim DemCachTinh As Integer = 0
                If .May_CoBuNguyenGia Then DemCachTinh += 1
                If .May_CoBuGiaNC Then DemCachTinh += 1
                If .May_CoBuGiaNL Then DemCachTinh += 1
                If DemCachTinh = 1 Then
                    If .May_CoBuNguyenGia Then
                        txt_BuGia = "Bù nguyên giá"
                    ElseIf .May_CoBuGiaNC Then
                        txt_BuGia = "Bù thợ lái"
                    ElseIf .May_CoBuGiaNL Then
                        txt_BuGia = "Bù giá nhiên liệu"
                    End If
                End If
                Call InitHeaderRanges()
                ' The same Hashtable carries settings into mTHM.FillData and is read afterwards
                ' for output keys; Hashtable.Add throws on a duplicate key, so each key may be
                ' added only once.
                Dim _h As New Hashtable
                _h.Add("May_CachTinhGiaMay", .May_CachTinhGiaMay)
                _h.Add("StartDataRow", StartDataRow)
                _h.Add("May_BuGias", .May_BuGias)
                _h.Add("THM_CLGiaMayKhac", .THM_CLGiaMayKhac)
                _h.Add("ChiHienVTCoCL", ChiHienVTCoCL)
                _h.Add("QuanDoiMode", AppMain.QuanDoiMode)
                _h.Add("QuanDoiMode_TenNhomMayThuong", AppMain.QuanDoiMode_TenNhomMayThuong)
                _h.Add("QuanDoiMode_TenNhomMayQuanDoi", AppMain.QuanDoiMode_TenNhomMayQuanDoi)

                ' mTHM.FillData fills _Data from TLData, CTVT and the property store, and may add
                ' extra keys to _h.
                Dim mReturn As Boolean = mTHM.FillData(_Data, _h, .TLData.Data, .CTVT.Data, .getProperties)
                'Đổ biến vào MyHM
                If _h.ContainsKey("QDMode_TongMayQuanDoi") Then .getProperties.Item("QDMode_TongMayQuanDoi", "", True) = CStr(_h.Item("QDMode_TongMayQuanDoi"))
                ' This line and the one above copy each total into the property store as a string,
                ' only when mTHM.FillData added its key to _h.
                If _h.ContainsKey("QDMode_TongMayThuong") Then .getProperties.Item("QDMode_TongMayThuong", "", True) = CStr(_h.Item("QDMode_TongMayThuong"))
                Call ColWidths_FromMyHM()
                Return mReturn
            End With
        Catch ex As Exception
            ' After reporting, the function falls through and returns the default False.
            mEEr.Report(ex, "GridTHM.FillData", "", Nothing)
        Finally
            ' Runs on every exit path, including the early Return False and exceptions, so the
            ' shared link always holds the current _Data.
            Zendaria.SheetLinks.mLinks.DataTHM = _Data
        End Try
    End Function

    ''' <summary>
    ''' Returns the RowIndex of the first row whose MSVT equals 'ZM999', or -1 when there is no data
    ''' or no such row.
    ''' </summary>
    Friend ReadOnly Property MayKhacRowIndex() As Integer
        Get
            If _Data Is Nothing Then Return -1
            Dim mRows As DataRow() = _Data.Select("MSVT='ZM999'")
            If mRows Is Nothing Then Return -1
            If mRows.Length = 0 Then Return -1
            Return CInt(mRows(0)("RowIndex"))
        End Get
    End Property

    ''' <summary>
    ''' Gives the last row of the block that starts at RowIndex: the first later row with LoaiHP
    ''' 'M', minus one. For example, with RowIndex 10 and 'M' rows at 15 and 22, the result is 14.
    ''' With no later 'M' row the result is LastRowIndex - 1, and rows above StartDataRow give -1.
    ''' </summary>
    Friend Function EndMayRowIndex(ByVal RowIndex As Integer) As Integer
        If RowIndex < StartDataRow Then Return -1
        ' Sorting by RowIndex makes mRows(0) the nearest following 'M' row.
        Dim mRows As DataRow() = _Data.Select("(LoaiHP='M')AND(RowIndex>" & RowIndex & ")", "RowIndex")
        If mRows Is Nothing Then Return LastRowIndex - 1
        If mRows.Length = 0 Then Return LastRowIndex - 1
        Return CInt(mRows(0)("RowIndex") - 1)
    End Function

    ''' <summary>
    ''' The array is sized ColIndex_TLRowIndex + 1, so every index written here must be no greater
    ''' than ColIndex_TLRowIndex.
    ''' </summary>
    Private Sub TaoMangTieuDeCot()
        txt_ColHeaders = New String(ColIndex_TLRowIndex) {}
        txt_ColHeaders(ColIndex_State) = ""
        txt_ColHeaders(ColIndex_STT) = "STT"
        txt_ColHeaders(ColIndex_MSVT) = "Mã hiệu"
        txt_ColHeaders(ColIndex_MSDM) = "MSDM của vật tư"
        txt_ColHeaders(ColIndex_TenVT) = "Tên vật tư / công tác"
        txt_ColHeaders(ColIndex_DVTinh) = "Đơn vị"
        txt_ColHeaders(ColIndex_KLTC) = "Thi công"
        txt_ColHeaders(ColIndex_KLDM) = "Định mức"
        txt_ColHeaders(ColIndex_KLHS) = "Hệ số"
        txt_ColHeaders(ColIndex_KLVT) = "Vật tư"
        txt_ColHeaders(ColIndex_GiaGoc) = "Giá gốc"
        txt_ColHeaders(ColIndex_TTGiaGoc) = "Thành tiền"
        txt_ColHeaders(ColIndex_GiaTB) = "Giá TB"
        txt_ColHeaders(ColIndex_TTGiaTB) = "Thành tiền"
        txt_ColHeaders(ColIndex_CLGiaTB) = "Chênh lệch"
        txt_ColHeaders(ColIndex_TTCLGiaTB) = "Thành tiền"
        txt_ColHeaders(ColIndex_HSGiaTB) = "Hệ số"
        txt_ColHeaders(ColIndex_GiaTBxHS) = "Giá TB x HS"
        txt_ColHeaders(ColIndex_TTGiaTBxHS) = "Thành tiền"
        txt_ColHeaders(ColIndex_CLGiaTBxHS) = "Chênh lệch"
        txt_ColHeaders(ColIndex_TTCLGiaTBxHS) = "Thành tiền"
        txt_ColHeaders(ColIndex_BuGia) = "Bù giá"
        txt_ColHeaders(ColIndex_TTBuGia) = "Thành tiền"
        txt_ColHeaders(ColIndex_GiaHT) = "Giá HT"
        txt_ColHeaders(ColIndex_TTGiaHT) = "Thành tiền"
        txt_ColHeaders(ColIndex_CLGiaHT) = "Chênh lệch"
        txt_ColHeaders(ColIndex_TTCLGiaHT) = "Thành tiền"
        txt_ColHeaders(ColIndex_LoaiHP) = "LoaiHP"
        txt_ColHeaders(ColIndex_LVL) = "LVL"
        txt_ColHeaders(ColIndex_RowIndex) = "RowIndex"
        txt_ColHeaders(ColIndex_Height) = "Height"
        txt_ColHeaders(ColIndex_LastTime) = "LastTime"
        txt_ColHeaders(ColIndex_MoreInfo) = "MoreInfo"
        txt_ColHeaders(ColIndex_TLRowIndex) = "TLRowIndex"
        ' These three lines must come after the defaults, because ColHeadersText falls back to the
        ' array values written just above when no stored header exists.
        txt_ColHeaders(ColIndex_GiaGoc) = ColHeadersText(ColIndex_GiaGoc)
        txt_ColHeaders(ColIndex_GiaTB) = ColHeadersText(ColIndex_GiaTB)
        txt_ColHeaders(ColIndex_GiaHT) = ColHeadersText(ColIndex_GiaHT)
    End Sub

    ''' <summary>
    ''' Get returns a header stored under "THM.ColHeadersText_" plus the column index, falling back
    ''' to the array value when nothing is stored or the stored text is empty. Set writes only to
    ''' the store, so the array shows the change after TaoMangTieuDeCot runs again.
    ''' </summary>
    Private Property ColHeadersText(ByVal colIndex As Integer) As String
        Get
            Dim mText As String = txt_ColHeaders(colIndex)
            With MyGD
                If .getProperties.ContainsKey("THM.ColHeadersText_" & colIndex) Then mText = .getProperties.Item("THM.ColHeadersText_" & colIndex, "", True)
            End With
            If mText = "" Then mText = txt_ColHeaders(colIndex)
            Return mText
        End Get
        Set(ByVal value As String)
            MyGD.getProperties.Item("THM.ColHeadersText_" & colIndex, "", True) = value
        End Set
    End Property

    Private Overloads Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        ' Starts as an invalid 1x1 range at -1,-1. CInt(Moving) passes -1 for True and 0 for False
        ' to SheetView.
        Dim mRange As New Range(-1, -1, 1, 1)
        mRange.RowIndex = SheetView.GetRowIndexFromY(p.Y, CInt(Moving))
        mRange.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, CInt(Moving))
        Dim Dem As Integer
        ' Rows 0 to 2 are replaced by the prebuilt title ranges. Rows 3 and 4 form the two-row
        ' column header, where cells are merged. Data rows stay 1x1.
        Select Case mRange.RowIndex
            Case 0
                mRange = rTieuDeBang
            Case 1
                mRange = rTenCongTrinh
            Case 2
                mRange = rTenHangMuc
            Case 3, 4
                Select Case mRange.ColumnIndex
                    ' Identifier columns have one header cell spanning both header rows, whichever
                    ' of the two rows was hit.
                    Case ColIndex_State, ColIndex_STT, ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh
                        mRange.RowIndex = 3
                        mRange.RowCount = 2
                    ' A hit in row 3 covers the four-column quantity band that starts at KLTC. The
                    ' band also spans both rows when only one of the four columns has width; for
                    ' example, with only KLDM visible, Dem is 1 and RowCount becomes 2.
                    Case ColIndex_KLTC, ColIndex_KLDM, ColIndex_KLHS, ColIndex_KLVT
                        If mRange.RowIndex = 3 Then
                            mRange.ColumnIndex = ColIndex_KLTC
                            mRange.ColumnCount = 4
                        End If
                        Dem = 0
                        If ColWidths(ColIndex_KLTC) > 0 Then Dem += 1
                        If ColWidths(ColIndex_KLDM) > 0 Then Dem += 1
                        If ColWidths(ColIndex_KLHS) > 0 Then Dem += 1
                        If ColWidths(ColIndex_KLVT) > 0 Then Dem += 1
                        If Dem = 1 Then
                            mRange.RowIndex = 3
                            mRange.RowCount = 2
                        Else
                            mRange.RowCount = 1
                        End If
                    ' Each price column pairs with the column to its right. If only one of the
                    ' pair has width, the cell spans both header rows; if both do and row 3 was
                    ' hit, the range covers the pair. With Dem 0 the range stays one cell with
                    ' RowCount 1.
                    Case ColIndex_GiaGoc, ColIndex_GiaTB, ColIndex_BuGia, ColIndex_GiaHT, ColIndex_CLGiaHT
                        Dem = 0
                        If ColWidths(mRange.ColumnIndex) > 0 Then Dem += 1
                        If ColWidths(mRange.ColumnIndex + 1) > 0 Then Dem += 1
                        If Dem = 1 Then
                            mRange.RowIndex = 3
                            mRange.RowCount = 2
                        ElseIf Dem = 2 AndAlso mRange.RowIndex = 3 Then
                            mRange.ColumnIndex = mRange.ColumnIndex
                            mRange.ColumnCount = 2
                            mRange.RowCount = 1
                        End If
                    ' Mirror of the case above for the right-hand member of a pair. For example, a
                    ' row-3 hit on GiaTB + 1 with both columns visible gives ColumnIndex GiaTB and
                    ' ColumnCount 2.
                    Case ColIndex_GiaGoc + 1, ColIndex_GiaTB + 1, ColIndex_BuGia + 1, ColIndex_GiaHT + 1, ColIndex_CLGiaHT + 1
                        Dem = 0
                        If ColWidths(mRange.ColumnIndex - 1) > 0 Then Dem += 1
                        If ColWidths(mRange.ColumnIndex) > 0 Then Dem += 1
                        If Dem = 1 Then
                            mRange.RowIndex = 3
                            mRange.RowCount = 2
                        ElseIf Dem = 2 AndAlso mRange.RowIndex = 3 Then
                            mRange.ColumnIndex = mRange.ColumnIndex - 1
                            mRange.ColumnCount = 2
                            mRange.RowCount = 1
                        End If
                    Case Else
                        mRange.RowCount = 1
                End Select
        End Select
        ' The rectangle is computed from the final range, so its pixel bounds cover all merged
        ' cells.
        mRange.Rectangle = GetRectangle(mRange)
        Return mRange
    End Function

    ''' <summary>
    ''' Returns the smallest range covering both inputs; if one is invalid the other is returned
    ''' unchanged, even when it is invalid too.
    ''' </summary>
    Private Overloads Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        If R1.RangeOK = False Then Return R2
        If R2.RangeOK = False Then Return R1
        Dim mTop As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim mBottom As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim mLeft As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim mRight As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
        Dim mRange As New Range(mTop, mLeft, mBottom - mTop + 1, mRight - mLeft + 1)
        mRange.Rectangle = GetRectangle(mRange)
        Return mRange
    End Function

    ''' <summary>
    ''' Rectangle is a structure, so returning Nothing yields an empty rectangle rather than a null
    ''' reference.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As Range) As Rectangle
        If Range Is Nothing Then Return Nothing
        If Range.RangeOK = False Then Return Nothing
        Dim mLeft As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim mRight As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim mTop As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim mBottom As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(mLeft, mTop, mRight - mLeft, mBottom - mTop)
    End Function

    'Chọn F vào một Cell / Range
    Friend Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        ' Negative indices are ignored. The selection becomes 1x1, and ReDraw can be False so the
        ' caller can draw once after several changes.
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            RangeSelected = New Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.GotoCell", "", Nothing)
        End Try
    End Sub

    'Return: OK/Fail
    Private Overloads Function MoveSelection(Optional ByVal Direction As DirectionEnum = DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        ' Returns True when the selection was set, and False when it cannot move further or an
        ' exception occurs.
        Try
            Dim mRange As Range

            If RaiseEventBeforeRangeSelectionChanged Then RaiseEvent BeforeRangeSelectionChanged()
            ' With no selection, or a negative row, the probe point is 2 pixels inside the MSVT
            ' column just below header row 4, which selects the first cell under the header.
            If RangeSelected Is Nothing Then
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2))
            ElseIf RangeSelected.RowIndex < 0 Then
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2))
            ElseIf RangeSelected.RowIndex = RowHeights.Length - 1 + StartRow - 5 Then
                Select Case Direction
                    Case DirectionEnum.Up
                        RangeSelected.RowIndex = -1
                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                    Case DirectionEnum.Left
                        If RangeSelected.ColumnIndex = 0 Then Return False
                        RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                    Case DirectionEnum.Right
                        If RangeSelected.ColumnIndex = 23 Then Return False
                        mRange = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        ' A zero-width target means there is no visible column to the right, so
                        ' the selection is left unchanged.
                        If mRange.Width <= 0 Then Return False
                        RangeSelected = mRange
                    Case DirectionEnum.Down
                        'Chỉ tự động thêm một vật tư nếu như con trỏ đang ở vật tư cuối cùng
                        If RangeSelected.RowIndex - 1 < MyGD.TLData.RowCount + 4 Then
' Scrolls down one row by raising StartRow and nudging the bar; the GoTo in the Down case of the
' other branch also lands here.
TangVTTu_MayQT:         StartRow += 1
                            ' The lock stops VScrollBar1_ValueChanged from overwriting StartRow
                            ' with the scroll-map value while the bar is moved by one.
                            Lock_VScrollBar1_ValueChanged = True
                            If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
                            Lock_VScrollBar1_ValueChanged = False

                            Draw()

                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)

                            ' The rectangle is recomputed after scrolling so that the probe point
                            ' below it hits the newly shown row.
                            RangeSelected.Rectangle = GetRectangle(RangeSelected)
                            mRange = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                            If mRange.Width <= 0 Then Return False
                            RangeSelected = mRange
                        End If
                End Select
            Else
                Select Case Direction
                    Case DirectionEnum.Left
                        Select Case RangeSelected.ColumnIndex
                            Case 0
                                Return False
                            Case Else
                                RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                        End Select
                    Case DirectionEnum.Right
                        mRange = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        If mRange.Width <= 0 Then Return False
                        RangeSelected = mRange
                    Case DirectionEnum.Up
                        Select Case RangeSelected.RowIndex
                            Case 0
                                Return False
                            Case 1
                                RangeSelected = rTieuDeBang
                            Case 2
                                RangeSelected = rTenCongTrinh
                            Case 3
                                RangeSelected = rTenHangMuc
                            Case Else
                                If RangeSelected.RowIndex > 0 Then
                                    ' Moving up from the top visible data row scrolls back one
                                    ' row, but only while StartRow is above 5. This mirrors the
                                    ' scroll-down steps.
                                    If RangeSelected.RowIndex = StartRow And StartRow > 5 Then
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
                    Case DirectionEnum.Down
                        Select Case RangeSelected.RowIndex
                            ' Down walks through the fixed title ranges, and from row 2 enters the
                            ' column header through rTieuDeCot(2).
                            Case 0 : RangeSelected = rTenCongTrinh
                            Case 1 : RangeSelected = rTenHangMuc
                            Case 2 : RangeSelected = rTieuDeCot(2)
                            Case 3, 4 : RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                            ' This case value is computed at run time. When it matches, the code
                            ' jumps into the scroll-down steps of the other branch instead of
                            ' probing below.
                            Case RowHeights.Length - 1
                                'Đang ở dòng cuối cùng
                                'Chỉ tự động thêm một vật tư nếu như con trỏ đang ở vật tư cuối cùng
                                If RangeSelected.RowIndex - 1 < MyGD.TLData.RowCount + 5 Then
                                    GoTo TangVTTu_MayQT
                                End If

                            Case Else
                                ' For a range described as "Group", the probe point is shifted
                                ' right by Me(1) before looking below it.
                                If RangeSelected.Description = "Group" Then
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + Me(1) + 2, RangeSelected.Bottom + 2))
                                Else
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                                End If
                        End Select
                End Select
            End If

            ' The change event is raised only when TLData has rows and the selection is below the
            ' header rows, and TLData is indexed with the grid row index. The description text
            ' looks like "1R x 1C".
            If MyGD.TLData.RowCount > 0 Then
                If RangeSelected.RowIndex > 4 Then
                    TL_RangeSelected = RangeSelected
                    RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", MyGD.TLData(RangeSelected.RowIndex), RangeSelected)
                End If
            End If

            Return True
        Catch ex As Exception
            ' The selection may already have changed before the exception, even though False is
            ' returned.
            mEEr.Report(ex, "GridTL.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Ignored until the control has loaded and while code holds the lock; otherwise the bar value
    ''' is an index into the map built by RefreshScrollMap.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        If MeLoadOK = False Then Exit Sub
        If Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            StartRow = SheetView.VScrollMap(VScrollBar1.Value)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub


    Private Sub HScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        If MeLoadOK = False Then Exit Sub
        If Lock_HScrollBar1_ValueChanged Then Exit Sub
        Try
            ' Header ranges are rebuilt because the first visible column has changed.
            StartColumn = SheetView.HScrollMap(HScrollBar1.Value)
            Call InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.HScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds both scroll maps and sizes the bars so that each bar value indexes one map entry.
    ''' </summary>
    Private Sub RefreshScrollMap()
        Try
            If RowCount <= 0 Then Exit Sub

            Dim whereText_RowIndex_Pro As String = ""
            ' An empty filter selects every row; with HienChiTietKL off, only rows with a negative
            ' TLRowIndex enter the vertical map.
            If HienChiTietKL = False Then whereText_RowIndex_Pro = "TLRowIndex<0"
            Dim mRows As DataRow() = _Data.Select(whereText_RowIndex_Pro, "RowIndex")
            SheetView.MakeVScrollMap(mRows)
            Lock_VScrollBar1_ValueChanged = True
            ' With fewer than two entries there is nothing to scroll, so the bar is reset to 0 and
            ' disabled, and the lock keeps that reset from redrawing.
            If SheetView.VScrollMapLength < 2 Then
                VScrollBar1.Value = 0
                VScrollBar1.Maximum = 1
                VScrollBar1.Enabled = False
            Else
                ' Maximum is assigned only when it differs, which avoids needless updates to the
                ' bar.
                If VScrollBar1.Maximum <> SheetView.VScrollMapLength - 1 Then VScrollBar1.Maximum = SheetView.VScrollMapLength - 1
                If VScrollBar1.Enabled = False Then VScrollBar1.Enabled = True
            End If
            Lock_VScrollBar1_ValueChanged = False

            SheetView.MakeHScrollMap(ColWidths)
            Lock_HScrollBar1_ValueChanged = True
            If SheetView.HScrollMapLength < 2 Then
                HScrollBar1.Value = 0
                HScrollBar1.Maximum = 1
                HScrollBar1.Enabled = False
            Else
                If HScrollBar1.Maximum <> SheetView.HScrollMapLength - 1 Then HScrollBar1.Maximum = SheetView.HScrollMapLength - 1
                If HScrollBar1.Enabled = False Then HScrollBar1.Enabled = True
            End If
            Lock_HScrollBar1_ValueChanged = False
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.RefreshScrollMap", "", Nothing)
        End Try
    End Sub


    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        Dim i As Integer = VScrollBar1.Value
        ' Each 40 units of wheel delta is one bar step, and a positive delta scrolls up; a
        ' standard notch of 120 moves three rows. Integer division truncates toward zero, so a
        ' delta of -60 moves one row down.
        i -= e.Delta \ 40
        If i > VScrollBar1.Maximum Then
            i = VScrollBar1.Maximum
        ElseIf i < 0 Then
            i = 0
        End If
        ' The lock is not set here, so this assignment runs VScrollBar1_ValueChanged, which moves
        ' StartRow and redraws.
        VScrollBar1.Value = i
    End Sub

End Class
