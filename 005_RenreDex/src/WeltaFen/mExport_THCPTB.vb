' Fills the 'THCPTB' sheet from a compressed table string. Rows whose Nhom is 'TB' are written in
' RowIndex order as cells A to K, starting at sheet row 12. A SUMIF total row, an amount-in-words
' row and a signature block follow. The total's zero-based row index is published in THCPTB_Map
' under 'SUMRow'. The function returns False on a missing sheet, empty data or an exception;
' exceptions are passed to BrameNix.mEEr.Report.
Imports RenreDex.SG

Namespace WeltaFen
Module mExport_THCPTB

    ''' <summary>
    ''' Cleared at the start of each Write_THCPTB call, so it only holds the total row of the latest
    ''' run.
    ''' </summary>
    Friend THCPTB_Map As New Hashtable()

    Friend Function Write_THCPTB(ByVal DataTableStr As String, Infos As String, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            THCPTB_Map.Clear()
            '1. Sheet----------------------------------------------------
            'August 13, 2010
            Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("THCPTB")
            If WSheet Is Nothing Then
                Return False
            End If
            'END 13,2010
            Dim IR As Integer = 0
            Dim R As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            '
            '2. Dien du lieu___________________________________________________________
            '2.1 Read mang MDB
            Dim MDBStr As String = FenveVia.Compression.CompressFuns.DeCompressString(DataTableStr, "mHangMuc2Str")
            Dim MDB As DataTable = EtaMDB.MDBFunctions.Str2DataTable(MDBStr)
            If MDB Is Nothing Then
                Return False
            End If
            ' Only rows tagged Nhom='TB' are drawn, sorted by RowIndex. If there are no such rows,
            ' nothing is written and the result is False.
            Dim MDBRows() As DataRow = MDB.Select("(Nhom='TB')", "RowIndex")
            If MDBRows Is Nothing Then Return False
            If MDBRows.Length = 0 Then Return False

            'xoa cu de(tao lai do thay doi row/col) doi vs cai nay
            WSheet.WindowInfo.DisplayGridlines = False
            ' Earlier output in A12:K22 is wiped before rewriting, since a rerun may lay out rows
            ' and columns differently.
            With WSheet.Range("A12:K22")
                .ClearFormats()
                .Clear()
                .Font.Size = 11
            End With
            WSheet.Range("C12:C5000").NumberFormat = "@" ' Setup cho cot C>>> Neu ko se bao loi

            Dim Text As String = ""

            '3. Dien vao so hieu va ten gxd------------------------------------------------------------
            ' ko dien cai cho nay nua...
            '3. Dien du toan------------------------------------------------------------

            Dim CurrentNhom As String = ""
            Dim IC As Integer = 0
            ' IR is zero-based, so 11 is sheet row 12, the first data row.
            IR = 11

            'sua dung lai ham nay cung giong nhu cac ham 817, 818, 819, .... 
            ' 2 sub-rows: 10 & 11

            For ir2 As Integer = 0 To MDBRows.Length - 1
                Dim MDBRow As DataRow = MDBRows(ir2)
                For IC = 0 To 10

                    ' Each stored cell string is wrapped in MiraLio.WelroVan.Range, and its Value,
                    ' Formula, font flags and alignment are copied onto the sheet cell. A
                    ' non-empty Formula replaces the value that was just set.
                    R = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(MDBRow(IC), ""))

                    With WSheet.Cells(IR, IC)
                        .Value = R.Value
                        If R.Formula <> "" Then
                            .Formula = R.Formula
                        End If

                        .Font.Name = AppMain.DefaultFontName
                        .Font.Size = AppMain.DefaultFontSize
                        .Font.Bold = R.FontBold
                        .Font.Italic = R.FontItalic
                        .Font.Underline = R.FontUnderline
                        .Font.Strikethrough = R.FontStrikeout
                        ' An alignment other than these three leaves the cell's alignment
                        ' unchanged.
                        Select Case R.HorizontalAlignment
                            Case Windows.Forms.HorizontalAlignment.Left
                                .HorizontalAlignment = SpreadsheetGear.HAlign.Left
                            Case Windows.Forms.HorizontalAlignment.Center
                                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                            Case Windows.Forms.HorizontalAlignment.Right
                                .HorizontalAlignment = SpreadsheetGear.HAlign.Right
                        End Select
                    End With

                Next
                MDBRow = Nothing

                IR = IR + 1
            Next

            ' After the loop, IR is one past the last data row, so this border box covers exactly
            ' the data rows.
            Dim rg As SpreadsheetGear.IRange = WSheet.Range(11, 0, IR - 1, 10)
            SetBorders_Common(rg)

            rg = WSheet.Range(IR, 0, IR, 7)
            rg.Merge()
            rg.Value = "TỔNG CỘNG"

            ' SUMIF skips rows whose column D is blank. Example: three data rows leave IR at 14
            ' (sheet row 15), giving =SUMIF(D12:D14;"<>";I12:I14). The range ends at IR because
            ' IR, read as a one-based row number, is the last data row.
            WSheet.Cells(IR, 8).Formula = String.Format("=SUMIF(D12:D{0};""<>"";I12:I{0})", IR)
            WSheet.Cells(IR, 9).Formula = String.Format("=SUMIF(D12:D{0};""<>"";J12:J{0})", IR)
            WSheet.Cells(IR, 10).Formula = String.Format("=SUMIF(D12:D{0};""<>"";K12:K{0})", IR)

            rg = WSheet.Range(IR, 0, IR, 10)
            rg.HorizontalAlignment = SpreadsheetGear.HAlign.Right
            rg.VerticalAlignment = SpreadsheetGear.VAlign.Center
            rg.Font.Color = Drawing.Color.Blue
            rg.Font.Size = 10
            rg.Font.Bold = True

            rg = WSheet.Range(IR, 0, IR, 10)
            SetBorders_All(rg)

            ' Stored zero-based, so it is one less than the total's sheet row number.
            THCPTB_Map.Add("SUMRow", IR)
            IR = IR + 1

            ' IR now equals the total's one-based row number, so these ranges run from the first
            ' data row through the total row.
            WSheet.Cells("B12:B" & IR).HorizontalAlignment = SpreadsheetGear.HAlign.Center
            WSheet.Cells("D12:D" & IR).HorizontalAlignment = SpreadsheetGear.HAlign.Center

            WSheet.Cells("E12:K" & IR).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WSheet.Cells("E12:E" & IR).NumberFormat = "###,##0.0000"
            WSheet.Cells("F12:K" & IR).NumberFormat = "###,###,###,###,##0"

            With WSheet.Range(IR, 1, IR, 10)                    'row jum (IR) merge B -> K
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                .Font.Italic = True
                ' For .xlsx workbooks, the text of the first '@TT' row is written as a plain
                ' value; with no such row, oTmpRows(0) throws and the result is False. Other
                ' workbooks get a formula calling BangChu on K{IR}, which is the K cell of the
                ' total row.
                If WBV.ActiveWorkbook.FullName.EndsWith(".xlsx") Then
                    Dim oTmpRows As DataRow() = MDB.Select("(Nhom='@TT')", "RowIndex")
                    Text = oTmpRows(0)(1)
                    R = New MiraLio.WelroVan.Range(1, 1, Text)
                    .Value = R.Value
                Else
                    .Formula = "=""Bằng chữ: "" & BangChu(K" & IR & ") & ""./."""
                End If
            End With

            rg = WSheet.Range("Bz:Kz".Replace("z", (IR + 1)))
            SetBorders_All(rg)

            ' The two steps leave one blank row between the amount-in-words row and the signature
            ' block.
            IR = IR + 1
            IR = IR + 1
            With WSheet.Cells(IR, 2)
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .Font.Bold = True
                .Value = "NGƯỜI LẬP"
            End With
            With WSheet.Range(IR, 7, IR, 10)
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                ' cbTinhTPText supplies the place name. Only the current year is filled in, while
                ' day and month stay as dots.
                .Value = cbTinhTPText & ", ngày ... tháng ... năm " & Now.Year
                .Font.Italic = True
            End With

            IR = IR + 1
            With WSheet.Range(IR, 7, IR, 10)
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .Value = "CƠ QUAN LẬP"
                .Font.Bold = True
            End With

            IR = IR + 1

            '8.
            With WSheet.Cells("B2")
                .Value = ""
            End With

            WSheet.UsedRange.Font.Name = AppMain.DefaultFontName


            ' The shared PageSetup helper gets this sheet's last column K and the rows '10:11'
            ' among its settings.
            PageSetup(WSheet, "K", True, 95, "Dự toán Eta 2012", "Trang &P", "", "10:11", "", 1, 2, 54, 54)

            Return True


        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mExport_THCPTB.Write_THCPTB", "", Nothing)
            Return False
        End Try

    End Function
End Module
End Namespace
