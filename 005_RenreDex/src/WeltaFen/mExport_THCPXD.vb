' Fills the 'THCPXD' sheet from a compressed table string whose rows, sorted by RowIndex, line up
' one-to-one with zero-based sheet rows. Rows 6 to 8 take column 1 of the matching source rows.
' From row 10 on, each source row becomes a cost line whose columns D to H are formulas that link
' to 'THKPHM', apply VAT and add up. The last written line becomes column totals, followed by an
' amount-in-words row. The function reads THKPHM_Map and HSCP_Map as filled elsewhere; missing
' keys leave the copied values in place.
Imports RenreDex.SG

Namespace WeltaFen
Module mExport_THCPXD
    Friend THCPXD_Map As New Hashtable()

    Friend Function Write_THCPXD(ByVal DataTableStr As String, Infos As String, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            THCPXD_Map.Clear()
            '1. Sheet----------------------------------------------------
            'August 13, 2010
            Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("THCPXD")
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
            ' An empty filter keeps every row. Fewer than nine rows makes the header lookups below
            ' throw, which is caught and returns False.
            Dim MDBRows() As DataRow = MDB.Select("", "RowIndex")
            If MDBRows Is Nothing Then Return False
            If MDBRows.Length = 0 Then Return False
            Dim Text As String = ""

            '3. Dien vao so hieu va ten gxd------------------------------------------------------------    
            IR = 6
            ' Source row index and zero-based sheet row are the same, so source row 6 lands on
            ' sheet row 7, column B.
            Text = MDBRows(IR)(1)
            R = New MiraLio.WelroVan.Range(1, 1, Text)
            WSheet.Cells(IR, 1).Value = R.Value
            '4
            IR = 7
            Text = MDBRows(IR)(1)
            R = New MiraLio.WelroVan.Range(1, 1, Text)
            WSheet.Cells(IR, 1).Value = R.Value
            '5
            IR = 8
            Text = MDBRows(IR)(1)
            R = New MiraLio.WelroVan.Range(1, 1, Text)
            WSheet.Cells(IR, 1).Value = R.Value


            '3. Dien du toan------------------------------------------------------------

            Dim CurrentNhom As String = ""
            Dim IC As Integer = 0

            'sua dung lai ham nay cung giong nhu cac ham 817, 818, 819, .... 
            ' 2 sub-rows: 10 & 11

            Dim hsVAT As Integer = 0
            ' hsVAT is used as a row index on the 'Thông tin' sheet. A value of 0 or a missing key
            ' means a flat 10% is used instead.
            If HSCP_Map.ContainsKey("hsVAT") Then
                hsVAT = BrameNix.Converts.ToInt((HSCP_Map("hsVAT")), 0)
            End If


            ' The last source row is not drawn here; it supplies the amount-in-words text later. I
            ' - 10 is the item's position (0 for the first line) and selects its keys in
            ' THKPHM_Map.
            For I As Integer = 10 To MDBRows.Length - 2  'ko ghi tong khu dong???
                IR = I
                Dim MDBRow As DataRow = MDBRows(I)
                CurrentNhom = BrameNix.Converts.ToStr(MDBRow("Nhom"), "")

                For IC = 0 To 7

                    Text = MDBRow(IC)
                    R = New MiraLio.WelroVan.Range(1, 1, Text)
                    Text = R.Value

                    ' Only R.Value is written, so any formula in the source cell is dropped.
                    WSheet.Cells(IR, IC).Value = Text

                Next

                'THKPHM_Map
                If THKPHM_Map.ContainsKey("G" & (I - 10)) Then
                    ' Example: THKPHM_Map('G0') = 11 makes column D of the first line
                    ' ='THKPHM'!F12.
                    WSheet.Cells(IR, 3).Formula = "='THKPHM'!F" & (BrameNix.Converts.ToInt(THKPHM_Map("G" & (I - 10)), 0) + 1)
                End If

                ' Each item reads its own rate column on 'Thông tin', starting at mMath.ABCHex(4)
                ' for the first item and moving one column right per item, at row hsVAT + 1. E is
                ' D times that rate, and F is D plus E.
                If hsVAT > 0 Then
                    'October 22, 2010
                    WSheet.Cells(IR, 4).Formula = "=D" & (IR + 1) & "*'Thông tin'!" & mMath.ABCHex(4 + (I - 10)) & (hsVAT + 1)

                Else
                    WSheet.Cells(IR, 4).Formula = "=D" & (IR + 1) & "*10%"
                End If

                WSheet.Cells(IR, 5).Formula = "=D" & (IR + 1) & "+E" & (IR + 1)

                If THKPHM_Map.ContainsKey("Gxdlt" & (I - 10)) Then
                    WSheet.Cells(IR, 6).Formula = "='THKPHM'!F" & (BrameNix.Converts.ToInt(THKPHM_Map("Gxdlt" & (I - 10)), 0) + 1)
                End If

                ' H adds F and G. G links to the item's 'Gxdlt' row on THKPHM when one is mapped.
                WSheet.Cells(IR, 7).Formula = "=Fz+Gz".Replace("z", (IR + 1))
                MDBRow = Nothing

                ' Only the first 'SUM' row is kept, because later ones fail the ContainsKey check.
                If CurrentNhom = "SUM" AndAlso Not THCPXD_Map.ContainsKey("SUMRow") Then
                    THCPXD_Map.Add("SUMRow", IR)
                End If

            Next

            ' IR is now the last written row, MDBRows.Length - 2.
            Dim rg As SpreadsheetGear.IRange = WSheet.Range("A11:H" & (IR + 1))
            SetBorders(rg, SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.Continous)
            'format
            WSheet.Range("B11:B" & (IR + 1)).HorizontalAlignment = SpreadsheetGear.HAlign.Center
            WSheet.Range("D11:H" & (IR + 1)).NumberFormat = "###,###,###,###,##0"
            '4. Tong cong...
            If CurrentNhom = "SUM" Then
                With WSheet.Cells("A" & (IR + 1) & ":H" & (IR + 1)).Font
                    .Bold = True
                    .Color = Drawing.Color.Blue
                End With

                rg = WSheet.Range("A" & (IR + 1) & ":H" & (IR + 1))
                SetBorders(rg, SpreadsheetGear.BorderWeight.Medium, SpreadsheetGear.LineStyle.Continous)
            End If

            Dim C2 As Integer = 0
            ' Columns D to H (3 to 7) of the last written row are overwritten with the SUM of rows
            ' 11 through the row above, whatever its Nhom. Example: 20 source rows leave IR at 18,
            ' so sheet row 19 gets =SUM(D11:D18).
            For C2 = 3 To 7
                WSheet.Cells(mMath.ABCHex(C2) & (IR + 1)).Formula = "=SUM(" & mMath.ABCHex(C2) & "11:" & mMath.ABCHex(C2) & (IR) & ")"
            Next

            'trinh bay so tien bang chu
            IR = IR + 1
            ' IR now equals Length - 1, so this merged row lies just below the totals, and H{IR}
            ' in the BangChu formula is the totals cell.
            With WSheet.Range("B" & (IR + 1) & ":H" & (IR + 1))
                .Merge()
                .Font.Italic = True
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center

                'If xlsx is on/off/change_code 

                If WBV.ActiveWorkbook.FullName.EndsWith(".xlsx") Then
                    ' For .xlsx files, the words text comes from column 1 of the last source row,
                    ' the one the loop skipped.
                    Text = MDBRows(IR)(1)
                    R = New MiraLio.WelroVan.Range(1, 1, Text)
                    .Value = R.Value
                Else
                    .Formula = "=""Bằng chữ: ""&BangChu(H" & IR & ")&""./."""
                End If
            End With
            '
            rg = WSheet.Range("Bz:Hz".Replace("z", (IR + 1)))
            SetBorders_All(rg)

            'END Toan metthodition//

            '7. Page setup
            With WSheet.PageSetup
                .Orientation = SpreadsheetGear.PageOrientation.Portrait
                .PrintTitleRows = "10:10"
                .Zoom = 90
                .CenterFooter = "Trang &P"
                .LeftFooter = "Dự toán Eta 2012"
            End With

            ' This scales the current width, so each run on the same sheet narrows column C again.
            WSheet.Range("C11:C11").EntireColumn.ColumnWidth = WSheet.Range("C11:C11").EntireColumn.ColumnWidth * 0.85
            '8.
            With WSheet
                .Cells("B2").Value = ""
                .UsedRange.Font.Name = AppMain.DefaultFontName
            End With
            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mExport_THCPXD.Write_THCPXD", "", Nothing)
            Return False
        End Try

    End Function
End Module
End Namespace
