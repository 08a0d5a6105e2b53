' Rotates points and grows selections in the form's editing grids and 3D meshes. Two point grids
' are used: InP, sized NX by NY, when dmode is drawmode.ffd, and OutP, sized ResolutionX by
' ResolutionY, otherwise. OutP rotation is stored in xoffset/yoffset rather than x/y. The OutP and
' 3D rotations each pair with a start routine that finds the bounding box of the points to turn
' and stores its centre, which the per-drag routine then reads. The 3D routines pick a plane from
' the Xpressed, Ypressed and Zpressed flags and write new Point3D values into the current mesh's
' Out3dsGeometry3D. The public methods add to the selection along a column, a row, or one step up,
' down or left, and mirror each change through UpdateInPSelection or UpdateOutPSelection when
' isConnected is set.
Imports System.Collections.ObjectModel

Imports Helper3D
Imports System.Drawing.Drawing2D
Imports MathLibX
Imports Sellaza.Tools

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Bounding-box centre of the points gathered by Edit_Start_Rotate_3D_Obj or
    ''' Edit_Start_Rotate_3D_Mesh. The 3D rotate routines copy two of these three into
    ''' _CenterX/_CenterY according to the chosen axis, so they must be filled before the first
    ''' drag.
    ''' </summary>
    Private i_CenterX As Double
    Private i_CenterY As Double
    Private i_CenterZ As Double
    ''' <summary>
    ''' Written by the start routines as _Right minus _CenterX; for a selection spanning x 2 to 6 in
    ''' Edit_Start_Rotate_Mesh it becomes 2.
    ''' </summary>
    Private _RightRange As Double
    ''' <summary>
    ''' _Top minus _CenterY, so it is zero or negative because _Top holds the smallest y; for y
    ''' spanning 1 to 5 it is -2.
    ''' </summary>
    Private _TopRange As Double
    ''' <summary>
    ''' _Back minus _CenterZ, written only by the 3D start routines.
    ''' </summary>
    Private _BackRange As Double



    ''' <summary>
    ''' Turns every selected InP control point about (_CenterX, _CenterY) by DeltaX/10 degrees,
    ''' increasing the polar angle for positive DeltaX; DeltaY is not used. The pivot is whatever
    ''' those two fields hold at the call, since this routine does not compute it. Each point is
    ''' converted to polar form, its angle is shifted, and it is converted back, so its distance
    ''' from the pivot is kept.
    ''' </summary>
    Private Sub Edit_Rotate_FFD(ByVal DeltaX As Double, ByVal DeltaY As Double)

        Dim x, y As Double

        Dim angle As Double
        Dim Length As Double
        Dim yy, xx As Double


        ' Both bounds are inclusive, so the grid holds NX+1 by NY+1 points.
        For i As Integer = 0 To NX   ' horizontal displacement
            For j As Integer = 0 To NY
                If InP(i, j).selected Then
                    ' Coordinates relative to the pivot; the quadrant blocks below test their
                    ' signs.
                    x = InP(i, j).x - _CenterX
                    y = InP(i, j).y - _CenterY

                    ' A zero component is nudged to 0.00001 so a point on an axis still falls in
                    ' exactly one quadrant below and Atan never divides by zero. A point exactly
                    ' on the pivot lands in the first quadrant with a length of about 1.4e-5 and
                    ' barely moves.
                    If x = 0 Then x = 0.00001
                    If y = 0 Then
                        y = 0.00001
                    End If

                    ' First quadrant: Atan of |y|/|x| is already the polar angle. Worked case:
                    ' relative (3,4) gives 53.13 degrees and length 5; DeltaX 900 adds 90 degrees,
                    ' and 143.13 degrees maps back to (-4,3).
                    If x > 0 And y > 0 Then
                        angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                        Length = Math.Sqrt(x ^ 2 + y ^ 2)
                        angle = angle + DeltaX / 10
                        yy = Math.Sin((angle / 180) * Math.PI) * Length
                        xx = Math.Cos((angle / 180) * Math.PI) * Length
                        InP(i, j).x = xx + _CenterX
                        InP(i, j).y = yy + _CenterY
                        meshdirty = True
                    End If

                    ' Second quadrant: the reference angle becomes 180 minus itself, so (-3,4)
                    ' gives 126.87 degrees. Because x and y are not changed inside these blocks,
                    ' only one of the four tests matches per point.
                    If x < 0 And y > 0 Then
                        angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                        angle = 90 + (90 - angle)
                        Length = Math.Sqrt(x ^ 2 + y ^ 2)
                        angle = angle + DeltaX / 10
                        yy = Math.Sin((angle / 180) * Math.PI) * Length
                        xx = Math.Cos((angle / 180) * Math.PI) * Length
                        InP(i, j).x = xx + _CenterX
                        InP(i, j).y = yy + _CenterY
                        meshdirty = True
                    End If

                    ' Third quadrant: 180 plus the reference angle, so (-3,-4) gives 233.13
                    ' degrees.
                    If x < 0 And y < 0 Then
                        angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                        angle = 180 + angle
                        Length = Math.Sqrt(x ^ 2 + y ^ 2)
                        angle = angle + DeltaX / 10
                        yy = Math.Sin((angle / 180) * Math.PI) * Length
                        xx = Math.Cos((angle / 180) * Math.PI) * Length
                        InP(i, j).x = xx + _CenterX
                        InP(i, j).y = yy + _CenterY
                        meshdirty = True
                    End If

                    ' Fourth quadrant: 360 minus the reference angle, written as 270 + (90 -
                    ' angle), so (3,-4) gives 306.87 degrees. Adding DeltaX/10 may push the angle
                    ' past 360 or below 0, which Sin and Cos accept as they are.
                    If x > 0 And y < 0 Then
                        angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                        angle = 270 + (90 - angle)
                        Length = Math.Sqrt(x ^ 2 + y ^ 2)
                        angle = angle + DeltaX / 10
                        yy = Math.Sin((angle / 180) * Math.PI) * Length
                        xx = Math.Cos((angle / 180) * Math.PI) * Length
                        InP(i, j).x = xx + _CenterX
                        InP(i, j).y = yy + _CenterY
                        meshdirty = True
                    End If

                    ' With isConnected set, the new position is passed on through UpdateInP after
                    ' the local grid has been changed.
                    If isConnected Then UpdateInP(i, j, InP(i, j).x, InP(i, j).y)

                    ' Raised for each selected point, even when DeltaX is 0 and the point stays
                    ' where it was.
                    doUpdateMorph = True
                End If
            Next
        Next

        ' Set unconditionally, so a drag with nothing selected still marks the document as
        ' changed.
        changesmade = True
        exitwithsave = True

    End Sub

    ''' <summary>
    ''' Prepares Edit_Rotate_Mesh by taking the bounding box of the selected OutP points and storing
    ''' its middle in _CenterX/_CenterY. Only the base x and y are measured and xoffset/yoffset are
    ''' ignored, so the pivot is the centre of the undisplaced positions. The Z bounds are reset but
    ''' not gathered here.
    ''' </summary>
    Private Sub Edit_Start_Rotate_Mesh()
        Dim OutX, OutY As Double

        ' Bounds start at opposite sentinels of plus and minus 10000 so the first selected point
        ' replaces them. If nothing is selected they stay as set, and the centre works out to
        ' 10000 + (-10000 - 10000)/2 = 0 on each axis.
        _Top = 10000
        _Bottom = -10000
        _Left = 10000
        _Right = -10000
        _Back = 10000
        _Front = -10000

        _CenterX = 0
        _CenterY = 0
        _CenterZ = 0


        ' Here y walks the first index up to ResolutionX and x the second, matching the OutP(i, j)
        ' order used in the other routines.
        For y = 0 To ResolutionX
            For x = 0 To ResolutionY

                If OutP(y, x).selected Then
                    OutX = OutP(y, x).x
                    OutY = OutP(y, x).y

                    If OutX < _Left Then _Left = OutX
                    If OutX > _Right Then _Right = OutX
                    ' _Top keeps the smallest y and _Bottom the largest.
                    If OutY < _Top Then _Top = OutY
                    If OutY > _Bottom Then _Bottom = OutY
                End If
            Next
        Next

        ' Midpoint of the box: x from 2 to 6 and y from 1 to 5 give a pivot of (4,3), _RightRange
        ' 2 and _TopRange -2.
        _CenterX = _Left + (_Right - _Left) / 2
        _CenterY = _Top + (_Bottom - _Top) / 2
        _RightRange = _Right - _CenterX
        _TopRange = _Top - _CenterY

    End Sub

    ''' <summary>
    ''' Rotates the selected OutP points about (_CenterX, _CenterY) by DeltaX/10 degrees without
    ''' changing x and y. The turn is worked out from the base x and y, and only the shift it causes
    ''' is added to xoffset and yoffset. Because the base never moves, each call adds the shift for
    ''' its own DeltaX, measured from the base, on top of whatever offset the point already had. The
    ''' pivot comes from _CenterX/_CenterY, which Edit_Start_Rotate_Mesh fills from this same
    ''' selection.
    ''' </summary>
    Private Sub Edit_Rotate_Mesh(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim x, y As Double

        Dim angle As Double
        Dim Length As Double
        Dim yy, xx As Double


        For i As Integer = 0 To ResolutionX   ' horizontal displacement
            For j As Integer = 0 To ResolutionY

                If OutP(i, j).selected Then

                    ' The base position and current offsets are read before any write, so the
                    ' offset update uses the values from the start of this call.
                    Dim tx = OutP(i, j).x
                    Dim txoffset = OutP(i, j).xoffset
                    Dim ty = OutP(i, j).y
                    Dim tyoffset = OutP(i, j).yoffset

                    x = tx - _CenterX
                    y = ty - _CenterY

                    ' Same axis nudge as in Edit_Rotate_FFD, which keeps exactly one quadrant
                    ' block active for each point.
                    If x = 0 Then x = 0.00001
                    If y = 0 Then
                        y = 0.00001
                    End If

                    If x > 0 And y > 0 Then
                        angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                        Length = Math.Sqrt(x ^ 2 + y ^ 2)
                        angle = angle + DeltaX / 10
                        yy = Math.Sin((angle / 180) * Math.PI) * Length
                        ' xx is already absolute here, so xx - tx is the horizontal shift.
                        ' Example: base relative (3,4) with DeltaX 900 rotates to (-4,3), so
                        ' xoffset grows by -7 and, below, yoffset by -1.
                        xx = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                        OutP(i, j).xoffset = txoffset + (xx - tx)   'offset is the difference between x and new x
                        meshdirty = True


                        ' yy is made absolute only now, after the x offset is stored, and is then
                        ' turned into the y shift in the same way.
                        yy = yy + _CenterY
                        OutP(i, j).yoffset = tyoffset + (yy - ty)
                        meshdirty = True
                    End If

                    If x < 0 And y > 0 Then
                        angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                        ' The quadrant angle rules match Edit_Rotate_FFD: 180 minus, 180 plus, and
                        ' 360 minus the reference angle for the second, third and fourth
                        ' quadrants.
                        angle = 90 + (90 - angle)
                        Length = Math.Sqrt(x ^ 2 + y ^ 2)
                        angle = angle + DeltaX / 10
                        yy = Math.Sin((angle / 180) * Math.PI) * Length
                        xx = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                        OutP(i, j).xoffset = txoffset + (xx - tx)   'offset is the difference between x and new x
                        meshdirty = True

                        yy = yy + _CenterY
                        OutP(i, j).yoffset = tyoffset + (yy - ty)
                        meshdirty = True
                    End If

                    If x < 0 And y < 0 Then
                        angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                        angle = 180 + angle
                        Length = Math.Sqrt(x ^ 2 + y ^ 2)
                        angle = angle + DeltaX / 10
                        yy = Math.Sin((angle / 180) * Math.PI) * Length
                        xx = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                        OutP(i, j).xoffset = txoffset + (xx - tx)   'offset is the difference between x and new x
                        meshdirty = True

                        yy = yy + _CenterY
                        OutP(i, j).yoffset = tyoffset + (yy - ty)
                        meshdirty = True
                    End If

                    If x > 0 And y < 0 Then
                        angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                        angle = 270 + (90 - angle)
                        Length = Math.Sqrt(x ^ 2 + y ^ 2)
                        angle = angle + DeltaX / 10
                        yy = Math.Sin((angle / 180) * Math.PI) * Length
                        xx = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                        OutP(i, j).xoffset = txoffset + (xx - tx)   'offset is the difference between x and new x
                        meshdirty = True

                        yy = yy + _CenterY
                        OutP(i, j).yoffset = tyoffset + (yy - ty)
                        meshdirty = True
                    End If

                    ' With isConnected set, the offsets rather than the base position are
                    ' forwarded through UpdateOutP, since only the offsets changed.
                    If isConnected Then UpdateOutP(i, j, OutP(i, j).xoffset, OutP(i, j).yoffset)

                    doUpdateMorph = True
                End If
            Next
        Next

        changesmade = True
        exitwithsave = True
    End Sub


    ''' <summary>
    ''' Prepares Edit_Rotate_3D_Obj by scanning every vertex of the current mesh's Out3dsGeometry3D,
    ''' selected or not, and saving the centre of their bounding box in i_CenterX, i_CenterY and
    ''' i_CenterZ. The _Center fields are only cleared here; the rotate routine fills them from the
    ''' i_Center fields according to the axis.
    ''' </summary>
    Private Sub Edit_Start_Rotate_3D_Obj()
        Dim OutX, OutY, OutZ As Double


        _Top = 10000
        _Bottom = -10000
        _Left = 10000
        _Right = -10000
        _Back = 10000
        _Front = -10000

        _CenterX = 0
        _CenterY = 0
        _CenterZ = 0

        ' Raised at the start of each session, whether or not the mesh has any vertices.
        UpdateSelectedWireFrame = True


        ' The mesh is looked up in MeshCol by CurrentMeshName and cast to MeshItem on every
        ' access. An empty Positions list leaves the sentinels in place and puts the centre at 0,
        ' 0, 0.
        For i As Integer = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

            OutX = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
            OutY = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
            OutZ = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z

            If OutX < _Left Then _Left = OutX
            If OutX > _Right Then _Right = OutX
            If OutY < _Top Then _Top = OutY
            If OutY > _Bottom Then _Bottom = OutY
            If OutZ < _Back Then _Back = OutZ
            If OutZ > _Front Then _Front = OutZ

        Next

        ' The centre goes into the i_Center fields because Edit_Rotate_3D_Obj overwrites
        ' _CenterX/_CenterY for each vertex.
        i_CenterX = _Left + (_Right - _Left) / 2
        i_CenterY = _Top + (_Bottom - _Top) / 2
        i_CenterZ = _Back + (_Front - _Back) / 2
        _RightRange = _Right - _CenterX
        _TopRange = _Top - _CenterY
        _BackRange = _Back - _CenterZ

    End Sub

    ''' <summary>
    ''' Turns every vertex of the current mesh about an axis through the stored i_Center point,
    ''' parallel to the world axis whose flag is the only one set. Zpressed turns in the X-Y plane,
    ''' Ypressed in the X-Z plane and Xpressed in the Y-Z plane. The two in-plane coordinates are
    ''' renamed to a local x/y pair, put through the same quadrant rotation as the grid routines,
    ''' and then reassembled into a new Point3D, with the third coordinate carried through
    ''' unchanged. When no flag or several flags are set, no position is written.
    ''' </summary>
    Private Sub Edit_Rotate_3D_Obj(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim x, y, ox, oy, oz, angle As Double
        Dim Length As Double
        Dim yy, sensy As Double
        Dim i As Integer
        Dim tx, ty, tz, ClickX As Double


        For i = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

            tx = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
            ty = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
            tz = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z

            ' Sensitivity divisor: the angle grows by ClickX/50 degrees, so a drag of 100 turns 2
            ' degrees, five times slower than the grid routines' DeltaX/10.
            sensy = 50


            ' Z axis: the plane is X-Y about (i_CenterX, i_CenterY) and oz keeps Z. ClickX is the
            ' negated DeltaX, so a positive DeltaX lowers the angle.
            If Xpressed = False And Ypressed = False And Zpressed = True Then
                _CenterX = i_CenterX
                _CenterY = i_CenterY
                x = tx - _CenterX
                y = ty - _CenterY
                ox = tx
                oy = ty
                oz = tz
                ClickX = -DeltaX
            End If

            ' Y axis: the plane is X-Z, with Z standing in as the local y and the original Y held
            ' in oz.
            If Xpressed = False And Ypressed = True And Zpressed = False Then
                _CenterX = i_CenterX
                _CenterY = i_CenterZ
                x = tx - _CenterX
                y = tz - _CenterY
                ox = tx
                oy = tz
                oz = ty
                ClickX = -DeltaX
            End If

            ' X axis: the plane is Y-Z, driven by DeltaY rather than DeltaX and not negated; the
            ' original X is held in oz.
            If Xpressed = True And Ypressed = False And Zpressed = False Then
                _CenterX = i_CenterY
                _CenterY = i_CenterZ
                x = ty - _CenterX
                y = tz - _CenterY
                ox = ty
                oy = tz
                oz = tx
                ClickX = DeltaY
            End If

            ' If no single flag matched, x and y keep the previous vertex's values (0 on the first
            ' vertex), but the write-back below is skipped, so the result is discarded.
            If x = 0 Then x = 0.00001
            If y = 0 Then y = 0.00001

            If x > 0 And y > 0 Then
                angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                Length = Math.Sqrt(x ^ 2 + y ^ 2)
                ' Example for the Z case: relative (3,4) at 53.13 degrees with DeltaX -4500 gives
                ' ClickX 4500, which adds 90 degrees and ends at relative (-4,3).
                angle = angle + ClickX / sensy
                yy = Math.Sin((angle / 180) * Math.PI) * Length
                ' Unlike the grid routines, ox and oy come out absolute directly and overwrite the
                ' copies made in the axis setup.
                ox = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                oy = yy + _CenterY
                meshdirty = True
            End If

            If x < 0 And y > 0 Then
                angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                angle = 90 + (90 - angle)
                Length = Math.Sqrt(x ^ 2 + y ^ 2)
                angle = angle + ClickX / sensy
                yy = Math.Sin((angle / 180) * Math.PI) * Length
                ox = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                oy = yy + _CenterY
                meshdirty = True
            End If

            If x < 0 And y < 0 Then
                angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                angle = 180 + angle
                Length = Math.Sqrt(x ^ 2 + y ^ 2)
                angle = angle + ClickX / sensy
                yy = Math.Sin((angle / 180) * Math.PI) * Length
                ox = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                oy = yy + _CenterY
                meshdirty = True
            End If

            If x > 0 And y < 0 Then
                angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                angle = 270 + (90 - angle)
                Length = Math.Sqrt(x ^ 2 + y ^ 2)
                angle = angle + ClickX / sensy
                yy = Math.Sin((angle / 180) * Math.PI) * Length
                ox = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                oy = yy + _CenterY
                meshdirty = True
            End If

            If Xpressed = False And Ypressed = False And Zpressed = True Then
                ' Point3D is a structure, so the list element is replaced with a new value instead
                ' of having its fields set.
                CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(ox, oy, oz)
            End If

            If Xpressed = False And Ypressed = True And Zpressed = False Then
                ' Local (ox, oy) were X and Z here, so they go back to the first and third slots,
                ' with the unchanged Y (oz) in the middle.
                CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(ox, oz, oy)
            End If

            If Xpressed = True And Ypressed = False And Zpressed = False Then
                ' Local (ox, oy) were Y and Z, so the unchanged X (oz) goes first.
                CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(oz, ox, oy)
            End If

        Next

        ' These flags are raised after the loop regardless of which axis flag, if any, was set.
        doUpdateMorph = True

        changesmade = True
        exitwithsave = True
    End Sub

    ''' <summary>
    ''' Performs the same bounding-box pass as Edit_Start_Rotate_3D_Obj, but only over entries of
    ''' Out3dsSelectedVertices whose selected flag is set, using each entry's Vertex3dsID as the
    ''' index into Positions. With no such entries the stored centre is 0, 0, 0.
    ''' </summary>
    Private Sub Edit_Start_Rotate_3D_Mesh()
        Dim OutX, OutY, OutZ As Double
        Dim tOut As XYZVector

        _Top = 10000
        _Bottom = -10000
        _Left = 10000
        _Right = -10000
        _Back = 10000
        _Front = -10000

        _CenterX = 0
        _CenterY = 0
        _CenterZ = 0

        UpdateSelectedWireFrame = True

        ' An entry that is listed but not flagged selected is skipped; an ID listed twice counts
        ' twice in the bounds, which leaves them unchanged.
        For Each tOut In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices

            If tOut.selected Then
                OutX = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(tOut.Vertex3dsID).X
                OutY = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(tOut.Vertex3dsID).Y
                OutZ = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(tOut.Vertex3dsID).Z

                If OutX < _Left Then _Left = OutX
                If OutX > _Right Then _Right = OutX
                If OutY < _Top Then _Top = OutY
                If OutY > _Bottom Then _Bottom = OutY
                If OutZ < _Back Then _Back = OutZ
                If OutZ > _Front Then _Front = OutZ

            End If
        Next

        i_CenterX = _Left + (_Right - _Left) / 2
        i_CenterY = _Top + (_Bottom - _Top) / 2
        i_CenterZ = _Back + (_Front - _Back) / 2
        _RightRange = _Right - _CenterX
        _TopRange = _Top - _CenterY
        _BackRange = _Back - _CenterZ

    End Sub

    ''' <summary>
    ''' Rotates only the selected vertices on each drag, using the same axis choice, pivot copy,
    ''' ClickX/50 degree step and write-back as Edit_Rotate_3D_Obj; vertices not flagged in
    ''' Out3dsSelectedVertices keep their positions. An ID listed twice with selected set is read
    ''' again after its first write and turned a second time, so it moves by twice the angle in one
    ''' call.
    ''' </summary>
    Private Sub Edit_Rotate_3D_Mesh(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim x, y, ox, oy, oz, angle As Double
        Dim Length As Double
        Dim yy, sensy As Double
        Dim i As Integer
        Dim tx, ty, tz, ClickX As Double
        Dim tOut As XYZVector

        For Each tOut In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices

            If tOut.selected Then

                ' i is the vertex's index in Positions, not the entry's place in the selection
                ' list.
                i = tOut.Vertex3dsID


                tx = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
                ty = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
                tz = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z

                sensy = 50


                ' The axis setup mirrors Edit_Rotate_3D_Obj: Z turns X-Y, Y turns X-Z, and X turns
                ' Y-Z using DeltaY.
                If Xpressed = False And Ypressed = False And Zpressed = True Then
                    _CenterX = i_CenterX
                    _CenterY = i_CenterY
                    x = tx - _CenterX
                    y = ty - _CenterY
                    ox = tx
                    oy = ty
                    oz = tz
                    ClickX = -DeltaX
                End If

                If Xpressed = False And Ypressed = True And Zpressed = False Then
                    _CenterX = i_CenterX
                    _CenterY = i_CenterZ
                    x = tx - _CenterX
                    y = tz - _CenterY
                    ox = tx
                    oy = tz
                    oz = ty
                    ClickX = -DeltaX
                End If

                If Xpressed = True And Ypressed = False And Zpressed = False Then
                    _CenterX = i_CenterY
                    _CenterY = i_CenterZ
                    x = ty - _CenterX
                    y = tz - _CenterY
                    ox = ty
                    oy = tz
                    oz = tx
                    ClickX = DeltaY
                End If

                If x = 0 Then x = 0.00001
                If y = 0 Then y = 0.00001

                If x > 0 And y > 0 Then
                    angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                    Length = Math.Sqrt(x ^ 2 + y ^ 2)
                    angle = angle + ClickX / sensy
                    yy = Math.Sin((angle / 180) * Math.PI) * Length
                    ox = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                    oy = yy + _CenterY
                    meshdirty = True
                End If

                If x < 0 And y > 0 Then
                    angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                    angle = 90 + (90 - angle)
                    Length = Math.Sqrt(x ^ 2 + y ^ 2)
                    angle = angle + ClickX / sensy
                    yy = Math.Sin((angle / 180) * Math.PI) * Length
                    ox = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                    oy = yy + _CenterY
                    meshdirty = True
                End If

                If x < 0 And y < 0 Then
                    angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                    angle = 180 + angle
                    Length = Math.Sqrt(x ^ 2 + y ^ 2)
                    angle = angle + ClickX / sensy
                    yy = Math.Sin((angle / 180) * Math.PI) * Length
                    ox = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                    oy = yy + _CenterY
                    meshdirty = True
                End If

                If x > 0 And y < 0 Then
                    angle = Math.Atan(Math.Abs(y) / Math.Abs(x)) * 180 / Math.PI
                    angle = 270 + (90 - angle)
                    Length = Math.Sqrt(x ^ 2 + y ^ 2)
                    angle = angle + ClickX / sensy
                    yy = Math.Sin((angle / 180) * Math.PI) * Length
                    ox = Math.Cos((angle / 180) * Math.PI) * Length + _CenterX
                    oy = yy + _CenterY
                    meshdirty = True
                End If

                ' The write-back reorders local (ox, oy) and the carried oz into X, Y, Z, as in
                ' the Obj routine.
                If Xpressed = False And Ypressed = False And Zpressed = True Then
                    CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(ox, oy, oz)
                End If

                If Xpressed = False And Ypressed = True And Zpressed = False Then
                    CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(ox, oz, oy)
                End If

                If Xpressed = True And Ypressed = False And Zpressed = False Then
                    CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(oz, ox, oy)
                End If

            End If
        Next

        doUpdateMorph = True

        changesmade = True
        exitwithsave = True

    End Sub

    ''' <summary>
    ''' Maps a label to the VerticalSelectionMode used by AltVert by comparing the whole string; any
    ''' other string leaves the current mode unchanged.
    ''' </summary>
    Public Sub SetVerticalSelectionMode(ByVal Mode As String)
        Select Case Mode
            Case "All"
                ' "All" maps to None, meaning no rows are skipped.
                SkipVerticalSelctionMode = VerticalSelectionMode.None
            Case "Skip Top"
                SkipVerticalSelctionMode = VerticalSelectionMode.SkipTop
            Case "Skip Bottom"
                SkipVerticalSelctionMode = VerticalSelectionMode.SkipBottom
            Case "Skip Both"
                SkipVerticalSelctionMode = VerticalSelectionMode.SkipBoth

        End Select
    End Sub

    ''' <summary>
    ''' Extends the selection to whole columns: for each first index i that holds a selected point,
    ''' points along the second index are selected within the range set by SetVerticalSelectionMode.
    ''' It works on InP in FFD mode and on OutP otherwise. Selections are only added and never
    ''' cleared, so a seed point in a skipped row stays selected.
    ''' </summary>
    Public Sub AltVert()
        If dmode = drawmode.ffd Then
            For i = 0 To NX
                For j = 0 To NY
                    If InP(i, j).selected Then
                        ' Points selected by this pass are met again later in the j loop and apply
                        ' the same column again, which changes nothing.
                        Select Case SkipVerticalSelctionMode
                            Case VerticalSelectionMode.None
                                ' None covers 0 to NY.
                                For k = 0 To NY
                                    InP(i, k).selected = True
                                    If isConnected Then UpdateInPSelection(i, k, True)
                                Next
                            Case VerticalSelectionMode.SkipBoth
                                ' SkipBoth leaves out index 0 and index NY; with NY 4 it selects
                                ' 1, 2 and 3.
                                For k = 1 To NY - 1
                                    InP(i, k).selected = True
                                    If isConnected Then UpdateInPSelection(i, k, True)
                                Next
                            Case VerticalSelectionMode.SkipBottom
                                ' SkipBottom leaves out index NY only.
                                For k = 0 To NY - 1
                                    InP(i, k).selected = True
                                    If isConnected Then UpdateInPSelection(i, k, True)
                                Next
                            Case VerticalSelectionMode.SkipTop
                                ' SkipTop leaves out index 0 only.
                                For k = 1 To NY
                                    InP(i, k).selected = True
                                    If isConnected Then UpdateInPSelection(i, k, True)
                                Next
                        End Select
                    End If
                Next
            Next

        Else

            ' Same column fill on the OutP grid, bounded by ResolutionY instead of NY.
            For i = 0 To ResolutionX
                For j = 0 To ResolutionY
                    If OutP(i, j).selected Then
                        Select Case SkipVerticalSelctionMode
                            Case VerticalSelectionMode.None
                                For k = 0 To ResolutionY
                                    OutP(i, k).selected = True
                                    If isConnected Then UpdateOutPSelection(i, k, True)
                                Next
                            Case VerticalSelectionMode.SkipBoth
                                For k = 1 To ResolutionY - 1
                                    OutP(i, k).selected = True
                                    If isConnected Then UpdateOutPSelection(i, k, True)
                                Next
                            Case VerticalSelectionMode.SkipBottom
                                For k = 0 To ResolutionY - 1
                                    OutP(i, k).selected = True
                                    If isConnected Then UpdateOutPSelection(i, k, True)
                                Next
                            Case VerticalSelectionMode.SkipTop
                                For k = 1 To ResolutionY
                                    OutP(i, k).selected = True
                                    If isConnected Then UpdateOutPSelection(i, k, True)
                                Next
                        End Select
                    End If
                Next
            Next

        End If
    End Sub


    ''' <summary>
    ''' Selects the full row (every first index at the same second index) of the first selected
    ''' point met while scanning i in the outer loop and j in the inner loop, then returns. Only one
    ''' row is filled per call and no skip mode applies. Example: with (2,1) and (0,3) selected,
    ''' (0,3) is reached first at i = 0, so row 3 is filled.
    ''' </summary>
    Public Sub AltHor()

        If dmode = drawmode.ffd Then
            For i = 0 To NX
                For j = 0 To NY
                    If InP(i, j).selected Then
                        For k = 0 To NX
                            InP(k, j).selected = True
                            If isConnected Then UpdateInPSelection(k, j, True)
                        Next
                        ' Returning at the first hit is what limits the fill to one row.
                        Exit Sub
                    End If
                Next
            Next
        Else
            ' OutP version with the same first-hit rule.
            For i = 0 To ResolutionX
                For j = 0 To ResolutionY
                    If OutP(i, j).selected Then
                        For k = 0 To ResolutionX
                            OutP(k, j).selected = True
                            If isConnected Then UpdateOutPSelection(k, j, True)
                        Next
                        Exit Sub
                    End If
                Next
            Next
        End If

    End Sub


    ''' <summary>
    ''' Grows the selection by one step toward index 0 along the second index: each selected point
    ''' also selects its neighbour at j - 1, clamped to 0. Because j runs upward, a neighbour
    ''' selected here has already been passed, so one call grows each run by exactly one row instead
    ''' of spreading to the edge.
    ''' </summary>
    Public Sub ControlUp()
        Dim lp As Integer = 0

        If dmode = drawmode.ffd Then
            For i = 0 To NX
                For j = 0 To NY
                    If InP(i, j).selected Then
                        lp = j - 1
                        If lp > NY Then lp = NY
                        ' Row 0 maps to itself, so points already at the edge add nothing.
                        If lp < 0 Then lp = 0
                        InP(i, lp).selected = True
                        If isConnected Then UpdateInPSelection(i, lp, True)
                    End If
                Next
            Next
            ' meshdirty is set even when nothing was selected.
            meshdirty = True
        Else
            For i = 0 To ResolutionX
                For j = 0 To ResolutionY
                    If OutP(i, j).selected Then
                        lp = j - 1
                        If lp > ResolutionY Then lp = ResolutionY
                        If lp < 0 Then lp = 0
                        OutP(i, lp).selected = True
                        If isConnected Then UpdateOutPSelection(i, lp, True)
                    End If
                Next
            Next
            meshdirty = True
        End If

    End Sub

    ''' <summary>
    ''' Grows the selection by one step toward the highest second index, clamped to NY or
    ''' ResolutionY. The scan runs from the top index down (NY - j), so a newly selected neighbour
    ''' at the higher index has already been passed and growth is one row per call.
    ''' </summary>
    Public Sub ControlDown()
        Dim lp As Integer = 0
        If dmode = drawmode.ffd Then
            For i = 0 To NX
                For j = 0 To NY
                    If InP(i, NY - j).selected Then
                        lp = NY - j + 1
                        If lp > NY Then lp = NY
                        If lp < 0 Then lp = 0
                        InP(i, lp).selected = True
                        If isConnected Then UpdateInPSelection(i, lp, True)
                        ' After a hit the loop also skips the next lower row. That row's upward
                        ' neighbour is the row just hit, which is already selected, so the skip
                        ' loses nothing. Clamping j to NY lets Next end the loop when the hit was
                        ' at index 0.
                        j = j + 1
                        If j > NY Then j = NY
                    End If
                Next
            Next
            meshdirty = True
        Else
            For i = 0 To ResolutionX
                For j = 0 To ResolutionY
                    If OutP(i, ResolutionY - j).selected Then
                        ' Same reversed scan and skip on the OutP grid.
                        lp = ResolutionY - j + 1
                        If lp > ResolutionY Then lp = ResolutionY
                        If lp < 0 Then lp = 0
                        OutP(i, lp).selected = True
                        If isConnected Then UpdateOutPSelection(i, lp, True)
                        j = j + 1
                        If j > ResolutionY Then j = ResolutionY
                    End If
                Next
            Next
            meshdirty = True
        End If
    End Sub

    ''' <summary>
    ''' Grows the selection by one step toward first index 0: each selected point also selects its
    ''' neighbour at i - 1, clamped to 0. With i ascending, new selections fall behind the scan, so
    ''' the selection widens by one step per call.
    ''' </summary>
    Public Sub ControlLeft()
        Dim lp As Integer = 0
        If dmode = drawmode.ffd Then
            For i = 0 To NX
                For j = 0 To NY
                    If InP(i, j).selected Then
                        lp = i - 1
                        If lp > NX Then lp = NX
                        If lp < 0 Then lp = 0
                        InP(lp, j).selected = True
                        If isConnected Then UpdateInPSelection(lp, j, True)
                    End If
                Next
            Next
            meshdirty = True
        Else
            For i = 0 To ResolutionX
                For j = 0 To ResolutionY
                    If OutP(i, j).selected Then
                        lp = i - 1
                        If lp > ResolutionX Then lp = ResolutionX
                        If lp < 0 Then lp = 0
                        OutP(lp, j).selected = True
                        If isConnected Then UpdateOutPSelection(lp, j, True)
                    End If
                Next
            Next
            meshdirty = True
        End If
    End Sub

End Class
