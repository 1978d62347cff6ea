Partial Class GridTL
   Inherits System.Windows.Forms.UserControl

   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container
      Dim mnu_TraLaiDGAll As System.Windows.Forms.ToolStripMenuItem
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridTL))
      Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
      Me.mnu_Cut = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_Copy = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_Paste = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_RowInsert = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_RowInsertMore = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_RowRemove = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ClearSelection = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_TraLaiDGDM = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_TraLaiDGDMOne = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_TraLaiDGDMAll = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_TraLaiDGCT = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_TraLaiDMCT = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_TraLaiDMAll = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_TraLaiDGDMForm = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_TinhLaiDG = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_DoiDonVi = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_TinhLaiDGKL = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ResetHeSo = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_ThayTenCVKhiTraLaiDG = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_LinkDonGiaTuChietTinh = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_Vua = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_DoiPCVua = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_PhanTichVua = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_VuaThuongPham = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_PhanTichVuaAll = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_VuaThuongPhamAll = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_DoiMacVua = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_DoiDoSut = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_DoiDa = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_DoiPCVua222 = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_Font = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_Default = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_ForeColor_Black = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_White = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_DarkRed = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_Red = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_Orange = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_Yellow = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_LightGreen = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_Green = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_LightBlue = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_Blue = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_DarkBlue = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ForeColor_Purple = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_ForeColor_OtherColor = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_Default = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_BackColor_Black = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_White = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_DarkRed = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_Red = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_Orange = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_Yellow = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_LightGreen = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_Green = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_LightBlue = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_Blue = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_DarkBlue = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_BackColor_Purple = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_BackColor_OtherColor = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_Comment = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ColumnHide = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_ColumnShow = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_LuuCongTac = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_ThuyetMinhCongTac = New System.Windows.Forms.ToolStripMenuItem
      Me.pn_Right = New System.Windows.Forms.Panel
      Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
      Me.txt_Focus = New System.Windows.Forms.TextBox
      Me.CMS_Ctrl_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
      Me.rmnu_FilterClear = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterBy = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterEqualsX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNotEqualsX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterBeginWithX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNotBeginWithX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterContainsX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNotContainsX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterEndWithX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNotEndWithX = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
      Me.rmnu_FilterNUMEqualsX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNUMNotEqualsX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNUMLessThanX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNUMGreaterThanX = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNUMBetweenX = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
      Me.rmnu_FilterEquals = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNotEquals = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterBeginWith = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNotBeginWith = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterContains = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNotContains = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterEndWith = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNotEndWith = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
      Me.rmnu_FilterNUMEquals = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNUMNotEquals = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNUMLessThan = New System.Windows.Forms.ToolStripMenuItem
      Me.rmnu_FilterNUMGreaterThan = New System.Windows.Forms.ToolStripMenuItem
      Me.pn_Main = New System.Windows.Forms.Panel
      Me.pn_DMNote = New System.Windows.Forms.Panel
      Me.rtxt_DMInfo = New System.Windows.Forms.RichTextBox
      Me.pn_DMNoteBottom = New System.Windows.Forms.Panel
      Me.lk_TaiDM = New System.Windows.Forms.LinkLabel
      Me.Panel2 = New System.Windows.Forms.Panel
      Me.cmd_KoApDungDM = New System.Windows.Forms.Button
      Me.cmd_ApDungDM = New System.Windows.Forms.Button
      Me.pn_Comment = New System.Windows.Forms.Panel
      Me.txt_Comment = New System.Windows.Forms.TextBox
      Me.Pic_ExpandBG = New System.Windows.Forms.PictureBox
      Me.Pic_Main = New System.Windows.Forms.PictureBox
      Me.tCopyingAnimation = New System.Windows.Forms.Timer(Me.components)
      Me.CMS_State = New System.Windows.Forms.ContextMenuStrip(Me.components)
      Me.mnu_State_None = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_State_Fix = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_State_OK = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_State_Error = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_State_Exclamation = New System.Windows.Forms.ToolStripMenuItem
      Me.mnu_State_Editing = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
      Me.mnu_State_Manager = New System.Windows.Forms.ToolStripMenuItem
      Me.CMS_Filter_State = New System.Windows.Forms.ContextMenuStrip(Me.components)
      Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.TimerAutoScroll = New System.Windows.Forms.Timer(Me.components)
      Me.pn_Bottom = New System.Windows.Forms.Panel
      Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
      Me.chk_AnDienGiaiKL = New System.Windows.Forms.CheckBox
      Me.pn_Split_CheckBar = New System.Windows.Forms.Panel
      Me.chk_ShowCols_HeSo = New System.Windows.Forms.CheckBox
      Me.chk_ShowCols_VLPhu = New System.Windows.Forms.CheckBox
      Me.chk_ShowCols_ThanhTien = New System.Windows.Forms.CheckBox
      Me.chk_ShowCols_DonGia = New System.Windows.Forms.CheckBox
      Me.chk_ShowCols_KichThuoc = New System.Windows.Forms.CheckBox
      Me.Label1 = New System.Windows.Forms.Label
      Me.pn_suggest = New System.Windows.Forms.Panel
      Me.UTraCV1 = New RenreDex.uTraCV
      Me.lk_CalAgain = New System.Windows.Forms.LinkLabel
      mnu_TraLaiDGAll = New System.Windows.Forms.ToolStripMenuItem
      Me.CMS_Grid.SuspendLayout()
      Me.pn_Right.SuspendLayout()
      Me.CMS_Ctrl_Grid.SuspendLayout()
      Me.pn_Main.SuspendLayout()
      Me.pn_DMNote.SuspendLayout()
      Me.pn_DMNoteBottom.SuspendLayout()
      Me.Panel2.SuspendLayout()
      Me.pn_Comment.SuspendLayout()
      CType(Me.Pic_ExpandBG, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.CMS_State.SuspendLayout()
      Me.CMS_Filter_State.SuspendLayout()
      Me.pn_Bottom.SuspendLayout()
      Me.pn_suggest.SuspendLayout()
      Me.SuspendLayout()
      '
      'mnu_TraLaiDGAll
      '
      mnu_TraLaiDGAll.Name = "mnu_TraLaiDGAll"
      mnu_TraLaiDGAll.Size = New System.Drawing.Size(391, 26)
      mnu_TraLaiDGAll.Text = "Tra lại đơn giá cho toàn bộ công tác"
      AddHandler mnu_TraLaiDGAll.Click, AddressOf Me.mnu_TraLaiDGAll_Click
      '
      'CMS_Grid
      '
      Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
      Me.CMS_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
      Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.ToolStripSeparator1, Me.mnu_RowInsert, Me.mnu_RowInsertMore, Me.mnu_RowRemove, Me.mnu_ClearSelection, Me.ToolStripSeparator5, Me.mnu_TraLaiDGDM, Me.mnu_TinhLaiDG, Me.mnu_DoiDonVi, Me.mnu_TinhLaiDGKL, Me.mnu_ResetHeSo, Me.ToolStripSeparator6, Me.mnu_ThayTenCVKhiTraLaiDG, Me.mnu_LinkDonGiaTuChietTinh, Me.ToolStripSeparator14, Me.mnu_Vua, Me.mnu_DoiPCVua222, Me.ToolStripSeparator12, Me.mnu_Font, Me.mnu_ForeColor, Me.mnu_BackColor, Me.mnu_Comment, Me.mnu_ColumnHide, Me.mnu_ColumnShow, Me.ToolStripSeparator13, Me.mnu_LuuCongTac, Me.ToolStripSeparator8, Me.mnu_ThuyetMinhCongTac})
      Me.CMS_Grid.Name = "CMS_Grid"
      Me.CMS_Grid.Size = New System.Drawing.Size(362, 698)
      '
      'mnu_Cut
      '
      Me.mnu_Cut.Image = My.Resources.Resources.Cut
      Me.mnu_Cut.Name = "mnu_Cut"
      Me.mnu_Cut.ShortcutKeyDisplayString = "Ctrl+X"
      Me.mnu_Cut.Size = New System.Drawing.Size(361, 26)
      Me.mnu_Cut.Text = "Cu&t"
      '
      'mnu_Copy
      '
      Me.mnu_Copy.Image = My.Resources.Resources.CopyHS
      Me.mnu_Copy.Name = "mnu_Copy"
      Me.mnu_Copy.ShortcutKeyDisplayString = "Ctrl+C"
      Me.mnu_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
      Me.mnu_Copy.Size = New System.Drawing.Size(361, 26)
      Me.mnu_Copy.Text = "&Copy"
      '
      'mnu_Paste
      '
      Me.mnu_Paste.Image = My.Resources.Resources.Paste
      Me.mnu_Paste.Name = "mnu_Paste"
      Me.mnu_Paste.ShortcutKeyDisplayString = "Ctrl+V"
      Me.mnu_Paste.Size = New System.Drawing.Size(361, 26)
      Me.mnu_Paste.Text = "&Paste"
      '
      'ToolStripSeparator1
      '
      Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
      Me.ToolStripSeparator1.Size = New System.Drawing.Size(358, 6)
      '
      'mnu_RowInsert
      '
      Me.mnu_RowInsert.Name = "mnu_RowInsert"
      Me.mnu_RowInsert.ShortcutKeyDisplayString = "Ins"
      Me.mnu_RowInsert.Size = New System.Drawing.Size(361, 26)
      Me.mnu_RowInsert.Text = "Chèn dòng"
      '
      'mnu_RowInsertMore
      '
      Me.mnu_RowInsertMore.Name = "mnu_RowInsertMore"
      Me.mnu_RowInsertMore.Size = New System.Drawing.Size(361, 26)
      Me.mnu_RowInsertMore.Text = "Chèn nhiều dòng ..."
      '
      'mnu_RowRemove
      '
      Me.mnu_RowRemove.Name = "mnu_RowRemove"
      Me.mnu_RowRemove.ShortcutKeyDisplayString = "F8"
      Me.mnu_RowRemove.Size = New System.Drawing.Size(361, 26)
      Me.mnu_RowRemove.Text = "Xóa dòng"
      '
      'mnu_ClearSelection
      '
      Me.mnu_ClearSelection.Name = "mnu_ClearSelection"
      Me.mnu_ClearSelection.ShortcutKeyDisplayString = "Del"
      Me.mnu_ClearSelection.Size = New System.Drawing.Size(361, 26)
      Me.mnu_ClearSelection.Text = "Xóa nội dung"
      '
      'ToolStripSeparator5
      '
      Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
      Me.ToolStripSeparator5.Size = New System.Drawing.Size(358, 6)
      '
      'mnu_TraLaiDGDM
      '
      Me.mnu_TraLaiDGDM.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_TraLaiDGDMOne, Me.mnu_TraLaiDGDMAll, Me.ToolStripSeparator15, Me.mnu_TraLaiDGCT, mnu_TraLaiDGAll, Me.ToolStripSeparator7, Me.mnu_TraLaiDMCT, Me.mnu_TraLaiDMAll, Me.ToolStripSeparator10, Me.mnu_TraLaiDGDMForm})
      Me.mnu_TraLaiDGDM.Name = "mnu_TraLaiDGDM"
      Me.mnu_TraLaiDGDM.Size = New System.Drawing.Size(361, 26)
      Me.mnu_TraLaiDGDM.Text = "Tra lại đơn giá, định mức"
      '
      'mnu_TraLaiDGDMOne
      '
      Me.mnu_TraLaiDGDMOne.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.mnu_TraLaiDGDMOne.ForeColor = System.Drawing.Color.Red
      Me.mnu_TraLaiDGDMOne.Name = "mnu_TraLaiDGDMOne"
      Me.mnu_TraLaiDGDMOne.Size = New System.Drawing.Size(391, 26)
      Me.mnu_TraLaiDGDMOne.Text = "Tra lại đơn giá + định mức cho CV hiện tại"
      '
      'mnu_TraLaiDGDMAll
      '
      Me.mnu_TraLaiDGDMAll.Name = "mnu_TraLaiDGDMAll"
      Me.mnu_TraLaiDGDMAll.Size = New System.Drawing.Size(391, 26)
      Me.mnu_TraLaiDGDMAll.Text = "Tra lại đơn giá + định mức cho tất cả các CV"
      '
      'ToolStripSeparator15
      '
      Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
      Me.ToolStripSeparator15.Size = New System.Drawing.Size(388, 6)
      '
      'mnu_TraLaiDGCT
      '
      Me.mnu_TraLaiDGCT.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.mnu_TraLaiDGCT.Name = "mnu_TraLaiDGCT"
      Me.mnu_TraLaiDGCT.ShortcutKeyDisplayString = "Ctrl+T"
      Me.mnu_TraLaiDGCT.Size = New System.Drawing.Size(391, 26)
      Me.mnu_TraLaiDGCT.Text = "Tra lại đơn giá cho công tác hiện tại"
      '
      'ToolStripSeparator7
      '
      Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
      Me.ToolStripSeparator7.Size = New System.Drawing.Size(388, 6)
      '
      'mnu_TraLaiDMCT
      '
      Me.mnu_TraLaiDMCT.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.mnu_TraLaiDMCT.Name = "mnu_TraLaiDMCT"
      Me.mnu_TraLaiDMCT.ShortcutKeyDisplayString = "Ctrl+R"
      Me.mnu_TraLaiDMCT.Size = New System.Drawing.Size(391, 26)
      Me.mnu_TraLaiDMCT.Text = "Tra lại định mức cho công tác hiện tại"
      '
      'mnu_TraLaiDMAll
      '
      Me.mnu_TraLaiDMAll.Name = "mnu_TraLaiDMAll"
      Me.mnu_TraLaiDMAll.Size = New System.Drawing.Size(391, 26)
      Me.mnu_TraLaiDMAll.Text = "Tra lại định mức cho tất cả các công tác"
      '
      'ToolStripSeparator10
      '
      Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
      Me.ToolStripSeparator10.Size = New System.Drawing.Size(388, 6)
      Me.ToolStripSeparator10.Visible = False
      '
      'mnu_TraLaiDGDMForm
      '
      Me.mnu_TraLaiDGDMForm.Name = "mnu_TraLaiDGDMForm"
      Me.mnu_TraLaiDGDMForm.Size = New System.Drawing.Size(391, 26)
      Me.mnu_TraLaiDGDMForm.Text = "Tùy chọn cách tra lại đơn giá, định mức"
      Me.mnu_TraLaiDGDMForm.Visible = False
      '
      'mnu_TinhLaiDG
      '
      Me.mnu_TinhLaiDG.Name = "mnu_TinhLaiDG"
      Me.mnu_TinhLaiDG.ShortcutKeyDisplayString = "Ctrl+G"
      Me.mnu_TinhLaiDG.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.G), System.Windows.Forms.Keys)
      Me.mnu_TinhLaiDG.Size = New System.Drawing.Size(361, 26)
      Me.mnu_TinhLaiDG.Text = "Tính lại đơn giá"
      '
      'mnu_DoiDonVi
      '
      Me.mnu_DoiDonVi.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2})
      Me.mnu_DoiDonVi.Name = "mnu_DoiDonVi"
      Me.mnu_DoiDonVi.Size = New System.Drawing.Size(361, 26)
      Me.mnu_DoiDonVi.Text = "Đổi đơn vị"
      '
      'ToolStripMenuItem2
      '
      Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
      Me.ToolStripMenuItem2.Size = New System.Drawing.Size(205, 26)
      Me.ToolStripMenuItem2.Text = "ToolStripMenuItem2"
      '
      'mnu_TinhLaiDGKL
      '
      Me.mnu_TinhLaiDGKL.Name = "mnu_TinhLaiDGKL"
      Me.mnu_TinhLaiDGKL.Size = New System.Drawing.Size(361, 26)
      Me.mnu_TinhLaiDGKL.Text = "Tính lại toàn bộ công thức diễn giải khối lượng"
      '
      'mnu_ResetHeSo
      '
      Me.mnu_ResetHeSo.Name = "mnu_ResetHeSo"
      Me.mnu_ResetHeSo.Size = New System.Drawing.Size(361, 26)
      Me.mnu_ResetHeSo.Text = "Đặt hệ số điều chỉnh VL, NC, máy bằng 1"
      '
      'ToolStripSeparator6
      '
      Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
      Me.ToolStripSeparator6.Size = New System.Drawing.Size(358, 6)
      '
      'mnu_ThayTenCVKhiTraLaiDG
      '
      Me.mnu_ThayTenCVKhiTraLaiDG.Checked = True
      Me.mnu_ThayTenCVKhiTraLaiDG.CheckOnClick = True
      Me.mnu_ThayTenCVKhiTraLaiDG.CheckState = System.Windows.Forms.CheckState.Checked
      Me.mnu_ThayTenCVKhiTraLaiDG.Name = "mnu_ThayTenCVKhiTraLaiDG"
      Me.mnu_ThayTenCVKhiTraLaiDG.Size = New System.Drawing.Size(361, 26)
      Me.mnu_ThayTenCVKhiTraLaiDG.Text = "Thay tên CV khi tra lại đơn giá"
      '
      'mnu_LinkDonGiaTuChietTinh
      '
      Me.mnu_LinkDonGiaTuChietTinh.CheckOnClick = True
      Me.mnu_LinkDonGiaTuChietTinh.Name = "mnu_LinkDonGiaTuChietTinh"
      Me.mnu_LinkDonGiaTuChietTinh.Size = New System.Drawing.Size(361, 26)
      Me.mnu_LinkDonGiaTuChietTinh.Text = "Link đơn giá từ bảng Chiết tính"
      Me.mnu_LinkDonGiaTuChietTinh.Visible = False
      '
      'ToolStripSeparator14
      '
      Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
      Me.ToolStripSeparator14.Size = New System.Drawing.Size(358, 6)
      '
      'mnu_Vua
      '
      Me.mnu_Vua.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_DoiPCVua, Me.ToolStripSeparator20, Me.mnu_PhanTichVua, Me.mnu_VuaThuongPham, Me.mnu_PhanTichVuaAll, Me.mnu_VuaThuongPhamAll, Me.ToolStripSeparator11, Me.mnu_DoiMacVua, Me.mnu_DoiDoSut, Me.mnu_DoiDa})
      Me.mnu_Vua.Name = "mnu_Vua"
      Me.mnu_Vua.Size = New System.Drawing.Size(361, 26)
      Me.mnu_Vua.Text = "Vữa"
      '
      'mnu_DoiPCVua
      '
      Me.mnu_DoiPCVua.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.mnu_DoiPCVua.ForeColor = System.Drawing.Color.Blue
      Me.mnu_DoiPCVua.Name = "mnu_DoiPCVua"
      Me.mnu_DoiPCVua.Size = New System.Drawing.Size(345, 26)
      Me.mnu_DoiPCVua.Text = "Đổi PC vữa..."
      Me.mnu_DoiPCVua.Visible = False
      '
      'ToolStripSeparator20
      '
      Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
      Me.ToolStripSeparator20.Size = New System.Drawing.Size(342, 6)
      Me.ToolStripSeparator20.Visible = False
      '
      'mnu_PhanTichVua
      '
      Me.mnu_PhanTichVua.Name = "mnu_PhanTichVua"
      Me.mnu_PhanTichVua.Size = New System.Drawing.Size(345, 26)
      Me.mnu_PhanTichVua.Text = "Phân tích chi tiết vữa"
      '
      'mnu_VuaThuongPham
      '
      Me.mnu_VuaThuongPham.Name = "mnu_VuaThuongPham"
      Me.mnu_VuaThuongPham.Size = New System.Drawing.Size(345, 26)
      Me.mnu_VuaThuongPham.Text = "Dùng vữa thương phẩm"
      '
      'mnu_PhanTichVuaAll
      '
      Me.mnu_PhanTichVuaAll.Name = "mnu_PhanTichVuaAll"
      Me.mnu_PhanTichVuaAll.Size = New System.Drawing.Size(345, 26)
      Me.mnu_PhanTichVuaAll.Text = "Phân tích chi tiết vữa tất cả các CV"
      '
      'mnu_VuaThuongPhamAll
      '
      Me.mnu_VuaThuongPhamAll.Name = "mnu_VuaThuongPhamAll"
      Me.mnu_VuaThuongPhamAll.Size = New System.Drawing.Size(345, 26)
      Me.mnu_VuaThuongPhamAll.Text = "Dùng vữa thương phẩm cho tất cả các CV"
      '
      'ToolStripSeparator11
      '
      Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
      Me.ToolStripSeparator11.Size = New System.Drawing.Size(342, 6)
      '
      'mnu_DoiMacVua
      '
      Me.mnu_DoiMacVua.Name = "mnu_DoiMacVua"
      Me.mnu_DoiMacVua.Size = New System.Drawing.Size(345, 26)
      Me.mnu_DoiMacVua.Text = "Đổi mác vữa..."
      '
      'mnu_DoiDoSut
      '
      Me.mnu_DoiDoSut.Name = "mnu_DoiDoSut"
      Me.mnu_DoiDoSut.Size = New System.Drawing.Size(345, 26)
      Me.mnu_DoiDoSut.Text = "Đổi độ sụt..."
      '
      'mnu_DoiDa
      '
      Me.mnu_DoiDa.Name = "mnu_DoiDa"
      Me.mnu_DoiDa.Size = New System.Drawing.Size(345, 26)
      Me.mnu_DoiDa.Text = "Đổi đá..."
      '
      'mnu_DoiPCVua222
      '
      Me.mnu_DoiPCVua222.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.mnu_DoiPCVua222.ForeColor = System.Drawing.Color.Blue
      Me.mnu_DoiPCVua222.Name = "mnu_DoiPCVua222"
      Me.mnu_DoiPCVua222.Size = New System.Drawing.Size(361, 26)
      Me.mnu_DoiPCVua222.Text = "Đổi PC vữa..."
      '
      'ToolStripSeparator12
      '
      Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
      Me.ToolStripSeparator12.Size = New System.Drawing.Size(358, 6)
      '
      'mnu_Font
      '
      Me.mnu_Font.Name = "mnu_Font"
      Me.mnu_Font.Size = New System.Drawing.Size(361, 26)
      Me.mnu_Font.Text = "Font..."
      '
      'mnu_ForeColor
      '
      Me.mnu_ForeColor.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_ForeColor_Default, Me.ToolStripSeparator16, Me.mnu_ForeColor_Black, Me.mnu_ForeColor_White, Me.mnu_ForeColor_DarkRed, Me.mnu_ForeColor_Red, Me.mnu_ForeColor_Orange, Me.mnu_ForeColor_Yellow, Me.mnu_ForeColor_LightGreen, Me.mnu_ForeColor_Green, Me.mnu_ForeColor_LightBlue, Me.mnu_ForeColor_Blue, Me.mnu_ForeColor_DarkBlue, Me.mnu_ForeColor_Purple, Me.ToolStripSeparator17, Me.mnu_ForeColor_OtherColor})
      Me.mnu_ForeColor.Image = CType(resources.GetObject("mnu_ForeColor.Image"), System.Drawing.Image)
      Me.mnu_ForeColor.Name = "mnu_ForeColor"
      Me.mnu_ForeColor.Size = New System.Drawing.Size(361, 26)
      Me.mnu_ForeColor.Text = "Màu chữ ..."
      '
      'mnu_ForeColor_Default
      '
      Me.mnu_ForeColor_Default.Name = "mnu_ForeColor_Default"
      Me.mnu_ForeColor_Default.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_Default.Text = "Default"
      '
      'ToolStripSeparator16
      '
      Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
      Me.ToolStripSeparator16.Size = New System.Drawing.Size(153, 6)
      '
      'mnu_ForeColor_Black
      '
      Me.mnu_ForeColor_Black.Image = CType(resources.GetObject("mnu_ForeColor_Black.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_Black.Name = "mnu_ForeColor_Black"
      Me.mnu_ForeColor_Black.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_Black.Text = "Black"
      '
      'mnu_ForeColor_White
      '
      Me.mnu_ForeColor_White.Image = CType(resources.GetObject("mnu_ForeColor_White.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_White.Name = "mnu_ForeColor_White"
      Me.mnu_ForeColor_White.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_White.Text = "White"
      '
      'mnu_ForeColor_DarkRed
      '
      Me.mnu_ForeColor_DarkRed.Image = CType(resources.GetObject("mnu_ForeColor_DarkRed.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_DarkRed.Name = "mnu_ForeColor_DarkRed"
      Me.mnu_ForeColor_DarkRed.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_DarkRed.Text = "Dark Red"
      '
      'mnu_ForeColor_Red
      '
      Me.mnu_ForeColor_Red.Image = CType(resources.GetObject("mnu_ForeColor_Red.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_Red.Name = "mnu_ForeColor_Red"
      Me.mnu_ForeColor_Red.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_Red.Text = "Red"
      '
      'mnu_ForeColor_Orange
      '
      Me.mnu_ForeColor_Orange.Image = CType(resources.GetObject("mnu_ForeColor_Orange.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_Orange.Name = "mnu_ForeColor_Orange"
      Me.mnu_ForeColor_Orange.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_Orange.Text = "Orange"
      '
      'mnu_ForeColor_Yellow
      '
      Me.mnu_ForeColor_Yellow.Image = CType(resources.GetObject("mnu_ForeColor_Yellow.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_Yellow.Name = "mnu_ForeColor_Yellow"
      Me.mnu_ForeColor_Yellow.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_Yellow.Text = "Yellow"
      '
      'mnu_ForeColor_LightGreen
      '
      Me.mnu_ForeColor_LightGreen.Image = CType(resources.GetObject("mnu_ForeColor_LightGreen.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_LightGreen.Name = "mnu_ForeColor_LightGreen"
      Me.mnu_ForeColor_LightGreen.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_LightGreen.Text = "Light Green"
      '
      'mnu_ForeColor_Green
      '
      Me.mnu_ForeColor_Green.Image = CType(resources.GetObject("mnu_ForeColor_Green.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_Green.Name = "mnu_ForeColor_Green"
      Me.mnu_ForeColor_Green.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_Green.Text = "Green"
      '
      'mnu_ForeColor_LightBlue
      '
      Me.mnu_ForeColor_LightBlue.Image = CType(resources.GetObject("mnu_ForeColor_LightBlue.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_LightBlue.Name = "mnu_ForeColor_LightBlue"
      Me.mnu_ForeColor_LightBlue.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_LightBlue.Text = "Light Blue"
      '
      'mnu_ForeColor_Blue
      '
      Me.mnu_ForeColor_Blue.Image = CType(resources.GetObject("mnu_ForeColor_Blue.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_Blue.Name = "mnu_ForeColor_Blue"
      Me.mnu_ForeColor_Blue.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_Blue.Text = "Blue"
      '
      'mnu_ForeColor_DarkBlue
      '
      Me.mnu_ForeColor_DarkBlue.Image = CType(resources.GetObject("mnu_ForeColor_DarkBlue.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_DarkBlue.Name = "mnu_ForeColor_DarkBlue"
      Me.mnu_ForeColor_DarkBlue.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_DarkBlue.Text = "Dark Blue"
      '
      'mnu_ForeColor_Purple
      '
      Me.mnu_ForeColor_Purple.Image = CType(resources.GetObject("mnu_ForeColor_Purple.Image"), System.Drawing.Image)
      Me.mnu_ForeColor_Purple.Name = "mnu_ForeColor_Purple"
      Me.mnu_ForeColor_Purple.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_Purple.Text = "Purple"
      '
      'ToolStripSeparator17
      '
      Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
      Me.ToolStripSeparator17.Size = New System.Drawing.Size(153, 6)
      '
      'mnu_ForeColor_OtherColor
      '
      Me.mnu_ForeColor_OtherColor.Name = "mnu_ForeColor_OtherColor"
      Me.mnu_ForeColor_OtherColor.Size = New System.Drawing.Size(156, 26)
      Me.mnu_ForeColor_OtherColor.Text = "Màu khác ..."
      '
      'mnu_BackColor
      '
      Me.mnu_BackColor.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_BackColor_Default, Me.ToolStripSeparator18, Me.mnu_BackColor_Black, Me.mnu_BackColor_White, Me.mnu_BackColor_DarkRed, Me.mnu_BackColor_Red, Me.mnu_BackColor_Orange, Me.mnu_BackColor_Yellow, Me.mnu_BackColor_LightGreen, Me.mnu_BackColor_Green, Me.mnu_BackColor_LightBlue, Me.mnu_BackColor_Blue, Me.mnu_BackColor_DarkBlue, Me.mnu_BackColor_Purple, Me.ToolStripSeparator19, Me.mnu_BackColor_OtherColor})
      Me.mnu_BackColor.Image = CType(resources.GetObject("mnu_BackColor.Image"), System.Drawing.Image)
      Me.mnu_BackColor.Name = "mnu_BackColor"
      Me.mnu_BackColor.Size = New System.Drawing.Size(361, 26)
      Me.mnu_BackColor.Text = "Màu nền ..."
      '
      'mnu_BackColor_Default
      '
      Me.mnu_BackColor_Default.Name = "mnu_BackColor_Default"
      Me.mnu_BackColor_Default.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_Default.Text = "Màu mặc định"
      '
      'ToolStripSeparator18
      '
      Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
      Me.ToolStripSeparator18.Size = New System.Drawing.Size(164, 6)
      '
      'mnu_BackColor_Black
      '
      Me.mnu_BackColor_Black.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3})
      Me.mnu_BackColor_Black.Image = CType(resources.GetObject("mnu_BackColor_Black.Image"), System.Drawing.Image)
      Me.mnu_BackColor_Black.Name = "mnu_BackColor_Black"
      Me.mnu_BackColor_Black.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_Black.Text = "Black"
      '
      'ToolStripMenuItem3
      '
      Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
      Me.ToolStripMenuItem3.Size = New System.Drawing.Size(205, 26)
      Me.ToolStripMenuItem3.Text = "ToolStripMenuItem3"
      '
      'mnu_BackColor_White
      '
      Me.mnu_BackColor_White.Image = CType(resources.GetObject("mnu_BackColor_White.Image"), System.Drawing.Image)
      Me.mnu_BackColor_White.Name = "mnu_BackColor_White"
      Me.mnu_BackColor_White.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_White.Text = "White"
      '
      'mnu_BackColor_DarkRed
      '
      Me.mnu_BackColor_DarkRed.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem4})
      Me.mnu_BackColor_DarkRed.Image = CType(resources.GetObject("mnu_BackColor_DarkRed.Image"), System.Drawing.Image)
      Me.mnu_BackColor_DarkRed.Name = "mnu_BackColor_DarkRed"
      Me.mnu_BackColor_DarkRed.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_DarkRed.Text = "Dark Red"
      '
      'ToolStripMenuItem4
      '
      Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
      Me.ToolStripMenuItem4.Size = New System.Drawing.Size(205, 26)
      Me.ToolStripMenuItem4.Text = "ToolStripMenuItem4"
      '
      'mnu_BackColor_Red
      '
      Me.mnu_BackColor_Red.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem5})
      Me.mnu_BackColor_Red.Image = CType(resources.GetObject("mnu_BackColor_Red.Image"), System.Drawing.Image)
      Me.mnu_BackColor_Red.Name = "mnu_BackColor_Red"
      Me.mnu_BackColor_Red.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_Red.Text = "Red"
      '
      'ToolStripMenuItem5
      '
      Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
      Me.ToolStripMenuItem5.Size = New System.Drawing.Size(205, 26)
      Me.ToolStripMenuItem5.Text = "ToolStripMenuItem5"
      '
      'mnu_BackColor_Orange
      '
      Me.mnu_BackColor_Orange.Image = CType(resources.GetObject("mnu_BackColor_Orange.Image"), System.Drawing.Image)
      Me.mnu_BackColor_Orange.Name = "mnu_BackColor_Orange"
      Me.mnu_BackColor_Orange.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_Orange.Text = "Orange"
      '
      'mnu_BackColor_Yellow
      '
      Me.mnu_BackColor_Yellow.Image = CType(resources.GetObject("mnu_BackColor_Yellow.Image"), System.Drawing.Image)
      Me.mnu_BackColor_Yellow.Name = "mnu_BackColor_Yellow"
      Me.mnu_BackColor_Yellow.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_Yellow.Text = "Yellow"
      '
      'mnu_BackColor_LightGreen
      '
      Me.mnu_BackColor_LightGreen.Image = CType(resources.GetObject("mnu_BackColor_LightGreen.Image"), System.Drawing.Image)
      Me.mnu_BackColor_LightGreen.Name = "mnu_BackColor_LightGreen"
      Me.mnu_BackColor_LightGreen.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_LightGreen.Text = "Light Green"
      '
      'mnu_BackColor_Green
      '
      Me.mnu_BackColor_Green.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem6})
      Me.mnu_BackColor_Green.Image = CType(resources.GetObject("mnu_BackColor_Green.Image"), System.Drawing.Image)
      Me.mnu_BackColor_Green.Name = "mnu_BackColor_Green"
      Me.mnu_BackColor_Green.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_Green.Text = "Green"
      '
      'ToolStripMenuItem6
      '
      Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
      Me.ToolStripMenuItem6.Size = New System.Drawing.Size(205, 26)
      Me.ToolStripMenuItem6.Text = "ToolStripMenuItem6"
      '
      'mnu_BackColor_LightBlue
      '
      Me.mnu_BackColor_LightBlue.Image = CType(resources.GetObject("mnu_BackColor_LightBlue.Image"), System.Drawing.Image)
      Me.mnu_BackColor_LightBlue.Name = "mnu_BackColor_LightBlue"
      Me.mnu_BackColor_LightBlue.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_LightBlue.Text = "Light Blue"
      '
      'mnu_BackColor_Blue
      '
      Me.mnu_BackColor_Blue.Image = CType(resources.GetObject("mnu_BackColor_Blue.Image"), System.Drawing.Image)
      Me.mnu_BackColor_Blue.Name = "mnu_BackColor_Blue"
      Me.mnu_BackColor_Blue.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_Blue.Text = "Blue"
      '
      'mnu_BackColor_DarkBlue
      '
      Me.mnu_BackColor_DarkBlue.Image = CType(resources.GetObject("mnu_BackColor_DarkBlue.Image"), System.Drawing.Image)
      Me.mnu_BackColor_DarkBlue.Name = "mnu_BackColor_DarkBlue"
      Me.mnu_BackColor_DarkBlue.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_DarkBlue.Text = "Dark Blue"
      '
      'mnu_BackColor_Purple
      '
      Me.mnu_BackColor_Purple.Image = CType(resources.GetObject("mnu_BackColor_Purple.Image"), System.Drawing.Image)
      Me.mnu_BackColor_Purple.Name = "mnu_BackColor_Purple"
      Me.mnu_BackColor_Purple.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_Purple.Text = "Purple"
      '
      'ToolStripSeparator19
      '
      Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
      Me.ToolStripSeparator19.Size = New System.Drawing.Size(164, 6)
      '
      'mnu_BackColor_OtherColor
      '
      Me.mnu_BackColor_OtherColor.Name = "mnu_BackColor_OtherColor"
      Me.mnu_BackColor_OtherColor.Size = New System.Drawing.Size(167, 26)
      Me.mnu_BackColor_OtherColor.Text = "Màu khác ..."
      '
      'mnu_Comment
      '
      Me.mnu_Comment.Image = CType(resources.GetObject("mnu_Comment.Image"), System.Drawing.Image)
      Me.mnu_Comment.Name = "mnu_Comment"
      Me.mnu_Comment.Size = New System.Drawing.Size(361, 26)
      Me.mnu_Comment.Text = "Ghi chú (Comment)"
      '
      'mnu_ColumnHide
      '
      Me.mnu_ColumnHide.Name = "mnu_ColumnHide"
      Me.mnu_ColumnHide.Size = New System.Drawing.Size(361, 26)
      Me.mnu_ColumnHide.Text = "Ẩn cột"
      '
      'mnu_ColumnShow
      '
      Me.mnu_ColumnShow.Name = "mnu_ColumnShow"
      Me.mnu_ColumnShow.Size = New System.Drawing.Size(361, 26)
      Me.mnu_ColumnShow.Text = "Hiện cột ẩn..."
      '
      'ToolStripSeparator13
      '
      Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
      Me.ToolStripSeparator13.Size = New System.Drawing.Size(358, 6)
      '
      'mnu_LuuCongTac
      '
      Me.mnu_LuuCongTac.Image = CType(resources.GetObject("mnu_LuuCongTac.Image"), System.Drawing.Image)
      Me.mnu_LuuCongTac.Name = "mnu_LuuCongTac"
      Me.mnu_LuuCongTac.Size = New System.Drawing.Size(361, 26)
      Me.mnu_LuuCongTac.Text = "Lưu công tác vào đơn giá"
      '
      'ToolStripSeparator8
      '
      Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
      Me.ToolStripSeparator8.Size = New System.Drawing.Size(358, 6)
      Me.ToolStripSeparator8.Visible = False
      '
      'mnu_ThuyetMinhCongTac
      '
      Me.mnu_ThuyetMinhCongTac.Name = "mnu_ThuyetMinhCongTac"
      Me.mnu_ThuyetMinhCongTac.ShortcutKeyDisplayString = "F7"
      Me.mnu_ThuyetMinhCongTac.Size = New System.Drawing.Size(361, 26)
      Me.mnu_ThuyetMinhCongTac.Text = "Xem thuyết minh công tác"
      '
      'pn_Right
      '
      Me.pn_Right.Controls.Add(Me.VScrollBar1)
      Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
      Me.pn_Right.Location = New System.Drawing.Point(1312, 0)
      Me.pn_Right.Margin = New System.Windows.Forms.Padding(4)
      Me.pn_Right.Name = "pn_Right"
      Me.pn_Right.Size = New System.Drawing.Size(23, 514)
      Me.pn_Right.TabIndex = 10
      '
      'VScrollBar1
      '
      Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Fill
      Me.VScrollBar1.LargeChange = 1
      Me.VScrollBar1.Location = New System.Drawing.Point(0, 0)
      Me.VScrollBar1.Name = "VScrollBar1"
      Me.VScrollBar1.Size = New System.Drawing.Size(23, 514)
      Me.VScrollBar1.TabIndex = 0
      '
      'txt_Focus
      '
      Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.txt_Focus.Location = New System.Drawing.Point(144, -25)
      Me.txt_Focus.Margin = New System.Windows.Forms.Padding(4)
      Me.txt_Focus.Multiline = True
      Me.txt_Focus.Name = "txt_Focus"
      Me.txt_Focus.Size = New System.Drawing.Size(127, 24)
      Me.txt_Focus.TabIndex = 1
      '
      'CMS_Ctrl_Grid
      '
      Me.CMS_Ctrl_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
      Me.CMS_Ctrl_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.rmnu_FilterClear, Me.rmnu_FilterBy, Me.ToolStripSeparator2, Me.rmnu_FilterEquals, Me.rmnu_FilterNotEquals, Me.rmnu_FilterBeginWith, Me.rmnu_FilterNotBeginWith, Me.rmnu_FilterContains, Me.rmnu_FilterNotContains, Me.rmnu_FilterEndWith, Me.rmnu_FilterNotEndWith, Me.ToolStripSeparator3, Me.rmnu_FilterNUMEquals, Me.rmnu_FilterNUMNotEquals, Me.rmnu_FilterNUMLessThan, Me.rmnu_FilterNUMGreaterThan})
      Me.CMS_Ctrl_Grid.Name = "CMS_Ctrl_Grid"
      Me.CMS_Ctrl_Grid.Size = New System.Drawing.Size(306, 352)
      '
      'rmnu_FilterClear
      '
      Me.rmnu_FilterClear.Name = "rmnu_FilterClear"
      Me.rmnu_FilterClear.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterClear.Tag = "All"
      Me.rmnu_FilterClear.Text = "Xóa điều kiện lọc"
      '
      'rmnu_FilterBy
      '
      Me.rmnu_FilterBy.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.rmnu_FilterEqualsX, Me.rmnu_FilterNotEqualsX, Me.rmnu_FilterBeginWithX, Me.rmnu_FilterNotBeginWithX, Me.rmnu_FilterContainsX, Me.rmnu_FilterNotContainsX, Me.rmnu_FilterEndWithX, Me.rmnu_FilterNotEndWithX, Me.ToolStripSeparator4, Me.rmnu_FilterNUMEqualsX, Me.rmnu_FilterNUMNotEqualsX, Me.rmnu_FilterNUMLessThanX, Me.rmnu_FilterNUMGreaterThanX, Me.rmnu_FilterNUMBetweenX})
      Me.rmnu_FilterBy.Name = "rmnu_FilterBy"
      Me.rmnu_FilterBy.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterBy.Tag = "All"
      Me.rmnu_FilterBy.Text = "Lọc văn bản..."
      '
      'rmnu_FilterEqualsX
      '
      Me.rmnu_FilterEqualsX.Name = "rmnu_FilterEqualsX"
      Me.rmnu_FilterEqualsX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterEqualsX.Text = "Bằng..."
      '
      'rmnu_FilterNotEqualsX
      '
      Me.rmnu_FilterNotEqualsX.Name = "rmnu_FilterNotEqualsX"
      Me.rmnu_FilterNotEqualsX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterNotEqualsX.Text = "Khác..."
      '
      'rmnu_FilterBeginWithX
      '
      Me.rmnu_FilterBeginWithX.Name = "rmnu_FilterBeginWithX"
      Me.rmnu_FilterBeginWithX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterBeginWithX.Text = "Bắt đầu với..."
      '
      'rmnu_FilterNotBeginWithX
      '
      Me.rmnu_FilterNotBeginWithX.Name = "rmnu_FilterNotBeginWithX"
      Me.rmnu_FilterNotBeginWithX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterNotBeginWithX.Text = "Không bắt đầu với..."
      '
      'rmnu_FilterContainsX
      '
      Me.rmnu_FilterContainsX.Name = "rmnu_FilterContainsX"
      Me.rmnu_FilterContainsX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterContainsX.Text = "Có chứa..."
      '
      'rmnu_FilterNotContainsX
      '
      Me.rmnu_FilterNotContainsX.Name = "rmnu_FilterNotContainsX"
      Me.rmnu_FilterNotContainsX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterNotContainsX.Text = "Không chứa..."
      '
      'rmnu_FilterEndWithX
      '
      Me.rmnu_FilterEndWithX.Name = "rmnu_FilterEndWithX"
      Me.rmnu_FilterEndWithX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterEndWithX.Text = "Kết thúc với..."
      '
      'rmnu_FilterNotEndWithX
      '
      Me.rmnu_FilterNotEndWithX.Name = "rmnu_FilterNotEndWithX"
      Me.rmnu_FilterNotEndWithX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterNotEndWithX.Text = "Không kết thúc với..."
      '
      'ToolStripSeparator4
      '
      Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
      Me.ToolStripSeparator4.Size = New System.Drawing.Size(213, 6)
      Me.ToolStripSeparator4.Visible = False
      '
      'rmnu_FilterNUMEqualsX
      '
      Me.rmnu_FilterNUMEqualsX.Name = "rmnu_FilterNUMEqualsX"
      Me.rmnu_FilterNUMEqualsX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterNUMEqualsX.Tag = "Number"
      Me.rmnu_FilterNUMEqualsX.Text = "Bằng..."
      '
      'rmnu_FilterNUMNotEqualsX
      '
      Me.rmnu_FilterNUMNotEqualsX.Name = "rmnu_FilterNUMNotEqualsX"
      Me.rmnu_FilterNUMNotEqualsX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterNUMNotEqualsX.Tag = "Number"
      Me.rmnu_FilterNUMNotEqualsX.Text = "Khác..."
      '
      'rmnu_FilterNUMLessThanX
      '
      Me.rmnu_FilterNUMLessThanX.Name = "rmnu_FilterNUMLessThanX"
      Me.rmnu_FilterNUMLessThanX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterNUMLessThanX.Tag = "Number"
      Me.rmnu_FilterNUMLessThanX.Text = "Nhỏ hơn..."
      '
      'rmnu_FilterNUMGreaterThanX
      '
      Me.rmnu_FilterNUMGreaterThanX.Name = "rmnu_FilterNUMGreaterThanX"
      Me.rmnu_FilterNUMGreaterThanX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterNUMGreaterThanX.Tag = "Number"
      Me.rmnu_FilterNUMGreaterThanX.Text = "Lớn hơn..."
      '
      'rmnu_FilterNUMBetweenX
      '
      Me.rmnu_FilterNUMBetweenX.Name = "rmnu_FilterNUMBetweenX"
      Me.rmnu_FilterNUMBetweenX.Size = New System.Drawing.Size(216, 26)
      Me.rmnu_FilterNUMBetweenX.Tag = "Number"
      Me.rmnu_FilterNUMBetweenX.Text = "Trong khoảng..."
      '
      'ToolStripSeparator2
      '
      Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
      Me.ToolStripSeparator2.Size = New System.Drawing.Size(302, 6)
      '
      'rmnu_FilterEquals
      '
      Me.rmnu_FilterEquals.Name = "rmnu_FilterEquals"
      Me.rmnu_FilterEquals.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterEquals.Tag = ""
      Me.rmnu_FilterEquals.Text = "Bằng ""aaaaaaaaaaa"""
      '
      'rmnu_FilterNotEquals
      '
      Me.rmnu_FilterNotEquals.Name = "rmnu_FilterNotEquals"
      Me.rmnu_FilterNotEquals.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterNotEquals.Tag = ""
      Me.rmnu_FilterNotEquals.Text = "Khác ""aaaaaaaaaaa"""
      '
      'rmnu_FilterBeginWith
      '
      Me.rmnu_FilterBeginWith.Name = "rmnu_FilterBeginWith"
      Me.rmnu_FilterBeginWith.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterBeginWith.Tag = ""
      Me.rmnu_FilterBeginWith.Text = "Bắt đầu với ""aaaaaaaaaaa"""
      '
      'rmnu_FilterNotBeginWith
      '
      Me.rmnu_FilterNotBeginWith.Name = "rmnu_FilterNotBeginWith"
      Me.rmnu_FilterNotBeginWith.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterNotBeginWith.Tag = ""
      Me.rmnu_FilterNotBeginWith.Text = "Không bắt đầu với ""aaaaaaaaaaa"""
      '
      'rmnu_FilterContains
      '
      Me.rmnu_FilterContains.Name = "rmnu_FilterContains"
      Me.rmnu_FilterContains.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterContains.Tag = ""
      Me.rmnu_FilterContains.Text = "Có chứa ""aaaaaaaaaaa"""
      '
      'rmnu_FilterNotContains
      '
      Me.rmnu_FilterNotContains.Name = "rmnu_FilterNotContains"
      Me.rmnu_FilterNotContains.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterNotContains.Text = "Không chứa ""aaaaaaaaaaa"""
      '
      'rmnu_FilterEndWith
      '
      Me.rmnu_FilterEndWith.Name = "rmnu_FilterEndWith"
      Me.rmnu_FilterEndWith.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterEndWith.Text = "Kết thúc với ""aaaaaaaaaaa"""
      '
      'rmnu_FilterNotEndWith
      '
      Me.rmnu_FilterNotEndWith.Name = "rmnu_FilterNotEndWith"
      Me.rmnu_FilterNotEndWith.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterNotEndWith.Text = "Không kết thúc với ""aaaaaaaaaaa"""
      '
      'ToolStripSeparator3
      '
      Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
      Me.ToolStripSeparator3.Size = New System.Drawing.Size(302, 6)
      Me.ToolStripSeparator3.Visible = False
      '
      'rmnu_FilterNUMEquals
      '
      Me.rmnu_FilterNUMEquals.Name = "rmnu_FilterNUMEquals"
      Me.rmnu_FilterNUMEquals.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterNUMEquals.Tag = "Number"
      Me.rmnu_FilterNUMEquals.Text = "Bằng 0"
      '
      'rmnu_FilterNUMNotEquals
      '
      Me.rmnu_FilterNUMNotEquals.Name = "rmnu_FilterNUMNotEquals"
      Me.rmnu_FilterNUMNotEquals.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterNUMNotEquals.Tag = "Number"
      Me.rmnu_FilterNUMNotEquals.Text = "Khác 0"
      '
      'rmnu_FilterNUMLessThan
      '
      Me.rmnu_FilterNUMLessThan.Name = "rmnu_FilterNUMLessThan"
      Me.rmnu_FilterNUMLessThan.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterNUMLessThan.Tag = "Number"
      Me.rmnu_FilterNUMLessThan.Text = "Nhỏ hơn 0"
      '
      'rmnu_FilterNUMGreaterThan
      '
      Me.rmnu_FilterNUMGreaterThan.Name = "rmnu_FilterNUMGreaterThan"
      Me.rmnu_FilterNUMGreaterThan.Size = New System.Drawing.Size(305, 24)
      Me.rmnu_FilterNUMGreaterThan.Tag = "Number"
      Me.rmnu_FilterNUMGreaterThan.Text = "Lớn hơn 0"
      '
      'pn_Main
      '
      Me.pn_Main.BackColor = System.Drawing.Color.White
      Me.pn_Main.Controls.Add(Me.pn_suggest)
      Me.pn_Main.Controls.Add(Me.pn_DMNote)
      Me.pn_Main.Controls.Add(Me.pn_Comment)
      Me.pn_Main.Controls.Add(Me.Pic_ExpandBG)
      Me.pn_Main.Controls.Add(Me.UTraCV1)
      Me.pn_Main.Controls.Add(Me.txt_Focus)
      Me.pn_Main.Controls.Add(Me.Pic_Main)
      Me.pn_Main.Dock = System.Windows.Forms.DockStyle.Fill
      Me.pn_Main.Location = New System.Drawing.Point(0, 0)
      Me.pn_Main.Margin = New System.Windows.Forms.Padding(4)
      Me.pn_Main.Name = "pn_Main"
      Me.pn_Main.Size = New System.Drawing.Size(1312, 514)
      Me.pn_Main.TabIndex = 9
      '
      'pn_DMNote
      '
      Me.pn_DMNote.Controls.Add(Me.rtxt_DMInfo)
      Me.pn_DMNote.Controls.Add(Me.pn_DMNoteBottom)
      Me.pn_DMNote.Location = New System.Drawing.Point(820, 222)
      Me.pn_DMNote.Margin = New System.Windows.Forms.Padding(4)
      Me.pn_DMNote.Name = "pn_DMNote"
      Me.pn_DMNote.Padding = New System.Windows.Forms.Padding(1, 1, 4, 4)
      Me.pn_DMNote.Size = New System.Drawing.Size(480, 212)
      Me.pn_DMNote.TabIndex = 6
      Me.pn_DMNote.Visible = False
      '
      'rtxt_DMInfo
      '
      Me.rtxt_DMInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(220, Byte), Integer))
      Me.rtxt_DMInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
      Me.rtxt_DMInfo.Dock = System.Windows.Forms.DockStyle.Fill
      Me.rtxt_DMInfo.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.rtxt_DMInfo.Location = New System.Drawing.Point(1, 1)
      Me.rtxt_DMInfo.Margin = New System.Windows.Forms.Padding(4)
      Me.rtxt_DMInfo.Name = "rtxt_DMInfo"
      Me.rtxt_DMInfo.ReadOnly = True
      Me.rtxt_DMInfo.Size = New System.Drawing.Size(475, 175)
      Me.rtxt_DMInfo.TabIndex = 1
      Me.rtxt_DMInfo.Text = ""
      '
      'pn_DMNoteBottom
      '
      Me.pn_DMNoteBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
      Me.pn_DMNoteBottom.Controls.Add(Me.lk_TaiDM)
      Me.pn_DMNoteBottom.Controls.Add(Me.Panel2)
      Me.pn_DMNoteBottom.Dock = System.Windows.Forms.DockStyle.Bottom
      Me.pn_DMNoteBottom.Location = New System.Drawing.Point(1, 176)
      Me.pn_DMNoteBottom.Margin = New System.Windows.Forms.Padding(4)
      Me.pn_DMNoteBottom.Name = "pn_DMNoteBottom"
      Me.pn_DMNoteBottom.Padding = New System.Windows.Forms.Padding(0, 1, 0, 0)
      Me.pn_DMNoteBottom.Size = New System.Drawing.Size(475, 32)
      Me.pn_DMNoteBottom.TabIndex = 0
      '
      'lk_TaiDM
      '
      Me.lk_TaiDM.AutoSize = True
      Me.lk_TaiDM.Font = New System.Drawing.Font("Tahoma", 9.0!)
      Me.lk_TaiDM.Location = New System.Drawing.Point(4, 10)
      Me.lk_TaiDM.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.lk_TaiDM.Name = "lk_TaiDM"
      Me.lk_TaiDM.Size = New System.Drawing.Size(99, 18)
      Me.lk_TaiDM.TabIndex = 2
      Me.lk_TaiDM.TabStop = True
      Me.lk_TaiDM.Text = "Tải định mức "
      '
      'Panel2
      '
      Me.Panel2.Controls.Add(Me.cmd_KoApDungDM)
      Me.Panel2.Controls.Add(Me.cmd_ApDungDM)
      Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
      Me.Panel2.Location = New System.Drawing.Point(275, 1)
      Me.Panel2.Margin = New System.Windows.Forms.Padding(4)
      Me.Panel2.Name = "Panel2"
      Me.Panel2.Size = New System.Drawing.Size(200, 31)
      Me.Panel2.TabIndex = 1
      '
      'cmd_KoApDungDM
      '
      Me.cmd_KoApDungDM.Font = New System.Drawing.Font("Tahoma", 9.0!)
      Me.cmd_KoApDungDM.Location = New System.Drawing.Point(120, 2)
      Me.cmd_KoApDungDM.Margin = New System.Windows.Forms.Padding(4)
      Me.cmd_KoApDungDM.Name = "cmd_KoApDungDM"
      Me.cmd_KoApDungDM.Size = New System.Drawing.Size(76, 27)
      Me.cmd_KoApDungDM.TabIndex = 1
      Me.cmd_KoApDungDM.Text = "Bỏ qua"
      Me.cmd_KoApDungDM.UseVisualStyleBackColor = True
      '
      'cmd_ApDungDM
      '
      Me.cmd_ApDungDM.Font = New System.Drawing.Font("Tahoma", 9.0!)
      Me.cmd_ApDungDM.Location = New System.Drawing.Point(4, 2)
      Me.cmd_ApDungDM.Margin = New System.Windows.Forms.Padding(4)
      Me.cmd_ApDungDM.Name = "cmd_ApDungDM"
      Me.cmd_ApDungDM.Size = New System.Drawing.Size(109, 27)
      Me.cmd_ApDungDM.TabIndex = 0
      Me.cmd_ApDungDM.Text = "Áp dụng"
      Me.cmd_ApDungDM.UseVisualStyleBackColor = True
      '
      'pn_Comment
      '
      Me.pn_Comment.BackColor = System.Drawing.Color.White
      Me.pn_Comment.Controls.Add(Me.txt_Comment)
      Me.pn_Comment.Location = New System.Drawing.Point(723, 57)
      Me.pn_Comment.Margin = New System.Windows.Forms.Padding(4)
      Me.pn_Comment.Name = "pn_Comment"
      Me.pn_Comment.Padding = New System.Windows.Forms.Padding(1, 1, 4, 4)
      Me.pn_Comment.Size = New System.Drawing.Size(369, 134)
      Me.pn_Comment.TabIndex = 5
      Me.pn_Comment.Visible = False
      '
      'txt_Comment
      '
      Me.txt_Comment.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(220, Byte), Integer))
      Me.txt_Comment.BorderStyle = System.Windows.Forms.BorderStyle.None
      Me.txt_Comment.Dock = System.Windows.Forms.DockStyle.Fill
      Me.txt_Comment.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.txt_Comment.Location = New System.Drawing.Point(1, 1)
      Me.txt_Comment.Margin = New System.Windows.Forms.Padding(4)
      Me.txt_Comment.Multiline = True
      Me.txt_Comment.Name = "txt_Comment"
      Me.txt_Comment.Size = New System.Drawing.Size(364, 129)
      Me.txt_Comment.TabIndex = 0
      '
      'Pic_ExpandBG
      '
      Me.Pic_ExpandBG.Image = CType(resources.GetObject("Pic_ExpandBG.Image"), System.Drawing.Image)
      Me.Pic_ExpandBG.Location = New System.Drawing.Point(351, 41)
      Me.Pic_ExpandBG.Margin = New System.Windows.Forms.Padding(4)
      Me.Pic_ExpandBG.Name = "Pic_ExpandBG"
      Me.Pic_ExpandBG.Size = New System.Drawing.Size(9, 9)
      Me.Pic_ExpandBG.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
      Me.Pic_ExpandBG.TabIndex = 3
      Me.Pic_ExpandBG.TabStop = False
      Me.Pic_ExpandBG.Visible = False
      '
      'Pic_Main
      '
      Me.Pic_Main.BackColor = System.Drawing.Color.White
      Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
      Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
      Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
      Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4)
      Me.Pic_Main.Name = "Pic_Main"
      Me.Pic_Main.Size = New System.Drawing.Size(1312, 514)
      Me.Pic_Main.TabIndex = 0
      Me.Pic_Main.TabStop = False
      '
      'tCopyingAnimation
      '
      Me.tCopyingAnimation.Interval = 200
      '
      'CMS_State
      '
      Me.CMS_State.ImageScalingSize = New System.Drawing.Size(20, 20)
      Me.CMS_State.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_State_None, Me.mnu_State_Fix, Me.mnu_State_OK, Me.mnu_State_Error, Me.mnu_State_Exclamation, Me.mnu_State_Editing, Me.ToolStripSeparator9, Me.mnu_State_Manager})
      Me.CMS_State.Name = "CMS_State"
      Me.CMS_State.Size = New System.Drawing.Size(170, 192)
      '
      'mnu_State_None
      '
      Me.mnu_State_None.Name = "mnu_State_None"
      Me.mnu_State_None.Size = New System.Drawing.Size(169, 26)
      Me.mnu_State_None.Text = "(không nhãn)"
      '
      'mnu_State_Fix
      '
      Me.mnu_State_Fix.Image = My.Resources.Resources.pin
      Me.mnu_State_Fix.Name = "mnu_State_Fix"
      Me.mnu_State_Fix.Size = New System.Drawing.Size(169, 26)
      Me.mnu_State_Fix.Text = "Cố định"
      '
      'mnu_State_OK
      '
      Me.mnu_State_OK.Image = My.Resources.Resources.Ok
      Me.mnu_State_OK.Name = "mnu_State_OK"
      Me.mnu_State_OK.Size = New System.Drawing.Size(169, 26)
      Me.mnu_State_OK.Text = "OK"
      '
      'mnu_State_Error
      '
      Me.mnu_State_Error.Name = "mnu_State_Error"
      Me.mnu_State_Error.Size = New System.Drawing.Size(169, 26)
      Me.mnu_State_Error.Text = "Lỗi"
      '
      'mnu_State_Exclamation
      '
      Me.mnu_State_Exclamation.Image = My.Resources.Resources.Exclamation
      Me.mnu_State_Exclamation.Name = "mnu_State_Exclamation"
      Me.mnu_State_Exclamation.Size = New System.Drawing.Size(169, 26)
      Me.mnu_State_Exclamation.Text = "Chú ý"
      '
      'mnu_State_Editing
      '
      Me.mnu_State_Editing.Image = My.Resources.Resources.edit
      Me.mnu_State_Editing.Name = "mnu_State_Editing"
      Me.mnu_State_Editing.Size = New System.Drawing.Size(169, 26)
      Me.mnu_State_Editing.Text = "Đang sửa"
      '
      'ToolStripSeparator9
      '
      Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
      Me.ToolStripSeparator9.Size = New System.Drawing.Size(166, 6)
      '
      'mnu_State_Manager
      '
      Me.mnu_State_Manager.Name = "mnu_State_Manager"
      Me.mnu_State_Manager.Size = New System.Drawing.Size(169, 26)
      Me.mnu_State_Manager.Text = "Quản lý nhãn"
      '
      'CMS_Filter_State
      '
      Me.CMS_Filter_State.ImageScalingSize = New System.Drawing.Size(20, 20)
      Me.CMS_Filter_State.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
      Me.CMS_Filter_State.Name = "CMS_Filter_State"
      Me.CMS_Filter_State.Size = New System.Drawing.Size(212, 28)
      '
      'ToolStripMenuItem1
      '
      Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
      Me.ToolStripMenuItem1.Size = New System.Drawing.Size(211, 24)
      Me.ToolStripMenuItem1.Text = "Menu lọc theo State"
      '
      'pn_Bottom
      '
      Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
      Me.pn_Bottom.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
      Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
      Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
      Me.pn_Bottom.Controls.Add(Me.chk_AnDienGiaiKL)
      Me.pn_Bottom.Controls.Add(Me.pn_Split_CheckBar)
      Me.pn_Bottom.Controls.Add(Me.chk_ShowCols_HeSo)
      Me.pn_Bottom.Controls.Add(Me.chk_ShowCols_VLPhu)
      Me.pn_Bottom.Controls.Add(Me.chk_ShowCols_ThanhTien)
      Me.pn_Bottom.Controls.Add(Me.chk_ShowCols_DonGia)
      Me.pn_Bottom.Controls.Add(Me.chk_ShowCols_KichThuoc)
      Me.pn_Bottom.Controls.Add(Me.Label1)
      Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
      Me.pn_Bottom.Location = New System.Drawing.Point(0, 514)
      Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
      Me.pn_Bottom.Name = "pn_Bottom"
      Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 23, 0)
      Me.pn_Bottom.Size = New System.Drawing.Size(1335, 21)
      Me.pn_Bottom.TabIndex = 8
      '
      'HScrollBar1
      '
      Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
      Me.HScrollBar1.Location = New System.Drawing.Point(865, 0)
      Me.HScrollBar1.Maximum = 30
      Me.HScrollBar1.Name = "HScrollBar1"
      Me.HScrollBar1.Size = New System.Drawing.Size(447, 21)
      Me.HScrollBar1.TabIndex = 0
      '
      'chk_AnDienGiaiKL
      '
      Me.chk_AnDienGiaiKL.AutoSize = True
      Me.chk_AnDienGiaiKL.Location = New System.Drawing.Point(597, 1)
      Me.chk_AnDienGiaiKL.Margin = New System.Windows.Forms.Padding(4)
      Me.chk_AnDienGiaiKL.Name = "chk_AnDienGiaiKL"
      Me.chk_AnDienGiaiKL.Size = New System.Drawing.Size(173, 21)
      Me.chk_AnDienGiaiKL.TabIndex = 8
      Me.chk_AnDienGiaiKL.Text = "Ẩn diễn giải khối lượng"
      Me.chk_AnDienGiaiKL.UseVisualStyleBackColor = True
      '
      'pn_Split_CheckBar
      '
      Me.pn_Split_CheckBar.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
      Me.pn_Split_CheckBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
      Me.pn_Split_CheckBar.Location = New System.Drawing.Point(583, 0)
      Me.pn_Split_CheckBar.Margin = New System.Windows.Forms.Padding(4)
      Me.pn_Split_CheckBar.Name = "pn_Split_CheckBar"
      Me.pn_Split_CheckBar.Size = New System.Drawing.Size(9, 21)
      Me.pn_Split_CheckBar.TabIndex = 7
      '
      'chk_ShowCols_HeSo
      '
      Me.chk_ShowCols_HeSo.AutoSize = True
      Me.chk_ShowCols_HeSo.Location = New System.Drawing.Point(495, 1)
      Me.chk_ShowCols_HeSo.Margin = New System.Windows.Forms.Padding(4)
      Me.chk_ShowCols_HeSo.Name = "chk_ShowCols_HeSo"
      Me.chk_ShowCols_HeSo.Size = New System.Drawing.Size(67, 21)
      Me.chk_ShowCols_HeSo.TabIndex = 5
      Me.chk_ShowCols_HeSo.Text = "Hệ số"
      Me.chk_ShowCols_HeSo.UseVisualStyleBackColor = True
      '
      'chk_ShowCols_VLPhu
      '
      Me.chk_ShowCols_VLPhu.AutoSize = True
      Me.chk_ShowCols_VLPhu.Location = New System.Drawing.Point(411, 1)
      Me.chk_ShowCols_VLPhu.Margin = New System.Windows.Forms.Padding(4)
      Me.chk_ShowCols_VLPhu.Name = "chk_ShowCols_VLPhu"
      Me.chk_ShowCols_VLPhu.Size = New System.Drawing.Size(75, 21)
      Me.chk_ShowCols_VLPhu.TabIndex = 4
      Me.chk_ShowCols_VLPhu.Text = "VL phụ"
      Me.chk_ShowCols_VLPhu.UseVisualStyleBackColor = True
      '
      'chk_ShowCols_ThanhTien
      '
      Me.chk_ShowCols_ThanhTien.AutoSize = True
      Me.chk_ShowCols_ThanhTien.Checked = True
      Me.chk_ShowCols_ThanhTien.CheckState = System.Windows.Forms.CheckState.Checked
      Me.chk_ShowCols_ThanhTien.Location = New System.Drawing.Point(308, 1)
      Me.chk_ShowCols_ThanhTien.Margin = New System.Windows.Forms.Padding(4)
      Me.chk_ShowCols_ThanhTien.Name = "chk_ShowCols_ThanhTien"
      Me.chk_ShowCols_ThanhTien.Size = New System.Drawing.Size(98, 21)
      Me.chk_ShowCols_ThanhTien.TabIndex = 3
      Me.chk_ShowCols_ThanhTien.Text = "Thành tiền"
      Me.chk_ShowCols_ThanhTien.UseVisualStyleBackColor = True
      '
      'chk_ShowCols_DonGia
      '
      Me.chk_ShowCols_DonGia.AutoSize = True
      Me.chk_ShowCols_DonGia.Checked = True
      Me.chk_ShowCols_DonGia.CheckState = System.Windows.Forms.CheckState.Checked
      Me.chk_ShowCols_DonGia.Location = New System.Drawing.Point(219, 1)
      Me.chk_ShowCols_DonGia.Margin = New System.Windows.Forms.Padding(4)
      Me.chk_ShowCols_DonGia.Name = "chk_ShowCols_DonGia"
      Me.chk_ShowCols_DonGia.Size = New System.Drawing.Size(79, 21)
      Me.chk_ShowCols_DonGia.TabIndex = 2
      Me.chk_ShowCols_DonGia.Text = "Đơn giá"
      Me.chk_ShowCols_DonGia.UseVisualStyleBackColor = True
      '
      'chk_ShowCols_KichThuoc
      '
      Me.chk_ShowCols_KichThuoc.AutoSize = True
      Me.chk_ShowCols_KichThuoc.Location = New System.Drawing.Point(112, 1)
      Me.chk_ShowCols_KichThuoc.Margin = New System.Windows.Forms.Padding(4)
      Me.chk_ShowCols_KichThuoc.Name = "chk_ShowCols_KichThuoc"
      Me.chk_ShowCols_KichThuoc.Size = New System.Drawing.Size(96, 21)
      Me.chk_ShowCols_KichThuoc.TabIndex = 1
      Me.chk_ShowCols_KichThuoc.Text = "Kích thước"
      Me.chk_ShowCols_KichThuoc.UseVisualStyleBackColor = True
      '
      'Label1
      '
      Me.Label1.AutoSize = True
      Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.Label1.Location = New System.Drawing.Point(9, 2)
      Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(96, 17)
      Me.Label1.TabIndex = 6
      Me.Label1.Text = "Hiển thị cột:"
      '
      'pn_suggest
      '
      Me.pn_suggest.BackColor = System.Drawing.SystemColors.Control
      Me.pn_suggest.Controls.Add(Me.lk_CalAgain)
      Me.pn_suggest.Location = New System.Drawing.Point(58, 58)
      Me.pn_suggest.Name = "pn_suggest"
      Me.pn_suggest.Size = New System.Drawing.Size(141, 38)
      Me.pn_suggest.TabIndex = 7
      Me.pn_suggest.Visible = False
      '
      'UTraCV1
      '
      Me.UTraCV1.BackColor = System.Drawing.Color.Gray
      Me.UTraCV1.InSheetTienLuong = True
      Me.UTraCV1.Location = New System.Drawing.Point(33, 218)
      Me.UTraCV1.Margin = New System.Windows.Forms.Padding(5)
      Me.UTraCV1.Name = "UTraCV1"
      Me.UTraCV1.pnRightWidth = 3
      Me.UTraCV1.Size = New System.Drawing.Size(719, 215)
      Me.UTraCV1.TabIndex = 2
      Me.UTraCV1.txt_Focus = Nothing
      Me.UTraCV1.Visible = False
      '
      'lk_CalAgain
      '
      Me.lk_CalAgain.AutoSize = True
      Me.lk_CalAgain.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lk_CalAgain.Location = New System.Drawing.Point(4, 7)
      Me.lk_CalAgain.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
      Me.lk_CalAgain.Name = "lk_CalAgain"
      Me.lk_CalAgain.Size = New System.Drawing.Size(124, 21)
      Me.lk_CalAgain.TabIndex = 3
      Me.lk_CalAgain.TabStop = True
      Me.lk_CalAgain.Text = "Tính lại đơn giá"
      '
      'GridTL
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.Controls.Add(Me.pn_Main)
      Me.Controls.Add(Me.pn_Right)
      Me.Controls.Add(Me.pn_Bottom)
      Me.Margin = New System.Windows.Forms.Padding(4)
      Me.Name = "GridTL"
      Me.Size = New System.Drawing.Size(1335, 535)
      Me.CMS_Grid.ResumeLayout(False)
      Me.pn_Right.ResumeLayout(False)
      Me.CMS_Ctrl_Grid.ResumeLayout(False)
      Me.pn_Main.ResumeLayout(False)
      Me.pn_Main.PerformLayout()
      Me.pn_DMNote.ResumeLayout(False)
      Me.pn_DMNoteBottom.ResumeLayout(False)
      Me.pn_DMNoteBottom.PerformLayout()
      Me.Panel2.ResumeLayout(False)
      Me.pn_Comment.ResumeLayout(False)
      Me.pn_Comment.PerformLayout()
      CType(Me.Pic_ExpandBG, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
      Me.CMS_State.ResumeLayout(False)
      Me.CMS_Filter_State.ResumeLayout(False)
      Me.pn_Bottom.ResumeLayout(False)
      Me.pn_Bottom.PerformLayout()
      Me.pn_suggest.ResumeLayout(False)
      Me.pn_suggest.PerformLayout()
      Me.ResumeLayout(False)

   End Sub
End Class
