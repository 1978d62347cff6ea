' Fills a cost-summary worksheet through SpreadsheetGear. It rewrites the construction-cost detail
' rows, writes supplied amounts into rows found by their symbol, then looks up an interpolated fee
' coefficient for each priced row. Two shared tables tie the steps together: KyHieuRows maps each
' symbol in column J to its zero-based row, and ChiPhis maps each label in column C to the numbers
' in columns G, H and I. KyHieuRows must be rebuilt after any row insert or delete, and ChiPhis is
' rebuilt from the sheet before coefficients are computed, because the base amounts come from it.
Imports Zendaria.SG
Imports Zendaria.VB
Imports GalvoZa.NoiSuy
Imports SpreadsheetGear


Public Module aShare
    ''' <summary>
    ''' These three texts are passed to mNoiSuy.NoiSuy as the project type, grade and design kind,
    ''' so they must be set before coefficients are filled.
    ''' </summary>
    Public Property LoaiCTText As String
    Public Property CapCTText As String
    Public Property LoaiThietKeText As String
    Public Property LoaiDuToanText As String

    Public Property hexHID As String
    Public Property ChiPhis As Hashtable
    ''' <summary>
    ''' Symbol from column J mapped to its zero-based row index, as used by SpreadsheetGear's
    ''' Cells(row, col).
    ''' </summary>
    Public Property KyHieuRows As Hashtable
#Region "Chính"


    ''' <summary>
    ''' Any amount passed as -1 is skipped and leaves its row untouched.
    ''' </summary>
    Public Sub FillData(ByRef WS As IWorksheet, GXDs As List(Of String), Gtb As Double, GXDgtxd As Double, Ggtxd As Double, CPKhaoSat As Double, CPHMChung As Double, CPDuPhongTruotGia As Double)
        _FillData(WS, GXDs, Gtb, GXDgtxd, Ggtxd, CPKhaoSat, CPHMChung, CPDuPhongTruotGia)
    End Sub

    Public Sub initKyHieuRows(ByRef WS As IWorksheet)
        KyHieuRows = _getKyHieuRows(WS)
    End Sub
    Public Sub initChiPhis(WS As IWorksheet)
        _initChiPhis(WS)
    End Sub
    Public Sub Fill_HeSoNoiSuy(ByRef WS As IWorksheet)
        _Fill_HeSoNoiSuy(WS)
    End Sub
    ''' <summary>isKD: the caller's template is a ".kd" one (005 WeltaFen THKP); both kinds are copied the same way.</summary>
    Public Function Write2Excel(ByRef exWB As IWorkbook, wbTHKP As IWorkbook, Optional isKD As Boolean = False) As Boolean
        ' isKD is not forwarded, so the result depends only on the two workbooks.
        Return mWrite2Excel.Write2Excel(exWB, wbTHKP)
    End Function

#End Region

#Region "Phụ"
    Friend Function getKyHieuRows(WS As IWorksheet) As Hashtable
        Return _getKyHieuRows(WS)
    End Function
    ''' <summary>
    ''' A missing key gives Nothing from the Hashtable, which converts to 0 here, so every accessor
    ''' in this region returns 0 for a label absent from the sheet.
    ''' </summary>
    Friend Function Gxd() As Double
        Return ChiPhis("Gxd")
    End Function
    Friend Function Gtb() As Double
        Return ChiPhis("Gtb")
    End Function
    Friend Function Gqlda() As Double
        Return ChiPhis("Gqlda")
    End Function
    Friend Function Gtv() As Double
        Return ChiPhis("Gtv")
    End Function
    Friend Function Gks() As Double
        Return ChiPhis("Gks")
    End Function
    Friend Function GXDgtxd() As Double
        Return ChiPhis("GXDgtxd")
    End Function
    Friend Function Ggtxd() As Double
        Return ChiPhis("Ggtxd")
    End Function
    Friend Function Gk() As Double
        Return ChiPhis("Gk")
    End Function
    Friend Function Gdp() As Double
        Return ChiPhis("Gdp")
    End Function
    Friend Function Gtmdt1() As Double
        Return ChiPhis("Gtmdt1")
    End Function
    Friend Function Gkt() As Double
        Return ChiPhis("Gkt")
    End Function
    Friend Function Gtmdt2() As Double
        Return ChiPhis("Gtmdt2")
    End Function
    Friend Function Gtmdt() As Double
        Return ChiPhis("Gtmdt")
    End Function
