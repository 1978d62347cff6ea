Imports BrameNix
Imports BrameNix.Converts

Public Class Sheet

    ''' <summary>
    ''' Sheet column c is stored in data column c + 3. For example, sheet column 0 is DR(3).
    ''' </summary>
    Public Const colDeferData As Integer = 3 'các cột dữ liệu gốc đc lưu tại cột tứ 3 của bảng data
    ''' <summary>
    ''' Chiều cao cảu vùng tên cột
    ''' </summary>
    Private columnHeaderHeight As Integer = 18


#Region "Khai báo các thành phần trên Sheet"
    ''' <summary>
    ''' Tập hợp chiều rộng các cột lưu với index là ColumnIndex của column
    ''' </summary>
    Private colsRec As New Hashtable 'with index được lấy là colwith lấy từ table [ObjectList]
    ''' <summary>
    ''' Cột bắt đầu hiển thị [index bắt đầu là 0]
    ''' </summary>
    Private startColumnIndex As Integer = 0
    ''' <summary>
    ''' Cột cuối cùng có thể vẽ đc [index kết thúc là ColCount -1]
    ''' </summary>
    Private lastColumnIndex As Integer = -1
    ''' <summary>
    ''' Cột cuối cùng đang hiển thị trên màn hình
    ''' </summary>
    Private lastViewColumn As Integer = -1

    ''' <summary>
    ''' Changed by Draw to fit the digit count of the last visible row number.
    ''' </summary>
    Private rowHeaderWidth As Integer = 27

    ''' <summary>
    ''' Tập hợp chiều cao các row lưu với index là rowIndex của row
    ''' </summary>
    Private rowsRec As New Hashtable 'with index RowIndex
    ''' <summary>
    ''' Lần đâu sử dụng vào stand part là từ 0 và lưu vào HashTableRowRec
    ''' Khi sử dụng chia cắt PageHeader hoặc PageFothder thi startRowIndex mới đổi
    ''' </summary>
    Private startRowIndex As Integer = 0
    ''' <summary>
    ''' Các phần tử với index lớn hơn giá trị này đều chưa đu tính toán 
    ''' Là dòng cuối cùng có thể vẽ đc
    ''' khi lastRowIndex thay đổi thì vScrollBar phải refesh
    ''' </summary>
    Private lastRowIndex As Integer = -1
    ''' <summary>
    ''' Chiều cao mặc định của dòng
    ''' </summary>
    Private defaultRowHeight As Integer = 20
    ''' <summary>
    ''' Chiều cao của từng dòng th index là rowIndex nhưng được tính theo rowIndex đã sắp xếp
    ''' và mảng này luôn tăng dần từ đẩu đến cuối
    ''' </summary>
    Private rowHeights() As Integer
    ''' <summary>
    ''' Số dòng dữ liệu cá thể vẽ đc
    ''' </summary>
    Private viewDataRowCount As Integer


    Private defaultGridColor As Color = Color.Black
    Private headerBackColor As Color = Color.FromArgb(239, 235, 222)
    Private headerGridColor As Color = Color.FromArgb(126, 125, 104)

    Private headerActiveBackColor As Color = Color.FromArgb(255, 192, 111)
    Private headerActiveGridColor As Color = Color.FromArgb(0, 0, 128)

    Private headerSelectedColor As Color = Color.FromArgb(0, 63, 144)
    Private CellNormalBGColor As Color = Color.White
    Private CellEnableColor As Color = Color.FromArgb(255, 255, 200)
    Private CellDisableColor As Color = Color.FromArgb(214, 214, 214)
    Private CellErrorColor As Color = Color.FromArgb(255, 150, 150)
    Private CellErrorColorLight As Color = Color.FromArgb(255, 220, 220)

    ''' <summary>
    ''' Rebuilt on every Draw with the on-screen rectangles of the drawn cells, and used for hit
    ''' testing.
    ''' </summary>
    Private drawnCells As List(Of CellRange)

    ''' <summary>
    ''' Bút đánh lưới  
    ''' </summary>
    Private gridPen As New Pen(defaultGridColor)
    ''' <summary>
    ''' Bút vẽ lưới chấm chấm
    ''' </summary>
    Private gridDotPen As New Pen(defaultGridColor)

    ''' <summary>
    ''' Bút vẽ border của vùng tên cột và dòng
    ''' </summary>
    Private headerGridPen As New Pen(headerGridColor)

    ''' <summary>
    ''' Màu nền cho vùng tên cột
    ''' </summary>
    Private HeaderBGBrush As New SolidBrush(headerBackColor)

    Private CellNormalBGBrush As New SolidBrush(CellNormalBGColor)
    Private CellEnableBrush As New SolidBrush(CellEnableColor)
    Private CellDisableBrush As New SolidBrush(CellDisableColor)
    Private CellErrorBrush As New SolidBrush(CellErrorColor)


    ''' <summary>
    ''' Các Row bị mất hoặc ẩn được tính đi giúp vscroolBar hoạt động tốt hơn
    ''' HashTable lưu index của mảng trên
    ''' </summary>
    Friend vScrollMap() As Integer
    ''' <summary>
    ''' HashTable lưu index của Scrool đối với Ô trong vScrollMap với dạng RowIndex là key thì nó tra ra index của Scrool Bar trong VScrollMap
    ''' </summary>
    Private vScrollMapIndexes As New Hashtable

    ''' <summary>
    ''' Visible column indexes in order. The position in this array is the horizontal scroll bar
    ''' value, and hScrollMapIndexes maps a column index back to that position.
    ''' </summary>
    Friend hScrollMap() As Integer
    Private hScrollMapIndexes As New Hashtable

    ''' <summary>
    ''' Raised while code sets a scroll bar value, so that change can be told apart from one made by
    ''' the user.
    ''' </summary>
    Private lock_VScrollBar1_ValueChanged As Boolean = False
    Private lock_HScrollBar1_ValueChanged As Boolean = False

#End Region

#Region "Khai báo các control trên Grid"
    Private bmp As Bitmap
    Private gr As Graphics
    Private picSize As Size

    Private WithEvents pic_Main As PictureBox
    Private WithEvents txt_Focus As TextBox
    Private WithEvents cb_Focus As ComboBox
    Private WithEvents vScrollBar1 As VScrollBar
    Private WithEvents hScrollBar1 As HScrollBar
    Private WithEvents cMS_Main As ContextMenuStrip
    Private WithEvents pn_ToolBar As Panel
    Private WithEvents pn_Bottom As Panel
    Private WithEvents uFormulaBar1 As uFormulaBar
#End Region

#Region "Dữ liệu kết quả"
    ''' <summary>
    ''' Số cột cần đóng băng
    ''' </summary>
    Private freezeRowCount As Integer = 0

    Private dataT As DataTable

#End Region


#Region "Control các biến"
    Private _RangeSelected As CellRange
    Private _IsEditing As Boolean = False
    Dim _EditOnF2 As Boolean = False
    Dim _BeginEdit_Value As Object

    Private _UnRedo As New EtaUnReDo.cEtaUnReDo

#End Region


#Region "Property và Event"
    ''' <summary>
    ''' Nếu dữ liệu của grid thay đổi thì báo cho chương trình chính xử lý để liên kết dữ liệu với objList
    ''' Lưu thì lưu
    ''' </summary>
    Public Event NotifyDataChanged()

    ''' <summary>
    ''' Khi thay đổi vùng chọn
    ''' </summary>
    ''' <param name="RangeDescription"> Mô tả vùng chọn</param>
    ''' <param name="DR">Dòng dữ liệu đang đc chọn neu có</param>
    ''' <param name="Rge">Vùng đc chọn</param>
    Public Event RangeSelectionChanged(RangeDescription As String, DR As DataRow, Rge As cellRange)

    ''' <summary>
    ''' Sự kiện tĩnh dùng để chứa sink của Grid
    ''' </summary>
    ''' <param name="EventName">Tên sự kiện</param>
    ''' <param name="sender">Người gửi sự kiện</param>
    ''' <param name="EventArgs">ThamSố của sự kiện</param>
    ''' <param name="Data">Dữ liệu gửi kèm nếu có của người gửi</param>
    ''' <remarks>Hiện tại đc sử dụng trong Menu kéo thả RightClick</remarks>
    Public Event CustomEvent(EventName As String, sender As Object, EventArgs As Object, Data As Object)

    Property RangeSelected As CellRange
        Get
            Return _RangeSelected
        End Get
        Set(value As CellRange)
            _RangeSelected = value
        End Set
    End Property

    ''' <summary>
    ''' A missing table is replaced by an empty one on first read.
    ''' </summary>
    Friend Property DataTbl As DataTable
        Get
            If dataT Is Nothing Then
                dataT = New DataTable
            End If
            Return dataT
        End Get
        Set(value As DataTable)
            dataT = value
        End Set
    End Property

#End Region


#Region "Khởi tạo và gán control"

    ''' <summary>
    ''' The fields are WithEvents, so assigning a control here also attaches the Handles methods,
    ''' such as the txt_Focus key handler.
    ''' </summary>
    Friend Sub SetControls(zpic_Main As PictureBox, ztxt_Focus As TextBox, zcb_Focus As ComboBox, zVScrollBar1 As VScrollBar, zHScrollBar1 As HScrollBar, zCMS_Main As ContextMenuStrip, zpn_Bottom As Panel, zuFormulaBar1 As uFormulaBar)
        pic_Main = zpic_Main
        txt_Focus = ztxt_Focus
        cb_Focus = zcb_Focus
        vScrollBar1 = zVScrollBar1
        hScrollBar1 = zHScrollBar1
        cMS_Main = zCMS_Main
        pn_Bottom = zpn_Bottom
        uFormulaBar1 = zuFormulaBar1

    End Sub
#End Region ' Khởi tạo và gán control

