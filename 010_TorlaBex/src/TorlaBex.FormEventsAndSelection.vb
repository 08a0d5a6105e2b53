' Handles the form's mouse, resize and closing events and keeps the per-point selection state of
' the current mesh. In selection mode, mouse moves stretch selectionArea. On release, the points
' inside it are marked selected in InP (ffd draw mode) or OutP (reactive draw mode), and the tool
' returns to selection after UndoStoreMesh is called. In edit mode, a drag with the button held
' moves, scales or rotates only the selected points: it changes InP coordinates directly or OutP
' offsets, and passes each changed point to UpdateInP or UpdateOutP while isConnected is set. The
' deselect helpers and SelectAllOutP also write the flags into the MeshItem held in MeshCol under
' CurrentMeshName, and the 3Ds helpers work on that item's selected-vertex list directly. Closing
' asks to save when exitwithsave is set, then stops the receivers, the TCP client and server,
' remoting and cplayer.
Imports System.Threading
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Threading.Thread
Imports System.Management
Imports System.Net.Sockets
Imports TorlaBex.TcpSock
Imports Emgu.CV


Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

#Region "To send and receive from peer with TCP"
    'variables needed to exchange Kinect data through a TCP socket

    ' mouse
    Public CurrentCursor As Cursor
#End Region

    ''' <summary>
    ''' Holds the mouse position of the previous edit step. MouseMove subtracts it from the current
    ''' position to get the drag delta and then overwrites it, so each event applies only the
    ''' movement since the last event, not since the press.
    ''' </summary>
    Public mouseStart As Point ' mouse start can by various things but point is the default

    'need to assign NX and NY these need to have the right dimensions
    'also the right ressolutions have to be assigned


    ''this is just for the multi threaded reactive kinect update

    Public cplayer As CapPlayer

    ''' <summary>
    ''' In selection mode every move stretches the selection rectangle, whether or not a button is
    ''' down. In edit mode, only while mouseIsPressed, the delta is applied to selected points
    ''' according to emode. With dmode ffd, InP is edited in pixels; every other dmode edits OutP
    ''' offsets with the delta scaled down, divided by 20 for position and scale and by 200 for
    ''' rotation.
    ''' </summary>
    Private Sub TorlaBexer_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        ' A Point, so the scale center is rounded to whole pixels by CInt; the rotation case keeps
        ' its own Double center instead.
        Dim selCenter As Point
        ' stretch the selection area depending on what tool you are using
        ' this is a drawing helper if there is no mouse pressed
        ' but selection is drawn when mouse is pressed
        If smode = selectmode.selection Then selectionArea.Stretch(e.X, e.Y)

        ' do edit operations on the mesh shape
        If smode = selectmode.edit AndAlso mouseIsPressed Then
            ' Delta since the previous event; for example, mouseStart 100,50 and a cursor at
            ' 104,47 give newe 4,-3.
            Dim newe As Point
            With newe
                .X = e.X - mouseStart.X
                .Y = e.Y - mouseStart.Y
            End With
            ' The reference moves to the current position at once, so the next event's delta does
            ' not count this movement a second time.
            mouseStart.X = e.X
            mouseStart.Y = e.Y


            ' Every branch acts only on points whose selected flag is set; unselected points are
            ' never changed.
            Select Case emode
                'position editing 
                Case editmode.position
                    ' ffd edits InP x and y directly; every other draw mode edits OutP xoffset and
                    ' yoffset and leaves OutP x and y as the base position.
                    If dmode = drawmode.ffd Then
                        ' The bounds are inclusive, so the loops visit (NX+1) times (NY+1) points.
                        For i As Int32 = 0 To NX
                            For k As Int32 = 0 To NY
                                ' cancel vertices that are not selected
                                If InP(i, k).selected = True Then
                                    ' Both flags are set for each moved point; exitwithsave later
                                    ' makes TorlaBex_FormClosing ask about saving.
                                    changesmade = True
                                    exitwithsave = True
                                    InP(i, k).x += newe.X
                                    InP(i, k).y += newe.Y
                                    If isConnected Then ' visual ee
                                        ' Passes the new absolute position of this point.
                                        UpdateInP(i, k, InP(i, k).x, InP(i, k).y)
                                    End If
                                    ' Marks that something changed; the end of this handler resets
                                    ' the flag and sets changesmade.
                                    doUpdateMorph = True
                                End If
                            Next
                        Next
                    Else
                        ' this part is for editing selected vertices in reactive and live mode
                        For i As Int32 = 0 To ResolutionX
                            For k As Int32 = 0 To ResolutionY
                                ' cancel vertices that are not selected
                                If OutP(i, k).selected = True Then
                                    changesmade = True
                                    exitwithsave = True
                                    ' The delta is divided by 20 before it is added, so a 40 pixel
                                    ' drag to the right adds 2 to xoffset. Because "/" is
                                    ' floating-point division here, a 5 pixel drag adds 0.25
                                    ' instead of being lost.
                                    OutP(i, k).xoffset += newe.X / 20
                                    OutP(i, k).yoffset += newe.Y / 20
                                    If isConnected Then ' visual ee
                                        ' Sends the offsets, not a resulting position, since OutP
                                        ' x and y are left unchanged.
                                        UpdateOutP(i, k, OutP(i, k).xoffset, OutP(i, k).yoffset)
                                    End If
                                    doUpdateMorph = True
                                End If
                            Next
                        Next
                    End If


                ' The bounding box of the selected points gives a center, and each selected
                ' point's distance from that center is multiplied per axis by a factor taken from
                ' the drag.
                Case editmode.scale

                    ' The ±10000 starting bounds are replaced by the first selected point. With no
                    ' selected point they stay as they are, but nothing moves, because the scaling
                    ' loop also checks selected.
                    Dim lowy As Double = 10000
                    Dim highy As Double = -10000
                    Dim lowx As Double = 10000
                    Dim highx As Double = -10000
                    If dmode = drawmode.ffd Then
                        For i As Int32 = 0 To NX
                            For k As Int32 = 0 To NY
                                ' cancel vertices that are not selected
                                If InP(i, k).selected = True Then
                                    ' find low and high points in x and y
                                    If InP(i, k).x < lowx Then lowx = InP(i, k).x
                                    If InP(i, k).x > highx Then highx = InP(i, k).x
                                    If InP(i, k).y < lowy Then lowy = InP(i, k).y
                                    If InP(i, k).y > highy Then highy = InP(i, k).y

                                End If
                            Next
                        Next
                        'find selection center
                        selCenter.X = CInt(lowx + (highx - lowx) / 2)
                        ' CInt rounds to the nearest whole number with halves going to the even
                        ' one, so a midpoint of 100.5 becomes 100.
                        selCenter.Y = CInt(lowy + (highy - lowy) / 2)
                        ' xdelt is the signed distance from the center to the right edge, so it is
                        ' zero or positive, and the x factor is (xdelt + newe.X) / xdelt. With
                        ' xdelt 50, a 10 pixel drag to the right gives 60 / 50 = 1.2, widening the
                        ' selection.
                        Dim xdelt As Double = highx - selCenter.X
                        ' ydelt is measured to the top edge, lowy, so it is zero or negative. With
                        ' lowy 50 and highy 150, the center is 100 and ydelt is -50. A 10 pixel
                        ' drag down gives (-50 + 10) / -50 = 0.8, so a point at y 150 moves to 140
                        ' and the selection shrinks vertically.
                        Dim ydelt As Double = lowy - selCenter.Y

                        'scale selected points in x and y correspondingly
                        For i As Int32 = 0 To NX
                            For k As Int32 = 0 To NY
                                ' cancel vertices that are not selected
                                If InP(i, k).selected = True Then
                                    ' scale distance of every point to point mirrored to selection center
                                    If xdelt <> 0 Then
                                        ' Both branches work out to selCenter.X + (x -
                                        ' selCenter.X) * (xdelt + newe.X) / xdelt, so points on
                                        ' either side of the center move by the same factor. The
                                        ' surrounding check skips an axis whose delta is zero, so
                                        ' a selection with no extent on that axis is never divided
                                        ' by zero.
                                        If InP(i, k).x > selCenter.X Then
                                            InP(i, k).x = selCenter.X + ((InP(i, k).x - selCenter.X) / xdelt * (xdelt + newe.X))
                                        Else
                                            InP(i, k).x = selCenter.X - (selCenter.X - InP(i, k).x) / xdelt * (xdelt + newe.X)
                                        End If
                                    End If
                                    ' Same rule for y, with the sign of ydelt described above.
                                    If ydelt <> 0 Then
                                        If InP(i, k).y > selCenter.Y Then
                                            InP(i, k).y = selCenter.Y + ((InP(i, k).y - selCenter.Y) / ydelt * (ydelt + newe.Y))
                                        Else
                                            InP(i, k).y = selCenter.Y - (selCenter.Y - InP(i, k).y) / ydelt * (ydelt + newe.Y)
                                        End If
                                    End If

                                    ' Sent once per point, after both axes have been scaled.
                                    If isConnected Then ' visual ee
                                        UpdateInP(i, k, InP(i, k).x, InP(i, k).y)
                                    End If
                                    doUpdateMorph = True
                                End If
                            Next
                        Next
                    Else
                        ' this part is for editing selected vertices in reactive and live mode
                        For i As Int32 = 0 To ResolutionX
                            For k As Int32 = 0 To ResolutionY
                                ' cancel vertices that are not selected
                                If OutP(i, k).selected = True Then
                                    ' Bounds use the displayed position, base plus offset, so the
                                    ' center follows points that earlier edits already moved.
                                    Dim xi As Double = OutP(i, k).x + OutP(i, k).xoffset
                                    Dim yi As Double = OutP(i, k).y + OutP(i, k).yoffset
                                    ' find low and high points in x and y
                                    If xi < lowx Then lowx = xi
                                    If xi > highx Then highx = xi
                                    If yi < lowy Then lowy = yi
                                    If yi > highy Then highy = yi

                                End If
                            Next
                        Next
                        'find selection center
                        selCenter.X = CInt(lowx + (highx - lowx) / 2)
                        ' Rounded to whole pixels as in the ffd branch.
                        selCenter.Y = CInt(lowy + (highy - lowy) / 2)
                        ' Same sign conventions as in the ffd branch: xdelt is zero or positive
                        ' and ydelt zero or negative.
                        Dim xdelt As Double = highx - selCenter.X
                        Dim ydelt As Double = lowy - selCenter.Y

                        'scale selected points in x and y correspondingly
                        For i As Int32 = 0 To ResolutionX
                            For k As Int32 = 0 To ResolutionY
                                ' cancel vertices that are not selected
                                If OutP(i, k).selected = True Then
                                    ' scale distance of every point to point mirrored to selection center
                                    ' and adjust offsets for reactive and live dmod
                                    If xdelt <> 0 Then
                                        ' The new displayed position is computed with the delta
                                        ' divided by 20, then stored as an offset from the
                                        ' unchanged base x. For example, x 100, xoffset 10, center
                                        ' 80, xdelt 30 and newe.X 20 give 80 + 30 / 30 * 31 = 111,
                                        ' so xoffset becomes 11.
                                        If OutP(i, k).x + OutP(i, k).xoffset > selCenter.X Then
                                            Dim selScale As Double
                                            selScale = CDbl(selCenter.X + (((OutP(i, k).x + OutP(i, k).xoffset - selCenter.X) / xdelt) * (xdelt + (newe.X / 20))))
                                            OutP(i, k).xoffset = (selScale - OutP(i, k).x)
                                        Else
                                            Dim selScale As Double
                                            selScale = CDbl(selCenter.X - ((selCenter.X - (OutP(i, k).x + OutP(i, k).xoffset)) / xdelt * (xdelt + (newe.X / 20))))
                                            OutP(i, k).xoffset = (selScale - OutP(i, k).x)
                                        End If
                                    End If
                                    If ydelt <> 0 Then
                                        ' Same for y: the scaled displayed position minus the base
                                        ' y becomes the new yoffset.
                                        If OutP(i, k).y + OutP(i, k).yoffset > selCenter.Y Then
                                            Dim selScale As Double
                                            selScale = CDbl(CDbl(selCenter.Y) + CDbl(((OutP(i, k).y + OutP(i, k).yoffset - selCenter.Y) / ydelt) * (ydelt + (newe.Y / 20))))
                                            OutP(i, k).yoffset = (selScale - OutP(i, k).y)
                                        Else
                                            Dim selScale As Double
                                            selScale = CDbl(CDbl(selCenter.Y) - CDbl(((CDbl(selCenter.Y) - CDbl(OutP(i, k).y + OutP(i, k).yoffset)) / ydelt) * (ydelt + (newe.Y / 20))))
                                            OutP(i, k).yoffset = (selScale - OutP(i, k).y)
                                        End If
                                    End If

                                    If isConnected Then ' visual ee
                                        UpdateOutP(i, k, OutP(i, k).xoffset, OutP(i, k).yoffset)
                                    End If
                                    doUpdateMorph = True
                                End If
                            Next
                        Next

                    End If

                ' Each selected point turns around the bounding box center by an angle taken only
                ' from horizontal movement: newe.X / 10 degrees for InP and newe.X / 200 degrees
                ' for OutP. Vertical movement has no effect here.
                Case editmode.rotation
                    Dim lowy As Double = 10000
                    Dim highy As Double = -10000
                    Dim lowx As Double = 10000
                    Dim highx As Double = -10000
                    ' The bounds start at ±10000 as in the scale case, so with no selected point
                    ' nothing is rotated.
                    If dmode = drawmode.ffd Then
                        For i As Int32 = 0 To NX
                            For k As Int32 = 0 To NY
                                ' cancel vertices that are not selected
                                If InP(i, k).selected = True Then
                                    ' find low and high points in x and y
                                    If InP(i, k).x < lowx Then lowx = InP(i, k).x
                                    If InP(i, k).x > highx Then highx = InP(i, k).x
                                    If InP(i, k).y < lowy Then lowy = InP(i, k).y
                                    If InP(i, k).y > highy Then highy = InP(i, k).y

                                End If
                            Next
                        Next
                        'find selection center
                        Dim selCenterx As Double = lowx + (highx - lowx) / 2
                        ' Kept as a Double, unlike the scale case, so the rotation center is not
                        ' rounded.
                        Dim selCentery As Double = lowy + (highy - lowy) / 2
                        'scale selected points in x and y correspondingly
                        For i As Int32 = 0 To NX
                            For k As Int32 = 0 To NY
                                ' cancel vertices that are not selected
                                If InP(i, k).selected = True Then
                                    ' rotate distance of every point to point mirrored to selection center

                                    ' calculate coordinates relative to selcenter
                                    Dim xrel As Double = InP(i, k).x - selCenterx
                                    ' The four quadrant tests below are mutually exclusive and
                                    ' together cover every point except the center itself, which
                                    ' matches none and stays put. Each test turns the reference
                                    ' angle from Math.Atan into a full angle measured from the +x
                                    ' axis, from 0 up to 360 degrees, before the drag angle is
                                    ' added.
                                    Dim yrel As Double = InP(i, k).y - selCentery

                                    ' calculate length of hypotenuse for rotating
                                    Dim angTree As Double
                                    Dim distTree As Double
                                    ' calculate angle later with reference angle
                                    ' test all four quadrants
                                    ' first quadrant check
                                    If xrel > 0 And yrel >= 0 Then
                                        'calculate reference angle
                                        angTree = Math.Atan(Math.Abs(yrel) / Math.Abs(xrel)) * 180 / Math.PI
                                        ' calculate distance
                                        distTree = Math.Sqrt(xrel ^ 2 + yrel ^ 2)
                                        ' calculate angle
                                        angTree += newe.X / 10
                                        ' For example, xrel 10, yrel 0 and newe.X 30 give 0 + 3 =
                                        ' 3 degrees at distance 10, so the new relative position
                                        ' is about 9.986, 0.523. Because y grows downward on the
                                        ' form, a positive step turns points clockwise on screen.
                                        Dim newyTree As Double = Math.Sin(angTree / 180 * Math.PI) * distTree
                                        Dim newxTree As Double = Math.Cos(angTree / 180 * Math.PI) * distTree
                                        ' reverse relative positioning
                                        InP(i, k).x = newxTree + selCenterx
                                        InP(i, k).y = newyTree + selCentery
                                    End If
                                    ' second quadrant check
                                    If xrel <= 0 And yrel > 0 Then
                                        'calculate reference angle
                                        angTree = Math.Atan(Math.Abs(yrel) / Math.Abs(xrel)) * 180 / Math.PI
                                        ' calculate real angle
                                        angTree = 90 + (90 - angTree)
                                        ' calculate distance
                                        distTree = Math.Sqrt(xrel ^ 2 + yrel ^ 2)
                                        ' calculate angle
                                        angTree += newe.X / 10
                                        ' The full angle is 180 minus the reference angle. When
                                        ' xrel is 0, Abs(yrel) / 0 is positive infinity and
                                        ' Math.Atan returns 90 degrees, so such a point gets 90 +
                                        ' (90 - 90) = 90 degrees.
                                        Dim newyTree As Double = Math.Sin(angTree / 180 * Math.PI) * distTree
                                        Dim newxTree As Double = Math.Cos(angTree / 180 * Math.PI) * distTree
                                        ' reverse relative positioning
                                        InP(i, k).x = newxTree + selCenterx
                                        InP(i, k).y = newyTree + selCentery
                                    End If
                                    ' third quadrant check
                                    If xrel < 0 And yrel <= 0 Then
                                        'calculate reference angle
                                        angTree = Math.Atan(Math.Abs(yrel) / Math.Abs(xrel)) * 180 / Math.PI
                                        ' calculate real angle
                                        angTree = 180 + angTree
                                        ' calculate distance
                                        distTree = Math.Sqrt(xrel ^ 2 + yrel ^ 2)
                                        ' calculate angle
                                        angTree += newe.X / 10
                                        ' The full angle is 180 plus the reference angle; for
                                        ' example, xrel -10 and yrel -10 give 180 + 45 = 225
                                        ' degrees.
                                        Dim newyTree As Double = Math.Sin(angTree / 180 * Math.PI) * distTree
                                        Dim newxTree As Double = Math.Cos(angTree / 180 * Math.PI) * distTree
                                        ' reverse relative positioning
                                        InP(i, k).x = newxTree + selCenterx
                                        InP(i, k).y = newyTree + selCentery
                                    End If
                                    ' fourth quadrant check
                                    If xrel >= 0 And yrel < 0 Then
                                        'calculate reference angle
                                        angTree = Math.Atan(Math.Abs(yrel) / Math.Abs(xrel)) * 180 / Math.PI
                                        ' calculate real angle
                                        angTree = 270 + (90 - angTree)
                                        ' calculate distance
                                        distTree = Math.Sqrt(xrel ^ 2 + yrel ^ 2)
                                        ' calculate angle
                                        angTree += newe.X / 10
                                        ' The full angle is 360 minus the reference angle; a point
                                        ' with xrel 0 and yrel below zero gets a reference of 90
                                        ' and so 270 degrees.
                                        Dim newyTree As Double = Math.Sin(angTree / 180 * Math.PI) * distTree
                                        Dim newxTree As Double = Math.Cos(angTree / 180 * Math.PI) * distTree
                                        ' reverse relative positioning
                                        InP(i, k).x = newxTree + selCenterx
                                        InP(i, k).y = newyTree + selCentery
                                    End If

                                    If isConnected Then ' visual ee
                                        ' Sent with the final position after whichever quadrant
                                        ' block applied.
                                        UpdateInP(i, k, InP(i, k).x, InP(i, k).y)
                                    End If
                                    doUpdateMorph = True
                                End If
                            Next
                        Next
                    Else
                        ' this part is for editing selected vertices in reactive and live mode
                        For i As Int32 = 0 To ResolutionX
                            For k As Int32 = 0 To ResolutionY
                                ' cancel vertices that are not selected
                                If OutP(i, k).selected = True Then
                                    Dim xi As Double = OutP(i, k).x + OutP(i, k).xoffset
                                    Dim yi As Double = OutP(i, k).y + OutP(i, k).yoffset
                                    ' find low and high points in x and y
                                    If xi < lowx Then lowx = xi
                                    If xi > highx Then highx = xi
                                    If yi < lowy Then lowy = yi
                                    If yi > highy Then highy = yi

                                End If
                            Next
                        Next
                        'find selection center
                        Dim selCenterx As Double = lowx + (highx - lowx) / 2
                        ' As in the ffd branch, the center is a Double built from displayed
                        ' positions.
                        Dim selCentery As Double = lowy + (highy - lowy) / 2
                        'scale selected points in x and y correspondingly
                        For i As Int32 = 0 To ResolutionX
                            For k As Int32 = 0 To ResolutionY
                                ' cancel vertices that are not selected
                                If OutP(i, k).selected = True Then

                                    ' calculate coordinates relative to selcenter
                                    Dim ix As Double = OutP(i, k).x
                                    Dim ixoff As Double = OutP(i, k).xoffset
                                    Dim iy As Double = OutP(i, k).y
                                    Dim iyoff As Double = OutP(i, k).yoffset
                                    ' Relative coordinates use base plus offset. The result is
                                    ' written back as offset = new position minus base, so OutP x
                                    ' and y themselves never change during rotation.
                                    Dim xrel As Double = (ix + ixoff) - selCenterx
                                    Dim yrel As Double = (iy + iyoff) - selCentery

                                    ' calculate length of hypotenuse for rotating
                                    Dim angTree As Double
                                    Dim distTree As Double
                                    ' calculate angle later with reference angle
                                    ' test all four quadrants
                                    ' first quadrant check
                                    If xrel > 0 And yrel >= 0 Then
                                        'calculate reference angle
                                        angTree = Math.Atan(Math.Abs(yrel) / Math.Abs(xrel)) * 180 / Math.PI
                                        ' calculate distance
                                        distTree = Math.Sqrt(xrel ^ 2 + yrel ^ 2)
                                        ' calculate angle
                                        angTree += newe.X / 200
                                        ' The divisor is 200 here, so a 20 pixel drag adds 0.1
                                        ' degree and 200 pixels are needed for one degree.
                                        Dim newyTree As Double = Math.Sin(angTree / 180 * Math.PI) * distTree
                                        Dim newxTree As Double = Math.Cos(angTree / 180 * Math.PI) * distTree
                                        ' reverse relative positioning
                                        OutP(i, k).xoffset = newxTree + selCenterx - ix
                                        OutP(i, k).yoffset = newyTree + selCentery - iy
                                    End If
                                    ' second quadrant check
                                    If xrel <= 0 And yrel > 0 Then
                                        'calculate reference angle
                                        angTree = Math.Atan(Math.Abs(yrel) / Math.Abs(xrel)) * 180 / Math.PI
                                        ' calculate real angle
                                        angTree = 90 + (90 - angTree)
                                        ' calculate distance
                                        distTree = Math.Sqrt(xrel ^ 2 + yrel ^ 2)
                                        ' calculate angle
                                        angTree += newe.X / 200
                                        Dim newyTree As Double = Math.Sin(angTree / 180 * Math.PI) * distTree
                                        Dim newxTree As Double = Math.Cos(angTree / 180 * Math.PI) * distTree
                                        ' reverse relative positioning
                                        OutP(i, k).xoffset = newxTree + selCenterx - ix
                                        OutP(i, k).yoffset = newyTree + selCentery - iy
                                    End If
                                    ' third quadrant check
                                    If xrel < 0 And yrel <= 0 Then
                                        'calculate reference angle
                                        angTree = Math.Atan(Math.Abs(yrel) / Math.Abs(xrel)) * 180 / Math.PI
                                        ' calculate real angle
                                        angTree = 180 + angTree
                                        ' calculate distance
                                        distTree = Math.Sqrt(xrel ^ 2 + yrel ^ 2)
                                        ' calculate angle
                                        angTree += newe.X / 200
                                        Dim newyTree As Double = Math.Sin(angTree / 180 * Math.PI) * distTree
                                        Dim newxTree As Double = Math.Cos(angTree / 180 * Math.PI) * distTree
                                        ' reverse relative positioning
                                        OutP(i, k).xoffset = newxTree + selCenterx - ix
                                        OutP(i, k).yoffset = newyTree + selCentery - iy
                                    End If
                                    ' fourth quadrant check
                                    If xrel >= 0 And yrel < 0 Then
                                        'calculate reference angle
                                        angTree = Math.Atan(Math.Abs(yrel) / Math.Abs(xrel)) * 180 / Math.PI
                                        ' calculate real angle
                                        angTree = 270 + (90 - angTree)
                                        ' calculate distance
                                        distTree = Math.Sqrt(xrel ^ 2 + yrel ^ 2)
                                        ' calculate angle
                                        angTree += newe.X / 200
                                        Dim newyTree As Double = Math.Sin(angTree / 180 * Math.PI) * distTree
                                        Dim newxTree As Double = Math.Cos(angTree / 180 * Math.PI) * distTree
                                        ' reverse relative positioning
                                        OutP(i, k).xoffset = newxTree + selCenterx - ix
                                        OutP(i, k).yoffset = newyTree + selCentery - iy
                                    End If

                                    If isConnected Then ' visual ee
                                        ' Sends the new offsets, not a position.
                                        UpdateOutP(i, k, OutP(i, k).xoffset, OutP(i, k).yoffset)
                                    End If
                                    doUpdateMorph = True
                                End If
                            Next
                        Next
                    End If
            End Select


        End If

        ' Runs after every move and consumes the flag set by the edit loops, so it starts false
        ' for the next event; the change is kept in changesmade.
        If doUpdateMorph Then
            doUpdateMorph = False
            changesmade = True
        End If

    End Sub

    ''' <summary>
    ''' Ends a press in any mode. In selection mode it turns the finished rectangle into a
    ''' selection, and after every release it resets the tool to selection and calls UndoStoreMesh.
    ''' </summary>
    Private Sub TorlaBexer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Cleared first so later MouseMove events stop applying edit deltas.
        mouseIsPressed = False

        'when finished with selecting
        ' test which points are selected and select them
        ' if lenght and width of selection is null create imaginary selection area so it gets selected
        If smode = selectmode.selection Then
            ' A plain click leaves a rectangle with no width and no height. Only when both are
            ' zero is it replaced by corners 10 pixels either side of the click, for example 90,90
            ' and 110,110 for a click at 100,100, so a point near the cursor can still be picked.
            If selectionArea.Rectangle.Width = 0 And selectionArea.Rectangle.Height = 0 Then
                selectionArea.Start(e.X - 10, e.Y - 10)
                selectionArea.Stretch(e.X + 10, e.Y + 10)
            End If

            ' Finish is called before the rectangle is read for the hit test.
            selectionArea.Finish()
            If dmode = drawmode.ffd Then
                ' Without Ctrl the previous selection is cleared first; with Ctrl the new hits are
                ' added to it.
                If Not ctrlIsPressed Then deselectInP()
                For i As Int32 = 0 To NX
                    For k As Int32 = 0 To NY
                        ' Left and top edges are exclusive and right and bottom inclusive, so a
                        ' point lying exactly on X is not picked while one on X + Width is.
                        If InP(i, k).x > selectionArea.Rectangle.X And InP(i, k).x <= selectionArea.Rectangle.X + selectionArea.Rectangle.Width Then
                            If InP(i, k).y > selectionArea.Rectangle.Y And InP(i, k).y <= selectionArea.Rectangle.Y + selectionArea.Rectangle.Height Then
                                InP(i, k).selected = True
                            End If
                        End If
                    Next
                Next
            End If

            ' Reactive mode tests OutP x and y without their offsets; draw modes other than ffd
            ' and reactive select nothing here.
            If dmode = drawmode.reactive Then
                If Not ctrlIsPressed Then deselectOutP()
                For i As Int32 = 0 To ResolutionX
                    For k As Int32 = 0 To ResolutionY
                        If OutP(i, k).x > selectionArea.Rectangle.X And OutP(i, k).x <= selectionArea.Rectangle.X + selectionArea.Rectangle.Width Then
                            If OutP(i, k).y > selectionArea.Rectangle.Y And OutP(i, k).y <= selectionArea.Rectangle.Y + selectionArea.Rectangle.Height Then
                                OutP(i, k).selected = True
                            End If
                        End If
                    Next
                Next
            End If
        End If

        ' These steps run after every release, including the end of an edit drag, so each drag
        ' leaves the tool back in selection mode with a cross cursor.
        Me.Cursor = Cursors.Cross
        smode = selectmode.selection
        UndoStoreMesh(CurrentMeshName)
        exitwithsave = True
        changesmade = True

    End Sub

    ''' <summary>
    ''' Focus lets keyboard input reach the form once the pointer is over it. The cursor follows
    ''' smode: CurrentCursor for edit and a cross for selection.
    ''' </summary>
    Private Sub TorlaBexer_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Me.Focus()
        If smode = selectmode.edit Then
            Me.Cursor = CurrentCursor
        End If
        If smode = selectmode.selection Then
            Me.Cursor = Cursors.Cross
        End If
    End Sub

    Private Sub TorlaBexer_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
    End Sub


    ''' <summary>
    ''' Acts only when CurrentMeshName contains "Mesh" as a case-sensitive substring. It sets
    ''' selected on every InP point and, while isConnected, passes each one to UpdateInPSelection.
    ''' </summary>
    Public Sub SelectAllInP()
        If CurrentMeshName.Contains("Mesh") Then
            For i As Int32 = 0 To NX
                For k As Int32 = 0 To NY
                    InP(i, k).selected = True
                    If isConnected Then UpdateInPSelection(i, k, True)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the same name check. Each OutP flag is also written into the MeshItem stored in MeshCol
    ''' under CurrentMeshName, and UpdateWireBrush runs once after the loops rather than per point.
    ''' </summary>
    Public Sub SelectAllOutP()
        If CurrentMeshName.Contains("Mesh") Then
            For i As Int32 = 0 To ResolutionX
                For k As Int32 = 0 To ResolutionY
                    OutP(i, k).selected = True
                    'store all changed status also to mesh list
                    DirectCast(MeshCol(CurrentMeshName), MeshItem).OutP(i, k).selected = True
                    If isConnected Then UpdateOutPSelection(i, k, True)
                Next
            Next
            ' update wirebrush
            DirectCast(MeshCol(CurrentMeshName), MeshItem).UpdateWireBrush()
        End If
    End Sub

    ''' <summary>
    ''' Adds one XYZVector per position index of Out3dsGeometry3D to Out3dsSelectedVertices, keyed
    ''' by the index as a string. Indices already present are skipped, so a second call adds no
    ''' duplicates and leaves existing entries as they are.
    ''' </summary>
    Public Sub SelectAll3Ds()
        For i As Int32 = 0 To DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
            Dim v As XYZVector = New XYZVector
            v.Vertex3dsID = i
            v.selected = True
            If Not DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(i.ToString) Then
                DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(v, i.ToString)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears selected and softSelected on the working InP array and on the stored MeshItem copy.
    ''' Only set flags are touched, so UpdateInPSelection is called just for points whose selection
    ''' actually changes; soft selection is not passed to it.
    ''' </summary>
    Public Sub deselectInP()
        If CurrentMeshName.Contains("Mesh") Then
            For i As Int32 = 0 To NX
                For k As Int32 = 0 To NY
                    If InP(i, k).selected Then
                        InP(i, k).selected = False
                        'store all set changes also to mesh list
                        DirectCast(MeshCol(CurrentMeshName), MeshItem).InP(i, k).selected = False
                        If isConnected Then
                            UpdateInPSelection(i, k, False)
                        End If
                    End If
                    If InP(i, k).softSelected Then
                        InP(i, k).softSelected = False
                        'store all  changes also to mesh list
                        DirectCast(MeshCol(CurrentMeshName), MeshItem).InP(i, k).softSelected = False
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears only softSelected, in InP and in the stored MeshItem; selected flags stay as they are
    ''' and no Update method is called.
    ''' </summary>
    Public Sub deselectSoftInP()
        If CurrentMeshName.Contains("Mesh") Then
            For i As Int32 = 0 To NX
                For k As Int32 = 0 To NY
                    If InP(i, k).softSelected Then
                        InP(i, k).softSelected = False
                        'store all  changes also to mesh list
                        DirectCast(MeshCol(CurrentMeshName), MeshItem).InP(i, k).softSelected = False
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' OutP counterpart of deselectInP: it clears both flags in the working array and in the
    ''' MeshItem, and calls UpdateOutPSelection only for points that were selected.
    ''' </summary>
    Public Sub deselectOutP()
        If CurrentMeshName.Contains("Mesh") Then
            For i As Int32 = 0 To ResolutionX
                For k As Int32 = 0 To ResolutionY
                    If OutP(i, k).selected Then
                        OutP(i, k).selected = False
                        'store all set changes also to mesh list
                        DirectCast(MeshCol(CurrentMeshName), MeshItem).OutP(i, k).selected = False
                        If isConnected Then
                            UpdateOutPSelection(i, k, False)
                        End If
                    End If
                    If OutP(i, k).softSelected Then
                        OutP(i, k).softSelected = False
                        'store all set changes also to mesh list
                        DirectCast(MeshCol(CurrentMeshName), MeshItem).OutP(i, k).softSelected = False
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears only OutP softSelected flags, in the working array and in the stored MeshItem.
    ''' </summary>
    Public Sub deselectSoftOutP()
        If CurrentMeshName.Contains("Mesh") Then
            For i As Int32 = 0 To ResolutionX
                For k As Int32 = 0 To ResolutionY
                    If OutP(i, k).softSelected Then
                        OutP(i, k).softSelected = False
                        'store all set changes also to mesh list
                        DirectCast(MeshCol(CurrentMeshName), MeshItem).OutP(i, k).softSelected = False
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Empties the selected-vertex list of the current MeshItem; the Contains check means nothing
    ''' happens when MeshCol holds no entry under CurrentMeshName.
    ''' </summary>
    Public Sub deselect3Ds()
        If MeshCol.Contains(CurrentMeshName) Then
            DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Keeps every entry in Out3dsSelectedVertices and only clears its softSelected flag, so the
    ''' selected set itself is unchanged.
    ''' </summary>
    Public Sub deselectSoft3Ds()
        ' test all selected elements in the list
        For Each v As XYZVector In DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
            ' set the status to be not selected
            v.softSelected = False
        Next
    End Sub
#Region "For closing window"
    ''' <summary>
    ''' With unsaved work flagged by exitwithsave, the user chooses Yes, No or Cancel. Cancel, or a
    ''' failed save after Yes, sets e.Cancel and returns before any shutdown step, so the form stays
    ''' open with everything still running. Yes after a successful save, and No, fall through to the
    ''' shutdown below.
    ''' </summary>
    Private Sub TorlaBex_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If exitwithsave Then
            Select Case Sellaza.Tools.Ui.MsgBox.Show("Would you like to save before you close?", _
            "Application is Closing", MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

                Case DialogResult.Yes
                    ' The working state of the current mesh is written into its list item and warp
                    ' item first, so the save that follows includes the latest edits.
                    UpdateMeshListItem(CurrentMeshName)
                    UpdateCurrentWarpItem(CurrentMeshName)
                    ' savesettings is called with an empty path and filename.
                    Dim path As String = ""
                    Dim filename As String = ""
                    ' The shutdown steps below run only when savesettings succeeds.
                    If saveSettings.savesettings(path, filename) Then
                        Me.Hide()
                        RemoteList.Hide()
                        Me.Hide()
                    Else
                        e.Cancel = True
                        Exit Sub
                    End If
                    Exit Select
                Case DialogResult.No
                    Me.Hide()
                    RemoteList.Hide()
                    Me.Hide()
                    Exit Select
                Case DialogResult.Cancel
                    e.Cancel = True
                    Exit Sub
            End Select
        End If
        ' The shutdown below runs when nothing was flagged for saving, or after Yes or No.
        ' isConnected is cleared early, so the edit and selection code in this file stops calling
        ' the Update methods.
        StopExporting = True
        ''properly close connection
        isConnected = False
        connectedIPID = ""
        toolbox.Hide()
        RemoteList.Hide()
        Me.Hide()

        ' The NatNet receiver is stopped only when one exists.
        If Not NatNet.NatNetReceiver Is Nothing Then NatNet.NatNetReceiver.StopConnection()
        ArtnetInput.EnableArtNet(False)
        ArtnetInput.KillArtnetInputThread()
        UDPListener.StopConnection()

        ' Each TCP stop has its own Try with its exception ignored, so a failure in the client
        ' stop still lets the server, remoting and player shutdown run.
        Try
            TCPClient.StopClientOnlyMode()
        Catch ae As Exception
        End Try

        Try
            TCPServer.KillMultiClientServerMode()
        Catch ae As Exception
        End Try
        PBMenuReceiver.StopRemoting()
        ' cplayer is Nothing when no player was created; otherwise its stream is stopped before it
        ' is disposed.
        If cplayer IsNot Nothing Then
            cplayer.StopStream()
            cplayer.Dispose()
        End If

    End Sub
#End Region

    ''' <summary>
    ''' The form starts minimized (see InitializeComponent). The toolbox is shown when the window
    ''' becomes maximized, and other size changes leave it as it is.
    ''' </summary>
    Private Sub TorlaBex_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If Me.WindowState = FormWindowState.Maximized Then
            toolbox.Show()
        End If
    End Sub

    'Hinweis: Der folgende Vorgang ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten kann mit dem Windows Form-Designer erfolgen.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components owns the three timers created in InitializeComponent, so disposing it
        ' releases them with the form.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TorlaBex))
        Me.TimerUDP = New System.Windows.Forms.Timer(Me.components)
        Me.PBMenuTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MouseTimeOut = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'TimerUDP
        '
        Me.TimerUDP.Interval = 1000
        '
        'PBMenuTimer
        '
        Me.PBMenuTimer.Interval = 10000
        '
        'MouseTimeOut
        '
        Me.MouseTimeOut.Interval = 1500
        '
        'TorlaBex
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "TorlaBex"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "ELDALIA Warper"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Interval of 1000 ms. A WinForms timer starts disabled, so it ticks only after it is enabled.
    ''' </summary>
    Friend WithEvents TimerUDP As System.Windows.Forms.Timer
    ''' <summary>
    ''' Interval of 10000 ms. It is disabled until enabled, like the other timers.
    ''' </summary>
    Friend WithEvents PBMenuTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Interval of 1500 ms. It is disabled until enabled, like the other timers.
    ''' </summary>
    Friend WithEvents MouseTimeOut As System.Windows.Forms.Timer

End Class
