' Evaluates cost-breakdown formulas that are written with symbolic keys. Calc_Formula strips a
' leading "=" and has ReplaceDiaChis swap address keys for the ThanhTien value of the mapped row,
' read through GetDiaChiValue. When MauTHKPHM is set, ReplaceHeSos then swaps coefficient keys for
' numbers, and mMath.TinhBieuThuc evaluates the resulting numeric text. Both replacers also
' rewrite orgFormula into a cell-reference form: J<n> for address rows, and G<n> or G[RowIndex]
' for coefficients. Rows whose evaluation yields an "Err" text are queued in waitingCalcRowIndexs,
' and shsCPXL carries back the last coefficient key that has no row mapping.
Imports MiraLio
Imports BrameNix
Imports Eta.TinhGiaNC
Imports Eta.ChietTinh
Imports DalleRa
Imports Eta.BaoGia
Imports Eta.DieuChinhTinh
Imports SpreadsheetGear
Imports GalvoZa
Imports Telraren.ThongTinVatLieu
Imports Telraren.ThongTinNhanCong
Imports MiraLio.WelroVan

Partial Public Class cChietTinhTheoTHKPHM
    Inherits cBaseChietTinh

    ''' <summary>
    ''' Row numbers whose formula evaluated to an "Err" result; Calc_Formula adds each row at most
    ''' once.
    ''' </summary>
    Private waitingCalcRowIndexs As List(Of Integer)
    ''' <summary>
    ''' Maps coefficient keys to 0-based row indexes; a key found here becomes a G&lt;n&gt;
    ''' reference in orgFormula, and a key missing here is reported through shsCPXL.
    ''' </summary>
    Private HeSoCPRowIndexInChietTinh As Hashtable

    ''' <summary>
    ''' Returns the evaluated text of orgFormula and leaves orgFormula rewritten as cell references;
    ''' a row of 0 or less skips both the pending-row call and the error queueing.
    ''' </summary>
    Private Function Calc_Formula(ByVal row As Integer, ByRef orgFormula As String, _
                                  ByVal DiaChis As Hashtable, ByRef shsCPXL As String) As String
        If row > 0 Then
            waitingCalcRowIndexs_Calc(DiaChis, shsCPXL)
        End If

        Calc_Formula = orgFormula
        If Calc_Formula.StartsWith("=") Then
            Calc_Formula = Calc_Formula.Substring(1)
        End If


        ReplaceDiaChis(orgFormula, Calc_Formula, DiaChis)
        If Not MauTHKPHM Is Nothing Then
            ReplaceHeSos(orgFormula, Calc_Formula, HeSoCP, shsCPXL)
        End If

        ' Substituted numbers are converted to text implicitly and may carry a comma decimal
        ' separator, so commas are turned into dots before evaluation.
        Calc_Formula = Calc_Formula.Replace(",", ".")
        Calc_Formula = mMath.TinhBieuThuc(Calc_Formula, False)

        ' Only an "Err..." result from a positive row is queued; results that are empty, "0" or
        ' numeric are not.
        If row > 0 AndAlso
            Calc_Formula <> "" AndAlso
            Calc_Formula <> "0" AndAlso
            Calc_Formula.Chars(0) = "E" AndAlso Calc_Formula.StartsWith("Err") AndAlso
            Not waitingCalcRowIndexs.Contains(row) Then
            waitingCalcRowIndexs.Add(row)
        End If
    End Function

    Private Sub ReplaceDiaChis(ByRef orgFormula As String, ByRef Formula As String, ByVal DiaChis As Hashtable)
        If DiaChis Is Nothing OrElse DiaChis.Count = 0 Then Exit Sub

        If Formula.Contains("DPTG+DPPS") Then
            Formula = Formula
        End If
        Formula = Formula.Replace(" x ", "*")
        Formula = Formula.Replace(")x ", ")*")
        Formula = Formula.Replace(" x(", "*(")
        ' Each of these assignments reads from Formula, so orgFormula ends up equal to the
        ' normalized Formula and both strings start identical for the passes below.
        orgFormula = Formula.Replace(" x ", "*")
        orgFormula = Formula.Replace(")x ", ")*")
        orgFormula = Formula.Replace(" x(", "*(")
        ' Separators that delimit a key, so that a key is replaced only as a whole token and never
        ' inside a longer name.
        Dim kytudacbiets As String = " +-*/();:"


        Dim RowIndex As Integer

        ' First pass: the whole formula is a single key, or the formula starts with a key followed
        ' by a separator.
        For Each kh As String In DiaChis.Keys
            If Formula = kh Then
                Formula = GetDiaChiValue(DiaChis, kh, RowIndex)
            Else
                For j As Integer = 0 To kytudacbiets.Length - 1
                    If Formula.StartsWith(kh & kytudacbiets(j)) Then
                        Formula = GetDiaChiValue(DiaChis, kh, RowIndex) & kytudacbiets(j) & _
                                  Formula.Substring((kh & kytudacbiets(j)).Length)
                        ' Row indexes are 0-based, so RowIndex 4 becomes the reference J5; a
                        ' negative index leaves an empty reference that the cleanup below patches.
                        orgFormula = IIf(RowIndex >= 0, "J" & RowIndex + 1, "") & kytudacbiets(j) & _
                                     orgFormula.Substring((kh & kytudacbiets(j)).Length)
                    End If
                Next
            End If
        Next

        For Each kh As String In DiaChis.Keys
            For i As Integer = 0 To kytudacbiets.Length - 1
                For j As Integer = 0 To kytudacbiets.Length - 1
                    ' String.Replace does not match overlapping occurrences: in "+A+A+" the first
                    ' match consumes the shared "+", so the second A is only caught on the second
                    ' pass.
                    For lap As Integer = 1 To 2
                    If Formula.Contains(kytudacbiets(i) & kh & kytudacbiets(j)) Then
                        Formula = Formula.Replace(kytudacbiets(i) & kh & kytudacbiets(j), _
                                              kytudacbiets(i) & GetDiaChiValue(DiaChis, kh, RowIndex) & _
                                              kytudacbiets(j))
                        orgFormula = orgFormula.Replace(kytudacbiets(i) & kh & kytudacbiets(j), _
                                                        kytudacbiets(i) & _
                                                        IIf(RowIndex >= 0, "J" & RowIndex + 1, "") & _
                                                        kytudacbiets(j))
                    End If
                    Next
                Next
            Next
        Next

        ' Last pass: a key at the very end of the formula, preceded by a separator; the key and
        ' separator lengths are summed, so their order does not affect the cut.
        For Each kh As String In DiaChis.Keys
            For i As Integer = 0 To kytudacbiets.Length - 1
                If Formula.EndsWith(kytudacbiets(i) & kh) Then
                    Formula = Formula.Substring(0, Formula.Length - (kh & kytudacbiets(i)).Length) & _
                              kytudacbiets(i) & GetDiaChiValue(DiaChis, kh, RowIndex)
                    orgFormula = orgFormula.Substring(0, orgFormula.Length - (kh & kytudacbiets(i)).Length) & _
                                 kytudacbiets(i) & IIf(RowIndex >= 0, "J" & RowIndex + 1, "")
                End If
            Next
        Next

        ' All spaces are removed, then plus runs left by the substitutions are collapsed.
        orgFormula = orgFormula.Replace("  ", "")
        orgFormula = orgFormula.Replace(" ", "")

        orgFormula = orgFormula.Replace("+ +", "+")
        orgFormula = orgFormula.Replace("+++", "+")
        orgFormula = orgFormula.Replace("++", "+")

        orgFormula = orgFormula.Replace("(+", "(")

        ' Blank references leave dangling operators, which are padded with 0: for example "(*J3"
        ' becomes "(0*J3" and "J3*)" becomes "J3*0)".
        orgFormula = orgFormula.Replace("(*", "(0*")
        orgFormula = orgFormula.Replace("(/", "(0/")

        orgFormula = orgFormula.Replace("+)", ")")
        orgFormula = orgFormula.Replace("-)", ")")
        orgFormula = orgFormula.Replace("*)", "*0)")
        orgFormula = orgFormula.Replace("/)", "/0)")

        ' A leading "*" or "/" gets a 0 operand, and a leading "+" is dropped.
        If orgFormula.StartsWith("*") Then orgFormula = "0" & orgFormula
        If orgFormula.StartsWith("/") Then orgFormula = "0" & orgFormula
        If orgFormula.StartsWith("+") Then orgFormula = orgFormula.Substring(1)

        orgFormula = orgFormula
    End Sub

    ''' <summary>
    ''' Works like ReplaceDiaChis, but for coefficients: all spaces are removed first, and ";" and
    ''' ":" do not count as separators.
    ''' </summary>
    Private Sub ReplaceHeSos(ByRef orgFormula As String, ByRef Formula As String, ByVal HeSos As Hashtable, ByRef shsCPXL As String)
        If HeSos Is Nothing OrElse HeSos.Count = 0 Then Exit Sub

        Formula = Formula.Replace(" x ", "*")
        Formula = Formula.Replace(" ", "")

        Dim kytudacbiets As String = " +-*/()"

        Dim HeSo As String

        If Formula.Contains("hsVAT") Then
            Formula = Formula
        End If

        For Each kh As String In HeSos.Keys
            For i As Integer = 0 To kytudacbiets.Length - 1
                If Formula.StartsWith(kh & kytudacbiets(i)) Then
                    HeSo = HeSos(kh)
                    ' The stored value is cut at the first "Æ"; a comma decimal becomes a dot, and
                    ' a trailing "%" is divided by 100, so "5%" gives 0.05; text that does not
                    ' parse gives 0.
                    HeSo = Split(HeSo, "Æ")(0)
                    HeSo = HeSo.Replace(",", ".")
                    If HeSo.EndsWith("%") Then HeSo = Converts.ToDbl(HeSo.Substring(0, HeSo.Length - 1), 0) / 100

                    HeSo = Converts.ToDbl(HeSo, 0)

                    ' shsCPXL keeps the last key substituted without a row mapping; it is left
                    ' untouched when every key used is mapped.
                    If Not HeSoCPRowIndexInChietTinh.ContainsKey(kh) Then
                        shsCPXL = kh
                    End If

                    Formula = HeSo & kytudacbiets(i) & Formula.Substring((kh & kytudacbiets(i)).Length)
                    ' The start and end cases always write the G[RowIndex] placeholder, even when
                    ' the key has a mapped row.
                    orgFormula = "G[RowIndex]" & kytudacbiets(i) & orgFormula.Substring((kh & kytudacbiets(i)).Length)
                End If
            Next
        Next

        For Each kh As String In HeSos.Keys
            For i As Integer = 0 To kytudacbiets.Length - 1
                For j As Integer = 0 To kytudacbiets.Length - 1
                    If Formula.Contains(kytudacbiets(i) & kh & kytudacbiets(j)) Then
                        HeSo = HeSos(kh)
                        HeSo = Split(HeSo, "Æ")(0)
                        HeSo = HeSo.Replace(",", ".")
                        If HeSo.EndsWith("%") Then HeSo = Converts.ToDbl(HeSo.Substring(0, HeSo.Length - 1), 0) / 100

                        HeSo = Converts.ToDbl(HeSo, 0)

                        If Not HeSoCPRowIndexInChietTinh.ContainsKey(kh) Then
                            shsCPXL = kh
                        End If

                        Dim RowIndex As Integer = -1
                        If HeSoCPRowIndexInChietTinh.ContainsKey(kh) Then
                            RowIndex = HeSoCPRowIndexInChietTinh(kh)
                        End If

                        Formula = Formula.Replace(kytudacbiets(i) & kh & kytudacbiets(j), _
                                                  kytudacbiets(i) & HeSo & kytudacbiets(j))
                        ' A mapped key becomes G<n> with a 1-based row number, for example index 2
                        ' gives G3; an unmapped key gets the G[RowIndex] placeholder.
                        orgFormula = orgFormula.Replace(kytudacbiets(i) & kh & kytudacbiets(j), _
                                                        kytudacbiets(i) & _
                                                        IIf(RowIndex >= 0, "G" & RowIndex + 1, "G[RowIndex]") & _
                                                        kytudacbiets(j))
                    End If
                Next
            Next
        Next

        For Each kh As String In HeSos.Keys
            For i As Integer = 0 To kytudacbiets.Length - 1
                If Formula.EndsWith(kytudacbiets(i) & kh) Then
                    HeSo = HeSos(kh)
                    HeSo = Split(HeSo, "Æ")(0)
                    HeSo = HeSo.Replace(",", ".")
                    If HeSo.EndsWith("%") Then HeSo = Converts.ToDbl(HeSo.Substring(0, HeSo.Length - 1), 0) / 100

                    HeSo = Converts.ToDbl(HeSo, 0)

                    If Not HeSoCPRowIndexInChietTinh.ContainsKey(kh) Then
                        shsCPXL = kh
                    End If

                    Formula = Formula.Substring(0, Formula.Length - (kh & kytudacbiets(i)).Length) & _
                              kytudacbiets(i) & HeSo

                    orgFormula = orgFormula.Substring(0, orgFormula.Length - (kh & kytudacbiets(i)).Length) & _
                                 kytudacbiets(i) & "G[RowIndex]"
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns 0 when the map is empty, the key is absent, the index is negative, the row is
    ''' missing or its ThanhTien is empty; RowIndex is set once the key is found, even if the
    ''' function then returns 0.
    ''' </summary>
    Private Function GetDiaChiValue(ByVal DiaChis As Hashtable, ByVal KyHieu As String, _
                                    ByRef RowIndex As Integer) As Double
        If DiaChis Is Nothing Then Return 0
        If DiaChis.Count = 0 Then Return 0

        If KyHieu = "" Then Return 0

        If Not DiaChis.ContainsKey(KyHieu) Then Return 0

        RowIndex = DiaChis(KyHieu)
        If RowIndex < 0 Then Return 0

        ' The row is fetched through this object's default indexer.
        Dim row As DataRow = Me(RowIndex)
        If row Is Nothing Then Return 0

        Dim sValue As String = Converts.ToStr(row.Item("ThanhTien"))
        If sValue = "" Then Return 0

        ' The ThanhTien text is loaded into a Range through FromStr, and its Value is converted to
        ' Double.
        Dim rng As Range = New Range(-1, -1, 0, 0)
        rng.FromStr(1, 1, sValue)

        Return Converts.ToDbl(rng.Value)
    End Function
End Class
