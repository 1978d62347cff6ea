Option Explicit On
Imports SpreadsheetGear

Namespace SG
Public Module mSGFuncs
    Friend Function GetCellUniText(ByVal cell As SpreadsheetGear.IRange) As String
        Try
            If cell Is Nothing Then Return ""
            Dim cValue As String = mConverts.ToStr(cell.Value, "")
            If cValue = "" Then Return ""
            Dim sFontName As String = ""
            If Not cell.Font Is Nothing Then
                sFontName = mConverts.ToStr(cell.Font.Name, "")
            End If
            ' The ".vn" prefix is tested first and ignores case. The "vni" prefix or
            ' suffix test also ignores case.
            If sFontName.ToLower.StartsWith(".vn") Then
                Return mConverts.ABC2Uni(cValue)
            ElseIf sFontName.ToLower.StartsWith("vni") OrElse sFontName.ToLower.EndsWith("vni") Then
                Return mConverts.VniToUni(cValue)
            End If
            Return cValue
        Catch ex As Exception
            Call EEr.mEEr.Report(ex, "SG.GetCellUniText")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Tìm dòng cuối cùng có dữ liệu theo cột, bắt đầu từ dòng 'BatDau' và đi lên trên
    ''' </summary>
    ''' <param name="WS">: worksheet</param>
    ''' <param name="BatDau">: bắt đầu tìm dòng có dữ liệu từ dòng này đi lên.</param>
    ''' <param name="Col2Find">: tên cột xét dữ liệu</param>
    ''' <param name="Col2Find1">: tên cột xét dữ liệu</param>
    ''' <param name="Col2Find2">: tên cột xét dữ liệu</param>
    ''' <returns>index dòng cuối cùng có giá trị trong 1 trong 3 cột Col2Find,Col2Find1,Col2Find2 bắt đầu từ Row "BatDau"</returns>
    Public Function GetLastRow(ByRef WS As SpreadsheetGear.IWorksheet, ByVal BatDau As Long, _
                               Optional Col2Find As String = "A", Optional Col2Find1 As String = "B", Optional Col2Find2 As String = "C") As Long
        Dim lMax As Long
        Try
            If WS Is Nothing Then Return -1
            Dim l As Long = -1
            Dim l1 As Long = -1
            Dim l2 As Long = -1
            ' EndUp from row 65000 finds the last filled cell in each column. A column given as ""
            ' or "0" stays at -1 and cannot raise the maximum.
            If Col2Find <> "" And Col2Find <> "0" Then l = WS.Range(Col2Find & "65000").EndUp.Row
            If Col2Find1 <> "" And Col2Find1 <> "0" Then l1 = WS.Range(Col2Find1 & "65000").EndUp.Row
            If Col2Find2 <> "" And Col2Find2 <> "0" Then l2 = WS.Range(Col2Find2 & "65000").EndUp.Row

            ' This is the maximum of l, l1 and l2.
            lMax = Math.Max(Math.Max(l, l1), Math.Max(l, l2))
            ' After this step lMax is greater than BatDau, so the countdown below always ends,
            ' at BatDau at the latest.
            If lMax <= BatDau Then lMax = CLng(IIf(BatDau < WS.UsedRange.RowCount, WS.UsedRange.RowCount, BatDau + 1))
            With WS
                ' Row indexes are zero-based, so lMax + 1 gives the A1 row number. The walk
                ' stops at the first row, going upward, that has text in any of the active
                ' columns.
                Do Until lMax = BatDau
                    If (Col2Find <> "" And Col2Find <> "0" AndAlso (mConverts.ToStr( _
                        .Cells(Col2Find & (lMax + 1)).Value) <> "")) OrElse _
                        (Col2Find1 <> "" And Col2Find1 <> "0" AndAlso (mConverts.ToStr( _
                        .Cells(Col2Find1 & (lMax + 1)).Value) <> "")) OrElse _
                        (Col2Find2 <> "" And Col2Find2 <> "0" AndAlso (mConverts.ToStr( _
                        .Cells(Col2Find2 & (lMax + 1)).Value) <> "")) Then Exit Do
                    lMax -= 1
                Loop
            End With
            Return lMax
        Catch ex As Exception
            Call EEr.mEEr.Report(ex, "mSGFunctions.GetLastRow:lMax=" & lMax & ", BatDau=" & BatDau & ", Col2Find='" & Col2Find & "', Col2Find1='" & Col2Find1 & "', Col2Find2='" & Col2Find2 & "'")
            ' An error returns -1, the same value as when WS is Nothing.
            Return -1
        End Try
    End Function
End Module
End Namespace
