Option Explicit On

Imports BrameNix.BaseCls
Imports BrameNix.All_Cls_1
Imports BrameNix.Cls_MaTaiKhoans
Imports BrameNix.DbObj
Imports BrameNix.All_ModCls
Imports BrameNix.ModMain
Imports BrameNix.DbUpdate
Imports System.Threading
Imports BrameNix
Imports RenreDex.My.Resources
Imports VeltaRa.DataXml
Imports VeltaRa.BXmlDuToan

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declares menu items, separators and a tooltip as Friend WithEvents fields of the form.
    ''' Because they are WithEvents, methods of the form can handle their events through Handles
    ''' clauses. Each field is Nothing until an item is created and assigned to it, so it must be
    ''' set before it can raise events or be shown on a menu.
    ''' </summary>
    Friend WithEvents mnu_Teamviewer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ThongTinBanQuyen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_WhatNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_MayTinhBieuThuc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHelp_OtherVideos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DefaultValues As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_BanTongKePhanPhoiTru As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_SaveSheetToFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' These three items are separate fields, so each can have its own handler, or one method can
    ''' list all three in its Handles clause. Assigning a new item to a field moves its
    ''' Handles-wired handlers to that item.
    ''' </summary>
    Friend WithEvents mnu_TuDongCapNhatGiaTB_VL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TuDongCapNhatGiaTB_NC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TuDongCapNhatGiaTB_M As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TienLuong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTL_TaoNhomTheoDauMucCV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_FormatCells As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_AutoFixMSCVs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_OpenExcelToCurTienLuong As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A single ToolTip holds hover text for any number of controls, each given its text with
    ''' SetToolTip, so no control needs a tooltip of its own.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents mnu_ToMauDienGiaiKL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_GhiChuDMSuaDoi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_VLVanChuyenLenCao As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator27 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_OpenOther_ADTPro As System.Windows.Forms.ToolStripMenuItem

End Class
