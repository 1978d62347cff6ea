' Runs a cost sheet's grid over the DataTable _Data. Each row of _Data carries a Nhom group code,
' a RowIndex order, a Height field where -1 hides the row, and an STT number. The header rows use
' the codes TH, LU and CH, and data rows use other codes such as VT. Editing is a pair of calls:
' BeginEdit lays the txt_Focus box over RangeSelected and records BeginEditValue, then EndEdit
' converts the text through GetCellValueFromText, writes it, runs CalcAll and Draw. EndEdit, Cut,
' Paste, ClearSelection and ShowHideRows each clone the table before and after the change and hand
' both clones to _UnRedo.Store. _Draw paints a bitmap and ends with RefreshScrollMap, which
' rebuilds VScrollMap and HScrollMap; the GotoCell_ methods and the scroll bar handlers treat each
' bar value as a position in those maps.
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria.WelroVan.GridFunctions

' The shared grid of the manual-transport and river sheets (drawing, editing, clipboard, moving, scroll maps,
' hiding, selection), as the Dien Bien and Lao Cai sheets have it. A sheet inherits it and overrides what its own
' columns do differently.
Namespace CuocTC
Partial Public MustInherit Class cCuocTCSheet
    Inherits MiraLio.cBaseSheet

        ''' <summary>
        ''' Prepares the txt_Focus box for the selected cell and returns True when editing may
        ''' start. It returns False without changing anything when there is no selection, the
        ''' selection is locked, the row is missing or IsReadOnlyCell refuses the cell. With
        ''' EmptyCellValue True the cell content is not loaded and the box opens empty. Otherwise
        ''' the text shown depends on the row's Nhom: title rows show the Value part of a Range
        ''' stored as text in STT, LU and CH rows show their column, and data rows show the column
        ''' value.
        ''' </summary>
        Friend Overridable Function BeginEdit(Optional ByVal EmptyCellValue As Boolean = False) As Boolean
            Dim CellValue, Typ As String
            Dim R1 As Range
            Dim DR As DataRow

            Try
                If (RangeSelected Is Nothing) Then Return False
                If (RangeSelected.RowIndex < 0) Then Return False
                If (RangeSelected.ColumnIndex < 0) Then Return False
                If (RangeSelected.Lock) Then Return False
                If Me.IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

                ' DataRow maps a grid row to its DataRow. A missing row ends here, before the box
                ' is styled or moved.
                DR = Me.DataRow(RangeSelected.RowIndex)
                If DR Is Nothing Then Return False
                'Lấy TypeRow trên bảng liệt kê
                Typ = BrameNix.Converts.ToStr(DR.Item("Nhom"), "")
                ' R1 is only used to read serialized cell text: FromStr fills it from the stored
                ' string, R1.Value gives the text to show, and its Alignment and Font style the
                ' box.
                R1 = New Range(-1, -1, 0, 0)

                With txt_Focus
                    .BackColor = Color.White
                    .Font = mFonts.BaseFonts_Base
                    .Text = ""
                    .Tag = ""

                    ' Tag "Number" marks the numeric columns only from row 5 down. Header rows 0
                    ' to 4 keep an empty Tag even in those columns.
                    Select Case RangeSelected.ColumnIndex
                        Case ColIndex_HSQuyDoiDonVi, ColIndex_HSHinhThucVC, ColIndex_CuLy, ColIndex_GiaCuoc, ColIndex_ChiPhiKhac, ColIndex_KLDonVi, ColIndex_HSLoaiSong
                            If RangeSelected.RowIndex > 4 Then .Tag = "Number"
                    End Select

                    If (EmptyCellValue = False) Then
                        If Typ = "TH" Then
                            CellValue = BrameNix.Converts.ToStr(DR.Item("STT"), "")
                            R1.FromStr(1, 1, CellValue)
                            CellValue = R1.Value
                            .Text = CellValue
                            .TextAlign = R1.Alignment
                            .Font = R1.Font
                        ElseIf Typ = "LU" Then
                            'LU
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            ' In an LU row the ChiPhiKhac column shows its raw text, right
                            ' aligned. R1.Right comes from the fresh R1, not from the cell.
                            If (RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac) Then
                                .Text = CellValue
                                .TextAlign = R1.Right
                                .Font = MiraLio.mFonts.CellFont
                            ElseIf (RangeSelected.ColumnIndex = ColIndex_TongCuoc) Then
                                ' Rows 3, 4 and 5 of TongCuoc hold the values that EndEdit copies
                                ' into LuongNCBocXep, ThueVAT and HSDieuChinhGiaCuoc. Row 4 is
                                ' shown as a percent: a stored 0.25 without a trailing % becomes
                                ' "25%" (100 * 0.25 & "%"), while a stored "25%" is shown
                                ' unchanged. Rows 3 and 5 pass through ToDbl and then have "."
                                ' replaced by AppMain.Derchar.
                                Select Case RangeSelected.RowIndex
                                    Case 3
                                        CellValue = BrameNix.Converts.ToDbl(CellValue)
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                    Case 4
                                        If Not CellValue.EndsWith("%") Then CellValue = 100 * BrameNix.Converts.ToDbl(CellValue) & "%"
                                        .Text = CellValue
                                    Case 5
                                        CellValue = BrameNix.Converts.ToDbl(CellValue)
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                End Select
                                .TextAlign = R1.Right
                                .Font = MiraLio.mFonts.CellFont
                                ' Editable LU cells in TongCuoc are given AppMain.EnableCellColor,
                                ' unlike the white box used for other cells.
                                .BackColor = AppMain.EnableCellColor
                            End If
                        ElseIf Typ = "CH" Then
                            'tiêu đề cột
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            R1.FromStr(1, 1, CellValue)
                            CellValue = R1.Value
                            .Text = CellValue
                            .TextAlign = HorizontalAlignment.Center
                            .Font = MiraLio.mFonts.BaseFonts_11Bold
                            .BackColor = AppMain.ColumnTitleBackColor
                        Else
                            ' Các dòng còn lại.
                            .BackColor = RangeSelected.BackColor
                            .ForeColor = Color.Black

                            If (EmptyCellValue = False) Then
                                Dim Value As Object = BrameNix.Converts.ToStr(Me.DataRow(RangeSelected.RowIndex).Item(RangeSelected.ColumnIndex), "")
                                If (Value Is Nothing) Then Value = ""
                                Select Case RangeSelected.ColumnIndex
                                    Case ColIndex_HSQuyDoiDonVi, ColIndex_HSHinhThucVC, ColIndex_CuLy, ColIndex_GiaCuoc, ColIndex_ChiPhiKhac, ColIndex_KLDonVi, ColIndex_HSLoaiSong
                                        ' Numeric columns are normalized through ToDbl with 0 as
                                        ' fallback, then written back as text with "." replaced by
                                        ' AppMain.Derchar, so the box shows the number in the
                                        ' display separator.
                                        Value = BrameNix.Converts.ToStr(BrameNix.Converts.ToDbl(Value, 0), "")
                                        Value = Value.ToString.Replace(".", AppMain.Derchar)
                                End Select
                                .Text = Value
                            End If
                        End If
                    End If
                    ' The box sits one pixel inside the cell's top-left corner and is one pixel
                    ' narrower and shorter, so it stays within the cell's borders.
                    .Left = Me.RangeSelected.Left + 1
                    .Top = Me.RangeSelected.Top + 1
                    ' For the LU ChiPhiKhac cell the box starts at the left edge of the TongCuoc
                    ' column and is as wide as ColsWidth returns for TongCuoc through ChiPhiKhac.
                    ' Every other cell gets the selection's own width.
                    If Typ = "LU" And RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                        .Left = SheetView.ColLeft(ColIndex_TongCuoc, -1)
                        .Width = SheetView.ColsWidth(ColIndex_TongCuoc, ColIndex_ChiPhiKhac, 0)
                    Else
                        .Width = Me.RangeSelected.Width - 1
                    End If
                    .Height = Me.RangeSelected.Height - 1
                    ' Puts the caret after the existing text with nothing selected, so typing
                    ' appends.
                    If .Text <> "" Then
                        .SelectionStart = .Text.Length
                        .SelectionLength = 0
                    End If
                    ' BeginEditValue is the baseline for EndEdit. If the text is unchanged,
                    ' EndEdit cancels instead of writing, computing and storing undo.
                    BeginEditValue = .Text
                End With
                ' _IsEditing is set only after the box is ready. EndEdit returns False at once
                ' while it is False.
                _IsEditing = True
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.BeginEdit")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Commits the box text into _Data. It hides the box, returns False through CancelEdit when
        ''' the text equals BeginEditValue, converts the text, writes it, copies the three LU
        ''' parameters when TongCuoc rows 3 to 5 were edited, then recalculates, redraws and stores
        ''' undo. Once past the _IsEditing check, the Finally block marks AppMain.DA.Changed and
        ''' empties the box on every path, including the unchanged and failing ones.
        ''' </summary>
        Friend Overridable Function EndEdit() As Boolean
            Dim DR As DataRow
            Dim Value As Object
            Dim R1 As Range
            Dim _CellValue As String

            If (_IsEditing = False) Then Return False
            Try
                'Đưa txt ra khỏi lưới và cất đi.
                txt_Focus.Left = 0 - txt_Focus.Width - 3
                ' _IsEditing is cleared before Draw runs. _Draw's Finally block puts txt_Focus
                ' back over the selection only while _IsEditing is True, so the redraw below
                ' leaves the box hidden.
                _IsEditing = False
                If Me.BeginEditValue = Me.txt_Focus.Text Then
                    Me.CancelEdit()
                    Return False
                End If

                DR = Me.DataRow(RangeSelected.RowIndex)
                If (DR Is Nothing) Then Return False

                'Khai báo 1 range nhỏ hơn giá trị WorkRange 1 chút
                R1 = New Range(-1, -1, 0, 0)
                ' GetCellValueFromText returns a Double for numeric columns of data rows and for
                ' TongCuoc on row 3. Other cells get the text unchanged.
                Value = Me.GetCellValueFromText(Me.txt_Focus.Text, Me.RangeSelected)

                ' The clone taken before the write is the undo state. It is paired with a second
                ' clone taken after CalcAll and AcceptChanges, which holds the calculated results.
                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                With DR
                    ' Rows 0 to 2 keep their text inside the Range serialized in STT. The old
                    ' string is parsed, only Value is replaced and ToStrX writes it back, so the
                    ' other stored parts of that string are kept.
                    If (RangeSelected.RowIndex <= 2) Then
                        _CellValue = BrameNix.Converts.ToStr(.Item("STT"), "")
                        R1.FromStr(1, 1, _CellValue)
                        R1.Value = Value
                        .Item("STT") = R1.ToStrX()
                    Else
                        ' A selection wider than one column stores the value followed by sp_iCell
                        ' and the column count. For example, "1200" entered over 3 columns is
                        ' stored as "1200", sp_iCell, "3". ShowHideVatTuKhongTinhCuoc later splits
                        ' TongCuoc at sp_iCell and reads only the first part.
                        If (RangeSelected.ColumnCount > 1) Then Value = BrameNix.Converts.ToStr(Value, "") & BrameNix.ConstDefinition.sp_iCell & RangeSelected.ColumnCount
                        .Item(RangeSelected.ColumnIndex) = Value
                    End If
                End With

                ' TongCuoc rows 3, 4 and 5 also update the sheet fields. This happens before
                ' CalcAll, so the recalculation sees the new values.
                If RangeSelected.ColumnIndex = ColIndex_TongCuoc Then
                    Select Case RangeSelected.RowIndex
                        Case 3
                            LuongNCBocXep = BrameNix.Converts.ToDbl(Value)
                        Case 4
                            ThueVAT = BrameNix.Converts.ToDbl(Value)
                        Case 5
                            HSDieuChinhGiaCuoc = BrameNix.Converts.ToDbl(Value)
                    End Select
                End If
                ' The order is needed. CalcAll updates the rows, AcceptChanges commits them, Draw
                ' repaints, and only then is the redo clone taken, so it contains the results.
                Call CalcAll()
                _Data.AcceptChanges()
                Call Draw()
                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.EndEdit")
                Return False
            Finally
                AppMain.DA.Changed = True
                txt_Focus.Text = ""
            End Try
        End Function

        ''' <summary>
        ''' Hides and empties the box without touching _Data. It is a Function without a Return, so
        ''' callers get False.
        ''' </summary>
        Friend Overridable Function CancelEdit() As Boolean
            txt_Focus.Left = 0 - txt_Focus.Width - 3
            _IsEditing = False
            txt_Focus.Text = ""
        End Function

        Public Overridable ReadOnly Property IsEditing As Boolean
            Get
                Return _IsEditing
            End Get
        End Property

        ''' <summary>
        ''' Alignment is decided by row first: rows 0 to 2 centre, row 3 aligns right and row 4
        ''' centres, whatever the column. From row 5 on, the text columns align left, ChiPhiKhac and
        ''' TongCuoc align right, and all other columns centre.
        ''' </summary>
        Friend Overridable Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
            If RowIndex <= 2 Then Return HorizontalAlignment.Center
            If RowIndex = 3 Then Return HorizontalAlignment.Right
            If RowIndex = 4 Then Return HorizontalAlignment.Center

            Select Case ColumnIndex
                Case Me.ColIndex_State, ColIndex_MSVT, ColIndex_TenVT, ColIndex_NhomHang, ColIndex_NguonMua, ColIndex_HinhThucVC, ColIndex_BacHang, ColIndex_LoaiSong
                    Return HorizontalAlignment.Left
                Case ColIndex_ChiPhiKhac, ColIndex_TongCuoc
                    Return HorizontalAlignment.Right
                Case Else
                    Return HorizontalAlignment.Center
            End Select
        End Function

        ''' <summary>
        ''' Copies one cell to the clipboard, but only when the selection starts on row 1 and is
        ''' exactly one column wide; any other selection is ignored. An empty value clears the
        ''' clipboard rather than leaving older text there.
        ''' </summary>
        Public Overridable Sub Copy()
            Dim DR As DataRow
            Dim Value As String
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                If Me.RangeSelected.RowIndex <> 1 Then Exit Sub
                If Me.RangeSelected.ColumnCount <> 1 Then Exit Sub

                DR = Me.DataRow(Me.RangeSelected.RowIndex)
                If DR Is Nothing Then Exit Sub

                Value = MiraLio.Converts.GetCellValue(DR, Me.RangeSelected.ColumnIndex)
                If (Value = "") Then
                    Clipboard.Clear()
                Else
                    Clipboard.SetText(Value)
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocOto.Copy")
            End Try
        End Sub

        Public Overridable Sub Cut()
            Try
                ' Only the one cell that Copy takes is cut; any other selection stays as it is.
                If Me.RangeSelected Is Nothing OrElse Me.RangeSelected.RowIndex <> 1 OrElse Me.RangeSelected.RowCount <> 1 OrElse Me.RangeSelected.ColumnCount <> 1 Then Exit Sub
                ' The before clone is taken ahead of ClearSelection. Cut and the ClearSelection it
                ' calls each call _UnRedo.Store, once per call.
                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                ' Copy runs before ClearSelection, so the clipboard gets the value before it is
                ' cleared. A read-only cell is still copied but is left unchanged, because
                ' ClearSelection skips it.
                Me.Copy()
                Me.ClearSelection()

                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_89.Cut")
            End Try
        End Sub

        ''' <summary>
        ''' Writes the clipboard text, unconverted, into the selected cell of row 1, with the same
        ''' row and width limits as Copy. Empty clipboard text leaves everything unchanged. Unlike
        ''' EndEdit, it runs no GetCellValueFromText, CalcAll, AcceptChanges or Draw.
        ''' </summary>
        Public Overridable Sub Paste()
            Dim DR As DataRow
            Dim Value As String
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                If Me.RangeSelected.RowIndex <> 1 Then Exit Sub
                If Me.RangeSelected.ColumnCount <> 1 Then Exit Sub

                DR = Me.DataRow(Me.RangeSelected.RowIndex)
                If DR Is Nothing Then Exit Sub

                Value = BrameNix.Converts.ToStr(Clipboard.GetText(), "")
                If Value = "" Then Exit Sub

                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                'Set nội dung của ô đầu tiên.
                DR(RangeSelected.ColumnIndex) = Value

                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_89.Paste")
            End Try
        End Sub

        ''' <summary>
        ''' Clears each cell in the selected block that IsReadOnlyCell allows, going row by row and
        ''' then across columns through ClearCell. The block runs from RowIndex to RowIndex +
        ''' RowCount - 1 and from ColumnIndex to ColumnIndex + ColumnCount - 1. For example, a 2 x 3
        ''' selection at row 5, column 1 visits rows 5 and 6, columns 1 to 3. No redraw happens
        ''' here.
        ''' </summary>
        Public Overridable Sub ClearSelection()
            Dim ir, ic As Integer
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                For ir = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                    For ic = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                        If Me.IsReadOnlyCell(ir, ic) = False Then ClearCell(ir, ic)
                    Next
                Next

                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.ClearSelection")
            End Try
        End Sub

        ''' <summary>
        ''' Paints the whole grid into a new bitmap and puts it in Pic_Main. It draws the headers,
        ''' then the title, LU and column-title rows, then the data rows, with Y moving down as each
        ''' block is drawn. If the last visible row number needs a different row-header width,
        ''' RowHeaderWidth is changed and drawing restarts at ChuanBi; the loop stops once the width
        ''' matches. Once past the StartUpOK check, the Finally block draws the selection, keeps the
        ''' editor and combo over the selected cell and rebuilds the scroll maps.
        ''' </summary>
        Friend Overridable Function _Draw(Optional ByRef igr As Graphics = Nothing, Optional isPrintPreview As Boolean = False) As Boolean
            Dim i As Integer
            Dim Y As Integer
            Dim T As Integer
            Dim L As Integer
            Dim rec As Rectangle

            If Not AppMain.StartUpOK Then Return False
            Try
                If (Pic_Main Is Nothing) Then Return False
                PicSize = Pic_Main.Size

                ' Nothing is drawn when the picture is too small to hold more than the column
                ' header.
                If (PicSize.Width < 1) Or (PicSize.Height <= Me.ColumnHeaderHeight) Then Return False

                bmp = New Bitmap(Pic_Main.Width, Pic_Main.Height)
                ' When the caller passes a Graphics in igr, drawing goes there instead of into the
                ' bitmap. The bitmap is still assigned to Pic_Main at the end.
                If (igr Is Nothing) Then
                    gr = Graphics.FromImage(bmp)
                Else
                    gr = igr
                End If

