Imports System.Windows.Media.Media3D

''' <summary>
''' A vertex copy made by the spherical and cylindrical mappings of an imported object where a
''' face crosses the texture seam: its position, texture coordinate and index in the geometry.
''' </summary>
Public Class DVector3D
    Public Location As Vector3D
    Public UV As Windows.Point
    Public ID As Integer

    Public Sub New(ByVal location As Vector3D, ByVal uv As Windows.Point, ByVal id As Integer)
        Me.Location = location
        Me.UV = uv
        Me.ID = id
    End Sub
End Class
