' Represents one spreadsheet cell, or a merged block of cells, keeping its persisted content and
' style in a CellData object and holding its position, pixel rectangle, display text and cached
' pens in its own fields. A cell is loaded from a stored string: FromStr sends brace-wrapped text
' to JSON deserialization and anything else to a delimited-field parser, where the number of
' fields decides what each field means. Property accessors convert between CellData's strings and
' numbers and the drawing types Color, Pen and Font, building a new object on each read. Draw
' sizes the rectangle from the owning Sheet's row heights and column widths, then paints the
' background, borders and formatted text. ToStrX writes CellData back as JSON, so its output
' reloads through FromStr.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Imports BrameNix.Docs
Imports BrameNix
Imports ZendariaDocs
Imports Newtonsoft.Json
Imports System.Runtime.Serialization.Formatters.Binary


<Serializable()> _
Public Class CellRange
    
    ''' <summary>
    ''' Owning sheet; Draw reads RowHeight and ColWidth from it to size the cell, so it must be set
    ''' through the four-argument constructor before Draw is called.
    ''' </summary>
    Private _sht As Sheet

    ''' <summary>
    ''' Holds everything ToStrX serializes: value, type, formula, spans, colors, font and borders.
    ''' Row and column indexes are kept outside it, so the JSON carries no position of its own.
    ''' </summary>
    Private _celData As CellData

    Private _ColumnIndex As Integer

    Private _RowIndex As Integer

    ''' <summary>
    ''' Read through GridColor, which maps Transparent back to Black.
    ''' </summary>
    Private _GridColor As Color = Color.Black


    ''' <summary>
    ''' Created lazily by GridSolidPen from the grid color at first use, then reused on later reads.
    ''' </summary>
    Private _solidPen As Pen


    Private _dotPen As Pen

    ''' <summary>
    ''' Pixel rectangle of the cell. Draw recomputes its width and height from the sheet, but its
    ''' location comes only from the Rectangle, Location, Left and Top setters.
    ''' </summary>
    Private _Rec As Rectangle

    Private _Description As String


    ''' <summary>
    ''' Display form of Value, produced by the Text setter's number formatting and refreshed by Draw
    ''' before painting.
    ''' </summary>
    Private _Text As String

    Private _Lock As Boolean

    ''' <summary>
    ''' The only constructor that attaches a sheet, which Draw needs for sizing.
    ''' </summary>
    Public Sub New(RowIndex As Integer, ColumnIndex As Integer, RangeStr As String, sht As Sheet)
        _sht = sht
        Call FromStr(RowIndex, ColumnIndex, RangeStr)
    End Sub

    ''' <summary>
    ''' Default arguments give an unplaced cell at -1,-1 covering one row and one column. RangeOK
    ''' reports False for it until both indexes are set to zero or more.
    ''' </summary>
    Public Sub New(Optional iRowIndex As Integer = -1, Optional iColumnIndex As Integer = -1, Optional iRowCount As Integer = 1, Optional iColumnCout As Integer = 1)
        _celData = New CellData
        _RowIndex = iRowIndex
        _ColumnIndex = iColumnIndex
        Me.RowSpan = iRowCount
        Me.ColumnSpan = iColumnCout
        _Lock = False
    End Sub

    Public Sub New(RowIndex As Integer, ColumnIndex As Integer, RangeStr As String)
        Call FromStr(RowIndex, ColumnIndex, RangeStr)
    End Sub

    ''' <summary>
    ''' A fresh CellData is created first, so nothing from an earlier load survives. Text wrapped in
    ''' braces is treated as JSON; anything else, including an empty string, goes to the field
    ''' parser.
    ''' </summary>
    Public Sub FromStr(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal RangeStr As String)
        _celData = New CellData
        If RangeStr <> "" AndAlso (RangeStr.StartsWith("{") And RangeStr.EndsWith("}")) Then
            Call _FromJsonStr(RowIndex, ColumnIndex, RangeStr)
        Else
            Call _FromStr(RowIndex, ColumnIndex, RangeStr)
        End If
    End Sub

    ''' <summary>
    ''' The defaults assigned below are written into the CellData that deserialization then
    ''' replaces. In the end only the indexes, the lock flag and the emptied rectangle come from
    ''' this method, and every other setting comes from the JSON.
    ''' </summary>
    Private Sub _FromJsonStr(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal RangeStr As String)
        _RowIndex = RowIndex
        _ColumnIndex = ColumnIndex
        RowSpan = 1
        ColumnSpan = 1

        _Lock = False
        _Rec = New Rectangle
        Me.Formula = ""
        Me.Value = ""
        Font = mFonts.BaseFonts_Base
        ForeColor = Color.Black
        BackColor = Color.White
        Alignment = StringAlignment.Near
        VAlignment = StringAlignment.Center
        If RangeStr <> "" Then
            _celData = JsonConvert.DeserializeObject(Of CellData)(RangeStr)
        End If

    End Sub


    ''' <summary>
    ''' Resets position, spans and style to defaults, then overwrites only what the field list
    ''' supplies. An empty string therefore yields a blank one-by-one cell with the base font, black
    ''' text on white, near-aligned and vertically centered.
    ''' </summary>
    Private Sub _FromStr(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal RangeStr As String)
        _RowIndex = RowIndex
        _ColumnIndex = ColumnIndex
        RowSpan = 1
        ColumnSpan = 1

        _Lock = False
        _Rec = New Rectangle
        Me.Formula = ""
        Me.Value = ""
        Font = mFonts.BaseFonts_Base
        ForeColor = Color.Black
        BackColor = Color.White
        Alignment = StringAlignment.Near
        VAlignment = StringAlignment.Center
        If RangeStr <> "" Then

            ' The number of fields picks the layout: 1 is value; 2 is value and formula; 4 adds
            ' horizontal and vertical alignment; 5 adds a border list; 6 is value, formula, fore
            ' and back colors, then the two alignments; 8 to 11 are the typed layout read by
            ' case8. Counts of 9, 10 and 11 add column span, then row span, then a border list.
            Dim txtFields() As String = Strings.Split(RangeStr, ConstDefinition.sp_iCell)
            Select Case txtFields.Length
                Case 1
                    Value = txtFields(0)
                    Formula = ""
                Case 2
                    Value = txtFields(0)
                    Formula = txtFields(1)
                Case 4
                    Value = txtFields(0)
                    Formula = txtFields(1)
                    Alignment = BrameNix.Converts.ToInt(txtFields(2))
                    VAlignment = BrameNix.Converts.ToInt(txtFields(3))
                Case 5
                    Value = txtFields(0)
                    Formula = txtFields(1)
                    Alignment = BrameNix.Converts.ToInt(txtFields(2))
                    VAlignment = BrameNix.Converts.ToInt(txtFields(3))
                    Me.parseBorder(txtFields(4))
                Case 6
                    Value = txtFields(0)
                    Formula = txtFields(1)
                    If txtFields(2) <> "" Then ForeColor = BrameNix.Converts.Hex2Color(txtFields(2))
                    If txtFields(3) <> "" Then BackColor = BrameNix.Converts.Hex2Color(txtFields(3))
                    Alignment = BrameNix.Converts.ToInt(txtFields(4))
                    VAlignment = BrameNix.Converts.ToInt(txtFields(5))
                Case 8
                    Call case8(txtFields)
                Case 9
                    Call case8(txtFields)
                    ColumnSpan = BrameNix.Converts.ToInt(txtFields(8))
                Case 10
                    Call case8(txtFields)
                    ColumnSpan = BrameNix.Converts.ToInt(txtFields(8))
                    RowSpan = BrameNix.Converts.ToInt(txtFields(9))
                Case 11
                    Call case8(txtFields)
                    ColumnSpan = BrameNix.Converts.ToInt(txtFields(8))
                    RowSpan = BrameNix.Converts.ToInt(txtFields(9))
                    Me.parseBorder(txtFields(10))
                ' Counts with no layout, such as 3, 7 or more than 11, keep only the first field
                ' as the value and leave all other settings at their defaults.
                Case Else
                    Value = txtFields(0)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Border specs are separated by colons in the order top, left, bottom, right. Each non-empty
    ''' segment becomes a pen through Str2Pen, and an empty segment leaves that side as it was. For
    ''' example, three segments with an empty middle set the top and bottom borders and leave the
    ''' left one alone. Five or more segments match no branch, so no border is set.
    ''' </summary>
    Private Sub parseBorder(penStr As String)

        If penStr <> "" Then

            Dim pens() As String = Strings.Split(penStr, ":")
            If pens.Length = 1 Then
                If pens(0) IsNot Nothing Then
                    If pens(0) <> "" Then BorderTop = BrameNix.Converts.Str2Pen(pens(0))
                End If
            ElseIf pens.Length = 2 Then
                If pens(0) IsNot Nothing Then
                    If pens(0) <> "" Then BorderTop = BrameNix.Converts.Str2Pen(pens(0))
                End If
                If pens(1) IsNot Nothing Then
                    If pens(1) <> "" Then BorderLeft = BrameNix.Converts.Str2Pen(pens(1))
                End If
            ElseIf pens.Length = 3 Then
                If pens(0) IsNot Nothing Then
                    If pens(0) <> "" Then BorderTop = BrameNix.Converts.Str2Pen(pens(0))
                End If
                If pens(1) IsNot Nothing Then
                    If pens(1) <> "" Then BorderLeft = BrameNix.Converts.Str2Pen(pens(1))
                End If
                If pens(2) IsNot Nothing Then
                    If pens(2) <> "" Then BorderBottom = BrameNix.Converts.Str2Pen(pens(2))
                End If
            ElseIf pens.Length = 4 Then
                If pens(0) IsNot Nothing Then
                    If pens(0) <> "" Then BorderTop = BrameNix.Converts.Str2Pen(pens(0))
                End If
                If pens(1) IsNot Nothing Then
                    If pens(1) <> "" Then BorderLeft = BrameNix.Converts.Str2Pen(pens(1))
                End If
                If pens(2) IsNot Nothing Then
                    If pens(2) <> "" Then BorderBottom = BrameNix.Converts.Str2Pen(pens(2))
                End If
                If pens(3) IsNot Nothing Then
                    If pens(3) <> "" Then BorderRight = BrameNix.Converts.Str2Pen(pens(3))
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shared by the 8- to 11-field layouts, where the fields are value type, value, formula, font,
    ''' fore color, back color, horizontal alignment and vertical alignment. The value text is
    ''' converted to the declared numeric type only when IsNumeric accepts it; otherwise it is
    ''' stored as raw text.
    ''' </summary>
    Private Sub case8(txtFields() As String) ' for case 8 , 9, 10, 11

        ValueType = txtFields(0)
        ' An "#Error" value overrides the stored type with "String", so the Value getter returns
        ' the text instead of rejecting it as non-numeric.
        If txtFields(1) = "#Error" Then
            Value = txtFields(1)
            ValueType = "String"
        Else
            Select Case ValueType
                Case "Double", "Single"
                    If IsNumeric(txtFields(1)) Then
                        Value = BrameNix.Converts.ToDbl(txtFields(1))
                    Else
                        Value = txtFields(1)
                    End If
                Case "Integer"
                    If IsNumeric(txtFields(1)) Then
                        Value = BrameNix.Converts.ToInt(txtFields(1))
                    Else
                        Value = txtFields(1)
                    End If
                Case Else
                    Value = txtFields(1)
            End Select
        End If
        Formula = txtFields(2)
        ' An empty font field, or one equal to the base font's string form, reuses the shared base
        ' font; any other field is parsed with Str2Font.
        If txtFields(3) = "" Then
            Font = mFonts.BaseFonts_Base
        ElseIf txtFields(3) = mFonts.BaseFonts_BaseStr Then
            Font = mFonts.BaseFonts_Base
        Else
            Font = BrameNix.Converts.Str2Font(txtFields(3))
        End If


        ForeColor = BrameNix.Converts.Hex2Color(txtFields(4))
        BackColor = BrameNix.Converts.Hex2Color(txtFields(5))
        Alignment = BrameNix.Converts.ToInt(txtFields(6))
        VAlignment = BrameNix.Converts.ToInt(txtFields(7))
    End Sub

    Public Property ColumnIndex As Integer
        Get
            Return _ColumnIndex
        End Get
        Set(value As Integer)
            _ColumnIndex = value
        End Set
    End Property

    Public Property RowIndex As Integer
        Get
            Return _RowIndex
        End Get
        Set(value As Integer)
            _RowIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Spans live in CellData, so unlike the indexes they are saved by ToStrX and restored from
    ''' JSON.
    ''' </summary>
    Public Property ColumnSpan As Integer
        Get
            Return _celData.ColSpan
        End Get
        Set(value As Integer)
            _celData.ColSpan = value
        End Set
    End Property

    Public Property RowSpan As Integer
        Get
            Return _celData.RowSpan
        End Get
        Set(value As Integer)
            _celData.RowSpan = value
        End Set
    End Property

    ''' <summary>
    ''' Last row covered by the span, for example row 3 with span 2 gives 4. It returns -1 when the
    ''' cell is unplaced or the span is below 1.
    ''' </summary>
    Public ReadOnly Property BottomRowIndex As Integer
        Get
            If _RowIndex < 0 Then Return -1
            If Me.RowSpan < 1 Then Return -1

            Return _RowIndex + Me.RowSpan - 1
        End Get
    End Property

    ''' <summary>
    ''' Last column covered by the span, for example column 5 with span 3 gives 7, and -1 when the
    ''' cell is unplaced or the span is below 1.
    ''' </summary>
    Public ReadOnly Property RightColumnIndex As Integer
        Get
            If _ColumnIndex < 0 Then Return -1
            If Me.ColumnSpan < 1 Then Return -1

            Return _ColumnIndex + Me.ColumnSpan - 1
        End Get
    End Property

    ''' <summary>
    ''' Stored as a hex string; a missing or empty string reads back as White, so a new cell paints
    ''' a white background.
    ''' </summary>
    Public Property BackColor As Color
        Get
            If _celData.BColor Is Nothing Or _celData.BColor = "" Then
                Return Color.White
            Else
                Return BrameNix.Converts.Hex2Color(_celData.BColor)
            End If

        End Get
        Set(value As Color)
            _celData.BColor = BrameNix.Converts.Color2Hex(value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as a hex string; a missing or empty string reads back as Black.
    ''' </summary>
    Public Property ForeColor As Color
        Get
            If _celData.FColor Is Nothing Or _celData.FColor = "" Then
                Return Color.Black
            Else
                Return BrameNix.Converts.Hex2Color(_celData.FColor)
            End If
        End Get
        Set(value As Color)
            _celData.FColor = BrameNix.Converts.Color2Hex(value)
        End Set
    End Property


    Public Property GridColor As Color
        Get
            ' Transparent is replaced with Black on read, and the replacement is kept in the
            ' field.
            If _GridColor = Color.Transparent Then _GridColor = Color.Black

            Return _GridColor
        End Get
        Set(value As Color)
            _GridColor = value
        End Set
    End Property

    ''' <summary>
    ''' A new brush is made on each read, so the caller owns it and should dispose it, as Draw does
    ''' with Using.
    ''' </summary>
    Public ReadOnly Property BackColorBrush As SolidBrush
        Get
            Return New SolidBrush(BackColor)
        End Get
    End Property
    Public ReadOnly Property ForeColorBrush As SolidBrush
        Get
            Return New SolidBrush(ForeColor)
        End Get
    End Property
    Public ReadOnly Property GridSolidPen As Pen

        Get
            If _solidPen Is Nothing Then _solidPen = New Pen(GridColor)
            Return _solidPen
        End Get
    End Property

    ''' <summary>
    ''' The dot style is reapplied on every read, on the same cached pen that was built from the
    ''' grid color at first use.
    ''' </summary>
    Public ReadOnly Property GridDotPen As Pen
        Get
            If _dotPen Is Nothing Then _dotPen = New Pen(GridColor)
            _dotPen.DashStyle = DashStyle.Dot

            Return _dotPen
        End Get
    End Property

    Public Property Rectangle As Rectangle
        Get
            Return _Rec
        End Get
        Set(value As Rectangle)
            _Rec = value
        End Set
    End Property

    Public Property Location As Point
        Get
            Return _Rec.Location
        End Get
        Set(value As Point)
            _Rec.Location = value
        End Set
    End Property

    ''' <summary>
    ''' Moves the rectangle horizontally and keeps its top and size.
    ''' </summary>
    Public Property Left As Integer
        Get
            Return _Rec.Left
        End Get
        Set(value As Integer)
            _Rec.Location = New Point(value, _Rec.Top)
        End Set
    End Property

    ''' <summary>
    ''' Moves the rectangle vertically and keeps its left and size.
    ''' </summary>
    Public Property Top As Integer
        Get
            Return _Rec.Top
        End Get
        Set(value As Integer)
            _Rec.Location = New Point(_Rec.Left, value)
        End Set
    End Property

    Public ReadOnly Property Right As Integer
        Get
            Return _Rec.Right
        End Get
    End Property

    Public ReadOnly Property Bottom As Integer
        Get
            Return _Rec.Bottom
        End Get
    End Property

    Public Property Size As Size
        Get
            Return _Rec.Size
        End Get
        Set(value As Size)
            _Rec.Size = value
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return _Rec.Width
        End Get
        Set(value As Integer)
            _Rec.Width = value
        End Set
    End Property

    Public Property Height As Integer
        Get
            Return _Rec.Height
        End Get
        Set(value As Integer)
            _Rec.Height = value
        End Set
    End Property

    ''' <summary>
    ''' The getter rebuilds a new Pen on each read from the stored color, style and width, joined
    ''' with semicolons, and returns Nothing when no top border is stored. The setter splits
    ''' Pen2Str's output on semicolons into those three parts, and an empty result leaves any stored
    ''' border untouched.
    ''' </summary>
    Public Property BorderTop() As Pen
        Get

            If _celData.BdrTop Is Nothing Then
                Return Nothing
            Else
                Return BrameNix.Converts.Str2Pen(_celData.BdrTop.BdrColor & ";" & _celData.BdrTop.BdrStyle & ";" & _celData.BdrTop.BdrWidth)
            End If

        End Get
        Set(value As Pen)
            Dim penStr As String = BrameNix.Converts.Pen2Str(value)
            If penStr <> "" Then
                If _celData.BdrTop Is Nothing Then _celData.BdrTop = New CellBorder
                Dim bs() As String = Strings.Split(penStr, ";")

                _celData.BdrTop.BdrColor = bs(0)
                _celData.BdrTop.BdrStyle = CInt(bs(1))
                _celData.BdrTop.BdrWidth = CInt(bs(2))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same storage and rebuild scheme as BorderTop, applied to the left edge.
    ''' </summary>
    Public Property BorderLeft() As Pen
        Get

            If _celData.BdrLeft Is Nothing Then
                Return Nothing
            Else
                Return BrameNix.Converts.Str2Pen(_celData.BdrLeft.BdrColor & ";" & _celData.BdrLeft.BdrStyle & ";" & _celData.BdrLeft.BdrWidth)
            End If

        End Get
        Set(value As Pen)
            Dim penStr As String = BrameNix.Converts.Pen2Str(value)
            If penStr <> "" Then
                If _celData.BdrLeft Is Nothing Then _celData.BdrLeft = New CellBorder
                Dim bs() As String = Strings.Split(penStr, ";")

                _celData.BdrLeft.BdrColor = bs(0)
                _celData.BdrLeft.BdrStyle = CInt(bs(1))
                _celData.BdrLeft.BdrWidth = CInt(bs(2))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same storage and rebuild scheme as BorderTop, applied to the bottom edge.
    ''' </summary>
    Public Property BorderBottom() As Pen
        Get
            If _celData.BdrBottom Is Nothing Then
                Return Nothing
            Else
                Return BrameNix.Converts.Str2Pen(_celData.BdrBottom.BdrColor & ";" & _celData.BdrBottom.BdrStyle & ";" & _celData.BdrBottom.BdrWidth)
            End If
        End Get
        Set(value As Pen)
            Dim penStr As String = BrameNix.Converts.Pen2Str(value)
            If penStr <> "" Then
                If _celData.BdrBottom Is Nothing Then _celData.BdrBottom = New CellBorder
                Dim bs() As String = Strings.Split(penStr, ";")

                _celData.BdrBottom.BdrColor = bs(0)
                _celData.BdrBottom.BdrStyle = CInt(bs(1))
                _celData.BdrBottom.BdrWidth = CInt(bs(2))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same storage and rebuild scheme as BorderTop, applied to the right edge.
    ''' </summary>
    Public Property BorderRight() As Pen
        Get
            If _celData.BdrRight Is Nothing Then
                Return Nothing
            Else
                Return BrameNix.Converts.Str2Pen(_celData.BdrRight.BdrColor & ";" & _celData.BdrRight.BdrStyle & ";" & _celData.BdrRight.BdrWidth)
            End If
        End Get
        Set(value As Pen)
            Dim penStr As String = BrameNix.Converts.Pen2Str(value)
            If penStr <> "" Then
                If _celData.BdrRight Is Nothing Then _celData.BdrRight = New CellBorder
                Dim bs() As String = Strings.Split(penStr, ";")

                _celData.BdrRight.BdrColor = bs(0)
                _celData.BdrRight.BdrStyle = CInt(bs(1))
                _celData.BdrRight.BdrWidth = CInt(bs(2))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Height and width are sums over the spanned rows and columns. For example, RowSpan 3 at row 5
    ''' adds the heights of rows 5, 6 and 7. A span below 1 leaves the previous size unchanged.
    ''' Nothing is painted when either dimension is zero or less.
    ''' </summary>
    Public Sub Draw(ByRef gr As Graphics, gridDotPen As Pen)
        If Me.RowSpan = 1 Then
            _Rec.Height = _sht.RowHeight(_RowIndex)
        ElseIf 1 < Me.RowSpan Then
            _Rec.Height = 0
            For i = 0 To Me.RowSpan - 1
                _Rec.Height += _sht.RowHeight(_RowIndex + i)
            Next
        End If

        If Me.ColumnSpan = 1 Then
            _Rec.Width = _sht.ColWidth(_ColumnIndex)
        ElseIf 1 < Me.ColumnSpan Then
            _Rec.Width = 0
            For i = 0 To Me.ColumnSpan - 1
                _Rec.Width += _sht.ColWidth(_ColumnIndex + i)
            Next
        End If
        If _Rec.Width > 0 AndAlso _Rec.Height > 0 Then

            ' Assigning Value through the Text setter applies the numeric formatting before the
            ' text is drawn.
            Me.Text = Me.Value
            Using bb As SolidBrush = BackColorBrush
                ' The fill is inset by one pixel on the left and top so it does not cover grid
                ' lines already drawn on those edges.
                gr.FillRectangle(bb, New Rectangle(Left + 1, Top + 1, Width - 1, Height - 1))
            End Using
            ' Each border getter returns a new pen or Nothing, so the Using blocks dispose of
            ' every pen made for this paint.
            Using bp As Pen = BorderTop
                If bp IsNot Nothing Then
                    gr.DrawLine(bp, Left, Top, Right, Top)
                End If
            End Using
            Using bp As Pen = BorderLeft
                If bp IsNot Nothing Then
                    gr.DrawLine(bp, Left, Top, Left, Bottom)
                End If
            End Using
            Using bp As Pen = BorderBottom
                If bp IsNot Nothing Then
                    gr.DrawLine(bp, Left, Bottom, Right, Bottom)
                End If
            End Using
            Using bp As Pen = BorderRight
                If bp IsNot Nothing Then
                    gr.DrawLine(bp, Right, Top, Right, Bottom)
                End If
            End Using

            ' A numeric display value equal to zero is painted as blank text.
            If IsNumeric(_Text) Then
                If _Text = 0 Then _Text = ""
            End If
            ' Font and ForeColorBrush both create new objects, which are disposed here together
            ' with the StringFormat. The integer alignments are cast to StringAlignment.
            Using sft As New StringFormat, fnt As Font = Me.Font, fb As SolidBrush = ForeColorBrush
                sft.LineAlignment = VAlignment
                sft.Alignment = Alignment
                gr.DrawString(_Text, fnt, fb, _Rec, sft)
            End Using
        End If


    End Sub
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property

    ''' <summary>
    ''' A missing formula reads as an empty string rather than Nothing.
    ''' </summary>
    Public Property Formula As String
        Get
            If _celData.Formula Is Nothing Then
                Return ""
            Else
                Return _celData.Formula
            End If

        End Get
        Set(value As String)
            _celData.Formula = value
        End Set
    End Property

    ''' <summary>
    ''' For a "Double" or "Single" type, the stored text is returned as a Double, and for "Integer"
    ''' as an Integer. A non-numeric non-empty value under these types throws, while Nothing, an
    ''' empty value or any other type name is returned unchanged. For example, text kept by case8 as
    ''' non-numeric under "Integer" causes this exception on read.
    ''' </summary>
    Public Property Value As Object
        Get

            If _celData.Value IsNot Nothing Then
                If _celData.Value <> "" Then
                    Select Case ValueType
                        Case "Double", "Single"
                            If IsNumeric(_celData.Value) Then
                                Return BrameNix.Converts.ToDbl(_celData.Value)
                            Else
                                Throw New Exception("error value type on cell RowIndex" & RowIndex & " ColumnIndex " & ColumnIndex)
                            End If
                        Case "Integer"
                            If IsNumeric(_celData.Value) Then
                                Return BrameNix.Converts.ToInt(_celData.Value)
                            Else
                                Throw New Exception("error value type on cell RowIndex" & RowIndex & " ColumnIndex " & ColumnIndex)
                            End If
                        Case Else
                            Return _celData.Value
                    End Select
                Else
                    Return _celData.Value

                End If
            Else
                Return _celData.Value

            End If

        End Get
        Set(value As Object)
            _celData.Value = value
        End Set
    End Property

    Public Property ValueType As String
        Get
            Return _celData.ValType
        End Get
        Set(value As String)
            _celData.ValType = value
        End Set
    End Property

    ''' <summary>
    ''' Numeric types are shown with one decimal when the value lies strictly between -1000 and 1000
    ''' and with none otherwise. For example, 12.34 gets one decimal and 1500 gets none. A
    ''' non-numeric value under a numeric type throws, and Nothing or an empty string gives empty
    ''' text.
    ''' </summary>
    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            If value Is Nothing Or value = "" Then
                _Text = ""
            Else
                Select Case ValueType
                    Case "Double", "Single"
                        If IsNumeric(value) Then
                            If -1000 < value AndAlso value < 1000 Then
                                _Text = BrameNix.Converts.FormatDouble(value, 1)
                            Else
                                _Text = BrameNix.Converts.FormatDouble(value, 0)
                            End If
                        Else
                            Throw New Exception("error value type on cell RowIndex" & RowIndex & " ColumnIndex " & ColumnIndex)
                        End If
                    Case "Integer"
                        If IsNumeric(value) Then
                            If -1000 < value AndAlso value < 1000 Then
                                _Text = BrameNix.Converts.FormatDouble(value, 1)
                            Else
                                _Text = BrameNix.Converts.FormatDouble(value, 0)
                            End If
                        Else
                            Throw New Exception("error value type on cell RowIndex" & RowIndex & " ColumnIndex " & ColumnIndex)
                        End If
                    Case Else
                        _Text = value
                End Select
            End If
        End Set
    End Property

    Public Property Lock As Boolean
        Get
            Return _Lock
        End Get
        Set(ByVal Value As Boolean)
            _Lock = Value
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new Font from the stored fields, so callers should dispose it. An empty
    ''' name, a zero size or a zero style falls back to Times New Roman, 11.25 points and Regular.
    ''' </summary>
    Public Property Font As Font
        Get
            Dim faceName As String = "Times New Roman"
            Dim FontSize As Double = 11.25
            Dim fs As FontStyle = FontStyle.Regular


            If _celData.FontName IsNot Nothing AndAlso _celData.FontName <> "" Then faceName = _celData.FontName
            If _celData.FontSize <> 0 Then FontSize = CDbl(_celData.FontSize)
            If _celData.FontStype <> 0 Then fs = CType(_celData.FontStype, FontStyle)


            Return New Font(faceName, CSng(FontSize), fs, GraphicsUnit.Point)
        End Get
        Set(value As Font)
            Dim myFont As Font = value
            _celData.FontName = myFont.Name
            _celData.FontSize = myFont.Size
            _celData.FontStype = myFont.Style
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return _celData.FontName
        End Get
        Set(ByVal value As String)
            _celData.FontName = value
        End Set
    End Property

    Public Property FontSize() As Single
        Get
            Return _celData.FontSize
        End Get
        Set(ByVal value As Single)
            _celData.FontSize = value
        End Set
    End Property


    Public Property FontStype As Integer
        Get
            Return _celData.FontStype
        End Get
        Set(value As Integer)
            _celData.FontStype = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as an integer and cast to StringAlignment in Draw.
    ''' </summary>
    Public Property Alignment As Integer
        Get
            Return _celData.HAlignment
        End Get
        Set(value As Integer)
            _celData.HAlignment = value
        End Set
    End Property

    Public Property VAlignment As Integer
        Get
            Return _celData.VAlignment
        End Get
        Set(value As Integer)
            _celData.VAlignment = value
        End Set
    End Property

    ''' <summary>
    ''' True only when both indexes are zero or more and both spans are at least 1.
    ''' </summary>
    Public ReadOnly Property RangeOK() As Boolean
        Get
            If _RowIndex < 0 Then
                Return False
            ElseIf _ColumnIndex < 0 Then
                Return False
            ElseIf Me.RowSpan <= 0 Then
                Return False
            ElseIf Me.ColumnSpan <= 0 Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Two ranges are equal when their position and spans match; value, style and borders are
    ''' ignored. Two Nothing references are equal, and Nothing never equals an instance.
    ''' </summary>
    Public Shared Operator =(ByVal Range1 As CellRange, ByVal Range2 As CellRange) As Boolean
        If Range1 Is Nothing Then
            Return Range2 Is Nothing
        ElseIf Range2 Is Nothing Then
            Return False
        ElseIf Range1._RowIndex <> Range2._RowIndex Then
            Return False
        ElseIf Range1._ColumnIndex <> Range2._ColumnIndex Then
            Return False
        ElseIf Range1.RowSpan <> Range2.RowSpan Then
            Return False
        ElseIf Range1.ColumnSpan <> Range2.ColumnSpan Then
            Return False
        Else
            Return True
        End If
    End Operator

    Public Shared Operator <>(ByVal Range1 As CellRange, ByVal Range2 As CellRange) As Boolean
        Return Not (Range1 = Range2)
    End Operator

    Public Function ContainsCell(ByVal Cell As CellRange) As Boolean
        Return Me._ContainsCell(Cell)
    End Function

    ''' <summary>
    ''' Checks only the top-left cell of the argument against this range's rows and columns,
    ''' inclusive. For example, a range at row 2 with span 3 accepts rows 2 to 4. Because the
    ''' argument's own spans are ignored, a block starting inside this range counts as contained
    ''' even when it runs past its edge.
    ''' </summary>
    Private Function _ContainsCell(ByVal Cell As CellRange) As Boolean
        If Cell Is Nothing Then
            Return False
        ElseIf Me.RowIndex < 0 Then
            Return False
        ElseIf Me.ColumnIndex < 0 Then
            Return False
        ElseIf Cell.RowIndex < Me.RowIndex Then
            Return False
        ElseIf Cell.RowIndex > Me.RowIndex + Me.RowSpan - 1 Then
            Return False
        ElseIf Cell.ColumnIndex < Me.ColumnIndex Then
            Return False
        ElseIf Cell.ColumnIndex > Me.ColumnIndex + Me.ColumnSpan - 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Serializes only the CellData, with the DecimalJsonConverter applied. The object form starts
    ''' with a brace, so FromStr sends it back to the JSON branch, and the position has to be
    ''' supplied again by the caller.
    ''' </summary>
    Public Function ToStrX() As String
        Return JsonConvert.SerializeObject(_celData, New DecimalJsonConverter)
    End Function

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy, so reference-typed fields such as the sheet and the
    ''' cached pens refer to the same objects in the original and the copy.
    ''' </summary>
    Public Function Clone() As CellRange
        Return CType(MemberwiseClone(), CellRange)
    End Function

End Class
