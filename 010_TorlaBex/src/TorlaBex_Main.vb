' Main form of a projection-warping tool: one partial class holding the state behind a WPF 3D
' scene that runs inside a Windows Forms form through an ElementHost. The state covers mesh
' bounds, a deformation control grid and its finer output mesh, undo history, camera calibration
' values, network clients and drawing toggles. The other partial parts read and change these
' public fields directly. MeToPrimary switches the form to full-screen output at the screen
' origin. It keeps the previous warp size so the objects in the scene can be checked against the
' new size.
Imports _3DTools
Imports Elvozo
Imports Elvozo.Visuals
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Security.Permissions
Imports System.Management
Imports System.Net.Dns
Imports System.Drawing.Drawing2D
Imports System.Windows.Media.Media3D
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.UI
Imports Emgu.CV.Structure
Imports Emgu.CV.CvCalibration
Imports Sellaza.Tools.Ui
Imports System.Runtime.InteropServices.GCHandleType
Imports System.Runtime.InteropServices.Marshal

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form


#Region "DLL Imports"

    ''' <summary>
    ''' Dialogs are created with the form and reused for every open, save and folder pick, so each
    ''' keeps its last settings between uses.
    ''' </summary>
    Friend WithEvents lfile As New OpenFileDialog

    Friend WithEvents sfile As New SaveFileDialog

    Friend WithEvents bfolder As New FolderBrowserDialog

    ''' <summary>
    ''' A GDI handle, such as one from Bitmap.GetHbitmap, is not freed by the garbage collector, and
    ''' this is the call that releases it.
    ''' </summary>
    Public Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean

#End Region

