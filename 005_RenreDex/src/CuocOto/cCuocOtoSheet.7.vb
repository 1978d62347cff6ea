' Paints the sheet onto a bitmap shown in Pic_Main and handles in-cell editing, clipboard and
' clearing for rows held in the _Data table. _Draw clears the surface and draws the headers, the
' fixed blocks and DrawData's rows, repeating the pass until the row header is wide enough for the
' last row number in view, then labels the columns and places the selection and edit boxes.
' BeginEdit fills txt_Focus from the selected cell, and EndEdit converts its text through
' GetCellValueFromText, writes it back, recalculates, redraws and stores a before/after table
' snapshot for undo; Cut and Paste store the same kind of snapshot. Rows 0–2, 3–5, 6–7 and those
' above 7 follow separate rules for editability, conversion and alignment.
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.EtaMath.mMath
Imports BrameNix
Imports RenreDex.Zendaria.WelroVan.GridFunctions
Imports MiraLio.Converts
Imports BrameNix.Converts
Imports System.Windows.Forms

Namespace CuocOto
Partial Public MustInherit Class cCuocOtoSheet
    Inherits MiraLio.cBaseSheet

    ''' <summary>
    ''' Draws the ordinary data rows from StartRow down, in RowIndex order, leaving out TH, LU and
    ''' CH rows, which _Draw paints through its other routines. T is ByRef and is moved down by
    ''' DrawDataRow, so the caller gets back the y just below the last row drawn.
    ''' </summary>
    Friend Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
        Dim i As Integer, RowLast As Integer
        Dim arrR() As DataRow
        Dim LeftX As Integer

        Try
            If RowCount <= 0 Then Return
            ' StartRow is joined straight into the DataTable filter text, so only rows at or after
            ' the first visible row are fetched.
            arrR = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            If arrR Is Nothing Then Return
            If arrR.Length <= 0 Then Return

            LeftX = RowHeaderWidth

            RowLast = arrR.Length - 1
            For i = 0 To RowLast
                DrawDataRow(gr, arrR(i), T)
                ' Drawing stops once the running top reaches the picture's height, and the row
                ' that crossed the edge still counts: if the fifth row passes the bottom,
                ' ViewDataRowCount becomes 5.
                If T >= Pic_Main.Height Then
                    ViewDataRowCount = i + 1
                    Exit For
                End If
                ViewDataRowCount = i + 1
            Next
            ' Closes the grid with a bottom border at the final T.
            gr.DrawLine(Pens.Black, RowHeaderWidth, T, GridRec.Right, T)
        Catch ex As Exception
            ' Errors are shown, not rethrown, so a failed pass leaves a partly drawn image.
            cERR.ShowError(ex, "GridTienLuong.DrawData")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the class-level gr, so it only works after _Draw has set gr for the current pass; it
    ''' fills the top strip and the left strip with the header colour.
    ''' </summary>
    Friend Sub DrawHeaders()
        'Ve o tren goc ben trai
        Dim R As New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight)
        gr.FillRectangle(New SolidBrush(HeaderBackColor), R)
        gr.DrawRectangle(HeaderGridPen, R)

        'Ve ben trai phia tren
        R = New Rectangle(0, 0, RowHeaderWidth, PicSize.Height)
        gr.FillRectangle(New SolidBrush(HeaderBackColor), R)
        gr.DrawRectangle(HeaderGridPen, R)

        'Ve tieu de cot
        Dim T As Integer = ColumnHeaderHeight
        gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
    End Sub

    ''' <summary>
    ''' Builds a new bitmap each call; when igr is given, the drawing calls use that Graphics
    ''' instead of one made from the bitmap. Returns False when start-up is not finished, the
    ''' picture is missing or too small, there is no data, or an error occurs.
    ''' </summary>
    Friend Function _Draw(Optional ByRef igr As Graphics = Nothing, Optional ByVal isPrintPreview As Boolean = False) As Boolean
        Dim LeftLinePos As Integer, TopLinePos As Integer
        Dim i As Integer
        Dim ColText As String
        Dim RowText As Integer

        If Not AppMain.StartUpOK Then Return False

        Try
            If Pic_Main Is Nothing Then Return False

            PicSize = Pic_Main.Size
            ' The picture must be taller than the column header, or there is no room for any row.
            If PicSize.Width < 1 Or PicSize.Height <= ColumnHeaderHeight Then Return False
            bmp = New Bitmap(Pic_Main.Width, Pic_Main.Height)

            If igr Is Nothing Then
                gr = Graphics.FromImage(bmp)
            Else
                gr = igr
            End If
            Dim R As Rectangle
            ' Each pass repaints everything; the pass is repeated only when the row-header width
            ' for the highest row number in view differs from the current one. Example: StartRow
            ' 990 with 15 rows in view gives RowText 1005, so a width of 27 becomes 34 and the
            ' sheet is drawn again; on that pass 34 already matches and the loop exits.
            Do
                gr.Clear(Color.White)
                SheetView.RowClear()
                gr.TextContrast = 10

                'Ve cac tieu de cot
                GridRec = New Rectangle(GridRec.X, GridRec.Y, ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - RowHeaderWidth, GridRec.Height)

                LeftLinePos = RowHeaderWidth
                ' On the first pass TopLinePos is still 0; on a repeat pass it holds where the
                ' previous pass ended.
                GridRec = New Rectangle(RowHeaderWidth, TopLinePos, GridRec.Width, 333)
                've header
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                DrawHeaders()


                ' Reset here so each pass lays out its blocks from just below the column header.
                TopLinePos = ColumnHeaderHeight
                If _Data Is Nothing Then Return False

                ' The order fixes the vertical layout: title block, LU rows, column titles, then
                ' data rows; DrawData takes TopLinePos ByRef and moves it down.
                Draw_TieuDeBang(gr, TopLinePos)
                Draw_LU(gr, TopLinePos)
                Draw_TieuDeCot(gr, TopLinePos)
                've Data
                DrawData(gr, TopLinePos)

                ' RowText is the highest row number that can appear in the header, and it picks
                ' the width band below.
                RowText = StartRow + ViewDataRowCount
                If RowText < 1000 Then
                    If Me.RowHeaderWidth = 27 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 27
                    SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowText < 10000 Then
                    If Me.RowHeaderWidth = 34 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 34
                    SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowText < 100000 Then
                    If Me.RowHeaderWidth = 40 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 40
                    SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowText < 1000000 Then
                    If Me.RowHeaderWidth = 47 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 47
                    SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowText < 10000000 Then
                    If Me.RowHeaderWidth = 54 Then
                        Exit Do
                    End If
                    RowHeaderWidth = 54
                    SheetView.RowHeaderWidth = RowHeaderWidth
                Else
                    ' From 10,000,000 up, the current width is kept and no extra pass is made.
                    Exit Do
                End If
            Loop
            'Ve duong ngang tren cung du lieu
            gr.DrawLine(GridPen, GridRec.Left + 1, TopLinePos, GridRec.Right, TopLinePos)


            ' LeftLinePos starts at the row-header width set on the last pass; columns before
            ' StartColumn and zero-width columns are skipped, and each remaining column gets a
            ' right border and a label from mMath.ABCHex(i).
            For i = 0 To ColWidths.Length - 1
                If i < StartColumn Then Continue For
                If ColWidths(i) > 0 Then

                    LeftLinePos += ColWidths(i)

                    gr.DrawLine(HeaderGridPen, LeftLinePos, 1, LeftLinePos, ColumnHeaderHeight - 1)

                    R = New Rectangle(LeftLinePos - ColWidths(i), 0, ColWidths(i), ColumnHeaderHeight)
                    ColText = mMath.ABCHex(i)
                    gr.DrawString(ColText, mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)

                    ' LastVisibleColumn ends as the last non-zero column from StartColumn on, even
                    ' past the bitmap's edge, while LastViewColumn only moves while the column's
                    ' right edge is still inside the bitmap.
                    LastVisibleColumn = i
                    If LeftLinePos < bmp.Width Then
                        LastViewColumn = i
                    End If
                End If
            Next
            Pic_Main.Image = bmp

        Catch ex As Exception
            ' The error is reported and False returned, but the Finally block below still runs.
            BrameNix.mEEr.Report(ex, "GridGiaVL.Draw", "", Nothing)
            Return False
        Finally
            ' Runs on every exit from the Try, early returns included, so the selection is drawn
            ' and the scroll map refreshed even when data drawing was skipped.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            If RangeSelected IsNot Nothing Then
                ' The text box follows the selection only during an edit; the combo box follows it
                ' whenever it is visible.
                If _IsEditing Then

                    If txt_Focus IsNot Nothing Then
                        txt_Focus.Location = RangeSelected.Location
                        txt_Focus.Size = RangeSelected.Size
                    End If
                End If
                If cb_Focus IsNot Nothing Then
                    If cb_Focus.Visible Then
                        cb_Focus.Location = RangeSelected.Location
                        cb_Focus.Size = RangeSelected.Size
                    End If
                End If
            End If
            RefreshScrollMap()
        End Try
    End Function

