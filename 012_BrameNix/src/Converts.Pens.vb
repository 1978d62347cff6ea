' Written for the build: members of Converts that the callers use and no file of the first commit holds.
Partial Public Module Converts
    ''' <summary>Decimal and group marks of the numbers shown (those of ZentaLio.GetCultureInfos: 1.234,5).</summary>
    Public ReadOnly DerChar As String = ZentaLio.GetCultureInfos.NumberFormat.NumberDecimalSeparator
    Public ReadOnly SepChar As String = ZentaLio.GetCultureInfos.NumberFormat.NumberGroupSeparator

    ''' <summary>A pen as colour;style;width (Color2Hex, DashStyle, width), the form CellRange stores; "" for Nothing.</summary>
    Public Function Pen2Str(ByVal P As Pen) As String
        If P Is Nothing Then Return ""
        Return Color2Hex(P.Color) & ";" & CInt(P.DashStyle) & ";" & CInt(P.Width)
    End Function
    Public Function Str2Pen(ByVal PenStr As String) As Pen
        Try
            Dim a() As String = Split(PenStr, ";")
            Dim P As New Pen(Hex2Color(a(0)), If(a.Length > 2, ToDbl(a(2), 1), 1))
            If a.Length > 1 Then P.DashStyle = CType(ToInt(a(1), 0), Drawing2D.DashStyle)
            Return P
        Catch ex As Exception
            mEEr.Report(ex, "Str2Pen", PenStr)
            Return Nothing
        End Try
    End Function

    ''' <summary>MD5 of a file's bytes as hex text, to tell whether two files hold the same.</summary>
    Public Function GetFileMD5(ByVal FilePath As String) As String
        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create(), fs As System.IO.FileStream = System.IO.File.OpenRead(FilePath)
            Return BitConverter.ToString(md5.ComputeHash(fs)).Replace("-", "")
        End Using
    End Function

    ''' <summary>Text typed in VNI or ABC (TCVN3) becomes Unicode; Unicode text stays as it is.</summary>
    Public Function AutoConvertFont(ByVal Str As String) As String
        If Str = "" Then Return Str
        Dim Uni As String = VniToUni(Str)
        If Uni <> Str Then Return Uni
        ' Only the marks that TCVN3 uses and Vietnamese Unicode text never holds tell ABC text apart.
        If Str.IndexOfAny("¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖ×ØÜÞ«¬®¡¢£¤¥¦§".ToCharArray) >= 0 Then Return ABC2Uni(Str)
        Return Str
    End Function
End Module
