' Paints the data rows of a price grid control onto a Graphics surface, one row below the next.
' DrawData selects rows from _Data whose RowIndex is at or after StartRow and whose Nhom is not
' 'TH' or 'CH', sorts them by RowIndex, and passes each to DrawDataRow along with a running top
' coordinate T passed ByRef. DrawDataRow draws the row number, registers the header rectangle with
' SheetView, and walks the visible columns from left to right, drawing each cell and its right
' border. It then moves T down by the row height and draws the horizontal grid lines. DrawData
' stops once T reaches the bottom of Pic_Main and records how many rows fit.
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.mFunctions

Partial Public Class GridGiaMQT
    Inherits System.Windows.Forms.UserControl

#Region "Khai bao bien"
    Private gr As Graphics
#Region "Column Index"
    ''' <summary>
    ''' Width in pixels of the left strip that holds row numbers; the first data column starts at
    ''' this x position.
    ''' </summary>
    Friend RowHeaderWidth As Integer
    ''' <summary>
    ''' Smallest height a row gets when its stored Height is 0 and its height is taken from the
    ''' TenVT text.
    ''' </summary>
    Friend DefaultRowHeight As Integer
    ''' <summary>
    ''' HeaderGridPen draws the line under each row inside the header strip; GridDotPen draws that
    ''' line across the data cells.
    ''' </summary>
    Private GridDotPen As Pen, HeaderGridPen As Pen
    ''' <summary>
    ''' Background for price cells that have text; in the GiaHT column it is applied only when
    ''' IsReadOnlyCell reports the cell is not read-only.
    ''' </summary>
    Friend EnableCellBrush As SolidBrush
    ''' <summary>
    ''' Background for the GiaGoc and GiaHT cells when their formatted text comes out empty.
    ''' </summary>
    Friend ErrorCellBrush As SolidBrush
    ''' <summary>
    ''' Receives each drawn row's header rectangle through RowAdd, keyed by the row's RowIndex.
    ''' </summary>
    Private SheetView As cSheetView
    ''' <summary>
    ''' Number of decimals passed to FormatDouble for every price and price-adjustment column.
    ''' </summary>
    Friend Round_LamTronGia As Byte
    ''' <summary>
    ''' When True, DrawData adds 4 to StartRow in its filter, so the first four RowIndex values
    ''' after StartRow are not drawn here.
    ''' </summary>
    Friend CoDinhTieuDe As Boolean
    ''' <summary>
    ''' Source table; each row needs the columns Height, RowIndex, Nhom, STT, MSVT, MSDM, TenVT,
    ''' DVTinh, GiaGoc, GiaTB, HSGiaTB, GiaTBxHS, BuGiaNG, BuGiaNC, BuGiaNL, BuGia and GiaHT.
    ''' </summary>
    Private _Data As DataTable


    ''' <summary>
    ''' Column positions used with ColWidths and with the control's default indexer, which supplies
    ''' the cell width; a width of 0 hides the column.
    ''' </summary>
    Friend ColIndex_STT As Integer
    Friend ColIndex_MSVT As Integer
    Friend ColIndex_MSDM As Integer
    Friend ColIndex_TenVT As Integer
    Friend ColIndex_DVTinh As Integer
    Friend ColIndex_GiaGoc As Integer
    Friend ColIndex_GiaTB As Integer
    Friend ColIndex_HSGiaTB As Integer
    Friend ColIndex_GiaTBxHS As Integer
    Friend ColIndex_BuGiaNG As Integer
    Friend ColIndex_BuGiaNC As Integer
    Friend ColIndex_BuGiaNL As Integer
    Friend ColIndex_BuGia As Integer
    Friend ColIndex_GiaHT As Integer
    ''' <summary>
    ''' Largest number of rows drawn in any pass; DrawData only ever raises it through Math.Max.
    ''' </summary>
    Friend ViewDataRowCountMax As Integer

