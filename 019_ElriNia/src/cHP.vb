' Models items (cHP) and the text lines that break down a quantity (cDienGiaiKL). cDienGiaiKL
' splits a "note: expression = value" text into a note and an expression. It gets the numeric
' value by passing the expression to TinhBieuThuc, then rebuilds the same text for display and
' draws it. cHP keeps its own data as string entries in a StringHash, reads numbers back through
' ToDbl, and holds an array of child cHP whose weighted prices it totals. Both classes round-trip
' through strings: the cHP text constructor reads what ToStrX writes, and the cDienGiaiKL text
' constructor reads what DienGiaiStr produces.
Imports System.Drawing
Imports Zendaria.Enums.mEnums
Namespace Global.ElriNia
''' <summary>
''' Diễn giải khối lượng cho thành phần hao phí
''' </summary>
''' <remarks></remarks>
Friend Class cDienGiaiKL
    ''' <summary>
    ''' Draw picks one of these brushes: red for a note with no expression, BrushesBlueDRC when
    ''' IsDRC is set, and blue otherwise. BrushesBlueDRC starts as dark green, but Draw replaces it
    ''' before drawing.
    ''' </summary>
    Friend BrushesBlue As New SolidBrush(Color.Blue)
    Friend BrushesBlueDRC As New SolidBrush(Color.FromArgb(0, 100, 0))
    Friend BrushesRed As New SolidBrush(Color.Red)
    Private _GhiChu As String
    Private _BieuThuc As String
    ''' <summary>
    ''' Stays 0 whenever the last evaluation failed, so DienGiaiStr then prints 0 as the value of a
    ''' non-empty expression.
    ''' </summary>
    Private _GiaTri As Double
    ''' <summary>
    ''' True only after TinhGiaTriBieuThuc got a Double back for the current expression. Each
    ''' evaluation resets it to False first.
    ''' </summary>
    Private _CoDGKL As Boolean = False
    Friend CellFont As New System.Drawing.Font("Times New Roman", 11.25, _
      System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)

    Public Property GhiChu() As String
        Get
            Return _GhiChu
        End Get
        Set(ByVal Value As String)
            _GhiChu = Value
        End Set
    End Property

    Public Property BieuThuc() As String
        Get
            Return _BieuThuc
        End Get
        Set(ByVal Value As String)
            _BieuThuc = Value
        End Set
    End Property

    Public ReadOnly Property GiaTri() As Double
        Get
            Return _GiaTri
        End Get
    End Property

    Public ReadOnly Property CoDGKL() As Boolean
        Get
            Return _CoDGKL
        End Get
    End Property


    ''' <summary>
    ''' Leaves _CoDGKL alone; TinhGiaTriBieuThuc resets it on every call.
    ''' </summary>
    Private Sub Clear()
        _GhiChu = ""
        _BieuThuc = ""
        _GiaTri = 0
    End Sub
    ''' <summary>
    ''' Keeps the note as given even when the expression does not evaluate, unlike the text
    ''' constructor. It also does not replace '.' or ',' with DerChar before evaluating.
    ''' </summary>
    Public Sub New(ByVal iGhiChu As String, ByVal iBieuThuc As String)
        _GhiChu = iGhiChu
        _BieuThuc = iBieuThuc
        TinhGiaTriBieuThuc()
    End Sub

