Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The .snp savers: the picture is first built as a DDS or bitmap file in memory, as ImageCodec does,
''' then PBA snaps it into an .snp file whose format byte tells the loader (Main.LoadSNPFile) what it
''' holds: 1 DDS without alpha (DXT1), 4 DDS with alpha (DXT5), 2 YCoCg DDS, 3 bitmap without alpha,
''' 6 bitmap with alpha.
''' </summary>
Module SnappyCodec

    Public Sub SaveAsDDS_RGB_SNP(ByRef bitImage As Bitmap, ByVal FileName As String)
        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        ' The output buffer is sized by PBA for the width and height with alpha off; the same
        ' figure is passed as the buffer's capacity below.
        Dim attempedCompressSize As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, False)
        Dim CompressedImage(attempedCompressSize - 1) As Byte

        ' Locked as 24-bit, so each row may end in padding; the copy therefore takes Stride ×
        ' Height bytes, and Stride is passed so PBA can step over the padding.
        Dim BMPData As BitmapData = bitImage.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb)
        Dim uncompressedByteLength As Integer = BMPData.Stride * Height
        Dim uncompressedImage(uncompressedByteLength - 1) As Byte
        Marshal.Copy(BMPData.Scan0, uncompressedImage, 0, uncompressedByteLength)

        PBA.AutoDdsCompress(uncompressedImage(0), BMPData.Stride, uncompressedByteLength, Width, Height, False, CompressedImage(0), attempedCompressSize, Width, Height, False, True)
        bitImage.UnlockBits(BMPData)

        ' The whole DDS buffer is snapped, with format byte 1, which LoadSNPFile decodes as a DDS.
        WriteSnapped(CompressedImage, CompressedImage.Length, 1, Width, Height, FileName)
    End Sub

    Public Sub SaveAsDDS_RGBA_SNP(ByRef bitImage As Bitmap, ByVal FileName As String)
        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        Dim attempedCompressSize As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, True)
        Dim CompressedImage(attempedCompressSize - 1) As Byte

        Dim BMPData As BitmapData = bitImage.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        ' At 32 bits per pixel the stride is exactly 4 × width, so Width × 4 × Height covers every
        ' row with no padding.
        Dim uncompressedByteLength As Integer = Width * 4 * Height
        Dim uncompressedImage(uncompressedByteLength - 1) As Byte
        Marshal.Copy(BMPData.Scan0, uncompressedImage, 0, uncompressedByteLength)

        PBA.AutoDdsCompress(uncompressedImage(0), BMPData.Stride, uncompressedByteLength, Width, Height, True, CompressedImage(0), attempedCompressSize, Width, Height, True, True)
        bitImage.UnlockBits(BMPData)

        ' Format byte 4 marks DDS with alpha; LoadSNPFile decodes it in the same branch as byte 1.
        WriteSnapped(CompressedImage, CompressedImage.Length, 4, Width, Height, FileName)
    End Sub

    Public Sub SaveAsYCoCgDDS_RGBA_SNP(ByRef bitImage As Bitmap, ByVal FileName As String)
        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        Dim attempedCompressSize As Integer = PBA.AutoDdsGetCompressedDataSize(Width, Height, True)
        Dim CompressedImage(attempedCompressSize - 1) As Byte

        Dim BMPData As BitmapData = bitImage.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Dim uncompressedByteLength As Integer = Width * 4 * Height
        Dim uncompressedImage(uncompressedByteLength - 1) As Byte
        Marshal.Copy(BMPData.Scan0, uncompressedImage, 0, uncompressedByteLength)

        ' Same steps as the RGBA DDS, but encoded by PBA's YCoCg compressor.
        PBA.AutoYCoCgCompress(uncompressedImage(0), BMPData.Stride, uncompressedByteLength, Width, Height, True, CompressedImage(0), attempedCompressSize, Width, Height, True, False)
        bitImage.UnlockBits(BMPData)

        ' Format byte 2; LoadSNPFile handles only 1, 3, 4 and 6.
        WriteSnapped(CompressedImage, CompressedImage.Length, 2, Width, Height, FileName)
    End Sub

    Public Sub SaveAsBMP_RGB_SNP(ByRef bitImage As Bitmap, ByVal FileName As String)
        Dim ms As New MemoryStream()
        bitImage.Save(ms, ImageFormat.Bmp)

        ' GetBuffer returns the stream's whole internal array, which may be longer than the data,
        ' so only ms.Length bytes are snapped.
        WriteSnapped(ms.GetBuffer(), CInt(ms.Length), 3, bitImage.Width, bitImage.Height, FileName)
    End Sub

    Public Sub SaveAsBMP_RGBA_SNP(ByRef bitImage As Bitmap, ByVal FileName As String)
        Dim Width As Integer = bitImage.Width
        Dim Height As Integer = bitImage.Height

        ' The buffer is sized by PBA for the bitmap built from Width and Height; LoadSNPFile
        ' decodes the result, format byte 6, through ImageConverter.
        Dim attempedCompressSize As Integer = PBA.AutoDdsGetPbBmapDataSize(Width, Height)
        Dim CompressedImage(attempedCompressSize - 1) As Byte

        Dim BMPData As BitmapData = bitImage.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Dim uncompressedByteLength As Integer = Width * 4 * Height
        Dim uncompressedImage(uncompressedByteLength - 1) As Byte
        Marshal.Copy(BMPData.Scan0, uncompressedImage, 0, uncompressedByteLength)

        PBA.AutoDdsBuildPbBmap(uncompressedImage(0), BMPData.Stride, uncompressedByteLength, -1, CompressedImage(0), attempedCompressSize, Width, Height)
        bitImage.UnlockBits(BMPData)

        WriteSnapped(CompressedImage, CompressedImage.Length, 6, Width, Height, FileName)
    End Sub

    ''' <summary>
    ''' Snaps the first length bytes of data with the given format byte and writes the snapped bytes;
    ''' a write that fails throws to the caller.
    ''' </summary>
    Private Sub WriteSnapped(ByVal data As Byte(), ByVal length As Integer, ByVal format As Byte, ByVal Width As Integer, ByVal Height As Integer, ByVal FileName As String)
        ' Sized by PBA for the worst case of length bytes; snappedSize, set by the call below,
        ' gives how much is really used.
        Dim SnappedImage(PBA.AutoSnpGetSnappedDataSize(length) - 1) As Byte
        Dim snappedSize As Integer

        PBA.AutoSnpSnap(data(0), length, format, Width, Height, SnappedImage(0), SnappedImage.Length, snappedSize)

        Try
            ' FileMode.Create replaces an existing file, and only the first snappedSize bytes are
            ' written, so the unused tail of the buffer never reaches disk.
            Using writer As New BinaryWriter(File.Open(FileName, FileMode.Create))
                writer.Write(SnappedImage, 0, snappedSize)
            End Using
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace; btnSave_Click shows the message.
            Throw
        End Try
    End Sub

End Module
