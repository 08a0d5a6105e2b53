' Loads an image file into the form's input bitmap by picking a decoder from the file extension,
' then reports size, bit depth and aspect in a label. It also paints the input and output bitmaps,
' scaled to fit and letterboxed, into two panels. LoadFirstImage sets m_inputImg, clears
' m_outputImg and invalidates both panels, so their Paint handlers redraw from those fields. Both
' Paint handlers check isSaving and isBatching first and show a status picture instead of the
' preview while either is set. When isXP is set, images wider or taller than 8192 px are rejected.
' A helper builds a 256-entry grayscale palette for 8-bit indexed bitmaps.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing.Drawing2D
Imports Sellaza.Wbocx
Imports Gma.System.MouseKeyboardActivityMonitoring.Controls
Imports System.Math

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Load First Image"

    ''' <summary>
    ''' An empty filename returns at once with nothing changed. When updateUi is True, the panels'
    ''' layout is suspended for the load and then resumed and invalidated on every exit path below.
    ''' A missing file clears the input image and txtFile.
    ''' </summary>
    Private Sub LoadFirstImage(filename As String, updateUi As Boolean)
        If filename = "" Then Exit Sub


        ' Default depth label used in the info text. The DDS and YDS branches set it to empty, so
        ' their info text shows no depth.
        Dim lbitdepth As String = "24bit RGB"

        If updateUi = True Then
            Me.PanelInput.SuspendLayout()
            Me.PanelOutput.SuspendLayout()
        End If

        If System.IO.File.Exists(filename) = True Then
            Try
                ' Both bitmaps are dropped and a collection is forced before decoding. This lets
                ' memory from a previous large image be reclaimed before the new one is allocated.
                ' It also means a later unsupported extension or decode error leaves no image
                ' loaded.
                m_inputImg = Nothing
                m_outputImg = Nothing

                GC.Collect()
                GC.WaitForPendingFinalizers()

                ' The extension is lowercased, so ".PNG" and ".png" take the same branch.
                Dim sext As String = Path.GetExtension(filename).ToLower
                Select Case sext.ToLower
                    Case Is = ".tga"
                        m_inputImg = TgaCodec.ConvertTga2Bmp(filename, lbitdepth)

                    Case Is = ".psd"
                        ' PSD is decoded by the GraphicsMill bitmap and converted to a GDI+
                        ' bitmap. The GraphicsMill object is then disposed.
                        Dim psdBitmap As New Aurigma.GraphicsMill.Bitmap
                        psdBitmap.Load(filename)
                        m_inputImg = psdBitmap.ToGdiplusBitmap
                        psdBitmap.Dispose()

                    ' ".j2k" and ".jp2" share the same decoder.
                    Case Is = ".j2k"
                        m_inputImg = J2kCodec.GetJ2K(filename)

                    Case Is = ".jp2"
                        m_inputImg = J2kCodec.GetJ2K(filename)

                    Case Is = ".dds"
                        LoadDDSFile(m_inputImg, filename)
                        lbitdepth = ""

                    Case Is = ".yds"
                        LoadYCoCgDDSFile(m_inputImg, filename)
                        lbitdepth = ""

                    Case Is = ".snp" 'Snappy
                        LoadSNPFile(m_inputImg, filename)

                    Case Is = ".bmp"

                        '32bit BMP

                        If CheckBMPFileFor32bit(filename) = True Then
                            ' A 32-bit BMP, which may carry alpha, goes to its own loader. Other
                            ' BMPs are decoded by GDI+.
                            LoadPBbmapFile(m_inputImg, filename)
                        Else
                            ' GDI+ needs the source stream open for as long as an image made by
                            ' Image.FromStream lives. Copying it into a new Bitmap detaches the
                            ' result, so the stream can be closed in Finally and the file is not
                            ' left locked, even if decoding throws.
                            Dim fs As New FileStream(filename, FileMode.Open, FileAccess.Read)
                            Try
                                Using srcImg As Image = Image.FromStream(fs)
                                    m_inputImg = New System.Drawing.Bitmap(srcImg)
                                End Using
                            Finally
                                fs.Close()
                            End Try
                            fs = Nothing
                        End If

                    Case Is = ".dpx"
                        LoadDpxFile(m_inputImg, filename)
                    Case Else

                        ' Only these extensions reach GDI+. Any other extension takes the Else
                        ' branch and the method exits without loading.
                        If sext.ToLower = ".gif" Or sext.ToLower = ".jpg" Or sext.ToLower = ".jpeg" Or sext.ToLower = ".tif" Or sext.ToLower = ".tiff" Or sext.ToLower = ".png" Then
                            Dim fs As New FileStream(filename, FileMode.Open, FileAccess.Read)
                            Try
                                Using srcImg As Image = Image.FromStream(fs)
                                    m_inputImg = New System.Drawing.Bitmap(srcImg)
                                End Using
                            Finally
                                fs.Close()
                            End Try
                        Else
                            ' This early exit skips the shared resume at the end of the method, so
                            ' it has to resume and invalidate the panels itself.
                            If updateUi = True Then
                                Me.PanelInput.ResumeLayout()
                                Me.PanelOutput.ResumeLayout()

                                Me.PanelInput.Invalidate()
                                Me.PanelOutput.Invalidate()
                            End If
                            Exit Sub
                        End If
                End Select

                ' On XP the image is accepted only if both sides are at most 8192. For example,
                ' 10000x5000 is rejected because its width is too large. A 1920x1080 TGA gives the
                ' text "1920x1080 24bit RGB Aspect: 1.778".
                If isXP = True Then
                    'WINXP
                    If m_inputImg.Width <= 8192 And m_inputImg.Height <= 8192 Then
                        m_InfoText = m_inputImg.Width & "x" & m_inputImg.Height & " " & lbitdepth & " Aspect: " & Format(m_inputImg.Width / m_inputImg.Height, "0.000")
                        Me.lblFileInfo.Text = m_InfoText
                    Else
                        Sellaza.Tools.Ui.MsgBox.Show("Image is larger than 8192 px in width or height." & vbCrLf & vbCrLf & "Imagesize: " & m_inputImg.Width & "x" & m_inputImg.Height & " px", "Imagesize exceeded!", MessageBoxButtons.OK, MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                        m_inputImg = Nothing
                        GC.Collect()
                        GC.WaitForPendingFinalizers()
                    End If
                Else
                    'WIN8,...
                    m_InfoText = m_inputImg.Width & "x" & m_inputImg.Height & " " & lbitdepth & " Aspect: " & Format(m_inputImg.Width / m_inputImg.Height, "0.000")
                    Me.lblFileInfo.Text = m_InfoText
                End If

            Catch ex As Exception

                ' The message is chosen by searching the full exception text for "cmyk", ignoring
                ' case.
                If ex.ToString.ToLower.Contains("cmyk") Then
                    Sellaza.Tools.Ui.MsgBox.Show("Error - could not open CMYK file.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                Else
                    Sellaza.Tools.Ui.MsgBox.Show("Error - could not open file.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                End If
            End Try
        Else
            m_inputImg = Nothing
            Me.txtFile.Text = ""
        End If

        If updateUi = True Then
            Me.PanelInput.ResumeLayout()
            Me.PanelOutput.ResumeLayout()

            Me.PanelInput.Invalidate()
            Me.PanelOutput.Invalidate()
        End If

    End Sub

#End Region


#Region "Check File for 32bit RGBA (alpha)"

    ''' <summary>
    ''' Reads the first 32 bytes and checks byte 28. In a BMP, that byte is the low byte of the
    ''' bits-per-pixel field (14-byte file header plus offset 14 in the info header). A value of 32
    ''' means 32 bits per pixel. If the file is shorter, the unread bytes stay zero and the result
    ''' is False. An open failure throws to the caller's Catch.
    ''' </summary>
    Private Function CheckBMPFileFor32bit(ByVal iFilename As String) As Boolean

        Dim fs As New FileStream(iFilename, FileMode.Open, FileAccess.Read)
        Dim data As Byte() = New Byte(32) {}
        fs.Read(data, 0, 32)

        If data(28) = 32 Then
            'return true if RGBA
            fs.Close()
            Return True
        Else
            'return false if RGB
            fs.Close()
            fs = Nothing
            Return False
        End If

    End Function

#End Region

#Region "PanelInput Paint"

    ''' <summary>
    ''' If isSaving or isBatching is set, a status picture fills the panel and nothing else is
    ''' drawn. Otherwise the background tile is drawn first and the input image is scaled to fit
    ''' inside it.
    ''' </summary>
    Private Sub PanelInput_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelInput.Paint

        e.Graphics.SmoothingMode = SmoothingMode.HighSpeed
        e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor

        If isSaving = True Then
            e.Graphics.DrawImage(My.Resources.Resources.Saving, 0, 0, PanelInput.Width, PanelInput.Height)
            Exit Sub
        End If

        If isBatching = True Then
            e.Graphics.DrawImage(My.Resources.Resources.Batching, 0, 0, PanelInput.Width, PanelInput.Height)
            Exit Sub
        End If

        e.Graphics.DrawImage(My.Resources.Resources.BG, 0, 0, PanelInput.Width, PanelInput.Height)

        If m_inputImg Is Nothing = False Then

            'WINXP
            If isXP = True And m_inputImg.Width > 8192 And m_inputImg.Height > 8192 Then
                ' On XP, an image larger than 8192 in both dimensions is not drawn.
                Exit Sub
            End If

            Dim w, h As Integer
            Dim iRatio As Double = PanelInput.Width / PanelInput.Height
            Dim pRatio As Double = m_inputImg.Width / m_inputImg.Height

            ' An image relatively wider than the panel is fitted to the width and centred
            ' vertically, with black bars above and below. Example: a 400x300 panel (ratio 1.333)
            ' and a 1600x900 image (ratio 1.778) give w=400 and h=225. The image is drawn at
            ' y=37.5, leaving bars 37.5 px high.
            If pRatio > iRatio Then
                'oben
                w = PanelInput.Width
                h = w / pRatio
                e.Graphics.FillRectangle(Brushes.Black, 0, 0, PanelOutput.Width, CSng(PanelOutput.Height / 2 - h / 2))
                e.Graphics.FillRectangle(Brushes.Black, 0, CSng(PanelOutput.Height / 2 + h / 2 - 1), PanelOutput.Width, CSng(PanelOutput.Height / 2 - h / 2 + 1))

                e.Graphics.DrawImage(Me.m_inputImg, 0, CSng(PanelInput.Height / 2 - h / 2), w, h)
                e.Graphics.DrawRectangle(Pens.RoyalBlue, 0, CSng(PanelOutput.Height / 2 - h / 2), w - 3, h - 1)

            ElseIf pRatio < iRatio Then
                'links
                h = PanelInput.Height
                ' A taller image is fitted to the height instead. Example: a 400x300 panel and a
                ' 600x900 image (ratio 0.667) give h=300 and w=200, drawn at x=100 with side bars
                ' 100 px wide. Assigning to an Integer rounds the product.
                w = h * pRatio
                e.Graphics.FillRectangle(Brushes.Black, 0, 0, CSng(PanelOutput.Width / 2 - w / 2 + 1), PanelOutput.Height)
                e.Graphics.FillRectangle(Brushes.Black, CSng(PanelOutput.Width / 2 + w / 2), 0, CSng(PanelOutput.Width / 2 - w / 2), PanelOutput.Height)

                e.Graphics.DrawImage(Me.m_inputImg, CSng(PanelInput.Width / 2 - w / 2), 0, w, h)
                e.Graphics.DrawRectangle(Pens.RoyalBlue, CSng(PanelOutput.Width / 2 - w / 2), 0, w - 1, h - 3)

            ElseIf pRatio = iRatio Then
                ' When the ratios are equal, the image fills the whole panel with no bars or
                ' border.
                h = PanelInput.Height
                w = PanelInput.Width
                e.Graphics.DrawImage(Me.m_inputImg, 0, 0, w, h)
            End If

        End If

    End Sub

