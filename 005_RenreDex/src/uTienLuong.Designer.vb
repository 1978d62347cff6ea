<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uTienLuong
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uTienLuong))
        Me.GridTL1 = New GridTLQT
        Me.UFormulaBar1 = New uFormulaBar
        Me.SuspendLayout()
        '
        'GridTL1
        '
        Me.GridTL1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridTL1.Location = New System.Drawing.Point(0, 23)
        Me.GridTL1.Name = "GridTL1"
        Me.GridTL1.Size = New System.Drawing.Size(699, 402)
        Me.GridTL1.TabIndex = 1
        '
        'UFormulaBar1
        '
        Me.UFormulaBar1.Address = ""
        Me.UFormulaBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.UFormulaBar1.Formular = ""
        Me.UFormulaBar1.Location = New System.Drawing.Point(0, 0)
        Me.UFormulaBar1.Name = "UFormulaBar1"
        Me.UFormulaBar1.SearchBoxVisible = True
        Me.UFormulaBar1.SearchText = ""
        Me.UFormulaBar1.Size = New System.Drawing.Size(699, 23)
        Me.UFormulaBar1.TabIndex = 0
        '
        'uTienLuong
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GridTL1)
        Me.Controls.Add(Me.UFormulaBar1)
        Me.Name = "uTienLuong"
        Me.Size = New System.Drawing.Size(699, 425)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UFormulaBar1 As uFormulaBar
    Public WithEvents GridTL1 As GridTLQT = New GridTLQT

End Class
