' Supplies the editing and clipboard behaviour of a grid user control whose first five rows (0–4)
' are header rows and whose later rows are DataRow entries typed by their LoaiHP column ("NG",
' "NC", "NL", "M"). BeginEdit lays the txt_Focus text box over RangeSelected and sets _IsEditing.
' EndEdit turns the box's text into a cell value with GetCellValueFromText, writes it into the row
' and pushes it into the price stores (DGCollection.DGCollect, MyGD), then refills and redraws.
' CancelEdit only hides the box. IsReadOnlyCell decides, per row type and MyGD settings, which
' cells BeginEdit and ClearSelection may touch. GetMyGridCellFormula rebuilds the
' spreadsheet-style formula shown for the selected cell.
Imports MiraLio
Imports BrameNix
Imports RenreDex.Zendaria.EtaData

Partial Public Class GridBGCMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Background colour given to txt_Focus when BeginEdit opens it; it is not assigned in this
    ''' part of the class.
    ''' </summary>
    Friend EnableCellColor As System.Drawing.Color


#Region "cac thuoc tinh va cac ham cua child class"
    ''' <summary>
    ''' Returns the cell's stored formula when DR(col) parses into one; otherwise builds a formula
    ''' from the selected cell's row, column and LoaiHP. The built formula uses RangeSelected's row
    ''' and column, not col. Row references are RowIndex + 1, so RowIndex 7 becomes row 8 in the
    ''' formula text.
    ''' </summary>
    Friend Function GetMyGridCellFormula(ByVal DR As DataRow, ByVal col As Integer) As String
        Try
            GetMyGridCellFormula = ""
            ' A missing row gives an empty result, not an exception.
            If DR Is Nothing Then Return GetMyGridCellFormula

            Dim r As New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR(col), ""))
            GetMyGridCellFormula = r.Formula

            If GetMyGridCellFormula = "" Then
                Dim S As String = ""
                If DR Is Nothing = False Then
                    With DR
                        Dim LoaiHP As String = .Item(ColIndex_LoaiHP)
                        Dim MSVT As String = .Item(ColIndex_MSVT)
                        Dim TenVT As String = .Item(ColIndex_TenVT)

                        ' S starts as the selected cell's raw text and is only replaced in the
                        ' branches below.
                        S = .Item(RangeSelected.ColumnIndex)
                        ' Header rows get no formula; the parsed value of the text is shown
                        ' instead.
                        If RangeSelected.RowIndex <= 4 Then
                            'Không sử dụng công thức, ""
                            r = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                            r.FromStr(1, 1, S)
                            S = r.Value
                        Else
                            If RangeSelected.ColumnIndex = ColIndex_Tong Then
                                If LoaiHP = "NC" Then
                                    ' For RowIndex 7, NC gives "=F8" and NL gives "=F8*G8"; any
                                    ' other type gives no formula.
                                    S = "=F" & (RangeSelected.RowIndex + 1)
                                ElseIf LoaiHP = "NL" Then
                                    S = "=F" & (RangeSelected.RowIndex + 1) & "*G" & (RangeSelected.RowIndex + 1)
                                Else
                                    S = ""
                                End If
                            ElseIf RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                                If LoaiHP = "NC" Then
                                    With MyGD
                                        ' The "GiaGoc x " form is what EndEdit writes when a
                                        ' coefficient is typed in the HeSo column. For RowIndex 7,
                                        ' "=Iz*Jz" becomes "=I8*J8".
                                        If .CachTinhGiaHTNCLaiMay.Contains("GiaGoc x ") Then
                                            S = "=Iz*Jz".Replace("z", (RangeSelected.RowIndex + 1))
                                        ' With a "TheoGiaTBNC:" setting S keeps the raw cell text
                                        ' from above, so that text is returned unless it is empty.
                                        ElseIf .CachTinhGiaHTNCLaiMay.StartsWith("TheoGiaTBNC:") Then

                                        Else
                                            S = ""
                                            If .NC_GiaTrucTieps Is Nothing = False Then
                                                ' The lookup key is MSVT, TenVT, "công" and
                                                ' "NCLaiMay" joined by sp_iDataRow, falling back to
                                                ' the key without the last part. The stored value is
                                                ' split on ";" and its second part is used as a cell
                                                ' address on the 'Bảng tính giá NC' sheet.
                                                Dim k As String = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & "công" & ConstDefinition.sp_iDataRow & "NCLaiMay"
                                                If .NC_GiaTrucTieps.ContainsKey(k) = False Then k = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & "công"
                                                If .NC_GiaTrucTieps.ContainsKey(k) Then
                                                    Dim vs() As String = Split(Converts.ToStr(.NC_GiaTrucTieps(k), ""), ";")
                                                    If vs.Length >= 2 Then S = "='Bảng tính giá NC'!" & vs(1)
                                                End If
                                            End If
                                        End If
                                    End With
                                Else
                                    S = ""
                                End If
                            ElseIf RangeSelected.ColumnIndex = ColIndex_CLGia Then
                                S = ""
                                ' For RowIndex 7 this gives "=J8-I8".
                                If LoaiHP = "NG" Or LoaiHP = "NC" Then
                                    S = "=J" & (RangeSelected.RowIndex + 1) & "-I" & (RangeSelected.RowIndex + 1)
                                ElseIf LoaiHP = "NL" Then
                                    S = "=J" & (RangeSelected.RowIndex + 1) & "-I" & (RangeSelected.RowIndex + 1)
                                    'hao phi vat lieu
                                    Dim Ma As String = Converts.ToStr(DR("MSVT"), "")
                                    ' The default value under "hsBOG_" & MSVT must split into
                                    ' exactly three sp_iCell parts: hs, lp and tklp. A zero hs is
                                    ' treated as 1, and lp and tklp then stay 0. The plain "=J-I"
                                    ' formula is kept when all three are at their neutral values.
                                    Dim dv As String = DefaultValue("hsBOG_" & Ma, Nothing)
                                    Dim vs() As String = Split(dv, ConstDefinition.sp_iCell)
                                    If vs.Length = 3 Then
                                        Dim hs As Double = 1
                                        Dim lp As Double = 0
                                        Dim tklp As Double = 0
                                        hs = Converts.ToDbl(vs(0), 0)
                                        If hs <> 0 Then
                                            lp = Converts.ToDbl(vs(1), 0)
                                            tklp = Converts.ToDbl(vs(2), 0)
                                        Else
                                            hs = 1
                                        End If
                                        If hs <> 1 Or lp <> 0 Or tklp <> 0 Then
                                            ' Worked trace with hs 1.2, lp 0, tklp 0 and RowIndex
                                            ' 7. Substitution gives "=(J8-0-0)/1,2+0+0-I8". The
                                            ' four clean-up replacements then reduce it to
                                            ' "=(J8)/1,2-I8". Any '.' in the numbers becomes ','
                                            ' in the formula text.
                                            S = "=(J[Row]-LePhiNL-PhiLapQuyBOGNL)/HeSoChia+LePhiNL+PhiLapQuyBOGNL-I[Row]"
                                            S = S.Replace("[Row]", RangeSelected.RowIndex + 1)
                                            S = S.Replace("HeSoChia", hs.ToString.Replace(".", ","))
                                            S = S.Replace("LePhiNL", lp.ToString.Replace(".", ","))
                                            S = S.Replace("PhiLapQuyBOGNL", tklp.ToString.Replace(".", ","))
                                            S = S.Replace("-0-", "-")
                                            S = S.Replace("-0)", ")")
                                            S = S.Replace("+0+", "+")
                                            S = S.Replace("+0-", "-")
                                        End If
                                    End If
                                End If
                            ElseIf RangeSelected.ColumnIndex = ColIndex_BuGia Then
                                S = ""
                                If LoaiHP = "NC" Or LoaiHP = "NL" Then
                                    ' NC and NL rows get "=H8*K8" for RowIndex 7. An "M" row shows
                                    ' its MoreInfo text as the formula.
                                    S = "=H" & (RangeSelected.RowIndex + 1) & "*K" & (RangeSelected.RowIndex + 1)
                                ElseIf LoaiHP = "M" Then
                                    S = .Item("MoreInfo")
                                End If
                            Else
                                ' For any other column, a formula found in the cell text is
                                ' preferred over its plain value.
                                r = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                                r.FromStr(1, 1, S)
                                S = r.Formula
                                If S = "" Then
                                    S = r.Value
                                End If
                            End If
                        End If
                    End With
                End If

                ' If nothing was produced, the parsed value of DR(col) is returned so the cell
                ' still shows a number.
                If S = "" Then
                    'nhap so
                    r = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR(col), ""))
                    S = r.Value
                End If

                GetMyGridCellFormula = S
            End If
        Catch ex As Exception
            ' Any failure is reported and yields an empty string.
            mEEr.Report(ex, "GridTinhGiaNC._GetMyGridCellFormula", "", Nothing)
            Return ""
        End Try
    End Function
    Friend ReadOnly Property IsEditing() As Boolean
        Get
            Return _IsEditing
        End Get
    End Property

    ''' <summary>
    ''' Data rows are read-only by default. Header rows return False here, but BeginEdit still
    ''' refuses them. Columns up to ColIndex_DVTinh are always read-only. Each remaining editable
    ''' column is opened only for the row types listed below.
    ''' </summary>
    Friend Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        If RowIndex <= 4 Then Return False
        If ColumnIndex <= ColIndex_DVTinh Then Return True
        Dim LoaiHP As String = Converts.ToStr(DataRow(RowIndex)(ColIndex_LoaiHP), "")
        Select Case ColumnIndex
            Case ColIndex_KLDM
                If LoaiHP = "NC" Or LoaiHP = "NL" Then Return False
            Case ColIndex_NLPhu
                If LoaiHP = "NL" Then Return False
            Case ColIndex_GiaGoc
                ' Original prices of NG and NC rows can be typed only while the matching
                ' automatic-interpolation flag in MyGD is off.
                If LoaiHP = "NG" Then
                    If MyGD.TuDongNoiSuyNguyenGiaGoc = True Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf LoaiHP = "NC" Then
                    If MyGD.TuDongNoiSuyGiaGocNC = True Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    'Không khai báo giá gốc cho NL vì là không thể so sánh giá gốc của nó
                    Return True
                End If
            Case ColIndex_HeSo
                If LoaiHP = "NC" Then Return False
            Case ColIndex_GiaHT
                If LoaiHP = "NG" Then Return False
                ' The current price of an NC row is editable only under a "TheoGiaTBNC:" setting,
                ' because EndEdit stores such edits in MyGD.GiaTBs.
                If LoaiHP = "NC" AndAlso MyGD.CachTinhGiaHTNCLaiMay.StartsWith("TheoGiaTBNC:") Then Return False
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Returns False without opening the editor when there is no valid, unlocked, editable data
    ''' cell selected. With EmptyCellValue True the box keeps its current text, which CancelEdit and
    ''' EndEdit leave empty, so typing starts a fresh value.
    ''' </summary>
    Friend Function BeginEdit(Optional ByVal EmptyCellValue As Boolean = False) As Boolean
        Try
            If RangeSelected Is Nothing Then Return False
            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False
            If RangeSelected.Lock = True Then Return False
            If RangeSelected.RowIndex <= 4 Then Return False
            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

            With txt_Focus
                .ForeColor = Drawing.Color.Black
                .CharacterCasing = CharacterCasing.Normal

                ' The one-pixel offset keeps the cell's grid line visible around the box.
                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                .BackColor = EnableCellColor
                .Font = mFonts.HPFont
                Dim CellValue As Object
                If EmptyCellValue = False Then
                    CellValue = Converts.ToStr(DataRow(RangeSelected.RowIndex)(RangeSelected.ColumnIndex), "")
                    If CellValue Is Nothing Then
                        CellValue = ""
                    Else
                        CellValue = CellValue.ToString
                        Select Case RangeSelected.ColumnIndex
                            Case ColIndex_KLDM, ColIndex_NLPhu, ColIndex_GiaGoc, ColIndex_GiaHT, ColIndex_CLGia, ColIndex_BuGia
                                ' Numeric columns show their stored '.' decimal as Derchar so the
                                ' text matches the user's number format.
                                CellValue = CellValue.replace(".", Derchar)
                            Case ColIndex_HeSo
                                Dim r As MiraLio.WelroVan.Range
                                CellValue = CellValue.ToString
                                r = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(CellValue, ""))
                                ' The HeSo column shows its formula when it has one, else its
                                ' value.
                                CellValue = r.Formula
                                If CellValue = "" Then
                                    CellValue = r.Value
                                End If
                        End Select
                    End If
                    .Text = CellValue
                End If


                Dim ContentWidth As Integer
                ' The box is at least the cell width minus 1 and grows to fit the text plus 16
                ' pixels. Text is measured within a 500-pixel-wide area. For example, an 80-pixel
                ' cell holding 100-pixel text gives a 116-pixel box.
                ContentWidth = Math.Max(RangeSelected.Width - 1, gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16)
                .Width = ContentWidth
                .Height = RangeSelected.Height - 1
                If .Text <> "" Then
                    ' The caret goes to the end so typing appends to the existing text.
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If
            End With

            _IsEditing = True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.BeginEdit", "", Nothing)
        End Try
    End Function

    Friend Function CancelEdit() As Boolean
        ' The box is hidden by moving it just past the left edge rather than by changing Visible.
        txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False
        txt_Focus.Text = ""
    End Function
    ''' <summary>
    ''' Text columns and HeSo keep the raw string, and STT becomes an integer (0 if unparsable).
    ''' Every other column becomes a number, with empty or unparsable text giving 0.
    ''' </summary>
    Private Function GetCellValueFromText(ByVal txt As String, ByVal ColumnIndex As Integer) As Object
        Select Case ColumnIndex
            Case ColIndex_State, ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh
                Return txt
            Case ColIndex_STT
                Return Converts.ToInt(txt, 0)
            Case ColIndex_HeSo
                Return txt
            Case Else
                If txt = "" Then Return 0
                Return Converts.FormatedNumberToDbl(txt, 0)
        End Select
    End Function

    ''' <summary>
    ''' Returns False when no edit is open. Otherwise the save button is enabled and the box hidden
    ''' before the value is applied, so a failure below still leaves the editor closed.
    ''' </summary>
    Friend Function EndEdit() As Boolean
        If _IsEditing = False Then Return False
        ToolBar.mToolBar.EnableSaveButton(True)
        Me.txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False
        Dim s As String

        s = Trim(txt_Focus.Text)

        Dim NewValue As Object = GetCellValueFromText(txt_Focus.Text, RangeSelected.ColumnIndex)

        ' The parent machine code from PrevMayRow is the key under which norms and original prices
        ' are stored.
        Dim MSVT_Cha As String = Converts.ToStr(PrevMayRow(RangeSelected.RowIndex)("MSVT"), "")
        Dim dmvt As New ElriNia.cVatTu("")

        Dim MSVT As String
        Dim LoaiHP As String

        Dim NeedRefresh As Boolean = False
        Dim VBGiaCM As String = MyGD.VanBanTinhGiaCM
        With DataRow(RangeSelected.RowIndex)
            MSVT = Converts.ToStr(.Item(ColIndex_MSVT), "")
            LoaiHP = Converts.ToStr(.Item("LoaiHP"), "")
            ' On an NC row a HeSo entry does not change the cell. A leading "=" is stripped and
            ' the rest evaluated; if numeric, the text is stored as the price rule, e.g. typing
            ' "=2" stores "=GiaGoc x 2". A non-numeric result shows a message and leaves
            ' everything unchanged.
            If RangeSelected.ColumnIndex = ColIndex_HeSo AndAlso LoaiHP = "NC" Then
                'Hệ số dòng NC và ghi ở cột hệ số
                s = txt_Focus.Text.Trim
                If s.StartsWith("=") Then s = s.Substring(1)
                NewValue = EtaMath.mMath.TinhBieuThuc(s)
                If Checks.IsNumber(NewValue) Then
                    MyGD.CachTinhGiaHTNCLaiMay = "=GiaGoc x " & s
                    txt_Focus.Text = ""
                    FillData()
                    Me.Draw()
                    DA.Changed = True
                    Return True
                Else
                    MsgBox("Hệ số bị lỗi. Bạn vui lòng nhập lại.", MsgBoxStyle.Exclamation)
                    Return False
                End If
            End If

            ' The new value goes into the row first so TinhLaiBuGia works from it.
            .Item(RangeSelected.ColumnIndex) = NewValue
            .Item(ColIndex_Height) = 0 'để lúc vẽ mới tính lại
            TinhLaiBuGia(RangeSelected.RowIndex)
            'Định mức vật tư
            Select Case RangeSelected.ColumnIndex
                Case ColIndex_KLDM
                    ' The norm is saved only when DinhMucVT_Update reports a change. The cached
                    ' norm string for the parent machine is then cleared so it is rebuilt from the
                    ' updated norms.
                    If DGCollection.DGCollect.DinhMucVT_Update(MSVT_Cha & VBGiaCM, MSVT, NewValue, "KL") Then
                        DGCollection.DGCollect.Save("", True)
                    End If
                    Zendaria.Mays.mMays.ChuoiDinhMucMay(AppMain.MyCT, MSVT_Cha, MyGD.VanBanTinhGiaCM) = ""
                    FillData()
                Case ColIndex_NLPhu
                    If LoaiHP = "NL" Then
                        'Hao phi vat lieu
                        MyGD.getProperties.Item("HSPhu_" & MSVT, "", True) = NewValue
                        NeedRefresh = True
                    End If
                Case ColIndex_GiaGoc
                    'Neu la vat tu
                    If LoaiHP = "NG" Then
                        'cap nhat nguyen gia goc
                        DGCollection.DGCollect.VTInfos(MSVT_Cha, "NguyenGia" & _VanBanTinhGiaCM_Goc) = NewValue
                        DGCollection.DGCollect.Save("", True)
                    ElseIf LoaiHP = "NL" Then
                        ' The document-level price is always set, but the shared original price is
                        ' filled in only while it is still 0, so an existing value is not
                        ' overwritten.
                        MyGD.SpecialGia("GiaNLGoc_" & MSVT, 0) = NewValue
                        If DGCollection.DGCollect.GiaGoc(MSVT, 0, "") = 0 Then
                            DGCollection.DGCollect.GiaGoc(MSVT, 0, "") = NewValue
                            DGCollection.DGCollect.Save("", True)
                        End If
                        FillData()
                    ElseIf LoaiHP = "NC" Then
                        MyGD.SpecialGia("GiaGocThoLai_" & MSVT, 0) = NewValue

                        Dim DGNCLM As cDonGia = DGCollection.DGCollect("")
                        ' As with NL, the shared price is seeded only when it is not yet positive.
                        If DGNCLM.GiaGoc(MSVT, 0) <= 0 Then
                            DGNCLM.GiaGoc(MSVT, 0) = NewValue
                            DGNCLM.Save("")
                        End If
                        FillData()
                    End If
                Case ColIndex_GiaHT
                    'Neu la vat tu
                    If LoaiHP = "NG" Then
                        DGCollection.DGCollect.VTInfos(MSVT_Cha, "NguyenGia" & _VanBanTinhGiaCM_HT) = NewValue
                        DGCollection.DGCollect.Save("", True)
                    ElseIf LoaiHP = "NC" Then
                        ' Under "TheoGiaTBNC" the typed value replaces or adds the average price
                        ' for MSVT in MyGD.GiaTBs.
                        If CachTinhGiaHTNCLaiMay.StartsWith("TheoGiaTBNC") Then
                            With MyGD.GiaTBs
                                If .ContainsKey(MSVT) Then
                                    .Item(MSVT) = NewValue
                                Else
                                    .Add(MSVT, NewValue)
                                End If
                            End With
                        End If
                    End If
            End Select
        End With

        Me.txt_Focus.Text = ""
        ' Branches that already called FillData leave NeedRefresh False, so the data is refilled
        ' at most once more here.
        If NeedRefresh Then FillData()
        Me.Draw()
        DA.Changed = True
        Return True
    End Function

    ''' <summary>
    ''' Header rows are centred except row 2, which is right-aligned. In data rows, codes and names
    ''' go left, STT and unit are centred, and all numeric columns go right.
    ''' </summary>
    Private Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        Select Case RowIndex
            Case 0
                Return HorizontalAlignment.Center
            Case 1
                Return HorizontalAlignment.Center
            Case 2
                'Don gia tong hop
                Return HorizontalAlignment.Right
            Case 3
                Return HorizontalAlignment.Center
            Case 4
                Return HorizontalAlignment.Center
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


    ''' <summary>
    ''' Read-only cells in the selection are copied but not cleared.
    ''' </summary>
    Public Sub Cut()
        Try
            Copy()
            ClearSelection()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.Cut", "", Nothing)
        End Try
    End Sub
    Public Sub Copy()
        _Copy()
    End Sub
    ''' <summary>
    ''' While editing, only the text selected in the editor is copied. Otherwise the selection is
    ''' written as tab-separated columns and CRLF-separated rows, e.g.
    ''' "a&lt;Tab&gt;b&lt;CRLF&gt;c&lt;Tab&gt;d" for a 2×2 block. An empty result clears the
    ''' clipboard.
    ''' </summary>
    Private Sub _Copy()
        Try
            If RangeSelected Is Nothing Then Return
            If RangeSelected.RowIndex < 0 Then Return
            If RangeSelected.ColumnIndex < 0 Then Return
            If RangeSelected.RowCount < 1 Then Return
            If RangeSelected.ColumnCount < 1 Then Return

            Dim M As String = ""
            Dim s As String = ""
            If Me.IsEditing Then
                s = txt_Focus.SelectedText
            Else
                Dim i As Integer
                Dim j As Integer
                For i = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                    M = ""
                    For j = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                        M = M + (vbTab & DataRow(i)(j))
                    Next
                    ' Each piece is built with a leading separator, which these Substring calls
                    ' remove.
                    M = M.Substring(vbTab.Length)
                    s = s & ControlChars.CrLf & M
                Next
                s = s.Substring(ControlChars.CrLf.Length)
            End If
            If s = "" Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(s)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.Copy", "", Nothing)
        End Try
    End Sub

    Public Sub Paste()
        _Paste()
    End Sub
    Private Sub _Paste()
        Try
            Dim gc As String = Clipboard.GetText
            If gc = "" Then Exit Sub


            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub
            Dim StartRowIndex As Integer = RangeSelected.RowIndex
            Dim StartColIndex As Integer = RangeSelected.ColumnIndex
            If StartRowIndex < 0 Then Exit Sub
            If StartColIndex < 0 Then Exit Sub


            ' Text copied from a spreadsheet usually ends with CRLF, giving a final empty row. For
            ' example, "1<Tab>2<CRLF>3<Tab>4<CRLF>" splits into three rows, and the last one is
            ' dropped by the check below.
            Dim Rows() As String = Split(gc, ControlChars.CrLf)

            Dim Cols() As String

            Dim MaxColumns As Integer = 0

            For i As Integer = 0 To Rows.Length - 1

                Cols = Split(Rows(i), ControlChars.Tab)
                'neu chi la chep sang mot o
                MaxColumns = Math.Max(MaxColumns, Cols.Length)

                ' That trailing single-cell row is skipped when an earlier row had more than one
                ' column, or when it is empty.
                If i = Rows.Length - 1 AndAlso Cols.Length = 1 AndAlso (MaxColumns > 1 OrElse Cols(0) = "") Then
                    'Den dong cuoi thi bo qua neu chi la chep sang mot o
                    Exit For
                End If


                ' Values are written from the selected cell's top-left corner as raw strings,
                ' without GetCellValueFromText conversion or read-only checks.
                For j As Integer = 0 To Cols.Length - 1
                    'neu thuc su la chep sang cac o khac

                    DataRow(StartRowIndex + i)(StartColIndex + j) = Cols(j)
                Next
            Next
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.Paste", "", Nothing)
        End Try
    End Sub

    Public Sub ClearSelection()
        _ClearSelection()
    End Sub
    ''' <summary>
    ''' Editable text columns become "" and other editable cells 0. Because IsReadOnlyCell returns
    ''' False for rows 0–4, header cells in the selection are cleared too.
    ''' </summary>
    Private Sub _ClearSelection()
        Dim i As Integer
        Dim j As Integer
        For i = 0 To RangeSelected.RowCount - 1
            For j = 0 To RangeSelected.ColumnCount - 1
                If IsReadOnlyCell(RangeSelected.RowIndex + i, RangeSelected.ColumnIndex + j) = False Then
                    Select Case RangeSelected.ColumnIndex + j
                        Case ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh
                            DataRow(RangeSelected.RowIndex + i)(RangeSelected.ColumnIndex + j) = ""
                        Case Else
                            DataRow(RangeSelected.RowIndex + i)(RangeSelected.ColumnIndex + j) = 0
                    End Select
                End If
            Next
        Next
    End Sub
    Public Function Undo() As Boolean

    End Function
    Public Function Redo() As Boolean

    End Function


    ''' <summary>
    ''' FillData runs before Draw because drawing reads the refreshed rows.
    ''' </summary>
    Public Sub RefreshMe()
        FillData()
        Draw()
    End Sub

    ''' <summary>
    ''' Visual setup and the two combo-box lists are always done. Column layout and header ranges
    ''' are set only when AppMain.StartUpOK is True. Otherwise MeLoadOK stays False and resizing
    ''' never triggers a redraw.
    ''' </summary>
    Private Sub GridTHM_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
            CMS_Grid.Renderer = New MiraLio.clsMenuRenderer

            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow


            Me.txt_Focus.BorderStyle = BorderStyle.None
            txt_Focus.Multiline = True
            ' The editor starts hidden off the left edge, the same way CancelEdit hides it.
            txt_Focus.Left = -Me.txt_Focus.Width - 3

            Me.ucs_LuongNCs.ComboBox1.Items.AddRange(Zendaria.NhanCongs.mNhanCongs.VanbanGiaNCs_Values)
            Me.ucs_DMHaoPhi.ComboBox1.Items.AddRange(Zendaria.Mays.mMays.VanbanGiaCMs_Values)

            If AppMain.StartUpOK = False Then Exit Sub


            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

            InitHeaderRanges()

            MeLoadOK = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The two selectors are stacked at the bottom-left, just right of the row header, with
    ''' ucs_LuongNCs above ucs_DMHaoPhi. For a 400-pixel-high picture and 21-pixel controls, their
    ''' tops are 354 and 377.
    ''' </summary>
    Private Sub GridPTVT_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ucs_LuongNCs.Location = New Point(RowHeaderWidth + 2, Pic_Main.Height - 2 * ucs_LuongNCs.Height - 4)
        ucs_DMHaoPhi.Location = New Point(RowHeaderWidth + 2, Pic_Main.Height - 1 * ucs_DMHaoPhi.Height - 2)

        If MeLoadOK = False Then Exit Sub
        Draw()
    End Sub


#End Region

End Class
