' Written for the build (the first commit has no GridChietTinh): the item editor's unit price breakdown page
' (UDuThau1.GridChietTinh1), which hosts the breakdown table in use (BangChietTinh, a cBaseChietTinh such as
' cChietTinhDoc or cChietTinhTheoTHKPHM); the exports swap the table with setBangChietTinh and put the old one back,
' the print prChietTinhDoc_Chuan and cGiaiDoan read its data and settings. The page, shown, fills the item's table.
Imports System.Windows.Forms

Public Class GridChietTinh
    Inherits UserControl

    Private _BangChietTinh As cBaseChietTinh

    Friend ReadOnly Property BangChietTinh() As cBaseChietTinh
        Get
            Return _BangChietTinh
        End Get
    End Property

    ''' <summary>Makes the table the one in use and shows its sheet (its Pic_Main and scroll bars) on the page.</summary>
    Friend WriteOnly Property setBangChietTinh() As cBaseChietTinh
        Set(ByVal value As cBaseChietTinh)
            Controls.Clear()
            _BangChietTinh = value
            If value Is Nothing Then Exit Property
            value.Pic_Main.Dock = DockStyle.Fill : value.VScrollBar1.Dock = DockStyle.Right : value.HScrollBar1.Dock = DockStyle.Bottom
            Controls.AddRange(New Control() {value.Pic_Main, value.VScrollBar1, value.HScrollBar1})
            value.Draw()
        End Set
    End Property

    ''' <summary>
    ''' Coming into view (and before the item keeps it, cGiaiDoan.GridData_ChietTinh), the page shows the breakdown of
    ''' the item on screen: a table of the type the item keeps (GridData_ChietTinh "BangChietTinh"; cChietTinhDoc when
    ''' none), set up as the exports set it up and filled (FillData takes the item's cost coefficients, MauTHKPHM.HeSo,
    ''' as the exports give them).
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Visible Then FillData()
    End Sub

    Friend Sub FillData()
        If AppMain.DA Is Nothing OrElse AppMain.CurentHM Is Nothing Then Exit Sub
        Dim sh = AppMain.CurentHM.GridData_ChietTinh
        Dim Kieu As String = sh.Item("BangChietTinh", "", False)
        Dim Bang As cBaseChietTinh = If(Kieu = "", Nothing, TryCast(GetType(cBaseChietTinh).Assembly.CreateInstance(Kieu), cBaseChietTinh))
        If Bang Is Nothing Then Bang = New cChietTinhDoc()
        With Bang
            .MeLoadOK = True
            .InitTieuDeCot()
            .CoPhanTichBuGia = Converts.ToBool(sh.Item("CoPhanTichBuGia", "", False), True)
            .NhanHeSoTruocBuGia = Converts.ToBool(sh.Item("NhanHeSoTruocBuGiaCM", "", False), False)
            .HienMSVT = Converts.ToBool(sh.Item("HienMSVT", "", False), False)
            .FillData()
        End With
        setBangChietTinh = Bang
    End Sub
End Class
