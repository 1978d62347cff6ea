Imports RenreDex.SG
Imports RenreDex.ExportExcel_QT
Imports RenreDex.Zendaria.EtaData

Namespace WeltaFen
Module mExport_GiaVua

    ''' <summary>
    ''' The mortar price sheet "Giá vữa": every mortar (a material of kind "V" with its own components in a
    ''' work's norm, as cHPCV.TinhGiaVua prices it) that the items' works use, once per item and code: a bold
    ''' row with code, name, unit and its price = the sum of its components' amounts, then the components
    ''' (code, name, unit, quantity, price, amount = quantity x price). A component's price links to its row on
    ''' 'Giá VL' where that sheet has it.
    ''' </summary>
    Friend Function GiaVua(ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            ' Worksheets("Giá vữa") gives Nothing when the workbook has no such sheet, so the
            ' sheet is added and renamed; an existing sheet is written over in place.
            Dim WS As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("Giá vữa")
            If WS Is Nothing Then
                WS = WBV.ActiveWorkbook.Worksheets.Add()
                WS.Name = "Giá vữa"
            End If
            ' Zeros are hidden, so components with a zero quantity or price and mortars with no
            ' components show blank cells instead of 0.
            WS.WindowInfo.DisplayZeros = False
            WS.Cells("A2").Value = "BẢNG GIÁ VỮA"
            WS.Cells("A2").Font.Bold = True
            Dim Heads() As String = {"STT", "Mã hiệu", "Tên vật liệu", "Đơn vị", "Khối lượng", "Đơn giá", "Thành tiền"}
            For c As Integer = 0 To Heads.Length - 1
                ' Headers go on zero-based row 3 (Excel row 4), so data starts at Excel row 5,
                ' which is where the number formats at the end begin.
                WS.Cells(3, c).Value = Heads(c)
            Next
            WS.Range("A4:G4").Font.Bold = True
            ' RowIndex is zero-based, so every formula below refers to RowIndex + 1 as the Excel
            ' row.
            Dim RowIndex As Integer = 4
            ' STT numbers mortars across the whole sheet and is not reset for each item.
            Dim STT As Integer = 0
            For iHM As Integer = 0 To AppMain.MyCT.HangMucs.Count - 1
                Dim Data As DataTable = AppMain.MyCT.HangMucs(iHM).TLData.Data
                If Data Is Nothing Then Continue For
                ' Done is rebuilt for each item, so a mortar keyed by code|name|unit is written
                ' once per item but again under every other item that uses it.
                Dim Done As New Hashtable
                ' The item heading is written only when its first mortar is found, so an item
                ' without mortars leaves no rows and no border block.
                Dim FirstRow As Integer = RowIndex
                For Each DR As DataRow In Data.Select("", "RowIndex")
                    If BrameNix.Converts.ToStr(DR.Item("MSCV"), "") = "" Then Continue For
                    ' Column 31 of the quantities row holds the text that cHPCV parses into the
                    ' work's material lists.
                    Dim HPCV As New cHPCV(BrameNix.Converts.ToStr(DR.Item(31), ""))
                    If HPCV.KhongCoVT Then Continue For
                    For Each VTs As cHP() In New cHP()() {HPCV.VatLieuCs, HPCV.VatLieuPs}
                        If VTs Is Nothing Then Continue For
                        For Each V As cHP In VTs
                            If V Is Nothing OrElse V.LoaiHP <> "V" OrElse V.HP Is Nothing OrElse V.HP.Length = 0 Then Continue For
                            Dim Key As String = V.MSVT & "|" & V.TenVT & "|" & V.DVTinh
                            If Done.ContainsKey(Key) Then Continue For
                            Done.Add(Key, RowIndex)
                            If RowIndex = FirstRow Then
                                WS.Cells(RowIndex, 1).Value = "HẠNG MỤC: " & AppMain.MyCT.HangMucs(iHM).TenHM
                                WS.Cells(RowIndex, 1).Font.Bold = True
                                RowIndex += 1
                            End If
                            STT += 1
                            ' VuaRow is kept so that the mortar row's price can be filled in after
                            ' its component rows are written.
                            Dim VuaRow As Integer = RowIndex
                            WS.Cells(VuaRow, 0).Value = STT
                            WS.Cells(VuaRow, 1).Value = V.MSVT
                            WS.Cells(VuaRow, 2).Value = V.TenVT
                            WS.Cells(VuaRow, 3).Value = V.DVTinh
                            WS.Range("A" & (VuaRow + 1) & ":G" & (VuaRow + 1)).Font.Bold = True
                            RowIndex += 1
                            For Each T As cHP In V.HP
                                If T Is Nothing Then Continue For
                                Dim r As String = CStr(RowIndex + 1)
                                WS.Cells(RowIndex, 1).Value = T.MSVT
                                WS.Cells(RowIndex, 2).Value = T.TenVT
                                WS.Cells(RowIndex, 3).Value = T.DVTinh
                                WS.Cells(RowIndex, 4).Value = T.KL
                                ' GiaVL_Map_Find gives a zero-based row on 'Giá VL', hence g + 1;
                                ' any g of 0 or below, including row 0, falls back to the
                                ' component's GiaGoc as a plain value.
                                Dim g As Integer = GiaVL_Map_Find(iHM, T.MSVT, T.TenVT, T.DVTinh, T.GiaGoc, -1, -1, -1, -1, T.GiaHT)
                                If g > 0 Then
                                    WS.Cells(RowIndex, 5).Formula = "='Giá VL'!G" & (g + 1)
                                Else
                                    WS.Cells(RowIndex, 5).Value = T.GiaGoc
                                End If
                                WS.Cells(RowIndex, 6).Formula = "=E" & r & "*F" & r
                                RowIndex += 1
                            Next
                            ' With VuaRow = 5 (Excel 6) and two components, RowIndex ends at 8,
                            ' giving SUM(G7:G8), the components' Excel rows. A mortar without
                            ' components keeps empty price cells.
                            If RowIndex > VuaRow + 1 Then
                                WS.Cells(VuaRow, 5).Formula = "=SUM(G" & (VuaRow + 2) & ":G" & RowIndex & ")"
                                WS.Cells(VuaRow, 6).Formula = "=F" & (VuaRow + 1)
                            End If
                        Next
                    Next
                Next
                ' The border covers the item's block from its heading row; the increment leaves
                ' one blank row before the next item.
                If RowIndex > FirstRow Then
                    mSGFunctions.SetBorders(WS.Range("A" & (FirstRow + 1) & ":G" & RowIndex), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)
                    RowIndex += 1
                End If
            Next
            ' The formats run one row past the last written row, so the ranges are never empty.
            WS.Range("E5:E" & (RowIndex + 1)).NumberFormat = "###,##0.0000"
            WS.Range("F5:G" & (RowIndex + 1)).NumberFormat = "###,###,###,##0"
            Return True
        Catch ex As Exception
            ' The error is reported and False returned; rows already written stay on the sheet.
            BrameNix.mEEr.Report(ex, "mExport_GiaVua.GiaVua", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
