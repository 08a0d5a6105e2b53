' Lets the user pick input and output folders, scans an input folder for supported image files
' into batch lists, and keeps the width, height and aspect controls in step. Folder choice,
' refresh and the high-performance checkbox all go through FillBatches. It clears every list,
' walks the folder (and all nested folders when subfolders are included), deals each image file
' over BatchItems, then copies each working list into its final list. A True result means files
' were found and m_fileCount was updated. The size handlers publish the current width and height
' to t_numWidthValue and t_numHeightValue under the m_sync lock.
Imports System.IO
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports Sellaza.Tools.Ui
Partial Public Class Main
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' Maps the preset text to width and height; text matching no case leaves both values as they
	''' were. Width is set first, so for "1280x720" the aspect label briefly shows 1280 over the old
	''' height, then 1.778 once the height is set.
	''' </summary>
	Private Sub cmbPreset_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPreset.SelectedIndexChanged
        Select Case cmbPreset.Text
			Case "2x2"
                numWidth.Value = 2
                numHeight.Value = 2
            Case "4x4"
                numWidth.Value = 4
                numHeight.Value = 4
            Case "8x8"
                numWidth.Value = 8
                numHeight.Value = 8
            Case "16x16"
                numWidth.Value = 16
                numHeight.Value = 16
            Case "32x32"
                numWidth.Value = 32
                numHeight.Value = 32
            Case "64x64"
                numWidth.Value = 64
                numHeight.Value = 64
            Case "128x128"
                numWidth.Value = 128
                numHeight.Value = 128
            Case "256x256"
                numWidth.Value = 256
                numHeight.Value = 256
            Case "512x512"
                numWidth.Value = 512
                numHeight.Value = 512
            Case "1024x1024"
                numWidth.Value = 1024
                numHeight.Value = 1024
            Case "2048x2048"
                numWidth.Value = 2048
                numHeight.Value = 2048
            Case "4096x4096"
                numWidth.Value = 4096
                numHeight.Value = 4096
            Case "8192x8192"
                numWidth.Value = 8192
                numHeight.Value = 8192
            Case "320x240"
                numWidth.Value = 320
                numHeight.Value = 240
            Case "768x576"
                numWidth.Value = 768
                numHeight.Value = 576
            Case "640x480"
                numWidth.Value = 640
                numHeight.Value = 480
            Case "800x600"
                numWidth.Value = 800
                numHeight.Value = 600
            Case "1024x768"
                numWidth.Value = 1024
                numHeight.Value = 768
            Case "1280x720"
                numWidth.Value = 1280
                numHeight.Value = 720
            Case "1280x1024"
                numWidth.Value = 1280
                numHeight.Value = 1024
            Case "1400x1050"
                numWidth.Value = 1400
                numHeight.Value = 1050
            Case "1600x1200"
                numWidth.Value = 1600
                numHeight.Value = 1200
            Case "1920x1080"
                numWidth.Value = 1920
                numHeight.Value = 1080
            Case "1920x1200"
                numWidth.Value = 1920
                numHeight.Value = 1200
            Case "2000x1000"
                numWidth.Value = 2000
                numHeight.Value = 1000
            Case "2048x768"
                numWidth.Value = 2048
                numHeight.Value = 768
            Case "2048x1024"
                numWidth.Value = 2048
                numHeight.Value = 1024
            Case "2048x1080"
                numWidth.Value = 2048
                numHeight.Value = 1080
            Case "3840x1080"
                numWidth.Value = 3840
                numHeight.Value = 1080
            Case "4000x2000"
                numWidth.Value = 4000
                numHeight.Value = 2000
        End Select

    End Sub

    Private Sub btniFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btniFolder.Click
        Dim fd As New FolderBrowserDialog 'save the dialog to a variable
        ' Reopens the dialog at the last chosen input folder so repeated picks start where the
        ' user left off.
        If Me.lastsourceFolder <> "" Then fd.SelectedPath = Me.lastsourceFolder
        fd.ShowNewFolderButton = False ' hides the create new folder button
        fd.Description = "Load Image Sequence"
        If fd.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' Without subfolders, the text box and file-count label change only when FillBatches
            ' found at least one file; otherwise the previous display stays.
            If cbxIncludeSubFolders.Checked = False Then
                Dim result As Boolean = Me.FillBatches(fd.SelectedPath)
                If result Then
                    txtInputFolder.Text = fd.SelectedPath
                    lblFileInfo.Text = Me.m_InfoText & " File Count:" & m_fileCount
                End If
            Else
                ' With subfolders included, FillBatches already scans the whole tree. If that
                ' finds nothing, the first immediate subfolder is scanned on its own. The text box
                ' is set either way, but the file-count label is not updated in this branch.
                Dim result As Boolean = Me.FillBatches(fd.SelectedPath)
                If Not result Then
                    Dim firstSubDirs() As String = System.IO.Directory.GetDirectories(fd.SelectedPath)
                    If firstSubDirs.Length > 0 Then Me.FillBatches(firstSubDirs(0))
                End If
                txtInputFolder.Text = fd.SelectedPath
            End If

            ' Stored even when no images were found; RefreshInputFolder and the output dialog both
            ' read it.
            lastsourceFolder = fd.SelectedPath

        End If

    End Sub

    Private Sub btnFolderRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFolderRefresh.Click
        RefreshInputFolder()

    End Sub

    ''' <summary>
    ''' Rescans lastsourceFolder with the current subfolder setting. Any exception is caught and
    ''' ignored, leaving the lists as FillBatches last left them. One example is indexing an empty
    ''' subfolder array at (0) when the folder has no subfolders.
    ''' </summary>
    Public Sub RefreshInputFolder()
        Try
            Dim result As Boolean = False

            If cbxIncludeSubFolders.Checked = False Then
                result = Me.FillBatches(Me.lastsourceFolder)
                If result Then
                    lblFileInfo.Text = Me.m_InfoText & " File Count:" & m_fileCount
                End If

            Else
                result = Me.FillBatches(Me.lastsourceFolder)

                If result Then
                    lblFileInfo.Text = Me.m_InfoText & " File Count:" & m_fileCount
                Else
                    Me.FillBatches(System.IO.Directory.GetDirectories(Me.lastsourceFolder)(0))
                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' The lists are cleared before the existence check, so a missing folder or one with no images
    ''' returns False with every batch empty. m_fileCount keeps its previous value in that case.
    ''' IsVideo True limits the scan to fpath itself.
    ''' </summary>
    Private Function FillBatches(ByVal fpath As String, Optional ByVal IsVideo As Boolean = False) As Boolean

        ''clear up the Collections containing the input files

        Me.Batchlist1.Clear()
        Me.BatchlistS1.Clear()

        For i As Integer = 0 To Me.BatchCount - 1
            ' The null-conditional operators let this run when BatchItems or one of its entries
            ' has not been created yet.
            Me.BatchItems?(i)?.BatchlistSorted?.Clear()
            Me.BatchItems?(i)?.Batchlist?.Clear()
        Next

        Dim batchNumber As Integer = 1

        If cbxHighPerformance.Checked Then
            Dim processorCount As Integer = Me.LogicalProcessorCount
        End If

        Dim counter As Integer = 0

        If Not System.IO.Directory.Exists(fpath) Then

            'if directory doesn't exist we bail
            Return False
        Else

            ' Whatever this first returns is replaced in every branch below. The loop only ever
            ' sees the root alone, or the root followed by every nested folder.
            Dim subfolders() As String = System.IO.Directory.GetDirectories(fpath)

            If IsVideo = False Then

                'If we have sub folders included, we grab all of the below directories into the subfolder array first!

                If cbxIncludeSubFolders.Checked Then
                    Dim alSubFolders As New ArrayList
                    alSubFolders.Add(fpath)

                    GetSubFoldersFromPath(fpath, alSubFolders)

                    subfolders = DirectCast(alSubFolders.ToArray(GetType(String)), String())
                Else
                    ReDim subfolders(0)
                    subfolders(0) = fpath
                End If
            Else
                ReDim subfolders(0)
                subfolders(0) = fpath
            End If

            'Loop through all of the sub-folders and grab all of the supported image types

            For Each subfolder As String In subfolders

                Dim batchDirInfo As New DirectoryInfo(subfolder)

                ' Reset for each folder, so LoadFirstImage is called once for the first supported
                ' file of every scanned folder, not once per run.
                Dim hadFirstImage As Boolean = False
                Dim movewithfolder As Boolean = False
                Dim itemDirInfo As FileInfo
                Dim batchFileInfos() As FileInfo = batchDirInfo.GetFiles()

                For Each itemDirInfo In batchFileInfos

                    ' Extensions are compared in lower case, so ".PNG" and ".png" both match; any
                    ' other extension leaves movewithfolder False and the file is skipped.
                    Dim extensionLower As String = itemDirInfo.Extension.ToLower
                    Select Case extensionLower
                        Case ".bmp", ".png", ".jpeg", ".jpg", ".jp2", ".j2k", ".tiff", ".tif", ".tga", ".gif", ".dds", ".snp", ".psd", ".yds", ".dpx"
                            movewithfolder = True
                            If Not hadFirstImage Then
                                hadFirstImage = True
                                'check if we have to pass the windows image loading as first one

                                Me.LoadFirstImage(itemDirInfo.FullName, True)
                            End If
                    End Select

                    If movewithfolder Then

                        ' Cleared straight away so the flag cannot carry over to the next file.
                        movewithfolder = False
                        ' Names starting with a dot are not counted or batched. LoadFirstImage may
                        ' already have been called for such a file above.
                        If System.IO.Path.GetFileName(itemDirInfo.FullName).StartsWith(".") = False Then
                            counter += 1
                            ' BatchlistS1 only receives files dealt to batch 1. With high
                            ' performance off, that is every file. With BatchCount 3 and five
                            ' files, it gets files 1 and 4.
                            If batchNumber = 1 Then
                                Me.BatchlistS1.Add(itemDirInfo.FullName, itemDirInfo.FullName)
                            End If

                            ' Files are dealt round-robin over the batches: batchNumber is the 1-based
                            ' batch number, so with BatchCount 3 and five files the batches get
                            ' 1,2,3,1,2. Without high performance every file goes to the first
                            ' batch.
                            Me.BatchItems(batchNumber - 1).BatchlistSorted.Add(itemDirInfo.FullName, itemDirInfo.FullName)

                            If cbxHighPerformance.Checked Then

                                ' Wraps back to batch 1 after the last batch, which produces the
                                ' round-robin order.
                                If batchNumber + 1 > Me.BatchCount Then
                                    batchNumber = 1
                                Else
                                    batchNumber += 1
                                End If
                            Else
                                batchNumber = 1
                            End If
                        End If
                    End If
                Next
            Next
            ' Copies the working list into Batchlist1 in its enumeration order. The late-bound
            ' .Value relies on the enumerator's Current being a DictionaryEntry.
            If Me.BatchlistS1.Count > 0 Then
                Dim smallEnum As System.Collections.IDictionaryEnumerator
                smallEnum = Me.BatchlistS1.GetEnumerator
                While smallEnum.MoveNext()
                    Dim tItem As Object = smallEnum.Current
                    Me.Batchlist1.Add(tItem.Value, tItem.Value)
                End While
            End If

            ' Same copy for every batch, from BatchlistSorted into Batchlist, in enumeration
            ' order.
            For i As Integer = 0 To Me.BatchCount - 1
                Dim smallEnum2 As System.Collections.IDictionaryEnumerator
                smallEnum2 = Me.BatchItems(i).BatchlistSorted.GetEnumerator
                While smallEnum2.MoveNext()
                    Dim tValue As Object = smallEnum2.Current
                    Me.BatchItems(i).Batchlist.Add(tValue.value, tValue.value)
                End While

            Next

            ' counter counts every dealt file across all batches, so m_fileCount is the total over
            ' all folders scanned.
            If counter = 0 Then
                Return False
            Else
                Me.m_fileCount = counter
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Appends folders depth first, each folder before its own children. For root A holding B
    ''' (which holds C) and D, the list becomes A, B, C, D, with sibling order as GetDirectories
    ''' returns it.
    ''' </summary>
    Private Sub GetSubFoldersFromPath(ByRef path As String, ByRef alSub As System.Collections.ArrayList)
        Dim strFolders() As String = System.IO.Directory.GetDirectories(path)

        For Each folder As String In strFolders
            alSub.Add(folder)
            GetSubFoldersFromPath(folder, alSub)
        Next
    End Sub

    Private Sub btnoFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnoFolder.Click
        Dim fd As New FolderBrowserDialog 'save the dialog to a variable

        ' Prefers the last output folder, and falls back to the last input folder so the first
        ' output pick starts near the source.
        If Me.lasttargetFolder <> "" Then
            fd.SelectedPath = Me.lasttargetFolder
        ElseIf Me.lastsourceFolder <> "" Then
            fd.SelectedPath = Me.lastsourceFolder
        End If

        If fd.ShowDialog() = Windows.Forms.DialogResult.OK Then ' if the user clicks on OK button
            'save the selected path to the textbox
            txtOutputFolder.Text = fd.SelectedPath
            lasttargetFolder = fd.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Switches between single-file mode and folder/batch mode. Each control is enabled in exactly
    ''' one of the two branches. The MPEG export button is only touched when the encoder is
    ''' available, so it stays disabled otherwise.
    ''' </summary>
    Private Sub rbSingle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSingle.CheckedChanged
		If rbSingle.Checked Then
			txtFile.Enabled = True
			btnFile.Enabled = True
			btnFileRefresh.Enabled = True
			txtInputFolder.Enabled = False
			txtOutputFolder.Enabled = False
			btniFolder.Enabled = False
			btnoFolder.Enabled = False
			btnFolderRefresh.Enabled = False

			btnBatch.Enabled = False
			btnToAVI.Enabled = False
			If Me.MpegEncoderAvailable Then btnMpegExport.Enabled = False
			cbxHighPerformance.Enabled = False
			cbxIncludeSubFolders.Enabled = False
			cbxOddFramesOnly.Enabled = False
			cbxEvenFramesOnly.Enabled = False
			cbxDeleteInputImages.Enabled = False
			Label1.Enabled = False
			Label2.Enabled = False
		Else
			txtFile.Enabled = False
			btnFile.Enabled = False
			btnFileRefresh.Enabled = False
			txtInputFolder.Enabled = True
			txtOutputFolder.Enabled = True
			btniFolder.Enabled = True
			btnoFolder.Enabled = True
			btnFolderRefresh.Enabled = True

			btnBatch.Enabled = True
			btnToAVI.Enabled = True
			If MpegEncoderAvailable Then btnMpegExport.Enabled = True
			cbxHighPerformance.Enabled = True
			cbxIncludeSubFolders.Enabled = True
			cbxOddFramesOnly.Enabled = True
			cbxEvenFramesOnly.Enabled = True
			cbxDeleteInputImages.Enabled = True
			Label1.Enabled = True
			Label2.Enabled = True

		End If
	End Sub

	''' <summary>
	''' meloaded keeps this from running while the form is still being set up.
	''' </summary>
	Private Sub numWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numWidth.ValueChanged
        If meloaded Then
            If Me.cmbFormat.Text.Contains("DDS") Then
                ' For DDS formats the width is rounded down to a multiple of 4, for example 1030
                ' becomes 1028. Setting Value raises this handler again, but 1028 is already a
                ' multiple of 4, so the second pass changes nothing.
                Dim divided As Double = Math.Truncate(Me.numWidth.Value / 4)
                ' A rounded value below the control's Minimum (2 becomes 0) throws, and the
                ' exception is swallowed so the unrounded value stays.
                Try
                    Me.numWidth.Value = divided * 4
                Catch ex As System.Exception
                End Try
            End If

            ' Shows width over height to three decimals, for example 1920 and 1080 give "1.778".
            Me.lblAspect.Text = Format(Me.numWidth.Value / Me.numHeight.Value, "0.000")

            ' Published under m_sync so code reading t_numWidthValue under the same lock sees a
            ' consistent value without touching the control.
            SyncLock m_sync
                t_numWidthValue = Me.numWidth.Value
            End SyncLock
        End If
	End Sub

	Private Sub numHeight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numHeight.ValueChanged
        If meloaded Then


            ' Same multiple-of-4 rounding and out-of-range handling as for the width.
            If Me.cmbFormat.Text.Contains("DDS") Then
                Dim divided As Double = Math.Truncate(Me.numHeight.Value / 4)
                Try
                    Me.numHeight.Value = divided * 4
                Catch ex As System.Exception
                End Try

            End If
            ' Recomputed here as well so the label is right whichever of the two values changed
            ' last.
            Me.lblAspect.Text = Format(Me.numWidth.Value / Me.numHeight.Value, "0.000")
			SyncLock m_sync
				t_numHeightValue = Me.numHeight.Value
			End SyncLock

		End If
	End Sub

	''' <summary>
	''' Re-deals the files using the checkbox's new state. It scans the path in the text box, not
	''' lastsourceFolder, and does not update the file-count label.
	''' </summary>
	Private Sub cbxHighPerformance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxHighPerformance.Click
        If Me.txtInputFolder.Text = "" Then
            Sellaza.Tools.Ui.MsgBox.Show("Please specify an input folder first.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        Else
            Me.FillBatches(Me.txtInputFolder.Text)
        End If
	End Sub
End Class
