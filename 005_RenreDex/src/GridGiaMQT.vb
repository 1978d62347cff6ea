' Declares the child controls of a Windows Forms user control as WithEvents fields: a picture box,
' a context menu strip with its menu items and separators, horizontal and vertical scroll bars,
' panels, check boxes, radio buttons, a label, a text box, a timer and a tooltip. Because each
' field is WithEvents, methods with Handles clauses on it stay attached to whatever object the
' field holds, so assigning a new control moves those handlers with it. Option Strict Off lets
' implicit narrowing conversions and late binding compile here, while Option Explicit On still
' requires every variable to be declared.
Option Strict Off
Option Explicit On

Partial Public Class GridGiaMQT
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnu_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_LoadGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SaveGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ResetGiaTB As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Public, unlike the Friend fields that only this assembly can reach, so code in any assembly
    ''' can read or replace this scroll bar and change which object its handlers follow.
    ''' </summary>
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents pn_Split_CheckBar As System.Windows.Forms.Panel
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGiaHT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGiaTB As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGiaGoc As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienMSVT As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chk_HienMKhac As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Also Public, so outside code can move input focus to this text box.
    ''' </summary>
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGiaTBxHS As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienBuGia As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' RadioButtons that share one parent container uncheck each other automatically, so at most
    ''' one option in a group is checked at a time.
    ''' </summary>
    Friend WithEvents opt_NhanHeSo As System.Windows.Forms.RadioButton
    Friend WithEvents opt_TrucTiep As System.Windows.Forms.RadioButton
    Friend WithEvents opt_BuGia As System.Windows.Forms.RadioButton
    Friend WithEvents opt_NhapTay As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread and only while Enabled is True.
    ''' </summary>
    Friend WithEvents TimerStartUp As System.Windows.Forms.Timer
    Friend WithEvents opt_NhanHeSoVaBuGia As System.Windows.Forms.RadioButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ChonPPTinh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPP_NhapTay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPP_BuGia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPP_TrucTiep As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPP_NhanHeSo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPP_NhanHeSoVaBuGia As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' One ToolTip component can hold tip text for any number of controls, each set through
    ''' SetToolTip.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_HienBuGiaChiTiet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TuDongLayGiaTBTuCacHMTren As System.Windows.Forms.ToolStripMenuItem

End Class
