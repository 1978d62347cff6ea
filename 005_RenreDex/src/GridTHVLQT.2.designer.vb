Partial Class GridTHVLQT
    Inherits System.Windows.Forms.UserControl

    Public WithEvents txt_Focus As TextBox
    Friend WithEvents pn_Bottom As Panel
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents Pic_Main As PictureBox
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
    Friend WithEvents pn_GHT_Chks As Panel
    Friend WithEvents chk_HienGHT_GiaHT As CheckBox
    Friend WithEvents chk_HienGHT_TT As CheckBox
    Friend WithEvents pn_GTB_Chks As Panel
    Friend WithEvents chk_HienGTB_GiaTB As CheckBox
    Friend WithEvents chk_HienGTB_TT As CheckBox
    Friend WithEvents pn_GG_Chks As Panel
    Friend WithEvents chk_HienGG_GiaGoc As CheckBox
    Friend WithEvents chk_HienGG_TT As CheckBox
    Friend WithEvents pn_KL_Chks As Panel
    Friend WithEvents chk_HienKLTC As CheckBox
    Friend WithEvents chk_HienKLDM As CheckBox
    Friend WithEvents chk_HienKLHS As CheckBox
    Friend WithEvents chk_HienKLVT As CheckBox
    Friend WithEvents chk_HienGHT As CheckBox
    Friend WithEvents chk_HienGTB As CheckBox
    Friend WithEvents chk_HienGG As CheckBox
    Friend WithEvents chk_HienKL As CheckBox
    Friend WithEvents pn_CLGHT_Chks As Panel
    Friend WithEvents chk_HienCLGHT_CL As CheckBox
    Friend WithEvents chk_HienCLGHT_TT As CheckBox
    Friend WithEvents chk_HienCLGHT As CheckBox
    Friend WithEvents pn_CuocVC_Chks As Panel
End Class
