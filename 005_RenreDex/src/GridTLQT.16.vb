' Implements cell formatting, the copy marquee, column show and hide, and a full recalculation for
' the GridTLQT control. _SetFormat and _GetFormat share one walk: for each existing row in a Range
' they read the row's cell array from RowFormats, clip the columns to that array, and set or read
' the property named by a string key. _SetFormat snapshots TLData.Data before and after the edit
' for undo. The column checkboxes hide a column by setting its width to 0 and show it with a fixed
' width, then rebuild the header ranges and redraw, in that order.
Imports RenreDex.Zendaria.WelroVan
Imports MiraLio.WelroVan
Imports MiraLio.EtaUnReDo

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl


    '=============================
    'Copy - Paste
#Region " Copy - PasteSpecial "

#End Region


    ''' <summary>
    ''' Assigns value to the property named by key on every non-null cell in Range, skipping rows
    ''' where Me(i) or RowFormats(i) is Nothing. A key not in the Select Case changes no cell, but
    ''' the data is still marked changed and an undo entry is still stored.
    ''' </summary>
    Private Function _SetFormat(ByVal Range As Range, ByVal key As String, ByVal value As Object, Optional ByVal SetUnReDo As Boolean = True) As Boolean
        Dim UnReDo As cEtaUnReDoItem = Nothing
        ' The "before" snapshot is cloned ahead of any edit, so undo restores the state as it was
        ' before this call.
        If SetUnReDo Then UnReDo = New cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)
        ' If cloning set the OutOfMemory flag, the whole undo history is cleared to free memory
        ' and the snapshot is taken again.
        If MiraLio.EtaDataTable.mDataTable.OutOfMemory Then _UnRedo.Clear(True, True) : UnReDo = New cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"), Nothing, Nothing)

        Dim r As Range()

        For i As Integer = Range.RowIndex To Range.BottomRowIndex
            If Me(i) IsNot Nothing Then
                r = Me.RowFormats(i)
                If r IsNot Nothing Then
                    ' Columns are clipped to the row's own array: for a Range spanning columns 3
                    ' to 10 and a row array of length 6, j runs 3, 4, 5 only.
                    For j As Integer = Range.ColumnIndex To Math.Min(Range.RightColumnIndex, r.Length - 1)
                        If r(j) IsNot Nothing Then
                            With r(j)
                                Select Case key
                                    Case "Alignment"
                                        ' value is typed Object, so it is converted to each
                                        ' property's type at run time; this method has no Try, so
                                        ' a failed conversion propagates to the caller.
                                        .Alignment = value
                                    Case "BackColor"
                                        .BackColor = value
                                    Case "Font"
                                        .Font = value
                                    Case "FontName"
                                        .FontName = value
                                    Case "FontSize"
                                        .FontSize = value
                                    Case "FontBold"
                                        .FontBold = value
                                    Case "FontItalic"
                                        .FontItalic = value
                                    Case "FontStrikeout"
                                        .FontStrikeout = value
                                    Case "FontUnderline"
                                        .FontUnderline = value
                                    Case "ForeColor"
                                        .ForeColor = value
                                    Case "Format"
                                        .Format = value
                                    Case "StringFormat"
                                        .StringFormat = value
                                    Case "Text"
                                        .Text = value
                                    Case "VAlignment"
                                        .VAlignment = value
                                    Case "Value"
                                        .Value = value
                                End Select
                            End With
                        End If
                    Next j
                    ' The edited array is assigned back through RowFormats, so the property setter
                    ' sees the updated row.
                    Me.RowFormats(i) = r
                End If
            End If
        Next

        ' Flags the document as modified even when no cell matched.
        AppMain.DA.Changed = True
        ' Stores the "before" snapshot with a fresh "after" clone, so the undo manager holds both
        ' states of this edit.
        If SetUnReDo Then _UnRedo.Store(UnReDo, MiraLio.EtaDataTable.mDataTable.Clone(Me.TLData.Data, "GridTLQT"))
    End Function

    ''' <summary>
    ''' Returns the value that the key's property has across every non-null cell in Range, or
    ''' Nothing if Range is Nothing, no cell has a value, two values differ, or an exception occurs.
    ''' It uses the same row and column clipping as _SetFormat.
    ''' </summary>
    Private Function _GetFormat(ByVal Range As Range, ByVal key As String) As Object
        Try

            If Range Is Nothing Then Return Nothing
            Dim r As Range()
            Dim val As Object = Nothing

            For i As Integer = Range.RowIndex To Range.BottomRowIndex
                If Me(i) IsNot Nothing Then
                    r = Me.RowFormats(i)
                    If r IsNot Nothing Then
                        For j As Integer = Range.ColumnIndex To Math.Min(Range.RightColumnIndex, r.Length - 1)
                            If r(j) IsNot Nothing Then

                                Dim t As Object = Nothing
                                With r(j)
                                    Select Case key
                                        Case "Alignment" : t = .Alignment
                                        Case "BackColor" : t = .BackColor
                                        Case "Font" : t = .Font
                                        Case "FontName" : t = .FontName
                                        Case "FontSize" : t = .FontSize
                                        Case "FontBold" : t = .FontBold
                                        Case "FontItalic" : t = .FontItalic
                                        Case "FontStrikeout" : t = .FontStrikeout
                                        Case "FontUnderline" : t = .FontUnderline
                                        Case "ForeColor" : t = .ForeColor
                                        Case "Format" : t = .Format
                                        Case "StringFormat" : t = .StringFormat
                                        Case "Text" : t = .Text
                                        Case "VAlignment" : t = .VAlignment
                                        Case "Value" : t = .Value
                                    End Select
                                End With
                                ' Cells whose property is Nothing are ignored, so BackColor values
                                ' Red, Nothing, Red give Red.
                                If t IsNot Nothing Then
                                    ' The first non-null value is taken as the reference, and any
                                    ' later value that MiraLio.Checks.IsEquals reports as
                                    ' different returns Nothing at once. For example, Red then
                                    ' Blue returns Nothing without scanning further.
                                    If val IsNot Nothing AndAlso _
                                            Not MiraLio.Checks.IsEquals(val, t) Then
                                        Return Nothing
                                    Else
                                        val = t
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            Return val

        Catch ex As Exception
            ' Errors are reported and turned into Nothing, so callers cannot tell a failure from
            ' mixed values.
            BrameNix.mEEr.Report(ex, "_GetFormat", "", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each tick redraws the marquee around CopyingRange on the Pic_Main bitmap. The rectangle is
    ''' offset by the row-header width and column-header height plus one, and StepMod Mod 2
    ''' alternates the phase between 1 and 0.
    ''' </summary>
    Private Sub tCopyingAnimation_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tCopyingAnimation.Tick
        Try
            StepMod += 1

            With Pic_Main
                ' The bitmap is drawn on in place and then assigned back to Image so the
                ' PictureBox shows the change.
                Dim b As Bitmap = CType(.Image, Bitmap)
                RenreDex.Zendaria.WelroVan.GridFunctions.CopyingAnimation(b, CopyingRange.Rectangle, Me.RowHeaderWidth + 1, Me.ColumnHeaderHeight + 1, StepMod Mod 2)
                .Image = b
            End With

            ' Keeps the counter bounded without breaking the alternation: the tick that reaches
            ' 1001 draws phase 1 and resets to 1, and the next tick gives 2, which is phase 0.
            If StepMod > 1000 Then StepMod = 1

        Catch ex As Exception
            ' Any exception stops the timer, so a failing draw is not retried on every tick.
            tCopyingAnimation.Enabled = False
        End Try

    End Sub

    ''' <summary>
    ''' Forwards mouse moves over UTraCV1 to the grid's own OnMouseMove. The event arguments are
    ''' passed unchanged, so their coordinates are relative to UTraCV1, not the grid.
    ''' </summary>
    Private Sub UTraCV1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UTraCV1.MouseMove
        Me.OnMouseMove(e)
    End Sub


    ''' <summary>
    ''' Any resize of the drawing surface rebuilds the scroll bars.
    ''' </summary>
    Private Sub Pic_Main_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pic_Main.SizeChanged
        InitScrollBar(-1)
    End Sub

    ''' <summary>
    ''' Shows columns 21 to 23 at width 50, or hides them at width 0. The StartUpOK and MeLoadOK
    ''' guard makes CheckedChanged events raised during startup or load do nothing, and exceptions
    ''' in the block are swallowed silently.
    ''' </summary>
    Private Sub chk_ShowCols_HeSo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_ShowCols_HeSo.CheckedChanged
        If AppMain.StartUpOK AndAlso Me.MeLoadOK Then
            Try
                If Me.chk_ShowCols_HeSo.Checked Then
                    Me.Columns(21).Width = 50
                    Me.Columns(22).Width = 50
                    Me.Columns(23).Width = 50
                Else
                    Me.Columns(21).Width = 0
                    Me.Columns(22).Width = 0
                    Me.Columns(23).Width = 0
                End If
                ' Header ranges depend on column widths, so they are rebuilt after the widths
                ' change and before Draw.
                InitHeaderRanges()
                Draw()
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Column 14 belongs to the DonGia group and column 18 to the ThanhTien group. Checking VLPhu
    ''' shows each one only if its group's checkbox is checked, and unchecking hides both.
    ''' </summary>
    Private Sub chk_ShowCols_VLPhu_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_ShowCols_VLPhu.CheckedChanged
        If AppMain.StartUpOK AndAlso Me.MeLoadOK Then
            Try
                If Me.chk_ShowCols_VLPhu.Checked Then
                    If chk_ShowCols_DonGia.Checked Then Me.Columns(14).Width = 80
                    If chk_ShowCols_ThanhTien.Checked Then Me.Columns(18).Width = 80
                Else
                    Me.Columns(14).Width = 0
                    Me.Columns(18).Width = 0
                End If
                InitHeaderRanges()
                Draw()
            Catch ex As Exception
            End Try
        End If
    End Sub
    Private Sub chk_ShowCols_ThanhTien_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_ShowCols_ThanhTien.CheckedChanged
        If AppMain.StartUpOK AndAlso Me.MeLoadOK Then
            Try
                ' VLPhu stays enabled only while DonGia or ThanhTien is checked, since it only
                ' affects columns in those groups.
                Me.chk_ShowCols_VLPhu.Enabled = Me.chk_ShowCols_DonGia.Checked Or Me.chk_ShowCols_ThanhTien.Checked
                If Me.chk_ShowCols_ThanhTien.Checked Then
                    Me.Columns(17).Width = 80
                    ' Column 18 needs both ThanhTien and VLPhu checked, so showing the group can
                    ' still leave it hidden.
                    If (Me.chk_ShowCols_VLPhu.Checked) Then
                        Me.Columns(18).Width = 80
                    End If
                    Me.Columns(19).Width = 80
                    Me.Columns(20).Width = 80
                Else
                    Me.Columns(17).Width = 0
                    Me.Columns(18).Width = 0
                    Me.Columns(19).Width = 0
                    Me.Columns(20).Width = 0
                End If
                InitHeaderRanges()
                Draw()
            Catch ex As Exception
            End Try
        End If
    End Sub
    Private Sub chk_ShowCols_DonGia_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_ShowCols_DonGia.CheckedChanged
        If AppMain.StartUpOK AndAlso Me.MeLoadOK Then
            Try
                ' Mirrors the ThanhTien handler for columns 13 to 16, with column 14 also gated by
                ' VLPhu.
                Me.chk_ShowCols_VLPhu.Enabled = Me.chk_ShowCols_DonGia.Checked Or Me.chk_ShowCols_ThanhTien.Checked
                If Me.chk_ShowCols_DonGia.Checked Then
                    Me.Columns(13).Width = 80
                    If (Me.chk_ShowCols_VLPhu.Checked) Then
                        Me.Columns(14).Width = 80
                    End If
                    Me.Columns(15).Width = 80
                    Me.Columns(16).Width = 80
                Else
                    Me.Columns(13).Width = 0
                    Me.Columns(14).Width = 0
                    Me.Columns(15).Width = 0
                    Me.Columns(16).Width = 0
                End If
                InitHeaderRanges()
                Draw()
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Shows or hides columns 5 to 11 together at width 80. Unlike the handlers above, it reports
    ''' exceptions instead of swallowing them.
    ''' </summary>
    Private Sub chk_ShowCols_KichThuoc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_ShowCols_KichThuoc.CheckedChanged
        If AppMain.StartUpOK AndAlso Me.MeLoadOK Then
            Try
                If Me.chk_ShowCols_KichThuoc.Checked Then
                    Me.Columns(5).Width = 80
                    Me.Columns(6).Width = 80
                    Me.Columns(7).Width = 80
                    Me.Columns(8).Width = 80
                    Me.Columns(9).Width = 80
                    Me.Columns(10).Width = 80
                    Me.Columns(11).Width = 80

                Else
                    Me.Columns(5).Width = 0
                    Me.Columns(6).Width = 0
                    Me.Columns(7).Width = 0
                    Me.Columns(8).Width = 0
                    Me.Columns(9).Width = 0
                    Me.Columns(10).Width = 0
                    Me.Columns(11).Width = 0
                End If
                ' TLData is told the new KichThuoc state before the header ranges are rebuilt and
                ' the grid is redrawn.
                Me.TLData.InitDaiRongCao(Me.chk_ShowCols_KichThuoc.Checked)
                InitHeaderRanges()
                Draw()
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "chk_ShowCols_KichThuoc_CheckedChanged", "", Nothing)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' This handler checks only MeLoadOK, not StartUpOK.
    ''' </summary>
    Private Sub chk_AnDienGiaiKL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_AnDienGiaiKL.CheckedChanged
        If Me.MeLoadOK Then
            Try
                ' Row layout is rebuilt only when AnDongDienGiaiKL returns True. GetRowTops runs
                ' first because InitScrollBar(StartRow) and Draw both use the recomputed row
                ' positions.
                If Me.TLData.AnDongDienGiaiKL(Me.chk_AnDienGiaiKL.Checked) Then
                    GetRowTops()
                    InitScrollBar(StartRow)
                    Draw()
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "chk_AnDienGiaiKL_CheckedChanged", "", Nothing)
            End Try
        End If
    End Sub

    '===================================================

    Private Sub mnu_TinhLaiDGKL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_TinhLaiDGKL.Click
        ' Clears VL_CuocOto588_HasLoaded, then runs XoaDuLieuThua, ResetGroupsLastRow,
        ' updateColKLuong, TinhLaiGT for LoaiDGEnum.All, and CalcSheet in that fixed order on
        ' TLData. The grid is redrawn once, after all steps finish, and any error is reported.
        Try

            AppMain.MyGD.VL_CuocOto588_HasLoaded = False
            With TLData
                .XoaDuLieuThua()
                .ResetGroupsLastRow()
                .updateColKLuong()
                .TinhLaiGT(BrameNix.mEnums.LoaiDGEnum.All, -1)
                .CalcSheet(-1)
            End With
            Draw()

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_TinhLaiDGKL_Click", "", Nothing)
        End Try
    End Sub

    Private Sub txt_Focus_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Focus.Move

    End Sub

End Class
