' Builds the cost-summary sheet named THKP in an export workbook. The data comes from a compressed
' table of rows, and placeholder formulas become references to other sheets. Write_THKP is the
' entry point. It either copies the workbook shown on screen, or calls _Write_THKP to rebuild the
' sheet row by row. The rebuild reads the rows twice. The first pass maps each symbol to its sheet
' row, and the second writes cells and formulas that use that map. THKP_Map is filled during the
' second pass with each row's column-D symbol and its row index, for use after the export.
Imports BrameNix
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports RenreDex.SG.mSGFunctions
Imports MiraLio.WelroVan
Imports FenveVia
Imports MiraLio
Imports MiraLio.EtaMath.mMath
Imports GalvoZa.aShare
Namespace WeltaFen
Module mExport_THKP

    ''' <summary>
    ''' Holds the column-D symbol of each written row against its zero-based row index on THKP; the
    ''' first row with a given symbol wins. It is cleared at the start of every _Write_THKP call, so
    ''' it only holds the result of the last export.
    ''' </summary>
    Friend THKP_Map As Hashtable = New Hashtable
#Region "Hàm dùng để export bảng tổng hợp kinh phí dự toán"
    ''' <summary>
    ''' Turns a symbolic expression into cell references. It passes each symbol and its G-column
    ''' cell address to ThayBien, in key order. For example, with {"Gxd"→7}, the address "G8" is
    ''' passed for "Gxd". The stored indexes are zero-based rows, hence the +1 for the one-based
    ''' address.
    ''' </summary>
    Private Function ThayKyHieu(ByVal Formula As String, ByVal KyHieuMap As Hashtable) As String
        If Formula = "" Then Return ""
        Dim arr(KyHieuMap.Keys.Count - 1) As String

        KyHieuMap.Keys.CopyTo(arr, 0)
        ' "TMĐT" on its own points to column I, not G, of its row. With TMĐT stored at 20, the
        ' result is "I21".
        If Formula = "TMĐT" Then
            Formula = "I" & (Converts.ToInt(KyHieuMap("TMĐT"), 0) + 1)
        Else
            For i As Integer = 0 To arr.Length - 1 Step 1
                Formula = ThayBien(Formula, arr(i), "G" & (Converts.ToInt(KyHieuMap.Item(arr(i)), 0) + 1))
            Next
        End If

        Erase arr
        Return Formula
    End Function
#End Region

    ''' <summary>
    ''' Returns the result of Write2Excel when the UI is in Excel mode or the template is a .kd
    ''' file. Otherwise it returns whatever _Write_THKP returns. If the copy throws, the error is
    ''' reported and the function ends without a Return, which yields False.
    ''' </summary>
    Friend Function Write_THKP(ByVal DataTableStr As String, ByVal Infos As String, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        If Form1.UMainContents1.UTHKP1.IsExcelMode OrElse MyCT.MauTHKP.Path.EndsWith(".kd") Then
            With Form1.UMainContents1.UTHKP1.SGView1
                ' The view is locked while its workbook is read, and the Finally block releases it
                ' even when the copy fails.
                Dim willUnlock As Boolean = .GetLock
                Try
                    Return GalvoZa.aShare.Write2Excel(RenreDex.Zendaria.ExportData.Export2Excel1FileFuncs.changeCultureInfo(.WBV.ActiveWorkbook), WBV.ActiveWorkbook, MyCT.MauTHKP.Path.EndsWith(".kd"))
                Catch ex As Exception
                    mEEr.Report(ex, "Write_THKP_QD79")
                Finally
                    .ReleaseLock(willUnlock)
                End Try
            End With
        Else
            Return _Write_THKP(DataTableStr, Infos, WBV)
        End If
    End Function


    ''' <summary>
    ''' Returns False when the THKP sheet is missing or the table is empty or unreadable, and also
    ''' when any step throws, through the outer Catch. Table row j is written to zero-based sheet
    ''' row j, so sheet references use j+1. Rows 0–2 are title lines and row 3 is left for the
    ''' header. Data rows start at index 4, which is Excel row 5.
    ''' </summary>
    Friend Function _Write_THKP(ByVal DataTableStr As String, ByVal Infos As String, ByRef WBV As WorkbookView) As Boolean
        Try
            THKP_Map.Clear()
            Dim wsKP As IWorksheet = WBV.ActiveWorkbook.Worksheets("THKP")
            If wsKP Is Nothing Then Return False
            wsKP.Tab.Color = System.Drawing.Color.Green

            Dim i As Integer = 0, r As Range = New Range(-1, -1, 0, 0)

            ' The string is decompressed, rebuilt into a DataTable and sorted by RowIndex. The
            ' sort matters because sheet rows are taken from array positions, not from the
            ' RowIndex values.
            Dim str As String = FenveVia.Compression.CompressFuns.DeCompressString(DataTableStr, "mHangMuc2Str")
            Dim dt As DataTable = EtaMDB.MDBFunctions.Str2DataTable(str)
            If dt Is Nothing Then Return False
            Dim rows() As DataRow = dt.Select("", "RowIndex")
            If rows Is Nothing Then Return False
            If rows.Length = 0 Then Return False

            With wsKP
                ' Only column B (index 1) of the three title rows is taken. A table with fewer
                ' than three rows throws here and ends in the outer Catch.
                i = 0 : str = rows(i).Item(1) : r = New Range(1, 1, str) : .Cells(i, 1).Value = r.Value
                i = 1 : str = rows(i).Item(1) : r = New Range(1, 1, str) : .Cells(i, 1).Value = r.Value
                i = 2 : str = rows(i).Item(1) : r = New Range(1, 1, str) : .Cells(i, 1).Value = r.Value
                i = 3
                Dim Nhom As String = "", tmdt As String = "", s As String = "", gxd As String = ""
                Dim KyHieuMap As Hashtable = New Hashtable
                Dim KyHieu As String
                ' The first pass must finish before the second one. A formula may name a symbol
                ' whose row comes later, so all symbol rows have to be known before any formula is
                ' rewritten.
                For j As Integer = 4 To rows.Length - 1
                    Dim iTHKP As Integer = j

                    KyHieu = Converts.ToStr(rows(j).Item("KyHieu"), "")
                    r.FromStr(1, 1, KyHieu) : KyHieu = r.Value
                    If KyHieu <> "" Then
                        ' A duplicate symbol keeps the row where it first appears.
                        If Not KyHieuMap.ContainsKey(KyHieu) Then KyHieuMap.Add(KyHieu, iTHKP)
                        If KyHieu.ToUpper = "TMĐT" Then
                            tmdt = "=I" & (iTHKP + 1)
                        ElseIf KyHieu.ToUpper = "Gxd".ToUpper Then
                            gxd = "=G" & (iTHKP + 1)
                        End If
                    End If
                Next
                ' Text format on column B keeps codes from being read as numbers or dates.
                .Range("B" & (i + 1) & ":B" & (rows.Length - 1)).NumberFormat = "@"
                For j As Integer = 4 To rows.Length - 1
                    i = j : Dim row As DataRow = rows(j)
                    Nhom = Converts.ToStr(row("Nhom"), "")
                    For z = 0 To 8
                        s = "" : str = row(z) : r = New Range(1, 1, str)
                        With .Cells(i, z)
                            If r.Formula.StartsWith("=SUM(") Then
                                .Formula = r.Formula
                            Else
                                .Value = r.Value
                            End If
                            .Interior.Color = r.BackColor
                            With .Font
                                .Name = r.Font.Name
                                .Bold = r.FontBold
                                .Italic = r.FontItalic
                                .Underline = r.FontUnderline
                                .Color = r.ForeColor
                                .Size = r.Font.Size
                            End With
                        End With
                    Next
                    ' Column G (index 6) is rewritten. A known placeholder becomes a link to the
                    ' total row of another sheet, using the SUMRow index stored for that sheet
                    ' plus one.
                    str = row(6) : r = New Range(1, 1, str)
                    If (r.Formula = "=#ChiPhiXDTruocThue") Or (r.Formula = "=#CPXDTruocThue") Then
                        s = "='THCPXD'!D" & (Converts.ToInt(THCPXD_Map("SUMRow"), 0) + 1)
                        .Cells(i, 6).Formula = s
                    ElseIf r.Formula.ToLower = "=#CPHMChungTruocThue".ToLower Then
                        s = "='HM chung'!F10"
                        .Cells(i, 6).Formula = s
                    ElseIf r.Formula.ToLower = "=#CPTBTruocThue".ToLower Then
                        s = "='THCPTB'!I" & (Converts.ToInt(THCPTB_Map("SUMRow"), 0) + 1)
                        .Cells(i, 6).Formula = s
                    ElseIf r.Formula.ToLower = "=#CPTBThue".ToLower Then
                        s = "='THCPTB'!J" & (Converts.ToInt(THCPTB_Map("SUMRow"), 0) + 1)
                        .Cells(i, 6).Formula = s
                    ElseIf r.Formula.Trim.ToUpper = "=#CPKSTruocThue".ToUpper Then
                        s = r.Value
                        ' The survey cost becomes the sum of the THKPHM column F rows whose keys
                        ' end in "_Gtt", for example "=THKPHM!F12+THKPHM!F15". With no such keys,
                        ' or no map, the stored value is kept.
                        If HMKhaoSatRows IsNot Nothing AndAlso HMKhaoSatRows.Count > 0 Then
                            s = ""
                            For Each h As String In HMKhaoSatRows.Keys
                                If h.EndsWith("_Gtt") Then
                                    s &= "+" & "THKPHM!F" & (HMKhaoSatRows.Item(h) + 1)
                                End If
                            Next
                            If s <> "" Then
                                s = "=" & s.Substring(1)
                            Else
                                s = r.Value
                            End If
                        End If
                        .Cells(i, 6).Formula = s
                    ElseIf r.Formula.Trim.ToUpper = "=#CPKSSauThue".ToUpper Then
                        s = r.Value
                        ' Same as above for the post-tax survey cost, using keys that end in
                        ' "_Gxd".
                        If HMKhaoSatRows IsNot Nothing AndAlso HMKhaoSatRows.Count > 0 Then
                            s = ""
                            For Each h As String In HMKhaoSatRows.Keys
                                If h.EndsWith("_Gxd") Then
                                    s &= "+" & "THKPHM!F" & (HMKhaoSatRows.Item(h) + 1)
                                End If
                            Next
                            If s <> "" Then
                                s = "=" & s.Substring(1)
                            Else
                                s = r.Value
                            End If
                        End If
                        .Cells(i, 6).Formula = s
                    ElseIf r.Formula.Trim.ToUpper.StartsWith("=#CPLanTrai".ToUpper) Then
                        s = r.Value
                        If r.Formula = "=#CPLanTrai" Then
                            s = "='THCPXD'!G" & (Converts.ToInt(THCPXD_Map("SUMRow"), 0) + 1)
                        ElseIf r.Formula = "=#CPLanTrai/1.1" Then
                            s = "='THCPXD'!G" & (Converts.ToInt(THCPXD_Map("SUMRow"), 0) + 1) & "/1.1"
                        ElseIf r.Formula = "=#CPLanTrai/1,1" Then
                            s = "='THCPXD'!G" & (Converts.ToInt(THCPXD_Map("SUMRow"), 0) + 1) & "/1.1"
                        ElseIf r.Formula = "=#CPLanTrai/(1+10%)" Then
                            s = "='THCPXD'!G" & (Converts.ToInt(THCPXD_Map("SUMRow"), 0) + 1) & "/(1+10%)"
                        End If
                        .Cells(i, 6).Formula = s
                    ElseIf r.Formula.Trim.ToUpper = "=#DuPhongTruotGia".ToUpper Then
                        Dim sDuPhong As String = ""
                        If sDuPhong <> "" Then .Cells(i, 6).Formula = sDuPhong
                    Else
                        str = row(6) : r = New Range(1, 1, str)
                        Dim f As String = r.Formula
                        Dim Gtt As Double = Converts.ToDbl(r.Value, 0)
                        ' A value that is an exact multiple of 100000 is treated as a rounded
                        ' figure that must not be undercut. A value of 0, including one that is
                        ' empty or not a number, also passes this test.
                        Dim LamTronChan As Boolean = ((Gtt Mod 100000) = 0)

                        Dim H As String = "", s2 As String

                        ' Picks the text to convert. An empty formula uses the value, and a
                        ' formula that evaluates to a number is used as it stands. A formula that
                        ' is a share of TMĐT or Gxd has that symbol replaced by the cell address.
                        ' Any other formula falls back to the column F description from the same
                        ' row.
                        If f = "" Then
                            str = r.Value
                        ElseIf IsNumber(TinhBieuThuc(f)) Then
                            str = f.Replace(",", ".")
                        Else
                            f = f.Replace(" x ", "*")
                            f = f.Replace(",", ".")
                            If f.Contains("TMĐT*0.") Then
                                f = f.Replace("TMĐT", tmdt.Replace("=", ""))
                                str = f
                            ElseIf f.Contains("Gxd*0.") Then
                                f = f.Replace("Gxd", gxd.Replace("=", ""))
                                str = f
                            Else
                                str = row(5) : r = New Range(1, 1, str)
                                str = r.Value
                            End If
                        End If
                        If str <> "" Then
                            ' Splits the description on " x ". For example, "Gxd x 2,5%" gives
                            ' H="Gxd", s2="G8" and the last part "2.5%". The factors before the
                            ' last one are multiplied into s2, and the last factor is handled as a
                            ' percentage or as another operand.
                            Dim Arr() As String = Split(str, " x ")
                            H = Arr(0)
                            str = ThayKyHieu(Arr(0), KyHieuMap)
                            s2 = ""
                            Arr(Arr.Length - 1) = Arr(Arr.Length - 1).Replace(",", ".")
                            '----- cập nhật lại ngày 26.12.2011 cho ngoặc vào
                            '           +lý do là: có kết hợp chạy thông qua công thức đại số
                            str = "" : s2 = ThayKyHieu(Arr(0), KyHieuMap)
                            If Arr.Length > 1 Then
                                For k = 1 To Arr.Length - 2 Step 1
                                    s2 = s2 & "*" & ThayKyHieu(Arr(k), KyHieuMap)
                                    H = H & "*" & Arr(k)
                                Next
                            End If
                            Dim coPhanTram As Boolean = False
                            str = Arr(Arr.Length - 1)
                            ' A trailing percentage goes into column E as a fraction, so 2.5%
                            ' becomes 0.025. Column G then multiplies by E instead of holding the
                            ' rate as a constant.
                            If str <> "" AndAlso str.EndsWith("%") Then
                                str = str.Substring(0, str.Length - 1)
                                If IsNumeric(str) Then
                                    .Cells(i, 4).Value = Converts.ToDbl(str, 0) / 100
                                    coPhanTram = True
                                End If
                            End If
                            Dim errStep As String = "0"
                            Try
                                If coPhanTram Then
                                    ' Column F shows the readable rule, built from the live rate.
                                    ' For row index 7 this is ="Gxd x " & 100*E8 & "%".
                                    str = "=""" & H.Replace("*", " x ") & " x "" & 100*E" & i + 1 & " & ""%"""
                                    errStep = 1
                                    .Cells(i, 5).Formula = str

                                    ' Lower-casing and removing spaces lets the fee-rule names
                                    ' match however they were typed; the " x " turned into "*"
                                    ' above is an "x" again, as the rules are written.
                                    f = f.ToLower.Replace(" ", "").Replace("*", "x")

                                    ' These fee rules keep the product from falling below a fixed
                                    ' floor. For example, s2="G8" at row index 9 gives
                                    ' =IF(G8*E10<2000000;2000000;G8*E10).
                                    If f.Contains("(gxd+gtb)xnsbcktkt(#loaict;gxd+gtb)") Then
                                        str = (s2 & "*" & "E" & (i + 1))
                                        str = "=IF(" & str & "<10000000;10000000;" & str & ")"
                                    ElseIf f.Contains("gxdxnsthamtratkkt(#loaict;gxd)") Then
                                        str = (s2 & "*" & "E" & (i + 1))
                                        str = "=IF(" & str & "<2000000;2000000;" & str & ")"
                                    ElseIf f.Contains("gxdxnsthamtradtct(#loaict;gxd)") Then
                                        str = (s2 & "*" & "E" & (i + 1))
                                        str = "=IF(" & str & "<2000000;2000000;" & str & ")"
                                    ElseIf f.Contains("gxdxnsthamtraqt(kiểmtoán;gxd)") Then
                                        str = (s2 & "*" & "E" & (i + 1))
                                        str = "=IF(" & str & "<1000000;1000000;" & str & ")"
                                    ElseIf f.Contains("gxdxnsthamtraqt(thẩmtra-phêduyệt;gxd)") Then
                                        str = (s2 & "*" & "E" & (i + 1))
                                        str = "=IF(" & str & "<500000;500000;" & str & ")"
                                    Else
                                        str = "=" & s2 & "*" & "E" & (i + 1)
                                    End If
                                    errStep = 2
                                    ' A rounded stored value becomes a lower bound on the computed
                                    ' fee. For example, =G8*E10 with Gtt 500000 becomes
                                    ' =MAX(G8*E10;500000). An IF formula from above is wrapped in
                                    ' the same way.
                                    If LamTronChan AndAlso Not (str.ToLower.Contains("max(")) Then
                                        If str.StartsWith("=") Then str = str.Substring(1)
                                        str = "=MAX(" & str & ";" & (Gtt) & ")"
                                    End If
                                    .Cells(i, 6).Formula = str
                                Else
                                    ' Without a percentage the last factor is multiplied in as one
                                    ' more converted operand, so "A x B x C" becomes the product
                                    ' of all three references.
                                    If Arr.Length > 1 Then
                                        s2 = s2 & "*" & ThayKyHieu(Arr(Arr.Length - 1), KyHieuMap)
                                    End If
                                    str = s2
                                    s2 = str

                                    '---- Trường hợp số thập phân có dấu "," giữa hai chữ số (VD: 1,2) thì đổi "," thành "."
                                    Dim indexDauPhay As Integer = s2.IndexOf(",")
                                    If indexDauPhay > 0 AndAlso indexDauPhay < s2.Length - 1 AndAlso ("0" <= s2(indexDauPhay - 1) And s2(indexDauPhay - 1) <= "9") AndAlso ("0" <= s2(indexDauPhay + 1) And s2(indexDauPhay + 1) <= "9") Then
                                        str = s2.Substring(indexDauPhay - 1, 3)
                                        s2 = s2.Replace(str, str.Replace(",", "."))
                                    End If
                                    ' All remaining commas become dots, so a decimal comma is read
                                    ' as a decimal point in the formula.
                                    s2 = s2.Replace(",", ".")
                                    errStep = "3" & "  ct3dasasdasd= |" & s2 & "|"
                                    If Not s2.StartsWith("=") Then
                                        s2 = "=" & s2
                                    End If
                                    .Cells(i, 6).Formula = s2
                                End If
                            Catch ex As Exception
                                ' A bad formula only shows a message with the text and step
                                ' reached. The row keeps whatever G held, and the export goes on.
                                MsgBox("Err: |" & str & "|" & vbCrLf & "ErrStep = " & errStep)
                            End Try
                        End If

                    End If
                    ' Column H uses the equipment tax link, or a repaired copy of its stored
                    ' formula. If the formula is rejected, the cell gets "=0" so the export can
                    ' continue.
                    str = row(7) : r = New Range(1, 1, str)
                    If (r.Formula.ToLower = "=#CPTBThue".ToLower) Then
                        s = "='THCPTB'!J" & (Converts.ToInt(THCPTB_Map("SUMRow"), 0) + 1)
                        .Cells(i, 7).Formula = s
                    Else
                        Try
                            .Cells(i, 7).Formula = FormulaRepair(r.Formula)
                        Catch ex As Exception
                            .Cells(i, 7).Formula = "=0"
                        End Try
                    End If
                    str = row(8) : r = New Range(1, 1, str)
                    s = r.Formula
                    If s = "" Then s = r.Value
                    If s = "=#CPLanTrai" Then
                        s = "='THCPXD'!G" & (Converts.ToInt(THCPXD_Map("SUMRow"), 0) + 1)
                    Else
                        s = FormulaRepair(s)
                    End If
                    Try
                        .Cells(i, 8).Formula = s
                    Catch ex As Exception
                        .Cells(i, 8).Formula = "=0"
                    End Try
                    ' A SUM row is shown bold blue with a medium border across A–I.
                    If Nhom = "SUM" Then
                        With .Cells("A" & (i + 1) & ":I" & (i + 1)).Font
                            .Bold = True
                            .Color = System.Drawing.Color.Blue
                        End With
                        With .Range("A" & (i + 1) & ":I" & (i + 1))
                            SetBorders(.Self, BorderWeight.Medium)
                        End With
                    ElseIf Nhom = "@TT" Then
                        With .Cells("B" & (i + 1) & ":I" & (i + 1))
                            .Merge()
                            .Font.Italic = True
                            .HorizontalAlignment = HAlign.Center
                            .Formula = "=""Bằng chữ: ""& BangChu(I" & i & ")&""./."""
                        End With
                        With .Range("Bz:Iz".Replace("z", i + 1))
                            SetBorders_All(.Self)
                        End With
                        Exit For
                    End If
                    ' Column D's symbol is stored only for rows that get this far, so the "@TT"
                    ' row is never added.
                    KyHieu = row(3) : r = New Range(1, 1, KyHieu)
                    KyHieu = Converts.ToStr(r.Value, "")
                    If KyHieu <> "" AndAlso Not THKP_Map.ContainsKey(KyHieu) Then
                        THKP_Map.Add(KyHieu, i)
                    End If
                Next
                ' i is the last row processed, so borders and formats run from row 5 down to that
                ' row, including the "@TT" row.
                With wsKP.Range("A5:I" & (i + 1))
                    SetBorders(.Self)
                End With
                wsKP.Range("A5:I" & (i + 1)).VerticalAlignment = VAlign.Top
                wsKP.Range("B5:B" & (i + 1)).HorizontalAlignment = HAlign.Center
                wsKP.Range("C5:C" & (i + 1)).WrapText = True
                wsKP.Range("D5:F" & (i + 1)).HorizontalAlignment = HAlign.Center
                wsKP.Range("G5:I" & (i + 1)).NumberFormat = "###,###,###,###,##0"
                wsKP.Range("F5:I5").EntireColumn.AutoFit()

                ' Column E is labelled, shown and given a percent format because the percentage
                ' rules above put their rates there.
                wsKP.Cells("E4").Value = "Hệ số"
                wsKP.Cells("E10").EntireColumn.Hidden = False
                wsKP.Range("E5:E" & (i + 1)).NumberFormat = "##0.000%"

                PageSetup(wsKP, "I", True, 100, "Dự toán Eta 2012", "Trang &P", , "4:4", "B:I")
            End With
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mExport_THKP.Write_THKP")
            Return False
        End Try
    End Function

End Module
End Namespace
