Namespace Zendaria.Compression
Module EnCryptFunctions

    Private Sub DoiCho(ByRef a As Byte, ByRef b As Byte)
        Dim c As Byte = a
        a = b
        b = c
    End Sub

#Region "MÃ HÓA ĐỌC CHỈ DẪN BYTE CHO TRƯỚC"
    Friend Function ZendariaEncrypt(ByVal b() As Byte, Optional ByVal Password As String = "") As Byte()
        Try
            If Password = "" Then Return b
            If b Is Nothing Then Return Nothing
            If b.Length < 255 Then Return b 'Không có tác dụng
            'Step0: Lôi Password đi mã hóa tạo chỉ dẫn
            Dim b1() As Byte = b
            Dim PWByte() As Byte
            PWByte = System.Text.Encoding.UTF8.GetBytes(Password)
            Dim i As Integer
            'Step1: Mã hóa tạo ra b1
            For i = 0 To PWByte.Length - 1
                'Vị trí trong PWByte lại trở thành chỉ dẫn
                PWByte(i) = PWByte(i) Mod b1.Length 'Đưa chỉ dẫn về làm việc trên b1
                DoiCho(b1(i), b1(PWByte(i)))
            Next
            Return b1
        Catch ex As Exception
            EEr.EEr.Report(ex, "ZendariaEncrypt", "")
            Return Nothing
        End Try
    End Function

    Friend Function ZendariaDecrypt(ByVal b() As Byte, Optional ByVal Password As String = "") As Byte()
        Try
            If Password = "" Then Return b
            If b Is Nothing Then Return Nothing
            If b.Length < 255 Then Return b
            Dim b1() As Byte = b
            Dim PWByte() As Byte = System.Text.Encoding.UTF8.GetBytes(Password)
            Dim i As Integer
            For i = PWByte.Length - 1 To 0 Step -1
                PWByte(i) = PWByte(i) Mod b1.Length 'Đưa chỉ dẫn về làm việc trên b1
                DoiCho(b1(i), b1(PWByte(i)))
            Next
            Return b1
        Catch ex As Exception
            EEr.EEr.Report(ex, "ZendariaDecrypt", "")
            Return Nothing
        End Try
    End Function
#End Region

End Module
End Namespace
