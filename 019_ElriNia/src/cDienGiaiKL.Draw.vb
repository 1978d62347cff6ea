' Written for the build: the quantity-sheet call (005 GridTLQT.5: Draw(gr, Rect, NoteDG, Not GridTL_DienGiaiColor,
' False)) with the note flag (a line worked out from its length/width/height columns) and the "no colours" switch.
Namespace Global.ElriNia
Partial Friend Class cDienGiaiKL
    ''' <summary>IsNote or IsDRC: drawn as a length/width/height line; NoColor: drawn in black.</summary>
    Public Function Draw(ByRef gr As System.Drawing.Graphics, ByVal rec As Rectangle, ByVal IsNote As Boolean,
                         ByVal NoColor As Boolean, ByVal IsDRC As Boolean) As Boolean
        If Not NoColor Then Return Draw(gr, rec, IsNote OrElse IsDRC)
        If DienGiaiStr <> "" Then gr.DrawString(DienGiaiStr, CellFont, Brushes.Black, rec, AppMain.StrFormatTopLeft)
        Return True
    End Function
End Class
End Namespace
