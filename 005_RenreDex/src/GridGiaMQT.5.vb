' Handles mouse-up, keyboard and in-cell editing for a self-drawn grid control, using the textbox
' txt_Focus as a floating cell editor that keeps the focus. KeyDown on txt_Focus either moves the
' selection, runs a clipboard, undo or Ctrl+Q command, or falls through to BeginEdit so the typed
' key lands in the editor. BeginEdit lays the textbox over RangeSelected and sets _IsEditing.
' EndEdit clears that flag, writes the parsed text back into the row, recomputes dependent price
' columns for the current pricing mode, and stores a before/after clone of _Data in _UnRedo. Grid
' rows 0 to 2 hold title, note and unit texts serialized into the STT column, row 3 holds column
' headers, and data rows are reached through StartDataRow.
Imports System.Drawing.Drawing2D
Imports BrameNix
Imports MiraLio
Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.WelroVan
Imports RenreDex.Zendaria.TelteTro

Partial Public Class GridGiaMQT
    Inherits System.Windows.Forms.UserControl

#Region "Col Index"
    ''' <summary>
    ''' EndEdit resets this column to 0 after each data-cell edit.
    ''' </summary>
    Friend ColIndex_Height As Integer
    ''' <summary>
    ''' Column holding a comma-separated list of row indexes into AppMain.MyGD.TLData; Ctrl+Q reads
    ''' it.
    ''' </summary>
    Friend ColIndex_TLRowIndexes As Integer
#End Region

    ''' <summary>
    ''' Carries a cell address (column label from mMath.ABCHex plus the 1-based row number), the
    ''' data row and the selected range.
    ''' </summary>
    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler

#Region "EditingBox"
    ''' <summary>
    ''' Set on every BeginEdit call. While it is True during an edit, Left and Right move the caret
    ''' inside the text instead of leaving the cell.
    ''' </summary>
    Dim EditOnF2 As Boolean ''True=edit started on f2
#End Region

    ''' <summary>
    ''' Title text for grid row 0. EndEdit writes it and Copy reads it; txt_DVTinhTien plays the
    ''' same part for row 2.
    ''' </summary>
    Friend txt_TieuDeBang As String
    Friend txt_DVTinhTien As String
    ''' <summary>
    ''' Header texts for grid row 3, indexed by column; EndEdit writes to them.
    ''' </summary>
    Friend txt_ColHeaders() As String
    ''' <summary>
    ''' Receives a clone of _Data taken before an EndEdit or Cut and a clone taken after it.
    ''' </summary>
    Private _UnRedo As EtaUnReDo.cEtaUnReDo

    ''' <summary>
    ''' Finishes a column drag. The new width is Me(MouseDownColumn) plus the horizontal drag
    ''' distance, with a floor of 10. Example: 80 with a press at X=200 and release at X=150 gives
    ''' 30; release at X=100 gives -20, stored as 10. Column layout and scroll map are rebuilt
    ''' before Draw so painting uses the new width, and MouseMode is reset so later moves stop
    ''' resizing.
    ''' </summary>
    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    Dim w As Integer = Me(MouseDownColumn) + e.X - MouseDownPoint.X
                    If w <= 10 Then
                        w = 10
                    End If
                    ColWidths(MouseDownColumn) = w
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    RefreshScrollMap()
                    Draw()
                    MouseMode = ""
                End If
                ' The event fires only on a plain left release (no Shift) with rows present and a
                ' row selected; e.g. row index 4 gives row number 5 in the address.
                If My.Computer.Keyboard.ShiftKeyDown = False Then
                    If RowCount > 0 Then
                        If RangeSelected.RowIndex >= 0 Then
                            RaiseEvent RangeSelectionChanged("" & mMath.ABCHex(RangeSelected.ColumnIndex) & (RangeSelected.RowIndex + 1), Me.DataRow(RangeSelected.RowIndex), RangeSelected)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Failures are reported and swallowed so a mouse event never raises out of the
            ' control.
            mEEr.Report(ex, "GridGiaM.Pic_Main_MouseUp", "", Nothing)
        End Try

    End Sub



    ''' <summary>
    ''' Each handled key ends with Exit Sub. Keys that leave the Select through Exit Select, match
    ''' no case, or are letter keys pressed without Ctrl reach the block at the bottom, which starts
    ''' an edit. SuppressKeyPress keeps navigation and command keys out of the textbox.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Dim row As DataRow
            Dim r As Integer


            Select Case e.KeyCode
                ' Enter commits any open edit first, so the value lands in the cell being left,
                ' then moves one row down.
                Case Keys.Return
                    e.SuppressKeyPress = True
                    If _IsEditing Then
                        EndEdit()
                    End If
                    GotoCell_Down()
                    Exit Sub
                Case Keys.Up
                    e.SuppressKeyPress = True
                    If _IsEditing Then
                        EndEdit()
                    End If
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstRow()
                    Else
                        GotoCell_Up()
                    End If
                    Exit Sub
                Case Keys.Down
                    e.SuppressKeyPress = True
                    If _IsEditing Then
                        EndEdit()
                    End If
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastRow()
                    Else
                        GotoCell_Down()
                    End If
                    Exit Sub
                Case Keys.Left
                    ' During an F2 edit the key is not suppressed, so the caret moves within the
                    ' text. Otherwise any typed edit is committed and the selection moves. EndEdit
                    ' does nothing when no edit is active.
                    If _IsEditing And EditOnF2 Then
                    Else
                        e.SuppressKeyPress = True
                        EndEdit()
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_FirstColumn()
                        Else
                            GotoCell_Left()
                        End If
                    End If
                    Exit Sub
                Case Keys.Right
                    If _IsEditing And EditOnF2 Then
                    Else
                        e.SuppressKeyPress = True
                        EndEdit()
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_LastColumn()
                        Else
                            GotoCell_Right()
                        End If
                    End If
                    Exit Sub

                ' Works in scroll-map positions, not row indexes. Example: selected row at map
                ' position 50 with ViewDataRowCount 20 gives position 30; from position 10 the
                ' result is clamped to 0. Setting an unchanged scrollbar Value raises no
                ' ValueChanged, so Draw is called directly in that case.
                Case Keys.PageUp
                    If _IsEditing Then
                        Exit Select
                    End If
                    r = Math.Max(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - ViewDataRowCount, 0)
                    RangeSelected.RowIndex = SheetView.VScrollMap(r)
                    If VScrollBar1.Value = r Then
                        Draw()
                    Else
                        VScrollBar1.Value = r
                    End If
                    Exit Sub
                Case Keys.PageDown
                    If _IsEditing Then
                        Exit Select
                    End If
                    ' Same as PageUp but clamped to the last map position. Example: map length 40,
                    ' position 30, 20 rows per view gives min(50, 39) = 39.
                    r = Math.Min(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(r)
                    If VScrollBar1.Value = r Then
                        Draw()
                    Else
                        VScrollBar1.Value = r
                    End If
                    Exit Sub
                Case Keys.Home
                    If _IsEditing Then
                        Exit Select
                    End If
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_Home()
                    Else
                        GotoCell_FirstColumn()
                    End If
                    Exit Sub
                Case Keys.End
                    If _IsEditing Then
                        Exit Select
                    End If
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_End()
                    Else
                        GotoCell_LastColumn()
                    End If
                    Exit Sub
                ' Escape discards the typed text without touching the row.
                Case Keys.Escape
                    If _IsEditing Then
                        CancelEdit()
                    End If
                    Exit Sub
                Case Keys.Delete
                    ' Delete clears the selected cells through ClearSelection(True) when not
                    ' editing; during an edit it reaches the bottom block, where IsEditing stops a
                    ' new edit.
                    If _IsEditing Then Exit Select
                    ClearSelection(True)
                    Draw()
                    Exit Sub

                Case Keys.F2
                    If _IsEditing Then
                        Exit Select
                    End If
                    e.SuppressKeyPress = True
                    BeginEdit(True)
                    Exit Sub
                ' F5 reloads through RefreshMe whether or not an edit is open.
                Case Keys.F5
                    e.SuppressKeyPress = True
                    RefreshMe()
                    Exit Sub
                ' C, V, X, Y and Z without Ctrl fall to the bottom block, so the letter starts an
                ' edit like any other character.
                Case Keys.C
                    If _IsEditing Then
                        Exit Select
                    End If
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        e.SuppressKeyPress = True
                        Copy()
                        Exit Sub
                    End If
                Case Keys.V
                    If _IsEditing Then
                        Exit Select
                    End If
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        e.SuppressKeyPress = True
                        Paste()
                        Draw()
                        Exit Sub
                    End If
                Case Keys.X
                    If _IsEditing Then
                        Exit Select
                    End If
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        e.SuppressKeyPress = True
                        Cut()
                        Draw()
                        Exit Sub
                    End If
                Case Keys.Y
                    If _IsEditing Then
                        Exit Select
                    End If
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        e.SuppressKeyPress = True
                        ' A False result from Redo or Undo means nothing to redraw, so Draw is
                        ' skipped.
                        If Redo(True) = False Then
                            Exit Sub
                        End If
                        Draw()
                        Exit Sub
                    End If
                Case Keys.Z
                    If _IsEditing Then
                        Exit Select
                    End If
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        e.SuppressKeyPress = True
                        If Undo(True) = False Then
                            Exit Sub
                        End If
                        Draw()
                        Exit Sub
                    End If
                ' Ctrl+Oem4 jumps to the cell that GetMyGridCellFormula derives from the selected
                ' cell. Without Ctrl the key exits at once, so it never starts an edit.
                Case Keys.Oem4
                    If My.Computer.Keyboard.CtrlKeyDown = False Then
                        Exit Sub
                    End If
                    If _IsEditing Then
                        Exit Sub
                    End If
                    e.SuppressKeyPress = True
                    row = Me.DataRow(RangeSelected.RowIndex)
                    If row Is Nothing Then Exit Sub
                    GotoGridCell(Me.GetMyGridCellFormula(row, RangeSelected.ColumnIndex))
                    row = Nothing
                    Exit Sub
                ' Ctrl+Q toggles a Q prefix on the row's upper-cased MSVT. "M12" becomes "QM12"
                ' and "QM12" becomes "M12"; any other code just gains a "Q". The swap is applied
                ' to column 31 of every TLData row listed in TLRowIndexes. Entries that are zero
                ' or do not parse are skipped, since ToDbl falls back to 0. Totals and the grid
                ' are rebuilt only if at least one row changed.
                Case Keys.Q
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then
                            Exit Sub
                        End If
                        e.SuppressKeyPress = True
                        Dim Replace As Boolean = False
                        row = Me.DataRow(RangeSelected.RowIndex)
                        If row Is Nothing Then Exit Sub
                        Dim msvtcu As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(row, ColIndex_MSVT, "", False), "").Trim.ToUpper
                        Dim msvtmoi As String
                        If msvtcu.StartsWith("QM") Then
                            msvtmoi = msvtcu.Substring(1)
                        Else
                            msvtmoi = "Q" & msvtcu
                        End If
                        Dim sRowIndexes As String = BrameNix.Converts.ToStr(row.Item(ColIndex_TLRowIndexes), "")
                        If sRowIndexes = "" Then Return
                        Dim At() As String = Split(sRowIndexes, ",")
                        Dim r2, i As Integer
                        Dim row2 As DataRow
                        Dim cHP As cHPCV
                        Dim tldata = AppMain.MyGD.TLData
                        For i = 0 To At.Length - 1
                            r2 = BrameNix.Converts.ToDbl(At(i), 0)
                            If r2 > 0 Then
                                row2 = tldata.Item(r2)
                                If row2 IsNot Nothing Then
                                    ' Column 31 is parsed into cHPCV, changed with ThayMSVT, and
                                    ' written back with ToStrX only when ThayMSVT reports a count
                                    ' above zero.
                                    cHP = New cHPCV(row2.Item(31))
                                    If cHP.ThayMSVT(msvtcu, msvtmoi, LoaiHPEnum.M, 2) > 0 Then
                                        row2.Item(31) = cHP.ToStrX()
                                        Replace = True
                                    End If
                                End If
                            End If
                        Next
                        tldata = Nothing
                        If Replace = False Then Return

                        AppMain.TaoCTVT()
                        FillAndDraw()
                        Exit Sub
                    End If
            End Select
            ' Reached only for keys not consumed above. The selection collapses to one cell and
            ' its rectangle is recomputed so the editor covers exactly that cell. BeginEdit
            ' without F2 leaves the textbox empty, so the pending character replaces the cell
            ' value. Ctrl and Alt chords never start an edit.
            If IsEditing = False Then
                If My.Computer.Keyboard.CtrlKeyDown Then
                    Exit Sub
                End If
                If My.Computer.Keyboard.AltKeyDown Then
                    Exit Sub
                End If
                RangeSelected.RowCount = 1
                RangeSelected.ColumnCount = 1
                RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                BeginEdit()

            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.KeyDown", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Only data rows (index 4 and up) in the four price columns pass keystrokes through
    ''' NumberInput; header rows accept free text.
    ''' </summary>
    Private Sub txt_Focus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt_Focus.KeyPress
        If RangeSelected Is Nothing Then Return
        If RangeSelected.RowIndex < 4 Then Return
        Select Case RangeSelected.ColumnIndex
            Case ColIndex_GiaGoc, ColIndex_GiaTB, ColIndex_HSGiaTB, ColIndex_GiaHT
                NumberInput(e, txt_Focus)
        End Select
    End Sub


