' Loads one settings-file revision into the running editor by reading a StreamReader strictly line
' by line, one value per line, so every read depends on how many lines came before it. The main
' grid's control points and output offsets are read first, without local error handling. Display
' options, background, mesh items, network settings and camera are read next inside a Try that
' stops at the first bad line. The method then copies the loaded values into the toolbox controls,
' applies any stretched layout, and overlays a PNG mask found beside the file. The thread culture
' is set to invariant at the very end.
Imports System.IO
Imports System.Threading
Imports System.Globalization

Partial Module loadSettings



    Private Sub importRev59(ByRef loadfile As StreamReader, ByVal lfile As String)
        Dim i As Integer
        Dim j As Integer
        Dim maskfile As String
        Dim k As Integer
        Dim l As Integer
        Dim rcount As Integer

        Dim EnableArtnet As Boolean

        Thread.CurrentThread.CurrentCulture = CultureInfo.CurrentCulture
        Thread.CurrentThread.CurrentUICulture = CultureInfo.CurrentUICulture

        ' The first line is a separator probe. Under a culture that treats the comma as a group
        ' separator, "1,23" reads as 123, so 123.0 sets ReplaceCommaWithDot and 1.23 clears it.
        ' Any other value leaves the flag as it was.
        Dim DotCommaCheck As Double = CDbl(loadfile.ReadLine)
        If DotCommaCheck = 123.0 Then ReplaceCommaWithDot = True
        If DotCommaCheck = 1.23 Then ReplaceCommaWithDot = False

        TorlaBex.NX = CInt(loadfile.ReadLine)
        TorlaBex.NY = CInt(loadfile.ReadLine)
        TorlaBex.ResolutionX = CInt(loadfile.ReadLine)
        TorlaBex.ResolutionY = CInt(loadfile.ReadLine)
        General.toolbox.numResX.Value = TorlaBex.ResolutionX
        General.toolbox.numResY.Value = TorlaBex.ResolutionY

        ' Loops run from 0 to the count inclusive, so NX=3, NY=2 gives 12 control points, each
        ' taking three lines (x, y, z), for 36 lines. Errors in this block are not caught here and
        ' reach the caller.
        For i = 0 To TorlaBex.NX
            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).z = StringToDouble(loadfile.ReadLine)
            Next
        Next

        ' Output offsets use the same inclusive, x-major order: a 10x10 resolution reads 121
        ' points, each taking three lines.
        For k = 0 To TorlaBex.ResolutionX
            For l = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(k, l).xoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(k, l).yoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(k, l).zoffset = StringToDouble(loadfile.ReadLine)
            Next
        Next

        TorlaBex.changesmade = True


        ' A failure anywhere below stops reading at that line. Values already assigned are kept,
        ' and the toolbox sync after the Try still runs with them.
        Try
            TorlaBex.ScreenID = CInt(loadfile.ReadLine)
            TorlaBex.ShowScreenID = CBool(loadfile.ReadLine)
            TorlaBex.ShowIP = CBool(loadfile.ReadLine)
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine)
            TorlaBex.TextureFile = loadfile.ReadLine

            TorlaBex.INVX = CBool(loadfile.ReadLine)
            TorlaBex.INVY = CBool(loadfile.ReadLine)
            TorlaBex.DrawBackGround = CBool(loadfile.ReadLine)
            TorlaBex.BGTextureFile = loadfile.ReadLine
            ' The path line has already been consumed, so a missing or unreadable background image
            ' is skipped without misaligning the lines that follow.
            Try
                TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
                TorlaBex.changesmade = True
                If TorlaBex.DrawBackGround = True Then
                    TorlaBex.ShowBG()
                Else
                    TorlaBex.HideBG()
                End If

            Catch ex As Exception

            End Try

            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine)

            TorlaBex.StrechedMode = CBool(loadfile.ReadLine)
            TorlaBex.StrechedOrientation = loadfile.ReadLine

            ' One NotInUse flag per output point follows, in the same order as the offset block
            ' above.
            For l = 0 To TorlaBex.ResolutionX
                For rcount = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(l, rcount).NotInUse = CBool(loadfile.ReadLine)
                Next
            Next

            ' Existing mesh items are removed from the renderer and from MeshCol before new ones
            ' are read, so names from an earlier load don't remain beside the new keys.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()

            TorlaBex.MeshCol.Clear()

            TorlaBex.MeshIndex = CInt(loadfile.ReadLine)

            ' The count line is read once, as the loop's upper bound. Items are numbered 1 to that
            ' count, and a count of 0 reads no items.
            For j = 1 To CInt(loadfile.ReadLine)
                ' Each item starts with a ten-line header: name, NX, NY, ResolutionX, ResolutionY,
                ' three offsets, Zfactor and Aspectfactor. Type is set to FFDMesh whatever the
                ' file holds.
                Dim MyMeshItem As New MeshItem
                MyMeshItem.Name = loadfile.ReadLine
                MyMeshItem.Type = TorlaBex.Meshtypes.FFDMesh
                MyMeshItem.NX = CInt(loadfile.ReadLine)
                MyMeshItem.NY = CInt(loadfile.ReadLine)
                MyMeshItem.ResolutionX = CInt(loadfile.ReadLine)
                MyMeshItem.ResolutionY = CInt(loadfile.ReadLine)

                MyMeshItem.XOffset = StringToDouble(loadfile.ReadLine)
                MyMeshItem.YOffset = StringToDouble(loadfile.ReadLine)
                MyMeshItem.ZOffset = StringToDouble(loadfile.ReadLine)

                MyMeshItem.Zfactor = StringToDouble(loadfile.ReadLine)
                MyMeshItem.Aspectfactor = StringToDouble(loadfile.ReadLine)

                ' Grid data follows only when the name contains "Mesh", matched case-sensitively.
                ' Each control point takes 3 lines and each output point 8, so NX=NY=1 with a 2x2
                ' resolution reads 12 + 72 lines. Only these items are added to MeshCol here.
                If MyMeshItem.Name.Contains("Mesh") Then
                    For k = 0 To MyMeshItem.NX
                        For l = 0 To MyMeshItem.NY
                            MyMeshItem.InP(k, l).x = StringToDouble(loadfile.ReadLine)
                            MyMeshItem.InP(k, l).y = StringToDouble(loadfile.ReadLine)
                            MyMeshItem.InP(k, l).z = StringToDouble(loadfile.ReadLine)
                        Next
                    Next

                    For k = 0 To MyMeshItem.ResolutionX
                        For l = 0 To MyMeshItem.ResolutionY
                            MyMeshItem.OutP(k, l).NotInUse = CBool(loadfile.ReadLine)
                            MyMeshItem.OutP(k, l).xoffset = StringToDouble(loadfile.ReadLine)
                            MyMeshItem.OutP(k, l).yoffset = StringToDouble(loadfile.ReadLine)
                            MyMeshItem.OutP(k, l).zoffset = StringToDouble(loadfile.ReadLine)
                            MyMeshItem.OutP(k, l).u = StringToDouble(loadfile.ReadLine)
                            MyMeshItem.OutP(k, l).v = StringToDouble(loadfile.ReadLine)
                            MyMeshItem.OutP(k, l).uoffset = StringToDouble(loadfile.ReadLine)
                            MyMeshItem.OutP(k, l).voffset = StringToDouble(loadfile.ReadLine)
                        Next
                    Next

                    TorlaBex.MeshCol.Add(MyMeshItem, MyMeshItem.Name)
                    TorlaBex.InitWithCurrentWarpItem(MyMeshItem.Name)
                End If

                ' A name containing both "Mesh" and "3d" reads both blocks, in that order. A name
                ' containing neither consumes only its header.
                Dim MyMesh As New System.Windows.Media.Media3D.MeshGeometry3D
                Dim MyMeshVisual As New System.Windows.Media.Media3D.ModelVisual3D
                If MyMeshItem.Name.Contains("3d") Then
                    MyMesh.Positions.Clear()
                    MyMesh.TriangleIndices.Clear()
                    MyMesh.Normals.Clear()
                    MyMesh.TextureCoordinates.Clear()
                    Dim MyX, MyY, MyZ As Double

                    Dim MyTriI As Integer
                    ' Positions 
                    For l = 0 To CInt(loadfile.ReadLine) - 1
                        MyX = StringToDouble(loadfile.ReadLine)
                        MyY = StringToDouble(loadfile.ReadLine)
                        MyZ = StringToDouble(loadfile.ReadLine)
                        MyMesh.Positions.Add(New System.Windows.Media.Media3D.Point3D(MyX, MyY, MyZ))
                    Next

                    ' Indices
                    For l = 0 To CInt(loadfile.ReadLine) - 1
                        MyTriI = CInt(loadfile.ReadLine)
                        MyMesh.TriangleIndices.Add(MyTriI)
                    Next

                    ' Normals
                    For l = 0 To CInt(loadfile.ReadLine) - 1
                        MyX = StringToDouble(loadfile.ReadLine)
                        MyY = StringToDouble(loadfile.ReadLine)
                        MyZ = StringToDouble(loadfile.ReadLine)
                        MyMesh.Normals.Add(New System.Windows.Media.Media3D.Point3D(MyX, MyY, MyZ))
                    Next

                    ' TextureCoordinates
                    For l = 0 To CInt(loadfile.ReadLine) - 1
                        MyX = StringToDouble(loadfile.ReadLine)
                        MyY = StringToDouble(loadfile.ReadLine)
                        MyMesh.TextureCoordinates.Add(New System.Windows.Point(MyX, MyY))
                    Next

                    ' Every 3d item is built with the shared TorlaBex.mat material.
                    MyMeshVisual.Content = New System.Windows.Media.Media3D.GeometryModel3D(MyMesh, TorlaBex.mat)

                    ' Add renderer
                    TorlaBex.AddMeshListItem3DS(MyMeshItem.Name, MyMeshVisual, MyMesh, Nothing)
                End If
            Next

            ' The selected mesh name is read after all items, so it can refer to any of them; the
            ' warp item is updated before the selection is switched.
            TorlaBex.CurrentMeshName = loadfile.ReadLine
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = CInt(loadfile.ReadLine)
            ' The Artnet flag is held in a local and applied to the toolbox only after the file is
            ' closed.
            EnableArtnet = CBool(loadfile.ReadLine)

            CreateArtnetInput.ArtnetInput.InputSubnet = CInt(loadfile.ReadLine)
            CreateArtnetInput.ArtnetInput.InputUniverse = CInt(loadfile.ReadLine)
            CreateArtnetInput.ArtnetInput.InputStartAddress = CInt(loadfile.ReadLine)

            SolvoTo.SolvoToSiteID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToDeviceID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToEnabled = CBool(loadfile.ReadLine)
            SolvoTo.SolvoToInterval = CInt(loadfile.ReadLine)

            TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)


        Catch ex As Exception
            ' The message includes the exception text, so the user sees which conversion failed.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

        ' Close sits after the Try, so the reader is closed both after a full read and after a
        ' caught failure; the caller cannot read from it afterwards.
        loadfile.Close()

        ' From here on, the controls take their values from the shared fields. Fields the read
        ' never reached keep their earlier values.
        General.toolbox.numID.Value = TorlaBex.ScreenID
        General.toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID

        General.toolbox.cbxIP.Checked = TorlaBex.ShowIP
        General.toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
        General.toolbox.numPrecision.Value = CDec(TorlaBex.Precision)
        General.toolbox.cbxInvX.Checked = TorlaBex.INVX
        General.toolbox.cbxInvY.Checked = TorlaBex.INVY
        General.toolbox.numZoom.Value = CDec(TorlaBex.Zfactor)
        General.toolbox.numAspect.Value = CDec(TorlaBex.Aspectfactor)
        General.toolbox.numXOff.Value = CDec(TorlaBex.XOffset)
        General.toolbox.numYOff.Value = CDec(TorlaBex.YOffset)
        ' The Z control shows the offset with its sign flipped, e.g. a ZOffset of 2.5 appears as
        ' -2.5.
        General.toolbox.numZ.Value = CDec(-1 * TorlaBex.ZOffset)

        ' The mesh list is rebuilt before the combo text is set, so the loaded current name can be
        ' shown.
        General.toolbox.RefreshMeshItemList()
        General.toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

        General.toolbox.numArtSubnet.Value = CreateArtnetInput.ArtnetInput.InputSubnet
        General.toolbox.numArtUniverse.Value = CreateArtnetInput.ArtnetInput.InputUniverse
        General.toolbox.numArtStart.Value = CreateArtnetInput.ArtnetInput.InputStartAddress
        ' SwitchArtnet is called before the checkbox is updated.
        General.toolbox.SwitchArtnet(EnableArtnet)
        General.toolbox.cbxEnableArtnet.Checked = EnableArtnet

        General.toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled
        General.toolbox.numSite.Value = SolvoTo.SolvoToSiteID
        General.toolbox.numDevice.Value = SolvoTo.SolvoToDeviceID
        General.toolbox.numInterval.Value = SolvoTo.SolvoToInterval


        General.toolbox.numCamX.Value = CDec(TorlaBex.CamX)
        General.toolbox.numCamY.Value = CDec(TorlaBex.CamY)
        General.toolbox.numCamZ.Value = CDec(TorlaBex.CamZ)
        General.toolbox.numLookX.Value = CDec(TorlaBex.CamLookX)
        General.toolbox.numLookY.Value = CDec(TorlaBex.CamLookY)
        General.toolbox.numLookZ.Value = CDec(TorlaBex.CamLookZ)
        General.toolbox.numCamFOV.Value = CDec(TorlaBex.CamFov)

        TorlaBex.UpdateTextureFile()
        ' The orientation string must match one of these tags exactly. Any other value, or
        ' StrechedMode False, leaves the layout unchanged. Each call is passed False.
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
        TorlaBex.exitwithsave = False

        ' The mask path replaces the last three characters of the settings path with "png", e.g.
        ' "wall.cfg" becomes "wall.png". This assumes a three-character extension.
        maskfile = lfile
        maskfile = maskfile.Substring(0, maskfile.Length - 3)

        Try

            ' If the mask file is missing or unreadable, the exception is ignored and no mask is
            ' applied.
            Dim bm As Bitmap = New Bitmap(maskfile + "png")

            ' The mask is stretched onto a white canvas the size of ICMask, so any transparent
            ' areas of the PNG end up white. Only the source bitmap is disposed here; the canvas
            ' is handed to ApplyMaskToBG.
            Dim bmc As Bitmap = New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim gfx As Graphics = Graphics.FromImage(bmc)
            gfx.Clear(Color.White)

            gfx.DrawImage(bm, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            bm.Dispose()
            MaskCanvas.ApplyMaskToBG(bmc)
        Catch ex As Exception

        End Try

        ' Once the load finishes, the thread runs under the invariant culture.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture

    End Sub

End Module