#Region "Draw"


    ''' <summary>
    ''' Vẽ lưới hoasr thay đổi lưới
    ''' </summary>
    ''' <remarks>
    ''' 2 trg hợp gọi đến:
    ''' TH1: Đang thay đổi dữ liệu hoặc dữ liệu thay đổi trc khi gửi notify changeData event ra bênngoasif
    ''' </remarks>
    Friend Function Draw() As Boolean
        Try
            drawnCells = New List(Of CellRange)
            If pic_Main Is Nothing Then Return False

            picSize = pic_Main.Size
            ' A picture too small to show any row below the header draws nothing.
            If picSize.Width < 1 Or picSize.Height <= columnHeaderHeight Then Return False
            bmp = New Bitmap(pic_Main.Width, pic_Main.Height)
            gr = Graphics.FromImage(bmp)
            ' Each pass lays the rows out again, because the row header width is only known after
            ' the rows are drawn. The loop stops once the width chosen from the last visible row
            ' number matches the width the pass was drawn with.
            Do
                gr.Clear(Color.White)
                ' Row rectangles are cached in rowsRec and read back by caculateRowHeight, so they
                ' must be cleared on every pass or stale rectangles would be reused.
                RowClear()
                gr.TextContrast = 10

                gridDotPen.DashStyle = Drawing2D.DashStyle.Dot

                ' Vẽ BackGround cho vùng Header
                DrawHeadersBackground()
                ' Vẽ các tên cột hoặc số dòng
                DrawColumnHeader(startColumnIndex, ColCount - 1)

                ' vẽ data
                If dataT Is Nothing Then Return False
                DrawData()

                ' If the maxrownumber change then change the width of RowHeader
                Dim y = startRowIndex + viewDataRowCount - 1
                ' The width follows the digit count of the last visible one-based row number. For
                ' example, if rows up to index 1233 are visible, then y + 1 = 1234, which is below
                ' 10000, so the width is 34 and a width of 27 triggers one more pass.
                If y + 1 < 1000 Then
                    If rowHeaderWidth = 27 Then
                        Exit Do ' không thay đổi gì nên k cầm vẽ lại
                    End If
                    rowHeaderWidth = 27
                    rowHeaderWidth = rowHeaderWidth
                ElseIf y + 1 < 10000 Then
                    If rowHeaderWidth = 34 Then
                        Exit Do
                    End If
                    rowHeaderWidth = 34
                    rowHeaderWidth = rowHeaderWidth
                ElseIf y + 1 < 100000 Then
                    If rowHeaderWidth = 40 Then
                        Exit Do
                    End If
                    rowHeaderWidth = 40
                    rowHeaderWidth = rowHeaderWidth
                ElseIf y + 1 < 1000000 Then
                    If rowHeaderWidth = 47 Then
                        Exit Do
                    End If
                    rowHeaderWidth = 47
                    rowHeaderWidth = rowHeaderWidth
                ElseIf y + 1 < 10000000 Then
                    If rowHeaderWidth = 54 Then
                        Exit Do
                    End If
                    rowHeaderWidth = 54
                    rowHeaderWidth = rowHeaderWidth
                Else
                    ' From 10,000,000 rows on, the width is left as it is and the loop ends, so it
                    ' cannot run forever.
                    Exit Do
                End If
            Loop

            ' The previous bitmap is disposed before it is replaced.
            If pic_Main.Image IsNot Nothing Then
                pic_Main.Image.Dispose()
                pic_Main.Image = Nothing
            End If
            pic_Main.Image = bmp
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Sheet.Draw")
            Return False
        Finally
            ' Finally also runs after an early Return False or an exception, so the selection
            ' frame, the editor positions and the scroll maps are refreshed even when the grid
            ' itself was not redrawn.
            If RangeSelected IsNot Nothing Then
                DrawRangeSelected(RangeSelected)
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
            ' The scroll maps are rebuilt after every draw, so navigation always uses the current
            ' column widths and the current row set.
            RefreshScrollMap()
        End Try
    End Function


    Private Sub DrawHeadersBackground()
        'Vẽ nền cho vùng tên cột
        Dim r As New Rectangle(0, 0, picSize.Width, columnHeaderHeight)
        gr.FillRectangle(HeaderBGBrush, r)
        gr.DrawRectangle(headerGridPen, r)

        'Vẽ nền cho vùng tên hàng
        r = New Rectangle(0, 0, rowHeaderWidth, picSize.Height)
        gr.FillRectangle(HeaderBGBrush, r)
        gr.DrawRectangle(headerGridPen, r)
    End Sub

    Private Sub DrawData()
        If RowCount <= 0 Then Exit Sub

        'Vẽ từng Row từ startRowIndex trở đi
        Dim DRs() As DataRow = dataT.Select("(RowIndex>=" & startRowIndex & ")", "RowIndex")
        If DRs Is Nothing Then Exit Sub
        If DRs.Length = 0 Then Exit Sub

        Dim T As Integer = columnHeaderHeight 'ToP
        Dim drawnCel As New List(Of String) ' Dùng để xác đinh các ô đã đc vẽ chưa. phục phụ cho  hàm DrawCells.
        Dim i As Integer
        For i = 0 To DRs.Length - 1
            DrawDataRow(DRs(i), T, drawnCel)

            ' Dừng lại khi chiều cao đã lớn Height
            If pic_Main.Height <= T Then
                viewDataRowCount = i + 1
                Exit For
            End If

            viewDataRowCount = i + 1
        Next

        Dim r As New Rectangle(rowHeaderWidth, 0, ColsWidthTotal - rowHeaderWidth, 333)

#Region "Vẽ đường kẻ  phía dưới cột draw"
        gr.DrawLine(headerGridPen, 1, T, rowHeaderWidth, T)

        Dim L As Integer

        L = rowHeaderWidth

        For i = startColumnIndex To ColCount - 1
            If ColWidth(i) > 0 Then L = L + ColWidth(i)
        Next

#End Region
    End Sub

    ''' <summary>
    ''' Vẽ 1 dòng vào vị trí bắt đầu top tương đương với chiều cao của dòngđó và cũng đồng thời cùng với các cell củng dòng đó
    ''' </summary>
    Private Sub DrawDataRow(DR As DataRow, ByRef T As Integer, ByRef drawnCel As List(Of String))
        Dim rowIdx As Integer = DR("RowIndex")
        Dim height As Integer = caculateRowHeight(rowIdx, T)
        If height < 0 Then Exit Sub

        DrawCells(DR, T, rowIdx, drawnCel)

        ' vẽ ô ở cột đầu vào
        Dim r1 As New Rectangle(0, T, rowHeaderWidth, height)
        gr.FillRectangle(HeaderBGBrush, r1)
        gr.DrawRectangle(headerGridPen, r1)

        Dim r2 As New Rectangle(-2, T, rowHeaderWidth + 4, height)
        ' Row numbers are shown one-based.
        gr.DrawString(rowIdx + 1, mFonts.HeaderFont, Brushes.Black, r2, mStringFormats.StrFormatMiddleCenter)

        ' T is ByRef, so DrawData continues from the bottom of this row.
        T += height
    End Sub

    ''' <summary>
    ''' Vẽ đường lưới
    ''' vẽ text
    ''' vẽ special border : rowspan > 1 or colspan > 1; top, left, right, bot .... border
    ''' </summary>
    ''' <param name="T">Vị trí top của dòng DataRow</param>
    Private Sub DrawCells(DR As DataRow, T As Integer, rowIdx As Integer, ByRef drawnCel As List(Of String))
        Dim L As Integer
        Dim celRange As CellRange
        Dim dis As Integer = 0
        ' Negative sum of the widths left of startColumnIndex, used to shift cells left. For
        ' example, widths 50 and 60 with startColumnIndex 2 give dis = -110.
        If 0 < startColumnIndex Then
            Dim i As Integer

            For i = 0 To startColumnIndex - 1
                dis -= ColWidth(i)
            Next
        End If

        Dim key As String

        For i = 0 To ColCount - 1
            ' A key is the column label plus the row index. drawnCel is shared by every row of one
            ' draw, so a cell already covered by a span from the left or from above is skipped.
            key = ZentaLio.ABCHex(i) & rowIdx
            If drawnCel.Contains(key) Then Continue For
            If ColWidth(i) < 1 Then Continue For

            L = ColLeft(i) + dis

            ' Sheet column i is read from data column i + colDeferData.
            Dim obj = ToStr(DR(i + colDeferData))
            celRange = New CellRange(rowIdx, i, obj, Me)
            celRange.Left = L
            celRange.Top = T

            Dim j As Integer
            ' Marks every column this cell spans in its own row.
            For j = i To i + celRange.ColumnSpan - 1
                key = ZentaLio.ABCHex(j) & rowIdx
                drawnCel.Add(key)
            Next

            ' Marks the rows below that the span covers, in every column it spans.
            For j = rowIdx To rowIdx + celRange.RowSpan - 1
                For k As Integer = i To i + celRange.ColumnSpan - 1
                    key = ZentaLio.ABCHex(k) & j
                    If Not drawnCel.Contains(key) Then
                        drawnCel.Add(key)
                    End If
                Next
            Next

            celRange.Draw(gr, gridDotPen)
            drawnCells.Add(celRange)
        Next
    End Sub

    Private Function caculateRowHeight(rowIdx As Integer, ByRef T As Integer) As Integer
        ' Once a row is laid out in this draw pass, its cached height is returned and T is not
        ' used, so the first recorded top wins.
        If rowsRec.ContainsKey(rowIdx) Then Return rowsRec(rowIdx).Height
        Dim maxScan As Integer = 0
        Dim r1 As New Hashtable ' dùng để chứa các rowSpan của cell  có rowSpan > 1 được đếm đến bước nhảy áp vào

        Dim MaxHeight As Integer = 0
        Dim DR As DataRow
        'Tính toán chiều cao tối thiểu cần thiết cho 1 Dong để chứa đũ các ô
        'Mỗi dòng tìm ra các ô có kích thước lớn nhất
        DR = getDataRow(rowIdx)

        ' A stored non-zero Height overrides measuring. Null or 0 means the height is measured
        ' from the cell texts.
        If Not (DR("Height") Is DBNull.Value) Then
            MaxHeight = DR("Height")
        End If


        Dim Text As String
        Dim def As New CellRange(-1, -1, 1, 1)

        If MaxHeight = 0 Then ' chưa tính toán đối với dòng khi được tạo ra lần đầu
            For i As Integer = 0 To ColCount - 1
                ' maxScan skips columns covered by the column span of a cell to their left, so one
                ' spanned text is measured only once.
                If maxScan > 0 Then
                    'Đã biết các cột đã scan đến 
                    If i < maxScan Then Continue For
                End If
                If ColWidth(i) < 1 Then Continue For
                Text = ToStr(DR(i + colDeferData))

                def.FromStr(rowIdx, i, Text) 'tạo ra 1 đỊnh dạnh cell mới

                maxScan = i + def.ColumnSpan

                Text = def.Value
                If Text = "" Then Continue For
                Dim colW = ColWidth(i)
                If def.ColumnSpan = 1 Then
                    colW = ColWidth(i)
                ElseIf 1 < def.ColumnSpan Then
                    Dim k As Integer
                    For k = 1 To def.ColumnSpan - 1
                        colW += ColWidth(i + k)
                    Next


                End If
                ' Measuring with the column width wraps the text, so the height grows with the
                ' line count. 3 pixels are added as padding.
                Dim tempHeight As Single = gr.MeasureString(Text, def.Font, colW).Height + 3
                tempHeight = Math.Max(MaxHeight, tempHeight)

                ' A cell spanning several rows does not size this row alone. Its rows are adjusted
                ' afterwards in calRelatedRow.
                If def.RowSpan > 1 Then
                    ' nêú rowSpan >1 thì ghi nhận lại và xử lý sau
                    r1.Add(i, {def.RowSpan, CInt(tempHeight)})
                    Continue For
                End If

                If MaxHeight < tempHeight Then
                    MaxHeight = tempHeight
                End If
            Next

            ' A row is never shorter than defaultRowHeight (20), even when every cell is empty.
            If MaxHeight < defaultRowHeight Then
                MaxHeight = defaultRowHeight
            End If

        End If
        ' The row is recorded before calRelatedRow runs, so the recursive call for this same row
        ' finds it cached and stops.
        RowAdd(rowIdx, New Rectangle(0, T, rowHeaderWidth, MaxHeight))

        If 0 < r1.Count Then
            calRelatedRow(rowIdx, r1, T)
        End If


        Return RowHeight(rowIdx)
    End Function

    Private Sub calRelatedRow(rowIdx As Integer, rowspan As Hashtable, top As Integer)
        '  Nếu rowSpan >1 thì  sẽ đổ chiều dài của cell vào mỗi row đó tính sao cho đủ
        Dim rowSpanEnumerator As IDictionaryEnumerator = rowspan.GetEnumerator
        Dim Heis() As Integer
        Dim i As Integer
        Dim totalRowSpan As Integer
        Dim divided As Integer

        Dim t As Integer
        Dim extraHeight As Integer

        While rowSpanEnumerator.MoveNext
            Dim key As Object = rowSpanEnumerator.Current

            t = 0

            Heis = key.Value
            totalRowSpan = Heis(0)

            ' do chiều cao cảu cac row cung chưa đc tính toán đến lúc view hiện tại không den dc cung chưa đc thiết lập nên đàu
            ' Tính thêm các row có thể có RowSPan để tính đủ rowSpan của ô
            For i = 0 To totalRowSpan - 1
                ' Rows below that are covered by the span are laid out here ahead of drawing, each
                ' at the running top. When DrawDataRow reaches them later, it gets the cached
                ' height.
                divided = caculateRowHeight(rowIdx + i, top)
                top += divided
                t += divided
            Next

            ' Only when the spanned rows together are shorter than the height recorded for the
            ' spanning cell are their heights changed.
            If t < Heis(1) Then

                extraHeight = CInt(Math.Ceiling((Heis(1) - t) / totalRowSpan))

                'Nếu nhỏ hơn thì phân bổ độ dài còn lại vào các row chứa nó
                ' và giảm dần từ cuối lên đủ cho đến hết
                For i = 0 To totalRowSpan - 1
                    Dim rec As Rectangle = RowRec(rowIdx + i)
                    rowsRec(rowIdx + i) = New Rectangle(rec.X, rec.Y + i * extraHeight, rec.Width, rec.Height + extraHeight)
                Next

            End If
        End While


    End Sub

