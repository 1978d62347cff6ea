Imports BrameNix
Imports BrameNix.ConstDefinition

''' <summary>
''' The hidden workbook the quantities sheet's formulas are worked out in (cTLData.CalcSheet): TienLuong_To_WS writes
''' the table's sheet columns (A = column 0 .. X = column 23) at sheet row RowIndex + 1, a cell's formula where it has
''' one, else its value, with the amounts of the work rows (R-U = KL x unit price, columns M x N..Q) as formulas;
''' TienLuong_From_WS reads the worked-out values of those formula cells back into the same cells ("value" &amp;
''' sp_iCell &amp; "formula", the amounts as numbers, 0 for an error). Formulas are written as the sheet keeps them (";" between
''' arguments, the culture of AppMain.OpenExcelCultureInfo).
''' </summary>
Friend Module HiddenWBV

    Private Const SoCot As Integer = 24
    Private _Book As SpreadsheetGear.IWorkbook
    ''' <summary>The cells written as formulas by the last TienLuong_To_WS (RowIndex, column index) and their formulas.</summary>
    Private _FormulaCells As New Dictionary(Of Point, String)

    Private Function IsWorkRow(ByVal r As DataRow) As Boolean
        Dim mscv As String = Converts.ToStr(r("MSCV"), "").Trim
        Return mscv <> "" AndAlso mscv <> "Ñ" AndAlso Not mscv.StartsWith("#") AndAlso mscv <> "@"
    End Function

    Friend Sub TienLuong_To_WS(ByVal dt As DataTable)
        _FormulaCells = New Dictionary(Of Point, String)
        If dt Is Nothing Then Exit Sub
        _Book = SpreadsheetGear.Factory.GetWorkbookSet(AppMain.OpenExcelCultureInfo).Workbooks.Add()
        Dim ws As SpreadsheetGear.IWorksheet = _Book.Worksheets(0)
        Dim ct As cCongTrinh = AppMain.MyCT
        For Each r As DataRow In dt.Rows
            Dim i As Integer = CInt(r("RowIndex"))
            If i < 0 Then Continue For
            Dim work As Boolean = IsWorkRow(r)
            For c As Integer = 0 To Math.Min(SoCot, dt.Columns.Count) - 1
                Dim f As String = ""
                Dim v As String = ""
                If work AndAlso c >= 17 AndAlso c <= 20 Then
                    f = "M" & (i + 1) & "*" & mMath.ABCHex(c - 4) & (i + 1)
                    If ct IsNot Nothing AndAlso ct.IsRound Then f = "ROUND(" & f & ";" & ct.Round_ThanhTien & ")"
                    f = "=" & f
                Else
                    Dim rg As New MiraLio.WelroVan.Range(i, c, Converts.ToStr(r(c), ""))
                    f = Converts.ToStr(rg.Formula, "")
                    v = Converts.ToStr(rg.Value, "")
                    If f = "" AndAlso v.StartsWith("=") Then f = v
                End If
                Try
                    If f.StartsWith("=") AndAlso f.Length > 1 Then
                        ws.Cells(i, c).Formula = f
                        _FormulaCells(New Point(i, c)) = f
                    ElseIf v <> "" Then
                        If IsNumeric(v) Then
                            ws.Cells(i, c).Value = CDbl(v)
                        Else
                            ws.Cells(i, c).Value = v
                        End If
                    End If
                Catch ex As Exception
                    ' A formula the sheet can't read stays as the table has it.
                End Try
            Next
        Next
    End Sub

    Friend Sub TienLuong_From_WS(ByVal dt As DataTable)
        If dt Is Nothing OrElse _Book Is Nothing Then Exit Sub
        Dim ws As SpreadsheetGear.IWorksheet = _Book.Worksheets(0)
        Dim rows As New Dictionary(Of Integer, DataRow)
        For Each r As DataRow In dt.Rows
            rows(CInt(r("RowIndex"))) = r
        Next
        For Each kv As KeyValuePair(Of Point, String) In _FormulaCells
            Dim p As Point = kv.Key
            If Not rows.ContainsKey(p.X) Then Continue For
            Dim r As DataRow = rows(p.X)
            Dim o As Object
            Try
                o = ws.Cells(p.X, p.Y).Value
            Catch ex As Exception
                o = "#Error"
            End Try
            Dim v As String = If(o Is Nothing, "0", If(TypeOf o Is Double, CStr(CDbl(o)), o.ToString))
            Dim s As String = Converts.ToStr(r(p.Y), "")
            If p.Y >= 17 AndAlso p.Y <= 20 AndAlso IsWorkRow(r) Then
                r(p.Y) = Converts.ToDbl(v, 0)
            ElseIf Split(s, sp_iCell).Length >= 8 Then
                ' The full cell layout (font, colours) keeps everything but its value.
                Dim rg As New MiraLio.WelroVan.Range(p.X, p.Y, s)
                rg.Value = v
                r(p.Y) = rg.ToStrX
            Else
                r(p.Y) = v & sp_iCell & kv.Value
            End If
        Next
    End Sub

End Module
