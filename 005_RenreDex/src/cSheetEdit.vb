' Written for the build (the first commit has no such class): the editing the cost summary sheets GridTHKP and
' GridTHKPHM share and their files call (Undo/Redo, Cut/Copy/Paste, Clear, Bold/Italic/Underline, hiding rows and
' editing a cell in place with the sheet's txt_Focus). The sheet's table has a RowIndex key and cells that hold
' Range strings (Range.ToStrX); a range of the sheet is a MiraLio.WelroVan.Range (RowIndex/ColumnIndex, counts).
Imports System.Windows.Forms
Imports MiraLio.WelroVan

Friend Class cSheetEdit

    Private ReadOnly GetData As Func(Of DataTable)
    Private ReadOnly SetData As Action(Of DataTable)
    Private ReadOnly UndoStack As New Stack(Of DataTable)
    Private ReadOnly RedoStack As New Stack(Of DataTable)
    ''' <summary>Cells last copied (Range strings, by row then column) and the text put on the clipboard with them.</summary>
    Private Buffer As List(Of String())
    Private BufferText As String = ""
    ''' <summary>The cell being edited in txt_Focus; Nothing while not editing.</summary>
    Friend EditCell As Range
    Private ReadOnly MaxUndo As Integer = 30

    Friend Sub New(ByVal GetData As Func(Of DataTable), ByVal SetData As Action(Of DataTable))
        Me.GetData = GetData
        Me.SetData = SetData
    End Sub

    Private Function Row(ByVal RowIndex As Integer) As DataRow
        Dim t As DataTable = GetData()
        If t Is Nothing Then Return Nothing
        Dim r() As DataRow = t.Select("RowIndex=" & RowIndex)
        Return If(r.Length > 0, r(0), Nothing)
    End Function

    Friend Function GetCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
        Dim DR As DataRow = Row(RowIndex)
        If DR Is Nothing OrElse ColumnIndex < 0 OrElse ColumnIndex >= DR.Table.Columns.Count Then Return Nothing
        Return New Range(RowIndex, ColumnIndex, BrameNix.Converts.ToStr(DR(ColumnIndex), ""))
    End Function

    Private Sub SetCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal Cell As Range)
        Dim DR As DataRow = Row(RowIndex)
        If DR Is Nothing OrElse ColumnIndex < 0 OrElse ColumnIndex >= DR.Table.Columns.Count Then Return
        If DR.Table.Columns(ColumnIndex).DataType IsNot GetType(String) Then Return
        DR(ColumnIndex) = Cell.ToStrX
    End Sub

#Region "Undo / Redo"
    ''' <summary>Keeps the table as it is now, to go back to it with Undo; call before a change.</summary>
    Friend Sub SaveUndo()
        Dim t As DataTable = GetData()
        If t Is Nothing Then Return
        UndoStack.Push(t.Copy)
        RedoStack.Clear()
        If UndoStack.Count > MaxUndo Then
            Dim keep() As DataTable = UndoStack.ToArray
            UndoStack.Clear()
            For i As Integer = MaxUndo - 1 To 0 Step -1
                UndoStack.Push(keep(i))
            Next
        End If
    End Sub

    Friend ReadOnly Property CanUndo() As Boolean
        Get
            Return UndoStack.Count > 0
        End Get
    End Property

    Friend ReadOnly Property CanRedo() As Boolean
        Get
            Return RedoStack.Count > 0
        End Get
    End Property

    Friend Function Undo() As Boolean
        If UndoStack.Count = 0 Then Return False
        RedoStack.Push(GetData().Copy)
        SetData(UndoStack.Pop)
        Return True
    End Function

    Friend Function Redo() As Boolean
        If RedoStack.Count = 0 Then Return False
        UndoStack.Push(GetData().Copy)
        SetData(RedoStack.Pop)
        Return True
    End Function
#End Region

#Region "Clipboard"
    ''' <summary>Copies the cells of R: their Range strings kept here, their values on the clipboard (tabs, lines).</summary>
    Friend Sub Copy(ByVal R As Range)
        If R Is Nothing OrElse Not R.RangeOK Then Return
        Buffer = New List(Of String())
        Dim lines As New List(Of String)
        For i As Integer = R.RowIndex To R.RowIndex + R.RowCount - 1
            Dim cells(R.ColumnCount - 1) As String, vals(R.ColumnCount - 1) As String
            For j As Integer = 0 To R.ColumnCount - 1
                Dim c As Range = GetCell(i, R.ColumnIndex + j)
                cells(j) = If(c Is Nothing, "", c.ToStrX)
                vals(j) = If(c Is Nothing, "", BrameNix.Converts.ToStr(c.Value, ""))
            Next
            Buffer.Add(cells)
            lines.Add(String.Join(vbTab, vals))
        Next
        BufferText = String.Join(vbCrLf, lines)
        Try
            Clipboard.SetText(If(BufferText = "", " ", BufferText))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Empties the cells of R (values and formulas).</summary>
    Friend Sub Clear(ByVal R As Range)
        If R Is Nothing OrElse Not R.RangeOK Then Return
        SaveUndo()
        For i As Integer = R.RowIndex To R.RowIndex + R.RowCount - 1
            For j As Integer = R.ColumnIndex To R.ColumnIndex + R.ColumnCount - 1
                Dim c As Range = GetCell(i, j)
                If c Is Nothing Then Continue For
                c.Formula = "" : c.Value = ""
                SetCell(i, j, c)
            Next
        Next
    End Sub

    Friend Sub Cut(ByVal R As Range)
        Copy(R)
        Clear(R)
    End Sub

    ''' <summary>
    ''' Pastes at the top left cell of R: the cells copied here while the clipboard still holds their text, else the
    ''' clipboard's text (tab-separated values, one line a row). Returns False with nothing to paste.
    ''' </summary>
    Friend Function Paste(ByVal R As Range) As Boolean
        If R Is Nothing OrElse Not R.RangeOK Then Return False
        Dim text As String = ""
        Try
            If Clipboard.ContainsText Then text = Clipboard.GetText
        Catch ex As Exception
        End Try
        Dim useBuffer As Boolean = Buffer IsNot Nothing AndAlso (text = "" OrElse text = BufferText OrElse (text = " " AndAlso BufferText = ""))
        If Not useBuffer AndAlso text = "" Then Return False
        SaveUndo()
        If useBuffer Then
            For i As Integer = 0 To Buffer.Count - 1
                For j As Integer = 0 To Buffer(i).Length - 1
                    Dim c As New Range(R.RowIndex + i, R.ColumnIndex + j, Buffer(i)(j))
                    If GetCell(R.RowIndex + i, R.ColumnIndex + j) IsNot Nothing Then SetCell(R.RowIndex + i, R.ColumnIndex + j, c)
                Next
            Next
        Else
            Dim lines() As String = text.Replace(vbCrLf, vbLf).TrimEnd(vbLf.ToCharArray).Split(vbLf(0))
            For i As Integer = 0 To lines.Length - 1
                Dim vals() As String = lines(i).Split(vbTab(0))
                For j As Integer = 0 To vals.Length - 1
                    Dim c As Range = GetCell(R.RowIndex + i, R.ColumnIndex + j)
                    If c Is Nothing Then Continue For
                    c.Formula = "" : c.Value = vals(j)
                    SetCell(R.RowIndex + i, R.ColumnIndex + j, c)
                Next
            Next
        End If
        Return True
    End Function
