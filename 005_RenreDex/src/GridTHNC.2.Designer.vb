Partial Class GridTHNC
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnu_BangKLVTChiTiet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangKLVT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaGoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangCLGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaHT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangCLGiaHT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangKhac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_HienKLChiTiet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienSTTCV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienMSCV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienDVCV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_TuyChonAnHienCot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As Panel
    Friend WithEvents pn_ShowHideColumns As System.Windows.Forms.Panel
    Friend WithEvents pn_CLGHT_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienCLGHT_CL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGHT_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGHT As System.Windows.Forms.CheckBox
    Friend WithEvents pn_CLGTB_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienCLGTB_CL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTB_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTB As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pn_GHT_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGHT_GiaHT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGHT_TT As System.Windows.Forms.CheckBox
    Friend WithEvents pn_GTB_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGTB_GiaTB As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB_TT As System.Windows.Forms.CheckBox
    Friend WithEvents pn_GG_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGG_GiaGoc As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGG_TT As System.Windows.Forms.CheckBox
    Friend WithEvents pn_KL_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienKLTC As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLDM As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLHS As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLVT As System.Windows.Forms.CheckBox
End Class
