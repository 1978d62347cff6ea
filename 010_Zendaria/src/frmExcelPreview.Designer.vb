<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExcelPreview
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.FormulaBar = New SpreadsheetGear.Windows.Forms.FormulaBar()
        Me.WBV = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 452)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(850, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'FormulaBar
        '
        Me.FormulaBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.FormulaBar.Location = New System.Drawing.Point(0, 0)
        Me.FormulaBar.Name = "FormulaBar"
        Me.FormulaBar.Size = New System.Drawing.Size(850, 27)
        Me.FormulaBar.TabIndex = 1
        Me.FormulaBar.TabStop = False
        '
        'WBV
        '
        Me.WBV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WBV.Location = New System.Drawing.Point(0, 27)
        Me.WBV.Name = "WBV"
        Me.WBV.Size = New System.Drawing.Size(850, 425)
        Me.WBV.TabIndex = 2
        '
        'frmExcelPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(850, 474)
        Me.Controls.Add(Me.WBV)
        Me.Controls.Add(Me.FormulaBar)
        Me.Controls.Add(Me.StatusStrip1)
        Me.MinimizeBox = False
        Me.Name = "frmExcelPreview"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Excel Viewer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Private WithEvents FormulaBar As SpreadsheetGear.Windows.Forms.FormulaBar
    Private WithEvents WBV As SpreadsheetGear.Windows.Forms.WorkbookView
End Class
