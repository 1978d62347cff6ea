Imports MiraLio
Imports MiraLio.Interfaces

Imports BrameNix
Imports BrameNix.clsFile
Imports MiraLio.struct
Imports MiraLio.WelroVan
Imports MiraLio.utils

Namespace CuocTC
    Partial Public Class cCuocTC_DienBien
        Inherits cCuocTCSheet
        Implements iSoltaVex

#Region "Draw: LU, ChiPhiKhac, ChiPhiDuPhong"
        'Draw_LU :{LU,TongSBT+DTPS}, {Chi Phí Khác} riêng lẻ
        Friend Overrides Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
            ' This row is near the top, so it is drawn only when the view starts at row 3 or
            ' earlier.
            If StartRow > 3 Then Return
            ' Only the first LU row at or after StartRow is drawn.
            Dim drs() As DataRow = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='LU')", "RowIndex")
            If drs.Length = 0 Then Return
            Dim dr As DataRow
            Dim ID As Integer
            Dim H As Integer, W As Integer
            Dim L As Integer, R As Rectangle

            'LU:
            dr = drs(0)
            ID = CInt(dr("RowIndex"))
            H = dr("Height")
            ' A negative stored height hides the row: nothing is drawn or recorded. Otherwise the
            ' default height is used.
            If H < 0 Then Return
            H = DefaultRowHeight
            Dim s As String = Converts.ToStr(dr("ChiPhiKhac"), "")
            If s <> "" Then
                Dim sz As SizeF = gr.MeasureString(s, mFonts.CellFont, New SizeF(500, 30))
                W = sz.Width + 8
                ' The extra-cost text sits right-aligned, ending at the left edge of the total
                ' column. Its width is the measured width plus 8 px padding.
                L = SheetView.ColLeft(ColIndex_TongCuoc, -1) - W
                R = New Rectangle(L + 3, T + 1, W - 3, H - 2)
                gr.DrawString(s, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                R = New Rectangle(L, T, W, H)
            End If

            'Draw Header Cell:
            R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
            ' The header shows the 1-based row number.
            gr.DrawString((ID + 1), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
            L = SheetView.ColLeft(ColIndex_TongCuoc, -1)
            R = New Rectangle(L, T + 1, MyBase.ColWidth(ColIndex_TongCuoc), H - 1)
            'Draw Chính:
            Dim Value As String = Converts.ToStr(dr("TongCuoc"), "")

            ' ID picks the display form: 3 and 13 as whole amounts, 4 as a percent, 5 as a plain
            ' factor.
            Select Case ID
                Case 3, 13
                    'Error cell for empty value:
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    Value = Converts.FormatDouble(Converts.ToDbl(Value, 0), 0, False, True)
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                Case 4
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    ' A fraction is shown as a percent, e.g. 0.05 becomes "5%". Text already
                    ' ending in "%" is kept as typed.
                    If Value.EndsWith("%") = False Then Value = (100 * Converts.ToDbl(Value, 0)) & "%"
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                Case 5
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    Value = Converts.ToDbl(Value, 0)
                    ' The decimal point is swapped for AppMain.Derchar so the factor uses the
                    ' app's decimal character.
                    Value = Value.Replace(".", AppMain.Derchar)
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
            End Select
            'ADD and DRAW LINE:
            SheetView.RowAdd(ID, New Rectangle(0, T, RowHeaderWidth, H))
            SheetView.ReDrawRowHeaderCell(gr, ID, T, RowHeaderWidth, H)
            ' T advances so the next row is drawn below this one.
            If H > 0 Then T += H
            gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)

        End Sub
        Friend Overrides Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
            If StartRow > 4 Then Return
            Dim s As String
            Dim W As Integer, R As Rectangle
            Dim ID As Integer
            '=============================================================================
            Dim drs() As DataRow = _Data.Select("(Nhom='CH')AND(RowIndex>=" & StartRow & ")", "RowIndex")
            If drs.Length = 0 Then Return
            ID = CInt(drs(0)("RowIndex"))
            Dim H As Integer = 0

            '-----------------------------------------------
            H = DefaultRowHeight

            '------------------------------------------------------------------------
            For j As Integer = ColIndex_State To ColIndex_TongCuoc
                ' Only columns wider than 7 px count toward the title height.
                If ColWidths(j) > 7 Then
                    s = New Range(1, 1, Converts.ToStr(drs(0)(j), "")).Value
                    If s <> "" Then
                        ' The row grows to the tallest wrapped title but never drops below
                        ' DefaultRowHeight.
                        H = Math.Max(H, gr.MeasureString(s, mFonts.BaseFonts_BaseBold, New Size(MyBase.ColWidth(j), 100)).Height)
                    End If
                End If
            Next
            '------------------------------------------------------------------------
            W = RowHeaderWidth
            For j As Integer = StartColumn To ColIndex_TongCuoc
                If ColWidths(j) > 1 Then
                    s = New Range(1, 1, Converts.ToStr(drs(0)(j), "")).Value
                    If s <> "" Then
                        R = New Rectangle(W, T, MyBase.ColWidth(j), H)
                        gr.FillRectangle(AppMain.Brush_ColTitleBG, R)
                        gr.DrawRectangle(Pens.Black, R)
                        gr.DrawString(s, mFonts.BaseFonts_BaseBold, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                    End If
                End If
                ' W advances for every column, drawn or skipped, so later titles stay aligned with
                ' their columns.
                W += MyBase.ColWidth(j)
            Next
            ' The header strip is 5 px taller than the row.
            gr.FillRectangle(HeaderGridBrush, 0, T, RowHeaderWidth, H + 5)
            R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
            gr.DrawString((ID + 1), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)

            SheetView.RowAdd(ID, New Rectangle(0, T, RowHeaderWidth, H))
            SheetView.ReDrawRowHeaderCell(gr, ID, T, RowHeaderWidth, H)
            T += H
            ' The title row height is always stored in slot 4, whatever ID is.
            RowHeights(4) = H

        End Sub

#End Region

    End Class

End Namespace
