' Written for the build (the first commit has no GridDGTH nor code that fills it): the unit price summary sheet
' (UDuThau1.GridDGTH1 of the item editor, which fills it from the item's works when shown, and of the settlement editor,
' which shows the item's kept copy). In its plainest working form: the shared sheet GridSheetBase showing the table
' (Data, ColWidths) that cGiaiDoan keeps with the item and the export's ĐGTH sheet writes (mExport_DGTH).
Public Class GridDGTH
    Inherits GridSheetBase

    ''' <summary>
    ''' The item's unit price summary as the export reads it: the titles ("TH": the table's, the project's, the item's,
    ''' a blank), the column titles ("CH"), each work of the quantities in their order ("CV": number, code, name, unit,
    ''' quantity, the unit price its breakdown worked out (DGChietTinh "last row;price;header row") and the amount; a
    ''' heading "#..." its name only), then the total ("SUM").
    ''' </summary>
    Friend Overrides Sub FillData()
        If CurentHM Is Nothing OrElse CurentHM.TLData Is Nothing Then Exit Sub
        ' A locked item (past the edition's limit) or one with no works has no summary, as its price sheets have none.
        Dim Works() As DataRow = CurentHM.TLData.Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')", "RowIndex")
        If CurentHM.isLock OrElse Works.Length = 0 Then Data = Nothing : Exit Sub
        Dim t As New DataTable
        For Each c As String In {"State", "STT", "MSCV", "TenCV", "DVTinh", "KL", "DonGia", "ThanhTien", "Nhom", "MoreInfo", "RowIndex"}
            t.Columns.Add(c, If(c = "RowIndex", GetType(Integer), GetType(String)))
        Next
        For Each s As String In {"BẢNG TỔNG HỢP ĐƠN GIÁ", AppMain.BeginCTHeader & MyCT.TenCT, AppMain.BeginHMHeader & CurentHM.TenHM, ""}
            t.Rows.Add(s, "", "", "", "", "", "", "", "TH", "", t.Rows.Count)
        Next
        t.Rows.Add("", "STT", "Mã hiệu", "Tên công tác", "Đơn vị", "Khối lượng", "Đơn giá", "Thành tiền", "CH", "", t.Rows.Count)
        Dim Tong As Double = 0
        For Each DR As DataRow In Works
            Dim MSCV As String = CStr(MiraLio.Converts.GetCellValue(DR, "MSCV", ""))
            Dim Ten As String = CStr(MiraLio.Converts.GetCellValue(DR, "TenCV", ""))
            If MSCV.StartsWith("#") Then t.Rows.Add("", "", MSCV, Ten, "", "", "", "", "CV", "", t.Rows.Count) : Continue For
            Dim KL As Double = MiraLio.Converts.GetCellValue(DR, "KL", 0, True)
            Dim DG As Double = Converts.ToDbl(Split(Converts.ToStr(DR("DGChietTinh"), "") & ";;", ";")(1), 0)
            Tong += KL * DG
            t.Rows.Add("", CStr(MiraLio.Converts.GetCellValue(DR, "STT", "")), MSCV, Ten, CStr(MiraLio.Converts.GetCellValue(DR, "DVTinh", "")),
                       CStr(KL), CStr(DG), CStr(KL * DG), "CV", "", t.Rows.Count)
        Next
        t.Rows.Add("", "", "", "TỔNG CỘNG", "", "", "", CStr(Tong), "SUM", "", t.Rows.Count)
        ColWidths = New Integer() {0, 40, 80, 300, 50, 80, 110, 120, 0, 0, 0}
        Data = t
    End Sub
End Class
