''' <summary>
''' Written for the build: lays out the small dialogs of the quantities sheet that the first commit
''' names but holds no form for (frmTraLaiDGDM, frmTinhLaiDG, frmResetHeSo, frmComment, ...):
''' their controls top to bottom, then OK and Cancel.
''' </summary>
Friend Module mDialogLayout
    Friend Sub Build(frm As Form, ParamArray ctrls() As Control)
        Dim p As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .Dock = DockStyle.Fill, .Padding = New Padding(8), .AutoSize = True}
        p.Controls.AddRange(ctrls)
        Dim ok As New Button With {.Text = "Đồng ý", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Hủy", .DialogResult = DialogResult.Cancel}
        Dim b As New FlowLayoutPanel With {.FlowDirection = FlowDirection.LeftToRight, .AutoSize = True}
        b.Controls.AddRange(New Control() {ok, cancel})
        p.Controls.Add(b)
        frm.Controls.Add(p)
        frm.AcceptButton = ok
        frm.CancelButton = cancel
        frm.FormBorderStyle = FormBorderStyle.FixedDialog
        frm.StartPosition = FormStartPosition.CenterParent
        frm.MinimizeBox = False
        frm.MaximizeBox = False
        frm.ShowInTaskbar = False
        frm.AutoSize = True
        frm.AutoSizeMode = AutoSizeMode.GrowAndShrink
    End Sub
End Module
