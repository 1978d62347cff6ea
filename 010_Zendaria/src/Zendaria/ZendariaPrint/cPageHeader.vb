' Draws the page header line. Its left, center and right texts are kept together in Sections,
' separated by ';', and read and rewritten through the three section properties. Drawing expands
' placeholder tokens for page number, page count, date, time, folder and file name, then skips any
' text left empty. The box is used exactly as the Left, Top, Width and Height fields give it.
Option Strict Off
Option Explicit On 
Namespace Zendaria.ZendariaPrint
Public Class cPageHeader
    Friend Visible As Boolean = True
    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 20

    ''' <summary>
    ''' Three parts: the left and center are empty and [Date] is on the right, so by default only
    ''' the current date is drawn, right-aligned.
    ''' </summary>
    Public Sections As String = ";;[Date]"

#Region " Location, Size "
    ''' <summary>
    ''' Views over Left, Top, Width and Height: getters return new structures, and setters copy the
    ''' fields back without checks.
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
    ''' With fewer than three parts there is no left text. The getters fill slots from the right, so
    ''' 'A;B' reads as center A and right B.
    ''' </summary>
    Public Property LeftSection() As String
        Get
            If Sections = "" Then Return ""
            Dim Str() As String = Split(Sections, ";") : If Str.Length < 3 Then Return ""
            Return Str(0)
        End Get
        Set(ByVal value As String)
            ' The setters rewrite Sections into the slot layout the getters expect. Setting 'L'
            ' turns 'A;B' into 'L;A;B' and 'R' into 'L;;R', and parts after the third are
            ' discarded.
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
            ' An empty string becomes 'value;': two parts, read as center = value and an empty
            ' right. On 'A;B', center A is replaced, giving 'value;B'.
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
            ' A bare value is one part and reads back as the right text. 'A;B;C;D' becomes
            ' 'A;B;value'. Values are not escaped, so a ';' inside one splits it into extra parts.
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
    ''' [Page] is the sum of StartPageNum and PageIndex, so 1 and 0 give 1. Date and time come from
    ''' Now on each call.
    ''' </summary>
    Private Function InitSections(ByVal str As String, ByVal PageIndex As Integer) As String
        If str = "" Then Return ""
        str = str.Replace("[Page]", PrintSettings.StartPageNum + PageIndex).Replace("[Pages]", PrintSettings.PageCount).Replace("[Date]", DateTime.Date2Str(Now)).Replace("[Time]", DateTime.Time2Str(Now))
        ' Parts(0) keeps the folder with its trailing separator, cut as the path length minus the
        ' last segment, and Parts(1) the last segment: 'X\Y\z.txt' gives 'X\Y\' and 'z.txt'. With
        ' no FullName, both tokens become empty.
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
    ''' <summary>
    ''' Each text is expanded and then drawn into the same rectangle with middle-left, middle-center
    ''' and middle-right formats. Blank results are not drawn.
    ''' </summary>
    Friend Sub Draw(ByVal gr As System.Drawing.Graphics, ByVal PageIndex As Integer)
        Dim rect As Rectangle = Rectangle()
        Dim str As String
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
