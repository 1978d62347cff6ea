Partial Class GridPTVT
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents Pic_Main As PictureBox
    Friend WithEvents Panel1 As Panel
    Public WithEvents txt_Focus As TextBox
    Public WithEvents VScrollBar1 As VScrollBar
    Public WithEvents HScrollBar1 As HScrollBar
    Friend WithEvents pn_Bottom As Panel
    Friend WithEvents pn_Right As Panel
    Friend WithEvents pn_ShowHideColumns As Panel
    Friend WithEvents chk_HienGHT_TT As CheckBox
    Friend WithEvents chk_HienGHT_GiaHT As CheckBox
    Friend WithEvents chk_HienGHT As CheckBox
    Friend WithEvents chk_HienGTB_TT As CheckBox
    Friend WithEvents chk_HienGTB_GiaTB As CheckBox
    Friend WithEvents chk_HienGTB As CheckBox
    Friend WithEvents chk_HienGG_TT As CheckBox
    Friend WithEvents chk_HienGG_GiaGoc As CheckBox
    Friend WithEvents chk_HienGG As CheckBox
    Friend WithEvents chk_HienKLVT As CheckBox
    Friend WithEvents chk_HienKLHS As CheckBox
    Friend WithEvents chk_HienKLDM As CheckBox
    Friend WithEvents chk_HienKLTC As CheckBox
    Friend WithEvents chk_HienKL As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents pn_GHT_Chks As Panel
    Friend WithEvents pn_GTB_Chks As Panel
    Friend WithEvents pn_GG_Chks As Panel
    Friend WithEvents pn_KL_Chks As Panel
    Friend WithEvents chk_AutoChangeColumnHeader As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents pic_AnHienCot As PictureBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents chk_HienTenNhomVT As CheckBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents chk_HienMay As CheckBox
    Friend WithEvents chk_HienNC As CheckBox
    Friend WithEvents chk_HienVL As CheckBox
    Friend WithEvents chk_HienMSVT As CheckBox
    Friend WithEvents chk_AutoHideAHCot As CheckBox
    Friend WithEvents CMS_Grid As ContextMenuStrip
    Friend WithEvents mnu_BangKLVT As ToolStripMenuItem
    Friend WithEvents mnu_BangDGGoc As ToolStripMenuItem
    Friend WithEvents mnu_BangDGTB As ToolStripMenuItem
    Friend WithEvents mnu_BangDGHT As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
End Class
