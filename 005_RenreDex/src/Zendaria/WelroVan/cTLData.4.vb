' Rolls up the resource consumption of a group of detail rows into the summary row that comes
' before them. TongHopHaoPhi selects the rows and decides whether ZV999/ZM999 percentage entries
' must be folded into quantities. It then passes each qualifying row to the row-level CongHaoPhi,
' which parses that row's VTs and merges its material, labour and machine lists through GopHaoPhi.
' GopHaoPhi scales two lists, merges entries that share a Key5 and sorts the result, with the
' list-level CongHaoPhi doing the per-entry scaling. The merged total is serialised back into the
' summary row's VTs.
Imports BrameNix
Imports BrameNix.mEnums

Namespace Zendaria.WelroVan
Partial Class cTLData

    Friend Function TongHopHaoPhi(ByVal CVTongHopRow As Integer) As Boolean
        Dim Dr1 As DataRow()
        ' Rows are ordered by RowIndex, so Dr1(0) is the summary row itself and the detail rows
        ' follow it.
        Dr1 = _Data.Select("RowIndex>=" & CVTongHopRow, "RowIndex")
        If Dr1 Is Nothing Then Return False
        ' With only the summary row there is nothing to combine, so the row is left untouched and
        ' False is returned.
        If Dr1.Length <= 1 Then
            Return False
        End If
        Dim HPCV As New EtaData.cHPCV("")
        Dim STT As Integer
        Dim quyDoiVLKhac As Boolean = True
        Dim quyDoiMayKhac As Boolean = True
        Dim HSVL1s As New List(Of Double)
        Dim HSM1s As New List(Of Double)
        ' The group ends at the first row with a positive STT, and only rows with STT -7
        ' contribute.
        For i = 1 To Dr1.Length - 1
            STT = Converts.ToDbl(Dr1(i).Item("STT"), 0)
            If STT > 0 Then Exit For
            If STT = -7 Then
                Dim ii As New EtaData.cHPCV(Dr1(i).Item("VTs"))
                If HSVL1s.Contains(ii.DinhMuc_VLC_Khac) = False _
                    Then HSVL1s.Add(ii.DinhMuc_VLC_Khac)
                If HSM1s.Contains(ii.DinhMuc_May_Khac) = False _
                    Then HSM1s.Add(ii.DinhMuc_May_Khac)
            End If
        Next
        ' Folding is only turned on when the -7 rows carry more than one distinct value; with a
        ' single shared value the percentage entry is kept as it is.
        quyDoiVLKhac = HSVL1s.Count > 1
        quyDoiMayKhac = HSM1s.Count > 1
        Dim HPCVi As EtaData.cHPCV
        For i = 1 To Dr1.Length - 1
            STT = Converts.ToDbl(Dr1(i).Item("STT"), 0)
            If STT > 0 Then Exit For
            If STT = -7 Then
                HPCVi = New EtaData.cHPCV(Dr1(i).Item("VTs"))
                HPCV = CongHaoPhi(HPCV, Dr1(i), quyDoiVLKhac, quyDoiMayKhac)
            End If
        Next
        ' The accumulated result replaces whatever VTs the summary row held before.
        Dr1(0).Item("VTs") = HPCV.ToStrX
        Return True
    End Function


    Friend Function CongHaoPhi(ByVal HPCV As EtaData.cHPCV, ByVal R2 As DataRow, _
        Optional ByVal quyDoiVLKhac As Boolean = True, Optional ByVal quyDoiMayKhac As Boolean = True) As EtaData.cHPCV
        ' A missing KL reads as 0, which zeroes that row's scaled contribution.
        Return CongHaoPhi(HPCV, _
            GetCellDouble(R2.Item("KL"), 0), R2.Item("VTs"), quyDoiVLKhac, quyDoiMayKhac, R2.Item("HSVL"), R2.Item("HSNC"), R2.Item("HSM"))
    End Function

    Friend Function CongHaoPhi(ByVal HPCV As EtaData.cHPCV, ByVal KL2 As Double, ByVal VTs2 As String, _
        Optional ByVal quyDoiVLKhac As Boolean = True, Optional ByVal quyDoiMayKhac As Boolean = True, _
        Optional ByVal HSVL As Double = 1, Optional ByVal HSNC As Double = 1, Optional ByVal HSM As Double = 1) As EtaData.cHPCV

        Dim HPCV2 As New EtaData.cHPCV(VTs2)

        ' The running total stays at scale 1 while the new row is scaled by its KL times the
        ' category factor; labour always folds its percentage entry.
        Dim KL1 As Integer = 1
        HPCV.VatLieuCs = GopHaoPhi(KL1, HPCV.VatLieuCs, KL2 * HSVL, HPCV2.VatLieuCs, quyDoiVLKhac)
        HPCV.VatLieuPs = GopHaoPhi(KL1, HPCV.VatLieuPs, KL2 * HSVL, HPCV2.VatLieuPs, quyDoiVLKhac)
        HPCV.NhanCongs = GopHaoPhi(KL1, HPCV.NhanCongs, KL2 * HSNC, HPCV2.NhanCongs, True)
        HPCV.Mays = GopHaoPhi(KL1, HPCV.Mays, KL2 * HSM, HPCV2.Mays, quyDoiMayKhac)

        ' These recalculations run for GiaGoc, GiaTB and GiaHT only after all four lists are
        ' merged, so each one sees the combined lists.
        HPCV.TinhGiaVLKC(GiaEnum.GiaGoc)
        HPCV.TinhGiaVLKC(GiaEnum.GiaTB)
        HPCV.TinhGiaVLKC(GiaEnum.GiaHT)
        HPCV.TinhGiaVLKP(GiaEnum.GiaGoc)
        HPCV.TinhGiaVLKP(GiaEnum.GiaTB)
        HPCV.TinhGiaVLKP(GiaEnum.GiaHT)
        HPCV.TinhGiaMayKhac(GiaEnum.GiaGoc)
        HPCV.TinhGiaMayKhac(GiaEnum.GiaTB)
        HPCV.TinhGiaMayKhac(GiaEnum.GiaHT)
        Return HPCV

    End Function

    Friend Function GopHaoPhi(ByVal KL1 As Double, ByVal HPs1() As ElriNia.cHP, _
        ByVal KL2 As Double, ByVal HPs2() As ElriNia.cHP, Optional ByVal quyDoiKhac As Boolean = True) As ElriNia.cHP()
        Dim li2 As New List(Of ElriNia.cHP)
        CongHaoPhi(li2, KL1, HPs1, quyDoiKhac)
        CongHaoPhi(li2, KL2, HPs2, quyDoiKhac)
        ' A binary, case-sensitive Key5 comparison gives a deterministic order for the serialised
        ' result.
        li2.Sort(Function(c1, c2) StrComp(c1.Key5, c2.Key5, CompareMethod.Binary))
        Return li2.ToArray
    End Function

    Friend Function CongHaoPhi(ByRef lst As List(Of ElriNia.cHP), ByVal KL As Double, ByVal HPs() As ElriNia.cHP, Optional ByVal quyDoiKhac As Boolean = True) As Integer
        If HPs Is Nothing Then Return 0
        Dim count As Integer = 0
        Dim q As Integer
        Dim KLVLUng As Double = 0
        ' The KL of a ZV999 or ZM999 entry is read as a percentage surcharge; if several are
        ' present, the last one wins.
        If quyDoiKhac = True Then
            For i = 0 To HPs.Length - 1
                If HPs(i) Is Nothing = False Then
                    With HPs(i)
                        If .MSVT = "ZV999" Or .MSVT = "ZM999" Then
                            KLVLUng = .KL
                        End If
                    End With
                End If
            Next
        End If
        For i = 0 To HPs.Length - 1
            If HPs(i) Is Nothing = False Then
                Dim HP1 As ElriNia.cHP = HPs(i)
                ' When folding, the percentage entry itself is left out of the output.
                If quyDoiKhac = True Then
                    If HP1.MSVT = "ZV999" Or HP1.MSVT = "ZM999" Then
                        Continue For
                    End If
                End If
                If HP1.MSVT <> "ZV999" And HP1.MSVT <> "ZM999" Then
                    ' For example, entry KL 2 with row KL 3 and a 5 percent surcharge gives 2 × 3
                    ' × 1.05 = 6.3.
                    HP1.KL = HP1.KL * KL * (1 + KLVLUng / 100)
                End If
                If (HP1.HP Is Nothing = False) Then
                    If (HP1.HP.Length > 0) Then
                        ' An entry with children is replaced by them: each child's KL is
                        ' multiplied by the parent's already scaled KL, then merged by Key5, and a
                        ' new key gets a clone.
                        For j = 0 To HP1.HP.Length - 1
                            Dim HP2 As ElriNia.cHP = HP1.HP(j)
                            HP2.KL = HP2.KL * HPs(i).KL
                            q = lst.FindIndex(Function(c) c.Key5 = HP2.Key5)
                            If q < 0 Then
                                lst.Add(HP2.Clone)
                            Else
                                lst(q).KL += HP2.KL
                            End If
                            count += 1
                        Next
                        Continue For
                    End If
                End If
                q = lst.FindIndex(Function(c) c.Key5 = HP1.Key5)
                If q < 0 Then
                    ' New keys are added as the same entry; existing keys accumulate KL, except
                    ' ZV999/ZM999 entries, which keep their first value.
                    lst.Add(HPs(i))
                Else
                    If HP1.MSVT <> "ZV999" And HP1.MSVT <> "ZM999" Then
                        lst(q).KL += HP1.KL
                    End If
                End If
                count += 1
            End If
        Next
        ' The count covers each entry added or merged, with children counted one by one.
        Return count
    End Function

End Class
End Namespace
