' Lays out and draws a multi-row table header whose cells can span several rows and columns. Rows
' live in a DataTable whose first three columns are RowIndex, Height and RowState, and whose later
' columns each hold one encoded cell string. CreateData runs first, then RowAdd for each row;
' ColWidths must be set before InitCellsRectangle, which turns each cell's span into a stored
' left;top;width;height rectangle and marks the cells it covers as hidden. Draw only reads those
' stored rectangles and skips cells whose formula lacks the six fields.
Imports Zendaria.Zendaria.WelroVan
Namespace Zendaria.EtaPrint
Public Class cGroupHeader
    Friend Visible As Boolean = True
    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 40
#Region "Data"
    Private _Data As New DataTable
#End Region
#Region "Enums"

#End Region
#Region "Bien bo tri"
    ''' <summary>
    ''' One width per cell column: ColWidths(i) belongs to data column i + 3, which is how
    ''' GetRangeRec lines widths up with table columns.
    ''' </summary>
    Friend ColWidths() As Integer

    Private DefaultRowHeight As Integer = 20
#End Region
#Region "Location - Size - Rectangle"
    Public Property Location() As Point
        Get
            Location = New Point(Left, Top)
        End Get
        Set(ByVal value As Point)
            Left = value.X
            Top = value.Y
        End Set
    End Property
    Public Property Size() As Size
        Get
            Size = New Size(Width, Height)
        End Get
        Set(ByVal value As Size)
            Width = value.Width
            Height = value.Height
        End Set
    End Property
    ''' <summary>
    ''' Get and set both go through the four public fields, so Location, Size and Rectangle always
    ''' agree.
    ''' </summary>
    Public Property Rectangle() As Rectangle
        Get
            Rectangle = New Rectangle(Left, Top, Width, Height)
        End Get
        Set(ByVal value As Rectangle)
            Left = value.Left
            Top = value.Top
            Width = value.Width
            Height = value.Height
        End Set
    End Property
