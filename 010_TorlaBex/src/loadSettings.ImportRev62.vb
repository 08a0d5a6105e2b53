' Restores a warp-projection session from a line-oriented settings text file, one value per line,
' and pushes the result into the TorlaBex renderer, the toolbox controls, the Art-Net input and a
' mask image. importRev62 reads the file strictly in sequence, so the order of ReadLine calls is
' the file format: the main warp grid first, then screen and camera settings, then a counted list
' of mesh items, then network and colour values. The reader is closed and the toolbox is refreshed
' from whatever was loaded. Finally a PNG mask that shares the settings file's base name is
' applied, and the thread culture is set to invariant.
Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports Emgu.CV
Imports Emgu.CV.Util
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Media3D


Partial Module loadSettings


    ''' <summary>
    ''' Reads from loadfile, which must be positioned at the start of the file and is closed here.
    ''' lfile is the settings path, used only to find the mask image. Everything before the Try
    ''' block runs unguarded, so a bad line in the header or main grid throws to the caller before
    ''' the reader is closed.
    ''' </summary>
    Private Sub importRev62(ByRef loadfile As System.IO.StreamReader, ByVal lfile As String)

        ' Held locally until after the reader is closed, then passed to SwitchArtnet and the
        ' checkbox.
        Dim Artnetenabled As Boolean

        ' The implicit String-to-number conversions below, such as the one on the next line, use
        ' the thread's culture, which is set to invariant at the end of the method.
        Thread.CurrentThread.CurrentCulture = CultureInfo.CurrentCulture
        Thread.CurrentThread.CurrentUICulture = CultureInfo.CurrentUICulture
        ' The first line is a marker whose parsed value selects ReplaceCommaWithDot. If it parses
        ' to neither 123 nor 1.23, the flag keeps its previous value. A non-numeric line throws
        ' here.
        Dim DotCommaCheck As Double = loadfile.ReadLine()
        'Select Version
        If DotCommaCheck = 123 Then
            ReplaceCommaWithDot = True
        End If
        If DotCommaCheck = 1.23 Then
            ReplaceCommaWithDot = False
        End If
        'Regular Warper
        TorlaBex.NX = loadfile.ReadLine()
        ' NX and NY are the highest indices of the input control grid. ResolutionX and ResolutionY
        ' are the highest indices of the output grid, not counts.
        TorlaBex.NY = loadfile.ReadLine()
        TorlaBex.ResolutionX = loadfile.ReadLine()
        TorlaBex.ResolutionY = loadfile.ReadLine()
        ' The toolbox resolution fields are set straight from the file values before the grids are
        ' read.
        General.toolbox.numResX.Value = TorlaBex.ResolutionX
        General.toolbox.numResY.Value = TorlaBex.ResolutionY
        ' The bounds are inclusive, so the file holds (NX+1)*(NY+1) points of three lines each.
        ' For example, NX=3 and NY=2 give 12 points and 36 lines.
        For i = 0 To TorlaBex.NX

            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = (StringToDouble(loadfile.ReadLine()))
                TorlaBex.InP(i, j).y = (StringToDouble(loadfile.ReadLine()))
                TorlaBex.InP(i, j).z = (StringToDouble(loadfile.ReadLine()))
            Next j
        Next i
        ' Only the x/y/z offsets of each output point are read here. Their NotInUse flags come
        ' later in a second pass that uses the same traversal order.
        For i = 0 To TorlaBex.ResolutionX
            For j = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).xoffset = (StringToDouble(loadfile.ReadLine()))
                TorlaBex.OutP(i, j).yoffset = (StringToDouble(loadfile.ReadLine()))
                TorlaBex.OutP(i, j).zoffset = (StringToDouble(loadfile.ReadLine()))
            Next
        Next
        ' Marks the state as modified even though it was just loaded.
        TorlaBex.changesmade = True

        'ScreenSettings
        Try
            ' From here on, a failure shows a message and keeps whatever was already assigned. The
            ' reader is still closed afterwards, and the GUI is filled from the partly loaded
            ' state.
            TorlaBex.ScreenID = loadfile.ReadLine()
            TorlaBex.ShowScreenID = loadfile.ReadLine()
            TorlaBex.ShowIP = loadfile.ReadLine()
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine())
            TorlaBex.TextureFile = loadfile.ReadLine()
            TorlaBex.INVX = loadfile.ReadLine()
            TorlaBex.INVY = loadfile.ReadLine()
            TorlaBex.DrawBackGround = loadfile.ReadLine()
            TorlaBex.BGTextureFile = loadfile.ReadLine()
            ' If the background image is missing or unreadable, the error is swallowed. The
            ' DrawBackGround flag is still applied below.
            Try
                TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
            Catch ex As Exception
            End Try
            General.toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
            If TorlaBex.DrawBackGround = True Then
                TorlaBex.ShowBG()
            Else
                TorlaBex.HideBG()
            End If

            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine())
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine())
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.StrechedMode = loadfile.ReadLine()
            TorlaBex.StrechedOrientation = loadfile.ReadLine()
            ' One boolean line per output point, row-major over ResolutionX then ResolutionY,
            ' which matches the offset loop above.
            For q = 0 To TorlaBex.ResolutionX
                For k = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(q, k).NotInUse = loadfile.ReadLine()
                Next
            Next
            ' Existing mesh items are removed from both the renderer and MeshCol before the file's
            ' items are read, so loading replaces the list rather than adding to it.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()

            TorlaBex.MeshCol.Clear()
            TorlaBex.MeshIndex = loadfile.ReadLine()
            ' This is the number of mesh items that follow. A value of 0 or less skips the loop.
            Dim n As Integer = loadfile.ReadLine()

            For m = 1 To n
                ' Each item starts with a 10-line header: the name, four integers and five
                ' doubles. The blocks that follow depend only on substrings of the name.
                Dim newWarpItem As New MeshItem
                newWarpItem.Name = loadfile.ReadLine()
                ' The type is set to FFDMesh for every item, whatever its name contains.
                newWarpItem.Type = TorlaBex.Meshtypes.FFDMesh
                newWarpItem.NX = loadfile.ReadLine
                newWarpItem.NY = loadfile.ReadLine
                newWarpItem.ResolutionX = loadfile.ReadLine
                newWarpItem.ResolutionY = loadfile.ReadLine
                newWarpItem.XOffset = (StringToDouble(loadfile.ReadLine()))
                newWarpItem.YOffset = (StringToDouble(loadfile.ReadLine()))
                newWarpItem.ZOffset = (StringToDouble(loadfile.ReadLine()))
                newWarpItem.Zfactor = (StringToDouble(loadfile.ReadLine()))
                newWarpItem.Aspectfactor = (StringToDouble(loadfile.ReadLine()))
                ' This is a case-sensitive test. Only items whose name contains "Mesh" carry grid
                ' data, and only they are added to MeshCol.
                If newWarpItem.Name.Contains("Mesh") Then

                    For xc = 0 To newWarpItem.NX
                        For yc = 0 To newWarpItem.NY
                            newWarpItem.InP(xc, yc).x = (StringToDouble(loadfile.ReadLine()))
                            newWarpItem.InP(xc, yc).y = (StringToDouble(loadfile.ReadLine()))
                            newWarpItem.InP(xc, yc).z = (StringToDouble(loadfile.ReadLine()))
                        Next
                    Next
                    ' Each output point takes 8 lines: NotInUse, three offsets, u, v and two uv
                    ' offsets. Resolution 1 by 1 therefore reads 4 points, which is 32 lines.
                    For xc = 0 To newWarpItem.ResolutionX
                        For yc = 0 To newWarpItem.ResolutionY
                            newWarpItem.OutP(xc, yc).NotInUse = loadfile.ReadLine()
                            newWarpItem.OutP(xc, yc).xoffset = (StringToDouble(loadfile.ReadLine()))
                            newWarpItem.OutP(xc, yc).yoffset = (StringToDouble(loadfile.ReadLine()))
                            newWarpItem.OutP(xc, yc).zoffset = (StringToDouble(loadfile.ReadLine()))
                            newWarpItem.OutP(xc, yc).u = (StringToDouble(loadfile.ReadLine()))
                            newWarpItem.OutP(xc, yc).v = (StringToDouble(loadfile.ReadLine()))
                            newWarpItem.OutP(xc, yc).uoffset = (StringToDouble(loadfile.ReadLine()))
                            newWarpItem.OutP(xc, yc).voffset = (StringToDouble(loadfile.ReadLine()))
                        Next
                    Next
                    ' The item is keyed by its name, which is the key that InitWithCurrentWarpItem
                    ' and the later UpdateCurrentWarpItem/SwitchToSelectedObj calls look it up by.
                    TorlaBex.MeshCol.Add(newWarpItem, newWarpItem.Name)

                    TorlaBex.InitWithCurrentWarpItem(newWarpItem.Name)
                End If

                Dim Positions As Point3DCollection
                Dim Triangles As Int32Collection
                Dim Normals As Vector3DCollection
                Dim texCoords As PointCollection
                Dim xval, yval, zVal As Double

                Dim MyMeshGeometry3D As New MeshGeometry3D
                'Add the positions and triangle indices to the mesh geometry
                Dim modelVisual3D As New ModelVisual3D
                ' This test is separate from the "Mesh" check, so a name containing both
                ' substrings reads the grid block and then this geometry block. A name containing
                ' neither has only its header read and is not kept.
                If newWarpItem.Name.Contains("3d") Then
                    MyMeshGeometry3D.Positions.Clear()
                    MyMeshGeometry3D.TriangleIndices.Clear()
                    MyMeshGeometry3D.Normals.Clear()
                    MyMeshGeometry3D.TextureCoordinates.Clear()
                    Positions = MyMeshGeometry3D.Positions
                    Triangles = MyMeshGeometry3D.TriangleIndices
                    Normals = MyMeshGeometry3D.Normals
                    texCoords = MyMeshGeometry3D.TextureCoordinates
                    Dim indexValue As Integer
                    Dim counterI As Integer

                    ' Each section stores its element count, and the loop runs to count-1, so a
                    ' count of 0 reads nothing. For example, 4 positions take 4 + 4*3 = 16 lines
                    ' including the count.
                    Dim numPositions As Integer = CInt(loadfile.ReadLine()) - 1
                    For counterI = 0 To numPositions

                        xval = StringToDouble(loadfile.ReadLine())
                        yval = StringToDouble(loadfile.ReadLine())
                        zVal = StringToDouble(loadfile.ReadLine())
                        Positions.Add(New Point3D(xval, yval, zVal))
                    Next

                    Dim counterL, numIndex As Integer
                    numIndex = CInt(loadfile.ReadLine()) - 1
                    For counterL = 0 To numIndex
                        ' Triangle indices take one integer per line. Normals below take three
                        ' lines each, and texture coordinates take two.
                        indexValue = loadfile.ReadLine()
                        Triangles.Add(indexValue)
                    Next

                    'Normals
                    Dim counterM, NumNormals As Integer
                    NumNormals = CInt(loadfile.ReadLine()) - 1
                    For counterM = 0 To NumNormals
                        xval = StringToDouble(loadfile.ReadLine())
                        yval = StringToDouble(loadfile.ReadLine())
                        zVal = StringToDouble(loadfile.ReadLine())
                        Normals.Add(New Vector3D(xval, yval, zVal))
                    Next

                    Dim counterN, NumTexCoords As Integer
                    NumTexCoords = CInt(loadfile.ReadLine()) - 1
                    For counterN = 0 To NumTexCoords
                        xval = StringToDouble(loadfile.ReadLine())
                        yval = StringToDouble(loadfile.ReadLine())
                        texCoords.Add(New System.Windows.Point(xval, yval))
                    Next

                    ' Each loaded 3D item is given the shared material TorlaBex.mat.
                    modelVisual3D.Content = New GeometryModel3D(MyMeshGeometry3D, TorlaBex.mat)

                    ' 3D items are registered through AddMeshListItem3DS rather than added to
                    ' MeshCol in this method.
                    TorlaBex.AddMeshListItem3DS(newWarpItem.Name, modelVisual3D, MyMeshGeometry3D, Nothing)
                End If

            Next
            ' The name of the selected item is read after all items exist, so it can be resolved
            ' among them.
            TorlaBex.CurrentMeshName = loadfile.ReadLine()
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
            ' The next lines read the PB link address and domain, the Art-Net enable flag and
            ' patch, the SolvoTo link settings and the camera pose. These are applied to the
            ' toolbox only after the reader is closed.
            TorlaBex.PBIP = loadfile.ReadLine()
            TorlaBex.PBDomain = loadfile.ReadLine()
            Artnetenabled = loadfile.ReadLine()

            CreateArtnetInput.ArtnetInput.InputSubnet = loadfile.ReadLine()
            CreateArtnetInput.ArtnetInput.InputUniverse = loadfile.ReadLine()
            CreateArtnetInput.ArtnetInput.InputStartAddress = loadfile.ReadLine()
            SolvoToSiteID = loadfile.ReadLine()
            SolvoToDeviceID = loadfile.ReadLine()
            SolvoToEnabled = loadfile.ReadLine()
            SolvoToInterval = loadfile.ReadLine()
            TorlaBex.CamX = (StringToDouble(loadfile.ReadLine()))
            TorlaBex.CamY = (StringToDouble(loadfile.ReadLine()))
            TorlaBex.CamZ = (StringToDouble(loadfile.ReadLine()))
            TorlaBex.CamLookX = (StringToDouble(loadfile.ReadLine()))
            TorlaBex.CamLookY = (StringToDouble(loadfile.ReadLine()))
            TorlaBex.CamLookZ = (StringToDouble(loadfile.ReadLine()))
            TorlaBex.CamFov = (StringToDouble(loadfile.ReadLine()))
            ' The grid colour is stored as three integer lines, R, G and B. Color.FromArgb throws
            ' for any value outside 0–255, and that error lands in the Catch below.
            Dim r As Integer = loadfile.ReadLine
            Dim g As Integer = loadfile.ReadLine
            Dim b As Integer = loadfile.ReadLine
            General.toolbox.btnGridCol.BackColor = System.Drawing.Color.FromArgb(r, g, b)
            TorlaBex.SetMeshColor(System.Drawing.Color.FromArgb(r, g, b))
            TorlaBex.SWireSetColor(System.Drawing.Color.FromArgb(r, g, b))
            ' The same three-line layout holds the background colour. It is used for the window
            ' back colour and the toolbox transparency colour.
            Dim Rb As Integer = loadfile.ReadLine
            Dim BG As Integer = loadfile.ReadLine
            Dim BB As Integer = loadfile.ReadLine
            General.toolbox.btnBGCol.BackColor = System.Drawing.Color.FromArgb(Rb, BG, BB)
            TorlaBex.BackColor = System.Drawing.Color.FromArgb(Rb, BG, BB)
            General.toolbox.transcol = System.Drawing.Color.FromArgb(Rb, BG, BB)
            ' The WPF background is coloured only when no background image is drawn.
            If TorlaBex.DrawBackGround = False Then
                TorlaBex.SetWPFBGColor(System.Drawing.Color.FromArgb(Rb, BG, BB))
            End If

        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try


        ' The toolbox refresh below runs after the Try, so it also runs after a partial read.
        loadfile.Close()
        'update gui
        General.toolbox.numID.Value = TorlaBex.ScreenID
        General.toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
        General.toolbox.cbxIP.Checked = TorlaBex.ShowIP
        General.toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
        General.toolbox.numPrecision.Value = TorlaBex.Precision
        General.toolbox.cbxInvX.Checked = TorlaBex.INVX
        General.toolbox.cbxInvY.Checked = TorlaBex.INVY
        General.toolbox.numZoom.Value = TorlaBex.Zfactor
        General.toolbox.numAspect.Value = TorlaBex.Aspectfactor
        General.toolbox.numXOff.Value = TorlaBex.XOffset
        General.toolbox.numYOff.Value = TorlaBex.YOffset
        ' The Z offset is shown in the toolbox with its sign inverted.
        General.toolbox.numZ.Value = -1 * TorlaBex.ZOffset

        General.toolbox.RefreshMeshItemList()
        General.toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
        General.toolbox.numArtSubnet.Value = CreateArtnetInput.ArtnetInput.InputSubnet
        General.toolbox.numArtUniverse.Value = CreateArtnetInput.ArtnetInput.InputUniverse
        General.toolbox.numArtStart.Value = CreateArtnetInput.ArtnetInput.InputStartAddress
        General.toolbox.SwitchArtnet(Artnetenabled)
        General.toolbox.cbxEnableArtnet.Checked = Artnetenabled
        General.toolbox.cbxPBLink.Checked = SolvoToEnabled
        General.toolbox.numSite.Value = SolvoToSiteID
        General.toolbox.numDevice.Value = SolvoToDeviceID
        General.toolbox.numInterval.Value = SolvoToInterval
        General.toolbox.numCamX.Value = TorlaBex.CamX
        General.toolbox.numCamY.Value = TorlaBex.CamY
        General.toolbox.numCamZ.Value = TorlaBex.CamZ
        General.toolbox.numLookX.Value = TorlaBex.CamLookX
        General.toolbox.numLookY.Value = TorlaBex.CamLookY
        General.toolbox.numLookZ.Value = TorlaBex.CamLookZ
        General.toolbox.numCamFOV.Value = TorlaBex.CamFov
        TorlaBex.UpdateTextureFile()
        ' An orientation string other than the nine listed cases leaves the layout unchanged.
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

        General.toolbox.RefreshMeshList()
        TorlaBex.changesmade = True
        TorlaBex.Invalidate()
        TorlaBex.Focus()
        ' Marks that the loaded state has not been saved. Together with changesmade, this sets the
        ' exit-save state after loading.
        TorlaBex.exitwithsave = False

        Dim maskfile As String = lfile
        ' Drops the last three characters and appends "png", so "show.txt" becomes "show.png".
        ' This assumes a three-character extension.
        maskfile = maskfile.Substring(0, maskfile.Length - 3)
        Try

            ' The mask is drawn scaled onto a white bitmap the size of ICMask before it is
            ' applied. If no mask file is found, the error is silently ignored.
            Dim _maskBitmap As New Bitmap(maskfile + "png")
            Dim targetbitmap As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim g2 As Graphics = Graphics.FromImage(targetbitmap)
            g2.Clear(System.Drawing.Color.White)
            g2.DrawImage(_maskBitmap, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            _maskBitmap.Dispose()
            MaskCanvas.ApplyMaskToBG(targetbitmap)

        Catch ex As Exception
        End Try


        ' The thread is left in the invariant culture after loading. This line is not reached if
        ' an earlier unguarded step threw.
        System.Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        System.Threading.Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture

    End Sub


End Module
