' Evaluates arithmetic typed as text, and also converts zero-based indexes to and from letter
' labels, rounds numbers and finds free indexes. TinhBieuThuc is the entry point. It strips spaces
' and a leading '=', rejects text that fails its character and operator checks, turns 'x' into
' '*', rewrites each percent through ThayPhanTram and adds an implicit '*' before '(', then calls
' EvaluateExpression. That function splits the text at the rightmost lowest-precedence operator
' outside parentheses and recurses on both halves, handling parentheses, signs and a few named
' functions at the leaves. Failures travel back up as Strings rather than exceptions, so each
' level checks the result's type before using it.
Option Explicit On
Module mMath
    ''' <summary>
    ''' Lower values bind more loosely. The scan keeps the operator with the smallest value, so '+'
    ''' and '-' split first and '^' last, and None means no binary operator was seen.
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
    ''' Returns a number on success and otherwise a String: either an "Error:" message or text it
    ''' could not evaluate. It finds one split point per call and recurses on each side.
    ''' </summary>
    Private Function EvaluateExpression(ByVal expression As String, Optional ByVal ChoPhepDonViTrongBieuhuc As Boolean = False) As Object
        Try
            Dim Trimmed As String = expression.Replace(" ", "")

            ' Examine the length of the Trimmed string.
            Dim TrimmedLength As Integer = Len(Trimmed)
            ' A missing operand therefore counts as zero, so "5-" evaluates as 5-0 = 5.
            If TrimmedLength = 0 Then Return 0
            ' Find the last lowest-precedence operator not in parentheses.
            ' 
            ' First look for unary minus signs at the beginning of the expression.
            ' If the expression is in the form -exp then search for the lowest
            ' precedence operator in exp.
            Dim IsMinus As Boolean = True
            ' Search from the end of the Trimmed string to the beginning
            ' so we examine the right-most operators first.
            Dim ch As String
            Dim NewIsMinus As Boolean
            Dim ParenLevel As Integer = 0
            Dim lowestPrecedence As Precedence = Precedence.None
            Dim lowestPosition As Integer
            Dim i As Integer
            For i = 0 To TrimmedLength - 1
                ' Get the next character.
                ch = Trimmed.Substring(i, 1)
                ' Check this unary operator status for the next pass.
                NewIsMinus = False
                ' Categorize the character.
                Select Case ch
                    Case " "
                        ' Do nothing.
                    Case "("
                        ParenLevel = ParenLevel + 1
                        NewIsMinus = True
                    Case ")"
                        ParenLevel -= 1
                        NewIsMinus = False
                        If ParenLevel < 0 Then
                            Return "Error:Thừa dấu ngoặc đóng ')' trong biểu thức '" + expression + "'."
                        End If
                    Case "^", "*", "/", "\", "%", "+", "-"
                        If ParenLevel = 0 Then
                            ' Note that ^ can be unary, as in -3^2 = -9.
                            ' We don't handle that.
                            NewIsMinus = True
                            Select Case ch
                                Case "^"
                                    ' Using >= lets a later operator of equal rank replace an
                                    ' earlier one, so chains group from the left. "8-3-2" splits
                                    ' at the second '-' into (8-3)-2 = 3, and 2^3^2 gives 64.
                                    If lowestPrecedence >= Precedence.Power Then
                                        lowestPrecedence = Precedence.Power
                                        lowestPosition = i
                                    End If
                                Case "*", "/"
                                    If lowestPrecedence >= Precedence.Times Then
                                        lowestPrecedence = Precedence.Times
                                        lowestPosition = i
                                    End If
                                Case "\"
                                    If lowestPrecedence >= Precedence.IntDiv Then
                                        lowestPrecedence = Precedence.IntDiv
                                        lowestPosition = i
                                    End If
                                Case "%"
                                    If lowestPrecedence >= Precedence.Modulus Then
                                        lowestPrecedence = Precedence.Modulus
                                        lowestPosition = i
                                    End If
                                Case "+", "-"
                                    If IsMinus = False And lowestPrecedence >= Precedence.Plus Then
                                        lowestPrecedence = Precedence.Plus
                                        lowestPosition = i
                                    End If
                            End Select
                        End If
                End Select
                IsMinus = NewIsMinus
            Next i
            If ParenLevel <> 0 Then
                Return "Error:Thiếu dấu ngoặc đóng ')' trong biểu thức '" + expression + "'."
            End If
            If lowestPrecedence < Precedence.None Then
                ' There is a binary operator. Split the expression
                ' around it and recursively evaluate the pieces.
                Dim Lefthand As String = Trimmed.Substring(0, lowestPosition)
                Dim RightHand As String = Trimmed.Substring(lowestPosition + 1)
                Dim op1 As Object = EvaluateExpression(Lefthand, ChoPhepDonViTrongBieuhuc)
                ' A String from the left side is returned at once, and the right side is then
                ' never evaluated.
                If op1.GetType.ToString.EndsWith("String") Then Return op1
                Dim op2 As Object = EvaluateExpression(RightHand, ChoPhepDonViTrongBieuhuc)
                If op2.GetType.ToString.EndsWith("String") Then Return op2
                Select Case Trimmed.Substring(lowestPosition, 1)
                    Case "^"
                        Return op1 ^ op2
                    Case "*"
                        Return op1 * op2

                    Case "/"
                        ' The operands are Objects, so the operators are late-bound. With Double
                        ' operands, "1/0" yields infinity rather than an error.
                        Return op1 / op2

                    Case "\"
                        ' Both operands are rounded to Long first, so 7.6\2 is 8\2 = 4. A zero
                        ' divisor throws, and the Catch returns the generic message.
                        Return CLng(op1) \ CLng(op2)

                    Case "%"
                        Return op1 Mod op2

                    Case "+"
                        Return op1 + op2

                    Case "-"
                        Return op1 - op2

                End Select
            End If
            ' If the expression is enclosed in parentheses, strip the
            ' parentheses off and evaluate what's inside.
            If Trimmed.StartsWith("(") And Trimmed.EndsWith(")") Then Return EvaluateExpression(Trimmed.Substring(1, TrimmedLength - 2), ChoPhepDonViTrongBieuhuc)
            ' If the expression is preceded by a unary minus, negate
            ' the result.
            If Trimmed.StartsWith("-") Then
                ' If the operand comes back as an error String, negating it throws and the Catch
                ' replaces it with the generic message.
                Return -EvaluateExpression(Trimmed.Substring(1), ChoPhepDonViTrongBieuhuc)
            ElseIf Trimmed.StartsWith("+") Then
                Return EvaluateExpression(Trimmed.Substring(1), ChoPhepDonViTrongBieuhuc)
            ElseIf TrimmedLength > 5 And Trimmed.EndsWith(")") Then
                Dim B As Integer = Trimmed.IndexOf("(")
                Dim MathFunction As String
                Dim value As String
                If B > 0 Then
                    MathFunction = Trimmed.Substring(0, B)
                    ' Only lower-case "round" matches here, while the other names are lower-cased
                    ' first. Its argument has the form expr;digits, and leaving out the ';' part
                    ' makes label(1) throw.
                    If MathFunction = "round" Then
                        value = Trimmed.Substring(B + 1, TrimmedLength - B - 2)
                        Dim label() As String = Split(value, ";")
                        Dim kqua As Double = CDbl(EvaluateExpression(label(0), ChoPhepDonViTrongBieuhuc))
                        Dim sole As Int32 = Converts.ToInt(label(1), 0)
                        If sole >= 0 Then
                            kqua = Math.Round(kqua, sole)
                        Else
                            ' Negative digits round to tens, hundreds and so on: with sole = -2,
                            ' 1234 becomes 12.34, then 12, then 1200.
                            kqua = kqua * (10 ^ sole)
                            kqua = Math.Round(kqua, 0)
                            kqua = kqua / (10 ^ sole)
                        End If
                        Return kqua
                    Else
                        value = Trimmed.Substring(B + 1, TrimmedLength - B - 2)
                        Dim op2 As Object = EvaluateExpression(value, ChoPhepDonViTrongBieuhuc)
                        If op2.GetType.ToString().EndsWith("String") Then
                            Return op2
                        Else
                            ' A name not listed here matches no case and falls through to the
                            ' constant checks, so it is returned as text.
                            Select Case MathFunction.ToLower()
                                Case "sin"
                                    Return Math.Sin(CDbl(op2))
                                Case "cos"
                                    Return Math.Cos(CDbl(op2))
                                Case "tan"
                                    Return Math.Tan(CDbl(op2))
                                Case "sqrt"
                                    Return Math.Sqrt(CDbl(op2))
                                Case "abs"
                                    Return Math.Abs(CDbl(op2))
                            End Select
                        End If
                    End If
                End If
            End If
            ' Return the value of the constant.
            If Trimmed.StartsWith("Error:") Then Return Trimmed
            If IsNumeric(Trimmed) Then Return CDbl(Trimmed)
            ' When units are allowed, text starting with a digit keeps only its leading run of
            ' digits, '.', ',' and '%'. So "20m3" gives 20, provided that prefix passes IsNumeric.
            If ChoPhepDonViTrongBieuhuc Then
                If Trimmed.Length > 1 Then
                    If "0" <= Trimmed(0) And Trimmed(0) <= "9" Then
                        Dim s1 As String = Trimmed(0)
                        For i = 1 To Trimmed.Length - 1
                            If "0" <= Trimmed(i) And Trimmed(i) <= "9" Then
                                s1 &= Trimmed(i)
                            ElseIf Trimmed(i) = "." Then
                                s1 &= Trimmed(i)
                            ElseIf Trimmed(i) = "," Then
                                s1 &= Trimmed(i)
                            ElseIf Trimmed(i) = "%" Then
                                s1 &= Trimmed(i)
                            Else
                                Exit For
                            End If
                        Next i
                        If IsNumeric(s1) = True Then
                            Return CDbl(s1)
                        End If
                    End If
                End If
            End If
            Return Trimmed
        Catch
            ' Any exception, such as a failed conversion, becomes one message naming the whole
            ' expression.
            Return "Error:Không thể tính được giá trị của biểu thức '" + expression & "'."
        End Try
     End Function
    ' Each '%' becomes "/100)" and its operand (the text back to the previous operator or
    ' bracket, as in 50% or 20m3%, or a parenthesized group with any function name before it)
    ' gets an opening '(' in front, so 50% is (50/100).
    Private Function ThayPhanTram(ByVal s As String) As String
        Dim p As Integer = s.IndexOf("%")
        Do While p >= 0
            Dim j As Integer = p - 1
            ' A ')' before '%' makes the whole parenthesized group the operand. The scan stops on
            ' the matching '(' and then steps back over any function name, so "2*sqrt(4)%" becomes
            ' "2*(sqrt(4)/100)".
            If j >= 0 AndAlso s(j) = ")"c Then
                Dim level As Integer = 0
                Do While j >= 0
                    If s(j) = ")"c Then level += 1
                    If s(j) = "("c Then level -= 1
                    If level = 0 Then Exit Do
                    j -= 1
                Loop
                j -= 1
                Do While j >= 0 AndAlso Char.IsLetter(s(j))
                    j -= 1
                Loop
            Else
                ' Otherwise the operand runs back to the previous operator, bracket, ';' or '%',
                ' or to the start of the text.
                Do While j >= 0 AndAlso "+-*/^\();%".Contains(s(j)) = False
                    j -= 1
                Loop
            End If
            ' An unmatched ')' lets the bracket scan run past the start to -2, and that value is
            ' clamped here.
            If j < -1 Then j = -1
            s = s.Substring(0, j + 1) & "(" & s.Substring(j + 1, p - j - 1) & "/100)" & s.Substring(p + 1)
            ' The rewrite leaves no '%' between p and the old remainder, so searching again from p
            ' finds the next one. For example, "5%%" ends as ((5/100)/100).
            p = s.IndexOf("%", p)
        Loop
        Return s
    End Function
    ''' <summary>
    ''' Returns a number, or a String starting with "Error:", or text that EvaluateExpression could
    ''' not evaluate.
    ''' </summary>
    Public Function TinhBieuThuc(BieuThuc As String, Optional ChoPhepDonViTrongBieuhuc As Boolean = False) As Object
        If BieuThuc = "" Then Return "Error:Biểu thức rỗng."
        Dim s = BieuThuc.Replace(" ", "")
        If s = "" Then Return "Error:Biểu thức rỗng." ' chi co khoang trong
        If s.StartsWith("=") = True Then
            s = s.Substring(1)
        End If
        ' Without the added 1, the empty right operand would evaluate as 0. So "8/" becomes 8/1 =
        ' 8 instead of infinity.
        If s.EndsWith("/") = True Then
            s &= "1"
        End If
        If IsNumeric(s) = True Then Return CDbl(s)
        If ChoPhepDonViTrongBieuhuc = False Then
            ' The test is per character, so the function names only add their letters to the
            ' permitted set.
            Dim a As String = "0123456789%+-*x/^\.,;()sin,cos,tang,abs,sqrt,round"
            For i = 0 To s.Length - 1
                If a.Contains(s(i)) = False Then Return "Error:Biểu thức không đúng."
            Next
        End If
        ' kiem tra tro tinh toan dung
        If s.Contains("+") = False And s.Contains("-") = False And s.Contains("*") = False And s.Contains("x") = False And s.Contains("/") = False And s.Contains("\") = False And s.Contains("(") = False And s.Contains("%") = False And s.Contains("^") = False Then
            Return "Error:Biểu thức không đúng."
        End If
        ' 'x' counts as multiplication only next to a digit or parenthesis, so "2x3" becomes "2*3"
        ' while an 'x' between letters stays.
        Dim TS As String = " 0123456789()"
        For i = 0 To TS.Length - 1
            s = s.Replace(TS(i) & "x", TS(i) & "*")
            s = s.Replace("x" & TS(i), "*" & TS(i))
        Next i
        ' Percent becomes division by 100 before evaluation, so 50% is (50/100). No '%' reaches the
        ' Modulus branch from here. This must run before the ')(' rule so that 5%(2) becomes
        ' (5/100)(2) and then (5/100)*(2).
        s = ThayPhanTram(s)
        'Thêm dấu nhân
        s = s.Replace(")(", ")*(")
        ' A digit directly before '(' implies multiplication, so "2(3+1)" becomes "2*(3+1)".
        s = s.Replace("0(", "0*(")
        s = s.Replace("1(", "1*(")
        s = s.Replace("2(", "2*(")
        s = s.Replace("3(", "3*(")
        s = s.Replace("4(", "4*(")
        s = s.Replace("5(", "5*(")
        s = s.Replace("6(", "6*(")
        s = s.Replace("7(", "7*(")
        s = s.Replace("8(", "8*(")
        s = s.Replace("9(", "9*(")
        Return EvaluateExpression(s, ChoPhepDonViTrongBieuhuc)
    End Function 'tinh bieu thuc & 500 * (3%+3.25-(1/4%)%)
    ''' <summary>
    ''' Gives a column-style label for a zero-based index: 0 is "A", 25 is "Z" and 26 is "AA".
    ''' Negative indexes give an empty string.
    ''' </summary>
    Public Function ABCHex(ByVal ID As Integer) As String
        If ID < 0 Then Return ""
        Dim i As Integer = ID
        Dim s As String = ""
        If i = 0 Then Return "A"
        Do While i >= 0
            s = Chr(((i Mod 26) + 65)) + s
            ' Subtracting 1 after each division gives bijective base 26 with no zero digit. For
            ' 27, the loop first adds 'B', then i = 0 adds 'A' to make "AB", then i = -1 ends the
            ' loop.
            i = i \ 26 - 1
        Loop
        Return s
    End Function
    ''' <summary>
    ''' Reverses ABCHex: the last letter counts from 0 and earlier ones from 1, so "AB" is 1 + 1*26
    ''' = 27. Empty input gives -1.
    ''' </summary>
    Public Function ABCHexU(ByVal AHex As String) As Integer 'truyen dang A B C AA AB AC
        If AHex = "" Then Return -1
        Dim s As String = AHex.ToUpper
        Dim ID As Integer = 0
        Dim a As String
        Dim k As Integer = s.Length
        a = s(k - 1).ToString
        ID = ID + (Asc(a) - 65) ' k = 1
        If k <= 1 Then Return ID
        For i As Integer = k - 2 To 0 Step -1
            a = s(i).ToString
            ID = ID + (Asc(a) - 64) * 26 ^ (k - 1 - i)
        Next i
        Return ID
    End Function
    ''' <summary>
    ''' Pre-rounding to 9 places absorbs binary noise before the real rounding, which is
    ''' Math.Round's default round-half-to-even. So 1.4999999999999 becomes 1.5 and then 2, where
    ''' rounding directly would give 1.
    ''' </summary>
    Public Function Round(value As Double, Optional digits As Integer = 0) As Double
        If digits < 9 Then
            value = System.Math.Round(value, 9)
        End If
        Return System.Math.Round(value, digits)
    End Function
    ''' <summary>
    ''' Returns the first i whose entry exceeds i, or the length when none does. For an ascending
    ''' array of distinct non-negative values, that is the smallest unused index: {0, 1, 3} gives 2
    ''' and {0, 1, 2} gives 3.
    ''' </summary>
    Public Function GetFreeIndex(ByVal Indexs() As Integer) As Integer
        If Indexs Is Nothing Then Return 0
        If Indexs.Length = 0 Then Return 0
        For i As Integer = 0 To Indexs.Length - 1
            If Indexs(i) > i Then
                Return i
            End If
        Next
        Return Indexs.Length
    End Function
End Module
