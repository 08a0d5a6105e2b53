Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' The bytes of a bitmap in 32bpp ARGB (B, G, R, A per pixel) for Flood: LockBitmap copies them
''' into ImageBytes, UnlockBitmap writes them back.
''' </summary>
Public Class BitmapBytesARGB32
    Public ImageBytes() As Byte
    Public RowSizeBytes As Integer

    Private m_Bitmap As Bitmap
    Private m_BitmapData As BitmapData

    Public Sub New(ByVal bm As Bitmap)
        m_Bitmap = bm
    End Sub

    Public Sub LockBitmap()
        Dim bounds As New Rectangle(0, 0, m_Bitmap.Width, m_Bitmap.Height)
        m_BitmapData = m_Bitmap.LockBits(bounds, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        RowSizeBytes = m_BitmapData.Stride
        ReDim ImageBytes(RowSizeBytes * m_Bitmap.Height - 1)
        Marshal.Copy(m_BitmapData.Scan0, ImageBytes, 0, ImageBytes.Length)
    End Sub

    Public Sub UnlockBitmap()
        Marshal.Copy(ImageBytes, 0, m_BitmapData.Scan0, ImageBytes.Length)
        m_Bitmap.UnlockBits(m_BitmapData)
        ImageBytes = Nothing
        m_BitmapData = Nothing
    End Sub
End Class
