Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports TorlaBex

''' <summary>
''' The warper's network jobs that load without WPF, over loopback only: the TCP session, the
''' media server listener's reply parser, the Art-Net input and the NatNet frame parser.
''' </summary>
Public Class SessionTests

    ' Waits up to 5 s for the condition, letting the window messages of this thread run (the
    ' listener control hands its commands over through Invoke).
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim until As DateTime = DateTime.Now.AddSeconds(5)
        While Not condition() AndAlso DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(5)
        End While
        Return condition()
    End Function

    <Fact>
    Public Sub ServerAndClientExchangeSessionCommands()
        Global.TorlaBex.My.MySettingsProperty.Settings.LocalIp = "127.0.0.1"
        Dim server As New TcpSock.TCPServer(Nothing)
        Dim client As New TcpSock.TCPServer(Nothing)
        Dim count As Integer = -2
        Dim connected As Boolean
        Dim atServer As String = "", atClient As String = ""
        AddHandler server.ConnectionCount, Sub(n) count = n
        AddHandler server.NewMessage, Sub(b) atServer &= Encoding.ASCII.GetString(b)
        AddHandler client.ClientConnected, Sub(c) connected = c
        AddHandler client.NewMessage, Sub(b) atClient &= Encoding.ASCII.GetString(b)

        server.StartMultiClientServerMode(50012, True)
        Assert.True(WaitFor(Function() count = 0))
        client.StartClientOnlyMode("127.0.0.1", 50012, True)
        client.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,InitConnection,127.0.0.1 | 2[ETX]"))
        Assert.True(WaitFor(Function() count = 1 AndAlso connected))
        Assert.True(WaitFor(Function() atServer = ChrW(2) & "Server,InitConnection,127.0.0.1 | 2" & ChrW(3)))

        server.SendByteMessage(BytesConverter.MessageToBytes("[STX]127.0.0.1 | 2,SetFFD,1,2,3.50000,4.25000[ETX]"))
        Assert.True(WaitFor(Function() atClient = ChrW(2) & "127.0.0.1 | 2,SetFFD,1,2,3.50000,4.25000" & ChrW(3)))

        ' The client leaving is seen by the server as a read of nothing.
        client.StopClientOnlyMode()
        Assert.True(WaitFor(Function() count = 0))
        Assert.False(connected)
        server.StopMultiClientServerMode()
        Assert.True(WaitFor(Function() count = -1))
    End Sub

    <Fact>
    Public Sub ListenerRepliesReachTheStatusEventWithTheirFields()
        Dim receiver As New PBMenuUDPReceiver
        receiver.CreateControl()
        Dim replies As New List(Of String())
        AddHandler receiver.StatusInfoReceived, Sub(s, info) replies.Add(CType(info, String()))
        receiver.StartRemoting()
        Try
            ' A short PBRemoting command and a command of another kind are dropped; the end mark
            ' comes last in the same datagram.
            Dim msg As Byte() = Encoding.ASCII.GetBytes("(PBRemoting,Status)(Other,a,b,c,d,e,f,g,h,i)(PBRemoting,Status,127.0.0.1,PBApplication,3,4,5,6,7,8)(PBRemoting,End,x,1,2,3,4,5,6,7)")
            Using udp As New UdpClient
                Assert.True(WaitFor(Function()
                                        udp.Send(msg, msg.Length, "127.0.0.1", 49998)
                                        Return replies.Count > 0 AndAlso replies(replies.Count - 1)(0) = "End"
                                    End Function))
            End Using
        Finally
            receiver.StopRemoting()
        End Try
        Dim first As String() = replies(0)
        Assert.Equal(New String() {"Status", "127.0.0.1", "PBApplication", "3", "4", "5", "6", "7", "8", Nothing}, first)
        Assert.Equal(New String() {"Status", "End"}, replies.Take(2).Select(Function(r) r(0)).ToArray())
    End Sub

    ' An ArtDmx packet as 001's receiver reads it: subnet in the high, universe in the low nibble.
    Private Shared Function ArtDmx(ByVal subnetUniverse As Byte, ByVal channels As Byte()) As Byte()
        Dim packet As New List(Of Byte)(Encoding.ASCII.GetBytes("Art-Net" & ChrW(0)))
        packet.AddRange(New Byte() {0, &H50, 0, 14, 0, 0, subnetUniverse, 0, CByte(channels.Length >> 8), CByte(channels.Length And 255)})
        packet.AddRange(channels)
        Return packet.ToArray()
    End Function

    <Fact>
    Public Sub ArtnetInputHandsOnItsUniverseWhileActive()
        Dim input As New ArtnetIn
        Dim received As New List(Of Byte())
        AddHandler input.NewDmx, Sub(c)
                                     SyncLock received
                                         received.Add(c)
                                     End SyncLock
                                 End Sub
        input.InputSubnet = 2
        input.InputUniverse = 3
        input.EnableArtNet(True)
        input.StartArtnetInputThread(Nothing, IPAddress.Loopback)
        Dim wanted As Byte() = {0, 16, 32, 128, 144, 160, 255, 1, 2}
        Try
            Using udp As New UdpClient
                Dim other As Byte() = ArtDmx(&H24, {9, 9, 9})
                Dim mine As Byte() = ArtDmx(&H23, wanted)
                ' The other universe always goes first, so it has been read before ours is seen.
                Assert.True(WaitFor(Function()
                                        udp.Send(other, other.Length, "127.0.0.1", 6454)
                                        udp.Send(mine, mine.Length, "127.0.0.1", 6454)
                                        SyncLock received
                                            Return received.Count > 0
                                        End SyncLock
                                    End Function))
                input.EnableArtNet(False)
                Thread.Sleep(200)
                SyncLock received
                    Assert.All(received, Sub(c) Assert.Equal(wanted, c))
                    received.Clear()
                End SyncLock
                udp.Send(mine, mine.Length, "127.0.0.1", 6454)
                Thread.Sleep(300)
                SyncLock received
                    Assert.Empty(received)
                End SyncLock
            End Using
        Finally
            input.KillArtnetInputThread()
        End Try
    End Sub

    ' A NatNet frame of data (message 7): one marker set with the given markers, then the
    ' unlabeled markers.
    Private Shared Function NatNetFrame(ByVal setMarkers As Single()(), ByVal others As Single()()) As Byte()
        Dim body As New List(Of Byte)
        body.AddRange(BitConverter.GetBytes(123))
        body.AddRange(BitConverter.GetBytes(1))
        body.AddRange(Encoding.ASCII.GetBytes("Rig" & ChrW(0)))
        body.AddRange(BitConverter.GetBytes(setMarkers.Length))
        For Each m As Single() In setMarkers
            For Each v As Single In m : body.AddRange(BitConverter.GetBytes(v)) : Next
        Next
        body.AddRange(BitConverter.GetBytes(others.Length))
        For Each m As Single() In others
            For Each v As Single In m : body.AddRange(BitConverter.GetBytes(v)) : Next
        Next
        Dim packet As New List(Of Byte)(BitConverter.GetBytes(CShort(7)))
        packet.AddRange(BitConverter.GetBytes(CUShort(body.Count)))
        packet.AddRange(body)
        Return packet.ToArray()
    End Function

    ' What NatNet's parser keeps of the last frame in its module.
    Private Shared Function Parsed(ByVal name As String) As Object
        Return GetType(NatNet).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
    End Function

    ' A frame of exactly four unlabeled markers goes on to place the grid corners on the main
    ' form, which does not load without WPF; these frames stop before that.
    <Fact>
    Public Sub NatNetFrameIsReadPastItsMarkerSets()
        Dim others As Single()() = {New Single() {5, 5, 5}, New Single() {6, 6, 6}, New Single() {7, 1, 2}}
        Dim frame As Byte() = NatNetFrame({New Single() {9, 9, 9}, New Single() {8, 8, 8}}, others)
        NatNet.NatNetNewMessage(frame)
        Assert.Equal(123, Parsed("m_FrameNumber"))
        Assert.Equal(1, Parsed("m_TrackablesCount"))
        Assert.Equal(3, Parsed("m_OthermarkersCount"))
        Assert.Equal(New Single() {7, 1, 2}, {Parsed("m_fx"), Parsed("m_fy"), Parsed("m_fz")})
        Assert.Equal(0F, NatNetPointProcess.m_wx(2))

        ' A frame cut short ends at the last whole marker; a packet too short for its ID is left.
        NatNet.NatNetNewMessage(frame.Take(frame.Length - 8).ToArray())
        Assert.Equal(New Single() {6, 6, 6}, {Parsed("m_fx"), Parsed("m_fy"), Parsed("m_fz")})
        NatNet.NatNetNewMessage(New Byte() {7})
        Assert.Equal(6.0F, Parsed("m_fx"))

        ' A frame of four markers cut short leaves the grid corners as they were.
        Dim corners As Single() = CType(NatNetPointProcess.m_wx.Clone(), Single())
        frame = NatNetFrame({}, {New Single() {5, 5, 5}, New Single() {6, 6, 6}, New Single() {7, 7, 7}, New Single() {8, 8, 8}})
        NatNet.NatNetNewMessage(frame.Take(frame.Length - 8).ToArray())
        Assert.Equal(corners, NatNetPointProcess.m_wx)
    End Sub

    <Fact>
    Public Sub HexTokenWithADigitIsReadAsHex()
        Assert.Equal(New Byte() {65, 13, 10}, BytesConverter.MessageToBytes("A[h0d d10]"))
    End Sub

    <Fact>
    Public Sub ClientStopAndStartTakeEffectAtOnce()
        Global.TorlaBex.My.MySettingsProperty.Settings.LocalIp = "127.0.0.1"
        Dim server As New TcpSock.TCPServer(Nothing)
        Dim client As New TcpSock.TCPServer(Nothing)
        Dim count As Integer = -2
        AddHandler server.ConnectionCount, Sub(n) count = n
        server.StartMultiClientServerMode(50013, True)
        Try
            Assert.True(WaitFor(Function() count = 0))
            client.StartClientOnlyMode("127.0.0.1", 50013, True)
            client.StopClientOnlyMode()
            Thread.Sleep(500)
            Assert.Equal(0, count)
            ' The TCPConnect reply stops the client and starts it again at once.
            client.StartClientOnlyMode("127.0.0.1", 50013, True)
            Assert.True(WaitFor(Function() count = 1))
            client.StopClientOnlyMode()
            client.StartClientOnlyMode("127.0.0.1", 50013, True)
            Thread.Sleep(500)
            Assert.True(WaitFor(Function() count = 1))
        Finally
            client.StopClientOnlyMode()
            server.StopMultiClientServerMode()
        End Try
    End Sub

End Class
