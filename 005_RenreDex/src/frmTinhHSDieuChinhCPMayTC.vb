' Written for the build (the first commit has no frmTinhHSDieuChinhCPMayTC): Form1's tool "Tính hệ số điều chỉnh
' chi phí máy thi công" (shown for Vĩnh Phúc), in its plainest working form. For the item on screen it adds up the
' machines of the item's material list (CTVT, LoaiHP "M"; works priced directly left out) at the unit price book's
' price (TTGiaGoc) and at the site price (TTGiaHT); the coefficient is their ratio. OK writes it into the item's
' cost summary template as "hsBGM" (Hệ số bù giá ca máy), as Form1 writes the interpolated "hsCPC".
Imports System.Windows.Forms

Public Class frmTinhHSDieuChinhCPMayTC
    Inherits Form

    Private lbInfo As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(8)}
    Private WithEvents cmd_OK As New Button With {.Text = "Áp dụng", .DialogResult = DialogResult.OK, .Width = 90}
    Private cmd_Cancel As New Button With {.Text = "Đóng", .DialogResult = DialogResult.Cancel, .Width = 90}
    Private _HeSo As Double = 0

    Public Sub New()
        Text = "Tính hệ số điều chỉnh chi phí máy thi công"
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False : MaximizeBox = False
        ClientSize = New Drawing.Size(440, 170)
        Dim pn As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        pn.Controls.Add(cmd_Cancel)
        pn.Controls.Add(cmd_OK)
        Controls.Add(lbInfo)
        Controls.Add(pn)
        AcceptButton = cmd_OK
        CancelButton = cmd_Cancel
    End Sub

    ''' <summary>Machine cost of the item at the book price and at the site price (CTVT rows of LoaiHP "M").</summary>
    Friend Shared Sub ChiPhiMay(ByVal HM As cHangMuc, ByRef TheoDonGia As Double, ByRef TheoGiaHT As Double)
        TheoDonGia = 0 : TheoGiaHT = 0
        If HM Is Nothing OrElse HM.CTVT Is Nothing OrElse HM.CTVT.Data Is Nothing Then Exit Sub
        For Each dr As DataRow In HM.CTVT.Data.Select("(LoaiHP='M')AND(VTGroup<>'TT')")
            TheoDonGia += BrameNix.Converts.ToDbl(dr("TTGiaGoc"), 0)
            TheoGiaHT += BrameNix.Converts.ToDbl(dr("TTGiaHT"), 0)
        Next
    End Sub

    Private Sub frmTinhHSDieuChinhCPMayTC_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            Dim M0 As Double, M1 As Double
            ChiPhiMay(AppMain.CurentHM, M0, M1)
            If M0 = 0 Then
                lbInfo.Text = "Hạng mục chưa có chi phí máy thi công theo đơn giá."
                cmd_OK.Enabled = False
                Exit Sub
            End If
            _HeSo = Math.Round(M1 / M0, 3)
            lbInfo.Text = "Hạng mục: " & AppMain.CurentHM.TenHM & vbCrLf & vbCrLf _
                & "Chi phí máy theo đơn giá: " & FormatDouble(M0, 0, True, False) & vbCrLf _
                & "Chi phí máy theo giá hiện trường: " & FormatDouble(M1, 0, True, False) & vbCrLf & vbCrLf _
                & "Hệ số điều chỉnh chi phí máy thi công: " & FormatDouble(_HeSo, 3, True, True)
        Catch ex As Exception
            mEEr.Report(ex, "frmTinhHSDieuChinhCPMayTC_Load")
        End Try
    End Sub

    Private Sub cmd_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_OK.Click
        Try
            AppMain.CurentHM.MauTHKPHM.HeSoValue("hsBGM", 1, False, "Tỷ số chi phí máy theo giá hiện trường / theo đơn giá.") = _HeSo
            AppMain.DA.Changed = True
        Catch ex As Exception
            mEEr.Report(ex, "frmTinhHSDieuChinhCPMayTC.cmd_OK_Click")
        End Try
    End Sub
End Class
