' Written for the build from its caller (GridTLQT.New): a control whose font family is not installed here takes
' the system's default family, at the same size and style, and so do the controls it holds.
Partial Public Module mSystem
    Public Sub Changed_UI_Fonts_IfNeed(ByVal Ctrl As Control)
        If Ctrl Is Nothing Then Exit Sub
        Dim Fonts() As String = FontsSystemList()
        If Fonts Is Nothing Then Exit Sub
        If Array.IndexOf(Fonts, Ctrl.Font.Name) < 0 Then Ctrl.Font = New Font(SystemFonts.DefaultFont.FontFamily, Ctrl.Font.Size, Ctrl.Font.Style)
        For Each c As Control In Ctrl.Controls
            Changed_UI_Fonts_IfNeed(c)
        Next
    End Sub
End Module
