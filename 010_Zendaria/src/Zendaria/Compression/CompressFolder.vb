Namespace Zendaria.Compression
Module CompressFolder
    ''' <summary>
    ''' Immediate subdirectories of Path, or Nothing after a report when GetDirectories throws.
    ''' </summary>
    Function GetFolfers(ByVal Path As String) As String()
        Try
            Return System.IO.Directory.GetDirectories(Path)
        Catch ex As Exception
            EEr.EEr.Report(ex, "GetFolfers", "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collects every directory below Path at any depth, breadth first, in one growing array; Path
    ''' itself is left out.
    ''' </summary>
    Public Function GetAllFolfers(ByVal Path As String) As String()
        Dim kk As Integer
        Try
            Dim lst() As String = GetFolfers(Path)
            If lst Is Nothing Then Return Nothing
            ' Each pass expands entries without a trailing "*" and appends their children; the For
            ' bound is fixed when the pass starts, so new children wait for the next pass, and a
            ' pass with kk = 0 ends the loop. Example: Path holds A and A holds B, so pass 1 gives
            ' A*, B, pass 2 gives A*, B*, and pass 3 finds nothing to expand.
            Do Until kk = -1
                kk = 0
                Dim i As Integer
                Dim AllTemp() As String
                For i = 0 To lst.Length - 1
                    If lst(i).EndsWith("*") = False Then
                        kk += 1
                        AllTemp = GetFolfers(lst(i))
                        If AllTemp IsNot Nothing Then
                            Dim PG As Integer = lst.Length
                            ReDim Preserve lst(PG + AllTemp.Length - 1)
                            AllTemp.CopyTo(lst, PG)
                        End If
                        lst(i) += "*"
                    End If
                Next
                If kk = 0 Then kk = -1
            Loop
            Dim j As Integer
            ' Every entry carries the "*" marker by now, even one whose listing failed, so
            ' dropping the last character removes exactly the marker.
            For j = 0 To lst.Length - 1
                lst(j) = lst(j).Substring(0, lst(j).Length - 1)
            Next
            Return lst
        Catch ex As Exception
            EEr.EEr.Report(ex, "GetAllFolfers", "")
            Return Nothing
        End Try
    End Function
End Module
End Namespace
