' Runs a print-preview window for the page object in prPage. prPage is typed Object, so every call
' made on it is resolved at run time. On load the form picks an A4 paper size if none is set yet,
' has prPage split itself into pages, and hands it to the ZendariaPrintPreview1 control. It then
' syncs the zoom, margin-grid and black-and-white controls. Orientation, page setup, column
' widths, zoom, margin grids and black and white each write to the shared
' mZendariaPrint.PrintSettings or the page's worksheet, then call RePreview to recount pages and
' redraw. When a Lock_ flag is true, its change handler returns at once, so code can set that
' control without a re-layout.
Imports BrameNix
Imports MiraLio
Imports SpreadsheetGear

Friend Class frmPrintPreview
    ''' <summary>
    ''' Load, StartPreview and every handler call members such as PagesBreak, PreView, WS, MakeNew
    ''' and Print on this value, so it must hold a real page object before the form is shown.
    ''' </summary>
    Public Property prPage() = New Object

    ''' <summary>
    ''' Keep the shared default font as it was before Load lowered it for the
    ''' prVatLieu_cCuocOto_CaoBang page type, so FormClosing can put it back.
    ''' </summary>
    Private OldDefaultFontName As String, OldDefaultFontSize As Single
    Private Lock_chk_ShowMarginGrids_CheckedChanged As Boolean = False
    Private Lock_nud_Adjust_ValueChanged As Boolean = False
    Private Lock_chk_BlackAndWhite_CheckedChanged As Boolean = False

    Private Sub frmPrintPreview_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' This is the same type test as in Load, so the font is restored only when Load saved
            ' it; any error is swallowed so it does not stop the close.
            If prPage IsNot Nothing AndAlso _
               prPage.GetType.ToString.EndsWith("prVatLieu_cCuocOto_CaoBang") Then
                mFonts.DefaultFontName = OldDefaultFontName
                mFonts.DefaultFontSize = OldDefaultFontSize
                mFonts.BaseFonts_Reset()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Setting DialogResult closes the form when it is shown modally.
        If e.KeyCode = Keys.Escape Then Me.DialogResult = DialogResult.Cancel
    End Sub


    Private Sub ZendariaPrintPreview1_PageIndexChanged(ByVal PageIndex As Integer, ByVal PageCount As Integer) Handles ZendariaPrintPreview1.PageIndexChanged
        Try
            ' PageIndex is zero-based: with five pages, index 0 shows "Page 1 of 5", Next stays
            ' enabled for indices 0 to 3 and Prev for 1 to 4.
            lb_Status.Text = "Preview: Page " & PageIndex + 1 & " of " & PageCount
            ZendariaPrintPreview1.pic_Main.Image = prPage.PreView(PageIndex)

            cmd_NextPage.Enabled = (PageIndex < (PageCount - 1))
            cmd_PrevPage.Enabled = (PageIndex > 0)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub StartPreview()
        Try
            'method for previewing a document
            If prPage Is Nothing Then Exit Sub
            ' PagesBreak lays the document out and returns its page count, which is kept both on
            ' the page and in the shared print settings.
            prPage.PageCount = prPage.PagesBreak
            mZendariaPrint.PrintSettings.PageCount = prPage.PageCount
            With ZendariaPrintPreview1
                ' The lock keeps the scroll bar's own change handling from reacting while its
                ' value and range are reset here.
                .Lock_VScrollBar1_ValueChanged = True
                .VScrollBar1.Value = 0
                ' A single page still gets a Maximum of 1 and both paging buttons are disabled;
                ' five pages give a Maximum of 4, one step per page index.
                If (prPage.PageCount <= 1) Then
                    .VScrollBar1.Maximum = 1
                    cmd_NextPage.Enabled = False
                    cmd_PrevPage.Enabled = False
                Else
                    .VScrollBar1.Maximum = prPage.PageCount - 1
                End If
                .Lock_VScrollBar1_ValueChanged = False
            End With

            lb_Status.Text = "Preview: Page " & prPage.PageIndex + 1 & " of " & prPage.PageCount
            ZendariaPrintPreview1.pic_Main.Image = prPage.PreView

            mZendariaPrint.PrintSettings.InitInMarginButtonRecs()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmPrintPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            nud_Adjust.Maximum = 150
            ' The default printer's paper sizes are searched for the first A4 entry; GetPageSizeOK
            ' is set only when one is found, so a printer without A4 is searched again on the next
            ' load.
            If mZendariaPrint.GetPageSizeOK = False Then
                Try
                    Dim objPrinter As New System.Drawing.Printing.PrinterSettings
                    For Each objPaper As System.Drawing.Printing.PaperSize In objPrinter.PaperSizes
                        If objPaper.Kind = Drawing.Printing.PaperKind.A4 Then
                            mZendariaPrint.PrintPaperSize = objPaper
                            mZendariaPrint.GetPageSizeOK = True
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                End Try
            End If
            
            ZendariaPrintPreview1.Myparent = Me

            ' The smaller font is applied before StartPreview so the first layout already uses it;
            ' the old name and size are saved first for FormClosing.
            If (prPage IsNot Nothing) AndAlso _
             prPage.GetType.ToString.EndsWith("prVatLieu_cCuocOto_CaoBang") Then
                OldDefaultFontName = mFonts.DefaultFontName
                OldDefaultFontSize = mFonts.DefaultFontSize
                mFonts.DefaultFontSize = mFonts.DefaultFontSize - 0.5
                mFonts.BaseFonts_Reset()
            End If

            ' The page is laid out before the control receives it, and FitPage(True) then sizes
            ' the first view to fit.
            StartPreview()
            With ZendariaPrintPreview1
                .prPage = prPage
                .FitPage(True, 0, 0)
            End With

            Lock_chk_ShowMarginGrids_CheckedChanged = True
            chk_ShowMarginGrids.Checked = mZendariaPrint.ShowMarginGrids
            Lock_chk_ShowMarginGrids_CheckedChanged = False

            ' The fitted scale is shown as a whole percentage clamped to the up-down's range:
            ' 0.874 rounds to 87, while a fit of 1.62 becomes 150 and the control's ScaleFactor is
            ' set back to 1.5 to match.
            Lock_nud_Adjust_ValueChanged = True
            Dim pct As Double = EtaMath.mMath.Round(ZendariaPrintPreview1.ScaleFactor * 100, 0)
            If pct < nud_Adjust.Minimum Then
                pct = nud_Adjust.Minimum
                ZendariaPrintPreview1.ScaleFactor = pct / 100
            ElseIf pct > nud_Adjust.Maximum Then
                pct = nud_Adjust.Maximum
                ZendariaPrintPreview1.ScaleFactor = pct / 100
            End If

            nud_Adjust.Value = pct
            Lock_nud_Adjust_ValueChanged = False

            ' A page laid out from a sheet's table (the quantities sheet's) has no worksheet.
            If ZendariaPrintPreview1.prPage.WS Is Nothing Then Exit Sub
            ' The black-and-white box starts from the worksheet's own page setup.
            With CType(ZendariaPrintPreview1.prPage.WS, IWorksheet)
                With .PageSetup
                    chk_BlackAndWhite.Checked = .BlackAndWhite
                End With
            End With
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Public entry point; the body lives in _RePreview.
    ''' </summary>
    Public Sub RePreview(Optional ByVal ReAutoCelWidth As Boolean = True)
        _RePreview(ReAutoCelWidth)
    End Sub

    Private Sub _RePreview(Optional ByVal ReAutoCelWidth As Boolean = True)

        Try
            Me.Cursor = Cursors.WaitCursor
            ' ReAutoCelWidth is passed straight to PagesBreak. The column-width and margin-grid
            ' handlers pass False, and every other caller uses the default True.
            prPage.PageCount = prPage.PagesBreak(ReAutoCelWidth)
            lb_Status.Text = "Preview: Page " & prPage.PageIndex + 1 & " of " & prPage.PageCount
            With ZendariaPrintPreview1
                .Lock_VScrollBar1_ValueChanged = True
                ' The current page index is kept rather than jumping back to the first page as
                ' StartPreview does.
                .VScrollBar1.Value = prPage.PageIndex
                If (prPage.PageCount <= 1) Then
                    .VScrollBar1.Maximum = 1
                    cmd_NextPage.Enabled = False
                    cmd_PrevPage.Enabled = False
                Else
                    .VScrollBar1.Maximum = prPage.PageCount - 1
                End If
                .Lock_VScrollBar1_ValueChanged = False
                .prPage = prPage
                ' Passing the control's Fitted value keeps whichever fit or zoom mode the user
                ' last chose.
                .FitPage(ZendariaPrintPreview1.Fitted, 0, 0)
                .pic_Main.Image = prPage.PreView
            End With

            mZendariaPrint.PrintSettings.InitInMarginButtonRecs()
        Catch ex As Exception
        Finally
            ' The cursor is reset here so it returns to normal even when the layout throws.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmd_Landscape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Landscape.Click
        Try
            ' The shared setting is flipped first, and the worksheet orientation below is made to
            ' follow it.
            mZendariaPrint.PrintSettings.Landscape = Not mZendariaPrint.PrintSettings.Landscape
            ' A page without a worksheet has no page setup to turn: the shared setting lays it out.
            If ZendariaPrintPreview1.prPage.WS Is Nothing Then Me.RePreview() : Exit Sub
            With CType(ZendariaPrintPreview1.prPage.WS, IWorksheet).PageSetup
                If mZendariaPrint.PrintSettings.Landscape Then
                    .Orientation = SpreadsheetGear.PageOrientation.Landscape
                Else
                    .Orientation = SpreadsheetGear.PageOrientation.Portrait
                End If
            End With
            Me.RePreview()
        Catch ex As Exception
        Finally
            ' Focus goes back to the preview's txt_Focus box whether or not the toggle succeeded.
            ZendariaPrintPreview1.txt_Focus.Focus()
        End Try
    End Sub

    Private Sub cmd_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Print.Click
        Try
            Dim frm As New frmPrintDialog
            ' The dialog starts from the shared settings converted to printer settings.
            frm.prSetting = mZendariaPrint.PrintSettings.ToPrinterSettings
            If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                With mZendariaPrint.PrintSettings
                    ' On OK, the chosen printer, collation, copy count and page range are copied
                    ' back into the shared settings before prPage.Print runs; on cancel nothing
                    ' changes and nothing prints.
                    .PrinterName = frm.prSetting.PrinterName
                    .Collate = frm.prSetting.Collate
                    .Copies = frm.prSetting.Copies
                    .PrintRange = frm.prSetting.PrintRange
                    .FromPage = frm.prSetting.FromPage
                    .ToPage = frm.prSetting.ToPage
                End With
                prPage.Print()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "frmPrintPreview.cmd_Print_Click", "", Nothing)
        End Try
    End Sub

    Private Sub cmd_NextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_NextPage.Click, cmd_PrevPage.Click
        With ZendariaPrintPreview1
            ' Next and Prev share one handler and are told apart by the sender's control name.
            If (sender.Name = cmd_NextPage.Name) Then
                .NextPage()
            Else
                .PrevPage()
            End If
        End With
    End Sub

    Private Sub txt_StartPageNum_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt_StartPageNum.KeyPress
        ' Any key other than a digit or backspace is replaced with Chr(0), which drops it.
        If Not ("0123456789" & vbBack).Contains(e.KeyChar) Then e.KeyChar = Chr(0)
    End Sub

    Private Sub txt_StartPageNum_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_StartPageNum.LostFocus
        Try
            ' Text that is not numeric, including an empty box, is reset to "1". The preview is
            ' redrawn only when the start number actually changes, for example from 1 to 3.
            Dim tmp As String = Trim(txt_StartPageNum.Text)
            If Not IsNumeric(tmp) Then
                tmp = "1"
                txt_StartPageNum.Text = tmp
            Else
                tmp = Converts.ToInt(tmp, 1)
            End If
            If mZendariaPrint.PrintSettings.StartPageNum <> tmp Then
                mZendariaPrint.PrintSettings.StartPageNum = tmp
                ZendariaPrintPreview1.pic_Main.Image = prPage.PreView
            End If
        Catch ex As Exception
            mEEr.Report(ex, "frmPrintPreview.txt_StartPageNum_LostFocus", "", Nothing)
        End Try
    End Sub

    Private Sub cmd_Zoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Zoom.Click
        Try
            With ZendariaPrintPreview1
                .FitPage(Not .Fitted, 0, 0)
            End With
        Catch ex As Exception
            mEEr.Report(ex, "frmPrintPreview.cmd_Zoom_Click", "", Nothing)
        End Try
    End Sub

    Private Sub cmd_Setup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Setup.Click
        Try
            Dim frm As New frmPageSetup
            ' Page setup margins are held in points, at 72 per inch, and the dialog shows inches
            ' to three decimals: a left margin of 54 points appears as 0.750.
            With CType(ZendariaPrintPreview1.prPage.WS, IWorksheet).PageSetup
                frm.Landscape = mZendariaPrint.PrintSettings.Landscape
                frm.PrintRangeAddr = mZendariaPrint.PrintSettings.PrintRangeAddr
                frm.TitleRows = .PrintTitleRows
                frm.chk_BlackAndWhite.Checked = .BlackAndWhite
                frm.txt_MarginLeft.Text = Converts.FormatDouble(.LeftMargin / 72, 3, True, False)
                frm.txt_MarginRight.Text = Converts.FormatDouble(.RightMargin / 72, 3, True, False)
                frm.txt_MarginTop.Text = Converts.FormatDouble(.TopMargin / 72, 3, True, False)
                frm.txt_MarginBottom.Text = Converts.FormatDouble(.BottomMargin / 72, 3, True, False)

                ' On cancel, leaving here writes nothing back, though Finally still returns focus
                ' to the preview.
                If frm.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub

                .PrintArea = frm.PrintRangeAddr
                If frm.Landscape Then
                    .Orientation = PageOrientation.Landscape
                Else
                    .Orientation = PageOrientation.Portrait
                End If

                .BlackAndWhite = frm.chk_BlackAndWhite.Checked
                .PrintTitleRows = frm.TitleRows
                ' Each margin has a comma changed to a dot before conversion, so "0,75" is read
                ' like "0.75"; text that cannot be converted gives 0. Multiplying by 72 turns
                ' inches back into points.
                .LeftMargin = Converts.ToDbl(frm.txt_MarginLeft.Text.Replace(",", "."), 0) * 72
                .RightMargin = Converts.ToDbl(frm.txt_MarginRight.Text.Replace(",", "."), 0) * 72
                .TopMargin = Converts.ToDbl(frm.txt_MarginTop.Text.Replace(",", "."), 0) * 72
                .BottomMargin = Converts.ToDbl(frm.txt_MarginBottom.Text.Replace(",", "."), 0) * 72
            End With

            ' MakeNew rebuilds the page from the changed worksheet setup before RePreview lays it
            ' out again.
            ZendariaPrintPreview1.prPage.MakeNew()
            Me.RePreview()
        Catch ex As Exception
            mEEr.Report(ex, "frmPrintPreview.cmd_Setup_Click", "", Nothing)
        Finally
            ZendariaPrintPreview1.txt_Focus.Focus()
        End Try
    End Sub

    Private Sub cmd_GopY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_GopY.Click
     
    End Sub

    Private Sub chk_ShowMarginGrids_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_ShowMarginGrids.CheckedChanged
        If Lock_chk_ShowMarginGrids_CheckedChanged Then Exit Sub

        Try
            ' The margin-grid choice is stored in the shared print state, and the page is laid out
            ' again without automatic column widths.
            mZendariaPrint.ShowMarginGrids = chk_ShowMarginGrids.Checked
            Me.RePreview(False)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Public so code holding this form can replace the page's column widths directly.
    ''' </summary>
    Public Sub SelColwidths(ByVal NewColwidths() As Integer)
        ZendariaPrintPreview1.prPage.ColWidths = NewColwidths
    End Sub

    Private Sub cmd_EditColWidths_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_EditColWidths.Click
        Try
            Dim frm As New frmEditColumnwidth
            frm.ColWidths = ZendariaPrintPreview1.prPage.ColWidths
            ' The dialog is given a reference to this form.
            frm.MyParent = Me
            frm.ShowDialog()
            ' Widths are applied and the page laid out again only when the dialog reports a
            ' change; False keeps the widths just chosen from going through PagesBreak's automatic
            ' width pass.
            If frm.Changed Then
                SelColwidths(frm.ColWidths)
                Me.RePreview(False)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "cmd_EditColWidths_Click", "", Nothing)
        End Try
    End Sub

    Private Sub nud_Adjust_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nud_Adjust.ValueChanged
        If Lock_nud_Adjust_ValueChanged Then Exit Sub

        Try
            With ZendariaPrintPreview1
                If .prPage Is Nothing Then Exit Sub

                ' The up-down holds a percentage and the page stores a fraction: a value of 85
                ' sets ScaleFactor to 0.85 before the page is laid out again.
                Dim pct As Single = CSng(nud_Adjust.Value / 100)
                .prPage.ScaleFactor = pct

                Dim tmp() As String = Split(.prPage.GetType.ToString, ".")
                Dim prType As String = tmp(tmp.Length - 1)

                Me.RePreview()
            End With
        Catch ex As Exception
            mEEr.Report(ex, "nud_Adjust_ValueChanged", "", Nothing)
        End Try
    End Sub

    Private Sub lb_Adjust_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_Adjust.Click

    End Sub

    Private Sub lb_Adjust_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lb_AdjustPer.MouseDoubleClick, lb_Adjust.MouseDoubleClick
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' A left double-click resets the zoom to 100 percent; if the value changes, the
            ' ValueChanged handler re-lays out the page.
            nud_Adjust.Value = 100
        End If
    End Sub

    Private Sub lk_ChuKy_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lk_ChuKy.LinkClicked

    End Sub

    Private Sub chk_BlackAndWhite_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_BlackAndWhite.CheckedChanged
        If Lock_chk_BlackAndWhite_CheckedChanged Then Exit Sub

        Try

            ' The choice is written to the worksheet's page setup, then MakeNew rebuilds the page
            ' and RePreview redraws it.
            CType(ZendariaPrintPreview1.prPage.WS, IWorksheet).PageSetup.BlackAndWhite = chk_BlackAndWhite.Checked
            ZendariaPrintPreview1.prPage.MakeNew()
            Me.RePreview()
        Catch ex As Exception
            mEEr.Report(ex, "chk_BlackAndWhite_CheckedChanged", "", Nothing)
        End Try
    End Sub

End Class