#End Region

    Public Function CreateData(ByVal ColumnNames() As String) As Boolean
        'Luu ColumnNames,Khoi tao _Data 
        'Su dung code trong Form mau de tao
        Try
            ' _Data is replaced before the null check, so a Nothing argument leaves an empty table
            ' and returns False.
            _Data = New DataTable
            If ColumnNames Is Nothing Then Return False
            _Data.Columns.Add("RowIndex", Type.GetType("System.Int32"))
            _Data.Columns.Add("Height", Type.GetType("System.Int32"))
            _Data.Columns.Add("RowState", Type.GetType("System.String"))
            For i As Integer = 0 To ColumnNames.Length - 1
                _Data.Columns.Add(ColumnNames(i), Type.GetType("System.String"))
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cReportHeader.CreateData", "")
            Return False
        End Try
    End Function

    Public Function RowAdd(ByVal Values() As Object) As Boolean
        'Luu cac gia tri vao _Data
        'Kich thuoc dong se dung gia tri mac dinh
        Try
            If Values Is Nothing Then MsgBox("Values is nothing.") : Return False
            ' Values must cover every column, including RowIndex, Height and RowState, so a header
            ' with 4 cell columns needs 7 values.
            If Values.Length <> _Data.Columns.Count Then MsgBox("Độ dài Values không hợp lệ.") : Return False
            _Data.Rows.Add(Values)
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cReportHeader.RowAdd", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills Range's Left, Width, Top and Height from the column widths and row heights it spans.
    ''' Example: with ColWidths {50,80,60,70}, PrintArea.Left 10, ColumnIndex 4 and ColumnCount 2,
    ''' the span starts at i = 1, so Left = 10 + 50 = 60 and Width = 80 + 60 = 140.
    ''' </summary>
    Private Function GetRangeRec(ByRef Range As Range, ByVal R() As DataRow, ByVal RIndex As Integer, ByVal T As Integer) As Boolean
        Dim L As Integer = mEtaPrint.PrintSettings.PrintArea.Left
        Dim h As Integer
        'Dua cac gia tri Left-Width-Top-Height
        '->chuoi Formula"L;T;W;H"
        'Xoa cac o nam trong vung Range
        Range.Width = 0
        For i As Integer = 0 To ColWidths.Length - 1
            If i = Range.ColumnIndex - 3 Then Range.Left = L
            If i >= Range.ColumnIndex - 3 AndAlso _
                i <= Range.ColumnIndex - 3 + Range.ColumnCount - 1 Then
                Range.Width += ColWidths(i)
            End If
            L = L + ColWidths(i)
        Next
        Range.Top = T : Range.Height = 0
        ' Rows with negative Height add nothing to the span height; R must hold at least RIndex +
        ' RowCount rows, or the indexing throws into the caller's handler.
        For i As Integer = RIndex To RIndex + Range.RowCount - 1
            h = R(i)("Height")
            If h >= 0 Then Range.Height += h
        Next
        ' Every covered cell, the anchor included, becomes Hide;Hide; the caller then overwrites
        ' the anchor, so only the other covered cells keep that text.
        For i1 As Integer = RIndex To RIndex + Range.RowCount - 1
            For i2 As Integer = Range.ColumnIndex To Range.ColumnIndex + Range.ColumnCount - 1
                R(i1)(i2) = "Hide" & ";" & "Hide"
            Next
        Next
        GetRangeRec = True
    End Function
    Public Function InitCellsRectangle() As Boolean
        Try
            If ColWidths Is Nothing Then Return False
            If _Data Is Nothing Then Return False
            If _Data.Rows.Count = 0 Then Return False

            Dim R() As DataRow
            ' An empty filter returns every row, sorted by RowIndex, so layout follows RowIndex
            ' rather than insertion order.
            R = _Data.Select("", "RowIndex")
            If R Is Nothing Then Return False
            If R.Length = 0 Then Return False

            Dim nCol As Integer = _Data.Columns.Count
            Dim CTop As Integer = Top
            Dim Cell As Range
            Dim CR As Integer
            Dim CellStr As String
            Dim A() As String
            Dim L As Integer = Left
            Dim h As Integer
            'Dua cac gia tri Left-Width-Top-Height
            '->chuoi Formula"L;T;W;H"
            'Xoa cac o nam trong vung Range
            For CR = 0 To R.Length - 1
                If R(CR) Is Nothing Then GoTo NextCR
                h = R(CR)("Height")
                ' A negative Height hides the whole row, and because CTop is not advanced, the
                ' next row takes its vertical place.
                If h < 0 Then GoTo NextCR
                ' Spans are resolved top to bottom and left to right, so the cells a span covers
                ' are overwritten with Hide;Hide before the loop reaches them.
                For ccc As Integer = 3 To nCol - 1
                    CellStr = R(CR)(ccc)

                    If ccc >= nCol - 5 Then _
                    ccc = ccc

                    If CellStr = "" Then GoTo NextC
                    Cell = New Range(-1, -1, 0, 0)
                    Cell.FromStr(1, 1, CellStr)
                    'Cell da tach, Formula chua thong tin RowCount va RowColumn
                    CellStr = Cell.Formula
                    If CellStr = "Hide" Then
                        Cell.Value = "Hide" : GoTo NextC
                    End If
                    If CellStr = "" Then GoTo NextC
                    ' Before layout the formula holds row span;column span, such as 2;2 for a cell
                    ' covering two rows and two columns.
                    A = Split(CellStr, ";")
                    Cell.ColumnIndex = ccc
                    Cell.RowCount = A(0)
                    Cell.ColumnCount = A(1)
                    '->khoi tao lai ColumnIndex, RowCount va ColumnCount
                    '->khoi tao Left-Top-Width-Height
                    GetRangeRec(Cell, R, CR, CTop)
                    ' The rewritten formula has the six fields Draw checks for; continuing the
                    ' GetRangeRec example with two rows of height 20 starting at CTop 40, it reads
                    ' 2;2;60;40;140;40.
                    Cell.Formula = Cell.RowCount & ";" & Cell.ColumnCount & ";" & _
                    Cell.Left & ";" & Cell.Top & ";" & Cell.Width & ";" & Cell.Height
                    R(CR)(ccc) = Cell.ToStrX
NextC:
                Next
                CTop += h
NextCR:
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cReportHeader.InitCellsRectangle", "")
            Return False
        End Try
    End Function
    Friend Sub Draw(ByVal gr As Graphics, ByVal PageIndex As Integer)
        Try
            Dim Rec As Rectangle = Rectangle
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub

            Dim R() As DataRow
            R = _Data.Select("", "RowIndex")
            If R Is Nothing Then Exit Sub
            If R.Length = 0 Then Exit Sub

            Dim nCol As Integer = _Data.Columns.Count
            Dim CR As Integer
            Dim CTop As Integer = Top
            Dim h As Integer
            Dim CellStr As String
            Dim Cell As Range
            Dim A() As String
            For CR = 0 To R.Length - 1
                If R(CR) Is Nothing Then GoTo NextCR
                h = R(CR)("Height")
                If h < 0 Then GoTo NextCR
                For C As Integer = 3 To nCol - 1
                    CellStr = R(CR)(C)
                    If CellStr = "" Then GoTo NextCol
                    Cell = New Range(-1, -1, 0, 0) : Cell.FromStr(1, 1, CellStr)
                    CellStr = Cell.Formula
                    If CellStr = "Hide" Then GoTo NextCol
                    If CellStr = "" Then GoTo NextCol
                    A = Split(CellStr, ";")
                    ' Only six-field formulas written by InitCellsRectangle are drawn; A(2) to
                    ' A(5) are left, top, width and height, converted from text.
                    If A.Length <> 6 Then GoTo NextCol
                    Rec = New Rectangle(A(2), A(3), A(4), A(5))
                    ' A cell is skipped only when both width and height are zero or less, so a
                    ' cell with zero width but positive height is still outlined.
                    If Rec.Width <= 0 And Rec.Height <= 0 Then GoTo NextCol
                    gr.DrawRectangle(Pens.Black, Rec)
                    CellStr = Cell.Value
                    If CellStr = "" Then GoTo NextCol
                    ' The value is centred in the cell rectangle with the shared bold font; an
                    ' empty value leaves just the border.
                    gr.DrawString(CellStr, AppMain.FontTimesBaseBold, Brushes.Black, Rec, AppMain.StrFormatMiddleCenter)
NextCol:
                Next
                CTop += h
NextCR:
            Next

        Catch ex As Exception
            mEEr.Report(ex, "cReportHeader.Draw", "")
        End Try
    End Sub
End Class
End Namespace
