' Written for the build (the first commit has no GridTHGiaDuThau): the summary of the tender price, the project's (page 2
' of the main window, UMainContents1.UTHGiaDuThau1) and the settlement's (UTHGiaDuThau1.GridTHGiaDuThau1 of
' FrmQuyetToan). In its plainest working form: the shared sheet GridSheetBase showing the table (Data, ColWidths) that
' cGiaiDoan saves with the phase, and its page (MyParent, whose print switches are saved too). Shown with no kept copy
' (SavedData), it is filled from the project's items in the layout the export's Write_THGiaDuThau reads: one row per
' item (A STT, C item, J its price: its value after tax, which its unit prices, worked out through its whole cost
' summary, add up to), the total row and the total in words.
Public Class GridTHGiaDuThau
    Inherits GridSheetBase

    Friend Property MyParent() As uTHGiaDuThau

    ''' <summary>The items' prices and their sum, the project's tender price (GiaDuThau).</summary>
    Friend Overrides Sub FillData()
        GridTHCPXD.TinhCPXD()
        Dim t As DataTable = SummaryTable("BẢNG TỔNG HỢP GIÁ DỰ THẦU", {"STT", "", "Hạng mục", "Giá dự thầu", "Ghi chú"}, 3, 1, 2)
        For i As Integer = 0 To MyCT.HangMucs.Count - 1
            AddSummaryRow(t, "HM", CStr(i + 1), "", MyCT.HangMucs(i).TenHM, MyCT.HangMucs(i).GiaTriXDSauThue)
        Next
        MyCT.GiaDuThau = MyCT.ChiPhiXayDungSauThue
        AddSummaryRow(t, "SUM", "", "", "Tổng cộng", MyCT.GiaDuThau)
        AddWordsRow(t, MyCT.GiaDuThau, 2)
        ColWidths = New Integer() {40, 0, 320, 150, 150, 0, 0, 0}
        Data = t
    End Sub
End Class
