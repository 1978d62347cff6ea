' Writes a description of an interpolation table into a worksheet: labelled rows for its name,
' legal basis, note, money unit and interpolation method, then one row holding its X values in
' column order. A row cursor passed by reference is advanced as rows are written, so the caller
' sees where the next block should start. Exceptions are reported through mEEr.Report and turned
' into a False result.
Imports RenreDex.Enums.mEnums
Imports SpreadsheetGear

Namespace WeltaFen
Module mExport_NoiSuy

#Region "Xuất bảng nội suy"
    ''' <summary>
    ''' Returns True only when at least one data row was written; RowIndex then points eight rows
    ''' below the X row.
    ''' </summary>
    Private Function Write_NoiSuy_Table(ByRef WS As IWorksheet, ByVal NSTB As Zendaria.EtaData.cNoiSuyTable, ByRef RowIndex As Integer) As Boolean

        Try

            ' A missing table writes nothing and leaves RowIndex unchanged.
            If NSTB Is Nothing Then
                Return False
            End If

            Dim RN As IRange
            ' Each label is merged across columns 1–2 and right-aligned so it sits next to its
            ' value in column 3.
            RN = WS.Cells(RowIndex, 1, RowIndex, 2)
            RN.Merge()
            RN.Value = "Tên hàm:"
            RN.HorizontalAlignment = HAlign.Right
            WS.Cells(RowIndex, 3).Value = NSTB.FunctionName
            RowIndex += 1

            RN = WS.Cells(RowIndex, 1, RowIndex, 2)
            RN.Merge()
            RN.Value = "Áp dụng theo:"
            RN.HorizontalAlignment = HAlign.Right
            WS.Cells(RowIndex, 3).Value = NSTB.VanBanApDung
            RowIndex += 1

            RN = WS.Cells(RowIndex, 1, RowIndex, 2)
            RN.Merge()
            RN.Value = "Ghi chú:"
            RN.HorizontalAlignment = HAlign.Right
            WS.Cells(RowIndex, 3).Value = NSTB.Description
            RowIndex += 1

            RN = WS.Cells(RowIndex, 1, RowIndex, 2)
            RN.Merge()
            RN.Value = "Đơn vị biến số:"
            RN.HorizontalAlignment = HAlign.Right
            ' An enum value not listed here leaves column 3 blank, but the row is still consumed.
            Select Case NSTB.DonViTien
                Case DVTinhTienEnum.Dong
                    WS.Cells(RowIndex, 3).Value = "1"
                Case DVTinhTienEnum.Nghin_Dong
                    WS.Cells(RowIndex, 3).Value = "Nghìn"
                Case DVTinhTienEnum.Trieu_Dong
                    WS.Cells(RowIndex, 3).Value = "Triệu"
                Case DVTinhTienEnum.Ty_Dong
                    WS.Cells(RowIndex, 3).Value = "Tỷ"
            End Select
            RowIndex += 1

            RN = WS.Cells(RowIndex, 1, RowIndex, 2)
            RN.Merge()
            RN.Value = "Phương pháp nội suy:"
            RN.HorizontalAlignment = HAlign.Right
            Select Case NSTB.PPNoiSuy
                Case PPNoiSuyEnum.Can_Duoi
                    WS.Cells(RowIndex, 3).Value = "Lấy cận dưới"
                Case PPNoiSuyEnum.Can_Tren
                    WS.Cells(RowIndex, 3).Value = "Lấy cận trên"
                Case PPNoiSuyEnum.TuyenTinh
                    WS.Cells(RowIndex, 3).Value = "Nội suy tuyến tính"
            End Select
            RowIndex += 1

            ' The rows are sorted by their RowIndex column, which sets the left-to-right order of
            ' the X values.
            Dim DR() As DataRow = NSTB.Data.Select("", "RowIndex")
            '-- Vòng lặp theo row
            If DR Is Nothing Then Return False
            ' An empty table still leaves the five header rows written and RowIndex advanced by
            ' five.
            If DR.Length = 0 Then Return False

            Dim Key As String
            For I As Integer = 0 To DR.Length - 1
                Key = CStr(DR(I).Item("X"))
                WS.Cells(RowIndex, 1 + I).Value = Key
            Next

            ' The X values sit on the current row, and rows +1 to +7 are left untouched.
            RowIndex += 8
            Return True

        Catch ex As Exception
            ' RowIndex may already have been advanced when this is reached.
            BrameNix.mEEr.Report(ex, "mExport_NoiSuy.Write_NoiSuy_Table", "", Nothing)
            Return False
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Returns True unless an exception is raised, which is reported under this method's name.
    ''' </summary>
    Friend Function Write_NoiSuy(ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try

            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mExport_NoiSuy.Write_NoiSuy", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
