Imports RenreDex.SG
Imports RenreDex.ExportExcel_QT

Namespace WeltaFen
Module mExport_GGTXD

    ''' <summary>
    ''' The construction value sheet "GGTXD" (giá gói thầu xây dựng): one row per item from sheet row 11 in the
    ''' columns THCPXD uses: A STT, B item, D value before tax ('THKPHM' G row), E VAT (hsVAT on 'Thông tin',
    ''' else 10%), F = D + E, G temporary works ('THKPHM' Gxdlt row), H = F + G; then the total row.
    ''' The title rows (0..9) come from DataTableStr when the caller passes the sheet's table (compressed like
    ''' THCPXD's), else a plain title and header are written. Infos is not read.
    ''' </summary>
    Friend Function Write_GGTXD(ByVal DataTableStr As String, Infos As String, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("GGTXD")
            If WSheet Is Nothing Then
                WSheet = WBV.ActiveWorkbook.Worksheets.Add()
                WSheet.Name = "GGTXD"
            End If
            Dim MDB As DataTable = Nothing
            If DataTableStr <> "" Then MDB = EtaMDB.MDBFunctions.Str2DataTable(FenveVia.Compression.CompressFuns.DeCompressString(DataTableStr, "mHangMuc2Str"))
            If MDB IsNot Nothing AndAlso MDB.Rows.Count >= 10 Then
                Dim MDBRows() As DataRow = MDB.Select("", "RowIndex")
                For IR As Integer = 0 To 9
                    For IC As Integer = 0 To Math.Min(7, MDB.Columns.Count - 1)
                        WSheet.Cells(IR, IC).Value = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(MDBRows(IR)(IC), "")).Value
                    Next
                Next
            Else
                WSheet.Cells("A2").Value = "GIÁ GÓI THẦU XÂY DỰNG"
                WSheet.Cells("A2").Font.Bold = True
                WSheet.Cells("A4").Value = "Công trình: " & mExport1File_Zendaria.TenCT
                Dim Heads() As String = {"STT", "Hạng mục", "", "Giá trị trước thuế", "Thuế GTGT", "Giá trị sau thuế", "Chi phí nhà tạm", "Tổng cộng"}
                For IC As Integer = 0 To 7
                    WSheet.Cells(9, IC).Value = Heads(IC)
                Next
                WSheet.Range("A10:H10").Font.Bold = True
            End If

            Dim hsVAT As Integer = 0
            If HSCP_Map.ContainsKey("hsVAT") Then hsVAT = BrameNix.Converts.ToInt(HSCP_Map("hsVAT"), 0)

            Dim IR2 As Integer = 10
            For I As Integer = 0 To AppMain.MyCT.HangMucs.Count - 1
                Dim r As String = CStr(IR2 + 1)
                WSheet.Cells(IR2, 0).Value = I + 1
                WSheet.Cells(IR2, 1).Value = AppMain.MyCT.HangMucs(I).TenHM
                If THKPHM_Map.ContainsKey("G" & I) Then WSheet.Cells(IR2, 3).Formula = "='THKPHM'!F" & (BrameNix.Converts.ToInt(THKPHM_Map("G" & I), 0) + 1)
                If hsVAT > 0 Then
                    WSheet.Cells(IR2, 4).Formula = "=D" & r & "*'Thông tin'!" & mMath.ABCHex(4 + I) & (hsVAT + 1)
                Else
                    WSheet.Cells(IR2, 4).Formula = "=D" & r & "*10%"
                End If
                WSheet.Cells(IR2, 5).Formula = "=D" & r & "+E" & r
                If THKPHM_Map.ContainsKey("Gxdlt" & I) Then WSheet.Cells(IR2, 6).Formula = "='THKPHM'!F" & (BrameNix.Converts.ToInt(THKPHM_Map("Gxdlt" & I), 0) + 1)
                WSheet.Cells(IR2, 7).Formula = "=F" & r & "+G" & r
                IR2 += 1
            Next
            WSheet.Cells(IR2, 1).Value = "TỔNG CỘNG"
            For C2 As Integer = 3 To 7
                WSheet.Cells(mMath.ABCHex(C2) & (IR2 + 1)).Formula = "=SUM(" & mMath.ABCHex(C2) & "11:" & mMath.ABCHex(C2) & IR2 & ")"
            Next
            WSheet.Range("A" & (IR2 + 1) & ":H" & (IR2 + 1)).Font.Bold = True
            mSGFunctions.SetBorders(WSheet.Range("A10:H" & (IR2 + 1)), SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.Continuous)
            WSheet.Range("D11:H" & (IR2 + 1)).NumberFormat = "###,###,###,###,##0"
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "Write_GGTXD", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
