''' <summary>
''' The MPEG export settings: file, mode (FFW forward, RW reverse, PP ping-pong), alpha mode and frame
''' rate. Start hands them to Main.StartMPEGLogging; with sub folders, each further folder's file is
''' named from SubFolderStartFileName and exported with SubFolderAlphaMode.
''' </summary>
Public Class ExportMpegDialog

    ''' <summary>
    ''' The number of images to export, shown in the dialog.
    ''' </summary>
    Public Property TotalFrameCount As Integer
        Get
            Return CInt(lblFrameCount.Text)
        End Get
        Set(ByVal value As Integer)
            lblFrameCount.Text = value
        End Set
    End Property

    Private Sub btnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile.Click
        Dim FD As New SaveFileDialog
        FD.Filter = "MPEG Files (*.mpg)|*.mpg"

        If FD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtFile.Text = FD.FileName.ToString
        End If
    End Sub

    ''' <summary>
    ''' The rate goes on as one frame's duration in 100 ns units, as in the AVI export.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim frameRate As Integer
        Select Case cmbFrameRate.Text
            Case = "23.976"
                frameRate = 417084
            Case = "24"
                frameRate = 416666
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

        Dim outputFileName As String = txtFile.Text
        ' With Split, the colour pass leaves the inputs for the alpha pass, which deletes them.
        Main.MpegLoggingWithAlpha = (cmbAlphaMode.Text = "Split")

        If Main.cbxIncludeSubFolders.Checked = True Then
            Main.SubFolderStartFileName = txtFile.Text
            Main.SubFolderAlphaMode = cmbAlphaMode.Text
            ' When the root holds no images, the first sub folder's file gets its folder name.
            If Main.SubFolderFilesInRoot = False Then
                Dim folderName() As String = Main.SubFolderList(Main.SubFolderListIndex).Split(IO.Path.DirectorySeparatorChar, "\"c)
                outputFileName = If(txtFile.Text.Length >= 4, txtFile.Text.Substring(0, txtFile.Text.Length - 4), txtFile.Text) & "_" & folderName(folderName.Length - 1) & ".mpg"
                Do Until IO.File.Exists(outputFileName) = False
                    outputFileName = outputFileName.Substring(0, outputFileName.Length - 4) & "_.mpg"
                Loop
            End If
        Else
            Main.SubFolderStartFileName = ""
        End If

        Main.StartMPEGLogging(outputFileName, frameRate, cmbAlphaMode.Text, cmbMode.Text)
    End Sub

End Class
