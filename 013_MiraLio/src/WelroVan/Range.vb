#Region "Imports"
'System
Imports System.Drawing
Imports System.Windows.Forms
'BrameNix
Imports BrameNix
'FenveVia
Imports FenveVia
'MiraLio
Imports MiraLio.Interface.Format
#End Region


Namespace WelroVan
    ''' <summary>
    ''' Range is serializable, but fields marked NonSerialized (the StringFormat and the cell lookup
    ''' behind the row/column indexer) are not written, so after deserialization they must be
    ''' rebuilt or set again.
    ''' </summary>
    <Serializable()> _
    Public Class Range

#Region "Private Fields"
        '---property
        Private _ColumnIndex As Int32  'ColIdx
        ''' <summary>
        ''' Row and column indices are zero-based, and -1 means unset. BottomRowIndex,
        ''' RightColumnIndex, Address, RangeOK and ContainsCell all treat a negative index as an
        ''' empty range.
        ''' </summary>
        Private _RowIndex As Int32 'RowIdx
        Private _ColumnCount As Int32
        Private _RowCount As Int32
        ''' <summary>
        ''' Address(False) returns this field unchanged. Address(True) builds its text from the
        ''' indices and counts and never writes here.
        ''' </summary>
        Private _Address As String = ""

        ''' <summary>
        ''' The BackColor and ForeColor getters replace Transparent with these same defaults, White
        ''' and Black, and write the replacement back into the field.
        ''' </summary>
        Private _BackColor As System.Drawing.Color = System.Drawing.Color.White
        Private _ForeColor As System.Drawing.Color = System.Drawing.Color.Black

        Private _Rectangle As Rectangle
        Private _Description As String
        Private _Formula As String
        Private _Value As Object
        Private _ValueType As String
        ''' <summary>
        ''' Draw overwrites this text with the current Value each time it paints, so a value set
        ''' here lasts only until the next Draw.
        ''' </summary>
        Private _Text As String
        Private _Format As String
        Private _Tag As Object

        Private _Lock As Boolean
        ''' <summary>
        ''' Every new Range starts with the shared base font. _FromStr goes back to this same
        ''' instance whenever the font field is empty or matches the base font string.
        ''' </summary>
        Private _Font As Font = mFonts.BaseFonts_Base
        ''' <summary>
        ''' NonSerialized, and deserialization runs no field initializers, so a new StringFormat is
        ''' created after a round trip. Alignment, VAlignment and Draw need it.
        ''' </summary>
        <NonSerialized()> Private _StrFormat As New System.Drawing.StringFormat

        <System.Runtime.Serialization.OnDeserialized()> _
        Private Sub OnDeserializedRange(ByVal context As System.Runtime.Serialization.StreamingContext)
            If _StrFormat Is Nothing Then _StrFormat = New System.Drawing.StringFormat
        End Sub

        ''' <summary>
        ''' The parent range is a normal field, so it is serialized along with this range and is
        ''' copied by reference in the copy constructor and in Clone.
        ''' </summary>
        Private _ParentCell As Range
        ''' <summary>
        ''' The row/column indexer reads and writes through this object. Because it is
        ''' NonSerialized, it is Nothing after deserialization until it is assigned again.
        ''' </summary>
        <NonSerialized()> Private _Cells As Range

#End Region

#Region "New Sub"
        ''' <summary>
        ''' With no arguments this builds a range at (-1, -1) with zero size. For such a range
        ''' RangeOK is False, Address is empty and ContainsCell is always False.
        ''' </summary>
        Public Sub New(Optional ByVal iRowIndex As Int32 = -1, Optional ByVal iColumnIndex As Int32 = -1, Optional ByVal iRowCount As Int32 = 0, Optional ByVal iColumnCout As Int32 = 0)
            _RowIndex = iRowIndex
            _ColumnIndex = iColumnIndex
            _RowCount = iRowCount
            _ColumnCount = iColumnCout
            _Lock = False
        End Sub

        ''' <summary>
        ''' The font and StringFormat are stored by reference, not copied. The Alignment and
        ''' VAlignment setters therefore change the caller's StringFormat object, and so does any
        ''' later parse that sets alignment.
        ''' </summary>
        Public Sub New(ByVal iRowIndex As Int32, ByVal iColumnIndex As Int32, ByVal iRowCount As Int32, ByVal iColumnCout As Int32, _
                       ByVal iLeft As Int32, ByVal iTop As Int32, ByVal iWidth As Int32, ByVal iHeight As Int32, _
                       ByVal iValue As Object, ByVal iFormat As String, ByVal iFont As Font, ByVal iStrFormat As StringFormat)
            _RowIndex = iRowIndex
            _ColumnIndex = iColumnIndex
            _RowCount = iRowCount
            _ColumnCount = iColumnCout
            _Lock = False

            _Rectangle = New Rectangle(iLeft, iTop, iWidth, iHeight)
            _Value = iValue
            _Format = iFormat

            _Font = iFont
            _StrFormat = iStrFormat
        End Sub

        ''' <summary>
        ''' The same ColumnIndex selects both the DataRow item that is parsed and the column the
        ''' range records.
        ''' </summary>
        Public Sub New(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32, ByVal TLRow As DataRow)
            FromStr(RowIndex, ColumnIndex, TLRow.Item(ColumnIndex))
        End Sub

        Public Sub New(ByVal R As Range)
            ' A Nothing source is replaced by an empty (-1, -1, 0, 0) range, so the copy gets
            ' default position, colors and font instead of throwing.
            If R Is Nothing Then R = New Range(-1, -1, 0, 0)
            With R
                _RowIndex = .RowIndex
                _ColumnIndex = .ColumnIndex
                _RowCount = .RowCount
                _ColumnCount = .ColumnCount
                _Lock = .Lock

                ' Location and Size go through the properties, so the whole rectangle is copied.
                ' Reading BackColor and ForeColor through their getters turns a Transparent source
                ' color into White or Black.
                Me.Location = .Location
                Me.Size = .Size
                _Font = .Font
                _ForeColor = .ForeColor
                _BackColor = .BackColor

                _Value = .Value
                _Formula = .Formula
                _Description = .Description
                _Format = .Format
                _ParentCell = .ParentCell
                ' The StringFormat reference is shared, not cloned, so changing Alignment on the
                ' copy also changes the source. Text, Address and the cell lookup are not copied.
                _StrFormat = .StringFormat
                _Tag = .Tag
                _ValueType = .ValueType

            End With
        End Sub

        ''' <summary>
        ''' Parses serialized cell text as the cell at row 0, column 0.
        ''' </summary>
        Public Sub New(ByVal RangeStr As String)
            FromStr(0, 0, RangeStr)
        End Sub

        Public Sub New(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32, ByVal RangeStr As String)
            FromStr(RowIndex, ColumnIndex, RangeStr)
        End Sub
        ''' <summary>
        ''' Parses serialized cell text and resets position to a single cell at the given indices.
        ''' The fields in the text are separated by ConstDefinition.sp_iCell.
        ''' </summary>
        Public Sub FromStr(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32, ByVal RangeStr As String)
            _FromStr(RowIndex, ColumnIndex, RangeStr)
        End Sub
        ''' <summary>
        ''' Every call first resets the range to one 1x1 cell with an empty rectangle, formula and
        ''' value, and then chooses the layout by field count. One field gives value only. Two
        ''' fields give value and formula. Eight fields are the _ToString layout: type, value,
        ''' formula, font, fore color, back color, alignment, vertical alignment. Nine fields are
        ''' the same, except the formula comes from the ninth field.
        ''' </summary>
        Private Sub _FromStr(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32, ByVal RangeStr As String)
            _RowIndex = RowIndex
            _ColumnIndex = ColumnIndex
            _RowCount = 1
            _ColumnCount = 1
            _Lock = False

            _Rectangle = Nothing
            _Formula = ""
            _Value = ""
            ' Empty input skips parsing and falls through to the default style block with an empty
            ' value and formula.
            If RangeStr <> "" Then
                Dim strs() As String = Split(RangeStr, ConstDefinition.sp_iCell)
                Select Case strs.Length
                    Case 1
                        _Value = strs(0)
                        _Formula = ""
                    Case 2
                        _Value = strs(0)
                        _Formula = strs(1)
                    Case 8
                        _ValueType = strs(0) '##2013-06-20## 
                        ' An "#Error" value is kept as text and its type is forced to String, so
                        ' no numeric conversion is tried on it.
                        If strs(1) = "#Error" Then
                            _Value = strs(1)
                            _ValueType = "String"
                        Else
                            Select Case _ValueType
                                ' Numeric types are converted only when IsNumeric accepts the
                                ' text; otherwise the raw text is kept. For example, "Double" with
                                ' "3.5" stores the Double 3.5, while "Double" with "abc" stores
                                ' "abc".
                                Case "Double", "Single"
                                    If IsNumeric(strs(1)) Then
                                        _Value = BrameNix.Converts.ToDbl(strs(1), 0)
                                    Else
                                        _Value = strs(1)
                                    End If
                                Case "Integer"
                                    If IsNumeric(strs(1)) Then
                                        _Value = BrameNix.Converts.ToInt(strs(1), 0)
                                    Else
                                        _Value = strs(1)
                                    End If
                                Case Else
                                    _Value = strs(1)
                            End Select
                        End If

                        _Formula = strs(2)
                        ' An empty font field and the base font string both map to the shared base
                        ' font instance, so a new Font is built only for other font descriptions.
                        If strs(3) = "" Then
                            _Font = mFonts.BaseFonts_Base
                        Else
                            If strs(3) = mFonts.BaseFonts_BaseStr Then
                                _Font = mFonts.BaseFonts_Base
                            Else
                                _Font = BrameNix.Converts.Str2Font(strs(3))
                            End If
                        End If

                        ' Colors are stored as hex text and decoded by Hex2Color.
                        _ForeColor = BrameNix.Converts.Hex2Color(strs(4))
                        _BackColor = BrameNix.Converts.Hex2Color(strs(5))
                        ' Alignments are stored as the StringAlignment numbers: 0 Near, 1 Center,
                        ' 2 Far. Text that does not parse becomes 0, which is Near.
                        Me.Alignment = BrameNix.Converts.ToInt(strs(6), 0)
                        Me.VAlignment = BrameNix.Converts.ToInt(strs(7), 0)
                        ' Leaving here skips the default style block at the end, so the parsed
                        ' font, colors and alignment survive and _Format is not touched.
                        Exit Sub
                    Case 9
                        _ValueType = strs(0) '##2013-06-20## 
                        If strs(1) = "#Error" Then
                            _Value = strs(1)
                            _ValueType = "String"
                        Else
                            Select Case _ValueType
                                Case "Double", "Single"
                                    If IsNumeric(strs(1)) Then
                                        _Value = BrameNix.Converts.ToDbl(strs(1), 0)
                                    Else
                                        _Value = strs(1)
                                    End If
                                Case "Integer"
                                    If IsNumeric(strs(1)) Then
                                        _Value = BrameNix.Converts.ToInt(strs(1), 0)
                                    Else
                                        _Value = strs(1)
                                    End If
                                Case Else
                                    _Value = strs(1)
                            End Select
                        End If

                        ' In the nine-field layout the formula is read from the last field, and
                        ' the third field is not read.
                        _Formula = strs(8)
                        If strs(3) = "" Then
                            _Font = mFonts.BaseFonts_Base
                        Else
                            If strs(3) = mFonts.BaseFonts_BaseStr Then
                                _Font = mFonts.BaseFonts_Base
                            Else
                                _Font = BrameNix.Converts.Str2Font(strs(3))
                            End If
                        End If

                        _ForeColor = BrameNix.Converts.Hex2Color(strs(4))
                        _BackColor = BrameNix.Converts.Hex2Color(strs(5))
                        Me.Alignment = BrameNix.Converts.ToInt(strs(6), 0)
                        Me.VAlignment = BrameNix.Converts.ToInt(strs(7), 0)
                        ' As in the eight-field case, exiting early keeps the parsed style and
                        ' leaves _Format unchanged.
                        Exit Sub
                    Case Else
                        _Value = strs(0)
                End Select
            End If

            ' This point is reached only for empty input or a field count other than 8 or 9. It
            ' clears the format and restores the base font, black on white, and top-left
            ' alignment.
            _Format = ""
            _Font = mFonts.BaseFonts_Base
            _ForeColor = Color.Black
            _BackColor = Color.White
            Me.Alignment = StringAlignment.Near
            Me.VAlignment = StringAlignment.Near
        End Sub

        Public Sub FromStr_TLSpeedUpGetCell(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32, ByVal RangeStr As String)
            _FromStr_TLSpeedUpGetCell(RowIndex, ColumnIndex, RangeStr)
        End Sub
        ''' <summary>
        ''' This is a lighter parse. It sets position, size, lock, value and formula but never
        ''' touches the rectangle, font, colors, alignment or format. Those keep whatever the object
        ''' held before, so reusing one instance across calls carries them over.
        ''' </summary>
        Private Sub _FromStr_TLSpeedUpGetCell(ByVal RowIndex As Int32, ByVal ColumnIndex As Int32, ByVal RangeStr As String)
            _RowIndex = RowIndex
            _ColumnIndex = ColumnIndex
            _RowCount = 1
            _ColumnCount = 1
            _Lock = False
            _Formula = ""
            _Value = ""
            If RangeStr <> "" Then
                ' The exact texts "0" and "1" are stored as string values without splitting, and
                ' they leave the formula empty.
                If RangeStr = "0" Then
                    _Value = "0"
                    Exit Sub
                ElseIf RangeStr = "1" Then
                    _Value = "1"
                    Exit Sub
                End If
                Dim strs() As String = Split(RangeStr, ConstDefinition.sp_iCell)
                Select Case strs.Length
                    Case 1
                        _Value = strs(0)
                        _Formula = ""
                        ' A single field that starts with "=" becomes both the formula and the
                        ' value. For example, "=A1+1" sets Formula and Value to "=A1+1".
                        If strs(0).StartsWith("=") Then
                            _Formula = strs(0)
                            _Value = _Formula
                        End If
                    Case 2
                        _Value = strs(0)
                        _Formula = strs(1)
                    ' Only type, value and formula are read from the eight-field layout here. The
                    ' style fields are ignored.
                    Case 8
                        _ValueType = strs(0) '##2013-06-20## 
                        If strs(1) = "#Error" Then
                            _Value = strs(1)
                            _ValueType = "String"
                        Else
                            Select Case _ValueType
                                Case "Double", "Single"
                                    If IsNumeric(strs(1)) Then
                                        _Value = BrameNix.Converts.ToDbl(strs(1), 0)
                                    Else
                                        _Value = strs(1)
                                    End If
                                Case "Integer"
                                    If IsNumeric(strs(1)) Then
                                        _Value = BrameNix.Converts.ToInt(strs(1), 0)
                                    Else
                                        _Value = strs(1)
                                    End If
                                Case Else
                                    _Value = strs(1)
                            End Select
                        End If

                        _Formula = strs(2)
                    ' For any other field count, the first field becomes the value and the formula
                    ' stays empty.
                    Case Else
                        _Value = strs(0)
                End Select


            End If
        End Sub

#End Region

#Region " Property"
#Region "Property Base"
        Public Property ColumnIndex() As Int32
            Get
                Return _ColumnIndex
            End Get
            Set(ByVal value As Int32)
                _ColumnIndex = value
            End Set
        End Property

        Public Property RowIndex() As Int32
            Get
                Return _RowIndex
            End Get
            Set(ByVal value As Int32)
                _RowIndex = value
            End Set
        End Property

        Public Property ColumnCount() As Int32
            Get
                Return _ColumnCount
            End Get
            Set(ByVal value As Int32)
                _ColumnCount = value
            End Set
        End Property

        Public Property RowCount() As Int32
            Get
                Return _RowCount
            End Get
            Set(ByVal value As Int32)
                _RowCount = value
            End Set
        End Property

        ''' <summary>
        ''' The last row covered, inclusive. For example, RowIndex 2 with RowCount 3 gives 2 + 3 - 1
        ''' = 4. An unset index or a count below 1 gives -1.
        ''' </summary>
        Public ReadOnly Property BottomRowIndex() As Int32
            Get
                If _RowIndex < 0 Then
                    Return -1
                ElseIf _RowCount < 1 Then
                    Return -1
                Else
                    Return _RowIndex + _RowCount - 1
                End If
            End Get
        End Property

        ''' <summary>
        ''' The last column covered, inclusive, computed the same way as BottomRowIndex. For
        ''' example, ColumnIndex 1 with ColumnCount 2 gives 2.
        ''' </summary>
        Public ReadOnly Property RightColumnIndex() As Int32
            Get
                If _ColumnIndex < 0 Then
                    Return -1
                ElseIf _ColumnCount < 1 Then
                    Return -1
                Else
                    Return _ColumnIndex + _ColumnCount - 1
                End If
            End Get
        End Property


        ''' <summary>
        ''' This builds a spreadsheet-style address from the zero-based indices, with row numbers
        ''' shifted to one-based. Row 2, column 1, size 1x1 gives "B3". Row 0, column 0 with 3 rows
        ''' and 2 columns gives "A1:B3". Any negative index or count below 1 gives "".
        ''' </summary>
        Public ReadOnly Property Address(Optional ByVal ReGetAddress As Boolean = True) As String
            Get
                If ReGetAddress Then
                    If (_RowIndex < 0) Then Return ""
                    If (_ColumnIndex < 0) Then Return ""
                    If (_RowCount < 1) Then Return ""
                    If (_ColumnCount < 1) Then Return ""
                    If _RowCount = 1 And _ColumnCount = 1 Then
                        Return (ABCHex(_ColumnIndex) & (_RowIndex + 1))
                    Else
                        ' In this expression "+" binds tighter than "&", so the row arithmetic is
                        ' done before concatenation.
                        Return ABCHex(_ColumnIndex) & _RowIndex + 1 & ":" & ABCHex(_ColumnIndex + _ColumnCount - 1) & (_RowIndex + _RowCount)
                    End If

                Else
                    Return _Address
                End If
            End Get

        End Property


        Public Property BackColor() As System.Drawing.Color
            Get
                ' The getter writes White back into the field when it finds Transparent, so
                ' reading the property changes the stored color.
                If _BackColor = Color.Transparent Then _BackColor = Color.White
                Return _BackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _BackColor = Value
            End Set
        End Property

        Public Property ForeColor() As System.Drawing.Color
            Get
                If _ForeColor = Color.Transparent Then _ForeColor = Color.Black
                Return _ForeColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                _ForeColor = Value
            End Set
        End Property

        ''' <summary>
        ''' Each call creates a new brush. The caller owns it and must dispose it.
        ''' </summary>
        Public ReadOnly Property BackColorBrush() As SolidBrush
            Get
                Return New SolidBrush(Me.BackColor)
            End Get
        End Property

        Public ReadOnly Property ForeColorBrush() As SolidBrush
            Get
                Return New SolidBrush(Me.ForeColor)
            End Get
        End Property

        ''' <summary>
        ''' Rectangle is a structure, so this getter returns a copy. Changes must go through
        ''' Location, Size, Left, Top, Width or Height, which modify the field itself.
        ''' </summary>
        Public Property Rectangle() As System.Drawing.Rectangle
            Get
                Return _Rectangle
            End Get
            Set(ByVal Value As System.Drawing.Rectangle)
                _Rectangle = Value
            End Set
        End Property

        Public Property Location() As System.Drawing.Point
            Get
                Return _Rectangle.Location
            End Get
            Set(ByVal Value As System.Drawing.Point)
                _Rectangle.Location = Value
            End Set
        End Property

        Public Property Left() As Int32
            Get
                Return _Rectangle.Left
            End Get
            Set(ByVal Value As Int32)
                ' Setting Left moves the rectangle and keeps its width, so Right moves by the same
                ' amount.
                _Rectangle.Location = New System.Drawing.Point(Value, _Rectangle.Top)
            End Set
        End Property

        Public Property Top() As Int32
            Get
                Return _Rectangle.Top
            End Get
            Set(ByVal Value As Int32)
                _Rectangle.Location = New System.Drawing.Point(_Rectangle.Left, Value)
            End Set
        End Property

        ''' <summary>
        ''' This follows System.Drawing.Rectangle, so it is Left + Width, one pixel past the last
        ''' covered column.
        ''' </summary>
        Public ReadOnly Property Right() As Int32
            Get
                Return _Rectangle.Right
            End Get
        End Property

        Public ReadOnly Property Bottom() As Int32
            Get
                Return _Rectangle.Bottom
            End Get
        End Property

        Public Property Size() As System.Drawing.Size
            Get
                Return _Rectangle.Size
            End Get
            Set(ByVal Value As System.Drawing.Size)
                _Rectangle.Size = Value
            End Set
        End Property

        Public Property Width() As Int32
            Get
                Return _Rectangle.Width
            End Get
            Set(ByVal Value As Int32)
                _Rectangle.Width = Value
            End Set
        End Property

        Public Property Height() As Int32
            Get
                Return _Rectangle.Height
            End Get
            Set(ByVal Value As Int32)
                _Rectangle.Height = Value
            End Set
        End Property

        Public Sub Draw(ByRef gr As Graphics, Optional ByVal DrawBackColor As Boolean = False)
            _Draw(gr, DrawBackColor)
        End Sub
        ''' <summary>
        ''' Nothing is drawn when the rectangle has zero or negative width or height, or when Value
        ''' is Nothing. In those cases the background is not filled either and _Text is left
        ''' unchanged.
        ''' </summary>
        Private Sub _Draw(ByRef gr As Graphics, Optional ByVal DrawBackColor As Boolean = False)
            If _Rectangle.Width > 0 AndAlso _Rectangle.Height > 0 Then
                If Not _Value Is Nothing Then
                    ' Value is converted to String by late binding. A numeric value is drawn in
                    ' its default string form; _Format is not applied here.
                    _Text = Value
                    If DrawBackColor Then
                        ' The fill uses the raw _BackColor field, so a Transparent back color is
                        ' painted as is. The text below uses the ForeColor getter, which replaces
                        ' Transparent with Black.
                        Using br As New System.Drawing.SolidBrush(_BackColor)
                            ' The fill starts one pixel in from the left and top and ends at the
                            ' rectangle's right and bottom, so the leftmost column and top row of
                            ' pixels stay unpainted.
                            gr.FillRectangle(br, New Rectangle(Rectangle.Left + 1, Rectangle.Top + 1, Rectangle.Width - 1, Rectangle.Height - 1))
                        End Using
                    End If
                    Using fr As New System.Drawing.SolidBrush(Me.ForeColor)
                        ' The text is laid out inside the whole rectangle using _StrFormat, so
                        ' Alignment and VAlignment decide where it appears.
                        gr.DrawString(_Text, _Font, fr, _Rectangle, _StrFormat)
                    End Using
                End If
            End If
        End Sub

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property


        Public Property Formula() As String
            Get
                Return _Formula
            End Get
            Set(ByVal Value As String)
                _Formula = Value
            End Set
        End Property

        Public Property Value() As Object
            Get
                Return _Value
            End Get
            Set(ByVal Value As Object)
                _Value = Value
            End Set
        End Property

        Public Property ValueType() As String
            Get
                Return _ValueType
            End Get
            Set(ByVal Value As String)
                _ValueType = Value
            End Set
        End Property


        ''' <summary>
        ''' Draw overwrites this property with the current Value.
        ''' </summary>
        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal Value As String)
                _Text = Value
            End Set
        End Property

        Public Property Format() As String
            Get
                Return _Format
            End Get
            Set(ByVal Value As String)
                _Format = Value
            End Set
        End Property

        Public Property Tag() As Object
            Get
                Return _Tag
            End Get
            Set(ByVal Value As Object)
                _Tag = Value
            End Set
        End Property

        Public Property Lock() As Boolean
            Get
                Return _Lock
            End Get
            Set(ByVal Value As Boolean)
                _Lock = Value
            End Set
        End Property

        Public Property Font() As Font
            Get
                Return _Font
            End Get
            Set(ByVal Value As Font)
                _Font = Value
            End Set
        End Property

        Public Property FontName() As String
            Get
                Return _Font.Name
            End Get
            Set(ByVal Value As String)
                ' A new Font is built with the same size and style under the new family name. The
                ' old Font object is not disposed here.
                _Font = New Font(Value, _Font.Size, _Font.Style)
            End Set
        End Property

        Public Property FontSize() As Single
            Get
                Return _Font.Size
            End Get
            Set(ByVal Value As Single)
                ' The size changes while family and style are kept. A new Font replaces the old
                ' one.
                _Font = New Font(_Font.FontFamily, Value, _Font.Style)
            End Set
        End Property

        Public Property FontBold() As Boolean
            Get
                Return _Font.Bold
            End Get
            Set(ByVal Value As Boolean)
                If _Font.Bold <> Value Then
                    ' Style flags are added or subtracted as integers, and only when the current
                    ' state differs, so a flag is never added twice. For example, Italic (2) with
                    ' bold turned on becomes 2 + 1 = 3, which is Bold plus Italic.
                    Dim i As Int32 = IIf(_Font.Bold, -FontStyle.Bold, FontStyle.Bold)
                    _Font = New Font(_Font, _Font.Style + i)
                End If
            End Set
        End Property

        Public Property FontItalic() As Boolean
            Get
                Return _Font.Italic
            End Get
            Set(ByVal Value As Boolean)
                If _Font.Italic <> Value Then
                    ' The same toggle as FontBold, using the Italic flag value.
                    Dim i As Int32 = IIf(_Font.Italic, -FontStyle.Italic, FontStyle.Italic)
                    _Font = New Font(_Font, _Font.Style + i)
                End If
            End Set
        End Property

        Public Property FontUnderline() As Boolean
            Get
                Return _Font.Underline
            End Get
            Set(ByVal Value As Boolean)
                If _Font.Underline <> Value Then
                    ' The same toggle as FontBold, using the Underline flag value.
                    Dim i As Int32 = IIf(_Font.Underline, -FontStyle.Underline, FontStyle.Underline)
                    _Font = New Font(_Font, _Font.Style + i)
                End If
            End Set
        End Property

        Public Property FontStrikeout() As Boolean
            Get
                Return _Font.Strikeout
            End Get
            Set(ByVal Value As Boolean)
                If _Font.Strikeout <> Value Then
                    ' The same toggle as FontBold, using the Strikeout flag value.
                    Dim i As Int32 = IIf(_Font.Strikeout, -FontStyle.Strikeout, FontStyle.Strikeout)
                    _Font = New Font(_Font, _Font.Style + i)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The object is shared, not copied, both ways. Alignment and VAlignment read and write it
        ''' directly, so the StringFormat must not be Nothing when they are used.
        ''' </summary>
        Public Property StringFormat() As StringFormat
            Get
                Return _StrFormat
            End Get
            Set(ByVal Value As StringFormat)
                _StrFormat = Value
            End Set
        End Property


        Public Property Alignment() As System.Drawing.StringAlignment
            Get
                Return _StrFormat.Alignment
            End Get
            Set(ByVal Value As System.Drawing.StringAlignment)
                ' This writes into the shared StringFormat, so every Range that holds the same
                ' instance changes too.
                _StrFormat.Alignment = Value
            End Set
        End Property

        Public Property VAlignment() As System.Drawing.StringAlignment
            Get
                Return _StrFormat.LineAlignment
            End Get
            Set(ByVal Value As System.Drawing.StringAlignment)
                _StrFormat.LineAlignment = Value
            End Set
        End Property


        ''' <summary>
        ''' This maps StringAlignment to the WinForms equivalent: Near to Left, Center to Center,
        ''' Far to Right. Any other value falls back to Left.
        ''' </summary>
        Public ReadOnly Property HorizontalAlignment() As System.Windows.Forms.HorizontalAlignment
            Get
                Select Case _StrFormat.Alignment
                    Case StringAlignment.Near
                        Return System.Windows.Forms.HorizontalAlignment.Left
                    Case StringAlignment.Center
                        Return System.Windows.Forms.HorizontalAlignment.Center
                    Case StringAlignment.Far
                        Return System.Windows.Forms.HorizontalAlignment.Right
                    Case Else
                        Return System.Windows.Forms.HorizontalAlignment.Left
                End Select
            End Get
        End Property

