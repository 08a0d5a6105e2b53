' Assigns texture coordinates to the current mesh in one of two ways: it copies mirrored grid
' positions into normalized u/v values, or it projects each triangle corner onto a sphere around
' the origin. For a triangle mesh, U comes from the angle around the Y axis and V from the angle
' down from +Y. Triangles lying wholly at z < 0 with corners on both sides of x = 0 have their
' non-positive-x corners duplicated with U raised by 1. This keeps such a triangle from spanning
' the whole texture width. Duplicates are appended to the mesh's Positions and TextureCoordinates,
' the triangle's index slots are repointed at them, and they are recorded in the mesh item's
' vertex list. The mesh is fetched from MeshCol by CurrentMeshName at every step, so that name
' must not change during the call.
Imports System.Math
Imports System.Windows.Media.Media3D

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The two branches test CurrentMeshName independently, so a name containing both "Mesh" and
    ''' "3d" runs both, and a name containing neither changes nothing.
    ''' </summary>
    Public Sub sphericalMap()

        If CurrentMeshName.Contains("Mesh") = True Then
            Dim x, y As Integer
            For x = 0 To ResolutionX
                For y = 0 To ResolutionY
                    ' Reads row ResolutionY - y but writes row y, so the u/v grid is flipped
                    ' vertically; with ResolutionY = 10, row 0 takes its u/v from row 10's
                    ' position. Only u, v and the offsets are written, never x and y, so rows
                    ' already written in this loop still give their original positions when read
                    ' later.
                    Dim u As Double = OutP(x, ResolutionY - y).x
                    Dim v As Double = OutP(x, ResolutionY - y).y
                    ' VB's / is floating-point division, so a WarpWidth or WarpHeight of zero
                    ' gives infinities or NaN rather than an exception.
                    OutP(x, y).u = u / WarpWidth
                    OutP(x, y).v = v / WarpHeight
                    OutP(x, y).uoffset = 0
                    OutP(x, y).voffset = 0
                Next
            Next
        End If

        If CurrentMeshName.Contains("3d") = True Then
            Dim Out3dsIndexCount As Integer
            Dim x, y, z, d, e, f, g, h, i, k1, l1, u1, v1 As Double

            Dim loc As Vector3D
            Dim l As Integer
            ' Computed once before the loop. The loop only reassigns existing TriangleIndices
            ' entries and never adds any, so this bound stays valid while Positions grows.
            Out3dsIndexCount = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Count - 1
            Dim List As New List(Of DVector3D)
            Dim U, V As Double
            ' l is the first index slot of each triangle. Because l only increases, vertices
            ' appended during the loop are reached only through slots already processed, so they
            ' are never projected a second time.
            For l = 0 To Out3dsIndexCount Step 3
                ' loc holds the triangle's three vertex indices as doubles, with X, Y and Z
                ' meaning the first, second and third corner rather than coordinates.
                loc = New System.Windows.Media.Media3D.Vector3D(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 1), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 2))
                ' Corner 1 is read into x, y, z, corner 2 into d, e, f, and corner 3 into g, h, i;
                ' each corner goes through the same projection.
                x = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(loc.X).X
                y = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(loc.X).Y
                z = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(loc.X).Z
                ' U runs from -180 to 180 degrees around Y, scaled to 0..1. For example, x = 1, z
                ' = 0 gives 90 degrees and U = 0.75, and x = -1 gives 0.25. With x = 0 the sign
                ' is taken as negative, matching the x <= 0 side of the seam. With x and z both 0
                ' the division yields NaN.
                U = If(x > 0, 1, -1) * Acos(z / Sqrt(z * z + x * x))
                ' V is the angle from the +Y axis, 0 to pi; a vertex at the origin divides zero by
                ' zero and gives NaN.
                V = Acos(y / Sqrt(x * x + y * y + z * z))
                U = ((U * 180 / PI) + 180) / 360
                ' Adding 180 before dividing by 180 puts V in 1..2 rather than 0..1. The top of
                ' the sphere (y equal to the radius) gives 1, the equator gives 1.5, and the
                ' bottom gives 2.
                V = ((V * 180 / PI) + 180) / 180
                d = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(loc.Y).X
                e = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(loc.Y).Y
                f = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(loc.Y).Z
                ' The same U and V projection for corner 2, giving k1 and l1.
                k1 = If(d > 0, 1, -1) * Acos(f / Sqrt(f * f + d * d))
                l1 = Acos(e / Sqrt(d * d + e * e + f * f))
                k1 = ((k1 * 180 / PI) + 180) / 360
                l1 = ((l1 * 180 / PI) + 180) / 180
                g = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(loc.Z).X
                h = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(loc.Z).Y
                i = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(loc.Z).Z
                ' The same projection for corner 3, giving u1 and v1.
                u1 = If(g > 0, 1, -1) * Acos(i / Sqrt(i * i + g * g))
                v1 = Acos(h / Sqrt(g * g + h * h + i * i))
                u1 = ((u1 * 180 / PI) + 180) / 360
                v1 = ((v1 * 180 / PI) + 180) / 180

                ' For finite input U lies in 0..1 and V in 1..2, so these Mod 2 wraps change only
                ' V = 2, which becomes 0. The negative branches are reached only by NaN, since NaN
                ' >= 0 is false, and NaN stays NaN.
                If U >= 0 Then
                    U = U Mod 2
                Else
                    U = (20 + U) Mod 2
                End If
                If V >= 0 Then
                    V = V Mod 2
                Else
                    V = (20 + V) Mod 2
                End If
                If k1 >= 0 Then
                    k1 = k1 Mod 2
                Else
                    k1 = (20 + k1) Mod 2
                End If
                If l1 >= 0 Then
                    l1 = l1 Mod 2
                Else
                    l1 = (20 + l1) Mod 2
                End If
                If u1 >= 0 Then
                    u1 = u1 Mod 2
                Else
                    u1 = (20 + u1) Mod 2
                End If
                If v1 >= 0 Then
                    v1 = v1 Mod 2
                Else
                    v1 = (20 + v1) Mod 2
                End If
                ' Only triangles with all three corners at z < 0 are checked for the seam. There,
                ' U is near 0 for x <= 0 and near 1 for x > 0: x = -0.01, z = -1 gives about
                ' 0.0016, while x = 0.01 gives about 0.998.
                If z < 0 And i < 0 And f < 0 Then
                    Dim c, index1, index2, index3 As Integer
                    ' Each of the six mixed cases below duplicates exactly the corners whose x is
                    ' <= 0 and gives them U + 1. For example, 0.0016 becomes 1.0016, which sits
                    ' beside 0.998 instead of across the full width. Here only corner 1 is on that
                    ' side.
                    If x <= 0 And d > 0 And g > 0 Then
                        ' The result decides whether to append: -1 leads to a new position, and
                        ' any other value is used as the index of an existing vertex.
                        c = existsInCurrentMeshCol(New System.Windows.Media.Media3D.Vector3D(x, y, z), New System.Windows.Point(U + 1, V))
                        ' The original triangle's slot is pointed at the copy, whether the copy
                        ' is new or already exists.
                        If c = -1 Then
                            ' Positions and TextureCoordinates are appended together, so the new
                            ' vertex has the same index in both, and index1 is that shared index.
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Add(New System.Windows.Media.Media3D.Vector3D(x, y, z))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Add(New System.Windows.Point(U + 1, V))
                            index1 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            ' List records only vertices appended by this call, each tagged with
                            ' its new index as its ID.
                            List.Add(New DVector3D(New System.Windows.Media.Media3D.Vector3D(x, y, z), New System.Windows.Point(U + 1, V), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1))

                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l) = index1
                        Else
                            index1 = c
                            ' A matching vertex found by the lookup gets its texture coordinate
                            ' overwritten with the shifted UV.
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(c) = New System.Windows.Point(U + 1, V)
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l) = c
                        End If

                        ' Corners 2 and 3 keep their original indices and get unshifted UVs. The
                        ' original entry for corner 1 is not written by this triangle.
                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.Y) = New System.Windows.Point(k1, l1)
                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.Z) = New System.Windows.Point(u1, v1)
                        ' Continue For skips the shared writes at the end of the loop body, which
                        ' would write corner 1's unshifted UV through its original index.
                        Continue For
                    ElseIf x <= 0 And d <= 0 And g > 0 Then
                        'create two new points and remap UVs for current triangle
                        c = existsInCurrentMeshCol(New System.Windows.Media.Media3D.Vector3D(x, y, z), New System.Windows.Point(U + 1, V))
                        If c = -1 Then
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Add(New System.Windows.Media.Media3D.Vector3D(x, y, z))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Add(New System.Windows.Point(U + 1, V))
                            index1 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            List.Add(New DVector3D(New System.Windows.Media.Media3D.Vector3D(x, y, z), New System.Windows.Point(U + 1, V), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l) = index1
                        Else
                            index1 = c
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(c) = New System.Windows.Point(U + 1, V)
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l) = c
                        End If

                        ' Corner 2 is also at x <= 0 in this case, so it is looked up and
                        ' duplicated the same way with k1 + 1.
                        c = existsInCurrentMeshCol(New System.Windows.Media.Media3D.Vector3D(d, e, f), New System.Windows.Point(k1 + 1, l1))
                        If c = -1 Then
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Add(New System.Windows.Media.Media3D.Vector3D(d, e, f))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Add(New System.Windows.Point(k1 + 1, l1))
                            index2 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            List.Add(New DVector3D(New System.Windows.Media.Media3D.Vector3D(d, e, f), New System.Windows.Point(k1 + 1, l1), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1))
                            ' The original triangle's second slot is pointed at the new copy.
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 1) = index2
                        Else
                            index2 = c
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(c) = New System.Windows.Point(k1 + 1, l1)
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 1) = c
                        End If

                        ' Only corner 3 still uses its original index, so it alone gets a direct
                        ' write.
                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.Z) = New System.Windows.Point(u1, v1)
                        Continue For
                    ElseIf d <= 0 And x > 0 And g > 0 Then
                        ' Only corner 2 is at x <= 0 here, so it is the only corner duplicated.
                        c = existsInCurrentMeshCol(New System.Windows.Media.Media3D.Vector3D(d, e, f), New System.Windows.Point(k1 + 1, l1))
                        If c = -1 Then
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Add(New System.Windows.Media.Media3D.Vector3D(d, e, f))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Add(New System.Windows.Point(k1 + 1, l1))
                            index2 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            List.Add(New DVector3D(New System.Windows.Media.Media3D.Vector3D(d, e, f), New System.Windows.Point(k1 + 1, l1), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 1) = index2
                        Else
                            index2 = c
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(c) = New System.Windows.Point(k1 + 1, l1)
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 1) = c
                        End If

                        ' Corners 1 and 3 stay on their original indices with unshifted UVs.
                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.X) = New System.Windows.Point(U, V)
                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.Z) = New System.Windows.Point(u1, v1)
                        Continue For
                    ElseIf g <= 0 And d <= 0 And x > 0 Then
                        ' Corners 2 and 3 are at x <= 0, so both are duplicated, corner 2 first.
                        c = existsInCurrentMeshCol(New System.Windows.Media.Media3D.Vector3D(d, e, f), New System.Windows.Point(k1 + 1, l1))
                        If c = -1 Then
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Add(New System.Windows.Media.Media3D.Vector3D(d, e, f))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Add(New System.Windows.Point(k1 + 1, l1))
                            index2 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            List.Add(New DVector3D(New System.Windows.Media.Media3D.Vector3D(d, e, f), New System.Windows.Point(k1 + 1, l1), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 1) = index2
                        Else
                            index2 = c
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(c) = New System.Windows.Point(k1 + 1, l1)
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 1) = c
                        End If

                        c = existsInCurrentMeshCol(New System.Windows.Media.Media3D.Vector3D(g, h, i), New System.Windows.Point(u1 + 1, v1))
                        If c = -1 Then
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Add(New System.Windows.Media.Media3D.Vector3D(g, h, i))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Add(New System.Windows.Point(u1 + 1, v1))
                            index3 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            List.Add(New DVector3D(New System.Windows.Media.Media3D.Vector3D(g, h, i), New System.Windows.Point(u1 + 1, v1), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 2) = index3
                        Else
                            index3 = c
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(c) = New System.Windows.Point(u1 + 1, v1)
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 2) = c

                        End If

                        ' Only corner 1 keeps its original index here.
                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.X) = New System.Windows.Point(U, V)
                        Continue For
                    ElseIf g <= 0 And x > 0 And d > 0 Then
                        ' Only corner 3 is at x <= 0, so it alone is duplicated.
                        c = existsInCurrentMeshCol(New System.Windows.Media.Media3D.Vector3D(g, h, i), New System.Windows.Point(u1 + 1, v1))
                        If c = -1 Then
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Add(New System.Windows.Media.Media3D.Vector3D(g, h, i))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Add(New System.Windows.Point(u1 + 1, v1))
                            index3 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            List.Add(New DVector3D(New System.Windows.Media.Media3D.Vector3D(g, h, i), New System.Windows.Point(u1 + 1, v1), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 2) = index3
                        Else
                            index3 = c
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(c) = New System.Windows.Point(u1 + 1, v1)
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 2) = c
                        End If

                        ' Corners 1 and 2 keep their original indices with unshifted UVs.
                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.X) = New System.Windows.Point(U, V)
                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.Y) = New System.Windows.Point(k1, l1)
                        Continue For
                    ElseIf g <= 0 And x <= 0 And d > 0 Then
                        ' Corners 3 and 1 are at x <= 0; corner 3 is looked up and duplicated
                        ' before corner 1.
                        c = existsInCurrentMeshCol(New System.Windows.Media.Media3D.Vector3D(g, h, i), New System.Windows.Point(u1 + 1, v1))
                        If c = -1 Then
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Add(New System.Windows.Media.Media3D.Vector3D(g, h, i))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Add(New System.Windows.Point(u1 + 1, v1))
                            index3 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            List.Add(New DVector3D(New System.Windows.Media.Media3D.Vector3D(g, h, i), New System.Windows.Point(u1 + 1, v1), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 2) = index3
                        Else
                            index3 = c
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(c) = New System.Windows.Point(u1 + 1, v1)
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l + 2) = c
                        End If

                        c = existsInCurrentMeshCol(New System.Windows.Media.Media3D.Vector3D(x, y, z), New System.Windows.Point(U + 1, V))
                        If c = -1 Then
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Add(New System.Windows.Media.Media3D.Vector3D(x, y, z))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Add(New System.Windows.Point(U + 1, V))
                            index1 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            List.Add(New DVector3D(New System.Windows.Media.Media3D.Vector3D(x, y, z), New System.Windows.Point(U + 1, V), CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1))
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l) = index1
                        Else
                            index1 = c
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(c) = New System.Windows.Point(U + 1, V)
                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Item(l) = c
                        End If

                        ' Only corner 2 keeps its original index here.
                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.Y) = New System.Windows.Point(k1, l1)
                        Continue For
                    ElseIf x <= 0 And d <= 0 And g <= 0 Then
                        ' When all three x are <= 0, no shift is needed. The assignment leaves x
                        ' as it is and control reaches the shared writes below, as it also does
                        ' when all three x are > 0 or any corner has z >= 0.
                        x = x
                    End If
                End If
                ' Triangles that were not split write all three UVs through their original
                ' indices. A vertex shared by several triangles is written once per triangle, each
                ' time from its position alone.
                CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.X) = New System.Windows.Point(U, V)
                CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.Y) = New System.Windows.Point(k1, l1)
                CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Item(loc.Z) = New System.Windows.Point(u1, v1)
            Next
            ' Merges this call's new vertices into the mesh item's Out3dsDoubleVectorList,
            ' skipping any whose ID is already there. The IDs in List are distinct because each is
            ' a fresh Positions.Count - 1, so the check only filters against entries recorded
            ' before this call.
            For Each NewVector As DVector3D In List
                Dim isThere As Boolean = False
                For Each ExistingVector As DVector3D In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsDoubleVectorList
                    If ExistingVector.ID = NewVector.ID Then
                        isThere = True
                        Exit For
                    End If
                Next
                ' The stored entry is a new DVector3D built from the fields of the List entry
                ' rather than the List entry itself.
                If isThere = False Then CType(MeshCol(CurrentMeshName), MeshItem).Out3dsDoubleVectorList.Add(New DVector3D(New Vector3D(NewVector.Location.X, NewVector.Location.Y, NewVector.Location.Z), New System.Windows.Point(NewVector.UV.X, NewVector.UV.Y), NewVector.ID))
            Next
            ' List is local to this call, so clearing it here affects only this call.
            List.Clear()
        End If
    End Sub


End Class
