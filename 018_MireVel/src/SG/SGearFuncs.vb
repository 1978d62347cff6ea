Imports SpreadsheetGear
Namespace SG
    ''' <summary>
    ''' The sheet helpers that prSGWorkSheet calls as SG.SGearFuncs: the last row and column that hold
    ''' data, and the GDI+ font, pen and string format of a cell.
    ''' </summary>
    Friend Module SGearFuncs
        ''' <summary>Index of the last row of the used range that holds a value, -1 when none does.</summary>
        Friend Function GetLastRowWithData(ByVal WS As IWorksheet) As Integer
            Dim U As IRange = WS.UsedRange
            For r As Integer = U.Row + U.RowCount - 1 To U.Row Step -1
                For c As Integer = U.Column To U.Column + U.ColumnCount - 1
                    If Converts.ToStr(WS.Cells(r, c).Value, "") <> "" Then Return r
                Next
            Next
            Return -1
        End Function

        ''' <summary>Index of the last column that holds a value in rows FirstRow to LastRow, -1 when none does.</summary>
        Friend Function GetLastColumnWithData(ByVal WS As IWorksheet, ByVal FirstRow As Integer, ByVal LastRow As Integer) As Integer
            Dim U As IRange = WS.UsedRange
            For c As Integer = U.Column + U.ColumnCount - 1 To U.Column Step -1
                For r As Integer = Math.Max(FirstRow, U.Row) To Math.Min(LastRow, U.Row + U.RowCount - 1)
                    If Converts.ToStr(WS.Cells(r, c).Value, "") <> "" Then Return c
                Next
            Next
            Return -1
        End Function

        ''' <summary>The cell's font; Bold forces bold.</summary>
        Friend Function GetFont(ByVal F As IFont, ByVal Bold As Boolean) As Font
            Dim st As FontStyle = FontStyle.Regular
            If F.Bold OrElse Bold Then st = st Or FontStyle.Bold
            If F.Italic Then st = st Or FontStyle.Italic
            If F.Underline <> UnderlineStyle.None Then st = st Or FontStyle.Underline
            If F.Strikethrough Then st = st Or FontStyle.Strikeout
            Return New Font(If(F.Name = "", "Times New Roman", F.Name), CSng(If(F.Size > 0, F.Size, 11)), st, GraphicsUnit.Point)
        End Function

        ''' <summary>The pen of a border: a transparent one when the border has no line.</summary>
        Friend Function GetPen(ByVal B As IBorder) As Pen
            If B.LineStyle = LineStyle.None Then Return New Pen(Color.Transparent)
            Dim w As Single = 1
            If B.Weight = BorderWeight.Medium Then w = 2
            If B.Weight = BorderWeight.Thick Then w = 3
            Dim P As New Pen(If(B.Color.A = 0, Color.Black, B.Color), w)
            Select Case B.LineStyle
                Case LineStyle.Dash : P.DashStyle = Drawing2D.DashStyle.Dash
                Case LineStyle.Dot : P.DashStyle = Drawing2D.DashStyle.Dot
                Case LineStyle.DashDot, LineStyle.SlantDashDot : P.DashStyle = Drawing2D.DashStyle.DashDot
                Case LineStyle.DashDotDot : P.DashStyle = Drawing2D.DashStyle.DashDotDot
            End Select
            Return P
        End Function

        ''' <summary>
        ''' The alignment of the cell as a StringFormat; HA or VA, when not 0 (Nothing), replace the
        ''' cell's own. Text wraps only when the cell wraps.
        ''' </summary>
        Friend Function GetStringFormat(ByVal R As IRange, ByVal HA As HAlign, ByVal VA As VAlign) As StringFormat
            Dim SF As New StringFormat
            If Not R.WrapText Then SF.FormatFlags = StringFormatFlags.NoWrap
            If HA = 0 Then HA = R.HorizontalAlignment
            If VA = 0 Then VA = R.VerticalAlignment
            Select Case HA
                Case HAlign.Center, HAlign.CenterAcrossSelection : SF.Alignment = StringAlignment.Center
                Case HAlign.Right : SF.Alignment = StringAlignment.Far
                Case HAlign.General
                    If IsNumeric(R.Value) AndAlso Not TypeOf R.Value Is String Then SF.Alignment = StringAlignment.Far
                Case Else : SF.Alignment = StringAlignment.Near
            End Select
            Select Case VA
                Case VAlign.Top : SF.LineAlignment = StringAlignment.Near
                Case VAlign.Center : SF.LineAlignment = StringAlignment.Center
                Case Else : SF.LineAlignment = StringAlignment.Far
            End Select
            Return SF
        End Function
    End Module
End Namespace
