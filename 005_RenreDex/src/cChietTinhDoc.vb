' Builds the cost-analysis rows for one cost group (VL, VLP, NC or M) in the _Data table. Each
' amount cell holds a computed value and a spreadsheet formula joined by sp_iCell.
' WriteVL_VLp_NC_M writes a group header row, then one row per item or per item component, and
' keeps the group total in GiaTTVl. It then passes the current row index and formula strings to
' Write_BuGiaCM and Write_HesoVT; which of the two runs first depends on the group and on
' NhanHeSoTruocBuGia. The header row is written with a zero amount first and overwritten at the
' end, once the total formula is known.
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports ElriNia

''' <summary>
''' cChietTinhDoc mở rộng với giá DFT
''' </summary>
Partial Public Class cChietTinhDoc
    Inherits cBaseChietTinh

    ''' <summary>
    ''' Row index where the ZM999 item's rows start. It is set only when that item is let through;
    ''' otherwise it keeps its earlier value.
    ''' </summary>
    Private MayKhacRowIndex As Integer ' hàng chứa máy khác
    ''' <summary>
    ''' KL of that same ZM999 item, captured together with MayKhacRowIndex.
    ''' </summary>
    Private DinhMucMayKhac As Double

    Private Function WriteVL_VLp_NC_M(ByVal VTs() As cHP, ByVal DonGia As Double, ByVal LoaiHP As String, ByVal HeSo As Double, ByVal CVRowIndex As Integer, ByVal hsBuGia As Double, ByVal hsRieng As Double, ByVal hsPhuCap As Double) As Double
        Dim MTC As String, MTP As String
        Dim SCM As String()
        Dim sBuGia As String
        Dim May As cHP
        Dim GiaVT As Double, AddressGiaVT As String
        Dim HeSoVT As Double
        Dim ThanhTien As String
        Dim ThanhTien_TT As String
        Dim GiaTTVl As Double

        Dim JThanhTien_BuGia As String ' ThanhTien config bù giá Javascript
        Dim JThanhTien_BuGiaNC As String ' ThanhTien config bù giá Nhân công Javascrip
        Dim JThanhTien_BuGiaNL As String ' ThanhTien config bù giá Nguyeen liệu Javascipt
        Dim GiaTri_BuGia, GiaTri_BuGiaNC, GiaTri_BuGiaNL As Double ' dùng giá trị của vật tư để 

        ' vrowI stays on the group header; rowI moves past every added row so later formulas point
        ' at the right spreadsheet row.
        Dim vrowI As Integer = LastRowIndex + 1
        Dim rowI As Integer = vrowI

        ' With no item list, the group is priced from DonGia alone. A header row's formula points
        ' at the next row (=J of rowI + 2), and one detail line has quantity 1, price DonGia and
        ' coefficient HeSo. Example: DonGia 200,000 and HeSo 1.1 give a header and a detail line
        ' both valued 220,000.
        If VTs Is Nothing Then
            ' A zero DonGia writes no rows, and the branch returns 0.
            If DonGia <> 0 Then
                Select Case LoaiHP
                    Case "VL"
                        _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu", LoaiHP, "", "", "", DonGia * HeSo & sp_iCell & "=J" & (rowI + 2), "", "NhomVLC", rowI, 0, "", ""))
                        rowI += 1
                        _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu theo đơn giá", LoaiHP, 1, DonGia, HeSo, DonGia * HeSo & sp_iCell & "=PRODUCT(G" & (rowI + 1) & ";H" & (rowI + 1) & ";I" & (rowI + 1) & ")", "", "VL", rowI, 0, "", ""))
                    Case "VLP"
                        _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu phụ", LoaiHP, "", "", "", DonGia * HeSo & sp_iCell & "=J" & (rowI + 2), "", "NhomVLP", rowI, 0, "", ""))
                        rowI += 1
                        _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu phụ theo đơn giá", LoaiHP, 1, DonGia, HeSo, DonGia * HeSo & sp_iCell & "=PRODUCT(G" & (rowI + 1) & ";H" & (rowI + 1) & ";I" & (rowI + 1) & ")", "", "VL", rowI, 0, "", ""))
                    Case "NC"
                        _Data.Rows.Add(NewRowArr("", "", "", "", "Nhân công", LoaiHP, "", "", "", DonGia * HeSo & sp_iCell & "=J" & (rowI + 2), "", "NhomNC", rowI, 0, "", ""))
                        rowI += 1
                        _Data.Rows.Add(NewRowArr("", "", "", "", "Nhân công theo đơn giá", LoaiHP, 1, DonGia, HeSo, DonGia * HeSo & sp_iCell & "=PRODUCT(G" & (rowI + 1) & ";H" & (rowI + 1) & ";I" & (rowI + 1) & ")", "", "NC", rowI, 0, "", ""))
                    Case "M"
                        _Data.Rows.Add(NewRowArr("", "", "", "", "Máy thi công", LoaiHP, "", "", "", DonGia * HeSo & sp_iCell & "=J" & (rowI + 2), "", "NhomM", rowI, 0, "", ""))
                        rowI += 1
                        _Data.Rows.Add(NewRowArr("", "", "", "", "Máy thi công theo đơn giá", LoaiHP, 1, DonGia, HeSo, DonGia * HeSo & sp_iCell & "=PRODUCT(G" & (rowI + 1) & ";H" & (rowI + 1) & ";I" & (rowI + 1) & ")", "", "M", rowI, 0, "", ""))
                End Select
                rowI += 1
            End If
            Return DonGia * HeSo
        End If

        ' MTC prefixes each item name with a dash; MTP is only handed on to Write_BuGiaCM.
        MTC = " - " : MTP = "    + "
        Select Case LoaiHP
            ' The amount 0 is a placeholder; the last step replaces it through Me(vrowI) with the
            ' final total and formula.
            Case "VL" : _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu", LoaiHP, "", "", "", 0, "", "NhomVLC", rowI, 0, "", ""))
            Case "VLP" : _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu phụ", LoaiHP, "", "", "", 0, "", "NhomVLP", rowI, 0, "", ""))
            Case "NC" : _Data.Rows.Add(NewRowArr("", "", "", "", "Nhân công", LoaiHP, "", "", "", 0, "", "NhomNC", rowI, 0, "", ""))
            Case "M" : _Data.Rows.Add(NewRowArr("", "", "", "", "Máy thi công", LoaiHP, "", "", "", 0, "", "NhomM", rowI, 0, "", ""))
        End Select

        rowI += 1
        ' GiaTTVl is the running group total. The Z...999 percentage lines below read it, so they
        ' only see rows added before them.
        GiaTTVl = 0

        ' Machine price-adjustment totals and formula fragments. For other groups they stay zero
        ' and empty, and they are still passed to Write_BuGiaCM.
        GiaTri_BuGia = 0 : GiaTri_BuGiaNC = 0 : GiaTri_BuGiaNL = 0
        JThanhTien_BuGia = ""
        JThanhTien_BuGiaNC = "" : JThanhTien_BuGiaNL = ""

        ' Read once before the loop. When a flag is false, every item coded ZV999 or ZM999
        ' respectively is skipped and writes no row.
        Dim CoPhanTich_VLKhac As Boolean = hmOrgd.CoPhanTich_VLKhac
        Dim CoPhanTich_MayKhac As Boolean = hmOrgd.CoPhanTich_MayKhac

        For i As Integer = 0 To VTs.Length - 1
            With VTs(i)
                ' nếu không đươc phép đưa vật tư khác thì bỏ qua
                If .MSVT.ToUpper = "ZV999" Then
                    If Not CoPhanTich_VLKhac Then Continue For
                ElseIf .MSVT.ToUpper = "ZM999" Then
                    If Not CoPhanTich_MayKhac Then Continue For
                    MayKhacRowIndex = rowI
                    DinhMucMayKhac = .KL
                End If

                ' When the item is shown by its components, one row is written per component
                ' instead of one for the item. The quantity is item KL times component KL.
                ' Example: item KL 2, component KL 0.5, price 10,000 and HeSo 1 add 10,000 to
                ' GiaTTVl.
                If .HienThiChiTietThanhPhan(True) And (.HP IsNot Nothing) Then
                    ' tinh vat tu nc may đang ở mức thành phân chi tiết
                    For k As Integer = 0 To .HP.Length - 1
                        GiaVT = .HP(k).Gia(GiaVTTheo)
                        AddressGiaVT = .HP(k).AddressGia(GiaVTTheo)
                        GiaTTVl += HeSo * .KL * .HP(k).KL * GiaVT

                        ThanhTien = "=PRODUCT(G" + (rowI + 1).ToString() + "; H" + (rowI + 1).ToString() + "; I" + (rowI + 1).ToString() + ")"

                        ' The code column comes from MapFileMaMayTT.GetMaTT, using the component
                        ' code and the current work item's MaMayTheoTT setting.
                        _Data.Rows.Add(NewRowArr("", "", "", MapFileMaMayTT.GetMaTT(.HP(k).MSVT, AppMain.CurentHM.MaMayTheoTT), MTC & .HP(k).TenVT, .HP(k).DVTinh, .KL * .HP(k).KL, GiaVT & sp_iCell & AddressGiaVT, HeSo, HeSo * .KL * .HP(k).TTGiaHT & sp_iCell & ThanhTien, "", "VT", rowI, 0, "", ""))
                        rowI += 1
                    Next
                Else
                    ' Price and its cell address are both chosen by GiaVTTheo; for machines they
                    ' may be replaced below.
                    GiaVT = .Gia(GiaVTTheo)
                    AddressGiaVT = .AddressGia(GiaVTTheo)
                    If LoaiHP = "M" Then
                        ' The key joins code, name, unit and base price with "<>". Machines that
                        ' differ in any of these are looked up as separate entries of hmOrgd.Mays.
                        Dim x As String = .MSVT & "<>" & .TenVT & "<>" & .DVTinh & "<>" & .GiaGoc
                        If hmOrgd.Mays.ContainsKey(x) Then
                            May = CType(hmOrgd.Mays.Item(x), cHP)
                            ' bu gia can ngu
                            sBuGia = May.Properties.Item("BuGiaNG", "", True)
                            If sBuGia <> "" Then
                                SCM = Split(sBuGia, ";")
                                GiaTri_BuGia += .KL * Converts.ToDbl(SCM(0), 0)
                                JThanhTien_BuGia = JThanhTien_BuGia + "+PRODUCT(G" + (rowI + 1).ToString() + "; I" + (rowI + 1).ToString() + "; 'Giá ca máy'!K" + CStr(CDbl(SCM(1)) + 1) + ")"
                            End If
                            ' Same scheme for BuGiaNC, using column L of the machine-price sheet.
                            sBuGia = May.Properties.Item("BuGiaNC", "", True)
                            If sBuGia <> "" Then
                                SCM = Split(sBuGia, ";")
                                GiaTri_BuGiaNC += .KL * Converts.ToDbl(SCM(0), 0)
                                JThanhTien_BuGiaNC = JThanhTien_BuGiaNC + "+PRODUCT(G" + (rowI + 1).ToString() + "; I" + (rowI + 1).ToString() + "; 'Giá ca máy'!L" + CStr(CDbl(SCM(1)) + 1) + ")"
                            End If
                            ' Same scheme for BuGiaNL, using column M.
                            sBuGia = May.Properties.Item("BuGiaNL", "", True)
                            If sBuGia <> "" Then
                                SCM = Split(sBuGia, ";")
                                GiaTri_BuGiaNL += .KL * Converts.ToDbl(SCM(0), 0)
                                JThanhTien_BuGiaNL = JThanhTien_BuGiaNL + "+PRODUCT(G" + (rowI + 1).ToString() + "; I" + (rowI + 1).ToString() + "; 'Giá ca máy'!M" + CStr(CDbl(SCM(1)) + 1) + ")"
                            End If
                        End If
                        ' Applies only when CoPhanTichBuGia is on and prices follow GiaTB. In
                        ' adjustment mode the average price is kept, but the cell links to the
                        ' GiaGoc address.
                        If hmOrgd.CachTinhGiaMay = BrameNix.mEnums.CachTinhGiaMayEnum.TinhTheoBuGia And CoPhanTichBuGia Then
                            If GiaVTTheo = BrameNix.mEnums.GiaEnum.GiaTB Then
                                GiaVT = .GiaTB
                                AddressGiaVT = .AddressGia(BrameNix.mEnums.GiaEnum.GiaGoc)
                            End If

                        ElseIf hmOrgd.CachTinhGiaMay = BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSoVaBuGia And CoPhanTichBuGia Then
                            ' In coefficient-and-adjustment mode the price is GiaTB times HSGiaTB.
                            ' The address is cleared, so the price cell carries only the value.
                            If GiaVTTheo = BrameNix.mEnums.GiaEnum.GiaTB Then
                                GiaVT = .GiaTB * .HSGiaTB
                                AddressGiaVT = ""
                            End If
                        End If
                    End If
                    ' Codes shaped Z...999 are percentage lines: the coefficient is 1 and the unit
                    ' price is 1% of the total reached so far, so KL acts as the percentage.
                    ' Example: a running total of 50,000 and KL 2 give price 500 and amount 1,000.
                    If .MSVT.StartsWith("Z") And .MSVT.EndsWith("999") Then
                        HeSoVT = 1
                        GiaVT = GiaTTVl / 100  'TyLeAn
                    Else
                        HeSoVT = HeSo
                    End If
                    ' Every item row adds to the running total, including percentage lines, so a
                    ' later percentage line also covers earlier ones.
                    GiaTTVl += HeSoVT * .KL * GiaVT

                    ThanhTien = "=PRODUCT(G" + (rowI + 1).ToString() + "; H" + (rowI + 1).ToString() + "; I" + (rowI + 1).ToString() + ")"
                    ' The value part, HeSoVT * KL * GiaVT, is the same amount just added to
                    ' GiaTTVl.
                    _Data.Rows.Add(NewRowArr("", "", "", MapFileMaMayTT.GetMaTT(.MSVT, AppMain.CurentHM.MaMayTheoTT), MTC & .TenVT, .DVTinh, .KL, GiaVT & sp_iCell & AddressGiaVT, HeSoVT, HeSoVT * .KL * GiaVT & sp_iCell & ThanhTien, "", "VT", rowI, 0, "", ""))
                    rowI += 1
                End If
            End With
        Next
