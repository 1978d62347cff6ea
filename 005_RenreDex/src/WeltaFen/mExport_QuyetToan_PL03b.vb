' Builds a fixed, print-ready appendix sheet titled "Phụ lục số 03.b" on a new worksheet of the
' workbook shown in a WorkbookView, writing only fixed labels and placeholders. The one function
' lays the sheet out from top to bottom: column widths and fonts, a merged two-line title, a
' two-row column header, a numbered caption row, placeholder body rows for two payment groups, and
' a dated three-party signature block. Any exception is reported through BrameNix.mEEr.Report and
' becomes a False result, so callers see only success or failure.
Imports CoreMathJg.cCongThuc
Imports BrameNix.Extensions
Imports ZenriRen
Imports RenreDex.SG.mSGFunctions
Imports System.Drawing
Namespace WeltaFen
Module mExport_QuyetToan_PL03b
    ''' <summary>
    ''' Returns True once every step has run. The worksheet is added first, so after a failure
    ''' whatever was already written stays in the workbook.
    ''' </summary>
    Friend Function Write_QuyetToan_PL03b(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            ' The new sheet goes into WBV.ActiveWorkbook, so the caller must have a workbook open
            ' in the view.
            Dim ws As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets.Add()
            ws.Name = "QT_PL03b"
            ws.Tab.Color = Color.Red
            ws.WindowInfo.DisplayGridlines = False
            ws.PageSetup.Orientation = SpreadsheetGear.PageOrientation.Portrait
            ws.Range("A1").EntireColumn.ColumnWidth = 8
            ws.Range("B1").EntireColumn.ColumnWidth = 35
            ws.Range("C1").EntireColumn.ColumnWidth = 18
            ws.Range("D1").EntireColumn.ColumnWidth = 22
            ws.Range("E1").EntireColumn.ColumnWidth = 22
            ws.Range("F1").EntireColumn.ColumnWidth = 15

            ' Later steps address cells by zero-based row and column indexes, unlike the A1-style
            ' addresses used elsewhere.
            Dim iR As Integer = 0
            ' The default font covers A1:F20, which spans every row the form uses (1 to 17). The
            ' title rows are then overridden to bold 14 pt.
            With ws.Range("A1:F20").Font
                .Name = AppMain.DefaultFontName
                .Size = AppMain.DefaultFontSize
            End With
            ws.Cells("F1").Value = "Phụ lục số 03.b"

            ws.Cells("A2").Value = "BẢNG KÊ XÁC NHẬN KHỐI LƯỢNG  ĐỀN BÙ "
            ws.Cells("A3").Value = "GIẢI PHÓNG MẶT BẰNG ĐÃ THỰC HIỆN"
            With ws.Range("A2:F2")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
            End With
            With ws.Range("A3:F3")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
            End With
            With ws.Range("A1:F4").Font
                .Bold = True
                .Size = 14
            End With

            ' FHead
            With ws.Range("A5:A6")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "STT"
            End With
            With ws.Range("B5:B6")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "Nội dung"
            End With
            With ws.Range("C5:D5")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "QĐ phê duyệt phương án đền bù GPMB"
            End With
            ws.Range("C6").Value = "Số, ngày," & vbCrLf & "tháng, năm"
            ws.Range("D6").Value = "Số tiền"
            With ws.Range("E5:E6")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "Số tiền Hội đồng đền bù GPMB đã chi trả cho đơn vị thụ hưởng theo phương án được duyệt"
            End With
            ' This right alignment does not last, because the A5:F6 block below re-centres every
            ' header cell.
            With ws.Range("F5:F6")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Right
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "Ghi chú"
            End With

            With ws.Range("A5:F6")
                .Font.Bold = True
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .WrapText = True
            End With

            ' Only row 5 gets a fixed height. Row 6 keeps its default height, with wrapped text.
            ws.Range("A5").EntireRow.RowHeight = 16
            SetBorders_All(ws.Range("A5:F6"))
            ' Zero-based row 6 is sheet row 7, so Range(6, 0, 6, 5) is A7:F7, the caption row
            ' directly under the header.
            iR = 6
            SetBorders_All(ws.Range(iR, 0, iR, 5))
            With ws.Range(iR, 0, iR, 5)
                ' The caption cells are formatted as text and centred before their numbers are
                ' written.
                .NumberFormat = "@"
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
            End With

            'FCaption
            For c As Integer = 0 To 5
                ' Column c gets c + 1, so A7 holds 1 and F7 holds 6, numbering the six columns.
                ws.Cells(iR, c).Value = c + 1
            Next

            'FBody
            SetBorders_Common(ws.Range("A8:F13"))
            ' Body rows 8 to 13 are bordered as one block. Rows 9, 10 and 13 carry dotted
            ' placeholders to be filled in by hand, and rows 11 and 13 have no item number.
            ws.Cells("A8").Value = "I"
            ws.Cells("B8").Value = "Thanh toán cho các cơ quan, tổ chức:"
            ws.Range("A8:F8").Font.Bold = True
            ws.Cells("A9").Value = "1"
            ws.Cells("B9").Value = "..........."
            ws.Cells("A10").Value = "2"
            ws.Cells("B10").Value = "..........."
            ws.Cells("A12").Value = "II"
            ws.Cells("B12").Value = "Thanh toán trực tiếp cho hộ dân:"
            ws.Range("A12:F12").Font.Bold = True
            ws.Cells("A13").Value = ""
            ws.Cells("B13").Value = "..........."
            With ws.Range("E15:F15")

                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                ' Only the year comes from the clock at export time. Day and month stay as dots to
                ' be written on the printed form.
                .Value = " Ngày ... tháng ... năm " & Now.Year
                .Font.Italic = True
            End With

            ' Row 16 names the three signers, each spanning two columns (A:B, C:D, E:F). These
            ' spans match the row 17 signing instructions below.
            With ws.Range("A16:B16")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "Chủ đầu tư"
                .Font.Bold = True
            End With
            With ws.Range("C16:D16")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "Đại diện chính quyền" & vbCrLf & "địa phương"
                .Font.Bold = True
            End With
            With ws.Range("E16:F16")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "Hội đồng đền bù GPMB"
                .Font.Bold = True
            End With

            With ws.Range("A17:B17")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "(Ký, ghi rõ họ tên chức vụ và đóng dấu)"
                .Font.Italic = True
            End With
            With ws.Range("C17:D17")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "(Ký, ghi rõ họ tên chức vụ và đóng dấu)"
                .Font.Italic = True
            End With
            With ws.Range("E17:F17")
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Value = "(Ký, ghi rõ họ tên chức vụ và đóng dấu)"
                .Font.Italic = True
            End With

            ' Centres column A from the header through the last body row, including the Roman
            ' numerals in A8 and A12.
            ws.Range("A5:A13").HorizontalAlignment = SpreadsheetGear.HAlign.Center
            ws = Nothing
            Return True
        Catch ex As Exception
            ' The function name is passed so the report identifies where the failure happened. The
            ' False return then tells the caller the sheet was not completed.
            BrameNix.mEEr.Report(ex, "Write_QuyetToan_PL03b", "", Nothing)
            Return False
        End Try
    End Function
End Module
End Namespace
