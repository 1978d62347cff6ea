' Reads DataRow cells as text or numbers, computes conversion factors between unit strings, and
' joins a row's cells into one delimited string. Each public function forwards to a private worker
' whose name is prefixed with an underscore. The cell and row workers catch exceptions, report
' them through mEEr.Report and return a fallback, while the unit worker lets exceptions reach the
' caller. Cell text that contains ConstDefinition.sp_iCell is parsed through
' MiraLio.WelroVan.Range, and only that range's Value is returned.
Imports BrameNix
Namespace Converts
Public Module Converts
#Region "CellValue"
    ''' <summary>
    ''' GetCellValue forwards to CellValue, so both names reach the same worker.
    ''' </summary>
    Function GetCellValue(ByVal DR As DataRow, ByVal ColumnIndex As Int32, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal IsDouble As Boolean = False) As Object
        Return CellValue(DR, ColumnIndex, DefaultValue, IsDouble)
    End Function
    ''' <summary>
    ''' Lấy giá trị của 1 cell theo chỉ số cột và dòng tương ứng (TelteTro).
    ''' </summary>
    ''' <param name="DR">Dòng tương ứng từ TelteTro, TreeView.</param>
    ''' <param name="ColumnIndex">Chỉ số cột tương ứng từ TelteTro.</param>
    Function CellValue(ByVal DR As DataRow, ByVal ColumnIndex As Int32, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal IsDouble As Boolean = False) As Object
        Return _CellValue(DR, ColumnIndex, DefaultValue, IsDouble)
    End Function
    ''' <summary>
    ''' Returns DefaultValue when DR is Nothing or anything throws, including a ColumnIndex outside
    ''' the row, which DataRow rejects. Otherwise it returns the cell's text, or, when IsDouble is
    ''' True, the result of ToDbl with DefaultValue as its fallback. When IsDouble is False, an
    ''' empty cell gives an empty string, not DefaultValue.
    ''' </summary>
    Private Function _CellValue(ByVal DR As DataRow, ByVal ColumnIndex As Int32, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal IsDouble As Boolean = False) As Object
        Try
            If DR Is Nothing Then Return DefaultValue
            Dim zValue As String = ToStr(DR(ColumnIndex), "")
            If zValue <> "" Then
                ' Text containing the ConstDefinition.sp_iCell separator is parsed by
                ' WelroVan.Range and replaced by that range's Value.
                If zValue.Contains(ConstDefinition.sp_iCell) Then
                    Dim zRange As New MiraLio.WelroVan.Range(1, 1, zValue)
                    zValue = zRange.Value
                End If
            End If
            If IsDouble Then Return ToDbl(zValue, DefaultValue)
            Return zValue
        Catch ex As Exception
            ' After reporting, execution falls through to the final Return DefaultValue.
            mEEr.Report(ex, "Converts.CellValue", "", Nothing)
        End Try
        Return DefaultValue
    End Function

    Function GetCellValue(ByVal DR As DataRow, ByVal ColumnName As String, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal IsDouble As Boolean = False) As Object
        Return CellValue(DR, ColumnName, DefaultValue, IsDouble)
    End Function
    ''' <summary>
    ''' Lấy giá trị của 1 cell theo tên cột và dòng tương ứng (TelteTro).
    ''' </summary>
    ''' <param name="DR">Dòng tương ứng từ TelteTro, ItmeTree, ...</param>
    ''' <param name="ColumnName">Tên cột tương ứng từ TelteTro, ItmeTree, ...</param>
    Function CellValue(ByVal DR As DataRow, ByVal ColumnName As String, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal IsDouble As Boolean = False) As Object
        Return _CellValue(DR, ColumnName, DefaultValue, IsDouble)
    End Function
    ''' <summary>
    ''' Follows the same steps as the column-index worker but looks the column up by name; an
    ''' unknown name makes DataRow throw, which ends in DefaultValue.
    ''' </summary>
    Private Function _CellValue(ByVal DR As DataRow, ByVal ColumnName As String, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal IsDouble As Boolean = False) As Object
        Try
            If DR Is Nothing Then Return DefaultValue
            Dim zValue As String = ToStr(DR(ColumnName), "")
            If zValue <> "" Then
                If zValue.Contains(ConstDefinition.sp_iCell) Then
                    Dim zRange As New MiraLio.WelroVan.Range(1, 1, zValue)
                    zValue = zRange.Value
                End If
            End If
            If IsDouble Then Return ToDbl(zValue, DefaultValue)
            Return zValue
        Catch ex As Exception
            mEEr.Report(ex, "Converts.CellValue", "", Nothing)
        End Try
        Return DefaultValue
    End Function
#End Region
#Region "HSQuyDoiDonVi"
    Function HSQuyDoiDonVi(ByVal DVTinhCu As String, ByVal DVTinhMoi As String, Optional ByVal DefaultValue As Double = 0, Optional ByVal TenVT As String = "") As Double
        Return _HSQuyDoiDonVi(DVTinhCu, DVTinhMoi, DefaultValue, TenVT)
    End Function
    ''' <summary>
    ''' Returns the factor that turns a quantity in DVTinhCu into DVTinhMoi. It gives DefaultValue
    ''' for an empty unit, 1 for equal units, then checks numeric-prefix pairs, the M3, M2, M and
    ''' V/VIÊN families, KG/TẤN, and finally the fixed pairs. There is no Try block, so Nothing in
    ''' an argument that reaches a string method throws NullReferenceException to the caller.
    ''' </summary>
    Private Function _HSQuyDoiDonVi(ByVal DVTinhCu As String, ByVal DVTinhMoi As String, Optional ByVal DefaultValue As Double = 0, Optional ByVal TenVT As String = "") As Double
        ' Units are compared after trimming, upper-casing and removing every space, so " 10 kg"
        ' and "10KG" compare equal.
        DVTinhCu = DVTinhCu.Trim.ToUpper.Replace(" ", "")
        DVTinhMoi = DVTinhMoi.Trim.ToUpper.Replace(" ", "")
        If DVTinhCu = "" Then
            Return DefaultValue
        ElseIf DVTinhMoi = "" Then
            Return DefaultValue
        ElseIf DVTinhCu = DVTinhMoi Then
            Return 1
        ElseIf TenVT.ToLower = "nước" Or TenVT.ToLower = "nước ngọt" Or TenVT.ToLower = "nước sạch" Or TenVT.ToLower = "nước cất" Or TenVT.ToLower = "nước thi công" Then
            If DVTinhCu.ToLower = "m3" Then
                If DVTinhMoi.ToLower = "lit" Or DVTinhMoi.ToLower = "lít" Or DVTinhMoi.ToLower = "l" Then
                    Return 1000
                End If
            ElseIf (DVTinhCu.ToLower = "lit" Or DVTinhCu.ToLower = "lít" Or DVTinhCu.ToLower = "l") AndAlso DVTinhMoi.ToLower = "m3" Then
                Return 0.001
            End If
        End If
ReCheckToCode:
        Dim TuSo As String = DVTinhCu
        Dim MauSo As String = DVTinhMoi
        ' Aligns V with VIÊN so the suffix test below can match: VIÊN against 10V becomes VIÊN
        ' against 10VIÊN, which gives 1/10 = 0.1.
        If TuSo = "VIÊN" And MauSo.EndsWith("V") Then
            MauSo = MauSo & "IÊN"
        ElseIf MauSo = "VIÊN" And TuSo.EndsWith("V") Then
            TuSo = TuSo & "IÊN"
        End If
        ' Handles the case where one unit is the other with a positive numeric prefix: 100KG to KG
        ' gives 100, and KG to 50KG gives 1/50 = 0.02. A non-numeric prefix, such as the K in KM
        ' against M, fails the > 0 test, and the pair moves on.
        If TuSo.EndsWith(MauSo) AndAlso ToDbl(TuSo.Substring(0, TuSo.Length - MauSo.Length), 0) > 0 Then
            TuSo = TuSo.Substring(0, TuSo.Length - MauSo.Length)
            Return ToDbl(TuSo, 0)
        ElseIf MauSo.EndsWith(TuSo) AndAlso ToDbl(MauSo.Substring(0, MauSo.Length - TuSo.Length), 0) > 0 Then
            MauSo = MauSo.Substring(0, MauSo.Length - TuSo.Length)
            Return 1 / ToDbl(MauSo, 0)
        Else
            Dim strTS, strMS As String
            If TuSo.EndsWith("M3") And MauSo.EndsWith("M3") Then
                strTS = TuSo.Replace("M3", "").Trim
                strMS = MauSo.Replace("M3", "").Trim
                ' These lines put numbers into String variables by implicit conversion, which
                ' compiles only with Option Strict Off. A bare unit counts as 1, and 10M3 to 2M3
                ' gives 10 / 2 = 5.
                If strTS = "" Then strTS = 1
                If strMS = "" Then strMS = 1
                If ToDbl(strMS, 0) > 0 Then Return ToDbl(strTS, 0) / ToDbl(strMS, 0)
            ElseIf TuSo.EndsWith("M2") And MauSo.EndsWith("M2") Then
                strTS = TuSo.Replace("M2", "").Trim
                strMS = MauSo.Replace("M2", "").Trim
                If strTS = "" Then strTS = 1
                If strMS = "" Then strMS = 1
                ' A K before the unit multiplies by 1000: KM to M gives 1000 / 1 = 1000, provided
                ' ToDbl returns its fallback 1 for the empty prefix.
                If strTS.EndsWith("K") Then
                    strTS = ToDbl(strTS.Substring(0, strTS.Length - 1).Replace(" ", ""), 1) * 1000
                End If
                If strMS.EndsWith("K") Then
                    strMS = ToDbl(strMS.Substring(0, strMS.Length - 1).Replace(" ", ""), 1) * 1000
                End If
                If ToDbl(strMS, 0) > 0 Then Return ToDbl(strTS, 0) / ToDbl(strMS, 0)
            ElseIf TuSo.EndsWith("M") And MauSo.EndsWith("M") Then
                strTS = TuSo.Replace("M", "").Trim
                strMS = MauSo.Replace("M", "").Trim
                If strTS = "" Then strTS = 1
                If strMS = "" Then strMS = 1
                If strTS.EndsWith("K") Then
                    strTS = ToDbl(strTS.Substring(0, strTS.Length - 1).Replace(" ", ""), 1) * 1000
                End If
                If strMS.EndsWith("K") Then
                    strMS = ToDbl(strMS.Substring(0, strMS.Length - 1).Replace(" ", ""), 1) * 1000
                End If
                If ToDbl(strMS, 0) > 0 Then Return ToDbl(strTS, 0) / ToDbl(strMS, 0)
            ElseIf TuSo.Contains("V") And MauSo.Contains("V") Then
                ' Every VIÊN and V is stripped so the numbers can be compared, so 20V to 10V gives
                ' 20 / 10 = 2.
                If (TuSo.EndsWith("V") Or TuSo.EndsWith("VIÊN")) And (MauSo.EndsWith("V") Or MauSo.EndsWith("VIÊN")) Then
                    strTS = TuSo.Replace("VIÊN", "")
                    strTS = strTS.Replace("V", "")
                    strMS = MauSo.Replace("VIÊN", "")
                    strMS = strMS.Replace("V", "")
                    If strTS = "" Then strTS = 1
                    If strMS = "" Then strMS = 1
                    ' When a family branch finds no positive denominator, it does not return, and
                    ' execution continues with the weight rules below.
                    If ToDbl(strMS, 0) > 0 Then Return ToDbl(strTS, 0) / ToDbl(strMS, 0)
                End If
            End If
            strTS = TuSo
            strMS = MauSo
            ' TẤN and its numeric prefix are turned into a kilogram count before the KG
            ' comparison, so 2TẤN to 50KG gives 2000 / 50 = 40.
            If strTS.EndsWith("TẤN") Then
                strTS = ToDbl(strTS.Substring(0, strTS.Length - 3).Replace(" ", ""), 1) * 1000
            End If
            If strMS.EndsWith("TẤN") Then
                strMS = ToDbl(strMS.Substring(0, strMS.Length - 3).Replace(" ", ""), 1) * 1000
            End If
            If (TuSo.EndsWith("KG") Or TuSo.EndsWith("TẤN")) And (MauSo.EndsWith("KG") Or MauSo.EndsWith("TẤN")) Then
                strTS = strTS.Replace("KG", "").Trim
                strMS = strMS.Replace("KG", "").Trim
                If strTS = "" Then strTS = 1
                If strMS = "" Then strMS = 1
                If ToDbl(strMS, 0) > 0 Then Return ToDbl(strTS, 0) / ToDbl(strMS, 0)
            End If
            ' Any pair left is matched on the lower-cased "TuSo/MauSo" text against the fixed
            ' pairs below; any other pair returns DefaultValue.
            Select Case (TuSo & "/" & MauSo).Replace(" ", "").ToLower
                Case "kg/gr", "kg/gram"
                    Return 1000
                Case "gr/kg", "gram/kg"
                    Return 0.001
                Case "tấn/kg"
                    Return 1000
                Case "kg/tấn"
                    Return 0.001
                Case "w/kw"
                    Return 0.001
                Case "kw/w"
                    Return 1000
                Case Else
                    Return DefaultValue
            End Select
        End If
    End Function
#End Region

#Region "DataRow2Str"
    Function DataRow2Str(ByVal DR As DataRow, Optional ByVal ColumnsCount As Int32 = -1) As String
        Return _DataRow2Str(DR, ColumnsCount)
    End Function
    ''' <summary>
    ''' Joins the first ColumnsCount cells as text, separated by ConstDefinition.sp_iDataRow, and a
    ''' negative ColumnsCount means all columns. Cells a, b and c give a, separator, b, separator,
    ''' c, while a ColumnsCount of 0 or 1 gives only the first cell.
    ''' </summary>
    Private Function _DataRow2Str(ByVal DR As DataRow, Optional ByVal ColumnsCount As Int32 = -1) As String
        Try
            If DR Is Nothing Then Return ""
            ' Column 0 is read before the count is checked, so a row with no columns throws and
            ' the result is an empty string.
            Dim zResult As String = ToStr(DR(0), "")
            If ColumnsCount < 0 Then ColumnsCount = DR.Table.Columns.Count
            If ColumnsCount > 1 Then
                ' A ColumnsCount above the table's column count makes DR(i) throw, so the partial
                ' text is discarded and an empty string is returned.
                For i As Int32 = 1 To ColumnsCount - 1
                    zResult &= ConstDefinition.sp_iDataRow & ToStr(DR(i), "")
                Next
            End If
            Return zResult
        Catch ex As Exception
            mEEr.Report(ex, "Converts.DataRow2Str", "", Nothing)
        End Try
        Return ""
    End Function
#End Region
End Module
End Namespace