#Region "BÙ GIÁ M= kl*(G-Go) "
        ' nếu là ở là vt m tinh mục .JThanhTienBuGia
        ThanhTien = "=SUM(J" & (vrowI + 2) & ":J" & (rowI) & ")"
        ' The detail rows run from spreadsheet row vrowI + 2 (the first after the header) to rowI
        ' (the last written). ThanhTien_TT starts as the same sum, and both are handed to the
        ' helpers.
        ThanhTien_TT = ThanhTien
        If LoaiHP = "M" Then
            ' For machines, when coefficients come before adjustments and any of hsRM, hsBGM or
            ' hsKVM differs from 1, coefficient rows are written first and adjustment rows after.
            ' Otherwise the order is reversed.
            If NhanHeSoTruocBuGia And (hsRM <> 1 Or hsBGM <> 1 Or hsKVM <> 1) Then
                ' them he so vat tu
                ' tinh HSVT cho m
                Write_HesoVT(hsBuGia, hsRieng, hsPhuCap, GiaTTVl, ThanhTien, ThanhTien_TT, rowI, LoaiHP, MTC)
                ' The group total now points at the last row reached after Write_HesoVT.
                ThanhTien = "=J" & rowI
                ' lrowI marks where adjustment rows would begin. Comparing rowI with it afterwards
                ' tells whether Write_BuGiaCM added rows.
                Dim lrowI As Integer = rowI
                Write_BuGiaCM(LoaiHP, MTC, MTP, rowI, GiaTTVl, GiaTri_BuGia, GiaTri_BuGiaNC, GiaTri_BuGiaNL, JThanhTien_BuGia, JThanhTien_BuGiaNC, JThanhTien_BuGiaNL, HeSo)
                ' co vt
                If rowI > lrowI Then
                    ' When there are adjustment rows, the first of them (spreadsheet row lrowI +
                    ' 1) joins the total. ThanhTien_TT keeps a trailing plus.
                    ThanhTien_TT = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI + 1) & ")+"
                    ThanhTien = ThanhTien & "+J" & (lrowI + 1)
                End If
                ' If hsBuGia, hsRieng and hsPhuCap are all 1, the total is rewritten as a plain
                ' SUM of the detail rows. That SUM is extended to the first adjustment row when
                ' one exists.
                If hsBuGia = 1 And hsRieng = 1 And hsPhuCap = 1 Then
                    ' thay hết
                    If rowI = lrowI Then
                        ThanhTien = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI) & ")"
                    Else
                        ThanhTien = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI + 1) & ")"
                    End If
                End If
            Else
                ' ko nhan hsvt truoc bu gia
                Dim lrowI As Integer = rowI
                Write_BuGiaCM(LoaiHP, MTC, MTP, rowI, GiaTTVl, GiaTri_BuGia, GiaTri_BuGiaNC, GiaTri_BuGiaNL, JThanhTien_BuGia, JThanhTien_BuGiaNC, JThanhTien_BuGiaNL, HeSo)
                ' co vt
                If rowI > lrowI Then
                    ' Adjustments come first here. The sum is widened by one row to take in the
                    ' first adjustment row, and Write_HesoVT receives that formula.
                    ThanhTien_TT = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI + 1) & ")"
                    ThanhTien = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI + 1) & ")"
                Else
                    ' With no adjustment rows, the plain detail sum is used.
                    ThanhTien = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI) & ")"
                End If

                ' tinh HSVT cho m
                Write_HesoVT(hsBuGia, hsRieng, hsPhuCap, GiaTTVl, ThanhTien, ThanhTien_TT, rowI, LoaiHP, MTC)

                ' Same all-ones rule as above: a plain SUM replaces whatever formula Write_HesoVT
                ' left.
                If hsBuGia = 1 And hsRieng = 1 And hsPhuCap = 1 Then
                    ' thay hết
                    If rowI = lrowI Then
                        ThanhTien = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI) & ")"
                    Else
                        ThanhTien = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI + 1) & ")"
                    End If
                End If
            End If

        Else
            ' ko phải m 
            Dim lrowI As Integer = rowI
            ' Groups other than M always write adjustment rows before coefficient rows, with the
            ' same formulas as the machine case.
            Write_BuGiaCM(LoaiHP, MTC, MTP, rowI, GiaTTVl, GiaTri_BuGia, GiaTri_BuGiaNC, GiaTri_BuGiaNL, JThanhTien_BuGia, JThanhTien_BuGiaNC, JThanhTien_BuGiaNL, HeSo)
            ' co vt
            If rowI > lrowI Then
                ThanhTien_TT = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI + 1) & ")"
                ThanhTien = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI + 1) & ")"
            Else
                ThanhTien = "=SUM(J" & (vrowI + 2) & ":J" & (lrowI) & ")"
            End If

            Write_HesoVT(hsBuGia, hsRieng, hsPhuCap, GiaTTVl, ThanhTien, ThanhTien_TT, rowI, LoaiHP, MTC)
        End If

        ' Fills the header placeholder with GiaTTVl as it stands after the helper calls, joined to
        ' the chosen total formula.
        Me(vrowI).Item("ThanhTien") = GiaTTVl & sp_iCell & ThanhTien
        ' The returned total equals the value written into the header row.
        Return GiaTTVl
#End Region
    End Function

End Class
