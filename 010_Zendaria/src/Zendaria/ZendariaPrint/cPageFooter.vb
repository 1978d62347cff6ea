' Draws one footer line made of a left, a center and a right text, all in the same box and told
' apart only by alignment. The three texts share the Sections string, separated by ';', and the
' section properties parse and rebuild it. Before drawing, each text has its page, page count,
' date, time, folder and file tokens expanded, and any text that comes out empty is not drawn. The
' box comes from the Left, Top, Width and Height fields.
Option Strict Off
Option Explicit On 
Namespace Zendaria.ZendariaPrint
Public Class cPageFooter
    Friend Visible As Boolean = True
    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 30

    ''' <summary>
    ''' Splits into three parts: fixed text on the left, a [Page] label in the center and an empty
    ''' right part.
    ''' </summary>
    Public Sections As String = "Dự toán Zendaria 2012;Trang [Page];"

#Region " Location, Size "
    ''' <summary>
    ''' Location, Size and Rectangle keep no state of their own; getters build new structures from
    ''' the four fields and setters copy values back with no range checks.
    ''' </summary>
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

#Region " Sections "
    ''' <summary>
    ''' Getters fill slots from the right. Three or more parts read as left, center and right, and
    ''' extra parts are ignored. Two parts read as center and right, and a single part is the right
    ''' text only.
    ''' </summary>
    Public Property LeftSection() As String
        Get
            If Sections = "" Then Return ""
            Dim Str() As String = Split(Sections, ";") : If Str.Length < 3 Then Return ""
            Return Str(0)
        End Get
        Set(ByVal value As String)
            ' Setters rebuild three parts so that the old texts keep their slots: 'A;B' becomes
            ' 'value;A;B', an empty string becomes 'value;;', and parts after the third are
            ' dropped.
            If Sections = "" Then Sections = value & ";;" : Exit Property
            Dim Str() As String = Split(Sections, ";")
            If Str.Length = 1 Then
                Sections = value & ";;" & Str(0)
            ElseIf Str.Length = 2 Then
                Sections = value & ";" & Str(0) & ";" & Str(1)
            Else
                Sections = value & ";" & Str(1) & ";" & Str(2)
            End If
        End Set
    End Property
    Public Property CenterSection() As String
        Get
            If Sections = "" Then Return ""
            Dim Str() As String = Split(Sections, ";")
            If Str.Length = 1 Then
                Return ""
            ElseIf Str.Length = 2 Then
                Return Str(0)
            Else
                Return Str(1)
            End If
        End Get
        Set(ByVal value As String)
            ' 'R' becomes 'value;R', so R stays on the right. An empty string gives 'value;',
            ' which reads back as center = value and an empty right.
            If Sections = "" Then Sections = value & ";" : Exit Property
            Dim Str() As String = Split(Sections, ";")
            If Str.Length = 1 Then
                Sections = value & ";" & Str(0)
            ElseIf Str.Length = 2 Then
                Sections = value & ";" & Str(1)
            Else
                Sections = Str(0) & ";" & value & ";" & Str(2)
            End If
        End Set
    End Property
    Public Property RightSection() As String
        Get
            If Sections = "" Then Return ""
            Dim Str() As String = Split(Sections, ";")
            If Str.Length = 1 Then
                Return Str(0)
            ElseIf Str.Length = 2 Then
                Return Str(1)
            Else
                Return Str(2)
            End If
        End Get
        Set(ByVal value As String)
            ' Texts are stored unescaped, so a ';' inside a value reads back as an extra
            ' separator.
            If Sections = "" Then Sections = value : Exit Property
            Dim Str() As String = Split(Sections, ";")
            If Str.Length = 1 Then
                Sections = value
            ElseIf Str.Length = 2 Then
                Sections = Str(0) & ";" & value
            Else
                Sections = Str(0) & ";" & Str(1) & ";" & value
            End If
        End Set
    End Property
#End Region

#Region " Draw "
    ''' <summary>
    ''' [Page] becomes PrintSettings.StartPageNum plus PageIndex, so 1 and 2 give 3. [Date] and
    ''' [Time] read Now on every call, so each page shows the moment it was drawn.
    ''' </summary>
    Private Function InitSections(ByVal str As String, ByVal PageIndex As Integer) As String
        If str = "" Then Return ""
        str = str.Replace("[Page]", PrintSettings.StartPageNum + PageIndex).Replace("[Pages]", PrintSettings.PageCount).Replace("[Date]", DateTime.Date2Str(Now)).Replace("[Time]", DateTime.Time2Str(Now))
        ' FullName splits into a folder, kept with its trailing '\', and a file name: 'X\Y\z.txt'
        ' gives 'X\Y\' and 'z.txt'. A name with no '\' gives an empty folder, and an empty
        ' FullName clears both tokens.
        Dim path As String = FullName, Parts() As String = {"", ""}
        If path <> "" Then
            Parts = Split(path, "\")
            If Parts.Length >= 2 Then
                Parts(0) = path.Substring(0, path.Length - Parts(Parts.Length - 1).Length)
                Parts(1) = Parts(Parts.Length - 1)
            Else
                Parts = New String() {"", path}
            End If
        End If
        Return str.Replace("[Path]", Parts(0)).Replace("[File]", Parts(1))
    End Function
    Friend Sub Draw(ByVal gr As System.Drawing.Graphics, ByVal PageIndex As Integer)
        ' Rectangle() returns a new copy, so the shift below leaves the Top field alone and does
        ' not build up across pages.
        Dim rect As Rectangle = Rectangle()
        ' The Double result is rounded to Integer, so a Top of 1000 becomes 997.
        If PrintSettings.cmFooterBottomMargin = 0 Then
            rect.Location = New Point(rect.Left, rect.Top - 2.845275669629963)
        End If
        Dim str As String
        ' The three texts share one rectangle, and their horizontal place comes only from the
        ' StringFormat passed.
        str = InitSections(LeftSection, PageIndex)
        If str <> "" Then
            gr.DrawString(str, FontTimesBase, Brushes.Black, rect, StrFormatMiddleLeft)
        End If
        str = InitSections(CenterSection, PageIndex)
        If str <> "" Then
            gr.DrawString(str, FontTimesBase, Brushes.Black, rect, StrFormatMiddleCenter)
        End If
        str = InitSections(RightSection, PageIndex)
        If str <> "" Then
            gr.DrawString(str, FontTimesBase, Brushes.Black, rect, StrFormatMiddleRight)
        End If
    End Sub
#End Region

End Class
End Namespace
