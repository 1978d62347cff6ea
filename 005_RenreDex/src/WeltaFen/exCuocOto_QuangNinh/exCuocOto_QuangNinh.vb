' Writes one item's Quang Ninh truck freight data into a SpreadsheetGear worksheet. It starts at a
' zero-based row that the caller passes by reference, and that row comes back moved past the
' written block. The function reads the item's Data4 table and its compressed Data4 settings, then
' lays the rows out by their Nhom group: title rows, parameter rows, header rows, and finally
' vehicle rows and cost rows joined by live formulas. A cCuocOto_QuangNinh instance supplies only
' the column indexes. Each vehicle row is also added to a caller-owned map keyed by item index and
' vehicle details, so other code can find that row again.
Imports RenreDex.CuocOto
Imports MiraLio.WelroVan
Imports MiraLio.WelroVan.Range
Imports MiraLio.EtaData
Imports MiraLio.EtaMath.mMath
Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition
Imports BrameNix.mEEr
Imports FenveVia.Compression.CompressFuns
Imports RenreDex.SG.mSGFunctions
Imports SpreadsheetGear

Namespace WeltaFen.exCuocOto_QuangNinh
Module exCuocOto_QuangNinh

    ''' <summary>
    ''' Kết xuất dữ liệu cước xe Quảng Ninh
    ''' </summary>
    Friend Function Write_CuocOto_HM(ByVal HMData As cHMData, ByRef WS As IWorksheet, ByRef RowIndex As Integer, ByRef CuocOto_VTMap As Hashtable, _
                                     ByVal iHMIndex As Integer, _
                                     ByRef ReSH As StringHash) As Boolean
        Try
            ' These early exits return False without moving RowIndex: no data, or a Data2 info
            ' string without "CuocVC".
            If HMData Is Nothing Then Return False
            Dim Content As String = BrameNix.Converts.ToStr(HMData.DatasInfos.Item("Data2"))
            If Content.Contains("CuocVC") = False Then Return False
            Dim BackgroundColorDark As System.Drawing.Color = System.Drawing.Color.FromArgb(238, 238, 238), BackgroundColorLight As System.Drawing.Color = System.Drawing.Color.FromArgb(200, 200, 200)
            With WS
                ' Zero results of the formulas written below then show as blank cells.
                .WindowInfo.DisplayZeros = False
            End With
            Dim DataTable As DataTable = HMData.Datas("Data4")
            ' The decompressed settings are read only near the end, for the CoTinhChiPhiBocDo
            ' flag.
            Dim CoSH As New StringHash(DeCompressString(CStr(HMData.DatasInfos.Item("Data4"))))
            Dim DataRows() As DataRow

            Dim StartRowIndex As Integer
            Dim nCount As Integer
            Dim Value As String

            Dim XeTT As String, LoaiXe As String, MaTau As String
            Dim Tan As Double
            Dim ColCuoc As Integer
            ' This instance is used only for its ColIndex_* members, which every column position
            ' below relies on.
            With New CuocOto.cCuocOto_QuangNinh

                'HM.A: Hạng mục
                If DataTable Is Nothing Then
                    ' With no table, or only one row, nothing is written; this step plus the final
                    ' increment moves RowIndex by two, and the function returns True.
                    RowIndex += 1
                ElseIf DataTable.Rows.Count <= 1 Then
                    RowIndex += 1
                Else
                    Dim EmptyRange As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                    'Set Format Number. (With no E+ format)
                    StartRowIndex = RowIndex
                    ' RowIndex is zero-based while A1 references are one-based, hence the +1. With
                    ' StartRowIndex 0 and a 20-row table, this sets C1:C20 to text.
                    WS.Range("C" & StartRowIndex + 1 & ":C" & StartRowIndex + DataTable.Rows.Count).NumberFormat = "@"

                    Dim VTMap As New Hashtable
                    ' Title rows come in RowIndex order. Each is merged across A:V, and only the
                    ' first gets the larger 14-point font.
                    DataRows = DataTable.Select("Nhom='TH'", "RowIndex")
                    Dim CheckSum As Double
                    For i As Integer = 0 To DataRows.Length - 1
                        Value = BrameNix.Converts.ToStr(DataRows(i).Item("STT"))
                        'Nếu là cell thì lấy giá trị tham chiếu
                        Value = CStr(New MiraLio.WelroVan.Range(1, 1, Value).Value)
                        With WS.Range("A" & RowIndex + 1 & ":V" & RowIndex + 1)
                            .Merge()
                            .Value = Value
                            .HorizontalAlignment = HAlign.Center
                            With .Font
                                .Bold = True
                                .Size = IIf(i = 0, 14, 11)
                            End With
                        End With
                        RowIndex += 1
                    Next
                    DataRows = DataTable.Select("Nhom='LU'", "RowIndex")
                    For i As Integer = 0 To DataRows.Length - 1
                        Value = BrameNix.Converts.ToStr(DataRows(i).Item(.ColIndex_CuocKhac))
                        Value = CStr(New MiraLio.WelroVan.Range(1, 1, Value).Value)
                        With WS.Cells(RowIndex, .ColIndex_CuocKhac)
                            .Value = Value
                            .HorizontalAlignment = HAlign.Right
                        End With
                        Dim TongCuoc As Object = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(DataRows(i).Item(.ColIndex_TongCuoc))).Value
                        Value = BrameNix.Converts.ToStr(TongCuoc)
                        ' The second parameter row is shown as a percentage: a value of 0.05 is
                        ' written as "5%".
                        If i = 1 Then Value = (100 * BrameNix.Converts.ToDbl(Value, 0)) & "%"
                        With WS.Cells(RowIndex, .ColIndex_TongCuoc)
                            ' LU rows 3 and 5 are written as numbers. A number is written as it is;
                            ' in a text, dots are dropped and commas become decimal points, so
                            ' "1.234,5" becomes 1234.5.
                            If (i = 3 Or i = 5) AndAlso TypeOf TongCuoc Is Double Then
                                .Value = TongCuoc
                            ElseIf i = 3 Or i = 5 Then
                                Value = Value.Replace(".", "")
                                Value = Value.Replace(",", ".")
                                .Value = BrameNix.Converts.ToDbl(Value, 0)
                            Else
                                .Value = Value
                            End If
                            ' Parameter cells are coloured and bordered as enterable inputs.
                            .Interior.Color = AppMain.EnableCellColor
                        End With

                        SetBorders(WS.Cells(RowIndex, .ColIndex_TongCuoc), BorderWeight.Thin, LineStyle.None)
                        RowIndex += 1
                    Next


                    ' A1 row RowIndex-2 is three rows above the current zero-based row, so this
                    ' formats the third-to-last parameter row in column W.
                    WS.Cells("W" & RowIndex - 2).NumberFormat = "###,###,##0"

                    DataRows = DataTable.Select("Nhom='CH'", "RowIndex")
                    For i As Integer = 0 To DataRows.Length - 1
                        ' Header cells from column 0 through ColIndex_TongCuoc are copied, and
                        ' cells reading "Hide" are left empty.
                        For j As Integer = 0 To .ColIndex_TongCuoc
                            Value = BrameNix.Converts.ToStr(DataRows(i).Item(j))
                            'Nếu là cell thì lấy giá trị tham chiếu
                            Value = CStr(New MiraLio.WelroVan.Range(1, 1, Value).Value)
                            'Nếu phải ẩn cột thì...
                            If Value = "Hide" Then
                            Else
                                WS.Cells(RowIndex, j).Value = Value
                            End If
                        Next
                        RowIndex += 1
                    Next

                    'Định dạng
                    SetBorders_All(WS.Range("A5:U6"))


                    Dim tempStr As String
                    ' Header formatting is tied to fixed sheet rows 5–6, not to RowIndex. Each
                    ' column from A up to ColIndex_HSQuyDoiDonVi is merged vertically over those
                    ' two rows.
                    For j As Integer = 0 To .ColIndex_HSQuyDoiDonVi
                        tempStr = "[col]5:[col]6".Replace("[col]", ABCHex(j))
                        WS.Range(tempStr).Merge()
                    Next


                    ' I:M and N:Q become group headings on row 5 only, so their sub-headings on
                    ' row 6 stay separate.
                    WS.Range("I5:M5").Merge()
                    WS.Range("N5:Q5").Merge()
                    WS.Range("T5:T6").Merge()
                    WS.Range("U5:U6").Merge()

                    With WS.Range("A5:U6")
                        .HorizontalAlignment = HAlign.Center
                        .VerticalAlignment = VAlign.Center
                        .Font.Bold = True
                        .WrapText = True
                    End With


                    ' A table of six rows or fewer has no data rows. This return skips the final
                    ' RowIndex increment.
                    If DataTable.Rows.Count <= 6 Then
                        Return True
                    End If

                    Dim AValue As String
                    ' RowIndex6 holds the row of the most recent vehicle row, which the cost rows
                    ' after it refer to.
                    Dim RowIndex6 As Integer = -1
                    Dim startDataRowIndex As Integer = RowIndex

                    DataRows = DataTable.Select("RowIndex>=6", "RowIndex")

                    ' False is returned here even though the titles and headers have already been
                    ' written.
                    If DataRows.Length = 0 Then
                        Return False
                    End If

                    For idr As Integer = 0 To DataRows.Length - 1
                        For j As Integer = 0 To .ColIndex_TongCuoc
                            Value = BrameNix.Converts.ToStr(DataRows(idr).Item(j))

                            'nếu đã có giá trị thì kiểm tra xem có phải là giá trị của cell thì lấy.
                            If Value <> "" Then
                                ' Only values carrying the sp_iCell marker are resolved as cell
                                ' references in this section.
                                If Value.Contains(sp_iCell) Then
                                    Value = CStr(New MiraLio.WelroVan.Range(1, 1, Value).Value)
                                End If
                            End If

                            ' Column 1's count decides whether a row is a vehicle row. It is read
                            ' before the TongCuoc column is reached, so that column's sum uses the
                            ' same row's count.
                            Select Case j
                                Case 1
                                    nCount = CInt(BrameNix.Converts.ToDbl(Value, 0))
                                Case 2
                                    LoaiXe = Value.Trim.ToUpper
                                Case 3
                                    XeTT = Value
                                Case 4
                                    MaTau = Value
                                Case .ColIndex_TongCuoc
                                    If nCount <= 0 Then
                                    Else
                                        CheckSum += BrameNix.Converts.ToDbl(Value, 0)
                                    End If
                            End Select
                            ' Every column is written as text first; the formulas set below
                            ' replace the values in ThanhTien, ThanhTienBX and TongCuoc.
                            WS.Cells(RowIndex, j).Value = Value
                        Next


                        ' A positive count marks a vehicle row. The rows with no count that follow
                        ' it are its cost lines.
                        If nCount > 0 Then
                            RowIndex6 = RowIndex

                            ' Example for a vehicle at zero-based row 10 (A1 row 11), with
                            ' startDataRowIndex 7: ThanhTien becomes "=SUM(M12:M14)", covering the
                            ' next three rows. The handling amount becomes "=U5*N11*(O11+P11)":
                            ' "z" is replaced first, which leaves "[NoiDung]" intact because it
                            ' has no z.
                            WS.Cells(RowIndex, .ColIndex_ThanhTien).Formula = "=SUM(M" & RowIndex + 2 & ":M" & RowIndex + 4 & ")"

                            'Thành tiền bốc xếp
                            WS.Cells(RowIndex, .ColIndex_ThanhTienBX).Formula = _
                                "=U[NoiDung]*Nz*(Oz+Pz)".Replace("z", RowIndex + 1).Replace("[NoiDung]", startDataRowIndex - 2)

                            ' For row 10 this gives "=M11+S11+T11".
                            WS.Cells(RowIndex, .ColIndex_TongCuoc).Formula = "=Mz+Sz+Tz".Replace("z", RowIndex + 1)

                            ' Key and value are both the zero-based row. Keys cannot repeat,
                            ' because RowIndex only grows.
                            VTMap.Add(RowIndex, RowIndex)
                        Else
                            'Thông số được tính toán
                            AValue = "=H[VTRow]*K[Row]*L[Row]"
                            ' A cost row at zero-based 11 under the vehicle at 10 gets
                            ' "=H11*K12*L12": the vehicle's H times this row's K and L.
                            AValue = AValue.Replace("[VTRow]", RowIndex6 + 1)
                            WS.Cells(RowIndex, .ColIndex_ThanhTien).Formula = AValue.Replace("[Row]", RowIndex + 1)
                        End If

                        RowIndex += 1
                    Next

                    'Kết xuất map cho vt
                    For Each aRowIndex As Object In VTMap.Keys
                        ' Details are read back from the sheet: type, vehicle and code from
                        ' columns 2–4, and the total from TongCuoc. They are joined with
                        ' sp_iDataRow, with the total rounded to two decimals. If two rows build
                        ' the same key, only the first one added keeps it.
                        LoaiXe = WS.Cells(CInt(aRowIndex), 2).Value
                        XeTT = WS.Cells(CInt(aRowIndex), 3).Value
                        MaTau = WS.Cells(CInt(aRowIndex), 4).Value
                        Tan = WS.Cells(CInt(aRowIndex), .ColIndex_TongCuoc).Value
                        Value = iHMIndex & sp_iDataRow & LoaiXe & sp_iDataRow & XeTT & sp_iDataRow & MaTau & sp_iDataRow & MiraLio.EtaMath.mMath.Round(Tan, 2)
                        If CuocOto_VTMap.ContainsKey(Value) = False Then CuocOto_VTMap.Add(Value, aRowIndex)

                        ' The three rows greyed here are the same cost rows that the vehicle's SUM
                        ' covers.
                        WS.Range("A" & aRowIndex + 2 & ":U" & aRowIndex + 4).Font.Color = System.Drawing.Color.DimGray
                    Next

                    ' A1 rows startDataRowIndex+1 through RowIndex are exactly the zero-based data
                    ' rows written above.
                    SetBorders(WS.Range("A" & startDataRowIndex + 1 & ":U" & RowIndex), BorderWeight.Hairline, LineStyle.None)

                    'Đưa về canh giữa
                    SetHorizontalAlignment(WS, New String() {"B", "E", "F", "H", "J", "K", "N", "O", "R", "T"}, HAlign.Center, startDataRowIndex, RowIndex - 1)

                    ' This is the U cell that every handling-amount formula multiplies by.
                    WS.Cells("U" & startDataRowIndex - 2).NumberFormat = "###,###,###,##0"
                    With WS
                        .Range("L" & startDataRowIndex + 1 & ":M" & RowIndex).NumberFormat = "###,###,###,##0"
                        .Range("Q" & startDataRowIndex + 1 & ":Q" & RowIndex).NumberFormat = "###,###,###,##0"
                        .Range("S" & startDataRowIndex + 1 & ":U" & RowIndex).NumberFormat = "###,###,###,##0"

                        ' Columns F:N and T:U of the data rows are coloured as enterable cells.
                        .Range("F" & startDataRowIndex + 1 & ":N" & RowIndex).Interior.Color = AppMain.EnableCellColor
                        .Range("T" & startDataRowIndex + 1 & ":U" & RowIndex).Interior.Color = AppMain.EnableCellColor

                    End With


                    WS.Range("D7:D7").EntireColumn.AutoFit()
                    WS.Range("F7:F7").EntireColumn.AutoFit()
                    WS.Range("L7:L7").EntireColumn.AutoFit()
                    Value = "[Col]x:[Col]y"
                    Value = Value.Replace("x", startDataRowIndex + 1).Replace("y", RowIndex)
                    ' For example, with the PhuongTien column at G, this builds "G8:G20" and
                    ' autofits that whole column.
                    WS.Range(Value.Replace("[Col]", ABCHex(.ColIndex_PhuongTien))).EntireColumn.AutoFit()

                    ' The flag comes from the decompressed settings and defaults to False. N:Q,
                    ' which hold the N, O and P inputs of the handling formula, are shown only
                    ' when it is True.
                    Dim CoXeVT4_5TA As Boolean = BrameNix.Converts.ToBool(CoSH.Item("CoTinhChiPhiBocDo", CStr(False), False))
                    ColCuoc = 0
                    With WS
                        If CoXeVT4_5TA = True Then
                            .Range("N7:Q7").EntireColumn.Hidden = False
                        Else
                            .Range("N7:Q7").EntireColumn.Hidden = True
                        End If

                        ' ColCuoc is set to 0 just above, so R:S ends up hidden here.
                        If ColCuoc <> 0 Then
                            .Range("R7:S7").EntireColumn.Hidden = False
                        Else
                            .Range("R7:S7").EntireColumn.Hidden = True
                        End If
                    End With

                End If

            End With

            ' Leaves one empty row after the block before returning.
            RowIndex += 1
            Return True
        Catch ex As Exception
            ' After the error is reported, the function ends without a Return and so yields the
            ' Boolean default, False.
            Call mEEr.Report(ex, "exCuocOto_QuangNinh.Write_CuocOto_HM")
        End Try
    End Function
End Module
End Namespace
