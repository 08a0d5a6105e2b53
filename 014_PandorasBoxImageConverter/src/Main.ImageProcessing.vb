Imports System.IO
Imports BitmapProcessing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Partial Public Class Main
    Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Returns at once when no input image is loaded. m_outputImg is cleared before the format check,
  ''' so a format name found in neither list leaves it Nothing, and the alpha, split and repaint
  ''' steps are all skipped.
  ''' </summary>
  Private Sub ProcessBitmap(updateUI As Boolean)
    If Me.m_inputImg Is Nothing Then
      Exit Sub
    End If

    ' Drops the reference to the previous output and forces a collection, so the old bitmap's
    ' memory can be reclaimed before a new one of similar size is allocated.
    m_outputImg = Nothing
    GC.Collect()
    GC.WaitForPendingFinalizers()

    Dim targetFormat As PixelFormat
    targetFormat = PixelFormat.Undefined

    ' Formats without an alpha channel render into 24bpp RGB. The two name lists do not overlap,
    ' so the order of the two tests does not matter.
    If cmbFormat.Text.Equals("BMP 24bit", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("PNG 24bit", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DDS (RGB)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DDS (YCoCg)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DDS (RGB).snp", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("BMP (RGB).snp", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("TIFF(LZW)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("TIFF 24bit", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DPX 8bit (RGB)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DPX 10bit (RGB)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DPX 12bit (RGB)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("JPEG(HQ)", StringComparison.OrdinalIgnoreCase) = True Then
      targetFormat = PixelFormat.Format24bppRgb
    End If

	' Formats that keep transparency render into 32bpp ARGB.
	If cmbFormat.Text.Equals("BMP 32bit", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("PNG 32bit", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DDS (RGBA)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DDS (RGBA).snp", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("BMP (RGBA).snp", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DPX 8bit (RGBA)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DPX 10bit (RGBA)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("DPX 12bit (RGBA)", StringComparison.OrdinalIgnoreCase) = True Or _
        cmbFormat.Text.Equals("TIFF 32bit", StringComparison.OrdinalIgnoreCase) = True Then
      targetFormat = PixelFormat.Format32bppArgb
    End If

    If targetFormat <> PixelFormat.Undefined Then

      Dim m_interpolationmode As InterpolationMode
      Dim m_smoothingmode As SmoothingMode

      m_interpolationmode = Drawing2D.InterpolationMode.Default
      m_smoothingmode = Drawing2D.SmoothingMode.Default

      ' Combo texts are matched case-sensitively against the enum names. Any other text, including
      ' an empty one, falls back to Default.
      Select Case (cmbScaling.Text)
        Case "Bilinear"
          m_interpolationmode = Drawing2D.InterpolationMode.Bilinear
        Case "Bicubic"
          m_interpolationmode = Drawing2D.InterpolationMode.Bicubic
        Case "High"
          m_interpolationmode = Drawing2D.InterpolationMode.High
        Case "HighQualityBicubic"
          m_interpolationmode = Drawing2D.InterpolationMode.HighQualityBicubic
        Case "HighQualityBilinear"
          m_interpolationmode = Drawing2D.InterpolationMode.HighQualityBilinear
        Case "Low"
          m_interpolationmode = Drawing2D.InterpolationMode.Low
        Case "NearestNeighbor"
          m_interpolationmode = Drawing2D.InterpolationMode.NearestNeighbor
        Case Else
          m_interpolationmode = Drawing2D.InterpolationMode.Default
      End Select


    Select Case (cmbsmoothing.Text)
        Case "AntiAlias"
          m_smoothingmode = Drawing2D.SmoothingMode.AntiAlias
        Case "HighQuality"
          m_smoothingmode = Drawing2D.SmoothingMode.HighQuality
        Case "HighSpeed"
          m_smoothingmode = Drawing2D.SmoothingMode.HighSpeed
        Case Else
          m_smoothingmode = Drawing2D.SmoothingMode.Default
      End Select


      ' Fit letterboxes into width×height, Match keeps the aspect ratio and shrinks one side, and
      ' neither stretches to the exact size. When Fit and Match are both checked, Match runs after
      ' Fit and replaces its bitmap.
      If Me.cbxResize.Checked Then
        If Me.cbxFit.Checked Then
          Me.m_outputImg = New Bitmap(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), targetFormat)
          If Me.m_outputImg Is Nothing Then
            Exit Sub
          End If
          ' Aspect is height divided by width. With a 1920x1080 input (0.5625) and a 1000x1000
          ' output (1.0), the input is wider, so the next branch applies.
          Dim imageAspectInput As Double = Me.m_inputImg.Height / Me.m_inputImg.Width
          Dim imageAspectOutput As Double = Me.m_outputImg.Height / Me.m_outputImg.Width
          Dim imgSize As New Size(Me.m_outputImg.Width, Me.m_outputImg.Height)
          Dim imgPosition As New Point(0, 0)

          ' Wider input: the full output width is used and the image is centred vertically. In the
          ' example, height = 1000×0.5625 = 562.5, which rounds to 562 on conversion to Integer,
          ' and Y = (1000−562)/2 = 219.
          If imageAspectInput < imageAspectOutput Then
            Dim targetImgHeight As Integer = Me.m_outputImg.Width * imageAspectInput
            imgSize = New Size(Me.m_outputImg.Width, targetImgHeight)
            Dim imgPosY As Integer = (Me.m_outputImg.Height - targetImgHeight) / 2.0
            imgPosition = New Point(0, imgPosY)
          End If

          ' Taller input: the full height is used and the image is centred horizontally. A
          ' 1080x1920 input in 1000x1000 gives width 562 at X = 219. With equal aspects neither
          ' branch runs, and the image fills the whole output at 0,0.
          If imageAspectInput > imageAspectOutput Then
            Dim aspectReverse As Double = Me.m_inputImg.Width / Me.m_inputImg.Height
            Dim targetImgWidth As Integer = Me.m_outputImg.Height * aspectReverse
            imgSize = New Size(targetImgWidth, Me.m_outputImg.Height)
            Dim imgPosX As Integer = (Me.m_outputImg.Width - targetImgWidth) / 2.0
            imgPosition = New Point(imgPosX, 0)
          End If

          Using g As Graphics = Graphics.FromImage(Me.m_outputImg)
            ' Without the background option, the bars around the drawn image keep whatever the new
            ' bitmap starts with.
            If cbxBG.Checked Then
              g.Clear(btnBG.BackColor)
            End If

            g.InterpolationMode = m_interpolationmode
            g.SmoothingMode = m_smoothingmode
            g.DrawImage(Me.m_inputImg, imgPosition.X, imgPosition.Y, imgSize.Width, imgSize.Height)
          End Using
        End If
        ' The size label is cleared here and filled only by the Match branch.
        lbloutput.Text = ""
        If cbxMatch.Checked Then
          ' Computes the height that keeps the aspect at the target width, and the width that
          ' keeps it at the target height. For 1920x1080 into 1000x1000, height = 1080×(1000/1920)
          ' ≈ 562 and width = 1920×(1000/1080) ≈ 1778.
          Dim targetHalfScaleFactor As Double = Convert.ToDouble(numWidth.Value / Me.m_inputImg.Width)
          Dim targetHalfcompHeight As Integer = Me.m_inputImg.Height * targetHalfScaleFactor
          Dim targetHalfScaleFactor1 As Double = Convert.ToDouble(numHeight.Value / Me.m_inputImg.Height)
          Dim targetHalfcompWidth As Integer = Me.m_inputImg.Width * targetHalfScaleFactor1
          ' The side that overshoots its limit, while the other fits, is clamped. In the example,
          ' width 1778 exceeds 1000 while 562 fits, so the result is 1000x562.
          If targetHalfcompHeight > numHeight.Value And targetHalfcompWidth < numWidth.Value Then
            targetHalfcompHeight = numHeight.Value
          End If
          If targetHalfcompWidth > numWidth.Value And targetHalfcompHeight < numHeight.Value Then
            targetHalfcompWidth = numWidth.Value
          End If

          lbloutput.Text = targetHalfcompWidth & "x" & targetHalfcompHeight
          ' The bitmap is created at exactly the computed size and drawn from 0,0, so no bars
          ' appear.
          Me.m_outputImg = New Bitmap(targetHalfcompWidth, targetHalfcompHeight, targetFormat)
          If Me.m_outputImg Is Nothing Then
            Exit Sub
          End If
          Using g As Graphics = Graphics.FromImage(Me.m_outputImg)
            If cbxBG.Checked Then
              g.Clear(btnBG.BackColor)
            End If

            g.InterpolationMode = m_interpolationmode
            g.SmoothingMode = m_smoothingmode
            g.DrawImage(Me.m_inputImg, 0, 0, targetHalfcompWidth, targetHalfcompHeight)
          End Using
        End If
        ' Plain resize: the input is stretched to the exact width and height, ignoring aspect.
        If Me.cbxMatch.Checked = False And Me.cbxFit.Checked = False Then
          Me.m_outputImg = New Bitmap(Convert.ToInt32(numWidth.Value), Convert.ToInt32(numHeight.Value), targetFormat)

          If Me.m_outputImg Is Nothing Then
            Exit Sub
          End If
          Using g As Graphics = Graphics.FromImage(Me.m_outputImg)
            If cbxBG.Checked Then
              g.Clear(btnBG.BackColor)
            End If

            g.InterpolationMode = m_interpolationmode
            g.SmoothingMode = m_smoothingmode
            g.DrawImage(Me.m_inputImg, 0.0F, 0.0F, numWidth.Value, numHeight.Value)
          End Using
        End If
      Else
      ' No resize: same dimensions, so only the pixel format changes, plus an optional flatten
      ' onto the background colour.
      Me.m_outputImg = New Bitmap(Me.m_inputImg.Width, Me.m_inputImg.Height, targetFormat)

        If Me.m_outputImg Is Nothing Then
          Exit Sub
        End If

        Using g As Graphics = Graphics.FromImage(Me.m_outputImg)
          If cbxBG.Checked Then
            g.Clear(btnBG.BackColor)
          End If

          g.InterpolationMode = m_interpolationmode
            g.SmoothingMode = m_smoothingmode
            g.DrawImage(Me.m_inputImg, 0, 0, Me.m_inputImg.Width, Me.m_inputImg.Height)
        End Using

      End If
      
      ' Replaces each pixel with an opaque gray whose level is its alpha, which turns the output
      ' into an alpha mask. x1 counts rows up to the height and y1 counts columns up to the width,
      ' and they are passed as (y1, x1).
      If exportAlpha = True Then
            Dim r As FastBitmap = New FastBitmap(m_outputImg)
            ' Pixel reads and writes happen between LockImage and UnlockImage.
            r.LockImage()
            Dim Color As Color
            For x1 As Integer = 0 To m_outputImg.Height - 1
                For y1 As Integer = 0 To m_outputImg.Width - 1
                    Color = r.GetPixel(y1, x1)
                    r.SetPixel(y1, x1, System.Drawing.Color.FromArgb(255, Color.A, Color.A, Color.A))
                Next
            Next
            r.UnlockImage()

        End If

        ' Composite at the same size. The colour image is first squeezed into the top half, then
        ' m_outputImg itself is converted in place to gray alpha and squeezed into the bottom
        ' half. The colour draw must come first because the conversion overwrites m_outputImg,
        ' which stays gray afterwards. At a height of 562, each half is 281 rows.
        If splitAlphaTopBottom = True And splitAlphaDoubleRes = False Then
            m_outputAlphaCompImg = Nothing
            m_outputAlphaCompImg = New Bitmap(m_outputImg.Width, m_outputImg.Height)
            Using g As Graphics = Graphics.FromImage(m_outputAlphaCompImg)
                g.DrawImage(m_outputImg, 0, 0, m_outputImg.Width, m_outputImg.Height \ 2)

                Dim r As FastBitmap = New FastBitmap(m_outputImg)
                r.LockImage()
                Dim Color As Color
                For x1 As Integer = 0 To m_outputImg.Height - 1
                    For y1 As Integer = 0 To m_outputImg.Width - 1
                        Color = r.GetPixel(y1, x1)
                        r.SetPixel(y1, x1, System.Drawing.Color.FromArgb(255, Color.A, Color.A, Color.A))
                    Next
                Next
                r.UnlockImage()

                g.DrawImage(m_outputImg, 0, m_outputImg.Height \ 2, m_outputImg.Width, m_outputImg.Height \ 2)
            End Using
        End If

        ' Double-height composite: colour at full size on top, and the in-place gray alpha at full
        ' size below, starting at y = Height.
        If splitAlphaTopBottom = True And splitAlphaDoubleRes = True Then
            m_outputAlphaCompImg = Nothing
            m_outputAlphaCompImg = New Bitmap(m_outputImg.Width, 2 * m_outputImg.Height)
            Using g As Graphics = Graphics.FromImage(m_outputAlphaCompImg)
                g.DrawImage(m_outputImg, 0, 0, m_outputImg.Width, m_outputImg.Height)
                Dim r As FastBitmap = New FastBitmap(m_outputImg)
                r.LockImage()
                Dim Color As Color
                For x1 As Integer = 0 To m_outputImg.Height - 1
                    For y1 As Integer = 0 To m_outputImg.Width - 1
                        Color = r.GetPixel(y1, x1)
                        r.SetPixel(y1, x1, System.Drawing.Color.FromArgb(255, Color.A, Color.A, Color.A))
                    Next
                Next
                r.UnlockImage()
                g.DrawImage(m_outputImg, 0, m_outputImg.Height, m_outputImg.Width, m_outputImg.Height)
            End Using
        End If

        ' Same sequence as top/bottom, but with widths halved: colour on the left, alpha on the
        ' right.
        If splitAlphaLeftRight = True And splitAlphaDoubleRes = False Then
            m_outputAlphaCompImg = Nothing
            m_outputAlphaCompImg = New Bitmap(m_outputImg.Width, m_outputImg.Height)
            Using g As Graphics = Graphics.FromImage(m_outputAlphaCompImg)
                g.DrawImage(m_outputImg, 0, 0, m_outputImg.Width \ 2, m_outputImg.Height)

                Dim r As FastBitmap = New FastBitmap(m_outputImg)
                r.LockImage()
                Dim Color As Color
                For x1 As Integer = 0 To m_outputImg.Height - 1
                    For y1 As Integer = 0 To m_outputImg.Width - 1
                        Color = r.GetPixel(y1, x1)
                        r.SetPixel(y1, x1, System.Drawing.Color.FromArgb(255, Color.A, Color.A, Color.A))
                    Next
                Next
                r.UnlockImage()

                g.DrawImage(m_outputImg, m_outputImg.Width \ 2, 0, m_outputImg.Width \ 2, m_outputImg.Height)
            End Using
        End If

        ' Double-width composite: colour at x = 0, and the gray alpha at x = Width, both at full
        ' size.
        If splitAlphaLeftRight = True And splitAlphaDoubleRes = True Then
            m_outputAlphaCompImg = Nothing
            m_outputAlphaCompImg = New Bitmap(2 * m_outputImg.Width, m_outputImg.Height)
            Using g As Graphics = Graphics.FromImage(m_outputAlphaCompImg)
                g.DrawImage(m_outputImg, 0, 0, m_outputImg.Width, m_outputImg.Height)
                Dim r As FastBitmap = New FastBitmap(m_outputImg)
                r.LockImage()
                Dim Color As Color
                For x1 As Integer = 0 To m_outputImg.Height - 1
                    For y1 As Integer = 0 To m_outputImg.Width - 1
                        Color = r.GetPixel(y1, x1)
                        r.SetPixel(y1, x1, System.Drawing.Color.FromArgb(255, Color.A, Color.A, Color.A))
                    Next
                Next
                r.UnlockImage()
                g.DrawImage(m_outputImg, m_outputImg.Width, 0, m_outputImg.Width, m_outputImg.Height)
            End Using
        End If

      ' Invalidate only queues a repaint of the output panel. Batch callers can pass False to skip
      ' it.
      If updateUI Then
        Me.PanelOutput.Invalidate()
      End If

      ' Collects again so the temporary locked-bitmap objects and replaced images are released
      ' promptly.
      GC.Collect()
      GC.WaitForPendingFinalizers()

    End If


  End Sub

''' <summary>
''' Runs crunch.exe from the application's startup folder. "DDS (RGBA)" and any unknown name map to
''' DXT5, and "DDS (RGB)" maps to DXT1. Mipmaps are disabled, and both quality values are passed
''' through as text.
''' </summary>
Private Sub ProcessFileToDDS(FileName As String, TargetFileName As String, rescale As Boolean, width As Integer, height As Integer, iDXTQuality As String, iQuality As Integer, outformat As String)
    Select Case (outformat)
        Case "DDS (RGBA)"
            outformat = "/DXT5"
        Case "DDS (RGB)"
            outformat = "/DXT1"
        Case Else
            outformat = "/DXT5"
    End Select

    Dim applicationPath As String = Application.StartupPath

    GC.Collect()
    GC.WaitForPendingFinalizers()
    Dim myProcess As New Process


    Dim arguments As String = ""

    ' Only with rescale set does the tool get a target size. Otherwise it keeps the source
    ' dimensions.
    If rescale = True Then
        arguments = " " & outformat & " /mipMode none /fileformat dds" & " /out " & Chr(34) & TargetFileName & Chr(34) & " /dxtQuality " & iDXTQuality & " /quality " & iQuality & " /rescale " & width & " " & height
    Else

        arguments = " " & outformat & " /mipMode none /fileformat dds" & " /out " & Chr(34) & TargetFileName & Chr(34) & " /dxtQuality " & iDXTQuality & " /quality " & iQuality
    End If

    ' Both file paths are wrapped in Chr(34) quotes so paths with spaces stay single arguments.
    ' The option string begins with a space so it follows the quoted input path.
    Dim myProcessStartInfo As ProcessStartInfo = New ProcessStartInfo(applicationPath & "\" & "crunch.exe", "-file " & Chr(34) & FileName & Chr(34) & arguments)
    ' Shell execution has to be off for standard output to be redirectable. CreateNoWindow hides
    ' the console.
    myProcessStartInfo.UseShellExecute = False
    myProcessStartInfo.RedirectStandardOutput = True
    myProcessStartInfo.CreateNoWindow = True

    myProcess.StartInfo = myProcessStartInfo

    myProcess.Start()

    ' Lets pending UI messages run once before the blocking read below.
    Application.DoEvents()

    ' ReadToEnd returns only when the tool closes its output, so this waits for the conversion to
    ' finish and keeps the pipe drained. The text is discarded and the exit code is not checked.
    Using myStreamReader As StreamReader = myProcess.StandardOutput
        myStreamReader.ReadToEnd()
    End Using
    ' Releases the process handle once the output stream has ended.
    myProcess.Dispose()


End Sub

End Class
