' A Windows Forms grid control that paints a spreadsheet-like pricing table onto the image of
' Pic_Main and lets the user edit one cell at a time through the text box txt_Focus. _Draw paints
' the header bands, rows from StartRow downward and the column separators, then widens or narrows
' the row header to fit the largest visible row number and repaints until the width settles.
' BeginEdit places txt_Focus over RangeSelected when IsReadOnlyCell allows it. EndEdit writes the
' parsed value back into the row, updates the stores that group's column affects, recalculates
' where needed and repaints. Copy and Cut put the selection on the clipboard as tab-separated
' text; scrolling redraws only after the Load handler has set MeLoadOK.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix


Partial Public Class GridTinhGiaMQT
    Inherits System.Windows.Forms.UserControl
    'Cách lập trình Mới

#Region " Khai Báo Các Biến Nội Bộ "


#Region "Khai Báo Constants và kích cỡ"

        ''' <summary>
        ''' Captured from Pic_Main.Size at the start of each _Draw; DrawHeaders uses it for the
        ''' width of the top band and the height of the left band.
        ''' </summary>
        Private PicSize As Size

        ''' <summary>
        ''' Width of the left header column. _Draw resets it to 27, 34, 40, 47 or 54 pixels
        ''' according to the digit count of the last visible row number, and copies it into
        ''' SheetView.
        ''' </summary>
        Friend RowHeaderWidth As Integer
        ''' <summary>
        ''' Height of the top header band; the first data row is drawn at this y, and _Draw refuses
        ''' a picture whose height does not exceed it.
        ''' </summary>
        Friend ColumnHeaderHeight As Integer

        ''' <summary>
        ''' Set only at the end of the Load handler, after startup has succeeded; until then
        ''' scrollbar changes do not redraw.
        ''' </summary>
        Private MeLoadOK As Boolean

        ''' <summary>
        ''' Data area of the grid: its left edge is RowHeaderWidth and its width runs to the right
        ''' edge of ColIndex_MoreInfo; DrawData ends its bottom line at GridRec.Right.
        ''' </summary>
        Private GridRec As Rectangle
        ''' <summary>
        ''' First visible column, passed to ColumnRight and SheetView.SetColumns so both measure
        ''' columns from the same place.
        ''' </summary>
        Public StartColumn As Integer
#End Region

#Region "Khai Báo Màu sắc và cọ"
        ''' <summary>
        ''' Fills both the top and the left header bands.
        ''' </summary>
        Friend HeaderBackColor As Color
        ''' <summary>
        ''' Background of txt_Focus while a cell is being edited.
        ''' </summary>
        Friend EnableCellColor As Color

        ''' <summary>
        ''' Draws the horizontal line at the y that Top holds after the final pass of _Draw.
        ''' </summary>
        Private GridPen As Pen
        ''' <summary>
        ''' Given a dotted dash style in the Load handler.
        ''' </summary>
        Private GridDotPen As Pen

        ''' <summary>
        ''' Outlines the header bands and draws the separators between column headers.
        ''' </summary>
        Private HeaderGridPen As Pen
#End Region


#End Region

#Region "Khai Báo Các Thành Phần"


#End Region

#Region "Khai Báo các hằng số"


    ''' <summary>
    ''' Column positions within each data row. IsReadOnlyCell makes every column up to ColIndex_MSVT
    ''' read-only, and GetCellValueFromText returns these text columns unparsed.
    ''' </summary>
    Friend ColIndex_State As Integer
    Friend ColIndex_TenVT As Integer
    Friend ColIndex_DVTinh As Integer

    Friend ColIndex_DinhMuc As Integer
    Friend ColIndex_Gia As Integer
    Friend ColIndex_SoCaTrenNam As Integer
    Friend ColIndex_HSPhu As Integer

    ''' <summary>
    ''' Holds the group code ("CT", "NC", "NL" or "M") that picks the edit rules in IsReadOnlyCell
    ''' and EndEdit.
    ''' </summary>
    Friend ColIndex_Nhom As Integer
    ''' <summary>
    ''' EndEdit sets this column to 0 after every committed edit.
    ''' </summary>
    Friend ColIndex_Height As Integer
    ''' <summary>
    ''' The right edge of this column sets the width of GridRec.
    ''' </summary>
    Friend ColIndex_MoreInfo As Integer
