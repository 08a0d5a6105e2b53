' Saves the form's last file, input and output folders, single-or-batch mode and high-performance
' flag to a Unicode text file, one per line, and restores them into the controls. Both methods use
' the same five-line order, so they must change together.
Imports System.IO.File

Module LoadSaveSettings

    Dim loadfile As System.IO.StreamReader
    Dim savefile As System.IO.StreamWriter

    Sub LoadSettings()
        Try
            ' If the file is missing or unreadable, the empty Catch leaves the form's defaults; a
            ' failure midway leaves earlier lines applied.
            loadfile = My.Computer.FileSystem.OpenTextFileReader("ImageConverterSettings.dat", System.Text.Encoding.Unicode)
            Main.txtFile.Text = loadfile.ReadLine()
            Main.LastFileFolder = Main.txtFile.Text
            Main.txtInputFolder.Text = loadfile.ReadLine()
            Main.lastsourceFolder = Main.txtInputFolder.Text
            Main.txtOutputFolder.Text = loadfile.ReadLine()
            Main.lasttargetFolder = Main.txtOutputFolder.Text
            ' CStr of a Boolean gives "True" or "False"; any other line, including a missing one,
            ' selects batch mode.
            If loadfile.ReadLine() = "True" Then
                Main.rbSingle.Checked = True
            Else
                Main.rbBatch.Checked = True
            End If
            If loadfile.ReadLine() = "True" Then
                Main.cbxHighPerformance.Checked = True
            Else
                Main.cbxHighPerformance.Checked = False
            End If

            loadfile.Close()
        Catch ex As Exception

        End Try
    End Sub

    Sub SaveSettings()
        Try
            savefile = My.Computer.FileSystem.OpenTextFileWriter("ImageConverterSettings.dat", False, System.Text.Encoding.Unicode)
            ' Each value ends in vbLf, which ReadLine treats as a line break.
            savefile.Write(Main.txtFile.Text + vbLf)
            savefile.Write(Main.txtInputFolder.Text + vbLf)
            savefile.Write(Main.txtOutputFolder.Text + vbLf)
            savefile.Write(CStr(Main.rbSingle.Checked) + vbLf)
            savefile.Write(CStr(Main.cbxHighPerformance.Checked) + vbLf)
            savefile.Close()
        Catch ex As Exception

        End Try
    End Sub
End Module
