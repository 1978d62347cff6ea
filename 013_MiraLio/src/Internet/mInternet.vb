' Fetches the text at a web address using a given encoding and timeout, and tests e-mail syntax
' with a regular expression. The public GetWebSource only forwards to the private worker. The
' worker reads the whole response, strips one pair of enclosing double quotes and turns any
' failure into an empty string.
Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Namespace Internet
Public Module mInternet
    Public Function GetWebSource(ByVal Url As String, ByVal Encoding As Encoding, Optional ByVal Timeout As Integer = 120000) As String
        Return _GetWebSource(Url, Encoding, Timeout)
    End Function
    Private Function _GetWebSource(ByVal Url As String, ByVal Encoding As Encoding, Optional ByVal Timeout As Integer = 120000) As String
        Try
            Dim wrq As WebRequest = WebRequest.Create(Url)
            ' WebRequest.Timeout is in milliseconds, so the default allows two minutes.
            wrq.Timeout = Timeout
            Dim str As String
            Using wrp As WebResponse = wrq.GetResponse
                Using WebStream As Stream = wrp.GetResponseStream
                    Using reader As New StreamReader(WebStream, Encoding)
                        str = reader.ReadToEnd
                    End Using
                End Using
            End Using
            If str <> "" Then
                ' Only a body longer than two characters that starts and ends with a double quote
                ' loses them; a body of exactly two quote characters is kept as is.
                If str.Length > 2 Then
                    If str.StartsWith("""") Then
                        If str.EndsWith("""") Then
                            str = str.Substring(1, str.Length - 2)
                        End If
                    End If
                End If
            End If
            Return str
        Catch ex As Exception
            ' Any failure, a timeout included, yields an empty string, the same result as an empty
            ' page.
            Return ""
        End Try
    End Function
    Public Function CheckEmail(ByVal EmailAddress As String) As Boolean
        ' The part before '@' must start with a letter and end with a letter or digit, so it needs
        ' at least two characters; the domain needs at least two characters before a dot and must
        ' end in a dot followed by at least two letters.
        Dim EmailPattern As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
        Return Regex.Match(EmailAddress, EmailPattern).Success
    End Function
End Module
End Namespace
