''' <summary>
''' Gives the caller a white drawing surface of the requested size, reusing its Graphics and Image
''' when they fit and replacing both otherwise.
''' </summary>
Public Module BitmapUtil
    Public Sub GetGraphics(ByRef gr As System.Drawing.Graphics, ByRef picImg As Image, ByVal picSize As System.Drawing.Size)
        ' Both objects are recreated when either is Nothing or the image size differs from
        ' picSize; ByRef lets the new pair replace the caller's.
        If gr Is Nothing OrElse picImg Is Nothing OrElse picImg.Width <> picSize.Width OrElse picImg.Height <> picSize.Height Then
            '----------- tạo mới ------------------
            If Not gr Is Nothing Then gr.Dispose()
            If Not picImg Is Nothing Then picImg.Dispose()
            picImg = New Bitmap(picSize.Width, picSize.Height)
            gr = Graphics.FromImage(picImg)
            gr.Clear(Color.White)
        Else
            gr.Clear(Color.White)
        End If
    End Sub
End Module
