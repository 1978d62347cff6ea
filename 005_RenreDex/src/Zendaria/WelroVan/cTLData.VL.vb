' Recomputes unit prices for the job rows held in _Data and, separately, sets the
' HienThiChiTietThanhPhan flag on entries in each row's cHPCV data. Rows are picked with
' DataTable.Select on MSCV and RowIndex and sorted by RowIndex. Each row's serialized cHPCV string
' (column 31 or "VTs") is parsed, changed, and written back with ToStrX. Prices go into column 28,
' 29 or 30 by GiaEnum as "a;b;c;d", and into columns 13 to 16 as a value plus a formula. Errors
' are sent to mEEr.Report and returned as False, except in updateOdlFile and getVTArr, which have
' no handler.
Imports RenreDex.Zendaria.WelroVan
Imports RenreDex.Zendaria.ZendariaData
Imports RenreDex.mHaoPhiFunctions
Imports MiraLio.WelroVan
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports BrameNix.mEnums
Imports ElriNia

Namespace Zendaria.WelroVan
    Partial Public Class cTLData

        ''' <summary>
        ''' Reprices job rows from Range.RowIndex to Range.BottomRowIndex, both ends included.
        ''' CVRowIndexs is an output: it is replaced by a new list on entry, so any list the caller
        ''' passes in is dropped. Afterwards it holds the distinct RowIndex values handed on for
        ''' repricing, and it keeps them even when the repricing returns False.
        ''' </summary>
        Public Function TinhLaiDG_Range(ByVal ctrinh As cBasicCTrinh, ByVal Range As Range, ByVal GE As GiaEnum, Optional ByVal TinhLaiDGVL As Boolean = True, Optional ByVal TinhLaiDGVLP As Boolean = True, Optional ByVal TinhLaiDGNC As Boolean = True, Optional ByVal TinhLaiDGM As Boolean = True, Optional ByRef CVRowIndexs As List(Of Integer) = Nothing) As Boolean
            Try
                CVRowIndexs = New List(Of Integer)
                ' The filter only drops empty MSCV. Marker rows are removed below after trimming,
                ' so a marker with spaces around it is skipped too. Sorting by RowIndex keeps the
                ' list in row order.
                Dim CVRows As DataRow() = Me._Data.Select("(MSCV<>'') AND (RowIndex>=" & Range.RowIndex & ") AND (RowIndex<=" & Range.BottomRowIndex & ")", "RowIndex")

                If CVRows Is Nothing Then Return False
                If CVRows.Length = 0 Then Return False

                Dim rowIdx As Integer
                Dim MSCV As String
                For i As Integer = 0 To CVRows.Length - 1
                    MSCV = Converts.ToStr(CVRows(i).Item("MSCV"), "").Trim
                    ' Rows marked "Ñ", "*", "#" or "@" are never repriced by this path.
                    If MSCV = "Ñ" Then Continue For
                    If MSCV = "*" Then Continue For
                    If MSCV = "#" Then Continue For
                    If MSCV = "@" Then Continue For
                    rowIdx = CVRows(i).Item("RowIndex")
                    ' The Contains check keeps each index once, even if Select returned duplicate
                    ' RowIndex values.
                    If Not CVRowIndexs.Contains(rowIdx) Then CVRowIndexs.Add(rowIdx)
                Next
                ' Every selected row was a marker row, so there is nothing to reprice.
                If CVRowIndexs.Count = 0 Then Return False

                Return _TinhLaiDG_CongTacs(ctrinh, CVRowIndexs.ToArray, GE, TinhLaiDGVL, TinhLaiDGVLP, TinhLaiDGNC, TinhLaiDGM)
            Catch ex As Exception
                Call BrameNix.mEEr.Report(ex, "cTLData.TinhLaiDG_Range", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reprices the given rows one by one. A row does not count if the indexer returns Nothing,
        ''' if its MSCV is empty, or if its cHPCV reports KhongCoVT. The flags decide which of
        ''' columns 13 to 16 are rewritten. The price column for GE is always written for each
        ''' counted row.
        ''' </summary>
        Private Function _TinhLaiDG_CongTacs(ByVal ctrinh As cBasicCTrinh, ByVal CVRowIndexs As Integer(), ByVal GE As GiaEnum, Optional ByVal TinhLaiDGVL As Boolean = True, Optional ByVal TinhLaiDGVLP As Boolean = True, Optional ByVal TinhLaiDGNC As Boolean = True, Optional ByVal TinhLaiDGM As Boolean = True) As Boolean
            Try
                Dim cv As DataRow
                Dim hpCV As cHPCV

                Dim dem As Integer = 0

                Dim DGVL As Double
                Dim DGVLc As Double
                Dim DGNC As Double
                Dim DGM As Double
                Dim gia As String = ""

                Dim HSVL As Double
                Dim HSNC As Double
                Dim HSM As Double

                For Each rowIdx As Integer In CVRowIndexs
                    ' The class's default indexer maps a RowIndex to its DataRow.
                    cv = Me(rowIdx)

                    If cv Is Nothing Then Continue For
                    If Converts.ToStr(cv.Item("MSCV"), "") = "" Then Continue For

                    With cv
                        DGVL = 0 : DGVLc = 0 : DGNC = 0 : DGM = 0 : gia = ""
                        ' Column 31 holds the row's serialized cHPCV data.
                        hpCV = New cHPCV(.Item(31))

                        ' Rows flagged KhongCoVT keep all their price cells unchanged.
                        If hpCV.KhongCoVT = True Then Continue For
                        ' These three calls come before the DG reads below, so those reads see
                        ' their effect for the chosen GE. The changed cHPCV is not written back to
                        ' column 31 in this path.
                        hpCV.TinhGiaVLKC(GE)
                        hpCV.TinhGiaVLKP(GE)
                        hpCV.TinhGiaMayKhac(GE)

                        DGVL = hpCV.DGVL(GE)
                        DGVLc = hpCV.DGVLp(GE)
                        DGNC = hpCV.DGNC(GE)
                        DGM = hpCV.DGM(GE)

                        ' The doubles are joined in current-culture text. For example, 1500, 0,
                        ' 320.5 and 75 give "1500;0;320.5;75".
                        gia = DGVL & ";" & DGVLc & ";" & DGNC & ";" & DGM

                        hpCV = Nothing


                        ' GiaGoc goes to column 28, GiaTB to 29 and GiaHT to 30. Any other GE
                        ' stores no price string, but columns 13 to 16 are still rewritten.
                        Select Case GE
                            Case GiaEnum.GiaGoc
                                .Item(28) = gia
                            Case GiaEnum.GiaTB
                                .Item(29) = gia
                            Case GiaEnum.GiaHT
                                .Item(30) = gia
                        End Select

                        ' A missing or non-numeric coefficient becomes 0. The value part of the
                        ' cell is then 0, while the formula still holds the unit price.
                        HSVL = Converts.ToDbl(.Item("HSVL"), 0)
                        HSNC = Converts.ToDbl(.Item("HSNC"), 0)
                        HSM = Converts.ToDbl(.Item("HSM"), 0)

                        ' Each cell is value, then sp_iCell, then a formula. For DGVL=100,
                        ' HSVL=1.2 and rowIdx=9 the result is "120", sp_iCell, "=100*V10". Both
                        ' material columns use HSVL and column V, labour uses W, and the last
                        ' column uses X.
                        If TinhLaiDGVL Then .Item(13) = DGVL * HSVL & ConstDefinition.sp_iCell & "=" & DGVL & "*V" & rowIdx + 1
                        If TinhLaiDGVLP Then .Item(14) = DGVLc * HSVL & ConstDefinition.sp_iCell & "=" & DGVLc & "*V" & rowIdx + 1
                        If TinhLaiDGNC Then .Item(15) = DGNC * HSNC & ConstDefinition.sp_iCell & "=" & DGNC & "*W" & rowIdx + 1
                        If TinhLaiDGM Then .Item(16) = DGM * HSM & ConstDefinition.sp_iCell & "=" & DGM & "*X" & rowIdx + 1

                        dem += 1

                    End With
                Next

                ' True only if at least one row got past every skip check.
                Return (dem > 0)

            Catch ex As Exception
                Call BrameNix.mEEr.Report(ex, "cTLData.TraLaiDG_CongTac", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reprices every job row. Unlike the range path, it first runs UpdateColHaoPhi and saves
        ''' column 31. It makes no TinhGia calls, and for price types other than GiaGoc it adjusts
        ''' the labour price by HSNC. It returns False when all four flags are off.
        ''' </summary>
        Public Function TinhLaiDG_All(ByVal ctrinh As cBasicCTrinh, ByVal GE As GiaEnum, Optional ByVal TinhLaiDGVL As Boolean = True, Optional ByVal TinhLaiDGVLP As Boolean = True, Optional ByVal TinhLaiDGNC As Boolean = True, Optional ByVal TinhLaiDGM As Boolean = True) As Boolean
            Try
                ' With every flag off no cell in columns 13 to 16 would change, so the whole pass,
                ' including the column 31 update, is skipped.
                If (TinhLaiDGVL = False) And (TinhLaiDGVLP = False) And (TinhLaiDGNC = False) And (TinhLaiDGM = False) Then Return False

                ' Only empty and "Ñ" rows are excluded here. Rows marked "*", "#" or "@" are
                ' processed, unlike in TinhLaiDG_Range.
                Dim CVs As DataRow() = Me._Data.Select("(MSCV<>'') AND (MSCV<>'Ñ')", "RowIndex")
                If CVs Is Nothing Then Return False
                If CVs.Length = 0 Then Return False

                Dim rowIdx As Integer
                Dim hpCV As cHPCV

                Dim DGVL As Double = 0
                Dim DGVLc As Double = 0
                Dim DGNC As Double = 0
                Dim DGM As Double = 0
                Dim gia As String = ""

                Dim HSVL As Double
                Dim HSNC As Double
                Dim HSMay As Double
                For i As Integer = 0 To CVs.Length - 1
                    If Converts.ToStr(CVs(i).Item("MSCV"), "") = "" Then Continue For

                    With CVs(i)
                        hpCV = New cHPCV(.Item(31))
                        If hpCV.KhongCoVT = True Then Continue For

                        ' Column 31 is rewritten right after the update, before any prices are
                        ' read. So the stored string changes for every processed row, whatever the
                        ' flags are.
                        hpCV.UpdateColHaoPhi()
                        .Item(31) = hpCV.ToStrX

                        If Converts.ToStr(.Item("STT"), "") = "-7" Then
                            Dim Do_tin_cay As Integer = CType(Math.Round(Converts.ToDbl(AppMain.Settings_ini("CongTacCon_RoundDG"), 3)), Byte)
                        End If

                        HSVL = Converts.ToDbl(.Item("HSVL"), 0)
                        HSNC = Converts.ToDbl(.Item("HSNC"), 0)
                        HSMay = Converts.ToDbl(.Item("HSM"), 0)

                        ' Both branches read the same four prices. Only the Else branch then
                        ' applies coefficient adjustments.
                        If GE = GiaEnum.GiaGoc Then
                            DGVL = hpCV.DGVL(GE)
                            DGVLc = hpCV.DGVLp(GE)
                            DGNC = hpCV.DGNC(GE)
                            DGM = hpCV.DGM(GE)
                        Else
                            DGVL = hpCV.DGVL(GE)
                            DGVLc = hpCV.DGVLp(GE)
                            DGNC = hpCV.DGNC(GE)
                            DGM = hpCV.DGM(GE)

                            If (Not HSVL = 1) And (Not HSVL = 0) Then
                                DGVL = DGVL * HSVL / HSVL
                                DGVLc = DGVLc * HSVL / HSVL
                            End If
                            ' The 0 and 1 guard prevents division by zero and leaves the price as
                            ' is when HSNC is 1. For DGNC=200 and HSNC=2, the price string stores
                            ' 100. Column 15 then shows 200 with the formula "=100*W" plus the row
                            ' number.
                            If (Not HSNC = 1) And (Not HSNC = 0) Then
                                DGNC = DGNC / HSNC
                            End If

                            If (Not HSMay = 1) And (Not HSMay = 0) Then
                                DGM = DGM * HSMay / HSMay
                            End If
                        End If

                        gia = DGVL & ";" & DGVLc & ";" & DGNC & ";" & DGM

                        hpCV = Nothing

                        Select Case GE
                            Case GiaEnum.GiaGoc
                                .Item(28) = gia
                            Case GiaEnum.GiaTB
                                .Item(29) = gia
                            Case GiaEnum.GiaHT
                                .Item(30) = gia
                        End Select

                        ' The formulas follow the same pattern as in _TinhLaiDG_CongTacs, with
                        ' HSMay in place of HSM.
                        rowIdx = CVs(i).Item("RowIndex")
                        If TinhLaiDGVL Then .Item(13) = DGVL * HSVL & ConstDefinition.sp_iCell & "=" & DGVL & "*V" & rowIdx + 1
                        If TinhLaiDGVLP Then .Item(14) = DGVLc * HSVL & ConstDefinition.sp_iCell & "=" & DGVLc & "*V" & rowIdx + 1
                        If TinhLaiDGNC Then .Item(15) = DGNC * HSNC & ConstDefinition.sp_iCell & "=" & DGNC & "*W" & rowIdx + 1
                        If TinhLaiDGM Then .Item(16) = DGM * HSMay & ConstDefinition.sp_iCell & "=" & DGM & "*X" & rowIdx + 1

                    End With

                Next

                ' Returns True once the loop ends, even if every row was skipped.
                Return True

            Catch ex As Exception
                Call BrameNix.mEEr.Report(ex, "cTLData.TraLaiDM_All", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Rewrites each job row's "VTs" string through UpdateColHaoPhiOldFile. There is no
        ''' exception handler, so a failing row ends the loop and the exception reaches the caller.
        ''' Rows already processed keep their new strings.
        ''' </summary>
        Friend Sub updateOdlFile()
            Dim CVs As DataRow() = Me._Data.Select("(MSCV<>'') AND (MSCV<>'Ñ')", "RowIndex")
            If CVs Is Nothing Then Exit Sub
            If CVs.Length = 0 Then Exit Sub

            Dim hpCV As cHPCV
            For i As Integer = 0 To CVs.Length - 1
                If Converts.ToStr(CVs(i).Item("MSCV"), "") = "" Then Continue For

                With CVs(i)
                    ' A new cHPCV is parsed for each row, so no state carries from one row to the
                    ' next.
                    hpCV = New cHPCV(.Item("VTs"))
                    hpCV.UpdateColHaoPhiOldFile()
                    .Item("VTs") = hpCV.ToStrX

                End With
            Next
        End Sub

        ''' <summary>
        ''' Builds a list of candidate cVatTu entries from the first material of the first selected
        ''' row. The loai value chooses which attribute of that material must match. It returns
        ''' Nothing when the range has no rows, when the material is missing or has an invalid code
        ''' or name, when the chosen attribute is empty, or when loai is not one of the three known
        ''' values.
        ''' </summary>
        Friend Function getVTArr(ByVal Range As MiraLio.WelroVan.Range, ByVal loai As String) As List(Of cVatTu)
            ' The search starts at the index GetPrevCVIndex gives for the range's first row, not
            ' at Range.RowIndex itself.
            Dim CVs As DataRow() = Me._Data.Select("(RowIndex>=" & GetPrevCVIndex(Range.RowIndex) & ")" & _
                "AND(RowIndex<=" & Range.BottomRowIndex & ")" & _
                "AND(MSCV<>'')AND(MSCV<>'#')AND(MSCV<>'*')AND(MSCV<>'@')", "RowIndex")

            If CVs Is Nothing OrElse CVs.Length = 0 Then Return Nothing
            Dim hp As New cHPCV(CVs(0).Item("VTs"))
            ' Only VatLieuCs(0) of the first selected row is examined. Later rows and materials
            ' are ignored.
            If hp.VatLieuCs Is Nothing OrElse hp.VatLieuCs.Length = 0 Then Return Nothing

            Dim maVua As String = hp.VatLieuCs(0).MSVT
            ' At least two characters are needed because the first two form the prefix passed to
            ' FilterAllVTsByLoai.
            If maVua = "" OrElse maVua.Length < 2 Then Return Nothing

            Dim tenVua = hp.VatLieuCs(0).TenVT
            If tenVua = "" Then Return Nothing

            Dim vtArr As List(Of cVatTu) = Nothing
            ' These helpers derive attributes from the material name. Below, an empty string is
            ' treated as "not found".
            Dim pc As String = GetPCVua(maVua, tenVua)
            Dim doSut As String = GetDoSutVua(tenVua)
            Dim macvua As String = GetMacVua(tenVua)
            Dim coDa As String = GetCoDaVua(tenVua)

            ' str1 collects terms taken from the name, and str2 holds the attribute that loai
            ' targets. An unknown loai leaves vtArr as Nothing.
            Select Case loai
                Case "macVua"
                    If macvua = "" Then Return Nothing
                    Dim str1 As New List(Of String)
                    ' The name is lowercased before each check, so "Cát" and "cát" both add "cát".
                    If tenVua.ToLower.Contains("cát") Then str1.Add("cát")
                    If tenVua.ToLower.Contains("đá") Then str1.Add("đá")
                    If tenVua.ToLower.Contains("sỏi") Then str1.Add("sỏi")
                    If tenVua.ToLower.Contains("1x2") Then str1.Add("1x2")
                    If tenVua.ToLower.Contains("2x4") Then str1.Add("2x4")
                    If tenVua.ToLower.Contains("4x6") Then str1.Add("4x6")

                    If pc <> "" Then str1.Add(pc)
                    If doSut <> "" Then str1.Add(doSut)

                    Dim str2 As New List(Of String)
                    str2.Add(macvua)

                    ' Results for the "VL" category come first, then the "V" results are appended.
                    vtArr = DGCollection.DGCollect.FilterAllVTsByLoai(maVua.Substring(0, 2), "VL", str1, str2)
                    vtArr.AddRange(DGCollection.DGCollect.FilterAllVTsByLoai(maVua.Substring(0, 2), "V", str1, str2))

                Case "doSut"
                    If doSut = "" Then Return Nothing
                    Dim str1 As New List(Of String)
                    If tenVua.ToLower.Contains("cát") Then str1.Add("cát")
                    If tenVua.ToLower.Contains("đá") Then str1.Add("đá")
                    If tenVua.ToLower.Contains("sỏi") Then str1.Add("sỏi")
                    If tenVua.ToLower.Contains("1x2") Then str1.Add("1x2")
                    If tenVua.ToLower.Contains("2x4") Then str1.Add("2x4")
                    If tenVua.ToLower.Contains("4x6") Then str1.Add("4x6")

                    Dim str2 As New List(Of String)
                    str2.Add(doSut)
                    ' Both dash forms are searched. A doSut of "2÷4" gives str2 = {"2÷4", "2-4"},
                    ' and "2-4" gives {"2-4", "2÷4"}.
                    If doSut.Contains("÷") Then str2.Add(doSut.Replace("÷", "-"))
                    If doSut.Contains("-") Then str2.Add(doSut.Replace("-", "÷"))
                    vtArr = DGCollection.DGCollect.FilterAllVTsByLoai(maVua.Substring(0, 2), "VL", str1, str2)
                    vtArr.AddRange(DGCollection.DGCollect.FilterAllVTsByLoai(maVua.Substring(0, 2), "V", str1, str2))

                Case "coDa"
                    If coDa = "" Then Return Nothing
                    ' Unlike the other two cases, the size tokens such as "1x2" are not added to
                    ' str1 here.
                    Dim str1 As New List(Of String)
                    If tenVua.ToLower.Contains("cát") Then str1.Add("cát")
                    If tenVua.ToLower.Contains("đá") Then str1.Add("đá")
                    If tenVua.ToLower.Contains("sỏi") Then str1.Add("sỏi")
                    If pc <> "" Then str1.Add(pc)
                    If doSut <> "" Then str1.Add(doSut)

                    Dim str2 As New List(Of String)
                    str2.Add(coDa)

                    vtArr = DGCollection.DGCollect.FilterAllVTsByLoai(maVua.Substring(0, 2), "VL", str1, str2)
                    vtArr.AddRange(DGCollection.DGCollect.FilterAllVTsByLoai(maVua.Substring(0, 2), "V", str1, str2))
            End Select

            Return vtArr
        End Function
        ''' <summary>
        ''' Runs the dialog-driven pass over the whole table through _PhanTichVua_All.
        ''' </summary>
        Friend Function PhanTichVua_All(Optional ByVal PhanTich As Boolean = True) As Boolean
            Return _PhanTichVua_All(PhanTich)
        End Function
        ''' <summary>
        ''' Shows the selection dialog and applies PhanTich to every job row for the chosen group.
        ''' It returns False if the dialog is not confirmed with OK. The Using block disposes the
        ''' form on every path.
        ''' </summary>
        Friend Function _PhanTichVua_All(Optional ByVal PhanTich As Boolean = True) As Boolean
            Using frm As New frmVua_BeTong_Or_XayTrat_Select
                If frm.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False

                Dim nv As NhomVuaEnum = NhomVuaEnum.All
                ' If neither option is checked, all groups stay selected.
                If frm.opt_VuaXayTrat.Checked Then
                    nv = NhomVuaEnum.XayTrat
                ElseIf frm.opt_VuaBeTong.Checked Then
                    nv = NhomVuaEnum.BeTong
                End If
                ' The 0 to LastRowIndex range with a NhomVuaEnum argument resolves to the
                ' row-range overload.
                Return PhanTichVua(0, Me.LastRowIndex, PhanTich, nv)
            End Using
        End Function
        ''' <summary>
        ''' Applies PhanTich to the rows of a range, for all groups. A Nothing range returns False.
        ''' </summary>
        Friend Function PhanTichVua(ByVal Range As Range, Optional ByVal PhanTich As Boolean = True) As Boolean
            If Range Is Nothing Then Return False

            ' The range is widened back to the index GetPrevCVIndex returns for its first row.
            Return PhanTichVua(GetPrevCVIndex(Range.RowIndex), Range.BottomRowIndex, PhanTich)
        End Function

        ''' <summary>
        ''' Applies PhanTich to each job row in the inclusive RowIndex range. Rows with empty MSCV,
        ''' "#", "*" or "@" are excluded.
        ''' </summary>
        Friend Function PhanTichVua(ByVal FromRowIndex As Integer, ByVal ToRowIndex As Integer, _
                                    Optional ByVal PhanTich As Boolean = True, _
                                    Optional ByVal NhomVua As NhomVuaEnum = NhomVuaEnum.All) As Boolean
            Try
                Dim CVDatas As DataRow() = Me._Data.Select("(RowIndex>=" & FromRowIndex & ")" & _
                    "AND(RowIndex<=" & ToRowIndex & ")" & _
                    "AND(MSCV<>'')AND(MSCV<>'#')AND(MSCV<>'*')AND(MSCV<>'@')", "RowIndex")

                If CVDatas Is Nothing OrElse CVDatas.Length = 0 Then Return False

                ' The result of each row call is ignored. One failed row neither stops the loop
                ' nor changes the returned value.
                For i As Integer = 0 To CVDatas.Length - 1
                    PhanTichVua(CVDatas(i), PhanTich, NhomVua)
                Next

                ' True whenever at least one row matched, whatever the row calls returned.
                Return True
            Catch ex As Exception
                Call BrameNix.mEEr.Report(ex, "TLData.PhanTichVua b", "", Nothing)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Sets HienThiChiTietThanhPhan(True) to PhanTich on the row's VatLieuCs and VatLieuPs
        ''' entries that match NhomVua, then writes the row back. Passing False clears the flag on
        ''' the matching entries.
        ''' </summary>
        Friend Function PhanTichVua(ByVal CVDataRow As DataRow, Optional ByVal PhanTich As Boolean = True, _
                                    Optional ByVal NhomVua As NhomVuaEnum = NhomVuaEnum.All) As Boolean
            Try
                If CVDataRow Is Nothing Then Return False

                Dim id As Boolean = False

                Dim hp As New cHPCV(CVDataRow.Item("VTs"))
                Dim i As cHP
                If hp.VatLieuCs IsNot Nothing Then
                    For x As Integer = 0 To hp.VatLieuCs.Length - 1
                        i = hp.VatLieuCs(x)

                        ' XayTrat matches codes starting with "B", and BeTong matches codes
                        ' starting with "C". The test is case-sensitive. A Nothing entry leaves id
                        ' unchanged, but the guard below still skips it.
                        Select Case NhomVua
                            Case NhomVuaEnum.XayTrat
                                If i IsNot Nothing Then
                                    id = i.MSVT.StartsWith("B")
                                End If

                            Case NhomVuaEnum.BeTong
                                If i IsNot Nothing Then
                                    id = i.MSVT.StartsWith("C")
                                End If

                            Case NhomVuaEnum.All
                                id = True
                        End Select

                        If id AndAlso i IsNot Nothing Then i.HienThiChiTietThanhPhan(True) = PhanTich
                    Next
                End If

                ' This loop uses the same rules as the VatLieuCs loop above.
                If hp.VatLieuPs IsNot Nothing Then
                    For x As Integer = 0 To hp.VatLieuPs.Length - 1
                        i = hp.VatLieuPs(x)

                        Select Case NhomVua
                            Case NhomVuaEnum.XayTrat
                                If i IsNot Nothing Then
                                    id = i.MSVT.StartsWith("B")
                                End If

                            Case NhomVuaEnum.BeTong
                                If i IsNot Nothing Then
                                    id = i.MSVT.StartsWith("C")
                                End If

                            Case NhomVuaEnum.All
                                id = True
                        End Select

                        If id AndAlso i IsNot Nothing Then i.HienThiChiTietThanhPhan(True) = PhanTich
                    Next
                End If

                ' "VTs" is rewritten even when no entry matched, so the row takes the ToStrX form
                ' of its data.
                CVDataRow.Item("VTs") = hp.ToStrX

                Return True
            Catch ex As Exception
                Call BrameNix.mEEr.Report(ex, "TLData.PhanTichVua a", "", Nothing)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Finds the job row for any row index through GetPrevCV and applies PhanTich to it. A
        ''' Nothing row makes the row overload return False.
        ''' </summary>
        Friend Function PhanTichVua(ByVal AnyRowIndex As Integer, Optional ByVal PhanTich As Boolean = True, _
                                    Optional ByVal NhomVua As NhomVuaEnum = NhomVuaEnum.All) As Boolean
            Return PhanTichVua(Me.GetPrevCV(AnyRowIndex), PhanTich, NhomVua)
        End Function
    End Class
End Namespace
