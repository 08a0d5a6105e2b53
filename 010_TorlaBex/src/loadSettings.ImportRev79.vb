' Reads a settings file with one value per line, in a fixed order, into the shared state of
' TorlaBex, the toolbox controls, CreateArtnetInput.ArtnetInput and SolvoTo. The position of each
' line decides its meaning, so every read must stay in the same order as the file format. The
' grids and offsets are read first, with no error handling. The rest of the file is read inside a
' Try block that keeps whatever it loaded before a failure. The loaded values are then pushed into
' the toolbox controls, and the stretch orientation is applied. Finally, a PNG mask with the same
' base name is loaded, and the thread culture is set to invariant.
Option Explicit On
Imports System
Imports System.Threading
Imports System.Globalization
Imports System.Windows.Media.Media3D

Partial Module loadSettings

    ''' <summary>
    ''' Consumes loadfile line by line and closes it once the optional block has run. lfile is used
    ''' only to build the path of the mask image at the end.
    ''' </summary>
    Private Sub importRev79(ByRef loadfile As IO.StreamReader, ByVal lfile As String)
        Dim i, j As Integer
        Dim EnableArtnet As Boolean

        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.CurrentCulture
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.CurrentUICulture

        ' The first line is a marker for the decimal separator, parsed with CDbl under the
        ' thread's culture. When the file's separator differs from the culture's, the culture
        ' takes it as a group separator and the marker comes back as 123. A matching separator
        ' gives 1.23. Any other value leaves ReplaceCommaWithDot unchanged. The flag is set here,
        ' before any StringToDouble call below.
        Dim DotCommaCheck As Double = CDbl(loadfile.ReadLine())

        If DotCommaCheck = 123 Then
            ReplaceCommaWithDot = True
        End If
        If DotCommaCheck = 1.23 Then
            ReplaceCommaWithDot = False
        End If

        ' NX and NY are inclusive upper bounds, and the loops run from 0 to them. For example,
        ' NX=3 and NY=2 give 4×3=12 control points, which is 36 lines at three coordinates each.
        TorlaBex.NX = CType(loadfile.ReadLine(), Integer)
        TorlaBex.NY = CType(loadfile.ReadLine(), Integer)

        TorlaBex.ResolutionX = CType(loadfile.ReadLine(), Integer)
        TorlaBex.ResolutionY = CType(loadfile.ReadLine(), Integer)

        General.toolbox.numResX.Value = CInt(TorlaBex.ResolutionX)
        General.toolbox.numResY.Value = CInt(TorlaBex.ResolutionY)

        ' InP is not resized here, so it must already accept indices up to NX and NY.
        For i = 0 To TorlaBex.NX
            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine()) ' (Double)
                TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine())  '  (Double)
                TorlaBex.InP(i, j).z = StringToDouble(loadfile.ReadLine()) '  (Double)

            Next j
        Next i


        ' The output grid has (ResolutionX+1)×(ResolutionY+1) entries with three offset lines
        ' each. The NotInUse flags for the same entries come later, in the same i-then-j order.
        For i = 0 To TorlaBex.ResolutionX
            For j = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine()) '  (Double)
                TorlaBex.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine()) '(Double)
                TorlaBex.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine()) '(Double)
            Next j
        Next i

        ' The settings are marked as changed even if the optional part below fails.
        TorlaBex.changesmade = True

        ' From here on, any failed read or conversion skips the rest of this block with a message.
        ' Values set before the failure are kept, and the panel update after the block still runs.
        ' A failure above this point leaves the method, so the file is not closed and the culture
        ' is not reset.
        Try

            TorlaBex.ScreenID = CType(loadfile.ReadLine(), Integer)
            TorlaBex.ShowScreenID = CType(loadfile.ReadLine(), Boolean)
            TorlaBex.ShowIP = CType(loadfile.ReadLine(), Boolean)

            TorlaBex.Precision = StringToDouble(loadfile.ReadLine()) '  (Double)

            TorlaBex.TextureFile = loadfile.ReadLine() ''(String)

            TorlaBex.INVX = CType(loadfile.ReadLine, Boolean)
            TorlaBex.INVY = CType(loadfile.ReadLine, Boolean)
            TorlaBex.SWAPXY = CType(loadfile.ReadLine, Boolean)

            TorlaBex.DrawBackGround = CType(loadfile.ReadLine, Boolean)
            TorlaBex.BGTextureFile = loadfile.ReadLine()
            Try
                ' A missing or unreadable background image is ignored, so the previous bitmap
                ' stays. The DrawBackGround flag read above still decides between ShowBG and
                ' HideBG.
                TorlaBex.bitBackGround = New Drawing.Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
            Catch ex As Exception
            End Try
            General.toolbox.cbxBG.Checked = TorlaBex.DrawBackGround

            If TorlaBex.DrawBackGround Then
                TorlaBex.ShowBG()
            Else
                TorlaBex.HideBG()
            End If


            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine()) '(Double)
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine()) '(Double)


            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine()) '(Double)
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine()) '(Double)
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine()) ' (Double)
            TorlaBex.StrechedMode = CType(loadfile.ReadLine(), Boolean)
            ' The orientation is kept as raw text and matched only after the Try block. Text other
            ' than Left, Right, Q1–Q4 or T1–T3 has no effect there.
            TorlaBex.StrechedOrientation = loadfile.ReadLine()

            For i = 0 To TorlaBex.ResolutionX
                For j = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).NotInUse = CType(loadfile.ReadLine(), Boolean) '(Boolean)
                Next j
            Next i

            ' Existing meshes are removed from both the renderer and MeshCol before any are read.
            ' If reading fails partway, the scene holds only the items added before the failure.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()

            TorlaBex.MeshIndex = CType(loadfile.ReadLine(), Integer)
            Dim MeshItemsCount As Integer = CType(loadfile.ReadLine(), Integer)

            ' Each item starts with a name and nine header lines. Its body depends on
            ' case-sensitive substrings of the name. "Mesh" reads an FFD grid, and "3d" reads
            ' triangle geometry. A name with both reads both bodies in that order. A name with
            ' neither reads no body and is not added anywhere.
            For m As Integer = 1 To MeshItemsCount

                Dim NewWarpItem As New MeshItem
                NewWarpItem.Name = loadfile.ReadLine()
                ' The type is set to FFDMesh for every item, whichever body follows.
                NewWarpItem.Type = TorlaBex.Meshtypes.FFDMesh

                NewWarpItem.NX = CType(loadfile.ReadLine(), Integer)
                NewWarpItem.NY = CType(loadfile.ReadLine(), Integer)
                NewWarpItem.ResolutionX = CType(loadfile.ReadLine(), Integer)
                NewWarpItem.ResolutionY = CType(loadfile.ReadLine(), Integer)

                NewWarpItem.XOffset = StringToDouble(loadfile.ReadLine()) '(Double)
                NewWarpItem.YOffset = StringToDouble(loadfile.ReadLine()) '(Double)
                NewWarpItem.ZOffset = StringToDouble(loadfile.ReadLine()) '(Double)

                NewWarpItem.Zfactor = StringToDouble(loadfile.ReadLine()) '(Double)
                NewWarpItem.Aspectfactor = StringToDouble(loadfile.ReadLine()) '(Double)


                'load FFD mesh
                If NewWarpItem.Name.Contains("Mesh") Then

                    ' Unlike the main grid, each output point here stores eight interleaved lines:
                    ' NotInUse, the x/y/z offsets, u, v, uoffset and voffset.
                    For i = 0 To NewWarpItem.NX
                        For j = 0 To NewWarpItem.NY
                            NewWarpItem.InP(i, j).x = StringToDouble(loadfile.ReadLine())
                            NewWarpItem.InP(i, j).y = StringToDouble(loadfile.ReadLine())
                            NewWarpItem.InP(i, j).z = StringToDouble(loadfile.ReadLine())
                        Next j
                    Next i

                    For i = 0 To NewWarpItem.ResolutionX
                        For j = 0 To NewWarpItem.ResolutionY
                            NewWarpItem.OutP(i, j).NotInUse = CType(loadfile.ReadLine(), Boolean)
                            NewWarpItem.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine())
                            NewWarpItem.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine())
                            NewWarpItem.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine())
                            NewWarpItem.OutP(i, j).u = StringToDouble(loadfile.ReadLine())
                            NewWarpItem.OutP(i, j).v = StringToDouble(loadfile.ReadLine())
                            NewWarpItem.OutP(i, j).uoffset = StringToDouble(loadfile.ReadLine())
                            NewWarpItem.OutP(i, j).voffset = StringToDouble(loadfile.ReadLine())
                        Next j
                    Next i

                    ' Only items whose name contains "Mesh" go into MeshCol, keyed by their name.
                    ' Each one is then passed to InitWithCurrentWarpItem.
                    TorlaBex.MeshCol.Add(NewWarpItem, NewWarpItem.Name)
                    TorlaBex.InitWithCurrentWarpItem(NewWarpItem.Name)
                End If

                '----------------------------------------
                Dim geo As New MeshGeometry3D
                Dim mod3d As New ModelVisual3D
                'load Mesh3D
                If NewWarpItem.Name.Contains("3d") Then

                    geo.Positions.Clear()
                    geo.TriangleIndices.Clear()
                    geo.Normals.Clear()
                    geo.TextureCoordinates.Clear()

                    'positions
                    Dim max As Integer = CType(loadfile.ReadLine(), Integer)
                    Dim x1 As Double, y1 As Double, z1 As Double
                    ' Each geometry section is a count line followed by that many groups.
                    ' Positions take three lines per group, indices one, normals three and texture
                    ' coordinates two. For example, one triangle needs 1+9 position lines and 1+3
                    ' index lines. A count of 0 makes the loop run from 0 to -1, so it reads
                    ' nothing.
                    For i = 0 To max - 1
                        x1 = StringToDouble(loadfile.ReadLine())
                        y1 = StringToDouble(loadfile.ReadLine())
                        z1 = StringToDouble(loadfile.ReadLine())
                        geo.Positions.Add(New Point3D(x1, y1, z1))
                    Next
                    'indices
                    max = CType(loadfile.ReadLine(), Integer)
                    Dim index1 As Integer
                    For i = 0 To max - 1
                        index1 = CType(loadfile.ReadLine(), Integer)
                        geo.TriangleIndices.Add(index1)
                    Next

                    'Normals
                    max = CType(loadfile.ReadLine(), Integer)
                    For i = 0 To max - 1
                        x1 = StringToDouble(loadfile.ReadLine())
                        y1 = StringToDouble(loadfile.ReadLine())
                        z1 = StringToDouble(loadfile.ReadLine())
                        ' Normals are stored as points and converted to vectors with the same
                        ' components.
                        geo.Normals.Add(CType(New Point3D(x1, y1, z1), Vector3D))
                    Next

                    'textureCoors
                    max = CType(loadfile.ReadLine(), Integer)
                    For i = 0 To max - 1
                        x1 = StringToDouble(loadfile.ReadLine())
                        y1 = StringToDouble(loadfile.ReadLine())
                        geo.TextureCoordinates.Add(New System.Windows.Point(x1, y1))
                    Next

                    ' Every loaded 3D model uses the shared material TorlaBex.mat.
                    mod3d.Content = New GeometryModel3D(geo, TorlaBex.mat)
                    TorlaBex.AddMeshListItem3DS(NewWarpItem.Name, mod3d, geo, Nothing)
                End If
                '----------------------------------------


            Next m

            ' The current mesh name comes after all the items, so it can refer to any of them.
            ' UpdateCurrentWarpItem and SwitchToSelectedObj both take that name.
            TorlaBex.CurrentMeshName = loadfile.ReadLine()
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            ' Markers are cleared and rebuilt from the file. Each one takes eight lines: name, x,
            ' y, z, radius and three colour components.
            TorlaBex.MarkerCol.Clear()

            TorlaBex.MarkerIndex = CType(loadfile.ReadLine(), Integer)
            Dim MarkerItemsCount As Integer = CType(loadfile.ReadLine(), Integer)

            For m As Integer = 1 To MarkerItemsCount
                Dim thisname As String = loadfile.ReadLine()
                Dim x1 As Double = StringToDouble(loadfile.ReadLine())
                Dim y1 As Double = StringToDouble(loadfile.ReadLine())
                Dim z1 As Double = StringToDouble(loadfile.ReadLine())
                Dim NewMarkerItem As New MarkerItem(thisname, New Point3D(x1, y1, z1), 0, 0)
                NewMarkerItem.Radius = StringToDouble(loadfile.ReadLine())
                Dim A As Integer = CType(loadfile.ReadLine(), Integer)
                Dim B As Integer = CType(loadfile.ReadLine(), Integer)
                Dim C As Integer = CType(loadfile.ReadLine(), Integer)

                ' Color.FromArgb with three arguments uses full alpha. It throws ArgumentException
                ' for a component outside 0–255, which ends the Try block.
                NewMarkerItem.Colour = Color.FromArgb(A, B, C)

                TorlaBex.MarkerCol.Add(NewMarkerItem, thisname)
            Next m
            ' This flag is read straight into the checkbox; no TorlaBex field is set.
            General.toolbox.cbxShow3DMarker.Checked = CType(loadfile.ReadLine(), Boolean)
            General.toolbox.UpdateMarkerList()

            TorlaBex.PBIP = loadfile.ReadLine()
            TorlaBex.PBDomain = CType(loadfile.ReadLine(), Integer)
            ' EnableArtnet stays in a local until after the Try block. If reading stops before
            ' this line, it is still False when SwitchArtnet is called.
            EnableArtnet = CType(loadfile.ReadLine(), Boolean)

            CreateArtnetInput.ArtnetInput.InputSubnet = CType(loadfile.ReadLine(), Integer)
            CreateArtnetInput.ArtnetInput.InputUniverse = CType(loadfile.ReadLine(), Integer)
            CreateArtnetInput.ArtnetInput.InputStartAddress = CType(loadfile.ReadLine(), Integer)

            SolvoTo.SolvoToSiteID = CType(loadfile.ReadLine(), Integer)
            SolvoTo.SolvoToDeviceID = CType(loadfile.ReadLine(), Integer)
            SolvoTo.SolvoToEnabled = CType(loadfile.ReadLine(), Boolean)
            SolvoTo.SolvoToInterval = CType(loadfile.ReadLine(), Integer)

            TorlaBex.CamX = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine())

            Dim CamRoll As Double = StringToDouble(loadfile.ReadLine())

            ' The roll, aspect, lens shift and near/far values go straight into toolbox controls
            ' rather than TorlaBex fields.
            General.toolbox.numCamRoll.Value = CDec(CamRoll)
            General.toolbox.numCamAspect.Value = CDec(StringToDouble(loadfile.ReadLine()))
            General.toolbox.numLensX.Value = CDec(StringToDouble(loadfile.ReadLine()))
            General.toolbox.numLensY.Value = CDec(StringToDouble(loadfile.ReadLine()))
            General.toolbox.numCamNear.Value = CDec(StringToDouble(loadfile.ReadLine()))
            General.toolbox.numCamFar.Value = CDec(StringToDouble(loadfile.ReadLine()))

            Dim A1 As Integer = CType(loadfile.ReadLine(), Integer)
            Dim B1 As Integer = CType(loadfile.ReadLine(), Integer)
            Dim C1 As Integer = CType(loadfile.ReadLine(), Integer)

            ' A single RGB triple sets the grid button, the mesh colour and the wire colour.
            General.toolbox.btnGridCol.BackColor = Color.FromArgb(A1, B1, C1)
            TorlaBex.SetMeshColor(Color.FromArgb(A1, B1, C1))
            TorlaBex.SWireSetColor(Color.FromArgb(A1, B1, C1))

            Dim A2 As Integer = CType(loadfile.ReadLine(), Integer)
            Dim B2 As Integer = CType(loadfile.ReadLine(), Integer)
            Dim C2 As Integer = CType(loadfile.ReadLine(), Integer)

            General.toolbox.btnBGCol.BackColor = Color.FromArgb(A2, B2, C2)
            TorlaBex.BackColor = Color.FromArgb(A2, B2, C2)
            General.toolbox.transcol = Color.FromArgb(A2, B2, C2)
            ' The background colour reaches the WPF view only when no background image is drawn.
            ' This relies on DrawBackGround having been read earlier.
            If TorlaBex.DrawBackGround = False Then
                TorlaBex.SetWPFBGColor(Color.FromArgb(A2, B2, C2))
            End If

            TorlaBex.CamCol.Clear()

            ' Each camera item takes sixteen lines: a name, fourteen doubles and two integers for
            ' PBCamSite and PBCamDevice.
            TorlaBex.CamIndex = CType(loadfile.ReadLine(), Integer)
            Dim CamItemsCount As Integer = CType(loadfile.ReadLine(), Integer)

            For m As Integer = 1 To CamItemsCount

                Dim NewCamItem As New CamItem
                NewCamItem.Name = loadfile.ReadLine()
                NewCamItem.XPos = StringToDouble(loadfile.ReadLine())
                NewCamItem.YPos = StringToDouble(loadfile.ReadLine())
                NewCamItem.ZPos = StringToDouble(loadfile.ReadLine())
                NewCamItem.LookAtXPos = StringToDouble(loadfile.ReadLine())
                NewCamItem.LookAtYPos = StringToDouble(loadfile.ReadLine())
                NewCamItem.LookAtZPos = StringToDouble(loadfile.ReadLine())
                NewCamItem.LensShiftX = StringToDouble(loadfile.ReadLine())
                NewCamItem.LensShiftY = StringToDouble(loadfile.ReadLine())
                NewCamItem.Near = StringToDouble(loadfile.ReadLine())
                NewCamItem.Far = StringToDouble(loadfile.ReadLine())
                NewCamItem.FOV = StringToDouble(loadfile.ReadLine())
                NewCamItem.Lens = StringToDouble(loadfile.ReadLine())
                NewCamItem.Roll = StringToDouble(loadfile.ReadLine())
                NewCamItem.Aspect = StringToDouble(loadfile.ReadLine())
                NewCamItem.PBCamSite = CType(loadfile.ReadLine(), Integer)
                NewCamItem.PBCamDevice = CType(loadfile.ReadLine(), Integer)

                TorlaBex.CamCol.Add(NewCamItem, NewCamItem.Name)
            Next m

            ' As with meshes, the current camera name follows the list and selects one of its
            ' items.
            TorlaBex.CurrentCamName = loadfile.ReadLine()
            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)
            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)


        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

        ' This runs after the Try block whether it succeeded or not. The controls below show
        ' whatever values were loaded before any failure.
        loadfile.Close()
        General.toolbox.numID.Value = CInt(TorlaBex.ScreenID)
        General.toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
        General.toolbox.cbxIP.Checked = TorlaBex.ShowIP


        General.toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
        General.toolbox.numPrecision.Value = CDec(TorlaBex.Precision)
        General.toolbox.cbxInvX.Checked = TorlaBex.INVX
        General.toolbox.cbxInvY.Checked = TorlaBex.INVY
        General.toolbox.cbxSwapXY.Checked = TorlaBex.SWAPXY

        General.toolbox.numZoom.Value = CType(TorlaBex.Zfactor, Decimal)
        General.toolbox.numAspect.Value = CType(TorlaBex.Aspectfactor, Decimal)
        General.toolbox.numXOff.Value = CType(TorlaBex.XOffset, Decimal)
        General.toolbox.numYOff.Value = CType(TorlaBex.YOffset, Decimal)
        ' The Z control shows the negated offset, so a ZOffset of 2.5 appears as -2.5.
        General.toolbox.numZ.Value = CType(-1 * TorlaBex.ZOffset, Decimal)

        General.toolbox.RefreshMeshItemList()
        General.toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

        General.toolbox.RefreshCamItemList()
        General.toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName


        General.toolbox.numArtSubnet.Value = CreateArtnetInput.ArtnetInput.InputSubnet
        General.toolbox.numArtUniverse.Value = CreateArtnetInput.ArtnetInput.InputUniverse
        General.toolbox.numArtStart.Value = CreateArtnetInput.ArtnetInput.InputStartAddress
        General.toolbox.SwitchArtnet(EnableArtnet)
        General.toolbox.cbxEnableArtnet.Checked = EnableArtnet

        General.toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled
        General.toolbox.numSite.Value = SolvoTo.SolvoToSiteID
        General.toolbox.numDevice.Value = SolvoTo.SolvoToDeviceID
        General.toolbox.numInterval.Value = SolvoTo.SolvoToInterval

        General.toolbox.numCamX.Value = CType(TorlaBex.CamX, Decimal)
        General.toolbox.numCamY.Value = CType(TorlaBex.CamY, Decimal)
        General.toolbox.numCamZ.Value = CType(TorlaBex.CamZ, Decimal)
        General.toolbox.numLookX.Value = CType(TorlaBex.CamLookX, Decimal)
        General.toolbox.numLookY.Value = CType(TorlaBex.CamLookY, Decimal)
        General.toolbox.numLookZ.Value = CType(TorlaBex.CamLookZ, Decimal)
        General.toolbox.numCamFOV.Value = CType(TorlaBex.CamFov, Decimal)

        TorlaBex.DefaultTexture() ' restore default
        TorlaBex.UpdateTextureFile() ' and reload

        ' The stretch orientation is applied only when StrechedMode is set. Each case passes False
        ' to its matching method.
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

        General.toolbox.RefreshMeshList()
        ' Set again because the control updates and layout calls above come after the earlier
        ' flag.
        TorlaBex.changesmade = True

        TorlaBex.Invalidate()
        TorlaBex.Focus()

        TorlaBex.exitwithsave = False


        ' Open proper background for masking
        Dim maskfile As String = lfile
        ' The path drops its last three characters and has "png" appended. For example, "rig.cfg"
        ' becomes "rig." and then "rig.png", which assumes a three-letter extension.
        maskfile = maskfile.Substring(0, maskfile.Length - 3)

        Try
            ' The PNG is scaled onto a white canvas the size of ICMask and applied as the
            ' background mask. Any failure, such as a missing file, is ignored.
            Dim bmpSource As New Bitmap(maskfile + "png")
            Dim bmpTarget As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))

            Dim graphicsTarget As Graphics = Graphics.FromImage(bmpTarget)

            graphicsTarget.Clear(Color.White)
            graphicsTarget.DrawImage(bmpSource, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            bmpSource.Dispose()
            MaskCanvas.ApplyMaskToBG(bmpTarget)

        Catch ex As Exception

        End Try


        'Then carry on with setting culture to invariant.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.InvariantCulture

    End Sub

End Module