' Restart point after RowHeaderWidth changes. The surface and SheetView's row list are cleared so
' nothing from the previous pass remains.
ChuanBi:
                gr.Clear(Color.White)
                Me.SheetView.RowClear()

                gr.TextContrast = 10
                ' The grid's width is set to the right edge of ColIndex_MoreInfo minus the row
                ' header width, so the grid ends after that column for the current StartColumn.
                GridRec = New Rectangle(GridRec.X, GridRec.Y, Zendaria.WelroVan.GridFunctions.ColumnRight(ColIndex_MoreInfo, Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn) - Me.RowHeaderWidth, GridRec.Height)
                L = Me.RowHeaderWidth
                GridRec = New Rectangle(Me.RowHeaderWidth, Y, Me.GridRec.Width, 333)
                Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

                DrawHeaders()
                ' Y starts just under the column header. DrawData takes it ByRef and moves it down
                ' past each row it draws.
                Y = Me.ColumnHeaderHeight
                If (_Data Is Nothing) Then Return False
                Call Draw_TieuDeBang(gr, Y)
                Call Draw_LU(gr, Y)
                Call Draw_TieuDeCot(gr, Y)

                Call DrawData(gr, Y)

                ' RowIndex is the last row number on screen, and RowIndex + 1 picks the header
                ' width: below 1000 it is 27, below 10000 it is 34, then 40, 47 and 54. For
                ' example, StartRow 995 with 10 rows shown gives 1005, which needs 34. If the
                ' width was 27, it becomes 34 and drawing restarts; the second pass finds 34 and
                ' continues. From 10000000 upward the current width is kept.
                Dim RowIndex As Integer = (Me.StartRow + ViewDataRowCount) - 1
                If RowIndex + 1 < 1000 Then
                    If RowHeaderWidth = 27 Then GoTo ve_luoi
                    RowHeaderWidth = 27
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowIndex + 1 < 10000 Then
                    If RowHeaderWidth = 34 Then GoTo ve_luoi
                    RowHeaderWidth = 34
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowIndex + 1 < 100000 Then
                    If RowHeaderWidth = 40 Then GoTo ve_luoi
                    RowHeaderWidth = 40
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowIndex + 1 < 1000000 Then
                    If RowHeaderWidth = 47 Then GoTo ve_luoi
                    RowHeaderWidth = 47
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowIndex + 1 < 10000000 Then
                    If RowHeaderWidth = 54 Then GoTo ve_luoi
                    RowHeaderWidth = 54
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                Else
                    GoTo ve_luoi
                End If
                GoTo ChuanBi

