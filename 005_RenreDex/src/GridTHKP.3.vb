' Works out the default cost amounts of a cost summary held in the DataTable _Data by turning each
' ungrouped row's amount formula into a number, in repeated passes. Two tables carry results
' between passes. The local htbOK maps row symbols such as Gxd, Gtmdt and TMĐT to values. The
' OKCells field maps cell names such as G5 to values, which SUM formulas use. A row counts as done
' once OK is written into its MoreInfo column, and every later pass selects only rows without that
' mark. A Gxd formula that cannot be evaluated yet is kept in fields, retried after each pass, and
' its cell name lets the next call read Gxd from OKCells.
Imports MiraLio

Imports BrameNix
Imports RenreDex.Zendaria.CalcFormula.CalcFormula

Imports System.Data

Partial Public Class GridTHKP
    Inherits UserControl


#Region "Khai bao bien"


#Region "------Consts Index------"

    ''' <summary>
    ''' Column positions into each DataRow of _Data; the method reads and writes cells through
    ''' these, and also reads RowIndex by column name.
    ''' </summary>
    Friend ColIndex_Nhom As Integer
    Friend ColIndex_KMCP As Integer
    Friend ColIndex_KyHieu As Integer
    Friend ColIndex_DienGiaiCongThuc As Integer
    Friend ColIndex_ThanhTien As Integer
    Friend ColIndex_RowIndex As Integer
    Friend ColIndex_MoreInfo As Integer


#End Region

    '1. Gxd
    '2. 2 Gtmdt truoc thue
    '3. TMDT
    '4. Cac Tong cong ko bien ket qua: gxd, Gtmdt, tmdt

#Region "Khai bao bien"

    ''' <summary>
    ''' Maps a cell name, G plus the one-based row number, to that row's computed amount. Being a
    ''' field, it keeps values between calls. It must exist before ThietLapCacMucDefault_2i runs,
    ''' because otherwise the method's first use of it throws and the method returns False from its
    ''' Catch.
    ''' </summary>
    Dim OKCells As Hashtable
    ''' <summary>
    ''' Total investment amount. A negative value means unknown; the method then reads it from the
    ''' after-tax amount of the row whose symbol is TMĐT, before adding it to htbOK.
    ''' </summary>
    Friend TMDT As Double
    ''' <summary>
    ''' Amount of the row whose symbol is Gtmdt; reset to zero at each call and set when that symbol
    ''' is first resolved.
    ''' </summary>
    Dim Gtmdt_TruocThue As Double
    ''' <summary>
    ''' Formula of the Gxd row when it could not be evaluated during a pass; it is tried again after
    ''' that pass, once more symbols are known, and cleared at the start of each call.
    ''' </summary>
    Dim GxdFormula As String
    ''' <summary>
    ''' Cell name of that pending Gxd row; the next call uses it to fetch Gxd from OKCells, then
    ''' clears it.
    ''' </summary>
    Dim GxdCell As String
    ''' <summary>
    ''' Running total of the looked-up numbers for rows whose formula starts with TMĐT; nothing in
    ''' this method resets it.
    ''' </summary>
    Dim SUM_nsTMi As Double

#End Region

#End Region

    ''' <summary>
    ''' Returns False when there are no ungrouped rows or an exception occurs. Otherwise it returns
    ''' True, including when some rows are still unresolved after the last sweep.
    ''' </summary>
    Private Function ThietLapCacMucDefault_2i() As Boolean
        Try

#Region "Loại bỏ nhóm thừa"
            Dim dtK() As DataRow

            ' Rows whose Nhom holds the sp_iCell marker get Nhom blanked, so the later Nhom=''
            ' selections treat them as ordinary rows.
            dtK = _Data.Select("Nhom<>''", "RowIndex")
            Dim sNhom As String

            For k = 0 To dtK.Length - 1
                sNhom = Converts.ToStr(dtK(k)(ColIndex_Nhom), "")
                If sNhom.Contains(ConstDefinition.sp_iCell) Then
                    dtK(k)(ColIndex_Nhom) = ""
                End If
            Next

            ' Only rows with an empty Nhom take part, and every later selection repeats this
            ' filter; with none the method reports failure.
            dtK = _Data.Select("Nhom=''", "RowIndex")
            If dtK Is Nothing Then Return False
            If dtK.Length = 0 Then Return False

