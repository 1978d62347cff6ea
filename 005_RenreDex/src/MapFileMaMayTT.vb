' Maps a code to another code taken from a pipe-separated UTF-8 file, mapMaMayTT.txt, in the data
' folder. The file is read on the first access to Rows, and its first non-blank line becomes
' titleRow. GetMaTT returns the requested column for a code, or the code itself when no mapping
' applies.
Imports BrameNix
Imports BrameNix.mText
Imports BrameNix.mFileFolder
Imports System.IO
Friend Class MapFileMaMayTT

    ''' <summary>
    ''' Keyed by the trimmed, upper-cased first column. Each value holds all the columns of its line.
    ''' </summary>
    Private Shared _row As Dictionary(Of String, String())
    Public Shared titleRow() As String
    Public Shared ReadOnly Property Rows As Dictionary(Of String, String())
        Get
            ' The file is read once and then reused for every later lookup.
            If _row Is Nothing Then readFile()
            Return _row
        End Get
    End Property

    Public Shared Function GetMaTT(maETA As String, index As Integer) As String
        ' Column 0 is the key itself, so an index of zero or less returns the input.
        If index <= 0 Then Return maETA
        ' Only the input is upper-cased, not trimmed. The index must be below that line's column
        ' count, so for the line "AB1|X|Y", GetMaTT("ab1", 2) gives "Y".
        If Rows.ContainsKey(maETA.ToUpper) Then Return Rows(maETA.ToUpper)(index)
        Return maETA
    End Function

    Private Shared Sub readFile()
        Dim lines() As String = File.ReadAllLines(ZentaLio.PathData() & "mapMaMayTT.txt", System.Text.Encoding.UTF8)
        _row = New Dictionary(Of String, String())
        Dim isTitleRow As Boolean = True
        For Each line As String In lines
            ' Blank lines are skipped, even before the title row.
            If String.IsNullOrWhiteSpace(line) Then Continue For
            Dim cols() As String = Split(line, "|")
            If isTitleRow Then
                isTitleRow = False
                titleRow = cols
            ElseIf Not _row.ContainsKey(cols(0).Trim.ToUpper) Then
                _row.Add(cols(0).Trim.ToUpper, cols)
            End If
        Next
    End Sub
End Class
