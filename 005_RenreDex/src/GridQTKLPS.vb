' Written for the build (the first commit has no GridQTKLPS): the settlement's sheet of extra (arising) quantities
' (UQTKLPSinh1.GridQTKLPS1 of the settlement editor). In its plainest working form: the shared sheet GridSheetBase
' showing its table (Data, ColWidths), with the template list of GridQTKLHT whose choice (MauQTKLPS) cGiaiDoan saves.
Imports System.Windows.Forms

Public Class GridQTKLPS
    Inherits GridSheetBase

    Friend WithEvents cb_DSBangCuoc As ComboBox

    Public Sub New()
        MyBase.New()
        cb_DSBangCuoc = GridQTKLHT.NewDSMauQT()
        Controls.Add(cb_DSBangCuoc)
    End Sub

    ''' <summary>The chosen template's name; Nothing while none is chosen.</summary>
    Friend ReadOnly Property MauQTKLPS() As String
        Get
            Return CStr(cb_DSBangCuoc.SelectedItem)
        End Get
    End Property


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
