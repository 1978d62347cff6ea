' Models one spreadsheet cell or rectangular block of cells. It holds zero-based row and column
' indexes with row and column counts, a pixel rectangle for drawing, and the cell's value, value
' type, formula, font, colours and text alignment. ToStrX flattens a cell into eight fields joined
' by AppMain.sp_iCell, and FromStr parses that text back. FromStr also accepts a two-field
' value-and-formula form or a bare value, so the two methods must keep the same field order.
' Address and the Item indexer convert between indexes and letter-number addresses such as B3
' through ABCHex, ABCHexU and Address2RowCol, and a negative index or a count below one marks a
' range as unset.
Option Strict Off
Option Explicit On
Option Infer On


Namespace Zendaria.WelroVan
    Friend Class Range
#Region "Construct"
        ''' <summary>
        ''' Defaults of -1, -1, 0, 0 describe an unset range, for which RangeOK is False and Address
        ''' is empty.
        ''' </summary>
        Public Sub New(Optional ByVal iRowIndex As Integer = -1, Optional ByVal iColumnIndex As Integer = -1, Optional ByVal iRowCount As Integer = 0, Optional ByVal iColumnCout As Integer = 0)
            _RowIndex = iRowIndex
            _ColumnIndex = iColumnIndex
            _RowCount = iRowCount
            _ColumnCount = iColumnCout
            _Lock = False
        End Sub

        ''' <summary>
        ''' Builds a fully laid-out cell in one call; the four pixel values become the drawing
        ''' Rectangle, while colours keep their field defaults of black on white.
        ''' </summary>
        Public Sub New(ByVal iRowIndex As Integer,
                       ByVal iColumnIndex As Integer,
                       ByVal iRowCount As Integer,
                       ByVal iColumnCout As Integer,
                       ByVal iLeft As Integer,
                       ByVal iTop As Integer,
                       ByVal iWidth As Integer,
                       ByVal iHeight As Integer,
                       ByVal iValue As Object,
                       ByVal iFormat As String,
                       ByVal iFont As Font,
                       ByVal iStrFormat As StringFormat)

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
        ''' Reads the serialized cell text from column ColumnIndex of the row and parses it with
        ''' FromStr, so the row must hold strings written by ToStrX or one of the shorter forms
        ''' FromStr accepts.
        ''' </summary>
        Public Sub New(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal TLRow As DataRow)
            FromStr(RowIndex, ColumnIndex, CType(TLRow(ColumnIndex), String))
        End Sub

        ''' <summary>
        ''' Copy constructor; a Nothing argument yields a copy of an unset range. StringFormat and
        ''' ParentCell are copied as references, so the copy shares the same StringFormat object,
        ''' and changing Alignment or VAlignment on one also changes the other.
        ''' </summary>
        Public Sub New(ByVal R As Range)
            If R Is Nothing Then
                R = New Range(-1, -1, 0, 0)
            End If
            With R
                _RowIndex = .RowIndex
                _ColumnIndex = .ColumnIndex
                _RowCount = .RowCount
                _ColumnCount = .ColumnCount
                _Lock = .Lock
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
                _StrFormat = .StringFormat
                _Tag = .Tag
                _ValueType = .ValueType
            End With
        End Sub

        ''' <summary>
        ''' Always makes a 1 x 1 range at the given position and clears Rectangle, Formula and Value
        ''' before parsing. Eight fields restore value type, value, formula, font, colours and
        ''' alignments and return at once, leaving Format unchanged. Two fields give value and
        ''' formula, and any other count uses the first field as the value. Empty text and every
        ''' non-eight-field case end at UnknownStr, which applies the default style.
        ''' </summary>
        Public Sub FromStr(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal RangeStr As String)
            _RowIndex = RowIndex
            _ColumnIndex = ColumnIndex
            _RowCount = 1
            _ColumnCount = 1
            _Lock = False
            _Rectangle = Nothing
            _Formula = ""
            _Value = ""
            If RangeStr = "" Then
                GoTo UnknownStr
            End If
            Dim TStr() As String = Split(RangeStr, AppMain.sp_iCell)
            Select Case TStr.Length
                Case 2
                    _Value = TStr(0)
                    _Formula = TStr(1)
                    GoTo UnknownStr
                Case Is = 8
                    _ValueType = TStr(0)
                    ' An error marker is kept as text and forces the value type to String
                    ' regardless of the stored type.
                    If TStr(1) = "#Error" Then
                        _Value = TStr(1)
                        _ValueType = "String"
                    Else
                        Select Case _ValueType
                            Case "Double", "Single"
                                ' Numeric text is stored as a Double for Double or Single and as
                                ' an Integer for Integer, e.g. type Integer with "42" gives 42 as
                                ' Integer; text that is not numeric stays a String.
                                If IsNumeric(TStr(1)) Then
                                    _Value = CDbl(Converts.ToDbl(CType(TStr(1), String), 0))
                                Else
                                    _Value = TStr(1)
                                End If
                            Case "Integer"
                                If IsNumeric(TStr(1)) Then
                                    _Value = CInt(Converts.ToInt(CType(TStr(1), String), 0))
                                Else
                                    _Value = TStr(1)
                                End If
                            Case Else
                                _Value = TStr(1)
                        End Select
                    End If
                    _Formula = TStr(2)
                    _Font = Converts.Str2Font(CType(TStr(3), String))
                    _ForeColor = Converts.Hex2Color(CType(TStr(4), String))
                    _BackColor = Converts.Hex2Color(CType(TStr(5), String))
                    ' Alignments are stored as the integer values of StringAlignment, as ToStrX
                    ' writes them.
                    Me.Alignment = CType(TStr(6), System.Drawing.StringAlignment)
                    Me.VAlignment = CType(TStr(7), System.Drawing.StringAlignment)
                    Exit Sub
                Case Else
                    _Value = TStr(0)
            End Select
