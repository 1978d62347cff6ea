' Builds a fixed Vietnamese reconciliation form on a new worksheet named QT_PL06 in the workbook
' shown by a SpreadsheetGear WorkbookView. The form has a title, project fields, a three-row
' merged column header, a numbering row, three identical label blocks, explanatory notes and two
' signature areas. All text is constant except the current year in the date line, and the cHMData
' array passed in is not read. The second function takes one cHMData item, its index, a sheet and
' a row counter, and only reports success.
Imports RenreDex.SG.mSGFunctions
Namespace WeltaFen
Module mExport_QuyetToan_PL06

    ''' <summary>
    ''' Lays out the whole form in one pass on a newly added sheet and returns True, or returns
    ''' False after reporting any exception. HMDatas is accepted but never referenced, so the output
    ''' is the same for any input, including Nothing.
    ''' </summary>
    Friend Function Write_QuyetToan_PL06(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            Dim iRow As Integer = 0
            ' The result is set to True up front, and only the Catch branch turns it to False.
            Write_QuyetToan_PL06 = True
            Dim WS As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets.Add
            WS.Name = "QT_PL06"
            WS.Tab.Color = System.Drawing.Color.Red
            WS.WindowInfo.DisplayGridlines = False
            WS.PageSetup.Orientation = SpreadsheetGear.PageOrientation.Portrait

            ' The base font is applied to the whole form area A1:H70 first, so the bold size-14
            ' setting that follows overrides it for the title rows 1 and 2.
            With WS.Range("A1:H70").Font
                .Name = DefaultFontName
                .Size = DefaultFontSize
            End With

            WS.Range("A1").EntireColumn.ColumnWidth = 5
            WS.Range("B1").EntireColumn.ColumnWidth = 45
            WS.Range("C1").EntireColumn.ColumnWidth = 20
            WS.Range("D1").EntireColumn.ColumnWidth = 20
            WS.Range("E1").EntireColumn.ColumnWidth = 20
            WS.Range("F1").EntireColumn.ColumnWidth = 20
            WS.Range("G1").EntireColumn.ColumnWidth = 20
            WS.Range("H1").EntireColumn.ColumnWidth = 20

            WS.Cells("H1").Value = "Phụ lục 06"
            WS.Cells("A2").Value = "BẢNG ĐỐI CHIẾU SỐ LIỆU THANH TOÁN VỐN ĐẦU TƯ NĂM..."
            With WS.Range("A1:H2").Font
                .Bold = True
                .Size = 14
            End With
            With WS.Range("A2:H2")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
            End With
            WS.Cells("A4").Value = "Tên dự án:"
            WS.Cells("C4").Value = "Mã dự án đầu tư:"
            WS.Cells("A5").Value = "Chủ đầu tư:"
            WS.Cells("A6").Value = "Thời gian khởi công - hoàn thành:"
            WS.Cells("A7").Value = "Quyết định đầu tư được duyệt (số, ngày, tháng, năm):"
            WS.Cells("A8").Value = "Tổng mức đầu tư được duyệt:"
            WS.Cells("A9").Value = "Tình hình thanh toán vốn:"
            ' H10 is the right-aligned units note above the table's last column.
            With WS.Cells("H10")
                .Value = "Đơn vị: đồng"
                .Font.Italic = True
                .HorizontalAlignment = SpreadsheetGear.HAlign.Right
            End With
            WS.Cells("A11").Value = "STT"
            WS.Cells("B11").Value = "Nội dung"
            WS.Cells("C11").Value = "Kế hoặc năm..."
            WS.Cells("D11").Value = "Số vốn đã thanh toán trong năm…"
            WS.Cells("D12").Value = "Tổng số "
            WS.Cells("E12").Value = "Trong đó:"
            WS.Cells("E13").Value = "Thanh toán khối lượng hoàn thành"
            WS.Cells("F13").Value = "Vốn tạm ứng theo chế độ chưa thu hồi"
            WS.Cells("G11").Value = "Tổng số vốn theo kế hoạch còn lại chưa thanh toán"
            WS.Cells("H11").Value = "Ghi chú"
            ' Columns A, B, C, G and H span the three header rows 11 to 13. Column D holds the
            ' "paid in year" group: D11:F11 is its caption, D12 is its total, and E12:F12 splits
            ' into the two sub-columns E13 and F13.
            WS.Range("A11:A13").Merge()
            WS.Range("B11:B13").Merge()
            WS.Range("C11:C13").Merge()
            WS.Range("D11:F11").Merge()
            WS.Range("E12:F12").Merge()
            WS.Range("G11:G13").Merge()
            WS.Range("H11:H13").Merge()

            With WS.Range("A11:H13")
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .WrapText = True
            End With

            ' Row 14 is formatted as text before the column numbers are written into it, so they
            ' are held as text rather than numbers.
            With WS.Range("A14:H14")
                .NumberFormat = "@"
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
            End With
            Dim sTemp As String
            ' Cells(row, column) is zero-based here, so Cells(13, iTemp) is row 14. The loop fills
            ' A14 with "1" through F14 with "6" (for example, iTemp = 2 gives "3" in C14), and G14
            ' and H14 stay blank.
            For iTemp As Integer = 0 To 5
                WS.Cells(13, iTemp).Value = (iTemp + 1).ToString
            Next

            ' SetBorders_All is applied only to the header plus the numbering row (A11:H14). The
            ' data area gets SetBorders_Common further down.
            Dim Rng As SpreadsheetGear.IRange = WS.Range("A11:H14")
            Call SetBorders_All(Rng)

            ' Each label is written three times: at iRow + 1, at iRow + 15 + 1 and at iRow + 30 +
            ' 1. With iRow = 15, the first rows are 16, 31 and 46, just under the section rows 15,
            ' 30 and 45. Arithmetic binds tighter than &, so "A" & iRow + 1 gives "A16", not
            ' "A151".
            iRow = 15
            sTemp = "Vốn thanh toán trong năm (1+2+3)"
            WS.Cells("A" & iRow + 1).Value = "I"
            WS.Cells("A" & iRow + 15 + 1).Value = "I"
            WS.Cells("A" & iRow + 30 + 1).Value = "I"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp

            ' Each iRow step moves all three blocks down one row together. The fourteen labels
            ' fill rows 16–29, 31–44 and 46–59.
            iRow = iRow + 1
            sTemp = "Vốn trong nước"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp
            ' The domestic and foreign sub-rows are right-aligned in column B to set them apart
            ' from their parent line. Later formatting changes only vertical alignment and column
            ' A, so this alignment survives.
            WS.Cells("B" & iRow + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 15 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 30 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right

            iRow = iRow + 1
            sTemp = "Vốn ngoài nước"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp
            WS.Cells("B" & iRow + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 15 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 30 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right

            iRow = iRow + 1
            sTemp = "Trong đó chia ra:"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp

            iRow = iRow + 1
            sTemp = "Kế hoạch vốn trong năm"
            WS.Cells("A" & iRow + 1).Value = "1"
            WS.Cells("A" & iRow + 15 + 1).Value = "1"
            WS.Cells("A" & iRow + 30 + 1).Value = "1"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp

            iRow = iRow + 1
            sTemp = "Vốn trong nước"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp
            WS.Cells("B" & iRow + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 15 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 30 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right

            iRow = iRow + 1
            sTemp = "Vốn ngoài nước"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp
            WS.Cells("B" & iRow + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 15 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 30 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right

            iRow = iRow + 1
            sTemp = "Vốn ứng trước kế hoạch năm sau (vốn trong nước)"
            WS.Cells("A" & iRow + 1).Value = "2"
            WS.Cells("A" & iRow + 15 + 1).Value = "2"
            WS.Cells("A" & iRow + 30 + 1).Value = "2"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp

            iRow = iRow + 1
            sTemp = "Vốn còn lại kế hoạch năm trước"
            WS.Cells("A" & iRow + 1).Value = "3"
            WS.Cells("A" & iRow + 15 + 1).Value = "3"
            WS.Cells("A" & iRow + 30 + 1).Value = "3"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp

            iRow = iRow + 1
            sTemp = "Vốn trong nước"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp
            WS.Cells("B" & iRow + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 15 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 30 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right

            iRow = iRow + 1
            sTemp = "Vốn ngoài nước"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp
            WS.Cells("B" & iRow + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 15 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 30 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right

            ' Row II falls at 27, 42 and 57. Its two sub-rows, 28–29, 43–44 and 58–59, close each
            ' block.
            iRow = iRow + 1
            sTemp = "Luỹ kế vốn thanh toán từ khởi công đến hết niên độ ngân sách năm kế hoạch:"
            WS.Cells("A" & iRow + 1).Value = "II"
            WS.Cells("A" & iRow + 15 + 1).Value = "II"
            WS.Cells("A" & iRow + 30 + 1).Value = "II"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp

            iRow = iRow + 1
            sTemp = "Vốn trong nước"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp
            WS.Cells("B" & iRow + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 15 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 30 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right

            iRow = iRow + 1
            sTemp = "Vốn ngoài nước"
            WS.Cells("B" & iRow + 1).Value = sTemp
            WS.Cells("B" & iRow + 15 + 1).Value = sTemp
            WS.Cells("B" & iRow + 30 + 1).Value = sTemp
            WS.Cells("B" & iRow + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 15 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WS.Cells("B" & iRow + 30 + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right

            ' This final step leaves iRow at 29, and it is not read again.
            iRow = iRow + 1
            ' The section letters A, B and C and their captions go in rows 15, 30 and 45, the row
            ' before each block, in bold across A:H.
            WS.Cells("A15").Value = "A"
            WS.Cells("B15").Value = "Số liệu của chủ đầu tư:"
            WS.Range("A15:H15").Font.Bold = True

            WS.Cells("A30").Value = "B"
            WS.Cells("B30").Value = "Số liệu của Kho bạc nơi giao dịch:"
            WS.Range("A30:H30").Font.Bold = True

            WS.Cells("A45").Value = "C"
            WS.Cells("B45").Value = "Chênh lệch vốn thanh toán trong năm:"
            WS.Range("A45:H45").Font.Bold = True

            ' A15:H59 spans all three sections and their blocks. Changing the block size or
            ' offsets also means moving this range and the ones below it.
            Rng = WS.Range("A15:H59")
            Call SetBorders_Common(Rng)

            ' Top alignment and wrapping keep the long column-B labels inside the fixed 45-wide
            ' column.
            With WS.Range("A15:H59")
                .WrapText = True
                .VerticalAlignment = SpreadsheetGear.VAlign.Top
            End With

            ' Column A holds the section letters and the I/II/1/2/3 markers, which are centered.
            WS.Range("A15:A59").HorizontalAlignment = SpreadsheetGear.HAlign.Center

            ' The notes start at row 60, directly under the last bordered row 59.
            WS.Cells("A60").Value = "Ghi chú : + Số vốn thanh toán trong năm là số vốn được thanh toán theo niên độ NSNN theo quy định (đến hết 31/1năm sau). "
            WS.Cells("A61").Value = "               + Số vốn ứng trước kế hoạch năm sau là số vốn được thanh toán đến 31/1 năm sau."

            WS.Cells("A62").Value = "               + Số vốn kéo dài KH năm trước chuyển sang: "
            WS.Cells("A63").Value = "              - Vốn trong nước: là số vốn còn lại của KH năm trước được kéo dài thanh toán trong năm theo quy định cụ thể từng trường hợp (tối đa đến 31/1 năm sau)"
            WS.Cells("A64").Value = "              - Vốn ngoài nước: là số vốn ngoài nước được kéo dài thanh toán như vốn trong nước (như vốn vay của Cơ quan phát triển Pháp AFD...) "

            WS.Cells("B65").Value = " Cột 6: vốn tạm ứng theo chế độ còn lại chưa thu hồi đến 31/1 năm sau."

            WS.Cells("B68").Value = "Chủ đầu tư"
            WS.Cells("B69").Value = " Kế toán trưởng          Thủ trưởng đơn vị "
            WS.Cells("B70").Value = "(Ký, ghi rõ họ tên chức vụ và đóng dấu)"

            ' The year is taken from the system clock when the sheet is built, and the day and
            ' month are left as dots to fill in by hand.
            WS.Cells("F67").Value = "Ngày . . .tháng. . . năm " & Now.Year
            WS.Cells("F68").Value = "Kho bạc nhà nước"
            WS.Cells("F69").Value = "Thủ trưởng đơn vị"
            WS.Cells("F70").Value = "(Ký, ghi rõ họ tên chức vụ và đóng dấu)"

            WS.Cells("B68").Font.Bold = True
            WS.Cells("F68").Font.Bold = True

            ' The treasury signature lines are merged across F:H. The centering below then places
            ' them in the middle of those three columns.
            WS.Range("F67:H67").Merge()
            WS.Range("F68:H68").Merge()
            WS.Range("F69:H69").Merge()
            WS.Range("F70:H70").Merge()
            ' The centering range reaches row 80, past the last written row 70, and it also
            ' centers the investor signature text in column B.
            WS.Range("A67:H80").HorizontalAlignment = SpreadsheetGear.HAlign.Center

            ' This only drops the local reference; the finished sheet stays in the workbook.
            WS = Nothing
        Catch ex As Exception
            ' The error is reported under this function's name. If the exception comes after the
            ' sheet is added, the partly filled sheet remains in the workbook.
            Call BrameNix.mEEr.Report(ex, "Write_QuyetToan_PL06", "", Nothing)
            Write_QuyetToan_PL06 = False
        End Try
    End Function

    ''' <summary>
    ''' Takes one cHMData item, its index, a view, a sheet and a ByRef row counter, but only sets
    ''' its result to True. RowIndex comes back unchanged and nothing is written to WS.
    ''' </summary>
    Friend Function Write_QuyetToan_PL06_HM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, _
                                            ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, _
                                            ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer) As Boolean
        Try
            Write_QuyetToan_PL06_HM = True
        Catch ex As Exception
            ' The Catch branch mirrors the main function: report under this name and return False.
            Call BrameNix.mEEr.Report(ex, "Write_QuyetToan_PL06_HM", "", Nothing)
            Write_QuyetToan_PL06_HM = False
        End Try
    End Function
End Module
End Namespace
