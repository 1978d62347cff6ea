Namespace CuocSong
    ''' <summary>
    ''' Written for the build from its callers (cCuocSong): the river freight table, PathData\CuocVCSong\name.cse
    ''' (.csn for the Ca Mau method), a text file. Tab-separated lines: cargo class (BacHang), distance (km), rate
    ''' per unit, the lines of one class in rising distance; after a line "[LoaiSong]", river types: name,
    ''' coefficient. A "#" line is a comment.
    ''' </summary>
    Friend Class cBieuCuocSong
        Private Lines As New List(Of String())
        ''' <summary>The table's lines as read (blank lines and comments left out).</summary>
        Friend DataLines() As String
        Friend BacHangsArr() As String
        Friend LoaiSongs As New Hashtable
        Friend LoaiSongsArr() As String

        Friend Sub Load(ByVal FileName As String)
            Lines = New List(Of String())
            LoaiSongs = New Hashtable
            Dim All As New List(Of String), Bac As New List(Of String), LS As New List(Of String)
            Dim InLoaiSong As Boolean = False
            For Each L As String In IO.File.ReadAllLines(FileName, System.Text.Encoding.UTF8)
                If L.Trim = "" OrElse L.TrimStart.StartsWith("#") Then Continue For
                All.Add(L)
                If L.Trim.StartsWith("[") Then
                    InLoaiSong = (L.Trim.ToLower = "[loaisong]")
                    Continue For
                End If
                Dim P() As String = L.Split(ControlChars.Tab)
                Dim Key As String = P(0).Trim
                If InLoaiSong Then
                    If Key <> "" AndAlso Not LoaiSongs.ContainsKey(Key) Then LoaiSongs.Add(Key, L) : LS.Add(Key)
                ElseIf P.Length >= 3 Then
                    Lines.Add(P)
                    If Not Bac.Contains(Key) Then Bac.Add(Key)
                End If
            Next
            DataLines = All.ToArray
            BacHangsArr = Bac.ToArray
            LoaiSongsArr = LS.ToArray
        End Sub

        ''' <summary>
        ''' Rate of the class BacHang for the distance CuLy, linear between the table's distances (the first rate
        ''' up to the first distance, the last one beyond the last; 0 for a class without lines or no distance).
        ''' Formula gets the rate as the sheet shows it.
        ''' </summary>
        Friend Function TinhCuocVCSong(ByVal BacHang As String, ByVal CuLy As Double, ByRef Formula As String, ByVal RowIndex As Integer) As Double
            Dim X As New List(Of Double), Y As New List(Of Double)
            For Each P() As String In Lines
                If String.Compare(P(0).Trim, BacHang.Trim, True) <> 0 Then Continue For
                X.Add(BrameNix.Converts.ToDbl(P(1).Trim.Replace(",", "."), 0))
                Y.Add(BrameNix.Converts.ToDbl(P(2).Trim.Replace(",", "."), 0))
            Next
            Dim Gia As Double = 0
            If X.Count > 0 AndAlso CuLy > 0 Then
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
