' Builds and refreshes a per-item cost sheet in a SpreadsheetGear workbook view. The base class
' fixes the first column positions and lists the members a sheet handler must provide, and the
' derived class supplies the remaining positions and the logic. GetCurData stores the ten rate
' cells G6 to P6, plus each item row's source and weight, in the shared CurentHM.VL_CuocBien588
' table. FillData then clears the sheet, puts those rates back and writes one row per distinct
' item, and _FillDataRow reapplies any saved source and weight by item key. GetCurData must run
' before FillData for edits to survive a refill, because FillData restores only what that table
' holds.
Imports BrameNix

''' <summary>
''' Column numbers are zero-based, as SpreadsheetGear's Cells(row, column) takes them, so 0 is
''' column A and 7 is column H. The fields cover A to H and the overridable properties cover the
''' columns after them.
''' </summary>
Public MustInherit Class cCuocBien
    Public Col_STT As Integer = 0
    Public Col_MSVT As Integer = 1
    Public Col_TenVT As Integer = 2
    Public Col_DVTinh As Integer = 3
    Public Col_NguonMua As Integer = 4
    Public Col_TrongLuong As Integer = 5
    Public Col_PhiInOut1 As Integer = 6
    Public Col_BocXuong As Integer = 7
    ''' <summary>
    ''' In cCuocBien_588 these run from 8 (column I) to 16 (column Q), so each cost column's letter
    ''' matches the letter of its rate cell in row 6.
    ''' </summary>
    Public MustOverride ReadOnly Property Col_PhiVCCatDa As Integer
    Public MustOverride ReadOnly Property Col_PhiVCKhac As Integer
    Public MustOverride ReadOnly Property Col_PhiInOut2 As Integer
    Public MustOverride ReadOnly Property Col_PhiInOut3 As Integer
    Public MustOverride ReadOnly Property Col_BocLen As Integer
    Public MustOverride ReadOnly Property Col_PhiVCDuongBo As Integer
    Public MustOverride ReadOnly Property Col_PhiBocXuong As Integer
    Public MustOverride ReadOnly Property Col_PhiBocCatDa As Integer
    Public MustOverride ReadOnly Property Col_TongCuoc As Integer
    Public MustOverride Property isCellEndEdit As Boolean
    Public MustOverride Sub GetCurData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub RangeChanged(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
    Public MustOverride Sub CellEndEdit(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)
    Public MustOverride Sub FillData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
End Class

Public Class cCuocBien_588
    Inherits cCuocBien
    Dim _isCellEndEdit As Boolean

    Public Overrides ReadOnly Property Col_PhiVCCatDa As Integer
        Get
            Return 8
        End Get
    End Property
    Public Overrides ReadOnly Property Col_PhiVCKhac As Integer
        Get
            Return 9
        End Get
    End Property
    Public Overrides ReadOnly Property Col_PhiInOut2 As Integer
        Get
            Return 10
        End Get
    End Property
    Public Overrides ReadOnly Property Col_PhiInOut3 As Integer
        Get
            Return 11
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocLen As Integer
        Get
            Return 12
        End Get
    End Property
    Public Overrides ReadOnly Property Col_PhiVCDuongBo As Integer
        Get
            Return 13
        End Get
    End Property
    Public Overrides ReadOnly Property Col_PhiBocXuong As Integer
        Get
            Return 14
        End Get
    End Property
    Public Overrides ReadOnly Property Col_PhiBocCatDa As Integer
        Get
            Return 15
        End Get
    End Property
    ''' <summary>
    ''' Column Q holds the row total, which is why FillData's border ranges stretch to Q.
    ''' </summary>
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

    Public Overrides Sub CellEndEdit(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)

    End Sub

    Public Overrides Sub RangeChanged(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
        Dim tmpStr = e.Range.Text
        Dim Col_PhiInOut1 As Object
        Dim Col_PhiInOut2 As Object
        Dim Col_BocLen As Object
        Dim Col_PhiVCDuongBo As Object
        Dim Col_PhiBocXuong As Object
        ' Edits in zero-based rows 0 to 3 (sheet rows 1 to 4) are ignored.
        If e.Range.Row < 4 Then Exit Sub
        If e.Range.Column = Col_PhiInOut2 Then Exit Sub
        If e.Range.Column = Col_PhiInOut1 Then
            Dim Col_TrongLuong As Object
            Dim Col_NpBocCatDa As Object

            ' A row with no item code is treated as belonging to the nearest coded row above it,
            ' and that row's total is the one rebuilt.
            If e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing Then
                Dim irLoopMin = 9
                Dim irLoopMax = e.Range.Row
                Dim curColStr = String.Format("{0}{1}", mMath.ABCHex(Col_PhiInOut1), e.Range.Row + 1)
                Dim irRowMin = 0
                Dim irRowMax = e.Range.Row
                Dim irRowMax2 = e.Range.Row
                ' Walks upward from the edited row no higher than row 9 and stops at the first
                ' coded row. Example: an edit at 12 with a code at 10 visits 12 and 11 (irRowMax
                ' ends at 11), then sets irRowMin to 10. If no coded row is found, irRowMin stays
                ' 0 and irRowMax ends at 9.
                For irLoop As Integer = irLoopMax To irLoopMin Step -1
                    If Not e.Range.Worksheet.Cells(irLoop, Col_MSVT).Value Is Nothing AndAlso e.Range.Worksheet.Cells(irLoop, Col_MSVT).Value.ToString <> "" Then
                        irRowMin = irLoop
                        Exit For
                    Else
                        irRowMax = irLoop
                    End If
                Next
                ' Finds the next coded row below the edit within the used range; if there is none,
                ' irRowMax2 stays at the edited row.
                For irLoop As Integer = e.Range.Row + 1 To WBV.ActiveWorksheet.UsedRange.Rows.Count
                    If Not e.Range.Worksheet.Cells(irLoop, Col_MSVT).Value Is Nothing AndAlso e.Range.Worksheet.Cells(irLoop, Col_MSVT).Value.ToString <> "" Then
                        irRowMax2 = irLoop
                        Exit For
                    End If
                Next

                ' The SUM text spans from irRowMax to irRowMax2. With a parent at 10, the edit at
                ' 12 and the next code at 15, it covers 11 to 15.
                curColStr = String.Format("SUM({0}{1}:{0}{2})", mMath.ABCHex(Col_PhiInOut1), irRowMax, irRowMax2)
                ' The parent's total is rewritten only when both cells checked here hold values;
                ' otherwise its existing formula stays.
                If Not e.Range.Worksheet.Cells(irRowMin, Col_TrongLuong).Value Is Nothing AndAlso Not e.Range.Worksheet.Cells(irRowMin, Col_PhiInOut2).Value Is Nothing Then
                    ' {0} is irRowMin + 1 because the formula text uses 1-based A1 rows, while
                    ' Cells takes zero-based ones.
                    e.Range.Worksheet.Cells(irRowMin, Col_TongCuoc).Formula = String.Format("=H9*({1}{0}+{2}{0}+{3}{0}+IF({4}>10;({4}-10)*{5}{0}/10;0))/{6}{0}",
                    irRowMin + 1, mMath.ABCHex(Col_PhiVCDuongBo), mMath.ABCHex(Col_PhiBocXuong), mMath.ABCHex(Col_BocLen),
                    curColStr, mMath.ABCHex(Col_NpBocCatDa), mMath.ABCHex(Col_TrongLuong))
                End If
            Else
                ' For a coded row the total is rebuilt from its own cells, and the outer IF yields
                ' 0 whenever the first fee cell is not above 0.
                If Not e.Range.Worksheet.Cells(e.Range.Row, Col_TrongLuong).Value Is Nothing AndAlso Not e.Range.Worksheet.Cells(e.Range.Row, Col_PhiInOut2).Value Is Nothing Then
                    e.Range.Worksheet.Cells(e.Range.Row, Col_TongCuoc).Formula = String.Format("=H9*IF({4}{0}>0;(({1}{0}+{2}{0}+{3}{0}+IF({4}{0}>10;({4}{0}-10)*{5}{0}/10;0))/{6}{0});0)", e.Range.Row + 1, mMath.ABCHex(Col_PhiVCDuongBo), mMath.ABCHex(Col_PhiBocXuong), mMath.ABCHex(Col_BocLen),
                                                                                               mMath.ABCHex(Col_PhiInOut1), mMath.ABCHex(Col_NpBocCatDa), mMath.ABCHex(Col_TrongLuong))
                End If
            End If
        End If
    End Sub

    Public Overrides Sub FillData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        ' Data starts at zero-based row 6 (sheet row 7). _FillDataRow advances irRow, which ends
        ' one past the last written row, and tmpRow keeps the start for the border ranges.
        Dim irRow As Integer = 6
        Dim tmpRow As Integer = irRow
        ' Takes only LoaiHP 'VL' rows, excluding code ZV999 and group TT, sorted by MSVT so that
        ' equal items sit next to each other.
        Dim VT As DataRow() = CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")
        With WBV.ActiveWorksheet
            ' One past the last used row; the clear covers columns A to M from sheet row 7 down to
            ' the row after that.
            Dim UsedRows = .UsedRange.Row + .UsedRange.RowCount
            With .Range("A" & irRow + 1 & ":M" & UsedRows + 1)
                .ClearComments()
                .ClearContents()
                .ClearOutline()
            End With
            ' The ten rates of row 6 kept by GetCurData come back over the template's.
            For Each sCell As String In {"G6", "H6", "I6", "J6", "K6", "L6", "M6", "N6", "O6", "P6"}
                ' A rate is put back only when a snapshot exists and holds that cell's key;
                ' otherwise the template's value stays.
                If Not CurentHM.VL_CuocBien588 Is Nothing AndAlso CurentHM.VL_CuocBien588.ContainsKey(sCell) Then .Cells(sCell).Value = CurentHM.VL_CuocBien588.Item(sCell)
            Next
        End With
        If Not VT Is Nothing AndAlso VT.Length > 0 Then
            Dim sMSVT As String = ""
            Dim curMSVT As String
            Dim CurSTT As Integer = 1
            For i As Integer = 0 To VT.Length - 1
                ' An item is keyed by code, name and unit, and only a change from the previous
                ' row's key starts a new sheet row. For example, A/x/kg, A/x/kg, B/y/tấn gives two
                ' rows numbered 1 and 2. Only neighbours are compared, so the sort by MSVT is what
                ' groups repeats.
                curMSVT = VT(i).Item("MSVT") & "<>" & VT(i).Item("TenVT") & "<>" & VT(i).Item("DVTinh")
                If curMSVT <> sMSVT Then
                    _FillDataRow(WBV, VT(i), CurSTT, irRow)
                    CurSTT += 1
                    sMSVT = curMSVT
                End If
            Next
        End If
        ' With three items, tmpRow + 1 is 7 and irRow is 9, so the borders cover A7:Q9, exactly
        ' the written rows in A1 terms.
        With WBV.ActiveWorksheet.Range(String.Format("A{0}:Q{1}", tmpRow + 1, irRow)).Borders(SpreadsheetGear.BordersIndex.InsideVertical)
            .LineStyle = SpreadsheetGear.LineStyle.Continuous
            .Color = Drawing.Color.Black
            .Weight = SpreadsheetGear.BorderWeight.Hairline
        End With

        WBV.ActiveWorksheet.Range(String.Format("A{0}:Q{1}", tmpRow + 1, irRow)).Borders(SpreadsheetGear.BordersIndex.InsideHorizontal).Color = Drawing.Color.Black
        WBV.ActiveWorksheet.Range(String.Format("A{0}:Q{1}", tmpRow + 1, irRow)).Borders(SpreadsheetGear.BordersIndex.EdgeBottom).Color = Drawing.Color.Black
        WBV.ActiveWorksheet.Range(String.Format("A{0}:Q{1}", tmpRow + 1, irRow)).Borders(SpreadsheetGear.BordersIndex.EdgeLeft).Color = Drawing.Color.Black
    End Sub

    ''' <summary>
    ''' Writes one item at RowIndex and adds one to it; RowIndex is ByRef, so FillData's counter
    ''' moves with it.
    ''' </summary>
    Private Sub _FillDataRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer)
        With WBV.ActiveWorksheet
            Dim sMSVT As String = Converts.ToStr(DR.Item("MSVT"), "").Trim.ToUpper
            Dim sTenVT As String = Converts.ToStr(DR.Item("TenVT"), "").Trim
            Dim sDVTinh As String = Converts.ToStr(DR.Item("DVTinh"), "").Trim
            .Cells(RowIndex, Col_STT).Value = STT
            .Cells(RowIndex, Col_STT).HorizontalAlignment = SpreadsheetGear.HAlign.Center
            ' The leading apostrophe keeps the code as text, so codes made only of digits are not
            ' stored as numbers.
            .Cells(RowIndex, Col_MSVT).Value = "'" & sMSVT
            .Cells(RowIndex, Col_MSVT).HorizontalAlignment = SpreadsheetGear.HAlign.Center
            .Cells(RowIndex, Col_TenVT).Value = sTenVT
            .Cells(RowIndex, Col_DVTinh).Value = sDVTinh
            .Cells(RowIndex, Col_DVTinh).HorizontalAlignment = SpreadsheetGear.HAlign.Center
            ' The weight scales one unit to tấn: tấn 1, kg 0.001, gam or gram 0.000001. Any other
            ' unit takes TyTrong from DGCollection, with 0 as the fallback given to
            ' Converts.ToDbl, and a 0 weight zeroes every cost on the row.
            Dim dTrongLuong As Double = 1
            If sDVTinh.ToLower = "tấn" Then
                dTrongLuong = 1
            ElseIf sDVTinh.ToLower = "kg" Then
                dTrongLuong = 0.001
            ElseIf sDVTinh.ToLower = "gam" Then
                dTrongLuong = 0.000001
            ElseIf sDVTinh.ToLower = "gram" Then
                dTrongLuong = 0.000001
            Else
                dTrongLuong = Converts.ToDbl(DGCollection.DGCollect.VTInfos(sMSVT, "TyTrong"), 0)
            End If
            .Cells(RowIndex, Col_TrongLuong).Value = dTrongLuong
            ' Each cost is its column's rate in row 6 times this row's weight cell; G6 = 50 with
            ' weight 0.001 gives 0.05. Because the formulas point at the weight cell, the restored
            ' weight below and later weight edits flow into them.
            .Cells(RowIndex, Col_PhiInOut1).Formula = "=G6*" & .Cells(RowIndex, Col_TrongLuong).Address
            .Cells(RowIndex, Col_BocXuong).Formula = "=H6*" & .Cells(RowIndex, Col_TrongLuong).Address
            .Cells(RowIndex, Col_PhiVCCatDa).Formula = "=I6*" & .Cells(RowIndex, Col_TrongLuong).Address
            .Cells(RowIndex, Col_PhiVCKhac).Formula = "=J6*" & .Cells(RowIndex, Col_TrongLuong).Address
            .Cells(RowIndex, Col_PhiInOut2).Formula = "=K6*" & .Cells(RowIndex, Col_TrongLuong).Address
            .Cells(RowIndex, Col_PhiInOut3).Formula = "=L6*" & .Cells(RowIndex, Col_TrongLuong).Address
            .Cells(RowIndex, Col_BocLen).Formula = "=M6*" & .Cells(RowIndex, Col_TrongLuong).Address
            .Cells(RowIndex, Col_PhiVCDuongBo).Formula = "=N6*" & .Cells(RowIndex, Col_TrongLuong).Address
            .Cells(RowIndex, Col_PhiBocXuong).Formula = "=O6*" & .Cells(RowIndex, Col_TrongLuong).Address
            .Cells(RowIndex, Col_PhiBocCatDa).Formula = "=P6*" & .Cells(RowIndex, Col_TrongLuong).Address
            ' The row total is the sum of this row's costs, column G through column P.
            .Cells(RowIndex, Col_TongCuoc).Formula = "=SUM(" & .Cells(RowIndex, Col_PhiInOut1).Address & ":" & .Cells(RowIndex, Col_PhiBocCatDa).Address & ")"

            ' This key must be built exactly as GetCurData builds it: the upper-cased trimmed
            ' code, then the trimmed name and unit, joined by sp_iDataRow.
            Dim VTKey As String = sMSVT & ConstDefinition.sp_iDataRow & sTenVT & ConstDefinition.sp_iDataRow & sDVTinh
            If Not CurentHM.VL_CuocBien588 Is Nothing AndAlso CurentHM.VL_CuocBien588.ContainsKey(VTKey) Then
                ' The saved text is source then weight, as Row2Str joins them. The weight replaces
                ' the unit-based one and becomes 0 if it does not parse.
                Dim tmp = Split(CStr(CurentHM.VL_CuocBien588.Item(VTKey)), ConstDefinition.sp_iDataRow)
                .Cells(RowIndex, Col_NguonMua).Value = tmp(0)
                dTrongLuong = Converts.ToDbl(tmp(1), 0)
                .Cells(RowIndex, Col_TrongLuong).Value = dTrongLuong
            End If
            RowIndex += 1
        End With
    End Sub

    Public Overrides Sub GetCurData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        Dim irRow As Integer
        Dim VTKey As String
        Dim VTInfo As String
        ' A new table replaces any earlier snapshot, so only what the sheet holds now is kept.
        CurentHM.VL_CuocBien588 = New Hashtable
        With WBV.ActiveWorksheet
            ' The rates are stored under their A1 names, which are the keys FillData looks up.
            CurentHM.VL_CuocBien588.Add("G6", .Cells("G6").Value)
            CurentHM.VL_CuocBien588.Add("H6", .Cells("H6").Value)
            CurentHM.VL_CuocBien588.Add("I6", .Cells("I6").Value)
            CurentHM.VL_CuocBien588.Add("J6", .Cells("J6").Value)
            CurentHM.VL_CuocBien588.Add("K6", .Cells("K6").Value)
            CurentHM.VL_CuocBien588.Add("L6", .Cells("L6").Value)
            CurentHM.VL_CuocBien588.Add("M6", .Cells("M6").Value)
            CurentHM.VL_CuocBien588.Add("N6", .Cells("N6").Value)
            CurentHM.VL_CuocBien588.Add("O6", .Cells("O6").Value)
            CurentHM.VL_CuocBien588.Add("P6", .Cells("P6").Value)
            Dim usedRowIndex As Integer = .UsedRange.Row + .UsedRange.RowCount
            If usedRowIndex >= 6 Then
                Dim MSVT, TenVT, DVTinh As String
                ' Scans from zero-based row 6 through one past the used range and skips rows
                ' without a code.
                For irRow = 6 To usedRowIndex
                    MSVT = Converts.ToStr(.Cells(irRow, Col_MSVT).Value, "").Trim.ToUpper
                    If MSVT <> "" Then
                        TenVT = Converts.ToStr(.Cells(irRow, Col_TenVT).Value, "").Trim
                        DVTinh = Converts.ToStr(.Cells(irRow, Col_DVTinh).Value, "").Trim
                        VTKey = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & DVTinh
                        VTInfo = Row2Str(WBV.ActiveWorksheet, irRow, Col_NguonMua, Col_TrongLuong)
                        ' Hashtable.Add throws on a repeated key, so when an item appears twice,
                        ' the first row's source and weight are the ones kept.
                        If CurentHM.VL_CuocBien588.ContainsKey(VTKey) = False Then
                            CurentHM.VL_CuocBien588.Add(VTKey, VTInfo)
                        End If
                    End If
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Joins the two cells' values with sp_iDataRow; _FillDataRow splits on the same separator and
    ''' reads parts 0 and 1.
    ''' </summary>
    Private Function Row2Str(ByVal WS As SpreadsheetGear.IWorksheet, ByVal row As Integer, ByVal col1 As String, ByVal col2 As String) As String
        With WS
            Row2Str = CStr(.Cells(row, col1).Value) & ConstDefinition.sp_iDataRow & .Cells(row, col2).Value
        End With
    End Function
End Class
