''' <summary>
''' Builds a line or grid of fixtures from one template and adds them to the patch held by Main.
''' Apply clones the entry of Main.DMXFixturelist named by Main.CreateFixtureName once per cell. It
''' scales and places each clone from the size, location and gap inputs, and gives it a DMX start
''' address, Art-Net subnet, universe, target IP and adapter. Each clone then goes into
''' Main.DMXPatchList and Main.selectionCollection, after which Apply loads the template's images
''' into Main's caches and repaints Main. The radio and combo handlers only enable or relabel inputs
''' that Apply reads, and the form hides instead of disposing, so the same instance and its inputs
''' are reused.
''' </summary>
Public Class WindowNewFixtureArray

    Private Sub WindowNewFixtureArray_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Refills the adapter choices from Main.NetworkAdapterList; clearing first keeps the entries
    ''' from doubling if this runs again.
    ''' </summary>
    Private Sub WindowNewFixtureArray_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        txtAdapter.Items.Clear()
        txtAdapter.Items.AddRange(Main.NetworkAdapterList)

    End Sub

    ''' <summary>
    ''' Reads every input once, then runs one of four loops: 1D along X, 1D along Y, 2D in column
    ''' order or 2D in row order. Each pass creates a fixture only when the template name exists in
    ''' Main.DMXFixturelist; otherwise that pass adds nothing. The counters dmxstartaddress,
    ''' artnetsubnet and artnetuniverse carry over from one fixture to the next, so the loop order
    ''' decides which fixture gets which address.
    ''' </summary>
    Private Sub Apply()

        ' Empties the selection so that the fixtures added below make up the selection once Apply
        ' ends.
        Main.selectionCollection.Clear()

        ' Declared outside the loops because, after them, it holds the last clone made and the
        ' image step below reads its Name; if no clone was made it is still this fresh DMXFixture.
        Dim tempfixture As New DMXFixture
        Dim dmxstartaddress As Integer
        ' Text that IsNumeric rejects falls back to address 1, and the same pattern below gives
        ' subnet 0, universe 0 and offset 0. Accepted text is converted implicitly to Integer, so
        ' a fractional entry is rounded.
        If IsNumeric(txtStartAddress.Text) Then
            dmxstartaddress = txtStartAddress.Text
        Else : dmxstartaddress = 1
        End If
        Dim artnetsubnet As Integer
        If IsNumeric(txtSubnet.Text) Then
            artnetsubnet = txtSubnet.Text
        Else : artnetsubnet = 0
        End If
        Dim artnetuniverse As Integer
        If IsNumeric(txtUniverse.Text) Then
            artnetuniverse = txtUniverse.Text
        Else : artnetuniverse = 0
        End If
        ' Extra universes to skip per auto-patched fixture. Any positive value also triggers the
        ' move to the next universe at address 1 further down, so each fixture lands offset + 1
        ' universes after the previous one: offset 1 from universe 0 gives 0, 2, 4.
        Dim artnetuniverseoffset As Integer
        If IsNumeric(txtUniverseOffset.Text) Then
            artnetuniverseoffset = txtUniverseOffset.Text
        Else : artnetuniverseoffset = 0
        End If

        ' IP and adapter are taken as typed and are the same for every fixture made in this call.
        Dim targetip As String = txtFixtureIP.Text
        Dim targetnic As String = txtAdapter.Text

        ' 1D mode: numCt1D fixtures along the axis chosen in cmb1D; if its text is neither X nor
        ' Y, nothing is created.
        If rb1D.Checked = True Then
            If cmb1D.Text = "X" Then
                ' A count of 0 makes the range 0 to -1, so the body never runs and nothing is
                ' added.
                For i As Integer = 0 To numCt1D.Value - 1
                    tempfixture = New DMXFixture
                    If Main.DMXFixturelist.Contains(Main.CreateFixtureName) Then
                        ' Each fixture starts from the template looked up by
                        ' Main.CreateFixtureName and takes the patch counter as its index, which
                        ' becomes its key in DMXPatchList below.
                        tempfixture = Main.DMXFixturelist(Main.CreateFixtureName).clone
                        tempfixture.index = Main.DMXPatchListindex
                        ' DrawingSize and MapDrawingSize are first set to the template's initial
                        ' size and then replaced by the scaled size a few lines down, so only the
                        ' scaled values remain.
                        tempfixture.DrawingSize = New Size(tempfixture.InitDrawingSizeWidth, tempfixture.InitDrawingSizeHeight)
                        tempfixture.MapSize = tempfixture.Size
                        'Init Drawingsizes
                        tempfixture.MapDrawingSize = New Size(tempfixture.InitDrawingSizeWidth, tempfixture.InitDrawingSizeHeight)
                        'New FixtureSize
                        tempfixture.DrawingSize = New Size(CInt(tempfixture.Size.Width * numSize.Value / 100), CInt(tempfixture.Size.Height * numSize.Value / 100))
                        ' Scales from Size by the numSize percentage: a 40 x 40 fixture at 50
                        ' gives 20 x 20. CInt rounds halves to the even number.
                        tempfixture.MapDrawingSize = New Size(CInt(tempfixture.Size.Width * numSize.Value / 100), CInt(tempfixture.Size.Height * numSize.Value / 100))
                        'New FixtureLocation
                        tempfixture.Position = New Point(CInt(numLocX.Value + (i * (tempfixture.DrawingSize.Width + num1DX.Value))), numLocY.Value)
                        ' Steps x by the scaled width plus the gap in num1DX, with y fixed at
                        ' numLocY: start 10, width 20 and gap 5 give x = 10, 35, 60.
                        tempfixture.MapPosition = New Point(CInt(numLocX.Value + (i * (tempfixture.DrawingSize.Width + num1DX.Value))), numLocY.Value)
                        ' Every fixture first receives the current counter values. Without
                        ' auto-patch, or for a fixture whose IsDMXFixture is False, the counters
                        ' never move, so all such fixtures share one address, subnet and universe.
                        tempfixture.StartAddress = dmxstartaddress
                        tempfixture.ArtnetSubnet = artnetsubnet
                        tempfixture.ArtnetDMXUniverse = artnetuniverse
                        tempfixture.TargetIP = targetip
                        tempfixture.ArtnetAdapter = targetnic
                        ' Auto-patch: after the current address is assigned, the counters advance
                        ' to the slot for the next fixture. This branch adds the channel count
                        ' before the offset handling, while the other three add it after the
                        ' optional reset to 1; since a positive offset always ends in address 1
                        ' further down, the results match.
                        If cbxAutoPatch.Checked = True And tempfixture.IsDMXFixture = True Then
                            tempfixture.StartAddress = dmxstartaddress
                            tempfixture.ArtnetSubnet = artnetsubnet
                            tempfixture.ArtnetDMXUniverse = artnetuniverse
                            tempfixture.TargetIP = targetip
                            tempfixture.ArtnetAdapter = targetnic
                            ' The next address follows this fixture's channels: a 3-channel
                            ' fixture at address 1 moves the counter to 4.
                            dmxstartaddress += tempfixture.DMXChannelCount
                            artnetuniverse += artnetuniverseoffset
                            ' Keeps the universe in 0 to 15: 15 plus 1 gives 16, which becomes
                            ' universe 0 of the next subnet, and the subnet wraps from 15 back to
                            ' 0.
                            If artnetuniverse > 15 Then
                                artnetuniverse -= 16
                                artnetsubnet += 1
                                If artnetsubnet > 15 Then
                                    artnetsubnet = 0
                                End If
                            End If
                            If artnetuniverseoffset > 0 And cbxUNiverseOffsetResetDMXStart.Checked = True Then
                                dmxstartaddress = 1
                            End If

                            ' Starts a new universe at address 1 when the next fixture would not
                            ' fit. With 3-channel fixtures the counter runs 1, 4, ... 508, 511;
                            ' since 511 + 3 exceeds 512, the next fixture goes to address 1 of the
                            ' following universe.
                            If dmxstartaddress > 512 Or dmxstartaddress + tempfixture.DMXChannelCount > 512 Then
                                dmxstartaddress = 1
                                artnetuniverse = (artnetuniverse + 1)
                                If artnetuniverse > 15 Then
                                    artnetuniverse -= 16
                                    artnetsubnet += 1
                                    If artnetsubnet > 15 Then
                                        artnetsubnet = 0
                                    End If
                                End If
                            ElseIf artnetuniverseoffset > 0 Then
                                ' With a positive offset, every fixture also moves one more
                                ' universe and restarts at address 1. This is why offset 1 spaces
                                ' fixtures two universes apart.
                                dmxstartaddress = 1
                                artnetuniverse = (artnetuniverse + 1)
                                If artnetuniverse > 15 Then
                                    artnetuniverse -= 16
                                    artnetsubnet += 1
                                    If artnetsubnet > 15 Then
                                        artnetsubnet = 0
                                    End If
                                End If
                            End If
                        End If

                        ' New fixtures arrive selected. The index is read before the counter is
                        ' bumped and serves as both the DMXPatchList key and the selection key, so
                        ' each fixture gets the next counter value.
                        tempfixture.Selected = True
                        Main.DMXPatchList.Add(tempfixture.index, tempfixture)
                        Main.DMXPatchListindex += 1
                        Main.selectionCollection.Add(tempfixture, tempfixture.index)


                    End If
                Next
            End If
            ' Same as the X branch with the axes swapped: y steps by the scaled height plus the
            ' num1DX gap, which cmb1D labels Gap Y, and x stays at numLocX.
            If cmb1D.Text = "Y" Then
                For i As Integer = 0 To numCt1D.Value - 1
                    tempfixture = New DMXFixture
                    If Main.DMXFixturelist.Contains(Main.CreateFixtureName) Then
                        tempfixture = Main.DMXFixturelist(Main.CreateFixtureName).clone
                        tempfixture.index = Main.DMXPatchListindex
                        tempfixture.DrawingSize = New Size(tempfixture.InitDrawingSizeWidth, tempfixture.InitDrawingSizeHeight)
                        tempfixture.MapSize = tempfixture.Size
                        'Init Drawingsizes
                        tempfixture.MapDrawingSize = New Size(tempfixture.InitDrawingSizeWidth, tempfixture.InitDrawingSizeHeight)
                        'New FixtureSize
                        tempfixture.DrawingSize = New Size(CInt(tempfixture.Size.Width * numSize.Value / 100), CInt(tempfixture.Size.Height * numSize.Value / 100))
                        tempfixture.MapDrawingSize = New Size(CInt(tempfixture.Size.Width * numSize.Value / 100), CInt(tempfixture.Size.Height * numSize.Value / 100))
                        'New FixtureLocation
                        tempfixture.Position = New Point(numLocX.Value, CInt(numLocY.Value + (i * (tempfixture.DrawingSize.Height + num1DX.Value))))
                        tempfixture.MapPosition = New Point(numLocX.Value, CInt(numLocY.Value + (i * (tempfixture.DrawingSize.Height + num1DX.Value))))
                        tempfixture.StartAddress = dmxstartaddress
                        tempfixture.ArtnetSubnet = artnetsubnet
                        tempfixture.ArtnetDMXUniverse = artnetuniverse
                        tempfixture.TargetIP = targetip
                        tempfixture.ArtnetAdapter = targetnic
                        If cbxAutoPatch.Checked = True And tempfixture.IsDMXFixture = True Then
                            tempfixture.StartAddress = dmxstartaddress
                            tempfixture.ArtnetSubnet = artnetsubnet
                            tempfixture.ArtnetDMXUniverse = artnetuniverse
                            tempfixture.TargetIP = targetip
                            tempfixture.ArtnetAdapter = targetnic

                            artnetuniverse += artnetuniverseoffset
                            If artnetuniverse > 15 Then
                                artnetuniverse -= 16
                                artnetsubnet += 1
                                If artnetsubnet > 15 Then
                                    artnetsubnet = 0
                                End If
                            End If
                            If artnetuniverseoffset > 0 And cbxUNiverseOffsetResetDMXStart.Checked = True Then
                                dmxstartaddress = 1
                            End If
                            dmxstartaddress += tempfixture.DMXChannelCount

                            If dmxstartaddress > 512 Or dmxstartaddress + tempfixture.DMXChannelCount > 512 Then
                                dmxstartaddress = 1
                                artnetuniverse = (artnetuniverse + 1)
                                If artnetuniverse > 15 Then
                                    artnetuniverse -= 16
                                    artnetsubnet += 1
                                    If artnetsubnet > 15 Then
                                        artnetsubnet = 0
                                    End If
                                End If
                            ElseIf artnetuniverseoffset > 0 Then
                                dmxstartaddress = 1
                                artnetuniverse = (artnetuniverse + 1)
                                If artnetuniverse > 15 Then
                                    artnetuniverse -= 16
                                    artnetsubnet += 1
                                    If artnetsubnet > 15 Then
                                        artnetsubnet = 0
                                    End If
                                End If
                            End If
                        End If

                        tempfixture.Selected = True
                        Main.DMXPatchList.Add(tempfixture.index, tempfixture)
                        Main.DMXPatchListindex += 1
                        Main.selectionCollection.Add(tempfixture, tempfixture.index)


                    End If
                Next
            End If

        End If
        ' 2D mode: numCt2Dx by numCt2Dy fixtures spaced by scaled width plus num2Dx and scaled
        ' height plus num2Dy. rbCol and rbRow change only the loop nesting, so positions are the
        ' same and only the order of patching and indexing differs.
        If rb2D.Checked = True Then
            If rbCol.Checked = True Then
                ' Column order: y runs inside x, so a 2 by 3 grid is patched (0,0), (0,1), (0,2),
                ' then (1,0), and addresses run down each column first.
                For x As Integer = 0 To numCt2Dx.Value - 1
                    For y As Integer = 0 To numCt2Dy.Value - 1
                        tempfixture = New DMXFixture
                        If Main.DMXFixturelist.Contains(Main.CreateFixtureName) Then
                            tempfixture = Main.DMXFixturelist(Main.CreateFixtureName).clone
                            tempfixture.index = Main.DMXPatchListindex
                            tempfixture.DrawingSize = New Size(tempfixture.InitDrawingSizeWidth, tempfixture.InitDrawingSizeHeight)
                            tempfixture.MapSize = tempfixture.Size
                            'Init Drawingsizes
                            tempfixture.MapDrawingSize = New Size(tempfixture.InitDrawingSizeWidth, tempfixture.InitDrawingSizeHeight)
                            'New FixtureSize
                            tempfixture.DrawingSize = New Size(CInt(tempfixture.Size.Width * numSize.Value / 100), CInt(tempfixture.Size.Height * numSize.Value / 100))
                            tempfixture.MapDrawingSize = New Size(CInt(tempfixture.Size.Width * numSize.Value / 100), CInt(tempfixture.Size.Height * numSize.Value / 100))
                            'New FixtureLocation
                            tempfixture.Position = New Point(CInt(numLocX.Value + (x * (tempfixture.DrawingSize.Width + num2Dx.Value))), CInt(numLocY.Value + (y * (tempfixture.DrawingSize.Height + num2Dy.Value))))
                            ' Cell (x, y) sits at numLocX + x * (width + num2Dx) and numLocY + y *
                            ' (height + num2Dy): with 20 x 20 fixtures and both gaps 5, cell (1,
                            ' 2) is 25 right of and 50 below the start point.
                            tempfixture.MapPosition = New Point(CInt(numLocX.Value + (x * (tempfixture.DrawingSize.Width + num2Dx.Value))), CInt(numLocY.Value + (y * (tempfixture.DrawingSize.Height + num2Dy.Value))))
                            tempfixture.StartAddress = dmxstartaddress
                            tempfixture.ArtnetSubnet = artnetsubnet
                            tempfixture.ArtnetDMXUniverse = artnetuniverse
                            tempfixture.TargetIP = targetip
                            tempfixture.ArtnetAdapter = targetnic
                            If cbxAutoPatch.Checked = True And tempfixture.IsDMXFixture = True Then
                                tempfixture.StartAddress = dmxstartaddress
                                tempfixture.ArtnetSubnet = artnetsubnet
                                tempfixture.ArtnetDMXUniverse = artnetuniverse
                                tempfixture.TargetIP = targetip
                                tempfixture.ArtnetAdapter = targetnic

                                artnetuniverse += artnetuniverseoffset
                                If artnetuniverse > 15 Then
                                    artnetuniverse -= 16
                                    artnetsubnet += 1
                                    If artnetsubnet > 15 Then
                                        artnetsubnet = 0
                                    End If
                                End If
                                If artnetuniverseoffset > 0 And cbxUNiverseOffsetResetDMXStart.Checked = True Then
                                    dmxstartaddress = 1
                                End If
                                dmxstartaddress += tempfixture.DMXChannelCount

                                If dmxstartaddress > 512 Or dmxstartaddress + tempfixture.DMXChannelCount > 512 Then
                                    dmxstartaddress = 1
                                    artnetuniverse = (artnetuniverse + 1)
                                    If artnetuniverse > 15 Then
                                        artnetuniverse -= 16
                                        artnetsubnet += 1
                                        If artnetsubnet > 15 Then
                                            artnetsubnet = 0
                                        End If
                                    End If
                                ElseIf artnetuniverseoffset > 0 Then
                                    dmxstartaddress = 1
                                    artnetuniverse = (artnetuniverse + 1)
                                    If artnetuniverse > 15 Then
                                        artnetuniverse -= 16
                                        artnetsubnet += 1
                                        If artnetsubnet > 15 Then
                                            artnetsubnet = 0
                                        End If
                                    End If
                                End If
                            End If

                            tempfixture.Selected = True
                            Main.DMXPatchList.Add(tempfixture.index, tempfixture)
                            Main.DMXPatchListindex += 1
                            Main.selectionCollection.Add(tempfixture, tempfixture.index)


                        End If
                    Next
                Next
            End If
            If rbRow.Checked = True Then

                ' Row order: x runs inside y, so addresses run along each row before moving down
                ' to the next.
                For y As Integer = 0 To numCt2Dy.Value - 1
                    For x As Integer = 0 To numCt2Dx.Value - 1
                        tempfixture = New DMXFixture
                        If Main.DMXFixturelist.Contains(Main.CreateFixtureName) Then
                            tempfixture = Main.DMXFixturelist(Main.CreateFixtureName).clone
                            tempfixture.index = Main.DMXPatchListindex
                            tempfixture.DrawingSize = New Size(tempfixture.InitDrawingSizeWidth, tempfixture.InitDrawingSizeHeight)
                            tempfixture.MapSize = tempfixture.Size
                            'Init Drawingsizes
                            tempfixture.MapDrawingSize = New Size(tempfixture.InitDrawingSizeWidth, tempfixture.InitDrawingSizeHeight)
                            'New FixtureSize
                            tempfixture.DrawingSize = New Size(CInt(tempfixture.Size.Width * numSize.Value / 100), CInt(tempfixture.Size.Height * numSize.Value / 100))
                            tempfixture.MapDrawingSize = New Size(CInt(tempfixture.Size.Width * numSize.Value / 100), CInt(tempfixture.Size.Height * numSize.Value / 100))
                            'New FixtureLocation
                            tempfixture.Position = New Point(CInt(numLocX.Value + (x * (tempfixture.DrawingSize.Width + num2Dx.Value))), CInt(numLocY.Value + (y * (tempfixture.DrawingSize.Height + num2Dy.Value))))
                            tempfixture.MapPosition = New Point(CInt(numLocX.Value + (x * (tempfixture.DrawingSize.Width + num2Dx.Value))), CInt(numLocY.Value + (y * (tempfixture.DrawingSize.Height + num2Dy.Value))))
                            tempfixture.StartAddress = dmxstartaddress
                            tempfixture.ArtnetSubnet = artnetsubnet
                            tempfixture.ArtnetDMXUniverse = artnetuniverse
                            tempfixture.TargetIP = targetip
                            tempfixture.ArtnetAdapter = targetnic
                            If cbxAutoPatch.Checked = True And tempfixture.IsDMXFixture = True Then
                                tempfixture.StartAddress = dmxstartaddress
                                tempfixture.ArtnetSubnet = artnetsubnet
                                tempfixture.ArtnetDMXUniverse = artnetuniverse
                                tempfixture.TargetIP = targetip
                                tempfixture.ArtnetAdapter = targetnic
                                artnetuniverse += artnetuniverseoffset
                                If artnetuniverse > 15 Then
                                    artnetuniverse -= 16
                                    artnetsubnet += 1
                                    If artnetsubnet > 15 Then
                                        artnetsubnet = 0
                                    End If
                                End If
                                If artnetuniverseoffset > 0 And cbxUNiverseOffsetResetDMXStart.Checked = True Then
                                    dmxstartaddress = 1
                                End If
                                dmxstartaddress += tempfixture.DMXChannelCount

                                If dmxstartaddress > 512 Or dmxstartaddress + tempfixture.DMXChannelCount > 512 Then
                                    dmxstartaddress = 1
                                    artnetuniverse = (artnetuniverse + 1)
                                    If artnetuniverse > 15 Then
                                        artnetuniverse -= 16
                                        artnetsubnet += 1
                                        If artnetsubnet > 15 Then
                                            artnetsubnet = 0
                                        End If
                                    End If
                                ElseIf artnetuniverseoffset > 0 Then
                                    dmxstartaddress = 1
                                    artnetuniverse = (artnetuniverse + 1)
                                    If artnetuniverse > 15 Then
                                        artnetuniverse -= 16
                                        artnetsubnet += 1
                                        If artnetsubnet > 15 Then
                                            artnetsubnet = 0
                                        End If
                                    End If
                                End If
                            End If

                            tempfixture.Selected = True
                            Main.DMXPatchList.Add(tempfixture.index, tempfixture)
                            Main.DMXPatchListindex += 1
                            Main.selectionCollection.Add(tempfixture, tempfixture.index)


                        End If
                    Next
                Next
            End If
        End If

        ' Image loading uses the last fixture handled; all clones in one call come from the same
        ' template, so that one name covers the whole batch.
        If tempfixture.Name <> "" Then
            '////////////////////////////////////////////////////////////////////////////////////////////
            '
            '   Fetches Bitmap Files
            '
            '////////////////////////////////////////////////////////////////////////////////////////////

            With Main
                ' Image files are looked up under data\matrixtypes beside the executable, named
                ' from the fixture name plus _px, _pxSel, _map or _mapSel and .png.
                Dim picpath As String = Application.StartupPath & "\data\matrixtypes\"


                ' Each image is read once per fixture name and cached in Main. Later Apply calls
                ' skip names already cached, and a missing file simply leaves that cache without
                ' the name.
                If Not .FixturePixelImageList.ContainsKey(tempfixture.Name) Then
                    If System.IO.File.Exists(picpath & tempfixture.Name & "_px.png") Then
                        Dim PxOff As Image = ReadImage(picpath & tempfixture.Name & "_px.png")
                        .FixturePixelImageList.Add(tempfixture.Name, PxOff)
                    End If
                End If

                If Not .FixturePixelSelectedImageList.ContainsKey(tempfixture.Name) Then
                    If System.IO.File.Exists(picpath & tempfixture.Name & "_pxSel.png") Then
                        Dim PxSel As Image = ReadImage(picpath & tempfixture.Name & "_pxSel.png")
                        .FixturePixelSelectedImageList.Add(tempfixture.Name, PxSel)
                    End If
                End If

                ' The map caches use Contains and Add(item, key) in Collection style, unlike the
                ' pixel caches, which use ContainsKey and Add(key, value).
                If Not .FixtureMapImageList.Contains(tempfixture.Name) Then
                    If System.IO.File.Exists(picpath & tempfixture.Name & "_map.png") Then
                        Dim MpOff As Image = ReadImage(picpath & tempfixture.Name & "_map.png")
                        .FixtureMapImageList.Add(MpOff, tempfixture.Name)
                    End If
                End If

                If Not .FixtureMapSelectedImageList.Contains(tempfixture.Name) Then
                    If System.IO.File.Exists(picpath & tempfixture.Name & "_mapSel.png") Then
                        Dim MpSel As Image = ReadImage(picpath & tempfixture.Name & "_mapSel.png")
                        .FixtureMapSelectedImageList.Add(MpSel, tempfixture.Name)
                    End If
                End If

            End With
        End If


        ' Repaints Main so the new, selected fixtures show at once.
        Main.Invalidate()

    End Sub

    Private Sub btnApply_Click(sender As System.Object, e As System.EventArgs)
        Apply()

    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' Applies, reports OK to a caller waiting on ShowDialog and hides, keeping this instance
        ' and its inputs for the next use.
        Apply()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Reports Cancel and hides without calling Apply, so nothing is added to the patch.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Both radio buttons raise CheckedChanged when either is picked, and acting only when checked
    ''' lets the newly checked button set the state. The 1D inputs are enabled and the 2D ones
    ''' disabled, matching the branch Apply will run.
    ''' </summary>
    Private Sub rb1D_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb1D.CheckedChanged
        If rb1D.Checked = True Then
            lbl1Dx.Enabled = True
            cmb1D.Enabled = True
            num1DX.Enabled = True
            numCt1D.Enabled = True
            lblCT1D.Enabled = True
            lbl2Dx.Enabled = False
            lbl2Dy.Enabled = False
            num2Dx.Enabled = False
            num2Dy.Enabled = False
            numCt2Dx.Enabled = False
            numCt2Dy.Enabled = False
            lblCT2D.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of rb1D_CheckedChanged: enables the 2D inputs and disables the 1D ones. rbCol and
    ''' rbRow are not touched here.
    ''' </summary>
    Private Sub rb2D_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb2D.CheckedChanged
        If rb2D.Checked = True Then
            lbl1Dx.Enabled = False
            cmb1D.Enabled = False
            num1DX.Enabled = False
            numCt1D.Enabled = False
            lblCT1D.Enabled = False
            lbl2Dx.Enabled = True
            lbl2Dy.Enabled = True
            num2Dx.Enabled = True
            num2Dy.Enabled = True
            numCt2Dx.Enabled = True
            numCt2Dy.Enabled = True
            lblCT2D.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Relabels the shared gap input, since Apply uses num1DX as the gap for both axes.
    ''' </summary>
    Private Sub cmb1D_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb1D.SelectedIndexChanged
        If cmb1D.Text = "X" Then
            lbl1Dx.Text = "Gap X"
        End If
        If cmb1D.Text = "Y" Then
            lbl1Dx.Text = "Gap Y"
        End If
    End Sub

End Class
