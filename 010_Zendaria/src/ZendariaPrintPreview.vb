' A user control that shows one print-preview page in pic_Main, inside the scrolling panel
' pn_Main, and switches between a fitted view and a full-size view. In the fitted view the page is
' scaled to the panel. In the full-size view it is drawn at PageWidth x PageHeight and the panel
' scrolls. The late-bound renderer in prPage holds the page count and index, and page size comes
' from mZendariaPrint.PrintSettings. VScrollBar1 mirrors the page index and raises
' PageIndexChanged, while clicks on the page go through FitPage to toggle the view. Lock flags
' stop the scroll-bar and resize handlers from re-entering while the code itself sets the bar or
' lays out controls.
Imports Zendaria.Zendaria.ZendariaPrint
Imports MiraLio.Skins.Cursors

Friend Class ZendariaPrintPreview

    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' True while the page is scaled to the panel. Mouse-wheel paging and refitting on resize act
    ''' only when this is true, and FitPage sets it at the end of every layout.
    ''' </summary>
    Friend Fitted As Boolean = True
    ''' <summary>
    ''' Gap in pixels between the panel edges and the page in the fitted view, also used as
    ''' pn_ScrollArea's top offset.
    ''' </summary>
    Private mT As Integer = 4
    ''' <summary>
    ''' Pointer position inside pic_Main at mouse-down during a margin drag. pic_Main_MouseUp
    ''' subtracts its Y to get the drag distance.
    ''' </summary>
    Private MDPoint As New Point '<<放在FitPage之前，FitPage才会触发Zoom的mouseMove/...
    ''' <summary>
    ''' While true, VScrollBar1_ValueChanged ignores changes, so resetting the bar from code neither
    ''' writes back to prPage nor raises PageIndexChanged.
    ''' </summary>
    Public Lock_VScrollBar1_ValueChanged As Boolean = False
    ''' <summary>
    ''' Set during FitPage so that SizeChanged events caused by its own layout do not call DoFitPage
    ''' again.
    ''' </summary>
    Private Lock_pn_Main_SizeChanged As Boolean = False

#Region "  Declare....  "
#Region "  Control Declare....  "
    Public Property Myparent As frmPrintPreview

    Private _prPage As Object
    ''' <summary>
    ''' Holds a late-bound renderer whose PageCount and PageIndex are read and written by name.
    ''' Setting it caches the page size from PrintSettings, or zero for Nothing, which makes
    ''' DoFitPage return without laying out.
    ''' </summary>
    Public Property prPage() As Object
        Get
            Return _prPage
        End Get
        Set(ByVal value As Object) 'SpreadsheetGear.Drawing.Rendering.PageRenderer
            _prPage = value

            If value Is Nothing Then
                PageWidth = 0 : PageHeight = 0
            Else
                PageWidth = mZendariaPrint.PrintSettings.PageWidth
                PageHeight = mZendariaPrint.PrintSettings.PageHeight
            End If
        End Set
    End Property

    Private MeLoadOK As Boolean = False
#End Region
    Private PageWidth As Integer = 0, PageHeight As Integer = 0
#End Region
#Region "           Page MArgin   "
    ''' <summary>
    ''' Returns the key of the first rectangle in PrintSettings.MarginButtonRecs that contains p, or
    ''' "" when there is none, the table is empty or Nothing, or an error occurs. Hashtable key
    ''' order is unspecified, so overlapping rectangles have no defined winner.
    ''' </summary>
    Private Function InMarginButtonRecs(ByVal p As Point) As String
        Try
            Dim Ht As Hashtable = mZendariaPrint.PrintSettings.MarginButtonRecs
            If Ht Is Nothing OrElse Ht.Count = 0 Then Return ""
            Dim Keys(Ht.Count - 1) As String
            Ht.Keys.CopyTo(Keys, 0)
            Dim R As Rectangle
            For i As Integer = 0 To Keys.Length - 1
                R = Ht(Keys(i))
                If PointInRectangle(p, R) Then Return Keys(i)
            Next
            Return ""
        Catch ex As Exception
            EEr.Report(ex, "ZendariaPrintPreview.InMarginButtonRecs", "")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Name of the margin being dragged. While it is empty, clicks on the page zoom; otherwise a
    ''' click records MDPoint for a drag.
    ''' </summary>
    Private InMarginName As String = ""

