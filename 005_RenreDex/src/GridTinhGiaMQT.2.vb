' Builds the machine-shift cost sheet shown by this grid control, and maps mouse positions to cell
' ranges on it. FillData first settles the two document choices, the machine price norm and the
' driver wage document, writing defaults back into AppMain.MyGD when they are blank, and then
' hands over to _FillData; FillAndDraw adds the redraw. For each machine, FillDataRow appends a
' block of rows to _Data: the machine row, a usage header with depreciation, repair and other-cost
' rows, a driver labour header with its entries, and a fuel header with its entries. Every amount
' cell carries a computed value and a sheet formula joined by SP_ICell, and the formulas point at
' 1-based sheet rows derived from the shared 0-based RowIndex counter. Results also go to MyGD:
' direct machine prices, driver wages and per-item labour and fuel records.
Imports MiraLio.EtaMath.mMath
Imports MiraLio.WelroVan

Imports BrameNix.ConstDefinition
Imports DGCollection
Imports RenreDex.Zendaria.Mays
Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.NhanCongs

Imports MiraLio
Imports BrameNix

Partial Public Class GridTinhGiaMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Labour wage document code; FillDataRow compares it with TT012015, TT052016 and ND2052004 to
    ''' decide how driver codes are converted before pricing.
    ''' </summary>
    Private _VanBanTinhGiaNCLaiMay As String
    ''' <summary>
    ''' Machine price document code, passed to the norm lookup and appended to the NguyenGia and
    ''' SoCaTrenNam info keys so each document keeps its own typed values.
    ''' </summary>
    Private _VanBanTinhGiaCM As String
    ''' <summary>
    ''' Pricing method text for driver wages: a "GiaGoc x " or "GiaTB x " expression, a
    ''' "TheoGiaTBNC:" prefix, or anything else, which sends pricing to TinhGiaNC.
    ''' </summary>
    Private _CachTinhGiaHTNCLaiMay As String

#Region "Data/Parameters"
    ''' <summary>
    ''' Converts mouse coordinates into row and column indexes for GetRange.
    ''' </summary>
    Private SheetView As cSheetView

    ''' <summary>
    ''' Each lock is held True only while FillData writes the text of the matching selector.
    ''' </summary>
    Private Lock_ucs_LuongNCs_SelectedIndexChanged As Boolean
    Private Lock_ucs_DMHaoPhi_SelectedIndexChanged As Boolean

    ''' <summary>
    ''' Rounding argument handed to MyGD.TinhGiaNC when a driver wage is priced by document.
    ''' </summary>
    Private TinhGiaCM_Round_CPNL As Integer
    ''' <summary>
    ''' Together with ColIndex_ThanhTien, bounds the columns that a click on a TH row selects;
    ''' ColIndex_ThanhTien is also the amount cell that each header and machine row gets after its
    ''' entries are summed.
    ''' </summary>
    Friend ColIndex_STT As Integer
    Friend ColIndex_ThanhTien As Integer
#End Region


#Region "FillAndDraw"

    ''' <summary>
    ''' Draw runs whatever FillData returns.
    ''' </summary>
    Public Sub FillAndDraw()
        FillData()
        Draw()
    End Sub
    ''' <summary>
    ''' Each selector is filled in two steps: first from the project's stored document code, or from
    ''' a default code when that is blank, then from a fixed display text if the lookup still yields
    ''' nothing, which also covers MyGD being Nothing. The return value is that of _FillData.
    ''' </summary>
    Public Function FillData() As Boolean

        Lock_ucs_DMHaoPhi_SelectedIndexChanged = True
        If AppMain.MyGD IsNot Nothing Then
            Dim mVanBanTinhGiaCM As String = AppMain.MyGD.VanBanTinhGiaCM


            ' A blank code is replaced by the default and written back, so later reads of
            ' MyGD.VanBanTinhGiaCM return it too.
            If mVanBanTinhGiaCM = "" Then
                mVanBanTinhGiaCM = "QD11342015"
                AppMain.MyGD.VanBanTinhGiaCM = mVanBanTinhGiaCM
            End If
            ucs_DMHaoPhi.Text = VanbanGiaCMs_GetValue(mVanBanTinhGiaCM)
        End If

        If ucs_DMHaoPhi.Text = "" Then
            ucs_DMHaoPhi.Text = "QĐ 1134/QĐ-BXD"
        End If
        Lock_ucs_DMHaoPhi_SelectedIndexChanged = False

        Lock_ucs_LuongNCs_SelectedIndexChanged = True
        If AppMain.MyGD IsNot Nothing Then
            Dim mVBTinhGiaNCLaiMay As String = AppMain.MyGD.VanBanTinhGiaNCLaiMay


            ' Written back because FillDataRow passes MyGD.VanBanTinhGiaNCLaiMay straight to the
            ' norm lookup.
            If mVBTinhGiaNCLaiMay = "" Then
                mVBTinhGiaNCLaiMay = "TT052016"
                AppMain.MyGD.VanBanTinhGiaNCLaiMay = mVBTinhGiaNCLaiMay
            End If
            ucs_LuongNCs.Text = VanbanGiaNCs_GetValue(mVBTinhGiaNCLaiMay)
        End If

        If ucs_LuongNCs.Text = "" Then
            ucs_LuongNCs.Text = "TT 15/2019/TT-BXD"
        End If
        Lock_ucs_LuongNCs_SelectedIndexChanged = False

        Return _FillData()
    End Function

