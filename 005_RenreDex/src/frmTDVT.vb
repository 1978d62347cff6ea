' Written for the build (the first commit opens it through AppMain.ShowForms_TDVT and declares it nowhere): the
' material dictionary, in its plainest working form. One page per kind of the master table (AppMain.TDVT):
' materials (VL), labour (NC), machines (M), fuels (NL); each lists code, name, unit and base price, and a name,
' unit or price typed in goes to the table (TDVT.VT_Update), which is saved when the window closes.
Imports System.Windows.Forms

Friend Class frmTDVT
    Inherits Form

    Private Shared ReadOnly Loais() As String = {"VL", "NC", "M", "NL"}
    Private Shared ReadOnly TenLoais() As String = {"Vật liệu", "Nhân công", "Máy thi công", "Nhiên liệu"}
    Private Shared ReadOnly Cots() As String = {"MSVT", "TenVT", "DVTinh", "GiaGoc"}
    Private Shared ReadOnly TenCots() As String = {"Mã vật tư", "Tên vật tư", "Đơn vị", "Giá gốc"}
    Friend WithEvents TabControl1 As New TabControl With {.Dock = DockStyle.Fill}
    Private Changed As Boolean = False

    Public Sub New()
        Text = "Từ điển vật tư"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(760, 520)
        For i As Integer = 0 To Loais.Length - 1
            Dim g As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                            .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
            For c As Integer = 0 To Cots.Length - 1
                g.Columns.Add(Cots(c), TenCots(c))
            Next
            g.Columns(0).ReadOnly = True
            g.Columns(1).FillWeight = 300
            AddHandler g.CellEndEdit, AddressOf Grid_CellEndEdit
            Dim tp As New TabPage(TenLoais(i))
            tp.Controls.Add(g)
            TabControl1.TabPages.Add(tp)
        Next
        Controls.Add(TabControl1)
    End Sub

    ''' <summary>Fills the pages from the master table.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim TDVT = AppMain.TDVT
        For i As Integer = 0 To Loais.Length - 1
            Dim g As DataGridView = CType(TabControl1.TabPages(i).Controls(0), DataGridView)
            g.Rows.Clear()
            If TDVT Is Nothing OrElse TDVT.VTArr Is Nothing Then Continue For
            For Each r As String In TDVT.FilterVT("", Loais(i))
                If r = "" Then Continue For
                Dim vt As New ElriNia.cVatTu(r)
                If vt.MSVT = "" Then Continue For
                g.Rows.Add(vt.MSVT, vt.TenVT, vt.DVTinh, vt.GiaGoc)
            Next
        Next
    End Sub

    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim g As DataGridView = CType(sender, DataGridView)
        If e.RowIndex < 0 OrElse e.ColumnIndex < 1 Then Exit Sub
        Dim msvt As String = BrameNix.Converts.ToStr(g.Rows(e.RowIndex).Cells(0).Value, "")
        Dim v As Object = g.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
        If AppMain.TDVT.VT_Update(msvt, Cots(e.ColumnIndex), BrameNix.Converts.ToStr(v, "")) Then Changed = True
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If Changed Then
            AppMain.TDVT.VTs2VTArr()
            AppMain.TDVT.Save()
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
