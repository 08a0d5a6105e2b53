' Restores the application's projection, mesh, marker, camera and toolbox state from a
' line-oriented text stream in which every value sits on its own line, so the sequence of ReadLine
' calls is itself the file layout. The reads must stay in exactly this order, because one extra or
' missing read shifts every later value. The grid sizes and points are read first. The rest of the
' settings are read inside a Try and written straight into the main form, the toolbox controls and
' the ArtnetInput and SolvoTo settings. After the reader is closed, form fields are copied back
' into toolbox controls, a stored stretch orientation is applied, and a PNG mask whose name comes
' from the settings path is drawn onto the mask canvas.
Option Explicit On

Imports Emgu

Imports System.IO
Imports System.Math
Imports Sellaza.XChange
Imports Sellaza.XChange.Msc
Imports Sellaza.Tools.Ninja
Imports Sellaza.PBSRV
Imports Emgu.CV
Imports MathLibX
Imports System.Windows.Media.Media3D

Partial Module loadSettings

    ''' <summary>
    ''' loadfile is consumed line by line from its current position and closed here. lfile is used
    ''' only to build the mask image name at the end.
    ''' </summary>
    Private Sub importRev108(ByRef loadfile As System.IO.StreamReader, ByVal lfile As String)
        ' Kept in a local rather than applied at once, because Artnet is switched on or off only
        ' after the reader is closed and the toolbox fields are filled.
        Dim EnableArtnet As Boolean
        '#####################################################################################
        '###########################    Load settings      ###################################
        '#####################################################################################
        General.toolbox.DeleteAllMarkers()
        ' The first line is a sentinel number. If it converts to 123, ReplaceCommaWithDot becomes
        ' True; if it converts to 1.23, it becomes False; any other value leaves the flag
        ' unchanged. The flag is set before any StringToDouble call below. These early CDbl and
        ' CInt reads are outside the Try, so a conversion exception here leaves the method before
        ' Close and before the toolbox sync.
        Dim testval As Double
        testval = CDbl(loadfile.ReadLine)
        If testval = 123 Then ReplaceCommaWithDot = True
        If testval = 1.23 Then ReplaceCommaWithDot = False
        ' NX and NY size the input grid loops below, and ResolutionX and ResolutionY size the
        ' output grid loops. They must be set before any point data is read.
        My.Forms.TorlaBex.NX = CInt(loadfile.ReadLine)
        My.Forms.TorlaBex.NY = CInt(loadfile.ReadLine)
        My.Forms.TorlaBex.ResolutionX = CInt(loadfile.ReadLine)
        My.Forms.TorlaBex.ResolutionY = CInt(loadfile.ReadLine)
        ' Setting NumericUpDown.Value throws if the resolution lies outside the control's Minimum
        ' and Maximum.
        General.toolbox.numResX.Value = My.Forms.TorlaBex.ResolutionX
        General.toolbox.numResY.Value = My.Forms.TorlaBex.ResolutionY


        '############################### load Input Grid #########################################
        Dim tempstring As String
        ' Both bounds are inclusive, so the grid holds (NX+1)*(NY+1) points of three lines each.
        ' For example, NX=3 and NY=2 give 12 points and 36 lines, read with j changing fastest.
        For i As Integer = 0 To My.Forms.TorlaBex.NX ' load input points
            For j As Integer = 0 To My.Forms.TorlaBex.NY

                tempstring = loadfile.ReadLine
                My.Forms.TorlaBex.InP(i, j).x = StringToDouble(tempstring)
                tempstring = loadfile.ReadLine
                My.Forms.TorlaBex.InP(i, j).y = StringToDouble(tempstring)
                tempstring = loadfile.ReadLine
                My.Forms.TorlaBex.InP(i, j).z = StringToDouble(tempstring)

            Next
        Next
        ' The output grid is (ResolutionX+1)*(ResolutionY+1) points. Only the three offsets are
        ' read here; the NotInUse flags for the same points come later, in a separate pass with
        ' the same i/j order.
        For i As Integer = 0 To My.Forms.TorlaBex.ResolutionX '  ' load output points
            For j As Integer = 0 To My.Forms.TorlaBex.ResolutionY
                tempstring = loadfile.ReadLine
                My.Forms.TorlaBex.OutP(i, j).xoffset = StringToDouble(tempstring)
                tempstring = loadfile.ReadLine
                My.Forms.TorlaBex.OutP(i, j).yoffset = StringToDouble(tempstring)
                tempstring = loadfile.ReadLine
                My.Forms.TorlaBex.OutP(i, j).zoffset = StringToDouble(tempstring)

            Next
        Next
        ' ####################################################### Load Render settings ####################################################
        My.Forms.TorlaBex.changesmade = True
        ' A failure anywhere from here on stops reading and is shown in a message box. The UI
        ' sync after Close still runs with whatever values were set before the failure.
        Try
            ' ScreenID, ShowScreenID, ShowIP and Precision are only stored on the form here. Their
            ' toolbox controls are filled after Close.
            My.Forms.TorlaBex.ScreenID = CInt(loadfile.ReadLine)

            My.Forms.TorlaBex.ShowScreenID = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.ShowIP = CBool(loadfile.ReadLine)


            ' Doubles go through StringToDouble, while integers and booleans use CInt and CBool
            ' directly.
            My.Forms.TorlaBex.Precision = StringToDouble(loadfile.ReadLine)


            ' TextureFile is only stored here. The texture is applied after Close through
            ' DefaultTexture followed by UpdateTextureFile.
            My.Forms.TorlaBex.TextureFile = loadfile.ReadLine
            My.Forms.TorlaBex.INVX = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.INVY = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.SWAPXY = CBool(loadfile.ReadLine)


            My.Forms.TorlaBex.DrawBackGround = CBool(loadfile.ReadLine)

            My.Forms.TorlaBex.BGTextureFile = loadfile.ReadLine

            ' A background image that is missing or cannot be opened is ignored. Reading goes on,
            ' and ShowBG or HideBG below still follows the stored DrawBackGround flag.
            Try
                My.Forms.TorlaBex.bitBackGround = New Bitmap(My.Forms.TorlaBex.BGTextureFile)
                My.Forms.TorlaBex.UpdateBGTextureFile()
                My.Forms.TorlaBex.Invalidate()
            Catch ex As Exception

            End Try
            General.toolbox.cbxBG.Checked = My.Forms.TorlaBex.DrawBackGround
            If My.Forms.TorlaBex.DrawBackGround = True Then My.Forms.TorlaBex.ShowBG() Else My.Forms.TorlaBex.HideBG()


            ' These values are mirrored into the zoom, aspect and offset controls after Close.
            My.Forms.TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)

            My.Forms.TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine)
            My.Forms.TorlaBex.XOffset = StringToDouble(loadfile.ReadLine)
            My.Forms.TorlaBex.YOffset = StringToDouble(loadfile.ReadLine)
            My.Forms.TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine)

            ' Both values are kept until after Close, when a true StrechedMode selects one of the
            ' MeTo... layouts by the orientation text.
            My.Forms.TorlaBex.StrechedMode = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.StrechedOrientation = loadfile.ReadLine


            ' This is a second pass over the same output grid, one boolean line per point, in the
            ' same i/j order as the offset pass above.
            For i As Integer = 0 To My.Forms.TorlaBex.ResolutionX
                For j As Integer = 0 To My.Forms.TorlaBex.ResolutionY
                    My.Forms.TorlaBex.OutP(i, j).NotInUse = CBool(loadfile.ReadLine)
                Next
            Next

            ' #################################################### Removing all Mesh Items from Renderer ##############################################
            My.Forms.TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            My.Forms.TorlaBex.MeshCol.Clear()       'clear meshlist

            ' A line whose content is ignored. It is read only to stay in step with the layout.
            loadfile.ReadLine()    '{2009-06-24}
            ' The mesh list is stored as a count followed by that many records. A count of 0 skips
            ' the loop.
            My.Forms.TorlaBex.MeshIndex = CInt(loadfile.ReadLine)

            Dim num As Integer = CInt(loadfile.ReadLine)
            For i As Integer = 1 To num   ' load meshlist
                ' Each record starts with ten header lines: the name, four integers and five
                ' doubles. Type is always set to FFDMesh, whatever the name holds.
                Dim myMeshItem As New MeshItem
                myMeshItem.Name = loadfile.ReadLine
                myMeshItem.Type = TorlaBex.Meshtypes.FFDMesh
                myMeshItem.NX = CInt(loadfile.ReadLine)
                myMeshItem.NY = CInt(loadfile.ReadLine)
                myMeshItem.ResolutionX = CInt(loadfile.ReadLine)
                myMeshItem.ResolutionY = CInt(loadfile.ReadLine)
                myMeshItem.XOffset = StringToDouble(loadfile.ReadLine)
                myMeshItem.YOffset = StringToDouble(loadfile.ReadLine)
                myMeshItem.ZOffset = StringToDouble(loadfile.ReadLine)
                myMeshItem.Zfactor = StringToDouble(loadfile.ReadLine)
                myMeshItem.Aspectfactor = StringToDouble(loadfile.ReadLine)

                ' The name decides which blocks follow the header. Contains is case-sensitive. A
                ' name with "Mesh" reads grid data, one with "3d" reads geometry, one with both
                ' reads both in that order, and one with neither reads only the header.
                If myMeshItem.Name.Contains("Mesh") Then


                    ' Each input point takes three lines and each output point takes eight: the
                    ' NotInUse flag, three offsets, u, v and two uv offsets. Both bounds are
                    ' inclusive here as well.
                    For j As Integer = 0 To myMeshItem.NX
                        For k As Integer = 0 To myMeshItem.NY
                            myMeshItem.InP(j, k).x = StringToDouble(loadfile.ReadLine)
                            myMeshItem.InP(j, k).y = StringToDouble(loadfile.ReadLine)
                            myMeshItem.InP(j, k).z = StringToDouble(loadfile.ReadLine)
                        Next
                    Next
                    For j As Integer = 0 To myMeshItem.ResolutionX
                        For k As Integer = 0 To myMeshItem.ResolutionY

                            myMeshItem.OutP(j, k).NotInUse = CBool(loadfile.ReadLine)
                            myMeshItem.OutP(j, k).xoffset = StringToDouble(loadfile.ReadLine)
                            myMeshItem.OutP(j, k).yoffset = StringToDouble(loadfile.ReadLine)
                            myMeshItem.OutP(j, k).zoffset = StringToDouble(loadfile.ReadLine)
                            myMeshItem.OutP(j, k).u = StringToDouble(loadfile.ReadLine)
                            myMeshItem.OutP(j, k).v = StringToDouble(loadfile.ReadLine)
                            myMeshItem.OutP(j, k).uoffset = StringToDouble(loadfile.ReadLine)
                            myMeshItem.OutP(j, k).voffset = StringToDouble(loadfile.ReadLine)

                        Next
                    Next

                    ' Only items whose name contains "Mesh" are added to MeshCol, keyed by their
                    ' name, and initialised through InitWithCurrentWarpItem.
                    My.Forms.TorlaBex.MeshCol.Add(myMeshItem, myMeshItem.Name)
                    My.Forms.TorlaBex.InitWithCurrentWarpItem(myMeshItem.Name)
                End If

                ' These objects are created for every record but used only in the "3d" branch.
                Dim mymesh2 As New MeshGeometry3D
                Dim mvis2 As New ModelVisual3D


                If myMeshItem.Name.Contains("3d") Then

                    mymesh2.Positions.Clear()
                    mymesh2.TriangleIndices.Clear()
                    mymesh2.Normals.Clear()
                    mymesh2.TextureCoordinates.Clear()

                    Dim X1, Y1, Z1 As Double
                    Dim Px1 As Integer

                    Dim num2 As Integer
                    ' Each geometry block stores an element count. Subtracting 1 fits the
                    ' inclusive loop: a count of 4 gives indices 0 to 3, and a count of 0 gives 0
                    ' To -1, so nothing is read.
                    num2 = CInt(loadfile.ReadLine) - 1
                    For i2 As Integer = 0 To num2    ' load positions
                        X1 = StringToDouble(loadfile.ReadLine)
                        Y1 = StringToDouble(loadfile.ReadLine)
                        Z1 = StringToDouble(loadfile.ReadLine)
                        mymesh2.Positions.Add(New Point3D(X1, Y1, Z1))
                    Next
                    ' Triangle indices are one integer line each and refer to the positions loaded
                    ' just above.
                    num2 = CInt(loadfile.ReadLine) - 1


                    For i3 As Integer = 0 To num2
                        Px1 = CInt(loadfile.ReadLine)
                        mymesh2.TriangleIndices.Add(Px1)
                    Next
                    num2 = CInt(loadfile.ReadLine) - 1
                    For i4 As Integer = 0 To num2
                        X1 = StringToDouble(loadfile.ReadLine)
                        Y1 = StringToDouble(loadfile.ReadLine)
                        Z1 = StringToDouble(loadfile.ReadLine)
                        ' Normals are stored as three doubles and converted to Vector3D with the
                        ' explicit Point3D conversion from Media3D.
                        mymesh2.Normals.Add(CType(New Point3D(X1, Y1, Z1), Vector3D))
                    Next


                    ' Texture coordinates take two lines each, as u and v.
                    num2 = CInt(loadfile.ReadLine) - 1
                    For i5 As Integer = 0 To num2
                        X1 = StringToDouble(loadfile.ReadLine)
                        Y1 = StringToDouble(loadfile.ReadLine)
                        mymesh2.TextureCoordinates.Add(New Windows.Point(X1, Y1))
                    Next


                    ' Every loaded 3D model shares the form's single material mat.
                    mvis2.Content = New GeometryModel3D(mymesh2, My.Forms.TorlaBex.mat)
                    My.Forms.TorlaBex.AddMeshListItem3DS(myMeshItem.Name, mvis2, mymesh2, Nothing)
                End If
            Next


            ' The selected mesh name is followed by one ignored line. Selection happens only after
            ' all meshes are loaded, so the name can refer to any item read above.
            My.Forms.TorlaBex.CurrentMeshName = loadfile.ReadLine
            loadfile.ReadLine()

            My.Forms.TorlaBex.UpdateCurrentWarpItem(My.Forms.TorlaBex.CurrentMeshName)
            My.Forms.TorlaBex.SwitchToSelectedObj(My.Forms.TorlaBex.CurrentMeshName)

            '###################################################### load marker settings ###########################################################
            My.Forms.TorlaBex.MarkerCol.Clear()

            ' As with the mesh list, this line is skipped, then the index and the count are read.
            loadfile.ReadLine()    '{2009-06-24}
            My.Forms.TorlaBex.MarkerIndex = CInt(loadfile.ReadLine)
            Dim myname As String
            Dim cx, cy, cz As Double
            Dim colr, colg, colb As Integer


            Dim num3 As Integer = CInt(loadfile.ReadLine)
            ' Each marker record takes eleven lines: the name, three center coordinates, the
            ' radius, three colour integers and two screen coordinates.
            For i As Integer = 1 To num3   ' load markerlist
                myname = loadfile.ReadLine
                cx = StringToDouble(loadfile.ReadLine)
                cy = StringToDouble(loadfile.ReadLine)
                cz = StringToDouble(loadfile.ReadLine)
                ' The center passed to the constructor is assigned again through Center on the
                ' next line.
                Dim myitem As New MarkerItem(myname, New Point3D(cx, cy, cz), 0, 0)
                myitem.Center = New Point3D(cx, cy, cz)
                myitem.Radius = StringToDouble(loadfile.ReadLine)
                colr = CInt(loadfile.ReadLine)
                colg = CInt(loadfile.ReadLine)
                colb = CInt(loadfile.ReadLine)
                ' Color.FromArgb throws ArgumentException when a component falls outside 0 to 255.
                ' The outer Catch then ends loading.
                myitem.Colour = Color.FromArgb(colr, colg, colb)
                ' cx and cy are reused here to hold the 2D screen point.
                cx = StringToDouble(loadfile.ReadLine)
                cy = StringToDouble(loadfile.ReadLine)

                myitem.ScreenPoint = New Windows.Point(cx, cy)
                ' MarkerCol is keyed by the marker name.
                My.Forms.TorlaBex.MarkerCol.Add(myitem, myname)
            Next

            '################################ Load Marker related Settings ######################################################################
            General.toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)
            ' One ignored line. UpdateMarkerList runs only after MarkerCol is fully rebuilt.
            loadfile.ReadLine()
            General.toolbox.UpdateMarkerList()

            '################################ Load PB Settings ######################################################################
            My.Forms.TorlaBex.PBIP = loadfile.ReadLine
            ' PBIP and PBDomain are stored only on the form. The Artnet and SolvoTo values go into
            ' their own settings and are mirrored into toolbox controls after Close.
            My.Forms.TorlaBex.PBDomain = CInt(loadfile.ReadLine)

            EnableArtnet = CBool(loadfile.ReadLine)
            CreateArtnetInput.ArtnetInput.InputSubnet = CInt(loadfile.ReadLine)
            CreateArtnetInput.ArtnetInput.InputUniverse = CInt(loadfile.ReadLine)
            CreateArtnetInput.ArtnetInput.InputStartAddress = CInt(loadfile.ReadLine)

            SolvoTo.SolvoToSiteID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToDeviceID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToEnabled = CBool(loadfile.ReadLine)
            SolvoTo.SolvoToInterval = CInt(loadfile.ReadLine)

            ' ################################ Load Camera Settings ##############################################################################
            loadfile.ReadLine()
            My.Forms.TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            My.Forms.TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            My.Forms.TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)
            My.Forms.TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            My.Forms.TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            My.Forms.TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)
            My.Forms.TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)

            Dim CamRoll As Double
            CamRoll = StringToDouble(loadfile.ReadLine)
            ' Camera roll, aspect, lens shift and clip planes go straight into toolbox
            ' NumericUpDowns. Any value outside a control's range throws and ends loading through
            ' the outer Catch.
            General.toolbox.numCamRoll.Value = CDec(CamRoll)
            General.toolbox.numCamAspect.Value = CDec(StringToDouble(loadfile.ReadLine))
            General.toolbox.numLensX.Value = CDec(StringToDouble(loadfile.ReadLine))
            General.toolbox.numLensY.Value = CDec(StringToDouble(loadfile.ReadLine))

            General.toolbox.numCamNear.Value = CDec(StringToDouble(loadfile.ReadLine))
            General.toolbox.numCamFar.Value = CDec(StringToDouble(loadfile.ReadLine))

            ' ################################### Load Look and Feel ################################################################################
            loadfile.ReadLine()
            Dim red, green, blue As Integer
            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            General.toolbox.btnGridCol.BackColor = Color.FromArgb(red, green, blue)
            ' The grid colour goes both to the mesh through SetMeshColor and to the wireframe
            ' through SWireSetColor.
            My.Forms.TorlaBex.SetMeshColor(Color.FromArgb(red, green, blue))
            My.Forms.TorlaBex.SWireSetColor(Color.FromArgb(red, green, blue))

            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            General.toolbox.btnBGCol.BackColor = Color.FromArgb(red, green, blue)
            My.Forms.TorlaBex.BackColor = Color.FromArgb(red, green, blue)
            General.toolbox.transcol = Color.FromArgb(red, green, blue)


            ' The background colour reaches the WPF renderer only when no background image is
            ' drawn.
            If My.Forms.TorlaBex.DrawBackGround = False Then My.Forms.TorlaBex.SetWPFBGColor(Color.FromArgb(red, green, blue))

            ' #################################### Load Camera List ################################################################################
            My.Forms.TorlaBex.CamCol.Clear()
            ' The camera list uses the same layout as the mesh list: the index, the count, then
            ' that many 17-line records.
            My.Forms.TorlaBex.CamIndex = CInt(loadfile.ReadLine)
            num = CInt(loadfile.ReadLine)
            For i As Integer = 1 To num     ' load camlist
                Dim myItem As New CamItem
                myItem.Name = loadfile.ReadLine
                myItem.XPos = StringToDouble(loadfile.ReadLine)
                myItem.YPos = StringToDouble(loadfile.ReadLine)
                myItem.ZPos = StringToDouble(loadfile.ReadLine)
                myItem.LookAtXPos = StringToDouble(loadfile.ReadLine)
                myItem.LookAtYPos = StringToDouble(loadfile.ReadLine)
                myItem.LookAtZPos = StringToDouble(loadfile.ReadLine)
                myItem.LensShiftX = StringToDouble(loadfile.ReadLine)
                myItem.LensShiftY = StringToDouble(loadfile.ReadLine)
                myItem.Near = StringToDouble(loadfile.ReadLine)
                myItem.Far = StringToDouble(loadfile.ReadLine)
                myItem.FOV = StringToDouble(loadfile.ReadLine)
                myItem.Lens = StringToDouble(loadfile.ReadLine)
                myItem.Roll = StringToDouble(loadfile.ReadLine)
                myItem.Aspect = StringToDouble(loadfile.ReadLine)
                ' CType to Integer converts the same way as CInt.
                myItem.PBCamSite = CType(loadfile.ReadLine, Integer)
                myItem.PBCamDevice = CType(loadfile.ReadLine, Integer)


                ' CamCol is keyed by camera name.
                My.Forms.TorlaBex.CamCol.Add(myItem, myItem.Name)

            Next

            ' Selection happens after the list is complete, so the stored name can match any
            ' camera just added.
            My.Forms.TorlaBex.CurrentCamName = loadfile.ReadLine
            My.Forms.TorlaBex.UpdateCurrentCamItem(My.Forms.TorlaBex.CurrentCamName)
            My.Forms.TorlaBex.SwitchToSelectedCam(My.Forms.TorlaBex.CurrentCamName)

            ' ################################### Load Buttons ################################################################################

            General.toolbox.cbxFlipH.Checked = CBool(loadfile.ReadLine)
            ' A checked horizontal flip mirrors the video by setting ScaleX to -1.
            If General.toolbox.cbxFlipH.Checked = True Then My.Forms.TorlaBex.VideoScaleTransform.ScaleX = -1 Else My.Forms.TorlaBex.VideoScaleTransform.ScaleX = 1


            General.toolbox.cbxFlipV.Checked = CBool(loadfile.ReadLine)
            If General.toolbox.cbxFlipV.Checked = True Then My.Forms.TorlaBex.VideoScaleTransform.ScaleY = 1 Else My.Forms.TorlaBex.VideoScaleTransform.ScaleY = -1


            ' Opacity is converted with CDec directly on the raw line, not through StringToDouble.
            General.toolbox.numOpacity.Value = CDec(loadfile.ReadLine)

            General.toolbox.cbxSoftSelection.Checked = CBool(loadfile.ReadLine)
            ' Each checkbox state is copied into the matching form field, so the renderer does not
            ' depend on the checkbox alone.
            My.Forms.TorlaBex.UseSoftSelection = General.toolbox.cbxSoftSelection.Checked
            General.toolbox.numSoftSelectionRange.Value = CDec(StringToDouble(loadfile.ReadLine))


            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            General.toolbox.btnSoftSelCol.BackColor = Color.FromArgb(red, green, blue)
            My.Forms.TorlaBex.SetVertexSoftSelectedColor(Color.FromArgb(red, green, blue))
            My.Forms.TorlaBex.SSoftWireSetColor(Color.FromArgb(red, green, blue))


            General.toolbox.cbxCrossHairShow.Checked = CBool(loadfile.ReadLine)
            If General.toolbox.cbxCrossHairShow.Checked = True Then My.Forms.TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Visible Else My.Forms.TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Hidden

            General.toolbox.numCrossHairSize.Value = CDec(loadfile.ReadLine)

            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            General.toolbox.btnCrossHairColor.BackColor = Color.FromArgb(red, green, blue)
            My.Forms.TorlaBex.wpfCrossHair.SetColor(Color.FromArgb(red, green, blue))


            General.toolbox.cbxBackFaceSelection.Checked = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.BackfaceSelection = General.toolbox.cbxBackFaceSelection.Checked


            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            General.toolbox.btnLightCol.BackColor = Color.FromArgb(red, green, blue)
            ' CByte throws OverflowException for components above 255.
            My.Forms.TorlaBex.WpfAmbiLight.Color = Windows.Media.Color.FromArgb(0, CByte(red), CByte(green), CByte(blue))

            General.toolbox.cbxBorder.Checked = CBool(loadfile.ReadLine)
            ' Each Update... call runs right after its checkbox is set, so it sees the new value.
            General.toolbox.UpdateBorder()
            General.toolbox.cbxOrigin.Checked = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.ShowCenterGizmo = General.toolbox.cbxOrigin.Checked
            General.toolbox.cbxGrid.Checked = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.ShowGridLines = General.toolbox.cbxGrid.Checked

            General.toolbox.cbxGizmo.Checked = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.ShowGizmo = General.toolbox.cbxGizmo.Checked
            General.toolbox.cbxBounds.Checked = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.doDrawBounds = General.toolbox.cbxBounds.Checked


            General.toolbox.cbxFFD.Checked = CBool(loadfile.ReadLine)

            General.toolbox.UpdateFFD()

            General.toolbox.cbxMesh.Checked = CBool(loadfile.ReadLine)
            General.toolbox.UpdateMesh()


            General.toolbox.cbxVertex.Checked = CBool(loadfile.ReadLine)
            General.toolbox.UpdateVertex()

            General.toolbox.cbxVertexCross.Checked = CBool(loadfile.ReadLine)
            General.toolbox.UpdateVertexCross()

            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            General.toolbox.btnVertexSel.BackColor = Color.FromArgb(red, green, blue)
            My.Forms.TorlaBex.SetVertexSelectedColor(Color.FromArgb(red, green, blue))
            My.Forms.TorlaBex.SVertexSetColor(Color.FromArgb(red, green, blue))


            ' All three mode radio buttons are read before SwitchCamInputMode runs, so the switch
            ' sees the final combination.
            General.toolbox.RBCoarseMode.Checked = CBool(loadfile.ReadLine)
            General.toolbox.RBFineMode.Checked = CBool(loadfile.ReadLine)

            General.toolbox.RBFinestMode.Checked = CBool(loadfile.ReadLine)
            General.toolbox.SwitchCamInputMode()

            General.toolbox.cbxMarkerSnap.Checked = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.MarkerSnapOnCreation = General.toolbox.cbxMarkerSnap.Checked


            General.toolbox.cbxFOVReCall.Checked = CBool(loadfile.ReadLine)
            General.toolbox.cbxLiveReCal.Checked = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.liveRecalibration = General.toolbox.cbxLiveReCal.Checked
            ' This checkbox was set once already after the marker list. This later read is the
            ' value that remains.
            General.toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)
            General.toolbox.UpdateShow3DMarker()

            General.toolbox.cbxShowMarkerIDs.Checked = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.doDraw3DMarkerIDs = General.toolbox.cbxShowMarkerIDs.Checked


            General.toolbox.cbxMarkerOverlay.Checked = CBool(loadfile.ReadLine)
            General.toolbox.UpdateMarkerOverlay()

            ' These PB camera values are converted with CDec directly, and the NumericUpDown range
            ' limits apply.
            General.toolbox.numPBCamInterval.Value = CDec(loadfile.ReadLine)
            General.toolbox.numPBCamSite.Value = CDec(loadfile.ReadLine)
            General.toolbox.numPBCamDevice.Value = CDec(loadfile.ReadLine)
            General.toolbox.cbxEnablePBCam.Checked = CBool(loadfile.ReadLine)
            General.toolbox.UpdateEnablePBCam()

            General.toolbox.AdvancedModeToolStripMenuItem.Checked = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.advMode = General.toolbox.AdvancedModeToolStripMenuItem.Checked
            General.toolbox.UpdateAdvancedMode()

            ' ################################### Load Mask Settings ################################################################################
            My.Forms.TorlaBex.MaskEnableUndoStack = CBool(loadfile.ReadLine)
            My.Forms.TorlaBex.PositIterations = CInt(loadfile.ReadLine)
            My.Forms.TorlaBex.PositEPS = CSng(StringToDouble(loadfile.ReadLine))


        Catch ex As Exception
            ' The message includes the exception text. Everything assigned before the failing line
            ' stays in effect.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try


        ' Close runs whether or not the Try finished, and the toolbox fields below are filled from
        ' the form values as they stand.
        loadfile.Close()
        General.toolbox.numID.Value = My.Forms.TorlaBex.ScreenID
        General.toolbox.cbxScreenID.Checked = My.Forms.TorlaBex.ShowScreenID
        General.toolbox.cbxIP.Checked = My.Forms.TorlaBex.ShowIP
        General.toolbox.cbxBG.Checked = My.Forms.TorlaBex.DrawBackGround
        General.toolbox.numPrecision.Value = CDec(My.Forms.TorlaBex.Precision)


        General.toolbox.cbxInvX.Checked = My.Forms.TorlaBex.INVX
        General.toolbox.cbxInvY.Checked = My.Forms.TorlaBex.INVY
        General.toolbox.cbxSwapXY.Checked = My.Forms.TorlaBex.SWAPXY

        General.toolbox.numZoom.Value = CDec(My.Forms.TorlaBex.Zfactor)


        General.toolbox.numAspect.Value = CDec(My.Forms.TorlaBex.Aspectfactor)
        General.toolbox.numXOff.Value = CDec(My.Forms.TorlaBex.XOffset)
        General.toolbox.numYOff.Value = CDec(My.Forms.TorlaBex.YOffset)

        ' The Z control shows ZOffset with its sign flipped. For example, ZOffset 2.5 appears as
        ' -2.5.
        General.toolbox.numZ.Value = CDec(-1 * My.Forms.TorlaBex.ZOffset)


        ' The mesh and camera combo boxes are refreshed before their text is set to the stored
        ' selection.
        General.toolbox.RefreshMeshItemList()
        General.toolbox.tscmbMeshlist.Text = My.Forms.TorlaBex.CurrentMeshName


        General.toolbox.RefreshCamItemList()
        General.toolbox.tscmbCamList.Text = My.Forms.TorlaBex.CurrentCamName



        General.toolbox.numArtSubnet.Value = CreateArtnetInput.ArtnetInput.InputSubnet
        General.toolbox.numArtUniverse.Value = CreateArtnetInput.ArtnetInput.InputUniverse
        General.toolbox.numArtStart.Value = CreateArtnetInput.ArtnetInput.InputStartAddress


        ' Artnet is switched by the value read earlier, then the checkbox is set to match.
        General.toolbox.SwitchArtnet(EnableArtnet)
        General.toolbox.cbxEnableArtnet.Checked = EnableArtnet


        General.toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled
        General.toolbox.numSite.Value = SolvoTo.SolvoToSiteID
        General.toolbox.numDevice.Value = SolvoTo.SolvoToDeviceID
        General.toolbox.numInterval.Value = SolvoTo.SolvoToInterval

        General.toolbox.numCamX.Value = CDec(My.Forms.TorlaBex.CamX)

        General.toolbox.numCamY.Value = CDec(My.Forms.TorlaBex.CamY)
        General.toolbox.numCamZ.Value = CDec(My.Forms.TorlaBex.CamZ)
        General.toolbox.numLookX.Value = CDec(My.Forms.TorlaBex.CamLookX)
        General.toolbox.numLookY.Value = CDec(My.Forms.TorlaBex.CamLookY)
        General.toolbox.numLookZ.Value = CDec(My.Forms.TorlaBex.CamLookZ)

        General.toolbox.numCamFOV.Value = CDec(My.Forms.TorlaBex.CamFov)

        ' The texture is reset to the default first, then UpdateTextureFile runs.
        My.Forms.TorlaBex.DefaultTexture()
        My.Forms.TorlaBex.UpdateTextureFile()

        ' stretched mode just for backward compatibility, use tripple mode
        If My.Forms.TorlaBex.StrechedMode = True Then
            ' The match is exact and case-sensitive. An unrecognised orientation leaves the layout
            ' unchanged, and each call is passed False.
            Select Case My.Forms.TorlaBex.StrechedOrientation
                Case "Left"
                    My.Forms.TorlaBex.MeToLeft(False)
                Case "Right"
                    My.Forms.TorlaBex.MeToRight(False)
                Case "Q1"
                    My.Forms.TorlaBex.MeToQ1(False)
                Case "Q2"
                    My.Forms.TorlaBex.MeToQ2(False)
                Case "Q3"
                    My.Forms.TorlaBex.MeToQ3(False)
                Case "Q4"
                    My.Forms.TorlaBex.MeToQ4(False)
                Case "T1"
                    My.Forms.TorlaBex.MeToTripple1(False)
                Case "T2"
                    My.Forms.TorlaBex.MeToTripple2(False)
                Case "T3"
                    My.Forms.TorlaBex.MeToTripple3(False)

            End Select
        End If

        General.toolbox.RefreshMeshList()

        ' changesmade is set again after all the changes above.
        My.Forms.TorlaBex.changesmade = True
        My.Forms.TorlaBex.Invalidate()

        ' ################# GUI focus back to drawing area ###########################################
        My.Forms.TorlaBex.Focus()
        ' Cleared after the load, as the last form flag set before the mask.
        My.Forms.TorlaBex.exitwithsave = False


        ' ############################# Load BWMask ###########################################
        Dim maskfile As String
        ' The mask name is the settings path with its last three characters replaced by "png". For
        ' example, "show.cfg" becomes "show." & "png", which is "show.png".
        maskfile = lfile

        maskfile = maskfile.Substring(0, maskfile.Length - 3)
        Try


            ' The mask image is drawn scaled onto a white bitmap the size of ICMask, then passed
            ' to ApplyMaskToBG. A missing or unreadable PNG is ignored, so the earlier settings
            ' stay applied.
            Dim tempBMMask As New Bitmap(maskfile & "png")
            Dim tempBMMask2 As New Bitmap(CInt(My.Forms.MaskCanvas.ICMask.Width), CInt(My.Forms.MaskCanvas.ICMask.Height))

            Dim tempGMMask As Graphics = Graphics.FromImage(tempBMMask2)
            tempGMMask.Clear(Color.White)
            tempGMMask.DrawImage(tempBMMask, 0, 0, CInt(My.Forms.MaskCanvas.ICMask.Width), CInt(My.Forms.MaskCanvas.ICMask.Height))
            ' The Graphics and the source bitmap are disposed before the mask is applied. Only the
            ' scaled copy is passed on.
            tempGMMask.Dispose()
            tempBMMask.Dispose()

            My.Forms.MaskCanvas.ApplyMaskToBG(tempBMMask2)
        Catch ex As Exception
        End Try


    End Sub

End Module
