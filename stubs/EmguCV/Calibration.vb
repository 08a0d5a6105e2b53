' Stand-in for Emgu CV 2.x, part 2 (see EmguCV.vb): CameraCalibration and CvInvoke, the calls 010
' makes. Projection is the pinhole camera with radial (k1, k2, k3) and tangential (p1, p2)
' distortion: x' = X/Z, y' = Y/Z of the point in camera coordinates, r2 = x'^2 + y'^2,
' x'' = x'(1 + k1 r2 + k2 r2^2 + k3 r2^3) + 2 p1 x'y' + p2 (r2 + 2 x'^2),
' y'' = y'(1 + k1 r2 + k2 r2^2 + k3 r2^3) + p1 (r2 + 2 y'^2) + 2 p2 x'y', u = fx x'' + cx, v = fy y'' + cy.
' Poses and camera parameters are fitted by Levenberg-Marquardt on the reprojection error; the
' linear systems are solved with MathNet.Numerics.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Emgu.CV.Structure
Imports LA = MathNet.Numerics.LinearAlgebra

Namespace Global.Emgu.CV

    Public Class CameraCalibration

        ''' <summary>
        ''' The projective transform taking each src point to its dst point (least squares over four
        ''' or more pairs), or Nothing when the points do not fix one (three on a line, say).
        ''' </summary>
        Public Shared Function GetPerspectiveTransform(ByVal src As PointF(), ByVal dst As PointF()) As HomographyMatrix
            Dim h As Double() = Calibration.Homography(Array.ConvertAll(src, Function(p) New Double() {p.X, p.Y}), Array.ConvertAll(dst, Function(p) New Double() {p.X, p.Y}))
            If h Is Nothing Then Return Nothing
            Dim m As New HomographyMatrix
            For i As Integer = 0 To 8
                m(i \ 3, i Mod 3) = h(i)
            Next
            Return m
        End Function

        ''' <summary>The 2 x 3 affine transform taking the three src points to the three dst points.</summary>
        Public Shared Function GetAffineTransform(ByVal src As PointF(), ByVal dst As PointF()) As Matrix(Of Double)
            Dim a = LA.Matrix(Of Double).Build.Dense(2 * src.Length, 6)
            Dim b = LA.Vector(Of Double).Build.Dense(2 * src.Length)
            For i As Integer = 0 To src.Length - 1
                a(2 * i, 0) = src(i).X : a(2 * i, 1) = src(i).Y : a(2 * i, 2) = 1
                a(2 * i + 1, 3) = src(i).X : a(2 * i + 1, 4) = src(i).Y : a(2 * i + 1, 5) = 1
                b(2 * i) = dst(i).X : b(2 * i + 1) = dst(i).Y
            Next
            Dim x = a.Solve(b)
            Dim m As New Matrix(Of Double)(2, 3)
            For i As Integer = 0 To 5
                m(i \ 3, i Mod 3) = x(i)
            Next
            Return m
        End Function

        ''' <summary>
        ''' The pose of the object points as the camera (intrin) sees them at the image points: from
        ''' the homography of the plane when the points lie in one plane, else from POSIT, then
        ''' refined on the reprojection error.
        ''' </summary>
        Public Shared Function FindExtrinsicCameraParams2(ByVal objectPoints As MCvPoint3D32f(), ByVal imagePoints As PointF(), ByVal intrin As IntrinsicCameraParameters) As ExtrinsicCameraParameters
            Dim cam As Double() = Calibration.Camera(intrin)
            Dim pose As Double() = Calibration.InitialPose(objectPoints, imagePoints, cam)
            pose = Calibration.LevenbergMarquardt(pose, Function(p) Calibration.Residuals(objectPoints, imagePoints, cam, p, 0), 100, 0.000000000001)
            Return Calibration.ToExtrinsic(pose, 0)
        End Function

        ''' <summary>
        ''' Fits the camera (focal length, principal point, distortion, as flags leave them free) and
        ''' one pose a view to the views' object and image points, starting from intrin when the
        ''' flags ask for the guess (else from a focal length of the larger image side at the
        ''' centre). Writes the camera back into intrin and the poses into extrinsic; returns the
        ''' root mean square reprojection error in pixels.
        ''' </summary>
        Public Shared Function CalibrateCamera(ByVal objectPoints As MCvPoint3D32f()(), ByVal imagePoints As PointF()(), ByVal imageSize As Size, ByVal intrin As IntrinsicCameraParameters, ByVal flags As CvEnum.CALIB_TYPE, ByRef extrinsic As ExtrinsicCameraParameters()) As Double
            Dim cam As Double() = Calibration.Camera(intrin)
            If (flags And CvEnum.CALIB_TYPE.CV_CALIB_USE_INTRINSIC_GUESS) = 0 Then
                Dim f As Double = Math.Max(imageSize.Width, imageSize.Height)
                cam = New Double() {f, f, imageSize.Width / 2, imageSize.Height / 2, 0, 0, 0, 0, 0}
            End If
            If (flags And CvEnum.CALIB_TYPE.CV_CALIB_ZERO_TANGENT_DIST) <> 0 Then cam(6) = 0 : cam(7) = 0

            ' The free camera entries (index into cam); with a fixed aspect ratio fy follows fx.
            Dim free As New List(Of Integer)
            If (flags And CvEnum.CALIB_TYPE.CV_CALIB_FIX_FOCAL_LENGTH) = 0 Then
                free.Add(0)
                If (flags And CvEnum.CALIB_TYPE.CV_CALIB_FIX_ASPECT_RATIO) = 0 Then free.Add(1)
            End If
            If (flags And CvEnum.CALIB_TYPE.CV_CALIB_FIX_PRINCIPAL_POINT) = 0 Then free.Add(2) : free.Add(3)
            If (flags And CvEnum.CALIB_TYPE.CV_CALIB_FIX_K1) = 0 Then free.Add(4)
            If (flags And CvEnum.CALIB_TYPE.CV_CALIB_FIX_K2) = 0 Then free.Add(5)
            If (flags And CvEnum.CALIB_TYPE.CV_CALIB_ZERO_TANGENT_DIST) = 0 Then free.Add(6) : free.Add(7)
            If (flags And CvEnum.CALIB_TYPE.CV_CALIB_FIX_K3) = 0 And intrin.DistortionCoeffs.Rows > 4 Then free.Add(8)
            Dim aspect As Double = If(cam(0) <> 0, cam(1) / cam(0), 1)

            Dim views As Integer = objectPoints.Length
            Dim p(free.Count + 6 * views - 1) As Double
            For i As Integer = 0 To free.Count - 1
                p(i) = cam(free(i))
            Next
            For v As Integer = 0 To views - 1
                Array.Copy(Calibration.InitialPose(objectPoints(v), imagePoints(v), cam), 0, p, free.Count + 6 * v, 6)
            Next

            Dim unpack = Function(q As Double()) As Double()
                             Dim c As Double() = CType(cam.Clone(), Double())
                             For i As Integer = 0 To free.Count - 1
                                 c(free(i)) = q(i)
                             Next
                             If free.Contains(0) And Not free.Contains(1) Then c(1) = c(0) * aspect
                             Return c
                         End Function
            Dim residuals = Function(q As Double()) As Double()
                                Dim c As Double() = unpack(q)
                                Dim all As New List(Of Double)
                                For v As Integer = 0 To views - 1
                                    all.AddRange(Calibration.Residuals(objectPoints(v), imagePoints(v), c, q, free.Count + 6 * v))
                                Next
                                Return all.ToArray()
                            End Function

            p = Calibration.LevenbergMarquardt(p, residuals, 200, 0.000000000001)

            cam = unpack(p)
            intrin.IntrinsicMatrix(0, 0) = cam(0) : intrin.IntrinsicMatrix(1, 1) = cam(1)
            intrin.IntrinsicMatrix(0, 2) = cam(2) : intrin.IntrinsicMatrix(1, 2) = cam(3)
            intrin.IntrinsicMatrix(2, 2) = 1
            For i As Integer = 0 To Math.Min(intrin.DistortionCoeffs.Rows, 5) - 1
                intrin.DistortionCoeffs(i, 0) = cam(4 + i)
            Next
            ReDim extrinsic(views - 1)
            Dim count As Integer = 0
            For v As Integer = 0 To views - 1
                extrinsic(v) = Calibration.ToExtrinsic(p, free.Count + 6 * v)
                count += objectPoints(v).Length
            Next
            Dim r As Double() = residuals(p)
            Dim sum As Double = 0
            For Each d As Double In r
                sum += d * d
            Next
            Return Math.Sqrt(sum / Math.Max(count, 1))
        End Function
    End Class

    Public Class CvInvoke

        ''' <summary>Writes an MCvMat header for a rows x cols matrix of depth over data (step 0: rows packed).</summary>
        Public Shared Function cvInitMatHeader(ByVal mat As IntPtr, ByVal rows As Integer, ByVal cols As Integer, ByVal type As CvEnum.MAT_DEPTH, ByVal data As IntPtr, ByVal [step] As Integer) As IntPtr
            Dim h As New MCvMat
            h.type = type
            h.rows = rows
            h.cols = cols
            h.data = data
            h.step = If([step] = 0, MatHeaders.StepOf(cols, type), [step])
            Marshal.StructureToPtr(h, mat, False)
            Return mat
        End Function

        ''' <summary>A POSIT object: the object points (count x 3), kept until cvReleasePOSITObject.</summary>
        Public Shared Function cvCreatePOSITObject(ByVal points As Single(,), ByVal pointCount As Integer) As IntPtr
            Dim pts(pointCount - 1, 2) As Double
            For i As Integer = 0 To pointCount - 1
                For j As Integer = 0 To 2
                    pts(i, j) = points(i, j)
                Next
            Next
            Return GCHandle.ToIntPtr(GCHandle.Alloc(pts))
        End Function

        Public Shared Sub cvReleasePOSITObject(ByRef positObject As IntPtr)
            GCHandle.FromIntPtr(positObject).Free()
            positObject = IntPtr.Zero
        End Sub

        ''' <summary>
        ''' POSIT (pose from orthography and scaling with iterations): the pose of the object
        ''' points as seen at imagePoints (relative to the image centre) by a camera of focalLength.
        ''' The object is placed relative to its first point: rotation (row by row) and translation
        ''' give that point's frame in camera coordinates.
        ''' </summary>
        Public Shared Sub cvPOSIT(ByVal positObject As IntPtr, ByVal imagePoints As Single(,), ByVal focalLength As Double, ByVal criteria As MCvTermCriteria, ByVal rotationMatrix As Single(), ByVal translationVector As Single())
            Dim obj As Double(,) = CType(GCHandle.FromIntPtr(positObject).Target, Double(,))
            Dim n As Integer = obj.GetLength(0)
            Dim img(n - 1, 1) As Double
            For i As Integer = 0 To n - 1
                img(i, 0) = imagePoints(i, 0)
                img(i, 1) = imagePoints(i, 1)
            Next
            Dim maxIter As Integer = If((criteria.type And CvEnum.TERMCRIT.CV_TERMCRIT_ITER) <> 0, criteria.max_iter, 100)
            Dim eps As Double = If((criteria.type And CvEnum.TERMCRIT.CV_TERMCRIT_EPS) <> 0, criteria.epsilon, 0)
            Dim r As Double(,) = Nothing
            Dim t As Double() = Nothing
            Calibration.Posit(obj, img, focalLength, maxIter, eps, r, t)
            For i As Integer = 0 To 8
                rotationMatrix(i) = CSng(r(i \ 3, i Mod 3))
            Next
            For i As Integer = 0 To 2
                translationVector(i) = CSng(t(i))
            Next
        End Sub

        ''' <summary>
        ''' Projects the object points (n x 3) with the pose (rotation vector, translation) and the
        ''' camera (matrix, distortion) into image points (n x 2). The derivative outputs are not
        ''' filled.
        ''' </summary>
        Public Shared Sub cvProjectPoints2(ByVal objectPoints As IntPtr, ByVal rotationVector As IntPtr, ByVal translationVector As IntPtr, ByVal cameraMatrix As IntPtr, ByVal distortionCoeffs As IntPtr, ByVal imagePoints As IntPtr, ByVal dpdrot As IntPtr, ByVal dpdt As IntPtr, ByVal dpdf As IntPtr, ByVal dpdc As IntPtr, ByVal dpddist As IntPtr, ByVal aspectRatio As Double)
            Dim o As MCvMat = MatHeaders.Read(objectPoints)
            Dim rv As MCvMat = MatHeaders.Read(rotationVector)
            Dim tv As MCvMat = MatHeaders.Read(translationVector)
            Dim cm As MCvMat = MatHeaders.Read(cameraMatrix)
            Dim pose(5) As Double
            For i As Integer = 0 To 2
                pose(i) = If(rv.rows = 1, MatHeaders.GetValue(rv, 0, i), MatHeaders.GetValue(rv, i, 0))
                pose(3 + i) = If(tv.rows = 1, MatHeaders.GetValue(tv, 0, i), MatHeaders.GetValue(tv, i, 0))
            Next
            Dim cam As Double() = {MatHeaders.GetValue(cm, 0, 0), MatHeaders.GetValue(cm, 1, 1), MatHeaders.GetValue(cm, 0, 2), MatHeaders.GetValue(cm, 1, 2), 0, 0, 0, 0, 0}
            If distortionCoeffs <> IntPtr.Zero Then
                Dim dc As MCvMat = MatHeaders.Read(distortionCoeffs)
                For i As Integer = 0 To Math.Min(dc.rows * dc.cols, 5) - 1
                    cam(4 + i) = If(dc.rows = 1, MatHeaders.GetValue(dc, 0, i), MatHeaders.GetValue(dc, i, 0))
                Next
            End If
            Dim ip As MCvMat = MatHeaders.Read(imagePoints)
            For i As Integer = 0 To o.rows - 1
                Dim uv As Double() = Calibration.Project(MatHeaders.GetValue(o, i, 0), MatHeaders.GetValue(o, i, 1), MatHeaders.GetValue(o, i, 2), cam, pose, 0)
                MatHeaders.SetValue(ip, i, 0, 0, uv(0))
                MatHeaders.SetValue(ip, i, 1, 0, uv(1))
            Next
        End Sub

        ''' <summary>
        ''' dst(x, y) = src(mapx(x, y), mapy(x, y)), nearest (flags 0-7 zero) or bilinear; with flag 8
        ''' the pixels taken from outside src get fillval, else they are left as they are.
        ''' </summary>
        Public Shared Sub cvRemap(ByVal src As IntPtr, ByVal dst As IntPtr, ByVal mapx As IntPtr, ByVal mapy As IntPtr, ByVal flags As Integer, ByVal fillval As MCvScalar)
            Dim s As MCvMat = MatHeaders.Read(src)
            Dim d As MCvMat = MatHeaders.Read(dst)
            Dim mx As MCvMat = MatHeaders.Read(mapx)
            Dim my As MCvMat = MatHeaders.Read(mapy)
            Dim channels As Integer = (s.type >> 3) + 1
            Dim copy(s.rows * s.step - 1) As Byte
            Marshal.Copy(s.data, copy, 0, copy.Length)
            Dim pinned As GCHandle = GCHandle.Alloc(copy, GCHandleType.Pinned)
            s.data = pinned.AddrOfPinnedObject
            Try
                For y As Integer = 0 To d.rows - 1
                    For x As Integer = 0 To d.cols - 1
                        Dim sx As Double = MatHeaders.GetValue(mx, y, x)
                        Dim sy As Double = MatHeaders.GetValue(my, y, x)
                        If sx < 0 Or sy < 0 Or sx > s.cols - 1 Or sy > s.rows - 1 Or Double.IsNaN(sx) Or Double.IsNaN(sy) Then
                            If (flags And 8) <> 0 Then
                                For c As Integer = 0 To channels - 1
                                    MatHeaders.SetValue(d, y, x, c, fillval.v0)
                                Next
                            End If
                            Continue For
                        End If
                        For c As Integer = 0 To channels - 1
                            Dim value As Double
                            If (flags And 7) = 0 Then
                                value = MatHeaders.GetValue(s, CInt(Math.Round(sy)), CInt(Math.Round(sx)), c)
                            Else
                                Dim x0 As Integer = Math.Min(CInt(Math.Floor(sx)), s.cols - 2), y0 As Integer = Math.Min(CInt(Math.Floor(sy)), s.rows - 2)
                                Dim fx As Double = sx - x0, fy As Double = sy - y0
                                value = (MatHeaders.GetValue(s, y0, x0, c) * (1 - fx) + MatHeaders.GetValue(s, y0, x0 + 1, c) * fx) * (1 - fy) +
                                        (MatHeaders.GetValue(s, y0 + 1, x0, c) * (1 - fx) + MatHeaders.GetValue(s, y0 + 1, x0 + 1, c) * fx) * fy
                            End If
                            MatHeaders.SetValue(d, y, x, c, value)
                        Next
                    Next
                Next
            Finally
                pinned.Free()
            End Try
        End Sub
    End Class

    ''' <summary>The solvers behind CameraCalibration and CvInvoke.</summary>
    Friend Module Calibration

        ''' <summary>fx, fy, cx, cy, k1, k2, p1, p2, k3 of a camera.</summary>
        Friend Function Camera(ByVal intrin As IntrinsicCameraParameters) As Double()
            Dim c As Double() = {intrin.IntrinsicMatrix(0, 0), intrin.IntrinsicMatrix(1, 1), intrin.IntrinsicMatrix(0, 2), intrin.IntrinsicMatrix(1, 2), 0, 0, 0, 0, 0}
            For i As Integer = 0 To Math.Min(intrin.DistortionCoeffs.Rows, 5) - 1
                c(4 + i) = intrin.DistortionCoeffs(i, 0)
            Next
            Return c
        End Function

        Friend Function Rodrigues(ByVal rx As Double, ByVal ry As Double, ByVal rz As Double) As Double(,)
            Dim theta As Double = Math.Sqrt(rx * rx + ry * ry + rz * rz)
            If theta < 0.000000000001 Then Return New Double(,) {{1, 0, 0}, {0, 1, 0}, {0, 0, 1}}
            Dim kx As Double = rx / theta, ky As Double = ry / theta, kz As Double = rz / theta
            Dim c As Double = Math.Cos(theta), s As Double = Math.Sin(theta), v As Double = 1 - c
            Return New Double(,) {{c + kx * kx * v, kx * ky * v - kz * s, kx * kz * v + ky * s},
                                  {ky * kx * v + kz * s, c + ky * ky * v, ky * kz * v - kx * s},
                                  {kz * kx * v - ky * s, kz * ky * v + kx * s, c + kz * kz * v}}
        End Function

        ''' <summary>The rotation vector of a rotation matrix (the nearest one, for one not quite orthonormal).</summary>
        Friend Function RotationVectorOf(ByVal r As Double(,)) As Double()
            Dim svd = LA.Matrix(Of Double).Build.DenseOfArray(r).Svd(True)
            Dim m = svd.U * svd.VT
            If m.Determinant() < 0 Then m = -m
            Dim cosT As Double = Math.Max(-1, Math.Min(1, (m(0, 0) + m(1, 1) + m(2, 2) - 1) / 2))
            Dim theta As Double = Math.Acos(cosT)
            If theta < 0.000000000001 Then Return New Double() {0, 0, 0}
            If Math.PI - theta < 0.000001 Then
                ' Half-turn: the axis from the largest diagonal entry of (R + I) / 2.
                Dim b = (m + LA.Matrix(Of Double).Build.DenseIdentity(3)) / 2
                Dim k As Integer = If(b(0, 0) >= b(1, 1) And b(0, 0) >= b(2, 2), 0, If(b(1, 1) >= b(2, 2), 1, 2))
                Dim axis = b.Column(k) / Math.Sqrt(b(k, k))
                Return New Double() {axis(0) * theta, axis(1) * theta, axis(2) * theta}
            End If
            Dim f As Double = theta / (2 * Math.Sin(theta))
            Return New Double() {(m(2, 1) - m(1, 2)) * f, (m(0, 2) - m(2, 0)) * f, (m(1, 0) - m(0, 1)) * f}
        End Function

        ''' <summary>The image point (u, v) of an object point, for the camera and the pose at pose(offset..offset+5).</summary>
        Friend Function Project(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal cam As Double(), ByVal pose As Double(), ByVal offset As Integer) As Double()
            Dim r As Double(,) = Rodrigues(pose(offset), pose(offset + 1), pose(offset + 2))
            Dim xc As Double = r(0, 0) * x + r(0, 1) * y + r(0, 2) * z + pose(offset + 3)
            Dim yc As Double = r(1, 0) * x + r(1, 1) * y + r(1, 2) * z + pose(offset + 4)
            Dim zc As Double = r(2, 0) * x + r(2, 1) * y + r(2, 2) * z + pose(offset + 5)
            Dim xp As Double = xc / zc, yp As Double = yc / zc
            Dim r2 As Double = xp * xp + yp * yp
            Dim radial As Double = 1 + cam(4) * r2 + cam(5) * r2 * r2 + cam(8) * r2 * r2 * r2
            Dim xpp As Double = xp * radial + 2 * cam(6) * xp * yp + cam(7) * (r2 + 2 * xp * xp)
            Dim ypp As Double = yp * radial + cam(6) * (r2 + 2 * yp * yp) + 2 * cam(7) * xp * yp
            Return New Double() {cam(0) * xpp + cam(2), cam(1) * ypp + cam(3)}
        End Function

        Friend Function Residuals(ByVal obj As MCvPoint3D32f(), ByVal img As PointF(), ByVal cam As Double(), ByVal pose As Double(), ByVal offset As Integer) As Double()
            Dim res(2 * obj.Length - 1) As Double
            For i As Integer = 0 To obj.Length - 1
                Dim uv As Double() = Project(obj(i).x, obj(i).y, obj(i).z, cam, pose, offset)
                res(2 * i) = uv(0) - img(i).X
                res(2 * i + 1) = uv(1) - img(i).Y
            Next
            Return res
        End Function

        Friend Function ToExtrinsic(ByVal pose As Double(), ByVal offset As Integer) As ExtrinsicCameraParameters
            Dim e As New ExtrinsicCameraParameters
            For i As Integer = 0 To 2
                e.RotationVector(i, 0) = pose(offset + i)
                e.TranslationVector(i, 0) = pose(offset + 3 + i)
            Next
            Return e
        End Function

        ''' <summary>
        ''' The homography h (row by row, h(8) = 1 unless it is 0) with dst ~ H * src, least squares
        ''' over the pairs; Nothing when the pairs do not fix it.
        ''' </summary>
        Friend Function Homography(ByVal src As Double()(), ByVal dst As Double()()) As Double()
            Dim n As Integer = src.Length
            Dim a = LA.Matrix(Of Double).Build.Dense(Math.Max(2 * n, 9), 9)
            For i As Integer = 0 To n - 1
                Dim x As Double = src(i)(0), y As Double = src(i)(1), u As Double = dst(i)(0), v As Double = dst(i)(1)
                a.SetRow(2 * i, New Double() {x, y, 1, 0, 0, 0, -u * x, -u * y, -u})
                a.SetRow(2 * i + 1, New Double() {0, 0, 0, x, y, 1, -v * x, -v * y, -v})
            Next
            Dim svd = a.Svd(True)
            Dim s = svd.S
            ' A unique solution needs eight independent equations: the ninth singular value (0 for
            ' an exact fit) must stand well below the eighth.
            If s.Count < 8 OrElse s(7) < 0.000000001 * s(0) Then Return Nothing
            Dim h = svd.VT.Row(8)
            Dim scale As Double = If(Math.Abs(h(8)) > 0.000000000001, h(8), 1)
            Return (h / scale).ToArray()
        End Function

        ''' <summary>
        ''' POSIT: the rotation r (rows: the camera's x, y, z axes in object coordinates) and the
        ''' translation t of the first object point, for image points relative to the image centre.
        ''' </summary>
        Friend Sub Posit(ByVal obj As Double(,), ByVal img As Double(,), ByVal f As Double, ByVal maxIter As Integer, ByVal eps As Double, ByRef r As Double(,), ByRef t As Double())
            Dim n As Integer = obj.GetLength(0)
            Dim a = LA.Matrix(Of Double).Build.Dense(n - 1, 3)
            For i As Integer = 1 To n - 1
                For j As Integer = 0 To 2
                    a(i - 1, j) = obj(i, j) - obj(0, j)
                Next
            Next
            Dim b = a.PseudoInverse()
            Dim w(n - 1) As Double
            Dim iv, jv, kv As LA.Vector(Of Double)
            Dim s As Double = 1
            For iteration As Integer = 1 To Math.Max(maxIter, 1)
                Dim xs = LA.Vector(Of Double).Build.Dense(n - 1)
                Dim ys = LA.Vector(Of Double).Build.Dense(n - 1)
                For i As Integer = 1 To n - 1
                    xs(i - 1) = img(i, 0) * (1 + w(i)) - img(0, 0)
                    ys(i - 1) = img(i, 1) * (1 + w(i)) - img(0, 1)
                Next
                Dim bigI = b * xs, bigJ = b * ys
                Dim s1 As Double = bigI.L2Norm(), s2 As Double = bigJ.L2Norm()
                s = (s1 + s2) / 2
                iv = bigI / s1
                jv = bigJ / s2
                kv = Cross(iv, jv)
                kv = kv / kv.L2Norm()
                Dim z0 As Double = f / s
                Dim change As Double = 0
                For i As Integer = 1 To n - 1
                    Dim wi As Double = (a.Row(i - 1) * kv) / z0
                    change = Math.Max(change, Math.Abs(wi - w(i)))
                    w(i) = wi
                Next
                If change <= eps Then Exit For
            Next
            jv = Cross(kv, iv)
            r = New Double(,) {{iv(0), iv(1), iv(2)}, {jv(0), jv(1), jv(2)}, {kv(0), kv(1), kv(2)}}
            t = New Double() {img(0, 0) / s, img(0, 1) / s, f / s}
        End Sub

        Private Function Cross(ByVal u As LA.Vector(Of Double), ByVal v As LA.Vector(Of Double)) As LA.Vector(Of Double)
            Return LA.Vector(Of Double).Build.DenseOfArray(New Double() {u(1) * v(2) - u(2) * v(1), u(2) * v(0) - u(0) * v(2), u(0) * v(1) - u(1) * v(0)})
        End Function

        ''' <summary>
        ''' A first pose (rotation vector, translation) of the object for the camera, before
        ''' refinement: from the homography of the points' plane when they lie in one, else POSIT.
        ''' Distortion is left out.
        ''' </summary>
        Friend Function InitialPose(ByVal obj As MCvPoint3D32f(), ByVal img As PointF(), ByVal cam As Double()) As Double()
            Dim n As Integer = obj.Length
            Dim norm(n - 1)() As Double
            For i As Integer = 0 To n - 1
                norm(i) = New Double() {(img(i).X - cam(2)) / cam(0), (img(i).Y - cam(3)) / cam(1)}
            Next
            Dim centre(2) As Double
            For i As Integer = 0 To n - 1
                centre(0) += obj(i).x / n : centre(1) += obj(i).y / n : centre(2) += obj(i).z / n
            Next
            Dim c = LA.Matrix(Of Double).Build.Dense(n, 3)
            For i As Integer = 0 To n - 1
                c(i, 0) = obj(i).x - centre(0) : c(i, 1) = obj(i).y - centre(1) : c(i, 2) = obj(i).z - centre(2)
            Next
            Dim svd = c.Svd(True)
            Dim rot(,) As Double
            Dim tr(2) As Double
            If svd.S.Count < 3 OrElse svd.S(2) <= 0.000001 * svd.S(0) Then
                ' In one plane: plane coordinates (a, b) along its two main directions e1, e2.
                Dim e = svd.VT.Transpose()
                If e.Determinant() < 0 Then e.SetColumn(2, -e.Column(2))
                Dim planar(n - 1)() As Double
                For i As Integer = 0 To n - 1
                    planar(i) = New Double() {c.Row(i) * e.Column(0), c.Row(i) * e.Column(1)}
                Next
                Dim h As Double() = Homography(planar, norm)
                If h Is Nothing Then Return New Double() {0, 0, 0, 0, 0, 1}
                Dim h1 = LA.Vector(Of Double).Build.DenseOfArray(New Double() {h(0), h(3), h(6)})
                Dim h2 = LA.Vector(Of Double).Build.DenseOfArray(New Double() {h(1), h(4), h(7)})
                Dim h3 = LA.Vector(Of Double).Build.DenseOfArray(New Double() {h(2), h(5), h(8)})
                Dim lambda As Double = 2 / (h1.L2Norm() + h2.L2Norm())
                If h3(2) < 0 Then lambda = -lambda
                Dim r1 = h1 * lambda, r2 = h2 * lambda
                Dim r3 = Cross(r1, r2)
                Dim rp = LA.Matrix(Of Double).Build.DenseOfColumnVectors(r1, r2, r3)
                Dim rAll = rp * e.Transpose()
                rot = rAll.ToArray()
                Dim t = h3 * lambda - rAll * LA.Vector(Of Double).Build.DenseOfArray(centre)
                tr = t.ToArray()
            Else
                Dim o(n - 1, 2) As Double
                Dim im(n - 1, 1) As Double
                For i As Integer = 0 To n - 1
                    o(i, 0) = obj(i).x : o(i, 1) = obj(i).y : o(i, 2) = obj(i).z
                    im(i, 0) = norm(i)(0) : im(i, 1) = norm(i)(1)
                Next
                Dim t0 As Double() = Nothing
                rot = Nothing
                Posit(o, im, 1, 100, 0.0000001, rot, t0)
                For j As Integer = 0 To 2
                    tr(j) = t0(j) - (rot(j, 0) * obj(0).x + rot(j, 1) * obj(0).y + rot(j, 2) * obj(0).z)
                Next
            End If
            Dim rv As Double() = RotationVectorOf(rot)
            Return New Double() {rv(0), rv(1), rv(2), tr(0), tr(1), tr(2)}
        End Function

        ''' <summary>
        ''' Levenberg-Marquardt: the parameters that minimise the sum of squared residuals, from p,
        ''' with a forward-difference Jacobian; stops after maxIter steps, when a step changes the
        ''' parameters by less than eps (relative), or when no step lowers the sum.
        ''' </summary>
        Friend Function LevenbergMarquardt(ByVal p As Double(), ByVal residuals As Func(Of Double(), Double()), ByVal maxIter As Integer, ByVal eps As Double) As Double()
            Dim lambda As Double = 0.001
            Dim r As Double() = residuals(p)
            Dim cost As Double = SumSquares(r)
            For iteration As Integer = 1 To maxIter
                Dim jac = LA.Matrix(Of Double).Build.Dense(r.Length, p.Length)
                For j As Integer = 0 To p.Length - 1
                    Dim hstep As Double = 0.000001 * Math.Max(1, Math.Abs(p(j)))
                    Dim q As Double() = CType(p.Clone(), Double())
                    q(j) += hstep
                    Dim rq As Double() = residuals(q)
                    For i As Integer = 0 To r.Length - 1
                        jac(i, j) = (rq(i) - r(i)) / hstep
                    Next
                Next
                Dim jtj = jac.TransposeThisAndMultiply(jac)
                Dim g = jac.TransposeThisAndMultiply(LA.Vector(Of Double).Build.DenseOfArray(r))
                Dim improved As Boolean = False
                Dim stepSize As Double = 0
                Do While lambda < 10000000000.0
                    Dim a = jtj.Clone()
                    For j As Integer = 0 To p.Length - 1
                        a(j, j) += lambda * Math.Max(jtj(j, j), 0.000000000001)
                    Next
                    Dim delta = a.Solve(-g)
                    Dim pNew As Double() = CType(p.Clone(), Double())
                    For j As Integer = 0 To p.Length - 1
                        pNew(j) += delta(j)
                    Next
                    Dim rNew As Double() = residuals(pNew)
                    Dim costNew As Double = SumSquares(rNew)
                    If costNew < cost Then
                        stepSize = delta.L2Norm() / (LA.Vector(Of Double).Build.DenseOfArray(p).L2Norm() + eps)
                        p = pNew : r = rNew : cost = costNew
                        lambda = Math.Max(lambda / 10, 0.000000001)
                        improved = True
                        Exit Do
                    End If
                    lambda *= 10
                Loop
                If Not improved Or stepSize < eps Then Exit For
            Next
            Return p
        End Function

        Private Function SumSquares(ByVal r As Double()) As Double
            Dim s As Double = 0
            For Each d As Double In r
                If Double.IsNaN(d) Then Return Double.PositiveInfinity
                s += d * d
            Next
            Return s
        End Function
    End Module

End Namespace