#Region "Xuất nhập"
    ''' <summary>
    ''' Parses text in the shape DienGiaiStr produces. Everything before the last ':' is the note,
    ''' and in the rest everything before the last '=' is the expression. This drops the value that
    ''' DienGiaiStr appends after ' = ', and the value is recomputed instead. Example: 'Móng: 2*3 =
    ''' 6' gives note 'Móng' and expression ' 2*3 ', whose value then comes from re-evaluation. An
    ''' empty string leaves the object cleared.
    ''' </summary>
    Public Sub New(Optional ByVal StrDienGiaiKL As String = "")
        Clear()
        If StrDienGiaiKL <> "" Then
            Dim A As String() = Split(StrDienGiaiKL, ":")
            Dim I As Integer

            ' With no ':' at all, the whole text becomes either an expression or a plain note,
            ' depending on whether it evaluates.
            If A.Length = 1 Then
                ' With no '=', the whole text is the expression. With several, all segments but
                ' the last are rejoined, e.g. 'a=b=5' gives 'a=b'.
                A = Split(A(A.Length - 1), "=")
                If A.Length = 1 Then
                    _BieuThuc = A(0)
                Else
                    _BieuThuc = A(0)
                    If A.Length > 2 Then
                        For I = 1 To A.Length - 2
                            _BieuThuc &= "=" & A(I)
                        Next
                    End If
                End If
                ' Text that does not evaluate to a Double is kept whole as the note and the
                ' expression is cleared. DienGiaiStr then prints it followed by ':', and Draw
                ' shows it in red.
                If TinhGiaTriBieuThuc() Then
                    _GhiChu = ""
                Else
                    _GhiChu = StrDienGiaiKL
                    _BieuThuc = ""
                End If
            ElseIf A.Length > 1 Then
                ' Rejoins every segment but the last so that a note containing ':' survives, e.g.
                ' 'A:B:2*3' gives note 'A:B' and expression '2*3'.
                _GhiChu = A(0)
                If A.Length > 2 Then
                    For I = 1 To A.Length - 2
                        _GhiChu &= ":" & A(I)
                    Next
                End If
                ' A trailing ':' (a note only) leaves the expression empty from Clear, so the
                ' final evaluation returns False and the note is kept.
                If A(A.Length - 1) <> "" Then
                    A = Split(A(A.Length - 1), "=")
                    If A.Length() = 1 Then
                        _BieuThuc = A(0)
                    Else
                        _BieuThuc = A(0)
                        If A.Length > 2 Then
                            For I = 1 To A.Length - 2
                                _BieuThuc &= "=" & A(I)
                            Next
                        End If
                    End If
                End If
            End If
            ' Both decimal separators are turned into DerChar in the stored expression.
            ' TinhGiaTriBieuThuc turns ',' into '.' only in the copy it passes on.
            If _BieuThuc <> "" Then
                _BieuThuc = _BieuThuc.Replace(".", DerChar)
                _BieuThuc = _BieuThuc.Replace(",", DerChar)
            End If
            ' Re-evaluates after the separator replacement. The result is not checked here, so a
            ' failure leaves value 0 and CoDGKL False while the note and expression are kept.
            TinhGiaTriBieuThuc()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Recomputes GiaTri and CoDGKL from the stored expression and trims that expression in place.
    ''' Returns True only when TinhBieuThuc yields a Double. An empty expression, Nothing, any other
    ''' result type, or an exception (reported through mEEr.Report) gives False with GiaTri 0.
    ''' ChoPhepDonViTrongBieuhuc is passed straight to TinhBieuThuc.
    ''' </summary>
    Friend Function TinhGiaTriBieuThuc(Optional ByVal ChoPhepDonViTrongBieuhuc As Boolean = True) As Boolean
        Try
            _CoDGKL = False
            _GiaTri = 0
            _BieuThuc = _BieuThuc.Trim
            If _BieuThuc = "" Then Return False
            Dim O As Object = TinhBieuThuc(_BieuThuc.Replace(",", "."), ChoPhepDonViTrongBieuhuc)
            If O Is Nothing Then Return False
            ' The check uses the type's name, so a boxed Double passes, but a numeric result of
            ' another type, such as Integer or Decimal, does not.
            If O.GetType.ToString.EndsWith("Double") Then
                _GiaTri = CType(O, Double)
                _CoDGKL = True
                Return True
            End If
            Return False
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cDienGiaKL.TinhGiaTriBieuThuc", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Draws DienGiaiStr in the top-left of rec with CellFont and always returns True. An empty
    ''' text draws nothing. gr is ByRef but never reassigned.
    ''' </summary>
    Public Function Draw(ByRef gr As System.Drawing.Graphics, ByVal rec As Rectangle, Optional ByVal IsDRC As Boolean = False) As Boolean
        Dim S As String = DienGiaiStr
        ' The DRC brush is disposed and recreated as blue (0,0,200) on every call, so Draw never
        ' paints with its initial green.
        If BrushesBlueDRC IsNot Nothing Then BrushesBlueDRC.Dispose()
        BrushesBlueDRC = New System.Drawing.SolidBrush(Color.FromArgb(0, 0, 200))
        If S = "" Then
            Return True
        End If

        ' Text ending in ':' comes from a note whose expression is empty, because any non-empty
        ' expression adds ' = value' after it.
        If S.EndsWith(":") Then
            gr.DrawString(S, CellFont, BrushesRed, rec, AppMain.StrFormatTopLeft)
        ElseIf IsDRC Then
            gr.DrawString(S, CellFont, BrushesBlueDRC, rec, AppMain.StrFormatTopLeft)
        Else
            gr.DrawString(S, CellFont, BrushesBlue, rec, AppMain.StrFormatTopLeft)
        End If
        Return True
    End Function


    ''' <summary>
    ''' Builds 'note: expression = value'. It drops 'note: ' when there is no note and ' = value'
    ''' when there is no expression. The value is GiaTri formatted by Converts.FormatDouble with 4
    ''' as its second argument. Example: note 'Móng', expression '2*3' and GiaTri 6 give 'Móng: 2*3
    ''' = ' plus the formatted 6. A note alone gives 'Móng:', which the text constructor parses back
    ''' to the same note.
    ''' </summary>
    Public ReadOnly Property DienGiaiStr() As String
        Get
            Dim BT As String = _BieuThuc
            If _GhiChu = "" Then
                If BT = "" Then
                    Return ""
                Else
                    Return BT & " = " & Converts.FormatDouble(_GiaTri, 4, True, False)
                End If
            Else
                If BT = "" Then
                    Return _GhiChu & ":"
                Else
                    Return _GhiChu & ": " & BT & " = " & Converts.FormatDouble(_GiaTri, 4, True, False)
                End If
            End If
        End Get
    End Property
