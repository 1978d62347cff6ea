' Written for the build (the first commit has none of these): the settlement window FrmQuyetToan, reached through
' its one instance (getInstance) by cGiaiDoan (which keeps the sheets only this window holds from it while it is open), the
' settlement export and the settlement sheets, in its plainest working form: the contents UMainContentsQT1 with the
' phase editor UGDEditor1 (quantities, materials, labour, machines, unit prices, material analysis, completed and
' extra quantities) and the project summaries (tender price, construction costs, equipment costs, cost summary).
' The plain sheets of the phase and the summaries show the copies the phase keeps of them (SavedData).
Imports System.Windows.Forms

Public Class FrmQuyetToan
    Inherits Form

    Private Shared _Instance As FrmQuyetToan
    Friend WithEvents UMainContentsQT1 As uMainContentsQT

    ''' <summary>The settlement window (made on first use, again after it was closed).</summary>
    Friend Shared Function getInstance() As FrmQuyetToan
        If _Instance Is Nothing OrElse _Instance.IsDisposed Then _Instance = New FrmQuyetToan
        Return _Instance
    End Function

    Public Sub New()
        Text = "Quyết toán"
        Size = New Size(1100, 700)
        UMainContentsQT1 = New uMainContentsQT With {.Dock = DockStyle.Fill}
        Controls.Add(UMainContentsQT1)
    End Sub
End Class

''' <summary>The settlement's pages: the phase editor and the project summaries.</summary>
Public Class uMainContentsQT
    Inherits UserControl

    Friend WithEvents TabControl_Content As New TabControl With {.Dock = DockStyle.Fill}
    Friend WithEvents UGDEditor1 As New uGDEditor With {.Dock = DockStyle.Fill}
    Friend WithEvents UTHGiaDuThau1 As New uTHGiaDuThau With {.Dock = DockStyle.Fill}
    Friend WithEvents UTHCPXD1 As New uTHCPXD With {.Dock = DockStyle.Fill}
    Friend WithEvents UTHCPTB1 As New uTHCPTB With {.Dock = DockStyle.Fill}
    Friend WithEvents UTHKP1 As New uTHKP With {.Dock = DockStyle.Fill}

    Public Sub New()
        AddPage(TabControl_Content, "Giai đoạn", UGDEditor1)
        AddPage(TabControl_Content, "Tổng hợp giá dự thầu", UTHGiaDuThau1)
        AddPage(TabControl_Content, "Tổng hợp chi phí xây dựng", UTHCPXD1)
        AddPage(TabControl_Content, "Tổng hợp chi phí thiết bị", UTHCPTB1)
        AddPage(TabControl_Content, "Tổng hợp kinh phí", UTHKP1)
        UTHGiaDuThau1.GridTHGiaDuThau1.SavedData = Function() If(MyGD Is Nothing, Nothing, MyGD.GridData_THGiaDuThau)
        UTHCPXD1.GridTHCPXD1.SavedData = Function() If(MyGD Is Nothing, Nothing, MyGD.GridData_THCPXD)
        Controls.Add(TabControl_Content)
    End Sub

    ''' <summary>Adds a tab holding one control (shared by the settlement's pages).</summary>
    Friend Shared Sub AddPage(ByVal Tabs As TabControl, ByVal Title As String, ByVal c As Control)
        Dim tp As New TabPage(Title)
        c.Dock = DockStyle.Fill
        tp.Controls.Add(c)
        Tabs.TabPages.Add(tp)
    End Sub
End Class

''' <summary>The phase editor: one tab for each part of the phase.</summary>
Public Class uGDEditor
    Inherits UserControl

    Friend WithEvents TabControl_Content As New TabControl With {.Dock = DockStyle.Fill}
    Friend WithEvents UTienLuong1 As New uTienLuongQT
    Friend WithEvents UVatLieu1 As New uVatLieuQT
    Friend WithEvents UNhanCong1 As New uNhanCongQT
    Friend WithEvents UMay1 As New uMayQT
    Friend WithEvents UDuThau1 As New uDuThauQT
    Friend WithEvents UPTVT1 As New uPTVTQT
    Friend WithEvents UQTKLHThanh1 As New uQTKLHThanh
    Friend WithEvents UQTKLPSinh1 As New uQTKLPSinh

    Public Sub New()
        UMay1.AddTHSheets()
        uMainContentsQT.AddPage(TabControl_Content, "Tiên lượng", UTienLuong1)
        uMainContentsQT.AddPage(TabControl_Content, "Vật liệu", UVatLieu1)
        uMainContentsQT.AddPage(TabControl_Content, "Nhân công", UNhanCong1)
        uMainContentsQT.AddPage(TabControl_Content, "Máy thi công", UMay1)
        uMainContentsQT.AddPage(TabControl_Content, "Đơn giá", UDuThau1)
        uMainContentsQT.AddPage(TabControl_Content, "Phân tích vật tư", UPTVT1)
        uMainContentsQT.AddPage(TabControl_Content, "KL hoàn thành", UQTKLHThanh1)
        uMainContentsQT.AddPage(TabControl_Content, "KL phát sinh", UQTKLPSinh1)
        Controls.Add(TabControl_Content)
    End Sub
