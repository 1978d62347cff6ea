' Fills the "THTL" worksheet of a SpreadsheetGear workbook with one summary block per item in the
' cHMData array. Each block's rows come from a compressed, encoded temp file, which is read once
' and then deleted. Write_THTL walks the items in order and calls Write_THTL_HM for each one. It
' passes a single RowIndex by reference, so each block starts where the previous one ended. Once
' every item is written, Write_THTL hides, clears and sizes columns and sets up the printed page
' around the rows that were used.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports BrameNix.Converts
Imports RenreDex.SG.mSGFunctions
Imports BrameNix.ZentaLio


Namespace WeltaFen
Friend Module mExport_THTL
    Friend THTL_Map As New Collections.Hashtable

#Region "Thong tin tong hop lap cac hang muc cua Du an"
    '**Muc dich:    Xuat Bang thong tin tong hop lap cac hang muc cua Du an qua Excel
    Friend Function Write_THTL(ByVal HMDatas() As cHMData, ByRef WBV As WorkbookView) As Boolean

        Try

            Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("THTL")
            If WS Is Nothing Then
                Return False
            End If
            ' RowIndex is a zero-based sheet row, so Excel row = RowIndex + 1. Write_THTL_HM
            ' advances it past every row it writes. Its Boolean result is ignored, so an item
            ' whose file is missing is simply skipped.
            Dim RowIndex As Integer = 0
            For iHMIndex As Integer = 0 To HMDatas.Length - 1
                Write_THTL_HM(HMDatas(iHMIndex), iHMIndex, WS, RowIndex)
            Next
            With WS
                .Range("A6:A7").EntireColumn.Hidden = True
                ' RowIndex now points one past the last written row, so RowIndex + 1 bounds the
                ' clear and the print area.
                .Range("P1:R" & (RowIndex + 1)).Clear()
                .Range("B6:O6").EntireColumn.AutoFit()
                .UsedRange.Font.Name = DefaultFontName
                PageSetup(WS, "O", True, 90, "Dự toán Eta 2012", "Trang &P", "", "", "A1:O" & (RowIndex + 1), 1, 3, 54, 54)
            End With
            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "Write_THTL", "", Nothing) : Return False
        End Try
    End Function
    '**Muc dich:    Xuat Bang thong tin tong hop lap cac hang muc cua Du an qua Excel
    Private Function Write_THTL_HM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WS As IWorksheet, ByRef RowIndex As Integer) As Boolean
        Try
            With WS
                Dim bytes() As Byte = Nothing
                ' The temp file name is keyed by the item's position and
                ' ExportExcel_TempFile_Time. A file written for a different export time is
                ' therefore not picked up.
                If IO.File.Exists(PathRoot() & "Temp\TempExportExcel_THTL_HM" & iHMIndex & "_" & ExportExcel_TempFile_Time & ".tmp") = False Then Return False
                bytes = IO.File.ReadAllBytes(PathRoot() & "Temp\TempExportExcel_THTL_HM" & iHMIndex & "_" & ExportExcel_TempFile_Time & ".tmp")
                Try
                    ' The file is deleted before it is decoded, so it can be consumed only once. A
                    ' failed delete is ignored and the export goes on.
                    Kill(PathRoot() & "Temp\TempExportExcel_THTL_HM" & iHMIndex & "_" & ExportExcel_TempFile_Time & ".tmp")
                Catch : End Try

                bytes = FenveVia.Compression.CompressFuns.DecompressByte(bytes, "<COMPRESSION_KEY>") 'Giai nen
                If bytes Is Nothing Then Return False
                Dim data As String = Text.Encoding.UTF8.GetString(bytes) 'Chuyen tu Byte -> String
                If data = "" Then Return False

                ' The text goes through a second string-level decode before Str2DataTable parses
                ' it into rows.
                data = FenveVia.Compression.CompressFuns.DeCompressString(data, "") 'BO MA HOA
                Dim DT As DataTable = RenreDex.EtaMDB.MDBFunctions.Str2DataTable(data)
                bytes = Nothing : data = Nothing
                If DT Is Nothing Then Return False
                ' Every item after the first leaves one blank row before its block.
                If iHMIndex > 0 Then RowIndex += 1

                If DT Is Nothing Then
                    RowIndex += 1
                ElseIf DT.Rows.Count = 1 Then
                    RowIndex += 1
                Else
                    Dim iColCount As Integer = DT.Columns.Count

                    ' Rows are placed in order of their own "RowIndex" column, not in table order.
                    ' The "Nhom" value of each row chooses its formatting and formulas below.
                    Dim As_ As DataRow() = DT.Select("", "RowIndex")
                    If As_ Is Nothing Then Return False
                    Dim strNhom As String
                    Dim TH_Start As Integer = -1
                    Dim TH_End As Integer = -1
                    Dim SUM_Start As Integer = -1

                    For i As Integer = 0 To As_.Length - 1
                        strNhom = As_(i)("Nhom")
                        For j As Integer = 0 To iColCount - 1
                            .Cells(RowIndex, j).Value = MiraLio.Converts.CellValue(As_(i), j, Nothing, False)
                        Next
                        If strNhom = "TH" Then
                            With .Range("Az:Oz".Replace("z", RowIndex + 1))
                                .Merge()
                                ' The title is size 14 only on the sheet's first row and size 12
                                ' in every later block.
                                .Font.Size = (14) - IIf(RowIndex = 0, 0, 2)
                                .Font.Bold = True
                                .HorizontalAlignment = HAlign.Center
                                If ToStr(.Value, "") = "0" Then .Value = ""
                            End With
                        ElseIf strNhom = "CH" Then
                            With .Range("Az:Oz".Replace("z", RowIndex + 1))
                                .Font.Size = AppMain.DefaultFontSize
                                .Font.Bold = True
                                .VerticalAlignment = VAlign.Center
                                .HorizontalAlignment = HAlign.Center
                                .EntireRow.RowHeight = .EntireRow.RowHeight * 1.3
                            End With
                            SetBorders_All(.Range("Az:Oz".Replace("z", RowIndex + 1)))
                        ElseIf strNhom = "SUM" Then 'Cong muc (Cong AZ+1:AZ-1)=CongMT+1
                            ' This closes the open "TL" group. For example, with a TL row at
                            ' RowIndex 5 and this SUM row at RowIndex 8, cell I6 gets =SUM(I7:I8),
                            ' which totals the "M" rows beneath it.
                            If SUM_Start > 0 Then .Cells("I" & (SUM_Start + 1)).Formula = "=SUM(Ix:Iy)".Replace("x", SUM_Start + 2).Replace("y", RowIndex)
                            TH_End = RowIndex - 1
                            With .Range("Az:Oz".Replace("z", RowIndex + 1))
                                .Font.Size = AppMain.DefaultFontSize - 1
                                .Font.Bold = True
                                .Font.Color = System.Drawing.Color.Blue
                            End With
                            '******************DO SO LIEU WBV*************************
                            WS.Workbook.Names.Add("THTL.TongKL" & iHMIndex, "='THTL'!$I$" & (RowIndex + 1), ReferenceStyle.A1)
                            WS.Workbook.Names.Add("THTL.TTGiaGoc" & iHMIndex, "='THTL'!$K$" & (RowIndex + 1), ReferenceStyle.A1)
                            WS.Workbook.Names.Add("THTL.TTGiaHT" & iHMIndex, "='THTL'!$M$" & (RowIndex + 1), ReferenceStyle.A1)
                            WS.Workbook.Names.Add("THTL.TTCLGiaHT" & iHMIndex, "='THTL'!$O$" & (RowIndex + 1), ReferenceStyle.A1)
                            SetBorders_All(.Range("Az:Oz".Replace("z", RowIndex + 1)))
                            If TH_Start > 0 Then
                                ' The block total spans from the first "TL" row down to the row
                                ' above SUM. For example, TH_Start 5 and RowIndex 8 give
                                ' =SUM(K6:K8) in K9.
                                .Cells("K" & RowIndex + 1).Formula = "=SUM(Kx:Ky)".Replace("x", TH_Start + 1).Replace("y", RowIndex)
                                .Cells("M" & RowIndex + 1).Formula = "=SUM(Mx:My)".Replace("x", TH_Start + 1).Replace("y", RowIndex)
                                .Cells("O" & RowIndex + 1).Formula = "=SUM(Ox:Oy)".Replace("x", TH_Start + 1).Replace("y", RowIndex)
                            End If
                        ElseIf strNhom = "TL" Then
                            If SUM_Start > 0 Then .Cells("I" & (SUM_Start + 1)).Formula = "=SUM(Ix:Iy)".Replace("x", SUM_Start + 2).Replace("y", RowIndex)
                            SUM_Start = RowIndex
                            If TH_Start = -1 Then TH_Start = RowIndex
                            .Range("Az:Oz".Replace("z", RowIndex + 1)).Font.Size = AppMain.DefaultFontSize

                            ' The name is built from column C's value and the one-based item
                            ' number. J is linked to it only when GetNameAddress returns something
                            ' other than the bare name. Otherwise J keeps the value copied from
                            ' the table.
                            Dim kName As String = "BGCM_GiaGoc_" & ToStr(.Cells("C" & RowIndex + 1).Value, "") & "_" & iHMIndex + 1

                            If GetNameAddress(WS.Workbook, kName, False) <> kName Then .Cells("J" & RowIndex + 1).Formula = "=" & kName
                            ' Derived columns: K = I×J, M = I×L, N = L−J, O = I×N. So O also
                            ' equals M−K.
                            .Cells("K" & RowIndex + 1).Formula = "=Iz*Jz".Replace("z", RowIndex + 1)

                            kName = "BGCM_GiaHT_" & ToStr(.Cells("C" & RowIndex + 1).Value, "") & "_" & iHMIndex + 1
                            If GetNameAddress(WS.Workbook, kName, False) <> kName Then
                                .Cells("L" & RowIndex + 1).Formula = "=" & kName
                            End If

                            .Cells("M" & RowIndex + 1).Formula = "=Iz*Lz".Replace("z", RowIndex + 1)
                            .Cells("N" & RowIndex + 1).Formula = "=Lz-Jz".Replace("z", RowIndex + 1)
                            .Cells("O" & RowIndex + 1).Formula = "=Iz*Nz".Replace("z", RowIndex + 1)
                        ElseIf strNhom = "M" Then
                            With .Range("Az:Oz".Replace("z", RowIndex + 1))
                                .Font.Size = AppMain.DefaultFontSize
                                .Font.Color = System.Drawing.Color.Silver
                            End With
                            ' A detail row multiplies its own F and G by the H of its owning "TL"
                            ' row. For example, at RowIndex 6 under a TL at RowIndex 5, the
                            ' formula is =F7*G7*H6.
                            .Cells("I" & RowIndex + 1).Formula = "=Fz*Gz*Hy".Replace("z", (RowIndex + 1)).Replace("y", SUM_Start + 1)
                        Else
                            .Range("Az:Oz".Replace("z", RowIndex + 1)).Font.Size = AppMain.DefaultFontSize
                        End If
                        RowIndex += 1
                    Next

                    If TH_Start > 0 Then
                        SetHorizontalAlignment(WS, New String() {"B", "E"}, HAlign.Center, TH_Start, TH_End + 1)
                        ' Excel rows TH_Start+1 to TH_End+2 run from the first "TL" row through
                        ' the SUM row. The border range stops one row earlier, because the SUM row
                        ' already has full borders.
                        .Range("Fz1:Oz2".Replace("z1", TH_Start + 1).Replace("z2", TH_End + 2)).HorizontalAlignment = HAlign.Right
                        .Range("Fz1:Iz2".Replace("z1", TH_Start + 1).Replace("z2", TH_End + 2)).NumberFormat = "###,##0.0000"
                        .Range("Jz1:Oz2".Replace("z1", TH_Start + 1).Replace("z2", TH_End + 2)).NumberFormat = "###,###,###,##0"
                        SetBorders_Common(.Range("Az1:Oz2".Replace("z1", TH_Start + 1).Replace("z2", TH_End + 1)))
                    End If

                End If

            End With
        Catch ex As Exception
            ' Any error is reported and the item returns False. Rows already written remain on the
            ' sheet.
            BrameNix.mEEr.Report(ex, "Write_THTL_HM", "", Nothing) : Return False
        End Try
    End Function
#End Region

End Module
End Namespace
