' Builds and maintains a SpreadsheetGear haulage-cost sheet for the current work item's materials,
' supplying the column layout and edit handlers that cCuocTC leaves open. InitLoaiHinhVanChuyen
' has to run first. It loads the slope and terrain factor tables and the list of material-group
' norms from the CauHinh sheet, which GetLoaiHinhVanChuyen, _FillDataRow and RangeChanged all
' read, and GetLoaiHinhVanChuyen indexes that list by position. FillData clears the sheet, inserts
' one row per distinct material and fills each row with norms, dropdowns and any values saved
' earlier in AppMain.CurentHM.VL_CuocTCTT10. While the user edits, RangeChanged refills norms and
' factors and writes the cost formula, and CellEndEdit folds sub-row distances into the material
' row. GetCurData reads the rows back into VL_CuocTCTT10 under the same key that FillData looks
' up.
Imports System.Collections.Generic
Imports BrameNix
Imports BrameNix.cls
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Public Class cCuocTC_TT12
    Inherits cCuocTC

    ''' <summary>
    ''' Backing value for isCellEndEdit; nothing else in this class reads it.
    ''' </summary>
    Dim _isCellEndEdit As Boolean

    ''' <summary>
    ''' Norm rows read from CauHinh rows 3 to 15 and rebuilt on every InitLoaiHinhVanChuyen call.
    ''' GetLoaiHinhVanChuyen picks entries by position 0 to 11, and RangeChanged picks them by group
    ''' name.
    ''' </summary>
    Dim LoaiHinhVanChuyens As New List(Of LoaiHinhVChuyen)
    ''' <summary>
    ''' Maps a slope label to its factor and is loaded once from the DoDocs range. A label missing
    ''' from the table reads back as Nothing: RangeChanged turns that into 0, while _FillDataRow
    ''' writes it as an empty cell.
    ''' </summary>
    Dim DoDoc As New Hashtable
    ''' <summary>
    ''' Maps a terrain label to its factor, is loaded once from the DiaHinhs range and is read the
    ''' same way as DoDoc.
    ''' </summary>
    Dim DiaHinh As New Hashtable

    Public Overrides ReadOnly Property Col_DoDoc As Integer
        Get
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

    ''' <summary>
    ''' The flag is only stored; CellEndEdit and RangeChanged do not consult it.
    ''' </summary>
    Public Overrides Property isCellEndEdit() As Boolean
        Get
            Return _isCellEndEdit
        End Get
        Set(ByVal Value As Boolean)
            _isCellEndEdit = Value
        End Set
    End Property

    ''' <summary>
    ''' When a distance is typed on an uncoded sub-row (sheet row 5 or below), rewrites the distance
    ''' cell of the material row that owns it as that row's own first term plus every sub-row
    ''' between it and the next coded row. Example: the material row at index 11 holds 5, the
    ''' sub-rows are 12 (the edited one) and 13, and the next code sits at 14. The sum is then
    ''' X13+X14 and the material cell becomes =5+X13+X14, where X is the column's letter.
    ''' </summary>
    Public Overrides Sub CellEndEdit(WBV As WorkbookView, ByVal e As CellEndEditEventArgs)
        Dim CurVal = e.RangeSelection.Text

        If e.RangeSelection.Row >= 4 AndAlso e.RangeSelection.Column = Col_CuLy Then
            ' kiểm tra nếu đang lặp
            If e.RangeSelection.Worksheet.Cells(e.RangeSelection.Row, Col_MSVT).Value Is Nothing Then

                Dim ColY As Object = Col_CuLy
                ' The upward search stops at index 10, the row just above index 11, which is where
                ' FillData writes the first material.
                Dim DongDau As Integer = 10

                ' Cells are zero-based, so row + 1 is the A1 row number of the edited cell, and
                ' the sum starts with it.
                Dim StartFormullaMul1 = String.Format("{0}{1}", mMath.ABCHex(ColY), (e.RangeSelection.Row + 1))
                Dim RowHaveFormula As Integer = 0
                ' Walks up from the row above and adds each uncoded row to the sum until it meets
                ' the first coded row, which is the material row that receives the formula.
                For i As Int32 = (e.RangeSelection.Row - 1) To DongDau Step -1
                    If e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                        RowHaveFormula = i
                        Exit For
                    Else
                        StartFormullaMul1 &= String.Format("+{0}{1}", mMath.ABCHex(ColY), (i + 1))
                    End If
                Next

                ' Walks down to the end of the used range and adds uncoded rows until the next
                ' material row, so sub-rows below the edited one are counted too.
                For i As Int32 = (e.RangeSelection.Row + 1) To WBV.ActiveWorksheet.UsedRange.Rows.Count

                    If e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                        Exit For
                    Else
                        StartFormullaMul1 &= String.Format("+{0}{1}", mMath.ABCHex(ColY), (i + 1))
                    End If
                Next

                Dim TienCong = e.RangeSelection.Worksheet.Cells(RowHaveFormula, ColY).Formula

                ' Keeps only the text before the first +, which is the material row's own term. A
                ' repeat edit therefore rebuilds the same sum instead of appending it twice, and
                ' the own term must not contain a + itself.
                If TienCong.LastIndexOf("+") >= 0 Then TienCong = TienCong.Substring(0, TienCong.IndexOf("+"))

                TienCong &= "+" & StartFormullaMul1
                ' A plain value such as 5 reads back without =, so it is added here to make the
                ' text a formula.
                If Not TienCong.StartsWith("=") Then TienCong = "=" & TienCong

                e.RangeSelection.Worksheet.Cells(RowHaveFormula, ColY).Formula = TienCong
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles a changed cell at index 4 or below according to its column. A material group refills
    ''' the four norms, a slope or terrain label refills its factor, and a distance writes the cost
    ''' formula into Col_TongCuoc on the changed row.
    ''' </summary>
    Public Overrides Sub RangeChanged(WBV As WorkbookView, ByVal e As RangeChangedEventArgs)
        Dim Val = e.Range.Text

        If e.Range.Row >= 4 Then
            If e.Range.Column = Col_NhomHang Then
                ' Finds the first group whose name contains the typed text, which is not an exact
                ' match. A blank entry trims to "", which every name contains, so it picks the
                ' first group. Norms of 0 are not written, so the old values stay.
                Dim LoaiHinhVanChuyen = LoaiHinhVanChuyens.Find(Function(x) x.LoaiVatLieu.Contains(Val.Trim))
                If LoaiHinhVanChuyen IsNot Nothing Then
                    If LoaiHinhVanChuyen.BocXepLen > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_Dm_BocLen).Value = LoaiHinhVanChuyen.BocXepLen

                    If LoaiHinhVanChuyen.BocXepXuong > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_Dm_BocXuong).Value = LoaiHinhVanChuyen.BocXepXuong
                    If LoaiHinhVanChuyen.CuLyDau > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_Dm_10m_dau).Value = LoaiHinhVanChuyen.CuLyDau
                    If LoaiHinhVanChuyen.CuLyTiepTheo > 0 Then e.Range.Worksheet.Cells(e.Range.Row, Col_Dm_10mTiep).Value = LoaiHinhVanChuyen.CuLyTiepTheo
                End If
            ElseIf e.Range.Column = Col_DoDoc Then
                ' Hashtable returns Nothing for an unknown label, and that converts to 0, so the
                ' factor cell is left unchanged.
                Dim HeSo As Double = DoDoc(Val.Trim)
                If HeSo <> 0 Then
                    e.Range.Worksheet.Cells(e.Range.Row, Col_DoDocHeSo).Value = HeSo
                End If
            ElseIf e.Range.Column = Col_DiaHinh Then
                Dim HeSo As Double = DiaHinh(Val.Trim)
                If HeSo <> 0 Then
                    e.Range.Worksheet.Cells(e.Range.Row, Col_DiaHinhHeSo).Value = HeSo
                End If

            ElseIf e.Range.Column = Col_CuLy Then

                ' An uncoded row is a distance sub-row: it uses its own distance but takes its
                ' norms, factors and divisor from the material row above.
                If e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing Then

                    Dim DongBatDau As Integer = 9

                    Dim Fromula1 = String.Format("{0}{1}", mMath.ABCHex(Col_CuLy), e.Range.Row + 1)

                    Dim RowHaveFormula As Integer = 0
                    Dim ToRong As Integer = e.Range.Row
                    Dim DongCuoi As Integer = e.Range.Row
                    Dim DongDauTien As Integer = e.Range.Row
                    ' Starts at the changed row itself, so ToRong is at least that row, and moves
                    ' ToRong up through every uncoded row until it reaches the material row.
                    For i As Int32 = DongDauTien To DongBatDau Step -1

                        If e.Range.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso e.Range.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                            RowHaveFormula = i
                            Exit For
                        Else
                            ToRong = i
                        End If
                    Next

                    For i As Int32 = (e.Range.Row + 1) To WBV.ActiveWorksheet.UsedRange.Rows.Count
                        If e.Range.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso e.Range.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                            DongCuoi = i
                            Exit For
                        End If
                    Next

                    Dim StrSum = String.Format("SUM({0}{1}:{0}{2})", mMath.ABCHex(Col_CuLy), ToRong, DongCuoi)

                    ' The formula is written only when the material row has both a divisor and a
                    ' group; otherwise the cost cell keeps its old content.
                    If e.Range.Worksheet.Cells(RowHaveFormula, Col_HeSoQuyDoiDV).Value IsNot Nothing AndAlso e.Range.Worksheet.Cells(RowHaveFormula, Col_NhomHang).Value IsNot Nothing Then
                        ' Cost = H9 × (load up + load down + first-10 norm × (slope + terrain − 1)
                        ' + for a distance over 10, (distance − 10) × next norm / 10 × the same
                        ' factor) / divisor, and 0 when the distance is ≤ 0. The distance term
                        ' {1}{0} is this row, and all other terms come from the material row {9}.
                        ' Example: H9 100, distance 30, loading 2 and 1, norms 0.5 and 0.2, slope
                        ' 1.2, terrain 1, divisor 1 give 3 + 0.6 + 0.48 = 4.08, so the cost is
                        ' 408.
                        e.Range.Worksheet.Cells(e.Range.Row, Col_TongCuoc).Formula =
               String.Format(
                         "=H9*IF({1}{0}>0;(({2}{9}+{3}{9}+{4}{9}+{4}{9}*({5}{9}-1)+{4}{9}*({6}{9}-1)+IF({1}{0}>10;({1}{0}-10)*{7}{9}/10+({1}{0}-10)*{7}{9}/10*({5}{9}-1)+({1}{0}-10)*{7}{9}/10*({6}{9}-1);0))/{8}{9});0)",
                         e.Range.Row + 1, mMath.ABCHex(Col_CuLy), mMath.ABCHex(Col_Dm_BocLen), mMath.ABCHex(Col_Dm_BocXuong), mMath.ABCHex(Col_Dm_10m_dau), mMath.ABCHex(Col_DoDocHeSo), mMath.ABCHex(Col_DiaHinhHeSo), mMath.ABCHex(Col_Dm_10mTiep), mMath.ABCHex(Col_HeSoQuyDoiDV), RowHaveFormula + 1)
                    End If
                Else

                    ' A coded row uses its own row for every term of the same formula.
                    If e.Range.Worksheet.Cells(e.Range.Row, Col_HeSoQuyDoiDV).Value IsNot Nothing AndAlso e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value IsNot Nothing Then
                        e.Range.Worksheet.Cells(e.Range.Row, Col_TongCuoc).Formula =
              String.Format(
                        "=H9*IF({1}{0}>0;(({2}{0}+{3}{0}+{4}{0}+{4}{0}*({5}{0}-1)+{4}{0}*({6}{0}-1)+IF({1}{0}>10;({1}{0}-10)*{7}{0}/10+({1}{0}-10)*{7}{0}/10*({5}{0}-1)+({1}{0}-10)*{7}{0}/10*({6}{0}-1);0))/{8}{0});0)",
                        e.Range.Row + 1, mMath.ABCHex(Col_CuLy), mMath.ABCHex(Col_Dm_BocLen), mMath.ABCHex(Col_Dm_BocXuong), mMath.ABCHex(Col_Dm_10m_dau), mMath.ABCHex(Col_DoDocHeSo), mMath.ABCHex(Col_DiaHinhHeSo), mMath.ABCHex(Col_Dm_10mTiep), mMath.ABCHex(Col_HeSoQuyDoiDV))

                    End If

                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the material rows starting at index 11 (sheet row 12). It clears the old rows,
    ''' inserts rows so the two formatted template rows grow to one per material, and then fills
    ''' each row through _FillDataRow.
    ''' </summary>
    Public Overrides Sub FillData(WBV As WorkbookView)
        Dim rowStartVatLieu As Integer = 11

        ' Selects materials of type VL or V, leaving out code ZV999 and group TT, sorted by code
        ' so that repeats of a key sit next to each other.
        Dim CDRs = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL' OR LoaiHP='V')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")

        Dim WS As IWorksheet = WBV.ActiveWorksheet
        Dim rowEND As Integer = WS.UsedRange.Row + WS.UsedRange.RowCount

        ' Contents are cleared from row 12 to one past the used range across columns A to Q.
        ' Formats and everything else are cleared only from row 14 down in A to M, so rows 12 and
        ' 13 keep their formatting as templates.
        With WS.Range(String.Format("A{0}:Q{1}", rowStartVatLieu + 1, rowEND + 1))

            .ClearComments()
            .ClearContents()
            .ClearOutline()

        End With

        With WS.Range(String.Format("A{0}:M{1}", rowStartVatLieu + 3, rowEND + 1))
            .Clear()
            .ClearFormats()
        End With


        WS.Range("A13:M13").Borders(BordersIndex.EdgeLeft).Color = Color.Black
        WS.Cells("A7").Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
        WS.Cells("A8").Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM

        ' H9 feeds every cost formula, and it is restored here from the value GetCurData saved.
        If AppMain.CurentHM.VL_CuocTCTT10 IsNot Nothing AndAlso AppMain.CurentHM.VL_CuocTCTT10.ContainsKey("H9LuongNC") Then WS.Cells("H9").Value = AppMain.CurentHM.VL_CuocTCTT10("H9LuongNC")

        Dim CurKey As String = "", iKey As String
        Dim icount As Integer = 0
        ' Counts keys the same way the fill loop below does, skipping a key equal to the one
        ' before it. From the third key onward, each one inserts a row at sheet row 13, inside the
        ' template, so 5 materials give 3 inserts and fill rows 12 to 16.
        For ir As Integer = 0 To CDRs.Length - 1
            iKey = CDRs(ir)("MSVT") & "<>" & CDRs(ir)("TenVT") & "<>" & CDRs(ir)("DVTinh")
            If iKey = CurKey Then Continue For
            icount += 1
            If icount > 2 Then
                WS.Range.Rows(String.Format("A{0}", rowStartVatLieu + 2)).EntireRow.Insert(InsertShiftDirection.Down)
            End If

            CurKey = iKey
        Next
        ' Locks column J, the slope-factor column that is filled from the DoDoc table.
        WS.Range("J11:J200").Locked = True
        WS = Nothing

        If CDRs Is Nothing OrElse CDRs.Length <= 0 Then Exit Sub

        Dim CPreKey As String = ""
        Dim CurKey2 As String
        Dim CurRow As Integer = 1
        ' Uses the same skip rule as the counting loop, so the rows written match the rows
        ' inserted. rowStartVatLieu is passed ByRef and moves down one row per call, while CurRow
        ' numbers the rows from 1.
        For ir As Int32 = 0 To CDRs.Length - 1

            CurKey2 = (CDRs(ir)("MSVT") & "<>" & CDRs(ir)("TenVT") & "<>" & CDRs(ir)("DVTinh"))
            If CurKey2 = CPreKey Then Continue For
            _FillDataRow(WBV, CDRs(ir), CurRow, rowStartVatLieu)
            CurRow += 1
            CPreKey = CurKey2
        Next

    End Sub

    ''' <summary>
    ''' Writes one material row at RowIndex: code, name, unit, divisor and norms from
    ''' GetLoaiHinhVanChuyen, plus list validation for group, slope and terrain. It then overrides
    ''' these with any values saved for the same key, and finally looks up both factors from
    ''' whichever slope and terrain ended up in the row.
    ''' </summary>
    Private Sub _FillDataRow(WBV As WorkbookView, ByVal DR As DataRow, ByVal STT As Int32, ByRef RowIndex As Integer)

        Dim WS As IWorksheet = WBV.ActiveWorksheet
        Dim strMSVT As String = Converts.ToStr(DR("MSVT"), "").Trim.ToUpper
        Dim strTenVT As String = Converts.ToStr(DR("TenVT"), "").Trim
        Dim strDVT As String = Converts.ToStr(DR("DVTinh"), "").Trim

        Dim lhVanChuyen = GetLoaiHinhVanChuyen(strTenVT, strDVT)
        '/////////////
        WS.Cells(RowIndex, Col_STT).Value = STT
        ' The leading apostrophe stores the code as text, so GetCurData reads the same string back
        ' to build its key.
        WS.Cells(RowIndex, Col_MSVT).Value = "'" & strMSVT
        WS.Cells(RowIndex, Col_TenVT).Value = strTenVT
        WS.Cells(RowIndex, Col_DVTinh).Value = strDVT
        If lhVanChuyen.HeSoQuyDoi > 0 Then
            WS.Cells(RowIndex, Col_HeSoQuyDoiDV).Value = lhVanChuyen.HeSoQuyDoi
        Else
            WS.Cells(RowIndex, Col_HeSoQuyDoiDV).Value = 0
        End If

        ' The list comes from the workbook name CuocTC588s. The default is the group that
        ' GetLoaiHinhVanChuyen picked, which RangeChanged later matches by containment.
        With WS.Cells(RowIndex, Col_NhomHang)
            .Validation.Delete()
            .Validation.Add(
                   ValidationType.List,
                   ValidationAlertStyle.Stop,
                   ValidationOperator.Default,
                   "=CuocTC588s",
                   "")
            .Value = lhVanChuyen.LoaiVatLieu
        End With

        With WS.Cells(RowIndex, Col_DoDoc)
            .Validation.Delete()
            .Validation.Add(
                   ValidationType.List,
                   ValidationAlertStyle.Stop,
                   ValidationOperator.Default,
                   "=DoDoc",
                   "")
            ' This default, and "không" below, are looked up in DoDoc and DiaHinh at the end of
            ' the method, so they must exist as keys there or the factor cells stay empty.
            .Value = "<=7°"
        End With

        With WS.Cells(RowIndex, Col_DiaHinh)
            .Validation.Delete()
            .Validation.Add(
                   ValidationType.List,
                   ValidationAlertStyle.Stop,
                   ValidationOperator.Default,
                   "=DiaHinh",
                   "")
            .Value = "không"
        End With

        If lhVanChuyen.BocXepLen > 0 Then
            WS.Cells(RowIndex, Col_Dm_BocLen).Value = lhVanChuyen.BocXepLen
        Else
            WS.Cells(RowIndex, Col_Dm_BocLen).Value = 0
        End If
        If lhVanChuyen.BocXepXuong > 0 Then
            WS.Cells(RowIndex, Col_Dm_BocXuong).Value = lhVanChuyen.BocXepXuong
        Else
            WS.Cells(RowIndex, Col_Dm_BocXuong).Value = 0
        End If
        If lhVanChuyen.CuLyDau > 0 Then
            WS.Cells(RowIndex, Col_Dm_10m_dau).Value = lhVanChuyen.CuLyDau
        Else
            WS.Cells(RowIndex, Col_Dm_10m_dau).Value = 0
        End If
        If lhVanChuyen.CuLyTiepTheo > 0 Then
            WS.Cells(RowIndex, Col_Dm_10mTiep).Value = lhVanChuyen.CuLyTiepTheo
        Else
            WS.Cells(RowIndex, Col_Dm_10mTiep).Value = 0
        End If

        'lấy giá trị 
        '/////////////
        Dim CKey As String = strMSVT & ConstDefinition.sp_iDataRow & strTenVT & ConstDefinition.sp_iDataRow & strDVT
        ' Saved data comes in two forms: a CuocTC588 object, as GetCurData stores it, or a string
        ' of cells joined by sp_iDataRow, as Row2Str builds it.
        If AppMain.CurentHM.VL_CuocTCTT10 IsNot Nothing AndAlso AppMain.CurentHM.VL_CuocTCTT10.ContainsKey(CKey) Then
            If TypeOf AppMain.CurentHM.VL_CuocTCTT10(CKey) Is CuocTC588 Then
                Dim cuoc_tc_ttkt As CuocTC588 = AppMain.CurentHM.VL_CuocTCTT10(CKey)
                WS.Cells(RowIndex, Col_NhomHang).Value = cuoc_tc_ttkt.NhomHang
                If cuoc_tc_ttkt.CuLy > 0 Then WS.Cells(RowIndex, Col_CuLy).Value = cuoc_tc_ttkt.CuLy
                WS.Cells(RowIndex, Col_DoDoc).Value = cuoc_tc_ttkt.DoDoc
                WS.Cells(RowIndex, Col_DiaHinh).Value = cuoc_tc_ttkt.DiaHinh
                If cuoc_tc_ttkt.HSQuyDoiDV > 0 Then WS.Cells(RowIndex, Col_HeSoQuyDoiDV).Value = cuoc_tc_ttkt.HSQuyDoiDV
                ' BocXepLen is saved as the raw cell value. A cell that was empty comes back as
                ' Nothing and keeps the norm just written, while a saved 0 is written over it.
                If cuoc_tc_ttkt.BocXepLen IsNot Nothing Then WS.Cells(RowIndex, Col_Dm_BocLen).Value = cuoc_tc_ttkt.BocXepLen
            Else
                Dim arr() As String = Split(AppMain.CurentHM.VL_CuocTCTT10(CKey), ConstDefinition.sp_iDataRow)
                Dim _col As Int32
                Dim NN As Object
                Dim CellIS() As String

                ' Element i belongs to column Col_MSVT + i. The code, name and unit columns are
                ' skipped because they are already written, and formulas are skipped. Every other
                ' element is a value and a type name split by sp_iCell, and a Number is converted
                ' back to Double.
                For iStr As Int32 = 0 To arr.Length - 1
                    _col = Col_MSVT + iStr
                    If _col <= Col_DVTinh Then Continue For
                    If (arr(iStr).ToString.StartsWith("=")) Then
                        Continue For
                    End If
                    CellIS = Split(arr(iStr), ConstDefinition.sp_iCell)
                    NN = CellIS(0)
                    Select Case CellIS(1)
                        Case "Number"
                            NN = Converts.ToDbl(CellIS(0))
                    End Select
                    WS.Cells(RowIndex, _col).Value = NN
                Next
            End If
        End If
        ' The slope and terrain factors (J, L) of the row's slope and terrain, as RangeChanged sets them.
        WS.Cells(RowIndex, Col_DoDocHeSo).Value = DoDoc(Converts.ToStr(WS.Cells(RowIndex, Col_DoDoc).Value, "").Trim)
        ' As on the line above, an unknown label gives Nothing, which leaves the factor cell empty
        ' rather than 0.
        WS.Cells(RowIndex, Col_DiaHinhHeSo).Value = DiaHinh(Converts.ToStr(WS.Cells(RowIndex, Col_DiaHinh).Value, "").Trim)
        ' Moves the caller's row on, since RowIndex is passed ByRef.
        RowIndex += 1
        WS = Nothing
    End Sub

    ''' <summary>
    ''' Fills the two factor tables only when they are empty, so later calls keep the first load,
    ''' but it always rebuilds the norm list.
    ''' </summary>
    Public Overrides Sub InitLoaiHinhVanChuyen(WBV As WorkbookView)
        '/////Lay do doc///////
        If DoDoc Is Nothing Or DoDoc.Count = 0 Then
            Dim sheet2 = WBV.ActiveWorkbook.Worksheets("CauHinh")
            ' Only the row span of the name DoDocs is used: labels come from column B and factors
            ' from column C of CauHinh, whatever columns the name covers. Row is zero-based, so
            ' Row + 1 is the A1 number of the first row and the loop covers exactly RowCount rows.
            ' For example, B5:C10 gives rows 5 to 10.
            Dim irange = WBV.ActiveWorkbook.Names("DoDocs").RefersToRange
            Dim vtriBD = irange.Row + 1
            Dim allRow = irange.RowCount - 1
            For index = vtriBD To vtriBD + allRow
                If Not sheet2.Cells($"B{index}").Value Is Nothing Then
                    Dim key = sheet2.Cells($"B{index}").Value
                    Dim value = 0.0
                    ' A factor that does not parse stays 0.0, which RangeChanged then treats as no
                    ' factor.
                    Double.TryParse(sheet2.Cells($"C{index}").Value, value)
                    ' Hashtable.Add throws on a key that is already present, so the labels must be
                    ' distinct.
                    DoDoc.Add(key, value)
                End If
            Next
            sheet2 = Nothing
        End If

        '/////Lay dia hinh///////
        If DiaHinh Is Nothing Or DiaHinh.Count = 0 Then
            Dim sheet2 = WBV.ActiveWorkbook.Worksheets("CauHinh")
            ' Reads the same way as DoDocs, with labels in column D and factors in column E.
            Dim irange = WBV.ActiveWorkbook.Names("DiaHinhs").RefersToRange
            Dim vtriBD = irange.Row + 1
            Dim allRow = irange.RowCount - 1
            For index = vtriBD To vtriBD + allRow
                If Not sheet2.Cells($"D{index}").Value Is Nothing Then
                    Dim key = sheet2.Cells($"D{index}").Value
                    Dim value = 0.0
                    Double.TryParse(sheet2.Cells($"E{index}").Value, value)
                    DiaHinh.Add(key, value)
                End If
            Next
            sheet2 = Nothing
        End If

        LoaiHinhVanChuyens.Clear()
        Dim sheet3 = WBV.ActiveWorkbook.Worksheets("CauHinh")

        ' Reads fixed rows 3 to 15 of CauHinh. Any row with a name needs numbers in D to G,
        ' because Double.Parse throws on empty or non-numeric text. Blank rows are skipped, which
        ' shifts the positions that GetLoaiHinhVanChuyen relies on.
        For index = 3 To 15
            If Not sheet3.Cells($"B" & index).Value Is Nothing Then
                Dim lMoi As New LoaiHinhVChuyen With {
                        .LoaiVatLieu = sheet3.Cells($"B" & index).Value,
                        .DonVi = sheet3.Cells($"C" & index).Value,
                        .BocXepLen = Double.Parse(sheet3.Cells($"D" & index).Value),
                        .BocXepXuong = Double.Parse(sheet3.Cells($"E" & index).Value),
                        .CuLyDau = Double.Parse(sheet3.Cells($"F" & index).Value),
                        .CuLyTiepTheo = Double.Parse(sheet3.Cells($"G" & index).Value)
                    }
                LoaiHinhVanChuyens.Add(lMoi)
            End If
        Next
        sheet3 = Nothing
    End Sub

    ''' <summary>
    ''' Picks a norm group by testing substrings of the lower-cased material name in this order, and
    ''' sets HeSoQuyDoi, the divisor in the cost formula. For several groups the divisor depends on
    ''' the unit: 1000 for viên, 100 for m2, otherwise 1. Order matters, because đá dăm must be
    ''' caught together with sỏi before the plain đá test. A name that matches nothing returns a new
    ''' LoaiHinhVChuyen that is left unfilled. Positions 0 to 11 of LoaiHinhVanChuyens must exist.
    ''' </summary>
    Private Function GetLoaiHinhVanChuyen(ByVal tenVatLieu As String, ByVal donVi As String) As LoaiHinhVChuyen
        Dim lhVanChuyen As New LoaiHinhVChuyen
        If tenVatLieu.ToLower.Contains("cát") Then
            lhVanChuyen = LoaiHinhVanChuyens(0)
            lhVanChuyen.HeSoQuyDoi = 1
        ElseIf tenVatLieu.ToLower.Contains("đất") Then
            lhVanChuyen = LoaiHinhVanChuyens(1)
            lhVanChuyen.HeSoQuyDoi = 1
        ElseIf tenVatLieu.ToLower.Contains("sỏi") Or tenVatLieu.ToLower.Contains("đá dăm") Then
            lhVanChuyen = LoaiHinhVanChuyens(2)
            lhVanChuyen.HeSoQuyDoi = 1
            ' HeSoQuyDoi is the divisor in the haulage formula. The sheet holds no weight per
            ' volume, so a tonne takes the group's norm as it stands, as sand or stone in any unit
            ' does.
            If donVi.ToLower.Contains("tấn") Then lhVanChuyen.HeSoQuyDoi = 1
        ElseIf tenVatLieu.ToLower.Contains("đá") Then
            lhVanChuyen = LoaiHinhVanChuyens(3)
            lhVanChuyen.HeSoQuyDoi = 1
            ' Names containing đá ốp or đá lát leave group 3 for group 8 and take their divisor
            ' from the unit.
            If tenVatLieu.ToLower.Contains("đá ốp") Or tenVatLieu.ToLower.Contains("đá lát") Then
                lhVanChuyen = LoaiHinhVanChuyens(8)
                If donVi.ToLower.Contains("viên") Then
                    lhVanChuyen.HeSoQuyDoi = 1000
                ElseIf donVi.ToLower.Contains("m2") Then
                    lhVanChuyen.HeSoQuyDoi = 100
                Else
                    lhVanChuyen.HeSoQuyDoi = 1
                End If
            End If
        ElseIf tenVatLieu.ToLower.Contains("xi măng") Then
            lhVanChuyen = LoaiHinhVanChuyens(4)
            ' Cement, like steel below, uses 1 per tonne and 1000 for any other unit.
            If donVi.ToLower.Contains("tấn") Then
                lhVanChuyen.HeSoQuyDoi = 1
            Else
                lhVanChuyen.HeSoQuyDoi = 1000
            End If
        ElseIf tenVatLieu.ToLower.Contains("gạch") Then
            lhVanChuyen = LoaiHinhVanChuyens(5)
            ' Names containing gạch ốp or gạch lát move from group 5 to group 6, and the unit rule
            ' below applies to both groups.
            If tenVatLieu.ToLower.Contains("gạch ốp") Or tenVatLieu.ToLower.Contains("gạch lát") Then
                lhVanChuyen = LoaiHinhVanChuyens(6)
            End If
            If donVi.ToLower.Contains("viên") Then
                lhVanChuyen.HeSoQuyDoi = 1000
            ElseIf donVi.ToLower.Contains("m2") Then
                lhVanChuyen.HeSoQuyDoi = 100
            Else
                lhVanChuyen.HeSoQuyDoi = 1
            End If
        ElseIf tenVatLieu.ToLower.Contains("ngói") Then
            lhVanChuyen = LoaiHinhVanChuyens(7)
            If donVi.ToLower.Contains("viên") Then
                lhVanChuyen.HeSoQuyDoi = 1000
            ElseIf donVi.ToLower.Contains("m2") Then
                lhVanChuyen.HeSoQuyDoi = 100
            Else
                lhVanChuyen.HeSoQuyDoi = 1
            End If
        ElseIf tenVatLieu.ToLower.Contains("sắt thép") Or tenVatLieu.ToLower.Contains("sắt") Or tenVatLieu.ToLower.Contains("thép") Then
            lhVanChuyen = LoaiHinhVanChuyens(9)
            If donVi.ToLower.Contains("tấn") Then
                lhVanChuyen.HeSoQuyDoi = 1
            Else
                lhVanChuyen.HeSoQuyDoi = 1000
            End If
        ElseIf tenVatLieu.ToLower.Contains("gỗ") Then
            lhVanChuyen = LoaiHinhVanChuyens(10)
            lhVanChuyen.HeSoQuyDoi = 1
        ElseIf tenVatLieu.ToLower.Contains("tre") Or tenVatLieu.ToLower.Contains("cây chống") Then
            lhVanChuyen = LoaiHinhVanChuyens(11)
            ' Names containing tre or cây chống always take divisor 100, whatever the unit.
            lhVanChuyen.HeSoQuyDoi = 100
        End If
        Return lhVanChuyen
    End Function

    ''' <summary>
    ''' Replaces VL_CuocTCTT10 with a fresh table holding H9 and one CuocTC588 per coded row from
    ''' index 11. Each entry is keyed by code, name and unit joined with sp_iDataRow, exactly as
    ''' _FillDataRow builds CKey, so the next FillData restores it.
    ''' </summary>
    Public Overrides Sub GetCurData(WBV As WorkbookView)

        AppMain.CurentHM.VL_CuocTCTT10 = New Hashtable

        Dim WS As IWorksheet = WBV.ActiveWorksheet
        AppMain.CurentHM.VL_CuocTCTT10.Add("H9LuongNC", WS.Cells("H9").Value)

        Dim rEND As Int32 = WS.UsedRange.Row + WS.UsedRange.RowCount
        ' H9 is stored before this check, so even a nearly empty sheet keeps it.
        If rEND < 6 Then
            Exit Sub
        End If
        Dim MaVT As String, tenVT As String, donvi As String, cKey As String
        For r As Int32 = 11 To rEND
            MaVT = Converts.ToStr(WS.Cells(r, Col_MSVT).Value, "").Trim.ToUpper
            ' Uncoded distance sub-rows are skipped here, so their distances are not saved.
            If MaVT = "" Then Continue For

            tenVT = Converts.ToStr(WS.Cells(r, Col_TenVT).Value, "").Trim
            donvi = Converts.ToStr(WS.Cells(r, Col_DVTinh).Value, "").Trim
            cKey = MaVT & ConstDefinition.sp_iDataRow & tenVT & ConstDefinition.sp_iDataRow & donvi
            Dim cuoc_tc_ttkt = New CuocTC588
            cuoc_tc_ttkt.Key = cKey
            cuoc_tc_ttkt.NhomHang = Converts.ToStr(WS.Cells(r, Col_NhomHang).Value, "")
            cuoc_tc_ttkt.CuLy = Converts.ToDbl(WS.Cells(r, Col_CuLy).Value)
            cuoc_tc_ttkt.DoDoc = Converts.ToStr(WS.Cells(r, Col_DoDoc).Value, "").Trim
            cuoc_tc_ttkt.DiaHinh = Converts.ToStr(WS.Cells(r, Col_DiaHinh).Value, "").Trim
            cuoc_tc_ttkt.HSQuyDoiDV = Converts.ToDbl(WS.Cells(r, Col_HeSoQuyDoiDV).Value)
            cuoc_tc_ttkt.BocXepLen = WS.Cells(r, Col_Dm_BocLen).Value

            ' When two rows share a key, the first row's values are kept.
            If Not AppMain.CurentHM.VL_CuocTCTT10.ContainsKey(cKey) Then
                AppMain.CurentHM.VL_CuocTCTT10.Add(cKey, cuoc_tc_ttkt)
            End If
        Next
        WS = Nothing

    End Sub
    ''' <summary>
    ''' Turns cells col1 to col2 of a row into the string form that _FillDataRow's string branch
    ''' reads. It starts with col1's formula, then adds, for each following column, either its
    ''' formula when that starts with =, or its text plus sp_iCell plus the ValueType name, using
    ''' the Value instead of the text for a number. All parts are joined with sp_iDataRow.
    ''' </summary>
    Private Function Row2Str(ByVal WS As SpreadsheetGear.IWorksheet, ByVal row As Int32, ByVal col1 As String, ByVal col2 As Int32) As String
        With WS
            Dim sv As String = .Cells(row, col1).Formula
            Dim NN As Object
            ' col1 arrives as text and is converted to a number so the loop can start one column
            ' later.
            For _col As Int32 = (CDbl(col1) + 1) To col2
                NN = .Cells(row, _col).Formula
                If Not NN.ToString.StartsWith("=") Then
                    NN = .Cells(row, _col).Formula & ConstDefinition.sp_iCell & .Cells(row, _col).ValueType.ToString
                    Select Case .Cells(row, _col).ValueType
                        Case SpreadsheetGear.ValueType.Number
                            NN = .Cells(row, _col).Value & ConstDefinition.sp_iCell & .Cells(row, _col).ValueType.ToString
                    End Select
                End If
                sv &= ConstDefinition.sp_iDataRow & NN

            Next
            Return sv
        End With
    End Function

End Class

#If False Then ' A repeat of LoaiHinhVChuyen in cCuocTC.vb, which is the copy built.
Class LoaiHinhVChuyen
    Public LoaiVatLieu As String
    Public DonVi As String
    Public BocXepLen As Double
    Public BocXepXuong As Double
    Public CuLyDau As Double
    Public CuLyTiepTheo As Double
    Public HeSoQuyDoi As Double
End Class
#End If