#End Region ' Draw

#Region "Draw Preview"
    Public Function Preview() As Bitmap


    End Function
#End Region

#Region "Thuật toán đi chuyển Cell"
    Private Sub GotoCell_Home()
        Try
            startRowIndex = vScrollMap(0)
            startColumnIndex = hScrollMap(0)
            RangeSelected.RowIndex = startRowIndex
            RangeSelected.ColumnIndex = startColumnIndex
            lock_VScrollBar1_ValueChanged = True
            vScrollBar1.Value = 0
            lock_VScrollBar1_ValueChanged = False

            hScrollBar1.Value = 0
            lock_HScrollBar1_ValueChanged = False

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Home")
        End Try

    End Sub

    Private Sub GotoCell_End()
        Try
            ' Needs at least 3 entries in both scroll maps. With fewer, the indexing throws and
            ' the exception is reported by the Catch below.
            RangeSelected.RowIndex = vScrollMap(VScrollMapLength - 1) 'được ràng buộc phải = VScrollMap(VScrollMapLength - 3)
            RangeSelected.ColumnIndex = lastColumnIndex
            ' startRowIndex is placed three entries before the end of the map.
            startRowIndex = vScrollMap(VScrollMapLength - 3)
            startColumnIndex = hScrollMap(HScrollMapLength - 3)

            ' The lock flag is raised around every value set here, marking the change as made by
            ' code rather than by the user.
            lock_VScrollBar1_ValueChanged = True
            vScrollBar1.Value = VScrollMapLength - 3
            lock_VScrollBar1_ValueChanged = False

            lock_HScrollBar1_ValueChanged = True
            hScrollBar1.Value = hScrollMapIndexes(startColumnIndex)
            lock_HScrollBar1_ValueChanged = False

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_End")
        End Try

    End Sub

    Private Sub GotoCell_FirstRow()
        Try
            startRowIndex = vScrollMap(0)
            RangeSelected.RowIndex = startRowIndex

            lock_VScrollBar1_ValueChanged = True
            vScrollBar1.Value = 0
            lock_VScrollBar1_ValueChanged = False

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstRow")
        End Try

    End Sub

    Private Sub GotoCell_LastRow()
        Try
            RangeSelected.RowIndex = vScrollMap(VScrollMapLength - 1)
            startRowIndex = vScrollMap(VScrollMapLength - 3)
            lock_VScrollBar1_ValueChanged = True
            vScrollBar1.Value = VScrollMapLength - 3
            lock_VScrollBar1_ValueChanged = False

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastRow")
        End Try

    End Sub


    Private Sub GotoCell_Left()
        Try
            ' Movement goes through hScrollMap so hidden zero-width columns are stepped over. The
            ' move stops at the first visible column.
            If RangeSelected.ColumnIndex = hScrollMap(0) Then Exit Sub
            'Nếu cột trước đó bị ẩn thì ta phải tính đến cột được vẽ trong viewBox chứ không
            'phải cột liền trước với cột đang chọn
            RangeSelected.ColumnIndex = hScrollMap(hScrollMapIndexes(RangeSelected.ColumnIndex) - 1)

            ' If the selection moved left of the view, the view scrolls back by one visible
            ' column.
            If RangeSelected.ColumnIndex < startColumnIndex Then
                startColumnIndex = hScrollMap(hScrollMapIndexes(startColumnIndex) - 1)
                lock_HScrollBar1_ValueChanged = True
                hScrollBar1.Value -= 1
                lock_HScrollBar1_ValueChanged = False
            End If

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Left")
        End Try
    End Sub

    Private Sub GotoCell_Right()
        Try

            ' At the last visible column only the scroll bar advances, and the selection stays.
            If RangeSelected.ColumnIndex = hScrollMap(HScrollMapLength - 1) Then
                If hScrollBar1.Value < hScrollBar1.Maximum Then
                    hScrollBar1.Value += 1
                End If
                Exit Sub
            End If

            RangeSelected.ColumnIndex = hScrollMap(hScrollMapIndexes(RangeSelected.ColumnIndex) + 1)
            ' lastViewColumn comes from the previous draw. It is the last column whose left edge
            ' was inside the bitmap.
            If RangeSelected.ColumnIndex > lastViewColumn Then
                lock_HScrollBar1_ValueChanged = True
                hScrollBar1.Value += 1
                startColumnIndex = hScrollMap(hScrollMapIndexes(startColumnIndex) + 1)
                lock_HScrollBar1_ValueChanged = False
            End If

            Draw()

            ' After redrawing, if the selection is still past the visible columns, the scroll bar
            ' is stepped once more without the lock.
            If lastViewColumn < RangeSelected.ColumnIndex Then
                hScrollBar1.Value += 1
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Right")
        End Try

    End Sub

    Private Sub GotoCell_Up()
        Try
            ' Row 0 is the top, so there is nowhere to move.
            If RangeSelected.RowIndex = 0 Then Exit Sub

            ' The old frame is cleared by running the same rectangle through DrawRangeSelected
            ' again with IsSelect False. It must run before RowIndex changes, while the rectangle
            ' still matches the drawn frame.
            DrawRangeSelected(RangeSelected, False)
            If RangeSelected.RowIndex > startRowIndex Then
                ' Above the first visible row, the previous entry in vScrollMap is used. At or
                ' above startRowIndex the index simply drops by one.
                RangeSelected.RowIndex = vScrollMap(vScrollMapIndexes(RangeSelected.RowIndex) - 1) ' xác định được rowindex của dòng đang chọn trong scrollBarMap
            ElseIf RangeSelected.RowIndex > 0 Then
                RangeSelected.RowIndex -= 1
            End If


            If RangeSelected.RowIndex < startRowIndex Then

                ' Scrolling is left to the scroll bar value change, without the lock. Otherwise
                ' only the frame is redrawn, with no full Draw.
                vScrollBar1.Value -= 1
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                DrawRangeSelected(RangeSelected)
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Up")
        End Try
    End Sub

    Private Sub GotoCell_Down()
        Try
            ' On the last row the view only scrolls when the selection's bottom is below the
            ' picture.
            If RangeSelected.RowIndex = vScrollMap(VScrollMapLength - 1) Then
                If RangeSelected.Bottom < pic_Main.Height Then Exit Sub
                If vScrollBar1.Value < vScrollBar1.Maximum Then
                    vScrollBar1.Value += 1
                End If
                Exit Sub
            End If

            ' Clears the old frame on its unchanged rectangle before the selection moves. See
            ' GotoCell_Up.
            DrawRangeSelected(RangeSelected, False)
            If vScrollMapIndexes(RangeSelected.RowIndex) < VScrollMapLength - 1 Then
                RangeSelected.RowIndex = vScrollMap(vScrollMapIndexes(RangeSelected.RowIndex) + 1)
            End If

            ' Scrolls when the new row is at or past the first row beyond the rows drawn. Because
            ' viewDataRowCount includes the partly visible last row, that row itself does not
            ' force a scroll.
            If (vScrollMapIndexes(startRowIndex) + viewDataRowCount) < VScrollMapLength AndAlso RangeSelected.RowIndex >= vScrollMap(vScrollMapIndexes(startRowIndex) + viewDataRowCount) Then
                vScrollBar1.Value += 1
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                DrawRangeSelected(RangeSelected)
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.GotoCell_Down")
        End Try

    End Sub

    Private Sub GotoCell_FirstColumn()
        Try
            startColumnIndex = hScrollMap(0)
            RangeSelected.ColumnIndex = startColumnIndex
            lock_HScrollBar1_ValueChanged = True
            hScrollBar1.Value = 0

            lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn")
        End Try
    End Sub

    Private Sub GotoCell_LastColumn()
        Try
            startColumnIndex = hScrollMap(HScrollMapLength - 3)
            RangeSelected.ColumnIndex = hScrollMap(HScrollMapLength - 1)
            lock_HScrollBar1_ValueChanged = True
            hScrollBar1.Value = hScrollMapIndexes(startColumnIndex)
            lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastColumn")
        End Try
    End Sub
