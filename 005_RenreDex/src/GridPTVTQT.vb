' Builds the cost breakdown rows for one work item in a grid backed by a DataTable, where each
' cell holds a cached value joined by sp_iCell to a spreadsheet formula. WriteVL_VLp_NC_M appends
' a category header row, then one row per resource or per expanded sub-resource, and then gives
' the header SUM formulas over those rows. Row indexes in _Data are zero-based, while the formulas
' refer to index plus one.
Imports ElriNia
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports SpreadsheetGear
Imports MiraLio

Partial Public Class GridPTVTQT
    Inherits UserControl

    ''' <summary>
    ''' Table the rows are appended to; the row at index r is addressed as sheet row r + 1 in the
    ''' formulas built here.
    ''' </summary>
    Private _Data As DataTable
    ''' <summary>
    ''' Viết hao phí vào excel
    ''' </summary>
    ''' <param name="CVRowIndex">Dòng công việc</param>
    ''' <param name="TLRowIndex">Dòng tiên lượng</param>
    Private Function WriteVL_VLp_NC_M(ByVal VTs() As cHP, ByVal LoaiHP As String, ByVal KhoiLuongThiCong As Double, _
                                      ByVal HeSo As Double, ByVal CVRowIndex As Integer, _
                                      ByVal TLRowIndex As Integer) As Boolean
        ' A null array returns False. Any other array returns True, even an empty one, and a known
        ' category still gets its header row.
        If VTs Is Nothing Then Return False
        ' RI is the header row's index, and r moves forward once per appended row, so after the
        ' loop r is one past the last child. For example, LastRowIndex 9 puts the header at index
        ' 10, which is sheet row 11.
        Dim RI As Integer = LastRowIndex + 1
        Dim r As Integer = RI
        ' The header's parent link points to the work row CVRowIndex, while the child rows written
        ' below link to RI instead.
        Select Case LoaiHP
            Case "VL"
                _Data.Rows.Add(NewRowArr("", 0, "VL", "Vật liệu", "", 0, 0, "", 0, 0, _
                                        0, 0, 0, 0, 0, 0, 0, 0, _
                                        0, LoaiHP, r, 0, -1, "0|TRUE|" & CVRowIndex, ""))
            Case "VLP"
                _Data.Rows.Add(NewRowArr("", 0, "VL", "Vật liệu phụ", "", 0, 0, "", 0, 0, _
                                       0, 0, 0, 0, 0, 0, 0, 0, _
                                       0, LoaiHP, r, 0, -1, "0|TRUE|" & CVRowIndex, ""))
            Case "NC"
                _Data.Rows.Add(NewRowArr("", 0, "NC", "Nhân công", "", 0, 0, "", 0, 0, _
                                      0, 0, 0, 0, 0, 0, 0, 0, _
                                      0, LoaiHP, r, 0, -1, "0|TRUE|" & CVRowIndex, ""))
            Case "M"
                _Data.Rows.Add(NewRowArr("", 0, "M", "Máy thi công", "", 0, 0, "", 0, 0, _
                                     0, 0, 0, 0, 0, 0, 0, 0, _
                                     0, LoaiHP, r, 0, -1, "0|TRUE|" & CVRowIndex, ""))
        End Select
        r += 1
        Dim KhoiLuong As Double
        Dim KhoiLuongHT As Double
        Dim TTGiaTB As Double = 0
        Dim _GiaGoc As Double = 0
        Dim _GiaHT As Double = 0
        ' Template for the money columns: quantity in G times coefficient in H times the price
        ' column, so K, M and Q hold G*H*J, G*H*L and G*H*P.
        Dim VlF As String = "=PRODUCT(G[Row]; H[Row]; [Col][Row])"
        ' The coefficient cell reads the 'Tiên lượng' sheet at row TLRowIndex + 1, using column V
        ' for both material kinds, W for labour and X for machines.
        Dim KLCol As String = "V"
        If LoaiHP = "NC" Then
            KLCol = "W"
        ElseIf LoaiHP = "M" Then
            KLCol = "X"
        End If
        Dim CoPhanTich_VLKhac As Boolean = AppMain.MyGD.CoPhanTich_VLKhac
        Dim CoPhanTich_MayKhac As Boolean = AppMain.MyGD.CoPhanTich_MayKhac
        For i As Integer = 0 To VTs.Length - 1
            Dim vt As cHP = VTs(i)
            ' A resource that shows its components is expanded instead of written itself, and each
            ' sub-row's quantity is the parent quantity times the component quantity, e.g. 2 × 0.5
            ' gives 1.
            If vt.HienThiChiTietThanhPhan(True) And vt.HP IsNot Nothing Then
                For j As Integer = 0 To vt.HP.Length - 1
                    KhoiLuong = ToDbl(vt.KL * vt.HP(j).KL)
                    ' The executed quantity also multiplies by the work item's quantity, matching
                    ' PRODUCT(F of the work row; G; H), but the running totals leave that factor
                    ' out.
                    KhoiLuongHT = KhoiLuongThiCong * KhoiLuong * HeSo
                    _GiaGoc += KhoiLuong * HeSo * vt.HP(j).GiaGoc
                    TTGiaTB += KhoiLuong * HeSo * vt.HP(j).GiaTB
                    _GiaHT += KhoiLuong * HeSo * vt.HP(j).GiaHT
                    _Data.Rows.Add(NewRowArr("", 0, vt.HP(j).MSVT, vt.HP(j).TenVT, vt.HP(j).DVTinh, 0, KhoiLuong, _
                               (HeSo & sp_iCell & "='Tiên lượng'!" & KLCol & (TLRowIndex + 1)), _
                               (KhoiLuongHT & sp_iCell & "=PRODUCT(F" & (CVRowIndex + 1) & "; G" & (r + 1) & "; H" & (r + 1) & ")"), _
                               vt.HP(j).GiaGoc, (KhoiLuong * HeSo * vt.HP(j).GiaGoc & sp_iCell & VlF.Replace("[Row]", r + 1).Replace("[Col]", "J")), _
                               vt.HP(j).GiaTB, (KhoiLuong * HeSo * vt.HP(j).GiaTB & sp_iCell & VlF.Replace("[Row]", r + 1).Replace("[Col]", "L")), _
                               0, 0, vt.HP(j).GiaHT, (KhoiLuong * HeSo * vt.HP(j).GiaHT & sp_iCell & VlF.Replace("[Row]", r + 1).Replace("[Col]", "P")), 0, 0, LoaiHP, r, 0, -1, "0|TRUE|" & RI, ""))
                    r += 1
                Next
            ElseIf vt.MSVT = "ZV999" AndAlso CoPhanTich_VLKhac = False Then
            ElseIf vt.MSVT = "ZM999" AndAlso CoPhanTich_MayKhac = False Then
            Else
                ' Reached for resources that are not expanded; the catch-all codes ZV999 and ZM999
                ' are skipped above unless the matching analysis option is on.
                KhoiLuong = ToDbl(vt.KL)
                KhoiLuongHT = KhoiLuongThiCong * KhoiLuong * HeSo
                _GiaGoc += KhoiLuong * HeSo * vt.GiaGoc
                TTGiaTB += KhoiLuong * HeSo * vt.GiaTB
                _GiaHT += KhoiLuong * HeSo * vt.GiaHT
                _Data.Rows.Add(NewRowArr("", 0, vt.MSVT, vt.TenVT, vt.DVTinh, 0, KhoiLuong, _
                               (HeSo & sp_iCell & "='Tiên lượng'!" & KLCol & (TLRowIndex + 1)), _
                               (KhoiLuongHT & sp_iCell & "=PRODUCT(F" & (CVRowIndex + 1) & "; G" & (r + 1) & "; H" & (r + 1) & ")"), _
                               vt.GiaGoc, (KhoiLuong * HeSo * vt.GiaGoc & sp_iCell & VlF.Replace("[Row]", r + 1).Replace("[Col]", "J")), _
                               vt.GiaTB, (KhoiLuong * HeSo * vt.GiaTB & sp_iCell & VlF.Replace("[Row]", r + 1).Replace("[Col]", "L")), _
                               0, 0, vt.GiaHT, (KhoiLuong * HeSo * vt.GiaHT & sp_iCell & VlF.Replace("[Row]", r + 1).Replace("[Col]", "P")), 0, 0, LoaiHP, r, 0, -1, "0|TRUE|" & RI, ""))
                r += 1
            End If
            vt = Nothing
        Next

        ' Totals are written only when at least one child row exists. With RI 10 and two children
        ' at 11 and 12, r is 13 and the formulas become SUM(K12:K13), and the same for M and Q.
        If r > RI + 1 Then
            DataRow(RI)("TTGiaGoc") = _GiaGoc & sp_iCell & "=SUM(K" & (RI + 2) & ":K" & r & ")"
            DataRow(RI)("TTGiaTB") = TTGiaTB & sp_iCell & "=SUM(M" & (RI + 2) & ":M" & r & ")"
            DataRow(RI)("TTGiaHT") = _GiaHT & sp_iCell & "=SUM(Q" & (RI + 2) & ":Q" & r & ")"
        End If
        Return True
    End Function
End Class
