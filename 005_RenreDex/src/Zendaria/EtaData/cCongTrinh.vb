Imports MiraLio.EtaData
Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.ZendariaData

Namespace Zendaria.EtaData

    ''' <summary>
    ''' The works of a project: the settings of a settlement record (cQuyetToan: names, cost model, rounding,
    ''' workbooks, all kept in Infos) with items of work (HangMucs) in place of stages. Stored as Infos, then
    ''' sp_iCongTrinh, then the items' strings (cGiaiDoan.DataClass) joined by sp_oHangMuc.
    ''' </summary>
    <Serializable()> Friend Class cCongTrinh
        Inherits cQuyetToan

        Private _HangMucs As New List(Of cHangMuc)

        Protected Overrides ReadOnly Property CTInfos() As StringHash
            Get
                Return Infos
            End Get
        End Property

        Friend Property HangMucs() As List(Of cHangMuc)
            Get
                Return _HangMucs
            End Get
            Set(ByVal value As List(Of cHangMuc))
                _HangMucs = value
            End Set
        End Property

        ''' <summary>
        ''' The settlement's stages (DA.QuyetToans.GiaiDoans): the items (a new list of the same items on each read),
        ''' unless a list of stages was set.
        ''' </summary>
        Friend Overrides Property GiaiDoans() As List(Of cGiaiDoan)
            Get
                If MyBase.GiaiDoans IsNot Nothing Then Return MyBase.GiaiDoans
                Return _HangMucs.ConvertAll(Function(hm) CType(hm, cGiaiDoan))
            End Get
            Set(ByVal value As List(Of cGiaiDoan))
                MyBase.GiaiDoans = value
            End Set
        End Property

        Friend Property LoaiCongTrinh() As String
            Get
                Return Infos("LoaiCongTrinh")
            End Get
            Set(ByVal value As String)
                Infos("LoaiCongTrinh") = value
            End Set
        End Property

        ''' <summary>The grade of the works (as the project information names it).</summary>
        Friend Property CapCongTrinh() As String
            Get
                Return Infos("CapCongTrinh")
            End Get
            Set(ByVal value As String)
                Infos("CapCongTrinh") = value
            End Set
        End Property

        Friend Property TenLoaiCongTrinh() As String
            Get
                If Not Infos.ContainsKey("TenLoaiCongTrinh") Then Return Nothing
                Return Infos("TenLoaiCongTrinh")
            End Get
            Set(ByVal value As String)
                Infos("TenLoaiCongTrinh") = value
            End Set
        End Property

        ''' <summary>The circular (thông tư) whose cost rates the works use.</summary>
        Friend Property CurrentThongTu() As String
            Get
                Return Infos("CurrentThongTu")
            End Get
            Set(ByVal value As String)
                Infos("CurrentThongTu") = value
            End Set
        End Property

        Friend Shadows ReadOnly Property SoCongTac() As Integer
            Get
                Dim n As Integer = 0
                For Each hm As cHangMuc In _HangMucs
                    n += hm.SoCongTac
                Next
                Return n
            End Get
        End Property

        ''' <summary>
        ''' The works with their cost summary template (MauTHKP, whose lines the cost summary GridTHKP shows and the
        ''' estimate export reads): the default one of the Data folder (PathDataMauTHKP, "Mac dinh.kphm") where it is
        ''' there, else one of no file (Path "").
        ''' </summary>
        Friend Sub New()
            MyBase.New()
            MauTHKP = New cMauTHKP With {.Path = ""}
            Dim f As String = BrameNix.ZentaLio.PathDataMauTHKP() & "Mac dinh.kphm"
            If System.IO.File.Exists(f) Then MauTHKP.Open(f)
        End Sub

        Friend Sub New(ByVal Str As String)
            Me.New()
            FromStr(Str)
        End Sub

        Friend Function ToStr() As String
            Dim hms As New List(Of String)
            For Each hm As cHangMuc In _HangMucs
                hms.Add(hm.DataClass)
            Next
            Return Infos.ToStrX & sp_iCongTrinh & String.Join(sp_oHangMuc, hms.ToArray)
        End Function

        Friend Function FromStr(ByVal Str As String) As Boolean
            _HangMucs = New List(Of cHangMuc)
            If Str = "" Then Return False
            Dim s() As String = Split(Str, sp_iCongTrinh)
            Infos = New StringHash(s(0))
            If s.Length < 2 OrElse s(1) = "" Then Return True
            For Each hmStr As String In Split(s(1), sp_oHangMuc)
                If hmStr <> "" Then _HangMucs.Add(New cHangMuc(hmStr))
            Next
            Return True
        End Function
    End Class

End Namespace
