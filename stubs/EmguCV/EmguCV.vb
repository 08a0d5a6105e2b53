' Stand-in for Emgu CV 2.x (the .NET wrapper of OpenCV), which 010 uses for its camera and lens
' calibration, homographies and lens-correction image (TorlaBex.TransformsAndCalibration.vb, TorlaBex_Core.vb). Emgu CV is
' not served here. Only the members 010 calls, written from those calls: the matrices and images
' keep their data in managed arrays, and their Ptr is a header (MCvMat: type, step, data, rows,
' cols) over the pinned data, as the CvInvoke calls take them. The linear algebra (solving,
' least squares) is handed on to MathNet.Numerics; Calibration.vb holds the solvers.
Imports System.Runtime.InteropServices
Imports Emgu.CV.Structure

Namespace Global.Emgu.CV

    ''' <summary>A rows x cols matrix of T, its data in Data (also ManagedArray).</summary>
    Public Class Matrix(Of T As Structure)
        Implements IDisposable

        Private m_Data As T(,)
        Private m_Handle As GCHandle
        Private m_Header As IntPtr

        Public Sub New(ByVal rows As Integer, ByVal cols As Integer)
            m_Data = New T(rows - 1, cols - 1) {}
        End Sub

        Public ReadOnly Property Rows As Integer
            Get
                Return m_Data.GetLength(0)
            End Get
        End Property

        Public ReadOnly Property Cols As Integer
            Get
                Return m_Data.GetLength(1)
            End Get
        End Property

        Public ReadOnly Property Data As T(,)
            Get
                Return m_Data
            End Get
        End Property

        Public ReadOnly Property ManagedArray As T(,)
            Get
                Return m_Data
            End Get
        End Property

        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As T
            Get
                Return m_Data(row, col)
            End Get
            Set(ByVal value As T)
                m_Data(row, col) = value
            End Set
        End Property

        ''' <summary>A header (MCvMat) over the pinned data, made on first use.</summary>
        Public ReadOnly Property Ptr As IntPtr
            Get
                If m_Header = IntPtr.Zero Then
                    m_Handle = GCHandle.Alloc(m_Data, GCHandleType.Pinned)
                    m_Header = Marshal.AllocHGlobal(StructSize.MCvMat)
                    Dim depth As CvEnum.MAT_DEPTH = MatHeaders.DepthOf(GetType(T))
                    CvInvoke.cvInitMatHeader(m_Header, Rows, Cols, depth, m_Handle.AddrOfPinnedObject, 0)
                End If
                Return m_Header
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Header <> IntPtr.Zero Then
                Marshal.FreeHGlobal(m_Header)
                m_Handle.Free()
                m_Header = IntPtr.Zero
            End If
        End Sub
    End Class

    ''' <summary>A 3 x 3 projective transform: (x, y, 1) goes to H * (x, y, 1).</summary>
    Public Class HomographyMatrix
        Inherits Matrix(Of Double)

        Public Sub New()
            MyBase.New(3, 3)
        End Sub
    End Class

    ''' <summary>A 3 x 1 rotation vector (axis times angle in radians).</summary>
    Public Class RotationVector3D
        Inherits Matrix(Of Double)

        Public Sub New()
            MyBase.New(3, 1)
        End Sub

        ''' <summary>The 3 x 3 rotation matrix (Rodrigues' formula).</summary>
        Public Function RotationMatrix() As Double(,)
            Return Calibration.Rodrigues(Data(0, 0), Data(1, 0), Data(2, 0))
        End Function
    End Class

    ''' <summary>Camera matrix (fx 0 cx / 0 fy cy / 0 0 1) and distortion k1, k2, p1, p2[, k3].</summary>
    Public Class IntrinsicCameraParameters
        Public IntrinsicMatrix As New Matrix(Of Double)(3, 3)
        Public DistortionCoeffs As Matrix(Of Double)

        Public Sub New()
            Me.New(5)
        End Sub

        Public Sub New(ByVal distortionCount As Integer)
            DistortionCoeffs = New Matrix(Of Double)(distortionCount, 1)
        End Sub
    End Class

    ''' <summary>A camera pose: x_camera = R * x_object + T.</summary>
    Public Class ExtrinsicCameraParameters
        Public RotationVector As New RotationVector3D
        Public TranslationVector As New Matrix(Of Double)(3, 1)

        ''' <summary>[R | T], 3 x 4.</summary>
        Public ReadOnly Property ExtrinsicMatrix As Matrix(Of Double)
            Get
                Dim m As New Matrix(Of Double)(3, 4)
                Dim r As Double(,) = RotationVector.RotationMatrix()
                For i As Integer = 0 To 2
                    For j As Integer = 0 To 2
                        m(i, j) = r(i, j)
                    Next
                    m(i, 3) = TranslationVector(i, 0)
                Next
                Return m
            End Get
        End Property
    End Class

    ''' <summary>An image of TColor pixels with TDepth channels (here Bgr, Byte: 3 bytes a pixel).</summary>
    Public Class Image(Of TColor As Structure, TDepth As Structure)
        Implements IDisposable

        Private m_Bytes As Matrix(Of Byte)
        Private m_Width As Integer

        Public Sub New(ByVal bmp As System.Drawing.Bitmap)
            m_Width = bmp.Width
            m_Bytes = New Matrix(Of Byte)(bmp.Height, bmp.Width * 3)
            For y As Integer = 0 To bmp.Height - 1
                For x As Integer = 0 To bmp.Width - 1
                    Dim c As System.Drawing.Color = bmp.GetPixel(x, y)
                    m_Bytes(y, x * 3) = c.B
                    m_Bytes(y, x * 3 + 1) = c.G
                    m_Bytes(y, x * 3 + 2) = c.R
                Next
            Next
        End Sub

        ''' <summary>An 8-bit, 3-channel header over the pixels.</summary>
        Public ReadOnly Property Ptr As IntPtr
            Get
                Dim p As IntPtr = m_Bytes.Ptr
                Dim h As MCvMat = MatHeaders.Read(p)
                h.type = CvEnum.MAT_DEPTH.CV_8U + 2 * 8
                h.cols = m_Width
                Marshal.StructureToPtr(h, p, False)
                Return p
            End Get
        End Property

        Public Function ToBitmap() As System.Drawing.Bitmap
            Dim bmp As New System.Drawing.Bitmap(m_Width, m_Bytes.Rows)
            For y As Integer = 0 To bmp.Height - 1
                For x As Integer = 0 To bmp.Width - 1
                    bmp.SetPixel(x, y, System.Drawing.Color.FromArgb(m_Bytes(y, x * 3 + 2), m_Bytes(y, x * 3 + 1), m_Bytes(y, x * 3)))
                Next
            Next
            Return bmp
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Bytes.Dispose()
        End Sub
    End Class

    Public Class StructSize
        Public Shared ReadOnly Property MCvMat As Integer
            Get
                Return Marshal.SizeOf(GetType(Global.Emgu.CV.Structure.MCvMat))
            End Get
        End Property
    End Class

    ''' <summary>Reading the MCvMat headers that Ptr hands out and cvInitMatHeader writes.</summary>
    Friend Module MatHeaders
        Friend Function DepthOf(ByVal t As Type) As CvEnum.MAT_DEPTH
            If t Is GetType(Byte) Then Return CvEnum.MAT_DEPTH.CV_8U
            If t Is GetType(Single) Then Return CvEnum.MAT_DEPTH.CV_32F
            If t Is GetType(Double) Then Return CvEnum.MAT_DEPTH.CV_64F
            Throw New NotSupportedException("Matrix of " & t.Name)
        End Function

        Friend Function Read(ByVal p As IntPtr) As MCvMat
            Return CType(Marshal.PtrToStructure(p, GetType(MCvMat)), MCvMat)
        End Function

        Private Function ElemSize(ByVal depth As Integer) As Integer
            Select Case depth
                Case CvEnum.MAT_DEPTH.CV_8U : Return 1
                Case CvEnum.MAT_DEPTH.CV_32F : Return 4
                Case CvEnum.MAT_DEPTH.CV_64F : Return 8
            End Select
            Throw New NotSupportedException("depth " & depth)
        End Function

        ''' <summary>Element (row, col, channel) of the matrix at p, as Double.</summary>
        Friend Function GetValue(ByVal h As MCvMat, ByVal row As Integer, ByVal col As Integer, Optional ByVal channel As Integer = 0) As Double
            Dim depth As Integer = h.type And 7
            Dim channels As Integer = (h.type >> 3) + 1
            Dim addr As IntPtr = h.data + row * h.step + (col * channels + channel) * ElemSize(depth)
            Select Case depth
                Case CvEnum.MAT_DEPTH.CV_8U : Return Marshal.ReadByte(addr)
                Case CvEnum.MAT_DEPTH.CV_32F : Return BitConverter.ToSingle(BitConverter.GetBytes(Marshal.ReadInt32(addr)), 0)
                Case Else : Return BitConverter.Int64BitsToDouble(Marshal.ReadInt64(addr))
            End Select
        End Function

        Friend Sub SetValue(ByVal h As MCvMat, ByVal row As Integer, ByVal col As Integer, ByVal channel As Integer, ByVal value As Double)
            Dim depth As Integer = h.type And 7
            Dim channels As Integer = (h.type >> 3) + 1
            Dim addr As IntPtr = h.data + row * h.step + (col * channels + channel) * ElemSize(depth)
            Select Case depth
                Case CvEnum.MAT_DEPTH.CV_8U : Marshal.WriteByte(addr, CByte(Math.Max(0, Math.Min(255, Math.Round(value)))))
                Case CvEnum.MAT_DEPTH.CV_32F : Marshal.WriteInt32(addr, BitConverter.ToInt32(BitConverter.GetBytes(CSng(value)), 0))
                Case Else : Marshal.WriteInt64(addr, BitConverter.DoubleToInt64Bits(value))
            End Select
        End Sub

        Friend Function StepOf(ByVal cols As Integer, ByVal type As Integer) As Integer
            Return cols * ((type >> 3) + 1) * ElemSize(type And 7)
        End Function
    End Module