#End Region

    ''' <summary>
    ''' The setter passes the count to the renderer and then, under the lock, resets the bar to
    ''' range 0..value-1, so a count of 5 gives Maximum 4.
    ''' </summary>
    Public Property PageCount() As Integer
        Get
            If _prPage Is Nothing Then
                Return 0
            Else
                Return _prPage.PageCount
            End If
        End Get
        Set(ByVal value As Integer)
            Try
                If _prPage Is Nothing Then Exit Property
                _prPage.PageCount = value '初始化prPage 的PageCount/PageIndex,页数（但与Me.VScrollBar1无关）.
                Lock_VScrollBar1_ValueChanged = True
                VScrollBar1.Value = 0
                VScrollBar1.Maximum = value - 1
                Lock_VScrollBar1_ValueChanged = False
            Catch ex As Exception
                EEr.Report(ex, "ZendariaPrintPreview.PageCount", "")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The setter changes the renderer first and then the bar. That bar change is not locked, so
    ''' once loaded it also raises PageIndexChanged.
    ''' </summary>
    Public Property PageIndex() As Integer
        '索引页号，当前预览的页号
        Get
            If _prPage Is Nothing Then
                Return 0
            Else
                Return _prPage.PageIndex
            End If
        End Get
        Set(ByVal value As Integer)
            If _prPage Is Nothing Then Exit Property
            _prPage.PageIndex = value
            VScrollBar1.Value = value
        End Set
    End Property

    Public Event PageIndexChanged(ByVal PageIndex As Integer, ByVal PageCount As Integer)

    ''' <summary>
    ''' Stops at the last page, index PageCount-1. Assigning the bar the same value again raises no
    ''' ValueChanged.
    ''' </summary>
    Sub NextPage()
        '正文下一页
        If PageIndex >= PageCount - 1 Then Exit Sub
        PageIndex += 1
        VScrollBar1.Value = PageIndex
    End Sub
    Sub PrevPage()
        '正文上一页
        If PageIndex <= 0 Then Exit Sub
        PageIndex -= 1
        VScrollBar1.Value = PageIndex
    End Sub


