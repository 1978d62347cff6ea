Imports BrameNix.mEnums
Namespace Zendaria.EtaData
Partial Friend Class cHPCV
    ''' <summary>Norm of the "other materials" item (ZV999, a percentage) among the main materials; 0 without one.</summary>
    Friend ReadOnly Property DinhMuc_VLC_Khac() As Double
        Get
            Return DinhMucCua(VatLieuCs, "ZV999")
        End Get
    End Property

    ''' <summary>Norm of the "other machines" item (ZM999, a percentage) among the machines; 0 without one.</summary>
    Friend ReadOnly Property DinhMuc_May_Khac() As Double
        Get
            Return DinhMucCua(Mays, "ZM999")
        End Get
    End Property

    Private Shared Function DinhMucCua(ByVal HPs() As cHP, ByVal MSVT As String) As Double
        If HPs Is Nothing Then Return 0
        For Each hp As cHP In HPs
            If hp IsNot Nothing AndAlso hp.MSVT.ToUpper = MSVT Then Return hp.KL
        Next
        Return 0
    End Function

    ''' <summary>Every list (main and extra materials, labour, machines) in one, Nothing items left out.</summary>
    Private Function AllHPs(Optional ByVal CoVL As Boolean = True, Optional ByVal CoNC As Boolean = True, Optional ByVal CoM As Boolean = True) As List(Of cHP)
        Dim ra As New List(Of cHP)
        For Each hps As cHP() In New cHP()() {If(CoVL, VatLieuCs, Nothing), If(CoVL, VatLieuPs, Nothing), If(CoNC, NhanCongs, Nothing), If(CoM, Mays, Nothing)}
            If hps Is Nothing Then Continue For
            For Each hp As cHP In hps
                If hp IsNot Nothing Then ra.Add(hp)
            Next
        Next
        Return ra
    End Function

    ''' <summary>Which lists a kind of item names: VL/VLp the materials, NC the labour, M the machines, any other kind all.</summary>
    Private Shared Sub ListsOf(ByVal LoaiHP As LoaiHPEnum, ByRef CoVL As Boolean, ByRef CoNC As Boolean, ByRef CoM As Boolean)
        CoVL = True : CoNC = True : CoM = True
        Select Case LoaiHP
            Case LoaiHPEnum.VL, LoaiHPEnum.VLp : CoNC = False : CoM = False
            Case LoaiHPEnum.NC : CoVL = False : CoM = False
            Case LoaiHPEnum.M : CoVL = False : CoNC = False
        End Select
    End Sub

    ''' <summary>The prices of the items: MSVT -> "GiaGoc;GiaTB" (the first item of a code); SetGiaVT puts them back.</summary>
    Friend Function GiaVTs() As Hashtable
        Dim ra As New Hashtable
        For Each hp As cHP In AllHPs()
            If hp.MSVT <> "" AndAlso Not ra.ContainsKey(hp.MSVT) Then ra.Add(hp.MSVT, hp.GiaGoc & ";" & hp.GiaTB)
        Next
        Return ra
    End Function

    ''' <summary>Sets the base price GiaGoc and the average price GiaTB of every item MSVT (a negative price leaves that one).</summary>
    Friend Sub SetGiaVT(ByVal MSVT As String, ByVal GiaGoc As Double, Optional ByVal GiaTB As Double = -1)
        For Each hp As cHP In AllHPs()
            If hp.MSVT <> MSVT Then Continue For
            If GiaGoc >= 0 Then hp.GiaGoc = GiaGoc
            If GiaTB >= 0 Then hp.GiaTB = GiaTB
        Next
    End Sub

    ''' <summary>Sets the average price of the items with this code, name and unit; True when one was found.</summary>
    Friend Function SetGiaTB(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, ByVal GiaTB As Double) As Boolean
        Dim ra As Boolean = False
        For Each hp As cHP In AllHPs()
            If hp.MSVT = MSVT AndAlso hp.TenVT.Trim = TenVT.Trim AndAlso hp.DVTinh.Trim = DVTinh.Trim Then
                hp.GiaTB = GiaTB
                ra = True
            End If
        Next
        Return ra
    End Function

    ''' <summary>The cement grade of the work's materials ("PC30", "PC40" ... from a "xi măng PCxx" item), "" without one.</summary>
    Friend ReadOnly Property XiMangPC() As String
        Get
            Dim rx As New System.Text.RegularExpressions.Regex("PC\s*(\d+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            For Each hp As cHP In AllHPs(True, False, False)
                If Not hp.TenVT.ToLower.Contains("xi măng") Then Continue For
                Dim m As System.Text.RegularExpressions.Match = rx.Match(hp.TenVT)
                If m.Success Then Return "PC" & m.Groups(1).Value
            Next
            Return ""
        End Get
    End Property

    ''' <summary>True when a material of the work has no base price (the unit price leaves its cost out).</summary>
    Friend ReadOnly Property CoGiaVTBangKhong() As Boolean
        Get
            Return TenVTGiaBangKhong <> ""
        End Get
    End Property

    ''' <summary>The names of the materials without a base price, each followed by ", " ("" when there is none).</summary>
    Friend ReadOnly Property TenVTGiaBangKhong() As String
        Get
            Dim ra As String = ""
            Dim vls() As cHP = ShowedVatLieus
            If vls Is Nothing Then Return ra
            For Each hp As cHP In vls
                If hp Is Nothing OrElse hp.MSVT.ToUpper = "ZV999" Then Continue For
                If hp.GiaGoc = 0 Then ra &= hp.TenVT & ", "
            Next
            Return ra
        End Get
    End Property

    ''' <summary>
    ''' Multiplies the norms of the items of LoaiHP (see ListsOf) by HeSo; with GiuKhac the percentage items (other
    ''' materials ZV999, other machines ZM999) keep theirs.
    ''' </summary>
    Friend Sub NhanDinhMucVoiSo(ByVal HeSo As Double, Optional ByVal LoaiHP As LoaiHPEnum = LoaiHPEnum.All, Optional ByVal GiuKhac As Boolean = True)
        Dim coVL, coNC, coM As Boolean
        ListsOf(LoaiHP, coVL, coNC, coM)
        For Each hp As cHP In AllHPs(coVL, coNC, coM)
            If GiuKhac AndAlso (hp.MSVT.ToUpper = "ZV999" OrElse hp.MSVT.ToUpper = "ZM999") Then Continue For
            hp.KL = hp.KL * HeSo
        Next
    End Sub

    ''' <summary>Marks the mortar items among the materials (a name beginning with "vữa") as LoaiHP "V", the kind Vuas reads.</summary>
    Friend Sub RepairLoaiHP_Vua()
        For Each hp As cHP In AllHPs(True, False, False)
            If hp.TenVT.Trim.ToLower.StartsWith("vữa") Then hp.LoaiHP = "V"
        Next
    End Sub

    ''' <summary>
    ''' Sets the kind columns of the norm items from the list each one is in: main materials LVL "C", extra materials
    ''' LVL "P" (both LoaiHP "VL", a mortar's "V" kept), labour LoaiHP "NC", machines LoaiHP "M" (as FromMSDM and
    ''' ToDMs keep them), so the prices and the mortar analysis read the right kind after a norm was changed.
    ''' </summary>
    Friend Sub UpdateColHaoPhi()
        For Each hps As cHP() In New cHP()() {VatLieuCs, VatLieuPs}
            If hps Is Nothing Then Continue For
            Dim lvl As String = If(hps Is VatLieuPs, "P", "C")
            For Each hp As cHP In hps
                If hp Is Nothing Then Continue For
                hp.LVL = lvl
                If hp.LoaiHP <> "V" Then hp.LoaiHP = "VL"
            Next
        Next
        For Each hp As cHP In AllHPs(False, True, False)
            hp.LoaiHP = "NC"
        Next
        For Each hp As cHP In AllHPs(False, False, True)
            hp.LoaiHP = "M"
        Next
    End Sub

    ''' <summary>UpdateColHaoPhi for a file of an older version, which did not mark its mortar items (LoaiHP "V") either.</summary>
    Friend Sub UpdateColHaoPhiOldFile()
        UpdateColHaoPhi()
        RepairLoaiHP_Vua()
    End Sub

End Class
End Namespace