#Region "Functions Nhap lieu"
    Public ReadOnly Property IsEditing() As Boolean
        Get
            Return Me._IsEditing
        End Get
    End Property

    ''' <summary>
    ''' Row bands decide first: no selection or a negative row means read-only, rows 0–2 and 6–7 are
    ''' editable, rows 3–5 allow only ChiPhiKhac and TongCuoc. Above row 7 the column decides, and
    ''' any error also yields read-only.
    ''' </summary>
    Friend Overridable Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        Try
            If RangeSelected Is Nothing Then Return True
            If RowIndex < 0 Then Return True
            If RowIndex <= 2 Then Return False
            If RowIndex <= 5 Then
                If ColumnIndex = ColIndex_ChiPhiKhac Then Return False
                If ColumnIndex = ColIndex_TongCuoc Then Return False
                Return True
            End If

            If RowIndex <= 7 Then Return False


            Select Case ColumnIndex
                Case ColIndex_KLDonVi, ColIndex_HSBacHang, ColIndex_NguonMua
                    ' These columns open only for rows with a material code: row 10 with an empty
                    ' MSVT is read-only. A DBNull MSVT makes CStr throw, which the Catch turns
                    ' into read-only.
                    Return (CStr(DataRow(RowIndex).Item("MSVT")) = "")
                Case ColIndex_HSPhuongTien
                    ' HSPhuongTien can be edited only while its current content reads as a number.
                    Return Not Checks.IsNumber(CStr(Me.DataRow(RowIndex).Item("HSPhuongTien")))

                Case ColIndex_PhuongTien, ColIndex_CuLy, ColIndex_DMNCBocDo, ColIndex_CuocNangHa, ColIndex_DMHaoHut, ColIndex_ChiPhiKhac
                    Return False
                Case Else
                    Return True
            End Select
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocOto.IsReadOnlyCell", "", Nothing)
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Opens txt_Focus over the selected cell after the same guards as IsReadOnlyCell plus a locked
    ''' or rowless selection. With EmptyCellValue the box starts blank, otherwise it shows the
    ''' stored value as formatted by the row's Nhom. BeginEditValue keeps the starting text so
    ''' EndEdit can tell if anything changed.
    ''' </summary>
    Friend Overridable Function BeginEdit(Optional ByVal EmptyCellValue As Boolean = False) As Boolean

        Try
            Dim CellValue As String
            If RangeSelected Is Nothing Then Return False
            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False
            If RangeSelected.Lock Then Return False

            Dim DR As DataRow = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Return False

            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

            ' A scratch Range, used to unpack the combined string stored in STT and CH cells and
            ' as the source of the Right alignment value.
            Dim Range As New WelroVan.Range(-1, -1, 0, 0)

            Dim NhomTT As String = BrameNix.Converts.ToStr(DR.Item("Nhom"), "")
            With Me.txt_Focus
                .BackColor = Color.White
                .Font = mFonts.BaseFonts_Base
                .Text = ""
                .Tag = ""

                'Check cell number
                Select Case RangeSelected.ColumnIndex
                    Case ColIndex_KLDonVi, ColIndex_HSBacHang, ColIndex_HSPhuongTien, ColIndex_CuLy, _
                         ColIndex_DMNCBocDo, ColIndex_CuocNangHa

                        ' The Number tag marks numeric input only for data rows; the same columns
                        ' in rows 0–7 are not tagged.
                        If RangeSelected.RowIndex > 7 Then
                            .Tag = "Number"
                        End If
                End Select

                If Not EmptyCellValue Then
                    Select Case NhomTT
                        Case "TH"
                            CellValue = BrameNix.Converts.ToStr(DR.Item("STT"), "")
                            ' For TH rows the editable value lives inside the STT string whatever
                            ' column is selected, so FromStr extracts it together with its
                            ' alignment and font.
                            Range.FromStr(1, 1, CellValue)
                            CellValue = Range.Value
                            .Text = CellValue
                            .TextAlign = Range.Alignment
                            .Font = Range.Font
                        Case "LU"
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            If RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                                .Text = CellValue
                                .TextAlign = Range.Right
                                .Font = mFonts.CellFont
                            ElseIf RangeSelected.ColumnIndex = ColIndex_TongCuoc Then

                                Select Case RangeSelected.RowIndex
                                    Case 3
                                        ' Rows 3 and 5 are shown as a plain number with "."
                                        ' swapped for AppMain.Derchar, so the text matches the
                                        ' separator GetCellValueFromText reads back.
                                        CellValue = BrameNix.Converts.ToDbl(CellValue, 0)
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                    Case 4
                                        ' Row 4 is stored as a fraction and shown as a percent:
                                        ' 0.25 becomes "25%"; text already ending in "%" is shown
                                        ' as it is.
                                        If Not CellValue.EndsWith("%") Then CellValue = (100 * BrameNix.Converts.ToDbl(CellValue, 0)) & "%"
                                        .Text = CellValue
                                    Case 5
                                        CellValue = BrameNix.Converts.ToDbl(CellValue, 0)
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                End Select
                                .TextAlign = Range.Right
                                .Font = mFonts.CellFont
                                .BackColor = AppMain.EnableCellColor
                            End If

                        Case "CH"
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            Range.FromStr(1, 1, CellValue)
                            CellValue = Range.Value
                            .Text = CellValue
                            .TextAlign = HorizontalAlignment.Center
                            .Font = mFonts.BaseFonts_11Bold
                            .BackColor = AppMain.ColumnTitleBackColor

                        Case Else
                            .BackColor = RangeSelected.BackColor
                            .ForeColor = Color.Black
                            If Not EmptyCellValue Then
                                Dim v As Object = (BrameNix.Converts.ToStr(Me.DataRow(RangeSelected.RowIndex).Item(RangeSelected.ColumnIndex), ""))
                                If v Is Nothing Then v = ""
                                Select Case RangeSelected.ColumnIndex
                                    Case ColIndex_KLDonVi, ColIndex_HSBacHang, ColIndex_HSPhuongTien, ColIndex_CuLy, _
                                       ColIndex_DMNCBocDo, ColIndex_CuocNangHa

                                        ' Numeric data columns are passed through ToDbl and back,
                                        ' so the box shows a normalised number with the app's
                                        ' decimal separator.
                                        v = BrameNix.Converts.ToStr(BrameNix.Converts.ToDbl(v, 0), "")
                                        v = v.ToString.Replace(".", AppMain.Derchar)

                                End Select
                                .Text = v
                            End If

                    End Select
                End If

                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                ' For the LU row's ChiPhiKhac cell the box spans from column CuocCoBan through
                ' ChiPhiKhac instead of the single cell.
                If NhomTT = "LU" And RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                    .Left = SheetView.ColLeft(ColIndex_CuocCoBan, -1)
                    .Width = SheetView.ColsWidth(ColIndex_CuocCoBan, ColIndex_ChiPhiKhac, 0)
                Else
                    .Width = RangeSelected.Width - 1
                End If
                .Height = RangeSelected.Height - 1

                If .Text <> "" Then
                    ' Puts the caret after the existing text instead of selecting it.
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If
                BeginEditValue = .Text
            End With


            _IsEditing = True


            Return True
        Catch ex As Exception
            cERR.ShowError(ex, "GridCuocOto.BeginEdit")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves the edit box just past the left edge instead of hiding it, clears the flag and empties
    ''' the box.
    ''' </summary>
    Friend Function CancelEdit() As Boolean
        txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False

        txt_Focus.Text = ""
    End Function

    ''' <summary>
    ''' Turns the edit box text into the value stored in the cell, by row band: rows 0–2 and 6–7
    ''' keep the text, rows 3 and 5 parse a formatted number in TongCuoc only, and data rows above 7
    ''' go through the column rules below. A Nothing range or negative row gives Nothing.
    ''' </summary>
    Friend Overridable Function GetCellValueFromText(ByVal txt As String, ByVal Range As WelroVan.Range) As Object
        If Range Is Nothing Then Return Nothing
        If Range.RowIndex < 0 Then Return Nothing
        If Range.RowIndex <= 2 Then Return txt

        If Range.RowIndex = 3 Then
            If Range.ColumnIndex = ColIndex_TongCuoc Then
                Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
            Else
                Return txt
            End If
        End If

        ' Row 4 holds VAT as a fraction in TongCuoc. A value of 1 or more is read as a percent, so 10 gives
        ' 0.1 and 1 gives 0.01. A value below 1 is kept as typed, so 0.1 stays 0.1. Zero,
        ' negatives and unreadable text give 0. Its other columns keep the text.
        If Range.RowIndex = 4 AndAlso Range.ColumnIndex = ColIndex_TongCuoc Then
            If BrameNix.Converts.ToDbl(txt, 0) <= 0 Then
                Return 0
            ElseIf BrameNix.Converts.ToDbl(txt, 0) < 1 Then
                Return BrameNix.Converts.ToDbl(txt, 0)
            ElseIf BrameNix.Converts.ToDbl(txt, 0) >= 1 Then
                Return BrameNix.Converts.ToDbl(txt, 0) / 100
            End If
        End If

        If Range.RowIndex = 5 Then
            If Range.ColumnIndex = ColIndex_TongCuoc Then
                Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
            Else
                Return txt
            End If
        End If


        If Range.RowIndex <= 7 Then Return txt

        Select Case Range.ColumnIndex
            Case ColIndex_HSBacHang, ColIndex_HSPhuongTien, ColIndex_KLDonVi, ColIndex_DMHaoHut, ColIndex_DMNCBocDo, ColIndex_CuLy, ColIndex_ChiPhiKhac
                ' In these columns a leading "=" is dropped and anything that is not already a
                ' number is evaluated by mMath.TinhBieuThuc, then rewritten with the app's decimal
                ' separator. CuocNangHa is not in this list, so it accepts only a plain number.
                If txt.StartsWith("=") Then txt = txt.Substring(1)
                If Not MiraLio.Checks.IsNumber(txt) Then
                    txt = MiraLio.EtaMath.mMath.TinhBieuThuc(txt)
                    txt = BrameNix.Converts.ToDbl(txt, 0).ToString.Replace(".", AppMain.Derchar)
                End If
        End Select


        Select Case Range.ColumnIndex
            ' These columns hold text and are returned as typed; every other column becomes a
            ' number.
            Case ColIndex_NguonMua, ColIndex_BacHang, ColIndex_PhuongTien, ColIndex_LoaiDuong
                Return txt
            Case Else
                ' An empty entry in a numeric column is stored as 0, not as an empty string.
                If txt = "" Then Return 0

                Return (BrameNix.Converts.FormatedNumberToDbl(txt, 0))
        End Select

    End Function

    ''' <summary>
    ''' Commits the edit box into the selected cell. The flag is cleared and the box moved away
    ''' first, so a failure below still ends the edit; unchanged text ends through CancelEdit and
    ''' returns False.
    ''' </summary>
    Friend Overridable Function EndEdit() As Boolean
        If Not _IsEditing Then Return False
        Try
            Dim DR As DataRow
            txt_Focus.Left = -txt_Focus.Width - 3
            _IsEditing = False

            If BeginEditValue = txt_Focus.Text Then
                CancelEdit()
                Return False
            End If

            DR = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Return False

            Dim Range As New WelroVan.Range(-1, -1, 0, 0)
            Dim CellValue As String
            Dim MSVT As String

            Dim TempValue As Object = GetCellValueFromText(txt_Focus.Text, RangeSelected)

            Dim u As EtaUnReDo.cEtaUnReDoItem = Nothing
            ' The before-snapshot is taken ahead of any write, so one undo step covers the cell
            ' and everything CalcAll changes.
            u = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            With DR
                ' Rows 0–2 store the value inside the STT string of that row, whatever column is
                ' selected.
                If RangeSelected.RowIndex <= 2 Then
                    CellValue = BrameNix.Converts.ToStr(.Item("STT"), "")
                    Range.FromStr(1, 1, CellValue)
                    Range.Value = TempValue
                    .Item("STT") = Range.ToStrX()
                Else
                    If CStr(.Item("Nhom")) = "VT" AndAlso RangeSelected.ColumnIndex = ColIndex_KLDonVi Then

                        MSVT = BrameNix.Converts.ToStr(.Item("MSVT"), "")

                        ' For material rows, editing KLDonVi also writes the density (TyTrong)
                        ' into the material's row: of the book that lists it, else of the user's
                        ' master table (the dictionary behind the books), where an entry is created
                        ' first if the code is missing. The books are saved at once, so an undo of
                        ' this sheet does not take it back.
                        If DGCollection.DGCollect.GetVatTuFromAll(MSVT) Is Nothing Then
                            AppMain.TDVT.VatTu(MSVT) = New ElriNia.cVatTu("", MSVT, "", .Item("TenVT"), .Item("DVTinh"), "VL", "0", "", "", "", "")
                        End If
                        DGCollection.DGCollect.VTInfos(MSVT, "TyTrong") = TempValue
                        DGCollection.DGCollect.Changed = True
                        DGCollection.DGCollect.Save("", True)
                    End If
                    ' A selection spanning several columns keeps its span in the value: 12 over 3
                    ' columns is stored as "12", then sp_iCell, then "3".
                    If RangeSelected.ColumnCount > 1 Then TempValue = BrameNix.Converts.ToStr(TempValue, "") & BrameNix.ConstDefinition.sp_iCell & RangeSelected.ColumnCount

                    .Item(RangeSelected.ColumnIndex) = TempValue
                End If
            End With

            ' The TongCuoc cells in rows 3–5 also feed the fields LuongNCBocXep, ThueVAT and
            ' HSDieuChinhGiaCuoc that the recalculation reads.
            If RangeSelected.ColumnIndex = ColIndex_TongCuoc Then
                Select Case RangeSelected.RowIndex

                    Case 3
                        LuongNCBocXep = BrameNix.Converts.ToDbl(TempValue, 0)
                    Case 4  ' Thue VAT

                        ThueVAT = BrameNix.Converts.ToDbl(TempValue, 0)

                    Case 5
                        ' A factor of zero or below is refused with a message and replaced by 1,
                        ' both in the row and in the field, so they agree.
                        If BrameNix.Converts.ToDbl(TempValue, 0) <= 0 Then
                            MsgBox("Hệ số điều chỉnh giá cước phải lớn hơn 0", MsgBoxStyle.Exclamation, "Chú ý")
                            TempValue = 1
                            DR.Item(RangeSelected.ColumnIndex) = TempValue
                        End If
                        HSDieuChinhGiaCuoc = BrameNix.Converts.ToDbl(TempValue, 0)

                End Select
            End If

            ' CalcAll runs before AcceptChanges, so recalculated values are part of the accepted
            ' state and of the after-snapshot stored for undo.
            Me.CalcAll()
            _Data.AcceptChanges()
            AppMain.DA.Changed = True
            Dim gr As Graphics = Nothing
            Me.Draw(gr)

            _UnRedo.Store(u, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocOto.EndEdit", "", Nothing)
            Return False
        Finally
            ' Runs on every path, so the document is marked changed and the box emptied even when
            ' the commit fails or nothing changed.
            AppMain.DA.Changed = True
            Me.txt_Focus.Text = ""

        End Try
    End Function
    ''' <summary>
    ''' Uses the same row bands as IsReadOnlyCell: headers centred, rows 3–5 right-aligned, rows 6–7
    ''' centred; in data rows the text columns are left-aligned and the rest centred.
    ''' </summary>
    Friend Overridable Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        If RowIndex <= 2 Then
            Return HorizontalAlignment.Center
        ElseIf RowIndex <= 5 Then
            Return HorizontalAlignment.Right
        ElseIf RowIndex <= 7 Then
            Return HorizontalAlignment.Center
        Else
            Select Case ColumnIndex
                Case ColIndex_NguonMua, ColIndex_PhuongTien, ColIndex_LoaiDuong
                    Return HorizontalAlignment.Left

            End Select
            Return HorizontalAlignment.Center
        End If
    End Function
#End Region
#Region "Ham copy paste"
    Public Sub Cut()
        Try
            ' Only the one cell that Copy takes is cut; a larger selection stays as it is.
            If RangeSelected Is Nothing OrElse RangeSelected.RowCount <> 1 OrElse RangeSelected.ColumnCount <> 1 Then Exit Sub
            Dim u As EtaUnReDo.cEtaUnReDoItem = Nothing
            ' Snapshots around Copy and ClearSelection, so one undo restores the cleared cell.
            u = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            Copy()
            ClearSelection()

            _UnRedo.Store(u, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_KhanhHoa.Cut", "", Nothing)
        End Try

    End Sub
    ''' <summary>
    ''' Works on a single cell only; its text comes from GetCellValue.
    ''' </summary>
    Public Sub Copy()
        Dim DR As DataRow
        Dim str As String

        Try
            If RangeSelected Is Nothing Then Return
            If RangeSelected.RowCount <> 1 Then Exit Sub
            If RangeSelected.ColumnCount <> 1 Then Exit Sub

            DR = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub

            str = MiraLio.Converts.GetCellValue(DR, RangeSelected.ColumnIndex, "", False)
            ' An empty cell clears the clipboard, so an earlier copied value is not pasted later
            ' in its place.
            If str = "" Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(str)
            End If

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocOto.Copy", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Pastes clipboard text into one editable cell as raw text, without going through
    ''' GetCellValueFromText and without recalculating or redrawing; empty clipboard text changes
    ''' nothing.
    ''' </summary>
    Public Sub Paste()
        Dim DR As DataRow
        Dim str As String
        Try
            If RangeSelected Is Nothing Then Return
            If RangeSelected.RowCount <> 1 Then Exit Sub
            If RangeSelected.ColumnCount <> 1 Then Exit Sub

            DR = DataRow(RangeSelected.RowIndex)
            If DR Is Nothing Then Exit Sub
            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Exit Sub

            str = BrameNix.Converts.ToStr(Clipboard.GetText(), "")

            If str = "" Then Exit Sub

            Dim u As EtaUnReDo.cEtaUnReDoItem = Nothing
            u = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

            DR.Item(RangeSelected.ColumnIndex) = str
            _UnRedo.Store(u, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOto_KhanhHoa.Paste", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the row and hands it to the overload below; a missing row ends there.
    ''' </summary>
    Friend Overridable Overloads Sub ClearCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
        Dim DR As DataRow = DataRow(RowIndex)
        Me.ClearCell(DR, ColumnIndex)
    End Sub

    ''' <summary>
    ''' Clears a cell according to the row's Nhom. TH rows clear the value inside STT whatever the
    ''' column; LU rows clear only ChiPhiKhac to "" and reset TongCuoc to a zero (row 4 as "0%"),
    ''' leaving other columns untouched; all other rows get "".
    ''' </summary>
    Friend Overloads Sub ClearCell(ByRef DR As DataRow, ByVal ColumnIndex As Integer)
        If DR Is Nothing Then Exit Sub
        If ColumnIndex < 0 Then Exit Sub
        Dim CellValue As String
        Dim Range As New WelroVan.Range(-1, -1, 0, 0)

        Select Case CStr(DR.Item("Nhom"))
            Case "TH"
                CellValue = DR.Item("STT")
                Range.FromStr(1, 1, CellValue)
                Range.Value = ""
                DR.Item("STT") = Range.ToStrX()

            Case "LU"
                If ColumnIndex = ColIndex_ChiPhiKhac Then
                    DR.Item(ColumnIndex) = ""
                ElseIf ColumnIndex = ColIndex_TongCuoc Then
                    ' Row 4 keeps the percent form that BeginEdit expects for the VAT cell.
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
#End Region

    Friend Overridable Sub uFormulaBar1_FormulaTextBox_GotFocus() Handles uFormulaBar1.FormulaTextBox_GotFocus

    End Sub
    ''' <summary>
    ''' Mirrors each keystroke from the formula bar into the edit box, so EndEdit commits what was
    ''' typed there.
    ''' </summary>
    Friend Overridable Sub uFormulaBar1_FormulaTextBox_Typing(ByVal txt As String) Handles uFormulaBar1.FormulaTextBox_Typing
        Me.txt_Focus.Text = txt
    End Sub
    Friend Overridable Sub uFormulaBar1_FormulaTextBox_Apply() Handles uFormulaBar1.FormulaTextBox_Apply
        Me.txt_Focus.Focus()
    End Sub
    ''' <summary>
    ''' Resets the formula bar and returns focus to the edit box, whose text is not reset here.
    ''' </summary>
    Friend Overridable Sub uFormulaBar1_FormulaTextBox_Cancel() Handles uFormulaBar1.FormulaTextBox_Cancel
        Me.ShowValueInuFormulaBar()
        Me.txt_Focus.Focus()
    End Sub
    Friend Overridable Sub uFormulaBar1_SearchBox_Typing(ByVal txt As String) Handles uFormulaBar1.SearchBox_Typing

    End Sub
    Friend Overridable Sub uFormulaBar1_FindNext(ByVal keyword As String) Handles uFormulaBar1.FindNext

    End Sub
    Friend Overridable Sub uFormulaBar1_FindPrev(ByVal keyword As String) Handles uFormulaBar1.FindPrev

    End Sub
    ''' <summary>
    ''' Always writes an empty string to the formula bar, so it never shows the selected cell's
    ''' value.
    ''' </summary>
    Friend Overridable Sub ShowValueInuFormulaBar()
        Try
            Dim s As String = ""
            Me.uFormulaBar1.Formular = s
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "ShowValueInuFormulaBar", "", Nothing)
        End Try
    End Sub

End Class
End Namespace