#End Region

#Region "PanelOutput Paint"

    ''' <summary>
    ''' Follows the same steps as the input panel but draws m_outputImg. The panel ratio is taken
    ''' from PanelInput's size.
    ''' </summary>
    Private Sub PanelOutput_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelOutput.Paint

        e.Graphics.SmoothingMode = SmoothingMode.HighSpeed
        e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor

        If isSaving = True Then
            e.Graphics.DrawImage(My.Resources.Resources.Saving, 0, 0, PanelInput.Width, PanelInput.Height)
            Exit Sub
        End If

        If isBatching = True Then
            e.Graphics.DrawImage(My.Resources.Resources.Batching, 0, 0, PanelInput.Width, PanelInput.Height)
            Exit Sub
        End If


        e.Graphics.DrawImage(My.Resources.Resources.BG, 0, 0, PanelInput.Width, PanelInput.Height)
        ' Clear paints the whole surface, so a checked cbxBG replaces the background tile with
        ' btnBG's colour.
        If cbxBG.Checked = True Then e.Graphics.Clear(btnBG.BackColor)

        If m_outputImg Is Nothing = False Then

            'WINXP
            If isXP = True AndAlso m_inputImg Is Nothing = False AndAlso m_inputImg.Width > 8192 AndAlso m_inputImg.Height > 8192 Then
                ' On XP the skip is based on the input image's size, and AndAlso avoids reading it
                ' when it is Nothing.
                Exit Sub
            End If

            Dim w, h As Integer

            Dim iRatio As Double = PanelInput.Width / PanelInput.Height
            Dim pRatio As Double = m_outputImg.Width / m_outputImg.Height

            If pRatio > iRatio Then
                'oben
                w = PanelOutput.Width
                h = w / pRatio
                e.Graphics.FillRectangle(Brushes.Black, 0, 0, PanelOutput.Width, CSng(PanelOutput.Height / 2 - h / 2))
                e.Graphics.FillRectangle(Brushes.Black, 0, CSng(PanelOutput.Height / 2 + h / 2 - 1), PanelOutput.Width, CSng(PanelOutput.Height / 2 - h / 2 + 1))

                e.Graphics.DrawImage(Me.m_outputImg, 0, CSng(PanelOutput.Height / 2 - h / 2), w, h)
                e.Graphics.DrawRectangle(Pens.RoyalBlue, 0, CSng(PanelOutput.Height / 2 - h / 2), w - 3, h - 1)

            ElseIf pRatio < iRatio Then
                'links
                h = PanelOutput.Height
                w = h * pRatio
                e.Graphics.FillRectangle(Brushes.Black, 0, 0, CSng(PanelOutput.Width / 2 - w / 2 + 1), PanelOutput.Height)
                e.Graphics.FillRectangle(Brushes.Black, CSng(PanelOutput.Width / 2 + w / 2), 0, CSng(PanelOutput.Width / 2 - w / 2), PanelOutput.Height)

                e.Graphics.DrawImage(Me.m_outputImg, CSng(PanelOutput.Width / 2 - w / 2), 0, w, h)
                e.Graphics.DrawRectangle(Pens.RoyalBlue, CSng(PanelOutput.Width / 2 - w / 2), 0, w - 1, h - 3)

            ElseIf pRatio = iRatio Then
                h = PanelInput.Height
                w = PanelInput.Width
                e.Graphics.DrawImage(Me.m_outputImg, 0, 0, w, h)
            End If

        End If

    End Sub

#End Region

#Region "Grayscale Palette"

    ''' <summary>
    ''' ColorPalette has no public constructor, so one is taken from a 1x1 8bpp indexed bitmap,
    ''' which is disposed right away. Entry i is set to gray level i, so index 0 is black and 255 is
    ''' white.
    ''' </summary>
    Private Function GetGrayScalePalette() As Imaging.ColorPalette
        Dim bmp As New Bitmap(1, 1, Imaging.PixelFormat.Format8bppIndexed)
        Dim imgPalette As Imaging.ColorPalette = bmp.Palette
        bmp.Dispose()
        Dim colors() As Color = imgPalette.Entries

        Dim i As Integer
        For i = 0 To 255
            colors(i) = Color.FromArgb(i, i, i)
        Next

        Return imgPalette
    End Function

#End Region


End Class
