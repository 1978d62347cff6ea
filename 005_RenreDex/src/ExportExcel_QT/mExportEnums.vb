Namespace ExportExcel_QT
    ''' <summary>Font style of a MiraLio.CellRange (FontStype holds System.Drawing.FontStyle bits).</summary>
    Friend Enum tdbFontStype
        Bold = System.Drawing.FontStyle.Bold
    End Enum

    ''' <summary>Horizontal alignment of a MiraLio.CellRange (Alignment holds a StringAlignment).</summary>
    Friend Enum eExcelHAlignment
        Center = System.Drawing.StringAlignment.Center
    End Enum
End Namespace