ve_luoi:
                ' Draws a line along the top of the first grid row at Y, then labels each column
                ' header.
                gr.DrawLine(Me.GridPen, Me.GridRec.Left + 1, Y, Me.GridRec.Right, Y)

                ' Goes through the columns from StartColumn and skips widths that are not
                ' positive. Each width is added to L to get that column's right edge.
                ' LastVisibleColumn ends on the last such column even if it is off screen, while
                ' LastViewColumn stops at the last one whose right edge is inside the bitmap.
                ' GotoCell_Right compares against LastViewColumn to decide when to scroll.
                For i = 0 To ColWidths.Length - 1
                    If (i >= Me.StartColumn) AndAlso (Me.ColWidths(i) > 0) Then
                        L += Me.ColWidth(i)
                        gr.DrawLine(Me.HeaderGridPen, L, 1, L, Me.ColumnHeaderHeight - 1)
                        rec = New Rectangle(L - Me.ColWidth(i), 0, Me.ColWidth(i), Me.ColumnHeaderHeight)
                        gr.DrawString(mMath.ABCHex(i), MiraLio.mFonts.HeaderFont, Brushes.Black, rec, MiraLio.mStringFormats.StrFormatMiddleCenter)
                        LastVisibleColumn = i
                        If (L < bmp.Width) Then LastViewColumn = i
                    End If
                Next

                Pic_Main.Image = bmp
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridGiaVL.Draw")
                Return False
            Finally
                ' This runs even when drawing throws, so the selection frame and the scroll bars
                ' stay in step with the data.
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)
                If RangeSelected IsNot Nothing Then
                    If _IsEditing AndAlso txt_Focus IsNot Nothing Then
                        txt_Focus.Location = RangeSelected.Location
                        txt_Focus.Size = RangeSelected.Size
                    End If
                    If cb_Focus IsNot Nothing AndAlso cb_Focus.Visible Then
                        cb_Focus.Location = RangeSelected.Location
                        cb_Focus.Size = RangeSelected.Size
                    End If
                End If
                ' The scroll maps are rebuilt from the current rows and column widths after every
                ' draw, so changes to Height or ColWidths show up on the bars here.
                RefreshScrollMap()
            End Try
        End Function

        ''' <summary>
        ''' Draws data rows, meaning every Nhom except TH, LU and CH, from StartRow onward in
        ''' RowIndex order. It stops once T reaches the picture's height. ViewDataRowCount ends as
        ''' the number of rows drawn, counting a last row that is partly cut off; _Draw uses it to
        ''' size the row header.
        ''' </summary>
        Friend Overridable Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
            Dim i As Integer
            Dim RowCount As Integer
            Dim DrArr() As DataRow
            Dim RowHeaderRect As Rectangle
            Dim DR As DataRow

            If (Me.RowCount <= 0) Then Exit Sub
            ' The header rows are excluded here because _Draw paints them separately through
            ' Draw_TieuDeBang, Draw_LU and Draw_TieuDeCot.
            DrArr = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            If (DrArr Is Nothing) Then Exit Sub
            RowCount = DrArr.Length
            If (RowCount = 0) Then Exit Sub
            RowHeaderRect = New Rectangle(0, 0, Me.RowHeaderWidth, 0)
            For i = 0 To RowCount - 1
                Call Me.DrawDataRow(gr, DrArr(i), T)   'Vẽ Data trong Me.GridRec. Cập nhật vào T
                If (T >= Me.Pic_Main.Height) Then
                    Me.ViewDataRowCount = i + 1
                    Exit For
                Else
                    Me.ViewDataRowCount = i + 1
                End If
            Next

            gr.DrawLine(Pens.Black, Me.RowHeaderWidth, T, Me.GridRec.Right, T)
        End Sub

        ''' <summary>
        ''' Fills the column-header band across the picture's full width and the row-header band
        ''' down its full height, both in HeaderBackColor, then draws the corner's lower edge. It
        ''' draws on the shared gr, so _Draw must set gr first.
        ''' </summary>
        Friend Overridable Sub DrawHeaders()
            Dim rec As Rectangle

            rec = New Rectangle(0, 0, Me.PicSize.Width, Me.ColumnHeaderHeight)
            gr.FillRectangle(New SolidBrush(Me.HeaderBackColor), rec)
            gr.DrawRectangle(Me.HeaderGridPen, rec)

            rec = New Rectangle(0, 0, Me.RowHeaderWidth, Me.PicSize.Height)
            gr.FillRectangle(New SolidBrush(Me.HeaderBackColor), rec)
            gr.DrawRectangle(Me.HeaderGridPen, rec)

            gr.DrawLine(Me.HeaderGridPen, 1, Me.ColumnHeaderHeight, Me.RowHeaderWidth - 1, Me.ColumnHeaderHeight)
        End Sub

        ''' <summary>
        ''' Sets Height to -1 to hide or 0 to show on every row whose RowIndex lies between the two
        ''' bounds. The bounds are inclusive and may come in either order, so (8, 5, True) hides
        ''' rows 5 to 8. A negative first bound becomes 0, and a negative second bound does nothing.
        ''' The grid is not redrawn here.
        ''' </summary>
        Friend Overridable Sub ShowHideRows(ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal IsHide As Boolean)

            Dim whereClause As String
            Dim DrArr() As DataRow
            Dim i As Integer
            Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

            Try
                If RowIndex1 < 0 Then RowIndex1 = 0
                If RowIndex2 < 0 Then Exit Sub

                whereClause = "(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")"
                If RowIndex1 > RowIndex2 Then whereClause = "(RowIndex>=" & RowIndex2 & ")AND(RowIndex<=" & RowIndex1 & ")"

                If _Data Is Nothing Then Exit Sub
                DrArr = _Data.Select(whereClause)
                If DrArr Is Nothing Then Exit Sub
                If DrArr.Length = 0 Then Exit Sub

                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                For i = 0 To DrArr.Length - 1
                    ' Height -1 is the hidden state that ShowHideVatTuKhongTinhCuoc searches for,
                    ' and ResetSTT counts only rows with Height >= 0.
                    DrArr(i).Item("Height") = IIf(IsHide, -1, 0)
                Next

                DrArr = Nothing
                ' Commits the Height changes before the after clone is taken, so undo and redo
                ' differ only in these rows.
                _Data.AcceptChanges()
                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.ShowHideRows")
            End Try
        End Sub


    ''' <summary>
    ''' Commits any edit, selects one cell at row 0 in the State column, moves both bars to 0 and
    ''' redraws. The bar values are set inside the Lock_ flags, so the ValueChanged handlers do not
    ''' also move the view and redraw.
    ''' </summary>
    Friend Overridable Sub GotoCell_Home()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = 0 : Me.RangeSelected.ColumnIndex = Me.ColIndex_State : Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.StartRow = 0 : Me.StartColumn = Me.ColIndex_State
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = 0 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = 0 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The last VScrollMap entry is the last row that can be reached. The view starts three map
    ''' positions before the end, so the bar value is VScrollMapLength - 3; with a 50-entry map the
    ''' bar goes to 47 while the selection is on entry 49.
    ''' </summary>
    Friend Overridable Sub GotoCell_End()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.RangeSelected.ColumnIndex = Me.LastVisibleColumn
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3) : Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = Me.SheetView.HScrollMapIndexes(Me.StartColumn) : Me.Lock_HScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_End", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the current column but reduces the selection to one cell on row 0 and scrolls to the
    ''' top.
    ''' </summary>
    Friend Overridable Sub GotoCell_FirstRow()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = 0 : Me.StartRow = 0
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = 0 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same row handling as GotoCell_End, but the selected column and StartColumn stay as they are.
    ''' </summary>
    Friend Overridable Sub GotoCell_LastRow()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Moves one column left by stepping back one position in HScrollMap, so columns not in the map
    ''' are skipped. At the first map entry nothing changes.
    ''' </summary>
    Friend Overridable Sub GotoCell_Left()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(0) Then Exit Sub
            ' HScrollMapIndexes works as the inverse of HScrollMap: it turns a column index into
            ' its position in the map, and position - 1 is the column to its left.
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) - 1)
            If Me.RangeSelected.ColumnIndex < Me.StartColumn Then
                Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.StartColumn) - 1)
                Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value -= 1 : Me.Lock_HScrollBar1_ValueChanged = False
            End If
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' At the last map column the bar is stepped by 1 without the lock, so HScrollBar1_ValueChanged
    ''' moves StartColumn and redraws. Otherwise the selection moves one map position right, and if
    ''' it passes LastViewColumn the view shifts by one under the lock.
    ''' </summary>
    Friend Overridable Sub GotoCell_Right()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 1) Then
                If Me.HScrollBar1.Value < Me.HScrollBar1.Maximum Then Me.HScrollBar1.Value += 1
                Exit Sub
            End If
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) + 1)
            If Me.RangeSelected.ColumnIndex > Me.LastViewColumn Then
                Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value += 1 : Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.StartColumn) + 1) : Me.Lock_HScrollBar1_ValueChanged = False
            End If
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.Draw()
            ' Draw has just recomputed LastViewColumn. If the selected column is still beyond it,
            ' one more unlocked step lets the handler scroll again.
            If Me.LastViewColumn < Me.RangeSelected.ColumnIndex Then Me.HScrollBar1.Value += 1
            Me.DoRangeSelectionChanged()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selection up one map position. It repaints only the selection frame, through
    ''' DrawRangeSelected on the old range and then the new one, instead of a full Draw. A row below
    ''' 6 selects the whole span from STT to TongCuoc (ColIndex_TongCuoc - ColIndex_STT + 1
    ''' columns); from row 6 on the selection is one column wide.
    ''' </summary>
    Friend Overridable Sub GotoCell_Up()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.RowIndex = 0 Then Exit Sub
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
            Me.RangeSelected.RowCount = 1
            With Me.RangeSelected
                If .RowIndex > 0 Then
                    .RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(.RowIndex) - 1)
                    If .RowIndex < 6 Then
                        .ColumnIndex = Me.ColIndex_STT : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                Else
                    .RowIndex = 0 : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                End If
            End With
            ' Scrolls up only when the new row is above the view and the view is not already at
            ' the top. The unlocked bar step makes the handler redraw.
            If Me.RangeSelected.RowIndex < Me.StartRow And Me.StartRow > 0 Then
                Me.VScrollBar1.Value -= 1
            Else
                Me.RangeSelected.Rectangle = Me.GetRectangle(Me.RangeSelected)
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
            End If
            Me.DoRangeSelectionChanged()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' At the last map row the bar steps down if it can, and the selection stays where it is.
    ''' Otherwise the selection moves one map position down, unless it is at LastRowIndex, using the
    ''' same column-span rule as GotoCell_Up. The Finally block reports the selection change on
    ''' every path.
    ''' </summary>
    Friend Overridable Sub GotoCell_Down()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1) Then
                If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then Me.VScrollBar1.Value += 1
                Exit Sub
            End If
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
            With Me.RangeSelected
                If .RowIndex < Me.LastRowIndex Then
                    .RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(.RowIndex) + 1)
                    If .RowIndex < 6 Then
                        .ColumnIndex = Me.ColIndex_STT : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                End If
            End With
            Me.RangeSelected.Rectangle = Me.GetRectangle(Me.RangeSelected)
            ' Scrolls by one when the new cell's bottom reaches the picture's height and the bar
            ' can still move. Otherwise only the selection frame is redrawn at the new place.
            If Me.RangeSelected.Bottom >= Me.Pic_Main.Height AndAlso Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then
                Me.VScrollBar1.Value += 1
            Else
                With Me.RangeSelected
                    .Rectangle = Me.GetRectangle(Me.RangeSelected)
                End With
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
            End If
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Down", "", Nothing)
        Finally
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    ''' <summary>
    ''' Jumps to the first column in HScrollMap, keeps the row, and resets the horizontal bar to 0
    ''' inside its lock before redrawing.
    ''' </summary>
    Friend Overridable Sub GotoCell_FirstColumn()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.StartColumn = Me.SheetView.HScrollMap(0)
            Me.RangeSelected.ColumnIndex = Me.StartColumn
            Me.RangeSelected.RowCount = 1
            Me.RangeSelected.ColumnCount = 1
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = 0 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn", "", Nothing)
        Finally
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    ''' <summary>
    ''' The view starts three map positions before the last column, as GotoCell_End does, while the
    ''' selection goes to the last map column.
    ''' </summary>
    Friend Overridable Sub GotoCell_LastColumn()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 1)
            Me.RangeSelected.RowCount = 1
            Me.RangeSelected.ColumnCount = 1
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = Me.SheetView.HScrollMapIndexes(Me.StartColumn) : Me.Lock_HScrollBar1_ValueChanged = False
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastColumn", "", Nothing)
        Finally
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    ''' <summary>
    ''' Turns a mouse point into a one-cell range using SheetView's row lookup by Y and column
    ''' lookup by X, passing Moving through. On a TH row the range always spans STT to TongCuoc,
    ''' whatever column was hit. A point outside any row leaves RowIndex negative and Nhom empty,
    ''' and the column still comes from X.
    ''' </summary>
    Friend Overridable Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        Dim rg As New Range(-1, -1, 1, 1)
        rg.RowIndex = Me.SheetView.GetRowIndexFromY(p.Y, Moving)
        Dim Nhom As String = ""
        If rg.RowIndex >= 0 Then Nhom = Me.DataRow(rg.RowIndex)("Nhom")
        If Nhom = "TH" Then
            'TieuDe
            rg.ColumnIndex = Me.ColIndex_STT : rg.ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
        ElseIf Nhom = "CH" Then
            rg.ColumnIndex = Me.SheetView.GetColumnIndexFromX(p.X, Moving)
        Else
            rg.ColumnIndex = Me.SheetView.GetColumnIndexFromX(p.X, Moving)
        End If
        rg.Rectangle = Me.GetRectangle(rg)
        Return rg
    End Function

    ''' <summary>
    ''' Returns the smallest range that covers both ranges. If either range fails RangeOK, the other
    ''' one is returned as it is. For example, rows 5 to 6 with columns 2 to 3, joined with row 8
    ''' column 1, gives Range(5, 1, 4, 3): rows 5 to 8 and columns 1 to 3.
    ''' </summary>
    Friend Overridable Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        If Not R1.RangeOK Then
            Return R2
        ElseIf Not R2.RangeOK Then
            Return R1
        Else
            Dim minRow As Integer = System.Math.Min(R1.RowIndex, R2.RowIndex)
            Dim maxRow As Integer = System.Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
            Dim minCol As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
            Dim maxCol As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
            Dim rg As New Range(minRow, minCol, maxRow - minRow + 1, maxCol - minCol + 1)
            rg.Rectangle = Me.GetRectangle(rg)
            Return rg
        End If
    End Function

    ''' <summary>
    ''' Builds the pixel rectangle from SheetView's edges: from the left of the first column to the
    ''' right of the last, and from the top of the first row to the bottom of the last. A missing or
    ''' invalid range returns Nothing, which for a Rectangle is the empty rectangle at 0,0.
    ''' </summary>
    Friend Overridable Function GetRectangle(ByVal Range As Range) As Rectangle
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing
        Dim l As Integer = Me.SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim r As Integer = Me.SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim t As Integer = Me.SheetView.RowTop(Range.RowIndex, -1)
        Dim b As Integer = Me.SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(l, t, r - l, b - t)
    End Function

    ''' <summary>
    ''' Rebuilds VScrollMap from all rows in RowIndex order and HScrollMap from ColWidths. Each
    ''' bar's Maximum is set to the map length minus one, so every bar value is an index into its
    ''' map. With fewer than two entries the bar is reset to 0, given a maximum of 1, and disabled.
    ''' All changes happen inside the Lock_ flags because _Draw calls this method, and an unlocked
    ''' change would make the handler call Draw again.
    ''' </summary>
    Friend Overridable Sub RefreshScrollMap()
        Try
            If Me.VScrollBar1 Is Nothing Then Exit Sub
            If Me.HScrollBar1 Is Nothing Then Exit Sub
            If Me.RowCount <= 0 Then Exit Sub
            Dim rows() As DataRow = Me._Data.Select("", "RowIndex")
            Me.SheetView.MakeVScrollMap(rows)

            Me.Lock_VScrollBar1_ValueChanged = True
            If Me.SheetView.VScrollMapLength < 2 Then
                Me.VScrollBar1.Value = 0 : Me.VScrollBar1.Maximum = 1 : Me.VScrollBar1.Enabled = False
            Else
                If Me.VScrollBar1.Maximum <> Me.SheetView.VScrollMapLength - 1 Then Me.VScrollBar1.Maximum = Me.SheetView.VScrollMapLength - 1
                If Not Me.VScrollBar1.Enabled Then Me.VScrollBar1.Enabled = True
            End If
            Me.Lock_VScrollBar1_ValueChanged = False

            Me.SheetView.MakeHScrollMap(Me.ColWidths)
            Me.Lock_HScrollBar1_ValueChanged = True
            If Me.SheetView.HScrollMapLength < 2 Then
                Me.HScrollBar1.Value = 0 : Me.HScrollBar1.Maximum = 1 : Me.HScrollBar1.Enabled = False
            Else
                If Me.HScrollBar1.Maximum <> Me.SheetView.HScrollMapLength - 1 Then Me.HScrollBar1.Maximum = Me.SheetView.HScrollMapLength - 1
                If Not Me.HScrollBar1.Enabled Then Me.HScrollBar1.Enabled = True
            End If
            Me.Lock_HScrollBar1_ValueChanged = False

            ' SetColumns runs again so SheetView's column positions match the current StartColumn
            ' and row header width.
            Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHNC.RefreshScrollMap", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads through FillData, then recalculates, redraws and reports the selection, in that
    ''' order, so the picture shows the calculated values.
    ''' </summary>
    Friend Overridable Sub RefreshMe()
        Me.FillData()
        Me.CalcAll() : Me.Draw() : Me.DoRangeSelectionChanged()
    End Sub

    ''' <summary>
    ''' With IsHide, sets Height on every data row: a VT row with a non-zero TongCuoc stays visible
    ''' (0), and one with a zero or blank TongCuoc is hidden (-1). Rows of other groups are not
    ''' checked and reuse the result of the last VT row before them; if there is none, they are
    ''' hidden. Without IsHide, every hidden data row is shown again. Both paths renumber through
    ''' ResetSTT and do not redraw.
    ''' </summary>
    Friend Overridable Function ShowHideVatTuKhongTinhCuoc(ByVal IsHide As Boolean) As Boolean
        Try
            If Me._Data Is Nothing Then Return False
            Dim rows As DataRow()
            Dim cuochehe As Double, s As String
            If IsHide Then
                rows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If rows Is Nothing Then Return False
                If rows.Length = 0 Then Return False
                For Each r As DataRow In rows
                    If BrameNix.Converts.ToStr(r("Nhom"), "") = "VT" Then
                        cuochehe = 0
                        s = BrameNix.Converts.ToStr(r(Me.ColIndex_TongCuoc), "")
                        If s <> "" Then
                            ' A TongCuoc value written over several columns carries an sp_iCell
                            ' suffix, so only the text before it is read. For example, "1200"
                            ' followed by sp_iCell and "3" gives 1200.
                            s = Split(s, BrameNix.ConstDefinition.sp_iCell)(0)
                            cuochehe = BrameNix.Converts.ToDbl(s, 0)
                        End If
                    End If
                    r("Height") = IIf(cuochehe <> 0, 0, -1)
                Next
            Else
                rows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height=-1)", "RowIndex")
                If rows Is Nothing Then Return False
                If rows.Length = 0 Then Return False
                For Each r As DataRow In rows
                    r("Height") = 0
                Next
            End If

            rows = Nothing
            Me._Data.AcceptChanges()
            Me.ResetSTT()

            Return True
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.ShowHideVatTuKoTinhCuoc", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Raises the selection event with a size text such as "1R x 3C", the selected DataRow and the
    ''' range. It then decides whether cb_Focus is shown, and the Finally block applies that
    ''' decision from vi. Each early exit below leaves vi False, so the combo ends hidden.
    ''' </summary>
    Friend Overridable Sub DoRangeSelectionChanged()
        RaiseRangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
        'Combobox
        Dim vi As Boolean = False
        Try
            ' The combo is offered only on the goods group, transport mode and terrain columns
            ' (on the river sheet: goods class and river type). It is hidden everywhere else.
            If Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_NhomHang) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_HinhThucVC) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_DiaHinh) _
                And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_BacHang) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_LoaiSong) Then
                If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                Exit Sub
            End If

            ' Header rows 0 to 4 never get the combo.
            If Me.RangeSelected.RowIndex < 5 Then Exit Sub
            Dim r As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
            If r Is Nothing Then Exit Sub

            If Me.RangeSelected.ColumnIndex = Me.ColIndex_NhomHang OrElse Me.RangeSelected.ColumnIndex = Me.ColIndex_BacHang Then
                ' NhomHang and BacHang are offered only when the row's STT reads as a positive
                ' number. This matches IsReadOnlyCell, which locks those columns on rows with an
                ' empty STT.
                If MiraLio.Converts.GetCellValue(r, Me.ColIndex_STT, 0, True) <= 0 Then
                    If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                    Exit Sub
                End If
            End If

            vi = True

            ' The lock keeps the combo's SelectedIndexChanged handler from reacting while the
            ' items and Text are refilled.
            Me.Lock_cb_Focus_SelectedIndexChanged = True
            With Me.cb_Focus
                .Items.Clear()
                Select Case Me.RangeSelected.ColumnIndex
                    Case Me.ColIndex_NhomHang : .Items.AddRange(Me.NhomHangsArr)
                    Case Me.ColIndex_HinhThucVC : .Items.AddRange(Me.HinhThucVCsArr)
                    Case Me.ColIndex_DiaHinh : .Items.AddRange(Me.DiaHinhsArr)
                    Case Me.ColIndex_BacHang : .Items.AddRange(Me.BacHangsArr)
                    Case Me.ColIndex_LoaiSong : .Items.AddRange(Me.LoaiSongsArr)
                End Select
                .Text = MiraLio.Converts.GetCellValue(r, Me.RangeSelected.ColumnIndex, "", False)
                .Location = Me.RangeSelected.Location
                Dim W As Integer = Me.RangeSelected.Width
                ' The width is at least the measured width of "Gánh vác bộ" plus 15, so a transport
                ' choice fits even in a narrow column.
                If Me.gr IsNot Nothing Then W = Math.Max(W, Me.gr.MeasureString("Gánh vác bộ", .Font, 100).Width + 15)
                .Size = New Size(W, Me.RangeSelected.Height)
            End With
            Me.Lock_cb_Focus_SelectedIndexChanged = False
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "cCuocTCSheet.DoRangeSelectionChanged", "", Nothing)
        Finally
            If Me.cb_Focus IsNot Nothing Then Me.cb_Focus.Visible = vi
        End Try
    End Sub

    ''' <summary>
    ''' Numbers the visible VT rows 1, 2, 3 and so on in RowIndex order. Rows of other groups, and
    ''' hidden rows (Height -1), keep their STT. For example, visible VT rows at RowIndex 6, 9 and
    ''' 12, with a hidden VT row at 8, get 1, 2 and 3.
    ''' </summary>
    Friend Overridable Sub ResetSTT()
        If Me._Data Is Nothing Then Exit Sub
        Dim rows() As DataRow = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
        If rows Is Nothing Then Exit Sub
        If rows.Length = 0 Then Exit Sub

        Dim i As Integer = 1
        For Each r As DataRow In rows
            If BrameNix.Converts.ToStr(r("Nhom"), "") = "VT" Then
                r("STT") = i
                i += 1
            End If
        Next
        rows = Nothing
        Me._Data.AcceptChanges()
    End Sub


        ''' <summary>
        ''' Rows 0 to 2 and row 4 are editable in every column, and row 3 only in ChiPhiKhac and
        ''' TongCuoc. From row 5, the goods, unit, source and ChiPhiKhac columns are editable only
        ''' when the row has an STT. The transport, distance and river columns are always editable,
        ''' and the rest are read-only. A missing selection, a negative row, or an exception during
        ''' the check makes the cell read-only.
        ''' </summary>
        Friend Overridable Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
            Try
                If Me.RangeSelected Is Nothing Then Return True
                If RowIndex < 0 Then Return True
                If RowIndex <= 2 Then Return False

                If RowIndex = 3 Then
                    If ColumnIndex = ColIndex_ChiPhiKhac Then Return False
                    If ColumnIndex = ColIndex_TongCuoc Then Return False
                    Return True
                End If

                If RowIndex = 4 Then Return False

                Select Case ColumnIndex
                    Case ColIndex_NhomHang, ColIndex_HSQuyDoiDonVi, ColIndex_NguonMua, ColIndex_ChiPhiKhac, ColIndex_BacHang, ColIndex_KLDonVi
                        Return (BrameNix.Converts.ToStr(Me.DataRow(RowIndex).Item("STT"), "") = "")
                    Case ColIndex_HinhThucVC, ColIndex_HSHinhThucVC, ColIndex_CuLy, ColIndex_LoaiSong, ColIndex_HSLoaiSong
                        Return False
                    Case Else
                        Return True
                End Select
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.IsReadOnlyCell")
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Chuyển dữ liệu nhập từ TextBox sang dữ liệu đưa vào phần tử dữ liệu
        ''' </summary>
        ''' <param name="txt">TextBox</param>
        ''' <param name="Range">Vùng dẽ (Ô hiện hành)</param>
        ''' <returns>Giá trị chuyển đổi</returns>
        ''' <remarks></remarks>
        Friend Overridable Function GetCellValueFromText(ByVal txt As String, ByVal Range As Range) As Object
            ' Rows 0 to 2 and row 4 return the text unchanged. Row 3 does too, except TongCuoc,
            ' which becomes a Double through FormatedNumberToDbl with fallback 0. From row 5, the
            ' numeric columns return 0 for empty text and a parsed Double otherwise; this includes
            ' CuLyQuyDoi and TongCuLy, which BeginEdit does not tag as Number. Other columns
            ' return the text.
            If (Range Is Nothing) Then Return Nothing
            If (Range.RowIndex < 0) Then Return Nothing

            If Range.RowIndex <= 2 Then
                Return txt
            ElseIf Range.RowIndex = 3 Then
                If Range.ColumnIndex = ColIndex_TongCuoc Then
                    Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
                Else
                    Return txt
                End If
            ElseIf Range.RowIndex <= 4 Then
                Return txt
            Else
                Select Case Range.ColumnIndex
                    Case ColIndex_HSQuyDoiDonVi, ColIndex_HSHinhThucVC, ColIndex_CuLy, ColIndex_GiaCuoc, ColIndex_ChiPhiKhac, ColIndex_KLDonVi, ColIndex_HSLoaiSong, ColIndex_CuLyQuyDoi, ColIndex_TongCuLy
                        If txt = "" Then
                            Return 0
                        Else
                            Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
                        End If
                    Case Else
                        Return txt
                End Select
            End If
        End Function


    ''' <summary>
    ''' Looks up the DataRow and hands it to the DataRow overload, which ignores a missing row.
    ''' </summary>
    Friend Overridable Sub ClearCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
        Dim DR As DataRow = DataRow(RowIndex)
        ClearCell(DR, ColumnIndex)
    End Sub

    ''' <summary>
    ''' What clearing means depends on Nhom. TH rows blank only the Value inside the Range
    ''' serialized in STT and keep the rest of it. LU rows clear only ChiPhiKhac, set to "", and
    ''' TongCuoc, reset to a zero value; their other columns are left as they are. CH rows and data
    ''' rows get "" in the column.
    ''' </summary>
    Friend Overridable Sub ClearCell(ByRef DR As DataRow, ByVal ColumnIndex As Integer)
        If DR Is Nothing Then Exit Sub
        If ColumnIndex < 0 Then Exit Sub
        Dim cValue As String
        Dim TmpRange As Range = New Range(-1, -1, 0, 0)
        Dim NhomHang As String = DR.Item("Nhom")

        Select Case NhomHang
            Case "TH"
                cValue = DR.Item("STT")
                TmpRange.FromStr(1, 1, cValue)
                TmpRange.Value = ""
                DR.Item("STT") = TmpRange.ToStrX
            Case "LU"
                If ColumnIndex = ColIndex_ChiPhiKhac Then
                    DR.Item(ColumnIndex) = ""
                ElseIf ColumnIndex = ColIndex_TongCuoc Then
                    ' This choice depends on the row being cleared, DR. Row 4 is reset to "0%",
                    ' and other rows to "0".
                    If BrameNix.Converts.ToDbl(DR.Item("RowIndex")) = 4 Then
                        DR.Item(ColumnIndex) = "0%"
                    Else

                        DR.Item(ColumnIndex) = "0"
                    End If
                End If
            Case "CH"
                DR.Item(ColumnIndex) = ""

            Case Else
                DR.Item(ColumnIndex) = ""
        End Select
    End Sub


    ''' <summary>
    ''' The bar value is a position in VScrollMap, so StartRow becomes the row at that position.
    ''' Value 10 starts the view at VScrollMap(10), which need not be row 10. Changes made inside
    ''' the lock are ignored here, as are changes before the sheet has loaded.
    ''' </summary>
    Friend Overridable Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        If Me.Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            If Not Me.MeLoadOK Then Exit Sub
            Me.StartRow = Me.SheetView.VScrollMap(Me.VScrollBar1.Value)
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the vertical handler but for columns through HScrollMap. MeLoadOK is tested before
    ''' the lock here.
    ''' </summary>
    Friend Overridable Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        If Not Me.MeLoadOK Then Exit Sub
        If Me.Lock_HScrollBar1_ValueChanged Then Exit Sub
        Try
            Me.StartColumn = Me.SheetView.HScrollMap(Me.HScrollBar1.Value)
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHNC.HScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

End Class
End Namespace