#End Region


#Region "Khai báo biến chung"

            Dim r As WelroVan.Range

            Dim RowIndex As Integer
            Dim FoundOK As Boolean
            Dim Formula As String
            Dim FormulaGoc As String
            Dim tCell As String


#End Region

            ' Symbol table local to this call, so formulas see only the Gxd carried over from
            ' OKCells and the values resolved during this call.
            Dim htbOK As New Hashtable
            Dim mFormula As String
            Dim mFoundOK As Boolean

            FoundOK = False

            ' Gxd left pending by the previous call is read from OKCells. A missing key yields
            ' Nothing, which converts to 0 and is then skipped by the positive check.
            If GxdCell <> "" Then
                Dim mgxd As Double
                mgxd = OKCells(GxdCell)
                If mgxd > 0 Then
                    htbOK.Add("Gxd", mgxd)
                End If
            End If

            ' Cleared so that only a Gxd row found pending during this call is carried to the next
            ' one.
            GxdFormula = ""
            GxdCell = ""

            r = New WelroVan.Range
            Dim _nTenChiPhi As String = ""


#Region "Replace: %(nsTKKT(#LoaiCT - #LoaiTK - #CapCT;Gxd)) bang %(nsBCKTKT(#LoaiCT;Gxd))"

            'Đổi vị trí. Chuyển lên đầu
            For k = 0 To dtK.Length - 1
                ' Clearing MoreInfo marks every row as unresolved before any pass starts.
                dtK(k)(ColIndex_MoreInfo) = ""

                RowIndex = dtK(k)(ColIndex_RowIndex)

                FoundOK = False
                ' Each grid cell is stored as serialized text: a Range is built from it, its
                ' Formula or Value read or changed, and ToStrX writes it back into the row.
                r = New WelroVan.Range(1, 1, Converts.ToStr(dtK(k)(ColIndex_DienGiaiCongThuc), ""))
                Formula = r.Formula

                ' One-step design (TK_1Buoc) uses the nsBCKTKT function and other design types use
                ' nsTKKT, so a formula written for the other type is swapped. The match is on the
                ' exact formula text, so any other spacing is left unchanged.
                If MyCT.LoaiThietKe = BrameNix.mEnums.LoaiThietKeEnum.TK_1Buoc Then

                    If Formula = "=Gxd x nsTKKT(#LoaiCT& - &#LoaiTK& - &#CapCT;Gxd)" Then
                        r.Formula = "=Gxd x nsBCKTKT(#LoaiCT;Gxd)"

                        dtK(k)(ColIndex_DienGiaiCongThuc) = r.ToStrX
                        FoundOK = True
                    End If
                Else
                    'KT. TKKT 
                    If Formula = "=Gxd x nsBCKTKT(#LoaiCT;Gxd)" Then
                        r.Formula = "=Gxd x nsTKKT(#LoaiCT& - &#LoaiTK& - &#CapCT;Gxd)"

                        dtK(k)(ColIndex_DienGiaiCongThuc) = r.ToStrX
                        FoundOK = True
                    End If
                End If

                '==========================================================
                '==========================================================
                r = New WelroVan.Range(1, 1, Converts.ToStr(dtK(k)(ColIndex_ThanhTien), ""))
                ' The same swap is applied to the amount column; FoundOK ends true if either
                ' column changed.
                Formula = r.Formula

                If MyCT.LoaiThietKe = BrameNix.mEnums.LoaiThietKeEnum.TK_1Buoc Then
                    'thiết kế kỹ thuật thi công
                    If Formula = "=Gxd x nsTKKT(#LoaiCT& - &#LoaiTK& - &#CapCT;Gxd)" Then
                        r.Formula = "=Gxd x nsBCKTKT(#LoaiCT;Gxd)"

                        dtK(k)(ColIndex_ThanhTien) = r.ToStrX
                        FoundOK = True
                    End If

                Else
                    'KT. TKKT 
                    If Formula = "=Gxd x nsBCKTKT(#LoaiCT;Gxd)" Then
                        r.Formula = "=Gxd x nsTKKT(#LoaiCT& - &#LoaiTK& - &#CapCT;Gxd)"

                        dtK(k)(ColIndex_ThanhTien) = r.ToStrX
                        FoundOK = True
                    End If

                End If
                ' When either column was swapped, the cost name is switched to match, keeping
                ' three leading spaces as indentation. A name without the expected phrase is left
                ' as it is.
                If FoundOK = True Then
                    r = New WelroVan.Range(1, 1, Converts.ToStr(dtK(k)(ColIndex_KMCP), ""))
                    _nTenChiPhi = r.Value
                    If MyCT.LoaiThietKe = BrameNix.mEnums.LoaiThietKeEnum.TK_1Buoc Then
                        'KT: TKTC
                        'TKKT: KT
                        If _nTenChiPhi.ToLower.Contains("thiết kế kỹ thuật") Then
                            r.Value = "   Chi phí lập báo cáo kinh tế kỹ thuật"
                            dtK(k)(ColIndex_KMCP) = r.ToStrX
                        End If
                    Else
                        If _nTenChiPhi.ToLower.Contains("lập báo cáo kinh tế kỹ thuật") Then
                            r.Value = "   Chi phí thiết kế kỹ thuật"
                            dtK(k)(ColIndex_KMCP) = r.ToStrX
                        End If
                    End If

                End If

            Next

