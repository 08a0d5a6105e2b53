''' <summary>
''' One camera of TorlaBex.CamCol (keyed by Name): position, look-at point, lens shift, clip planes,
''' field of view and lens, roll, aspect, and the media server site/device of its camera and light.
''' </summary>
Public Class CamItem
    Public Name As String
    Public XPos As Double
    Public YPos As Double
    Public ZPos As Double
    Public LookAtXPos As Double
    Public LookAtYPos As Double
    Public LookAtZPos As Double
    Public LensShiftX As Double
    Public LensShiftY As Double
    Public Near As Double
    Public Far As Double
    Public FOV As Double
    Public Lens As Double
    Public Roll As Double
    Public Aspect As Double
    Public PBCamSite As Integer
    Public PBCamDevice As Integer
    Public PBLightSite As Integer
    Public PBLightDevice As Integer
End Class