#End Region

#Region "Khai Báo Các Sự kiện"

#End Region

#Region "Các thủ tụng nội bộ"


    ''' <summary>
        ''' Vẽ dữ liệu vào một phần của hình bên trong Picture_Main.Image
    ''' </summary>
    Private Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
        Dim Left As Integer
        Dim DR As DataRow
        Dim rows() As DataRow
        Dim i As Integer
        Dim n As Integer
        Dim HienMSVT As Boolean

        ' With no rows there is nothing to paint, not even the closing bottom line.
        If RowCount <= 0 Then
            Exit Sub
        End If
        ' Only rows whose RowIndex is at or after the scroll position are taken, in RowIndex
        ' order, so the first one drawn is StartRow.
        rows = _Data.Select("RowIndex>=" & StartRow, "RowIndex")
        If rows Is Nothing Then
            Exit Sub
        End If
        If rows.Length = 0 Then
            Exit Sub
        End If

        Left = RowHeaderWidth
        HienMSVT = Me.chk_HienMSVT.Checked
        n = rows.Length - 1
        ' T is passed on by reference, and the loop stops once it reaches the picture height.
        ' ViewDataRowCount includes the row that crossed the edge: if the third row pushes T past
        ' the height, the count is 3.
        For i = 0 To n
            DR = rows(i)
            DrawDataRow(gr, DR, T, HienMSVT)
            If T >= Me.Pic_Main.Height Then
                Me.ViewDataRowCount = i + 1
                Exit For
            End If
            Me.ViewDataRowCount = i + 1
        Next
        ' Closes the table at the final T, from the row header to the right edge of GridRec.
        gr.DrawLine(Pens.Black, RowHeaderWidth,
        T, GridRec.Right, T) 'Vẽ dòng thấp nhất

    End Sub

    Private Sub DrawHeaders()
        Dim R As Rectangle

        ' The brush lives only for the two fills; the top band spans the whole picture width and
        ' the left band the whole height, so they overlap in the corner cell.
        Using HeaderBrush As New SolidBrush(Me.HeaderBackColor)
            R = New Rectangle(0, 0, PicSize.Width, Me.ColumnHeaderHeight)
            gr.FillRectangle(HeaderBrush, R)
            gr.DrawRectangle(HeaderGridPen, R)

            R = New Rectangle(0, 0, RowHeaderWidth, PicSize.Height)
            gr.FillRectangle(HeaderBrush, R)
            gr.DrawRectangle(HeaderGridPen, R)
        End Using

        Dim Top = Me.ColumnHeaderHeight
        ' Separates the corner cell from the row headers below it.
        gr.DrawLine(HeaderGridPen, 1, Me.ColumnHeaderHeight, RowHeaderWidth - 1, Me.ColumnHeaderHeight)


    End Sub

    Public Function Draw() As Boolean
        ' Public entry for repainting; callers such as the scroll handler and EndEdit go through
        ' here.
        Return _Draw()

    End Function

    Private Function _Draw() As Boolean

        Dim Top As Integer
        Dim Left As Integer
        Dim R As Rectangle
        Dim ndigits As Integer

        ' Nothing is painted before application startup has completed.
        If AppMain.StartUpOK = False Then
            Return False
        End If

        Try

            PicSize = Pic_Main.Size
            ' A picture with no width, or no room below the header band, cannot show a row, so the
            ' call returns False.
            If PicSize.Width < 1 Or PicSize.Height <= Me.ColumnHeaderHeight Then
                Return False
            End If

            ' Each pass repaints everything. After DrawData, the row header width is checked
            ' against the last visible row number; if it had to change, the loop repaints so that
            ' headers, data and separators all use the new width. It exits once a pass finds the
            ' width already correct.
            While True
                With Pic_Main
                    BitmapUtil.GetGraphics(gr, .Image, PicSize)

                    SheetView.RowClear()

                    gr.TextContrast = 10

                    ' ColumnRight gives the x of the right edge of ColIndex_MoreInfo measured from
                    ' RowHeaderWidth and StartColumn, so subtracting RowHeaderWidth leaves the
                    ' width of the data area only.
                    GridRec.Width = Zendaria.WelroVan.GridFunctions.ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - RowHeaderWidth

                    Top = ColumnHeaderHeight
                    Left = RowHeaderWidth

                    Top = ColumnHeaderHeight
                    GridRec = New Rectangle(RowHeaderWidth, Top, GridRec.Width, 333)

                    ' SheetView gets the column layout for the current RowHeaderWidth before
                    ' anything is drawn with it.
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    DrawHeaders()

                    DrawData(gr, Top)

                    ' Last visible row number. Example: StartRow 990 with 15 rows shown gives
                    ' 1004; 1005 is not below 1000 but is below 10000, so the width becomes 34,
                    ' and a further pass is made if it was 27 before.
                    ndigits = StartRow + Me.ViewDataRowCount - 1
                    If ndigits + 1 < 1000 Then
                        If RowHeaderWidth <> 27 Then
                            RowHeaderWidth = 27
                            SheetView.RowHeaderWidth = RowHeaderWidth
                        Else
                            Exit While
                        End If

                    ElseIf ndigits + 1 < 10000 Then

                        If RowHeaderWidth <> 34 Then
                            RowHeaderWidth = 34
                            SheetView.RowHeaderWidth = RowHeaderWidth
                        Else
                            Exit While
                        End If
                    ElseIf ndigits + 1 < 100000 Then

                        If RowHeaderWidth <> 40 Then
                            RowHeaderWidth = 40
                            SheetView.RowHeaderWidth = RowHeaderWidth
                        Else
                            Exit While
                        End If
                    ElseIf ndigits + 1 < 1000000 Then

                        If RowHeaderWidth <> 47 Then
                            RowHeaderWidth = 47
                            SheetView.RowHeaderWidth = RowHeaderWidth
                        Else
                            Exit While
                        End If
                    Else
                        ' From 10,000,000 upward the width is left as it is, which ends the loop.
                        If ndigits + 1 >= 10000000 Then Exit While
                        If RowHeaderWidth <> 54 Then
                            RowHeaderWidth = 54
                            SheetView.RowHeaderWidth = RowHeaderWidth
                        Else
                            Exit While
                        End If
                    End If
                End With

            End While

            'Kẻ các đường giữa các cột

            gr.DrawLine(GridPen, GridRec.Left + 1, Top, GridRec.Right, Top)


            ' Left was set to RowHeaderWidth during the final pass, so the separators line up with
            ' the settled header width. Columns of zero width are skipped and get neither a
            ' separator nor a label.
            Dim i As Integer
            For i = 0 To ColWidths.Length - 1
                If ColWidths(i) > 0 Then
                    Left = Left + Me(i)
                    gr.DrawLine(HeaderGridPen, Left, 1, Left, Me.ColumnHeaderHeight - 1)
                    R = New Rectangle(Left - Me(i), 0, Me(i), ColumnHeaderHeight)
                    ' Each label is centred in the header cell that ends at the new Left.
                    gr.DrawString(ABCHex(i), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                End If

            Next i
            Return True
        Catch ex As Exception
            ' Any drawing error is reported and Draw returns False.
            mEEr.Report(ex, "GridGiaVL.Draw", "", Nothing)
            Return False
        Finally
            ' The selected range is painted over the grid on every exit from the Try, including
            ' the early size check and errors.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives the formula for a cell, or an empty string. A formula already held in the cell text
    ''' wins. Otherwise only the price column of an "NC" row gets one, chosen by
    ''' AppMain.MyGD.CachTinhGiaHTNCLaiMay. A null row or an error also gives an empty string.
    ''' </summary>
    Friend Function GetMyGridCellFormula(DR As DataRow, col As Integer) As String
        Try

            Dim s As String = ""
            If DR Is Nothing Then
                Return s
            Else
                Dim RR As Range
                Dim sNhom As String

                ' The stored cell text is wrapped in a Range so that its Formula and Value can be
                ' read.
                RR = New Range(1, 1, BrameNix.Converts.ToStr(DR.Item(col), ""))
                s = RR.Formula

                If s <> "" Then
                    Return s
                End If
                sNhom = BrameNix.Converts.ToStr(DR.Item(ColIndex_Nhom), "")

                If col = ColIndex_Gia AndAlso sNhom = "NC" Then
                    Dim MSVT As String
                    Dim TenVT As String
                    MSVT = BrameNix.Converts.ToStr(DR.Item(ColIndex_MSVT), "")
                    ' A leading "+" or "-" is dropped from the name so that it matches the lookup
                    ' key built below.
                    TenVT = BrameNix.Converts.ToStr(DR.Item(ColIndex_TenVT), "").Trim
                    If TenVT.StartsWith("+") Or TenVT.StartsWith("-") Then
                        TenVT = TenVT.Substring(1).Trim
                    End If
                    ' Without a material code no lookup key can be built, so no formula is
                    ' returned.
                    If MSVT = "" Then
                        Return s
                    End If

                    Dim CachTinh As String = AppMain.MyGD.CachTinhGiaHTNCLaiMay
                    ' With either of these two methods the price is shown as the Range value
                    ' rather than as a reference.
                    If CachTinh.Contains("GiaGoc x ") Then
                        s = RR.Value

                    ElseIf CachTinh.StartsWith("TheoGiaTBNC:") Then
                        s = RR.Value

                    ElseIf AppMain.MyGD.NC_GiaTrucTieps IsNot Nothing Then
                        ' The key joins code, name and the word "công" with sp_iDataRow. The
                        ' stored entry is split on ";" and its second part becomes the cell
                        ' address: an entry "A;D12" gives ='Bảng tính giá NC'!D12.
                        Dim Key As String = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & "công"
                        With AppMain.MyGD.NC_GiaTrucTieps
                            If .ContainsKey(Key) Then
                                Dim st() As String = Split(.Item(Key), ";")
                                If st.Length >= 2 Then
                                    s = "='Bảng tính giá NC'!" & st(1)
                                End If

                            End If
                        End With
                    End If
                End If
            End If


            Return s

        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaNC._GetMyGridCellFormula", "", Nothing)
            Return ""
        End Try

    End Function

    Private Sub VScrollBar1_ValueChanged(sender As Object, e As EventArgs) Handles VScrollBar1.ValueChanged
        ' The lock flag lets other code set VScrollBar1.Value without starting a redraw.
        If Me.Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            If MeLoadOK = False Then Exit Sub
            ' The scrollbar value is used directly as the first data row to paint.
            StartRow = VScrollBar1.Value
            Dim t As Date = Now
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Private Sub GridTinhGiaM_Load(sender As Object, e As EventArgs)
        Try


            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
            CMS_Grid.Renderer = New clsMenuRenderer

            GridDotPen.DashStyle = Drawing.Drawing2D.DashStyle.Dot
            ' SheetView takes its header sizes from this control, and data rows are counted from
            ' 0.
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = 0

            txt_Focus.BorderStyle = BorderStyle.None
            txt_Focus.Multiline = True
            ' The editor is parked off the left edge, one width plus 3 pixels out of view.
            ' CancelEdit and EndEdit park it the same way.
            txt_Focus.Left = -txt_Focus.Width - 3

            ucs_LuongNCs.ComboBox1.Items.AddRange(Zendaria.NhanCongs.mNhanCongs.VanbanGiaNCs_Values)
            ucs_DMHaoPhi.ComboBox1.Items.AddRange(Zendaria.Mays.mMays.VanbanGiaCMs_Values)

            ' When startup has failed, MeLoadOK stays False, so scrolling will not call Draw.
            If AppMain.StartUpOK = False Then Exit Sub

            SheetView.SetColumns(Me.ColWidths, RowHeaderWidth, Me.StartColumn)
            MeLoadOK = True
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM_Load", "", Nothing)
        End Try
    End Sub


