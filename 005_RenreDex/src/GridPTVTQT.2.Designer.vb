Partial Class GridPTVTQT
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Friend WithEvents pn_ShowHideColumns As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGHT_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGHT_GiaHT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGHT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB_GiaTB As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGG_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGG_GiaGoc As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGG As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLVT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLHS As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLDM As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLTC As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKL As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pn_GHT_Chks As System.Windows.Forms.Panel
    Friend WithEvents pn_GTB_Chks As System.Windows.Forms.Panel
    Friend WithEvents pn_GG_Chks As System.Windows.Forms.Panel
    Friend WithEvents pn_KL_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_AutoChangeColumnHeader As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pic_AnHienCot As System.Windows.Forms.PictureBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chk_HienTenNhomVT As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chk_HienMay As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienNC As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienVL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienMSVT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_AutoHideAHCot As System.Windows.Forms.CheckBox
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnu_BangKLVT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangDGGoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangDGTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangDGHT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator

End Class