#Region "IsEditing"


    Public ReadOnly Property IsEditing() As Boolean
        Get
            IsEditing = _IsEditing
        End Get
    End Property

#End Region

#Region "BeginEdit CancelEdit EndEdit"

    ''' <summary>
    ''' Rows 0 and 1 and any row above StartRow are always editable. In data rows, columns 0 to 2
    ''' and the derived columns (GiaTBxHS and the BuGia family) are read-only, as are rows whose
    ''' MSVT is ZM999 or empty. The pricing mode then decides whether GiaHT can be typed: only
    ''' NhapTay leaves it open.
    ''' </summary>
    Private Function IsReadOnlyCell(RowIndex As Integer, ColumnIndex As Integer) As Boolean
        If RowIndex <= 1 Then Return False ' Tieu de va ghi chu duoc sua
        If RowIndex < StartRow Then Return False ' cac hang nay da bi che boi cac textbox
        If ColumnIndex <= 2 And RowIndex > 3 Then Return True
        If ColumnIndex = ColIndex_GiaTBxHS Then Return True
        If ColumnIndex = ColIndex_BuGia Then Return True
        If ColumnIndex = ColIndex_BuGiaNG Then Return True
        If ColumnIndex = ColIndex_BuGiaNC Then Return True
        If ColumnIndex = ColIndex_BuGiaNL Then Return True

        ' Grid row index minus StartDataRow gives the _Data row. The code comparison is
        ' case-insensitive because the value is upper-cased first.
        If BrameNix.Converts.ToStr(_Data.Rows(RowIndex - StartDataRow).Item("MSVT"), "").ToUpper = "ZM999" Then Return True

        Dim msvt As String = ""
        ' If reading MSVT fails for any reason, msvt stays empty and the cell is treated as
        ' read-only.
        Try
            msvt = BrameNix.Converts.ToStr(Me.DataRow(RowIndex).Item("MSVT"), "")
        Catch ex As Exception
        End Try
        If msvt = "" Then
            Return True
        End If

        Select Case AppMain.MyGD.May_CachTinhGiaMay
            Case CachTinhGiaMayEnum.TinhTheoBuGia, CachTinhGiaMayEnum.NhanHeSoVaBuGia
                If ColumnIndex = ColIndex_BuGia Then
                    Return True
                End If
                If ColumnIndex = ColIndex_GiaHT Then
                    Return True
                End If
            Case CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia
                If ColumnIndex = ColIndex_GiaHT Then
                    Return True
                End If
            Case CachTinhGiaMayEnum.NhanHeSo
                If ColumnIndex = ColIndex_GiaHT Then
                    Return True
                End If
            Case CachTinhGiaMayEnum.NhapTay
        End Select

        Return False
    End Function


    ''' <summary>
    ''' Cho phep hien thi textbox o vi tri hai go vao ?
    ''' </summary>
    Friend Function BeginEdit(Optional ByVal OnF2 As Boolean = False) As Boolean
        ' Returns False without showing the editor when there is no valid selection, the range is
        ' locked, or IsReadOnlyCell says so. Otherwise it places txt_Focus one pixel inside the
        ' cell, matches its back colour, and takes its font from the stored cell string parsed by
        ' Range.FromStr. It then sets _IsEditing and returns True. Exceptions are reported and
        ' give False.
        Try
            Dim txt As String
            Dim rf As MiraLio.WelroVan.Range

            EditOnF2 = OnF2
            If RangeSelected Is Nothing Then Return False
            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False
            If RangeSelected.Lock Then Return False
            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

            rf = New MiraLio.WelroVan.Range(-1, -1, 0, 0)

            With txt_Focus
                Select Case RangeSelected.ColumnIndex
                    ' Column 12 is edited in blue text; every other column uses black.
                    Case 12
                        .ForeColor = Color.Blue
                    Case Else
                        .ForeColor = Color.Black
                End Select
                .CharacterCasing = CharacterCasing.Normal
                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                .BackColor = RangeSelected.BackColor

                txt = BrameNix.Converts.ToStr(DataRow(RangeSelected.RowIndex).Item(RangeSelected.ColumnIndex), "")
                rf.FromStr(1, 1, txt)
                .Font = rf.Font
                ' Only an F2 edit preloads the current value. Floating-point values have "."
                ' swapped for AppMain.Derchar, so a string "1.5" with Derchar "," shows as "1,5".
                ' GetCellValueFromText turns the comma back into a point when saving.
                If OnF2 Then
                    Dim v As Object = rf.Value
                    If v Is Nothing Then
                        v = ""
                    ElseIf v.GetType.ToString.EndsWith("Double") Or v.GetType.ToString.EndsWith("Single") Then
                        v = v.ToString
                        v = v.replace(".", AppMain.Derchar)
                    End If

                    ' HSGiaTB gets the separator swap even when its value is not a Double or
                    ' Single.
                    If RangeSelected.ColumnIndex = ColIndex_HSGiaTB Then
                        v = v.ToString.Replace(".", AppMain.Derchar)
                    End If
                    .Text = v
                End If
                .Width = RangeSelected.Width - 1
                .Height = RangeSelected.Height - 1
                ' The caret goes to the end so typing appends to the existing text rather than
                ' replacing it.
                If .Text <> "" Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If
            End With

            _IsEditing = True

            Return True

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.BeginEdit", "", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' The editor is moved just past the left edge rather than hidden, so it keeps the focus and
    ''' still receives keystrokes. The text is dropped without writing to the row, and the Boolean
    ''' result is False.
    ''' </summary>
    Friend Function CancelEdit() As Boolean

        txt_Focus.Left = -txt_Focus.Width - 3

        _IsEditing = False
        txt_Focus.Text = ""

        Return Nothing

    End Function

    ''' <summary>
    ''' Text columns come back unchanged and column 1 as an Integer. Other columns follow these
    ''' steps: empty gives 0, a leading "=" is dropped, commas become points, and the text goes
    ''' through mMath.TinhBieuThuc and then to Double (0 if conversion fails). The result is rounded
    ''' to 9 places. HSGiaTB then keeps 5 decimals, values under 1000 keep 1, and larger ones are
    ''' whole. Example: a result of 12.34 is stored as 12.3, and 1200.6 as 1201.
    ''' </summary>
    Private Function GetCellValueFromText(ByVal txt As String, ColumnIndex As Integer) As Object
        Select Case ColumnIndex
            Case ColIndex_State, ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh
                Return txt
            Case 1 'Stt
                Return BrameNix.Converts.ToInt(txt, 0)
        End Select
        If txt = "" Then Return 0
        If txt.StartsWith("=") Then txt = txt.Substring(1)
        txt = txt.Replace(",", ".")
        Dim d As Double = BrameNix.Converts.ToDbl(EtaMath.mMath.TinhBieuThuc(txt), 0)
        d = EtaMath.mMath.Round(d, 9)
        If ColumnIndex = ColIndex_HSGiaTB Then
            d = EtaMath.mMath.Round(d, 5)
        ElseIf d < 1000 Then
            d = EtaMath.mMath.Round(d, 1)
        Else
            d = EtaMath.mMath.Round(d, 0)
        End If
        Return d
    End Function

    ''' <summary>
    ''' Chuyyen gia tri trong txt_Focus vao luoi
    ''' </summary>
    Friend Function EndEdit() As Boolean

        ' Runs only while an edit is active; otherwise the result is False. The flag is cleared
        ' before any row work, so a later call in the same flow finds no edit open and does not
        ' commit twice. The save button is enabled even if the edit later ends early.
        If _IsEditing Then ' Cho phep ket thuc
            ToolBar.mToolBar.EnableSaveButton(True)
            txt_Focus.Left = -txt_Focus.Width - 3 ' Ket thuc ve trai

            _IsEditing = False

            Dim txtOK As String

            If RangeSelected Is Nothing Then
                Return False
            End If
            Dim row As DataRow
            row = Me.DataRow(RangeSelected.RowIndex)
            If row Is Nothing Then
                Return False
            End If

            ' Full-table snapshot taken before the row changes; it is paired with the clone stored
            ' after Draw for undo.
            Dim Undo As EtaUnReDo.cEtaUnReDoItem = Nothing
            Undo = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            Dim txtFocus As String
            ' The cell's stored string is parsed into a Range so that, for rows 0 to 2, only its
            ' Value is replaced. ToStrX then writes it back to STT with the existing formatting.
            txtFocus = row.Item(RangeSelected.ColumnIndex)
            Dim rgFocus As MiraLio.WelroVan.Range = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            rgFocus.FromStr(1, 1, txtFocus)

            Select Case RangeSelected.RowIndex
                Case 0
                    txt_TieuDeBang = txt_Focus.Text
                    rgFocus.Value = txt_TieuDeBang
                    row.Item("STT") = rgFocus.ToStrX()
                    ' The title is also stored in mTelteTro.TieuDeBang, keyed by this control's
                    ' type name.
                    mTelteTro.TieuDeBang(Me.GetType.Name, -1) = txt_TieuDeBang
                Case 1
                    txt_GhiChu = txt_Focus.Text
                    ' An empty note is stored as a single space, so the note text is never empty.
                    If txt_GhiChu = "" Then
                        txt_GhiChu = " "
                    End If
                    rgFocus.Value = txt_GhiChu
                    row.Item("STT") = rgFocus.ToStrX()
                Case 2
                    txt_DVTinhTien = txt_Focus.Text
                    rgFocus.Value = txt_DVTinhTien
                    row.Item("STT") = rgFocus.ToStrX()
                Case 3
                    ' Header edits go both to txt_ColHeaders and, as raw text without Range
                    ' serialization, into the row-3 cell.
                    txt_ColHeaders(RangeSelected.ColumnIndex) = txt_Focus.Text
                    rgFocus.Value = txt_Focus.Text
                    row.Item(RangeSelected.ColumnIndex) = txt_Focus.Text
                Case Else
                    ' A data cell gets the converted value, and its Height column is reset to 0.
                    txtOK = Trim(txt_Focus.Text)
                    Dim v As Object = GetCellValueFromText(txt_Focus.Text, RangeSelected.ColumnIndex)
                    Dim msvt As String
                    With row
                        .Item(RangeSelected.ColumnIndex) = v
                        .Item(ColIndex_Height) = 0

                        ' Recomputes dependent prices by mode. NhapTay copies an edited GiaTB to
                        ' GiaHT. NhanHeSo sets GiaTBxHS = HSGiaTB × GiaTB (1.2 × 1000 = 1200) and
                        ' copies that to GiaHT. TinhTheoBuGia sets GiaHT = GiaTB + BuGia (1000 +
                        ' 150 = 1150). TinhTrucTiepTuNguyenGia copies an edited GiaHT back to
                        ' GiaTB. NhanHeSoVaBuGia changes nothing here.
                        Select Case AppMain.MyGD.May_CachTinhGiaMay
                            Case CachTinhGiaMayEnum.NhapTay
                                If RangeSelected.ColumnIndex = ColIndex_GiaTB Then
                                    .Item(ColIndex_GiaHT) = Checks.GetCellDouble(.Item(ColIndex_GiaTB), 0)
                                End If
                            Case CachTinhGiaMayEnum.NhanHeSo
                                Select Case RangeSelected.ColumnIndex
                                    Case ColIndex_GiaTB, ColIndex_HSGiaTB
                                        .Item(ColIndex_GiaTBxHS) = Checks.GetCellDouble(.Item(ColIndex_HSGiaTB), 0) * Checks.GetCellDouble(.Item(ColIndex_GiaTB), 0)
                                        .Item(ColIndex_GiaHT) = Checks.GetCellDouble(.Item(ColIndex_GiaTBxHS), 0)
                                End Select
                            Case CachTinhGiaMayEnum.TinhTheoBuGia
                                If RangeSelected.ColumnIndex = ColIndex_GiaTB Then
                                    .Item(ColIndex_GiaHT) = Checks.GetCellDouble(.Item(ColIndex_GiaTB), 0) + Checks.GetCellDouble(.Item(ColIndex_BuGia), 0)
                                End If
                            Case CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia
                                If RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                                    .Item(ColIndex_GiaTB) = Checks.GetCellDouble(.Item(ColIndex_GiaHT), 0)
                                End If
                        End Select
                        ' After a GiaTB edit, pending changes are accepted and the row is handed
                        ' to MyGD.UpdateGiaTBsFromDataRow, which receives the names of the columns
                        ' to read.
                        If RangeSelected.ColumnIndex = ColIndex_GiaTB Then
                            _Data.AcceptChanges()
                            AppMain.MyGD.UpdateGiaTBsFromDataRow(row, "MSVT", "TenVT", "DVTinh", "GiaGoc", "GiaTB")
                        End If
                        msvt = BrameNix.Converts.ToStr(.Item(ColIndex_MSVT), "")
                    End With
                    ' Only rows that have a material code are pushed through UpdateData and
                    ' refilled; code-less rows keep just the typed value.
                    If msvt <> "" Then
                        UpdateData(RangeSelected.RowIndex)
                        FillData()
                    End If

            End Select

            txt_Focus.Text = ""

            Draw()

            ' Stores the pre-edit clone with a fresh post-edit clone, then flags the application
            ' data as changed.
            _UnRedo.Store(Undo, EtaDataTable.mDataTable.Clone(_Data, ""))

            AppMain.DA.Changed = True
            Return True
        End If
    End Function


