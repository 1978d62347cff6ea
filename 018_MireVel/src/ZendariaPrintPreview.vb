' A print preview control that shows one rendered page image in pic_Main inside pn_Main, either
' scaled to fit the panel or at natural size with auto-scroll, and lets the user drag margin lines
' and column edges with the mouse. The page object held in prPage is late-bound and supplies the
' content area, column widths, page count and index, and the PreView image; page dimensions are
' copied from mZendariaPrint.PrintSettings when a page is assigned. MouseMove hit-tests the
' pointer in page units and stores the result in MouseMode, MouseDown records the press point, and
' MouseUp turns the drag distance into a new margin or column width, writes it to the settings and
' the page, repaginates and reloads the image. VScrollBar1 pages through the document, and lock
' flags stop its handler and the panel resize handler from reacting while values are set in code.
Imports SpreadsheetGear
Imports BrameNix.cERPObjects
Imports BrameNix
Imports MiraLio

Friend Class ZendariaPrintPreview

    Public Property Myparent As frmPrintPreview

    Private _prPage As Object
    ''' <summary>
    ''' Assigning a page caches its size from the print settings, and clearing it zeroes both;
    ''' DoFitPage exits early when either is zero, so a cleared page leaves the current layout as it
    ''' is.
    ''' </summary>
    Public Property prPage As Object
        Get
            Return _prPage
        End Get
        Set(value As Object)
            _prPage = value
            If value Is Nothing Then
                Me.PageWidth = 0
                Me.PageHeight = 0
            Else
                Me.PageWidth = mZendariaPrint.PrintSettings.PageWidth
                Me.PageHeight = mZendariaPrint.PrintSettings.PageHeight
            End If
        End Set
    End Property

    ''' <summary>
    ''' Falls back to 1 with no page, so the divisions by ScaleFactor in hit-testing stay defined; a
    ''' value set with no page is dropped.
    ''' </summary>
    Public Property ScaleFactor As Single
        Get
            If _prPage Is Nothing Then
                Return 1
            End If
            Return _prPage.ScaleFactor
        End Get
        Set(value As Single)
            If _prPage IsNot Nothing Then
                _prPage.ScaleFactor = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns the name of the margin or header/footer line within 2 pixels of p, given in page
    ''' units; checks run left, right, top, bottom, header, footer, and the first match wins.
    ''' Returns an empty string with no page, no match or on error.
    ''' </summary>
    Private Function InMarginButtonRecs(p As Point) As String
        Try
            If _prPage Is Nothing Then
                Return ""
            End If

            Dim ps As cPrintSettings = mZendariaPrint.PrintSettings
            Dim aux As Integer

            If p.X >= _prPage.ContentArea.Left - 2 AndAlso p.X <= _prPage.ContentArea.Left + 2 Then
                Return "LeftMargin"
            End If
            If p.X >= _prPage.ContentArea.Right - 2 AndAlso p.X <= _prPage.ContentArea.Right + 2 Then
                Return "RightMargin"
            End If

            ' Top margin line: centimetres times OnePointInCm plus the printable-area offset,
            ' taking the Left offset in landscape because the page axes swap. Example: if the
            ' product is 56 and the offset 10, Aux is 66; at ScaleFactor 2 it becomes 33, so Y
            ' from 31 to 35 hits.
            Aux = CInt(ps.cmTopMargin * ps.OnePointInCm + IIf(ps.Landscape, ps.PrintableArea.Left, ps.PrintableArea.Top))
            Aux = CInt(Aux / Me.ScaleFactor)
            If p.Y >= Aux - 2 AndAlso p.Y <= Aux + 2 Then
                Return "TopMargin"
            End If

            ' Bottom margin line is measured upward from the printable bottom (or right edge in
            ' landscape).
            Aux = CInt(-ps.cmBottomMargin * ps.OnePointInCm + IIf(ps.Landscape, ps.PrintableArea.Right, ps.PrintableArea.Bottom))
            Aux = CInt(Aux / Me.ScaleFactor)
            If p.Y >= Aux - 2 AndAlso p.Y <= Aux + 2 Then
                Return "BottomMargin"
            End If

            If p.Y >= mZendariaPrint.PrintSettings.HeaderTopMargin / Me.ScaleFactor - 2 AndAlso p.Y <= mZendariaPrint.PrintSettings.HeaderTopMargin / Me.ScaleFactor + 2 Then
                Return "Header"
            End If

            ' The footer hit line sits a further 20 units above the footer margin position.
            Aux = CInt(-ps.cmFooterBottomMargin * ps.OnePointInCm + IIf(ps.Landscape, ps.PrintableArea.Right, ps.PrintableArea.Bottom) - 20)
            Aux = CInt(Aux / Me.ScaleFactor)
            If p.Y >= Aux - 2 AndAlso p.Y <= Aux + 2 Then
                Return "Footer"
            End If



        Catch ex As Exception
            mEEr.Report(ex, "ZendariaPrintPreview.InMarginButtonRecs", "", Nothing)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Walks the running right edges of the columns from the content left and returns the first
    ''' column whose edge is under 3 pixels from p.X. Zero-width columns are skipped so they add no
    ''' edge of their own. Example: left 50, widths {100, 0, 80} give edges 150 and 230; X 231
    ''' returns 2. Returns -1 left of the content or with no match.
    ''' </summary>
    Private Function MouseInColumnRight(p As Point) As Integer
        Dim ini As Integer = _prPage.ContentArea.Left
        Dim ww() As Integer = _prPage.ColWidths
        If p.X < ini Then
            Return -1
        End If
        For i As Integer = 0 To ww.Length - 1
            If ww(i) > 0 Then
                ini += ww(i)
                If Math.Abs(ini - p.X) < 3 Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function

    Public Property PageCount As Integer
        Get
            If _prPage Is Nothing Then
                Return 0
            End If
            Return _prPage.PageCount
        End Get
        Set(value As Integer)
            ' Resets the scroll bar to the first page with range 0..count-1; the lock keeps
            ' VScrollBar1_ValueChanged from pushing index 0 to the page and raising
            ' PageIndexChanged during the reset.
            Try
                If _prPage Is Nothing Then
                    Exit Property
                End If
                _prPage.PageCount = value
                Lock_VScrollBar1_ValueChanged = True
                Me.VScrollBar1.Value = 0
                Me.VScrollBar1.Maximum = value - 1
                Lock_VScrollBar1_ValueChanged = False
            Catch ex As Exception
                mEEr.Report(ex, "ZendariaPrintPreview.PageCount", "", Nothing)
            End Try
        End Set
    End Property
     
    Public Property PageIndex As Integer
        Get
            If _prPage Is Nothing Then
                Return 0
            End If
            Return _prPage.PageIndex
        End Get
        Set(value As Integer)
            If _prPage Is Nothing Then
                Exit Property
            End If
            _prPage.PageIndex = value
            Me.VScrollBar1.Value = value
        End Set
    End Property

    Public Event PageIndexChanged(PageIndex As Integer, PageCount As Integer)
    ''' <summary>
    ''' Stops at the last page; the page change reaches listeners through the scroll bar handler.
    ''' </summary>
    Public Sub NextPage()
        If Me.PageIndex < Me.PageCount - 1 Then
            Me.PageIndex += 1
            Me.VScrollBar1.Value = Me.PageIndex
        End If
    End Sub
    Public Sub PrevPage()
        If Me.PageIndex > 0 Then
            Me.PageIndex -= 1
            Me.VScrollBar1.Value = Me.PageIndex
        End If
    End Sub
    ''' <summary>
    ''' Gates the scroll bar and resize handlers until Load has run outside the designer.
    ''' </summary>
    Private MeLoadOK As Boolean = False
    Private Sub ZendariaPrintPreview_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.pn_ScrollArea.BackColor = Me.pn_Main.BackColor
        ' txt_Focus sits on the picture's top-left corner and takes focus on clicks and panel
        ' entry so mouse wheel input reaches txt_Focus_MouseWheel; pic_Main_LocationChanged keeps
        ' it there.
        Me.txt_Focus.Location = New Point(Me.pic_Main.Left + 1, Me.pic_Main.Top + 1)
        If Not Me.DesignMode Then
            Me.pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_ZOOM_PrintPreview
            MeLoadOK = True
        End If
    End Sub

    Private PageWidth As Integer = 0
    Private PageHeight As Integer = 0

    ''' <summary>
    ''' True while the picture is scaled to the panel, false at natural page size; only FitPage sets
    ''' it.
    ''' </summary>
    Friend Fitted As Boolean = True
    ''' <summary>
    ''' Gap in pixels kept between the panel edges and the fitted picture.
    ''' </summary>
    Dim mT As Integer = 4


    Private Sub ZendariaPrintPreview_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        Me.txt_Focus.Focus()
    End Sub

    Private Sub pn_Main_MouseDown(sender As Object, e As MouseEventArgs) Handles pn_Main.MouseDown
        ' A click on the panel background while the picture shows the full page width returns to
        ' the fitted view.
        If Me.pic_Main.Width = mZendariaPrint.PrintSettings.PageWidth Then
            Me.FitPage()
        End If
    End Sub
    ''' <summary>
    ''' Paints straight onto the panel: grey background, a 1-pixel black frame around the picture
    ''' and a 3-pixel shadow along the right and bottom edges offset by 2. Drawing with
    ''' CreateGraphics does not persist, so it is repeated from Paint and after each FitPage.
    ''' </summary>
    Private Sub DrawPicMainBorder()
        Try
            Using g As Graphics = Me.pn_Main.CreateGraphics
                With g
                    .Clear(Color.Gray)
                    .DrawRectangle(Pens.Black, New Rectangle(Me.pic_Main.Left - 1, Me.pic_Main.Top - 1, Me.pic_Main.Width + 1, Me.pic_Main.Height + 1))
                    .FillRectangle(Brushes.Black, New Rectangle(pic_Main.Right + 1, pic_Main.Top + 2, 3, pic_Main.Height + 2))
                    .FillRectangle(Brushes.Black, New Rectangle(pic_Main.Left + 2, pic_Main.Bottom + 1, pic_Main.Width, 3))
                End With
            End Using
        Catch ex As Exception
            mEEr.Report(ex, "ZendariaPrintPreview.DrawPicMainBorder", "", Nothing)
        End Try
    End Sub
    Private Sub pn_Main_MouseEnter(sender As Object, e As EventArgs) Handles pn_Main.MouseEnter
        Me.txt_Focus.Focus()
    End Sub

    Private Sub pn_Main_Paint(sender As Object, e As PaintEventArgs) Handles pn_Main.Paint
        Me.DrawPicMainBorder()
    End Sub

    ''' <summary>
    ''' Scales the picture to the panel while keeping the page's aspect ratio. Example: panel
    ''' 808x608 gives 804/604 ≈ 1.33, a 595x842 page gives ≈ 0.71, so height limits: height 608-8-5
    ''' = 595, width 595*595/842 ≈ 420, left (808-420)\2 = 194.
    ''' </summary>
    Private Sub DoFitPage()
        Try
            Dim iWidth As Integer = Me.PageWidth
            Dim iHeight As Integer = Me.PageHeight
            Dim z As Integer
            If iWidth <= 0 OrElse iHeight <= 0 Then Exit Sub
            If Me._prPage IsNot Nothing Then
                ' The scroll bar is only shown when there is more than one page.
                Me.VScrollBar1.Visible = Me._prPage.PageCount > 1
            End If

            ' Moving the scroll-area marker back to the top-left corner shrinks the auto-scroll
            ' extent left by the unfitted layout.
            Me.pn_ScrollArea.Top = mT
            Me.pn_ScrollArea.Left = 0
            Me.pn_Main.VerticalScroll.Value = 0
            Me.pn_Main.PerformLayout()

            If (Me.pn_Main.Width - mT) / (Me.pn_Main.Height - mT) >= iWidth / iHeight Then
                'horizontal fit
                Me.pic_Main.Top = mT
                Me.pic_Main.Height = Me.pn_Main.Height - 2 * mT - 5
                Me.pic_Main.Width = CInt(Me.pic_Main.Height * iWidth / iHeight)
                Me.pn_Main.PerformLayout()
                z = (Me.pn_Main.Width - Me.pic_Main.Width) \ 2
                Me.pic_Main.Left = z
            Else
                'vertical fit
                With Me.pic_Main
                    .Width = Me.pn_Main.Width - 2 * mT
                    .Height = CInt(.Width * iHeight / iWidth)
                    .Left = mT
                End With
                z = (Me.pn_Main.Height - Me.pic_Main.Height) \ 2
                Me.pic_Main.Top = z
            End If

        Catch ex As Exception
            mEEr.Report(ex, "ZendariaPrintPreview.FitPage", "", Nothing)
        Finally
            ' Runs even on the early exit above, so the fitted view never keeps panel scroll bars.
            Me.pn_Main.AutoScroll = False
        End Try
    End Sub

    ''' <summary>
    ''' Shows the page at natural size with half a panel height of blank space above it and scrolls
    ''' so the clicked point, given by dy as a fraction of the picture height, comes near the middle
    ''' of the panel.
    ''' </summary>
    Private Sub UnFitpage(Optional dx As Double = 0, Optional dy As Double = 0)
        Me.SuspendLayout()
        Try
            Dim iWidth As Integer = Me.PageWidth
            Dim iHeight As Integer = Me.PageHeight
            Dim z, w As Integer

            Me.VScrollBar1.Visible = False
            Me.pn_ScrollArea.Top = 0
            Me.pn_ScrollArea.Left = 0
            Me.pn_Main.VerticalScroll.Value = 0
            With Me.pic_Main
                .Top = CInt(Me.pn_Main.Height / 2)
                ' pn_ScrollArea is placed so its bottom ends half a panel height below the
                ' picture, which extends the auto-scroll range past the page.
                Me.pn_ScrollArea.Top = CInt(.Top + iHeight + Me.pn_Main.Height / 2 - Me.pn_ScrollArea.Height)
                z = 30
                ' Centres the page; when that leaves less than 30 pixels either side, the page is
                ' pinned 30 pixels from the left and the marker is pushed 30 pixels past its right
                ' edge for horizontal scrolling.
                w = (Me.pn_Main.Width - iWidth) \ 2
                If w < z Then
                    w = z
                    Me.pn_ScrollArea.Left = w + iWidth + z - Me.pn_ScrollArea.Width
                End If
                .Left = w
                .Width = iWidth
                .Height = iHeight
            End With

            With Me.pn_Main
                .AutoScroll = True
                If dy >= 0 Then
                    ' Largest value the scroll bar can reach, Maximum minus LargeChange plus one.
                    Dim max As Integer = .VerticalScroll.Maximum - .VerticalScroll.LargeChange + 1
                    Dim hPage As Double = Me.pn_Main.Height
                    Dim hPic As Double = Me.pic_Main.Height
                    ' Maps dy onto the scroll range. Example: panel 600, picture 1000, dy 0 gives
                    ' (-4 + 300) * max / 1000; dy 0.5 adds 0.5 * 408, giving 500 * max / 1000.
                    .VerticalScroll.Value = CInt((-mT + hPage / 2 + dy * (hPic - hPage + 2 * mT)) * max / hPic)
                End If
                 
                .Refresh()
            End With

        Catch ex As Exception
            mEEr.Report(ex, "ZendariaPrintPreview.UnFitpage", "", Nothing)
        Finally
            ' In Finally so layout resumes even when an error is caught above.
            Me.ResumeLayout(True)
        End Try
    End Sub
    ''' <summary>
    ''' Raised while FitPage lays out, so the size changes it causes do not re-enter DoFitPage via
    ''' pn_Main_SizeChanged.
    ''' </summary>
    Private Lock_pn_Main_SizeChanged As Boolean = False
    ''' <summary>
    ''' Public entry for both layouts; the border is redrawn and Fitted updated in Finally even when
    ''' the layout step fails.
    ''' </summary>
    Sub FitPage(Optional Fit As Boolean = True, Optional dx As Double = 0, Optional dy As Double = 0)
        Try
            Me.Lock_pn_Main_SizeChanged = True
            If Fit Then
                Me.DoFitPage()
            Else
                Me.UnFitpage(dx, dy)
            End If
            Me.Lock_pn_Main_SizeChanged = False

        Catch ex As Exception
            mEEr.Report(ex, "ZendariaPrintPreview.FitPage", "", Nothing)
        Finally
            Me.DrawPicMainBorder()
            Me.Fitted = Fit
        End Try

    End Sub

    Private Sub pic_Main_LocationChanged(sender As Object, e As EventArgs) Handles pic_Main.LocationChanged
        Me.txt_Focus.Left = Me.pic_Main.Left + 1
        Me.txt_Focus.Top = Me.pic_Main.Top + 1
    End Sub

    Private MDPoint As Point = Nothing
    Private Sub pic_Main_MouseDown(sender As Object, e As MouseEventArgs) Handles pic_Main.MouseDown
        Try
            Me.txt_Focus.Focus()
            ' With no drag mode, a click toggles the view: at natural width it refits, otherwise
            ' it unfits centred on the click, e.g. (200, 300) on a 400x600 picture passes 0.5,
            ' 0.5. With a drag mode, the press point is kept for MouseUp.
            If Me.MouseMode = "" Then
                Me.FitPage(Me.pic_Main.Width = Me.PageWidth, e.X / Me.pic_Main.Width, e.Y / Me.pic_Main.Height)
            Else
                Me.MDPoint = e.Location
            End If
        Catch ex As Exception
            mEEr.Report(ex, "ZendariaPrintPreview.pic_Main_MouseDown", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Only turns pages in the fitted, multi-page view: one page per 120 wheel units, wheel down
    ''' advancing, clamped to the scroll range. Example: Delta -240 moves forward two pages; integer
    ''' division makes Delta 60 move none.
    ''' </summary>
    Private Sub txt_Focus_MouseWheel(sender As Object, e As MouseEventArgs) Handles txt_Focus.MouseWheel
        Try
            If Not Me.Fitted Then Exit Sub
            If Not Me.VScrollBar1.Visible Then Exit Sub

            Dim Value As Integer = Me.VScrollBar1.Value
            Value -= e.Delta \ 120
            If Value > Me.VScrollBar1.Maximum Then
                Value = Me.VScrollBar1.Maximum
            ElseIf Value < 0 Then
                Value = 0
            End If
            Me.VScrollBar1.Value = Value
        Catch ex As Exception
            mEEr.Report(ex, "ZendariaPrintPreview.txt_Focus_MouseWheel", "", Nothing)
        End Try
    End Sub

    Public Lock_VScrollBar1_ValueChanged As Boolean = False

    ''' <summary>
    ''' Pushes the scroll position into the page and reports the new index and count to listeners.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(sender As Object, e As EventArgs) Handles VScrollBar1.ValueChanged
        If Me.DesignMode OrElse Not MeLoadOK OrElse Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            Me._prPage.PageIndex = Me.VScrollBar1.Value
            RaiseEvent PageIndexChanged(Me._prPage.PageIndex, Me._prPage.PageCount)

        Catch ex As Exception
            mEEr.Report(ex, "ZendariaPrintPreview.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Private Sub pn_Main_SizeChanged(sender As Object, e As EventArgs) Handles pn_Main.SizeChanged
        ' Refits on resize only in the fitted view, after load, and not while FitPage itself is
        ' changing sizes.
        If Me.DesignMode OrElse Not MeLoadOK OrElse Me.Lock_pn_Main_SizeChanged OrElse Not Me.Fitted Then
            Return
        End If
        Me.DoFitPage()

    End Sub

    ''' <summary>
    ''' Empty for no action, one of the margin names from InMarginButtonRecs, or "ResizeColumn:"
    ''' followed by a column index.
    ''' </summary>
    Private MouseMode As String = ""

    Private Sub pic_Main_MouseMove(sender As Object, e As MouseEventArgs) Handles pic_Main.MouseMove
        Try
            If Not mZendariaPrint.ShowMarginGrids Then
                Me.MouseMode = ""
                Me.pic_Main.Cursor = Cursors.Default
                Exit Sub
            End If

            ' While dragging, Refresh wipes the previous guide line and a dotted line is drawn at
            ' the pointer along the drag axis.
            If e.Button = MouseButtons.Left Then
                Using g As Graphics = Me.pic_Main.CreateGraphics()
                Using p As Pen = New Pen(Brushes.Black)
                p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                Me.pic_Main.Refresh()
                Select Case Me.MouseMode
                    Case "Header", "Footer", "TopMargin", "BottomMargin"
                        g.DrawLine(p, 0, e.Y, Me.pic_Main.Width, e.Y)
                    Case "LeftMargin", "RightMargin"
                        g.DrawLine(p, e.X, 0, e.X, Me.pic_Main.Height)
                    Case Else
                        If Me.MouseMode.StartsWith("ResizeColumn:") Then
                            g.DrawLine(p, e.X, 0, e.X, Me.pic_Main.Height)
                        End If
                End Select
                End Using
                End Using

            Else
                Dim p As Point = e.Location
                ' In the fitted view the pointer is mapped from picture pixels to image pixels,
                ' e.g. an image 1190 wide shown 595 wide gives fx 2, so X 100 becomes 200;
                ' dividing by ScaleFactor then gives page units.
                If Me.Fitted Then
                    If Me.pic_Main.Image IsNot Nothing Then
                        Dim fx As Double
                        Dim fy As Double
                        fx = Me.pic_Main.Image.Width / Me.pic_Main.Width
                        fy = Me.pic_Main.Image.Height / Me.pic_Main.Height
                        p = New Point(CInt(p.X * fx), CInt(p.Y * fy))
                    End If
                End If

                p = New Point(CInt(p.X / Me.ScaleFactor), CInt(p.Y / Me.ScaleFactor))
                Me.MouseMode = ""
                ' Column edges are only tested between the top and bottom margins and take
                ' priority over margin lines.
                If p.Y > mZendariaPrint.PrintSettings.TopMargin AndAlso p.Y < mZendariaPrint.PrintSettings.PageHeight - mZendariaPrint.PrintSettings.BottomMargin Then
                    Dim Col As Integer = Me.MouseInColumnRight(p)
                    If Col >= 0 Then
                        Me.MouseMode = "ResizeColumn:" & CStr(Col)
                        Me.pic_Main.Cursor = Cursors.SizeWE
                    End If
                End If
                If Me.MouseMode = "" Then
                    Me.MouseMode = Me.InMarginButtonRecs(p)
                    Select Case Me.MouseMode
                        Case "Header", "Footer", "TopMargin", "BottomMargin"
                            Me.pic_Main.Cursor = Cursors.SizeNS
                        Case "LeftMargin", "RightMargin"
                            Me.pic_Main.Cursor = Cursors.SizeWE
                        Case Else
                            Me.MouseMode = ""
                            Me.pic_Main.Cursor = Cursors.Default
                    End Select
                End If


            End If

        Catch ex As Exception
            mEEr.Report(ex, "pic_Main_MouseMove", "", Nothing)
        End Try

    End Sub

    Private Sub pic_Main_MouseUp(sender As Object, e As MouseEventArgs) Handles pic_Main.MouseUp
        If mZendariaPrint.ShowMarginGrids AndAlso Me.MouseMode <> "" Then
            Try
                Me.Cursor = Cursors.WaitCursor
                Dim Factor As Double, fMargin As Double
                Dim Ps As cPrintSettings
                ' Converts picture pixels to page units: 1 at natural size, or 595/420 ≈ 1.42 for
                ' a fitted page, so a 30-pixel drag moves about 42.5 units.
                Factor = Me.PageWidth / Me.pic_Main.Width
                Ps = mZendariaPrint.PrintSettings

                Select Case Me.MouseMode
                    Case "Header"
                        ' New margin is the old one plus the drag, minus the printer hard margin
                        ' on that axis (X in landscape since the axes swap), then stored in
                        ' centimetres and clamped at zero. Header and footer only refresh the
                        ' image; they do not repaginate.
                        fMargin = Ps.HeaderTopMargin + (e.Y - Me.MDPoint.Y) * Factor
                        If Ps.Landscape Then
                            fMargin = fMargin - Ps.HardMarginX
                        Else
                            fMargin = fMargin - Ps.HardMarginY
                        End If
                        Ps.cmHeaderTopMargin = CSng(Math.Max(0, fMargin / Ps.OnePointInCm))

                        Me.pic_Main.Image = Me._prPage.PreView

                    Case "TopMargin"
                        fMargin = Ps.TopMargin + (e.Y - Me.MDPoint.Y) * Factor
                        If Ps.Landscape Then
                            fMargin = fMargin - Ps.HardMarginX
                        Else
                            fMargin = fMargin - Ps.HardMarginY
                        End If
                        Ps.cmTopMargin = CSng(Math.Max(0, fMargin / Ps.OnePointInCm))
                        ' Margin changes are also applied to the page and repaginated before the
                        ' new image is taken; top and bottom pass False to PagesBreak, left and
                        ' right pass True.
                        Me._prPage.SetMargin(DockStyle.Top, fMargin)

                        Me._prPage.PagesBreak(False)
                        Me.pic_Main.Image = Me._prPage.PreView

                    Case "Footer"
                        ' Footer and bottom margins are measured from the bottom, so dragging down
                        ' shrinks them.
                        fMargin = Ps.FooterBottomMargin - (e.Y - Me.MDPoint.Y) * Factor
                        If Ps.Landscape Then
                            fMargin = fMargin - Ps.HardMarginX
                        Else
                            fMargin = fMargin - Ps.HardMarginY
                        End If
                        fMargin = fMargin / Ps.OnePointInCm
                        Ps.cmFooterBottomMargin = CSng(Math.Max(0, fMargin))
                        Me.pic_Main.Image = Me._prPage.PreView

                    Case "BottomMargin"
                        fMargin = Ps.BottomMargin - (e.Y - Me.MDPoint.Y) * Factor
                        If Ps.Landscape Then
                            fMargin = fMargin - Ps.HardMarginX
                        Else
                            fMargin = fMargin - Ps.HardMarginY
                        End If
                        Ps.cmBottomMargin = CSng(Math.Max(0, fMargin / Ps.OnePointInCm))
                        Dim sw As New prSGWorkSheet
                        Me._prPage.SetMargin(DockStyle.Bottom, fMargin)
                        Me._prPage.PagesBreak(False)
                        Me.pic_Main.Image = Me._prPage.PreView
                    Case "LeftMargin"
                        ' Horizontal margins subtract the opposite hard margin axis to the
                        ' vertical ones.
                        fMargin = Ps.LeftMargin + (e.X - Me.MDPoint.X) * Factor
                        If Ps.Landscape Then
                            fMargin = fMargin - Ps.HardMarginY
                        Else
                            fMargin = fMargin - Ps.HardMarginX
                        End If
                        Ps.cmLeftMargin = CSng(Math.Max(0, fMargin / Ps.OnePointInCm))
                        Me._prPage.SetMargin(DockStyle.Left, fMargin)
                        Me._prPage.PagesBreak(True)
                        Me.pic_Main.Image = Me._prPage.PreView

                    Case "RightMargin"
                        fMargin = Ps.RightMargin - (e.X - Me.MDPoint.X) * Factor
                        If Ps.Landscape Then
                            fMargin = fMargin - Ps.HardMarginY
                        Else
                            fMargin = fMargin - Ps.HardMarginX
                        End If
                        Ps.cmRightMargin = CSng(Math.Max(0, fMargin / Ps.OnePointInCm))
                        Me._prPage.SetMargin(DockStyle.Right, fMargin)
                        Me._prPage.PagesBreak(True)
                        Me.pic_Main.Image = Me._prPage.PreView
                    Case Else
                        If Me.MouseMode.StartsWith("ResizeColumn:") Then
                            ' The column index is parsed back from the mode string, with -1 on
                            ' failure skipping the resize; a width dragged below zero is clamped
                            ' to zero.
                            Dim Col As Integer = BrameNix.Converts.ToInt(Me.MouseMode.Replace("ResizeColumn:", ""), -1)
                            If Col >= 0 Then
                                With Me._prPage
                                    Dim NewWidth As Single = .ColWidths(Col)
                                    NewWidth += (e.X - Me.MDPoint.X) * Factor
                                    If NewWidth < 0 Then NewWidth = 0
                                    .SetColWidths(Col, NewWidth)
                                    .PagesBreak(False)
                                    Me.pic_Main.Image = Me._prPage.PreView
                                End With
                            End If
                        End If
                End Select
                ' Clearing the mode, here and in Catch, makes the next move hit-test afresh.
                Me.MouseMode = ""
            Catch ex As Exception
                mEEr.Report(ex, "ZendariaPrintPreview.pic_Main_MouseUp", "", Nothing)
                Me.MouseMode = ""
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If

    End Sub
End Class