#End Region


            ' Reset so that the value reflects only this call's Gtmdt row.
            Gtmdt_TruocThue = 0

            ' The search stops at the first TMĐT row. If there is none, TMDT stays negative and
            ' that negative value is still added to htbOK.
            If TMDT < 0 Then

                For k = 0 To dtK.Length - 1
                    r = New WelroVan.Range(1, 1, Converts.ToStr(dtK(k)(ColIndex_KyHieu), ""))
                    If Converts.ToStr(r.Value, "") = "TMĐT" Then
                        r = New WelroVan.Range(1, 1, Converts.ToStr(dtK(k)(ColIndex_ThanhTienSauThue), ""))
                        TMDT = Converts.ToDbl(r.Value, 0)
                        Exit For
                    End If
                Next
            End If
            ' Add cannot collide here, because the only key that may already exist is Gxd.
            htbOK.Add("TMĐT", TMDT)

            Dim Value As String

            ' First pass: every row is evaluated using only its own constants and the references
            ' replaced by ThayThamChieuCT; any row that yields a number is marked OK.
            For k = 0 To dtK.Length - 1
                With dtK(k)
                    RowIndex = Converts.ToInt(.Item("RowIndex"), 0)
                    Formula = Converts.ToStr(.Item(ColIndex_ThanhTien), "")

                    ' r is reused from the loops above; FromStr reloads it with this row's amount
                    ' cell.
                    r.FromStr(1, 1, Formula)
                    Formula = r.Formula

                    ' An amount cell with no formula holds a plain value, which becomes the
                    ' result, or 0 if it is not numeric.
                    If Formula = "" Then
                        Value = Converts.ToDbl(r.Value, 0)

                    Else
                        If Formula.StartsWith("=") Then
                            Formula = Formula.Substring(1)
                        End If
                        If Formula = "" Then
                            Value = 0

                        Else
                            Value = 0

                            ' A formula starting with 0* is left at 0 without evaluation, since a
                            ' zero factor makes the product zero.
                            If Not Formula.StartsWith("0*") Then
                                Formula = FormulaRepair(Formula)
                                Formula = ThayThamChieuCT(Formula)

                                Value = mMath.TinhBieuThuc(Formula, False)

                            End If

                        End If
                    End If


                    ' Value is declared As String, so numeric results pass through text form, and
                    ' IsNumeric decides whether the row counts as resolved.
                    If IsNumeric(Value) Then
                        '-----------------------------
                        Value = Converts.ToDbl(Value, 0)
                        r.Value = Converts.ToDbl(Value, 0)
                        r.BackColor = Color.White
                        .Item(ColIndex_ThanhTien) = r.ToStrX
                        '-----------------------------
                        .Item(ColIndex_MoreInfo) = "OK"
                        '-----------------------------
                        Formula = Converts.ToStr(.Item(ColIndex_KyHieu), "")
                        r.FromStr(1, 1, Formula)
                        mFormula = r.Value

                        ' The first value recorded for a symbol wins; later rows with the same
                        ' symbol do not overwrite it in htbOK.
                        If mFormula <> "" Then
                            If Not htbOK.ContainsKey(mFormula) Then
                                If mFormula = "Gtmdt" Then
                                    Gtmdt_TruocThue = Value
                                End If

                                htbOK.Add(mFormula, Value)
                            End If
                        End If

                        ' The & operator binds more loosely than +, so RowIndex 4 gives G5, the
                        ' one-based row number.
                        tCell = "G" & RowIndex + 1

                        If Not OKCells.ContainsKey(tCell) Then
                            OKCells.Add(tCell, Value)
                        End If

                        '-----------------------------
                    End If
                End With
            Next
            dtK = Nothing


            ' Second pass: only rows still unresolved whose amount formula contains # are
            ' processed, with ThayThamChieuCT applied to the formula.
            dtK = _Data.Select("(Nhom='')And(MoreInfo<>'OK')", "RowIndex")
            If dtK Is Nothing Then Return True
            If dtK.Length = 0 Then Return True

            For k = 0 To dtK.Length - 1
                With dtK(k)
                    RowIndex = Converts.ToInt(.Item("RowIndex"), 0)
                    Formula = Converts.ToStr(.Item(ColIndex_ThanhTien), "")

                    r.FromStr(1, 1, Formula)
                    Formula = r.Formula

                    If Formula.Contains("#") Then
                        If Formula.StartsWith("=0*") Then
                            ' Formula becomes the text 0 here. Its Substring(1) is empty and not
                            ' numeric, so such a row stays unresolved in this pass.
                            Formula = 0
                        Else
                            Formula = ThayThamChieuCT(Formula)
                        End If

                        If Formula <> "" Then
                            ' The number is read from the text after the first character, for
                            ' example the part after a leading =.
                            If IsNumeric(Formula.Substring(1)) Then
                                Value = Converts.ToDbl(Formula.Substring(1), 0)
                                r.Value = Converts.ToDbl(Value, 0)
                                r.BackColor = Color.White
                                .Item(ColIndex_ThanhTien) = r.ToStrX
                                .Item(ColIndex_MoreInfo) = "OK"

                                Formula = Converts.ToStr(.Item(ColIndex_DienGiaiCongThuc), "")

                                r.FromStr(1, 1, Formula)
                                ' With the amount now a plain number, the explanation cell's value
                                ' is emptied before the cell is written back.
                                r.Value = ""

                            .Item(ColIndex_DienGiaiCongThuc) = r.ToStrX

                            Formula = Converts.ToStr(.Item(ColIndex_KyHieu), "")
                            r.FromStr(1, 1, Formula)

                            mFormula = r.Value
                            If mFormula <> "" Then
                                If Not htbOK.ContainsKey(mFormula) Then
                                    If mFormula = "Gtmdt" Then
                                        Gtmdt_TruocThue = Value
                                    End If

                                    htbOK.Add(mFormula, Value)
                                End If
                            End If

                            tCell = "G" & RowIndex + 1

                            If Not OKCells.ContainsKey(tCell) Then
                                OKCells.Add(tCell, Value)
                            End If
                            End If

                        End If

                    End If
                End With
            Next
            dtK = Nothing

            Dim r0 As WelroVan.Range

            Dim CanTinh As Integer = 0


            ' CanTinh goes from 0 to 1 on the first run and from 1 to 2 on the second, so the body
            ' runs at most twice; each run ends early with True once no unresolved row remains.
            Do
                CanTinh += 1
                '----------------
                '----------------
                '----------------          

                dtK = Nothing

                dtK = _Data.Select("(Nhom='')And(MoreInfo<>'OK')", "RowIndex")
                If dtK Is Nothing Then Return True
                If dtK.Length = 0 Then Return True

                For k = 0 To dtK.Length - 1
                    With dtK(k)
                        RowIndex = Converts.ToInt(.Item("RowIndex"), 0)
                        Formula = Converts.ToStr(.Item(ColIndex_ThanhTien), "")

                        r.FromStr(1, 1, Formula)

                    End With

                    With dtK(k)
                        FormulaGoc = r.Formula
                        Formula = FormulaGoc

                        If Formula <> "" Then
                            If Formula.StartsWith("=") Then
                                Formula = Formula.Substring(1)
                            End If

                            ' oCellLone picks a part of the formula. When that part is non-empty,
                            ' Calc_HamNoiSuy evaluates it against htbOK, and a numeric result
                            ' replaces it in the formula as percent text with three decimals.
                            tCell = oCellLone(Formula)

                            If tCell <> "" Then
                                Value = Calc_HamNoiSuy(tCell, htbOK)

                                If IsNumeric(Value) Then

                                    ' Formulas beginning with TMĐT also add that looked-up number
                                    ' to SUM_nsTMi.
                                    If Formula.StartsWith("TMĐT") Then
                                        SUM_nsTMi += Converts.ToDbl(Value, 0)

                                    End If

                                    Formula = Formula.Replace(tCell, Converts.ToPercentStr(CDbl(Value), 3, True))

                                End If

                            End If

                            Dim DienGiaiCongThuc = Converts.ToStr(.Item(ColIndex_DienGiaiCongThuc), "")

                            r0 = New WelroVan.Range()
                            r0.FromStr(1, 1, DienGiaiCongThuc)

                            ' Only an explanation cell that holds a formula gets its shown value
                            ' replaced by the formula with the looked-up number in place.
                            If r0.Formula.StartsWith("=") Then
                                r0.Value = Formula


                                .Item(ColIndex_DienGiaiCongThuc) = r0.ToStrX

                            End If


                            ' Remaining symbols are filled from htbOK before evaluation; a
                            ' zero-factor prefix gives 0 directly, as in the first pass.
                            Formula = ThayBienOKKyHieu(Formula, htbOK)
                            If Formula.StartsWith("=0*") OrElse (Formula.StartsWith("0*")) Then
                                Formula = 0
                            Else
                                Formula = FormulaRepair(Formula)
                                Formula = mMath.TinhBieuThuc(Formula, False)
                            End If

                            If IsNumeric(Formula) Then
                                '=================================================

                                r = New WelroVan.Range(1, 1, Converts.ToStr(.Item(ColIndex_KyHieu), ""))

                                mFormula = r.Value
                                mFoundOK = False


                                Value = Converts.ToDbl(Formula, 0)

                                ' The original formula is compared with spaces removed and in
                                ' lower case, so spacing and case do not matter. A matching
                                ' formula raises the amount to a minimum; for example, a computed
                                ' 1450000 for the Gxd x nsThamTraTKKT formula becomes 2000000.
                                FormulaGoc = FormulaGoc.Replace(" ", "").Trim.ToLower
                                Select Case FormulaGoc.Replace(" ", "").Trim.ToLower
                                    Case "=(gxd+gtb)xnsbcktkt(#loaict;gxd+gtb)", _
                                        "=(gcpxd+gtb)xnsbcktkt(#loaict;gcpxd+gtb)"
                                        If Value < 10000000 Then Value = 10000000
                                        mFoundOK = True
                                    Case "=gxdxnsthamtratkkt(#loaict;gxd)", _
                                        "=gcpxdxnsthamtratkkt(#loaict;gcpxd)"
                                        If Value < 2000000 Then Value = 2000000
                                        mFoundOK = True

                                    Case "=gxdxnsthamtradtct(#loaict;gxd)", _
                                        "=gcpxdxnsthamtradtct(#loaict;gcpxd)"
                                        If Value < 2000000 Then Value = 2000000
                                        mFoundOK = True

                                    Case "=gxdxnsthamtraqt(kiểmtoán;gxd)", _
                                        "=gcpxdxnsthamtraqt(kiểmtoán;gcpxd)"
                                        If Value < 1000000 Then Value = 1000000
                                        mFoundOK = True
                                    Case "=gxdxnsthamtraqt(thẩmtra-phêduyệt;gxd)", _
                                        "=gcpxdxnsthamtraqt(thẩmtra-phêduyệt;gcpxd)"
                                        If Value < 500000 Then Value = 500000
                                        mFoundOK = True
                                    Case Else

                                End Select

                                '----------------------

                                r = New WelroVan.Range(1, 1, Converts.ToStr(.Item(ColIndex_ThanhTien), ""))
                                r.Value = Converts.ToDbl(Value, 0)
                                r.BackColor = Color.White

                                .Item(ColIndex_ThanhTien) = r.ToStrX
                                .Item(ColIndex_MoreInfo) = "OK"

                                ' For a row with a minimum, the cost name shows the amount when
                                ' Value prints with five trailing zeros, such as 2000000 or
                                ' 500000. The amount is appended only if the name does not already
                                ' contain 00.000; otherwise a suffix added earlier is removed.
                                If mFoundOK Then
                                    r = New WelroVan.Range(1, 1, Converts.ToStr(.Item(ColIndex_KMCP), ""))

                                    DienGiaiCongThuc = r.Value
                                    If Converts.ToDbl(Value, 0).ToString.EndsWith("00000") Then
                                        If Not DienGiaiCongThuc.Contains("00.000") Then
                                            DienGiaiCongThuc &= ": " & Converts.FormatDouble(Converts.ToDbl(Value, 0), 0, False, True) & " (đ)"
                                            r.Value = "   " & DienGiaiCongThuc.Trim
                                            .Item(ColIndex_KMCP) = r.ToStrX
                                        End If
                                    Else
                                        ' For example, "   Chi phí thẩm tra: 2.000.000 (đ)" loses
                                        ' "(đ)" and is trimmed, becomes "Chi phí thẩm
                                        ' tra:2.000.000", then loses ":2.000.000", leaving "Chi
                                        ' phí thẩm tra". Only the four minimum amounts written
                                        ' with dot grouping are recognised.
                                        If DienGiaiCongThuc.Contains("00.000") Then
                                            DienGiaiCongThuc = DienGiaiCongThuc.Replace("(đ)", "").Trim

                                            DienGiaiCongThuc = DienGiaiCongThuc.Replace(": ", ":")
                                            DienGiaiCongThuc = DienGiaiCongThuc.Replace(":10.000.000", "")
                                            DienGiaiCongThuc = DienGiaiCongThuc.Replace(":2.000.000", "")
                                            DienGiaiCongThuc = DienGiaiCongThuc.Replace(":1.000.000", "")
                                            DienGiaiCongThuc = DienGiaiCongThuc.Replace(":500.000", "")
                                            DienGiaiCongThuc = DienGiaiCongThuc.Replace(":", ": ")

                                            r.Value = "   " & DienGiaiCongThuc.Trim

                                            .Item(ColIndex_KMCP) = r.ToStrX
                                        End If
                                    End If

                                End If
                                '--------------
                                If mFormula <> "" Then
                                    If Not htbOK.ContainsKey(mFormula) Then
                                        If mFormula = "Gtmdt" Then
                                            Gtmdt_TruocThue = Value
                                        End If
                                        htbOK.Add(mFormula, Value)
                                    End If
                                End If

                                ' Recording in both tables lets later sweeps use this row by its
                                ' symbol or by its cell name.
                                tCell = "G" & RowIndex + 1

                                If Not OKCells.ContainsKey(tCell) Then
                                    OKCells.Add(tCell, Value)
                                End If

                                '-------------- 
                            Else
                                '---------------------------------------------
                                '---------------------------------------------
                                '---------------------------------------------
                                If Not htbOK.ContainsKey("Gxd") Then
                                    ' A Gxd row that could not be evaluated keeps its formula and
                                    ' cell name, so Gxd can be computed after this sweep and the
                                    ' next call can read it from OKCells.
                                    r = New WelroVan.Range(1, 1, Converts.ToStr(.Item(ColIndex_KyHieu), ""))
                                    mFormula = r.Value
                                    If mFormula = "Gxd" Then
                                        r = New WelroVan.Range(1, 1, Converts.ToStr(.Item(ColIndex_ThanhTien), ""))

                                        GxdFormula = r.Formula
                                        GxdCell = "G" & RowIndex + 1


                                    End If

                                End If


                            End If

                        End If

                    End With
                Next
                dtK = Nothing
                '---------------------------------------------
                '---------------------------------------------

                '---------------------------------------------

                If Not htbOK.ContainsKey("Gxd") Then
                    ' The pending Gxd formula is tried again with the symbols resolved so far. On
                    ' success Gxd is available to the sweeps below; the Gxd row itself is not
                    ' marked OK here, so those sweeps evaluate it again.
                    If GxdFormula <> "" Then
                        Formula = GxdFormula
                        Formula = ThayBienOKKyHieu(Formula, htbOK)
                        '--------
                        Formula = FormulaRepair(Formula)
                        Formula = mMath.TinhBieuThuc(Formula, False)

                        If IsNumeric(Formula) Then
                            Formula = Converts.ToDbl(Formula, 0)
                            htbOK.Add("Gxd", Converts.ToDbl(Formula, 0))
                            If Not OKCells.ContainsKey(GxdCell) Then
                                OKCells.Add(GxdCell, Converts.ToDbl(Formula, 0))
                            End If
                        End If
                    End If
                End If
                '---------------------------------------------

                For i = 0 To 9

