' Opens a project estimate file and rebuilds the quantity grid on the main form from it. Open
' reads the file and decompresses it with BasePassword joined to an optional password. It decodes
' the result as UTF-8 and peels off layers by separator: file info, then project info that
' supplies the project name, then the first project's sections. After the grid is cleared and the
' five header rows are written, each section yields an HM row carrying its name, its stored item
' rows through FillTLStrToDataTable, and a closing THM row. A running RowIndex, passed ByRef,
' stamps each row's position into column 24.
Option Explicit On
Imports Zendaria.Zendaria.Infos
Imports Zendaria.Zendaria
Imports Zendaria.Zendaria.WelroVan
Imports Zendaria.Zendaria.ZendariaData
Imports System.IO
Imports Zendaria.Zendaria.Compression


''' <summary>
''' Đây là module Xử lý file dự toán
''' </summary>
''' <remarks></remarks>
Namespace Zendaria.Import.ZendariaFile
Module mZendariaFile

    ''' <summary>
    ''' Appends stored rows to _Data, splitting records on sp_oDataRow and fields on sp_iDataRow. A
    ''' record is added only when its field count equals the table's column count, so shorter or
    ''' longer records are dropped silently. Returns False for empty text or text without any field
    ''' separator; otherwise it returns True, even when no record matched.
    ''' </summary>
    Private Function FillTLStrToDataTable(ByVal TLStr As String, ByRef _Data As DataTable, ByRef RowIndex As Integer) As Boolean
        Try
            If TLStr = "" Then Return False
            If Not TLStr.Contains(sp_iDataRow) Then Return False

            Dim ArrRs As String() = Split(TLStr, sp_oDataRow)

            Dim Base() As String

            Dim RCnt As Integer = _Data.Columns.Count
            For i As Integer = 0 To ArrRs.Length - 1
                Base = Split(ArrRs(i), sp_iDataRow)

                If Base.Length = RCnt Then
                    ' The stored position is replaced with the running index, so column 24 stays
                    ' contiguous across header rows and sections whatever the file held. With five
                    ' header rows and one HM row, the first item of the first section gets 6.
                    Base(24) = CStr(RowIndex)
                    ' The string array becomes the row's values and the DataTable converts each
                    ' one to its column's type. A value that cannot convert throws; the Catch then
                    ' reports it and returns False, keeping the rows already added.
                    _Data.Rows.Add(Base)

                    RowIndex += 1
                End If
            Next

            Return True
        Catch ex As Exception : EEr.Report(ex, "FillTLStrToDataTable", "") : Return False : End Try
    End Function

    ''' <summary>
    ''' Returns the grid's own table after refilling it. Returns Nothing when the file is missing or
    ''' empty, when decompression yields nothing, when a separator layer is missing or empty, or
    ''' when an exception occurs. The grid is cleared only after the format checks, so a file
    ''' rejected by them leaves the grid as it was.
    ''' </summary>
    Friend Function Open(Optional ByVal ZendariaFile As String = "", Optional ByVal Password As String = "") As DataTable
        Try
            If File.Exists(ZendariaFile) = False Then Return Nothing

            Dim eFile As Byte() = File.ReadAllBytes(ZendariaFile)

            If eFile Is Nothing Then Return Nothing
            If eFile.Length = 0 Then Return Nothing

            '**********************************************************************************************************
            ' open with password automaticly
            '**********************************************************************************************************

            eFile = DecompressByte(eFile, BasePassword & Password, Nothing)

            If eFile Is Nothing Then Return Nothing
            If eFile.Length = 0 Then Return Nothing

            ' Limit 2 splits only at the first sp_iDuAn, so any later occurrences stay inside the
            ' second part; the first part is not read afterwards.
            Dim ArrFW As String() = Split(System.Text.Encoding.UTF8.GetString(eFile), sp_iDuAn, 2)
            If ArrFW.Length = 1 Then Return Nothing
            If ArrFW(1) = "" Then Return Nothing

            ' được ArrFW(0) là Info0 của file, ArrFW(1) là mã HTML dữ liệu dự toán
            ArrFW = Split(ArrFW(1), sp_iCongTrinh)
            ' The first part after the sp_iCongTrinh split is the project info, read as named
            ' values for the project name. Only the second part is used as section data, so
            ' anything after a further sp_iCongTrinh is ignored.
            Dim Info As New StringHash(ArrFW(0))

            If ArrFW.Length = 1 Then Return Nothing
            If ArrFW(1) = "" Then Return Nothing


            Dim _Data As DataTable = Nothing

            '******************************************************************************************************
            'Thay thế cách cũ(lấy cách mới)
            '******************************************************************************************************
            With Form1.UTienLuong1.GridTL1
                ' _Data is the grid's table itself, not a new one, so every row added below shows
                ' in the grid and is what the caller gets back.
                .DataClear()
                _Data = .Data

                If _Data Is Nothing Then Return Nothing

                Dim RowIndex As Integer = 0
                Dim rs As Range = New Range(-1, -1, 0, 0)

                '******************************************************************************************************
                ' Thêm title bảng tiên lượng dự toán
                '******************************************************************************************************
                Dim r As Object()

                'đổ dòng đầu
                '----------------------------------------------------------------------------------------------------------
                rs = New Range(-1, -1, 0, 0)
                ' These are the same five header rows that MakeTLDataHeader writes in mImport,
                ' written inline here; RowIndex ends at 5.
                rs.Value = "KẾT QUẢ Thẩm tra BẢNG TIÊN LƯỢNG DỰ TOÁN"
                rs.Font = AppMain.TieuDeBangFont
                rs.Alignment = StringAlignment.Center
                rs.VAlignment = StringAlignment.Far

                r = NewRowArr("", rs.ToStrX, _
                       "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "1", "1", "1", RowIndex, 0, "", "", "", "", "", "", "", "", "", "TH", "")
                _Data.Rows.Add(r)
                RowIndex += 1


                '**********************************************************************************************************
                ' Dòng tiêu đề công trình, Hạng mục
                '**********************************************************************************************************
                rs = New Range(-1, -1, 0, 0)
                rs.Value = "CÔNG TRÌNH:" & Info.Value("TenCT", "", True)
                rs.Font = AppMain.TenCongTrinhFont
                rs.Alignment = StringAlignment.Center
                rs.VAlignment = StringAlignment.Center

                r = NewRowArr("", rs.ToStrX, _
                      "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "1", "1", "1", RowIndex, 0, "", "", "", "", "", "", "", "", "", "TH", "")
                _Data.Rows.Add(r)
                RowIndex += 1

                'dòng trống

                r = NewRowArr("", "", _
                       "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "1", "1", "1", RowIndex, 0, "", "", "", "", "", "", "", "", "", "TH", "")
                _Data.Rows.Add(r)
                RowIndex += 1


                '--- đổ dòng tên cột

                r = NewRowArr("State", "STT", _
                      "MSCV", _
                      "Tên công việc", _
                      "Đơn vị", _
                      "Diễn giải khối lượng", _
                      "", _
                      "", _
                      "", _
                      "", _
                      "", _
                      "KL phụ", _
                      "Khối lượng", _
                      "Đơn giá", _
                      "", _
                      "", _
                      "", _
                      "Thành tiền", _
                      "", _
                      "", _
                      "", _
                      "Hệ số điều chỉnh", _
                      "", "", RowIndex, 0, "", "", "", "", "", "", "", "", "", "CH", "")
                _Data.Rows.Add(r)
                RowIndex += 1


                ' dòng tên cột - tên con
                r = NewRowArr("", _
                        "", "", "", "", _
                       "Tên CK", _
                       "Số CK", _
                       "Dài", _
                       "Rộng", _
                       "Cao", _
                       "HS phụ", _
                       "", "", _
                       "Vật liệu", _
                       "VL phụ", _
                       "Nhân công", _
                       "Máy", _
                       "Vật liệu", _
                       "VL phụ", _
                       "Nhân công", _
                       "Máy", _
                       "VL", _
                       "NC", _
                       "M", RowIndex, 0, "", "", "", "", "", "", "", "", "", "CH", "")
                _Data.Rows.Add(r)
                RowIndex += 1


                '**********************************************************************************************************
                ' Thêm từng hạng mục
                '**********************************************************************************************************
                ArrFW = Split(ArrFW(1), sp_oHangMuc)

                Dim Base As String()
                Dim Rs00, Rs01 As String
                For i As Integer = 0 To ArrFW.Length - 1
                    '**********************************************************************************************************
                    ' Kiêm tra có dữ liệu hay không
                    '**********************************************************************************************************
                    Rs00 = "" : Rs01 = ""
                    If ArrFW(i) <> "" Then
                        Dim lstHMInfo As String() = Split(ArrFW(i), sp_oHMInfos)
                        Dim HMInfos As New Hashtable
                        Dim HM_tLCnt As Integer = 0

                        For j As Integer = 0 To lstHMInfo.Length - 1
                            ' Limit 2 splits only at the first sp_iHMInfos, so a value that itself
                            ' contains that separator stays whole.
                            Base = Split(lstHMInfo(j), sp_iHMInfos, 2)

                            If Base.Length >= 2 Then
                                ' _TLData.DataClass holds the section's rows, and GetHMInfos holds
                                ' a record whose first field is the section name. For GetHMInfos
                                ' text X, sp_iDataRow, Y the name is X; text without the separator
                                ' is used whole.
                                If Base(0) = "_TLData.DataClass" Then
                                    Rs00 = Base(1)
                                    HM_tLCnt += 1
                                ElseIf Base(0) = "GetHMInfos" Then
                                    Rs01 = Base(1)

                                    Base = Split(Rs01, sp_iDataRow, 2)
                                    If Base.Length >= 2 Then
                                        Rs01 = Base(0)
                                    End If

                                    HM_tLCnt += 1
                                End If

                                ' The search stops once two matches are counted. The counter grows
                                ' on either name, so two entries with the same name also end it
                                ' early.
                                If HM_tLCnt >= 2 Then Exit For
                            End If
                        Next
                    End If

                    ' A section is emitted only when row data was found. A section that has rows
                    ' but no GetHMInfos entry gets an HM row with an empty name.
                    If Rs00 <> "" Then
                        ' Section rows put 1, 1, 1 in columns 21–23 and leave column 35 blank,
                        ' like records. Column 2 holds the kind, HM or THM, in the same place
                        ' where records keep their State field.
                        r = New Object() {"", 0, "HM", Rs01, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 1, 1, RowIndex, 0, "", "", "", "", "", "", "", "", "", "", ""}
                        _Data.Rows.Add(r)
                        RowIndex += 1

                        ' The result is ignored, so a section whose rows all fail the column-count
                        ' check still gets its HM and THM rows. RowIndex stays in step because it
                        ' advances only for rows actually added.
                        FillTLStrToDataTable(Rs00, _Data, RowIndex)

                        r = New Object() {"", 0, "THM", "CỘNG HẠNG MỤC", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 1, 1, RowIndex, 0, "", "", "", "", "", "", "", "", "", "", ""}
                        _Data.Rows.Add(r)
                        RowIndex += 1
                    End If
                Next
            End With
            Return _Data
        Catch ex As Exception : EEr.Report(ex, "mZendariaFile.Open", "") : Return Nothing : End Try
    End Function

End Module
End Namespace
