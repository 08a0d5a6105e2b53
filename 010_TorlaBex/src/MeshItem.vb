Imports System.Windows.Media
Imports System.Windows.Media.Media3D

''' <summary>
''' One object of TorlaBex.MeshCol, keyed by Name. A grid object ("Mesh" in its name: FFD mesh,
''' dome master, spherical map) keeps its own control points InP(NX, NY) and output grid
''' OutP(ResolutionX, ResolutionY), its texture zoom/aspect/offsets and its own 3D model, shown
''' while another object is edited. An imported object ("3d" in its name) keeps the geometry it was
''' read with (Out3dsGeometry3D in Out3dsModel3d), its selected vertices and the vertex copies made
''' by the spherical/cylindrical mappings. The point arrays follow NX, NY and the resolution as
''' they are set, keeping the points they already hold.
''' </summary>
Public Class MeshItem

    Public Enum drawmodes As Integer
        meshonly = 0
        meshtexture = 1
        texture = 2
    End Enum

    Public Name As String
    Public Type As TorlaBex.Meshtypes = TorlaBex.Meshtypes.FFDMesh

    Public InP(,) As TorlaBex.XYZVector
    Public OutP(,) As TorlaBex.XYZVector

    Public Zfactor As Double = 1
    Public Aspectfactor As Double = 1
    Public XOffset As Double
    Public YOffset As Double
    Public ZOffset As Double

    Public ShowInRenderer As Boolean = True
    Public DoDrawMesh As Boolean = True
    Public DrawMode As drawmodes = drawmodes.meshtexture

    ''' <summary>The object's surface: WireFrameBrush, or the video, mask or image brush.</summary>
    Public Material As New DiffuseMaterial
    ''' <summary>The texture with the object's wire drawn over it, as DrawMode and DoDrawMesh ask.</summary>
    Public WireFrameBrush As New DrawingBrush
    Public triangleMesh As New MeshGeometry3D
    Public Model As New ModelVisual3D

    Public Out3dsModel3d As ModelVisual3D
    Public Out3dsGeometry3D As MeshGeometry3D
    Public Out3dsNormalIndices As Int32Collection
    ''' <summary>Selected vertices of an imported object (XYZVector), keyed by the vertex index as text.</summary>
    Public Out3dsSelectedVertices As New Collection
    Public Out3dsDoubleVectorList As New List(Of DVector3D)
    ''' <summary>For each vertex, the places in TriangleIndices where it is used.</summary>
    Public Out3dsVertexInfos() As List(Of Integer)

    Private m_NX As Integer = -1
    Private m_NY As Integer = -1
    Private m_ResolutionX As Integer = -1
    Private m_ResolutionY As Integer = -1

    Public Sub New()
        Material.Brush = WireFrameBrush
        WireFrameBrush.ViewboxUnits = BrushMappingMode.Absolute
        WireFrameBrush.Viewbox = New Windows.Rect(0, 0, 1, 1)
        WireFrameBrush.ViewportUnits = BrushMappingMode.Absolute
        WireFrameBrush.Viewport = New Windows.Rect(0, 0, 1, 1)
        WireFrameBrush.TileMode = TileMode.Tile
        WireFrameBrush.Stretch = Stretch.Fill
    End Sub

    Public Property NX As Integer
        Get
            Return m_NX
        End Get
        Set(ByVal value As Integer)
            m_NX = value
            InP = Resized(InP, m_NX, m_NY)
        End Set
    End Property

    Public Property NY As Integer
        Get
            Return m_NY
        End Get
        Set(ByVal value As Integer)
            m_NY = value
            InP = Resized(InP, m_NX, m_NY)
        End Set
    End Property

    Public Property ResolutionX As Integer
        Get
            Return m_ResolutionX
        End Get
        Set(ByVal value As Integer)
            m_ResolutionX = value
            OutP = Resized(OutP, m_ResolutionX, m_ResolutionY)
        End Set
    End Property

    Public Property ResolutionY As Integer
        Get
            Return m_ResolutionY
        End Get
        Set(ByVal value As Integer)
            m_ResolutionY = value
            OutP = Resized(OutP, m_ResolutionX, m_ResolutionY)
        End Set
    End Property

    ''' <summary>A (0..nx, 0..ny) array holding the points of old that fit in it.</summary>
    Private Shared Function Resized(ByVal old(,) As TorlaBex.XYZVector, ByVal nx As Integer, ByVal ny As Integer) As TorlaBex.XYZVector(,)
        If nx < 0 Or ny < 0 Then Return old
        Dim arr(nx, ny) As TorlaBex.XYZVector
        If old IsNot Nothing Then
            For i As Integer = 0 To Math.Min(nx, old.GetUpperBound(0))
                For j As Integer = 0 To Math.Min(ny, old.GetUpperBound(1))
                    arr(i, j) = old(i, j)
                Next
            Next
        End If
        Return arr
    End Function

    ''' <summary>
    ''' Makes the object ready to be shown: the point arrays are sized to NX, NY and the
    ''' resolution (emptied when clearPoints is set, else the points are kept), the model gets the
    ''' object's geometry, material and the scene's transform, and the geometry and wire brush are
    ''' built from the points.
    ''' </summary>
    Public Sub InitMesh(ByVal clearPoints As Boolean)
        If clearPoints Then
            InP = Nothing
            OutP = Nothing
        End If
        InP = Resized(InP, NX, NY)
        OutP = Resized(OutP, ResolutionX, ResolutionY)
        Dim gm As New GeometryModel3D(triangleMesh, Material)
        gm.BackMaterial = Material
        If TorlaBex.Model.Content IsNot Nothing Then gm.Transform = TorlaBex.Model.Content.Transform
        Model.Content = gm
        UpdatePaint3DWarp()
        UpdateWireBrush()
    End Sub

    ''' <summary>
    ''' Rebuilds the output grid of a grid object from its points, as TorlaBex's calcmesh,
    ''' generatePointsLocalMesh, generateFaces and generateUV do for the edited object: an FFD mesh
    ''' is the Bezier surface of InP plus the offsets, a dome master or spherical map its initial
    ''' points plus the offsets; the vertices go into the 16-unit wide scene (x mirrored, as the
    ''' scene's ScaleX of -1 turns back), two triangles a cell unless the cell's first corner is not
    ''' in use, and the texture coordinates are zoomed by Zfactor and Aspectfactor and shifted by
    ''' the offsets. Objects without "Mesh" in their name keep their geometry.
    ''' </summary>
    Public Sub UpdatePaint3DWarp()
        If Name Is Nothing OrElse Not Name.Contains("Mesh") Then Exit Sub
        If OutP Is Nothing Or InP Is Nothing Or ResolutionX < 1 Or ResolutionY < 1 Then Exit Sub

        For i As Integer = 0 To ResolutionX
            For j As Integer = 0 To ResolutionY
                If Type = TorlaBex.Meshtypes.FFDMesh Then
                    Dim x As Double = 0, y As Double = 0, z As Double = 0
                    For k As Integer = 0 To NX
                        Dim bi As Double = BezierBlend(k, i / ResolutionX, NX)
                        For l As Integer = 0 To NY
                            Dim bij As Double = bi * BezierBlend(l, j / ResolutionY, NY)
                            x += InP(k, l).x * bij
                            y += InP(k, l).y * bij
                            z += InP(k, l).z * bij
                        Next
                    Next
                    OutP(i, j).ix = x
                    OutP(i, j).iy = y
                    OutP(i, j).iz = z
                    OutP(i, j).x = x + OutP(i, j).xoffset
                    OutP(i, j).y = y + OutP(i, j).yoffset
                    OutP(i, j).z = z + OutP(i, j).zoffset
                Else
                    OutP(i, j).x = OutP(i, j).InitX + OutP(i, j).xoffset
                    OutP(i, j).y = OutP(i, j).InitY + OutP(i, j).yoffset
                    OutP(i, j).z = OutP(i, j).InitZ + OutP(i, j).zoffset
                End If
            Next
        Next

        Dim sizeW As Double = 16
        Dim sizeH As Double = (TorlaBex.WarpHeight / TorlaBex.WarpWidth) * sizeW
        Dim fw As Double = sizeW / (TorlaBex.WarpWidth - 1)
        Dim fh As Double = sizeH / (TorlaBex.WarpHeight - 1)

        Dim positions As New Point3DCollection
        Dim uvs As New PointCollection
        For iy As Integer = 0 To ResolutionY
            For ix As Integer = 0 To ResolutionX
                Dim p As TorlaBex.XYZVector = OutP(ix, ResolutionY - iy)
                positions.Add(New Point3D(-1 * (-sizeW / 2 + p.x * fw), sizeH / 2 - p.y * fh, p.z + ZOffset))
                uvs.Add(UV(OutP(ix, iy)))
            Next
        Next

        Dim indices As New Int32Collection
        Dim idx As Integer = 0
        For iy As Integer = 0 To ResolutionY - 1
            For ix As Integer = 0 To ResolutionX - 1
                If Not OutP(ix, ResolutionY - iy).NotInUse Then
                    indices.Add(idx + ResolutionX + 2) : indices.Add(idx) : indices.Add(idx + ResolutionX + 1)
                    indices.Add(idx) : indices.Add(idx + ResolutionX + 2) : indices.Add(idx + 1)
                End If
                idx += 1
            Next
            idx += 1
        Next

        triangleMesh.Positions = positions
        triangleMesh.TriangleIndices = indices
        triangleMesh.TextureCoordinates = uvs
        triangleMesh.Normals.Clear()
    End Sub

    ''' <summary>The texture coordinate of a grid point, zoomed and shifted as generateUV does.</summary>
    Private Function UV(ByVal p As TorlaBex.XYZVector) As Windows.Point
        If Zfactor <> 0 And Zfactor <> 1 Or Aspectfactor <> 1 Then
            Dim za As Double = Zfactor / Aspectfactor
            Return New Windows.Point((p.u * 1 / Zfactor) - (0.5 + 1 / Zfactor - 1 / (Zfactor * 2)) - XOffset,
                                     (p.v * 1 / za) - (0.5 + 1 / za - 1 / (za * 2)) + YOffset)
        End If
        Return New Windows.Point(p.u - XOffset, p.v + YOffset)
    End Function

    ''' <summary>
    ''' Redraws WireFrameBrush in texture space: the texture (TorlaBex's image) unless DrawMode is
    ''' meshonly, over black when it is; and, unless DrawMode is texture or the wire is hidden
    ''' (DoDrawMesh), the object's edges in the grid colour with its selected and soft-selected
    ''' points in their colours. The brush keeps its opacity.
    ''' </summary>
    Public Sub UpdateWireBrush()
        Dim dg As New DrawingGroup
        Dim unit As New Windows.Rect(0, 0, 1, 1)
        If DrawMode = drawmodes.meshonly Then
            dg.Children.Add(New GeometryDrawing(Brushes.Black, Nothing, New RectangleGeometry(unit)))
        ElseIf TorlaBex.imgBrush.ImageSource IsNot Nothing Then
            dg.Children.Add(New ImageDrawing(TorlaBex.imgBrush.ImageSource, unit))
        Else
            dg.Children.Add(New GeometryDrawing(Brushes.Transparent, Nothing, New RectangleGeometry(unit)))
        End If

        If DrawMode <> drawmodes.texture And DoDrawMesh Then
            Dim thickness As Double = 1.0 / Math.Max(TorlaBex.WarpWidth, 1)
            Dim edges As New StreamGeometry
            Using ctx As StreamGeometryContext = edges.Open()
                If Type = TorlaBex.Meshtypes._3ds Then
                    If Out3dsGeometry3D IsNot Nothing AndAlso Out3dsGeometry3D.TextureCoordinates.Count > 0 Then
                        Dim tc As PointCollection = Out3dsGeometry3D.TextureCoordinates
                        Dim ti As Int32Collection = Out3dsGeometry3D.TriangleIndices
                        For t As Integer = 0 To ti.Count - 3 Step 3
                            If ti(t) < tc.Count And ti(t + 1) < tc.Count And ti(t + 2) < tc.Count Then
                                ctx.BeginFigure(tc(ti(t)), False, True)
                                ctx.LineTo(tc(ti(t + 1)), True, False)
                                ctx.LineTo(tc(ti(t + 2)), True, False)
                            End If
                        Next
                    End If
                ElseIf OutP IsNot Nothing Then
                    For j As Integer = 0 To ResolutionY
                        For i As Integer = 0 To ResolutionX
                            If i < ResolutionX Then ctx.BeginFigure(UV(OutP(i, j)), False, False) : ctx.LineTo(UV(OutP(i + 1, j)), True, False)
                            If j < ResolutionY Then ctx.BeginFigure(UV(OutP(i, j)), False, False) : ctx.LineTo(UV(OutP(i, j + 1)), True, False)
                        Next
                    Next
                End If
            End Using
            dg.Children.Add(New GeometryDrawing(Nothing, New Pen(New SolidColorBrush(WpfColor(TorlaBex.GridCol)), thickness), edges))

            If OutP IsNot Nothing And Type <> TorlaBex.Meshtypes._3ds Then
                Dim sel As New GeometryGroup
                Dim soft As New GeometryGroup
                For j As Integer = 0 To ResolutionY
                    For i As Integer = 0 To ResolutionX
                        If OutP(i, j).selected Then sel.Children.Add(New EllipseGeometry(UV(OutP(i, j)), 3 * thickness, 3 * thickness))
                        If OutP(i, j).softSelected Then soft.Children.Add(New EllipseGeometry(UV(OutP(i, j)), 3 * thickness, 3 * thickness))
                    Next
                Next
                dg.Children.Add(New GeometryDrawing(New SolidColorBrush(WpfColor(TorlaBex.VertexSoftSelectedCol)), Nothing, soft))
                dg.Children.Add(New GeometryDrawing(New SolidColorBrush(WpfColor(TorlaBex.VertexSelectedCol)), Nothing, sel))
            End If
        End If
        WireFrameBrush.Drawing = dg
    End Sub

    Private Shared Function WpfColor(ByVal c As System.Drawing.Color) As Color
        Return Color.FromArgb(c.A, c.R, c.G, c.B)
    End Function

    ''' <summary>
    ''' Notes for each vertex of the imported geometry where TriangleIndices uses it, so that the
    ''' faces around a vertex are found without a search (CheckIf3dVertexIsMemberOfaFaceOrientedTowardsCamera).
    ''' </summary>
    Public Sub initVertexInfo()
        If Out3dsGeometry3D Is Nothing Then Exit Sub
        ReDim Out3dsVertexInfos(Out3dsGeometry3D.Positions.Count - 1)
        For v As Integer = 0 To Out3dsVertexInfos.Length - 1
            Out3dsVertexInfos(v) = New List(Of Integer)
        Next
        For t As Integer = 0 To Out3dsGeometry3D.TriangleIndices.Count - 1
            Dim v As Integer = Out3dsGeometry3D.TriangleIndices(t)
            If v >= 0 And v < Out3dsVertexInfos.Length Then Out3dsVertexInfos(v).Add(t)
        Next
    End Sub

End Class
