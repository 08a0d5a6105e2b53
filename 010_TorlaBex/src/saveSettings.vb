''' <summary>
''' Writes the whole project to a plain-text file with one value per line, then stores a mask image
''' beside it. savesettings picks the target path, either the one passed in or one chosen in the
''' main form's save dialog, and records it in the application settings. It then calls
''' saveSettinglfile and reports success only by checking that the file exists afterwards.
''' saveSettinglfile reads state from the main form, the toolbox, and the Art-Net and SolvoTo
''' objects, and writes scalars, grids sized by counts written just before them, and bracketed
''' sections. Nothing but a value's position identifies it, so any reader must take the lines in
''' exactly this order.
''' </summary>
Module saveSettings
    ''' <summary>
    ''' An empty ifilename means Save As: a dialog asks for the path. Returns False when that
    ''' dialog is cancelled or the file could not be written. choosenfilename is set only on the
    ''' dialog path.
    ''' </summary>
    Public Function savesettings(ByVal ifilename As String, ByRef choosenfilename As String) As Boolean
        ' On the dialog path the chosen file also becomes the form's CurrentSavePath; a path
        ' passed in only updates the last-path setting.
        If ifilename = "" Then
            With TorlaBex
                .sfile.Filter = "Warp Files(*.wrp)|*.wrp"
                ' Clearing FileName keeps the dialog from opening with a name left over from an
                ' earlier save.
                .sfile.FileName = ""
                If .sfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    .CurrentSavePath = .sfile.FileName.ToString
                    My.Settings.LoadLastPath = .sfile.FileName.ToString
                    choosenfilename = .sfile.FileName.ToString
                    saveSettinglfile(.sfile.FileName.ToString)
                    ' Existence is the success test because saveSettinglfile deletes any old file
                    ' first. If the writer then fails to open, no file is left and False is
                    ' returned.
                    If Not My.Computer.FileSystem.FileExists(.sfile.FileName.ToString) Then Return False
                    ' Cleared only once the file is confirmed on disk, so a failed write leaves
                    ' the flag as it was.
                    .exitwithsave = False
                Else
                    Return False
                End If
            End With
        Else
            ' The setting is updated before writing, so it changes even when the write then fails.
            My.Settings.LoadLastPath = ifilename
            ' Unlike the dialog path, this path does not change CurrentSavePath.
            saveSettinglfile(ifilename)
            If Not My.Computer.FileSystem.FileExists(ifilename) Then Return False
            TorlaBex.exitwithsave = False
        End If
        Return True
    End Function
    Sub saveSettinglfile(ByVal lfile As String)
        ' An empty path writes nothing, and the caller's existence check then fails.
        If lfile = "" Then Exit Sub
        ' The writer below opens in append mode (second argument True), so deleting first makes
        ' every save start from an empty file rather than adding to old content.
        If My.Computer.FileSystem.FileExists(lfile) Then
            My.Computer.FileSystem.DeleteFile(lfile)
        End If

        Dim fileWriter As IO.StreamWriter
        Try
            ' UTF-8 without a byte order mark keeps non-ASCII characters in names and paths, writes
            ' ASCII text byte for byte as before, and is what the loader reads by default. If opening
            ' fails, the method returns without writing the file or storing the mask.
            fileWriter = My.Computer.FileSystem.OpenTextFileWriter(lfile, True, New System.Text.UTF8Encoding(False))
        Catch e As Exception
            Exit Sub
        End Try


        ' Header: the literal word, the revision value, then the format number 1.23.
        fileWriter.WriteLine("Revision")
        fileWriter.WriteLine(TorlaBex.Rev)
        ' WriteLine on a Double formats with the thread's current culture, so the decimal
        ' separator in the file follows the machine's regional settings.
        Dim fversion As Double = 1.23
        fileWriter.WriteLine(fversion)

        ' The grid sizes are written before the grids so a reader can size its arrays before
        ' reading points.
        fileWriter.WriteLine(TorlaBex.NX)
        fileWriter.WriteLine(TorlaBex.NY)
        fileWriter.WriteLine(TorlaBex.ResolutionX)
        fileWriter.WriteLine(TorlaBex.ResolutionY)

        ' Both bounds are inclusive. With NX = 3 and NY = 2 there are 4 × 3 = 12 points, giving 36
        ' lines of x, y, z.
        For i As Integer = 0 To TorlaBex.NX
            For k As Integer = 0 To TorlaBex.NY
                fileWriter.WriteLine(TorlaBex.InP(i, k).x)
                fileWriter.WriteLine(TorlaBex.InP(i, k).y)
                fileWriter.WriteLine(TorlaBex.InP(i, k).z)
            Next
        Next
        ' Six lines per output point. With ResolutionX = ResolutionY = 10 that is 121 points and
        ' 726 lines, in i-outer, k-inner order.
        For i As Integer = 0 To TorlaBex.ResolutionX
            For k As Integer = 0 To TorlaBex.ResolutionY
                fileWriter.WriteLine(TorlaBex.OutP(i, k).InitX)
                fileWriter.WriteLine(TorlaBex.OutP(i, k).InitY)
                fileWriter.WriteLine(TorlaBex.OutP(i, k).InitZ)
                fileWriter.WriteLine(TorlaBex.OutP(i, k).xoffset)
                fileWriter.WriteLine(TorlaBex.OutP(i, k).yoffset)
                fileWriter.WriteLine(TorlaBex.OutP(i, k).zoffset)
            Next
        Next
        ' A fixed run of single-line display and transform settings follows; adding or moving one
        ' shifts every later line.
        fileWriter.WriteLine(TorlaBex.ScreenID)
        fileWriter.WriteLine(TorlaBex.ShowScreenID)
        fileWriter.WriteLine(TorlaBex.ShowIP)
        fileWriter.WriteLine(TorlaBex.Precision)
        fileWriter.WriteLine(TorlaBex.TextureFile)
        fileWriter.WriteLine(TorlaBex.INVX)
        fileWriter.WriteLine(TorlaBex.INVY)
        fileWriter.WriteLine(TorlaBex.SWAPXY)
        fileWriter.WriteLine(TorlaBex.DrawBackGround)
        fileWriter.WriteLine(TorlaBex.BGTextureFile)
        fileWriter.WriteLine(TorlaBex.Zfactor)
        fileWriter.WriteLine(TorlaBex.Aspectfactor)
        fileWriter.WriteLine(TorlaBex.XOffset)
        fileWriter.WriteLine(TorlaBex.YOffset)
        fileWriter.WriteLine(TorlaBex.ZOffset)
        fileWriter.WriteLine(TorlaBex.StrechedMode)
        fileWriter.WriteLine(TorlaBex.StrechedOrientation)


        ' The main window's screen position and size.
        fileWriter.WriteLine(TorlaBex.Location.X)
        fileWriter.WriteLine(TorlaBex.Location.Y)
        fileWriter.WriteLine(TorlaBex.Size.Width)
        fileWriter.WriteLine(TorlaBex.Size.Height)

        ' The NotInUse flags for the main grid come in a separate pass after the window geometry,
        ' using the same traversal order as the earlier OutP pass.
        For i As Integer = 0 To TorlaBex.ResolutionX
            For k As Integer = 0 To TorlaBex.ResolutionY
                fileWriter.WriteLine(TorlaBex.OutP(i, k).NotInUse)
            Next
        Next

        ' Object section: the selected index, the item count, then each item's fields.
        fileWriter.WriteLine("[ObjectStart]")
        fileWriter.WriteLine(TorlaBex.MeshIndex)
        fileWriter.WriteLine(TorlaBex.MeshCol.Count)
        For Each cItem1 As MeshItem In TorlaBex.MeshCol
            ' The Type is stored as its ToString text.
            fileWriter.WriteLine(cItem1.Type.ToString)
            fileWriter.WriteLine(cItem1.Name)
            fileWriter.WriteLine(cItem1.NX)
            fileWriter.WriteLine(cItem1.NY)
            fileWriter.WriteLine(cItem1.ResolutionX)
            fileWriter.WriteLine(cItem1.ResolutionY)
            fileWriter.WriteLine(cItem1.XOffset)
            fileWriter.WriteLine(cItem1.YOffset)
            fileWriter.WriteLine(cItem1.ZOffset)
            fileWriter.WriteLine(cItem1.Zfactor)
            fileWriter.WriteLine(cItem1.Aspectfactor)
            fileWriter.WriteLine(cItem1.ShowInRenderer)
            ' The data written depends on substrings of Name, not on Type. "Mesh" adds grid data
            ' and "3d" adds geometry; a name with both writes both, and a name with neither writes
            ' only the header lines above. String.Contains is ordinal, so case matters.
            If cItem1.Name.Contains("Mesh") = True Then
                For i As Integer = 0 To cItem1.NX
                    For k As Integer = 0 To cItem1.NY
                        fileWriter.WriteLine(cItem1.InP(i, k).x)
                        fileWriter.WriteLine(cItem1.InP(i, k).y)
                        fileWriter.WriteLine(cItem1.InP(i, k).z)
                    Next
                Next
                ' Here each point takes eleven lines, with NotInUse inline as the fourth value
                ' plus u/v texture values, unlike the six-line main grid.
                For i As Integer = 0 To cItem1.ResolutionX
                    For k As Integer = 0 To cItem1.ResolutionY
                        fileWriter.WriteLine(cItem1.OutP(i, k).InitX)
                        fileWriter.WriteLine(cItem1.OutP(i, k).InitY)
                        fileWriter.WriteLine(cItem1.OutP(i, k).InitZ)
                        fileWriter.WriteLine(cItem1.OutP(i, k).NotInUse)
                        fileWriter.WriteLine(cItem1.OutP(i, k).xoffset)
                        fileWriter.WriteLine(cItem1.OutP(i, k).yoffset)
                        fileWriter.WriteLine(cItem1.OutP(i, k).zoffset)
                        fileWriter.WriteLine(cItem1.OutP(i, k).u)
                        fileWriter.WriteLine(cItem1.OutP(i, k).v)
                        fileWriter.WriteLine(cItem1.OutP(i, k).uoffset)
                        fileWriter.WriteLine(cItem1.OutP(i, k).voffset)

                    Next
                Next
            End If

            ' Each list is preceded by its count. Positions and normals take three lines per
            ' entry, texture coordinates two; eight positions give 1 + 24 lines.
            If cItem1.Name.Contains("3d") = True Then
                fileWriter.WriteLine(cItem1.Out3dsGeometry3D.Positions.Count)
                For i As Integer = 0 To cItem1.Out3dsGeometry3D.Positions.Count - 1
                    fileWriter.WriteLine(cItem1.Out3dsGeometry3D.Positions(i).X)
                    fileWriter.WriteLine(cItem1.Out3dsGeometry3D.Positions(i).Y)
                    fileWriter.WriteLine(cItem1.Out3dsGeometry3D.Positions(i).Z)
                Next
                fileWriter.WriteLine(cItem1.Out3dsGeometry3D.TriangleIndices.Count)
                For i As Integer = 0 To cItem1.Out3dsGeometry3D.TriangleIndices.Count - 1
                    fileWriter.WriteLine(cItem1.Out3dsGeometry3D.TriangleIndices(i))
                Next
                fileWriter.WriteLine(cItem1.Out3dsGeometry3D.Normals.Count)
                For i As Integer = 0 To cItem1.Out3dsGeometry3D.Normals.Count - 1
                    fileWriter.WriteLine(cItem1.Out3dsGeometry3D.Normals(i).X)
                    fileWriter.WriteLine(cItem1.Out3dsGeometry3D.Normals(i).Y)
                    fileWriter.WriteLine(cItem1.Out3dsGeometry3D.Normals(i).Z)
                Next
                fileWriter.WriteLine(cItem1.Out3dsGeometry3D.TextureCoordinates.Count)
                For i As Integer = 0 To cItem1.Out3dsGeometry3D.TextureCoordinates.Count - 1
                    fileWriter.WriteLine(cItem1.Out3dsGeometry3D.TextureCoordinates(i).X)
                    fileWriter.WriteLine(cItem1.Out3dsGeometry3D.TextureCoordinates(i).Y)
                Next
            End If

        Next
        ' The current mesh name comes after all items, just before the closing marker.
        fileWriter.WriteLine(TorlaBex.CurrentMeshName)
        fileWriter.WriteLine("[ObjectEnd]")

        ' Marker section, laid out like the object section: index, count, then per-marker fields.
        fileWriter.WriteLine("[MarkersStart]")
        fileWriter.WriteLine(TorlaBex.MarkerIndex)
        fileWriter.WriteLine(TorlaBex.MarkerCol.Count)
        For Each mItem1 As MarkerItem In TorlaBex.MarkerCol
            fileWriter.WriteLine(mItem1.Name)
            fileWriter.WriteLine(mItem1.Center.X)
            fileWriter.WriteLine(mItem1.Center.Y)
            fileWriter.WriteLine(mItem1.Center.Z)
            fileWriter.WriteLine(mItem1.Radius)
            ' The colour is stored as three channel bytes; alpha is not written.
            fileWriter.WriteLine(mItem1.Colour.R)
            fileWriter.WriteLine(mItem1.Colour.G)
            fileWriter.WriteLine(mItem1.Colour.B)
            fileWriter.WriteLine(mItem1.ScreenPoint.X)
            fileWriter.WriteLine(mItem1.ScreenPoint.Y)
        Next
        ' This checkbox is written here and again in the toolbox block below; both positions
        ' belong to the layout.
        fileWriter.WriteLine(General.toolbox.cbxShow3DMarker.Checked)
        fileWriter.WriteLine("[MarkersEnd]")
        ' These two values follow the closing marker, outside any bracketed section.
        fileWriter.WriteLine(TorlaBex.PBIP)
        fileWriter.WriteLine(TorlaBex.PBDomain)

        ' Art-Net input settings, then SolvoTo settings, four lines each.
        fileWriter.WriteLine(CreateArtnetInput.ArtnetInput.ArtnetActive)
        fileWriter.WriteLine(CreateArtnetInput.ArtnetInput.InputSubnet)
        fileWriter.WriteLine(CreateArtnetInput.ArtnetInput.InputUniverse)
        fileWriter.WriteLine(CreateArtnetInput.ArtnetInput.InputStartAddress)
        fileWriter.WriteLine(SolvoTo.SolvoToSiteID)
        fileWriter.WriteLine(SolvoTo.SolvoToDeviceID)
        fileWriter.WriteLine(SolvoTo.SolvoToEnabled)
        fileWriter.WriteLine(SolvoTo.SolvoToInterval)

        ' The camera section records the toolbox controls' current Values, independent of the
        ' saved camera list below.
        fileWriter.WriteLine("[CameraStart]")
        fileWriter.WriteLine(General.toolbox.numCamX.Value)
        fileWriter.WriteLine(General.toolbox.numCamY.Value)
        fileWriter.WriteLine(General.toolbox.numCamZ.Value)

        fileWriter.WriteLine(General.toolbox.numLookX.Value)
        fileWriter.WriteLine(General.toolbox.numLookY.Value)
        fileWriter.WriteLine(General.toolbox.numLookZ.Value)

        fileWriter.WriteLine(General.toolbox.numCamFOV.Value)
        fileWriter.WriteLine(General.toolbox.numCamRoll.Value)
        fileWriter.WriteLine(General.toolbox.numCamAspect.Value)
        fileWriter.WriteLine(General.toolbox.numLensX.Value)
        fileWriter.WriteLine(General.toolbox.numLensY.Value)
        fileWriter.WriteLine(General.toolbox.numCamNear.Value)
        fileWriter.WriteLine(General.toolbox.numCamFar.Value)


        fileWriter.WriteLine("[CameraEnd]")
        ' Grid and background colours, as R, G, B lines, follow the camera section.
        fileWriter.WriteLine(General.toolbox.btnGridCol.BackColor.R)
        fileWriter.WriteLine(General.toolbox.btnGridCol.BackColor.G)
        fileWriter.WriteLine(General.toolbox.btnGridCol.BackColor.B)
        fileWriter.WriteLine(General.toolbox.btnBGCol.BackColor.R)
        fileWriter.WriteLine(General.toolbox.btnBGCol.BackColor.G)
        fileWriter.WriteLine(General.toolbox.btnBGCol.BackColor.B)


        ' The camera list uses the same index, count, items pattern as meshes and markers.
        fileWriter.WriteLine(TorlaBex.CamIndex)
        fileWriter.WriteLine(TorlaBex.CamCol.Count)
        For Each cItem1 As CamItem In TorlaBex.CamCol
            fileWriter.WriteLine(cItem1.Name)
            fileWriter.WriteLine(cItem1.XPos)
            fileWriter.WriteLine(cItem1.YPos)
            fileWriter.WriteLine(cItem1.ZPos)
            fileWriter.WriteLine(cItem1.LookAtXPos)
            fileWriter.WriteLine(cItem1.LookAtYPos)
            fileWriter.WriteLine(cItem1.LookAtZPos)
            fileWriter.WriteLine(cItem1.LensShiftX)
            fileWriter.WriteLine(cItem1.LensShiftY)
            fileWriter.WriteLine(cItem1.Near)
            fileWriter.WriteLine(cItem1.Far)
            fileWriter.WriteLine(cItem1.FOV)
            fileWriter.WriteLine(cItem1.Lens)
            fileWriter.WriteLine(cItem1.Roll)
            fileWriter.WriteLine(cItem1.Aspect)
            fileWriter.WriteLine(cItem1.PBCamSite)
            fileWriter.WriteLine(cItem1.PBCamDevice)
            fileWriter.WriteLine(cItem1.PBLightSite)
            fileWriter.WriteLine(cItem1.PBLightDevice)
        Next
        ' The rest is flat toolbox state: checkbox Checked flags, numeric Values and button
        ' colours as RGB triples, in a fixed order.
        fileWriter.WriteLine(TorlaBex.CurrentCamName)
        fileWriter.WriteLine(General.toolbox.cbxFlipH.Checked)
        fileWriter.WriteLine(General.toolbox.cbxFlipV.Checked)
        fileWriter.WriteLine(General.toolbox.numOpacity.Value)
        fileWriter.WriteLine(General.toolbox.cbxSoftSelection.Checked)
        fileWriter.WriteLine(General.toolbox.numSoftSelectionRange.Value)
        fileWriter.WriteLine(General.toolbox.btnSoftSelCol.BackColor.R)
        fileWriter.WriteLine(General.toolbox.btnSoftSelCol.BackColor.G)
        fileWriter.WriteLine(General.toolbox.btnSoftSelCol.BackColor.B)
        fileWriter.WriteLine(General.toolbox.cbxCrossHairShow.Checked)
        fileWriter.WriteLine(General.toolbox.numCrossHairSize.Value)
        fileWriter.WriteLine(General.toolbox.btnCrossHairColor.BackColor.R)
        fileWriter.WriteLine(General.toolbox.btnCrossHairColor.BackColor.G)
        fileWriter.WriteLine(General.toolbox.btnCrossHairColor.BackColor.B)
        fileWriter.WriteLine(General.toolbox.cbxBackFaceSelection.Checked)
        fileWriter.WriteLine(General.toolbox.btnLightCol.BackColor.R)
        fileWriter.WriteLine(General.toolbox.btnLightCol.BackColor.G)
        fileWriter.WriteLine(General.toolbox.btnLightCol.BackColor.B)
        fileWriter.WriteLine(General.toolbox.cbxBorder.Checked)
        fileWriter.WriteLine(General.toolbox.cbxOrigin.Checked)
        fileWriter.WriteLine(General.toolbox.cbxGrid.Checked)
        fileWriter.WriteLine(General.toolbox.cbxGizmo.Checked)
        fileWriter.WriteLine(General.toolbox.cbxBounds.Checked)
        fileWriter.WriteLine(General.toolbox.cbxFFD.Checked)
        fileWriter.WriteLine(General.toolbox.cbxMesh.Checked)
        fileWriter.WriteLine(General.toolbox.cbxVertex.Checked)
        fileWriter.WriteLine(General.toolbox.cbxVertexCross.Checked)
        fileWriter.WriteLine(General.toolbox.btnVertexSel.BackColor.R)
        fileWriter.WriteLine(General.toolbox.btnVertexSel.BackColor.G)
        fileWriter.WriteLine(General.toolbox.btnVertexSel.BackColor.B)
        ' All three mode radio buttons are written, so the reader can tell which one was checked.
        fileWriter.WriteLine(General.toolbox.RBCoarseMode.Checked)
        fileWriter.WriteLine(General.toolbox.RBFineMode.Checked)
        fileWriter.WriteLine(General.toolbox.RBFinestMode.Checked)
        fileWriter.WriteLine(General.toolbox.cbxMarkerSnap.Checked)
        fileWriter.WriteLine(General.toolbox.cbxFOVReCall.Checked)
        fileWriter.WriteLine(General.toolbox.cbxLiveReCal.Checked)
        fileWriter.WriteLine(General.toolbox.cbxShow3DMarker.Checked)
        fileWriter.WriteLine(General.toolbox.cbxShowMarkerIDs.Checked)
        fileWriter.WriteLine(General.toolbox.cbxMarkerOverlay.Checked)
        fileWriter.WriteLine(General.toolbox.numPBCamInterval.Value)
        fileWriter.WriteLine(General.toolbox.numPBCamSite.Value)
        fileWriter.WriteLine(General.toolbox.numPBCamDevice.Value)
        fileWriter.WriteLine(General.toolbox.numPBLightSite.Value)
        fileWriter.WriteLine(General.toolbox.numPBLightDevice.Value)
        fileWriter.WriteLine(General.toolbox.cbxEnablePBCam.Checked)
        fileWriter.WriteLine(General.toolbox.AdvancedModeToolStripMenuItem.Checked)
        ' A setting from the main form placed at the end of the toolbox run.
        fileWriter.WriteLine(TorlaBex.MaskEnableUndoStack)

        ' Solver parameters and calibration mode are the last values in the file.
        fileWriter.WriteLine(TorlaBex.PositIterations)
        fileWriter.WriteLine(TorlaBex.PositEPS)
        fileWriter.WriteLine(TorlaBex.CalibrationMode)
        ' Close flushes the text before the mask is stored, so the settings file is complete even
        ' if the mask step fails.
        fileWriter.Close()

        Dim fname As String = lfile
        ' The last three characters are dropped and "png" is added below, so "show.wrp" turns into
        ' a mask at "show.png".
        fname = fname.Substring(0, fname.Length - 3)
        ' A failed mask only shows a message. savesettings checks only that the settings file
        ' exists, so its result is unaffected.
        If Not General.toolbox.StoreMask(fname & "png") Then Sellaza.Tools.Ui.MsgBox.Show("The mask could not be saved to " & fname & "png")

    End Sub
End Module
