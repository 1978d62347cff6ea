Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnu_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ClearSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Mnu_ChenDong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ChenNhieuDong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_XoaDong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_TaiDonGia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_OpenCurrentFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_TienDo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_RecentProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Recent10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UDockBar1 As DockBarWin2009.uDockBar
    Friend WithEvents UDockBarBottom1 As DockBarWin2009.uDockBarBottom
    Friend WithEvents mnu_ShowToolBar_Standard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ShowToolBar_DonGia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ShowHideStatusBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ShowFullScreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UToolBar1 As DockBarWin2009.uToolBar
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_Settings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HelpStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HelpVideo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_HelpOnline As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForumEta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ReportBug As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_HelpSamples As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_RegisterProduct As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_AboutRenreDex As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UDockBarRight1 As DockBarWin2009.uDockBarRight
    Friend WithEvents pn_Main As System.Windows.Forms.Panel
    Friend WithEvents mnu_CongTrinh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_HangMuc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TDVT As System.Windows.Forms.ToolStripMenuItem


End Class
