' Switches the items inside a work row's VTs list between their PC30 and PC40 variants, changes a
' row's unit with matching rescaling, and rebuilds the SUM formula that totals KL over a work
' row's detail rows. ChuyenDoiPC_CongTac picks rows by range, index or DataRow, parses VTs into a
' cHPCV and passes each item to DoiPCVua. DoiPCVua finds the replacement code with
' ChuyenDoiPC_MSPLV or a fixed code table and fetches the new item from DGCollect. Prices are then
' recomputed and the list is written back to the row. DatLaiCongThucSUMKhoiLuong, called per work
' row by updateColKLuong, writes the SUM into column 12 through roundKLFormula.
Imports RenreDex.Zendaria.ZendariaData
Imports RenreDex.Zendaria.WelroVan
Imports RenreDex.Zendaria
Imports RenreDex.Zendaria.mToolbar
Imports BrameNix
Imports BrameNix.mEnums
Imports ElriNia

Namespace Zendaria.WelroVan
    Partial Public Class cTLData

        Friend VTs As Hashtable

        ''' <summary>
        ''' Replaces HP, which is passed ByRef, with the catalog item of the requested variant, so
        ''' the caller's variable ends up holding the new object. It returns True only when a
        ''' replacement was found. Items of type "V" are mapped by code prefix; any other item can
        ''' switch only if its code is one of six fixed codes.
        ''' </summary>
        Friend Function DoiPCVua(ByRef HP As cHP, ByVal ToPC As PCVuaEnum, Optional ByVal AskIfNotHaveCapVua As Boolean = False) As Boolean
            Try
                If HP Is Nothing Then Return False
                Dim MSVT As String = HP.MSVT
                If MSVT = "" Then Return False

                ' An item typed "VL" with one of these four prefixes is retyped as "V" so it takes
                ' the prefix path. This change is made on the incoming object even if no
                ' replacement is found later.
                If HP.LoaiHP = "VL" AndAlso (MSVT.StartsWith("B1") Or MSVT.StartsWith("B2") Or MSVT.StartsWith("C2") Or MSVT.StartsWith("C3")) Then
                    HP.LoaiHP = "V"
                End If
                ' KL is captured before HP is reassigned, so the quantity carries over to the
                ' replacement item.
                Dim KL As Double = HP.KL
                ' The incoming item is first tagged with its current variant. The prefix decides
                ' first (B1 or C2 gives PC30, B2 or C3 gives PC40), then the item name.
                If HP.LoaiHP = "V" Then
                    If HP.MSVT.StartsWith("C2") Or HP.MSVT.StartsWith("B1") Then
                        HP.Properties("LoaiPCVua", "", True) = "PC30"
                    ElseIf HP.MSVT.StartsWith("C3") Or HP.MSVT.StartsWith("B2") Then
                        HP.Properties("LoaiPCVua", "", True) = "PC40"
                    ElseIf HP.TenVT.Contains("PC30") Then
                        HP.Properties("LoaiPCVua", "", True) = "PC30"
                    ElseIf HP.TenVT.Contains("PC40") Then
                        HP.Properties("LoaiPCVua", "", True) = "PC40"
                    End If
                    ' Example: "C2123" with ToPC PC40 becomes "C3123", which is then looked up in
                    ' the catalog. The HienThiChiTietThanhPhan flag is read from the old item so
                    ' it can be restored on the new one.
                    Dim MSPLV As String = ChuyenDoiPC_MSPLV(MSVT, ToPC)
                    Dim HTChitietTP As Boolean = HP.HienThiChiTietThanhPhan(True)
                    Dim NewHP As cHP = DGCollection.DGCollect.GetHP(MSPLV, 0, "")

                    ' When the catalog has no entry, HP still points at the original item and the
                    ' caller gets False.
                    If NewHP Is Nothing Then Return False
                    HP = NewHP

                    HP.KL = KL
                    HP.HienThiChiTietThanhPhan(True) = HTChitietTP
                    ' A replacement with no MSDM but one of these prefixes uses its own code as
                    ' MSDM, so LapTT_VPHH below has a key to build from.
                    If HP.MSDM = "" AndAlso (HP.MSVT.StartsWith("AO") Or HP.MSVT.StartsWith("B1") Or HP.MSVT.StartsWith("B2") Or HP.MSVT.StartsWith("B3") Or HP.MSVT.StartsWith("C2") Or HP.MSVT.StartsWith("C3")) Then
                        HP.MSDM = HP.MSVT
                    End If
                    ' The component list is rebuilt only when AppMain.MyCT exists; otherwise the
                    ' catalog item keeps its own HP.
                    If AppMain.MyCT IsNot Nothing Then
                        HP.HP = DGCollection.DGCollect.LapTT_VPHH(HP.MSDM, "")
                    End If

                    ' The final tag follows the requested target rather than the new code's
                    ' prefix.
                    HP.Properties("LoaiPCVua", "", True) = IIf(ToPC = PCVuaEnum.PC30, "PC30", "PC40")

                    Return True
                Else
                    ' Three code pairs switch in each direction. For example, "12582" becomes
                    ' "12589" for PC40, and "12589" goes back to "12582" for PC30. A code that is
                    ' already in the target form, or any other code, leaves doidc False and the
                    ' call returns False.
                    Dim doidc As Boolean = False
                    If ToPC = PCVuaEnum.PC40 Then
                        Select Case HP.MSVT
                            Case "12582"
                                HP.MSVT = "12589"
                                doidc = True

                            Case "12585"
                                HP.MSVT = "12590"
                                doidc = True

                            Case "12592"
                                HP.MSVT = "12595"
                                doidc = True
                        End Select

                    ElseIf ToPC = PCVuaEnum.PC30 Then
                        Select Case HP.MSVT
                            Case "12589"
                                HP.MSVT = "12582"
                                doidc = True

                            Case "12590"
                                HP.MSVT = "12585"
                                doidc = True

                            Case "12595"
                                HP.MSVT = "12592"
                                doidc = True
                        End Select

                    End If
                    If doidc Then
                        ' The new code is first written onto the old object, then that object is
                        ' replaced by a fresh catalog fetch for the same code.
                        HP = DGCollection.DGCollect.GetHP(HP.MSVT, 0, "")
                        If HP Is Nothing Then Return False
                        HP.KL = KL
                        HP.Properties("LoaiPCVua", "", True) = IIf(ToPC = PCVuaEnum.PC30, "PC30", "PC40")
                        Return True
                    Else
                        Return False
                    End If
                End If

            Catch ex As Exception
                ' Any exception is reported and treated as no change.
                BrameNix.mEEr.Report(ex, "mToolBar.DoiPCVua", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Converts each array element in place, since an array element passed ByRef can be
        ''' reassigned. It returns True whenever the array is not Nothing, however many elements
        ''' actually switched.
        ''' </summary>
        Friend Function DoiPCVua(ByRef HPs() As cHP, ByVal ToPC As PCVuaEnum, Optional ByVal AskIfNotHaveCapVua As Boolean = False) As Boolean
            Try
                If HPs Is Nothing Then Return False

                For i As Integer = 0 To HPs.Length - 1
                    DoiPCVua(HPs(i), ToPC, AskIfNotHaveCapVua)
                Next
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mToolBar.DoiPCVua", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Converts every work row whose RowIndex lies from Range.RowIndex to Range.BottomRowIndex
        ''' inclusive. Rows with an empty MSCV and "Ñ" marker rows are excluded. It returns True if
        ''' any such row exists, even when none changed.
        ''' </summary>
        Public Function ChuyenDoiPC_CongTac(ByVal Range As MiraLio.WelroVan.Range, ByVal ToPC As PCVuaEnum, Optional ByVal AskIfNotHaveCapVua As Boolean = False) As Boolean
            If Range Is Nothing Then Return False
            Dim CVDRs() As DataRow = _Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')AND(RowIndex>=" & Range.RowIndex & ")AND(RowIndex<=" & Range.BottomRowIndex & ")", "RowIndex")

            If CVDRs Is Nothing Then
                Return False
            ElseIf CVDRs.Length = 0 Then
                Return False
            Else
                For i As Integer = 0 To CVDRs.Length - 1
                    ChuyenDoiPC_CongTac(CVDRs(i), ToPC, AskIfNotHaveCapVua)
                Next
                Return True
            End If

        End Function

        ''' <summary>
        ''' Resolves the row through the default indexer Me(RowIndex). A missing row reaches the
        ''' DataRow overload as Nothing and gives False.
        ''' </summary>
        Public Function ChuyenDoiPC_CongTac(ByVal RowIndex As Integer, ByVal ToPC As PCVuaEnum, Optional ByVal AskIfNotHaveCapVua As Boolean = False) As Boolean
            Try
                Return ChuyenDoiPC_CongTac(Me(RowIndex), ToPC, AskIfNotHaveCapVua)
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cTLData.ChuyenDoiPC_CongTac", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Switches every item in the row's VatLieuCs and VatLieuPs lists. It uses Or instead of
        ''' OrElse so that each item is still converted after the first success. The row is left
        ''' untouched unless at least one item changed.
        ''' </summary>
        Public Function ChuyenDoiPC_CongTac(ByRef CVDataRow As DataRow, ByVal ToPC As PCVuaEnum, Optional ByVal AskIfNotHaveCapVua As Boolean = False) As Boolean
            Try
                If CVDataRow Is Nothing Then Return False

                Dim DoiPC As Boolean

                ' Each item is handed to DoiPCVua ByRef so that it can be swapped for the catalog
                ' item before HPCV is serialized again.
                Dim HPCV As New cHPCV(CVDataRow("VTs"))

                DoiPC = False
                If HPCV.VatLieuCs IsNot Nothing Then
                    For k As Integer = 0 To HPCV.VatLieuCs.Length - 1
                        DoiPC = DoiPC Or DoiPCVua(HPCV.VatLieuCs(k), ToPC, AskIfNotHaveCapVua)
                    Next
                End If
                If HPCV.VatLieuPs IsNot Nothing Then
                    For k As Integer = 0 To HPCV.VatLieuPs.Length - 1
                        DoiPC = DoiPC Or DoiPCVua(HPCV.VatLieuPs(k), ToPC, AskIfNotHaveCapVua)
                    Next
                End If

                ' Example: with ToPC PC30, a name containing "PC40" has every occurrence replaced
                ' by "PC30". The name is saved only together with the VTs change.
                Dim TenCV As String = CVDataRow("TenCV")
                If ToPC = PCVuaEnum.PC30 Then
                    TenCV = TenCV.Replace("PC40", "PC30")
                Else
                    TenCV = TenCV.Replace("PC30", "PC40")
                End If

                ' Prices are recomputed for the site, base and average prices before the
                ' row is serialized. The name is written only when something changed.
                If DoiPC Then
                    HPCV.TinhGiaVLKC(mEnums.GiaEnum.GiaHT)
                    HPCV.TinhGiaVLKP(mEnums.GiaEnum.GiaHT)
                    HPCV.TinhGiaMayKhac(mEnums.GiaEnum.GiaHT)

                    HPCV.TinhGiaVLKC(mEnums.GiaEnum.GiaGoc)
                    HPCV.TinhGiaVLKP(mEnums.GiaEnum.GiaGoc)
                    HPCV.TinhGiaMayKhac(mEnums.GiaEnum.GiaGoc)

                    HPCV.TinhGiaVLKC(mEnums.GiaEnum.GiaTB)
                    HPCV.TinhGiaVLKP(mEnums.GiaEnum.GiaTB)
                    HPCV.TinhGiaMayKhac(mEnums.GiaEnum.GiaTB)

                    CVDataRow("VTs") = HPCV.ToStrX
                    CVDataRow("TenCV") = TenCV
                End If
                ' True means at least one item in either list was replaced.
                Return DoiPC

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cTLData.ChuyenDoiPC_CongTac2", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Toggles a code between its paired prefixes: B1 and B2, or C2 and C3. It returns "" for
        ''' anything that does not fit the pattern.
        ''' </summary>
        Private Function AutoGetCapVua(ByVal inMSPLV As String) As String
            Try
                ' Case and spaces are normalised first, so "b1 234" becomes "B1234" and then
                ' "B2234".
                inMSPLV = inMSPLV.ToUpper.Replace(" ", "")

                If inMSPLV = "" Then Return ""
                If inMSPLV.Length <> 5 Then Return ""

                Dim kq As String = ""
                ' The pattern is exactly five characters: B or C, then a digit from 1 to 3, then
                ' three digits from 1 to 7. Codes that fit but start with B3 or C1 match no branch
                ' below and yield "".
                If (inMSPLV(0) = "B" Or inMSPLV(0) = "C") AndAlso ("1" <= inMSPLV(1)) And (inMSPLV(1) <= "3") AndAlso ("1" <= inMSPLV(2)) And (inMSPLV(2) <= "7") AndAlso ("1" <= inMSPLV(3)) And (inMSPLV(3) <= "7") AndAlso ("1" <= inMSPLV(4)) And (inMSPLV(4) <= "7") Then
                    If inMSPLV.StartsWith("B1") Then
                        kq = inMSPLV.Replace("B1", "B2")
                    ElseIf inMSPLV.StartsWith("B2") Then
                        kq = inMSPLV.Replace("B2", "B1")

                    ElseIf inMSPLV.StartsWith("C2") Then
                        kq = inMSPLV.Replace("C2", "C3")
                    ElseIf inMSPLV.StartsWith("C3") Then
                        kq = inMSPLV.Replace("C3", "C2")
                    End If
                    Return kq
                Else
                    Return ""
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "AutoGetCapVua", "", Nothing)
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Every target other than PC30 is treated as PC40.
        ''' </summary>
        Private Function ChuyenDoiPC_MSPLV(ByVal MSPLV As String, ByVal ToPC As PCVuaEnum) As String
            If ToPC = PCVuaEnum.PC30 Then
                Return ChuyenDoiPC_MSPLV_ToPC30(MSPLV)
            Else
                Return ChuyenDoiPC_MSPLV_ToPC40(MSPLV)
            End If
        End Function

        ''' <summary>
        ''' Moves a code to its PC30 form: a B2 prefix becomes B1 and a C3 prefix becomes C2. Other
        ''' prefixes pass through unchanged.
        ''' </summary>
        Private Function ChuyenDoiPC_MSPLV_ToPC30(ByVal MSPLV As String) As String
            ChuyenDoiPC_MSPLV_ToPC30 = MSPLV

            If ChuyenDoiPC_MSPLV_ToPC30.StartsWith("B2") Then
                ChuyenDoiPC_MSPLV_ToPC30 = "B1" & MSPLV.Substring(2)
            ElseIf ChuyenDoiPC_MSPLV_ToPC30.StartsWith("C3") Then
                ChuyenDoiPC_MSPLV_ToPC30 = "C2" & MSPLV.Substring(2)
            End If

            ' Any PC30 or PC40 tag is removed rather than swapped, together with one trailing
            ' underscore. Example: "C3123_PC40" becomes "C2123_PC40", then "C2123".
            If ChuyenDoiPC_MSPLV_ToPC30.Contains("PC") Then
                ChuyenDoiPC_MSPLV_ToPC30 = ChuyenDoiPC_MSPLV_ToPC30.Replace("PC40", "")
                ChuyenDoiPC_MSPLV_ToPC30 = ChuyenDoiPC_MSPLV_ToPC30.Replace("PC30", "")
                If ChuyenDoiPC_MSPLV_ToPC30.EndsWith("_") Then
                    ChuyenDoiPC_MSPLV_ToPC30 = ChuyenDoiPC_MSPLV_ToPC30.Substring(0, ChuyenDoiPC_MSPLV_ToPC30.Length - 1)
                End If

            End If
        End Function

        ''' <summary>
        ''' Mirror of the PC30 conversion. For example, "B1456_PC30" becomes "B2456".
        ''' </summary>
        Private Function ChuyenDoiPC_MSPLV_ToPC40(ByVal MSPLV As String) As String
            ChuyenDoiPC_MSPLV_ToPC40 = MSPLV

            If ChuyenDoiPC_MSPLV_ToPC40.StartsWith("B1") Then
                ChuyenDoiPC_MSPLV_ToPC40 = "B2" & MSPLV.Substring(2)
            ElseIf ChuyenDoiPC_MSPLV_ToPC40.StartsWith("C2") Then
                ChuyenDoiPC_MSPLV_ToPC40 = "C3" & MSPLV.Substring(2)
            End If

            If ChuyenDoiPC_MSPLV_ToPC40.Contains("PC") Then
                ChuyenDoiPC_MSPLV_ToPC40 = ChuyenDoiPC_MSPLV_ToPC40.Replace("PC40", "")
                ChuyenDoiPC_MSPLV_ToPC40 = ChuyenDoiPC_MSPLV_ToPC40.Replace("PC30", "")
                If ChuyenDoiPC_MSPLV_ToPC40.EndsWith("_") Then
                    ChuyenDoiPC_MSPLV_ToPC40 = ChuyenDoiPC_MSPLV_ToPC40.Substring(0, ChuyenDoiPC_MSPLV_ToPC40.Length - 1)
                End If
            End If
        End Function

        ''' <summary>
        ''' Changes the unit in column 4 of a work row and rescales its prices, KL, KL detail rows
        ''' and norms so that price times KL stays the same. It returns False when the current unit
        ''' is empty or no positive conversion factor is available.
        ''' </summary>
        Friend Function DoiDonViTinh(ByVal CVDR As DataRow, ByVal NewDVTinh As String, _
                               Optional ByVal CoDoiDonVi As Boolean = True, Optional ByVal CoDoiDonGia As Boolean = True, _
                               Optional ByVal CoDoiKL As Boolean = True, Optional ByVal CoDoiDinhMuc As Boolean = True, Optional ByVal HSQuyDoi As Double = -1) As Boolean
            Try
                Dim RowIndex As Integer = CVDR("RowIndex")

                Dim DVTinh As String = MiraLio.Converts.GetCellValue(CVDR, 4, "", False)
                DVTinh = DVTinh.Trim
                If DVTinh = "" Then Return False
                ' A factor of zero or less from the caller means it is looked up from the old and
                ' new unit names.
                If HSQuyDoi <= 0 Then
                    HSQuyDoi = MiraLio.Converts.HSQuyDoiDonVi(DVTinh, NewDVTinh, 0, "")
                End If
                If HSQuyDoi <= 0 Then Return False

                ' Example: a factor of 1000 becomes 0.001. Prices and norms are multiplied by
                ' 0.001, while KL is multiplied by 1/0.001, which is 1000.
                HSQuyDoi = 1 / HSQuyDoi

                Dim DG1, DG2, DG3 As Double
                ' Columns 21 to 23 default to 1, and a zero becomes 1, so the divisions by DG
                ' below never divide by zero.
                DG1 = MiraLio.Converts.GetCellValue(CVDR, 21, 1, True)
                DG2 = MiraLio.Converts.GetCellValue(CVDR, 22, 1, True)
                DG3 = MiraLio.Converts.GetCellValue(CVDR, 23, 1, True)
                If DG1 = 0 Then DG1 = 1
                If DG2 = 0 Then DG2 = 1
                If DG3 = 0 Then DG3 = 1

                If CoDoiDonVi Then
                    ' When the cell holds serialized Range text containing sp_iCell, only its
                    ' Value is replaced and the rest of the cell data is kept.
                    Dim DVTinhF As String = CVDR(4)
                    If DVTinhF.Contains(BrameNix.ConstDefinition.sp_iCell) Then
                        Dim iC As New MiraLio.WelroVan.Range(1, 1, DVTinhF)
                        iC.Value = NewDVTinh
                        DVTinhF = iC.ToStrX
                    Else
                        DVTinhF = NewDVTinh
                    End If
                    CVDR(4) = DVTinhF
                End If

                If CoDoiDonGia Then
                    Dim DG As Double = 1
                    Dim ColStr As String = ""
                    ' Columns 13 and 14 pair with DG1 and letter V, column 15 with DG2 and W, and
                    ' column 16 with DG3 and X. Plain values are only scaled. Formulas starting
                    ' with "M" are written back unchanged.
                    For i As Integer = 13 To 16
                        Select Case i
                            Case 13, 14
                                DG = DG1
                                ColStr = "V"
                            Case 15
                                DG = DG2
                                ColStr = "W"
                            Case 16
                                DG = DG3
                                ColStr = "X"
                        End Select
                        Dim iC As New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(CVDR(i), ""))
                        Dim strF As String = iC.Formula
                        If strF.StartsWith("=") Then
                            strF = strF.Substring(1)
                            If strF = "" Then strF = "0"
                            If MiraLio.Checks.IsNumber(strF) Then
                                iC.Value = BrameNix.Converts.ToDbl(strF, 0) * HSQuyDoi
                                ' Example: the cell "=500" in column 13, with HSQuyDoi 0.001, DG1
                                ' 2 and RowIndex 9, gets Value 0.5 and formula "=0.25*V10". The
                                ' formula always refers to row RowIndex + 1 of the paired column.
                                iC.Formula = "=" & (BrameNix.Converts.ToDbl(iC.Value, 0) / DG) & "*" & ColStr & (RowIndex + 1)
                            ElseIf strF.Contains("*" & ColStr) Then
                                iC.Value = BrameNix.Converts.ToDbl(iC.Value, 0) * HSQuyDoi
                                iC.Formula = "=" & (BrameNix.Converts.ToDbl(iC.Value, 0) / DG) & "*" & ColStr & (RowIndex + 1)
                            ElseIf Not strF.StartsWith("M") Then
                                iC.Value = BrameNix.Converts.ToDbl(iC.Value, 0) * HSQuyDoi
                                iC.Formula = "=" & (BrameNix.Converts.ToDbl(iC.Value, 0) / DG) & "*" & ColStr & (RowIndex + 1)
                            End If
                        Else
                            iC.Value = BrameNix.Converts.ToDbl(iC.Value, 0) * HSQuyDoi
                        End If
                        CVDR(i) = iC.ToStrX
                    Next

                End If
                If CoDoiKL Then
                    ' KL is scaled by the original factor unless it is a SUM or an "M" formula.
                    ' Such a formula is kept, and the detail rows under the work row are rescaled
                    ' in the loop below.
                    Dim iC As New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(CVDR("KL"), ""))
                    Dim strF As String = iC.Formula
                    If Not strF.StartsWith("=SUM(") AndAlso Not strF.StartsWith("=M") Then
                        iC.Value = BrameNix.Converts.ToDbl(iC.Value, 0) * (1 / HSQuyDoi)
                    End If
                    CVDR("KL") = iC.ToStrX
                    ' The loop walks the rows after the work row and stops at the first row with a
                    ' non-empty MSCV. Rows that are missing are skipped.
                    For r As Integer = RowIndex + 1 To Me.LastRowIndex
                        Dim _CVDR As DataRow = Me(r)
                        If _CVDR Is Nothing Then Continue For
                        strF = BrameNix.Converts.ToStr(_CVDR("MSCV"), "").Trim
                        If strF <> "" Then Exit For
                        strF = BrameNix.Converts.ToStr(_CVDR("TenCV"), "").Trim
                        ' A detail row whose text holds an expression gets it wrapped and
                        ' simplified. Example: "2*3" with HSQuyDoi 0.001 becomes "(2*3)/0.001"
                        ' before RutGonBieuThuc runs.
                        Dim DGKL As New cDienGiaiKL(strF)
                        If DGKL.CoDGKL Then
                            DGKL.BieuThuc = "(" & DGKL.BieuThuc & ")/" & HSQuyDoi
                            DGKL.BieuThuc = mMath.RutGonBieuThuc(DGKL.BieuThuc)
                            _CVDR("TenCV") = DGKL.DienGiaiStr
                        End If
                    Next
                End If

                If CoDoiDinhMuc Then
                    ' Norms of every item type are multiplied by HSQuyDoi. The VLKC and MayKhac
                    ' prices are then recomputed for the GiaHT, GiaGoc and GiaTB price kinds
                    ' before VTs is rewritten.
                    Dim strDM As String = BrameNix.Converts.ToStr(CVDR("VTs"), "")
                    If strDM <> "" Then
                        Dim HPCV As New cHPCV(strDM)
                        With HPCV
                            .NhanDinhMucVoiSo(HSQuyDoi, mEnums.LoaiHPEnum.All, True)
                            .TinhGiaVLKC(mEnums.GiaEnum.GiaHT)
                            .TinhGiaVLKC(mEnums.GiaEnum.GiaGoc)
                            .TinhGiaVLKC(mEnums.GiaEnum.GiaTB)

                            .TinhGiaMayKhac(mEnums.GiaEnum.GiaHT)
                            .TinhGiaMayKhac(mEnums.GiaEnum.GiaGoc)
                            .TinhGiaMayKhac(mEnums.GiaEnum.GiaTB)
                            CVDR("VTs") = .ToStrX
                        End With
                    End If
                End If

                ' Reaching the end returns True, whichever optional parts were switched off.
                Return True

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cTLData.DoiDonViTinh", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds column 12 of the work row returned by GetPrevCV as a SUM over its detail rows.
        ''' Errors return False without being reported.
        ''' </summary>
        Public Function DatLaiCongThucSUMKhoiLuong(ByVal RowIndex As Integer, Optional ByVal KiemTraCoDGKLMoiDat As Boolean = False, Optional ByVal BatBuocNeuCoDGKL As Boolean = False) As Boolean
            Try
                Dim MSCV As String
                Dim CurCVDR As DataRow = GetPrevCV(RowIndex)
                If CurCVDR Is Nothing Then Return False

                Dim NextCVDR As DataRow = Nothing
                Dim LastRowIndexSUM As Integer = Me.LastRowIndex
                ' The scan finds the first row after RowIndex whose MSCV is non-empty or "Ñ". If
                ' the scan ends without a match, NextCVDR holds the last row, which may be
                ' Nothing.
                For r As Integer = RowIndex + 1 To LastRowIndexSUM
                    NextCVDR = Me(r)
                    If NextCVDR IsNot Nothing Then
                        MSCV = NextCVDR("MSCV")
                        If MSCV = "Ñ" Or MSCV <> "" Then
                            Exit For
                        End If
                    End If
                Next

                Dim RowStart As Integer, RowEnd As Integer

                'xác định hàng đầu tiên được SUM 
                Dim bo As Boolean = False
                ' With no row at the end of the scan, the range runs from the row after the work
                ' row to the last row.
                If NextCVDR Is Nothing Then
                    RowStart = CurCVDR("RowIndex") + 1
                    RowEnd = LastRowIndexSUM
                    bo = True
                Else
                    MSCV = NextCVDR("MSCV")
                    bo = MSCV = "Ñ" Or MSCV <> ""
                    ' A plain detail row that is also the last row closes the range and is
                    ' included in it. In any other case bo stays False and no formula is written.
                    If Not bo Then bo = NextCVDR("RowIndex") = LastRowIndexSUM
                    If bo Then
                        RowStart = CurCVDR("RowIndex") + 1
                        RowEnd = NextCVDR("RowIndex")
                        ' The boundary row is excluded only when it is a work row or a marker row.
                        If MSCV = "Ñ" Or MSCV <> "" Then
                            RowEnd -= 1
                        End If
                    End If
                End If

                ' Example: a work row at 5, detail rows 6 to 8 and the next work row at 9 give
                ' RowStart 6 and RowEnd 8.
                If bo AndAlso RowEnd >= RowStart Then
                    Dim DoChiTiet As Boolean = False
                    Me.TinhLaiCongThucDGKL("(RowIndex>=" & RowStart & ")AND(RowIndex<=" & RowEnd & ")", DoChiTiet)
                    If DoChiTiet Then
                        ' Continuing the example, this produces "SUM(L7:L9)", with references
                        ' shifted by one from RowIndex. It is written only if DoChiTiet is True
                        ' after TinhLaiCongThucDGKL returns.
                        MSCV = "SUM(L" & (RowStart + 1) & ":L" & (RowEnd + 1) & ")"
                        MSCV = Me.roundKLFormula(MSCV)
                        CurCVDR(12) = MSCV
                    End If
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function updateColKLuong() As Boolean
            Try
                ' Every row with a non-empty MSCV is included, "Ñ" markers as well, in RowIndex
                ' order. The results of the individual calls are ignored.
                Dim CVDRs() As DataRow = _Data.Select("MSCV<>''", "RowIndex")

                If CVDRs Is Nothing OrElse CVDRs.Length = 0 Then Return True
                For i As Integer = 0 To CVDRs.Length - 1
                    Me.DatLaiCongThucSUMKhoiLuong(CVDRs(i)("RowIndex"), False, False)
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function roundKLFormula(ByVal s As String) As String
            ' AppMain.MyCT must be set. With rounding on and Round_KL 2, "SUM(L7:L9)" becomes
            ' "=ROUND(SUM(L7:L9);2)"; otherwise it becomes "=SUM(L7:L9)".
            If AppMain.MyCT.IsRound Then
                s = "=ROUND(" & s & ";" & AppMain.MyCT.Round_KL & ")"
            Else
                s = "=" & s
            End If
            Return s
        End Function
    End Class

End Namespace
