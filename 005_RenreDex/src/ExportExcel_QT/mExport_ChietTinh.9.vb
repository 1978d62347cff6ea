' Writes one item's cost breakdown from its stored "GridChietTinh" table onto the worksheet, one
' sheet row per data row, starting at RowIndex. Each row's ten stored cells are written first. The
' row's group code then decides which formulas replace them: links to the KLQT, PTVT, price, THM
' and coefficient sheets, and sums over the rows the loop has already passed. Local row markers
' and formula strings carry state from one group row to the detail rows after it, so the rows must
' be handled in RowIndex order. The function reads shared module maps and flags, writes back to
' ChietTAdressMap, ChietTinh_CVMap, PercentageRows and wsTL, and returns with RowIndex past the
' rows it wrote.
Imports ETADT.EtaGlobals


Imports MiraLio.WelroVan
Imports MiraLio
Imports BrameNix

Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Imports RenreDex.DuLieu
Imports RenreDex.SG.mSGFunctions
Imports RenreDex.SG.mSGFormat

Imports RenreDex.TongDT
Imports RenreDex.TinhToan_ChietTinh

Namespace ExportExcel_QT

    Partial Module mExport_ChietTinh


#Region "Export Chiet Tinh Deep"
        ''' <summary>
        ''' Returns True after writing the rows and moving RowIndex one row past them. Returns
        ''' False, with RowIndex advanced by one, when the table is missing or empty. When an
        ''' exception is reported, the function ends without a Return, so it yields the default
        ''' False.
        ''' </summary>
        Private Function Write_ChietTinh_HM_ChietTinhDoc_ThuyLoi(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WBV As WorkbookView, ByVal WS As IWorksheet, ByRef RowIndex As Integer) As Boolean
            Try
                With WS
                    Dim RowDatas As DataTable

                    RowDatas = HMData.Datas("GridChietTinh")

                    ' The info string is split on ";" and is used only when it has exactly five
                    ' fields. Field 0 is ignored, and fields 1 to 4 set module-level flags, each
                    ' falling back to its given default when it does not parse. With any other
                    ' field count, the flags keep whatever values they already had.
                    Dim sSels = Split(HMData.DatasInfos("GridChietTinh"), ";")
                    If sSels.Length = 5 Then

                        GridChietTinh_CoPhanTichBuGia = BrameNix.Converts.ToBool(sSels(1), True)
                        NhanHeSoTruocBuGiaCM = BrameNix.Converts.ToBool(sSels(2), False)
                        ChiTinhCPVatTu = BrameNix.Converts.ToBool(sSels(3), False)

                        GridChietTinh_HienMSVT = BrameNix.Converts.ToBool(sSels(4), True)

                    End If


                    ' A missing or empty table still consumes one sheet row, so the caller's next
                    ' item starts after a gap.
                    If RowDatas Is Nothing Then
                        RowIndex += 1

                        Return False
                    End If


                    If RowDatas.Rows.Count = 0 Then
                        RowIndex += 1

                        Return False
                    End If


                    ' Whole columns C and D are set to text format, so codes written there are
                    ' kept as text and not turned into numbers.
                    .Range("C8:D8").EntireColumn.NumberFormat = "@"

                    ' One parser object is reused for every stored cell string to get the value to
                    ' write. Some branches replace it with a new Range built from column 9 to read
                    ' that cell's stored formula.
                    Dim ranValue As New WelroVan.Range(-1, -1, 0, 0)

                    Dim sATbl As String
                    Dim sPre_NHOM As String = ""
                    Dim sPre2_NHOM As String = ""

                    Dim RS() As DataRow

                    ' An empty filter with a sort on the "RowIndex" column returns every row
                    ' ordered by its original position. Every running marker below depends on that
                    ' order.
                    RS = RowDatas.Select("", "RowIndex")

                    ' The block's first sheet row is remembered. It picks the title font size, and
                    ' the closing column formats start from it.
                    Dim HMiCTstartRowIndex As Integer = RowIndex

                    ' GN_startRowIndex marks the first sheet row of the current work block. It
                    ' stays -1 while no block is open, and the "> 0" checks treat that as nothing
                    ' to close.
                    Dim GN_startRowIndex As Integer = -1
                    Dim THRowsIndex As Integer = -1

                    Dim MSCV As String = ""
                    Dim ThanhPhanHP As String = ""
                    Dim MSVT As String
                    Dim DVTinh As String = ""
                    Dim ThanhTien_D As Double

                    ' VL_startRowIndex is the header row of the open VL/NC/M group. BuGiaRowIndex
                    ' is that group's price-adjustment header row. Both are -1 when unset.
                    Dim VL_startRowIndex As Integer = -1
                    Dim BuGiaRowIndex As Integer = -1

                    ' The cost type of the current group decides which price sheet and which KLQT
                    ' column the item rows link to. The initial "VL" does not start with "NhomVL",
                    ' so item rows before any group header get no price link.
                    Dim loaiphi As String = "VL" '"NhomVL"

                    Dim iBangGiaRow As Integer = -1
                    Dim PTVT_RowIndex As Integer = -1

                    Dim sTL As String = ""
                    Dim sTLrowid As Integer = -1
                    Dim ThietBiIndex_foThueVAT As Integer = -1

                    ' These strings collect "+term" pieces for the group as item rows go by. Each
                    ' use drops the leading plus with Substring(1).
                    Dim CongThucPhanTramCP As String = ""

                    Dim ChiTietNguyenGia As String = ""
                    Dim ChiTietGiaNC As String = ""
                    Dim hsTM As String = ""

                    Dim iGrand As Integer = -1


                    ' Indexes are zero-based for Cells and Range, while A1 strings need the row
                    ' plus one. In VB, "+" binds tighter than "&", so an expression such as "!C" &
                    ' sTLrowid + 1 adds before it joins the strings.
                    For iR = 0 To RS.Length - 1


                        ' sPre_NHOM takes the previous row's group and sPre2_NHOM the current
                        ' row's group. Branches use the pair to see what came just before.
                        sPre_NHOM = sPre2_NHOM
                        sPre2_NHOM = RS(iR)("Nhom")

                        THRowsIndex = RS(iR)("RowIndex")

                        MSVT = RS(iR)("MSVT")


