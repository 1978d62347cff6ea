' Written for the build (the first commit has no GiaThongBaoThang / ThongTinDonGiaThang): the monthly price bulletin
' that the material price sheet applies (GridGiaVLQT, "giá TB"). A bulletin file is plain text, one material a line:
' code, then its quoted prices, separated by tabs or ";". GiaThongBaoThang(file, 1, codes) takes each wanted
' code's lowest price, (file, 2, codes) its highest.
Public Class GiaThongBaoThang
    Public Property MaVatLieu As String = ""
    Public Property GiaTB As String = ""
End Class

Friend Module ThongTinDonGiaThang
    Friend Function GiaThongBaoThang(ByVal file As String, ByVal Kieu As Integer, ByVal MSVTs As List(Of String)) As List(Of GiaThongBaoThang)
        Dim kq As New List(Of GiaThongBaoThang)
        If Not System.IO.File.Exists(file) Then Return kq
        Dim Can As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If MSVTs IsNot Nothing Then
            For Each m As String In MSVTs
                Can.Add(m.Trim)
            Next
        End If
        For Each line As String In System.IO.File.ReadAllLines(file, System.Text.Encoding.UTF8)
            Dim f() As String = line.Split(New Char() {ControlChars.Tab, ";"c})
            If f.Length < 2 Then Continue For
            Dim ma As String = f(0).Trim
            If ma = "" OrElse (Can.Count > 0 AndAlso Not Can.Contains(ma)) Then Continue For
            Dim gia As Double = Double.NaN
            For i As Integer = 1 To f.Length - 1
                Dim g As Double = BrameNix.Converts.ToDbl(f(i).Trim, Double.NaN)
                If Double.IsNaN(g) OrElse g <= 0 Then Continue For
                If Double.IsNaN(gia) OrElse (Kieu = 1 AndAlso g < gia) OrElse (Kieu <> 1 AndAlso g > gia) Then gia = g
            Next
            If Double.IsNaN(gia) Then Continue For
            kq.Add(New GiaThongBaoThang With {.MaVatLieu = ma, .GiaTB = gia.ToString(System.Globalization.CultureInfo.InvariantCulture)})
        Next
        Return kq
    End Function
End Module
