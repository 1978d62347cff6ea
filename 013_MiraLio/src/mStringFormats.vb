''' <summary>
''' Nine shared StringFormat objects, one for each mix of vertical (LineAlignment) and horizontal
''' (Alignment) placement. They start with default settings and are set only when MakeStrFormat
''' runs, so call it before drawing with them.
''' </summary>
Public Module mStringFormats

    ''' <summary>
    ''' These are single shared instances, so changing one in place changes it for every caller that
    ''' draws with it.
    ''' </summary>
    Public StrFormatTopLeft As StringFormat = New StringFormat()

    Public StrFormatTopCenter As StringFormat = New StringFormat()

    Public StrFormatTopRight As StringFormat = New StringFormat()

    Public StrFormatMiddleLeft As StringFormat = New StringFormat()

    Public StrFormatMiddleCenter As StringFormat = New StringFormat()

    Public StrFormatMiddleRight As StringFormat = New StringFormat()

    Public StrFormatBottomLeft As StringFormat = New StringFormat()

    Public StrFormatBottomCenter As StringFormat = New StringFormat()

    Public StrFormatBottomRight As StringFormat = New StringFormat()

    ''' <summary>
    ''' Calling it again assigns the same values again.
    ''' </summary>
    Public Sub MakeStrFormat()
        _MakeStrFormat()
    End Sub
    ''' <summary>
    ''' Near means top or left and Far means bottom or right for left-to-right text. New
    ''' StringFormat objects default to Near on both axes, so only TopLeft is correct before this
    ''' runs.
    ''' </summary>
    Private Sub _MakeStrFormat()
        ' Top
        StrFormatTopLeft.LineAlignment = System.Drawing.StringAlignment.Near
        StrFormatTopLeft.Alignment = System.Drawing.StringAlignment.Near

        StrFormatTopCenter.LineAlignment = System.Drawing.StringAlignment.Near
        StrFormatTopCenter.Alignment = System.Drawing.StringAlignment.Center

        StrFormatTopRight.LineAlignment = System.Drawing.StringAlignment.Near
        StrFormatTopRight.Alignment = System.Drawing.StringAlignment.Far

        ' Middle
        StrFormatMiddleLeft.LineAlignment = System.Drawing.StringAlignment.Center
        StrFormatMiddleLeft.Alignment = System.Drawing.StringAlignment.Near

        StrFormatMiddleCenter.LineAlignment = System.Drawing.StringAlignment.Center
        StrFormatMiddleCenter.Alignment = System.Drawing.StringAlignment.Center

        StrFormatMiddleRight.LineAlignment = System.Drawing.StringAlignment.Center
        StrFormatMiddleRight.Alignment = System.Drawing.StringAlignment.Far

        ' Bottom
        StrFormatBottomLeft.LineAlignment = System.Drawing.StringAlignment.Far
        StrFormatBottomLeft.Alignment = System.Drawing.StringAlignment.Near

        StrFormatBottomCenter.LineAlignment = System.Drawing.StringAlignment.Far
        StrFormatBottomCenter.Alignment = System.Drawing.StringAlignment.Center

        StrFormatBottomRight.LineAlignment = System.Drawing.StringAlignment.Far
        StrFormatBottomRight.Alignment = System.Drawing.StringAlignment.Far

    End Sub

End Module
