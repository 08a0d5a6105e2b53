Imports System.Net
Imports System.Net.Sockets

Namespace TcpSock
    ''' <summary>
    ''' One accepted connection of TCPServer: the socket, the client's address, and plain byte
    ''' send and receive on it. TCPServer polls the socket before RecvBytes, so RecvBytes only
    ''' reads what is waiting and never blocks.
    ''' </summary>
    Public Class TcpSock

        Public tcpSock As Socket
        Public tcpClientIP As IPAddress

        Public Sub New(ByVal Sock As Socket)
            tcpSock = Sock
            tcpClientIP = CType(Sock.RemoteEndPoint, IPEndPoint).Address
        End Sub

        'Read all bytes waiting; 0 means the client closed the connection
        Public Function RecvBytes(ByRef Message As Byte()) As Integer
            Dim avail As Integer = tcpSock.Available
            Dim count As Integer = 0
            Dim data(avail - 1) As Byte
            Try
                If avail > 0 Then count = tcpSock.Receive(data, 0, avail, SocketFlags.None)
            Catch
                count = 0
            End Try
            If count < avail Then ReDim Preserve data(count - 1)
            Message = data
            Return count
        End Function

        Public Sub SendBytes(ByVal Message As Byte())
            tcpSock.Send(Message)
        End Sub

    End Class
End Namespace
