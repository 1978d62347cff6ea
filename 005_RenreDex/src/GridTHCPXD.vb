' Written for the build (the first commit has no GridTHCPXD): the summary of construction costs, the project's (page 3 of
' the main window, UMainContents1.UTHCPXD1) and the settlement's (UTHCPXD1.GridTHCPXD1 of FrmQuyetToan). In its
' plainest working form: the shared sheet GridSheetBase showing the table (Data, ColWidths) that cGiaiDoan saves with
' the phase, and its page (MyParent, whose print switches are saved too). Shown with no kept copy (SavedData), it is
' filled from the project's items in the layout the export's Write_THCPXD reads: one row per item (A STT, B item,
' D before tax, E its tax, F after tax, G temporary works, H total), the total row and the total in words.
Public Class GridTHCPXD
    Inherits GridSheetBase

    Friend Property MyParent() As uTHCPXD

    ''' <summary>
    ''' Works every item's cost summary out (GridTHKPHM.TinhToan, which keeps its totals on the item) and keeps their sums
    ''' on the project (ChiPhiXayDung..., which the project's cost summary names: #CPXDTruocThue, #CPLanTrai). An item
    ''' past the edition's limit, which Form1 locks, is not worked out: it counts with the totals it keeps.
    ''' </summary>
    Friend Shared Sub TinhCPXD()
        Dim TruocThue As Double, SauThue As Double, LanTrai As Double
        For i As Integer = 0 To MyCT.HangMucs.Count - 1
            Dim hm As Zendaria.EtaData.cHangMuc = MyCT.HangMucs(i)
            If i <= FenveVia.mThongTinPB.SoHM - 1 Then GridTHKPHM.TinhToan(hm)
            TruocThue += hm.GiaTriXDTruocThue : SauThue += hm.GiaTriXDSauThue : LanTrai += hm.GiaTriXDLanTrai
        Next
        MyCT.ChiPhiXayDungTruocThue = TruocThue : MyCT.ChiPhiXayDungSauThue = SauThue
        MyCT.ChiPhiXayDungLanTrai = LanTrai : MyCT.ChiPhiXayDungTong = SauThue + LanTrai
    End Sub

    Friend Overrides Sub FillData()
        TinhCPXD()
        Dim t As DataTable = SummaryTable("BẢNG TỔNG HỢP CHI PHÍ XÂY DỰNG", {"STT", "Hạng mục", "", "Giá trị trước thuế", "Thuế GTGT",
            "Giá trị sau thuế", "Chi phí nhà tạm", "Tổng cộng"}, 3, 5, 1)
        For i As Integer = 0 To MyCT.HangMucs.Count - 1
            With MyCT.HangMucs(i)
                AddSummaryRow(t, "HM", CStr(i + 1), .TenHM, "", .GiaTriXDTruocThue, .GiaTriThueVAT, .GiaTriXDSauThue, .GiaTriXDLanTrai,
                              .GiaTriXDSauThue + .GiaTriXDLanTrai)
            End With
        Next
        AddSummaryRow(t, "SUM", "", "Tổng cộng", "", MyCT.ChiPhiXayDungTruocThue, MyCT.ChiPhiXayDungSauThue - MyCT.ChiPhiXayDungTruocThue,
                      MyCT.ChiPhiXayDungSauThue, MyCT.ChiPhiXayDungLanTrai, MyCT.ChiPhiXayDungTong)
        AddWordsRow(t, MyCT.ChiPhiXayDungTong, 1)
        ColWidths = New Integer() {40, 260, 0, 130, 110, 130, 110, 130, 0, 0, 0}
        Data = t
    End Sub
End Class
