Imports System.ComponentModel
Imports System.Net
Imports ArtNetMonitor

''' <summary>
''' The Art-Net input of the warper. CreateArtnetIn starts the receive thread when the program
''' loads; the settings (subnet, universe, start address) may be set before that, by the toolbox
''' and the .wrp loaders, so the object exists from the start.
''' </summary>
Module CreateArtnetInput

    Public ArtnetInput As New ArtnetIn

End Module

''' <summary>
''' Listens for ArtDmx on UDP 6454 through 001's ArtNetReceiver. While ArtnetActive, each universe
''' that matches InputSubnet and InputUniverse is handed to NewDmx on the sync object's thread.
''' </summary>
Public Class ArtnetIn

    Public ArtnetActive As Boolean
    Public InputSubnet As Integer
    Public InputUniverse As Integer
    Public InputStartAddress As Integer = 1

    Public Event NewDmx As Action(Of Byte())

    Private WithEvents m_Receiver As ArtNetReceiver
    Private m_sync As ISynchronizeInvoke

    Public Sub StartArtnetInputThread(ByVal sync As ISynchronizeInvoke, ByVal LocalIP As IPAddress)
        m_sync = sync
        If m_Receiver Is Nothing Then m_Receiver = New ArtNetReceiver
        m_Receiver.Start(LocalIP)
    End Sub

    Public Sub EnableArtNet(ByVal state As Boolean)
        ArtnetActive = state
    End Sub

    Public Sub KillArtnetInputThread()
        If m_Receiver IsNot Nothing Then
            m_Receiver.Stop()
            m_Receiver = Nothing
        End If
    End Sub

    Private Sub m_Receiver_NewMessage(ByVal sender As Object, ByVal e As ArtNetMessage) Handles m_Receiver.NewMessage
        If Not ArtnetActive OrElse e.Subnet <> InputSubnet OrElse e.Universe <> InputUniverse Then Exit Sub
        If m_sync Is Nothing OrElse Not m_sync.InvokeRequired Then
            RaiseEvent NewDmx(e.Channels)
        ElseIf NewDmxEvent IsNot Nothing Then
            Try
                m_sync.Invoke(NewDmxEvent, New Object() {e.Channels})
            Catch
                ' most probably we are already closing down
            End Try
        End If
    End Sub

End Class

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    Public Sub CreateArtnetIn()
        AddHandler ArtnetInput.NewDmx, AddressOf ArtnetNewDmx
        ArtnetInput.StartArtnetInputThread(Me, IPAddress.Any)
    End Sub

    ''' <summary>
    ''' One channel per FFD control point, row by row from InputStartAddress (DMX addresses start
    ''' at 1), gives the point's depth: 128 is the flat plane, each step 1/16 unit, so 0 to 255
    ''' spans -8 to about +8, the scene's width. A point whose channel lies past the universe keeps
    ''' its depth.
    ''' </summary>
    Private Sub ArtnetNewDmx(ByVal Channels() As Byte)
        Dim ch As Integer = ArtnetInput.InputStartAddress - 1
        For iy As Integer = 0 To NY
            For ix As Integer = 0 To NX
                If ch >= 0 AndAlso ch < Channels.Length Then InP(ix, iy).z = (Channels(ch) - 128) / 16
                ch += 1
            Next
        Next
        calcmesh()
        changesmade = True
    End Sub

End Class
