' Restores a whole saved scene from a text settings file that holds one value per line: the main
' warp grid, display options, the mesh and 3D model lists, markers, Art-Net and SolvoTo settings,
' the camera and camera list, colours, and an optional mask image. importRev77 reads the values in
' a fixed order with one ReadLine each, so the writer and this reader must agree line for line,
' and one missing or extra line shifts every later value. Grid sizes come first because they
' decide how many point lines follow, and each list starts with an index and a count. Values go
' straight into TorlaBex, ArtnetInput, SolvoTo and MaskCanvas. The toolbox controls are filled
' from TorlaBex only after the stream is closed.
Option Explicit On
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports Emgu.Util
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Partial Module loadSettings
    ''' <summary>
    ''' loadfile is read from start to end and closed inside this method. lfile is used only to find
    ''' the mask image next to the settings file.
    ''' </summary>
    Private Sub importRev77(ByRef loadfile As StreamReader, ByVal lfile As String)
        Dim rs As Double
        Dim maskfile As String
        Dim EnableArtnet As Boolean
        ' The implicit string-to-number conversions below, such as the one into rs, follow the
        ' thread's current culture.
        Thread.CurrentThread.CurrentCulture = CultureInfo.CurrentCulture
        Thread.CurrentThread.CurrentUICulture = CultureInfo.CurrentUICulture
        ' The first line is a marker. If it parses as 123.0, the file's decimal separator differs
        ' from the one the current culture expects, so ReplaceCommaWithDot is set. If it parses to
        ' any value other than 123.0 or 1.23, the flag keeps whatever value it already had.
        rs = loadfile.ReadLine
        If rs = 123.0 Then
            ReplaceCommaWithDot = True
        End If
        If rs = 1.23 Then
            ReplaceCommaWithDot = False
        End If
        ' These four sizes decide how many lines the loops below consume, so they must be read
        ' before any point data.
        TorlaBex.NX = loadfile.ReadLine
        TorlaBex.NY = loadfile.ReadLine
        TorlaBex.ResolutionX = loadfile.ReadLine
        TorlaBex.ResolutionY = loadfile.ReadLine
        ' This block sits outside the Try. A NumericUpDown value out of its range, or a bad number
        ' here, propagates to the caller before loadfile.Close runs.
        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY
        ' The bounds are inclusive and the loop is x-major with three lines per point. For NX=3
        ' and NY=2 that is 4×3=12 points, or 36 lines.
        For ix = 0 To TorlaBex.NX
            For iy = 0 To TorlaBex.NY
                TorlaBex.InP(ix, iy).x = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(ix, iy).y = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(ix, iy).z = StringToDouble(loadfile.ReadLine)
            Next
        Next

        ' This loop reads the output grid offsets in the same x-major, inclusive order. The
        ' NotInUse flags for the same points come later, in a separate pass.
        For ix = 0 To TorlaBex.ResolutionX
            For iy = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(ix, iy).xoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(ix, iy).yoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(ix, iy).zoffset = StringToDouble(loadfile.ReadLine)
            Next
        Next

        ' From here on, any failure stops reading and is shown to the user. The stream is still
        ' closed, and the panel below is filled from whatever was read. Fields that were not
        ' reached keep their previous values.
        TorlaBex.changesmade = True
        ' Any failure from here on stops reading and is shown. The stream is still closed, and
        ' the panel below is filled from whatever was read. Fields not reached keep their previous
        ' values.
        Try
            TorlaBex.ScreenID = loadfile.ReadLine
            TorlaBex.ShowScreenID = loadfile.ReadLine
            TorlaBex.ShowIP = loadfile.ReadLine
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine)
            ' TextureFile is only stored here. It is applied by UpdateTextureFile after the file
            ' is closed.
            TorlaBex.TextureFile = loadfile.ReadLine
            TorlaBex.INVX = loadfile.ReadLine
            TorlaBex.INVY = loadfile.ReadLine
            TorlaBex.DrawBackGround = loadfile.ReadLine
            TorlaBex.BGTextureFile = loadfile.ReadLine
            ' A background image that is missing or unreadable is ignored, and bitBackGround keeps
            ' its previous image. Reading then carries on with the next line.
            Try
                TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()

            Catch ex As Exception

            End Try
            ' The background is shown or hidden from the flag just read, whether or not the image
            ' loaded.
            toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
            If TorlaBex.DrawBackGround Then
                TorlaBex.ShowBG()
            Else
                TorlaBex.HideBG()
            End If
            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine)
            ' The stretched mode and its orientation are applied only near the end of the method,
            ' through the MeTo calls.
            TorlaBex.StrechedMode = loadfile.ReadLine
            TorlaBex.StrechedOrientation = loadfile.ReadLine

            ' This loop reads one NotInUse line per output point, in the same order as the offsets
            ' above.
            For ix As Integer = 0 To TorlaBex.ResolutionX
                For iy As Integer = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(ix, iy).NotInUse = loadfile.ReadLine
                Next
            Next

            'Mesh List
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            ' The old meshes are removed before the count is read. A failure inside the loop
            ' therefore leaves only the items added so far.
            TorlaBex.MeshCol.Clear()

            'List 3DS Models
            TorlaBex.MeshIndex = loadfile.ReadLine
            ' Each list has a count, and the For loop from 1 runs no iterations when the count is
            ' zero or negative.
            Dim lastix As Integer = loadfile.ReadLine
            For L As Integer = 1 To lastix
                Dim aMeshItem As MeshItem = New MeshItem
                aMeshItem.Name = loadfile.ReadLine
                ' Every item read here gets the FFD type, whatever its name.
                aMeshItem.Type = TorlaBex.Meshtypes.FFDMesh
                aMeshItem.NX = loadfile.ReadLine
                aMeshItem.NY = loadfile.ReadLine
                aMeshItem.ResolutionX = loadfile.ReadLine
                aMeshItem.ResolutionY = loadfile.ReadLine
                aMeshItem.XOffset = StringToDouble(loadfile.ReadLine)
                aMeshItem.YOffset = StringToDouble(loadfile.ReadLine)
                aMeshItem.ZOffset = StringToDouble(loadfile.ReadLine)
                aMeshItem.Zfactor = StringToDouble(loadfile.ReadLine)
                aMeshItem.Aspectfactor = StringToDouble(loadfile.ReadLine)

                ' The name decides which data follows, and the match is case-sensitive. "Mesh"
                ' adds grid data and "3d" adds a model block, and a name containing both reads
                ' both blocks in that order. A name with neither uses only the 11 header lines and
                ' is not kept.
                If aMeshItem.Name.Contains("Mesh") Then
                    For ix As Integer = 0 To aMeshItem.NX
                        For iy As Integer = 0 To aMeshItem.NY
                            aMeshItem.InP(ix, iy).x = StringToDouble(loadfile.ReadLine)
                            aMeshItem.InP(ix, iy).y = StringToDouble(loadfile.ReadLine)
                            aMeshItem.InP(ix, iy).z = StringToDouble(loadfile.ReadLine)
                        Next
                    Next
                    ' Each output point here takes 8 lines: the NotInUse flag, three offsets, u,
                    ' v, uoffset and voffset.
                    For ix As Integer = 0 To aMeshItem.ResolutionX
                        For iy As Integer = 0 To aMeshItem.ResolutionY
                            aMeshItem.OutP(ix, iy).NotInUse = loadfile.ReadLine
                            aMeshItem.OutP(ix, iy).xoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(ix, iy).yoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(ix, iy).zoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(ix, iy).u = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(ix, iy).v = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(ix, iy).uoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(ix, iy).voffset = StringToDouble(loadfile.ReadLine)
                        Next
                    Next
                    ' MeshCol is keyed by name, so a duplicate name throws. The outer Catch then
                    ' ends reading.
                    TorlaBex.MeshCol.Add(aMeshItem, aMeshItem.Name)
                    TorlaBex.InitWithCurrentWarpItem(aMeshItem.Name)
                End If
                Dim meshGeometry As Media3D.MeshGeometry3D = New Media3D.MeshGeometry3D
                Dim modelVisual As Media3D.ModelVisual3D = New Media3D.ModelVisual3D
                ' A 3D model block is four length-prefixed lists: positions, triangle indices,
                ' normals and texture coordinates.
                If aMeshItem.Name.Contains("3d") Then
                    meshGeometry.Positions.Clear()
                    meshGeometry.TriangleIndices.Clear()
                    meshGeometry.Normals.Clear()
                    meshGeometry.TextureCoordinates.Clear()
                    Dim v3d1 As Double
                    Dim v3d2 As Double
                    Dim v3d3 As Double
                    Dim v3dix1 As Integer
                    Dim v3dix As Integer
                    Dim laenge As Integer

                    ' The stored count is lowered by one to suit the inclusive For loop. A count
                    ' of 4 runs v3dix from 0 to 3 and reads 12 lines, and a count of 0 reads
                    ' nothing.
                    laenge = loadfile.ReadLine
                    laenge -= 1
                    For v3dix = 0 To laenge
                        v3d1 = StringToDouble(loadfile.ReadLine)
                        v3d2 = StringToDouble(loadfile.ReadLine)
                        v3d3 = StringToDouble(loadfile.ReadLine)
                        meshGeometry.Positions.Add(New System.Windows.Media.Media3D.Point3D(v3d1, v3d2, v3d3))
                    Next


                    laenge = loadfile.ReadLine
                    laenge -= 1
                    For v3dix = 0 To laenge
                        v3dix1 = loadfile.ReadLine
                        meshGeometry.TriangleIndices.Add(v3dix1)
                    Next


                    laenge = loadfile.ReadLine
                    laenge -= 1
                    For v3dix = 0 To laenge
                        v3d1 = StringToDouble(loadfile.ReadLine)
                        v3d2 = StringToDouble(loadfile.ReadLine)
                        v3d3 = StringToDouble(loadfile.ReadLine)
                        meshGeometry.Normals.Add(New System.Windows.Media.Media3D.Point3D(v3d1, v3d2, v3d3))
                    Next


                    laenge = loadfile.ReadLine
                    laenge -= 1
                    For v3dix = 0 To laenge
                        v3d1 = StringToDouble(loadfile.ReadLine)
                        v3d2 = StringToDouble(loadfile.ReadLine)
                        meshGeometry.TextureCoordinates.Add(New System.Windows.Point(v3d1, v3d2))
                    Next

                    ' Every loaded model shares the single material TorlaBex.mat.
                    modelVisual.Content = New Media3D.GeometryModel3D(meshGeometry, TorlaBex.mat)
                    ' Within this method, 3D models are registered only through AddMeshListItem3DS
                    ' and are not added to MeshCol.
                    TorlaBex.AddMeshListItem3DS(aMeshItem.Name, modelVisual, meshGeometry, Nothing)
                End If

            Next

            'Active Mesh
            TorlaBex.CurrentMeshName = loadfile.ReadLine
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            'Marker List
            TorlaBex.MarkerCol.Clear()
            TorlaBex.MarkerIndex = loadfile.ReadLine
            lastix = loadfile.ReadLine
            For L As Integer = 1 To lastix

                Dim name As String
                Dim position As Point3D
                Dim x As Double
                Dim y As Double
                Dim z As Double
                Dim r As Integer
                Dim g As Integer
                Dim b As Integer

                name = loadfile.ReadLine
                x = StringToDouble(loadfile.ReadLine)
                y = StringToDouble(loadfile.ReadLine)
                z = StringToDouble(loadfile.ReadLine)

                position = New Point3D(x, y, z)
                ' The two zeros passed to the constructor are not replaced here. Only Radius and
                ' Colour are set after construction.
                Dim aMarkerItem As MarkerItem = New MarkerItem(name, position, 0.0, 0.0)
                aMarkerItem.Radius = StringToDouble(loadfile.ReadLine)

                r = loadfile.ReadLine
                g = loadfile.ReadLine
                b = loadfile.ReadLine
                ' Color.FromArgb throws for a component outside 0–255, which stops reading through
                ' the outer Catch. The alpha component is always 255.
                aMarkerItem.Colour = System.Drawing.Color.FromArgb(r, g, b)
                TorlaBex.MarkerCol.Add(aMarkerItem, name)
            Next
            ' The checkbox takes the line through an implicit String-to-Boolean conversion, so the
            ' line must read as a Boolean.
            toolbox.cbxShow3DMarker.Checked = loadfile.ReadLine
            toolbox.UpdateMarkerList()
            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = loadfile.ReadLine

            ' Art-Net is switched only after the file is closed. If reading stops before this
            ' line, EnableArtnet stays False and Art-Net input ends up disabled.
            EnableArtnet = loadfile.ReadLine
            ArtnetInput.InputSubnet = loadfile.ReadLine
            ArtnetInput.InputUniverse = loadfile.ReadLine
            ArtnetInput.InputStartAddress = loadfile.ReadLine
            SolvoTo.SolvoToSiteID = loadfile.ReadLine
            SolvoTo.SolvoToDeviceID = loadfile.ReadLine
            SolvoTo.SolvoToEnabled = loadfile.ReadLine
            SolvoTo.SolvoToInterval = loadfile.ReadLine

            TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)
            ' rs is reused here to hold the camera roll value.
            rs = StringToDouble(loadfile.ReadLine)
            ' Assigning a NumericUpDown value outside its Minimum and Maximum throws. That failure
            ' is caught by the outer handler and ends reading.
            toolbox.numCamRoll.Value = rs
            toolbox.numCamAspect.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensX.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensY.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamNear.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamFar.Value = StringToDouble(loadfile.ReadLine)

            Dim gcolr As Integer
            Dim gcolg As Integer
            Dim gcolb As Integer
            Dim ubcolr As Integer
            Dim ubcolg As Integer
            Dim ubcolb As Integer

            gcolr = loadfile.ReadLine
            gcolg = loadfile.ReadLine
            gcolb = loadfile.ReadLine
            ' The grid colour is applied to the toolbox button, the mesh and the wireframe, in
            ' that order.
            toolbox.btnGridCol.BackColor = System.Drawing.Color.FromArgb(gcolr, gcolg, gcolb)
            TorlaBex.SetMeshColor(System.Drawing.Color.FromArgb(gcolr, gcolg, gcolb))
            TorlaBex.SWireSetColor(System.Drawing.Color.FromArgb(gcolr, gcolg, gcolb))
            ubcolr = loadfile.ReadLine
            ubcolg = loadfile.ReadLine
            ubcolb = loadfile.ReadLine
            toolbox.btnBGCol.BackColor = System.Drawing.Color.FromArgb(ubcolr, ubcolg, ubcolb)
            TorlaBex.BackColor = System.Drawing.Color.FromArgb(ubcolr, ubcolg, ubcolb)
            toolbox.transcol = System.Drawing.Color.FromArgb(ubcolr, ubcolg, ubcolb)
            ' The WPF background colour is set only when no background image is drawn, so it does
            ' not cover the image.
            If TorlaBex.DrawBackGround = False Then TorlaBex.SetWPFBGColor(System.Drawing.Color.FromArgb(ubcolr, ubcolg, ubcolb))

            'Camera List
            TorlaBex.CamCol.Clear()
            ' The camera list has the same layout as the mesh list: an index, a count, then per
            ' item 15 number lines and two link lines.
            TorlaBex.CamIndex = loadfile.ReadLine
            lastix = loadfile.ReadLine
            For L As Integer = 1 To lastix
                Dim aCamItem As CamItem = New CamItem
                aCamItem.Name = loadfile.ReadLine
                aCamItem.XPos = StringToDouble(loadfile.ReadLine)
                aCamItem.YPos = StringToDouble(loadfile.ReadLine)
                aCamItem.ZPos = StringToDouble(loadfile.ReadLine)
                aCamItem.LookAtXPos = StringToDouble(loadfile.ReadLine)
                aCamItem.LookAtYPos = StringToDouble(loadfile.ReadLine)
                aCamItem.LookAtZPos = StringToDouble(loadfile.ReadLine)
                aCamItem.LensShiftX = StringToDouble(loadfile.ReadLine)
                aCamItem.LensShiftY = StringToDouble(loadfile.ReadLine)
                aCamItem.Near = StringToDouble(loadfile.ReadLine)
                aCamItem.Far = StringToDouble(loadfile.ReadLine)
                aCamItem.FOV = StringToDouble(loadfile.ReadLine)
                aCamItem.Lens = StringToDouble(loadfile.ReadLine)
                aCamItem.Roll = StringToDouble(loadfile.ReadLine)
                aCamItem.Aspect = StringToDouble(loadfile.ReadLine)

                aCamItem.PBCamSite = loadfile.ReadLine
                aCamItem.PBCamDevice = loadfile.ReadLine
                TorlaBex.CamCol.Add(aCamItem, aCamItem.Name)
            Next
            ' As with meshes, the active camera is chosen by name only after every camera has been
            ' added.
            TorlaBex.CurrentCamName = loadfile.ReadLine
            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)
            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)


        Catch ex As Exception
            ' The message is shown and the method carries on. Everything after this point still
            ' runs.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try


        ' Everything below runs whether or not reading finished, using the values TorlaBex held
        ' when reading stopped.
        loadfile.Close()

        ' These assignments run outside any Try. A stored value outside a control's range throws
        ' to the caller.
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
        ' The panel shows the Z offset negated, so a ZOffset of 2.5 appears as -2.5.
        toolbox.numZ.Value = -1 * TorlaBex.ZOffset
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

        toolbox.RefreshCamItemList()
        toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName

        toolbox.numArtSubnet.Value = ArtnetInput.InputSubnet
        toolbox.numArtUniverse.Value = ArtnetInput.InputUniverse
        toolbox.numArtStart.Value = ArtnetInput.InputStartAddress

        ' This uses EnableArtnet, which is False unless its line was actually read.
        toolbox.SwitchArtnet(EnableArtnet)
        toolbox.cbxEnableArtnet.Checked = EnableArtnet

        toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled
        toolbox.numSite.Value = SolvoTo.SolvoToSiteID
        toolbox.numDevice.Value = SolvoTo.SolvoToDeviceID
        toolbox.numInterval.Value = SolvoTo.SolvoToInterval

        toolbox.numCamX.Value = TorlaBex.CamX
        toolbox.numCamY.Value = TorlaBex.CamY
        toolbox.numCamZ.Value = TorlaBex.CamZ
        toolbox.numLookX.Value = TorlaBex.CamLookX
        toolbox.numLookY.Value = TorlaBex.CamLookY
        toolbox.numLookZ.Value = TorlaBex.CamLookZ
        toolbox.numCamFOV.Value = TorlaBex.CamFov

        TorlaBex.UpdateTextureFile()

        ' Only the nine listed orientation strings move the view. Any other value leaves it
        ' unchanged. False is passed to every MeTo call.
        If TorlaBex.StrechedMode Then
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
        maskfile = lfile
        ' The last three characters of the path are replaced with "png", so "show.abc" becomes
        ' "show.png". A path shorter than three characters makes Substring throw outside any Try.
        maskfile = maskfile.Substring(0, maskfile.Length - 3)

        ' A missing or unreadable mask image is ignored, and the mask is left as it was.
        Try
            Dim mmask As Bitmap = New Bitmap(maskfile + "png")
            ' The mask is drawn scaled onto a white canvas the size of MaskCanvas.ICMask, so any
            ' part the image does not cover stays white.
            Dim mask2 As Bitmap = New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim g As Graphics = Graphics.FromImage(mask2)
            g.Clear(System.Drawing.Color.White)
            g.DrawImage(mmask, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            mmask.Dispose()
            MaskCanvas.ApplyMaskToBG(mask2)

        Catch ex As Exception
        End Try

        ' The culture switches to invariant only when the method reaches its end. An earlier
        ' exception leaves the thread's culture as it was.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture

    End Sub

End Module
