' Fills the 'THDGDT' sheet from a compressed table string whose rows, sorted by RowIndex, map
' one-to-one onto zero-based sheet rows. Rows 6 to 8 put header text in column B. From row 10 on,
' each source row's five columns are spread over A, B and the merged blocks C:I, J:L and M:O.
' Column J links to the 'ĐGTH' sheet where DGTH_VTMap holds an address. A SUM total and an
' amount-in-words row close the table, and False is returned on a missing sheet, empty data or a
' reported exception.
Imports RenreDex.SG

Namespace WeltaFen
Module mExport_THGiaDuThau
    ''' <summary>
    ''' Cleared at the start of each Write_THGiaDuThau call; nothing in this function adds to it.
    ''' </summary>
    Friend THGiaDuThau_VTMap As New Hashtable()

    Friend Function Write_THGiaDuThau(ByVal DataTableStr As String, Infos As String, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            THGiaDuThau_VTMap.Clear()
            '1. Sheet----------------------------------------------------
            'August 13, 2010
            Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("THDGDT")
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
            ' All rows are kept. Fewer than nine makes the header reads below throw, which is
            ' caught and returns False.
            Dim MDBRows() As DataRow = MDB.Select("", "RowIndex")
            If MDBRows Is Nothing Then Return False
            If MDBRows.Length = 0 Then Return False
            Dim Text As String = ""

            '3. Dien số hiệu G------------------------------------------------------------
            IR = 6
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

            Dim strTemp As String = ""

            ' The last source row is skipped here and used later for the words text. With fewer
            ' than 12 rows the loop never runs, and IR stays 8.
            For I As Integer = 10 To MDBRows.Length - 2  'ko ghi tong khu dong???
                IR = I
                Dim MDBRow As DataRow = MDBRows(I)
                CurrentNhom = BrameNix.Converts.ToStr(MDBRow("Nhom"), "")

                For IC = 0 To 4

                    'September 10, 2010
                    'phai set ve rong neu ko se bi truyen? sang hang duoi hoac ben canh. chi anh huong den % GTXD
                    strTemp = ""
                    Text = MDBRow(IC)
                    R = New MiraLio.WelroVan.Range(1, 1, Text)
                    Text = R.Value
                    'END 10,2010

                    Dim IC2 As Integer
                    ' IC2 is the sheet column that receives source column IC. Columns 2 to 4 also
                    ' merge a block, so the value spans C:I, J:L or M:O.
                    Select Case IC
                        Case 0
                            IC2 = 0
                        Case 1
                            IC2 = 1
                        Case 2
                            IC2 = 2

                            'THDGDT
                            WSheet.Range(IR, 2, IR, 8).Merge()

                        Case 3
                            IC2 = 9  'J
                            'THDGDT
                            'J -> L
                            WSheet.Range(IR, 9, IR, 11).Merge()

                            ' The & operator binds more loosely than -, so the key is 'DGTH'
                            ' followed by IR - 10, and the first line (IR 10) looks up 'DGTH0'.
                            ' The stored value is appended directly after 'ĐGTH'!, so it must be a
                            ' cell address.
                            If DGTH_VTMap.ContainsKey("DGTH" & IR - 10) Then
                                strTemp = "='ĐGTH'!" & DGTH_VTMap("DGTH" & IR - 10)
                            End If

                        Case 4
                            IC2 = 12
                            'THDGDT
                            'M -> O
                            WSheet.Range(IR, 12, IR, 14).Merge()

                    End Select


                    ' A mapped link replaces the copied value, and only column J can set strTemp.
                    If strTemp <> "" Then
                        WSheet.Cells(IR, IC2).Formula = strTemp
                    Else
                        WSheet.Cells(IR, IC2).Value = Text
                    End If

                Next
                MDBRow = Nothing
            Next

            '_________________________________________________________________________
            Dim rg As SpreadsheetGear.IRange = WSheet.Range("A11:O" & (IR + 1))
            ' IR is the last written row, so the border box spans sheet rows 11 through IR + 1.
            SetBorders(rg, SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.Continous)
            'format
            WSheet.Range("B11:B" & (IR + 1)).HorizontalAlignment = SpreadsheetGear.HAlign.Center
            WSheet.Range("J11:J" & (IR + 1)).NumberFormat = "###,###,###,###,##0"
            '4. Tong cong...
            If CurrentNhom = "SUM" Then
                ' Styling and the total apply only when the last written row's Nhom is 'SUM'.
                With WSheet.Cells("A" & (IR + 1) & ":O" & (IR + 1)).Font
                    .Bold = True
                    .Color = Drawing.Color.Blue
                End With
                ' Summing J:L over the merged J:L blocks adds the column J values from row 11 to
                ' the row above. Example: IR 18 gives =SUM(J11:L18) on sheet row 19.
                WSheet.Cells("J" & (IR + 1)).Formula = "=SUM(J11:L" & IR & ")"
                rg = WSheet.Range("A" & (IR + 1) & ":O" & (IR + 1))
                SetBorders(rg, SpreadsheetGear.BorderWeight.Medium, SpreadsheetGear.LineStyle.Continous)
            End If

            'trinh bay so tien bang chu
            IR = IR + 1
            ' IR was just raised, so this row sits below the total, and J{IR} in the BangChu
            ' formula points at the total.
            With WSheet.Range("B" & (IR + 1) & ":O" & (IR + 1))
                .Merge()
                .Font.Italic = True
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center

                'If xlsx is on/off/change_code 

                If WBV.ActiveWorkbook.FullName.EndsWith(".xlsx") Then
                    ' For .xlsx files, the text comes from column 1 of the last source row, the
                    ' one the loop skipped.
                    Text = MDBRows(IR)(1)
                    R = New MiraLio.WelroVan.Range(1, 1, Text)
                    .Value = R.Value
                Else
                    .Formula = "=""Bằng chữ: ""&BangChu(J" & IR & ")&""./."""
                End If
            End With
            '
            rg = WSheet.Range("B" & (IR + 1) & ":O" & (IR + 1))
            SetBorders_All(rg)

            'END Toan metthodition//

            '7. Page setup
            PageSetup(WSheet, "O", True, 95, "Dự toán Eta 2012", "Trang &P", "", "10:10", "", 1, 2, 43.2, 43.2)

            '8.
            With WSheet
                .Cells("B2").Value = ""
            End With
            WSheet.UsedRange.Font.Name = AppMain.DefaultFontName
            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mExport_THGiaDuThau.Write_THGiaDuThau", "", Nothing)
            Return False
        End Try

    End Function
End Module
End Namespace
