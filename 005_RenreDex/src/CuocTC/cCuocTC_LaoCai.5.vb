' Draws and edits one grid sheet held in the DataTable _Data. It paints onto a bitmap that is then
' shown in Pic_Main. _Draw sets fixed column widths and paints the headers, then calls
' Draw_TieuDeBang, Draw_LU, Draw_TieuDeCot and DrawData in that order, each moving the shared top
' coordinate T down, and repeats the pass when the row-header width must change to fit the last
' visible row number. Editing runs BeginEdit, which fills txt_Focus and places it over
' RangeSelected, then EndEdit, which turns the text into a cell value through
' GetCellValueFromText, recalculates and redraws. Rows 0 to 4 follow their own read-only,
' alignment and value rules, and other rows are told apart by their Nhom code. EndEdit, Cut, Paste
' and ClearSelection each store a before and an after clone of _Data in _UnRedo.
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports MiraLio.DrawStatic
Imports RenreDex.ThuVien_Gia

Imports System.Drawing
Imports MiraLio
Imports MiraLio.Converts
Imports MiraLio.mFonts
Imports MiraLio.Interfaces
Imports MiraLio.EtaDataTable
Imports MiraLio.mStringFormats
Imports MiraLio.WelroVan
Imports MiraLio.ResponseConst
Imports MiraLio.xlsEnums.xlsBorderLineStyle
Imports MiraLio.EtaUnReDo
Imports RenreDex.CuocTC


Namespace CuocTC
    Partial Public Class cCuocTC_LaoCai
        Inherits cCuocTCSheet
        Implements iSoltaVex

        ''' <summary>
        ''' Graphics that _Draw created over its own bitmap. It is kept only so the next _Draw can
        ''' dispose it, and it stays Nothing when the caller supplies the Graphics.
        ''' </summary>
        Private _OwnedGr As Graphics



        ''' <summary>
        ''' T is the top pixel of the next row. DrawDataRow moves it down, so after the loop it
        ''' marks the bottom of the last drawn row, where the closing line is drawn.
        ''' </summary>
        Friend Overrides Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
            Dim drs() As DataRow
            Dim iRow As Integer
            Dim numRecs As Integer
            If RowCount <= 0 Then Exit Sub

            ' Only rows from the scroll position StartRow onward are taken, sorted by RowIndex,
            ' and rows of group TH, LU and CH are left out of this pass.
            drs = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            If drs Is Nothing Then Exit Sub
            If drs.Length = 0 Then Exit Sub

            Dim R As Integer = Me.RowHeaderWidth

            numRecs = drs.Length
            For iRow = 0 To numRecs - 1
                Me.DrawDataRow(gr, drs(iRow), T)
                ' The row that reaches or crosses the picture bottom is still counted, so
                ' ViewDataRowCount includes a partly visible last row. Example: with height 300,
                ' 20-pixel rows and T at 250, the third row takes T from 290 to 310, so the loop
                ' stops with a count of 3.
                If T >= Me.Pic_Main.Height Then
                    ViewDataRowCount = iRow + 1
                    Exit For
                Else
                    ViewDataRowCount = iRow + 1
                End If
            Next iRow
            gr.DrawLine(Pens.Black, RowHeaderWidth, T, Me.GridRec.Right, T)
        End Sub
        ''' <summary>
        ''' Draws through the gr field, not a parameter, so it depends on _Draw having assigned gr
        ''' first.
        ''' </summary>
        Friend Overrides Sub DrawHeaders()
            Dim Rec As New Rectangle(0, 0, Me.PicSize.Width, ColumnHeaderHeight)
            Using HeaderBrush As New SolidBrush(Me.HeaderBackColor)
                gr.FillRectangle(HeaderBrush, Rec)
                gr.DrawRectangle(Me.HeaderGridPen, Rec)

                Rec = New Rectangle(0, 0, Me.RowHeaderWidth, PicSize.Height)
                gr.FillRectangle(HeaderBrush, Rec)
                gr.DrawRectangle(Me.HeaderGridPen, Rec)
            End Using

            ' Separates the top-left corner cell from the row-header strip below it, at the height
            ' of the header band.
            gr.DrawLine(Me.HeaderGridPen, 1, ColumnHeaderHeight, Me.RowHeaderWidth - 1, ColumnHeaderHeight)
        End Sub
        Friend Overrides Function _Draw(Optional ByRef igr As Graphics = Nothing, Optional ByVal isPrintPreview As Boolean = False) As Boolean
            If StartUpOK = False Then Return False
            Try

                ' There are 23 widths, and entries 0 and 17 to 22 are zero. The header loop below
                ' skips zero-width columns, so those columns get no header.
                ColWidths = New Integer() {0, 35, 60, 200, 37, 48, 60, 90, 45, 55, 55, 55, 42, 42, 55, 55, 55, 0, 0, 0, 0, 0, 0}
                If Me.Pic_Main Is Nothing Then Return False

                Me.PicSize = Me.Pic_Main.Size
                ' The picture must be at least one pixel wide and taller than the column header
                ' band, or nothing is drawn.
                If Me.PicSize.Width < 1 Or Me.PicSize.Height <= Me.ColumnHeaderHeight Then Return False
                If _OwnedGr IsNot Nothing Then
                    _OwnedGr.Dispose()
                    _OwnedGr = Nothing
                End If
                ' A bitmap still shown in Pic_Main is not disposed here. It is disposed after the
                ' new image replaces it at the end of the pass.
                If Me.bmp IsNot Nothing AndAlso Me.bmp IsNot Me.Pic_Main.Image Then Me.bmp.Dispose()
                Me.bmp = New Bitmap(Me.Pic_Main.Width, Me.Pic_Main.Height)
                ' With a caller-supplied Graphics, drawing goes to that surface, yet a new bitmap
                ' is still made and later assigned to Pic_Main.
                If igr Is Nothing Then
                    Me.gr = Graphics.FromImage(bmp)
                    _OwnedGr = Me.gr
                Else
                    Me.gr = igr
                End If
                Dim T, sumW As Integer
                Dim Rec As Rectangle