#Region "Ghi chi tiet DG"
                        'Ghi đầy đủ các thông tin từ Vật tư, Nhân công đến Máy thi công.

                        For iCol As Integer = 0 To 9

                            ' Columns 0 to 9 of the data row map to sheet columns A to J. Each
                            ' stored string is parsed, and its value is written as-is before any
                            ' formula replaces it.
                            sATbl = RS(iR)(iCol)

                            ranValue.FromStr(1, 1, sATbl)

                            .Cells(RowIndex, iCol).Value = ranValue.Value

                            If iCol = 9 Then
                                ' The key joins the item index, "J" and the one-based original
                                ' row, so item 2 at stored RowIndex 7 gives "2J8". Only the first
                                ' address written for a key is kept.
                                Dim sKey As String = iHMIndex & "J" & (THRowsIndex + 1)
                                Dim sAddress As String = .Cells(RowIndex, iCol).Address

                                If Not ChietTAdressMap.ContainsKey(sKey) Then ChietTAdressMap.Add(sKey, sAddress)
                            End If


                        Next 'iCol
#End Region

                        Select Case sPre2_NHOM

                            Case "TH" 'Tong hop

                                Dim r0 As IRange

                                r0 = .Range(RowIndex, 0, RowIndex, 9)
                                r0.Merge()

                                r0.HorizontalAlignment = HAlign.Center
                                With r0.Font
                                    .Bold = True
                                    ' A TH row gets size 14 when it is the first row of this
                                    ' item's block, and size 11 otherwise.
                                    .Size = IIf(RowIndex = HMiCTstartRowIndex, 14, 11)
                                End With

                            Case "CH" 'chi phi
                                Dim r0 As IRange

                                r0 = .Range(RowIndex, 0, RowIndex, 9)
                                With r0
                                    .HorizontalAlignment = HAlign.Center
                                    .WrapText = True
                                    .VerticalAlignment = VAlign.Center

                                    With .Font
                                        .Bold = True
                                    End With
                                End With

                                SetBorders(.Range(RowIndex, 0, RowIndex, 9), SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.Continuous)

                                ' This writes the fixed cell D5, whatever the current row is.
                                .Cells("D5").Value = "Mã hiệu"

                            Case "CV"

                                sTL = RS(iR)("TLRows")

                                ' FindTLRow gives the work's zero-based row on the KLQT sheet.
                                ' Only values above 0 are used for links below.
                                sTLrowid = FindTLRow(RS(iR), iHMIndex, sTL, sTLrowid, False)

                                iGrand = -1

                                If TienLuong_RowIndexConversionInv.ContainsKey(sTLrowid) Then

                                    sATbl = TienLuong_RowIndexConversionInv.Item(sTLrowid)

                                    ' The inverse map's value is split on ">" and its second part
                                    ' becomes iGrand, so "x>3" gives 3, with 0 when it does not
                                    ' parse. iGrand stays -1 when the KLQT row has no entry. It is
                                    ' part of the THM lookup key.
                                    iGrand = BrameNix.Converts.ToInt(Split(sATbl, ">")(1), 0)

                                End If

                                ' A new work row closes the previous work block with hairline
                                ' borders and top alignment, from that block's start down to the
                                ' row above.
                                If GN_startRowIndex > 0 Then

                                    '9-Vẽ đường viền trên cho dòng tiếp theo (để thực hiện vẽ đường viền dưới cho dòng THTL gần nhất phía trên)
                                    SetBorders(.Range(GN_startRowIndex, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)

                                    .Range(GN_startRowIndex, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                                End If


                                ' Any material/labor/machine group still open from the previous
                                ' work is closed by EndNhomVT at the current row.
                                If VL_startRowIndex > 0 Then
                                    ''VL NC M

                                    EndNhomVT(WS, sPre_NHOM, VL_startRowIndex, RowIndex)


                                End If

                                GN_startRowIndex = RowIndex

                                ' With a KLQT row found, columns C to F show live links. Columns C
                                ' and D both read KLQT column C, E reads column D and F reads
                                ' column E. For example, sTLrowid 20 gives "='<KLQT>'!C21".
                                If sTLrowid > 0 Then

                                    .Range(RowIndex, 2, RowIndex, 9).NumberFormat = "General"
                                    .Cells(RowIndex, 2).Formula = "=" & "'" & WSName_KLQT & "'" & "!C" & sTLrowid + 1
                                    .Cells(RowIndex, 3).Formula = .Cells(RowIndex, 2).Formula

                                    .Cells(RowIndex, 4).Formula = "=" & "'" & WSName_KLQT & "'" & "!D" & sTLrowid + 1
                                    .Cells(RowIndex, 5).Formula = "=" & "'" & WSName_KLQT & "'" & "!E" & sTLrowid + 1

                                End If

                                With RS(iR)

                                    ' The code, name and unit are parsed to their display values
                                    ' and kept. The TongCP row of this work uses them for its map
                                    ' key, and the THM lookups use MSCV.
                                    MSCV = .Item("MSCV")

                                    ranValue.FromStr(1, 1, MSCV)
                                    MSCV = CStr(ranValue.Value)


                                    ThanhPhanHP = .Item("ThanhPhanHP")
                                    ranValue.FromStr(1, 1, ThanhPhanHP)
                                    ThanhPhanHP = CStr(ranValue.Value)


                                    DVTinh = .Item("DVTinh")
                                    ranValue.FromStr(1, 1, DVTinh)
                                    DVTinh = CStr(ranValue.Value)

                                End With

                            Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"


                                ' A new group header first closes the previous group at this row,
                                ' then becomes the start of the new group.
                                EndNhomVT(WS, sPre_NHOM, VL_startRowIndex, RowIndex)

                                VL_startRowIndex = RowIndex

                                'Các dòng: Vật liệu/Nhân công/Máy thi công... 
                                .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue

                                Select Case sPre2_NHOM

                                    Case "NhomVL"

                                        ' loaiphi chooses the price sheet (Giá VL, Giá NC, Giá
                                        ' Máy) and the KLQT column (V, W, X) for the item rows
                                        ' that follow.
                                        loaiphi = "NhomVL"

                                        If TuDongTinhLaiDonGia_VL AndAlso sTLrowid > 0 Then
                                            ' When TuDongTinhLaiDonGia_VL is set and the work has a row on
                                            ' wsTL, that row links back to this group's J total. NhomVL and NhomVLC
                                            ' both use column 13, NhomVLP uses 14, NhomNC 15 and
                                            ' NhomM 16.
                                            wsTL.Cells(sTLrowid, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If

                                    Case "NhomVLC"

                                        loaiphi = "NhomVLC"

                                        If TuDongTinhLaiDonGia_VL AndAlso sTLrowid > 0 Then
                                            wsTL.Cells(sTLrowid, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If

                                    Case "NhomVLP"

                                        loaiphi = "NhomVLP"

                                        If TuDongTinhLaiDonGia_VL AndAlso sTLrowid > 0 Then
                                            wsTL.Cells(sTLrowid, 14).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If

                                    Case "NhomNC"
                                        loaiphi = "NhomNC"
                                        If TuDongTinhLaiDonGia_VL AndAlso sTLrowid > 0 Then
                                            wsTL.Cells(sTLrowid, 15).Formula = "='Chiết tính'!J" & RowIndex + 1

                                        End If


                                    Case "NhomM"
                                        loaiphi = "NhomM"

                                        If TuDongTinhLaiDonGia_VL AndAlso sTLrowid > 0 Then
                                            wsTL.Cells(sTLrowid, 16).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If

                                        ' Only the machine group clears the price-adjustment
                                        ' header and the three collected machine formulas. The
                                        ' other groups keep whatever was collected before.
                                        BuGiaRowIndex = -1

                                        ChiTietNguyenGia = ""
                                        ChiTietGiaNC = ""
                                        hsTM = ""

                                End Select

                                ' Every group header starts a fresh percentage formula and clears
                                ' the VAT item marker, so Z...999 lines and THM terms see only the
                                ' current group.
                                CongThucPhanTramCP = ""
                                ThietBiIndex_foThueVAT = -1


                            Case "VT" 'Vat Tu

                                iBangGiaRow = -1

                                ' The item's zero-based PTVT row, when found above 0, feeds column
                                ' G. Otherwise column G keeps the stored value.
                                PTVT_RowIndex = FindPTVTRow(RS(iR), iHMIndex, sTLrowid)
                                If PTVT_RowIndex > 0 Then

                                    .Cells(RowIndex, 6).Formula = "=" & "PTVT!G" & PTVT_RowIndex + 1

                                End If

                                .Cells(RowIndex, 6).NumberFormat = "###,##0.0000"

                                iBangGiaRow = -1

                                ' Every other item in the group appends its own G*H term to
                                ' CongThucPhanTramCP. A Z...999 line therefore covers only the items above it,
                                ' never the ones below.
                                If MSVT.StartsWith("Z") And MSVT.EndsWith("999") Then

                                    ' The percentage formula is set to zero first. It is replaced
                                    ' only when at least one item term has been collected.
                                    .Cells(RowIndex, 7).Formula = "=" & "(0)/100"

                                    If CongThucPhanTramCP.Length >= 2 Then
                                        ' CongThucPhanTramCP holds terms such as "+G12*H12+G13*H13".
                                        ' Substring(1) drops the leading plus, giving
                                        ' "=(G12*H12+G13*H13)/100", so this line is priced as a
                                        ' percentage of the items listed above it.
                                        .Cells(RowIndex, 7).Formula = "=" & "(" & CongThucPhanTramCP.Substring(1) & ")/100"

                                    End If

                                    ThietBiIndex_foThueVAT = RowIndex

                                    .Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(loaiphi = "NhomM", "X", IIf(loaiphi = "NhomNC", "W", "V")) & sTLrowid + 1

                                Else

                                    'Gia Tong Hop
                                    CongThucPhanTramCP += "+Gz*Hz".Replace("z", CStr(RowIndex + 1))

                                    If loaiphi = "NhomM" Then

                                        ' Machine prices come from 'Giá Máy', column J when
                                        ' CoBuGiaCM is set and column O otherwise. The lookup
                                        ' returns a zero-based row, and only values above 0 are
                                        ' linked.
                                        iBangGiaRow = FindMRow(RS(iR), iHMIndex)

                                        If iBangGiaRow > 0 Then

                                            .Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & iBangGiaRow + 1

                                        End If

                                    ElseIf loaiphi = "NhomNC" Then

                                        iBangGiaRow = FindNCRow(RS(iR), iHMIndex)

                                        If iBangGiaRow > 0 Then

                                            .Cells(RowIndex, 7).Formula = "='Giá NC'!K" & iBangGiaRow + 1

                                        End If

                                    ElseIf loaiphi.StartsWith("NhomVL") Then
                                        iBangGiaRow = FindVLRow(RS(iR), iHMIndex)

                                        If iBangGiaRow > 0 Then

                                            .Cells(RowIndex, 7).Formula = "='Giá VL'!V" & iBangGiaRow + 1

                                        End If

                                    End If

                                End If

                                .Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(loaiphi = "NhomM", "X", IIf(loaiphi = "NhomNC", "W", "V")) & sTLrowid + 1
                                'Thanh Tien
                                .Cells(RowIndex, 9).Formula = "=PRODUCT(Gz;Hz;Iz)".Replace("z", RowIndex + 1)


                                If loaiphi = "NhomM" Then
                                    If iBangGiaRow > 0 Then

                                        ChiTietNguyenGia += ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                        ChiTietGiaNC += ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                        hsTM += ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)

                                    End If

                                End If


                            Case "BuGia"

                                'Can Bu gia nhan cong, May,...


                                Dim sNoiDung As String = Converts.ToStr(.Cells(RowIndex, 4).Value, "")

                                ' Column E's text, in lower case, picks the sum. "nguyên giá" uses
                                ' the K sum, "lái" the L sum and "nhiên liệu" the M sum. Without a
                                ' match, or when the chosen sum is empty, the stored J stays.
                                If sNoiDung <> "" Then

                                    sNoiDung = sNoiDung.ToLower()

                                    If sNoiDung.Contains("nguyên giá") Then

                                        If ChiTietNguyenGia <> "" Then

                                            .Cells(RowIndex, 9).Formula = "=" & ChiTietNguyenGia.Substring(1)
                                        End If

                                    ElseIf sNoiDung.Contains("lái") Then


                                        If ChiTietGiaNC <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & ChiTietGiaNC.Substring(1)
                                        End If

                                    ElseIf sNoiDung.Contains("nhiên liệu") Then


                                        If hsTM <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & hsTM.Substring(1)
                                        End If

                                    End If

                                End If

                                ' Once a price-adjustment header exists, each detail row rewrites
                                ' the header's J as the sum of every row from just below the
                                ' header to this one, so the last detail row decides. With header
                                ' row 30 and RowIndex 33, this gives "=SUM(J32:J34)", plus any THM
                                ' term.
                                If BuGiaRowIndex > 0 Then
                                    'thiet bi thue VAT

                                    Dim sFormul_thuebao As String = ""

                                    If ThietBiIndex_foThueVAT > 0 Then
                                        Dim THMRowIndex = 0

                                        If THM_CVMap.ContainsKey(iHMIndex & ">" & MSCV & ">" & iGrand) Then

                                            THMRowIndex = THM_CVMap.Item(iHMIndex & ">" & MSCV & ">" & iGrand)

                                            If THMRowIndex > 0 Then

                                                'Ap %
                                                sFormul_thuebao = "+PRODUCT(G" & ThietBiIndex_foThueVAT + 1 & _
                                                                  ";I" & ThietBiIndex_foThueVAT + 1 & _
                                                                  ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"

                                            End If

                                        End If

                                    End If


                                    .Cells(BuGiaRowIndex, 9).Formula = "=SUM(J" & BuGiaRowIndex + 2 & ":J" & RowIndex + 1 & ")" & sFormul_thuebao

                                End If

                            Case "NhomBuGia1"  'for Giá NC và Giá Máy

                                ' The header row is recorded before the text check. Even a header
                                ' with empty text becomes the row that later BuGia rows sum into.
                                BuGiaRowIndex = RowIndex

                                Dim sNoiDung As String = Converts.ToStr(.Cells(RowIndex, 4).Value, "")

                                ' Exit Select leaves only the Select Case. The code after it still
                                ' runs, including the "#" check and the row advance.
                                If sNoiDung = "" Then

                                    Exit Select

                                End If


                                ' The THM term for the header is built the same way as on BuGia
                                ' rows and added after the chosen machine sum.
                                Dim sFormul_thuebao As String = ""

                                If ThietBiIndex_foThueVAT > 0 Then
                                    Dim THMRowIndex = 0

                                    If THM_CVMap.ContainsKey(iHMIndex & ">" & MSCV & ">" & iGrand) Then

                                        THMRowIndex = THM_CVMap.Item(iHMIndex & ">" & MSCV & ">" & iGrand)

                                        If THMRowIndex > 0 Then

                                            'Ap %
                                            sFormul_thuebao = "+PRODUCT(G" & ThietBiIndex_foThueVAT + 1 & _
                                                              ";I" & ThietBiIndex_foThueVAT + 1 & _
                                                              ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"

                                        End If

                                    End If

                                End If

                                sNoiDung = sNoiDung.ToLower()

                                If sNoiDung.Contains("nguyên giá") Then

                                    If ChiTietNguyenGia = "" Then Exit Select

                                    .Cells(RowIndex, 9).Formula = "=" & ChiTietNguyenGia.Substring(1) & sFormul_thuebao


                                ElseIf sNoiDung.Contains("lái") Then

                                    If ChiTietGiaNC = "" Then Exit Select

                                    .Cells(RowIndex, 9).Formula = "=" & ChiTietGiaNC.Substring(1) & sFormul_thuebao

                                ElseIf sNoiDung.Contains("nhiên liệu") Then

                                    If hsTM = "" Then Exit Select

                                    .Cells(RowIndex, 9).Formula = "=" & hsTM.Substring(1) & sFormul_thuebao

                                End If



                            Case "NhomBuGia"

                                ' NhomBuGia follows the same steps as NhomBuGia1: it marks the
                                ' header and writes the sum chosen by its text, plus the THM term.
                                BuGiaRowIndex = RowIndex

                                Dim sNoiDung As String = Converts.ToStr(.Cells(RowIndex, 4).Value, "")

                                If sNoiDung = "" Then

                                    Exit Select

                                End If


                                Dim sFormul_thuebao As String = ""

                                If ThietBiIndex_foThueVAT > 0 Then
                                    Dim THMRowIndex = 0

                                    If THM_CVMap.ContainsKey(iHMIndex & ">" & MSCV & ">" & iGrand) Then

                                        THMRowIndex = THM_CVMap.Item(iHMIndex & ">" & MSCV & ">" & iGrand)

                                        If THMRowIndex > 0 Then

                                            'Ap %
                                            sFormul_thuebao = "+PRODUCT(G" & ThietBiIndex_foThueVAT + 1 & _
                                                              ";I" & ThietBiIndex_foThueVAT + 1 & _
                                                              ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"

                                        End If

                                    End If

                                End If


                                sNoiDung = sNoiDung.ToLower()

                                If sNoiDung.Contains("nguyên giá") Then

                                    If ChiTietNguyenGia = "" Then Exit Select

                                    .Cells(RowIndex, 9).Formula = "=" & ChiTietNguyenGia.Substring(1) & sFormul_thuebao


                                ElseIf sNoiDung.Contains("lái") Then

                                    If ChiTietGiaNC = "" Then Exit Select

                                    .Cells(RowIndex, 9).Formula = "=" & ChiTietGiaNC.Substring(1) & sFormul_thuebao

                                ElseIf sNoiDung.Contains("nhiên liệu") Then

                                    If hsTM = "" Then Exit Select

                                    .Cells(RowIndex, 9).Formula = "=" & hsTM.Substring(1) & sFormul_thuebao


                                End If


                            Case "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"

                                ' Column G is the base for the coefficient. Right after a
                                ' coefficient row, it is J of the row above, since RowIndex is
                                ' zero-based. After a price-adjustment header, it sums the group
                                ' up to that header, leaving out the detail rows the header
                                ' already totals. Otherwise it sums from the row after the group
                                ' header down to the row above. For example, start 10 and RowIndex
                                ' 15 give "=SUM(J12:J15)".
                                If sPre_NHOM.StartsWith("HSCP:") Then
                                    'M2: Tinh Thanh tien = DonGiaSauThue
                                    .Cells(RowIndex, 7).Formula = "=J" & RowIndex

                                ElseIf BuGiaRowIndex > 0 Then

                                    .Cells(RowIndex, 7).Formula = "=SUM(J" & VL_startRowIndex + 2 & ":J" & BuGiaRowIndex + 1 & ")"

                                Else

                                    .Cells(RowIndex, 7).Formula = "=SUM(J" & VL_startRowIndex + 2 & ":J" & RowIndex & ")"
                                End If

                                Dim loaihs As String

                                If sPre2_NHOM.StartsWith("TichCacHeSo:") Then

                                    ' The suffix after "TichCacHeSo:" picks the coefficient names.
                                    ' "VLC" and "VLP" are compared in upper case, so "VLp" also
                                    ' maps to "VL".
                                    loaihs = sPre2_NHOM.Replace("TichCacHeSo:", "")

                                    If loaihs.ToUpper = "VLC" Or loaihs.ToUpper = "VLP" Then
                                        loaihs = "VL"
                                    End If

                                    ' Materials use only "hsRVL". Labor and machines multiply the
                                    ' hsBG, hsR and hsKV coefficients found by FindHeSoAddress for
                                    ' this item.
                                    If loaihs = "VL" Then

                                        .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & loaihs, iHMIndex)


                                    Else

                                        .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & loaihs, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & loaihs, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & loaihs, iHMIndex)

                                    End If

                                Else

                                    ' Substring(5) drops the five characters of "HSCP:", so
                                    ' "HSCP:hsRNC" becomes "hsRNC".
                                    .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sPre2_NHOM.Substring(5), iHMIndex)

                                End If

                                .Cells(RowIndex, 9).Formula = "=Hz*Iz".Replace("z", RowIndex + 1)


                            Case "HSCP:hsTTPK"

                                ' The row is recorded in PercentageRows once, and the open group
                                ' is closed here. The resets mean later rows start with no group,
                                ' no price-adjustment header and no cost type.
                                If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)


                                EndNhomVT(WS, sPre_NHOM, VL_startRowIndex, RowIndex)

                                VL_startRowIndex = -1
                                BuGiaRowIndex = -1

                                loaiphi = ""

                                ChiTietNguyenGia = ""
                                ChiTietGiaNC = ""
                                hsTM = ""


                                With .Cells(RowIndex, 6)
                                    Dim TAdress As String

                                    ' A percentage typed with a decimal comma, such as "5,5%", has
                                    ' its comma replaced by a dot. Then the cell is formatted as a
                                    ' percentage with three decimals.
                                    TAdress = .Value
                                    If TAdress IsNot Nothing Then
                                        If TAdress.Contains("%") Then
                                            .Value = TAdress.Replace(",", ".")
                                        End If
                                    End If

                                    .NumberFormat = "##0.000%"
                                End With

                                ' The stored J formula is moved from the row's original RowIndex
                                ' to its sheet row by RelocateFormula. If assigning the result
                                ' fails, the exception is swallowed and the parsed value stays in
                                ' J.
                                ranValue = New Range(Converts.ToStr(RS(iR).Item(9), ""))
                                sATbl = "=" & RelocateFormula(ranValue.Formula, RS(iR).Item("RowIndex"), RowIndex)
                                Try

                                    .Cells(RowIndex, 9).Formula = sATbl

                                Catch ex As Exception
                                End Try


                            Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM"

                                ' G follows the same three-way choice as the
                                ' product-of-coefficients rows. The coefficient name is the group
                                ' code without its "HSCP:" prefix.
                                If sPre_NHOM.StartsWith("HSCP:") Then
                                    'M2: Tinh Thanh tien = DonGiaSauThue
                                    .Cells(RowIndex, 7).Formula = "=J" & RowIndex

                                ElseIf BuGiaRowIndex > 0 Then

                                    .Cells(RowIndex, 7).Formula = "=SUM(J" & VL_startRowIndex + 2 & ":J" & BuGiaRowIndex + 1 & ")"
                                Else

                                    .Cells(RowIndex, 7).Formula = "=SUM(J" & VL_startRowIndex + 2 & ":J" & RowIndex & ")"
                                End If

                                .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sPre2_NHOM.Substring(5), iHMIndex)

                                .Cells(RowIndex, 9).Formula = "=Hz*Iz".Replace("z", RowIndex + 1)


                            Case "TongCP" 'TONG CHI PHI TRUOC THUE

                                ' The first formula adds J of the two rows above, because "J" &
                                ' RowIndex is the previous sheet row. RowIndex 50 gives
                                ' "=J49+J50". The relocated stored formula then replaces it.
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex

                                With .Range(RowIndex, 0, RowIndex, 9).Font
                                    .Bold = True
                                    .Color = System.Drawing.Color.Blue

                                    .Size = 10
                                End With

                                sATbl = RS(iR).Item("ThanhTien")
                                ranValue.FromStr(1, 1, sATbl)

                                ' The stored amount is parsed to a number, 0 when unreadable, and
                                ' becomes part of the work's map key together with the saved code,
                                ' name and unit.
                                ThanhTien_D = Converts.ToDbl(ranValue.Value, 0)

                                ranValue = New Range(Converts.ToStr(RS(iR).Item(9), ""))

                                .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(ranValue.Formula, RS(iR).Item("RowIndex"), RowIndex)

                                sATbl = ChietTinh_CVMap_GetKey(iHMIndex, "", MSCV, ThanhPhanHP, DVTinh, ThanhTien_D, -1)

                                ' Only the first J address for a key is stored. A duplicate key
                                ' leaves the existing entry untouched.
                                If ChietTinh_CVMap.ContainsKey(sATbl) Then

                                Else

                                    ChietTinh_CVMap.Add(sATbl, "J" & (RowIndex + 1))

                                End If


                            Case "CPTrucTiep" ' Chi phi truc tiep

                                ' The open group is closed here only when the row just before was
                                ' an item row.
                                If sPre_NHOM = "VT" Then
                                    'Tinh tong thanh tien vat tu
                                    EndNhomVT(WS, sPre_NHOM, VL_startRowIndex, RowIndex)

                                End If

                                ranValue = New Range(Converts.ToStr(RS(iR).Item(9), ""))
                                .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(ranValue.Formula, RS(iR).Item("RowIndex"), RowIndex)


                            Case "HSCP:hsCPC" 'Chi phí khác

                                ' The percentage text is normalized the same way as on hsTTPK rows
                                ' and recorded in PercentageRows, but no percentage number format
                                ' is set.
                                With .Cells(RowIndex, 6)

                                    Dim TAdress As String

                                    TAdress = .Value
                                    If TAdress IsNot Nothing Then
                                        If TAdress.Contains("%") Then
                                            .Value = TAdress.Replace(",", ".")
                                        End If
                                    End If


                                    If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)

                                End With

                                ranValue = New Range(Converts.ToStr(RS(iR).Item(9), ""))
                                .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(ranValue.Formula, RS(iR).Item("RowIndex"), RowIndex)

                            Case Else


                                ' Any other "HSCP:" row is handled as a percentage row. Every row
                                ' in this branch then gets its stored J formula moved to its sheet
                                ' row.
                                If sPre2_NHOM.StartsWith("HSCP:") Then
                                    '%: Thue GTGT
                                    With .Cells(RowIndex, 6)

                                        Dim TAdress As String

                                        TAdress = .Value
                                        If TAdress IsNot Nothing Then
                                            If TAdress.Contains("%") Then
                                                .Value = TAdress.Replace(",", ".")
                                            End If
                                        End If


                                        If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)

                                    End With

                                End If

                                ranValue = New Range(Converts.ToStr(RS(iR).Item(9), ""))
                                .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(ranValue.Formula, RS(iR).Item("RowIndex"), RowIndex)

                                If sPre2_NHOM = "CPTruocThue" Or sPre2_NHOM = "CPSauThue" Then
                                    With .Range(RowIndex, 0, RowIndex, 9).Font
                                        .Bold = True
                                        .Size = 10
                                    End With

                                End If

                        End Select

                        ' A "#" code marks the last row of a work. It closes the block above,
                        ' copies C's value into D, and gives this row its own hairline border and
                        ' bold 10-point font.
                        If Converts.ToStr(RS(iR).Item("MSCV"), "") = "#" Then

                            If GN_startRowIndex > 0 Then
                                ''VL NC M

                                '9-Vẽ đường viền trên cho dòng tiếp theo (để thực hiện vẽ đường viền dưới cho dòng THTL gần nhất phía trên)
                                SetBorders(.Range(GN_startRowIndex, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)

                                .Range(GN_startRowIndex, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top

                            End If

                            .Cells(RowIndex, 3).Value = .Cells(RowIndex, 2).Value


                            'Thiết lập thành phần cuối cùng.
                            SetBorders(.Range(RowIndex, 0, RowIndex, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)

                            With .Range(RowIndex, 0, RowIndex, 9).Font
                                .Bold = True
                                .Size = 10
                            End With

                            GN_startRowIndex = -1
                            sPre_NHOM = ""

                        End If

                        ' Each data row takes exactly one sheet row, whichever branch ran.
                        RowIndex += 1

                    Next 'iR

                    ' A work block still open after the last row is closed down to the last
                    ' written row.
                    If GN_startRowIndex > 0 Then
                        'Thiết lập thành phần cuối cùng.
                        SetBorders(.Range(GN_startRowIndex, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)

                        .Range(GN_startRowIndex, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                    End If


                    ' RowIndex is now one past the last zero-based row, which is the A1 number of
                    ' the last written row. The ranges start at A1 row HMiCTstartRowIndex + 6, so
                    ' start 0 gives "B6:B<RowIndex>".
                    .Range("B" & HMiCTstartRowIndex + 6 & ":B" & RowIndex).HorizontalAlignment = HAlign.Center

                    .Range("E" & HMiCTstartRowIndex + 6 & ":E" & RowIndex).WrapText = True

                    .Range("F" & HMiCTstartRowIndex + 6 & ":F" & RowIndex).HorizontalAlignment = HAlign.Center

                    .Range("G" & HMiCTstartRowIndex + 6 & ":G" & RowIndex).HorizontalAlignment = HAlign.Right

                    .Range("I" & HMiCTstartRowIndex + 6 & ":I" & RowIndex).NumberFormat = "###,###,##0.0000"
                    .Range("H" & HMiCTstartRowIndex + 6 & ":H" & RowIndex).NumberFormat = "###,###,###,###,##0"


                    .Range("J" & HMiCTstartRowIndex + 6 & ":J" & RowIndex).NumberFormat = "###,###,###,###,##0"


                    ' Column C is hidden for the whole sheet. The D column keeps the visible code
                    ' copy.
                    .Range("C5").EntireColumn.Hidden = True

                End With '..WS


                ' One blank row is left after the block, so the next item starts below it.
                RowIndex += 1
                Return True

            Catch ex As Exception
                ' The error is reported under this function's name, and the function then returns
                ' False.
                BrameNix.mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinhDoc_ThuyLoi_HM", "", Nothing)
            End Try

        End Function

#End Region 'Export Chiet Tinh Deep




    End Module
End Namespace
