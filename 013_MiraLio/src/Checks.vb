' Validation and comparison helpers for tables, values, version and address strings, numeric
' keyboard input, phone numbers and character ranges. Each public function only forwards to a
' private underscore twin that does the work. Most checks catch their own exceptions and answer
' False. IsEquals and NumberInput also pass the exception to mEEr.Report. _IsInt builds on
' _IsNumber, and _IsNumber calls IsNumber and itself on pieces of its input.
Imports System.Windows.Forms
Imports BrameNix

Public Module Checks

    ''' <summary>
    ''' Treats a missing table and a table with zero rows alike, so callers need no separate Nothing
    ''' check.
    ''' </summary>
    Public Function DataTableIsEmpty(ByVal tb As DataTable) As Boolean

        If tb Is Nothing Then
            Return True
        Else
            Return (tb.Rows.Count < 1)
        End If

    End Function

    Public Function IsEquals(ByVal Value1 As Object, ByVal Value2 As Object) As Boolean
        Return _IsEquals(Value1, Value2)
    End Function

    ''' <summary>
    ''' DBNull and Nothing count as the same empty value, so two empties are equal and one empty
    ''' never equals a value.
    ''' </summary>
    Private Function _IsEquals(ByVal Value1 As Object, ByVal Value2 As Object) As Boolean

        Try
            If IsDBNull(Value1) Then Value1 = Nothing
            If IsDBNull(Value2) Then Value2 = Nothing

            If Value1 Is Nothing Then
                Return Value2 Is Nothing
            End If

            If Value2 Is Nothing Then
                Return False
            End If

            ' IsNumeric also accepts numeric strings, so the string "2" and the Double 2.0 both
            ' convert to 2 and count as equal. A numeric value never equals a non-numeric one,
            ' even where Equals would say otherwise.
            If IsNumeric(Value1) Then
                If IsNumeric(Value2) Then
                    Return CDbl(Value1) = CDbl(Value2)
                Else
                    Return False
                End If
            Else
                If IsNumeric(Value2) Then
                    Return False
                Else
                    Return Value1.Equals(Value2)
                End If
            End If

        Catch ex As Exception
            mEEr.Report(ex, "Checks.IsEquals", "", Nothing)
            Return False
        End Try

    End Function

    Public Function IsVersionStruct(ByVal s As String) As Boolean
        Return _IsVersionStruct(s)
    End Function

    Private Function _IsVersionStruct(ByVal s As String) As Boolean
        Try
            If s.Trim = "" Then Return False
            If s.Length < 7 Or s.Length > 11 Then Return False

            Dim Counter As Integer = 0
            For i As Integer = 0 To s.Length - 1
                If ".0123456789".Contains(s.Chars(i)) = False Then Return False
                If s.Chars(i) = "." Then Counter += 1
            Next

            If Counter <> 3 Then Return False

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsIPStruct(ByVal s As String) As Boolean
        Return _IsIPStruct(s)
    End Function

    ''' <summary>
    ''' Same shape test as _IsVersionStruct but with no upper length limit.
    ''' </summary>
    Private Function _IsIPStruct(ByVal s As String) As Boolean
        Try
            If s.Trim = "" Then Return False
            If s.Length < 7 Then Return False

            Dim Counter As Integer = 0
            For i As Integer = 0 To s.Length - 1
                If ".0123456789".Contains(s.Chars(i)) = False Then Return False
                If s.Chars(i) = "." Then Counter += 1
            Next

            If Counter <> 3 Then Return False

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function HasNewVersion(ByVal NewVersion As String, ByVal CurrentVersion As String) As Boolean
        Return _HasNewVersion(NewVersion, CurrentVersion)
    End Function

    Private Function _HasNewVersion(ByVal NewVersion As String, ByVal CurrentVersion As String) As Boolean
        Try
            If NewVersion = "" Then Return False
            If CurrentVersion = "" Then Return False

            Dim nw() As String = Split(NewVersion, ".")
            If nw.Length <> 4 Then Return False

            Dim cur() As String = Split(CurrentVersion, ".")
            If cur.Length <> 4 Then Return False

            For i As Integer = 0 To 3
                ' A part where either side is not numeric is skipped, and the next part is
                ' compared.
                If IsNumeric(nw(i)) And IsNumeric(cur(i)) Then
                    If BrameNix.Converts.ToInt(nw(i), 0) > BrameNix.Converts.ToInt(cur(i), 0) Then
                        Return True
                    ElseIf BrameNix.Converts.ToInt(nw(i), 0) < BrameNix.Converts.ToInt(cur(i), 0) Then
                        Return False
                    Else
                        ' ok go on checking
                    End If
                End If
            Next

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub NumberInput(ByRef e As KeyPressEventArgs, ByRef sender As Object)
        _NumberInput(e, sender)
    End Sub

    ''' <summary>
    ''' Filters a KeyPress for numeric text boxes and turns both '.' and ',' into
    ''' BrameNix.Converts.DerChar, so only one decimal separator can be typed. sender is used
    ''' late-bound and must offer Text and SelectedText; otherwise the exception goes to
    ''' mEEr.Report.
    ''' </summary>
    Private Sub _NumberInput(ByRef e As KeyPressEventArgs, ByRef sender As Object)
        Try
            Dim s As String = "0123456789.,%-." & vbBack & ChrW(20) & ChrW(16) & ChrW(17)

            ' Any key outside the allowed set is replaced by the null character.
            If Not s.Contains(e.KeyChar) Then
                e.KeyChar = vbNullChar
            End If

            If e.KeyChar = "." Or e.KeyChar = "," Then
                If sender IsNot Nothing Then
                    s = sender.Text
                    If s <> "" Then
                        ' If the text already holds a separator, a new one is only let through
                        ' when the selection contains the existing separator, since typing then
                        ' replaces it.
                        If s.Contains(BrameNix.Converts.DerChar) Then
                            s = sender.SelectedText
                            If s.Contains(BrameNix.Converts.DerChar) Then
                                e.KeyChar = BrameNix.Converts.DerChar
                            Else
                                e.KeyChar = vbNullChar
                            End If
                            Exit Sub
                        End If
                    End If
                End If
                e.KeyChar = BrameNix.Converts.DerChar
            End If
        Catch ex As Exception
            mEEr.Report(ex, "NumberInput", "", Nothing)
        End Try
    End Sub

    Public Function IsNumber(ByVal obj As Object) As Boolean
        Return _IsNumber(obj)
    End Function

    ''' <summary>
    ''' Real numeric types are recognised by the ending of their type name. Other non-string objects
    ''' count as numbers if CDbl accepts them. Strings go through the text rules below.
    ''' </summary>
    Private Function _IsNumber(ByVal obj As Object) As Boolean
        Try
            If obj Is Nothing Then Return False
            If obj.Equals(DBNull.Value) Then Return False

            Dim s As String = obj.GetType.ToString

            If StringFunctions.StringFunctions.EndsWith(s, "Double") Then Return True
            If StringFunctions.StringFunctions.EndsWith(s, "Single") Then Return True

            If StringFunctions.StringFunctions.EndsWith(s, "Integer") Then Return True
            If StringFunctions.StringFunctions.EndsWith(s, "Long") Then Return True

            If StringFunctions.StringFunctions.EndsWith(s, "Int8") Then Return True
            If StringFunctions.StringFunctions.EndsWith(s, "Int16") Then Return True
            If StringFunctions.StringFunctions.EndsWith(s, "Int32") Then Return True
            If StringFunctions.StringFunctions.EndsWith(s, "Byte") Then Return True

            If StringFunctions.StringFunctions.EndsWith(s, "String") Then
                ' Any lowercase letter makes the uppercase copy differ, so "1e-5" is rejected
                ' while "1E-5" may pass.
                s = obj.ToString.ToUpper
                If s <> obj.ToString Then Return False

                If s = "" Then Return False

                If s.Contains("*") Then Return False
                If s.Contains("/") Then Return False

                Dim a() As String

                ' Exponent form: both sides must be numbers on their own, e.g. "1.5E-3" checks
                ' "1.5" and "3".
                If s.Contains("E-") Then
                    a = Split(s, "E-")
                    If a.Length <> 2 Then
                        Return False
                    Else
                        Return IsNumber(a(0)) And IsNumber(a(1))
                    End If
                End If

                If s.Contains("E+") Then
                    a = Split(s, "E+")
                    If a.Length <> 2 Then
                        Return False
                    Else
                        Return IsNumber(a(0)) And IsNumber(a(1))
                    End If
                End If

                ' Only one trailing percent sign is stripped. Another '%' left in the string fails
                ' the check below.
                If StringFunctions.StringFunctions.EndsWith(s, "%") Then s = s.Substring(0, s.Length - 1)
                If s.Trim = "" Then Return False

                ' A leading minus is removed and the rest is checked again. A minus anywhere else
                ' makes the result False.
                If s.Contains("-") Then
                    If s = "-" Then
                        Return False
                    ElseIf s.StartsWith("-") Then
                        Return _IsNumber(s.Substring(1))
                    Else
                        ' Zahlenbruch ?
                        Dim za() As String = Split(s, "-")
                        If za.Length = 2 Then
                            Return s.StartsWith("-")
                        Else
                            Return False
                        End If
                    End If
                End If
                For i As Integer = 0 To s.Length - 1

                    ' Only digits and . , - % survive this loop, so letters, spaces and other
                    ' signs fail.
                    If s.Chars(i) > "9" Then Return False

                    If s.Chars(i) < "0" AndAlso _
                       Not ".,-%".Contains(s.Chars(i)) Then Return False

                Next

                If s.Contains("%") AndAlso _
                    Not StringFunctions.StringFunctions.EndsWith(s, "%") Then Return False

                If s.Contains("-") AndAlso _
                    Not StringFunctions.StringFunctions.StartsWith(s, "-") Then Return False

                ' With both separators present, the later one is taken as the decimal mark.
                ' "1,234.5" drops the commas, and "1.234,5" drops the dots and turns the comma
                ' into a dot; both become "1234.5".
                If s.Contains(".") And s.Contains(",") Then
                    Dim idot As Integer = s.IndexOf(".")
                    Dim icom As Integer = s.IndexOf(",")

                    If idot > icom Then
                        ' Endziffern nach dem Komma
                        s = s.Replace(",", "")
                    Else
                        ' Komma nach dem Punkt
                        s = s.Replace(".", "")
                        s = s.Replace(",", ".")
                    End If
                ElseIf s.Contains(".") Then
                    ' Two or more dots are read as thousands grouping and removed, e.g.
                    ' "1.234.567" becomes "1234567". A single comma is left for CDbl to read.
                    If (s.Length - s.Replace(".", "").Length) >= 2 Then
                        ' mehr als ein Punkt
                        s = s.Replace(".", "")
                    End If
                ElseIf s.Contains(",") Then
                    If (s.Length - s.Replace(",", "").Length) >= 2 Then
                        ' mehr als ein Komma
                        s = s.Replace(",", "")
                    End If
                End If

                ' The conversion result is not used. Only whether CDbl throws decides, since a
                ' failure lands in the Catch and gives False.
                Dim d As Double = CDbl(s)

                Return True
            Else
                Dim d As Double = CDbl(obj)

                Return True
            End If

        Catch ex As Exception

            Return False

        End Try
    End Function

    Public Function IsInt(ByVal s As String) As Boolean
        Return _IsInt(s)
    End Function

    ''' <summary>
    ''' CInt rounds, so a fractional value differs from its rounded copy and gives False. "3.0"
    ''' gives True. A value outside the Integer range overflows and ends as False.
    ''' </summary>
    Private Function _IsInt(ByVal s As String) As Boolean
        Try
            If Not _IsNumber(s) Then Return False
            Dim d As Double = BrameNix.Converts.ToDbl(s, 0)
            Dim i As Integer = CInt(d)
            Return d = i
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetCellDouble(ByVal CellStr As String, Optional ByVal DefaultValue As Double = 0) As Double
        Return _GetCellDouble(CellStr, DefaultValue)
    End Function

    ''' <summary>
    ''' DefaultValue is only returned for an empty CellStr. A cell value that does not convert gives
    ''' 0 instead.
    ''' </summary>
    Private Function _GetCellDouble(ByVal CellStr As String, Optional ByVal DefaultValue As Double = 0) As Double
        If CellStr = "" Then
            Return DefaultValue
        End If

        Dim ra As New WelroVan.Range(-1, -1, 0, 0)
        ra.FromStr(1, 1, CellStr)

        Return BrameNix.Converts.ToDbl(ra.Value, 0)
    End Function

    Public Function Is_ASCII_String(ByVal str As String) As Boolean
        Return _Is_ASCII_String(str)
    End Function

    ''' <summary>
    ''' Accepts every character with a code up to 255, so "é" (233) passes. Nothing and an empty
    ''' string count as passing.
    ''' </summary>
    Private Function _Is_ASCII_String(ByVal str As String) As Boolean
        If str Is Nothing Then
            Return True
        ElseIf str = "" Then
            Return True
        End If

        For i As Integer = 0 To str.Length - 1
            If AscW(str.Chars(i)) > 255 Then Return False
        Next

        Return True
    End Function

    Public Function CheckPhoneNumber(ByVal s As String) As Boolean
        Return _CheckPhoneNumber(s)
    End Function

    ''' <summary>
    ''' s must not be Nothing, since Trim is called on it. The first length test counts separators;
    ''' after spaces, dots and hyphens are removed, 10 to 12 digits must remain. For example, "030
    ''' 1234 5678" becomes "03012345678", 11 digits, so it passes. A leading '+' fails.
    ''' </summary>
    Private Function _CheckPhoneNumber(ByVal s As String) As Boolean
        s = s.Trim

        If s.Length < 10 Then Return False

        s = s.Replace(" ", "")
        s = s.Replace(".", "")
        s = s.Replace("-", "")

        If s.Length < 10 Or _
           s.Length > 12 Then Return False

        For i As Integer = 0 To s.Length - 1
            If s.Chars(i) < "0" Then Return False
            If s.Chars(i) > "9" Then Return False
        Next

        Return True

    End Function

End Module
