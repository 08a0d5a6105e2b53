Imports System.IO
Imports Mitov.VideoLab
Imports Mitov.AudioLab

Partial Public Class Main
    Inherits System.Windows.Forms.Form


#Region "AVI Startup (via Timer Update)"

    ''' <summary>
    ''' Runs a whole AVI export synchronously on the UI thread. It sizes the stream from the first
    ''' image, wires the filter chain for the chosen format and pushes each selected frame. It then
    ''' sends the stop command and leaves closing the file to Timer2_Tick, which may call this
    ''' method again for the next sub folder.
    ''' </summary>
    Public Sub StartAVILogging(ByVal outputfilename As String, ByVal framerate As Integer, ByVal AVIFormat As String)

        Application.DoEvents()

        ' Kept in fields so Timer2_Tick can restart the export for the next sub folder with the
        ' same rate and format.
        cFramerate = framerate
        cAVIFormat = AVIFormat

        FrameIndex = 0
        btnToAVI.Text = "Stop Export"

        ExportAviDialog.Hide()

        DisableInput("AVI")

        exporting = True
        exporttype = "AVI"

        ' Batchlist1 is read with indices 1 to Count, so index 1 is the first image. After that
        ' first load, this counter only feeds the progress label.
        AviOutFrameIndex = 1
        AviEnded = False

        'get imagedata and process image to buffer
        LoadFirstImage(Batchlist1.Item(AviOutFrameIndex), False)
        ' This first image is processed only to fix the stream's width and height; the loop below
        ' loads it again as its first frame.
        ProcessBitmap(False)

        Dim imgWidth = m_outputImg.Width
        Dim imgHeight = m_outputImg.Height

        'AVI Settings
        DsVideoLogger1.FileName = outputfilename

        ' Each format name routes the filter output through ChangeFormat1, set to that pixel
        ' format, except RGBA32bit, which goes straight to the logger.
        If AVIFormat.Contains("RGB24bit") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = VideoFormat.RGB24
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If
        If AVIFormat.Contains("RGBA32bit") Then
            GenericFilterAVI.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If
        If AVIFormat.Contains("YUY2(4:2:2)") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = VideoFormat.YUY2
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If
        If AVIFormat.Contains("RGB555") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = VideoFormat.RGB_555
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If
        If AVIFormat.Contains("RGB565") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = VideoFormat.RGB_565
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If
        If AVIFormat.Contains("UYVY(4:2:2)") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = VideoFormat.UYVY
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If
        If AVIFormat.Contains("IYUV(4:2:0)") Then
            GenericFilterAVI.OutputPin.Connect(ChangeFormat1.InputPin)
            ChangeFormat1.Format = VideoFormat.IYUV
            ChangeFormat1.OutputPin.Connect(DsVideoLogger1.InputPin)
        End If

        GenericFilterAVI.SendStartCommand(CUInt(imgWidth), CUInt(imgHeight), CUInt(framerate))

        For idx = 1 To Batchlist1.Count
            If AbortExport Then
                AviEnded = True
                DsVideoLogger1.Close()
                Exit For
            End If

            ' Skipped files still advance the counter, so the label counts through the whole list.
            ' Example: with Odd Frames Only, files 2, 4 and 6 are skipped, and 1, 3 and 5 are
            ' written.
            If cbxOddFramesOnly.Checked AndAlso IsEven(idx) Then
                AviOutFrameIndex += 1
            ElseIf cbxEvenFramesOnly.Checked AndAlso Not IsEven(idx) Then
                AviOutFrameIndex += 1
            Else
                LoadFirstImage(Batchlist1.Item(idx), False)

                ' Forces a collection so the previous frame's bitmaps free their memory before the
                ' next decode.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                ProcessBitmap(False)

                ' A frame whose processed size differs from the first image's is left out, so the
                ' stream only receives frames of the size given to SendStartCommand.
                If m_outputImg.Width = imgWidth And m_outputImg.Height = imgHeight Then
                    'send image to AVI stream
                    AVIbuffer.FromBitmap(m_outputImg)
                    GenericFilterAVI.SendData(AVIbuffer)
                End If
                'delete inputfile after saving if you want
                If cbxDeleteInputImages.Checked Then
                    Try
                        ' Deletion failures are ignored, and the input is deleted even when its
                        ' frame was left out for a size mismatch.
                        System.IO.File.Delete(Batchlist1.Item(idx))
                    Catch ex As Exception
                    End Try
                End If

                ' Lets UI events run between frames; AbortExport is checked again at the next
                ' pass.
                Application.DoEvents()


                If cbxIncludeSubFolders.Checked Then
                    lblinfo.Text = "Processed File: " & AviOutFrameIndex & " / " & Batchlist1.Count & " Folder: " & SubFolderListIndex + 1 & " / " & SubFolderList.Length
                Else
                    lblinfo.Text = "Processed File: " & AviOutFrameIndex & " / " & Batchlist1.Count
                End If

                AviOutFrameIndex += 1
            End If
        Next

        ' The logger is not closed here; Timer2 fires once, two seconds later, and Timer2_Tick
        ' closes the file.
        GenericFilterAVI.SendStopCommand()
        Timer2.Interval = 2000
        Timer2.Start()

    End Sub

    ''' <summary>
    ''' Ends the current file. Without sub folders, or after an abort, the export finishes.
    ''' Otherwise the folder index moves on, and the export either finishes after the last folder or
    ''' starts a new file for the next one.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Stop()

        If exporttype = "AVI" Then
            'Check if last AVI file in subfolder or export is aborted
            If Not cbxIncludeSubFolders.Checked Or AbortExport Then
                AviEnded = True
                exporting = False
                DsVideoLogger1.Close()
                GC.Collect()
                GC.WaitForPendingFinalizers()
                Sellaza.Tools.Ui.MsgBox.Show("AVI export finished!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                btnToAVI.Text = "AVI Export"
                lblinfo.Text = ""
                EnableInput("AVI")
            Else
                SubFolderListIndex += 1
                If SubFolderListIndex = SubFolderList.Length Then

                    AviEnded = True
                    exporting = False
                    DsVideoLogger1.Close()
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    Sellaza.Tools.Ui.MsgBox.Show("AVI export finished!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                    btnToAVI.Text = "AVI Export"
                    lblinfo.Text = ""
                    EnableInput("AVI")
                Else 'start avi file for next subfolder
                    AviEnded = True
                    exporting = False
                    DsVideoLogger1.Close()
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    If Not AbortExport Then
                        FillBatches(SubFolderList(SubFolderListIndex), True) 'fill batch with subfolder content without subfolders


                        ' Example: start name D:\out.avi and folder C:\in\shot1 give
                        ' D:\out_shot1.avi; if that exists, D:\out_shot1_.avi, then
                        ' D:\out_shot1__.avi. Cutting four characters removes a four-character
                        ' extension such as .avi.
                        Dim pathParts As String() = SubFolderList(SubFolderListIndex).Split(Path.DirectorySeparatorChar, "\"c)
                        cFile = If(SubFolderStartFileName.Length >= 4, SubFolderStartFileName.Substring(0, SubFolderStartFileName.Length - 4), SubFolderStartFileName) & "_" & pathParts(pathParts.Length - 1) & ".avi"
                        While System.IO.File.Exists(cFile) = True
                            cFile = cFile.Substring(0, cFile.Length - 4) & "_.avi"
                        End While
                        ' Starts the next folder's file with the saved rate and format; that run
                        ' ends with Timer2 again, so the folders chain one after another.
                        StartAVILogging(cFile, cFramerate, cAVIFormat) 'start avi logging now
                    End If
                End If
            End If
        End If
    End Sub

#End Region

End Class
