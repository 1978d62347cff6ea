Partial Class GridTL
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents mnu_VuaThuongPhamAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DoiDonVi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Comment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Default As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ForeColor_Black As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_White As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_DarkRed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Red As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Orange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Yellow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_LightGreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Green As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_LightBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Blue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_DarkBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Purple As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ForeColor_OtherColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Default As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_BackColor_Black As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_White As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_DarkRed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Red As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Orange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Yellow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_LightGreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Green As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_LightBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Blue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_DarkBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Purple As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_BackColor_OtherColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pn_Comment As System.Windows.Forms.Panel
    Friend WithEvents txt_Comment As System.Windows.Forms.TextBox
End Class