' Re-entry point. Whenever the row-header width changes below, the whole sheet is cleared and
' painted again with the new width.
testRowHeight:
                gr.Clear(Color.White)
                Me.SheetView.RowClear()
                gr.TextContrast = 10


                ' The grid width is the right edge of the ColIndex_MoreInfo column, counted from
                ' StartColumn, less the row-header strip.
                Me.GridRec = New Rectangle(Me.GridRec.X, Me.GridRec.Y, Zendaria.WelroVan.GridFunctions.ColumnRight(Me.ColIndex_MoreInfo, Me.ColWidths, Me.RowHeaderWidth, StartColumn) - Me.RowHeaderWidth, Me.GridRec.Height)
                ' sumW restarts at the right edge of the row header on each pass, because the
                ' header-label loop below adds column widths to it.
                sumW = Me.RowHeaderWidth
                Me.GridRec = New Rectangle(Me.RowHeaderWidth, T, Me.GridRec.Width, 333)

                Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, StartColumn)

                Me.DrawHeaders()
                ' T starts just below the column header band. Each of the four Draw calls draws
                ' under what the previous one drew.
                T = ColumnHeaderHeight
                If Me._Data Is Nothing Then Return False

                Me.Draw_TieuDeBang(gr, T)
                Me.Draw_LU(gr, T)
                Me.Draw_TieuDeCot(gr, T)
                Me.DrawData(gr, T)


                Dim i As Integer
                ' i is the index of the last visible row, and the header width follows the digit
                ' count of i + 1: under 1000 gives 27 pixels, and each further digit adds about 7,
                ' up to 54 below ten million. Beyond that the width is left as it is. Example:
                ' StartRow 995 with 10 visible rows gives i = 1004 and i + 1 = 1005, so the width
                ' is 34. If it was 27, the new width is set, copied to SheetView, and the pass
                ' repeats.
                i = Me.StartRow + Me.ViewDataRowCount - 1
                If i + 1 < 1000 Then
                    If RowHeaderWidth <> 27 Then
                        RowHeaderWidth = 27
                        SheetView.RowHeaderWidth = RowHeaderWidth
                        GoTo testRowHeight
                    End If
                ElseIf i + 1 < 10000 Then
                    If RowHeaderWidth <> 34 Then
                        RowHeaderWidth = 34
                        SheetView.RowHeaderWidth = RowHeaderWidth
                        GoTo testRowHeight
                    End If
                ElseIf i + 1 < 100000 Then
                    If RowHeaderWidth <> 40 Then
                        RowHeaderWidth = 40
                        SheetView.RowHeaderWidth = RowHeaderWidth
                        GoTo testRowHeight
                    End If
                ElseIf i + 1 < 1000000 Then
                    If RowHeaderWidth <> 47 Then
                        RowHeaderWidth = 47
                        SheetView.RowHeaderWidth = RowHeaderWidth
                        GoTo testRowHeight
                    End If
                ElseIf i + 1 < 10000000 Then
                    If RowHeaderWidth <> 54 Then
                        RowHeaderWidth = 54
                        SheetView.RowHeaderWidth = RowHeaderWidth
                        GoTo testRowHeight
                    End If
                End If

                ' Closes the grid under the last drawn content.
                gr.DrawLine(GridPen, Me.GridRec.Left + 1, T, GridRec.Right, T)

                Dim C As Integer
                ' sumW becomes the right edge of column C. A separator is drawn there, and the
                ' label mMath.ABCHex(C) is centred in the header cell. LastVisibleColumn ends as
                ' the last column with a width, and LastViewColumn ends as the last one whose
                ' right edge lies inside the bitmap.
                For C = 0 To ColWidths.Length - 1
                    If C >= StartColumn AndAlso ColWidths(C) > 0 Then
                        sumW += MyBase.ColWidth(C)


                        gr.DrawLine(Me.HeaderGridPen, sumW, 1, sumW, ColumnHeaderHeight - 1)

                        Rec = New Rectangle(sumW - MyBase.ColWidth(C), 0, MyBase.ColWidth(C), ColumnHeaderHeight)
                        gr.DrawString(mMath.ABCHex(C), HeaderFont, Brushes.Black, Rec, StrFormatMiddleCenter)
                        LastVisibleColumn = C
                        If sumW < bmp.Width Then
                            LastViewColumn = C
                        End If
                    End If
                Next
                ' The new bitmap is shown first, and only then is the old image disposed, unless
                ' both are the same object.
                Dim oldImage As Image = Pic_Main.Image
                Pic_Main.Image = bmp
                If oldImage IsNot Nothing AndAlso oldImage IsNot bmp Then oldImage.Dispose()
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "GridGiaVL.Draw", "", Nothing)
                Return False
            Finally
                ' Finally also runs on the Return statements inside Try, including after errors.
                ' So the selection outline, the editor and combo positions, and the scroll map are
                ' refreshed after every draw attempt past the StartUpOK check.
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, Me.gr, Me.RangeSelected, Me.StartRow, True, True)
                If RangeSelected IsNot Nothing Then
                    ' The text editor follows the selection only while editing, and the combo only
                    ' while it is visible.
                    If _IsEditing AndAlso Me.txt_Focus IsNot Nothing Then
                        Me.txt_Focus.Location = RangeSelected.Location
                        Me.txt_Focus.Size = RangeSelected.Size
                    End If
                    If Me.cb_Focus IsNot Nothing AndAlso cb_Focus.Visible Then
                        cb_Focus.Location = RangeSelected.Location
                        cb_Focus.Size = RangeSelected.Size
                    End If
                End If
                RefreshScrollMap()
            End Try
        End Function

        ''' <summary>
        ''' Fills a red 6-pixel marker in the top-right corner of the cell, or the bottom-right
        ''' corner when AtTop is False. FillClosedCurve with tension 0.5 passes through the three
        ''' points, so the edges bow slightly instead of being straight.
        ''' </summary>
        Private Function DrawCommentConner(ByRef gr As Graphics, ByVal CellRec As Rectangle, Optional ByVal AtTop As Boolean = True) As Boolean
            Dim Pnt1, Pnt2, Pnt3 As Point
            Pnt1 = New Point(CellRec.Right - 6, CellRec.Top)
            Pnt2 = New Point(CellRec.Right, CellRec.Top + 6)
            Pnt3 = New Point(CellRec.Right, CellRec.Top)
            If AtTop = False Then
                Pnt1 = New Point(CellRec.Right, CellRec.Bottom - 6)
                Pnt2 = New Point(CellRec.Right, CellRec.Bottom)
                Pnt3 = New Point(CellRec.Right - 6, CellRec.Bottom)
            End If
            Dim Pnts() As Point = {Pnt1, Pnt2, Pnt3}
            gr.FillClosedCurve(Brushes.Red, Pnts, Drawing2D.FillMode.Winding, 0.5)
        End Function
        Public Overrides ReadOnly Property IsEditing() As Boolean
            Get
                Return _IsEditing
            End Get
        End Property
        ''' <summary>
        ''' Rows 0 to 2 and row 4 are fully editable. In row 3 only ChiPhiKhac and TongCuoc are
        ''' editable. In data rows, CuLy, HSDoDoc, HSKhuVuc and ChiPhiKhac are always editable, and
        ''' KLDonVi and NhomHang only while STT is filled. With no selection, or on an error, a cell
        ''' counts as read-only.
        ''' </summary>
        Friend Overrides Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
            Try
                If RangeSelected Is Nothing Then Return True
                ' A negative row index also counts as read-only, before any row band is checked.
                If RowIndex < 0 Then Return True
                If RowIndex <= 2 Then Return False
                If RowIndex = 3 Then
                    If ColumnIndex = ColIndex_ChiPhiKhac Then Return False
                    If ColumnIndex = ColIndex_TongCuoc Then Return False
                    Return True
                End If
                If RowIndex = 4 Then Return False

                Dim Lvl As String
                Select Case ColumnIndex

                    Case ColIndex_KLDonVi, ColIndex_NhomHang
                        Lvl = BrameNix.Converts.ToStr(DataRow(RowIndex)("STT"), "")
                        Return Lvl = ""
                    Case ColIndex_CuLy, ColIndex_HSDoDoc, ColIndex_HSKhuVuc, ColIndex_ChiPhiKhac
                        Return False
                    Case Else
                        Return True
                End Select
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.IsReadOnlyCell", "", Nothing)
                Return True
            End Try
        End Function

        Friend Overrides Function BeginEdit(Optional ByVal EmptyCellValue As Boolean = False) As Boolean
            Try
                ' Editing starts only for a selected cell with non-negative indices that is
                ' neither locked nor read-only. It returns True only after the editor is placed
                ' and _IsEditing is set.
                If RangeSelected Is Nothing Then Return False
                If (RangeSelected.RowIndex < 0) Then Return False
                If (RangeSelected.ColumnIndex < 0) Then Return False
                If (Me.RangeSelected.Lock) Then Return False
                If (Me.IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex)) Then Return False

                Dim DR As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                If DR Is Nothing Then Return False

                Dim TempStr, Tag As String
                Dim aRange As New Range(-1, -1, 0, 0)

                Dim Nhom As String = BrameNix.Converts.ToStr(DR("Nhom"), "")
                ' Every editor property is reset first, so nothing from the previous edit carries
                ' over.
                With Me.txt_Focus
                    .BackColor = Color.White
                    .Font = BaseFonts_Base
                    .Text = ""
                    .Tag = ""

                    Select Case RangeSelected.ColumnIndex
                        ' Only the numeric columns below row 4 get the "Number" tag. Header rows
                        ' keep an empty tag.
                        Case ColIndex_HSDoDoc, ColIndex_HSKhuVuc, ColIndex_KLDonVi, ColIndex_CuLy, ColIndex_ChiPhiKhac
                            If RangeSelected.RowIndex > 4 Then
                                .Tag = "Number"
                            End If
                    End Select

                    If EmptyCellValue = False Then
                        ' TH rows keep their text and its format encoded in STT. FromStr parses
                        ' that string, so the editor shows the stored value with its own alignment
                        ' and font.
                        If (Nhom = "TH") Then
                            Tag = BrameNix.Converts.ToStr(DR("STT"), "")
                            aRange.FromStr(1, 1, Tag)
                            TempStr = aRange.Value
                            .Text = TempStr
                            .TextAlign = aRange.Alignment
                            .Font = aRange.Font
                        ElseIf Nhom = "LU" Then
                            Tag = BrameNix.Converts.ToStr(DR(RangeSelected.ColumnIndex), "")
                            If (Me.RangeSelected.ColumnIndex = Me.ColIndex_ChiPhiKhac) Then
                                .Text = Tag
                                .TextAlign = aRange.Right
                                .Font = CellFont
                            ElseIf (Me.RangeSelected.ColumnIndex = Me.ColIndex_TongCuoc) Then
                                ' In LU rows, TongCuoc rows 3 and 5 show the number with "."
                                ' replaced by Derchar. Row 4 shows a percent: a stored "0.5"
                                ' becomes "50%", and a stored "50%" is shown unchanged.
                                Select Case Me.RangeSelected.RowIndex
                                    Case 3
                                        Tag = BrameNix.Converts.ToDbl(Tag, 0)
                                        Tag = Tag.Replace(".", Derchar)
                                        .Text = Tag
                                    Case 4
                                        If Tag.EndsWith("%") = False Then
                                            Tag = 100 * BrameNix.Converts.ToDbl(Tag, 0) & "%"
                                        End If
                                        .Text = Tag
                                    Case 5
                                        Tag = BrameNix.Converts.ToDbl(Tag, 0)
                                        Tag = Tag.Replace(".", Derchar)
                                        .Text = Tag
                                End Select
                                .TextAlign = aRange.Right
                                .Font = CellFont
                                .BackColor = AppMain.EnableCellColor
                            End If
                        ElseIf Nhom = "CH" Then
                            ' CH rows read the encoded string from the selected column itself, not
                            ' from STT, and show it centred and bold.
                            Tag = BrameNix.Converts.ToStr(DR(RangeSelected.ColumnIndex), "")
                            aRange.FromStr(1, 1, Tag)
                            TempStr = aRange.Value
                            .Text = TempStr
                            .TextAlign = HorizontalAlignment.Center
                            .Font = BaseFonts_11Bold
                            .BackColor = AppMain.ColumnTitleBackColor
                        Else
                            .BackColor = Me.RangeSelected.BackColor
                            .ForeColor = Color.Black
                            If EmptyCellValue = False Then
                                TempStr = BrameNix.Converts.ToStr(Me.DataRow(Me.RangeSelected.RowIndex)(Me.RangeSelected.ColumnIndex), "")
                                If TempStr Is Nothing Then TempStr = ""
                                If RangeSelected.ColumnIndex = ColIndex_KLDonVi OrElse RangeSelected.ColumnIndex = ColIndex_CuLy _
                                OrElse RangeSelected.ColumnIndex = ColIndex_HSDoDoc OrElse RangeSelected.ColumnIndex = ColIndex_HSKhuVuc _
                                OrElse RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                                    ' Numeric cells are normalised through ToDbl, so empty or
                                    ' non-numeric text becomes "0". Then "." is replaced by
                                    ' AppMain.Derchar, so "2.5" shows as "2,5" when Derchar is a
                                    ' comma.
                                    TempStr = BrameNix.Converts.ToStr(BrameNix.Converts.ToDbl(TempStr, 0), "")
                                    TempStr = TempStr.Replace(".", AppMain.Derchar)
                                End If
                                .Text = TempStr
                            End If
                        End If
                    End If

                    .Left = Me.RangeSelected.Left + 1
                    .Top = Me.RangeSelected.Top + 1
                    ' The ChiPhiKhac editor in an LU row is widened. It starts at the left edge of
                    ' the TongCuoc column and takes the width SheetView gives for the span from
                    ' TongCuoc to ChiPhiKhac.
                    If Nhom = "LU" And Me.RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                        .Left = Me.SheetView.ColLeft(ColIndex_TongCuoc, -1)
                        .Width = Me.SheetView.ColsWidth(ColIndex_TongCuoc, ColIndex_ChiPhiKhac, 0)
                    Else
                        .Width = Me.RangeSelected.Width - 1
                    End If
                    .Height = Me.RangeSelected.Height - 1
                    ' Puts the caret after the existing text, so typing appends instead of
                    ' replacing.
                    If .Text <> "" Then
                        .SelectionStart = .Text.Length
                        .SelectionLength = 0
                    End If

                    ' EndEdit compares the final text with this value to detect an unchanged edit.
                    Me.BeginEditValue = .Text

                End With
                _IsEditing = True
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.BeginEdit", "", Nothing)
                Return False
            End Try
        End Function

        Friend Overrides Function CancelEdit() As Boolean
            ' The editor is moved left by more than its own width so it falls outside the visible
            ' area. It is not hidden, and no data changes.
            txt_Focus.Left = -txt_Focus.Width - 3
            _IsEditing = False
            txt_Focus.Text = ""
        End Function

        ''' <summary>
        ''' The value depends on the row band. Rows 0 to 2 and row 4 stay text. Row 3 is parsed as a
        ''' number only in TongCuoc. In data rows, the numeric columns become Doubles with "" giving
        ''' 0, and all other columns stay text.
        ''' </summary>
        Friend Overrides Function GetCellValueFromText(ByVal txt As String, ByVal Range As Range) As Object
            If Range Is Nothing Then Return Nothing
            If Range.RowIndex < 0 Then Return Nothing

            If Range.RowIndex <= 2 Then Return txt
            If Range.RowIndex = 3 Then
                If (Range.ColumnIndex = Me.ColIndex_TongCuoc) Then Return BrameNix.Converts.FormatedNumberToDbl(txt, 0) Else Return txt
            ElseIf Range.RowIndex <= 4 Then
                Return txt
            Else
                Select Case Range.ColumnIndex
                    Case ColIndex_KLDonVi, ColIndex_CuLy, ColIndex_HSDoDoc, ColIndex_HSKhuVuc, ColIndex_ChiPhiKhac
                        If txt = "" Then Return 0
                        Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
                    Case Else
                        Return txt
                End Select
            End If
        End Function
        Friend Overrides Function EndEdit() As Boolean
            ' The editor is moved away and the flag is cleared before any other work, so an
            ' exception further on leaves no edit open.
            If _IsEditing = False Then Return False
            Try
                txt_Focus.Left = -txt_Focus.Width - 3
                _IsEditing = False

                ' Unchanged text writes nothing and stores no undo entry. The Finally block below
                ' still runs.
                If Me.BeginEditValue = Me.txt_Focus.Text Then
                    Me.CancelEdit()
                    Return False
                End If
                Dim DR As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                If DR Is Nothing Then Return False

                Dim Tag As String

                Dim aRange As New Range(-1, -1, 0, 0)

                Dim v As Object = Me.GetCellValueFromText(Me.txt_Focus.Text, RangeSelected)

                Dim itm As cEtaUnReDoItem = Nothing
                ' The before snapshot is taken before DR is touched. It is stored together with
                ' the after snapshot only once CalcAll has run.
                itm = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data, ""), Nothing, Nothing)

                With DR
                    ' For rows 0 to 2, the new value is written into the encoded STT string
                    ' through aRange, which keeps the stored format. The selected column itself is
                    ' not written.
                    If Me.RangeSelected.RowIndex <= 2 Then
                        Tag = BrameNix.Converts.ToStr(.Item("STT"), "")
                        aRange.FromStr(1, 1, Tag)
                        aRange.Value = v
                        .Item("STT") = aRange.ToStrX
                    Else

                        Dim Nhom As String = CType(.Item("Nhom"), String)
                        If Nhom = "VT" Then
                        End If
                        ' For a selection wider than one column, the column count is appended
                        ' after sp_iCell. So "abc" over 3 columns is stored as "abc", then
                        ' sp_iCell, then "3".
                        If (Me.RangeSelected.ColumnCount > 1) Then
                            v = BrameNix.Converts.ToStr(v, "") & sp_iCell & Me.RangeSelected.ColumnCount
                        End If
                        .Item(RangeSelected.ColumnIndex) = v
                    End If
                End With
                ' The TongCuoc cells of rows 3, 4 and 5 are copied into LuongNCBocXep, ThueVAT and
                ' HSDieuChinhGiaCuoc before CalcAll, so the recalculation uses the new value.
                If Me.RangeSelected.ColumnIndex = Me.ColIndex_TongCuoc Then

                    Select Case Me.RangeSelected.RowIndex
                        Case 3
                            Me.LuongNCBocXep = BrameNix.Converts.ToDbl(v, 0)
                        Case 4
                            Me.ThueVAT = BrameNix.Converts.ToDbl(v, 0)
                        Case 5
                            Me.HSDieuChinhGiaCuoc = BrameNix.Converts.ToDbl(v, 0)
                    End Select

                End If


                ' The order is recalculate, then accept changes, then redraw, and the after
                ' snapshot below is taken from the recalculated table.
                Me.CalcAll()
                Me._Data.AcceptChanges()
                Draw(Nothing)

                Me._UnRedo.Store(itm, mDataTable.Clone(_Data, ""))
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.EndEdit", "", Nothing)
                Return False
            Finally
                ' Runs on every path past the first check, including the unchanged-text exit. It
                ' marks the document as changed and empties the editor.
                AppMain.DA.Changed = True
                txt_Focus.Text = ""
            End Try
        End Function

        Friend Overrides Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
            ' Rows 0 to 4 are aligned by row alone. Data rows are aligned by column.
            If RowIndex <= 2 Then Return HorizontalAlignment.Center
            If RowIndex = 3 Then Return HorizontalAlignment.Right
            If RowIndex = 4 Then Return HorizontalAlignment.Center
            Select Case ColumnIndex
                Case ColIndex_State, ColIndex_MSVT, ColIndex_TenVT, ColIndex_NhomHang, ColIndex_HinhThucVC
                    Return HorizontalAlignment.Left
                Case ColIndex_ChiPhiKhac, ColIndex_TongCuoc
                    Return HorizontalAlignment.Right
                Case Else
                    Return HorizontalAlignment.Center
            End Select
        End Function

        Public Overrides Sub Cut()
            Try
                ' Only the one cell that Copy takes is cut; any other selection stays as it is.
                If RangeSelected Is Nothing OrElse RangeSelected.RowIndex <> 1 OrElse RangeSelected.RowCount <> 1 OrElse RangeSelected.ColumnCount <> 1 Then Exit Sub
                ' The snapshot is taken before Copy and ClearSelection run, so the stored entry
                ' spans the whole cut.
                Dim itm As cEtaUnReDoItem = Nothing

                itm = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data, ""), Nothing, Nothing)
                Copy()
                ClearSelection()
                _UnRedo.Store(itm, mDataTable.Clone(_Data, ""))
            Catch ex As Exception
                mEEr.Report(ex, "cCuocOto_89.Cut", "", Nothing)
            End Try
        End Sub


        Public Overrides Sub Copy()
            Try
                ' Only a single-column selection in row 1 is copied, and the text comes from
                ' GetCellValue.
                If RangeSelected Is Nothing Then Exit Sub
                If RangeSelected.RowIndex <> 1 Then Exit Sub
                If RangeSelected.ColumnCount <> 1 Then Exit Sub

                Dim dr As DataRow = Me.DataRow(RangeSelected.RowIndex)
                If dr Is Nothing Then Exit Sub


                Dim v As String = GetCellValue(dr, RangeSelected.ColumnIndex, "", False)
                ' An empty cell clears the clipboard, so no older text is left behind to paste.
                If v = "" Then
                    Clipboard.Clear()
                Else
                    Clipboard.SetText(v)
                End If

            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.Copy", "", Nothing)
            End Try

        End Sub

        Public Overrides Sub Paste()
            Try
                ' Only row 1 with one selected column accepts a paste, and an empty clipboard
                ' leaves the cell untouched.
                If RangeSelected Is Nothing Then Exit Sub
                If RangeSelected.RowIndex <> 1 Then Exit Sub
                If RangeSelected.ColumnCount <> 1 Then Exit Sub
                Dim dr As DataRow = Me.DataRow(RangeSelected.RowIndex)
                If dr Is Nothing Then Exit Sub
                Dim v As String = BrameNix.Converts.ToStr(Clipboard.GetText, "")
                If v = "" Then Exit Sub
                Dim itm As cEtaUnReDoItem = Nothing
                itm = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data, ""), Nothing, Nothing)

                ' The raw clipboard text goes straight into the cell. No recalculation or redraw
                ' happens here.
                dr(RangeSelected.ColumnIndex) = v
                _UnRedo.Store(itm, mDataTable.Clone(_Data, ""))
            Catch ex As Exception
                mEEr.Report(ex, "cCuocOto_89.Paste", "", Nothing)
            End Try

        End Sub

        Friend Overrides Sub ClearCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
            ' Looks up the row and passes it to the overload, which exits when the row is Nothing.
            Dim DR As DataRow = Me.DataRow(RowIndex)
            ClearCell(DR, ColumnIndex)
        End Sub
        Friend Overrides Sub ClearCell(ByRef DR As DataRow, ByVal ColumnIndex As Integer)
            If DR Is Nothing Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub

            Dim TempStr As String
            Dim aRange As New Range(-1, -1, 0, 0)

            Dim Nhom As String = DR("Nhom")

            ' How a cell is cleared depends on the row's Nhom. For TH rows, the value encoded in
            ' STT is emptied while its format is kept, whatever column was asked for.
            Select Case Nhom
                Case "TH"
                    TempStr = DR("STT")
                    aRange.FromStr(1, 1, TempStr)
                    aRange.Value = ""
                    DR("STT") = aRange.ToStrX
                Case "LU"
                    If ColumnIndex = Me.ColIndex_ChiPhiKhac Then
                        DR(ColumnIndex) = ("")
                    ElseIf ColumnIndex = Me.ColIndex_TongCuoc Then
                        ' The VAT row is recognised by the row being cleared. It resets to "0%",
                        ' and the other TongCuoc cells reset to "0". Other LU columns are left
                        ' alone.
                        If DR Is Me.DataRow(4) Then
                            DR(ColumnIndex) = ("0%")
                        Else
                            DR(ColumnIndex) = ("0")
                        End If
                    End If
                Case "CH"
                    DR(ColumnIndex) = ("")

                Case Else
                    DR(ColumnIndex) = ("")
            End Select

        End Sub

        Public Overrides Sub ClearSelection()
            Try
                ' Every cell in the selected rectangle is visited, and read-only cells are
                ' skipped. One undo entry covers the whole clear, and no recalculation or redraw
                ' happens here.
                If RangeSelected Is Nothing Then Exit Sub

                Dim itm As cEtaUnReDoItem = Nothing
                itm = New cEtaUnReDoItem("", "DataTable", "", "", mDataTable.Clone(_Data, ""), Nothing, Nothing)


                For R As Integer = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                    For C As Integer = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                        If Me.IsReadOnlyCell(R, C) = False Then
                            ClearCell(R, C)
                        End If
                    Next
                Next
                _UnRedo.Store(itm, mDataTable.Clone(_Data, ""))
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.ClearSelection", "", Nothing)
            End Try
        End Sub
    End Class
End Namespace
