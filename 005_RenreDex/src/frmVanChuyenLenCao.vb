' Written for the build (the first commit has no frmVanChuyenLenCao): Tools > materials carried up high, in its
' plainest working form, from what Form1 calls on it (Show, FillData). It lists the works of the current item that
' the quantities sheet marks as carried up high (Ctrl+Up on a work row sets "VCLenCao" in the row's Infos).
Imports System.Windows.Forms

Public Class frmVanChuyenLenCao
    Inherits Form

    Friend Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False}

    Public Sub New()
        Text = "Vật liệu vận chuyển lên cao" : ClientSize = New Drawing.Size(640, 360)
        Grid.Columns.Add("MSCV", "Mã hiệu") : Grid.Columns.Add("TenCV", "Tên công việc")
        Grid.Columns.Add("DVTinh", "Đơn vị") : Grid.Columns.Add("KL", "Khối lượng")
        Grid.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Controls.Add(Grid)
    End Sub

    Friend Sub FillData()
        Grid.Rows.Clear()
        If AppMain.CurentHM Is Nothing Then Exit Sub
        For Each dr As DataRow In AppMain.CurentHM.TLData.Data.Rows
            Dim SH As New MiraLio.EtaData.StringHash(FenveVia.Compression.CompressFuns.DeCompressString(BrameNix.Converts.ToStr(dr("Infos"), ""), ""))
            If BrameNix.Converts.ToBool(SH.Item("VCLenCao", "", False), False) Then
                Grid.Rows.Add(dr("MSCV"), dr("TenCV"), dr("DVTinh"), dr("KL"))
            End If
        Next
    End Sub
End Class