#End Region


#Region "Event"

    ''' <summary>
    ''' Starts from a 1×1 range at (-1, -1) and takes its row from Y. On a row whose Nhom is "TH",
    ''' the hit widens to every column from ColIndex_STT to ColIndex_ThanhTien; for example, 0 and 9
    ''' give ColumnCount 10. Elsewhere it is the single column under X. A Y outside every row leaves
    ''' RowIndex negative and Nhom blank, so the single-column branch applies.
    ''' </summary>
    Private Function GetRange(p As Point, Optional Moving As Boolean = False) As [Range]
        Dim R1 As WelroVan.Range = New WelroVan.Range(-1, -1, 1, 1)
        R1.RowIndex = SheetView.GetRowIndexFromY(p.Y, Moving)
        Dim Nhom As String = ""
        If R1.RowIndex >= 0 Then
            Nhom = DataRow(R1.RowIndex).Item("Nhom")
        End If

        If Nhom = "TH" Then
            R1.ColumnIndex = ColIndex_STT
            R1.ColumnCount = ColIndex_ThanhTien - ColIndex_STT + 1
            R1.Rectangle = GetRectangle(R1)
        Else
            R1.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, Moving)
            R1.Rectangle = GetRectangle(R1)
        End If

        Return R1
    End Function
    ''' <summary>
    ''' Merges two ranges into their bounding box. When one of them is not RangeOK, the other is
    ''' returned unchanged, and R2 is returned when neither is. Example: rows 2–3 in column 1 with
    ''' row 5 in columns 4–6 give Range(2, 1, 4, 6), that is rows 2–5 and columns 1–6, with its
    ''' rectangle recomputed.
    ''' </summary>
    Private Function GetRange(ByVal R1 As [Range], ByVal R2 As [Range]) As [Range]
        Dim R As [Range]
        If R1.RangeOK = False Then
            R = R2
        ElseIf R2.RangeOK = False Then
            R = R1
        Else
            Dim TopRowIndex As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
            Dim BottomRowIndex As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
            Dim LeftColumnIndex As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
            Dim RightColumnIndex As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)

            R = New [Range](TopRowIndex, LeftColumnIndex, BottomRowIndex - TopRowIndex + 1, RightColumnIndex - LeftColumnIndex + 1)
            R.Rectangle = GetRectangle(R)
        End If

        Return R
    End Function

