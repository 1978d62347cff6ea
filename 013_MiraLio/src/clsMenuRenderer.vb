' Custom Windows Forms renderers that repaint menus and tool strips using colors read from
' clsColors, plus a module of cursors loaded from embedded resources. clsMenuRenderer starts from
' the plain ToolStripRenderer and paints the surfaces itself, while clsToolstripRenderer starts
' from the professional renderer and paints over its output. Most overrides call the base method
' first so the custom drawing lands on top of the default painting. The arrow overrides are the
' exception: they set the color before calling the base method. Hover, open-dropdown, checked and
' pressed looks are chosen on each paint call from the item's Selected, Pressed, Checked and
' DropDown.Visible flags.
Imports System.Drawing.Drawing2D


''' <summary>
''' Renderer for menu strips and their dropdowns, giving items black text, a filled image margin,
''' two-line separators and outlined highlight boxes.
''' </summary>
Public Class clsMenuRenderer
    Inherits System.Windows.Forms.ToolStripRenderer

    Public Sub New()
    End Sub

    ' toolstrip item colors:

    Protected Overrides Sub InitializeItem(ByVal item As ToolStripItem)
        ' Called when an item is set up with this renderer, so every item starts with black text
        ' before any paint handler sets it again.
        MyBase.InitializeItem(item)
        item.ForeColor = Color.Black
    End Sub
    Protected Overrides Sub Initialize(ByVal toolStrip As ToolStrip)
        ' Same default as for items, applied to the strip itself so text drawn at strip level is
        ' black.
        MyBase.Initialize(toolStrip)
        toolStrip.ForeColor = Color.Black
    End Sub


    Protected Overrides Sub OnRenderToolStripBackground(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
        MyBase.OnRenderToolStripBackground(e)
    End Sub

    ''' <summary>
    ''' Paints the dropdown frame as well as the margin: the whole strip area, then the margin, then
    ''' the divider line, then the outer border.
    ''' </summary>
    Protected Overrides Sub OnRenderImageMargin(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
        MyBase.OnRenderImageMargin(e)

        Dim leftBorder As New Rectangle(e.AffectedBounds.Width, 3, 1, e.AffectedBounds.Height - 6)
        Dim rightBorder As New Rectangle(e.AffectedBounds.Width + 1, 2, 1, e.AffectedBounds.Height)
        Dim menuBrush As New SolidBrush(clsColors.clrSubmenuBG)
        Dim rect As New Rectangle(0, 0, e.ToolStrip.Width, e.ToolStrip.Height)
        Dim borderPen As New Pen(clsColors.clrMenuBorder)
        Dim borderRect As New Rectangle(0, 1, e.ToolStrip.Width - 1, e.ToolStrip.Height - 2)

        ' The full-strip fill must come first, because the margin fill and the divider line that
        ' follow would be covered if the order were reversed.
        e.Graphics.FillRectangle(menuBrush, rect)
        e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(241, 241, 241)), e.AffectedBounds)
        ' The divider sits at x equal to the margin width, on the margin's right edge, and is
        ' shortened by 3 pixels at the top and about 6 at the bottom.
        e.Graphics.DrawLine(New Pen(clsColors.clrImageMarginLine), e.AffectedBounds.Width, 3, e.AffectedBounds.Width, e.AffectedBounds.Height - 6)
        ' Width and height are reduced by 1 because a one-pixel pen draws on the right and bottom
        ' edge pixels; a 200x100 strip gets a frame from (0,0) to (199,99).
        e.Graphics.DrawRectangle(borderPen, New Rectangle(0, 0, e.ToolStrip.Width - 1, e.ToolStrip.Height - 1))

    End Sub

    ''' <summary>
    ''' The selected and unselected branches differ only in the color of the outer square, so
    ''' hovering a checked item changes just its outline.
    ''' </summary>
    Protected Overrides Sub OnRenderItemCheck(ByVal e As System.Windows.Forms.ToolStripItemImageRenderEventArgs)
        MyBase.OnRenderItemCheck(e)

        If e.Item.Selected Then
            ' The 20x20 square at (3,1) with an 18x18 square at (4,2) inside it leaves a one-pixel
            ' ring in the border color around the check background.
            Dim checkBorderRect As New Rectangle(3, 1, 20, 20)
            Dim checkRect As New Rectangle(4, 2, 18, 18)
            Dim checkBorderBrush As New SolidBrush(clsColors.clrToolstripBtn_Border)
            Dim checkBrush As New SolidBrush(clsColors.clrCheckBG)

            e.Graphics.FillRectangle(checkBorderBrush, checkBorderRect)
            e.Graphics.FillRectangle(checkBrush, checkRect)
            ' The check image is drawn at (5,3), one pixel inside the inner square, and only when
            ' an image is supplied.
            If e.Image IsNot Nothing Then e.Graphics.DrawImage(e.Image, New Point(5, 3))

        Else
            Dim checkBorderRect As New Rectangle(3, 1, 20, 20)
            Dim checkRect As New Rectangle(4, 2, 18, 18)

            Dim checkBorderBrush As New SolidBrush(clsColors.clrSelectedBG_Drop_Border)
            Dim checkBrush As New SolidBrush(clsColors.clrCheckBG)

            e.Graphics.FillRectangle(checkBorderBrush, checkBorderRect)
            e.Graphics.FillRectangle(checkBrush, checkRect)
            If e.Image IsNot Nothing Then e.Graphics.DrawImage(e.Image, New Point(5, 3))

        End If
    End Sub

    ''' <summary>
    ''' Draws two stacked one-pixel lines starting at x=32, past the image margin; for a 150-wide
    ''' separator both run 118 pixels, the margin-line color at y=3 and white at y=4.
    ''' </summary>
    Protected Overrides Sub OnRenderSeparator(ByVal e As System.Windows.Forms.ToolStripSeparatorRenderEventArgs)
        MyBase.OnRenderSeparator(e)

        Dim leftBrush As New SolidBrush(clsColors.clrImageMarginLine)
        Dim rightBrush As New SolidBrush(Color.White)
        Dim leftRect As New Rectangle(32, 3, e.Item.Width - 32, 1)
        Dim rightRect As New Rectangle(32, 4, e.Item.Width - 32, 1)

        e.Graphics.FillRectangle(leftBrush, leftRect)
        e.Graphics.FillRectangle(rightBrush, rightRect)
    End Sub

    Protected Overrides Sub OnRenderArrow(ByVal e As System.Windows.Forms.ToolStripArrowRenderEventArgs)
        ' The base method draws with e.ArrowColor, so the color has to be set before the call;
        ' setting it afterwards would have no effect on this paint.
        e.ArrowColor = Color.Black
        MyBase.OnRenderArrow(e)

    End Sub

    ''' <summary>
    ''' Disabled items get only the base painting; enabled items get one look for hover on the menu
    ''' bar and another for hover inside a dropdown.
    ''' </summary>
    Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        MyBase.OnRenderMenuItemBackground(e)

        If e.Item.Enabled = True Then
            If Not e.Item.IsOnDropDown AndAlso e.Item.Selected Then
                ' For a 100x22 top-level item the fill is (3,2,94,18), the colored outline starts
                ' at (2,1) and the white one at (1,0) with size 96x21, so white frames the colored
                ' outline.
                Dim rect As New Rectangle(3, 2, e.Item.Width - 6, e.Item.Height - 4)
                Dim Sol_brush As New SolidBrush(Color.FromArgb(193, 210, 238))
                Dim brush As New SolidBrush(clsColors.clrToolstripBtn_Border)
                e.Graphics.FillRectangle(Sol_brush, rect)
                clsColors.DrawRoundedRectangle(e.Graphics, rect.Left - 1, rect.Top - 1, rect.Width, rect.Height + 1, 4, clsColors.clrToolstripBtn_Border)
                clsColors.DrawRoundedRectangle(e.Graphics, rect.Left - 2, rect.Top - 2, rect.Width + 2, rect.Height + 3, 4, Color.White)

                e.Item.ForeColor = Color.Black
            ElseIf e.Item.IsOnDropDown AndAlso e.Item.Selected Then 'drop menüde sadece üzerine gelince yaz renginin degismesini sagla
                ' Dropdown rows start the highlight at x=4 instead of 3, and they use a vertical
                ' gradient with a single rounded outline.
                Dim rect As New Rectangle(4, 2, e.Item.Width - 6, e.Item.Height - 4)
                Dim brush As New LinearGradientBrush(rect, clsColors.clrSelectedBG_White, clsColors.clrSelectedBG_Blue, LinearGradientMode.Vertical)
                Dim borderBrush As New SolidBrush(clsColors.clrSelectedBG_Border)

                e.Graphics.FillRectangle(brush, rect)
                clsColors.DrawRoundedRectangle(e.Graphics, rect.Left - 1, rect.Top - 1, rect.Width, rect.Height + 1, 6, clsColors.clrSelectedBG_Border)
                e.Item.ForeColor = Color.Black
            End If

            ' Runs after the hover branches, so a top-level item whose dropdown is open is
            ' repainted with the near-white fill and drop border even while hovered. Requires the
            ' item to be a ToolStripMenuItem, since DirectCast throws for any other type.
            If DirectCast(e.Item, ToolStripMenuItem).DropDown.Visible = True AndAlso Not e.Item.IsOnDropDown Then
                Dim rect As New Rectangle(3, 2, e.Item.Width - 6, e.Item.Height - 4)
                Dim sol_brush As New SolidBrush(Color.FromArgb(251, 251, 247))
                Dim borderBrush As New SolidBrush(clsColors.clrSelectedBG_Drop_Border)
                e.Graphics.FillRectangle(sol_brush, rect)
                clsColors.DrawRoundedRectangle(e.Graphics, rect.Left - 1, rect.Top - 1, rect.Width, rect.Height + 1, 4, clsColors.clrSelectedBG_Drop_Border)
                clsColors.DrawRoundedRectangle(e.Graphics, rect.Left - 2, rect.Top - 2, rect.Width + 2, rect.Height + 3, 4, Color.White)
                e.Item.ForeColor = Color.Black
            End If
        End If
    End Sub

