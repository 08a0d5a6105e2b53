Imports System.Windows.Media
Imports System.Windows.Media.Media3D

''' <summary>
''' A calibration marker of TorlaBex.MarkerCol, keyed by Name: its 3D position (Center) shown as a
''' sphere of Radius and Colour with its name beside it in the 3D overlay, and the point where it
''' is seen on the output (ScreenPoint; InitialScreenPoint is where it was first seen), shown as a
''' 2D marker on the output grid when the marker overlay is on.
''' </summary>
Public Class MarkerItem
    Public Name As String
    Public InitialScreenPoint As Windows.Point

    Public SphereVisual As New Elvozo.Visuals.SphereVisual3D
    Public IDVisual As New Elvozo.Visuals.TextVisual3D
    Public WPFMarker As New Wpf2DMarker

    Private m_Center As Point3D
    Private m_Radius As Double = 0.1
    Private m_Colour As System.Drawing.Color = System.Drawing.Color.Red
    Private m_ScreenPoint As Windows.Point
    Private m_Opacity As Double = 1.0

    Public Sub New(ByVal name As String, ByVal center As Point3D, Optional ByVal screenX As Double = 0, Optional ByVal screenY As Double = 0)
        Me.Name = name
        IDVisual.Text = name
        WPFMarker.HorizontalAlignment = Windows.HorizontalAlignment.Left
        WPFMarker.VerticalAlignment = Windows.VerticalAlignment.Top
        Me.Center = center
        Me.ScreenPoint = New Windows.Point(screenX, screenY)
        InitialScreenPoint = ScreenPoint
        UpdateSphere()
    End Sub

    Public Property Center As Point3D
        Get
            Return m_Center
        End Get
        Set(ByVal value As Point3D)
            m_Center = value
            SphereVisual.CenterPosition = value
            IDVisual.Position = New Point3D(value.X + m_Radius, value.Y + m_Radius, value.Z)
        End Set
    End Property

    Public Property Radius As Double
        Get
            Return m_Radius
        End Get
        Set(ByVal value As Double)
            m_Radius = value
            SphereVisual.Radius = value
            IDVisual.FontSize = value
            Center = m_Center
        End Set
    End Property

    Public Property Colour As System.Drawing.Color
        Get
            Return m_Colour
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_Colour = value
            UpdateSphere()
        End Set
    End Property

    Public Property Opacity As Double
        Get
            Return m_Opacity
        End Get
        Set(ByVal value As Double)
            m_Opacity = value
            UpdateSphere()
        End Set
    End Property

    ''' <summary>The 2D marker (16 x 16) is centred on the point.</summary>
    Public Property ScreenPoint As Windows.Point
        Get
            Return m_ScreenPoint
        End Get
        Set(ByVal value As Windows.Point)
            m_ScreenPoint = value
            WPFMarker.Margin = New Windows.Thickness(value.X - WPFMarker.Width / 2, value.Y - WPFMarker.Height / 2, 0, 0)
        End Set
    End Property

    Private Sub UpdateSphere()
        Dim c As Color = Color.FromArgb(CByte(Math.Max(0, Math.Min(255, m_Opacity * 255))), m_Colour.R, m_Colour.G, m_Colour.B)
        SphereVisual.Material = New DiffuseMaterial(New SolidColorBrush(c))
        IDVisual.Foreground = New SolidColorBrush(Color.FromRgb(m_Colour.R, m_Colour.G, m_Colour.B))
    End Sub
End Class
