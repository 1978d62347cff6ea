' Written for the build (the first commit has no uMainContents): the main area of Form1, in its plainest working
' form, from what Form1 and the sheets call on it. TabControl1 holds one page per kind of tree node (Form1's
' ULeftPanel1_NodeMouseClick picks the page): 0 project, 1 item editor (UHMEditor1), 2 bid price summary (UTHGiaDuThau1),
' 3 construction cost summary (UTHCPXD1), 4 equipment cost summary (UTHCPTB1), 5 shared item costs (UCPHMChung1),
' 6 package price, 7 cost summary (UTHKP1), 8 cover (the program holds no sheet for 6 and 8: they stay empty).
' The page tabs are not shown: the tree chooses the page.
Imports System.Windows.Forms

Public Class uMainContents
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents UHMEditor1 As uHMEditor
    Friend WithEvents UTHKP1 As uTHKP
    Friend WithEvents UCPHMChung1 As uCPHMChung
    Friend WithEvents UTHGiaDuThau1 As New uTHGiaDuThau With {.Dock = DockStyle.Fill}
    Friend WithEvents UTHCPXD1 As New uTHCPXD With {.Dock = DockStyle.Fill}
    Friend WithEvents UTHCPTB1 As New uTHCPTB With {.Dock = DockStyle.Fill}

    Public Sub New()
        TabControl1 = New TabControl With {.Dock = DockStyle.Fill, .Appearance = TabAppearance.FlatButtons, .ItemSize = New Drawing.Size(0, 1), .SizeMode = TabSizeMode.Fixed}
        For i As Integer = 0 To 8
            TabControl1.TabPages.Add(New TabPage With {.Name = "TabPage" & i})
        Next
        UHMEditor1 = New uHMEditor With {.Dock = DockStyle.Fill}
        UCPHMChung1 = New uCPHMChung With {.Dock = DockStyle.Fill}
        UTHKP1 = New uTHKP With {.Dock = DockStyle.Fill}
        TabControl1.TabPages(1).Controls.Add(UHMEditor1)
        TabControl1.TabPages(2).Controls.Add(UTHGiaDuThau1)
        TabControl1.TabPages(3).Controls.Add(UTHCPXD1)
        TabControl1.TabPages(4).Controls.Add(UTHCPTB1)
        TabControl1.TabPages(5).Controls.Add(UCPHMChung1)
        TabControl1.TabPages(7).Controls.Add(UTHKP1)
        Controls.Add(TabControl1)
        AppMain.MyHMEditor = UHMEditor1
    End Sub

    ''' <summary>Lays the item editor out again for the new size (Form1 calls it once the start-up project is shown).</summary>
    Friend Sub uMainContents_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        If UHMEditor1 IsNot Nothing Then UHMEditor1.PerformLayout()
    End Sub
End Class
