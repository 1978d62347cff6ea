' Keeps a datasheet of estimate rows in step with their cell values and formulas. Number text is
' normalized and cell formulas are evaluated into values. Group header rows (MSCV 'Ñ') get sum
' formulas and totals, detail rows get a quantity from their description or from the product of
' columns G to K, and work rows are refilled with names, units and unit prices from a price
' collection. Rows live in _Data and are reached by RowIndex, while the Cells grid of Range
' objects and the NotOKCells table of unresolved addresses serve formula evaluation, and
' CalcColumn writes each evaluated value into both the row and Cells. Group totals are rebuilt
' from the deepest STT level upward, and text holding both a value and a formula joins them with
' sp_iCell.
Imports MiraLio.ZendariaMath
Imports RenreDex.Zendaria.ZendariaData

Imports SpreadsheetGear

Imports MiraLio
Imports RenreDex.Zendaria.WelroVan
Imports MiraLio.StringFunctions
Imports BrameNix
Imports BrameNix.mEnums
Imports BrameNix.ConstDefinition

Imports System.Math

Namespace Zendaria.WelroVan
Partial Public Class cTLData

    ''' <summary>
    ''' Excel Cells dành cho các công việc liên quan đến việc đưa dữ liệu vào.
    ''' </summary>
    <NonSerialized()> _
    Dim Cells(,) As MiraLio.WelroVan.Range

    ''' <summary>
    ''' Chứa các Cells không hợp lệ đang được đặt trên cấu trúc hiển thị
    ''' </summary>
    Dim NotOKCells As Hashtable

    ''' <summary>
    ''' Sửa công thức excel đúng datasheet.
    ''' </summary>
    ''' <param name="Formula">cthức bắt đầu = hoặc ko = đều được</param>
    ''' <returns>cthức với tất cả dấu chấm và dấu phẩy ở Phép chia được sửa
    ''' thành dấu chấm.</returns>
    ''' <remarks>- chấp nhận toán kiểu="3+4-5*6/7" lẫn kiểu ="3*4+5"...
    ''' - Mở rộng không hạn chế độ dài chuỗi toán.</remarks>
    Private Function FixFormula(ByVal Formula As String) As String
        Formula = Formula.Trim()
        ' Each operand passed back in by the recursive calls below goes through these same steps,
        ' so an empty operand comes back empty.
        If Formula = "" Then Return Formula

        ' The '=' is dropped and not put back, so the result never starts with '='; CalcColumn
        ' passes this form straight to EvaluateExpression.
        If Formula.StartsWith("=") Then
            Formula = Formula.Substring(1)
        End If

        Formula = Formula.Trim()
        If Formula = "" Then Return Formula

        ''Kiểm tra xem ở đầu của Formula có dấu mở ngoặc hay ko
        ''Mà đứng sau mở ngoặc là một con số có giá trị
        If Formula.StartsWith("(") And IsNumber(Formula.Substring(1)) Then

            ' An opening bracket right before a number is kept while the number is fixed on its
            ' own, which lets a piece such as '(2' from splitting '(2+3)' reach the number rules.
            Return "(" & FixFormula(Formula.Substring(1))
        End If

        ''Tương tự bên trên, nhưng đối với dấu đóng ngoặc cuối Formula
        If Formula.EndsWith(")") And IsNumber(Formula.Substring(0, Formula.Length - 1)) Then
            ' Same for a closing bracket after a number, such as the '3)' piece of that split.
            Return FixFormula(Formula.Substring(0, Formula.Length - 1)) & ")"
        End If

        ''Trường hợp cthức nhân tế bào với số thập phân
        ''ở dạng "123A.42*4.2" dấu nhân là *
        Formula = Formula.Replace(".*", "*")
        ' A dot left right before an operator is dropped, so '12.+3' becomes '12+3' before any
        ' number test.
        Formula = Formula.Replace("./", "/")
        Formula = Formula.Replace(".+", "+")
        Formula = Formula.Replace(".-", "-")


        ' A single comma in an otherwise valid number is read as the decimal mark and the value
        ' returned at once, e.g. '3,5' gives 3.5; a dot as well, a second comma or a non-number
        ' goes to the separator rules at the label.
        If Formula.Contains(",") Then
            If Formula.Contains(".") OrElse (
            (Formula.Length - Formula.Replace(",", "").Length) <> 1) _
            OrElse (Not IsNumber(Formula.Replace(",", "."))) Then
                ''KO CHẤP NHẬN TRƯƠNG HỢP LÀ CĐỔI " , " = " . " >> XUỐNG DƯỚI XỬ LÝ
                GoTo KO_CHAP_NHAN_COMMA_DOT
            Else
                ' chấp nhận trường hợp là cđổi " , " = " . " >> CHẤM DỨT!!
                Return ToDbl(Formula.Replace(",", "."), 0)
            End If
        ElseIf Formula.Contains(".") Then
            ' With no comma and exactly one dot, a valid number such as '3.5' is returned with the
            ' dot as the decimal mark.
            If (Not Formula.Contains(",")) _
            AndAlso ((Formula.Length - Formula.Replace(".", "").Length) = 1) _
            AndAlso (IsNumber(Formula)) Then

                ' The Double from ToDbl is returned as the function's String result.
                Return ToDbl(Formula, 0)
            End If
        End If

