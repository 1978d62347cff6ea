' Runs the grid's right-click menu. When the menu opens, it marks the current preset table layout
' and copies the show/hide checkbox states onto the matching menu items. Each preset item resets
' those checkboxes and rebuilds the sheet. A preset handler runs only while StartUpOK is True and
' clears it while the checkboxes change. It then restores the flag, recomputes widths, resets the
' sheet columns, rebuilds header ranges, redraws and stores the preset name in TenBangPTVT for the
' next opening to read.
Option Strict Off
Option Explicit On

Imports System.ComponentModel

Partial Public Class GridPTVTQT
    Inherits UserControl

    ''' <summary>
    ''' Passed unchanged to SheetView.SetColumns by every preset handler.
    ''' </summary>
    Friend RowHeaderWidth As Integer
    ''' <summary>
    ''' Holds the active preset name. The menu item named "mnu_" plus this value is shown checked,
    ''' and an empty value checks mnu_BangKhac instead.
    ''' </summary>
    Friend TenBangPTVT As String

    Friend WithEvents mnu_HienVL As ToolStripMenuItem
    Friend WithEvents mnu_HienNC As ToolStripMenuItem
    Friend WithEvents mnu_HienTenNhomVT As ToolStripMenuItem
    Friend WithEvents mnu_HienMSVT As ToolStripMenuItem
    Friend WithEvents mnu_HienM As ToolStripMenuItem
    Friend WithEvents mnu_BangKhac As ToolStripMenuItem
    Friend WithEvents chk_HienCotHeSo As CheckBox
    Friend WithEvents mnu_HienCotHeSo As ToolStripMenuItem

    Private Sub CMS_Grid_Opening(sender As Object, e As CancelEventArgs) Handles CMS_Grid.Opening
        ' Any exception while syncing is swallowed, so the menu still opens with whatever states
        ' were set before the failure.
        Try
            For i As Integer = 0 To CMS_Grid.Items.Count - 1
                If CMS_Grid.Items(i).Name.StartsWith("mnu_Bang") Then
                    ' Every item whose name starts with "mnu_Bang" is unchecked unless it matches.
                    ' For example, TenBangPTVT "BangDGTB" checks only mnu_BangDGTB.
                    TryCast(CMS_Grid.Items(i), ToolStripMenuItem).Checked = CMS_Grid.Items(i).Name = "mnu_" + TenBangPTVT
                End If
            Next
            ' mnu_BangKhac is unchecked by the loop above, because it also starts with "mnu_Bang",
            ' so an empty name must set it afterwards.
            If TenBangPTVT = "" Then mnu_BangKhac.Checked = True
            mnu_HienVL.Checked = chk_HienVL.Checked
            mnu_HienNC.Checked = chk_HienNC.Checked
            mnu_HienM.Checked = chk_HienMay.Checked
            ' The menu item is greyed out whenever the checkbox is disabled, not just unchecked.
            mnu_HienCotHeSo.Enabled = chk_HienCotHeSo.Enabled
            mnu_HienCotHeSo.Checked = chk_HienCotHeSo.Checked
            mnu_HienMSVT.Checked = chk_HienMSVT.Checked
            mnu_HienTenNhomVT.Checked = chk_HienTenNhomVT.Checked
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnu_BangKLVT_Click(sender As Object, e As EventArgs) Handles mnu_BangKLVT.Click
        If (Not StartUpOK) Then Exit Sub

        ' StartUpOK stays False while the checkboxes below change. It also makes a second preset
        ' click ignored until this one finishes.
        StartUpOK = False
        '* Kl
        chk_HienKL.Checked = True
        chk_HienKLTC.Checked = True
        chk_HienKLDM.Checked = True
        chk_HienKLHS.Checked = True
        chk_HienKLVT.Checked = True
        '* Gg
        chk_HienGG.Checked = False
        '* Gtb
        chk_HienGTB.Checked = False
        '* Ght
        chk_HienGHT.Checked = False
        ' The flag is restored before the single rebuild. Widths come from the checkboxes,
        ' SetColumns and InitHeaderRanges depend on those widths, and Draw runs last.
        StartUpOK = True
        GetColWidthsFromChks()
        Me.SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
        ' The name is stored only after Draw returns, so a failure while rebuilding leaves the
        ' previous name in place.
        Me.TenBangPTVT = "BangKLVT"

    End Sub

    Private Sub mnu_BangDGGoc_Click(sender As Object, e As EventArgs) Handles mnu_BangDGGoc.Click
        If (Not StartUpOK) Then Exit Sub

        StartUpOK = False
        '* Kl
        chk_HienKL.Checked = True
        chk_HienKLTC.Checked = False
        chk_HienKLDM.Checked = True
        chk_HienKLVT.Checked = False
        '* Gg
        chk_HienGG.Checked = True
        chk_HienGG_GiaGoc.Checked = True
        chk_HienGG_TT.Checked = True
        '* Gtb
        chk_HienGTB.Checked = False
        '* Ght
        chk_HienGHT.Checked = False
        StartUpOK = True
        GetColWidthsFromChks()
        Me.SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
        Me.TenBangPTVT = "BangDGGoc"

    End Sub

    Private Sub mnu_BangDGTB_Click(sender As Object, e As EventArgs) Handles mnu_BangDGTB.Click
        If (Not StartUpOK) Then Exit Sub

        StartUpOK = False
        '* Kl
        chk_HienKL.Checked = True
        chk_HienKLTC.Checked = False
        chk_HienKLDM.Checked = True
        chk_HienKLVT.Checked = False
        '* Gg
        chk_HienGG.Checked = False
        '* Gtb
        chk_HienGTB.Checked = True
        chk_HienGTB_GiaTB.Checked = True
        chk_HienGTB_TT.Checked = True
        '* Ght
        chk_HienGHT.Checked = False
        StartUpOK = True
        GetColWidthsFromChks()
        Me.SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
        Me.TenBangPTVT = "BangDGTB"

    End Sub

    Private Sub mnu_BangDGHT_Click(sender As Object, e As EventArgs) Handles mnu_BangDGHT.Click
        If (Not StartUpOK) Then Exit Sub


        StartUpOK = False
        '* Kl
        chk_HienKL.Checked = True
        chk_HienKLTC.Checked = False
        chk_HienKLDM.Checked = True
        chk_HienKLVT.Checked = False
        '* Gg
        chk_HienGG.Checked = False
        '* Gtb
        chk_HienGTB.Checked = False
        '* Ght
        chk_HienGHT.Checked = True
        chk_HienGHT_GiaHT.Checked = True
        chk_HienGHT_TT.Checked = True
        StartUpOK = True
        GetColWidthsFromChks()
        Me.SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
        Me.TenBangPTVT = "BangDGHT"
    End Sub

    ''' <summary>
    ''' Unlike the other presets, this one hides the KL group and shows only the TT column of each
    ''' of the three price groups.
    ''' </summary>
    Private Sub mnu_BangSoSanhDG_Click(sender As Object, e As EventArgs)
        If (Not StartUpOK) Then Exit Sub


        StartUpOK = False
        '* Kl
        chk_HienKL.Checked = False
        '* Gg
        chk_HienGG.Checked = True
        chk_HienGG_GiaGoc.Checked = False
        chk_HienGG_TT.Checked = True
        '* Gtb
        chk_HienGTB.Checked = True
        chk_HienGTB_GiaTB.Checked = False
        chk_HienGTB_TT.Checked = True
        '* Ght
        chk_HienGHT.Checked = True
        chk_HienGHT_GiaHT.Checked = False
        chk_HienGHT_TT.Checked = True
        StartUpOK = True
        GetColWidthsFromChks()
        Me.SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
        Me.TenBangPTVT = "BangSoSanhDG"
    End Sub

    ''' <summary>
    ''' Reuses pic_AnHienCot_Click with Nothing for both arguments and does not set TenBangPTVT
    ''' itself.
    ''' </summary>
    Private Sub mnu_BangKhac_Click(sender As Object, e As EventArgs)
        Call pic_AnHienCot_Click(Nothing, Nothing)
    End Sub

    Private Sub mnu_HienVL_Click(sender As Object, e As EventArgs)
        ' Copies the item's Checked state onto its checkbox, which is the reverse of the copy done
        ' when the menu opens. The handlers below do the same for their own pairs.
        Me.chk_HienVL.Checked = Me.mnu_HienVL.Checked
    End Sub

    Private Sub mnu_HienNC_Click(sender As Object, e As EventArgs)
        Me.chk_HienNC.Checked = Me.mnu_HienNC.Checked
    End Sub

    Private Sub mnu_HienM_Click(sender As Object, e As EventArgs)
        Me.chk_HienMay.Checked = Me.mnu_HienM.Checked
    End Sub

    ''' <summary>
    ''' Despite its name, this handler copies mnu_HienCotHeSo onto chk_HienCotHeSo.
    ''' </summary>
    Private Sub mnu_AnCotHeSo_Click(sender As Object, e As EventArgs)
        Me.chk_HienCotHeSo.Checked = Me.mnu_HienCotHeSo.Checked
    End Sub

    Private Sub mnu_HienMSVT_Click(sender As Object, e As EventArgs)
        Me.chk_HienMSVT.Checked = Me.mnu_HienMSVT.Checked
    End Sub

    Private Sub mnu_HienTenNhomVT_Click(sender As Object, e As EventArgs)
        Me.chk_HienTenNhomVT.Checked = Me.mnu_HienTenNhomVT.Checked
    End Sub

    ''' <summary>
    ''' Declares a parameterless handler type and one carrying a description string, a DataRow and a
    ''' column index for range-selection notifications.
    ''' </summary>
    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Friend Delegate Sub RangeSelectionChangedEventHandler(RangeDescription As String, DR As DataRow, ColumnIndex As Integer)
End Class
