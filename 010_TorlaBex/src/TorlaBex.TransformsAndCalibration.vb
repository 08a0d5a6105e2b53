' Holds the camera-calibration, mesh-transform and camera-list routines of the TorlaBex form. A
' transform is built from point correspondences or lens coefficients and applied to the mesh grids
' InP (indices 0..NX, 0..NY) and OutP (0..ResolutionX, 0..ResolutionY). OutP results are stored as
' xoffset/yoffset relative to each point's unchanged x/y. ExecuteRecalibration picks a pose solver
' by CalibrationMode, seeds a CameraDatas from the form's camera settings and copies the solved
' values back into the toolbox controls. Each mesh edit ends by raising changesmade, exitwithsave,
' meshdirty and doUpdateMorph and calling Invalidate, while CamCol keys camera items by name.
Imports BitmapProcessing
Imports Sellaza.Tools
Imports Emgu.Util
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Media.Media3D
Imports System.Math

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These nine public fields use the same names, in the same order, as the parameter lists of
    ''' InitDistortMap and DoLensDistortion. Inside those methods the parameters shadow these
    ''' fields, so the methods read only their arguments.
    ''' </summary>
    Public K1 As Double
    Public K2 As Double
    Public K3 As Double
    Public P1 As Double
    Public P2 As Double
    Public fx As Double
    Public fy As Double
    Public cx As Double
    Public cy As Double

#Region "recalibration"


#Region "load and save"

#End Region

#Region "Calibration Plugins"
    ''' <summary>
    ''' Fills two per-pixel lookup matrices, indexed (row y, column x), with the point RadialDistort
    ''' returns for each integer pixel. Both maps must have at least iheight rows and iwidth
    ''' columns.
    ''' </summary>
    Public Sub InitDistortMap(ByRef mapX As Matrix(Of Single), ByRef mapY As Matrix(Of Single), ByVal iwidth As Double, ByVal iheight As Double, ByVal K1 As Double, ByVal K2 As Double, ByVal K3 As Double, ByVal P1 As Double, ByVal P2 As Double, ByVal fx As Double, ByVal fy As Double, ByVal cx As Double, ByVal cy As Double)
        For y As Integer = 0 To iheight - 1
            For x As Integer = 0 To iwidth - 1
                ' An exception inside the try ends only the inner x loop, so the rest of that row
                ' keeps its earlier values and the next row still runs.
                Try
                    Dim Pt As Windows.Point = RadialDistort(x, y, K1, K2, K3, P1, P2, fx, fy, cx, cy)
                    mapX(y, x) = CSng(Pt.X)
                    mapY(y, x) = CSng(Pt.Y)
                Catch ex As Exception
                    Exit For
                End Try
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds the same map as the other overload, but as one flat array of interleaved x,y pairs in
    ''' row-major order. Pixel (x, y) lands at index 2*(y*iwidth + x). For example, with iwidth 640,
    ''' pixel (3, 1) is written to 1286 for X and 1287 for Y. The array needs at least
    ''' 2*iwidth*iheight entries.
    ''' </summary>
    Public Sub InitDistortMap(ByRef mapXY() As Single, ByVal iwidth As Double, ByVal iheight As Double, ByVal K1 As Double, ByVal K2 As Double, ByVal K3 As Double, ByVal P1 As Double, ByVal P2 As Double, ByVal fx As Double, ByVal fy As Double, ByVal cx As Double, ByVal cy As Double)
        ' counter starts at zero and moves on by two per pixel that completes.
        Dim counter As Integer
        For y As Integer = 0 To iheight - 1
            For x As Integer = 0 To iwidth - 1
                Try
                    Dim Pt As Windows.Point = RadialDistort(x, y, K1, K2, K3, P1, P2, fx, fy, cx, cy)
                    mapXY(counter) = CSng(Pt.X)
                    counter += 1
                    mapXY(counter) = CSng(Pt.Y)
                    counter += 1
                Catch ex As Exception
                    Exit For
                End Try
            Next
        Next
    End Sub

    ''' <summary>
    ''' Applies the affine transform mapping sourcePTS onto destinationPTS to every InP grid point
    ''' of the current mesh, changing x and y in place. OutP is not touched here.
    ''' </summary>
    Public Sub DoAffineTransFormationOfCurrentMesh(ByVal sourcePTS As PointF(), ByVal destinationPTS As PointF())
        Dim transmatrix As Matrix(Of Double) = CameraCalibration.GetAffineTransform(sourcePTS, destinationPTS)
        ' WPF matrices use row vectors, so the 2x3 OpenCV matrix is loaded transposed. Columns
        ' (0,0),(1,0) become M11,M12, columns (0,1),(1,1) become M21,M22, and the third column
        ' becomes the offsets.
        Dim m3Dmat3x3 As New Windows.Media.Matrix(transmatrix(0, 0), transmatrix(1, 0), transmatrix(0, 1), transmatrix(1, 1), transmatrix(0, 2), transmatrix(1, 2))

        Dim xpos As Integer
        Dim ypos As Integer
        Dim pt As Windows.Point
        ' Both bounds are inclusive, so (NX+1)*(NY+1) points are transformed.
        For xpos = 0 To NX
            For ypos = 0 To NY
                pt = Windows.Point.Multiply(New Windows.Point(InP(xpos, ypos).x, InP(xpos, ypos).y), m3Dmat3x3)
                InP(xpos, ypos).x = pt.X
                InP(xpos, ypos).y = pt.Y
            Next
        Next

        changesmade = True
        exitwithsave = True
        meshdirty = True
        Invalidate()
        doUpdateMorph = True
    End Sub

    ''' <summary>
    ''' Applies a full 3x3 perspective transform to the OutP grid of every mesh listed in the
    ''' toolbox mesh combo box. Each mesh is made current with SwitchObj in turn, and the mesh that
    ''' was current beforehand is restored at the end.
    ''' </summary>
    Public Sub DoPerspectiveTransformationOfAllMeshes(ByRef sourcepts As PointF(), ByRef targetpts As PointF())
        Dim transmatrix As Matrix(Of Double) = CameraCalibration.GetPerspectiveTransform(sourcepts, targetpts)

        Dim xpos As Integer
        Dim ypos As Integer
        Dim pt As Windows.Point
        Dim nwpt As Windows.Point
        ' The name is saved before the loop because SwitchObj changes CurrentMeshName, and the
        ' last line selects this mesh again.
        Dim previousMeshName As String = CurrentMeshName

        For Each meshname As String In toolbox.tscmbMeshlist.Items
            SwitchObj(meshname)
            For xpos = 0 To ResolutionX
                For ypos = 0 To ResolutionY
                    ' The current displayed position is base plus offset, and that sum is what
                    ' gets transformed.
                    pt = New Windows.Point(OutP(xpos, ypos).x + OutP(xpos, ypos).xoffset, OutP(xpos, ypos).y + OutP(xpos, ypos).yoffset)
                    nwpt = GetXYFrom3x3Matrix(pt, transmatrix)
                    ' Only the offsets are rewritten, so x and y stay as the base grid. Because
                    ' the new offset equals the new position minus the base, base plus offset
                    ' equals the transformed point.
                    OutP(xpos, ypos).xoffset = nwpt.X - OutP(xpos, ypos).x
                    OutP(xpos, ypos).yoffset = nwpt.Y - OutP(xpos, ypos).y
                Next
            Next
            Invalidate()
            changesmade = True
            ' Each mesh's warp is refreshed while it is still the current object, before the loop
            ' switches to the next one.
            UpdatePaint3DWarp()
        Next

        SwitchObj(previousMeshName)
        changesmade = True
        exitwithsave = True
        meshdirty = True
        Invalidate()
        doUpdateMorph = True


    End Sub

    ''' <summary>
    ''' Runs each OutP point of the current mesh through RadialDistort with the given coefficients
    ''' and stores the result as an offset from the base point, the same way the perspective method
    ''' does. lensXOffset and lensYOffset are not read.
    ''' </summary>
    Public Sub DoLensDistortion(ByVal k1 As Double, ByVal k2 As Double, ByVal k3 As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal fx As Double, ByVal fy As Double, ByVal cx As Double, ByVal cy As Double, ByVal lensXOffset As Double, ByVal lensYOffset As Double)
        Dim xpos As Integer
        Dim ypos As Integer
        Dim pt As Windows.Point
        Dim nwpt As Windows.Point

        For xpos = 0 To ResolutionX
            For ypos = 0 To ResolutionY
                pt = New Windows.Point(OutP(xpos, ypos).x + OutP(xpos, ypos).xoffset, OutP(xpos, ypos).y + OutP(xpos, ypos).yoffset)
                nwpt = RadialDistort(pt.X, pt.Y, k1, k2, k3, p1, p2, fx, fy, cx, cy)
                OutP(xpos, ypos).xoffset = nwpt.X - OutP(xpos, ypos).x
                OutP(xpos, ypos).yoffset = nwpt.Y - OutP(xpos, ypos).y
            Next
        Next
        Invalidate()

        changesmade = True
        UpdatePaint3DWarp()

        changesmade = True
        exitwithsave = True
        meshdirty = True
        Invalidate()
        doUpdateMorph = True
    End Sub

    ''' <summary>
    ''' Maps a point through a 3x3 homography. The point is treated as (X, Y, 1), multiplied by the
    ''' matrix, and the first two results are divided by the third. For example, a matrix with
    ''' identity upper rows and last row (0, 0, 2) maps (4, 6) to (2, 3). A third component of zero
    ''' makes the Double division give infinity or NaN.
    ''' </summary>
    Private Function GetXYFrom3x3Matrix(ByRef inPT As Windows.Point, ByRef inMX As Matrix(Of Double)) As Windows.Point
        'determine old Position
        Dim i_0 As Double = inMX.Data(0, 0) * inPT.X + inMX.Data(0, 1) * inPT.Y + inMX.Data(0, 2)
        Dim i_1 As Double = inMX.Data(1, 0) * inPT.X + inMX.Data(1, 1) * inPT.Y + inMX.Data(1, 2)
        Dim i_2 As Double = inMX.Data(2, 0) * inPT.X + inMX.Data(2, 1) * inPT.Y + inMX.Data(2, 2)
        'project w component down
        Dim oldX As Double = i_0 / i_2
        Dim oldY As Double = i_1 / i_2
        Return New Windows.Point(oldX, oldY)
    End Function

    ''' <summary>
    ''' Acts only when the current mesh name contains "Mesh". It solves a perspective matrix from
    ''' the point pairs, passes it to camera3DPoseFrom2DHomography, and then moves both the InP
    ''' points and the OutP displayed positions with it.
    ''' </summary>
    Public Sub DoHomographyTransformationOfCurrentMesh(ByVal sourcePTS As PointF(), ByVal destinationPTS As PointF())

        If CurrentMeshName.Contains("Mesh") Then


            Dim transmatrix As HomographyMatrix = CameraCalibration.GetPerspectiveTransform(sourcePTS, destinationPTS)
            ' A missing matrix (Nothing) leaves the mesh unchanged and shows a message instead.
            If transmatrix IsNot Nothing Then
                ' Loaded transposed, as in the affine method. Only the top two rows of the
                ' homography go into the 2D matrix, so Point.Multiply applies the linear part and
                ' the translation without a perspective divide.
                Dim m3Dmat3x3 As New Windows.Media.Matrix(transmatrix(0, 0), transmatrix(1, 0), transmatrix(0, 1), transmatrix(1, 1), transmatrix(0, 2), transmatrix(1, 2))
                camera3DPoseFrom2DHomography(m3Dmat3x3)
                Dim xpos As Integer
                Dim ypos As Integer
                Dim pt As Windows.Point
                For xpos = 0 To NX
                    For ypos = 0 To NY

                        pt = Windows.Point.Multiply(New Windows.Point(InP(xpos, ypos).x, InP(xpos, ypos).y), m3Dmat3x3)
                        InP(xpos, ypos).x = pt.X
                        InP(xpos, ypos).y = pt.Y
                    Next
                Next
                For xpos = 0 To ResolutionX
                    For ypos = 0 To ResolutionY

                        ' OutP is moved by base plus offset and written back as a new offset, so
                        ' its base grid stays where it was.
                        pt = Windows.Point.Multiply(New Windows.Point(OutP(xpos, ypos).x + OutP(xpos, ypos).xoffset, OutP(xpos, ypos).y + OutP(xpos, ypos).yoffset), m3Dmat3x3)
                        OutP(xpos, ypos).xoffset = pt.X - OutP(xpos, ypos).x
                        OutP(xpos, ypos).yoffset = pt.Y - OutP(xpos, ypos).y
                    Next
                Next
                changesmade = True
                exitwithsave = True
                meshdirty = True
                Invalidate()
                doUpdateMorph = True
            Else
                Ui.MsgBox.Show("Could not resolve transformation matrx")
            End If

        End If
    End Sub


#End Region


#Region "Recalibration Executions"


    ''' <summary>
    ''' Dispatches on the CalibrationMode string. Each branch seeds a CameraDatas with the current
    ''' lens offsets and FOV, runs its solver, and copies the results into the toolbox. A mode not
    ''' listed does nothing beyond clearing ReprojectionError.
    ''' </summary>
    Public Sub ExecuteRecalibration(Optional ByVal ShowWarnings As Boolean = True, Optional ByVal GenerateLensCorrection As Boolean = False)
        ReprojectionError = 0
        Select Case CalibrationMode
            Case "3d"
                Dim camdata As New CameraDatas
                camdata.CamOffsetX = Cam_Xoffset
                camdata.CamOffsetY = Cam_Yoffset
                camdata.CamFov = CamFov
                ' A failed POSIT run leaves the Select here, so no toolbox control is changed.
                If Not ExecutePosit(MarkerCol, camdata, WarpWidth, WarpHeight, ShowWarnings) Then Exit Select
                'substitute parameters
                Try
                    toolbox.numCamX.Value = CDec(camdata.CamX)
                    toolbox.numCamY.Value = CDec(camdata.CamY)
                    toolbox.numCamZ.Value = CDec(camdata.CamZ)
                    toolbox.numLookX.Value = CDec(camdata.CamLookX)
                    toolbox.numLookY.Value = CDec(camdata.CamLookY)
                    toolbox.numLookZ.Value = CDec(camdata.CamLookZ)
                    toolbox.numCamRoll.Value = CDec(camdata.CamRoll)
                    ' In this mode the lens shift controls are reset to zero rather than taken
                    ' from camdata.
                    toolbox.numLensX.Value = 0
                    toolbox.numLensY.Value = 0
                Catch ex As Exception

                End Try

            Case "3dPL"
                Dim camdata As New CameraDatas
                camdata.CamOffsetX = Cam_Xoffset
                camdata.CamOffsetY = Cam_Yoffset
                camdata.CamFov = CamFov
                DoCalibrateCam3DPoseAndLensCalculation(Cal3DPLMode.Camera, MarkerCol, camdata, WarpWidth, WarpHeight, ReprojectionError, ShowWarnings, GenerateLensCorrection)
                Try
                    toolbox.numCamX.Value = CDec(camdata.CamX)
                    toolbox.numCamY.Value = CDec(camdata.CamY)
                    toolbox.numCamZ.Value = CDec(camdata.CamZ)
                    toolbox.numLookX.Value = CDec(camdata.CamLookX)
                    toolbox.numLookY.Value = CDec(camdata.CamLookY)
                    toolbox.numLookZ.Value = CDec(camdata.CamLookZ)
                    toolbox.numCamRoll.Value = CDec(camdata.CamRoll)
                    ' When the FOV recall checkbox is checked, it is cleared while FOV and lens
                    ' shift are written and then checked again. The three values are set with it
                    ' unchecked, and it ends in the state it started in.
                    If toolbox.cbxFOVReCall.Checked = True Then
                        toolbox.cbxFOVReCall.Checked = False
                        toolbox.numCamFOV.Value = CDec(camdata.CamFov)
                        toolbox.numLensX.Value = CDec(camdata.CamOffsetX)
                        toolbox.numLensY.Value = CDec(camdata.CamOffsetY)
                        toolbox.cbxFOVReCall.Checked = True
                    Else
                        toolbox.numCamFOV.Value = CDec(camdata.CamFov)
                        toolbox.numLensX.Value = CDec(camdata.CamOffsetX)
                        toolbox.numLensY.Value = CDec(camdata.CamOffsetY)
                    End If
                Catch ex As Exception

                End Try
            ' Object mode copies back only FOV and lens shift, leaving the camera position,
            ' look-at and roll controls as they were.
            Case "3dPLO"
                Dim camdata As New CameraDatas
                camdata.CamOffsetX = Cam_Xoffset
                camdata.CamOffsetY = Cam_Yoffset
                camdata.CamFov = CamFov
                DoCalibrateCam3DPoseAndLensCalculation(Cal3DPLMode.Object, MarkerCol, camdata, WarpWidth, WarpHeight, ReprojectionError, ShowWarnings, GenerateLensCorrection)

                Try

                    If toolbox.cbxFOVReCall.Checked = True Then
                        toolbox.cbxFOVReCall.Checked = False
                        toolbox.numCamFOV.Value = CDec(camdata.CamFov)
                        toolbox.numLensX.Value = CDec(camdata.CamOffsetX)
                        toolbox.numLensY.Value = CDec(camdata.CamOffsetY)
                        toolbox.cbxFOVReCall.Checked = True
                    Else
                        toolbox.numCamFOV.Value = CDec(camdata.CamFov)
                        toolbox.numLensX.Value = CDec(camdata.CamOffsetX)
                        toolbox.numLensY.Value = CDec(camdata.CamOffsetY)
                    End If
                Catch ex As Exception

                End Try
            ' Lens mode writes nothing to the toolbox here. Its results come only through camdata,
            ' ReprojectionError and whatever the called routine does itself.
            Case "3dPLL"
                Dim camdata As New CameraDatas
                camdata.CamOffsetX = Cam_Xoffset
                camdata.CamOffsetY = Cam_Yoffset
                camdata.CamFov = CamFov
                DoCalibrateCam3DPoseAndLensCalculation(Cal3DPLMode.Lens, MarkerCol, camdata, WarpWidth, WarpHeight, ReprojectionError, ShowWarnings, GenerateLensCorrection)

            Case "2d"
                Dim camdata As New CameraDatas
                camdata.CamOffsetX = Cam_Xoffset
                camdata.CamOffsetY = Cam_Yoffset
                camdata.CamFov = CamFov
                DoCoPlanarCameraPoseEstimation(MarkerCol, camdata, WarpWidth, WarpHeight, ShowWarnings)
                Try
                    toolbox.numCamX.Value = CDec(camdata.CamX)
                    toolbox.numCamY.Value = CDec(camdata.CamY)
                    toolbox.numCamZ.Value = CDec(camdata.CamZ)
                    toolbox.numLookX.Value = CDec(camdata.CamLookX)
                    toolbox.numLookY.Value = CDec(camdata.CamLookY)
                    toolbox.numLookZ.Value = CDec(camdata.CamLookZ)
                    toolbox.numCamRoll.Value = CDec(camdata.CamRoll)
                Catch ex As Exception

                End Try
        End Select

    End Sub
    ''' <summary>
    ''' Estimates the camera pose with OpenCV POSIT from at least four markers. The 3D marker
    ''' centres serve as object points and their screen points as image points, and the result is
    ''' written into icamdata as position, a look-at point and roll in degrees. It returns False
    ''' with an optional warning when the input or the solve fails.
    ''' </summary>
    Public Function ExecutePosit(ByRef iMarkerCol As Collection, ByRef icamdata As CameraDatas, ByVal iwidth As Integer, ByVal iheight As Integer, Optional ByVal ShowWarnings As Boolean = True) As Boolean

        If iMarkerCol.Count > 3 Then
            Dim Objectpts(iMarkerCol.Count - 1, 2) As Single
            For x As Integer = 1 To iMarkerCol.Count
                ' Object points are taken relative to the first marker, so point 0 is always
                ' (0,0,0), as POSIT expects of its first point.
                Objectpts(x - 1, 0) = CSng(DirectCast(iMarkerCol.Item(x), MarkerItem).Center.X - 1 * DirectCast(iMarkerCol.Item(1), MarkerItem).Center.X)
                Objectpts(x - 1, 1) = CSng(DirectCast(iMarkerCol.Item(x), MarkerItem).Center.Y - 1 * DirectCast(iMarkerCol.Item(1), MarkerItem).Center.Y)
                ' Z is negated. The expression works out to -(Z of marker x - Z of marker 1).
                Objectpts(x - 1, 2) = CSng(-1 * DirectCast(iMarkerCol.Item(x), MarkerItem).Center.Z - 1 * -1 * DirectCast(iMarkerCol.Item(1), MarkerItem).Center.Z)
            Next
            Dim pointCount As Integer = Objectpts.GetLength(0)
            Dim Imagepts(iMarkerCol.Count - 1, 1) As Single
            For x As Integer = 1 To iMarkerCol.Count
                ' Screen points become centred image coordinates with the lens shift added. For
                ' example, with width 1600, CamOffsetX 1 and ScreenPoint.X 800, this gives 100 +
                ' 800 - 800 = 100.
                Imagepts(x - 1, 0) = CSng((icamdata.CamOffsetX) / 16 * iwidth + DirectCast(iMarkerCol.Item(x), MarkerItem).ScreenPoint.X - iwidth / 2)
                ' Y is flipped upward and centred, and the lens shift is scaled by aspect. For
                ' example, with width 1600, height 900, CamOffsetY 1 and ScreenPoint.Y 450, this
                ' gives 900 - 450 - 450 - (1/9)*900 = -100.
                Imagepts(x - 1, 1) = CSng((iheight - DirectCast(iMarkerCol.Item(x), MarkerItem).ScreenPoint.Y - iheight / 2 - ((icamdata.CamOffsetY) / ((16 * iheight) / iwidth)) * iheight))
            Next

            ' pointCount equals the marker count here, which is already above three.
            If pointCount <> 0 Then
                Dim termCriteria As New MCvTermCriteria(PositIterations, PositEPS)
                termCriteria.type = CvEnum.TERMCRIT.CV_TERMCRIT_ITER Or CvEnum.TERMCRIT.CV_TERMCRIT_EPS

                Dim rotations(8) As Single
                Dim translations(2) As Single
                Dim FL As Double
                Dim posInst As IntPtr = IntPtr.Zero

                Try
                    ' The focal length comes from the horizontal FOV and image width, in the same
                    ' pixel units as the image points.
                    FL = CalcFocalLength(icamdata.CamFov, iwidth, iheight)
                    posInst = CvInvoke.cvCreatePOSITObject(Objectpts, pointCount)
                    CvInvoke.cvPOSIT(posInst, Imagepts, FL, termCriteria, rotations, translations)
                Catch ex As Exception
                    If ShowWarnings Then Ui.MsgBox.Show("Please re-calibrate or choose different non co-planar Marker locations", "Bad 3D Pose")
                    Return False
                Finally
                    ' The native POSIT object is released on every path, including a failed solve,
                    ' once it has been created.
                    If posInst <> IntPtr.Zero Then CvInvoke.cvReleasePOSITObject(posInst)
                End Try

                ' Any rotation entry that is exactly zero is replaced with 1e-8 before the matrix
                ' is built.
                If rotations(0) = 0 Then rotations(0) = 0.00000001
                If rotations(8) = 0 Then rotations(8) = 0.00000001

                If rotations(1) = 0 Then rotations(1) = 0.00000001
                If rotations(2) = 0 Then rotations(2) = 0.00000001
                If rotations(3) = 0 Then rotations(3) = 0.00000001
                If rotations(4) = 0 Then rotations(4) = 0.00000001
                If rotations(5) = 0 Then rotations(5) = 0.00000001
                If rotations(6) = 0 Then rotations(6) = 0.00000001
                If rotations(7) = 0 Then rotations(7) = 0.00000001

                ' POSIT's row-major 3x3 rotation is loaded transposed into WPF's row-vector
                ' Matrix3D, with the translation in the offset row.
                Dim camTrans As New Windows.Media.Media3D.Matrix3D(rotations(0), rotations(3), rotations(6), 0, rotations(1), rotations(4), rotations(7), 0, rotations(2), rotations(5), rotations(8), 0, translations(0), translations(1), translations(2), 1)

                'calculate roll!
                Dim roll As Double = (Atan2(camTrans.M22, camTrans.M21) - PI / 2)
                roll = roll * 180 / PI

                If camTrans.HasInverse Then
                    ' Inverting the object-to-camera transform gives camera-to-object, so the
                    ' origin maps to the camera position.
                    camTrans.Invert()
                Else
                    Return False
                End If

                ' Objectpts(0) is the origin, so this yields the inverse translation, and adding
                ' marker 1's centre (Z negated) moves it back to scene coordinates.
                Dim vCampos As Windows.Media.Media3D.Point3D = Point3D.Multiply(New Point3D(Objectpts(0, 0), Objectpts(0, 1), Objectpts(0, 2)), camTrans)
                vCampos = vCampos + New Vector3D(DirectCast(iMarkerCol.Item(1), MarkerItem).Center.X, DirectCast(iMarkerCol.Item(1), MarkerItem).Center.Y, -1 * DirectCast(iMarkerCol.Item(1), MarkerItem).Center.Z)

                ' Vector3D.Multiply ignores translation. The camera's local +Z direction is
                ' rotated into the scene, scaled to 25 units and placed in front of the camera as
                ' the look-at point.
                Dim vLookPos As Vector3D = Vector3D.Multiply(New Vector3D(0, 0, 1), camTrans) * 25 + vCampos

                Try
                    icamdata.CamX = vCampos.X
                    icamdata.CamY = vCampos.Y
                    icamdata.CamZ = vCampos.Z
                    icamdata.CamLookX = vLookPos.X
                    icamdata.CamLookY = vLookPos.Y
                    icamdata.CamLookZ = vLookPos.Z
                    icamdata.CamRoll = roll

                Catch ex As Exception
                    If ShowWarnings Then Ui.MsgBox.Show("Please re-calibrate or choose different non co-planar Marker locations", "Bad 3D Pose")
                    Return False
                End Try
            Else
                Return False
            End If
        Else
            If ShowWarnings Then Ui.MsgBox.Show("A minimum of 4 markers is required for processing.", "Markers could not be processed")
            ' Too few markers also unchecks the toolbox calibration-mode box.
            toolbox.cbxCalibrationMode.Checked = False
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns the pinhole focal length in pixels as half the film width divided by the tangent of
    ''' half the horizontal FOV. For example, width 1600 at 90 degrees gives 800/tan(45°) = 800.
    ''' film_height is not used.
    ''' </summary>
    Public Function CalcFocalLength(ByVal hFov As Double, ByVal film_width As Double, ByVal film_height As Double) As Double
        Dim fovval As Double = film_width / 2 / Tan(CalcRadians(hFov / 2))

        Return fovval
    End Function


    ''' <summary>
    ''' Inverse of CalcFocalLength. Atan of half the width over FL gives the half-angle, which is
    ''' converted with CalcDegrees and doubled. For example, width 1600 and FL 800 give twice
    ''' Atan(1).
    ''' </summary>
    Public Function GetFOVFromFocalLength(ByVal FL As Double, ByVal film_width As Double) As Double
        Dim rad As Double = Atan(film_width * 0.5 / FL)
        Dim fov As Double = CalcDegrees(rad) * 2
        Return fov
    End Function


    ''' <summary>
    ''' Wraps cvProjectPoints2 over managed arrays. Both point arrays are pinned and described by
    ''' CvMat headers (N×3 and N×2, 32-bit float), so OpenCV writes the projected points straight
    ''' into imagePoints.
    ''' </summary>
    Public Function ProjectPoints2(ByVal objectPoints As MCvPoint3D32f(), ByVal extrin As ExtrinsicCameraParameters, ByVal intrin As IntrinsicCameraParameters, ByVal ParamArray mats As Matrix(Of Single)()) As PointF()
        Dim imagePoints As PointF() = New PointF(objectPoints.Length - 1) {}

        ' Calculating pointers to structures and pinning structures
        Dim ptr_vect As IntPtr = Marshal.AllocHGlobal(StructSize.MCvMat)
        ' The two headers live in unmanaged memory of MCvMat size and are freed after the call.
        Dim ptr_mat As IntPtr = Marshal.AllocHGlobal(StructSize.MCvMat)
        Dim hdl1 As GCHandle = GCHandle.Alloc(objectPoints, GCHandleType.Pinned)
        Dim hdl2 As GCHandle = GCHandle.Alloc(imagePoints, GCHandleType.Pinned)
        CvInvoke.cvInitMatHeader(ptr_vect, objectPoints.Length, 3, CvEnum.MAT_DEPTH.CV_32F, hdl1.AddrOfPinnedObject, 0)
        CvInvoke.cvInitMatHeader(ptr_mat, imagePoints.Length, 2, CvEnum.MAT_DEPTH.CV_32F, hdl2.AddrOfPinnedObject, 0)
        ' Calculating parameters to be passed to cvProjectPoints2

        Dim qty_mats As Integer = If(mats Is Nothing, 0, mats.Length)
        ' Up to five optional matrices fill OpenCV's Jacobian outputs in order. Absent ones are
        ' passed as null pointers, and a sixth or later matrix is ignored.
        Dim matptr1 As IntPtr = If(qty_mats > 0, mats(0).Ptr, IntPtr.Zero)
        Dim matptr2 As IntPtr = If(qty_mats > 1, mats(1).Ptr, IntPtr.Zero)
        Dim matptr3 As IntPtr = If(qty_mats > 2, mats(2).Ptr, IntPtr.Zero)
        Dim matptr4 As IntPtr = If(qty_mats > 3, mats(3).Ptr, IntPtr.Zero)
        Dim matptr5 As IntPtr = If(qty_mats > 4, mats(4).Ptr, IntPtr.Zero)
        ' projecting points
        CvInvoke.cvProjectPoints2(ptr_vect, extrin.RotationVector.Ptr, extrin.TranslationVector.Ptr, intrin.IntrinsicMatrix.Ptr, intrin.DistortionCoeffs.Ptr, ptr_mat, matptr1, matptr2, matptr3, matptr4, matptr5, 1)

        ' free resources
        hdl1.Free()
        ' The handles are freed only after the native call returns, since OpenCV writes through
        ' the pinned addresses.
        hdl2.Free()
        Marshal.FreeHGlobal(ptr_vect)
        Marshal.FreeHGlobal(ptr_mat)

        Return imagePoints

    End Function

#End Region

#End Region




    ''' <summary>
    ''' Empties CamCol and adds a single default camera under the key "Global Camera", which also
    ''' becomes the current camera name.
    ''' </summary>
    Public Sub InitCamList()
        CamCol.Clear()
        CurrentCamName = "Global Camera"
        Dim newcam As New CamItem
        newcam.Name = "Global Camera"
        newcam.XPos = 0
        newcam.YPos = 0
        newcam.ZPos = -25
        newcam.LookAtXPos = 0
        newcam.LookAtYPos = 0
        newcam.LookAtZPos = 0
        newcam.LensShiftX = 0
        newcam.LensShiftY = 0
        newcam.Near = 5
        newcam.Far = 50000
        newcam.FOV = 35.489
        newcam.Lens = 1.563
        newcam.Roll = 0
        newcam.Aspect = 1
        newcam.PBCamSite = 1
        newcam.PBCamDevice = 1
        CamCol.Add(newcam, CurrentCamName)
        changesmade = True
    End Sub

    ''' <summary>
    ''' Adds a camera under the given name unless that key already exists, in which case nothing
    ''' changes and changesmade is not set.
    ''' </summary>
    Public Sub AddCamListItem(ByVal name As String, Optional ByVal xpos As Double = 0, Optional ByVal ypos As Double = 0, Optional ByVal zpos As Double = -25, Optional ByVal lookxpos As Double = 0, Optional ByVal lookypos As Double = 0, Optional ByVal lookzpos As Double = 0, Optional ByVal lensX As Double = 0, Optional ByVal lensY As Double = 0, Optional ByVal [Near] As Double = 5, Optional ByVal [Far] As Double = 50000, Optional ByVal [FOV] As Double = 35.489, Optional ByVal [Roll] As Double = 0, Optional ByVal [Aspect] As Double = 1)
        If Not CamCol.Contains(name) Then
            Dim newcam As New CamItem
            newcam.Name = name
            newcam.XPos = xpos
            newcam.YPos = ypos
            newcam.ZPos = zpos
            newcam.LookAtXPos = lookxpos
            newcam.LookAtYPos = lookypos
            newcam.LookAtZPos = lookzpos
            newcam.LensShiftX = lensX
            newcam.LensShiftY = lensY
            newcam.Near = [Near]
            newcam.Far = [Far]
            ' FOV is clamped before the lens value is derived from it. For example, 200 becomes
            ' 179 and -5 becomes 1, while 180 and 0 pass unchanged.
            If [FOV] > 180 Then [FOV] = 179
            If [FOV] < 0 Then [FOV] = 1
            newcam.FOV = [FOV]
            newcam.Lens = toolbox.FOVToLens([FOV])
            newcam.Roll = [Roll]
            newcam.Aspect = [Aspect]
            newcam.PBCamSite = 1
            newcam.PBCamDevice = 1
            CamCol.Add(newcam, name)
            changesmade = True
        End If
    End Sub

    ''' <summary>
    ''' Copies every toolbox camera control, including the light site and device numbers, into the
    ''' named camera. A name not in CamCol is ignored.
    ''' </summary>
    Public Sub UpdateCurrentCamItem(ByVal name As String)
        If CamCol.Contains(name) Then
            Dim cam As CamItem = DirectCast(CamCol(name), CamItem)
            cam.XPos = CDbl(toolbox.numCamX.Value)
            cam.YPos = CDbl(toolbox.numCamY.Value)
            cam.ZPos = CDbl(toolbox.numCamZ.Value)
            cam.LookAtXPos = CDbl(toolbox.numLookX.Value)
            cam.LookAtYPos = CDbl(toolbox.numLookY.Value)
            cam.LookAtZPos = CDbl(toolbox.numLookZ.Value)
            cam.LensShiftX = CDbl(toolbox.numLensX.Value)
            cam.LensShiftY = CDbl(toolbox.numLensY.Value)
            cam.Near = CDbl(toolbox.numCamNear.Value)
            cam.Far = CDbl(toolbox.numCamFar.Value)
            cam.FOV = CDbl(toolbox.numCamFOV.Value)
            cam.Lens = CDbl(toolbox.numLens.Value)
            cam.Roll = CDbl(toolbox.numCamRoll.Value)
            cam.Aspect = CDbl(toolbox.numCamAspect.Value)

            cam.PBCamSite = CInt(toolbox.numPBCamSite.Value)
            cam.PBCamDevice = CInt(toolbox.numPBCamDevice.Value)
            cam.PBLightSite = CInt(toolbox.numPBLightSite.Value)
            cam.PBLightDevice = CInt(toolbox.numPBLightDevice.Value)

            changesmade = True
        End If
    End Sub

End Class
