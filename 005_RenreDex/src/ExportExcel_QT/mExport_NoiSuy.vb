Namespace ExportExcel_QT
Module mExport_NoiSuy
    ''' <summary>
    ''' Writes one interpolation table into WS starting at RowIndex and, because RowIndex is ByRef,
    ''' leaves the caller's cursor on the row after the block. Each header row merges columns 1 to 2
    ''' of that row as a right-aligned label and puts the value in column 3.
    ''' </summary>
    Private Function Write_NoiSuy_Table(ByRef WS As SpreadsheetGear.IWorksheet, ByVal NSTB As Zendaria.EtaData.cNoiSuyTable, ByRef RowIndex As Integer) As Boolean
        Try

            ' A missing table returns False before any cell is written, so RowIndex is unchanged.
            If NSTB Is Nothing Then Return False

            '1. Tên hàm nội suy
            With WS.Cells(RowIndex, 1, RowIndex, 2)
                .Merge()
                .Value = "Tên hàm:"
                .HorizontalAlignment = SpreadsheetGear.HAlign.Right
            End With
            WS.Cells(RowIndex, 3).Value = NSTB.FunctionName
            RowIndex = RowIndex + 1

            '2. Áp dụng theo văn bản pháp quy nào
            With WS.Cells(RowIndex, 1, RowIndex, 2)
                .Merge()
                .Value = "Áp dụng theo:"
                .HorizontalAlignment = SpreadsheetGear.HAlign.Right
            End With
            WS.Cells(RowIndex, 3).Value = NSTB.VanBanApDung
            RowIndex = RowIndex + 1

            '3. Ghi chú
            With WS.Cells(RowIndex, 1, RowIndex, 2)
                .Merge()
                .Value = "Ghi chú:"
                .HorizontalAlignment = SpreadsheetGear.HAlign.Right
            End With
            WS.Cells(RowIndex, 3).Value = NSTB.Description
            RowIndex = RowIndex + 1

            '4. Đơn vị tính biến độc lập
            With WS.Cells(RowIndex, 1, RowIndex, 2)
                .Merge()
                .Value = "Đơn vị biến số:"
                .HorizontalAlignment = SpreadsheetGear.HAlign.Right
            End With
            ' A unit value outside these four cases leaves column 3 blank, but the row is still
            ' used.
            Select Case NSTB.DonViTien
                Case Enums.mEnums.DVTinhTienEnum.Dong
                    WS.Cells(RowIndex, 3).Value = "1"
                Case Enums.mEnums.DVTinhTienEnum.Nghin_Dong
                    WS.Cells(RowIndex, 3).Value = "Nghìn"
                Case Enums.mEnums.DVTinhTienEnum.Trieu_Dong
                    WS.Cells(RowIndex, 3).Value = "Triệu"
                Case Enums.mEnums.DVTinhTienEnum.Ty_Dong
                    WS.Cells(RowIndex, 3).Value = "Tỷ"
            End Select
            RowIndex = RowIndex + 1

            '5. Phương pháp nội suy
            With WS.Cells(RowIndex, 1, RowIndex, 2)
                .Merge()
                .Value = "Phương pháp nội suy:"
                .HorizontalAlignment = SpreadsheetGear.HAlign.Right
            End With
            Select Case NSTB.PPNoiSuy
                Case Enums.mEnums.PPNoiSuyEnum.Can_Duoi
                    WS.Cells(RowIndex, 3).Value = "Lấy cận dưới"
                Case Enums.mEnums.PPNoiSuyEnum.Can_Tren
                    WS.Cells(RowIndex, 3).Value = "Lấy cận trên"
                Case Enums.mEnums.PPNoiSuyEnum.TuyenTinh
                    WS.Cells(RowIndex, 3).Value = "Nội suy tuyến tính"
            End Select
            RowIndex = RowIndex + 1

            ' An empty filter with sort "RowIndex" takes every row of NSTB.Data, ordered by its
            ' RowIndex column.
            Dim DRs() As DataRow = NSTB.Data.Select("", "RowIndex")
            If DRs Is Nothing Then Return False
            ' With no data rows the function returns False after the five header rows are already
            ' written and RowIndex has moved down by 5.
            If DRs.Length = 0 Then Return False

            '6. Dữ liệu nội suy
            Dim X_TXT As String
            For I As Integer = 0 To DRs.Length - 1
                X_TXT = DRs(I).Item("X")
                WS.Cells(RowIndex, 1 + I).Value = X_TXT
            Next
            ' Starting at row 10, the header rows use 10 to 14, the X values use row 15, and the
            ' caller gets RowIndex 23.
            RowIndex = RowIndex + 8
            Return True

        Catch ex As Exception
            ' Any exception is reported under this method's name, and False is returned with
            ' RowIndex at whatever row it had reached.
            BrameNix.mEEr.Report(ex, "mExport_NoiSuy.Write_NoiSuy_Table", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True as soon as it runs; the catch reports an exception under this method's name and
    ''' returns False.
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
