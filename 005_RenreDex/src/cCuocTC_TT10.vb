' Fills and keeps up a cost worksheet in a SpreadsheetGear workbook, with one row per material and
' a cost formula for each row. InitLoaiHinhVanChuyen must run first. It loads the slope and
' terrain factor tables and the list of groups from the CauHinh sheet, and GetLoaiHinhVanChuyen,
' RangeChanged and _FillDataRow all read them. FillData clears the work area, inserts rows and
' fills each distinct material through _FillDataRow. It restores inputs that GetCurData saved in
' CurentHM.VL_CuocTCTT10 under a key of code, name and unit. RangeChanged and CellEndEdit then
' react to edits by filling norms and factors, writing cost formulas and joining sub-row distances
' into the owning row.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports BrameNix
Imports RenreDex.mMath


Public Class cCuocTC_TT10
    Inherits cCuocTC

    ''' <summary>
    ''' Backs isCellEndEdit; this class only stores it through the property.
    ''' </summary>
    Dim _isCellEndEdit As Boolean
    ''' <summary>
    ''' Filled from CauHinh rows 3 to 15 by InitLoaiHinhVanChuyen. GetLoaiHinhVanChuyen picks
    ''' entries by fixed position, so the order of those rows matters, and a blank B cell shifts
    ''' every later entry down one place.
    ''' </summary>
    Dim LoaiHinhVanChuyens As New List(Of LoaiHinhVChuyen)
    ''' <summary>
    ''' Maps slope text to its factor, loaded from the DoDocs named range. RangeChanged and
    ''' _FillDataRow look it up by the trimmed cell text.
    ''' </summary>
    Dim DoDoc As New Collections.Hashtable
    ''' <summary>
    ''' Maps terrain text to its factor, loaded from the DiaHinhs named range and looked up the same
    ''' way as DoDoc.
    ''' </summary>
    Dim DiaHinh As New Collections.Hashtable

    ''' <summary>
    ''' Column indexes are zero-based. The cost formula, the J lock and the A–Q clear in FillData
    ''' depend on these positions.
    ''' </summary>
    Public Overrides ReadOnly Property Col_DoDoc As Integer
        Get
            ' Index 8 is column I. The properties below run one column each up to 16, column Q, so
            ' the norms M, N, O and P and the factors J and L keep those letters in the formulas.
            Return 8
        End Get
    End Property

    Public Overrides ReadOnly Property Col_DoDocHeSo As Integer
        Get
            Return 9
        End Get
    End Property

    Public Overrides ReadOnly Property Col_DiaHinh As Integer
        Get
            Return 10
        End Get
    End Property

    Public Overrides ReadOnly Property Col_DiaHinhHeSo As Integer
        Get
            Return 11
        End Get
    End Property

    Public Overrides ReadOnly Property Col_Dm_BocLen As Integer
        Get
            Return 12
        End Get
    End Property

    Public Overrides ReadOnly Property Col_Dm_BocXuong As Integer
        Get
            Return 13
        End Get
    End Property

    Public Overrides ReadOnly Property Col_Dm_10m_dau As Integer
        Get
            Return 14
        End Get
    End Property
    Public Overrides ReadOnly Property Col_Dm_10mTiep As Integer
        Get
            Return 15
        End Get
    End Property
    Public Overrides ReadOnly Property Col_TongCuoc As Integer
        Get
            Return 16
        End Get
    End Property
    Public Overrides Property isCellEndEdit As Boolean
        Get
            Return _isCellEndEdit
        End Get
        Set(value As Boolean)
            _isCellEndEdit = value
        End Set
    End Property

    ''' <summary>
    ''' Runs when a distance is entered on a row with no MSVT from index 4 on. It rebuilds the
    ''' distance formula of the owning coded row above so that it adds the distance of every
    ''' sub-row. It collects references to the edited row, to blank-MSVT rows above it down to index
    ''' 10, and to blank-MSVT rows below it until the next coded row.
    ''' </summary>
    Public Overrides Sub CellEndEdit(WBV As WorkbookView, e As CellEndEditEventArgs)
        Dim ss As String = e.RangeSelection.Text
        Dim colcucly As Object = Col_CuLy
        If e.RangeSelection.Row >= 4 AndAlso e.RangeSelection.Column = Col_CuLy AndAlso IsNothing(e.RangeSelection.Worksheet.Cells(e.RangeSelection.Row, Col_MSVT).Value) Then
            Dim dR As Integer = 10
            ' A1 references are one-based, so each zero-based row index gets 1 added.
            Dim newformula As String = String.Format("{0}{1}", ABCHex(colcucly), e.RangeSelection.Row + 1)
            Dim vtRow As Integer = 0
            Dim i As Integer
            ' Example, with c as the distance column letter: editing index 13, with index 12 blank
            ' and the owner at 11, starts with c14, adds +c13 and stops at 11 with vtRow = 11. If
            ' index 14 has a code, the lower loop adds nothing.
            For i = e.RangeSelection.Row - 1 To dR Step -1
                If Not IsNothing(e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value) AndAlso e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                    vtRow = i
                    Exit For
                Else
                    newformula = newformula & String.Format("+{0}{1}", ABCHex(colcucly), i + 1)
                End If
            Next

            For i = e.RangeSelection.Row + 1 To WBV.ActiveWorksheet.UsedRange.Rows.Count
                If Not IsNothing(e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value) AndAlso e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                    Exit For
                Else
                    newformula = newformula & String.Format("+{0}{1}", ABCHex(colcucly), i + 1)
                End If
            Next
            Dim newFormula1 As String = e.RangeSelection.Worksheet.Cells(vtRow, colcucly).Formula
            ' Keeps only the owner's own first term. LastIndexOf only tests whether any "+" is
            ' present, while IndexOf cuts at the first one. Because of this, editing again
            ' replaces the old sum instead of growing it.
            If newFormula1.LastIndexOf("+") >= 0 Then
                newFormula1 = newFormula1.Substring(0, newFormula1.IndexOf("+"))
            End If
            newFormula1 = newFormula1 & "+" & newformula
            ' A plain owner value such as 5 has no leading "=", so the result becomes =5+c14+c13
            ' in the example above.
            If Not newFormula1.StartsWith("=") Then newFormula1 = "=" & newFormula1
            e.RangeSelection.Worksheet.Cells(vtRow, colcucly).Formula = newFormula1
        End If
    End Sub

    ''' <summary>
    ''' Acts on a changed cell at index 4 or more according to its column. A group fills the norms,
    ''' a slope or terrain fills its factor, and a distance writes the cost formula into column Q.
    ''' </summary>
    Public Overrides Sub RangeChanged(WBV As WorkbookView, e As RangeChangedEventArgs)
        Dim ss As String = e.Range.Text
        If e.Range.Row >= 4 Then
            If e.Range.Column = Col_NhomHang Then
                Dim lh = ss
                ' Takes the first group whose LoaiVatLieu contains the trimmed entry, so part of a
                ' name also matches. An empty entry matches the first loaded group, because every
                ' string contains the empty string. Norms of zero or less leave their cells
                ' unchanged.
                Dim DMLH As LoaiHinhVChuyen = LoaiHinhVanChuyens.Find(Function(x) x.LoaiVatLieu.Contains(lh.Trim))
                If Not DMLH Is Nothing Then
                    If DMLH.BocXepLen > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_Dm_BocLen).Value = DMLH.BocXepLen
                    If DMLH.BocXepXuong > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_Dm_BocXuong).Value = DMLH.BocXepXuong
                    If DMLH.CuLyDau > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_Dm_10m_dau).Value = DMLH.CuLyDau
                    If DMLH.CuLyTiepTheo > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_Dm_10mTiep).Value = DMLH.CuLyTiepTheo
                End If
            ElseIf e.Range.Column = Col_DoDoc Then
                ' Text that is not in the table gives Nothing, which converts to 0. An unknown
                ' slope therefore leaves column J as it was, just as a factor of 0 does.
                Dim DoDoc1 As Double = DoDoc(ss.Trim)
                If DoDoc1 <> 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_DoDocHeSo).Value = DoDoc1
            ElseIf e.Range.Column = Col_DiaHinh Then
                ' Same rule for terrain, writing to column L.
                Dim DiaHinh1 As Double = DiaHinh(ss.Trim)
                If DiaHinh1 <> 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_DiaHinhHeSo).Value = DiaHinh1
            ElseIf e.Range.Column = Col_CuLy Then
                ' A row with no MSVT is a sub-row. Its owning material row is searched up to row
                ' index 9, and the cost formula is written only once that owner has both a unit
                ' factor and a goods group. The formula reads the distance from the current row and
                ' the norms, factors and unit factor from the owner row.
                If IsNothing(e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value) Then
                    Dim dR As Integer = 9
                    Dim newformula As String = String.Format("{0}{1}", ABCHex(Col_CuLy), e.Range.Row + 1)
                    Dim vtRow As Integer = 0
                    Dim fromRow As Integer = e.Range.Row
                    Dim toRow As Integer = e.Range.Row
                    Dim i As Integer
                    For i = e.Range.Row To dR Step -1
                        If Not IsNothing(e.Range.Worksheet.Cells(i, Col_MSVT).Value) AndAlso e.Range.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                            vtRow = i
                            Exit For
                        Else
                            fromRow = i
                        End If
                    Next

                    For i = e.Range.Row + 1 To WBV.ActiveWorksheet.UsedRange.Rows.Count
                        If Not IsNothing(e.Range.Worksheet.Cells(i, Col_MSVT).Value) AndAlso e.Range.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                            toRow = i
                            Exit For
                        End If
                    Next
                    Dim formula As String
                    formula = String.Format("SUM({0}{1}:{0}{2})", ABCHex(Col_CuLy), fromRow, toRow)
                    ' The sub-row has no unit factor or group of its own, so the owner's cells are
                    ' tested. If either is Nothing, column Q of the sub-row is left as it was.
                    If Not IsNothing(e.Range.Worksheet.Cells(vtRow, Col_HeSoQuyDoiDV).Value) AndAlso Not IsNothing(e.Range.Worksheet.Cells(vtRow, Col_NhomHang).Value) Then
                        ' With d the row's distance and, from the owner, norms M, N, O and P,
                        ' factors J and L and unit factor U, the result is H9 × (M + N + O×(J+L−1)
                        ' + (d−10)/10×P×(J+L−1)) / U. The distance term applies only when d > 10,
                        ' and the result is 0 when d ≤ 0. Example: H9 100, M 2, N 1, O 3, P 0.5, J
                        ' 1.2, L 1.1, U 1 and d 30 give 100 × (2+1+3.9+1.3) = 820. Arguments are
                        ' separated by semicolons.
                        e.Range.Worksheet.Cells(e.Range.Row, Col_TongCuoc).Formula = String.Format("=H9*IF({1}{0}>0;(({2}{9}+{3}{9}+{4}{9}+{4}{9}*({5}{9}-1)+{4}{9}*({6}{9}-1)+IF({1}{0}>10;({1}{0}-10)*{7}{9}/10+({1}{0}-10)*{7}{9}/10*({5}{9}-1)+({1}{0}-10)*{7}{9}/10*({6}{9}-1);0))/{8}{9});0)",
                                                                                                                               e.Range.Row + 1,
                                                                                                                               ABCHex(Col_CuLy),
                                                                                                                               ABCHex(Col_Dm_BocLen),
                                                                                                                               ABCHex(Col_Dm_BocXuong),
                                                                                                                               ABCHex(Col_Dm_10m_dau),
                                                                                                                               ABCHex(Col_DoDocHeSo),
                                                                                                                               ABCHex(Col_DiaHinhHeSo),
                                                                                                                               ABCHex(Col_Dm_10mTiep),
                                                                                                                               ABCHex(Col_HeSoQuyDoiDV),
                                                                                                                               vtRow + 1)
                    End If
                Else
                    ' A coded row is its own owner. It gets the same formula with every reference
                    ' on the edited row, written once that row has both a unit factor and a group.
                    If Not IsNothing(e.Range.Worksheet.Cells(e.Range.Row, Col_HeSoQuyDoiDV).Value) AndAlso Not IsNothing(e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value) Then
                        e.Range.Worksheet.Cells(e.Range.Row, Col_TongCuoc).Formula = String.Format("=H9*IF({1}{0}>0;(({2}{0}+{3}{0}+{4}{0}+{4}{0}*({5}{0}-1)+{4}{0}*({6}{0}-1)+IF({1}{0}>10;({1}{0}-10)*{7}{0}/10+({1}{0}-10)*{7}{0}/10*({5}{0}-1)+({1}{0}-10)*{7}{0}/10*({6}{0}-1);0))/{8}{0});0)",
                                                                                                                               e.Range.Row + 1,
                                                                                                                               ABCHex(Col_CuLy),
                                                                                                                               ABCHex(Col_Dm_BocLen),
                                                                                                                               ABCHex(Col_Dm_BocXuong),
                                                                                                                               ABCHex(Col_Dm_10m_dau),
                                                                                                                               ABCHex(Col_DoDocHeSo),
                                                                                                                               ABCHex(Col_DiaHinhHeSo),
                                                                                                                               ABCHex(Col_Dm_10mTiep),
                                                                                                                               ABCHex(Col_HeSoQuyDoiDV))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the sheet from the item's material data. It clears rows from index 11 on, writes
    ''' the headers, restores H9, inserts enough rows and fills one row per distinct code, name and
    ''' unit, in MSVT order.
    ''' </summary>
    Public Overrides Sub FillData(WBV As WorkbookView)
        Dim RowIndex As Integer = 11
        ' Keeps rows whose LoaiHP is VL or V, leaves out code ZV999 and group TT, and sorts the
        ' result by MSVT.
        Dim dt = CurentHM.CTVT.Data.Select("(LoaiHP='VL' OR LoaiHP='V')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")
        Dim Worksheet As IWorksheet = WBV.ActiveWorksheet
        ' This is one past the last used row as a zero-based index; A1 references add 1 to it.
        ' Columns A to Q, up to Col_TongCuoc, are cleared.
        Dim row As Integer = Worksheet.UsedRange.Row + Worksheet.UsedRange.RowCount
        'xoa may done nay
        'lam sach vung lam viec

        Dim CR As IRange = Worksheet.Range(String.Format("A{0}:Q{1}", RowIndex + 1, row + 1))
        CR.ClearComments()
        CR.ClearContents()
        CR.ClearOutline()
        ' Sheet rows 12 and 13 keep their formats, and only rows from 14 on lose them.
        Dim CR1 As IRange = Worksheet.Range(String.Format("A{0}:M{1}", RowIndex + 3, row + 1))
        CR1.Clear()
        CR1.ClearFormats()
        ' Redraws the left edge of sheet row 13 after the clearing.
        Worksheet.Range("A13:M13").Borders(BordersIndex.EdgeLeft).Color = System.Drawing.Color.Black


        Worksheet.Cells("A7").Value = BeginCTHeader & MyCT.TenCT
        Worksheet.Cells("A8").Value = BeginHMHeader & CurentHM.TenHM
        ' H9 multiplies every cost formula. Its value comes back from what GetCurData saved.
        If Not CurentHM.VL_CuocTCTT10 Is Nothing AndAlso CurentHM.VL_CuocTCTT10.ContainsKey("H9LuongNC") Then
            Worksheet.Cells("H9").Value = CurentHM.VL_CuocTCTT10("H9LuongNC")
        End If
        Dim Prev_Str As String = ""
        Dim Cur_Str As String
        Dim cnt As Integer = 0
        ' Counts distinct materials with the same test as the fill loop below, so the inserted
        ' rows match the filled rows. Sheet rows 12 and 13 take the first two materials, and each
        ' further one inserts a whole row at sheet row 13, so five materials insert three rows.
        ' Only repeats next to each other are skipped.
        For i As Integer = 0 To dt.Length - 1
            Cur_Str = dt(i)("MSVT") & "<>" & dt(i)("TenVT") & "<>" & dt(i)("DVTinh")
            If Cur_Str <> Prev_Str Then
                cnt = cnt + 1
                If cnt > 2 Then
                    Worksheet.Range.Rows("A" & (RowIndex + 2)).EntireRow.Insert(InsertShiftDirection.Right)
                End If
                Prev_Str = Cur_Str
            End If
        Next

        ' Column J holds the slope factor that code sets from the slope text.
        Worksheet.Range("J11:J200").Locked = True
        Worksheet = Nothing

        If Not dt Is Nothing AndAlso dt.Length > 0 Then
            Dim Prev_Str1 As String = ""
            Dim Cur_Str1 As String
            ' j is the serial number. RowIndex is passed by reference, so each _FillDataRow call
            ' moves it down one row from index 11.
            Dim j As Integer = 1
            For i As Integer = 0 To dt.Length - 1
                Cur_Str1 = dt(i)("MSVT") & "<>" & dt(i)("TenVT") & "<>" & dt(i)("DVTinh")
                If Cur_Str1 <> Prev_Str1 Then
                    _FillDataRow(WBV, dt(i), j, RowIndex)
                    j = j + 1
                    Prev_Str1 = Cur_Str1
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Writes one material at RowIndex. It fills defaults from the group chosen by name and unit
    ''' and replaces list validation on the group, slope and terrain cells. It then overwrites
    ''' inputs saved under the key GetCurData builds, and last sets the slope and terrain factors
    ''' from the tables.
    ''' </summary>
    Private Sub _FillDataRow(WBV As WorkbookView, DR As DataRow, STT As Integer, ByRef RowIndex As Integer)
        Dim Worksheet As IWorksheet = WBV.ActiveWorksheet
        Dim MSVT As String = Converts.ToStr(DR("MSVT"), "").Trim.ToUpper
        Dim TenVT As String = Converts.ToStr(DR("TenVT"), "").Trim
        Dim DVTinh As String = Converts.ToStr(DR("DVTinh"), "").Trim
        Dim LoaiHinhVanChuyen As LoaiHinhVChuyen = GetLoaiHinhVanChuyen(TenVT, DVTinh)

        Worksheet.Cells(RowIndex, Col_STT).Value = STT
        ' The leading apostrophe keeps the code as text in the cell.
        Worksheet.Cells(RowIndex, Col_MSVT).Value = "'" & MSVT
        Worksheet.Cells(RowIndex, Col_TenVT).Value = TenVT
        Worksheet.Cells(RowIndex, Col_DVTinh).Value = DVTinh
        ' Values of zero or less, including those of a material that matches no group, write 0.
        If LoaiHinhVanChuyen.HeSoQuyDoi > 0 Then
            Worksheet.Cells(RowIndex, Col_HeSoQuyDoiDV).Value = LoaiHinhVanChuyen.HeSoQuyDoi
        Else
            Worksheet.Cells(RowIndex, Col_HeSoQuyDoiDV).Value = 0
        End If
        Dim _CR As IRange = Worksheet.Cells(RowIndex, Col_NhomHang)
        _CR.Validation.Delete()
        ' With the Warning style, a value outside the CuocTC588s list can still be kept after the
        ' warning instead of being refused.
        _CR.Validation.Add(ValidationType.List, ValidationAlertStyle.Warning, ValidationOperator.Between, "=CuocTC588s", "")
        _CR.Value = LoaiHinhVanChuyen.LoaiVatLieu

        _CR = Worksheet.Cells(RowIndex, Col_DoDoc)
        _CR.Validation.Delete()
        _CR.Validation.Add(ValidationType.List, ValidationAlertStyle.Warning, ValidationOperator.Between, "=DoDoc", "")
        ' Defaults, which a saved entry below may replace.
        _CR.Value = "<=7°"

        _CR = Worksheet.Cells(RowIndex, Col_DiaHinh)
        _CR.Validation.Delete()
        _CR.Validation.Add(ValidationType.List, ValidationAlertStyle.Warning, ValidationOperator.Between, "=DiaHinh", "")
        _CR.Value = "không"


        If LoaiHinhVanChuyen.BocXepLen > 0 Then
            Worksheet.Cells(RowIndex, Col_Dm_BocLen).Value = LoaiHinhVanChuyen.BocXepLen
        Else
            Worksheet.Cells(RowIndex, Col_Dm_BocLen).Value = 0
        End If

        If LoaiHinhVanChuyen.BocXepXuong > 0 Then
            Worksheet.Cells(RowIndex, Col_Dm_BocXuong).Value = LoaiHinhVanChuyen.BocXepXuong
        Else
            Worksheet.Cells(RowIndex, Col_Dm_BocXuong).Value = 0
        End If

        If LoaiHinhVanChuyen.CuLyDau > 0 Then
            Worksheet.Cells(RowIndex, Col_Dm_10m_dau).Value = LoaiHinhVanChuyen.CuLyDau
        Else
            Worksheet.Cells(RowIndex, Col_Dm_10m_dau).Value = 0
        End If

        If LoaiHinhVanChuyen.CuLyTiepTheo > 0 Then
            Worksheet.Cells(RowIndex, Col_Dm_10mTiep).Value = LoaiHinhVanChuyen.CuLyTiepTheo
        Else
            Worksheet.Cells(RowIndex, Col_Dm_10mTiep).Value = 0
        End If

        ' Built the same way as in GetCurData, so a row finds its saved inputs only when its code,
        ' name and unit are all unchanged.
        Dim key As String = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & DVTinh
        If Not CurentHM.VL_CuocTCTT10 Is Nothing _
            AndAlso CurentHM.VL_CuocTCTT10.ContainsKey(key) Then
            ' GetCurData saves CuocTC588 objects. Any other entry is read as a delimited string.
            If TypeOf CurentHM.VL_CuocTCTT10(key) Is CuocTC588 Then
                Dim _CuocTC As CuocTC588 = CurentHM.VL_CuocTCTT10(key)
                Worksheet.Cells(RowIndex, Col_NhomHang).Value = _CuocTC.NhomHang
                ' A saved distance of 0 leaves the cell empty, as FillData cleared it.
                If _CuocTC.CuLy > 0 Then
                    Worksheet.Cells(RowIndex, Col_CuLy).Value = _CuocTC.CuLy
                End If


                Worksheet.Cells(RowIndex, Col_DoDoc).Value = _CuocTC.DoDoc
                Worksheet.Cells(RowIndex, Col_DiaHinh).Value = _CuocTC.DiaHinh
                If _CuocTC.HSQuyDoiDV > 0 Then
                    Worksheet.Cells(RowIndex, Col_HeSoQuyDoiDV).Value = _CuocTC.HSQuyDoiDV
                End If
                ' BocXepLen holds the raw cell value, so Nothing means the cell was empty and the
                ' group's norm stays.
                If Not (_CuocTC.BocXepLen) Is Nothing Then Worksheet.Cells(RowIndex, Col_Dm_BocLen).Value = _CuocTC.BocXepLen
            Else
                Dim ArrStr() As String
                Dim ColIndex As Integer
                ' Piece i belongs to column Col_MSVT + i. Pieces up to the unit column and
                ' formulas are skipped. Every other piece is a value and a type split by sp_iCell,
                ' and a Number is converted to a Double. This is the form that Row2Str builds.
                ArrStr = Split(CurentHM.VL_CuocTCTT10(key), ConstDefinition.sp_iDataRow)
                Dim VL() As String
                Dim val As Object
                Dim _Type As String
                For i As Integer = 0 To ArrStr.Length - 1
                    ColIndex = Col_MSVT + i
                    If ColIndex > Col_DVTinh AndAlso Not ArrStr(i).StartsWith("=") Then
                        VL = Split(ArrStr(i), ConstDefinition.sp_iCell)
                        val = VL(0)
                        _Type = VL(1)
                        If _Type = "Number" Then
                            val = Converts.ToDbl(VL(0), 0)
                        End If
                        Worksheet.Cells(RowIndex, ColIndex).Value = val
                    End If
                Next
            End If
        End If
        ' The slope and terrain factors (J, L) of the row's slope and terrain, as RangeChanged sets them.
        Worksheet.Cells(RowIndex, Col_DoDocHeSo).Value = DoDoc(Converts.ToStr(Worksheet.Cells(RowIndex, Col_DoDoc).Value, "").Trim)
        Worksheet.Cells(RowIndex, Col_DiaHinhHeSo).Value = DiaHinh(Converts.ToStr(Worksheet.Cells(RowIndex, Col_DiaHinh).Value, "").Trim)

        ' Because RowIndex is ByRef, FillData's next call writes to the next row.
        RowIndex += 1
        Worksheet = Nothing
    End Sub

    ''' <summary>
    ''' Loads the lookup tables from the CauHinh sheet. The slope and terrain tables are filled only
    ''' while they are empty, so later calls keep them. The group list is cleared and reloaded on
    ''' every call.
    ''' </summary>
    Public Overrides Sub InitLoaiHinhVanChuyen(WBV As WorkbookView)
        If (DoDoc Is Nothing) Or (DoDoc.Count = 0) Then
            Dim Worksheet As IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
            Dim _name As IRange = WBV.ActiveWorkbook.Names("DoDocs").RefersToRange
            Dim Key As Object
            Dim Value As Object
            ' Row is zero-based, so r runs over the one-based numbers of the named range's own
            ' rows. A DoDocs range at sheet rows 5 to 8 gives r = 5 to 8. Hashtable.Add throws on
            ' a repeated key in column B.
            For r As Integer = _name.Row + 1 To _name.Row + 1 + _name.RowCount - 1
                If Not (IsNothing(Worksheet.Cells(String.Format("{0}{1}", "B", r)).Value)) Then
                    Key = Worksheet.Cells(String.Format("{0}{1}", "B", r)).Value
                    Value = 0
                    ' A factor that does not parse leaves 0, which RangeChanged treats as no
                    ' factor.
                    Double.TryParse(Worksheet.Cells(String.Format("{0}{1}", "C", r)).Value, Value)
                    DoDoc.Add(Key, Value)
                End If
            Next
            Worksheet = Nothing
        End If

        If (DiaHinh Is Nothing) Or (DiaHinh.Count = 0) Then
            Dim Worksheet1 As IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
            Dim _name As IRange = WBV.ActiveWorkbook.Names("DiaHinhs").RefersToRange
            Dim Key1 As Object
            Dim Value1 As Object
            For r As Integer = _name.Row + 1 To _name.Row + 1 + _name.RowCount - 1
                ' Terrain names come from column D and their factors from column E, over the rows
                ' of DiaHinhs.
                If Not (IsNothing(Worksheet1.Cells(String.Format("{0}{1}", "D", r)).Value)) Then
                    Key1 = Worksheet1.Cells(String.Format("{0}{1}", "D", r)).Value
                    Value1 = 0
                    Double.TryParse(Worksheet1.Cells(String.Format("{0}{1}", "E", r)).Value, Value1)
                    DiaHinh.Add(Key1, Value1)
                End If
            Next
            Worksheet1 = Nothing
        End If

        LoaiHinhVanChuyens.Clear()
        Dim dm As IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
        ' Each non-blank B cell adds a group, and Double.Parse throws if a norm in columns D to G
        ' is not a number. GetLoaiHinhVanChuyen reads positions up to 11, so at least twelve
        ' groups must load.
        For r As Integer = 3 To 15
            If Not dm.Cells("B" & r).Value Is Nothing Then
                Dim VC As New LoaiHinhVChuyen
                VC.LoaiVatLieu = dm.Cells("B" & r).Value
                VC.DonVi = dm.Cells("C" & r).Value
                VC.BocXepLen = Double.Parse(dm.Cells("D" & r).Value)
                VC.BocXepXuong = Double.Parse(dm.Cells("E" & r).Value)
                VC.CuLyDau = Double.Parse(dm.Cells("F" & r).Value)
                VC.CuLyTiepTheo = Double.Parse(dm.Cells("G" & r).Value)
                LoaiHinhVanChuyens.Add(VC)
            End If
        Next
        dm = Nothing
    End Sub


    ''' <summary>
    ''' Picks a group by fixed position from words in the lowercased material name, then sets the
    ''' unit factor from the unit. Tests run in order and the first match wins. A name with "sỏi" or
    ''' "đá dăm" takes group 2 before the wider "đá" test, and "đá ốp" or "đá lát" inside the "đá"
    ''' branch moves to group 8. A name matching nothing returns a new LoaiHinhVChuyen.
    ''' </summary>
    Private Function GetLoaiHinhVanChuyen(tenVatLieu As String, donVi As String) As LoaiHinhVChuyen
        Dim loaiHinhVanChuyen As New LoaiHinhVChuyen
        If tenVatLieu.ToLower.Contains("cát") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(0)
            loaiHinhVanChuyen.HeSoQuyDoi = 1
        ElseIf tenVatLieu.ToLower.Contains("đất") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(1)
            loaiHinhVanChuyen.HeSoQuyDoi = 1
        ElseIf tenVatLieu.ToLower.Contains("sỏi") Or tenVatLieu.ToLower.Contains("đá dăm") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(2)
            loaiHinhVanChuyen.HeSoQuyDoi = 1
            If donVi.ToLower.Contains("tấn") Then
                ' The cost formula divides by HeSoQuyDoi. The sheet holds no weight per volume, so a
                ' tonne takes the group's norm as it stands, as sand or stone in any unit does.
                loaiHinhVanChuyen.HeSoQuyDoi = 1
            End If
        ElseIf tenVatLieu.ToLower.Contains("đá") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(3)
            loaiHinhVanChuyen.HeSoQuyDoi = 1
            If tenVatLieu.ToLower.Contains("đá ốp") Or tenVatLieu.ToLower.Contains("đá lát") Then
                loaiHinhVanChuyen = LoaiHinhVanChuyens(8)
                ' A unit containing viên divides by 1000, m2 divides by 100, and any other unit
                ' uses 1.
                If donVi.ToLower.Contains("viên") Then
                    loaiHinhVanChuyen.HeSoQuyDoi = 1000
                ElseIf donVi.ToLower.Contains("m2") Then
                    loaiHinhVanChuyen.HeSoQuyDoi = 100
                Else
                    loaiHinhVanChuyen.HeSoQuyDoi = 1
                End If
            End If
        ElseIf tenVatLieu.ToLower.Contains("xi măng") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(4)
            If donVi.ToLower.Contains("tấn") Then
                loaiHinhVanChuyen.HeSoQuyDoi = 1
            Else
                ' Any unit without tấn is divided by 1000.
                loaiHinhVanChuyen.HeSoQuyDoi = 1000
            End If
        ElseIf tenVatLieu.ToLower.Contains("gạch") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(5)
            ' Example: "Gạch lát 40x40" in m2 matches "gạch", moves to group 6 through "gạch lát",
            ' and gets a factor of 100.
            If tenVatLieu.ToLower.Contains("gạch ốp") Or tenVatLieu.ToLower.Contains("gạch lát") Then
                loaiHinhVanChuyen = LoaiHinhVanChuyens(6)
            End If
            If donVi.ToLower.Contains("viên") Then
                loaiHinhVanChuyen.HeSoQuyDoi = 1000
            ElseIf donVi.ToLower.Contains("m2") Then
                loaiHinhVanChuyen.HeSoQuyDoi = 100
            Else
                loaiHinhVanChuyen.HeSoQuyDoi = 1
            End If
        ElseIf tenVatLieu.ToLower.Contains("ngói") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(7)
            If donVi.ToLower.Contains("viên") Then
                loaiHinhVanChuyen.HeSoQuyDoi = 1000
            ElseIf donVi.ToLower.Contains("m2") Then
                loaiHinhVanChuyen.HeSoQuyDoi = 100
            Else
                loaiHinhVanChuyen.HeSoQuyDoi = 1
            End If
        ElseIf tenVatLieu.ToLower.Contains("sắt thép") Or tenVatLieu.ToLower.Contains("sắt") Or tenVatLieu.ToLower.Contains("thép") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(9)
            If donVi.ToLower.Contains("tấn") Then
                loaiHinhVanChuyen.HeSoQuyDoi = 1
            Else
                loaiHinhVanChuyen.HeSoQuyDoi = 1000
            End If
        ElseIf tenVatLieu.ToLower.Contains("gỗ") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(10)
            loaiHinhVanChuyen.HeSoQuyDoi = 1
        ElseIf tenVatLieu.ToLower.Contains("tre") Or tenVatLieu.ToLower.Contains("cây chống") Then
            loaiHinhVanChuyen = LoaiHinhVanChuyens(11)
            ' The factor is 100 whatever the unit.
            loaiHinhVanChuyen.HeSoQuyDoi = 100
        End If
        Return loaiHinhVanChuyen
    End Function

    ''' <summary>
    ''' Saves the sheet's inputs into a new CurentHM.VL_CuocTCTT10 for FillData to restore. H9 goes
    ''' under "H9LuongNC", and each coded row from index 11 becomes one CuocTC588 keyed by code,
    ''' name and unit. Only the group, distance, slope, terrain, unit factor and up-loading norm are
    ''' kept; _FillDataRow takes the other norms from the group again.
    ''' </summary>
    Public Overrides Sub GetCurData(WBV As WorkbookView)
        CurentHM.VL_CuocTCTT10 = New Collections.Hashtable
        Dim Worksheet As IWorksheet = WBV.ActiveWorksheet

        CurentHM.VL_CuocTCTT10.Add("H9LuongNC", Worksheet.Cells("H9").Value)

        Dim row As Integer = Worksheet.UsedRange.Row + Worksheet.UsedRange.RowCount

        If row >= 6 Then

            Dim MSVT As String
            Dim TenVT As String
            Dim DVTinh As String
            Dim Key As String
            ' Rows without MSVT, the sub-rows, are not saved. For a repeated key, the first row is
            ' kept.
            For i As Integer = 11 To row
                MSVT = Converts.ToStr(Worksheet.Cells(i, Col_MSVT).Value, "").Trim.ToUpper
                If MSVT <> "" Then
                    TenVT = Converts.ToStr(Worksheet.Cells(i, Col_TenVT).Value, "").Trim
                    DVTinh = Converts.ToStr(Worksheet.Cells(i, Col_DVTinh).Value, "").Trim

                    Key = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & DVTinh
                    Dim VL As New CuocTC588
                    VL.Key = Key
                    VL.NhomHang = Converts.ToStr(Worksheet.Cells(i, Col_NhomHang).Value, "")
                    VL.CuLy = Converts.ToDbl(Worksheet.Cells(i, Col_CuLy).Value, 0)
                    VL.DoDoc = Converts.ToStr(Worksheet.Cells(i, Col_DoDoc).Value, "").Trim
                    VL.DiaHinh = Converts.ToStr(Worksheet.Cells(i, Col_DiaHinh).Value, "").Trim
                    VL.HSQuyDoiDV = Converts.ToDbl(Worksheet.Cells(i, Col_HeSoQuyDoiDV).Value, 0)
                    ' Kept as the raw value, which is Nothing for an empty cell.
                    VL.BocXepLen = Worksheet.Cells(i, Col_Dm_BocLen).Value
                    If CurentHM.VL_CuocTCTT10.ContainsKey(Key) = False Then CurentHM.VL_CuocTCTT10.Add(Key, VL)
                End If
            Next

            Worksheet = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Joins a row's cells from col1 to col2 with sp_iDataRow. The first cell gives its formula
    ''' text and each later formula is kept as it stands. Every other cell gives its text, then
    ''' sp_iCell, then its ValueType name, using the value instead of the text for numbers. A number
    ''' cell holding 2.5 gives 2.5, sp_iCell and Number.
    ''' </summary>
    Private Function Row2Str(WS As IWorksheet, row As Integer, col1 As String, col2 As Integer) As String
        Dim Worksheet2 As IWorksheet = WS
        Dim Str As String
        Str = Worksheet2.Cells(row, col1).Formula
        Dim val As Object
        For i As Integer = col1 + 1 To col2
            val = Worksheet2.Cells(row, i).Formula
            If val.ToString.StartsWith("=") = False Then
                val = Worksheet2.Cells(row, i).Formula & ConstDefinition.sp_iCell & Worksheet2.Cells(row, i).ValueType.ToString
                If Worksheet2.Cells(row, i).ValueType = SpreadsheetGear.ValueType.Number Then
                    val = Worksheet2.Cells(row, i).Value & ConstDefinition.sp_iCell & Worksheet2.Cells(row, i).ValueType.ToString
                End If
            End If
            Str &= ConstDefinition.sp_iDataRow & val
        Next
        Return Str
    End Function

End Class
