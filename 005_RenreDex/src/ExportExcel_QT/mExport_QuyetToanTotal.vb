' Fills the two settlement appendix sheets of an open workbook from its ĐGTH sheet. _Export loads
' the QuyetToan.xls template from the data folder and copies each of its QT_-prefixed sheets into
' the target workbook. _GetQTDataFromDGTH then flattens ĐGTH into a list of separator-joined rows,
' which Write_QuyetToan_PL03a and Write_QuyetToan_PL08b each lay out on their own sheet. The
' sheets must be copied first, since the writers look them up by name in the target workbook. In
' the list, each item group opens with an HM row and closes with a THM total row, which the
' writers number, sum and style.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports MiraLio
Imports BrameNix
Imports RenreDex.SG.mSGFunctions

Namespace ExportExcel_QT
Module mExport_QuyetToanTotal
  Friend Function Export(ByRef WBV As WorkbookView) As Boolean
    Return _Export(WBV)
  End Function
  Private Function _Export(ByRef WBV As WorkbookView) As Boolean
    Dim iTemplateFile As String = ZentaLio.PathData & "QuyetToan" & ".xls"
    If System.IO.File.Exists(iTemplateFile) = False Then
      MsgBox("Không tìm thấy file 'QuyetToan.xls'", MsgBoxStyle.Exclamation)
      Return False
    End If
    ' The template view is locked while loaded; after the Try it is unlocked and disposed even
    ' when an error was reported, because the Catch does not rethrow.
    Dim wbvTemplate As New WorkbookView
    wbvTemplate.GetLock()
    Try
      wbvTemplate.ActiveWorkbook = Factory.GetWorkbook(iTemplateFile, AppMain.MyCultureInfo)
      Dim s2 As IWorksheet
      For Each s2 In wbvTemplate.ActiveWorkbook.Worksheets
        If s2.Name.StartsWith("QT_") Then
          Global.Zendaria.SG.mSGFuncs.CopySheetWB2WB(s2.Name, wbvTemplate.ActiveWorkbook, WBV.ActiveWorkbook, False, True)
        End If
      Next
      ' Both writers receive the same list.
      Dim lstData As List(Of String) = _GetQTDataFromDGTH(WBV.ActiveWorkbook.Worksheets("ĐGTH"))
      Write_QuyetToan_PL03a(WBV.ActiveWorkbook.Worksheets("QT_PL03a"), lstData)
      Write_QuyetToan_PL08b(WBV.ActiveWorkbook.Worksheets("QT_PL08b"), lstData)
      ' True only when every step ran without throwing; otherwise the error is reported and the
      ' function returns False.
      _Export = True
    Catch ex As Exception
      Call mEEr.Report(ex, "", "", Nothing)
    End Try

    wbvTemplate.ReleaseLock()
    wbvTemplate.Dispose()
    wbvTemplate = Nothing
  End Function
  Private Function Write_QuyetToan_PL03a(ByRef WS As IWorksheet, ByVal lst As List(Of String)) As Boolean
    Try
      If WS Is Nothing Then Return False
      If lst Is Nothing Then Return False
      If lst.Count < 2 Then Return False

      With WS
        .WindowInfo.DisplayZeros = False
        ' The template keeps three sample rows, 17 to 19, which are wiped before writing.
        With .Range("A17:A19").EntireRow
          .Clear() : .ClearContents() : .ClearFormats()
        End With
        ' Inserting Count−3 rows below row 17 leaves exactly Count rows: with 5 entries, A18:A19
        ' is inserted and rows 17 to 21 take them.
        If lst.Count > 3 Then .Range("A18:A" & 18 + lst.Count - 4).EntireRow.Insert(InsertShiftDirection.Down)

        '----------------------------------------------------------------
        Dim iRow As Int32 = 16
        Dim sPart() As String
        Dim i As Int32
        Dim lstHM As New List(Of Int32)
        Dim Num As Int32 = 0 'So thu tu
        Dim hmRow As Int32 = -1
        '----------------------------------------------------------------
        .Range("A17:P19").NumberFormat = "General"
        '----------------------------------------------------------------
        For i = 0 To lst.Count - 1
          ' Cells is zero-based, so iRow 16 is sheet row 17, and formulas therefore refer to
          ' iRow+1.
          sPart = lst(i).Split(New String() {ConstDefinition.sp_iDataRow}, StringSplitOptions.None)
          ' An entry with fewer than four parts is skipped without using a row.
          If sPart.Length >= 4 Then
            ' HM rows get a number too. Num is 0 there, hidden by DisplayZeros, so the first item
            ' of a group shows 1.
            If sPart(0) <> "THM" Then
              .Cells(iRow, 0).Value = Num
            End If
            .Cells(iRow, 1).Formula = sPart(0) 'HM, THM
            .Cells(iRow, 2).Formula = sPart(1)
            .Cells(iRow, 3).Formula = sPart(2)
            .Cells(iRow, 4).Formula = sPart(3)
            .Cells(iRow, 8).Formula = sPart(4)
            If sPart(0) <> "HM" Then
              ' THM rows get these product formulas as well; when an HM came before, the SUM
              ' formulas below overwrite them.
              .Cells(iRow, 10).Formula = "=Ez*Iz".Replace("z", iRow + 1)
              .Cells(iRow, 11).Formula = "=Fz*Iz".Replace("z", iRow + 1)
              .Cells(iRow, 12).Formula = "=Gz*Iz".Replace("z", iRow + 1)
              .Cells(iRow, 13).Formula = "=Hz*Iz".Replace("z", iRow + 1)
            End If
            ' After a THM, Num −1 plus the increment gives 0 again for the next HM row.
            If sPart(0) = "HM" Then
              hmRow = iRow
              lstHM.Add(iRow)
              Num = 0
            ElseIf sPart(0) = "THM" Then
              lstHM.Add(iRow)
              Num = -1
              If hmRow > 0 Then
                For j As Int32 = 10 To 13
                  ' Sums run from the row under the HM to the row just above the total. Example:
                  ' HM at iRow 16 (row 17), items in rows 18 to 20, THM at iRow 20 (row 21) gives
                  ' SUM(K18:K20), with the column letter as mMath.ABCHex gives it for j.
                  .Cells(iRow, j).Formula = String.Format("=SUM({0}{1}:{0}{2})", mMath.ABCHex(j), hmRow + 2, iRow)
                Next
              End If
            End If
            iRow += 1
            Num += 1
          End If
        Next
        ' After the loop, iRow equals the sheet row number of the last written row, so these
        ' ranges end on it.
        Dim rgBorder As IRange = .Range("A17:O" & iRow)
        SetBorders_Common(rgBorder)
        With .Range("A17:O" & iRow)
          .Font.Name = "Times New Roman"
          .Font.Size = 11
          .VerticalAlignment = VAlign.Top
        End With
        .Range("A17:A" & iRow).HorizontalAlignment = HAlign.Center
        .Range("D17:D" & iRow).HorizontalAlignment = HAlign.Center
        .Range("E17:H" & iRow).NumberFormat = "###,##0.000"
        .Range("I17:N" & iRow).NumberFormat = "###,###,###,##0"
        ' iRow is reused as the loop variable here, walking each HM and THM row.
        For Each iRow In lstHM
          rgBorder = .Range("Az:Oz".Replace("z", iRow + 1))
          SetBorders_All(rgBorder)
          With .Range("Az:Oz".Replace("z", iRow + 1))
            .Font.Color = Color.Blue
            .Font.Bold = True
            .Font.Size -= 1
          End With
        Next
      End With
    Catch ex As Exception
      Call mEEr.Report(ex, "", "", Nothing)
    End Try
  End Function
  ''' <summary>
  ''' Same layout one row lower: template rows 18 to 20, with the part-4 factor in column J,
  ''' products in L, N, O and P, and group totals over L to P.
  ''' </summary>
  Private Function Write_QuyetToan_PL08b(ByRef WS As IWorksheet, ByVal lst As List(Of String)) As Boolean
    Try
      If WS Is Nothing Then Return False
      If lst Is Nothing Then Return False
      If lst.Count < 2 Then Return False

      With WS
        .WindowInfo.DisplayZeros = False
        With .Range("A18:A20").EntireRow
          .Clear() : .ClearContents() : .ClearFormats()
        End With
        If lst.Count > 3 Then .Range("A19:A" & 19 + lst.Count - 4).EntireRow.Insert(InsertShiftDirection.Down)

        '----------------------------------------------------------------
        Dim iRow As Int32 = 17
        Dim sPart() As String
        Dim i As Int32
        Dim lstHM As New List(Of Int32)
        Dim Num As Int32 = 0 'So thu tu
        Dim hmRow As Int32 = -1
        '----------------------------------------------------------------
        .Range("A18:P20").NumberFormat = "General"
        '----------------------------------------------------------------
        For i = 0 To lst.Count - 1
          sPart = lst(i).Split(New String() {ConstDefinition.sp_iDataRow}, StringSplitOptions.None)
          If sPart.Length >= 4 Then
            If sPart(0) <> "THM" Then
              .Cells(iRow, 0).Value = Num
            End If
            .Cells(iRow, 1).Formula = sPart(0) 'HM, THM
            .Cells(iRow, 2).Formula = sPart(1)
            .Cells(iRow, 3).Formula = sPart(2)
            .Cells(iRow, 4).Formula = sPart(3)
            .Cells(iRow, 9).Formula = sPart(4)
            If sPart(0) <> "HM" Then
              .Cells(iRow, 11).Formula = "=Ez*Jz".Replace("z", iRow + 1)
              .Cells(iRow, 13).Formula = "=Fz*Jz".Replace("z", iRow + 1)
              .Cells(iRow, 14).Formula = "=Gz*Jz".Replace("z", iRow + 1)
              .Cells(iRow, 15).Formula = "=Hz*Jz".Replace("z", iRow + 1)
            End If
            If sPart(0) = "HM" Then
              hmRow = iRow
              lstHM.Add(iRow)
              Num = 0
            ElseIf sPart(0) = "THM" Then
              lstHM.Add(iRow)
              Num = -1
              If hmRow > 0 Then
                For j As Int32 = 11 To 15
                  .Cells(iRow, j).Formula = String.Format("=SUM({0}{1}:{0}{2})", mMath.ABCHex(j), hmRow + 2, iRow)
                Next
              End If
            End If
            iRow += 1
            Num += 1
          End If
        Next
        Dim rgBorder As IRange = .Range("A18:Q" & iRow)
        SetBorders_Common(rgBorder)
        With .Range("A18:Q" & iRow)
          .Font.Name = "Times New Roman"
          .Font.Size = 11
          .VerticalAlignment = VAlign.Top
        End With
        .Range("A18:A" & iRow).HorizontalAlignment = HAlign.Center
        .Range("D18:D" & iRow).HorizontalAlignment = HAlign.Center
        .Range("E18:I" & iRow).NumberFormat = "###,##0.000"
        .Range("I18:P" & iRow).NumberFormat = "###,###,###,##0"
        For Each iRow In lstHM
          rgBorder = .Range("Az:Qz".Replace("z", iRow + 1))
          SetBorders_All(rgBorder)
          With .Range("Az:Qz".Replace("z", iRow + 1))
            .Font.Color = Color.Blue
            .Font.Bold = True
            .Font.Size -= 1
          End With
        Next
      End With
    Catch ex As Exception
      Call mEEr.Report(ex, "", "", Nothing)
    End Try
  End Function
  '----------------------------------------------------------------------------
  Private Function _GetQTDataFromDGTH(ByVal WS As IWorksheet) As List(Of String)
    Try
      Dim lst As New List(Of String) 'Total Du toan
      Dim sTT, sHM, sDonVi, sKhoiLuong, sDonGia, pp As String 'pp: Phương pháp tính
      With WS
        ' Scans from row index 4 to the end of the used range.
        For i As Int32 = 4 To .UsedRange.Row + .UsedRange.RowCount
          sTT = CStr(.Cells(i, 1).Value)
          ' "STT" in column B marks the heading of a group's table.
          If sTT = "STT" Then
            ' Every heading after the first closes the previous group with a THM total before
            ' opening a new HM.
            If lst.Count > 0 Then
              lst.Add(String.Concat("THM", ConstDefinition.sp_iDataRow, "TỔNG CỘNG", ConstDefinition.sp_iDataRow, ConstDefinition.sp_iDataRow, ConstDefinition.sp_iDataRow) & "")
            End If
            ' The group name sits two rows above the heading, in column A or else B, with its
            ' "HẠNG MỤC: " prefix removed.
            sHM = .Cells(i - 2, 0).Text
            If sHM = "" Then sHM = .Cells(i - 2, 1).Text
            If sHM <> "" Then sHM = sHM.Replace("HẠNG MỤC: ", "").Trim
            ' HM and THM rows carry five parts, three of them empty, so they have the same shape
            ' as item rows.
            lst.Add(String.Concat("HM", ConstDefinition.sp_iDataRow, sHM, ConstDefinition.sp_iDataRow, ConstDefinition.sp_iDataRow, ConstDefinition.sp_iDataRow) & "")
          ElseIf Converts.ToDbl(sTT, 0) > 0 Then
            sHM = .Cells(i, 2).Formula
            sDonVi = .Cells(i, 3).Formula
            sKhoiLuong = .Cells(i, 4).Formula
            sDonGia = .Cells(i, 5).Formula
            pp = .Cells(i, 6).Formula
            ' The part order is name, unit, quantity, unit price, method, which the writers place
            ' in B, C, D, E and I (PL03a) or J (PL08b).
            lst.Add(String.Concat(sHM, ConstDefinition.sp_iDataRow, sDonVi, ConstDefinition.sp_iDataRow, sKhoiLuong, ConstDefinition.sp_iDataRow, sDonGia, ConstDefinition.sp_iDataRow, pp))
          End If
        Next
        ' A final THM always closes the list, so a sheet with no STT heading yields one entry,
        ' which the writers reject since they need at least two.
        lst.Add(String.Concat("THM", ConstDefinition.sp_iDataRow, "TỔNG CỘNG", ConstDefinition.sp_iDataRow, ConstDefinition.sp_iDataRow, ConstDefinition.sp_iDataRow) & "")
      End With
      Return lst
    Catch ex As Exception
      Call mEEr.Report(ex, "", "", Nothing)
      ' Nothing on error; the writers return False for it.
      Return Nothing
    End Try
  End Function
End Module
End Namespace