#End Region

#Region "Property Extra"
        Public Property ParentCell() As Range
            Get
                Return _ParentCell
            End Get
            Set(ByVal Value As Range)
                _ParentCell = Value
            End Set
        End Property


        ''' <summary>
        ''' An empty reference returns Nothing. A single address such as "C5" is turned into the
        ''' point (column 2, row 4) and looked up through the row/column indexer. An address that
        ''' does not parse returns Nothing.
        ''' </summary>
        Public Property _Default(ByVal reference As String) As Range
            Get
                If reference = "" Then
                    Return Nothing
                ElseIf reference.Contains(":") = False Then
                    Dim RowColPoint As Point = Address2RowCol(reference)
                    If RowColPoint.X >= 0 And RowColPoint.Y >= 0 Then
                        Return _Default(RowColPoint.Y, RowColPoint.X)
                    Else
                        Return Nothing
                    End If
                Else
                    Dim str() As String = Split(reference, ":")
                    If str.Length = 2 Then
                        Dim T1 As Range = _Default(str(0))
                        Dim T2 As Range = _Default(str(1))
                    End If
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As Range)
            End Set
        End Property


        ''' <summary>
        ''' Both get and set forward to the indexer of the range held in _Cells.
        ''' </summary>
        Public Property _Default(ByVal RowIndex As Int32, ByVal ColumnIdex As Int32) As Range
            Get
                Return _Cells._Default(RowIndex, ColumnIdex)
            End Get
            Set(ByVal Value As Range)
                _Cells._Default(RowIndex, ColumnIdex) = Value
            End Set
        End Property

        ''' <summary>
        ''' A function declared As Boolean turns Nothing into False. The result is True only when
        ''' both indices are 0 or more and both counts are at least 1.
        ''' </summary>
        Public ReadOnly Property RangeOK() As Boolean
            Get
                If _RowIndex < 0 Then
                    Return Nothing
                ElseIf _ColumnIndex < 0 Then
                    Return Nothing
                ElseIf _RowCount <= 0 Then
                    Return Nothing
                ElseIf _ColumnCount <= 0 Then
                    Return Nothing
                Else
                    Return True
                End If

            End Get
        End Property

