Namespace CuocSong
    ''' <summary>
    ''' Written for the build from its callers (cCuocSong): the river freight table, PathData\CuocVCSong\name.cse
    ''' (.csn for the Ca Mau method). Tab-separated lines: cargo class (BacHang), distance (km), rate per unit;
    ''' lines of one class in rising distance. A "#" line is a comment.
    ''' </summary>
    Friend Class cBieuCuocSong
        Private Lines As New List(Of String())

        Friend Sub Load(ByVal FileName As String)
            Lines = New List(Of String())
            For Each L As String In IO.File.ReadAllLines(FileName, System.Text.Encoding.UTF8)
                If L.Trim = "" OrElse L.TrimStart.StartsWith("#") Then Continue For
                Dim P() As String = L.Split(ControlChars.Tab)
                If P.Length >= 3 Then Lines.Add(P)
            Next
        End Sub

        ''' <summary>
        ''' Rate of the class BacHang for the distance CuLy, linear between the table's distances (the first rate
        ''' below the first distance, the last one beyond the last). Formula gets the rate as the sheet shows it.
        ''' </summary>
        Friend Function TinhCuocVCSong(ByVal BacHang As String, ByVal CuLy As Double, ByRef Formula As String, ByVal RowIndex As Integer) As Double
            Dim X As New List(Of Double), Y As New List(Of Double)
            For Each P() As String In Lines
                If String.Compare(P(0).Trim, BacHang.Trim, True) <> 0 Then Continue For
                X.Add(BrameNix.Converts.ToDbl(P(1).Trim.Replace(",", "."), 0))
                Y.Add(BrameNix.Converts.ToDbl(P(2).Trim.Replace(",", "."), 0))
            Next
            Dim Gia As Double = 0
            If X.Count > 0 Then
                If CuLy <= X(0) Then
                    Gia = Y(0)
                ElseIf CuLy >= X(X.Count - 1) Then
                    Gia = Y(X.Count - 1)
                Else
                    For i As Integer = 1 To X.Count - 1
                        If CuLy <= X(i) Then
                            Gia = Y(i - 1) + (Y(i) - Y(i - 1)) * (CuLy - X(i - 1)) / (X(i) - X(i - 1))
                            Exit For
                        End If
                    Next
                End If
            End If
            Formula = "=" & Gia.ToString(Globalization.CultureInfo.InvariantCulture)
            Return Gia
        End Function

        ''' <summary>The Ca Mau method reads the same lines: the rate of one leg of distance CuLy.</summary>
        Friend Function TinhCuocVCSongCaMau(ByVal BacHang As String, ByVal CuLy As Double, ByRef Formula As String, ByVal RowIndex As Integer) As Double
            Return TinhCuocVCSong(BacHang, CuLy, Formula, RowIndex)
        End Function
    End Class
End Namespace
