' Writes a Bitmap to disk in one of six formats. Three DDS variants and a PB bitmap container go
' through the PBA routines, as the module summary describes. TIFF and JPEG use GDI+ encoders found
' by two private lookups, each with a single encoder parameter that sets compression or quality.
' Errors from any saver reach the caller.
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' The DDS and bitmap-container savers share one pattern. PBA first reports the output size for the
''' dimensions. The bitmap is locked in a fixed pixel format and its pixels are copied to a managed
''' array. PBA then fills the output array, which is written to the file; a write that fails
''' throws to the caller.
''' </summary>
Module ImageCodec

    Public Sub SaveAsDDS_RGB(ByRef bitImage As Bitmap, ByVal FileName As String)

        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        ' The output size depends only on width, height and the alpha flag, so the buffer is
        ' allocated before the pixels are read.
        Dim attempedCompressSize As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, False)
        Dim CompressedImage(attempedCompressSize - 1) As Byte

        ' Locking as 24bpp makes GDI+ convert whatever the source format is, so three bytes per
        ' pixel reach the compressor.
        Dim BMPData As BitmapData = bitImage.LockBits(New Rectangle(0, 0, bitImage.Width, bitImage.Height), ImageLockMode.ReadWrite, Imaging.PixelFormat.Format24bppRgb)

        ' Stride includes row padding up to a multiple of four bytes: a row 3 pixels wide holds 9
        ' bytes of pixels but has a stride of 12, so copying Width*3*Height bytes would fall
        ' short.
        Dim uncompressedByteLength As Integer = BMPData.Stride * bitImage.Height
        Dim uncompressedImage(uncompressedByteLength - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(BMPData.Scan0, uncompressedImage, 0, uncompressedByteLength)

        ' Reads from the managed copy rather than the locked memory, and the stride describes that
        ' copy's row layout.
        PBA.AutoDdsCompress(uncompressedImage(0), BMPData.Stride, uncompressedByteLength, bitImage.Width, bitImage.Height, False, CompressedImage(0), attempedCompressSize, Width, Height, False, True)
        bitImage.UnlockBits(BMPData)

        ' The catch rethrows unchanged, so a failed write reaches the caller with its original
        ' stack trace.
        Try
            IO.File.WriteAllBytes(FileName, CompressedImage)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Sub SaveAsDDS_RGBA(ByRef bitImage As Bitmap, ByVal FileName As String)

        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        Dim attempedCompressSize As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, True)
        Dim CompressedImage(attempedCompressSize - 1) As Byte

        Dim BMPData As BitmapData = bitImage.LockBits(New Rectangle(0, 0, bitImage.Width, bitImage.Height), ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)

        ' Uses four bytes per pixel with no padding, because 32-bit rows are already four-byte
        ' aligned and the stride equals Width*4; for example, a 10x5 image gives 200 bytes.
        Dim uncompressedByteLength As Integer = bitImage.Width * 4 * bitImage.Height
        Dim uncompressedImage(uncompressedByteLength - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(BMPData.Scan0, uncompressedImage, 0, uncompressedByteLength)

        PBA.AutoDdsCompress(uncompressedImage(0), BMPData.Stride, uncompressedByteLength, bitImage.Width, bitImage.Height, True, CompressedImage(0), attempedCompressSize, Width, Height, True, False)
        bitImage.UnlockBits(BMPData)

        Try
            IO.File.WriteAllBytes(FileName, CompressedImage)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Sub SaveAsYCoCgDDS_RGBA(ByRef bitImage As Bitmap, ByVal FileName As String)

        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        Dim attempedCompressSize As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, True)
        Dim CompressedImage(attempedCompressSize - 1) As Byte

        Dim BMPData As BitmapData = bitImage.LockBits(New Rectangle(0, 0, bitImage.Width, bitImage.Height), ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)

        Dim uncompressedByteLength As Integer = bitImage.Width * 4 * bitImage.Height
        Dim uncompressedImage(uncompressedByteLength - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(BMPData.Scan0, uncompressedImage, 0, uncompressedByteLength)

        ' Follows the same steps as SaveAsDDS_RGBA except for the compressor call, so a change to
        ' the copy or size logic has to be made in both.
        PBA.AutoYCoCgCompress(uncompressedImage(0), BMPData.Stride, uncompressedByteLength, bitImage.Width, bitImage.Height, True, CompressedImage(0), attempedCompressSize, Width, Height, True, False)
        bitImage.UnlockBits(BMPData)

        Try
            IO.File.WriteAllBytes(FileName, CompressedImage)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Sub SaveAsPB_BMP32_RGBA(ByRef bitImage As Bitmap, ByVal FileName As String)

        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        ' The container size comes from its own PBA query, which takes no alpha flag.
        Dim attempedCompressSize As Integer = PBA.AutoDdsGetPbBmapDataSize(Width, Height)
        Dim CompressedImage(attempedCompressSize - 1) As Byte

        Dim BMPData As BitmapData = bitImage.LockBits(New Rectangle(0, 0, bitImage.Width, bitImage.Height), ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)

        Dim uncompressedByteLength As Integer = bitImage.Width * 4 * bitImage.Height
        Dim uncompressedImage(uncompressedByteLength - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(BMPData.Scan0, uncompressedImage, 0, uncompressedByteLength)

        PBA.AutoDdsBuildPbBmap(uncompressedImage(0), BMPData.Stride, uncompressedByteLength, -1, CompressedImage(0), attempedCompressSize, Width, Height)
        bitImage.UnlockBits(BMPData)

        Try
            IO.File.WriteAllBytes(FileName, CompressedImage)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Compression defaults to none, and CLng(Fix(...)) turns the enum value into the Long that the
    ''' encoder parameter takes.
    ''' </summary>
    Public Sub SaveAsTiff(ByRef bitImage As Bitmap, ByVal FileName As String, Optional ByVal compressionType As Imaging.EncoderValue = EncoderValue.CompressionNone)
        ' Returns Nothing when no installed encoder reports the TIFF MIME type.
        Dim ImageCodec As ImageCodecInfo = GetEncoderInfo("image/tiff")

        Dim ENC As Encoder = Encoder.Compression
        Dim EP As EncoderParameters = New EncoderParameters(1)
        Dim EN As EncoderParameter = New EncoderParameter(ENC, CLng(Fix(compressionType)))
        EP.Param(0) = EN
        bitImage.Save(FileName, ImageCodec, EP)
    End Sub

    Public Sub SaveAsJpeg(ByRef bitImage As Bitmap, ByVal FileName As String, ByVal Quality As Long)
        Dim ImageCodec As ImageCodecInfo = GetEncoder(System.Drawing.Imaging.ImageFormat.Jpeg)

        Dim ENC As Encoder = Encoder.Quality
        Dim EP As EncoderParameters = New EncoderParameters(1)
        ' Quality is passed as a Long, the type GDI+ reads for JPEG quality, which it expects in
        ' the range 0 to 100.
        Dim EN As EncoderParameter = New EncoderParameter(ENC, Quality)

        EP.Param(0) = EN

        bitImage.Save(FileName, ImageCodec, EP)
    End Sub

    Private Function GetEncoder(ByVal format As Imaging.ImageFormat) As Imaging.ImageCodecInfo

        ' Compares FormatID with the format's Guid across the installed decoders and returns the
        ' first match, or Nothing if there is none.
        Dim codecs() As Imaging.ImageCodecInfo = Imaging.ImageCodecInfo.GetImageDecoders()

        Dim codec As Imaging.ImageCodecInfo
        For Each codec In codecs
            If codec.FormatID = format.Guid Then
                Return codec
            End If
        Next
        Return Nothing

    End Function

    Private Function GetEncoderInfo(ByVal mimeType As String) As Imaging.ImageCodecInfo
        Dim j As Integer
        Dim encoders As Imaging.ImageCodecInfo()
        encoders = Imaging.ImageCodecInfo.GetImageEncoders()
        ' Scans in order, comparing MimeType exactly, and the first match wins.
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function

End Module
