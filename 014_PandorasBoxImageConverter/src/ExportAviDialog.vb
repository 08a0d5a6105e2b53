''' <summary>
''' Collects an output path, frame rate and format from the dialog and passes them to
''' Main.StartAVILogging. The file button fills the path box through a save picker. The start button
''' turns the chosen rate into a per-frame duration and resets Main.AbortExport. When subfolders are
''' included, it stores the typed path in Main.SubFolderStartFileName and may build a per-folder
''' file name from the Main.SubFolderList entry at Main.SubFolderListIndex.
''' </summary>
Public Class ExportAviDialog
    Private Sub btnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile.Click
        Dim FD As New SaveFileDialog
        FD.Filter = "AVI Files (*.avi)|*.avi"

        If FD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtFile.Text = FD.FileName.ToString
        End If
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        ' Holds the frame duration in 100-nanosecond units, which is 10,000,000 divided by the
        ' rate: 25 gives 400000 and 23.976 gives about 417084. Any text not listed falls back to
        ' the value for 25.
        Dim frameRate As Integer
        Select Case cmbFrameRate.Text
            Case = "23.976"
                frameRate = 417084
            Case = "24"
                frameRate = 416666
            Case = "25"
                frameRate = 400000
            Case = "29"
                frameRate = 344827
            Case = "29.97"
                frameRate = 333667
            Case = "30"
                frameRate = 333333
            Case = "50"
                frameRate = 200000
            Case = "59.94"
                frameRate = 166833
            Case = "60"
                frameRate = 166666
            Case = "100"
                frameRate = 100000
            Case = "120"
                frameRate = 83333
            Case Else
                frameRate = 400000
        End Select

        Main.AbortExport = False
        Dim formatString As String = cmbFormat.Text
        Dim outputFileName As String = txtFile.Text

        If Main.cbxIncludeSubFolders.Checked = True Then
            If Main.SubFolderFilesInRoot = True Then
                Main.SubFolderStartFileName = txtFile.Text
            Else
                ' Splits on either separator, so the last piece is the folder's own name; for
                ' example, "D:\in\shots" gives "shots".
                Dim folderName() As String = Main.SubFolderList(Main.SubFolderListIndex).Split(IO.Path.DirectorySeparatorChar, "\"c)
                ' Drops the last four characters when there are at least four, which assumes the
                ' name ends in ".avi". For example, "out\clip.avi" with a folder named "shots"
                ' becomes "out\clip_shots.avi".
                Dim subFolderVideoName As String = If(txtFile.Text.Length >= 4, txtFile.Text.Substring(0, txtFile.Text.Length - 4), txtFile.Text) & "_" & folderName(folderName.Length - 1) & ".avi"

                ' Appends an underscore before the extension until the name is not taken, so if
                ' "clip_shots.avi" already exists the name becomes "clip_shots_.avi".
                Do Until IO.File.Exists(subFolderVideoName) = False
                    subFolderVideoName = subFolderVideoName.Substring(0, subFolderVideoName.Length - 4) & "_.avi"
                Loop

                Main.SubFolderStartFileName = txtFile.Text
                outputFileName = subFolderVideoName
            End If
        Else
            Main.SubFolderStartFileName = ""
        End If

        Main.StartAVILogging(outputFileName, frameRate, formatString)
    End Sub

End Class
