' Handlers for the grid's Format context menu, a column auto-sizer, and a routine that normalises
' work-item codes in the selected rows. Each format action follows the same path: read the current
' format of RangeSelected with _GetFormat, show a dialog or colour menu, write each chosen
' attribute back with _SetFormat, then call Draw to repaint. Background colour sub-menus are built
' lazily the first time they open, and their clicks are resolved by reading a pixel from the
' clicked item's swatch image. Exceptions in the handlers go to mEEr.Report instead of reaching
' the caller.
Imports BrameNix
Imports MiraLio

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl


#Region " Menu Format "

    Private Sub mnu_Font_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Font.Click
        Try
            ' TryCast yields Nothing when _GetFormat returns no Font, so the dialog then opens
            ' with a blank name, size 0 and three-state checkboxes.
            Dim fnt As Font = TryCast(_GetFormat(RangeSelected, "Font"), Font)
            Dim f As New frmFormatFont()
            If Not fnt Is Nothing Then
                f.FontName = fnt.Name
                f.FontSize = fnt.Size
                f.chk_FontBold.Checked = fnt.Bold
                f.chk_FontItalic.Checked = fnt.Italic
                f.chk_FontUnderline.Checked = fnt.Underline
                f.chk_FontStrikeout.Checked = fnt.Strikeout
            Else
                f.FontName = ""
                f.FontSize = 0
                f.chk_FontBold.CheckState = CheckState.Indeterminate
                f.chk_FontItalic.CheckState = CheckState.Indeterminate
                f.chk_FontUnderline.CheckState = CheckState.Indeterminate
                f.chk_FontStrikeout.CheckState = CheckState.Indeterminate
            End If
            If Not f.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Return
            End If

            If fnt Is Nothing Then fnt = New Font("Times New Roman", 11, FontStyle.Regular)
            ' Each attribute is written separately and only when the user set it, so cells keep
            ' their own values for everything left blank or indeterminate.
            If Not f.FontName = "" Then _SetFormat(RangeSelected, "FontName", f.FontName, True)
            If f.FontSize > 0 Then _SetFormat(RangeSelected, "FontSize", f.FontSize, True)
            If Not f.chk_FontBold.CheckState = CheckState.Indeterminate Then _SetFormat(RangeSelected, "FontBold", f.chk_FontBold.Checked, True)
            If Not f.chk_FontItalic.CheckState = CheckState.Indeterminate Then _SetFormat(RangeSelected, "FontItalic", f.chk_FontItalic.Checked, True)
            If Not f.chk_FontUnderline.CheckState = CheckState.Indeterminate Then _SetFormat(RangeSelected, "FontUnderline", f.chk_FontUnderline.Checked, True)
            If Not f.chk_FontStrikeout.CheckState = CheckState.Indeterminate Then _SetFormat(RangeSelected, "FontStrikeout", f.chk_FontStrikeout.Checked, True)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_Font_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_FormatCells_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_FormatCells.Click
        Try
            Dim frm As New frmFormatCells()
            frm.ShowDialog(Me)
        Catch ex As Exception
            mEEr.Report(ex, "mnu_FormatCells_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_ForeColor_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_ForeColor.DropDownItemClicked
        Try
            ' The context menu is closed first so it does not stay open over the colour dialog.
            CMS_Grid.Close()
            Dim n As String = e.ClickedItem.Name
            Dim selColor As Color = Color.Black
            Select Case n
                ' The Default item applies Color.Transparent instead of a real colour.
                Case mnu_ForeColor_Default.Name
                    selColor = Color.Transparent
                Case mnu_ForeColor_OtherColor.Name
                    Dim frm As New ColorDialog
                    If Not frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        Return
                    End If
                    selColor = frm.Color
                ' Preset items carry a solid swatch image, so the pixel at (1,1) is that item's
                ' colour.
                Case Else
                    Dim bm As Bitmap = e.ClickedItem.Image
                    selColor = bm.GetPixel(1, 1)

            End Select
            _SetFormat(RangeSelected, "ForeColor", selColor, True)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_ForeColor_DropDownItemClicked", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_BackColor_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_BackColor.DropDownItemClicked
        Try
            CMS_Grid.Close()
            Dim n As String = e.ClickedItem.Name
            Dim selColor As Color = Color.Black
            Select Case n
                Case mnu_BackColor_Default.Name
                    selColor = Color.Transparent
                Case mnu_BackColor_OtherColor.Name
                    Dim frm As New ColorDialog
                    If Not frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        Return
                    End If
                    selColor = frm.Color
                Case Else
                    ' Same swatch-sampling rule as the foreground menu; an item with no image
                    ' leaves bm as Nothing, and the resulting exception is reported by the Catch
                    ' block.
                    Dim bm As Bitmap = e.ClickedItem.Image
                    selColor = bm.GetPixel(1, 1)

            End Select
            _SetFormat(RangeSelected, "BackColor", selColor, True)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_BackColor_DropDownItemClicked", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' sender is typed Object, so DropDownItems, Image and Text are resolved late at run time.
    ''' </summary>
    Private Sub mnu_BackColor_s_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_BackColor_Black.DropDownOpening, mnu_BackColor_DarkRed.DropDownOpening, mnu_BackColor_Red.DropDownOpening, mnu_BackColor_Orange.DropDownOpening, mnu_BackColor_Yellow.DropDownOpening, mnu_BackColor_LightGreen.DropDownOpening, mnu_BackColor_Green.DropDownOpening, mnu_BackColor_LightBlue.DropDownOpening, mnu_BackColor_Blue.DropDownOpening, mnu_BackColor_DarkBlue.DropDownOpening, mnu_BackColor_Purple.DropDownOpening
        Try
            ' Once built, the sub-menu holds five items, so a count above one means it was filled
            ' on an earlier opening and is not rebuilt.
            If sender.DropDownItems.Count > 1 Then
                Return
            End If
            Dim bm As Bitmap = sender.Image
            If bm Is Nothing Then Return

            Dim cBase As Color = bm.GetPixel(1, 1)
            Dim cBorder As Color = Color.FromArgb(226, 228, 231)
            Dim i As Integer = 0
            Dim r, g, b As Integer
            r = cBase.R
            g = cBase.G
            b = cBase.B
            With sender.DropDownItems
                .Clear()
                ' j = 1 to 5 gives alpha 51, 102, 153, 204 and 255, so a Red item gets entries
                ' such as "Red   102" whose swatch is red at that opacity.
                For j As Integer = 1 To 5
                    i = j * 51
                    bm = New Bitmap(16, 16)
                    Dim gr As Graphics = Graphics.FromImage(bm)
                    gr.Clear(Color.FromArgb(i, r, g, b))
                    Using pBorder As New Pen(cBorder)
                        gr.DrawRectangle(pBorder, 0, 0, 16, 16)
                    End Using
                    ' Each Graphics is disposed here, while the bitmap stays alive as the menu
                    ' item's image.
                    gr.Dispose()
                    .Add(sender.Text & "   " & i, bm)
                Next
            End With
        Catch ex As Exception
            mEEr.Report(ex, "mnu_BackColor_s_DropDownOpening", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Clicks on the generated sub-items land here; sampling pixel (1,1) returns the swatch's
    ''' colour including its alpha, so "Red   102" applies red with alpha 102.
    ''' </summary>
    Private Sub mnu_BackColor_s_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_BackColor_Black.DropDownItemClicked, mnu_BackColor_White.DropDownItemClicked, mnu_BackColor_DarkRed.DropDownItemClicked, mnu_BackColor_Red.DropDownItemClicked, mnu_BackColor_Orange.DropDownItemClicked, mnu_BackColor_Yellow.DropDownItemClicked, mnu_BackColor_LightGreen.DropDownItemClicked, mnu_BackColor_Green.DropDownItemClicked, mnu_BackColor_LightBlue.DropDownItemClicked, mnu_BackColor_Blue.DropDownItemClicked, mnu_BackColor_DarkBlue.DropDownItemClicked, mnu_BackColor_Purple.DropDownItemClicked
        Try
            Dim bm As Bitmap = e.ClickedItem.Image
            _SetFormat(RangeSelected, "BackColor", bm.GetPixel(1, 1), True)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_BackColor_s_DropDownItemClicked", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_Comment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_Comment.Click
        Try
            ' Unlike the colour handlers, this returns quietly when nothing is selected.
            If RangeSelected Is Nothing Then Return
            ' The comment text is stored under the "Value" key of the selection's format and is
            ' edited with "" as the fallback.
            Dim s As String = Converts.ToStr(_GetFormat(RangeSelected, "Value"), "")
            Dim f As New frmComment
            f.TextBox1.Text = s
            If Not f.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Return
            End If
            s = f.TextBox1.Text
            _SetFormat(RangeSelected, "Value", s, True)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_Comment_Click", "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Moving the pointer onto the comment panel or its text box hides the panel.
    ''' </summary>
    Private Sub txt_Comment_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pn_Comment.MouseEnter, txt_Comment.MouseEnter
        pn_Comment.Visible = False
    End Sub


    ''' <summary>
    ''' Draws a black frame that stops 3 pixels short of the right and bottom edges, then fills that
    ''' margin with two dim gray lines on each side, offset 3 pixels from the top and left, giving a
    ''' drop-shadow look.
    ''' </summary>
    Private Sub pn_Comment_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Comment.Paint
        Dim g As Graphics = e.Graphics
        g.DrawRectangle(Pens.Black, New Rectangle(0, 0, sender.Width - 3, sender.Height - 3))

        g.DrawLine(Pens.DimGray, sender.Width - 2, 3, sender.Width - 2, sender.Height)
        g.DrawLine(Pens.DimGray, sender.Width - 1, 3, sender.Width - 1, sender.Height)
        g.DrawLine(Pens.DimGray, 3, sender.Height - 2, sender.Width, sender.Height - 2)
        g.DrawLine(Pens.DimGray, 3, sender.Height - 1, sender.Width, sender.Height - 1)


        g = Nothing
    End Sub

    Friend Sub ShowForm_FormatCells()
        ' With no selection the user gets a message box and no dialog.
        If RangeSelected Is Nothing Then
            MsgBox("Bạn chưa chọn Cell nào.", MsgBoxStyle.Exclamation)
            Return
        End If
        Dim f As New frmFormatCells
        Dim fnt As Font = TryCast(_GetFormat(RangeSelected, "Font"), Font)

        ' The font fields are pre-filled only when the selection yields a single Font; otherwise
        ' they keep the dialog's defaults.
        If Not fnt Is Nothing Then
            f.txt_FontName.Text = fnt.Name
            f.txt_FontSize.Text = fnt.Size
            f.txt_FontStyle.Text = fnt.Style
        End If

        f.ShowDialog(Me)

    End Sub


    Private Sub mnu_ForeColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_ForeColor.Click

    End Sub

#End Region
#Region " Load Grid "

    ''' <summary>
    ''' Widens the amount columns 17 to 20 so their formatted values fit in the 11-point base font,
    ''' and only ever makes a column wider.
    ''' </summary>
    Private Sub AutoColWidths(ByVal gr As Graphics, Optional ByVal TuDongHienCot_VLp_NeuCo_VLp As Boolean = False)
        Try
            ' Only rows with a non-empty MSCV are measured; an empty result returns with no width
            ' changes.
            Dim rows() As DataRow = TLData.Data.Select("(MSCV<>'')")
            If rows Is Nothing Then Return
            If rows.Length = 0 Then Return
            Dim wThanhTien As Double = 0
            Dim wGTVLp As Double = 0
            Dim wGTNC As Double = 0
            Dim wGTM As Double = 0
            Dim r As DataRow
            Dim c As String
            Dim w As Double
            For i As Integer = 0 To rows.Length - 1
                r = rows(i)
                ' Values are formatted with zero decimals, as they are shown, before measuring; an
                ' empty string counts as width 0.
                c = Converts.FormatDouble(r(17), 0, False, True)
                w = 0
                If Not c = "" Then w = gr.MeasureString(c, mFonts.BaseFonts_11, New SizeF(300, 24), mStringFormats.StrFormatTopRight).Width
                ' The running maximum keeps 2 pixels of padding above the widest measured text.
                If w > wThanhTien Then wThanhTien = w + 2
                c = Converts.FormatDouble(r(18), 0, False, True)
                w = 0
                If Not c = "" Then w = gr.MeasureString(c, mFonts.BaseFonts_11, New SizeF(300, 24), mStringFormats.StrFormatTopRight).Width
                If w > wGTVLp Then wGTVLp = w + 2
                c = Converts.FormatDouble(r(19), 0, False, True)
                w = 0
                If Not c = "" Then w = gr.MeasureString(c, mFonts.BaseFonts_11, New SizeF(300, 24), mStringFormats.StrFormatTopRight).Width
                If w > wGTNC Then wGTNC = w + 2
                c = Converts.FormatDouble(r(20), 0, False, True)
                w = 0
                If Not c = "" Then w = gr.MeasureString(c, mFonts.BaseFonts_11, New SizeF(300, 24), mStringFormats.StrFormatTopRight).Width
                If w > wGTM Then wGTM = w + 2
            Next

            ' A column is widened only when its stored width is above zero and narrower than the
            ' measured text.
            If ColWidths(17) > 0 AndAlso wThanhTien > ColWidths(17) Then
                Columns(17).Width = wThanhTien
            End If
            ' Column 18 is also handled when the caller passes True, even if its stored width is
            ' 0; it then ticks chk_ShowCols_VLPhu, enforces a 55-pixel minimum and gives column 14
            ' the same width.
            If ColWidths(18) > 0 Or TuDongHienCot_VLp_NeuCo_VLp Then
                If wGTVLp > ColWidths(18) Then
                    chk_ShowCols_VLPhu.Checked = True
                    If wGTVLp < 55 Then wGTVLp = 55

                    Columns(14).Width = wGTVLp
                    Columns(18).Width = wGTVLp
                End If
            End If
            If ColWidths(19) > 0 AndAlso wGTNC > ColWidths(19) Then
                Columns(19).Width = wGTNC
            End If
            If ColWidths(20) > 0 AndAlso wGTM > ColWidths(20) Then
                Columns(20).Width = wGTM
            End If
            ' Header ranges are rebuilt after the widths change.
            InitHeaderRanges()
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.AutoColWidths", "", Nothing)
        End Try
    End Sub

#End Region
#Region " Auto Fix MSCVs "

    ''' <summary>
    ''' Returns the number of MSCV cells rewritten in the selected rows.
    ''' </summary>
    Friend Function AutoFixSelectedMSCVs(Optional ByVal DrawWhenChanged As Boolean = False) As Integer
        Return _AutoFixSelectedMSCVs(DrawWhenChanged)
    End Function
    Private Function _AutoFixSelectedMSCVs(Optional ByVal DrawWhenChanged As Boolean = False) As Integer
        Dim iCells As Integer = 0
        Try
            If RangeSelected Is Nothing Then Return iCells
            If RangeSelected.RowCount = 0 Then Return iCells

            Dim MSCV As String, MSCVRefined As String
            Dim Row As DataRow
            Dim CanBeFix As Boolean
            ' Walks every row from the selection's top to its bottom index; rows that come back as
            ' Nothing are skipped.
            For iRow As Integer = RangeSelected.RowIndex To RangeSelected.BottomRowIndex
                Row = Me(iRow)
                CanBeFix = False
                If Not Row Is Nothing Then
                    ' The code is trimmed and upper-cased, and all inner spaces are removed, so
                    ' "ab 1234 x" becomes "AB1234X".
                    MSCV = Converts.ToStr(Row("MSCV"), "").Trim.ToUpper
                    If Not MSCV = "" Then
                        MSCVRefined = MSCV.Replace(" ", "")
                        If Not MSCVRefined = "" AndAlso MSCVRefined.Length >= 7 Then
                            ' A comma in the third position is turned into a dot, which makes the
                            ' code count as already formatted: "AB,1234" becomes "AB.1234" and is
                            ' left unchanged.
                            If MSCVRefined.Chars(2) = "," Then MSCVRefined = MSCVRefined.Replace(",", ".")
                            If Not MSCVRefined.Contains(".") Then
                                ' The first two letters must form an allowed prefix, for example A
                                ' followed by A to L or D followed by A or B; any other first
                                ' letter is never fixed.
                                Select Case MSCVRefined.Chars(0)
                                    Case "A"
                                        If "A" <= MSCVRefined.Chars(1) And MSCVRefined.Chars(1) <= "L" Then CanBeFix = True
                                    Case "B"
                                        If "A" <= MSCVRefined.Chars(1) And MSCVRefined.Chars(1) <= "D" Then CanBeFix = True
                                    Case "C"
                                        If "A" <= MSCVRefined.Chars(1) And MSCVRefined.Chars(1) <= "S" Then CanBeFix = True
                                    Case "D"
                                        If "A" <= MSCVRefined.Chars(1) And MSCVRefined.Chars(1) <= "B" Then CanBeFix = True
                                    Case "S"
                                        If "A" <= MSCVRefined.Chars(1) And MSCVRefined.Chars(1) <= "C" Then CanBeFix = True
                                    Case "X"
                                        If "A" <= MSCVRefined.Chars(1) And MSCVRefined.Chars(1) <= "P" Then CanBeFix = True
                                End Select

                                If CanBeFix Then
                                    CanBeFix = False
                                    ' The four characters after the prefix must be digits, and the
                                    ' length check above guarantees they exist.
                                    If "0" <= MSCVRefined.Chars(2) And MSCVRefined.Chars(2) <= "9" And _
                                       "0" <= MSCVRefined.Chars(3) And MSCVRefined.Chars(3) <= "9" And _
                                       "0" <= MSCVRefined.Chars(4) And MSCVRefined.Chars(4) <= "9" And _
                                       "0" <= MSCVRefined.Chars(5) And MSCVRefined.Chars(5) <= "9" Then _
                                       CanBeFix = True
                                End If
                                If CanBeFix Then
                                    ' A dot goes after the prefix: "AB1234X" is stored as
                                    ' "AB.1234X", with the cleaned, upper-case form written back
                                    ' to the row.
                                    MSCVRefined = MSCVRefined.Insert(2, ".")
                                    Row("MSCV") = MSCVRefined
                                    iCells += 1
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            mEEr.Report(ex, "_AutoFixSelectedMSCVs", "", Nothing)
        End Try
        ' Draw runs only if the caller asked for it and at least one cell changed; after an
        ' exception the count of cells changed so far is still returned.
        If DrawWhenChanged And iCells > 0 Then
            Draw()
        End If
        Return iCells
    End Function

#End Region
    ''' <summary>
    ''' Gives the assembly read and write access to _OldDMNoteInitRowIndex with no range checks.
    ''' </summary>
    Friend Property OldDMNoteInitRowIndex() As Integer
        Get
            Return _OldDMNoteInitRowIndex
        End Get
        Set(ByVal value As Integer)
            _OldDMNoteInitRowIndex = value
        End Set
    End Property
End Class
