' Converts one image file from a batch into the chosen output format and writes it below the
' target folder, keeping the file's folder path relative to subpath. The method first copies the
' shared settings under m_sync, creates the output folders, derives the extension from the format
' name and applies the overwrite rule, all before any decoding. It then decodes the source by its
' extension and draws it into a new bitmap of the chosen pixel depth, with optional resize, fit or
' match scaling. It can then turn the result into an alpha view, or pack colour and alpha side by
' side or top and bottom. The encoded write runs under the shared m_discLock, so concurrent
' callers write to disc one at a time. Failures in loading, deleting, writing the 1x1 file and
' saving end in False rather than an exception.
Imports System.Drawing.Drawing2D
Imports System.IO

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts one source file and saves it under the target folder, mirroring its path below
    ''' subpath. Returns False when the file is skipped, cannot be converted or cannot be saved, and
    ''' True once it is saved.
    ''' </summary>
    Public Function ProcessBitmapBatch(ByVal filename As String, Optional ByVal subpath As String = "") As Boolean

        '****SaveState*****
        Dim m_SaveSmoothingText As String
        Dim m_SaveScalingText As String
        Dim m_SaveFormatText As String
        Dim m_SaveBgCheckbox As Boolean
        Dim m_Save_Bgcolor As Color
        Dim m_Save_NumHeight As Integer
        Dim m_Save_NumWidth As Integer
        Dim m_SaveFit As Boolean
        Dim m_SaveFitDim As Boolean
        Dim m_SaveResize As Boolean
        Dim m_dirTarg As String
        Dim m_is_xp As Boolean

        ' Copies every setting this method uses into locals while holding m_sync, so the values
        ' stay fixed for the whole conversion and other code that takes m_sync cannot change them
        ' halfway through the copy. t_OverwriteFilesOnBatch, exportAlpha and the split flags are
        ' not part of this copy and are read where they are used.
        SyncLock m_sync
            m_SaveBgCheckbox = t_cbxBGChecked
            m_SaveFormatText = t_cmbFormatText
            m_SaveSmoothingText = t_cmbSmoothingText
            m_SaveScalingText = t_cmbScalingText
            m_SaveResize = t_cbxResizeChecked
            m_Save_NumHeight = t_numHeightValue
            m_Save_NumWidth = t_numWidthValue
            m_Save_Bgcolor = t_btnBGBackColor
            m_SaveFit = t_cbxFitChecked
            m_SaveFitDim = t_cbxMatchChecked
            m_SaveFormatText = t_cmbFormatText
            m_dirTarg = t_targetpath
            m_is_xp = t_OSisXP
        End SyncLock

        '***********************************Start Processing

        If filename Is Nothing Then
            Return False
        End If

        ' root becomes the file's path relative to subpath, with folders and file name. With no
        ' subpath it stays empty and the output goes straight into the target folder.
        Dim root As String = ""
        If subpath <> "" Then

            ' Keeps only the characters after index subpath.Length, which drops subpath and the
            ' one separator after it. Example: subpath "C:\in" (length 5) and filename
            ' "C:\in\a\b.png" skip indexes 0 to 5 and leave "a\b.png". The characters are not
            ' compared, so this relies on filename starting with subpath.
            For charIndex As Integer = 0 To filename.Length - 1
                If charIndex > subpath.Length Then
                    root = root + filename(charIndex)
                End If
            Next
            ' Turns the platform separator into a backslash so the Split calls below can cut on
            ' backslashes alone; the platform separator is put back once the final path is built.
            root = root.Replace(Path.DirectorySeparatorChar, "\"c)
        End If

        ' Splits the full target path into its parts. Example: target "D:\out" and root "a\b.png"
        ' give "D:", "out", "a", "b.png"; with an empty root the last part is an empty string.
        Dim SaveDirTemp() As String = (m_dirTarg & "\" & root).Split("\")

        ' Starts from the first part plus a backslash, such as "D:\", and grows by one part on
        ' each pass.
        Dim CheckingPath As String = SaveDirTemp(0) & "\"

        For CheckDir As Integer = 1 To SaveDirTemp.Length - 1

            CheckingPath = CheckingPath + SaveDirTemp(CheckDir) + "\"

            ' The last part is the file name, or the empty string when root is empty, so it is
            ' never created as a folder. In the example this creates "D:\out\" and "D:\out\a\"
            ' when they are missing.
            If CheckDir < SaveDirTemp.Length - 1 Then
                ' Errors from the check or from creating a folder are ignored. A folder that could
                ' not be made surfaces later as a failed write of the 1x1 file or a failed save,
                ' and both of those return False.
                Try
                    If System.IO.Directory.Exists(CheckingPath) = False Then
                        Try
                            System.IO.Directory.CreateDirectory(CheckingPath)
                        Catch ex As Exception

                        End Try
                    End If
                Catch ex As Exception
                End Try

            End If

        Next

        '**************************Get Filename
        Dim SaveRoot() As String = root.Split("\")
        ' Rebuilds root from all parts but the last, so "a\b.png" becomes "a\" and an empty root
        ' stays empty. Split returns an array even for an empty string, so the check below always
        ' passes.
        root = ""
        If Not (SaveRoot Is Nothing) Then

            For b As Integer = 0 To SaveRoot.Length - 2
                root = root + SaveRoot(b) & "\"
            Next

        End If

        ' Full output path without extension: "D:\out" & "\" & "a\" & "b" gives "D:\out\a\b". Each
        ' later use appends the extension, so this value must not already end in one.
        m_dirTarg = m_dirTarg + "\" & root & Path.GetFileNameWithoutExtension(filename)
        ' Back to the platform separator for the file calls that follow.
        m_dirTarg = m_dirTarg.Replace("\"c, Path.DirectorySeparatorChar)

        '******SaveExtension
        Dim SaveExtension As String = ""
        ' Maps the format name to the extension used for the existence check and the 1x1 file. The
        ' save switch further down appends its own extension in each case, so the two lists must
        ' stay in step. A name not listed here ends the call with False before the target file is
        ' touched.
        Select Case m_SaveFormatText
            Case "BMP 24bit"
                SaveExtension = ".bmp"
            Case "BMP 32bit"
                SaveExtension = ".bmp"
            Case "PNG 32bit"
                SaveExtension = ".png"
            Case "PNG 24bit"
                SaveExtension = ".png"
            Case "JPEG(HQ)"
                SaveExtension = ".jpg"
            Case "TIFF 24bit"
                SaveExtension = ".tif"
            Case "TIFF 32bit"
                SaveExtension = ".tif"
            Case "TIFF(LZW)"
                SaveExtension = ".tif"
            Case "DDS (RGB)"
                SaveExtension = ".dds"
            Case "DDS (RGBA)"
                SaveExtension = ".dds"
            Case "DDS (YCoCg)"
                SaveExtension = ".yds"
            Case "DDS (RGB).snp"
                SaveExtension = ".snp"
            Case "DDS (RGBA).snp"
                SaveExtension = ".snp"
            Case "BMP (RGB).snp"
                SaveExtension = ".snp"
            Case "BMP (RGBA).snp"
                SaveExtension = ".snp"
            Case "DPX 8bit (RGB)"
                SaveExtension = ".dpx"
            Case "DPX 10bit (RGB)"
                SaveExtension = ".dpx"
            Case "DPX 12bit (RGB)"
                SaveExtension = ".dpx"
            Case "DPX 8bit (RGBA)"
                SaveExtension = ".dpx"
            Case "DPX 10bit (RGBA)"
                SaveExtension = ".dpx"
            Case "DPX 12bit (RGBA)"
                SaveExtension = ".dpx"
            Case Else
                Return False
        End Select

        '*********Deal with OverwriteOption
        If t_OverwriteFilesOnBatch = True Then

            ' In overwrite mode an existing output is removed first. If it cannot be deleted, for
            ' example because it is in use or read-only, the file is skipped with False.
            If File.Exists(m_dirTarg & SaveExtension) = True Then
                Try
                    System.IO.File.Delete(m_dirTarg & SaveExtension)
                Catch ex As Exception
                    Return False
                End Try
            End If
        Else
            ' Without overwrite, an existing output means this file is skipped.
            If File.Exists(m_dirTarg & SaveExtension) = True Then
                Return False
            Else
                ' Writes a 1x1 bitmap under the target name before the slow decode and convert
                ' work, so the name is taken on disc at once and any later File.Exists check for
                ' it sees a file. The real save writes over it. Any False return after this point
                ' leaves the 1x1 file in place.
                Using bm As New Bitmap(1, 1)
                    Try
                        bm.Save(m_dirTarg & SaveExtension)
                    Catch ex As Exception
                        Return False
                    End Try
                End Using

            End If
        End If

        ' Forces a full collection and waits for finalizers, so bitmaps dropped by earlier calls
        ' give back their memory before a new, possibly large image is decoded.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        Dim StartBmp As Bitmap = Nothing
        Dim OutputBmp As Bitmap = Nothing
        Dim OutputBmpSplit As Bitmap = Nothing

        ' Passed to the TGA loader; this method does not read it again.
        Dim bitDepth As String = ""

        Try
            ' Chooses the decoder by the lower-cased extension. Any exception from a decoder or
            ' from opening the file returns False.
            Select Case Path.GetExtension(filename).ToLower
                Case ".tga"
                    StartBmp = New Bitmap(TgaCodec.ConvertTga2Bmp(filename, bitDepth))
                Case ".psd"
                    Dim psdBitmap As New Aurigma.GraphicsMill.Bitmap
                    psdBitmap.Load(filename)
                    StartBmp = New Bitmap(psdBitmap.ToGdiplusBitmap)
                Case ".j2k"
                    ' Both JPEG 2000 extensions use the same decoder.
                    StartBmp = J2kCodec.GetJ2K(filename)
                Case ".jp2"
                    StartBmp = J2kCodec.GetJ2K(filename)
                Case ".dds"
                    ' These loaders are handed StartBmp to fill. If it is still Nothing
                    ' afterwards, the check after this block returns False.
                    LoadDDSFile(StartBmp, filename)
                Case ".yds"
                    LoadYCoCgDDSFile(StartBmp, filename)
                Case ".snp"
                    LoadSNPFile(StartBmp, filename)
                Case ".dpx"
                    LoadDpxFile(StartBmp, filename)
                Case Else
                    ' Extensions that GDI+ decodes itself.
                    If (Path.GetExtension(filename).ToLower = ".bmp" Or Path.GetExtension(filename).ToLower = ".gif" Or Path.GetExtension(filename).ToLower = ".jpg" Or Path.GetExtension(filename).ToLower = ".jpeg" Or Path.GetExtension(filename).ToLower = ".tif" Or Path.GetExtension(filename).ToLower = ".tiff" Or Path.GetExtension(filename).ToLower = ".png") Then
                        Using fs2 As New FileStream(filename, FileMode.Open, FileAccess.Read)
                            ' Copying into a new Bitmap detaches the pixels from the stream, which
                            ' an image from Image.FromStream otherwise needs to stay open; the
                            ' stream is closed when the Using block ends.
                            StartBmp = New Bitmap(Image.FromStream(fs2))
                        End Using

                    Else
                        Return False
                    End If


            End Select
        Catch ex As Exception
            Return False
        End Try

        Dim PixelFormat As System.Drawing.Imaging.PixelFormat
        PixelFormat = Nothing

        ' On XP the image is dropped only when both sides exceed 8192 pixels: 10000x9000 is
        ' refused and 10000x4000 goes on. The reference is cleared and a collection forced before
        ' returning.
        If StartBmp Is Nothing Then
            Return False
        ElseIf m_is_xp = True And StartBmp.Width > 8192 And StartBmp.Height > 8192 Then
            'XP detected and oversized texture

            StartBmp = Nothing
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            Return False
        End If

        ' The format is taken from the snapshot on either thread, so the pixel format, the
        ' extension and the encoder always agree.
        Dim SaveFormat As String = m_SaveFormatText

        '***Set Pixel Format
        If SaveFormat.Equals("BMP 24bit", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("PNG 24bit", StringComparison.OrdinalIgnoreCase) Or _
        SaveFormat.Equals("DDS (RGB)", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("DDS (YCoCg)", StringComparison.OrdinalIgnoreCase) Or _
        SaveFormat.Equals("DDS (RGB).snp", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("BMP (RGB).snp", StringComparison.OrdinalIgnoreCase) Or _
        SaveFormat.Equals("TIFF(LZW)", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("TIFF 24bit", StringComparison.OrdinalIgnoreCase) Or _
        SaveFormat.Equals("DPX 8bit (RGB)", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("DPX 10bit (RGB)", StringComparison.OrdinalIgnoreCase) Or _
        SaveFormat.Equals("DPX 12bit (RGB)", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("JPEG(HQ)", StringComparison.OrdinalIgnoreCase) Then
            ' The 24-bit formats and JPEG draw into a bitmap without alpha, so source alpha is
            ' blended away when drawn. When the background option is on, the chosen colour shows
            ' through the transparent areas.
            PixelFormat = System.Drawing.Imaging.PixelFormat.Format24bppRgb
        End If

        If SaveFormat.Equals("BMP 32bit", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("PNG 32bit", StringComparison.OrdinalIgnoreCase) Or _
        SaveFormat.Equals("DDS (RGBA)", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("DDS (RGBA).snp", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("BMP (RGBA).snp", StringComparison.OrdinalIgnoreCase) Or _
        SaveFormat.Equals("DPX 8bit (RGBA)", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("DPX 10bit (RGBA)", StringComparison.OrdinalIgnoreCase) Or _
        SaveFormat.Equals("DPX 12bit (RGBA)", StringComparison.OrdinalIgnoreCase) Or SaveFormat.Equals("TIFF 32bit", StringComparison.OrdinalIgnoreCase) Then
            ' Formats that keep alpha draw into a 32-bit ARGB bitmap.
            PixelFormat = System.Drawing.Imaging.PixelFormat.Format32bppArgb
        End If

        ' PixelFormat starts as Nothing, which for this enumeration is 0. A format name in neither
        ' list keeps that value and ends the call with False.
        If PixelFormat = Nothing Then
            Return False
        End If

        '****Set Interpolation
        Dim FinalInterpolation As InterpolationMode = InterpolationMode.Default
        Dim FinalSmoothing As SmoothingMode = SmoothingMode.Default

        ' Unknown scaling or smoothing names fall back to the GDI+ defaults instead of failing.
        Select Case m_SaveScalingText
            Case "Bilinear"
                FinalInterpolation = InterpolationMode.Bilinear
            Case "Bicubic"
                FinalInterpolation = InterpolationMode.Bicubic
            Case "High"
                FinalInterpolation = InterpolationMode.High
            Case "HighQualityBicubic"
                FinalInterpolation = InterpolationMode.HighQualityBicubic
            Case "HighQualityBilinear"
                FinalInterpolation = InterpolationMode.HighQualityBilinear
            Case "Low"
                FinalInterpolation = InterpolationMode.Low
            Case "NearestNeighbor"
                FinalInterpolation = InterpolationMode.NearestNeighbor
            Case Else
                FinalInterpolation = InterpolationMode.Default
        End Select

        Select Case m_SaveSmoothingText
            Case "AntiAlias"
                FinalSmoothing = SmoothingMode.AntiAlias
            Case "HighQuality"
                FinalSmoothing = SmoothingMode.HighQuality
            Case "HighSpeed"
                FinalSmoothing = SmoothingMode.HighSpeed
            Case Else
                FinalSmoothing = SmoothingMode.Default
        End Select


        '************************************Resize/Fit/Match for Batch***********************
        If m_SaveResize Then
            ' Fit: the canvas has exactly the set width and height, and the whole image is scaled
            ' to fit inside it, centred, with bars on the short side. Aspect here means height
            ' divided by width.
            If m_SaveFit Then
                ' A set width or height of 0 makes this Bitmap constructor, and the one in each of
                ' the other resize branches, throw. None of them is inside a Try, so the exception
                ' reaches the caller instead of a False result.
                OutputBmp = New Bitmap(m_Save_NumWidth, m_Save_NumHeight, PixelFormat)

                Dim CurrentHeight As Double = StartBmp.Height
                Dim CurrentWidth As Double = StartBmp.Width
                Dim CurrentAspect As Double = CurrentHeight / CurrentWidth
                Dim NewHeight As Double = OutputBmp.Height
                Dim NewWidth As Double = OutputBmp.Width
                Dim NewAspect As Double = NewHeight / NewWidth
                Dim FitSize As New Size(OutputBmp.Width, OutputBmp.Height)
                Dim FitPoint As New Point(0, 0)
                ' Source is wider than the canvas: full width, height from the source aspect,
                ' centred vertically. Example: 1920x1080 into 1000x1000 gives aspect 0.5625 and
                ' height 562 (562.5 rounded to even when stored as Integer), placed at y = (1000 -
                ' 562) / 2 = 219.
                If CurrentAspect < NewAspect Then
                    Dim FitHeight As Integer = OutputBmp.Width * CurrentAspect
                    FitSize = New Size(OutputBmp.Width, FitHeight)
                    Dim FitY As Integer = ((OutputBmp.Height - FitHeight) / 2)
                    FitPoint = New Point(0, FitY)
                End If
                ' Source is taller than the canvas: full height, width from width divided by
                ' height, centred horizontally. 1080x1920 into 1000x1000 gives width 562 at x 219.
                ' Equal aspects match neither test and fill the whole canvas.
                If CurrentAspect > NewAspect Then
                    Dim Aspect1 As Double = StartBmp.Width / StartBmp.Height
                    Dim FitWidth As Integer = OutputBmp.Height * Aspect1
                    FitSize = New Size(FitWidth, OutputBmp.Height)
                    Dim FitX As Integer = ((OutputBmp.Width - FitWidth) / 2)
                    FitPoint = New Point(FitX, 0)
                End If
                ' DrawImage scales the whole source into FitSize at FitPoint with the chosen
                ' interpolation and smoothing; the bars keep whatever Clear left, or the new
                ' bitmap's initial pixels when Clear is off.
                Using g As Graphics = Graphics.FromImage(OutputBmp)
                    If m_SaveBgCheckbox Then
                        g.Clear(m_Save_Bgcolor)
                    End If

                    'Adjust your style here

                    g.InterpolationMode = FinalInterpolation
                    g.SmoothingMode = FinalSmoothing


                    g.DrawImage(StartBmp, FitPoint.X, FitPoint.Y, FitSize.Width, FitSize.Height)
                End Using

            End If

            ' Match: the image is scaled to lie inside the set box with its aspect kept, and the
            ' output is only as large as the scaled image, with no bars. Both candidates are
            ' computed, one from the width scale and one from the height scale, and the two tests
            ' below keep the pair that fits.
            If m_SaveFitDim Then
                Dim CurrentHeight1 As Double = StartBmp.Height
                Dim CurrentWidth1 As Double = StartBmp.Width
                Dim GoalWidth As Double = m_Save_NumWidth
                Dim ScaleFactor1 As Double = GoalWidth / CurrentWidth1
                Dim ScaledHeight As Integer = StartBmp.Height * ScaleFactor1

                Dim GoalHeight As Double = m_Save_NumHeight
                Dim ScaleFactor As Double = GoalHeight / CurrentHeight1
                Dim ScaledWidth As Integer = StartBmp.Width * ScaleFactor

                ' Example, box 800x600: a 1000x2000 source gives height 1600 from the width scale
                ' and width 300 from the height scale. Since 1600 > 600 and 300 < 800, the height
                ' is clamped and the result is 300x600. A 2000x1000 source gives 400 and 1200, and
                ' the next test yields 800x400. A 1600x1200 source gives 600 and 800, so neither
                ' test fires and the result is 800x600.
                If ScaledHeight > m_Save_NumHeight And ScaledWidth < m_Save_NumWidth Then
                    ScaledHeight = m_Save_NumHeight
                End If

                If ScaledWidth > m_Save_NumWidth And ScaledHeight < m_Save_NumHeight Then
                    ScaledWidth = m_Save_NumWidth
                End If

                ' When Fit is also set, this bitmap replaces the one made above, so the Match
                ' result is the one used from here on.
                OutputBmp = New Bitmap(ScaledWidth, ScaledHeight, PixelFormat)
                Using g As Graphics = Graphics.FromImage(OutputBmp)
                    If m_SaveBgCheckbox Then
                        g.Clear(m_Save_Bgcolor)
                    End If
                    'Adjust your style here
                    g.InterpolationMode = FinalInterpolation
                    g.SmoothingMode = FinalSmoothing


                    g.DrawImage(StartBmp, 0, 0, ScaledWidth, ScaledHeight)
                End Using
            End If


            ' Plain resize: the image is stretched to exactly the set width and height, with no
            ' regard for aspect.
            If m_SaveFit = False And m_SaveFitDim = False Then

                OutputBmp = New Bitmap(m_Save_NumWidth, m_Save_NumHeight, PixelFormat)
                Using g As Graphics = Graphics.FromImage(OutputBmp)
                    If m_SaveBgCheckbox Then
                        g.Clear(m_Save_Bgcolor)
                    End If
                    'Adjust your style here
                    g.InterpolationMode = FinalInterpolation
                    g.SmoothingMode = FinalSmoothing


                    g.DrawImage(StartBmp, 0, 0, m_Save_NumWidth, m_Save_NumHeight)
                End Using

            End If
        Else
            ' No resize: the image is redrawn at its own size into a bitmap of the chosen pixel
            ' format, which is where the 24- or 32-bit depth and the background colour are
            ' applied.
            OutputBmp = New Bitmap(StartBmp.Width, StartBmp.Height, PixelFormat)
            Using g As Graphics = Graphics.FromImage(OutputBmp)
                If m_SaveBgCheckbox Then
                    g.Clear(m_Save_Bgcolor)
                End If
                'Adjust your style here
                g.InterpolationMode = FinalInterpolation
                g.SmoothingMode = FinalSmoothing

                g.DrawImage(StartBmp, 0, 0, StartBmp.Width, StartBmp.Height)
            End Using
        End If

        ' Alpha export replaces each pixel of the output with an opaque grey whose red, green and
        ' blue all equal that pixel's alpha: alpha 128 becomes (255, 128, 128, 128), and a fully
        ' transparent pixel becomes black.
        If exportAlpha Then
            '***Alpha
            Dim Img As BitmapProcessing.FastBitmap

            ' Pixel reads and writes on the wrapped OutputBmp happen between LockImage and
            ' UnlockImage.
            Img = New BitmapProcessing.FastBitmap(OutputBmp)
            Img.LockImage()

            Dim pixelColor As Color

            For y As Integer = 0 To OutputBmp.Height - 1
                For x As Integer = 0 To OutputBmp.Width - 1
                    pixelColor = Img.GetPixel(x, y)
                    Img.SetPixel(x, y, System.Drawing.Color.FromArgb(255, pixelColor.A, pixelColor.A, pixelColor.A))
                Next
            Next
            Img.UnlockImage()
            '**********
        End If

        ' Packs colour and alpha into one image of the output's size: the colour image squeezed
        ' into the top half, then its alpha as grey squeezed into the bottom half. The canvas uses
        ' the Bitmap default of 32-bit ARGB, whatever pixel format was chosen above.
        If splitAlphaTopBottom And splitAlphaDoubleRes = False Then
            OutputBmpSplit = New Bitmap(OutputBmp.Width, OutputBmp.Height)


            Using g As Graphics = Graphics.FromImage(OutputBmpSplit)

                ' The colour half must be drawn before the loop below, because the loop overwrites
                ' OutputBmp in place with its alpha view. Heights use integer division: for a
                ' height of 801 both halves are 400 rows, at y 0 and y 400, and the last row is
                ' not drawn.
                g.DrawImage(OutputBmp, 0, 0, OutputBmp.Width, OutputBmp.Height \ 2)

                '***Alpha
                Dim Img As BitmapProcessing.FastBitmap

                Img = New BitmapProcessing.FastBitmap(OutputBmp)
                Img.LockImage()

                Dim pixelColor As Color

                For y As Integer = 0 To OutputBmp.Height - 1
                    For x As Integer = 0 To OutputBmp.Width - 1
                        pixelColor = Img.GetPixel(x, y)
                        Img.SetPixel(x, y, System.Drawing.Color.FromArgb(255, pixelColor.A, pixelColor.A, pixelColor.A))
                    Next
                Next
                Img.UnlockImage()
                '**********


                g.DrawImage(OutputBmp, 0, OutputBmp.Height \ 2, OutputBmp.Width, OutputBmp.Height \ 2)

            End Using
        End If

        If splitAlphaTopBottom And splitAlphaDoubleRes = True Then
            ' Double resolution: the canvas is twice as tall, so colour and alpha each keep full
            ' size, colour at y 0 and alpha at y equal to the height.
            OutputBmpSplit = New Bitmap(OutputBmp.Width, 2 * OutputBmp.Height)


            Using g As Graphics = Graphics.FromImage(OutputBmpSplit)

                g.DrawImage(OutputBmp, 0, 0, OutputBmp.Width, OutputBmp.Height)

                '***Alpha
                Dim Img As BitmapProcessing.FastBitmap

                ' As in the other split blocks, the loop changes OutputBmp itself, so after this
                ' block OutputBmp holds the alpha view and only OutputBmpSplit still has the
                ' colour.
                Img = New BitmapProcessing.FastBitmap(OutputBmp)
                Img.LockImage()

                Dim pixelColor As Color

                For y As Integer = 0 To OutputBmp.Height - 1
                    For x As Integer = 0 To OutputBmp.Width - 1
                        pixelColor = Img.GetPixel(x, y)
                        Img.SetPixel(x, y, System.Drawing.Color.FromArgb(255, pixelColor.A, pixelColor.A, pixelColor.A))
                    Next
                Next
                Img.UnlockImage()
                '**********
                g.DrawImage(OutputBmp, 0, OutputBmp.Height, OutputBmp.Width, OutputBmp.Height)

            End Using
        End If

        ' Same packing side by side: colour in the left half and alpha in the right, both squeezed
        ' to half the width with integer division. If both split directions are set, the
        ' left/right blocks run last and their canvas replaces the top/bottom one.
        If splitAlphaLeftRight And splitAlphaDoubleRes = False Then
            OutputBmpSplit = New Bitmap(OutputBmp.Width, OutputBmp.Height)


            Using g As Graphics = Graphics.FromImage(OutputBmpSplit)

                g.DrawImage(OutputBmp, 0, 0, OutputBmp.Width \ 2, OutputBmp.Height)
                '***Alpha
                Dim Img As BitmapProcessing.FastBitmap

                Img = New BitmapProcessing.FastBitmap(OutputBmp)
                Img.LockImage()

                Dim pixelColor As Color

                For y As Integer = 0 To OutputBmp.Height - 1
                    For x As Integer = 0 To OutputBmp.Width - 1
                        pixelColor = Img.GetPixel(x, y)
                        Img.SetPixel(x, y, System.Drawing.Color.FromArgb(255, pixelColor.A, pixelColor.A, pixelColor.A))
                    Next
                Next
                Img.UnlockImage()
                '**********
                g.DrawImage(OutputBmp, OutputBmp.Width \ 2, 0, OutputBmp.Width \ 2, OutputBmp.Height)

            End Using
        End If

        ' Double-resolution side by side: the canvas is twice as wide and the alpha starts at x
        ' equal to the width.
        If splitAlphaLeftRight And splitAlphaDoubleRes = True Then
            OutputBmpSplit = New Bitmap(2 * OutputBmp.Width, OutputBmp.Height)


            Using g As Graphics = Graphics.FromImage(OutputBmpSplit)

                g.DrawImage(OutputBmp, 0, 0, OutputBmp.Width, OutputBmp.Height)
                '***Alpha
                Dim Img As BitmapProcessing.FastBitmap

                Img = New BitmapProcessing.FastBitmap(OutputBmp)
                Img.LockImage()

                Dim pixelColor As Color

                For y As Integer = 0 To OutputBmp.Height - 1
                    For x As Integer = 0 To OutputBmp.Width - 1
                        pixelColor = Img.GetPixel(x, y)
                        Img.SetPixel(x, y, System.Drawing.Color.FromArgb(255, pixelColor.A, pixelColor.A, pixelColor.A))
                    Next
                Next
                Img.UnlockImage()
                '**********
                g.DrawImage(OutputBmp, OutputBmp.Width, 0, OutputBmp.Width, OutputBmp.Height)

            End Using
        End If

        ' One save at a time: the workers' writes go to disc one after another.
        SyncLock m_discLock
            ' Every case saves OutputBmpSplit when a split flag is set and OutputBmp otherwise,
            ' and appends its own extension to m_dirTarg. A Return inside the SyncLock still
            ' releases the lock.
            Try
                Select Case m_SaveFormatText
                    Case "BMP 24bit"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ' 24-bit BMP uses the GDI+ BMP encoder directly.
                            OutputBmp.Save(m_dirTarg & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
                        Else
                            OutputBmpSplit.Save(m_dirTarg & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
                        End If

                    Case "BMP 32bit"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ' 32-bit BMP goes through ImageCodec instead of the GDI+ encoder used
                            ' for 24-bit.
                            ImageCodec.SaveAsPB_BMP32_RGBA(OutputBmp, m_dirTarg & ".bmp")
                        Else
                            ImageCodec.SaveAsPB_BMP32_RGBA(OutputBmpSplit, m_dirTarg & ".bmp")
                        End If
                    Case "PNG 32bit"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            OutputBmp.Save(m_dirTarg & ".png", System.Drawing.Imaging.ImageFormat.Png)
                        Else
                            OutputBmpSplit.Save(m_dirTarg & ".png", System.Drawing.Imaging.ImageFormat.Png)
                        End If
                    ' Both PNG cases save the same way. Depth comes from the pixel format of the
                    ' bitmap drawn above; split images are always 32-bit.
                    Case "PNG 24bit"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            OutputBmp.Save(m_dirTarg & ".png", System.Drawing.Imaging.ImageFormat.Png)
                        Else
                            OutputBmpSplit.Save(m_dirTarg & ".png", System.Drawing.Imaging.ImageFormat.Png)
                        End If
                    Case "JPEG(HQ)"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ' JPEG is written at quality 100 through ImageCodec.
                            ImageCodec.SaveAsJpeg(OutputBmp, m_dirTarg & ".jpg", 100)

                        Else
                            ImageCodec.SaveAsJpeg(OutputBmpSplit, m_dirTarg & ".jpg", 100)
                        End If
                    ' The two uncompressed TIFF cases differ only in the bitmap's pixel format;
                    ' TIFF(LZW) passes LZW compression instead.
                    Case "TIFF 24bit"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ImageCodec.SaveAsTiff(OutputBmp, m_dirTarg & ".tif", System.Drawing.Imaging.EncoderValue.CompressionNone)
                        Else
                            ImageCodec.SaveAsTiff(OutputBmpSplit, m_dirTarg & ".tif", System.Drawing.Imaging.EncoderValue.CompressionNone)
                        End If
                    Case "TIFF 32bit"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ImageCodec.SaveAsTiff(OutputBmp, m_dirTarg & ".tif", System.Drawing.Imaging.EncoderValue.CompressionNone)
                        Else
                            ImageCodec.SaveAsTiff(OutputBmpSplit, m_dirTarg & ".tif", System.Drawing.Imaging.EncoderValue.CompressionNone)
                        End If
                    Case "TIFF(LZW)"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ImageCodec.SaveAsTiff(OutputBmp, m_dirTarg & ".tif", System.Drawing.Imaging.EncoderValue.CompressionLZW)
                        Else
                            ImageCodec.SaveAsTiff(OutputBmpSplit, m_dirTarg & ".tif", System.Drawing.Imaging.EncoderValue.CompressionLZW)
                        End If
                    Case "DDS (RGB)"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ImageCodec.SaveAsDDS_RGB(OutputBmp, m_dirTarg & ".dds")
                        Else
                            ImageCodec.SaveAsDDS_RGB(OutputBmpSplit, m_dirTarg & ".dds")
                        End If
                    Case "DDS (RGBA)"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ImageCodec.SaveAsDDS_RGBA(OutputBmp, m_dirTarg & ".dds")
                        Else
                            ImageCodec.SaveAsDDS_RGBA(OutputBmpSplit, m_dirTarg & ".dds")
                        End If
                    Case "DDS (YCoCg)"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ImageCodec.SaveAsYCoCgDDS_RGBA(OutputBmp, m_dirTarg & ".yds")
                        Else
                            ImageCodec.SaveAsYCoCgDDS_RGBA(OutputBmpSplit, m_dirTarg & ".yds")
                        End If
                    Case "DDS (RGB).snp"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            ' The .snp cases go through SnappyCodec and share the .snp extension,
                            ' so the file name alone does not show which inner layout was written.
                            SnappyCodec.SaveAsDDS_RGB_SNP(OutputBmp, m_dirTarg & ".snp")
                        Else
                            SnappyCodec.SaveAsDDS_RGB_SNP(OutputBmpSplit, m_dirTarg & ".snp")
                        End If
                    Case "DDS (RGBA).snp"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            SnappyCodec.SaveAsDDS_RGBA_SNP(OutputBmp, m_dirTarg & ".snp")
                        Else
                            SnappyCodec.SaveAsDDS_RGBA_SNP(OutputBmpSplit, m_dirTarg & ".snp")
                        End If
                    Case "DDS (YCoCg).snp"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            SnappyCodec.SaveAsYCoCgDDS_RGBA_SNP(OutputBmp, m_dirTarg & ".snp")
                        Else
                            SnappyCodec.SaveAsYCoCgDDS_RGBA_SNP(OutputBmpSplit, m_dirTarg & ".snp")
                        End If
                    Case "BMP (RGB).snp"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            SnappyCodec.SaveAsBMP_RGB_SNP(OutputBmp, m_dirTarg & ".snp")
                        Else
                            SnappyCodec.SaveAsBMP_RGB_SNP(OutputBmpSplit, m_dirTarg & ".snp")
                        End If
                    Case "BMP (RGBA).snp"
                        If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                            SnappyCodec.SaveAsBMP_RGBA_SNP(OutputBmp, m_dirTarg & ".snp")
                        Else
                            SnappyCodec.SaveAsBMP_RGBA_SNP(OutputBmpSplit, m_dirTarg & ".snp")
                        End If
                    Case "DPX 8bit (RGB)"
                        ' A DPX write that fails counts the file as not converted, as for the other
                        ' formats.
                        Try
                            If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                                ' The DPX cases pass the bit depth named in the format and True
                                ' for the RGBA variants.
                                SaveAsDpx(OutputBmp, m_dirTarg & ".dpx", 8, False)
                            Else
                                SaveAsDpx(OutputBmpSplit, m_dirTarg & ".dpx", 8, False)
                            End If

                        Catch ex As Exception
                            Return False
                        End Try
                    Case "DPX 10bit (RGB)"
                        Try
                            If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then

                                SaveAsDpx(OutputBmp, m_dirTarg & ".dpx", 10, False)
                            Else

                                SaveAsDpx(OutputBmpSplit, m_dirTarg & ".dpx", 10, False)
                            End If

                        Catch ex As Exception
                            Return False
                        End Try
                    Case "DPX 12bit (RGB)"
                        Try
                            If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                                SaveAsDpx(OutputBmp, m_dirTarg & ".dpx", 12, False)
                            Else
                                SaveAsDpx(OutputBmpSplit, m_dirTarg & ".dpx", 12, False)
                            End If

                        Catch ex As Exception
                            Return False
                        End Try
                    Case "DPX 8bit (RGBA)"
                        Try
                            If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                                SaveAsDpx(OutputBmp, m_dirTarg & ".dpx", 8, True)
                            Else

                                SaveAsDpx(OutputBmpSplit, m_dirTarg & ".dpx", 8, True)
                            End If

                        Catch ex As Exception
                            Return False
                        End Try
                    Case "DPX 10bit (RGBA)"
                        Try
                            If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                                SaveAsDpx(OutputBmp, m_dirTarg & ".dpx", 10, True)
                            Else
                                SaveAsDpx(OutputBmpSplit, m_dirTarg & ".dpx", 10, True)
                            End If

                        Catch ex As Exception
                            Return False
                        End Try
                    Case "DPX 12bit (RGBA)"
                        Try
                            If splitAlphaLeftRight = False And splitAlphaTopBottom = False Then
                                SaveAsDpx(OutputBmp, m_dirTarg & ".dpx", 12, True)
                            Else

                                SaveAsDpx(OutputBmpSplit, m_dirTarg & ".dpx", 12, True)
                            End If

                        Catch ex As Exception
                            Return False
                        End Try
                    Case Else
                        ' A format name with no save case writes nothing. Without overwrite, the
                        ' 1x1 file written earlier stays on disc.
                        Return False

                End Select
            Catch ex As Exception
                ' A save that fails (the target cannot be written, the disc is full) counts the file as
                ' not converted.
                Return False
            End Try
        End SyncLock

        ' True means the file was saved.
        Return True
    End Function

    ''' <summary>
    ''' Shared, so one lock covers every Main instance and every thread running this method; m_sync
    ''' guards only the copy of the settings.
    ''' </summary>
    Private Shared ReadOnly m_discLock As New Object

End Class
