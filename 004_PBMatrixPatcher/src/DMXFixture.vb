' Models one fixture on a patch grid and on a map view: a grid of pixel records held in a
' Collection under 1-based "x,y" keys, added row by row, plus a position, cell size, stretched
' drawing size and rotation for each view. Initialize or InitializePixelList fills the grid. The
' four Update…Image methods, CheckBorders, the Calculate… methods and both string generators then
' all read those keyed cells, so the grid must cover Size before any of them run on a DMX fixture.
' ImagePoints and the Calculate… methods turn grid units into rotated screen or patch points,
' adding the shared Main.Viewoffset where asked. The rotate and mirror methods rebuild the grid
' from a serialized snapshot. GenerateFixtureString writes a protocol header, static channel
' values and one line per colour channel, and recalculates patch locations first so its pixel
' indexes are current.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

''' <summary>
''' Marked Serializable because Clone and Snapshot copy the whole object through BinaryFormatter, so
''' every field type must serialize too, including the objects stored in the Collection and the
''' bitmaps.
''' </summary>
<Serializable()> Public Class DMXFixture
    Implements ICloneable

    ''' <summary>
    ''' False marks a flat image rather than a pixel grid. Rendering, ShowDMXOrder, the patch
    ''' location calculation and both string generators branch on this flag, and the rotate and
    ''' mirror methods carry it over from their snapshot.
    ''' </summary>
    Private m_isDMXFixture As Boolean = False
    Private m_Manufacturer As String
    Private m_Name As String 'RGBW Moving Bar 16 LED
    Private m_Alias As String
    Private m_DMXChannelCount As Integer
    ''' <summary>
    ''' First DMX channel of the fixture. GenerateFixtureString writes a pixel channel as ID +
    ''' channel index + StartAddress − 1, and a static value's channel as its offset + StartAddress.
    ''' </summary>
    Private m_StartAddress As Integer
    Private m_ArtnetSubnet As Integer
    Private m_ArtnetDMXUniverse As Integer
    ''' <summary>
    ''' Written as the "IP:" line of GenerateFixtureString. The setter also extracts a numeric port
    ''' from a host:port form into m_Port.
    ''' </summary>
    Private m_TargetIP As String = "2.255.255.255"
    ''' <summary>
    ''' Empty means no adapter is named. GenerateFixtureString then omits the "NA:" line and uses
    ''' "Any Adapter Sync" as the KiNet sync key.
    ''' </summary>
    Private m_ArtnetAdapter As String = ""
    Private m_DmxProtocol As DMXProtocols = DMXProtocols.ArtNet

    ''' <summary>
    ''' Top-left corner in grid units, one for the patch view and one for the map view. The
    ''' ImagePoints methods multiply it by the grid spacing, and the Calculate… methods use it
    ''' unscaled as the patch or map origin.
    ''' </summary>
    Private m_Position As PointF
    Private m_MapPosition As PointF

    ''' <summary>
    ''' Cell counts of the grid. Assigning Size or MapSize through their properties also resets the
    ''' matching drawing size, which drops any stretch.
    ''' </summary>
    Private m_Size As Size
    Private m_MapSize As Size
    Public InitDrawingSizeWidth As Integer
    Public InitDrawingSizeHeight As Integer

    ''' <summary>
    ''' Grid size after any stretch, still in grid units. When DrawingSize equals Size, each cell
    ''' spans one grid step; Size 4x2 with DrawingSize 8x4 makes each cell two steps wide and two
    ''' high.
    ''' </summary>
    Private m_DrawingSize As SizeF
    Private m_MapDrawingSize As SizeF

    ''' <summary>
    ''' Degrees, applied about the centre of the drawn rectangle by RotateRect and RotateRectF.
    ''' </summary>
    Private m_Rotation As Double
    Private m_MapRotation As Double
    ''' <summary>
    ''' Pixel records under keys "x,y" with x and y from 1. CalculateDMXPixelLocationsInPatch also
    ''' reads them by 1-based position, and GenerateFixtureString tests the last position, so
    ''' records must stay in row order, y outer and x inner, as every Initialize method adds them.
    ''' </summary>
    Private m_PixelList As New Collection
    ''' <summary>
    ''' Four cached renderings: patch and map, each in a normal and a selected version. Image and
    ''' MapImage choose within a pair according to Selected.
    ''' </summary>
    Private m_Image As Bitmap
    Private m_MapImage As Bitmap
    Private m_SelectedImage As Bitmap
    Private m_MapSelectedImage As Bitmap
    Private m_isSelected As Boolean
    Private m_fixtureCol As Color = Color.FromArgb(255, 114, 129, 151)
    Private m_pixelCol As Color = Color.FromArgb(255, 65, 105, 225)
    Private m_borderCol As Color = Color.Red
    Private m_selectionCol As Color = Color.Red
    ''' <summary>
    ''' Only the ShowDMXOrder setter writes this, and it never stores True for a flat image.
    ''' </summary>
    Private m_showDMXOrder As Boolean
    Private m_index As String

    Public Hidden As Boolean = False

    ''' <summary>
    ''' When True, Clone leaves a flat image's bitmaps in place so that the copy carries them.
    ''' </summary>
    Public KeepImagesOnClone As Boolean = False

    ''' <summary>
    ''' Lines separated by LF, each in the form "offset,level". GenerateFixtureString turns each
    ''' valid line into one fixed-value "Fi:" line.
    ''' </summary>
    Private m_StaticDMXValues As String = ""


    ''' <summary>
    ''' Filled only by the TargetIP setter, from the part after a single colon.
    ''' </summary>
    Private m_Port As String = ""
    ''' <summary>
    ''' Written unchanged after "HWPort:" in KiNet v2 output.
    ''' </summary>
    Private m_KiNetPhysicalPort As String = "-1"
    Private m_ColorDepth As String = "8"

    ''' <summary>
    ''' Selects "ChromAsic:1" or "ChromAsic:0" in KiNet v2 output.
    ''' </summary>
    Private m_ChromASIC As Boolean = False
    ''' <summary>
    ''' For KiNet v2, switches GenerateFixtureString to the form that adds a broadcast "IP:" line
    ''' and "KiNetFrame:1" once for each sync key.
    ''' </summary>
    Private m_KiSync As Boolean = False

    Private m_lastGridspace As Single

    ''' <summary>
    ''' Corner buffers reused by the ImagePoints methods. Each call ReDims its buffer to four slots,
    ''' and the drawing variants then trim the result to three.
    ''' </summary>
    Private m_imageCorners(3) As PointF
    Private m_Map_imageCorners(3) As PointF

    ''' <summary>
    ''' Results of the Calculate… methods, one rounded point per cell in row order. PatchLocations
    ''' is filled only on the flat-grid branch; MapLocations is filled on every call of
    ''' CalculateDMXPixelLocationsInMap.
    ''' </summary>
    Public PatchLocations() As Point
    Public MapLocations() As Point

    ''' <summary>
    ''' Start values kept for callers. Of these, only MapDrawingStartSize is read in this class: a
    ''' 0x0 value stops the map bitmaps from being redrawn.
    ''' </summary>
    Private m_DrawingStartSize As Size
    Private m_MapDrawingStartSize As Size
    Private m_PositionStart As PointF
    Private m_MapPositionStart As PointF
    Private m_RotationStart As Double
    Private m_MapRotationStart As Double

    ''' <summary>
    ''' Returns the live collection, so any change a caller makes through it changes this fixture's
    ''' pixels directly.
    ''' </summary>
    Public ReadOnly Property PixelList As Collection
        Get
            Return m_PixelList
        End Get
    End Property

    ''' <summary>
    ''' Shared output buffer: both string generators reset it, build their text in it, and return
    ''' it.
    ''' </summary>
    Private m_infostring As String

    ''' <summary>
    ''' For a flat image, this first changes the source object itself: its pixel list is cleared
    ''' and, unless KeepImagesOnClone is set, its bitmap references are dropped. The snapshot then
    ''' copies that state, so the copy starts with no pixel records. A DMX fixture is copied whole
    ''' and the source is not touched.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        If Not IsDMXFixture Then
            If Not KeepImagesOnClone Then
                DisposeAllImages()
            End If
            m_PixelList.Clear()
        End If

        Return Snapshot()
    End Function

    ' The BinaryFormatter copy that Clone returns, without Clone's clearing of pixels and images.
    Private Function Snapshot() As DMXFixture
        Dim ms As New MemoryStream
        Dim bf As New BinaryFormatter
        bf.Serialize(ms, Me)
        ' Rewinds the stream after writing; Deserialize would otherwise start at the end and find
        ' no data.
        ms.Position = 0
        Dim obj As DMXFixture = CType(bf.Deserialize(ms), DMXFixture)
        ms.Close()
        Return obj
    End Function

    Public Property IsDMXFixture() As Boolean
        Get
            Return m_isDMXFixture
        End Get
        Set(ByVal value As Boolean)
            m_isDMXFixture = value
        End Set
    End Property

    Public Property Manufacturer() As String
        Get
            Return m_Manufacturer
        End Get
        Set(ByVal value As String)
            m_Manufacturer = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
    Public Property AliasName() As String
        Get
            Return m_Alias
        End Get
        Set(ByVal value As String)
            m_Alias = value
        End Set
    End Property
    Public Property index() As String
        Get
            Return m_index
        End Get
        Set(ByVal value As String)
            m_index = value
        End Set
    End Property
    Public Property DMXChannelCount() As Integer
        Get
            Return m_DMXChannelCount
        End Get
        Set(ByVal value As Integer)
            m_DMXChannelCount = value
        End Set
    End Property
    Public Property StartAddress() As Integer
        Get
            Return m_StartAddress
        End Get
        Set(ByVal value As Integer)
            m_StartAddress = value
        End Set
    End Property
    Public Property ArtnetSubnet() As Integer
        Get
            Return m_ArtnetSubnet
        End Get
        Set(ByVal value As Integer)
            m_ArtnetSubnet = value
        End Set
    End Property
    Public Property ArtnetDMXUniverse() As Integer
        Get
            Return m_ArtnetDMXUniverse
        End Get
        Set(ByVal value As Integer)
            m_ArtnetDMXUniverse = value
        End Set
    End Property
    Public Property StaticDMXValues() As String
        Get
            Return m_StaticDMXValues
        End Get
        Set(ByVal value As String)
            m_StaticDMXValues = value
        End Set
    End Property
    Public Property TargetIP() As String
        Get
            Return m_TargetIP
        End Get
        Set(ByVal value As String)
            m_TargetIP = value
            ' Clears the port before parsing, so a value without a port never keeps the port of an
            ' earlier value. For example, "host:5000" yields "5000", while "host:abc" and any
            ' value containing two colons leave the port empty.
            m_Port = ""
            If m_TargetIP.Contains(":") Then
                Dim sp() As String = m_TargetIP.Split(":"c)
                If sp.Length = 2 AndAlso IsNumeric(sp(1)) Then
                    m_Port = sp(1)
                End If
            End If
        End Set
    End Property
    Public Property KiNetPhysicalPort() As String
        Get
            Return m_KiNetPhysicalPort
        End Get
        Set(ByVal value As String)
            m_KiNetPhysicalPort = value
        End Set
    End Property
    Public Property ColorDepth() As String
        Get
            Return m_ColorDepth
        End Get
        Set(ByVal value As String)
            m_ColorDepth = value
        End Set
    End Property
    Public Property ChromASIC() As Boolean
        Get
            Return m_ChromASIC
        End Get
        Set(ByVal value As Boolean)
            m_ChromASIC = value
        End Set
    End Property
    Public Property ArtnetAdapter() As String
        Get
            Return m_ArtnetAdapter
        End Get
        Set(ByVal value As String)
            m_ArtnetAdapter = value
        End Set
    End Property
    ''' <summary>
    ''' DMXProtocolStr and GenerateFixtureString each map these three values to their own texts.
    ''' </summary>
    Public Enum DMXProtocols
        ArtNet
        KiNetv1
        KiNetv2
    End Enum

    Public Property DmxProtocol() As DMXProtocols
        Get
            Return m_DmxProtocol
        End Get
        Set(ByVal value As DMXProtocols)
            m_DmxProtocol = value
        End Set
    End Property

    ''' <summary>
    ''' Display text for the protocol. A value outside the three members returns an empty string.
    ''' </summary>
    Public ReadOnly Property DMXProtocolStr() As String
        Get
            Select Case m_DmxProtocol
                Case DMXProtocols.ArtNet
                    Return "Art-Net"
                Case DMXProtocols.KiNetv1
                    Return "KiNet V1"
                Case DMXProtocols.KiNetv2
                    Return "KiNet V2"
            End Select
            Return ""
        End Get
    End Property

    Public Property KiSync() As Boolean
        Get
            Return m_KiSync
        End Get
        Set(ByVal value As Boolean)
            m_KiSync = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes follow Selected. While the fixture is selected, assigning Image replaces
    ''' the selected rendering and leaves the normal one unchanged.
    ''' </summary>
    Public Property Image() As Bitmap
        Get
            If m_isSelected Then
                Return m_SelectedImage
            Else
                Return m_Image
            End If
        End Get
        Set(ByVal value As Bitmap)
            If m_isSelected Then
                m_SelectedImage = value
            Else
                m_Image = value
            End If
        End Set
    End Property
    Public Property MapImage() As Bitmap
        Get
            If m_isSelected Then
                Return m_MapSelectedImage
            Else
                Return m_MapImage
            End If
        End Get
        Set(ByVal value As Bitmap)
            If m_isSelected Then
                m_MapSelectedImage = value
            Else
                m_MapImage = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' These four return the named bitmap whatever Selected holds, unlike Image and MapImage.
    ''' </summary>
    Public ReadOnly Property PixelImageOnly As Bitmap
        Get
            Return m_Image
        End Get
    End Property

    Public ReadOnly Property PixelImageSelectedOnly As Bitmap
        Get
            Return m_SelectedImage
        End Get
    End Property

    Public ReadOnly Property MapImageOnly As Bitmap
        Get
            Return m_MapImage
        End Get
    End Property

    Public ReadOnly Property MapImageSelectedOnly As Bitmap
        Get
            Return m_MapSelectedImage
        End Get
    End Property

    ''' <summary>
    ''' Drops the four bitmap references so the bitmaps can be collected. Clone calls this for flat
    ''' images, after which Image and MapImage return Nothing until the images are re-rendered.
    ''' </summary>
    Public Sub DisposeAllImages()
        m_Image = Nothing
        m_SelectedImage = Nothing
        m_MapImage = Nothing
        m_MapSelectedImage = Nothing
    End Sub

    ''' <summary>
    ''' Returns the screen corners used to draw the patch image. The corners are scaled by
    ''' gridspace, shifted by Main.Viewoffset unless ignoreViewOffset is set, and rotated about
    ''' their centre. For example, Position (2,3), gridspace 10, DrawingSize 4x2 and Viewoffset
    ''' (5,5) give top-left (25,35), top-right (65,35) and bottom-left (25,55), which rotation 0
    ''' leaves unchanged.
    ''' </summary>
    Public Function ImagePoints(gridspace As Single, Optional ignoreViewOffset As Boolean = False) As PointF()
        ReDim m_imageCorners(3)

        m_lastGridspace = gridspace
        If Not ignoreViewOffset Then
            ' The corners are built as Point, so each coordinate is rounded to a whole number
            ' before rotation.
            m_imageCorners(0) = New Point(Position.X * gridspace + Main.Viewoffset.X, Position.Y * gridspace + Main.Viewoffset.Y)
            m_imageCorners(1) = New Point(Position.X * gridspace + DrawingSize.Width * gridspace + Main.Viewoffset.X, Position.Y * gridspace + Main.Viewoffset.Y)
            m_imageCorners(2) = New Point(Position.X * gridspace + Main.Viewoffset.X, Position.Y * gridspace + DrawingSize.Height * gridspace + Main.Viewoffset.Y)
            m_imageCorners(3) = New Point(Position.X * gridspace + DrawingSize.Width * gridspace + Main.Viewoffset.X, Position.Y * gridspace + DrawingSize.Height * gridspace + Main.Viewoffset.Y)

            ' RotateRect takes the unrotated rectangle's corner and size, so the turn happens
            ' about its centre. In the example above, that centre is (25 + 40/2, 35 + 20/2) = (45,
            ' 45).
            m_imageCorners = RotateRect(Rotation, Position.X * gridspace + Main.Viewoffset.X, Position.Y * gridspace + Main.Viewoffset.Y, CInt(DrawingSize.Width * gridspace), CInt(DrawingSize.Height * gridspace), m_imageCorners)
            ' Drops the rotated bottom-right corner. The three points kept, top-left, top-right
            ' and bottom-left, fix the parallelogram the image is drawn into.
            ReDim Preserve m_imageCorners(2)
            Return m_imageCorners
        Else
            ' Same corners without the view offset, giving positions in unscrolled grid space.
            m_imageCorners(0) = New Point(Position.X * gridspace, Position.Y * gridspace)
            m_imageCorners(1) = New Point(Position.X * gridspace + DrawingSize.Width * gridspace, Position.Y * gridspace)
            m_imageCorners(2) = New Point(Position.X * gridspace, Position.Y * gridspace + DrawingSize.Height * gridspace)
            m_imageCorners(3) = New Point(Position.X * gridspace + DrawingSize.Width * gridspace, Position.Y * gridspace + DrawingSize.Height * gridspace)

            m_imageCorners = RotateRect(Rotation, Position.X * gridspace, Position.Y * gridspace, CInt(DrawingSize.Width * gridspace), CInt(DrawingSize.Height * gridspace), m_imageCorners)
            ReDim Preserve m_imageCorners(2)
            Return m_imageCorners
        End If
    End Function

    ''' <summary>
    ''' Builds the same corners as ImagePoints with the view offset, but swaps slots 2 and 3 and
    ''' keeps all four. The points therefore run round the rectangle (top-left, top-right,
    ''' bottom-right, bottom-left), a polygon that does not cross itself, suitable for testing
    ''' whether a point lies inside.
    ''' </summary>
    Public Function ImagePointsSelectionCheck(gridspace As Single) As PointF()
        ReDim m_imageCorners(3)

        m_lastGridspace = gridspace
        m_imageCorners(0) = New Point(Position.X * gridspace + Main.Viewoffset.X, Position.Y * gridspace + Main.Viewoffset.Y)
        m_imageCorners(1) = New Point(Position.X * gridspace + DrawingSize.Width * gridspace + Main.Viewoffset.X, Position.Y * gridspace + Main.Viewoffset.Y)
        m_imageCorners(3) = New Point(Position.X * gridspace + Main.Viewoffset.X, Position.Y * gridspace + DrawingSize.Height * gridspace + Main.Viewoffset.Y)
        m_imageCorners(2) = New Point(Position.X * gridspace + DrawingSize.Width * gridspace + Main.Viewoffset.X, Position.Y * gridspace + DrawingSize.Height * gridspace + Main.Viewoffset.Y)

        m_imageCorners = RotateRect(Rotation, Position.X * gridspace + Main.Viewoffset.X, Position.Y * gridspace + Main.Viewoffset.Y, CInt(DrawingSize.Width * gridspace), CInt(DrawingSize.Height * gridspace), m_imageCorners)
        Return m_imageCorners
    End Function

    ''' <summary>
    ''' Map-view twin of ImagePoints: the same steps with MapPosition, MapDrawingSize and
    ''' MapRotation. It writes its own corner buffer, so corners computed for the patch stay intact.
    ''' </summary>
    Public Function Map_ImagePoints(gridspace As Single, Optional ignoreViewOffset As Boolean = False) As PointF()
        ReDim m_Map_imageCorners(3)

        m_lastGridspace = gridspace
        If Not ignoreViewOffset Then
            m_Map_imageCorners(0) = New Point(MapPosition.X * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + Main.Viewoffset.Y)
            m_Map_imageCorners(1) = New Point(MapPosition.X * gridspace + MapDrawingSize.Width * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + Main.Viewoffset.Y)
            m_Map_imageCorners(2) = New Point(MapPosition.X * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + MapDrawingSize.Height * gridspace + Main.Viewoffset.Y)
            m_Map_imageCorners(3) = New Point(MapPosition.X * gridspace + MapDrawingSize.Width * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + MapDrawingSize.Height * gridspace + Main.Viewoffset.Y)

            m_Map_imageCorners = RotateRect(MapRotation, MapPosition.X * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + Main.Viewoffset.Y, CInt(MapDrawingSize.Width * gridspace), CInt(MapDrawingSize.Height * gridspace), m_Map_imageCorners)
            ReDim Preserve m_Map_imageCorners(2)
            Return m_Map_imageCorners
        Else
            m_Map_imageCorners(0) = New Point(MapPosition.X * gridspace, MapPosition.Y * gridspace)
            m_Map_imageCorners(1) = New Point(MapPosition.X * gridspace + MapDrawingSize.Width * gridspace, MapPosition.Y * gridspace)
            m_Map_imageCorners(2) = New Point(MapPosition.X * gridspace, MapPosition.Y * gridspace + MapDrawingSize.Height * gridspace)
            m_Map_imageCorners(3) = New Point(MapPosition.X * gridspace + MapDrawingSize.Width * gridspace, MapPosition.Y * gridspace + MapDrawingSize.Height * gridspace)

            m_Map_imageCorners = RotateRect(MapRotation, MapPosition.X * gridspace, MapPosition.Y * gridspace, CInt(MapDrawingSize.Width * gridspace), CInt(MapDrawingSize.Height * gridspace), m_Map_imageCorners)
            ReDim Preserve m_Map_imageCorners(2)
            Return m_Map_imageCorners
        End If
    End Function

    ''' <summary>
    ''' Map-view twin of ImagePointsSelectionCheck, with the same slot swap that gives a four-point
    ''' outline for hit testing.
    ''' </summary>
    Public Function Map_ImagePointsSelectionCheck(gridspace As Single) As PointF()
        ReDim m_Map_imageCorners(3)
        m_lastGridspace = gridspace

        m_Map_imageCorners(0) = New Point(MapPosition.X * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + Main.Viewoffset.Y)
        m_Map_imageCorners(1) = New Point(MapPosition.X * gridspace + MapDrawingSize.Width * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + Main.Viewoffset.Y)
        m_Map_imageCorners(3) = New Point(MapPosition.X * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + MapDrawingSize.Height * gridspace + Main.Viewoffset.Y)
        m_Map_imageCorners(2) = New Point(MapPosition.X * gridspace + MapDrawingSize.Width * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + MapDrawingSize.Height * gridspace + Main.Viewoffset.Y)

        m_Map_imageCorners = RotateRect(MapRotation, MapPosition.X * gridspace + Main.Viewoffset.X, MapPosition.Y * gridspace + Main.Viewoffset.Y, CInt(MapDrawingSize.Width * gridspace), CInt(MapDrawingSize.Height * gridspace), m_Map_imageCorners)
        Return m_Map_imageCorners
    End Function

    ''' <summary>
    ''' Computes where each cell lands in the patch, in unscaled grid units. A DMX fixture stores
    ''' the result in each pixel's LocationInPatch; a flat image, or any fixture when
    ''' overrideIsDmxFixture is True, fills PatchLocations instead. Each cell is scaled by
    ''' DrawingSize / Size from Position, then rotated by Rotation about the rectangle's centre,
    ''' then rounded.
    ''' </summary>
    Public Sub CalculateDMXPixelLocationsInPatch(Optional overrideIsDmxFixture As Boolean = False)


        ' One slot per cell. With a zero width or height, the array is empty and none of the loops
        ' below run.
        Dim pixels(Size.Width * Size.Height - 1) As PointF
        Dim count As Integer = 0

        ' overrideIsDmxFixture forces the flat-grid branch even for a DMX fixture, so only
        ' PatchLocations changes and no pixel's LocationInPatch is touched.
        If IsDMXFixture And Not overrideIsDmxFixture Then
            For y = 0 To Size.Height - 1
                For x = 0 To Size.Width - 1
                    ' Reads the (count+1)-th record, which relies on row-order insertion, and uses
                    ' its 1-based Position. For example, Position (10,5), Size 4x2, DrawingSize
                    ' 8x4 and a pixel at (3,2) give X = 10 + 2·8/4 = 14 and Y = 5 + 1·4/2 = 7.
                    pixels(count) = New Point(Position.X + (CType(m_PixelList(count + 1), DMXPixel).Position.X - 1) * DrawingSize.Width / Size.Width, Position.Y + (CType(m_PixelList(count + 1), DMXPixel).Position.Y - 1) * DrawingSize.Height / Size.Height())

                    count += 1
                Next
            Next
            'Rotate Pixel Location
            pixels = RotateRectF(Rotation, CInt(Position.X), CInt(Position.Y), CInt((DrawingSize.Width - 1)), CInt((DrawingSize.Height - 1)), pixels)

            ' count restarts so the rotated points, which come back in input order, match their
            ' pixels again. The rotation above turns them about (Position.X + (DrawingSize.Width −
            ' 1)/2, Position.Y + (DrawingSize.Height − 1)/2), which is (13.5, 6.5) in the example.
            count = 0
            For y = 0 To Size.Height - 1
                For x = 0 To Size.Width - 1
                    ' New Point rounds the location to whole patch cells. GenerateFixtureString
                    ' turns this location into a 1-based patch index.
                    CType(m_PixelList(count + 1), DMXPixel).LocationInPatch = New Point(pixels(count).X, pixels(count).Y)

                    count += 1
                Next
            Next
        Else
            'Not a DMX fixture (flat image only)
            ReDim PatchLocations(Size.Width * Size.Height - 1)
            Dim pixLength As Integer = m_PixelList.Count
            For y = 0 To Size.Height - 1
                For x = 0 To Size.Width - 1
                    ' The flat branch uses 0-based cell offsets instead of stored pixel positions,
                    ' so cell (0,0) lands exactly on Position.
                    PatchLocations(count) = New Point(x, y)
                    pixels(count) = New Point(Position.X + PatchLocations(count).X * DrawingSize.Width / Size.Width, Position.Y + PatchLocations(count).Y * DrawingSize.Height / Size.Height)

                    count += 1
                Next
            Next

            'Rotate Pixel Location
            pixels = RotateRectF(Rotation, CInt(Position.X), CInt(Position.Y), CInt((DrawingSize.Width - 1)), CInt((DrawingSize.Height - 1)), pixels)

            count = 0
            For y = 0 To Size.Height - 1
                For x = 0 To Size.Width - 1
                    ' CInt rounds to the nearest whole number, and exact halves go to the even
                    ' neighbour.
                    PatchLocations(count) = New Point(CInt(pixels(count).X), CInt(pixels(count).Y))

                    count += 1
                Next
            Next

        End If
    End Sub

    ''' <summary>
    ''' Map counterpart of the flat branch. It builds a 0-based grid over MapSize, scales it by
    ''' MapDrawingSize, offsets it by MapPosition and rotates it by MapRotation about the map
    ''' rectangle's centre. Pixel records are not consulted.
    ''' </summary>
    Public Sub CalculateDMXPixelLocationsInMap()

        ' The loops fill MapLocations in MapSize cell order into an array sized from Size, so
        ' MapSize must not have more cells than Size.
        ReDim MapLocations(Size.Width * Size.Height - 1)
        Dim pixels(MapSize.Width * MapSize.Height - 1) As PointF
        Dim count As Integer = 0

        For i = 0 To MapSize.Height - 1
            For x = 0 To MapSize.Width - 1
                ' For example, MapPosition (0,0), MapSize 4x2, MapDrawingSize 8x2 and cell x = 3,
                ' i = 1 give (6, 1) before rotation.
                pixels(count) = New Point(MapPosition.X + x * MapDrawingSize.Width / MapSize.Width(), MapPosition.Y + i * MapDrawingSize.Height / MapSize.Height)
                count += 1
            Next
        Next
        'Rotate Pixel Location
        pixels = RotateRectF(MapRotation, CInt(MapPosition.X), CInt(MapPosition.Y), CInt((MapDrawingSize.Width - 1)), CInt((MapDrawingSize.Height - 1)), pixels)

        count = 0
        For i = 0 To MapSize.Height - 1
            For x = 0 To MapSize.Width - 1
                MapLocations(count) = New Point(pixels(count).X, pixels(count).Y)

                count += 1
            Next
        Next
    End Sub


    ''' <summary>
    ''' Turns each point about (locx + width/2, locy + height/2) by Angle degrees, working on a copy
    ''' so the input array is left unchanged. Each point is first rounded to whole numbers through
    ''' Point. On the centred offsets, the rotation step gives x' = x·cos Angle − y·sin Angle and y'
    ''' = x·sin Angle + y·cos Angle, so Angle 90 turns the offset (1,0) into (0,1). The result keeps
    ''' the input order.
    ''' </summary>
    Private Function RotateRect(Angle As Double, locx As Integer, locy As Integer, width As Integer, height As Integer, InPoints() As PointF) As PointF()
        Dim tmpOutCorners(InPoints.Length - 1) As PointF

        'make temporaryStartImageCorners
        For i As Integer = 0 To InPoints.Length - 1
            tmpOutCorners(i) = New Point(InPoints(i).X, InPoints(i).Y)
        Next

        ' Centre of the unrotated rectangle; for example, locx 25 and width 40 give cx 45.
        Dim cx As Single = CSng(locx + width / 2.0)
        Dim cy As Single = CSng(locy + height / 2.0)

        For k As Long = 0 To tmpOutCorners.Length - 1
            tmpOutCorners(k).X -= cx
            tmpOutCorners(k).Y -= cy
        Next

        ' Negated and converted to radians in Single precision, so right angles give sines and
        ' cosines with tiny non-zero errors, such as a cosine near 0 instead of exactly 0 at 90
        ' degrees.
        Dim RotatePiDegree As Single = CSng(-1 * Angle * Math.PI / 180)
        ' rotate counterclockwise by Angle degrees.
        Dim ss As Single = CSng(Math.Sin(RotatePiDegree))
        Dim cc As Single = CSng(Math.Cos(RotatePiDegree))
        For k As Long = 0 To tmpOutCorners.Length - 1
            Dim X As Single = tmpOutCorners(k).X
            Dim Y As Single = tmpOutCorners(k).Y
            tmpOutCorners(k).X = X * cc + Y * ss
            tmpOutCorners(k).Y = -X * ss + Y * cc
        Next

        ' translate back.
        For k As Long = 0 To tmpOutCorners.Length - 1
            ' Adds back the same centre, recomputed from the arguments, so the shape turns in
            ' place rather than about the origin.
            tmpOutCorners(k).X += CSng(locx + width / 2.0)
            tmpOutCorners(k).Y += CSng(locy + height / 2.0)
        Next

        'Inverse order to resolve lines are crossing
        Dim outpoints(tmpOutCorners.Length - 1) As PointF
        For k As Long = 0 To tmpOutCorners.Length - 1
            outpoints(k) = tmpOutCorners(tmpOutCorners.Length - 1 - k)
        Next

        Return tmpOutCorners


    End Function

    ''' <summary>
    ''' Same rotation as RotateRect, but the points are copied as PointF, so fractional positions
    ''' survive until the callers round them.
    ''' </summary>
    Private Function RotateRectF(Angle As Double, locx As Integer, locy As Integer, width As Integer, height As Integer, InPoints() As PointF) As PointF()
        Dim tmpOutCorners(InPoints.Length - 1) As PointF

        'make temporaryStartImageCorners
        For i As Integer = 0 To InPoints.Length - 1
            tmpOutCorners(i) = New PointF(InPoints(i).X, InPoints(i).Y)
        Next

        Dim cx As Single = CSng(locx + width / 2.0)
        Dim cy As Single = CSng(locy + height / 2.0)

        For k As Long = 0 To tmpOutCorners.Length - 1
            tmpOutCorners(k).X -= cx
            tmpOutCorners(k).Y -= cy
        Next

        Dim RotatePiDegree As Single = CSng(-1 * Angle * Math.PI / 180)
        ' rotate counterclockwise by Angle degrees.
        Dim ss As Single = CSng(Math.Sin(RotatePiDegree))
        Dim cc As Single = CSng(Math.Cos(RotatePiDegree))
        For k As Long = 0 To tmpOutCorners.Length - 1
            Dim X As Single = tmpOutCorners(k).X
            Dim Y As Single = tmpOutCorners(k).Y
            tmpOutCorners(k).X = X * cc + Y * ss
            tmpOutCorners(k).Y = -X * ss + Y * cc
        Next

        ' translate back.
        For k As Long = 0 To tmpOutCorners.Length - 1
            tmpOutCorners(k).X += CSng(locx + width / 2.0)
            tmpOutCorners(k).Y += CSng(locy + height / 2.0)
        Next

        'Inverse order to resolve lines are crossing
        Dim outpoints(tmpOutCorners.Length - 1) As PointF
        For k As Long = 0 To tmpOutCorners.Length - 1
            outpoints(k) = tmpOutCorners(tmpOutCorners.Length - 1 - k)
        Next

        Return tmpOutCorners
    End Function

    ''' <summary>
    ''' Fill colour of used cells, and of the whole flat image, in the unselected renderings; the
    ''' selected renderings use a fixed colour instead.
    ''' </summary>
    Public Property FixtureColor() As Color
        Get
            Return m_fixtureCol
        End Get
        Set(ByVal value As Color)
            m_fixtureCol = value
        End Set
    End Property
    Public Property Position() As PointF
        Get
            Return m_Position
        End Get
        Set(ByVal value As PointF)
            m_Position = value
        End Set
    End Property
    Public Property MapPosition() As PointF
        Get
            Return m_MapPosition
        End Get
        Set(ByVal value As PointF)
            m_MapPosition = value
        End Set
    End Property

    Public Property DrawingStartSize() As Size
        Get
            Return m_DrawingStartSize
        End Get
        Set(ByVal value As Size)
            m_DrawingStartSize = value
        End Set
    End Property
    ''' <summary>
    ''' A 0x0 value makes UpdatePixelMapImage and UpdateSelectedMapImage skip drawing. The map
    ''' bitmaps then keep the copies made by the patch updates.
    ''' </summary>
    Public Property MapDrawingStartSize() As Size
        Get
            Return m_MapDrawingStartSize
        End Get
        Set(ByVal value As Size)
            m_MapDrawingStartSize = value
        End Set
    End Property
    Public Property DrawingSize() As SizeF
        Get
            Return m_DrawingSize
        End Get
        Set(ByVal value As SizeF)
            m_DrawingSize = value
        End Set
    End Property
    Public Property MapDrawingSize() As SizeF
        Get
            Return m_MapDrawingSize
        End Get
        Set(ByVal value As SizeF)
            m_MapDrawingSize = value
        End Set
    End Property
    Public Property PositionStart() As PointF
        Get
            Return m_PositionStart
        End Get
        Set(ByVal value As PointF)
            m_PositionStart = value
        End Set
    End Property
    Public Property MapPositionStart() As PointF
        Get
            Return m_MapPositionStart
        End Get
        Set(ByVal value As PointF)
            m_MapPositionStart = value
        End Set
    End Property
    Public Property RotationStart() As Double
        Get
            Return m_RotationStart
        End Get
        Set(ByVal value As Double)
            m_RotationStart = value
        End Set
    End Property
    Public Property MapRotationStart() As Double
        Get
            Return m_MapRotationStart
        End Get
        Set(ByVal value As Double)
            m_MapRotationStart = value
        End Set
    End Property
    ''' <summary>
    ''' Degrees. The patch rotation methods negate this before taking sine and cosine.
    ''' </summary>
    Public Property Rotation() As Double
        Get
            Return m_Rotation
        End Get
        Set(ByVal value As Double)
            m_Rotation = value
        End Set
    End Property
    Public Property MapRotation() As Double
        Get
            Return m_MapRotation
        End Get
        Set(ByVal value As Double)
            m_MapRotation = value
        End Set
    End Property

    ''' <summary>
    ''' The setter also resets DrawingSize to the new cell counts, dropping any stretch, so assign
    ''' DrawingSize after Size to keep one.
    ''' </summary>
    Public Property Size() As Size
        Get
            Return m_Size
        End Get
        Set(ByVal value As Size)
            m_Size = value
            m_DrawingSize = value
        End Set
    End Property
    ''' <summary>
    ''' Like Size, the setter resets MapDrawingSize to the new cell counts.
    ''' </summary>
    Public Property MapSize() As Size
        Get
            Return m_MapSize
        End Get
        Set(ByVal value As Size)
            m_MapSize = value
            m_MapDrawingSize = value
        End Set
    End Property
    Public Property Selected() As Boolean
        Get
            Return m_isSelected
        End Get
        Set(ByVal value As Boolean)
            m_isSelected = value
        End Set
    End Property
    ''' <summary>
    ''' A flat image never shows the order. Set IsDMXFixture first, because setting this property
    ''' while the fixture is still flat stores False.
    ''' </summary>
    Public Property ShowDMXOrder() As Boolean
        Get
            Return m_showDMXOrder
        End Get
        Set(ByVal value As Boolean)
            If IsDMXFixture Then
                m_showDMXOrder = value
            Else
                m_showDMXOrder = False
            End If
        End Set
    End Property


    ''' <summary>
    ''' Chooses which views to re-render from the text of Main.cmbView, "Patch" or "Map"; any other
    ''' text redraws nothing unless updateboth is True. When usegridsize is True, value is the
    ''' number of pixels per grid step.
    ''' </summary>
    Public Sub Refresh(usegridsize As Boolean, value As Integer, Optional updateboth As Boolean = False)
        If Not updateboth Then
            If Main.cmbView.Text = "Patch" Then
                UpdatePixelImage(usegridsize, value)
                UpdateSelectedImage(usegridsize, value)
            End If
            If Main.cmbView.Text = "Map" Then
                UpdatePixelMapImage(usegridsize, value)
                UpdateSelectedMapImage(usegridsize, value)
            End If
        Else
            UpdatePixelImage(usegridsize, value)
            UpdateSelectedImage(usegridsize, value)
            UpdatePixelMapImage(usegridsize, value)
            UpdateSelectedMapImage(usegridsize, value)
        End If
    End Sub

    ''' <summary>
    ''' The key is "x,y" with 1-based cell coordinates, such as "2,1". Collection.Item raises an
    ''' exception for a key that is not in the list.
    ''' </summary>
    Public Function GetPixelInfo(item As String) As DMXPixel
        Return CType(m_PixelList.Item(item), DMXPixel)
    End Function

    ''' <summary>
    ''' These accessors read members late-bound through Object, so the member names are resolved
    ''' only at run time.
    ''' </summary>
    Public Function GetIDfromPixelInfo(item As String) As Integer
        Return m_PixelList.Item(item).id
    End Function

    Public Function GetINVfromPixelInfo(item As String) As Integer
        Return m_PixelList.Item(item).colormode
    End Function

    ''' <summary>
    ''' Returns True exactly when the record's isUsed is True.
    ''' </summary>
    Public Function isActive(item As String) As Boolean
        Dim a As Boolean = m_PixelList.Item(item).isUsed
        If a Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Changes only the ID; usage, colour mode and channel count stay as they were.
    ''' </summary>
    Public Sub setID(item As String, id As Integer)
        m_PixelList.Item(item).ID = id
    End Sub

    ''' <summary>
    ''' Renders the unselected patch bitmap and copies it to the map bitmap. For a DMX fixture,
    ''' CheckBorders first looks up every "x,y" key within Size, so a full pixel list must exist
    ''' before rendering. A DMX bitmap is DrawingSize × gridsize pixels, so Size 4x2 at gridsize 20
    ''' gives 80x40; a flat image's bitmap is just DrawingSize pixels.
    ''' </summary>
    Public Sub UpdatePixelImage(usegrid As Boolean, value As Double)
        ' Forces a full collection and waits for finalizers before allocating, so bitmaps dropped
        ' by earlier renders can release their memory first.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        If IsDMXFixture Then
            CheckBorders()
        End If
        Dim col As Color = m_fixtureCol
        Dim g As Graphics

        Dim brush As New SolidBrush(col)
        Dim pixController As Pen = New Pen(col)
        Dim penMiddle As New Pen(m_borderCol)
        Dim penSide As New SolidBrush(m_borderCol)
        Dim penSelected As New Pen(m_selectionCol)
        Dim gridsize As Double = 7

        ' With usegrid, value becomes the pixels per grid step and DrawingSize is reset to Size.
        ' Otherwise a step is 7 pixels and the current stretch stays.
        If usegrid = True Then
            gridsize = value

            DrawingSize = New Size(m_Size.Width, m_Size.Height)

        End If

        If IsDMXFixture Then
            m_Image = New Bitmap(CInt(DrawingSize.Width * gridsize), CInt(DrawingSize.Height * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)
        Else
            'Not a DMXFixture
            m_Image = New Bitmap(CInt(DrawingSize.Width), CInt(DrawingSize.Height), Drawing.Imaging.PixelFormat.Format32bppArgb)
        End If

        g = Graphics.FromImage(m_Image)
        g.Clear(Color.Transparent)

        ' Flat images, and DMX fixtures without pixel records, are filled whole with a small red
        ' square at the top-left corner. When DrawingSize equals Size, that square is 3 pixels
        ' across.
        If m_PixelList.Count = 0 Or Not IsDMXFixture Then
            g.FillRectangle(brush, 0, 0, CInt(DrawingSize.Width * gridsize), CInt(DrawingSize.Height * gridsize))
            g.FillRectangle(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), 0, 0, CInt(DrawingSize.Width / m_Size.Width * 3), CInt(DrawingSize.Height / m_Size.Height * 3))
        End If

        If IsDMXFixture Then
            ' Each cell is drawn at ((X−1)·w, (Y−1)·h) with w = DrawingSize.Width / Size.Width ·
            ' gridsize. For example, Size 4x2, DrawingSize 4x2 and gridsize 20 put pixel (2,1) at
            ' (20,0), 20x20 pixels.
            For Each pix As DMXPixel In m_PixelList
                ' Used cells are drawn in the fixture colour with a black outline. Unused cells
                ' are filled white one pixel larger, and MakeTransparent below turns that white
                ' into see-through holes.
                If pix.isUsed Then
                    If IsDMXFixture Then
                        g.FillEllipse(brush, CInt(pix.Position.X * DrawingSize.Width / Size.Width * gridsize - gridsize * DrawingSize.Width / Size.Width * 1), CInt(pix.Position.Y * DrawingSize.Height / Size.Height * gridsize - gridsize * DrawingSize.Height / Size.Height * 1), CInt(DrawingSize.Width / Size.Width * 1 * gridsize), CInt(DrawingSize.Height / Size.Height * 1 * gridsize))
                        g.DrawEllipse(Pens.Black, CInt(pix.Position.X * DrawingSize.Width / Size.Width * gridsize - gridsize * DrawingSize.Width / Size.Width * 1), CInt(pix.Position.Y * DrawingSize.Height / Size.Height * gridsize - gridsize * DrawingSize.Height / Size.Height * 1), CInt(DrawingSize.Width / Size.Width * 1 * gridsize), CInt(DrawingSize.Height / Size.Height * 1 * gridsize))
                    End If
                Else
                    If IsDMXFixture Then
                        g.FillEllipse(Brushes.White, CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * gridsize) + 1, CInt(DrawingSize.Height / Size.Height * gridsize) + 1)
                    Else
                        'Not a DMXFixture
                        g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * gridsize) + 1, CInt(DrawingSize.Height / Size.Height * gridsize) + 1)
                    End If
                End If

                ' The pixel with ID 1 gets a translucent red overlay, marking the fixture's first
                ' channel.
                If pix.ID = 1 Then
                    If IsDMXFixture Then
                        g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt(pix.Position.X * DrawingSize.Width / Size.Width * gridsize - gridsize * DrawingSize.Width / Size.Width * 1), CInt(pix.Position.Y * DrawingSize.Height / Size.Height * gridsize - gridsize * DrawingSize.Height / Size.Height * 1), CInt(DrawingSize.Width / Size.Width * 1 * gridsize), CInt(DrawingSize.Height / Size.Height * 1 * gridsize))
                        g.DrawEllipse(Pens.Black, CInt(pix.Position.X * DrawingSize.Width / Size.Width * gridsize - gridsize * DrawingSize.Width / Size.Width * 1), CInt(pix.Position.Y * DrawingSize.Height / Size.Height * gridsize - gridsize * DrawingSize.Height / Size.Height * 1), CInt(DrawingSize.Width / Size.Width * 1 * gridsize), CInt(DrawingSize.Height / Size.Height * 1 * gridsize))
                    Else
                        g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * 3 * gridsize), CInt(DrawingSize.Height / Size.Height * 3 * gridsize))
                        g.DrawEllipse(Pens.Black, CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * 3 * gridsize), CInt(DrawingSize.Height / Size.Height * 3 * gridsize))
                    End If
                End If

                If Not IsDMXFixture Then Exit For
            Next
        End If


        ' Draws a line from each pixel to the pixel with the next higher ID, for IDs up to 512,
        ' running from cell centre to cell centre. Pixel (2,1) at gridsize 20 maps to
        ' (30,10). The lines use gridsize only, not the DrawingSize stretch.
        If ShowDMXOrder And IsDMXFixture Then
            Dim pointStart As Point
            Dim pointEnd As Point

            Dim hasStart As Boolean = False
            ' Only IDs 1 to 512 are scanned, so a pixel whose ID is above 513 is never joined.
            For idindex As Integer = 1 To 512
                Dim hasEnd As Boolean = False
                ' If several pixels share an ID, the last one in list order supplies the point.
                For Each pix As DMXPixel In m_PixelList
                    If pix.ID = idindex Then
                        pointStart.X = pix.Position.X
                        pointStart.Y = pix.Position.Y
                        hasStart = True
                    ElseIf pix.ID = (idindex + 1) Then
                        pointEnd.X = pix.Position.X
                        pointEnd.Y = pix.Position.Y
                        hasEnd = True
                    End If
                Next
                If hasStart And hasEnd Then
                    g.DrawLine(Pens.Red, CInt((pointStart.X) * gridsize - (gridsize / 2)), CInt(pointStart.Y * gridsize - (gridsize / 2)), CInt(pointEnd.X * gridsize - (gridsize / 2)), CInt(pointEnd.Y * gridsize - (gridsize / 2)))
                End If
            Next
        End If

        ' Clears every pure white pixel, which removes the unused cells drawn above.
        m_Image.MakeTransparent(Color.White)
        ' Copies the patch rendering into the map bitmap, so the map view shows the patch image
        ' until UpdatePixelMapImage redraws it or whenever that method skips drawing.
        m_MapImage = New Bitmap(m_Image)
    End Sub

    ''' <summary>
    ''' Same drawing as UpdatePixelImage, into the selected bitmap, with a fixed fill colour instead
    ''' of FixtureColor. Its result is also copied into the map-selected bitmap.
    ''' </summary>
    Public Sub UpdateSelectedImage(usegrid As Boolean, value As Double)
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        If IsDMXFixture Then
            CheckBorders()
        End If
        Dim col As Color = Color.FromArgb(255, 65, 105, 225)
        Dim g As Graphics

        Dim brush As New SolidBrush(col)
        Dim pixController As Pen = New Pen(col)
        Dim penMiddle As New Pen(m_borderCol)
        Dim penSide As New SolidBrush(m_borderCol)
        Dim penSelected As New Pen(m_selectionCol)

        Dim gridsize As Double = 7

        If usegrid = True Then
            gridsize = value

            DrawingSize = New Size(m_Size.Width, m_Size.Height)

        End If
        If IsDMXFixture Then
            m_SelectedImage = New Bitmap(CInt(DrawingSize.Width * gridsize), CInt(DrawingSize.Height * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)
        Else
            'Not a DMXFixture
            m_SelectedImage = New Bitmap(CInt(DrawingSize.Width), CInt(DrawingSize.Height), Drawing.Imaging.PixelFormat.Format32bppArgb)
        End If

        g = Graphics.FromImage(m_SelectedImage)
        g.Clear(Color.Transparent)
        Dim borderpen As New Pen(Color.RoyalBlue)
        borderpen.Width = 2
        ' Flat images and empty DMX fixtures are filled whole in the selection colour, with the
        ' same red corner square as the unselected image.
        If m_PixelList.Count = 0 Or Not IsDMXFixture Then
            g.FillRectangle(New SolidBrush(Color.FromArgb(255, 65, 105, 225)), 0, 0, CInt(DrawingSize.Width * gridsize), CInt(DrawingSize.Height * gridsize))
            g.FillRectangle(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), 0, 0, CInt(DrawingSize.Width / m_Size.Width * 3), CInt(DrawingSize.Height / m_Size.Height * 3))
        End If

        If IsDMXFixture Then
            For Each pix As DMXPixel In m_PixelList
                If pix.isUsed Then
                    If IsDMXFixture Then
                        g.FillEllipse(brush, CInt(pix.Position.X * DrawingSize.Width / Size.Width * gridsize - gridsize * DrawingSize.Width / Size.Width * 1), CInt(pix.Position.Y * DrawingSize.Height / Size.Height * gridsize - gridsize * DrawingSize.Height / Size.Height * 1), CInt(DrawingSize.Width / Size.Width * 1 * gridsize), CInt(DrawingSize.Height / Size.Height * 1 * gridsize))
                        g.DrawEllipse(Pens.Black, CInt(pix.Position.X * DrawingSize.Width / Size.Width * gridsize - gridsize * DrawingSize.Width / Size.Width * 1), CInt(pix.Position.Y * DrawingSize.Height / Size.Height * gridsize - gridsize * DrawingSize.Height / Size.Height * 1), CInt(DrawingSize.Width / Size.Width * 1 * gridsize), CInt(DrawingSize.Height / Size.Height * 1 * gridsize))
                    End If
                Else
                    If IsDMXFixture Then
                        g.FillEllipse(Brushes.White, CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * gridsize) + 1, CInt(DrawingSize.Height / Size.Height * gridsize) + 1)
                    Else
                        'Not a DMXFixture
                        g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * gridsize) + 1, CInt(DrawingSize.Height / Size.Height * gridsize) + 1)
                    End If

                End If

                If pix.ID = 1 Then
                    If IsDMXFixture Then
                        g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt(pix.Position.X * DrawingSize.Width / Size.Width * gridsize - gridsize * DrawingSize.Width / Size.Width * 1), CInt(pix.Position.Y * DrawingSize.Height / Size.Height * gridsize - gridsize * DrawingSize.Height / Size.Height * 1), CInt(DrawingSize.Width / Size.Width * 1 * gridsize), CInt(DrawingSize.Height / Size.Height * 1 * gridsize))
                        g.DrawEllipse(Pens.Black, CInt(pix.Position.X * DrawingSize.Width / Size.Width * gridsize - gridsize * DrawingSize.Width / Size.Width * 1), CInt(pix.Position.Y * DrawingSize.Height / Size.Height * gridsize - gridsize * DrawingSize.Height / Size.Height * 1), CInt(DrawingSize.Width / Size.Width * 1 * gridsize), CInt(DrawingSize.Height / Size.Height * 1 * gridsize))
                    Else
                        g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * 3 * gridsize), CInt(DrawingSize.Height / Size.Height * 3 * gridsize))
                        g.DrawEllipse(Pens.Black, CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * 3 * gridsize), CInt(DrawingSize.Height / Size.Height * 3 * gridsize))
                    End If
                End If

                If Not IsDMXFixture Then Exit For
            Next
        End If


        ' Same order lines as in UpdatePixelImage, including the gaps bridged by the kept start
        ' point.
        If ShowDMXOrder And IsDMXFixture Then
            Dim pointStart As Point
            Dim pointEnd As Point

            Dim hasStart As Boolean = False
            For idindex As Integer = 1 To 512
                Dim hasEnd As Boolean = False
                For Each pix As DMXPixel In m_PixelList
                    If pix.ID = idindex Then
                        pointStart.X = pix.Position.X
                        pointStart.Y = pix.Position.Y
                        hasStart = True
                    ElseIf pix.ID = (idindex + 1) Then
                        pointEnd.X = pix.Position.X
                        pointEnd.Y = pix.Position.Y
                        hasEnd = True
                    End If
                Next
                If hasStart And hasEnd Then
                    g.DrawLine(Pens.Red, CInt((pointStart.X) * gridsize - (gridsize / 2)), CInt(pointStart.Y * gridsize - (gridsize / 2)), CInt(pointEnd.X * gridsize - (gridsize / 2)), CInt(pointEnd.Y * gridsize - (gridsize / 2)))
                End If
            Next
        End If

        ' White unused cells are made transparent before the copy to the map-selected bitmap.
        m_SelectedImage.MakeTransparent(Color.White)
        m_MapSelectedImage = New Bitmap(m_SelectedImage)
    End Sub

    ''' <summary>
    ''' Map-view rendering. Borders are recomputed over MapSize, and each cell's size comes from
    ''' MapDrawingSize and MapSize. Nothing is drawn while MapDrawingStartSize is 0x0, which leaves
    ''' the copy made by UpdatePixelImage in place.
    ''' </summary>
    Public Sub UpdatePixelMapImage(usegrid As Boolean, value As Double)
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        If IsDMXFixture Then
            MapCheckBorders()
        End If
        Dim col As Color = m_fixtureCol
        Dim g As Graphics

        Dim brush As New SolidBrush(col)
        Dim pixController As Pen = New Pen(col)
        Dim penMiddle As New Pen(m_borderCol)
        Dim penSide As New SolidBrush(m_borderCol)
        Dim penSelected As New Pen(m_selectionCol)
        Dim gridsize As Double = 7

        If usegrid = True Then
            gridsize = value

            ' usegrid resets MapDrawingSize to MapSize, as the patch update does for DrawingSize.
            MapDrawingSize = New Size(MapSize.Width, MapSize.Height)

        End If
        ' Drawing is skipped only when the width and the height are both 0.
        If Not (MapDrawingStartSize.Width = 0 And MapDrawingStartSize.Height = 0) Then
            If IsDMXFixture Then
                m_MapImage = New Bitmap(CInt(MapDrawingSize.Width * gridsize), CInt(MapDrawingSize.Height * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)
            Else
                'Not a DMXFixture
                m_MapImage = New Bitmap(CInt(MapDrawingSize.Width), CInt(MapDrawingSize.Height), Drawing.Imaging.PixelFormat.Format32bppArgb)
            End If

            g = Graphics.FromImage(m_MapImage)
            g.Clear(Color.Transparent)

            If m_PixelList.Count = 0 Or Not IsDMXFixture Then
                g.FillRectangle(brush, 0, 0, CInt(MapDrawingSize.Width * gridsize), CInt(MapDrawingSize.Height * gridsize))
                g.FillRectangle(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), 0, 0, CInt(DrawingSize.Width / Size.Width * 3), CInt(DrawingSize.Height / Size.Height * 3))

            End If

            If IsDMXFixture Then
                For Each pix As DMXPixel In m_PixelList
                    If pix.isUsed Then
                        If IsDMXFixture Then
                            ' Cell placement follows the patch formula with the map sizes: pixel
                            ' (X,Y) starts at ((X−1)·w, (Y−1)·h) with w = MapDrawingSize.Width /
                            ' MapSize.Width · gridsize.
                            g.FillEllipse(brush, CInt(pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize - gridsize * MapDrawingSize.Width / MapSize.Width * 1), CInt(pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize - gridsize * MapDrawingSize.Height / MapSize.Height * 1), CInt(MapDrawingSize.Width / MapSize.Width * 1 * gridsize), CInt(MapDrawingSize.Height / MapSize.Height * 1 * gridsize))
                            g.DrawEllipse(Pens.Black, CInt(pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize - gridsize * MapDrawingSize.Width / MapSize.Width * 1), CInt(pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize - gridsize * MapDrawingSize.Height / MapSize.Height * 1), CInt(MapDrawingSize.Width / MapSize.Width * 1 * gridsize), CInt(MapDrawingSize.Height / MapSize.Height * 1 * gridsize))
                        End If
                    Else
                        If IsDMXFixture Then
                            g.FillEllipse(Brushes.White, CInt((pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize) - gridsize * MapDrawingSize.Width / MapSize.Width), CInt((pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize) - gridsize * MapDrawingSize.Height / MapSize.Height), CInt(MapDrawingSize.Width / MapSize.Width * gridsize) + 1, CInt(MapDrawingSize.Height / MapSize.Height * gridsize) + 1)
                        Else
                            'Not a DMXFixture
                            g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt((pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize) - gridsize * MapDrawingSize.Width / MapSize.Width), CInt((pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize) - gridsize * MapDrawingSize.Height / MapSize.Height), CInt(MapDrawingSize.Width / MapSize.Width * gridsize) + 1, CInt(MapDrawingSize.Height / MapSize.Height * gridsize) + 1)
                        End If

                    End If
                    If pix.ID = 1 Then
                        If IsDMXFixture Then
                            g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt(pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize - gridsize * MapDrawingSize.Width / MapSize.Width * 1), CInt(pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize - gridsize * MapDrawingSize.Height / MapSize.Height * 1), CInt(MapDrawingSize.Width / MapSize.Width * 1 * gridsize), CInt(MapDrawingSize.Height / MapSize.Height * 1 * gridsize))
                            g.DrawEllipse(Pens.Black, CInt(pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize - gridsize * MapDrawingSize.Width / MapSize.Width * 1), CInt(pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize - gridsize * MapDrawingSize.Height / MapSize.Height * 1), CInt(DrawingSize.Width / MapSize.Width * 1 * gridsize), CInt(DrawingSize.Height / MapSize.Height * 1 * gridsize))
                        Else
                            g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * 3 * gridsize), CInt(DrawingSize.Height / Size.Height * 3 * gridsize))
                            g.DrawEllipse(Pens.Black, CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * 3 * gridsize), CInt(DrawingSize.Height / Size.Height * 3 * gridsize))
                        End If
                    End If

                    If Not IsDMXFixture Then Exit For

                Next
            End If

            ' Order lines use gridsize alone, so, as in the patch view, they do not follow the
            ' MapDrawingSize stretch.
            If ShowDMXOrder And IsDMXFixture Then
                Dim pointStart As Point
                Dim pointEnd As Point

                Dim hasStart As Boolean = False
                For idindex As Integer = 1 To 512
                    Dim hasEnd As Boolean = False
                    For Each pix As DMXPixel In m_PixelList
                        If pix.ID = idindex Then
                            pointStart.X = pix.Position.X
                            pointStart.Y = pix.Position.Y
                            hasStart = True
                        ElseIf pix.ID = (idindex + 1) Then
                            pointEnd.X = pix.Position.X
                            pointEnd.Y = pix.Position.Y
                            hasEnd = True
                        End If
                    Next
                    If hasStart And hasEnd Then
                        g.DrawLine(Pens.Red, CInt((pointStart.X) * gridsize - (gridsize / 2)), CInt(pointStart.Y * gridsize - (gridsize / 2)), CInt(pointEnd.X * gridsize - (gridsize / 2)), CInt(pointEnd.Y * gridsize - (gridsize / 2)))
                    End If
                Next
            End If

            ' Unused white cells become transparent. Unlike the patch update, nothing is copied to
            ' another bitmap here.
            m_MapImage.MakeTransparent(Color.White)
        End If
    End Sub

    ''' <summary>
    ''' Selected twin of UpdatePixelMapImage. It draws in the fixed selection colour into the
    ''' map-selected bitmap and is skipped under the same 0x0 MapDrawingStartSize rule.
    ''' </summary>
    Public Sub UpdateSelectedMapImage(usegrid As Boolean, value As Double)
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        If IsDMXFixture Then
            MapCheckBorders()
        End If
        Dim col As Color = Color.FromArgb(255, 65, 105, 225)

        Dim brush As New SolidBrush(col)
        Dim pixController As Pen = New Pen(col)
        Dim penMiddle As New Pen(m_borderCol)
        Dim penSide As New SolidBrush(m_borderCol)
        Dim penSelected As New Pen(m_selectionCol)
        Dim g As Graphics

        Dim gridsize As Double = 7
        If usegrid = True Then
            gridsize = value

            MapDrawingSize = New Size(MapSize.Width, MapSize.Height)

        End If
        ' The same guard as the unselected map render, so the two map bitmaps are redrawn or kept
        ' together when called as a pair.
        If Not (MapDrawingStartSize.Width = 0 And MapDrawingStartSize.Height = 0) Then
            If IsDMXFixture Then
                m_MapSelectedImage = New Bitmap(CInt(MapDrawingSize.Width * gridsize), CInt(MapDrawingSize.Height * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)
            Else
                'Not a DMXFixture
                m_MapSelectedImage = New Bitmap(CInt(MapDrawingSize.Width), CInt(MapDrawingSize.Height), Drawing.Imaging.PixelFormat.Format32bppArgb)
            End If

            g = Graphics.FromImage(m_MapSelectedImage)
            g.Clear(Color.Transparent)
            If m_PixelList.Count = 0 Or Not IsDMXFixture Then
                g.FillRectangle(New SolidBrush(Color.FromArgb(255, 65, 105, 225)), 0, 0, CInt(MapDrawingSize.Width * gridsize), CInt(MapDrawingSize.Height * gridsize))
                g.FillRectangle(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), 0, 0, CInt(DrawingSize.Width / Size.Width * 3), CInt(DrawingSize.Height / Size.Height * 3))

            End If

            If IsDMXFixture Then
                For Each pix As DMXPixel In m_PixelList
                    If pix.isUsed Then
                        If IsDMXFixture Then
                            g.FillEllipse(brush, CInt(pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize - gridsize * MapDrawingSize.Width / MapSize.Width * 1), CInt(pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize - gridsize * MapDrawingSize.Height / MapSize.Height * 1), CInt(DrawingSize.Width / MapSize.Width * 1 * gridsize), CInt(DrawingSize.Height / MapSize.Height * 1 * gridsize))
                            g.DrawEllipse(Pens.Black, CInt(pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize - gridsize * MapDrawingSize.Width / MapSize.Width * 1), CInt(pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize - gridsize * MapDrawingSize.Height / MapSize.Height * 1), CInt(DrawingSize.Width / MapSize.Width * 1 * gridsize), CInt(DrawingSize.Height / MapSize.Height * 1 * gridsize))
                        End If
                    Else
                        If IsDMXFixture Then
                            g.FillEllipse(Brushes.White, CInt((pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize) - gridsize * MapDrawingSize.Width / MapSize.Width), CInt((pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize) - gridsize * MapDrawingSize.Height / MapSize.Height), CInt(DrawingSize.Width / MapSize.Width * gridsize) + 1, CInt(DrawingSize.Height / MapSize.Height * gridsize) + 1)
                        Else
                            g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt((pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize) - gridsize * MapDrawingSize.Width / MapSize.Width), CInt((pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize) - gridsize * MapDrawingSize.Height / MapSize.Height), CInt(DrawingSize.Width / MapSize.Width * gridsize) + 1, CInt(DrawingSize.Height / MapSize.Height * gridsize) + 1)
                        End If

                    End If
                    If pix.ID = 1 Then
                        If IsDMXFixture Then
                            g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt(pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize - gridsize * MapDrawingSize.Width / MapSize.Width * 1), CInt(pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize - gridsize * MapDrawingSize.Height / MapSize.Height * 1), CInt(DrawingSize.Width / MapSize.Width * 1 * gridsize), CInt(DrawingSize.Height / MapSize.Height * 1 * gridsize))
                            g.DrawEllipse(Pens.Black, CInt(pix.Position.X * MapDrawingSize.Width / MapSize.Width * gridsize - gridsize * MapDrawingSize.Width / MapSize.Width * 1), CInt(pix.Position.Y * MapDrawingSize.Height / MapSize.Height * gridsize - gridsize * MapDrawingSize.Height / MapSize.Height * 1), CInt(DrawingSize.Width / MapSize.Width * 1 * gridsize), CInt(DrawingSize.Height / MapSize.Height * 1 * gridsize))
                        Else
                            g.FillEllipse(New SolidBrush(Color.FromArgb(200, 255, 0, 0)), CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * 3 * gridsize), CInt(DrawingSize.Height / Size.Height * 3 * gridsize))
                            g.DrawEllipse(Pens.Black, CInt((pix.Position.X * DrawingSize.Width / Size.Width * gridsize) - gridsize * DrawingSize.Width / Size.Width), CInt((pix.Position.Y * DrawingSize.Height / Size.Height * gridsize) - gridsize * DrawingSize.Height / Size.Height), CInt(DrawingSize.Width / Size.Width * 3 * gridsize), CInt(DrawingSize.Height / Size.Height * 3 * gridsize))
                        End If
                    End If
                    If Not IsDMXFixture Then Exit For

                Next
            End If


            If ShowDMXOrder And IsDMXFixture Then
                Dim pointStart As Point
                Dim pointEnd As Point

                Dim hasStart As Boolean = False
                For idindex As Integer = 1 To 512
                    Dim hasEnd As Boolean = False
                    For Each pix As DMXPixel In m_PixelList
                        If pix.ID = idindex Then
                            pointStart.X = pix.Position.X
                            pointStart.Y = pix.Position.Y
                            hasStart = True
                        ElseIf pix.ID = (idindex + 1) Then
                            pointEnd.X = pix.Position.X
                            pointEnd.Y = pix.Position.Y
                            hasEnd = True
                        End If
                    Next
                    If hasStart And hasEnd Then
                        g.DrawLine(Pens.Red, CInt((pointStart.X) * gridsize - (gridsize / 2)), CInt(pointStart.Y * gridsize - (gridsize / 2)), CInt(pointEnd.X * gridsize - (gridsize / 2)), CInt(pointEnd.Y * gridsize - (gridsize / 2)))
                    End If
                Next
            End If

            m_MapSelectedImage.MakeTransparent(Color.White)
        End If
    End Sub

    ''' <summary>
    ''' Sets the left, right, top and bottom flags of every cell within Size, marking the edges of
    ''' each block of used cells. A used cell gets a flag where its neighbour lies outside the grid
    ''' or is unused; an unused cell gets none. For example, in a row of width 3 holding used, used,
    ''' unused: (1,1) has left True and right False, (2,1) has left False and right True, and (3,1)
    ''' has every flag False.
    ''' </summary>
    Private Sub CheckBorders()
        For y As Integer = 1 To Size.Height
            For x As Integer = 1 To Size.Width
                ' i is reused in turn as the column to the left, the column to the right, the row
                ' above and the row below.
                Dim i As Integer = x - 1 'Pix Left of current pix
                'LEFT
                If m_PixelList.Item(CStr(x) & "," & CStr(y)).isused Then
                    ' Column 1 is the grid edge, so a used cell there always gets a left border.
                    If x = 1 Then
                        m_PixelList.Item(CStr(x) & "," & CStr(y)).left = True
                    ElseIf i >= 1 Then
                        If m_PixelList.Item(CStr(i) & "," & CStr(y)).isused Then
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).left = False
                        Else
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).left = True
                        End If
                    End If
                Else
                    ' Unused cells never carry a border flag.
                    m_PixelList.Item(CStr(x) & "," & CStr(y)).left = False
                End If

                i = x + 1 'Pix right of current pix
                'RIGHT
                If m_PixelList.Item(CStr(x) & "," & CStr(y)).isused Then
                    ' The last column is the grid edge, so a used cell there always gets a right
                    ' border.
                    If x = Size.Width Then
                        m_PixelList.Item(CStr(x) & "," & CStr(y)).right = True
                    ElseIf i <= Size.Width Then
                        If m_PixelList.Item(CStr(i) & "," & CStr(y)).isused Then
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).right = False
                        Else
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).right = True
                        End If
                    End If
                Else
                    m_PixelList.Item(CStr(x) & "," & CStr(y)).right = False
                End If


                i = y - 1 'Pix above current pix
                'TOP
                If m_PixelList.Item(CStr(x) & "," & CStr(y)).isused Then
                    ' Row 1 is the top edge, so a used cell there always gets a top border.
                    If y = 1 Then
                        m_PixelList.Item(CStr(x) & "," & CStr(y)).top = True
                    ElseIf i >= 1 Then
                        If m_PixelList.Item(CStr(x) & "," & CStr(i)).isused Then
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).top = False
                        Else
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).top = True
                        End If
                    End If
                Else
                    m_PixelList.Item(CStr(x) & "," & CStr(y)).top = False
                End If

                i = y + 1 'Pix below current pix
                'BOTTOM
                If m_PixelList.Item(CStr(x) & "," & CStr(y)).isused Then
                    ' The last row is the bottom edge, so a used cell there always gets a bottom
                    ' border.
                    If y = Size.Height Then
                        m_PixelList.Item(CStr(x) & "," & CStr(y)).bottom = True
                    ElseIf i <= Size.Height Then
                        If m_PixelList.Item(CStr(x) & "," & CStr(i)).isused Then
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).bottom = False
                        Else
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).bottom = True
                        End If
                    End If
                Else
                    m_PixelList.Item(CStr(x) & "," & CStr(y)).bottom = False
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' The same border rules as CheckBorders, looping over MapSize's cells; it is called before
    ''' each map render of a DMX fixture.
    ''' </summary>
    Private Sub MapCheckBorders()
        For y As Integer = 1 To MapSize.Height
            For x As Integer = 1 To MapSize.Width
                Dim i As Integer = x - 1 'Pix Left of current pix
                'LEFT
                If m_PixelList.Item(CStr(x) & "," & CStr(y)).isused Then
                    If x = 1 Then
                        m_PixelList.Item(CStr(x) & "," & CStr(y)).left = True
                    ElseIf i >= 1 Then
                        If m_PixelList.Item(CStr(i) & "," & CStr(y)).isused Then
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).left = False
                        Else
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).left = True
                        End If
                    End If
                Else
                    m_PixelList.Item(CStr(x) & "," & CStr(y)).left = False
                End If

                i = x + 1 'Pix right of current pix
                'RIGHT
                If m_PixelList.Item(CStr(x) & "," & CStr(y)).isused Then
                    If x = Size.Width Then
                        m_PixelList.Item(CStr(x) & "," & CStr(y)).right = True
                    ElseIf i <= Size.Width Then
                        If m_PixelList.Item(CStr(i) & "," & CStr(y)).isused Then
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).right = False
                        Else
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).right = True
                        End If
                    End If
                Else
                    m_PixelList.Item(CStr(x) & "," & CStr(y)).right = False
                End If


                i = y - 1 'Pix above current pix
                'TOP
                If m_PixelList.Item(CStr(x) & "," & CStr(y)).isused Then
                    If y = 1 Then
                        m_PixelList.Item(CStr(x) & "," & CStr(y)).top = True
                    ElseIf i >= 1 Then
                        If m_PixelList.Item(CStr(x) & "," & CStr(i)).isused Then
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).top = False
                        Else
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).top = True
                        End If
                    End If
                Else
                    m_PixelList.Item(CStr(x) & "," & CStr(y)).top = False
                End If

                i = y + 1 'Pix below current pix
                'BOTTOM
                If m_PixelList.Item(CStr(x) & "," & CStr(y)).isused Then
                    If y = Size.Height Then
                        m_PixelList.Item(CStr(x) & "," & CStr(y)).bottom = True
                    ElseIf i <= Size.Height Then
                        If m_PixelList.Item(CStr(x) & "," & CStr(i)).isused Then
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).bottom = False
                        Else
                            m_PixelList.Item(CStr(x) & "," & CStr(y)).bottom = True
                        End If
                    End If
                Else
                    m_PixelList.Item(CStr(x) & "," & CStr(y)).bottom = False
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Toggles one cell. An unused cell takes the given ID, colour mode and channel count and
    ''' becomes used; a used cell is cleared, whatever arguments are passed. Calling it twice with
    ''' the same arguments therefore returns the cell to unused. An empty list makes the call do
    ''' nothing.
    ''' </summary>
    Public Sub SetPixelInfo(item As String, id As Integer, colormode As Integer, channelcount As Integer)
        If m_PixelList.Count > 0 Then
            If m_PixelList.Item(item).isused = False Then
                m_PixelList.Item(item).id = id
                m_PixelList.Item(item).isUsed = True
                m_PixelList.Item(item).colormode = colormode
                m_PixelList.Item(item).channelcount = channelcount
            Else
                m_PixelList.Item(item).isUsed = False
                ' Nothing assigns the member type's default value.
                m_PixelList.Item(item).id = Nothing
                m_PixelList.Item(item).colormode = 0
                m_PixelList.Item(item).channelcount = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same toggle as SetPixelInfo without the empty-list guard, so on an empty list the key lookup
    ''' raises an exception.
    ''' </summary>
    Public Sub SetPixelInfoOnly(item As String, id As Integer, colormode As Integer, channelcount As Integer)
        If m_PixelList.Item(item).isused = False Then
            m_PixelList.Item(item).id = id
            m_PixelList.Item(item).isUsed = True
            m_PixelList.Item(item).colormode = colormode
            m_PixelList.Item(item).channelcount = channelcount
        Else
            m_PixelList.Item(item).isUsed = False
            m_PixelList.Item(item).id = Nothing
            m_PixelList.Item(item).colormode = 0
            m_PixelList.Item(item).channelcount = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Marks every pixel unused with its ID reset, then re-renders both views. ColorMode and
    ''' ChannelCount keep their old values.
    ''' </summary>
    Public Sub ClearAllPixelInfo()
        Dim gridsize As Double = 7
        For Each pix As DMXPixel In m_PixelList
            pix.isUsed = False
            pix.ID = Nothing
            Dim g As Graphics = Graphics.FromImage(m_Image)
            ' At 7 pixels per step, cell (X,Y) gets a white 6x6 square starting at (7X − 6, 7Y −
            ' 6), so cell (1,1) covers (1,1) to (7,7).
            g.FillRectangle(Brushes.White, CInt((pix.Position.X * gridsize) - (gridsize - 1)), CInt((pix.Position.Y * gridsize) - (gridsize - 1)), CInt(gridsize - 1), CInt(gridsize - 1))
            g.Dispose()
        Next
        ' Re-renders at 7 pixels per step. usegrid True also resets DrawingSize and MapDrawingSize
        ' to the cell counts.
        UpdatePixelImage(True, gridsize)
        UpdatePixelMapImage(True, gridsize)
    End Sub

    ''' <summary>
    ''' Sets all four sizes to width × height, which drops any stretch, then builds a fully used
    ''' pixel list and renders both views.
    ''' </summary>
    Public Sub Initialize(width As Integer, height As Integer, startid As Integer, offset As Integer, colmode As Integer)
        m_Size = New Size(width, height)
        m_DrawingSize = New Size(width, height)
        m_MapSize = New Size(width, height)
        m_MapDrawingSize = New Size(width, height)
        InitializePixelList(m_Size, startid, offset, colmode, True)
    End Sub

    ''' <summary>
    ''' Replaces the pixel list with size.Width × size.Height used records added row by row under
    ''' 1-based "x,y" keys. IDs start at startid and rise by offset, and every record's ChannelCount
    ''' is offset. For example, a 2x2 grid with startid 1 and offset 3 gets IDs 1, 4, 7 and 10 at
    ''' (1,1), (2,1), (1,2) and (2,2), each with 3 channels.
    ''' </summary>
    Public Sub InitializePixelList(size As Size, startid As Integer, offset As Integer, Colmode As Integer, updateimage As Boolean)
        Dim x As Integer = size.Width
        Dim y As Integer = size.Height
        Dim gridsize As Double = 7
        ' All four bitmaps are recreated at 7 pixels per step, so they exist before any later
        ' render or ClearAllPixelInfo call.
        m_Image = New Bitmap(CInt(x * gridsize), CInt(y * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)
        m_SelectedImage = New Bitmap(CInt(x * gridsize), CInt(y * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)

        m_MapImage = New Bitmap(CInt(x * gridsize), CInt(y * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)
        m_MapSelectedImage = New Bitmap(CInt(x * gridsize), CInt(y * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)

        If m_PixelList IsNot Nothing Then
            ' Clearing first means the Add calls below never hit a duplicate key, which
            ' Collection.Add would reject.
            m_PixelList.Clear()
        End If

        Dim startidsub As Integer = startid
        Dim offsetsub As Integer = offset
        For county As Integer = 1 To y
            For countx As Integer = 1 To x
                Dim pix As DMXPixel

                Dim pixelKey As String = CStr(countx) & "," & CStr(county)

                pix = New DMXPixel With {.ID = startidsub, .ColorMode = Colmode, .isUsed = True, .Position = New Point(countx, county), .ChannelCount = offsetsub}

                ' The first cell starts out selected.
                If county = 1 And countx = 1 Then
                    pix.isSelected = True
                End If

                m_PixelList.Add(pix, pixelKey)
                ' Each following pixel's ID sits offset channels after the previous one.
                startidsub = startidsub + offsetsub

            Next
        Next
        ' Rendering is optional, so callers can fill the list before the sizes used for drawing
        ' are set.
        If updateimage Then
            Me.UpdatePixelImage(True, gridsize)
            Me.UpdatePixelMapImage(True, gridsize)
        End If

    End Sub

    ''' <summary>
    ''' Fills the list with unused, ID-less records for every cell of size, in row order, without
    ''' creating bitmaps or rendering. The rotate and mirror methods use it to get a blank target
    ''' grid.
    ''' </summary>
    Public Sub InitializePixelList(size As Size)
        Dim x As Integer = size.Width
        Dim y As Integer = size.Height

        If m_PixelList IsNot Nothing Then
            m_PixelList.Clear()
        End If
        For county As Integer = 1 To y
            For countx As Integer = 1 To x
                Dim pix As DMXPixel

                Dim pixelKey As String = CStr(countx) & "," & CStr(county)

                pix = New DMXPixel With {.isUsed = False, .Position = New Point(countx, county)}

                If county = 1 And countx = 1 Then
                    pix.isSelected = True
                End If

                m_PixelList.Add(pix, pixelKey)


            Next
        Next

    End Sub

    ''' <summary>
    ''' Same blank, unused grid as InitializePixelList(size), plus four bitmaps at one pixel per
    ''' cell. Exceptions from bitmap creation, such as one from a zero width or height, are
    ''' swallowed, so the pixel list is still rebuilt.
    ''' </summary>
    Public Sub InitializePixelListKeys(size As Size)
        Dim x As Integer = size.Width
        Dim y As Integer = size.Height

        Dim gridsize As Integer = 1
        Dim bmpWidth As Integer = x * gridsize
        Dim bmpHeight As Integer = y * gridsize
        Dim bmpPixelFormat = Drawing.Imaging.PixelFormat.Format32bppArgb
        Try
            m_Image = New Bitmap(bmpWidth, bmpHeight, bmpPixelFormat)
            m_SelectedImage = New Bitmap(bmpWidth, bmpHeight, bmpPixelFormat)

            m_MapImage = New Bitmap(bmpWidth, bmpHeight, bmpPixelFormat)
            m_MapSelectedImage = New Bitmap(bmpWidth, bmpHeight, bmpPixelFormat)
        Catch ex As Exception

        End Try
        Dim count As Object = m_PixelList.Count
        m_PixelList.Count.GetType()
        If m_PixelList IsNot Nothing Then
            ' Cleared before refilling, so the keys added below are unique.
            m_PixelList.Clear()
        End If
        For county As Integer = 1 To y
            For countx As Integer = 1 To x
                Dim pix As DMXPixel

                Dim pixelKey As String = CStr(countx) & "," & CStr(county)

                pix = New DMXPixel With {.isUsed = False, .Position = New Point(countx, county)}

                If county = 1 And countx = 1 Then
                    pix.isSelected = True
                End If

                m_PixelList.Add(pix, pixelKey)


            Next
        Next

    End Sub

    Public Sub Rotate90CW()
        ' The copy is the snapshot that is read from while this instance's pixel list is rebuilt.
        Dim dmxf As DMXFixture = Snapshot()
        ' The Size and MapSize setters also swap the drawing sizes. DrawingSize is then set from
        ' the snapshot's stretch with width and height exchanged.
        Me.Size = New Size(dmxf.Size.Height, dmxf.Size.Width)
        Me.MapSize = New Size(dmxf.MapSize.Height, dmxf.MapSize.Width)
        Me.DrawingSize = New Size(CInt(dmxf.DrawingSize.Height), CInt(dmxf.DrawingSize.Width))
        Me.IsDMXFixture = dmxf.IsDMXFixture
        ' Cleared here and again inside InitializePixelList, which then adds blank records for the
        ' new, transposed shape.
        m_PixelList.Clear()
        Me.InitializePixelList(Me.Size)
        Dim oldWidth As Integer = dmxf.Size.Width
        Dim oldHeight As Integer = dmxf.Size.Height

        For county As Integer = oldHeight To 1 Step -1
            For countx As Integer = 1 To oldWidth
                Dim sourceKey As String = CStr(countx) & "," & CStr(county)
                ' Source (x,y) moves to (oldHeight − y + 1, x). For an old grid 3 wide and 2 high,
                ' (1,1) goes to (2,1) and (3,1) goes to (2,3): top-left to top-right and top-right
                ' to bottom-right, a clockwise quarter turn.
                Dim targetKey As String = CStr(oldHeight - county + 1) & "," & CStr(countx)

                Dim ps As New DMXPixel
                ' Values are read from the snapshot, so no write to the rebuilt list can overwrite
                ' a source cell that is still to be read.
                m_PixelList.Item(targetKey).id = dmxf.GetPixelInfo(sourceKey).ID
                m_PixelList.Item(targetKey).isUsed = dmxf.GetPixelInfo(sourceKey).isUsed
                m_PixelList.Item(targetKey).ColorMode = dmxf.GetPixelInfo(sourceKey).ColorMode
                m_PixelList.Item(targetKey).ChannelCount = dmxf.GetPixelInfo(sourceKey).ChannelCount

            Next
        Next
        ' Re-renders both views at 20 pixels per step from the rebuilt grid.
        Me.UpdatePixelImage(True, 20)
        Me.UpdatePixelMapImage(True, 20)
    End Sub

    ''' <summary>
    ''' Counter-clockwise quarter turn, using a snapshot like Rotate90CW. Size, MapSize and
    ''' DrawingSize are swapped the same way before the grid is rebuilt.
    ''' </summary>
    Public Sub Rotate90CCW()
        Dim dmxf As DMXFixture = Snapshot()
        Me.Size = New Size(dmxf.Size.Height, dmxf.Size.Width)
        Me.MapSize = New Size(dmxf.MapSize.Height, dmxf.MapSize.Width)

        Me.DrawingSize = New Size(CInt(dmxf.DrawingSize.Height), CInt(dmxf.DrawingSize.Width))
        Me.IsDMXFixture = dmxf.IsDMXFixture
        m_PixelList.Clear()
        Me.InitializePixelList(Me.Size)
        Dim oldWidth As Integer = dmxf.Size.Width
        Dim oldHeight As Integer = dmxf.Size.Height

        For county As Integer = 1 To oldHeight
            For countx As Integer = oldWidth To 1 Step -1
                Dim sourceKey As String = CStr(countx) & "," & CStr(county)
                ' Source (x,y) moves to (y, oldWidth − x + 1). For an old grid 3 wide and 2 high,
                ' (3,1) goes to (1,1) and (1,1) goes to (1,3): top-right to top-left and top-left
                ' to bottom-left.
                Dim targetKey As String = CStr(county) & "," & CStr(oldWidth - countx + 1)

                Dim ps As New DMXPixel
                m_PixelList.Item(targetKey).id = dmxf.GetPixelInfo(sourceKey).ID
                m_PixelList.Item(targetKey).isUsed = dmxf.GetPixelInfo(sourceKey).isUsed
                m_PixelList.Item(targetKey).ColorMode = dmxf.GetPixelInfo(sourceKey).ColorMode
                m_PixelList.Item(targetKey).ChannelCount = dmxf.GetPixelInfo(sourceKey).ChannelCount

            Next
        Next
        Me.UpdatePixelImage(True, 20)
        Me.UpdatePixelMapImage(True, 20)
    End Sub

    ''' <summary>
    ''' Flips the grid left to right while keeping Size, reading from a snapshot while the blank
    ''' list is refilled.
    ''' </summary>
    Public Sub MirrorHorizontal()
        Dim dmxf As DMXFixture = Snapshot()
        m_PixelList.Clear()
        Me.InitializePixelList(Me.Size)
        Dim oldWidth As Integer = dmxf.Size.Width
        Dim oldHeight As Integer = dmxf.Size.Height
        Me.DrawingSize = New Size(CInt(dmxf.DrawingSize.Height), CInt(dmxf.DrawingSize.Width))
        Me.IsDMXFixture = dmxf.IsDMXFixture
        For county As Integer = 1 To oldHeight
            For countx As Integer = oldWidth To 1 Step -1
                Dim sourceKey As String = CStr(countx) & "," & CStr(county)
                ' Column x moves to oldWidth − x + 1, so in a grid 4 wide, columns 1 and 4 swap,
                ' as do columns 2 and 3.
                Dim targetKey As String = CStr(oldWidth - countx + 1) & "," & CStr(county)

                Dim ps As New DMXPixel
                m_PixelList.Item(targetKey).id = dmxf.GetPixelInfo(sourceKey).ID
                m_PixelList.Item(targetKey).isUsed = dmxf.GetPixelInfo(sourceKey).isUsed
                m_PixelList.Item(targetKey).ColorMode = dmxf.GetPixelInfo(sourceKey).ColorMode
                m_PixelList.Item(targetKey).ChannelCount = dmxf.GetPixelInfo(sourceKey).ChannelCount

            Next
        Next
        ' With usegrid True, this render also resets DrawingSize to Size.
        Me.UpdatePixelImage(True, 20)
        Me.UpdatePixelMapImage(True, 20)
    End Sub

    ''' <summary>
    ''' Flips the grid top to bottom while keeping Size, reading from a snapshot while the blank
    ''' list is refilled.
    ''' </summary>
    Public Sub MirrorVertical()
        Dim dmxf As DMXFixture = Snapshot()
        m_PixelList.Clear()
        Me.InitializePixelList(Me.Size)
        Dim oldWidth As Integer = dmxf.Size.Width
        Dim oldHeight As Integer = dmxf.Size.Height
        Me.DrawingSize = New Size(CInt(dmxf.DrawingSize.Height), CInt(dmxf.DrawingSize.Width))
        Me.IsDMXFixture = dmxf.IsDMXFixture
        For county As Integer = oldHeight To 1 Step -1
            For countx As Integer = 1 To oldWidth
                Dim sourceKey As String = CStr(countx) & "," & CStr(county)
                ' Row y moves to oldHeight − y + 1, so in a grid 3 high, rows 1 and 3 swap and row
                ' 2 stays.
                Dim targetKey As String = CStr(countx) & "," & CStr(oldHeight - county + 1)

                Dim ps As New DMXPixel
                m_PixelList.Item(targetKey).id = dmxf.GetPixelInfo(sourceKey).ID
                m_PixelList.Item(targetKey).isUsed = dmxf.GetPixelInfo(sourceKey).isUsed
                m_PixelList.Item(targetKey).ColorMode = dmxf.GetPixelInfo(sourceKey).ColorMode
                m_PixelList.Item(targetKey).ChannelCount = dmxf.GetPixelInfo(sourceKey).ChannelCount

            Next
        Next
        Me.UpdatePixelImage(True, 20)
        Me.UpdatePixelMapImage(True, 20)
    End Sub


    ''' <summary>
    ''' Sets only m_Size and the flat or DMX flag, then renders; the pixel list is not rebuilt. A
    ''' DMX fixture therefore needs records already present for every cell of the new size, because
    ''' the border check looks up each key.
    ''' </summary>
    Public Sub Load(width As Integer, height As Integer, isdmxfixture As Boolean)

        m_Size = New Size(width, height)
        Me.IsDMXFixture = isdmxfixture
        LoadPixelList(m_Size)
    End Sub

    ''' <summary>
    ''' Recreates the two patch bitmaps at 7 pixels per step, then renders both views at 20 pixels
    ''' per step for a DMX fixture or 1 for a flat image. The flat image's bitmap thus matches its
    ''' cell count exactly. usegrid True resets DrawingSize and MapDrawingSize to the cell counts.
    ''' </summary>
    Private Sub LoadPixelList(size As Size)
        Dim x As Integer = size.Width
        Dim y As Integer = size.Height
        Dim gridsize As Double = 7
        m_Image = New Bitmap(CInt(x * gridsize), CInt(y * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)
        m_SelectedImage = New Bitmap(CInt(x * gridsize), CInt(y * gridsize), Drawing.Imaging.PixelFormat.Format32bppArgb)
        If IsDMXFixture Then
            UpdatePixelImage(True, 20)
            UpdatePixelMapImage(True, 20)
        Else
            UpdatePixelImage(True, 1)
            UpdatePixelMapImage(True, 1)
        End If
    End Sub

    ''' <summary>
    ''' Builds the fixture's channel description, one line per entry. First come an optional "NA:"
    ''' adapter line, the protocol lines and the "IP:" target. Then each valid static value becomes
    ''' an "Fi:" line. Last, each used pixel gets R, G, B and W lines. The ByRef list is shared
    ''' across calls, so a KiNet sync header is written only for the first fixture with a given sync
    ''' key.
    ''' </summary>
    Public Function GenerateFixtureString(ByRef KiNetSyncAdapterCheckList As List(Of String)) As String

        ' Recomputes LocationInPatch first, so the patch indexes below match the current position,
        ' stretch and rotation.
        CalculateDMXPixelLocationsInPatch()
        ' The patch width turns a 2-D patch cell into a single row-major index.
        Dim patchsize As New Size(Main.PatchWidth, Main.PatchHeight)
        m_infostring = ""
        Dim seperator As String = "R"
        Dim pixelindex As Integer
        Dim cm As String
        Dim sync As String = ""
        ' Sync key for the checklist: "Any Adapter Sync" with no adapter, otherwise the adapter
        ' name followed by " Sync".
        If ArtnetAdapter = "" Then
            sync = "Any Adapter Sync"
        Else
            sync = ArtnetAdapter & " Sync"
        End If

        If Not ArtnetAdapter = "" Then
            m_infostring = m_infostring & "NA:" & ArtnetAdapter & vbLf
        End If
        ' Header lines end with LF only; the pixel lines further down are separated by vbNewLine.
        Select Case Me.DmxProtocol
            Case DMXProtocols.ArtNet
                m_infostring &= "DP:Art-Net" & vbLf
            Case DMXProtocols.KiNetv1
                m_infostring &= "DP:KiNetv1" & vbLf
            Case DMXProtocols.KiNetv2
                If KiSync = False Then
                    m_infostring &= "DP:KiNetv2" & vbLf
                    m_infostring &= "HWPort:" & KiNetPhysicalPort & vbLf

                    If ChromASIC Then
                        m_infostring &= "ChromAsic:1" & vbLf
                    Else
                        m_infostring &= "ChromAsic:0" & vbLf
                    End If

                Else
                    ' Sync form of KiNet v2. When the sync key is not yet in the checklist, it
                    ' adds a broadcast "IP:" line and "KiNetFrame:1" before the usual HWPort and
                    ' ChromAsic lines.
                    m_infostring &= "DP:KiNetv2" & vbLf
                    'Add KiNet Hub (only one per network)
                    If Not KiNetSyncAdapterCheckList.Contains(sync) Then
                        'check if we already added a KiNet Hub command for this adapter
                        'if not create one and add it to the checklist
                        KiNetSyncAdapterCheckList.Add(sync)

                        'Find adapter IP in list
                        Dim KiNetAdapterIp As String = "255.255.255.255"
                        ' The broadcast list is keyed by adapter name; an empty or unknown adapter
                        ' keeps the default set just above.
                        If (Main.KiNetBroadCastList.ContainsKey(ArtnetAdapter)) Then
                            KiNetAdapterIp = Main.KiNetBroadCastList(ArtnetAdapter)
                        End If
                        m_infostring &= "IP:" & KiNetAdapterIp & vbLf
                        m_infostring &= "KiNetFrame:1" & vbLf
                    End If

                    m_infostring &= "HWPort:" & KiNetPhysicalPort & vbLf

                    If ChromASIC Then
                        m_infostring &= "ChromAsic:1" & vbLf
                    Else
                        m_infostring &= "ChromAsic:0" & vbLf
                    End If

                End If
        End Select
        ' Written for every protocol, after any sync header, so in the sync form two "IP:" lines
        ' can appear.
        m_infostring &= "IP:" & TargetIP & vbLf

        ' Each LF-separated line must hold exactly two numeric parts; any other line is skipped
        ' silently.
        Dim staticChannelValues() As String = Me.StaticDMXValues.Split(vbLf)
        For i As Integer = 0 To staticChannelValues.Length - 1 'for each line in the string
            Dim args() As String = staticChannelValues(i).Split(",")
            If args.Length = 2 AndAlso (IsNumeric(args(0)) And IsNumeric(args(1))) Then
                ' The channel is the offset plus StartAddress, clamped to 1–512, and the level is
                ' clamped to 0–255. For example, StartAddress 10 and the line "3,300" give channel
                ' 13 and level 255.
                Dim chan As Integer = CInt(CDbl(args(0)) + Me.StartAddress)
                Dim lvl As Integer = CInt(args(1))
                If chan < 1 Then chan = 1
                If chan > 512 Then chan = 512
                If lvl < 0 Then lvl = 0
                If lvl > 255 Then lvl = 255

                Dim artnetuni As Integer
                If Me.ArtnetDMXUniverse = -1 Then
                    ' do nothing
                Else
                    artnetuni = Me.ArtnetDMXUniverse
                    artnetuni.ToString()
                End If
                ' Field order is universe, subnet, channel, level. The pixel lines below put the
                ' subnet before the universe.
                m_infostring &= "Fi:" & Me.ArtnetDMXUniverse & ";" & Me.ArtnetSubnet & ";" & chan & ";" & lvl & vbLf
            End If
        Next

        ' Records are visited in collection order, which is row order, and unused cells write
        ' nothing.
        For Each pix As DMXPixel In m_PixelList
            If pix.isUsed Then
                For i = 0 To pix.ChannelCount - 1

                    ' Channel slot 0 is always R. Slots 1 and 2 become G and B only for colour
                    ' modes 0 to 2, and slot 3 becomes W only for mode 2; otherwise Continue For
                    ' skips that slot entirely, newline included. A slot from 4 upwards keeps the
                    ' letter left over from the previous slot.
                    Select Case i
                        Case 0
                            seperator = ";R"
                        Case 1
                            If pix.ColorMode = 0 Or pix.ColorMode = 1 Or pix.ColorMode = 2 Then
                                seperator = ";G"
                            Else
                                Continue For
                            End If
                        Case 2
                            If pix.ColorMode = 0 Or pix.ColorMode = 1 Or pix.ColorMode = 2 Then
                                seperator = ";B"
                            Else
                                Continue For
                            End If
                        Case 3
                            If pix.ColorMode = 2 Then
                                seperator = ";W"
                            Else
                                Continue For
                            End If
                    End Select

                    ' 1-based row-major patch index. For example, LocationInPatch (14,7) in a
                    ' patch 100 wide gives 14 + 1 + 7·100 = 715.
                    pixelindex = pix.LocationInPatch.X + 1 + pix.LocationInPatch.Y * patchsize.Width
                    cm = CStr(pix.ColorMode)

                    ' Colour modes 2 and −1 are written as 0; other modes are written unchanged.
                    If pix.ColorMode = 2 Or pix.ColorMode = -1 Then
                        cm = CStr(0)
                    End If
                    ' Writes index;letter;subnet;universe;channel;mode, with channel = ID + slot +
                    ' StartAddress − 1. For example, ID 1, slot 0, subnet 0, universe 1 and
                    ' StartAddress 10 give "715;R;0;1;10;0".
                    m_infostring &= pixelindex & seperator & ";" & m_ArtnetSubnet & ";" & m_ArtnetDMXUniverse & ";" & (pix.ID + i) + m_StartAddress - 1 & ";" & cm


                    ' Pixels with fewer than four channels are padded with zero lines for the
                    ' missing letters. One channel adds G, B and W, two add B and W after slot 1,
                    ' and three add W after slot 2.
                    If pix.ChannelCount = 1 Then
                        m_infostring &= vbNewLine & pixelindex & ";G;" & CStr(0) & ";" & 0 & ";" & CStr(0) & ";" & cm
                        m_infostring &= vbNewLine & pixelindex & ";B;" & CStr(0) & ";" & 0 & ";" & CStr(0) & ";" & cm
                        m_infostring &= vbNewLine & pixelindex & ";W;" & CStr(0) & ";" & 0 & ";" & CStr(0) & ";" & cm
                    End If

                    If pix.ChannelCount = 2 And i = 1 Then
                        m_infostring &= vbNewLine & pixelindex & ";B;" & CStr(0) & ";" & 0 & ";" & CStr(0) & ";" & cm
                        m_infostring &= vbNewLine & pixelindex & ";W;" & CStr(0) & ";" & 0 & ";" & CStr(0) & ";" & cm
                    End If
                    If pix.ChannelCount = 3 And i = 2 Then
                        m_infostring &= vbNewLine & pixelindex & ";W;" & CStr(0) & ";" & 0 & ";" & CStr(0) & ";" & cm
                    End If

                    ' Every channel line ends with a newline except the final channel of the
                    ' collection's last record, so the text ends without one when that record is
                    ' used.
                    If m_PixelList.Item(m_PixelList.Count) Is pix Then
                        If i < pix.ChannelCount - 1 Then
                            m_infostring &= vbNewLine
                        End If
                    Else
                        m_infostring &= vbNewLine
                    End If
                Next
            End If
        Next
        Return m_infostring

    End Function

    ''' <summary>
    ''' Serializes the pixel grid as six lines per record: X, Y, ID, isUsed as "True" or "False",
    ''' ColorMode and ChannelCount. Flat images and empty lists produce one fixed record in the same
    ''' layout: a used pixel at (1,1) with ID 1, mode 1 and 3 channels.
    ''' </summary>
    Public Function GeneratePixelString() As String
        m_infostring = ""
        If m_PixelList.Count = 0 Or Not IsDMXFixture Then
            m_infostring &= "1" & vbNewLine
            m_infostring &= "1" & vbNewLine
            m_infostring &= "1" & vbNewLine
            m_infostring &= "True" & vbNewLine
            m_infostring &= "1" & vbNewLine
            m_infostring &= "3" & vbNewLine
            Return m_infostring
        End If

        ' Records are written in collection order, so a reader rebuilding the grid gets them row
        ' by row.
        For Each pix As DMXPixel In m_PixelList

            If IsDMXFixture Then
                m_infostring &= pix.Position.X & vbNewLine
                m_infostring &= pix.Position.Y & vbNewLine
                m_infostring &= pix.ID & vbNewLine
                m_infostring &= pix.isUsed & vbNewLine
                m_infostring &= pix.ColorMode & vbNewLine
                m_infostring &= pix.ChannelCount & vbNewLine
            Else
                m_infostring &= pix.Position.X & vbNewLine
                m_infostring &= pix.Position.Y & vbNewLine
                m_infostring &= pix.ID & vbNewLine
                m_infostring &= pix.isUsed & vbNewLine
                m_infostring &= pix.ColorMode & vbNewLine
                m_infostring &= pix.ChannelCount & vbNewLine
                Exit For
            End If
        Next

        Return m_infostring

    End Function

End Class
