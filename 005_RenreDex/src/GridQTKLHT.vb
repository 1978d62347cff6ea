' Written for the build (the first commit has no GridQTKLHT): the settlement's sheet of completed quantities
' (UQTKLHThanh1.GridQTKLHT1 of the settlement editor). In its plainest working form: the shared sheet GridSheetBase
' showing its table (Data, ColWidths), with the list of settlement templates (cb_DSBangCuoc) whose choice names the
' template (MauQTKLHT) that cGiaiDoan saves and that mExport_QuyetToan follows (PL08 of Decree 11/2020, else PL03a).
Imports System.Windows.Forms

Public Class GridQTKLHT
    Inherits GridSheetBase

    Friend WithEvents cb_DSBangCuoc As ComboBox

    Public Sub New()
        MyBase.New()
        cb_DSBangCuoc = NewDSMauQT()
        Controls.Add(cb_DSBangCuoc)
    End Sub

    ''' <summary>The chosen template's name; Nothing while none is chosen.</summary>
    Friend ReadOnly Property MauQTKLHT() As String
        Get
            Return CStr(cb_DSBangCuoc.SelectedItem)
        End Get
    End Property

    ''' <summary>The settlement templates (shared with GridQTKLPS).</summary>
    Friend Shared Function NewDSMauQT() As ComboBox
        Dim cb As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        cb.Items.AddRange(New Object() {"Thông tư 09_2016_TT-BTC", "Nghị định 11_2020_NĐ-CP"})
        Return cb
    End Function

    ''' <summary>The template kept with the phase's copy is chosen again when the sheet comes into view.</summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        If Not Visible OrElse SavedData Is Nothing Then Exit Sub
        Dim sh As StringHash = SavedData()
        If sh Is Nothing OrElse Not sh.ContainsKey("TenMau") Then Exit Sub
        Dim i As Integer = cb_DSBangCuoc.Items.IndexOf(sh.Item("TenMau", "", False))
        If i >= 0 Then cb_DSBangCuoc.SelectedIndex = i
    End Sub
End Class