#End Region

#Region "Xử lý XData"

    Friend Sub Pic_Main_MouseDoubleClick(e As System.Windows.Forms.MouseEventArgs)
        Try
            ' Double-clicks on the column header band do not start editing.
            If e.Y > columnHeaderHeight Then ' Phai vẽ lại linh động theo chiều cao của row thuats toán cũ
                If RangeSelected Is Nothing Then Exit Sub
                txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)

                BeginEdit()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "WorkSheet.Pic_Main_MouseDoubleClick")
        End Try
    End Sub
    ''' <summary>
    ''' Lấy Thông tin về canh lề trái phải giữa cho cả vùng nhập liệu và text control
    ''' </summary>
    Private Function GetAlignment(RowIndex As Integer, ColumnIndex As Integer) As HorizontalAlignment
        If dataT IsNot Nothing AndAlso 0 < dataT.Rows.Count Then
            Dim Exp = ToStr(getDataRow(RowIndex)(ColumnIndex + colDeferData))
            Dim celRange As New CellRange(RowIndex, ColumnIndex, Exp)

            ' Alignment 1 is centre, 2 is right, and any other value is left.
            Select Case celRange.Alignment
                Case 1
                    Return HorizontalAlignment.Center
                Case 2
                    Return HorizontalAlignment.Right
                Case Else
                    Return HorizontalAlignment.Left
            End Select
        Else
            Return HorizontalAlignment.Left
        End If


    End Function

    Private Function IsReadOnlyCell(RowIndex As Integer, ColumnIndex As Integer) As Boolean

        Return False

    End Function

    ''' <summary>
    ''' bắt đầu bật txt_Focus thay cho Range hiện tại đển sửa dữ liệu text
    ''' </summary>
    Private Sub BeginEdit()
        Try
            ' Editing needs a selected cell with non-negative indexes that is not locked.
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub
            If RangeSelected.ColumnIndex < 0 Then Exit Sub
            If RangeSelected.Lock Then Exit Sub

            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Exit Sub
            'Kích hoạt chế độ nhập Text
            With txt_Focus
                .ForeColor = Color.Black
                .CharacterCasing = CharacterCasing.Normal
                ' Inset by one pixel on each side so the cell's grid lines stay visible around the
                ' editor.
                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                .Font = mFonts.CellFont
                Dim S = ToStr(getDataRow(RangeSelected.RowIndex)(RangeSelected.ColumnIndex + colDeferData))
                If S Is Nothing Then
                    S = ""
                Else
                    S = S
                    Dim celRange As New CellRange(-1, -1, 1, 1)
                    celRange.FromStr(1, 1, S)
                    S = ToStr(celRange.Value)
                End If
                ' Saved so EndEdit can tell whether the text actually changed.
                _BeginEdit_Value = S
                .Text = S
                .Width = RangeSelected.Width - 1
                .Height = RangeSelected.Height - 1
                ' The caret goes to the end of the existing text.
                If .Text <> "" Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If

            End With

            _IsEditing = True
        Catch ex As Exception
            mEEr.Report(ex, "Sheet.BeginEdit")
        End Try
    End Sub

    Private Sub CancelEdit()
        ' The text box is moved off-screen instead of hidden, so it stays focusable and keeps
        ' receiving the grid's keystrokes.
        txt_Focus.Left = 0 - txt_Focus.Width - 3
        _IsEditing = False
        txt_Focus.Text = ""
    End Sub

    Private Sub EndEdit()
        Try
            ' Unchanged text writes nothing, stores no undo step and raises no event.
            If _BeginEdit_Value = txt_Focus.Text Then
                CancelEdit()
                Exit Sub
            End If

            If _IsEditing Then
                txt_Focus.Left = 0 - txt_Focus.Width - 3
                _IsEditing = False
                If RangeSelected Is Nothing Then Exit Sub
                Dim RowIndex = RangeSelected.RowIndex
                Dim DR = getDataRow(RowIndex)

                If DR Is Nothing Then Exit Sub

                'Prepare UnRedo -----Before-------------
                Dim unRedoItem As EtaUnReDo.cEtaUnReDoItem = Nothing

                ' The before-snapshot must be taken before the row is written, or undo would
                ' restore the edited value.
                unRedoItem = New EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", EtaDataTable.mDataTable.Clone(dataT), Nothing, Nothing)
                ' '-----End Before--------------------
                Dim Exp As New CellRange(-1, -1, 1, 1)
                ' The existing cell string is parsed first so its other settings are kept and only
                ' Value is replaced.
                Exp.FromStr(1, 1, ToStr(DR(RangeSelected.ColumnIndex + colDeferData)))


                Exp.Value = txt_Focus.Text

                DR(RangeSelected.ColumnIndex + colDeferData) = Exp.ToStrX()

                ' AcceptChanges marks the edited row Unchanged.
                dataT.AcceptChanges()
                txt_Focus.Text = ""
                ' The after-snapshot is stored only after the row has been written.
                Draw()
                'Notify Data Changed
                _UnRedo.Store(unRedoItem, EtaDataTable.mDataTable.Clone(dataT))
                'Save--------------End ----------
                RaiseEvent NotifyDataChanged()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.EndEdit")
        End Try
    End Sub
#End Region

#Region "Xử lý trên picMain"
    'Thuật toán vẽ đường kẻ
    'Thuật toán chuyển đổi con trỏ

    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Enter
                    ' Suppressing the key press keeps Enter from reaching the text box.
                    e.SuppressKeyPress = True
                    If _IsEditing Then EndEdit()
                    GotoCell_Down()
                Case Keys.Down
                    e.SuppressKeyPress = True
                    If _IsEditing Then EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastRow()
                    Else
                        GotoCell_Down()
                    End If
                Case Keys.Up
                    e.SuppressKeyPress = True
                    If _IsEditing Then EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstRow()
                    Else
                        GotoCell_Up()
                    End If
                Case Keys.Left
                    ' Arrow keys stay inside the text only when both _IsEditing and _EditOnF2 are
                    ' set. Otherwise the edit is committed and the selection moves.
                    If _IsEditing And _EditOnF2 Then
                    Else
                        e.SuppressKeyPress = True
                        EndEdit()
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_FirstColumn()
                        Else
                            GotoCell_Left()
                        End If
                    End If
                Case Keys.Right
                    If _IsEditing And _EditOnF2 Then
                    Else
                        e.SuppressKeyPress = True
                        EndEdit()
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_LastColumn()
                        Else
                            GotoCell_Right()
                        End If
                    End If
                Case Keys.Next
                    If _IsEditing Then
                    Else
                        ' Page Down moves by viewDataRowCount entries in the map, clamped to the
                        ' end. For example, position 40 with 25 visible rows and 50 entries gives
                        ' min(65, 49) = 49.
                        Dim Page As Integer = Math.Min(vScrollMapIndexes(RangeSelected.RowIndex) + viewDataRowCount, VScrollMapLength - 1)
                        RangeSelected.RowIndex = vScrollMap(Page)
                        ' If the value is unchanged, ValueChanged does not fire, so Draw is called
                        ' directly.
                        If vScrollBar1.Value = Page Then
                            Draw()
                        Else
                            vScrollBar1.Value = Page
                        End If
                    End If
                Case Keys.Prior
                    If _IsEditing Then
                    Else
                        ' Page Up, clamped at map position 0.
                        Dim Page As Integer = Math.Max(vScrollMapIndexes(RangeSelected.RowIndex) - viewDataRowCount, 0)
                        RangeSelected.RowIndex = vScrollMap(Page)
                        If vScrollBar1.Value = Page Then
                            Draw()
                        Else
                            vScrollBar1.Value = Page
                        End If
                    End If

                Case Keys.Home
                    If _IsEditing Then
                    Else
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_Home()
                        Else
                            GotoCell_FirstColumn()
                        End If
                    End If
                Case Keys.End
                    If _IsEditing Then
                    Else
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            GotoCell_End()
                        Else
                            GotoCell_LastColumn()
                        End If
                    End If
                Case Keys.Escape
                    If _IsEditing Then
                        CancelEdit()
                    Else

                    End If
                Case Keys.F2
                    If _IsEditing Then
                    Else
                        e.SuppressKeyPress = True
                        BeginEdit()
                    End If
                ' Any other key, without Ctrl or Alt, starts editing. The key is not suppressed,
                ' so its character reaches the text box after BeginEdit has filled it.
                Case Else
                    If _IsEditing Then
                    Else
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            Exit Select
                        End If
                        If My.Computer.Keyboard.AltKeyDown Then
                            Exit Select
                        End If
                        ' Typing always edits a single cell, so a multi-cell selection collapses
                        ' to its top-left cell.
                        RangeSelected.RowSpan = 1
                        RangeSelected.ColumnSpan = 1
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                        BeginEdit()
                    End If
            End Select

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.KeyDown")
        End Try
    End Sub
