' Written for the build (the first commit has no norms panel): the norms window under the quantities sheet
' (uTienLuong.pnDinhMuc), in its plainest working form, from what Form1 calls on it: DockingMode, OldHeight,
' cmd_DockingMode_MouseDown (Form1's menu "show/hide the norms window" sets the mode opposite to the wanted one
' and presses the button) and GridDM1.Draw.
Imports System.Windows.Forms

Public Class uDinhMucPanel
    Inherits UserControl

    Friend WithEvents cmd_DockingMode As Button
    Friend WithEvents GridDM1 As GridDM
    ''' <summary>Height of the open panel, given back when it is docked again.</summary>
    Friend OldHeight As Integer = 80
    Private _DockingMode As BrameNix.mEnums.DockingModeEnum = BrameNix.mEnums.DockingModeEnum.Fix

    Public Sub New()
        cmd_DockingMode = New Button With {.Dock = DockStyle.Top, .Height = 20, .Text = "Định mức", .FlatStyle = FlatStyle.Flat}
        GridDM1 = New GridDM With {.Dock = DockStyle.Fill}
        Controls.Add(GridDM1)
        Controls.Add(cmd_DockingMode)
        Height = OldHeight
    End Sub

    Friend Property DockingMode() As BrameNix.mEnums.DockingModeEnum
        Get
            Return _DockingMode
        End Get
        Set(ByVal value As BrameNix.mEnums.DockingModeEnum)
            _DockingMode = value
        End Set
    End Property

    ''' <summary>The panel's button: a docked panel folds to its button, a folded one opens at OldHeight.</summary>
    Friend Sub cmd_DockingMode_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles cmd_DockingMode.MouseDown
        If _DockingMode = BrameNix.mEnums.DockingModeEnum.Fix Then
            _DockingMode = BrameNix.mEnums.DockingModeEnum.AutoHide
            If Height > cmd_DockingMode.Height Then OldHeight = Height
            Height = cmd_DockingMode.Height
        Else
            _DockingMode = BrameNix.mEnums.DockingModeEnum.Fix
            Height = OldHeight
            GridDM1.Draw()
        End If
    End Sub
End Class

''' <summary>The norms of the work selected in the quantities sheet: its materials, labour and machines.</summary>
Public Class GridDM
    Inherits ListView

    Public Sub New()
        View = View.Details
        FullRowSelect = True
        Columns.Add("Loại", 60)
        Columns.Add("Mã hiệu", 90)
        Columns.Add("Tên vật tư", 260)
        Columns.Add("Đơn vị", 60)
        Columns.Add("Định mức", 90, HorizontalAlignment.Right)
    End Sub

    Friend Sub Draw()
        Items.Clear()
        Try
            If AppMain.CurentHM Is Nothing OrElse AppMain.MyHMEditor Is Nothing Then Return
            Dim r As MiraLio.WelroVan.Range = AppMain.MyHMEditor.UTienLuong1.GridTL1.RangeSelected
            If r Is Nothing Then Return
            Dim dr As DataRow = AppMain.CurentHM.TLData(r.RowIndex)
            If dr Is Nothing OrElse IsDBNull(dr(31)) Then Return
            Dim HPCV As New cHPCV(CStr(dr(31)))
            AddHPs("VL", HPCV.VatLieuCs)
            AddHPs("VL phụ", HPCV.VatLieuPs)
            AddHPs("NC", HPCV.NhanCongs)
            AddHPs("Máy", HPCV.Mays)
        Catch ex As Exception
            mEEr.Report(ex, "GridDM.Draw")
        End Try
    End Sub

    Private Sub AddHPs(ByVal Loai As String, ByVal HPs() As ElriNia.cHP)
        If HPs Is Nothing Then Return
        For Each hp As ElriNia.cHP In HPs
            Items.Add(New ListViewItem(New String() {Loai, hp.MSVT, hp.TenVT, hp.DVTinh, FormatDouble(hp.KL, 4, False, True)}))
        Next
    End Sub
End Class
