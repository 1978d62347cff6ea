Option Strict Off
Option Explicit On

Imports System
Imports System.Drawing
Imports MiraLio.mStringFormats
Imports MiraLio.mFonts

Public Class cPageFooter

    ''' <summary>
    ''' Draw itself does not read this flag.
    ''' </summary>
    Friend Visible As Boolean = True
    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 20

    'General Sections design;VarLeft;VarCenter;VarRight
    Public Sections As String = ";Trang [Page];"

    ''' <summary>
    ''' Location, Size and Rectangle are views over the same four public fields, so setting any one
    ''' of them overwrites those fields and the three views always agree.
    ''' </summary>
    Public Property Location() As System.Drawing.Point
        Get
            Return New System.Drawing.Point(Left, Top)
        End Get
        Set(ByVal value As System.Drawing.Point)
            Left = value.X
            Top = value.Y
        End Set
    End Property
    Public Property Size() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(Width, Height)
        End Get
        Set(ByVal value As System.Drawing.Size)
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
    ''' The first part is the left part only when there are three or more parts, so "a;b" has no
    ''' left part. Parts past the third are ignored.
    ''' </summary>
    Public Property LeftSection() As String
        Get
            If Sections = "" Then Return ""
            Dim arrStr() As String = Split(Sections, ";")
            If arrStr.Length >= 3 Then
                Return arrStr(0)
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ' An empty string becomes "Value;;". With one part the old text was the right part,
            ' and with two parts it was center;right, so both stay in place; e.g. Sections "A;B"
            ' set to "X" gives "X;A;B". Parts past the third are dropped. Values are joined as
            ' given, so a semicolon inside one becomes a separator on the next read.
            If Sections = "" Then
                Sections = Value & ";" & ";"
            Else
                Dim arrStr() As String = Split(Sections, ";")
                Select Case arrStr.Length
                    Case 1
                        Sections = Value & ";" & ";" & arrStr(0)
                    Case 2
                        Sections = Value & ";" & arrStr(0) & ";" & arrStr(1)
                    Case Else
                        Sections = Value & ";" & arrStr(1) & ";" & arrStr(2)
                End Select
            End If
        End Set
    End Property

    Public Property CenterSection() As String
        Get
            If Sections = "" Then Return ""
            Dim arrStr() As String = Split(Sections, ";")
            ' The part count decides the layout: one part is right only, two parts are
            ' center;right, and three or more are left;center;right.
            Select Case arrStr.Length
                Case 1
                    Return ""
                Case 2
                    Return arrStr(0)
                Case Else
                    Return arrStr(1)
            End Select
        End Get
        Set(ByVal Value As String)
            ' An empty string becomes "Value;", so the center reads back and the right part is
            ' empty. With two parts the old center is replaced and the right part is kept; with
            ' three, left and right are kept.
            If Sections = "" Then
                Sections = Value & ";"
            Else
                Dim arrStr() As String = Split(Sections, ";")
                Select Case arrStr.Length
                    Case 1
                        Sections = Value & ";" & arrStr(0)
                    Case 2
                        Sections = Value & ";" & arrStr(1)
                    Case Else
                        Sections = arrStr(0) & ";" & Value & ";" & arrStr(2)
                End Select
            End If
        End Set
    End Property

    Public Property RightSection() As String
        Get
            If Sections = "" Then Return ""
            Dim arrStr() As String = Split(Sections, ";")
            ' The last part is the right part for one or two parts, but a fourth or later part is
            ' ignored, so "a;b;c;d" still reads "c".
            Select Case arrStr.Length
                Case 1
                    Return arrStr(0)
                Case 2
                    Return arrStr(1)
                Case Else
                    Return arrStr(2)
            End Select
        End Get
        Set(ByVal Value As String)
            ' An empty or single-part string is replaced by the value alone, which then reads back
            ' as the right part only.
            If Sections = "" Then
                Sections = Value
            Else
                Dim arrStr() As String = Split(Sections, ";")
                Select Case arrStr.Length
                    Case 1
                        Sections = Value
                    Case 2
                        Sections = arrStr(0) & ";" & Value
                    Case Else
                        Sections = arrStr(0) & ";" & arrStr(1) & ";" & Value
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the text to draw and, through FO, the font to draw it with. An empty input returns
    ''' at once and leaves FO as it was passed.
    ''' </summary>
    Private Function InitSections(ByVal str As String, ByVal PageIndex As Integer, ByRef FO As Font) As String
        If str = "" Then Return ""

        Dim sResult As String = str
        ' The page number is the first page number from the print settings plus the zero-based
        ' PageIndex, so with a start of 1, page index 2 prints "3". Option Strict Off turns the
        ' numbers into text.
        sResult = sResult.Replace("[Page]", mZendariaPrint.PrintSettings.StartPageNum + PageIndex)
        sResult = sResult.Replace("[Pages]", mZendariaPrint.PrintSettings.PageCount)
        sResult = sResult.Replace("[Date]", BrameNix.DateTime.mDateTime.Date2Str(Now))
        sResult = sResult.Replace("[Time]", BrameNix.DateTime.mDateTime.Time2Str(Now))

        Dim FS As FontStyle = FO.Style

        If sResult.StartsWith("<") Then
            For i As Integer = 0 To 2
                If sResult.StartsWith("<") Then
                    If sResult.StartsWith("<B>") And sResult.EndsWith("</B>") Then
                        sResult = sResult.Substring("<B>".Length, sResult.Length - "<B></B>".Length)
                        ' The flag is added only when the base font lacks it, since adding a flag
                        ' already present in the style would carry into another style bit.
                        If Not FO.Bold Then FS += System.Drawing.FontStyle.Bold
                    End If
                    If sResult.StartsWith("<I>") And sResult.EndsWith("</I>") Then
                        sResult = sResult.Substring("<I>".Length, sResult.Length - "<I></I>".Length)
                        If Not FO.Italic Then FS += System.Drawing.FontStyle.Italic
                    End If
                    If sResult.StartsWith("<U>") And sResult.EndsWith("</U>") Then
                        sResult = sResult.Substring("<U>".Length, sResult.Length - "<U></U>".Length)
                        If Not FO.Underline Then FS += System.Drawing.FontStyle.Underline
                    End If
                End If
            Next
        End If
        ' Always replaces the caller's font, even when no tag was found. The replaced font is
        ' disposed.
        Dim oldFO As Font = FO
        FO = New Font(FO.FontFamily, FO.Size, FS)
        oldFO.Dispose()
        Return sResult
    End Function

    Friend Sub Draw(ByVal gr As System.Drawing.Graphics, ByVal PageIndex As Integer)
        Dim rect As Rectangle = Rectangle
        ' With a zero footer bottom margin the rectangle is moved up before drawing. CInt rounds
        ' the result, so a Top of 10 becomes 7. Only the local copy moves, not the stored fields.
        If mZendariaPrint.PrintSettings.cmFooterBottomMargin = 0.0F Then
            rect.Location = New Point(rect.Left, CInt(rect.Top - 2.845275669629963))
        End If


        ' Each part gets a fresh font because InitSections disposes the one it is given and hands
        ' back a styled one, which this method disposes after drawing.
        Dim FO As New Font(BaseFonts_Base.FontFamily, BaseFonts_Base.Size)

        Dim tmpstr As String = InitSections(LeftSection, PageIndex, FO)
        If tmpstr = "" Then
        ElseIf tmpstr = "Thẩm tra Zendaria" Then
            gr.DrawString(tmpstr, FO, Brushes.DimGray, rect, StrFormatMiddleLeft)
        Else
            gr.DrawString(tmpstr, FO, Brushes.Black, rect, StrFormatMiddleLeft)
        End If

        FO.Dispose()
        FO = New Font(BaseFonts_Base.FontFamily, BaseFonts_Base.Size)
        tmpstr = InitSections(CenterSection, PageIndex, FO)
        ' Empty parts, including unset ones, are not drawn, but their font is still disposed
        ' below.
        If tmpstr = "" Then
        Else
            gr.DrawString(tmpstr, FO, Brushes.Black, rect, StrFormatMiddleCenter)
        End If

        FO.Dispose()
        FO = New Font(BaseFonts_Base.FontFamily, BaseFonts_Base.Size)
        tmpstr = InitSections(RightSection, PageIndex, FO)
        If tmpstr = "" Then
        Else
            gr.DrawString(tmpstr, FO, Brushes.Black, rect, StrFormatMiddleRight)
        End If
        FO.Dispose()

    End Sub

End Class
