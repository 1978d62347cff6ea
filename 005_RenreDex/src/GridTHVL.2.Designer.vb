Partial Class GridTHVL
    Inherits System.Windows.Forms.UserControl

    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Friend WithEvents pn_ShowHideColumns As System.Windows.Forms.Panel
    Friend WithEvents chk_AutoHideAHCot As System.Windows.Forms.CheckBox
    Friend WithEvents chk_AutoChangeColumnHeader As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chk_HienSTTCV As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienMSCV As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCV As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents pic_AnHienCot As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chk_HienGHT_GiaHT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGHT_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB_GiaTB As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGG_GiaGoc As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGG_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLTC As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLDM As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLHS As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLVT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGHT_CL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGHT_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCuocVC_Cuoc As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCuocVC_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTB_CL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTB_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienDVCV As System.Windows.Forms.CheckBox
    Friend WithEvents mnu_BangKLVTChiTiet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaGoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
End Class
