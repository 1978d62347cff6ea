' Builds and maintains a transport-cost worksheet in a SpreadsheetGear workbook view. The sheet
' has one row per distinct material of the current item, norms taken from a "CauHinh" sheet, and a
' total-cost formula on each row. cCuocTC fixes the shared column layout and the handlers each
' variant must supply, and cCuocTC_588 implements them. InitLoaiHinhVanChuyen must load the norm
' list before FillData or RangeChanged index or search it. GetCurData saves entered values into
' AppMain.CurentHM.VL_CuocTC588 under a material key, and FillData reads them back with the same
' key when it rebuilds the sheet.
Imports BrameNix

''' <summary>
''' Base for a cost-sheet variant: zero-based column indices common to every variant, plus abstract
''' column indices and workbook-view handlers each variant defines.
''' </summary>
Public MustInherit Class cCuocTC
    ''' <summary>
    ''' Zero-based column indices as used by IWorksheet.Cells(row, col); the first eight columns are
    ''' the same in every variant, and Col_CuLy (7) is the last column GetCurData saves.
    ''' </summary>
    Public Col_STT As Integer = 0
    Public Col_MSVT As Integer = 1
    Public Col_TenVT As Integer = 2
    Public Col_DVTinh As Integer = 3
    Public Col_NhomHang As Integer = 4
    Public Col_HeSoQuyDoiDV As Integer = 5
    Public Col_NguonMua As Integer = 6
    Public Col_CuLy As Integer = 7

    ''' <summary>
    ''' A variant without one of these columns returns 0 here, as cCuocTC_588 does for all four.
    ''' </summary>
    Public MustOverride ReadOnly Property Col_DoDoc As Integer
    Public MustOverride ReadOnly Property Col_DoDocHeSo As Integer
    Public MustOverride ReadOnly Property Col_DiaHinh As Integer
    Public MustOverride ReadOnly Property Col_DiaHinhHeSo As Integer

    Public MustOverride ReadOnly Property Col_Dm_BocLen As Integer
    Public MustOverride ReadOnly Property Col_Dm_BocXuong As Integer
    Public MustOverride ReadOnly Property Col_Dm_10m_dau As Integer
    Public MustOverride ReadOnly Property Col_Dm_10mTiep As Integer
    Public MustOverride ReadOnly Property Col_TongCuoc As Integer

    Public MustOverride Property isCellEndEdit As Boolean
    Public MustOverride Sub CellEndEdit(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)

    Public MustOverride Sub RangeChanged(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
    Public MustOverride Sub FillData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub InitLoaiHinhVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub GetCurData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
End Class

''' <summary>
''' Variant whose norm columns follow Col_CuLy, with the total in Col_TongCuoc; FillData clears and
''' borders columns A to M, which are the thirteen columns 0 to 12.
''' </summary>
Public Class cCuocTC_588
    Inherits cCuocTC

    Private _isCellEndEdit As Boolean
    ''' <summary>
    ''' Norm entries read from rows 3 to 15 of "CauHinh" by InitLoaiHinhVanChuyen;
    ''' GetLoaiHinhVanChuyen picks entries by position, and RangeChanged searches them by name.
    ''' </summary>
    Private LoaiHinhVanChuyens As New List(Of LoaiHinhVChuyen)

    ''' <summary>
    ''' This layout has no slope or terrain columns, so each of these four returns 0.
    ''' </summary>
    Public Overrides ReadOnly Property Col_DoDoc As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Col_DoDocHeSo As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Col_DiaHinh As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Col_DiaHinhHeSo As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' The four norm columns sit right after Col_CuLy, and RangeChanged and _FillDataRow write them
    ''' by these indices.
    ''' </summary>
    Public Overrides ReadOnly Property Col_Dm_BocLen As Integer
        Get
            Return 8
        End Get
    End Property

    Public Overrides ReadOnly Property Col_Dm_BocXuong As Integer
        Get
            Return 9
        End Get
    End Property

    Public Overrides ReadOnly Property Col_Dm_10m_dau As Integer
        Get
            Return 10
        End Get
    End Property

    Public Overrides ReadOnly Property Col_Dm_10mTiep As Integer
        Get
            Return 11
        End Get
    End Property

    Public Overrides ReadOnly Property Col_TongCuoc As Integer
        Get
            Return 12
        End Get
    End Property

    Public Overrides Property isCellEndEdit() As Boolean
        Get
            Return _isCellEndEdit
        End Get
        Set(ByVal value As Boolean)
            _isCellEndEdit = value
        End Set
    End Property

    ''' <summary>
    ''' Acts only on a Col_CuLy edit at row index 4 or below that has no material code, i.e. a
    ''' sub-row under a material. The edited row and every empty-code row between the nearest
    ''' material row above and the next material row below are added to that material row's Col_CuLy
    ''' formula. Example: material at index 10 holding "3", sub-rows 11 and 12, edit at 12: the
    ''' sub-row terms are for sheet rows 13 and 12, and the cell becomes "=3+" followed by those two
    ''' terms.
    ''' </summary>
    Public Overrides Sub CellEndEdit(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)
        Dim ctext As String = e.RangeSelection.Text
        Dim colDinhMuc As Object = Col_CuLy
        If (e.RangeSelection.Row >= 4) AndAlso (e.RangeSelection.Column = Col_CuLy) AndAlso (e.RangeSelection.Worksheet.Cells(e.RangeSelection.Row, Col_MSVT).Value Is Nothing) Then
            ' Upward search stops at row index 10; if no material row is met, rowDau stays 0 and
            ' the formula goes to the first row.
            Dim rowTB As Integer = 10
            ' Cells is zero-based, so one is added to the row index to form an A1-style row
            ' number.
            Dim rng As String = String.Format("{0}{1}", mMath.ABCHex(colDinhMuc), (e.RangeSelection.Row + 1))
            Dim rowDau As Integer = 0
            ' Each empty-code row passed on the way up is appended as another term; the search
            ' stops at the first row with a non-empty code.
            For i As Integer = e.RangeSelection.Row - 1 To rowTB Step -1
                If e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                    rowDau = i
                    Exit For
                Else
                    rng = rng & String.Format("+{0}{1}", mMath.ABCHex(colDinhMuc), (i + 1))
                End If
            Next
            ' Downward search is bounded by the used range's row count and ends before the next
            ' material row.
            For i As Integer = e.RangeSelection.Row + 1 To WBV.ActiveWorksheet.UsedRange.Rows.Count
                If e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                    Exit For
                Else
                    rng = rng + String.Format("+{0}{1}", mMath.ABCHex(colDinhMuc), (i + 1))
                End If
            Next

            ' Only the part before the first "+" is kept, so editing again replaces the earlier
            ' sub-row terms rather than adding them twice; a constant without "=" gets one
            ' prefixed below.
            Dim strFormula As String = e.RangeSelection.Worksheet.Cells(rowDau, colDinhMuc).Formula
            If strFormula.LastIndexOf("+") >= 0 Then
                strFormula = strFormula.Substring(0, strFormula.IndexOf("+"))
            End If
            strFormula = strFormula + "+" + rng
            If Not strFormula.StartsWith("=") Then strFormula = "=" & strFormula
            e.RangeSelection.Worksheet.Cells(rowDau, colDinhMuc).Formula = strFormula
        End If
    End Sub
    ''' <summary>
    ''' Handles changes at row index 4 or below: a new Col_NhomHang pulls norms from the loaded
    ''' list, and a Col_CuLy change rewrites the Col_TongCuoc formula of the owning material row.
    ''' </summary>
    Public Overrides Sub RangeChanged(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
        Dim ctext As String = e.Range.Text
        If (e.Range.Row >= 4) Then
            If (e.Range.Column = Col_NhomHang) Then
                ' The first entry whose LoaiVatLieu contains the trimmed text is used; only
                ' positive norms are written, so a zero in "CauHinh" leaves the cell as it was.
                Dim loaiHinh As LoaiHinhVChuyen = Me.LoaiHinhVanChuyens.Find(Function(x) x.LoaiVatLieu.Contains(ctext.Trim))
                If loaiHinh IsNot Nothing Then
                    If loaiHinh.BocXepLen > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Me.Col_Dm_BocLen).Value = loaiHinh.BocXepLen
                    If loaiHinh.BocXepXuong > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Me.Col_Dm_BocXuong).Value = loaiHinh.BocXepXuong
                    If loaiHinh.CuLyDau > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Me.Col_Dm_10m_dau).Value = loaiHinh.CuLyDau
                    If loaiHinh.CuLyTiepTheo > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Me.Col_Dm_10mTiep).Value = loaiHinh.CuLyTiepTheo
                End If
            ElseIf (e.Range.Column = Col_CuLy) Then
                ' An empty material code marks a sub-row, whose distance counts toward the
                ' material row above it.
                If e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing Then
                    Dim rowTB As Integer = 9
                    Dim rng As String = String.Format("{0}{1}", mMath.ABCHex(Col_CuLy), (e.Range.Row + 1))
                    Dim rowDau As Integer = 0
                    Dim rowFirst As Integer = e.Range.Row
                    Dim rowEnd As Integer = e.Range.Row + 1
                    ' The upward scan starts at the edited row itself and stops at index 9;
                    ' rowFirst ends at the topmost empty-code row passed.
                    For i As Integer = e.Range.Row To rowTB Step -1
                        If e.Range.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso e.Range.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                            rowDau = i
                            Exit For
                        Else
                            rowFirst = i
                        End If
                    Next
                    ' rowEnd becomes the index of the next material row; if none is found it stays
                    ' at the edited row plus one.
                    For i As Integer = e.Range.Row + 1 To WBV.ActiveWorksheet.UsedRange.Rows.Count
                        If e.Range.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso e.Range.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                            rowEnd = i
                            Exit For
                        End If
                    Next
                    ' Indices are used as one-based numbers, so the range starts one sheet row
                    ' above rowFirst and ends at the row above rowEnd. Example: material at index
                    ' 10, sub-rows 11 and 12, next material 13, edit at 12: rowFirst 11 and rowEnd
                    ' 13 give sheet rows 11 to 13, the material row and both sub-rows.
                    rng = String.Format("SUM({0}{1}:{0}{2})", mMath.ABCHex(Col_CuLy), rowFirst, rowEnd)
                    ' The formula multiplies H9 by the sum of Col_Dm_BocLen, Col_Dm_BocXuong and
                    ' Col_Dm_10m_dau plus (distance−10)/10 × Col_Dm_10mTiep when distance exceeds
                    ' 10, then divides by Col_HeSoQuyDoiDV. Example: H9 100, norms 2, 3, 4, 1,
                    ' factor 1, distance 35 give 100×(2+3+4+2.5)/1 = 1150. Arguments are separated
                    ' by ";".
                    If e.Range.Worksheet.Cells(rowDau, Col_HeSoQuyDoiDV).Value IsNot Nothing AndAlso e.Range.Worksheet.Cells(rowDau, Col_NhomHang).Value IsNot Nothing Then
                        e.Range.Worksheet.Cells(rowDau, Col_TongCuoc).Formula = String.Format("=H9*({1}{0}+{2}{0}+{3}{0}+IF({4}>10;({4}-10)*{5}{0}/10;0))/{6}{0}", _
                            rowDau + 1, _
                            mMath.ABCHex(Col_Dm_BocLen), mMath.ABCHex(Col_Dm_BocXuong), mMath.ABCHex(Col_Dm_10m_dau), rng, mMath.ABCHex(Col_Dm_10mTiep), mMath.ABCHex(Col_HeSoQuyDoiDV))
                    End If
                Else
                    ' A material row uses only its own Col_CuLy, and the IF makes the total 0 when
                    ' that distance is not positive.
                    If e.Range.Worksheet.Cells(e.Range.Row, Col_HeSoQuyDoiDV).Value IsNot Nothing AndAlso e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value IsNot Nothing Then
                        e.Range.Worksheet.Cells(e.Range.Row, Col_TongCuoc).Formula = String.Format("=H9*IF({4}{0}>0;(({1}{0}+{2}{0}+{3}{0}+IF({4}{0}>10;({4}{0}-10)*{5}{0}/10;0))/{6}{0});0)", _
                            e.Range.Row + 1, _
                            mMath.ABCHex(Col_Dm_BocLen), mMath.ABCHex(Col_Dm_BocXuong), mMath.ABCHex(Col_Dm_10m_dau), mMath.ABCHex(Col_CuLy), mMath.ABCHex(Col_Dm_10mTiep), mMath.ABCHex(Col_HeSoQuyDoiDV))
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the sheet from the current item's material rows, ordered by MSVT. The first pass
    ''' inserts enough rows, and the second writes one row per distinct code, name and unit,
    ''' starting at row index 11.
    ''' </summary>
    Public Overrides Sub FillData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        Dim myRowStart As Integer = 11
        Dim lVatLieu() As DataRow = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")
        Dim WS_Import As SpreadsheetGear.IWorksheet = WBV.ActiveWorksheet
        ' dung Code Clear Sheet để giảm bộ nhớ đệm của workbook, giảm dung lượng
        Dim u_Row_Start As Integer = myRowStart
        ' UsedRange.Row is zero-based, so adding RowCount gives the one-based number of the last
        ' used row.
        Dim u_Row_End As Integer = WS_Import.UsedRange.Row + WS_Import.UsedRange.RowCount
        ' Sheet rows 12 and 13 (indices 11 and 12) only lose contents, keeping their formats as
        ' the first two material rows; everything from row 14 down is fully cleared.
        Dim rg As SpreadsheetGear.IRange = WS_Import.Range(String.Concat("A", u_Row_Start + 1, ":", "M", u_Row_End + 1)) ' chi Clear cac o bat dau dong Bat dau + 1
        rg.ClearComments()
        rg.ClearContents()
        rg.ClearOutline()
        rg = WS_Import.Range(String.Concat("A", u_Row_Start + 3, ":", "M", u_Row_End + 1))
        rg.Clear()
        rg.ClearFormats()
        WS_Import.Range("A13:M13").Borders(SpreadsheetGear.BordersIndex.EdgeBottom).Color = Drawing.Color.Black

        WS_Import.Cells("A7").Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
        WS_Import.Cells("A8").Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
        If AppMain.CurentHM.VL_CuocTC588 IsNot Nothing AndAlso AppMain.CurentHM.VL_CuocTC588.ContainsKey("H9LuongNC") Then
            ' H9 is the cell every Col_TongCuoc formula multiplies by; it is restored from the
            ' value GetCurData saved.
            WS_Import.Cells("H9").Value = AppMain.CurentHM.VL_CuocTC588.Item("H9LuongNC")
        End If
        Dim strVT1 As String = ""
        Dim strVT2 As String
        Dim iCount As Integer = 0
        ' Only consecutive rows with the same code, name and unit count once; each distinct
        ' material past the second inserts a whole row at sheet row 13, so the formatted block
        ' grows to fit. The key here must match the one in the writing pass below, or rows and
        ' materials will not line up.
        For i As Integer = 0 To lVatLieu.Length - 1
            strVT2 = lVatLieu(i)("MSVT") & "<>" & lVatLieu(i)("TenVT") & "<>" & lVatLieu(i)("DVTinh")
            If (strVT2 <> strVT1) Then
                iCount += 1
                If (iCount > 2) Then
                    WS_Import.Range.Rows(String.Concat("A", myRowStart + 2)).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                End If
                strVT1 = strVT2
            End If
        Next
        WS_Import.Range("J11:J200").Locked = True
        WS_Import = Nothing
        If lVatLieu IsNot Nothing AndAlso lVatLieu.Length > 0 Then
            strVT1 = ""
            Dim iSTT As Integer = 1
            For i As Integer = 0 To lVatLieu.Length - 1
                strVT2 = lVatLieu(i)("MSVT") & "<>" & lVatLieu(i)("TenVT") & "<>" & lVatLieu(i)("DVTinh")
                If (strVT2 <> strVT1) Then
                    ' myRowStart is passed ByRef and advanced by _FillDataRow, so each call writes
                    ' the next row.
                    _FillDataRow(WBV, lVatLieu(i), iSTT, myRowStart)
                    iSTT += 1
                    strVT1 = strVT2
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes one material row at RowIndex. Norms and the conversion factor come from
    ''' GetLoaiHinhVanChuyen, with non-positive values written as 0; saved user values then
    ''' overwrite Col_NhomHang to Col_CuLy. RowIndex is then advanced.
    ''' </summary>
    Private Sub _FillDataRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer)
        Dim WS As SpreadsheetGear.IWorksheet = WBV.ActiveWorksheet

        Dim MSVT As String = Converts.ToStr(DR("MSVT"), "").Trim.ToUpper
        Dim TenVT As String = Converts.ToStr(DR("TenVT"), "").Trim
        Dim DVT As String = Converts.ToStr(DR("DVTinh"), "").Trim
        Dim loaiHinh As LoaiHinhVChuyen = GetLoaiHinhVanChuyen(TenVT, DVT)

        WS.Cells(RowIndex, Me.Col_STT).Value = STT
        WS.Cells(RowIndex, Me.Col_MSVT).Value = "'" & MSVT
        WS.Cells(RowIndex, Me.Col_TenVT).Value = TenVT
        WS.Cells(RowIndex, Me.Col_DVTinh).Value = DVT
        If loaiHinh.HeSoQuyDoi > 0 Then
            WS.Cells(RowIndex, Me.Col_HeSoQuyDoiDV).Value = loaiHinh.HeSoQuyDoi
        Else
            WS.Cells(RowIndex, Me.Col_HeSoQuyDoiDV).Value = 0
        End If
        With WS.Cells(RowIndex, Me.Col_NhomHang)
            .Validation.Delete()
            ' The group cell is limited to a list from the workbook name "CuocTC588s", and it
            ' starts at the matched entry's LoaiVatLieu, or Nothing when no name rule matched.
            .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between, "=CuocTC588s", "")
            .Value = loaiHinh.LoaiVatLieu
        End With
        If loaiHinh.BocXepLen > 0 Then
            WS.Cells(RowIndex, Me.Col_Dm_BocLen).Value = loaiHinh.BocXepLen
        Else
            WS.Cells(RowIndex, Me.Col_Dm_BocLen).Value = 0
        End If

        If loaiHinh.BocXepXuong > 0 Then
            WS.Cells(RowIndex, Me.Col_Dm_BocXuong).Value = loaiHinh.BocXepXuong
        Else
            WS.Cells(RowIndex, Me.Col_Dm_BocXuong).Value = 0
        End If

        If loaiHinh.CuLyDau > 0 Then
            WS.Cells(RowIndex, Me.Col_Dm_10m_dau).Value = loaiHinh.CuLyDau
        Else
            WS.Cells(RowIndex, Me.Col_Dm_10m_dau).Value = 0
        End If

        If loaiHinh.CuLyTiepTheo > 0 Then
            WS.Cells(RowIndex, Me.Col_Dm_10mTiep).Value = loaiHinh.CuLyTiepTheo
        Else
            WS.Cells(RowIndex, Me.Col_Dm_10mTiep).Value = 0
        End If

        ' Same key layout as GetCurData builds, so saved rows find their material again.
        Dim strKey As String = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & DVT
        If AppMain.CurentHM.VL_CuocTC588 IsNot Nothing AndAlso AppMain.CurentHM.VL_CuocTC588.ContainsKey(strKey) Then
            Dim lstData() As String = Split(AppMain.CurentHM.VL_CuocTC588.Item(strKey), ConstDefinition.sp_iDataRow)
            Dim ColIndex As Integer
            Dim fData() As String
            Dim ValData
            ' Element j of the saved string belongs to column Col_MSVT + j; code, name and unit (j
            ' 0 to 2) are skipped, as are saved formulas. Each element is value and ValueType name
            ' split by sp_iCell, and only "Number" is turned back into a Double.
            For j As Integer = 0 To lstData.Length - 1
                ColIndex = Me.Col_MSVT + j
                If ColIndex > Me.Col_DVTinh Then
                    ' Chi lay tu cot bat dau nhap lieu -> bo qua du lieu bat dau bang =
                    If Not lstData(j).StartsWith("=") Then
                        fData = Split(lstData(j), ConstDefinition.sp_iCell)
                        ValData = fData(0) ' lstData(j) -> Value
                        Select Case fData(1)
                            Case "Number"
                                ValData = Converts.ToDbl(fData(0), 0)
                        End Select
                        WS.Cells(RowIndex, ColIndex).Value = ValData
                    End If
                End If
            Next
        End If
        RowIndex += 1
        WS = Nothing
    End Sub

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Must run before FillData or RangeChanged: it reloads the list from sheet rows 3 to 15 of
    ''' "CauHinh", skipping rows whose column B is empty. Columns B and C give name and unit, and D
    ''' to G give the four norms as Doubles.
    ''' </summary>
    Public Overrides Sub InitLoaiHinhVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        LoaiHinhVanChuyens.Clear()
        Dim WS As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
        Dim R_Index As Integer = 3
        Do
            If WS.Cells("B" & R_Index).Value IsNot Nothing Then
                Dim loaiHinh As LoaiHinhVChuyen = New LoaiHinhVChuyen
                loaiHinh.LoaiVatLieu = WS.Cells("B" & R_Index).Value
                loaiHinh.DonVi = WS.Cells("C" & R_Index).Value
                loaiHinh.BocXepLen = Double.Parse(WS.Cells("D" & R_Index).Value)
                loaiHinh.BocXepXuong = Double.Parse(WS.Cells("E" & R_Index).Value)
                loaiHinh.CuLyDau = Double.Parse(WS.Cells("F" & R_Index).Value)
                loaiHinh.CuLyTiepTheo = Double.Parse(WS.Cells("G" & R_Index).Value)
                Me.LoaiHinhVanChuyens.Add(loaiHinh)
            End If
            R_Index += 1
        Loop Until R_Index > 15
        WS = Nothing
    End Sub

    ''' <summary>
    ''' Picks a norm entry by keywords in the lower-cased name, mostly looking only at its first ten
    ''' characters, and sets the unit conversion factor from the unit text. Order matters: "sỏi" and
    ''' "đá dăm" are tested before plain "đá". Example: "Gạch lát 40x40" in "m2" gives entry 6 with
    ''' factor 100, and "Xi măng PC40" in "kg" gives entry 4 with factor 1000. No match returns a
    ''' new entry with all zeros.
    ''' </summary>
    Private Function GetLoaiHinhVanChuyen(ByVal tenVatLieu As String, ByVal donVi As String) As LoaiHinhVChuyen
        Dim loaiHinh As New LoaiHinhVChuyen
        Dim len As Integer = 10
        If tenVatLieu.Length < len Then
            len = tenVatLieu.Length
        End If
        If tenVatLieu.Substring(0, len).ToLower.Contains("cát") Then
            ' The fixed positions 0 to 11 require the list to hold at least twelve entries in
            ' "CauHinh" order. The entry returned is the list item itself, and every matching
            ' branch sets its HeSoQuyDoi.
            loaiHinh = Me.LoaiHinhVanChuyens(0)
            loaiHinh.HeSoQuyDoi = 1
        ElseIf tenVatLieu.Substring(0, len).ToLower.Contains("đất") Then
            loaiHinh = Me.LoaiHinhVanChuyens(1)
            loaiHinh.HeSoQuyDoi = 1
        ElseIf tenVatLieu.Substring(0, len).ToLower.Contains("sỏi") Or tenVatLieu.Substring(0, len).ToLower.Contains("đá dăm") Then
            loaiHinh = Me.LoaiHinhVanChuyens(2)
            loaiHinh.HeSoQuyDoi = 1
            ' The norm for this group is per unit of volume. The sheet holds no weight per volume,
            ' so a unit in tonnes takes the norm as it stands, as sand or stone in any unit does.
            If donVi.ToLower.Contains("tấn") Then loaiHinh.HeSoQuyDoi = 1
        ElseIf tenVatLieu.Substring(0, len).ToLower.Contains("đá") Then
            loaiHinh = Me.LoaiHinhVanChuyens(3)
            loaiHinh.HeSoQuyDoi = 1
            If tenVatLieu.ToLower.Contains("đá ốp") Or tenVatLieu.ToLower.Contains("đá lát") Then
                loaiHinh = Me.LoaiHinhVanChuyens(8)
                If donVi.ToLower.Contains("viên") Then
                    loaiHinh.HeSoQuyDoi = 1000
                ElseIf donVi.ToLower.Contains("m2") Then
                    loaiHinh.HeSoQuyDoi = 100
                Else
                    loaiHinh.HeSoQuyDoi = 1
                End If
            End If
        ElseIf tenVatLieu.ToLower.Contains("xi măng") Then
            loaiHinh = Me.LoaiHinhVanChuyens(4)
            If donVi.ToLower.Contains("tấn") Then
                loaiHinh.HeSoQuyDoi = 1
            Else
                loaiHinh.HeSoQuyDoi = 1000
            End If
        ElseIf tenVatLieu.Substring(0, len).ToLower.Contains("gạch") Then
            loaiHinh = Me.LoaiHinhVanChuyens(5)
            If tenVatLieu.ToLower.Contains("gạch ốp") Or tenVatLieu.ToLower.Contains("gạch lát") Then
                loaiHinh = Me.LoaiHinhVanChuyens(6)
            End If
            If donVi.ToLower.Contains("viên") Then
                loaiHinh.HeSoQuyDoi = 1000
            ElseIf donVi.ToLower.Contains("m2") Then
                loaiHinh.HeSoQuyDoi = 100
            Else
                loaiHinh.HeSoQuyDoi = 1
            End If
        ElseIf tenVatLieu.Substring(0, len).ToLower.Contains("ngói") Then
            loaiHinh = Me.LoaiHinhVanChuyens(7)
            If donVi.ToLower.Contains("viên") Then
                loaiHinh.HeSoQuyDoi = 1000
            ElseIf donVi.ToLower.Contains("m2") Then
                loaiHinh.HeSoQuyDoi = 100
            Else
                loaiHinh.HeSoQuyDoi = 1
            End If
        ElseIf tenVatLieu.Substring(0, len).ToLower.Contains("sắt thép") Or _
            tenVatLieu.Substring(0, len).ToLower.Contains("sắt") Or _
            tenVatLieu.Substring(0, len).ToLower.Contains("thép") Then
            loaiHinh = Me.LoaiHinhVanChuyens(9)
            If donVi.ToLower.Contains("tấn") Then
                loaiHinh.HeSoQuyDoi = 1
            Else
                loaiHinh.HeSoQuyDoi = 1000
            End If
        ElseIf tenVatLieu.Substring(0, len).ToLower.Contains("gỗ") Then
            loaiHinh = Me.LoaiHinhVanChuyens(10)
            loaiHinh.HeSoQuyDoi = 1
        ElseIf tenVatLieu.Substring(0, len).ToLower.Contains("tre") Or _
            tenVatLieu.Substring(0, len).ToLower.Contains("cây chống") Then
            loaiHinh = Me.LoaiHinhVanChuyens(11)
            loaiHinh.HeSoQuyDoi = 100
        End If
        Return loaiHinh
    End Function

    ''' <summary>
    ''' Replaces the saved-value table for the current item with H9 under "H9LuongNC" and one string
    ''' per row from index 6 down that has a material code. Rows without a code are not stored. The
    ''' first row with a given code, name and unit wins.
    ''' </summary>
    Public Overrides Sub GetCurData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        AppMain.CurentHM.VL_CuocTC588 = New Hashtable
        Dim WS As SpreadsheetGear.IWorksheet = WBV.ActiveWorksheet
        AppMain.CurentHM.VL_CuocTC588.Add("H9LuongNC", WS.Cells("H9").Value)

        Dim rR2 As Integer = WS.UsedRange.Row + WS.UsedRange.RowCount
        If (rR2 >= 6) Then
            Dim VatTu_MSVT As String, VatTu_Ten As String, VatTu_DVT As String
            Dim objKey As String, strData As String
            For R_Index As Integer = 6 To rR2
                VatTu_MSVT = Converts.ToStr(WS.Cells(R_Index, Me.Col_MSVT).Value, "").Trim.ToUpper
                If VatTu_MSVT <> "" Then
                    VatTu_Ten = Converts.ToStr(WS.Cells(R_Index, Me.Col_TenVT).Value, "").Trim
                    VatTu_DVT = Converts.ToStr(WS.Cells(R_Index, Me.Col_DVTinh).Value, "").Trim
                    objKey = VatTu_MSVT & ConstDefinition.sp_iDataRow & VatTu_Ten & ConstDefinition.sp_iDataRow & VatTu_DVT
                    ' Columns Col_MSVT to Col_CuLy are stored; norm and total columns are not
                    ' saved, because FillData rebuilds them from the norm list.
                    strData = Row2Str(WBV.ActiveWorksheet, R_Index, Me.Col_MSVT, Me.Col_CuLy)

                    If Not AppMain.CurentHM.VL_CuocTC588.ContainsKey(objKey) Then
                        AppMain.CurentHM.VL_CuocTC588.Add(objKey, strData)
                    End If
                End If
            Next
            WS = Nothing
        End If
    End Sub

    ' Lay data cho dong
    Private Function Row2Str(ByVal WS As SpreadsheetGear.IWorksheet, ByVal row As Integer, ByVal col1 As String, ByVal col2 As Integer) As String
        Dim rowstr As String = WS.Cells(row, col1).Formula
        Dim col1Next As Integer = col1 + 1
        Dim cellData As Object
        For cIndex As Integer = col1Next To col2
            cellData = WS.Cells(row, cIndex).Formula
            If Not cellData.ToString.StartsWith("=") Then
                cellData = String.Concat(WS.Cells(row, cIndex).Formula, ConstDefinition.sp_iCell, WS.Cells(row, cIndex).ValueType.ToString) ' Tao Fomula [Value] Typ
                If WS.Cells(row, cIndex).ValueType = SpreadsheetGear.ValueType.Number Then
                    cellData = WS.Cells(row, cIndex).Value & ConstDefinition.sp_iCell & WS.Cells(row, cIndex).ValueType.ToString
                End If
            End If

            rowstr = String.Concat(rowstr, ConstDefinition.sp_iDataRow, cellData)
        Next
        Return rowstr
    End Function

End Class

''' <summary>
''' One norm row from "CauHinh": LoaiVatLieu is the name RangeChanged searches, and the four Doubles
''' are its columns D to G. HeSoQuyDoi is never read from the sheet and is set only by
''' GetLoaiHinhVanChuyen.
''' </summary>
Friend Class LoaiHinhVChuyen
    Public Property LoaiVatLieu As String
    Public Property DonVi As String
    Public Property HeSoQuyDoi As Double
    Public Property BocXepLen As Double
    Public Property BocXepXuong As Double
    Public Property CuLyDau As Double
    Public Property CuLyTiepTheo As Double
End Class
