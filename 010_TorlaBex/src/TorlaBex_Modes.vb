Imports System.Windows.Media.Media3D

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

#Region "Marker modes"

    ''' <summary>Enters emode with its cursors; the mode left is kept in LastEmode unless it is a marker mode.</summary>
    Private Sub EnterMode(ByVal mode As editmode, ByVal cur As Cursor, ByVal wpfCur As System.Windows.Input.Cursor)
        If emode <> editmode.add3DMarker And emode <> editmode.Calibrate3DMarker And emode <> editmode.Calibrate3DMarkerDrag Then
            LastEmode = emode
        End If
        emode = mode
        CurrentCursor = cur
        Me.Cursor = cur
        host.Cursor = cur
        VP3d.Cursor = wpfCur
        VP3dOverlay.Cursor = wpfCur
        changesmade = True
    End Sub

    ''' <summary>Clicks on an object add a marker there (VP3d_MouseDown), until SwitchToLastMode.</summary>
    Public Sub SwitchToAddMarkerCursor()
        EnterMode(editmode.add3DMarker, curAddMarker, WPFCurAddMarker)
    End Sub

    ''' <summary>
    ''' Calibration by clicks: the user clicks where each marker is seen on the output, in order;
    ''' after the last one the camera is recalibrated and the mode left (wpfgrid_PreviewMouseUp).
    ''' </summary>
    Public Sub SwitchToCalibratePointsMode()
        CalibrationID = 1
        EnterMode(editmode.Calibrate3DMarker, curMarkerTarget, WPFCurMarkerTarget)
        wpfMarkerLabel.Content = "Click on Marker " & CalibrationID
        wpfMarkerLabel.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>The selected marker's screen point follows the dragging mouse (wpfgrid_PreviewMouseMove).</summary>
    Public Sub SwitchToCalibratePointsDragMode()
        EnterMode(editmode.Calibrate3DMarkerDrag, curMarkerTarget, WPFCurMarkerTarget)
    End Sub

    ''' <summary>Returns to the mode that was on before a marker mode (LastEmode), with its cursor.</summary>
    Public Sub SwitchToLastMode()
        Dim cur As Cursor = curMove
        Dim wpfCur As System.Windows.Input.Cursor = WPFCurMove
        Select Case LastEmode
            Case editmode.rotation : cur = curRotate : wpfCur = WPFCurRotate
            Case editmode.scale : cur = curScale : wpfCur = WPFCurScale
            Case editmode.zoom : cur = curZoom : wpfCur = WPFCurZoom
            Case editmode.drag : cur = curDrag : wpfCur = WPFCurDrag
            Case editmode.mask : cur = curMask : wpfCur = WPFCurMask
            Case editmode.maskfill : cur = curMaskFill : wpfCur = WPFCurMaskFill
            Case editmode.maskdelete : cur = curMaskDelete : wpfCur = WPFCurMaskDelete
        End Select
        EnterMode(LastEmode, cur, wpfCur)
    End Sub

#End Region

    ''' <summary>
    ''' Refills the 3D line overlays of the edited grid object, in scene coordinates (the
    ''' control and grid points' D3D fields are set on the way): the grid wire (Swire) in mesh
    ''' mode, the control-point wire (FFDwire, lifted by 0.01 towards the camera as the FFD box
    ''' selection expects) in FFD mode, small crosses on the selected points (SVertex) and on the
    ''' soft-selected ones (SSoftwire, FFDSoftwire), and the camera frame of CamSize (CamWire)
    ''' when asked for. While the camera moves (MuteWireVisual3ds) the overlays stay empty.
    ''' </summary>
    Public Sub UpdateWire()
        Swire.Points.Clear()
        SVertex.Points.Clear()
        SSoftwire.Points.Clear()
        FFDwire.Points.Clear()
        FFDSoftwire.Points.Clear()
        CamWire.Points.Clear()
        If MuteWireVisual3ds Or Model.Content Is Nothing Then Exit Sub

        Dim sizeW As Double = 16
        Dim sizeH As Double = (WarpHeight / WarpWidth) * sizeW
        Dim tr As Transform3D = Model.Content.Transform
        Dim toScene = Function(x As Double, y As Double, z As Double) tr.Transform(New Point3D(-1 * (-sizeW / 2 + x * sizeW / (WarpWidth - 1)), sizeH / 2 - y * sizeH / (WarpHeight - 1), z + ZOffset))

        If doDrawCam Then
            Dim x0 As Double = (WarpWidth - CamSize.Width) / 2, y0 As Double = (WarpHeight - CamSize.Height) / 2
            Dim c() As Point3D = {toScene(x0, y0, 0), toScene(x0 + CamSize.Width, y0, 0), toScene(x0 + CamSize.Width, y0 + CamSize.Height, 0), toScene(x0, y0 + CamSize.Height, 0)}
            For k As Integer = 0 To 3
                CamWire.Points.Add(c(k))
                CamWire.Points.Add(c((k + 1) Mod 4))
            Next
        End If

        If Not CurrentMeshName.Contains("Mesh") Or Not MeshCol.Contains(CurrentMeshName) Then Exit Sub

        For i As Integer = 0 To NX
            For j As Integer = 0 To NY
                Dim p As Point3D = toScene(InP(i, j).x, InP(i, j).y, InP(i, j).z)
                InP(i, j).D3Dx = p.X : InP(i, j).D3Dy = p.Y : InP(i, j).D3Dz = p.Z
            Next
        Next
        For i As Integer = 0 To ResolutionX
            For j As Integer = 0 To ResolutionY
                Dim p As Point3D = toScene(OutP(i, j).x, OutP(i, j).y, OutP(i, j).z)
                OutP(i, j).D3Dx = p.X : OutP(i, j).D3Dy = p.Y : OutP(i, j).D3Dz = p.Z
            Next
        Next

        Dim s As Double = 0.05
        If dmode = drawmode.mesh Then
            For i As Integer = 0 To ResolutionX
                For j As Integer = 0 To ResolutionY
                    Dim p As New Point3D(OutP(i, j).D3Dx, OutP(i, j).D3Dy, OutP(i, j).D3Dz)
                    If ShowSwire And Not OutP(i, j).NotInUse Then
                        If i < ResolutionX Then Swire.Points.Add(p) : Swire.Points.Add(New Point3D(OutP(i + 1, j).D3Dx, OutP(i + 1, j).D3Dy, OutP(i + 1, j).D3Dz))
                        If j < ResolutionY Then Swire.Points.Add(p) : Swire.Points.Add(New Point3D(OutP(i, j + 1).D3Dx, OutP(i, j + 1).D3Dy, OutP(i, j + 1).D3Dz))
                    End If
                    If OutP(i, j).selected Then AddCross(SVertex, p, s)
                    If OutP(i, j).softSelected Then AddCross(SSoftwire, p, s)
                Next
            Next
        ElseIf dmode = drawmode.ffd And doDrawFFD And ShowFwire Then
            For i As Integer = 0 To NX
                For j As Integer = 0 To NY
                    Dim p As New Point3D(InP(i, j).D3Dx, InP(i, j).D3Dy, InP(i, j).D3Dz + 0.01)
                    If i < NX Then FFDwire.Points.Add(p) : FFDwire.Points.Add(New Point3D(InP(i + 1, j).D3Dx, InP(i + 1, j).D3Dy, InP(i + 1, j).D3Dz + 0.01))
                    If j < NY Then FFDwire.Points.Add(p) : FFDwire.Points.Add(New Point3D(InP(i, j + 1).D3Dx, InP(i, j + 1).D3Dy, InP(i, j + 1).D3Dz + 0.01))
                    If InP(i, j).selected Then AddCross(SVertex, p, s)
                    If InP(i, j).softSelected Then AddCross(FFDSoftwire, p, s)
                Next
            Next
        End If
    End Sub

    Private Shared Sub AddCross(ByVal lines As _3DTools.ScreenSpaceLines3D, ByVal p As Point3D, ByVal size As Double)
        lines.Points.Add(New Point3D(p.X - size, p.Y, p.Z)) : lines.Points.Add(New Point3D(p.X + size, p.Y, p.Z))
        lines.Points.Add(New Point3D(p.X, p.Y - size, p.Z)) : lines.Points.Add(New Point3D(p.X, p.Y + size, p.Z))
    End Sub

    ''' <summary>
    ''' Cylindrical texture mapping of the edited object, as sphericalMap does the spherical one: a
    ''' grid object takes its texture from its points' place on the output (u = x / WarpWidth,
    ''' v = y / WarpHeight, rows flipped); an imported object ("3d") is wrapped round the Y axis, u
    ''' from the angle (0 at -Z through +X), v from the height over its bounds (1 at the bottom).
    ''' </summary>
    Public Sub cylindricalMap()
        If CurrentMeshName.Contains("Mesh") = True Then
            For x As Integer = 0 To ResolutionX
                For y As Integer = 0 To ResolutionY
                    OutP(x, y).u = OutP(x, ResolutionY - y).x / WarpWidth
                    OutP(x, y).v = OutP(x, ResolutionY - y).y / WarpHeight
                    OutP(x, y).uoffset = 0
                    OutP(x, y).voffset = 0
                Next
            Next
        End If

        If CurrentMeshName.Contains("3d") = True Then
            Dim geo As MeshGeometry3D = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D
            Dim bounds As Rect3D = geo.Bounds
            For i As Integer = 0 To geo.Positions.Count - 1
                Dim p As Point3D = geo.Positions(i)
                Dim u As Double = (Math.Atan2(p.X, -p.Z) + Math.PI) / (2 * Math.PI)
                Dim v As Double = If(bounds.SizeY > 0, 1 - (p.Y - bounds.Y) / bounds.SizeY, 0)
                If i < geo.TextureCoordinates.Count Then
                    geo.TextureCoordinates(i) = New Windows.Point(u, v)
                Else
                    geo.TextureCoordinates.Add(New Windows.Point(u, v))
                End If
            Next
        End If
    End Sub

End Class