End Class

''' <summary>The phase's quantities sheet under its formula bar.</summary>
Public Class uTienLuongQT
    Inherits UserControl

    Friend WithEvents GridTL1 As New GridTLQT With {.Dock = DockStyle.Fill}
    Friend WithEvents UFormulaBar1 As New MiraLio.uFormulaBar With {.Dock = DockStyle.Top}

    Public Sub New()
        Controls.Add(GridTL1)
        Controls.Add(UFormulaBar1)
    End Sub
End Class

''' <summary>The phase's unit prices: breakdown, unit price summary, the summary in its second layout.</summary>
Public Class uDuThauQT
    Inherits UserControl

    Friend WithEvents InvTabControl1 As New TabControl With {.Dock = DockStyle.Fill, .Alignment = TabAlignment.Bottom}
    Friend WithEvents GridChietTinh1 As New GridChietTinhQT
    Friend WithEvents GridDGTH1 As New GridDGTH
    Friend WithEvents GridDGTH991 As New GridDGTH99

    Public Sub New()
        uMainContentsQT.AddPage(InvTabControl1, "Chiết tính", GridChietTinh1)
        uMainContentsQT.AddPage(InvTabControl1, "Đơn giá tổng hợp", GridDGTH1)
        uMainContentsQT.AddPage(InvTabControl1, "Đơn giá tổng hợp (2)", GridDGTH991)
        GridDGTH1.SavedData = Function() If(MyGD Is Nothing, Nothing, MyGD.GridData_DGTH)
        GridDGTH991.SavedData = Function() If(MyGD Is Nothing, Nothing, MyGD.GridData_DGTH99)
        Controls.Add(InvTabControl1)
    End Sub
End Class

''' <summary>The phase's material analysis.</summary>
Public Class uPTVTQT
    Inherits UserControl
    Friend WithEvents GridPTVT1 As New GridPTVTQT With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(GridPTVT1)
    End Sub
End Class

''' <summary>The phase's completed quantities.</summary>
Public Class uQTKLHThanh
    Inherits UserControl
    Friend WithEvents GridQTKLHT1 As New GridQTKLHT With {.Dock = DockStyle.Fill}

    Public Sub New()
        GridQTKLHT1.SavedData = Function() If(MyGD Is Nothing, Nothing, MyGD.GridData_QTKLHT)
        Controls.Add(GridQTKLHT1)
    End Sub
End Class

''' <summary>The phase's extra (arising) quantities.</summary>
Public Class uQTKLPSinh
    Inherits UserControl
    Friend WithEvents GridQTKLPS1 As New GridQTKLPS With {.Dock = DockStyle.Fill}

    Public Sub New()
        GridQTKLPS1.SavedData = Function() If(MyGD Is Nothing, Nothing, MyGD.GridData_QTKLPS)
        Controls.Add(GridQTKLPS1)
    End Sub
End Class
