' Splits one frame of an image sequence into per-screen pieces for batch output. The input is
' decoded into a bitmap by its file extension. Then, for each OutputScreen in ScreenCollection, a
' region at the screen's location and size is copied out, wrapping around the input edges,
' optionally scaled to the screen's resize dimensions, and saved in the format named by the format
' text. Shared settings are read under m_sync into locals before any work starts. True means the
' screen loop finished, even when screens were skipped because their files existed or could not be
' written.
Imports System.IO

Imports BitmapProcessing

Partial Public Class Main
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' generating  screen  image from Imageseq
    '''  for batch processing
    ''' </summary>
    ''' <param name="filename">input imageseq (1st frame)</param>
    ''' <returns></returns>
    Public Function ProcessBitmapBatchFromImageSeq(ByVal filename As String) As Boolean
        ' Snapshot locals for shared settings; every later step reads these rather than the
        ' fields.
        Dim t_TargetPath As String
        Dim t_OverWrite As Boolean
        Dim t_InMultiBatchMode As Boolean

        Dim t_cmbFormatText As String

        Dim t_OSisXP As Boolean

        ' Reading under m_sync makes the target folder, overwrite flag and batch mode come from
        ' one consistent moment, even if another thread changes them during the run.
        SyncLock (m_sync)
            t_TargetPath = TargetOutputFolder
            t_OverWrite = OverwriteFilesOnBatch
            t_InMultiBatchMode = InMultiBatchMode
        End SyncLock

        ' In multi-batch mode, a .tmp marker named after the input is written to the target folder
        ' root before any work. Example: frame_0007.tga gives <target>/frame_0007.tmp. While that
        ' marker exists, later calls for the same name return False at once.
        If t_InMultiBatchMode Then
            Dim t_outputfile As String = t_TargetPath + "/" + Path.GetFileNameWithoutExtension(filename) + ".tmp"
            If File.Exists(t_outputfile) Then
                discbusy = False
                Return False ' no overwrite for whole batch!
            End If

            ' A failed marker write, such as an unwritable folder or a full disk, ends the call
            ' with False before the image is loaded.
            Try
                Dim vTmp As Bitmap = New Bitmap(1, 1)
                vTmp.Save(t_outputfile)
            Catch ex As System.Exception
                discbusy = False
                Return False
            End Try
        End If

        ' Second snapshot: the output format name and the OS flag used by the size check.
        SyncLock (m_sync)
            t_cmbFormatText = Me.t_cmbFormatText
            t_OSisXP = Me.t_OSisXP
        End SyncLock

        ' A Nothing filename is rejected only here, after the batch marker step.
        If filename Is Nothing Then
            discbusy = False
            Return False
        End If

        ' Forcing a collection before decoding lets large bitmaps from earlier frames be released,
        ' so the new frame has room.
        GC.Collect()
        GC.WaitForPendingFinalizers()

        Dim origbitmap As Bitmap = Nothing

        Dim tgaInfo As String = ""

        Try
            ' Only the lowercased extension picks the decoder; for .bmp, the file is also checked
            ' for 32-bit content.
            Dim vExt As String = Path.GetExtension(filename).ToLower

            Select Case vExt.ToLower 'case for normal bitmap support
                Case ".tga"

                    Try
                        ' The TGA decoder's result is copied into a new GDI+ Bitmap; any decode
                        ' failure returns False.
                        origbitmap = New Bitmap(TgaCodec.ConvertTga2Bmp(filename, tgaInfo))
                    Catch ex As Exception
                        Return False
                    End Try

                Case ".psd"

                    Try
                        ' PSD files are opened with the imaging library and converted to a GDI+
                        ' bitmap copy.
                        Dim tmp32bitbmp As New Aurigma.GraphicsMill.Bitmap(filename)
                        origbitmap = New Bitmap(tmp32bitbmp.ToGdiplusBitmap)
                    Catch ex As Exception
                        Return False
                    End Try

                ' .jp2 and .j2k share the same J2kCodec.GetJ2K loader.
                Case ".jp2"
                    Try
                        origbitmap = J2kCodec.GetJ2K(filename)
                    Catch ex As Exception
                        Return False
                    End Try

                Case ".j2k"
                    Try
                        origbitmap = J2kCodec.GetJ2K(filename)
                    Catch ex As Exception
                        Return False
                    End Try

                Case ".dds"
                    Try
                        LoadDDSFile(origbitmap, filename)
                    Catch ex As Exception
                        Return False
                    End Try

                Case ".snp"
                    Try
                        LoadSNPFile(origbitmap, filename)
                    Catch ex As Exception
                        Return False
                    End Try

                Case ".bmp"

                    ' 32-bit BMP files go through LoadPBbmapFile; all others are read by GDI+ from
                    ' a stream.
                    If CheckBMPFileFor32bit(filename) = True Then

                        LoadPBbmapFile(origbitmap, filename)
                    Else
                        ' The image is copied into a new Bitmap because GDI+ needs its source
                        ' stream for the image's lifetime; the copy lets both the stream and the
                        ' file close here.
                        Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read), img As System.Drawing.Image = System.Drawing.Image.FromStream(fs)
                            origbitmap = New Bitmap(img)
                        End Using
                    End If

                Case Else


                    ' Only these plain GDI+ formats are accepted; any other extension ends the
                    ' call with False.
                    If vExt.ToLower = ".gif" Or vExt.ToLower = ".jpg" Or vExt.ToLower = ".jpeg" Or vExt.ToLower = ".tif" Or vExt.ToLower = ".tiff" Or vExt.ToLower = ".png" Then
                        Try
                            Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read), img As System.Drawing.Image = System.Drawing.Image.FromStream(fs)
                                origbitmap = New Bitmap(img)
                            End Using

                        Catch ex As System.Exception
                            Return False
                        End Try

                    Else
                        discbusy = False
                        Return False  'no valid filetype -> exit
                    End If

            End Select
        Catch

            ' Catches failures not handled inside a case, such as the .bmp path, which has no
            ' inner Try.
            discbusy = False
            Return False
        End Try

        'checking 8k x 8k size for imported image proportions (WinXP strech problem)
        If t_OSisXP = True And origbitmap.Width > 8192 And origbitmap.Height > 8192 Then
            ' Rejection needs both sides above 8192: on XP, 10000 x 9000 is dropped, while 10000 x
            ' 4000 is kept. The reference is cleared and collected before returning.
            origbitmap = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()

            discbusy = False
            Return False
        End If

        ' The input dimensions are the wrap modulus for every screen below.
        Dim inputwidth As Integer = origbitmap.Width
        Dim inputheight As Integer = origbitmap.Height

        ' The input stays locked across all screens; it is unlocked once after the loop, or in the
        ' save-failure path.
        Dim bmpdata_input As New FastBitmap(origbitmap)

        bmpdata_input.LockImage()

        ' Each screen yields one output file. A screen whose file cannot be prepared is skipped
        ' with Continue For, and the other screens still run.
        For Each screen As OutputScreen In ScreenCollection

            Dim t_extension As String = ""

            ' Format names map to extensions here. The same names also select the piece's pixel
            ' format, the resized bitmap's pixel format and the save routine in three later Select
            ' blocks, so a new format must be added to all four. All .snp names give .snp,
            ' whatever their DDS or BMP base.
            Select Case t_cmbFormatText
                Case "BMP 24bit"
                    t_extension = ".bmp"
                Case "BMP 32bit"
                    t_extension = ".bmp"
                Case "PNG 32bit"
                    t_extension = ".png"
                Case "PNG 24bit"
                    t_extension = ".png"
                Case "JPEG(HQ)"
                    t_extension = ".jpg"
                Case "DDS (RGB)"
                    t_extension = ".dds"
                Case "DDS (RGBA)"
                    t_extension = ".dds"
                Case "DDS (RGB).snp"
                    t_extension = ".snp"
                Case "DDS (RGBA).snp"
                    t_extension = ".snp"
                Case "BMP 24bit.snp"
                    t_extension = ".snp"
                Case "BMP 32bit.snp"
                    t_extension = ".snp"
            End Select

            ' Example: input frame_0001.tga, screen Left and PNG 24bit give
            ' <target>/Left/Output_frame_0001, with .png added when saving.
            Dim t_outputfile As String = t_TargetPath + "/" + screen.Name + "/Output_" + Path.GetFileNameWithoutExtension(filename)

            'file exists check, if no overwrite is pending
            If t_OverWrite = True Then
                ' With overwrite on, an existing output is deleted first; if deletion fails, only
                ' this screen is skipped.
                If File.Exists(t_outputfile + t_extension) Then
                    Try
                        File.Delete(t_outputfile + t_extension)
                    Catch ex As Exception
                        discbusy = False
                        Continue For
                    End Try
                End If
            Else

                ' With overwrite off, an existing output leaves this screen untouched and moves to
                ' the next one.
                If File.Exists(t_outputfile + t_extension) Then
                    discbusy = False
                    Continue For
                Else
                    'check the possibility of file writing or disk full errors
                    Using vTmp As Bitmap = New Bitmap(1, 1)
                        Try
                            ' Saving a 1x1 bitmap at the final path checks that the file can be
                            ' created. The real save later writes over this same path, since every
                            ' save routine uses the extension chosen above.
                            vTmp.Save(t_outputfile + t_extension)
                        Catch ex As System.Exception
                            discbusy = False
                            Continue For
                        End Try
                    End Using
                End If
            End If

            ' ###
            Dim newbitmap As Bitmap = Nothing
            Select Case t_cmbFormatText
                Case "BMP 24bit"
                    ' Opaque formats get a 24bpp piece, and formats that carry alpha get 32bpp
                    ' ARGB, so the copied pixels keep their alpha only where the output can store
                    ' it.
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format24bppRgb)
                Case "BMP 32bit"
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format32bppArgb)
                Case "PNG 32bit"
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format32bppArgb)
                                                                                             ' ###
                Case "PNG 24bit"                                                             ' ###
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                             ' ###
                Case "JPEG(HQ)"                                                              ' ###
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                             ' ###
                Case "DDS (RGB)"                                                             ' ###
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                             ' ###       
                Case "DDS (RGBA)"                                                            ' ###
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format32bppArgb)
                                                                                             ' ###
                Case "DDS (RGB).snp"                                                         ' ###
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                             ' ###   
                Case "DDS (RGBA).snp"                                                        ' ###
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format32bppArgb)
                                                                                             ' ###
                Case "BMP 24bit.snp"                                                         ' ###
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                             ' ###   
                Case "BMP 32bit.snp"                                                         ' ###
                    newbitmap = New Bitmap(screen.Size.Width, screen.Size.Height, Imaging.PixelFormat.Format32bppArgb)

            End Select
            ' ###

            Dim bmpdata_screen As New FastBitmap(newbitmap)

            ' The piece is locked for direct pixel writes and unlocked again before any GDI+
            ' drawing or saving.
            bmpdata_screen.LockImage()

            Dim rx As Integer = 0
            Dim ry As Integer = 0

            Dim Xloop As Integer = 0
            Dim Yloop As Integer = 0

            ' The screen's location is the offset into the input; it may be negative or lie beyond
            ' the input's size.
            Xloop = screen.Location.X
            Yloop = screen.Location.Y

            ' Output pixel (i, j) is read from input pixel (X + i, Y + j), wrapped into range on
            ' both axes, so screens that overhang an edge continue from the opposite side.
            For i As Integer = 0 To screen.Size.Width - 1
                For j As Integer = 0 To screen.Size.Height - 1
                    ' ###
                    rx = Xloop + (i)
                    ' Positive overflow wraps with one Mod. Example: width 1920, X 1900, i 50
                    ' gives 1950 Mod 1920 = 30.
                    If rx > 0 Then
                        rx = rx Mod (inputwidth)
                    End If
                    ' VB Mod keeps the dividend's sign, so -100 Mod 1920 = -100; adding 1920 gives
                    ' 1820. The outer Mod matters at exact multiples: -1920 gives 0 + 1920, which
                    ' the outer Mod turns back into 0.
                    If rx < 0 Then
                        rx = (inputwidth + (rx Mod inputwidth)) Mod inputwidth
                    End If

                    ' ###
                    ry = Yloop + (j)
                    ' Rows wrap by the same rules against the input height.
                    If ry > 0 Then
                        ry = ry Mod (inputheight)
                    End If
                    If ry < 0 Then
                        ry = (inputheight + (ry Mod inputheight)) Mod inputheight
                    End If

                    bmpdata_screen.SetPixel(i, j, bmpdata_input.GetPixel(rx, ry))

                Next
            Next

            ' Unlocking here lets Graphics and the save routines use the finished piece.
            bmpdata_screen.UnlockImage()

            ' Callers take turns at resizing and saving a piece, as the AVI steps do; every exit path
            ' below clears discbusy again.
            ClaimDisc()

            Dim newbitmapresized As Bitmap = Nothing

            ' With resize enabled, a second bitmap is made at ReSize dimensions, using the same
            ' pixel-format rule, and the piece is scaled into it.
            If screen.EnableResize Then
                ' ###
                Select Case t_cmbFormatText
                    Case "BMP 24bit"
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format24bppRgb)
                    Case "BMP 32bit"
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format32bppArgb)
                    Case "PNG 32bit"
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format32bppArgb)
                                                                                                             ' ###
                    Case "PNG 24bit"                                                                         ' ###
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                                             ' ###
                    Case "JPEG(HQ)"                                                                          ' ###
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                                             ' ###
                    Case "DDS (RGB)"                                                                         ' ###
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                                             ' ###       
                    Case "DDS (RGBA)"                                                                        ' ###
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format32bppArgb)
                                                                                                             ' ###
                    Case "DDS (RGB).snp"                                                                     ' ###
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                                             ' ###   
                    Case "DDS (RGBA).snp"                                                                    ' ###
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format32bppArgb)
                                                                                                             ' ###
                    Case "BMP 24bit.snp"                                                                     ' ###
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format24bppRgb)
                                                                                                             ' ###   
                    Case "BMP 32bit.snp"                                                                     ' ###
                        newbitmapresized = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, Imaging.PixelFormat.Format32bppArgb)

                End Select
                ' ###

                Dim g As Graphics = Graphics.FromImage(newbitmapresized)
                ' DrawImage stretches the whole piece to fill the target, so the aspect ratio
                ' follows ReSize and not the source region.
                g.DrawImage(newbitmap, 0, 0, newbitmapresized.Width, newbitmapresized.Height)
                g.Dispose()
            Else
                ' Without resize, both variables refer to one bitmap, and that bitmap is what gets
                ' saved.
                newbitmapresized = newbitmap
            End If


            Try
                ' ###
                Select Case t_cmbFormatText
                    Case "BMP 24bit"
                        ' GDI+ saves 24-bit BMP and both PNG variants directly. 32-bit BMP, JPEG
                        ' at quality 100, DDS and .snp go through the dedicated Save routines.
                        newbitmapresized.Save(t_outputfile + ".bmp", Imaging.ImageFormat.Bmp)
                    Case "BMP 32bit"
                        SaveAsPB_BMP32_RGBA(newbitmapresized, t_outputfile + ".bmp")
                    Case "PNG 32bit"
                        newbitmapresized.Save(t_outputfile + ".png", Imaging.ImageFormat.Png)
                                                                                                 ' ###
                    Case "PNG 24bit"                                                             ' ###
                        newbitmapresized.Save(t_outputfile + ".png", Imaging.ImageFormat.Png)
                                                                                                 ' ###
                    Case "JPEG(HQ)"                                                              ' ###
                        SaveAsJpeg(newbitmapresized, t_outputfile + ".jpg", 100)
                                                                                                 ' ###
                    Case "DDS (RGB)"                                                             ' ###
                        SaveAsDDS_RGB(newbitmapresized, t_outputfile + ".dds")
                                                                                                 ' ###       
                    Case "DDS (RGBA)"                                                            ' ###
                        SaveAsDDS_RGBA(newbitmapresized, t_outputfile + ".dds")
                                                                                                 ' ###
                    Case "DDS (RGB).snp"                                                         ' ###
                        SaveAsDDS_RGB_SNP(newbitmapresized, t_outputfile + ".snp")
                                                                                                 ' ###   
                    Case "DDS (RGBA).snp"                                                        ' ###
                        SaveAsDDS_RGBA_SNP(newbitmapresized, t_outputfile + ".snp")
                                                                                                 ' ###
                    Case "BMP 24bit.snp"                                                         ' ###
                        SaveAsBMP_RGB_SNP(newbitmapresized, t_outputfile + ".snp")
                                                                                                 ' ###   
                    Case "BMP 32bit.snp"                                                         ' ###
                        SaveAsBMP_RGBA_SNP(newbitmapresized, t_outputfile + ".snp")

                End Select
                ' ###
            Catch ex As System.Exception
                ' A save failure ends the whole call with False, and the remaining screens are not
                ' processed.
                discbusy = False
                ' The input is unlocked and this screen's bitmaps let go, as after a save that
                ' works.
                bmpdata_input.UnlockImage()
                newbitmap.Dispose()
                newbitmapresized.Dispose()
                Return False
            End Try

            ' After a successful save, this screen's bitmaps are released before the next screen
            ' allocates its own.
            discbusy = False

            If newbitmap IsNot Nothing Then
                newbitmap.Dispose()
            End If
            newbitmap = Nothing

            If newbitmapresized IsNot Nothing Then
                newbitmapresized.Dispose()
            End If

            newbitmapresized = Nothing
        Next

        ' The single unlock of the input, matching the lock taken before the loop.
        bmpdata_input.UnlockImage()

        discbusy = False

        ' Reached after all screens, including any that were skipped, because only load, size,
        ' marker and save failures return False.
        Return True
    End Function

End Class
