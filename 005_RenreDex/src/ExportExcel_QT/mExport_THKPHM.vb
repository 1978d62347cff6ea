' Turns the coefficient and cost formulas of an estimate into spreadsheet formulas for the export
' workbook. Symbol names are swapped for cell addresses, cell values or quoted text, and summary
' tokens such as TienLuong.*, THVL.*, THNC.*, THM.* and THNL.* become references into the matching
' sheets. ThayBien is the substitution step the symbol routines share. FormulaRepair and
' ReBuildFormula produce computable formulas, while ThayHeSoThongTin and GetDienGiaiHeSo produce
' text formulas that print the calculation with linked values. Write_HSCP writes coefficient keys
' to column C of 'Thông tin' and formulas to the item's column 4 + iHMIndex, the same places those
' two routines read from.
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports MiraLio
Imports MiraLio.Checks
Imports MiraLio.EtaMath
Imports RenreDex.SG.mSGFunctions
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports RenreDex.Zendaria.StringFunctions
Imports MiraLio.EtaData

Namespace ExportExcel_QT
Module mExport_THKPHM

    ''' <summary>
    ''' Maps each symbol key to its zero-based row on 'Thông tin' (column C, rows 57 to 87).
    ''' GetDienGiaiHeSo fills it once and nothing in this module clears it, so later calls reuse the
    ''' rows read the first time. ThayHeSoThongTin uses a local table of the same name instead.
    ''' </summary>
    Private HeSoLinks As New System.Collections.Hashtable

    ''' <summary>
    ''' The 'Thông tin' sheet that GetDienGiaiHeSo caches on its first call; once set, it is not
    ''' looked up again.
    ''' </summary>
    Private WS_ThongTin As SpreadsheetGear.IWorksheet

    Friend THKPHM_Map As New Collections.Hashtable
    ''' <summary>
    ''' Maps each coefficient key to its zero-based row on 'Thông tin' written by Write_HSCP. It is
    ''' kept between calls, so a key written again for another iHMIndex lands on the same row, in
    ''' that item's own column.
    ''' </summary>
    Friend HSCP_Map As New Collections.Hashtable
    ''' <summary>
    ''' Highest row Write_HSCP has handed out; each new key takes the row after it. Every call
    ''' raises it to at least the start row + 1.
    ''' </summary>
    Private MaxHSCPRowIndex As Integer = 0
    Friend HMKhaoSatIndexs As String = ""
    Friend HMKhaoSatRows As New Collections.Hashtable

    ''' <summary>
    ''' Replaces the symbol Bien with GiaTri in the expression Ham, but only where Bien stands
    ''' alone, bounded by a separator from Sps or by the ends of the text, so replacing A leaves A1
    ''' or hsA alone. Example: Ham "A+B*A", Bien "A", GiaTri "F5": the temporary "=" lets the first
    ''' A match as "=A+", the last one matches at the end as "*A", and the result is "F5+B*F5". A
    ''' GiaTri of "#Error" makes the whole result "#Error" as soon as any match is found.
    ''' </summary>
    Friend Function ThayBien(ByVal Ham As String, ByVal Bien As String, ByVal GiaTri As String) As String
        If Ham = "" Then Return Ham
        If Ham = Bien Then Return GiaTri

        Dim AddEgual As Boolean = False

        ' The leading "=" gives a symbol at the very start a separator in front of it, so the pair
        ' loop below can match it. It is removed again before returning unless Ham already began
        ' with one.
        If Not Ham.StartsWith("=") Then
            AddEgual = True
            Ham = "=" & Ham
        End If

        ' These separators may bound a symbol: " x " is the printed multiplication sign and ";" is
        ' the argument separator used in these formulas.
        Dim Sps() As String = {" ", "=", "(", ")", "+", "-", "*", " x ", "/", "\", ";"}
        For i As Integer = 0 To Sps.Length - 1

            If Ham.StartsWith(Bien & Sps(i)) Then
                If GiaTri = "#Error" Then Return "#Error"
                Ham = StringFunctions.ReplaceOne(Ham, Bien & Sps(i), GiaTri & Sps(i))
            End If

            ' For a symbol at the very end, the sp_iCell and sp_iHPs markers are appended so that
            ' the pattern separator + Bien + markers can only match that final occurrence. The
            ' replacement then drops the markers again.
            If Ham.EndsWith(Sps(i) & Bien) Then
                If GiaTri = "#Error" Then Return "#Error"
                Ham = Ham & sp_iCell & sp_iHPs
                Ham = StringFunctions.ReplaceOne(Ham, Sps(i) & Bien & sp_iCell & sp_iHPs, Sps(i) & GiaTri)
            End If
            ' Every pair of separators is tried around Bien, and every occurrence found is
            ' replaced while the trailing separator is kept. This way, neighbours such as "+A+A+"
            ' each still have their own bounding characters.
            For j As Integer = 0 To Sps.Length - 1
                If Ham.Contains(Sps(i) & Bien & Sps(j)) Then
                    If GiaTri = "#Error" Then Return "#Error"
                    Dim p As Integer = Ham.IndexOf(Sps(i) & Bien & Sps(j), System.StringComparison.Ordinal)
                    Do While p >= 0
                        ' The next search starts right after the inserted value, at the kept
                        ' separator. A GiaTri that itself contains Bien is therefore not replaced
                        ' again, and the loop ends.
                        Ham = Ham.Substring(0, p) & Sps(i) & GiaTri & Ham.Substring(p + Sps(i).Length + Bien.Length)
                        p = Ham.IndexOf(Sps(i) & Bien & Sps(j), p + Sps(i).Length + GiaTri.Length, System.StringComparison.Ordinal)
                    Loop
                End If
            Next
        Next
        ' Drops a trailing &" that is left when GiaTri is a text splice such as "&fo(...)&" and
        ' the symbol was the last item.
        If Ham.EndsWith("&""") Then Ham = Ham.Substring(0, Ham.Length - 2)
        If AddEgual = True Then Ham = Ham.Substring(1)
        Return Ham

    End Function

    ''' <summary>
    ''' Turns a printed formula into one a spreadsheet can compute: the "x" sign becomes "*",
    ''' decimal commas become points and, unless ThayPhanTram is False, each "%" becomes "/100".
    ''' Example: "10,5 x 2%" becomes "10.5*2/100". Only " x ", ")x " and " x(" are recognised, so an
    ''' x with other neighbours stays as written.
    ''' </summary>
    Friend Function FormulaRepair(ByVal Formula As String, _
        Optional ByVal ThayPhanTram As Boolean = True) As String
        If Formula = "" Then Return Formula
        Formula = Formula.Replace(" x ", "*")
        Formula = Formula.Replace(")x ", ")*")
        Formula = Formula.Replace(" x(", "*(")
        If ThayPhanTram Then Formula = Formula.Replace("%", "/100")
        Formula = Formula.Replace(",", ".")
        Return Formula
    End Function

    ''' <summary>
    ''' Extracts the quoted key from a state='KEY' or state&lt;&gt;'KEY' filter, matched in any
    ''' case, returns it and sets OperatorStr to "=" or "&lt;&gt;". Any other formula gives "" with
    ''' OperatorStr "". Example: in "TienLuong.GTVL(State='A')" the filter starts at 15, the key at
    ''' 15 + 6 + 1 = 22 and the closing quote is at 23, so the result is "A" with "=". An empty key
    ''' between the quotes also gives "".
    ''' </summary>
    Private Function Get_State_Key(ByVal Formula As String, ByRef OperatorStr As String) As String
        OperatorStr = ""
        If Formula = "" Then Return ""
        If Not Formula.ToLower.Contains("state") Then Return ""
        Dim [iS] As Integer = Formula.ToLower.IndexOf("state='")
        If [iS] > 0 Then OperatorStr = "="

        If [iS] < 0 Then
            [iS] = Formula.ToLower.IndexOf("state<>'")
            If [iS] > 0 Then OperatorStr = "<>"
        End If

        If [iS] < 0 Then Return ""
        ' This skips the word "state", the operator and the opening quote: 5 + operator length + 1
        ' characters.
        [iS] = [iS] + (6 + OperatorStr.Length)
        Dim iE As Integer = Formula.IndexOf("'", [iS])
        If iE <= [iS] Then Return ""

        Return Formula.Substring([iS], iE - [iS])
    End Function

    ''' <summary>
    ''' Swaps the summary tokens in Formula for references into the KLQT sheet (TienLuong.*), the
    ''' THVL, THNC and THM sheets and the THNL sheet, using the row maps built for item iHMIndex.
    ''' Map values are zero-based rows, so each reference adds 1 to get the sheet row number. Plain
    ''' String.Replace is used, so a longer token that starts with a shorter one (GTVLC before GTVL,
    ''' .VLC before the plain name, TTGiaTBxHS before TTGiaTB, TTCLGiaHT(0) before TTCLGiaHT) must
    ''' be replaced first, or the shorter one would consume its prefix.
    ''' </summary>
    Private Function ThayThamChieuBangTH(ByRef Ws As IWorksheet, ByVal Formula As String, _
        ByVal iHMIndex As Integer) As String

        If Formula = "" Then Return Formula
        'Thay dong dau, dong cuoi Noi TIen luong
        Dim iRow_S As Integer = -1
        Dim iRow_E As Integer = -1
        Dim Right_State_Str As String
        Dim _OperatorStr As String = ""
        ' The KLQT part runs only when the wage map has a total row for this item.
        If Formula.Contains("TienLuong.") AndAlso TienLuong_THMMap.ContainsKey(iHMIndex) Then
            Right_State_Str = Get_State_Key(Formula, _OperatorStr)
            If Right_State_Str <> "" Then
                ' The word is respelled as "State" so the Replace patterns below, which use that
                ' spelling, match whatever case the formula was written in.
                Dim iState As Integer = Formula.ToLower.IndexOf("state" & _OperatorStr & "'")
                Formula = Formula.Substring(0, iState) & "State" & Formula.Substring(iState + 5)
            End If

            ' Item iHMIndex covers the rows from just after the previous item's total (its row +
            ' 2, never below 5) up to the row before its own total row iRow_E. SUMIF ranges use
            ' sheet rows iRow_S+1 to iRow_E, and the total itself is on row iRow_E+1. Example:
            ' previous total 20 and own total 35 give ranges A23:A35 and the total R36.
            ' GridTL_SUMTB moves the total down one row.
            iRow_S = 5
            iRow_E = CInt(TienLuong_THMMap(iHMIndex))
            If GridTL_SUMTB Then iRow_E += 1
            If iHMIndex > 0 AndAlso TienLuong_THMMap.ContainsKey(iHMIndex - 1) Then
                iRow_S = CInt(TienLuong_THMMap.Item(iHMIndex - 1) + 2)
                If iRow_S < 5 Then iRow_S = 5
            End If


            ' Column R holds GTVLC, S holds GTVLP, T holds GTNC and U holds GTM. With a state key,
            ' the token becomes a SUMIF over column A: for "=" the criterion is the bare key, and
            ' for "<>" it is "<>key".
            If Formula.Contains("TienLuong.GTVLC") Then
                If Right_State_Str <> "" Then
                    Formula = Formula.Replace("TienLuong.GTVLC(State" & _OperatorStr & "'" & Right_State_Str & "')", _
                            "SUMIF('" & WSName_KLQT & "'!A" & (iRow_S + 1).ToString & _
                            ":A" & iRow_E & _
                            ";""" & IIf(_OperatorStr = "=", "", _OperatorStr) & Right_State_Str & """;'" & WSName_KLQT & "'!R" & (iRow_S + 1).ToString & ":R" & iRow_E & ")")
                Else
                    Formula = Formula.Replace("TienLuong.GTVLC", "'" & WSName_KLQT & "'!R" & (iRow_E + 1).ToString)
                End If

            End If

            If Formula.Contains("TienLuong.GTVLP") Then
                If Right_State_Str <> "" Then
                    Formula = Formula.Replace("TienLuong.GTVLP(State" & _OperatorStr & "'" & Right_State_Str & "')", _
                            "SUMIF('" & WSName_KLQT & "'!A" & (iRow_S + 1).ToString & _
                            ":A" & iRow_E & _
                            ";""" & IIf(_OperatorStr = "=", "", _OperatorStr) & Right_State_Str & """;'" & WSName_KLQT & "'!S" & (iRow_S + 1).ToString & ":S" & iRow_E & ")")
                Else
                    Formula = Formula.Replace("TienLuong.GTVLP", "'" & WSName_KLQT & "'!S" & (iRow_E + 1).ToString)
                End If

            End If

            ' GTVL is the sum of columns R and S. It is handled after GTVLC and GTVLP because
            ' their names begin with it.
            If Formula.Contains("TienLuong.GTVL") Then
                If Right_State_Str <> "" Then
                    Formula = Formula.Replace("TienLuong.GTVL(State" & _OperatorStr & "'" & Right_State_Str & "')", _
                        "SUMIF('" & WSName_KLQT & "'!A" & (iRow_S + 1).ToString & _
                        ":A" & iRow_E & _
                        ";""" & IIf(_OperatorStr = "=", "", _OperatorStr) & Right_State_Str & """;'" & WSName_KLQT & "'!R" & (iRow_S + 1).ToString & ":R" & iRow_E & ")" & _
                              "+SUMIF('" & WSName_KLQT & "'!A" & (iRow_S + 1).ToString & _
                        ":A" & iRow_E & _
                        ";""" & IIf(_OperatorStr = "=", "", _OperatorStr) & Right_State_Str & """;'" & WSName_KLQT & "'!S" & (iRow_S + 1).ToString & ":S" & iRow_E & ")")
                Else
                    Formula = Formula.Replace("TienLuong.GTVL", "'" & WSName_KLQT & "'!R" & (iRow_E + 1).ToString & _
                        "+'" & WSName_KLQT & "'!S" & (iRow_E + 1).ToString)
                End If

            End If

            If Formula.Contains("TienLuong.GTNC") Then
                If Right_State_Str <> "" Then
                    If _OperatorStr = "<>" Then
                        If Formula.StartsWith("=") Then Formula = Formula.Substring(1)
                        ' For "<>" the result is the column T total minus the SUMIF of rows whose
                        ' state equals the key. The difference is put in brackets in place of the
                        ' token, so the rest of the formula applies to the whole difference.
                        Formula = "=" & Formula.Replace("TienLuong.GTNC(State" & _OperatorStr & "'" & Right_State_Str & "')", _
                            "('" & WSName_KLQT & "'!T" & (iRow_E + 1).ToString & " - SUMIF('" & WSName_KLQT & "'!A" & (iRow_S + 1).ToString & ":A" & iRow_E & ";""" & "=" & Right_State_Str & """;'" & WSName_KLQT & "'!T" & (iRow_S + 1).ToString & ":T" & iRow_E & "))")
                    Else

                        Formula = Formula.Replace("TienLuong.GTNC(State" & _OperatorStr & "'" & Right_State_Str & "')", _
                            "SUMIF('" & WSName_KLQT & "'!A" & (iRow_S + 1).ToString & ":A" & iRow_E & ";""" & IIf(_OperatorStr = "=", "", _OperatorStr) & Right_State_Str & """;'" & WSName_KLQT & "'!T" & (iRow_S + 1).ToString & ":T" & iRow_E & ")")

                    End If

                Else
                    Formula = Formula.Replace("TienLuong.GTNC", "'" & WSName_KLQT & "'!T" & (iRow_E + 1).ToString)
                End If
            End If
            If Formula.Contains("TienLuong.GTM") Then
                If Right_State_Str <> "" Then
                    Formula = Formula.Replace("TienLuong.GTM(State" & _OperatorStr & "'" & Right_State_Str & "')", _
                            "SUMIF('" & WSName_KLQT & "'!A" & (iRow_S + 1).ToString & _
                            ":A" & iRow_E & _
                            ";""" & IIf(_OperatorStr = "=", "", _OperatorStr) & Right_State_Str & """;'" & WSName_KLQT & "'!U" & (iRow_S + 1).ToString & ":U" & iRow_E & ")")

                Else
                    Formula = Formula.Replace("TienLuong.GTM", "'" & WSName_KLQT & "'!U" & (iRow_E + 1).ToString)
                End If
            End If
            ' GTTB refers to column R one row below the total row.
            If Formula.Contains("TienLuong.GTTB") Then
                Formula = Formula.Replace("TienLuong.GTTB", "'" & WSName_KLQT & "'!R" & (iRow_E + 1 + 1).ToString)
            End If


        End If
        '==================================================================================================
        'THVL
        Dim iKL_Dau As Integer = -1
        Dim iKLP_Dau As Integer = -1
        ' Rows stored under THVL, THVLChinh and THVLPhu for this item are read here. The .VLC and
        ' .VLP tokens need both the THVL row and their own row, and the plain tokens need the THVL
        ' row. Columns: L TTGiaGoc, N TTGiaTB, P TTCLGiaTB, S TTGiaTBxHS, U TTCLGiaTBxHS, W
        ' TTCuocVC, Y TTGiaHT, AA TTCLGiaHT. A row that is missing, or not above 0, turns the
        ' token into 0.
        iRow_S = CInt(IIf(THVL_Map.ContainsKey("THVL" & iHMIndex.ToString), THVL_Map.Item("THVL" & iHMIndex.ToString), -1))
        If THVL_Map.ContainsKey("THVLChinh" & iHMIndex.ToString) Then iKL_Dau = CInt(THVL_Map.Item("THVLChinh" & iHMIndex.ToString))
        If THVL_Map.ContainsKey("THVLPhu" & iHMIndex.ToString) Then iKLP_Dau = CInt(THVL_Map.Item("THVLPhu" & iHMIndex.ToString))

        If Formula.Contains("THVL.TTGiaGoc.VLC") Then Formula = Formula.Replace("THVL.TTGiaGoc.VLC", IIf(iRow_S > 0 AndAlso iKL_Dau >= 0, "'THVL'!L" & (iKL_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaGoc.VLP") Then Formula = Formula.Replace("THVL.TTGiaGoc.VLP", IIf(iRow_S > 0 AndAlso iKLP_Dau >= 0, "'THVL'!L" & (iKLP_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaGoc") Then Formula = Formula.Replace("THVL.TTGiaGoc", IIf(iRow_S > 0, "'THVL'!L" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaTBxHS.VLC") Then Formula = Formula.Replace("THVL.TTGiaTBxHS.VLC", IIf(iRow_S > 0 AndAlso iKL_Dau >= 0, "'THVL'!S" & (iKL_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaTBxHS.VLP") Then Formula = Formula.Replace("THVL.TTGiaTBxHS.VLP", IIf(iRow_S > 0 AndAlso iKLP_Dau >= 0, "'THVL'!S" & (iKLP_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaTBxHS") Then Formula = Formula.Replace("THVL.TTGiaTBxHS", IIf(iRow_S > 0, "'THVL'!S" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCLGiaTBxHS.VLC") Then Formula = Formula.Replace("THVL.TTCLGiaTBxHS.VLC", IIf(iRow_S > 0 AndAlso iKL_Dau >= 0, "'THVL'!U" & (iKL_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCLGiaTBxHS.VLP") Then Formula = Formula.Replace("THVL.TTCLGiaTBxHS.VLP", IIf(iRow_S > 0 AndAlso iKLP_Dau >= 0, "'THVL'!U" & (iKLP_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCLGiaTBxHS") Then Formula = Formula.Replace("THVL.TTCLGiaTBxHS", IIf(iRow_S > 0, "'THVL'!U" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaTB.VLC") Then Formula = Formula.Replace("THVL.TTGiaTB.VLC", IIf(iRow_S > 0 AndAlso iKL_Dau >= 0, "'THVL'!N" & (iKL_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaTB.VLP") Then Formula = Formula.Replace("THVL.TTGiaTB.VLP", IIf(iRow_S > 0 AndAlso iKLP_Dau >= 0, "'THVL'!N" & (iKLP_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaTB") Then Formula = Formula.Replace("THVL.TTGiaTB", IIf(iRow_S > 0, "'THVL'!N" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCLGiaTB.VLC") Then Formula = Formula.Replace("THVL.TTCLGiaTB.VLC", IIf(iRow_S > 0 AndAlso iKL_Dau >= 0, "'THVL'!P" & (iKL_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCLGiaTB.VLP") Then Formula = Formula.Replace("THVL.TTCLGiaTB.VLP", IIf(iRow_S > 0 AndAlso iKLP_Dau >= 0, "'THVL'!P" & (iKLP_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCLGiaTB") Then Formula = Formula.Replace("THVL.TTCLGiaTB", IIf(iRow_S > 0, "'THVL'!P" & (iRow_S + 1).ToString, "0"))

        If Formula.Contains("THVL.TTCuocVC.VLC") Then Formula = Formula.Replace("THVL.TTCuocVC.VLC", IIf(iRow_S > 0 AndAlso iKL_Dau >= 0, "'THVL'!W" & (iKL_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCuocVC.VLP") Then Formula = Formula.Replace("THVL.TTCuocVC.VLP", IIf(iRow_S > 0 AndAlso iKLP_Dau >= 0, "'THVL'!W" & (iKLP_Dau + 1).ToString, "0"))

        If Formula.Contains("THVL.TTCuocVC") Then Formula = Formula.Replace("THVL.TTCuocVC", IIf(iRow_S > 0, "'THVL'!W" & (iRow_S + 1).ToString, "0"))

        If Formula.Contains("THVL.TTGiaHT.VLC") Then Formula = Formula.Replace("THVL.TTGiaHT.VLC", IIf(iRow_S > 0 AndAlso iKL_Dau >= 0, "'THVL'!Y" & (iKL_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaHT.VLP") Then Formula = Formula.Replace("THVL.TTGiaHT.VLP", IIf(iRow_S > 0 AndAlso iKLP_Dau >= 0, "'THVL'!Y" & (iKLP_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTGiaHT") Then Formula = Formula.Replace("THVL.TTGiaHT", IIf(iRow_S > 0, "'THVL'!Y" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCLGiaHT.VLC") Then Formula = Formula.Replace("THVL.TTCLGiaHT.VLC", IIf(iRow_S > 0 AndAlso iKL_Dau >= 0, "'THVL'!AA" & (iKL_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCLGiaHT.VLP") Then Formula = Formula.Replace("THVL.TTCLGiaHT.VLP", IIf(iRow_S > 0 AndAlso iKLP_Dau >= 0, "'THVL'!AA" & (iKLP_Dau + 1).ToString, "0"))
        If Formula.Contains("THVL.TTCLGiaHT") Then Formula = Formula.Replace("THVL.TTCLGiaHT", IIf(iRow_S > 0, "'THVL'!AA" & (iRow_S + 1).ToString, "0"))


        'THNC
        iRow_S = CInt(IIf(THNC_Map.ContainsKey("THNC" & iHMIndex.ToString), THNC_Map.Item("THNC" & iHMIndex.ToString), -1))

        ' The group tokens must be replaced before the plain THNC.TTGiaGoc, TTGiaTB, TTGiaHT and
        ' TTCLGiaHT, because those are their prefixes.
        If Formula.Contains("THNC.TTGiaGocT") Or Formula.Contains("THNC.TTGiaTBT") Or _
            Formula.Contains("THNC.TTGiaHTT") Or Formula.Contains("THNC.TTCLGiaHTT") Then
            If THNC_Map.ContainsKey("NhomT") Then
                iKLP_Dau = CInt(THNC_Map.Item("NhomT"))
                If Formula.Contains("THNC.TTGiaGocT") Then Formula = Formula.Replace("THNC.TTGiaGocT", "'THNC'!L" & (iKLP_Dau + 1).ToString)

                If Formula.Contains("THNC.TTGiaTBT") Then Formula = Formula.Replace("THNC.TTGiaTBT", "'THNC'!N" & (iKLP_Dau + 1).ToString)

                If Formula.Contains("THNC.TTGiaHTT") Then Formula = Formula.Replace("THNC.TTGiaHTT", "'THNC'!Y" & (iKLP_Dau + 1).ToString)
                If Formula.Contains("THNC.TTCLGiaHTT") Then Formula = Formula.Replace("THNC.TTCLGiaHTT", "'THNC'!AA" & (iKLP_Dau + 1).ToString)
            End If
        End If

        If Formula.Contains("THNC.TTGiaGocQ") Or Formula.Contains("THNC.TTGiaTBQ") Or _
            Formula.Contains("THNC.TTGiaHTQ") Or Formula.Contains("THNC.TTCLGiaHTQ") Then
            If THNC_Map.ContainsKey("NhomQ") Then
                iKLP_Dau = CInt(THNC_Map.Item("NhomQ"))
                If Formula.Contains("THNC.TTGiaGocQ") Then Formula = Formula.Replace("THNC.TTGiaGocQ", "'THNC'!L" & (iKLP_Dau + 1).ToString)

                If Formula.Contains("THNC.TTGiaTBQ") Then Formula = Formula.Replace("THNC.TTGiaTBQ", "'THNC'!N" & (iKLP_Dau + 1).ToString)
                If Formula.Contains("THNC.TTGiaHTQ") Then Formula = Formula.Replace("THNC.TTGiaHTQ", "'THNC'!Y" & (iKLP_Dau + 1).ToString)
                If Formula.Contains("THNC.TTCLGiaHTQ") Then Formula = Formula.Replace("THNC.TTCLGiaHTQ", "'THNC'!AA" & (iKLP_Dau + 1).ToString)
            End If
        End If

        If Formula.Contains("THNC.TTGiaGoc") Then Formula = Formula.Replace("THNC.TTGiaGoc", IIf(iRow_S > 0, "'THNC'!L" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THNC.TTGiaTBxHS") Then Formula = Formula.Replace("THNC.TTGiaTBxHS", IIf(iRow_S > 0, "'THNC'!S" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THNC.TTCLGiaTBxHS") Then Formula = Formula.Replace("THNC.TTCLGiaTBxHS", IIf(iRow_S > 0, "'THNC'!U" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THNC.TTGiaTB") Then Formula = Formula.Replace("THNC.TTGiaTB", IIf(iRow_S > 0, "'THNC'!N" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THNC.TTCLGiaTB") Then Formula = Formula.Replace("THNC.TTCLGiaTB", IIf(iRow_S > 0, "'THNC'!P" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THNC.TTGiaHT") Then Formula = Formula.Replace("THNC.TTGiaHT", IIf(iRow_S > 0, "'THNC'!Y" & (iRow_S + 1).ToString, "0"))
        ' NCXL uses the section row itself, or the next row when HasNCD is set. NCD uses the row
        ' two below the section row. Both are replaced before the plain TTCLGiaHT, which is their
        ' prefix.
        If Formula.Contains("THNC.TTCLGiaHT.NCXL") Then Formula = Formula.Replace("THNC.TTCLGiaHT.NCXL", IIf(iRow_S > 0, "'THNC'!AA" & (iRow_S + If(HasNCD, 2, 1)).ToString, "0"))
        If Formula.Contains("THNC.TTCLGiaHT.NCD") Then Formula = Formula.Replace("THNC.TTCLGiaHT.NCD", IIf(iRow_S > 0, "'THNC'!AA" & (iRow_S + 3).ToString, "0"))
        If Formula.Contains("THNC.TTCLGiaHT") Then Formula = Formula.Replace("THNC.TTCLGiaHT", IIf(iRow_S > 0, "'THNC'!AA" & (iRow_S + 1).ToString, "0"))
        'THNC.TongKL
        If Formula.Contains("THNC.TongKL") Then Formula = Formula.Replace("THNC.TongKL", IIf(iRow_S > 0, "'THNC'!J" & (iRow_S + 1).ToString, "0"))


        'THM
        iRow_S = CInt(IIf(THM_Map.ContainsKey("THM" & iHMIndex.ToString), THM_Map.Item("THM" & iHMIndex.ToString), -1))

        ' Group rows come from THM_RowsMap, not THM_Map. A missing NhomT or NhomQ leaves iR at 0,
        ' which gives sheet row 1.
        If Formula.Contains("THM.TTGiaGocT") Or Formula.Contains("THM.TTGiaTBT") Or _
            Formula.Contains("THM.TTGiaHTT") Or Formula.Contains("THM.TTCLGiaHTT") Then
            Dim iR As Integer = 0
            If THM_RowsMap.ContainsKey("NhomT") Then iR = CInt(THM_RowsMap.Item("NhomT"))
            If Formula.Contains("THM.TTGiaGocT") Then Formula = Formula.Replace("THM.TTGiaGocT", "'THM'!L" & (iR + 1).ToString)
            If Formula.Contains("THM.TTGiaTBT") Then Formula = Formula.Replace("THM.TTGiaTBT", "'THM'!N" & (iR + 1).ToString)
            If Formula.Contains("THM.TTGiaHTT") Then Formula = Formula.Replace("THM.TTGiaHTT", "'THM'!Y" & (iR + 1).ToString)
            If Formula.Contains("THM.TTCLGiaHTT") Then Formula = Formula.Replace("THM.TTCLGiaHTT", "'THM'!AA" & (iR + 1).ToString)
        End If

        If Formula.Contains("THM.TTGiaGocQ") Or Formula.Contains("THM.TTGiaTBQ") Or _
            Formula.Contains("THM.TTGiaHTQ") Or Formula.Contains("THM.TTCLGiaHTQ") Then
            Dim iR As Integer = 0
            If THM_RowsMap.ContainsKey("NhomQ") Then iR = CInt(THM_RowsMap.Item("NhomQ"))

            If Formula.Contains("THM.TTGiaGocQ") Then Formula = Formula.Replace("THM.TTGiaGocQ", "'THM'!L" & (iR + 1).ToString)
            If Formula.Contains("THM.TTGiaTBQ") Then Formula = Formula.Replace("THM.TTGiaTBQ", "'THM'!N" & (iR + 1).ToString)
            If Formula.Contains("THM.TTGiaHTQ") Then Formula = Formula.Replace("THM.TTGiaHTQ", "'THM'!Y" & (iR + 1).ToString)
            If Formula.Contains("THM.TTCLGiaHTQ") Then Formula = Formula.Replace("THM.TTCLGiaHTQ", "'THM'!AA" & (iR + 1).ToString)
        End If

        If Formula.Contains("THM.TTGiaGoc") Then Formula = Formula.Replace("THM.TTGiaGoc", IIf(iRow_S > 0, "'THM'!L" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THM.TTGiaTBxHS") Then Formula = Formula.Replace("THM.TTGiaTBxHS", IIf(iRow_S > 0, "'THM'!S" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THM.TTCLGiaTBxHS") Then Formula = Formula.Replace("THM.TTCLGiaTBxHS", IIf(iRow_S > 0, "'THM'!U" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THM.TTGiaTB") Then Formula = Formula.Replace("THM.TTGiaTB", IIf(iRow_S > 0, "'THM'!N" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THM.TTCLGiaTB") Then Formula = Formula.Replace("THM.TTCLGiaTB", IIf(iRow_S > 0, "'THM'!P" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THM.TTBuGia") Then Formula = Formula.Replace("THM.TTBuGia", IIf(iRow_S > 0, "'THM'!W" & (iRow_S + 1).ToString, "0"))
        If Formula.Contains("THM.TTGiaHT") Then Formula = Formula.Replace("THM.TTGiaHT", IIf(iRow_S > 0, "'THM'!Y" & (iRow_S + 1).ToString, "0"))
        ' Starting from the row above the section row, this walks up the THM sheet until column C
        ' holds "ZM999" or row 0 is reached. When such a row is found, the token becomes the
        ' section's AA value minus the AA value on that row; otherwise it is the section's AA
        ' value alone.
        If Formula.Contains("THM.TTCLGiaHT(0)") Then
            Dim ir As Integer = iRow_S
            If ir > 0 Then
                Dim tws As IWorksheet = Ws.Workbook.Worksheets("THM")
                If tws IsNot Nothing Then
                    ir = iRow_S
                    Do
                        ir -= 1
                    Loop Until tws.Cells(ir, 2).Value = "ZM999" OrElse ir <= 0
                End If
            End If
            If ir > 0 Then
                Formula = Formula.Replace("THM.TTCLGiaHT(0)", IIf(iRow_S > 0, "'THM'!AA" & (iRow_S + 1).ToString & "-'THM'!AA" & (ir + 1).ToString, "0"))
            Else
                Formula = Formula.Replace("THM.TTCLGiaHT(0)", IIf(iRow_S > 0, "'THM'!AA" & (iRow_S + 1).ToString, "0"))
            End If
        End If

        If Formula.Contains("THM.TTCLGiaHT") Then Formula = Formula.Replace("THM.TTCLGiaHT", IIf(iRow_S > 0, "'THM'!AA" & (iRow_S + 1).ToString, "0"))


        'Kiem Tra Index Tham chieu
        Dim kh As String
        Dim Index As Integer
        ' Only the first THNL.TTGiaHT.Q token is read. The two characters starting at its Q (for
        ' example "Q1") form the key into THNL_Map, and every token with that key becomes column M
        ' of the mapped row. A key that is not in the map leaves the token unchanged.
        If Formula.Contains("THNL.TTGiaHT.Q") Then
            Index = Formula.IndexOf("THNL.TTGiaHT.Q")
            kh = Formula.Substring(Index + ("THNL.TTGiaHT.Q").Length() - 1, 2)
            kh = kh

            If THNL_Map.ContainsKey(kh) Then
                iKLP_Dau = CInt(THNL_Map.Item(kh))
                Formula = Formula.Replace("THNL.TTGiaHT." & kh, "'THNL'!M" & (iKLP_Dau + 1).ToString)
            End If
        End If
        Return Formula
    End Function

    '2 Kieur By Value -> GiaTri, Khong By Value ->Dia chi o
    Private Function ThayHeSoThongTin(ByRef WBV As WorkbookView, _
        ByVal Formula As String, _
        ByVal iHMIndex As Integer, _
        Optional ByVal ByValue As Boolean = False, Optional ByVal ChoDienGiai As Boolean = False, Optional ByVal IsPercent As Boolean = False) As String
        ' Substitutes the symbols listed in column C of 'Thông tin' with the item's column 4 +
        ' iHMIndex. With ByValue it inserts the cell's current text. By default it inserts the
        ' cell address. With ChoDienGiai it builds a text formula that prints the calculation with
        ' linked numbers. The scan covers 31 rows starting one below the row GetNameRow gives for
        ' StartInfo_MauTHKPHM, or from row 57 when that is negative. Empty key cells are skipped,
        ' and for a repeated key the first row wins.
        If Formula = "" Then Return ""
        Dim ir As Integer = GetNameRow(WBV.ActiveWorkbook, "StartInfo_MauTHKPHM", -1)
        If ir < 0 Then ir = 56 ' 'kn..Note Chinh chi muc cua Name StartInfo_THKPHM khi thay doi File Mau
        If ir = -1 Then Return Formula

        ' This local table is filled anew on every call and hides the module-level HeSoLinks.
        Dim HeSoLinks As New Collections.Hashtable
        Dim ws As IWorksheet = WBV.ActiveWorkbook.Worksheets("Thông tin")
        If ws Is Nothing Then Return Formula
        ir += 1

        If Formula.Contains(" x hsBGNC") Then Formula = Formula

        If Formula.StartsWith("Theo bảng") Then Return Formula
        ' Row coefficients such as hsRVL, hsRNC and hsKVM turn on the extra quoting steps that
        ' follow the loop.
        Dim IsHSRXL As Boolean = Formula.Contains("hsRVL") Or Formula.Contains("hsRNC") _
            Or Formula.Contains("hsBGNC") Or Formula.Contains("hsKVNC") Or Formula.Contains("hsRM") Or Formula.Contains("hsBGM") _
            Or Formula.Contains("hsKVM")

        Dim Key As String
        Dim VL As String
        Dim AddrStr As String
        With ws
            For i As Integer = 0 To 30
                Key = BrameNix.Converts.ToStr(.Cells(ir, 2).Value, "")

                If Key <> "" AndAlso Not HeSoLinks.ContainsKey(Key) Then
                    HeSoLinks.Add(Key, ir)

                    ' ByValue inserts the cell's value as text, so the result does not follow
                    ' later changes to that cell.
                    If ByValue Then
                        Formula = ThayBien(Formula, Key, BrameNix.Converts.ToStr(.Cells(ir, 4 + iHMIndex).Value, ""))
                    Else
                        If ChoDienGiai Then
                            VL = ws.Cells(ir, 4 + iHMIndex).Formula
                            ' A ROUND wrapper is removed along with its last argument, while any
                            ' inner ";" arguments are kept. Example: "=ROUND(IF(X;1;2);3)" becomes
                            ' "IF(X;1;2);3", splits into four parts, and the first three are
                            ' rejoined as "IF(X;1;2)".
                            If VL.StartsWith("=ROUND(") Then
                                VL = VL.Substring("=ROUND(".Length, VL.Length - "=ROUND(".Length - 1)
                                Dim varArr() As String = Split(VL, ";")
                                VL = varArr(0)
                                If varArr.Length > 2 Then
                                    For i1 As Integer = 1 To varArr.Length - 2
                                        VL &= ";" & varArr(i1)
                                    Next
                                End If
                                VL = VL
                            End If
                            ' The body is evaluated. A numeric result means the key becomes a link
                            ' spliced into the text as "&fo(address)&". Otherwise, the text CStr
                            ' gives for the result is inserted, in brackets when it holds + or -
                            ' so that the surrounding multiplication still reads correctly.
                            VL = CStr(MiraLio.EtaMath.mMath.TinhBieuThuc(VL.Replace(",", ".")))

                            If Formula.Contains("hsRNC") Then Formula = Formula

                            If IsNumber(VL) Then
                                AddrStr = "'Thông tin'!" & mMath.ABCHex(4 + iHMIndex) & (ir + 1).ToString
                                If IsPercent Then
                                    If Formula.StartsWith(Key) Then
                                        ' When the key opens the formula, the splice would begin
                                        ' with a bare quote. That quote is dropped, and the
                                        ' clean-up after the loop then removes the leading &.
                                        Formula = ThayBien(Formula, Key, """&fo(" & AddrStr & ")&""")
                                        If Formula.StartsWith("""") Then Formula = Formula.Substring(1)
                                    Else
                                        Formula = ThayBien(Formula, Key, """&fo(" & AddrStr & ")&""")
                                    End If
                                Else
                                    Formula = ThayBien(Formula, Key, """&fo(" & AddrStr & ")&""")
                                End If
                            Else
                                If (VL.Contains("+") Or VL.Contains("-")) AndAlso (Not (VL.StartsWith("(") And VL.EndsWith(")"))) Then _
                                    VL = "(" & VL & ")"
                                Formula = ThayBien(Formula, Key, VL)
                            End If
                        Else
                            ' Here the key becomes the sheet-qualified address of its value cell,
                            ' so the formula stays linked to that cell.
                            Formula = ThayBien(Formula, Key, "'Thông tin'!" & mMath.ABCHex(4 + iHMIndex) & (ir + 1).ToString)
                        End If
                    End If
                End If
                ir += 1
            Next
        End With


        ' In the clean-up, a formula opening with the link loses its leading &, and a dangling
        ' trailing & joiner is cut. Anything that does not start with a quote, "=", "fo(" or a
        ' sheet reference gets an opening quote, so its leading part reads as text.
        If Formula.StartsWith("&fo(") Then Formula = Formula.Substring(1)
        If Formula.EndsWith(" & """) Then Formula = Formula.Substring(0, Formula.Length - 4)
        If Formula.EndsWith("&""") Then Formula = Formula.Substring(0, Formula.Length - 2)

        If Not Formula.StartsWith("""") AndAlso Not Formula.StartsWith("=") _
            AndAlso Not Formula.StartsWith("fo(") AndAlso Not Formula.StartsWith("'") Then Formula = """" & Formula

        '====================================================
        'Note....Tach
        '====================================================
        Dim str As String
        ' For row coefficients in the ChoDienGiai text, each ' x "&fo(link)' on sheet rows 58 to
        ' 81 becomes '"&IF(fo(link)="1";"";" x " & fo(link))'. The quote in front closes the
        ' preceding text, and the factor is printed only when it is not 1.
        If ChoDienGiai And IsHSRXL Then
            If Formula.Contains("&fo('Thông tin'!") Then
                Dim xlStr As String = " x ""&"
                Dim Key_Str As String

                For ir1 As Integer = 57 To 80
                    Key_Str = "fo('Thông tin'!" & mMath.ABCHex(4 + iHMIndex) & (ir1 + 1).ToString & ")"
                    If Formula.Contains(xlStr & Key_Str) Then
                        str = "IF(addr=`1`;``;` x ` & addr)".Replace("addr", Key_Str)
                        str = str.Replace("`", """")

                        str = Formula.Replace(xlStr & Key_Str, """&" & str)
                        Formula = str
                    End If
                Next
            End If
        End If

        ' Square brackets in the symbol text become round ones.
        Formula = Formula.Replace("]", ")")
        ' A row-coefficient formula that opens with A1, B1 or C1 gets an opening quote. A closing
        ' quote is added after the CLVL, CLNC or CLM symbol that stands right before an &IF
        ' splice. Only the first of those three that is found is handled.
        If IsHSRXL Then
            If Formula.StartsWith("(A1 +") Then
                Formula = """" & Formula
            ElseIf Formula.StartsWith("(B1 +") Then
                Formula = """" & Formula
            ElseIf Formula.StartsWith("(C1 +") Then
                Formula = """" & Formula

            ElseIf Formula.StartsWith("A1 x ") Then
                Formula = """" & Formula
            ElseIf Formula.StartsWith("B1 x ") Then
                Formula = """" & Formula
            ElseIf Formula.StartsWith("C1 x ") Then
                Formula = """" & Formula
            End If
            If Formula.Contains("CLVL)&IF") Then
                Formula = Formula.Replace("CLVL)&IF", "CLVL)""&IF")
            ElseIf Formula.Contains("CLNC)&IF") Then
                Formula = Formula.Replace("CLNC)&IF", "CLNC)""&IF")
            ElseIf Formula.Contains("CLM)&IF") Then
                Formula = Formula.Replace("CLM)&IF", "CLM)""&IF")
            End If
        End If
        ' A formula ending in M), T) or ") gets a quote appended to close its text.
        If Formula.EndsWith("M)") Then
            Formula = Formula & """"
        ElseIf Formula.EndsWith("T)") Then
            Formula = Formula & """"
        ElseIf Formula.EndsWith(""")") Then
            Formula = Formula & """"
        End If

        Return Formula
    End Function

    ''' <summary>
    ''' Wraps each symbol of KyHieuMap that stands alone in Formula in double quotes, using
    ''' ThayBien's separator rules. Symbols are taken in the Hashtable's own order, which is not
    ''' fixed.
    ''' </summary>
    Private Function NgoacKepKyHieu(ByVal Formula As String, ByVal KyHieuMap As System.Collections.Hashtable) As String
        If Formula = "" Then Return ""
        Dim KeyArr() As String = New String(KyHieuMap.Keys.Count - 1) {}
        KyHieuMap.Keys.CopyTo(KeyArr, 0)
        For i As Integer = 0 To KeyArr.Length - 1
            Formula = ThayBien(Formula, KeyArr(i), """" & KeyArr(i) & """")
        Next
        Return Formula
    End Function

    ''' <summary>
    ''' Builds the computable formula of a row in three steps: FormulaRepair converts the printed
    ''' syntax, each symbol of KyHieuMap becomes the column F cell of its zero-based row, and
    ''' ThayThamChieuBangTH resolves the summary tokens. Example: with {"A": 9}, "A x 2,5%" becomes
    ''' "A*2.5/100" and then "F10*2.5/100".
    ''' </summary>
    Private Function ReBuildFormula(ByRef ws As IWorksheet, ByVal Formula As String, ByVal KyHieuMap As System.Collections.Hashtable, ByVal iHMIndex As Integer) As String
        If Formula = "" Then Return ""
        Formula = FormulaRepair(Formula, True)

        'Note Thay Gxd
        If KyHieuMap.ContainsKey("Gxd") Then Formula = ThayBien(Formula, "Gxd", "Round(F" & (KyHieuMap.Item("Gxd") + 1) & ";0)")
        ' Gxd has already been replaced by its rounded cell, so the loop finds no standalone Gxd.
        ' Inserted references such as F10 are not hit by a later key "F", because the digit after
        ' the F is not a separator.
        Dim KeyArr() As String = New String(KyHieuMap.Keys.Count - 1) {}
        KyHieuMap.Keys.CopyTo(KeyArr, 0)
        For i As Integer = 0 To KeyArr.Length - 1
            If KeyArr(i) = "F" Then
                KeyArr(i) = KeyArr(i)
            End If
            Formula = ThayBien(Formula, KeyArr(i), "F" & (KyHieuMap.Item(KeyArr(i)) + 1))
        Next i
        Formula = ThayThamChieuBangTH(ws, Formula, iHMIndex)
        Return Formula
    End Function

    ''' <summary>
    ''' Joins columns 0 to 14 of the row into one string, with sp_iDataRow between them. Any
    ''' failure, such as a row with fewer than 15 columns, is reported and gives "".
    ''' </summary>
    Private Function DataRow2VTStr(ByVal DR As System.Data.DataRow) As String
        Try
            With DR
                Dim s As String = Converts.ToStr(.Item(0), "")
                For i As Integer = 1 To 14
                    s &= sp_iDataRow & Converts.ToStr(.Item(i), "")
                Next
                Return s
            End With

        Catch ex As Exception
            mEEr.Report(ex, "DataRow2VLStr", "", Nothing)
            Return ""
        End Try
    End Function

    Private Sub Write_TieuDeBang(ByVal Data As System.Data.DataTable)
        If Data Is Nothing Then Return
        Data.Select("Nhom='TH'", "RowIndex")

    End Sub

    ''' <summary>
    ''' Writes each coefficient of HeSos into 'Thông tin': the key goes in column C, its description
    ''' in column D and its formula in the item's column 4 + iHMIndex. A key already in HSCP_Map
    ''' reuses its row, and a new key gets the row after MaxHSCPRowIndex. st records the last step
    ''' reached and is shown with the formula in the error messages. The Delta messages appear only
    ''' when Delta is True.
    ''' </summary>
    Friend Sub Write_HSCP(ByRef WB As IWorkbook, ByVal HeSos As EtaData.StringHash, ByVal iHMIndex As Integer)
        'Note Cho nay Add hết hệ số quản lý vào

        Dim st As String = 0, F As String = ""
        Dim Delta As Boolean = False
        Try
            If Delta Then MsgBox("whspxz.1")
            If HeSos Is Nothing Then Exit Sub
            If Delta Then MsgBox("whspxz.2")
            If HeSos.Count = 0 Then Exit Sub
            If Delta Then MsgBox("whspxz.3")
            Dim ws As IWorksheet = WB.Worksheets("Thông tin")
            If ws Is Nothing Then Exit Sub
            st = 1
            If Delta Then MsgBox("whspxz.4")

            'Tim Dong Bat dau Cong thuc HSCP
            Dim ir As Integer = GetNameRow(WB, "StartInfo_MauTHKPHM", -1)
            ' Without a usable named row, the start row is 56. MaxHSCPRowIndex is then raised to
            ' at least 57, so the first new key lands on zero-based row 58 (sheet row 59) and each
            ' further new key one row lower.
            If ir <= 0 Then ir = 56

            st = 2
            If Delta Then MsgBox("whspxz.5")


            If MaxHSCPRowIndex <= ir Then MaxHSCPRowIndex = ir + 1


            Dim VL_NC_DVC_M() As String
            Dim VaoHSCPMap As Boolean

            Dim Keys() As String = HeSos.Keys
            st = 3
            If Delta Then MsgBox("whspxz.Keys.Length=" & Keys.Length)
            For i As Integer = 0 To Keys.Length - 1
                If HSCP_Map.ContainsKey(Keys(i)) Then
                    ir = CInt(HSCP_Map.Item(Keys(i)))
                Else
                    ir = MaxHSCPRowIndex + 1
                    HSCP_Map.Add(Keys(i), ir)
                End If
                If MaxHSCPRowIndex < ir Then MaxHSCPRowIndex = ir

                st = 4
                Dim Value As String = HeSos.Item(Keys(i), "", True)
                st = 5
                ' Value is split on "Æ". Two parts are the formula and the description. With three
                ' parts, the second is the formula and the third the description, and the first is
                ' not written. A single part is the formula alone and leaves column D as it was.
                ' Only a formula containing % gets the percent format.
                VL_NC_DVC_M = Split(Value, "Æ")
                VaoHSCPMap = False

                st = 6
                ws.Cells("C" & (ir + 1).ToString).Value = Keys(i)
                F = VL_NC_DVC_M(0)

                If VL_NC_DVC_M.Length = 2 Then
                    ws.Cells("D" & (ir + 1).ToString).Value = VL_NC_DVC_M(1)
                    F = VL_NC_DVC_M(0)
                    VaoHSCPMap = (F.Contains("%"))
                ElseIf VL_NC_DVC_M.Length = 3 Then
                    ws.Cells("D" & (ir + 1).ToString).Value = VL_NC_DVC_M(2)
                    F = VL_NC_DVC_M(1)
                    VaoHSCPMap = (F.Contains("%"))
                End If

                ' The formula is put into spreadsheet syntax: decimal points, "*" for " x ", and
                ' exactly one leading "=". Example: "1,05 x hsA" becomes "=1.05*hsA". A "%" stays
                ' as written and is evaluated by the sheet.
                st = 7
                F = F.Replace(",", ".")
                F = F.Replace(" x ", "*")
                If F.StartsWith("=") Then F = F.Substring(1)
                F = "=" & F
                st = 8
                ' A formula the sheet rejects is reported here, and the loop carries on with the
                ' next key. The outer handler only catches failures outside this per-key write.
                Try
                    If VaoHSCPMap = True Then
                        With ws.Cells(mMath.ABCHex(4 + iHMIndex) & (ir + 1).ToString)
                            .Formula = F
                            .NumberFormat = "##0.00%"
                        End With

                    Else
                        With ws.Cells(mMath.ABCHex(4 + iHMIndex) & (ir + 1).ToString)
                            .Formula = F
                            .NumberFormat = "###,###,##0.000"
                        End With

                    End If
                Catch ex As Exception
                    MsgBox("Write_HSCP Err2" & vbCrLf & "Message: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace & vbCrLf & "st=" & st & vbCrLf & "Formula=|" & F & "|")
                    mEEr.Report(ex, "Write_HSCP2 Formula=" & F, "", Nothing)
                End Try

                st = 9

            Next

            If Delta Then MsgBox("whspxz.End")

        Catch ex As Exception
            MsgBox("Write_HSCP Err" & vbCrLf & "Message: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace & vbCrLf & "st=" & st & vbCrLf & "Formula=|" & F & "|")
            mEEr.Report(ex, "Write_HSCP Formula=" & F, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a text formula that prints a coefficient formula using the linked values of the
    ''' item's column 4 + iHMIndex on 'Thông tin'. Keys found in HeSoLinks become cell addresses,
    ''' percentages become 100*address&amp;"%", and the row coefficients hsRVL to hsKVM become a
    ''' factor printed only when it is not 1. A formula starting with "THEO " in any case, or with
    ''' neither " x " nor "*", comes back as one quoted literal. The string steps at the end place
    ''' the quotes that open and close the text pieces between links.
    ''' </summary>
    Private Function GetDienGiaiHeSo(ByRef WBV As WorkbookView, _
                                ByVal Formula As String, _
                                ByVal iHMIndex As Integer) As String


        If Formula.Trim = "" Then Return Formula
        If Formula.StartsWith("=") Then Formula = Formula.Substring(1)
        If Formula.ToUpper.StartsWith("THEO ") Then
            Return """" & Formula & """"
        ElseIf Not (Formula.Contains(" x ") OrElse Formula.Contains("*")) Then
            Return """" & Formula & """"
        End If

        Dim HasPhamVi As Boolean = False

        ' The sheet and the key rows (column C, rows 57 to 87) are read only on the first call and
        ' kept in module fields for later calls.
        If WS_ThongTin Is Nothing Then WS_ThongTin = WBV.ActiveWorkbook.Worksheets("Thông tin")
        If WS_ThongTin Is Nothing Then Return Formula

        Dim HSKey As String

        If HeSoLinks.Count = 0 Then
            With WS_ThongTin
                For i As Integer = 0 To 30
                    HSKey = BrameNix.Converts.ToStr(.Cells(57 + i, 2).Value, "")
                    If HSKey <> "" AndAlso Not HeSoLinks.ContainsKey(HSKey) Then
                        HeSoLinks.Add(HSKey, 57 + i)
                    End If
                Next
            End With
        End If

        Dim F, _F As String
        Dim KhacPV As Boolean = False

        'Kiem tra mot chut y HSvt, HSnc, HSdvc, Hsm khac 1
        If Not HasPhamVi Then 'Kiem Tra Pham Vi
            ' HasPhamVi becomes True when a value cell in rows 57 to 87 holds a formula whose body
            ' is not a plain number but evaluates to one. Any ROUND wrapper and its last argument
            ' are removed from the body before this check.
            Dim VArr() As String
            For i As Integer = 0 To 30
                F = WS_ThongTin.Cells(57 + i, 4 + iHMIndex).Formula
                If F.StartsWith("=") Then
                    F = F.Substring(1)
                    If F.ToUpper.StartsWith("ROUND(") Then

                        F = F.Substring("ROUND(".Length)
                        VArr = Split(F, ";")

                        F = VArr(0)
                        If VArr.Length > 2 Then
                            For i1 As Integer = 1 To VArr.Length - 2
                                F &= ";" & VArr(i1)
                            Next
                        End If

                    End If
                    If Not IsNumber(F) AndAlso _
                            IsNumber(mMath.TinhBieuThuc(F, False)) Then HasPhamVi = True

                End If
            Next
        End If

        Dim NoKey As String = ";hsRVL;hsRNC;hsBGNC;hsKVNC;hsRM;hsBGM;hsKVM;"

        If Formula.Contains("T x ") Then Formula = Formula

        If iHMIndex >= 1 Then iHMIndex = iHMIndex
        ' Every "*", with or without spaces, becomes the printed sign " x ", so the patterns
        ' below, such as "x hsRVL", only have to match one form. Example: "A1*hsRVL" becomes "A1 x
        ' hsRVL".
        Formula = Formula.Replace(" *", "*")
        Formula = Formula.Replace("* ", "*")
        Formula = Formula.Replace("*", " x ")

        Dim _Str As String
        For Each HSKey In HeSoLinks.Keys
            If Formula.Contains(HSKey) Then
                _Str = "'Thông tin'!" & mMath.ABCHex(4 + iHMIndex) & (HeSoLinks.Item(HSKey) + 1)

                ' The value cell's number format decides whether a key prints as a percentage. A
                ' "General" cell counts as one only for hsTTPK, hsCPC, hsVAT, hsLTNT and hsTLTTT;
                ' any other format counts when it contains "%".
                _F = WS_ThongTin.Cells(CInt(HeSoLinks.Item(HSKey)), 4 + iHMIndex).NumberFormat
                If _F = "General" Then
                    If HSKey = "hsTTPK" OrElse HSKey = "hsCPC" OrElse HSKey = "hsVAT" _
                        OrElse HSKey = "hsLTNT" OrElse HSKey = "hsTLTTT" Then
                        KhacPV = True
                    Else
                        KhacPV = False
                    End If
                Else
                    KhacPV = _F.Contains("%")
                End If

                ' Row coefficients print " x value" only when the cell is not 1. The space before "x"
                ' is the name's separator, so it follows a plain symbol (A1 x hsRVL) as well as ")".
                If NoKey.Contains(";" & HSKey & ";") Then
                    ' Example: "A1 x hsRVL" becomes "A1 &IF(link=1;"";" x "&link)", where link is
                    ' the key's address. The opening quote added below and the " &IF(" step then
                    ' turn this into "A1"&IF(...).
                    Formula = ThayBien(Formula, "x " & HSKey, "&IF(TTAddr=1;``;` x `&TTAddr)".Replace("`", """").Replace("TTAddr", _Str))

                ElseIf KhacPV Then

                    ' A percent key is printed as 100 times its cell, followed by a % sign.
                    Formula = ThayBien(Formula, HSKey, "100*" & _Str & "&""%""")

                Else
                    Formula = ThayBien(Formula, HSKey, _Str)
                End If
            End If

        Next

        If HasPhamVi Then
            Formula = Formula
        Else
            Formula = Formula
        End If

        ' A formula that begins with a symbol rather than a link gets an opening quote, so its
        ' text up to the first link is a string literal.
        If Formula.StartsWith("A1") Then Formula = """" & Formula
        If Formula.StartsWith("B1") Then Formula = """" & Formula
        If Formula.StartsWith("C1") Then Formula = """" & Formula

        If Formula.StartsWith("(A1") Then Formula = """" & Formula
        If Formula.StartsWith("(B1") Then Formula = """" & Formula
        If Formula.StartsWith("(C1") Then Formula = """" & Formula

        If Formula.StartsWith("(T+") Then Formula = """" & Formula
        If Formula.StartsWith("(T +") Then Formula = """" & Formula
        If Formula.StartsWith("T x") Then Formula = """" & Formula

        If Formula.StartsWith("VL") Then Formula = """" & Formula
        If Formula.StartsWith("NC") Then Formula = """" & Formula
        If Formula.StartsWith("M ") Then Formula = """" & Formula

        If Formula.StartsWith("(VL") Then Formula = """" & Formula
        If Formula.StartsWith("(NC") Then Formula = """" & Formula
        If Formula.StartsWith("(M ") Then Formula = """" & Formula

        ' In Gtt formulas, the text is closed before the "100*" link inside " x (1+ ..." and
        ' reopened with the % sign. This keeps "(1+ " and "%)" as printed text around the computed
        ' percentage.
        If Formula.Contains("Gtt") Then
            If Formula.StartsWith("Gtt x") Then Formula = """" & Formula
            If Formula.Contains(" x (1+ 100*") Then
                Formula = Formula.Replace(" x (1+ 100*", " x (1+ ""& 100*")
                If Formula.EndsWith(")") AndAlso Formula.EndsWith("`%`)".Replace("`", """")) Then
                    Formula = Formula.Replace("`%`)".Replace("`", """"), """%)""")
                End If
            End If
            Formula = Formula.Replace("&`%`) x 100*'Thông".Replace("`", """"), "&`%) x `& 100*'Thông".Replace("`", """"))
        End If

        ' Spaces are ignored when checking whether the formula ends with the symbol M; if it does,
        ' the text is closed with a quote.
        Dim str As String = Formula.Replace(" ", "")
        If str.EndsWith("+M") Then
            Formula = Formula & """"
        ElseIf str.EndsWith("+M)") Then
            Formula = Formula & """"
        End If


        'Sua SUM(" x '...", thanh SUM";&'...
        If Formula.Contains(" x 'Thông") Then Formula = Formula.Replace(" x 'Thông", " x ""&'Thông")

        ' Before a "100*" link, the text is closed so that the multiplication is computed rather
        ' than printed.
        If Formula.Contains(" x 100*'Thông") Then Formula = Formula.Replace(" x 100*'Thông", " x ""& 100*'Thông")


        ' A "%" splice followed by more text is merged: "%" x becomes "% x, so the percent sign
        ' and the following sign share one literal.
        If Formula.Contains("%") AndAlso Formula.Contains("`%` x ".Replace("`", """")) Then
            Formula = Formula.Replace("`%` x ".Replace("`", """"), "`% x ".Replace("`", """"))
        End If
        If Formula.StartsWith(")""") Then Formula = """" & Formula


        ' When the first " &IF(" follows two non-numeric characters, its space becomes the quote that
        ' closes the text. After digits, such as the row number of a cell link, it is left as is.
        ' Example: "CLM) &IF(" becomes "CLM)"&IF(".
        If Formula.Contains(" &IF(") Then
            Dim s As String
            Dim index As Integer = Formula.IndexOf(" &IF(")
            If index > 2 Then
                s = Formula.Substring(index - 2, 2)
                If Not IsNumber(s) Then
                    Formula = Formula.Remove(index, 1).Insert(index, """")
                End If
            End If
        End If

        Formula = Formula
        Return Formula
    End Function

End Module
End Namespace
