' Compares, for each index of MyCT.HangMucs, a value recorded from Excel with one recorded from
' the software in the shared SUM_DGTH table. It shows one message if any pair differs by one or
' more. SUM_DGTH must hold these entries before SoSanhKQ is called.
Namespace ExportExcel_QT
Module mSoSanhKQua
    ''' <summary>
    ''' Keys are InExcel_ or InSoft_ plus a zero-based index; InExcel values may carry extra
    ''' semicolon-separated parts.
    ''' </summary>
    Friend SUM_DGTH As New Hashtable
    Friend Function SoSanhKQ(WB As SpreadsheetGear.IWorkbook) As Boolean
        Try
            If WB Is Nothing OrElse WB.WorkbookSet Is Nothing Then Return False
            WB.WorkbookSet.Calculate()

            If MyCT Is Nothing OrElse MyCT.HangMucs Is Nothing Then Return False

            Dim nHM As Integer = MyCT.HangMucs.Count()
            Dim InExcel As Double
            Dim InSoft As Double

            Dim IsChk_SoSanh As Boolean = False
            Dim HM_ErrList As String = ""

            'So sanh du lieu
            If Not SUM_DGTH Is Nothing AndAlso SUM_DGTH.Count > 0 Then
                With SUM_DGTH
                    For i As Integer = 0 To nHM - 1
                        If SUM_DGTH.ContainsKey("InExcel_" & i) AndAlso SUM_DGTH.ContainsKey("InSoft_" & i) Then
                            ' Only the part before the first semicolon is compared.
                            InExcel = BrameNix.Converts.ToDbl(Split(CStr(SUM_DGTH.Item("InExcel_" & i)), ";")(0), 0)
                            InSoft = BrameNix.Converts.ToDbl(SUM_DGTH.Item("InSoft_" & i), 0)
                            ' For example, 1000.4 against 999.6 differ by 0.8 and pass, while 1000
                            ' against 998.5 differ by 1.5 and are flagged.
                            If Math.Abs(InExcel - InSoft) >= 1 Then
                                IsChk_SoSanh = True
                                HM_ErrList = HM_ErrList & vbCrLf & "HM_" & i & "  DGTH: " & "     " & BrameNix.Converts.FormatDouble(InSoft, 0, True, True) & " - " & BrameNix.Converts.FormatDouble(InExcel, 0, True, True) & " = " & BrameNix.Converts.FormatDouble(InSoft - InExcel, 0, True, True)
                            End If
                        End If
                    Next
                End With
            End If

            If IsChk_SoSanh Then
                MsgBox("Bạn vui lòng chạy lại tất cả các sheet trước khi xuất sang Excel để đảm bảo dữ liệu không bị lệch khi xuất ra file Excel.", MsgBoxStyle.Information)
            End If
            ' True means the check ran, even after a mismatch message; an exception is reported
            ' and the function then returns False.
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "SoSanhKQ", "", Nothing)
        End Try
    End Function


End Module
End Namespace
