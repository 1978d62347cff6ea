' Loads the QD1134 worksheet from the data folder into a list of delimited text lines the first
' time a lookup needs it, then answers lookups by material code. GetDMMay starts the load, finds
' the row whose twelfth field lists the code, and rebuilds selected fields into a new delimited
' string. The two converter functions rewrite free-text quantity columns into semicolon-framed
' segments, handling each "+"-separated part on its own. DataLines is the only shared state, and
' it stays cached once filled.
Imports BrameNix
Imports BrameNix.ConstDefinition

Namespace Zendaria.Mays.QD1134
Friend Module mQD1134
    ''' <summary>
    ''' Cached sheet rows. Each holds the uppercased first-column key followed by the other cells,
    ''' joined with sp_iDataRow. It stays Nothing until a load attempt reaches _LoadData_WS.
    ''' </summary>
    Private DataLines As List(Of String)

    Private Function _LoadData() As Boolean
        ' A missing file leaves DataLines as Nothing, so every later lookup retries the load and
        ' shows the message again.
        If Not IO.File.Exists(ZentaLio.PathData & "QD1134.edb") Then
            MessageBox.Show("Không tìm thấy file: QD1134.edb")
            Return False
        End If
        ' The view is used here only for its lock. The Finally block releases and disposes it on
        ' success, on exception and on early return.
        Dim wb As New SpreadsheetGear.Windows.Forms.WorkbookView
        wb.GetLock()
        Try
            wb.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(ZentaLio.PathData & "QD1134.edb", AppMain.MyCultureInfo)
            Dim WS As SpreadsheetGear.IWorksheet = wb.ActiveWorkbook.Worksheets("QD1134")
            If WS Is Nothing Then Return False
            Dim bOK As Boolean = _LoadData_WS(WS)
            WS = Nothing
            Return bOK
        Catch ex As Exception
            mEEr.Report(ex, "mQD1134._LoadData")
            Return False
        Finally
            wb.ReleaseLock()
            wb.Dispose()
            wb = Nothing
        End Try
    End Function

    Private Function _LoadData_WS(ByVal WS As SpreadsheetGear.IWorksheet) As Boolean
        Try
            ' The list is replaced before any check. A failed or partial read still leaves a
            ' non-null cache, so later lookups do not reload.
            DataLines = New List(Of String)
            If WS Is Nothing Then Return False
            Dim c0 As Integer = WS.UsedRange.Column
            Dim c1 As Integer = c0 + WS.UsedRange.ColumnCount
            Dim S As String
            Dim Line As String
            With WS
                ' Rows run from zero through UsedRange.Row + RowCount inclusive, and rows with a
                ' blank first cell are skipped. Columns run from 1 to c1 - 1, so every line has c1
                ' fields.
                For i As Integer = 0 To WS.UsedRange.Row + WS.UsedRange.RowCount
                    S = Converts.ToStr(.Cells(i, 0).Value).Trim.ToUpper
                    If S <> "" Then
                        Line = S
                        For c As Integer = 1 To c1 - 1
                            Line &= sp_iDataRow & Converts.ToStr(.Cells(i, c).Value)
                        Next
                        DataLines.Add(Line)
                    End If
                Next
            End With

            WS = Nothing
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mQD1134._LoadData_WS")
            Return False
        End Try
    End Function

    Friend Function GetDMMay(ByVal MSVT As String) As String
        Return _GetDMMay(MSVT)
    End Function

    Private Function _GetDMMay(ByVal MSVT As String) As String
        Try
            If DataLines Is Nothing Then _LoadData()
            If DataLines Is Nothing Then Return ""
            Dim arrLine As New List(Of String)
            ' This is a cheap substring prefilter over whole lines. It can match the code inside
            ' any field, so the exact check below is still needed.
            arrLine = DataLines.FindAll(Function(x As String) x.Contains(MSVT))
            If arrLine.Count = 0 Then Return ""
            Dim arr() As String
            Dim S As String = ""
            For i As Integer = 0 To arrLine.Count - 1
                arr = Split(arrLine(i), sp_iDataRow)
                ' Field 11 is a semicolon list of codes. A list item must equal MSVT after the
                ' item is trimmed and uppercased, so MSVT itself must already be uppercase. The
                ' first matching row wins. A row with fewer than 12 fields throws, and the whole
                ' lookup then returns "".
                If arr(11).Contains(MSVT) Then
                    arr = Split(arr(11), ";")
                    For j As Integer = 0 To arr.Length - 1
                        If arr(j).Trim.ToUpper = MSVT Then
                            S = arrLine(i)
                            GoTo NextStep
                        End If
                    Next
                End If
            Next