End Class

''' <summary>
''' HP: Hao Phí hoặc không hao phí
''' </summary>
''' <remarks></remarks>
Public Class cHP
    ''' <summary>
    ''' Single store behind every typed property below, each of which reads and writes one named
    ''' key. The Properties setter replaces the whole store, and ToStrX writes it as the first
    ''' segment.
    ''' </summary>
    Private _Properties As New StringHash("")
    Public Property Properties() As StringHash
        Get
            Return _Properties
        End Get
        Set(ByVal Value As StringHash)
            _Properties = Value
        End Set
    End Property

    Public Property State() As String
        Get
            Return _Properties.Item("State")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("State") = Value
        End Set
    End Property

    Public Property MSVT() As String
        Get
            Return _Properties.Item("MSVT")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("MSVT") = Value
        End Set
    End Property

    Public Property MSDM() As String
        Get
            Return _Properties.Item("MSDM")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("MSDM") = Value
        End Set
    End Property

    Public Property TenVT() As String
        Get
            Return _Properties.Item("TenVT")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("TenVT") = Value
        End Set
    End Property

    Public Property DVTinh() As String
        Get
            Return _Properties.Item("DVTinh")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("DVTinh") = Value
        End Set
    End Property

    ''' <summary>
    ''' Numeric values live in the StringHash and are parsed with ToDbl on every read.
    ''' </summary>
    Public Property KL() As Double
        Get
            Return ToDbl(_Properties.Item("KL"))
        End Get
        Set(ByVal Value As Double)
            _Properties.Item("KL") = Value
        End Set
    End Property

    Public Property GiaGoc() As Double
        Get
            Return ToDbl(_Properties.Item("GiaGoc"))
        End Get
        Set(ByVal Value As Double)
            _Properties.Item("GiaGoc") = Value
        End Set
    End Property

    Public Property GiaTB() As Double
        Get
            Return ToDbl(_Properties.Item("GiaTB"))
        End Get
        Set(ByVal Value As Double)
            _Properties.Item("GiaTB") = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes 1 as the fallback, the same way HienThiChiTietThanhPhan passes DefaultValue. An item
    ''' that never had HSGiaTB set is therefore scaled by 1 in CLGiaTBxHS and in its parent's
    ''' GiaTBxHSTH.
    ''' </summary>
    Public Property HSGiaTB() As Double
        Get
            Return ToDbl(_Properties.Item("HSGiaTB", 1))
        End Get
        Set(ByVal Value As Double)
            _Properties.Item("HSGiaTB") = Value
        End Set
    End Property

    Public Property GiaHT() As Double
        Get
            Return ToDbl(_Properties.Item("GiaHT"))
        End Get
        Set(ByVal Value As Double)
            _Properties.Item("GiaHT") = Value
        End Set
    End Property

    ''' <summary>
    ''' Default indexer over the three prices. The getter treats any other GiaEnum value as GiaGoc,
    ''' and the setter ignores such values and stores nothing.
    ''' </summary>
    Default Public Property Gia(ByVal GE As GiaEnum) As Double
        Get
            Select Case GE
                Case GiaEnum.GiaGoc
                    Return GiaGoc
                Case GiaEnum.GiaTB
                    Return GiaTB
                Case GiaEnum.GiaHT
                    Return GiaHT
                Case Else
                    Return GiaGoc
            End Select
        End Get
        Set(ByVal Value As Double)
            Select Case GE
                Case GiaEnum.GiaGoc
                    GiaGoc = Value
                Case GiaEnum.GiaTB
                    GiaTB = Value
                Case GiaEnum.GiaHT
                    GiaHT = Value
            End Select
        End Set
    End Property

#Region "Trang tính mở rộng"
    Public Property LoaiHP() As String
        Get
            Return _Properties.Item("LoaiHP")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("LoaiHP") = Value
        End Set
    End Property

    Public Property LVL() As String
        Get
            Return _Properties.Item("LVL")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("LVL") = Value
        End Set
    End Property

    Public Property LastTime() As String
        Get
            Return _Properties.Item("LastTime")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("LastTime") = Value
        End Set
    End Property

    Public Property MoreInfo() As String
        Get
            Return _Properties.Item("MoreInfo")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("MoreInfo") = Value
        End Set
    End Property
    ' sự thay đổi về quản lý giá gốc và giá tb là nhằm mục đích quản lý giá trong loại vật tư (có hoặc ko có hao phí ở dưới), cụ thể là Giá ròng và Giá TB
    'hiện tại chưa làm cách nào quản lý cả giá ròng và tổng hợp, cụ thể là GiáRòng*HS + ChiPhíKhác (vd: phí nhân công lắp đặt, phí thuê nhân công...)

    Public ReadOnly Property GiaGocTH() As Double
        Get
            ' Sums KL times GiaGoc over the direct children, skipping Nothing entries; no children
            ' gives 0. Example: children (KL 2, GiaGoc 10) and (KL 3, GiaGoc 5) give 20 + 15 = 35.
            ' The children's own HP arrays are not visited.
            Try
                If _HP Is Nothing Then Return 0
                Dim J As Double = 0, I As Integer
                For I = 0 To _HP.Length - 1
                    If _HP(I) Is Nothing = False Then
                        J += _HP(I).KL * _HP(I).GiaGoc
                    End If
                Next
                Return J
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cHP.GiaGocTH", "")
                Return 0
            End Try
        End Get
    End Property

    Public ReadOnly Property GiaTBTH() As Double
        Get
            ' Same sum with GiaTB, but without the Nothing check. A Nothing child raises an
            ' exception that is reported and turns the whole total into 0.
            Try
                If _HP Is Nothing Then Return 0
                Dim J As Double = 0, I As Integer
                For I = 0 To _HP.Length - 1
                    J += _HP(I).KL * _HP(I).GiaTB
                Next
                Return J
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cHP.GiaTBTH", "")
                Return 0
            End Try
        End Get
    End Property
    Public ReadOnly Property GiaTBxHSTH() As Double
        Get
            ' Like GiaTBTH, but each child's term is also multiplied by its HSGiaTB, read from its
            ' Properties with fallback 1. Example: KL 2, GiaTB 10 and HSGiaTB 1.5 contribute 30.
            Try
                If _HP Is Nothing Then Return 0
                Dim J As Double = 0, I As Integer
                For I = 0 To _HP.Length - 1
                    J += _HP(I).KL * _HP(I).GiaTB * ToDbl(_HP(I).Properties.Item("HSGiaTB", 1))
                Next
                Return J
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cHP.GiaTBTH", "")
                Return 0
            End Try
        End Get
    End Property


    Public ReadOnly Property GiaHTTH() As Double
        Get
            ' Same sum with GiaHT, and Nothing children are handled as in GiaTBTH.
            Try
                If _HP Is Nothing Then Return 0
                Dim J As Double = 0, I As Integer
                For I = 0 To _HP.Length - 1
                    J += _HP(I).KL * _HP(I).GiaHT
                Next
                Return J
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cHP.GiaHTTH", "")
                Return 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Dispatches to the child totals, with values other than the three falling back to GiaGocTH.
    ''' There is no HSGiaTB-scaled choice here, so GiaTBxHSTH is read only directly.
    ''' </summary>
    Public ReadOnly Property GiaTH(ByVal GE As GiaEnum) As Double
        Get
            Select Case GE
                Case GiaEnum.GiaGoc
                    Return GiaGocTH
                Case GiaEnum.GiaTB
                    Return GiaTBTH
                Case GiaEnum.GiaHT
                    Return GiaHTTH
                Case Else
                    Return GiaGocTH
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Uses the item's own price: KL times the chosen price, falling back to GiaGoc.
    ''' </summary>
    Public ReadOnly Property DonGia(ByVal GE As GiaEnum) As Double
        Get
            Select Case GE
                Case GiaEnum.GiaGoc
                    Return KL * GiaGoc
                Case GiaEnum.GiaTB
                    Return KL * GiaTB
                Case GiaEnum.GiaHT
                    Return KL * GiaHT
                Case Else
                    Return KL * GiaGoc
            End Select
        End Get
    End Property

    ''' <summary>
    ''' KL times the children's total for the chosen price, e.g. KL 4 with GiaGocTH 35 gives 140.
    ''' The item's own price fields are not used.
    ''' </summary>
    Public ReadOnly Property DonGiaTH(ByVal GE As GiaEnum) As Double
        Get
            Select Case GE
                Case GiaEnum.GiaGoc
                    Return KL * GiaGocTH
                Case GiaEnum.GiaTB
                    Return KL * GiaTBTH
                Case GiaEnum.GiaHT
                    Return KL * GiaHTTH
                Case Else
                    Return KL * GiaGocTH
            End Select
        End Get
    End Property
    Public ReadOnly Property TTGiaGoc() As Double
        Get
            Return KL * GiaGoc
        End Get
    End Property

    Public ReadOnly Property TTGiaTB() As Double
        Get
            Return KL * GiaTB
        End Get
    End Property

    ''' <summary>
    ''' Each difference below subtracts a base price, and every TT variant multiplies that
    ''' difference by KL.
    ''' </summary>
    Public ReadOnly Property CLGiaTB() As Double
        Get
            Return GiaTB - GiaGoc
        End Get
    End Property

    Public ReadOnly Property TTCLGiaTB() As Double
        Get
            Return KL * (GiaTB - GiaGoc)
        End Get
    End Property
    ''' <summary>
    ''' Scales GiaTB by HSGiaTB before subtracting GiaGoc: GiaTB 100, HSGiaTB 1.1 and GiaGoc 90 give
    ''' 110 - 90 = 20.
    ''' </summary>
    Public ReadOnly Property CLGiaTBxHS() As Double
        Get
            Return GiaTB * HSGiaTB - GiaGoc
        End Get
    End Property

    Public ReadOnly Property TTCLGiaTBxHS() As Double
        Get
            Return KL * (GiaTB * HSGiaTB - GiaGoc)
        End Get
    End Property

    ''' <summary>
    ''' Subtracts GiaTB rather than GiaGoc, unlike CLGiaHT: GiaHT 120 and GiaTB 100 give 20.
    ''' </summary>
    Public ReadOnly Property CuocVC() As Double
        Get
            Return GiaHT - GiaTB
        End Get
    End Property

    Public ReadOnly Property TTCuocVC() As Double
        Get
            Return KL * (GiaHT - GiaTB)
        End Get
    End Property

    Public ReadOnly Property TTGiaHT() As Double
        Get
            Return KL * GiaHT
        End Get
    End Property

    Public ReadOnly Property CLGiaHT() As Double
        Get
            Return GiaHT - GiaGoc
        End Get
    End Property

    Public ReadOnly Property TTCLGiaHT() As Double
        Get
            Return KL * (GiaHT - GiaGoc)
        End Get
    End Property

    Public Property AddressGiaGoc() As String
        Get
            Return _Properties.Item("AddressGiaGoc")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("AddressGiaGoc") = Value
        End Set
    End Property

    Public Property AddressGiaTB() As String
        Get
            Return _Properties.Item("AddressGiaTB")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("AddressGiaTB") = Value
        End Set
    End Property

    Public Property AddressBuGia() As String
        Get
            Return _Properties.Item("AddressBuGia")
        End Get
        Set(ByVal Value As String)
            _Properties.Item("AddressBuGia") = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns AddressGiaHT for every value other than GiaGoc and GiaTB, while the
    ''' setter writes nothing for values outside the three. AddressBuGia is a separate key that this
    ''' property never touches.
    ''' </summary>
    Public Property AddressGia(ByVal GE As GiaEnum) As String
        Get
            Select Case GE
                Case GiaEnum.GiaGoc
                    Return _Properties.Item("AddressGiaGoc")
                Case GiaEnum.GiaTB
                    Return _Properties.Item("AddressGiaTB")
                Case Else
                    Return _Properties.Item("AddressGiaHT")
            End Select
        End Get
        Set(ByVal Value As String)
            Select Case GE
                Case GiaEnum.GiaGoc
                    _Properties.Item("AddressGiaGoc") = Value
                Case GiaEnum.GiaTB
                    _Properties.Item("AddressGiaTB") = Value
                Case GiaEnum.GiaHT
                    _Properties.Item("AddressGiaHT") = Value
            End Select
        End Set
    End Property
