' Writes the price-adjustment (bù giá) rows for a machine cost line into the _Data detail table of
' this cost breakdown. Write_BuGiaCM reads class-level fields for the current work code, the
' current row and an "other machine" row, norm and flag. It uses them to add an extra difference
' term taken from the THM sheet. Each added row carries a numeric value and a spreadsheet formula
' joined by sp_iCell. The caller's RowIndex and TongTien are advanced by reference so the rows it
' writes next follow on.
Imports System.Windows.Forms
Imports MiraLio
Imports SpreadsheetGear
Imports BrameNix.DinhDang
Imports BrameNix
Imports BrameNix.mEnums
Imports BrameNix.ConstDefinition

Partial Public Class cChietTinhTheoTHKPHM
    Inherits cBaseChietTinh

#Region "Declare"
    ''' <summary>
    ''' Together with CurDongTL this forms the lookup key "CurDongTL&gt;CurMSCV" into
    ''' hmOrgd.THM_CLGiaMayKhac.
    ''' </summary>
    Dim CurMSCV As String
    Dim CurDongTL As Integer
    ''' <summary>
    ''' Zero-based row of the other-machine line; formulas address it as G(MayKhacRowIndex+1), and a
    ''' value of zero or less turns the extra term off.
    ''' </summary>
    Dim MayKhacRowIndex As Integer
    Dim DinhMucMayKhac As Double
    ''' <summary>
    ''' The other-machine lookup runs only when this is True and MayKhacRowIndex is positive.
    ''' </summary>
    Dim CoBuMayKhac As Boolean
#End Region

#Region "Ghi Html chi tiết"

    ''' <summary>
    ''' Adds either one adjustment row or a header row plus one child row per enabled component,
    ''' depending on how many of the three hmOrgd flags are set. RowIndex rises by one per added
    ''' row, and TongTien receives the scaled total.
    ''' </summary>
    Private Sub Write_BuGiaCM(ByVal LoaiHP As String, ByVal Bullets As String, ByVal Bullets2 As String, _
                       ByRef RowIndex As Integer, ByRef TongTien As Double, _
                       ByVal BuGiaNG As Double, ByVal BuGiaNC As Double, ByVal BuGiaNL As Double, _
                       ByVal Formula_BuGiaNG As String, ByVal Formula_BuGiaNC As String, ByVal Formula_BuGiaNL As String, _
                       ByVal HeSo As Double)
        ' Any exception is swallowed here. Rows already added, and the RowIndex and TongTien
        ' changes already made, stay as they are.
        Try
            ''----------------------------------------------------------------
            If LoaiHP <> "M" Then Exit Sub
            ' All three guards must pass: machine type "M", bù giá analysis enabled, and prices
            ' taken as GiaHT.
            If Not CoPhanTichBuGia Then Exit Sub
            If GiaVTTheo <> GiaEnum.GiaHT Then Exit Sub
            ''----------------------------------------------------------------
            Dim hm As Zendaria.cBasicHMuc = Me.hmOrgd
            ' Only the two machine-price methods with bù giá produce adjustment rows.
            If hm.CachTinhGiaMay = CachTinhGiaMayEnum.TinhTheoBuGia Or hm.CachTinhGiaMay = CachTinhGiaMayEnum.NhanHeSoVaBuGia Then
                ' DemCoBu decides the layout. With one component the method writes a single row,
                ' with two or more a summed header and its children, and with none it writes
                ' nothing.
                Dim DemCoBu As Integer = 0
                Dim TotalBuGia As Double = 0
                If hm.May_CoBuNguyenGia = True Then
                    DemCoBu = DemCoBu + 1
                    TotalBuGia = TotalBuGia + BuGiaNG
                End If
                If hm.May_CoBuGiaNC = True Then
                    DemCoBu = DemCoBu + 1
                    TotalBuGia = TotalBuGia + BuGiaNC
                End If
                If hm.May_CoBuGiaNL = True Then
                    DemCoBu = DemCoBu + 1
                    TotalBuGia = TotalBuGia + BuGiaNL
                End If

                If RowIndex >= 572 Then
                    RowIndex = RowIndex
                End If
                ''----------------------------------------------------------------
                Dim DinhMucMayKhac As Double = 0
                ' Both of these stay 0 unless the lookup succeeds, so the extra term adds nothing
                ' by default.
                Dim IndexMayKhac As Integer = 0
                If MayKhacRowIndex > 0 And CoBuMayKhac = True Then
                    ' The stored value must have the form "index;amount". Any other shape leaves
                    ' both values at 0.
                    If Me.hmOrgd.THM_CLGiaMayKhac.ContainsKey(CurDongTL & ">" & CurMSCV) Then
                        Dim tmp As String = Me.hmOrgd.THM_CLGiaMayKhac.Item(CurDongTL & ">" & CurMSCV)
                        If tmp <> "" Then
                            Dim arrTmp() As String = Split(tmp, ";")
                            If arrTmp.Length = 2 Then
                                IndexMayKhac = ToInt(arrTmp(0), -1) ' Hiệu với hàng thứ mấy
                                DinhMucMayKhac = ToDbl(arrTmp(1), 0)
                            End If
                        End If
                    End If
                End If

                ' Example: BuGiaNG 1000 and BuGiaNC 500 give 1500. A field norm of 2 and a
                ' looked-up amount of 1500 add 3000, giving 4500. HeSo 1.1 then scales the whole
                ' total to 4950.
                TotalBuGia = TotalBuGia + (Me.DinhMucMayKhac * DinhMucMayKhac)
                TotalBuGia = TotalBuGia * HeSo
                ''----------------------------------------------------------------
                Dim formula As String
                ' Only one of the three blocks below can run. Its row is skipped when the total is
                ' zero, but TongTien is still increased by that zero total.
                If DemCoBu = 1 Then
                    If hm.May_CoBuNguyenGia = True Then
                        If TotalBuGia <> 0 Then
                            formula = Formula_BuGiaNG
                            If formula <> "" Then
                                ' A fragment that begins with "+" becomes a standalone formula by
                                ' swapping the sign for "=".
                                If formula.StartsWith("+") Then formula = "=" & formula.Substring(1)
                                If DinhMucMayKhac <> 0 Then formula = formula & ""
                            End If
                            If Me.MayKhacRowIndex > 0 And Me.CoBuMayKhac = True And DinhMucMayKhac <> 0 Then
                                ' Example: MayKhacRowIndex 9 and IndexMayKhac 4 append
                                ' "+G10*(THM!X5-THM!R5)".
                                formula = formula & "+" & "G" & (MayKhacRowIndex + 1) & "*(THM!Xz-THM!Rz)".Replace("z", IndexMayKhac + 1)
                            End If
                            ' The value and the formula share one cell string, split by sp_iCell.
                            ' RowIndex is stored so the row keeps its sheet position.
                            _Data.Rows.Add(NewRowArr("", "", "", "", Bullets & "Bù chênh lệch nguyên giá", "", "", "", "", TotalBuGia & sp_iCell & formula, "", "NhomBuGia1", RowIndex, 0, "", ""))
                            RowIndex = RowIndex + 1
                        End If
                        TongTien = TongTien + TotalBuGia
                    End If
                    If hm.May_CoBuGiaNC = True Then
                        If TotalBuGia <> 0 Then
                            formula = Formula_BuGiaNC
                            If formula <> "" Then
                                If formula.StartsWith("+") Then formula = "=" & formula.Substring(1)
                            End If
                            If Me.MayKhacRowIndex > 0 And Me.CoBuMayKhac = True And DinhMucMayKhac <> 0 Then
                                formula = formula & "+" & "G" & (MayKhacRowIndex + 1) & "*(THM!Xz-THM!Rz)".Replace("z", IndexMayKhac + 1)
                            End If
                            _Data.Rows.Add(NewRowArr("", "", "", "", Bullets & "Bù giá nhân công lái máy", "", "", "", "", TotalBuGia & sp_iCell & formula, "", "NhomBuGia1", RowIndex, 0, "", ""))
                            RowIndex = RowIndex + 1
                        End If
                        TongTien = TongTien + TotalBuGia
                    End If
                    If hm.May_CoBuGiaNL = True Then
                        If TotalBuGia <> 0 Then
                            formula = Formula_BuGiaNL
                            If formula <> "" Then
                                If formula.StartsWith("+") Then formula = "=" & formula.Substring(1)
                            End If
                            If Me.MayKhacRowIndex > 0 And Me.CoBuMayKhac = True And DinhMucMayKhac <> 0 Then
                                formula = formula & "+" & "G" & (MayKhacRowIndex + 1) & "*(THM!Xz-THM!Rz)".Replace("z", IndexMayKhac + 1)
                            End If
                            _Data.Rows.Add(NewRowArr("", "", "", "", Bullets & "Bù giá nhiên liệu", "", "", "", "", TotalBuGia & sp_iCell & formula, "", "NhomBuGia1", RowIndex, 0, "", ""))
                            RowIndex = RowIndex + 1
                        End If
                        TongTien = TongTien + TotalBuGia
                    End If
                ElseIf DemCoBu >= 2 Then
                    ' Nothing is written, and TongTien is not changed, when the combined total is
                    ' zero.
                    If TotalBuGia <> 0 Then
                        TongTien = TongTien + TotalBuGia
                        Dim vDemDong As Integer = 0
                        If hm.May_CoBuNguyenGia = True Then vDemDong = vDemDong + 1
                        If hm.May_CoBuGiaNC = True Then vDemDong = vDemDong + 1
                        If hm.May_CoBuGiaNL = True Then vDemDong = vDemDong + 1
                        ' The header's formula sums column J of the child rows written right after
                        ' it. Example: RowIndex 10 with three components puts the header on sheet
                        ' row 11 and gives "=SUM(J12:J14)".
                        formula = "=SUM(J" & (RowIndex + 2) & ":J" & (RowIndex + 1 + vDemDong) & ")"
                        If Me.MayKhacRowIndex > 0 And Me.CoBuMayKhac = True And DinhMucMayKhac <> 0 Then
                            formula = formula & "+" & "G" & (MayKhacRowIndex + 1) & "*(THM!Xz-THM!Rz)".Replace("z", IndexMayKhac + 1)
                        End If
                        ' The header holds the full total, including the other-machine term and
                        ' HeSo, under group "NhomBuGia".
                        _Data.Rows.Add(NewRowArr("", "", "", "", Bullets & "Bù giá ca máy", "", "", "", "", TotalBuGia & sp_iCell & formula, "", "NhomBuGia", RowIndex, 0, "", ""))
                        RowIndex = RowIndex + 1
                        If hm.May_CoBuNguyenGia = True Then
                            formula = Formula_BuGiaNG
                            If formula <> "" Then
                                If formula.StartsWith("+") Then formula = "=" & formula.Substring(1)
                            End If
                            ' Each child row holds only its own component times HeSo, under group
                            ' "BuGia". The other-machine term appears only in the header's value
                            ' and formula.
                            _Data.Rows.Add(NewRowArr("", "", "", "", Bullets2 & "Bù chênh lệch nguyên giá", "", "", "", "", BuGiaNG * HeSo & sp_iCell & formula, "", "BuGia", RowIndex, 0, "", ""))
                            RowIndex = RowIndex + 1
                        End If
                        If hm.May_CoBuGiaNC = True Then
                            formula = Formula_BuGiaNC
                            If formula <> "" Then
                                If formula.StartsWith("+") Then formula = "=" & formula.Substring(1)
                            End If
                            _Data.Rows.Add(NewRowArr("", "", "", "", Bullets2 & "Bù giá nhân công lái máy", "", "", "", "", BuGiaNC * HeSo & sp_iCell & formula, "", "BuGia", RowIndex, 0, "", ""))
                            RowIndex = RowIndex + 1
                        End If
                        If hm.May_CoBuGiaNL = True Then
                            formula = Formula_BuGiaNL
                            If formula <> "" Then
                                If formula.StartsWith("+") Then formula = "=" & formula.Substring(1)
                            End If
                            _Data.Rows.Add(NewRowArr("", "", "", "", Bullets2 & "Bù giá nhiên liệu", "", "", "", "", BuGiaNL * HeSo & sp_iCell & formula, "", "BuGia", RowIndex, 0, "", ""))
                            RowIndex = RowIndex + 1
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Ghi html Toàn Công Trình"

#End Region

End Class
