' Reads a project settings file line by line in a fixed order and applies it to the shared
' TorlaBex view, the toolbox controls, the Art-Net input and SolvoTo settings, and the mask
' canvas. The order is the grid and output offsets first, then display options, mesh items,
' markers, network and camera values, and colours. Every value sits on its own line, so each read
' depends on the exact count of lines read before it. After the file is closed, the loaded values
' are copied into the toolbox controls, any stretched layout is re-applied, and a PNG mask with
' the same base name is loaded if one exists.
Imports System.IO
Imports System.Windows.Media.Media3D

Partial Module loadSettings
  
  ''' <summary>
  ''' Closes loadfile itself once parsing ends. lfile is used only to work out the name of the mask
  ''' file.
  ''' </summary>
  Private Sub importRev69(ByRef loadfile As StreamReader, lfile As String)


    ' Stays False unless the file gets as far as its Art-Net flag, and SwitchArtnet receives this
    ' value either way.
    Dim EnableArtnet As Boolean

    ' CDbl, CInt and CBool below parse using the thread culture that is set here.
    System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CurrentCulture
    System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentUICulture

    Dim tempd As Double

    ' The first line is a format marker. 123.0 sets ReplaceCommaWithDot, 1.23 clears it, and any
    ' other value leaves the flag as it was, before any StringToDouble call runs.
    tempd = CDbl(loadfile.ReadLine)
    If tempd = 123.0# Then
      ReplaceCommaWithDot = True
    End If

    If tempd = 1.23 Then
      ReplaceCommaWithDot = False
    End If

    ' NX and NY are inclusive upper bounds. The loop below reads (NX+1)*(NY+1) points of three
    ' lines each, so NX=3 and NY=2 gives 12 points and 36 lines.
    TorlaBex.NX = CInt(loadfile.ReadLine)
    TorlaBex.NY = CInt(loadfile.ReadLine)

    TorlaBex.ResolutionX = CInt(loadfile.ReadLine)
    TorlaBex.ResolutionY = CInt(loadfile.ReadLine)

    toolbox.numResX.Value = CInt(TorlaBex.ResolutionX)
    toolbox.numResY.Value = CInt(TorlaBex.ResolutionY)

    ' This block and the reads above it sit outside the Try, so a bad line here leaves the method
    ' with an exception, before the reader is closed and before the culture is reset.
    For i = 0 To TorlaBex.NX
      For j = 0 To TorlaBex.NY
        TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine)
        TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine)
        TorlaBex.InP(i, j).z = StringToDouble(loadfile.ReadLine)
      Next
    Next

    ' One line each for x, y and z offset across an inclusive grid. ResolutionX=ResolutionY=10
    ' gives 121 cells and 363 lines.
    For i = 0 To TorlaBex.ResolutionX
      For j = 0 To TorlaBex.ResolutionY
        TorlaBex.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine)
        TorlaBex.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine)
        TorlaBex.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine)
      Next
    Next

    TorlaBex.changesmade = True

    ' From here on, one parse failure ends reading with a message; fields not yet reached keep their
    ' previous values, and the code after End Try still runs.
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
      ' A missing or unreadable background image is ignored here, so reading still continues with
      ' the next line.
      Try

        TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)
        TorlaBex.UpdateBGTextureFile()

        TorlaBex.Invalidate()

      Catch ex As Exception


      End Try


      toolbox.cbxBG.Checked = TorlaBex.DrawBackGround

      If TorlaBex.DrawBackGround = True Then
        TorlaBex.ShowBG()
      Else
        TorlaBex.HideBG()
      End If

      TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)
      TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine)
      TorlaBex.XOffset = StringToDouble(loadfile.ReadLine)
      TorlaBex.YOffset = StringToDouble(loadfile.ReadLine)
      TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine)

      TorlaBex.StrechedMode = CBool(loadfile.ReadLine)
      TorlaBex.StrechedOrientation = loadfile.ReadLine

      ' The NotInUse flags come in a second pass over the same grid as the offsets above, one line
      ' per cell.
      For j = 0 To TorlaBex.ResolutionX
        For k = 0 To TorlaBex.ResolutionY
          TorlaBex.OutP(j, k).NotInUse = CBool(loadfile.ReadLine)
        Next
      Next

     
      'remove objects from wpf renderer
      TorlaBex.RemoveAllMeshItemsFromWPFRenderer()

      ' Both the renderer and MeshCol are emptied before reading, so the loaded items replace the
      ' old ones instead of adding to them.
      TorlaBex.MeshCol.Clear()
      TorlaBex.MeshIndex = CInt(loadfile.ReadLine)

      Dim MeshColSize As Integer = CInt(loadfile.ReadLine)
      ' Each record has a name and ten header lines. A name containing "Mesh" is followed by a
      ' grid block of 3*(NX+1)*(NY+1) + 8*(ResolutionX+1)*(ResolutionY+1) lines. A name containing
      ' "3d" is followed by a geometry block. A name with neither has only the header, and a name
      ' with both has both blocks.
      For y = 1 To MeshColSize

        Dim newmesh As New MeshItem
        newmesh.Name = loadfile.ReadLine
        newmesh.Type = TorlaBex.Meshtypes.FFDMesh
        newmesh.NX = CInt(loadfile.ReadLine)
        newmesh.NY = CInt(loadfile.ReadLine)
        newmesh.ResolutionX = CInt(loadfile.ReadLine)
        newmesh.ResolutionY = CInt(loadfile.ReadLine)
        newmesh.XOffset = StringToDouble(loadfile.ReadLine)
        newmesh.YOffset = StringToDouble(loadfile.ReadLine)
        newmesh.ZOffset = StringToDouble(loadfile.ReadLine)
        newmesh.Zfactor = StringToDouble(loadfile.ReadLine)
        newmesh.Aspectfactor = StringToDouble(loadfile.ReadLine)
        If newmesh.Name.Contains("Mesh") Then

          For i = 0 To newmesh.NX
            For j = 0 To newmesh.NY
              newmesh.InP(i, j).x = StringToDouble(loadfile.ReadLine)
              newmesh.InP(i, j).y = StringToDouble(loadfile.ReadLine)
              newmesh.InP(i, j).z = StringToDouble(loadfile.ReadLine)
            Next
          Next

          For j = 0 To newmesh.ResolutionX
            For k = 0 To newmesh.ResolutionY
              newmesh.OutP(j, k).NotInUse = CBool(loadfile.ReadLine)
              newmesh.OutP(j, k).xoffset = StringToDouble(loadfile.ReadLine)
              newmesh.OutP(j, k).yoffset = StringToDouble(loadfile.ReadLine)
              newmesh.OutP(j, k).zoffset = StringToDouble(loadfile.ReadLine)
              newmesh.OutP(j, k).u = StringToDouble(loadfile.ReadLine)
              newmesh.OutP(j, k).v = StringToDouble(loadfile.ReadLine)
              newmesh.OutP(j, k).uoffset = StringToDouble(loadfile.ReadLine)
              newmesh.OutP(j, k).voffset = StringToDouble(loadfile.ReadLine)
            Next
          Next


          'add default released mesh to meshcol
          TorlaBex.MeshCol.Add(newmesh, newmesh.Name)


          TorlaBex.InitWithCurrentWarpItem(newmesh.Name)

        End If

        'readd existing 3d objects to the renderer
        Dim newMeshGeometry3D As MeshGeometry3D = New System.Windows.Media.Media3D.MeshGeometry3D
        Dim newModel As ModelVisual3D = New System.Windows.Media.Media3D.ModelVisual3D
        If newmesh.Name.Contains("3d") Then

          newMeshGeometry3D.Positions.Clear()
          newMeshGeometry3D.TriangleIndices.Clear()
          newMeshGeometry3D.Normals.Clear()
          newMeshGeometry3D.TextureCoordinates.Clear()

          Dim tx, ty, tz As Double
          ' Each geometry list is preceded by its count, and a count of 0 reads nothing. Positions
          ' and normals take three lines per item, indices one and texture coordinates two, so 4
          ' positions take 12 lines.
          For i As Integer = 0 To (CInt(loadfile.ReadLine) - 1)
            tx = StringToDouble(loadfile.ReadLine)
            ty = StringToDouble(loadfile.ReadLine)
            tz = StringToDouble(loadfile.ReadLine)

            newMeshGeometry3D.Positions.Add(New Point3D(tx, ty, tz))
          Next

          Dim nvi As Integer
          For i As Integer = 0 To (CInt(loadfile.ReadLine) - 1)
            nvi = CInt(loadfile.ReadLine)

            newMeshGeometry3D.TriangleIndices.Add(nvi)
          Next

          For i As Integer = 0 To (CInt(loadfile.ReadLine) - 1)
            tx = StringToDouble(loadfile.ReadLine)
            ty = StringToDouble(loadfile.ReadLine)
            tz = StringToDouble(loadfile.ReadLine)
            newMeshGeometry3D.Normals.Add(New Vector3D(tx, ty, tz))
          Next

          For i = 0 To (CInt(loadfile.ReadLine) - 1)
            tx = StringToDouble(loadfile.ReadLine)
            ty = StringToDouble(loadfile.ReadLine)

            newMeshGeometry3D.TextureCoordinates.Add(New System.Windows.Point(tx, ty))
          Next

          ' Every loaded 3D model shares the one material TorlaBex.mat.
          newModel.Content = New System.Windows.Media.Media3D.GeometryModel3D(newMeshGeometry3D, TorlaBex.mat)
          TorlaBex.AddMeshListItem3DS(newmesh.Name, newModel, newMeshGeometry3D, Nothing)


        End If
      Next


      ' The current mesh name comes after all mesh records, so the item it names already exists
      ' when it is selected.
      TorlaBex.CurrentMeshName = loadfile.ReadLine
      TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
      TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

      TorlaBex.MarkerCol.Clear()
      TorlaBex.MarkerIndex = CInt(loadfile.ReadLine)

      'read from file
      Dim MarkerColSize As Integer = CInt(loadfile.ReadLine)
      Dim name As String
      Dim X3D, Y3D, Z3D As Double
      Dim R, G, B As Integer
      ' Each marker takes eight lines: name, X, Y, Z, radius, and then R, G and B.
      For y = 1 To MarkerColSize
        name = loadfile.ReadLine
        X3D = StringToDouble(loadfile.ReadLine)
        Y3D = StringToDouble(loadfile.ReadLine)
        Z3D = StringToDouble(loadfile.ReadLine)

        Dim newmarker As New MarkerItem(name, New Point3D(X3D, Y3D, Z3D))
        newmarker.Radius = StringToDouble(loadfile.ReadLine)

        R = CInt(loadfile.ReadLine)
        G = CInt(loadfile.ReadLine)
        B = CInt(loadfile.ReadLine)

        ' FromArgb with three values gives an opaque colour and throws for any component outside 0
        ' to 255. That throw ends reading.
        newmarker.Colour = Color.FromArgb(R, G, B)

        TorlaBex.MarkerCol.Add(newmarker, name)
      Next

      toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)
      toolbox.UpdateMarkerList()


      'solvoto settings
      TorlaBex.PBIP = loadfile.ReadLine
      TorlaBex.PBDomain = CInt(loadfile.ReadLine)
      ' This is only stored in the local variable. It is applied after the file is closed.
      EnableArtnet = CBool(loadfile.ReadLine)

      'artnetinput settings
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
      ' Roll, aspect, lens, near and far go straight to toolbox controls and are not kept in
      ' TorlaBex fields.
      tempd = StringToDouble(loadfile.ReadLine)
      toolbox.numCamRoll.Value = CDec(tempd)
      toolbox.numCamAspect.Value = CDec(StringToDouble(loadfile.ReadLine))
      toolbox.numLensX.Value = CDec(StringToDouble(loadfile.ReadLine))
      toolbox.numLensY.Value = CDec(StringToDouble(loadfile.ReadLine))
      toolbox.numCamNear.Value = CDec(StringToDouble(loadfile.ReadLine))
      toolbox.numCamFar.Value = CDec(StringToDouble(loadfile.ReadLine))

      Dim tempi, tempj, tempk As Integer

      'read grid col
      tempi = CInt(loadfile.ReadLine)
      tempj = CInt(loadfile.ReadLine)
      tempk = CInt(loadfile.ReadLine)
      toolbox.btnGridCol.BackColor = Color.FromArgb(tempi, tempj, tempk)
      ' One colour is used for the button, the mesh lines and the SWire lines.
      TorlaBex.SetMeshColor(Color.FromArgb(tempi, tempj, tempk))
      TorlaBex.SWireSetColor(Color.FromArgb(tempi, tempj, tempk))

      'read bg col
      tempi = CInt(loadfile.ReadLine)
      tempj = CInt(loadfile.ReadLine)
      tempk = CInt(loadfile.ReadLine)
      toolbox.btnBGCol.BackColor = Color.FromArgb(tempi, tempj, tempk)
      TorlaBex.BackColor = Color.FromArgb(tempi, tempj, tempk)
      toolbox.transcol = Color.FromArgb(tempi, tempj, tempk)
      ' The WPF background colour is set only when no background image is drawn, so a loaded image
      ' is not covered.
      If Not TorlaBex.DrawBackGround Then
        TorlaBex.SetWPFBGColor(Color.FromArgb(tempi, tempj, tempk))
      End If

    Catch e As Exception
      Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & e.Message, "File Open Error")
    End Try

    'close file
    loadfile.Close()

    'init from savefile
    toolbox.numID.Value = CDec(TorlaBex.ScreenID)
    ' This runs whether or not reading finished, so controls for fields that were never reached
    ' show their earlier values.
    toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
    toolbox.cbxIP.Checked = TorlaBex.ShowIP
    toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
    toolbox.numPrecision.Value = CDec(TorlaBex.Precision)
    toolbox.cbxInvX.Checked = TorlaBex.INVX
    toolbox.cbxInvY.Checked = TorlaBex.INVY
    toolbox.numZoom.Value = CDec(TorlaBex.Zfactor)
    toolbox.numAspect.Value = CDec(TorlaBex.Aspectfactor)
    toolbox.numXOff.Value = CDec(TorlaBex.XOffset)
    toolbox.numYOff.Value = CDec(TorlaBex.YOffset)
    ' The control shows the negated offset, so a ZOffset of -2.5 is shown as 2.5.
    toolbox.numZ.Value = CDec(-1 * TorlaBex.ZOffset)

    'update combobox with meshitems
    toolbox.RefreshMeshItemList()
    toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

    toolbox.numArtSubnet.Value = CDec(CreateArtnetInput.ArtnetInput.InputSubnet)
    toolbox.numArtUniverse.Value = CDec(CreateArtnetInput.ArtnetInput.InputUniverse)
    toolbox.numArtStart.Value = CDec(CreateArtnetInput.ArtnetInput.InputStartAddress)
    ' SwitchArtnet is called before the checkbox is set from the same value.
    toolbox.SwitchArtnet(EnableArtnet)
    toolbox.cbxEnableArtnet.Checked = EnableArtnet
    toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled
    toolbox.numSite.Value = CDec(SolvoTo.SolvoToSiteID)
    toolbox.numDevice.Value = CDec(SolvoTo.SolvoToDeviceID)
    toolbox.numInterval.Value = CDec(SolvoTo.SolvoToInterval)
    toolbox.numCamX.Value = CDec(TorlaBex.CamX)
    toolbox.numCamY.Value = CDec(TorlaBex.CamY)
    toolbox.numCamZ.Value = CDec(TorlaBex.CamZ)
    toolbox.numLookX.Value = CDec(TorlaBex.CamLookX)
    toolbox.numLookY.Value = CDec(TorlaBex.CamLookY)
    toolbox.numLookZ.Value = CDec(TorlaBex.CamLookZ)
    toolbox.numCamFOV.Value = CDec(TorlaBex.CamFov)

    TorlaBex.UpdateTextureFile()


    If TorlaBex.StrechedMode Then

      ' An orientation string that matches no case leaves the layout unchanged. Each call gets
      ' False.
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

    ' The project counts as changed and not saved right after loading.
    TorlaBex.changesmade = True
    TorlaBex.Invalidate()
    TorlaBex.Focus()
    TorlaBex.exitwithsave = False

    'try loading mask of same project name
    Dim maskfile As String = lfile
    ' This drops the last three characters and keeps the dot, so "proj.abc" becomes "proj." and
    ' then "proj.png" below.
    maskfile = maskfile.Substring(0, maskfile.Length - 3)

    Try
      
      Dim tempmaskbmp As New Bitmap(maskfile & "png")
      Dim graphmask As System.Drawing.Graphics
      ' The mask is scaled onto a white canvas the size of ICMask. Any failure, including a
      ' missing PNG, is ignored, and the loaded settings stay in place.
      Dim b As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
      graphmask = Graphics.FromImage(b)
      graphmask.Clear(Color.White)
      graphmask.DrawImage(tempmaskbmp, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
      ' Both the Graphics and the source bitmap are released before ApplyMaskToBG, while the new
      ' bitmap b is passed on.
      graphmask.Dispose()
      tempmaskbmp.Dispose()

      MaskCanvas.ApplyMaskToBG(b)

    Catch ex As Exception

    End Try

    'When we use load and save we MUST use this cultureinfo
    System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
    System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.InvariantCulture
  End Sub
End Module