' Reached by the jump above or by falling through; text that is a number once every dot and comma
' is removed takes the separator rules, anything else goes on to operator splitting.
KO_CHAP_NHAN_COMMA_DOT:
        ''Bắt đầu xem Formula có được đổi dấu chấm và phẩy ko
        ''Nếu được thì ở đây Formula đã chuyển đổi
        If IsNumber(Formula.Replace(".", "").Replace(",", "")) Then

            ''Chuyển đổi rồi. Trả kết quả về.
            ''Nếu dấu , và . xuất hiện hơn 2 lần thì chắc chẳn là dấu ngăn cách
            ''này đó, KO phải là dấu thập phân
            If (Formula.Length - Formula.Replace(".", "").Length) >= 2 Then
                ' Two or more dots are thousands separators, so they are dropped and a comma
                ' becomes the decimal mark: '1.234.567,8' gives 1234567.8.
                Formula = Formula.Replace(".", "")
                Formula = Formula.Replace(",", ".")
            ElseIf (Formula.Length - Formula.Replace(",", "").Length) >= 2 Then
                ' Two or more commas are thousands separators and are dropped, leaving a dot as
                ' the decimal mark: '2,000,000.001' gives 2000000.001.
                Formula = Formula.Replace(",", "")
            ElseIf Formula.Contains(".") And Formula.Contains(",") Then
                ' Only one dot and one comma remain here; whichever comes later is taken as the
                ' decimal mark.
                Dim v1 As Integer = Formula.IndexOf(".")
                Dim v2 As Integer = Formula.IndexOf(",")
                ' '1,234.5' has the dot later, so the comma is dropped; '1.234,5' has the comma
                ' later, so the dot is dropped and the comma becomes a dot. Both give 1234.5.
                If v1 > v2 Then
                    ''dạng "2,000,000.001"
                    Formula = Formula.Replace(",", "")
                Else
                    ''dạng "2.000.000,001"
                    Formula = Formula.Replace(".", "")
                    Formula = Formula.Replace(",", ".")
                End If
            End If

            ' Every shape that reaches this point ends as a Double.
            Return ToDbl(Formula, 0)
        End If

        ' Not a plain number: the text is split at each operator and every operand is fixed
        ' recursively, so '1.234,5+2,5' is rebuilt from the terms 1234.5 and 2.5.
        Dim spls() As String
        ''Kt cthức cộng
        spls = Split(Formula, "+")
        ' Splits run in the order +, -, *, / on the text rebuilt by the previous split; fixing an
        ' operand that is already a number again keeps its value.
        If spls.Length > 1 Then
            Formula = FixFormula(spls(0))
            For c = 1 To spls.Length - 1
                Formula &= "+" & FixFormula(spls(c))
            Next
        End If

        ''Kt cthức trừ
        spls = Split(Formula, "-")
        ' A leading minus gives an empty first part that comes back empty, so '-M5' stays '-M5'.
        If spls.Length > 1 Then
            Formula = FixFormula(spls(0))
            For c = 1 To spls.Length - 1
                Formula &= "-" & FixFormula(spls(c))
            Next
        End If

        ''Kt cthức nhân
        spls = Split(Formula, "*")
        If spls.Length > 1 Then
            Formula = FixFormula(spls(0))
            For c = 1 To spls.Length - 1
                Formula &= "*" & FixFormula(spls(c))
            Next
        End If

        ''Kt cthức chia
        spls = Split(Formula, "/")
        If spls.Length > 1 Then
            Formula = FixFormula(spls(0))
            For c = 1 To spls.Length - 1
                Formula &= "/" & FixFormula(spls(c))
            Next
        End If

        ''Hết. Trả về Formula đã FIX
        Return Formula
    End Function
    ''' <summary>
    ''' Tính toán ở 1 cột cho các cells có chứa công thức và bắt đầu =
    ''' </summary>
    ''' <param name="ColumnIndex">Cột tính theo excel bắt đầu = 1</param>
    ''' <remarks>- Đối với cột {17,18,19,20} thì gọi hàm chuyên biệt.
    ''' - Làm xong thì refresh Cells sang _Data liền.</remarks>
    Private Sub CalcColumn(ByVal ColumnIndex As Integer)
        ' Columns 17 to 20 go to TinhLaiGT with the matching price type and -1. None of the
        ' generic evaluation below runs for them.
        Select Case ColumnIndex
            Case 17
                TinhLaiGT(LoaiDGEnum.DGVL, -1)
                Exit Sub
            Case 18
                TinhLaiGT(LoaiDGEnum.DGNC, -1)
                Exit Sub

            Case 19
                TinhLaiGT(LoaiDGEnum.DGM, -1)
                Exit Sub

            Case 20
                TinhLaiGT(LoaiDGEnum.DGVLp, -1)
                Exit Sub
        End Select

        ''Tính toán đối với các cột còn lại
        Dim v As Integer
        ' Rows go from 0 to LastRowIndex but stop at the last row Cells holds, so rows beyond the
        ' grid are not evaluated.
        Dim lastRow As Integer = LastRowIndex
        Dim Addr As List(Of String)
        Dim strv As String
        Addr = New List(Of String)
        For v = 0 To lastRow

            If v > Cells.GetUpperBound(0) Then Exit For

            Dim curRange As MiraLio.WelroVan.Range = Cells(v, ColumnIndex)
            ' Missing cells, empty ones and plain values without a leading '=' keep their current
            ' value.
            If curRange Is Nothing Then Continue For
            strv = curRange.Formula
            If strv = "" Then Continue For
            If Not strv.StartsWith("=") Then Continue For

            ' The formula is normalized before EvaluateExpression gets it together with the whole
            ' Cells grid.
            strv = FixFormula(strv)

            strv = EvaluateExpression(strv, Cells)

            ' Only a numeric result is used; any other result leaves the cell and its NotOKCells
            ' entry as they were, so a column 12 cell can still be resolved by the second pass
            ' below.
            If IsNumber(strv) Then

                ' The cell is marked valid, gets its value, and the same Range is written as text
                ' into the row and back into Cells so the datasheet and the grid agree.
                curRange.Description = "ValueOK"

                ' A comma in the result is turned into a dot before ToDbl reads it.
                strv = strv.Replace(",", ".")
                curRange.Value = ToDbl(strv, 0)

                ''Cập nhật xuống datasheet
                Me(curRange.RowIndex)(curRange.ColumnIndex) = curRange.ToStrX

                ''Cập nhật vào Cells
                Cells(curRange.RowIndex, curRange.ColumnIndex) = curRange

                ''Loại bỏ khỏi NotOKCells
                NotOKCells.Remove(curRange.Address(False))
            End If
        Next

        ''---
        ''xoay vòng trong NotOKCells, chỉ đối với cột KL
        ''---
        If ColumnIndex = 12 Then
            ' Column 12 gets a second pass over the addresses still in NotOKCells, so a cell whose
            ' formula needs a value the first pass has just set can now evaluate.
            If NotOKCells IsNot Nothing Then
                If NotOKCells.Count > 0 Then
                    Dim AddrInNots() As String
                    ReDim AddrInNots(NotOKCells.Count - 1)
                    ' The keys are copied out first because the loop removes entries from
                    ' NotOKCells, which a Hashtable does not allow while its Keys are being
                    ' enumerated.
                    NotOKCells.Keys.CopyTo(AddrInNots, 0)

                    ' Only addresses containing 'M' are kept, compared without regard to case.
                    AddrInNots = Filter(AddrInNots, "M", True, CompareMethod.Text)
                    If AddrInNots.Length > 0 Then
                        ' The sort is by text, so 'M10' comes before 'M2'; a cell needing one
                        ' sorted after it stays unresolved in this pass.
                        Array.Sort(AddrInNots)

                        Dim curRange As MiraLio.WelroVan.Range
                        Dim curAddress As String

                        For Each s$ In AddrInNots
                            ' GetCellRowCol gives the row in X and the column in Y; only a row
                            ' above 0 and a column of 0 or more are looked up.
                            Dim p As Point = GetCellRowCol(s)
                            If p.X > 0 AndAlso p.Y >= 0 Then
                                curRange = Cells(p.X, p.Y)

                                curAddress = curRange.Formula
                                If curAddress = "" Then Continue For
                                If Not curAddress.StartsWith("=") Then Continue For

                                curAddress = FixFormula(curAddress)

                                curAddress = EvaluateExpression(curAddress, Cells)

                                If IsNumber(curAddress) Then
                                    curRange.Description = "ValueOK"

                                    curAddress = curAddress.Replace(",", ".")
                                    curRange.Value = ToDbl(curAddress, 0)

                                    ''Cập nhật xuống datasheet
                                    Me(curRange.RowIndex)(curRange.ColumnIndex) = curRange.ToStrX

                                    ''Cập nhật vào Cells
                                    Cells(curRange.RowIndex, curRange.ColumnIndex) = curRange

                                    ''Loại bỏ khỏi NotOKCells
                                    NotOKCells.Remove(curRange.Address(False))
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Lấy tất cả địa chỉ dạng "M" & I &...
    ''' </summary>
    ''' <param name="fxcv">Công thức đang xét</param>
    ''' <remarks>Chỉ tìm địa chỉ đơn thuần,KO kèm vơi các hàm</remarks>
    Private Sub GetKLLinkToCells(ByVal fxcv As String, ByRef Re As List(Of String))
        ' Any exception is swallowed, and Re keeps whatever was added before it.
        Try
            fxcv = fxcv.Trim()
            If fxcv = "" Then Exit Sub
            ' A whole term of 'M' and an integer, such as 'M12', is added once; a repeat falls
            ' through and, having no separators, adds nothing.
            If StartsWith(fxcv, "M") AndAlso
                IsInt(fxcv.Substring(1)) AndAlso
                Not Re.Contains(fxcv) Then

                Re.Add(fxcv)
                Return

            End If

            Dim c$
            Dim chs$

            ' ' x ' used as multiplication is read as '*' before splitting.
            fxcv = fxcv.Replace(" x ", "*")
            chs = "+-*/()[]{}\"

            Dim spls() As String
            Dim i As Integer
            ' Only the first separator found in chs order splits the text, and the recursion
            ' handles the rest: 'M5*(M6+2)' splits at '+' into 'M5*(M6' and '2)', and further
            ' splits yield 'M5' and 'M6'.
            For i = 0 To chs.Length - 1
                c = chs(i).ToString
                spls = Split(fxcv, c)
                If spls.Length >= 2 Then

                    For j% = 0 To spls.Length - 1
                        GetKLLinkToCells(spls(j), Re)
                    Next

                    Exit Sub
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Đặt lại công thức cột O-P
    ''' </summary>
    ''' <returns>Trả về false nếu:
    ''' - KO còn tác vụ nào
    ''' - Xãy ra ngoại lệ.</returns>
    Private Function DatLaiCongThucTongNhom_All() As Boolean
        Try
            ' Group headers are the rows with MSCV 'Ñ', in row order; with none, False comes back.
            Dim drs() As DataRow _
                = _Data.Select("(MSCV='Ñ')", "RowIndex")

            If drs.Length = 0 Then Return False

            Dim max_lv% = 0
            Dim i%
            For i = 0 To drs.Length - 1
                ' The highest STT among them is the deepest nesting level.
                max_lv = Max(max_lv, ToDbl(drs(i)("STT"), 0))
            Next

            ' Levels run from deepest to 0 so a nested group's columns 17 to 20 are current before
            ' its parent sums them; the loop leaves at level 0, so headers with negative STT are
            ' never processed.
            For lv = max_lv To -1 Step -1
                For i = 0 To drs.Length - 1
                    If ToDbl(drs(i)("STT"), 0) = lv Then
                        DatLaiCongThucTongNhom(drs(i))
                    End If
                Next

                If lv = 0 Then Exit For

            Next

            Return True

        Catch ex As Exception
            ' After the report the function ends without a Return and so gives False.
            mEEr.Report(ex, "DatLaiCongThucTongNhom_All", "", Nothing)
        End Try
    End Function

    Private Function DatLaiCongThucTongNhom(ByVal Drn As DataRow) As Boolean
        Try
            ' STT is the group's level; an unreadable one becomes -1 and the header is skipped.
            Dim lv% = ToDbl(Drn("STT"), -1)
            If lv < 0 Then Return False

            Dim Row0% = Drn("RowIndex")
            ' The group spans from its own row to the RowIndex stored in its DVTinh column, which
            ' must lie below it.
            Dim Row1% = ToInt(Drn("DVTinh"),
                                 0)
            If Row1 <= Row0 Then Return False

            ' Only rows strictly after the header up to and including the end row, in row order.
            Dim drs() As DataRow _
                = _Data.Select("(RowIndex>" & Row0 & ")AND(RowIndex<=" & Row1 & ")",
                               "RowIndex")
            If drs.Length = 0 Then Return False

            Dim s17 As Double = 0
            Dim s18 As Double = 0
            Dim s19 As Double = 0
            Dim s20 As Double = 0
            Dim dr As DataRow

            ' inBlock is set while walking a nested group's rows, Ctt holds that group's end row,
            ' and hasCC records that a nested group was met.
            Dim inBlock As Boolean = False
            Dim hasCC As Boolean = False

            'Trị có thể đã bao gồm ctcv. True=phải rào lại.

            Dim Ctt As Integer = -1

            Dim i%
            Dim strf$ = ""
            Dim lvn%
            For i = 0 To drs.Length - 1
                dr = drs(i)
                lvn = ToInt(dr("STT"), 0)
                ' Rows with a negative STT are left out; an unreadable STT reads as 0 and counts.
                If lvn >= 0 Then
                    ' Inside a nested group every row is skipped, its end row included; the row
                    ' after that is the first counted again.
                    If inBlock Then

                        '' vòng tiếp cho đợt tiếp.
                        If dr("RowIndex") >= Ctt Then _
                            inBlock = False
                    Else

                        '' Bây giờ mới là giá trị mà ta đang tìm kiếm.
                        '' vòng tiếp cho tới dòng kết thúc ct con.

                        '' Thêm công thức.
                        If ToStr(dr("MSCV"), "") = "Ñ" Then
                            ' A nested header is counted as a whole, with its own totals and row
                            ' term, and its rows up to Ctt are then skipped so nothing is added
                            ' twice.
                            hasCC = True
                            inBlock = True
                            Ctt = ToInt(dr("DVTinh"), 0)
                        End If

                        ' Each counted row adds its columns 17 to 20 and a '+[col]n' term, n being
                        ' its 1-based sheet row RowIndex + 1.
                        s17 += ToDbl(dr(17), 0)
                        s18 += ToDbl(dr(18), 0)
                        s19 += ToDbl(dr(19), 0)
                        s20 += ToDbl(dr(20), 0)
                        strf += "+[col]" & dr("RowIndex") + 1
                    End If
                End If
            Next

            'Công thức sum theo kiểu đơn giản ở hasCC=True.

            If Not hasCC Then
                ' With no nested group, the formula sums the span for rows whose column B is above
                ' 0: Row0 = 4 and Row1 = 9 give '=SUMIF(B6:B10;">0";[col]6:[col]10)'.
                strf = "=SUMIF(Bz1:Bz2;"">0"";[col]z1:[col]z2)"

                strf = strf.Replace("z1", Row0 + 2)
                strf = strf.Replace("z2", Row1 + 1)
            Else
                ' With nested groups the listed terms are used: a header at 4 ending at 12, with a
                ' nested group at 6 ending at 9, counts rows 5, 6, 10, 11 and 12 and gives
                ' '=[col]6+[col]7+[col]11+[col]12+[col]13'.
                If strf.StartsWith("+") Then strf = strf.Substring(1)
                If Not strf.StartsWith("=") Then strf = "=" & strf
            End If

            ' The pattern goes into columns 13 to 16 with [col] as R, S, T and U, the Excel
            ' letters of zero-based columns 17 to 20, where the sums computed here are stored.
            Drn(13) = strf.Replace("[col]", "R")
            Drn(14) = strf.Replace("[col]", "S")
            Drn(15) = strf.Replace("[col]", "T")
            Drn(16) = strf.Replace("[col]", "U")

            Drn(17) = s17
            Drn(18) = s18
            Drn(19) = s19
            Drn(20) = s20

        Catch ex As Exception
            mEEr.Report(ex, "DatLaiCongThucTongNhom", "", Nothing)
        End Try
    End Function

    Public Function ProductDaiRongCao(ByVal R As DataRow, Optional ByRef BieuThuc As String = "") As Double
        Try
            ' KQ starts at 1 for the product and is set to 0 at the end if no column gave a
            ' factor.
            Dim KQ As Double = 1
            Dim CoCongThuc As Boolean
            Dim CoGiaTri As Boolean = False
            BieuThuc = ""
            Dim SoLe = AppMain.MyCT.Round_DGKL
            Dim strf As String
            Dim GiaTri As Double
            Dim o As MiraLio.WelroVan.Range
            ' Columns 6 to 10 are G to K, the range of the PRODUCT formula RefreshRow writes.
            For i As Integer = 6 To 10
                CoCongThuc = False
                o = New MiraLio.WelroVan.Range(ToStr(R(i), ""))
                GiaTri = ToDbl(o.Value, 0)
                strf = o.Formula
                If strf <> "" Then
                    CoCongThuc = True
                    If strf.StartsWith("=") Then
                        strf = strf.Substring(1)
                    End If
                Else
                    ' With no formula, the value itself is the term's text.
                    strf = GiaTri
                End If

                ' A column takes part when its value is non-zero or it has a formula, so a formula
                ' worth 0 makes the product 0 while an empty column is skipped.
                If GiaTri <> 0 Or CoCongThuc Then
                    KQ *= GiaTri
                    CoGiaTri = True
                    ' Terms naming cells show their value, others their own formula, bracketed
                    ' where needed so '*' keeps its meaning: G = 2, H empty and I = '=3+1' worth 4
                    ' give 8 and '2*(3+1)'.
                    If HasCellAddrInFormula(strf) Then
                        BieuThuc = BieuThuc & "*" & o.Value
                    Else
                        BieuThuc = BieuThuc & "*" & ThemNgoacNeuCan(strf)
                    End If
                End If
            Next

            If BieuThuc <> "" Then
                ' Drops the '*' in front of the first term.
                BieuThuc = BieuThuc.Substring(1)
            End If

            If Not CoGiaTri Then
                KQ = 0
            End If

            Return KQ
        Catch ex As Exception
            ' On error the caller gets 0 and BieuThuc keeps what was built so far.
            mEEr.Report(ex, "cTLData.ProductDaiRongCao(DataRow)", "", Nothing)
            Return 0
        End Try
    End Function

    Private Function HasCellAddrInFormula(ByVal Formula As String) As Boolean
        If Formula = "" Then Return False
        ' Empty text and '0' never count as holding an address.
        If Formula = "0" Then Return False

        If Formula(0) = "=" Then
            Formula = Formula.Substring(1)
        End If

        If IsNumber(Formula) Then Return False

        ' Other text is evaluated with commas read as dots; a numeric result means plain
        ' arithmetic, and any other result type is taken as a formula that names cells.
        Dim TenKieu As String = mMath.TinhBieuThuc(Formula.Replace(",", ".")).GetType().Name
        If TenKieu = "Double" OrElse TenKieu = "Integer" OrElse TenKieu = "Int32" OrElse TenKieu = "Single" Then
            Return False
        End If

        Return True
    End Function

    Private Function ThemNgoacNeuCan(ByVal formula As String) As String
        ' Brackets are added only when '+' or '-' stands outside all brackets, tracked by depth:
        ' '3+1' and '-5' become '(3+1)' and '(-5)', while '(3+1)*2' is unchanged.
        If formula.Contains("+") Or formula.Contains("-") Then
            Dim CapNgoac As Integer = 0
            For i As Integer = 0 To formula.Length - 1
                Select Case formula(i)
                    Case "("c
                        CapNgoac += 1
                    Case ")"c
                        CapNgoac -= 1
                    Case "+"c, "-"c
                        If CapNgoac = 0 Then
                            Return "(" & formula & ")"
                        End If
                End Select
            Next
        End If

        Return formula
    End Function

    Public Function RefreshRow(ByRef R As DataRow, Optional ByVal CoDatLaiCongThucSUMKhoiLuong As Boolean = True) As Boolean
        Try
            If R Is Nothing Then Return False

            Dim iRow As Integer = R("RowIndex")
            ' A missing row or a negative RowIndex gives False.
            If iRow < 0 Then Return False

            Dim MSCV As String = Trim(ToStr(R("MSCV"), ""))
            ' A group header only needs the groups' last rows reset and returns without the SUM
            ' step below.
            If MSCV = "Ñ" Then
                ResetGroupsLastRow()
                Return True
            End If

            ' A row with no code is a detail line: its KLPhu comes from the description in column
            ' 3 when cDienGiaiKL finds a quantity there, else from the product of G to K.
            If MSCV = "" Then
                Dim DienGiai As String = ToStr(R(3), "")
                Dim KLPhu As Double = 0
                Dim DGKL As cDienGiaiKL
                If DienGiai <> "" Then
                    DGKL = New cDienGiaiKL(DienGiai)
                    If DGKL.CoDGKL Then
                        KLPhu = DGKL.GiaTri
                    End If
                End If

                R("KLPhu") = KLPhu

                If KLPhu = 0 Then
                    KLPhu = ProductDaiRongCao(R)
                    ' The product case stores the value, sp_iCell and '=PRODUCT(Gz:Kz)' with z the
                    ' 1-based row, so row index 9 gives '=PRODUCT(G10:K10)'.
                    R("KLPhu") = KLPhu & sp_iCell & "=PRODUCT(Gz:Kz)".Replace("z", CStr(iRow + 1))
                End If

                ' Columns 12 to 20 of a detail line are zeroed.
                For i As Integer = 12 To 20
                    R(i) = 0
                Next
            End If

            ' Detail rows and rows with any other code besides 'Ñ' reach this step unless the
            ' caller passes False.
            If CoDatLaiCongThucSUMKhoiLuong Then
                DatLaiCongThucSUMKhoiLuong(iRow, True, False)
            End If

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.RefreshRow(DataRow)", "", Nothing)
            Return False
        End Try
    End Function

    Public Function RefreshRow(ByVal RowIndex As Integer, Optional ByVal CoDatLaiCongThucSUMKhoiLuong As Boolean = True) As Boolean
        Try
            ' Looks the row up by index and delegates; a failed lookup is reported and gives
            ' False.
            Return RefreshRow(Me(RowIndex), CoDatLaiCongThucSUMKhoiLuong)
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.RefreshRow", "", Nothing)
            Return False
        End Try
    End Function

    Public Function TraLaiDG(ByVal FromRowIndex As Integer, ByVal ToRowIndex As Integer,
                             Optional ByVal CoTraLai_TenCV As Boolean = True,
                             Optional ByVal CoTraLai_DVTinh As Boolean = True,
                             Optional ByVal CoTraLai_DGVL As Boolean = True,
                             Optional ByVal CoTraLai_DGVLp As Boolean = True,
                             Optional ByVal CoTraLai_DGNC As Boolean = True,
                             Optional ByVal CoTraLai_DGM As Boolean = True) As Boolean
        Try
            ' Rows in the range, both ends included, whose code is set and is neither '#' nor 'Ñ',
            ' in row order.
            Dim drs() As DataRow _
                = _Data.Select("(RowIndex>=" & FromRowIndex & ")AND(RowIndex<=" & ToRowIndex & ")AND(MSCV<>'')AND(MSCV<>'#')AND(MSCV<>'Ñ')",
                               "RowIndex")
            If drs Is Nothing Then Return False
            If drs.Length = 0 Then Return False

            Dim iRow As Integer
            Dim MSCV As String
            Dim KL, DG As Double
            For i As Integer = 0 To drs.Length - 1
                With drs(i)
                    MSCV = ToStr(.Item("MSCV"), "")
                    ' Codes equal to 'TT' in any case are skipped, and so are codes the price
                    ' collection does not return, which leave the row untouched.
                    If MSCV <> "" AndAlso MSCV.ToUpper() <> "TT" Then
                        Dim CV As ElriNia.CongViec = DGCollection.DGCollect.getDonGias(MSCV)
                        If CV IsNot Nothing Then
                            iRow = CInt(ToStr(.Item("RowIndex"), ""))

                            If CoTraLai_TenCV Then
                                .Item(3) = CV.TenCV
                            End If

                            If CoTraLai_DVTinh Then
                                .Item(4) = CV.DVTinh
                            End If

                            If CoTraLai_DGVL Then
                                ' A blank or non-number quantity counts as 0.
                                KL = ToDbl(.Item(21), 0)
                                DG = ToDbl(CV.DGVL, 0)
                                ' Each price column gets value, sp_iCell and price times the row's
                                ' quantity cell: quantity 5 and price 1200 at row index 9 give
                                ' 6000 and '=1200*V10'.
                                .Item(13) = KL * DG & sp_iCell & "=" & DG & "*V" & (iRow + 1)
                            End If

                            If CoTraLai_DGVLp Then
                                ' DGVLp uses the same quantity column V (21) as DGVL.
                                KL = ToDbl(.Item(21), 0)
                                DG = ToDbl(CV.DGVLp, 0)
                                .Item(14) = KL * DG & sp_iCell & "=" & DG & "*V" & (iRow + 1)
                            End If

                            If CoTraLai_DGNC Then
                                ' Labour multiplies column W (22), machines column X (23).
                                KL = ToDbl(.Item(22), 0)
                                DG = ToDbl(CV.DGNC, 0)
                                .Item(15) = KL * DG & sp_iCell & "=" & DG & "*W" & (iRow + 1)
                            End If

                            If CoTraLai_DGM Then
                                KL = ToDbl(.Item(23), 0)
                                DG = ToDbl(CV.DGM, 0)
                                .Item(16) = KL * DG & sp_iCell & "=" & DG & "*X" & (iRow + 1)
                            End If

                            If CoTraLai_DGVL Or CoTraLai_DGVLp Or CoTraLai_DGNC Or CoTraLai_DGM Then
                                ' Whenever any price is refilled, all four go together into column
                                ' 28, joined by ';'.
                                .Item(28) = CV.DGVL & ";" & CV.DGVLp & ";" & CV.DGNC & ";" & CV.DGM
                            End If

                            ' Column 27 takes TenDG for every matched row, whatever the flags.
                            .Item(27) = CV.TenDG
                        End If
                    End If
                End With
            Next

            ' The sheet is recalculated once, after every row is written.
            CalcSheet(-1)

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.TraLaiDG", "", Nothing)
            Return False
        End Try
    End Function

    Public Function TraLaiDG_All(ByVal TraLai_TenCV As Boolean, ByVal TraLai_DVTinh As Boolean, ByVal CoTraLaiDG As Boolean) As Boolean
        Try
            ' The one price flag is passed for all four price types over the whole sheet.
            Return TraLaiDG(0, LastRowIndex, TraLai_TenCV, TraLai_DVTinh, CoTraLaiDG, CoTraLaiDG, CoTraLaiDG, CoTraLaiDG)
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.TraLaiDG_All", "", Nothing)
            Return False
        End Try
    End Function

    Public Function TraLaiDM(ByVal FromRowIndex As Integer, ByVal ToRowIndex As Integer,
                             Optional ByVal PC As PCVuaEnum = PCVuaEnum.Complex,
                             Optional ByVal GiaTBs As Hashtable = Nothing) As Boolean
        Try
            ' Same row filter as TraLaiDG.
            Dim drs() As DataRow _
                = _Data.Select("(RowIndex>=" & FromRowIndex & ")AND(RowIndex<=" & ToRowIndex & ")AND(MSCV<>'#')AND(MSCV<>'')AND(MSCV<>'Ñ')",
                               "RowIndex")
            If drs Is Nothing OrElse drs.Length = 0 Then Return False

            Dim MSCV As String
            Dim HPCV As cHPCV
            For i As Integer = 0 To drs.Length - 1
                MSCV = ToStr(drs(i)("MSCV"), "")
                If MSCV <> "" AndAlso MSCV.ToUpper() <> "TT" Then
                    Dim HPCVCu As New cHPCV(CStr(drs(i)(31)))
                    HPCVCu.GiaVTs()

                    ' Column 31 is rebuilt from the code, the price collection and GiaTBs and
                    ' written back only when FromMSDM succeeds; True comes back even if no row
                    ' changed.
                    HPCV = New cHPCV(CStr(drs(i)(31)))
                    If HPCV.FromMSDM(MSCV, DGCollection.DGCollect, GiaTBs) Then
                        drs(i)(31) = HPCV.ToStrX()
                    End If
                End If
            Next

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.TraLaiDM", "", Nothing)
            Return False
        End Try
    End Function

    Public Function TraLaiDM_All(Optional ByVal PC As PCVuaEnum = PCVuaEnum.Complex,
                                 Optional ByVal GiaTBs As Hashtable = Nothing) As Boolean
        ' Covers rows 0 to LastRowIndex.
        Return TraLaiDM(0, LastRowIndex, PC, GiaTBs)
    End Function
End Class
End Namespace
