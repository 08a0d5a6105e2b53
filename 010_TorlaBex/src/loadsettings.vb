' Loads warp settings files (*.wrp) into the shared TorlaBex state and the toolbox controls,
' either from a file dialog or from a given path. A file whose first line is "Revision" is handed
' to a reader chosen by its revision number. Any other file is read here in the oldest layout:
' grid sizes, input points, output offsets, then optional trailing fields. After that the matching
' .png is applied as a mask. A separate check reads an install version file to decide a mode flag.
Imports System.IO

Partial Module loadSettings

    Dim ReplaceCommaWithDot As Boolean = False

    ''' <summary>
    ''' Holds the path picked in the dialog. It is set even when loading failed, because
    ''' LoadSettinglfile reports its own errors and does not throw.
    ''' </summary>
    Public LastLoadedFileName As String = ""
    ''' <summary>
    ''' Returns the picked path, or "" when the dialog is cancelled, in which case nothing is
    ''' loaded.
    ''' </summary>
    Public Function loadsettings() As String
        Dim LoadedName As String = ""
        ' Cleared so the dialog does not preselect the previously opened file.
        TorlaBex.lfile.FileName = ""
        TorlaBex.lfile.Multiselect = False
        TorlaBex.lfile.Filter = "Warp Files(*.wrp)|*.wrp"
        If TorlaBex.lfile.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Set before loading, so a later save writes back to the chosen file.
            TorlaBex.CurrentSavePath = TorlaBex.lfile.FileName.ToString
            toolbox.cbxCalibrationMode.Checked = False
            LoadSettinglfile(TorlaBex.lfile.FileName.ToString)
            LastLoadedFileName = TorlaBex.lfile.FileName.ToString
            ' Kept in My.Settings so the last path can be offered again later.
            My.Settings.LoadLastPath = LastLoadedFileName
            LoadedName = LastLoadedFileName
        End If

        Return LoadedName
    End Function
    ''' <summary>
    ''' An empty path does nothing. A file that breaks partway keeps the values already read, and
    ''' every field not yet reached keeps its earlier value. The readers show their own errors;
    ''' any other failure (a bad value outside a reader's Try, a file that cannot be opened) is
    ''' shown here in the same message, except a file that is not there.
    ''' </summary>
    Public Sub LoadSettinglfile(ByVal lfile As String, Optional ByVal ignoreDisplayMode As Boolean = False)
        If Not lfile = "" Then
            Try
                Dim reader As System.IO.StreamReader
                reader = My.Computer.FileSystem.OpenTextFileReader(lfile)
                ' In the versioned layout this line is the literal "Revision". In the oldest
                ' layout it is already the NX value.
                Dim tmpNX As String = reader.ReadLine()

                '''''''''''''''''' backwards compatibilty

                If tmpNX = "Revision" Then
                    ' The implicit String-to-Integer conversion throws on a non-numeric line, and
                    ' the outer handler shows that as the error message.
                    Dim rev As Integer = reader.ReadLine
                    ' The ranges follow on from each other starting at 26, so each revision maps
                    ' to exactly one reader. For example, rev 100 goes to importRev97. Each reader
                    ' gets the open reader positioned after the revision line, and only the
                    ' readers for revision 139 and up receive ignoreDisplayMode.
                    If (rev >= 26) And (rev <= 43) Then
                        importRev26(reader, lfile)
                        Return
                    ElseIf (rev >= 44) And (rev <= 48) Then
                        importRev44(reader, lfile)
                        Return
                    ElseIf (rev >= 49) And (rev <= 52) Then
                        importRev49(reader, lfile)
                        Return
                    ElseIf (rev >= 53) And (rev <= 54) Then

                        importRev53(reader, lfile)
                        Return
                    ElseIf (rev >= 55) And (rev <= 58) Then
                        importRev55(reader, lfile)
                        Return
                    ElseIf (rev >= 59) And (rev <= 61) Then
                        importRev59(reader, lfile)
                        Return
                    ElseIf (rev >= 62) And (rev <= 65) Then
                        importRev62(reader, lfile)
                        Return
                    ElseIf (rev >= 66) And (rev <= 68) Then
                        importRev66(reader, lfile)
                        Return
                    ElseIf (rev >= 69) And (rev <= 76) Then
                        importRev69(reader, lfile)
                        Return
                    ElseIf (rev >= 77) And (rev <= 78) Then
                        importRev77(reader, lfile)
                        Return

                    ElseIf (rev >= 79) And (rev <= 86) Then
                        importRev79(reader, lfile)
                        Return
                    ElseIf (rev >= 87) And (rev <= 92) Then

                        importRev87(reader, lfile)
                        Return
                    ElseIf (rev = 93) Then
                        importRev93(reader, lfile)
                        Return
                    ElseIf (rev >= 94) And (rev <= 96) Then
                        importRev94(reader, lfile)
                        Return
                    ElseIf (rev >= 97) And (rev <= 107) Then
                        importRev97(reader, lfile)
                        Return
                    ElseIf (rev >= 108) And (rev <= 110) Then
                        importRev108(reader, lfile)
                        Return
                    ElseIf (rev >= 111) And (rev <= 130) Then
                        importRev111(reader, lfile)
                        Return
                    ElseIf (rev >= 131) And (rev <= 135) Then
                        importRev131(reader, lfile)
                        Return
                    ElseIf (rev >= 136) And (rev <= 138) Then
                        importRev136(reader, lfile)
                        Return
                    ElseIf (rev >= 139) And (rev <= 192) Then
                        importRev139(reader, lfile, ignoreDisplayMode)
                        Return
                    ElseIf (rev >= 193) Then
                        importRev193(reader, lfile, ignoreDisplayMode)
                        Return
                    Else
                        ' A revision below 26 loads nothing and shows no message.
                        reader.Close()
                        Return
                    End If
                End If

                TorlaBex.NX = tmpNX
                TorlaBex.NY = reader.ReadLine
                TorlaBex.ResolutionX = reader.ReadLine
                TorlaBex.ResolutionY = reader.ReadLine
                ' NumericUpDown.Value throws when the value is outside the control's
                ' Minimum/Maximum. That exception reaches the outer handler after the sizes have
                ' already been stored.
                toolbox.numResX.Value = TorlaBex.ResolutionX
                toolbox.numResY.Value = TorlaBex.ResolutionY
                ' Both bounds are inclusive, so the grid has (NX+1)*(NY+1) points of two lines
                ' each. For example, NX=3 and NY=2 give 12 points, which is 24 lines.
                For x As Integer = 0 To TorlaBex.NX
                    For y As Integer = 0 To TorlaBex.NY
                        TorlaBex.InP(x, y).x = reader.ReadLine
                        TorlaBex.InP(x, y).y = reader.ReadLine
                    Next
                Next

                ' The output grid is also inclusive: (ResolutionX+1)*(ResolutionY+1) entries, each
                ' an xoffset line then a yoffset line.
                For x As Integer = 0 To TorlaBex.ResolutionX
                    For y As Integer = 0 To TorlaBex.ResolutionY
                        TorlaBex.OutP(x, y).xoffset = reader.ReadLine
                        TorlaBex.OutP(x, y).yoffset = reader.ReadLine
                    Next
                Next
                ' A failure anywhere in these trailing fields is swallowed. Fields already read
                ' keep their new values, the rest keep their old ones, and the control updates
                ' below still run.
                Try
                    TorlaBex.ScreenID = reader.ReadLine
                    TorlaBex.ShowScreenID = reader.ReadLine
                    TorlaBex.ShowIP = reader.ReadLine
                    TorlaBex.Precision = reader.ReadLine
                    TorlaBex.TextureFile = reader.ReadLine
                    TorlaBex.INVX = reader.ReadLine
                    TorlaBex.INVY = reader.ReadLine
                    TorlaBex.Zfactor = reader.ReadLine
                    TorlaBex.XOffset = reader.ReadLine
                    TorlaBex.YOffset = reader.ReadLine
                    TorlaBex.StrechedMode = reader.ReadLine
                    TorlaBex.StrechedOrientation = reader.ReadLine
                    For x As Integer = 0 To TorlaBex.ResolutionX
                        For y As Integer = 0 To TorlaBex.ResolutionY
                            TorlaBex.OutP(x, y).NotInUse = reader.ReadLine
                            ' The texture coordinates are rebuilt from the grid position, not read
                            ' from the file. For example, with ResolutionX=4 and ResolutionY=4,
                            ' the point (1,1) gets u=0.25 and v=0.75, so v runs from 1 at row 0
                            ' down to 0 at the last row.
                            TorlaBex.OutP(x, y).u = x * 1 / TorlaBex.ResolutionX
                            TorlaBex.OutP(x, y).v = 1 - (y * 1 / TorlaBex.ResolutionY)
                            TorlaBex.OutP(x, y).uoffset = 0
                            TorlaBex.OutP(x, y).voffset = 0
                        Next
                    Next
                    TorlaBex.PBIP = reader.ReadLine
                    TorlaBex.PBDomain = reader.ReadLine
                Catch ex As Exception

                End Try
                ' The file is released before the UI work, so a later failure does not leave it
                ' open.
                reader.Close()
                toolbox.numID.Value = TorlaBex.ScreenID
                toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
                toolbox.cbxIP.Checked = TorlaBex.ShowIP
                toolbox.numPrecision.Value = TorlaBex.Precision
                toolbox.cbxInvX.Checked = TorlaBex.INVX
                toolbox.cbxInvY.Checked = TorlaBex.INVY
                toolbox.numZoom.Value = TorlaBex.Zfactor
                toolbox.numXOff.Value = TorlaBex.XOffset
                toolbox.numYOff.Value = TorlaBex.YOffset
                TorlaBex.UpdateTextureFile()
                ' An orientation other than "Left" or "Right" leaves the window where it is.
                If TorlaBex.StrechedMode Then
                    Select Case TorlaBex.StrechedOrientation
                        Case "Left"
                            TorlaBex.MeToLeft(False)
                        Case "Right"
                            TorlaBex.MeToRight(False)
                    End Select
                End If
                TorlaBex.changesmade = True
                TorlaBex.Invalidate()
                TorlaBex.Focus()
                TorlaBex.exitwithsave = False
                Dim tmp As String = lfile
                ' Drops the last three characters so that "png" can be appended, for example
                ' "scene.wrp" becomes "scene.png".
                tmp = tmp.Substring(0, tmp.Length - 3)

                Try
                    Dim img As Bitmap = New Bitmap(tmp + "png")
                    ' The mask is drawn scaled to the mask canvas size over a white background. A
                    ' missing or unreadable png is ignored, so the load still counts as complete.
                    Dim newimage As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
                    Dim g As Graphics = Graphics.FromImage(CType(newimage, Image))
                    g.Clear(Color.White)

                    g.DrawImage(img, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
                    ' Disposing the loaded bitmap releases the png file. Only the redrawn copy is
                    ' passed on.
                    img.Dispose()

                    MaskCanvas.ApplyMaskToBG(newimage)
                Catch ex As Exception

                End Try


            Catch ex As IO.FileNotFoundException
                ' A file that is gone (a last-used or recent project since deleted) loads nothing.
            Catch ex As Exception
                Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the version text contains "server" or "manager", checked
    ''' case-insensitively. "server" is tested before "player", so text containing both returns
    ''' True. A missing file, a read error or no match returns False.
    ''' </summary>
    Public Function CheckWarp3D() As Boolean


        Try
            If File.Exists(Windows.Forms.Application.StartupPath + "\Data\config\version.txt") Then

                Dim reader As System.IO.StreamReader
                Dim version As String
                reader = My.Computer.FileSystem.OpenTextFileReader(Windows.Forms.Application.StartupPath + "\Data\config\version.txt")
                version = reader.ReadToEnd
                reader.Close()
                If version.ToLower.Contains("server") Then
                    Return True
                End If
                If version.ToLower.Contains("player") Then
                    Return False
                End If

                If version.ToLower.Contains("manager") Then
                    Return True
                End If

            Else
                Return False
            End If
        Catch

            Return False
        End Try

        Return False

    End Function


End Module
