' Written for the build (the first commit has no such class): the plain sheet that the summary and settlement
' sheets named by cGiaiDoan share (GridTHNLQT, GridTHTLQT, GridTHTL, GridDGTH, GridDGTH99, GridQTKLHT, GridQTKLPS,
' GridTHCPXD, GridTHGiaDuThau): a DataTable (Data) drawn on Pic_Main with its column headers, row numbers and
' scroll bars. Rows are drawn in RowIndex order where the table has that column; a "Height" column gives a row's
' height (negative: hidden). ColWidths holds one width per column of Data (0 hides it). A sheet given the phase's
' kept copy (SavedData) shows it when it comes into view; one with none fills itself (FillData) then.
Imports System.Drawing
Imports System.Windows.Forms

Public Class GridSheetBase
    Inherits UserControl

    Friend WithEvents Pic_Main As PictureBox
    Public WithEvents VScrollBar1 As VScrollBar
    Public WithEvents HScrollBar1 As HScrollBar

    Public ColWidths() As Integer = {}
    ''' <summary>Heights of the sheet's title rows: table title, project name, item name.</summary>
    Friend RowHeights() As Integer = {35, 22, 22}
    Friend txt_TieuDeBang As String = ""
    Friend RowHeaderWidth As Integer = 40, ColumnHeaderHeight As Integer = 24, DefaultRowHeight As Integer = 20
    Public StartRow As Integer, StartColumn As Integer
    Private _Data As New DataTable
    Private LockScroll As Boolean

    Public Sub New()
        Pic_Main = New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        VScrollBar1 = New VScrollBar With {.Dock = DockStyle.Right, .Minimum = 0, .Maximum = 0}
        HScrollBar1 = New HScrollBar With {.Dock = DockStyle.Bottom, .Minimum = 0, .Maximum = 0}
        Controls.Add(Pic_Main)
        Controls.Add(VScrollBar1)
        Controls.Add(HScrollBar1)
    End Sub

    ''' <summary>The sheet's table. Setting it keeps widths already set for as many columns as it has.</summary>
    Public Overridable Property Data() As DataTable
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            If value Is Nothing Then value = New DataTable
            _Data = value
            StartRow = 0 : StartColumn = 0
            Draw()
        End Set
    End Property

    ''' <summary>The table's live rows in drawing order.</summary>
    Friend Function ViewRows() As DataRow()
        If _Data.Columns.Contains("RowIndex") Then Return _Data.Select("", "RowIndex")
        Return _Data.Select()
    End Function

    Private Sub FitColWidths()
        Dim n As Integer = _Data.Columns.Count
        If ColWidths Is Nothing Then ColWidths = New Integer() {}
        If ColWidths.Length = n Then Return
        Dim old() As Integer = ColWidths
        ReDim ColWidths(n - 1)
        For i As Integer = 0 To n - 1
            If i < old.Length Then
                ColWidths(i) = old(i)
            Else
                Dim cn As String = _Data.Columns(i).ColumnName
                ColWidths(i) = If(cn = "RowIndex" OrElse cn = "Height", 0, 90)
            End If
        Next
    End Sub

    Private Function RowHeightOf(ByVal dr As DataRow) As Integer
        If _Data.Columns.Contains("Height") Then
            Dim h As Double = Converts.ToDbl(dr("Height"), DefaultRowHeight)
            If h < 0 Then Return 0
            If h > 0 Then Return CInt(h)
        End If
        Return DefaultRowHeight
    End Function

    Private Sub RefreshScrollBars(ByVal nRows As Integer)
        LockScroll = True
        VScrollBar1.Maximum = Math.Max(0, nRows - 1)
        VScrollBar1.Value = Math.Min(Math.Max(0, StartRow), VScrollBar1.Maximum)
        HScrollBar1.Maximum = Math.Max(0, ColWidths.Length - 1)
        HScrollBar1.Value = Math.Min(Math.Max(0, StartColumn), HScrollBar1.Maximum)
        LockScroll = False
    End Sub

    ''' <summary>Paints the visible part of the table on Pic_Main.</summary>
    Public Overridable Sub Draw()
        If Pic_Main.Width <= 0 OrElse Pic_Main.Height <= 0 Then Return
        FitColWidths()
        Dim rows() As DataRow = ViewRows()
        RefreshScrollBars(rows.Length)
        Dim bm As New Bitmap(Pic_Main.Width, Pic_Main.Height)
        Using gr As Graphics = Graphics.FromImage(bm)
            gr.Clear(Color.White)
            Dim fnt As Font = Me.Font
            Dim sfL As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            Dim sfR As New StringFormat(sfL) With {.Alignment = StringAlignment.Far}
            Dim sfC As New StringFormat(sfL) With {.Alignment = StringAlignment.Center}
            ' column headers
            Dim x As Integer = RowHeaderWidth
            gr.FillRectangle(Brushes.Gainsboro, 0, 0, bm.Width, ColumnHeaderHeight)
            For c As Integer = StartColumn To ColWidths.Length - 1
                If ColWidths(c) <= 0 Then Continue For
                Dim rc As New Rectangle(x, 0, ColWidths(c), ColumnHeaderHeight)
                gr.DrawString(_Data.Columns(c).Caption, fnt, Brushes.Black, rc, sfC)
                gr.DrawRectangle(Pens.Gray, rc)
                x += ColWidths(c)
                If x > bm.Width Then Exit For
            Next
            ' rows
            Dim y As Integer = ColumnHeaderHeight
            For r As Integer = Math.Max(0, StartRow) To rows.Length - 1
                Dim h As Integer = RowHeightOf(rows(r))
                If h = 0 Then Continue For
                Dim rh As New Rectangle(0, y, RowHeaderWidth, h)
                gr.FillRectangle(Brushes.Gainsboro, rh)
                gr.DrawString(CStr(r + 1), fnt, Brushes.Black, rh, sfC)
                gr.DrawRectangle(Pens.Gray, rh)
                x = RowHeaderWidth
                For c As Integer = StartColumn To ColWidths.Length - 1
                    If ColWidths(c) <= 0 Then Continue For
                    Dim rc As New Rectangle(x, y, ColWidths(c), h)
                    Dim v As Object = rows(r)(c)
                    If IsNumeric(v) AndAlso Not TypeOf v Is String Then
                        gr.DrawString(CDbl(v).ToString("#,##0.####"), fnt, Brushes.Black, rc, sfR)
                    Else
                        gr.DrawString(Converts.ToStr(v, ""), fnt, Brushes.Black, rc, sfL)
                    End If
                    gr.DrawRectangle(Pens.LightGray, rc)
                    x += ColWidths(c)
                    If x > bm.Width Then Exit For
                Next
                y += h
                If y > bm.Height Then Exit For
            Next
        End Using
        Dim old As Image = Pic_Main.Image
        Pic_Main.Image = bm
        If old IsNot Nothing Then old.Dispose()
    End Sub

    Private Sub Pic_Main_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Pic_Main.Resize
        Draw()
    End Sub

    Private Sub Pic_Main_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseWheel
        Dim p As Integer = VScrollBar1.Value - e.Delta \ 40
        VScrollBar1.Value = Math.Min(Math.Max(0, p), VScrollBar1.Maximum)
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDown
        Pic_Main.Focus()
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged
        If LockScroll Then Return
        StartRow = VScrollBar1.Value
        Draw()
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HScrollBar1.ValueChanged
        If LockScroll Then Return
        StartColumn = HScrollBar1.Value
        Draw()
    End Sub
    ''' <summary>
    ''' A project summary's table as the export's writers read it (Write_THGiaDuThau, Write_THCPXD: cells by position,
    ''' rows in RowIndex order, items from row 10, the total row Nhom "SUM", the amount in words in B of the last row):
    ''' one column a caption, those from FirstAmount on (Count of them) amounts; then Nhom, Height, RowIndex; rows 0-9
    ''' the titles, the table's Title and the project's name in column TextCol, the others hidden.
    ''' </summary>
    Protected Shared Function SummaryTable(ByVal Title As String, ByVal Captions() As String, ByVal FirstAmount As Integer, ByVal Count As Integer, ByVal TextCol As Integer) As DataTable
        Dim t As New DataTable
        For i As Integer = 0 To Captions.Length - 1
            Dim Amount As Boolean = i >= FirstAmount AndAlso i < FirstAmount + Count
            t.Columns.Add("C" & i, If(Amount, GetType(Double), GetType(String))).Caption = Captions(i)
        Next
        t.Columns.Add("Nhom", GetType(String)) : t.Columns.Add("Height", GetType(Integer)) : t.Columns.Add("RowIndex", GetType(Integer))
        For r As Integer = 0 To 9
            Dim dr As DataRow = AddSummaryRow(t, "TH")
            If r = 0 Then dr(TextCol) = Title
            If r = 1 Then dr(TextCol) = AppMain.BeginCTHeader & MyCT.TenCT
            If r > 1 Then dr("Height") = -1
        Next
        Return t
    End Function

    ''' <summary>A row of a summary table after its last one: empty texts, then Values from the first column on.</summary>
    Protected Shared Function AddSummaryRow(ByVal t As DataTable, ByVal Nhom As String, ByVal ParamArray Values() As Object) As DataRow
        Dim dr As DataRow = t.NewRow
        For c As Integer = 0 To t.Columns.Count - 4
            If t.Columns(c).DataType Is GetType(String) Then dr(c) = ""
            If c < Values.Length AndAlso Values(c) IsNot Nothing Then dr(c) = Values(c)
        Next
        dr("Nhom") = Nhom : dr("Height") = 0 : dr("RowIndex") = t.Rows.Count
        t.Rows.Add(dr)
        Return dr
    End Function

    ''' <summary>The last row of a summary table: the total in words, in column B (as the export reads it) and TextCol.</summary>
    Protected Shared Sub AddWordsRow(ByVal t As DataTable, ByVal Total As Double, ByVal TextCol As Integer)
        Dim dr As DataRow = AddSummaryRow(t, "@TT")
        dr(1) = "Bằng chữ: " & TienBangChu(mMath.Round(Total, 0)) & " chẵn./."
        dr(TextCol) = dr(1)
    End Sub

    ''' <summary>
    ''' The phase's kept copy of this sheet (a GridData_* of cGiaiDoan: "Data" the compressed table text, "ColWidths"),
    ''' set by the page that holds the sheet; the sheet shows it when it comes into view.
    ''' </summary>
    Friend SavedData As Func(Of StringHash)

    ''' <summary>Fills a project summary from the project's items (GridTHGiaDuThau, GridTHCPXD); the others have none.</summary>
    Friend Overridable Sub FillData()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        If Not Visible Then Return
        If SavedData Is Nothing Then
            If StartUpOK AndAlso MyCT IsNot Nothing Then FillData()
            Return
        End If
        Dim sh As StringHash = SavedData()
        If sh Is Nothing OrElse Not sh.ContainsKey("Data") Then Return
        Dim s As String = sh.Item("Data", "", False)
        If s = "" Then Return
        Dim t As DataTable = EtaMDB.MDBFunctions.Str2DataTable(FenveVia.Compression.CompressFuns.DeCompressString(s, ""))
        If t Is Nothing Then Return
        If sh.ContainsKey("ColWidths") Then ColWidths = Converts.Str2IntArray(sh.Item("ColWidths", "", False), ",")
        Data = t
    End Sub
End Class
