' Holds one norm's resources in four cHP arrays: main materials, extra materials (LVL "P"), labour
' and machines. From them it derives unit-price sums, display lists and two text formats. The
' constructor fills the arrays from the §¿/§¶ string that ToStrX writes, putting a ZV999
' (materials) or ZM999 (machines) entry in the last slot. FromMSDM fills them from a norm code's
' rows, applies average prices with SetGiaTBs, and then prices those entries at one percent of the
' others through TinhGiaVLKC, TinhGiaVLKP and TinhGiaMayKhac. Later price changes, such as
' TinhGiaVua, leave those percentage prices as they were until the Tinh... methods run again.
Option Explicit On

Imports Zendaria.Enums.mEnums

Namespace Zendaria.EtaData
Partial Friend Class cHPCV
    ''' <summary>
    ''' Main materials. The setter keeps the caller's array itself rather than a copy, and nothing
    ''' is recalculated on assignment, so a ZV999 price derived earlier stays as it was until
    ''' TinhGiaVLKC runs.
    ''' </summary>
    Friend Property VatLieuCs() As cHP()
        Get
            Return _VatLieuCs
        End Get
        Set(ByVal value As cHP())
            _VatLieuCs = value
        End Set
    End Property
    Private _VatLieuCs() As cHP
    ''' <summary>
    ''' Extra materials, the rows FromMSDM reads with LVL "P"; stored by reference like VatLieuCs.
    ''' </summary>
    Friend Property VatLieuPs() As cHP()
        Get
            Return _VatLieuPs
        End Get
        Set(ByVal value As cHP())
            _VatLieuPs = value
        End Set
    End Property
    Private _VatLieuPs() As cHP
    ''' <summary>
    ''' Labour items; they have no derived percentage entry.
    ''' </summary>
    Friend Property NhanCongs() As cHP()
        Get
            Return _NhanCongs
        End Get
        Set(ByVal value As cHP())
            _NhanCongs = value
        End Set
    End Property
    Private _NhanCongs() As cHP
    ''' <summary>
    ''' Machines, where an item coded ZM999 holds the price TinhGiaMayKhac derives from the others.
    ''' </summary>
    Friend Property Mays() As cHP()
        Get
            Return _Mays
        End Get
        Set(ByVal value As cHP())
            _Mays = value
        End Set
    End Property
    Private _Mays() As cHP

    ''' <summary>
    ''' It sums the main materials' unit prices for one price kind (not the default member: a default
    ''' property needs a required parameter, and the sheets call it without one). Nothing items are skipped and a missing list gives 0. An item that has
    ''' components and is flagged to show them adds DonGiaTH instead of DonGia. Without GE (here and in
    ''' TinhGiaVLKC/VLKP/MayKhac) the base prices, GiaGoc, which the quantities sheet's unit prices start from.
    ''' </summary>
    Public ReadOnly Property DGVL(Optional ByVal GE As GiaEnum = GiaEnum.GiaGoc) As Double
        Get
            Dim Re As Double = 0

            ' A Nothing array yields 0. The ZV999 entry is not excluded here, unlike in
            ' TinhGiaVLKC, so whatever DonGia it reports is part of the total.
            If _VatLieuCs IsNot Nothing Then
                For i As Integer = 0 To _VatLieuCs.Length - 1
                    If _VatLieuCs(i) IsNot Nothing Then
                        If _VatLieuCs(i).HP IsNot Nothing Then
                            If _VatLieuCs(i).HienThiChiTietThanhPhan Then
                                Re += _VatLieuCs(i).DonGiaTH(GE)
                            Else
                                Re += _VatLieuCs(i).DonGia(GE)
                            End If
                        Else
                            Re += _VatLieuCs(i).DonGia(GE)
                        End If
                    End If
                Next
            End If

            Return Re
        End Get
    End Property
    ''' <summary>
    ''' Same sum as DGVL, over the extra materials.
    ''' </summary>
    Public ReadOnly Property DGVLp(Optional ByVal GE As GiaEnum = GiaEnum.GiaGoc) As Double
        Get
            Dim Re As Double = 0

            If _VatLieuPs IsNot Nothing Then
                For i As Integer = 0 To _VatLieuPs.Length - 1
                    If _VatLieuPs(i) IsNot Nothing Then
                        If _VatLieuPs(i).HP IsNot Nothing Then
                            If _VatLieuPs(i).HienThiChiTietThanhPhan Then
                                Re += _VatLieuPs(i).DonGiaTH(GE)
                            Else
                                Re += _VatLieuPs(i).DonGia(GE)
                            End If
                        Else
                            Re += _VatLieuPs(i).DonGia(GE)
                        End If
                    End If
                Next
            End If

            Return Re
        End Get
    End Property
    ''' <summary>
    ''' Same sum over labour; an item with components and the show flag adds DonGiaTH, as for
    ''' materials.
    ''' </summary>
    Public ReadOnly Property DGNC(Optional ByVal GE As GiaEnum = GiaEnum.GiaGoc) As Double
        Get
            Dim Re As Double = 0

            If _NhanCongs IsNot Nothing Then
                For i As Integer = 0 To _NhanCongs.Length - 1
                    If _NhanCongs(i) IsNot Nothing Then
                        If _NhanCongs(i).HP IsNot Nothing Then
                            If _NhanCongs(i).HienThiChiTietThanhPhan Then
                                Re += _NhanCongs(i).DonGiaTH(GE)
                            Else
                                Re += _NhanCongs(i).DonGia(GE)
                            End If
                        Else
                            Re += _NhanCongs(i).DonGia(GE)
                        End If
                    End If
                Next
            End If

            Return Re
        End Get
    End Property
    ''' <summary>
    ''' Same sum over machines; unlike TinhGiaMayKhac it honours the component flag and includes the
    ''' ZM999 entry.
    ''' </summary>
    Public ReadOnly Property DGM(Optional ByVal GE As GiaEnum = GiaEnum.GiaGoc) As Double
        Get
            Dim Re As Double = 0

            If _Mays IsNot Nothing Then
                For i As Integer = 0 To _Mays.Length - 1
                    If _Mays(i) IsNot Nothing Then
                        If _Mays(i).HP IsNot Nothing Then
                            If _Mays(i).HienThiChiTietThanhPhan Then
                                Re += _Mays(i).DonGiaTH(GE)
                            Else
                                Re += _Mays(i).DonGia(GE)
                            End If
                        Else
                            Re += _Mays(i).DonGia(GE)
                        End If
                    End If
                Next
            End If

            Return Re
        End Get
    End Property

    ''' <summary>
    ''' True only when all four arrays are Nothing; an allocated array counts as content even at
    ''' length 0 or holding only Nothing entries. The loaders allocate an array only when a section
    ''' or row of that kind exists.
    ''' </summary>
    Public ReadOnly Property KhongCoVT() As Boolean
        Get
            If _VatLieuCs IsNot Nothing Then
                Return False
            ElseIf _VatLieuPs IsNot Nothing Then
                Return False
            ElseIf _NhanCongs IsNot Nothing Then
                Return False
            ElseIf _Mays IsNot Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the main materials as shown on screen: each flagged item that has components is
    ''' replaced by rows for its components, and every other non-Nothing item is kept in place.
    ''' </summary>
    Friend ReadOnly Property ShowedVatLieuCs() As cHP()
        Get
            ' Nothing and an empty array both give Nothing, so callers such as ShowedVatLieus only
            ' test for Nothing.
            If _VatLieuCs Is Nothing Then
                Return Nothing
            ElseIf _VatLieuCs.Length = 0 Then
                Return Nothing
            End If

            Dim rVatLieuCs() As cHP = Nothing
            Dim i As Integer = 0
            Dim vHeSo As Double = 1

            For x As Integer = 0 To _VatLieuCs.Length - 1
                If _VatLieuCs(x) IsNot Nothing Then
                    If _VatLieuCs(x).HienThiChiTietThanhPhan And _VatLieuCs(x).HP IsNot Nothing Then
                        If _VatLieuCs(x).HP.Length > 0 Then
                            ' The parent's KL scales each component: parent KL 2 and component KL
                            ' 0.3 give a row with KL 0.6. The scaling is applied to a new cHP
                            ' built from the component, not to the component held in HP.
                            vHeSo = _VatLieuCs(x).KL
                            For y As Integer = 0 To _VatLieuCs(x).HP.Length - 1
                                ReDim Preserve rVatLieuCs(i)
                                rVatLieuCs(i) = New cHP(_VatLieuCs(x).HP(y))
                                rVatLieuCs(i).KL = rVatLieuCs(i).KL * vHeSo
                                i += 1
                            Next
                        Else
                            ' A flagged item with an empty component array, like any unflagged
                            ' item, is passed through as the stored object itself, so a caller
                            ' that edits it edits the list.
                            ReDim Preserve rVatLieuCs(i)
                            rVatLieuCs(i) = _VatLieuCs(x)
                            i += 1
                        End If
                    Else
                        ReDim Preserve rVatLieuCs(i)
                        rVatLieuCs(i) = _VatLieuCs(x)
                        i += 1
                    End If
                End If
            Next

            ' Also Nothing when every entry was Nothing, since the result array is only allocated
            ' on the first append.
            Return rVatLieuCs
        End Get
    End Property
    ''' <summary>
    ''' Same expansion as ShowedVatLieuCs, over the extra materials.
    ''' </summary>
    Friend ReadOnly Property ShowedVatLieuPs() As cHP()
        Get
            If _VatLieuPs Is Nothing Then
                Return Nothing
            ElseIf _VatLieuPs.Length = 0 Then
                Return Nothing
            End If

            Dim rVatLieuPs() As cHP = Nothing
            Dim i As Integer = 0
            Dim vHeSo As Double = 1

            For x As Integer = 0 To _VatLieuPs.Length - 1
                If _VatLieuPs(x) IsNot Nothing Then
                    If _VatLieuPs(x).HienThiChiTietThanhPhan And _VatLieuPs(x).HP IsNot Nothing Then
                        If _VatLieuPs(x).HP.Length > 0 Then
                            vHeSo = _VatLieuPs(x).KL
                            For y As Integer = 0 To _VatLieuPs(x).HP.Length - 1
                                ReDim Preserve rVatLieuPs(i)
                                rVatLieuPs(i) = New cHP(_VatLieuPs(x).HP(y))
                                rVatLieuPs(i).KL = rVatLieuPs(i).KL * vHeSo
                                i += 1
                            Next
                        Else
                            ReDim Preserve rVatLieuPs(i)
                            rVatLieuPs(i) = _VatLieuPs(x)
                            i += 1
                        End If
                    Else
                        ReDim Preserve rVatLieuPs(i)
                        rVatLieuPs(i) = _VatLieuPs(x)
                        i += 1
                    End If
                End If
            Next

            Return rVatLieuPs
        End Get
    End Property
    ''' <summary>
    ''' Merges the shown main and extra materials into one list: an extra item that IsSame matches
    ''' adds its KL to the main entry, unmatched extras are appended, and ZV999 is moved to the end.
    ''' </summary>
    Friend ReadOnly Property ShowedVatLieus() As cHP()
        Get
            Dim tVLCs() As cHP = ShowedVatLieuCs
            Dim tVLPs() As cHP = ShowedVatLieuPs

            ' When either side is Nothing the other is returned as it is, without the ZV999 move
            ' below.
            If tVLCs Is Nothing Then
                Return tVLPs
            ElseIf tVLPs Is Nothing Then
                Return tVLCs
            End If

            ' VL starts as the array ShowedVatLieuCs just built, so replacing its slots or growing
            ' it leaves _VatLieuCs untouched. Neither list contains Nothing, which lets MSVT and
            ' IsSame be read directly.
            Dim VL() As cHP = tVLCs
            Dim i As Integer = VL.Length
            Dim vZV999At As Integer = -1
            ' One flag per extra item; tVLPs is non-empty here because ShowedVatLieuPs returns
            ' Nothing rather than an empty array.
            Dim bAdded(tVLPs.Length - 1) As Boolean

            For x As Integer = 0 To VL.Length - 1
                If VL(x).MSVT = "ZV999" Then
                    vZV999At = x
                End If

                For y As Integer = 0 To tVLPs.Length - 1
                    ' bAdded marks the extra items already merged into a main entry. The main
                    ' entry is cloned first (all its properties, HSGiaTB among them) so the summed KL
                    ' is not set on the stored object.
                    If VL(x).IsSame(tVLPs(y)) Then
                        VL(x) = VL(x).Clone()
                        VL(x).KL += tVLPs(y).KL
                        bAdded(y) = True
                    End If
                Next
            Next

            ' Extra items that matched no main entry are appended in their order; a ZV999 among
            ' them replaces any position recorded from the main list.
            i = VL.Length
            For y As Integer = 0 To tVLPs.Length - 1
                If Not bAdded(y) Then
                    ReDim Preserve VL(i)
                    VL(i) = tVLPs(y)
                    If VL(i).MSVT = "ZV999" Then
                        vZV999At = i
                    End If
                    i += 1
                End If
            Next

            ' Moves the recorded ZV999 to the end by shifting the items after it down one, so [A,
            ' ZV999, B, C] becomes [A, B, C, ZV999]. Nothing moves when it is already last or
            ' absent.
            If vZV999At >= 0 AndAlso vZV999At < VL.Length - 1 Then
                Dim uVLZV999 As cHP = VL(vZV999At)
                For x As Integer = vZV999At To VL.Length - 2
                    VL(x) = VL(x + 1)
                Next
                VL(VL.Length - 1) = uVLZV999
                uVLZV999 = Nothing
            End If

            tVLCs = Nothing
            tVLPs = Nothing

            Return VL
        End Get
    End Property
    ''' <summary>
    ''' Collects the items whose LoaiHP is "V" from the main and then the extra materials, returning
    ''' the stored objects, not copies. Nothing comes back when both arrays are Nothing, when no
    ''' item matches, or after a reported exception.
    ''' </summary>
    Friend ReadOnly Property Vuas() As cHP()
        Get
            Try
                If _VatLieuCs Is Nothing AndAlso _VatLieuPs Is Nothing Then Return Nothing

                Dim rVuas() As cHP = Nothing
                Dim j As Integer = 0

                If _VatLieuCs IsNot Nothing AndAlso _VatLieuCs.Length > 0 Then
                    For i As Integer = 0 To _VatLieuCs.Length - 1
                        If _VatLieuCs(i).LoaiHP = "V" Then
                            ReDim Preserve rVuas(j)
                            rVuas(j) = _VatLieuCs(i)
                            j += 1
                        End If
                    Next
                End If
                If _VatLieuPs IsNot Nothing AndAlso _VatLieuPs.Length > 0 Then
                    For i As Integer = 0 To _VatLieuPs.Length - 1
                        If _VatLieuPs(i).LoaiHP = "V" Then
                            ReDim Preserve rVuas(j)
                            rVuas(j) = _VatLieuPs(i)
                            j += 1
                        End If
                    Next
                End If

                Return rVuas
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cHPCV.CoVua")
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The constructor and FromMSDM call this first, so nothing from an earlier load survives, even
    ''' when loading fails.
    ''' </summary>
    Private Sub Clear()
        _VatLieuCs = Nothing
        _VatLieuPs = Nothing
        _NhanCongs = Nothing
        _Mays = Nothing
    End Sub
    ''' <summary>
    ''' Rebuilds the lists from text in the ToStrX format: sections split on "§¿", items on "§¶",
    ''' each item parsed by cHP's string constructor. An empty string leaves all four lists Nothing.
    ''' </summary>
    Sub New(Optional ByVal HPsStr As String = "")
        Clear()
        If Not HPsStr = "" Then
            Dim HPs() As String = Split(HPsStr, "§¿")

            ' Anything other than exactly four sections leaves every list Nothing; ToStrX always
            ' writes three §¿ separators, so its output passes this check.
            If HPs.Length = 4 Then
                Dim HP0() As String
                Dim HP1 As cHP
                Dim ZV999 As cHP = Nothing
                Dim i As Integer = 0

                If Not HPs(0) = "" Then
                    HP0 = Split(HPs(0), "§¶")
                    ' The array is sized for every item: non-ZV999 items fill it from index 0, and
                    ' a ZV999 is written to the last slot, so "A§¶ZV999§¶B" yields [A, B, ZV999].
                    ReDim _VatLieuCs(HP0.Length - 1)
                    For x As Integer = 0 To HP0.Length - 1
                        HP1 = New cHP(HP0(x))
                        If Not HP1.MSVT = "ZV999" Then
                            _VatLieuCs(i) = HP1
                            i += 1
                        Else
                            ZV999 = HP1
                        End If
                    Next
                    If ZV999 IsNot Nothing Then
                        _VatLieuCs(_VatLieuCs.Length - 1) = ZV999
                    End If
                End If

                ' ZV999 and i are reset so the extra-materials section gets its own derived entry
                ' and fill position.
                ZV999 = Nothing
                i = 0
                If Not HPs(1) = "" Then
                    HP0 = Split(HPs(1), "§¶")
                    ReDim _VatLieuPs(HP0.Length - 1)
                    For x As Integer = 0 To HP0.Length - 1
                        HP1 = New cHP(HP0(x))
                        If Not HP1.MSVT = "ZV999" Then
                            _VatLieuPs(i) = HP1
                            i += 1
                        Else
                            ZV999 = HP1
                        End If
                    Next
                    If ZV999 IsNot Nothing Then
                        _VatLieuPs(_VatLieuPs.Length - 1) = ZV999
                    End If
                End If
                ' Labour has no derived entry; items keep their stored order.
                If Not HPs(2) = "" Then
                    HP0 = Split(HPs(2), "§¶")
                    ReDim _NhanCongs(HP0.Length - 1)
                    For x As Integer = 0 To HP0.Length - 1
                        _NhanCongs(x) = New cHP(HP0(x))
                    Next
                End If

                ' The same variable now holds the ZM999 machine entry, which goes to the last slot
                ' as ZV999 does above.
                ZV999 = Nothing
                i = 0
                If Not HPs(3) = "" Then
                    HP0 = Split(HPs(3), "§¶")
                    ReDim _Mays(HP0.Length - 1)
                    For x As Integer = 0 To HP0.Length - 1
                        HP1 = New cHP(HP0(x))
                        If Not HP1.MSVT = "ZM999" Then
                            _Mays(i) = HP1
                            i += 1
                        Else
                            ZV999 = HP1
                        End If
                    Next
                    If ZV999 IsNot Nothing Then
                        _Mays(_Mays.Length - 1) = ZV999
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the resources of norm code MSDM from the price book DonGia and prices the derived
    ''' entries. Returns False for an empty code, a Nothing DonGia, an unknown code, empty rows or a
    ''' reported exception, with the lists cleared or partly filled.
    ''' </summary>
    Friend Function FromMSDM(ByVal MSDM As String, Optional ByVal DonGia As cDonGiaCollection = Nothing, Optional ByVal GiaTBs As Hashtable = Nothing) As Boolean
        Try
            Me.Clear()

            If MSDM = "" Then
                Return False
            Else
                MSDM = MSDM.ToUpper
            End If

            If DonGia Is Nothing Then
                Return False
            End If

            ' Finds the price-book chapter that holds the code; an empty name means the code is
            ' unknown, and the lists stay cleared.
            Dim TenChuong As String = DonGia.FindDonGiaContants(MSDM)

            If TenChuong = "" Then
                Return False
            End If

            Dim DMs As String = Converts.ToStr(DonGia(TenChuong).DMs(MSDM))

            If DMs = "" Then
                Return False
            End If

            ' Each row is split on ";" and read in the column order ToDMs writes: column 1 the
            ' resource code, 2 the quantity, 3 LVL, 4 the kind. A non-empty row with fewer than
            ' five columns throws, which is reported and returns False.
            Dim vDataRow() As String = Split(DMs, sp_iDataRow)
            Dim vDataCol() As String
            Dim LVL As String
            Dim iVT As Integer = 0
            Dim iVP As Integer = 0
            Dim iNC As Integer = 0
            Dim iMay As Integer = 0

            For x As Integer = 0 To vDataRow.Length - 1
                If vDataRow(x) <> "" Then
                    vDataCol = Split(vDataRow(x), ";")
                    LVL = UCase(vDataCol(3))

                    ' Rows of any other kind are skipped.
                    Select Case UCase(vDataCol(4))
                        Case "V", "VL"
                            ' LVL "P" sends a material to the extra list; any other value, blank
                            ' included, makes it a main material.
                            If LVL = "P" Then
                                ReDim Preserve _VatLieuPs(iVP)
                                ' Materials are fetched with quantity 0 and take KL from the row
                                ' afterwards. An unknown code gets a placeholder cHP carrying the
                                ' code and a fixed name, so the row still appears.
                                _VatLieuPs(iVP) = DonGia.GetVT(vDataCol(1), 0, TenChuong)
                                If _VatLieuPs(iVP) Is Nothing Then
                                    _VatLieuPs(iVP) = New cHP("")
                                    _VatLieuPs(iVP).MSVT = vDataCol(1)
                                    _VatLieuPs(iVP).TenVT = "(không xác định)"
                                End If
                                _VatLieuPs(iVP).KL = Converts.ToDbl(vDataCol(2), 0)
                                _VatLieuPs(iVP).LVL = "P"
                                ' A material with its own norm code gets its components loaded,
                                ' and the price sums and Showed lists then use them.
                                If Not _VatLieuPs(iVP).MSDM = "" Then _VatLieuPs(iVP).HP = DonGia.GetVTThanhPhan(_VatLieuPs(iVP).MSDM, TenChuong)
                                iVP += 1
                            Else
                                ReDim Preserve _VatLieuCs(iVT)
                                _VatLieuCs(iVT) = DonGia.GetVT(vDataCol(1), 0, TenChuong)
                                If _VatLieuCs(iVT) Is Nothing Then
                                    _VatLieuCs(iVT) = New cHP("")
                                    _VatLieuCs(iVT).MSVT = vDataCol(1)
                                    _VatLieuCs(iVT).TenVT = "(không xác định)"
                                End If
                                _VatLieuCs(iVT).KL = Converts.ToDbl(vDataCol(2), 0)
                                _VatLieuCs(iVT).LVL = "C"
                                If Not _VatLieuCs(iVT).MSDM = "" Then _VatLieuCs(iVT).HP = DonGia.GetVTThanhPhan(_VatLieuCs(iVT).MSDM, TenChuong)
                                iVT += 1
                            End If
                        Case "NC"
                            ReDim Preserve _NhanCongs(iNC)
                            ' Labour and machines pass the quantity to GetVT directly and get no
                            ' placeholder, so an unknown code leaves a Nothing slot, which the
                            ' price sums skip.
                            _NhanCongs(iNC) = DonGia.GetVT(vDataCol(1), Converts.ToDbl(vDataCol(2), 0), TenChuong)
                            iNC += 1
                        Case "M"
                            ReDim Preserve _Mays(iMay)
                            _Mays(iMay) = DonGia.GetVT(vDataCol(1), Converts.ToDbl(vDataCol(2), 0), TenChuong)
                            iMay += 1
                    End Select
                End If
            Next

            ' Average prices are applied before the derived entries are priced, so the GiaTB pass
            ' already uses them; each derived price is computed for all three price kinds.
            SetGiaTBs(GiaTBs, "VL")
            TinhGiaVLKC(GiaEnum.GiaGoc)
            TinhGiaVLKC(GiaEnum.GiaTB)
            TinhGiaVLKC(GiaEnum.GiaHT)
            TinhGiaVLKP(GiaEnum.GiaGoc)
            TinhGiaVLKP(GiaEnum.GiaTB)
            TinhGiaVLKP(GiaEnum.GiaHT)
            TinhGiaMayKhac(GiaEnum.GiaGoc)
            TinhGiaMayKhac(GiaEnum.GiaTB)
            TinhGiaMayKhac(GiaEnum.GiaHT)

            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cHPs.FromMSDM")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets the ZV999 main material's price for GE, through cHP's indexed default property, to one
    ''' percent of the other main materials' summed unit prices. Flagged items with components count
    ''' DonGiaTH, as in DGVL: if the others sum to 250, the price becomes 2.5. ZV999 itself is left
    ''' out of the sum, the last ZV999 found gets the price, and without one nothing changes.
    ''' </summary>
    Friend Sub TinhGiaVLKC(Optional ByVal GE As GiaEnum = GiaEnum.GiaGoc)
        Dim dblValue As Double = 0
        Dim iZV999 As Integer = -1

        If _VatLieuCs IsNot Nothing Then
            For x As Integer = 0 To _VatLieuCs.Length - 1
                If _VatLieuCs(x) IsNot Nothing Then
                    ' The code is compared in upper case here, while the constructor matches ZV999
                    ' exactly.
                    If _VatLieuCs(x).MSVT.ToUpper = "ZV999" Then
                        iZV999 = x
                    ElseIf _VatLieuCs(x).HP IsNot Nothing Then
                        If _VatLieuCs(x).HienThiChiTietThanhPhan Then
                            dblValue += _VatLieuCs(x).DonGiaTH(GE)
                        Else
                            dblValue += _VatLieuCs(x).DonGia(GE)
                        End If
                    Else
                        dblValue += _VatLieuCs(x).DonGia(GE)
                    End If
                End If
            Next
        End If

        If iZV999 >= 0 Then
            _VatLieuCs(iZV999)(GE) = dblValue / 100
        End If
    End Sub
    ''' <summary>
    ''' Same one-percent rule for the extra materials' ZV999 entry.
    ''' </summary>
    Friend Sub TinhGiaVLKP(Optional ByVal GE As GiaEnum = GiaEnum.GiaGoc)
        Dim dblValue As Double = 0
        Dim iZV999 As Integer = -1

        If _VatLieuPs IsNot Nothing Then
            For x As Integer = 0 To _VatLieuPs.Length - 1
                If _VatLieuPs(x) IsNot Nothing Then
                    If _VatLieuPs(x).MSVT.ToUpper = "ZV999" Then
                        iZV999 = x
                    ElseIf _VatLieuPs(x).HP IsNot Nothing Then
                        If _VatLieuPs(x).HienThiChiTietThanhPhan Then
                            dblValue += _VatLieuPs(x).DonGiaTH(GE)
                        Else
                            dblValue += _VatLieuPs(x).DonGia(GE)
                        End If
                    Else
                        dblValue += _VatLieuPs(x).DonGia(GE)
                    End If
                End If
            Next
        End If

        If iZV999 >= 0 Then
            _VatLieuPs(iZV999)(GE) = dblValue / 100
        End If
    End Sub
    ''' <summary>
    ''' Same rule for machines with code ZM999, except every other machine adds plain DonGia,
    ''' whatever its components.
    ''' </summary>
    Friend Sub TinhGiaMayKhac(Optional ByVal GE As GiaEnum = GiaEnum.GiaGoc)
        Dim dblValue As Double = 0
        Dim iZV999 As Integer = -1

        If _Mays IsNot Nothing Then
            For x As Integer = 0 To _Mays.Length - 1
                If _Mays(x) IsNot Nothing Then
                    If _Mays(x).MSVT.ToUpper = "ZM999" Then
                        iZV999 = x
                    Else
                        dblValue += _Mays(x).DonGia(GE)
                    End If
                End If
            Next
        End If

        If iZV999 >= 0 Then
            _Mays(iZV999)(GE) = dblValue / 100
        End If
    End Sub
    ''' <summary>
    ''' Copies average prices from GiaTBs, keyed by resource code, into GiaTB of the lists LoaiHP
    ''' selects: "" all four, "VL" both material lists, "VLC" or "VLP" one of them, "NC" labour, "M"
    ''' machines. Any other value updates nothing. Material components are updated too. Items whose
    ''' code is absent keep their GiaTB, and values convert with a default of 0. ZV999 is not
    ''' repriced here; FromMSDM runs the Tinh... methods afterwards.
    ''' </summary>
    Friend Function SetGiaTBs(ByVal GiaTBs As Hashtable, Optional ByVal LoaiHP As String = "VL") As Boolean
        Try
            ' False for a Nothing or empty table; otherwise True, even when no code matched,
            ' unless an exception is reported.
            If GiaTBs Is Nothing Then
                Return False
            ElseIf GiaTBs.Count = 0 Then
                Return False
            End If

            If LoaiHP = "" Or LoaiHP = "VL" Or LoaiHP = "VLC" Then
                If _VatLieuCs IsNot Nothing AndAlso _VatLieuCs.Length > 0 Then
                    For i As Integer = 0 To _VatLieuCs.Length - 1
                        If _VatLieuCs(i) IsNot Nothing Then
                            If GiaTBs.ContainsKey(_VatLieuCs(i).MSVT) Then
                                _VatLieuCs(i).GiaTB = Converts.ToDbl(GiaTBs(_VatLieuCs(i).MSVT), 0)
                            End If
                            If _VatLieuCs(i).HP IsNot Nothing AndAlso _VatLieuCs(i).HP.Length > 0 Then
                                For j As Integer = 0 To _VatLieuCs(i).HP.Length - 1
                                    If GiaTBs.ContainsKey(_VatLieuCs(i).HP(j).MSVT) Then
                                        _VatLieuCs(i).HP(j).GiaTB = Converts.ToDbl(GiaTBs(_VatLieuCs(i).HP(j).MSVT), 0)
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If

            If LoaiHP = "" Or LoaiHP = "VL" Or LoaiHP = "VLP" Then
                If _VatLieuPs IsNot Nothing AndAlso _VatLieuPs.Length > 0 Then
                    For i As Integer = 0 To _VatLieuPs.Length - 1
                        If _VatLieuPs(i) IsNot Nothing Then
                            If GiaTBs.ContainsKey(_VatLieuPs(i).MSVT) Then
                                _VatLieuPs(i).GiaTB = Converts.ToDbl(GiaTBs(_VatLieuPs(i).MSVT), 0)
                            End If
                            If _VatLieuPs(i).HP IsNot Nothing AndAlso _VatLieuPs(i).HP.Length > 0 Then
                                For j As Integer = 0 To _VatLieuPs(i).HP.Length - 1
                                    If GiaTBs.ContainsKey(_VatLieuPs(i).HP(j).MSVT) Then
                                        _VatLieuPs(i).HP(j).GiaTB = Converts.ToDbl(GiaTBs(_VatLieuPs(i).HP(j).MSVT), 0)
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If

            If LoaiHP = "" Or LoaiHP = "NC" Then
                If _NhanCongs IsNot Nothing AndAlso _NhanCongs.Length > 0 Then
                    For i As Integer = 0 To _NhanCongs.Length - 1
                        If _NhanCongs(i) IsNot Nothing Then
                            If GiaTBs.ContainsKey(_NhanCongs(i).MSVT) Then
                                _NhanCongs(i).GiaTB = Converts.ToDbl(GiaTBs(_NhanCongs(i).MSVT), 0)
                            End If
                        End If
                    Next
                End If
            End If

            If LoaiHP = "" Or LoaiHP = "M" Then
                If _Mays IsNot Nothing AndAlso _Mays.Length > 0 Then
                    For i As Integer = 0 To _Mays.Length - 1
                        If _Mays(i) IsNot Nothing Then
                            If GiaTBs.ContainsKey(_Mays(i).MSVT) Then
                                _Mays(i).GiaTB = Converts.ToDbl(GiaTBs(_Mays(i).MSVT), 0)
                            End If
                        End If
                    Next
                End If
            End If

            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cHPCV.SetGiaTBs")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Tính lại các giá của VỮA nếu đủ thông tin
    ''' </summary>
    Friend Function TinhGiaVua(Optional ByVal ChiUpdateNeuGiaGocBang0 As Boolean = False) As Boolean
        Dim iTinhGiaVua As Boolean = False
        Dim uGiaGoc As Double

        If _VatLieuCs IsNot Nothing AndAlso _VatLieuCs.Length > 0 Then
            For i As Integer = 0 To _VatLieuCs.Length - 1
                If _VatLieuCs(i) IsNot Nothing Then
                    With _VatLieuCs(i)
                        If .LoaiHP = "V" AndAlso .HP IsNot Nothing AndAlso .HP.Length > 0 _
                            AndAlso (ChiUpdateNeuGiaGocBang0 And .GiaGoc = 0 Or Not ChiUpdateNeuGiaGocBang0) Then
                            uGiaGoc = 0
                            For j As Integer = 0 To .HP.Length - 1
                                uGiaGoc += .HP(j).KL * .HP(j).GiaGoc
                            Next
                            .GiaGoc = uGiaGoc
                            If .GiaTB = 0 Then .GiaTB = uGiaGoc
                            If .GiaHT = 0 Then .GiaHT = uGiaGoc
                            iTinhGiaVua = True
                        End If
                    End With
                End If
            Next
        End If
        If _VatLieuPs IsNot Nothing AndAlso _VatLieuPs.Length > 0 Then
            For i As Integer = 0 To _VatLieuPs.Length - 1
                If _VatLieuPs(i) IsNot Nothing Then
                    With _VatLieuPs(i)
                        If .LoaiHP = "V" AndAlso .HP IsNot Nothing AndAlso .HP.Length > 0 _
                            AndAlso (ChiUpdateNeuGiaGocBang0 And .GiaGoc = 0 Or Not ChiUpdateNeuGiaGocBang0) Then
                            uGiaGoc = 0
                            For j As Integer = 0 To .HP.Length - 1
                                uGiaGoc += .HP(j).KL * .HP(j).GiaGoc
                            Next
                            .GiaGoc = uGiaGoc
                            If .GiaTB = 0 Then .GiaTB = uGiaGoc
                            If .GiaHT = 0 Then .GiaHT = uGiaGoc
                            iTinhGiaVua = True
                        End If
                    End With
                End If
            Next
        End If

        Return iTinhGiaVua
    End Function

    ''' <summary>
    ''' Writes the format the constructor reads: the items' own ToStrX strings joined by §¶ within a
    ''' section, and the sections main, extra, labour, machines joined by §¿. Nothing entries are
    ''' dropped, and a Nothing or empty list gives an empty section, which the constructor leaves as
    ''' Nothing. Two main items alone give "A§¶B§¿§¿§¿". On an exception it reports and returns "".
    ''' </summary>
    Public Overloads Function ToStrX() As String
        Try
            Dim Re As String = ""

            Dim iHPs As String = ""
            If _VatLieuCs IsNot Nothing Then
                For x As Integer = 0 To _VatLieuCs.Length - 1
                    If _VatLieuCs(x) IsNot Nothing Then
                        iHPs &= "§¶" & _VatLieuCs(x).ToStrX
                    End If
                Next
                ' Substring(2) removes the two-character separator placed before the first item.
                If iHPs <> "" Then iHPs = iHPs.Substring(2)
            End If
            Re = iHPs : iHPs = ""
            If _VatLieuPs IsNot Nothing Then
                For x As Integer = 0 To _VatLieuPs.Length - 1
                    If _VatLieuPs(x) IsNot Nothing Then
                        iHPs &= "§¶" & _VatLieuPs(x).ToStrX
                    End If
                Next
                If iHPs <> "" Then iHPs = iHPs.Substring(2)
            End If
            Re &= "§¿" & iHPs : iHPs = ""
            If _NhanCongs IsNot Nothing Then
                For x As Integer = 0 To _NhanCongs.Length - 1
                    If _NhanCongs(x) IsNot Nothing Then
                        iHPs &= "§¶" & _NhanCongs(x).ToStrX
                    End If
                Next
                If iHPs <> "" Then iHPs = iHPs.Substring(2)
            End If
            Re &= "§¿" & iHPs : iHPs = ""
            If _Mays IsNot Nothing Then
                For x As Integer = 0 To _Mays.Length - 1
                    If _Mays(x) IsNot Nothing Then
                        iHPs &= "§¶" & _Mays(x).ToStrX
                    End If
                Next
                If iHPs <> "" Then iHPs = iHPs.Substring(2)
            End If
            Re &= "§¿" & iHPs

            Return Re
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cHPs.ToStr")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Writes one row per item in the column order FromMSDM reads
    ''' (State;MSVT;KL;LVL;LoaiHP;LastTime;MoreInfo), joined by sp_iDataRow, lists in the order
    ''' main, extra, labour, machines. Items with a blank code are skipped. Components are not
    ''' written; FromMSDM fetches them again through GetVTThanhPhan.
    ''' </summary>
    Public Overloads Function ToDMs() As String
        Dim Re As String = ""
        Dim StrHP As String

        If _VatLieuCs IsNot Nothing AndAlso _VatLieuCs.Length > 0 Then
            For i As Integer = 0 To _VatLieuCs.Length - 1
                If _VatLieuCs(i) IsNot Nothing Then
                    With _VatLieuCs(i)
                        If Not Trim(.MSVT) = "" Then
                            StrHP = .State & ";" & .MSVT & ";" & .KL & ";" & .LVL & ";" & .LoaiHP & ";" & .LastTime & ";" & .MoreInfo
                            Re &= sp_iDataRow & StrHP
                        End If
                    End With
                End If
            Next
        End If

        If _VatLieuPs IsNot Nothing AndAlso _VatLieuPs.Length > 0 Then
            For i As Integer = 0 To _VatLieuPs.Length - 1
                If _VatLieuPs(i) IsNot Nothing Then
                    With _VatLieuPs(i)
                        If Not Trim(.MSVT) = "" Then
                            StrHP = .State & ";" & .MSVT & ";" & .KL & ";" & .LVL & ";" & .LoaiHP & ";" & .LastTime & ";" & .MoreInfo
                            Re &= sp_iDataRow & StrHP
                        End If
                    End With
                End If
            Next
        End If

        If _NhanCongs IsNot Nothing AndAlso _NhanCongs.Length > 0 Then
            For i As Integer = 0 To _NhanCongs.Length - 1
                If _NhanCongs(i) IsNot Nothing Then
                    With _NhanCongs(i)
                        If Not Trim(.MSVT) = "" Then
                            StrHP = .State & ";" & .MSVT & ";" & .KL & ";" & .LVL & ";" & .LoaiHP & ";" & .LastTime & ";" & .MoreInfo
                            Re &= sp_iDataRow & StrHP
                        End If
                    End With
                End If
            Next
        End If

        If _Mays IsNot Nothing AndAlso _Mays.Length > 0 Then
            For i As Integer = 0 To _Mays.Length - 1
                If _Mays(i) IsNot Nothing Then
                    With _Mays(i)
                        If Not Trim(.MSVT) = "" Then
                            StrHP = .State & ";" & .MSVT & ";" & .KL & ";" & .LVL & ";" & .LoaiHP & ";" & .LastTime & ";" & .MoreInfo
                            Re &= sp_iDataRow & StrHP
                        End If
                    End With
                End If
            Next
        End If

        ' Drops the separator written before the first row; an empty result stays "".
        If Not Re = "" AndAlso Re.StartsWith(sp_iDataRow) Then Re = Re.Substring(sp_iDataRow.Length)

        Return Re
    End Function
End Class
End Namespace
