Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_PhanTichAll_HangMuc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparatorZ As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_LinkGiaVTFronTHVT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ChiPhiChuyenQuanChuyenMay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chk_TinhTheoTT012015 As System.Windows.Forms.CheckBox
    Friend WithEvents mnu_GiuLaiGiaNCGocKhiChuyenNhomNC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DKDungThu30Ngay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TinhDuToanTheoPPTrucTiep As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_XoaCacDongTLTrong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEtaYoutube As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddQT862011 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UHasNewVersionNote1 As RenreDex.uHasNewVersionNote
    Friend WithEvents mnu_LienKet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_UpdateData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ĐấuThầuOnlineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DownCVToCurTienLuong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_upDonGia As System.Windows.Forms.ToolStripMenuItem

End Class