#End Region
#End Region


#Region "Operator"
        ''' <summary>
        ''' Equality compares only position and size. Two ranges on the same cells with different
        ''' values, fonts or formulas are equal. Two Nothing operands are equal; one Nothing operand
        ''' is not.
        ''' </summary>
        Public Shared Operator =(ByVal Range1 As Range, ByVal Range2 As Range) As Boolean
            If Range1 Is Nothing Then Return Range2 Is Nothing
            If Range2 Is Nothing Then Return False
            If Range1._RowIndex <> Range2._RowIndex Then Return False
            If Range1._ColumnIndex <> Range2._ColumnIndex Then Return False
            If Range1._RowCount <> Range2._RowCount Then Return False
            If Range1._ColumnCount <> Range2._ColumnCount Then Return False
            Return True
        End Operator

        ''' <summary>
        ''' Defined through the = operator, so it follows the same rules, including for Nothing.
        ''' </summary>
        Public Shared Operator <>(ByVal Range1 As Range, ByVal Range2 As Range) As Boolean
            Return Not Range1 = Range2
        End Operator
#End Region

#Region "Function && Sub"
        ''' <summary>
        ''' This converts a zero-based column number into letters using a base-26 scheme with no
        ''' zero digit. For example, 27 gives 'B' (27 Mod 26 = 1), then 27 \ 26 - 1 = 0 gives 'A',
        ''' and the loop stops at -1, so the result is "AB". Similarly 25 gives "Z" and 26 gives
        ''' "AA".
        ''' </summary>
        Private Function ABCHex(ByVal ID As Int32) As String
            If (ID < 0) Then Return ""
            Dim UID As Int32 = ID
            Dim ARes As String = ""
            If (UID = 0) Then Return "A"

            Do While UID >= 0
                ' The "- 1" after integer division is what lets "A" stand for zero in every
                ' position.
                ARes = Chr(UID Mod 26 + 65) & ARes
                UID = UID \ 26 - 1
            Loop

            Return ARes
        End Function

        ''' <summary>
        ''' This is the inverse of ABCHex and returns a zero-based column. For "AB", the last letter
        ''' gives 1 and the first gives (65 - 64) * 26 = 26, for a total of 27. Empty text gives -1.
        ''' Lowercase letters are accepted because the text is uppercased first.
        ''' </summary>
        Private Function ABCHexU(ByVal AHex As String) As Int32
            If AHex = "" Then Return -1
            Dim NAHex As String = AHex.ToUpper
            Dim Pos As Int32 = 0
            Dim AStr As String

            Dim strLen As Int32 = NAHex.Length
            AStr = NAHex(strLen - 1).ToString
            Pos += Asc(AStr) - 65
            If strLen > 1 Then
                For I As Int32 = strLen - 2 To 0 Step -1
                    AStr = NAHex(I).ToString
                    Pos += (Asc(AStr) - 64) * (26 ^ (strLen - 1 - I))
                Next
            End If

            Return Pos
        End Function


        ''' <summary>
        ''' This returns a Point with X set to the zero-based column and Y set to the zero-based
        ''' row. For example, "B3" gives (1, 2). Empty text, a single character, a leading digit, or
        ''' trailing characters that are not numeric give (-1, -1).
        ''' </summary>
        Private Function Address2RowCol(ByVal Address As String) As Point
            Dim res As New Point(-1, -1)
            If Address = "" Then Return res
            If Address.Length = 1 Then Return res
            Address = Address.ToUpper
            Dim strCol As Object = Nothing
            Dim strRow As Object = Nothing
            For I As Int32 = 0 To Address.Length - 1
                ' The first digit splits the text into column letters and row digits.
                If "0" <= Address(I) And Address(I) <= "9" Then
                    If I = 0 Then Return res
                    strCol = Address.Substring(0, I)
                    strRow = Address.Substring(I)
                    If IsNumeric(strRow) Then
                        Exit For
                    Else
                        Return res
                    End If
                End If
            Next
            If strCol Is Nothing Or strRow Is Nothing Then Return res
            ' Values that IsNumeric accepts but that are not whole numbers are rejected. For
            ' example, "B3.5" gives 3.5 for the row, which does not equal its rounded Integer 4.
            If strRow <> CInt(strRow) Then Return res
            ' This converts the one-based row number in the address to the zero-based index.
            strRow -= 1
            res = New Point(ABCHexU(CStr(strCol)), strRow)
            strCol = Nothing
            strRow = Nothing
            Return res
        End Function


        Public Function ContainsCell(ByVal Cell As Range) As Boolean
            Return _ContainsCell(Cell)
        End Function
        ''' <summary>
        ''' Only the top-left index of Cell is tested, so a multi-cell argument counts as contained
        ''' when its first cell is inside this range. For example, A1:B3 contains row 2, column 1
        ''' but not row 3. A count of 0 on this range makes every test fail.
        ''' </summary>
        Private Function _ContainsCell(ByVal Cell As Range) As Boolean
            If Cell Is Nothing Then Return False
            If Me.RowIndex < 0 Then Return False
            If Me.ColumnIndex < 0 Then Return False
            If Cell.RowIndex < Me.RowIndex Then Return False
            If Cell.RowIndex > Me.RowIndex + Me.RowCount - 1 Then Return False
            If Cell.ColumnIndex < Me.ColumnIndex Then Return False
            If Cell.ColumnIndex > Me.ColumnIndex + Me.ColumnCount - 1 Then Return False
            Return True
        End Function

        Public Function ToStrX() As String
            Return Me.ToString
        End Function

        ''' <summary>
        ''' Shadows hides Object.ToString instead of overriding it, so a call through a variable
        ''' typed as Object gets the base version, not the serialized form.
        ''' </summary>
        Public Shadows Function ToString() As String
            Return _ToString()
        End Function

        Private Function _ToString() As String
            Try
                ' This writes the eight-field layout that _FromStr reads back, in the same order.
                ' A Nothing value or formula becomes empty text, and the alignments are written as
                ' their enum numbers.
                Return _ValueType & ConstDefinition.sp_iCell & _Value & ConstDefinition.sp_iCell & _Formula & ConstDefinition.sp_iCell & BrameNix.Converts.Font2Str(_Font) & ConstDefinition.sp_iCell & BrameNix.Converts.Color2Hex(_ForeColor) & ConstDefinition.sp_iCell & BrameNix.Converts.Color2Hex(_BackColor) & ConstDefinition.sp_iCell & Me.Alignment & ConstDefinition.sp_iCell & Me.VAlignment
            Catch ex As Exception
                ' A failure while serializing is reported through mEEr.Report and yields "". If
                ' _FromStr later reads that empty text, it produces a default empty cell.
                mEEr.Report(ex, "Range.ToStrX", "", Nothing)
                Return ""
            End Try

        End Function


        Public Function Clone() As Range
            ' This is a shallow copy. Font, StringFormat, Value, Tag, ParentCell and the cell
            ' lookup are shared with the original. Unlike the copy constructor, it also copies
            ' _Text, _Address and the cell lookup, and it keeps Transparent colors as they are.
            Return CType(Me.MemberwiseClone, Range)
        End Function

#End Region

    End Class


End Namespace
