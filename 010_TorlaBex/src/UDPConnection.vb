' Moves byte messages over UDP along two separate paths. In the unicast path, StartConnection
' binds a receive socket to the input port and connects a send socket to the target IP and output
' port. A UDPReceiver thread then polls for incoming datagrams every 5 ms and sends whatever
' UDPSendBytes has queued. In the multicast path, StartConnectionMulticast joins a group on the
' local address, and ReceiveUDPMessages blocks on receive with a 2 s timeout. Both paths report
' through NewMessage and StatusInfo, marshalled onto the ISynchronizeInvoke target when one is
' given, and both stop through the shared flag set by StopConnection.
Imports System.Net.Sockets
Imports System.Net
Imports System.Threading
Imports Microsoft.VisualBasic
Imports System.ComponentModel

Public Class UDPConnection
    '(Client)This is a client that is waiting for UDP-messages being sended to this computer on port GLOInputPORT.All those messages will be send to the application
    '(Server)This is a client that is sending UDP-messages over the wire where the port and target ip is given as parameter
    Private m_UDPClient As UdpClient = Nothing
    ''' <summary>
    ''' Used only for sending; Connect fixes its remote endpoint, so Send takes no address.
    ''' </summary>
    Private m_UDPServer As UdpClient = Nothing
    Private m_GLOIP As IPAddress
    Private m_GLOInputPORT As Integer
    Private m_GLOOutputPORT As Integer

    ''' <summary>
    ''' Receive overwrites this with the sender's endpoint on every datagram.
    ''' </summary>
    Private m_RemoteIpEndPoint As New IPEndPoint(IPAddress.Any, 0)
    ''' <summary>
    ''' Holds Byte arrays; callers enqueue under the object lock, and only the UDPReceiver thread
    ''' dequeues.
    ''' </summary>
    Private m_OutputByteQue As New Queue
    Public State As String = "Stopped"

    ''' <summary>
    ''' When Nothing, events are raised directly on whichever thread calls them.
    ''' </summary>
    Private m_sync As ISynchronizeInvoke

    Public Event StatusInfo As Action(Of String)
    Public Event NewMessage As Action(Of Byte())

    ''' <summary>
    ''' StatusInfoEvent is the event's delegate field, Nothing when no handler is attached. Invoke
    ''' runs the handlers synchronously on the sync object's thread, so the worker waits for them;
    ''' any exception from Invoke, such as a disposed target, is swallowed.
    ''' </summary>
    Private Sub RaiseStatusEvent(ByVal Info As String)
        If m_sync Is Nothing OrElse m_sync.InvokeRequired = False Then
            RaiseEvent StatusInfo(Info)
        Else
            If StatusInfoEvent IsNot Nothing Then
                Dim Args() As Object = {Info}
                Try
                    m_sync.Invoke(StatusInfoEvent, Args)
                Catch
                End Try
            End If
        End If
    End Sub

    Private Sub RaiseNewMessageEvent(ByVal Bytes As Byte())
        If m_sync Is Nothing OrElse m_sync.InvokeRequired = False Then
            RaiseEvent NewMessage(Bytes)
        Else
            If NewMessageEvent IsNot Nothing Then
                Dim Args() As Object = {Bytes}
                Try
                    m_sync.Invoke(NewMessageEvent, Args)
                Catch
                End Try
            End If
        End If
    End Sub


    Public Sub New(ByVal sync As ISynchronizeInvoke)
        Me.m_sync = sync
    End Sub

    Private m_UDPReceiveThread As Thread
    ''' <summary>
    ''' Shared by both receive loops; the loop that sees it first clears it and exits.
    ''' </summary>
    Private m_StopUDPConnection As Boolean

    ''' <summary>
    ''' The flag is set only while a receive thread is alive, so a stop request with nothing running
    ''' does not end the next start at once. The method returns without waiting for the thread to
    ''' finish.
    ''' </summary>
    Public Sub StopConnection()
        SyncLock Me
            If (m_UDPReceiveThread IsNot Nothing AndAlso m_UDPReceiveThread.IsAlive) OrElse (m_ThreadReceive IsNot Nothing AndAlso m_ThreadReceive.IsAlive) Then
                m_StopUDPConnection = True
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only queues the bytes; they go out on a later pass of the UDPReceiver loop, and the
    ''' multicast loop never reads this queue.
    ''' </summary>
    Public Sub UDPSendBytes(ByVal bytes() As Byte)
        SyncLock Me
            m_OutputByteQue.Enqueue(bytes)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only stores the ports for RestartConnection; no socket is opened.
    ''' </summary>
    Public Sub SetConnection(ByVal InputPort As Integer, ByVal OutputPort As Integer)
        m_GLOInputPORT = InputPort
        m_GLOOutputPORT = OutputPort
    End Sub

    Public Sub StartConnection(ByVal InputPort As Integer, ByVal OutputPort As Integer, ByVal IP As String)
        Try
            m_UDPClient = New UdpClient()
            ' ReuseAddress must be set before Bind to let other sockets share the input port.
            m_UDPClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            m_UDPClient.Client.Bind(New IPEndPoint(IPAddress.Any, InputPort))
            m_GLOInputPORT = InputPort

            m_GLOIP = IPAddress.Parse(IP)
            m_UDPServer = New UdpClient()
            m_UDPServer.Connect(m_GLOIP.ToString(), OutputPort)
            m_GLOOutputPORT = OutputPort

            m_UDPReceiveThread = New Thread(AddressOf UDPReceiver)
            m_UDPReceiveThread.Name = "UDPReceiverThread on InputPort " & InputPort.ToString & " and OutputPort " & OutputPort.ToString
            m_UDPReceiveThread.Start()
            State = "Started"
            RaiseStatusEvent("UDPReceiver started on InputPort " & InputPort.ToString & " and OutputPort " & OutputPort.ToString)
        Catch ex As Exception
            If m_UDPClient IsNot Nothing Then
                m_UDPClient.Close()
                m_UDPClient = Nothing
            End If
            State = "Stopped"
            RaiseStatusEvent("UDPReceiver failed to start on InputPort " & InputPort.ToString & " and OutputPort " & OutputPort.ToString)
        End Try
    End Sub

    Public Sub RestartConnection()
        If m_UDPReceiveThread Is Nothing OrElse Not m_UDPReceiveThread.IsAlive Then
            Try
                m_UDPClient = New UdpClient(m_GLOInputPORT)
                m_GLOIP = IPAddress.Parse("255.255.255.255")
                m_UDPServer = New UdpClient()
                m_UDPServer.Connect(m_GLOIP.ToString(), m_GLOOutputPORT)
                m_UDPReceiveThread = New Thread(AddressOf UDPReceiver)
                m_UDPReceiveThread.Name = "UDPReceiverThread on InputPort " & m_GLOInputPORT.ToString & " and OutputPort " & m_GLOOutputPORT.ToString
                m_UDPReceiveThread.Start()
                State = "Started"
                RaiseStatusEvent("UDPReceiver started on InputPort " & m_GLOInputPORT.ToString & " and OutputPort " & m_GLOOutputPORT.ToString)
            Catch
                State = "Stopped"
                RaiseStatusEvent("UDPReceiver failed to re-start on InputPort " & m_GLOInputPORT.ToString & " and OutputPort " & m_GLOOutputPORT.ToString)
            End Try
        Else
            RaiseStatusEvent("UDPReceiver still running on InputPort " & m_GLOInputPORT.ToString & " and OutputPort " & m_GLOOutputPORT.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Each pass checks the stop flag, polls without blocking for one datagram, sends every queued
    ''' message and sleeps 5 ms, so at most one datagram is read per pass.
    ''' </summary>
    Private Sub UDPReceiver()
        Do
            'Check for stopp
            SyncLock Me
                If m_StopUDPConnection Then
                    'Reset stop flag
                    m_StopUDPConnection = False
                    Exit Do
                End If
            End SyncLock


            'check udp-messages while queue not empty
            Try
                If (m_UDPClient.Client.Poll(0, SelectMode.SelectRead)) Then
                    ' This array exists only so that bytes is set if Receive throws; a successful
                    ' Receive replaces it with the datagram.
                    Dim bytes(m_UDPClient.Available - 1) As Byte
                    Try
                        bytes = m_UDPClient.Receive(m_RemoteIpEndPoint)
                    Catch
                    End Try
                    If bytes.Length > 0 Then
                        RaiseNewMessageEvent(bytes)
                    End If
                End If
            Catch ex As Exception
            End Try

            'write all udp-messages in queue
            Do While (m_OutputByteQue.Count > 0)
                Dim bytesToSend As Byte()
                Try
                    SyncLock Me
                        bytesToSend = CType(m_OutputByteQue.Dequeue, Byte())
                    End SyncLock
                    ' Each queued array becomes one datagram; a failed send drops that array and
                    ' the loop moves on to the next.
                    m_UDPServer.Send(bytesToSend, bytesToSend.Length)


                Catch
                End Try
            Loop

            'wait 5 ms
            Thread.Sleep(5)
        Loop

        ' Both sockets are closed only after the loop ends, so the thread owns them while it runs.
        If m_UDPClient IsNot Nothing Then
            m_UDPClient.Close()
            m_UDPClient = Nothing
        End If
        If m_UDPServer IsNot Nothing Then
            m_UDPServer.Close()
            m_UDPServer = Nothing
        End If
        SyncLock Me
            State = "Stopped"
        End SyncLock
        RaiseStatusEvent("UDPReceiver stopped on InputPort " & m_GLOInputPORT.ToString & " and OutputPort " & m_GLOOutputPORT.ToString)

    End Sub


    Private m_GroupEP As IPEndPoint
    Private m_Groupadr As IPAddress
    Private m_InPort As Integer
    ''' <summary>
    ''' Created with the object so that StartConnectionMulticast always has an instance to close
    ''' first.
    ''' </summary>
    Private m_receivingUdpClient As UdpClient = New Global.System.Net.Sockets.UdpClient()
    Private m_ThreadReceive As Thread

    Public Sub StartConnectionMulticast(ByVal InputPort As Integer, ByVal IP As String)
        Try
            If m_receivingUdpClient IsNot Nothing Then
                m_receivingUdpClient.Close()
            End If
            m_InPort = InputPort

            m_receivingUdpClient = New UdpClient()
            m_receivingUdpClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
            ' Binds to TorlaBex.LocalIpString, not to all interfaces, and then joins the group
            ' given by IP.
            Dim localEp As Net.IPEndPoint = New Net.IPEndPoint(Net.IPAddress.Parse(TorlaBex.LocalIpString), InputPort)
            m_receivingUdpClient.Client.Bind(localEp)
            m_Groupadr = IPAddress.Parse(IP)
            m_GroupEP = New IPEndPoint(m_Groupadr, m_InPort)
            m_receivingUdpClient.JoinMulticastGroup(m_Groupadr)

            m_ThreadReceive = New Thread(AddressOf Me.ReceiveUDPMessages)
            m_ThreadReceive.Start()
            State = "Started"
            RaiseStatusEvent("UDPReceiver started on InputPort " & m_InPort.ToString)
        Catch ex As Exception
            State = "Stopped"
            RaiseStatusEvent("UDPReceiver failed to start on InputPort " & m_InPort.ToString)
        End Try
    End Sub


    Public Sub RestartMulticast()

        Try
            If m_receivingUdpClient IsNot Nothing Then
                m_receivingUdpClient.Close()
            End If


            ' Rebinds on all interfaces through the constructor and reuses the stored group
            ' address and port.
            m_receivingUdpClient = New UdpClient(m_InPort)
            m_GroupEP = New IPEndPoint(m_Groupadr, m_InPort)
            m_receivingUdpClient.JoinMulticastGroup(m_Groupadr)

            m_ThreadReceive = New Thread(AddressOf Me.ReceiveUDPMessages)
            m_ThreadReceive.Start()
            State = "Started"
            RaiseStatusEvent("UDPReceiver started on InputPort " & m_InPort.ToString)
        Catch ex As Exception
            State = "Stopped"
            RaiseStatusEvent("UDPReceiver failed to re-start on InputPort " & m_InPort.ToString)
        End Try



    End Sub

    ''' <summary>
    ''' Receive blocks for up to 2000 ms; a timeout throws, is caught and loops back, so the stop
    ''' flag is checked again at least about every 2 s. On stop, the group is left and the socket
    ''' closed while the lock is held.
    ''' </summary>
    Private Sub ReceiveUDPMessages()

        Do
            'Check for stopp
            SyncLock Me
                If m_StopUDPConnection Then
                    'Reset stop flag
                    m_StopUDPConnection = False
                    Try
                        m_receivingUdpClient.DropMulticastGroup(m_Groupadr)
                        m_receivingUdpClient.Close()
                        m_receivingUdpClient = Nothing
                    Catch ex As Exception

                    End Try

                    Exit Do
                End If
            End SyncLock

            'check udp-messages while queue not empty
            Try

                m_receivingUdpClient.Client.ReceiveTimeout = 2000
                Dim bytes() As Byte = m_receivingUdpClient.Receive(m_GroupEP)

                RaiseNewMessageEvent(bytes)
                'wait 2 ms
                Thread.Sleep(2)

            Catch ex As Exception

            End Try


        Loop

        SyncLock Me
            State = "Stopped"
        End SyncLock
        RaiseStatusEvent("UDPReceiver stopped on InputPort " & m_InPort.ToString)

    End Sub

End Class
