' Reads a settings file one value per line, in a fixed order, into the TorlaBex display, the
' module-level Art-Net and SolvoTo settings and the toolbox controls, then loads a mask image
' named after the file. The sequence of ReadLine calls is the file format, so inserting, removing
' or moving a read shifts every later value. The main warp grids are read before any error
' handling and everything after them inside one Try block. Once reading ends, the stream is
' closed, the toolbox is synced from the fields, any stretched layout is reapplied and the thread
' culture is set to invariant.
Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports Emgu

Partial Module loadSettings

    ''' <summary>
    ''' loadfile is closed inside this method on every path that gets past the grid reads, and lfile
    ''' serves only to build the mask image path.
    ''' </summary>
    Private Sub importRev66(ByRef loadfile As StreamReader, ByVal lfile As String)
        Dim EnableArtnet As Boolean

        ' The implicit String-to-Double, Integer and Boolean conversions below, such as the marker
        ' line and the Integer and Boolean fields, follow the thread's culture.
        Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CurrentCulture
        Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentUICulture


        Dim DotCommaCheck As Double


        ' The marker line is converted with the current culture, so its resulting value shows
        ' whether the file's decimal separator matches the culture's.
        DotCommaCheck = loadfile.ReadLine

        ' Under a culture where the dot is a group separator, a line written as 1.23 converts to
        ' 123 and sets ReplaceCommaWithDot. A value that is neither 123 nor 1.23 leaves the flag
        ' as it was.
        If DotCommaCheck = 123 Then ReplaceCommaWithDot = True
        If DotCommaCheck = 1.23 Then ReplaceCommaWithDot = False

        ' NX, NY and the resolutions are upper indices, not counts, because the loops below run
        ' from 0 to them inclusive.
        TorlaBex.NX = loadfile.ReadLine
        TorlaBex.NY = loadfile.ReadLine
        TorlaBex.ResolutionX = loadfile.ReadLine
        TorlaBex.ResolutionY = loadfile.ReadLine
        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY


        ' Input control points are read x outer, y inner, three lines each. For example NX=3 and
        ' NY=2 give 12 points and 36 lines. A failure here happens before the Try, so it leaves
        ' the method without closing the stream or resetting the culture.
        For x As Integer = 0 To TorlaBex.NX
            For y As Integer = 0 To TorlaBex.NY
                TorlaBex.InP(x, y).x = StringToDouble(loadfile.ReadLine())
                TorlaBex.InP(x, y).y = StringToDouble(loadfile.ReadLine())
                TorlaBex.InP(x, y).z = StringToDouble(loadfile.ReadLine())
            Next
        Next


        ' There is one offset triple per output point, (ResolutionX+1)·(ResolutionY+1) in all, in
        ' the same x-outer order the NotInUse flags use further down.
        For x As Integer = 0 To TorlaBex.ResolutionX
            For y As Integer = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(x, y).xoffset = StringToDouble(loadfile.ReadLine())
                TorlaBex.OutP(x, y).yoffset = StringToDouble(loadfile.ReadLine())
                TorlaBex.OutP(x, y).zoffset = StringToDouble(loadfile.ReadLine())
            Next
        Next

        TorlaBex.changesmade = True


        ' Only the reads from here on are guarded. A failure stops loading with a message. Fields
        ' read so far keep their new values, the rest keep their old ones, and the panel below is
        ' still refreshed.
        Try


            ' Boolean fields such as ShowScreenID and INVX rely on VB's String-to-Boolean
            ' conversion, so their lines must hold True, False or a number.
            TorlaBex.ScreenID = loadfile.ReadLine
            TorlaBex.ShowScreenID = loadfile.ReadLine
            TorlaBex.ShowIP = loadfile.ReadLine
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine())
            TorlaBex.TextureFile = loadfile.ReadLine()
            TorlaBex.INVX = loadfile.ReadLine
            TorlaBex.INVY = loadfile.ReadLine()
            TorlaBex.DrawBackGround = loadfile.ReadLine
            TorlaBex.BGTextureFile = loadfile.ReadLine()

            Try
                ' If the background image fails to load, the error is swallowed. Loading continues
                ' and bitBackGround keeps its previous bitmap.
                TorlaBex.bitBackGround = New Drawing.Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
            Catch ex As Exception
            End Try

            ' The checkbox and ShowBG or HideBG follow the flag read from the file, even when the
            ' image itself failed to load.
            toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
            If TorlaBex.DrawBackGround Then
                TorlaBex.ShowBG()
            Else
                TorlaBex.HideBG()
            End If

            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine())
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.StrechedMode = loadfile.ReadLine()
            TorlaBex.StrechedOrientation = loadfile.ReadLine()

            ' This reads one NotInUse line per output point, matching the grid order of the
            ' offsets read earlier.
            For ckx As Integer = 0 To TorlaBex.ResolutionX
                For cky As Integer = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(ckx, cky).NotInUse = loadfile.ReadLine()
                Next
            Next


            ' Existing meshes are removed from both the renderer and the collection first, so the
            ' file's list replaces them. If a later read fails, only the meshes read before the
            ' failure remain.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()

            TorlaBex.MeshIndex = loadfile.ReadLine
            Dim added As Integer
            ' added is the number of mesh records that follow. A value of zero or less skips the
            ' loop.
            added = loadfile.ReadLine
            For mi As Integer = 1 To added
                ' Each record starts with an 11-line header. Type is set to FFDMesh whatever the
                ' record holds.
                Dim tmpmesh As New MeshItem
                tmpmesh.Name = loadfile.ReadLine
                tmpmesh.Type = TorlaBex.Meshtypes.FFDMesh
                tmpmesh.NX = loadfile.ReadLine
                tmpmesh.NY = loadfile.ReadLine
                tmpmesh.ResolutionX = loadfile.ReadLine
                tmpmesh.ResolutionY = loadfile.ReadLine
                tmpmesh.XOffset = StringToDouble(loadfile.ReadLine())
                tmpmesh.YOffset = StringToDouble(loadfile.ReadLine())
                tmpmesh.ZOffset = StringToDouble(loadfile.ReadLine())
                tmpmesh.Zfactor = StringToDouble(loadfile.ReadLine())
                tmpmesh.Aspectfactor = StringToDouble(loadfile.ReadLine)

                ' Contains is case-sensitive. A name containing "Mesh" is followed by a grid block
                ' of 3 lines per input point and 8 per output point. For example NX=NY=1 with a
                ' 2×2 resolution takes 12 + 72 lines. A name with neither "Mesh" nor "3d" reads
                ' only its header and is not kept.
                If tmpmesh.Name.Contains("Mesh") Then

                    For x As Integer = 0 To tmpmesh.NX
                        For y As Integer = 0 To tmpmesh.NY
                            tmpmesh.InP(x, y).x = StringToDouble(loadfile.ReadLine)
                            tmpmesh.InP(x, y).y = StringToDouble(loadfile.ReadLine)
                            tmpmesh.InP(x, y).z = StringToDouble(loadfile.ReadLine)
                        Next
                    Next


                    For x As Integer = 0 To tmpmesh.ResolutionX
                        For y As Integer = 0 To tmpmesh.ResolutionY
                            tmpmesh.OutP(x, y).NotInUse = loadfile.ReadLine
                            tmpmesh.OutP(x, y).xoffset = StringToDouble(loadfile.ReadLine())
                            tmpmesh.OutP(x, y).yoffset = StringToDouble(loadfile.ReadLine())
                            tmpmesh.OutP(x, y).zoffset = StringToDouble(loadfile.ReadLine())
                            tmpmesh.OutP(x, y).u = StringToDouble(loadfile.ReadLine())
                            tmpmesh.OutP(x, y).v = StringToDouble(loadfile.ReadLine())
                            tmpmesh.OutP(x, y).uoffset = StringToDouble(loadfile.ReadLine())
                            tmpmesh.OutP(x, y).voffset = StringToDouble(loadfile.ReadLine())
                        Next
                    Next

                    ' The collection is keyed by name, so a duplicate name raises an error here,
                    ' which ends loading through the Catch below.
                    TorlaBex.MeshCol.Add(tmpmesh, tmpmesh.Name)
                    TorlaBex.InitWithCurrentWarpItem(tmpmesh.Name)
                End If
                Dim MeshGeo3D As New System.Windows.Media.Media3D.MeshGeometry3D
                Dim NewModel As New System.Windows.Media.Media3D.ModelVisual3D
                ' A lowercase "3d" name reads four count-prefixed geometry blocks. A name
                ' containing both markers reads the grid block first and then the geometry. These
                ' items reach the display through AddMeshListItem3DS, not MeshCol.
                If tmpmesh.Name.Contains("3d") Then


                    MeshGeo3D.Positions.Clear()
                    MeshGeo3D.TriangleIndices.Clear()
                    MeshGeo3D.Normals.Clear()
                    MeshGeo3D.TextureCoordinates.Clear()

                    Dim v1, v2, v3 As Double
                    Dim i1 As Integer

                    ' Each block's count line is read once, when its loop starts. A count of 0
                    ' skips the block. Each position takes three lines.
                    For i = 0 To (CInt(loadfile.ReadLine) - 1)
                        v1 = StringToDouble(loadfile.ReadLine)
                        v2 = StringToDouble(loadfile.ReadLine)
                        v3 = StringToDouble(loadfile.ReadLine)
                        MeshGeo3D.Positions.Add(New System.Windows.Media.Media3D.Point3D(v1, v2, v3))

                    Next i

                    ' This count is the number of index lines, one index per line, so a single
                    ' triangle needs a count of 3.
                    For i = 0 To (CInt(loadfile.ReadLine) - 1)

                        i1 = loadfile.ReadLine
                        MeshGeo3D.TriangleIndices.Add(i1)
                    Next i

                    For i = 0 To (CInt(loadfile.ReadLine) - 1)
                        v1 = StringToDouble(loadfile.ReadLine)
                        v2 = StringToDouble(loadfile.ReadLine)
                        v3 = StringToDouble(loadfile.ReadLine)
                        MeshGeo3D.Normals.Add(New System.Windows.Media.Media3D.Point3D(v1, v2, v3))

                    Next i

                    ' Texture coordinates take two lines each, u then v.
                    For i = 0 To (CInt(loadfile.ReadLine) - 1)
                        v1 = StringToDouble(loadfile.ReadLine)
                        v2 = StringToDouble(loadfile.ReadLine)
                        MeshGeo3D.TextureCoordinates.Add(New System.Windows.Point(v1, v2))
                    Next i


                    ' Every imported 3D model shares the material TorlaBex.mat.
                    NewModel.Content = New System.Windows.Media.Media3D.GeometryModel3D(MeshGeo3D, TorlaBex.mat)
                    TorlaBex.AddMeshListItem3DS(tmpmesh.Name, NewModel, MeshGeo3D, Nothing)
                End If
            Next
            ' The saved current mesh name is re-selected after all records exist, so that it can
            ' refer to any of them.
            TorlaBex.CurrentMeshName = loadfile.ReadLine()
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
            TorlaBex.PBIP = loadfile.ReadLine()
            TorlaBex.PBDomain = loadfile.ReadLine
            ' EnableArtnet stays local and is applied to the toolbox only after the stream is
            ' closed.
            EnableArtnet = loadfile.ReadLine
            ArtnetInput.InputSubnet = loadfile.ReadLine
            ArtnetInput.InputUniverse = loadfile.ReadLine
            ArtnetInput.InputStartAddress = loadfile.ReadLine
            SolvoToSiteID = loadfile.ReadLine
            SolvoToDeviceID = loadfile.ReadLine
            SolvoToEnabled = loadfile.ReadLine
            SolvoToInterval = loadfile.ReadLine

            TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)

            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)
            Dim NewCamRoll As Double
            NewCamRoll = StringToDouble(loadfile.ReadLine)

            ' Camera roll, aspect, lens and clipping values go straight into numeric controls. A
            ' value outside a control's Minimum..Maximum throws and ends loading with the message
            ' below.
            toolbox.numCamRoll.Value = NewCamRoll
            toolbox.numCamAspect.Value = StringToDouble(loadfile.ReadLine)

            toolbox.numLensX.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensY.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamNear.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamFar.Value = StringToDouble(loadfile.ReadLine)

            Dim r1 As Integer
            Dim g1 As Integer
            Dim b1 As Integer
            r1 = loadfile.ReadLine
            g1 = loadfile.ReadLine
            b1 = loadfile.ReadLine
            ' Color.FromArgb throws for any component outside 0..255. The same grid colour is
            ' given to the button, the mesh and the wireframe.
            toolbox.btnGridCol.BackColor = Color.FromArgb(r1, g1, b1)
            TorlaBex.SetMeshColor(Color.FromArgb(r1, g1, b1))
            TorlaBex.SWireSetColor(Color.FromArgb(r1, g1, b1))

            Dim r2 As Integer
            Dim g2 As Integer
            Dim b2 As Integer
            r2 = loadfile.ReadLine
            g2 = loadfile.ReadLine
            b2 = loadfile.ReadLine


            toolbox.btnBGCol.BackColor = Color.FromArgb(r2, g2, b2)
            TorlaBex.BackColor = Color.FromArgb(r2, g2, b2)
            toolbox.transcol = Color.FromArgb(r2, g2, b2)
            ' The WPF background colour is set only when no background image is drawn.
            If Not TorlaBex.DrawBackGround Then TorlaBex.SetWPFBGColor(Color.FromArgb(r2, g2, b2))
        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try


        ' Closing comes before the toolbox sync, which shows whatever the fields hold at this
        ' point.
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
        ' The control shows the negated offset, so a ZOffset of 2.5 appears as -2.5.
        toolbox.numZ.Value = (TorlaBex.ZOffset * -1)
        toolbox.RefreshMeshItemList()

        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

        toolbox.numArtSubnet.Value = ArtnetInput.InputSubnet
        toolbox.numArtUniverse.Value = ArtnetInput.InputUniverse
        toolbox.numArtStart.Value = ArtnetInput.InputStartAddress
        ' SwitchArtnet runs before the checkbox is set to the same value.
        toolbox.SwitchArtnet(EnableArtnet)
        toolbox.cbxEnableArtnet.Checked = EnableArtnet
        toolbox.cbxPBLink.Checked = SolvoToEnabled
        toolbox.numSite.Value = SolvoToSiteID
        toolbox.numDevice.Value = SolvoToDeviceID
        toolbox.numInterval.Value = SolvoToInterval


        toolbox.numCamX.Value = TorlaBex.CamX
        toolbox.numCamY.Value = TorlaBex.CamY
        toolbox.numCamZ.Value = TorlaBex.CamZ
        toolbox.numLookX.Value = TorlaBex.CamLookX
        toolbox.numLookY.Value = TorlaBex.CamLookY
        toolbox.numLookZ.Value = TorlaBex.CamLookZ
        toolbox.numCamFOV.Value = TorlaBex.CamFov

        TorlaBex.UpdateTextureFile()

        ' An orientation string that matches none of these cases leaves the layout as loaded, with
        ' no call made.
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
        Dim projektfile As String = lfile
        ' The last three characters are replaced, so "show.cfg" becomes "show.png". This assumes a
        ' three-letter extension.
        projektfile = projektfile.Substring(0, projektfile.Length - 3)

        Dim maskfile As String = projektfile & "png"
        Try
            Dim bmp As New Drawing.Bitmap(maskfile)

            ' The mask is scaled to the ICMask size over a white fill, so any transparent parts of
            ' the image come out white.
            Dim bmpTemp As Drawing.Bitmap = New Drawing.Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            'Set Graphics Object And Draw Picture To It

            Dim grTemp As Drawing.Graphics = Drawing.Graphics.FromImage(bmpTemp)
            grTemp.Clear(Color.White)

            grTemp.DrawImage(bmp, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            grTemp.Dispose()
            bmp.Dispose()
            ' A missing or unreadable mask file is ignored, and the current mask stays in place.
            MaskCanvas.ApplyMaskToBG(bmpTemp)

        Catch ex As Exception
        End Try

        ' The culture becomes invariant only on paths that reach this point, whatever it was when
        ' the method was called.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture

    End Sub

End Module
