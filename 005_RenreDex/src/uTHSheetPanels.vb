' Written for the build (the first commit has none of these): the project's summary pages UTHGiaDuThau1,
' UTHCPXD1 (and, in uTHCPTB.vb, UTHCPTB1) of the main window's UMainContents1 and the settlement's
' UMainContentsQT1, in their plainest working form: the page's sheet (GridXXX1, whose
' MyParent is the page) under the two print switches that cGiaiDoan saves with the sheet's data
' (chk_CoInQuocHieu: print the national heading; chk_CoInChuKy: print the signatures).
Imports System.Windows.Forms

Public Class uTHSheetPanel
    Inherits UserControl

    Friend WithEvents chk_CoInQuocHieu As CheckBox
    Friend WithEvents chk_CoInChuKy As CheckBox
    Protected pn_Top As Panel

    Public Sub New()
        chk_CoInQuocHieu = New CheckBox With {.Text = "In quốc hiệu", .AutoSize = True, .Dock = DockStyle.Left, .Checked = True}
        chk_CoInChuKy = New CheckBox With {.Text = "In chữ ký", .AutoSize = True, .Dock = DockStyle.Left, .Checked = True}
        pn_Top = New Panel With {.Dock = DockStyle.Top, .Height = 24}
        pn_Top.Controls.Add(chk_CoInChuKy)
        pn_Top.Controls.Add(chk_CoInQuocHieu)
    End Sub

    ''' <summary>Puts the page's sheet under the switches.</summary>
    Protected Sub AddSheet(ByVal g As Control)
        g.Dock = DockStyle.Fill
        Controls.Add(g)
        Controls.Add(pn_Top)
    End Sub
End Class

Public Class uTHGiaDuThau
    Inherits uTHSheetPanel
    Friend WithEvents GridTHGiaDuThau1 As GridTHGiaDuThau

    Public Sub New()
        MyBase.New()
        GridTHGiaDuThau1 = New GridTHGiaDuThau With {.MyParent = Me}
        AddSheet(GridTHGiaDuThau1)
    End Sub
End Class

Public Class uTHCPXD
    Inherits uTHSheetPanel
    Friend WithEvents GridTHCPXD1 As GridTHCPXD

    Public Sub New()
        MyBase.New()
        GridTHCPXD1 = New GridTHCPXD With {.MyParent = Me}
        AddSheet(GridTHCPXD1)
    End Sub
End Class
