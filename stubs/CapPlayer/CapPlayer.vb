' Stand-in for CapPlayer and CapDevice, the DirectShow capture player and device list that 010's
' video input uses (not to be had here). Only the members 010 calls. There are no capture devices:
' DeviceMonikes is empty, so the input list holds only "none" and no player is ever opened; a player
' made anyway shows nothing.
Public Class CapDevice
    Public Class DeviceMoniker
        Public Name As String
    End Class

    Public Shared ReadOnly Property DeviceMonikes As DeviceMoniker()
        Get
            Return New DeviceMoniker() {}
        End Get
    End Property
End Class

Public Class CapPlayer
    Implements IDisposable

    Public Sub New(ByVal deviceIndex As Integer, ByVal deviceName As String)
    End Sub

    Public Sub StopStream()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
