Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports Sellaza.Tools.Ui

Namespace TcpSock
Public Class TCPServer

    ' TCP/IP TCPSocket communication

    Private m_Port As Integer
    Private m_IP As String

    Private m_NoDelay As Boolean

    ' queues for incoming and outgoing messages
    Private m_OutputByteQue As Queue = New Queue
    Private m_InputByteQue As Queue = New Queue

    ' state text displayed by some GUI
    Public State As String = "Stopped"

    ' we need this to invoke events on the main GUI thread
    Private m_sync As ISynchronizeInvoke

    ' events
    Public Event StatusInfo As Action(Of String)
    Public Event NewMessage As Action(Of Byte())
    Public Event ConnectionCount As Action(Of Integer)
    Public Event ClientConnected As Action(Of Boolean)

    'This method will optionally show in the GUI
    Private Sub RaiseClientConnectedEvent(ByVal Info As Boolean)
        ' Without a sync object, or when already on its thread, the event is raised directly.
        ' Otherwise Invoke marshals the call and blocks this worker until the handlers return.
        ' Exceptions from Invoke or the handlers are swallowed.
        If m_sync Is Nothing OrElse Not m_sync.InvokeRequired Then
            RaiseEvent ClientConnected(Info)
        ElseIf ClientConnectedEvent IsNot Nothing Then
            ' ClientConnectedEvent is the delegate field Visual Basic generates for the event, and
            ' it is Nothing when no handler is attached.
            Dim args() As Object = {Info}
            Try
                m_sync.Invoke(ClientConnectedEvent, args)
            Catch
                ' most probably we are already closing down
            End Try
        End If
    End Sub

    'This method will optionally show in the GUI
    Private Sub RaiseConnectionCountEvent(ByVal Info As Integer)
        If m_sync Is Nothing OrElse Not m_sync.InvokeRequired Then
            RaiseEvent ConnectionCount(Info)
        ElseIf ConnectionCountEvent IsNot Nothing Then
            Dim args() As Object = {Info}
            Try
                m_sync.Invoke(ConnectionCountEvent, args)
            Catch
                ' most probably we are already closing down
            End Try
        End If
    End Sub

    'This method will optionally show in the GUI
    Private Sub RaiseStatusEvent(ByVal Info As String)
        If m_sync Is Nothing OrElse Not m_sync.InvokeRequired Then
            RaiseEvent StatusInfo(Info)
        ElseIf StatusInfoEvent IsNot Nothing Then
            Dim args() As Object = {Info}
            Try
                m_sync.Invoke(StatusInfoEvent, args)
            Catch
                ' most probably we are already closing down
            End Try
        End If
    End Sub

    'This method will optionally show in the GUI
    Private Sub RaiseNewMessageEvent(ByVal Bytes() As Byte)
        If m_sync Is Nothing OrElse Not m_sync.InvokeRequired Then
            RaiseEvent NewMessage(Bytes)
        ElseIf NewMessageEvent IsNot Nothing Then
            Dim args() As Object = {Bytes}
            Try
                m_sync.Invoke(NewMessageEvent, args)
            Catch
                ' most probably we are already closing down
            End Try
        End If
    End Sub

    'CONSTRUCTOR
    Public Sub New(ByVal sync As ISynchronizeInvoke)
        ' sync may be Nothing, and then all events run on the worker threads.
        m_sync = sync
    End Sub

    'Setup a TCP/IP Server to handle multiple TCP connections
    'You can setup a TCP/IP connection for each remote host that connects to this side
    Public Sub SetMultiClientServerMode(ByVal Port As Integer)
        ' Only stores the port. The Start method overwrites it and starts the thread.
        m_Port = Port
    End Sub

    'Start a TCP/IP multiclient server thread
    Public Sub StartMultiClientServerMode(ByVal Port As Integer, ByVal NoDelay As Boolean)
        m_Port = Port
        m_NoDelay = NoDelay
        ' Each call starts a new thread. A second start on the same port fails at Bind while the
        ' first still listens.
        m_TCPMulitClientServerThread = New Threading.Thread(AddressOf TCPServerMultiClient)
        m_TCPMulitClientServerThread.Name = "TCPMulitClientServerThread on Port " & Port.ToString
        m_TCPMulitClientServerThread.Start()
    End Sub

    'Stop the TCP/IP multiclient server
    Public Sub StopMultiClientServerMode()
        'Make TCPServer thread stop
        SyncLock Me
            ' Only sets a flag. The server thread sees it at the start of its next pass, roughly
            ' every 2 ms plus the time the previous pass took.
            m_StopMultiClientServerMode = True
        End SyncLock
    End Sub
    Public Sub KillMultiClientServerMode()
        'Make TCPServer thread stop forever
        SyncLock Me
            ' Unlike the stop flag, this flag is never cleared.
            m_KillMultiClientServerMode = True
        End SyncLock
    End Sub

    'Setup a TCP/IP server to handle exactly one TCP/IP connection
    'You can setup a TCP/IP connection for exactly one remote host that connects to this side
    Public Sub SetSingleClientServerMode(ByVal Port As Integer)
        m_Port = Port
    End Sub


    'Start the TCP/IP server to handle exactly one TCP/IP connection
    'You can setup a TCP/IP connection for exactly one remote host that connects to this side
    Public Sub StartSingleClientServerMode(ByVal Port As Integer, ByVal NoDelay As Boolean)
        m_Port = Port
        m_NoDelay = NoDelay
        m_TCPSingleClientServerThread = New Threading.Thread(AddressOf TCPServerSingleClient)
        m_TCPSingleClientServerThread.Name = "TCPSingleClientServerThread on Port " & Port.ToString
        m_TCPSingleClientServerThread.Start()
    End Sub

    'Stop the TCP/IP server single client
    Public Sub StopSingleClientServerMode()
        ' make TCPClient stop
        SyncLock Me
            m_StopSingleClientServerMode = True
        End SyncLock
    End Sub

    'Setup a TCP/IP Client to connect to a remote server 
    Public Sub SetClientOnlyMode(ByVal IP As String, ByVal Port As Integer)
        m_Port = Port
        m_IP = IP
    End Sub

    Dim m_ClientStarted As Boolean
    Public ReadOnly Property IsClientStarted() As Boolean
        Get
            Return m_ClientStarted
        End Get
    End Property

    'Start a TCP/IP client and connect to a remote server
    Public Sub StartClientOnlyMode(ByVal IP As String, ByVal Port As Integer, ByVal NoDelay As Boolean)
        m_Port = Port
        m_NoDelay = NoDelay
        m_IP = IP
        'Start a TCP/IP client and connect to a remote server
        m_TCPClientOnlyModeThread = New Threading.Thread(AddressOf TCPClient)
        m_TCPClientOnlyModeThread.Name = "TCPClientOnlyModeThread on IP " & IP & " on Port " & Port.ToString
        ' Clears any earlier stop request, including one left by StopConnection while this mode
        ' was not running.
        SyncLock Me
            m_StopClientOnlyMode = False
        End SyncLock
        m_TCPClientOnlyModeThread.Start()

        ' Set once the thread is started, not when a connection exists. It is cleared only by
        ' StopClientOnlyMode, not when the thread ends. ClientConnected reports the connection
        ' itself.
        m_ClientStarted = True
    End Sub

    'Stop the TCP/IP client
    Public Sub StopClientOnlyMode()
        ' make TCPClient stop
        SyncLock Me
            m_StopClientOnlyMode = True
        End SyncLock

        m_ClientStarted = False
    End Sub

    'Stop the servers and the client
    Public Sub StopConnection()
        'Make both servers and client stop
        SyncLock Me
            ' Sets all three flags, including those of modes that are not running. Client mode
            ' clears its flag at start, but a leftover server flag stops the next server of that
            ' kind on its first pass.
            m_StopMultiClientServerMode = True
            m_StopSingleClientServerMode = True
            m_StopClientOnlyMode = True
        End SyncLock

    End Sub

    'Starts a TCP/IP multiclient server thread
    Private Sub TCPServerMultiClient()



        ' Establish the local endpoint for the socket.

        Dim ipAddress As IPAddress = Nothing
        'Set the IP address of the server to LocalHost
        Try
            ' Picks the first non-IPv6 address of this host's own name. If there is none,
            ' ipAddress stays Nothing and the IPEndPoint constructor below throws, giving the port
            ' settings message. A port outside 0 to 65535 does the same.
            For i As Integer = 0 To Dns.GetHostEntry(My.Computer.Name).AddressList.Length - 1
                ' Here IPV6 is ignored 
                If Not Dns.GetHostEntry(My.Computer.Name).AddressList(i).AddressFamily = AddressFamily.InterNetworkV6 Then
                    ipAddress = Dns.GetHostEntry(My.Computer.Name).AddressList(i)
                    Exit For
                End If
            Next
        Catch ex As Exception
            RaiseStatusEvent("Server could not be started. No network connection available.")
            Exit Sub
        End Try
        ' The LocalIp setting, when set, stands for the host's address (e.g. 127.0.0.1).
        If My.Settings.LocalIp <> "" Then ipAddress = IPAddress.Parse(My.Settings.LocalIp)

        Dim localEndPoint As IPEndPoint
        Dim listener As Socket
        Dim ClientCount As Integer
        Dim Clients As ArrayList

        Try
            localEndPoint = New IPEndPoint(ipAddress, m_Port)

            ' Create a TCP/IP socket.
            listener = New Socket(localEndPoint.Address.AddressFamily, _
                SocketType.Stream, ProtocolType.Tcp)

            'Declare the socketoption before starting the TCP listener
            If m_NoDelay Then listener.SetSocketOption(SocketOptionLevel.Tcp, SocketOptionName.NoDelay, 1)

        Catch
            RaiseStatusEvent("Server could not be started. Check Port settings.")
            Exit Sub
        End Try

        ClientCount = 0
        Clients = New ArrayList
        Clients.Capacity = 256

        ' Bind the socket to the local endpoint and 
        ' listen for incoming connections.
        Try
            listener.Blocking = False
            ' The server binds to that single address, not to all interfaces.
            listener.Bind(localEndPoint)
            listener.Listen(32)
        Catch
            listener.Close()
            MsgBox.Show("Could not create Server, Port " & m_Port & " is already in use.", "", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Exit Sub
        End Try

        ' Start listening for connections.
        SyncLock Me
            State = "Started"
        End SyncLock

        Console.WriteLine("{0}: listening to port {1}", Dns.GetHostName(), localEndPoint.Port)
        RaiseStatusEvent("Server on Port" & m_Port & " started - Client count: " & ClientCount)
        RaiseConnectionCountEvent(ClientCount)
        While True
            Dim stopServer As Boolean = False
            SyncLock Me
                ' The kill flag is never reset. This thread then shuts down the listener and the
                ' clients as for a stop. Any later multi-client start on this instance ends on its
                ' first pass.
                If m_KillMultiClientServerMode = True Then
                    stopServer = True
                End If
                ' The flag is reset when consumed so that a new StartMultiClientServerMode can
                ' run. A flag set while no server was running stays set and stops the next server
                ' at once.
                If m_StopMultiClientServerMode Then
                    m_StopMultiClientServerMode = False
                    stopServer = True
                End If
            End SyncLock

            If stopServer Then
                ' stop server, shutdown Client connections
                Try
                    ' Shutdown on a listening socket normally throws because it has no
                    ' connection, hence the empty catch.
                    listener.Shutdown(SocketShutdown.Both)
                Catch
                End Try
                listener.Close()
                listener = Nothing
                For i As Integer = 0 To Clients.Count - 1
                    If Not Clients.Item(i) Is Nothing Then

                        CType(Clients.Item(i), TcpSock).tcpSock.Shutdown(SocketShutdown.Both)
                        CType(Clients.Item(i), TcpSock).tcpSock.Close()
                        Console.WriteLine("Client {0} disconnected.", i)
                        ClientCount -= 1
                        RaiseStatusEvent("Client " & CType(Clients.Item(i), TcpSock).tcpClientIP.ToString & " disconnected, client count " & ClientCount)
                        RaiseStatusEvent("remove" & CType(Clients.Item(i), TcpSock).tcpClientIP.ToString)
                        RaiseConnectionCountEvent(ClientCount)
                        Clients.Item(i) = Nothing

                    End If
                Next

                SyncLock Me
                    State = "Stopped"
                End SyncLock
                Console.WriteLine("MultiClientServer on Port " & m_Port & " disposed.")
                RaiseStatusEvent("Server on Port" & m_Port & "stopped.")
                ' -1 tells handlers the server stopped, as opposed to zero connected clients.
                RaiseConnectionCountEvent(-1)
                Exit While
            End If

            ' check incoming connections
            If listener.Poll(0, SelectMode.SelectRead) Then

                Dim newTcp As Boolean = False
                Dim i As Integer
                ' Freed slots are set to Nothing and reused, so a client's index stays fixed while
                ' it is connected. Add returns the index of a new slot. Capacity 256 only
                ' preallocates and is not a limit.
                For i = 0 To Clients.Count - 1
                    If Clients.Item(i) Is Nothing Then
                        Clients.Item(i) = New TcpSock(listener.Accept())
                        newTcp = True
                        Exit For
                    End If
                Next

                If Not newTcp Then
                    i = Clients.Add(New TcpSock(listener.Accept()))
                End If

                Console.WriteLine("Client {0} connected.", i)
                Console.WriteLine(CType(Clients.Item(i), TcpSock).tcpSock.RemoteEndPoint.ToString())

                ClientCount += 1
                SyncLock Me
                    State = "Connected " & ClientCount
                End SyncLock
                RaiseStatusEvent("Client " & CType(Clients.Item(i), TcpSock).tcpClientIP.ToString & " connected, client count " & ClientCount)
                ' The StatusInfo event also carries "add" and "remove" followed by the client IP,
                ' so handlers must tell these apart from plain status text by the prefix.
                RaiseStatusEvent("add" & CType(Clients.Item(i), TcpSock).tcpClientIP.ToString)
                RaiseConnectionCountEvent(ClientCount)
            End If

            SyncLock Me
                ' check outgoing queue
                While m_OutputByteQue.Count > 0
                    Try
                        ' The message is dequeued before sending, so if the send to one client
                        ' throws, the remaining clients miss that message. Items that are not
                        ' Byte() fail the conversion and are dropped.
                        Dim Message As Byte() = m_OutputByteQue.Dequeue()
                        For i As Integer = 0 To Clients.Count - 1
                            'Send message to all Clients
                            If Clients.Item(i) IsNot Nothing Then
                                Clients.Item(i).SendBytes(Message)
                            End If
                        Next
                    Catch
                    End Try
                End While
            End SyncLock

            ' check incoming Client messages 
            For i As Integer = 0 To Clients.Count - 1
                If Not Clients.Item(i) Is Nothing Then
                    ' Poll reports readable both for new data and for a closed connection, so a
                    ' RecvBytes result of 0 or less is taken as a close.
                    If CType(Clients.Item(i), TcpSock).tcpSock.Poll(0, SelectMode.SelectRead) Then

                        Dim Message As Byte() = Nothing
                        If CType(Clients.Item(i), TcpSock).RecvBytes(Message) > 0 Then
                            SyncLock Me
                                m_InputByteQue.Enqueue(Message)
                            End SyncLock
                            RaiseNewMessageEvent(Message)
                        Else
                            ' no activity on pollable read ready means, the Client closed the connection
                            CType(Clients.Item(i), TcpSock).tcpSock.Shutdown(SocketShutdown.Both)
                            CType(Clients.Item(i), TcpSock).tcpSock.Close()
                            Console.WriteLine("Client {0} disconnected.", i)
                            ClientCount -= 1
                            SyncLock Me
                                State = "Connected " & ClientCount
                            End SyncLock
                            RaiseStatusEvent("Client " & CType(Clients.Item(i), TcpSock).tcpClientIP.ToString & " disconnected, client count " & ClientCount)
                            RaiseStatusEvent("remove" & CType(Clients.Item(i), TcpSock).tcpClientIP.ToString)
                            RaiseConnectionCountEvent(ClientCount)
                            Clients.Item(i) = Nothing
                        End If
                    End If
                End If
            Next

            'Impose a break time, otherwise the 3D visualization will stutter a lot
            Threading.Thread.Sleep(2)
        End While

    End Sub

    'Starts a TCP/IP single client server thread
    Private Sub TCPServerSingleClient()
        ' Establish the local endpoint for the socket.

        Dim ipAddress As IPAddress = Nothing
        'Set the IP address of the server to LocalHost
        Try
            For i As Integer = 0 To Dns.GetHostEntry(My.Computer.Name).AddressList.Length - 1
                ' Here IPV6 is ignored 
                If Not Dns.GetHostEntry(My.Computer.Name).AddressList(i).AddressFamily = AddressFamily.InterNetworkV6 Then
                    ipAddress = Dns.GetHostEntry(My.Computer.Name).AddressList(i)
                    Exit For
                End If
            Next
        Catch ex As Exception
            RaiseStatusEvent("Server could not be started. No network connection available.")
            Exit Sub
        End Try
        ' The LocalIp setting, when set, stands for the host's address (e.g. 127.0.0.1).
        If My.Settings.LocalIp <> "" Then ipAddress = IPAddress.Parse(My.Settings.LocalIp)


        Dim localEndPoint As IPEndPoint
        Dim listener As Socket
        Dim Client As TcpSock

        Try
            localEndPoint = New IPEndPoint(ipAddress, m_Port)

            ' Create a TCP/IP socket.
            listener = New Socket(localEndPoint.Address.AddressFamily, _
                SocketType.Stream, ProtocolType.Tcp)
            'Declare the socketoption before starting the TCP listener
            If m_NoDelay Then listener.SetSocketOption(SocketOptionLevel.Tcp, SocketOptionName.NoDelay, 1)

        Catch
            RaiseStatusEvent("Server could not be started. Check Port settings.")
            Exit Sub
        End Try

        Client = Nothing

        ' Bind the socket to the local endpoint and 
        ' listen for incoming connections.
        Try
            listener.Blocking = False
            listener.Bind(localEndPoint)
            listener.Listen(0)
        Catch e As Exception
            listener.Close()
            RaiseStatusEvent("Could not create Server, Port " & m_Port & " is already in use.")
            Exit Sub
        End Try

        ' Start listening for connections.
        SyncLock Me
            State = "Started"
        End SyncLock

        Console.WriteLine("{0}: listening to port {1}", Dns.GetHostName(), localEndPoint.Port)
        RaiseStatusEvent("Server on Port " & m_Port & " started.")
        While True

            SyncLock Me
                ' The flag is reset when consumed. A flag set while no server was running stays
                ' set and stops the next single-client server at once.
                If m_StopSingleClientServerMode Then
                    m_StopSingleClientServerMode = False
                    ' stop server, shutdown Client connection
                    listener.Close()
                    listener = Nothing
                    If Not Client Is Nothing Then
                        Client.tcpSock.Shutdown(SocketShutdown.Both)
                        Client.tcpSock.Close()
                        Client = Nothing
                    End If
                    State = "Stopped"
                    Console.WriteLine("SingleClientServer on Port " & m_Port & " disposed.")
                    Exit While
                End If
            End SyncLock

            ' check incoming connections
            If Client Is Nothing AndAlso listener.Poll(0, SelectMode.SelectRead) Then
                ' The listener is only polled while no client is connected, so further connection
                ' attempts are not accepted until the current client disconnects.
                Client = New TcpSock(listener.Accept())
                SyncLock Me
                    State = "Connected"
                End SyncLock
                Console.WriteLine("Client connected.")
                Console.WriteLine(Client.tcpSock.RemoteEndPoint.ToString())
                RaiseStatusEvent("Client " & Client.tcpClientIP.ToString & " connected to Port " & m_Port & ".")
                RaiseStatusEvent("add" & Client.tcpClientIP.ToString)
            End If

            SyncLock Me
                ' check outgoing queue
                While m_OutputByteQue.Count > 0
                    Try
                        Dim Message As Byte() = m_OutputByteQue.Dequeue()
                        ' With no client connected, SendBytes on Nothing throws and the catch
                        ' drops the message, so queued output is discarded while nobody is
                        ' connected.
                        Client.SendBytes(Message)
                    Catch
                    End Try
                End While
            End SyncLock

            ' check incoming Client messages 
            If Not Client Is Nothing AndAlso Client.tcpSock.Poll(0, SelectMode.SelectRead) Then

                Dim Message As Byte() = Nothing
                If Client.RecvBytes(Message) > 0 Then
                    SyncLock Me
                        m_InputByteQue.Enqueue(Message)
                    End SyncLock
                    RaiseNewMessageEvent(Message)
                Else
                    ' no activity on pollable read ready means, the Client closed the connection
                    Dim ClientIP As String = Client.tcpClientIP.ToString
                    Client.tcpSock.Shutdown(SocketShutdown.Both)
                    Client.tcpSock.Close()
                    Client = Nothing
                    SyncLock Me
                        State = "Disconnected"
                    End SyncLock
                    Console.WriteLine("Client disconnected.")
                    RaiseStatusEvent("Client disconnected")
                    'Remove client ip added in a list
                    RaiseStatusEvent("remove" & ClientIP)
                End If
            End If
            'Impose a break time, otherwise the 3D visualization will stutter a lot
            Threading.Thread.Sleep(2)
        End While
        ' Raised once the lock is released, as a handler on the GUI thread may take it.
        RaiseStatusEvent("Server on Port " & m_Port & " stopped.")

    End Sub

    'Starts a TCP/IP client thread
    Private Sub TCPClient()

        ' Establish the local endpoint for the socket.
        Dim ipAddress As IPAddress = Nothing
        Try
            ' If no address is found, ipAddress stays Nothing and the IPEndPoint constructor below
            ' throws, ending the thread with ClientConnected(False).
            For i As Integer = 0 To Dns.GetHostEntry(My.Computer.Name).AddressList.Length - 1
                ' Here IPV6 is ignored 
                If Not Dns.GetHostEntry(My.Computer.Name).AddressList(i).AddressFamily = AddressFamily.InterNetworkV6 Then
                    ipAddress = Dns.GetHostEntry(My.Computer.Name).AddressList(i)
                    Exit For
                End If
            Next
        Catch ex As Exception
            RaiseStatusEvent("Server could not be started. No network connection available.")
            RaiseClientConnectedEvent(False)
            Exit Sub
        End Try
        ' The LocalIp setting, when set, stands for the host's address (e.g. 127.0.0.1).
        If My.Settings.LocalIp <> "" Then ipAddress = IPAddress.Parse(My.Settings.LocalIp)

        Dim server As Socket
        server = Nothing
        Dim localEndPoint As IPEndPoint

        Try
            localEndPoint = New IPEndPoint(ipAddress, m_Port)

        Catch ex As Exception
            RaiseStatusEvent("Client could not be started. Check Port settings.")
            RaiseClientConnectedEvent(False)
            Exit Sub
        End Try


        Dim avail As Integer = 0
        Dim bytes(1024) As Byte

        SyncLock Me
            State = "Waiting for connection..."
        End SyncLock
        Console.WriteLine("Trying to connect to IP " & m_IP & " on Port " & m_Port)
        RaiseStatusEvent("Waiting for connection...")

        Dim stopped As Boolean = False
        While True
            SyncLock Me
                ' A later StartClientOnlyMode clears the stop flag, so a thread it replaced stops
                ' by itself.
                If m_StopClientOnlyMode OrElse m_TCPClientOnlyModeThread IsNot Threading.Thread.CurrentThread Then
                    ' stop client, shutdown server connection
                    If Not server Is Nothing Then
                        server.Close()
                        server = Nothing
                    End If
                    State = "Stopped"
                    Console.WriteLine("Client on Port " & m_Port & " disposed.")
                    stopped = True
                    Exit While
                End If
            End SyncLock

            ' Connect is retried on every pass until it succeeds or a stop is requested, and
            ' failures are silent. Connect blocks, so a stop request is only seen after it
            ' returns. The socket's address family comes from the local address found above, while
            ' the target is m_IP.
            If server Is Nothing Then
                Try
                    server = New Socket(localEndPoint.Address.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                    If m_NoDelay Then server.SetSocketOption(SocketOptionLevel.Tcp, SocketOptionName.NoDelay, 1)
                    server.Connect(m_IP, m_Port)
                    SyncLock Me
                        State = "Connected"
                    End SyncLock
                    Console.WriteLine("Client connected.")
                    RaiseStatusEvent("Client connected.")
                    RaiseClientConnectedEvent(True)
                Catch ex As Exception
                    If server IsNot Nothing Then server.Close()
                    server = Nothing
                End Try
            End If

            If Not server Is Nothing Then
                ' as the Client is polling, he must check if server is still alive
                Try
                    ' Queued messages are sent only while no unread data is waiting, so output
                    ' stays queued as long as data keeps arriving.
                    If server.Connected And server.Available = 0 Then

                        SyncLock Me
                            ' check outgoing queue
                            While m_OutputByteQue.Count > 0
                                Try
                                    Dim Message As Byte() = m_OutputByteQue.Dequeue()
                                    server.Send(Message)

                                Catch
                                    ' something went wrong?
                                End Try

                            End While
                        End SyncLock

                    End If
                    ' check incoming server messages 
                    If server.Poll(0, SelectMode.SelectRead) Then
                        ' Available is 0 when the server has closed the connection, so Dim
                        ' data(-1) gives an empty array and the Length check below treats it as a
                        ' disconnect. With Available = 5 the array is data(4), five bytes.
                        avail = server.Available
                        Dim data(avail - 1) As Byte
                        avail = server.Receive(data, 0, avail, SocketFlags.None)

                        ' Only the array length decides here, not the count that Receive returned.
                        If data.Length > 0 Then
                            SyncLock Me
                                m_InputByteQue.Enqueue(data)
                            End SyncLock
                            RaiseNewMessageEvent(data)
                        Else
                            server.Close()
                            server = Nothing
                            SyncLock Me
                                State = "Disconnected"
                            End SyncLock
                            Console.WriteLine("Client disconnected.")
                            RaiseStatusEvent("Client disconnected from Server.")
                            RaiseClientConnectedEvent(False)
                            ' After the server closes the connection this thread ends, so
                            ' StartClientOnlyMode must be called again. An exception in the Try
                            ' above instead keeps the loop running and reconnects on the next
                            ' pass.
                            Exit While
                        End If
                    End If
                Catch
                    server.Close()
                    server = Nothing
                    SyncLock Me
                        State = "Disconnected"
                    End SyncLock
                    Console.WriteLine("Client disconnected.")
                    RaiseStatusEvent("Client disconnected")
                    RaiseClientConnectedEvent(False)
                End Try
            End If
            'Impose a break time, otherwise the 3D visualization will stutter a lot
            Threading.Thread.Sleep(2)
        End While
        ' Raised once the lock is released, as a handler on the GUI thread may take it.
        If stopped Then
            RaiseStatusEvent("Client stopped.")
            RaiseClientConnectedEvent(False)
        End If
    End Sub

    Private m_TCPMulitClientServerThread As Threading.Thread
    Private m_StopMultiClientServerMode As Boolean
    Private m_KillMultiClientServerMode As Boolean

    Private m_TCPSingleClientServerThread As Threading.Thread
    Private m_StopSingleClientServerMode As Boolean

    Private m_TCPClientOnlyModeThread As Threading.Thread
    Private m_StopClientOnlyMode As Boolean

    'Add Message to Output Buffer
    Public Sub SendByteMessage(ByVal Message As Object)
        SyncLock Me
            ' Accepts any object, but only Byte() messages are sent. In both server modes the
            ' queue is drained even with no client connected, so messages sent then are lost. In
            ' client mode they wait until a connection exists.
            m_OutputByteQue.Enqueue(Message)
        End SyncLock
    End Sub


End Class
End Namespace
