' Reads a revision-44 settings file line by line into the TorlaBex state, then mirrors that state
' into the toolbox controls. The file is read in order: the main grid and its offsets, then
' display options, the mesh list, and the network and link settings. The stream is closed once
' reading ends, and the restored values are pushed to the toolbox. A mask image with the same base
' name is then drawn onto the mask canvas.
Imports System.IO

Partial Module loadSettings
    Private Sub importRev44(ByRef loadfile As StreamReader, lfile As String)
        Dim EnableArtnet As Boolean
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentUICulture
        ' CInt, CDbl and CBool parse with the thread's current culture, so decimal separators in
        ' the file must match it. A bad value before the Try throws out of this method, and the
        ' stream is not closed.
        TorlaBex.NX = CInt(loadfile.ReadLine)
        TorlaBex.NY = CInt(loadfile.ReadLine)

        TorlaBex.ResolutionX = CInt(loadfile.ReadLine)
        TorlaBex.ResolutionY = CInt(loadfile.ReadLine)

        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY
        ' The loops are inclusive, so NX=3 and NY=2 read 12 points, or 24 lines, with x as the
        ' outer index. InP must already be sized to hold them.
        For idx = 0 To TorlaBex.NX
            For idy = 0 To TorlaBex.NY
                TorlaBex.InP(idx, idy).x = CDbl(loadfile.ReadLine)
                TorlaBex.InP(idx, idy).y = CDbl(loadfile.ReadLine)
            Next
        Next

        ' The offset grid takes (ResolutionX+1)*(ResolutionY+1) pairs of lines, in the same
        ' x-outer order as InP.
        For idx = 0 To TorlaBex.ResolutionX
            For idy = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(idx, idy).xoffset = CDbl(loadfile.ReadLine)
                TorlaBex.OutP(idx, idy).yoffset = CDbl(loadfile.ReadLine)
            Next
        Next
        TorlaBex.changesmade = True
        ' A short file or a bad value from here on stops reading with a message, keeps earlier
        ' values, and the panel below is still refreshed.
        Try
            TorlaBex.ScreenID = CInt(loadfile.ReadLine)
            TorlaBex.ShowScreenID = CBool(loadfile.ReadLine)
            TorlaBex.ShowIP = CBool(loadfile.ReadLine)
            TorlaBex.Precision = CDbl(loadfile.ReadLine)
            TorlaBex.TextureFile = loadfile.ReadLine
            'End with Revision 37 (save as Rev 37)
            TorlaBex.INVX = CBool(loadfile.ReadLine)
            TorlaBex.INVY = CBool(loadfile.ReadLine)
            TorlaBex.Zfactor = CDbl(loadfile.ReadLine)
            TorlaBex.Aspectfactor = CDbl(loadfile.ReadLine)
            TorlaBex.XOffset = CDbl(loadfile.ReadLine)
            TorlaBex.YOffset = CDbl(loadfile.ReadLine)
            TorlaBex.ZOffset = CDbl(loadfile.ReadLine)
            TorlaBex.StrechedMode = CBool(loadfile.ReadLine)
            TorlaBex.StrechedOrientation = loadfile.ReadLine
            For idx = 0 To TorlaBex.ResolutionX
                For idy = 0 To TorlaBex.ResolutionY
                    ' Each output point's NotInUse flag comes after the header lines, in a
                    ' separate pass over the same grid.
                    TorlaBex.OutP(idx, idy).NotInUse = CBool(loadfile.ReadLine)
                Next
            Next
            ' Existing meshes are removed before any mesh is read, so a failure partway through
            ' leaves only the meshes that were added before it.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()
            TorlaBex.MeshIndex = CInt(loadfile.ReadLine)
            ' The mesh count is read once as the loop bound. A count of zero or less adds no
            ' meshes.
            For nc As Integer = 1 To CInt(loadfile.ReadLine)
                Dim MItem As New MeshItem
                With MItem
                    .Name = loadfile.ReadLine
                    .Type = TorlaBex.Meshtypes.FFDMesh
                    .NX = CInt(loadfile.ReadLine)
                    .NY = CInt(loadfile.ReadLine)
                    .ResolutionX = CInt(loadfile.ReadLine)
                    .ResolutionY = CInt(loadfile.ReadLine)
                    .XOffset = CDbl(loadfile.ReadLine)
                    .YOffset = CDbl(loadfile.ReadLine)
                    .ZOffset = CDbl(loadfile.ReadLine)
                    .Zfactor = CDbl(loadfile.ReadLine)
                    .Aspectfactor = CDbl(loadfile.ReadLine)
                    For idx = 0 To .NX
                        For idy = 0 To .NY
                            .InP(idx, idy).x = CDbl(loadfile.ReadLine)
                            .InP(idx, idy).y = CDbl(loadfile.ReadLine)
                        Next
                    Next
                    For idx = 0 To .ResolutionX
                        For idy = 0 To .ResolutionY
                            ' u and v are computed, not read. With ResolutionX=4 and idx=1,
                            ' u=0.25. With ResolutionY=2 and idy=2, v=0, so v runs from 1 at the
                            ' first row down to 0.
                            .OutP(idx, idy).u = (idx * 1) / .ResolutionX
                            .OutP(idx, idy).v = 1 - (idy * 1) / .ResolutionY
                            .OutP(idx, idy).uoffset = 0
                            .OutP(idx, idy).voffset = 0
                            ' End of rev 39
                            .OutP(idx, idy).NotInUse = CBool(loadfile.ReadLine)
                            .OutP(idx, idy).xoffset = CDbl(loadfile.ReadLine)
                            .OutP(idx, idy).yoffset = CDbl(loadfile.ReadLine)
                        Next
                    Next
                End With


                ' The mesh name is the key. Any exception from adding or initialising a mesh lands
                ' in the catch and skips every setting after it.
                TorlaBex.MeshCol.Add(MItem, MItem.Name)
                TorlaBex.InitWithCurrentWarpItem(MItem.Name)
            Next

            TorlaBex.CurrentMeshName = loadfile.ReadLine
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            'End of 1.03
            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = CInt(loadfile.ReadLine)
            EnableArtnet = CBool(loadfile.ReadLine)
            ArtnetInput.InputSubnet = CInt(loadfile.ReadLine)
            ArtnetInput.InputUniverse = CInt(loadfile.ReadLine)
            ArtnetInput.InputStartAddress = CInt(loadfile.ReadLine)
            SolvoToSiteID = CInt(loadfile.ReadLine)
            SolvoToDeviceID = CInt(loadfile.ReadLine)
            SolvoToEnabled = CBool(loadfile.ReadLine)

        Catch ex As Exception
            ' Reading stops here without rethrowing. Fields not yet read keep their prior values,
            ' and the toolbox is still updated below.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try
        ' The caller's reader is closed here, so the caller must not read from it afterwards.
        loadfile.Close()
        toolbox.numID.Value = TorlaBex.ScreenID
        toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
        toolbox.cbxIP.Checked = TorlaBex.ShowIP
        toolbox.numPrecision.Value = CDec(TorlaBex.Precision)
        toolbox.cbxInvX.Checked = TorlaBex.INVX
        toolbox.cbxInvY.Checked = TorlaBex.INVY
        toolbox.numZoom.Value = CDec(TorlaBex.Zfactor)
        toolbox.numAspect.Value = CDec(TorlaBex.Aspectfactor)
        toolbox.numXOff.Value = CDec(TorlaBex.XOffset)
        toolbox.numYOff.Value = CDec(TorlaBex.YOffset)

        ' The Z control shows the negated offset, so a stored ZOffset of 5 displays as -5.
        toolbox.numZ.Value = CDec(-1 * TorlaBex.ZOffset)
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

        'end of Rev40
        toolbox.numArtSubnet.Value = ArtnetInput.InputSubnet
        toolbox.numArtUniverse.Value = ArtnetInput.InputUniverse
        toolbox.numArtStart.Value = ArtnetInput.InputStartAddress
        toolbox.SwitchArtnet(EnableArtnet)
        toolbox.cbxEnableArtnet.Checked = EnableArtnet

        toolbox.cbxPBLink.Checked = SolvoToEnabled
        toolbox.numSite.Value = SolvoToSiteID
        toolbox.numDevice.Value = SolvoToDeviceID

        TorlaBex.UpdateTextureFile()
        If TorlaBex.StrechedMode Then
            ' Orientation names other than the nine listed leave the layout unchanged.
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
        TorlaBex.exitwithsave = False


        Dim BaseName As String = lfile
        ' The last three characters of the path are replaced by "png", so "wall.cfg" becomes
        ' "wall.png". A path shorter than three characters throws here, outside any Try.
        BaseName = BaseName.Substring(0, BaseName.Length - 3)

        Try
            ' A missing or unreadable mask image is silently ignored, and no mask is applied.
            Dim maskImage As New System.Drawing.Bitmap(BaseName & "png")
            Dim oBitmapMask As New System.Drawing.Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim oGraphicsMask As System.Drawing.Graphics
            oGraphicsMask = System.Drawing.Graphics.FromImage(oBitmapMask)
            oGraphicsMask.Clear(Color.White)
            ' The image is stretched to the mask canvas size over a white background, so any area
            ' it leaves transparent stays white.
            oGraphicsMask.DrawImage(maskImage, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            maskImage.Dispose()
            MaskCanvas.ApplyMaskToBG(oBitmapMask)
        Catch ex As Exception
        End Try


        ' The thread is left in the invariant culture when this method returns, which affects
        ' later conversions on this thread.
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.InvariantCulture
    End Sub

End Module
