Partial Class GridTHM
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
    Friend WithEvents chk_HienCLGHT_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGHT_GiaHT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTB_CL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTB_TT As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chk_HienCLGHT_CL As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pn_CLGHT_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGHT_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGHT As System.Windows.Forms.CheckBox
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents chk_HienDVCV As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB_GiaTB As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienMSCV As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienSTTCV As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chk_HienCV As System.Windows.Forms.CheckBox
    Friend WithEvents pic_AnHienCot As System.Windows.Forms.PictureBox
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents chk_HienGG_GiaGoc As System.Windows.Forms.CheckBox
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGG_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB_TT As System.Windows.Forms.CheckBox
End Class