End Namespace

Namespace Global.Emgu.CV.Structure

    ''' <summary>The header handed out as Ptr: element type (depth + 8 * (channels - 1)), bytes a row, data, size.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure MCvMat
        Public type As Integer
        Public [step] As Integer
        Public refcount As IntPtr
        Public data As IntPtr
        Public rows As Integer
        Public cols As Integer
    End Structure

    Public Structure MCvPoint3D32f
        Public x As Single
        Public y As Single
        Public z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.x = x
            Me.y = y
            Me.z = z
        End Sub
    End Structure

    ''' <summary>Stop after max_iter iterations or when a step changes less than epsilon, as type says.</summary>
    Public Structure MCvTermCriteria
        Public type As Integer
        Public max_iter As Integer
        Public epsilon As Double

        Public Sub New(ByVal maxIteration As Integer, ByVal eps As Double)
            max_iter = maxIteration
            epsilon = eps
            type = CvEnum.TERMCRIT.CV_TERMCRIT_ITER Or CvEnum.TERMCRIT.CV_TERMCRIT_EPS
        End Sub
    End Structure

    Public Structure MCvScalar
        Public v0 As Double

        Public Sub New(ByVal v0 As Double)
            Me.v0 = v0
        End Sub
    End Structure

    ''' <summary>The colour type of a blue-green-red image.</summary>
    Public Structure Bgr
        Public Blue As Double
        Public Green As Double
        Public Red As Double
    End Structure

End Namespace

Namespace Global.Emgu.CV.CvEnum

    Public Enum TERMCRIT As Integer
        CV_TERMCRIT_ITER = 1
        CV_TERMCRIT_EPS = 2
    End Enum

    Public Enum MAT_DEPTH As Integer
        CV_8U = 0
        CV_32F = 5
        CV_64F = 6
    End Enum

    ''' <summary>What CalibrateCamera refines (the flags can be combined).</summary>
    <Flags()>
    Public Enum CALIB_TYPE As Integer
        CV_CALIB_USE_INTRINSIC_GUESS = 1
        CV_CALIB_FIX_ASPECT_RATIO = 2
        CV_CALIB_FIX_PRINCIPAL_POINT = 4
        CV_CALIB_ZERO_TANGENT_DIST = 8
        CV_CALIB_FIX_FOCAL_LENGTH = 16
        CV_CALIB_FIX_K1 = 32
        CV_CALIB_FIX_K2 = 64
        CV_CALIB_FIX_K3 = 128
    End Enum

End Namespace
