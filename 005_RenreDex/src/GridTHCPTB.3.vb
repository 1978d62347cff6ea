' Written for the build: the members of GridTHCPTB (the equipment cost summary) that its first-commit files call and
' the first commit lacks: set-up (controls, table, column layout), the table's accessors, the page (MyParent,
' uTHCPTB, whose print switches cGiaiDoan saves), FillData/FillAndDraw (Form1.4 calls FillAndDraw on the active
' sheet; it runs too when the sheet comes into view), Draw through the summary sheets' shared mSheetDraw, and
' selecting and editing its equipment lines (mouse, keys, cSheetEdit).
' Columns (A = State): STT, TenTB, DVTinh, KL, DGTT (unit price before tax), DGVAT (its tax, e.g. =F12*10%),
' DGST (after tax), TTTT, TTVAT, TTST (amounts, K), then Nhom (TH title, TB equipment, SUM total, @TT total in
' words), RowIndex, Height, MoreInfo. Equipment rows start at row 12 (RowIndex 11), as the total's =SUM(K12:K..) says.
Imports System.Windows.Forms

Partial Public Class GridTHCPTB

    Friend Property MyParent() As uTHCPTB

    Private Shared ReadOnly ColTitles() As String = {"", "STT", "Tên thiết bị", "Đơn vị", "Khối lượng", "Đơn giá trước thuế",
        "Thuế GTGT", "Đơn giá sau thuế", "Thành tiền trước thuế", "Thuế GTGT", "Thành tiền sau thuế"}

    Public Sub New()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_DGVAT = 6 : ColIndex_TTST = 10 : ColIndex_MoreInfo = 14
        RowHeaderWidth = 40 : ColumnHeaderHeight = 20 : DefaultRowHeight = 22 : StartDataRow = 11
        ColWidths = New Integer() {0, 40, 250, 60, 80, 100, 90, 100, 110, 100, 110, 0, 0, 0, 0}
        RowHeights = New Integer() {}
        Pic_Main = New PictureBox With {.Dock = DockStyle.Fill, .BackColor = System.Drawing.Color.White}
        VScrollBar1 = New VScrollBar With {.Dock = DockStyle.Right}
        HScrollBar1 = New HScrollBar With {.Dock = DockStyle.Bottom}
        txt_Focus = New TextBox With {.Location = New System.Drawing.Point(-200, -200), .Size = New System.Drawing.Size(10, 10)}
        Controls.Add(Pic_Main) : Controls.Add(VScrollBar1) : Controls.Add(HScrollBar1) : Controls.Add(txt_Focus)
        SheetView = New MiraLio.cSheetView With {.MyParent = Me}
        _Data = New DataTable("THCPTB")
        For Each c As String In New String() {"State", "STT", "TenTB", "DVTinh", "KL", "DGTT", "DGVAT", "DGST", "TTTT", "TTVAT", "TTST", "Nhom"}
            _Data.Columns.Add(c, GetType(String))
        Next
        _Data.Columns.Add("RowIndex", GetType(Integer))
        _Data.Columns.Add("Height", GetType(Integer))
        _Data.Columns.Add("MoreInfo", GetType(String))
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
        AddHandler VScrollBar1.ValueChanged, AddressOf VScrollBar1_ValueChanged
        AddHandler HScrollBar1.ValueChanged, AddressOf HScrollBar1_ValueChanged
        AddHandler txt_Focus.MouseWheel, AddressOf txt_Focus_MouseWheel
        AddHandler txt_Focus.TextChanged, AddressOf txt_Focus_TextChanged
        AddHandler Pic_Main.Resize, Sub() Draw()
        MeLoadOK = True
    End Sub

    Friend ReadOnly Property Data() As DataTable
        Get
            Return _Data
        End Get
    End Property

    Private Function NewRowArr(ByVal State As Object, ByVal STT As Object, ByVal TenTB As Object, ByVal DVTinh As Object, ByVal KL As Object,
                               ByVal DGTT As Object, ByVal DGVAT As Object, ByVal DGST As Object, ByVal TTTT As Object, ByVal TTVAT As Object,
                               ByVal TTST As Object, ByVal Nhom As Object, ByVal RowIndex As Object, ByVal Height As Object, ByVal MoreInfo As Object) As Object()
        Return New Object() {State, STT, TenTB, DVTinh, KL, DGTT, DGVAT, DGST, TTTT, TTVAT, TTST, Nhom, RowIndex, Height, MoreInfo}
    End Function

    Private ReadOnly Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            Return _Data.Rows.Find(RowIndex)
        End Get
    End Property

    Private ReadOnly Property RowCount() As Integer
        Get
            Return _Data.Rows.Count
        End Get
    End Property

    Private ReadOnly Property LastRowIndex() As Integer
        Get
            If _Data.Rows.Count = 0 Then Return StartDataRow - 1
            Return CInt(_Data.Compute("MAX(RowIndex)", ""))
        End Get
    End Property

    Friend Default ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            Return ColWidths(index)
        End Get
    End Property

    ''' <summary>The value of a cell (row, column, as GetCellRowCol gives them) that the tax formulas name, e.g. F12 gives (11, 5).</summary>
    Private Function CellValue(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Object
        Dim DR As DataRow = DataRow(RowIndex)
        If DR Is Nothing OrElse ColumnIndex >= _Data.Columns.Count Then Return ""
        Return New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, BrameNix.Converts.ToStr(DR(ColumnIndex), "")).Value
    End Function

    Private Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        Select Case ColumnIndex
            Case ColIndex_STT, 3
                Return HorizontalAlignment.Center
            Case 2
                Return HorizontalAlignment.Left
            Case Else
                Return HorizontalAlignment.Right
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the table from the equipment rows the project keeps (MyCT.Infos "CPTBs", written by Calc_Sheet), then
    ''' the total and total-in-words rows, and recalculates.
    ''' </summary>
    Friend Sub FillData()
        _Data.Rows.Clear()
        THCPTB_FromTienLuong = BrameNix.Converts.ToBool(MyCT.Infos("THCPTB_FromTienLuong", "", True), False)
        Dim Saved As String = BrameNix.Converts.ToStr(MyCT.Infos("CPTBs", "", True), "")
        Dim Last As Integer = StartDataRow - 1
        If Saved <> "" Then
            For Each RowStr As String In Split(Saved, BrameNix.ConstDefinition.sp_oDataRow)
                Dim f() As String = Split(RowStr, BrameNix.ConstDefinition.sp_iDataRow)
                If f.Length < 16 Then Continue For
                Dim RowIndex As Integer = BrameNix.Converts.ToInt(f(13), -1)
                If RowIndex < 0 OrElse _Data.Rows.Find(RowIndex) IsNot Nothing Then Continue For
                _Data.Rows.Add(NewRowArr(f(1), f(2), f(3), f(4), f(5), f(6), f(7), f(8), f(9), f(10), f(11), "TB", RowIndex,
                                         BrameNix.Converts.ToInt(f(14), DefaultRowHeight), f(15)))
                Last = Math.Max(Last, RowIndex)
            Next
        End If
        If Last < StartDataRow Then
            Last = StartDataRow
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "TB", Last, DefaultRowHeight, ""))
        End If
        _Data.Rows.Add(NewRowArr("", "Tổng cộng", "", "", "", "", "", "", "", "", "", "SUM", Last + 1, DefaultRowHeight, ""))
        _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "@TT", Last + 2, DefaultRowHeight, ""))
        Calc_Sheet()
        _Data.AcceptChanges()
        RefreshScrollMap()
    End Sub

    Friend Sub FillAndDraw()
        FillData()
        Draw()
    End Sub

    ''' <summary>Fills and works the sheet out when it comes into view.</summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Visible AndAlso StartUpOK AndAlso MyCT IsNot Nothing Then FillAndDraw()
    End Sub

    Friend Sub Draw()
        If Not MeLoadOK Then Return
        mSheetDraw.DrawTable(Pic_Main, gr, SheetView, _Data, ColWidths, ColTitles, RowHeaderWidth, ColumnHeaderHeight,
                             DefaultRowHeight, StartRow, StartColumn, ColIndex_TTST, AddressOf GetAlignment)
        If RangeSelected IsNot Nothing AndAlso RangeSelected.RangeOK Then SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)
    End Sub
