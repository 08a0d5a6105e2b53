' Calibrates a virtual camera against markers picked on screen and bends the current mesh to
' match. Marker screen points and their 3D centers go into OpenCV through Emgu. The coplanar path
' solves only the pose with a fixed focal length. The full path also solves focal length,
' principal point and lens distortion, can remap a viewport capture into bmpLens, and then either
' poses the camera or moves the markers and the current mesh into camera space. The pose paths
' turn rotation and translation into a camera position, a look-at point 25 units along the optical
' axis and a roll angle in CameraDatas, while the warp helpers map pixels onto a plane 16 units
' wide and push mesh vertices through perspective matrices.
Imports System.Math
Imports System.Runtime.InteropServices
Imports ds = Microsoft.VisualBasic.ControlChars
Imports VB = Microsoft.VisualBasic
Imports Sellaza.Tools.UI
Imports System.Windows.Media.Media3D
Imports System.Windows 'For Point
Imports BitmapArgSend

Imports System.Windows.Media

Imports Elvozo.PowerToys.Controls

Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum
Imports Emgu.CV.UI


Partial Public Class TorlaBex
  Inherits System.Windows.Forms.Form


#Region "CAM3D"

  ''' <summary>
  ''' bmpVP3d receives the viewport capture that lens correction remaps. bmpLens holds the remapped
  ''' image and is replaced each time correction is generated, with the old bitmap disposed.
  ''' </summary>
  Public bmpVP3d As Bitmap, bmpLens As Bitmap

#End Region
#Region "Camera Warper"

  ''' <summary>
  ''' Principal point minus image center, in pixels, as set by the full calibration. The Y value is
  ''' in image rows, so a positive value means below center.
  ''' </summary>
  Public LensXOffset As Double
  Public LensYOffset As Double

#End Region

#Region "Warp mesh Create"

  ''' <summary>
  ''' Plane height and units per pixel. Every ConvertScreenPTto3D call overwrites them, and they
  ''' serve only as working values.
  ''' </summary>
  Private targetSizeH As Double
  Private gfactorw As Double
  Private gfactorH As Double

