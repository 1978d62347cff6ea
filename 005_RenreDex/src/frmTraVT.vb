' Written for the build (the first commit has no frmTraVT): the "find a material" dialog of the price sheets, in
' its plainest working form. It lists the materials of the master table (Zendaria's TDVT) of the type LoaiHP
' (VL, NC, M, NL) whose row holds the typed words (ChuoiTimKiem); OK (cmd_Chon) hands the chosen one back as
' ChuoiVTChon. opt_Insert / opt_ThayThe tell whether the caller inserts it or replaces the current row with it.
Imports System.Windows.Forms

Public Class frmTraVT
    Inherits Form

    Friend ChuoiTimKiem As String = ""
    Friend LoaiHP As String = ""
    Friend ChuoiVTChon As ElriNia.cVatTu
    Friend opt_Insert As New RadioButton With {.Text = "Chèn", .Checked = True}
    Friend opt_ThayThe As New RadioButton With {.Text = "Thay thế"}
    Private WithEvents txt_Tim As New TextBox
    Private lst As New ListBox
    Private WithEvents cmd_Chon As New Button With {.Text = "Chọn"}

    Public Sub New()
        Text = "Tra vật tư"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(520, 400)
        txt_Tim.SetBounds(8, 8, 504, 22)
        lst.SetBounds(8, 36, 504, 320)
        opt_Insert.SetBounds(8, 366, 80, 24)
        opt_ThayThe.SetBounds(96, 366, 90, 24)
        cmd_Chon.SetBounds(432, 364, 80, 28)
        Controls.AddRange(New Control() {txt_Tim, lst, opt_Insert, opt_ThayThe, cmd_Chon})
        AcceptButton = cmd_Chon
        AddHandler lst.DoubleClick, AddressOf cmd_Chon_Click
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        txt_Tim.Text = ChuoiTimKiem
        LocVT()
    End Sub

    Private Sub LocVT()
        lst.Items.Clear()
        If AppMain.TDVT Is Nothing Then Exit Sub
        ' The master table is read from PathData\TDVT.edb on first use, as the material dictionary reads it.
        If AppMain.TDVT.VTArr Is Nothing Then AppMain.TDVT.Load(ZentaLio.PathData() & "TDVT.edb")
        Dim rows() As String = AppMain.TDVT.FilterVT(txt_Tim.Text, LoaiHP)
        If rows Is Nothing Then Exit Sub
        For Each r As String In rows
            lst.Items.Add(r.Replace(BrameNix.ConstDefinition.sp_iDataRow, " | "))
        Next
    End Sub

    Private Sub txt_Tim_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txt_Tim.TextChanged
        ChuoiTimKiem = txt_Tim.Text
        LocVT()
    End Sub

    Friend Sub cmd_Chon_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_Chon.Click
        If lst.SelectedItem Is Nothing Then Exit Sub
        ' A row starts with its state, then the code.
        Dim msvt As String = Split(CStr(lst.SelectedItem), " | ")(1).Trim
        ChuoiVTChon = AppMain.TDVT.VatTu(msvt)
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