NextStep:
            If S = "" Then Return ""
            arr = Split(S, sp_iDataRow)
            Dim maVT As String = arr(0).Trim.ToUpper
            Dim tt0 As Double = Converts.ToDbl(arr(2))
            Dim tt1 As Double = Converts.ToDbl(arr(3))
            Dim tt2 As Double = Converts.ToDbl(arr(4))
            Dim tt3 As Double = Converts.ToDbl(arr(5))
            Dim dmnl As String = _GetDMMay_ConvertDMNL(arr(8))
            Dim dmtl As String = _GetDMMay_ConvertDMTL(arr(10))
            If arr.Length > 14 Then dmtl &= sp_iDataRow & arr(14)
            ' Fields are returned in this order: key, four numbers, converted field 8, then
            ' converted field 10 with field 14 appended when present.
            Return maVT & sp_iDataRow & tt0 & sp_iDataRow & tt1 & sp_iDataRow & tt2 & sp_iDataRow & tt3 & sp_iDataRow & dmnl & sp_iDataRow & dmtl
        Catch ex As Exception
            mEEr.Report(ex, "mQD1134._GetDMMay")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' For example, "1.234,5L" has "." before ",", so it becomes "1234.5L". The last character "L"
    ''' is the unit, and the number is parsed from "1234.5", giving ";L;1234.5;C;NL;;". Parts
    ''' separated by "+" are converted separately and joined with a literal "\\\".
    ''' </summary>
    Private Function _GetDMMay_ConvertDMNL(ByVal orgStr As String) As String
        Dim S As String = orgStr
        If S = "" Then Return ""
        If S.Contains("+") Then
            Dim arr() As String = Split(S, "+")
            S = _GetDMMay_ConvertDMNL(arr(0))
            For i As Integer = 1 To arr.Length - 1
                S &= "\\\" & _GetDMMay_ConvertDMNL(arr(i))
            Next
        Else
            If S.Contains(".") AndAlso S.Contains(",") Then
                If S.IndexOf(".") < S.IndexOf(",") Then
                    S = S.Replace(".", "")
                    S = S.Replace(",", ".")
                Else
                    S = S.Replace(",", "")
                End If
            End If
            Dim nl As String = S.Substring(S.Length - 1, 1)
            Dim sNum As Double = Converts.ToDbl(S.Substring(0, S.Length - 1).Replace(",", "."))
            S = ";" & nl & ";" & sNum & ";C;NL;;"
        End If
        Return S
    End Function

    Private Function _GetDMMay_ConvertDMTL(ByVal orgStr As String) As String
        Dim S As String = orgStr
        If S = "" Then Return ""
        If S.Contains("+") Then
            Dim arr() As String = Split(S, "+")
            S = _GetDMMay_ConvertDMTL(arr(0))
            For i As Integer = 1 To arr.Length - 1
                S &= "\\\" & _GetDMMay_ConvertDMTL(arr(i))
            Next
        Else
            Dim grStr As String = ""
            Dim sNum As Double
            ' The value is expected as "<number>x<group>". For example, "3x4/7" gives
            ' ";N1407;3;C;NC;;". Any other count of "x" pieces gives an empty group and zero.
            Dim arr() As String = Split(S, "x")
            If arr.Length = 2 Then
                sNum = Converts.ToDbl(arr(0))
                Select Case arr(1).Trim
                    Case "2/7"
                        grStr = "N1207"
                    Case "3/7"
                        grStr = "N1307"
                    Case "4/7"
                        grStr = "N1407"
                    Case "5/7"
                        grStr = "N1507"
                    Case "6/7"
                        grStr = "N1607"
                    Case "7/7"
                        grStr = "N1707"
                    Case Else
                        If arr(1).StartsWith("NLX") Then
                            grStr = arr(1)
                        Else
                            grStr = arr(1)
                        End If
                End Select
                ' Replace changes every "NTH." occurrence, not only the prefix.
                If grStr.StartsWith("NTH.") Then grStr = grStr.Replace("NTH.", "NTTH.")
            End If
            S = ";" & grStr & ";" & sNum & ";C;NC;;"
        End If
        Return S
    End Function
End Module
End Namespace
