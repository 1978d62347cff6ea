' Written for the build from its callers (clsMenuRenderer, clsToolstripRenderer): the colours of the light
' blue menu style and the rounded frame they draw around a selected item.
Public Class clsColors
    Public Shared clrSubmenuBG As Color = Color.FromArgb(250, 250, 250)
    Public Shared clrMenuBorder As Color = Color.FromArgb(151, 151, 151)
    Public Shared clrImageMarginLine As Color = Color.FromArgb(226, 227, 227)
    Public Shared clrCheckBG As Color = Color.FromArgb(252, 241, 194)
    Public Shared clrSelectedBG_White As Color = Color.FromArgb(241, 248, 251)
    Public Shared clrSelectedBG_Blue As Color = Color.FromArgb(186, 228, 246)
    Public Shared clrSelectedBG_Border As Color = Color.FromArgb(150, 217, 249)
    Public Shared clrSelectedBG_Drop_Border As Color = Color.FromArgb(48, 127, 177)
    Public Shared clrToolstripBtn_Border As Color = Color.FromArgb(60, 127, 177)
    Public Shared clrToolstripBtnGrad_White As Color = Color.FromArgb(234, 246, 253)
    Public Shared clrToolstripBtnGrad_White_Pressed As Color = Color.FromArgb(229, 244, 252)
    Public Shared clrToolstripBtnGrad_Blue_Pressed As Color = Color.FromArgb(124, 177, 204)
    Public Shared clrVerBG_White As Color = Color.FromArgb(255, 255, 255)
    Public Shared clrVerBG_GrayBlue As Color = Color.FromArgb(227, 235, 244)
    Public Shared clrVerBG_Shadow As Color = Color.FromArgb(182, 188, 204)

    ''' <summary>Draws the outline of a rectangle whose corners are arcs of the given radius.</summary>
    Public Shared Sub DrawRoundedRectangle(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal radius As Integer, ByVal color As Color)
        Dim d As Integer = Math.Max(1, radius * 2)
        Using path As New Drawing2D.GraphicsPath(), p As New Pen(color)
            path.AddArc(x, y, d, d, 180, 90)
            path.AddArc(x + width - d, y, d, d, 270, 90)
            path.AddArc(x + width - d, y + height - d, d, d, 0, 90)
            path.AddArc(x, y + height - d, d, d, 90, 90)
            path.CloseFigure()
            g.DrawPath(p, path)
        End Using
    End Sub
End Class