' Default style for partial or unrecognised text: empty format, the font Converts.Str2Font returns
' for an empty string, black text on white, and near alignment both ways.
UnknownStr:
            _Format = ""
            _Font = Converts.Str2Font("")
            _ForeColor = Color.Black
            _BackColor = Color.White
            Me.Alignment = CType(StringAlignment.Near, System.Drawing.StringAlignment)
            Me.VAlignment = CType(StringAlignment.Near, System.Drawing.StringAlignment)
        End Sub

#End Region

#Region "Property"
        Private _ColumnIndex As Integer

        Public Property ColumnIndex() As Integer
            Get
                Return _ColumnIndex
            End Get
            Set(ByVal Value As Integer)
                _ColumnIndex = Value
            End Set
        End Property

        Private _RowIndex As Integer

        Public Property RowIndex() As Integer
            Get
                Return _RowIndex
            End Get
            Set(ByVal Value As Integer)
                _RowIndex = Value
            End Set
        End Property

        Private _ColumnCount As Integer

        Public Property ColumnCount() As Integer
            Get
                Return (_ColumnCount)
            End Get
            Set(ByVal Value As Integer)
                _ColumnCount = Value
            End Set
        End Property

        Private _RowCount As Integer

        Public Property RowCount() As Integer
            Get
                Return (_RowCount)
            End Get
            Set(ByVal Value As Integer)
                _RowCount = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the row just past the last one, e.g. RowIndex 2 with RowCount 3 covers rows 2 to
        ''' 4 and returns 5; gives -1 for an unset range.
        ''' </summary>
        Public ReadOnly Property BottomRowIndex() As Integer
            Get
                If _RowIndex < 0 Then
                    Return -1
                End If
                If _RowCount < 1 Then
                    Return -1
                End If
                Return (_RowIndex + _RowCount)
            End Get
        End Property

        ''' <summary>
        ''' Exclusive right bound in columns, computed like BottomRowIndex: ColumnIndex 1 with
        ''' ColumnCount 2 returns 3; -1 when unset.
        ''' </summary>
        Public ReadOnly Property RightColumnIndex() As Integer
            Get
                If _ColumnIndex < 0 Then
                    Return -1
                End If
                If _ColumnCount < 1 Then
                    Return -1
                End If
                Return (_ColumnIndex + _ColumnCount)
            End Get
        End Property

        ''' <summary>
        ''' Builds a spreadsheet-style address with letter columns and one-based rows. RowIndex 0
        ''' and ColumnIndex 0 at 1 x 1 give A1. RowIndex 1, ColumnIndex 27, RowCount 2 and
        ''' ColumnCount 3 give AB2:AD3, where the end column is 27 + 3 - 1 = 29 and the end row is 1
        ''' + 2 = 3. An unset range yields an empty string.
        ''' </summary>
        Public ReadOnly Property Address() As String
            Get
                If _RowIndex < 0 Then
                    Return ""
                End If
                If _ColumnIndex < 0 Then
                    Return ""
                End If
                If _RowCount < 1 Then
                    Return ""
                End If
                If _ColumnCount < 1 Then
                    Return ""
                End If
                If _RowCount = 1 And _ColumnCount = 1 Then
                    Return ((ABCHex(_ColumnIndex) & CStr(_RowIndex + 1)))
                End If
                Return ((ABCHex(_ColumnIndex) & CStr(_RowIndex + 1) & ":" & ABCHex(_ColumnIndex + _ColumnCount - 1) & CStr(_RowIndex + _RowCount)))
            End Get
        End Property

        ''' <summary>
        ''' The colour defaults match the black-on-white style FromStr applies for partial text.
        ''' </summary>
        Private _BackColor As Color = Color.White

        Public Property BackColor() As Color
            Get
                Return _BackColor
            End Get
            Set(ByVal Value As Color)
                _BackColor = Value
            End Set
        End Property

        Private _ForeColor As Color = Color.Black

        Public Property ForeColor() As Color
            Get
                Return _ForeColor
            End Get
            Set(ByVal Value As Color)
                _ForeColor = Value
            End Set
        End Property

        Private _Rectangle As Rectangle

        Public Property Rectangle() As Rectangle
            Get
                Return _Rectangle
            End Get
            Set(ByVal Value As Rectangle)
                _Rectangle = Value
            End Set
        End Property

        ''' <summary>
        ''' Rectangle is a structure, so these setters write into the _Rectangle field itself; Left
        ''' and Top rebuild the location and keep the other coordinate.
        ''' </summary>
        Public Property Location() As Point
            Get
                Return _Rectangle.Location
            End Get
            Set(ByVal Value As Point)
                _Rectangle.Location = Value
            End Set
        End Property

        Public Property Left() As Integer
            Get
                Return _Rectangle.Left
            End Get
            Set(ByVal Value As Integer)
                _Rectangle.Location = New Point(Value, _Rectangle.Top)
            End Set
        End Property

        Public Property Top() As Integer
            Get
                Return _Rectangle.Top
            End Get
            Set(ByVal Value As Integer)
                _Rectangle.Location = New Point(_Rectangle.Left, Value)
            End Set
        End Property

        ''' <summary>
        ''' Right and Bottom come from Rectangle as Left + Width and Top + Height, one past the last
        ''' pixel.
        ''' </summary>
        Public ReadOnly Property Right() As Integer
            Get
                Return (_Rectangle.Right)
            End Get
        End Property

        Public ReadOnly Property Bottom() As Integer
            Get
                Return (_Rectangle.Bottom)
            End Get
        End Property

        Public Property Size() As Size
            Get
                Return _Rectangle.Size
            End Get
            Set(ByVal Value As Size)
                _Rectangle.Size = Value
            End Set
        End Property

        Public Property Width() As Integer
            Get
                Return _Rectangle.Width
            End Get
            Set(ByVal Value As Integer)
                _Rectangle.Width = Value
            End Set
        End Property

        Public Property Height() As Integer
            Get
                Return _Rectangle.Height
            End Get
            Set(ByVal Value As Integer)
                _Rectangle.Height = Value
            End Set
        End Property

        ''' <summary>
        ''' Draws only when the rectangle has positive width and height and a value is set. The
        ''' value is converted to a string and stored in Text, then drawn with the cell's font, fore
        ''' colour and StringFormat so it aligns inside the rectangle; the brush is disposed after
        ''' the call.
        ''' </summary>
        Friend Sub Draw(ByRef gr As Graphics)
            If _Rectangle.Width > 0 AndAlso _Rectangle.Height > 0 AndAlso _Value IsNot Nothing Then
                _Text = CType(Value, String)
                Using ForeBrush As New SolidBrush(_ForeColor)
                    gr.DrawString(_Text, _Font, ForeBrush, _Rectangle, _StrFormat)
                End Using
            End If
        End Sub

        Private _Description As String = ""

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property

        Private _Formula As String

        Public Property Formula() As String
            Get
                Return _Formula
            End Get
            Set(ByVal Value As String)
                _Formula = Value
            End Set
        End Property

        Private _Value As Object

        Public Property Value() As Object
            Get
                Return _Value
            End Get
            Set(ByVal Value As Object)
                _Value = Value
            End Set
        End Property

        Private _ValueType As String

        Public Property ValueType() As String
            Get
                Return _ValueType
            End Get
            Set(ByVal Value As String)
                _ValueType = Value
            End Set
        End Property

        Private _Text As String

        Public Property Text() As String
            Get
                Return (_Text)
            End Get
            Set(ByVal Value As String)
                _Text = Value
            End Set
        End Property

        Private _Format As String

        Public Property Format() As String
            Get
                Return (_Format)
            End Get
            Set(ByVal Value As String)
                _Format = Value
            End Set
        End Property

        Private _Tag As Object

        Public Property Tag() As Object
            Get
                Return (_Tag)
            End Get
            Set(ByVal Value As Object)
                _Tag = Value
            End Set
        End Property

        Private _Lock As Boolean

        Public Property Lock() As Boolean
            Get
                Return (_Lock)
            End Get
            Set(ByVal Value As Boolean)
                _Lock = Value
            End Set
        End Property

        ''' <summary>
        ''' Each instance starts with its own 11 pt Times New Roman regular font.
        ''' </summary>
        Private _Font As New Font("Times New Roman", 11, FontStyle.Regular, GraphicsUnit.Point)

        Public Property Font() As Font
            Get
                Return (_Font)
            End Get
            Set(ByVal Value As Font)
                _Font = Value
            End Set
        End Property

        ''' <summary>
        ''' FontStyle is a flag set with Bold 1, Italic 2, Underline 4 and Strikeout 8. The style is
        ''' changed only when the current state differs, so adding or subtracting the flag toggles
        ''' exactly that bit, e.g. Bold plus Italic (3) with FontBold set to False becomes 3 - 1 =
        ''' 2, Italic only. A new Font is built because a Font's style cannot be changed in place.
        ''' </summary>
        Public Property FontBold() As Boolean
            Get
                Return (_Font.Bold)
            End Get
            Set(ByVal Value As Boolean)
                If _Font.Bold <> Value Then
                    Dim TmpValue As Integer = CInt(IIf(_Font.Bold, -1, 1))
                    _Font = New Font(_Font, CType(_Font.Style + TmpValue, FontStyle))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same toggle as FontBold, using the Italic flag value 2.
        ''' </summary>
        Public Property FontItalic() As Boolean
            Get
                Return (_Font.Italic)
            End Get
            Set(ByVal Value As Boolean)
                If _Font.Italic <> Value Then
                    Dim TmpValue As Integer = CInt(IIf(_Font.Italic, -2, 2))
                    _Font = New Font(_Font, CType(_Font.Style + TmpValue, FontStyle))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same toggle as FontBold, using the Underline flag value 4.
        ''' </summary>
        Public Property FontUnderline() As Boolean
            Get
                Return (_Font.Underline)
            End Get
            Set(ByVal Value As Boolean)
                If _Font.Underline <> Value Then
                    Dim TmpValue As Integer = CInt(IIf(_Font.Underline, -4, 4))
                    _Font = New Font(_Font, CType(_Font.Style + TmpValue, FontStyle))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same toggle as FontBold, using the Strikeout flag value 8.
        ''' </summary>
        Public Property FontStrikeout() As Boolean
            Get
                Return (_Font.Strikeout)
            End Get
            Set(ByVal Value As Boolean)
                If _Font.Strikeout <> Value Then
                    Dim TmpValue As Integer = CInt(IIf(_Font.Strikeout, -8, 8))
                    _Font = New Font(_Font, CType(_Font.Style + TmpValue, FontStyle))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Each instance gets its own StringFormat. Alignment and VAlignment read and write this
        ''' object directly, so replacing it through StringFormat also replaces both alignments.
        ''' </summary>
        Private _StrFormat As New StringFormat

        Public Property StringFormat() As StringFormat
            Get
                Return (_StrFormat)
            End Get
            Set(ByVal Value As StringFormat)
                _StrFormat = Value
            End Set
        End Property

        ''' <summary>
        ''' Horizontal alignment within the rectangle; VAlignment below maps to LineAlignment, the
        ''' vertical one.
        ''' </summary>
        Public Property Alignment() As StringAlignment
            Get
                Return (_StrFormat.Alignment)
            End Get
            Set(ByVal Value As StringAlignment)
                _StrFormat.Alignment = Value
            End Set
        End Property

        Public Property VAlignment() As StringAlignment
            Get
                Return (_StrFormat.LineAlignment)
            End Get
            Set(ByVal Value As StringAlignment)
                _StrFormat.LineAlignment = Value
            End Set
        End Property

        ''' <summary>
        ''' Maps the StringAlignment to the WinForms equivalent: Near to Left, Center to Center and
        ''' Far to Right, with Left for any other value.
        ''' </summary>
        Public ReadOnly Property HorizontalAlignment() As HorizontalAlignment
            Get
                Select Case _StrFormat.Alignment
                    Case StringAlignment.Near
                        Return (Windows.Forms.HorizontalAlignment.Left)
                    Case StringAlignment.Center
                        Return (Windows.Forms.HorizontalAlignment.Center)
                    Case StringAlignment.Far
                        Return (Windows.Forms.HorizontalAlignment.Right)
                    Case Else
                        Return (Windows.Forms.HorizontalAlignment.Left)
                End Select
            End Get
        End Property

        Private _ParentCell As Range

        Public Property ParentCell() As Range
            Get
                Return (_ParentCell)
            End Get
            Set(ByVal Value As Range)
                _ParentCell = Value
            End Set
        End Property

        ''' <summary>
        ''' A single address such as B3 is turned into a zero-based column and row by Address2RowCol
        ''' and passed to the integer indexer; an empty or unparseable address gives Nothing.
        ''' </summary>
        Default Public Property Item(ByVal reference As String) As Range
            Get
                Dim TmpResult As Range
                If reference = "" Then
                    TmpResult = Nothing
                ElseIf reference.Contains(":") = False Then
                    'A2,AB10
                    Dim TmpP As Point = Address2RowCol(reference)
                    ' Point X holds the column and Y the row, while the indexer takes the row
                    ' first, hence the swap.
                    If TmpP.X >= 0 And TmpP.Y >= 0 Then
                        Return Me.Item(TmpP.Y, TmpP.X)
                    Else
                        Return Nothing
                    End If
                Else
                    'A2:A1000
                    Dim TsStr() As String = Split(reference, ":")
                    If TsStr.Length = 2 Then
                        If Me.Item(TsStr(0)) Is Nothing Then
                        Else
                            Dim T2 As Range = Me.Item(TsStr(1))
                        End If
                    End If
                    Return Nothing
                End If
                Return (TmpResult)
            End Get
            Set(ByVal Value As Range)
            End Set
        End Property

        Default Public Property Item(ByVal RowIndex As Integer, ByVal ColumnIdex As Integer) As Range
            Get
                Return (_Cells(RowIndex, ColumnIdex))
            End Get
            Set(ByVal Value As Range)
                _Cells(RowIndex, ColumnIdex) = Value
            End Set
        End Property

        Private _Cells As Range

        ''' <summary>
        ''' True only when both indexes are zero or more and both counts are at least one, the same
        ''' conditions under which Address is non-empty.
        ''' </summary>
        Public ReadOnly Property RangeOK() As Boolean
            Get
                If _RowIndex < 0 Then
                    Return (False)
                End If
                If _ColumnIndex < 0 Then
                    Return (False)
                End If
                If _RowCount < 1 Then
                    Return (False)
                End If
                If _ColumnCount < 1 Then
                    Return (False)
                End If
                Return (True)
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Equality compares only position and extent, that is the row and column indexes and
        ''' counts; value, formula and style are ignored. Two Nothing operands are equal, and
        ''' Nothing never equals an instance.
        ''' </summary>
        Public Shared Operator =(ByVal Range1 As Range, ByVal Range2 As Range) As Boolean
            If Range1 Is Nothing Then
                Return (Range2 Is Nothing)
            ElseIf Range2 Is Nothing Then
                Return (False)
            ElseIf Range1._RowIndex <> Range2._RowIndex Then
                Return (False)
            ElseIf Range1._ColumnIndex <> Range2._ColumnIndex Then
                Return (False)
            ElseIf Range1._RowCount <> Range2._RowCount Then
                Return (False)
            ElseIf Range1._ColumnCount <> Range2._ColumnCount Then
                Return (False)
            Else
                Return (True)
            End If
        End Operator

        Public Shared Operator <>(ByVal Range1 As Range, ByVal Range2 As Range) As Boolean
            Return Not (Range1 = Range2)
        End Operator
        ''' <summary>
        ''' Converts a zero-based column index to letters in bijective base 26. Each pass takes T
        ''' Mod 26 as the next letter to the left, and T \ 26 - 1 moves to the next digit. For 27,
        ''' 27 Mod 26 = 1 gives B and T becomes 0, which gives A; T then becomes -1 and the result
        ''' is AB. 25 gives Z, 26 gives AA, and negative input gives an empty string.
        ''' </summary>
        Public Function ABCHex(ByVal ID As Integer) As String
            If ID < 0 Then
                Return ""
            End If
            Dim T As Integer = ID
            Dim TS As String = ""
            If T = 0 Then
                Return ("A")
            End If
            Do While (T >= 0)
                TS = CStr((Chr(T Mod 26 + 65) & TS))
                T = T \ 26 - 1
            Loop
            Return (TS)
        End Function
        ''' <summary>
        ''' Inverse of ABCHex: the last letter contributes its offset from A, and each earlier
        ''' letter contributes its offset from A plus one, times a power of 26. For AB, B gives 1
        ''' and A gives 1 x 26, for a total of 27. Letters are upper-cased first, and an empty
        ''' string gives -1.
        ''' </summary>
        Public Function ABCHexU(ByVal AHex As String) As Integer
            If AHex = "" Then
                Return (-1)
            End If
            Dim T2 As String = AHex.ToUpper
            Dim TS As String
            Dim TP As Integer = 0
            Dim TLen As Integer = T2.Length
            TS = CStr(T2.Chars(TLen - 1))
            TP = CInt(TP + (Asc(TS) - 65))
            If TLen > 1 Then
                For i As Integer = TLen - 2 To 0 Step -1
                    TS = CStr(T2.Chars(i))
                    TP = CInt(TP + (Asc(TS) - 64) * Math.Pow(26, (TLen - 1 - i)))
                Next
            End If
            Return (TP)
        End Function
        ''' <summary>
        ''' Splits an address at its first digit into a letter part and a number part and returns
        ''' Point(column, zero-based row), e.g. b3 becomes B3 and then (1, 2). It returns (-1, -1)
        ''' for empty or one-character input, a leading digit, no digits, or a number part that is
        ''' not numeric.
        ''' </summary>
        Private Function Address2RowCol(ByVal Address As String) As Point
            Dim TmpResult As New Point(-1, -1)
            If Address = "" Then
                Return (TmpResult)
            End If
            If Address.Length = 1 Then
                Return TmpResult
            End If
            Address = Address.ToUpper
            Dim TspH As Object = Nothing
            Dim TspV As Object = Nothing
            For i As Integer = 0 To (Address.Length - 1)
                If "0" <= CType(Address.Chars(i), String) And CType(Address.Chars(i), String) <= "9" Then
                    If i = 0 Then
                        Return (TmpResult)
                    Else
                        TspH = Address.Substring(0, i)
                        TspV = Address.Substring(i)
                        If IsNumeric(TspV) Then
                            Exit For
                        Else
                            Return TmpResult
                        End If
                    End If
                End If
            Next
            If TspH Is Nothing Or TspV Is Nothing Then
                Return TmpResult
            End If
            ' The row text must equal its Integer conversion; the row is then made zero-based by
            ' subtracting one.
            If TspV <> CType(TspV, Integer) Then
                Return TmpResult
            End If
            TspV = TspV - 1
            TmpResult = New Point(ABCHexU(CType(TspH, String)), CType(TspV, Integer))
            TspH = Nothing
            TspV = Nothing
            Return TmpResult
        End Function

