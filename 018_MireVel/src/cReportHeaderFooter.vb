' Two report bands, a footer and a header, each keep rows of text in a DataTable and draw them
' stacked downward from their own Top. CreateData must run first: it builds the fixed RowIndex,
' Height and RowState columns plus the caller's columns. RowAdd then takes a full row of values in
' that column order. Draw sorts the rows by RowIndex and draws each row's fourth column at the
' band's Left and Width. The footer keeps its Height, while the header sets its Height from the
' space it used.
Imports BrameNix.mEEr

Public Class cReportFooter
    Friend Visible As Boolean = True
    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 110
    Public Property Location() As Point
        Get
            Return New Point(Left, Top)
        End Get
        Set(ByVal value As Point)
            Left = value.X
            Top = value.Y
        End Set
    End Property
    Public Property Size() As Size
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal value As Size)
            Width = value.Width
            Height = value.Height
        End Set
    End Property
    Public Property Rectangle() As Rectangle
        Get
            Return New Rectangle(Left, Top, Width, Height)
        End Get
        Set(ByVal value As Rectangle)
            Left = value.Left
            Top = value.Top
            Width = value.Width
            Height = value.Height
        End Set
    End Property
    ''' <summary>
    ''' Starts with no columns, so RowAdd fails the length check for any non-empty row until
    ''' CreateData has rebuilt the table.
    ''' </summary>
    Private _Data As New DataTable
    Private DefaultRowHeight As Integer = 20
    Public Function CreateData(ByVal ColumnNames() As String) As Boolean
        Try
            _Data = New DataTable
            ' The table is replaced before this check, so passing Nothing also discards any
            ' earlier rows and columns.
            If ColumnNames Is Nothing Then Return False
            _Data.Columns.Add("RowIndex", System.Type.GetType("System.Int32"))
            _Data.Columns.Add("Height", System.Type.GetType("System.Int32"))
            _Data.Columns.Add("RowState", System.Type.GetType("System.String"))
            For N As Integer = 0 To ColumnNames.Length - 1
                _Data.Columns.Add(ColumnNames(N), System.Type.GetType("System.String"))
            Next
            ' With RowIndex as primary key, a row that repeats an existing index or leaves it null
            ' makes Rows.Add throw, so RowAdd reports it and returns False.
            _Data.PrimaryKey = New System.Data.DataColumn() {_Data.Columns("RowIndex")}
            Return True
        Catch ex As Exception
            Report(ex, "cReportHeader.CreateData", "", Nothing)
            Return False
        End Try
    End Function
    Public Function RowAdd(ByVal Values() As Object) As Boolean
        Try
            If Values Is Nothing Then MsgBox("Values is nothing.") : Return False
            ' Values must cover the three fixed columns too; after CreateData({"Title"}) a row
            ' needs four values, such as (0, 0, "", "Page total").
            If Values.Length <> _Data.Columns.Count Then MsgBox("Độ dài Values không hợp lệ.") : Return False
            _Data.Rows.Add(Values)
            Return True
        Catch ex As Exception
            Report(ex, "cReportHeader.RowAdd", "", Nothing)
            Return False
        End Try
    End Function
    Public Function InitCellsRectangle() As Boolean
    End Function
    Friend Sub Draw(ByVal gr As Drawing.Graphics, ByVal PageIndex As Integer)
        Try
            ' Bounds are read once, so the left edge, width and measuring limit are fixed for the
            ' whole pass.
            Dim r As Rectangle = Rectangle
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            ' An empty filter selects every row, and sorting on RowIndex sets the drawing order
            ' regardless of the order rows were added.
            Dim Rows() As System.Data.DataRow = _Data.Select("", "RowIndex")
            If Rows Is Nothing Then Exit Sub
            If Rows.Length = 0 Then Exit Sub

            Dim y As Integer = Top
            For i As Integer = 0 To Rows.Length - 1
                ' A null Height cell throws on conversion; the catch reports it and the
                ' rows after it are not drawn.
                Dim RowHeight As Integer = CInt(Rows(i).Item("Height"))
                ' Rows with a negative Height are skipped entirely and do not move y.
                If RowHeight >= 0 Then
                    ' Index 3 is the first caller-defined column, after RowIndex, Height and
                    ' RowState.
                    Dim Txt As String = Rows(i)(3).ToString()
                    If Txt <> "" Then
                        Dim c As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                        c.FromStr(1, 1, Txt)
                        Txt = CStr(c.Value)
                        If Txt <> "" Then
                            ' A stored Height of 0 means the height is measured. For example, text
                            ' measuring 14 pixels is raised to 20, while a stored 30 is used as
                            ' is.
                            If RowHeight = 0 Then
                                RowHeight = CInt(gr.MeasureString(Txt, c.Font, r.Size).Height)
                                If RowHeight < DefaultRowHeight Then RowHeight = DefaultRowHeight
                            End If
                            gr.DrawString(Txt, c.Font, Brushes.Black, New Rectangle(r.Left, y, r.Width, RowHeight), c.StringFormat)
                        End If
                    End If
                    ' A row with empty text still advances y by its stored Height, so it acts as a
                    ' fixed gap.
                    y += RowHeight
                End If
            Next
        Catch ex As Exception
            Report(ex, "cReportHeader.Draw", "", Nothing)
        End Try
    End Sub
