' Written for the build (the first commit imports it, RenreDex.Zendaria.CalcFormula.CalcFormula, and has it nowhere):
' the formula helpers of the project's cost summary (GridTHKP). A line's amount is a formula over the symbols of
' lines already worked out (Gxd, Gtb, Gtmdt ...), over cells (G5, SUM(G5:G9)) and over fee rates that are
' interpolated from the rate tables of 017 (GalvoZa.NoiSuy.NormInterpolator) by a function "ns<table>(<key>;<value>)",
' whose key joins the project's parameters #LoaiCT, #LoaiTK, #CapCT with "&" (e.g. nsTKKT(#LoaiCT& - &#LoaiTK;Gxd)),
' and over the project's totals named with "#" (#CPTBThue ...).
Imports System.Text
Imports GalvoZa.NoiSuy

Namespace Zendaria.CalcFormula
    Friend Module CalcFormula

        ''' <summary>Display notation to the syntax mMath.TinhBieuThuc reads (the exports' FormulaRepair).</summary>
        Friend Function FormulaRepair(ByVal Formula As String, Optional ByVal ThayPhanTram As Boolean = True) As String
            Return ExportExcel_QT.mExport_THKPHM.FormulaRepair(Formula, ThayPhanTram)
        End Function

        Private Function IsNameChar(ByVal c As Char) As Boolean
            Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "."c OrElse c = "$"c
        End Function

        ''' <summary>Replaces every whole name of Formula for which Lookup gives a value by that value in brackets.</summary>
        Private Function ReplaceNames(ByVal Formula As String, ByVal Lookup As Func(Of String, Object)) As String
            If String.IsNullOrEmpty(Formula) Then Return Formula
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < Formula.Length
                If Formula(i) = """"c Then
                    Dim j As Integer = Formula.IndexOf(""""c, i + 1)
                    If j < 0 Then j = Formula.Length - 1
                    sb.Append(Formula, i, j - i + 1) : i = j + 1 : Continue Do
                End If
                If IsNameChar(Formula(i)) AndAlso Not Char.IsDigit(Formula(i)) AndAlso Formula(i) <> "."c Then
                    Dim j As Integer = i
                    Do While j < Formula.Length AndAlso IsNameChar(Formula(j))
                        j += 1
                    Loop
                    Dim name As String = Formula.Substring(i, j - i)
                    Dim v As Object = If(j < Formula.Length AndAlso Formula(j) = "("c, Nothing, Lookup(name))
                    If v IsNot Nothing AndAlso IsNumeric(v) Then
                        sb.Append("(").Append(CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)).Append(")")
                    Else
                        sb.Append(name)
                    End If
                    i = j
                Else
                    sb.Append(Formula(i)) : i += 1
                End If
            Loop
            Return sb.ToString
        End Function

        ''' <summary>The symbols of Formula found in htbOK (symbol to value) replaced by their values.</summary>
        Friend Function ThayBienOKKyHieu(ByVal Formula As String, ByVal htbOK As Hashtable) As String
            If htbOK Is Nothing Then Return Formula
            Return ReplaceNames(Formula, Function(n) If(htbOK.ContainsKey(n), htbOK(n), Nothing))
        End Function

        ''' <summary>The cell addresses of Formula (G5, $G$5) found in OKCells replaced by their values.</summary>
        Friend Function ThayBienOKCells(ByVal Formula As String, ByVal OKCells As Hashtable) As String
            If OKCells Is Nothing Then Return Formula
            Return ReplaceNames(Formula, Function(n)
                                             Dim a As String = n.Replace("$", "").ToUpper
                                             Return If(OKCells.ContainsKey(a), OKCells(a), Nothing)
                                         End Function)
        End Function

        ''' <summary>Each SUM(...) written out as a sum: SUM(G5:G7) gives (G5+G6+G7), SUM(G5;G9) gives (G5+G9).</summary>
        Friend Function FormulaReplaceSUM(ByVal Formula As String) As String
            If String.IsNullOrEmpty(Formula) Then Return Formula
            Dim i As Integer = Formula.ToUpper.IndexOf("SUM(")
            Do While i >= 0
                Dim e As Integer = Formula.IndexOf(")"c, i)
                If e < 0 Then Exit Do
                Dim parts As New List(Of String)
                For Each a As String In Formula.Substring(i + 4, e - i - 4).Split(";"c, ","c)
                    a = a.Trim.Replace("$", "")
                    If a = "" Then Continue For
                    Dim ab() As String = a.Split(":"c)
                    Dim p1 As Point = Zendaria.WelroVan.GridFunctions.GetCellRowCol(ab(0))
                    Dim p2 As Point = If(ab.Length > 1, Zendaria.WelroVan.GridFunctions.GetCellRowCol(ab(1)), p1)
                    ' GetCellRowCol gives the row as X and the column as Y.
                    If ab.Length > 1 AndAlso p1.X >= 0 AndAlso p2.X >= 0 Then
                        For c As Integer = Math.Min(p1.Y, p2.Y) To Math.Max(p1.Y, p2.Y)
                            For r As Integer = Math.Min(p1.X, p2.X) To Math.Max(p1.X, p2.X)
                                parts.Add(mMath.ABCHex(c) & (r + 1))
                            Next
                        Next
                    Else
                        parts.Add(a)
                    End If
                Next
                Dim s As String = "(" & If(parts.Count = 0, "0", String.Join("+", parts)) & ")"
                Formula = Formula.Substring(0, i) & s & Formula.Substring(e + 1)
                i = Formula.ToUpper.IndexOf("SUM(", i + s.Length)
            Loop
            Return Formula
        End Function

        ''' <summary>The first interpolation function of Formula ("ns" and a name, up to its closing bracket); "" for none.</summary>
        Friend Function oCellLone(ByVal Formula As String) As String
            If String.IsNullOrEmpty(Formula) Then Return ""
            Dim i As Integer = Formula.IndexOf("ns", StringComparison.Ordinal)
            Do While i >= 0
                If (i = 0 OrElse Not IsNameChar(Formula(i - 1))) AndAlso i + 2 < Formula.Length AndAlso Char.IsUpper(Formula(i + 2)) Then
                    Dim b As Integer = Formula.IndexOf("("c, i)
                    If b > 0 Then
                        Dim depth As Integer = 0
                        For j As Integer = b To Formula.Length - 1
                            If Formula(j) = "("c Then depth += 1
                            If Formula(j) = ")"c Then depth -= 1
                            If depth = 0 Then Return Formula.Substring(i, j - i + 1)
                        Next
                    End If
                    Return ""
                End If
                i = Formula.IndexOf("ns", i + 2, StringComparison.Ordinal)
            Loop
            Return ""
        End Function

        ''' <summary>The project's parameters in a key: #LoaiCT (type of works), #LoaiTK (design steps), #CapCT (grade).</summary>
        Private Function ThayThamSo(ByVal Key As String) As String
            If MyCT Is Nothing Then Return Key
            Key = Key.Replace("#LoaiCT", BrameNix.Converts.ToStr(MyCT.TenLoaiCongTrinh, ""))
            Key = Key.Replace("#LoaiTK", BrameNix.mEnums.LoaiThietKeText(CStr(CInt(MyCT.LoaiThietKe))))
            Key = Key.Replace("#CapCT", BrameNix.Converts.ToStr(MyCT.CapCongTrinh, ""))
            Return Key.Replace("&", "")
        End Function

        ''' <summary>
        ''' The rate of an interpolation function token (as oCellLone gives it) as a fraction: its value argument worked
        ''' out with the known symbols htbOK, its table from its name (nsBCKTKT report, nsTKKT design by type and steps,
        ''' nsThamTraTKKT/nsThamTraDTCT appraisal of design/estimate, nsThamTraQT settlement audit or appraisal, other
        ''' names as the 017 table codes G&lt;name&gt;). Nothing when the value or the table can't be worked out.
        ''' </summary>
        Friend Function Calc_HamNoiSuy(ByVal Token As String, ByVal htbOK As Hashtable) As Object
            Dim b As Integer = Token.IndexOf("("c)
            If b < 3 OrElse Not Token.EndsWith(")") Then Return Nothing
            Dim Name As String = Token.Substring(2, b - 2)
            Dim Args() As String = Token.Substring(b + 1, Token.Length - b - 2).Split(";"c)
            Dim Key As String = If(Args.Length > 1, ThayThamSo(Args(0)).Trim, "")
            Dim Expr As String = Args(Args.Length - 1)
            Dim GiaTri As Object = mMath.TinhBieuThuc(FormulaRepair(ThayBienOKKyHieu(Expr, htbOK)), False)
            If Not IsNumeric(GiaTri) Then Return Nothing

            Dim LoaiCT As String = If(MyCT Is Nothing, "", BrameNix.Converts.ToStr(MyCT.TenLoaiCongTrinh, ""))
            Dim LoaiTK As String = If(MyCT Is Nothing, "", BrameNix.mEnums.LoaiThietKeText(CStr(CInt(MyCT.LoaiThietKe))))
            Dim CapCT As String = If(MyCT Is Nothing, "", BrameNix.Converts.ToStr(MyCT.CapCongTrinh, ""))
            GalvoZa.aShare.LoaiCTText = LoaiCT : GalvoZa.aShare.CapCTText = CapCT : GalvoZa.aShare.LoaiThietKeText = LoaiTK
            Dim Bang As LoaiDinhMucCPEnums
            Select Case Name.ToLower
                Case "bcktkt" : Bang = LoaiDinhMucCPEnums.Bang04_LapBCKinhTeKyThuat
                Case "tkkt" : Bang = NormInterpolator.autoGetLoaiDinhMucCP(If(LoaiTK.StartsWith("3"), "Gtkkt", "Gtkbv"))
                Case "thamtratkkt" : Bang = LoaiDinhMucCPEnums.Bang17_ThamTraThietKeXD
                Case "thamtradtct" : Bang = LoaiDinhMucCPEnums.Bang18_ThamTraDuToanXD
                Case "thamtraqt"
                    Bang = If(Key.ToLower.Contains("kiểm toán"), LoaiDinhMucCPEnums.BangTT092016_KiemToanDocLap, LoaiDinhMucCPEnums.BangTT092016_ThamTraPheDuyetQT)
                Case Else : Bang = NormInterpolator.autoGetLoaiDinhMucCP("G" & Name.ToLower)
            End Select
            If Bang = LoaiDinhMucCPEnums.Other Then Return Nothing
            Return NormInterpolator.NoiSuy(CDbl(GiaTri), Bang, LoaiCT, CapCT, LoaiTK)
        End Function

        ''' <summary>
        ''' The project's totals that a cost summary line names with "#" (as the Excel export links them to the other
        ''' summary sheets): #CPXDTruocThue (also #ChiPhiXDTruocThue) construction before tax, #CPLanTrai temporary
        ''' works, #CPHMChungTruocThue general items, #CPTBTruocThue / #CPTBThue equipment before tax / its tax.
        ''' Other # names (survey costs, contingency) stay as they are, so their line stays unresolved.
        ''' </summary>
        Friend Function ThayThamChieuCT(ByVal Formula As String) As String
            If String.IsNullOrEmpty(Formula) OrElse Not Formula.Contains("#") OrElse MyCT Is Nothing Then Return Formula
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < Formula.Length
                If Formula(i) = "#"c Then
                    Dim j As Integer = i + 1
                    Do While j < Formula.Length AndAlso IsNameChar(Formula(j))
                        j += 1
                    Loop
                    Dim v As Object = Nothing
                    Select Case Formula.Substring(i + 1, j - i - 1).ToLower
                        Case "cpxdtruocthue", "chiphixdtruocthue" : v = MyCT.ChiPhiXayDungTruocThue
                        Case "cplantrai" : v = MyCT.ChiPhiXayDungLanTrai
                        Case "cphmchungtruocthue" : v = MyCT.ChiPhiHMChungTruocThue
                        Case "cptbtruocthue" : v = MyCT.ChiPhiThietBiTruocThue
                        Case "cptbthue" : v = MyCT.ChiPhiThietBiThue
                    End Select
                    If v Is Nothing Then
                        sb.Append(Formula, i, j - i)
                    Else
                        sb.Append("(").Append(CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)).Append(")")
                    End If
                    i = j
                Else
                    sb.Append(Formula(i)) : i += 1
                End If
            Loop
            Return sb.ToString
        End Function

        ''' <summary>
        ''' An item's totals that its cost summary names (the tokens the THKPHM export links to the item's sheets):
        ''' TienLuong.GTVL / GTVLC / GTVLP / GTNC / GTM, the quantities sheet's totals (its total row, as the export links
        ''' them: GTVL its materials and other materials columns, GTVLC, GTVLP each; optionally only the rows
        ''' (State='x') or (State&lt;&gt;'x')), and, from the item's CTVT (quantity x price of every material, labour and
        ''' machine row), THVL. / THNC. / THM. with TTGiaGoc, TTGiaTB, TTGiaHT, TTGiaTBxHS,
        ''' TTCLGiaTB, TTCLGiaHT (THVL also .VLC / .VLP). Other tokens (TienLuong.GTTB ...) stay as they are.
        ''' </summary>
        Friend Function ThayThamChieuHM(ByVal Formula As String, ByVal HM As cGiaiDoan) As String
            If String.IsNullOrEmpty(Formula) OrElse HM Is Nothing Then Return Formula
            If Not (Formula.Contains("TienLuong.") OrElse Formula.Contains("THVL.") OrElse Formula.Contains("THNC.") OrElse Formula.Contains("THM.")) Then Return Formula
            If HM.CTVT Is Nothing OrElse HM.CTVT.Data Is Nothing Then Return Formula
            Dim CTVT As DataTable = HM.CTVT.Data
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < Formula.Length
                If IsNameChar(Formula(i)) AndAlso (i = 0 OrElse Not IsNameChar(Formula(i - 1))) Then
                    Dim j As Integer = i
                    Do While j < Formula.Length AndAlso IsNameChar(Formula(j))
                        j += 1
                    Loop
                    Dim name As String = Formula.Substring(i, j - i)
                    Dim Filter As String = ""
                    If j < Formula.Length AndAlso Formula(j) = "("c AndAlso name.StartsWith("TienLuong.") Then
                        Dim e As Integer = Formula.IndexOf(")"c, j)
                        If e > j Then Filter = Formula.Substring(j + 1, e - j - 1) : j = e + 1
                    End If
                    Dim v As Object = If(name.StartsWith("TienLuong."), TongTL(HM.TLData, name, Filter), TongHM(CTVT, name, Filter))
                    If v Is Nothing Then
                        sb.Append(Formula, i, j - i)
                    Else
                        sb.Append("(").Append(CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)).Append(")")
                    End If
                    i = j
                Else
                    sb.Append(Formula(i)) : i += 1
                End If
            Loop
            Return sb.ToString
        End Function

        ''' <summary>The quantities sheet's total of a TienLuong. token over the rows its total row sums (GridTLQT's).</summary>
        Private Function TongTL(ByVal TL As RenreDex.Zendaria.WelroVan.cTLData, ByVal Name As String, ByVal Filter As String) As Object
            Dim Cols() As String
            Select Case Name
                Case "TienLuong.GTVL" : Cols = {"GTVL", "GTVLp"}
                Case "TienLuong.GTVLC" : Cols = {"GTVL"}
                Case "TienLuong.GTVLP" : Cols = {"GTVLp"}
                Case "TienLuong.GTNC" : Cols = {"GTNC"}
                Case "TienLuong.GTM" : Cols = {"GTM"}
                Case Else : Return Nothing
            End Select
            If TL Is Nothing OrElse TL.Data Is Nothing Then Return Nothing
            Dim DK As String = "(((MSCV NOT LIKE '@*')AND(MSCV<>'Ñ')AND(MSCV NOT LIKE '#*')AND(STT>=0))" & If(AppMain.GridTL_SUMTB, "OR(MSCV LIKE '@*'))", ")")
            If Filter <> "" Then DK &= "AND(" & Filter & ")"
            Return Cols.Sum(Function(c) BrameNix.Converts.ToDbl(TL.Data.Compute("Sum(" & c & ")", DK), 0))
        End Function

        Private Function TongHM(ByVal CTVT As DataTable, ByVal Name As String, ByVal Filter As String) As Object
            Dim p() As String = Name.Split("."c)
            If p.Length < 2 Then Return Nothing
            Dim LoaiHP As String, Col As String
            Select Case p(0)
                Case "THVL", "THNC", "THM"
                    LoaiHP = If(p(0) = "THNC", "(LoaiHP='NC')", If(p(0) = "THM", "(LoaiHP='M')", "(LoaiHP='VL' OR LoaiHP='VLP')"))
                    If p.Length > 2 AndAlso p(0) = "THVL" Then
                        If p(2) = "VLC" Then LoaiHP = "(LoaiHP='VL')" Else If p(2) = "VLP" Then LoaiHP = "(LoaiHP='VLP')" Else Return Nothing
                    End If
                    Col = p(1)
                Case Else
                    Return Nothing
            End Select
            Dim DK As String = LoaiHP & "AND(VTGroup<>'TT')"
            If Filter <> "" Then DK &= "AND(" & Filter & ")"
            Dim Tong As Double = 0
            For Each r As DataRow In CTVT.Select(DK)
                Dim kl As Double = BrameNix.Converts.ToDbl(r("KL"), 0)
                Dim goc As Double = BrameNix.Converts.ToDbl(r("GiaGoc"), 0), tb As Double = BrameNix.Converts.ToDbl(r("GiaTB"), 0)
                Dim ht As Double = BrameNix.Converts.ToDbl(r("GiaHT"), 0), hs As Double = BrameNix.Converts.ToDbl(r("HSGiaTB"), 1)
                Select Case Col
                    Case "TTGiaGoc" : Tong += kl * goc
                    Case "TTGiaTB" : Tong += kl * tb
                    Case "TTGiaHT" : Tong += kl * ht
                    Case "TTGiaTBxHS" : Tong += kl * tb * hs
                    Case "TTCLGiaTB" : Tong += kl * (tb - goc)
                    Case "TTCLGiaHT" : Tong += kl * (ht - goc)
                    Case Else : Return Nothing
                End Select
            Next
            Return Tong
        End Function
    End Module
End Namespace
