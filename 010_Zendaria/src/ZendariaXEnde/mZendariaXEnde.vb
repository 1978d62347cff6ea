Imports System.Runtime.InteropServices

Namespace ZendariaXEnde
    Module mZendariaXEnde
        Private Declare Function _GetKeys Lib "ZendariaIO.dll" Alias "GetKeys" (ByVal key As IntPtr) As IntPtr
        Friend Function GetKeys(ByVal key As String) As String
            Dim ptrKey As IntPtr = Marshal.StringToHGlobalUni(key)
            Try
                Return Marshal.PtrToStringUni(_GetKeys(ptrKey))
            Finally
                Marshal.FreeHGlobal(ptrKey)
            End Try
        End Function

        Private Declare Function EncryptBytes Lib "ZendariaIO.dll" (ByVal PBytesHEXStr As IntPtr, ByVal PBytesHEXPass As IntPtr) As IntPtr
        Private Declare Function DecryptBytes Lib "ZendariaIO.dll" (ByVal PBytesHEXStr As IntPtr, ByVal PBytesHEXPass As IntPtr) As IntPtr

        'Mã hoá & giải mã mảng byte: nếu độ dài mảng <= BaseLen byte, thì trả về kết quả sau quá trình mã hoá & giải mã.
        'Trường hợp độ dài > BaseLen byte, chỉ mã hoá & giải mã BaseLen byte đầu tiên của mảng.
        Friend Function ZendariaXEncrypt(ByVal b() As Byte, ByVal ASCII_pass As String, Optional ByVal BaseLen As Integer = 32) As Byte()
            Return _ZendariaXEncrypt(b, ASCII_pass, BaseLen)
        End Function
        Private Function _ZendariaXEncrypt(ByVal b() As Byte, ByVal ASCII_pass As String, Optional ByVal BaseLen As Integer = 32) As Byte()
            If b Is Nothing Then Return Nothing
            If b.Length = 0 Then
                Return b
            ElseIf b.Length <= BaseLen Then
                Dim intPtr As IntPtr = Str2IntPtr(ToHexString(b), False)
                Dim intPtr_Pass As IntPtr = Str2IntPtr(ToHexString(ASCII_pass), False)
                Try
                    Return BytesFromHexString(Marshal.PtrToStringAnsi(EncryptBytes(intPtr, intPtr_Pass)))
                Finally
                    Marshal.FreeHGlobal(intPtr)
                    Marshal.FreeHGlobal(intPtr_Pass)
                End Try
            Else
                Dim b32(BaseLen - 1) As Byte
                Dim i As Integer
                For i = 0 To BaseLen - 1
                    b32(i) = b(i)
                Next
                b32 = ZendariaXEncrypt(b32, ASCII_pass, BaseLen)
                For i = 0 To BaseLen - 1
                    b(i) = b32(i)
                Next
                Return b
            End If
        End Function
        Friend Function ZendariaXDecrypt(ByVal b() As Byte, ByVal ASCII_pass As String, Optional ByVal BaseLen As Integer = 32) As Byte()
            Return _ZendariaXDecrypt(b, ASCII_pass, BaseLen)
        End Function
        Private Function _ZendariaXDecrypt(ByVal b() As Byte, ByVal ASCII_pass As String, Optional ByVal BaseLen As Integer = 32) As Byte()
            If b Is Nothing Then Return Nothing
            If b.Length = 0 Then
                Return b
            ElseIf b.Length <= BaseLen Then
                Dim intPtr As IntPtr = Str2IntPtr(ToHexString(b), False)
                Dim intPtr_Pass As IntPtr = Str2IntPtr(ToHexString(ASCII_pass), False)
                Try
                    Return BytesFromHexString(Marshal.PtrToStringAnsi(DecryptBytes(intPtr, intPtr_Pass)))
                Finally
                    Marshal.FreeHGlobal(intPtr)
                    Marshal.FreeHGlobal(intPtr_Pass)
                End Try
            Else
                Dim b32(BaseLen - 1) As Byte
                Dim i As Integer
                For i = 0 To BaseLen - 1
                    b32(i) = b(i)
                Next
                b32 = ZendariaXDecrypt(b32, ASCII_pass, BaseLen)
                For i = 0 To BaseLen - 1
                    b(i) = b32(i)
                Next
                Return b
            End If
        End Function

        'Convert chuỗi ký tự ASCII thành mảng ASCII
        Private Function ASCIIStr_To_Bytes(ByVal ASCII_str As String) As Byte()
            If ASCII_str = "" Then Return Nothing
            Dim b(ASCII_str.Length - 1) As Byte
            Dim i As Integer
            For i = 0 To ASCII_str.Length - 1
                b(i) = CByte(Asc(ASCII_str(i)))
            Next
            Return b
        End Function
        'Convert mảng ASCII thành chuỗi ký tự ASCII
        Private Function Bytes_To_ASCIIStr(ByVal b() As Byte) As String
            If b Is Nothing Then Return ""
            If b.Length = 0 Then Return ""
            Dim ASCII_str As String = ""
            Dim i As Integer
            For i = 0 To b.Length - 1
                ASCII_str += Chr(b(i)) 'Convert byte thành 1 ký tự ASCII
            Next
            Return ASCII_str
        End Function

