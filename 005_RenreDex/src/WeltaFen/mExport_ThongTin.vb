' Fills the "Thông tin" sheet of the view's active workbook with export details and project
' fields, and returns whether this succeeded. Four label and value pairs go into columns D and E
' from row 16. A delimited text is then split into fields placed in E5 to E12. Numeric codes
' become fixed label text. A missing sheet or any exception yields False.
Imports BrameNix

Namespace WeltaFen
Module mExport_ThongTin
    Friend Function Write_ThongTin(ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            Dim ws As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("Thông tin")
            ' Without this guard, every later cell write would fail on a missing sheet.
            If ws Is Nothing Then Return False

            ' Each write uses irow + 1, so starting at 15 puts the four pairs on rows 16 to 19.
            ' The last increment leaves irow at 19, and nothing reads it.
            Dim irow As Integer = 15

            With ws
                .Cells("D" & irow + 1).Value = "Xuất ra từ phiên bản"
                .Cells("E" & irow + 1).Value = MiraLio.mSystem.MyVersion()

                irow = irow + 1
                .Cells("D" & irow + 1).Value = "Thời gian xuất"
                .Cells("E" & irow + 1).Value = BrameNix.DateTime.mDateTime.DateTime2Str(Now)

                irow = irow + 1
                .Cells("D" & irow + 1).Value = "Tỉnh TP"
                .Cells("E" & irow + 1).Value = cbTinhTPText

                irow = irow + 1
                .Cells("D" & irow + 1).Value = "Đơn giá"
                .Cells("E" & irow + 1).Value = cbDonGiaText

                irow = irow + 1
            End With

            ' Fields are indexed by position, so each optional cell checks the array length first.
            Dim Thong_Tins() As String = Split(ThongTinCT, ConstDefinition.sp_iDataRow)
            With ws
                .Cells("E5").Value = Thong_Tins(0)
                ' Fields are not placed in order: index 3 goes to E6, 1 to E7 and 2 to E8. With
                ' three fields, E5, E7 and E8 are filled and E6 is left as it was.
                If Thong_Tins.Length >= 4 Then
                    ' The "@" text format is set before the value so the sheet keeps it as text
                    ' instead of turning it into a number or date.
                    .Cells("E6").NumberFormat = "@"
                    .Cells("E6").Value = Thong_Tins(3)
                End If
                If Thong_Tins.Length >= 2 Then
                    .Cells("E7").NumberFormat = "@"
                    .Cells("E7").Value = Thong_Tins(1)
                End If
                If Thong_Tins.Length >= 3 Then
                    .Cells("E8").NumberFormat = "@"
                    .Cells("E8").Value = Thong_Tins(2)
                End If
                If Thong_Tins.Length >= 5 Then
                    ' Codes 0 to 4 each pick a label, and any other result gets the same label as
                    ' code 0.
                    Select Case Converts.ToInt(Thong_Tins(4), 0)
                        Case 0
                            .Cells("E9").Value = "Công trình dân dụng"
                        Case 1
                            .Cells("E9").Value = "Công trình công nghiệp"
                        Case 2
                            .Cells("E9").Value = "Công trình giao thông"
                        Case 3
                            .Cells("E9").Value = "Công trình thủy lợi"
                        Case 4
                            .Cells("E9").Value = "Công trình hạ tầng kỹ thuật"
                        Case Else
                            .Cells("E9").Value = "Công trình dân dụng"
                    End Select
                End If

                If Thong_Tins.Length >= 6 Then
                    ' Codes 0 to 2 pick a label, and other values fall back to the code 0 label.
                    Select Case Converts.ToInt(Thong_Tins(5), 0)
                        Case 0
                            .Cells("E10").Value = "Thiết kế 1 bước"
                        Case 1
                            .Cells("E10").Value = "Thiết kế 2 bước"
                        Case 2
                            .Cells("E10").Value = "Thiết kế 3 bước"
                        Case Else
                            .Cells("E10").Value = "Thiết kế 1 bước"
                    End Select
                End If

                If Thong_Tins.Length >= 7 Then
                    ' Codes 0 to 4 pick a label, and other values fall back to the code 0 label.
                    Select Case Converts.ToInt(Thong_Tins(6), 0)
                        Case 0
                            .Cells("E11").Value = "Cấp 1"
                        Case 1
                            .Cells("E11").Value = "Cấp 2"
                        Case 2
                            .Cells("E11").Value = "Cấp 3"
                        Case 3
                            .Cells("E11").Value = "Cấp 4"
                        Case 4
                            .Cells("E11").Value = "Cấp ĐB"
                        Case Else
                            .Cells("E11").Value = "Cấp 1"
                    End Select
                End If

                If Thong_Tins.Length >= 8 Then
                    .Cells("E12").Value = Thong_Tins(7)
                End If

            End With
            Return True
        Catch ex As Exception
            ' The error is both shown to the user and passed to mEEr.Report before returning
            ' False.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            mEEr.Report(ex, "Write_ThongTin", "", Nothing)
            Return False
        End Try
    End Function
End Module
End Namespace
