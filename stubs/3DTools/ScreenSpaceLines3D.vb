' Stand-in for _3DTools.ScreenSpaceLines3D (the 3DTools library for WPF, not to be had here), used by
' 010 for its wire overlays. Only the members 010 calls: Points (pairs of points, one line each),
' Color and Thickness. The lines are drawn as two crossed flat strips Thickness hundredths of a scene
' unit wide, rebuilt whenever the points or the look change; the original keeps them a fixed number
' of pixels wide on screen. Changes to the points are drawn at the next frame (CompositionTarget.Rendering).
Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Namespace Global._3DTools
    Public Class ScreenSpaceLines3D
        Inherits ModelVisual3D

        Private WithEvents m_Points As New Point3DCollection
        Private m_Color As Color = Colors.White
        Private m_Thickness As Double = 1
        Private m_Dirty As Boolean

        Public Sub New()
            Rebuild()
            AddHandler CompositionTarget.Rendering, AddressOf OnRendering
        End Sub

        Private Sub OnRendering(ByVal sender As Object, ByVal e As EventArgs)
            If m_Dirty Then Rebuild()
        End Sub

        Public ReadOnly Property Points As Point3DCollection
            Get
                Return m_Points
            End Get
        End Property

        Public Property Color As Color
            Get
                Return m_Color
            End Get
            Set(ByVal value As Color)
                m_Color = value
                Rebuild()
            End Set
        End Property

        Public Property Thickness As Double
            Get
                Return m_Thickness
            End Get
            Set(ByVal value As Double)
                m_Thickness = value
                Rebuild()
            End Set
        End Property

        Private Sub Points_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles m_Points.Changed
            m_Dirty = True
        End Sub

        Private Sub Rebuild()
            m_Dirty = False
            Dim mesh As New MeshGeometry3D
            Dim w As Double = m_Thickness * 0.01
            For i As Integer = 0 To m_Points.Count - 2 Step 2
                Dim dir As Vector3D = m_Points(i + 1) - m_Points(i)
                If dir.Length = 0 Then Continue For
                Dim other As Vector3D = If(Math.Abs(dir.Y) < 0.9 * dir.Length, New Vector3D(0, 1, 0), New Vector3D(1, 0, 0))
                Dim side1 As Vector3D = Vector3D.CrossProduct(dir, other)
                side1.Normalize()
                Dim side2 As Vector3D = Vector3D.CrossProduct(dir, side1)
                side2.Normalize()
                For Each side As Vector3D In New Vector3D() {side1 * (w / 2), side2 * (w / 2)}
                    Dim n As Integer = mesh.Positions.Count
                    mesh.Positions.Add(m_Points(i) - side)
                    mesh.Positions.Add(m_Points(i) + side)
                    mesh.Positions.Add(m_Points(i + 1) + side)
                    mesh.Positions.Add(m_Points(i + 1) - side)
                    For Each t As Integer In New Integer() {0, 1, 2, 0, 2, 3}
                        mesh.TriangleIndices.Add(n + t)
                    Next
                Next
            Next
            Dim material As New EmissiveMaterial(New SolidColorBrush(m_Color))
            Content = New GeometryModel3D(mesh, material) With {.BackMaterial = material}
        End Sub
    End Class
End Namespace