#Region "Global Vars"

    'Multip WPF Screen Setup
    ''' <summary>
    ''' The last applied orientation is kept separately, so a mode switch can tell whether the
    ''' orientation actually changed.
    ''' </summary>
    Public StrechedOrientation As String = "1:1"
    Public LastStrechedOrientation As String = "1:1"

    'Mesh Bounds
    Private _Top As Double = 10000
    ''' <summary>
    ''' Each limit starts on the wrong side of any normal coordinate: minimum-style fields (_Top,
    ''' _Left, _Back) at 10000 and maximum-style ones (_Bottom, _Right, _Front) at -10000. Until
    ''' real coordinates are folded in, _Left is greater than _Right, and that inverted pair is how
    ''' an unset box shows.
    ''' </summary>
    Private _Bottom As Double = -10000
    Private _Left As Double = 10000
    Private _Right As Double = -10000
    Private _Back As Double = 10000
    Private _Front As Double = -10000
    ''' <summary>
    ''' The centre values start at the origin and are separate from the limits above, so they stay
    ''' zero until something writes them.
    ''' </summary>
    Private _CenterX As Double = 0
    Private _CenterY As Double = 0
    Private _CenterZ As Double = 0


    Public SkipVerticalSelctionMode As VerticalSelectionMode = VerticalSelectionMode.None
    'preview mode

    Public ShowGizmo As Boolean = False
    Public Gizmo As New GizmoItem
    Public ShowGridLines As Boolean = True
    Public Grid As New WireGridVisual3D
    Public Origin As New WireCrossVisual3D

    Public ShowCenterGizmo As Boolean = True
    Public CenterGizmo As New GizmoItem


    ''' <summary>
    ''' Undo entries sit in a VB Collection, whose indexes start at 1, while the cursor below starts
    ''' at 0. UndoLevels holds the depth limit, 25 by default.
    ''' </summary>
    Public UndoRedoBuffer As New Collection
    Public UndoRedoBufferIndex As Integer = 0
    Private UndoLevels As Integer = 25

    'Camera Tracking
    Public MarkerCalibrationOverlay3DScene As Boolean = True
    Public MarkerSnapOnCreation As Boolean = True
    Public liveRecalibration As Boolean = False
    Public MarkerCol As New Collection
    Public CurrentMarkerName As String = ""
    Public MarkerIndex As Integer = 1
    Public ScreenPointCol As New Collection
    Public CalibrationID As Integer = 1
    Public CalibrationMode As String = "3d"

    ''' <summary>
    ''' POSIT pose estimation stops at whichever comes first: PositIterations passes, or a change
    ''' smaller than PositEPS.
    ''' </summary>
    Public FlagMode As Integer = 235
    Public PositIterations As Integer = 10000
    Public PositEPS As Single = 0.0001
    ''' <summary>
    ''' Starts at 0 and is only a meaningful reprojection error once a calibration has stored a
    ''' result here.
    ''' </summary>
    Public ReprojectionError As Double = 0

    Public CamCol As New Collection
    Public CurrentCamName As String = "Global Camera"
    Public CamIndex As Integer = 0

    Public MeshCol As New Collection
    Public CurrentMeshName As String = "Mesh1"
    Public MeshIndex As Integer = 1

    'PB Main Menu
    Public PBDomain As Integer = 0
    Public PBMenuReceiver As New PBMenuUDPReceiver
    Public PBMenuIPcollection As New Collection
    Private m_TCPClientOutstring As String = ""
    ''' <summary>
    ''' In VB the bound is the last index, so this receive buffer holds 2049 bytes (0 to 2048).
    ''' </summary>
    Private m_TCPClientIByte(2048) As Byte
    Private m_TCPClientIIndex As Integer = 0
    ''' <summary>
    ''' Sending and receiving use two separate UdpClient instances, so each socket can be set up and
    ''' closed on its own.
    ''' </summary>
    Private m_updsender As New System.Net.Sockets.UdpClient
    Private m_udpClient As New System.Net.Sockets.UdpClient


    'Warp Networking
    Public SessionCollection As New Collection
    Public ServerReceiveMode As ReceiveMode = ReceiveMode.ASCII
    Public WarpIPcollection As New Collection



    Public Rev As Integer = 224
    Public isWarp3D As Boolean = False
    Public advMode As Boolean = False
    Public isDebug As Boolean = False
    Public CurrentSavePath As String = ""

    'cursors
    Public WPFCurrentCursor As System.Windows.Input.Cursor


    '3d
    Public isShowwire As Boolean = True


    ''' <summary>
    ''' Off by default, so mask edits are not pushed onto an undo stack unless this is switched on.
    ''' </summary>
    Public MaskEnableUndoStack As Boolean = False

    'save var
    Public changesmade As Boolean = False
    Public exitwithsave As Boolean = False
    'selection selectionArea
    Dim selectionArea As rubberband = New rubberband(Me, rubberband.RubberBandStyle.DashedLine, Color.White)
    Public mouseEnd As Point
    Private meshDrawBrush As Brush = Brushes.White
    Private meshDrawPen As Pen = Pens.White
    Public BackfaceSelection As Boolean = False

    Public doDrawVertexBounds As Boolean = True
    Public doDrawVertexCross As Boolean = True
    Public doDrawBounds As Boolean = False
    Public doDrawMesh As Boolean = True
    Public doDrawMeshID As Boolean = False
    Public doDrawFFD As Boolean = True
    Public doDrawCam As Boolean = False
    Public doDrawCamPointer As Boolean = False
    Public doDraw3DMarker As Boolean = True
    Public doDraw3DMarkerIDs As Boolean = True
    Public doDrawHighLight As Boolean = True

    Public BorderPen As New Pen(Color.Gray)
    Public BorderPenWPF As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Gray)

    'Screen ID  ' used for identification
    Public ShowScreenID As Boolean = False

    'display settings
    Public DrawBackGround As Boolean = False
    Private m_bitBackGround As Bitmap
    ' Setting a new background disposes the one before, which holds its file open.
    Public Property bitBackGround As Bitmap
        Get
            Return m_bitBackGround
        End Get
        Set(value As Bitmap)
            If m_bitBackGround IsNot Nothing Then m_bitBackGround.Dispose()
            m_bitBackGround = value
        End Set
    End Property
    Public LocalIpString As String = "None"
    Public LocalIpIDString As String = "None"
    Public ShowIP As Boolean = False
    Public Precision As Double = 1
    Public Border As Boolean = True
    Private m_UseSoftSelection As Boolean = False
    Public SoftSelectionRange As Double = 0.001
    Public GridCol As Color = Color.White
    Public VertexSelectedCol As Color = Color.RoyalBlue
    Public VertexSoftSelectedCol As Color = Color.Yellow
    ''''''''application open main setting
    Public dmode As drawmode = drawmode.ffd
    Public smode As selectmode = selectmode.selection
    Public emode As editmode = editmode.position
    Dim mouseIsPressed As Boolean = False
    Public ctrlIsPressed As Boolean = False

    ' Status ''''''
    Public MeshType As Meshtypes = Meshtypes.FFDMesh

    ''' <summary>
    ''' InP is sized from NX and NY when the form is constructed: with 10 each, it runs 0 to 11, 12
    ''' points per axis. Changing NX later does not resize it; that takes a ReDim.
    ''' </summary>
    Public NX As Integer = 10 '     The number of control points on X
    Public NY As Integer = 10  '    The number of control points on Y
    ' The ef Mesh generated by modifying
    ' the control points
    Public InP(NX + 1, NY + 1) As XYZVector

    ''' <summary>
    ''' OutP is sized from these bounds at construction: 99 gives indexes 0 to 99, so 100 by 100
    ''' points. As with InP, later changes to the resolution leave the array size as it is.
    ''' </summary>
    Public ResolutionX As Integer = 99  '   The ef mesh resolution
    Public ResolutionY As Integer = 99
    ' The final mesh to be drawn
    Public OutP(ResolutionX, ResolutionY) As XYZVector

    'Dx Mesh Data
    Public DxNormals() As XYZVector
    ''' <summary>
    ''' Normal indices live in a WPF Int32Collection so they can be handed to WPF geometry as they
    ''' are, while faces and UVs use plain arrays.
    ''' </summary>
    Public DxNormalsIndices As System.Windows.Media.Int32Collection
    Public DxFaces() As TriangleFaceList
    Public DxUVs() As UVList


    Public AppCount As Integer = 0
    Public WindowsVersion As WinVersions = WinVersions.XP
    Public BackGroundTask As Boolean = False


    Public ProcessMode As String = "None"

    'Direct X Warp Points

    Public WarpWidth As Integer = 1024
    Public WarpHeight As Integer = 768
    Dim targetSizeW As Double = 16


    Public NatNetTrackingActive As Boolean

    Public PGB As New LoadSaveProgressBar
    Public CurrentFaceCount As Integer = 0


    ''' <summary>
    ''' A factor of 1 and offsets of 0 leave the mesh unchanged, so these are neutral until set.
    ''' </summary>
    Public Zfactor As Double = 1
    Public Aspectfactor As Double = 1
    Public XOffset As Double = 0
    Public YOffset As Double = 0
    Public ZOffset As Double = 0
    Public ShowInRenderer As Boolean = True

    Private CirclePoints() As PointF

    Public PlanarMode As Boolean = False

    Public doUpdateMorph As Boolean = False