#Region "   ... FitPage ...  "

    ''' <summary>
    ''' txt_Focus sits just inside the page's top-left corner as the focus target that receives
    ''' mouse-wheel events. MeLoadOK is set only at run time, so the scroll and resize handlers stay
    ''' inert in the designer and before load.
    ''' </summary>
    Private Sub ZendariaPrintPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pn_ScrollArea.BackColor = pn_Main.BackColor

        txt_Focus.Location = New Point(pic_Main.Left + 1, pic_Main.Top + 1)

        If Not Me.DesignMode Then
            pic_Main.Cursor = mCursors.Cursor_ZOOM_PrintPreview
            MeLoadOK = True
        End If
    End Sub
    Private Sub ZendariaPrintPreview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        txt_Focus.Focus()
    End Sub

    Private Sub pn_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pn_Main.MouseDown
        ' A picture as wide as the page means the full-size view, so a click on the blank panel
        ' area goes back to the fitted view.
        If pic_Main.Width = mZendariaPrint.PrintSettings.PageWidth Then
            FitPage(True) '点Main空白处，如果是Fitted状态，SHow一遍
        End If
    End Sub
    ''' <summary>
    ''' Paints straight onto pn_Main: a gray background, a 1-pixel black frame round the picture,
    ''' and a 3-pixel shadow along its right and bottom edges, offset by 2.
    ''' </summary>
    Private Sub DrawPicMainBorder()
        'pn_Main背景线
        Try
            Using G As Graphics = Me.pn_Main.CreateGraphics
                G.Clear(Color.Gray)
                G.DrawRectangle(Pens.Black, New Rectangle(pic_Main.Left - 1, pic_Main.Top - 1, pic_Main.Width + 1, pic_Main.Height + 1))
                G.FillRectangle(Brushes.Black, New Rectangle(pic_Main.Right + 1, pic_Main.Top + 2, 3, pic_Main.Height + 2))
                G.FillRectangle(Brushes.Black, New Rectangle(pic_Main.Left + 2, pic_Main.Bottom + 1, pic_Main.Width, 3))
            End Using
        Catch ex As Exception
            EEr.Report(ex, "ZendariaPrintPreview.DrawPicMainBorder", "")
        End Try
    End Sub
    Private Sub pn_Main_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pn_Main.MouseEnter
        txt_Focus.Focus()
    End Sub

    Private Sub pn_Main_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Main.Paint
        DrawPicMainBorder()
    End Sub

    ''' <summary>
    ''' Fits the page to whichever panel dimension limits it. Example: panel 800x600, mT 4, page
    ''' 850x1100. 796/596 is about 1.34, which is at least 0.77, so height limits. Height is 600-8-5
    ''' = 587, width is 587*850/1100 ≈ 454 after Integer rounding, and Left is (800-454)\2 = 173.
    ''' </summary>
    Private Sub DoFitPage()
        Try
            Dim W As Integer = PageWidth
            Dim H As Integer = PageHeight
            ' With no page size, nothing is laid out, but Finally still turns AutoScroll off.
            If W <= 0 OrElse H <= 0 Then Exit Sub
            If _prPage IsNot Nothing Then
                '设置VScrollBar1的显示.
                Me.VScrollBar1.Visible = _prPage.PageCount > 1
            End If

            pn_ScrollArea.Top = mT : pn_ScrollArea.Left = 0
            ' Scrolling back to the top first keeps the new positions relative to the panel's
            ' origin instead of an old scroll offset.
            Me.pn_Main.VerticalScroll.Value = 0
            Me.pn_Main.PerformLayout()
            '更新Scrollbar.
            If ((Me.pn_Main.Width - mT) / (Me.pn_Main.Height - mT)) >= (W / H) Then
                pic_Main.Top = mT
                pic_Main.Height = Me.pn_Main.Height - 2 * mT - 5 '上下各mT，.......上mT,下multi5
                pic_Main.Width = pic_Main.Height * W / H '左右自动调整. 
                Me.pn_Main.PerformLayout()

                Dim x As Integer = (pn_Main.Width - pic_Main.Width) \ 2
                pic_Main.Left = x
            Else
                ' Width limits: the page spans the panel less mT on each side and is centred
                ' vertically.
                With pic_Main
                    .Width = pn_Main.Width - 2 * mT
                    .Height = .Width * H / W

                    .Left = mT
                End With
                Dim y As Integer = (Me.pn_Main.Height - pic_Main.Height) \ 2
                pic_Main.Top = y
            End If

        Catch ex As Exception
            EEr.Report(ex, "ZendariaPrintPreview.FitPage", "")
        Finally
            ' The fitted page never exceeds the panel, so no scrolling is wanted.
            pn_Main.AutoScroll = False '<<初次载入，DoFitPage()可能为pn_Main的控件默认布局.
        End Try
    End Sub

    ''' <summary>
    ''' Shows the page at full size. The picture starts at 1x1, half a panel down, and pn_ScrollArea
    ''' is placed so the scrollable extent reaches half a panel beyond the page's bottom. That lets
    ''' any point of the page be scrolled to the middle. Only dy drives the scroll position.
    ''' </summary>
    Private Sub UnFitpage(Optional ByVal dx As Double = 0, Optional ByVal dy As Double = 0)
        Dim W As Integer = PageWidth
        Dim H As Integer = PageHeight
        Me.VScrollBar1.Visible = False 'data中已无content.不显示VScrollBar1.
        pn_ScrollArea.Top = 0 : pn_ScrollArea.Left = 0
        Me.pn_Main.VerticalScroll.Value = 0
        Me.pn_Main.PerformLayout()

        With pic_Main
            .Width = 1 : .Height = 1
            .Top = Me.pn_Main.Height / 2
            pn_ScrollArea.Top = .Top + H + Me.pn_Main.Height / 2 - pn_ScrollArea.Height '
            Dim L As Integer = 30
            Dim x As Integer = (pn_Main.Width - W) \ 2
            ' In this single-line If both statements after Then run only when x < L. A page wider
            ' than the panel then starts 30 pixels in, and pn_ScrollArea extends the scroll width
            ' 30 pixels past its right edge.
            If x < L Then x = L : pn_ScrollArea.Left = x + W + L - pn_ScrollArea.Width
            .Left = x
            '这里开始放大.
            .Width = W : .Height = H
        End With
        pn_Main.AutoScroll = True

        With Me.pn_Main
            ' dy is the clicked fraction of the fitted page's height. Example: panel 600, page
            ' 1100, mT 4, dy 0.5 gives -4+300+0.5*508 = 550. With lMax, the highest reachable
            ' scroll value, at 1101, the value is about 550. A value outside the scroll range
            ' throws, and FitPage's Catch reports it.
            If dy >= 0 Then '自动移动loc....
                Dim lMax As Integer = .VerticalScroll.Maximum - .VerticalScroll.LargeChange + 1
                '第二步：计算对应的滚动条的值 
                Dim OldC As Double = pn_Main.Height : Dim NewC As Double = pic_Main.Height
                Dim DstY As Double = (-mT + OldC / 2 + dy * (NewC - OldC + 2 * mT)) * lMax / NewC
                .VerticalScroll.Value = DstY  '变化滚动位置
            End If
            '再重新设置一次滚动条的区域
            .PerformLayout()
        End With
    End Sub

    ''' <summary>
    ''' Single entry point for both views. Whatever happens, Finally redraws the border and records
    ''' the requested state in Fitted.
    ''' </summary>
    Public Sub FitPage(Optional ByVal Fit As Boolean = True, Optional ByVal dx As Double = 0, Optional ByVal dy As Double = 0)
        '第一步：计算对的距离比列  'unfit状态下使用，Message使用
        '第三步:滚动条的鼠标滚轮.
        Try
            Lock_pn_Main_SizeChanged = True
            If Fit Then
                DoFitPage()
            Else
                UnFitpage(dx, dy)
            End If
            Lock_pn_Main_SizeChanged = False
        Catch ex As Exception
            EEr.Report(ex, "ZendariaPrintPreview.FitPage", "")
        Finally
            DrawPicMainBorder() '画边框
            Fitted = Fit
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the focus box inside the picture so it stays covered by the page.
    ''' </summary>
    Private Sub pic_Main_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_Main.LocationChanged
        txt_Focus.Left = pic_Main.Left + 1
        txt_Focus.Top = pic_Main.Top + 1
    End Sub

    Private Sub pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic_Main.MouseDown
        Try
            txt_Focus.Focus()
            If InMarginName = "" Then
                ' Passing "width equals page width" as Fit toggles the view: a full-size click
                ' refits, and a fitted click zooms to full size centred near the clicked height.
                FitPage(pic_Main.Width = PageWidth, e.X / pic_Main.Width, e.Y / pic_Main.Height) '当前picMain的相对位置
            Else '准备移动边面
                MDPoint = e.Location
            End If
        Catch ex As Exception
            EEr.Report(ex, "ZendariaPrintPreview.pic_Main_MouseDown", "")
        End Try
    End Sub

    ''' <summary>
    ''' Pages only in the fitted, multi-page view. Each 120-unit notch moves one page, and scrolling
    ''' up goes back, so a Delta of -240 moves forward two pages. The result is clamped to
    ''' 0..Maximum.
    ''' </summary>
    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel
        Try
            If Not Fitted Then Exit Sub
            If Not VScrollBar1.Visible Then Exit Sub
            Dim Value As Integer = VScrollBar1.Value
            Value -= e.Delta \ 120
            If Value > VScrollBar1.Maximum Then
                Value = VScrollBar1.Maximum
            ElseIf Value < 0 Then
                Value = 0
            End If
            VScrollBar1.Value = Value
        Catch ex As Exception
            EEr.Report(ex, "ZendariaPrintPreview.txt_Focus_MouseWheel", "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the bar position into the renderer and reports it. Nothing happens in design mode,
    ''' before load, or while the lock is set.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        If Me.DesignMode OrElse Not MeLoadOK Then Exit Sub
        If Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            _prPage.PageIndex = VScrollBar1.Value '初始化prPage 的PageCount/PageIndex,页数（但与Me.VScrollBar1无关）.
            RaiseEvent PageIndexChanged(_prPage.PageIndex, _prPage.PageCount)

        Catch ex As Exception
            EEr.Report(ex, "ZendariaPrintPreview.VScrollBar1_ValueChanged", "")
        End Try
    End Sub

    ''' <summary>
    ''' Refits only in the fitted view, and never during FitPage's own layout.
    ''' </summary>
    Private Sub pn_Main_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pn_Main.SizeChanged
        If Me.DesignMode OrElse Not MeLoadOK Then Exit Sub
        If Lock_pn_Main_SizeChanged OrElse Not Fitted Then Exit Sub
        '主窗口Form大小改变，Fit
        DoFitPage()
    End Sub


    Private Sub pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic_Main.MouseMove
        Try

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' For the header, the drag distance in pixels is added to HeaderTopMargin, the hard margin for
    ''' the current orientation is subtracted, and the result is divided by OnePointInCm. Because
    ''' Value is an Integer, the /= result is rounded to whole units before it is stored. The parent
    ''' then re-previews, and the drag name is cleared.
    ''' </summary>
    Private Sub pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic_Main.MouseUp
        If Not ShowMarginGrids Then Exit Sub
        If InMarginName <> "" Then '移动页面边缘
            Try
                With mZendariaPrint.PrintSettings
                    Dim Value As Integer
                    Select Case InMarginName
                        Case "Header"
                            Value = .HeaderTopMargin + e.Y - MDPoint.Y
                            If .Landscape Then
                                Value -= .HardMarginX
                            Else
                                Value -= .HardMarginY
                            End If
                            Value /= .OnePointInCm
                            .cmHeaderTopMargin = Value
                            Me.Myparent.RePreview()
                        Case "Footer"
                        Case "TopMargin"
                        Case "BottomMargin"
                        Case "LeftMargin"
                        Case "RightMargin"
                    End Select
                End With
                InMarginName = ""
            Catch ex As Exception
            End Try
            Exit Sub
        End If

    End Sub

#End Region

End Class