#Region "Selecting and editing"
    Private Edit As cSheetEdit
    Private IsEditing As Boolean

    Private Function EditOK(ByVal R As MiraLio.WelroVan.Range) As Boolean
        If R Is Nothing OrElse R.RowIndex < 0 OrElse R.ColumnIndex < 2 OrElse R.ColumnIndex > ColIndex_DGVAT Then Return False
        Dim DR As DataRow = DataRow(R.RowIndex)
        Return DR IsNot Nothing AndAlso BrameNix.Converts.ToStr(DR("Nhom"), "") = "TB"
    End Function

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDown
        If IsEditing Then EndEdit()
        txt_Focus.Focus()
        Dim R As MiraLio.WelroVan.Range = GetRange(e.Location)
        If R.RowIndex < 0 OrElse R.ColumnIndex < 0 Then Exit Sub
        RaiseEvent BeforeRangeSelectionChanged()
        RangeSelected = R
        Draw()
        RaiseEvent RangeSelectionChanged(R.RowCount & "R x " & R.ColumnCount & "C", DataRow(R.RowIndex), R.ColumnIndex)
    End Sub

    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        BeginEdit(False)
    End Sub

    Private Sub BeginEdit(ByVal ClearText As Boolean)
        If Not EditOK(RangeSelected) Then Exit Sub
        If Edit Is Nothing Then Edit = New cSheetEdit(Function() _Data, Sub(t) _Data = t)
        IsEditing = Edit.BeginEdit(txt_Focus, RangeSelected, GetRectangle(RangeSelected), ClearText, Not ClearText)
    End Sub

    ''' <summary>The edited cell goes into the table; the sheet is worked out again (a changed tax also goes to the works).</summary>
    Private Sub EndEdit()
        IsEditing = False
        If Not Edit.EndEdit(txt_Focus) Then Exit Sub
        If RangeSelected.ColumnIndex = ColIndex_DGVAT Then UpdateThueVAT(RangeSelected.RowIndex)
        Calc_Sheet()
        _Data.AcceptChanges()
        Draw()
        txt_Focus.Focus()
    End Sub

    ''' <summary>
    ''' Keys: arrows move, Enter or F2 or typing edits (Enter ends, Esc cancels), Insert adds an equipment line above,
    ''' F8 deletes the selected equipment lines.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txt_Focus.KeyDown
        If IsEditing Then
            If e.KeyCode = Keys.Enter Then e.SuppressKeyPress = True : EndEdit()
            If e.KeyCode = Keys.Escape Then e.SuppressKeyPress = True : IsEditing = False : Edit.CancelEdit(txt_Focus)
            Exit Sub
        End If
        If RangeSelected Is Nothing Then Exit Sub
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down
                e.SuppressKeyPress = True
                Dim Rows() As DataRow = _Data.Select("RowIndex" & If(e.KeyCode = Keys.Up, "<", ">") & RangeSelected.RowIndex, "RowIndex" & If(e.KeyCode = Keys.Up, " DESC", ""))
                If Rows.Length > 0 Then GotoCell(CInt(Rows(0)("RowIndex")), RangeSelected.ColumnIndex)
            Case Keys.Left, Keys.Right
                e.SuppressKeyPress = True
                Dim c As Integer = RangeSelected.ColumnIndex
                Do
                    c += If(e.KeyCode = Keys.Left, -1, 1)
                Loop While c > 0 AndAlso c < ColWidths.Length AndAlso ColWidths(c) <= 0
                If c > 0 AndAlso c <= ColIndex_TTST Then GotoCell(RangeSelected.RowIndex, c)
            Case Keys.Enter, Keys.F2 : e.SuppressKeyPress = True : BeginEdit(False)
            Case Keys.Insert
                e.SuppressKeyPress = True
                If EditOK(New MiraLio.WelroVan.Range(RangeSelected.RowIndex, 2, 1, 1)) Then RowInsert(RangeSelected.RowIndex) : RefreshScrollMap() : Draw()
            Case Keys.F8
                e.SuppressKeyPress = True
                RowRemove(RangeSelected.RowIndex, RangeSelected.RowCount) : RefreshScrollMap() : Draw()
            Case Else
                If Not e.Control AndAlso Not e.Alt AndAlso Char.IsLetterOrDigit(ChrW(e.KeyValue)) Then BeginEdit(True)
        End Select
    End Sub
#End Region
End Class
