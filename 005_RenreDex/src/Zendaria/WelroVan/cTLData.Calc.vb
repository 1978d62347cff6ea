Imports BrameNix
Imports BrameNix.mEnums
Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.EtaData

Namespace Zendaria.WelroVan
''' <summary>
''' The sums of a quantities row, as the sheet shows them (columns counted from 0 = sheet column A):
''' KL (12, M) is the work's quantity; the unit prices DGVL, DGVLp, DGNC, DGM (13-16, N-Q) are the base price times
''' the work's coefficient HSVL (21, V; for DGVL and DGVLp), HSNC (22, W) or HSM (23, X), kept as
''' "value" &amp; sp_iCell &amp; "=base*V&lt;row&gt;"; the amounts GTVL, GTVLp, GTNC, GTM (17-20, R-U) are KL times the unit
''' price, kept as plain numbers (DatLaiCongThucTongNhom adds them up per group). Rounded to MyCT's Round_DonGia / Round_ThanhTien
''' when MyCT.IsRound. Work rows are the rows with a code (MSCV), except group rows "Ñ", "#..." rows and "@".
''' </summary>
Partial Public Class cTLData

    Private Const WorkFilter As String = "(MSCV<>'')AND(MSCV<>'Ñ')AND(MSCV NOT LIKE '#*')AND(MSCV<>'@')"

    ''' <summary>Price column (13-16) -> coefficient column (21-23).</summary>
    Private Shared Function HeSoColumn(ByVal PriceColumn As Integer) As Integer
        Select Case PriceColumn
            Case 13, 14 : Return 21
            Case 15 : Return 22
            Case Else : Return 23
        End Select
    End Function

    Private Shared Function RoundTo(ByVal v As Double, ByVal ThanhTien As Boolean) As Double
        Dim ct As cCongTrinh = AppMain.MyCT
        If ct Is Nothing OrElse Not ct.IsRound Then Return v
        Return Math.Round(v, If(ThanhTien, ct.Round_ThanhTien, ct.Round_DonGia), MidpointRounding.AwayFromZero)
    End Function

    Private Shared Function CellValue(ByVal o As Object) As Double
        Return MiraLio.GetCellDouble(Converts.ToStr(o, ""), 0)
    End Function

    Private Function WorkRows(ByVal RowIndex As Integer) As DataRow()
        If _Data Is Nothing Then Return New DataRow() {}
        If RowIndex < 0 Then Return _Data.Select(WorkFilter, "RowIndex")
        Return _Data.Select("(RowIndex=" & RowIndex & ")AND" & WorkFilter)
    End Function

    ''' <summary>
    ''' Works out the amounts (GT = KL x unit price) of the work row RowIndex (-1: every work row): the one of LoaiDG
    ''' (DGVL -> GTVL, DGVLp -> GTVLp, DGNC -> GTNC, DGM -> GTM) or, for All and any other kind, all four.
    ''' </summary>
    Friend Sub TinhLaiGT(ByVal LoaiDG As LoaiDGEnum, ByVal RowIndex As Integer)
        Dim cols() As Integer
        Select Case LoaiDG
            Case LoaiDGEnum.DGVL : cols = {13}
            Case LoaiDGEnum.DGVLp : cols = {14}
            Case LoaiDGEnum.DGNC : cols = {15}
            Case LoaiDGEnum.DGM : cols = {16}
            Case Else : cols = {13, 14, 15, 16}
        End Select
        For Each r As DataRow In WorkRows(RowIndex)
            Dim kl As Double = CellValue(r(12))
            For Each c As Integer In cols
                r(c + 4) = RoundTo(kl * CellValue(r(c)), True)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Works the unit price in column Col (13-16) of row RowIndex out again from its base price and the row's
    ''' coefficient (after the coefficient changed). The base price is the number of the cell's formula
    ''' "=base*V&lt;row&gt;", else the row's catalogue price (DG_Goc, "DGVL;DGVLp;DGNC;DGM"), else the value shown.
    ''' </summary>
    Friend Sub DatLaiCongThucDonGiaNhanHeSo(ByVal RowIndex As Integer, ByVal Col As Integer)
        If Col < 13 OrElse Col > 16 Then Exit Sub
        Dim r As DataRow = Me(RowIndex)
        If r Is Nothing Then Exit Sub
        Dim hsCol As Integer = HeSoColumn(Col)
        Dim hsLetter As String = mMath.ABCHex(hsCol)
        Dim cell As New MiraLio.WelroVan.Range(RowIndex, Col, Converts.ToStr(r(Col), ""))
        Dim f As String = Converts.ToStr(cell.Formula, "").Replace(" ", "")
        Dim base As Double
        Dim tail As String = "*" & hsLetter & (RowIndex + 1)
        If f.StartsWith("=") AndAlso f.EndsWith(tail) AndAlso MiraLio.IsNumber(f.Substring(1, f.Length - 1 - tail.Length)) Then
            base = Converts.ToDbl(f.Substring(1, f.Length - 1 - tail.Length), 0)
        Else
            Dim goc() As String = Split(Converts.ToStr(r(28), ""), ";")
            If goc.Length = 4 AndAlso goc(Col - 13) <> "" Then
                base = Converts.ToDbl(goc(Col - 13), 0)
            Else
                base = Converts.ToDbl(cell.Value, 0)
            End If
        End If
        Dim hs As Double = 1
        If Converts.ToStr(r(hsCol), "").Trim <> "" Then hs = CellValue(r(hsCol))
        r(Col) = RoundTo(base * hs, False) & sp_iCell & "=" & base & tail
    End Sub

    ''' <summary>Sets the unit-price formulas (base x coefficient) of every work row again, e.g. after the rounding settings changed.</summary>
    Friend Sub DatLaiCongThucDonGiaNhanHeSo_All()
        ResetCongThucDonGiaNhanHeSo()
    End Sub

    ''' <summary>Sets the unit-price formulas (base x coefficient) of every work row again (DatLaiCongThucDonGiaNhanHeSo on DGVL..DGM).</summary>
    Friend Sub ResetCongThucDonGiaNhanHeSo()
        For Each r As DataRow In WorkRows(-1)
            For c As Integer = 13 To 16
                If Converts.ToStr(r(c), "") <> "" Then DatLaiCongThucDonGiaNhanHeSo(CInt(r("RowIndex")), c)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The sheet's cells (Cells) of every row and the cells whose formula is not worked out yet (NotOKCells, by
    ''' address), before a calculation.
    ''' </summary>
    Friend Sub PrepareCalcSheet()
        Dim last As Integer = LastRowIndex
        If last < 0 Then
            Cells = Nothing
            NotOKCells = New Hashtable
            Exit Sub
        End If
        ReDim Cells(last, _Data.Columns.Count - 1)
        NotOKCells = New Hashtable
        For Each r As DataRow In _Data.Rows
            Dim i As Integer = CInt(r("RowIndex"))
            For c As Integer = 0 To _Data.Columns.Count - 1
                Dim rg As New MiraLio.WelroVan.Range(i, c, Converts.ToStr(r(c), ""))
                If rg.Formula = "" AndAlso Converts.ToStr(rg.Value, "").StartsWith("=") Then
                    rg.Formula = CStr(rg.Value)
                    rg.Value = ""
                End If
                Cells(i, c) = rg
                If rg.Formula.StartsWith("=") AndAlso Not NotOKCells.ContainsKey(rg.Address(False)) Then NotOKCells.Add(rg.Address(False), rg)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Replaces item OldMSVT by the catalogue's NewMSVT (its name, unit and, unless KeepGiaGoc, its base price; the
    ''' name NewTenVT when given) in the norms of the work row RowIndex (-1: every work). LoaiHP VL/VLp: materials
    ''' only, NC: labour only, M: machines only, any other kind: every list. True when some norm changed.
    ''' </summary>
    Friend Function ThayVatTu(ByVal OldMSVT As String, ByVal NewMSVT As String, ByVal LoaiHP As LoaiHPEnum,
                              Optional ByVal NewTenVT As String = "", Optional ByVal RowIndex As Integer = -1,
                              Optional ByVal KeepGiaGoc As Boolean = False) As Boolean
        If OldMSVT = "" OrElse NewMSVT = "" Then Return False
        Dim moi As ElriNia.cHP = Nothing
        Try
            moi = DGCollection.DGCollect.GetHP(NewMSVT)
        Catch ex As Exception
            moi = Nothing
        End Try
        Dim doneAny As Boolean = False
        For Each r As DataRow In WorkRows(RowIndex)
            Dim vts As String = Converts.ToStr(r("VTs"), "")
            If vts = "" Then Continue For
            Dim hpcv As New cHPCV(vts)
            Dim lists As New List(Of ElriNia.cHP())
            Select Case LoaiHP
                Case LoaiHPEnum.VL, LoaiHPEnum.VLp : lists.Add(hpcv.VatLieuCs) : lists.Add(hpcv.VatLieuPs)
                Case LoaiHPEnum.NC : lists.Add(hpcv.NhanCongs)
                Case LoaiHPEnum.M : lists.Add(hpcv.Mays)
                Case Else : lists.Add(hpcv.VatLieuCs) : lists.Add(hpcv.VatLieuPs) : lists.Add(hpcv.NhanCongs) : lists.Add(hpcv.Mays)
            End Select
            Dim done As Boolean = False
            For Each hps As ElriNia.cHP() In lists
                If hps Is Nothing Then Continue For
                For Each hp As ElriNia.cHP In hps
                    If hp Is Nothing OrElse hp.MSVT.Trim.ToUpper <> OldMSVT.Trim.ToUpper Then Continue For
                    hp.MSVT = NewMSVT
                    If moi IsNot Nothing Then
                        hp.TenVT = moi.TenVT
                        hp.DVTinh = moi.DVTinh
                        If Not KeepGiaGoc Then hp.GiaGoc = moi.GiaGoc
                    End If
                    If NewTenVT <> "" Then hp.TenVT = NewTenVT
                    done = True
                Next
            Next
            If done Then
                r("VTs") = hpcv.ToStrX
                doneAny = True
            End If
        Next
        Return doneAny
    End Function

    ''' <summary>Removes the norm items of every work: its materials (CoVL), extra materials (CoVLp), labour (CoNC), machines (CoM).</summary>
    Friend Sub XoaToanBoDMCongTac(ByVal CoVL As Boolean, ByVal CoVLp As Boolean, ByVal CoNC As Boolean, ByVal CoM As Boolean)
        For Each r As DataRow In WorkRows(-1)
            Dim vts As String = Converts.ToStr(r("VTs"), "")
            If vts = "" Then Continue For
            Dim hpcv As New cHPCV(vts)
            If CoVL Then hpcv.VatLieuCs = Nothing
            If CoVLp Then hpcv.VatLieuPs = Nothing
            If CoNC Then hpcv.NhanCongs = Nothing
            If CoM Then hpcv.Mays = Nothing
            r("VTs") = hpcv.ToStrX
        Next
    End Sub

    ''' <summary>
    ''' Groups the works by the first SoKyTuNhom characters of their code: a group row ("Ñ", level 0, named by that
    ''' heading) goes before each run of works (with their detail rows) that share it, then the groups' last rows
    ''' and the numbering of hm are set again.
    ''' </summary>
    Friend Sub TaoNhomTheoDauMucCV(ByVal hm As cBasicHMuc, ByVal SoKyTuNhom As Integer)
        If _Data Is Nothing Then Exit Sub
        If SoKyTuNhom < 1 Then SoKyTuNhom = 1
        Dim heads As New List(Of KeyValuePair(Of Integer, String))
        Dim cur As String = Nothing
        For Each r As DataRow In _Data.Select("", "RowIndex")
            Dim mscv As String = Converts.ToStr(r("MSCV"), "").Trim
            If mscv = "" OrElse mscv = "Ñ" OrElse mscv.StartsWith("#") OrElse mscv = "@" Then Continue For
            Dim dau As String = Left(mscv.ToUpper, SoKyTuNhom)
            If dau <> cur Then
                heads.Add(New KeyValuePair(Of Integer, String)(CInt(r("RowIndex")), dau))
                cur = dau
            End If
        Next
        ' From the bottom up, so the RowIndex of the rows still to be handled doesn't move.
        For i As Integer = heads.Count - 1 To 0 Step -1
            Dim h As DataRow = RowAdd(heads(i).Key, 1)(0)
            h("MSCV") = "Ñ"
            h("STT") = "0"
            h("TenCV") = heads(i).Value
        Next
        ResetGroupsLastRow()
        If hm IsNot Nothing Then AutoSTT(hm)
    End Sub

    ''' <summary>
    ''' The value of a formula typed into the sheet ("=3*2,5+M7"): numbers with either decimal mark, cell addresses
    ''' of this table (A = column 0, row = RowIndex + 1); 0 when it can't be worked out. CalcSheet works it out
    ''' again with the other cells' formulas.
    ''' </summary>
    Friend Function TinhGiaTriCongThuc(ByVal Formula As String) As Double
        Try
            If Formula Is Nothing OrElse Formula.Trim = "" Then Return 0
            PrepareCalcSheet()
            Dim f As String = Converts.ToStr(FixFormula(Formula), "")
            If f = "" Then Return 0
            Dim o As Object = mMath.EvaluateExpression(f, Cells)
            Dim s As String = Converts.ToStr(o, "").Replace(",", ".")
            If Not MiraLio.IsNumber(s) Then Return 0
            Return Converts.ToDbl(s, 0)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Follows the sheet's dimension columns (TenCK, SoCK, Dai, Rong, Cao: 5-10) being shown (Hien) or hidden. Hidden:
    ''' each detail row (no MSCV) whose quantity comes from its dimensions shows them in its name instead,
    ''' "name: expression = value" (the name from TenCK), and TenCK keeps name &amp; sp_iCell &amp; "expression = value",
    ''' the mark by which the sheet tells such a text from a typed one (a name column typed by hand is left). Shown:
    ''' those rows get their name back in TenCK and an empty name column (their dimensions are on view again).
    ''' </summary>
    Friend Sub InitDaiRongCao(ByVal Hien As Boolean)
        If _Data Is Nothing Then Exit Sub
        For Each r As DataRow In _Data.Select("MSCV=''", "RowIndex")
            Dim ck() As String = Split(Converts.ToStr(r("TenCK"), ""), sp_iCell)
            Dim cv As String = Converts.ToStr(r("TenCV"), "")
            Dim DaDanhDau As Boolean = ck.Length = 2 AndAlso ck(1) <> "" AndAlso cv.EndsWith(ck(1))
            If Hien Then
                If DaDanhDau Then
                    r("TenCK") = ck(0)
                    r("TenCV") = ""
                End If
            Else
                ' A name column typed by hand stays as it is.
                If cv <> "" AndAlso Not DaDanhDau Then Continue For
                Dim bt As String = ""
                Dim v As Double = ProductDaiRongCao(r, bt)
                If v = 0 OrElse bt = "" Then Continue For
                Dim duoi As String = bt & " = " & Converts.FormatDouble(v, 4, True, False)
                r("TenCK") = ck(0) & sp_iCell & duoi
                r("TenCV") = If(ck(0).Trim = "", duoi, ck(0).Trim & ": " & duoi)
            End If
        Next
    End Sub

End Class
End Namespace