#End Region

#Region "Scene set up (Wpf) "

    Private geometryModel3D As New GeometryModel3D
    Private ResultModel3DGroup As New Model3DGroup
    ''' <summary>
    ''' Each rotation turns about one fixed world axis and starts at 0 degrees. The angle is changed
    ''' later; the axis stays as set here.
    ''' </summary>
    Public RotationX As New AxisAngleRotation3D(New Vector3D(1, 0, 0), 0)
    Public RotationY As New AxisAngleRotation3D(New Vector3D(0, 1, 0), 0)
    Public RotationZ As New AxisAngleRotation3D(New Vector3D(0, 0, 1), 0)
    Public TranslateZ As New TranslateTransform3D
    Public XYZScale As New ScaleTransform3D

    'Vp2d  2D preview window and host
    Public WithEvents host As New System.Windows.Forms.Integration.ElementHost()
    ''' <summary>
    ''' The grid, canvases and overlays are WPF elements shown through the ElementHost above, which
    ''' is how WPF content appears in this WinForms form.
    ''' </summary>
    Public WithEvents wpfgrid As New System.Windows.Controls.Grid()
    Public WithEvents wpfCanvas As New System.Windows.Controls.Canvas
    Public WithEvents wpfOverlay As New System.Windows.Controls.Canvas
    Public WithEvents wpfWireOverlay As New System.Windows.Controls.Canvas
    Public wpfCrossHair As New CrossHair
    Public wpfIPlabel As New System.Windows.Controls.Label
    Public wpfIPlabelShadow As New System.Windows.Controls.Label
    Public wpfScreenIDlabel As New System.Windows.Controls.Label
    Public wpfScreenIDlabelShadow As New System.Windows.Controls.Label
    Public wpfMarkerLabel As New System.Windows.Controls.Label
    'Vp3d rendered 3d views
    Public WithEvents VP3d As New System.Windows.Controls.Viewport3D
    Public WithEvents VP3dOverlay As New System.Windows.Controls.Viewport3D
    Public WithEvents VPBorder As New System.Windows.Controls.Border
    Public VideoBrush As New System.Windows.Media.VisualBrush
    Public mat As New System.Windows.Media.Media3D.DiffuseMaterial
    Public matBG As New DiffuseMaterial
    Public Model As New ModelVisual3D

    Dim TransformGroup As New Transform3DGroup
    Public VideoScaleTransform As New System.Windows.Media.ScaleTransform

    Public TextureFile As String
    Public BGTextureFile As String

    Public imgBrush As New System.Windows.Media.ImageBrush
    Public imgBGBrush As New System.Windows.Media.ImageBrush
    Public imgMarkerOverlayBrush As New System.Windows.Media.ImageBrush
    Public maskBrush As New System.Windows.Media.VisualBrush

    'Camera settings for viewports and rendering
    Public WpfDirLight As New DirectionalLight
    Public WpfAmbiLight As New AmbientLight


    ''' <summary>
    ''' The default camera sits 25 units back on negative Z and looks at the origin.
    ''' </summary>
    Public CamX As Double = 0
    Public CamY As Double = 0
    Public CamZ As Double = -25
    Public CamLookX As Double = 0
    Public CamLookY As Double = 0
    Public CamLookZ As Double = 0
    Public CamFov As Double = 35.489


    Public Cam_Xoffset As Double = 0
    Public Cam_Yoffset As Double = 0
    Public Cam_Roll As Double = 0
    ''' <summary>
    ''' Near and far distances bound the depth range a perspective camera draws when these are
    ''' applied to it; geometry closer than 5 or beyond 50000 would be clipped.
    ''' </summary>
    Public Cam_NearPlane As Double = 5
    Public Cam_FarPlane As Double = 50000
    Public CamWidth As Double = 16
    Public CamHeight As Double = 10
    Public Cam_AspectMod As Double = 1

    'triangle drawing
    Private WpfWireBrush As New System.Windows.Media.ImageBrush
    Dim m_Skipmodel As Boolean

#End Region

    Public CurrentTextureBitmap As Bitmap = My.Resources.Grid
    Public UseImageBrush As Boolean = True
    Public VideoInputDevices() As String
    Public MEELisPlaying As Boolean = True
    'plays the video clip showing the body
    Public MEELDSVIDEO As New System.Windows.Controls.MediaElement


    Dim bimage As New System.Windows.Media.Imaging.BitmapImage
    '3d collections
    Dim triangleMesh As New MeshGeometry3D()
    Dim TriangleItems As TriangleItem()


    Private FFDwire As New ScreenSpaceLines3D
    Private FFDSoftwire As New ScreenSpaceLines3D
    Dim ShowFwire As Boolean = True
    Public Swire As New ScreenSpaceLines3D
    Public SVertex As New ScreenSpaceLines3D
    Public SSoftwire As New ScreenSpaceLines3D
    Dim ShowSwire As Boolean = True
    Dim ShowHostBG As Boolean = True
    Private CamWire As New ScreenSpaceLines3D
    Dim ShowCwire As Boolean = True


    Public CamExpP As New Point(0, 0)
    ''' <summary>
    ''' CamP1 to CamP4 are the corners of a 640 by 480 rectangle, matching CamSize: top-left,
    ''' top-right, bottom-left, bottom-right.
    ''' </summary>
    Private CamP1 As New Point(0, 0)
    Private CamP2 As New Point(640, 0)
    Private CamP3 As New Point(0, 480)
    Private CamP4 As New Point(640, 480)
    Public CamSize As New Size(640, 480)

    Private WireVisual As New ModelVisual3D
    Private WireframeModelGroup As New Model3DGroup
    Private Wireframe As Model3D
    Private WireBBVisual As New ModelVisual3D
    Private WireBBModelGroup As New Model3DGroup
    Private WireBB As Model3D

    Dim MuteWire3ds As Boolean = False
    Dim MuteWireVisual3ds As Boolean = False
    Dim UpdateSelectedWireFrame As Boolean = False
    Private WireSelectedVisual As New ModelVisual3D
    Private WireSelectedModelGroup As New Model3DGroup
    Private WireSelected As Model3D

    'Transform stuff

    'Axis Locks

    Public FineTune As Boolean = False
    '_--------------mask mode''''''
    Dim SomeThingHit As Boolean = False


    Public hitResultsList As New ArrayList
    Public SelectedRegionList As New ArrayList



    Dim ExportingCamLookup As Boolean = False
    Public StopExporting As Boolean = False
    Dim sw As New System.Diagnostics.Stopwatch
    '_-----------------------'''''''''''''''''''''''''''''''




    Dim m_location As New System.Windows.Point

    ''' <summary>
    ''' Shared, so every instance of this form uses one skinning object.
    ''' </summary>
    Public Shared skin As New Sellaza.Interop.Wbocx.Skinning()

    ''' <summary>
    ''' InitializeComponent builds the designer controls, so it has to run before any code touches
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Switches to primary output: sets the 1:1 orientation and leaves stretched mode. It then
    ''' maximises the form at the screen origin, resizes the warp, host and camera to the form, and
    ''' passes the old warp size on so scene objects can be checked.
    ''' </summary>
    Public Sub MeToPrimary()
        StrechedOrientation = "1:1"
        Dim a, b As Integer
        ' The orientation was just set to "1:1", so the prompt appears only when the last applied
        ' one was different. OK rebuilds a 1:1 planar mapping; Cancel keeps the current warp
        ' object.
        If StrechedOrientation <> LastStrechedOrientation Then
            Dim c As System.Windows.Forms.DialogResult = Sellaza.Tools.Ui.MsgBox.Show("Do you want to create a new warp object?", "Display Mode Change", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            If c = System.Windows.Forms.DialogResult.OK Then
                planarMap1to1()
            Else
            End If
        End If
        ' Recorded whether or not the user agreed, so calling this again in the same mode does not
        ' prompt a second time.
        LastStrechedOrientation = StrechedOrientation
        StrechedMode = False
        Me.Text = CStr(AppCount) & " | PB Warper - Primary Output"
        Location = New Point(0, 0)
        ' Going to Normal first makes the following Maximized a real state change even if the form
        ' was already maximised, so the form fills the screen at the new location.
        WindowState = FormWindowState.Normal
        WindowState = FormWindowState.Maximized
        ' The old warp size is saved before being overwritten. For example, going from 1024 by 768
        ' to a form maximised at 1920 by 1080 gives a=1024, b=768 and WarpWidth=1920.
        a = WarpWidth
        b = WarpHeight
        WarpWidth = Me.Width
        WarpHeight = Me.Height
        host.Size = New Size(Me.Width, Me.Height)
        ' The camera's width and height follow the host, which was just sized to the form, so the
        ' view's aspect matches the output.
        CamWidth = host.Width
        CamHeight = host.Height
        My.Forms.MaskCanvas.ReInitCanvasBrush(1)
        ' Receives the old size as a and b, while the new size is already in WarpWidth and
        ' WarpHeight.
        CheckObjOnDisplayModeChanged(a, b, False, False)
    End Sub

End Class
