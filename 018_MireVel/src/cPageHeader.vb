Option Strict Off
Option Explicit On

Imports System
Imports System.Drawing
Imports MiraLio.mStringFormats
Imports MiraLio.mFonts

Public Class cPageHeader

    ''' <summary>
    ''' Draw itself does not check this flag.
    ''' </summary>
    Friend Visible As Boolean = True
    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 20

    'General Sections design;VarLeft;VarCenter;VarRight
    Public Sections As String = ";;[Date]"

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

    ''' <summary>
    ''' Setting Rectangle, Location or Size writes the same four public fields, so the three views
    ''' always agree.
    ''' </summary>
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
    ''' A left part exists only with three or more parts. With the default ";;[Date]", the left and
    ''' center parts are empty and the right part shows the date.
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
            ' With one part, e.g. "[Date]", setting "X" gives "X;;[Date]" and keeps the old text
            ' as the right part. Parts past the third are dropped, and a semicolon inside the
            ' value becomes a separator on the next read.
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
            ' One part means right only, so the center is empty; two parts read as center;right.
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
            ' An empty string becomes "Value;". With one part the old text stays as the right
            ' part; with two, the old center is replaced.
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
            ' The right part is the last of one or two parts and the third of more, so any fourth
            ' part is ignored.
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
            ' An empty or single-part string is replaced wholly; with "a;b", setting "X" gives
            ' "a;X".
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
    ''' Returns the text and, through FO, the font to draw it with. An empty input returns "" and
    ''' leaves the font as passed.
    ''' </summary>
    Private Function InitSections(ByVal str As String, ByVal PageIndex As Integer, ByRef FO As Font) As String
        If str = "" Then Return ""

        Dim sResult As String = str
        ' The page number is the start number from the print settings plus the zero-based
        ' PageIndex, so a start of 1 and index 0 print "1". Page count, date and time come from
        ' the print settings and the current clock.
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
                        ' A style is added only if the base font lacks it, because adding a flag
                        ' already set would carry into another style bit.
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
        ' The font is replaced even when no tag was found, and the old one is disposed, so callers
        ' must use the font handed back and not the one they passed.
        Dim BaseFO As Font = FO
        FO = New Font(BaseFO.FontFamily, BaseFO.Size, FS)
        BaseFO.Dispose()
        Return sResult
    End Function

    Friend Sub Draw(ByVal gr As System.Drawing.Graphics, ByVal PageIndex As Integer)
        Dim rect As Rectangle = Rectangle

        ' A fresh base font is built for each part because InitSections disposes the font it
        ' receives.
        Dim FO As New Font(BaseFonts_Base.FontFamily, BaseFonts_Base.Size)
        Dim tmpstr As String = InitSections(LeftSection, PageIndex, FO)
        If tmpstr = "" Then
        Else
            gr.DrawString(tmpstr, FO, Brushes.Black, rect, StrFormatMiddleLeft)
        End If

        FO.Dispose()
        FO = New Font(BaseFonts_Base.FontFamily, BaseFonts_Base.Size)
        tmpstr = InitSections(CenterSection, PageIndex, FO)
        ' The center is cleared on the first page only after InitSections ran, so its styled font
        ' is still created and then disposed below.
        If PageIndex = 0 Then
            tmpstr = ""
        End If
        If tmpstr = "" Then
        Else
            gr.DrawString(tmpstr, FO, Brushes.Black, rect, StrFormatMiddleCenter)
        End If

        FO.Dispose()
        FO = New Font(BaseFonts_Base.FontFamily, BaseFonts_Base.Size)
        tmpstr = InitSections(RightSection, PageIndex, FO)
        ' Empty parts are not drawn, but their font is still disposed.
        If tmpstr = "" Then
        Else
            gr.DrawString(tmpstr, FO, Brushes.Black, rect, StrFormatMiddleRight)
        End If
        FO.Dispose()

    End Sub

End Class
