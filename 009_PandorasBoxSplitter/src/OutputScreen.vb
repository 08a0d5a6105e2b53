' Represents one output screen: a named rectangle placed on a canvas measured in source-video
' tiles, along with a video chain that records it to an AVI file. The constructors create a
' GenericFilter, a ChangeFormat converter and a DSVideoLogger, and name the file after the screen.
' InitExport then connects these according to the chosen pixel format and sends the start command
' with the output size and frame rate. CalculateRegions uses VideoSize, Location and Size to work
' out which part of each of nine tiles around the source frame the screen covers, and stores the
' results in m_region for callers to read.
Imports Mitov.VideoLab

Public Class OutputScreen
    Private m_ReSize As Drawing.Size
    Private m_EnableResize As Boolean
    Private m_size As Drawing.Size
    Private m_location As Drawing.Point
    Private m_Name As String
    Private m_ID As Integer
    Private m_selected As Boolean
    Private m_videoSize As Size
    ''' <summary>
    ''' Nine slots, filled by CalculateRegions, cover a 3x3 grid of video-sized tiles: index =
    ''' (row+1)*3 + (col+1), where row and col run from -1 to 1 and index 4 is the frame at the
    ''' origin.
    ''' </summary>
    Public m_region(8) As Main.Regions
    Private m_OutFileName As String
    Public GenFilter As GenericFilter
    Public ChangeFormat As ChangeFormat
    Public DsVlogger As DSVideoLogger

    ''' <summary>
    ''' Closes only DsVlogger, the last stage of the chain that InitExport connects.
    ''' </summary>
    Public Sub Close()
        DsVlogger.Close()
    End Sub
    Public Property Selected As Boolean
        Get
            Return Me.m_selected
        End Get
        Set(ByVal value As Boolean)
            Me.m_selected = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the screen name from the number, so ID 3 gives "Output3" and the file "Output3.avi".
    ''' </summary>
    Public Sub New(ByVal ID As Integer)
        m_Name = "Output" & ID
        GenFilter = New GenericFilter
        ChangeFormat = New ChangeFormat
        DsVlogger = New DSVideoLogger
        DsVlogger.FileName = m_Name + ".avi"
        m_OutFileName = m_Name + ".avi"
    End Sub

    
    ''' <summary>
    ''' Same as the numeric constructor, except that the given text is used as the name and file
    ''' stem.
    ''' </summary>
    Public Sub New(ByVal InName As String)
        m_Name = InName
        GenFilter = New GenericFilter
        ChangeFormat = New ChangeFormat
        DsVlogger = New DSVideoLogger
        DsVlogger.FileName = m_Name + ".avi"
        m_OutFileName = m_Name + ".avi"
    End Sub

    ''' <summary>
    ''' The format is matched by substring, and each matching branch connects pins. RGBA32bit feeds
    ''' the logger directly; every other listed format goes through ChangeFormat with its Format
    ''' set. If nothing matches, no pins are connected, but the start command is still sent.
    ''' </summary>
    Public Sub InitExport(ByVal OutWidth As Integer, ByVal OutHeight As Integer, ByVal FrameRate As Integer, ByVal AVIFormat As String)
        ' For this and the similar branches below, the chain is GenFilter -> ChangeFormat ->
        ' DsVlogger, with the converter's target format set between the two connections.
        If AVIFormat.Contains("RGB24bit") Then
            GenFilter.OutputPin.Connect(ChangeFormat.InputPin)
            ChangeFormat.Format = VideoFormat.RGB24bpp
            ChangeFormat.OutputPin.Connect(DsVlogger.InputPin)
        End If
        ' No converter is used here: the generic filter's output goes straight into the logger.
        If AVIFormat.Contains("RGBA32bit") Then
            GenFilter.OutputPin.Connect(DsVlogger.InputPin)
        End If
        If AVIFormat.Contains("YUY2") Then
            GenFilter.OutputPin.Connect(ChangeFormat.InputPin)
            ChangeFormat.Format = VideoFormat.YUY2
            ChangeFormat.OutputPin.Connect(DsVlogger.InputPin)
        End If
        If AVIFormat.Contains("RGB555") Then
            GenFilter.OutputPin.Connect(ChangeFormat.InputPin)
            ChangeFormat.Format = VideoFormat.RGB555
            ChangeFormat.OutputPin.Connect(DsVlogger.InputPin)
        End If
        If AVIFormat.Contains("RGB565") Then
            GenFilter.OutputPin.Connect(ChangeFormat.InputPin)
            ChangeFormat.Format = VideoFormat.RGB565
            ChangeFormat.OutputPin.Connect(DsVlogger.InputPin)
        End If
        If AVIFormat.Contains("UYVY") Then
            GenFilter.OutputPin.Connect(ChangeFormat.InputPin)
            ChangeFormat.Format = VideoFormat.UYVY
            ChangeFormat.OutputPin.Connect(DsVlogger.InputPin)
        End If
        If AVIFormat.Contains("IYUV") Then
            GenFilter.OutputPin.Connect(ChangeFormat.InputPin)
            ChangeFormat.Format = VideoFormat.IYUV
            ChangeFormat.OutputPin.Connect(DsVlogger.InputPin)
        End If
        ' CUInt throws OverflowException for a negative width, height or rate. That error, like
        ' any failure of the start command, is caught here and not passed on to the caller.
        Try
            Me.GenFilter.SendStartCommand(CUInt(OutWidth), CUInt(OutHeight), CUInt(FrameRate))

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Size of one source tile. CalculateRegions uses it both to lay out the 3x3 grid and to
    ''' translate each overlap into tile-local coordinates.
    ''' </summary>
    Public Property VideoSize As Size
        Get
            Return Me.m_videoSize
        End Get
        Set(ByVal value As Size)
            Me.m_videoSize = value
        End Set
    End Property
    Public Property EnableResize As Boolean
        Get
            Return Me.m_EnableResize
        End Get
        Set(ByVal value As Boolean)
            Me.m_EnableResize = value
        End Set
    End Property
    Public Property ReSize As Drawing.Size
        Get
            Return Me.m_ReSize
        End Get
        Set(ByVal value As Drawing.Size)
            Me.m_ReSize = value
        End Set
    End Property

    Public Property Size As Drawing.Size
        Get
            Return Me.m_size
        End Get
        Set(ByVal value As Drawing.Size)
            Me.m_size = value
        End Set
    End Property

    Public Property Location As Drawing.Point
        Get
            Return Me.m_location
        End Get
        Set(ByVal value As Drawing.Point)
            Me.m_location = value
        End Set
    End Property

    ''' <summary>
    ''' Each step intersects the screen rectangle (Location, Size) with one tile, then subtracts
    ''' that tile's offset so the result is in that tile's own coordinates. Example with a 1920x1080
    ''' tile, Location (1800,-100) and Size 400x300: tile 1 gives (1800,980,120,100), tile 2 gives
    ''' (0,980,280,100), tile 4 gives (1800,0,120,200) and tile 5 gives (0,0,280,200). All other
    ''' slots are marked not in use. Any part of the screen outside the nine tiles is ignored.
    ''' </summary>
    Public Sub CalculateRegions()
        ' Tile 0 is the top-left neighbour, with its origin at (-width, -height).
        m_region(0).Rectangle = Drawing.Rectangle.Intersect(New Drawing.Rectangle(0 - m_videoSize.Width, 0 - m_videoSize.Height, m_videoSize.Width, m_videoSize.Height), New Drawing.Rectangle(Me.m_location.X, Me.m_location.Y, Me.m_size.Width, Me.m_size.Height))
        ' Rectangle.Intersect returns an empty rectangle when there is no overlap. Screens that
        ' only touch a tile edge also produce zero width or height, so both cases leave the slot
        ' unused.
        If m_region(0).Rectangle.Width > 0 And m_region(0).Rectangle.Height > 0 Then
            m_region(0).InUse = True
            ' Adding the tile size back moves the overlap from canvas coordinates into the tile's
            ' own 0-based coordinates.
            m_region(0).Rectangle = New Drawing.Rectangle(m_videoSize.Width + m_region(0).Rectangle.X, m_videoSize.Height + m_region(0).Rectangle.Y, m_region(0).Rectangle.Width, m_region(0).Rectangle.Height)
        Else
            m_region(0).InUse = False
        End If
        m_region(1).Rectangle = Drawing.Rectangle.Intersect(New Drawing.Rectangle(0, 0 - m_videoSize.Height, m_videoSize.Width, m_videoSize.Height), New Drawing.Rectangle(Me.m_location.X, Me.m_location.Y, Me.m_size.Width, Me.m_size.Height))
        If m_region(1).Rectangle.Width > 0 And m_region(1).Rectangle.Height > 0 Then
            m_region(1).InUse = True
            m_region(1).Rectangle = New Drawing.Rectangle(m_region(1).Rectangle.X, m_videoSize.Height + m_region(1).Rectangle.Y, m_region(1).Rectangle.Width, m_region(1).Rectangle.Height)
        Else
            m_region(1).InUse = False
        End If
        m_region(2).Rectangle = Drawing.Rectangle.Intersect(New Drawing.Rectangle(m_videoSize.Width, 0 - m_videoSize.Height, m_videoSize.Width, m_videoSize.Height), New Drawing.Rectangle(Me.m_location.X, Me.m_location.Y, Me.m_size.Width, Me.m_size.Height))
        If m_region(2).Rectangle.Width > 0 And m_region(2).Rectangle.Height > 0 Then
            m_region(2).InUse = True
            m_region(2).Rectangle = New Drawing.Rectangle(m_region(2).Rectangle.X - m_videoSize.Width, m_videoSize.Height + m_region(2).Rectangle.Y, m_region(2).Rectangle.Width, m_region(2).Rectangle.Height)
        Else
            m_region(2).InUse = False
        End If
        m_region(3).Rectangle = Drawing.Rectangle.Intersect(New Drawing.Rectangle(0 - m_videoSize.Width, 0, m_videoSize.Width, m_videoSize.Height), New Drawing.Rectangle(Me.m_location.X, Me.m_location.Y, Me.m_size.Width, Me.m_size.Height))
        If m_region(3).Rectangle.Width > 0 And m_region(3).Rectangle.Height > 0 Then
            m_region(3).InUse = True
            m_region(3).Rectangle = New Drawing.Rectangle(m_videoSize.Width + m_region(3).Rectangle.X, m_region(3).Rectangle.Y, m_region(3).Rectangle.Width, m_region(3).Rectangle.Height)
        Else
            m_region(3).InUse = False
        End If
        ' For the centre tile, canvas and tile coordinates are the same, so the overlap is stored
        ' without any shift.
        m_region(4).Rectangle = Drawing.Rectangle.Intersect(New Drawing.Rectangle(0, 0, m_videoSize.Width, m_videoSize.Height), New Drawing.Rectangle(Me.m_location.X, Me.m_location.Y, Me.m_size.Width, Me.m_size.Height))
        If m_region(4).Rectangle.Width > 0 And m_region(4).Rectangle.Height > 0 Then
            m_region(4).InUse = True
            m_region(4).Rectangle = New Drawing.Rectangle(m_region(4).Rectangle.X, m_region(4).Rectangle.Y, m_region(4).Rectangle.Width, m_region(4).Rectangle.Height)
        Else
            m_region(4).InUse = False
        End If
        m_region(5).Rectangle = Drawing.Rectangle.Intersect(New Drawing.Rectangle(m_videoSize.Width, 0, m_videoSize.Width, m_videoSize.Height), New Drawing.Rectangle(Me.m_location.X, Me.m_location.Y, Me.m_size.Width, Me.m_size.Height))
        If m_region(5).Rectangle.Width > 0 And m_region(5).Rectangle.Height > 0 Then
            m_region(5).InUse = True
            m_region(5).Rectangle = New Drawing.Rectangle(m_region(5).Rectangle.X - m_videoSize.Width, m_region(5).Rectangle.Y, m_region(5).Rectangle.Width, m_region(5).Rectangle.Height)
        Else
            m_region(5).InUse = False
        End If
        m_region(6).Rectangle = Drawing.Rectangle.Intersect(New Drawing.Rectangle(0 - m_videoSize.Width, m_videoSize.Height, m_videoSize.Width, m_videoSize.Height), New Drawing.Rectangle(Me.m_location.X, Me.m_location.Y, Me.m_size.Width, Me.m_size.Height))
        If m_region(6).Rectangle.Width > 0 And m_region(6).Rectangle.Height > 0 Then
            m_region(6).InUse = True
            m_region(6).Rectangle = New Drawing.Rectangle(m_videoSize.Width + m_region(6).Rectangle.X, m_region(6).Rectangle.Y - m_videoSize.Height, m_region(6).Rectangle.Width, m_region(6).Rectangle.Height)
        Else
            m_region(6).InUse = False
        End If
        m_region(7).Rectangle = Drawing.Rectangle.Intersect(New Drawing.Rectangle(0, m_videoSize.Height, m_videoSize.Width, m_videoSize.Height), New Drawing.Rectangle(Me.m_location.X, Me.m_location.Y, Me.m_size.Width, Me.m_size.Height))
        If m_region(7).Rectangle.Width > 0 And m_region(7).Rectangle.Height > 0 Then
            m_region(7).InUse = True
            m_region(7).Rectangle = New Drawing.Rectangle(m_region(7).Rectangle.X, m_region(7).Rectangle.Y - m_videoSize.Height, m_region(7).Rectangle.Width, m_region(7).Rectangle.Height)
        Else
            m_region(7).InUse = False
        End If
        ' Tile 8 is the bottom-right neighbour, so both the width and the height are subtracted to
        ' make its coordinates local.
        m_region(8).Rectangle = Drawing.Rectangle.Intersect(New Drawing.Rectangle(m_videoSize.Width, m_videoSize.Height, m_videoSize.Width, m_videoSize.Height), New Drawing.Rectangle(Me.m_location.X, Me.m_location.Y, Me.m_size.Width, Me.m_size.Height))
        If m_region(8).Rectangle.Width > 0 And m_region(8).Rectangle.Height > 0 Then
            m_region(8).InUse = True
            m_region(8).Rectangle = New Drawing.Rectangle(m_region(8).Rectangle.X - m_videoSize.Width, m_region(8).Rectangle.Y - m_videoSize.Height, m_region(8).Rectangle.Width, m_region(8).Rectangle.Height)
        Else
            m_region(8).InUse = False
        End If
    End Sub
    ''' <summary>
    ''' Changing Name does not rename the output file; only the constructors and OutFileName set the
    ''' file name.
    ''' </summary>
    Public Property Name As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal value As String)
            Me.m_Name = value
        End Set
    End Property
    ''' <summary>
    ''' The setter expects a name without an extension and appends ".avi" to both the stored name
    ''' and the logger's file name. Writing the getter's value back would give "x.avi.avi".
    ''' </summary>
    Public Property OutFileName As String
        Get
            Return Me.m_OutFileName
        End Get
        Set(ByVal value As String)
            Me.m_OutFileName = value + ".avi"
            Me.DsVlogger.FileName = value + ".avi"
        End Set
    End Property
End Class
