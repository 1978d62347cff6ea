''' <summary>
''' Written for the build from its callers (uToolBar.cmd_ThamTra_Click, GridTLThamTra.MyForm): the
''' review window. Quantities are pasted into the sheet; "Thẩm tra" checks them against the unit
''' prices (GridTLThamTra.ThamTra), ProgressBar1 showing the progress.
''' </summary>
Friend Class frmThamTra
    Inherits System.Windows.Forms.Form

    Friend WithEvents UTienLuongThamTra1 As New uTienLuongThamTra With {.Dock = DockStyle.Fill}
    Friend WithEvents ProgressBar1 As New ProgressBar With {.Dock = DockStyle.Bottom, .Height = 16, .Visible = False}
    Friend WithEvents ToolStrip1 As New ToolStrip
    Friend WithEvents cmd_ThamTra As New ToolStripButton("Thẩm tra")
    Friend WithEvents cmd_Clear As New ToolStripButton("Xóa kết quả thẩm tra")

    Public Sub New()
        Me.Text = "Thẩm tra"
        Me.Size = New Size(1000, 640)
        Me.StartPosition = FormStartPosition.CenterParent
        ToolStrip1.Items.AddRange(New ToolStripItem() {cmd_ThamTra, cmd_Clear})
        Me.Controls.Add(UTienLuongThamTra1)
        Me.Controls.Add(ProgressBar1)
        Me.Controls.Add(ToolStrip1)
        UTienLuongThamTra1.GridTL1.MyForm = Me
    End Sub

    Private Sub frmThamTra_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        With UTienLuongThamTra1.GridTL1
            .InitScrollBar(-1)
            .GotoCell(5, 2)
        End With
    End Sub

    Private Sub cmd_ThamTra_Click(sender As Object, e As EventArgs) Handles cmd_ThamTra.Click
        UTienLuongThamTra1.GridTL1.ThamTra()
    End Sub

    Private Sub cmd_Clear_Click(sender As Object, e As EventArgs) Handles cmd_Clear.Click
        UTienLuongThamTra1.GridTL1.ThamTra_Clear()
        UTienLuongThamTra1.GridTL1.Draw()
    End Sub
End Class