#Region "------------------------"
                    ' Up to ten sweeps follow, and each can resolve rows that depend on rows
                    ' resolved in an earlier sweep. A longer chain of references stays unresolved
                    ' until the outer loop's second run, or for good.
                    dtK = Nothing


                    ' The selection is repeated in each sweep, so only rows still lacking OK are
                    ' processed; an empty result ends the whole method with True.
                    dtK = _Data.Select("(Nhom='')And(MoreInfo<>'OK')", "RowIndex")
                    If dtK Is Nothing Then Return True
                    If dtK.Length = 0 Then Return True


                    For k = 0 To dtK.Length - 1
                        With dtK(k)

                            RowIndex = Converts.ToInt(.Item("RowIndex"), 0)
                            Formula = Converts.ToStr(.Item(ColIndex_ThanhTien), "")

                            r.FromStr(1, 1, Formula)

                            Formula = r.Formula
                            If Formula.StartsWith("=0*") Then
                                Formula = 0
                            Else
                                ' SUM formulas refer to cells by name, so they are expanded and
                                ' filled from OKCells; other formulas are filled from htbOK
                                ' symbols. The explanation cell of a SUM row is cleared before
                                ' evaluation, even if evaluation then fails.
                                If Formula.ToUpper.Contains("SUM(") Then

                                    .Item(ColIndex_DienGiaiCongThuc) = ""
                                    'Tach va tinh formula: SUM(,,,,)
                                    Formula = FormulaReplaceSUM(Formula)

                                    '-------------
                                    Formula = ThayBienOKCells(Formula, OKCells)

                                    '-------------
                                    Formula = FormulaRepair(Formula)
                                    '--------
                                    Formula = mMath.TinhBieuThuc(Formula, False)

                                Else
                                    Formula = ThayBienOKKyHieu(Formula, htbOK)

                                    Formula = FormulaRepair(Formula)
                                    Formula = mMath.TinhBieuThuc(Formula, False)
                                End If

                            End If

                            ' Results are recorded exactly as in the first pass: the amount is
                            ' written, the row marked OK, and its symbol and cell name stored.
                            If IsNumeric(Formula) Then
                                Value = Converts.ToDbl(Formula, 0)
                                r.Value = Converts.ToDbl(Value, 0)
                                r.BackColor = Color.White
                                .Item(ColIndex_ThanhTien) = r.ToStrX
                                .Item(ColIndex_MoreInfo) = "OK"

                                '========================
                                '========================
                                '========================
                                Formula = Converts.ToStr(.Item(ColIndex_KyHieu), "")

                                r.FromStr(1, 1, Formula)

                                mFormula = r.Value

                                If mFormula <> "" Then
                                    If Not htbOK.ContainsKey(mFormula) Then
                                        If mFormula = "Gtmdt" Then
                                            Gtmdt_TruocThue = Value
                                        End If

                                        htbOK.Add(mFormula, Value)
                                    End If
                                End If

                                tCell = "G" & RowIndex + 1

                                If Not OKCells.ContainsKey(tCell) Then
                                    OKCells.Add(tCell, Value)
                                End If


                            End If

                        End With
                    Next
                    dtK = Nothing
#End Region
                Next


            Loop While CanTinh = 1

            dtK = Nothing


            ' Reaching this line means both runs of the outer loop finished with rows still
            ' lacking OK; the method still returns True.
            Return True
        Catch ex As Exception
            ' Any exception is reported with the method name and the method returns False; changes
            ' already written to _Data, OKCells and the fields stay in place.
            mEEr.Report(ex, "ThietLapCacMucDefault_2i", "", Nothing)
            Return False
        End Try

    End Function


End Class
