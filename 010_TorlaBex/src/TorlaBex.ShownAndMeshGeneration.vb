' Handles the main form's first showing and turns the control grid into renderable mesh data. The
' Shown handler initialises lists and texture mode, then either runs interactively (startup
' dialog, toolbox, an optional .wrp argument or the last-used file) or runs a batch ProcessMode
' that loads InputFile, transforms, exports and closes. It then places the window by StartOption
' and may launch further instances. For geometry, initsurface fills the InP control grid,
' initFFDmesh or calcmesh evaluate it into OutP, and generatePointsLocalMesh, generateFaces and
' generateUV turn OutP into DxPoints, DxFaces and DxUVs. All of them share ResolutionX/Y, NX/NY
' and WarpWidth/WarpHeight, and generateFaces reads the NotInUse flags that the point pass wrote
' into DxPoints.
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    '-----------------mesh points


    '
    '
    '
    ' 

    Private Sub TorlaBex_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' here shall be the one and only- LABEL: initialisation of application at startup 

        ShowTexture()
        InitMeshList()
        InitCamList()
        UpdateToTextureMode()
        advMode = My.Settings.AdvancedMode
        planarMap1to1()

     


        ' "None" is the interactive run; the other ProcessMode values below each load InputFile,
        ' write a result and close the form.
        If ProcessMode = "None" Then
            toolbox.ShowStartupModeToolStripMenuItem.Checked = My.Settings.ShowStartupModeSelection
            toolbox.ToolboxSeeThruModeToolStripMenuItem.Checked = My.Settings.SemiTransparentMode

            ' The dialog appears only when it is enabled, StartOption is still Normal and the last
            ' settings are not auto-loaded; its choice replaces StartOption and drives the Select
            ' Case at the end of this handler.
            If My.Settings.ShowStartupModeSelection = True And StartOption = StartMode.Normal And My.Settings.LoadLastSetting = False Then
                Dim startform As New TorlaBex_Startup
                startform.StartPosition = FormStartPosition.Manual
                startform.Location = New Point(100, 100)
                startform.ShowDialog()
                StartOption = startform.StartMode
            End If

            ' The form is maximised before the toolbox is positioned, so the toolbox location is
            ' computed from the form's final Location.
            Me.WindowState = FormWindowState.Maximized

            toolbox.CenterToParentExt()
            toolbox.Location = New Point(Me.Location.X + 100, 100)
            toolbox.Show()

            ' possibility of drag and drop load settings
            Dim lfilefound As Boolean = False
            If My.Application.CommandLineArgs.Count > 0 Then
                ' Only the first argument is checked. LoadSettinglfile does not throw (a reader shows
                ' its own error), so the last-used file is not tried in its place.
                If My.Application.CommandLineArgs.Item(0).Contains(".wrp") Then
                    Try
                        loadSettings.LoadSettinglfile(My.Application.CommandLineArgs.Item(0), False)
                        ' lfilefound is set only when the call returns without an exception; it
                        ' stops the LoadLastPath load below from replacing the file just opened.
                        lfilefound = True
                    Catch ex As Exception

                    End Try
                End If
            End If


            ' Exceptions from a missing or unreadable last file are swallowed, so startup
            ' continues with whatever state the earlier initialisation left.
            If My.Settings.LoadLastSetting = True And lfilefound = False Then
                Try
                    loadSettings.LoadSettinglfile(My.Settings.LoadLastPath, False)
                Catch ex As Exception

                End Try
            End If
        End If


        ' DH batch: applies a homography from SourcePTS to DestinationPTS to the current mesh and,
        ' for names containing "Mesh", writes an X file to OutXFile. Points are generated (Z
        ' inverted) before faces because generateFaces reads DxPoints.
        If ProcessMode = "DH" Then
            loadSettings.LoadSettinglfile(InputFile, False)
            DoHomographyTransformationOfCurrentMesh(SourcePTS, DestinationPTS)
            If CurrentMeshName.Contains("Mesh") Then
                UpdatePaint3DWarp()
                BypassZoomTexture = False
                generatePointsLocalMesh(True)
                generateFaces()
                generateUV(True)
                dxFilewrite.generateDXFile(OutXFile, False)
                BypassZoomTexture = False
            End If
            ' Each batch branch clears exitwithsave before calling Close once its output is
            ' written.
            exitwithsave = False
            Me.Close()
        End If

        If ProcessMode = "DP" Then
            loadSettings.LoadSettinglfile(InputFile, False)
            ' MarkerCol is 1-based and DestinationPTS 0-based; markers past the array keep their
            ' screen points. Example: 6 markers and 4 points move markers 1 to 4 only.
            For i As Integer = 1 To MarkerCol.Count
                If DestinationPTS.Length > i - 1 Then
                    DirectCast(MarkerCol.Item(i), MarkerItem).ScreenPoint = New Windows.Point(DestinationPTS(i - 1).X, DestinationPTS(i - 1).Y)
                End If
            Next
            ' Recalibration runs on the moved markers, then the mesh and warp list items are
            ' refreshed before the settings are saved.
            ExecuteRecalibration(False, False)
            UpdateMeshListItem(CurrentMeshName)
            UpdateCurrentWarpItem(CurrentMeshName)
            saveSettings.savesettings("", "")
            exitwithsave = False
            Me.Close()
        End If

        ' Transforms every mesh with the supplied point sets and exports all meshes as OBJ to
        ' OutXFile.
        If ProcessMode = "DoPerspectiveTransformFromInput" Then
            loadSettings.LoadSettinglfile(InputFile, True)
            DoPerspectiveTransformationOfAllMeshes(SourcePTS, DestinationPTS)
            toolbox.ExportAllObj(OutXFile, False)
            exitwithsave = False
            Me.Close()
        End If

        ' Same marker move as the DP branch, but the homography source is each marker's
        ' InitialScreenPoint and the destination its new ScreenPoint. Only markers 1 to 4 are
        ' used, so a non-empty MarkerCol needs at least four items.
        If ProcessMode = "DoPerspectiveTransformFromMarkers" Then
            loadSettings.LoadSettinglfile(InputFile, False)
            If MarkerCol.Count > 0 Then
                For i As Integer = 1 To MarkerCol.Count
                    If DestinationPTS.Length > i - 1 Then
                        DirectCast(MarkerCol.Item(i), MarkerItem).ScreenPoint = New Windows.Point(DestinationPTS(i - 1).X, DestinationPTS(i - 1).Y)
                    End If
                Next
                Dim MarkerSourcePTS(3) As PointF

                MarkerSourcePTS(0) = New PointF(DirectCast(MarkerCol.Item(1), MarkerItem).InitialScreenPoint.X, DirectCast(MarkerCol.Item(1), MarkerItem).InitialScreenPoint.Y)
                MarkerSourcePTS(1) = New PointF(DirectCast(MarkerCol.Item(2), MarkerItem).InitialScreenPoint.X, DirectCast(MarkerCol.Item(2), MarkerItem).InitialScreenPoint.Y)
                MarkerSourcePTS(2) = New PointF(DirectCast(MarkerCol.Item(3), MarkerItem).InitialScreenPoint.X, DirectCast(MarkerCol.Item(3), MarkerItem).InitialScreenPoint.Y)
                MarkerSourcePTS(3) = New PointF(DirectCast(MarkerCol.Item(4), MarkerItem).InitialScreenPoint.X, DirectCast(MarkerCol.Item(4), MarkerItem).InitialScreenPoint.Y)

                Dim MarkerDestinationPTS(3) As PointF

                MarkerDestinationPTS(0) = New PointF(DirectCast(MarkerCol.Item(1), MarkerItem).ScreenPoint.X, DirectCast(MarkerCol.Item(1), MarkerItem).ScreenPoint.Y)
                MarkerDestinationPTS(1) = New PointF(DirectCast(MarkerCol.Item(2), MarkerItem).ScreenPoint.X, DirectCast(MarkerCol.Item(2), MarkerItem).ScreenPoint.Y)
                MarkerDestinationPTS(2) = New PointF(DirectCast(MarkerCol.Item(3), MarkerItem).ScreenPoint.X, DirectCast(MarkerCol.Item(3), MarkerItem).ScreenPoint.Y)
                MarkerDestinationPTS(3) = New PointF(DirectCast(MarkerCol.Item(4), MarkerItem).ScreenPoint.X, DirectCast(MarkerCol.Item(4), MarkerItem).ScreenPoint.Y)


                DoPerspectiveTransformationOfAllMeshes(MarkerSourcePTS, MarkerDestinationPTS)
                toolbox.ExportAllObj(OutXFile, False)
            End If


            exitwithsave = False
            Me.Close()
        End If


        ' Modes covering several screen parts place this instance, then start one more instance
        ' per remaining part with that part's mode name as its argument; the 500 ms sleeps space
        ' out those launches.
        Select Case StartOption
            Case StartMode.DualView
                MeToPrimary()
                toolbox.Location = New Point(Me.Location.X + 100, 100)
                StartNextInstance("Secondary")
            Case StartMode.Primary
                MeToPrimary()
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.Secondary
                MeToSecondary()
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.StretchView
                MeToLeft(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
                StartNextInstance("StretchRight")
            Case StartMode.Stretch_Left
                MeToLeft(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.Stretch_Right
                MeToRight(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.QuadView
                MeToQ1(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
                StartNextInstance("Q2")
                System.Threading.Thread.Sleep(500)
                StartNextInstance("Q3")
                System.Threading.Thread.Sleep(500)
                StartNextInstance("Q4")
            Case StartMode.Q1
                MeToQ1(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.Q2
                MeToQ2(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.Q3
                MeToQ3(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.Q4
                MeToQ4(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.TripleView
                MeToTripple1(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
                StartNextInstance("T2")
                System.Threading.Thread.Sleep(500)
                StartNextInstance("T3")
            Case StartMode.T1
                MeToTripple1(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.T2
                MeToTripple2(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
            Case StartMode.T3
                MeToTripple3(False)
                toolbox.Location = New Point(Me.Location.X + 100, 100)
        End Select
        ' UndoInit runs last, after all loading and window placement.
        UndoInit()
    End Sub


    ''' <summary>
    ''' Starts TorlaBex.exe from the startup folder with the given mode as its only argument. The new
    ''' process runs on its own and is not waited for.
    ''' </summary>
    Private Sub StartNextInstance(ByVal Args As String)
        Dim myfullscreenProcess As New Process
        Dim startInfo As String = System.Windows.Forms.Application.StartupPath
        Dim myApp As String = "TorlaBex.exe"
        myfullscreenProcess.StartInfo.WorkingDirectory = startInfo
        myfullscreenProcess.StartInfo.FileName = myApp
        myfullscreenProcess.StartInfo.Arguments = Args
        myfullscreenProcess.Start()
    End Sub

    ''' <summary>
    ''' Maps OutP pixel positions into a scene 16 units wide, centred on the origin, with y pointing
    ''' up. Example: WarpWidth 1920 and WarpHeight 1080 give targetSizeH 9 and gfactorw 16/1919, so
    ''' x 0 becomes -8, x 1919 becomes 8, y 0 becomes 4.5 and y 1079 becomes -4.5.
    ''' </summary>
    Public Sub generatePointsLocalMesh(Optional ByVal invertZ As Boolean = False)
        targetSizeW = 16 ' 4=5,3; 16=20,3;12=15,2;  ' basic 3d scene unit/world size
        targetSizeH = (WarpHeight / WarpWidth) * targetSizeW
        gfactorw = targetSizeW / (WarpWidth - 1) 'recalculation factor  - 1Pxl to OpenGL
        gfactorH = targetSizeH / (WarpHeight - 1)

        ' Vertex k = iy*(ResolutionX+1)+ix reads OutP row ResolutionY-iy, so the first vertex row
        ' holds the last OutP row; IDx and IDy keep the original OutP indices.
        Dim vv((ResolutionX + 1) * (ResolutionY + 1) - 1) As XYZVector ' coordinates of the 3d Mesh
        Dim idxv As Integer = 0
        For iy As Integer = 0 To ResolutionY
            For ix As Integer = 0 To ResolutionX
                vv(idxv).x = -targetSizeW / 2 + OutP(ix, ResolutionY - iy).x * gfactorw
                vv(idxv).y = targetSizeH / 2 - OutP(ix, ResolutionY - iy).y * gfactorH
                ' invertZ negates both the point's z and ZOffset.
                If invertZ Then
                    vv(idxv).z = -1 * OutP(ix, ResolutionY - iy).z + (-1 * ZOffset)
                Else
                    vv(idxv).z = OutP(ix, ResolutionY - iy).z + ZOffset
                End If
                ' With tracking active, z is taken raw, with neither offset nor inversion.
                If NatNetTrackingActive Then
                    vv(idxv).z = OutP(ix, ResolutionY - iy).z
                End If
                vv(idxv).IDx = ix
                vv(idxv).IDy = ResolutionY - iy
                vv(idxv).NotInUse = OutP(ix, ResolutionY - iy).NotInUse
                idxv = idxv + 1
            Next
        Next
        DxPoints = vv
    End Sub

    ''' <summary>
    ''' Builds two triangles per grid cell from vertex indices into DxPoints, so it must run after
    ''' DxPoints is built with the same ResolutionX/ResolutionY. The array holds
    ''' ResolutionX*ResolutionY*2 faces.
    ''' </summary>
    Public Sub generateFaces()
        Dim lnum As Integer = 0
        Dim ff((ResolutionX * ResolutionY * 2) - 1) As TriangleFaceList
        Dim idxx As Integer = 0
        CurrentFaceCount = 0
        For iy As Integer = 0 To ResolutionY - 1
            For ix As Integer = 0 To ResolutionX - 1
                ' Both triangles of a cell take NotInUse from vertex idxx alone; CurrentFaceCount
                ' counts only faces left in use, while the index array still holds every face.
                If DxPoints(idxx).NotInUse = True Then
                    ff(lnum).NotInUse = True
                Else
                    CurrentFaceCount += 1
                End If
                ' Example with ResolutionX 2 and ResolutionY 1 (vertex rows 0-2 and 3-5): cell 0
                ' gives (4,0,3) and (0,4,1), cell 1 gives (5,1,4) and (1,5,2).
                ff(lnum).a = idxx + ResolutionX + 2
                ff(lnum).b = idxx
                ff(lnum).c = idxx + ResolutionX + 1
                lnum += 1
                If DxPoints(idxx).NotInUse = True Then
                    ff(lnum).NotInUse = True
                Else
                    CurrentFaceCount += 1
                End If
                ff(lnum).a = idxx
                ff(lnum).b = idxx + ResolutionX + 2
                ff(lnum).c = idxx + 1
                idxx += 1
                lnum += 1
            Next
            ' The extra step skips the last vertex of each row, which begins no cell; in the
            ' example idxx goes from 2 to 3.
            idxx += 1
        Next
        DxFaces = ff
    End Sub

    ''' <summary>
    ''' Builds one UV per OutP point in OutP row order iy, while the points above read row
    ''' ResolutionY-iy.
    ''' </summary>
    Public Sub generateUV(Optional ByVal normalizeUV As Boolean = False)
        Dim uuvv((ResolutionX + 1) * (ResolutionY + 1) - 1) As UVList ' UV coords of the mesh
        '
        Dim idxuv As Integer = 0
        For iy As Integer = 0 To ResolutionY
            For ix As Integer = 0 To ResolutionX
                If BypassZoomTexture = False Then
                    ' VB evaluates And before Or, so this reads (Zfactor<>0 And Zfactor<>1) Or
                    ' Aspectfactor<>1.
                    If Zfactor <> 0 And Zfactor <> 1 Or Aspectfactor <> 1 Then
                        ' Zooms around the texture centre: Zfactor 2, Aspectfactor 1 and XOffset 0
                        ' give u1 = u/2 - 0.75, so u 0..1 becomes -0.75..-0.25; Normalize turns
                        ' that into 0.25..0.75, the central half.
                        Dim u1 As Double = (OutP(ix, iy).u * 1 / Zfactor) - (0.5 + 1 / Zfactor - 1 / (Zfactor * 2)) - XOffset
                        Dim v1 As Double = (OutP(ix, iy).v * 1 / (Zfactor / Aspectfactor)) - (0.5 + 1 / (Zfactor / Aspectfactor) - 1 / ((Zfactor / Aspectfactor) * 2)) + YOffset
                        If normalizeUV = True Then
                            Normalize(u1)
                            Normalize(v1)
                        End If
                        uuvv(idxuv).u = u1
                        uuvv(idxuv).v = v1
                    Else
                        ' Without zoom, only the offsets apply: XOffset is subtracted from u and
                        ' YOffset is added to v.
                        uuvv(idxuv).u = OutP(ix, iy).u - XOffset
                        uuvv(idxuv).v = OutP(ix, iy).v + YOffset
                    End If
                Else
                    uuvv(idxuv).u = OutP(ix, iy).u
                    uuvv(idxuv).v = OutP(ix, iy).v
                End If
                idxuv = idxuv + 1
            Next
        Next
        DxUVs = uuvv

    End Sub

    ''' <summary>
    ''' Does the point pass of generatePointsLocalMesh and the UV pass of generateUV in one call and
    ''' builds no faces. Here an active Art-Net input also switches z to the raw value.
    ''' </summary>
    Public Sub GenerateMorphPoints(Optional ByVal invertZ As Boolean = False, Optional ByVal normalizeUV As Boolean = False)
        targetSizeW = 16 ' 4=5,3; 16=20,3;12=15,2;  ' basic 3d scene unit/world size
        targetSizeH = (WarpHeight / WarpWidth) * targetSizeW
        gfactorw = targetSizeW / (WarpWidth - 1) 'recalculation factor  - 1Pxl to OpenGL
        gfactorH = targetSizeH / (WarpHeight - 1)

        Dim vv((ResolutionX + 1) * (ResolutionY + 1) - 1) As XYZVector ' coordinates of the 3d Mesh
        Dim idxv As Integer = 0
        For iy As Integer = 0 To ResolutionY
            For ix As Integer = 0 To ResolutionX
                vv(idxv).x = -targetSizeW / 2 + OutP(ix, ResolutionY - iy).x * gfactorw
                vv(idxv).y = targetSizeH / 2 - OutP(ix, ResolutionY - iy).y * gfactorH
                If invertZ Then
                    vv(idxv).z = -1 * OutP(ix, ResolutionY - iy).z + (-1 * ZOffset)
                Else
                    vv(idxv).z = OutP(ix, ResolutionY - iy).z + ZOffset
                End If
                If NatNetTrackingActive = True Or CreateArtnetInput.ArtnetInput.ArtnetActive = True Then
                    vv(idxv).z = OutP(ix, ResolutionY - iy).z
                End If
                vv(idxv).IDx = ix
                vv(idxv).IDy = ResolutionY - iy
                vv(idxv).NotInUse = OutP(ix, ResolutionY - iy).NotInUse
                idxv = idxv + 1
            Next
        Next
        DxPoints = vv

        Dim uuvv((ResolutionX + 1) * (ResolutionY + 1) - 1) As UVList ' UV coords of the mesh
        '
        Dim idxuv As Integer = 0
        For iy As Integer = 0 To ResolutionY
            For ix As Integer = 0 To ResolutionX
                If BypassZoomTexture = False Then
                    If Zfactor <> 0 And Zfactor <> 1 Or Aspectfactor <> 1 Then
                        Dim u1 As Double = (OutP(ix, iy).u * 1 / Zfactor) - (0.5 + 1 / Zfactor - 1 / (Zfactor * 2)) - XOffset
                        Dim v1 As Double = (OutP(ix, iy).v * 1 / (Zfactor / Aspectfactor)) - (0.5 + 1 / (Zfactor / Aspectfactor) - 1 / ((Zfactor / Aspectfactor) * 2)) + YOffset
                        If normalizeUV = True Then
                            Normalize(u1)
                            Normalize(v1)
                        End If
                        uuvv(idxuv).u = u1
                        uuvv(idxuv).v = v1
                    Else
                        uuvv(idxuv).u = OutP(ix, iy).u - XOffset
                        uuvv(idxuv).v = OutP(ix, iy).v + YOffset
                    End If
                Else
                    uuvv(idxuv).u = OutP(ix, iy).u
                    uuvv(idxuv).v = OutP(ix, iy).v
                End If
                idxuv = idxuv + 1
            Next
        Next
        DxUVs = uuvv
    End Sub


    ''' <summary>
    ''' Wraps a value into 0..1 by dropping its whole part, with negatives counted back from 1.
    ''' Examples: 2.3 gives 0.3, -1.25 gives 0.75 (rnd -1), 1 stays 1, 2 gives 0, 0 gives 1 and -1
    ''' gives 0.
    ''' </summary>
    Private Sub Normalize(ByRef u As Double)
        If u = 0 Then
            u = 1
            Exit Sub
        End If
        If u = -1 Then
            u = 0
            Exit Sub
        End If

        Dim rnd As Integer

        If u > 0 Then
            rnd = Math.Floor(u)
        Else
            rnd = Math.Ceiling(u)
        End If

        If u > 1 Then u = u - rnd
        If u < 0 Then
            u = 1 - (rnd - u)
        End If

    End Sub

    ''' <summary>
    ''' Replaces both ByRef arguments with their fractional texture position. Example: 2.25 gives
    ''' 0.25; -0.3 gives 1-0.3 = 0.7; -1.3 has rndx -1, is made 1.3, then gives 1-(1.3-1) = 0.7.
    ''' </summary>
    Public Sub CalcTex(ByRef inx As Double, ByRef iny As Double)
        Dim tx As PointF
        tx.X = inx
        tx.Y = iny
        ' calcuates the quad indices and the texture coords
        Dim rndx As Integer = CInt(Fix(tx.X)) ' max 10
        Dim rndy As Integer = CInt(Fix(tx.Y)) '' max 20
        '
        Dim UV As PointF
        Dim Uva As PointF

        ' rember that uv coords for openGL- images are reverted in y direction iny = 1-iny
        Uva.X = 1.0 'u-alpha 1.0/imagewidth
        ' Uva stays 1.0, so multiplying by it leaves the values unchanged.
        Uva.Y = 1.0 'v-alpha 1.0/imageheight

        If tx.X >= 0 Then UV.X = tx.X - rndx ' u is always positive
        If tx.Y >= 0 Then UV.Y = tx.Y - rndy ' v is positive or negative
        'here something hardcode
        If tx.X < 0 Then
            tx.X = -1 * tx.X
            UV.X = Uva.X - (tx.X + rndx) * Uva.X
        End If
        If tx.Y < 0 Then
            tx.Y = -1 * tx.Y
            UV.Y = Uva.Y - (tx.Y + rndy) * Uva.Y
        End If
        inx = UV.X
        iny = UV.Y
    End Sub

    ''' <summary>
    ''' Spreads the (NX+1) by (NY+1) InP control grid evenly with z 0 and no selection. With offset
    ''' set, the grid covers 95% of the warp width, centred; afactor other than 1 takes the grid
    ''' height from the width divided by afactor; useDims uses iwidth by iheight, centred.
    ''' </summary>
    Public Sub initsurface(Optional ByVal offset As Boolean = True, Optional ByVal afactor As Double = 1, Optional ByVal useDims As Boolean = False, Optional ByVal iwidth As Double = 16, Optional ByVal iheight As Double = 12)
        For ix As Integer = 0 To NX ' works with any number of points, offset from borders
            For iy As Integer = 0 To NY
                If offset Then
                    If Not useDims Then
                        If afactor <> 1 Then
                            ' Example: WarpWidth 1000 and NX 4 give x = ix*237.5 + 25, that is 25,
                            ' 262.5, 500, 737.5 and 975.
                            InP(ix, iy).x = (ix * (WarpWidth * 0.95) / NX) - 0.5 * (WarpWidth * 0.95 - WarpWidth)
                            InP(ix, iy).y = (iy * ((WarpWidth * 0.95) / afactor) / NY) - 0.5 * ((WarpWidth * 0.95) / afactor - WarpHeight)
                            InP(ix, iy).z = 0
                            InP(ix, iy).selected = False
                        Else
                            InP(ix, iy).x = (ix * (WarpWidth * 0.95) / NX) - 0.5 * (WarpWidth * 0.95 - WarpWidth)
                            InP(ix, iy).y = (iy * (WarpHeight * 0.95) / NY) - 0.5 * (WarpHeight * 0.95 - WarpHeight)
                            InP(ix, iy).z = 0
                            InP(ix, iy).selected = False
                        End If
                    Else
                        ' Example: iwidth 16 and WarpWidth 1000 place x from 492 to 508.
                        InP(ix, iy).x = (ix * iwidth / NX) + ((WarpWidth - iwidth) / 2)
                        InP(ix, iy).y = (iy * iheight / NY) + ((WarpHeight - iheight) / 2)
                        InP(ix, iy).z = 0
                        InP(ix, iy).selected = False
                    End If

                Else
                    ' here it fits with borders
                    If Not useDims Then
                        If afactor <> 1 Then
                            InP(ix, iy).x = (ix * WarpWidth) / NX
                            ' Example: WarpWidth 1600, WarpHeight 1200 and afactor 2 give an
                            ' 800-pixel-high grid shifted down by 200, so y runs from 200 to 1000.
                            InP(ix, iy).y = ((iy * WarpWidth) / afactor) / NY - 0.5 * ((WarpWidth / afactor) - WarpHeight)
                            InP(ix, iy).z = 0
                            InP(ix, iy).selected = False
                        Else

                            InP(ix, iy).x = (ix * WarpWidth) / NX
                            InP(ix, iy).y = (iy * WarpHeight) / NY
                            InP(ix, iy).z = 0
                            InP(ix, iy).selected = False
                        End If
                    Else
                        InP(ix, iy).x = (ix * iwidth / NX) + ((WarpWidth - iwidth) / 2)
                        InP(ix, iy).y = (iy * iheight / NY) + ((WarpHeight - iheight) / 2)
                        InP(ix, iy).z = 0
                        InP(ix, iy).selected = False
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Resets every OutP point, including its offsets, then evaluates the tensor-product blend of
    ''' all InP control points at u = i/ResolutionX and v = j/ResolutionY. Texture v is stored as 1
    ''' - j/ResolutionY. The cost grows with ResolutionX*ResolutionY*NX*NY.
    ''' </summary>
    Public Sub initFFDmesh()
        Dim i, j, k, l As Integer
        Dim u, v, bi, bj As Double
        For i = 0 To ResolutionX 'grid point parameter from 0-1
            u = i / ResolutionX 'u=uv(1)
            For j = 0 To ResolutionY
                v = j / ResolutionY 'v=uv(2)
                ' set all points of the OutP Array to zero
                OutP(i, j).x = 0
                OutP(i, j).y = 0
                OutP(i, j).z = 0
                OutP(i, j).xoffset = 0
                OutP(i, j).yoffset = 0
                OutP(i, j).zoffset = 0
                OutP(i, j).u = (i * 1) / ResolutionX
                OutP(i, j).v = 1 - (j * 1) / ResolutionY
                OutP(i, j).uoffset = 0
                OutP(i, j).voffset = 0
                For k = 0 To NX 'Bernstein basis function
                    bi = BezierBlend(k, u, NX)
                    For l = 0 To NY
                        bj = BezierBlend(l, v, NY)
                        OutP(i, j).x = OutP(i, j).x + (InP(k, l).x * bi * bj)
                        OutP(i, j).y = OutP(i, j).y + (InP(k, l).y * bi * bj)
                        OutP(i, j).z = OutP(i, j).z + (InP(k, l).z * bi * bj)
                        OutP(i, j).selected = False
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Loads each OutP point's InitX and InitY from a circle of radius WarpHeight/2 centred in the
    ''' warp; j is the outer loop so idx follows InitCircle's ring-by-ring order. Offsets are reset,
    ''' and calcmesh later adds them to Init values.
    ''' </summary>
    Public Sub initCircularSphericalMap()
        ' first point of inp has the initial coordinates for the circle
        InitCircle(WarpWidth / 2, WarpHeight / 2, WarpHeight / 2, ResolutionY, ResolutionX)
        Dim idx As Integer = 0
        For j = 0 To ResolutionY
            For i = 0 To ResolutionX
                OutP(i, j).x = 0
                OutP(i, j).y = 0
                OutP(i, j).z = 0
                OutP(i, j).InitX = CirclePoints(idx).X
                OutP(i, j).InitY = CirclePoints(idx).Y
                OutP(i, j).InitZ = 0
                idx += 1
                OutP(i, j).xoffset = 0
                OutP(i, j).yoffset = 0
                OutP(i, j).zoffset = 0
                OutP(i, j).u = (i * 1) / ResolutionX
                OutP(i, j).v = 1 - (j * 1) / ResolutionY
                OutP(i, j).uoffset = 0
                OutP(i, j).voffset = 0
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same body as initCircularSphericalMap: circle points into InitX/InitY, offsets reset and
    ''' grid UVs set.
    ''' </summary>
    Public Sub initCircularDomeMaster()
        ' first point of inp has the initial coordinates for the circle
        InitCircle(WarpWidth / 2, WarpHeight / 2, WarpHeight / 2, ResolutionY, ResolutionX)
        Dim idx As Integer = 0
        For j = 0 To ResolutionY
            For i = 0 To ResolutionX
                OutP(i, j).x = 0
                OutP(i, j).y = 0
                OutP(i, j).z = 0
                OutP(i, j).InitX = CirclePoints(idx).X
                OutP(i, j).InitY = CirclePoints(idx).Y
                OutP(i, j).InitZ = 0
                idx += 1
                OutP(i, j).xoffset = 0
                OutP(i, j).yoffset = 0
                OutP(i, j).zoffset = 0
                OutP(i, j).u = (i * 1) / ResolutionX
                OutP(i, j).v = 1 - (j * 1) / ResolutionY
                OutP(i, j).uoffset = 0
                OutP(i, j).voffset = 0
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fills CirclePoints ring by ring: the first SegmentCountX+1 entries sit at the centre, then
    ''' ring j of radius Radius*j/CapSegmentCountY gets SegmentCountX points and one closing point.
    ''' The total is (SegmentCountX+1)*(CapSegmentCountY+1), matching the OutP grid when the counts
    ''' equal ResolutionX and ResolutionY.
    ''' </summary>
    Private Sub InitCircle(ByVal centerX As Double, ByVal centerY As Double, ByVal Radius As Double, ByVal CapSegmentCountY As Integer, ByVal SegmentCountX As Integer)
        Dim i As Integer
        Dim k As Integer
        Dim step1 As Double
        Dim angle As Double
        step1 = 360 / SegmentCountX
        ReDim CirclePoints((SegmentCountX + 1) * CapSegmentCountY + SegmentCountX)
        Dim z As Integer = 0
        For i = 1 To SegmentCountX + 1
            CirclePoints(z) = New PointF(centerX, centerY)
            z = z + 1
        Next
        angle = 0
        For j = 1 To CapSegmentCountY
            angle = 0
            For k = 1 To SegmentCountX
                ' Angles start at 270° and fall by 360/SegmentCountX. Example: 4 segments give
                ' 270, 180, 90 and 0, and with sine added to origin.Y, 270° lies at origin.Y minus
                ' the radius.
                CirclePoints(z) = PointOnCircle(Radius * j / CapSegmentCountY, 270 - 1 * angle, CirclePoints(0))
                angle = angle + step1
                z = z + 1
            Next
            angle = 0
            ' The closing point repeats angle 270, so each ring's first and last points coincide
            ' and the seam carries both u 0 and u 1.
            CirclePoints(z) = PointOnCircle(Radius * j / CapSegmentCountY, 270 - 1 * angle, CirclePoints(0))
            z = z + 1
        Next

    End Sub

    ''' <summary>
    ''' Standard polar-to-Cartesian conversion around origin; the result is rounded to Single.
    ''' </summary>
    Private Function PointOnCircle(ByVal radius As Double, ByVal angleInDegrees As Double, ByVal origin As PointF) As PointF

        ' Convert from degrees to radians via multiplication by PI/180        
        Dim x As Single = CSng(radius * Math.Cos(angleInDegrees * Math.PI / 180.0)) + origin.X
        Dim y As Single = CSng(radius * Math.Sin(angleInDegrees * Math.PI / 180.0)) + origin.Y

        Return New PointF(x, y)
    End Function

    ''' <summary>
    ''' Recomputes OutP for the current mesh by its type, only for names containing "Mesh" that
    ''' exist in MeshCol. Unlike initFFDmesh, it keeps the per-point offsets and UVs, so edits
    ''' survive control point moves. Types not listed leave OutP unchanged.
    ''' </summary>
    Public Sub calcmesh()
        If CurrentMeshName.Contains("Mesh") Then
            If MeshCol.Contains(CurrentMeshName) Then
                Select Case DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Type
                    Case Meshtypes.FFDMesh

                        Dim i, j, k, l As Integer
                        Dim u, v, bi, bj As Double
                        For i = 0 To ResolutionX 'grid point parameter from 0-1
                            u = i / ResolutionX 'u=uv(1)
                            For j = 0 To ResolutionY
                                v = j / ResolutionY 'v=uv(2)
                                ' set all points of the OutP Array to zero
                                OutP(i, j).x = 0
                                OutP(i, j).y = 0
                                OutP(i, j).z = 0
                                For k = 0 To NX 'Bernstein basis function
                                    bi = BezierBlend(k, u, NX)
                                    For l = 0 To NY
                                        bj = BezierBlend(l, v, NY)
                                        OutP(i, j).x = OutP(i, j).x + (InP(k, l).x * bi * bj)
                                        OutP(i, j).y = OutP(i, j).y + (InP(k, l).y * bi * bj)
                                        OutP(i, j).z = OutP(i, j).z + (InP(k, l).z * bi * bj)
                                    Next
                                Next
                                ' make a copy of the initial point
                                OutP(i, j).ix = OutP(i, j).x
                                OutP(i, j).iy = OutP(i, j).y
                                OutP(i, j).iz = OutP(i, j).z
                                OutP(i, j).x = OutP(i, j).x + (OutP(i, j).xoffset)
                                OutP(i, j).y = OutP(i, j).y + (OutP(i, j).yoffset)
                                OutP(i, j).z = OutP(i, j).z + (OutP(i, j).zoffset)
                            Next
                        Next

                    Case Meshtypes.CircularDomeMaster
                        ' always planar mapped
                        Dim i, j As Integer
                        For i = 0 To ResolutionX
                            For j = 0 To ResolutionY
                                ' Circular meshes have no control grid: each point is its stored
                                ' circle position plus its offset.
                                OutP(i, j).x = OutP(i, j).InitX + OutP(i, j).xoffset
                                OutP(i, j).y = OutP(i, j).InitY + OutP(i, j).yoffset
                                OutP(i, j).z = OutP(i, j).InitZ + OutP(i, j).zoffset
                            Next
                        Next
                    Case Meshtypes.CircularSphereMap
                        Dim i, j As Integer
                        For i = 0 To ResolutionX
                            For j = 0 To ResolutionY
                                OutP(i, j).x = OutP(i, j).InitX + OutP(i, j).xoffset
                                OutP(i, j).y = OutP(i, j).InitY + OutP(i, j).yoffset
                                OutP(i, j).z = OutP(i, j).InitZ + OutP(i, j).zoffset
                            Next
                        Next
                End Select
            End If

        End If
        ' planar mapped goes directly to 0,0 for all points, NO COMPATIBILITY OBJECTtiles
        If PlanarMode Then planarMap(False)
    End Sub

  
    ''' <summary>
    ''' The outgoing mesh's list item is updated while CurrentMeshName still holds the old name, so
    ''' the old mesh's state is handled before the switch. Unknown names change nothing except that
    ''' the current mesh's wireframe brush is applied again.
    ''' </summary>
    Public Sub SwitchObj(name As String)
        If MeshCol.Contains(name) Then
            UpdateMeshListItem(CurrentMeshName)
            UpdateCurrentWarpItem(name)
            CurrentMeshName = name
            SwitchToSelectedObj(name)
            toolbox.tscmbMeshlist.Text = name
        End If

        If MeshCol.Contains(CurrentMeshName) Then
            mat.Brush = DirectCast(MeshCol(CurrentMeshName), MeshItem).WireFrameBrush
        End If
    End Sub

End Class
