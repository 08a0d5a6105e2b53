Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Imports ImageMagick
Imports Snappy
Imports Aurigma
Imports Aurigma.GraphicsMill.AdvancedDrawing
Imports Aurigma.GraphicsMill.Codecs

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Convert To Other Formats"

    ''' <summary>
    ''' Writes outImg as a DPX file through ImageMagick by handing it over as PNG bytes, since
    ''' MagickImage reads streams, not GDI+ bitmaps; btnSave_Click picks a depth of 8, 10 or 12 and
    ''' alpha on or off for its six DPX choices.
    ''' </summary>
    Private Sub SaveAsDpx(ByVal outImg As Bitmap, ByVal filepath As String, Optional ByVal colorDepth As Integer = 8, Optional ByVal hasAlpha As Boolean = False)
        Using pic As New MagickImage()
            Dim ms As New MemoryStream()
            outImg.Save(ms, ImageFormat.Png)
            ' Rewinds the stream that Save left at its end; without this, Read would start past
            ' the last PNG byte and find no picture.
            ms.Position = 0
            pic.Read(ms)
            pic.Format = MagickFormat.Dpx
            ' Depth and HasAlpha are set after the format so they apply to the DPX that Write
            ' produces; a 10-bit RGBA request gives a DPX of 10 bits per channel with an alpha
            ' channel.
            pic.Depth = colorDepth
            pic.HasAlpha = hasAlpha
            pic.Write(filepath)
        End Using
    End Sub

#End Region

#Region "DDS Batch Conversions"

    ''' <summary>
    ''' Builds the .dds path for one batch file so the tree under subpath is rebuilt under the
    ''' target folder, creates the missing folders, then converts through ProcessFileToDDS; it
    ''' returns True whenever ProcessFileToDDS returns, and an exception from it reaches the caller.
    ''' </summary>
    Private Function ProcessFileToDDSBatch(ByVal filename As String, ByVal rescale As Boolean, ByVal width As Integer, ByVal height As Integer, ByVal outformat As String, Optional ByVal subpath As String = "") As Boolean
        Dim targetpath As String
        Dim ddsSpeed As String
        Dim ddsQuality As Integer

        ' Reads the three shared settings together under m_sync, the same lock the click handlers
        ' write their t_ copies under, so one file uses one consistent set even if the UI changes
        ' them mid-batch.
        SyncLock m_sync
            targetpath = t_targetpath
            ddsSpeed = t_ddsSpeed
            ddsQuality = t_ddsQuality
        End SyncLock

        Dim extractedSubPath As String = ""
        If subpath <> "" Then
            ' Keeps the characters after index subpath.Length, dropping the root and one
            ' separator: subpath "C:\in" (5 chars) and filename "C:\in\a\b.png" give "a\b.png".
            For i As Integer = 0 To filename.Length - 1
                If i > subpath.Length Then
                    extractedSubPath = extractedSubPath + filename.Chars(i)
                End If
            Next
        End If

        ' With target "D:\out" and "a\b.png" this splits into "D:", "out", "a", "b.png"; with an
        ' empty sub path the last piece is "".
        Dim checkDirectory As String() = (targetpath + "\" + extractedSubPath).Split("\"c)

        Dim pathToCreate As String = checkDirectory(0) + "\"

        For i As Integer = 1 To checkDirectory.Length - 1
            pathToCreate = pathToCreate + checkDirectory(i) + "\"
            ' The last piece is the file name (or empty), so it is never created as a folder; the
            ' example creates "D:\out\" and "D:\out\a\".
            If Not i = checkDirectory.Length - 1 Then
                If Not Directory.Exists(pathToCreate) Then Directory.CreateDirectory(pathToCreate)
            End If
        Next

        Dim checkFileString As String() = extractedSubPath.Split("\"c)
        extractedSubPath = ""
        If Not checkFileString Is Nothing Then
            ' Rebuilds the sub path without its last piece, keeping a trailing backslash:
            ' "a\b.png" becomes "a\", and an empty sub path (one empty piece) stays "".
            For index As Integer = 0 To checkFileString.Length - 2
                extractedSubPath = extractedSubPath + checkFileString(index) + "\"
            Next
        End If

        ' The example gives "D:\out\a\b.dds"; only the name without extension is kept from the
        ' source.
        Dim savePath As String = targetpath + "\" + extractedSubPath + System.IO.Path.GetFileNameWithoutExtension(filename) + ".dds"

        ProcessFileToDDS(filename, savePath, rescale, width, height, ddsSpeed, ddsQuality, outformat)

        Return True
    End Function

#End Region

    Private Sub btnConvert_Click(sender As Object, e As EventArgs) Handles btnConvert.Click
        lblProcessed.Text = "Processing ..."
        ProcessBitmap(True)
        lblProcessed.Text = "Processed"
    End Sub

    Private Sub btnBG_Click(sender As Object, e As EventArgs) Handles btnBG.Click
        If ColorDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            btnBG.BackColor = ColorDialog.Color

            ' Keeps a copy of the colour under m_sync so code that reads the t_ settings under
            ' that lock never touches the control itself.
            SyncLock m_sync
                t_btnBGBackColor = btnBG.BackColor
            End SyncLock
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Nothing has been converted yet, so isSaving is reset and both panels repainted before
        ' leaving, as the normal path does at the end.
        If m_outputImg Is Nothing Then
            Sellaza.Tools.Ui.MsgBox.Show("Please convert file first.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            isSaving = False
            ' re-paint
            PanelInput.Refresh()
            PanelOutput.Refresh()
            Return
        End If

        Dim sfd As New SaveFileDialog

        Try
            ' Chooses the writer by the exact combo text; a text that matches no case saves
            ' nothing, but the clean-up after the Try still runs.
            Select Case cmbFormat.Text
                Case "DPX 8bit (RGB)"
                    sfd.Filter = "DPX (*.dpx)|*.dpx"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SaveAsDpx(m_outputImg, sfd.FileName, 8, False)
                    End If

                Case "DPX 8bit (RGBA)"
                    sfd.Filter = "DPX (*.dpx)|*.dpx"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SaveAsDpx(m_outputImg, sfd.FileName, 8, True)
                    End If

                Case "DPX 10bit (RGB)"
                    sfd.Filter = "DPX (*.dpx)|*.dpx"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SaveAsDpx(m_outputImg, sfd.FileName, 10, False)
                    End If

                Case "DPX 10bit (RGBA)"
                    sfd.Filter = "DPX (*.dpx)|*.dpx"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SaveAsDpx(m_outputImg, sfd.FileName, 10, True)
                    End If

                Case "DPX 12bit (RGB)"
                    sfd.Filter = "DPX (*.dpx)|*.dpx"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SaveAsDpx(m_outputImg, sfd.FileName, 12, False)
                    End If

                Case "DPX 12bit (RGBA)"
                    sfd.Filter = "DPX (*.dpx)|*.dpx"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SaveAsDpx(m_outputImg, sfd.FileName, 12, True)
                    End If

                Case "BMP 24bit"
                    sfd.Filter = "Bitmap (*.bmp)|*.bmp"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        m_outputImg.Save(sfd.FileName, ImageFormat.Bmp)
                    End If

                Case "BMP 32bit"
                    sfd.Filter = "Bitmap (*.bmp)|*.bmp"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ImageCodec.SaveAsPB_BMP32_RGBA(m_outputImg, sfd.FileName)
                    End If

                Case "PNG 32bit"
                    sfd.Filter = "PNG (*.png)|*.png"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        m_outputImg.Save(sfd.FileName, ImageFormat.Png)
                    End If

                ' Saved the same way as "PNG 32bit"; the bits written follow m_outputImg's own
                ' pixel format, not the label.
                Case "PNG 24bit"
                    sfd.Filter = "PNG (*.png)|*.png"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        m_outputImg.Save(sfd.FileName, ImageFormat.Png)
                    End If

                Case "JPEG(HQ)"
                    sfd.Filter = "JPEG (*.jpg)|*.jpg"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ImageCodec.SaveAsJpeg(m_outputImg, sfd.FileName, 100L)
                    End If

                Case "TIFF 24bit"
                    sfd.Filter = "TIFF (*.tif)|*.tif"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ImageCodec.SaveAsTiff(m_outputImg, sfd.FileName, EncoderValue.CompressionNone)
                    End If

                ' Same call as "TIFF 24bit", so the output depth again follows m_outputImg's pixel
                ' format.
                Case "TIFF 32bit"
                    sfd.Filter = "TIFF (*.tif)|*.tif"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ImageCodec.SaveAsTiff(m_outputImg, sfd.FileName, EncoderValue.CompressionNone)
                    End If

                Case "TIFF(LZW)"
                    sfd.Filter = "TIFF (*.tif)|*.tif"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ImageCodec.SaveAsTiff(m_outputImg, sfd.FileName, EncoderValue.CompressionLZW)
                    End If

                Case "DDS (RGBA)"
                    sfd.Filter = "DDS (*.dds)|*.dds"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ImageCodec.SaveAsDDS_RGBA(m_outputImg, sfd.FileName)
                    End If

                Case "DDS (RGB)"
                    sfd.Filter = "DDS (*.dds)|*.dds"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ImageCodec.SaveAsDDS_RGB(m_outputImg, sfd.FileName)
                    End If

                ' The YCoCg DDS gets the .yds extension.
                Case "DDS (YCoCg)"
                    sfd.Filter = "DDS (*.yds)|*.yds"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ImageCodec.SaveAsYCoCgDDS_RGBA(m_outputImg, sfd.FileName)
                    End If

                Case "DDS (RGBA).snp"
                    sfd.Filter = "SNP (*.snp)|*.snp"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SnappyCodec.SaveAsDDS_RGBA_SNP(m_outputImg, sfd.FileName)
                    End If

                Case "DDS (RGB).snp"
                    sfd.Filter = "SNP (*.snp)|*.snp"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SnappyCodec.SaveAsDDS_RGB_SNP(m_outputImg, sfd.FileName)
                    End If

                Case "DDS (YCoCg).snp"
                    sfd.Filter = "SNP (*.snp)|*.snp"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SnappyCodec.SaveAsYCoCgDDS_RGBA_SNP(m_outputImg, sfd.FileName)
                    End If

                Case "BMP (RGBA).snp"
                    sfd.Filter = "SNP (*.snp)|*.snp"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SnappyCodec.SaveAsBMP_RGBA_SNP(m_outputImg, sfd.FileName)
                    End If

                Case "BMP (RGB).snp"
                    sfd.Filter = "SNP (*.snp)|*.snp"
                    If sfd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        SnappyCodec.SaveAsBMP_RGB_SNP(m_outputImg, sfd.FileName)
                    End If
            End Select
        Catch ex As Exception
            ' A save that fails (the file cannot be written, the disc is full) says why, and the
            ' converted picture stays for another save.
            Sellaza.Tools.Ui.MsgBox.Show(ex.Message)
        End Try

        ' Forces a collection and waits for finalizers so the large buffers from the codec just
        ' used are released before the panels repaint.
        GC.Collect()
        GC.WaitForPendingFinalizers()

        isSaving = False
        ' re-paint
        PanelInput.Refresh()
        PanelOutput.Refresh()

    End Sub

#Region "Loading Files"

    ''' <summary>
    ''' Decodes a DPX (or any file ImageMagick reads) into a GDI+ bitmap by having ImageMagick write
    ''' it as PNG into memory; any exception is swallowed, so on failure inputImage keeps the value
    ''' it had.
    ''' </summary>
    Public Sub LoadDpxFile(ByRef inputImage As Bitmap, fileName As String)
        Try
            Using ms As New MemoryStream()

                ' Read
                Using magickimage As New MagickImage(fileName)
                    magickimage.Format = MagickFormat.Png
                    magickimage.Write(ms)

                    ms.Position = 0
                    ' New Bitmap copies the pixels, so the result no longer needs the stream that
                    ' Image.FromStream requires to stay open; both stream and decoded image can
                    ' then be disposed.
                    Using decoded As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
                        inputImage = New Bitmap(decoded)
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Public Sub LoadSNPFile(ByRef inputImage As Bitmap, ByVal fileName As String)
        ' Reads the .snp whole; PBA's header analysis gives the format byte, size and the length
        ' needed to unsnap it.
        Dim snpFileInByte() As Byte = File.ReadAllBytes(fileName)
        Dim imgHeight As Integer, imgWidth As Integer, compType As Byte, uncompressedSize As Integer
        PBA.AutoSnpAnalyzeSnappedData(snpFileInByte(0), snpFileInByte.Length, compType, imgWidth, imgHeight, uncompressedSize)

        ' VB array bounds are upper indices, so this holds exactly uncompressedSize bytes.
        Dim uncompressedDataInBytes(uncompressedSize - 1) As Byte

        ' Format bytes 1 and 4 (DDS without and with alpha) are unsnapped, then the DDS inside is
        ' decoded to 32-bit pixels; any other byte, 2 included, leaves this branch to the next
        ' check.
        If compType = 1 Or compType = 4 Then
            PBA.AutoSnpUnsnap(snpFileInByte(0), snpFileInByte.Length, uncompressedDataInBytes(0), uncompressedSize) 'uncompess SNP
            Dim ddsdataSizeInBytes As Integer = PBA.AutoDdsGetUncompressedDataSize(uncompressedDataInBytes(0), uncompressedDataInBytes.Length, imgWidth, imgHeight, True)

            Dim ddsdataInBytes(ddsdataSizeInBytes - 1) As Byte
            PBA.AutoDdsUncompress(uncompressedDataInBytes(0), uncompressedDataInBytes.Length, ddsdataInBytes(0), ddsdataSizeInBytes, True) 'uncompress DDS

            inputImage = New Bitmap(imgWidth, imgHeight, PixelFormat.Format32bppArgb)
            Dim bRectangle As New Rectangle(0, 0, imgWidth, imgHeight)
            Dim bmpData As BitmapData = inputImage.LockBits(bRectangle, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
            ' At 32 bits per pixel the stride equals 4 × width, so one copy fills every row: 256 ×
            ' 128 gives 131072 bytes.
            Dim arraySize As Integer = 4 * imgWidth * imgHeight

            Marshal.Copy(ddsdataInBytes, 0, bmpData.Scan0, arraySize)
            inputImage.UnlockBits(bmpData)
        End If

        ' Bytes 3 and 6 hold a whole image file; it is decompressed with the managed Snappy codec
        ' from offset 10 onward, skipping that many leading bytes of the .snp. A byte other than
        ' 1, 3, 4 or 6 leaves inputImage unchanged.
        If compType = 3 Or compType = 6 Then
            Dim pngSize As Integer = 0
            ' Sized one byte over the reported length because of VB upper bounds; Uncompress
            ' returns the true count in pngSize.
            Dim pngFileInByte As Byte() = New Byte(Snappy.SnappyCodec.GetUncompressedLength(snpFileInByte, 10, snpFileInByte.Length - 10)) {}
            pngSize = Snappy.SnappyCodec.Uncompress(snpFileInByte, 10, snpFileInByte.Length - 10, pngFileInByte, 0)

            ' A copy of just pngSize bytes (plus the extra slot VB bounds add) is handed to
            ' ImageConverter, which decodes a byte array as an image file.
            Dim pngOutObject As [Object] = New Byte(pngSize) {}
            Array.Copy(pngFileInByte, pngOutObject, pngSize)

            Dim pngImage As System.Drawing.Image, pngConverter As New ImageConverter()
            pngImage = pngConverter.ConvertFrom(pngOutObject)
            ' The pixels are copied into a new Bitmap so the decoded image can be disposed at
            ' once.
            inputImage = New Bitmap(pngImage)
            pngImage.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Decodes a YCoCg DDS file: PBA reads the dimensions and decoded size from the file bytes,
    ''' decodes into a 32-bit buffer, and that buffer is copied straight into a new ARGB bitmap.
    ''' </summary>
    Public Sub LoadYCoCgDDSFile(ByRef ibmp As Bitmap, FileName As String)
        Dim fileInBytes As Byte() = File.ReadAllBytes(FileName)
        Dim imgHeight As Integer, imgWidth As Integer

        ' imgWidth and imgHeight are filled by this call; the bitmap below is built from them, and
        ' the copy takes 4 × width × height bytes of the decoded buffer.
        Dim uncompressedSize As Integer = PBA.AutoDdsGetUncompressedDataSize(fileInBytes(0), fileInBytes.Length, imgWidth, imgHeight, True)
        Dim dataInBytes() As Byte
        ReDim dataInBytes(uncompressedSize - 1)

        PBA.AutoYCoCgUncompress(fileInBytes(0), fileInBytes.Length, dataInBytes(0), uncompressedSize, True)

        ibmp = New Bitmap(imgWidth, imgHeight, PixelFormat.Format32bppArgb)
        Dim bRectangle As New Rectangle(0, 0, imgWidth, imgHeight)
        Dim bmpData As BitmapData = ibmp.LockBits(bRectangle, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Dim arraySize As Integer = 4 * imgWidth * imgHeight

        Marshal.Copy(dataInBytes, 0, bmpData.Scan0, arraySize)
        ibmp.UnlockBits(bmpData)
    End Sub

    ''' <summary>
    ''' Same path as LoadYCoCgDDSFile, but the bytes are decoded with PBA's plain DDS decoder.
    ''' </summary>
    Public Sub LoadDDSFile(ByRef ibmp As Bitmap, FileName As String)
        Dim fileInBytes As Byte() = File.ReadAllBytes(FileName)
        Dim imgHeight As Integer, imgWidth As Integer

        Dim uncompressedSize As Integer = PBA.AutoDdsGetUncompressedDataSize(fileInBytes(0), fileInBytes.Length, imgWidth, imgHeight, True)
        Dim dataInBytes() As Byte
        ReDim dataInBytes(uncompressedSize - 1)

        PBA.AutoDdsUncompress(fileInBytes(0), fileInBytes.Length, dataInBytes(0), uncompressedSize, True)

        ibmp = New Bitmap(imgWidth, imgHeight, PixelFormat.Format32bppArgb)
        Dim bRectangle As New Rectangle(0, 0, imgWidth, imgHeight)
        Dim bmpData As BitmapData = ibmp.LockBits(bRectangle, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Dim arraySize As Integer = 4 * imgWidth * imgHeight
        Marshal.Copy(dataInBytes, 0, bmpData.Scan0, arraySize)
        ibmp.UnlockBits(bmpData)
    End Sub

    ''' <summary>
    ''' Loads a 32-bit bitmap file without decoding: PBA gives only the dimensions, and the pixel
    ''' bytes are copied raw from the file into a new ARGB bitmap.
    ''' </summary>
    Public Sub LoadPBbmapFile(ByRef ibmp As Bitmap, FileName As String)
        Dim pbBmpInBytes As Byte() = File.ReadAllBytes(FileName)
        Dim imgHeight As Integer, imgWidth As Integer

        PBA.AutoDdsGetUncompressedDataSizeFromPbBmap(pbBmpInBytes(0), pbBmpInBytes.Length, imgWidth, imgHeight, True)

        ibmp = New Bitmap(imgWidth, imgHeight, PixelFormat.Format32bppArgb)
        Dim bRectangle As New Rectangle(0, 0, imgWidth, imgHeight)
        Dim bmpData As BitmapData = ibmp.LockBits(bRectangle, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Dim arraySize As Integer = 4 * imgWidth * imgHeight
        ' The pixel bytes are taken from 54 bytes into the file; the file must hold at least 54 +
        ' 4 × width × height bytes or the copy throws.
        Marshal.Copy(pbBmpInBytes, 54, bmpData.Scan0, arraySize)
        ibmp.UnlockBits(bmpData)

        ' Rotate180FlipX amounts to a vertical flip: the first row copied ends up at the bottom of
        ' the picture.
        ibmp.RotateFlip(RotateFlipType.Rotate180FlipX)
    End Sub

#End Region

End Class