#End Region

    ''' <summary>
    ''' Appends one machine's cost block to _Data starting at RowIndex and advances RowIndex past
    ''' it. The advance is 7, plus the labour entries of seven fields or more, plus the fuel
    ''' entries; for example, 2 labour and 3 fuel entries starting from 10 leave RowIndex at 22.
    ''' Returns False for a blank MSVT, with no rows added, or on any exception, which is reported;
    ''' rows added before a failure stay in _Data.
    ''' </summary>
    Private Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
        Dim giaHT_VT As Double
        Try
            Dim MSVT As String = Trim(DR("MSVT"))
            Dim TenVT As String = DR("TenVT")
            Dim DVTinh As String = DR("DVTinh")

            If MSVT = "" Then
                Return False
            End If

            Dim arr() As String
            Dim GhiChuDM As String = ""
            Dim VanBanApDung As String = ""
            Dim SDTinhGia As String
            ' The norm string holds parts separated by "///"; InitDinhMucMayInfo later splits the
            ' whole string into price, rates, labour and fuel entries.
            SDTinhGia = mMays.GetChuoiDinhMucMay(MSVT, _VanBanTinhGiaCM,
                                      True, True, True, True,
                                      GhiChuDM, AppMain.MyGD.VanBanTinhGiaNCLaiMay,
                                      VanBanApDung)

            ' Under TT012015 and TT052016, a norm that mentions ";N2" or "NLX" has its second
            ' "///" part rewritten for that document; a string with no "///" is left as it is.
            If _VanBanTinhGiaNCLaiMay = "TT012015" OrElse
                _VanBanTinhGiaNCLaiMay = "TT052016" Then
                If SDTinhGia.Contains(";N2") Or SDTinhGia.Contains("NLX") Then
                    arr = Split(SDTinhGia, "///")
                    If arr.Length > 1 Then
                        arr(1) = mMays.AutoConvertNCTheoVanBan(_VanBanTinhGiaNCLaiMay, arr(1), MSVT, TenVT)
                        SDTinhGia = Join(arr, "///")
                    End If
                End If
            End If

            ' init
            Dim gia As Double = 0

            Dim TongTien_VL As Double = 0
            Dim TongTien_NC As Double = 0
            Dim TongTien As Double = 0
            Dim KConvert As Double = 1 'Hệ số quy đổi
            Dim ChiPhiKHac As Double = 0
            Dim YCNangSuat As Double = 0

            Dim ChiPhiKhauHao As Double = 0
            Dim ChiPhiSuaChua As Double = 0
            Dim CPKhauHao As Double = 0
            Dim GiaNangSuatDinhMucCT As Double = 0
            Dim DinhMucKhauHao As Double = 0
            Dim DinhMucSuaChua As Double = 0
            Dim DinhMucKHac As Double = 0

            Dim RowIndexAdd As Integer
            Dim RowIndexTinhGia As Integer

            Dim SDTinhGiaNCLaiMay_Arr() As String = Nothing
            Dim SDTinhGiaNhienLieu_Arr() As String = Nothing
            Dim GiaToiasCT As String = ""

            Dim CPNLTT_CT As String = ""
            Dim gNCTH As String = ""
            Dim gMTCT As String = ""
            Dim dblth As Double, dblnc As Double, dblm As Double
            Dim DVTinhs As String
            Dim gt As Double
            Dim ZT As Double

            ' Fills the price, the shifts a year, the depreciation factor, the three rates and the
            ' labour and fuel entry arrays from the norm string.
            mMays.InitDinhMucMayInfo(SDTinhGia, gia, GiaNangSuatDinhMucCT, CPKhauHao, DinhMucKhauHao, DinhMucSuaChua, DinhMucKHac, SDTinhGiaNCLaiMay_Arr, SDTinhGiaNhienLieu_Arr)
            ' The original price and shifts a year typed on this sheet for the machine under its document (EndEdit keeps
            ' them in the machine's infos) stand over those of the norm, which a machine table of the document sets.
            Dim GiaNhap As Double = BrameNix.Converts.ToDbl(DGCollection.DGCollect.VTInfos(MSVT, "NguyenGia" & _VanBanTinhGiaCM), 0)
            If GiaNhap > 0 Then gia = GiaNhap
            GiaNhap = BrameNix.Converts.ToDbl(DGCollection.DGCollect.VTInfos(MSVT, "SoCaTrenNam" & _VanBanTinhGiaCM), 0)
            If GiaNhap > 0 Then GiaNangSuatDinhMucCT = GiaNhap
            ' The possibly converted norm is saved for this project, machine and document; a blank
            ' result is not saved.
            If SDTinhGia <> "" Then
                mMays.ChuoiDinhMucMay(AppMain.MyCT, MSVT, _VanBanTinhGiaCM) = SDTinhGia
            End If

            ' Counted only to place the QM price formula, which must know how many labour rows
            ' come before the fuel header.
            Dim NCTT_Count As Integer = 0
            If SDTinhGiaNCLaiMay_Arr IsNot Nothing Then
                For Each sNC As String In SDTinhGiaNCLaiMay_Arr
                    If Split(sNC, ";").Length >= 7 Then NCTT_Count += 1
                Next
            End If


            ' For a code starting with QM, the price is a fuel cost. Each fuel entry adds quantity
            ' × conversion factor × price, and a ZNL999 entry adds that percentage of the fuels
            ' summed before it. Example: fuels worth 300,000, then ZNL999 with quantity 5 and
            ' factor 1, add 15,000, so gia becomes 315,000.
            If MSVT.StartsWith("QM") Then
                gt = 0
                If SDTinhGiaNhienLieu_Arr IsNot Nothing AndAlso SDTinhGiaNhienLieu_Arr.Length > 0 Then
                    For i = 0 To SDTinhGiaNhienLieu_Arr.Length - 1
                        arr = Split(SDTinhGiaNhienLieu_Arr(i), ";")
                        DVTinhs = arr(1).Trim.ToUpper
                        dblth = BrameNix.Converts.ToDbl(arr(2), 0)
                        KConvert = BrameNix.Converts.ToDbl(DGCollection.DGCollect.VTInfos(DVTinhs, "HSPhu"), 1) 'Hệ số quy đổi
                        If DVTinhs = "ZNL999" Then
                            ZT = gt
                            TongTien = dblth * KConvert * ZT / 100

                        Else
                            ' Price lookup order: a project override, then the four built-in fuel
                            ' prices (the stage's, 0 when none is set), then the base price. -1 marks
                            ' "not found yet"; 0, no site price, also takes the base price.
                            ZT = AppMain.MyGD.SpecialGia("GiaNLHT_" & DVTinhs, -1)

                            If ZT = -1 Then
                                With AppMain.MyGD
                                    Select Case DVTinhs
                                        Case "Đ"
                                            ZT = .GiaNLHT_Dien
                                        Case "X"
                                            ZT = .GiaNLHT_Xang
                                        Case "D"
                                            ZT = .GiaNLHT_Diezel
                                        Case "M"
                                            ZT = .GiaNLHT_Mazut
                                    End Select
                                End With
                            End If

                            If ZT <= 0 Then ZT = DGCollection.DGCollect.GiaGoc(DVTinhs, 0, "")

                            TongTien = dblth * KConvert * ZT
                        End If

                        gt += TongTien
                    Next i
                End If

                gia = gt
                ' Points the machine price at column J of the fuel header row. That row sits at
                ' 0-based RowIndex + 6 + NCTT_Count: the machine row, one CT0 row, three rate
                ' rows, the NC0 row, then one row per labour entry of seven fields or more. Example:
                ' RowIndex 10 with 2 labour entries gives "=J19".
                GiaToiasCT = "=J" & (RowIndex + 7 + NCTT_Count)
                ' These machines take a depreciation factor of 1, whatever the norm gave.
                CPKhauHao = 1
            End If

            RowIndexAdd = RowIndex
            Dim nRow As DataRow
            With DR
                ' A cell value and its formula travel together, joined by SP_ICell; other machines
                ' get the plain price with no formula.
                If GiaToiasCT <> "" Then
                    GiaToiasCT = gia & SP_ICell & GiaToiasCT
                Else
                    GiaToiasCT = gia
                End If
                ' The machine row's amount is left blank here and filled at the end, once the
                ' usage, labour and fuel totals are known, which is why nRow is kept.
                nRow = _Data.Rows.Add(NewRowArr("", STT, .Item("MSVT"), .Item("TenVT"), .Item("DVTinh"), "", GiaToiasCT, GiaNangSuatDinhMucCT, "", "", "M",
                                                               RowIndex, 0, "", "ApDungVanBan: " & VanBanApDung))
                RowIndex += 1
            End With

            ' ghi chi tiêu
            RowIndexTinhGia = RowIndex


            'Tinh gia ca may
            ChiPhiKhauHao = 0
            ChiPhiSuaChua = 0
            ChiPhiKHac = 0
            YCNangSuat = 0

            ' Each cost is price × rate / shifts a year, and depreciation is also multiplied by
            ' CPKhauHao. Rates are fractions, shown ×100 with a % unit. Example: price
            ' 500,000,000, 250 shifts, rates 0.12 and 0.05 and factor 1 give 240,000 and 100,000.
            ' With zero shifts, all three costs stay 0.
            If GiaNangSuatDinhMucCT <> 0 Then
                ChiPhiKhauHao = gia * CPKhauHao * DinhMucKhauHao / GiaNangSuatDinhMucCT
                ChiPhiSuaChua = gia * DinhMucSuaChua / GiaNangSuatDinhMucCT
                ChiPhiKHac = gia * DinhMucKHac / GiaNangSuatDinhMucCT

                YCNangSuat = ChiPhiKhauHao + ChiPhiSuaChua + ChiPhiKHac
            End If

            Dim tSDTinhGiaCTCaMayHT As String = ""
            ' The usage header sums column J of the three rate rows right after it. Sheet rows are
            ' 1-based, so the 0-based RowIndex + 1 to + 3 become + 2 to + 4.
            tSDTinhGiaCTCaMayHT = "=SUM(J" & RowIndex + 2 & ":J" & RowIndex + 4 & ")"
            _Data.Rows.Add(NewRowArr("", "", "", "- Chỉ tiêu sử dụng", "", "", "", "", "", YCNangSuat & SP_ICell & tSDTinhGiaCTCaMayHT, "CT0",
                                     RowIndex, 0, "", ""))
            RowIndex += 1

            ' Khấu hao
            tSDTinhGiaCTCaMayHT = "=G" & RowIndexAdd + 1 & "*F" & RowIndex + 1 & "*I" & RowIndex + 1 & "/H" & RowIndexAdd + 1 & "/100"
            _Data.Rows.Add(NewRowArr("", "", "CPKhauHao", "  + Định mức khấu hao", "%", 100 * DinhMucKhauHao, "", "", CPKhauHao,
                                     ChiPhiKhauHao & SP_ICell & tSDTinhGiaCTCaMayHT, "CT", RowIndex, 0, "", ""))
            RowIndex += 1

            tSDTinhGiaCTCaMayHT = "=G" & RowIndexAdd + 1 & "*F" & RowIndex + 1 & "/H" & RowIndexAdd + 1 & "/100"
            _Data.Rows.Add(NewRowArr("", "", "CPSuaChua", "  + Định mức sửa chữa", "%", 100 * DinhMucSuaChua, "", "",
                                     "", ChiPhiSuaChua & SP_ICell & tSDTinhGiaCTCaMayHT, "CT", RowIndex, 0, "", ""))
            RowIndex += 1

            tSDTinhGiaCTCaMayHT = "=G" & RowIndexAdd + 1 & "*F" & RowIndex + 1 & "/H" & RowIndexAdd + 1 & "/100"
            _Data.Rows.Add(NewRowArr("", "", "CPKhac", "  + Định mức chi phí khác", "%", 100 * DinhMucKHac, "", "",
                                     "", ChiPhiKHac & SP_ICell & tSDTinhGiaCTCaMayHT, "CT", RowIndex, 0, "", ""))
            RowIndex += 1


            ' Ghi nhan cong
            Dim RowIndexNCTH As Integer = RowIndex
            ' NCTH_Row is kept so that its summed amount can be written once the labour entries
            ' are known.
            Dim NCTH_Row As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "- Nhân công lái máy", "", "", "", "", "", "", "NC0", RowIndex, 0, "", ""))
            RowIndex += 1

            Dim ThanhTien_NCTH As Double
            Dim gTenVT As String = ""
            Dim IVTH As String
            Dim IDVTH As String = ""
            Dim NCLaiMays As Boolean = False
            ThanhTien_NCTH = 0
            If SDTinhGiaNCLaiMay_Arr IsNot Nothing Then
                For i = 0 To SDTinhGiaNCLaiMay_Arr.Length - 1
                    arr = Split(SDTinhGiaNCLaiMay_Arr(i), ";")
                    ' Entries with fewer than 7 fields add no row, and NCTT_Count leaves them
                    ' out too, so the offset used for QM prices matches the rows written.
                    If arr.Length >= 7 Then
                        NCLaiMays = False
                        DVTinhs = arr(1).Trim.ToUpper

                        gMTCT = DVTinhs
                        IVTH = gMTCT

                        ' Name and unit come from the catalogue. When the catalogue returns no
                        ' name, the project's TenVT. and DVTinh. infos are tried, and finding a
                        ' name there sets NCLaiMays.
                        DGCollection.DGCollect.Get_TenVT_DVTinh(IVTH, gTenVT, IDVTH)

                        If gTenVT = "" Then
                            gTenVT = AppMain.MyCT.Infos.Item("TenVT." & IVTH, "", False)
                            IDVTH = AppMain.MyCT.Infos.Item("DVTinh." & IVTH, "", False)

                            If gTenVT <> "" Then NCLaiMays = True
                        End If

                        ' The quantity is rounded to 6 decimals before it feeds both the amount
                        ' and the labour total.
                        dblnc = MiraLio.EtaMath.mMath.Round(BrameNix.Converts.ToDbl(arr(2), 0), 6)
                        ' The base wage is the project's special GiaGocThoLai_ price, or else the
                        ' catalogue base price; it feeds the GiaGoc and GiaTB expressions and the
                        ' May_THNLTL record.
                        giaHT_VT = AppMain.MyGD.SpecialGia("GiaGocThoLai_" & DVTinhs, 0)
                        If giaHT_VT <= 0 Then
                            giaHT_VT = DGCollection.DGCollect.GiaGoc(DVTinhs, 0, "")
                        End If

                        ' The method text becomes an expression: the number is substituted in, a
                        ' leading "=" is dropped, and commas become dots, so the evaluator gets
                        ' dot decimals even if the number's text carries a culture comma.
                        If _CachTinhGiaHTNCLaiMay.Contains("GiaGoc x ") Then
                            Dim arrStr = _CachTinhGiaHTNCLaiMay
                            arrStr = arrStr.Replace("GiaGoc", giaHT_VT)
                            If arrStr.StartsWith("=") Then arrStr = arrStr.Substring(1)
                            arrStr = arrStr.Replace(",", ".")
                            gt = BrameNix.Converts.ToDbl(MiraLio.EtaMath.mMath.TinhBieuThuc(arrStr), 0)
                        ElseIf _CachTinhGiaHTNCLaiMay.Contains("GiaTB x ") Then
                            Dim arrStr = _CachTinhGiaHTNCLaiMay
                            dblm = 0
                            Dim gbs As List(Of String) = AppMain.MyGD.GiaTBs_FindByMSVT(IVTH)
                            If gbs.Count = 1 Then
                                arr = Split(gbs(0), sp_iDataRow)
                                dblm = BrameNix.Converts.ToDbl(arr(arr.Length - 1), 0)
                            ElseIf gbs.Count > 1 Then
                                arr = Split(gbs(0), sp_iDataRow)
                                dblm = BrameNix.Converts.ToDbl(arr(arr.Length - 1), 0)
                            End If

                            If dblm = 0 Then
                                dblm = giaHT_VT
                            End If
                            arrStr = arrStr.Replace("GiaTB", dblm)
                            If arrStr.StartsWith("=") Then arrStr = arrStr.Substring(1)
                            arrStr = arrStr.Replace(",", ".")
                            gt = BrameNix.Converts.ToDbl(MiraLio.EtaMath.mMath.TinhBieuThuc(arrStr), 0)
                        ElseIf _CachTinhGiaHTNCLaiMay.StartsWith("TheoGiaTBNC:") Then
                            gt = 0
                            Dim gbs As List(Of String) = AppMain.MyGD.GiaTBs_FindByMSVT(IVTH)
                            If gbs.Count = 1 Then
                                arr = Split(gbs(0), sp_iDataRow)
                                gt = BrameNix.Converts.ToDbl(arr(arr.Length - 1), 0)
                            ElseIf gbs.Count > 1 Then
                                arr = Split(gbs(0), sp_iDataRow)
                                gt = BrameNix.Converts.ToDbl(arr(arr.Length - 1), 0)
                            End If
                        Else
                            ' Otherwise the wage comes from TinhGiaNC under the document. Before
                            ' that, N1 codes are swapped to N2 for ND2052004, or N2 codes to N1
                            ' for TT012015 and TT052016, and the name and unit are fetched again
                            ' for the new code.
                            If _VanBanTinhGiaNCLaiMay = "ND2052004" Then
                                If IVTH.StartsWith("N1") Then
                                    IVTH = IVTH.Replace("N1", "N2")
                                    DGCollection.DGCollect.Get_TenVT_DVTinh(IVTH, gTenVT, IDVTH)
                                End If
                            ElseIf _VanBanTinhGiaNCLaiMay = "TT012015" OrElse
                                _VanBanTinhGiaNCLaiMay = "TT052016" Then
                                If IVTH.StartsWith("N2") Then
                                    IVTH = IVTH.Replace("N2", "N1")
                                    DGCollection.DGCollect.Get_TenVT_DVTinh(IVTH, gTenVT, IDVTH)
                                End If
                            End If
                            gt = AppMain.MyGD.TinhGiaNC(IVTH, _VanBanTinhGiaNCLaiMay, TinhGiaCM_Round_CPNL, True)
                        End If

                        ' NCLaiMays is set when this entry's name came from the project infos.
                        ' It applies to this entry only, and its price then comes from "GiaHT.".
                        If NCLaiMays Or gt <= 0 Then
                            gt = BrameNix.Converts.ToDbl(AppMain.MyCT.Infos.Item("GiaHT." & IVTH, "", False), 0)
                        End If

                        ' Only the first price seen for a code is recorded; later entries with the
                        ' same code leave it as it is.
                        If AppMain.MyGD.NCLaiMays.ContainsKey(IVTH) = False Then AppMain.MyGD.NCLaiMays.Add(IVTH, gt)

                        ThanhTien_NCTH += dblnc * gt
                        ' TongTien_NC totals quantities, not money; it is stored as TongSoNC_ at
                        ' the end.
                        TongTien_NC += dblnc

                        gNCTH = "=F" & RowIndex + 1 & "*G" & RowIndex + 1
                        ' A labour row's amount is quantity × price, and its formula is F × G on
                        ' the same sheet row.
                        _Data.Rows.Add(NewRowArr("", "", IVTH, "  + " & gTenVT, IDVTH, dblnc, gt, "", "", dblnc * gt & SP_ICell & gNCTH, "NC", RowIndex, 0, "", ""))

                        ' Records this item under the machine, keeping both the base wage and the
                        ' wage actually used.
                        AppMain.MyGD.May_THNLTL_Add(MSVT, TenVT, DVTinh, IVTH, dblnc, "NC", giaHT_VT, gt)

                        RowIndex += 1
                    End If
                Next i
            End If

            ' Dưa được thanh tiến nhân Công
            gNCTH = "=SUM(J" & (RowIndexNCTH + 2) & ":J" & RowIndex & ")"

            ' The header sums J from the first labour row to the last one written. RowIndex now
            ' points past that row, and read as a 1-based row number it is exactly that last row.
            NCTH_Row(ColIndex_ThanhTien) = ThanhTien_NCTH & SP_ICell & gNCTH

            ' Tinh gia nhien lieu
            Dim RowIndexNLTH As Integer = RowIndex
            ' NLTH_Row is kept, like NCTH_Row, so that its amount can be filled after the fuel
            ' loop.
            Dim NLTH_Row As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "- Nhiên liệu", "", "", "", "", "", "", "NL0", RowIndex, 0, "", ""))
            RowIndex += 1

            TongTien_VL = 0

            KConvert = 1
            If SDTinhGiaNhienLieu_Arr IsNot Nothing AndAlso SDTinhGiaNhienLieu_Arr.Length > 0 Then
                For i = 0 To SDTinhGiaNhienLieu_Arr.Length - 1
                    arr = Split(SDTinhGiaNhienLieu_Arr(i), ";")
                    DVTinhs = arr(1).Trim.ToUpper
                    DGCollection.DGCollect.Get_TenVT_DVTinh(DVTinhs, gTenVT, IDVTH)

                    dblth = BrameNix.Converts.ToDbl(arr(2), 0)
                    KConvert = BrameNix.Converts.ToDbl(DGCollection.DGCollect.VTInfos(DVTinhs, "HSPhu"), 1) 'Hệ số quy đổi
                    If DVTinhs = "ZNL999" Then
                        gt = TongTien_VL
                        ' ZNL999 is priced at the fuel total so far. Its price cell gets a SUM
                        ' over the fuel rows above it, or no formula when it is the first fuel
                        ' row. Its amount is quantity × factor × total / 100.
                        If RowIndex = RowIndexNLTH + 1 Then
                            GiaToiasCT = ""
                        Else
                            GiaToiasCT = "=SUM(Jz1:Jz2)".Replace("z1", RowIndexNLTH + 2).Replace("z2", RowIndex)
                        End If
                        TongTien = dblth * KConvert * gt / 100
                        CPNLTT_CT = "=Fz*Gz*Iz/100".Replace("z", RowIndex + 1)
                    Else
                        ' The base price is fetched only for the May_THNLTL record; the price
                        ' actually used follows the same lookup order as the QM price above.
                        giaHT_VT = DGCollection.DGCollect.GiaGoc(DVTinhs, 0, "")
                        gt = AppMain.MyGD.SpecialGia("GiaNLHT_" & DVTinhs, -1)
                        If gt = -1 Then
                            With AppMain.MyGD
                                Select Case DVTinhs
                                    Case "Đ"
                                        gt = .GiaNLHT_Dien
                                    Case "X"
                                        gt = .GiaNLHT_Xang
                                    Case "D"
                                        gt = .GiaNLHT_Diezel
                                    Case "M"
                                        gt = .GiaNLHT_Mazut
                                End Select
                            End With
                        End If

                        If gt <= 0 Then gt = DGCollection.DGCollect.GiaGoc(DVTinhs, 0, "")

                        GiaToiasCT = ""
                        TongTien = dblth * KConvert * gt
                        CPNLTT_CT = "=Fz*Gz*Iz".Replace("z", RowIndex + 1)
                    End If

                    TongTien_VL += TongTien

                    ' Unlike labour rows, fuel rows carry the conversion factor in I, and their
                    ' amount formula multiplies it in.
                    _Data.Rows.Add(NewRowArr("", "", DVTinhs, "  + " & gTenVT, IDVTH, dblth, gt & SP_ICell & GiaToiasCT, "", KConvert, TongTien & SP_ICell & CPNLTT_CT, "NL", RowIndex,
                                             0, "", ""))

                    AppMain.MyGD.May_THNLTL_Add(MSVT, TenVT, DVTinh, DVTinhs, dblth, "NL",
                                                giaHT_VT, gt)

                    RowIndex += 1
                Next
            End If

            gNCTH = "=SUM(J" & (RowIndexNLTH + 2) & ":J" & RowIndex & ")"

            NLTH_Row(ColIndex_ThanhTien) = TongTien_VL & SP_ICell & gNCTH

            ' The machine amount formula adds the J cells of the usage, labour and fuel headers.
            gNCTH = "=J" & RowIndexTinhGia + 1 & "+J" & RowIndexNCTH + 1 & "+J" & RowIndexNLTH + 1


            'Thanh Tien
            TongTien = YCNangSuat + ThanhTien_NCTH + TongTien_VL
            ' Example: usage 340,000, labour 200,000 and fuel 315,000 give 855,000.
            nRow(ColIndex_ThanhTien) = TongTien & SP_ICell & gNCTH

            With AppMain.MyGD
                ' The key joins code, name and unit with sp_iDataRow, so the same code under
                ' another name or unit is a separate entry.
                gTenVT = MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh

                ' The stored value is the total, a semicolon, then the reference that ABCHex
                ' builds from the amount column, followed by the machine's 1-based row; for
                ' example, RowIndexAdd 10 puts 11 after the column text.
                gNCTH = TongTien & ";" & ABCHex(ColIndex_ThanhTien) & (RowIndexAdd + 1)

                ' With zero shifts, the stored total is 0 even though the row still shows labour
                ' and fuel. An existing entry is overwritten, so a refill replaces it.
                If GiaNangSuatDinhMucCT = 0 Then
                    gNCTH = 0 & ";" & ABCHex(ColIndex_ThanhTien) & (RowIndexAdd + 1)
                End If

                If .May_GiaTrucTieps.ContainsKey(gTenVT) Then
                    .May_GiaTrucTieps(gTenVT) = gNCTH
                Else
                    .May_GiaTrucTieps.Add(gTenVT, gNCTH)
                End If

                ' The total labour quantity is saved in the project properties under TongSoNC_
                ' plus the machine code.
                .getProperties().Item("TongSoNC_" & MSVT, "", True) = TongTien_NC
            End With

            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTinhGiaM.FillDataRow", "", Nothing)
            Return False
        End Try
    End Function

End Class
