' Loads a saved settings file into the TorlaBex view, its mesh collection, the Art-Net input and
' SolvoTo settings, and the toolbox controls, by reading the stream one line per value in a fixed
' order. Warp grids come first, then display options, then a counted list of mesh items, then
' network and camera values. Only after the whole file has been read, and the stream closed, are
' the toolbox controls set and the stretched orientation applied. An optional PNG mask with the
' same base name as the file is then applied to the background.
Imports System.Threading
Imports System.Windows.Media.Media3D


Partial Module loadSettings


  Private Sub importRev53(ByRef loadfile As IO.StreamReader, lfile As String)

    Dim artenabled As Boolean

    ' Counts and flags below go through implicit string conversion, which follows the thread
    ' culture. Fractional values go through StringToDouble.
    Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.CurrentCulture
    Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.CurrentUICulture


    ' The first line is a marker value. Under a culture with a comma decimal separator, a line
    ' such as 1.23 converts to 123, which sets ReplaceCommaWithDot. If it converts to 1.23, the
    ' flag is cleared. Any other value leaves the flag unchanged.
    Dim DotCommaCheck As Double
    DotCommaCheck = loadfile.ReadLine
    If DotCommaCheck = 123 Then ReplaceCommaWithDot = True
    If DotCommaCheck = 1.23 Then ReplaceCommaWithDot = False

    TorlaBex.NX = loadfile.ReadLine()
    TorlaBex.NY = loadfile.ReadLine()

    ' The toolbox gets the resolution read from the file.
    TorlaBex.ResolutionX = loadfile.ReadLine()
    TorlaBex.ResolutionY = loadfile.ReadLine()

    General.toolbox.numResX.Value = TorlaBex.ResolutionX
    General.toolbox.numResY.Value = TorlaBex.ResolutionY


    ' Both bounds are inclusive, and y varies fastest. With NX = 3 and NY = 2 there are 4 × 3 = 12
    ' points, which is 24 lines.
    For i = 0 To TorlaBex.NX
      For j = 0 To TorlaBex.NY
        TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine)
        TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine)
      Next
    Next


    ' Output offsets cover (ResolutionX + 1) × (ResolutionY + 1) points, two lines each. A failed
    ' read up to here is not caught in this method.
    For i = 0 To TorlaBex.ResolutionX
      For j = 0 To TorlaBex.ResolutionY
        TorlaBex.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine())
        TorlaBex.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine())
      Next
    Next


    TorlaBex.changesmade = True


    ' Any failed read or conversion from here on ends this block with a message. Fields set so
    ' far keep their new values and the rest keep their old ones. The toolbox is still updated
    ' below.
    Try
      TorlaBex.ScreenID = loadfile.ReadLine()
      TorlaBex.ShowScreenID = loadfile.ReadLine()
      TorlaBex.ShowIP = loadfile.ReadLine()
      TorlaBex.Precision = StringToDouble(loadfile.ReadLine())
      TorlaBex.TextureFile = loadfile.ReadLine()
      TorlaBex.INVX = loadfile.ReadLine()
      TorlaBex.INVY = loadfile.ReadLine()
      TorlaBex.DrawBackGround = loadfile.ReadLine()
      TorlaBex.BGTextureFile = loadfile.ReadLine()
      ' A missing or unreadable background image is ignored, so the remaining lines are still
      ' read. ShowBG or HideBG runs only when the bitmap loads.
      Try
        TorlaBex.bitBackGround = New Drawing.Bitmap(TorlaBex.BGTextureFile)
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

      TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine())
      TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine())
      TorlaBex.XOffset = StringToDouble(loadfile.ReadLine())
      TorlaBex.YOffset = StringToDouble(loadfile.ReadLine())
      TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine())

      TorlaBex.StrechedMode = loadfile.ReadLine
      TorlaBex.StrechedOrientation = loadfile.ReadLine

      ' One NotInUse flag per output point, in the same order as the offsets read above.
      For i = 0 To TorlaBex.ResolutionX
        For j = 0 To TorlaBex.ResolutionY
          TorlaBex.OutP(i, j).NotInUse = loadfile.ReadLine
        Next
      Next

      ' Existing meshes are removed before the new ones are read, so a failure partway through
      ' leaves only the items read so far.
      TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
      TorlaBex.MeshCol.Clear()
      TorlaBex.MeshIndex = loadfile.ReadLine()
      ' The item count is read once, when the loop starts. A count of 0 reads no items.
      For a As Integer = 1 To loadfile.ReadLine() Step 1
        Dim itMesh As New MeshItem
        itMesh.Name = loadfile.ReadLine()
        itMesh.Type = TorlaBex.Meshtypes.FFDMesh

        itMesh.NX = loadfile.ReadLine
        itMesh.NY = loadfile.ReadLine
        itMesh.ResolutionX = loadfile.ReadLine()
        itMesh.ResolutionY = loadfile.ReadLine

        itMesh.XOffset = StringToDouble(loadfile.ReadLine())
        itMesh.YOffset = StringToDouble(loadfile.ReadLine())
        itMesh.ZOffset = StringToDouble(loadfile.ReadLine())

        itMesh.Zfactor = StringToDouble(loadfile.ReadLine())
        itMesh.Aspectfactor = StringToDouble(loadfile.ReadLine())

        ' The check is case-sensitive. A name containing "Mesh" carries grid data, and a name
        ' containing "3d" carries geometry. A name with both reads both blocks in that order. A
        ' name with neither reads only the header lines above and is not added to MeshCol.
        If itMesh.Name.Contains("Mesh") Then
          For i = 0 To itMesh.NX
            For j = 0 To itMesh.NY
              itMesh.InP(i, j).x = StringToDouble(loadfile.ReadLine)
              itMesh.InP(i, j).y = StringToDouble(loadfile.ReadLine)
            Next
          Next

          ' Each output point takes seven lines, in this order: NotInUse, xoffset, yoffset, u, v,
          ' uoffset, voffset.
          For i = 0 To itMesh.ResolutionX
            For j = 0 To itMesh.ResolutionY
              itMesh.OutP(i, j).NotInUse = loadfile.ReadLine
              itMesh.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine())
              itMesh.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine())

              itMesh.OutP(i, j).u = StringToDouble(loadfile.ReadLine())
              itMesh.OutP(i, j).v = StringToDouble(loadfile.ReadLine())
              itMesh.OutP(i, j).uoffset = StringToDouble(loadfile.ReadLine())
              itMesh.OutP(i, j).voffset = StringToDouble(loadfile.ReadLine())


            Next
          Next
          TorlaBex.MeshCol.Add(itMesh, itMesh.Name)

          ' The item must be in MeshCol before it is initialised by name.
          TorlaBex.InitWithCurrentWarpItem(itMesh.Name)

        End If


        Dim MeshGeometry3 As New MeshGeometry3D()
        Dim ModelVisualMesh3 As New ModelVisual3D()


        If itMesh.Name.Contains("3d") Then

          Dim x, y, z As Double
          Dim i1 As Integer
          MeshGeometry3.Positions.Clear()
          MeshGeometry3.TriangleIndices.Clear()
          MeshGeometry3.Normals.Clear()
          MeshGeometry3.TextureCoordinates.Clear()

          ' Each geometry section starts with its own count line. Positions take three lines each,
          ' so a count of 4 reads 12 more lines. A count of 0 skips the section.
          For g As Integer = 0 To loadfile.ReadLine() - 1 Step 1
            x = StringToDouble(loadfile.ReadLine)
            y = StringToDouble(loadfile.ReadLine)
            z = StringToDouble(loadfile.ReadLine)
            MeshGeometry3.Positions.Add(New Point3D(x, y, z))

          Next

          ' Triangle indices take one line each.
          For g As Integer = 0 To loadfile.ReadLine() - 1 Step 1
            i1 = loadfile.ReadLine
            MeshGeometry3.TriangleIndices.Add(i1)

          Next

          For g As Integer = 0 To loadfile.ReadLine() - 1 Step 1
            x = StringToDouble(loadfile.ReadLine)
            y = StringToDouble(loadfile.ReadLine)
            z = StringToDouble(loadfile.ReadLine)
            MeshGeometry3.Normals.Add(New Point3D(x, y, z))

          Next

          ' Texture coordinates take two lines each, u then v.
          For g As Integer = 0 To loadfile.ReadLine() - 1 Step 1
            x = StringToDouble(loadfile.ReadLine)
            y = StringToDouble(loadfile.ReadLine)
            MeshGeometry3.TextureCoordinates.Add(New System.Windows.Point(x, y))

          Next


          ModelVisualMesh3.Content = New GeometryModel3D(MeshGeometry3, TorlaBex.mat)

          TorlaBex.AddMeshListItem3DS(itMesh.Name, ModelVisualMesh3, MeshGeometry3, Nothing)

        End If
      Next

      ' The selected mesh name follows all the items. It is applied only after every item exists.
      TorlaBex.CurrentMeshName = loadfile.ReadLine

      TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
      TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)


      TorlaBex.PBIP = loadfile.ReadLine
      TorlaBex.PBDomain = loadfile.ReadLine

      ' Held in a local variable until the toolbox is updated, where it drives both SwitchArtnet
      ' and the checkbox.
      artenabled = loadfile.ReadLine

      CreateArtnetInput.ArtnetInput.InputSubnet = loadfile.ReadLine
      CreateArtnetInput.ArtnetInput.InputUniverse = loadfile.ReadLine
      CreateArtnetInput.ArtnetInput.InputStartAddress = loadfile.ReadLine

      SolvoTo.SolvoToSiteID = loadfile.ReadLine
      SolvoTo.SolvoToDeviceID = loadfile.ReadLine
      SolvoTo.SolvoToEnabled = loadfile.ReadLine

      TorlaBex.CamX = StringToDouble(loadfile.ReadLine())
      TorlaBex.CamY = StringToDouble(loadfile.ReadLine())
      TorlaBex.CamZ = StringToDouble(loadfile.ReadLine())

      TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine())
      TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine())
      TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine())

      TorlaBex.CamFov = StringToDouble(loadfile.ReadLine())


    Catch ex As Exception
      ' The stream is still closed after this message, and the toolbox is updated with whatever
      ' values were set.
      Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
    End Try

    loadfile.Close()


    ' These controls are set only after the stream is closed, so each one reflects the final
    ' value, whether from the file or the previous one.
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
    ' The Z control shows the negated offset, so a ZOffset of 5 appears as -5.
    General.toolbox.numZ.Value = -TorlaBex.ZOffset

    General.toolbox.RefreshMeshItemList()
    General.toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

    General.toolbox.numArtSubnet.Value = CreateArtnetInput.ArtnetInput.InputSubnet
    General.toolbox.numArtUniverse.Value = CreateArtnetInput.ArtnetInput.InputUniverse
    General.toolbox.numArtStart.Value = CreateArtnetInput.ArtnetInput.InputStartAddress
    General.toolbox.SwitchArtnet(artenabled)
    General.toolbox.cbxEnableArtnet.Checked = artenabled

    General.toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled
    General.toolbox.numSite.Value = SolvoTo.SolvoToSiteID
    General.toolbox.numDevice.Value = SolvoTo.SolvoToDeviceID


    General.toolbox.numCamX.Value = TorlaBex.CamX
    General.toolbox.numCamY.Value = TorlaBex.CamY
    General.toolbox.numCamZ.Value = TorlaBex.CamZ

    General.toolbox.numLookX.Value = TorlaBex.CamLookX
    General.toolbox.numLookY.Value = TorlaBex.CamLookY
    General.toolbox.numLookZ.Value = TorlaBex.CamLookZ

    General.toolbox.numCamFOV.Value = TorlaBex.CamFov


    TorlaBex.UpdateTextureFile()


    ' An orientation string not listed below leaves the layout unchanged.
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

    TorlaBex.changesmade = True
    TorlaBex.Invalidate()

    TorlaBex.Focus()

    TorlaBex.exitwithsave = False

    ' The last three characters of the path are replaced with "png". For example, "show.cfg"
    ' becomes "show.png". This assumes a three-letter extension.
    Dim maskfile As String = lfile
    maskfile = maskfile.Substring(0, maskfile.Length - 3)
    Try

      Dim maskImage As New Drawing.Bitmap(maskfile & "png")
      ' The mask is scaled onto a white canvas the size of ICMask. A missing or invalid mask file
      ' is skipped silently.
      Dim TileBitmap As Bitmap = New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
      Dim Graphic1 As Graphics = Graphics.FromImage(TileBitmap)
      Graphic1.Clear(Color.White)
      Graphic1.DrawImage(maskImage, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
      Graphic1.Dispose()
      maskImage.Dispose()
      MaskCanvas.ApplyMaskToBG(TileBitmap)

    Catch ex As Exception

    End Try

    ' The culture is switched to invariant only when the method reaches its end without an
    ' exception escaping.
    System.Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
    System.Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.InvariantCulture


  End Sub

End Module
