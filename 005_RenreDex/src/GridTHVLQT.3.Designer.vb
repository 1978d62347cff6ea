Partial Class GridTHVLQT
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents chk_HienCuocVC_Cuoc As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCuocVC_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCuocVC As System.Windows.Forms.CheckBox
    Friend WithEvents pn_CLGTB_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienCLGTB_CL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTB_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTB As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienDVCV As System.Windows.Forms.CheckBox
    Friend WithEvents mnu_BangKLVTChiTiet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaGoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_HienKLChiTiet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienSTTCV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_HienMSCV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HienDVCV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaTBxHS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaHT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaHTChiTiet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangCuocVC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangCLGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangCLGiaHT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangKhac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangKLVT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pn_CLGTBxHS_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienCLGTBxHS_CL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTBxHS_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTBxHS As System.Windows.Forms.CheckBox
    Friend WithEvents pn_GTBxHS_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGTBxHS_Gia As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTBxHS_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTBxHS As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chk_HienGTBxHS_HS As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents mnu_TachVLChinhPhu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_TuyChonAnHienCot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangDayDu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ChiHienVTCoCL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_SapXep As System.Windows.Forms.ToolStripMenuItem
End Class
