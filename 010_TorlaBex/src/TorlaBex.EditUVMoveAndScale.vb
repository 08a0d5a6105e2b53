' Interactive mesh edits driven by a mouse drag delta: UV moves for vertices of the current 3D
' mesh and for the OutP grid, scaling of the InP grid, the OutP grid offsets and 3D positions
' about a bounding-box centre, and rotation of the InP grid about a stored centre. Each edit reads
' the Xpressed, Ypressed and Zpressed keys to limit the axes it touches and rewrites coordinates
' in place. It then raises the shared flags changesmade, exitwithsave, meshdirty and
' doUpdateMorph. Rotation reads _CenterX and _CenterY, which the Edit_Start_Rotate routines fill
' from the grid's bounding box. When isConnected is set, each changed grid point is also passed to
' UpdateInP or UpdateOutP.
Imports System.Drawing.Drawing2D
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports Emgu.Util
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports System.Windows.Interop
Imports System.Windows.Media.Media3D
Imports Sellaza.TDS
Imports TorlaBex.TorlaBex
Imports Elvozo
Imports Sellaza.XYZ

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Moves the texture coordinates of the current mesh's selected and soft-selected vertices by
    ''' the drag delta. Hard-selected vertices move by the full delta/10000. Soft-selected vertices
    ''' move by the same amount weighted by a sine falloff. A vertex flagged as both selected and
    ''' soft-selected is moved twice, once by each branch.
    ''' </summary>
    Private Sub Edit_Move_UV_3D(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim u, v As Double

        ' Raised before the loop, so the selected wireframe is flagged for refresh even when no
        ' vertex is selected.
        UpdateSelectedWireFrame = True
        ' Only vertices in the Out3dsSelectedVertices list are visited. Each one's Vertex3dsID
        ' indexes into the mesh geometry.
        For Each mv As TorlaBex.XYZVector In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
            If (mv.selected) Then
                changesmade = True
                exitwithsave = True
                ' Vertices whose id is past the end of TextureCoordinates are skipped without
                ' error. doUpdateMorph is still raised for them.
                If (mv.Vertex3dsID < CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Count) Then
                    u = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(mv.Vertex3dsID).X
                    v = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(mv.Vertex3dsID).Y
                    ' With no axis key held, both u and v move. Z alone moves nothing, because UV
                    ' has no third axis. X and Y held together move both, through the two blocks
                    ' below.
                    If ((Not ((Xpressed)) And Not ((Ypressed)) And Not ((Zpressed)))) Then
                        ' The delta is subtracted, so a positive DeltaX lowers u. For example,
                        ' DeltaX = 100 changes u by -0.01.
                        u -= DeltaX / 10000
                        v -= DeltaY / 10000
                    End If

                    If ((Xpressed)) Then
                        u -= DeltaX / 10000
                    End If




                    If ((Ypressed)) Then
                        v -= DeltaY / 10000
                    End If

                    CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(mv.Vertex3dsID) = New System.Windows.Point(u, v)
                End If
                ' Set for every selected vertex, whether or not its id was in range.
                doUpdateMorph = True
            End If
            ' Soft-selected vertices also mark the mesh dirty, which the hard-selected branch
            ' above does not do.
            If (mv.softSelected) Then
                changesmade = True
                exitwithsave = True
                If (mv.Vertex3dsID < CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Count) Then
                    u = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(mv.Vertex3dsID).X
                    v = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(mv.Vertex3dsID).Y
                    ' The weight is sin(((range - distance) / range) * π/2). It is 1 at distance 0
                    ' and 0 at the edge of the range. For example, range 10 and distance 5 give
                    ' sin(π/4) ≈ 0.707, so that vertex moves about 71% as far as a hard-selected
                    ' one.
                    Dim softPercentage As Double = Math.Sin(((SoftSelectionRange - mv.softSelectedDistance) / SoftSelectionRange) * 0.5 * Math.PI)
                    If ((Not ((Xpressed)) And Not ((Ypressed)) And Not ((Zpressed)))) Then
                        u -= softPercentage * DeltaX / 10000
                        v -= softPercentage * DeltaY / 10000
                    End If

                    If ((Xpressed)) Then
                        u -= softPercentage * DeltaX / 10000
                    End If

                    If ((Ypressed)) Then
                        v -= softPercentage * DeltaY / 10000
                    End If

                    CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(mv.Vertex3dsID) = New System.Windows.Point(u, v)
                End If

                meshdirty = True
                doUpdateMorph = True
            End If
        Next
    End Sub


    ''' <summary>
    ''' Moves the UV values of the OutP grid by the drag delta. Hard-selected points move by
    ''' delta/5000. Soft-selected points move by delta/10000 scaled by the sine falloff, so even a
    ''' soft point at full weight moves half as far as a hard one.
    ''' </summary>
    Private Sub Edit_Move_UV_Mesh(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim ni As Integer
        Dim nj As Integer

        For ni = 0 To ResolutionX
            For nj = 0 To ResolutionY

                ' Points that are soft-selected are left to the branch below, so each point is
                ' moved at most once per call.
                If OutP(ni, nj).selected And Not OutP(ni, nj).softSelected Then
                    changesmade = True
                    exitwithsave = True
                    If ((Not ((Xpressed)) And Not ((Ypressed)) And Not ((Zpressed)))) Then
                        ' The selection is read at row nj, but the UV written is at the mirrored
                        ' row ResolutionY - nj. For example, with ResolutionY = 10, selecting row
                        ' 2 moves the UV stored in row 8. DeltaX = 50 changes u by -0.01.
                        OutP(ni, ResolutionY - nj).u -= DeltaX / 5000
                        OutP(ni, ResolutionY - nj).v -= DeltaY / 5000
                    End If

                    If ((Xpressed)) Then
                        OutP(ni, ResolutionY - nj).u -= DeltaX / 5000
                    End If
                    If ((Ypressed)) Then
                        OutP(ni, ResolutionY - nj).v -= DeltaY / 5000
                    End If


                    meshdirty = True
                    doUpdateMorph = True
                End If
                ' Uses the same falloff as the 3D version. The divisor is 10000 here against 5000
                ' for hard-selected points.
                If OutP(ni, nj).softSelected Then
                    changesmade = True
                    exitwithsave = True
                    Dim softPercentage As Double = Math.Sin(((SoftSelectionRange - OutP(ni, nj).softSelectedDistance) / SoftSelectionRange) * 0.5 * Math.PI)
                    If ((Not ((Xpressed)) And Not ((Ypressed)) And Not ((Zpressed)))) Then
                        OutP(ni, ResolutionY - nj).u -= softPercentage * DeltaX / 10000
                        OutP(ni, ResolutionY - nj).v -= softPercentage * DeltaY / 10000
                    End If

                    If ((Xpressed)) Then
                        OutP(ni, ResolutionY - nj).u -= softPercentage * DeltaX / 10000
                    End If
                    If ((Ypressed)) Then
                        OutP(ni, ResolutionY - nj).v -= softPercentage * DeltaY / 10000
                    End If


                    meshdirty = True
                    doUpdateMorph = True
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Scales every InP grid point about the centre of the grid's bounding box. Horizontal extent
    ''' grows by DeltaX on each side. Vertical extent changes by the factor (ah + DeltaY) / ah,
    ''' where ah is negative.
    ''' </summary>
    Private Sub Edit_Scale_Entire_Mesh(ByVal DeltaX As Double, ByVal DeltaY As Double)
        ' The ±10000 starting values mean a grid coordinate beyond that range cannot widen the box
        ' in that direction.
        Dim hmin As Double = 10000
        Dim hmax As Double = -10000
        Dim wmin As Double = 10000
        Dim wmax As Double = -10000
        Dim i As Integer
        Dim j As Integer
        Dim cx, cy As Vector3D
        Dim aw, ah As Double
        Dim centerx As Boolean
        Dim centery As Boolean

        For i = 0 To NX
            For j = 0 To NY
                If InP(i, j).x < wmin Then wmin = InP(i, j).x
                If InP(i, j).x > wmax Then wmax = InP(i, j).x
                If InP(i, j).y < hmin Then hmin = InP(i, j).y
                If InP(i, j).y > hmax Then hmax = InP(i, j).y
            Next
        Next

        ' cx and cy are only used for their X and Y parts, respectively, as the box centre.
        cx.X = wmin + (wmax - wmin) / 2
        cy.Y = hmin + (hmax - hmin) / 2
        aw = wmax - cx.X
        ' aw is the half-width. ah is hmin minus the centre, so it is minus the half-height. For
        ' example, y in 0..100 gives cy = 50 and ah = -50. With DeltaY = 10 the factor is
        ' (-40)/(-50) = 0.8, so y = 100 becomes 90 and a positive DeltaY shrinks the height.
        ah = hmin - cy.Y

        centerx = False
        centery = False

        For i = 0 To NX
            For j = 0 To NY
                ' The axis flags are set once and never cleared inside the loop. Since the keys do
                ' not change during the call, every point gets the same axis choice. Zpressed
                ' plays no part in this 2D scale.
                If (Not ((Xpressed)) And Not ((Ypressed))) Then
                    centerx = True
                    centery = True
                End If

                If ((Xpressed)) Then centerx = True
                If ((Ypressed)) Then centery = True

                If centerx = True Then
                    ' A zero half-extent, where all points share one x, would divide by zero, so
                    ' that axis is left unchanged.
                    If aw <> 0 Then
                        If InP(i, j).x > cx.X Then
                            ' Both branches compute cx + (x - cx) * (aw + DeltaX) / aw. For
                            ' example, x in 0..100 gives cx = 50 and aw = 50. With DeltaX = 10, x
                            ' = 100 becomes 110 and x = 0 becomes -10.
                            InP(i, j).x = cx.X + (InP(i, j).x - cx.X) / aw * (aw + DeltaX)
                            meshdirty = True
                        Else
                            InP(i, j).x = cx.X - (cx.X - InP(i, j).x) / aw * (aw + DeltaX)
                            meshdirty = True
                        End If
                    End If
                End If

                If centery = True Then
                    If ah <> 0 Then
                        If InP(i, j).y > cy.Y Then
                            InP(i, j).y = cy.Y + (InP(i, j).y - cy.Y) / ah * (ah + DeltaY)
                            meshdirty = True
                        Else
                            InP(i, j).y = cy.Y - (cy.Y - InP(i, j).y) / ah * (ah + DeltaY)
                            meshdirty = True
                        End If
                    End If
                End If

                ' Every point is forwarded after the edit, including ones left unchanged when an
                ' extent is zero.
                If ((isConnected)) Then
                    UpdateInP(i, j, InP(i, j).x, InP(i, j).y)
                End If
                doUpdateMorph = True
            Next
        Next
        ' Raised even when both extents are zero and nothing moved.
        changesmade = True
        exitwithsave = True


    End Sub

    ''' <summary>
    ''' Scales only the selected InP points about the centre of their own bounding box. A point is
    ''' moved only when its scaled distance from the centre stays above 1. Points at or beyond that
    ''' limit keep their old position, so the selection cannot collapse onto or cross its centre.
    ''' With nothing selected, the box keeps its sentinel values and no point is touched.
    ''' </summary>
    Private Sub Edit_Scale_FFD(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim hmin As Double = 10000
        Dim hmax As Double = -10000
        Dim wmin As Double = 10000
        Dim wmax As Double = -10000
        Dim i As Integer
        Dim j As Integer
        Dim cx, cy As Vector3D
        Dim aw, ah As Double
        Dim centerx As Boolean
        Dim centery As Boolean
        Dim vx, vy As Double

        For i = 0 To NX
            For j = 0 To NY
                ' The box is built from selected points only, so the scale pivots on the
                ' selection's centre rather than the whole grid's.
                If InP(i, j).selected Then
                    If InP(i, j).x < wmin Then wmin = InP(i, j).x
                    If InP(i, j).x > wmax Then wmax = InP(i, j).x
                    If InP(i, j).y < hmin Then hmin = InP(i, j).y
                    If InP(i, j).y > hmax Then hmax = InP(i, j).y
                End If
            Next
        Next

        cx.X = wmin + (wmax - wmin) / 2
        cy.Y = hmin + (hmax - hmin) / 2
        aw = wmax - cx.X
        ah = hmin - cy.Y

        centerx = False
        centery = False

        For i = 0 To NX
            For j = 0 To NY
                If InP(i, j).selected Then
                    If ((Not ((Xpressed)) And Not ((Ypressed)))) Then
                        centerx = True
                        centery = True
                    End If

                    If ((Xpressed)) Then centerx = True
                    If ((Ypressed)) Then centery = True

                    If centerx = True Then
                        ' vx is the new signed distance for a point right of centre, and vy is the
                        ' new distance for a point left of it. Only the one matching the point's
                        ' side is positive while the scale factor stays positive.
                        If aw <> 0 Then
                            vx = ((InP(i, j).x - cx.X) / aw) * (aw + DeltaX)
                            vy = ((cx.X - InP(i, j).x) / aw) * (aw + DeltaX)
                            ' Worked example: aw = 50 and DeltaX = -49 give factor 1/50. A point
                            ' 50 right of centre gets vx = 1, which fails the > 1 test, so it
                            ' stays put instead of landing on the centre. A point exactly at the
                            ' centre gives vx = vy = 0 and is never moved.
                            If vx > 1 Then
                                If InP(i, j).x > cx.X Then
                                    InP(i, j).x = cx.X + vx
                                    meshdirty = True
                                End If
                            Else
                                ' Reached for points left of centre, and for right-hand points
                                ' whose vx fell to 1 or less. The side test stops a right-hand
                                ' point with a negative factor being mirrored across.
                                If vy > 1 Then
                                    If InP(i, j).x < cx.X Then
                                        InP(i, j).x = cx.X - vy
                                        meshdirty = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If centery = True Then
                        If ah <> 0 Then
                            ' Because ah is negative, vx is positive for points above centre while
                            ' ah + DeltaY is still negative. For example, cy = 50, ah = -50, y =
                            ' 100 and DeltaY = 10 give vx = 40, so y becomes 90.
                            vx = ((InP(i, j).y - cy.Y) / ah) * (ah + DeltaY)
                            vy = ((cy.Y - InP(i, j).y) / ah) * (ah + DeltaY)
                            If vx > 1 Then
                                If InP(i, j).y > cy.Y Then
                                    InP(i, j).y = cy.Y + vx
                                    meshdirty = True
                                End If
                            Else
                                If vy > 1 Then
                                    If InP(i, j).y < cy.Y Then
                                        InP(i, j).y = cy.Y - vy
                                        meshdirty = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If ((isConnected)) Then
                        UpdateInP(i, j, InP(i, j).x, InP(i, j).y)
                    End If
                    doUpdateMorph = True
                End If
            Next
        Next
        changesmade = True
        exitwithsave = True


    End Sub

    ''' <summary>
    ''' Scales selected OutP points about the centre of their displayed positions, each being ix +
    ''' xoffset and iy + yoffset. Only the offsets are rewritten, and ix and iy stay fixed. It keeps
    ''' the same &gt; 1 distance guard as Edit_Scale_FFD.
    ''' </summary>
    Private Sub Edit_Scale_Mesh_FFDMesh(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim hmin As Double = 10000
        Dim hmax As Double = -10000
        Dim wmin As Double = 10000
        Dim wmax As Double = -10000
        Dim i As Integer
        Dim j As Integer
        Dim cx, cy As Vector3D
        Dim aw, ah As Double
        Dim centerx As Boolean
        Dim centery As Boolean
        Dim vx, vy As Double
        Dim aux As Double

        For i = 0 To ResolutionX
            For j = 0 To ResolutionY
                If OutP(i, j).selected Then
                    ' Each point's effective position is its base ix plus its current offset. The
                    ' box is built from these effective positions.
                    aux = OutP(i, j).ix + OutP(i, j).xoffset
                    If aux < wmin Then wmin = aux
                    If aux > wmax Then wmax = aux
                    aux = OutP(i, j).iy + OutP(i, j).yoffset
                    If aux < hmin Then hmin = aux
                    If aux > hmax Then hmax = aux
                End If
            Next
        Next

        cx.X = wmin + (wmax - wmin) / 2
        cy.Y = hmin + (hmax - hmin) / 2
        aw = wmax - cx.X
        ah = hmin - cy.Y

        centerx = False
        centery = False

        For i = 0 To ResolutionX
            For j = 0 To ResolutionY
                If OutP(i, j).selected Then
                    If ((Not ((Xpressed)) And Not ((Ypressed)))) Then
                        centerx = True
                        centery = True
                    End If

                    If ((Xpressed)) Then centerx = True
                    If ((Ypressed)) Then centery = True

                    If centerx = True Then
                        If aw <> 0 Then
                            aux = OutP(i, j).ix + OutP(i, j).xoffset
                            vx = ((aux - cx.X) / aw) * (aw + DeltaX)
                            vy = ((cx.X - aux) / aw) * (aw + DeltaX)
                            If vx > 1 Then
                                If aux > cx.X Then
                                    aux = cx.X + vx
                                    ' The new position is turned back into an offset from ix, so
                                    ' the base coordinate never changes. For example, ix = 40, an
                                    ' old offset of 10 and a new position of 60 give an offset of
                                    ' 20.
                                    OutP(i, j).xoffset = aux - OutP(i, j).ix
                                    meshdirty = True
                                End If
                            Else
                                If vy > 1 Then
                                    If aux < cx.X Then
                                        aux = cx.X - vy
                                        OutP(i, j).xoffset = aux - OutP(i, j).ix
                                        meshdirty = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If centery = True Then
                        If ah <> 0 Then
                            aux = OutP(i, j).iy + OutP(i, j).yoffset
                            vx = ((aux - cy.Y) / ah) * (ah + DeltaY)
                            vy = ((cy.Y - aux) / ah) * (ah + DeltaY)
                            If vx > 1 Then
                                If aux > cy.Y Then
                                    aux = cy.Y + vx
                                    OutP(i, j).yoffset = aux - OutP(i, j).iy
                                    meshdirty = True
                                End If
                            Else
                                If vy > 1 Then
                                    If aux < cy.Y Then
                                        aux = cy.Y - vy
                                        OutP(i, j).yoffset = aux - OutP(i, j).iy
                                        meshdirty = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If ((isConnected)) Then
                        ' Passes the offsets rather than positions, unlike the InP routines, which
                        ' pass x and y.
                        UpdateOutP(i, j, OutP(i, j).xoffset, OutP(i, j).yoffset)
                    End If
                    doUpdateMorph = True
                End If
            Next
        Next
        changesmade = True
        exitwithsave = True


    End Sub

    ''' <summary>
    ''' Same as Edit_Scale_Mesh_FFDMesh, except the base for each point is InitX and InitY instead
    ''' of ix and iy. The box, the scaling and the written-back offsets are all measured from those
    ''' initial coordinates.
    ''' </summary>
    Private Sub Edit_Scale_Mesh_Init(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim hmin As Double = 10000
        Dim hmax As Double = -10000
        Dim wmin As Double = 10000
        Dim wmax As Double = -10000
        Dim i As Integer
        Dim j As Integer
        Dim cx, cy As Vector3D
        Dim aw, ah As Double
        Dim centerx As Boolean
        Dim centery As Boolean
        Dim vx, vy As Double
        Dim aux As Double

        For i = 0 To ResolutionX
            For j = 0 To ResolutionY
                If OutP(i, j).selected Then
                    ' The effective position here is InitX plus xoffset, so the result can differ
                    ' from the FFDMesh scale whenever InitX and ix differ.
                    aux = OutP(i, j).InitX + OutP(i, j).xoffset
                    If aux < wmin Then wmin = aux
                    If aux > wmax Then wmax = aux
                    aux = OutP(i, j).InitY + OutP(i, j).yoffset
                    If aux < hmin Then hmin = aux
                    If aux > hmax Then hmax = aux
                End If
            Next
        Next

        cx.X = wmin + (wmax - wmin) / 2
        cy.Y = hmin + (hmax - hmin) / 2
        aw = wmax - cx.X
        ah = hmin - cy.Y

        centerx = False
        centery = False

        For i = 0 To ResolutionX
            For j = 0 To ResolutionY
                If OutP(i, j).selected Then
                    If ((Not ((Xpressed)) And Not ((Ypressed)))) Then
                        centerx = True
                        centery = True
                    End If

                    If ((Xpressed)) Then centerx = True
                    If ((Ypressed)) Then centery = True

                    If centerx = True Then
                        If aw <> 0 Then
                            aux = OutP(i, j).InitX + OutP(i, j).xoffset
                            vx = ((aux - cx.X) / aw) * (aw + DeltaX)
                            vy = ((cx.X - aux) / aw) * (aw + DeltaX)
                            If vx > 1 Then
                                If aux > cx.X Then
                                    aux = cx.X + vx
                                    ' The offset is re-derived against InitX, keeping InitX
                                    ' unchanged.
                                    OutP(i, j).xoffset = aux - OutP(i, j).InitX
                                    meshdirty = True
                                End If
                            Else
                                If vy > 1 Then
                                    If aux < cx.X Then
                                        aux = cx.X - vy
                                        OutP(i, j).xoffset = aux - OutP(i, j).InitX
                                        meshdirty = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If centery = True Then
                        If ah <> 0 Then
                            aux = OutP(i, j).InitY + OutP(i, j).yoffset
                            vx = ((aux - cy.Y) / ah) * (ah + DeltaY)
                            vy = ((cy.Y - aux) / ah) * (ah + DeltaY)
                            If vx > 1 Then
                                If aux > cy.Y Then
                                    aux = cy.Y + vx
                                    OutP(i, j).yoffset = aux - OutP(i, j).InitY
                                    meshdirty = True
                                End If
                            Else
                                If vy > 1 Then
                                    If aux < cy.Y Then
                                        aux = cy.Y - vy
                                        OutP(i, j).yoffset = aux - OutP(i, j).InitY
                                        meshdirty = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If ((isConnected)) Then
                        UpdateOutP(i, j, OutP(i, j).xoffset, OutP(i, j).yoffset)
                    End If
                    doUpdateMorph = True
                End If
            Next
        Next
        changesmade = True
        exitwithsave = True


    End Sub


    ''' <summary>
    ''' Scales every vertex position of the current 3D mesh about the centre of its full bounding
    ''' box. X grows with DeltaX, Z also follows DeltaX, and Y shrinks as DeltaY grows. Each delta
    ''' is divided by 100 before use.
    ''' </summary>
    Private Sub Edit_Scale_3D_Obj(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim hmin As Double = 10000
        Dim hmax As Double = -10000
        Dim wmin As Double = 10000
        Dim wmax As Double = -10000
        Dim dmin As Double = 10000
        Dim dmax As Double = -10000
        Dim i As Integer
        Dim c As Vector3D
        Dim a, b, d As Double
        Dim centerx As Boolean
        Dim centery As Boolean
        Dim centerz As Boolean

        ' The wireframe is refreshed before the positions change, and flagged for refresh again.
        UpdateSelectedWireFrame = True
        UpdateWire()
        For i = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
            Dim px As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
            Dim py As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
            Dim pz As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z
            If px < wmin Then wmin = px
            If px > wmax Then wmax = px
            If py < hmin Then hmin = py
            If py > hmax Then hmax = py
            If pz < dmin Then dmin = pz
            If pz > dmax Then dmax = pz
        Next
        ' c holds the box centre on all three axes. With an empty Positions list, both loops do
        ' nothing and only the flags are set.
        c.X = wmin + (wmax - wmin) / 2
        c.Y = hmin + (hmax - hmin) / 2
        c.Z = dmin + (dmax - dmin) / 2
        a = wmax - c.X
        b = hmin - c.Y
        ' a is the half-width, while b and d are minus the half-height and minus the half-depth.
        ' For example, with a = 5, d = -5 and DeltaX = 100, X scales by (5+1)/5 = 1.2 and Z by
        ' (-5-1)/(-5) = 1.2. With b = -5 and DeltaY = 100, Y scales by (-5+1)/(-5) = 0.8.
        d = dmin - c.Z

        centerx = False
        centery = False
        centerz = False
        For i = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
            Dim px As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
            Dim py As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
            Dim pz As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Z
            changesmade = True
            exitwithsave = True
            ' No key held and all three keys held both mean every axis. The six single and paired
            ' cases below select the matching axes. Every key combination is covered exactly once.
            If ((Not ((Xpressed)) And Not ((Ypressed)) And Not ((Zpressed)))) Or ((((Xpressed)) And ((Ypressed)) And ((Zpressed)))) Then
                centerx = True
                centery = True
                centerz = True
            End If

            If ((Xpressed)) And Not ((Ypressed)) And Not ((Zpressed)) Then
                centerx = True
            End If
            If Not ((Xpressed)) And ((Ypressed)) And Not ((Zpressed)) Then
                centery = True
            End If
            If Not ((Xpressed)) And Not ((Ypressed)) And ((Zpressed)) Then
                centerz = True
            End If

            If ((Xpressed)) And ((Ypressed)) And Not ((Zpressed)) Then
                centerx = True
                centery = True
            End If
            If ((Xpressed)) And Not ((Ypressed)) And ((Zpressed)) Then
                centerx = True
                centerz = True
            End If
            If Not ((Xpressed)) And ((Ypressed)) And ((Zpressed)) Then
                centery = True
                centerz = True
            End If
            ' Each axis is skipped when its half-extent is zero, which avoids a division by zero
            ' on a flat mesh.
            If centerx = True Then

                If a <> 0 Then
                    If px > c.X Then
                        px = c.X + ((px - c.X) / a) * (a + (DeltaX / 100))
                        meshdirty = True
                    Else
                        px = c.X - ((c.X - px) / a) * (a + (DeltaX / 100))
                        meshdirty = True
                    End If
                End If
            End If
            If centery = True Then

                If b <> 0 Then
                    If py > c.Y Then
                        py = c.Y + ((py - c.Y) / b) * (b + (DeltaY / 100))
                        meshdirty = True
                    Else
                        py = c.Y - ((c.Y - py) / b) * (b + (DeltaY / 100))
                        meshdirty = True
                    End If
                End If
            End If
            ' The depth uses DeltaX, so a horizontal drag scales X and Z together.
            If centerz = True Then

                If d <> 0 Then
                    If pz > c.Z Then
                        pz = c.Z + ((pz - c.Z) / d) * (d - (DeltaX / 100))
                        meshdirty = True
                    Else
                        pz = c.Z - ((c.Z - pz) / d) * (d - (DeltaX / 100))
                        meshdirty = True
                    End If
                End If
            End If
            ' Every position is rewritten, including those on axes that were not scaled.
            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i) = New System.Windows.Media.Media3D.Point3D(px, py, pz)
        Next
        doUpdateMorph = True
        changesmade = True
        exitwithsave = True

    End Sub

    ''' <summary>
    ''' Scales only the hard-selected vertices of the current mesh about the centre of their
    ''' bounding box. Soft selection is ignored. All three axes scale with DeltaX, and DeltaY is not
    ''' used.
    ''' </summary>
    Private Sub Edit_Scale_3D_Mesh(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim hmin As Double = 10000
        Dim hmax As Double = -10000
        Dim wmin As Double = 10000
        Dim wmax As Double = -10000
        Dim dmin As Double = 10000
        Dim dmax As Double = -10000
        Dim c As Vector3D
        Dim aw, ah, ad As Double
        Dim centerx As Boolean
        Dim centery As Boolean
        Dim centerz As Boolean

        UpdateSelectedWireFrame = True
        ' Ids beyond the Positions count are skipped both here and in the scaling loop, so they
        ' neither widen the box nor get written.
        For Each mv As TorlaBex.XYZVector In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
            If mv.selected Then
                If mv.Vertex3dsID < CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                    Dim px As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(mv.Vertex3dsID).X
                    Dim py As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(mv.Vertex3dsID).Y
                    Dim pz As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(mv.Vertex3dsID).Z
                    If px < wmin Then wmin = px
                    If px > wmax Then wmax = px
                    If py < hmin Then hmin = py
                    If py > hmax Then hmax = py
                    If pz < dmin Then dmin = pz
                    If pz > dmax Then dmax = pz
                End If
            End If
        Next

        c.X = wmin + (wmax - wmin) / 2
        c.Y = hmin + (hmax - hmin) / 2
        c.Z = dmin + (dmax - dmin) / 2
        aw = wmax - c.X
        ah = hmin - c.Y
        ' ah and ad are minus the half-height and minus the half-depth. Subtracting DeltaX/100
        ' from them makes Y and Z grow in step with X. For example, ah = -5 and DeltaX = 100 give
        ' (-5-1)/(-5) = 1.2.
        ad = dmin - c.Z

        centerx = False
        centery = False
        centerz = False

        For Each mv As TorlaBex.XYZVector In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
            If mv.selected Then
                If mv.Vertex3dsID < CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                    Dim px As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(mv.Vertex3dsID).X
                    Dim py As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(mv.Vertex3dsID).Y
                    Dim pz As Double = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(mv.Vertex3dsID).Z

                    ' ap, bp and cp start as the old coordinates, so an axis that is not selected,
                    ' or has zero extent, is written back unchanged.
                    Dim ap As Double = px
                    Dim bp As Double = py
                    Dim cp As Double = pz

                    ' Same axis-key mapping as Edit_Scale_3D_Obj. No keys or all three mean every
                    ' axis.
                    If ((Not ((Xpressed)) And Not ((Ypressed)) And Not ((Zpressed)))) Or ((((Xpressed)) And ((Ypressed)) And ((Zpressed)))) Then
                        centerx = True
                        centery = True
                        centerz = True
                    End If

                    If ((Xpressed)) And Not ((Ypressed)) And Not ((Zpressed)) Then
                        centerx = True
                    End If
                    If Not ((Xpressed)) And ((Ypressed)) And Not ((Zpressed)) Then
                        centery = True
                    End If
                    If Not ((Xpressed)) And Not ((Ypressed)) And ((Zpressed)) Then
                        centerz = True
                    End If

                    If ((Xpressed)) And ((Ypressed)) And Not ((Zpressed)) Then
                        centerx = True
                        centery = True
                    End If
                    If ((Xpressed)) And Not ((Ypressed)) And ((Zpressed)) Then
                        centerx = True
                        centerz = True
                    End If
                    If Not ((Xpressed)) And ((Ypressed)) And ((Zpressed)) Then
                        centery = True
                        centerz = True
                    End If

                    If centerx = True Then

                        If aw <> 0 Then
                            If px > c.X Then
                                ap = c.X + ((px - c.X) / aw) * (aw + (DeltaX / 100))
                                meshdirty = True
                            Else
                                ap = c.X - ((c.X - px) / aw) * (aw + (DeltaX / 100))
                                meshdirty = True
                            End If
                        End If
                    End If
                    If centery = True Then

                        If ah <> 0 Then
                            If py > c.Y Then
                                bp = c.Y + ((py - c.Y) / ah) * (ah - (DeltaX / 100))
                                meshdirty = True
                            Else
                                bp = c.Y - ((c.Y - py) / ah) * (ah - (DeltaX / 100))
                                meshdirty = True
                            End If
                        End If
                    End If
                    If centerz = True Then

                        If ad <> 0 Then
                            If pz > c.Z Then
                                cp = c.Z + ((pz - c.Z) / ad) * (ad - (DeltaX / 100))
                                meshdirty = True
                            Else
                                cp = c.Z - ((c.Z - pz) / ad) * (ad - (DeltaX / 100))
                                meshdirty = True
                            End If
                        End If
                    End If

                    ' The point is written back under the same id it was read from.
                    CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(mv.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(ap, bp, cp)
                End If
            End If
        Next

        doUpdateMorph = True
        changesmade = True
        exitwithsave = True


    End Sub


    ''' <summary>
    ''' Records the bounding box of every InP point in the shared _Left, _Right, _Top and _Bottom
    ''' fields, and its centre in _CenterX and _CenterY. Edit_Rotate_Entire_Mesh pivots about that
    ''' centre. _Back, _Front and _CenterZ are only reset here.
    ''' </summary>
    Private Sub Edit_Start_Rotate_Entire_Mesh()

        Dim i As Integer
        Dim j As Integer


        ' _Top holds the smallest y and _Bottom the largest, so the sentinels start inverted.
        _Top = 10000
        _Bottom = -10000
        _Left = 10000
        _Right = -10000
        _Back = 10000
        _Front = -10000
        _CenterX = 0
        _CenterY = 0
        _CenterZ = 0
        For i = 0 To NX
            For j = 0 To NY

                If InP(i, j).x < _Left Then _Left = InP(i, j).x
                If InP(i, j).x > _Right Then _Right = InP(i, j).x
                If InP(i, j).y < _Top Then _Top = InP(i, j).y
                If InP(i, j).y > _Bottom Then _Bottom = InP(i, j).y
            Next
        Next
        ' For example, x in 0..100 and y in 20..60 give a centre of (50, 40).
        _CenterX = _Left + ((_Right - _Left) / 2)
        _CenterY = _Top + ((_Bottom - _Top) / 2)


    End Sub


    ''' <summary>
    ''' Rotates every InP point about (_CenterX, _CenterY) by DeltaX/10 degrees. Each point is
    ''' converted to an angle and radius, the angle is advanced, and the point is rebuilt from
    ''' cosine and sine. Positive DeltaX increases the angle, which turns counter-clockwise in y-up
    ''' axes. Each call works on the current positions, so successive drag deltas accumulate.
    ''' </summary>
    Private Sub Edit_Rotate_Entire_Mesh(ByVal DeltaX As Double, ByVal DeltaY As Double)
        Dim i As Integer
        Dim j As Integer
        Dim x As Double
        Dim y As Double
        Dim a As Double
        Dim r As Double
        Dim sen As Double
        Dim cos As Double

        For i = 0 To NX
            For j = 0 To NY
                ' The offsets are measured from the centre stored by the start routine, not from a
                ' box recomputed here.
                x = InP(i, j).x - _CenterX
                y = InP(i, j).y - _CenterY
                ' Zero offsets are nudged so that each point falls into exactly one of the four
                ' strict quadrant tests below. This also keeps the Atan division finite. A point
                ' exactly at the centre therefore ends up about 1.4e-5 away from it.
                If x = 0 Then x = 0.00001
                If y = 0 Then y = 0.00001

                If ((x > 0) And (y > 0)) Then
                    ' The first-quadrant angle comes from Atan of |y|/|x|, in degrees. For
                    ' example, (3, 3) gives 45° and radius ≈ 4.24.
                    a = (Math.Atan(Math.Abs(y) / Math.Abs(x))) * 180 / Math.PI
                    r = Math.Sqrt(x ^ 2 + y ^ 2)
                    a += DeltaX / 10
                    sen = Math.Sin((a / 180) * Math.PI) * r
                    cos = Math.Cos((a / 180) * Math.PI) * r
                    InP(i, j).x = cos + _CenterX
                    InP(i, j).y = sen + _CenterY
                    meshdirty = True
                End If

                If ((x < 0) And (y > 0)) Then
                    a = (Math.Atan(Math.Abs(y) / Math.Abs(x))) * 180 / Math.PI
                    ' Second quadrant. The reference angle is mirrored into 90..180, so (-1, 1)
                    ' gives 45 and then 135.
                    a = 90 + (90 - a)
                    r = Math.Sqrt(x ^ 2 + y ^ 2)
                    a += DeltaX / 10
                    sen = Math.Sin((a / 180) * Math.PI) * r
                    cos = Math.Cos((a / 180) * Math.PI) * r
                    InP(i, j).x = cos + _CenterX
                    InP(i, j).y = sen + _CenterY
                    meshdirty = True
                End If

                If ((x < 0) And (y < 0)) Then
                    a = (Math.Atan(Math.Abs(y) / Math.Abs(x))) * 180 / Math.PI
                    ' Third quadrant: 180 plus the reference angle, so (-1, -1) gives 225.
                    a = 180 + a
                    r = Math.Sqrt(x ^ 2 + y ^ 2)
                    a += DeltaX / 10
                    sen = Math.Sin((a / 180) * Math.PI) * r
                    cos = Math.Cos((a / 180) * Math.PI) * r
                    InP(i, j).x = cos + _CenterX
                    InP(i, j).y = sen + _CenterY
                    meshdirty = True
                End If


                If ((x > 0) And (y < 0)) Then
                    a = (Math.Atan(Math.Abs(y) / Math.Abs(x))) * 180 / Math.PI
                    ' Fourth quadrant: 270 + (90 - ref), so (1, -1) gives 315.
                    a = 270 + (90 - a)
                    r = Math.Sqrt(x ^ 2 + y ^ 2)
                    ' DeltaX = 30 advances the angle by 3°. The radius is unchanged, so the
                    ' distance to the centre is kept.
                    a += DeltaX / 10
                    sen = Math.Sin((a / 180) * Math.PI) * r
                    cos = Math.Cos((a / 180) * Math.PI) * r
                    InP(i, j).x = cos + _CenterX
                    InP(i, j).y = sen + _CenterY
                    meshdirty = True
                End If
                ' Every point is forwarded when connected, since every point is rotated.
                If ((isConnected)) Then
                    UpdateInP(i, j, InP(i, j).x, InP(i, j).y)
                End If
                doUpdateMorph = True
            Next
        Next
        changesmade = True
        exitwithsave = True


    End Sub


    ''' <summary>
    ''' Same as Edit_Start_Rotate_Entire_Mesh, but only selected InP points count toward the box and
    ''' centre.
    ''' </summary>
    Private Sub Edit_Start_Rotate_FFD()

        Dim i As Integer
        Dim j As Integer


        _Top = 10000
        _Bottom = -10000
        _Left = 10000
        _Right = -10000
        _Back = 10000
        _Front = -10000
        _CenterX = 0
        _CenterY = 0
        _CenterZ = 0
        For i = 0 To NX
            For j = 0 To NY
                ' Unselected points are ignored here, so the centre reflects only the selection.
                If InP(i, j).selected Then
                    If InP(i, j).x < _Left Then _Left = InP(i, j).x
                    If InP(i, j).x > _Right Then _Right = InP(i, j).x
                    If InP(i, j).y < _Top Then _Top = InP(i, j).y
                    If InP(i, j).y > _Bottom Then _Bottom = InP(i, j).y
                End If
            Next
        Next
        ' With no selected point, _Left stays 10000 and _Right stays -10000, so the centre becomes
        ' (0, 0).
        _CenterX = _Left + ((_Right - _Left) / 2)
        _CenterY = _Top + ((_Bottom - _Top) / 2)


    End Sub


End Class
