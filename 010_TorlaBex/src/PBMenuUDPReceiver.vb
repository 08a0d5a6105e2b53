' Listens for UDP text datagrams on port 49998 on a background thread. PBRemoting commands become
' a StatusInfoReceived event on the GUI thread. StartRemoting opens the socket and sets
' m_isConnected before starting receiveMessages, and StopRemoting clears the flag and tears both
' down. Each datagram is scanned for text between parentheses, and matching commands are
' marshalled through Invoke.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class PBMenuUDPReceiver
    Inherits System.Windows.Forms.UserControl
#Region " Receiver Variables "
    Private m_isConnected As Boolean
    Private m_receivingUdpClient As UdpClient
    Private m_RemoteIpEndPoint As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)
    Private m_ThreadReceive As Thread
#End Region

#Region " StatusInfo Event "
    Public Event StatusInfoReceived(ByVal sender As Object, ByVal e As Object)
    Private Delegate Sub DoEventsSub(ID As Integer, Info As Object)

    ''' <summary>
    ''' ID 1 is the only case handled; it raises the event with the string array built in
    ''' CheckCommand.
    ''' </summary>
    Private Sub DoEvents(ID As Integer, Info As Object)
        'Runs on GUI Thread
        Select Case ID
            Case 1
                RaiseEvent StatusInfoReceived(Me, Info)
        End Select
    End Sub
#End Region


#Region " Methods "
    Public Sub StartRemoting()
        If Not m_isConnected Then
            Try
                ' If the port cannot be bound, the exception is swallowed and m_isConnected stays
                ' False.
                m_receivingUdpClient = New UdpClient(49998)
                ' Set before the thread starts: the thread leaves at once while it is False.
                m_isConnected = True
                m_ThreadReceive = New Thread(AddressOf receiveMessages)
                m_ThreadReceive.Start()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub StopRemoting()
        Try
            m_isConnected = False
            ' Errors are ignored, so calling this before StartRemoting raises nothing.
            m_ThreadReceive.Abort()
            m_receivingUdpClient.Close()
        Catch
        End Try
    End Sub

#End Region


#Region " Receiver Methods "
    ''' <summary>
    ''' Kept across datagrams, so a command opened by '(' in one datagram continues into the next.
    ''' </summary>
    Dim writestate As Boolean
    Private Sub receiveMessages()
        While True
            Try
                If Not m_isConnected Then Exit While
                ' The 5-second timeout makes Receive throw now and then, which lets the loop
                ' re-check m_isConnected. All errors are swallowed and the loop goes on.
                m_receivingUdpClient.Client.ReceiveTimeout = 5000
                Dim I_recbytes() As Byte = m_receivingUdpClient.Receive(m_RemoteIpEndPoint)
                updateRemote(I_recbytes)
            Catch ex As Exception

            End Try
        End While
    End Sub

    Private Sub updateRemote(ByVal rbytes() As Byte)
        Dim message As String = System.Text.Encoding.ASCII.GetString(rbytes)
        Dim binp As Char
        Dim command As String = ""
        ' '(' and ')' are never added: writestate is set after the append and cleared before it.
        ' So 'x(PBRemoting,1,2)y' yields 'PBRemoting,1,2'.
        For s As Int16 = 0 To message.Length - 1
            binp = message.Substring(s, 1)
            If binp = ")" Then
                CheckCommand(command)
                command = ""
                writestate = False
            End If
            If writestate Then command &= binp
            If binp = "(" Then writestate = True
        Next
    End Sub

    Private Sub CheckCommand(ByVal message As String)
        Dim DoEventsSub_ As New DoEventsSub(AddressOf DoEvents)
        Dim commands() As String = message.Split(",")

        ' The array has one more slot than there are split fields. With exactly ten fields the
        ' last entry passed on is Nothing; with fewer, the index throws and the catch drops the
        ' command.
        Dim ncommands(commands.Length) As String
        Dim ncommandsc As Integer = 0
        For Each newcommand As String In commands
            ncommands(ncommandsc) = newcommand
            ncommandsc += 1
        Next


        If ncommands(0) = "PBRemoting" Then
            Try
                Dim rtcommands() As String = {ncommands(1), ncommands(2), ncommands(3), ncommands(4), ncommands(5), ncommands(6), ncommands(7), ncommands(8), ncommands(9), ncommands(10)}
                Me.Invoke(DoEventsSub_, 1, rtcommands)
            Catch
            End Try
        End If
    End Sub



#End Region

End Class
