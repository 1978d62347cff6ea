' Writes one work item's cost breakdown table from its "GridChietTinh" DataTable into a
' SpreadsheetGear worksheet, one sheet row per data row, starting at the caller's RowIndex and
' advancing it by reference. Each data row's first ten columns are copied as values, then its
' "Nhom" code picks the formatting and formulas. Work rows (CV) open a bordered block, group
' headers record where their group starts, component rows (VT) get price and amount formulas
' pointing at the price, PTVT and quantity sheets, and coefficient and total rows get relocated or
' summing formulas. Group start rows and accumulated formula strings are carried from one loop
' pass to the next and reset at specific headers, so the rows must be processed in RowIndex order.
' Cell addresses are also recorded in module-level maps (ChietTAdressMap, ChietTinh_CVMap,
' PercentageRows).
Option Strict Off
Imports System.Drawing
Imports BrameNix
Imports MiraLio
Imports RenreDex.SG
Namespace ExportExcel_QT
Partial Module mExport_ChietTinh
  ''' <summary>
  ''' RowIndex is a zero-based sheet row. It is the first row written, and on success it ends one
  ''' row past a blank row left after the table. Returns True when rows were written. Returns False
  ''' for an empty table, and also after an exception is reported, because the function then ends
  ''' without an explicit return.
  ''' </summary>
  Private Function Write_ChietTinh_HM_ChietTinhDoc(ByVal HMData As cHMData _
                                                  , ByVal iHMIndex As Integer _
                                                  , ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView _
                                                  , ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer) As Boolean
    Try
      '<<<=== Khởi tạo địa chỉ để tổng hợp giá
      Dim WSCT As SpreadsheetGear.IWorksheet = WS
      '===============================================================================================================
      Dim CTTable As DataTable = HMData.Datas("GridChietTinh")
      ' The info string is ";"-separated. Fields 1 to 4 set module-level flags only when at least
      ' five fields exist; otherwise the flags keep whatever values they already had.
      Dim Info_SplitS() As String = Split(HMData.DatasInfos("GridChietTinh"), ";")
      If Info_SplitS.Length >= 5 Then
        GridChietTinh_CoPhanTichBuGia = Converts.ToBool(Info_SplitS(1), True)
        NhanHeSoTruocBuGiaCM = Converts.ToBool(Info_SplitS(2), False)
        ChiTinhCPVatTu = Converts.ToBool(Info_SplitS(3), False)
        GridChietTinh_HienMSVT = Converts.ToBool(Info_SplitS(4), True)
      End If

      ' A missing or empty table writes nothing but still advances RowIndex by one row.
      If CTTable Is Nothing OrElse CTTable.Rows.Count = 0 Then
        RowIndex += 1
        Return False
      End If
      ' The "@" text format on columns C and D keeps codes typed there from being converted to
      ' numbers.
      WSCT.Range("C8:D8").EntireColumn.NumberFormat = "@"
      '----Chuyển sang cell-----
      Dim CellPos As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
      Dim DataStr As String, NhomStr As String = "", NhomStrP As String = ""
      ' An empty filter returns every row, sorted by the RowIndex column, so sheet rows follow the
      ' stored row order.
      Dim Rows() As DataRow = CTTable.Select("", "RowIndex")
      Dim RowIndex_Start As Integer = RowIndex
      ' Start_STTRowS marks the first sheet row of the current work block; the block gets hairline
      ' borders when the next work row, a "#" row or the end of the table is reached.
      Dim Start_STTRowS As Integer = -1 'dòng đầu tiên của nhóm vật tư.....
      Dim PSTT As Integer = -1, sLuongKey As String, MSCV As String = "", sThanhPhan As String = "", MSVTStr As String, sDVTinhfst As String = ""
      Dim STTNum As Integer

      Dim RowIndex_NhomVT As Integer = -1 'Lưu số dòng đầu của nhóm vật tư
      Dim RowIndex_NhomVLC As Integer = -1 'Lưu số dòng đầu của nhóm vật liệu CHÍNH
      Dim RowIndex_NhomVLP As Integer = -1 'Lưu số dòng đầu của nhóm vật liệu PHỤ
      Dim RowIndex_NhomNC As Integer = -1 'Lưu số dòng đầu của nhóm nhân công
      Dim RowIndex_NhomM As Integer = -1 'Lưu số dòng đầu của nhóm Máy
      Dim NhomType As String = "VL" 'Kiểu của nhóm
      Dim iBangGiaRow As Integer = -1, iPTVTRow As Integer = -1 'Dòng ở bảng giá Máy/NC/VL, dòng ở bảng PTVT
      Dim TLRowsStr As String = "", KLQTRow As Integer = -1 'Dòng ở bảng tiên lượng, dòng ở bảng khối lượng
      Dim iDGRow As Integer = -1
      ' Each accumulated formula string is built from pieces that begin with "+", so Substring(1)
      ' removes the leading "+" when the string is used.
      Dim CongThucPhanTramCP As String = "", GCTCongThucChoTP_Nguyengia As String = "", GCTCongThucChoTP_May As String = "", GCTCongThucChoTP_Nhienlieu As String = ""
      ' RowIndex_NhomBuGia is module-level rather than local, so it is reset here before the first
      ' row.
      RowIndex_NhomBuGia = -1
      Dim iGiaRow As Integer = -1 'Dòng tương ứng ở bảng tiên lượng
      Dim bMSCVCompare As Boolean = False

      ExportProgress_ChildProg_MaxValue = Rows.Length
      For cni As Integer = 0 To Rows.Length - 1
        ' NhomStrP holds the previous row's group code; it decides when an open group is closed
        ' and whether a coefficient row chains onto the row above it.
        NhomStrP = NhomStr
        NhomStr = Rows(cni).Item("Nhom")
        '<<<<=========================================================================================================================================================================
        PSTT = Rows(cni)("RowIndex")
        CellPos = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(Rows(cni)("STT"), ""))

        '-------------------------------------------------------------------------------------------------------------------
        MSVTStr = Rows(cni)("MSVT")
        '---------------------------------------------------------------------------------------
        '-Với phần xử lý công thức ở cột MSCV
        bMSCVCompare = (Converts.ToStr(Rows(cni)("MSCV"), "") = "#")
        '---------------------------------------------------------------------------------------
        Dim LineJRowStr As String = ""
        ' Columns 0 to 9 of the data row map to sheet columns A to J. Each stored string is parsed
        ' by CellPos.FromStr and only its parsed Value is written, so stored formulas are not
        ' copied here.
        For i As Integer = 0 To 9
          DataStr = Rows(cni)(i)
          CellPos.FromStr(1, 1, DataStr)
          WSCT.Cells(RowIndex, i).Value = CellPos.Value
          ' Column B's value is kept so that column D can be blanked visually on rows with an
          ' empty column B.
          If i = 1 Then
            LineJRowStr = CellPos.Value
          ElseIf i = 3 Then
            ' With GridChietTinh_HienMSVT off, column D is hidden by a white font on rows whose column B is
            ' empty.
            If (Not GridChietTinh_HienMSVT) And LineJRowStr = "" Then
              WSCT.Cells(RowIndex, i).Font.Color = Color.White
            End If
          ElseIf i = 9 Then
            ' The key joins the item index, "J" and the one-based source row, for example item 2
            ' with source row 14 gives "2J15". Its value is this row's column J address, and only
            ' the first address stored for a key is kept.
            Dim bG As String = CStr(iHMIndex) & "J" & CStr(PSTT + 1)
            Dim CAdd As String = WSCT.Cells(RowIndex, i).Address
            If Not ChietTAdressMap.ContainsKey(bG) Then
              ChietTAdressMap.Add(bG, CAdd)
            End If
          End If
        Next
        '---------Căn lề nhóm, tổng xu hướng có công thức thì lề trái, còn lại bình thường----------------------------------
        Select Case NhomStr
          ' Title rows are merged across A:J; the first row of the table uses a 14 pt font and
          ' later title rows use 11 pt.
          Case "TH"
            With WSCT.Range(RowIndex, 0, RowIndex, 9)
              .Merge()
              .HorizontalAlignment = SpreadsheetGear.HAlign.Center
              Dim f As SpreadsheetGear.IFont = .Font
              f.Bold = True
              f.Size = IIf(RowIndex = RowIndex_Start, 14, 11)
            End With
          Case "CH"
            With WSCT.Range(RowIndex, 0, RowIndex, 9)
              .HorizontalAlignment = SpreadsheetGear.HAlign.Center
              .WrapText = True
              .VerticalAlignment = SpreadsheetGear.VAlign.Center
              .Font.Bold = True
            End With
            SetBorders(WSCT.Range(RowIndex, 0, RowIndex, 9))
            ' D5 is a fixed cell, so it is overwritten on every header row no matter where the
            ' table starts.
            WSCT.Cells("D5").Value = "Mã hiệu"
          Case "CV"
            '--------Xác định dòng tương ứng ở bảng tính lương VÍ DỤ ĐUA GIÁ VỀ VL++++++++++++++++++++++++
            '=>>Lưu lại dòng bên chi tiết
            TLRowsStr = Rows(cni)("TLRows")
            '--Định vị dòng cần ghi giá và dòng cần fill
            'XD tương ứng dòng
            KLQTRow = FindTLRow(Rows(cni), iHMIndex, TLRowsStr, KLQTRow, False) '-Tìm dòng tương ứng
            '=>Xác định lại dòng tương ứng ở bảng tính lương (Cho xử lý thêm vào các dòng VL có "Theo đơn giá")
            iGiaRow = -1
            ' The conversion map turns the quantity row into a string whose part after ">" is
            ' parsed as a row number. When the map has no entry, iGiaRow stays at -1, and later
            ' THM lookups then use -1 in their key.
            If mExport_TienLuong.TienLuong_RowIndexConversionInv.ContainsKey(KLQTRow) Then
              DataStr = mExport_TienLuong.TienLuong_RowIndexConversionInv.Item(KLQTRow)
              'Lưu dòng tương ứng cần xác định dòng thực tế để chèn Giá cho Nhóm
              iGiaRow = Converts.ToInt(Split(DataStr, ">")(1), 0)
            End If
            '--Fill các dòng VL nếu là tóm tắt----------------------------------


            If Start_STTRowS > 0 Then
              ' A new work row closes the previous block: hairline borders and top alignment from
              ' the block start down to the row just above this one.
              SetBorders(WSCT.Range(Start_STTRowS, 0, RowIndex - 1, 9), BorderWeight:=SpreadsheetGear.BorderWeight.Hairline)
              WSCT.Range(Start_STTRowS, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
            End If
            ' Any open component group is closed before the new work block begins.
            If RowIndex_NhomVT > 0 Then EndNhomVT(WS, NhomStrP, RowIndex_NhomVT, RowIndex)
            '---Thực hiện cộng dồn công thức sang cho các dòng Nhóm thuộc tình xu hướng
            'B1.Lấy công thức cần cộng
            CellPos = New MiraLio.WelroVan.Range(Converts.ToStr(Rows(cni).Item(9), ""))
            'B2.Thực hiện cộng dồn công thức bắt đầu từ hàng thứ 2 (của ptử đầu)
            If CellPos.Formula <> "" Then
              With WSCT.Cells(RowIndex, 9)
                ' The stored column J formula is passed to RelocateFormula along with its source
                ' row index and the target sheet row. The result is written with blue bold 10 pt
                ' formatting.
                .Formula = "=" & RelocateFormula(CellPos.Formula, Rows(cni)("RowIndex"), RowIndex)
                .Font.Bold = True
                .Font.Color = Color.Blue
                .Font.Size = 10
              End With
            End If

            ' This work row becomes the start of the new block, and group headers read its column
            ' J value as part of their map key.
            Start_STTRowS = RowIndex
            '---Nếu có tóm tắt nhóm VL
            '----------------------------------------------------------------------------------------
            If KLQTRow > 0 Then
              'Fill STT và Tên
              WSCT.Range(RowIndex, 2, RowIndex, 9).NumberFormat = "General"
              ' KLQTRow is zero-based while A1 references are one-based, so a quantity row of 20
              ' gives "C21". Column D receives the same formula as column C.
              WSCT.Cells(RowIndex, 2).Formula = "='" & WSName_KLQT & "'!C" & KLQTRow + 1
              WSCT.Cells(RowIndex, 3).Formula = WSCT.Cells(RowIndex, 2).Formula
              WSCT.Cells(RowIndex, 4).Formula = "='" & WSName_KLQT & "'!D" & KLQTRow + 1
              WSCT.Cells(RowIndex, 5).Formula = "='" & WSName_KLQT & "'!E" & KLQTRow + 1
            End If
            '----------------------------------------------------------------------------------------
            '----------------------------------------------------------------------------------------
            With Rows(cni)
              ' STT, MSCV, ThanhPhanHP and DVTinh are parsed into plain values. Later group
              ' headers and the TongCP row use them to build keys in ChietTinh_CVMap.
              DataStr = .Item("STT")
              CellPos.FromStr(1, 1, DataStr)
              STTNum = Converts.ToInt(CellPos.Value, 0)

              MSCV = .Item("MSCV")
              CellPos.FromStr(1, 1, MSCV)
              MSCV = CellPos.Value

              sThanhPhan = .Item("ThanhPhanHP")
              CellPos.FromStr(1, 1, sThanhPhan)
              sThanhPhan = CellPos.Value

              sDVTinhfst = .Item("DVTinh")
              CellPos.FromStr(1, 1, sDVTinhfst)
              sDVTinhfst = CellPos.Value

              'Gán định danh cho nhóm
              RowIndex_NhomVLC = -1
              ' All group start rows are cleared for each new work row, so a map entry written for
              ' this work never carries group rows from the previous work.
              RowIndex_NhomVLP = -1
              RowIndex_NhomNC = -1
              RowIndex_NhomM = -1
              RowIndex_NhomBuGia = -1
            End With
          Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"
            '-----------Nhóm vật liệu-------------------
            EndNhomVT(WS, NhomStrP, RowIndex_NhomVT, RowIndex)
            RowIndex_NhomVT = RowIndex
            '-----------------------------------------------
            WSCT.Range(RowIndex, 0, RowIndex, 9).Font.Color = Color.Blue
            ' Each group type records its start row and sets NhomType, which later component rows
            ' use to choose their price sheet. NhomVL and NhomVLC behave the same way. When
            ' recalculation is enabled, zero-based quantity-sheet columns 13, 14, 15 and 16 (N, O,
            ' P, Q) point back to this header's column J. NhomVL and NhomVLC both use column 13.
            Select Case NhomStr
              Case "NhomVL"
                'Type of rows
                RowIndex_NhomVLC = RowIndex
                NhomType = "NhomVL"
                If TuDongTinhLaiDonGia_VL AndAlso KLQTRow > 0 Then
                  wsTL.Cells(KLQTRow, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                End If
              Case "NhomVLC"
                'Type of rows
                RowIndex_NhomVLC = RowIndex
                NhomType = "NhomVLC"
                If TuDongTinhLaiDonGia_VL AndAlso KLQTRow > 0 Then
                  wsTL.Cells(KLQTRow, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                End If
              Case "NhomVLP"
                'Type of rows
                RowIndex_NhomVLP = RowIndex
                NhomType = "NhomVLP"
                If TuDongTinhLaiDonGia_VL AndAlso KLQTRow > 0 Then
                  wsTL.Cells(KLQTRow, 14).Formula = "='Chiết tính'!J" & RowIndex + 1
                End If

              Case "NhomNC"
                'Type of rows
                RowIndex_NhomNC = RowIndex
                NhomType = "NhomNC"
                If TuDongTinhLaiDonGia_VL AndAlso KLQTRow > 0 Then
                  wsTL.Cells(KLQTRow, 15).Formula = "='Chiết tính'!J" & RowIndex + 1
                End If
              Case "NhomM"
                'Type of rows
                RowIndex_NhomM = RowIndex
                NhomType = "NhomM"
                If TuDongTinhLaiDonGia_VL AndAlso KLQTRow > 0 Then
                  wsTL.Cells(KLQTRow, 16).Formula = "='Chiết tính'!J" & RowIndex + 1
                End If
                ' Only machine groups accumulate the three machine cost formulas, so they are
                ' emptied when a new machine group starts.
                RowIndex_NhomBuGia = -1


                GCTCongThucChoTP_Nguyengia = ""
                GCTCongThucChoTP_May = ""
                GCTCongThucChoTP_Nhienlieu = ""


            End Select
            ' The percentage formula is rebuilt from scratch for each group, so a percentage row
            ' sums only the components of its own group.
            CongThucPhanTramCP = ""
            '----------------------------------------------------------------------------------------
            iDGRow = -1
            ' The key uses the work row's fields and the value in column J of the block's first
            ' row. The value lists the VLC, VLP, NC and M start rows separated by ";", with -1 for
            ' groups not yet seen (for example "12;-1;18;-1"). Each later header overwrites the
            ' entry, so it ends up holding every group of the work.
            If ChiTinhCPVatTu Then
              '------------------------------------------------------------------------------
              sLuongKey = ChietTinh_CVMap_GetKey(iHMIndex, STTNum, MSCV, sThanhPhan, sDVTinhfst, Converts.ToDbl(WSCT.Cells(Start_STTRowS, 9).Value, 0), -1)
              If Not ChietTinh_CVMap.ContainsKey(sLuongKey) Then
                ChietTinh_CVMap.Add(sLuongKey, RowIndex_NhomVLC & ";" & RowIndex_NhomVLP & ";" & RowIndex_NhomNC & ";" & RowIndex_NhomM)
              Else
                ChietTinh_CVMap(sLuongKey) = RowIndex_NhomVLC & ";" & RowIndex_NhomVLP & ";" & RowIndex_NhomNC & ";" & RowIndex_NhomM
              End If

            End If
            '-----------------------------------------------

            RowIndex_NhomBuGia = -1
          Case "VT"
            '------Ghi định mức và đơn giá---------------------------------

            iBangGiaRow = -1
            ' The unit amount in column G refers to column G of the matching PTVT row, when one is
            ' found.
            iPTVTRow = FindPTVTRow(Rows(cni), iHMIndex, KLQTRow) 'Lấy đơn giá ở dòng nào....
            If iPTVTRow > 0 Then WSCT.Cells(RowIndex, 6).Formula = "=PTVT!G" & iPTVTRow + 1 'Lấy giá.....
            WSCT.Cells(RowIndex, 6).NumberFormat = "###,##0.0000"

            '~~~~~~~~~~~~~~~~~Xử lý cho máy~~~~~~~~~~~~~~~~~~~
            iBangGiaRow = -1
            ' A code that starts with "Z" and ends with "999" makes a percentage row. For earlier
            ' components at zero-based rows 10 and 11, the accumulated text "+G11*H11+G12*H12"
            ' becomes "=(G11*H11+G12*H12)/100" in column H. With no earlier components the column
            ' keeps "=(0)/100". iDGRow records this row for THM terms.
            If MSVTStr.StartsWith("Z") And MSVTStr.EndsWith("999") Then
              '------------------------------------------------------------------------------
              WSCT.Cells(RowIndex, 7).Formula = "=(0)/100"

              ' CongThucPhanTramCP starts with "+", which Substring(1) drops.
              If CongThucPhanTramCP.Length >= 2 Then
                WSCT.Cells(RowIndex, 7).Formula = "=(" & CongThucPhanTramCP.Substring(1) & ")/100"
              End If

              iDGRow = RowIndex
              WSCT.Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(NhomType = "NhomM", "X", IIf(NhomType = "NhomNC", "W", "V")) & KLQTRow + 1
            Else
              ' Only ordinary rows feed CongThucPhanTramCP. It is cleared at each group header.
              CongThucPhanTramCP &= "+Gz*Hz".Replace("z", RowIndex + 1)

              If NhomType = "NhomM" Then
                ' When a price-sheet row is found, column E shows its name with a " - " prefix,
                ' column F takes its unit, and column H takes its price. For machines the price
                ' column is J or O depending on CoBuGiaCM.
                iBangGiaRow = FindMRow(Rows(cni), iHMIndex)
                If iBangGiaRow > 0 Then
                  WSCT.Cells(RowIndex, 4).Formula = "="" - "" & 'Giá Máy'!E" & iBangGiaRow + 1
                  WSCT.Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & iBangGiaRow + 1
                  WSCT.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & iBangGiaRow + 1
                Else
                  ' Without a price row or a code, the name is checked after its first three
                  ' characters are dropped. If it contains "theo đơn giá", the price is read from
                  ' the quantity-sheet column that the matching group header writes to (Q for
                  ' machines, P for labour, N for materials).
                  If MSVTStr = "" Then
                    DataStr = Rows(cni)("ThanhPhanHP")
                    CellPos.FromStr(1, 1, DataStr)
                    DataStr = Mid(Converts.ToStr(CellPos.Value, ""), 4)
                    If DataStr.ToLower.Contains("theo đơn giá") Then WSCT.Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!Q" & KLQTRow + 1
                  End If
                End If

              ElseIf NhomType = "NhomNC" Then
                iBangGiaRow = FindNCRow(Rows(cni), iHMIndex)
                If iBangGiaRow > 0 Then
                  WSCT.Cells(RowIndex, 4).Formula = "="" - "" & 'Giá NC'!E" & iBangGiaRow + 1
                  WSCT.Cells(RowIndex, 5).Formula = "='Giá NC'!F" & iBangGiaRow + 1
                  WSCT.Cells(RowIndex, 7).Formula = "='Giá NC'!K" & iBangGiaRow + 1
                Else
                  If MSVTStr = "" Then
                    DataStr = Rows(cni)("ThanhPhanHP")
                    CellPos.FromStr(1, 1, DataStr)
                    DataStr = Mid(Converts.ToStr(CellPos.Value, ""), 4)
                    If DataStr.ToLower.Contains("theo đơn giá") Then WSCT.Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!P" & KLQTRow + 1
                  End If
                End If


              ElseIf NhomType.StartsWith("NhomVL") Then
                iBangGiaRow = FindVLRow(Rows(cni), iHMIndex)
                If iBangGiaRow > 0 Then
                  WSCT.Cells(RowIndex, 4).Formula = "="" - "" & 'Giá VL'!E" & iBangGiaRow + 1
                  WSCT.Cells(RowIndex, 5).Formula = "='Giá VL'!F" & iBangGiaRow + 1
                  WSCT.Cells(RowIndex, 7).Formula = "='Giá VL'!V" & iBangGiaRow + 1
                Else
                  If MSVTStr = "" Then
                    DataStr = Rows(cni)("ThanhPhanHP")
                    CellPos.FromStr(1, 1, DataStr)
                    DataStr = Mid(Converts.ToStr(CellPos.Value, ""), 4)
                    If DataStr.ToLower.Contains("theo đơn giá") Then WSCT.Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!N" & KLQTRow + 1
                  End If
                End If
              End If
            End If
            WSCT.Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(NhomType = "NhomM", "X", IIf(NhomType = "NhomNC", "W", "V")) & KLQTRow + 1
            WSCT.Cells(RowIndex, 9).Formula = "=PRODUCT(Gz;Hz;Iz)".Replace("z", (RowIndex + 1))
            ' Each priced machine row adds three PRODUCT terms using columns K, L and M of its
            ' 'Giá Máy' row. For example, sheet row 30 with price row 5 adds
            ' "+PRODUCT(G31;I31;'Giá Máy'!K6)" to the first string. BuGia rows pick from these
            ' strings later.
            If NhomType = "NhomM" Then
              If iBangGiaRow > 0 Then
                GCTCongThucChoTP_Nguyengia &= ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                GCTCongThucChoTP_May &= ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                GCTCongThucChoTP_Nhienlieu &= ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
              End If
            End If
            RowIndex_NhomBuGia = -1
          ' Column E text, already copied from the data row, chooses which machine string fills
          ' column J: "nguyên giá", "lái" or "nhiên liệu". The first keyword matched wins.
          Case "BuGia"
            '-----------Thêm nhân công vào nếu điều kiến-------------------
            DataStr = Converts.ToStr(WSCT.Cells(RowIndex, 4).Value, "")
            If DataStr <> "" Then
              DataStr = DataStr.ToLower
              If DataStr.Contains("nguyên giá") Then
                If GCTCongThucChoTP_Nguyengia <> "" Then WSCT.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1)
              ElseIf DataStr.Contains("lái") Then
                If GCTCongThucChoTP_May <> "" Then WSCT.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1)
              ElseIf DataStr.Contains("nhiên liệu") Then
                If GCTCongThucChoTP_Nhienlieu <> "" Then WSCT.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1)
              End If
            End If
            '--Bổ sung thêm nhóm VT và đang ghi bổ sung giá....
            If RowIndex_NhomBuGia > 0 Then
              Dim sTHM As String = ""
              If iDGRow > 0 Then
                ' The THM key joins the item index, MSCV and iGiaRow with ">". Replace binds to
                ' the string literal alone, so only the THM row numbers are substituted and the
                ' percentage row number is concatenated separately.
                If mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & MSCV & ">" & iGiaRow) Then 'Kiểm tra và drag tới
                  Dim iTHMRow As Integer = mExport_THM.THM_CVMap(iHMIndex & ">" & MSCV & ">" & iGiaRow)
                  If iTHMRow > 0 Then sTHM = "+PRODUCT(G" & CStr(iDGRow + 1) & ";I" & CStr(iDGRow + 1) & ";THM!Xz-THM!Rz".Replace("z", iTHMRow + 1) & ")"
                End If
              End If
              WSCT.Cells(RowIndex_NhomBuGia, 9).Formula = "=SUM(J" & RowIndex_NhomBuGia + 2 & ":J" & RowIndex + 1 & ")" & sTHM
            End If
          ' Unlike plain NhomBuGia, this header also gets a column J formula when column E has
          ' text: the chosen machine string plus any THM term.
          Case "NhomBuGia1"
            '-----------Nhóm vật liệu-------------------
            RowIndex_NhomBuGia = RowIndex
            '--Cập nhật công thức ở vật liệu cho dòng này...-------
            DataStr = Converts.ToStr(WSCT.Cells(RowIndex, 4).Value, "")
            If DataStr = "" Then
            Else
              Dim sTHM As String = ""
              If iDGRow > 0 Then
                If mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & MSCV & ">" & iGiaRow) Then 'Kiểm tra và drag tới
                  Dim iTHMRow As Integer = mExport_THM.THM_CVMap(iHMIndex & ">" & MSCV & ">" & iGiaRow)
                  If iTHMRow > 0 Then sTHM = "+PRODUCT(G" & CStr(iDGRow + 1) & ";I" & CStr(iDGRow + 1) & ";THM!Xz-THM!Rz".Replace("z", iTHMRow + 1) & ")"
                End If
              End If


              '----------------------------------------
              DataStr = DataStr.ToLower
              If DataStr.Contains("nguyên giá") Then
                If GCTCongThucChoTP_Nguyengia = "" Then
                Else
                  WSCT.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1) & sTHM 'Save công thức để fill sum và tính giá
                End If
              ElseIf DataStr.Contains("lái") Then
                If GCTCongThucChoTP_May = "" Then
                Else
                  WSCT.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1) & sTHM 'Save công thức để fill sum và tính giá
                End If
              ElseIf DataStr.Contains("nhiên liệu") Then
                If GCTCongThucChoTP_Nhienlieu = "" Then
                Else
                  WSCT.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1) & sTHM 'Save công thức để fill sum và tính giá
                End If
              End If

            End If
          ' A plain NhomBuGia header only records its row, which later BuGia rows sum into.
          Case "NhomBuGia"
            RowIndex_NhomBuGia = RowIndex

          Case "HSCP:hsTTPK"
            ' Coefficient section start: the open group is closed and all group state is cleared,
            ' so later coefficient rows start from a clean state.
            EndNhomVT(WS, NhomStrP, RowIndex_NhomVT, RowIndex)
            RowIndex_NhomVT = -1

            RowIndex_NhomBuGia = -1
            NhomType = ""

            GCTCongThucChoTP_Nguyengia = ""
            GCTCongThucChoTP_May = ""
            GCTCongThucChoTP_Nhienlieu = ""

            With WSCT.Cells(RowIndex, 6)
              DataStr = .Value
              ' Percentage text in column G has commas turned into dots. The row is added to
              ' PercentageRows only once.
              If DataStr IsNot Nothing AndAlso DataStr.Contains("%") Then .Value = DataStr.Replace(",", ".")
              If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
            End With
            '-------------------------------------------------------------------------------------------
            CellPos = New MiraLio.WelroVan.Range(Converts.ToStr(Rows(cni).Item(9), ""))
            WSCT.Cells(RowIndex, 9).Formula = "=" & RelocateFormula(CellPos.Formula, Rows(cni)("RowIndex"), RowIndex)
          ' Column H gets the base amount. After another HSCP row it is "=J" plus RowIndex, which
          ' is the row above in A1 numbering (RowIndex 50 gives J50). Otherwise it sums from the
          ' row after the group header to the NhomBuGia header, or to the row above when no such
          ' header is open. For example, group header 20 at RowIndex 27 gives "=SUM(J22:J27)".
          Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM", _
           "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M" 'Tích các hệ số
            '----------------------------
            If NhomStrP.StartsWith("HSCP:") Then
              WSCT.Cells(RowIndex, 7).Formula = "=J" & RowIndex
            ElseIf RowIndex_NhomBuGia > 0 Then
              WSCT.Cells(RowIndex, 7).Formula = "=SUM(J" & RowIndex_NhomVT + 2 & ":J" & RowIndex_NhomBuGia + 1 & ")"
            Else
              WSCT.Cells(RowIndex, 7).Formula = "=SUM(J" & RowIndex_NhomVT + 2 & ":J" & RowIndex & ")"
            End If
            ' VLC, VLP and the lower-case "VLp" all fold into VL, and VL uses only its hsR
            ' coefficient. Other product types multiply their hsBG, hsR and hsKV coefficients. A
            ' plain HSCP code passes its name after the "HSCP:" prefix to FindHeSoAddress. Column
            ' J is then H times I.
            If NhomStr.StartsWith("TichCacHeSo:") Then
              Dim HSType As String = NhomStr.Replace("TichCacHeSo:", "")
              If HSType.ToUpper = "VLC" Or HSType.ToUpper = "VLP" Then HSType = "VL"
              If HSType = "VL" Then
                WSCT.Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & HSType, iHMIndex)
              Else
                WSCT.Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & HSType, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & HSType, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & HSType, iHMIndex)
              End If
            Else
              WSCT.Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, NhomStr.Substring(5), iHMIndex)
            End If
            WSCT.Cells(RowIndex, 9).Formula = "=Hz*Iz".Replace("z", RowIndex + 1)

          Case "TongCP"
            '---Tong gia bien tru nc, sau do cong nc, may khau truc, HS chuong muc.....
            WSCT.Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex
            With WSCT.Range(RowIndex, 0, RowIndex, 9).Font
              .Bold = True
              .Color = Color.Blue
              .Size = 10
            End With
            'Get giá tính thấu
            DataStr = Rows(cni)("ThanhTien")
            CellPos.FromStr(1, 1, DataStr)
            '-------Ghi dữ liệu cho tổng và mprows

            CellPos = New MiraLio.WelroVan.Range(Converts.ToStr(Rows(cni).Item(9), ""))
            WSCT.Cells(RowIndex, 9).Formula = "=" & RelocateFormula(CellPos.Formula, Rows(cni)("RowIndex"), RowIndex)
            '
            sLuongKey = ChietTinh_CVMap_GetKey(iHMIndex, STTNum, MSCV, sThanhPhan, sDVTinhfst, Converts.ToDbl(WSCT.Cells(RowIndex, 9).Value, 0), -1)
            If Not ChietTinh_CVMap.ContainsKey(sLuongKey) Then
              ChietTinh_CVMap.Add(sLuongKey, "J" & RowIndex + 1)
            End If
            '----------------------------------------------------------------------

          Case "CPTrucTiep"
            '---Chi phí trực tiếp: ghi và tính tổng....
            If NhomStrP = "VT" Then EndNhomVT(WS, NhomStrP, RowIndex_NhomVT, RowIndex)
            CellPos = New MiraLio.WelroVan.Range(Converts.ToStr(Rows(cni).Item(9), ""))
            WSCT.Cells(RowIndex, 9).Formula = "=" & RelocateFormula(CellPos.Formula, Rows(cni)("RowIndex"), RowIndex)

          Case "HSCP:hsCPC" 'Chi phí chung
            With WSCT.Cells(RowIndex, 6)
              DataStr = .Value
              If DataStr IsNot Nothing AndAlso DataStr.Contains("%") Then .Value = DataStr.Replace(",", ".")
              If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
            End With
            '-------------------------------------------------------------------------------------------
            CellPos = New MiraLio.WelroVan.Range(Converts.ToStr(Rows(cni).Item(9), ""))
            WSCT.Cells(RowIndex, 9).Formula = "=" & RelocateFormula(CellPos.Formula, Rows(cni)("RowIndex"), RowIndex)
          Case Else
            ' Any other HSCP code gets the same percentage-text and PercentageRows handling as the
            ' named coefficient rows.
            If NhomStr.StartsWith("HSCP:") Then
              With WSCT.Cells(RowIndex, 6)
                DataStr = .Value
                If DataStr IsNot Nothing AndAlso DataStr.Contains("%") Then .Value = DataStr.Replace(",", ".")
                If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
              End With
            End If
            '---Dat cong thuc cho dong nay cung cong thuc nhu thue VAT ma......
            CellPos = New MiraLio.WelroVan.Range(Converts.ToStr(Rows(cni).Item(9), ""))
            WSCT.Cells(RowIndex, 9).Formula = "=" & RelocateFormula(CellPos.Formula, Rows(cni)("RowIndex"), RowIndex)
            If NhomStr = "CPTruocThue" Or NhomStr = "CPSauThue" Then
              With WSCT.Range(RowIndex, 0, RowIndex, 9).Font
                .Bold = True
                .Size = 10
              End With
            End If
        End Select
        ' An MSCV of "#" closes the current block's borders, copies column C into column D, and
        ' formats the row as its own bordered bold line. Clearing NhomStrP only affects the
        ' EndNhomVT call after the loop, because the next pass reloads NhomStrP from NhomStr.
        If bMSCVCompare Then
          If Start_STTRowS > 0 Then
            SetBorders(WSCT.Range(Start_STTRowS, 0, RowIndex - 1, 9), BorderWeight:=SpreadsheetGear.BorderWeight.Hairline)
            WSCT.Range(Start_STTRowS, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
          End If
          WSCT.Cells(RowIndex, 3).Value = WSCT.Cells(RowIndex, 2).Value
          SetBorders(WSCT.Range(RowIndex, 0, RowIndex, 9), BorderWeight:=SpreadsheetGear.BorderWeight.Hairline)
          With WSCT.Range(RowIndex, 0, RowIndex, 9).Font
            .Bold = True
            .Size = 10
          End With

          Start_STTRowS = -1
          NhomStrP = ""
        End If


        ' A negative stored height hides the sheet row instead of giving it a size.
        If Rows(cni)("Height") < 0 Then
          WSCT.Cells(RowIndex, 0).EntireRow.Hidden = True
        End If
        RowIndex += 1
        ExportProgress_ChildProg_Value = cni + 1
        '>>>>=========================================================================================================================================================================
      Next
      ' The last group and the last block are closed after the loop, since no later row triggers
      ' this.
      If RowIndex_NhomVT > 0 Then EndNhomVT(WS, NhomStrP, RowIndex_NhomVT, RowIndex)
      If Start_STTRowS > 0 Then
        SetBorders(WSCT.Range(Start_STTRowS, 0, RowIndex - 1, 9), BorderWeight:=SpreadsheetGear.BorderWeight.Hairline)
        WSCT.Range(Start_STTRowS, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
      End If
      ' These A1 ranges run from RowIndex_Start + 6, which is five rows below the table's first
      ' row, down to the last row written.
      WSCT.Range("B" & CStr(RowIndex_Start + 6) & ":B" & CStr(RowIndex)).HorizontalAlignment = SpreadsheetGear.HAlign.Center
      WSCT.Range("E" & CStr(RowIndex_Start + 6) & ":E" & CStr(RowIndex)).WrapText = True
      WSCT.Range("F" & CStr(RowIndex_Start + 6) & ":F" & CStr(RowIndex)).HorizontalAlignment = SpreadsheetGear.HAlign.Center
      WSCT.Range("G" & CStr(RowIndex_Start + 6) & ":G" & CStr(RowIndex)).HorizontalAlignment = SpreadsheetGear.HAlign.Right
      WSCT.Range("I" & CStr(RowIndex_Start + 6) & ":I" & CStr(RowIndex)).NumberFormat = "###,###,##0.0000"
      WSCT.Range("H" & CStr(RowIndex_Start + 6) & ":H" & CStr(RowIndex)).NumberFormat = "###,###,###,###,##0"
      WSCT.Range("J" & CStr(RowIndex_Start + 6) & ":J" & CStr(RowIndex)).NumberFormat = "###,###,###,###,##0"
      WSCT.Range("C5").EntireColumn.Hidden = True
      WSCT = Nothing

      ' One blank row is left after the table, so the next writer starts below it.
      RowIndex += 1
      Return True
    Catch ex As Exception
      ' The exception is reported instead of rethrown, so the caller sees False and RowIndex keeps
      ' whatever value it had reached.
      Report(ex, "mExport_ChietTinh.Write_ChietTinhDoc_HM", "", Nothing)
    End Try
  End Function
End Module

End Namespace
