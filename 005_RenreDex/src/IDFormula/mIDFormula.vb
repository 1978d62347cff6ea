' Rewrites spreadsheet-style formulas stored in the cells of a DataTable between two forms. In one
' form a reference names a row by position; in the other it names the row by ID as column«RowID».
' ConvertAllTo_IDFormulas and ConvertAllTo_NormalFormulas walk every data cell, read the formula
' through Range, and pass it to the recursive converters ConvertFormulaToIDFormula and
' ConvertIDFormulaToFormula. The converters use GetRowID and GetRowIndex to map between the
' RowIndex and RowID columns, so both columns must hold integers. Converting back writes the row's
' current RowIndex plus one, so references follow rows whose positions changed in between.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports RenreDex.Zendaria
Imports RenreDex.Zendaria.WelroVan

Namespace IDFormula
    Module mIDFormula
        ''' <summary>
        ''' Reads the last two characters as a decimal character code, so "x65" gives "A". Substring
        ''' throws for text shorter than two characters, and CInt throws if those two characters are
        ''' not numeric.
        ''' </summary>
        Friend Function getp08(ByVal tempM2 As String) As String
            Return Chr(CInt(tempM2.Substring(tempM2.Length - 2, 2)))
        End Function

        Friend Sub ConvertAllTo_IDFormulas(ByRef Data As DataTable)
            'Chuyen tu dang cong thuc thong thuong sang dang cong thuc co ID
            If Data Is Nothing Then Exit Sub

            Dim i_Rows As Integer = Data.Rows.Count
            Dim i_Cols As Integer = Data.Columns.Count

            If i_Rows <= 0 Then Exit Sub
            If i_Cols <= 0 Then Exit Sub

            Dim s As String
            Dim arr() As String
            ' An empty filter selects every row, in RowIndex order. Only formula cells are
            ' rewritten, never RowIndex or RowID, so the visiting order does not change any
            ' lookup.
            Dim bRows() As DataRow = Data.Select("", "RowIndex")
            If bRows Is Nothing Then Exit Sub
            If bRows.Length <= 0 Then Exit Sub

            Dim r As DataRow
            Dim i_row As Integer
            Dim c As Integer
            Dim sTen As String
            Dim Rng As Range
            Dim FML As String
            Dim isProcessed As Boolean

            For i = 0 To bRows.Length - 1
                r = bRows(i)
                i_row = CInt(r("RowIndex"))

                For c = 0 To i_Cols - 1
                    sTen = Data.Columns(c).ColumnName
                    'Kiem tra du lieu cua no
                    Select Case sTen
                        ' These metadata columns are not scanned. RowID and RowIndex in particular
                        ' must stay untouched because every conversion looks rows up by them.
                        Case "State", "MSCV", "TenCV", "DVTinh", "TenCK", "Nhom", "FilterKeys", "RowID", "RowIndex", "Height"
                            Continue For
                    End Select

                    'Kiem tra noi dung Text
                    s = Converts.ToStr(r(c), "")
                    If s = "" Then Continue For
                    If s = "0" Then Continue For
                    ' Empty cells, "0" and the "Ñ" marker are left as stored.
                    If s = "Ñ" Then Continue For

                    ' A cell holds several fields joined by sp_iCell. It is treated as a formula
                    ' cell when a two-field value has a non-empty second field, or a longer value
                    ' has a non-empty third field; in a longer value, a non-empty second field
                    ' alone does not qualify.
                    arr = Split(s, ConstDefinition.sp_iCell)

                    If arr.Length > 1 Then
                        isProcessed = False
                        ' And evaluates both sides, which cannot fail here because arr has at
                        ' least two elements inside this block.
                        isProcessed = arr.Length = 2 And arr(1) <> ""
                        If isProcessed = False Then isProcessed = arr.Length > 2 AndAlso arr(2) <> ""

                        If isProcessed Then
                            ' Range parses the stored text so its Formula can be read and
                            ' replaced, and Rng.ToString turns it back into cell text.
                            Rng = New Range(1, 1, Converts.ToStr(r(c), ""))
                            FML = Rng.Formula
                            FML = FML.Trim
                            If FML <> "" Then
                                If FML.StartsWith("=") Then
                                    If FML = "=3085223*V304" Then
                                        FML = FML
                                    End If

                                    ' The leading "=" is removed before conversion and added back
                                    ' on write, so the comparison below sees the same form the
                                    ' converter returns.
                                    FML = FML.Substring(1)
                                    Dim sNewFML2 As String = ConvertFormulaToIDFormula(Data, FML)
                                    ' The cell is written only when some reference actually
                                    ' changed; otherwise it stays exactly as stored.
                                    If sNewFML2 <> FML Then
                                        Rng.Formula = "=" & sNewFML2
                                        r(c) = Rng.ToString
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next c
            Next i
        End Sub

        ''' <summary>
        ''' Converts by recursion. It converts the text inside the first bracketed call, splits the
        ''' result on each operator in the order &amp;, =, +, -, *, /, ;, : and converts every
        ''' piece, then replaces a bare piece that names a cell. Each later split reprocesses text
        ''' that is already converted. For example, "X+Y*2" splits on "+" into "X" and "Y*2", and
        ''' "Y*2" is split on "*" in its own call.
        ''' </summary>
        Friend Function ConvertFormulaToIDFormula(ByRef Data As DataTable, ByVal Formula As String) As String
            'Chuan hoa
            If Formula = "" Then Return Formula

            ' The leading "=" is optional, so both a whole stored formula and a fragment can be
            ' passed.
            If Formula.StartsWith("=") Then
                Formula = Formula.Substring(1)
            End If

            'Neu sau dau = la ket thuc thi thoi 
            If Formula = "" Then Return Formula

            'Has Formula->Process
            'Chuan hoa thanh So, ma Level Indent, Size
            'Kiem tra la So
            If Checks.IsNumber(Formula) Then
                ' Numeric pieces such as "2" or "0.5" are constants and end the recursion.
                Return Formula
            End If

            ' A single quoted literal returns before any operator split can cut it, so a quoted
            ' "a+b" stays whole.
            If IsString(Formula) Then
                Return Formula
            End If

            'Kiem tra Ham
            Dim n_start As Integer = Formula.IndexOf("(")
            Dim n_end As Integer
            Dim sHam As String
            Dim sTrong As String
            Dim sTempV As String

            Dim sNewFML As String

            ' Only the first "(" is examined. The text is rebuilt only when the value from
            ' TimNgoacDong lies after n_start; otherwise it is left for the operator splits.
            If n_start >= 0 Then
                n_end = EtaMath.EtaMath.TimNgoacDong(Formula, n_start)
                If n_end > n_start Then
                    sHam = Formula.Substring(0, n_start)
                    sTrong = Formula.Substring(n_start + 1, n_end - n_start - 1)
                    sTempV = ""
                    ' sTempV keeps whatever follows the closing bracket, such as "+1" in "F(x)+1",
                    ' which the operator splits below then handle.
                    If n_end + 1 < Formula.Length Then
                        sTempV = Formula.Substring(n_end + 1)
                    End If

                    ' Only the argument text is converted here and the name in sHam is kept. A
                    ' second call later in the text is reached through the operator splits.
                    sNewFML = ConvertFormulaToIDFormula(Data, sTrong)
                    Formula = sHam & "(" & sNewFML & ")" & sTempV
                End If
            End If
            'Tien hanh xu ly cong thuc de bo qua Ham
            Dim sp() As String

            ' Splits ignore brackets, so a piece may hold half of a call. Such pieces are recursed
            ' like any other and come back unchanged once they contain «.
            sp = Split(Formula, "&")
            If sp.Length > 1 Then
                sNewFML = ConvertFormulaToIDFormula(Data, sp(0))
                For i As Integer = 1 To sp.Length - 1
                    sNewFML = sNewFML & "&" & ConvertFormulaToIDFormula(Data, sp(i))
                Next
                Formula = sNewFML
            End If

            ' The leading "=" was already removed, so this split only meets comparisons inside the
            ' formula.
            sp = Split(Formula, "=")
            If sp.Length > 1 Then
                sNewFML = ConvertFormulaToIDFormula(Data, sp(0))
                For i As Integer = 1 To sp.Length - 1
                    sNewFML = sNewFML & "=" & ConvertFormulaToIDFormula(Data, sp(i))
                Next
                Formula = sNewFML
            End If


            sp = Split(Formula, "+")
            If sp.Length > 1 Then
                sNewFML = ConvertFormulaToIDFormula(Data, sp(0))
                For i As Integer = 1 To sp.Length - 1
                    sNewFML = sNewFML & "+" & ConvertFormulaToIDFormula(Data, sp(i))
                Next
                Formula = sNewFML
            End If

            ' A unary minus gives an empty first piece, as in "-X", and that piece returns at the
            ' empty check.
            sp = Split(Formula, "-")
            If sp.Length > 1 Then
                sNewFML = ConvertFormulaToIDFormula(Data, sp(0))
                For i As Integer = 1 To sp.Length - 1
                    sNewFML = sNewFML & "-" & ConvertFormulaToIDFormula(Data, sp(i))
                Next
                Formula = sNewFML
            End If

            sp = Split(Formula, "*")
            If sp.Length > 1 Then
                sNewFML = ConvertFormulaToIDFormula(Data, sp(0))
                For i As Integer = 1 To sp.Length - 1
                    sNewFML = sNewFML & "*" & ConvertFormulaToIDFormula(Data, sp(i))
                Next
                Formula = sNewFML
            End If

            sp = Split(Formula, "/")
            If sp.Length > 1 Then
                sNewFML = ConvertFormulaToIDFormula(Data, sp(0))
                For i As Integer = 1 To sp.Length - 1
                    sNewFML = sNewFML & "/" & ConvertFormulaToIDFormula(Data, sp(i))
                Next
                Formula = sNewFML
            End If


            ' Arguments separated by ";" and the two ends of a ":" range are converted separately,
            ' so each end of a range gets its own ID.
            sp = Split(Formula, ";")
            If sp.Length > 1 Then
                sNewFML = ConvertFormulaToIDFormula(Data, sp(0))
                For i As Integer = 1 To sp.Length - 1
                    sNewFML = sNewFML & ";" & ConvertFormulaToIDFormula(Data, sp(i))
                Next
                Formula = sNewFML
            End If

            sp = Split(Formula, ":")
            If sp.Length > 1 Then
                sNewFML = ConvertFormulaToIDFormula(Data, sp(0))
                For i As Integer = 1 To sp.Length - 1
                    sNewFML = sNewFML & ":" & ConvertFormulaToIDFormula(Data, sp(i))
                Next
                Formula = sNewFML
            End If


            ' Text holding an ID reference, from this call's own splits or an earlier conversion,
            ' is returned as is, which stops a reference from being converted twice.
            If Formula.Contains("«") Then
                Return Formula
            End If

            'Lay ID Row
            Dim pt As Point = GridFunctions.GetCellRowCol(Formula.Trim)
            ' Only a piece with both coordinates non-negative is replaced; anything else is kept
            ' as written.
            If pt.X >= 0 AndAlso pt.Y >= 0 Then
                ' Example: a reference with pt.X = 4 whose row has RowID 17 becomes ABCHex(pt.Y) &
                ' "«17»". A row that exists but has a negative RowID is still converted, because
                ' the Select test finds it.
                Dim r_ID As Integer = GetRowID(Data, pt.X)
                ' pt.X is used directly as the RowIndex key, and ConvertIDFormulaToFormula writes
                ' RowIndex + 1 back, so pt.X must be the zero-based form of the row number in the
                ' reference. A row that is not in the table keeps the reference as written.
                If r_ID >= 0 OrElse Data.Select("RowIndex=" & pt.X).Length > 0 Then Formula = ABCHex(pt.Y) & "«" & r_ID & "»"
            End If

            Return Formula
        End Function

        ''' <summary>
        ''' True only for text that starts and ends with a double quote and holds exactly two of
        ''' them. Two concatenated quoted strings give five split parts, so that text goes on to the
        ''' &amp; split instead.
        ''' </summary>
        Private Function IsString(ByVal str As String) As Boolean
            If str.StartsWith(ChrW(&H22)) = False Then Return False
            If str.EndsWith(ChrW(&H22)) = False Then Return False

            Dim arr() As String = Split(str, ChrW(&H22))
            If arr.Length = 3 Then
                Return True
            End If
            Return False
        End Function

        Friend Function GetRowID(ByRef Data As DataTable, ByVal RowIndex As Integer) As Integer
            ' The row whose RowIndex is RowIndex (the quantities table has no primary key to Find
            ' it by). A missing row returns -1.
            Dim dRows() As DataRow = Data.Select("RowIndex=" & RowIndex)
            If dRows.Length = 0 Then Return -1
            Dim dRow As DataRow = dRows(0)

            ' When several rows share a RowIndex, the first match is used. CInt throws if that
            ' row's RowID is DBNull.
            Return CInt(dRow("RowID"))
        End Function

        Friend Function GetRowIndex(ByRef Data As DataTable, ByVal RowID As Integer) As Integer
            ' With more than 100 rows in a table keyed on RowIndex, RowIndex values within 100 of
            ' RowID are probed first by key. This finds the row quickly only when its position is that close to its ID;
            ' otherwise the Select scan below does the work.
            If Data.Rows.Count > 100 AndAlso Data.PrimaryKey.Length > 0 Then
                Dim r As DataRow
                Dim i_rowindex As Integer
                ' With n = 0, RowID itself is probed twice. Example: RowID 250 probes 250, 249,
                ' 251 and so on, down to 150 and up to 350; candidates below zero are skipped.
                ' Find searches on the table's primary key.
                For n As Integer = 0 To 100
                    i_rowindex = RowID - n
                    If i_rowindex >= 0 Then
                        r = Data.Rows.Find(i_rowindex)
                        If r IsNot Nothing Then
                            If CInt(r("RowID")) = RowID Then
                                Return i_rowindex
                            End If
                        End If
                    End If

                    i_rowindex = RowID + n
                    r = Data.Rows.Find(i_rowindex)
                    If r IsNot Nothing Then
                        If CInt(r("RowID")) = RowID Then
                            Return i_rowindex
                        End If
                    End If
                Next
            End If

            ' The fallback scan returns the RowIndex of the first row with this RowID, or -1 when
            ' there is none.
            Dim bRows() As DataRow = Data.Select("RowID=" & RowID)
            If bRows Is Nothing Then Return -1
            If bRows.Length = 0 Then Return -1

            Return CInt(bRows(0)("RowIndex"))
        End Function

        ''' <summary>
        ''' Mirrors ConvertAllTo_IDFormulas, with the same column skips and field test. Unlike it,
        ''' there is no check for a null table, and the leading "=" is stripped when present rather
        ''' than required.
        ''' </summary>
        Friend Sub ConvertAllTo_NormalFormulas(ByRef Data As DataTable)
            'Chuyen tu dang cong thuc co ID sang dang cong thuc thong thuong
            Dim i_Cols As Integer = Data.Columns.Count

            Dim bRows() As DataRow = Data.Select("", "RowIndex")
            If bRows Is Nothing Then Exit Sub
            If bRows.Length <= 0 Then Exit Sub

            Dim r As DataRow

            Dim c As Integer
            Dim sTen As String

            Dim s As String
            Dim arr() As String
            Dim Rng As Range
            Dim FML As String
            Dim isProcessed As Boolean

            For i = 0 To bRows.Length - 1
                r = bRows(i)

                For c = 0 To i_Cols - 1
                    sTen = Data.Columns(c).ColumnName
                    'Kiem tra du lieu cua no
                    Select Case sTen
                        Case "State", "MSCV", "TenCV", "DVTinh", "TenCK", "Nhom", "FilterKeys", "RowID", "RowIndex", "Height"
                            Continue For
                    End Select

                    'Kiem tra noi dung Text
                    s = Converts.ToStr(r(c), "")
                    If s = "" Then Continue For
                    If s = "0" Then Continue For
                    If s = "Ñ" Then Continue For


                    arr = Split(s, ConstDefinition.sp_iCell)

                    If arr.Length > 1 Then
                        isProcessed = False
                        isProcessed = arr.Length = 2 And arr(1) <> ""
                        If isProcessed = False Then isProcessed = arr.Length > 2 AndAlso arr(2) <> ""

                        If isProcessed Then
                            Rng = New Range(1, 1, Converts.ToStr(r(c), ""))
                            FML = Rng.Formula.Trim
                            If FML <> "" Then
                                If FML = "=3085223*V«6»" Then
                                    FML = FML
                                End If

                                If FML.StartsWith("=") Then FML = FML.Substring(1)
                                ' The ID form is converted even when the stored formula lacks a
                                ' leading "=".
                                Dim sNewFML2 As String = ConvertIDFormulaToFormula(Data, FML)
                                If sNewFML2 <> FML Then
                                    Rng.Formula = "=" & sNewFML2
                                    r(c) = Rng.ToString
                                End If
                            End If
                        End If
                    End If
                Next c
            Next i
        End Sub

        ''' <summary>
        ''' Replaces each «id» with that row's position plus one. Operators and function names are
        ''' not parsed, because the ID form marks every reference explicitly.
        ''' </summary>
        Friend Function ConvertIDFormulaToFormula(ByRef Data As DataTable, ByVal IDFormula As String) As String
            'Chuan hoa
            If IDFormula = "" Then Return IDFormula
            If IDFormula.StartsWith("=") Then
                IDFormula = IDFormula.Substring(1)
            End If
            'Neu sau dau = la ket thuc thi thoi 
            If IDFormula = "" Then Return IDFormula

            'Has Formula->Process
            'Chuan hoa thanh So, ma Level Indent, Size
            'Kiem tra la So
            If Checks.IsNumber(IDFormula) Then
                Return IDFormula
            End If

            ' "º" becomes ":" before the « check, so this replacement also applies to text with no
            ' ID.
            IDFormula = IDFormula.Replace("º", ":")
            If IDFormula.Contains("«") = False Then Return IDFormula

            Dim n_iS As Integer
            Dim n_iE As Integer
            Dim s_id As String
            Dim i_id As Integer
            Dim n_idx As Integer
            ' Each pass resolves the first « and replaces every occurrence of that same «id». The
            ' loop ends when no « is left, or when a « has no » after it.
            Do
                n_iS = IDFormula.IndexOf("«")
                If n_iS < 0 Then Exit Do

                n_iE = IDFormula.IndexOf("»", n_iS)
                If n_iE < 0 Then Exit Do
                If n_iE > n_iS Then
                    s_id = IDFormula.Substring(n_iS + 1, n_iE - n_iS - 1)
                    ' CInt throws if the text between the marks is not an integer.
                    i_id = CInt(s_id)
                    n_idx = GetRowIndex(Data, i_id)
                    ' GetRowIndex returns -1 for an unknown ID, which is written as row 0.
                    ' Example: "V«6»*2", with RowID 6 at RowIndex 5, becomes "V6*2".
                    IDFormula = IDFormula.Replace("«" & s_id & "»", CStr(n_idx + 1))
                End If
            Loop

            Return IDFormula
        End Function
    End Module
End Namespace