#Region " Hex-String handlers. "
        'Convert chuỗi ký tự ASCII (hoặc mảng ASCII) thành chuỗi giá trị thập lục phân
        Private Function ToHexString(ByVal str As String) As String
            Dim HexStr As String = ""
            Dim i As Integer, str_i As String
            For i = 0 To str.Length - 1
                str_i = Hex(Asc(str(i))) 'Hex của 1 số là 1 chuỗi số hex, mã nguồn VB.Hex(byte)
                If str_i.Length = 1 Then str_i = "0" & str_i
                HexStr &= str_i
            Next
            Return HexStr
        End Function
        Private Function ToHexString(ByVal b() As Byte) As String
            Dim HexStr As String = ""
            Dim i As Integer
            For i = 0 To b.Length - 1
                If b(i) > 15 Then
                    HexStr &= Hex(b(i)) 'Hex của 1 số là 1 chuỗi số hex, mã nguồn VB.Hex(byte)
                Else
                    HexStr &= "0" & Hex(b(i)) 'các số nhỏ hơn 16 chỉ có 1 ký tự hex, thêm "0" để mỗi byte luôn đủ 2 ký tự
                End If
            Next
            Return HexStr
        End Function

        'Convert chuỗi giá trị thập lục phân thành chuỗi ký tự ASCII
        Friend Function FromHexString(ByVal HexStr As String) As String
            Dim str As String = ""
            Dim value As Integer
            Dim hex_i As String
            For i As Integer = 0 To (HexStr.Length \ 2) - 1
                hex_i = HexStr.Substring(2 * i, 2) 'Ví dụ Hex = 31 32 33, hex_i sẽ là số hex, mã nguồn VB.Hex(byte).
                value = CInt("&H" & hex_i) 'Cast hex_i thành số, &H là giá trị hex định dạng của VB.
                str &= Chr(value) 'Convert số thành ký tự ASCII.
            Next
            Return str
        End Function
        'Convert chuỗi giá trị thập lục phân thành mảng nhị phân
        Private Function BytesFromHexString(ByVal HexStr As String) As Byte()
            Dim b As Byte()
            ReDim b((HexStr.Length \ 2) - 1)
            Dim str As String
            For i As Integer = 0 To (HexStr.Length \ 2) - 1
                str = HexStr.Substring(2 * i, 2) 'Ví dụ Hex = 31 32 33, str sẽ là số hex, mã nguồn VB.Hex(byte).
                b(i) = CByte(System.Convert.ToInt32(str, 16))
            Next
            Return b
        End Function

#End Region

        Friend Function IntPtr2Str(ByVal ptr As IntPtr, ByVal IsUni As Boolean) As String
            If IsUni Then
                Return Marshal.PtrToStringUni(ptr)
            Else
                Return Marshal.PtrToStringAnsi(ptr)
            End If
        End Function
        Friend Function Str2IntPtr(ByVal str As String, ByVal IsUni As Boolean) As IntPtr
            If IsUni Then
                Return Marshal.StringToHGlobalUni(str)
            Else
                Return Marshal.StringToHGlobalAnsi(str)
            End If
        End Function
    End Module
End Namespace
