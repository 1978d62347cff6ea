''' <summary>
''' The program-wide values that cGroupHeader and prSGWorkSheet reach as AppMain.X: a bold print
''' font, a centred string format, and the fills of checked cells (green OK, yellow warning, red
''' error) whose notes print.
''' </summary>
Friend Module AppMain
    Friend ReadOnly Property FontTimesBaseBold As Font
        Get
            Return mFonts.BaseFonts_BaseBold
        End Get
    End Property
    Friend ReadOnly Property StrFormatMiddleCenter As StringFormat
        Get
            Return mStringFormats.StrFormatMiddleCenter
        End Get
    End Property
    Friend CellColor_OK As Color = Color.FromArgb(0, 255, 0)
    Friend CellColor_Warning As Color = Color.FromArgb(255, 255, 0)
    Friend CellColor_Error As Color = Color.FromArgb(255, 0, 0)
End Module
