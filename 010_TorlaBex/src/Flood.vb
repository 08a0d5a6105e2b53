Imports System.Drawing.Imaging

Module Flood

    ''' <summary>
    ''' Fills the 4-connected region around (x, y) with new_color. Only the R, G and B channels are
    ''' read, so alpha plays no part. The start pixel is set with SetPixel before LockBitmap, while
    ''' the pixel accessors can still be used.
    ''' </summary>
    Public Sub UnsafeFloodFill(ByVal bm As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal new_color As Color)
        ' Get the color we're filling.
        Dim start_color As Color = bm.GetPixel(x, y)
        Dim start_argb As Byte = start_color.R
        Dim start_argb2 As Byte = start_color.G
        Dim start_argb3 As Byte = start_color.B
        Dim new_argb As Byte = new_color.R
        Dim new_argb2 As Byte = new_color.G
        Dim new_argb3 As Byte = new_color.B

        ' Make a stack to use for the points to fill.
        Dim stack As New Stack(1000)
        ' The stack holds boxed Points, which are unboxed on pop. 1000 is only the starting
        ' capacity.
        stack.Push(New Point(x, y))
        ' Set the starting point's color.
        bm.SetPixel(x, y, new_color)

        ' Make the Bitmap object available.
        Dim bm_bytes As New BitmapBytesARGB32(bm)

        ' Lock the bitmap.
        bm_bytes.LockBitmap()

        ' Process the stack of points to fill.
        Do While stack.Count > 0
            ' Process the next point.
            Dim pt As Point = DirectCast(stack.Pop(), Point)

            ' Check the pixels to the left, right, above, and below.
            If pt.X > 0 Then UnsafeCheckPoint(bm_bytes, stack, pt.X - 1, pt.Y, start_argb, start_argb2, start_argb3, new_argb, new_argb2, new_argb3)
            ' Each bound check keeps the neighbour inside the bitmap, so no byte index runs past a
            ' row or the buffer.
            If pt.Y > 0 Then UnsafeCheckPoint(bm_bytes, stack, pt.X, pt.Y - 1, start_argb, start_argb2, start_argb3, new_argb, new_argb2, new_argb3)
            If pt.X < bm.Width - 1 Then UnsafeCheckPoint(bm_bytes, stack, pt.X + 1, pt.Y, start_argb, start_argb2, start_argb3, new_argb, new_argb2, new_argb3)
            If pt.Y < bm.Height - 1 Then UnsafeCheckPoint(bm_bytes, stack, pt.X, pt.Y + 1, start_argb, start_argb2, start_argb3, new_argb, new_argb2, new_argb3)
        Loop

        ' Unlock the bitmap.
        bm_bytes.UnlockBitmap()
    End Sub

    Private Sub UnsafeCheckPoint(ByVal bm_bytes As BitmapBytesARGB32, ByVal pts As Stack, ByVal x As Integer, ByVal y As Integer, ByVal old_r As Byte, ByVal old_g As Byte, ByVal old_b As Byte, ByVal new_r As Byte, ByVal new_g As Byte, ByVal new_b As Byte)
        ' Four bytes per pixel, offset by whole rows. For example, x=3, y=2 and a 400-byte row
        ' give 2*400 + 3*4 = 812.
        Dim bitIndex = y * bm_bytes.RowSizeBytes + x * 4

        Dim blue As Byte = bm_bytes.ImageBytes(bitIndex)
        Dim green As Byte = bm_bytes.ImageBytes(bitIndex + 1)
        Dim red As Byte = bm_bytes.ImageBytes(bitIndex + 2)

        ' A pixel joins the fill only when all three of its first bytes are nonzero.
        If blue <> 0 AndAlso green <> 0 AndAlso red <> 0 Then
            pts.Push(New Point(x, y))
            ' Bytes are written in B, G, R order at offsets 0, 1 and 2.
            bm_bytes.ImageBytes(bitIndex) = new_b
            bm_bytes.ImageBytes(bitIndex + 1) = new_g
            bm_bytes.ImageBytes(bitIndex + 2) = new_r
        End If
    End Sub

    ' FOR COMPARISON
    Public Sub SafeFloodFill(ByVal bm As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal new_color As Color)
        ' Get the color we're filling.
        Dim start_color As Color = bm.GetPixel(x, y)
        ' Without this exit, a filled pixel would still equal old_color, get pushed again, and the
        ' loop would never end.
        If start_color.ToArgb() = new_color.ToArgb() Then Exit Sub

        ' Make a stack to use for the points to fill.
        Dim stack As New Stack(1000)
        stack.Push(New Point(x, y))

        ' Set the starting point's color.
        bm.SetPixel(x, y, new_color)

        ' Process the stack of points to fill.
        Do While stack.Count > 0
            ' Process the next point.
            Dim pt As Point = DirectCast(stack.Pop(), Point)

            ' Check the pixels to the left, right, above, and below.
            If pt.X > 0 Then SafeCheckPoint(bm, stack, pt.X - 1, pt.Y, start_color, new_color)
            If pt.Y > 0 Then SafeCheckPoint(bm, stack, pt.X, pt.Y - 1, start_color, new_color)
            If pt.X < bm.Width - 1 Then SafeCheckPoint(bm, stack, pt.X + 1, pt.Y, start_color, new_color)
            If pt.Y < bm.Height - 1 Then SafeCheckPoint(bm, stack, pt.X, pt.Y + 1, start_color, new_color)
        Loop
    End Sub

    Private Sub SafeCheckPoint(ByVal bm As Bitmap, ByVal pts As Stack, ByVal x As Integer, ByVal y As Integer, ByVal old_color As Color, ByVal new_color As Color)
        ' A pixel is recoloured as it is pushed, so it cannot match old_color and be pushed twice.
        If bm.GetPixel(x, y).Equals(old_color) Then
            pts.Push(New Point(x, y))
            bm.SetPixel(x, y, new_color)
        End If
    End Sub

End Module
