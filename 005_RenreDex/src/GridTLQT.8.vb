' Handles in-place editing for the grid. IsReadOnlyCell decides whether a cell may be edited, and
' BeginEdit then places the shared txt_Focus box over RangeSelected and fills it. Totals captions
' in column 0 take a short path through BeginEditCONGHANGMUC. Save_txt_Focus later parses the box
' text by column and writes it into TLData, while CancelEdit only parks and clears the box.
' _IsEditing, _EditOnF2 and BeginEdit_Value carry the edit state between these calls.
' EndEdit_DaiRongCao recomputes a row's KLPhu value from columns 6–10, falling back to a
' description in column 3.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports FenveVia
Imports RenreDex.Zendaria.EtaData

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

#Region "Sua Cell"

    ''' <summary>
    ''' Returns True when the cell at RowIndex/ColumnIndex must not be edited. The checks run in a
    ''' fixed order: the global lock, then missing data, then header rows, then columns 17–20, then
    ''' rows without data, and last the row's MSCV code. Only the global lock shows a message. An
    ''' earlier rule therefore overrides a later one, so header cells in columns 17–20 stay
    ''' editable.
    ''' </summary>
    Private Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        Dim Code As String
        If AppMain.MyGD.isLock Then
            ' The message depends on GDIndex. For example, with SoHM = 3, a GDIndex of 3 or more
            ' gets the count-limit text, and any smaller value gets the generic locked text.
            If AppMain.GDIndex > mThongTinPB.SoHM - 1 Then
                MsgBox("Bản " & mThongTinPB.TenPhienBan & " chỉ sử dụng được tối đa " & mThongTinPB.SoHM & " hạng mục.", vbExclamation, 100)
            Else
                MsgBox("Cell bạn chọn đang bị khóa.", vbExclamation, 100)
            End If
            Return True
        End If
        ' With no data loaded, every cell is treated as read-only.
        If TLData Is Nothing Then Return True
        ' Together with the next Select, rows 0 through 4 are editable in every column before any
        ' column or code rule is applied.
        Select Case RowIndex
            Case Is < 3
                Return False
        End Select
        Select Case RowIndex
            Case Is = 3, 4
                Return False
        End Select
        ' Columns 17–20 are never editable in data rows.
        Select Case ColumnIndex
            Case 17 To 20 'xlx tb
                Return True
        End Select

        ' A row past the data (the totals rows) has no cells to edit but the caption BeginEdit takes first.
        If TLData(RowIndex) Is Nothing Then Return True
        ' A null MSCV converts to "", so it is treated the same as an empty code.
        Code = Converts.ToStr(TLData(RowIndex).Item("MSCV"), "")
        ' Code="S"=> sửa tất cả
        '       ="A"=> Group KQXD, các dòng NC, c854 đang còn làm trong bảng tổng hợp
        '       =""=> NC, Chay,vat tu,.... sửa tất cả
        '       ="Ñ"=> Khóa ĐM (Cột code, tên CV, DVT )
        Select Case Code
            ' For an empty code only columns 2, 3 and 5–10 are editable. For example, column 4 and
            ' column 11 both return True.
            Case "" 'dong NC, c854
                If ColumnIndex = 2 Then
                    Return False
                ElseIf ColumnIndex = 3 Then
                    Return False
                ElseIf ColumnIndex >= 5 And ColumnIndex <= 10 Then
                    Return False
                Else
                    Return True
                End If

            ' For this code, only columns 1 to 3 are editable. Column 0 and column 5 both return
            ' True.
            Case "Ñ"
                If ColumnIndex < 1 Or ColumnIndex > 3 Then Return True
                Return False

            ' Every other code, "S" and "A" included, locks columns 5–11 and leaves the rest
            ' editable. For example, column 7 is read-only and column 12 is editable.
            Case Else
                If ColumnIndex >= 5 And ColumnIndex <= 11 Then Return True
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Opens the box for a totals caption row. It takes the cell's bounds from RangeSelected, uses
    ''' right alignment, blue THMFont text and the caret at the end, and returns True in every case.
    ''' </summary>
    Private Function BeginEditCONGHANGMUC(ByVal txt As String, Optional ByVal IsEditCell As Boolean = True, Optional ByVal OnF2 As Boolean = False) As Boolean
        _EditOnF2 = OnF2
        With txt_Focus
            .ForeColor = Color.Blue
            .Font = mFonts.THMFont
            ' The one-pixel offsets and the height reduction keep the box inside the selected
            ' cell's rectangle.
            .Left = RangeSelected.Left + 1
            .Top = RangeSelected.Top + 1
            .Width = RangeSelected.Width
            .Height = RangeSelected.Height - 1

            .TextAlign = HorizontalAlignment.Right
            .Text = txt
            _IsEditing = True

            ' The caret goes after the last character with nothing selected, so typed keys append
            ' to the caption instead of replacing it.
            If Not .Text = "" Then
                .SelectionStart = .Text.Length
                .SelectionLength = 0
            End If

        End With
        Return True
    End Function

    ''' <summary>
    ''' Starts an edit on RangeSelected. It returns False when nothing is selected, the range is
    ''' locked or the cell is read-only, and it returns True once txt_Focus is positioned and
    ''' filled. IsEditCell False opens the box empty instead of loading the stored text.
    ''' </summary>
    Friend Function BeginEdit(Optional ByVal IsEditCell As Boolean = True, Optional ByVal OnF2 As Boolean = False) As Boolean
        ' ErrStep is moved forward at each stage so that the exception report names the stage that
        ' failed.
        Dim ErrStep As String = "AAAA"
        Dim S() As String
        Dim o
        Dim dr As DataRow
        Dim txt_tenCongHangMuc As String
        Try
            If RangeSelected Is Nothing Then Return False

            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False

            ' A locked range is refused here before any other check, with the same two messages
            ' that IsReadOnlyCell shows.
            If RangeSelected.Lock Then
                If AppMain.GDIndex > mThongTinPB.SoHM - 1 Then
                    MsgBox("Bản " & mThongTinPB.TenPhienBan & " chỉ sử dụng được tối đa " & mThongTinPB.SoHM & " hạng mục.", vbExclamation, 100)
                Else
                    MsgBox("Cell bạn chọn đang bị khóa.", vbExclamation, 100)
                End If

                Return False
            End If

            ErrStep = "BBB"
            '2/10/2016
            ThisEditForSelectCellIntoFormula = False
            BeginEdit_VScrollBarValue = VScrollBar1.Value

            'QT Copy Analogy
            '30/07/2012
            If RangeSelected.RowIndex >= TLData.LastRowIndex + 1 AndAlso RangeSelected.ColumnIndex = 0 Then
                txt_tenCongHangMuc = txt_CongHangMuc
                If SUM_RowCount = 3 Then

                    If RangeSelected.RowIndex = TLData.LastRowIndex + 1 Then
                        txt_tenCongHangMuc = txt_CongHangMuc
                    ElseIf RangeSelected.RowIndex = TLData.LastRowIndex + 2 Then
                        txt_tenCongHangMuc = txt_CongHangMuc_XL
                    ElseIf RangeSelected.RowIndex = TLData.LastRowIndex + 3 Then
                        txt_tenCongHangMuc = txt_CongHangMuc_TB
                    End If
                End If
                ' Totals captions return here, so they skip IsReadOnlyCell and the sizing steps
                ' below.
                Return BeginEditCONGHANGMUC(txt_tenCongHangMuc, IsEditCell, OnF2)
            End If
            ErrStep = "CCC"
            '-----Ko cho sua cot chi so---------
            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then
                txt_Focus.Text = ""
                Return False
            End If

            _EditOnF2 = OnF2
            With txt_Focus
                ' Layout is suspended while the box is moved and resized. The Finally block
                ' resumes it on every exit path, including the early returns.
                .SuspendLayout()

                If RangeSelected.ColumnIndex = 12 Then
                    .ForeColor = Color.Blue
                Else
                    .ForeColor = Color.Black
                End If
                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                ' Count column header
                If RangeSelected.RowIndex = 3 Or RangeSelected.RowIndex = 4 Then
                    .BackColor = ColumnTitleBackColor
                Else
                    .BackColor = RangeSelected.BackColor
                End If


                'QT Copy Analogy
                '30/07/2012
                ErrStep = "DDD"
                ' For the title, project-name and item-name cells, RangeSelected is replaced by
                ' the dedicated range object. The width, height and measuring code below then use
                ' that range's size and font, not the single clicked cell's.
                If RangeSelected.RowIndex = rTieuDeBang.RowIndex Then
                    If RangeSelected.ColumnIndex = rTieuDeBang.ColumnIndex Then
                        RangeSelected = rTieuDeBang
                        If IsEditCell Then
                            .Text = RangeSelected.Value
                        End If

                        .Font = RangeSelected.Font
                        .TextAlign = RangeSelected.HorizontalAlignment
                    End If
                ElseIf RangeSelected.RowIndex = rTenCongTrinh.RowIndex Then
                    If RangeSelected.ColumnIndex = rTenCongTrinh.ColumnIndex Then
                        RangeSelected = rTenCongTrinh
                        If IsEditCell Then
                            .Text = RangeSelected.Value
                        End If
                        .Font = RangeSelected.Font
                        .TextAlign = RangeSelected.HorizontalAlignment
                    End If
                ElseIf RangeSelected.RowIndex = rTenHangMuc.RowIndex Then
                    If RangeSelected.ColumnIndex = rTenHangMuc.ColumnIndex Then
                        RangeSelected = rTenHangMuc
                        If IsEditCell Then
                            .Text = RangeSelected.Value
                        End If
                        .Font = RangeSelected.Font
                        .TextAlign = RangeSelected.HorizontalAlignment
                    End If
                ElseIf RangeSelected.RowIndex = 3 Or RangeSelected.RowIndex = 4 Then
                    ' Row 3 maps the columns of rDienGiaiKL, rDonGia, rThanhTien and
                    ' rHeSoDieuChinh to those range objects. Every other column falls back to
                    ' rTieuDeCot by column index.
                    If RangeSelected.RowIndex = 3 Then
                        Select Case RangeSelected.ColumnIndex
                            Case rDienGiaiKL.ColumnIndex
                                RangeSelected = rDienGiaiKL
                                If IsEditCell Then
                                    .Text = RangeSelected.Value
                                End If
                                .Font = RangeSelected.Font
                                .TextAlign = RangeSelected.HorizontalAlignment
                            Case rDonGia.ColumnIndex
                                RangeSelected = rDonGia
                                If IsEditCell Then
                                    .Text = RangeSelected.Value
                                End If
                                .Font = RangeSelected.Font
                                .TextAlign = RangeSelected.HorizontalAlignment
                            Case rThanhTien.ColumnIndex
                                RangeSelected = rThanhTien
                                If IsEditCell Then
                                    .Text = RangeSelected.Value
                                End If
                                .Font = RangeSelected.Font
                                .TextAlign = RangeSelected.HorizontalAlignment
                            Case rHeSoDieuChinh.ColumnIndex
                                RangeSelected = rHeSoDieuChinh
                                If IsEditCell Then
                                    .Text = RangeSelected.Value
                                End If
                                .Font = RangeSelected.Font
                                .TextAlign = RangeSelected.HorizontalAlignment
                            Case Else
                                RangeSelected = rTieuDeCot(RangeSelected.ColumnIndex)
                                If IsEditCell Then
                                    .Text = RangeSelected.Value
                                End If
                                .Font = RangeSelected.Font
                                .TextAlign = RangeSelected.HorizontalAlignment
                        End Select
                    ElseIf RangeSelected.RowIndex = 4 Then
                        RangeSelected = rTieuDeCot(RangeSelected.ColumnIndex)
                        If IsEditCell Then
                            .Text = RangeSelected.Value
                        End If
                        .Font = RangeSelected.Font
                        .TextAlign = RangeSelected.HorizontalAlignment
                    End If
                Else
                    ' Every row that is not a title or header row is edited in the standard cell
                    ' font.
                    ErrStep = "EEEE"
                    .Font = mFonts.CellFont
                    ' A group row edits the text from dr(3), with the box indented by the group
                    ' level in dr(1). For example, level 0 gives an indent of 7+0+9+4 = 20 pixels
                    ' and level 2 gives 7+18+13 = 38. The box starts after the row header and
                    ' column 0, and its width shrinks by the same amount.
                    If RangeSelected.Description = "Group" Then
                        dr = TLData(RangeSelected.RowIndex)
                        If Not dr Is Nothing Then
                            Dim GroupIndex As Integer
                            GroupIndex = dr(1)
                            .Text = dr(3)
                            .TextAlign = HorizontalAlignment.Left
                            Dim intTraiGroup As Integer = (7 + GroupIndex * 9) + 9 + 4
                            .Left = RowHeaderWidth + Columns(0).Width + intTraiGroup
                            .Width = RangeSelected.Width - intTraiGroup


                            .Height = RangeSelected.Height - 1
                            If Not .Text = "" Then
                                .SelectionStart = .Text.Length
                                .SelectionLength = 0
                            End If

                        End If
                        ' Group rows return here, before the common sizing and before
                        ' BeginEdit_Value is recorded. _IsEditing becomes True even when the row
                        ' has no DataRow.
                        _IsEditing = True
                        Return True
                    End If

                    ErrStep = "FFFF"

                    ' Without IsEditCell, the box opens empty, so the first typed key starts fresh
                    ' text.
                    If IsEditCell Then
                        dr = TLData(RangeSelected.RowIndex)
                        If Not dr Is Nothing Then
                            o = dr(RangeSelected.ColumnIndex)
                            ' A Range is built from the raw stored string so that its Formula and
                            ' Value can be read separately.
                            Dim eR As New Range(RangeSelected.RowIndex, RangeSelected.ColumnIndex, Converts.ToStr(o, ""))
                            Dim txt_edit As String = eR.Formula
                            ' A stored formula is shown as typed when it starts with "=" and is
                            ' longer than "=" alone. Otherwise the displayed value is edited.
                            If Not (txt_edit.StartsWith("=") And txt_edit <> "=") Then
                                txt_edit = eR.Value

                                Select Case RangeSelected.ColumnIndex
                                    ' In numeric columns the "." decimal point is swapped for
                                    ' Derchar. For example, "1.5" shows as "1,5" when Derchar is
                                    ' ",".
                                    Case 6 To 16, 21 To 23
                                        If Checks.IsNumber(txt_edit) Then
                                            txt_edit = txt_edit.Replace(".", Derchar)
                                        End If
                                    ' In column 3, when the code cell in column 2 is blank and the
                                    ' text carries a quantity description, the final " = result"
                                    ' segment is dropped. For example, "a = 2*3 = 6" splits into
                                    ' three parts and is rebuilt as "a = 2*3", while "2*3 = 6"
                                    ' becomes "2*3".
                                    Case 3
                                        eR = New Range(RangeSelected.RowIndex, 2, Converts.ToStr(dr(2), ""))
                                        Dim MaHieu As String = Converts.ToStr(eR.Value, "").Trim
                                        If MaHieu = "" Then
                                            Dim tmpdgkl As New cDienGiaiKL(txt_edit)
                                            If tmpdgkl.CoDGKL Then
                                                S = Split(txt_edit, " = ")
                                                txt_edit = S(0)
                                                If S.Length > 2 Then
                                                    For J As Integer = 1 To S.Length - 2
                                                        txt_edit = txt_edit & " = " & S(J)
                                                    Next
                                                End If

                                            End If
                                        End If
                                End Select
                            End If
                            .Text = txt_edit
                        Else
                            .Text = ""
                        End If
                    Else
                        .Text = ""
                    End If
                End If
                ErrStep = "GGGG"
                ' The height grows to fit the text wrapped at the box width, measured against a
                ' 500-pixel height limit, and never drops below the cell height.
                .Width = RangeSelected.Width - 1
                If Not .Text = "" Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                    .Height = Math.Max(RangeSelected.Height - 1, gr.MeasureString(.Text, .Font, New SizeF(.Width, 500)).Height)
                Else
                    .Height = RangeSelected.Height - 1
                End If
                ' Records the text shown at the start of this edit.
                BeginEdit_Value = .Text

                ErrStep = "HHH"
                'Mo rong o (cong hang muc, noi dung cv)
                If Not RangeSelected Is Nothing Then
                    ' Columns 2 and 12 widen to fit the text laid out in a 500-pixel-wide area,
                    ' plus 16 pixels. The box is only ever widened here, never narrowed.
                    If RangeSelected.ColumnIndex = 2 Or RangeSelected.ColumnIndex = 12 Then
                        Dim H As Integer = Math.Max(RangeSelected.Width - 1, gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16)
                        If H > .Width Then .Width = H
                    End If
                End If
            End With

            _IsEditing = True

            If Me.pn_DMNote.Visible Then Me.pn_DMNote.Visible = False
            Return True
        Catch ex As Exception
            ' The exception is reported with ErrStep and the selected address. The function then
            ' returns its default of False.
            If RangeSelected Is Nothing Then
                mEEr.Report(ex, "GridTLQT.BeginEdit - RangeSelected Nothing - ErrStep=" & ErrStep, "", Nothing)
            Else
                mEEr.Report(ex, "GridTLQT.BeginEdit ErrStep=" & ErrStep & " RangeSelected = " & RangeSelected.Address(True), "", Nothing)
            End If

        Finally
            txt_Focus.ResumeLayout()
        End Try
    End Function

    ''' <summary>
    ''' Ends an edit without saving. The box is moved just off the control's left edge rather than
    ''' hidden, the clear flag is reset, the lookup control is hidden and any copy animation is
    ''' stopped. The function always returns True.
    ''' </summary>
    Friend Function CancelEdit() As Boolean
        txt_Focus.Left = -txt_Focus.Width - 3

        _IsEditing = False
        With UTraCV1
            If .Visible Then .Visible = False
        End With

        ' Stopping the copy animation needs a redraw so that its marker no longer shows.
        If tCopyingAnimation.Enabled Then
            tCopyingAnimation.Enabled = False
            Me.Draw()
        End If
        txt_Focus.Text = ""
        Return True
    End Function
    ''' <summary>
    ''' Writes txt_Focus.Text into TLData at RangeSelected, with the parsing chosen by column. It
    ''' returns False only when the user declines to clear the dimension columns, and True
    ''' otherwise.
    ''' </summary>
    Private Function Save_txt_Focus() As Boolean
        Dim ss() As String
        Dim txt_edit As String = txt_Focus.Text
        Dim RowIndex As Integer = RangeSelected.RowIndex
        Dim ColumnIndex As Integer = RangeSelected.ColumnIndex
        Dim S As String

        Select Case ColumnIndex
            Case 2
                ' Codes are stored trimmed and upper-cased. For example, " ab1 " is stored as
                ' "AB1".
                TLData.Cell(RowIndex, ColumnIndex) = txt_edit.Trim.ToUpper
            Case 3 'cot ten cong viec
                Dim dr As DataRow = TLData(RowIndex)
                If Not dr Is Nothing Then
                    'neu co cot dai rong cao khac 0 => ko cho sua ten cv ma phai sua trong cac cot dai rong cao
                    If TLData.ProductDaiRongCao(dr, "") > 0 Then
                        S = txt_Focus.Text
                        Dim dgkl As New cDienGiaiKL(S)
                        If dgkl.CoDGKL Then
                            Dim S0 As String = ""
                            S0 = Converts.ToStr(dr(5), "")
                            Dim OK As Boolean = False
                            If Not S0 = "" Then
                                Dim ss0() As String = Split(S0, ConstDefinition.sp_iCell)
                                If ss0.Length = 2 Then
                                    OK = dgkl.DienGiaiStr.EndsWith(ss0(1))
                                End If
                            End If
                            If Not OK Then '13/04/2014
                                If MsgBox("Có số liệu ở các cột diễn giải dài-rộng-cao, bạn có muốn xóa các số liệu này?", vbQuestion + vbYesNo) <> MsgBoxResult.Yes Then
                                    txt_Focus.Text = ""
                                    Return False
                                Else
                                    dr(5) = ""
                                    dr(6) = 0
                                    dr(7) = 0
                                    dr(8) = 0
                                    dr(9) = 0
                                    dr(10) = 0
                                End If
                            End If
                            dgkl = Nothing
                        End If
                    End If
                    ' The name is written straight to the DataRow from the text captured at entry,
                    ' not through TLData.Cell.
                    dr(3) = txt_edit
                End If

            ' Columns 0, 4 and 5 are stored as the raw text.
            Case 0, 4, 5
                TLData.Cell(RowIndex, ColumnIndex) = txt_edit

            Case 6 To 16 'cac cot khac
                ' In columns 13–16 only the first "*" factor of a formula has its separators
                ' normalised. For example, "=1.234.567" becomes "=1234567", and "=1.234,5" becomes
                ' "=1234.5", which is then re-emitted in invariant culture.
                If Trim(txt_edit).StartsWith("=") Then
                    If ColumnIndex >= 13 And ColumnIndex <= 16 Then
                        ss = Split(txt_edit, "*")
                        txt_edit = ss(0)
                        If txt_edit.Length - txt_edit.Replace(",", "").Length >= 2 Then '2012/11/16 14:25
                            txt_edit = txt_edit.Replace(",", "")
                        ElseIf txt_edit.Length - txt_edit.Replace(".", "").Length >= 2 Then
                            txt_edit = txt_edit.Replace(".", "")
                        ElseIf txt_edit.Contains(".") And txt_edit.Contains(",") Then
                            Dim ii As Integer = txt_edit.IndexOf(".")
                            Dim jj As Integer = txt_edit.IndexOf(",")
                            If ii >= 0 And jj >= 0 Then
                                If ii > jj Then
                                    txt_edit = txt_edit.Replace(",", "")
                                Else
                                    txt_edit = txt_edit.Replace(".", "")
                                    txt_edit = txt_edit.Replace(",", ".")
                                End If
                            End If
                            txt_edit = "=" & Converts.ToDbl(txt_edit.Trim.Substring(1), 0).ToString(System.Globalization.CultureInfo.InvariantCulture)
                        End If

                        ' The other factors are reattached unchanged. The exception is a single
                        ' factor V0, W0 or X0, which becomes the current row's 1-based reference,
                        ' so on row index 4 "V0" becomes "V5".
                        If ss.Length > 1 Then
                            If ss.Length = 2 Then
                                If ss(1) = "V0" Then ss(1) = "V" & RangeSelected.RowIndex + 1
                                If ss(1) = "W0" Then ss(1) = "W" & RangeSelected.RowIndex + 1
                                If ss(1) = "X0" Then ss(1) = "X" & RangeSelected.RowIndex + 1
                            End If
                            For I As Integer = 1 To ss.Length - 1
                                txt_edit = txt_edit & "*" & ss(I)
                            Next
                        End If

                    End If
                    TLData.CellFormula(RowIndex, ColumnIndex) = txt_edit
                Else
                    ' A plain number in columns 13–16 becomes a formula multiplied by a column of
                    ' this row, where Chr(72+14) = "V" is used for columns 13 and 14 and columns
                    ' 15 and 16 give "W" and "X". For example, "2" in column 15 on row index 4
                    ' becomes "=2*W5".
                    If ColumnIndex >= 13 And ColumnIndex <= 16 Then

                        S = txt_edit.Replace(Derchar, ".")
                        If IsNumeric(S) Then
                            S = "=" & S & "*" & Chr(72 + IIf(ColumnIndex = 13, 14, ColumnIndex)) & RowIndex + 1
                            TLData.CellFormula(RowIndex, ColumnIndex) = S
                        Else
                            TLData.Cell(RowIndex, ColumnIndex) = txt_edit
                        End If
                    Else
                        ' In column 10, a percentage that Converts.ToDbl reads as nonzero is
                        ' stored as sp_iCell followed by "=" and the text, and the method returns
                        ' at once.
                        If ColumnIndex = 10 AndAlso
                            txt_edit.EndsWith("%") AndAlso
                            Not txt_edit.StartsWith("=") AndAlso
                            Converts.ToDbl(txt_edit, 0) <> 0 Then

                            TLData.Cell(RowIndex, ColumnIndex) = ConstDefinition.sp_iCell & "=" & txt_edit
                            Return True
                        End If

                        ' SepChar is removed only when Derchar is present, and then Derchar
                        ' becomes ".". For example, with Derchar "," and SepChar ".", "1.234,5"
                        ' becomes 1234.5. Empty text is stored unchanged.
                        If txt_edit <> "" Then
                            If txt_edit.Contains(Derchar) Then
                                If txt_edit.Contains(SepChar) Then
                                    txt_edit = txt_edit.Replace(SepChar, "")
                                End If
                                txt_edit = txt_edit.Replace(Derchar, ".")
                            End If
                            txt_edit = Converts.ToDbl(txt_edit, 0)
                        End If

                        TLData.Cell(RowIndex, ColumnIndex) = txt_edit
                    End If
                End If
            Case 1
                ' Column 1 stores an integer, and text that does not parse stores 0.
                TLData.Cell(RowIndex, ColumnIndex) = Converts.ToInt(txt_edit, 0)
            Case 21 To 23
                ' Columns 21–23 default to 1 when blank and take "," as a decimal point. Text that
                ' is not a plain number is evaluated by mMath.TinhBieuThuc. For example, "2,5" is
                ' stored as 2.5.
                If Trim(txt_edit) = "" Then txt_edit = "1"
                txt_edit = txt_edit.Replace(",", ".")
                If Not Checks.IsNumber(txt_edit) Then
                    txt_edit = mMath.TinhBieuThuc(txt_edit, False)
                    txt_edit = Converts.ToDbl(txt_edit, 0)
                End If
                TLData.Cell(RowIndex, ColumnIndex) = Converts.ToDbl(txt_edit, 0)
            Case Else
                ' Any other column stores 0 for empty text and otherwise the number parsed by
                ' FormatedNumberToDbl.
                If txt_edit = "" Then
                    TLData.Cell(RowIndex, ColumnIndex) = 0
                Else
                    TLData.Cell(RowIndex, ColumnIndex) = Converts.FormatedNumberToDbl(txt_edit, 0)
                End If

        End Select

        Return True
    End Function

    ''' <summary>
    ''' Converts text to the value a cell of ColumnIndex would hold, without writing anything. The
    ''' text is first passed through a Range so that the Value form is used.
    ''' </summary>
    Private Function GetCellValueFromText(ByVal txt As String, ByVal ColumnIndex As Integer) As Object
        Dim s As String
        Dim R As New Range(1, 1, txt) 'cho kieu Double
        txt = R.Value
        Select Case ColumnIndex
            Case 0, 2, 3, 4, 5
                Return txt
            ' In columns 11–16, a formula returns a composite string: its computed value, then
            ' sp_iCell, then the formula. Plain text returns the number before the first sp_iCell,
            ' and empty text returns 0.
            Case 11 To 16
                If Trim(txt).StartsWith("=") Then
                    txt = TLData.TinhGiaTriCongThuc(txt) & ConstDefinition.sp_iCell & txt
                Else
                    If txt = "" Then
                        Return 0
                    End If
                    s = Split(txt, ConstDefinition.sp_iCell)(0)
                    Return Converts.ToDbl(s, 0)
                End If
                Return txt
            Case 1
                Return Converts.ToInt(txt, 0)
            Case Else
                If txt = "" Then
                    Return 0
                Else
                    Return Converts.FormatedNumberToDbl(txt, 0)
                End If
        End Select

    End Function


