' Builds the "THNC" labour summary worksheet of a SpreadsheetGear workbook from each hạng mục's
' "Data8" table. Write_THNC first sets up the shared two-row header at rows 4–5. It then calls
' Write_THNC_HM once per hạng mục, passing a ByRef row cursor so each table starts where the
' previous one ended. Each table has a title block, parent rows marked "VT" in column A, hidden
' child rows linked by formula to the 'Tiên lượng', 'Giá NC' and PTVT sheets, and a SUMIF total
' row. Total and group rows are recorded in THNC_Map, which Write_THNC clears first; afterwards it
' hides columns by view mode, copies column widths and sets up the page.
Imports RenreDex.cExcel
Imports BrameNix.mConstN2S
Imports RenreDex.cHangMucs1
Imports RenreDex.SG
Imports MiraLio
Imports BrameNix
Namespace WeltaFen
Module mExport_THNC
    ''' <summary>
    ''' Name of the view menu, taken from the first ";" field of Data8's info string of the first
    ''' hạng mục; Write_THNC uses it to choose which columns to hide and falls back to
    ''' "mnu_BangCLGiaHT" when it is empty.
    ''' </summary>
    Private TenMnuBangDangXem As String = ""
    ''' <summary>
    ''' Zero-based sheet rows found while writing. Key "THNC" &amp; hạng mục index holds that
    ''' table's CỘNG HẠNG MỤC row, and "NhomQ"/"NhomT" hold group heading rows in QuanDoiMode. Only
    ''' the first row stored under each key is kept, and Write_THNC clears the table before each
    ''' export.
    ''' </summary>
    Friend THNC_Map As New Hashtable
    ''' <summary>
    ''' Reset at the start of each Write_THNC_HM and set when a hidden child row's column A reads
    ''' "NCD". When set, the land/construction labour split rows are added under the total, and the
    ''' cursor skips two extra rows.
    ''' </summary>
    Friend HasNCD = False
    ''' <summary>
    ''' Turns a stored cell string for a given column into what should be written at zero-based row
    ''' RowIndex, and reports through IsFormula whether the result is a formula. Formulas are
    ''' rebuilt with RowIndex + 1 because A1 references are one-based.
    ''' </summary>
    Private Function GetValueOrFormula(ByVal str As String, ByVal RowIndex As Integer, ByVal ColIndex As Integer, _
                                       ByRef IsFormula As Boolean) As Object
        Dim R As New WelroVan.Range(-1, -1, 0, 0)
        Select Case ColIndex
            Case 1
                IsFormula = False
                GetValueOrFormula = Converts.ToInt(str, 0)
            Case 2, 3, 4, 5
                IsFormula = False
                GetValueOrFormula = str
            Case 11 'Thành tiền Vật tư
                IsFormula = True
                GetValueOrFormula = "=J" & RowIndex + 1 & "*K" & RowIndex + 1
            Case 12, 13, 14, 15, 16, 17, 18, 19
                IsFormula = False
                If str = "" Then GetValueOrFormula = 0 : Exit Function
                ' The stored text is parsed through WelroVan.Range(1, 1, str) and its value is
                ' taken as a number; empty text short-circuits to 0.
                R = New WelroVan.Range(1, 1, str)
                GetValueOrFormula = Converts.ToDbl(R.Value, 0)
            Case 20 'Tong Nhan cong
                IsFormula = True
                GetValueOrFormula = "=SUM(M" & RowIndex + 1 & ":T" & RowIndex + 1 & ")"
            Case 21
                IsFormula = False
                If str = "" Then GetValueOrFormula = 0 : Exit Function
                R = New WelroVan.Range(1, 1, str)
                Dim F As String = R.Formula
                If F = "" Then
                    IsFormula = False
                    GetValueOrFormula = Converts.ToDbl(F, 0)
                    Exit Function
                End If
                ' Column 21 keeps only four formula shapes, rebased to the current row. For
                ' example, stored "=J3+U3" at RowIndex 9 becomes "=J10+U10": it fails the plain
                ' "=J"+integer test because "3+U3" is not an integer, so it reaches the "+U"
                ' check. Any other formula falls through to its numeric value.
                If F.StartsWith("=J") AndAlso Checks.IsInt(F.Substring(2)) Then
                    IsFormula = True
                    GetValueOrFormula = "=J" & RowIndex + 1
                    Exit Function
                End If
                If F.StartsWith("=L") AndAlso Checks.IsInt(F.Substring(2)) Then
                    IsFormula = True
                    GetValueOrFormula = "=L" & RowIndex + 1
                    Exit Function
                End If
                If F.StartsWith("=J") And F.Contains("+U") Then
                    IsFormula = True
                    GetValueOrFormula = "=J" & RowIndex + 1 & "+U" & RowIndex + 1
                    Exit Function
                End If
                If F.StartsWith("=L") And F.Contains("+U") Then
                    IsFormula = True
                    GetValueOrFormula = "=L" & RowIndex + 1 & "+U" & RowIndex + 1
                    Exit Function
                End If
                GetValueOrFormula = Converts.ToDbl(R.Value, 0)
            Case Else
                ' Other columns keep the stored formula text exactly as it is, without rebasing;
                ' without a formula they take the numeric value.
                R = New WelroVan.Range(1, 1, str)
                Dim F As String = R.Formula
                If F <> "" Then
                    IsFormula = True
                    GetValueOrFormula = F
                Else
                    IsFormula = False
                    GetValueOrFormula = Converts.ToDbl(R.Value, 0)
                End If
        End Select
    End Function
    ''' <summary>
    ''' Joins DataRow columns 2 through 26 into one string separated by ConstDefinition.sp_iDataRow.
    ''' On any exception it reports the error and returns an empty string.
    ''' </summary>
    Private Function DataRow2Str(ByVal DR As DataRow) As String
        Try
            With DR
                Dim rt As String = Converts.ToStr(.Item(2))
                For i As Integer = 3 To 26
                    rt &= ConstDefinition.sp_iDataRow & Converts.ToStr(.Item(i))
                Next
                Return rt
            End With
        Catch ex As Exception
            mEEr.Report(ex, "DataRow2VLStr")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Writes one hạng mục's table starting at zero-based row RowIndex and leaves RowIndex where
    ''' the next table should start. After reporting an exception it returns False, and RowIndex may
    ''' then have advanced only partly.
    ''' </summary>
    Private Function Write_THNC_HM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, _
                                   ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer) As Boolean
        Try
            HasNCD = False
            With WS
                ' Tables after the first halve the height of the spacer row that the final
                ' increments of this method left below the previous table.
                If iHMIndex > 0 Then
                    .Range("Az:Az".Replace("z", RowIndex)).EntireRow.RowHeight /= 2
                End If

                'BẢNG TỔNG HỢP NHÂN CÔNG
                With .Range("A" & RowIndex + 1 & ":AA" & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    With .Font
                        .Size = 14
                        .Bold = True
                    End With
                    .Value = "BẢNG TỔNG HỢP NHÂN CÔNG"
                End With
                RowIndex += 1

                'Cong trinh
                With .Range("A" & RowIndex + 1 & ":AA" & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    With .Font
                        .Size = 11
                        .Bold = True
                    End With
                    .Value = "CÔNG TRÌNH: " & mExport1File_Eta.TenCT
                End With
                RowIndex += 1

                'Ten hang muc
                With .Range("A" & RowIndex + 1 & ":AA" & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    With .Font
                        .Size = 11
                        .Bold = True
                    End With
                    .Value = "HẠNG MỤC: " & HMData.TenHM
                End With
                RowIndex += 1

                ' The first table's title ends at RowIndex 3, just above the header Write_THNC
                ' built at rows 4–5. Later tables copy that header under their own title and halve
                ' its second row, as row 5 is halved.
                If RowIndex > 5 Then
                    .Range("A4:AA5").Copy(.Range("A" & RowIndex + 1 & ":AA" & RowIndex + 1))
                    .Range("Az:Az".Replace("z", RowIndex + 2)).EntireRow.RowHeight /= 2
                End If
                RowIndex += 2

                Dim UsedVTs As New Hashtable
                Dim CVTongHopRows As New List(Of Integer)  'Danh sach cac dong trong bang tong hop nhan cong tu cong viec

                ' A missing table, or one holding a single row, counts as an empty work list.
                ' Either case leaves one blank row and writes no totals.
                Dim VTDB As DataTable = HMData.Datas("Data8")
                If VTDB Is Nothing Then
                    RowIndex += 1
                ElseIf VTDB.Rows.Count() = 1 Then '1 CV trong.
                    RowIndex += 1
                Else
                    Dim cR As New WelroVan.Range(-1, -1, 0, 0)
                    Dim sager As String = ""
                    Dim MSVTNC As String = ""    'Dung de phan biet Vat tu voi Nhan cong
                    Dim ssTen As String = ""
                    Dim DVTinh As String = ""
                    Dim StartRowIndex As Integer = RowIndex
                    ' Rows are handled in the order of their RowIndex column. Each child row
                    ' relies on the last parent seen before it (PRowIndex, MSVTNC, ssTen, DVTinh),
                    ' so this ordering matters.
                    Dim drs() As DataRow = VTDB.Select("", "RowIndex")
                    Dim PRowIndex As Integer = -1 'Ky hieu dong Cha
                    Dim TatCaNhanCongDeuTamTinh As Boolean = False
                    Dim iTLNguyenLieuTamTinhThucTe As Integer
                    For i As Integer = 0 To drs.Length - 1
                        Dim DR As DataRow = drs(i)
                        Dim TLRowIndex As Integer
                        TLRowIndex = Converts.ToInt(DR.Item("TLRowIndex"), 0)
                        ' A negative TLRowIndex marks a parent item row; zero or more marks a
                        ' child row pointing at a 'Tiên lượng' row.
                        Dim IsVatTu As Boolean = (TLRowIndex < 0)
                        Dim KLTCT As Double
                        Dim KLDMT As Double
                        ' Parent fields MSVTNC, ssTen and DVTinh persist across the following
                        ' child rows, which pass them to PTVT_Map_Find; child rows set sager and
                        ' KLTCT instead. A "SUMVT" code with a nonzero KLVT makes the total row's
                        ' column J a SUMIF over parent rows.
                        If TLRowIndex < 0 Then
                            cR = New WelroVan.Range(1, 1, Converts.ToStr(DR.Item("MSVT")))
                            MSVTNC = cR.Value
                            cR = New WelroVan.Range(1, 1, Converts.ToStr(DR.Item("TenVT")))
                            ssTen = cR.Value
                            cR = New WelroVan.Range(1, 1, Converts.ToStr(DR.Item("DVTinh")))
                            DVTinh = cR.Value
                            cR = New WelroVan.Range(1, 1, Converts.ToStr(DR.Item("KLDM")))
                            KLDMT = Converts.ToDbl(cR.Value, 0)
                            If MSVTNC = "SUMVT" Then
                                TatCaNhanCongDeuTamTinh = Checks.GetCellDouble(Converts.ToStr(DR.Item("KLVT"))) <> 0
                            End If
                        Else
                            cR = New WelroVan.Range(1, 1, Converts.ToStr(DR.Item("MSVT")))
                            sager = cR.Value
                            cR = New WelroVan.Range(1, 1, Converts.ToStr(DR.Item("KLTC")))
                            KLTCT = Converts.ToDbl(cR.Value, 0)
                            cR = New WelroVan.Range(1, 1, Converts.ToStr(DR.Item("KLDM")))
                            KLDMT = Converts.ToDbl(cR.Value, 0)
                            If sager = "SUMVT" Then
                                TatCaNhanCongDeuTamTinh = Checks.GetCellDouble(Converts.ToStr(DR.Item("KLVT"))) <> 0
                            End If
                        End If
                        If IsVatTu Then
                            For ci As Integer = 1 To 5
                                Dim str As String = Converts.ToStr(DR.Item(ci))
                                cR = New WelroVan.Range(1, 1, str)
                                str = cR.Value
                                If ci = 1 AndAlso TLRowIndex >= 0 Then str = ""
                                WS.Cells(RowIndex, ci).Value = str
                            Next
                            ' A parent without a code is a group heading; its row is kept for the
                            ' QuanDoiMode group sums.
                            If MSVTNC = "" Then
                                CVTongHopRows.Add(RowIndex)
                            Else
                                WS.Cells(RowIndex, 0).Value = "VT"
                                'Tong ket KL Ca
                                If PRowIndex > 0 Then
                                    If AppMain.MyCT.IsRound Then
                                        WS.Cells(PRowIndex, 9).Formula = "=ROUND(SUM(J" & PRowIndex + 2 & ":J" & RowIndex & ");" & AppMain.MyCT.Round_KL & ")"
                                    Else
                                        WS.Cells(PRowIndex, 9).Formula = "=SUM(J" & PRowIndex + 2 & ":J" & RowIndex & ")"
                                    End If
                                End If
                                '-------------------------------
                                For ci As Integer = 10 To 24
                                    Dim str As String = Converts.ToStr(DR.Item(ci))
                                    cR = New WelroVan.Range(1, 1, str)
                                    WS.Cells(RowIndex, ci).Value = Converts.ToDbl(cR.Value, 0)
                                Next
                                Dim bTamTinhNguyenLieu As Boolean = False
                                ' The following row decides whether this item is provisional (tạm
                                ' tính). If no 'Tiên lượng' row is found for it, the normal price
                                ' lookup is used instead.
                                If i < drs.Length - 1 Then bTamTinhNguyenLieu = mExport_THVL.IsVTTamTinh(DR, drs(i + 1))
                                If bTamTinhNguyenLieu Then
                                    iTLNguyenLieuTamTinhThucTe = mExport_THVL.THVT_FindTLRow(drs(i + 1), iHMIndex, 1)
                                    If iTLNguyenLieuTamTinhThucTe <= 0 Then bTamTinhNguyenLieu = False
                                End If

                                If bTamTinhNguyenLieu Then
                                    ' Provisional items take K, M and X from column P of the
                                    ' matched 'Tiên lượng' row.
                                    If iTLNguyenLieuTamTinhThucTe > 0 Then WS.Cells(RowIndex, 10).Formula = "='Tiên lượng'!P" & iTLNguyenLieuTamTinhThucTe + 1
                                    If iTLNguyenLieuTamTinhThucTe > 0 Then WS.Cells(RowIndex, 12).Formula = "='Tiên lượng'!P" & iTLNguyenLieuTamTinhThucTe + 1
                                    If iTLNguyenLieuTamTinhThucTe > 0 Then WS.Cells(RowIndex, 23).Formula = "='Tiên lượng'!P" & iTLNguyenLieuTamTinhThucTe + 1
                                Else 'ko tam tinh
                                    ' Otherwise the item is matched in the 'Giá NC' sheet by code,
                                    ' name, unit and the four prices. If a match is found, D, E,
                                    ' K, M and X link to that row; if not, the stored numbers
                                    ' stay.
                                    Dim iGRowIndex As Integer = mExport_GiaNC.GiaNC_Map_Find(iHMIndex, MSVTNC, Converts.ToStr(DR.Item("TenVT")), Converts.ToStr(DR.Item("DVTinh")), Converts.ToDbl(DR.Item("GiaGoc"), 0), Converts.ToDbl(DR.Item("GiaTB"), 0), Converts.ToDbl(DR.Item("HSGiaTB"), 0), Converts.ToDbl(DR.Item("GiaHT"), 0))
                                    If iGRowIndex > 0 Then
                                        WS.Cells(RowIndex, 3).Formula = "='Giá NC'!D" & iGRowIndex + 1
                                        WS.Cells(RowIndex, 4).Formula = "='Giá NC'!E" & iGRowIndex + 1
                                        WS.Cells(RowIndex, 10).Formula = "='Giá NC'!G" & iGRowIndex + 1
                                        WS.Cells(RowIndex, 12).Formula = "='Giá NC'!H" & iGRowIndex + 1
                                        WS.Cells(RowIndex, 23).Formula = "='Giá NC'!K" & iGRowIndex + 1
                                    End If
                                End If

                                ' Row formulas, all on the same row: L = J*K, N = J*M, O = M−K, P
                                ' = J*O, R = M*Q, S = J*R, Y = J*X, Z = X−K and AA = J*Z.
                                WS.Cells(RowIndex, 11).Formula = "=J" & RowIndex + 1 & "*K" & RowIndex + 1 'Thanh tien vat lieu
                                WS.Cells(RowIndex, 13).Formula = "=J" & RowIndex + 1 & "*M" & RowIndex + 1 'Thanh tien Nhan cong trong dinh muc
                                WS.Cells(RowIndex, 14).Formula = "=M" & RowIndex + 1 & "-K" & RowIndex + 1 'Phan Chenh 1 doi truoc TQ
                                WS.Cells(RowIndex, 15).Formula = "=J" & RowIndex + 1 & "*O" & RowIndex + 1 'Thanh tien Nhan cong trong day chuyen: Nhan cong
                                WS.Cells(RowIndex, 17).Formula = "=M" & RowIndex + 1 & "*Q" & RowIndex + 1 'Thanh tien Nhan cong trong dinh muc truoc khi quanh day chuyen: TQ_may
                                WS.Cells(RowIndex, 18).Formula = "=J" & RowIndex + 1 & "*R" & RowIndex + 1 'Thanh tien  Nhan cong trong day chuyen: TQ May

                                WS.Cells(RowIndex, 24).Formula = "=J" & RowIndex + 1 & "*X" & RowIndex + 1
                                If AppMain.MyCT.IsRound Then
                                    WS.Cells(RowIndex, 25).Formula = "=ROUND(X" & RowIndex + 1 & "-K" & RowIndex + 1 & ";" & AppMain.MyCT.Round_KL & ")"
                                Else
                                    WS.Cells(RowIndex, 25).Formula = "=X" & RowIndex + 1 & "-K" & RowIndex + 1
                                End If
                                WS.Cells(RowIndex, 26).Formula = "=J" & RowIndex + 1 & "*Z" & RowIndex + 1
                                ' Following child rows and the next parent's J sum refer back to
                                ' this row.
                                PRowIndex = RowIndex
                            End If
                        Else
                            ' Child rows are written hidden, in gray italics; only the
                            ' "mnu_BangKLVTChiTiet" view unhides them.
                            With WS.Cells(RowIndex, 0).EntireRow
                                With .Font
                                    .Color = Drawing.Color.Gray
                                    .Italic = True
                                End With
                                .Hidden = True
                            End With
                            For ci As Integer = 2 To 9
                                Dim str As String = Converts.ToStr(DR.Item(ci))
                                cR = New WelroVan.Range(1, 1, str)
                                str = cR.Value
                                If ci = 1 AndAlso TLRowIndex >= 0 Then str = ""
                                WS.Cells(RowIndex, ci).Value = str
                            Next
                            ' -713812 means "no parent multiplier". CVTongHopParentRowIndex, keyed
                            ' "hạng mục index_TLRowIndex", holds "row;multiplier", and the
                            ' multiplier is read only when the row part is positive.
                            Dim CaParentRowIndex As Double
                            CaParentRowIndex = -713812
                            Dim zCVTHRowIndex As Integer
                            zCVTHRowIndex = -1
                            If mExport1File_Eta.CVTongHopParentRowIndex.ContainsKey(iHMIndex & "_" & TLRowIndex) Then
                                Dim arrStr() As String
                                arrStr = Split(mExport1File_Eta.CVTongHopParentRowIndex(iHMIndex & "_" & TLRowIndex), ";")
                                If arrStr.Length >= 2 Then
                                    zCVTHRowIndex = Converts.ToInt(arrStr(0), -1)
                                    If zCVTHRowIndex > 0 Then CaParentRowIndex = Converts.ToDbl(arrStr(1), 0)
                                End If
                            End If

                            ' A nonzero multiplier is passed to THVT_FindTLRow and also divides
                            ' KLTCT in the PTVT lookup; otherwise 1 and the plain KLTCT are used.
                            If CaParentRowIndex <> -713812 And CaParentRowIndex <> 0 Then
                                iTLNguyenLieuTamTinhThucTe = mExport_THVL.THVT_FindTLRow(drs(i), iHMIndex, CaParentRowIndex)
                            Else
                                iTLNguyenLieuTamTinhThucTe = mExport_THVL.THVT_FindTLRow(drs(i), iHMIndex, 1)
                            End If
                            If iTLNguyenLieuTamTinhThucTe > 0 Then
                                ' The value read back from column A decides the row's role. "VT"
                                ' is blanked so that the total SUMIFs, which add only "VT" rows,
                                ' skip child rows; "NCD" turns on the land labour split.
                                WS.Cells(RowIndex, 0).Value = "='Tiên lượng'!A" & iTLNguyenLieuTamTinhThucTe + 1
                                Dim sstts As String = Converts.ToStr(WS.Cells(RowIndex, 0).Value)
                                If sstts = "VT" Then WS.Cells(RowIndex, 0).Value = ""
                                If sstts.ToUpper = "NCD" Then HasNCD = True
                                WS.Cells(RowIndex, 2).Value = "='Tiên lượng'!C" & iTLNguyenLieuTamTinhThucTe + 1
                                WS.Cells(RowIndex, 4).Formula = "='Tiên lượng'!D" & iTLNguyenLieuTamTinhThucTe + 1
                                WS.Cells(RowIndex, 5).Formula = "='Tiên lượng'!E" & iTLNguyenLieuTamTinhThucTe + 1
                                WS.Cells(RowIndex, 6).Formula = "='Tiên lượng'!M" & iTLNguyenLieuTamTinhThucTe + 1
                                ' When a parent row is linked, G becomes the product of both rows'
                                ' column M. For example, zCVTHRowIndex 14 and own row 20 give
                                ' "='Tiên lượng'!M15*'Tiên lượng'!M21".
                                If zCVTHRowIndex > 0 Then 'Co gan dong Ca
                                    sstts = "='Tiên lượng'!" & "[col]" & zCVTHRowIndex + 1 & "*" & "'Tiên lượng'!" & "[col]" & iTLNguyenLieuTamTinhThucTe + 1
                                    sstts = sstts.Replace("[col]", "M")
                                    WS.Cells(RowIndex, 6).Formula = sstts
                                End If
                                WS.Cells(RowIndex, 8).Formula = "='Tiên lượng'!W" & iTLNguyenLieuTamTinhThucTe + 1
                            End If
                            ' A child row's hao phí J is the product G×H×I.
                            WS.Cells(RowIndex, 9).Formula = "=PRODUCT(G" & RowIndex + 1 & ";H" & RowIndex + 1 & ";I" & RowIndex + 1 & ")"
                            Dim iPTVTRowIndex As Integer
                            If CaParentRowIndex <> -713812 And CaParentRowIndex <> 0 Then
                                iPTVTRowIndex = mExport_PTVT.PTVT_Map_Find("VT", iHMIndex, iTLNguyenLieuTamTinhThucTe, MSVTNC, ssTen, DVTinh, KLTCT / CaParentRowIndex, KLDMT, -1, "", 0, "")
                            Else
                                iPTVTRowIndex = mExport_PTVT.PTVT_Map_Find("VT", iHMIndex, iTLNguyenLieuTamTinhThucTe, MSVTNC, ssTen, DVTinh, KLTCT, KLDMT, -1, "", 0, "")
                            End If
                            'Tim Vat tu khac nhan cong truoc do
                            If iPTVTRowIndex >= 0 Then
                                For i1 As Integer = 1 To 3
                                    If UsedVTs.ContainsKey(PRowIndex & "\" & iPTVTRowIndex) Then
                                        If CaParentRowIndex <> -713812 And CaParentRowIndex <> 0 Then
                                            iPTVTRowIndex = mExport_PTVT.PTVT_Map_Find("VT", iHMIndex, iTLNguyenLieuTamTinhThucTe, MSVTNC, ssTen, DVTinh, KLTCT / CaParentRowIndex, KLDMT, -1, "", i1, "")
                                        Else
                                            iPTVTRowIndex = mExport_PTVT.PTVT_Map_Find("VT", iHMIndex, iTLNguyenLieuTamTinhThucTe, MSVTNC, ssTen, DVTinh, KLTCT, KLDMT, -1, "", i1, "")
                                        End If
                                    End If
                                Next
                            End If
                            ' The pairing is recorded even for a miss (-1), so later children of
                            ' the same parent see it.
                            If Not UsedVTs.ContainsKey(PRowIndex & "\" & iPTVTRowIndex) Then UsedVTs.Add(PRowIndex & "\" & iPTVTRowIndex, "")
                            If iPTVTRowIndex > 0 Then WS.Cells(RowIndex, 7).Formula = "=PTVT!G" & iPTVTRowIndex + 1
                            ' A child whose code equals the parent's code gets a định mức of 1.
                            If sager = MSVTNC Then
                                WS.Cells(RowIndex, 7).Formula = "=1"
                            End If
                            ' A child's AA is its own hao phí times the parent's Z.
                            WS.Cells(RowIndex, 26).Formula = "=J" & RowIndex + 1 & "*Z" & PRowIndex + 1
                        End If
                        DR = Nothing
                        RowIndex += 1
                    Next
                    ' After the loop RowIndex is one past the last written row, so A{RowIndex} is
                    ' that last row itself. It is cleared here and, after the decrement, reused as
                    ' the CỘNG HẠNG MỤC row.
                    With WS.Range("A" & RowIndex & ":AA" & RowIndex)
                        .ClearContents()
                        With .Font
                            .Color = Drawing.Color.Blue
                            .Bold = True
                            .Size = 10
                        End With
                    End With
                    RowIndex -= 1
                    If THNC_Map.ContainsKey("THNC" & iHMIndex) = False Then THNC_Map.Add("THNC" & iHMIndex, RowIndex)
                    'Cong hang muc
                    WS.Cells(RowIndex, 1).Value = ""
                    WS.Cells(RowIndex, 4).Value = "CỘNG HẠNG MỤC"
                    ' Totals add only the rows marked "VT", from the first data row to the row
                    ' above the total. For example, StartRowIndex 5 and total row 20 give
                    ' "=SUMIF(A6:A20;"VT";L6:L20)".
                    WS.Cells(RowIndex, 11).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""VT"";L" & StartRowIndex + 1 & ":L" & RowIndex & ")"
                    WS.Cells(RowIndex, 13).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""VT"";N" & StartRowIndex + 1 & ":N" & RowIndex & ")"
                    WS.Cells(RowIndex, 15).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""VT"";P" & StartRowIndex + 1 & ":P" & RowIndex & ")"
                    WS.Cells(RowIndex, 18).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""VT"";S" & StartRowIndex + 1 & ":S" & RowIndex & ")"
                    WS.Cells(RowIndex, 20).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""VT"";U" & StartRowIndex + 1 & ":U" & RowIndex & ")"
                    WS.Cells(RowIndex, 22).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""VT"";W" & StartRowIndex + 1 & ":W" & RowIndex & ")"
                    WS.Cells(RowIndex, 24).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""VT"";Y" & StartRowIndex + 1 & ":Y" & RowIndex & ")"
                    WS.Cells(RowIndex, 26).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""VT"";AA" & StartRowIndex + 1 & ":AA" & RowIndex & ")"
                    If HasNCD Then
                        '==============================THEM BANG NHAN CONG DAT=========================================
                        'Đất: SUM_NCD =SUM(...)
                        'Vì tiền lương ở trong bảng Tổng hợp bị nhập lại chính xác; nhưng thành tiền ko bằng tiền lương / tiền công
                        'Nên phải tách ra làm 2: 
                        'Xây lắp: SUM_NCXL = Nhan cong - SUM_NCD
                        WS.Cells(RowIndex + 2, 0).Value = "SUM_NCD"
                        WS.Cells(RowIndex + 2, 4).Value = "Nhân công đất:"

                        ' Two rows below the total, only "NCD" rows are summed. The row directly
                        ' below gives construction labour as the total minus that NCD row
                        ' (one-based RowIndex+1 minus RowIndex+3).
                        WS.Cells(RowIndex + 2, 11).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""NCD"";L" & StartRowIndex + 1 & ":L" & RowIndex & ")"
                        WS.Cells(RowIndex + 2, 13).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""NCD"";N" & StartRowIndex + 1 & ":N" & RowIndex & ")"
                        WS.Cells(RowIndex + 2, 15).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""NCD"";P" & StartRowIndex + 1 & ":P" & RowIndex & ")"
                        WS.Cells(RowIndex + 2, 18).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""NCD"";S" & StartRowIndex + 1 & ":S" & RowIndex & ")"
                        WS.Cells(RowIndex + 2, 20).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""NCD"";U" & StartRowIndex + 1 & ":U" & RowIndex & ")"
                        WS.Cells(RowIndex + 2, 22).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""NCD"";W" & StartRowIndex + 1 & ":W" & RowIndex & ")"
                        WS.Cells(RowIndex + 2, 24).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""NCD"";Y" & StartRowIndex + 1 & ":Y" & RowIndex & ")"
                        WS.Cells(RowIndex + 2, 26).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""NCD"";AA" & StartRowIndex + 1 & ":AA" & RowIndex & ")"

                        'Xây lắp
                        WS.Cells(RowIndex + 1, 0).Value = "SUM_NCXL"
                        WS.Cells(RowIndex + 1, 4).Value = "Nhân công xây lắp:"
                        WS.Cells(RowIndex + 1, 11).Formula = "=L" & RowIndex + 1 & "-L" & RowIndex + 3
                        WS.Cells(RowIndex + 1, 13).Formula = "=N" & RowIndex + 1 & "-N" & RowIndex + 3
                        WS.Cells(RowIndex + 1, 15).Formula = "=P" & RowIndex + 1 & "-P" & RowIndex + 3
                        WS.Cells(RowIndex + 1, 18).Formula = "=S" & RowIndex + 1 & "-S" & RowIndex + 3
                        WS.Cells(RowIndex + 1, 20).Formula = "=U" & RowIndex + 1 & "-U" & RowIndex + 3
                        WS.Cells(RowIndex + 1, 22).Formula = "=W" & RowIndex + 1 & "-W" & RowIndex + 3
                        WS.Cells(RowIndex + 1, 24).Formula = "=Y" & RowIndex + 1 & "-Y" & RowIndex + 3
                        WS.Cells(RowIndex + 1, 26).Formula = "=AA" & RowIndex + 1 & "-AA" & RowIndex + 3

                        ' Formats both extra rows, one-based RowIndex+2 and RowIndex+3.
                        With WS.Range("K" & RowIndex + 2 & ":AA" & RowIndex + 3)
                            .NumberFormat = "###,####,###,###,##0"
                            .VerticalAlignment = SpreadsheetGear.VAlign.Top
                            .HorizontalAlignment = SpreadsheetGear.HAlign.Right
                        End With
                    End If

                    If TatCaNhanCongDeuTamTinh Then 'Tam tinh nhan cong, vat tu
                        WS.Cells(RowIndex, 9).Formula = "=SUMIF(A" & StartRowIndex + 1 & ":A" & RowIndex & ";""VT"";J" & StartRowIndex + 1 & ":J" & RowIndex & ")"
                    End If

                    ' RowIndex now lies one past the total row. The borders, alignment and number
                    ' formats below cover StartRowIndex through the total row, and the total row
                    ' gets a hairline border.
                    RowIndex += 1

                    'Ve Border
                    SetBorders(WS.Range("A" & StartRowIndex + 1 & ":AA" & RowIndex), SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.Continous)
                    'Dong cha
                    SetBorders(WS.Range("A" & RowIndex & ":AA" & RowIndex), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continous)
                    WS.Range("E" & StartRowIndex + 1 & ":E" & RowIndex).WrapText = True
                    WS.Range("B" & StartRowIndex + 1 & ":B" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    WS.Range("F" & StartRowIndex + 1 & ":F" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    WS.Range("G" & StartRowIndex + 1 & ":I" & RowIndex).NumberFormat = "####,###,##0.0000"
                    ' Column J shows Round_KL decimal places.
                    WS.Range("J" & StartRowIndex + 1 & ":J" & RowIndex).NumberFormat = "###,###0." & New String("0"c, AppMain.MyCT.Round_KL)
                    WS.Range("K" & StartRowIndex + 1 & ":AA" & RowIndex).NumberFormat = "###,####,###,###,##0"
                    WS.Range("A" & StartRowIndex + 1 & ":AA" & RowIndex + 1).VerticalAlignment = SpreadsheetGear.VAlign.Top
                    '---Chuyen phần sum tiền luong tiền công vào Nhóm
                    If AppMain.QuanDoiMode = True AndAlso CVTongHopRows.Count > 0 Then
                        CVTongHopRows.Sort()
                        Dim irow As Integer, iEndRow As Integer
                        For i As Integer = 0 To CVTongHopRows.Count - 1
                            irow = CVTongHopRows(i)
                            sager = Converts.ToStr(WS.Cells("E" & irow + 1).Value, "").ToLower
                            ' A heading whose column E mentions "quân", "bộ đội" or "đơn vị" is
                            ' stored as "NhomQ", and any other as "NhomT"; only the first of each
                            ' is kept.
                            Dim TU As Boolean = sager.Contains("quân") Or sager.Contains("bộ đội") Or sager.Contains("đơn vị")
                            With WS.Range("A" & irow + 1 & ":AA" & irow + 1)
                                .Font.Bold = True
                                .Font.Color = Drawing.Color.Blue
                            End With

                            If i < CVTongHopRows.Count - 1 Then
                                iEndRow = CVTongHopRows(i + 1)
                            Else
                                iEndRow = RowIndex - 1
                            End If
                            Dim Formula As String
                            ' The single quotes in the template become the double quotes around
                            ' "VT". z1 becomes the row after the heading and z2 the end row.
                            Formula = "=SUMIF(Az1:Az2;'VT';[col]z1:[col]z2)".Replace("'", """")
                            Formula = Formula.Replace("z1", irow + 2)
                            Formula = Formula.Replace("z2", iEndRow)
                            WS.Cells("L" & irow + 1).Formula = Formula.Replace("[col]", "L")
                            WS.Cells("N" & irow + 1).Formula = Formula.Replace("[col]", "N")
                            WS.Cells("P" & irow + 1).Formula = Formula.Replace("[col]", "P")
                            WS.Cells("S" & irow + 1).Formula = Formula.Replace("[col]", "S")
                            WS.Cells("U" & irow + 1).Formula = Formula.Replace("[col]", "U")
                            WS.Cells("W" & irow + 1).Formula = Formula.Replace("[col]", "W")
                            WS.Cells("Y" & irow + 1).Formula = Formula.Replace("[col]", "Y")
                            WS.Cells("AA" & irow + 1).Formula = Formula.Replace("[col]", "AA")
                            If TU Then
                                If Not THNC_Map.ContainsKey("NhomQ") Then THNC_Map.Add("NhomQ", irow)
                            Else
                                If Not THNC_Map.ContainsKey("NhomT") Then THNC_Map.Add("NhomT", irow)
                            End If
                        Next
                    End If
                    '------------------------------------
                End If
            End With
            ' Moves RowIndex past the NCD rows, if any, and past one spacer row before the next
            ' table.
            If HasNCD Then RowIndex += 2
            RowIndex += 1

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Write_THNC_HM")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Exports every hạng mục into the "THNC" sheet. HMDatas must have at least one element,
    ''' because the view mode is read from the first. It returns False if the sheet is missing or an
    ''' exception is reported.
    ''' </summary>
    Friend Function Write_THNC(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            THNC_Map.Clear()
            Dim WS As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("THNC")
            If WS Is Nothing Then Return False

            Dim RowIndex As Integer = 0
            TenMnuBangDangXem = Split(HMDatas(0).DatasInfos("Data8"), ";")(0)
            If TenMnuBangDangXem = "" Then TenMnuBangDangXem = "mnu_BangCLGiaHT"

            With WS
                ' Row 4 from G to AA is unmerged and cleared. G–J then each span rows 4–5 with
                ' their own labels, and every column from K to AA is merged vertically over rows
                ' 4–5.
                With .Range("G4:AA4")
                    .UnMerge()
                    .Value = ""
                End With
                With .Range("G4:G5")
                    .Merge()
                    .Value = "KL thi công"
                End With
                With .Range("H4:H5")
                    .Merge()
                    .Value = "Định mức"
                End With
                With .Range("I4:I5")
                    .Merge()
                    .Value = "Hệ số"
                End With
                With .Range("J4:J5")
                    .Merge()
                    .Value = "Hao phí"
                End With
                For ic As Integer = ABCHexU("K") To ABCHexU("AA")
                    .Range("@@4:@@5".Replace("@@", ABCHex(ic))).Merge()
                Next
                .Range("A5:A5").EntireRow.RowHeight /= 2
                SetBorders_All(.Range("A4:AA5"))
            End With

            For ir As Integer = 0 To HMDatas.Length - 1
                ' Each call advances RowIndex. Its Boolean result is not checked, so a failed hạng
                ' mục does not stop the remaining ones.
                Write_THNC_HM(HMDatas(ir), ir, WS, RowIndex)
            Next

            'HIEN AN DONG

            With WS
                ' Columns are hidden according to the view, and a view name not listed here hides
                ' nothing. Only "mnu_BangKLVTChiTiet" unhides rows, from row 6 to one past the
                ' end, which reveals the child rows.
                Select Case TenMnuBangDangXem
                    Case "mnu_BangKLVTChiTiet"
                        .Range("K6:AA6").EntireColumn.Hidden = True
                        .Range("B6:B" & RowIndex + 1).EntireRow.Hidden = False
                    Case "mnu_BangKLVT"
                        .Range("G6:I6").EntireColumn.Hidden = True
                        .Range("K6:AA6").EntireColumn.Hidden = True
                    Case "mnu_BangGiaGoc"
                        .Range("G6:I6").EntireColumn.Hidden = True
                        .Range("M6:AA6").EntireColumn.Hidden = True
                    Case "mnu_BangGiaHT"
                        .Range("G6:I6").EntireColumn.Hidden = True
                        .Range("K6:W6").EntireColumn.Hidden = True
                        .Range("Z6:AA6").EntireColumn.Hidden = True
                    Case "mnu_BangCLGiaHT"
                        .Range("G6:I6").EntireColumn.Hidden = True
                        .Range("L6:W6").EntireColumn.Hidden = True
                        .Range("Y6:Y6").EntireColumn.Hidden = True
                End Select
            End With
            ' Column widths come from the on-screen grid's widths divided by 7.06, starting at
            ' column A.
            With AppMain.MyHMEditor.UNhanCong1.GridTHNC1 'Dung cot de export cung 1 step
                If .ColWidths Is Nothing = False Then
                    For ic As Integer = 0 To .ColWidths.Length - 1
                        WS.Range(6, ic).EntireColumn.ColumnWidth = .ColWidths(ic) / 7.06
                    Next
                End If
            End With
            WS.UsedRange.Font.Name = AppMain.DefaultFontName

            ' mxColIndex ends as the last column from A to AA with a positive width, or stays at
            ' AA if none has one. PageSetup receives that column's letter, and its third argument
            ' is True only when the column lies past J (index 9).
            Dim mxColIndex As Integer = ABCHexU("AA")
            For ic As Integer = 0 To mxColIndex
                If WS.Range("@@6:@@6".Replace("@@", ABCHex(ic))).EntireColumn.ColumnWidth > 0 Then mxColIndex = ic
            Next
            If mxColIndex > 9 Then
                PageSetup(WS, ABCHex(mxColIndex), True, 100, "Dự toán Eta 2012", "Trang &P", "", "4:5", "", 1, 4, 54, 54)
            Else
                PageSetup(WS, ABCHex(mxColIndex), False, 100, "Dự toán Eta 2012", "Trang &P", "", "4:5", "", 1, 4, 54, 54)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaVL.Write_THNC")
            Return False
        End Try
    End Function
End Module
End Namespace
