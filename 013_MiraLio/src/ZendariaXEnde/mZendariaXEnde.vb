Imports System.Runtime.InteropServices
Imports BrameNix
Namespace ZendariaXEnde
    Public Module mZendariaXEnde 'Dùng để mã hóa Data



        Private Declare Function _GetKeys Lib "ZendariaIO.dll" Alias "GetKeys" (ByVal key As IntPtr) As IntPtr


        Private Declare Function EncryptBytes Lib "ZendariaIO.dll" (ByVal PBytesHEXStr As IntPtr, ByVal PBytesHEXPass As IntPtr) As IntPtr
        Private Declare Function DecryptBytes Lib "ZendariaIO.dll" (ByVal PBytesHEXStr As IntPtr, ByVal PBytesHEXPass As IntPtr) As IntPtr


        Public Function GetKeys(key As String) As String
            If Not loadFile() Then Return Nothing
            Dim ptrKey As IntPtr = Marshal.StringToHGlobalUni(key)
            Try
                Return Marshal.PtrToStringUni(_GetKeys(ptrKey))
            Finally
                Marshal.FreeHGlobal(ptrKey)
            End Try
        End Function

        Friend Function ZendariaXEncrypt(b As Byte(), ASCII_pass As String, Optional BaseLen As Integer = 64) As Byte()
            Return _ZendariaXEncrypt(b, ASCII_pass, BaseLen)
        End Function

        Private Function _ZendariaXEncrypt(b As Byte(), ASCII_pass As String, Optional BaseLen As Integer = 64) As Byte()
            If b Is Nothing Then Return Nothing
            If b.Length = 0 Then Return b

            If b.Length <= BaseLen Then
                Dim str1 As IntPtr = Str2IntPtr(ToHexString(b), False)
                Dim str2 As IntPtr = Str2IntPtr(ToHexString(ASCII_pass), False)

                Try
                    If Not loadFile() Then Return Nothing
                    Return BytesFromHexString(Marshal.PtrToStringAnsi(EncryptBytes(str1, str2)))
                Finally
                    Marshal.FreeHGlobal(str1)
                    Marshal.FreeHGlobal(str2)
                End Try
            Else
                Dim btemp As Byte() = New Byte(BaseLen - 1) {}
                For j As Integer = 0 To BaseLen - 1
                    btemp(j) = b(j)
                Next
                btemp = ZendariaXEncrypt(btemp, ASCII_pass, BaseLen)
                If btemp Is Nothing Then Return btemp
                For j As Integer = 0 To btemp.Length - 1
                    b(j) = btemp(j)
                Next
                Return b
            End If
        End Function

        Public Function ZendariaXDecrypt(b As Byte(), ASCII_pass As String, Optional BaseLen As Integer = 64) As Byte()
            Return _ZendariaXDecrypt(b, ASCII_pass, BaseLen)
        End Function

        Private Function _ZendariaXDecrypt(b As Byte(), ASCII_pass As String, Optional BaseLen As Integer = 64) As Byte()
            If b Is Nothing Then Return Nothing
            If b.Length = 0 Then Return b

            If b.Length <= BaseLen Then

                Dim str1 As IntPtr = Str2IntPtr(ToHexString(b), False)
                Dim str2 As IntPtr = Str2IntPtr(ToHexString(ASCII_pass), False)
                Try
                    If Not loadFile() Then Return Nothing
                    Return BytesFromHexString(Marshal.PtrToStringAnsi(DecryptBytes(str1, str2)))
                Finally
                    Marshal.FreeHGlobal(str1)
                    Marshal.FreeHGlobal(str2)
                End Try
            Else
                Dim btemp As Byte() = New Byte(BaseLen - 1) {}
                For j As Integer = 0 To BaseLen - 1
                    btemp(j) = b(j)
                Next
                btemp = ZendariaXDecrypt(btemp, ASCII_pass, BaseLen)
                If btemp Is Nothing Then Return btemp
                For j As Integer = 0 To btemp.Length - 1
                    b(j) = btemp(j)
                Next
                Return b
            End If
        End Function

        Private Function ASCIIStr_To_Bytes(ASCII_str As String) As Byte()
            If ASCII_str = "" Then Return Nothing
            Dim b As Byte() = New Byte(ASCII_str.Length - 1) {}
            For i As Integer = 0 To ASCII_str.Length - 1
                b(i) = CByte(Asc(ASCII_str(i)))
            Next
            Return b
        End Function

        Private Function Bytes_To_ASCIIStr(b As Byte()) As String
            If b Is Nothing Then Return ""
            If b.Length = 0 Then Return ""
            Dim res As String = ""
            For j As Integer = 0 To b.Length - 1
                res &= Chr(b(j))
            Next
            Return res

        End Function

        Private Function ToHexString(str As String) As String
            Dim res As String = ""
            Dim hh As String
            For i As Integer = 0 To str.Length - 1
                hh = Hex(Asc(str(i)))
                If hh.Length = 1 Then hh = "0" & hh
                res &= hh
            Next
            Return res

        End Function

        Private Function ToHexString(b As Byte()) As String
            Dim res As String = ""
            For i As Integer = 0 To b.Length - 1
                If b(i) > 15 Then
                    res &= Hex(b(i))
                Else
                    res &= "0" & Hex(b(i))
                End If
            Next
            Return res
        End Function

        Private Function FromHexString(HexStr As String) As String
            Dim res As String = ""
            Dim hh As String
            Dim k As Integer
            For i As Integer = 0 To HexStr.Length \ 2 - 1
                hh = HexStr.Substring(2 * i, 2)
                k = CInt("&H" & hh)
                res &= Chr(k)
            Next
            Return res
        End Function

        Private Function BytesFromHexString(HexStr As String) As Byte()
            Dim m As Integer = HexStr.Length \ 2
            Dim res As Byte() = New Byte(m - 1) {}
            Dim hh As String
            For i As Integer = 0 To m - 1
                hh = HexStr.Substring(2 * i, 2)
                Try
                    res(i) = Convert.ToInt32(hh, 16)

                Catch ex As Exception
                    MsgBox(hh)
                    MsgBox(HexStr)
                End Try
            Next
            Return res
        End Function


        Private Function IntPtr2Str(ptr As IntPtr, IsUni As Boolean) As String
            If IsUni Then
                Return Marshal.PtrToStringUni(ptr)
            Else
                Return Marshal.PtrToStringAnsi(ptr)
            End If
        End Function

        Private Function Str2IntPtr(str As String, IsUni As Boolean) As IntPtr
            If IsUni Then
                Return Marshal.StringToHGlobalUni(str)
            Else
                Return Marshal.StringToHGlobalAnsi(str)
            End If
        End Function

        Private Function loadFile() As Boolean
            Try
                If IO.File.Exists(ZentaLio.PathApp() & "ZendariaIO.dll") = False Then
                    Using m_ins As New Net.WebClient
                        m_ins.DownloadFile(New Uri(ConstDefinition.DataETAvn & "DataDuToan/BoCai/ZendariaIO.dll"), ZentaLio.PathApp() & "ZendariaIO.dll")
                    End Using
                End If

            Catch ex As Exception

            End Try

            If IO.File.Exists(ZentaLio.PathApp() & "ZendariaIO.dll") = False Then
                MsgBox("Thiếu file chạy 'ZendariaIO.dll', Xin hãy cho phép kết nối internet để hệ thống tự động tải file này", MsgBoxStyle.Critical)
                Return False
            Else
                Return True
            End If

        End Function

    End Module 'End modude
End Namespace