#End Region

#Region " Tinh toan ky tu dac biet "

    ''' <summary>
    ''' Recomputes KLPhu for a row as the product of the nonzero values in columns 6–10. For
    ''' example, the values 2, 3, 0, 0, 4 on row index 4 give "24", then sp_iCell, then
    ''' "=PRODUCT(G5:K5)". The default RowIndex of -1 means the selected row.
    ''' </summary>
    Private Sub EndEdit_DaiRongCao(Optional ByVal RowIndex As Integer = -1)
        Try
            If RowIndex = -1 Then RowIndex = RangeSelected.RowIndex
            Dim dr As DataRow
            dr = TLData(RowIndex)
            If Not dr Is Nothing Then
                ' tong starts at 1 so that it can be multiplied, and OK records whether any factor
                ' was found. Without OK, a row with no dimensions would wrongly get 1.
                Dim tong As Double = 1

                Dim OK As Boolean = False
                Dim S As String
                Dim SS() As String
                Dim value As Double

                S = Converts.ToStr(dr(3), "")
                If Not S = "" Then
                    ' If column 3 ends in " = number", the user is asked whether to clear that
                    ' description. This runs before the fallback below reads dr(3).
                    If S.Contains(" = ") Then
                        SS = Split(S, " = ")
                        If SS.Length >= 2 Then
                            If Checks.IsNumber(SS(SS.Length - 1)) Then
                                If MsgBox("Đã có diễn giải khối lượng ở cột tên công việc." & vbCrLf & "Bạn có muốn xóa diễn giải ở cột tên công việc hay không?", vbQuestion + vbCritical + vbYesNo) = vbYes Then
                                    dr(3) = ""
                                End If
                            End If
                        End If
                    End If
                End If
                ' Cot 7
                Dim rCell As New Range(Converts.ToStr(dr(6), ""))
                S = rCell.Formula
                value = Converts.ToDbl(rCell.Value, 0)
                If value <> 0 Then
                    tong = tong * value
                    OK = True
                End If
                ' Cot 8
                rCell = New Range(Converts.ToStr(dr(7), ""))
                S = rCell.Formula
                value = Converts.ToDbl(rCell.Value, 0)
                If value <> 0 Then
                    tong = tong * value
                    OK = True
                End If
                ' Cot 9
                rCell = New Range(Converts.ToStr(dr(8), ""))
                S = rCell.Formula
                value = Converts.ToDbl(rCell.Value, 0)
                If value <> 0 Then
                    tong = tong * value
                    OK = True
                End If
                ' Cot 10
                rCell = New Range(Converts.ToStr(dr(9), ""))
                S = rCell.Formula
                value = Converts.ToDbl(rCell.Value, 0)
                If value <> 0 Then
                    tong = tong * value
                    OK = True
                End If
                ' Cot 11
                rCell = New Range(Converts.ToStr(dr(10), ""))
                S = rCell.Formula
                value = Converts.ToDbl(rCell.Value, 0)
                If value <> 0 Then
                    tong = tong * value
                    OK = True
                End If

                ' With no nonzero dimension, KLPhu takes the value of the quantity description in
                ' column 3, or "" when there is none.
                If OK Then
                    dr.Item("KLPhu") = tong & ConstDefinition.sp_iCell & "=PRODUCT(Gz:Kz)".Replace("z", RowIndex + 1)
                Else
                    Dim txt_DienGiai As String = dr.Item(3)
                    Dim dgkl As New cDienGiaiKL(txt_DienGiai)

                    If dgkl.CoDGKL Then
                        dr.Item("KLPhu") = dgkl.GiaTri
                        TLData.DatLaiCongThucSUMKhoiLuong(RowIndex, False, False)
                    Else
                        dr.Item("KLPhu") = ""
                    End If
                End If

                ' The row's quantity SUM formula is reset after KLPhu changes, whichever branch
                ' was taken.
                TLData.DatLaiCongThucSUMKhoiLuong(RowIndex, False, False)
                dr = Nothing
            End If
        Catch ex As Exception
            ' Errors are reported and not rethrown, so the caller goes on with the row as it was
            ' left.
            mEEr.Report(ex, "GridTLQT.EnEdit_DaiRongCao", "", Nothing)
        End Try
    End Sub

#End Region

End Class
