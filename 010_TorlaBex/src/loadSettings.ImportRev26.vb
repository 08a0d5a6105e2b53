' Reads a revision-26 settings text file, one value per line, into the TorlaBex fields, its output
' grid and its collection of mesh items. It then copies those values into the toolbox controls,
' applies the saved stretched orientation and redraws. Last, it loads a mask image whose path is
' the settings path with its last three characters replaced by "png". The numeric and Boolean
' conversions use the thread culture, which is set at the start and reset to invariant culture at
' the end.
Partial Module loadSettings

    Private Sub importRev26(ByRef loadfile As IO.StreamReader, ByVal lfile As String)
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.CurrentCulture
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.CurrentUICulture

        ' The mesh sizes must come first, because they set how many coordinate lines the loops
        ' below read.
        TorlaBex.NX = CInt(loadfile.ReadLine()) ' Number mesh points in X
        TorlaBex.NY = CInt(loadfile.ReadLine()) ' Number mesh points in Y

        TorlaBex.ResolutionX = CInt(loadfile.ReadLine()) ' output OutP resolution in X
        TorlaBex.ResolutionY = CInt(loadfile.ReadLine()) ' output OutP resolution in Y

        ' The toolbox numeric controls take Decimal values, so the integers are converted.
        toolbox.numResX.Value = CDec(TorlaBex.ResolutionX)
        toolbox.numResY.Value = CDec(TorlaBex.ResolutionY)

        ' Both bounds are inclusive, so each axis has NX+1 and NY+1 points, each taking two lines,
        ' x then y. For example, NX=3 and NY=3 give 16 points and 32 lines.
        For i = 0 To TorlaBex.NX 'read intput mesh points
            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = CDbl(loadfile.ReadLine())
                TorlaBex.InP(i, j).y = CDbl(loadfile.ReadLine())
            Next
        Next

        ' Only the offsets of the output grid are stored in this block; the NotInUse flag for the
        ' same points comes later, in the same i-then-j order.
        For i = 0 To TorlaBex.ResolutionX '  read output mesh points
            For j = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).xoffset = CDbl(loadfile.ReadLine())
                TorlaBex.OutP(i, j).yoffset = CDbl(loadfile.ReadLine())
            Next
        Next

        ' The flag is set here as well as at the end, so the mesh data counts as changed even if
        ' the optional block below fails.
        TorlaBex.changesmade = True

        ' If the file ends early or a value fails to parse, reading stops with a message. Fields
        ' already read keep their new values, the rest keep their previous ones, and loading
        ' continues with the toolbox update.
        Try
            TorlaBex.ScreenID = CInt(loadfile.ReadLine()) ' currently applied warping mesh
            TorlaBex.ShowScreenID = CBool(loadfile.ReadLine())
            TorlaBex.ShowIP = CBool(loadfile.ReadLine())
            TorlaBex.Precision = CDbl(loadfile.ReadLine())
            TorlaBex.TextureFile = loadfile.ReadLine()
            TorlaBex.INVX = CBool(loadfile.ReadLine())
            TorlaBex.INVY = CBool(loadfile.ReadLine())
            TorlaBex.Zfactor = CDbl(loadfile.ReadLine())
            TorlaBex.Aspectfactor = CDbl(loadfile.ReadLine())
            TorlaBex.XOffset = CDbl(loadfile.ReadLine())
            TorlaBex.YOffset = CDbl(loadfile.ReadLine())
            TorlaBex.ZOffset = CDbl(loadfile.ReadLine())
            TorlaBex.StrechedMode = CBool(loadfile.ReadLine())
            TorlaBex.StrechedOrientation = loadfile.ReadLine()

            ' One Boolean line per output point, in the same order as the offset block above.
            For i = 0 To TorlaBex.ResolutionX '  read used output mesh points
                For j = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).NotInUse = CBool(loadfile.ReadLine())
                Next
            Next
            ' Items from the renderer and the collection are removed before the saved items are
            ' read, so none from earlier settings remain.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear() 'readd mesh collection

            TorlaBex.MeshIndex = CInt(loadfile.ReadLine())

            ' The count line is read once as the loop bound. A count of 0 reads no items.
            For c = 1 To CInt(loadfile.ReadLine())
                Dim aMeshItem As New MeshItem
                aMeshItem.Name = (loadfile.ReadLine())
                ' Every loaded item is set to FFDMesh, whatever type it had before it was saved.
                aMeshItem.Type = TorlaBex.Meshtypes.FFDMesh
                aMeshItem.NX = CInt(loadfile.ReadLine()) ' Number mesh points in X
                aMeshItem.NY = CInt(loadfile.ReadLine()) ' Number mesh points in Y
                aMeshItem.ResolutionX = CInt(loadfile.ReadLine()) ' Warp resolution in X direction
                aMeshItem.ResolutionY = CInt(loadfile.ReadLine()) ' Warp resolution in Y direction

                aMeshItem.XOffset = CDbl(loadfile.ReadLine()) ' Mesh item X movement in mm
                aMeshItem.YOffset = CDbl(loadfile.ReadLine()) ' Mesh item Y movement in mm
                aMeshItem.ZOffset = CDbl(loadfile.ReadLine()) ' Mesh item Z movement in mm
                aMeshItem.Zfactor = CDbl(loadfile.ReadLine()) ' Mesh item zoom factor
                aMeshItem.Aspectfactor = CDbl(loadfile.ReadLine()) ' Mesh item aspect factor

                For i = 0 To aMeshItem.NX ' read mesh points
                    For j = 0 To aMeshItem.NY
                        aMeshItem.InP(i, j).x = CDbl(loadfile.ReadLine())
                        aMeshItem.InP(i, j).y = CDbl(loadfile.ReadLine())
                    Next
                Next
                For i = 0 To aMeshItem.ResolutionX
                    For j = 0 To aMeshItem.ResolutionY
                        ' The texture coordinates are computed, not read. For example, with
                        ' ResolutionX=4 and ResolutionY=4, point (1,1) gets u=0.25 and v=0.75, so
                        ' v runs from 1 at the top down to 0.
                        aMeshItem.OutP(i, j).u = CDbl(i * 1) / aMeshItem.ResolutionX
                        aMeshItem.OutP(i, j).v = 1 - CDbl(j * 1) / aMeshItem.ResolutionY
                        aMeshItem.OutP(i, j).uoffset = 0
                        aMeshItem.OutP(i, j).voffset = 0
                        ' Each output point takes three lines, in the order NotInUse, xoffset,
                        ' yoffset, which differs from the layout of the main grid.
                        aMeshItem.OutP(i, j).NotInUse = CBool(loadfile.ReadLine())
                        aMeshItem.OutP(i, j).xoffset = CDbl(loadfile.ReadLine())
                        aMeshItem.OutP(i, j).yoffset = CDbl(loadfile.ReadLine())
                    Next
                Next
                ' The item name is used as the collection key, and the same name is used to
                ' initialise the item.
                TorlaBex.MeshCol.Add(aMeshItem, aMeshItem.Name)
                TorlaBex.InitWithCurrentWarpItem(aMeshItem.Name)
            Next
            ' The selected mesh name is read only after all items exist, so the update and switch
            ' calls can find it in the collection.
            TorlaBex.CurrentMeshName = loadfile.ReadLine()
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            TorlaBex.PBIP = loadfile.ReadLine() 'Playbackcomputer ip
            TorlaBex.PBDomain = CInt(loadfile.ReadLine()) 'Playbackcomputer ip domain
        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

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
        ' The Z control shows the stored offset negated: a ZOffset of 5 appears as -5.
        toolbox.numZ.Value = CDec((-1) * TorlaBex.ZOffset)
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
        TorlaBex.UpdateTextureFile()

        ' A stretched mode with an orientation string not listed below changes nothing.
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

        Dim maskfile As String
        maskfile = lfile
        ' Dropping the last three characters keeps the dot, so "setup.txt" becomes "setup." and
        ' then "setup.png".
        maskfile = maskfile.Substring(0, maskfile.Length - 3)

        ' A missing or unreadable mask file is ignored without a message, and the background mask
        ' is left as it was.
        Try
            Dim bmpinfile As New Bitmap(maskfile & "png")
            Dim bmp As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim g As Graphics
            g = Graphics.FromImage(bmp)
            ' The canvas is cleared to white, so transparent areas of the PNG end up white. The
            ' image is then scaled to the size of ICMask.
            g.Clear(Color.White)
            g.DrawImage(bmpinfile, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            g.Dispose()
            bmpinfile.Dispose()

            MaskCanvas.ApplyMaskToBG(bmp)
        Catch ex As Exception
        End Try
        ' The thread is left in invariant culture, whatever culture it had when the method
        ' started.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.InvariantCulture
    End Sub
End Module
