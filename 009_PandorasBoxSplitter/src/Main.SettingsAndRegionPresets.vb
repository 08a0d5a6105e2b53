Option Explicit On

Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D



Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Public ImageFilePath As String = ""
    Public VideoFilePath As String = ""
    ''' <summary>
    ''' Held as a Single, so a version such as 1.1 is stored only approximately. Compare it with
    ''' &lt; or &gt; or a small tolerance, not exact equality, or a value read back may not match a
    ''' literal.
    ''' </summary>
    Public ProjectVersionNr As Single
    Public MainSettings As MainSettingsC
    ''' <summary>
    ''' A class-level Dim is Private in Visual Basic. This field and the other Dim fields below can
    ''' be reached only from code inside Main, across all its Partial parts. Public and Friend
    ''' fields can also be set from outside the class.
    ''' </summary>
    Dim SAXSettings As SettingsSAXC
    Public Batch_SaveReadNow As Integer
    ''' <summary>
    ''' LoadSettings and SaveSettings go through LastOpenedSavedFileName, without the m_ prefix.
    ''' Neither method names this field directly.
    ''' </summary>
    Public m_LastOpenedSavedFileName As String = ""

    Public m_fileCount As Integer = 0
    Public m_fileIndex As Integer = 0

    ''' <summary>
    ''' VB Collection objects are 1-based, which is why currentBatchToMpegIndex below starts at 1.
    ''' </summary>
    Dim Batchlist1 As New Collection
    ''' <summary>
    ''' Collection.Add with a key that is already present raises an error. Items can be read either
    ''' by 1-based position or by their string key, so each batch list must keep its keys unique.
    ''' </summary>
    Dim Batchlist2 As New Collection
    Dim Batchlist3 As New Collection
    Dim Batchlist4 As New Collection
    Dim Batchlist5 As New Collection
    Dim Batchlist6 As New Collection
    Dim Batchlist7 As New Collection
    Dim Batchlist8 As New Collection

    ''' <summary>
    ''' SortedList keeps its entries ordered by key, so items come back in key order, not insertion
    ''' order.
    ''' </summary>
    Dim BatchlistS1 As New SortedList
    ''' <summary>
    ''' SortedList.Add throws an ArgumentException when the key already exists or is Nothing, while
    ''' assigning through the indexer replaces the entry instead. All keys in one list must be
    ''' comparable with each other, so mixing, say, strings and integers as keys fails at the first
    ''' comparison.
    ''' </summary>
    Dim BatchlistS2 As New SortedList
    Dim BatchlistS3 As New SortedList
    Dim BatchlistS4 As New SortedList
    Dim BatchlistS5 As New SortedList
    Dim BatchlistS6 As New SortedList
    Dim BatchlistS7 As New SortedList
    Dim BatchlistS8 As New SortedList

    ''' <summary>
    ''' Friend lets other classes in the same assembly read and set this flag, unlike the private
    ''' Dim fields around it.
    ''' </summary>
    Friend m_HighPerformanceMode As Boolean = False

    Dim discbusy As Boolean = False
    Dim PostProcessToMpeg As Boolean = False
    Dim CloseAfterImageSeqExport As Boolean = False
    ''' <summary>
    ''' Lock object; only its identity matters.
    ''' </summary>
    Dim m_sync As New Object()
    Dim backtitel As String

    Dim MainDesignViewImgsize As String

    Dim m_MultiBatchInstanceCount As Integer = 1
    Dim m_OverwriteFilesOnBatch As Boolean = False
    Dim m_InMultiBatchMode As Boolean = False

    Dim ImageCounter As Integer = 0
    ''' <summary>
    ''' Output frame numbering starts at 1, not 0.
    ''' </summary>
    Dim MPEGOutFrameIndex As Integer = 1

    Dim MPEGAbortExport As Boolean = False
    Dim exporttype As String = ""

    Dim BatchToMpeg As New Collection
    ''' <summary>
    ''' Reading BatchToMpeg at index 0 or at Count + 1 raises an error. A walk through the list
    ''' therefore runs from this start up to BatchToMpeg.Count inclusive, and a reset must return
    ''' the index to 1, not 0.
    ''' </summary>
    Dim currentBatchToMpegIndex As Integer = 1
    ''' <summary>
    ''' Stays 0 until a frame rate is set.
    ''' </summary>
    Dim MPEGFrameRate As Single = 0


    ''' <summary>
    ''' Values are set explicitly. Anything that stores these as numbers depends on them, so append
    ''' new members instead of renumbering.
    ''' </summary>
    Public Enum ExportHighPerformanceCodecE As Integer
        ''' <summary>
        ''' 0 is also the value every unassigned field of this enum type holds, so an unset codec
        ''' reads as Xvid. Converting a stored integer outside 0 to 2 into this type raises no
        ''' error, so the cast alone does not validate a stored value.
        ''' </summary>
        Xvid = 0
        Divx = 1
        Windows = 2
    End Enum

    ''' <summary>
    ''' Same rule as above. Reordering would change the stored integer of each shape.
    ''' </summary>
    Public Enum OutputAreaShapeE As Integer
        ''' <summary>
        ''' Being 0, Rectangular is what an unassigned field of this type holds, so a shape that was
        ''' never set is treated as rectangular.
        ''' </summary>
        Rectangular = 0
        Oval = 1
        Polygonal = 2
    End Enum

    ''' <summary>
    ''' Same rule as above. The spherical wraps follow the four edge wraps and keep the numbers 5
    ''' and 6.
    ''' </summary>
    Public Enum OutputWrapTypeE As Integer
        ''' <summary>
        ''' None is 0, the value of any unassigned field of this type, so an area without a chosen
        ''' wrap reads as no wrap.
        ''' </summary>
        None = 0
        Left = 1
        Right = 2
        Top = 3
        Bottom = 4
        SphericalTop = 5
        SphericalBottom = 6
    End Enum

    ''' <summary>
    ''' Field initializers run after the base Form constructor and before the body of New. This
    ''' buffer therefore exists before New creates AVIBuffer and AVI2Buffer, and the form ends up
    ''' with three separate VideoBuffer objects.
    ''' </summary>
    Dim ABuffer As New Mitov.VideoLab.VideoBuffer()

    Dim VideoMode As String = "Mitov"

    ''' <summary>
    ''' Also created by an initializer, so the skinning object exists before New runs and before
    ''' InitializeComponent builds any control.
    ''' </summary>
    Dim Dskin As New Sellaza.Interop.Wbocx.Skinning

    ''' <summary>
    ''' Sets the editing and export defaults before InitializeComponent builds the controls. Source
    ''' and screen both start at 1920 x 1080, zoom at 1.0 and no offset. InputSizeString "0x0"
    ''' matches the zero source image size.
    ''' </summary>
    Public Sub New()
        ' Every assignment here runs before InitializeComponent, when the designer controls do not
        ' exist yet, so none of these members may touch a control. Handlers that fire while
        ' InitializeComponent sets control properties already see these values.
        InputMode = InputModes.None
        OutputMode = OutputModes.None
        SourceImgWidth = 0
        SourceImgHeight = 0
        SourceLoc = New Point(0, 0)
        SourceSize = New Size(1920, 1080)
        ScreenSize = New Size(1920, 1080)
        Zoomfactor = 1.0
        Xoffset = 0
        Yoffset = 0
        ShowWrapZone = True
        DoNotDrawImage = False
        InputSizeString = "0x0"
        InputSizeVisible = False
        Targetpath = ""
        ExportingToImage = False
        ExportingToVideo = False
        ImgSeqIndex = 0
        curindex = 0
        PausePlayback = False
        UIFrozen = False
        CancelExport = False
        overrideMpegSize = False
        AVIBuffer = New Mitov.VideoLab.VideoBuffer()
        AVI2Buffer = New Mitov.VideoLab.VideoBuffer()
        ' Environment.ProcessorCount counts logical processors, not physical cores. A machine with
        ' 4 cores and two hardware threads per core reports 8.
        LogicalProcessorCount = Environment.ProcessorCount
        InitializeComponent()
    End Sub

    Public Sub LoadSettings()
        ' Any failure jumps to the Catch and is swallowed silently, for example a missing file or
        ' a line that CBool or CInt cannot convert. Fields already assigned keep their new values
        ' and the rest keep their old ones. If the second line reads abc, only
        ' LastOpenedSavedFileName has changed.
        Try
            ' Reads the five lines in the exact order SaveSettings writes them: last opened file,
            ' overwrite flag, output folder, instance count, image sequence folder. Both sides
            ' must keep the same order and UTF-16 encoding. The relative name resolves against the
            ' current working directory, not the program folder.
            loadfile = My.Computer.FileSystem.OpenTextFileReader("SplitterSettings.dat", System.Text.Encoding.Unicode)
            LastOpenedSavedFileName = loadfile.ReadLine
            OverwriteFilesOnBatch = CBool(loadfile.ReadLine())
            TargetOutputFolder = loadfile.ReadLine
            ' CInt rounds a fractional string to the nearest even integer, so a hand-edited line
            ' holding 2.5 loads as 2 and 3.5 loads as 4.
            MultiBatchInstanceCount = CInt(loadfile.ReadLine())
            SourceImgSeqFolder = loadfile.ReadLine
            ' This Close releases the file on the normal path. The Catch closes it again only
            ' because an exception can skip this line.
            loadfile.Close()
        Catch ex As Exception
            ' If OpenTextFileReader itself failed, loadfile still holds whatever it held before,
            ' possibly Nothing, so this Close can throw too. The empty inner Catch discards that
            ' second error, so LoadSettings returns normally in every case.
            Try
                loadfile.Close()
            Catch ex2 As Exception
            End Try
        End Try

    End Sub

    Public Sub SaveSettings()
        ' As in LoadSettings, any exception is swallowed and the caller gets no sign that the save
        ' failed.
        Try
            ' Append is False, so every save replaces the whole file. Lines end in a bare LF,
            ' which ReadLine accepts. Each value must stay free of line breaks, or every later
            ' field shifts by one line when loaded.
            savefile = My.Computer.FileSystem.OpenTextFileWriter("SplitterSettings.dat", False, System.Text.Encoding.Unicode)
            ' Concatenating Nothing with vbLf yields just vbLf. An unset string therefore saves as
            ' an empty line and loads back as an empty string, not Nothing.
            savefile.Write(LastOpenedSavedFileName & vbLf)
            ' CStr gives "True" or "False", which CBool in LoadSettings parses back.
            savefile.Write(CStr(OverwriteFilesOnBatch) & vbLf)
            savefile.Write(TargetOutputFolder & vbLf)
            savefile.Write(CStr(MultiBatchInstanceCount) & vbLf)
            savefile.Write(SourceImgSeqFolder & vbLf)
            ' Opening with append set to False has already emptied the file. An error between the
            ' open and this Close leaves fewer than five lines on disk, and the next LoadSettings
            ' then reads that shortened file.
            savefile.Close()
        Catch ex As Exception
            ' Same pattern as in LoadSettings. A failed open leaves savefile holding its earlier
            ' value or Nothing, and the inner Catch swallows the error from closing it.
            Try
                savefile.Close()
            Catch ex2 As Exception
            End Try
        End Try

    End Sub

    Public isXP As Boolean = False
    Public t_OSisXP As Boolean = False
    Public ShowGui As Boolean = True
    Public m_ProjectLoadedOrSaved As Boolean = False
    Public MeLoaded As Boolean = False
    Dim MpegEncoderAvailable As Boolean = False

    Public VResolution As String = ""
    ''' <summary>
    ''' ScreenCollection is a 1-based Collection like the batch lists, while ScreenId starts at 0.
    ''' ScreenCollection(0) raises an error, so a 0-based id has to be shifted by one before it is
    ''' used as a position here.
    ''' </summary>
    Public ScreenCollection As New Collection
    Public ScreenId As Integer = 0

    ''Painting Areas Declarations
    ''Rubberbanding

    Friend selectionArea As New rubberband(Me, rubberband.RubberBandStyle.DashedLine, Color.White)

    'ImageViewer
    Private Sub createOutputToolStripButton1_Click(sender As Object, e As EventArgs) Handles createOutputToolStripButton1.Click
        ' Every create-region handler repeats the same highlight pattern: create button and menu
        ' item blue, move and drag back to the control color. A new input mode or button has to be
        ' added to each copy.
        InputMode = InputModes.CreateScreen
        ' Unlike the preset entries, this handler leaves CreateSize unchanged. A region created
        ' after this button uses the size from the most recent preset, or whatever CreateSize held
        ' before any preset was chosen.
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        ' The button and the menu item both turn RoyalBlue so the toolbar and the menu show the
        ' same active mode. The move and drag controls go back to Control so only one mode looks
        ' selected.
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    ''' <summary>
    ''' The menu item names hint only at the height. The width comes from the Size set here, so this
    ''' entry creates 3840 x 1200 regions.
    ''' </summary>
    Private Sub X1200ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles X1200ToolStripMenuItem1.Click
        CreateSize = New Size(3840, 1200)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    ''' <summary>
    ''' Creates 3840 x 1080 regions, a different width from the other 1080 entries.
    ''' </summary>
    Private Sub X1080ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles X1080ToolStripMenuItem2.Click
        CreateSize = New Size(3840, 1080)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    ''' <summary>
    ''' Creates 2048 x 1080 regions.
    ''' </summary>
    Private Sub X1080ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X1080ToolStripMenuItem.Click
        CreateSize = New Size(2048, 1080)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    ''' <summary>
    ''' Creates 2048 x 768 regions, while the entry with the suffix 1 creates 1024 x 768.
    ''' </summary>
    Private Sub X768ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X768ToolStripMenuItem.Click
        CreateSize = New Size(2048, 768)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X1200ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X1200ToolStripMenuItem.Click
        ' 1920 x 1200 has a 16:10 shape. It is the same height as the 3840 x 1200 entry, at half
        ' its width.
        CreateSize = New Size(1920, 1200)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X1080ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles X1080ToolStripMenuItem1.Click
        ' 1920 x 1080 matches the SourceSize and ScreenSize that New sets, so a region from this
        ' entry has the default screen size.
        CreateSize = New Size(1920, 1080)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X1050ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X1050ToolStripMenuItem.Click
        ' 1400 x 1050 has a 4:3 shape, since 1400 / 1050 reduces to 4 / 3.
        CreateSize = New Size(1400, 1050)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    ''' <summary>
    ''' Creates 1280 x 1024 regions. The entries with suffixes 1 and 2 create 1024 x 1024 and 2048 x
    ''' 1024.
    ''' </summary>
    Private Sub X1024ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X1024ToolStripMenuItem.Click
        CreateSize = New Size(1280, 1024)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X768ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles X768ToolStripMenuItem1.Click
        ' 1024 x 768 is 4:3, while 2048 x 768 from the other 768 entry is 8:3.
        CreateSize = New Size(1024, 768)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X600ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X600ToolStripMenuItem.Click
        ' 800 / 600 and 640 / 480 both reduce to 4 / 3, the same shape as 1024 x 768.
        CreateSize = New Size(800, 600)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X480ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X480ToolStripMenuItem.Click
        CreateSize = New Size(640, 480)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    ''' <summary>
    ''' The largest preset, 4096 x 4096.
    ''' </summary>
    Private Sub X4096ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X4096ToolStripMenuItem.Click
        CreateSize = New Size(4096, 4096)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    ''' <summary>
    ''' Creates 4096 x 2048 regions. The entry without the suffix creates 2048 x 2048.
    ''' </summary>
    Private Sub X2048ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles X2048ToolStripMenuItem1.Click
        CreateSize = New Size(4096, 2048)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    ''' <summary>
    ''' Creates 4000 x 2000 regions, a 2:1 size that is not a power of two.
    ''' </summary>
    Private Sub X2000ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X2000ToolStripMenuItem.Click
        CreateSize = New Size(4000, 2000)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X2048ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X2048ToolStripMenuItem.Click
        ' The square presets run 128, 256, 512, 1024, 2048 and 4096, each a power of two.
        CreateSize = New Size(2048, 2048)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X1024ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles X1024ToolStripMenuItem2.Click
        ' 2048 x 1024 is 2:1. For each square size from 128 to 2048 there is a 2:1 entry of double
        ' width, plus the extra 128 x 64.
        CreateSize = New Size(2048, 1024)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X1024ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles X1024ToolStripMenuItem1.Click
        CreateSize = New Size(1024, 1024)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X512ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles X512ToolStripMenuItem1.Click
        ' Here the suffix 1 entry is the 2:1 size and the unsuffixed entry is the square 512 x
        ' 512. The same holds for the 256, 128 and 2048 entries but not for 1024, where the suffix
        ' 1 entry is the square one.
        CreateSize = New Size(1024, 512)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X512ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X512ToolStripMenuItem.Click
        CreateSize = New Size(512, 512)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X256ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles X256ToolStripMenuItem1.Click
        CreateSize = New Size(512, 256)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X256ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X256ToolStripMenuItem.Click
        CreateSize = New Size(256, 256)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X128ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles X128ToolStripMenuItem1.Click
        CreateSize = New Size(256, 128)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X128ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X128ToolStripMenuItem.Click
        CreateSize = New Size(128, 128)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    Private Sub X64ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles X64ToolStripMenuItem.Click
        ' 128 x 64 is the smallest preset; the menu item name carries only the height 64.
        CreateSize = New Size(128, 64)
        InputMode = InputModes.CreateScreen
        MoveToolStripButton2.BackColor = Color.FromKnownColor(KnownColor.Control)
        DragToolStripButton3.BackColor = Color.FromKnownColor(KnownColor.Control)
        createOutputToolStripButton1.BackColor = Color.RoyalBlue
        CreateRegionToolStripMenuItem.BackColor = Color.RoyalBlue
        DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
        MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
    End Sub

    ''' <summary>
    ''' This and the next handler are two menu entries for the same action, so both must keep
    ''' calling AlignPanorama.
    ''' </summary>
    Private Sub AlignPanorama360OutputToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignPanorama360OutputToolStripMenuItem.Click
        AlignPanorama()
    End Sub

    Private Sub AlignOutputsToPanorama360ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignOutputsToPanorama360ToolStripMenuItem.Click
        AlignPanorama()
    End Sub

    ''' <summary>
    ''' Two entries also share AlignOutputsToFitScreen, AlignOutputsWithOverlap and
    ''' AlignOutputsCountToFitScreen. Change the routine, not one handler.
    ''' </summary>
    Private Sub AlignOutputsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignOutputsToolStripMenuItem.Click
        AlignOutputsToFitScreen()
    End Sub

    Private Sub AlignOutputsForPanoramaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignOutputsForPanoramaToolStripMenuItem.Click
        ' Despite the panorama in the item name, this calls AlignOutputsWithOverlap, the same
        ' routine as the WithOverlap entry, and not AlignPanorama.
        AlignOutputsWithOverlap()
    End Sub

    Private Sub AlignOutputsToFitScreenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignOutputsToFitScreenToolStripMenuItem.Click
        ' Shares AlignOutputsToFitScreen with the handler of the shorter name
        ' AlignOutputsToolStripMenuItem.
        AlignOutputsToFitScreen()
    End Sub

    Private Sub AlignOutputsWithOverlapToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignOutputsWithOverlapToolStripMenuItem.Click
        AlignOutputsWithOverlap()
    End Sub

    Private Sub AlignOutputCounttofitScreenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignOutputCounttofitScreenToolStripMenuItem.Click
        AlignOutputsCountToFitScreen()
    End Sub

    Private Sub AlignOutputsCountToFitScreenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignOutputsCountToFitScreenToolStripMenuItem.Click
        AlignOutputsCountToFitScreen()
    End Sub

    Private Sub ClearAllOutputsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearAllOutputsToolStripMenuItem.Click
        ' Among these handlers ClearAllOutputs has one menu entry, while each align routine is
        ' reached from two.
        ClearAllOutputs()
    End Sub
End Class