#End Region

#Region "Tạo ra một vùng chọn trên grid"

    ''' <summary>
    ''' Vẽ vùng chọn va loại bỏ chế độ chọn
    ''' </summary>
    ''' <param name="Rge">Vùng có RowIndex lời hơn hoặc bằng 0</param>
    Friend Sub DrawRangeSelected(ByRef Rge As CellRange, Optional IsSelect As Boolean = True)
        If Rge Is Nothing Or pic_Main.Image Is Nothing Then Exit Sub

        Dim r = GetRectangle(Rge)
        Rge.Rectangle = r
        ' An empty rectangle, for a row not laid out in this draw, skips the inversion.
        If r.Height > 0 And r.Width > 0 Then
            InvertColorRectangle(pic_Main.Image, r)

            ' gr is pointed at the displayed image, so the header highlighting that follows lands
            ' on the bitmap the user sees.
            If gr IsNot Nothing Then gr.Dispose()
            gr = Graphics.FromImage(pic_Main.Image)
        End If

        If columnHeaderHeight > 0 AndAlso r.Width > 0 Then
            DrawSelectedColumnHeader(Rge.ColumnIndex, Rge.ColumnIndex + Rge.ColumnSpan - 1, IsSelect)
        End If

        If rowHeaderWidth > 0 AndAlso r.Height > 0 Then
            DrawSelectedRowHeader(Rge.RowIndex, Rge.RowIndex + Rge.RowSpan - 1, IsSelect)
        End If

    End Sub

    ''' <summary>
    ''' Chuyển đổi màu của vung chọn khi đổi nó được chọn
    ''' </summary>
    ''' <param name="bm">Hình ảnh muon convert</param>
    ''' <param name="rec">vùng</param>
    Friend Function InvertColorRectangle(ByRef bm As Bitmap, rec As Rectangle) As Boolean

        If rec.Width <= 0 Then Return False
        If rec.Height <= 0 Then Return False

        Dim i As Integer
        Dim j As Integer
        Dim C As Color

        'Vẽ cây thước vùng chọn theo 3 đường bao trên, dưới, trái, phải
        For i = rec.Top - 1 To rec.Top + 1
            If i <= columnHeaderHeight Then
            ElseIf i < bm.Height Then
                For j = rec.Left + 2 To rec.Right + 1
                    If j >= bm.Width Then Exit For
                    C = bm.GetPixel(j, i)
                    C = InvertColor(C)
                    bm.SetPixel(j, i, C)
                Next
            End If
        Next

        For i = rec.Bottom - 1 To rec.Bottom + 1
            If i >= bm.Height Then
            Else
                For j = rec.Left + 2 To rec.Right - 4
                    If j >= bm.Width Then Exit For
                    C = bm.GetPixel(j, i)
                    C = InvertColor(C)
                    bm.SetPixel(j, i, C)
                Next
            End If
        Next

        ' Ranges shorter than 3 pixels get only the top and bottom edges.
        If rec.Height < 3 Then Return True

        For j = rec.Left - 1 To rec.Left + 1
            ' Pixels inside the row header band are skipped so the row numbers stay untouched.
            If j <= rowHeaderWidth Then
            ElseIf j < bm.Width Then
                For i = rec.Top - 1 To rec.Bottom + 1
                    If i <= columnHeaderHeight Then
                    Else
                        If i >= bm.Height Then Exit For
                        C = bm.GetPixel(j, i)
                        C = InvertColor(C)
                        bm.SetPixel(j, i, C)
                    End If
                Next
            End If
        Next

        For j = rec.Right - 1 To rec.Right + 1
            If j >= bm.Width Then Exit For

            For i = rec.Top + 2 To rec.Bottom + 2
                If i <= columnHeaderHeight Then
                Else
                    If i >= bm.Height Then Exit For
                    C = bm.GetPixel(j, i)
                    C = InvertColor(C)
                    bm.SetPixel(j, i, C)
                End If
            Next
        Next


        'Vẽ cục mốc ở góc phải dưới
        If rec.Bottom - 3 < bm.Height Then
            ' Bottom-right handle: a short horizontal mark at Bottom-3 and two vertical marks at
            ' Right-2 and Right+2.
            If rec.Right - 2 < bm.Width Then
                For j = rec.Right - 1 To rec.Right + 1
                    If j >= bm.Width Then
                    Else
                        C = bm.GetPixel(j, rec.Bottom - 3)
                        C = InvertColor(C)
                        bm.SetPixel(j, rec.Bottom - 3, C)
                    End If
                Next
            End If
        End If

        i = rec.Right - 2
        If i < bm.Width Then
            If rec.Bottom - 2 < bm.Height Then
                For j = rec.Bottom - 2 To rec.Bottom + 2
                    If j >= bm.Height Then Exit For
                    C = bm.GetPixel(i, j)
                    C = InvertColor(C)
                    bm.SetPixel(i, j, C)
                Next
            End If
        End If

        i = rec.Right + 2
        If i < bm.Width Then
            If rec.Bottom - 2 < bm.Height Then
                For j = rec.Bottom - 2 To rec.Bottom + 2
                    If j >= bm.Height Then Exit For
                    C = bm.GetPixel(i, j)
                    C = InvertColor(C)
                    bm.SetPixel(i, j, C)
                Next
            End If
        End If
        Return True

    End Function

    Friend Function GetRectangle(RowIndex As Integer, ColumnIndex As Integer) As Rectangle
        Dim R1 = RowRec(RowIndex)
        Dim R2 = ColRec(ColumnIndex)
        ' Uses the unshifted column left, without the horizontal scroll offset.
        Return New Rectangle(R2.Left, R1.Top, R2.Width, R1.Height)

    End Function

    Private Function GetRange(p As Point) As CellRange

        ' Cells drawn in the last pass are tried first, so a click anywhere in a merged cell
        ' returns the whole merged range.
        For Each Rge As CellRange In drawnCells
            If Rge.Top <= p.Y And Rge.Bottom >= p.Y _
                AndAlso Rge.Left <= p.X And
                Rge.Right >= p.X Then
                Return Rge
            End If

        Next

        ' Outside any drawn cell, a 1x1 range is built from the row and column found at the point.
        Dim oneRange As New CellRange(-1, -1, 1, 1)
        oneRange.RowIndex = GetRowIndexFromY(p.Y)
        oneRange.ColumnIndex = GetColumnIndexFromX(p.X)
        oneRange.Rectangle = GetRectangle(oneRange)

        Return oneRange
    End Function

    Private Function GetRange(R1 As CellRange, R2 As CellRange) As CellRange

        ' An invalid range on either side yields the other range unchanged.
        If R1.RangeOK = False Then Return R2
        If R2.RangeOK = False Then Return R1


        Dim RowIndex1 As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim RowIndex2 As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim ColumnIndex1 As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim ColumnIndex2 As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)

        ' The bounding box of both ranges. For example, rows 5-6 / column 2 together with row 8 /
        ' column 4 give RowIndex 5, ColumnIndex 2, 4 rows, 3 columns.
        Dim oneRange As New CellRange(RowIndex1, ColumnIndex1, RowIndex2 - RowIndex1 + 1, ColumnIndex2 - ColumnIndex1 + 1)

        oneRange.Rectangle = GetRectangle(oneRange)
        Return oneRange

    End Function

    Friend Function GetRectangle(Rge As CellRange) As Rectangle
        If Rge Is Nothing Then Return Nothing

        Dim RowIndex As Integer = -1

        ' The top comes from the first spanned row that has been laid out. If none of them has, an
        ' empty rectangle is returned and callers draw no frame.
        For i As Integer = 0 To Rge.RowSpan - 1
            If rowsRec.ContainsKey(Rge.RowIndex + i) Then
                RowIndex = Rge.RowIndex + i
                Exit For
            End If

        Next

        If RowIndex = -1 Then
            Return Nothing
        End If

        Dim dis As Integer = 0
        If 0 < startColumnIndex Then
            Dim i As Integer

            For i = 0 To startColumnIndex - 1
                dis -= ColWidth(i)
            Next
        End If

        Dim L As Integer = ColLeft(Rge.ColumnIndex)
        Dim R As Integer = ColRight(Rge.ColumnIndex + Rge.ColumnSpan - 1)
        Dim T As Integer = RowTop(RowIndex)
        Dim B As Integer = RowBottom(Rge.RowIndex + Rge.RowSpan - 1)


        ' x is shifted by the scroll offset. For example, ColLeft 137 with dis -110 draws at 27,
        ' the left edge of the data area when rowHeaderWidth is 27.
        Return New Rectangle(L + dis, T, R - L, B - T)
    End Function

#End Region


#Region "Quản lý dữ liệu trên các dòng Row và trả các tham số về đúng dòng"


    ''' <summary>
    ''' Lấy ra DataRow với index=RowIndex
    ''' </summary>
    Public Function getDataRow(RowIndex As Integer) As DataRow
        If dataT Is Nothing Then Return Nothing
        ' RowIndex becomes the primary key on first use so Rows.Find can look rows up by it.
        ' RowIndex values must be unique or setting the key throws.
        If dataT.PrimaryKey Is Nothing Or dataT.PrimaryKey.Length <= 0 Then dataT.PrimaryKey = {dataT.Columns("RowIndex")}
        Return dataT.Rows.Find(RowIndex)
    End Function

    Public Sub RowClear() ' xoa du lieu trong ArrayList
        rowsRec = New Hashtable
        lastRowIndex = -1


    End Sub

    Friend ReadOnly Property RowCount() As Integer
        Get
            If dataT Is Nothing Then Return 0
            Return dataT.Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' Thêm một phần tử vào mảng với key là rowIndex và Value là thông tin về Rec, Height
    ''' </summary>
    Friend Sub RowAdd(RowIndex As Integer, Rec As Rectangle)
        ' The first rectangle recorded for a row is kept. lastRowIndex tracks the furthest row
        ' laid out.
        If Not rowsRec.ContainsKey(RowIndex) Then
            rowsRec.Add(RowIndex, Rec)
            lastRowIndex = Math.Max(lastRowIndex, RowIndex)
        End If
    End Sub

    Friend Function RowRec(rowIdx As Integer) As Rectangle
        ' A row not yet laid out at or below startRowIndex collapses to the bottom of row
        ' startRowIndex - 1.
        If Not rowsRec.ContainsKey(rowIdx) Then
            'tạm coi là chưa view tới đoạn này nếu nguyên cục đơn giản top = bottom của ô bên trên gần nhất đã resize
            If rowIdx >= startRowIndex Then
                'Không bằng ô bắt đầu thì bottom của ô trước đó
                Return New Rectangle(0, rowsRec(startRowIndex - 1).Bottom, 0, 0)
            Else
                'Đơn giản là bằng -1
                Return Nothing
            End If
        Else
            Return rowsRec(rowIdx)
        End If
    End Function

    Friend Function RowTop(RowIndex As Integer, Optional DefaultValue As Integer = -1) As Integer
        ' Rows not laid out give the bottom of row startRowIndex - 1 when startRowIndex > 0,
        ' otherwise DefaultValue.
        If Not rowsRec.ContainsKey(RowIndex) Then
            'tạm coi là chưa view tới đoạn này nếu nguyên cục đơn giản top = bottom của ô bên trên gần nhất đã resize
            If RowIndex >= startRowIndex Then
                'Không bằng ô bắt đầu thì bottom của ô trước đó
                If 0 < startRowIndex Then
                    Return rowsRec(startRowIndex - 1).Bottom
                Else
                    Return DefaultValue
                End If
            Else
                'Đơn giản là bằng -1
                Return DefaultValue
            End If
        Else
            Return rowsRec(RowIndex).Top
        End If
    End Function

    Friend Function RowBottom(RowIndex As Integer, Optional DefaultValue As Integer = -1) As Integer
        If Not rowsRec.ContainsKey(RowIndex) Then
            'tạm coi là chưa view tới đoạn này nếu nguyên cục đơn giản top = bottom của ô bên trên gần nhất đã resize
            If RowIndex >= startRowIndex Then
                'Không bằng ô bắt đầu thì bottom của ô trước đó
                If 0 < startRowIndex Then
                    Return RowBottom(lastRowIndex, DefaultValue)
                Else
                    Return DefaultValue
                End If
            Else
                'Đơn giản là bằng -1
                Return DefaultValue
            End If
        Else
            Return rowsRec(RowIndex).Bottom
        End If

    End Function

    Friend Function RowHeight(RowIndex As Integer, Optional DefaultValue As Integer = -1) As Integer
        If Not rowsRec.ContainsKey(RowIndex) Then
            Return DefaultValue
        Else
            Return rowsRec(RowIndex).Height
        End If
    End Function

    Friend Function GetRowIndexFromY(y As Integer, Optional DefaultValue As Integer = -1) As Integer
        If rowsRec.Count = 0 Then Return DefaultValue
        Dim Data(rowsRec.Count - 1) As Integer
        ' Hashtable key order is arbitrary. On a shared border the matching row depends on
        ' enumeration order, because both Top and Bottom are inclusive.
        rowsRec.Keys.CopyTo(Data, 0)
        For i As Integer = 0 To Data.Length - 1
            Dim R As Rectangle = rowsRec(Data(i))
            If R.Top <= y And R.Bottom >= y Then
                Return Data(i)
            End If

        Next

        ' Below every laid-out row, the furthest laid-out row is returned.
        Return lastRowIndex
    End Function
    Friend Sub ReDrawRowHeaderCell(RowIndex As Integer, Top As Integer, RowHeaderWidth As Integer, Height As Integer)
        If Height = 0 Then Exit Sub

        Dim r1 As New Rectangle(0, Top, RowHeaderWidth, Height)
        gr.FillRectangle(HeaderBGBrush, r1)
        gr.DrawRectangle(headerGridPen, r1)
        Dim r2 As New Rectangle(-2, Top, RowHeaderWidth + 4, Height)

        gr.DrawString(RowIndex + 1, mFonts.HeaderFont, Brushes.Black, r2, mStringFormats.StrFormatBottomCenter)

    End Sub

    Friend Sub DrawSelectedRowHeader(RowIndex1 As Integer, RowIndex2 As Integer, Optional IsSelect As Boolean = True)
        Try
            If rowHeaderWidth = 0 Then Exit Sub

            Dim i As Integer
            Dim j As Integer
            i = RowIndex1
            j = RowIndex2
            If i > j Then
                i = RowIndex2 : j = RowIndex1
            End If

            ' Rows 0 to 4 are exempt from the scrolled-off check. A range lying wholly above the
            ' view is not highlighted.
            If j > 4 And j < startRowIndex Then Exit Sub
            If i > 4 And i < startRowIndex Then
                i = startRowIndex
            End If

            'Tìm ra đỉnh đầu trên cùng
            Dim T1 As Integer = RowTop(i)

            'Nếu T1 = -1 thì bắt đầu vẽ từ đỉnh đến dưới của viewBox thoy
            ' Đặc biệt là xử lý RowSpan > 1
            If T1 <= 0 Then

                ' A row with no known top (not laid out, or at the very top) gets no highlight.
                Exit Sub
            Else

                Dim T2 As Integer = RowBottom(j)

                'Nếu T2 = -1 thì bắt đầu vẽ đến đáy dưới của viewBox thoy
                ' Đặc biệt là xử lý RowSpan > 1

                If T2 <= T1 Then
                    Exit Sub
                Else
                    Dim r1 As New Rectangle(1, T1 + 1, rowHeaderWidth - 1, T2 - T1 - 1)
                    Dim gp As Pen
                    If IsSelect Then
                        gp = New Pen(headerActiveGridColor)
                        Using br As New SolidBrush(headerActiveBackColor)
                            gr.FillRectangle(br, r1)
                        End Using
                    Else
                        gp = New Pen(headerGridColor)
                        gr.FillRectangle(HeaderBGBrush, r1)
                    End If

                    gr.DrawLine(gp, rowHeaderWidth, T1 + 1, rowHeaderWidth, T2)

                    Dim Top As Integer = T1
                    Dim r2 As Rectangle

                    Dim sRow As Integer
                    For sRow = i To j
                        i = sRow
                        ' Stops at the last laid-out row, since later rows have no height yet.
                        If i > lastRowIndex Then Exit For '  Phan tử này đã chưa đc tính toán

                        If RowHeight(i) <= 0 Then Continue For
                        r2 = New Rectangle(-2, Top, rowHeaderWidth + 4, RowHeight(i))
                        gr.DrawString(sRow + 1, mFonts.HeaderFont, Brushes.Black, r2, mStringFormats.StrFormatBottomCenter)


                        Top += RowHeight(i)


                        gr.DrawLine(gp, 1, Top, rowHeaderWidth - 1, Top)
                    Next
                    gp.Dispose()

                End If

            End If
        Catch

        End Try


    End Sub


#End Region


#Region "Quản lý Col và Row kích thước của mỗi Cột và khu vực đẩu cột"
    Friend Sub ColClear()
        colsRec = New Hashtable
        lastColumnIndex = -1

    End Sub

    ''' <summary>
    ''' Thêm vào cột trên view dựa vào 1 mảng chiều rộng và chiều dài cái cuối cùng của các cột đó
    ''' </summary>
    ''' <param name="ColWidths">Mảng các chiều rộng của các cột</param>
    Public Sub SetColumns(ColWidths() As Integer, Optional RowHeaderWidth As Integer = 0)

        ' Gán các column giá trị đầu tiên và Rect của viewBox
        colsRec = New Hashtable
        If ColWidths Is Nothing Then Exit Sub

        Dim left As Integer
        Dim rec As Rectangle
        Dim i As Integer

        left = RowHeaderWidth
        ' A RowHeaderWidth of 0 falls back to the current rowHeaderWidth.
        If left = 0 Then left = Me.rowHeaderWidth


        For i = 0 To ColWidths.Length - 1
            rec = New Rectangle
            ' Zero widths stay zero, and such columns count as hidden everywhere. Other widths get
            ' cColumn.hightScreen added, so later lefts include it.
            If ColWidths(i) = 0 Then
                rec = New Rectangle(left, 0, ColWidths(i), columnHeaderHeight)
            Else
                rec = New Rectangle(left, 0, ColWidths(i) + cColumn.hightScreen, columnHeaderHeight)
            End If

            left = left + rec.Width


            colsRec.Add(i, rec)
        Next i
        ' Columns are 0 to ColWidths.Length - 1, laid out left to right with no gaps.
        lastColumnIndex = ColWidths.Length - 1
    End Sub

    Friend ReadOnly Property ColCount() As Integer
        Get
            If colsRec Is Nothing Then Return 0
            Return colsRec.Count
        End Get
    End Property

    Friend Sub ColAdd(ColIndex As Integer, Rec As Rectangle)

        ' Hashtable.Add throws if ColIndex already exists.
        colsRec.Add(ColIndex, Rec)
        lastColumnIndex = Math.Max(lastColumnIndex, ColIndex)
    End Sub

    ''' <summary>
    ''' Lấy ra thông tin về kích thước cột có index bằng colIndex
    ''' </summary>
    ''' <remarks>Sử dụng trong hàm toạ Form 11 Phụ lục</remarks>
    Friend Function ColRec(ColIndex As Integer) As Rectangle
        If Not colsRec.ContainsKey(ColIndex) Then
            Return Nothing
        Else
            Return colsRec(ColIndex)
        End If
    End Function

    Friend Sub ColRecWith(ColIdex As Integer, colWith As Double)
        ' Only existing columns can be resized.
        If Not colsRec.ContainsKey(ColIdex) Then Throw New ArgumentOutOfRangeException("index", "value out of range")

        Dim newRec As New Rectangle(ColLeft(ColIdex), ColRight(ColIdex), colWith, ColRec(ColIdex).Height)
        colsRec(ColIdex) = newRec

        ' Rebuilding from column 0 shifts every column to the right of the resized one.
        reDefineReg()

    End Sub

    Private Sub reDefineReg()
        ' Lefts are recomputed consecutively from column 0's left. Widths are kept and Y is reset
        ' to 0.
        Dim left As Integer = colsRec(0).Left

        For i = 0 To ColCount - 1

            Dim rec As New Rectangle(left, 0, ColWidth(i), ColRec(i).Height)
            left = rec.Width + left
            colsRec(i) = rec
        Next
    End Sub

    ''' <summary>
    ''' Lấy thông tin về toạ độ left xuất phát của cột có index colIndex
    ''' </summary>
    ''' <param name="DefaultValue">= -1 nếu thông tin chưa đc thiết lập</param>
    Friend Function ColLeft(ColIndex As Integer, Optional DefaultValue As Integer = -1) As Integer
        If Not colsRec.ContainsKey(ColIndex) Then
            Return DefaultValue
        Else
            Return colsRec(ColIndex).Left
        End If
    End Function

    Friend Function ColRight(ColIndex As Integer, Optional DefaultValue As Integer = -1) As Integer
        If Not colsRec.ContainsKey(ColIndex) Then
            Return DefaultValue
        Else
            Return colsRec(ColIndex).Right
        End If
    End Function
    ''' <summary>
    ''' Chiều rộng của cột colIndex
    ''' </summary>
    ''' <param name="defaultValue"> chiều rộng nếu chưa thiết lập</param>
    Friend Function ColWidth(ColIndex As Integer, Optional defaultValue As Integer = -1) As Integer
        If Not colsRec.ContainsKey(ColIndex) Then
            Return defaultValue
        Else
            Return colsRec(ColIndex).Width
        End If
    End Function

    Friend Function ColsWidth(ColIndex1 As Integer, ColIndex2 As Integer, Optional DefaultValue As Integer = 0) As Integer
        If ColIndex2 < ColIndex1 Then Return DefaultValue
        If Not colsRec.ContainsKey(ColIndex1) Then
            Return DefaultValue
        ElseIf Not colsRec.ContainsKey(ColIndex2) Then
            Return DefaultValue
        Else
            ' The span includes any hidden columns in between, at zero width.
            Return colsRec(ColIndex2).Right - colsRec(ColIndex1).Left
        End If
    End Function

    Friend Function ColsWidthTotal()

        If ColCount = 0 Then
            Return 0
        Else
            Return colsRec(ColCount - 1).Right
        End If

    End Function

    Friend Function GetColumnIndexFromX(x As Integer, Optional DefaultValue As Integer = -1) As Integer
        If ColCount = 0 Then Return DefaultValue
        Dim Data(ColCount - 1) As Integer
        Dim i As Integer

        colsRec.Keys.CopyTo(Data, 0)


        For i = 0 To Data.Length - 1
            Dim R As Rectangle = colsRec(Data(i))
            If R.Left <= x And R.Right >= x Then
                Return Data(i)
            End If

        Next
        ' Past every column, the last column with a width above 0 is returned.
        If 0 < lastColumnIndex Then
            For j = lastColumnIndex To 0 Step -1
                If ColWidth(j) > 0 Then Return j
            Next
        End If

        Return DefaultValue
    End Function

    Friend Sub DrawSelectedColumnHeader(ColumnIndex1 As Integer, ColumnIndex2 As Integer, Optional IsSelect As Boolean = True)
        If columnHeaderHeight = 0 Then Exit Sub
        Dim i As Integer = ColumnIndex1
        Dim j As Integer = ColumnIndex2
        If i > j Then
            i = ColumnIndex2 : j = ColumnIndex1
        End If

        Dim dis As Integer = 0
        If 0 < startColumnIndex Then
            ' dis is positive here and subtracted, where DrawCells and GetRectangle add a negative
            ' value.
            For k = 0 To startColumnIndex - 1
                If ColWidth(k) > 0 Then dis += ColWidth(k)
            Next
        End If
        Dim L As Integer = ColLeft(i) - dis
        ' A start column scrolled off to the left leaves the column header unhighlighted.
        If L < 0 Then Exit Sub
        Dim R As Integer = ColRight(j) - dis


        If R <= L Then Exit Sub

        Dim r1 As New Rectangle(L + 1, 1, R - L - 1, columnHeaderHeight - 1)
        Dim gp As Pen
        If IsSelect Then
            gp = New Pen(headerActiveGridColor)
            Using br As New SolidBrush(headerActiveBackColor)
                gr.FillRectangle(br, r1)
            End Using
        Else
            gp = New Pen(headerGridColor)
            gr.FillRectangle(HeaderBGBrush, r1)
        End If


        gr.DrawLine(gp, L + 1, columnHeaderHeight, R, columnHeaderHeight)
        gp.Dispose()

        DrawColumnHeader(i, j)
    End Sub


    Private Sub DrawColumnHeader(colIndex1 As Integer, colIndex2 As Integer)
        If colIndex1 < startColumnIndex Then colIndex1 = startColumnIndex


        Dim dis As Integer = 0
        If 0 < startColumnIndex Then
            For i = 0 To startColumnIndex - 1
                If ColWidth(i) > 0 Then dis += ColWidth(i)
            Next
        End If
        Dim r As Rectangle
        For j = colIndex1 To colIndex2
            If ColWidth(j) > 0 Then
                r = New Rectangle(ColRec(j).X - dis, ColRec(j).Y, ColRec(j).Width, ColRec(j).Height)
                gr.DrawString(ZentaLio.ABCHex(j), mFonts.HeaderFont, Brushes.Black, r, mStringFormats.StrFormatMiddleCenter)
                gr.DrawLine(headerGridPen, r.X, 1, r.X, columnHeaderHeight - 1)
                ' lastViewColumn ends as the last column whose left edge lies inside the bitmap.
                ' GotoCell_Right depends on it.
                If r.Left < bmp.Width Then lastViewColumn = j
            End If
        Next
    End Sub

    ''' <summary>
    ''' Neither setter redraws. The new start takes effect on the next Draw.
    ''' </summary>
    Public WriteOnly Property setStartColumnIndex() As Integer
        Set(ByVal value As Integer)
            startColumnIndex = value

        End Set
    End Property

    Public WriteOnly Property setStartRow() As Integer
        Set(ByVal value As Integer)
            startRowIndex = value

        End Set
    End Property

