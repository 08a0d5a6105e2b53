''' <summary>
''' Saves the Main form's converter settings to a Unicode text file in the working directory and
''' restores them, one value per line in a fixed order. SaveSettings writes the controls in that
''' order, and LoadSettings reads them back in the same order, setting each control and, for most
''' values, a matching Main field. The two routines must change together: adding, removing or
''' reordering a line in one shifts every later value in the other. Both catch all errors, so a
''' missing or damaged file leaves the form partly loaded, and a failed save is not reported.
''' </summary>
Module LoadSaveSettings
    ''' <summary>
    ''' Kept at module level so the Catch in LoadSettings can still reach the reader that the Try
    ''' opened.
    ''' </summary>
    Dim loadfile As System.IO.StreamReader
    Dim savefile As System.IO.StreamWriter

    Sub LoadSettings()
        Try
            ' The bare file name resolves against the current directory, and the encoding must
            ' match the one SaveSettings writes with.
            loadfile = My.Computer.FileSystem.OpenTextFileReader("ImageConverterSettings.dat", System.Text.Encoding.Unicode)
            Main.txtFile.Text = loadfile.ReadLine
            Main.lastfilefolder = Main.txtFile.Text
            Main.txtInputFolder.Text = loadfile.ReadLine
            Main.lastsourceFolder = Main.txtInputFolder.Text
            Main.txtOutputFolder.Text = loadfile.ReadLine
            Main.lasttargetFolder = Main.txtOutputFolder.Text
            ' Booleans are saved through CStr as "True" or "False", so any other text, including
            ' Nothing past the end of the file, selects batch mode here and unchecks the boxes
            ' below.
            If loadfile.ReadLine = "True" Then
                Main.rbSingle.Checked = True
            Else
                Main.rbBatch.Checked = True
            End If
            If loadfile.ReadLine = "True" Then
                Main.cbxIncludeSubFolders.Checked = True
            Else
                Main.cbxIncludeSubFolders.Checked = False
            End If
            If loadfile.ReadLine = "True" Then
                Main.cbxDeleteInputImages.Checked = True

            Else
                Main.cbxDeleteInputImages.Checked = False

            End If
            If loadfile.ReadLine = "True" Then
                Main.cbxOddFramesOnly.Checked = True

            Else
                Main.cbxOddFramesOnly.Checked = False
            End If
            If loadfile.ReadLine = "True" Then
                Main.cbxEvenFramesOnly.Checked = True
            Else
                Main.cbxEvenFramesOnly.Checked = False
            End If
            If loadfile.ReadLine = "True" Then
                Main.cbxHighPerformance.Checked = True
            Else
                Main.cbxHighPerformance.Checked = False
            End If
            Dim threadnum = CInt(loadfile.ReadLine())
            ' A NumericUpDown throws if the value is outside its Minimum and Maximum, and the
            ' Catch then ends loading, so every later setting keeps its current value.
            Main.NumThreads.Value = threadnum
            Main.BatchCount = threadnum
            ' Runs only after the folder, mode and subfolder lines have been applied.
            Main.RefreshInputFolder()
            Dim overwrite = CBool(loadfile.ReadLine())
            Main.cbxOverwriteFilesOnBatch.Checked = overwrite
            Main.t_OverwriteFilesOnBatch = overwrite
            Dim closeafterbatch = CBool(loadfile.ReadLine())
            Main.cbxCloseAfterBatch.Checked = closeafterbatch
            Dim comboboxformat = loadfile.ReadLine()
            Main.cmbFormat.Text = comboboxformat
            Main.t_cmbFormatText = comboboxformat
            Dim cbxbg = CBool(loadfile.ReadLine())
            Main.cbxBG.Checked = cbxbg
            Main.t_cbxBGChecked = cbxbg
            Dim bgcolorR = CInt(loadfile.ReadLine())
            Dim bgcolorG = CInt(loadfile.ReadLine())
            Dim bgcolorB = CInt(loadfile.ReadLine())
            ' Only the red, green and blue parts are stored, so the color comes back with alpha
            ' 255, and each part must be 0 to 255 or FromArgb throws.
            Main.btnBG.BackColor = Color.FromArgb(bgcolorR, bgcolorG, bgcolorB)
            Main.t_btnBGBackColor = Color.FromArgb(bgcolorR, bgcolorG, bgcolorB)
            Dim cbxfit = CBool(loadfile.ReadLine())
            Main.cbxFit.Checked = cbxfit
            Main.t_cbxFitChecked = cbxfit
            Dim cbxmatch = CBool(loadfile.ReadLine())
            Main.cbxMatch.Checked = cbxmatch
            Main.t_cbxMatchChecked = cbxmatch
            Dim cbxresize = CBool(loadfile.ReadLine())
            Main.cbxResize.Checked = cbxresize
            Main.t_cbxResizeChecked = cbxresize
            Dim numwidthvalue = CInt(loadfile.ReadLine())
            Main.numWidth.Value = numwidthvalue
            Main.t_numWidthValue = numwidthvalue
            Dim numheightvalue = CInt(loadfile.ReadLine())
            Main.numHeight.Value = numheightvalue
            Main.t_numHeightValue = numheightvalue
            Dim cmbscaling = loadfile.ReadLine()
            Main.cmbScaling.Text = cmbscaling
            Main.t_cmbScalingText = cmbscaling
            Dim cmbSmoothing = loadfile.ReadLine()
            Main.cmbsmoothing.Text = cmbSmoothing
            Main.t_cmbSmoothingText = cmbSmoothing
            loadfile.Close()

        Catch ex As Exception
            ' If opening the file failed, loadfile may be Nothing, so this Close can throw in
            ' turn, and the inner Catch absorbs that.
            Try
                loadfile.Close()
            Catch ex2 As Exception
                ' Do nothing
            End Try
        End Try
    End Sub

    Sub SaveSettings()
        Try
            ' False means the file is replaced, not appended to.
            savefile = My.Computer.FileSystem.OpenTextFileWriter("ImageConverterSettings.dat", False, System.Text.Encoding.Unicode)
            ' Each value ends with a single vbLf, which ReadLine treats as a line end. Text that
            ' itself contains a line break would be read back as two lines and shift every later
            ' value.
            savefile.Write(Main.txtFile.Text + vbLf)
            savefile.Write(Main.txtInputFolder.Text + vbLf)
            savefile.Write(Main.txtOutputFolder.Text + vbLf)
            savefile.Write(CStr(Main.rbSingle.Checked) + vbLf)
            savefile.Write(CStr(Main.cbxIncludeSubFolders.Checked) + vbLf)
            savefile.Write(CStr(Main.cbxDeleteInputImages.Checked) + vbLf)
            savefile.Write(CStr(Main.cbxOddFramesOnly.Checked) + vbLf)
            savefile.Write(CStr(Main.cbxEvenFramesOnly.Checked) + vbLf)
            savefile.Write(CStr(Main.cbxHighPerformance.Checked) + vbLf)
            ' The Decimal value is written as text, for example "4", and LoadSettings turns it
            ' back into an Integer with CInt.
            savefile.Write(CStr(Main.NumThreads.Value) + vbLf)
            savefile.Write(CStr(Main.cbxOverwriteFilesOnBatch.Checked) + vbLf)
            savefile.Write(CStr(Main.cbxCloseAfterBatch.Checked) + vbLf)
            savefile.Write(Main.cmbFormat.Text + vbLf)
            savefile.Write(CStr(Main.cbxBG.Checked) + vbLf)
            savefile.Write(CStr(Main.btnBG.BackColor.R) + vbLf)
            savefile.Write(CStr(Main.btnBG.BackColor.G) + vbLf)
            savefile.Write(CStr(Main.btnBG.BackColor.B) + vbLf)
            savefile.Write(CStr(Main.cbxFit.Checked) + vbLf)
            savefile.Write(CStr(Main.cbxMatch.Checked) + vbLf)
            savefile.Write(CStr(Main.cbxResize.Checked) + vbLf)
            savefile.Write(CStr(Main.numWidth.Value) + vbLf)
            savefile.Write(CStr(Main.numHeight.Value) + vbLf)
            savefile.Write(Main.cmbScaling.Text + vbLf)
            savefile.Write(Main.cmbsmoothing.Text + vbLf)
            savefile.Close()
        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub
End Module
