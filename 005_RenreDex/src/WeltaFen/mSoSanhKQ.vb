' Compares per-item totals recorded during the export, pairing "InExcel_i" with "InSoft_i" in
' SUM_DGTH and SUM_THKPHM, after recalculating the workbook set. If any pair differs by 1 or more,
' one message asks the user to rerun the sheets before exporting.
Imports SpreadsheetGear

Imports BrameNix
Imports BrameNix.Converts

Namespace WeltaFen
Module mSoSanhKQ
    ''' <summary>
    ''' Both tables are cleared at the start of each export. Values stored under "InExcel_" keys may
    ''' hold several parts separated by ";", and only the first part is compared.
    ''' </summary>
    Friend SUM_DGTH As New Hashtable
    Friend SUM_THKPHM As New Hashtable

    ''' <summary>
    ''' Returns False when the workbook, its workbook set, MyCT or MyCT.HangMucs is missing, or on
    ''' an exception; otherwise it returns True, even when a mismatch message was shown.
    ''' </summary>
    Friend Function SoSanhKQ(ByVal WB As IWorkbook) As Boolean
        Try
            If WB Is Nothing OrElse WB.WorkbookSet Is Nothing Then
                Return False
            End If

            WB.WorkbookSet.Calculate()

            If MyCT Is Nothing OrElse MyCT.HangMucs Is Nothing Then
                Return False
            End If

            Dim TongHMSoft As Integer = MyCT.HangMucs.Count

            Dim Value_InExcel, Value_InSoft As Double

            Dim bSub As Boolean

            Dim sNoiDung As String
            bSub = False
            sNoiDung = ""

            If SUM_DGTH IsNot Nothing AndAlso SUM_DGTH.Count > 0 Then
                With SUM_DGTH
                    ' Only indexes from 0 to the item count minus one that have both keys are
                    ' checked. For example, "1500.4;x" against "1499" gives a difference of 1.4
                    ' and is flagged, while a difference of 0.6 is not.
                    For ith As Integer = 0 To TongHMSoft - 1
                        If SUM_DGTH.ContainsKey("InExcel_" & ith) AndAlso SUM_DGTH.ContainsKey("InSoft_" & ith) Then
                            Value_InExcel = ToDbl(Split(SUM_DGTH("InExcel_" & ith), ";")(0), 0)
                            Value_InSoft = ToDbl(SUM_DGTH("InSoft_" & ith), 0)
                            If Math.Abs(Value_InExcel - Value_InSoft) >= 1 Then
                                bSub = True
                                sNoiDung &= vbCrLf & "HM_" & ith & "  DGTH: " & FormatDouble(Value_InSoft, 0, True, True) & " - " & FormatDouble(Value_InExcel, 0, True, True) & " = " & FormatDouble(Value_InSoft - Value_InExcel, 0, True, True)
                            End If
                        End If
                    Next
                End With
            End If

            If SUM_THKPHM IsNot Nothing AndAlso SUM_THKPHM.Count > 0 Then
                With SUM_THKPHM
                    For ith As Integer = 0 To TongHMSoft - 1
                        If SUM_THKPHM.ContainsKey("InExcel_" & ith) AndAlso SUM_THKPHM.ContainsKey("InSoft_" & ith) Then
                            Value_InExcel = ToDbl(Split(SUM_THKPHM("InExcel_" & ith), ";")(0), 0)
                            Value_InSoft = ToDbl(SUM_THKPHM("InSoft_" & ith), 0)
                            If Math.Abs(Value_InExcel - Value_InSoft) >= 1 Then
                                bSub = True
                                sNoiDung &= vbCrLf & "HM_" & ith & "  THKPHM: " & FormatDouble(Value_InSoft, 0, True, True) & " - " & FormatDouble(Value_InExcel, 0, True, True) & " = " & FormatDouble(Value_InSoft - Value_InExcel, 0, True, True)
                            End If
                        End If
                    Next
                End With
            End If

            ' A single fixed message is shown, however many items differ.
            If bSub Then
                MsgBox("Bạn vui lòng chạy lại tất cả các sheet trước khi xuất sang Excel để đảm bảo dữ liệu không bị lệch khi xuất ra file Excel.", MsgBoxStyle.Information)
            End If

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "SoSanhKQ", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
