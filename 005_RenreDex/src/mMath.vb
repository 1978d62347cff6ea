' Evaluates arithmetic written as text and holds number helpers for sheet data. TinhBieuThuc
' cleans the text: it strips spaces and a leading "=", turns other brackets into round ones, and
' handles max/min, "x", "%" and implicit multiplication. It then passes the text to the private
' EvaluateExpression, which splits it at the loosest operator outside brackets and recurses on
' each side. A result is numeric, or a String (an "Error:" message or text it cannot read), and
' every recursion level returns such a String unchanged. The other helpers convert column letters
' to numbers and back, round half away from zero, find a free index, fold chains of power-of-ten
' factors, normalise decimal and grouping separators in pasted tables, and add missing leading
' zeros.
Option Explicit On
Imports BrameNix
Imports BrameNix.ConstDefinition

Module mMath
    ''' <summary>
    ''' A lower value binds more loosely, and the evaluator splits at the top-level operator with
    ''' the lowest value. "/" shares Times with "*". "\" and "%" sit below them, so "6*4%5" splits
    ''' at "%" as (6*4) Mod 5 = 4.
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
    ''' Returns Double for most results, Long from "\" and Integer 0 for empty text. On failure it
    ''' returns a String, so callers test the result's type name for "String" rather than comparing
    ''' values.
    ''' </summary>
    Private Function EvaluateExpression(ByVal expression As String, Optional ByVal ChoPhepDonViTrongBieuhuc As Boolean = False) As Object
        Dim lg As Integer
        Dim strExpr, [Operator] As String
        Dim lastOpIsUnary, OpIsUnary As Boolean
        Try
            ' To avoid excess spaces deleting process, 
            ' Parser is completely rewrited
            strExpr = expression.Replace(" ", "")
            lg = Len(strExpr)

            ' An empty side left by a split also lands here, so "5-" gives 5 - 0 = 5.
            If lg = 0 Then
                Return 0
            End If

            Dim i As Integer = 0
            Dim j As Integer = 0
            ' Starting as True makes a sign at the very start unary, for example "-3+4".
            lastOpIsUnary = True
            Dim minPrec As Precedence = Precedence.None
            Dim minPrecPos As Integer
            ' Single pass: j tracks bracket depth, and only operators at depth 0 are candidates
            ' for the split point.
            For i = 0 To lg - 1 Step 1
                [Operator] = strExpr.Substring(i, 1)
                OpIsUnary = False
                If [Operator] <> " " Then
                    If [Operator] = "(" Then
                        j += 1
                        ' Marking "(" like an operator means a "+" or "-" right after it counts as
                        ' a sign, not a binary operator.
                        OpIsUnary = True
                    ElseIf [Operator] = ")" Then
                        j -= 1
                        OpIsUnary = False
                        ' Depth below zero means a ")" came before its "(", so the error is
                        ' returned at once.
                        If j < 0 Then
                            Return "Error:Thừa dấu ngoặc đóng ')' trong biểu thức '" & expression & "'."
                        End If
                    ElseIf j = 0 Then
                        If [Operator] = "^" Or [Operator] = "*" Or [Operator] = "/" Or [Operator] = "\" Or [Operator] = "%" Or [Operator] = "+" Or [Operator] = "-" Then
                            OpIsUnary = True
                            Select Case [Operator]
                                Case "^" ' hàm số mũ
                                    ' ">=" lets a later operator of equal rank replace an earlier
                                    ' one, so the rightmost one is chosen. "8-3-2" splits at the
                                    ' second "-" and gives (8-3)-2 = 3. "2^3^2" gives (2^3)^2 =
                                    ' 64.
                                    If minPrec >= Precedence.Power Then
                                        minPrec = Precedence.Power
                                        minPrecPos = i
                                    End If
                                Case "*", "/" ' hàm phép chia, phép nhân
                                    If minPrec >= Precedence.Times Then
                                        minPrec = Precedence.Times
                                        minPrecPos = i
                                    End If
                                Case "\"
                                    If minPrec >= Precedence.IntDiv Then
                                        minPrec = Precedence.IntDiv
                                        minPrecPos = i
                                    End If

                                Case "%"
                                    If minPrec >= Precedence.Modulus Then
                                        minPrec = Precedence.Modulus
                                        minPrecPos = i
                                    End If
                                Case "+", "-" ' hàm cộng, trừ
                                    ' A "+" or "-" right after the start, "(" or another operator
                                    ' is a sign and is skipped here. In "2*-3" the split is at "*"
                                    ' and "-3" is handled later as unary minus, giving -6.
                                    If Not lastOpIsUnary = True Then
                                        If minPrec >= Precedence.Plus Then
                                            minPrec = Precedence.Plus
                                            minPrecPos = i
                                        End If
                                    Else
                                        ' Ignore unary operators
                                    End If
                                Case Else

                            End Select
                        End If
                    End If
                End If
                ' A digit or ")" sets this to False, so only the following "+" or "-" can be
                ' binary.
                lastOpIsUnary = OpIsUnary
            Next
            ' A positive depth at the end means an unclosed "(".
            If j <> 0 Then
                Return "Error:Thiếu dấu ngoặc đóng ')' trong biểu thức '" & expression & "'."
            End If
            ' A split point was found. minPrec stays None only when no operator lies outside
            ' brackets.
            If minPrec < Precedence.None Then
                ' expression is not a function of a string in parentheses. May be it's "123-456" or "123-(456)". Look for the operator.
                Dim leftStr, rightStr As String
                leftStr = strExpr.Substring(0, minPrecPos)
                rightStr = strExpr.Substring(minPrecPos + 1)
                Dim leftSide = EvaluateExpression(leftStr, ChoPhepDonViTrongBieuhuc)
                ' An error or unreadable text on either side goes up unchanged. The left side is
                ' checked before the right side is evaluated.
                If leftSide.GetType.ToString.EndsWith("String") Then
                    Return leftSide
                End If
                Dim rightSide = EvaluateExpression(rightStr, ChoPhepDonViTrongBieuhuc)
                If rightSide.GetType.ToString.EndsWith("String") Then
                    Return rightSide
                End If
                ' The loop overwrote [Operator], so the operator is read again from its position.
                [Operator] = strExpr.Substring(minPrecPos, 1)
                Select Case [Operator]
                    Case "^"
                        Return leftSide ^ rightSide
                    Case "*"
                        Return leftSide * rightSide
                    Case "/"
                        Return leftSide / rightSide
                    Case "\"
                        ' CLng rounds each side to a whole number first, so "7.6\2" is 8\2 = 4. A
                        ' zero divisor throws, and the Catch turns that into the error string.
                        Return CLng(leftSide) \ CLng(rightSide)
                    Case "%"
                        Return leftSide Mod rightSide
                    Case "+"
                        Return leftSide + rightSide
                    Case "-"
                        Return leftSide - rightSide
                    Case Else
                End Select
            End If

            ' Reached only when no operator lies outside brackets, so a leading "(" and a trailing
            ' ")" here wrap the whole text.
            If strExpr.StartsWith("(") And strExpr.EndsWith(")") Then
                'expression is a string in parentheses
                Return EvaluateExpression(strExpr.Substring(1, lg - 2), ChoPhepDonViTrongBieuhuc)
            ElseIf strExpr.StartsWith("-") Then
                'unary minus
                Return -EvaluateExpression(strExpr.Substring(1), ChoPhepDonViTrongBieuhuc)
            ElseIf strExpr.StartsWith("+") Then
                'unary plus
                Return EvaluateExpression(strExpr.Substring(1), ChoPhepDonViTrongBieuhuc)
            Else
                ' A function call needs a name, brackets and an argument, so "ln(1)" is the
                ' shortest form (5 characters).
                If lg > 4 And strExpr.EndsWith(")") Then
                    ' The name is everything before the first "(", and the argument is everything
                    ' between it and the final ")".
                    Dim ind = strExpr.IndexOf("(")
                    If ind > 0 Then
                        Dim funcName = strExpr.Substring(0, ind)
                        Dim strArg As String
                        ' This match is case-sensitive, unlike the other names; TinhBieuThuc
                        ' lowercases its text before calling. The two arguments are split on ";".
                        ' A missing second argument, or a first argument that does not evaluate to
                        ' a number, throws and ends in the Catch.
                        If funcName = "round" Then
                            strArg = strExpr.Substring(ind + 1, lg - ind - 2)
                            Dim Arguments = Split(strArg, ";")
                            Dim rValue As Double = EvaluateExpression(Arguments(0), ChoPhepDonViTrongBieuhuc)
                            ' Converts.ToInt reads the digit count; 0 is passed as its second
                            ' argument.
                            Dim rDigits As Integer = Converts.ToInt(Arguments(1), 0)
                            If rDigits >= 0 Then
                                rValue = MiraLio.EtaMath.mMath.Round(rValue, rDigits)
                            Else
                                ' Negative digits round to tens, hundreds and so on:
                                ' round(1234;-2) gives 1234*0.01 = 12.34, then 12, then 12/0.01 =
                                ' 1200.
                                rValue *= 10 ^ rDigits
                                rValue = MiraLio.EtaMath.mMath.Round(rValue, 0)
                                rValue /= 10 ^ rDigits
                            End If
                            Return rValue
                        Else
                            strArg = strExpr.Substring(ind + 1, lg - ind - 2)
                            Dim Arg = EvaluateExpression(strArg, ChoPhepDonViTrongBieuhuc)
                            If Arg.GetType.ToString.EndsWith("String") Then
                                Return Arg
                            End If
                            ' sin, cos and tan take degrees, converted with PI/180, so sin(30) is
                            ' about 0.5.
                            Select Case funcName.ToLower
                                Case "sin"
                                    Return Math.Sin(Converts.ToDbl(Arg, 0) * Math.PI / 180)
                                Case "cos"
                                    Return Math.Cos(Converts.ToDbl(Arg, 0) * Math.PI / 180)
                                Case "tan"
                                    Return Math.Tan(Converts.ToDbl(Arg, 0) * Math.PI / 180)
                                Case "sqrt"
                                    Return Math.Sqrt(Arg)
                                Case "abs"
                                    Return Math.Abs(Arg)
                                ' "log" and "ln" both give the natural logarithm; only "log10"
                                ' uses base 10. An unknown name matches no case and falls through
                                ' to the checks below.
                                Case "log", "ln"
                                    Return Math.Log(Arg)
                                Case "log10"
                                    Return Math.Log10(Arg)
                            End Select
                        End If
                    End If
                End If
                ' Text that is already an error message passes through. Otherwise IsNumeric and
                ' CDbl read the number using the current culture's format.
                If strExpr.StartsWith("Error:") Then
                    Return strExpr
                ElseIf IsNumeric(strExpr) Then
                    Return CDbl(strExpr)
                End If

                ' Xử lý biểu thức có đơn vị tính như "20m3" -> khi ChoPhepDonViTrongBieuhuc=true
                If ChoPhepDonViTrongBieuhuc AndAlso strExpr.Length > 1 AndAlso "0" <= strExpr.Chars(0) And strExpr.Chars(0) <= "9" Then
                    Dim strValue$ = strExpr.Chars(0)
                    For j = 1 To strExpr.Length - 1
                        Select Case True
                            Case "0" <= strExpr.Chars(j) And strExpr.Chars(j) <= "9", strExpr.Chars(j) = ".", strExpr.Chars(j) = ",", strExpr.Chars(j) = "%"
                                strValue &= strExpr.Chars(j)
                            Case Else
                                Exit For
                        End Select
                    Next
                    If IsNumeric(strValue) Then
                        Return CDbl(strValue)
                    End If
                End If

                ' Anything still unreadable is returned as its own text. Callers treat it like an
                ' error because it is a String.
                Return strExpr
            End If
        Catch
            ' Any exception during the recursion, such as a failed cast, becomes this single
            ' message for the whole input.
            Return "Error:Không thể tính được giá trị của biểu thức '" & expression & "'."
        End Try
    End Function
    ''' <summary>
    ''' Nếu ChoPhepDonViTrongBieuhuc=true; thì cho phép biểu thức có đơn vị tính, như 20m3
    ''' </summary>
    Public Function TinhBieuThuc(ByVal BieuThuc As String, Optional ByVal ChoPhepDonViTrongBieuhuc As Boolean = False) As Object
        ' Public entry point. It rewrites the text step by step and the order matters: brackets
        ' before lowercasing, "x" before the percent pass, and implicit "*" last, just before
        ' EvaluateExpression.
        If BieuThuc = "" Then : Return "Error:Biểu thức rỗng." : End If
        Dim s$ = BieuThuc.Replace(" ", "")
        If s = "" Then : Return "Error:Biểu thức rỗng." : End If

        ' A leading "=" is dropped, so "=1+2" is accepted as "1+2".
        If s.StartsWith("=") Then
            s = s.Substring(1)
        End If

        ' A trailing "/" gets a divisor of 1, so "5/" gives 5.
        If s.EndsWith("/") Then
            s &= "1"
        End If
        ''THAYTHE
        s = s.Replace("[", "(")
        ' "[" and "{" become "(", and "]" and "}" become ")", so all bracket kinds nest and count
        ' as one kind.
        s = s.Replace("{", "(")
        s = s.Replace("]", ")")
        s = s.Replace("}", ")")

        ' Lowercasing here is what lets later checks compare against lowercase names only, such as
        ' "max(", "round" and "x".
        s = s.ToLower
        ' A plain number returns at once as Double, before any of the operator rules below.
        If IsNumeric(s) Then
            If s.StartsWith("(") AndAlso s.EndsWith(")") Then
                s = s.Substring(1, s.Length - 2)
                Return CDbl(s)
            Else
                Return CDbl(s)
            End If

        End If

        If s.StartsWith("max(") Or s.StartsWith("min(") Then
            ' idx1 is used as the position of the bracket that closes "max(" or "min(", and idx2
            ' as the ";" between the two arguments. The shortcut applies only when both arguments
            ' evaluate to Double. Otherwise control falls through to the general path.
            Dim idx1 = MiraLio.EtaMath.EtaMath.TimNgoacDong(s, 3)
            If idx1 > 3 Then
                Dim Args As String = s.Substring(4, idx1 - 4)
                Dim idx2% = MiraLio.EtaMath.EtaMath.TimKyTuNgangHang(Args, ";", 0)
                If idx2 >= 0 Then
                    Dim strb As String = Args.Substring(0, idx2)
                    Dim strc As String = Args.Substring(idx2 + 1)
                    Dim kq_b As Double
                    Dim kq_c As Object
                    ' Arguments are evaluated without units, whatever flag the caller passed.
                    Dim Temp As Object = TinhBieuThuc(strb.Trim, False)
                    If Temp.GetType.Name = "Double" Then
                        kq_b = Temp
                        kq_c = TinhBieuThuc(strc.Trim, False)
                        If kq_c.GetType.Name = "Double" Then
                            If s.StartsWith("max(") Then
                                kq_b = Math.Max(CDbl(kq_c), kq_b)
                            Else
                                kq_b = Math.Min(CDbl(kq_c), kq_b)
                            End If
                            ' Text after the closing bracket is worked out with the result in
                            ' place of the call, so "max(1;2)+3" gives 5.
                            If idx1 < s.Length - 1 Then Return TinhBieuThuc(kq_b & s.Substring(idx1 + 1), ChoPhepDonViTrongBieuhuc)
                            Return kq_b
                        End If
                    End If
                End If
            End If
        End If


        If Not ChoPhepDonViTrongBieuhuc Then
            ' The list is tested one character at a time, so it admits the letters of these names
            ' anywhere rather than the names as whole words. A character outside the list rejects
            ' the whole text.
            Dim strThamGia$ = "0123456789%+-*x/^\.,;()sin,cos,tang,abs,sqrt,round"
            For j = 0 To s.Length - 1
                If Not strThamGia.Contains(s(j)) Then : Return "Error:Biểu thức không đúng." : End If
            Next
        End If

        Dim strCheck As String = " 0123456789()"
        ' Text with none of these operators or "(" is rejected. Plain numbers were returned
        ' earlier, so a lone unit value such as "20m3" stops here. Unit values are reached only
        ' inside a larger expression such as "20m3*2".
        If (s.Contains("+")) = False And (s.Contains("-")) = False And (s.Contains("*")) = False And (s.Contains("x")) = False And (s.Contains("/")) = False And (s.Contains("(")) = False And (s.Contains("%")) = False And (s.Contains("^")) = False And (s.Contains("\")) = False Then
            Return "Error:Biểu thức không đúng."
        End If
        ''SOANTHAO,MAVACH THEM DAU *
        For i As Integer = 0 To strCheck.Length - 1
            ' An "x" next to a space, a digit or a bracket becomes "*". "2x3x4" becomes "2*3*4"
            ' over successive characters, while an "x" between letters is kept.
            s = s.Replace(strCheck(i) & "x", strCheck(i) & "*")
            s = s.Replace("x" & strCheck(i), "*" & strCheck(i))
        Next
        'SOANTHAO,MAVACH THEM DAU *

        Dim ia As Integer = 0
        ' Each "n%" is replaced by Converts.ToDbl of its text, along with the operator or bracket
        ' before it. At most 21 passes run, so the loop ends even if a "%" is never removed.
        If s.Contains("%") Then
            Do
                Dim idx = s.IndexOf("%")
                If idx < 0 Then
                    Exit Do
                End If
                Dim ind As Integer = idx
                Dim funcname As String = ""
                ' Scans left from the "%" to the nearest operator, bracket or space. If none is
                ' found the number starts at index 0 and funcname stays empty.
                Do
                    ind -= 1
                    If ind < 0 Then
                        ind = 0
                        Exit Do
                    Else
                        Dim lst As String = "+-*/()\ "
                        Dim ch As Char = s.Chars(ind)
                        If lst.Contains(ch.ToString) Then
                            funcname = s.Chars(ind)
                            Exit Do
                        End If
                    End If
                Loop
                If ind >= 0 Then
                    Dim arg = s.Substring(ind, idx - ind + 1)
                    ' Replace changes every copy of the same "n%" at once. In "200*50%", arg is
                    ' "*50%" and the text becomes "200*" followed by Converts.ToDbl("50%").
                    s = s.Replace(arg, funcname & BrameNix.Converts.ToDbl(arg.Substring(funcname.Length), 0))
                End If
                ia += 1
                If ia > 20 Then : Exit Do : End If
            Loop
        End If

        ' Implicit multiplication: ")(" and a digit before "(" get a "*", so "2(3+1)" gives 8 and
        ' "(1)(2)" gives 2.
        s = s.Replace(")(", ")*(")
        s = s.Replace("0(", "0*(")
        ' Undoes the "0(" rule for log10. This step must come after "0(" and before "1(" so that
        ' "log10(" survives.
        s = s.Replace("log10*(", "log10(")
        s = s.Replace("1(", "1*(")
        s = s.Replace("2(", "2*(")
        s = s.Replace("3(", "3*(")
        s = s.Replace("4(", "4*(")
        s = s.Replace("5(", "5*(")
        s = s.Replace("6(", "6*(")
        s = s.Replace("7(", "7*(")
        s = s.Replace("8(", "8*(")
        s = s.Replace("9(", "9*(")
        ' The unit flag goes to the evaluator, which uses it for number tokens with trailing
        ' units.
        Return EvaluateExpression(s, ChoPhepDonViTrongBieuhuc)
    End Function
    ''' <summary>
    ''' Turns a zero-based number into spreadsheet-style column letters: 0 is "A", 25 is "Z", 26 is
    ''' "AA". A negative number gives "".
    ''' </summary>
    Public Function ABCHex(ByVal ID As Integer) As String
        If ID < 0 Then
            Return ""
        End If
        Dim A As Integer = ID
        Dim Hex As String = ""
        If A = 0 Then
            Return "A"
        End If
        ' Each step takes one letter and then subtracts 1 after dividing, because there is no zero
        ' letter. For 27: 27 Mod 26 = 1 gives "B" and A becomes 0; 0 Mod 26 gives "A" and A
        ' becomes -1. The result is "AB".
        While A >= 0
            Hex = Chr(A Mod 26 + 65) & Hex
            A = A \ 26 - 1
        End While
        Return Hex
    End Function
    ''' <summary>
    ''' Inverse of ABCHex: "AB" gives 1 + 1*26 = 27. Empty text gives -1. The input is uppercased
    ''' first, so "ab" gives the same result.
    ''' </summary>
    Public Function ABCHexU(ByVal AHex As String) As Integer ''string 4 column
        If AHex = "" Then
            Return -1
        End If
        Dim strHex As String = (AHex.ToUpper)
        Dim strChar As String
        Dim kqHex As Integer = 0
        Dim intLength As Integer
        intLength = strHex.Length
        strChar = strHex(intLength - 1).ToString
        kqHex += (Asc(strChar) - 65)
        If intLength > 1 Then
            For i As Integer = intLength - 2 To 0 Step -1
                strChar = strHex(i).ToString
                ' The last letter counts from 0 (A = 0), while earlier letters count from 1 (A =
                ' 1) times the matching power of 26.
                kqHex += (Asc(strChar) - 64) * (26 ^ (intLength - 1 - i))
            Next
        End If
        Return kqHex
    End Function
    Public Function getErrorColor() As System.Drawing.Color
        Return System.Drawing.Color.Red
    End Function
    ''' <summary>
    ''' Rounds half away from zero; digits defaults to 5 and may be negative.
    ''' </summary>
    Public Function Round(ByVal value As Double, Optional ByVal digits% = 5) As Double
        If value = 0.0# Then
            Return 0
        End If
        ' Negative values are rounded as positive and the sign is restored, so -2.5 at 0 digits
        ' gives -3, the mirror of 2.5.
        If value < 0 Then
            Return -Round(-value, digits)
        End If

        If digits < 9 Then
            ' For fewer than 9 digits the value first goes through the library Round at 9 digits.
            ' The half check below then sees that result rather than the raw Double.
            value = MiraLio.EtaMath.mMath.Round(value, 9)
        End If

        ' An exact half at 0 digits always goes up, for example 2.5 gives 3, whatever midpoint
        ' rule the library Round uses.
        If digits = 0 AndAlso value - Math.Floor(value) = 0.5 Then
            Return Math.Floor(value) + 1
        ElseIf digits >= 0 Then
            Return MiraLio.EtaMath.mMath.Round(value, digits)
        Else
            ' Negative digits round to tens and above: Round(1234, -2) gives 1234*0.01 = 12.34,
            ' then 12, then 100*12 = 1200.
            value *= 10 ^ digits
            Return 10 ^ -digits * MiraLio.EtaMath.mMath.Round(value, 0)
        End If
    End Function
    ''' <summary>
    ''' Returns the first position i whose value is larger than i, that is, the first gap. This
    ''' gives the smallest unused index only when Indexs is sorted ascending with no duplicates:
    ''' {0,1,3} gives 2 and {0,1,2} gives 3. Nothing or an empty array gives 0.
    ''' </summary>
    Public Function GetFreeIndex(ByVal Indexs%()) As Integer
        If Indexs Is Nothing Then
            Return 0
        End If
        If Indexs.Length = 0 Then
            Return 0
        End If
        For i As Integer = 0 To Indexs.Length - 1
            If Indexs(i) > i Then
                Return i
            End If
        Next
        Return Indexs.Length
    End Function
    ''' <summary>
    ''' Simplifies chains of power-of-ten factors across a closing bracket, such as "(a/10)/0.1" to
    ''' "a". It works on marked brackets from the loop below. On any exception the input is returned
    ''' unchanged.
    ''' </summary>
    Friend Function RutGonBieuThuc(ByVal BieuThuc As String) As String
        Try
            Dim s As String = BieuThuc
            Dim Ngoac = 0
            Dim Cong_Tru = False
            Dim id, Id2 As Integer
            Dim MoNgoac As New System.Collections.Generic.Stack(Of Integer)
            Dim CongTruNgoai As New System.Collections.Generic.Stack(Of Boolean)
            id = -1 : Id2 = -1
            ' Only a bracket pair with no "+" or "-" since its "(", and no "/" just before that
            ' "(", is marked, because only then can a factor be moved across its ")". The marks
            ' are one character each, so the indices still point at the right places.
            For j = 0 To s.Length - 1
                Select Case s(j)
                    Case "("
                        Ngoac += 1
                        MoNgoac.Push(j)
                        CongTruNgoai.Push(Cong_Tru)
                        id = j
                        Cong_Tru = False
                    Case ")"
                        Ngoac -= 1
                        Id2 = j
                        If MoNgoac.Count > 0 Then id = MoNgoac.Pop()
                        If Cong_Tru = False AndAlso Not (id > 0 AndAlso s(id - 1) = "/") Then
                            s = s.Substring(0, id) & "«" & s.Substring(id + 1)
                            s = s.Substring(0, Id2) & "»" & s.Substring(Id2 + 1)
                        End If
                        ' OR-ing with the value saved at "(" means a sign inside a closed pair
                        ' also counts for the pair around it.
                        If CongTruNgoai.Count > 0 Then Cong_Tru = CongTruNgoai.Pop() Or Cong_Tru
                    Case "+", "-"
                        Cong_Tru = True
                End Select
            Next
            ' Decimal commas become points first, so the patterns below, written with ".", also
            ' match "0,1".
            s = s.Replace(",", ".")


            ' Each rule rewrites "number» operator number" as one equivalent factor. For example,
            ' "/100»/0.1" becomes "/10" because x/100/0.1 = x/10, and an empty replacement means
            ' the two factors cancel. The marker "»" keeps the rules to brackets marked as safe.
            s = ThayTheTronSo(s, "/10»/0.1", "")
            s = ThayTheTronSo(s, "/10»/0.1", "")
            s = ThayTheTronSo(s, "/100»/0.1", "/10")
            s = ThayTheTronSo(s, "/1000»/0.1", "/100")
            s = ThayTheTronSo(s, "/10»/0.01", "*10")
            s = ThayTheTronSo(s, "/100»/0.01", "")
            s = ThayTheTronSo(s, "/1000»/0.01", "/10")

            s = ThayTheTronSo(s, "/10»/0.001", "*100")
            s = ThayTheTronSo(s, "/100»/0.001", "*10")
            s = ThayTheTronSo(s, "/1000»/0.001", "")


            s = ThayTheTronSo(s, "/0.1»/1000", "/100")
            s = ThayTheTronSo(s, "/0.01»/1000", "/10")
            s = ThayTheTronSo(s, "/0.001»/1000", "")

            s = ThayTheTronSo(s, "/0.1»/100", "/10")
            s = ThayTheTronSo(s, "/0.01»/100", "")
            s = ThayTheTronSo(s, "/0.001»/100", "*10")


            s = ThayTheTronSo(s, "/0.1»/10", "")
            s = ThayTheTronSo(s, "/0.01»/10", "*10")
            s = ThayTheTronSo(s, "/0.001»/10", "*100")


            ' Two divisions merge by multiplying the divisors: x/10/1000 = x/10000.
            s = ThayTheTronSo(s, "/10»/1000", "/10000")
            s = ThayTheTronSo(s, "/100»/1000", "/100000")
            s = ThayTheTronSo(s, "/1000»/1000", "/1000000")

            s = ThayTheTronSo(s, "/10»/100", "/1000")
            s = ThayTheTronSo(s, "/100»/100", "/10000")
            s = ThayTheTronSo(s, "/1000»/100", "/100000")

            s = ThayTheTronSo(s, "/10»/10", "/100")
            s = ThayTheTronSo(s, "/100»/10", "/1000")
            s = ThayTheTronSo(s, "/1000»/10", "/10000")

            s = ThayTheTronSo(s, "*1000»*1000", "*1000000")
            s = ThayTheTronSo(s, "*100»*1000", "*100000")
            s = ThayTheTronSo(s, "*10»*1000", "*10000")

            s = ThayTheTronSo(s, "*10»*100", "*1000")
            s = ThayTheTronSo(s, "*100»*100", "*10000")
            s = ThayTheTronSo(s, "*1000»*100", "*100000")

            s = ThayTheTronSo(s, "*10»*10", "*100")
            s = ThayTheTronSo(s, "*100»*10", "*1000")
            s = ThayTheTronSo(s, "*1000»*10", "*10000")

            ' A multiply and a divide combine into one net factor: x*100/1000 = x/10.
            s = ThayTheTronSo(s, "*1000»/1000", "")
            s = ThayTheTronSo(s, "*100»/1000", "/10")
            s = ThayTheTronSo(s, "*10»/1000", "/100")

            s = ThayTheTronSo(s, "*10»/100", "/10")
            s = ThayTheTronSo(s, "*100»/100", "")
            s = ThayTheTronSo(s, "*1000»/100", "*10")

            s = ThayTheTronSo(s, "*10»/10", "")
            s = ThayTheTronSo(s, "*100»/10", "*10")
            s = ThayTheTronSo(s, "*1000»/10", "*100")


            s = ThayTheTronSo(s, "*10»/0.1", "*100")
            s = ThayTheTronSo(s, "*10»/0.01", "*1000")
            s = ThayTheTronSo(s, "*10»/0.001", "*10000")

            s = ThayTheTronSo(s, "*100»/0.1", "*1000")
            s = ThayTheTronSo(s, "*100»/0.01", "*10000")
            s = ThayTheTronSo(s, "*100»/0.001", "*100000")

            s = ThayTheTronSo(s, "*1000»/0.1", "*10000")
            s = ThayTheTronSo(s, "*1000»/0.01", "*100000")
            s = ThayTheTronSo(s, "*1000»/0.001", "*1000000")

            ' Every marked pair loses both of its brackets here, including those no rule touched.
            s = s.Replace("«", "")
            s = s.Replace("»", "")

            Return s

        Catch ex As Exception
            Return BieuThuc
        End Try

    End Function

    ''' <summary>
    ''' The lookahead also rejects a following ".", so "/10»/0.15" and "/10»/10.5" are left alone.
    ''' Regex.Escape makes ".", "*" and "/" literal.
    ''' </summary>
    Private Function ThayTheTronSo(ByVal s As String, ByVal Mau As String, ByVal ThayBang As String) As String
        ' Replaces Mau only where the number at its end is not followed by more digits.
        Return System.Text.RegularExpressions.Regex.Replace(s, System.Text.RegularExpressions.Regex.Escape(Mau) & "(?![0-9.])", ThayBang)
    End Function

    ''' <summary>
    ''' Normalises numbers in a pasted block so that "." is the decimal separator and the other
    ''' separator is removed. Rows are split on CR LF only and cells on Tab. Columns listed in
    ''' CancelColumnIndexs are left as they are.
    ''' </summary>
    Friend Function AutoDetect_Paste_DerSepChar(ByVal PasteData$, Optional ByVal CancelColumnIndexs$ = "") As String
        Try
            If IsNothing(PasteData) Then Return PasteData
            If PasteData = "" Then Return PasteData
            Dim MaxDrop% = 0
            Dim ThapPhanChar$ = ""
            ' Text that looks like formulas or words is returned unchanged: "=", ":", any ASCII
            ' letter, " x ", "+", "*", "/", brackets, or a "-" other than one leading minus.
            If PasteData.Contains("=") Then Return PasteData
            ''KIEMTRA CO CHU
            If PasteData.Contains(":") Then Return PasteData

            For ic As Integer = 97 To 122
                If PasteData.Contains(Chr(ic)) Then Return PasteData
            Next
            For ic As Integer = 65 To 90
                If PasteData.Contains(Chr(ic)) Then Return PasteData
            Next
            ''KIEMTRA CO CHU
            If PasteData.Contains(" x ") Then Return PasteData
            If PasteData.Contains("+") Then Return PasteData
            If PasteData.Contains("-") Then
                If Not PasteData.StartsWith("-") Then Return PasteData
                If PasteData.Substring(1).Contains("-") Then Return PasteData
            End If
            If PasteData.Contains("*") Then Return PasteData
            If PasteData.Contains("/") Then Return PasteData
            If PasteData.Contains("(") Then Return PasteData
            If PasteData.Contains(")") Then Return PasteData
            ' MaxDrop counts which separators occur at all: 0 means nothing to do, 1 means only
            ' one kind, 2 means both "." and ",".
            If PasteData.Contains(".") Then
                MaxDrop += 1
            End If
            If PasteData.Contains(",") Then
                MaxDrop += 1
            End If
            If MaxDrop = 0 Then
                Return PasteData
            End If
            Dim rows = Split(PasteData, vbCrLf)
            Dim colss() As String
            Dim value As String

            Dim PhanCach As String = ""
            Dim ThapPhan As String = ""
            ' Wraps the list as ";1;3;" so the test for ";" & c & ";" matches whole column
            ' numbers, and ";1;" does not match inside ";11;".
            If Not CancelColumnIndexs = "" Then
                If Not CancelColumnIndexs.StartsWith(";") Then
                    CancelColumnIndexs = ";" & CancelColumnIndexs
                End If
                If Not CancelColumnIndexs.EndsWith(";") Then
                    CancelColumnIndexs &= ";"
                End If
            End If


            ' Only one separator kind is present. ThapPhan holds the character to delete and
            ' PhanCach the one to turn into "." at ThoatDeTim.
            If MaxDrop = 1 Then
                If PasteData.Contains(".") Then ThapPhanChar = "."
                If PasteData.Contains(",") Then ThapPhanChar = ","
                For i As Integer = 0 To rows.Length - 1
                    colss = Split(rows(i), vbTab)
                    For c As Integer = 0 To colss.Length - 1
                        ''KIEMTRA NEN BO KHONG
                        If Not CancelColumnIndexs.Contains(";" & c & ";") Then
                            ' Only the text before sp_iCell in a cell is examined.
                            value = Split(colss(c), sp_iCell)(0)
                            Dim s() As String = Split(value, ThapPhanChar) ''giac cho value so
                            ' A character that appears twice in one cell must be grouping, so it
                            ' is deleted: "1.234.567" becomes "1234567".
                            If s.Length > 2 Then ''phai la phan cach ngan huong
                                ThapPhan = ThapPhanChar
                                If ThapPhan = "." Then : PhanCach = ","
                                ElseIf ThapPhan = "," Then : PhanCach = "."
                                End If
                                GoTo ThoatDeTim
                            ElseIf s.Length = 2 Then
                                ' A single occurrence not followed by exactly 3 characters is a
                                ' decimal point: "3,5" becomes "3.5". Three characters after it,
                                ' as in "1,234", is ambiguous, so the scan goes on.
                                If Not s(1).Length = 3 Then ''phai la phan nguyen
                                    PhanCach = ThapPhanChar
                                    If PhanCach = "." Then : ThapPhan = ","
                                    ElseIf PhanCach = "," Then : ThapPhan = "."
                                    End If
                                    GoTo ThoatDeTim
                                End If

                            End If
                        End If
                    Next
                Next
                ''KHONG DU DIEU KIEN=> DANH 1CHAR
                ''KHONG DU DIEU KIEN=> DANH 1CHAR
                If rows.Length = 1 Then
                    ' With no cell to decide and one row, the character is read as decimal:
                    ' "1,234" becomes "1.234".
                    PasteData = PasteData.Replace(ThapPhanChar, ".")
                Else
                    ' With several undecided rows, "." is deleted and "," becomes ".". So "1.234"
                    ' lines become "1234" and "1,234" lines become "1.234".
                    ThapPhan = "."
                    PhanCach = ","
                End If

            Else
                ' Both kinds are present. The first cell that settles the question decides for the
                ' whole block, and GoTo leaves both loops at once.
                For i As Integer = 0 To rows.Length - 1
                    colss = Split(rows(i), vbTab)
                    For c As Integer = 0 To colss.Length - 1
                        If Not CancelColumnIndexs.Contains(";" & c & ";") Then
                            ' Two or more of one character in a cell mark it as grouping. The
                            ' other character then becomes ".".
                            If (colss(c).Length - colss(c).Replace(".", "").Length > 1) Then
                                PhanCach = ","
                                ThapPhan = "."
                                GoTo ThoatDeTim
                            ElseIf (colss(c).Length - colss(c).Replace(",", "").Length > 1) Then

                                PhanCach = "."
                                ThapPhan = ","
                                GoTo ThoatDeTim
                            ElseIf colss(c).Contains(".") And colss(c).Contains(",") Then
                                ' With one of each in a cell, the earlier one is grouping:
                                ' "1.234,5" and "1,234.5" both become "1234.5".
                                If colss(c).IndexOf(".") < colss(c).IndexOf(",") Then
                                    PhanCach = ","
                                    ThapPhan = "."
                                    GoTo ThoatDeTim
                                Else
                                    PhanCach = "."
                                    ThapPhan = ","
                                    GoTo ThoatDeTim
                                End If
                            End If
                            ' A single "." or "," not followed by exactly 3 characters is taken as
                            ' the decimal separator.
                            Dim s() As String = Split(colss(c), ".") ''giac cho value so
                            If s.Length = 2 Then ''phai la phan nguyen
                                If Not s(1).Length = 3 Then
                                    PhanCach = "."
                                    ThapPhan = ","
                                    GoTo ThoatDeTim
                                End If
                            End If
                            s = Split(colss(c), ",") ''giac cho value so
                            If s.Length = 2 Then ''phai la phan nguyen
                                If Not s(1).Length = 3 Then
                                    PhanCach = ","
                                    ThapPhan = "."
                                    GoTo ThoatDeTim
                                End If
                            End If
                        End If
                    Next
                Next
                ''MAC DINH PHAI LA CHAR DAU TIEN DUOC XET DOI VI TRI VOI PHAN CACH KIA
                PhanCach = ","
                ' When no cell decides, "." is deleted and "," becomes ".".
                ThapPhan = "."
                ''MAC DINH PHAI LA CHAR DAU TIEN DUOC XET DOI VI TRI VOI PHAN CACH KIA
            End If
ThoatDeTim:
            ' The block is split again and rebuilt, so only cells in columns not cancelled change.
            ' Rows and tabs keep their layout.
            If (Not PhanCach = "") And (Not ThapPhan = "") Then
                Dim rr() = Split(PasteData, vbCrLf)
                For r As Integer = 0 To rr.Length - 1
                    Dim ss() = Split(rr(r), vbTab)
                    For i As Integer = 0 To ss.Length - 1
                        ''KIEMTRA NEN BO KHONG
                        If Not CancelColumnIndexs.Contains(";" & i & ";") Then
                            ss(i) = ss(i).Replace(ThapPhan, "")
                            ss(i) = ss(i).Replace(PhanCach, ".")
                        End If
                    Next
                    rr(r) = Join(ss, vbTab)
                Next
                PasteData = Join(rr, vbCrLf)
            End If
            Return PasteData
        Catch ex As Exception
            ' The exception goes to mEEr.Report, and the text is returned as it stands.
            mEEr.Report(ex, "AutoDetect_Paste_DerSepChar", "", Nothing)
            Return PasteData
        End Try

    End Function
    ''' <summary>
    ''' Delegates to the private worker.
    ''' </summary>
    Friend Function SuaLoiVietTatTrongBieuThuc(ByVal BieuThuc As String) As String
        Return _SuaLoiVietTatTrongBieuThuc(BieuThuc)
    End Function
    Private Function _SuaLoiVietTatTrongBieuThuc(ByVal BieuThuc As String) As String
        Dim s As String = BieuThuc
        If s.Trim = "" Then Return s
        ' The "=" in front makes a separator at the very start follow an operator, so ".5" is
        ' caught like "+.5". It is removed again before returning.
        s = "=" & s
        Dim strThamGia1$ = "=+-*/([{^", ch$
        Dim strThamGia2$ = ",."
        For i As Integer = 0 To strThamGia2.Length - 1
            ch = strThamGia2.Chars(i)
            If s.Contains(ch) Then
                For j As Integer = 0 To strThamGia1.Length - 1
                    ' Wherever an operator, "=" or opening bracket is followed by "," or "." and a
                    ' digit, a "0" is inserted: ".5+2*.25" becomes "0.5+2*0.25".
                    If s.Contains(strThamGia1.Chars(j) & ch) Then
                        For k = 0 To 9
                            If s.Contains(strThamGia1.Chars(j) & ch & k) Then
                                s = s.Replace(strThamGia1.Chars(j) & ch & k, strThamGia1.Chars(j) & "0" & ch & k)
                            End If
                        Next
                    End If
                Next
            End If
        Next
        s = s.Substring(1)
        Return s
    End Function
    ''' <summary>
    ''' Returns the character at index 17 as a String, and throws IndexOutOfRangeException for text
    ''' shorter than 18 characters.
    ''' </summary>
    Friend Function getS05(ByVal tempTienBangChu$) As String
        Return tempTienBangChu.Chars(17)
    End Function
    ''' <summary>
    ''' A formula with cell addresses worked out over the sheet's cells (cTLData's Cells), as MiraLio's EtaMath does it:
    ''' a Double, or a String when it can't be worked out.
    ''' </summary>
    Friend Function EvaluateExpression(ByVal expression As String, ByVal Cells(,) As MiraLio.WelroVan.Range) As Object
        Return MiraLio.EtaMath.EtaMath.EvaluateExpression(expression, Cells)
    End Function
End Module
