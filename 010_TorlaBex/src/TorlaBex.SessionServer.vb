' Links this editing form to remote display stations over the network: UDP datagrams find and
' invite stations, and a TCP session carries commands to them and mask images back. Stations are
' invited by UDP datagrams on port 50010, sent to the configured broadcast address, which ask a
' given IPID to connect back to the multi-client TCP server on port 50012. After that, each Update
' method frames one text command as "[STX]IPID,Command,args[ETX]" for connectedIPID and hands it
' to TCPServer. Incoming TCP bytes are routed by ServerReceiveMode: text goes to the ASCII packet
' parser, while MaskBytes mode fills a fixed-size pixel buffer and applies it to the mask canvas
' once it is full.
Imports _3DTools
Imports System.Net.Sockets
Imports System.Net
Imports System.Text
Imports Emgu.CV
Imports System.Globalization.CultureInfo
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports TorlaBex.TcpSock
Imports BitmapProcessing

Partial Public Class TorlaBex
    Inherits Form

    ''' <summary>
    ''' Used here only by UpdateMaskBitmap, which sends its header and pixel buffer through this
    ''' object rather than through TCPServer.
    ''' </summary>
    Public TCPClient As TcpSock.TCPServer
    ''' <summary>
    ''' Scratch values overwritten by every UDPSend call; they hold the destination and payload of
    ''' the most recent datagram.
    ''' </summary>
    Private m_GLOIP As IPAddress
    Private m_GLOINPORT As Integer
    Private m_sendbytes() As Byte
    Public TCPServer As TcpSock.TCPServer
    ''' <summary>
    ''' IPID written at the start of every Update command; DisconnectToClient and
    ''' DisconnectAllClients set it to "".
    ''' </summary>
    Public connectedIPID As String
    ''' <summary>
    ''' Pixel size of the connected station, used by UpdateInP and UpdateOutP to turn warp
    ''' coordinates into station pixels.
    ''' </summary>
    Public ConnectedResolution As Size

    'New Server===============
    Private ServerMaskSize As Size
    ''' <summary>
    ''' Next write position in ServerMaskBytes, kept between calls because a mask can arrive split
    ''' over several TCP reads.
    ''' </summary>
    Private ServerMaskIndex As Integer
    ''' <summary>
    ''' Must hold ServerMaskSize.Width * ServerMaskSize.Height * 4 bytes, because decoding reads
    ''' four bytes per pixel.
    ''' </summary>
    Private ServerMaskBytes() As Byte

    '===Warp Hotkeys

    'Backup Grid

    Public Sub ConnectToClient(ipid As String)
        ' Only IPIDs not yet in SessionCollection are invited. The server is started on port 50012
        ' if stopped, before the invitation goes out, so it is listening when the station connects
        ' back.
        If SessionCollection.Contains(ipid) = False Then
            If TCPServer.State = "Stopped" Then TCPServer.StartMultiClientServerMode(50012, True)
            ' LocalIpString tells the station which address to connect to.
            UDPSend(BytesConverter.MessageToBytes($"[STX]{ipid},TCPConnect,{LocalIpString}[ETX]"), 50010)
        End If
    End Sub
    ''' <summary>
    ''' Invites every IPID in WarpIPcollection. There is no SessionCollection check here, so
    ''' stations already in a session receive the request again.
    ''' </summary>
    Public Sub ConnectAllClients()
        If TCPServer.State = "Stopped" Then TCPServer.StartMultiClientServerMode(50012, True)
        For Each ipid As String In WarpIPcollection
            UDPSend(BytesConverter.MessageToBytes($"[STX]{ipid},TCPConnect,{LocalIpString}[ETX]"), 50010)
        Next
    End Sub

    ''' <summary>
    ''' Announces this machine's IPID on port 50010 at each tick. Exceptions are discarded, so a
    ''' failed send leaves later ticks unaffected.
    ''' </summary>
    Private Sub TimerUDP_Tick(sender As Object, e As EventArgs) Handles TimerUDP.Tick

        Try
            Dim iP = IPAddress.Parse("224.224.224.224")
            Dim Message = $"[STX]IPIDInfo,{LocalIpIDString}[ETX]"
            UDPSend(BytesConverter.MessageToBytes(Message), 50010)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Encodes the text as ASCII, so characters outside ASCII are sent as '?'. Connect on the
    ''' shared UdpClient only sets its default remote endpoint, so each call retargets it to the
    ''' broadcast address and given port before sending. Every exception, including a malformed
    ''' BroadcastIp setting, is discarded.
    ''' </summary>
    Public Sub UDPSend(message As String, port As Integer)
        Try
            ' The BroadcastIp setting, by default the limited broadcast address, reaches every
            ' host on the local segment without knowing display addresses in advance.
            m_GLOIP = IPAddress.Parse(My.Settings.BroadcastIp)
            m_GLOINPORT = port
            m_sendbytes = Encoding.ASCII.GetBytes(message)
            m_udpClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)

            m_udpClient.Connect(m_GLOIP, m_GLOINPORT)
            m_udpClient.Send(m_sendbytes, m_sendbytes.Length)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sends the bytes as given. Callers here pass the output of BytesConverter.MessageToBytes.
    ''' </summary>
    Public Sub UDPSend(message As Byte(), port As Integer)
        Try
            m_GLOIP = IPAddress.Parse(My.Settings.BroadcastIp)
            m_GLOINPORT = port
            m_sendbytes = message
            m_udpClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)

            m_udpClient.Connect(m_GLOIP, m_GLOINPORT)
            m_udpClient.Send(m_sendbytes, m_sendbytes.Length)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Status text from the server is accepted and ignored.
    ''' </summary>
    Private Sub TCPServerStatus(msg As String)
    End Sub

    ''' <summary>
    ''' msg is a connection count, with -1 as a separate state. For example, 3 shows the connected
    ''' icon, 0 shows waiting, and -1 shows none. Any value below -1 clears isConnected and leaves
    ''' the icon unchanged. Each Try keeps a failed icon update from escaping the handler.
    ''' </summary>
    Private Sub TCPServerConnectionCount(msg As Integer)
        ' Remote updates are mirrored while at least one station is connected.
        isConnected = msg > 0
        If msg > 0 Then
            Try
                toolbox.picNetStat.BackgroundImage = My.Resources.connected
            Catch ex As Exception
            End Try
        ElseIf msg = 0 Then
            Try
                toolbox.picNetStat.BackgroundImage = My.Resources.waiting
            Catch ex As Exception
            End Try
        ElseIf msg = -1 Then
            Try
                toolbox.picNetStat.BackgroundImage = My.Resources.none
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub DisconnectToClient(ipid As String)
        ' The target station is named by the IPID at the start of the payload. connectedIPID is
        ' cleared whichever station was named.
        TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & ipid & ",TCPDisconnect[ETX]"))
        connectedIPID = ""

        ' Removing the IPID lets ConnectToClient invite it again later.
        If SessionCollection.Contains(ipid) Then
            SessionCollection.Remove(ipid)
        End If
    End Sub
    Public Sub DownloadInfoToClient(ipid As String)
        ' CloseDialogs is sent before DownloadInfo, so the station receives them in that order.
        TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & ipid & ",CloseDialogs[ETX]"))
        TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & ipid & ",DownloadInfo[ETX]"))
    End Sub
    Public Sub DisconnectAllClients()
        ' Every station in WarpIPcollection is told to disconnect, then all session records are
        ' cleared together.
        For Each ipid As String In WarpIPcollection
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & ipid & ",TCPDisconnect[ETX]"))
        Next
        connectedIPID = ""
        SessionCollection.Clear()
    End Sub

    ''' <summary>
    ''' Scales from warp space to station pixels, while the grid indices ix and iy pass through
    ''' unchanged. For example, with WarpWidth 1000 and a station 1920 wide, x = 250 becomes 480 and
    ''' is sent as "480.00000". InvariantCulture keeps the decimal point a period; a comma separator
    ''' would split the value into two fields.
    ''' </summary>
    Public Sub UpdateInP(ix As Integer, iy As Integer, x As Double, y As Double)
        x = (x / WarpWidth) * ConnectedResolution.Width
        y = (y / WarpHeight) * ConnectedResolution.Height

        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetFFD," & ix & "," & iy & "," & x.ToString("0.00000", InvariantCulture) & "," & y.ToString("0.00000", InvariantCulture) & "[ETX]"))
        End If
    End Sub

    ''' <summary>
    ''' Uses the same scaling as UpdateInP, but sends a SetMesh command.
    ''' </summary>
    Public Sub UpdateOutP(ix As Integer, iy As Integer, x As Double, y As Double)
        x = (x / WarpWidth) * ConnectedResolution.Width
        y = (y / WarpHeight) * ConnectedResolution.Height

        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetMesh," & ix & "," & iy & "," & x.ToString("0.00000", InvariantCulture) & "," & y.ToString("0.00000", InvariantCulture) & "[ETX]"))
        End If
    End Sub

    ''' <summary>
    ''' The Boolean is concatenated as "True" or "False".
    ''' </summary>
    Public Sub UpdateInPSelection(ix As Integer, iy As Integer, selected As Boolean)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SelectFFD," & ix & "," & iy & "," & selected & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateOutPSelection(ix As Integer, iy As Integer, selected As Boolean)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SelectMesh," & ix & "," & iy & "," & selected & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateOutPDeactivation(ix As Integer, iy As Integer, selected As Boolean)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",DeactivateMesh," & ix & "," & iy & "," & selected & "[ETX]"))
        End If
    End Sub

    ''' <summary>
    ''' u and v are sent unscaled with five decimals, unlike the warp coordinates in UpdateInP.
    ''' </summary>
    Public Sub UpdateMaskPaint(u As Double, v As Double)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",MaskPaint," & u.ToString("0.00000", InvariantCulture) & "," & v.ToString("0.00000", InvariantCulture) & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateMovePaint(u As Double, v As Double)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",MovePaint," & u.ToString("0.00000", InvariantCulture) & "," & v.ToString("0.00000", InvariantCulture) & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateFillPaint(u As Double, v As Double)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",FillPaint," & u.ToString("0.00000", InvariantCulture) & "," & v.ToString("0.00000", InvariantCulture) & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateShowPaint(show As Boolean)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",ShowPaint," & show & "[ETX]"))
        End If
    End Sub


    ''' <summary>
    ''' The brush size is sent with five decimals in invariant format.
    ''' </summary>
    Public Sub UpdateBrushSize(u As Double)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",BrushSize," & u.ToString("0.00000", InvariantCulture) & "[ETX]"))
        End If
    End Sub

    ''' <summary>
    ''' The mode text is inserted verbatim, so a comma inside it would become an extra field.
    ''' </summary>
    Public Sub UpdateBrushMode(mode As String)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",BrushMode," & mode & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateBrushtype(type As String)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",BrushType," & type & "[ETX]"))
        End If
    End Sub

    ''' <summary>
    ''' The mesh resolution is sent as two plain integers.
    ''' </summary>
    Public Sub UpdateOutPResolution(x As Integer, y As Integer)
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",MeshRes," & x & "," & y & "[ETX]"))
        End If
    End Sub

    ''' <summary>
    ''' This command and the other argument-free ones below send only the command name after the
    ''' IPID.
    ''' </summary>
    Public Sub UpdateShowMask()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",ShowMask[ETX]"))
        End If
    End Sub

    Public Sub UpdateShowTexture()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",ShowTexture[ETX]"))
        End If
    End Sub

    Public Sub UpdateTextureMode()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",TextureMode[ETX]"))
        End If
    End Sub

    Public Sub UpdateWireframeMode()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",WireframeMode[ETX]"))
        End If
    End Sub

    Public Sub UpdateGridColour()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            ' Sends the R, G and B bytes of Swire.Color as decimals from 0 to 255. Alpha is not
            ' sent.
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",GridColour," & Swire.Color.R & "," & Swire.Color.G & "," & Swire.Color.B & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateBGColour()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            ' Uses this form's BackColor.
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",BGColour," & BackColor.R & "," & BackColor.G & "," & BackColor.B & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateShowIP()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",ShowIP[ETX]"))
        End If
    End Sub

    Public Sub UpdateHideIP()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",HideIP[ETX]"))
        End If
    End Sub
    Public Sub UpdateSetScreenID()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            ' Sends the current ScreenID value as text.
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetScreenID," & ScreenID & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateShowScreenID()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",ShowScreenID[ETX]"))
        End If
    End Sub

    Public Sub UpdateHideScreenID()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",HideScreenID[ETX]"))
        End If
    End Sub

    Public Sub UpdateShowBorder()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",ShowBorder[ETX]"))
        End If
    End Sub

    Public Sub UpdateHideBorder()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",HideBorder[ETX]"))
        End If
    End Sub

    Public Sub UpdateShowFFD()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",ShowFFD[ETX]"))
        End If
    End Sub

    Public Sub UpdateHideFFD()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",HideFFD[ETX]"))
        End If
    End Sub

    Public Sub UpdateShowMesh()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",ShowMesh[ETX]"))
        End If
    End Sub

    Public Sub UpdateHideMesh()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",HideMesh[ETX]"))
        End If
    End Sub

    Public Sub UpdateSetDefaultTexture()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetDefaultTexture[ETX]"))
        End If
    End Sub

    Public Sub UpdateSetZoomValue()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            ' Zfactor is sent with five decimals in invariant format.
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetZoomValue," & Zfactor.ToString("0.00000", InvariantCulture) & "[ETX]"))
        End If
    End Sub
    Public Sub UpdateSetAspectValue()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetAspectValue," & Aspectfactor.ToString("0.00000", InvariantCulture) & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateSetXYOffset()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            ' Despite the name, three values are sent, including ZOffset.
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetXYOffset," & XOffset.ToString("0.00000", InvariantCulture) & "," & YOffset.ToString("0.00000", InvariantCulture) & "," & ZOffset.ToString("0.00000", InvariantCulture) & "[ETX]"))
        End If
    End Sub

    Public Sub UpdateSetMaskWhite()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetMaskWhite[ETX]"))
        End If
    End Sub

    Public Sub UpdateSetMaskBlack()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetMaskBlack[ETX]"))
        End If
    End Sub

    Public Sub UpdateSetMaskInv()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",SetMaskInv[ETX]"))
        End If
    End Sub

    Public Sub UpdateCloseClient()
        If connectedIPID IsNot Nothing Or connectedIPID = "" Then
            ' Sends the EXIT command to the connected station.
            TCPServer.SendByteMessage(BytesConverter.MessageToBytes("[STX]" & connectedIPID & ",EXIT[ETX]"))
        End If
    End Sub

    ''' <summary>
    ''' Sends a header with the target and the ICMask size, then the raw rendered pixels. The header
    ''' comes first so the receiver can size its buffer before the bytes arrive. For example, an 800
    ''' x 600 mask gives a stride of 3200 and a 1,920,000-byte payload.
    ''' </summary>
    Public Sub UpdateMaskBitmap(target As String)
        Dim Header As String = ""
        Header = $"{target},MaskBitmap,{MaskCanvas.ICMask.Width},{MaskCanvas.ICMask.Height}[ETX]"
        TCPClient.SendByteMessage(BytesConverter.MessageToBytes(Header))

        ' Forcing a collection and waiting for finalizers frees memory still held by earlier
        ' bitmaps before the large new allocation.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        Dim tbm = New System.Windows.Media.Imaging.RenderTargetBitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height),
                                                       96, 96, System.Windows.Media.PixelFormats.Pbgra32)
        tbm.Render(MaskCanvas.ICMask)

        ' Pbgra32 uses four bytes per pixel, so the buffer holds Height * Width * 4 bytes, and its
        ' upper bound is that count minus one.
        Dim ByteArray((MaskCanvas.ICMask.Height * MaskCanvas.ICMask.Width * 4) - 1) As Byte
        Dim stride As Integer = MaskCanvas.ICMask.Width * 4
        tbm.CopyPixels(ByteArray, stride, 0)

        'Create_Bitmap_From_ByteArray
        Dim Newbmpp = New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
        Dim fbp As New FastBitmap(Newbmpp)
        Dim pixelIndex As Integer

        fbp.LockImage()

        For y As Integer = 0 To CInt(tbm.Height - 1)
            For x As Integer = 0 To CInt(tbm.Width - 1)
                pixelIndex = CInt((y * MaskCanvas.ICMask.Width * 4) + (x * 4))
                fbp.SetPixel(x, y, Color.FromArgb(255, ByteArray(pixelIndex), ByteArray(pixelIndex + 1), ByteArray(pixelIndex + 2)))
            Next
        Next

        fbp.UnlockImage()
        ' The buffer is sent in Pbgra32 order (B, G, R, premultiplied A), which is the layout
        ' ServerReceiveMaskBytes decodes.
        TCPClient.SendByteMessage(ByteArray)

        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Dispatches on ServerReceiveMode. MaskBytes mode must only be entered after ServerMaskSize
    ''' and a correctly sized ServerMaskBytes are set and the index is zero. Bytes arriving under
    ''' any other mode value are dropped.
    ''' </summary>
    Private Sub NewTCPServerMessage(bytes() As Byte)
        Select Case ServerReceiveMode
            Case ReceiveMode.ASCII
                ServerParseFragmentedASCIIPackets(bytes)
            Case ReceiveMode.MaskBytes
                ServerReceiveMaskBytes(bytes)
        End Select
    End Sub
    ''' <summary>
    ''' Copies bytes into the buffer one by one. The mask is decoded only when the index reaches the
    ''' buffer length, which may happen several calls after the transfer began.
    ''' </summary>
    Private Sub ServerReceiveMaskBytes(Rbytes() As Byte)
        For Each _b As Byte In Rbytes
            ServerMaskBytes(ServerMaskIndex) = _b
            ServerMaskIndex += 1
            If ServerMaskIndex = ServerMaskBytes.Length Then
                ' Switching back to ASCII first means the next TCP read is parsed as text again.
                ServerReceiveMode = ReceiveMode.ASCII
                Dim btm As New Bitmap(ServerMaskSize.Width, ServerMaskSize.Height)
                Dim fb As New FastBitmap(btm)
                Dim ind As Integer = 0
                fb.LockImage()
                For y As Integer = 0 To ServerMaskSize.Height - 1
                    For x As Integer = 0 To ServerMaskSize.Width - 1
                        ' Each pixel takes four bytes in B, G, R, A order, as the sender's Pbgra32
                        ' copy holds them, row by row from the top left. ind advances by 4, so the
                        ' last pixel reads indices Length - 4 to Length - 1.
                        fb.SetPixel(x, y, Color.FromArgb(ServerMaskBytes(ind + 3), ServerMaskBytes(ind + 2), ServerMaskBytes(ind + 1), ServerMaskBytes(ind)))
                        ind += 4
                    Next
                Next
                fb.UnlockImage()
                ' Stretches the received image to the canvas size. For example, a 400 x 300 mask
                ' drawn onto an 800 x 600 canvas is doubled on each axis.
                Dim scaledMask = New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
                Graphics.FromImage(scaledMask).DrawImage(btm, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
                MaskCanvas.ApplyMaskToBG(scaledMask)

                'Non-Essential steps
                ServerMaskIndex = 0
                ' After this reset, a new transfer needs a fresh array of Width * Height * 4 bytes
                ' before MaskBytes mode is entered, since the placeholder holds only one byte.
                ServerMaskBytes = New Byte() {0}

                'Clear Bytes
                System.GC.Collect()
                System.GC.WaitForPendingFinalizers()
                Exit Sub
            End If
        Next
    End Sub

End Class