#End Region

#Region "Format, rows"
    ''' <summary>Switches a font style of the cells of R, on when the first cell has it off.</summary>
    Friend Sub ToggleFontStyle(ByVal R As Range, ByVal Style As FontStyle)
        If R Is Nothing OrElse Not R.RangeOK Then Return
        Dim first As Range = GetCell(R.RowIndex, R.ColumnIndex)
        If first Is Nothing Then Return
        SaveUndo()
        Dim f0 As Font = If(first.Font, SystemFonts.DefaultFont)
        Dim turnOn As Boolean = (f0.Style And Style) = 0
        For i As Integer = R.RowIndex To R.RowIndex + R.RowCount - 1
            For j As Integer = R.ColumnIndex To R.ColumnIndex + R.ColumnCount - 1
                Dim c As Range = GetCell(i, j)
                If c Is Nothing Then Continue For
                Dim f As Font = If(c.Font, SystemFonts.DefaultFont)
                c.Font = New Font(f, If(turnOn, f.Style Or Style, f.Style And Not Style))
                SetCell(i, j, c)
            Next
        Next
    End Sub

    ''' <summary>Hides (Height -1) or shows again (Height 0: the default height) the rows of R.</summary>
    Friend Sub HideRows(ByVal R As Range, ByVal Hide As Boolean)
        If R Is Nothing OrElse Not R.RangeOK Then Return
        SaveUndo()
        For i As Integer = R.RowIndex To R.RowIndex + R.RowCount - 1
            Dim DR As DataRow = Row(i)
            If DR IsNot Nothing AndAlso DR.Table.Columns.Contains("Height") Then DR("Height") = If(Hide, -1, 0)
        Next
    End Sub
#End Region

#Region "Editing a cell"
    ''' <summary>
    ''' Starts editing the cell at the top left of R in txt (placed over the cell's rectangle Rect): its formula, or
    ''' its value, unless ClearText (typing over the cell); SelectAll selects the text, else the caret goes to its end.
    ''' </summary>
    Friend Function BeginEdit(ByVal txt As TextBox, ByVal R As Range, ByVal Rect As Rectangle, ByVal ClearText As Boolean, ByVal SelectAll As Boolean) As Boolean
        If R Is Nothing OrElse Not R.RangeOK Then Return False
        Dim c As Range = GetCell(R.RowIndex, R.ColumnIndex)
        If c Is Nothing OrElse GetData().Columns(R.ColumnIndex).DataType IsNot GetType(String) Then Return False
        EditCell = c
        txt.Multiline = False
        txt.Bounds = Rect
        txt.Text = If(ClearText, "", If(c.Formula <> "", c.Formula, BrameNix.Converts.ToStr(c.Value, "")))
        txt.BringToFront()
        txt.Visible = True
        If SelectAll Then txt.SelectAll() Else txt.SelectionStart = txt.Text.Length
        txt.Focus()
        Return True
    End Function

    ''' <summary>Writes the edited text to the cell (a text starting with "=" as its formula). False when not editing.</summary>
    Friend Function EndEdit(ByVal txt As TextBox) As Boolean
        If EditCell Is Nothing Then Return False
        Dim c As Range = EditCell
        EditCell = Nothing
        txt.Location = New Point(-200, -200)
        Dim s As String = txt.Text
        txt.Text = ""
        SaveUndo()
        If s.StartsWith("=") Then
            c.Formula = s : c.Value = ""
        Else
            c.Formula = "" : c.Value = s
        End If
        SetCell(c.RowIndex, c.ColumnIndex, c)
        Return True
    End Function

    Friend Sub CancelEdit(ByVal txt As TextBox)
        EditCell = Nothing
        txt.Location = New Point(-200, -200)
        txt.Text = ""
    End Sub
#End Region
End Class