#End Region


#Region "Private"
    Private Sub _FillData(ByRef WS As IWorksheet, GXDs As List(Of String), Gtb As Double, GXDgtxd As Double, Ggtxd As Double, CPKhaoSat As Double, CPHMChung As Double, CPDuPhongTruotGia As Double)
        Try
            ' _FillGXDs needs the current Gxd and Gtb rows to size the detail block.
            KyHieuRows = _getKyHieuRows(WS)

            _FillGXDs(WS, GXDs)
            ' Rows inserted or deleted by _FillGXDs move every symbol below them, so the map is
            ' rebuilt before any later row lookup.
            KyHieuRows = _getKyHieuRows(WS)
            _Fill_FixFormula(WS)

            Dim R As Integer
            ' Each amount goes to column G (index 6) of its symbol's row and is rounded to whole
            ' units. Without the ContainsKey check, a sheet lacking the symbol would make R zero
            ' and write into row 1.
            If Gtb <> -1 AndAlso KyHieuRows.ContainsKey("Gtb") Then
                R = KyHieuRows("Gtb")
                WS.Cells(R, 6).Value = Math.Round(Gtb, 0)
            End If
            If GXDgtxd <> -1 AndAlso KyHieuRows.ContainsKey("GXDgtxd") Then
                R = KyHieuRows("GXDgtxd")
                With WS.Cells(R, 6)
                    .Value = Math.Round(GXDgtxd, 0)
                    ' The GXDgtxd and Ggtxd rows keep their values for later lookups but are
                    ' hidden from the printed table.
                    .EntireRow.Hidden = True
                End With
            End If
            If Ggtxd <> -1 AndAlso KyHieuRows.ContainsKey("Ggtxd") Then
                R = KyHieuRows("Ggtxd")
                With WS.Cells(R, 6)
                    .Value = Math.Round(Ggtxd, 0)
                    .EntireRow.Hidden = True
                End With
            End If
            If CPKhaoSat <> -1 AndAlso KyHieuRows.ContainsKey("Gks") Then
                R = KyHieuRows("Gks")
                WS.Cells(R, 6).Formula = "=ROUND(" & Math.Round(CPKhaoSat, 0) & "/1,1;0)"
            End If
            If CPHMChung <> -1 AndAlso KyHieuRows.ContainsKey("Ghmc") Then
                R = KyHieuRows("Ghmc")
                WS.Cells(R, 6).Value = Math.Round(CPHMChung, 0)
            End If
            If CPDuPhongTruotGia <> -1 AndAlso KyHieuRows.ContainsKey("Gdp2") Then
                R = KyHieuRows("Gdp2")
                ' The contingency amount goes to column I (index 8), not G as the others do.
                WS.Cells(R, 8).Value = Math.Round(CPDuPhongTruotGia, 0)
            End If
            ' Each pass rebuilds ChiPhis first. The second pass therefore reads base totals, such
            ' as Gtv or Gtmdt1, after the coefficients written by the first pass have changed the
            ' rows they come from.
            _Fill_HeSoNoiSuy(WS)
            _Fill_HeSoNoiSuy(WS)
            ' Hides column J, which holds the symbols used only for row lookup.
            WS.Cells("J20").EntireColumn.Hidden = True

        Catch ex As Exception
            MsgBox("Lỗi tại QD79.FillData: " & ex.Message, MsgBoxStyle.Critical)
        Finally
            ' ChiPhis is rebuilt even when filling fails, so the accessors reflect whatever the
            ' sheet now holds.
            _initChiPhis(WS)
        End Try
    End Sub

    Private Function _getKyHieuRows(WS As IWorksheet) As Hashtable
        Try
            Dim s As String
            _getKyHieuRows = New Hashtable
            With WS
                Dim firstRow As Integer = 4
                ' The rows are zero-based, starting from A1 row 5. Row + RowCount is one past the
                ' last used row, so the loop also checks that extra row, and never goes past index
                ' 100.
                Dim lastRow As Integer = Math.Min(.UsedRange.Row + .UsedRange.RowCount, 100)
                For r As Integer = firstRow To lastRow
                    s = .Cells(r, 9).Text
                    If s <> "" Then s = s.Trim
                    If s <> "" Then
                        ' On a duplicate symbol, the first row is kept and the user is told both
                        ' row numbers.
                        If _getKyHieuRows.ContainsKey(s) Then
                            MsgBox("Trùng ký hiệu '" & s & "' ở dòng " & _getKyHieuRows.Item(s) & " và dòng " & r, MsgBoxStyle.Critical)
                        Else
                            _getKyHieuRows.Add(s, r)
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            MsgBox("Lỗi tại QD79.GetKyHieuRows: " & ex.Message, MsgBoxStyle.Critical)
            ' Callers receive Nothing here, not an empty table.
            Return Nothing
        End Try
    End Function

    Private Sub _FillGXDs(ByRef WS As IWorksheet, GXDs As List(Of String))
        Try
            Dim r As Integer = KyHieuRows("Gxd")
            Dim lastR As Integer = KyHieuRows("Gtb") - 1
            ' c is the number of detail rows now between the Gxd row and the Gtb row. Example: Gxd
            ' at 10 and Gtb at 13 give lastR 12 and c 2.
            Dim c As Integer = lastR - r
            Dim gap As Integer = GXDs.Count - c
            Dim s() As String

            If gap > 0 Then
                ' Rows are inserted starting at the last existing detail row, so the Gtb row and
                ' everything below shift down. With Gxd at 10, c 2 and four entries, gap is 2 and
                ' A13:A14 (indexes 12 and 13) are inserted, leaving detail rows 11 to 14.
                WS.Cells("A" & r + 3 & ":A" & r + 2 + gap).EntireRow.Insert(InsertShiftDirection.Down)
            ElseIf gap < 0 Then
                ' Deletes the last -gap detail rows. With Gxd at 10, lastR 12 and one entry, gap
                ' -1 removes A13 (index 12).
                WS.Cells("A" & lastR + gap + 2 & ":A" & lastR + 1).EntireRow.Delete()
            End If

            With WS
                For i As Integer = 0 To GXDs.Count - 1
                    ' The first detail row directly follows the Gxd row. That row has not moved,
                    ' because inserts and deletes happen only below it.
                    r = KyHieuRows("Gxd") + 1 + i
                    ' Each entry is expected as "name¦amount". Entries with fewer than two parts
                    ' leave their row as it was, and a non-numeric amount throws out of the whole
                    ' loop.
                    s = Split(GXDs(i), "¦")
                    If s.Length >= 2 Then
                        .Cells(r, 1).Value = s(0)
                        ' The "Gxd.n" label in column C and column J lets _initChiPhis and
                        ' _getKyHieuRows pick up each detail row.
                        .Cells(r, 2).Value = "Gxd." & i + 1
                        .Cells(r, 6).Formula = "=ROUND(" & Math.Round(CDbl(s(1)), 0) & "/1,1;0)"
                        .Cells(r, 7).Formula = String.Format("=ROUND(G{0}*10%;0)", r + 1)
                        .Cells(r, 8).Formula = String.Format("=G{0}+H{0}", r + 1)
                        .Cells(r, 9).Value = "Gxd." & i + 1
                    End If
                Next
                r = KyHieuRows("Gxd")
                ' The Gxd row sums the detail rows A1 r+2 to r+1+count. It puts the column G total
                ' into its own column G and the column H total into column H.
                .Cells(r, 6).Formula = String.Format("=SUM(G{0}:G{1})", r + 2, r + 1 + GXDs.Count)
                .Cells(r, 7).Formula = String.Format("=SUM(H{0}:H{1})", r + 2, r + 1 + GXDs.Count)
            End With


        Catch ex As Exception
            MsgBox("Lỗi: " & ex.Message)
        End Try
    End Sub

