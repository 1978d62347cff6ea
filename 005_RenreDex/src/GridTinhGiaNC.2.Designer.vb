Partial Class GridTinhGiaNC
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents mnu_CoNCXL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_CoNCLM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_HienPCKV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienPCLD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienPCTN As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienPCDH As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienLuongPhu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienKhoanTT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienPCKoOnDinhSX As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienPCThuHut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chk_PC_ThuHut As System.Windows.Forms.CheckBox
    Friend WithEvents chk_PC_KhongOnDinhSX As System.Windows.Forms.CheckBox
    Friend WithEvents chk_PC_KhoanTT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_PC_LuongPhu As System.Windows.Forms.CheckBox
    Friend WithEvents chk_PC_DocHai As System.Windows.Forms.CheckBox
    Friend WithEvents chk_PC_TrachNhiem As System.Windows.Forms.CheckBox
    Friend WithEvents chk_PC_LuuDong As System.Windows.Forms.CheckBox
    Friend WithEvents chk_PC_KhuVuc As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents mnu_PCLuuDongTheoLuongTTVung As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pn_Tools As System.Windows.Forms.Panel
    Friend WithEvents pn_ToolsHeader As System.Windows.Forms.Panel
    Friend WithEvents chk_TinhTheoTT012015 As System.Windows.Forms.CheckBox
    Friend WithEvents lk_TT012015 As System.Windows.Forms.LinkLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cb_QuanHuyen As System.Windows.Forms.ComboBox
    Friend WithEvents cb_TinhTP As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lk_ND1032014 As System.Windows.Forms.LinkLabel
    Friend WithEvents mnu_TachNCXLvaLM As System.Windows.Forms.ToolStripMenuItem
End Class
