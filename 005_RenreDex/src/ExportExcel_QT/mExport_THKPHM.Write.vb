Imports BrameNix
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports RenreDex.SG.mSGFunctions

Namespace ExportExcel_QT
Partial Module mExport_THKPHM

    ''' <summary>
    ''' The cost summary sheet "THKPHM": per item its title row, then the lines of its cost summary template
    ''' (cMauTHKPHM) as the grid shows them: A State, B STT, C KMCP, D KyHieu, E description, F amount, G the
    ''' formula as written. F is the line's formula over this sheet's symbols (column F of their rows), the
    ''' summary sheets (TienLuong./THVL./THNC./THM./THNL.) and the item's coefficients on "Thông tin"
    ''' (written first by Write_HSCP). THKPHM_Map keeps "G"&amp;i and "Gxdlt"&amp;i, the rows THCPXD links to.
    ''' </summary>
    Friend Function Write_THKPHM(ByVal HMDatas() As cHMData, ByRef WBV As WorkbookView) As Boolean
        Try
            THKPHM_Map.Clear()
            HeSoLinks = New Collections.Hashtable
            WS_ThongTin = Nothing
            Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("THKPHM")
            If WS Is Nothing Then
                WS = WBV.ActiveWorkbook.Worksheets.Add()
                WS.Name = "THKPHM"
            End If
            WS.WindowInfo.DisplayZeros = False
            Dim RowIndex As Integer = 5
            For iHM As Integer = 0 To HMDatas.Length - 1
                WS.Cells(RowIndex, 1).Value = "HẠNG MỤC: " & HMDatas(iHM).TenHM
                WS.Cells(RowIndex, 1).Font.Bold = True
                RowIndex += 1
                Dim Mau As Zendaria.cMauTHKPHM = Nothing
                If iHM < AppMain.MyCT.HangMucs.Count Then Mau = AppMain.MyCT.HangMucs(iHM).MauTHKPHM(True)
                If Mau Is Nothing OrElse Mau.Lines Is Nothing OrElse Mau.Lines.Length = 0 Then RowIndex += 1 : Continue For
                If Mau.HeSo IsNot Nothing AndAlso Mau.HeSo.Count > 0 Then
                    Write_HSCP(WBV.ActiveWorkbook, New MiraLio.EtaData.StringHash(Mau.HeSo, True), iHM)
                End If

                ' The symbols first: a line may use one defined further down.
                Dim FirstRow As Integer = RowIndex
                Dim KyHieuMap As New Collections.Hashtable
                For i As Integer = 0 To Mau.Lines.Length - 1
                    Dim KH As String = Converts.ToStr(Mau.Lines(i).KyHieu, "").Trim
                    If KH <> "" AndAlso Not KyHieuMap.ContainsKey(KH) Then KyHieuMap.Add(KH, FirstRow + i)
                Next
                If KyHieuMap.ContainsKey("G") Then THKPHM_Map("G" & iHM) = KyHieuMap("G")
                If KyHieuMap.ContainsKey("Gxdlt") Then THKPHM_Map("Gxdlt" & iHM) = KyHieuMap("Gxdlt")

                For i As Integer = 0 To Mau.Lines.Length - 1
                    With Mau.Lines(i)
                        WS.Cells(RowIndex, 0).Value = .State
                        WS.Cells(RowIndex, 1).Value = .STT
                        WS.Cells(RowIndex, 2).Value = .KMCP
                        WS.Cells(RowIndex, 3).Value = .KyHieu
                        WS.Cells(RowIndex, 6).Value = .CongThucTinh
                        Dim D As String = Converts.ToStr(.DienGiaiCongThuc, "")
                        Try
                            WS.Cells(RowIndex, 4).Formula = "=" & GetDienGiaiHeSo(WBV, D, iHM)
                        Catch ex As Exception
                            WS.Cells(RowIndex, 4).Value = D
                        End Try
                        Dim F As String = Converts.ToStr(.CongThucTinh, "").Trim
                        If F.StartsWith("=") Then F = F.Substring(1)
                        F = ThayHeSoThongTin(WBV, ReBuildFormula(WS, F, KyHieuMap, iHM), iHM)
                        Try
                            If F = "" Then
                                WS.Cells(RowIndex, 5).Value = Converts.ToDbl(.ThanhTien, 0)
                            Else
                                WS.Cells(RowIndex, 5).Formula = "=" & F
                            End If
                        Catch ex As Exception
                            ' A formula the sheet can't read keeps the amount the grid worked out.
                            WS.Cells(RowIndex, 5).Value = Converts.ToDbl(.ThanhTien, 0)
                        End Try
                        If .Height < 0 Then WS.Cells(RowIndex, 0).EntireRow.Hidden = True
                    End With
                    RowIndex += 1
                Next
                SetBorders(WS.Range("A" & (FirstRow + 1) & ":F" & RowIndex), BorderWeight.Hairline, LineStyle.Continuous)
                RowIndex += 1
            Next
            WS.Range("F6:F" & (RowIndex + 1)).NumberFormat = "###,###,###,##0"
            WS.Range("G6").EntireColumn.Hidden = True
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Write_THKPHM", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
