' Paints the fixed header area of a grid user control: a title row, a note row and a unit row,
' then a row of column titles, with a numbered strip on the left. DrawHeaders draws onto the
' Graphics held in gr, sized by PicSize, with the pens, brushes and Range fields set elsewhere in
' the class. Each header row's rectangle is registered with SheetView under indices 0 to 3. The
' header ranges must exist before drawing, and their content is drawn only once InitHeaderRangesOK
' is True.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix

Partial Public Class GridGiaNCQT
    Inherits System.Windows.Forms.UserControl

    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents opt_NhanHeSo As System.Windows.Forms.RadioButton
    Friend WithEvents opt_TrucTiep As System.Windows.Forms.RadioButton
    Friend WithEvents opt_NhapTay As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ThayNC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ThayNhomA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ThayNhomB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ThayNCKhac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LayGiaTBTuHMKhac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LoadGiaTBFromExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TuDongLayGiaTBTuCacHMTren As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DatGiaGocBangGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DatGiaGocBangGiaHT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LoadGiaFromDGE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TraLaiGiaGoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lkTT262015 As System.Windows.Forms.LinkLabel
    Friend WithEvents pnTinhGiaNC As System.Windows.Forms.Panel

    Friend Property MyParent As uNhanCongQT
    Dim gr As Graphics

    Dim PicSize As Size   'Images size

    Friend RowHeaderWidth As Integer
    Friend ColumnHeaderHeight As Integer

    Friend RowHeights() As Integer
    Public ColWidths() As Integer

    'Color
    Friend HeaderBackColor As System.Drawing.Color
    Dim GridPen, HeaderGridPen As System.Drawing.Pen
    Friend ColumnTitleBGBrush As System.Drawing.SolidBrush

    Dim SheetView As cSheetView
    'Cell: Level 0 
    Friend ColIndex_MoreInfo As Integer

    Friend txt_TieuDeBang As String
    Friend rTieuDeBang As Range
    Friend rGhiChu As Range
    Friend rDVTinhTien As Range
    Friend rTieuDeCot() As Range
    Dim InitHeaderRangesOK As Boolean

    ''' <summary>
    ''' A zero stored width is returned unchanged, so a hidden column stays at 0. Any other width
    ''' gets cColumn.hightScreen added, so a stored 80 comes back as 80 plus that value.
    ''' </summary>
    Friend Default ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            If ColWidths(index) = 0 Then Return ColWidths(index) Else Return ColWidths(index) + cColumn.hightScreen
        End Get
    End Property

    'GridColumnHeader coordinates
    Public ReadOnly Property ReportHeaderHeight() As Integer
        Get
            ' Sums rows 0 to 2 only. Row 3 is left out here and returned on its own by
            ' GroupHeaderHeight.
            Return RowHeights(0) + RowHeights(1) + RowHeights(2)
        End Get
    End Property
    Public ReadOnly Property GroupHeaderHeight() As Integer
        Get
            Return RowHeights(3)   'Column Header lengh
        End Get
    End Property

    Private Sub DrawHeaders()
        Try

            ' A non-empty title looked up by this control's type name replaces txt_TieuDeBang, and
            ' also the title range's value if that range exists. An empty result keeps the current
            ' title.
            Dim MyName As String = Zendaria.TelteTro.mTelteTro.TieuDeBang(Me.GetType.Name, -1)
            If MyName <> "" Then
                txt_TieuDeBang = MyName
                If rTieuDeBang IsNot Nothing Then rTieuDeBang.Value = txt_TieuDeBang
            End If
            Dim r As System.Drawing.Rectangle
            '....Draw Background
            r = New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight)
            ' The same brush fills the column-header band across the full picture width and the
            ' row-header strip down the full height, and each area gets an outline. Using disposes
            ' the brush afterwards.
            Using bgBrush As New System.Drawing.SolidBrush(HeaderBackColor)
                gr.FillRectangle(bgBrush, r)
                gr.DrawRectangle(HeaderGridPen, r)

                r = New Rectangle(0, 0, RowHeaderWidth, PicSize.Height)
                gr.FillRectangle(bgBrush, r)
                gr.DrawRectangle(HeaderGridPen, r)
            End Using

            ' y tracks the top of the current left-strip label cell. It starts at
            ' ColumnHeaderHeight and grows by each header range's height in turn.
            Dim y As Integer = ColumnHeaderHeight
            'draw line
            gr.DrawLine(HeaderGridPen, 1, ColumnHeaderHeight, RowHeaderWidth - 1, ColumnHeaderHeight)

            ' These font assignments run before the InitHeaderRangesOK check, so all three ranges
            ' must already be set even when their drawing is skipped. A Nothing range throws here,
            ' and the handler below reports it.
            rTieuDeBang.Font = mFonts.TieuDeBangFont
            rGhiChu.Font = mFonts.GhiChuFont
            rDVTinhTien.Font = mFonts.DVTinhTienFont

            If InitHeaderRangesOK = True Then
                '-TIEU DE BANG
                rTieuDeBang.Draw(gr, False)
                'draw line
                gr.DrawLine(HeaderGridPen, 1, rTieuDeBang.Bottom, RowHeaderWidth - 1, rTieuDeBang.Bottom)
                ' The label cell runs from x = -2 to RowHeaderWidth + 2. The strip shows numbers 1
                ' to 4, while SheetView receives indices 0 to 3 for the same rows.
                r = New System.Drawing.Rectangle(-2, y, RowHeaderWidth + 4, rTieuDeBang.Height)
                gr.DrawString(1, mFonts.HeaderFont, System.Drawing.Brushes.Black, r, mStringFormats.StrFormatBottomCenter)
                SheetView.RowAdd(0, rTieuDeBang.Rectangle)

                '-GHI CHU
                rGhiChu.Draw(gr, False)
                'draw line
                gr.DrawLine(HeaderGridPen, 1, rGhiChu.Bottom, RowHeaderWidth - 1, rGhiChu.Bottom)
                ' Moves y down past the title row before the note label is placed.
                y += rTieuDeBang.Height
                r = New System.Drawing.Rectangle(-2, y, RowHeaderWidth + 4, rGhiChu.Height)
                gr.DrawString(2, mFonts.HeaderFont, System.Drawing.Brushes.Black, r, mStringFormats.StrFormatBottomCenter)
                SheetView.RowAdd(1, rGhiChu.Rectangle)

                '-DVT TIEN
                rDVTinhTien.Draw(gr, False)
                'draw line
                gr.DrawLine(HeaderGridPen, 1, rDVTinhTien.Bottom, RowHeaderWidth - 1, rDVTinhTien.Bottom)
                ' Moves y down past the note row before the unit label is placed.
                y += rGhiChu.Height
                r = New System.Drawing.Rectangle(-2, y, RowHeaderWidth + 4, rDVTinhTien.Height)
                gr.DrawString(3, mFonts.HeaderFont, System.Drawing.Brushes.Black, r, mStringFormats.StrFormatBottomCenter)
                SheetView.RowAdd(2, rDVTinhTien.Rectangle)

                'Header TIEU DE COT
                For i As Integer = 0 To ColIndex_MoreInfo
                    rTieuDeCot(i).Font = mFonts.TieuDeCotFont
                    If rTieuDeCot(i).Width > 0 Then
                        gr.FillRectangle(ColumnTitleBGBrush, rTieuDeCot(i).Rectangle)
                        rTieuDeCot(i).Draw(gr, False)
                        gr.DrawRectangle(GridPen, rTieuDeCot(i).Rectangle)
                    End If
                Next
                'draw line
                gr.DrawLine(HeaderGridPen, 1, rTieuDeCot(0).Bottom, RowHeaderWidth - 1, rTieuDeCot(0).Bottom)
                gr.DrawLine(GridPen, RowHeaderWidth + 1, rTieuDeCot(0).Bottom, PicSize.Width - 1, rTieuDeCot(0).Bottom)

                y += rDVTinhTien.Height
                ' The fourth label takes its height from column 0, the same range used for the
                ' SheetView row 3 rectangle below.
                r = New System.Drawing.Rectangle(-2, y, RowHeaderWidth + 4, rTieuDeCot(0).Height)
                gr.DrawString(4, mFonts.HeaderFont, System.Drawing.Brushes.Black, r, mStringFormats.StrFormatBottomCenter)
                SheetView.RowAdd(3, rTieuDeCot(0).Rectangle)
                'draw line sau cac cot
                gr.DrawLine(HeaderGridPen, RowHeaderWidth, rTieuDeCot(0).Top, RowHeaderWidth, rTieuDeCot(0).Bottom)

            End If
        Catch ex As Exception
            ' Any exception stops painting at that point, so the parts already drawn stay on
            ' screen. The error is passed to mEEr.Report together with this routine's name.
            mEEr.Report(ex, "GridGiaNC.DrawHeaders", "", Nothing)
        End Try
    End Sub

End Class
