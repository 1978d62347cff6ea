' Keeps a cost-estimate table in the DataTable _Data in order: it clears cells, finds the previous
' work row, sizes columns, renumbers STT, and rebuilds the quantity formulas in column 11. MSCV
' drives almost every rule. Rows with an empty MSCV are description rows. An MSCV of "Ñ" or one
' starting with "*", "#", "@", "%" or "!" marks a group or special row. Anything else is a work
' row. Refresh and CalcSheet run the cleanup, numbering and formula steps in a fixed order and
' pass the table through TienLuong_To_WS and TienLuong_From_WS, so those helpers share _Data as
' their state.
Imports System.Windows.Forms
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports RenreDex.HiddenWBV
Imports RenreDex.Zendaria.ZendariaData
Imports BrameNix.ConstDefinition

Namespace Zendaria.WelroVan
Partial Public Class cTLData

    ''' <summary>
    ''' The rows kept here are reached by column name and also by fixed index (3 to 23), so the
    ''' column order must not change.
    ''' </summary>
    Private _Data As DataTable

    ''' <summary>
    ''' Resets one cell to the empty value for its column type. RowIndex is a position in the table,
    ''' found through Item, and ColumnIndex indexes _Data.Columns directly.
    ''' </summary>
    Public Sub ClearCell(RowIndex As Integer, ColumnIndex As Integer)
        Dim row As DataRow = Me.Item(RowIndex)

        If row IsNot Nothing Then
            With Me._Data
                ' DataType.ToString gives the full type name, such as "System.Double", so only the
                ' suffix is compared.
                Dim datatype As String = .Columns(ColumnIndex).DataType.ToString
                Dim colname As String = .Columns(ColumnIndex).ColumnName
                If datatype.EndsWith("String") Then
                    row(ColumnIndex) = ""
                ElseIf datatype.EndsWith("Double") Then
                    ' The HSVL, HSNC and HSM columns go back to 1 rather than 0, the same default
                    ' that XoaDuLieuThua and ResetHeSoDieuChinh write to columns 21 to 23.
                    If (colname = "HSVL") Or (colname = "HSNC") Or (colname = "HSM") Then
                        row(ColumnIndex) = 1
                    Else
                        row(ColumnIndex) = 0
                    End If
                ElseIf datatype.EndsWith("Int32") Or datatype.EndsWith("Integer") Then
                    ' RowIndex and RowID are kept so the row can still be found after it is
                    ' cleared.
                    If (colname <> "RowIndex") And (colname <> "RowID") Then
                        row(ColumnIndex) = 0
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Walks backward from RowIndex, including that row, and returns the first row whose MSCV is a
    ''' plain work code. Rows with an empty MSCV are skipped. The first marker-prefixed MSCV ends
    ''' the search with Nothing, so the search never crosses a group boundary. For example, with
    ''' rows 0 "AB.1", 1 "*G", 2 "", 3 "", GetPrevCV(3) steps 3, 2, 1, stops at "*G" and returns
    ''' Nothing.
    ''' </summary>
    Friend Function GetPrevCV(RowIndex As Integer) As DataRow
        Try
            If RowIndex < 0 Then Return Nothing
            Dim row As DataRow = Nothing
            Do
                row = Me.Item(RowIndex)
                If row IsNot Nothing Then
                    Dim MaHieu As String
                    MaHieu = Converts.ToStr(row("MSCV"), "")
                    If MaHieu <> "" Then
                        If MaHieu.StartsWith("*") Or MaHieu.StartsWith("#") Or MaHieu.StartsWith("Ñ") _
                            Or MaHieu.StartsWith("@") Or MaHieu.StartsWith("%") Or MaHieu.StartsWith("!") Then
                            Exit Do
                        Else
                            Return row
                        End If
                    End If
                End If
                RowIndex = RowIndex - 1
            Loop While (RowIndex >= 0)
            If row IsNot Nothing Then row = Nothing
            Return Nothing
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.GetPrevCV", "", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gives the RowIndex column of the row found by GetPrevCV, or -1 when there is none.
    ''' </summary>
    Friend Function GetPrevCVIndex(RowIndex As Integer) As Integer
        Try
            Dim row As DataRow = Me.GetPrevCV(RowIndex)
            If row Is Nothing Then Return -1
            Return row("RowIndex")
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.GetPrevCV", "", Nothing)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns a pixel width for a column. It finds the widest text the column would show and
    ''' measures that text with a GDI+ Graphics object. The result is the measured width, rounded
    ''' down, plus 8, but never less than xMin. For example, a measured width of 52.6 gives 60, and
    ''' against xMin 57 the result is 60. Any failure, or having nothing to measure, gives 0.
    ''' </summary>
    Friend Function ColumnAutoWith(ColumnIndex As Integer, ctrinh As cBasicCTrinh) As Integer
        If ColumnIndex < 0 Then Return 0
        Try
            Dim xMin As Integer = 0
            Dim colName As String = Me._Data.Columns(ColumnIndex).ColumnName

            Dim round As Byte = 0
            Dim colType As String = "String"
            Dim colFilter As String = colName & "<>''"
            Dim fnt As Font = mFonts.BaseFonts_Base
            ' The fixed column indexes set the rounding, the kind of content and the filter that
            ' excludes empty or zero cells. Columns that are not listed, including 4, stay
            ' "String".
            Select Case ColumnIndex
                Case 6, 7, 8, 9, 10
                    round = ctrinh.Round_KL
                    colType = "Double"
                    colFilter = colName & "<>0"
                Case 11, 12
                    xMin = 80
                    round = ctrinh.Round_KL
                    colType = "Formula"
                    colFilter = "(" & colName & "<>'') AND (" & colName & "<>'0') AND (" & colName & " NOT LIKE '0" & sp_iCell & "*')"

                Case 13, 14, 15, 16
                    Select Case ColumnIndex
                        Case 13
                            xMin = 57
                        Case 14
                            xMin = 77
                        Case 15
                            xMin = 77
                        Case 16
                            xMin = 37
                    End Select
                    round = ctrinh.Round_DonGia
                    colType = "Formula"
                    colFilter = "(" & colName & "<>'') AND (" & colName & "<>'0') AND (" & colName & " NOT LIKE '0" & sp_iCell & "*')"
                Case 17, 18, 19, 20
                    Select Case ColumnIndex
                        Case 17
                            xMin = 57
                        Case 18
                            xMin = 77
                        Case 19
                            xMin = 77
                        Case 20
                            xMin = 37
                    End Select
                    round = ctrinh.Round_ThanhTien
                    colType = "Tổng tiền"
                Case 21, 22, 23 'HSVL, HSNC, HSM
                    xMin = 30
                    round = ctrinh.Round_HeSo
                    colType = "Double"
                    colFilter = colName & "<>0"
                Case 1 '"STT"
                    xMin = 35
                    round = 0
                    colType = "Integer"
                    colFilter = colName & "<>0"
                Case 4
                    xMin = 60
            End Select

            Dim sResult As String = ""

            If colType = "String" Then
                ' Select cannot sort by text length, so a temporary computed column holding
                ' len(colName) is added for the sort and then removed.
                Me._Data.Columns.Add("LengthOfColName", GetType(Int32), "len(" & colName & ")")
                Dim rowMax As DataRow() = Me._Data.Select("(MSCV<>'Ñ')", "LengthOfColName DESC")
                Me._Data.Columns.Remove("LengthOfColName")
                If rowMax Is Nothing Then Return 0
                If rowMax.Length = 0 Then Return 0
                sResult = rowMax(0).Item(colName)
            ElseIf colType = "Tổng tiền" Then
                ' The column total and the largest single value are both formatted. The longer
                ' string wins, and the larger number breaks a tie. CellFont is used when the
                ' single value wins.
                sResult = Converts.FormatDouble(CDbl(Me._Data.Compute("Sum(" & colName & ")", "")), round, True, True)
                fnt = mFonts.BaseFonts_Base
                Dim rows As DataRow() = Me._Data.Select(colName & ">0", colName & " DESC")
                If (rows IsNot Nothing) AndAlso (rows.Length > 0) Then
                    Dim sColNameMax As String = Converts.FormatDouble(CDbl(rows(0)(colName)), round, True, True)
                    If (sColNameMax.Length = sResult.Length) Then
                        If (Converts.FormatedNumberToDbl(sColNameMax, 0) > Converts.FormatedNumberToDbl(sResult, 0)) Then
                            sResult = sColNameMax
                            fnt = mFonts.CellFont
                        End If
                    ElseIf sColNameMax.Length > sResult.Length Then
                        sResult = sColNameMax
                        fnt = mFonts.CellFont
                    End If
                End If
            ElseIf colType = "Integer" Then
                Dim rowMax As DataRow() = Me._Data.Select(colFilter, colName & " DESC")
                If rowMax Is Nothing Then Return 0
                If rowMax.Length = 0 Then Return 0
                sResult = rowMax(0).Item(colName)
            ElseIf colType = "Formula" Then
                Dim rows As DataRow() = Me._Data.Select(colFilter, colName & " DESC")
                If rows Is Nothing Then Return 0
                If rows.Length = 0 Then Return 0
                Dim Result As Double = 0
                ' The sort is on text, so every row is parsed through Range, and the largest
                ' numeric Value is kept before it is formatted.
                For i = 0 To rows.Length - 1
                    sResult = rows(i).Item(colName)
                    If sResult <> "" Then
                        Dim p As New Range(sResult)
                        If Converts.ToDbl(p.Value, 0) > Result Then
                            Result = Converts.ToDbl(p.Value, 0)
                        End If
                    End If
                Next
                sResult = Converts.FormatDouble(Result, round, True, True)
            Else
                ' Double columns (6 to 10 and 21 to 23) reach this branch. The top row of the
                ' descending sort is formatted only when it is numeric and not "0".
                Dim rows As DataRow() = Me._Data.Select(colFilter, colName & " DESC")
                If rows Is Nothing Then Return 0
                If rows.Length = 0 Then Return 0
                sResult = rows(0).Item(colName)
                If sResult <> "" Then
                    If (sResult <> "0") AndAlso IsNumeric(sResult) Then
                        sResult = Converts.FormatDouble(sResult, round, True, True)
                    End If
                End If
            End If
            If sResult = "" Then Return 0

            If sResult = "" Then Return 0
            Dim siz As SizeF
            ' A 500x30 scratch bitmap gives a Graphics to measure with. Text wider than 500 is
            ' laid out within that box.
            Using bmp As New Bitmap(500, 30), gs As Graphics = Graphics.FromImage(bmp)
                siz = gs.MeasureString(sResult, fnt, New SizeF(500.0F, 30.0F))
            End Using
            Return CInt(Math.Max(xMin, Math.Floor(siz.Width) + 8))
        Catch ex As System.Exception
            mEEr.Report(ex, "GridTL.ColumnAutoWith", "", Nothing)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Hides (IsHide True) or shows description rows. A description row has an empty MSCV and
    ''' either a TenCV or a non-zero SoCK, Dai, Rong or Cao. Hiding picks the visible rows
    ''' (Height&gt;-1) and sets Height to -1. Showing picks the rows with Height=-1 and sets Height
    ''' to 0. The result is False when no row matched.
    ''' </summary>
    Friend Function AnDongDienGiaiKL(Optional IsHide As Boolean = True) As Boolean
        Try
            If Me._Data Is Nothing Then Return False
            If Me._Data.Rows.Count < 1 Then Return False
            Dim sWhere As String = "(Height>-1)"
            If Not IsHide Then
                sWhere = "(Height=-1)"
            End If
            sWhere = "(MSCV='') AND ((TenCV<>'') OR ((SoCK<>'0')AND(SoCK<>'')) OR ((Dai<>'0')AND(Dai<>'')) OR ((Rong<>'0')AND(Rong<>'')) OR ((Cao<>'0')AND(Cao<>''))) AND " & sWhere

            Dim rows As DataRow() = Me._Data.Select(sWhere)
            If rows Is Nothing Then Return False
            If rows.Length < 1 Then Return False

            Dim NewHeight As Integer = IIf(IsHide, -1, 0)

            For i = 0 To rows.Length - 1
                rows(i)("Height") = NewHeight
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "TLData.AnDongDienGiaiKL", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The order matters. The formulas and the KLuong column are reset first, then leftover values
    ''' are cleared, then rows are numbered and group ends and row IDs are reset, and CalcSheet runs
    ''' last on the cleaned table.
    ''' </summary>
    Public Sub Refresh(bHm As cBasicHMuc)
        ResetCongThucDonGiaNhanHeSo()
        updateColKLuong()
        XoaDuLieuThua()
        AutoSTT(bHm)
        ResetGroupsLastRow()
        RefreshRowID()
        CalcSheet(-1)
    End Sub

    ''' <summary>
    ''' Reads the TuDongTinhLaiDonGia property as four ";"-separated booleans, for example
    ''' "True;False;False;True". These become the four flags passed to TinhLaiDG_All with GiaGoc.
    ''' The result is False unless there are exactly four parts and at least one of them is True.
    ''' </summary>
    Friend Function TuDongTinhLaiDonGia(ctrinh As cBasicCTrinh, hm As cBasicHMuc) As Boolean

        Dim txt As String = Converts.ToStr(hm.getProperties().Item("TuDongTinhLaiDonGia", "", True), "")
        If txt = "" Then Return False
        Dim Strs As String() = Split(txt, ";")
        If Strs.Length <> 4 Then Return False
        Dim CoChon As Boolean = False
        For i = 0 To 3
            If Converts.ToBool(Strs(i), False) = True Then CoChon = True
        Next
        If CoChon = False Then Return False

        Return TinhLaiDG_All(ctrinh, mEnums.GiaEnum.GiaGoc,
                             Converts.ToBool(Strs(0), False),
                             Converts.ToBool(Strs(1), False),
                             Converts.ToBool(Strs(2), False),
                             Converts.ToBool(Strs(3), False))
    End Function

    ''' <summary>
    ''' Counts rows whose MSCV is not empty and is not exactly "Ñ", "#" or "@". A code such as "#1"
    ''' is still counted. The result is -1 when the select fails.
    ''' </summary>
    Public ReadOnly Property SoCongTac() As Integer
        Get
            Try
                If Me._Data Is Nothing Then Return 0
                Dim rows As DataRow() = Me._Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')AND(MSCV<>'#')AND(MSCV<>'@')")
                If rows Is Nothing Then Return 0
                Return rows.Length
            Catch ex As Exception
                mEEr.Report(ex, "cTLData.SoCongTac", "", Nothing)
                Return -1
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Sets the chosen coefficient columns (21 HSVL, 22 HSNC, 23 HSM) to 1 on every row except
    ''' those with an empty MSCV, "Ñ" or "#".
    ''' </summary>
    Friend Sub ResetHeSoDieuChinh(Optional CoHSVL As Boolean = True, Optional CoHSNC As Boolean = True, Optional CoHSM As Boolean = True)
        Try
            Dim rows As DataRow() = Me._Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')AND(MSCV<>'#')", "RowIndex")
            If rows Is Nothing Then Return
            If rows.Length = 0 Then Return
            For i = 0 To rows.Length - 1
                If CoHSVL Then
                    rows(i)(21) = 1
                End If
                If CoHSNC Then
                    rows(i)(22) = 1
                End If
                If CoHSM Then
                    rows(i)(23) = 1
                End If
            Next
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.ResetHeSoDieuChinh", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Numbers the STT column of rows that have an MSCV, in RowIndex order. Unless AlwaysDo is set,
    ''' the AutoSTT_TienLuong property of hm decides whether this runs. With the restart option on,
    ''' "Ñ", "*" and "#" rows set the counter back to 0. For example, "A", "*G", "B" gives A=1 and
    ''' B=1.
    ''' </summary>
    Friend Function AutoSTT(hm As cBasicHMuc, Optional AlwaysDo As Boolean = False) As Boolean
        Try
            My.Forms.Form1.mnu_HangMuc.Visible = True
            If (Not AlwaysDo) AndAlso (hm IsNot Nothing) Then AlwaysDo = Converts.ToBool(hm.getProperties().Item("AutoSTT_TienLuong", True, True), True)
            If Not AlwaysDo Then Return False

            Dim blSapThuTuLaiTuDauNhom As Boolean = Converts.ToBool(hm.getProperties().Item("AutoSTT_TienLuong_SapThuTuLaiTuDauNhom", False, True), False)

            Dim rows As DataRow() = Me._Data.Select("MSCV<>''", "RowIndex")
            If rows Is Nothing Then Return False
            If rows.Length = 0 Then Return False

            Dim MaHieu As String
            Dim STT As Integer = 0
            Dim sSTT As String
            Dim tangSTT As Boolean
            For i = 0 To rows.Length - 1
                With rows(i)
                    MaHieu = Converts.ToStr(.Item("MSCV"), "").Trim
                    sSTT = Converts.ToStr(.Item("STT"), "")
                    tangSTT = False
                    If MaHieu = "Ñ" Then
                        If blSapThuTuLaiTuDauNhom Then STT = 0
                    ElseIf MaHieu.StartsWith("*") Then
                        If blSapThuTuLaiTuDauNhom Then STT = 0
                    ElseIf MaHieu.StartsWith("#") Then
                        If blSapThuTuLaiTuDauNhom Then STT = 0
                    ElseIf MaHieu.StartsWith("@") Then

                    Else
                        ' A row whose STT is negative keeps its value and is skipped. An empty or
                        ' non-numeric STT reads as 0, so that row is numbered.
                        If Converts.ToInt(sSTT, 0) >= 0 Then tangSTT = True
                    End If

                    If tangSTT Then
                        STT += 1
                        .Item("STT") = STT
                    End If
                End With
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.AutoSTT", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the quantity formula in column 11 for description rows that match WhereStr.
    ''' CoDienGiaiOTenCV is ByRef and becomes True once any row gets a formula.
    ''' </summary>
    Public Function TinhLaiCongThucDGKL(Optional WhereStr As String = "", Optional ByRef CoDienGiaiOTenCV As Boolean = False) As Boolean
        Try
            ' When WhereStr is empty, "AND(MSCV='')" becomes "(MSCV='')" after the leading "AND"
            ' is cut off. A non-empty condition such as "(X=1)" becomes "(X=1)AND(MSCV='')".
            WhereStr &= "AND(MSCV='')"
            If WhereStr.StartsWith("AND(") Then WhereStr = WhereStr.Substring(3)
            Dim rows As DataRow() = Me._Data.Select(WhereStr, "RowIndex")
            If rows Is Nothing Then Return True
            If rows.Length = 0 Then Return True

            Dim round As Integer = AppMain.MyCT.Round_KL

            Dim strs As String
            For i = 0 To rows.Length - 1
                With rows(i)
                    Dim w As Integer = .Item("RowIndex")
                    Dim IsDienGiaiKL As Boolean = False
                    Dim r As New Range(1, 1, Converts.ToStr(.Item(3), ""))
                    strs = r.Value

                    If strs <> "" Then
                        ' When Dai, Rong and Cao already give a positive product, the text in
                        ' column 3 is ignored and the product path below is used.
                        If (Me.ProductDaiRongCao(rows(i), "") <= 0) Then
                        Else : GoTo NotDienGiai
                        End If

                        Dim deg As New cDienGiaiKL(strs)

                        ' đưa diễn giải vào bảng
                        If String.IsNullOrEmpty(r.Formula) Then .Item(3) = deg.DienGiaiStr
                        IsDienGiaiKL = deg.CoDGKL
                        If IsDienGiaiKL Then
                            If Not CoDienGiaiOTenCV Then CoDienGiaiOTenCV = IsDienGiaiKL
                            ' Turns the text expression into a sheet formula. It changes "x" used
                            ' as a multiplication sign into "*", removes word tokens that contain
                            ' x, keeps sqrt by hiding it as "$", and removes every character
                            ' outside digits, operators and brackets. For example, "2 x 3,5 m2"
                            ' becomes "2 * 3,5 ".
                            Dim sw As String = deg.BieuThuc.ToLower
                            sw = sw.Replace(" x(", " * (").Replace(")x ", ") * ").Replace("m2", "")
                            sw = sw.Replace(")x(", ")*(").Replace(") x (", ")*(").Replace(" x ", " * ")
                            Dim rex As New System.Text.RegularExpressions.Regex("\b\D*x\D+\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                            sw = rex.Replace(sw, "")
                            rex = New System.Text.RegularExpressions.Regex("\b\D+x\D*\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                            sw = rex.Replace(sw, "")
                            sw = sw.Replace("$", "")
                            sw = sw.Replace("sqrt", "$")
                            rex = New System.Text.RegularExpressions.Regex("[^$.x,\d\s\+\-\*\\/()\^%\[\]{}]", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                            sw = rex.Replace(sw, "")
                            sw = sw.Replace("$", "sqrt")
                            sw = sw.Replace("x", "*").Replace("[", "(").Replace("]", ")").Replace("{", "(").Replace("}", ")").Replace("  ", " ")

                            If AppMain.MyCT.IsRound Then
                                ' ROUND takes ";" as its argument separator here, with Round_DGKL
                                ' places.
                                .Item(11) = "=ROUND(" & sw & ";" & AppMain.MyCT.Round_DGKL & ")"
                            Else
                                .Item(11) = "=" & sw
                            End If

                            ' Once column 11 holds the formula from the description, the unit and
                            ' the measurement columns 6 to 10 are zeroed so the two do not mix.
                            .Item(5) = ""
                            .Item(6) = 0
                            .Item(7) = 0
                            .Item(8) = 0
                            .Item(9) = 0
                            .Item(10) = 0
                        End If
                    End If
NotDienGiai:
                    If Not IsDienGiaiKL Then
                        Dim result As Double = Me.ProductDaiRongCao(rows(i), "")
                        If result = 0 Then
                            .Item(11) = 0
                        Else
                            If Not CoDienGiaiOTenCV Then CoDienGiaiOTenCV = Not IsDienGiaiKL
                            ' Writes the product, then sp_iCell, then a PRODUCT over G:K of the
                            ' same row, with the row number one-based from RowIndex. For example,
                            ' RowIndex 4 gives "=PRODUCT(G5:K5)".
                            .Item(11) = result & sp_iCell & "=PRODUCT(Gz:Kz)".Replace("z", w + 1)
                        End If

                    End If
                End With
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.TinhLaiCongThucDGKL", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clears values that do not belong to each kind of row. Description rows lose columns 4 and
    ''' 12, price columns 13 to 20 go to 0, and coefficients 21 to 23 go to 1. Work rows, apart from
    ''' "Ñ", lose the unit in column 5 and the measurements and quantity in columns 6 to 11.
    ''' </summary>
    Friend Function XoaDuLieuThua() As Boolean
        Try
            If Me._Data Is Nothing Then Return False

            Dim rows As DataRow() = Me._Data.Select("(MSCV='')")

            If Not rows Is Nothing Then
                If rows.Length > 0 Then
                    Dim c As Integer
                    For i = 0 To rows.Length - 1
                        With rows(i)
                            If .Item(4) <> "" Then
                                .Item(4) = ""
                            End If
                            If .Item(12) <> "" Then
                                .Item(12) = ""
                            End If
                            For c = 13 To 16
                                If (.Item(c) <> "") AndAlso (.Item(c) <> "0") Then .Item(c) = 0
                            Next
                            For c = 17 To 20
                                If Converts.ToDbl(.Item(c), 0) <> 0 Then .Item(c) = 0
                            Next c

                            If .Item(21) <> 1 Then .Item(21) = 1
                            If .Item(22) <> 1 Then .Item(22) = 1
                            If .Item(23) <> 1 Then .Item(23) = 1
                        End With
                    Next i
                End If
            End If

            rows = Me._Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')")
            If Not rows Is Nothing Then
                If rows.Length > 0 Then
                    Dim c As Integer
                    For i = 0 To rows.Length - 1
                        With rows(i)
                            .Item(5) = ""
                            For c = 6 To 11
                                .Item(c) = 0
                            Next
                        End With
                    Next
                End If
            End If

            ' AcceptChanges commits these edits, so the rows no longer report them as pending
            ' changes.
            Me._Data.AcceptChanges()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.XoaDuLieuThua", "", Nothing)
            Return False
        End Try
    End Function

    Friend Sub RefreshRowID()
    End Sub
    ''' <summary>
    ''' Maps each scroll position to a RowIndex. ScrollMapInv is the reverse map.
    ''' </summary>
    Friend ScrollMap() As Integer
    Friend ScrollMapInv As Hashtable
    Friend Sub MakeScrollMap()
        ' Lists visible rows plus "Ñ" rows in RowIndex order. ScrollMapInv is made anew here, and
        ' it keeps only the first position for each RowIndex.
        ScrollMapInv = New Hashtable
        Dim rows As DataRow() = Me._Data.Select("(Height>-1) OR (MSCV='Ñ')", "RowIndex")
        If rows Is Nothing Then Return
        If rows.Length = 0 Then Return
        Dim sc As Integer = 0
        Dim ind As Integer, mdc As Integer, kiemtra As Integer
        For i = 0 To rows.Length - 1
            kiemtra = rows(i)("RowIndex")
            ReDim Preserve ScrollMap(sc)
            ScrollMap(sc) = kiemtra
            If Not ScrollMapInv.ContainsKey(kiemtra) Then ScrollMapInv.Add(kiemtra, sc)
            sc += 1
            ' At a hidden "Ñ" row, the DVTinh value is read as the RowIndex that ends the group.
            ' Rows are skipped until that RowIndex. Continue For then resumes listing after it, or
            ' at the first row past it.
            If rows(i).Item("MSCV") = "Ñ" Then
                If rows(i).Item("Height") < 0 Then
                    mdc = Converts.ToInt(rows(i)("DVTinh"), 0)
                    Do
                        ind = rows(i)("RowIndex")
                        If ind = mdc Then Continue For
                        If ind > mdc Then
                            i -= 1
                            Continue For
                        End If
                        i += 1
                    Loop While i <= rows.Length - 1
                    Return
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Commits the table, prepares it, and passes it to the sheet and back. It then rebuilds the
    ''' description formulas and makes a second round trip, so the new column 11 formulas are read
    ''' back, and finally resets the group total formulas.
    ''' </summary>
    Friend Sub CalcSheet(Optional FromRowIndex As Integer = -1)
        If Me._Data Is Nothing Then Return
        Me._Data.AcceptChanges()
        Me.PrepareCalcSheet()
        TienLuong_To_WS(Me._Data)
        TienLuong_From_WS(Me._Data)
        Dim s As String = ""
        Dim chk As Boolean = False
        Me.TinhLaiCongThucDGKL(s, chk)
        TienLuong_To_WS(Me._Data)
        TienLuong_From_WS(Me._Data)
        Me.DatLaiCongThucTongNhom_All()
        Me._Data.AcceptChanges()
    End Sub

End Class
End Namespace