#End Region
    Private GiaGoc_Brush As SolidBrush
    Private GiaTB_Brush As SolidBrush
    Private GiaHT_Brush As SolidBrush
    ''' <summary>
    ''' First RowIndex that DrawData draws, which lets the grid scroll.
    ''' </summary>
    Public StartRow As Integer
#End Region

#Region "Ve VVL"
    ''' <summary>
    ''' Draws one row at y = T and then adds the row's height to T, so the caller's cursor moves
    ''' with it. A negative stored Height skips the row and leaves T unchanged. A Height of 0
    ''' measures TenVT wrapped to its column width, with a floor of DefaultRowHeight. For example,
    ''' with DefaultRowHeight 20, text measuring 34 gives a height of 34, and text measuring 12
    ''' gives 20.
    ''' </summary>
    Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
        Try

            Dim s As String
            Dim MSVT As String = ""
            Dim f As Rectangle
            Dim H As Integer
            Dim RIndex As Integer
            ' Reused to parse the stored text of GiaTBxHS, the four BuGia columns and GiaHT:
            ' FromStr loads the text and Value is then converted to Double.
            Dim x As New Range(-1, -1, 0, 0)
            Dim L As Integer
            Dim GiaGoc As Double, GiaTB As Double, GiaTBxHS As Double, GiaToanXD As Double, ChenhLech As Double
            Dim BuGiaNC As Double, BuGiaNL As Double, BuGiaNG As Double, BuGia As Double
            ' Fills every cell of a row whose Nhom is "Nhom"; the Using block frees the brush once
            ' all columns are drawn.
            Using GroupBrush As New SolidBrush(Color_GroupBG)
            With DR
                H = .Item("Height") 'Chiều cao dòng.
                RIndex = .Item("RowIndex")

                'Nếu chiều cao dòng nhỏ hơn 0 thì không vẽ dữ liệu
                If H < 0 Then
                    ' Leaves before T += H and before the grid lines, so the row takes no vertical
                    ' space.
                    Exit Try
                ElseIf H = 0 Then
                    s = .Item("TenVT")
                    ' The measuring box is the TenVT column width by 100 pixels, so a long name
                    ' wraps and makes the row taller.
                    If s <> "" Then H = gr.MeasureString(s, CellFont, New SizeF(Me(ColIndex_TenVT), 100)).Height
                    If H < DefaultRowHeight Then H = DefaultRowHeight
                End If
                Dim NHOM As String = BrameNix.Converts.ToStr(.Item("Nhom"))
                RIndex = .Item("RowIndex")
                ' The number cell starts at x = -2 and is 4 pixels wider than the header strip, so
                ' it covers the strip edge to edge; it shows RIndex + 1, which makes the numbering
                ' start at 1.
                f = New Rectangle(-2, T, RowHeaderWidth + 4, H)
                gr.DrawString((RIndex + 1).ToString, HeaderFont, Brushes.Black, f, StrFormatBottomCenter)

                '----Ve vung du lieu----
                SheetView.RowAdd(RIndex, New Rectangle(0, T, RowHeaderWidth, H))
                L = RowHeaderWidth
                ' f starts empty so that, when the State column is hidden, the first visible
                ' column adds 0 to L and starts at RowHeaderWidth.
                f = New Rectangle(0, 0, 0, 0)
                '-----------------------

                If ColWidths(ColIndex_State) > 0 Then
                    ' The State column only gets its right border here; f keeps its rectangle so
                    ' the next column starts after it.
                    f = New Rectangle(L, T, Me(0), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If
                'Ve cot STT.
                If ColWidths(ColIndex_STT) > 0 Then 'Nếu cột STT có chiều rộng lớn hơn 0 thì được phép vẽ.
                    s = .Item("STT")
                    ' Each column adds the width of f, the full rectangle of the previous visible
                    ' column, to L, so each visible column must end by setting f to its own full
                    ' rectangle. For example, with RowHeaderWidth 40, State 10 and STT 30, STT
                    ' starts at 50 and MSVT starts at 80.
                    L += f.Width
                    f = New Rectangle(L, T + 1, Me(ColIndex_STT), H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_STT) - 1, H - 1))
                    End If
                    ' An STT of "0" is left blank.
                    If s <> "0" Then gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopCenter)
                    f = New Rectangle(L, T, Me(ColIndex_STT), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If
                'Ve cot Ma.
                If ColWidths(ColIndex_MSVT) > 0 Then 'Nếu cột MSVT có chiều rộng lớn hơn 0 thì được phép vẽ.
                    s = .Item("MSVT")
                    ' MSVT is set only while the MSVT column is visible; when it is hidden MSVT
                    ' stays "", so none of the later "ZM999" checks match.
                    MSVT = s
                    L += f.Width
                    ' Left-aligned columns inset their text 3 pixels from the left border.
                    f = New Rectangle(L + 3, T + 1, Me(ColIndex_MSVT) - 3, H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_MSVT) - 1, H - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopLeft)
                    f = New Rectangle(L, T, Me(ColIndex_MSVT), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If
                'Ve Ma dinh muc.
                If ColWidths(ColIndex_MSDM) > 0 Then 'Nếu cột MSDM có chiều rộng lớn hơn 0 thì được phép vẽ.
                    s = .Item("MSDM")
                    L += f.Width
                    f = New Rectangle(L + 3, T + 1, Me(ColIndex_MSDM) - 3, H - 1)
                    If s <> "" Then gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopLeft)
                    f = New Rectangle(L, T, Me(ColIndex_MSDM), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If
                'Ve cot TenVT.
                If ColWidths(ColIndex_TenVT) > 0 Then 'Nếu cột TenVT có chiều rộng lớn hơn 0 thì được phép vẽ.
                    s = .Item("TenVT")
                    L += f.Width
                    f = New Rectangle(L + 3, T + 1, Me(ColIndex_TenVT) - 3, H - 2)

                    ' On group rows the name is drawn bold and blue over the group fill; the
                    ' temporary bold font is freed right after use.
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_TenVT) - 1, H - 1))
                        If s <> "" Then
                            Using BoldFont As New Font(CellFont.FontFamily, CellFont.Size, FontStyle.Bold)
                                gr.DrawString(s, BoldFont, Brushes.Blue, f, StrFormatTopLeft)
                            End Using
                        End If
                    Else
                        If s <> "" Then
                            gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopLeft)
                        End If
                    End If
                    f = New Rectangle(L, T, Me(ColIndex_TenVT), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If
                'Ve cot DVT.
                If ColWidths(ColIndex_DVTinh) > 0 Then 'Nếu cột DVT có chiều rộng lớn hơn 0 thì được phép vẽ.
                    s = .Item("DVTinh")
                    L += f.Width
                    f = New Rectangle(L, T + 1, Me(ColIndex_DVTinh), H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_DVTinh) - 1, H - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopCenter)
                    f = New Rectangle(L, T, Me(ColIndex_DVTinh), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If

                ' GiaGoc is read even when its column is hidden, because the GiaTB, GiaTBxHS and
                ' GiaHT colours compare against it.
                GiaGoc = BrameNix.Converts.ToDbl(.Item("GiaGoc"))
                'Ve cot GiaGoc.
                If ColWidths(ColIndex_GiaGoc) > 0 Then 'Nếu cột GiaGoc có chiều rộng lớn hơn 0 thì được phép vẽ.

                    ' Rows with MSVT "ZM999" show "-" in every price column instead of a number.
                    If MSVT = "ZM999" Then
                        s = "-"
                    Else
                        s = BrameNix.Converts.FormatDouble(GiaGoc, Round_LamTronGia, False, True)
                    End If

                    L += f.Width
                    f = New Rectangle(L + 1, T + 1, Me(ColIndex_GiaGoc) - 1, H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaGoc) - 1, H - 1))
                    Else
                        ' Background choice: group rows get the group fill, cells with text get
                        ' EnableCellBrush, and empty formatted text gets ErrorCellBrush.
                        If s <> "" Then
                            gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaGoc) - 1, H - 1))
                        Else
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaGoc) - 1, H - 1))
                        End If
                    End If
                    If s <> "" Then gr.DrawString(s, CellFont, GiaGoc_Brush, f, StrFormatTopRight)
                    f = New Rectangle(L, T, Me(ColIndex_GiaGoc), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If

                'Ve cot GiaTB truoc khi dieu chinh.
                GiaTB = BrameNix.Converts.ToDbl(.Item("GiaTB"))
                If ColWidths(ColIndex_GiaTB) > 0 Then
                    If MSVT = "ZM999" Then
                        s = "-"
                    Else
                        s = BrameNix.Converts.FormatDouble(GiaTB, Round_LamTronGia, False, True)
                    End If
                    L += f.Width
                    f = New Rectangle(L + 1, T + 1, Me(ColIndex_GiaTB) - 1, H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaTB) - 1, H - 1))
                    Else
                        If s <> "" Then
                            gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaTB) - 1, H - 1))
                        Else
                            Using PinkBrush As New SolidBrush(Color.FromArgb(255, 200, 200))
                                gr.FillRectangle(PinkBrush, f)
                            End Using
                        End If
                    End If
                    If s <> "" Then
                        ' Text colour follows GiaTB against GiaGoc: coral when lower, black when
                        ' equal, GiaTB_Brush when higher. For example, GiaGoc 100 and GiaTB 95
                        ' draw in coral.
                        If GiaTB < GiaGoc Then
                            gr.DrawString(s, CellFont, Brushes.Coral, f, StrFormatTopRight)
                        ElseIf GiaTB = GiaGoc Then
                            gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopRight)
                        Else
                            gr.DrawString(s, CellFont, GiaTB_Brush, f, StrFormatTopRight)
                        End If
                    End If
                    f = New Rectangle(L, T, Me(ColIndex_GiaTB), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If

                'Ve cot HSGiaTB.
                If ColWidths(ColIndex_HSGiaTB) > 0 Then 'Nếu cột HSGiaTB có chiều rộng lớn hơn 0 thì được phép vẽ.
                    s = .Item("HSGiaTB")
                    If MSVT = "ZM999" Then
                        s = "-"
                    Else
                        ' The factor uses the decimal count AppMain.DA.CongTrinh.Round_HeSo
                        ' instead of Round_LamTronGia.
                        s = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(s), AppMain.DA.CongTrinh.Round_HeSo, True, True)
                    End If
                    L += f.Width
                    f = New Rectangle(L, T + 1, Me(ColIndex_HSGiaTB), H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_HSGiaTB) - 1, H - 1))
                        ' Group rows keep the fill but show no factor text.
                        s = ""
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_HSGiaTB) - 1, H - 1))
                    End If
                    If s <> "" Then gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopCenter)
                    f = New Rectangle(L, T, Me(ColIndex_HSGiaTB), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If

                'Ve cot GiaTBxHS.
                If ColWidths(ColIndex_GiaTBxHS) > 0 Then
                    s = BrameNix.Converts.ToStr(.Item("GiaTBxHS"))
                    x.FromStr(1, 1, s)
                    s = BrameNix.Converts.ToDbl(x.Value)
                    ' GiaTBxHS is taken from the parsed text, not read directly as a number; for
                    ' "ZM999" it is reset to 0 after parsing.
                    GiaTBxHS = s

                    If MSVT = "ZM999" Then
                        s = "-"
                        GiaTBxHS = 0
                    Else
                        s = BrameNix.Converts.FormatDouble(GiaTBxHS, Round_LamTronGia, False, True)
                    End If

                    L += f.Width
                    f = New Rectangle(L + 1, T + 1, Me(ColIndex_GiaTBxHS) - 1, H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaTBxHS) - 1, H - 1))
                    Else
                        If s <> "" Then
                            gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaTBxHS) - 1, H - 1))
                        Else
                            Using PinkBrush As New SolidBrush(Color.FromArgb(255, 200, 200))
                                gr.FillRectangle(PinkBrush, f)
                            End Using
                        End If
                    End If
                    If s <> "" Then
                        ' Equality is tested first, so a value equal to GiaGoc draws with
                        ' GiaGoc_Brush, a lower one in coral and a higher one with GiaTB_Brush.
                        If GiaTBxHS = GiaGoc Then
                            gr.DrawString(s, CellFont, GiaGoc_Brush, f, StrFormatTopRight)
                        ElseIf GiaTBxHS < GiaGoc Then
                            gr.DrawString(s, CellFont, Brushes.Coral, f, StrFormatTopRight)
                        Else
                            gr.DrawString(s, CellFont, GiaTB_Brush, f, StrFormatTopRight)
                        End If
                    End If
                    f = New Rectangle(L, T, Me(ColIndex_GiaTBxHS), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If

                'Ve cot Bu gia
                s = BrameNix.Converts.ToStr(.Item("BuGiaNG"))
                ' Each BuGia value is parsed even when its column is hidden.
                x.FromStr(1, 1, s)
                s = BrameNix.Converts.ToDbl(x.Value)
                BuGiaNG = s

                If ColWidths(ColIndex_BuGiaNG) > 0 Then
                    If MSVT = "ZM999" Then
                        s = "-"
                    Else
                        s = BrameNix.Converts.FormatDouble(BuGiaNG, Round_LamTronGia, False, True)
                    End If
                    L += f.Width
                    f = New Rectangle(L + 1, T + 1, Me(ColIndex_BuGiaNG) - 1, H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_BuGiaNG) - 1, H - 1))
                    End If
                    ' The BuGia columns draw their text even when it is empty and never use the
                    ' editable or error backgrounds.
                    gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopRight)
                    f = New Rectangle(L, T, Me(ColIndex_BuGiaNG), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If

                s = BrameNix.Converts.ToStr(.Item("BuGiaNC"))
                x.FromStr(1, 1, s)
                s = BrameNix.Converts.ToDbl(x.Value)
                BuGiaNC = s

                If ColWidths(ColIndex_BuGiaNC) > 0 Then
                    If MSVT = "ZM999" Then
                        s = "-"
                    Else
                        s = BrameNix.Converts.FormatDouble(BuGiaNC, Round_LamTronGia, False, True)
                    End If
                    L += f.Width
                    f = New Rectangle(L + 1, T + 1, Me(ColIndex_BuGiaNC) - 1, H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_BuGiaNC) - 1, H - 1))
                    End If
                    gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopRight)
                    f = New Rectangle(L, T, Me(ColIndex_BuGiaNC), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If

                s = BrameNix.Converts.ToStr(.Item("BuGiaNL"))
                x.FromStr(1, 1, s)
                s = BrameNix.Converts.ToDbl(x.Value)
                BuGiaNL = s

                If ColWidths(ColIndex_BuGiaNL) > 0 Then
                    If MSVT = "ZM999" Then
                        s = "-"
                    Else
                        s = BrameNix.Converts.FormatDouble(BuGiaNL, Round_LamTronGia, False, True)
                    End If
                    L += f.Width
                    f = New Rectangle(L + 1, T + 1, Me(ColIndex_BuGiaNL) - 1, H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_BuGiaNL) - 1, H - 1))
                    End If
                    gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopRight)
                    f = New Rectangle(L, T, Me(ColIndex_BuGiaNL), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If

                s = BrameNix.Converts.ToStr(.Item("BuGia"))
                x.FromStr(1, 1, s)
                s = BrameNix.Converts.ToDbl(x.Value)
                BuGia = s

                If ColWidths(ColIndex_BuGia) > 0 Then
                    If MSVT = "ZM999" Then
                        s = "-"
                    Else
                        s = BrameNix.Converts.FormatDouble(BuGia, Round_LamTronGia, False, True)
                    End If
                    L += f.Width
                    f = New Rectangle(L + 1, T + 1, Me(ColIndex_BuGia) - 1, H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_BuGia) - 1, H - 1))
                    End If
                    gr.DrawString(s, CellFont, Brushes.Black, f, StrFormatTopRight)
                    f = New Rectangle(L, T, Me(ColIndex_BuGia), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If

                'Ve cot GiaVatTu.
                s = BrameNix.Converts.ToStr(.Item("GiaHT"))
                x.FromStr(1, 1, s)
                s = BrameNix.Converts.ToDbl(x.Value)
                ' GiaHT is parsed into GiaToanXD, which the colour test below compares with
                ' GiaGoc.
                GiaToanXD = s
                If ColWidths(ColIndex_GiaHT) > 0 Then 'Nếu cột GiaHT có chiều rộng lớn hơn 0 thì được phép vẽ.
                    If MSVT = "ZM999" Then
                        s = "-"
                    Else
                        s = BrameNix.Converts.FormatDouble(GiaToanXD, Round_LamTronGia, False, True)
                    End If
                    L += f.Width
                    f = New Rectangle(L + 1, T + 1, Me(ColIndex_GiaHT) - 1, H - 1)
                    If NHOM = "Nhom" Then
                        gr.FillRectangle(GroupBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaHT) - 1, H - 1))
                    Else
                        If s <> "" Then
                            ' A read-only GiaHT cell keeps the plain background; only an editable
                            ' one gets EnableCellBrush.
                            If IsReadOnlyCell(RIndex, ColIndex_GiaHT) = False Then gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaHT) - 1, H - 1))
                        Else
                            gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, Me(ColIndex_GiaHT) - 1, H - 1))
                        End If
                    End If
                    If s <> "" Then
                        ' Differences smaller than 1 in either direction count as equal to GiaGoc.
                        ' For example, with GiaGoc 1000: GiaHT 1000.6 gives 0.6 and GiaGoc_Brush,
                        ' 998.9 gives -1.1 and coral, and 1001 gives 1 and GiaHT_Brush.
                        ChenhLech = GiaToanXD - GiaGoc
                        If ChenhLech <= -1 Then
                            gr.DrawString(s, CellFont, Brushes.Coral, f, StrFormatTopRight)
                        ElseIf ChenhLech >= 1 Then
                            gr.DrawString(s, CellFont, GiaHT_Brush, f, StrFormatTopRight)
                        Else
                            gr.DrawString(s, CellFont, GiaGoc_Brush, f, StrFormatTopRight)
                        End If
                    End If
                    f = New Rectangle(L, T, Me(ColIndex_GiaHT), H)
                    gr.DrawLine(Pens.Black, f.Right, f.Top, f.Right, f.Bottom)
                End If
            End With
            End Using
            ' T moves down only after every column has been drawn at the row's original top.
            T += H
            ' Adding the last visible column's width gives L as the right edge of the row, where
            ' the dotted line ends.
            L += f.Width
            ' The two separators leave a small gap between the header strip and the data area.
            gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, L, T)
        Catch ex As Exception
            ' Errors are reported and not rethrown; if one occurs before T += H, the next row is
            ' drawn at the same T.
            BrameNix.mEEr.Report(ex, "GridGiaM.DrawDataRow")
        End Try
    End Sub
    ''' <summary>
    ''' Draws rows from the top position T downward until the rows run out or T passes the picture
    ''' box height, and updates ViewDataRowCount and ViewDataRowCountMax as it goes.
    ''' </summary>
    Private Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
        'T no là vi tri tren cung nhat cua data
        'Sau khi draw, T no sẽ  la vi tri cua row cuoi cung
        Dim Rs() As DataRow
        Dim i As Integer
        Dim MSVT As String

        ' An empty grid draws nothing and leaves the row counts unchanged.
        If RowCount <= 0 Then Exit Sub
        If CoDinhTieuDe Then
            ' For example, StartRow 10 with CoDinhTieuDe set gives the filter RowIndex>=14.
            Rs = _Data.Select("(RowIndex>=" & 4 + StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'CH')", "RowIndex")
        Else
            Rs = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'CH')", "RowIndex")
        End If

        If Rs Is Nothing Then Exit Sub
        If Rs.Length = 0 Then Exit Sub

        ' Rows with MSVT "ZM999" are drawn only when chk_HienMKhac is checked. A skipped row still
        ' advances i, so it is included in the visible count.
        For i = 0 To Rs.Length - 1
            MSVT = BrameNix.Converts.ToStr(Rs(i).Item("MSVT"))
            If MSVT = "ZM999" Then
                If chk_HienMKhac.Checked Then
                    DrawDataRow(gr, Rs(i), T)
                End If
            Else
                DrawDataRow(gr, Rs(i), T)
            End If
            ' The row that crosses the bottom edge is counted even though it is clipped, because
            ' ViewDataRowCount is i + 1.
            If T >= Pic_Main.Height Then
                ViewDataRowCount = i + 1
                ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, ViewDataRowCount)
                Exit Sub
            Else
                ' While rows still fit, ViewDataRowCount takes the running maximum, so it never
                ' drops below a count recorded in an earlier pass.
                ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, i + 1)
                ViewDataRowCount = ViewDataRowCountMax
            End If
        Next
    End Sub
#End Region

    '---------------------------------------------------------------------------------

    Public Function Draw() As Boolean
        ' Public entry point; it returns whatever _Draw returns.
        Return _Draw()
    End Function
End Class
