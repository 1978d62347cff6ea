' Evaluates spreadsheet-style formula text against a two-dimensional grid of cells, returning a
' Double, or a String when the text cannot be reduced to a number. EvaluateExpression strips a
' leading "=" and rewrites the text through RepairExpression, which handles exponent notation and
' unary minus and expands SUM and SUMIF into sums of cell addresses. It then repeatedly hands the
' innermost bracket group to TinhBieuThucTrongNgoacSauNhat, which evaluates named functions
' through TinhGiaTriHam and splices the value back in as text. Once no ")" remains, the text is
' split on +, -, *, / and ^ in that order and each piece is evaluated recursively, ending at a
' single cell address read through GetCellValue. Throughout, a String result ("#Error", "#NAME" or
' leftover text) signals failure, and callers detect it by type name rather than by value.
Imports System.Math
Imports FenveVia

Namespace EtaMath
    Public Module EtaMath


        ''' <summary>
        ''' Returns the index of the ")" that closes the bracket at ViTriNgoacMo, or -1 for a
        ''' negative start, an empty string, no match or an exception. Depth starts at 1 and the
        ''' scan begins one character later, so the character at ViTriNgoacMo itself is never
        ''' inspected. Example: in "f(a(b))" with ViTriNgoacMo = 1, depth rises to 2 at index 3,
        ''' falls to 1 at index 5 and to 0 at index 6, so 6 is returned.
        ''' </summary>
        Function TimNgoacDong(BieuThuc As String, ViTriNgoacMo As Integer) As Integer
            Return _TimNgoacDong(BieuThuc, ViTriNgoacMo)
        End Function
        Private Function _TimNgoacDong(BieuThuc As String,
                                ViTriNgoacMo As Integer) As Integer
            Try
                If ViTriNgoacMo < 0 Then
                    Return -1
                End If

                If BieuThuc = "" Then Return -1
                Dim OpenBracketCount As Integer = 1

                For k = ViTriNgoacMo + 1 To BieuThuc.Length - 1
                    If BieuThuc.Chars(k) = "(" Then
                        OpenBracketCount += 1
                    ElseIf BieuThuc.Chars(k) = ")" Then
                        OpenBracketCount -= 1
                    End If

                    If OpenBracketCount = 0 Then
                        Return k
                    End If
                Next
                Return -1
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "TimNgoacDong")
                Return -1
            End Try
        End Function
        ''' <summary>
        ''' Returns the index of the first KyTu after StartIndex that sits at bracket depth zero
        ''' relative to StartIndex, or -1. Example: "a(b;c);d" searched from 0 for ";" skips the ";"
        ''' at index 3, which is at depth 1, and returns 6.
        ''' </summary>
        Function TimKyTuNgangHang(BieuThuc As String, KyTu As String, StartIndex As Integer) As Integer
            Return _TimKyTuNgangHang(BieuThuc, KyTu, StartIndex)
        End Function
        Private Function _TimKyTuNgangHang(BieuThuc As String,
                                           KyTu As String, StartIndex As Integer) As Integer
            Try
                If StartIndex < 0 Then
                    Return -1
                End If

                If BieuThuc = "" Then Return -1
                Dim KyTuCount As Integer = 0
                For k = StartIndex + 1 To BieuThuc.Length - 1
                    If BieuThuc.Chars(k) = "(" Then
                        KyTuCount += 1
                    ElseIf BieuThuc.Chars(k) = ")" Then
                        KyTuCount -= 1
                    End If

                    If KyTuCount = 0 Then
                        ' A Char is compared with the String KyTu here, so a KyTu longer than one
                        ' character never matches.
                        If BieuThuc.Chars(k) = KyTu Then
                            Return k
                        End If
                    End If
                Next
                Return -1
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "_TimKyTuNgangHang")
                Return -1
            End Try
        End Function

        '=======================================================================
        Private Function TinhGiaTriHam(TenHam As String,
                                       BieuThucTrongNgoac As String,
                                       Cells(,) As WelroVan.Range) _
        As Object

            ' Dispatches on the lower-cased function name. BieuThucTrongNgoac is the content of an
            ' innermost group, so it holds no brackets and splitting on ";" separates the
            ' arguments cleanly. Each argument goes through EvaluateExpression, and a String
            ' coming back means it could not be reduced, so the function answers "#Error". Unknown
            ' names give "#NAME".
            Select Case TenHam.ToLower

                Case "max"
                    ' This is the seed for the running maximum, so a result is never below
                    ' -1000000000. With a single argument of -5, the loop gives Max(-1e9, -5) =
                    ' -5.
                    Dim v = -1000000000.0
                    Dim SubValues() = Split(BieuThucTrongNgoac, ";")
                    For k = 0 To SubValues.Length - 1
                        Dim temp = EvaluateExpression(SubValues(k), Cells)
                        If temp.GetType.ToString.EndsWith("String") Then
                            Return "#Error"
                        End If
                        v = Max(v, CDbl(temp))
                    Next
                    Return v
                Case "min"
                    ' This is the seed for the running minimum, so a result is never above
                    ' 1000000000.
                    Dim v = 1000000000.0
                    Dim SubValues() = Split(BieuThucTrongNgoac, ";")
                    For k = 0 To SubValues.Length - 1
                        Dim temp = EvaluateExpression(SubValues(k), Cells)
                        If temp.GetType.ToString.EndsWith("String") Then
                            Return "#Error"
                        End If
                        v = Min(v, CDbl(temp))
                    Next
                    Return v
                Case "round"
                    Dim SubValues() = Split(BieuThucTrongNgoac, ";")
                    ' Only the first argument is evaluated. The digit count in SubValues(1) is
                    ' converted as literal text, not computed.
                    Dim V1 = EvaluateExpression(SubValues(0), Cells)
                    If V1.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Dim V2 As Byte = 0

                    If (SubValues.Length = 2) Then
                        ' The digit count is capped at 15, the most Math.Round accepts. Without a
                        ' second argument V2 stays 0 and the value is rounded to a whole number
                        ' using .NET's default midpoint rule, so round(2.5) gives 2 and
                        ' round(2.346;2) gives 2.35.
                        V2 = Min(BrameNix.Converts.ToInt(SubValues(1), 0), 15)
                    End If
                    Return Round(V1, V2)

                Case "sin"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Return Sin(CDbl(temp))
                Case "cos"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Return Cos(CDbl(temp))
                Case "tan"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Return Tan(CDbl(temp))
                Case "abs"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    ' Abs and Floor receive temp as Object, so the overload is chosen at run time
                    ' from the value's actual numeric type.
                    Return Abs(temp)
                Case "acos", "arccos"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Return Acos(CDbl(temp))
                Case "asin", "arcsin"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Return Asin(CDbl(temp))
                Case "atan", "arctan"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Return Atan(CDbl(temp))
                Case "exp"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Return Exp(CDbl(temp))
                Case "floor"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Return Floor(temp)
                Case "ln"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    ' ln is the natural logarithm with no range check, so 0 gives negative
                    ' infinity and a negative argument gives NaN, unlike log below, which answers
                    ' "#Error".
                    Return Log(CDbl(temp))
                Case "sqr", "sqrt"
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If

                    Return Math.Sqrt(CDbl(temp))

                ' e and pi ignore the bracket content. They are written "e()" and "pi()" so that
                ' the innermost-group reduction reaches them.
                Case "e"

                    Return 2.718281828459045 'Math.E

                Case "pi"

                    Return 3.141592653589793

                ' log(x) is the natural logarithm and log(x;b) uses base b; for example, log(8;2)
                ' gives 3 up to rounding. A non-positive x or more than two arguments gives
                ' "#Error".
                Case "log"
                    Dim SubValues() = Split(BieuThucTrongNgoac, ";")
                    Dim V1 = EvaluateExpression(SubValues(0), Cells)
                    If V1.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    If V1 <= 0 Then Return "#Error"
                    If SubValues.Length = 1 Then
                        Return Log(V1)
                    ElseIf SubValues.Length = 2 Then
                        Dim V2 = EvaluateExpression(SubValues(1), Cells)
                        If V2.GetType.ToString.EndsWith("String") Then
                            Return "#Error"
                        End If
                        Return Log(V1, V2)
                    Else
                        Return "#Error"
                    End If
                ' An empty name is a plain grouping bracket: "(2+3)" evaluates its content and
                ' returns 5.
                Case ""
                    Dim temp = EvaluateExpression(BieuThucTrongNgoac, Cells)
                    If temp.GetType.ToString.EndsWith("String") Then
                        Return "#Error"
                    End If
                    Return temp
                Case Else
                    Return "#NAME"
            End Select
        End Function
        ''' <summary>
        ''' Reduces one innermost bracket group: the first ")" and the nearest "(" before it enclose
        ''' text with no brackets inside. The function name is taken from before the "(",
        ''' TinhGiaTriHam evaluates the name and content together, and the "name(content)" text is
        ''' replaced by the value. If the group was the whole expression, the numeric value itself
        ''' is returned, which tells the caller's loop to stop.
        ''' </summary>
        Private Function TinhBieuThucTrongNgoacSauNhat(Expression As String,
                                   Cells(,) As WelroVan.Range) As Object
            Try
                Dim k = Expression.IndexOf(")")
                ' With no ")" the text is returned unchanged. _EvaluateExpression only calls this
                ' method when a ")" exists.
                If k < 0 Then Return Expression
                Dim k0 = k
                While k >= 0
                    k -= 1
                    If k < 0 Then
                        Exit While
                    End If
                    If Expression.Chars(k) = "(" Then
                        Exit While
                    End If
                End While

                ' A ")" with no "(" before it cannot be reduced. Returning the text unchanged lets
                ' the caller see that no progress was made and stop.
                If k < 0 Then
                    Return Expression
                End If
                ' Groups of any length are reduced, including "()" as in "pi()" and "(5)".
                If k0 - k - 1 < 0 Then
                    Return Expression
                End If

                ' Example: "2*max(1;3)+1" has ")" at 9 and "(" at 5, so the content is "1;3".
                ' Scanning back from 5 stops at "*" (index 1), giving the name "max", and the
                ' returned text is "2*3+1".
                Dim BieuThucTrongNgoac = Expression.Substring(k + 1, k0 - k - 1)
                Dim TenHam = ""
                ' The function name is the text between the previous "+", "-", "*", "/", "(", ";",
                ' "^" or "¥" and the opening bracket. An empty name means plain grouping.
                If k > 0 Then
                    ' "¥" is a delimiter because RepairExpression uses it to mark a unary minus.
                    ' "2*-sin(1)" arrives as "2*¥sin(1)", and the scan stops at "¥" to give the
                    ' name "sin".
                    Const ds = "+-*/(;^¥"
                    k0 = k
                    While k >= 0
                        k -= 1
                        If k < 0 Then
                            Exit While
                        End If
                        If ds.Contains(Expression.Chars(k)) Then
                            Exit While
                        End If
                    End While
                    TenHam = Expression.Substring(k + 1, k0 - k - 1)
                End If

                Dim v = TinhGiaTriHam(TenHam, BieuThucTrongNgoac, Cells)
                ' An error text such as "#Error" or "#NAME" becomes the whole result. The caller
                ' carries it down to the final address lookup, which fails and returns that text
                ' unchanged.
                If v.GetType.ToString.EndsWith("String") Then
                    Return v
                End If

                ' The whole expression was this one call, so the number is returned as is, and the
                ' caller treats a numeric type as the final answer.
                If Expression = TenHam & "(" & BieuThucTrongNgoac & ")" Then Return v
                ' Replace turns v into text and rewrites every identical group at once. A negative
                ' value can leave "*-" behind, which the second RepairExpression pass in
                ' _EvaluateExpression marks with "¥".
                Expression = Expression.Replace(TenHam & "(" & BieuThucTrongNgoac & ")", v)
                Return Expression
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "EtaMath.TinhBieuThucTrongNgoacSauNhat")
                Return "#Error"
            End Try
        End Function
        ''' <summary>
        ''' Rewrites each "SUM(range)" into a bracketed sum of cell addresses via RepairSUM, so
        ''' later stages only see "+" and addresses. The match is case-sensitive, and only a SUM at
        ''' the very start or directly after a space or one of + - * / \ ^ is rewritten. Example:
        ''' "2+SUM(A1:B2)" becomes "2+(" followed by the four addresses joined by "+", then ")".
        ''' </summary>
        Private Function RepairSUMs(ByRef Expression As String) As String
            If Expression = "" Then Return Expression
            If Expression.Contains("SUM(") = False Then
                Return Expression
            End If
            'Sua SUM khi gap SUM(A1: C4) o dang bat dau
            If Expression.Contains("SUM(") Then
                If Expression.StartsWith("SUM(") Then
                    Dim k1 = Expression.IndexOf("SUM(")
                    k1 += 4
                    ' k1 points just past "(", so the search runs from there at depth 1 and k2 is
                    ' the closing bracket. The content is Substring(k1, k2 - k1).
                    Dim k2 = TimNgoacDong(Expression, k1)
                    If k2 > k1 Then
                        Dim s1 = Expression.Substring(k1, k2 - k1)
                        s1 = RepairSUM(s1)
                        ' The leading "SUM" is dropped while the content stays in brackets, so it
                        ' still groups as one term.
                        Expression = "(" & s1 & ")" & Expression.Substring(k2 + 1)
                    End If
                End If
            End If
            Dim Operators = " +-*/\^"
            Dim gop As String
            For i = 0 To Operators.Length - 1
                gop = Operators.Chars(i) & "SUM("

                If Expression.Contains("SUM(") = False Then
                    Exit For
                End If

                Dim dt = 0
                ' Loops until no match is left or no closing bracket is found. The counter caps it
                ' at 101 rewrites per operator.
                While 10 > 8
                    If Expression.Contains(gop) = False Then Exit While
                    Dim k1 = Expression.IndexOf(gop)
                    k1 += gop.Length
                    Dim k2 = TimNgoacDong(Expression, k1)
                    If k2 <= k1 Then
                        Exit While
                    End If
                    Dim s1 = Expression.Substring(k1, k2 - k1)
                    s1 = RepairSUM(s1)
                    ' The prefix has length k1 - gop.Length + 1, so it keeps the operator
                    ' character and drops only "SUM".
                    Expression = Expression.Substring(0, k1 - gop.Length + 1) & "(" & s1 & ")" & Expression.Substring(k2 + 1)
                    dt += 1
                    If dt > 100 Then Exit While
                End While

            Next

            Return Expression
        End Function
        ''' <summary>
        ''' Turns SUM bracket content into text to splice back. Blank gives 0, a number gives itself
        ''' as a Double, text without ":" is returned unchanged, and "start:end" becomes every
        ''' address in the rectangle joined by "+". More than one ":" or an endpoint that cannot be
        ''' parsed gives "#Error".
        ''' </summary>
        Private Function RepairSUM(Range As String) As Object
            Try
                '+++SUM=============:
                If Range.Trim = "" Then
                    Return 0
                End If
                If Checks.IsNumber(Range) Then
                    Return BrameNix.Converts.ToDbl(Range, 0)
                End If
                Dim sub0 = Split(Range, ":")
                If sub0.Length = 1 Then Return sub0(0)
                If sub0.Length = 2 Then
                    Dim p1 = EtaMath.GetCellRowCol(sub0(0))
                    Dim p2 = EtaMath.GetCellRowCol(sub0(1))
                    If p1.X < 0 Then Return "#Error"
                    If p1.Y < 0 Then Return "#Error"
                    If p2.X < 0 Then Return "#Error"
                    If p2.Y < 0 Then Return "#Error"

                    Dim r = ""
                    ' Min and Max make the order of the corners irrelevant, so "B2:A1" gives the
                    ' same list as "A1:B2". X is the zero-based row and Y the column, as
                    ' GetCellRowCol returns them. Addresses are emitted row by row, each formed
                    ' from ABCHex of the column followed by the 1-based row i + 1.
                    For i = Min(p1.X, p2.X) To Max(p1.X, p2.X)
                        For j = Min(p1.Y, p2.Y) To Max(p1.Y, p2.Y)
                            r = r & "+" & BrameNix.ZentaLio.ABCHex(j) & (i + 1)
                        Next
                    Next
                    If r.StartsWith("+") Then
                        r = r.Substring(1)
                    End If
                    Return r
                End If
                Return "#Error"
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "EtaMath.TinhSUM:" & " Rang='" & Range & "'")
                Return "#Error"
            End Try
        End Function

        '++++++++++++++SUMIF++++++++++++++++++++
        Function IsSatisfy(value As Object, condition As String) As Boolean
            Return _IsSatisfy(value, condition)
        End Function
        ''' <summary>
        ''' Accepted conditions are: empty, which is always true; for an empty value, IS NULL, NULL,
        ''' =NULL or ''; a number, compared numerically; 'text', an exact case-sensitive match; and
        ''' LIKE 'pattern' with an optional leading and/or trailing "*". Any other condition, or an
        ''' exception, returns False.
        ''' </summary>
        Private Function _IsSatisfy(value As Object, condition As String) As Boolean
            Try
                condition = condition.Trim
                If condition = "" Then Return True
                Dim sValue = BrameNix.Converts.ToStr(value, "")
                ' An empty value can only satisfy a null-style condition and never reaches the
                ' numeric or text tests.
                If sValue = "" Then
                    Return condition.ToUpper = "IS NULL" Or
                           condition.ToUpper = "NULL" Or
                           condition.Replace(" ", "").ToUpper = "=NULL" Or
                           condition = "''"
                End If

                ' A numeric condition also needs a numeric value; text such as "abc" simply fails.
                If Checks.IsNumber(condition) Then
                    If Not Checks.IsNumber(sValue) Then Return False
                    Return BrameNix.Converts.ToDbl(sValue, 0) = BrameNix.Converts.ToDbl(condition, 0)
                End If

                If condition.StartsWith("'") Then
                    If condition.EndsWith("'") Then
                        Dim s = condition.Substring(1, condition.Length - 2)
                        Return s = sValue
                    Else
                        Return False
                    End If
                End If
                If condition.ToUpper.StartsWith("LIKE '") Then
                    ' "LIKE " is five characters long, so s starts at the opening quote, and the
                    ' next line strips that quote and the last character. Example: "LIKE '*ab*'"
                    ' yields "*ab*" and tests Contains("ab").
                    Dim s = condition.Substring(5)
                    s = s.Substring(1, s.Length - 2)
                    ' Only a leading and/or trailing "*" acts as a wildcard; a "*" inside the
                    ' pattern is matched literally.
                    If s.StartsWith("*") Then
                        If s.EndsWith("*") Then
                            Return sValue.Contains(s.Substring(1, s.Length - 2))
                        Else
                            Return sValue.EndsWith(s.Substring(1))
                        End If
                    Else
                        If s.EndsWith("*") Then
                            Return sValue.StartsWith(s.Substring(0, s.Length - 1))
                        Else
                            Return sValue = s
                        End If
                    End If
                End If

                Return False
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "IsSatisfy")
                Return False
            End Try

        End Function
        ''' <summary>
        ''' Expands "scanRange;condition;sumRange" into a "+"-joined list of addresses whose rows
        ''' pass IsSatisfy. Only the column of the scan range's start corner is tested. For each
        ''' matching row i, the address uses the sum range's start column with that same row i, so
        ''' the sum range's own rows are not used. Rows beyond the grid are skipped, and if no row
        ''' matches the result is empty text.
        ''' </summary>
        Private Function RepairSUMIF(InBracketExpressions As String,
                              Cells(,) As WelroVan.Range) As Object
            Try
                '+++SUM=============:
                If InBracketExpressions.Trim = "" Then
                    Return 0
                End If

                ' Exactly three parts are required, so the condition itself cannot contain ";".
                Dim sub0 = Split(InBracketExpressions, ";")
                If sub0.Length > 2 Then
                    If sub0.Length = 3 Then

                        Dim QuetRange = Split(sub0(0), ":")
                        If QuetRange.Length = 1 Then Return "#Error"
                        Dim pBegin = EtaMath.GetCellRowCol(QuetRange(0))
                        Dim pEnd = EtaMath.GetCellRowCol(QuetRange(1))
                        If pBegin.X < 0 Then Return "#Error"
                        If pBegin.Y < 0 Then Return "#Error"
                        If pEnd.X < 0 Then Return "#Error"
                        If pEnd.Y < 0 Then Return "#Error"

                        Dim SumRange = Split(sub0(2), ":")
                        If SumRange.Length = 1 Then Return "#Error"
                        Dim psumBegin = EtaMath.GetCellRowCol(SumRange(0))
                        Dim psumEnd = EtaMath.GetCellRowCol(SumRange(1))
                        If psumBegin.X < 0 Then Return "#Error"
                        If psumBegin.Y < 0 Then Return "#Error"
                        If psumEnd.X < 0 Then Return "#Error"
                        If psumEnd.Y < 0 Then Return "#Error"

                        ' The first array dimension is indexed by row and the second by column, as
                        ' in GetCellValue. So nColumn bounds the row index i and nRow bounds the
                        ' column pBegin.Y.
                        Dim nColumn = Cells.GetLength(0)
                        Dim nRow = Cells.GetLength(1)
                        Dim r = ""
                        If pBegin.Y < nRow Then
                            For i = Min(pBegin.X, pEnd.X) To Max(pBegin.X, pEnd.X)
                                If i < nColumn AndAlso IsSatisfy(Cells(i, pBegin.Y).Value, sub0(1)) Then
                                    ' Example: if rows 0 and 2 of the scanned column satisfy the
                                    ' condition, the result is two addresses in the sum range's
                                    ' start column, for rows 1 and 3, joined by "+".
                                    r = r & "+" & BrameNix.ZentaLio.ABCHex(psumBegin.Y) & (i + 1)
                                End If
                            Next
                        End If
                        If r.StartsWith("+") Then
                            r = r.Substring(1)
                        End If
                        Return r
                    End If
                End If

                Return "#Error"

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "EtaMath.RepairSUMIF:" & " InBracketExpressions='" & InBracketExpressions & "'")
                Return "#Error"
            End Try
        End Function
        ''' <summary>
        ''' Performs the same rewriting as RepairSUMs but for "SUMIF(". Because the grid is needed
        ''' to test conditions, the text is returned unchanged when Cells is Nothing. "SUM(" never
        ''' occurs inside "SUMIF(", so running RepairSUMs first leaves SUMIF calls intact.
        ''' </summary>
        Private Function RepairSUMIFs(ByRef Expression As String, Cells(,) As WelroVan.Range) As String
            If Expression = "" Then Return Expression
            If Expression.Contains("SUMIF(") = False Then
                Return Expression
            End If
            If Cells Is Nothing Then
                Return Expression
            End If

            'Sua SUMIF khi gap SUMIF(...) o dang bat dau
            If Expression.Contains("SUMIF(") Then
                If Expression.StartsWith("SUMIF(") Then
                    Dim k1 = Expression.IndexOf("SUMIF(")
                    k1 += 6
                    Dim k2 = TimNgoacDong(Expression, k1)
                    If k2 > k1 Then
                        Dim s1 = Expression.Substring(k1, k2 - k1)
                        s1 = RepairSUMIF(s1, Cells)
                        ' Brackets are added only for a multi-address result. A single address or
                        ' empty text is spliced in bare, so "2*SUMIF(...)" with one match becomes
                        ' "2*" followed by that address.
                        If s1.Contains("+") Then s1 = "(" & s1 & ")"
                        Expression = s1 & Expression.Substring(k2 + 1)
                    End If
                End If
            End If
            Dim Operators = " +-*/\^"
            Dim gop As String
            For i = 0 To Operators.Length - 1
                gop = Operators.Chars(i) & "SUMIF("
                If Expression.Contains("SUMIF(") = False Then
                    Exit For
                End If

                Dim dt = 0
                While 10 > 8
                    If Expression.Contains(gop) = False Then Exit While
                    Dim k1 = Expression.IndexOf(gop)
                    k1 += gop.Length
                    Dim k2 = TimNgoacDong(Expression, k1)
                    If k2 <= k1 Then
                        Exit While
                    End If
                    Dim s1 = Expression.Substring(k1, k2 - k1)
                    s1 = RepairSUMIF(s1, Cells)
                    If s1.Contains("+") Then s1 = "(" & s1 & ")"
                    ' Keeps the operator character and drops "SUMIF". Unlike RepairSUMs, the
                    ' original bracket pair is replaced rather than kept.
                    Expression = Expression.Substring(0, k1 - gop.Length + 1) & s1 & Expression.Substring(k2 + 1)
                    dt += 1
                    If dt > 100 Then Exit While
                End While

            Next

            Return Expression
        End Function

        ''' <summary>
        ''' Normalises the text before it is split on operators. Exponent notation becomes a power
        ''' of ten, with multiply or divide chosen from the nearest preceding + - * / or (. The
        ''' first occurrence decides for every occurrence, and with no operator before it nothing is
        ''' rewritten. Example: "2*1.5E+3" becomes "2*1.5*10^3".
        ''' </summary>
        Private Sub RepairExpression(ByRef Expression As String, Cells(,) As WelroVan.Range)
            Dim k As Integer
            If Expression.Contains("E+") Then
                k = Expression.IndexOf("E+")
                If k > 0 Then

                    Dim operators = "+-*/("
                    Do
                        k -= 1
                    Loop While k >= 0 AndAlso operators.Contains(Expression.Chars(k)) = False
                    If k >= 0 Then
                        If Expression.Chars(k) = "/" Then
                            ' After "/", a positive exponent becomes a further division, so
                            ' "2/3E+2" becomes "2/3/10^2", which is 2/300.
                            Expression = Expression.Replace("E+", "/10^")
                        Else
                            Expression = Expression.Replace("E+", "*10^")
                        End If
                    End If
                End If
            End If
            If Expression.Contains("E-") Then
                k = Expression.IndexOf("E-")
                If k > 0 Then

                    Dim operators = "+-*/("
                    Do
                        k -= 1
                    Loop While k >= 0 AndAlso operators.Contains(Expression.Chars(k)) = False
                    If k >= 0 Then
                        If Expression.Chars(k) = "/" Then
                            ' After "/", a negative exponent flips to multiplication. "2/3E-2"
                            ' becomes "2/3*10^2", which the split on "*" (done before "/")
                            ' evaluates as (2/3)*100, equal to 2/0.03.
                            Expression = Expression.Replace("E-", "*10^")
                        Else
                            Expression = Expression.Replace("E-", "/10^")
                        End If
                    End If
                End If
            End If
            ' "+-" folds into a subtraction: "5+-2" becomes "5-2".
            Expression = Expression.Replace("+-", "-")
            ' A unary minus after *, / or ^ is marked "¥" so the later split on "-" does not cut
            ' it off, and _EvaluateExpression turns a leading "¥" back into "-". Example: "2*-3"
            ' becomes "2*¥3", splits on "*" into "2" and "¥3", and gives -6.
            Expression = Expression.Replace("*-", "*¥")
            Expression = Expression.Replace("/-", "/¥")
            Expression = Expression.Replace("^-", "^¥")

            ' SUM expansion runs before SUMIF, and both produce only addresses, "+" and brackets.
            Expression = RepairSUMs(Expression)
            Expression = RepairSUMIFs(Expression, Cells)
            Return
        End Sub
        ''' <summary>
        ''' Parses upper-case letters followed by digits into a zero-based Point with X = row and Y
        ''' = column, and any failure gives (-1, -1). Lower-case letters, a leading digit, no digits
        ''' or a row of 0 all fail. Example: "C12" gives row 11 and the column that ABCHexU returns
        ''' for "C".
        ''' </summary>
        Private Function GetCellRowCol(CellAddress As String) As Point
            If CellAddress = "" Then Return New Point(-1, -1)
            Dim k = -1
            For i = 0 To CellAddress.Length - 1
                If "0" <= CellAddress.Chars(i) And CellAddress.Chars(i) <= "9" Then
                    k = i
                    Exit For
                End If
                If Not ("A" <= CellAddress.Chars(i) And CellAddress.Chars(i) <= "Z") Then
                    Return New Point(-1, -1)
                End If
                If k > 2 Then
                    Return New Point(-1, -1)
                End If
            Next
            ' k = 0 means there were no letters before the first digit, and k = -1 means no digit
            ' was found.
            If k <= 0 Then Return New Point(-1, -1)
            Dim c = BrameNix.ZentaLio.ABCHexU(CellAddress.Substring(0, k))
            If c < 0 Then Return New Point(-1, -1)
            ' Rows are 1-based in the address, so "1" maps to row 0 and "0" maps to -1, which
            ' fails.
            Dim r = BrameNix.Converts.ToInt(CellAddress.Substring(k), 0) - 1
            If r < 0 Then Return New Point(-1, -1)
            Return New Point(r, c)
        End Function
        ''' <summary>
        ''' Returns the addressed cell's Value only when the address parses, lies within the array
        ''' bounds, the cell exists and its Description is "ValueOK". Every other case returns the
        ''' text "#Error", which _EvaluateExpression treats as failure.
        ''' </summary>
        Private Function GetCellValue(Address As String,
                               Cells(,) As WelroVan.Range) As Object
            Dim ret As Object = "#Error"
            If Cells Is Nothing Then
                Return ret
            End If
            Dim p = GetCellRowCol(Address)
            If p.X < 0 Then Return ret
            If p.Y < 0 Then Return ret
            If p.X > Cells.GetUpperBound(0) Then
                Return ret
            End If
            If p.Y > Cells.GetUpperBound(1) Then
                Return ret
            End If

            Try
                If Cells(p.X, p.Y) Is Nothing Then
                    Return ret
                End If
            Catch ex As Exception

            End Try

            With Cells(p.X, p.Y)
                If .Description = "ValueOK" Then
                    Return .Value
                Else
                    Return ret
                End If
            End With
        End Function
        ''' <summary>
        ''' This is the public entry point. The operator splits below recurse through it, so each
        ''' piece gets the full treatment, including the "¥" and number checks.
        ''' </summary>
        Function EvaluateExpression(Expression As String,
                                          Cells(,) As WelroVan.Range) As Object
            Return _EvaluateExpression(Expression, Cells)
        End Function
        Private Function _EvaluateExpression(Expression As String,
                                          Cells(,) As WelroVan.Range) As Object
            Try
                'Bo dau = khi do ham từ Excel copy paste qua
                If Expression.StartsWith("=") Then
                    Expression = Expression.Substring(1)
                End If

                If Expression = "" Then
                    Return Expression
                End If
                ' A piece split off after "*", "/" or "^" may start with the "¥" marker. Turning
                ' it back into "-" lets the numeric check or the "-" split handle it, so "¥A1"
                ' becomes "-A1", which is 0 - A1.
                If Expression.StartsWith("¥") Then
                    Expression = "-" & Expression.Substring(1)
                End If

                ' Shortcut for a whole ROUND call: the last character is dropped as the closing
                ' bracket, and the first argument is evaluated with DerChar replaced by ".".
                ' mMath.Round is used when that argument is numeric and a digit count follows.
                ' Otherwise evaluation continues on the stripped inner text, so "ROUND(2.5)"
                ' yields 2.5 unrounded.
                If Expression.ToUpper.StartsWith("ROUND(") Then
                    Expression = Expression.Substring("ROUND(".Length)
                    Expression = Expression.Substring(0, Expression.Length - 1)
                    Dim sub1 = Split(Expression, ";")
                    sub1(0) = _EvaluateExpression(sub1(0).Replace(BrameNix.Converts.DerChar, "."), Cells)

                    If Checks.IsNumber(sub1(0)) AndAlso (sub1.Length > 1) Then
                        Return mMath.Round(BrameNix.Converts.ToDbl(sub1(0), 0),
                                     BrameNix.Converts.ToInt(sub1(1), 0))
                    End If
                End If
                If Checks.IsNumber(Expression) Then
                    ' A percent literal accepted by Checks.IsNumber is divided by 100, so "15%"
                    ' gives 0.15.
                    If Expression.EndsWith("%") Then
                        Return CDbl(Expression.Substring(0, Expression.Length - 1)) / 100
                    Else
                        ' If CDbl rejects text that Checks.IsNumber accepted, the error is
                        ' swallowed and the text goes on to the general parser.
                        Try
                            Return CDbl(Expression)
                        Catch
                        End Try
                    End If
                End If
                ' The first pass must come before bracket reduction because SUM and SUMIF
                ' expansion add brackets of their own.
                RepairExpression(Expression, Cells)
                ' Each pass reduces one innermost group; for example, "(1+2)*4" becomes "3*4"
                ' after one pass. A numeric result means the whole text collapsed to one call. A
                ' result equal to the input means no progress, such as a stray ")", and the text
                ' is returned as is.
                Do
                    Dim rr As Object
                    Const s = ")"
                    If Expression.IndexOf(s) < 0 Then Exit Do
                    rr = TinhBieuThucTrongNgoacSauNhat(Expression, Cells)
                    Dim st = rr.GetType.ToString
                    ' Type names come from GetType.ToString, for example "System.Double" or
                    ' "System.Int32".
                    If st.EndsWith("Double") Or
                   st.EndsWith("Single") Or
                   st.EndsWith("Integer") Or
                   st.EndsWith("Int32") Then
                        Return rr
                    End If
                    If BrameNix.Converts.ToStr(rr, "") = Expression Then
                        Return Expression
                    End If
                    Expression = CStr(rr)
                Loop

                If Checks.IsNumber(Expression) Then
                    Return CDbl(Expression)
                End If

                ' A second pass is needed because substituted values can bring in "*-" from a
                ' negative result or "E+" from the text form of a large Double, and both need the
                ' same rewriting.
                RepairExpression(Expression, Cells)
                '+=========================================================
                Dim terms() = Split(Expression, "+")
                If terms.Length > 1 Then
                    Dim rp As Object
                    Dim r2 As Object = 0
                    For i = 0 To terms.Length - 1
                        rp = EvaluateExpression(terms(i), Cells)
                        ' An empty piece counts as 0. Any other String piece could not be
                        ' evaluated, so the whole text is returned unevaluated.
                        If rp.GetType.ToString.EndsWith("String") Then
                            If rp = "" Then
                                rp = 0
                            Else
                                Return Expression
                            End If
                        End If

                        r2 += rp
                    Next
                    Return r2
                End If
                '==========================================================
                terms = Split(Expression, "-")
                If terms.Length > 1 Then
                    Dim rp As Object
                    Dim r2 As Object
                    ' A leading "-" leaves an empty first piece, which is read as 0, so "-A1-2"
                    ' computes 0 - A1 - 2.
                    If terms(0) = "" Then
                        terms(0) = 0
                    End If
                    r2 = EvaluateExpression(terms(0), Cells)
                    If r2.GetType.ToString.EndsWith("String") Then
                        If r2 = "" Then
                            r2 = 0
                        Else
                            Return Expression
                        End If
                    End If
                    ' Pieces after the first are subtracted left to right, so "10-2-3" gives 5.
                    For i = 1 To terms.Length - 1
                        rp = EvaluateExpression(terms(i), Cells)
                        If rp.GetType.ToString.EndsWith("String") Then
                            If rp = "" Then
                                rp = 0
                            Else
                                Return Expression
                            End If
                        End If
                        r2 -= rp
                    Next
                    Return r2
                End If
                '==========================================================
                terms = Split(Expression, "*")
                If terms.Length > 1 Then
                    Dim rp As Object
                    Dim r2 As Object
                    r2 = EvaluateExpression(terms(0), Cells)
                    If r2.GetType.ToString.EndsWith("String") Then
                        If r2 = "" Then
                            r2 = 0
                        Else
                            Return Expression
                        End If
                    End If
                    For i = 1 To terms.Length - 1
                        rp = EvaluateExpression(terms(i), Cells)
                        If rp.GetType.ToString.EndsWith("String") Then
                            If rp = "" Then
                                rp = 0
                            Else
                                Return Expression
                            End If
                        End If
                        r2 *= rp
                    Next
                    Return r2
                End If
                '==========================================================
                terms = Split(Expression, "/")
                If terms.Length > 1 Then
                    Dim rp As Object
                    Dim r2 As Object
                    r2 = EvaluateExpression(terms(0), Cells)
                    If r2.GetType.ToString.EndsWith("String") Then
                        If r2 = "" Then
                            r2 = 0
                        Else
                            Return Expression
                        End If
                    End If
                    For i = 1 To terms.Length - 1
                        rp = EvaluateExpression(terms(i), Cells)
                        If rp.GetType.ToString.EndsWith("String") Then
                            If rp = "" Then
                                rp = 0
                            Else
                                Return Expression
                            End If
                        End If
                        ' Division runs left to right, so "8/2/2" gives 2. VB's "/" always divides
                        ' as floating point, so a zero divisor gives infinity or NaN rather than
                        ' an exception.
                        r2 = r2 / rp
                    Next
                    Return r2
                End If
                '==========================================================
                terms = Split(Expression, "^")
                If terms.Length > 1 Then
                    Dim rp As Object
                    Dim r2 As Object
                    r2 = EvaluateExpression(terms(0), Cells)
                    If r2.GetType.ToString.EndsWith("String") Then
                        If r2 = "" Then
                            r2 = 0
                        Else
                            Return Expression
                        End If
                    End If
                    For i = 1 To terms.Length - 1
                        rp = EvaluateExpression(terms(i), Cells)
                        If rp.GetType.ToString.EndsWith("String") Then
                            If rp = "" Then
                                rp = 0
                            Else
                                Return Expression
                            End If
                        End If
                        ' Powers are also applied left to right, so "2^3^2" gives (2^3)^2 = 64.
                        r2 = r2 ^ rp
                    Next
                    Return r2
                End If
                '==========================================================
                'Dau vao chi con lai ten mot cell

                Dim vl = GetCellValue(Expression, Cells)
                ' Only a single cell address is left at this point. An empty cell counts as 0 and
                ' a failed lookup returns the address text itself. Numeric text and non-String
                ' values are converted to Double, and any other text is returned as the cell's own
                ' text.
                If vl Is Nothing Then Return 0
                If vl.GetType.ToString.EndsWith("String") Then
                    If vl = "" Then
                        Return 0
                    ElseIf vl = "#Error" Then
                        Return Expression
                    Else
                        If Not Checks.IsNumber(vl) Then
                            GoTo L0
                        End If
                        Return BrameNix.Converts.ToDbl(vl, 0)
                    End If
                Else
                    Return BrameNix.Converts.ToDbl(vl, 0)
                End If

L0:
                Return vl
            Catch ex As Exception
                ' Any exception is reported and the current text is returned, which callers treat
                ' as a failure because it is a String.
                BrameNix.mEEr.Report(ex, "EtaMath.EvaluateExpression")
                Return Expression
            End Try
        End Function

    End Module
End Namespace