#End Region

#Region "Xử lý vScrollBar và hScrollBar"

    Public ReadOnly Property VScrollMapLength() As Integer
        Get
            If vScrollMap Is Nothing Then Return 0
            Return vScrollMap.Length
        End Get
    End Property

    ''' <summary>
    ''' Lấy index của Scrool Bar trong VScrollMap
    ''' </summary>
    Default Public ReadOnly Property VScrollMapIndex(RowIndex As Integer) As Integer
        Get
            If vScrollMapIndexes Is Nothing Then Return -1
            If Not vScrollMapIndexes.ContainsKey(RowIndex) Then Return -1
            Return vScrollMapIndexes(RowIndex)
        End Get
    End Property
    ''' <summary>
    ''' Thuật toán làm biến dạng mảng, chỉ thêm vào mảng nếu giá trị chiều rộng col # 0
    ''' và vì thế mà chiều cao của scrollBar sẽ giảm đi độ dài bằng chính số cột bị ẩn đi.
    ''' lưu trữ các Cột được hiển thị vào map và cũng lưu chỉ số của cột nguồn vào 1 table
    ''' với key là chỉ số cột nguồn
    ''' Đồng thời gán giá trị của cột bắt đầu cho nó
    ''' </summary>
    Private Sub MakeHScrollMap()
        Try
            hScrollMap = Nothing
            hScrollMapIndexes = New Hashtable

            If colsRec Is Nothing Then Exit Sub
            If ColCount = 0 Then Exit Sub

            Dim count As Integer = 0
            For i As Integer = 0 To ColCount - 1
                ' Only columns wider than 0 enter the map. For example, widths 50, 0, 60, 40 give
                ' hScrollMap {0, 2, 3} and indexes 0→0, 2→1, 3→2.
                If ColWidth(i) > 0 Then
                    ReDim Preserve hScrollMap(count)
                    hScrollMap(count) = i
                    hScrollMapIndexes.Add(i, count)
                    count += 1
                End If
            Next

        Catch ex As Exception
            mEEr.Report(ex, "Sheet.MakeHScrollMap")
        End Try
    End Sub

    ''' <summary>
    ''' Chiều dài của độ rộng của bảng ba đầu bằng 0
    ''' </summary>
    Public ReadOnly Property HScrollMapLength() As Integer
        Get
            If hScrollMap Is Nothing Then Return 0
            Return hScrollMap.Length
        End Get
    End Property


    Public ReadOnly Property HScrollMapIndex(ColIndex As Integer) As Integer
        Get
            If hScrollMapIndexes Is Nothing Then Return -1
            If Not hScrollMapIndexes.ContainsKey(ColIndex) Then Return -1
            Return hScrollMapIndexes(ColIndex)
        End Get
    End Property


    ''' <summary>
    ''' Tạo và thay đổi VScroolBar1 mỗi khi thay đổi chiều dài dữ liệu
    ''' giá trị scroolBar được xử lý thông qua delegate VscroolBar1valueChanged
    ''' </summary>
    Private Sub RefreshScrollMap()
        Try
            If vScrollBar1 Is Nothing Then Exit Sub
            If hScrollBar1 Is Nothing Then Exit Sub

            If RowCount <= 0 Then Exit Sub

            Dim Rows() As DataRow = dataT.Select("", "RowIndex")
            MakeVScrollMap(Rows)

            lock_VScrollBar1_ValueChanged = True
            ' With fewer than 2 entries the bar is disabled. Otherwise Maximum is the map length
            ' minus 1, so each bar value matches one map entry.
            If VScrollMapLength < 2 Then
                vScrollBar1.Value = 0
                vScrollBar1.Maximum = 1
                vScrollBar1.Enabled = False
            Else

                If vScrollBar1.Maximum <> VScrollMapLength - 1 Then
                    vScrollBar1.Maximum = VScrollMapLength - 1
                End If

                If Not vScrollBar1.Enabled Then
                    vScrollBar1.Enabled = True
                End If
            End If
            lock_VScrollBar1_ValueChanged = False


            MakeHScrollMap()
            lock_HScrollBar1_ValueChanged = True
            If HScrollMapLength < 2 Then
                hScrollBar1.Value = 0
                hScrollBar1.Maximum = 1
                hScrollBar1.Enabled = False
            Else
                If hScrollBar1.Maximum <> HScrollMapLength - 1 Then
                    hScrollBar1.Maximum = HScrollMapLength - 1
                End If

                If Not hScrollBar1.Enabled Then
                    hScrollBar1.Enabled = True
                End If
            End If

            lock_HScrollBar1_ValueChanged = False


        Catch ex As Exception
            mEEr.Report(ex, "Sheet.RefreshScrollMap")
        End Try
    End Sub

    ''' <summary>
    ''' Thuật toán làm biến dạng mảng, chỉ thêm vào mảng nếu Top > 0 và vì thế mà chiều cao
    ''' của scrollBar sẽ giảm đi độ dài bằng chính số dòng bị ẩn đi.
    ''' lưu trữ các dòng được hiển thị vào map và cũng lưu chỉ số của dòng nguồn vào 1 table
    ''' với key là chỉ số dòng nguồn
    ''' Đồng thời gán giá trị của dòng bắt đầu cho nó
    ''' </summary>
    Private Sub MakeVScrollMap(Rows() As DataRow)
        Try
            vScrollMap = Nothing
            vScrollMapIndexes = New Hashtable

            If Rows Is Nothing Then Exit Sub
            If Rows.Length = 0 Then Exit Sub

            ReDim vScrollMap(Rows.Length - 1)
            For i As Integer = 0 To Rows.Length - 1
                ' Every row from the select enters the map in RowIndex order. A duplicate RowIndex
                ' makes Hashtable.Add throw, which is reported and leaves the map partly filled.
                vScrollMap(i) = Rows(i)("RowIndex")
                vScrollMapIndexes.Add(vScrollMap(i), i)
            Next
        Catch ex As Exception
            mEEr.Report(ex, "Sheet.MakeVScrollMap")
        End Try
    End Sub
