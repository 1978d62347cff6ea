' Builds the combined "Tổng hợp VT" sheet of the export workbook from each HM item's own summary
' workbook, then links its price cells to the price sheets. Write_THVT drives the work: it calls
' Write_THHM once per item, which locks that item's source workbook and hands it to
' Write_TongHopVT to append its sheet. One row counter is passed by reference through every call.
' All appends finish before the second pass rewrites prices as formulas.
Imports RenreDex.ExportExcelKC
Imports MiraLio.Cores.Data
Imports BrameNix
Imports BrameNix.cTaiKhoan
Imports BrameNix.mCore
Imports DalleRa.ExcelIO
Imports Eta.NhanCongs.LuongCB

Namespace WeltaFen

Module mExport_THVT
    Friend Sub Write_THVT(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        Try
            'Viết các bảng HM
            Dim maxRow As Integer = 1
            ' maxRow starts at 1 and is passed by reference into every append, so the linking pass
            ' below scans up to whatever value the appends leave.
            For iRow As Integer = 0 To HMDatas.Length - 1
                Write_THHM(HMDatas(iRow), WBV.ActiveWorkbook, maxRow, iRow)
            Next

            Dim wsTHVT As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("Tổng hợp VT")
            ' The full row scan repeats once per HM index, because each price lookup is keyed by
            ' that index.
            For i As Integer = 0 To HMDatas.Length - 1
                For iR As Integer = 1 To maxRow
                    ' Cells is zero-based, so row iR is sheet row iR+1 and the top row is skipped;
                    ' columns 1, 2, 3 and 6 are B, C, D and G.
                    Dim iD_TenVL As String = CStr(wsTHVT.Cells(iR, 1).Value)
                    If iD_TenVL <> "" Then
                        Dim iD_Loai As String = CStr(wsTHVT.Cells(iR, 2).Value)
                        Dim iD_Nhom As String = CStr(wsTHVT.Cells(iR, 3).Value)
                        Dim iD_Gia As Double
                        ' Only rows whose G value parses as a number get linked; blank or text
                        ' prices stay as they are.
                        If Double.TryParse(CStr(wsTHVT.Cells(iR, 6).Value), iD_Gia) Then
                            Dim fR As Integer

                            ' Lookups run in the order VL, NC, Máy, and each positive hit
                            ' overwrites G, so the last matching price sheet wins.
                            fR = mExport_GiaVL.GiaVL_Map_Find(i, iD_TenVL, iD_Loai, iD_Nhom, -1, -1, -1, -1, -1, iD_Gia)
                            If fR > 0 Then
                                ' fR is a zero-based row, so fR = 4 gives ='Giá VL'!V5; with iR =
                                ' 9, H becomes =E10*G10.
                                wsTHVT.Cells(iR, 6).Formula = "='Giá VL'!V" & (fR + 1)
                                wsTHVT.Cells(iR, 7).Formula = "=E" & (iR + 1) & "*G" & (iR + 1)
                            End If

                            fR = mExport_GiaNC.GiaNC_Map_Find(i, iD_TenVL, iD_Loai, iD_Nhom, -1, -1, -1, iD_Gia)
                            If fR > 0 Then
                                wsTHVT.Cells(iR, 6).Formula = "='Giá NC'!K" & (fR + 1)
                                wsTHVT.Cells(iR, 7).Formula = "=E" & (iR + 1) & "*G" & (iR + 1)
                            End If

                            fR = mExport_GiaM.GiaM_Map_Find(i, iD_TenVL, iD_Loai, iD_Nhom, -1, -1, -1, iD_Gia, -1, -1, -1, -1, -1)
                            If fR > 0 Then
                                wsTHVT.Cells(iR, 6).Formula = "='Giá Máy'!O" & (fR + 1)
                                wsTHVT.Cells(iR, 7).Formula = "=E" & (iR + 1) & "*G" & (iR + 1)
                            End If

                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mExport_GiaVL.Write_THVT", "", Nothing)
        End Try
    End Sub

    Friend Sub Write_THHM(ByVal HMData As cHMData, ByRef exWB As SpreadsheetGear.IWorkbook, ByRef rowIndex As Integer, iHMIndex As Integer)
        Try
            Dim wb As SpreadsheetGear.IWorkbook

            wb = Form1.UMainContents1.UHMEditor1.UTongHopVT1.GetWB(iHMIndex)
            If Not wb Is Nothing Then
                Try
                    ' The lock on the source workbook set is held during the copy, and Finally
                    ' releases it even when Write_TongHopVT throws.
                    wb.WorkbookSet.GetLock()
                    Write_TongHopVT(exWB, wb, iHMIndex, rowIndex)
                Finally
                    wb.WorkbookSet.ReleaseLock()
                End Try
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mExport_GiaVL.Write_THVT", "", Nothing)
        End Try
    End Sub


    Friend Sub Write_TongHopVT(ByRef exWB As SpreadsheetGear.IWorkbook, wbTHKP As SpreadsheetGear.IWorkbook, iHMIndex As Integer, ByRef rowIndex As Integer)
        ' The source workbook is replaced by changeCultureInfo's result before its sheet is read.
        wbTHKP = RenreDex.Zendaria.ExportData.Export2Excel1FileFuncs.changeCultureInfo(wbTHKP)

        Dim wss As SpreadsheetGear.IWorksheets = exWB.Worksheets
        Dim wsName As String = "Tổng hợp VT"
        Dim ws As Object = wbTHKP.Worksheets("Tổng hợp VT")
        ' Appends the source sheet into exWB's sheet of the same name, starting from rowIndex.
        If ZenriRen.SGFuncs.AppendSheet2WB(iHMIndex, ws, wsName, exWB, rowIndex) Then

        Else

        End If
    End Sub

End Module

End Namespace
