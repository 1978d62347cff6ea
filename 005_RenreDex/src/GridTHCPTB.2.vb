' Recomputes an equipment cost sheet held in _Data and keeps its formulas and a related wage table
' in step. Calc_Sheet walks the TB, SUM and @TT rows in RowIndex order twice. The first pass
' evaluates quantity, pre-tax price and VAT price for item rows and adds up three totals. The
' second pass turns each header row into the sum of the rows under it. The totals then fill the
' SUM row, the amount-in-words row and MyCT. Each visited TB row is also serialized into CPTBs,
' which is saved to MyCT.Infos unless THCPTB_FromTienLuong is set.
Imports RenreDex.CT
Imports RenreDex.SpreadSheet
Imports RenreDex.Zendaria.WelroVan.GridFunctions
Imports MiraLio.WelroVan.GridEx2.FarPoint.Win.Spread
Imports MiraLio
Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria
Imports RenreDex.Zendaria.Currency
Imports MiraLio.EtaMath

Partial Public Class GridTHCPTB
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' When True, Calc_Sheet keeps and appends to the existing CPTBs list, and its Finally block
    ''' neither writes MyCT.Infos("CPTBs") nor sets DA.Changed.
    ''' </summary>
    Public THCPTB_FromTienLuong As Boolean
    ''' <summary>
    ''' Each entry is the row's RowIndex padded to at least three digits, then sp_iDataRow, then the
    ''' RowToStr text of that row.
    ''' </summary>
    Public CPTBs As List(Of String)
    ''' <summary>
    ''' Column read by UpdateThueVAT to find a row's DGVAT formula.
    ''' </summary>
    Friend ColIndex_DGVAT As Integer
    ''' <summary>
    ''' Last column, inclusive, that RowToStr serializes.
    ''' </summary>
    Friend ColIndex_MoreInfo As Integer
    Public WithEvents txt_Focus As TextBox

    ''' <summary>
    ''' Item rows are TB rows whose unit or name is filled; a header row has an empty DVTinh and a
    ''' non-empty TenTB. Sheet columns are E=KL, F=DGTT, G=DGVAT, H=DGST, I=TTTT, J=TTVAT, K=TTST.
    ''' The sheet row is RowIndex+1. The formulas written are kept for display, while the stored
    ''' values are computed here in code.
    ''' </summary>
    Private Sub Calc_Sheet()
        Try
            If CPTBs Is Nothing Then CPTBs = New List(Of String)
            ' Without the TienLuong flag the list is rebuilt from scratch, so repeated calls do
            ' not pile up duplicate entries.
            If Not THCPTB_FromTienLuong Then CPTBs = New List(Of String) '027 Kiểu gì cũng bị lồi ko cần thiết
            ' Exit Sub still runs the Finally block, so an empty CPTBs list is saved when there is
            ' no data.
            If _Data Is Nothing Then
                Exit Sub
            End If

            ' Ordering by RowIndex matters: the second pass treats every row after a header, up to
            ' the next header, as belonging to that header.
            Dim DRs() As DataRow = _Data.Select("(Nhom='TB')OR(Nhom='SUM')OR(Nhom='@TT')", "RowIndex")
            If DRs Is Nothing Then
                Exit Sub
            End If
            If DRs.Length = 0 Then Exit Sub

            Dim DR As DataRow
            Dim Formula As String
            Dim Rng As MiraLio.WelroVan.Range
            Dim RIndex As Integer
            Dim Nhom As String
            Dim kl As Double, gt As Double, dgvat As Double, dgst As Double
            Dim RowIndex_SUM As Integer = -1
            Dim RowIndex_Chu = -1
            Dim SUM_1 As Double = 0
            Dim SUM_2 As Double = 0
            Dim SUM_3 As Double = 0
            Dim RowStr As String
            For i As Integer = 0 To DRs.Length - 1
                DR = DRs(i)
                RIndex = DR.Item("RowIndex")
                Nhom = DR.Item("Nhom")

                Select Case Nhom
                    Case "TB"
                        Dim tenTB = ""
                        Rng = New Range(1, 1, ToStr(DR("DVTinh")))
                        Dim DVT As String = Rng.Value
                        Rng = New Range(1, 1, ToStr(DR("TenTB")))
                        tenTB = Rng.Value
                        'Kiểm tra điều kiện, ko thì thế rồi khỏi tính, cứ tính là lỗi 
                        '=============================================
                        If String.IsNullOrEmpty(DVT) AndAlso Not String.IsNullOrEmpty(tenTB) Then
                            ' Header rows are not priced here; the second pass fills their totals.
                            Continue For
                        End If
                        '=============================================
                        '--------------------------------------------
                        RowStr = RIndex
                        ' Pads the row number so that 5 becomes "005" and 42 becomes "042". Values
                        ' of three or more digits are left unchanged.
                        If RowStr.Length = 1 Then RowStr = "00" & RowStr
                        If RowStr.Length = 2 Then RowStr = "0" & RowStr
                        RowStr = RowStr & sp_iDataRow & RowToStr(DRs(i))
                        CPTBs.Add(RowStr)
                        '--------------------------------------------
                        'Giá trị của KL
                        'Tạo range để tính toán
                        '=============
                        '---- PHẦN TÍNH SỐ ĐƠN GIẢN KIỂU j5=e5*e5 
                        '----====================================
                        Formula = ToStr(DR("KL"))
                        Rng = New Range(1, 1, Formula)
                        Formula = Rng.Formula
                        ' A cell holding a formula is evaluated and its result stored back with
                        ' the formula; a plain value is used as it stands.
                        If Not Formula = "" Then
                            kl = ToDbl(TinhBieuThuc(Rng.Formula))
                            Rng.Value = kl
                            DR("KL") = Rng.ToStrX
                        Else
                            kl = ToDbl(Rng.Value)
                        End If
                        '--------------------------------------------
                        'Dơn giá
                        'Tạo range để tính toán
                        '=============
                        '---- PHẦN TÍNH SỐ ĐƠN GIẢN KIỂU j5=e5*e5 
                        '----====================================
                        Formula = ToStr(DR("DGTT"))
                        Rng = New Range(1, 1, Formula)
                        Formula = Rng.Formula
                        If Not Formula = "" Then
                            gt = ToDbl(TinhBieuThuc(Rng.Formula))
                            Rng.Value = gt
                            DR("DGTT") = Rng.ToStrX
                        Else
                            gt = ToDbl(Rng.Value)
                        End If
                        '--------------------------------------------
                        'Giá trị đơn giá VAT
                        Formula = ToStr(DR("DGVAT"))
                        Rng = New Range(1, 1, Formula)
                        Formula = Rng.Formula

                        If Not Formula = "" Then
                            If Formula.StartsWith("=") Then
                                Formula = Formula.Substring(1)
                            End If

                            ' Each factor that GetCellRowCol resolves to a cell, such as F15 in
                            ' "F15*10%", is replaced by that cell's current value before
                            ' evaluating. Other factors, such as the percentage, are kept as text.
                            Dim ps() As String = Split(Formula, "*")
                            Formula = ""
                            Dim P As Point
                            For j As Integer = 0 To ps.Length - 1

                                P = GetCellRowCol(ps(j))
                                If P.X > 0 AndAlso P.Y >= 0 Then
                                    ps(j) = ToStr(CellValue(P.X, P.Y))
                                End If
                                Formula = Formula & "*" & ps(j)
                            Next
                            ' Drops the leading "*" added on the first factor.
                            Formula = Formula.Substring(1)

                            dgvat = ToDbl(TinhBieuThuc(Formula))
                            Rng.Value = dgvat
                            DR("DGVAT") = Rng.ToStrX
                        Else
                            dgvat = ToDbl(Rng.Value)
                        End If
                        '--------------------------------------------
                        'Tạo range để tính đơn dgiá sau thuế a+b 
                        Rng = New Range
                        ' For RIndex 11 this writes "=F12+G12", the display formula for price
                        ' after tax.
                        Rng.Formula = "=Fz+Gz".Replace("z", (RIndex + 1))
                        dgst = gt + dgvat
                        Rng.Value = dgst
                        DR("DGST") = Rng.ToStrX
                        '==============================================
                        'Tạo Range để tính thành tiền
                        'tính toán như vậy thì toán sẽ chuẩn hơn
                        Rng = New Range
                        Rng.Formula = "=Ez*Fz".Replace("z", (RIndex + 1))
                        Rng.Value = kl * gt
                        'Đưa ngược lại DR
                        DR("TTTT") = Rng.ToStrX
                        ' SUM_1, SUM_2 and SUM_3 add up item rows only. Header rows never
                        ' contribute, so amounts are not counted twice.
                        SUM_1 = SUM_1 + kl * gt
                        '-------------------------------------------
                        'Tạo Range để tính thành tiền VAT
                        Rng = New Range
                        Rng.Formula = "=Ez*Gz".Replace("z", (RIndex + 1))
                        Rng.Value = kl * dgvat
                        DR("TTVAT") = Rng.ToStrX
                        SUM_2 = SUM_2 + kl * dgvat
                        '----------------------------------
                        'Tạo Range để tính thành tiền sau thuế
                        Rng = New Range
                        Rng.Formula = "=Ez*Hz".Replace("z", (RIndex + 1))
                        Rng.Value = kl * dgst
                        DR("TTST") = Rng.ToStrX
                        SUM_3 = SUM_3 + kl * dgst


                    Case "SUM"
                        ' Stores a position within DRs, not a sheet row.
                        RowIndex_SUM = i
                        Exit Select
                    Case "@TT" 'Dòng này ko tìm giá trị viết bằng chữ 
                        '-> Chỗ "Viết bằng chữ viết chổ khác được hay không mới quan 
                        'trọng có là được
                        RowIndex_Chu = i
                End Select
            Next

            For i As Integer = 0 To DRs.Length - 1
                DR = DRs(i)
                RIndex = DR.Item("RowIndex")
                Nhom = DR.Item("Nhom")
                ' Second pass: each header row gets the sum of the row totals computed in the
                ' first pass for the rows beneath it.
                If Nhom = "TB" Then
                    Dim DVT As String = ""
                    Dim tenTB As String = ""
                    Rng = New Range(1, 1, ToStr(DR("DVTinh")))
                    DVT = Rng.Value
                    Rng = New Range(1, 1, ToStr(DR("TenTB")))
                    tenTB = Rng.Value
                    'Kiểm tra điều kiện, ko thì thế rồi khỏi tính, cứ tính là lỗi 
                    '=============================================
                    If String.IsNullOrEmpty(DVT) AndAlso Not String.IsNullOrEmpty(tenTB) Then


                        RowStr = RIndex
                        If RowStr.Length = 1 Then RowStr = "00" & RowStr
                        If RowStr.Length = 2 Then RowStr = "0" & RowStr
                        RowStr = RowStr & sp_iDataRow & RowToStr(DRs(i))
                        ' Header rows are added only in this pass, so in CPTBs they come after all
                        ' item rows from the first pass.
                        CPTBs.Add(RowStr)

                        Dim SumTTTT As Double = 0
                        Dim SumTTVAT As Double = 0
                        Dim SumTTST As Double = 0
                        Dim k As Integer = i + 1
                        Do
                            ' The scan stops at the next header or at the end of DRs. Every row in
                            ' between is included whatever its Nhom, including SUM and @TT rows
                            ' after the last header.
                            If k >= DRs.Length Then Exit Do
                            Rng = New Range(1, 1, ToStr(DRs(k)("DVTinh")))
                            DVT = Rng.Value
                            Rng = New Range(1, 1, ToStr(DRs(k)("TenTB")))
                            tenTB = Rng.Value
                            If String.IsNullOrEmpty(DVT) AndAlso Not String.IsNullOrEmpty(tenTB) Then
                                Exit Do
                            End If

                            Formula = ToStr(DRs(k)("TTTT"))
                            Rng = New Range(1, 1, Formula)
                            ' Empty cells are skipped, so a row without a total adds nothing.
                            If Rng.Value <> "" Then
                                SumTTTT = SumTTTT + Rng.Value
                            End If

                            Formula = ToStr(DRs(k)("TTVAT"))
                            Rng = New Range(1, 1, Formula)
                            If Rng.Value <> "" Then
                                SumTTVAT = SumTTVAT + Rng.Value
                            End If

                            Formula = ToStr(DRs(k)("TTST"))
                            Rng = New Range(1, 1, Formula)
                            If Rng.Value <> "" Then
                                SumTTST = SumTTST + Rng.Value
                            End If


                            k = k + 1

                        Loop

                        DR.Item("TTTT") = SumTTTT
                        DR.Item("TTVAT") = SumTTVAT
                        DR.Item("TTST") = SumTTST
                        ' Moves the loop past the rows just summed; after Next increments i, it
                        ' lands on the next header. Blank rows inside a group are therefore never
                        ' reached by the zeroing branch below.
                        i = k - 1

                    ElseIf String.IsNullOrEmpty(DVT) AndAlso String.IsNullOrEmpty(tenTB) Then
                        ' Rows with neither unit nor name get zero totals, but only when they are
                        ' outside any header's group.
                        DR.Item("TTTT") = 0
                        DR.Item("TTVAT") = 0
                        DR.Item("TTST") = 0
                    End If


                End If
            Next


            ' A SUM row at position 0 in DRs is not filled, because the test is greater than zero.
            If RowIndex_SUM > 0 Then


                DR = DRs(RowIndex_SUM)

                Rng = New Range
                ' The range runs from sheet row 12 to RowIndex, the row just above the SUM row.
                ' For a SUM row with RowIndex 20 this gives "=SUM(I12:I20)".
                Rng.Formula = "=SUM(I12:I" & DR.Item("RowIndex") & ")"
                Rng.Value = SUM_1
                DR.Item("TTTT") = Rng.ToStrX
                ' The cost totals on MyCT are updated only when a SUM row exists.
                MyCT.ChiPhiThietBiTruocThue = SUM_1


                Rng = New Range
                Rng.Formula = "=SUM(J12:J" & DR.Item("RowIndex") & ")"
                Rng.Value = SUM_2
                DR.Item("TTVAT") = Rng.ToStrX
                MyCT.ChiPhiThietBiThue = SUM_2

                Rng = New Range
                Rng.Formula = "=SUM(K12:K" & DR.Item("RowIndex") & ")"
                Rng.Value = SUM_3
                DR.Item("TTST") = Rng.ToStrX
                MyCT.ChiPhiThietBiSauThue = SUM_3
            End If
            '-------------------
            If RowIndex_Chu > 0 Then
                Rng = New Range
                ' The after-tax total is rounded to whole units before being spelled out, and the
                ' result is written into the STT column of the @TT row.
                Rng.Value = "Bẵng chữ: " & TienBangChu(mMath.Round(SUM_3, 0)) & " chẵn./."
                DRs(RowIndex_Chu).Item("STT") = Rng.ToStrX
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHCPTB.Cacl_Sheet")
        Finally
            If Not Me.THCPTB_FromTienLuong Then

                ' Entries are joined with sp_oDataRow, while fields inside each entry use
                ' sp_iDataRow.
                MyCT.Infos("CPTBs", "", True) = Join(CPTBs.ToArray, sp_oDataRow)
                DA.Changed = True
            End If

        End Try

    End Sub


    Private Function CalcColumn_KL(ByVal R() As DataRow) As Boolean

    End Function
    ''' <summary>
    ''' Shifts references to a row's own F cell inside DGVAT formulas by delta. This applies to
    ''' every row with RowIndex at or above FromRowIndex. For RIndex 14 and delta 2, "=F15*10%"
    ''' becomes "=F17*10%". References to other rows are left as they are.
    ''' </summary>
    Private Sub ChangeFormula_DGVAT(ByVal FromRowIndex As Integer, ByVal delta As Integer)
        Try
            'Nhất định phải thay đổi công thức cho đúng
            Dim DRs() As DataRow = _Data.Select("RowIndex>=" & FromRowIndex, "RowIndex")
            If Not DRs Is Nothing Then
                For i As Integer = 0 To DRs.Length - 1
                    Dim DR = DRs(i)

                    Dim RIndex As Integer = DR.Item("RowIndex")
                    Dim Rng = New Range(RIndex, 6, ToStr(DR("DGVAT"), ""))
                    Dim Formula = Rng.Formula.Trim
                    ' Plain values have no "=" and are left untouched.
                    If Formula.StartsWith("=") Then
                        Formula = Formula.Substring(1)

                        Dim A As String() = Split(Formula, "*")
                        ' A formula with no "*" is kept as is, so a lone "=F15" is not shifted by
                        ' this loop.
                        If A.Length > 1 Then
                            Formula = ""
                            For j As Integer = 0 To A.Length - 1
                                If A(j).Trim.StartsWith("F") Then
                                    A(j) = A(j).Trim
                                    ' Only an exact match on the row number after "F" is
                                    ' rewritten; "F150" does not match "F15".
                                    If A(j).Substring(1) = (RIndex + 1).ToString() Then
                                        A(j) = "F" & (RIndex + 1 + delta)

                                    End If

                                End If
                                Formula = Formula & "*" & A(j)
                            Next
                            Formula = Formula.Substring(1)
                        End If

                        ' Repeats the same shift for factors separated by " x ".
                        A = Split(Formula, " x ")
                        If A.Length > 1 Then
                            Formula = ""
                            For j As Integer = 0 To A.Length - 1
                                If A(j).Trim.StartsWith("F") Then
                                    A(j) = A(j).Trim
                                    If A(j).Substring(1) = (RIndex + 1).ToString Then
                                        A(j) = "F" & (RIndex + 1 + delta)
                                    End If

                                End If
                                Formula = Formula & " x " & A(j)

                            Next
                            ' Removes the leading " x " added before the first factor.
                            Formula = Formula.Substring(3)
                        End If

                        '========================
                        Rng.Formula = "=" & Formula
                        DR.Item("DGVAT") = Rng.ToStrX
                    End If

                Next
            End If

        Catch ex As Exception
            mEEr.Report(ex, "ChangeFormula_DGVAT")
        End Try

    End Sub
    ''' <summary>
    ''' Produces the State column followed by every column from ColIndex_STT through
    ''' ColIndex_MoreInfo. Each field is preceded by sp_iDataRow, and null cells become empty text.
    ''' Field order therefore follows column order.
    ''' </summary>
    Private Function RowToStr(ByVal DR As DataRow) As String
        Dim s As String = ToStr(DR(ColIndex_State), "")
        For i As Integer = ColIndex_STT To ColIndex_MoreInfo
            s = s & sp_iDataRow & ToStr(DR(i), "")
        Next
        Return s
    End Function

    Private Sub Panel1_MouseMove(sender As Object, e As Windows.Forms.MouseEventArgs)

    End Sub

    ''' <summary>
    ''' Keeps the editing box's alignment equal to that of the selected cell. When the alignment
    ''' changes with text selected, the caret moves to the end of the selection and the selection is
    ''' cleared. Any error is ignored.
    ''' </summary>
    Private Sub txt_Focus_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim K As TextBox = txt_Focus
            Dim A = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
            If Not A = K.TextAlign Then
                K.TextAlign = A
                If K.SelectionLength > 0 Then
                    K.SelectionStart += txt_Focus.SelectionLength
                    K.SelectionLength = 0
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Takes the last "*" factor of the row's DGVAT formula. When it is a percentage such as "10%",
    ''' that value is copied into column 36 of the matching '@' rows of every HangMuc's TLData.
    ''' Returns False only when the row is missing or an error is reported. No match still returns
    ''' True.
    ''' </summary>
    Private Function UpdateThueVAT(ByVal RowIndex As Integer) As Boolean
        Try
            Dim DR As DataRow = Me.DataRow(RowIndex)
            If DR Is Nothing Then Return False


            ' Rows whose DGVAT is not a formula are left alone.
            Dim Formula = New Range(ToStr(DR(ColIndex_DGVAT), "")).Formula
            If Not Formula = "" Then
                Dim A() As String = Split(Formula, "*")
                Formula = A(A.Length - 1)
                If Formula.EndsWith("%") AndAlso Checks.IsNumber(Formula) Then
                    Dim DGVAT As Double = ToDbl(Formula)
                    Dim TenTB As String = ToStr(DR("TenTB")).Trim
                    If Not TenTB = "" Then
                        Dim DVT As String = ToStr(DR("DVTinh")).Trim
                        For KK As Integer = 0 To MyCT.HangMucs.Count - 1
                            Try
                                'tìm TB có trong Tiền lương /thì mới biết DGVAT để mà tìm 
                                Dim DRs() As DataRow = MyCT.HangMucs(KK).TLData.Data.Select("(MSCV='@')AND(TenCV='" & TenTB.Replace("'", "''") & "')AND(DVTinh='" & DVT.Replace("'", "''") & "')", "RowIndex")
                                If Not DRs Is Nothing Then
                                    If DRs.Length > 0 Then
                                        For i As Integer = 0 To DRs.Length - 1
                                            DRs(i).Item(36) = DGVAT '36 TT TB
                                        Next
                                    Else
                                        ' Fallback when no row matches exactly: compares names
                                        ' after trimming, replacing tabs and collapsing one level
                                        ' of double spaces. Three spaces become two, not one.
                                        DRs = MyCT.HangMucs(KK).TLData.Data.Select("(MSCV='@')", "RowIndex")
                                        If DRs.Length > 0 Then
                                            For i As Integer = 0 To DRs.Length - 1
                                                'Bảng chữ bị lỗi................................................................................
                                                Dim ccDVT As String = ToStr(DRs(i)("DVTinh")).Trim()
                                                Dim TT = ToStr(DRs(i)("TenCV")).Trim().Replace("  ", " ").Replace(vbTab, " ")
                                                Dim tt0 = TenTB.Replace("  ", " ").Replace(vbTab, " ")
                                                If DVT = ccDVT AndAlso TT = tt0 Then
                                                    DRs(i).Item(36) = DGVAT '36 TT TB
                                                End If

                                            Next
                                        End If

                                    End If
                                End If
                            Catch ex As Exception

                            End Try

                        Next
                    End If

                End If
            End If

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTHCPTB.UpdateThueVAT")
            Return False
        End Try
    End Function

    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' Handlers receive a description of the selected range, its data row and its column index.
    ''' </summary>
    Friend Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal ColumnIndex As Integer)

End Class