#End Region

#Region "Xử lý cho phép IsEditing"

    Private _IsEditing As Boolean

    Public ReadOnly Property IsEditing() As Boolean
        Get
            Return _IsEditing

        End Get
    End Property


    Friend Function IsReadOnlyCell(RowIndex As Integer, ColumnIndex As Integer) As Boolean
        ' Columns up to and including the material code column are never editable, whatever the
        ' group.
        If ColumnIndex <= Me.ColIndex_MSVT Then Return True  ' các cột không tính +
        Dim DR As DataRow = Me.Data.Rows(RowIndex)

        Dim sNhom As String = BrameNix.Converts.ToStr(DR.Item(ColIndex_Nhom), "")
        ' Rules by group. "CT": the norm is editable, and the coefficient only on the "CPKhauHao"
        ' row. "NC": the norm is editable; the price is editable when the method starts with
        ' "TheoGiaTBNC:", when the row from PrevMayRow has a code starting with "QM", or when
        ' chk_TuTinhGiaNC is unchecked. "NL": the norm is editable, and price and coefficient only
        ' on "ZNL999". "M": shifts per year are editable, and the price unless the code starts
        ' with "QM". Everything else is read-only.
        Select Case sNhom
            Case "CT"
                If ColumnIndex = ColIndex_DinhMuc Then Return False
                If ColumnIndex = ColIndex_HSPhu AndAlso BrameNix.Converts.ToStr(DR.Item(ColIndex_MSVT), "") = "CPKhauHao" Then
                    Return False
                End If
                Return True
            Case "NC"
                If ColumnIndex = ColIndex_DinhMuc Then
                    Return False
                Else
                    If ColumnIndex = ColIndex_Gia Then
                        If AppMain.MyGD.CachTinhGiaHTNCLaiMay.StartsWith("TheoGiaTBNC:") Then
                            Return False

                        End If
                        Dim DrM = PrevMayRow(RowIndex)
                        If BrameNix.Converts.ToStr(DrM.Item("MSVT"), "").StartsWith("QM") Then
                            Return False
                        End If

                        If chk_TuTinhGiaNC.Checked = False AndAlso ColumnIndex = Me.ColIndex_Gia Then
                            Return False
                        End If

                    End If
                    Return True
                End If
            Case "NL"

                Select Case ColumnIndex
                    Case Me.ColIndex_DinhMuc
                        Return False
                    Case Me.ColIndex_Gia, Me.ColIndex_HSPhu
                        Return BrameNix.Converts.ToStr(DR.Item("MSVT"), "") <> "ZNL999"

                End Select

            Case "M"
                If ColumnIndex = Me.ColIndex_SoCaTrenNam Then
                    Return False
                End If
                If ColumnIndex = Me.ColIndex_Gia Then
                    Return BrameNix.Converts.ToStr(DR.Item("MSVT"), "").StartsWith("QM")
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Returns False without opening the editor when there is no selection, the selection is
    ''' locked, or the cell is read-only. The box is placed one pixel inside the range and made one
    ''' pixel smaller. With EmptyCellValue True the current value is not loaded, so typing starts
    ''' from whatever text the box holds. The caret goes to the end of any loaded text.
    ''' </summary>
    Private Function BeginEdit(Optional EmptyCellValue As Boolean = False) As Boolean
        Try
            If RangeSelected Is Nothing Then
                Return False
            End If
            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False
            If RangeSelected.Lock Then Return False
            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False


            With txt_Focus
                .ForeColor = Color.Black
                .CharacterCasing = CharacterCasing.Normal
                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                .BackColor = EnableCellColor
                .Font = mFonts.CellFont
                If EmptyCellValue = False Then
                    Dim val As Object = MiraLio.Converts.GetCellValue(Data.Rows(RangeSelected.RowIndex), RangeSelected.ColumnIndex, Nothing, False)
                    If val Is Nothing Then
                        val = ""
                    Else
                        val = val.ToString

                        Select Case RangeSelected.ColumnIndex
                            Case ColIndex_DinhMuc, ColIndex_Gia,
                                 ColIndex_HSPhu, ColIndex_SoCaTrenNam, ColIndex_ThanhTien

                                ' Numeric columns show the stored dot as Derchar, so the editor
                                ' uses that decimal separator. EndEdit turns commas back into dots
                                ' for norm, price, coefficient and shifts per year.
                                val = val.replace(".", Derchar)
                        End Select

                    End If

                    .Text = val
                End If
                .Width = RangeSelected.Width - 1
                .Height = RangeSelected.Height - 1
                If .Text = "" = False Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If


            End With

            ' From here on, Copy takes the selected text of the box and EndEdit will commit it.
            _IsEditing = True
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.BeginEdit", "", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Hides the box and drops its text without writing anything to the row.
    ''' </summary>
    Private Function CancelEdit() As Boolean
        txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False
        txt_Focus.Text = ""
    End Function

    ''' <summary>
    ''' Turns editor text into the value stored in the row. Text columns are returned unchanged;
    ''' column 1 becomes an integer, with 0 as the fallback; every other column becomes a Double,
    ''' with an empty or unparsable text giving 0. When an index matches more than one case, the
    ''' first case wins.
    ''' </summary>
    Private Function GetCellValueFromText(txt As String, ColumnIndex As Integer) As Object

        Select Case ColumnIndex

            Case Me.ColIndex_State, ColIndex_MSVT, Me.ColIndex_TenVT, Me.ColIndex_DVTinh
                Return txt
            Case 1
                Return BrameNix.Converts.ToInt(txt, 0)

            Case Else
                If txt = "" Then Return 0

                Return BrameNix.Converts.ToDbl(txt, 0)
        End Select

    End Function

    Private Function EndEdit() As Boolean
        ' Without an open edit the function returns False and changes nothing.
        If _IsEditing = False Then Exit Function

        ToolBar.mToolBar.EnableSaveButton(True)
        txt_Focus.Left = -txt_Focus.Width - 3

        _IsEditing = False
        Dim txt As String = Trim(txt_Focus.Text)

        Dim Value As Object
        Dim MSVT, MSVTm As String
        Dim ChuoiDinhMucMay As String
        Dim NeedRecalcMay As Boolean


        Select Case RangeSelected.ColumnIndex
            Case ColIndex_DinhMuc,
                 ColIndex_Gia,
                 ColIndex_HSPhu,
                 ColIndex_SoCaTrenNam
                ' Example: "2,5" typed in the price column becomes "2.5" before parsing.
                txt = txt.Replace(",", ".")
        End Select

        Value = GetCellValueFromText(txt, RangeSelected.ColumnIndex)


        ' The code from the row that PrevMayRow gives for the edited row. It keys the machine's
        ' stores below and is empty when that row has no code.
        MSVTm = BrameNix.Converts.ToStr(PrevMayRow(RangeSelected.RowIndex).Item("MSVT"), "")
        MSVT = ""



        NeedRecalcMay = False
        Dim DR As DataRow = Me.Data.Rows(RangeSelected.RowIndex)
        If DR Is Nothing Then Return False

        Dim DonViTinh_VBTCM As String = AppMain.MyGD.VanBanTinhGiaCM

        ' The parsed value goes into the row before any group handling, and the cached height is
        ' reset.
        DR.Item(RangeSelected.ColumnIndex) = Value
        Me.Data.Rows(RangeSelected.RowIndex).Item(Me.ColIndex_Height) = 0

        With DR
            If MSVTm <> "" Then

                ' The machine's ChuoiDinhMucMay list is rewritten on every edit, before the
                ' group-specific handling.
                Zendaria.Mays.mMays.ChuoiDinhMucMay(AppMain.MyCT, MSVTm, DonViTinh_VBTCM) = GetChuoiDinhMucMay(RangeSelected.RowIndex, txt)

            End If

            MSVT = BrameNix.Converts.ToStr(DR.Item(Me.ColIndex_MSVT), "")
            Select Case BrameNix.Converts.ToStr(DR.Item(Me.ColIndex_Nhom), "")
                Case "NC", "NL"
                    Select Case RangeSelected.ColumnIndex
                        Case Me.ColIndex_DinhMuc
                            ' The store update gets the raw trimmed text, not the parsed value,
                            ' keyed by machine code joined with the text from VanBanTinhGiaCM. Its
                            ' result is ORed into NeedRecalcMay.
                            NeedRecalcMay = NeedRecalcMay Or
                            DGCollection.DGCollect.DinhMucVT_Update(MSVTm & DonViTinh_VBTCM,
                                                                    MSVT, txt, "KL")
                            ' A norm change on a labour or fuel row refills the grid and then
                            ' continues to the save, recalculation, Draw and the Changed flag
                            ' further down.
                            Me.FillData()
                            Exit Select

                        Case Me.ColIndex_Gia


                            If BrameNix.Converts.ToStr(DR.Item(Me.ColIndex_Nhom), "") = "NL" Then
                                ' A fuel price is stored in three places, the grid is refilled and
                                ' redrawn, and the function returns at once, leaving out the save,
                                ' the recalculation and the Changed flag below.
                                AppMain.MyGD.GiaNLHT(MSVT) = CDbl(Value)

                                Call AppMain.SetDefaultValue_GiaHTNhienLieu(MSVT, CDbl(Value), True)
                                AppMain.MyGD.SpecialGia("GiaNLHT_" & MSVT, 0) = CDbl(Value)
                                FillData()
                                Draw()
                                Return True

                            End If

                            If (BrameNix.Converts.ToStr(DR.Item(Me.ColIndex_Nhom), "") = "NC") = False Then Exit Function


                            ' Under the average-price method the typed value is stored in GiaTBs,
                            ' added when the code is new and overwritten when it exists.
                            If _CachTinhGiaHTNCLaiMay.StartsWith("TheoGiaTBNC") Then
                                With AppMain.MyGD.GiaTBs
                                    If .containsKey(MSVT) Then
                                        .Item(MSVT) = value
                                    Else
                                        .Add(MSVT, value)
                                    End If
                                End With

                            ElseIf _CachTinhGiaHTNCLaiMay = "" Then
                                If MSVTm.StartsWith("QM") Then
                                    ChuoiDinhMucMay = Zendaria.Mays.mMays.ChuoiDinhMucMay(AppMain.MyCT, MSVTm,
                                                                           _VanBanTinhGiaCM)
                                    ChuoiDinhMucMay = ChuoiDinhMucMay

                                    ' Only a code that appears between semicolons in the machine's
                                    ' list is renamed. Replace changes every "N1" or "N2" in it,
                                    ' so "N2ABC" becomes "NQL2ABC"; the renamed code then gets its
                                    ' own name (marked "(QĐ)" once), unit and price entries.
                                    If ChuoiDinhMucMay.Contains(";" & MSVT & ";") Then
                                        Dim MSVTM1 As String = MSVT
                                        If MSVTM1.StartsWith("N1") Then
                                            MSVTM1 = MSVTM1.Replace("N1", "NQL1")
                                        ElseIf MSVTM1.StartsWith("N2") Then
                                            MSVTM1 = MSVTM1.Replace("N2", "NQL2")
                                        End If

                                        ChuoiDinhMucMay = ChuoiDinhMucMay.Replace(";" & MSVT & ";", ";" & MSVTM1 & ";")
                                        Zendaria.Mays.mMays.ChuoiDinhMucMay(AppMain.MyCT, MSVTm, _VanBanTinhGiaCM) = ChuoiDinhMucMay

                                        Dim TenVT As String = BrameNix.Converts.ToStr(DR.Item("TenVT"), "").Trim
                                        If TenVT.StartsWith("+") Or TenVT.StartsWith("-") Then
                                            TenVT = TenVT.Substring(1).Trim
                                        End If
                                        If TenVT.EndsWith("(QĐ)") = False Then
                                            TenVT &= " (QĐ)"
                                        End If
                                        AppMain.MyCT.Infos.Item("TenVT." & MSVTM1, "", True) = TenVT
                                        AppMain.MyCT.Infos.Item("DVTinh." & MSVTM1, "", True) =
                                                        (BrameNix.Converts.ToStr(DR.Item("DVTinh"), ""))
                                        AppMain.MyCT.Infos.Item("GiaHT." & MSVTM1, "", True) = CStr(value)

                                    End If
                                End If
                            End If
                            ' Every "NC" price edit ends here with a refill and a redraw, and
                            ' returns without saving or setting the Changed flag.
                            FillData()
                            Draw()
                            Return True

                        Case Me.ColIndex_HSPhu
                            If BrameNix.Converts.ToStr(DR.Item(Me.ColIndex_Nhom), "") = "NL" Then
                                ' The fuel coefficient is stored as text, and the save and
                                ' recalculation below are then requested.
                                DGCollection.DGCollect.VTInfos(MSVT, "HSPhu") = CStr(Value)
                                NeedRecalcMay = True
                                txt_Focus.Text = ""
                                FillData()
                                Draw()
                                Exit Select
                            End If

                    End Select
                Case "CT"
                    If RangeSelected.ColumnIndex = Me.ColIndex_DinhMuc Then

                        ' The norm is entered as a percentage and stored as a fraction: 15 is
                        ' stored as 0.15.
                        DGCollect.VTInfos(MSVTm, MSVT) = CStr(Value / 100)
                        NeedRecalcMay = True
                    ElseIf RangeSelected.ColumnIndex = Me.ColIndex_HSPhu Then
                        DGCollect.VTInfos(MSVTm, "HSThuHoi") = CStr(Value)
                        ' Only the exact values 0.9 and 0.95 switch ApDungTT062016TTBXD; any other
                        ' value leaves it unchanged.
                        If Value = 0.9 Then
                            MyCT.ApDungTT062016TTBXD = True

                        ElseIf Value = 0.95 Then
                            MyCT.ApDungTT062016TTBXD = False

                        End If
                        NeedRecalcMay = True
                    End If


                Case "M"

                    If RangeSelected.ColumnIndex = Me.ColIndex_Gia Then
                        ' The machine's price and shifts per year are stored under keys suffixed
                        ' with _VanBanTinhGiaCM.
                        DGCollect.VTInfos(MSVTm, "NguyenGia" & _VanBanTinhGiaCM) = CStr(Value)
                        NeedRecalcMay = True
                    ElseIf RangeSelected.ColumnIndex = Me.ColIndex_SoCaTrenNam Then
                        DGCollect.VTInfos(MSVTm, "SoCaTrenNam" & _VanBanTinhGiaCM) = CStr(Value)
                        NeedRecalcMay = True

                    End If

            End Select

            If NeedRecalcMay Then

                ' The collection is saved before the machine price is recalculated. Machines whose
                ' code starts with "QM" are saved but not recalculated.
                DGCollect.Save("", True)
                NeedRecalcMay = True
                If MSVTm.StartsWith("QM") Then
                Else
                    TinhLaiGiaMay(RangeSelected.RowIndex, True)
                End If

            End If

            txt_Focus.Text = ""
            Draw()

            ' Marks the document as changed so that it will be saved.
            AppMain.DA.Changed = True
            Return True

        End With


    End Function

    Private Function GetAlignment(RowIndex As Integer, ColumnIndex As Integer) As HorizontalAlignment
        ' Rows 0 to 2 have fixed alignments. Rows 3 and 4 reach no Return, so they get the enum's
        ' default value, Left. Later rows are aligned by column.
        Select Case RowIndex
            Case 0
                Return HorizontalAlignment.Center
            Case 1
                Return HorizontalAlignment.Center
            Case 2
                Return HorizontalAlignment.Right
            Case 3

            Case 4

            Case Else


                Select Case ColumnIndex
                    Case ColIndex_STT,
                         ColIndex_DVTinh,
                         Me.ColIndex_DinhMuc,
                         Me.ColIndex_SoCaTrenNam
                        Return HorizontalAlignment.Center
                    Case ColIndex_MSVT, ColIndex_TenVT
                        Return HorizontalAlignment.Left
                    Case Else
                        Return HorizontalAlignment.Right
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Set by Copy when copying throws, so that Cut keeps the cells it would otherwise clear.
    ''' </summary>
    Private _CopyFailed As Boolean

    Public Sub Cut()
        Try
            Copy()
            If _CopyFailed Then Exit Sub
            ClearSelection()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.Cut", "", Nothing)
        End Try
    End Sub

    Public Sub Copy()
        _CopyFailed = False
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub
            If RangeSelected.ColumnIndex < 0 Then Exit Sub
            If RangeSelected.RowCount < 1 Then Exit Sub
            If RangeSelected.ColumnCount < 1 Then Exit Sub

            Dim RowTxt As String = ""
            Dim txt As String = ""

            'cell editing
            If _IsEditing Then
                txt = txt_Focus.SelectedText

            Else
                ' Each row's cells are joined with tabs and the rows with new lines, and the first
                ' separator is cut off each time: a 2 by 2 range gives "a<Tab>b", a new line, then
                ' "c<Tab>d".
                For R As Integer = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1


                    RowTxt = ""
                    For C As Integer = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                        RowTxt += vbTab & _Data.Rows(R).Item(C)
                    Next
                    RowTxt = RowTxt.Substring(vbTab.Length)


                    txt += vbNewLine & RowTxt
                Next

                txt = txt.Substring(vbNewLine.Length)
            End If


            ' An empty result clears the clipboard rather than leaving old content on it.
            If txt = "" Then
                Clipboard.Clear()
            Else
                Clipboard.SetText(txt)

            End If


        Catch ex As Exception
            ' Only an exception sets the flag; returning early from the guards above leaves it
            ' False.
            _CopyFailed = True
            mEEr.Report(ex, "GridGiaM.Copy", "", Nothing)
        End Try
    End Sub



#End Region


End Class
