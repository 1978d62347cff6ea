' Paints one DataRow of a grid onto a Graphics surface as a row header plus a run of cells, laid
' out left to right. When the row's stored Height is zero, the height is first measured from its
' wrap-prone text columns. The row number is then drawn and the row's rectangle is registered with
' SheetView. Each column that is wide enough and at or after StartColumn is drawn as a background
' fill, text and a right border. The running x position vW and the previous cell rectangle RC
' carry layout from one column block to the next. The ByRef T is advanced by the row height, so
' the caller can draw the next row directly below.
Imports MiraLio
Imports BrameNix
Imports RenreDex.CuocTC

Namespace CuocTC
Partial Public Class cCuocTC_1778
    Inherits cCuocTCSheet

#Region "Draw"
    ''' <summary>
    ''' T is both input and output: it is read as the row's top y coordinate and returned as the top
    ''' of the next row. A negative Height leaves T unchanged and draws nothing.
    ''' </summary>
    Friend Overrides Sub DrawDataRow(ByRef gr As Drawing.Graphics, ByVal DR As DataRow, ByRef T As Integer)
        ' D is the light gray used to shade the state cell of rows whose Nhom is "CH". All three
        ' GDI objects created here are disposed on both exit paths.
        Dim D As New Drawing.SolidBrush(Drawing.Color.FromArgb(238, 238, 238)), SF As New Drawing.StringFormat
        ' C is reused for every field: each value is wrapped in a new Range, and the text is read
        ' back through C.Value. During measuring, C.Font is used as well.
        Dim C As New MiraLio.WelroVan.Range(-1, -1, 0, 0), RC As New Drawing.Rectangle
        Dim vH, vW, vRowIndex As Integer
        Dim Nhom, ST As String
        Dim Cr_VT As Color = Color.Black
        Dim BrVT As New Drawing.SolidBrush(Cr_VT)
        Dim mFont As Font = MiraLio.mFonts.CellFont

        ' Nhom selects per-row styling. "" puts the disabled fill on several columns, "VT" adds
        ' three extra columns to the height measurement, and "CH" shades the state cell.
        Nhom = DR.Item("Nhom")
        With DR
            vH = .Item("Height")
            ' A negative height skips the row entirely, so it is neither drawn nor registered with
            ' SheetView. The brushes and format are disposed here because the normal disposal at
            ' the end is never reached.
            If vH < 0 Then D.Dispose() : SF.Dispose() : BrVT.Dispose() : Exit Sub
            vRowIndex = .Item("RowIndex")
            ' Zero means auto-size. The height becomes the largest measured text height among the
            ' measured columns. Each measurement is constrained to that column's width, so long
            ' text wraps and makes the row taller.
            If vH = 0 Then
                ' Only "VT" rows measure the code, name and group columns. Other rows size from
                ' DiaHinh and HinhThucVC only.
                If Nhom = "VT" Then

                    C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("MSVT"), ""))
                    ST = C.Value
                    If ST <> "" Then
                        ' This is a plain assignment rather than Math.Max because vH is still 0
                        ' here. The Single height is converted to Integer, so a measured 17.6 is
                        ' stored as 18.
                        vH = gr.MeasureString(ST, C.Font, New Drawing.SizeF(ColWidth(ColIndex_MSVT), 100)).Height
                    End If

                    C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("TenVT"), ""))
                    ST = C.Value
                    If ST <> "" Then
                        vH = Math.Max(vH, gr.MeasureString(ST, C.Font, New Drawing.SizeF(ColWidth(ColIndex_TenVT), 100)).Height)
                    End If

                    C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("NhomHang"), ""))
                    ST = C.Value
                    If ST <> "" Then
                        vH = Math.Max(vH, gr.MeasureString(ST, C.Font, New Drawing.SizeF(ColWidth(ColIndex_NhomHang), 100)).Height)
                    End If

                End If


                ' DiaHinh and HinhThucVC are measured for every row, whatever its Nhom, and
                ' compared against whatever the "VT" block produced.
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("DiaHinh"), ""))
                ST = C.Value
                If ST <> "" Then
                    vH = Math.Max(vH, gr.MeasureString(ST, C.Font, New Drawing.SizeF(ColWidth(ColIndex_DiaHinh), 100)).Height)
                End If

                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("HinhThucVC"), ""))
                ST = C.Value
                If ST <> "" Then
                    vH = Math.Max(vH, gr.MeasureString(ST, C.Font, New Drawing.SizeF(ColWidth(ColIndex_HinhThucVC), 100)).Height)
                End If


                ' This floor keeps empty or single-line rows from collapsing. For example, if
                ' DefaultRowHeight were 20 and the tallest text measured 14, the row would be 20
                ' high.
                If vH < DefaultRowHeight Then vH = DefaultRowHeight

            End If

            ' The header text box extends 2 pixels past each side of the header column. The number
            ' shown is 1-based, so RowIndex 4 is labelled "5".
            RC = New Drawing.Rectangle(-2, T, RowHeaderWidth + 4, vH)
            gr.DrawString(vRowIndex + 1, MiraLio.mFonts.HeaderFont, Drawing.Brushes.Black, RC, MiraLio.mStringFormats.StrFormatBottomCenter)

            ' The registered rectangle covers only the header column at the row's final height.
            ' Auto-sized rows therefore register their measured height, not zero.
            SheetView.RowAdd(vRowIndex, New Drawing.Rectangle(0, T, RowHeaderWidth, vH))

            ' vW is the left edge of the next cell. Each column block adds the previous RC.Width
            ' to it before building its own rectangle.
            vW = RowHeaderWidth

            ' RC is reset to zero width so that, if the state column is hidden, the first visible
            ' column adds nothing to vW and starts right after the header.
            RC = New Drawing.Rectangle(0, 0, 0, 0)

            ' Every column block below has the same guard: width greater than 1 and index not
            ' before StartColumn. A block that fails the guard leaves RC and vW untouched, so the
            ' next visible column starts where the last drawn one ended.
            If Me.ColWidths(ColIndex_State) > 1 AndAlso ColIndex_State >= StartColumn Then
                ' The width stored in RC here is what the STT block adds to vW. The gray fill is
                ' inset by 1 pixel so it does not cover the grid lines.
                RC = New Drawing.Rectangle(vW, T, ColWidth(0), vH)
                If Nhom = "CH" Then
                    gr.FillRectangle(D, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_State) - 1, vH - 1))
                End If
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            ' STT is read even when its column is hidden, because the MSVT, TenVT and DVTinh text
            ' is only drawn for rows whose STT is non-empty.
            C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("STT"), ""))
            ST = C.Value
            Dim STT As String = ST

            If Me.ColWidths(ColIndex_STT) > 1 AndAlso ColIndex_STT >= StartColumn Then
                vW = vW + RC.Width
                ' The text rectangle starts 1 pixel below the row top with height vH - 1, which
                ' keeps the text off the horizontal grid line.
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_STT), vH - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_STT) - 1, vH - 1))
                End If


                If ST <> "" Then
                    gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopCenter)
                End If
                ' RC is rebuilt at full row height both for the border line and so the next block
                ' advances vW by this column's exact width. Every later block repeats this step.
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_STT), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            If Me.ColWidths(ColIndex_MSVT) > 1 AndAlso ColIndex_MSVT >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("MSVT"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_MSVT), vH - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_MSVT) - 1, vH - 1))
                End If


                ' Code text is suppressed for rows without an STT value, even when the code itself
                ' is present.
                If ST <> "" And STT <> "" Then
                    gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopLeft)
                End If
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_MSVT), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            If Me.ColWidths(ColIndex_TenVT) > 1 AndAlso ColIndex_TenVT >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("TenVT"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_TenVT), vH - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_TenVT) - 1, vH - 1))
                End If


                If ST <> "" And STT <> "" Then
                    gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopLeft)
                End If
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_TenVT), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            If Me.ColWidths(ColIndex_DVTinh) > 1 AndAlso ColIndex_DVTinh >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("DVTinh"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_DVTinh), vH - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DVTinh) - 1, vH - 1))
                End If


                If ST <> "" And STT <> "" Then
                    gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopCenter)
                End If
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_DVTinh), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            ' From this column on, rows with a non-empty Nhom get validation shading. An empty
            ' value is filled with ErrorCellBrush instead of drawing text, while Nhom "" rows stay
            ' disabled.
            If Me.ColWidths(ColIndex_NhomHang) > 1 AndAlso ColIndex_NhomHang >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("NhomHang"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_NhomHang), vH - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_NhomHang) - 1, vH - 1))
                Else
                    If ST <> "" Then
                        gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopLeft)
                    Else
                        gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_NhomHang) - 1, vH - 1))
                    End If
                End If
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_NhomHang), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            ' Same rule as NhomHang, except that the text is centred instead of left-aligned.
            If Me.ColWidths(ColIndex_DVNhomHang) > 1 AndAlso ColIndex_DVNhomHang >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("DVNhomHang"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_DVNhomHang), vH - 1)
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DVNhomHang) - 1, vH - 1))
                Else
                    If ST <> "" Then
                        gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopCenter)
                    Else
                        gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DVNhomHang) - 1, vH - 1))
                    End If
                End If

                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_DVNhomHang), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            If Me.ColWidths(ColIndex_HSQuyDoiDonVi) > 1 AndAlso ColIndex_HSQuyDoiDonVi >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("HSQuyDoiDonVi"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_HSQuyDoiDonVi), vH - 1)

                ' The text is parsed as a Double and turned back into a string, and "." is
                ' replaced with Derchar. For example, "2.5" becomes "2,5" if Derchar is ",". A
                ' result of exactly "0" is blanked so it is treated as missing.
                ST = Converts.ToDbl(ST, 0)
                ST = ST.Replace(".", Derchar)

                If ST = "0" Then ST = ""

                ' There are three outcomes. Nhom "" rows get the disabled fill. Otherwise a blank
                ' value gets the error fill, and a present value gets the enabled fill with
                ' centred text.
                If Nhom = "" Then
                    gr.FillRectangle(DisableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_HSQuyDoiDonVi) - 1, vH - 1))

                Else

                    If ST = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_HSQuyDoiDonVi) - 1, vH - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_HSQuyDoiDonVi) - 1, vH - 1))
                        gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopCenter)

                    End If

                End If

                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_HSQuyDoiDonVi), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            ' DiaHinh has no Nhom check, so a blank value is error-filled on every row, including
            ' rows whose Nhom is "".
            If Me.ColWidths(ColIndex_DiaHinh) > 1 AndAlso ColIndex_DiaHinh >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("DiaHinh"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_DiaHinh), vH - 1)
                If ST = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DiaHinh) - 1, vH - 1))
                End If
                If ST <> "" Then gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopLeft)
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_DiaHinh), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            ' This uses the same parse, Derchar and zero-to-blank steps as HSQuyDoiDonVi, but
            ' applies them to every row regardless of Nhom. A parsed 0 is flagged as an error.
            If Me.ColWidths(ColIndex_HSDiaHinh) > 1 AndAlso ColIndex_HSDiaHinh >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("HSDiaHinh"), ""))
                ST = Converts.ToDbl(C.Value, 0)
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_HSDiaHinh), vH - 1)

                ST = ST.Replace(".", Derchar)
                If ST = "0" Then ST = ""

                If ST = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_HSDiaHinh) - 1, vH - 1))
                Else
                    gr.FillRectangle(EnableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_HSDiaHinh) - 1, vH - 1))
                    gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopCenter)
                End If
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_HSDiaHinh), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            ' Like DiaHinh, a blank value is error-filled on every row. The text draw is in the
            ' Else branch here instead of a separate check.
            If Me.ColWidths(ColIndex_HinhThucVC) > 1 AndAlso ColIndex_HinhThucVC >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("HinhThucVC"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_HinhThucVC), vH - 1)
                If ST = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_HinhThucVC) - 1, vH - 1))
                Else
                    gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopLeft)
                End If
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_HinhThucVC), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            ' DMBocXep, DM10mDau, DM10mTiep and CuLy all follow the HSDiaHinh pattern: numeric
            ' parse, Derchar substitution, zero shown as an error, and centred text otherwise.
            If Me.ColWidths(ColIndex_DMBocXep) > 1 AndAlso ColIndex_DMBocXep >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("DMBocXep"), ""))
                ST = Converts.ToDbl(C.Value, 0)
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_DMBocXep), vH - 1)

                ST = ST.Replace(".", Derchar)
                If ST = "0" Then ST = ""

                If ST = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DMBocXep) - 1, vH - 1))
                Else
                    gr.FillRectangle(EnableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DMBocXep) - 1, vH - 1))
                End If

                If ST <> "" Then gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopCenter)

                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_DMBocXep), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            If Me.ColWidths(ColIndex_DM10mDau) > 1 AndAlso ColIndex_DM10mDau >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("DM10mDau"), ""))
                ST = Converts.ToDbl(C.Value, 0)
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_DM10mDau), vH - 1)

                ST = ST.Replace(".", Derchar)
                If ST = "0" Then ST = ""
                If ST = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DM10mDau) - 1, vH - 1))
                Else

                    gr.FillRectangle(EnableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DM10mDau) - 1, vH - 1))
                End If


                If ST <> "" Then gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopCenter)

                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_DM10mDau), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            If Me.ColWidths(ColIndex_DM10mTiep) > 1 AndAlso ColIndex_DM10mTiep >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("DM10mTiep"), ""))
                ST = Converts.ToDbl(C.Value, 0)
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_DM10mTiep), vH - 1)

                ST = ST.Replace(".", Derchar)
                If ST = "0" Then ST = ""
                If ST = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DM10mTiep) - 1, vH - 1))
                Else

                    gr.FillRectangle(EnableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_DM10mTiep) - 1, vH - 1))
                End If


                If ST <> "" Then gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopCenter)

                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_DM10mTiep), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            If Me.ColWidths(ColIndex_CuLy) > 1 AndAlso ColIndex_CuLy >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("CuLy"), ""))
                ST = Converts.ToDbl(C.Value, 0)
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_CuLy), vH - 1)

                ST = ST.Replace(".", Derchar)
                If ST = "0" Then ST = ""
                If ST = "" Then
                    gr.FillRectangle(ErrorCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_CuLy) - 1, vH - 1))
                Else

                    gr.FillRectangle(EnableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_CuLy) - 1, vH - 1))
                End If
                If ST <> "" Then gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopCenter)
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_CuLy), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

            ' TongDM is not parsed as a number. Only its "." is swapped for Derchar and a literal
            ' "0" blanked before drawing it right-aligned. No fill is applied, so an empty total
            ' is never flagged.
            If Me.ColWidths(ColIndex_TongDM) > 1 AndAlso ColIndex_TongDM >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("TongDM"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_TongDM), vH - 1)

                ST = ST.Replace(".", Derchar)
                If ST = "0" Then ST = ""

                If ST <> "" Then gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopRight)
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_TongDM), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If


            If Me.ColWidths(ColIndex_ChiPhiKhac) > 1 AndAlso ColIndex_ChiPhiKhac >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("ChiPhiKhac"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_ChiPhiKhac), vH - 1)

                ' The value is always drawn with the enabled fill and passed through
                ' Converts.FormatDouble. The text is right-aligned like the other totals.
                ST = Converts.FormatDouble(Converts.ToDbl(ST, 0), 0, False, True)

                gr.FillRectangle(EnableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_ChiPhiKhac) - 1, vH - 1))


                If ST <> "" Then gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopRight)
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_ChiPhiKhac), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If


            If Me.ColWidths(ColIndex_TongCuoc) > 1 AndAlso ColIndex_TongCuoc >= StartColumn Then
                C = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item("TongCuoc"), ""))
                ST = C.Value
                vW = vW + RC.Width
                RC = New Drawing.Rectangle(vW, T + 1, ColWidth(ColIndex_TongCuoc), vH - 1)

                ' Converts.FormatGiaVatTu does the formatting. The disabled fill appears only when
                ' Nhom is "" and the formatted result is empty; any non-empty result is drawn
                ' right-aligned.
                ST = Converts.FormatGiaVatTu(Converts.ToDbl(ST, 0), False)

                If Nhom = "" And ST = "" Then
                    gr.FillRectangle(DisableCellBrush, New Drawing.Rectangle(vW + 1, T + 1, ColWidth(ColIndex_TongCuoc) - 1, vH - 1))
                End If

                If ST <> "" Then gr.DrawString(ST, mFont, BrVT, RC, MiraLio.mStringFormats.StrFormatTopRight)
                RC = New Drawing.Rectangle(vW, T, ColWidth(ColIndex_TongCuoc), vH)
                gr.DrawLine(Drawing.Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
            End If

        End With
        ' Adding the last drawn cell's width makes vW the right edge of the row. That edge is
        ' where the dotted bottom line ends.
        vW = vW + RC.Width

        ' T now points at the bottom edge of this row, which becomes the top of the next row drawn
        ' by the caller.
        T = T + vH


        ' The bottom border is drawn after T moves, so it sits on the boundary shared with the
        ' next row. The header part uses HeaderGridPen.
        gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)

        ' The data area gets a dotted line from just right of the header to the last drawn cell.
        ' Hidden or scrolled-off columns add no length to it.
        gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, vW, T)

        D.Dispose() : SF.Dispose() : BrVT.Dispose()

    End Sub

#End Region

End Class
End Namespace