#End Region


#Region "Xử lý sự kiện chuột trên khu vực bảng"

    Private FrontX As Integer = -1

    Private MouseDownColumn As Integer = -1
    Private MouseDownColumnLeft As Integer
    Private MouseMode As String = ""

    Private MouseDownPoint As Point

    Private StartSelectedCell As New CellRange(-1, -1, 1, 1)

    ''' <summary>
    ''' Kiểm tra nếu có thể thay đổi kích thước của cột colIndex
    ''' </summary>
    Private Function MouseInColumnRight(p As Point) As Integer
        If p.Y > columnHeaderHeight Then Return -1
        If p.X < rowHeaderWidth Then Return -1
        'ở đây có thể dùng đến hashTable Column theo index

        Dim penY = rowHeaderWidth
        ' Returns the column whose right border is within 2 pixels of x. For example,
        ' rowHeaderWidth 27 and widths 50 and 60 put borders at 77 and 137, so x 135 gives the
        ' second visible column.
        For i As Integer = startColumnIndex To lastColumnIndex
            If i < startColumnIndex Then Continue For
            penY += ColWidth(i)
            If Math.Abs(penY - p.X) < 3 Then Return i
        Next

        Return -1

    End Function

    Friend Sub Pic_Main_MouseDown(e As MouseEventArgs)
        Try
            Dim R As CellRange
            ' A right-click inside the current selection keeps it, so the menu acts on the whole
            ' range.
            If e.Button = MouseButtons.Right Then
                R = GetRange(e.Location)
                If RangeSelected IsNot Nothing AndAlso RangeSelected.ContainsCell(R) Then Exit Sub
            End If
            If _IsEditing Then EndEdit()
            ' Clears the current frame before RangeSelected is replaced, while its rectangle still
            ' matches what was drawn.
            DrawRangeSelected(RangeSelected, False)
            ' With Shift held, the range extends from the anchor cell set by the last plain click.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location) ' tim ra mot circle chứa điểm vừa rightClick hoặc chứa 2 point nộp vào bên dưới

                ' Resize mode is entered only when MouseMove has already set the resize cursor
                ' over a column border.
                If e.Y < columnHeaderHeight AndAlso pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = ColLeft(MouseDownColumn)
                    Exit Sub
                Else
                    RangeSelected = GetRange(e.Location)
                End If
            End If
            DrawRangeSelected(RangeSelected)
            ' Focus goes to txt_Focus because its KeyDown handler does all keyboard navigation.
            txt_Focus.Focus()


            If RowCount > 0 Then
                ' RangeSelectionChanged is raised only for rows above index 4 and when the table
                ' has rows.
                If RangeSelected.RowIndex > 4 Then
                    RaiseEvent RangeSelectionChanged(RangeSelected.RowSpan & "R x " & RangeSelected.ColumnSpan & "C", getDataRow(RangeSelected.RowIndex), RangeSelected)
                End If
            End If

        Catch ex As Exception
            mEEr.Report(ex, "Sheet.Pic_Main_MouseDown")
        End Try


    End Sub

    ''' <summary>
    ''' xử lý chọn lặp đi lặp lại: selected, deselect, selecte ..
    ''' </summary>
    Friend Sub Pic_Main_MouseMove(e As MouseEventArgs)
        Try

            If MouseMode = "Resize Column" AndAlso e.Button = MouseButtons.Left Then


                'Vẽ đường cây thước theo chuột
                Dim G As Graphics = pic_Main.CreateGraphics

                ' FrontX > 0 means a guide line was drawn. Refresh wipes it before the next one is
                ' drawn.
                If 0 < FrontX Then pic_Main.Refresh()

                ' No guide is drawn left of the resized column's left edge.
                If MouseDownColumnLeft < e.X Then
                    FrontX = e.X
                    G.DrawLine(gridDotPen, e.X, 0, e.X, pic_Main.Height - 1)
                End If
                G.Dispose()


            Else

                If e.Y < columnHeaderHeight Then 'và vị trí chuột đang ở tọa độ khung tên cột
                    If MouseInColumnRight(e.Location) >= 0 Then
                        ' The cursor is assigned only when it differs, so it is not reset on every
                        ' move.
                        If pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                            pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB
                        End If
                    Else
                        If pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Down Then
                            pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Down
                        End If
                    End If
                Else

