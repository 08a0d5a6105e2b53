' Places the warp output window on a chosen monitor or on one slice of a stretched desktop, and
' applies mouse drags to the warp mesh. Each display-mode method records the mode, moves and
' maximizes the form to measure the target area, and then sizes the form and host to that area. It
' stores the resulting size in WarpWidth/WarpHeight and CamWidth/CamHeight.
' CheckObjOnDisplayModeChanged then compares this size with the previous one and may rebuild the
' grid. The Edit_Move methods add a mouse delta to the 2D control points (InP), the output points
' (OutP) or the current 3D mesh, following the X/Y/Z axis flags and a sine soft-selection falloff.
' They set changesmade, exitwithsave, meshdirty and doUpdateMorph so that other code picks up the
' change.
Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True after any split, stretch, quarter or custom mode, and False after the four whole-screen
    ''' output modes, which also set StrechedOrientation to "1:1".
    ''' </summary>
    Public StrechedMode As Boolean
    ''' <summary>
    ''' When True, moves of hard-selected InP and OutP points, and of every InP point in a
    ''' whole-mesh move, are also passed on through UpdateInP/UpdateOutP; soft-selected points are
    ''' changed only here.
    ''' </summary>
    Public isConnected As Boolean

    ''' <summary>
    ''' Axis flags read by every Edit_Move method: with none set, a drag moves X and Y together;
    ''' with one or more set, only those axes move, and Z is driven from DeltaY, or from
    ''' DeltaX+DeltaY for whole-object moves.
    ''' </summary>
    Public Xpressed As Boolean
    Public Ypressed As Boolean
    Public Zpressed As Boolean
    ''' <summary>
    ''' Set True by the move methods as soon as a point is moved.
    ''' </summary>
    Public meshdirty As Boolean

    ''' <summary>
    ''' Moves the form onto the third of several monitors laid side by side, each WarpWidth wide:
    ''' with WarpWidth 1920 the form goes to X=3841, just inside the third screen, and maximizing
    ''' fills that screen. WarpWidth must still hold the old width when the location is computed,
    ''' because it is overwritten from the maximized size only afterwards.
    ''' </summary>
    Public Sub MeToThirdOutput()

        ' LastStrechedOrientation is set to the new value before the check, so the orientation
        ' comparison in CheckObjOnDisplayModeChanged finds the two equal and only a change of
        ' width or height leads to the prompt.
        StrechedOrientation = "1:1"
        StrechedMode = False
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Third Output"


        Me.Location = New Point(WarpWidth * 2 + 1, 0)
        ' Restoring to Normal before Maximized forces a fresh maximize, so the window fills the
        ' screen under its new location instead of staying maximized on the old one; the maximized
        ' Width and Height are then read as the new warp size.
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        ' The old size is captured before WarpWidth/WarpHeight change so the check can tell
        ' whether the target area differs: 1920x1080 to 1280x1024 leads to the rebuild prompt,
        ' while an identical screen does not.
        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        WarpWidth = Me.Width
        WarpHeight = Me.Height

        host.Size = New Size(Me.Width, Me.Height)

        CamWidth = host.Width
        CamHeight = host.Height

        ' The argument follows the divisor used for the width: 1 for the whole-screen and
        ' custom-resolution modes, 2 for halves, 3 for thirds, and div_size or SplitX for the
        ' other splits.
        MaskCanvas.ReInitCanvasBrush(1)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub

    ''' <summary>
    ''' Same sequence as MeToThirdOutput, but the target X is WarpWidth + 1, for example 1921 with a
    ''' 1920-wide first screen, which lands just inside the second monitor.
    ''' </summary>
    Public Sub MeToSecondary()

        StrechedOrientation = "1:1"
        StrechedMode = False
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Second Output"

        Me.Location = New Point(WarpWidth + 1, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        WarpWidth = Me.Width
        WarpHeight = Me.Height

        host.Size = New Size(Me.Width, Me.Height)

        CamWidth = host.Width
        CamHeight = host.Height

        MaskCanvas.ReInitCanvasBrush(1)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub

    ''' <summary>
    ''' Steps one monitor left relative to the current location rather than to an absolute position:
    ''' at X=1921 with WarpWidth 1920 the new X is 0. Each further call steps left again by the old
    ''' warp width plus one pixel.
    ''' </summary>
    Public Sub MeToLeftOutput()

        StrechedOrientation = "1:1"
        StrechedMode = False
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Left Output"

        Me.Location = New Point(Me.Location.X - WarpWidth - 1, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        WarpWidth = Me.Width
        WarpHeight = Me.Height

        host.Size = New Size(Me.Width, Me.Height)

        CamWidth = host.Width
        CamHeight = host.Height

        MaskCanvas.ReInitCanvasBrush(1)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub

    ''' <summary>
    ''' Mirror of MeToLeftOutput: from X=0 with WarpWidth 1920 the form moves to X=1921, onto the
    ''' next monitor to the right.
    ''' </summary>
    Public Sub MeToRightOutput()

        StrechedOrientation = "1:1"
        StrechedMode = False
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Right Output"

        Me.Location = New Point(Me.Location.X + WarpWidth + 1, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        WarpWidth = Me.Width
        WarpHeight = Me.Height

        host.Size = New Size(Me.Width, Me.Height)

        CamWidth = host.Width
        CamHeight = host.Height

        MaskCanvas.ReInitCanvasBrush(1)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub

    ''' <summary>
    ''' Stretch mode: maximizing at (0,0) measures the full stretched desktop, and its width is
    ''' halved. The form is then restored and sized to the left half, so it becomes both the warp
    ''' and camera size.
    ''' </summary>
    Public Sub MeToLeft(ByVal showdialog As Boolean)

        StrechedOrientation = "Left"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Stretch Left"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        ' Me.Width / 2 is floating-point division, and assigning it to Integer rounds a tie to the
        ' even value: a width of 3841 gives 1920 (from 1920.5), and 3843 gives 1922 (from 1921.5).
        Dim NewWarpWidth As Integer = Me.Width / 2
        Dim NewWarpHeight As Integer = Me.Height

        ' The form is restored before Size and Location are set, because these do not change the
        ' bounds of a window that is still maximized.
        Me.WindowState = FormWindowState.Normal
        Me.Size = New Size(NewWarpWidth, NewWarpHeight)
        Me.Location = New Point(0, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height

        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(2)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub

    ''' <summary>
    ''' Same as MeToLeft, but the form is placed at X = half the width, for example 1920 on a
    ''' 3840-wide stretched desktop.
    ''' </summary>
    Public Sub MeToRight(ByVal showdialog As Boolean)

        StrechedOrientation = "Right"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Stretch Right"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        Dim NewWarpWidth As Integer = Me.Width / 2
        Dim NewWarpHeight As Integer = Me.Height

        Me.WindowState = FormWindowState.Normal

        Me.Size = New Size(NewWarpWidth, NewWarpHeight)

        Me.Location = New Point(NewWarpWidth, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height

        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(2)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub


    ''' <summary>
    ''' Three-way split: on a 5760-wide stretched desktop each part is 1920 wide, and T1, T2 and T3
    ''' place the form at X = 0, 1920 and 3840.
    ''' </summary>
    Public Sub MeToTripple1(ByVal showdialog As Boolean)

        StrechedOrientation = "T1"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - T1"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        ' Same rounding as for the halves: 5761 / 3 is about 1920.33, which is stored as 1920.
        Dim NewWarpWidth As Integer = Me.Width / 3
        Dim NewWarpHeight As Integer = Me.Height

        Me.WindowState = FormWindowState.Normal

        Me.Size = New Size(NewWarpWidth, NewWarpHeight)

        Me.Location = New Point(0, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height

        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(3)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub

    ''' <summary>
    ''' Second third, placed one part width in, for example X = 1920 on a 5760-wide desktop.
    ''' </summary>
    Public Sub MeToTripple2(ByVal showdialog As Boolean)

        StrechedOrientation = "T2"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - T2"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        Dim NewWarpWidth As Integer = Me.Width / 3
        Dim NewWarpHeight As Integer = Me.Height

        Me.WindowState = FormWindowState.Normal

        Me.Size = New Size(NewWarpWidth, NewWarpHeight)

        Me.Location = New Point(NewWarpWidth, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height

        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(3)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub

    Public Sub MeToTripple3(ByVal showdialog As Boolean)

        StrechedOrientation = "T3"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - T3"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight
        Dim NewWarpWidth As Integer = Me.Width / 3
        Dim NewWarpHeight As Integer = Me.Height

        Me.WindowState = FormWindowState.Normal

        Me.Size = New Size(NewWarpWidth, NewWarpHeight)

        ' The third part starts two part widths in: 2 × 1920 = 3840.
        Me.Location = New Point(NewWarpWidth * 2, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height


        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(3)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub

    ''' <summary>
    ''' Places the form at an explicit location and size without maximizing, so nothing is measured
    ''' from the screen and iSize becomes the warp and camera size directly. The check runs with
    ''' DoNotAskToResize True, so the user is never prompted and the grid is rebuilt only when
    ''' ForceResize is True.
    ''' </summary>
    Public Sub MeToCustomResolution(ByVal showdialog As Boolean, ByVal iLocation As System.Drawing.Point, ByVal iSize As System.Drawing.Size, Optional ByVal ForceResize As Boolean = False)
        StrechedOrientation = "Custom"
        StrechedMode = True

        Me.Text = AppCount & " | PB Warper - Custom Resolution"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        Me.Size = New Size(iSize.Width, iSize.Height)

        Me.Location = iLocation

        host.Size = New Size(iSize.Width, iSize.Height)
        CamWidth = host.Width
        CamHeight = host.Height

        WarpWidth = iSize.Width
        WarpHeight = iSize.Height

        MaskCanvas.ReInitCanvasBrush(1)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight, True, ForceResize)
        ' Here LastStrechedOrientation is recorded after the check. The orientation comparison
        ' only feeds the prompt, which is skipped for this mode, so the order has no effect on the
        ' call just made.
        LastStrechedOrientation = StrechedOrientation
    End Sub
    ''' <summary>
    ''' Generalizes the halves and thirds: the stretched width is divided by SplitX, and Part,
    ''' counted from 1, selects the slice. For example, Split 4 and Part 3 on a 7680-wide desktop
    ''' give 1920-wide parts with the form at X = 3840.
    ''' </summary>
    Public Sub MeToCustomSplit(ByVal showdialog As Boolean, ByVal Split As Integer, ByVal Part As Integer, ByVal mosaic_streched_desktop As Boolean)
        StrechedOrientation = "Custom"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Custom Resolution"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        ' SplitX is Double so that halving can keep a fraction: Split 3 becomes 1.5, and 3840 /
        ' 1.5 gives 2560. Windows versions not listed below keep SplitX = Split.
        Dim SplitX As Double = Split

        Select Case WindowsVersion
            Case WinVersions.XP
                SplitX = Split
            Case WinVersions.Win7
                SplitX = Split
            Case WinVersions.Win8_1

                ' On Win8_1 without a mosaic stretched desktop the divisor is halved, so Split 4
                ' becomes 2 and each part is half the maximized width; with a mosaic desktop Split
                ' is used as given.
                If mosaic_streched_desktop = False Then
                    SplitX = Split / 2
                Else
                    SplitX = Split
                End If


        End Select


        ' A SplitX of 0 makes this division give infinity, and the conversion to Integer then
        ' throws OverflowException.
        Dim NewWarpWidth As Integer = Me.Width / SplitX
        Dim NewWarpHeight As Integer = Me.Height

        Me.WindowState = FormWindowState.Normal

        Me.Size = New Size(NewWarpWidth, NewWarpHeight)

        ' Part is 1-based: Part 1 starts at X = 0, and Part 2 starts one part width in.
        Me.Location = New Point((Part - 1) * NewWarpWidth, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height

        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(SplitX)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)

    End Sub

    ''' <summary>
    ''' Four-way split: the maximized width is divided by 4, or by 2 on Win8_1. On a 7680-wide
    ''' desktop each part is 1920, and Q1 to Q4 place the form at 0, 1, 2 and 3 part widths.
    ''' </summary>
    Public Sub MeToQ1(ByVal showdialog As Boolean)
        StrechedOrientation = "Q1"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Q1"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight
        ' div_size starts at 4, so any Windows version not listed in the Select is handled like XP
        ' and Win7.
        Dim div_size As Integer = 4

        Select Case WindowsVersion
            Case WinVersions.XP
                div_size = 4
            Case WinVersions.Win7
                div_size = 4
            Case WinVersions.Win8_1
                div_size = 2
        End Select

        Dim NewWarpWidth As Integer = Me.Width / div_size
        Dim NewWarpHeight As Integer = Me.Height

        Me.WindowState = FormWindowState.Normal

        Me.Size = New Size(NewWarpWidth, NewWarpHeight)

        Me.Location = New Point(0, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height

        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(div_size)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)
    End Sub

    Public Sub MeToQ2(ByVal showdialog As Boolean)
        StrechedOrientation = "Q2"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Q2"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        Dim div_size As Integer = 4
        Select Case WindowsVersion
            Case WinVersions.XP
                div_size = 4
            Case WinVersions.Win7
                div_size = 4
            Case WinVersions.Win8_1
                div_size = 2
        End Select

        Dim NewWarpWidth As Integer = Me.Width / div_size
        Dim NewWarpHeight As Integer = Me.Height

        Me.WindowState = FormWindowState.Normal

        Me.Size = New Size(NewWarpWidth, NewWarpHeight)

        ' The second quarter starts one part width in, for example 1920.
        Me.Location = New Point(NewWarpWidth, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height

        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(div_size)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)

    End Sub

    Public Sub MeToQ3(ByVal showdialog As Boolean)
        StrechedOrientation = "Q3"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Q3"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight

        Dim div_size As Integer = 4

        Select Case WindowsVersion
            Case WinVersions.XP
                div_size = 4
            Case WinVersions.Win7
                div_size = 4
            Case WinVersions.Win8_1
                div_size = 2
        End Select

        Dim NewWarpWidth As Integer = Me.Width / div_size
        Dim NewWarpHeight As Integer = Me.Height

        Me.WindowState = FormWindowState.Normal

        Me.Size = New Size(NewWarpWidth, NewWarpHeight)

        ' The third quarter starts two part widths in: 2 × 1920 = 3840 on a 7680-wide desktop.
        Me.Location = New Point(NewWarpWidth * 2, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height

        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(div_size)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)


    End Sub

    Public Sub MeToQ4(ByVal showdialog As Boolean)
        StrechedOrientation = "Q4"
        StrechedMode = True
        LastStrechedOrientation = StrechedOrientation

        Me.Text = AppCount & " | PB Warper - Q4"
        Me.Location = New Point(0, 0)
        Me.WindowState = FormWindowState.Normal
        Me.WindowState = FormWindowState.Maximized

        Dim OldWarpWidth As Integer = WarpWidth
        Dim OldWarpHeight As Integer = WarpHeight


        Dim div_size As Integer = 4

        Select Case WindowsVersion
            Case WinVersions.XP
                div_size = 4
            Case WinVersions.Win7
                div_size = 4
            Case WinVersions.Win8_1
                div_size = 2
        End Select

        Dim NewWarpWidth As Integer = Me.Width / div_size
        Dim NewWarpHeight As Integer = Me.Height

        Me.WindowState = FormWindowState.Normal

        Me.Size = New Size(NewWarpWidth, NewWarpHeight)

        ' The fourth quarter starts three part widths in: 3 × 1920 = 5760 on a 7680-wide desktop.
        Me.Location = New Point(NewWarpWidth * 3, 0)

        host.Size = New Size(NewWarpWidth, NewWarpHeight)
        CamWidth = host.Width
        CamHeight = host.Height


        WarpWidth = NewWarpWidth
        WarpHeight = NewWarpHeight

        MaskCanvas.ReInitCanvasBrush(div_size)

        CheckObjOnDisplayModeChanged(OldWarpWidth, OldWarpHeight)

    End Sub

    ''' <summary>
    ''' Called last by every display-mode method, once WarpWidth/WarpHeight hold the new size. It
    ''' refreshes the camera and wire state first, decides whether the target area changed, and may
    ''' rebuild the warp as a fresh 1:1 planar map with a new grid. It always ends by applying the
    ''' default texture. lastWidth and lastHeight are passed ByRef but are only read.
    ''' </summary>
    Private Sub CheckObjOnDisplayModeChanged(ByRef lastWidth As Integer, ByRef lastHeight As Integer, Optional ByVal DoNotAskToResize As Boolean = False, Optional ByVal ForceResize As Boolean = False)
        UpdateCam()
        ResetWireBit()

        Dim would_resize As Boolean = False
        Dim would_rebuild As Boolean = False

        ' would_resize becomes True if the orientation, width or height differ from their values
        ' before the mode change; an old and new size of 1920x1080 with the same orientation
        ' leaves it False, so no prompt appears.
        If Not StrechedOrientation = LastStrechedOrientation Then
            would_resize = True
        End If
        If lastWidth <> WarpWidth Then
            would_resize = True
        End If
        If lastHeight <> WarpHeight Then
            would_resize = True
        End If

        ' Answering OK rebuilds the planar map and grid. Any other result leaves would_rebuild False
        ' and keeps the existing grid.
        If DoNotAskToResize = False Then
            If would_resize = True Then
                Dim result As DialogResult = Sellaza.Tools.Ui.MsgBox.Show("Do you want to create a new warp object?", "Display Mode Change", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                If result = DialogResult.OK Then
                    planarMap1to1()
                    would_rebuild = True
                ElseIf result = DialogResult.Cancel Then
                    would_rebuild = False
                End If
            End If
            ' The grid is rebuilt in the prompting path only after the user has confirmed, and
            ' planarMap1to1 has already run just before in that case.
            If would_rebuild = True Then
                UpdateGrid.UpdateNXY(2, 2, True, 1, False, 16, 12)
            End If
        End If
        ' ForceResize acts independently of the prompt: it rebuilds even when DoNotAskToResize is
        ' True, and if the user also answered OK, the map and grid are rebuilt a second time.
        If ForceResize = True Then
            planarMap1to1()
            UpdateGrid.UpdateNXY(2, 2, True, 1, False, 16, 12)
        End If

        ' DefaultTexture runs on every path, whether or not the grid was rebuilt.
        DefaultTexture()
        Exit Sub


    End Sub

    ''' <summary>
    ''' Shifts every control point InP(0..NX, 0..NY) and the initial position of every output point
    ''' OutP(0..ResolutionX, 0..ResolutionY) by the same delta, ignoring selection. Both bounds are
    ''' inclusive, so the arrays must hold NX+1 by NY+1 and ResolutionX+1 by ResolutionY+1 elements.
    ''' </summary>
    Private Sub Edit_Move_Entire_Mesh(ByVal DeltaX As Double, ByVal DeltaY As Double)

        For i = 0 To NX
            For j = 0 To NY
                ' The change flags are set inside the loops, so an empty range, such as NX below
                ' 0, leaves changesmade, exitwithsave, meshdirty and doUpdateMorph untouched.
                changesmade = True
                exitwithsave = True

                ' With no axis flag set, X and Y both move; each set flag adds its own axis, so X
                ' and Y together act like no flag, and Z alone moves only depth. Z is scaled down:
                ' a DeltaY of 10 moves z by 0.5.
                If Xpressed = False And Ypressed = False And Zpressed = False Then
                    InP(i, j).x += DeltaX
                    InP(i, j).y += DeltaY
                End If
                If Xpressed = True Then
                    InP(i, j).x += DeltaX
                End If
                If Ypressed = True Then
                    InP(i, j).y += DeltaY
                End If
                If Zpressed = True Then
                    InP(i, j).z += DeltaY / 20
                End If

                ' Only the InP points are sent through UpdateInP; the OutP initial positions
                ' shifted below are not passed on.
                If isConnected = True Then
                    UpdateInP(i, j, InP(i, j).x, InP(i, j).y)
                End If

                meshdirty = True
                doUpdateMorph = True

            Next
        Next

        ' OutP is moved through InitX/InitY/InitZ, while the xoffset/yoffset/zoffset values that
        ' Edit_Move_Mesh changes are left as they are.
        For i = 0 To ResolutionX
            For j = 0 To ResolutionY

                If Xpressed = False And Ypressed = False And Zpressed = False Then
                    OutP(i, j).InitX += DeltaX
                    OutP(i, j).InitY += DeltaY
                End If
                If Xpressed = True Then
                    OutP(i, j).InitX += DeltaX
                End If
                If Ypressed = True Then
                    OutP(i, j).InitY += DeltaY
                End If
                If Zpressed = True Then
                    OutP(i, j).InitZ += DeltaY / 20
                End If

                meshdirty = True
                doUpdateMorph = True

            Next
        Next

        Exit Sub


    End Sub


    ''' <summary>
    ''' Moves the selected InP control points: hard-selected points take the full delta, and
    ''' soft-selected points take a weighted share. A point marked both selected and softSelected is
    ''' handled only as soft, because the first branch requires softSelected to be False.
    ''' </summary>
    Private Sub Edit_Move_FFD(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim z As Double

        For i = 0 To NX
            For j = 0 To NY

                If InP(i, j).selected = True And InP(i, j).softSelected = False Then
                    changesmade = True
                    exitwithsave = True

                    If Xpressed = False And Ypressed = False And Zpressed = False Then
                        InP(i, j).x += DeltaX
                        InP(i, j).y += DeltaY
                    End If
                    If Xpressed = True Then
                        InP(i, j).x += DeltaX
                    End If
                    If Ypressed = True Then
                        InP(i, j).y += DeltaY
                    End If
                    If Zpressed = True Then
                        InP(i, j).z += DeltaY / 20
                    End If

                    ' Only hard-selected points are passed through UpdateInP; soft-selected ones
                    ' are changed only here.
                    If isConnected = True Then
                        UpdateInP(i, j, InP(i, j).x, InP(i, j).y)
                    End If
                    meshdirty = True

                    doUpdateMorph = True
                End If

                If InP(i, j).softSelected = True Then
                    changesmade = True
                    exitwithsave = True

                    ' Falloff weight sin((R − d) / R × π/2), where R is SoftSelectionRange and d
                    ' is the point's distance: d = 0 gives 1, d = R/2 gives sin(π/4) ≈ 0.707, and
                    ' d = R gives 0. So a 10-pixel drag moves a point at half the range by about 7
                    ' pixels, and a d larger than R would give a negative weight.
                    z = Math.Sin((SoftSelectionRange - (InP(i, j).softSelectedDistance)) / SoftSelectionRange * 1 / 2 * Math.PI)

                    If Xpressed = False And Ypressed = False And Zpressed = False Then
                        InP(i, j).x += z * DeltaX
                        InP(i, j).y += z * DeltaY
                    End If
                    If Xpressed = True Then
                        InP(i, j).x += z * DeltaX
                    End If
                    If Ypressed = True Then
                        InP(i, j).y += z * DeltaY
                    End If
                    If Zpressed = True Then
                        InP(i, j).z += z * DeltaY / 20
                    End If

                    meshdirty = True

                    doUpdateMorph = True
                End If

            Next
        Next


    End Sub

    ''' <summary>
    ''' Same hard/soft scheme as Edit_Move_FFD, applied to the OutP output points by changing their
    ''' offsets rather than their base positions. Z is scaled much finer than for control points: a
    ''' DeltaY of 10 adds 0.01 to zoffset, against 0.5 on InP.z.
    ''' </summary>
    Private Sub Edit_Move_Mesh(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim z As Double

        For i = 0 To ResolutionX
            For j = 0 To ResolutionY


                If OutP(i, j).selected = True And OutP(i, j).softSelected = False Then
                    changesmade = True
                    exitwithsave = True

                    If Xpressed = False And Ypressed = False And Zpressed = False Then
                        With OutP(i, j)
                            .xoffset += DeltaX
                            .yoffset += DeltaY
                        End With
                    End If
                    If Xpressed = True Then
                        With OutP(i, j)
                            .xoffset += DeltaX
                        End With
                    End If
                    If Ypressed = True Then
                        With OutP(i, j)
                            .yoffset += DeltaY
                        End With
                    End If
                    If Zpressed = True Then
                        With OutP(i, j)
                            .zoffset += DeltaY / 1000
                        End With
                    End If

                    ' UpdateOutP receives the offsets, not absolute positions, and only for
                    ' hard-selected points.
                    If isConnected = True Then
                        UpdateOutP(i, j, OutP(i, j).xoffset, OutP(i, j).yoffset)

                    End If
                    meshdirty = True

                    doUpdateMorph = True
                End If
                If OutP(i, j).softSelected = True Then
                    changesmade = True
                    exitwithsave = True

                    ' Same sine falloff as in Edit_Move_FFD: with R = 100 and d = 25 the weight is
                    ' sin(3π/8) ≈ 0.924.
                    z = Math.Sin((SoftSelectionRange - (OutP(i, j).softSelectedDistance)) / SoftSelectionRange * 1 / 2 * Math.PI)

                    If Xpressed = False And Ypressed = False And Zpressed = False Then
                        With OutP(i, j)
                            .xoffset += z * DeltaX
                            .yoffset += z * DeltaY
                        End With
                    End If
                    If Xpressed = True Then
                        With OutP(i, j)
                            .xoffset += z * DeltaX
                        End With
                    End If
                    If Ypressed = True Then
                        With OutP(i, j)
                            .yoffset += z * DeltaY
                        End With
                    End If
                    If Zpressed = True Then
                        With OutP(i, j)
                            .zoffset += z * DeltaY / 1000
                        End With
                    End If

                    meshdirty = True

                    doUpdateMorph = True
                End If

            Next
        Next

    End Sub


    ''' <summary>
    ''' Moves the selected vertices of the current 3D mesh, looked up by CurrentMeshName in MeshCol
    ''' and cast to MeshItem, by rewriting Out3dsGeometry3D.Positions. The screen delta is divided
    ''' by 80 and the screen Y is subtracted, so a drag of 80 pixels right and 80 down moves a
    ''' vertex by +1 in X and −1 in Y.
    ''' </summary>
    Private Sub Edit_Move_3D_Mesh(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim falloff As Double
        UpdateSelectedWireFrame = True
        For Each vert As XYZVector In (DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices)
            If vert.selected = True Then
                changesmade = True
                exitwithsave = True
                ' Vertex IDs at or beyond Positions.Count are not moved, though doUpdateMorph is
                ' still set for them.
                If vert.Vertex3dsID < DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                    Dim x, y, Z As Double
                    x = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(vert.Vertex3dsID).X
                    y = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(vert.Vertex3dsID).Y
                    Z = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(vert.Vertex3dsID).Z
                    If Xpressed = False And Ypressed = False And Zpressed = False Then
                        x += DeltaX / 80
                        y -= DeltaY / 80
                    End If
                    If Xpressed = True Then
                        x += DeltaX / 80
                    End If
                    If Ypressed = True Then
                        y -= DeltaY / 80
                    End If
                    ' In this method Z follows DeltaY with the same sign as Y, so dragging down
                    ' lowers Z as well.
                    If Zpressed = True Then
                        Z -= DeltaY / 80
                    End If
                    ' Point3D is a structure, so reading Positions(i) yields a copy; the point
                    ' must be rebuilt and assigned back for the change to reach the geometry.
                    DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(vert.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(x, y, Z)
                End If

                doUpdateMorph = True
            End If
            If vert.softSelected = True Then
                changesmade = True
                exitwithsave = True
                If vert.Vertex3dsID < DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                    Dim x, y, Z As Double
                    x = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(vert.Vertex3dsID).X
                    y = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(vert.Vertex3dsID).Y
                    Z = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(vert.Vertex3dsID).Z

                    ' Uses the same sine weight as the 2D edits, followed by the 1/80 scale: a
                    ' weight of 0.707 and a DeltaX of 80 move the vertex about 0.707 in X.
                    falloff = Math.Sin((SoftSelectionRange - (vert.softSelectedDistance)) / SoftSelectionRange * 1 / 2 * Math.PI)

                    If Xpressed = False And Ypressed = False And Zpressed = False Then
                        x += falloff * DeltaX / 80
                        y -= falloff * DeltaY / 80
                    End If
                    If Xpressed = True Then
                        x += falloff * DeltaX / 80
                    End If
                    If Ypressed = True Then
                        y -= falloff * DeltaY / 80
                    End If
                    If Zpressed = True Then
                        Z -= falloff * DeltaY / 80
                    End If
                    DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(vert.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(x, y, Z)
                    ' In this method meshdirty is set only on the soft path; hard-selected
                    ' vertices set changesmade, exitwithsave and doUpdateMorph.
                    meshdirty = True

                End If

                doUpdateMorph = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Translates every vertex of the current mesh by the same amount, ignoring selection, with the
    ''' same 1/80 scale and Y inversion as Edit_Move_3D_Mesh. It sets MuteWireVisual3ds but none of
    ''' changesmade, exitwithsave, meshdirty or doUpdateMorph.
    ''' </summary>
    Private Sub Edit_Move_3D_Obj(ByVal DeltaX As Double, ByVal DeltaY As Double)
        MuteWireVisual3ds = True
        For i = 0 To DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
            Dim x, y, Z As Double
            x = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
            y = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
            Z = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z
            If Xpressed = False And Ypressed = False And Zpressed = False Then
                x += DeltaX / 80
                y -= DeltaY / 80
            End If
            If Xpressed = True Then
                x += DeltaX / 80
            End If
            If Ypressed = True Then
                y -= DeltaY / 80
            End If
            If Zpressed = True Then
                ' Here Z takes the sum of both deltas with a positive sign: a drag of 40 right and
                ' 40 down raises Z by 1, and equal and opposite deltas cancel.
                Z += (DeltaX + DeltaY) / 80
            End If
            DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(x, y, Z)
        Next


    End Sub

End Class
