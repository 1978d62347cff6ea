' Evaluates arithmetic typed as text and offers a few small numeric helpers. TinhBieuThuc
' normalises the input (bracket kinds, case, 'x' as multiplication, percentages, implicit
' multiplication), rejects malformed text and passes the rest to the recursive EvaluateExpression.
' EvaluateExpression splits at the loosest operator outside parentheses and evaluates both sides.
' Failures travel as Strings starting with "Error:", and a String from any recursive call is
' returned upward unchanged, so callers must check the result's type before using it as a number.
' Round, GetFreeIndex and ThayDauThapPhan stand alone, each public function forwarding to a
' private one.
Imports BrameNix

Namespace EtaMath
Public Module mMath
#Region "private"
    ''' <summary>
    ''' A lower value binds more loosely; the scan keeps the operator with the smallest value as the
    ''' split point, and None means no operator was found.
    ''' </summary>
    Private Enum Precedence
        None = 11
        Unary = 10
        Power = 9
        Times = 8
        Div = 7
        IntDiv = 6
        Modulus = 5
        Plus = 4
    End Enum

    ''' <summary>
    ''' Returns a Double for numeric text, otherwise a String (an error or unrecognised text);
    ''' callers detect failure by the result being a String.
    ''' </summary>
    Private Function EvaluateExpression(ByVal expression As String) As Object
        Try
            ' Remove any spaces
            Dim strExpress1 As String = expression.Replace(" ", "")

            ' Set up variables
            Dim iLen As Integer = Len(strExpress1)
            ' An empty side of a split counts as 0.
            If iLen = 0 Then Return 0

            ' True at the start and after each '(' or top-level operator, so a '+' or '-' there is
            ' a sign, not a split point: in "2*-3" the '-' is skipped, the split happens at '*',
            ' and "-3" is handled as negation.
            Dim bStartNewTerm As Boolean = True
            Dim bPushValue As Boolean
            Dim iParan As Integer = 0
            Dim strOp As String
            Dim iLowestPrecedence As Precedence = Precedence.None
            Dim iIndexOfLowestPre As Integer

            ' loop thru each char in expression to find the operator of 
            ' the lowest precedence not enclosed in parenthesis 
            For iIndex As Integer = 0 To iLen - 1
                strOp = strExpress1.Substring(iIndex, 1)
                bPushValue = False

                ' just skip this char if it's a space
                If strOp = " " Then
                    ' Do nothing
                ElseIf strOp = "(" Then
                    ' increment paran count
                    iParan = iParan + 1
                    bPushValue = True
                ElseIf strOp = ")" Then
                    ' decrement paran count
                    iParan = iParan - 1
                    bPushValue = False
                    ' at this point paran count must not be negative o.w more ) than (
                    If iParan < 0 Then Return "Error:Thừa dấu ngoặc đóng ')' trong biểu thức '" & expression & "'."
                ElseIf (iParan = 0 And (strOp = "^" Or
                        strOp = "*" Or strOp = "/" Or
                        strOp = "\" Or strOp = "%" Or
                        strOp = "+" Or strOp = "-")) Then
                    bPushValue = True

                    ' The >= tests let a later operator of equal precedence replace an earlier
                    ' one, so the split is at the rightmost loosest operator: "8-3-2" splits into
                    ' "8-3" and "2", giving 3, and "2^3^2" gives (2^3)^2 = 64. Since '/' shares
                    ' Times with '*', "8/4*2" gives 4.
                    Select Case strOp
                        Case "^"
                            If iLowestPrecedence >= Precedence.Power Then
                                iLowestPrecedence = Precedence.Power
                                iIndexOfLowestPre = iIndex
                            End If
                        Case "*", "/"
                            If iLowestPrecedence >= Precedence.Times Then
                                iLowestPrecedence = Precedence.Times
                                iIndexOfLowestPre = iIndex
                            End If
                        Case "\"
                            If iLowestPrecedence >= Precedence.IntDiv Then
                                iLowestPrecedence = Precedence.IntDiv
                                iIndexOfLowestPre = iIndex
                            End If
                        Case "%"
                            If iLowestPrecedence >= Precedence.Modulus Then
                                iLowestPrecedence = Precedence.Modulus
                                iIndexOfLowestPre = iIndex
                            End If
                        Case "+", "-"
                            ' if start of term don't add this op
                            If Not (bStartNewTerm) Then
                                If iLowestPrecedence >= Precedence.Plus Then
                                    iLowestPrecedence = Precedence.Plus
                                    iIndexOfLowestPre = iIndex
                                End If
                            End If
                    End Select

                End If

                bStartNewTerm = bPushValue
            Next

            ' at this point paran count must be 0 o.w more ( than )
            If iParan <> 0 Then Return "Error:Thiếu dấu ngoặc đóng ')' trong biểu thức '" & expression & "'."

            ' if we found a lowest precedence op eval both sides of op
            '   ensure no error before continuing
            '   evaluate operator and return
            If iLowestPrecedence < Precedence.None Then
                Dim strLHS As String = strExpress1.Substring(0, iIndexOfLowestPre)
                Dim strRHS As String = strExpress1.Substring(iIndexOfLowestPre + 1)
                ' The left side is evaluated first; an error String from either side is returned
                ' before any operator is applied.
                Dim v1 As Object = EvaluateExpression(strLHS)
                If v1.GetType.ToString.EndsWith("String") Then Return v1
                Dim v2 As Object = EvaluateExpression(strRHS)
                If v2.GetType.ToString.EndsWith("String") Then Return v2

                ' The operands are Object, so these operators are resolved at run time; '\'
                ' converts both sides to Long first, so 7.9\2 is 8\2 = 4, and '\' by zero throws
                ' into the Catch.
                Select Case strExpress1.Substring(iIndexOfLowestPre, 1)
                    Case "^"
                        Return v1 ^ v2
                    Case "*"
                        Return v1 * v2
                    Case "/"
                        Return v1 / v2
                    Case "\"
                        Return CLng(v1) \ CLng(v2)
                    Case "%"
                        Return v1 Mod v2
                    Case "+"
                        Return v1 + v2
                    Case "-"
                        Return v1 - v2
                End Select
            End If

            ' handle parenthesis and negation 
            If strExpress1.StartsWith("(") And strExpress1.EndsWith(")") Then
                ' strip ()
                Return EvaluateExpression(strExpress1.Substring(1, iLen - 2))
            ElseIf strExpress1.StartsWith("-") Then
                ' handle negation
                Return -EvaluateExpression(strExpress1.Substring(1))
            ElseIf strExpress1.StartsWith("+") Then
                ' A leading '+' is dropped; like the '(' and '-' branches above, this runs only
                ' when no top-level binary operator was found, so the sign covers all remaining
                ' text: "-(2+3)" gives -5.
                Return EvaluateExpression(strExpress1.Substring(1))
            ElseIf iLen > 5 And strExpress1.EndsWith(")") Then
                ' Function-call form: the name is the text before the first '(' and the argument
                ' is everything between it and the final ')'; a length above 5 admits the shortest
                ' calls such as "sin(1)".
                Dim strFunction As String
                Dim strArgument As String
                Dim SL As Integer = strExpress1.IndexOf("(")
                If SL > 0 Then
                    strFunction = strExpress1.Substring(0, SL)
                    If strFunction = "round" Then
                        strArgument = strExpress1.Substring(SL + 1, iLen - SL - 2)
                        ' round takes a digit count after ';': "round(3.14159;2)" gives 3.14.
                        ' Without a ';', a(1) is out of range and the Catch returns the error
                        ' String.
                        Dim a() As String = Split(strArgument, ";")
                        Dim n As Double = CDbl(EvaluateExpression(a(0)))
                        ' The digit count is converted as text and is not evaluated as an
                        ' expression.
                        Dim c As Integer = BrameNix.Converts.ToInt(a(1), 0)
                        If c >= 0 Then
                            ' Math.Round without a mode rounds halves to even, so "round(2.5;0)"
                            ' gives 2.
                            n = System.Math.Round(n, c)
                        Else
                            ' A negative count rounds to tens, hundreds and so on: with c = -1,
                            ' 1234 * 0.1 = 123.4, which rounds to 123 and divided by 0.1 gives
                            ' 1230.
                            n = n * (10 ^ c)
                            n = System.Math.Round(n, 0)
                            n = n / (10 ^ c)
                        End If
                        Return n
                    Else
                        strArgument = strExpress1.Substring(SL + 1, iLen - SL - 2)
                        Dim v As Object = EvaluateExpression(strArgument)
                        If v.GetType.ToString.EndsWith("String") Then Return v

                        ' Names are compared in lower case. An unknown name leaves this Select
                        ' without returning, and the whole text then falls through to the checks
                        ' below and comes back as a String.
                        Select Case strFunction.ToLower
                            Case "sin"
                                Return System.Math.Sin(CDbl(v))
                            Case "cos"
                                Return System.Math.Cos(CDbl(v))
                            Case "tan"
                                Return System.Math.Tan(CDbl(v))
                            Case "sqrt"
                                Return System.Math.Sqrt(CDbl(v))
                            Case "abs"
                                Return System.Math.Abs(CDbl(v))
                        End Select
                    End If
                End If
            End If

            If strExpress1.StartsWith("Error:") Then Return strExpress1

            ' Leaf case: numeric text becomes a Double, and anything else is returned as a String
            ' that every caller above passes upward.
            If IsNumeric(strExpress1) Then
                Return CDbl(strExpress1)
            Else
                Return strExpress1
            End If

        Catch
            ' Any run-time failure, such as converting non-numeric text, becomes an error String
            ' that quotes the original expression.
            Return "Error:Không thể tính được giá trị của biểu thức '" & expression & "'."
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns a number on success and a String otherwise; that String starts with "Error:" for the
    ''' checks here, but unrecognised text such as "abc+1" comes back as a plain String.
    ''' </summary>
    Public Function TinhBieuThuc(ByVal BieuThuc As String) As Object
        Return _TinhBieuThuc(BieuThuc)
    End Function
    ''' <summary>
    ''' Each "%" becomes "/100)" and its operand (the text back to the previous operator or
    ''' bracket, or a bracket group with any function name before it) gets a "(" in front, so
    ''' "50%" is "(50/100)" and "200/50%" is 200/(50/100).
    ''' </summary>
    Private Function ThayPhanTram(ByVal rst As String) As String
        Dim p As Integer = rst.IndexOf("%")
        Do While p >= 0
            Dim j As Integer = p - 1
            ' A ')' before '%' marks a bracket group as the operand: walk left to the matching '('
            ' and then over any function-name letters, so "sqrt(4)%" becomes "(sqrt(4)/100)".
            If j >= 0 AndAlso rst.Chars(j) = ")"c Then
                Dim level As Integer = 0
                Do While j >= 0
                    If rst.Chars(j) = ")"c Then level += 1
                    If rst.Chars(j) = "("c Then level -= 1
                    If level = 0 Then Exit Do
                    j -= 1
                Loop
                j -= 1
                Do While j >= 0 AndAlso Char.IsLetter(rst.Chars(j))
                    j -= 1
                Loop
            Else
                ' Otherwise the operand is the run back to the nearest operator, bracket, ';' or
                ' earlier '%', and j stops on that character or at -1.
                Do While j >= 0 AndAlso "+-*/^\();%".Contains(rst.Chars(j)) = False
                    j -= 1
                Loop
            End If
            ' j reaches -2 only when the bracket walk finds no matching '('; clamping keeps
            ' Substring in range and wraps from the start of the text.
            If j < -1 Then j = -1
            ' Worked case "7+10%": p = 4, and j stops at 1 on '+', giving "7+" & "(" & "10" &
            ' "/100)" = "7+(10/100)".
            rst = rst.Substring(0, j + 1) & "(" & rst.Substring(j + 1, p - j - 1) & "/100)" & rst.Substring(p + 1)
            ' After the rewrite, index p holds the last operand character, so searching from p
            ' finds the next '%' to its right.
            p = rst.IndexOf("%", p)
        Loop
        Return rst
    End Function
    Private Function _TinhBieuThuc(ByVal BieuThuc As String) As Object
        If BieuThuc = "" Then
            Return "Error:Biểu thức rỗng."
        End If
        Dim rst As String = BieuThuc.Replace(" ", "")
        If rst = "" Then
            Return "Error:Biểu thức rỗng."
        End If
        If rst.StartsWith("=") Then
            rst = rst.Substring(1)
        End If
        ' A trailing '/' gets a divisor of 1, so "8/" evaluates to 8 instead of failing the end
        ' checks below.
        If rst.EndsWith("/") Then
            rst = rst & "1"
        End If
        ' Empty at this point only when the input was "=" alone, apart from spaces, which gives 0.
        If rst = "" Then
            Return 0
        End If
        ' Every bracket kind becomes a round one, so "[2+3]*{4}" is read as "(2+3)*(4)".
        rst = rst.Replace("[", "(")
        rst = rst.Replace("{", "(")
        rst = rst.Replace("]", ")")
        rst = rst.Replace("}", ")")
        rst = rst.ToLower
        ' A plain number such as "-5" returns here and skips every check below.
        If IsNumeric(rst) Then
            Return CDbl(rst)
        End If
        ' Each character is tested on its own against this list, so the function names only
        ' contribute their letters. A word spelt from those letters passes, and if it is not a
        ' known function it comes back from EvaluateExpression as a String.
        Dim allChar As String = "0123456789%+-*x/^\.,;()" & "sin,cos,tang,abs,sqrt,round"
        For j As Integer = 0 To rst.Length - 1
            If Not allChar.Contains(rst.Chars(j)) Then
                Return "Error:Biểu thức không đúng."
            End If
        Next
        ' Text with none of these, such as "sin" alone, is rejected.
        If Not (rst.Contains("+") Or rst.Contains("-") Or rst.Contains("*") Or rst.Contains("x") Or rst.Contains("/") Or rst.Contains("\") Or rst.Contains("(") Or rst.Contains("%") Or rst.Contains("^")) Then
            Return "Error:Biểu thức không đúng."
        End If
        ' An 'x' beside a digit or bracket means multiplication: "2x3" becomes "2*3" and "(1)x(2)"
        ' becomes "(1)*(2)".
        Dim lstNumber As String = " 0123456789()"
        For j As Integer = 0 To lstNumber.Length - 1
            rst = rst.Replace(lstNumber.Chars(j) & "x", lstNumber.Chars(j) & "*")
            rst = rst.Replace("x" & lstNumber.Chars(j), "*" & lstNumber.Chars(j))
        Next
        ' This must run before the implicit multiplications below: "50%(2)" becomes "(50/100)(2)",
        ' then "(50/100)*(2)".
        rst = ThayPhanTram(rst)
        ' Implicit multiplication: ")(" and a digit before "(" get a '*', so "2(3+1)" becomes
        ' "2*(3+1)". A letter before "(" is left alone, so calls such as "sin(" stay intact.
        rst = rst.Replace(")(", ")*(")
        rst = rst.Replace("0(", "0*(")
        rst = rst.Replace("1(", "1*(")
        rst = rst.Replace("2(", "2*(")
        rst = rst.Replace("3(", "3*(")
        rst = rst.Replace("4(", "4*(")
        rst = rst.Replace("5(", "5*(")
        rst = rst.Replace("6(", "6*(")
        rst = rst.Replace("7(", "7*(")
        rst = rst.Replace("8(", "8*(")
        rst = rst.Replace("9(", "9*(")

        ' Text that these StringFunctions checks match at the start ('*', '/', ')') or at the end
        ' ('+', '-', '*', '/', '(', '=') gets the error String without being evaluated.
        If StringFunctions.StringFunctions.StartsWith(rst, "*") Then
            Return "Error:Biểu thức không đúng."
        End If
        If StringFunctions.StringFunctions.StartsWith(rst, "/") Then
            Return "Error:Biểu thức không đúng."
        End If
        If StringFunctions.StringFunctions.StartsWith(rst, ")") Then
            Return "Error:Biểu thức không đúng."
        End If
        If StringFunctions.StringFunctions.EndsWith(rst, "+") Then
            Return "Error:Biểu thức không đúng."
        End If
        If StringFunctions.StringFunctions.EndsWith(rst, "-") Then
            Return "Error:Biểu thức không đúng."
        End If
        If StringFunctions.StringFunctions.EndsWith(rst, "*") Then
            Return "Error:Biểu thức không đúng."
        End If
        If StringFunctions.StringFunctions.EndsWith(rst, "/") Then
            Return "Error:Biểu thức không đúng."
        End If
        If StringFunctions.StringFunctions.EndsWith(rst, "(") Then
            Return "Error:Biểu thức không đúng."
        End If
        If StringFunctions.StringFunctions.EndsWith(rst, "=") Then
            Return "Error:Biểu thức không đúng."
        End If
        Return EvaluateExpression(rst)
    End Function
    ''' <summary>
    ''' For digits &gt; 0 the value is first raised by 10^-(digits+3), 0.00001 for 2 digits, so
    ''' 2.675, stored just below the half, still gives 2.68; the raise is upward for negatives too,
    ''' so -2.675 gives -2.67. For digits &lt; 9 the value is then cut to 9 decimals.
    ''' </summary>
    Public Function Round(ByVal value As Double, Optional ByVal digits As Integer = 0) As Double
        If (digits > 0) Then
            value = value + (System.Math.Pow(10, ((digits + 3) * -1)))
        End If
        If (digits < 9) Then
            value = System.Math.Round(value, 9, MidpointRounding.AwayFromZero)
        End If
        ' With 0 digits an exact .5 fraction goes up: 2.5 gives 3, and -2.5 gives -2 (floor -3
        ' plus 1), unlike the away-from-zero rounding on the last line.
        If (digits = 0) AndAlso ((value - System.Math.Floor(value)) = 0.5) Then
            Return (System.Math.Floor(value) + 1)
        End If
        Return System.Math.Round(value, digits, MidpointRounding.AwayFromZero)
    End Function
    Public Function GetFreeIndex(ByVal Indexs() As Integer) As Integer
        Return _GetFreeIndex(Indexs)
    End Function
    ''' <summary>
    ''' Returns the first position i whose value exceeds i, or the length if there is none. For
    ''' ascending, distinct, non-negative values this is the smallest unused one: {0,1,3} gives 2
    ''' and {0,1,2} gives 3; Nothing or an empty array gives 0.
    ''' </summary>
    Private Function _GetFreeIndex(ByVal Indexs() As Integer) As Integer
        If Indexs Is Nothing Then Return 0
        If Indexs.Length = 0 Then Return 0
        Dim i As Integer
        For i = 0 To Indexs.Length - 1
            If Indexs(i) > i Then
                Return i
            End If
        Next
        Return Indexs.Length
    End Function
    Public Function ThayDauThapPhan(ByVal BieuThuc As String, ByVal fromDecChar As String, ByVal ToDecChar As String) As String
        Return _ThayDauThapPhan(BieuThuc, fromDecChar, ToDecChar)
    End Function
    ''' <summary>
    ''' Swaps the separator only where it sits between two digits: "1,5+2,5" with "," to "." becomes
    ''' "1.5+2.5", while a comma with no digit on one side is left as it is.
    ''' </summary>
    Private Function _ThayDauThapPhan(ByVal BieuThuc As String, ByVal fromDecChar As String, ByVal ToDecChar As String) As String
        If BieuThuc = "" Then Return BieuThuc
        If fromDecChar = "" Then Return BieuThuc
        If ToDecChar = "" Then Return BieuThuc
        If Not BieuThuc.Contains(fromDecChar) Then Return BieuThuc
        Dim i As Integer = 0
        Do
            ' The search starts at i+1, so index 0 is never examined, and a separator there has no
            ' digit before it anyway. Each match replaces every occurrence of the same
            ' digit-separator-digit triple; the loop ends when none is left or the match is the
            ' last character.
            i = BieuThuc.IndexOf(fromDecChar, i + 1)
            If ((i > 0) And (i <> BieuThuc.Length - 1)) Then
                If (BieuThuc.Chars(i - 1) >= "0") AndAlso (BieuThuc.Chars(i - 1) <= "9") Then
                    If (BieuThuc.Chars(i + 1) >= "0") AndAlso (BieuThuc.Chars(i + 1) <= "9") Then
                        BieuThuc = BieuThuc.Replace(BieuThuc.Chars(i - 1) & fromDecChar & BieuThuc.Chars(i + 1), BieuThuc.Chars(i - 1) & ToDecChar & BieuThuc.Chars(i + 1))
                    End If
                End If
            End If
        Loop Until i <= 0 Or i = BieuThuc.Length - 1
        Return BieuThuc
    End Function

End Module
End Namespace
