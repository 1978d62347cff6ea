' Paints one data row of the sheet onto a Graphics surface at vertical offset T, drawing its cells
' from left to right. DrawDataRow first settles the row height: a negative height skips the row,
' zero measures the wrapped text, and a positive value is used as given. It then draws the 1-based
' row number and records the header rectangle with SheetView. Each column that is wider than 1
' pixel and at or after StartColumn is drawn at the running x position c and moves c past itself.
' Cell shading depends on the row's Nhom value, on each cell's own content and, for the cost
' columns, on the TongCuLy value. On return T has moved down by the row height, so the caller can
' draw the next row directly below.
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFunctions
Imports MiraLio.mFunctionExcels
Imports BrameNix
Imports ETA.Cores
Imports ETA.ETADTO
Imports ETA.THVL
Imports ETA.THNC
Imports ETA.TK

Imports System.Drawing.Drawing2D

Namespace CuocOto
    Partial Public MustInherit Class cCuocOtoSheet
        Inherits MiraLio.cBaseSheet
        'Ham Ve 1 hang
        Friend Overridable Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            ' c is the running left edge in pixels. R1 always holds the last drawn cell's full
            ' rectangle, so each column starts at c + R1.Width, which is the previous column's
            ' right edge.
            Dim s As String, R1 As Rectangle, c As Integer, RowIndex As Integer
            ' Local grey brush used only to fill the state column of rows whose Nhom is "CH". It
            ' is created on every call and disposed at the end.
            Dim DisableBrush As New SolidBrush(Color.FromArgb(238, 238, 238))
            Dim strFormat As New StringFormat
            ' rg is shared by most columns. FromStr loads a cell's stored string, and Value gives
            ' the text that is measured or drawn. Later columns replace rg with New Range
            ' instances, so any FromStr call after that acts on whichever Range was created most
            ' recently.
            Dim rg As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            Dim TextColor As Color = Color.Black, txtFont As Font = mFonts.CellFont
            ' TextBrush is local and disposed at the end. txtFont, Pens.Black and the
            ' mStringFormats formats are shared objects and are not disposed here.
            Dim TextBrush As New SolidBrush(TextColor)
            'Lệnh CH,XX,NC
            Dim strNhom As String = DR("Nhom")
            'Chiều cao dòng
            Dim _rowHeight As Integer = DR("Height")
            Dim _culy As Double, check As String
            If _rowHeight >= 0 Then
                ' RowIndex serves both as the key passed to SheetView.RowAdd and, plus one, as the
                ' label shown in the row header.
                RowIndex = DR("RowIndex")
                If RowIndex = 5 Then RowIndex = 5
                If _rowHeight = 0 Then
                    'Tinh do cao dong
                    If strNhom = "VT" Then
                        ' TenVT counts toward the auto height only for rows whose Nhom is "VT".
                        ' Its resolved text is measured with rg.Font and wrapped to the TenVT
                        ' column width.
                        s = Converts.ToStr(DR("TenVT"))
                        rg.FromStr(1, 1, s)
                        s = rg.Value
                        If s <> "" Then _rowHeight = gr.MeasureString(s, rg.Font, New SizeF(Me.ColWidths(ColIndex_TenVT), 100)).Height
                    End If
                    ' NguonMua and PhuongTien are measured for every group, each wrapped to its
                    ' own column width. Math.Max keeps the tallest result. The measured Single
                    ' height is converted to Integer when it is assigned.
                    s = Converts.ToStr(DR("NguonMua"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    If s <> "" Then _rowHeight = Math.Max(_rowHeight, gr.MeasureString(s, rg.Font, New SizeF(Me.ColWidths(ColIndex_NguonMua), 100)).Height)
                    s = Converts.ToStr(DR("PhuongTien"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    If s <> "" Then _rowHeight = Math.Max(_rowHeight, gr.MeasureString(s, rg.Font, New SizeF(Me.ColWidths(ColIndex_PhuongTien), 100)).Height)
                    ' Lower bound on the measured height. If TenVT measures 14, NguonMua 31 and
                    ' PhuongTien is empty, the row gets 31, unless that is below DefaultRowHeight.
                    ' A row whose three texts are all empty stays at 0 until this point and ends
                    ' up at DefaultRowHeight.
                    If _rowHeight < DefaultRowHeight Then _rowHeight = DefaultRowHeight
                End If
                ' The label rectangle reaches 2 pixels past the header on each side so the number
                ' is not clipped. RowIndex + 1 makes the label 1-based, so index 0 shows as 1.
                R1 = New Rectangle(-2, T, RowHeaderWidth + 4, _rowHeight)
                gr.DrawString(RowIndex + 1, mFonts.HeaderFont, Brushes.Black, R1, mStringFormats.StrFormatBottomCenter)
                ' Records this row's header rectangle with SheetView using the final height, so
                ' auto-sized rows are recorded at their measured size rather than at 0.
                SheetView.RowAdd(RowIndex, New Rectangle(0, T, RowHeaderWidth, _rowHeight))
                ' Drawing starts right after the row header. R1 is set to zero size so that the
                ' first visible column adds no width before itself.
                c = RowHeaderWidth
                R1 = New Rectangle(0, 0, 0, 0)
                'Cot Lenh
                If Me.ColWidths(ColIndex_State) > 1 AndAlso ColIndex_State >= Me.StartColumn Then
                    ' A column is drawn only if it is wider than 1 pixel and not scrolled left of
                    ' StartColumn. A skipped column leaves c and R1 untouched, so the visible
                    ' columns pack against each other.
                    R1 = New Rectangle(c, T, Me.ColWidths(0), _rowHeight)
                    ' Only "CH" rows get the grey fill here. The fill is inset by one pixel so the
                    ' top and left grid lines stay visible.
                    If strNhom = "CH" Then gr.FillRectangle(DisableBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_State) - 1, _rowHeight - 1))
                    ' Each cell draws only its own right border from the full-height rectangle.
                    ' Its left edge is the previous column's right line.
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot STT
                check = Converts.ToStr(DR("STT"))
                ' check holds the STT text and is read even when the STT column is not drawn,
                ' because MSVT, TenVT and DVTinh draw their text only when STT is non-empty.
                If Me.ColWidths(ColIndex_STT) > 1 AndAlso ColIndex_STT >= Me.StartColumn Then
                    s = check
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    ' The text rectangle starts at T + 1 and is one pixel shorter, so the text
                    ' sits below the row's top grid line.
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_STT), _rowHeight - 1)
                    ' In the columns that test it, an empty Nhom greys the cell with
                    ' DisableCellBrush. The fill starts at c + 1 and is one pixel narrower, which
                    ' keeps the grid lines visible.
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_STT) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    ' R1 is rebuilt at full height so both the border line and the next column's
                    ' offset use the whole cell.
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_STT), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot MSVT
                If Me.ColWidths(ColIndex_MSVT) > 1 AndAlso ColIndex_MSVT >= Me.StartColumn Then
                    s = Converts.ToStr(DR("MSVT"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_MSVT), _rowHeight - 1)
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_MSVT) - 1, _rowHeight - 1))
                    End If
                    ' Text appears only when both this cell and STT are non-empty. With an empty
                    ' STT the code stays blank even if a value is stored.
                    If s <> "" And check <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopLeft)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_MSVT), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot TenVT
                If Me.ColWidths(ColIndex_TenVT) > 1 AndAlso ColIndex_TenVT >= Me.StartColumn Then
                    s = Converts.ToStr(DR("TenVT"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_TenVT), _rowHeight - 1)
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_TenVT) - 1, _rowHeight - 1))
                    End If
                    If s <> "" And check <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopLeft)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_TenVT), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot DVTinh
                If Me.ColWidths(ColIndex_DVTinh) > 1 AndAlso ColIndex_DVTinh >= Me.StartColumn Then
                    s = Converts.ToStr(DR("DVTinh"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_DVTinh), _rowHeight - 1)
                    If strNhom = "" Then gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DVTinh) - 1, _rowHeight - 1))
                    If s <> "" And check <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_DVTinh), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot KLDonVi
                If Me.ColWidths(ColIndex_KLDonVi) > 1 AndAlso ColIndex_KLDonVi >= Me.StartColumn Then
                    ' KLDonVi bypasses rg and converts the stored string straight to a number. The
                    ' Double is assigned back to the string, each dot is replaced with Derchar,
                    ' and zero becomes empty. For example, "0" displays nothing, while 1.5
                    ' displays with Derchar in place of the dot.
                    s = Converts.ToStr(DR("KLDonVi"))
                    s = Converts.ToDbl(s)
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_KLDonVi), _rowHeight - 1)
                    ' Three-way shading applies. An empty Nhom greys the cell, a zero or missing
                    ' value gets ErrorCellBrush, and only a non-zero value gets EnableCellBrush
                    ' plus its text.
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_KLDonVi) - 1, _rowHeight - 1))
                    ElseIf s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_KLDonVi) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_KLDonVi) - 1, _rowHeight - 1))
                        gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_KLDonVi), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot BacHang
                If Me.ColWidths(ColIndex_BacHang) > 1 AndAlso ColIndex_BacHang >= Me.StartColumn Then
                    s = Converts.ToStr(DR("BacHang"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_BacHang), _rowHeight - 1)
                    ' Same three-way shading as KLDonVi, but tested on the resolved text instead
                    ' of a number, so any non-empty text counts as present.
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_BacHang) - 1, _rowHeight - 1))
                    ElseIf s <> "" Then
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_BacHang) - 1, _rowHeight - 1))
                        gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopLeft)
                    Else
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_BacHang) - 1, _rowHeight - 1))
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_BacHang), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot HSBacHang
                If Me.ColWidths(ColIndex_HSBacHang) > 1 AndAlso ColIndex_HSBacHang >= Me.StartColumn Then
                    s = Converts.ToStr(DR("HSBacHang"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_HSBacHang), _rowHeight - 1)
                    ' HSBacHang is resolved through rg first and then converted to a number, so
                    ' the zero check applies to the resolved value rather than the stored string.
                    s = Converts.ToDbl(s)
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSBacHang) - 1, _rowHeight - 1))
                    ElseIf s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSBacHang) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSBacHang) - 1, _rowHeight - 1))
                        gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_HSBacHang), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot NguonMua
                If Me.ColWidths(ColIndex_NguonMua) > 1 AndAlso ColIndex_NguonMua >= Me.StartColumn Then
                    s = Converts.ToStr(DR("NguonMua"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_NguonMua), _rowHeight - 1)
                    ' NguonMua is never shaded as an error. Its fill depends only on Nhom, and its
                    ' text is drawn over either fill.
                    If strNhom = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_NguonMua) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_NguonMua) - 1, _rowHeight - 1))
                    End If

                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopLeft)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_NguonMua), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If
                'Cot PhuongTien
                If Me.ColWidths(ColIndex_PhuongTien) > 1 AndAlso ColIndex_PhuongTien >= Me.StartColumn Then
                    s = Converts.ToStr(DR("PhuongTien"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_PhuongTien), _rowHeight - 1)
                    ' PhuongTien ignores Nhom. An empty value gets the error fill even on rows
                    ' whose Nhom is empty.
                    If s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_PhuongTien) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_PhuongTien) - 1, _rowHeight - 1))
                        gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopLeft)
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_PhuongTien), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot HSPhuongTien
                Dim HSPhuongTien As String = ""
                rg.FromStr(1, 1, Converts.ToStr(DR("HSPhuongTien")))
                HSPhuongTien = rg.Value

                If Me.ColWidths(ColIndex_HSPhuongTien) > 1 AndAlso ColIndex_HSPhuongTien >= Me.StartColumn Then
                    s = Converts.ToStr(DR("HSPhuongTien"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    ' When this column is drawn, the same resolution is repeated and stored back,
                    ' so HSPhuongTien keeps the value resolved above it.
                    HSPhuongTien = s
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_HSPhuongTien), _rowHeight - 1)
                    ' A value containing "*L" is greyed and its text is not drawn. Any other value
                    ' goes through the numeric, Derchar and zero rules, and a zero result gets the
                    ' error fill.
                    If s.Contains("*L") Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSPhuongTien) - 1, _rowHeight - 1))
                    Else
                        s = Converts.ToDbl(s)
                        s = s.Replace(".", Derchar)
                        If s = "0" Then s = ""
                        If s <> "" Then
                            gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSPhuongTien) - 1, _rowHeight - 1))
                            gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                        Else
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_HSPhuongTien) - 1, _rowHeight - 1))
                        End If

                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_HSPhuongTien), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot LoaiDuong
                If Me.ColWidths(ColIndex_LoaiDuong) > 1 AndAlso ColIndex_LoaiDuong >= Me.StartColumn Then
                    s = Converts.ToStr(DR("LoaiDuong"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_LoaiDuong), _rowHeight - 1)
                    ' An empty LoaiDuong value is an error. Otherwise the fill depends on
                    ' HSPhuongTien, and the text is drawn in both cases.
                    If s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_LoaiDuong) - 1, _rowHeight - 1))
                    Else
                        ' HSPhuongTien is read from the row whether or not its own column was
                        ' drawn, so the lock shading does not depend on scrolling.
                        If HSPhuongTien.Contains("*L") Then
                            gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_LoaiDuong) - 1, _rowHeight - 1))
                        Else
                            gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_LoaiDuong) - 1, _rowHeight - 1))
                        End If

                        gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopLeft)
                    End If
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_LoaiDuong), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot Cu ly
                If Me.ColWidths(ColIndex_CuLy) > 1 AndAlso StartColumn <= ColIndex_CuLy Then
                    ' Replaces rg with a new Range built from CuLy. _culy holds CuLy only until
                    ' the TongCuLy step below overwrites it.
                    rg = New Range(1, 1, Converts.ToStr(DR("CuLy"))) 'DO 1 la row 0
                    _culy = Converts.ToDbl(rg.Value)
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuLy), _rowHeight - 1)

                    ' The Double goes through the Derchar and zero rules. A missing or zero
                    ' distance gets the error fill, and text is drawn only when the value is
                    ' non-zero.
                    s = _culy
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""
                    If s = "" Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuLy) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuLy) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuLy), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot Tong Cu ly
                rg = New Range(1, 1, Converts.ToStr(DR("TongCuLy"))) 'DO 1 la row 0
                ' _culy is set from TongCuLy whether or not that column is visible. This value,
                ' not CuLy, is what the later cost columns test with _culy = 0.
                _culy = Converts.ToDbl(rg.Value)
                If Me.ColWidths(ColIndex_TongCuLy) > 1 AndAlso StartColumn <= ColIndex_TongCuLy Then

                    s = _culy
                    ' The value is converted through ToDbl once more before the Derchar and zero
                    ' rules. Only a row with an empty Nhom and a zero total is greyed, and no
                    ' enabled fill is painted otherwise.
                    s = Converts.ToDbl(s)
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""

                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_TongCuLy), _rowHeight - 1)
                    If strNhom = "" And s = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_TongCuLy) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_TongCuLy), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot CuocCoBan
                If Me.ColWidths(ColIndex_CuocCoBan) > 1 AndAlso ColIndex_CuocCoBan >= Me.StartColumn Then
                    s = Converts.ToStr(DR("CuocCoBan"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuocCoBan), _rowHeight - 1)
                    ' Cost-style columns use Converts.FormatDouble or Converts.FormatGiaVatTu
                    ' instead of the Derchar replacement, and most of them draw right-aligned.
                    s = Converts.FormatDouble(Converts.ToDbl(s), 255)
                    ' Greying needs all three conditions: an empty Nhom, empty formatted text, and
                    ' a TongCuLy of 0. For example, an empty-Nhom row with TongCuLy 12 stays
                    ' unfilled. This column never paints the enabled fill.
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocCoBan) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuocCoBan), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If


                'Cot CuocSauThue
                If Me.ColWidths(ColIndex_CuocSauThue) > 1 AndAlso ColIndex_CuocSauThue >= Me.StartColumn Then
                    s = Converts.ToStr(DR("CuocSauThue"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuocSauThue), _rowHeight - 1)
                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s))
                    ' Same three-part grey rule, tied to TongCuLy, as CuocCoBan, with the text
                    ' formatted by FormatGiaVatTu.
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocSauThue) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuocSauThue), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If


                'Cot CuocTruocThue
                If Me.ColWidths(ColIndex_CuocTruocThue) > 1 AndAlso ColIndex_CuocTruocThue >= Me.StartColumn Then
                    s = Converts.ToStr(DR("CuocTruocThue"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuocTruocThue), _rowHeight - 1)
                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s))

                    ' Same rule again. An empty cell on a row with a non-zero TongCuLy gets no
                    ' fill at all.
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocTruocThue) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuocTruocThue), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot DMNCBocDo
                If Me.ColWidths(ColIndex_DMNCBocDo) > 1 AndAlso ColIndex_DMNCBocDo >= Me.StartColumn Then
                    s = Converts.ToStr(DR("DMNCBocDo"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_DMNCBocDo), _rowHeight - 1)
                    s = Converts.ToDbl(s)
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""
                    ' Unlike CuocCoBan, every case that misses the grey rule is painted with
                    ' EnableCellBrush, including an empty value when TongCuLy is non-zero.
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DMNCBocDo) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DMNCBocDo) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_DMNCBocDo), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot CuocNangHa
                If Me.ColWidths(ColIndex_CuocNangHa) > 1 AndAlso ColIndex_CuocNangHa >= Me.StartColumn Then
                    s = Converts.ToStr(DR("CuocNangHa"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_CuocNangHa), _rowHeight - 1)

                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s))

                    ' Formatted like the other FormatGiaVatTu columns, but shaded the DMNCBocDo
                    ' way: grey only under the three-part rule, enabled otherwise.
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocNangHa) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_CuocNangHa) - 1, _rowHeight - 1))
                    End If

                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_CuocNangHa), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot ThanhTienBocDo
                If Me.ColWidths(ColIndex_ThanhTienBocDo) > 1 AndAlso ColIndex_ThanhTienBocDo >= Me.StartColumn Then
                    s = Converts.ToStr(DR("ThanhTienBocDo"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_ThanhTienBocDo), _rowHeight - 1)
                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s))
                    ' No enabled fill is painted here. Only the grey case changes the background.
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_ThanhTienBocDo) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_ThanhTienBocDo), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot GiaTB
                If Me.ColWidths(ColIndex_GiaTB) > 1 AndAlso ColIndex_GiaTB >= Me.StartColumn Then
                    ' GiaTB, DMHaoHut and TTHaoHut each replace rg with a fresh Range. The FromStr
                    ' calls in ChiPhiKhac and TongCuoc then load into whichever Range was created
                    ' last.
                    rg = New Range(1, 1, Converts.ToStr(DR("GiaTB")))
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_GiaTB), _rowHeight - 1)
                    ' GiaTB is formatted with FormatDouble but drawn centred, and it is shaded
                    ' grey or enabled like DMNCBocDo.
                    s = Converts.FormatDouble(Converts.ToDbl(s), 255)
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_GiaTB) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_GiaTB) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_GiaTB), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot DMHaoHut
                If Me.ColWidths(ColIndex_DMHaoHut) > 1 AndAlso ColIndex_DMHaoHut >= Me.StartColumn Then
                    rg = New Range(1, 1, Converts.ToStr(DR("DMHaoHut")))
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_DMHaoHut), _rowHeight - 1)
                    ' The resolved text goes through the same Derchar and zero rules as KLDonVi
                    ' before shading.
                    s = Converts.ToDbl(s) 'DO 1 la row 0
                    s = s.Replace(".", Derchar)
                    If s = "0" Then s = ""

                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DMHaoHut) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_DMHaoHut) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_DMHaoHut), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot TTHaoHut
                If Me.ColWidths(ColIndex_TTHaoHut) > 1 AndAlso ColIndex_TTHaoHut >= Me.StartColumn Then
                    rg = New Range(1, 1, Converts.ToStr(DR("TTHaoHut")))
                    s = rg.Value
                    c += R1.Width

                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_TTHaoHut), _rowHeight - 1)
                    ' TTHaoHut paints no background, only the formatted text and the right border.
                    ' A formatted result of exactly "0" is cleared, so nothing is drawn for it.
                    s = Converts.FormatDouble(Converts.ToDbl(s), 255) 'DO 1 la row 0
                    If s = "0" Then s = ""
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopCenter)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_TTHaoHut), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot ChiPhiKhac
                If Me.ColWidths(ColIndex_ChiPhiKhac) > 1 AndAlso ColIndex_ChiPhiKhac >= Me.StartColumn Then
                    s = Converts.ToStr(DR("ChiPhiKhac"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_ChiPhiKhac), _rowHeight - 1)
                    s = Converts.FormatDouble(Converts.ToDbl(s), 255)
                    ' ChiPhiKhac uses the three-part grey rule and is enabled in every other case.
                    If strNhom = "" And s = "" And _culy = 0 Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_ChiPhiKhac) - 1, _rowHeight - 1))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_ChiPhiKhac) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_ChiPhiKhac), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                'Cot TongCuoc
                If Me.ColWidths(ColIndex_TongCuoc) > 1 AndAlso ColIndex_TongCuoc >= Me.StartColumn Then
                    s = Converts.ToStr(DR("TongCuoc"))
                    rg.FromStr(1, 1, s)
                    s = rg.Value
                    c += R1.Width
                    R1 = New Rectangle(c, T + 1, Me.ColWidths(ColIndex_TongCuoc), _rowHeight - 1)
                    s = Converts.FormatGiaVatTu(Converts.ToDbl(s)) 'DO 1 la row 0
                    ' TongCuoc greys only on an empty Nhom and empty text. It does not apply the
                    ' TongCuLy test that the other cost columns use.
                    If strNhom = "" And s = "" Then
                        gr.FillRectangle(DisableCellBrush, New Rectangle(c + 1, T + 1, Me.ColWidths(ColIndex_TongCuoc) - 1, _rowHeight - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, txtFont, TextBrush, R1, mStringFormats.StrFormatTopRight)
                    R1 = New Rectangle(c, T, Me.ColWidths(ColIndex_TongCuoc), _rowHeight)
                    gr.DrawLine(Pens.Black, R1.Right, R1.Top, R1.Right, R1.Bottom)
                End If

                DR = Nothing
                ' After this step c is the right edge of the last drawn column, so the dotted
                ' bottom line stops exactly where the cells stop.
                c += R1.Width
                ' T is ByRef, so the caller's offset moves down by this row's height and is ready
                ' for the next row.
                T += _rowHeight
                ' The header's bottom line uses HeaderGridPen, inset one pixel at each end. The
                ' data area's bottom line uses GridDotPen, from just past the header to c.
                gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, c, T)
            End If
            ' These objects are created before the height test, so they are disposed even when a
            ' negative height skipped the row.
            DisableBrush.Dispose()
            strFormat.Dispose()
            TextBrush.Dispose()
        End Sub
    End Class
End Namespace
