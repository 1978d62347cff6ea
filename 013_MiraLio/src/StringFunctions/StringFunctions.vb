' Provides prefix, suffix and single-replacement string helpers, plus a search over a sorted
' string array for the contiguous run of entries that begin with a key, returned as a Point of
' first and last index. The search halves a BeginIndex..EndIndex range and checks whether either
' end already begins with the key. When an end matches, _FindLeft or _FindRight walks outward from
' it to the edge of the run. Once the range is narrower than 30 items, it scans linearly instead.
' Each public member delegates to a private underscore twin, and case-insensitive matching through
' ToUpper is the default.
Imports BrameNix
Imports System.Drawing

Namespace StringFunctions
Public Module StringFunctions
    Public Function ReplaceOne(ByVal Str As String, ByVal OldStr As String, ByVal NewStr As String) As String
        Return _ReplaceOne(Str, OldStr, NewStr)
    End Function

    ''' <summary>
    ''' Only the first occurrence is replaced, e.g. ("a-b-c", "-", "+") gives P = 1 and R = "b-c",
    ''' so the result is "a+b-c". An empty Str or OldStr, or no match, returns Str unchanged.
    ''' </summary>
    Private Function _ReplaceOne(ByVal Str As String, ByVal OldStr As String, ByVal NewStr As String) As String
        If Str = "" Then Return Str
        If OldStr = "" Then Return Str
        Dim P As Integer = Str.IndexOf(OldStr)
        If P < 0 Then Return Str
        Dim R As String = Str.Substring(P + OldStr.Length)
        Return Str.Substring(0, P) & NewStr & R
    End Function

    Public Function StartsWith(ByVal Expression As String, ByVal Find As String) As Boolean
        Return _StartsWith(Expression, Find)
    End Function

    ''' <summary>
    ''' Compares position by position up to Find's length, so an empty Find yields True and
    ''' Expression is expected to be at least as long as Find.
    ''' </summary>
    Private Function _StartsWith(ByVal Expression As String, ByVal Find As String) As Boolean
        For c As Integer = 0 To Find.Length - 1
            If Expression.Chars(c) <> Find.Chars(c) Then Return False
        Next

        Return True
    End Function

    Public Function EndsWith(ByVal Expression As String, ByVal Find As String) As Boolean
        Return _EndsWith(Expression, Find)
    End Function

    ''' <summary>
    ''' E and O index from the two ends so the tails line up, e.g. ("report.txt", "txt") compares
    ''' index pairs 9/2, 8/1 and 7/0.
    ''' </summary>
    Private Function _EndsWith(ByVal Expression As String, ByVal Find As String) As Boolean
        Dim E As Integer = Expression.Length - 1
        Dim O As Integer = Find.Length - 1

        For c As Integer = 0 To Find.Length - 1
            If Expression.Chars(E - c) <> Find.Chars(O - c) Then Return False
        Next

        Return True
    End Function

    Public Function FindLeft(ByVal SortedArr() As String, ByVal key As String, ByVal FromIndex As Integer, Optional ByVal UCase As Boolean = True) As Integer
        Return _FindLeft(SortedArr, key, FromIndex, UCase)
    End Function

    ''' <summary>
    ''' Expects FromIndex to point at a matching entry and walks downward until an entry no longer
    ''' starts with key, then steps back up one, which gives the lowest matching index. Example:
    ''' [ab, ca, cb, cc] with key "c" from 3 visits 3, 2, 1 and 0, where "ab" fails, and returns 1.
    ''' Running past the start clamps the result to 0. This walk is not limited to the caller's
    ''' BeginIndex.
    ''' </summary>
    Private Function _FindLeft(ByVal SortedArr() As String, ByVal key As String, ByVal FromIndex As Integer, Optional ByVal UCase As Boolean = True) As Integer
        Do While FromIndex >= 0
            Dim ss As Boolean
            If UCase Then
                ss = SortedArr(FromIndex).ToUpper.StartsWith(key.ToUpper)
            Else : ss = SortedArr(FromIndex).StartsWith(key)
            End If
            If Not ss Then FromIndex += 1 : Exit Do

            FromIndex -= 1
            If FromIndex < 0 Then FromIndex = 0 : Exit Do
        Loop

        Return FromIndex
    End Function

    Public Function FindRight(ByVal SortedArr() As String, ByVal key As String, ByVal FromIndex As Integer, Optional ByVal UCase As Boolean = True) As Integer
        Return _FindRight(SortedArr, key, FromIndex, UCase)
    End Function

    ''' <summary>
    ''' Mirror of _FindLeft that walks upward and returns the highest matching index, clamped to the
    ''' last element.
    ''' </summary>
    Private Function _FindRight(ByVal SortedArr() As String, ByVal key As String, ByVal FromIndex As Integer, Optional ByVal UCase As Boolean = True) As Integer
        Do While FromIndex <= SortedArr.Length - 1
            Dim ss As Boolean
            If UCase Then
                ss = SortedArr(FromIndex).ToUpper.StartsWith(key.ToUpper)
            Else : ss = SortedArr(FromIndex).StartsWith(key)
            End If

            If Not ss Then FromIndex -= 1 : Exit Do

            FromIndex += 1
            If FromIndex > SortedArr.Length - 1 Then FromIndex = SortedArr.Length - 1 : Exit Do
        Loop

        Return FromIndex
    End Function

    ''' <summary>
    ''' Return True if S1 > S2
    ''' </summary>
    Private Function StrGreatThan(ByVal Str1 As String, ByVal Str2 As String, Optional ByVal UCase As Boolean = True) As String
        If Str1 = "" Then
            If Str2 = "" Then Return "="
            Return "<"
        End If

        If Str2 = "" Then Return ">"

        ' Only the first Min(length) characters are compared, so when one string is a prefix of
        ' the other the result is False.
        Dim Max As Integer = Math.Min(Str1.Length, Str2.Length)
        If UCase Then
            For c As Integer = 0 To Max - 1
                If Str1(c).ToString.ToUpper > Str2(c).ToString.ToUpper Then Return True
                If Str1(c).ToString.ToUpper < Str2(c).ToString.ToUpper Then Return False
            Next
        Else
            For c As Integer = 0 To Max - 1
                If Str1(c).ToString > Str2(c).ToString Then Return True
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' BinarySearch in a string array, optimized for the case has many items start with 'key'
    ''' </summary>
    Public Function FindStartWithInStringArray(ByVal SortedArr() As String, ByVal key As String, Optional ByVal BeginIndex As Integer = 0, Optional ByVal EndIndex As Integer = -1, Optional ByVal UCase As Boolean = True) As Point
        Return _FindStartWithInStringArray(SortedArr, key, BeginIndex, EndIndex, UCase)
    End Function

    Private Function _FindStartWithInStringArray(ByVal SortedArr() As String, ByVal key As String, _
                                                 Optional ByVal BeginIndex As Integer = 0, Optional ByVal EndIndex As Integer = -1, _
                                                 Optional ByVal UCase As Boolean = True) As Point
        ' (-1, -1) means not found. X receives the first matching index and Y the last.
        Dim rs As New Point(-1, -1)

        Try

            If SortedArr.Length = 0 Then Return rs

            ' An EndIndex of -1 means the search runs through the last element.
            If EndIndex = -1 Then EndIndex = SortedArr.Length - 1

            ' Ranges narrower than k go straight to the linear scan at lbe.
            Dim k As Integer = 30
            If EndIndex - BeginIndex < k Then GoTo lbe

            If UCase Then
                Do
                    Dim index As Integer = (BeginIndex + EndIndex) \ 2

                    ' If an end of the current range already begins with key, the run reaches that
                    ' end, so its outer edge is found by walking outward. The search returns once
                    ' both edges are known.
                    If SortedArr(BeginIndex).ToUpper.StartsWith(key.ToUpper) Then rs.X = _FindLeft(SortedArr, key, BeginIndex, UCase)
                    If SortedArr(EndIndex).ToUpper.StartsWith(key.ToUpper) Then rs.Y = _FindRight(SortedArr, key, EndIndex, UCase)

                    If rs.X >= 0 And rs.Y >= 0 Then Return rs

                    ' The middle entry is compared with key as a whole string, and the range
                    ' boundary moves to index itself rather than index plus or minus one. Because
                    ' entries beginning with key sort at or after key, a middle entry that is
                    ' greater may belong to the run, and keeping it inclusive keeps it in range.
                    If SortedArr(index).ToUpper > key.ToUpper Then
                        EndIndex = index
                    Else : BeginIndex = index
                    End If
                Loop While EndIndex - BeginIndex >= k
            Else
                Do
                    Dim index As Integer = (BeginIndex + EndIndex) \ 2

                    If SortedArr(BeginIndex).StartsWith(key) Then rs.X = _FindLeft(SortedArr, key, BeginIndex, UCase)
                    If SortedArr(EndIndex).StartsWith(key) Then rs.Y = _FindRight(SortedArr, key, EndIndex, UCase)

                    If rs.X >= 0 And rs.Y >= 0 Then Return rs

                    If SortedArr(index) > key Then
                        EndIndex = index
                    Else : BeginIndex = index
                    End If
                Loop While EndIndex - BeginIndex >= k
            End If

lbe:
            ' The first match sets X only if no earlier step has set it, and every match updates
            ' Y, so the result spans the first to the last match within the remaining range. Any
            ' exception is reported through mEEr.Report and returns rs as it stands.
            For c As Integer = BeginIndex To EndIndex
                If If(UCase, SortedArr(c).ToUpper.StartsWith(key.ToUpper), SortedArr(c).StartsWith(key)) Then
                    If rs.X = -1 Then rs.X = c
                    rs.Y = c
                End If
            Next : Return rs

        Catch ex As Exception : mEEr.Report(ex, "", "", Nothing) : Return rs
        End Try
    End Function

End Module
End Namespace
