' Loads an estimate file into the quantity grid on the main form, replacing whatever the grid
' held. Open picks the file, through an open-file dialog when no name is given. It reads the
' bytes, decompresses them, decodes them as UTF-8 text, then splits that text into records by
' sp_oDataRow and into fields by sp_iDataRow. It clears the grid, has MakeTLDataHeader write the
' five fixed title and column-name rows, then appends one grid row per record and numbers the
' items within each HM section. RowIndex passes ByRef through both methods, so every added row
' stores its own position in column 24.
Option Explicit On
Imports System.IO
Imports Zendaria.Zendaria.Compression
Imports Zendaria.Zendaria.Infos
Imports Zendaria.Zendaria
Imports Zendaria.Zendaria.WelroVan
Imports System.Windows.Forms
Imports Zendaria.Zendaria.Import.ZendariaFile

Namespace Zendaria.Import
Module mImport


    ''' <summary>
    ''' Returns True only when the grid was refilled; any exception is reported and turns into
    ''' False. Cancelled becomes True only when the dialog is dismissed. It is reset to False only
    ''' on the dialog path, so a caller that passes a file name keeps whatever value it passed in.
    ''' </summary>
    Friend Function Open(Optional ByVal FileName As String = "", Optional ByVal FilterIndex As Integer = 0, Optional ByRef Cancelled As Boolean = False) As Boolean
        Try
            If FileName = "" Then
                Cancelled = False
                Dim op As OpenFileDialog = New OpenFileDialog()
                op.Filter = "File dự toán|*.etax;*.telraren;*.zendaria;*.hce;*.dtc;*.dtc8;*.dtc9;*.esn;*.esu;*.xls;*.xlsx;*.dbf|" & _
                            "File dự toán Zendaria 2018(*.etax)|*.etax|" & _
                            "File dự toán Zendaria 2015(*.telraren)|*.telraren|" & _
                            "File dự toán Zendaria 2012(*.zendaria)|*.zendaria|" & _
                            "File dự toán G8(*.hce)|*.hce|" & _
                            "File dự toán Escon(*.esn;*.esu)|*.esn;*.esu|" & _
                            "File dự toán Delta(*.dtc,*.dtc8)|*.dtc;*.dtc8|" & _
                            "File dự toán Acitt(*.xls;*.xlsx)|*.xls;*.xlsx|" & _
                            "File dự toán Gxd(*.xls;*.xlsx)|*.xls;*.xlsx|" & _
                            "File Excel(*.xls;*.xlsx)|*.xls;*.xlsx|" & _
                            "File DBF(*.dbf)|*.dbf|All file(*.*)|*.*"
                ' Callers give a zero-based index, but OpenFileDialog counts filters from 1, so 0
                ' selects the first, combined filter.
                op.FilterIndex = FilterIndex + 1
                If op.ShowDialog <> DialogResult.OK Then
                    Cancelled = True
                    Return False
                Else
                    FileName = op.FileName
                End If
            End If

            ' This check also covers a name passed in directly: a path that does not exist shows a
            ' message and returns False without touching the grid.
            If Not File.Exists(FileName) Then MsgBox("Không tồn tại file.  ", MsgBoxStyle.Exclamation, "Dự toán Zendaria") : Return False

            '*************************************************************************************************
            'Ở đây là copy đoạn code từ Import2 vào trong luôn
            '*************************************************************************************************
            Dim s As Byte() = DCR.GetStandard(FileName, Nothing)

            ' A Nothing result is treated as an unreadable file: the user is told, the failure is
            ' reported with the file name, and the grid is left as it was.
            If s Is Nothing Then
                MsgBox("Mở file thất bại.", MsgBoxStyle.Exclamation) : EEr.Report(Nothing, "Mở file để Thẩm tra thất bại.", FileName)
                Return False
            End If

            ' The bytes are decompressed before decoding, and the text is read as UTF-8, so the
            ' writer has to have used the same encoding.
            s = DecompressByte(s, "YOUR_DECOMPRESS_PASSWORD", Nothing)
            Dim sData As String = System.Text.Encoding.UTF8.GetString(s)
            Dim Base As String() = New String() {}
            ' Empty text leaves Base as an empty array, so the loop adds nothing and the grid ends
            ' up holding only the five header rows.
            If sData <> "" Then Base = Split(sData, sp_oDataRow)

            Dim ArrFW As String()
            Dim RowIndex As Integer = 0
            Dim HM_stt As Integer = 0

            ' DataClear runs before the header is written, so the table starts with the header
            ' rows at positions 0 to 4 and the first record gets RowIndex 5.
            With Form1.UTienLuong1.GridTL1
                .DataClear()
                MakeTLDataHeader(.Data, RowIndex, "Công trình 1")

                For i As Integer = 0 To Base.Length - 1
                    If Base(i) <> "" Then
                        ArrFW = Split(Base(i), sp_iDataRow)

                        ' Records with 15 or fewer fields are skipped.
                        If ArrFW.Length > 15 Then

                            ' The first field is the row kind. HM opens a section and restarts
                            ' numbering. THM, a blank value, and values starting with * or # get
                            ' number 0. Any other value is an item and takes the next number in
                            ' its section. For the kinds HM, A, B, THM, HM, C the numbers are 0,
                            ' 1, 2, 0, 0, 1.
                            Dim State As String = ArrFW(0).Trim
                            Dim stt As Integer = 0

                            If State = "" Then
                            ElseIf State = "HM" Then
                                HM_stt = 0
                            ElseIf State = "THM" Then

                            ElseIf State.StartsWith("*") Then

                            ElseIf State.StartsWith("#") Then
                            Else
                                HM_stt += 1
                                stt = HM_stt
                            End If

                            ' Fields 0 to 15 are spread over the 37 grid columns with blanks
                            ' between them: fields 0–2 go to columns 2–4, 3–7 to 6–10, 8–12 to
                            ' 12–16, and 13–15 to 21–23. Column 1 holds the computed number,
                            ' column 24 the row position, and the rest stay blank; fields past the
                            ' sixteenth are dropped.
                            Dim r As Object() = New Object() {"", stt, _
                                ArrFW(0), _
                                ArrFW(1), _
                                ArrFW(2), _
                                "", _
                                ArrFW(3), _
                                ArrFW(4), _
                                ArrFW(5), _
                                ArrFW(6), _
                                ArrFW(7), _
                                "", _
                                ArrFW(8), _
                                ArrFW(9), _
                                ArrFW(10), _
                                ArrFW(11), _
                                ArrFW(12), _
                                "", "", "", "", _
                                ArrFW(13), _
                                ArrFW(14), _
                                ArrFW(15), _
                                RowIndex, 0, "", "", "", "", "", "", "", "", "", "", ""}
                            .Data.Rows.Add(r)
                            RowIndex += 1
                        End If
                    End If
                Next
            End With


            With Form1.UTienLuong1.GridTL1
                ' After refilling, the scroll bars are recalculated and both set to 0, so the view
                ' starts at the top-left of the new content.
                .InitScrollBar(-1)
                .VScrollBar1.Value = 0
                .HScrollBar1.Value = 0
            End With

            Return True
        Catch ex As Exception : EEr.Report(ex, "mImport.Open", "") : Return False : End Try
    End Function

    '***************************************************************************************************************
    'Hàm tạo thông tin header của bảng tiên lượng
    '***************************************************************************************************************
    Private Sub MakeTLDataHeader(ByRef _Data As DataTable, ByRef RowIndex As Integer, ByVal TenCT As String)
        '**********************************************************************************************************
        ' Thêm title bảng tiên lượng dự toán
        '**********************************************************************************************************
        Dim r As Object()

        'đổ dòng đầu
        '----------------------------------------------------------------------------------------------------------
        Dim rs As Range = New Range(-1, -1, 0, 0)
        ' The title text, font and alignment are set on a Range and handed to the row through
        ' ToStrX as its second value, so the styled title occupies column 1 of the row.
        rs.Value = "KẾT QUẢ Thẩm tra BẢNG TIÊN LƯỢNG DỰ TOÁN"
        rs.Font = AppMain.TieuDeBangFont
        rs.Alignment = StringAlignment.Center
        rs.VAlignment = StringAlignment.Far

        ' Title rows carry "1" in columns 21–23 and "TH" in column 35. The two column-name rows
        ' below use "CH" there instead, while records from the file leave column 35 blank.
        r = NewRowArr("", rs.ToStrX, _
               "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "1", "1", "1", RowIndex, 0, "", "", "", "", "", "", "", "", "", "TH", "")
        _Data.Rows.Add(r)
        ' Every added row is followed by this increment. Because RowIndex is ByRef, the caller
        ' continues from 5 after this Sub's five rows.
        RowIndex += 1


        '**********************************************************************************************************
        ' Dòng tiêu đề công trình, Hạng mục
        '**********************************************************************************************************
        rs = New Range(-1, -1, 0, 0)
        ' The caller's project name follows the label with no space between; Open passes a fixed
        ' name here.
        rs.Value = "CÔNG TRÌNH:" & TenCT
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
        ' Group labels sit over the first column of each group (columns 5, 12, 13, 17 and 21), and
        ' the next row names the sub-columns beneath them, matching where Open places the record
        ' fields.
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
    End Sub


End Module
End Namespace
