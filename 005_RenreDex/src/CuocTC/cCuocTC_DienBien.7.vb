' Handles in-cell editing, clipboard and clearing for a grid sheet whose rows come from a
' DataTable. Rows 0 to 4 follow fixed per-row rules, while lower rows depend on the column and on
' whether the row's STT is filled. IsReadOnlyCell gates BeginEdit and ClearSelection. BeginEdit
' loads the stored value into the shared txt_Focus box, chosen by the row's Nhom code, and EndEdit
' turns the typed text into a value through GetCellValueFromText, writes it, recalculates and
' redraws. EndEdit acts only after a BeginEdit that returned True, since the two share the
' _IsEditing flag and BeginEditValue. EndEdit, Paste and ClearSelection each bracket their change
' with DataTable clones taken before and after, stored as one undo step.
Imports MiraLio
Imports MiraLio.cBaseSheet
Imports MiraLio.mConsts
Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports MiraLio.WelroVan
Imports MiraLio.mBaseMenu
Imports EtaControlHelper

Namespace CuocTC
    Partial Public Class cCuocTC_DienBien
        Inherits cCuocTCSheet
        Implements MiraLio.Interfaces.iSoltaVex

        ''' <summary>
        ''' Decides editability from the row first and the column second, and is the only gate
        ''' BeginEdit and ClearSelection use, so changing a rule here changes both typing and
        ''' clearing.
        ''' </summary>
        Friend Overrides Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
            Try
                ' With no selection every cell counts as read-only, so nothing can be edited or
                ' cleared.
                If Me.RangeSelected Is Nothing Then Return True
                If RowIndex < 0 Then Return True
                If RowIndex <= 2 Then Return False

                ' On row 3 only ChiPhiKhac and TongCuoc take input; every other column there is
                ' locked.
                If RowIndex = 3 Then
                    If ColumnIndex = ColIndex_ChiPhiKhac Then Return False
                    If ColumnIndex = ColIndex_TongCuoc Then Return False
                    Return True
                End If

                If RowIndex = 4 Then Return False

                Select Case ColumnIndex
                    ' Below row 4, these columns are editable only on a material's own row (STT
                    ' filled); its added lines (STT empty) keep them read-only. The columns in the
                    ' next case are always editable, and all others are read-only.
                    Case ColIndex_NhomHang, ColIndex_HSQuyDoiDV, ColIndex_NguonMua, ColIndex_ChiPhiKhac
                        ' Example: on row 7 with STT empty this returns True, so the cell is
                        ' read-only; once STT holds any text it returns False and the cell becomes
                        ' editable.
                        Return (BrameNix.Converts.ToStr(Me.DataRow(RowIndex).Item("STT"), "") = "")
                    Case ColIndex_HinhThucVC, ColIndex_HSHinhThucVC, ColIndex_DiaHinh, ColIndex_HSDiaHinh, ColIndex_CuLy
                        Return False
                    Case Else
                        Return True
                End Select
            Catch ex As Exception
                ' On any failure the cell is treated as read-only, so an error blocks editing
                ' rather than allowing it.
                BrameNix.mEEr.Report(ex, "GridCuocTC.IsReadOnlyCell")
                Return True
            End Try
        End Function
        ''' <summary>
        ''' Fills and positions txt_Focus over the selected cell and returns True only when the cell
        ''' may be edited. When EmptyCellValue is True the box opens blank, so typing starts a fresh
        ''' value.
        ''' </summary>
        Friend Overrides Function BeginEdit(Optional ByVal EmptyCellValue As Boolean = False) As Boolean
            Dim CellValue, Typ As String
            Dim R1 As Range
            Dim DR As DataRow

            Try
                If (RangeSelected Is Nothing) Then Return False
                If (RangeSelected.RowIndex < 0) Then Return False
                If (RangeSelected.ColumnIndex < 0) Then Return False
                If (RangeSelected.Lock) Then Return False
                ' Checked again here so every path that starts an edit respects the same rules as
                ' ClearSelection.
                If Me.IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

                DR = Me.DataRow(RangeSelected.RowIndex)
                If DR Is Nothing Then Return False
                'Lấy TypeRow trên bảng liệt kê
                Typ = BrameNix.Converts.ToStr(DR.Item("Nhom"), "")
                ' Scratch object used only to read and re-encode the formatted STT text of TH and
                ' CH rows.
                R1 = New Range(-1, -1, 0, 0)

                With txt_Focus
                    .BackColor = Color.White
                    .Font = mFonts.BaseFonts_Base
                    .Text = ""
                    .Tag = ""

                    Select Case RangeSelected.ColumnIndex
                        Case ColIndex_HSQuyDoiDV, ColIndex_HSHinhThucVC, ColIndex_HSDiaHinh, ColIndex_CuLy, ColIndex_ChiPhiKhac
                            ' The "Number" tag is set only below row 4; the same columns on rows 0
                            ' to 4 get no tag.
                            If RangeSelected.RowIndex > 4 Then .Tag = "Number"
                    End Select

                    If (EmptyCellValue = False) Then
                        ' TH rows keep their displayed value inside the STT field, so the editor
                        ' shows the Value that FromStr reads from STT, not the clicked column.
                        If Typ = "TH" Then
                            CellValue = BrameNix.Converts.ToStr(DR.Item("STT"), "")
                            R1.FromStr(1, 1, CellValue)
                            CellValue = R1.Value
                            .Text = CellValue
                            .TextAlign = R1.Alignment
                            .Font = R1.Font
                        ElseIf Typ = "LU" Then
                            'LU
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            If (RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac) Then
                                .Text = CellValue
                                .TextAlign = R1.Right
                                .Font = MiraLio.mFonts.CellFont
                            ElseIf (RangeSelected.ColumnIndex = ColIndex_TongCuoc) Then
                                Select Case RangeSelected.RowIndex
                                    Case 3
                                        ' Row 3 shows the stored text as a number with the decimal
                                        ' point replaced by AppMain.Derchar, so the user sees
                                        ' their own separator.
                                        CellValue = BrameNix.Converts.ToDbl(CellValue)
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                    Case 4
                                        ' Row 4 is shown as a percentage: stored "0.1" is shown as
                                        ' "10%", while stored "10%" is shown unchanged.
                                        If Not CellValue.EndsWith("%") Then CellValue = 100 * BrameNix.Converts.ToDbl(CellValue) & "%"
                                        .Text = CellValue
                                    Case 5
                                        CellValue = BrameNix.Converts.ToDbl(CellValue)
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                End Select
                                .TextAlign = R1.Right
                                .Font = MiraLio.mFonts.CellFont
                                .BackColor = AppMain.EnableCellColor
                            End If
                        ElseIf Typ = "CH" Then
                            'tiêu đề cột
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            R1.FromStr(1, 1, CellValue)
                            CellValue = R1.Value
                            .Text = CellValue
                            .TextAlign = HorizontalAlignment.Center
                            .Font = MiraLio.mFonts.BaseFonts_11Bold
                            .BackColor = AppMain.ColumnTitleBackColor
                        Else
                            ' Các dòng còn lại.
                            .BackColor = RangeSelected.BackColor
                            .ForeColor = Color.Black

                            If (EmptyCellValue = False) Then
                                Dim Value As Object = BrameNix.Converts.ToStr(Me.DataRow(RangeSelected.RowIndex).Item(RangeSelected.ColumnIndex), "")
                                If (Value Is Nothing) Then Value = ""
                                Select Case RangeSelected.ColumnIndex
                                    Case ColIndex_HSQuyDoiDV, ColIndex_HSHinhThucVC, ColIndex_HSDiaHinh, ColIndex_CuLy, ColIndex_ChiPhiKhac
                                        ' The value makes a round trip through ToDbl with default
                                        ' 0, so non-numeric stored text opens as "0" and the
                                        ' decimal point is swapped for AppMain.Derchar.
                                        Value = BrameNix.Converts.ToStr(BrameNix.Converts.ToDbl(Value, 0), "")
                                        Value = Value.ToString.Replace(".", AppMain.Derchar)
                                End Select
                                .Text = Value
                            End If
                        End If
                    End If
                    .Left = Me.RangeSelected.Left + 1
                    .Top = Me.RangeSelected.Top + 1
                    ' For LU rows the ChiPhiKhac editor starts at TongCuoc's left edge and is as
                    ' wide as the columns from TongCuoc to ChiPhiKhac, instead of matching the
                    ' selected cell.
                    If Typ = "LU" And RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                        .Left = SheetView.ColLeft(ColIndex_TongCuoc, -1)
                        .Width = SheetView.ColsWidth(ColIndex_TongCuoc, ColIndex_ChiPhiKhac, 0)
                    Else
                        .Width = Me.RangeSelected.Width - 1
                    End If
                    .Height = Me.RangeSelected.Height - 1
                    ' Puts the caret after the existing text so typing appends instead of
                    ' replacing.
                    If .Text <> "" Then
                        .SelectionStart = .Text.Length
                        .SelectionLength = 0
                    End If
                    ' Kept so that EndEdit can tell whether anything changed.
                    BeginEditValue = .Text
                End With
                _IsEditing = True
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.BeginEdit")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Chuyển dữ liệu nhập từ TextBox sang dữ liệu đưa vào phần tử dữ liệu
        ''' </summary>
        ''' <param name="txt">TextBox</param>
        ''' <param name="Range">Vùng dẽ (Ô hiện hành)</param>
        ''' <returns>Giá trị chuyển đổi</returns>
        ''' <remarks></remarks>
        Friend Overrides Function GetCellValueFromText(ByVal txt As String, ByVal Range As Range) As Object
            ' Turns the editor text into the value stored in the DataRow. Rows 0 to 2 and row 4
            ' keep raw text, and row 3 converts only TongCuoc. Below row 4 the numeric columns
            ' become doubles.
            If (Range Is Nothing) Then Return Nothing
            If (Range.RowIndex < 0) Then Return Nothing

            If Range.RowIndex <= 2 Then
                Return txt
            ElseIf Range.RowIndex = 3 Then
                If Range.ColumnIndex = ColIndex_TongCuoc Then
                    Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
                Else
                    Return txt
                End If
            ElseIf Range.RowIndex <= 4 Then
                Return txt
            Else
                Select Case Range.ColumnIndex
                    Case ColIndex_HSQuyDoiDV, ColIndex_HSHinhThucVC, ColIndex_HSDiaHinh, ColIndex_CuLy, ColIndex_CuLyQuyDoi, ColIndex_DMBocDo, ColIndex_DMVanChuyen, ColIndex_ChiPhiKhac
                        ' An empty numeric cell stores 0 rather than an empty string, so later
                        ' calculation sees a number.
                        If txt = "" Then
                            Return 0
                        Else
                            Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
                        End If
                    Case Else
                        Return txt
                End Select
            End If
        End Function

        Friend Overrides Function EndEdit() As Boolean
            Dim DR As DataRow
            Dim Value As Object
            Dim R1 As Range
            Dim _CellValue As String

            ' Returns False when no edit is in progress, which makes repeated EndEdit calls
            ' harmless.
            If (_IsEditing = False) Then Return False
            Try
                'Đưa txt ra khỏi lưới và cất đi.
                txt_Focus.Left = 0 - txt_Focus.Width - 3
                ' The flag is cleared before any other work, so a failure later in this method
                ' does not leave the grid stuck in edit mode.
                _IsEditing = False
                ' If the text matches what BeginEdit loaded, the edit is cancelled: nothing is
                ' written, recalculated or added to undo.
                If Me.BeginEditValue = Me.txt_Focus.Text Then
                    Me.CancelEdit()
                    Return False
                End If

                DR = Me.DataRow(RangeSelected.RowIndex)
                If (DR Is Nothing) Then Return False

                'Khai báo 1 range nhỏ hơn giá trị WorkRange 1 chút
                R1 = New Range(-1, -1, 0, 0)
                Value = Me.GetCellValueFromText(Me.txt_Focus.Text, Me.RangeSelected)

                ' The before-snapshot must be cloned before the DataRow is written, or undo would
                ' restore the edited data.
                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                With DR
                    ' Rows 0 to 2 always write into STT, re-encoded through R1, whichever column
                    ' is selected, matching how BeginEdit reads TH rows.
                    If (RangeSelected.RowIndex <= 2) Then
                        _CellValue = BrameNix.Converts.ToStr(.Item("STT"), "")
                        R1.FromStr(1, 1, _CellValue)
                        R1.Value = Value
                        .Item("STT") = R1.ToStrX()
                    Else
                        ' When the selection spans several columns the count is appended after
                        ' sp_iCell. For example, value "abc" over 3 columns is stored as "abc"
                        ' followed by sp_iCell and "3".
                        If (RangeSelected.ColumnCount > 1) Then Value = BrameNix.Converts.ToStr(Value, "") & BrameNix.ConstDefinition.sp_iCell & RangeSelected.ColumnCount
                        .Item(RangeSelected.ColumnIndex) = Value
                    End If
                End With

                ' TongCuoc on rows 3, 4 and 5 also feeds the sheet fields LuongNCBocXep, ThueVAT
                ' and HSDieuChinhGiaCuoc, which are set before CalcAll so the recalculation uses
                ' the new value.
                If RangeSelected.ColumnIndex = ColIndex_TongCuoc Then
                    Select Case RangeSelected.RowIndex
                        Case 3
                            LuongNCBocXep = BrameNix.Converts.ToDbl(Value)
                        Case 4
                            ThueVAT = BrameNix.Converts.ToDbl(Value)
                        Case 5
                            HSDieuChinhGiaCuoc = BrameNix.Converts.ToDbl(Value)
                    End Select
                End If
                ' Order matters: recalculate, accept the changes, then redraw, so the
                ' after-snapshot stored below includes the computed values.
                Call CalcAll()
                _Data.AcceptChanges()
                Call Draw()
                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.EndEdit")
                Return False
            Finally
                ' This runs on every exit from the Try, including the unchanged-value return, so
                ' the document is flagged as changed and the editor text is emptied each time.
                AppMain.DA.Changed = True
                txt_Focus.Text = ""
            End Try
        End Function

        ''' <summary>
        ''' Alignment is fixed by row for rows 0 to 4, and by column below them.
        ''' </summary>
        Friend Overrides Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
            If RowIndex <= 2 Then Return HorizontalAlignment.Center
            If RowIndex = 3 Then Return HorizontalAlignment.Right
            If RowIndex = 4 Then Return HorizontalAlignment.Center

            Select Case ColumnIndex
                Case Me.ColIndex_State, ColIndex_MSVT, ColIndex_TenVT, ColIndex_NhomHang, ColIndex_NguonMua, ColIndex_HinhThucVC, ColIndex_DiaHinh
                    Return HorizontalAlignment.Left
                Case ColIndex_ChiPhiKhac, ColIndex_TongCuoc
                    Return HorizontalAlignment.Right
                Case Else
                    Return HorizontalAlignment.Center
            End Select
        End Function

        ''' <summary>
        ''' Copies only a single cell on row 1; any other selection leaves the clipboard untouched.
        ''' </summary>
        Public Overrides Sub Copy()
            Dim DR As DataRow
            Dim Value As String
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                If Me.RangeSelected.RowIndex <> 1 Then Exit Sub
                If Me.RangeSelected.ColumnCount <> 1 Then Exit Sub

                DR = Me.DataRow(Me.RangeSelected.RowIndex)
                If DR Is Nothing Then Exit Sub

                Value = MiraLio.Converts.GetCellValue(DR, Me.RangeSelected.ColumnIndex)
                ' An empty cell clears the clipboard instead of placing empty text on it.
                If (Value = "") Then
                    Clipboard.Clear()
                Else
                    Clipboard.SetText(Value)
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocOto.Copy")
            End Try
        End Sub

        ''' <summary>
        ''' Pastes clipboard text into one cell on row 1 as plain text, without recalculating or
        ''' redrawing.
        ''' </summary>
        Public Overrides Sub Paste()
            Dim DR As DataRow
            Dim Value As String
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                If Me.RangeSelected.RowIndex <> 1 Then Exit Sub
                If Me.RangeSelected.ColumnCount <> 1 Then Exit Sub

                DR = Me.DataRow(Me.RangeSelected.RowIndex)
                If DR Is Nothing Then Exit Sub

                Value = BrameNix.Converts.ToStr(Clipboard.GetText(), "")
                ' An empty clipboard leaves the data unchanged and adds no undo entry.
                If Value = "" Then Exit Sub

                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                'Set nội dung của ô đầu tiên.
                DR(RangeSelected.ColumnIndex) = Value

                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_89.Paste")
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the DataRow by grid row and passes it to the overload that does the work; that
        ''' overload ignores a missing row.
        ''' </summary>
        Friend Overrides Sub ClearCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
            Dim DR As DataRow
            DR = Me.DataRow(RowIndex)
            ClearCell(DR, ColumnIndex)
        End Sub

        ''' <summary>
        ''' Clears one cell according to the row's Nhom code and creates no undo entry itself, so
        ''' callers such as ClearSelection must provide one.
        ''' </summary>
        Friend Overrides Sub ClearCell(ByRef DR As DataRow, ByVal ColumnIndex As Integer)
            Dim cV As String
            Dim R1 As Range
            Dim Typ As String

            If DR Is Nothing Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub

            R1 = New Range(-1, -1, 0, 0)

            ' A TH row clears its value inside STT instead of the given column, mirroring how
            ' EndEdit writes rows 0 to 2.
            Typ = DR.Item("Nhom")
            Select Case Typ
                Case "TH"
                    cV = DR.Item("STT")
                    R1.FromStr(1, 1, cV)
                    R1.Value = ""
                    DR.Item("STT") = R1.ToStrX()
                Case "LU"
                    'LU

                    If ColumnIndex = Me.ColIndex_ChiPhiKhac Then
                        DR.Item(ColumnIndex) = ""
                    ElseIf ColumnIndex = Me.ColIndex_TongCuoc Then
                        ' In LU rows TongCuoc resets to "0%" when the row's RowIndex field is 4
                        ' and to "0" otherwise, keeping the same shapes that BeginEdit displays.
                        ' Other columns in LU rows are left unchanged.
                        If BrameNix.Converts.ToDbl(DR.Item("RowIndex")) = 4 Then
                            DR.Item(ColumnIndex) = "0%"
                        Else
                            DR.Item(ColumnIndex) = "0"
                        End If
                    End If
                Case "CH"
                    'tiêu đề cột
                    DR.Item(ColumnIndex) = ""
                Case Else
                    ' Các dòng còn lại.
                    DR.Item(ColumnIndex) = ""
            End Select
        End Sub

        ''' <summary>
        ''' Clears every editable cell in the selected block as one undo step. Read-only cells
        ''' inside the block are skipped, not treated as errors.
        ''' </summary>
        Public Overrides Sub ClearSelection()
            Dim ir, ic As Integer
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                For ir = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                    For ic = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                        ' Each cell is checked with IsReadOnlyCell, so clearing follows the same
                        ' rules as typing.
                        If Me.IsReadOnlyCell(ir, ic) = False Then ClearCell(ir, ic)
                    Next
                Next

                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.ClearSelection")
            End Try
        End Sub


    End Class
End Namespace
