' Splits an image-sequence export across eight worker methods, Batch1 through Batch8, each walking
' its own list (Batchlist1 to Batchlist8) and passing every file to
' ProcessBitmapBatchFromImageSeq. After each file, a worker marshals a progress message onto the
' UI thread through Me.Invoke. There, UpdateGui adds to the shared m_fileIndex and compares it
' with m_fileCount. When that count is reached, UpdateGui either hands the first output screen's
' folder to FillMpegBatch and StartMPEGLogging for MPEG encoding, or restores the UI. Workers
' check t_stopBatch under m_sync before each file, so a stop request ends them between images.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports System.Threading
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Mitov
Imports System.IO

Imports Aurigma.GraphicsMill
Imports Aurigma.GraphicsMill.Codecs
Imports Aurigma.GraphicsMill.AdvancedDrawing

Imports Mitov.SignalLab
Imports Mitov.BaseWindows.OpenCL

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Batch Process Image Sequences"

    '--- Batch Lists

    Public Property MultiBatchInstanceCount() As Integer
        Get
            Return m_MultiBatchInstanceCount
        End Get
        Set(ByVal value As Integer)
            m_MultiBatchInstanceCount = value
        End Set
    End Property

    Public Property OverwriteFilesOnBatch() As Boolean
        Get
            Return m_OverwriteFilesOnBatch
        End Get
        Set(ByVal value As Boolean)
            m_OverwriteFilesOnBatch = value
        End Set
    End Property

    Public Property InMultiBatchMode() As Boolean
        Get
            Return m_InMultiBatchMode
        End Get
        Set(ByVal value As Boolean)
            m_InMultiBatchMode = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds BatchToMpeg from the image files in fpath whose position in the name-sorted listing
    ''' lies between StartImageIndex and EndImageIndex, both zero-based and inclusive. Returns False
    ''' when the folder is missing or no image file falls in the range, and True otherwise.
    ''' </summary>
    Private Function FillMpegBatch(ByVal fpath As String) As Boolean
        ' Cleared before the folder check, so a missing folder also leaves the batch empty.
        BatchToMpeg.Clear()

        Dim bCounter As Integer = 0

        If Not (Directory.Exists(fpath)) Then
            Return False
        End If
        Dim dInfo As DirectoryInfo = New DirectoryInfo(fpath)
        Dim imageSeqFound As Boolean = False

        ' Counts every file in name order, as Windows lists them, image or not, so other files in
        ' the folder shift the index range.
        Dim listingIndex As Integer = 0
        ' Sorting is ordinal and case-insensitive. Example: with StartImageIndex 2, EndImageIndex
        ' 4 and files a.txt, b.png, c.png, d.png, e.png, f.png, indices run 0 to 5 and only c, d
        ' and e are added, because a.txt still takes index 0.
        For Each fInfo As FileInfo In dInfo.GetFiles().OrderBy(Function(f) f.Name, StringComparer.OrdinalIgnoreCase)
            If listingIndex < StartImageIndex Then
                listingIndex += 1
                Continue For
            End If

            ' Files past the end are still enumerated and counted, but they are never added.
            If listingIndex > EndImageIndex Then
                listingIndex += 1
                Continue For
            End If

            listingIndex += 1
            ' Lower-casing makes the extension match case-insensitive. An in-range file with any
            ' other extension uses up its index without being added.
            Select Case fInfo.Extension.ToLower
                Case ".bmp"
                    imageSeqFound = True
                Case ".png"
                    imageSeqFound = True
                Case ".jpeg"
                    imageSeqFound = True
                Case ".jpg"
                    imageSeqFound = True
                Case ".j2k"
                    imageSeqFound = True
                Case ".jp2"
                    imageSeqFound = True
                Case ".tiff"
                    imageSeqFound = True
                Case ".tif"
                    imageSeqFound = True
                Case ".tga"
                    imageSeqFound = True
                Case ".gif"
                    imageSeqFound = True
                Case ".dds"
                    imageSeqFound = True
                Case ".snp"
                    imageSeqFound = True
            End Select
            If imageSeqFound Then
                bCounter += 1
                imageSeqFound = False
                ' The full path serves as both key and value. Paths are unique within one folder,
                ' so no key repeats within a call.
                BatchToMpeg.Add(fInfo.FullName, fInfo.FullName)
            End If
        Next

        If bCounter = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Runs on the UI thread, called by the workers through Me.Invoke. msg(0) is the number of
    ''' files just finished, and each worker sends 1. msg(1) carries that file's processing time in
    ''' milliseconds and is not read here.
    ''' </summary>
    Private Sub UpdateGui(ByVal msg() As Integer)
        m_fileIndex += msg(0)
        Me.lblExpFrame.Text = "Processed " & m_fileIndex & " of " & m_fileCount

        ' Uses equality, so the completion branch fires on the call that brings the shared count
        ' exactly to m_fileCount. A worker that returns early on a stop request keeps that count
        ' from being reached.
        If m_fileIndex = m_fileCount Then
            ' Close does not end this method, so the MPEG or UI-restore branch below still runs
            ' afterwards.
            If CloseAfterImageSeqExport Then Me.Close()

            If PostProcessToMpeg Then
                ' Only the screen at index 1 is queued here. Its folder under TargetOutputFolder
                ' becomes the frame list, and a file beside it named after the screen with .mpg
                ' receives the output.
                currentBatchToMpegIndex = 1
                Me.Label1.Text = CType(ScreenCollection(currentBatchToMpegIndex), OutputScreen).Name & " to MPEG"
                ' The result of FillMpegBatch is not checked, so StartMPEGLogging runs even when
                ' the list came back empty.
                FillMpegBatch(TargetOutputFolder & "\" & CType(ScreenCollection(currentBatchToMpegIndex), OutputScreen).Name)
                StartMPEGLogging(TargetOutputFolder & "\" & CType(ScreenCollection(currentBatchToMpegIndex), OutputScreen).Name & ".mpg", MPEGFrameRate)
            Else
                If ShowGui Then
                    Sellaza.Tools.Ui.MsgBox.Show("Image Sequence export completed!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                End If
                ' Reached only when no MPEG pass follows. It returns the form to its idle state
                ' and hides the export progress panel.
                Call UnFreezeUI()
                Me.Invalidate()

                Me.PanelExport.Visible = False
            End If

        End If

    End Sub

    'Load Image List atomically
    Private Sub Batch1()

        ' parm is the one-element argument array Invoke needs; it wraps mParam so UpdateGui
        ' receives the two-integer message as a single parameter. mParam(0) stays 1 for every
        ' file.
        Dim parm(0) As Object
        Dim mParam(1) As Integer
        mParam(0) = 1
        Dim MyUpdate As New DoGuiUpdates(AddressOf UpdateGui)

        'Measure loading time per image in thread
        Dim sw As New Stopwatch()

        For Each singleImage As String In Batchlist1
            ' The stop flag is read under m_sync before each file, so a stop takes effect between
            ' images. The file in progress is finished, and returning here sends no further
            ' progress message.
            SyncLock (m_sync)
                If t_stopBatch = True Then
                    Return
                End If
            End SyncLock

            ' Elapsed time is read right after processing and before Stop, then Reset zeroes it,
            ' so each message reports only that file's time.
            sw.Start()

            If ProcessBitmapBatchFromImageSeq(singleImage) Then
                'Update GUI  
                mParam(1) = CInt(sw.ElapsedMilliseconds)
            Else
                'Image Discarded
                mParam(1) = 0
            End If

            parm(0) = mParam
            sw.Stop()
            sw.Reset()

            ' Invoke blocks until UpdateGui finishes, so the same mParam and parm arrays can be
            ' refilled for the next file without overwriting a message still waiting to be
            ' handled.
            Me.Invoke(MyUpdate, parm)
        Next

    End Sub

    'Load Image List atomically
    Private Sub Batch2()

        ' Same loop as Batch1, driven by Batchlist2. Every worker reports into the same
        ' m_fileIndex through UpdateGui.
        Dim parm(0) As Object
        Dim mParam(1) As Integer
        mParam(0) = 1
        Dim MyUpdate As New DoGuiUpdates(AddressOf UpdateGui)

        'Measure loading time per image in thread
        Dim sw As New Stopwatch()

        For Each singleImage As String In Batchlist2
            SyncLock (m_sync)
                If t_stopBatch = True Then
                    Return
                End If
            End SyncLock

            sw.Start()

            ' A discarded image still sends a message with time 0, and it still counts toward
            ' m_fileCount.
            If ProcessBitmapBatchFromImageSeq(singleImage) Then
                'Update GUI  
                mParam(1) = CInt(sw.ElapsedMilliseconds)
            Else
                'Image Discarded
                mParam(1) = 0
            End If

            parm(0) = mParam
            sw.Stop()
            sw.Reset()

            Me.Invoke(MyUpdate, parm)
        Next

    End Sub

    'Load Image List atomically
    Private Sub Batch3()

        ' Same loop as Batch1, driven by Batchlist3.
        Dim parm(0) As Object
        Dim mParam(1) As Integer
        mParam(0) = 1
        Dim MyUpdate As New DoGuiUpdates(AddressOf UpdateGui)

        'Measure loading time per image in thread
        Dim sw As New Stopwatch()

        For Each singleImage As String In Batchlist3
            SyncLock (m_sync)
                If t_stopBatch = True Then
                    Return
                End If
            End SyncLock

            sw.Start()

            If ProcessBitmapBatchFromImageSeq(singleImage) Then
                'Update GUI  
                mParam(1) = CInt(sw.ElapsedMilliseconds)
            Else
                'Image Discarded
                mParam(1) = 0
            End If

            parm(0) = mParam
            sw.Stop()
            sw.Reset()

            Me.Invoke(MyUpdate, parm)
        Next

    End Sub

    'Load Image List atomically
    Private Sub Batch4()

        ' Same loop as Batch1, driven by Batchlist4.
        Dim parm(0) As Object
        Dim mParam(1) As Integer
        mParam(0) = 1
        Dim MyUpdate As New DoGuiUpdates(AddressOf UpdateGui)

        'Measure loading time per image in thread
        Dim sw As New Stopwatch()

        For Each singleImage As String In Batchlist4
            SyncLock (m_sync)
                If t_stopBatch = True Then
                    Return
                End If
            End SyncLock

            sw.Start()

            If ProcessBitmapBatchFromImageSeq(singleImage) Then
                'Update GUI  
                mParam(1) = CInt(sw.ElapsedMilliseconds)
            Else
                'Image Discarded
                mParam(1) = 0
            End If

            parm(0) = mParam
            sw.Stop()
            sw.Reset()

            Me.Invoke(MyUpdate, parm)
        Next

    End Sub

    'Load Image List atomically
    Private Sub Batch5()

        ' Same loop as Batch1, driven by Batchlist5.
        Dim parm(0) As Object
        Dim mParam(1) As Integer
        mParam(0) = 1
        Dim MyUpdate As New DoGuiUpdates(AddressOf UpdateGui)

        'Measure loading time per image in thread
        Dim sw As New Stopwatch()

        For Each singleImage As String In Batchlist5
            SyncLock (m_sync)
                If t_stopBatch = True Then
                    Return
                End If
            End SyncLock

            sw.Start()

            If ProcessBitmapBatchFromImageSeq(singleImage) Then
                'Update GUI  
                mParam(1) = CInt(sw.ElapsedMilliseconds)
            Else
                'Image Discarded
                mParam(1) = 0
            End If

            parm(0) = mParam
            sw.Stop()
            sw.Reset()

            Me.Invoke(MyUpdate, parm)
        Next

    End Sub

    'Load Image List atomically
    Private Sub Batch6()

        ' Same loop as Batch1, driven by Batchlist6.
        Dim parm(0) As Object
        Dim mParam(1) As Integer
        mParam(0) = 1
        Dim MyUpdate As New DoGuiUpdates(AddressOf UpdateGui)

        'Measure loading time per image in thread
        Dim sw As New Stopwatch()

        For Each singleImage As String In Batchlist6
            SyncLock (m_sync)
                If t_stopBatch = True Then
                    Return
                End If
            End SyncLock

            sw.Start()

            If ProcessBitmapBatchFromImageSeq(singleImage) Then
                'Update GUI  
                mParam(1) = CInt(sw.ElapsedMilliseconds)
            Else
                'Image Discarded
                mParam(1) = 0
            End If

            parm(0) = mParam
            sw.Stop()
            sw.Reset()

            Me.Invoke(MyUpdate, parm)
        Next

    End Sub

    'Load Image List atomically
    Private Sub Batch7()

        ' Same loop as Batch1, driven by Batchlist7.
        Dim parm(0) As Object
        Dim mParam(1) As Integer
        mParam(0) = 1
        Dim MyUpdate As New DoGuiUpdates(AddressOf UpdateGui)

        'Measure loading time per image in thread
        Dim sw As New Stopwatch()

        For Each singleImage As String In Batchlist7
            SyncLock (m_sync)
                If t_stopBatch = True Then
                    Return
                End If
            End SyncLock

            sw.Start()

            If ProcessBitmapBatchFromImageSeq(singleImage) Then
                'Update GUI  
                mParam(1) = CInt(sw.ElapsedMilliseconds)
            Else
                'Image Discarded
                mParam(1) = 0
            End If

            parm(0) = mParam
            sw.Stop()
            sw.Reset()

            Me.Invoke(MyUpdate, parm)
        Next

    End Sub

    'Load Image List atomically
    Private Sub Batch8()

        ' Same loop as Batch1, driven by Batchlist8.
        Dim parm(0) As Object
        Dim mParam(1) As Integer
        mParam(0) = 1
        Dim MyUpdate As New DoGuiUpdates(AddressOf UpdateGui)

        'Measure loading time per image in thread
        Dim sw As New Stopwatch()

        For Each singleImage As String In Batchlist8
            SyncLock (m_sync)
                If t_stopBatch = True Then
                    Return
                End If

            End SyncLock
            sw.Start()

            If ProcessBitmapBatchFromImageSeq(singleImage) Then
                'Update GUI  
                mParam(1) = CInt(sw.ElapsedMilliseconds)
            Else
                'Image Discarded
                mParam(1) = 0
            End If

            parm(0) = mParam
            sw.Stop()
            sw.Reset()

            ' As in every worker, this call blocks the thread until the UI has counted the file.
            ' The finish logic in UpdateGui therefore runs on whichever worker's message reaches
            ' m_fileCount.
            Me.Invoke(MyUpdate, parm)
        Next

    End Sub

#End Region


End Class
