Imports BrameNix

''' <summary>Row look-ups of the material/labour/machine summary tables the summary sheet writers share.</summary>
Partial Friend Module mExport_THVL

    ''' <summary>A cell text of a summary table as the sheet shows it (the cells hold formatted range text).</summary>
    Private Function THVT_CellText(ByVal DR As DataRow, ByVal Col As String) As String
        If DR Is Nothing OrElse Not DR.Table.Columns.Contains(Col) Then Return ""
        Return Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR.Item(Col), "")).Value, "").Trim
    End Function

    ''' <summary>
    ''' True when the summary row DR (TLRowIndex &lt; 0) is a provisional material ("tạm tính"): the detail row
    ''' right below it (NextDR, TLRowIndex &gt;= 0) comes from a provisional work row of the quantities (code "TT"),
    ''' whose price the quantities sheet holds.
    ''' </summary>
    Friend Function IsVTTamTinh(ByVal DR As DataRow, ByVal NextDR As DataRow) As Boolean
        If DR Is Nothing OrElse NextDR Is Nothing Then Return False
        If Converts.ToInt(DR.Item("TLRowIndex"), 0) >= 0 Then Return False
        If Converts.ToInt(NextDR.Item("TLRowIndex"), -1) < 0 Then Return False
        Return THVT_CellText(NextDR, "MSVT").ToUpper = "TT"
    End Function

    ''' <summary>
    ''' The zero-based row of the quantities sheet that the detail row DR (TLRowIndex = row of item iHMIndex's
    ''' quantities) was written to, or -1. KLCV is the quantity of the parent work the caller divides by
    ''' (1 without one): a detail row without a quantities row of its own is matched on its work code, name
    ''' and unit.
    ''' </summary>
    Friend Function THVT_FindTLRow(ByVal DR As DataRow, ByVal iHMIndex As Integer, ByVal KLCV As Double) As Integer
        Try
            If DR Is Nothing Then Return -1
            Dim TLRow As Integer = Converts.ToInt(DR.Item("TLRowIndex"), -1)
            If TLRow < 0 Then Return -1
            If mExport_TienLuong.TienLuong_RowIndexConversion.ContainsKey(iHMIndex & ">" & TLRow) Then
                Return Converts.ToInt(mExport_TienLuong.TienLuong_RowIndexConversion(iHMIndex & ">" & TLRow), -1)
            End If
            Return ExportExcel_QT.mExport_ChietTinh.FindTLRow(iHMIndex, THVT_CellText(DR, "MSVT"), THVT_CellText(DR, "TenVT"), THVT_CellText(DR, "DVTinh"))
        Catch ex As Exception
            mEEr.Report(ex, "THVT_FindTLRow", "", Nothing)
            Return -1
        End Try
    End Function
End Module