#End Region

    ''' <summary>
    ''' Rows 0 and 1 are centred and row 2 is right-aligned. In data rows, STT and DVTinh are
    ''' centred, MSVT and TenVT left-aligned, and all other columns right-aligned. Row 3 returns no
    ''' explicit value, so it gets the enum's default, HorizontalAlignment.Left.
    ''' </summary>
    Private Function GetAlignment(RowIndex As Integer, ColumnIndex As Integer) As HorizontalAlignment
        Select Case RowIndex
            Case 0 ' Tieu de
                Return HorizontalAlignment.Center
            Case 1 ' ghi chu
                Return HorizontalAlignment.Center
            Case 2 ' don vi tinh
                Return HorizontalAlignment.Right
            Case 3
            Case Else
                Select Case ColumnIndex
                    Case ColIndex_STT, ColIndex_DVTinh
                        Return HorizontalAlignment.Center
                    Case ColIndex_MSVT, ColIndex_TenVT
                        Return HorizontalAlignment.Left
                    Case Else
                        Return HorizontalAlignment.Right
                End Select
        End Select
    End Function

#Region "Cut Copy Paste, edit data"

    ''' <summary>
    ''' The snapshot must be taken before Copy and ClearSelection, so that undo restores the cells
    ''' that were cut. Errors are reported rather than raised.
    ''' </summary>
    Public Sub Cut()
        Try
            Dim StateUndo As EtaUnReDo.cEtaUnReDoItem = Nothing
            StateUndo = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)
            Copy()
            ClearSelection(True)
            _UnRedo.Store(StateUndo, EtaDataTable.mDataTable.Clone(_Data, ""))
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.Cut", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the selection on the clipboard as text. Rows 0 to 2 copy their stored text fields, and
    ''' row 3 copies nothing, which clears the clipboard. During an edit only the textbox's selected
    ''' text is copied. Otherwise cells are joined with tabs and rows with CRLF, so a 2×2 block
    ''' gives "a&lt;tab&gt;b&lt;CRLF&gt;c&lt;tab&gt;d". Each row and the whole text are built with a
    ''' leading separator that is then stripped.
    ''' </summary>
    Public Sub Copy()
        Try
            Dim s As String
            Dim sRows As String
            If RangeSelected Is Nothing Then Return

            If RangeSelected.RowIndex < 0 Then Return
            If RangeSelected.ColumnIndex < 0 Then Return
            If RangeSelected.RowCount < 1 Then Return
            If RangeSelected.ColumnCount < 1 Then Return

            If RangeSelected.RowCount = 1 Then
                If RangeSelected.ColumnCount = 1 Then
                    Dim r As Integer
                    r = RangeSelected.RowIndex
                End If
            End If

            s = ""
            sRows = ""

            Select Case RangeSelected.RowIndex
                Case 0
                    sRows = txt_TieuDeBang
                Case 1
                    sRows = txt_GhiChu
                Case 2
                    sRows = txt_DVTinhTien
                Case 3
                Case Else
                    If _IsEditing Then
                        sRows = txt_Focus.SelectedText
                    Else
                        Dim r As Integer
                        Dim c As Integer
                        For r = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                            s = ""
                            For c = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                                ' Grid row r maps to _Data row r − StartDataRow, the same offset
                                ' IsReadOnlyCell uses.
                                s += vbTab & MiraLio.Converts.GetCellValue(_Data.Rows(r - StartDataRow), c, Nothing, False)
                            Next
                            s = s.Substring(vbTab.Length)

                            sRows += vbCrLf & s
                        Next
                        sRows = sRows.Substring(vbCrLf.Length)
                    End If
            End Select
            ' An empty result clears the clipboard instead of setting empty text.
            If sRows = "" Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(sRows)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.Copy", "", Nothing)
        End Try
    End Sub

#End Region


End Class