#Region "Hệ số nội suy"


    Private Sub _Fill_HeSoNoiSuy(ByRef WS As IWorksheet)
        Try

            Dim r As Integer
            Dim s As String
            Dim LoaiCP As LoaiDinhMucCPEnums
            Dim HeSo, GiaTri As Double
            _initChiPhis(WS)

            r = 0
            Dim GxdValue As Double = Gxd(), GtbValue As Double = Gtb(), GksValue As Double = Gks()
            Try

                With WS
                    Dim firstRow As Integer = 4
                    Dim lastRow As Integer = Math.Min(.UsedRange.Row + .UsedRange.RowCount, 100)
                    For r = firstRow To lastRow
                        s = .Cells(r, 9).Text
                        If s <> "" Then s = s.Trim
                        If s <> "" Then
                            ' Symbols that map to no fee table (Other) are left alone.
                            LoaiCP = mNoiSuy.autoGetLoaiDinhMucCP(s)
                            If LoaiCP <> LoaiDinhMucCPEnums.Other Then
                                GiaTri = _autoGet_GiaTri(LoaiCP)
                                ' A negative coefficient is treated as not found and writes
                                ' nothing. Zero is still written.
                                HeSo = mNoiSuy.NoiSuy(GiaTri, LoaiCP, LoaiCTText, CapCTText, LoaiThietKeText)
                                If HeSo >= 0 Then
                                    If s = "Gdgtdmt" Then
                                        ' For the Gdgtdmt row, the coefficient is scaled by
                                        ' 1000000 and written as the amount in column G. For
                                        ' example, 2.5 becomes 2500000.
                                        WS.Cells(r, 6).Value = HeSo * 1000000
                                    Else
                                        WS.Cells(r, 3).Value = HeSo
                                    End If
                                End If

                                ' For the two-step shop-drawing tables, a coefficient of zero or
                                ' less is replaced by the one in the row above, and column E gets
                                ' 0.55. All other rows have column E cleared.
                                If HeSo <= 0 And LoaiCP.ToString.Contains("ThietKeBanVeThiCong") Then
                                    WS.Cells(r, 3).Value = WS.Cells(r - 1, 3).Value
                                    WS.Cells(r, 4).Value = 0.55
                                Else
                                    WS.Cells(r, 4).Value = ""
                                End If
                            End If
                        End If
                    Next
                End With
            Catch ex As Exception
                MsgBox("Lỗi tại QD79.GetKyHieuRows: " & ex.Message, MsgBoxStyle.Critical)
            End Try

        Catch ex As Exception
            MsgBox("Lỗi ở QD79._Fill_HeSoNoiSuy: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the base amount a fee table is interpolated on. Most tables use Gxd or Gxd + Gtb.
    ''' The supervision tables use Gtb or Gks. The appraisal tables use Gtmdt1. Bang21 and unknown
    ''' kinds get 0.
    ''' </summary>
    Private Function _autoGet_GiaTri(LoaiCP As LoaiDinhMucCPEnums) As Double
        Select Case LoaiCP
            Case LoaiDinhMucCPEnums.Bang01_QuanLyDuAn
                Return Gxd() + Gtb()
            Case LoaiDinhMucCPEnums.Bang02_LapBCNghienCuuTienKhaThi
                Return Gxd() + Gtb()
            Case LoaiDinhMucCPEnums.Bang03_LapBCNghienCuuKhaThi
                Return Gxd() + Gtb()
            Case LoaiDinhMucCPEnums.Bang04_LapBCKinhTeKyThuat
                Return Gxd() + Gtb()
            Case LoaiDinhMucCPEnums.Bang05_DanDung_3Buoc_ThietKeKyThuat
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang06_DanDung_2Buoc_ThietKeBanVeThiCong
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang07_CongNghiep_3Buoc_ThietKeKyThuat
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang08_CongNghiep_2Buoc_ThietKeBanVeThiCong
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang09_GiaoThong_3Buoc_ThietKeKyThuat
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang10_GiaoThong_2Buoc_ThietKeBanVeThiCong
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang11_NongNghiep_3Buoc_ThietKeKyThuat
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang12_NongNghiep_2Buoc_ThietKeBanVeThiCong
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang13_HaTang_3Buoc_ThietKeKyThuat
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang14_HaTang_2Buoc_ThietKeBanVeThiCong
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang15_ThamTraBCNghienCuuTienKhaThi
                Return Gxd() + Gtb()
            Case LoaiDinhMucCPEnums.Bang16_ThamTraBCNghienCuuKhaThi
                Return Gxd() + Gtb()
            Case LoaiDinhMucCPEnums.Bang17_ThamTraThietKeXD
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang18_ThamTraDuToanXD
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang19_LapHoSoMoiThau_DanhGiaHoSoDuThau_TuVan
                Return Gtv()
            Case LoaiDinhMucCPEnums.Bang20_LapHoSoMoiThau_DanhGiaHoSoDuThau_ThiCongXD
                Return GXDgtxd()
            Case LoaiDinhMucCPEnums.Bang21_LapHoSoMoiThau_DanhGiaHoSoDuThau_MuaVatuTB
                Return 0
            Case LoaiDinhMucCPEnums.Bang22_GiamSatThiCongXD
                Return Gxd()
            Case LoaiDinhMucCPEnums.Bang23_GiamSatLapDatThietBi
                Return Gtb()
            Case LoaiDinhMucCPEnums.Bang24_GiamSatCongTacKhaoSatXD
                Return Gks()
            Case LoaiDinhMucCPEnums.Bang25_QuyDoiVonDauTuXD
                Return Gtmdt()
            Case LoaiDinhMucCPEnums.BangTT210_ThamDinhThietKe
                Return Gtmdt1()
            Case LoaiDinhMucCPEnums.BangTT210_ThamDinhDuToanXD
                Return Gtmdt1()
            Case LoaiDinhMucCPEnums.BangTT210_ThamDinhThietKe_MoiDVNgoai
                Return Gtmdt1()
            Case LoaiDinhMucCPEnums.BangTT210_ThamDinhDuToanXD_MoiDVNgoai
                Return Gtmdt1()
            Case Else
                Return 0
        End Select
    End Function

    Private Sub _initChiPhis(WS As IWorksheet)
        Try
            ' The table is replaced, not merged, so a label removed from the sheet disappears from
            ' the accessors.
            ChiPhis = New Hashtable
            Dim Gtmdt As Integer = -1
            Dim a As Object
            Dim s As String
            With WS
                Dim firstRow As Integer = 4
                Dim lastRow As Integer = Math.Min(.UsedRange.Row + .UsedRange.RowCount, 100)
                For r As Integer = firstRow To lastRow
                    s = .Cells(r, 2).Text
                    If s <> "" Then s = s.Trim
                    ' Only the first row with a given label is read, and a non-numeric cell simply
                    ' leaves that key out.
                    If s <> "" AndAlso Not ChiPhis.ContainsKey(s) Then
                        If s.ToUpper.Trim = "GTMDT" Then Gtmdt = r
                        a = .Cells(r, 6).Value
                        If _IsNumber(a) Then ChiPhis.Add(s, CDbl(a))
                        If Not ChiPhis.ContainsKey(s & ".VAT") Then
                            a = .Cells(r, 7).Value
                            If _IsNumber(a) Then ChiPhis.Add(s & ".VAT", CDbl(a))
                        End If
                        If Not ChiPhis.ContainsKey(s & ".SauThue") Then
                            a = .Cells(r, 8).Value
                            If _IsNumber(a) Then ChiPhis.Add(s & ".SauThue", CDbl(a))
                        End If
                    End If
                Next
                If Gtmdt > 0 Then
                    Dim NumValue As Double = Math.Round(CDbl(.Cells(Gtmdt, 8).Value), 0)
                    .Cells(Gtmdt + 1, 0).Value = "Bằng chữ: " & TienBangChu(CStr(NumValue)) & " chẵn ./."
                End If
            End With
        Catch ex As Exception
            MsgBox("Lỗi tại QD79.initChiPhis: " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function _IsNumber(obj As Object) As Boolean
        If obj Is Nothing OrElse IsDBNull(obj) Then Return False
        ' The known numeric type names pass directly. Anything else, such as a numeric string, is
        ' accepted if IsNumeric agrees, and is later converted with CDbl.
        Dim st As String = obj.GetType.Name
        Select Case st
            Case "Double", "Single", "Byte", "Int", "Int32", "Int64", "Integer", "Long", "Number", "Decimal", "Float", "Real"
                Return True
            Case Else
                Return IsNumeric(obj)
        End Select
    End Function

    Private Sub _Fill_FixFormula(ByRef WS As IWorksheet)
        Try
            With WS
                Dim r As Integer = 0, txt As String = ""
                Dim GXDRow As Object = KyHieuRows("Gxd")
                Dim GtbRow As Object = KyHieuRows("Gtb")
                ' A missing symbol gives Nothing, which compares as 0 and ends the method. The
                ' same happens for r below, so absent rows are skipped.
                If GXDRow <= 0 OrElse GtbRow <= 0 Then Exit Sub

                r = KyHieuRows("Gbcktkt")
                If r > 0 Then
                    txt = .Cells("G" & r + 1).Formula
                    ' The Gbcktkt row is rebuilt only when its column G has no formula, so a
                    ' formula the user entered is kept.
                    If txt = "" OrElse txt(0) <> "=" Then
                        ' Column G becomes (Gxd + Gtb) times columns D and E of its own row,
                        ' rounded, with 5000000 as the floor. Column F shows that rule as text.
                        txt = String.Format("=MAX(5000000;ROUND(PRODUCT(G${1}+G${2};D{0};E{0});0))", r + 1, GXDRow + 1, GtbRow + 1)
                        .Cells("G" & r + 1).Formula = txt
                        .Cells("H" & r + 1).Formula = String.Format("=ROUND(G{0}*10%;0)", r + 1)
                        .Cells("I" & r + 1).Formula = String.Format("=G{0}+H{0}", r + 1)
                        .Cells("F" & r + 1).Formula = String.Format("=""(Gxd+Gtb) x "" &100*D{0} &""%""&IF(E{0}="""";"""";"" x ""&E{0})", r + 1)
                    End If
                End If
                ' In the two appraisal rows, one reference string in the column B description is
                ' replaced by another when present.
                For Each s As String In {"Gthamdinh", "GthamdinhSau"}
                    r = KyHieuRows(s)
                    If r > 0 Then
                        txt = .Cells("B" & r + 1).Value
                        If txt <> "" AndAlso txt.Contains("176/2011/") Then
                            .Cells("B" & r + 1).Value = txt.Replace("176/2011/", "209/2016/")
                        End If
                    End If
                Next
            End With
        Catch ex As Exception
            MsgBox("Lỗi ở QD79.FixFormula: " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub
#End Region


#End Region

End Module