End Class
Public Class cReportHeader
    Friend Visible As Boolean = True
    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 110
    Public Property Location() As Point
        Get
            Return New Point(Left, Top)
        End Get
        Set(ByVal value As Point)
            Left = value.X
            Top = value.Y
        End Set
    End Property
    Public Property Size() As Size
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal value As Size)
            Width = value.Width
            Height = value.Height
        End Set
    End Property
    Public Property Rectangle() As Rectangle
        Get
            Return New Rectangle(Left, Top, Width, Height)
        End Get
        Set(ByVal value As Rectangle)
            Left = value.Left
            Top = value.Top
            Width = value.Width
            Height = value.Height
        End Set
    End Property
    Private _Data As New DataTable
    Private DefaultRowHeight As Integer = 20
    ''' <summary>
    ''' As a ParamArray, a call with no names passes an empty array rather than Nothing, so the
    ''' table gets only the three fixed columns.
    ''' </summary>
    Public Function CreateData(ByVal ParamArray ColumnNames() As String) As Boolean
        Try
            _Data = New DataTable
            If ColumnNames Is Nothing Then Return False
            _Data.Columns.Add("RowIndex", System.Type.GetType("System.Int32"))
            _Data.Columns.Add("Height", System.Type.GetType("System.Int32"))
            _Data.Columns.Add("RowState", System.Type.GetType("System.String"))
            For N As Integer = 0 To ColumnNames.Length - 1
                _Data.Columns.Add(ColumnNames(N), System.Type.GetType("System.String"))
            Next
            _Data.PrimaryKey = New System.Data.DataColumn() {_Data.Columns("RowIndex")}
            Return True
        Catch ex As Exception
            Report(ex, "cReportHeader.CreateData", "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The values are passed as separate arguments in column order, starting with RowIndex and
    ''' Height.
    ''' </summary>
    Public Function RowAdd(ByVal ParamArray Values() As Object) As Boolean
        Try
            If Values Is Nothing Then MsgBox("Values is nothing.") : Return False
            If Values.Length <> _Data.Columns.Count Then MsgBox("Độ dài Values không hợp lệ.") : Return False
            _Data.Rows.Add(Values)
            Return True
        Catch ex As Exception
            Report(ex, "cReportHeader.RowAdd", "", Nothing)
            Return False
        End Try
    End Function
    Public Function InitCellsRectangle() As Boolean
    End Function
    Friend Sub Draw(ByVal gr As Drawing.Graphics, ByVal PageIndex As Integer)
        Try
            Dim r As Rectangle = Rectangle
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim Rows() As System.Data.DataRow = _Data.Select("", "RowIndex")
            If Rows Is Nothing Then Exit Sub
            If Rows.Length = 0 Then Exit Sub

            ' Rows are laid out downward from the band's Top, each starting where the previous one
            ' ended.
            Dim y As Integer = Top
            For i As Integer = 0 To Rows.Length - 1
                Dim RowHeight As Integer = CInt(Rows(i).Item("Height"))
                If RowHeight >= 0 Then
                    Dim Txt As String = Rows(i)(3).ToString()
                    If Txt <> "" Then
                        Dim c As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                        c.FromStr(1, 1, Txt)
                        Txt = CStr(c.Value)
                        If Txt <> "" Then
                            ' Unlike the footer, any non-empty text is always re-measured here,
                            ' within Width by 100 pixels, so the stored Height only matters for
                            ' rows whose text is empty.
                            RowHeight = CInt(gr.MeasureString(Txt, c.Font, New SizeF(Width, 100)).Height)
                            If RowHeight < DefaultRowHeight Then RowHeight = DefaultRowHeight
                            gr.DrawString(Txt, c.Font, Brushes.Black, New Rectangle(r.Left, y, r.Width, RowHeight), c.StringFormat)
                        End If
                    End If
                    ' y advances by the measured height for drawn text, or by the stored Height
                    ' when the text is empty.
                    y += RowHeight
                End If
            Next
            ' Height becomes the used span plus 9. With Top 10 and two 20-pixel rows, y ends at
            ' 50, so Height is 50 - 10 + 1 + 8 = 49. This runs only when Draw reaches the end, so
            ' an early exit or a caught error leaves Height unchanged.
            Height = y - Top + 1 + 8
        Catch ex As Exception
            Report(ex, "cReportHeader.Draw", "", Nothing)
        End Try
    End Sub
End Class