#End Region

    Private _HPName As String

    Public Property HPName() As String
        Get
            Return _HPName
        End Get
        Set(ByVal Value As String)
            _HPName = Value
        End Set
    End Property

    Private _HPPath As String
    Public Property HPPath() As String
        Get
            Return _HPPath
        End Get
        Set(ByVal Value As String)
            _HPPath = Value
        End Set
    End Property

    ''' <summary>
    ''' No constructor here sets it, including for children built from text or copied, so it stays
    ''' Nothing until assigned.
    ''' </summary>
    Private _Parent As cHP = Nothing
    Public Property Parent() As cHP
        Get
            Return _Parent
        End Get
        Set(ByVal Value As cHP)
            _Parent = Value
        End Set
    End Property
    ''' <summary>
    ''' Nothing means no children, and every child total above then returns 0.
    ''' </summary>
    Private _HP() As cHP

    Public Property HP() As cHP()
        Get
            Return _HP
        End Get
        Set(ByVal Value As cHP())
            _HP = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads a string, using CStr(DefaultValue) as the fallback, and converts it to
    ''' Boolean on return. The setter stores the Boolean itself.
    ''' </summary>
    Public Property HienThiChiTietThanhPhan(Optional ByVal DefaultValue As Boolean = True) As Boolean
        Get
            Return _Properties.Item("HienThiChiTietThanhPhan", CStr(DefaultValue))
        End Get
        Set(ByVal Value As Boolean)
            _Properties.Item("HienThiChiTietThanhPhan") = Value
        End Set
    End Property

    ''' <summary>
    ''' Resets to an empty store with no children, name, path or parent before the text and copy
    ''' constructors fill anything in.
    ''' </summary>
    Private Sub Clear()
        _Properties = New StringHash("")
        _HP = Nothing
        _HPName = ""
        _HPPath = ""
        _Parent = Nothing
    End Sub

#Region "Xuất nhập"

    ''' <summary>
    ''' Reads the layout ToStrX writes, using only the text before the first '§¶' and splitting it
    ''' on '§¬'. The first segment becomes the StringHash, and each further segment becomes a child
    ''' built by this same constructor. Because such a segment holds no '§¬', that child gets no
    ''' children of its own. Example: 'P§¬C1§¬C2' gives two children, text with no '§¬' leaves HP
    ''' Nothing, and empty text leaves the object cleared.
    ''' </summary>
    Public Sub New(Optional ByVal HPStr As String = "")
        Clear()

        If HPStr <> "" Then
            Dim A As String() = Split(Split(HPStr, "§¶")(0), "§¬")
            _Properties = New StringHash(A(0))
            If A.Length > 1 Then
                ReDim _HP(A.Length - 2)
                For I As Integer = 1 To A.Length - 1
                    _HP(I - 1) = New cHP(A(I))
                Next
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sets each value through its property, so it lands in the StringHash under the key its getter
    ''' reads. HSGiaTB, the addresses and HienThiChiTietThanhPhan stay unset, so their getters use
    ''' fallbacks.
    ''' </summary>
    Public Sub New(ByVal iState As String, ByVal iMSVT As String, ByVal iMSDM As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iKL As Double, ByVal iGiaGoc As Double, ByVal iGiaTB As Double, ByVal iGiaHT As Double, ByVal iLoaiHP As String, ByVal iLVL As String, ByVal iLastTime As String, ByVal iMoreInfo As String)
                                                               'Chua co đánh dấu rang buoc giua cac gia tri
        State = iState
        MSVT = iMSVT
        MSDM = iMSDM
        TenVT = iTenVT
        DVTinh = iDVTinh
        KL = iKL
        GiaGoc = iGiaGoc
        GiaTB = iGiaTB
        GiaHT = iGiaHT
        LoaiHP = iLoaiHP
        LVL = iLVL
        LastTime = iLastTime
        MoreInfo = iMoreInfo
    End Sub
    ''' <summary>
    ''' Copies only the thirteen listed properties, each through its getter and setter, so numbers
    ''' pass through ToDbl. Keys such as HSGiaTB, the addresses, HPName and HPPath are not copied.
    ''' HP receives the same array reference, so the copy and OldHP share their children. Nothing
    ''' yields an empty item.
    ''' </summary>
    Public Sub New(ByVal OldHP As cHP)
        Clear()
        If OldHP Is Nothing = False Then
            With OldHP
                State = .State
                MSVT = .MSVT
                MSDM = .MSDM
                TenVT = .TenVT
                DVTinh = .DVTinh
                KL = .KL
                GiaGoc = .GiaGoc
                GiaTB = .GiaTB
                GiaHT = .GiaHT
                LoaiHP = .LoaiHP
                LVL = .LVL
                LastTime = .LastTime
                MoreInfo = .MoreInfo
                HP = .HP()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Writes the StringHash text and then '§¬' plus each child's ToStrX, the layout the text
    ''' constructor reads back. With no children, only the StringHash text is returned.
    ''' </summary>
    Public Function ToStrX() As String
        Dim Str As String = _Properties.ToStrX
        If _HP Is Nothing Then Return Str
        Dim I As Integer

        For I = 0 To _HP.Length - 1
            Str &= "§¬" & _HP(I).ToStrX
        Next
        Return Str
    End Function

    ''' <summary>
    ''' Compares LoaiHP, MSVT, MSDM, TenVT and DVTinh, then each price only when its flag is set.
    ''' KL, the other properties and the children are not compared, and Nothing never matches.
    ''' </summary>
    Public Function IsSame(ByVal HP As cHP, Optional ByVal CoSoSo_GiaGoc As Boolean = True, Optional ByVal CoSoSo_GiaTB As Boolean = True, Optional ByVal CoSoSo_GiaHT As Boolean = True) As Boolean
        If HP Is Nothing Then Return False
        With HP
            If LoaiHP <> .LoaiHP Then Return False
            If MSVT <> .MSVT Then Return False
            If MSDM <> .MSDM Then Return False
            If TenVT <> .TenVT Then Return False
            If DVTinh <> .DVTinh Then Return False
            If CoSoSo_GiaGoc And GiaGoc <> .GiaGoc Then Return False
            If CoSoSo_GiaTB And GiaTB <> .GiaTB Then Return False
            If CoSoSo_GiaHT And GiaHT <> .GiaHT Then Return False
        End With
        Return True
    End Function


End Class
End Namespace
