Option Strict Off
Option Explicit On
Imports MiraLio
Imports FenveVia.Paende
Public Module mThongTinPB
    Public Property KyHieu As String 'Ma loai ban ve khi dang ky (kept in aPublic, which 014's files read too)
        Get
            Return aPublic.KyHieu
        End Get
        Set(ByVal Value As String)
            aPublic.KyHieu = Value
        End Set
    End Property
    Private _TenPhienBan As String 'Ten phien ban Ma so chia khoa phien ban tuong ung
    Public SoHM As Integer 'So hang muc toi da
    Public SoCVMax As Integer 'So cong viec toi da
    Public Const MaxChiSo As Integer = 10000000
    Public Property NgayBatDau As Date 'Ngay bat dau
        Get
            Return aPublic.NgayBatDau
        End Get
        Set(ByVal Value As Date)
            aPublic.NgayBatDau = Value
        End Set
    End Property
    Public Property NgayKetThuc As Date 'Ngay Het han
        Get
            Return aPublic.NgayKetThuc
        End Get
        Set(ByVal Value As Date)
            aPublic.NgayKetThuc = Value
        End Set
    End Property

    Public Property TenPhienBan() As String
        Get
            Return mThongTinPB._TenPhienBan
        End Get
        Set(ByVal Value As String)
            mThongTinPB._TenPhienBan = Value
        End Set
    End Property
    Public Function MatchThongTinPB() As Boolean
        'Kiem tra xem thong tin phien ban co dung hay khong
        If KyHieu = "" Then Return False
        If TenPhienBan = "" Then Return False

        Select Case KyHieu
            Case PAEnde.GS(Aa.VB)

                If TenPhienBan = PAEnde.GS(Aa.VB) Then
                    If SoHM = MaxChiSo Then
                        If SoCVMax = MaxChiSo Then
                            Return True
                        End If
                    End If
                End If
            Case PAEnde.GS(Aa.NB)
                If TenPhienBan = PAEnde.GS(Aa.NB) Then
                    If SoHM = 2000 Then
                        If SoCVMax = 1000000 Then
                            Return True
                        End If
                    End If
                End If
            Case PAEnde.GS(Aa.Pro)
                If TenPhienBan = PAEnde.GS(Aa.Pro) Then
                    If SoHM = 1 Then
                        If SoCVMax = 200 Then
                            Return True
                        End If
                    End If
                End If
            Case PAEnde.GS(Aa.Demo)
                If SoHM = 100 Then
                    If SoCVMax = 1000000 Then
                        Dim ts As TimeSpan = NgayKetThuc.Subtract(NgayBatDau)
                        If ts.TotalDays <= 31 * 6 Then
                            Return True
                        End If
                    End If
                End If

        End Select

        Return False

    End Function

#Region "Thong tin khach hang"
    Public Sub autoGetThongTinKhachHang()
        _autoGetThongTinKhachHang()
    End Sub
    Private Sub _autoGetThongTinKhachHang()
        If aPublic.HID = 0 Then Return
        Try

        Catch ex As Exception
            EEr.Report(ex, "", "")
        End Try
    End Sub
#End Region
    Public LANComputerCount As Integer = 0 'Khai bao fcLanComputers
#Region "thong tin bao ve"




    Public PassDGEs() As String  'De bao ve thu nghiem

#End Region

End Module
