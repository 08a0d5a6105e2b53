' Picks the grid point or vertex nearest the last 3D click and marks it selected, then, when soft
' selection is on, marks every point within SoftSelectionRange of it as soft-selected along with
' its distance. One path serves loaded 3ds geometry, whose picks are kept in a keyed collection,
' and another serves the FFD control grid or the output mesh grid, whose picks are flags on grid
' points. Both paths read the hit fields LastHitResultPoint and LastmeshHitResult, and most
' routines here raise changesmade. The colour setters store a colour and then rebuild the wire
' brush of every mesh in MeshCol. The form's Load handler fixes the culture, reads the start mode
' and an optional comma-separated background-task command, builds the surfaces, finds a local
' address and this instance's number, creates matching WinForms and WPF cursors, and starts the
' UDP, remoting, TCP and mask components.
Imports System
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Management
Imports System.Windows.Forms.Form
Imports System.Drawing.Imaging
Imports System.Globalization


Partial Public Class TorlaBex
    Inherits Form

    ''' <summary>
    ''' Created in the Load handler, which joins a multicast group with it and routes its NewMessage
    ''' event to NewUDPMessage.
    ''' </summary>
    Public UDPListener As UDPConnection
    Public curMove, curRotate, curScale, curZoom, curDrag As Cursor
    Public curMask, curMaskFill, curMaskDelete As Cursor
    Public curAddMarker, curMarkerTarget As Cursor
    ''' <summary>
    ''' WPF counterparts of the WinForms cursors above; each pair is built from the same icon handle
    ''' in the Load handler.
    ''' </summary>
    Public WPFCurMove, WPFCurRotate, WPFCurScale, WPFCurZoom, WPFCurDrag As System.Windows.Input.Cursor
    Public WPFCurMask, WPFCurMaskFill, WPFCurMaskDelete As System.Windows.Input.Cursor
    Public WPFCurAddMarker, WPFCurMarkerTarget As System.Windows.Input.Cursor

    Public StartupPath As String
    Dim StartOption As StartMode 'runs landscape window in primary or secondary dialog
    Public InputFile As String
    Public OutXFile As String
    ''' <summary>
    ''' Filled only for a background-task start: the points before the last "D" separator become
    ''' SourcePTS, and the points after it become DestinationPTS.
    ''' </summary>
    Public SourcePTS() As PointF
    Public DestinationPTS() As PointF

    ''' <summary>
    ''' Read by both soft-selection updates as the 3D point the last click resolved to;
    ''' LastmeshHitResult holds the triangle that was hit.
    ''' </summary>
    Private LastHitResultPoint As System.Windows.Media.Media3D.Point3D
    Private LastmeshHitResult As System.Windows.Media.Media3D.RayMeshGeometry3DHitTestResult

    ''' <summary>
    ''' Runs only when a mesh hit is stored and the current mesh name contains "3d" (a
    ''' case-sensitive test). Of the hit triangle's three corners, the one nearest the hit becomes
    ''' the selected vertex. With soft selection on, every other vertex of the geometry within range
    ''' is then added as soft-selected.
    ''' </summary>
    Public Sub UpdateSoftSelectionRange3ds()
        Dim dist1, dist2, dist3 As Double
        Dim v As Integer
        If (LastmeshHitResult IsNot Nothing AndAlso CurrentMeshName.Contains("3d")) Then 'chance is that the user clicked on a hitposition. we might not have hit the scene with the mouse. and we could make it work with the planes. but we dont want that
            ' The three distances are measured from the hit to each corner of the hit triangle;
            ' dist1 uses LastHitResultPoint, while dist2 and dist3 use the hit result's PointHit.
            dist1 = Distance3D(LastHitResultPoint.X, LastHitResultPoint.Y, LastHitResultPoint.Z, DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(LastmeshHitResult.VertexIndex1).X, DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(LastmeshHitResult.VertexIndex1).Y, DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(LastmeshHitResult.VertexIndex1).Z)
            dist2 = Distance3D(LastmeshHitResult.PointHit.X, LastmeshHitResult.PointHit.Y, LastmeshHitResult.PointHit.Z, DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(LastmeshHitResult.VertexIndex2).X, DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(LastmeshHitResult.VertexIndex2).Y, DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(LastmeshHitResult.VertexIndex2).Z)
            dist3 = Distance3D(LastmeshHitResult.PointHit.X, LastmeshHitResult.PointHit.Y, LastmeshHitResult.PointHit.Z, DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(LastmeshHitResult.VertexIndex3).X, DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(LastmeshHitResult.VertexIndex3).Y, DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(LastmeshHitResult.VertexIndex3).Z)

            ' When two corners are equally near, the one with the lower position in the triangle
            ' order is taken.
            If (dist1 <= dist2 And dist1 <= dist3) Then v = LastmeshHitResult.VertexIndex1
            ' The strict tests keep exactly one branch true. For example, with distances 2, 1 and
            ' 1, the first test fails, the second picks VertexIndex2, and the third fails because
            ' 1 < 1 is false.
            If (dist2 < dist1 And dist2 <= dist3) Then v = LastmeshHitResult.VertexIndex2
            If (dist3 < dist2 And dist3 < dist1) Then v = LastmeshHitResult.VertexIndex3

            ' A selected entry carries only the vertex ID and the selected flag; it gets no soft
            ' distance.
            Dim avert As New XYZVector
            avert.Vertex3dsID = v
            avert.selected = True
            ' Out3dsSelectedVertices is keyed by the vertex index as a string, and Collection.Add
            ' with an existing key throws, hence this test. An entry already present is replaced,
            ' so a vertex stored earlier as soft-selected is switched to selected.
            If DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(v.ToString) Then
                DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Remove(v.ToString)
            End If
            DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(avert, v.ToString)

            Dim dist As Double = 0
            ' The selected vertex is itself at distance 0 and so is in range, but it is already in
            ' the collection and is not replaced by a soft entry.
            If (UseSoftSelection) Then
                Dim x1, y1, z1, x2, y2, z2 As Double
                x1 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v).X
                y1 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v).Y
                z1 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v).Z

                ' Scans every position in the geometry, so the cost grows with the vertex count on
                ' each click.
                For i = 0 To DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                    x2 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
                    y2 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
                    z2 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z
                    dist = Distance3D(x1, y1, z1, x2, y2, z2)
                    ' Inclusive bound: with SoftSelectionRange 5, a vertex exactly 5 away is
                    ' soft-selected.
                    If (dist <= SoftSelectionRange) Then
                        Dim av As New XYZVector
                        av.Vertex3dsID = i
                        av.softSelected = True
                        av.softSelectedDistance = dist
                        ' Existing entries are never replaced here, so a vertex selected earlier
                        ' stays selected instead of turning soft. Soft entries from earlier clicks
                        ' are not removed either, so soft selections add up across calls.
                        If Not DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(i.ToString) Then
                            DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(av, i.ToString)
                        End If
                    End If
                Next
            End If

        End If
    End Sub
    ''' <summary>
    ''' Runs only when the current mesh name contains "Mesh". It works on InP (the FFD control
    ''' points) in ffd draw mode or on OutP (the output grid) in mesh draw mode. Each grid is
    ''' searched for the point nearest LastHitResultPoint.
    ''' </summary>
    Public Sub UpdateSoftSelectionRangeMesh()
        If (CurrentMeshName.Contains("Mesh")) Then
            ' Starting value for the nearest distance, so only a point nearer than 1000000 can
            ' become the nearest.
            Dim custDist As Double = 1000000
            Dim dist As Double = 0
            Dim v_x As Integer = -1
            Dim v_y As Integer = -1
            ' Both loops include their upper bound, so the FFD grid has (NX+1)*(NY+1) points; with
            ' NX and NY set to 2 in the Load handler, that is 9 points.
            If (dmode = drawmode.ffd) Then
                For i = 0 To NX
                    For j = 0 To NY
                        dist = Distance3D(LastHitResultPoint.X, LastHitResultPoint.Y, LastHitResultPoint.Z, InP(i, j).D3Dx, InP(i, j).D3Dy, InP(i, j).D3Dz)
                        If (dist < custDist) Then
                            custDist = dist
                            v_x = i
                            v_y = j
                        End If
                    Next
                Next
                ' Only the nearest point's selected flag is set; earlier selected flags on other
                ' points stay as they were.
                InP(v_x, v_y).selected = True
                ' Unlike the 3ds path, each grid point's soft flag is rewritten on every call, so
                ' soft selection here follows only the latest pick. The picked point itself, at
                ' distance 0, is soft-selected too.
                If (UseSoftSelection) Then
                    For i = 0 To NX
                        For j = 0 To NY
                            dist = Distance3D(InP(v_x, v_y).D3Dx, InP(v_x, v_y).D3Dy, InP(v_x, v_y).D3Dz, InP(i, j).D3Dx, InP(i, j).D3Dy, InP(i, j).D3Dz)
                            If (dist <= SoftSelectionRange) Then
                                InP(i, j).softSelected = True
                                InP(i, j).softSelectedDistance = dist
                            Else
                                ' softSelectedDistance is left unchanged for points that fall out
                                ' of range; only the flag is cleared.
                                InP(i, j).softSelected = False
                            End If
                        Next
                    Next
                End If
            End If
            ' The output grid spans (ResolutionX+1)*(ResolutionY+1) points; with the 32 and 24 set
            ' in the Load handler, that is 825 points.
            If (dmode = drawmode.mesh) Then
                For i = 0 To ResolutionX
                    For j = 0 To ResolutionY
                        dist = Distance3D(LastHitResultPoint.X, LastHitResultPoint.Y, LastHitResultPoint.Z, OutP(i, j).D3Dx, OutP(i, j).D3Dy, OutP(i, j).D3Dz)
                        If (dist < custDist) Then
                            custDist = dist
                            v_x = i
                            v_y = j
                        End If
                    Next
                Next
                ' The nearest-point search and the soft pass mirror the FFD branch above, using
                ' OutP in place of InP.
                OutP(v_x, v_y).selected = True
                If (UseSoftSelection) Then
                    For i = 0 To ResolutionX
                        For j = 0 To ResolutionY
                            dist = Distance3D(OutP(v_x, v_y).D3Dx, OutP(v_x, v_y).D3Dy, OutP(v_x, v_y).D3Dz, OutP(i, j).D3Dx, OutP(i, j).D3Dy, OutP(i, j).D3Dz)
                            If (dist <= SoftSelectionRange) Then
                                OutP(i, j).softSelected = True
                                OutP(i, j).softSelectedDistance = dist
                            Else
                                OutP(i, j).softSelected = False
                            End If
                        Next
                    Next
                End If
            End If
            ' Raised whenever the name test passes, even if neither draw mode matched.
            changesmade = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds each mesh's wire brush so that colour or texture changes show, then raises
    ''' changesmade.
    ''' </summary>
    Sub UpdateTexture()
        For Each im As MeshItem In MeshCol
            im.UpdateWireBrush()
        Next
        changesmade = True
    End Sub
    ''' <summary>
    ''' Replaces the shared brush and pen and sets GridCol before the meshes rebuild their wire
    ''' brushes, so the rebuilt brushes can pick up the new colour. Unlike the two setters below, it
    ''' does not set changesmade.
    ''' </summary>
    Public Sub SetMeshColor(col As Color)
        meshDrawBrush = New System.Drawing.SolidBrush(col)
        meshDrawPen = New System.Drawing.Pen(col)
        GridCol = col
        For Each im As MeshItem In MeshCol
            im.UpdateWireBrush()
        Next
    End Sub
    ''' <summary>
    ''' Stores the colour before the rebuild loop, so each mesh's UpdateWireBrush sees the new
    ''' value.
    ''' </summary>
    Public Sub SetVertexSelectedColor(col As Color)
        changesmade = True
        VertexSelectedCol = col
        For Each im As MeshItem In MeshCol
            im.UpdateWireBrush()
        Next
    End Sub
    Public Sub SetVertexSoftSelectedColor(col As Color)
        changesmade = True
        VertexSoftSelectedCol = col
        For Each im As MeshItem In MeshCol
            im.UpdateWireBrush()
        Next
    End Sub
    ''' <summary>
    ''' The order matters here: the start mode and task arguments are read first, then the surfaces
    ''' are built, and only then do networking, cursors and listeners start. The ResolutionX/Y
    ''' values are assigned after initsurface and initFFDmesh have run.
    ''' </summary>
    Private Sub TorlaBexer_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Invariant culture makes the Double.Parse calls and number formatting use "." as the
        ' decimal separator whatever the machine's regional settings are.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture

        ' Ends with a backslash, so file names can be appended directly.
        StartupPath = My.Application.Info.DirectoryPath & "\"

        ' Each test below compares whole arguments, not substrings, and a later match overwrites
        ' an earlier one. For example, "Primary Q1" gives Q1, and T3 outranks every other flag.
        StartOption = StartMode.Normal

        If My.Application.CommandLineArgs.Contains("Primary") Then
            StartOption = StartMode.Primary
        End If
        If My.Application.CommandLineArgs.Contains("Secondary") Then
            StartOption = StartMode.Secondary
        End If
        If My.Application.CommandLineArgs.Contains("StretchLeft") Then
            StartOption = StartMode.Stretch_Left
        End If
        If My.Application.CommandLineArgs.Contains("StretchRight") Then
            StartOption = StartMode.Stretch_Right
        End If
        If My.Application.CommandLineArgs.Contains("Q1") Then
            StartOption = StartMode.Q1
        End If
        If My.Application.CommandLineArgs.Contains("Q2") Then
            StartOption = StartMode.Q2
        End If
        If My.Application.CommandLineArgs.Contains("Q3") Then
            StartOption = StartMode.Q3
        End If
        If My.Application.CommandLineArgs.Contains("Q4") Then
            StartOption = StartMode.Q4
        End If
        If My.Application.CommandLineArgs.Contains("T1") Then
            StartOption = StartMode.T1
        End If
        If My.Application.CommandLineArgs.Contains("T2") Then
            StartOption = StartMode.T2
        End If
        If My.Application.CommandLineArgs.Contains("T3") Then
            StartOption = StartMode.T3
        End If

        ' Defaults to the primary screen size; a background-task command can replace it.
        WarpWidth = My.Computer.Screen.Bounds.Width
        WarpHeight = My.Computer.Screen.Bounds.Height

        ' Joining the arguments with single spaces rebuilds one comma-separated string, even when
        ' the shell split it at spaces. A trailing space is left on the last element.
        Dim incomeargs As String = ""
        For i As Integer = 0 To My.Application.CommandLineArgs.Count - 1
            incomeargs &= My.Application.CommandLineArgs(i) & " "
        Next

        'new input marker file
        If incomeargs.Contains("BackGroundTask") Then
            ' This is a substring test on the joined string, unlike the whole-argument tests
            ' above. Field positions in arr: 1 input file, 2 output file, 3 width, 4 height, 5
            ' mode, 6 unused, and from 7 on the point data.
            Me.WindowState = FormWindowState.Minimized
            BackGroundTask = True
            ' A command with fewer than six comma fields makes the arr indexing below throw.
            Dim arr() As String = incomeargs.Split(",")
            'TorlaBexer.exe BackGroundTask,C:\dev\watchfolder\somefile.avi,C:\dev\watchfolder\somefile.x,1200,800,DoPerspectiveTransformFromInput,D,324.33,211.29,1048.55,251.32,1024.52,573.12,311.35,392.35,D,324.33,211.29

            InputFile = arr(1)
            OutXFile = arr(2)
            ' The size is taken only when both fields are numeric; otherwise the screen size
            ' stays.
            If (IsNumeric(arr(3)) And IsNumeric(arr(4))) Then
                WarpWidth = arr(3)
                WarpHeight = arr(4)
            End If

            ' Only the four mode strings tested below trigger point parsing; any other mode leaves
            ' both point arrays unset.
            ProcessMode = arr(5)

            If (ProcessMode = "DH") Then 'Extract found Markers
                Dim ptl As New ArrayList

                Dim firstval As Boolean = True
                Dim xtmpD As Double
                Dim ytmpD As Double
                ' Numbers are read in x,y pairs. A "D" token closes the current list into
                ' SourcePTS and starts a new one, and whatever follows the last "D" becomes
                ' DestinationPTS. With the sample command, tokens 7 to 14 give four points, the
                ' "D" stores them as SourcePTS, and 324.33,211.29 becomes the single
                ' DestinationPTS point.
                For i2 As Integer = 7 To arr.Length - 1 Step 1
                    If (arr(i2) = "D") Then

                        ' With several "D" tokens, each one overwrites SourcePTS, so only the
                        ' group before the last "D" is kept.
                        SourcePTS = ptl.ToArray(GetType(PointF))
                        ptl.Clear()
                        firstval = True
                    Else
                        If (firstval) Then
                            xtmpD = Double.Parse(arr(i2), System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                            firstval = False
                        Else
                            ytmpD = Double.Parse(arr(i2), System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                            ptl.Add(New PointF(xtmpD, ytmpD))
                            firstval = True
                        End If
                    End If
                Next
                ' A final lone x with no y is dropped, because only a completed pair is added.
                DestinationPTS = ptl.ToArray(GetType(PointF))

            End If

            If (ProcessMode = "DP") Then 'Edit markers on image

                Dim ptl As New ArrayList
                Dim firstval As Boolean = True
                Dim xtmpD As Double
                Dim ytmpD As Double
                ' This mode has no "D" handling, so every token from index 7 on must be a number;
                ' a "D" there makes Double.Parse throw. All pairs go to DestinationPTS, and
                ' SourcePTS stays unset.
                For i2 As Integer = 7 To arr.Length - 1 Step 1
                    If (firstval) Then
                        xtmpD = Double.Parse(arr(i2), System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                        firstval = False
                    Else
                        ytmpD = Double.Parse(arr(i2), System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                        ptl.Add(New PointF(xtmpD, ytmpD))
                        firstval = True
                    End If
                Next
                DestinationPTS = ptl.ToArray(GetType(PointF))

            End If

            ' Parses exactly like the "DH" mode: source points before the last "D", destination
            ' points after it.
            If (ProcessMode = "DoPerspectiveTransformFromInput") Then 'process mask and minpualte
                Dim ptl As New ArrayList
                Dim firstval As Boolean = True
                Dim xtmpD As Double
                Dim ytmpD As Double
                For i2 As Integer = 7 To arr.Length - 1 Step 1
                    If (arr(i2) = "D") Then
                        SourcePTS = ptl.ToArray(GetType(PointF))
                        ptl.Clear()
                        firstval = True
                    Else
                        If (firstval) Then
                            xtmpD = Double.Parse(arr(i2), System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                            firstval = False
                        Else
                            ytmpD = Double.Parse(arr(i2), System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                            ptl.Add(New PointF(xtmpD, ytmpD))
                            firstval = True
                        End If
                    End If
                Next
                DestinationPTS = ptl.ToArray(GetType(PointF))

            End If

            If (ProcessMode = "DoPerspectiveTransformFromMarkers") Then 'process mask and minpualte
                Dim ptl As New ArrayList
                Dim firstval As Boolean = True
                Dim xtmpD As Double
                Dim ytmpD As Double
                ' Parses like "DP": every token is a number, and all pairs go to DestinationPTS.
                For i2 As Integer = 7 To arr.Length - 1 Step 1
                    If (firstval) Then
                        xtmpD = Double.Parse(arr(i2), System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                        firstval = False
                    Else
                        ytmpD = Double.Parse(arr(i2), System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
                        ptl.Add(New PointF(xtmpD, ytmpD))
                        firstval = True
                    End If
                Next
                DestinationPTS = ptl.ToArray(GetType(PointF))

            End If


        End If

        skin.Apply(0, "PB_Dark")
        ' These are substring tests on the OS name; if none matches, WindowsVersion keeps its
        ' earlier value.
        If (My.Computer.Info.OSFullName.ToString.Contains("Windows XP")) Then WindowsVersion = WinVersions.XP
        If (My.Computer.Info.OSFullName.ToString.Contains("Windows 7")) Then WindowsVersion = WinVersions.Win7
        If (My.Computer.Info.OSFullName.ToString.Contains("Windows 8.1")) Then WindowsVersion = WinVersions.Win8_1

        ' isWarp3D is True whether or not the first argument contains START3D.
        isWarp3D = True
        If (My.Application.CommandLineArgs.Count > 0) Then
            If (My.Application.CommandLineArgs.Item(0).Contains("START3D")) Then
                isWarp3D = True
            End If
        End If
        initWPF()
        NX = 2
        NY = 2

        ' initFFDmesh follows initsurface and uses the NX and NY set just above.
        initsurface(True, 1, False, 16, 12) 'third parameter if the input is calck as distance
        initFFDmesh()

        ResolutionX = 32
        ResolutionY = 24
        toolbox = New ToolboxDialog
        toolbox.ResetToNewProject()
        Try

            ' Uses the first address of the host that is not IPv6, then stops after one ConnectPB
            ' call. If there is no such address, LocalIpString keeps its earlier value.
            For I = 0 To Dns.GetHostEntry(My.Computer.Name).AddressList.Length - 1
                If Dns.GetHostEntry(My.Computer.Name).AddressList(I).AddressFamily <> Sockets.AddressFamily.InterNetworkV6 Then
                    Dim ipAddress As IPAddress = Dns.GetHostEntry(My.Computer.Name).AddressList(I)
                    ' The LocalIp setting, when set, stands for the host's address (e.g. 127.0.0.1).
                    If My.Settings.LocalIp <> "" Then ipAddress = IPAddress.Parse(My.Settings.LocalIp)
                    LocalIpString = ipAddress.ToString
                    PBIP = LocalIpString
                    PBDomain = 0
                    ConnectPB()

                    Exit For
                End If
            Next

        Catch ex As Exception 'Could not fetch ip address / we are pretty offline then ;-)
            ' Any exception from the lookup, the parse of the setting, or ConnectPB ends up here.
            LocalIpString = "None"
        End Try

        ' AppCount accumulates on its existing value during the scan, and the loop further down
        ' then replaces it with this process's place when that process was found.
        Dim currentP As New Diagnostics.Process
        Dim currentPID As Integer = Diagnostics.Process.GetCurrentProcess.Id
        ' Keys are start times in milliseconds from midnight, so AppCount ends as this process's
        ' 1-based place in start order. For example, three instances started as A, this one, C
        ' are sorted in that order, and AppCount becomes 2.
        Dim sl As New SortedList(Of Integer, Integer) 'Time from midnight and process ID
        Try
            ' ProcessName.Contains is a substring test, so any process whose name includes TorlaBex
            ' is counted. Reading StartTime can throw for a process that cannot be inspected, and
            ' the Catch then ends the scan with only the entries gathered so far.
            For Each proc As Process In Process.GetProcesses
                If proc.ProcessName.Contains("TorlaBex") Then
                    ' Time of day in milliseconds, at most 86,399,999, which fits in an Integer.
                    ' Only the clock time is used, so start dates are ignored when ordering.
                    Dim millisec As Integer = proc.StartTime.Hour * 60 * 60 * 1000 + proc.StartTime.Minute * 60 * 1000 + proc.StartTime.Second * 1000 + proc.StartTime.Millisecond
                    ' SortedList.Add throws on a duplicate key, so two instances started in the
                    ' same millisecond end the scan through the Catch.
                    sl.Add(millisec, proc.Id)
                    AppCount += 1
                End If
            Next
        Catch ex As Exception
        End Try

        For i As Integer = 0 To sl.Count - 1
            ' Values(i) is the process ID of the i-th earliest start.
            ' If this process was never added, AppCount keeps the total count of matches.
            If (currentPID = sl.Values(i)) Then
                AppCount = i + 1
                Exit For
            End If
        Next

        LocalIpIDString = LocalIpString & " | " & AppCount

        toolbox.UpdateMeText()
        Me.Text = AppCount & " | ELDALIA Warper - Primary Output"

        ' Each cursor is built the same way: GetHicon creates an icon handle that backs a WinForms
        ' Cursor, and the same handle, wrapped in a SafeFileHandle with ownsHandle True, is passed
        ' to CursorInteropHelper to make the WPF cursor.
        Dim iconHandle As IntPtr = My.Resources.rotate.GetHicon()
        curRotate = New Cursor(iconHandle)
        Dim sh As New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurRotate = System.Windows.Interop.CursorInteropHelper.Create(sh)
        iconHandle = My.Resources.scale.GetHicon()
        curScale = New Cursor(iconHandle)
        sh = New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurScale = System.Windows.Interop.CursorInteropHelper.Create(sh)
        iconHandle = My.Resources.move.GetHicon()
        curMove = New Cursor(iconHandle)
        sh = New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurMove = System.Windows.Interop.CursorInteropHelper.Create(sh)
        iconHandle = My.Resources.marker.GetHicon()
        curAddMarker = New Cursor(iconHandle)
        sh = New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurAddMarker = System.Windows.Interop.CursorInteropHelper.Create(sh)
        iconHandle = My.Resources.marker_target.GetHicon()
        curMarkerTarget = New Cursor(iconHandle)
        sh = New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurMarkerTarget = System.Windows.Interop.CursorInteropHelper.Create(sh)

        iconHandle = My.Resources.zoom.GetHicon()
        curZoom = New Cursor(iconHandle)
        sh = New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurZoom = System.Windows.Interop.CursorInteropHelper.Create(sh)
        iconHandle = My.Resources.hand.GetHicon()
        curDrag = New Cursor(iconHandle)
        sh = New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurDrag = System.Windows.Interop.CursorInteropHelper.Create(sh)

        iconHandle = My.Resources.paintbrush.GetHicon()
        curMask = New Cursor(iconHandle)
        sh = New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurMask = System.Windows.Interop.CursorInteropHelper.Create(sh)

        iconHandle = My.Resources.fill.GetHicon()
        curMaskFill = New Cursor(iconHandle)
        sh = New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurMaskFill = System.Windows.Interop.CursorInteropHelper.Create(sh)

        iconHandle = My.Resources.rubber.GetHicon()
        curMaskDelete = New Cursor(iconHandle)
        sh = New Microsoft.Win32.SafeHandles.SafeFileHandle(iconHandle, True)
        WPFCurMaskDelete = System.Windows.Interop.CursorInteropHelper.Create(sh)

        ' Editing starts in position mode.
        emode = editmode.position

        ' The listener is passed the form, joins the multicast group on port 50010, and only then
        ' gets its NewMessage handler.
        UDPListener = New UDPConnection(Me)
        UDPListener.StartConnectionMulticast(50010, "224.224.224.224")
        AddHandler UDPListener.NewMessage, AddressOf NewUDPMessage

        ' The receiver is added to the form's controls while hidden, and remoting starts after its
        ' StatusInfoReceived handler is attached, so status events raised once it starts reach
        ' PBMenuReceivingMessage.
        PBMenuReceiver.Name = "PBRemoteReceiver"
        PBMenuReceiver.Visible = False 'launch hidden, wait for info tu update
        Me.Controls.Add(PBMenuReceiver)
        AddHandler Me.PBMenuReceiver.StatusInfoReceived, AddressOf PBMenuReceivingMessage
        PBMenuReceiver.StartRemoting()
        PBMenuTimer.Start()
        TimerUDP.Start()

        ' The server is started by the first session join (ConnectToClient); the client by a
        ' TCPConnect from the station that joins this one (NewUDPMessage).
        TCPServer = New TcpSock.TCPServer(Me)
        ' Both objects are created and wired here but not started; TCPClient is also a TCPServer
        ' instance and handles only ClientConnected and NewMessage.
        AddHandler TCPServer.StatusInfo, AddressOf TCPServerStatus
        AddHandler TCPServer.ConnectionCount, AddressOf TCPServerConnectionCount
        AddHandler TCPServer.NewMessage, AddressOf NewTCPServerMessage
        TCPClient = New TcpSock.TCPServer(Me)
        AddHandler TCPClient.ClientConnected, AddressOf TCPClientConnected
        AddHandler TCPClient.NewMessage, AddressOf NewTCPClientMessage

        ' The mask starts with no strokes on a white background.
        MaskCanvas.InitCanvasBrush()
        MaskCanvas.ICMask.Strokes.Clear()
        MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        ' A Y scale of -1 mirrors the video vertically.
        VideoScaleTransform.ScaleY = -1
        CreateArtnetIn()
    End Sub
End Class