End Class

''' <summary>
''' Renderer for tool strips built on the professional renderer, adding a gradient background, a
''' bottom shadow line and gradient button highlights.
''' </summary>
Public Class clsToolstripRenderer
    Inherits System.Windows.Forms.ToolStripProfessionalRenderer

    Public Sub New()
    End Sub

    Protected Overrides Sub OnRenderToolStripBackground(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
        MyBase.OnRenderToolStripBackground(e)

        ' The gradient covers only e.AffectedBounds, over whatever the professional renderer has
        ' just drawn there.
        Dim b As LinearGradientBrush = New LinearGradientBrush(e.AffectedBounds, clsColors.clrVerBG_White, clsColors.clrVerBG_GrayBlue, LinearGradientMode.Vertical)
        Dim sh As SolidBrush = New SolidBrush(clsColors.clrVerBG_Shadow)
        ' A one-pixel band on the last row (y = Height - 1) across the full width gives the strip
        ' its bottom shadow.
        Dim bottomRect As Rectangle = New Rectangle(0, e.ToolStrip.Height - 1, e.ToolStrip.Width, 1)

        e.Graphics.FillRectangle(b, e.AffectedBounds)
        e.Graphics.FillRectangle(sh, bottomRect)
    End Sub

    Protected Overrides Sub OnRenderImageMargin(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
        MyBase.OnRenderImageMargin(e)

        Dim leftBorder As New Rectangle(e.AffectedBounds.Width, 3, 1, e.AffectedBounds.Height - 6)
        Dim rightBorder As New Rectangle(e.AffectedBounds.Width + 1, 2, 1, e.AffectedBounds.Height)
        Dim menuBrush As New SolidBrush(clsColors.clrSubmenuBG)
        Dim rect As New Rectangle(0, 0, e.ToolStrip.Width, e.ToolStrip.Height)
        Dim borderPen As New Pen(clsColors.clrMenuBorder)
        Dim borderRect As New Rectangle(0, 1, e.ToolStrip.Width - 1, e.ToolStrip.Height - 2)

        e.Graphics.FillRectangle(menuBrush, rect)
        e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(241, 241, 241)), e.AffectedBounds)
        e.Graphics.DrawLine(New Pen(clsColors.clrImageMarginLine), e.AffectedBounds.Width, 3, e.AffectedBounds.Width, e.AffectedBounds.Height - 6)
        e.Graphics.DrawRectangle(borderPen, New Rectangle(0, 0, e.ToolStrip.Width - 1, e.ToolStrip.Height - 1))

    End Sub

    ''' <summary>
    ''' Uses the same check-box geometry and colors as clsMenuRenderer.OnRenderItemCheck.
    ''' </summary>
    Protected Overrides Sub OnRenderItemCheck(ByVal e As System.Windows.Forms.ToolStripItemImageRenderEventArgs)
        MyBase.OnRenderItemCheck(e)

        If e.Item.Selected Then
            Dim checkBorderRect As New Rectangle(3, 1, 20, 20)
            Dim checkRect As New Rectangle(4, 2, 18, 18)
            Dim checkBorderBrush As New SolidBrush(clsColors.clrToolstripBtn_Border)
            Dim checkBrush As New SolidBrush(clsColors.clrCheckBG)

            e.Graphics.FillRectangle(checkBorderBrush, checkBorderRect)
            e.Graphics.FillRectangle(checkBrush, checkRect)
            e.Graphics.DrawImage(e.Image, New Point(5, 3))

        Else
            Dim checkBorderRect As New Rectangle(3, 1, 20, 20)
            Dim checkRect As New Rectangle(4, 2, 18, 18)

            Dim checkBorderBrush As New SolidBrush(clsColors.clrSelectedBG_Drop_Border)
            Dim checkBrush As New SolidBrush(clsColors.clrCheckBG)

            e.Graphics.FillRectangle(checkBorderBrush, checkBorderRect)
            e.Graphics.FillRectangle(checkBrush, checkRect)
            e.Graphics.DrawImage(e.Image, New Point(5, 3))

        End If
    End Sub

    ''' <summary>
    ''' Hover or checked state gets a bordered gradient. The pressed state is painted afterwards, so
    ''' its colors override the hover look while the mouse button is down.
    ''' </summary>
    Protected Overrides Sub OnRenderButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        MyBase.OnRenderButtonBackground(e)

        ' Or, unlike OrElse, evaluates both sides, so the ToolStripButton cast runs even when the
        ' item is selected, and every item reaching here must be a ToolStripButton.
        If e.Item.Selected Or DirectCast(e.Item, ToolStripButton).Checked Then
            Dim borderRect As New Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1)
            ' For a 24x22 button the border fill is 23x21 at (0,0) and the gradient is 22x20 at
            ' (1,1), leaving a one-pixel border line along the top and left edges.
            Dim rect As New Rectangle(1, 1, e.Item.Width - 2, e.Item.Height - 2)
            Dim brush As New LinearGradientBrush(rect, clsColors.clrToolstripBtnGrad_White, Color.FromArgb(129, 192, 224), LinearGradientMode.Vertical)
            Dim borderBrush As New SolidBrush(clsColors.clrToolstripBtn_Border)

            e.Graphics.FillRectangle(borderBrush, borderRect)
            e.Graphics.FillRectangle(brush, rect)
        End If

        If e.Item.Pressed Then
            Dim borderRect As New Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1)
            Dim rect As New Rectangle(1, 1, e.Item.Width - 2, e.Item.Height - 2)
            Dim brush As New LinearGradientBrush(rect, clsColors.clrToolstripBtnGrad_White_Pressed, clsColors.clrToolstripBtnGrad_Blue_Pressed, LinearGradientMode.Vertical)
            Dim borderBrush As New SolidBrush(clsColors.clrToolstripBtn_Border)

            e.Graphics.FillRectangle(borderBrush, borderRect)
            e.Graphics.FillRectangle(brush, rect)
        End If
    End Sub

    Protected Overrides Sub OnRenderArrow(ByVal e As System.Windows.Forms.ToolStripArrowRenderEventArgs)
        e.ArrowColor = Color.Black
        MyBase.OnRenderArrow(e)

    End Sub

    ''' <summary>
    ''' Follows the clsMenuRenderer version, but without the rounded outlines on the top-level hover
    ''' and open-dropdown states, which get a flat fill only.
    ''' </summary>
    Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        MyBase.OnRenderMenuItemBackground(e)

        If e.Item.Enabled = True Then
            If Not e.Item.IsOnDropDown AndAlso e.Item.Selected Then
                Dim rect As New Rectangle(3, 2, e.Item.Width - 6, e.Item.Height - 4)
                Dim Sol_brush As New SolidBrush(Color.FromArgb(193, 210, 238))
                Dim brush As New SolidBrush(clsColors.clrToolstripBtn_Border)
                e.Graphics.FillRectangle(Sol_brush, rect)
                e.Item.ForeColor = Color.Black
            ElseIf e.Item.IsOnDropDown AndAlso e.Item.Selected Then
                Dim rect As New Rectangle(4, 2, e.Item.Width - 6, e.Item.Height - 4)
                Dim brush As New LinearGradientBrush(rect, clsColors.clrSelectedBG_White, clsColors.clrSelectedBG_Blue, LinearGradientMode.Vertical)
                Dim borderBrush As New SolidBrush(clsColors.clrSelectedBG_Border)

                e.Graphics.FillRectangle(brush, rect)
                clsColors.DrawRoundedRectangle(e.Graphics, rect.Left - 1, rect.Top - 1, rect.Width, rect.Height + 1, 6, clsColors.clrSelectedBG_Border)
                e.Item.ForeColor = Color.Black
                ' Draws an outline in the item's own back color around the highlight; for a 100x22
                ' item the rectangle is (2,0) with size 96x21.
                e.Graphics.DrawRectangle(New Pen(e.Item.BackColor), New Rectangle(2, 0, rect.Width + 2, rect.Height + 3))
            End If

            ' Drawn last, so an open dropdown's flat near-white fill replaces the top-level hover
            ' fill painted just above.
            If DirectCast(e.Item, ToolStripMenuItem).DropDown.Visible = True AndAlso Not e.Item.IsOnDropDown Then
                Dim rect As New Rectangle(3, 2, e.Item.Width - 6, e.Item.Height - 4)
                Dim sol_brush As New SolidBrush(Color.FromArgb(251, 251, 247))
                Dim borderBrush As New SolidBrush(clsColors.clrSelectedBG_Drop_Border)
                e.Graphics.FillRectangle(sol_brush, rect)
                e.Item.ForeColor = Color.Black
            End If
        End If
    End Sub

End Class

Namespace Skins.Cursors
''' <summary>
''' Each cursor is built once, when the module is first used, by wrapping a resource byte array in a
''' MemoryStream and passing it to the Cursor constructor.
''' </summary>
Public Module mCursors

    Public Cursor_HO_SIZEB As Cursor = New Cursor(New IO.MemoryStream(My.Resources.brivotec_HO_SIZEB))
    Public Cursor_VE_SIZEB As Cursor = New Cursor(New IO.MemoryStream(My.Resources.brivotec_VE_SIZEB))
    Public Cursor_ZOOM_PrintPreview As Cursor = New Cursor(New IO.MemoryStream(My.Resources.brivotec_MAGNIFY))
    Public Cursor_Cross As Cursor = New Cursor(New IO.MemoryStream(My.Resources.brivotec_CROSS))
    Public Cursor_Down As Cursor = New Cursor(New IO.MemoryStream(My.Resources.brivotec_DOWN))

End Module
End Namespace
