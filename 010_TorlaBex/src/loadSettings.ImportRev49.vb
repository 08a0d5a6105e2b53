' Restores a saved project from a line-per-value text stream, then mirrors the loaded values into
' the toolbox controls and the main canvas. The stream holds the grid and point data, display
' options, a background image path, the mesh items, and Art-Net and link settings. Every value is
' taken by position, so the order of ReadLine calls here must match the order the writer used. A
' failure in the later part shows a message but keeps the values already read, and a PNG with the
' same base name as the settings file is applied as the background mask.
Imports System.IO
Imports System.Windows.Forms
Imports System.Threading


Partial Module loadSettings

    ''' <summary>
    ''' The caller's reader is closed here, and lfile is used only to locate the companion mask
    ''' image.
    ''' </summary>
    Private Sub importRev49(ByRef loadfile As StreamReader, ByVal lfile As String)
        Dim tmpArtInputEnabled As Boolean
        ' ReadLine strings are converted implicitly into numeric and boolean properties, so the
        ' user's culture decides the decimal separator while parsing. The end of the method
        ' switches both cultures back to invariant.
        Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.CurrentCulture
        Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.CurrentUICulture

        'Reading data from loadfile to variables - Note that reading Steps MUST be consistent with the writing steps!
        TorlaBex.NX = loadfile.ReadLine()

        TorlaBex.NY = loadfile.ReadLine()

        TorlaBex.ResolutionX = loadfile.ReadLine()

        TorlaBex.ResolutionY = loadfile.ReadLine()

        ' These reads sit outside any Try, so a value outside the control's Minimum/Maximum or an
        ' unparsable line here goes straight to the caller and the reader is not closed.
        toolbox.numResX.Value = TorlaBex.ResolutionX

        toolbox.numResY.Value = TorlaBex.ResolutionY

        ' Both bounds are inclusive, so NX=3 and NY=2 give 4*3=12 points, which is 24 lines of x
        ' and y.
        For i As Integer = 0 To TorlaBex.NX
            For j As Integer = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = loadfile.ReadLine()
                TorlaBex.InP(i, j).y = loadfile.ReadLine()
            Next
        Next

        ' The output grid is also inclusive, with two offset lines per point.
        For i As Integer = 0 To TorlaBex.ResolutionX
            For j As Integer = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).xoffset = loadfile.ReadLine()
                TorlaBex.OutP(i, j).yoffset = loadfile.ReadLine()
            Next
        Next

        TorlaBex.changesmade = True

        ' From here on, a bad or missing line shows the error message and skips the remaining
        ' reads. The toolbox update below still runs with whatever was loaded.
        Try
            TorlaBex.ScreenID = loadfile.ReadLine()

            TorlaBex.ShowScreenID = loadfile.ReadLine()

            TorlaBex.ShowIP = loadfile.ReadLine()

            TorlaBex.Precision = loadfile.ReadLine()

            TorlaBex.TextureFile = loadfile.ReadLine()

            TorlaBex.INVX = loadfile.ReadLine()

            TorlaBex.INVY = loadfile.ReadLine()

            TorlaBex.DrawBackGround = loadfile.ReadLine()

            TorlaBex.BGTextureFile = loadfile.ReadLine()

            ' A missing or unreadable background image is ignored silently, and reading continues
            ' with Zfactor.
            Try
                TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
                TorlaBex.changesmade = True
                If TorlaBex.DrawBackGround Then
                    TorlaBex.ShowBG()
                Else
                    TorlaBex.HideBG()
                End If
            Catch ex As Exception

            End Try

            TorlaBex.Zfactor = loadfile.ReadLine()

            TorlaBex.Aspectfactor = loadfile.ReadLine()

            TorlaBex.XOffset = loadfile.ReadLine()

            TorlaBex.YOffset = loadfile.ReadLine()

            TorlaBex.ZOffset = loadfile.ReadLine()

            TorlaBex.StrechedMode = loadfile.ReadLine()

            TorlaBex.StrechedOrientation = loadfile.ReadLine()

            For i As Integer = 0 To TorlaBex.ResolutionX
                For j As Integer = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).NotInUse = loadfile.ReadLine()
                Next
            Next

            ' The existing meshes are removed from the renderer and the collection first, so
            ' loaded items replace them rather than being added to them.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()

            TorlaBex.MeshCol.Clear()

            TorlaBex.MeshIndex = loadfile.ReadLine()
            '------------------------------------------------Meshitem restore
            Dim Meshitemcount = loadfile.ReadLine
            For mc As Integer = 1 To Meshitemcount
                Dim MI As New MeshItem

                MI.Name = loadfile.ReadLine
                ' The type is not stored in the file, so every restored item is an FFD mesh.
                MI.Type = TorlaBex.Meshtypes.FFDMesh

                MI.NX = loadfile.ReadLine
                MI.NY = loadfile.ReadLine

                MI.ResolutionX = loadfile.ReadLine
                MI.ResolutionY = loadfile.ReadLine


                MI.XOffset = loadfile.ReadLine
                MI.YOffset = loadfile.ReadLine

                MI.ZOffset = loadfile.ReadLine
                MI.Zfactor = loadfile.ReadLine

                MI.Aspectfactor = loadfile.ReadLine
                For i As Integer = 0 To MI.NX
                    For j As Integer = 0 To MI.NY
                        MI.InP(i, j).x = loadfile.ReadLine()
                        MI.InP(i, j).y = loadfile.ReadLine()
                    Next
                Next

                For i As Integer = 0 To MI.ResolutionX
                    For j As Integer = 0 To MI.ResolutionY
                        ' Each output point uses seven lines in this fixed order: NotInUse,
                        ' xoffset, yoffset, u, v, uoffset, voffset.
                        MI.OutP(i, j).NotInUse = loadfile.ReadLine()
                        MI.OutP(i, j).xoffset = loadfile.ReadLine()
                        MI.OutP(i, j).yoffset = loadfile.ReadLine()

                        MI.OutP(i, j).u = loadfile.ReadLine()
                        MI.OutP(i, j).v = loadfile.ReadLine()

                        MI.OutP(i, j).uoffset = loadfile.ReadLine()
                        MI.OutP(i, j).voffset = loadfile.ReadLine()
                    Next
                Next
                ' Items are keyed by name, so a duplicate name makes Add throw, and the outer
                ' Catch reports it.
                TorlaBex.MeshCol.Add(MI, MI.Name)
                TorlaBex.InitWithCurrentWarpItem(MI.Name)

            Next

            ' The current mesh is selected only after all items are added, so its name can resolve
            ' in MeshCol.
            TorlaBex.CurrentMeshName = loadfile.ReadLine
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = loadfile.ReadLine
            ' The enabled flag is held locally until the controls are set, then applied through
            ' SwitchArtnet.
            tmpArtInputEnabled = loadfile.ReadLine
            ArtnetInput.InputSubnet = loadfile.ReadLine
            ArtnetInput.InputUniverse = loadfile.ReadLine
            ArtnetInput.InputStartAddress = loadfile.ReadLine

            SolvoToSiteID = loadfile.ReadLine
            SolvoToDeviceID = loadfile.ReadLine
            SolvoToEnabled = loadfile.ReadLine
        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

        ' The reader is closed here even after a caught read error, because the Catch does not
        ' rethrow.
        loadfile.Close()

        toolbox.numID.Value = TorlaBex.ScreenID
        toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
        toolbox.cbxIP.Checked = TorlaBex.ShowIP
        toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
        toolbox.numPrecision.Value = TorlaBex.Precision
        toolbox.cbxInvX.Checked = TorlaBex.INVX
        toolbox.cbxInvY.Checked = TorlaBex.INVY
        toolbox.numZoom.Value = TorlaBex.Zfactor
        toolbox.numAspect.Value = TorlaBex.Aspectfactor
        toolbox.numXOff.Value = TorlaBex.XOffset
        toolbox.numYOff.Value = TorlaBex.YOffset
        ' The spinner shows the negated Z offset, so a stored ZOffset of -2.5 displays as 2.5.
        toolbox.numZ.Value = -1 * (TorlaBex.ZOffset)
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

        toolbox.numArtSubnet.Value = ArtnetInput.InputSubnet
        toolbox.numArtUniverse.Value = ArtnetInput.InputUniverse
        toolbox.numArtStart.Value = ArtnetInput.InputStartAddress

        toolbox.SwitchArtnet(tmpArtInputEnabled)
        toolbox.cbxEnableArtnet.Checked = tmpArtInputEnabled
        toolbox.cbxPBLink.Checked = SolvoToEnabled
        toolbox.numSite.Value = SolvoToSiteID
        toolbox.numDevice.Value = SolvoToDeviceID
        TorlaBex.UpdateTextureFile()

        ' The stored orientation string picks the layout, and a string that matches no case leaves
        ' the layout unchanged.
        If TorlaBex.StrechedMode = True Then
            Select Case TorlaBex.StrechedOrientation
                Case "Left"
                    TorlaBex.MeToLeft(False)
                Case "Right"
                    TorlaBex.MeToRight(False)
                Case "Q1"
                    TorlaBex.MeToQ1(False)
                Case "Q2"
                    TorlaBex.MeToQ2(False)
                Case "Q3"
                    TorlaBex.MeToQ3(False)
                Case "Q4"
                    TorlaBex.MeToQ4(False)

                Case "T1"
                    TorlaBex.MeToTripple1(False)
                Case "T2"
                    TorlaBex.MeToTripple2(False)
                Case "T3"
                    TorlaBex.MeToTripple3(False)

            End Select
        End If

        toolbox.RefreshMeshList()

        TorlaBex.changesmade = True

        TorlaBex.Invalidate()

        TorlaBex.Focus()

        ' The flags mark the loaded state as changed but not yet saved.
        TorlaBex.exitwithsave = False

        'redo masking

        Dim filename As String = lfile
        ' The last three characters are dropped and "png" is appended, so "show.txt" becomes
        ' "show.png". This assumes a three-letter extension.
        filename = filename.Substring(0, filename.Length - 3)
        Try
            Dim maskImage As Bitmap = New Bitmap(filename + "png")
            'copy bitmap to one same size as TorlaBex Canvas
            Dim NewMask As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim gr As Graphics
            gr = Graphics.FromImage(NewMask)
            ' The mask starts white, then the image is stretched over the full canvas size, so
            ' every pixel comes from the file.
            gr.Clear(Color.White)
            gr.DrawImage(maskImage, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            ' The source bitmap is released once it has been copied. A missing mask file skips
            ' masking without a message.
            maskImage.Dispose()
            'calling ApplyMask with New BG Mask
            MaskCanvas.ApplyMaskToBG(NewMask)
        Catch ex As Exception
            'mask image file could not be loaded
        End Try

        'reset culture setting back to Developpers default
        Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.InvariantCulture
    End Sub

End Module