#Region "ContainsCell"
        ''' <summary>
        ''' Tests whether Cell's top-left position lies inside this range, inclusive at both ends:
        ''' rows RowIndex to RowIndex + RowCount - 1 and likewise for columns. For example, a range
        ''' at row 2 with 3 rows accepts rows 2, 3 and 4. Cell's own counts are not considered, and
        ''' Nothing or an unset origin gives False.
        ''' </summary>
        Friend Function ContainsCell(ByVal Cell As Range) As Boolean
            If Cell Is Nothing Then
                Return (False)
            ElseIf Me.RowIndex < 0 Then
                Return (False)
            ElseIf Me.ColumnIndex < 0 Then
                Return (False)
            ElseIf Cell.RowIndex < Me.RowIndex Then
                Return (False)
            ElseIf Cell.RowIndex > Me.RowIndex + Me.RowCount - 1 Then
                Return (False)
            ElseIf Cell.ColumnIndex < Me.ColumnIndex Then
                Return (False)
            ElseIf Cell.ColumnIndex > Me.ColumnIndex + Me.ColumnCount - 1 Then
                Return (False)
            Else
                Return (True)
            End If
        End Function

#End Region

        ''' <summary>
        ''' Writes the eight fields in the order FromStr expects: value type, value, formula, font,
        ''' fore colour, back colour, then horizontal and vertical alignment as integers. Format,
        ''' position and size are not included, and any exception is reported and gives an empty
        ''' string.
        ''' </summary>
        Public Function ToStrX() As String
            Try
                Return _ValueType & AppMain.sp_iCell & _Value & AppMain.sp_iCell & _Formula & AppMain.sp_iCell & Converts.Font2Str(_Font) & AppMain.sp_iCell & Converts.Color2Hex(_ForeColor) & AppMain.sp_iCell & Converts.Color2Hex(_BackColor) & AppMain.sp_iCell & Me.Alignment & AppMain.sp_iCell & Me.VAlignment
            Catch ex As Exception
                Global.Zendaria.EEr.EEr.Report(ex, "Range.ToStrX", "")
                Return ""
            End Try
        End Function
    End Class
End Namespace
