' Paints one DataRow of the cCuocOto_QuangBinh sheet with GDI+: a numbered row header, then a
' left-to-right run of cells, each read from a named DataRow field, formatted, filled with a state
' brush and closed with a right border. DrawDataRow overrides a cCuocOtoSheet hook and relies on
' inherited layout state (ColWidths, ColWidth, StartColumn, RowHeaderWidth, DefaultRowHeight) and
' on shared fonts, string formats, brushes and pens. The caller passes the row's top Y in T by
' reference and gets it back moved down by the row height, so rows are drawn top to bottom through
' the same variable. All cells share one horizontal cursor, so the column blocks must stay in
' display order.
Imports System.Drawing
Imports MiraLio
Imports BrameNix

Namespace CuocOto
Partial Public Class cCuocOto_QuangBinh
    Inherits cCuocOtoSheet
    Implements MiraLio.Interfaces.iSoltaVex

    ''' <summary>
    ''' Draws one row starting at vertical offset T and moves T down by the height it used. A
    ''' negative Height field skips the row and leaves T unchanged, and a zero Height asks for the
    ''' height to be measured from the text columns. The background encodes state: DisableCellBrush
    ''' for rows with an empty Nhom or rows marked Block, ErrorCellBrush where certain numeric
    ''' fields are empty or zero, EnableCellBrush where those fields have a value, and no fill at
    ''' all for some columns.
    ''' </summary>
    Friend Overrides Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
        Dim StrVal As String
        Dim rc As Rectangle
        Dim RowH As Integer, ColX As Integer, StrAlign As Integer
        Dim Nhom As String
        Dim STT As String
        Dim CuLy As Double

        ' Light grey brush for the first column when Nhom is "CH". This brush and FTBrush are
        ' created per call and disposed at the end, while the cell brushes and pens used below
        ' belong to the class and are not disposed here.
        Dim SelBrush As SolidBrush = New SolidBrush(Color.FromArgb(238, 238, 238))
        Dim SF As StringFormat = New StringFormat
        ' One Range instance is reused for every cell. Each block loads its field text with
        ' FromStr(1, 1, text) and reads the result back through Value before formatting. The CuLy
        ' and TongCuLy steps replace it with a new instance, and later FromStr calls then act on
        ' that one.
        Dim R As MiraLio.WelroVan.Range = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        Dim FT As Color = Color.Black
        Dim FTBrush As SolidBrush = New SolidBrush(FT)
        ' All cell text uses CellFont with the black FTBrush; only the row number uses HeaderFont.
        Dim F As Font = mFonts.CellFont
        ' Starts False on each call and can only turn True, so a Block marker greys the remaining
        ' columns of this row but never carries over into the next row.
        Dim IsBlock As Boolean = False

        ' Read first because most fill decisions below test it; an empty Nhom makes several
        ' columns draw DisableCellBrush and hide their value.
        Nhom = DR("Nhom")

        With DR
            ' The stored height decides the path: below zero the whole body is skipped, zero
            ' triggers measurement, and a positive value is used as given.
            RowH = .Item("Height")
            If RowH >= 0 Then
                ' RowIndex is the sheet row number; it is shown one-based in the header and used
                ' as the key for the SheetView registration.
                Dim R0 As Integer = .Item("RowIndex")
                If R0 = 5 Then R0 = 5
                ' Auto height measures the three columns whose text may wrap, each against its own
                ' column width with a 100-pixel layout height, and keeps the tallest. For example,
                ' TenVT measuring 31.4, NguonMua 18 and an empty PhuongTien (skipped) gives RowH
                ' 31 after rounding into the Integer, and DefaultRowHeight then acts as a floor.
                If RowH = 0 Then
                    ' TenVT only counts for rows whose Nhom is "VT"; for any other row RowH is
                    ' still zero when the NguonMua measurement starts.
                    If Nhom = "VT" Then
                        StrVal = Converts.ToStr(.Item("TenVT"), "")
                        R.FromStr(1, 1, StrVal)
                        StrVal = R.Value
                        If StrVal <> "" Then
                            ' MeasureString returns a Single height, and storing it in the Integer
                            ' RowH rounds it.
                            RowH = gr.MeasureString(StrVal, R.Font, New SizeF(Me.ColWidth(ColIndex_TenVT), 100)).Height
                        End If
                    End If

                    StrVal = Converts.ToStr(.Item("NguonMua"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value
                    If StrVal <> "" Then
                        ' Math.Max keeps the taller of the earlier result and this column, so the
                        ' order of the three measurements does not change the outcome.
                        RowH = Math.Max(RowH, gr.MeasureString(StrVal, R.Font, New SizeF(Me.ColWidth(ColIndex_NguonMua), 100)).Height)
                    End If

                    StrVal = Converts.ToStr(.Item("PhuongTien"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value
                    If StrVal <> "" Then
                        RowH = Math.Max(RowH, gr.MeasureString(StrVal, R.Font, New SizeF(Me.ColWidth(ColIndex_PhuongTien), 100)).Height)
                    End If

                    ' Floor for short or empty rows. With all three texts empty, RowH is still
                    ' zero here and becomes DefaultRowHeight, so an auto-sized row always gets a
                    ' visible height.
                    If RowH < DefaultRowHeight Then RowH = DefaultRowHeight
                End If

                ' The label rectangle runs from -2 to RowHeaderWidth + 2, a little wider than the
                ' header column, and the number is drawn bottom-centred as R0 + 1, so RowIndex 0
                ' shows 1.
                rc = New Rectangle(-2, T, RowHeaderWidth + 4, RowH)
                gr.DrawString(R0 + 1, mFonts.HeaderFont, Brushes.Black, rc, mStringFormats.StrFormatBottomCenter)
                ' SheetView receives the unwidened header rectangle for row R0 at the current T
                ' and the final RowH.
                SheetView.RowAdd(R0, New Rectangle(0, T, RowHeaderWidth, RowH))

                ' ColX is the left edge of the next cell. Each visible column adds the previous
                ' cell's rc.Width before laying out its own rectangle. rc starts empty, so the
                ' first visible column adds nothing and begins at RowHeaderWidth. For example,
                ' with RowHeaderWidth 40 and STT 30 wide, STT starts at 40 and MSVT at 70.
                ColX = RowHeaderWidth
                rc = New Rectangle(0, 0, 0, 0)

                ' A column is drawn only when its width exceeds one pixel and its index is not
                ' left of StartColumn. A skipped column neither advances ColX nor changes rc, so
                ' hidden and scrolled-off columns collapse with no gap. Every later block repeats
                ' this test.
                If ColWidths(ColIndex_State) > 1 AndAlso ColIndex_State >= Me.StartColumn Then
                    rc = New Rectangle(ColX, T, Me.ColWidth(0), RowH)
                    ' Rows with Nhom "CH" get the light grey SelBrush here; the fill starts one
                    ' pixel inside the cell so the grid lines stay visible.
                    If Nhom = "CH" Then gr.FillRectangle(SelBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_State) - 1, RowH - 1))
                    ' Only the right edge of each cell is drawn. The left edge is the previous
                    ' cell's right line, and the top and bottom come from the horizontal lines
                    ' drawn after the last column.
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                ' STT is read even when its column is hidden, because MSVT, TenVT and DVTinh draw
                ' their text only when STT is not empty.
                STT = Converts.ToStr(.Item("STT"), "")
                If ColWidths(ColIndex_STT) > 1 AndAlso ColIndex_STT >= Me.StartColumn Then
                    StrVal = STT
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    ' Text rectangles start one pixel below T and are one pixel shorter than the
                    ' row, so text does not cover the top grid line. Afterwards rc is rebuilt at
                    ' full height for the border and for the next column's ColX step.
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_STT), RowH - 1)
                    ' Fill rectangles are inset by one pixel on the left and top, so the previous
                    ' cell's right border and the row's top line stay visible.
                    If Nhom = "" Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_STT) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_STT), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_MSVT) > 1 AndAlso ColIndex_MSVT >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("MSVT"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_MSVT), RowH - 1)
                    If Nhom = "" Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_MSVT) - 1, RowH - 1))
                    ' And evaluates both sides. The text is drawn only when this field and STT are
                    ' both non-empty, so a row without an STT shows a blank MSVT even if the field
                    ' holds a value.
                    If StrVal <> "" And STT <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopLeft)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_MSVT), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_TenVT) > 1 AndAlso ColIndex_TenVT >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("TenVT"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_TenVT), RowH - 1)
                    If Nhom = "" Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TenVT) - 1, RowH - 1))
                    ' TenVT is drawn top-left inside the same column width the auto height
                    ' measured against, so measured text fits the row height.
                    If StrVal <> "" And STT <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopLeft)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_TenVT), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_DVTinh) > 1 AndAlso ColIndex_DVTinh >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("DVTinh"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_DVTinh), RowH - 1)
                    If Nhom = "" Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_DVTinh) - 1, RowH - 1))
                    If StrVal <> "" And STT <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_DVTinh), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_KLDonVi) > 1 AndAlso ColIndex_KLDonVi >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("KLDonVi"), "")
                    ' The field is parsed with ToDbl, using 0 as the fallback argument, and turned
                    ' back into text by the implicit Double-to-String conversion. Any '.' is then
                    ' replaced by Derchar. Text that prints as "0" is cleared, so a zero value and
                    ' a missing value look the same.
                    StrVal = Converts.ToDbl(StrVal, 0)
                    StrVal = StrVal.Replace(".", Derchar)
                    If StrVal = "0" Then StrVal = ""

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_KLDonVi), RowH - 1)
                    ' Three states: an empty Nhom greys the cell and hides the value, a non-empty
                    ' Nhom with no value gets ErrorCellBrush, and otherwise the cell gets
                    ' EnableCellBrush with the number centred.
                    If Nhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_KLDonVi) - 1, RowH - 1))
                    Else
                        If StrVal = "" Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_KLDonVi) - 1, RowH - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_KLDonVi) - 1, RowH - 1))
                            gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)
                        End If
                    End If

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_KLDonVi), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_BacHang) > 1 AndAlso ColIndex_BacHang >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("BacHang"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_BacHang), RowH - 1)
                    ' Same three-state fill as KLDonVi, but the field is shown as Range text
                    ' without number parsing, so any non-empty text, "0" included, counts as a
                    ' value.
                    If Nhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_BacHang) - 1, RowH - 1))
                    Else
                        If StrVal <> "" Then
                            gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_BacHang) - 1, RowH - 1))
                            gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopLeft)
                        Else
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_BacHang) - 1, RowH - 1))
                        End If
                    End If

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_BacHang), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HSBacHang) > 1 AndAlso ColIndex_HSBacHang >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("HSBacHang"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HSBacHang), RowH - 1)
                    ' Here the Range output is parsed after the rectangle is built, then goes
                    ' through the same Derchar and zero-to-empty steps as KLDonVi, with the same
                    ' fill rules.
                    StrVal = Converts.ToDbl(StrVal, 0)
                    StrVal = StrVal.Replace(".", Derchar)
                    If StrVal = "0" Then StrVal = ""
                    If Nhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HSBacHang) - 1, RowH - 1))
                    Else
                        If StrVal = "" Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HSBacHang) - 1, RowH - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HSBacHang) - 1, RowH - 1))
                            gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)
                        End If
                    End If

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HSBacHang), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_NguonMua) > 1 AndAlso ColIndex_NguonMua >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("NguonMua"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_NguonMua), RowH - 1)
                    ' NguonMua always gets EnableCellBrush, whatever Nhom holds, and is one of the
                    ' three columns the auto height measures.
                    gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_NguonMua) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopLeft)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_NguonMua), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_GiaMua) > 1 AndAlso ColIndex_GiaMua >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("GiaMua"), ""))
                    ' GiaMua is formatted from R.Value with FormatDouble and right-aligned; its
                    ' fill does not depend on the value or on Nhom.
                    StrVal = Converts.FormatDouble(R.Value, 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_GiaMua), RowH - 1)
                    gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_GiaMua) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_GiaMua), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_TyLeKL) > 1 AndAlso ColIndex_TyLeKL >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("TyLeKL"), ""))

                    StrVal = R.Value
                    ' Text that already ends in % is kept as typed. Otherwise it is read as a
                    ' fraction and scaled, so "0.15" becomes 15 & "%" = "15%". A blank or
                    ' unparsable field gives "0%", which is cleared.
                    If Not StrVal.EndsWith("%") Then StrVal = 100 * Converts.ToDbl(StrVal, 0) & "%"
                    If StrVal = "0%" Then StrVal = ""

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_TyLeKL), RowH - 1)
                    ' The fill is chosen from the displayed text, percent sign included, as read
                    ' by Converts.ToDbl. A result of zero or less, including the cleared empty
                    ' text, gets ErrorCellBrush.
                    If Converts.ToDbl(StrVal, 0) <= 0.0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TyLeKL) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TyLeKL) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_TyLeKL), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_PhuongTien) > 1 AndAlso ColIndex_PhuongTien >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("PhuongTien"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_PhuongTien), RowH - 1)
                    ' PhuongTien and LoaiDuong get no fill, so only their text and right border
                    ' are painted over whatever was already there.
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopLeft)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_PhuongTien), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HSPhuongTien) > 1 AndAlso ColIndex_HSPhuongTien >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("HSPhuongTien"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HSPhuongTien), RowH - 1)
                    ' A value containing "*L" is greyed and its text is not drawn. Any other value
                    ' goes through the same parse, Derchar and zero-to-empty steps as KLDonVi,
                    ' with ErrorCellBrush for an empty result.
                    If StrVal.Contains("*L") Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HSPhuongTien) - 1, RowH - 1))
                    Else
                        StrVal = Converts.ToDbl(StrVal, 0)
                        StrVal = StrVal.Replace(".", Derchar)
                        If StrVal = "0" Then StrVal = ""
                        If StrVal = "" Then
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HSPhuongTien) - 1, RowH - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HSPhuongTien) - 1, RowH - 1))
                            gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)
                        End If
                    End If

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HSPhuongTien), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_LoaiDuong) > 1 AndAlso ColIndex_LoaiDuong >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("LoaiDuong"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_LoaiDuong), RowH - 1)
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopLeft)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_LoaiDuong), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_CuLy) > 1 AndAlso ColIndex_CuLy >= Me.StartColumn Then
                    ' A new Range replaces R here, built with the three-argument constructor
                    ' instead of FromStr; every later FromStr call reuses this new object.
                    R = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("CuLy"), ""))
                    StrVal = Converts.ToDbl(R.Value, 0)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_CuLy), RowH - 1)
                    StrVal = StrVal.Replace(".", Derchar)
                    ' CuLy ignores Nhom. A zero or missing value always gets ErrorCellBrush;
                    ' otherwise the value is shown centred with Derchar in place of '.'.
                    If StrVal = "0" Then StrVal = ""

                    If StrVal = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_CuLy) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_CuLy) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_CuLy), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                ' TongCuLy is parsed before its visibility test because dblTongCuLy also decides
                ' the grey fill of CuocCoBan and CPKhac. Those columns therefore still see it when
                ' the TongCuLy column is hidden or scrolled past.
                R = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("TongCuLy"), ""))
                Dim dblTongCuLy As Double = Converts.ToDbl(R.Value, 0)
                If ColWidths(ColIndex_TongCuLy) > 1 AndAlso ColIndex_TongCuLy >= Me.StartColumn Then
                    StrVal = dblTongCuLy
                    ' The Double goes to text, back to Double and to text again; then '.' becomes
                    ' Derchar and "0" is cleared, so a zero total shows blank.
                    StrVal = Converts.ToDbl(StrVal, 0)
                    StrVal = StrVal.Replace(".", Derchar)
                    If StrVal = "0" Then StrVal = ""

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_TongCuLy), RowH - 1)
                    ' Greyed only when Nhom is empty and there is no total; in every other case no
                    ' fill is drawn.
                    If Nhom = "" And StrVal = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TongCuLy) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_TongCuLy), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_CuocCoBan) > 1 AndAlso ColIndex_CuocCoBan >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("CuocCoBan"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_CuocCoBan), RowH - 1)
                    StrVal = Converts.FormatDouble(Converts.ToDbl(StrVal, 0), 0, False, True)
                    ' The grey fill needs three things at once: an empty Nhom, an empty formatted
                    ' text and a zero TongCuLy. Otherwise this cell gets no fill.
                    If Nhom = "" And StrVal = "" And dblTongCuLy = 0 Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_CuocCoBan) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_CuocCoBan), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_CPKhac) > 1 AndAlso ColIndex_CPKhac >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("CPKhac"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_CPKhac), RowH - 1)
                    StrVal = Converts.FormatDouble(Converts.ToDbl(StrVal, 0), 0, False, True)
                    ' Same three-way condition as CuocCoBan, but here the other case paints
                    ' EnableCellBrush.
                    If Nhom = "" And StrVal = "" And dblTongCuLy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_CPKhac) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_CPKhac) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_CPKhac), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_ThanhTienVC) > 1 AndAlso ColIndex_ThanhTienVC >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("ThanhTienVC"), ""))
                    ' ThanhTienVC is text only, with no fill in any state.
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_ThanhTienVC), RowH - 1)
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_ThanhTienVC), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                ' IsBlock is set by comparing the raw field text with "Block", before Range
                ' parsing. Because of the Or, it stays set for every later column of this row.
                ' It is read outside the visibility check, so the lock on the following columns
                ' holds even when this column is hidden or scrolled past.
                IsBlock = IsBlock Or Converts.ToStr(.Item("TongChiPhiVC"), "") = "Block"
                If ColWidths(ColIndex_TongChiPhiVC) > 1 AndAlso ColIndex_TongChiPhiVC >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("TongChiPhiVC"), ""))
                    ' The printed amount comes from the Range value, while the grey fill depends
                    ' only on IsBlock and not on the amount.
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_TongChiPhiVC), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TongChiPhiVC) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_TongChiPhiVC), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_TC_DMBocXep) > 1 AndAlso ColIndex_TC_DMBocXep >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("TC_DMBocXep"), ""))
                    ' The default Double ToString is used here before '.' becomes Derchar, unlike
                    ' the FormatDouble used for the amount columns; "0" is cleared so a zero shows
                    ' blank.
                    StrVal = Converts.ToDbl(R.Value, 0).ToString().Replace(".", Derchar)
                    If StrVal = "0" Then StrVal = ""

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_TC_DMBocXep), RowH - 1)
                    ' Columns that take EnableCellBrush when the row is not blocked switch to
                    ' DisableCellBrush under IsBlock. The amount columns in between are either
                    ' greyed or left unfilled.
                    If IsBlock Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TC_DMBocXep) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TC_DMBocXep) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_TC_DMBocXep), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_TC_TTBocXep) > 1 AndAlso ColIndex_TC_TTBocXep >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("TC_TTBocXep"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_TC_TTBocXep), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TC_TTBocXep) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_TC_TTBocXep), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_TC_DMHaoHut) > 1 AndAlso ColIndex_TC_DMHaoHut >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("TC_DMHaoHut"), ""))
                    ' ToPercentStr is given 3 as its second argument; a result of exactly "0%" is
                    ' cleared, so a zero rate shows blank.
                    StrVal = Converts.ToPercentStr(Converts.ToDbl(R.Value, 0), 3, False)
                    If StrVal = "0%" Then StrVal = ""

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_TC_DMHaoHut), RowH - 1)
                    If IsBlock Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TC_DMHaoHut) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TC_DMHaoHut) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_TC_DMHaoHut), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_TC_TTHaoHut) > 1 AndAlso ColIndex_TC_TTHaoHut >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("TC_TTHaoHut"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_TC_TTHaoHut), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TC_TTHaoHut) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_TC_TTHaoHut), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_TC_TongCP) > 1 AndAlso ColIndex_TC_TongCP >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("TC_TongCP"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_TC_TongCP), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_TC_TongCP) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_TC_TongCP), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_GiaVLDenChanCT) > 1 AndAlso ColIndex_GiaVLDenChanCT >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("GiaVLDenChanCT"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_GiaVLDenChanCT), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_GiaVLDenChanCT) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_GiaVLDenChanCT), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                ' Second Block check. A marker in GiaVLBQDenChanCT alone greys this column and
                ' every later one, while the columns before it in the row keep their normal fill.
                IsBlock = IsBlock Or Converts.ToStr(.Item("GiaVLBQDenChanCT"), "") = "Block"
                If ColWidths(ColIndex_GiaVLBQDenChanCT) > 1 AndAlso ColIndex_GiaVLBQDenChanCT >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("GiaVLBQDenChanCT"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_GiaVLBQDenChanCT), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_GiaVLBQDenChanCT) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_GiaVLBQDenChanCT), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_DMBocXep) > 1 AndAlso ColIndex_HT_DMBocXep >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_DMBocXep"), ""))
                    ' HT_DMBocXep, HT_DM10mDau and HT_DM10mTiep pass 3 to FormatDouble where the
                    ' amount columns pass 0, and are centred rather than right-aligned.
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 3, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_DMBocXep), RowH - 1)
                    If IsBlock Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_DMBocXep) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_DMBocXep) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_DMBocXep), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_TTBocXep) > 1 AndAlso ColIndex_HT_TTBocXep >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_TTBocXep"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_TTBocXep), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_TTBocXep) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_TTBocXep), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_DMHaoHut) > 1 AndAlso ColIndex_HT_DMHaoHut >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_DMHaoHut"), ""))
                    StrVal = Converts.ToPercentStr(Converts.ToDbl(R.Value, 0), 3, False)
                    If StrVal = "0%" Then StrVal = ""

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_DMHaoHut), RowH - 1)
                    If IsBlock Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_DMHaoHut) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_DMHaoHut) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_DMHaoHut), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_TTHaoHut) > 1 AndAlso ColIndex_HT_TTHaoHut >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_TTHaoHut"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_TTHaoHut), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_TTHaoHut) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_TTHaoHut), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_HinhThuc) > 1 AndAlso ColIndex_HT_HinhThuc >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_HinhThuc"), ""))
                    ' HT_HinhThuc is shown as Range text without number parsing, left-aligned.
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_HinhThuc), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_HinhThuc) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopLeft)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_HinhThuc), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_CuLy) > 1 AndAlso ColIndex_HT_CuLy >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_CuLy"), ""))
                    ' HT_CuLy is formatted with FormatDouble and 0, not through the Derchar path
                    ' used for CuLy, and a zero is not cleared here.
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_CuLy), RowH - 1)
                    If IsBlock Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_CuLy) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_CuLy) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_CuLy), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_DM10mDau) > 1 AndAlso ColIndex_HT_DM10mDau >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_DM10mDau"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 3, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_DM10mDau), RowH - 1)
                    If IsBlock Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_DM10mDau) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_DM10mDau) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_DM10mDau), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_DM10mTiep) > 1 AndAlso ColIndex_HT_DM10mTiep >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_DM10mTiep"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 3, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_DM10mTiep), RowH - 1)
                    If IsBlock Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_DM10mTiep) - 1, RowH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_DM10mTiep) - 1, RowH - 1))
                    End If
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopCenter)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_DM10mTiep), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_ThanhTien) > 1 AndAlso ColIndex_HT_ThanhTien >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_ThanhTien"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_ThanhTien), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_ThanhTien) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_ThanhTien), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_HT_CongCP) > 1 AndAlso ColIndex_HT_CongCP >= Me.StartColumn Then
                    R.FromStr(1, 1, Converts.ToStr(.Item("HT_CongCP"), ""))
                    StrVal = Converts.FormatDouble(Converts.ToDbl(R.Value, 0), 0, False, True)

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_HT_CongCP), RowH - 1)
                    If IsBlock Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_HT_CongCP) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_HT_CongCP), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                If ColWidths(ColIndex_GiaVLDenHT) > 1 AndAlso ColIndex_GiaVLDenHT >= Me.StartColumn Then
                    StrVal = Converts.ToStr(.Item("GiaVLDenHT"), "")
                    R.FromStr(1, 1, StrVal)
                    StrVal = R.Value

                    ColX += rc.Width
                    rc = New Rectangle(ColX, T + 1, Me.ColWidth(ColIndex_GiaVLDenHT), RowH - 1)
                    ' GiaVLDenHT is formatted with FormatGiaVatTu instead of FormatDouble. It is
                    ' greyed only when Nhom and the formatted text are both empty, and IsBlock has
                    ' no effect on it.
                    StrVal = Converts.FormatGiaVatTu(Converts.ToDbl(StrVal, 0), False)
                    If Nhom = "" And StrVal = "" Then gr.FillRectangle(DisableCellBrush, New Rectangle(ColX + 1, T + 1, Me.ColWidth(ColIndex_GiaVLDenHT) - 1, RowH - 1))
                    If StrVal <> "" Then gr.DrawString(StrVal, F, FTBrush, rc, mStringFormats.StrFormatTopRight)

                    rc = New Rectangle(ColX, T, Me.ColWidth(ColIndex_GiaVLDenHT), RowH)
                    gr.DrawLine(Pens.Black, rc.Right, rc.Top, rc.Right, rc.Bottom)
                End If

                ' After the last column, ColX moves to its right edge, which is where the dotted
                ' row separator stops. If no column was drawn, rc is still empty and ColX stays at
                ' RowHeaderWidth.
                ColX += rc.Width
                ' T is ByRef, so the caller's next row starts directly under this one; a row with
                ' a negative Height never reaches this step and does not move T.
                T += RowH

                ' The bottom line is drawn in two parts: a solid HeaderGridPen line across the
                ' header up to RowHeaderWidth - 1, and a dotted GridDotPen line from
                ' RowHeaderWidth + 2 across the data cells, leaving a small gap between them.
                gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, ColX, T)
            End If
        End With
        ' Disposal sits outside the Height test, so the per-call brushes are released for skipped
        ' rows as well.
        FTBrush.Dispose()
        SelBrush.Dispose()
    End Sub

End Class
End Namespace
