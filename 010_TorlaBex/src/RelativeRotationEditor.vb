' Turns points of the current mesh in the TorlaBex form by an angle typed into numeric boxes,
' about the midpoint of the points' axis-aligned bounding box. Apply runs when Button1 is pressed
' and picks a branch from two things: whether CurrentMeshName contains "Mesh" or "3d", and the
' value of TorlaBex.dmode. Each branch first scans its points for min and max values, then rotates
' each point in one plane with the same quadrant-angle method, and finally raises TorlaBex's dirty
' and save flags. The three axis check boxes behave like radio buttons and decide the rotation
' plane and which numeric box supplies the angle; the ffd and 2D mesh branches always rotate in
' the X-Y plane using numZ.
Imports System.Math
''' <summary>
''' Always-on-top tool window that turns the editor's current points by a typed angle about the
''' centre of their bounding box. It reads and writes the shared state in TorlaBex directly.
''' </summary>
Public Class RelativeRotationEditor

    ''' <summary>
    ''' Each press rotates the points as they are now, so pressing twice with 10 in the box turns
    ''' them 20 degrees in total.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Apply()
    End Sub

    ''' <summary>
    ''' Only closes the window; rotations already written into TorlaBex stay in place.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' The five mode blocks are separate If statements, not ElseIf, and they share the min/max and
    ''' centre variables declared below. Every block converts each offset from the centre to a polar
    ''' angle in degrees, adds the typed angle, and converts back to Cartesian with sine and cosine
    ''' times the radius.
    ''' </summary>
    Private Sub Apply()

        Dim aspect As Double
        aspect = 16

        Dim aspectd As Double
        aspectd = TorlaBex.WarpHeight / TorlaBex.WarpWidth

        Dim minY, maxY As Double
        Dim minX, maxX As Double
        Dim minZ, maxZ As Double

        ' Sentinel bounds start inverted, so the first point scanned replaces them. If no point is
        ' scanned, for example when nothing is selected, they stay as set: Cx = 10000 + (-20000 /
        ' 2) = 0, and likewise Cy = 0.
        minY = 10000
        maxY = -10000
        minX = 10000
        maxX = -10000
        minZ = 10000
        maxZ = -10000

        Dim Cx, Cy As Double

        ' Object mode for 2D meshes covers every InP grid point from 0 to NX and 0 to NY
        ' inclusive, so it touches (NX+1)*(NY+1) points whether or not they are selected.
        If TorlaBex.CurrentMeshName.Contains("Mesh") = True And TorlaBex.dmode = TorlaBex.drawmode.obj Then


            For i = 0 To TorlaBex.NX
                For j = 0 To TorlaBex.NY

                    If TorlaBex.InP(i, j).x < minX Then minX = TorlaBex.InP(i, j).x
                    If TorlaBex.InP(i, j).x > maxX Then maxX = TorlaBex.InP(i, j).x
                    If TorlaBex.InP(i, j).y < minY Then minY = TorlaBex.InP(i, j).y
                    If TorlaBex.InP(i, j).y > maxY Then maxY = TorlaBex.InP(i, j).y
                    If TorlaBex.InP(i, j).z < minZ Then minZ = TorlaBex.InP(i, j).z
                    If TorlaBex.InP(i, j).z > maxZ Then maxZ = TorlaBex.InP(i, j).z
                Next
            Next


            ' The centre is the middle of the box, not the average of the points. X values of 0, 1
            ' and 10 give Cx = 0 + 10/2 = 5.
            Cx = minX + ((maxX - minX) / 2)
            Cy = minY + ((maxY - minY) / 2)

            ' Centroid2x and Centroid2y hold the X and Y midpoints, and Centroid3y holds the Z
            ' midpoint; the axis blocks below pair these up to choose the rotation plane.
            Dim Centroid2x As Double = minX + ((maxX - minX) / 2)
            Dim Centroid2y As Double = minY + ((maxY - minY) / 2)
            Dim Centroid3y As Double = minZ + ((maxZ - minZ) / 2)

            For i = 0 To TorlaBex.NX
                For j = 0 To TorlaBex.NY

                    Dim tacd As Double


                    Dim dx, dy As Double
                    Dim opx, opy, opz As Double

                    ' These X-Y offsets are overwritten by whichever axis block below is checked;
                    ' they only survive when no axis box is checked.
                    dx = TorlaBex.InP(i, j).x - Cx
                    dy = TorlaBex.InP(i, j).y - Cy

                    Dim fx, fy, fz As Double
                    fx = TorlaBex.InP(i, j).x
                    fy = TorlaBex.InP(i, j).y
                    fz = TorlaBex.InP(i, j).z

                    ' Z axis: rotation happens in the X-Y plane, and opz carries the untouched Z
                    ' value through to the write-back.
                    If cbxZ.Checked = True Then

                        Cx = Centroid2x
                        Cy = Centroid2y

                        dx = fx - Cx
                        dy = fy - Cy

                        opx = fx
                        opy = fy
                        opz = fz
                        tacd = numZ.Value


                    End If


                    ' Y axis: the plane is X-Z, so opy temporarily holds Z and opz holds the
                    ' unchanged Y. The angle is negated here, unlike the Z and X cases.
                    If cbxY.Checked = True Then

                        Cx = Centroid2x
                        Cy = Centroid3y

                        dx = fx - Cx
                        dy = fz - Cy

                        opx = fx
                        opy = fz
                        opz = fy
                        tacd = -numY.Value

                    End If

                    ' X axis: the plane is Y-Z, so opx holds Y, opy holds Z and opz holds the
                    ' unchanged X. The centre uses the Y and Z midpoints.
                    If cbxX.Checked = True Then

                        Cx = Centroid2y
                        Cy = Centroid3y

                        dx = fy - Cx
                        dy = fz - Cy

                        opx = fy
                        opy = fz
                        opz = fx
                        tacd = numX.Value

                    End If


                    ' The quadrant tests below all use strict signs, so an offset of exactly zero
                    ' would match none of them and the point would keep its old position. Nudging
                    ' it to 0.00001 puts it in a quadrant. A point exactly at the centre becomes
                    ' (0.00001, 0.00001), which has a radius of about 1.4e-5, so it stays
                    ' essentially at the centre.
                    If dx = 0 Then dx = 0.00001
                    If dy = 0 Then dy = 0.00001

                    If dx = 0 Then dx = 0.00001
                    If dy = 0 Then dy = 0.00001




                    Dim theta As Double
                    Dim chypo1 As Double

                    Dim dfx As Double
                    Dim dfy As Double

                    ' The first quadrant uses the arctangent directly. For dx=3 and dy=4, theta =
                    ' 53.13 degrees and the radius is 5. Adding 90 gives 143.13 degrees, so dfx =
                    ' 5*cos = -4 and dfy = 5*sin = 3, and the offset (3,4) becomes (-4,3), a
                    ' quarter turn counter-clockwise.
                    If dx > 0 And dy > 0 Then

                        theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI

                        chypo1 = Sqrt(dx ^ 2 + dy ^ 2)

                        theta = theta + tacd

                        dfy = (Sin((theta / 180) * PI) * chypo1)
                        dfx = (Cos((theta / 180) * PI) * chypo1)

                        opx = dfx + Cx
                        opy = dfy + Cy

                    End If


                    ' The second quadrant maps the reference angle to 180 minus it. For dx=-3 and
                    ' dy=4, Atan(4/3) = 53.13, which gives 126.87 degrees. Adding 90 gives 216.87
                    ' degrees, so the offset becomes (-4,-3).
                    If dx < 0 And dy > 0 Then
                        theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                        theta = 90 + (90 - theta)
                        chypo1 = Sqrt(dx ^ 2 + dy ^ 2)
                        theta = theta + tacd

                        dfy = (Sin((theta / 180) * PI) * chypo1)
                        dfx = (Cos((theta / 180) * PI) * chypo1)

                        opx = dfx + Cx
                        opy = dfy + Cy

                    End If

                    ' The third quadrant adds 180 to the reference angle. For dx=-3 and dy=-4 this
                    ' gives 233.13 degrees.
                    If dx < 0 And dy < 0 Then
                        theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                        theta = 180 + theta
                        chypo1 = Sqrt(dx ^ 2 + dy ^ 2)
                        theta = theta + tacd

                        dfy = (Sin((theta / 180) * PI) * chypo1)
                        dfx = (Cos((theta / 180) * PI) * chypo1)

                        opx = dfx + Cx
                        opy = dfy + Cy

                    End If

                    ' The fourth quadrant gives 360 minus the reference angle. For dx=3 and dy=-4
                    ' this gives 306.87 degrees. A final angle outside 0-360 needs no wrapping
                    ' because Sin and Cos are periodic.
                    If dx > 0 And dy < 0 Then

                        theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI

                        theta = 270 + (90 - theta)
                        chypo1 = Sqrt(dx ^ 2 + dy ^ 2)
                        theta = theta + tacd

                        dfy = (Sin((theta / 180) * PI) * chypo1)
                        dfx = (Cos((theta / 180) * PI) * chypo1)

                        opx = dfx + Cx
                        opy = dfy + Cy

                    End If

                    ' The write-back undoes the coordinate shuffle for the checked axis. If no
                    ' axis box is checked, none of the three blocks writes, and the point is left
                    ' as it was.
                    If cbxZ.Checked = True Then

                        TorlaBex.InP(i, j).x = opx
                        TorlaBex.InP(i, j).y = opy
                        TorlaBex.InP(i, j).z = opz

                    End If

                    ' For the Y axis, opz (the old Y) goes back into Y, and the rotated pair goes
                    ' into X and Z.
                    If cbxY.Checked = True Then
                        TorlaBex.InP(i, j).x = opx
                        TorlaBex.InP(i, j).y = opz
                        TorlaBex.InP(i, j).z = opy
                    End If

                    ' For the X axis, opz (the old X) goes back into X, and the rotated pair goes
                    ' into Y and Z.
                    If cbxX.Checked = True Then
                        TorlaBex.InP(i, j).x = opz
                        TorlaBex.InP(i, j).y = opx
                        TorlaBex.InP(i, j).z = opy
                    End If


                Next
            Next

            ' The flags are raised once after the whole grid has been rewritten, and Invalidate
            ' asks the TorlaBex form to repaint.
            TorlaBex.meshdirty = True
            TorlaBex.doUpdateMorph = True
            TorlaBex.Invalidate()
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
        End If


        ' The ffd branch turns only InP points whose selected flag is set. It works only on X and
        ' Y, always takes the angle from numZ, ignores the axis check boxes, and leaves Z
        ' untouched.
        If TorlaBex.CurrentMeshName.Contains("Mesh") = True And TorlaBex.dmode = TorlaBex.drawmode.ffd Then


            For i = 0 To TorlaBex.NX
                For j = 0 To TorlaBex.NY
                    If TorlaBex.InP(i, j).selected = True Then

                        If TorlaBex.InP(i, j).x < minX Then minX = TorlaBex.InP(i, j).x
                        If TorlaBex.InP(i, j).x > maxX Then maxX = TorlaBex.InP(i, j).x
                        If TorlaBex.InP(i, j).y < minY Then minY = TorlaBex.InP(i, j).y
                        If TorlaBex.InP(i, j).y > maxY Then maxY = TorlaBex.InP(i, j).y
                    End If
                Next
            Next

            ' dx and dy are declared outside the loop, but each selected point sets them again
            ' before they are used.
            Dim dx, dy As Double

            ' The bounding box here covers only the selected points, so the selection turns about
            ' its own middle. A single selected point has zero offset, is nudged, and stays where
            ' it is.
            Cx = minX + ((maxX - minX) / 2)
            Cy = minY + ((maxY - minY) / 2)

            For i = 0 To TorlaBex.NX
                For j = 0 To TorlaBex.NY
                    If TorlaBex.InP(i, j).selected = True Then

                        Dim theta As Double
                        Dim chypo As Double
                        Dim dfx As Double
                        Dim dfy As Double

                        ' These are offsets from the centre of the selection, not from the origin.
                        dx = TorlaBex.InP(i, j).x - Cx
                        dy = TorlaBex.InP(i, j).y - Cy


                        ' This is the same zero nudge as in the object branch, so that points
                        ' lying on the centre lines still fall into a quadrant.
                        If dx = 0 Then dx = 0.00001
                        If dy = 0 Then dy = 0.00001

                        '***************************************************************
                        'main select
                        '***************************************************************

                        If dx > 0 And dy > 0 Then

                            theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                            chypo = Sqrt(dx ^ 2 + dy ^ 2)
                            ' The numeric value is converted with CDec and then added to a Double
                            ' angle. Positive values turn the points counter-clockwise in the X-Y
                            ' plane.
                            theta = theta + CDec(numZ.Value)
                            dfy = (Sin((theta / 180) * PI) * chypo)
                            dfx = (Cos((theta / 180) * PI) * chypo)

                            ' Coordinates are written straight back into InP. Because each point's
                            ' new value depends only on its own old value and the fixed centre,
                            ' updating in place does not affect the others.
                            TorlaBex.InP(i, j).x = dfx + Cx
                            TorlaBex.InP(i, j).y = dfy + Cy



                        End If
                        If dx < 0 And dy > 0 Then
                            theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                            theta = 90 + (90 - theta)
                            chypo = Sqrt(dx ^ 2 + dy ^ 2)
                            theta = theta + CDec(numZ.Value)
                            dfy = (Sin((theta / 180) * PI) * chypo)
                            dfx = (Cos((theta / 180) * PI) * chypo)

                            TorlaBex.InP(i, j).x = dfx + Cx
                            TorlaBex.InP(i, j).y = dfy + Cy

                        End If
                        If dx < 0 And dy < 0 Then
                            theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                            theta = 180 + theta
                            chypo = Sqrt(dx ^ 2 + dy ^ 2)
                            theta = theta + CDec(numZ.Value)
                            dfy = (Sin((theta / 180) * PI) * chypo)
                            dfx = (Cos((theta / 180) * PI) * chypo)


                            TorlaBex.InP(i, j).x = dfx + Cx
                            TorlaBex.InP(i, j).y = dfy + Cy


                        End If
                        If dx > 0 And dy < 0 Then
                            theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                            theta = 270 + (90 - theta)
                            chypo = Sqrt(dx ^ 2 + dy ^ 2)
                            theta = theta + CDec(numZ.Value)
                            dfy = (Sin((theta / 180) * PI) * chypo)
                            dfx = (Cos((theta / 180) * PI) * chypo)

                            TorlaBex.InP(i, j).x = dfx + Cx
                            TorlaBex.InP(i, j).y = dfy + Cy
                        End If


                    End If
                Next
            Next

            TorlaBex.meshdirty = True
            TorlaBex.doUpdateMorph = True
            TorlaBex.Invalidate()
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
        End If

        ' The 2D mesh branch works on the OutP grid from 0 to ResolutionX and 0 to ResolutionY. A
        ' point's displayed position is its base x,y plus its xoffset,yoffset, and only selected
        ' points are used.
        If TorlaBex.CurrentMeshName.Contains("Mesh") = True And TorlaBex.dmode = TorlaBex.drawmode.mesh Then


            For i = 0 To TorlaBex.ResolutionX
                For j = 0 To TorlaBex.ResolutionY
                    If TorlaBex.OutP(i, j).selected = True Then


                        Dim nx As Double
                        Dim ny As Double

                        nx = TorlaBex.OutP(i, j).x + TorlaBex.OutP(i, j).xoffset
                        ny = TorlaBex.OutP(i, j).y + TorlaBex.OutP(i, j).yoffset


                        If nx < minX Then minX = nx
                        If nx > maxX Then maxX = nx
                        If ny < minY Then minY = ny
                        If ny > maxY Then maxY = ny


                    End If
                Next
            Next

            ' The centre is the middle of the displaced positions, the base plus offset, of the
            ' selected points.
            Cx = minX + ((maxX - minX) / 2)
            Cy = minY + ((maxY - minY) / 2)

            For i = 0 To TorlaBex.ResolutionX
                For j = 0 To TorlaBex.ResolutionY
                    If TorlaBex.OutP(i, j).selected = True Then

                        Dim fx As Double
                        Dim fy As Double

                        Dim ox As Double
                        Dim oy As Double

                        fx = TorlaBex.OutP(i, j).x
                        ox = TorlaBex.OutP(i, j).xoffset

                        fy = TorlaBex.OutP(i, j).y
                        oy = TorlaBex.OutP(i, j).yoffset

                        Dim theta As Double
                        Dim chypo As Double
                        Dim dfx As Double
                        Dim dfy As Double

                        Dim dx As Double
                        Dim dy As Double

                        ' The rotation is measured from the displaced position, so any earlier
                        ' offset is rotated along with the point.
                        dx = fx + ox - Cx
                        dy = fy + oy - Cy

                        If dx = 0 Then dx = 0.00001
                        If dy = 0 Then dy = 0.00001

                        '***************************************************************
                        'main select
                        '***************************************************************

                        If dx > 0 And dy > 0 Then

                            theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                            chypo = Sqrt(dx ^ 2 + dy ^ 2)
                            theta = theta + CDec(numZ.Value)
                            dfy = (Sin((theta / 180) * PI) * chypo)
                            dfx = (Cos((theta / 180) * PI) * chypo)


                            ' Only the offsets are rewritten; base x and y stay fixed. For
                            ' example, with base (10,0), offset (2,0) and centre (10,0), the
                            ' offset is about (2,0.00001) after the nudge. A 90-degree turn moves
                            ' it to about (0,2), giving xoffset = 0+10-10 = 0 and yoffset = 2.
                            TorlaBex.OutP(i, j).xoffset = dfx + Cx - fx
                            TorlaBex.OutP(i, j).yoffset = dfy + Cy - fy


                        End If

                        If dx < 0 And dy > 0 Then

                            theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                            theta = 90 + (90 - theta)
                            chypo = Sqrt(dx ^ 2 + dy ^ 2)
                            theta = theta + CDec(numZ.Value)
                            dfy = (Sin((theta / 180) * PI) * chypo)
                            dfx = (Cos((theta / 180) * PI) * chypo)

                            TorlaBex.OutP(i, j).xoffset = dfx + Cx - fx
                            TorlaBex.OutP(i, j).yoffset = dfy + Cy - fy

                        End If
                        If dx < 0 And dy < 0 Then
                            theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                            theta = 180 + theta
                            chypo = Sqrt(dx ^ 2 + dy ^ 2)
                            theta = theta + CDec(numZ.Value)
                            dfy = (Sin((theta / 180) * PI) * chypo)
                            dfx = (Cos((theta / 180) * PI) * chypo)


                            TorlaBex.OutP(i, j).xoffset = dfx + Cx - fx
                            TorlaBex.OutP(i, j).yoffset = dfy + Cy - fy


                        End If
                        If dx > 0 And dy < 0 Then
                            theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                            theta = 270 + (90 - theta)
                            chypo = Sqrt(dx ^ 2 + dy ^ 2)
                            theta = theta + CDec(numZ.Value)
                            dfy = (Sin((theta / 180) * PI) * chypo)
                            dfx = (Cos((theta / 180) * PI) * chypo)

                            TorlaBex.OutP(i, j).xoffset = dfx + Cx - fx
                            TorlaBex.OutP(i, j).yoffset = dfy + Cy - fy
                        End If

                    End If
                Next
            Next

            ' Unlike the object and ffd branches, this one sets the flags without calling
            ' Invalidate.
            TorlaBex.meshdirty = True
            TorlaBex.doUpdateMorph = True

            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
        End If

        '3D object modes

        If TorlaBex.CurrentMeshName.Contains("3d") = True And TorlaBex.dmode = TorlaBex.drawmode.obj Then


            ' Object mode for 3D meshes walks every position of the MeshItem stored in MeshCol
            ' under the current name, regardless of selection. The item is looked up and cast
            ' again on each access.
            For i = 0 To CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

                Dim tx As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
                Dim ty As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
                Dim tz As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z

                If tx < minX Then minX = tx
                If tx > maxX Then maxX = tx
                If ty < minY Then minY = ty
                If ty > maxY Then maxY = ty
                If tz < minZ Then minZ = tz
                If tz > maxZ Then maxZ = tz

            Next

            ' Centroid3x, Centroid3y and Centroid3z are the X, Y and Z midpoints of the whole 3D
            ' box.
            Dim Centroid3x As Double = minX + ((maxX - minX) / 2)
            Dim Centroid3y As Double = minY + ((maxY - minY) / 2)
            Dim Centroid3z As Double = minZ + ((maxZ - minZ) / 2)

            For i = 0 To CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

                Dim fx As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
                Dim fy As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
                Dim fz As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z

                Dim dx As Double
                Dim dy As Double
                Dim opx As Double
                Dim opy As Double
                Dim opr As Double
                Dim zang As Double

                ' With aspectadjust fixed at 1, dividing by it leaves the angle unchanged.
                Dim aspectadjust As Double
                aspectadjust = 1

                ' Z axis: rotation happens in the X-Y plane, and opr carries the Z value, which is
                ' not rotated. In this 3D branch the Z angle is negated, whereas the 2D object
                ' branch uses it as typed.
                If cbxZ.Checked = True Then

                    Cx = Centroid3x
                    Cy = Centroid3y

                    dx = fx - Cx
                    dy = fy - Cy

                    opx = fx
                    opy = fy
                    opr = fz
                    zang = -numZ.Value

                End If

                ' Y axis: the plane is X-Z, opr keeps Y, and the angle is negated.
                If cbxY.Checked = True Then

                    Cx = Centroid3x
                    Cy = Centroid3z

                    dx = fx - Cx
                    dy = fz - Cy

                    opx = fx
                    opy = fz
                    opr = fy
                    zang = -numY.Value

                End If

                ' X axis: the plane is Y-Z, opr keeps X, and the angle is used as typed.
                If cbxX.Checked = True Then


                    Cx = Centroid3y
                    Cy = Centroid3z

                    dx = fy - Cx
                    dy = fz - Cy

                    opx = fy
                    opy = fz
                    opr = fx
                    zang = numX.Value


                End If

                ' Nudging a zero offset keeps every vertex inside one of the four strict-sign
                ' quadrant tests below.
                If dx = 0 Then dx = 0.00001
                If dy = 0 Then dy = 0.00001

                Dim theta As Double
                Dim chypo1 As Double

                Dim dfx As Double
                Dim dfy As Double

                If dx > 0 And dy > 0 Then
                    theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                    chypo1 = Sqrt(dx ^ 2 + dy ^ 2)

                    ' The quadrant mapping and the sine/cosine reconstruction match the 2D
                    ' branches; only the source of the angle (zang) differs.
                    theta = theta + (zang / aspectadjust)
                    dfy = (Sin((theta / 180) * PI) * chypo1)
                    dfx = (Cos((theta / 180) * PI) * chypo1)
                    opx = dfx + Cx
                    opy = dfy + Cy

                End If
                If dx < 0 And dy > 0 Then
                    theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                    theta = 90 + (90 - theta)
                    chypo1 = Sqrt(dx ^ 2 + dy ^ 2)

                    theta = theta + (zang / aspectadjust)

                    dfy = (Sin((theta / 180) * PI) * chypo1)
                    dfx = (Cos((theta / 180) * PI) * chypo1)
                    opx = dfx + Cx
                    opy = dfy + Cy

                End If
                If dx < 0 And dy < 0 Then
                    theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                    theta = 180 + theta
                    chypo1 = Sqrt(dx ^ 2 + dy ^ 2)

                    theta = theta + (zang / aspectadjust)

                    dfy = (Sin((theta / 180) * PI) * chypo1)
                    dfx = (Cos((theta / 180) * PI) * chypo1)
                    opx = dfx + Cx
                    opy = dfy + Cy

                End If
                If dx > 0 And dy < 0 Then
                    theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                    theta = 270 + (90 - theta)
                    chypo1 = Sqrt(dx ^ 2 + dy ^ 2)

                    theta = theta + (zang / aspectadjust)

                    dfy = (Sin((theta / 180) * PI) * chypo1)
                    dfx = (Cos((theta / 180) * PI) * chypo1)
                    opx = dfx + Cx
                    opy = dfy + Cy

                End If

                ' Point3D is a value type, so a changed point has to be stored as a whole new
                ' Point3D. The unrotated axis value opr goes back into its own slot: Z for the Z
                ' axis, Y for the Y axis, X for the X axis.
                If cbxZ.Checked = True Then
                    CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(opx, opy, opr)

                End If

                If cbxY.Checked = True Then
                    CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(opx, opr, opy)
                End If

                If cbxX.Checked = True Then
                    CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(opr, opx, opy)
                End If


            Next
            ' No Invalidate is called here; the flags mark the mesh as changed and needing a morph
            ' update and a save.
            TorlaBex.doUpdateMorph = True
            TorlaBex.meshdirty = True
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
        End If

        '3D MESH vertex selecttion

        If TorlaBex.CurrentMeshName.Contains("3d") = True And TorlaBex.dmode = TorlaBex.drawmode.mesh Then

            ' In the 3D mesh branch, only entries in Out3dsSelectedVertices whose selected flag is
            ' set count toward the box. Vertex3dsID is the index into the geometry's Positions.
            For Each xyz1 As TorlaBex.XYZVector In CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsSelectedVertices

                If xyz1.selected = True Then
                    ' Coordinates are read from the geometry through the stored index, not from
                    ' the XYZVector itself, so the box reflects the current positions.
                    Dim fx As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(xyz1.Vertex3dsID).X
                    Dim fy As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(xyz1.Vertex3dsID).Y
                    Dim fz As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(xyz1.Vertex3dsID).Z

                    If fx < minX Then minX = fx
                    If fx > maxX Then maxX = fx
                    If fy < minY Then minY = fy
                    If fy > maxY Then maxY = fy
                    If fz < minZ Then minZ = fz
                    If fz > maxZ Then maxZ = fz

                End If


            Next

            ' These midpoints cover only the selected vertices, so the selection turns about its
            ' own box centre.
            Dim Centroid3x As Double = minX + ((maxX - minX) / 2)
            Dim Centroid3y As Double = minY + ((maxY - minY) / 2)
            Dim Centroid3z As Double = minZ + ((maxZ - minZ) / 2)


            ' The second pass rotates each selected entry. If the same Vertex3dsID appears in two
            ' selected entries, that position is turned twice, because the second read sees the
            ' first result.
            For Each xyz1 As TorlaBex.XYZVector In CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsSelectedVertices

                If xyz1.selected = True Then

                    Dim fx As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(xyz1.Vertex3dsID).X
                    Dim fy As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(xyz1.Vertex3dsID).Y
                    Dim fz As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(xyz1.Vertex3dsID).Z

                    Dim dy As Double
                    Dim dx As Double

                    Dim opx As Double
                    Dim opy As Double
                    Dim opr As Double
                    Dim zang As Double

                    Dim aspectadjust As Double
                    aspectadjust = 1

                    If cbxZ.Checked = True Then

                        Cx = Centroid3x
                        Cy = Centroid3y

                        dx = fx - Cx
                        dy = fy - Cy

                        opx = fx
                        opy = fy
                        opr = fz
                        zang = -numZ.Value

                    End If

                    If cbxY.Checked = True Then

                        Cx = Centroid3x
                        Cy = Centroid3z

                        dx = fx - Cx
                        dy = fz - Cy

                        opx = fx
                        opy = fz
                        opr = fy
                        zang = -numY.Value

                    End If

                    If cbxX.Checked = True Then


                        Cx = Centroid3y
                        Cy = Centroid3z

                        dx = fy - Cx
                        dy = fz - Cy

                        opx = fy
                        opy = fz
                        opr = fx
                        zang = numX.Value


                    End If

                    If dx = 0 Then dx = 0.00001
                    If dy = 0 Then dy = 0.00001

                    Dim theta As Double
                    Dim chypo1 As Double

                    Dim dfx As Double
                    Dim dfy As Double

                    If dx > 0 And dy > 0 Then
                        theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                        chypo1 = Sqrt(dx ^ 2 + dy ^ 2)

                        theta = theta + (zang / aspectadjust)
                        dfy = (Sin((theta / 180) * PI) * chypo1)
                        dfx = (Cos((theta / 180) * PI) * chypo1)
                        opx = dfx + Cx
                        opy = dfy + Cy

                    End If
                    If dx < 0 And dy > 0 Then
                        theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                        theta = 90 + (90 - theta)
                        chypo1 = Sqrt(dx ^ 2 + dy ^ 2)

                        theta = theta + (zang / aspectadjust)

                        dfy = (Sin((theta / 180) * PI) * chypo1)
                        dfx = (Cos((theta / 180) * PI) * chypo1)
                        opx = dfx + Cx
                        opy = dfy + Cy

                    End If
                    If dx < 0 And dy < 0 Then
                        theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                        theta = 180 + theta
                        chypo1 = Sqrt(dx ^ 2 + dy ^ 2)

                        theta = theta + (zang / aspectadjust)

                        dfy = (Sin((theta / 180) * PI) * chypo1)
                        dfx = (Cos((theta / 180) * PI) * chypo1)
                        opx = dfx + Cx
                        opy = dfy + Cy

                    End If
                    If dx > 0 And dy < 0 Then
                        theta = (Atan((Abs(dy)) / Abs(dx))) * 180 / PI
                        theta = 270 + (90 - theta)
                        chypo1 = Sqrt(dx ^ 2 + dy ^ 2)

                        theta = theta + (zang / aspectadjust)

                        dfy = (Sin((theta / 180) * PI) * chypo1)
                        dfx = (Cos((theta / 180) * PI) * chypo1)
                        opx = dfx + Cx
                        opy = dfy + Cy

                    End If

                    If cbxZ.Checked = True Then

                        ' Only the position at Vertex3dsID is replaced, and the unrotated
                        ' coordinate opr returns to its own axis slot.
                        CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(xyz1.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(opx, opy, opr)

                    End If

                    If cbxY.Checked = True Then
                        CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(xyz1.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(opx, opr, opy)
                    End If

                    If cbxX.Checked = True Then
                        CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(xyz1.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(opr, opx, opy)
                    End If


                End If

            Next

            ' These are the same change flags as in the 3D object branch, raised once after all
            ' selected vertices are written.
            TorlaBex.doUpdateMorph = True
            TorlaBex.meshdirty = True
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
        End If


    End Sub

    ''' <summary>
    ''' This makes the X box the only checked one, whatever state the click left it in, and enables
    ''' only numX. Apply reads the checked box to choose the plane, and the other numeric boxes are
    ''' disabled.
    ''' </summary>
    Private Sub cbxX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxX.Click
        cbxX.Checked = True
        cbxY.Checked = False
        cbxZ.Checked = False
        numZ.Enabled = False
        numX.Enabled = True
        numY.Enabled = False

    End Sub

    ''' <summary>
    ''' This makes the Y box the only checked one and enables only numY, so Apply rotates in the X-Z
    ''' plane.
    ''' </summary>
    Private Sub cbxY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxY.Click
        cbxX.Checked = False
        cbxY.Checked = True
        cbxZ.Checked = False

        numZ.Enabled = False
        numX.Enabled = False
        numY.Enabled = True

    End Sub

    ''' <summary>
    ''' This makes the Z box the only checked one and enables only numZ, the box the ffd and 2D mesh
    ''' branches always read.
    ''' </summary>
    Private Sub cbxZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxZ.Click
        cbxX.Checked = False
        cbxY.Checked = False
        cbxZ.Checked = True

        numZ.Enabled = True
        numX.Enabled = False
        numY.Enabled = False
    End Sub


End Class
