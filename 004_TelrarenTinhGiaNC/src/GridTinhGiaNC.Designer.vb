<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GridTinhGiaNC
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FormulaBar1 = New SpreadsheetGear.Windows.Forms.FormulaBar
        Me.WBV = New SpreadsheetGear.Windows.Forms.WorkbookView
        Me.pn_ToolBar = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'FormulaBar1
        '
        Me.FormulaBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FormulaBar1.Location = New System.Drawing.Point(0, 0)
        Me.FormulaBar1.Name = "FormulaBar1"
        Me.FormulaBar1.Size = New System.Drawing.Size(809, 31)
        Me.FormulaBar1.TabIndex = 0
        '
        'WBV
        '
        Me.WBV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WBV.Location = New System.Drawing.Point(0, 31)
        Me.WBV.Name = "WBV"
        Me.WBV.Size = New System.Drawing.Size(809, 388)
        Me.WBV.TabIndex = 1
        '
        'pn_ToolBar
        '
        Me.pn_ToolBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_ToolBar.Location = New System.Drawing.Point(0, 419)
        Me.pn_ToolBar.Name = "pn_ToolBar"
        Me.pn_ToolBar.Size = New System.Drawing.Size(809, 31)
        Me.pn_ToolBar.TabIndex = 2
        '
        'GridTinhGiaNC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.WBV)
        Me.Controls.Add(Me.FormulaBar1)
        Me.Controls.Add(Me.pn_ToolBar)
        Me.Name = "GridTinhGiaNC"
        Me.Size = New System.Drawing.Size(809, 450)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents FormulaBar1 As SpreadsheetGear.Windows.Forms.FormulaBar
    Public WithEvents WBV As SpreadsheetGear.Windows.Forms.WorkbookView
    Public WithEvents pn_ToolBar As System.Windows.Forms.Panel

End Class
