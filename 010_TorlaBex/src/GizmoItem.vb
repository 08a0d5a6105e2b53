''' <summary>
''' Builds three arrow-capped line visuals, red, green and blue, that start at a shared center and
''' point along +X, +Y and +Z with one common length. Setting either Center or Length recomputes all
''' six endpoints from m_Center and m_length, so the axes stay consistent whatever order the
''' properties are set in. The constructor creates the visuals before assigning either property
''' because both setters write to them.
''' </summary>
Public Class GizmoItem

    Public XAxis As Elvozo.Visuals.LineVisual3D
    Public YAxis As Elvozo.Visuals.LineVisual3D
    Public ZAxis As Elvozo.Visuals.LineVisual3D

    ''' <summary>
    ''' Because this field is public, writing it directly bypasses the setter and leaves the axis
    ''' endpoints unchanged until Center or Length is set again.
    ''' </summary>
    Public m_Center As Windows.Media.Media3D.Point3D
    Private m_length As Double = 0.5

    Public Sub New()
        MyBase.New()
        XAxis = New Elvozo.Visuals.LineVisual3D
        XAxis.EndLineCap = Elvozo.Common.Models.LineCap.Arrow
        XAxis.LineColor = Windows.Media.Color.FromRgb(255, 0, 0)
        YAxis = New Elvozo.Visuals.LineVisual3D
        YAxis.EndLineCap = Elvozo.Common.Models.LineCap.Arrow
        YAxis.LineColor = Windows.Media.Color.FromRgb(0, 255, 0)
        ZAxis = New Elvozo.Visuals.LineVisual3D
        ZAxis.EndLineCap = Elvozo.Common.Models.LineCap.Arrow
        ZAxis.LineColor = Windows.Media.Color.FromRgb(0, 0, 255)
        Center = New Windows.Media.Media3D.Point3D(0, 0, 0)
        Length = 0.5
    End Sub

    Public Property Center() As Windows.Media.Media3D.Point3D
        Get
            Return m_Center
        End Get
        Set(ByVal value As Windows.Media.Media3D.Point3D)
            m_Center = value
            XAxis.StartPosition = m_Center
            ' With center (1, 2, 3) and length 0.5 the X arrow ends at (1.5, 2, 3); a negative
            ' length points it toward -X.
            XAxis.EndPosition = New Windows.Media.Media3D.Point3D(m_Center.X + m_length, m_Center.Y, m_Center.Z)

            YAxis.StartPosition = m_Center
            YAxis.EndPosition = New Windows.Media.Media3D.Point3D(m_Center.X, m_Center.Y + m_length, m_Center.Z)

            ZAxis.StartPosition = m_Center
            ZAxis.EndPosition = New Windows.Media.Media3D.Point3D(m_Center.X, m_Center.Y, m_Center.Z + m_length)
        End Set
    End Property

    Public Property Length() As Double
        Get
            Return m_length
        End Get
        Set(ByVal value As Double)
            m_length = value
            XAxis.StartPosition = m_Center
            XAxis.EndPosition = New Windows.Media.Media3D.Point3D(m_Center.X + m_length, m_Center.Y, m_Center.Z)

            YAxis.StartPosition = m_Center
            YAxis.EndPosition = New Windows.Media.Media3D.Point3D(m_Center.X, m_Center.Y + m_length, m_Center.Z)

            ZAxis.StartPosition = m_Center
            ZAxis.EndPosition = New Windows.Media.Media3D.Point3D(m_Center.X, m_Center.Y, m_Center.Z + m_length)
        End Set
    End Property

End Class