#Region "Chuyển đổi hình dạng con trỏ đại diện cho vùng dữ liệu hoặc vùng điều khiển"
                    If pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Cross Then
                        pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
                    End If
#End Region ' Chuyển đổi hình dạng con trỏ đại diện cho vùng dữ liệu hoặc vùng điều khiển
#Region "Vẽ các vùng quét vùng chọn và Chọn vào ArrSelect"

                    If e.Button = MouseButtons.Left Then
                        Dim CurrentRange As CellRange
                        CurrentRange = GetRange(StartSelectedCell, GetRange(e.Location))

                        If RangeSelected IsNot Nothing Then

                            ' A 1x1 drag reports a cell label such as the column label followed by
                            ' RowIndex + 1. Larger drags report the size, for example "3R x 2C".
                            If CurrentRange.ColumnSpan + CurrentRange.RowSpan = 2 Then
                                'Vẽ đơn ô thì phải lấy mã luôn để kiểm tra
                                If RowCount > 0 Then
                                    If CurrentRange.RowIndex > 4 Then
                                        RaiseEvent RangeSelectionChanged(ZentaLio.ABCHex(CurrentRange.ColumnIndex) & CurrentRange.RowIndex + 1, getDataRow(CurrentRange.RowIndex), CurrentRange)
                                    End If
                                End If
                            Else
                                If RowCount > 0 Then
                                    If CurrentRange.RowIndex > 4 Then
                                        RaiseEvent RangeSelectionChanged(CurrentRange.RowSpan & "R x " & CurrentRange.ColumnSpan & "C", getDataRow(CurrentRange.RowIndex), CurrentRange)
                                    End If
                                End If
                            End If

                            ' Frames are redrawn only when the dragged range actually changed.
                            If (CurrentRange.RowIndex = RangeSelected.RowIndex) = False _
                                Or (CurrentRange.RowSpan = RangeSelected.RowSpan) = False _
                                Or (CurrentRange.ColumnIndex = RangeSelected.ColumnIndex) = False _
                                Or (CurrentRange.ColumnSpan = RangeSelected.ColumnSpan) = False Then

                                ' A range starting in rows 5 to startRowIndex - 1 is stored
                                ' without drawing a frame.
                                If CurrentRange.RowIndex > 4 And CurrentRange.RowIndex < startRowIndex Then ' chí không chọn đc 4 dòng tiêu đề đầu tiên
                                    RangeSelected = CurrentRange
                                Else

                                    ' The old range is cleared before being replaced, and the new
                                    ' one is drawn after, so exactly one frame is left on the
                                    ' image.
                                    DrawRangeSelected(RangeSelected, False)


                                    RangeSelected = CurrentRange

                                    DrawRangeSelected(RangeSelected)
                                End If


                                pic_Main.Refresh()

                            End If

                        End If
                    End If
#End Region
                End If

            End If

        Catch ex As Exception
            mEEr.Report(ex, "Sheet.Pic_Main_MouseMove")
        End Try
    End Sub

    Friend Sub Pic_Main_MouseUp(e As MouseEventArgs)
        Try
            If e.Button = MouseButtons.Left Then

                If MouseMode = "Resize Column" Then

                    ' The new width is the old width plus the horizontal drag distance, with a
                    ' minimum of 1. For example, width 80 dragged from x 300 to 260 gives 40, and
                    ' dragged to 200 gives 1.
                    Dim newWidth = ColWidth(MouseDownColumn) + (e.X - MouseDownPoint.X)
                    If newWidth <= 0 Then newWidth = 1

                    ColRecWith(MouseDownColumn, newWidth)

                    Draw()

                    MouseMode = ""
                End If
            End If

            If Not My.Computer.Keyboard.ShiftKeyDown Then
                If RowCount > 0 Then
                    If RangeSelected Is Nothing Then Exit Sub
                    If RangeSelected.RowIndex < 0 Then Exit Sub

                    ' Without Shift, every mouse-up reports the selection using the single-cell
                    ' label form.
                    RaiseEvent RangeSelectionChanged(ZentaLio.ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, getDataRow(RangeSelected.RowIndex), RangeSelected)
                End If
            End If


        Catch ex As Exception
            mEEr.Report(ex, "Sheet.Pic_Main_MouseUp")
        End Try
    End Sub

#End Region

End Class