#End Region


  Private Sub FindCameraPositionFromHomography()
    For i As Double = 0 To 10000 Step 0.001
      RecalculateViewMatrix()
      RecalculateProjectionMatrix()
    Next

  End Sub

  ''' <summary>
  ''' Builds a rotation-only pose from a 2D homography. Its first two columns, normalized, become
  ''' the first two axes, and their cross product becomes the third; translation stays at zero. The
  ''' axes are not orthogonalized, so the result is a true rotation only when the two homography
  ''' columns are already perpendicular.
  ''' </summary>
  Private Function camera3DPoseFrom2DHomography(ByRef hm As System.Windows.Media.Matrix) As Media3D.Matrix3D

    Dim i As Media3D.Vector3D = New Media3D.Vector3D(hm.M11, hm.M21, hm.OffsetX)
    i.Normalize()
    Dim j As Media3D.Vector3D = New Media3D.Vector3D(hm.M12, hm.M22, hm.OffsetY)
    j.Normalize()
    Dim ivector As Media3D.Vector3D = New Media3D.Vector3D(hm.M11, hm.M21, hm.OffsetX)
    Dim jvector As Media3D.Vector3D = New Media3D.Vector3D(hm.M12, hm.M22, hm.OffsetY)
    Dim kvector As New Media3D.Vector3D
    kvector = Media3D.Vector3D.CrossProduct(ivector, jvector)
    kvector.Normalize()

    Dim pose As New Media3D.Matrix3D
    pose.M11 = i.X : pose.M12 = j.X : pose.M13 = kvector.X : pose.M14 = 0
    pose.M21 = i.Y : pose.M22 = j.Y : pose.M23 = kvector.Y : pose.M24 = 0
    pose.M31 = i.Z : pose.M32 = j.Z : pose.M33 = kvector.Z : pose.M34 = 0
    pose.OffsetX = 0 : pose.OffsetY = 0 : pose.OffsetZ = 0 : pose.M44 = 1

    Return pose

  End Function

  ''' <summary>
  ''' Maps a pixel onto a plane 16 units wide, centered at the origin with Y pointing up, whose
  ''' height keeps the warp aspect ratio. Pixel 0 lands at X = -8 and pixel WarpWidth - 1 at X = +8,
  ''' while row 0 lands at Y = +targetSizeH/2 and rows below it go negative.
  ''' </summary>
  Public Function ConvertScreenPTto3D(ByVal ix As Double, ByVal iy As Double) As System.Drawing.PointF

    Dim x, y As Double

    targetSizeW = 16
    targetSizeH = (WarpHeight / WarpWidth) * targetSizeW

    gfactorw = targetSizeW / (WarpWidth - 1)
    gfactorH = targetSizeH / (WarpHeight - 1)
    x = -targetSizeW / 2 + ix * gfactorw
    y = targetSizeH / 2 - iy * gfactorH

    Return New System.Drawing.PointF(x, y)
  End Function

  ''' <summary>
  ''' Fits a homography from four fixed pixel pairs and applies it to each vertex of the current
  ''' mesh. Both point sets are converted to plane units first, so the fit works at the plane's
  ''' scale. Only X and Y are mapped and Z is kept. Nothing happens unless the current mesh name
  ''' contains "3d", a case-sensitive test.
  ''' </summary>
  Public Sub DistortPlane(ByVal factor As Double)

    Dim psrc(3) As System.Drawing.PointF
    psrc(0).X = 847 : psrc(0).Y = 264
    psrc(1).X = 1074 : psrc(1).Y = 262
    psrc(2).X = 867 : psrc(2).Y = 604
    psrc(3).X = 1054 : psrc(3).Y = 607


    Dim pdst(3) As System.Drawing.PointF
    pdst(0).X = 960 : pdst(0).Y = 291
    pdst(1).X = 1113 : pdst(1).Y = 202
    pdst(2).X = 960 : pdst(2).Y = 634
    pdst(3).X = 1089 : pdst(3).Y = 541

    For i As Integer = 0 To 3
      psrc(i) = ConvertScreenPTto3D(psrc(i).X, psrc(i).Y)
      pdst(i) = ConvertScreenPTto3D(pdst(i).X, pdst(i).Y)
    Next


    Dim hg As Emgu.CV.HomographyMatrix
    hg = Emgu.CV.CameraCalibration.GetPerspectiveTransform(psrc, pdst)

    Dim p3d As Media3D.Point3D
    Dim px, py, pz As Double


    p3d = New Media3D.Point3D
    If CurrentMeshName.Contains("3d") = True Then

      For j As Integer = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

        px = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).X
        py = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).Y
        pz = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).Z

        p3d = New Media3D.Point3D(px, py, 1)

        ' Row-major 3x3 homography times (x, y, 1); dividing by pz below completes the perspective
        ' mapping. A vertex whose pz is zero gets infinite or NaN coordinates, because Double
        ' division does not throw.
        px = (p3d.X * hg.ManagedArray(0, 0) + p3d.Y * hg.ManagedArray(0, 1) + hg.ManagedArray(0, 2))
        py = (p3d.X * hg.ManagedArray(1, 0) + p3d.Y * hg.ManagedArray(1, 1) + hg.ManagedArray(1, 2))
        pz = (p3d.X * hg.ManagedArray(2, 0) + p3d.Y * hg.ManagedArray(2, 1) + hg.ManagedArray(2, 2))

        px = px / pz
        py = py / pz

        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j) = New Point3D(px, py, CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).Z)
      Next


    End If


  End Sub

  ''' <summary>
  ''' Warps the current mesh by the perspective matrix that sends the unit square onto the four
  ''' fixed corners. Each vertex is shifted by +0.5 in X and Y first, so a mesh spanning -0.5..0.5
  ''' fills the unit square: (-0.5,-0.5) lands on (-1,-1), (0.5,-0.5) on (1.5,-2.5) and (0.5,0.5) on
  ''' (2,2). Matrix3D.Transform divides by W, so Z is scaled along with X and Y.
  ''' </summary>
  Public Sub DistortMesh()

    Dim psrc(3) As Media3D.Point3D

    psrc(0) = New Point3D(-1, -1, 0)
    psrc(1) = New Point3D(-1, 1, 0)
    psrc(2) = New Point3D(1.5, -2.5, 0)
    psrc(3) = New Point3D(2, 2, 0)


    Dim hg As Media3D.Matrix3D
    hg = CalculateNonAffineTransform(psrc)

    Dim p3d As Media3D.Point3D, p3dn As Media3D.Point3D
    p3d = New Media3D.Point3D
    p3dn = New Media3D.Point3D
    Dim px, py, pz As Double


    If CurrentMeshName.Contains("3d") = True Then

      For j As Integer = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

        px = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).X
        py = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).Y
        pz = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).Z

        p3d = New Media3D.Point3D(px + 0.5, py + 0.5, pz)

        p3dn = hg.Transform(p3d)
        px = p3dn.X : py = p3dn.Y : pz = p3dn.Z



        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j) = New Point3D(px, py, pz)
      Next


    End If


  End Sub


  'Skew the image
  Public Function CalculateNonAffineTransform(ByVal points() As Media3D.Point3D) As System.Windows.Media.Media3D.Matrix3D

    ' First we calculate the transform, AKA a backwards transform
    Dim singularTransform As System.Windows.Media.Media3D.Matrix3D = New System.Windows.Media.Media3D.Matrix3D
    ' Affine part in WPF row-vector form: (0,0) goes to points(0), (1,0) to points(2) and (0,1) to
    ' points(1). points(3) is reached only through the homogeneous terms built below.
    singularTransform.M11 = points(2).X - points(0).X ' b -a
    singularTransform.M12 = points(2).Y - points(0).Y ' e - d
    singularTransform.M21 = points(1).X - points(0).X ' c - a
    singularTransform.M22 = points(1).Y - points(0).Y ' f - d
    singularTransform.OffsetX = points(0).X
    singularTransform.OffsetY = points(0).Y

    ' Now we find the derived terms g and h;
    Dim singularDeterminant As Double = singularTransform.M11 * singularTransform.M22 - singularTransform.M12 * singularTransform.M21
    ' g and h locate points(3) in the affine frame. With the DistortMesh corners, M11 = 2.5, M12 =
    ' -1.5, M21 = 0, M22 = 2 and offset (-1,-1) give a determinant of 5, g = 1.2 and h = 2.4.
    ' Collinear points(0), points(1) and points(2) give a zero determinant and non-finite terms.
    Dim g As Double = (singularTransform.M22 * points(3).X - singularTransform.M21 * points(3).Y + singularTransform.M21 * singularTransform.OffsetY - singularTransform.M22 * singularTransform.OffsetX) / singularDeterminant
    Dim h As Double = (singularTransform.M11 * points(3).Y - singularTransform.M12 * points(3).X + singularTransform.M12 * singularTransform.OffsetX - singularTransform.M11 * singularTransform.OffsetY) / singularDeterminant

    ' Now we determine the homogenous portion of the skew transformation
    ' Matrix multiply the affine matrix by this matrix to get the final product.
    Dim homogeneous As System.Windows.Media.Media3D.Matrix3D = New System.Windows.Media.Media3D.Matrix3D
    ' Continuing the example, g + h - 1 = 2.6, so M11 ≈ 0.4615 and M22 ≈ 0.9231. The point (1,1)
    ' then gets W ≈ 0.3846, and after the affine step and the divide it lands on (2,2). When g + h
    ' equals 1, these divide by zero.
    homogeneous.M11 = (g) / (g + h - 1)
    homogeneous.M22 = (h) / (g + h - 1)
    homogeneous.M14 = homogeneous.M11 - 1
    homogeneous.M24 = homogeneous.M22 - 1

    ' Order matters for row vectors: the homogeneous matrix acts first, then the affine one.
    Return (homogeneous * singularTransform)

  End Function
  'this function nwill call the Cv calibratiob functions to get the proper Camera definition
  Public Function DoCoPlanarCameraPoseEstimation(ByRef iMarkerCol As VB.Collection, ByRef icamdata As CameraDatas, iwidth As Integer, iheight As Integer, Optional ShowWarnings As Boolean = True) As Boolean


    ' Solves only the extrinsic pose, with a fixed focal length and a shifted principal point,
    ' then converts it into CameraDatas. It returns False, with an optional message, for fewer
    ' than four markers or a rotation without inverse. Only the count is checked; coplanarity is
    ' not.
    If iMarkerCol.Count < 4 Then
      If ShowWarnings Then
        MsgBox.Show("A minimum of 4 co-planar markers are required for 2D calibration")
      End If

      Return False
    End If

    Dim MarkerPtList As New ArrayList
    Dim MarkerCoordList3D As New ArrayList

    For Each mi As MarkerItem In iMarkerCol
      MarkerPtList.Add(New PointF(mi.ScreenPoint.X, mi.ScreenPoint.Y))
      MarkerCoordList3D.Add(New MCvPoint3D32f(mi.Center.X, mi.Center.Y, mi.Center.Z))

    Next

    ' Calibration calls take one array per view, and the single view sits at index 0. Image points
    ' and marker centers are added in the same order, so they pair up by index.
    Dim MarkerPtArray(0)() As PointF
    MarkerPtArray(0) = MarkerPtList.ToArray(GetType(PointF))

    Dim MarkerCoordArray3D(0)() As MCvPoint3D32f
    MarkerCoordArray3D(0) = MarkerCoordList3D.ToArray(GetType(MCvPoint3D32f))


    ' Create an intrinsic camera parameters matrix with the focal length
    Dim intrinsicParam As IntrinsicCameraParameters = New IntrinsicCameraParameters(4)
    ' The same focal length is used on both axes, so pixels are taken as square. The distortion
    ' vector sized by the constructor argument is not written here.
    intrinsicParam.IntrinsicMatrix(0, 0) = CalcFocalLength(icamdata.CamFov, iwidth, iheight)
    intrinsicParam.IntrinsicMatrix(1, 1) = CalcFocalLength(icamdata.CamFov, iwidth, iheight)
    ' Offsets are measured in a plane 16 units wide. At width 1920, CamOffsetX = 1 moves cx by 120
    ' px, to 840. The Y term divides by the plane height 16*h/w, so it uses the same 120 px per
    ' unit: cy = 420 at 1080 high. The caller passes Cam_Xoffset, which holds the X lens shift
    ' negated, so cx lands on the side the full calibration measured, as in ExecutePosit.
    intrinsicParam.IntrinsicMatrix(0, 2) = iwidth / 2 - icamdata.CamOffsetX / 16 * iwidth
    intrinsicParam.IntrinsicMatrix(1, 2) = iheight / 2 - icamdata.CamOffsetY / (16 * iheight / iwidth) * iheight
    intrinsicParam.IntrinsicMatrix(2, 2) = 1

    Dim eparams(0) As ExtrinsicCameraParameters


    ' Pose for the one view from the 3D-to-2D pairs. The result holds the rotation and translation
    ' that take marker coordinates into camera coordinates.
    eparams(0) = CameraCalibration.FindExtrinsicCameraParams2(MarkerCoordArray3D(0), MarkerPtArray(0), intrinsicParam)

    Dim r11 As Double = eparams(0).ExtrinsicMatrix(0, 0)
    Dim r21 As Double = eparams(0).ExtrinsicMatrix(1, 0)
    Dim r31 As Double = eparams(0).ExtrinsicMatrix(2, 0)
    Dim r12 As Double = eparams(0).ExtrinsicMatrix(0, 1)
    Dim r22 As Double = eparams(0).ExtrinsicMatrix(1, 1)
    Dim r32 As Double = eparams(0).ExtrinsicMatrix(2, 1)
    Dim r13 As Double = eparams(0).ExtrinsicMatrix(0, 2)
    Dim r23 As Double = eparams(0).ExtrinsicMatrix(1, 2)
    Dim r33 As Double = eparams(0).ExtrinsicMatrix(2, 2)
    Dim Tx As Double = eparams(0).ExtrinsicMatrix(0, 3)
    Dim Ty As Double = eparams(0).ExtrinsicMatrix(1, 3)
    Dim tz As Double = eparams(0).ExtrinsicMatrix(2, 3)

    ' The rotation is copied transposed into WPF's row-vector layout, so Point3D.Multiply(p,
    ' camMatrix) yields R·p; after inversion it yields R^T·p.
    Dim camMatrix As New Media3D.Matrix3D(r11, r21, r31, 0, r12, r22, r32, 0, r13, r23, r33, 0, 0, 0, 0, 1)
    Dim tMatrix As Media3D.Matrix3D = New Media3D.Matrix3D(1, 0, 0, Tx, 0, 1, 0, Ty, 0, 0, 1, tz, 0, 0, 0, 1)


    Dim Cam3dPos As New Media3D.Point3D(Tx, Ty, tz)

    'roll is to be computed over 3 steps.
    'calibration Matrix use a flip Y axis (different coordinates for 2D y 3D spaces)
    'twice flip comes back to same state but first one messes instead 1 flip is a mirror and this is bad.
    'first step.


    Dim rollAngle As Double = Math.Atan2(camMatrix.M22, camMatrix.M21) - Math.PI / 2
    ' Here M21 and M22 are r12 and r22, the world Y axis seen in camera coordinates. An identity
    ' rotation gives atan2(1, 0) - pi/2 = 0, then 0 + 180 = 180, negated to -180, so an unrotated
    ' pose reports a roll of -180.
    rollAngle = rollAngle * 180.0 / Math.PI
    rollAngle += 180
    rollAngle *= -1


    ' An orthonormal rotation always has an inverse, so this branch catches only degenerate solver
    ' output.
    If camMatrix.HasInverse Then
      camMatrix.Invert()
    Else

      If ShowWarnings Then
        MsgBox.Show("2D Calibration Estimation Failed.")
      End If

      Return False
    End If

    ' Camera center in world coordinates, -R^T·t. For example, identity rotation with t = (0, 0,
    ' 10) gives ct = (0, 0, -10), which is stored as CamZ = 10 after the Z flip.
    Dim ct As Media3D.Point3D = Media3D.Point3D.Multiply(Cam3dPos, camMatrix)

    ct = New Media3D.Point3D(-ct.X, -ct.Y, -ct.Z)
    ' Look-at point 25 units from the center along the camera's +Z axis, mapped into world space.
    ' In the example above it is (0, 0, 15), stored as CamLookZ = -15, with Z negated like the
    ' position.
    Dim cam3dPosLook As Media3D.vector3D = Media3D.vector3D.Multiply(New Media3D.vector3D(0, 0, 1), camMatrix) * 25.0 + ct
    icamdata.CamX = ct.X
    icamdata.CamY = ct.Y
    icamdata.CamZ = ct.Z * -1

    icamdata.CamLookX = cam3dPosLook.X
    icamdata.CamLookY = cam3dPosLook.Y
    icamdata.CamLookZ = cam3dPosLook.Z * -1
    icamdata.CamRoll = rollAngle

    Return True

  End Function

  ''' <summary>
  ''' Runs full OpenCV calibration on one view to refine focal length, principal point and
  ''' distortion coefficients, and returns the reprojection error through ReprojectionError. It
  ''' stores field of view and lens shift in icamdata and the coefficients in K1, K2, K3, P1 and P2.
  ''' It can optionally build a remapped viewport image, then hands the extrinsics to the pose step
  ''' that CalMode selects. Fewer than four markers returns False before anything is changed.
  ''' </summary>
  Public Function DoCalibrateCam3DPoseAndLensCalculation(ByVal CalMode As Cal3DPLMode, ByRef iMarkerCol As VB.Collection, ByRef icamdata As CameraDatas, iwidth As Integer, iheight As Integer, ByRef ReprojectionError As Double, Optional ShowWarnings As Boolean = True, Optional GenerateLensCorrection As Boolean = False) As Boolean


    If iMarkerCol.Count < 4 Then
      If ShowWarnings Then
        MsgBox.Show("A minimum of 4 non co-planar markers are required for 3D Pose & Lens calibration")
      End If

      Return False
    End If

    Dim MarkerPtList As New ArrayList
    Dim MarkerCoordList3D As New ArrayList

    For Each mi As MarkerItem In iMarkerCol
      MarkerPtList.Add(New PointF(mi.ScreenPoint.X, mi.ScreenPoint.Y))
      MarkerCoordList3D.Add(New MCvPoint3D32f(mi.Center.X, mi.Center.Y, mi.Center.Z))

    Next

    Dim MarkerPtArray(0)() As PointF
    MarkerPtArray(0) = MarkerPtList.ToArray(GetType(PointF))

    Dim MarkerCoordArray3D(0)() As MCvPoint3D32f
    MarkerCoordArray3D(0) = MarkerCoordList3D.ToArray(GetType(MCvPoint3D32f))


    ' Create an intrinsic camera parameters matrix with the focal length
    Dim intrinsicParam As IntrinsicCameraParameters = New IntrinsicCameraParameters()
    Dim focalLength As Double
    focalLength = CalcFocalLength(icamdata.CamFov, iwidth, iheight)
    intrinsicParam.IntrinsicMatrix(0, 0) = focalLength
    intrinsicParam.IntrinsicMatrix(1, 1) = focalLength

    ' Starting guesses with a centered principal point; FlagMode decides how CalibrateCamera
    ' treats them.
    intrinsicParam.IntrinsicMatrix(0, 2) = iwidth / 2
    intrinsicParam.IntrinsicMatrix(1, 2) = iheight / 2
    intrinsicParam.IntrinsicMatrix(2, 2) = 1.0

    Dim eparams(0) As ExtrinsicCameraParameters


    ' Fills intrinsicParam in place and returns per-view extrinsics in eparams. The return value
    ' is the reprojection error in pixels.
    ReprojectionError = CameraCalibration.CalibrateCamera(MarkerCoordArray3D, MarkerPtArray, New System.Drawing.Size(iwidth, iheight), intrinsicParam, FlagMode, eparams)


    Dim finalfov As Double = intrinsicParam.IntrinsicMatrix(0, 0)
    'use the fov to calculate the true camera fov
    finalfov = GetFOVFromFocalLength(finalfov, iwidth)

    icamdata.CamFov = finalfov
    ' cx and cy are shared fields that lens correction below reuses as the principal point.
    cx = intrinsicParam.IntrinsicMatrix(0, 2)
    LensXOffset = cx - iwidth / 2

    cy = intrinsicParam.IntrinsicMatrix(1, 2)
    LensYOffset = cy - iheight / 2


    'calculate Voff units in which actually the spread is done.
    Dim ox As Double, oy As Double, fact As Double
    fact = 16 / iwidth
    ' Scene units per pixel at distance 25, the look-at distance the pose steps use, where the
    ' view spans 2·25·tan(fov/2). At 90 degrees and 1920 pixels wide that is 50/1920 ≈ 0.026, so a
    ' 38.4 px lens shift becomes ox = 1.0.
    fact = Tan((icamdata.CamFov / 2) * Math.PI / 180) * 25 * 2 / iwidth

    ox = LensXOffset * (fact)
    ' Negated because image rows grow downward while plane Y grows upward.
    oy = -1 * (LensYOffset * fact)

    icamdata.CamOffsetX = ox
    icamdata.CamOffsetY = oy


    ' OpenCV orders the coefficients k1, k2, p1, p2, k3, so K3 comes from index 4 and P1, P2 from
    ' indices 2 and 3.
    K1 = intrinsicParam.DistortionCoeffs(0, 0)
    K2 = intrinsicParam.DistortionCoeffs(1, 0)
    K3 = intrinsicParam.DistortionCoeffs(4, 0)


    P1 = intrinsicParam.DistortionCoeffs(2, 0)
    P2 = intrinsicParam.DistortionCoeffs(3, 0)

    Console.WriteLine(intrinsicParam.DistortionCoeffs(0, 0))
    Console.WriteLine(intrinsicParam.DistortionCoeffs(1, 0))
    Console.WriteLine(intrinsicParam.DistortionCoeffs(4, 0) & vbCrLf)
    Console.WriteLine(intrinsicParam.DistortionCoeffs(2, 0))
    Console.WriteLine(intrinsicParam.DistortionCoeffs(3, 0))
    Console.WriteLine(ReprojectionError & vbCrLf)



    ' Remaps a capture of the 3D viewport through maps built from the negated coefficients and the
    ' refined fx, fy, cx and cy. Any exception is caught and dropped. A failure before the new
    ' bitmap is assigned leaves bmpLens as it was, and calibration still goes on to the pose step.
    If GenerateLensCorrection = True Then

      Dim mapx As Matrix(Of Single) = Nothing, mapy As Matrix(Of Single) = Nothing
      Dim loadedImage As Image(Of Bgr, Byte) = Nothing, w As Image(Of Bgr, Byte) = Nothing
      Try

        mapx = New Matrix(Of Single)(iheight, iwidth)
        mapy = New Matrix(Of Single)(iheight, iwidth)

        fx = intrinsicParam.intrinsicMatrix.Data(0, 0)
        fy = intrinsicParam.intrinsicMatrix.Data(1, 1)
        cx = intrinsicParam.intrinsicMatrix.Data(0, 2)
        cy = intrinsicParam.intrinsicMatrix.Data(1, 2)

        InitDistortMap(mapx, mapy, iwidth, iheight, (-K1), (-K2), (-K3), (-P1), (-P2), fx, fy, cx, cy)


        'get the Bitmap from BMP
        StoreVP3DtoBMP(bmpVP3d)

        loadedImage = New Image(Of Bgr, Byte)(bmpVP3d)
        w = New Image(Of Bgr, Byte)(bmpVP3d)

        ' loadedImage is the source, and w starts as a copy of the capture that the remap
        ' overwrites.
        CvInvoke.cvRemap(loadedImage.Ptr, w.Ptr, mapx.Ptr, mapy.Ptr, 8, New MCvScalar(0))

        mapx.Dispose() : mapy.Dispose()
        mapx = Nothing : mapy = Nothing


        ' The new bitmap is assigned before the old one is disposed, so bmpLens never refers to a
        ' disposed image.
        Dim oldLens As Bitmap = bmpLens
        bmpLens = w.ToBitmap
        If oldLens IsNot Nothing Then oldLens.Dispose()
        loadedImage.Dispose()
        w.Dispose()

      Catch ex As Exception
      Finally
        ' Releases whatever the Try did not reach; after a normal run the maps are already
        ' Nothing.
        If mapx IsNot Nothing Then mapx.Dispose()
        If mapy IsNot Nothing Then mapy.Dispose()
        If loadedImage IsNot Nothing Then loadedImage.Dispose()
        If w IsNot Nothing Then w.Dispose()
      End Try

    End If

    ' Camera mode writes the pose into icamdata, while Object and Lens modes both move the markers
    ' and the current mesh instead. Any other CalMode skips the pose and returns True.
    Select Case CalMode

      Case Cal3DPLMode.Camera

        If TranslateCamera(iMarkerCol, icamdata, ox, oy, eparams, ShowWarnings) = False Then
          Return False
        End If


      Case Cal3DPLMode.Object

        If TranslateCurrentObjectAndMarker(iMarkerCol, icamdata, ox, oy, eparams, ShowWarnings) = False Then
          Return False
        End If

      Case Cal3DPLMode.Lens
        If TranslateCurrentObjectAndMarker(iMarkerCol, icamdata, ox, oy, eparams, ShowWarnings) = False Then
          Return False
        End If
    End Select

    Return True

  End Function


  ''' <summary>
  ''' Turns the first view's extrinsics into camera position, look-at point and roll in icamdata, by
  ''' the same steps as the coplanar pose. It returns False, with an optional message, when the
  ''' rotation has no inverse.
  ''' </summary>
  Public Function TranslateCamera(ByRef iMarkerCol As VB.Collection, ByRef icamdata As CameraDatas, ByRef CamXOff As Double, ByRef CamYOff As Double, ByRef ecam() As ExtrinsicCameraParameters, ByVal ShowWarnings As Boolean) As Boolean


    Dim r11 As Double = ecam(0).ExtrinsicMatrix(0, 0)
    Dim r21 As Double = ecam(0).ExtrinsicMatrix(1, 0)
    Dim r31 As Double = ecam(0).ExtrinsicMatrix(2, 0)
    Dim r12 As Double = ecam(0).ExtrinsicMatrix(0, 1)
    Dim r22 As Double = ecam(0).ExtrinsicMatrix(1, 1)
    Dim r32 As Double = ecam(0).ExtrinsicMatrix(2, 1)
    Dim r13 As Double = ecam(0).ExtrinsicMatrix(0, 2)
    Dim r23 As Double = ecam(0).ExtrinsicMatrix(1, 2)
    Dim r33 As Double = ecam(0).ExtrinsicMatrix(2, 2)
    Dim Tx As Double = ecam(0).ExtrinsicMatrix(0, 3)
    Dim Ty As Double = ecam(0).ExtrinsicMatrix(1, 3)
    Dim tz As Double = ecam(0).ExtrinsicMatrix(2, 3)

    Dim camMatrix As New Media3D.Matrix3D(r11, r21, r31, 0, r12, r22, r32, 0, r13, r23, r33, 0, 0, 0, 0, 1)
    Dim tMatrix As Media3D.Matrix3D = New Media3D.Matrix3D(1, 0, 0, Tx, 0, 1, 0, Ty, 0, 0, 1, tz, 0, 0, 0, 1)


    Dim Cam3dPos As New Media3D.Point3D(Tx, Ty, tz)

    'roll is to be computed over 3 steps.
    'calibration Matrix use a flip Y axis (different coordinates for 2D y 3D spaces)
    'twice flip comes back to same state but first one messes instead 1 flip is a mirror and this is bad.
    'first step.
    Dim rollAngle As Double = Math.Atan2(camMatrix.M22, camMatrix.M21) - Math.PI / 2
    rollAngle = rollAngle * 180.0 / Math.PI
    rollAngle += 180
    rollAngle *= -1

    If camMatrix.HasInverse Then
      camMatrix.Invert()
    Else
      If ShowWarnings Then
        MsgBox.Show("Calibration Estimation Failed.")
      End If
      Return False
    End If

    ' Camera center in world coordinates, -R^T·t, computed as in the coplanar path.
    Dim ct As Media3D.Point3D = Media3D.Point3D.Multiply(Cam3dPos, camMatrix)

    ct = New Media3D.Point3D(-ct.X, -ct.Y, -ct.Z)

    Dim cam3dPosLook As Media3D.Point3D = Media3D.Vector3D.Multiply(New Media3D.Vector3D(0, 0, 1), camMatrix) * 25.0 + ct

    Dim t3d As Media3D.Vector3D = Media3D.Vector3D.Multiply(New Media3D.Vector3D(CamXOff, CamYOff, 0), camMatrix) + ct

    Dim cam3dPosLookappl As Media3D.Point3D = Media3D.Vector3D.Multiply(New Media3D.Vector3D(CamXOff, CamYOff, 0), camMatrix) + cam3dPosLook

    icamdata.CamX = ct.X
    icamdata.CamY = ct.Y
    icamdata.CamZ = ct.Z * -1

    icamdata.CamLookX = cam3dPosLook.X
    icamdata.CamLookY = cam3dPosLook.Y
    icamdata.CamLookZ = cam3dPosLook.Z * -1
    icamdata.CamRoll = rollAngle

    Return True
  End Function

  ''' <summary>
  ''' Leaves the camera alone and moves every marker center and every vertex of the current mesh by
  ''' R·p + t into camera space, then negates Y and Z and adds 25 to Z. Markers and mesh take the
  ''' same transform, so they stay aligned. The mesh is looked up by CurrentMeshName without the
  ''' "3d" test. Always returns True.
  ''' </summary>
  Public Function TranslateCurrentObjectAndMarker(ByRef iMarkerCol As VB.Collection, ByRef icamdata As CameraDatas, ByRef CamXOff As Double, ByRef CamYOff As Double, ByRef ecam() As ExtrinsicCameraParameters, ByVal ShowWarnings As Boolean) As Boolean


    Dim r11 As Double = ecam(0).ExtrinsicMatrix(0, 0)
    Dim r21 As Double = ecam(0).ExtrinsicMatrix(1, 0)
    Dim r31 As Double = ecam(0).ExtrinsicMatrix(2, 0)
    Dim r12 As Double = ecam(0).ExtrinsicMatrix(0, 1)
    Dim r22 As Double = ecam(0).ExtrinsicMatrix(1, 1)
    Dim r32 As Double = ecam(0).ExtrinsicMatrix(2, 1)
    Dim r13 As Double = ecam(0).ExtrinsicMatrix(0, 2)
    Dim r23 As Double = ecam(0).ExtrinsicMatrix(1, 2)
    Dim r33 As Double = ecam(0).ExtrinsicMatrix(2, 2)
    Dim Tx As Double = ecam(0).ExtrinsicMatrix(0, 3)
    Dim Ty As Double = ecam(0).ExtrinsicMatrix(1, 3)
    Dim tz As Double = ecam(0).ExtrinsicMatrix(2, 3)

    Dim camMatrix As New Media3D.Matrix3D(r11, r21, r31, 0, r12, r22, r32, 0, r13, r23, r33, 0, 0, 0, 0, 1)
    Dim tMatrix As Media3D.Matrix3D = New Media3D.Matrix3D(1, 0, 0, Tx, 0, 1, 0, Ty, 0, 0, 1, tz, 0, 0, 0, 1)


    Dim Cam3dPos As New Media3D.Point3D(Tx, Ty, tz)
    Dim px, py, pz As Double
    Dim p3d As Media3D.Point3D
    'move markers into  their 3d position
    For Each mi As MarkerItem In iMarkerCol

      px = mi.Center.X
      py = mi.Center.Y
      pz = mi.Center.Z

      p3d = Media3D.Point3D.Multiply(New Media3D.Point3D(px, py, pz), camMatrix)


      ' Example: a point at camera-frame Z = 10 ends at Z = 15, and one 25 units ahead lands at Z
      ' = 0.
      px = p3d.X + Cam3dPos.X
      py = -p3d.Y - Cam3dPos.Y
      pz = -p3d.Z - Cam3dPos.Z + 25

      mi.Center = New Media3D.Point3D(px, py, pz)


    Next

    For j As Integer = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

      px = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).X
      py = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).Y
      pz = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j).Z

      p3d = Media3D.Point3D.Multiply(New Media3D.Point3D(px, py, pz), camMatrix)

      px = p3d.X + Cam3dPos.X
      py = -p3d.Y - Cam3dPos.Y
      pz = -p3d.Z - Cam3dPos.Z + 25

      CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(j) = New Point3D(px, py, pz)
    Next

    Return True
  End Function


#Region "MarkerableSpace"


  ' Return a point with the result
  Public Function RadialDistort(ix As Double, iy As Double, k1 As Double, k2 As Double, k3 As Double, p1 As Double, p2 As Double, fx As Double, fy As Double, cx As Double, cy As Double) As Point

    ' convertir coordenadas
    Dim x As Double = (ix - cx) / fx
    Dim y As Double = (iy - cy) / fy

    'aplicar distorsion
    Dim rr As Double = x * x + y * y

    ' Applies the lens model OpenCV uses: a radial factor 1 + k1·r² + k2·r⁴ + k3·r⁶ on normalized
    ' coordinates, plus tangential terms from p1 and p2. With fx = fy = 1000, cx = 960, cy = 540,
    ' k1 = 0.1 and the rest zero, pixel (1460, 540) normalizes to (0.5, 0), r² = 0.25, the factor
    ' is 1.025, and the result is (1472.5, 540).
    Dim xd As Double = x * (1 + k1 * rr + k2 * rr * rr + k3 * rr * rr * rr)
    Dim yd As Double = y * (1 + k1 * rr + k2 * rr * rr + k3 * rr * rr * rr)

    ' Tangential terms use the undistorted x and y rather than xd and yd.
    xd += 2 * p1 * x * y + p2 * (rr + 2 * x * x)
    yd += p1 * (rr + 2 * y * y) + 2 * p2 * x * y

    ' convertir de vuelta coordenadas
    xd = xd * fx + cx
    ' Back to pixels with the same fx, fy, cx and cy, so output and input share one pixel frame.
    yd = yd * fy + cy

    Return New Point(xd, yd)

  End Function


#End Region

End Class
