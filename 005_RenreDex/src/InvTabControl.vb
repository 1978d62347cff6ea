' Written for the build (the first commit has no InvTabControl): the tab strip of the item editor's screens
' (UMay1.InvTabControl1, UDuThau1.InvTabControl1), in its plainest working form: a TabControl on which the sheets
' select a tab by its name (SelectedTabName) and then redraw the strip (DrawTabs).
Imports System.Windows.Forms

Public Class InvTabControl
    Inherits TabControl

    ''' <summary>Selects the tab of that name: the page named Tab_ and the name (Tab_GiaM for GiaM), as the screens
    ''' name their pages and fill them (FillData); an unknown name leaves the selection.</summary>
    Public WriteOnly Property SelectedTabName As String
        Set(ByVal value As String)
            If TabPages.ContainsKey("Tab_" & value) Then SelectedTab = TabPages("Tab_" & value)
        End Set
    End Property

    ''' <summary>Redraws the tab strip.</summary>
    Public Sub DrawTabs()
        Invalidate()
    End Sub
End Class
