' Keeps report header rows in a DataTable and draws them one under another from Top, then resizes
' itself to fit. CreateData fixes the columns and comes before RowAdd. Draw orders rows by
' RowIndex and passes each row's first caller column through a WelroVan Range for text, font and
' format. After drawing, Height is set from the space the rows used, so later reads of Height or
' Rectangle see the drawn size.
Option Strict On
Option Explicit On 
Namespace Zendaria.ZendariaPrint
Public Class cReportHeader
    Friend Visible As Boolean = True
    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 110

#Region " Data "
    Private _Data As New DataTable
    Private DefaultRowHeight As Integer = 20
#End Region

#Region " Location, Size "
    Public Property Location() As System.Drawing.Point
        Get
            Return New System.Drawing.Point(Left, Top)
        End Get
        Set(ByVal value As System.Drawing.Point)
            Left = value.X : Top = value.Y
        End Set
    End Property
    Public Property Size() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(Width, Height)
        End Get
        Set(ByVal value As System.Drawing.Size)
            Width = value.Width : Height = value.Height
        End Set
    End Property
    Public Property Rectangle() As System.Drawing.Rectangle
        Get
            Return New System.Drawing.Rectangle(Left, Top, Width, Height)
        End Get
        Set(ByVal value As System.Drawing.Rectangle)
            Left = value.Left : Top = value.Top : Width = value.Width : Height = value.Height
        End Set
    End Property
#End Region

#Region " Data "
    ''' <summary>
    ''' The leading RowIndex, Height and RowState columns come first, so Draw's column 3 is the
    ''' first name given. _Data is reset even when ColumnNames is Nothing.
    ''' </summary>
    Public Function CreateData(ByVal ColumnNames() As String) As Boolean
        Try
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
            EEr.EEr.Report(ex, "cReportHeader.CreateData", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The length must count the three leading columns too; for example, two names need five
    ''' values.
    ''' </summary>
    Public Function RowAdd(ByVal Values() As Object) As Boolean
        Try
            If Values Is Nothing Then MsgBox("Values is nothing.") : Return False
            If Values.Length <> _Data.Columns.Count Then
                MsgBox("Độ dài Values không hợp lệ.") : Return False
            End If
            _Data.Rows.Add(Values)
            Return True
        Catch ex As Exception
            EEr.EEr.Report(ex, "cReportHeader.RowAdd", "")
            Return False
        End Try
    End Function
#End Region

#Region " Draw "
    Public Function InitCellsRectangle() As Boolean
        Try

            Return True
        Catch ex As Exception
            EEr.EEr.Report(ex, "cReportHeader.InitCellsRectangle", "")
            Return False
        End Try
    End Function
    Friend Sub Draw(ByVal gr As System.Drawing.Graphics, ByVal PageIndex As Integer)
        Try
            Dim rect As Rectangle = Rectangle
            ' An empty table returns here and leaves Height unchanged.
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim Rows() As DataRow = _Data.Select("", "RowIndex") ' chú ý: phải sắp xếp tăng dần theo RowIndex
            If Rows Is Nothing Then Exit Sub
            If Rows.Length = 0 Then Exit Sub

            Dim y As Integer = Top, H As Integer
            For r As Integer = 0 To Rows.Length - 1
                H = CInt(Rows(r)("Height"))
                ' A negative Height hides the row. Otherwise the stored Height counts only when
                ' the text is empty; drawn text gets its measured height instead.
                If H >= 0 Then
                    ' ToString turns DBNull into an empty string, so such a row is not drawn but
                    ' still moves y by its stored Height.
                    Dim str As String = Rows(r)(3).ToString()
                    If str <> "" Then
                        Dim CellRange As New Global.Zendaria.Zendaria.WelroVan.Range(-1, -1, 0, 0) : CellRange.FromStr(1, 1, str)
                        str = CStr(CellRange.Value)
                        If str <> "" Then
                            ' Text wraps at Me.Width with a 100-unit height bound, then the result
                            ' is raised to at least DefaultRowHeight; a measured 14 becomes 20.
                            H = CInt(gr.MeasureString(str, CellRange.Font, New Size(Me.Width, 100)).Height)
                            If H < DefaultRowHeight Then H = DefaultRowHeight
                            gr.DrawString(str, CellRange.Font, Brushes.Black, New Rectangle(rect.Left, y, rect.Width, H), CellRange.StringFormat)
                        End If
                    End If
                    y += H
                End If
            Next
            ' Height becomes the rows' total plus 9: rows of 20 and 35 give y - Top = 55 and a
            ' Height of 64. An exception skips this update and keeps the old Height.
            Height = y - Top + 1 + 8
        Catch ex As Exception
            EEr.EEr.Report(ex, "cReportHeader.Draw", "")
        End Try
    End Sub
#End Region

End Class
End Namespace
