Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Globalization
Imports System.Management
Imports Elvozo.Common.Cameras
Imports Elvozo.Visuals
Imports System.Windows.Media.Media3D

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Kept as a field, unlike its local counterpart in NewUDPMessage, so a frame opened by an STX
    ''' in one TCP chunk keeps filling from the next chunk.
    ''' </summary>
    Private m_TCPClientStartwrite As Boolean
    Private m_TCPClientStopwrite As Boolean

    ''' <summary>
    ''' Setting this to False calls the deselect routines for both InP and OutP. Setting it to True
    ''' only stores the flag.
    ''' </summary>
    Public Property UseSoftSelection As Boolean
        Get
            Return m_UseSoftSelection
        End Get
        Set(ByVal value As Boolean)
            m_UseSoftSelection = value
            If value = False Then deselectSoftInP()
            If value = False Then deselectSoftOutP()
        End Set
    End Property

#Region "original4"

#End Region
#Region "Output"
    'the Output control poiunts structure


#End Region

#Region "Screen"

#End Region

#Region "screen"

#End Region

#Region "TCP"

    ''' <summary>
    ''' Rebuilds comma-separated text commands from TCP chunks. Bytes between STX (2) and ETX (3)
    ''' are gathered in m_TCPClientIByte, and each ETX decodes, splits and runs one command. The
    ''' buffer, index and start flag are fields, so a command split over several chunks is still
    ''' joined. Bytes outside a frame are ignored. NewTCPServerMessage calls this while
    ''' ServerReceiveMode is ASCII.
    ''' </summary>
    Private Sub ServerParseFragmentedASCIIPackets(ByVal Rbytes As Byte())
        For b = 0 To Rbytes.Length - 1
            ' A second STX before an ETX sets the flag again but keeps the bytes gathered so far.
            If Rbytes(b) = 2 Then
                m_TCPClientStartwrite = True
                m_TCPClientStopwrite = False
            ElseIf Rbytes(b) = 3 Then
                m_TCPClientStartwrite = False
                m_TCPClientStopwrite = True
                m_TCPClientOutstring = ""
                ' Code page 1252 maps each byte to one character, so only the filled part of the
                ' buffer is decoded, giving m_TCPClientIIndex characters.
                m_TCPClientOutstring = System.Text.Encoding.GetEncoding(1252).GetString(m_TCPClientIByte, 0, m_TCPClientIIndex)
                Dim ResultString() As String = m_TCPClientOutstring.Split(","c)
                'remove whitespace 
                Dim Count1 As Integer = ResultString.Length
                ' mList has one more slot than there are fields, and that last slot stays Nothing.
                ' For "Server,ShowGrid", Count1 is 2 and mList holds "Server", "ShowGrid" and
                ' Nothing, so reading one index past the last field gives Nothing rather than an
                ' exception.
                Dim mList(Count1) As String
                Array.Clear(mList, 0, Count1)
                Dim Count2 As Integer = 0
                For Each item In ResultString
                    mList(Count2) = item.Trim
                    Count2 += 1
                Next

                'process data
                If mList.Length > 1 Then
                    ' The first field must be "Server", the second names the command, and later
                    ' fields are its arguments. Unknown commands match no Case and do nothing.
                    Select Case mList(0)
                        Case "Server"
                            Select Case mList(1)
                                Case "InitConnection"
                                    ' Collection.Add throws on a duplicate key, so an IPID already
                                    ' in SessionCollection is ignored. Exit Select leaves only the
                                    ' inner Select.
                                    If SessionCollection.Contains(mList(2)) Then Exit Select
                                    SessionCollection.Add(mList(2), mList(2))

                                    ' RemoteList is refreshed after each change to
                                    ' SessionCollection.
                                    RemoteList.InitSessionMember()
                                Case "ExitConnection"
                                    ' Collection.Remove throws for a missing key, hence this
                                    ' check.
                                    If SessionCollection.Contains(mList(2)) = False Then Exit Select
                                    SessionCollection.Remove(mList(2))

                                    RemoteList.InitSessionMember()
                                Case "TCPDisconnect"
                                    TCPClient.StopClientOnlyMode()
                                Case "ShowTexture"
                                    ShowTexture()
                                    changesmade = True
                                Case "ShowGrid"
                                    ShowGrid()
                                    changesmade = True
                                Case "ShowFFD"
                                    toolbox.cbxFFD.Checked = True
                                    doDrawFFD = True
                                    ShowFFDWire()
                                    changesmade = True
                                Case "HideFFD"
                                    toolbox.cbxFFD.Checked = False
                                    doDrawFFD = False
                                    HideFFDWire()
                                    changesmade = True
                                Case "ShowMesh"
                                    toolbox.cbxMesh.Checked = True
                                    doDrawMesh = True
                                    ShowWire()
                                    changesmade = True
                                Case "HideMesh"
                                    toolbox.cbxMesh.Checked = False
                                    doDrawMesh = False
                                    HideWire()
                                    changesmade = True
                                Case "SetFFD"
                                    ' The fields are ix, iy, x and y with '.' decimals, and the
                                    ' values are stored as given with no conversion. Any bad index
                                    ' or number is swallowed. If y fails to parse, x has already
                                    ' been written.
                                    Try
                                        InP(CInt(mList(2)), CInt(mList(3))).x = Double.Parse(mList(4), CultureInfo.InvariantCulture)
                                        InP(CInt(mList(2)), CInt(mList(3))).y = Double.Parse(mList(5), CultureInfo.InvariantCulture)
                                        changesmade = True
                                    Catch ex As Exception
                                    End Try

                                Case "SetMesh"
                                    Try
                                        OutP(CInt(mList(2)), CInt(mList(3))).xoffset = Double.Parse(mList(4), CultureInfo.InvariantCulture)
                                        OutP(CInt(mList(2)), CInt(mList(3))).yoffset = Double.Parse(mList(5), CultureInfo.InvariantCulture)
                                        changesmade = True
                                    Catch ex As Exception
                                    End Try

                                ' ResetMeshPoint and ResetFFDPoint divide by this size, so it
                                ' needs to arrive before them.
                                Case "SetResolutionTorlaBex"
                                    ConnectedResolution = New System.Drawing.Size(CInt(mList(2)), CInt(mList(3)))
                                Case "ResetMeshResolution"
                                    ' The undo buffer is reset before the grid size changes.
                                    ' Setting a NumericUpDown Value outside its Minimum and
                                    ' Maximum throws.
                                    InitUndoBuffer()
                                    ResolutionX = CInt(mList(2))
                                    ResolutionY = CInt(mList(3))
                                    toolbox.numResX.Value = ResolutionX
                                    toolbox.numResY.Value = ResolutionY
                                Case "ResetFFD"
                                    UpdateGrid.UpdateNXY(CInt(mList(2)), CInt(mList(3)), True, 1, False, 16, 12)

                                Case "ResetMeshPoint"
                                    ' Converts the display's pixels back to the local warp canvas,
                                    ' the reverse of UpdateOutP. For example, 960 from a 1920-wide
                                    ' display with WarpWidth 800 gives 400. A zero
                                    ' ConnectedResolution gives Infinity or NaN, not an exception.
                                    ' This Case has no Try, so a bad field throws out of this
                                    ' method.
                                    OutP(CInt(mList(2)), CInt(mList(3))).xoffset = Double.Parse(mList(4), CultureInfo.InvariantCulture) / ConnectedResolution.Width * WarpWidth
                                    OutP(CInt(mList(2)), CInt(mList(3))).yoffset = Double.Parse(mList(5), CultureInfo.InvariantCulture) / ConnectedResolution.Height * WarpHeight
                                    ' CBool accepts the "True" or "False" text that a concatenated
                                    ' Boolean produces, as in UpdateOutPDeactivation.
                                    OutP(CInt(mList(2)), CInt(mList(3))).NotInUse = CBool(mList(6))
                                    OutP(CInt(mList(2)), CInt(mList(3))).u = Double.Parse(mList(7), CultureInfo.InvariantCulture)
                                    OutP(CInt(mList(2)), CInt(mList(3))).v = Double.Parse(mList(8), CultureInfo.InvariantCulture)
                                Case "ResetFFDPoint"
                                    ' The same pixel-to-canvas conversion as ResetMeshPoint,
                                    ' applied to an InP point.
                                    InP(CInt(mList(2)), CInt(mList(3))).x = Double.Parse(mList(4), CultureInfo.InvariantCulture) / ConnectedResolution.Width * WarpWidth
                                    InP(CInt(mList(2)), CInt(mList(3))).y = Double.Parse(mList(5), CultureInfo.InvariantCulture) / ConnectedResolution.Height * WarpHeight
                                Case "ResetScreenIDState"
                                    toolbox.cbxScreenID.Checked = CBool(mList(2))
                                Case "ResetScreenID"
                                    toolbox.numID.Value = CDec(mList(2))
                                Case "ResetZfactor"
                                    ' InvariantCulture matches the '0.00000' invariant format that
                                    ' UpdateSetZoomValue sends.
                                    Zfactor = Double.Parse(mList(2), CultureInfo.InvariantCulture)
                                Case "ResetXYOffset"
                                    XOffset = Double.Parse(mList(2), CultureInfo.InvariantCulture)
                                    YOffset = Double.Parse(mList(3), CultureInfo.InvariantCulture)
                                    ZOffset = Double.Parse(mList(4), CultureInfo.InvariantCulture)
                                ' ResetMask and ResetTexture differ in the mode they switch to and
                                ' in whether they hide or show the ID and IP labels. A label whose
                                ' checkbox is off is left as it is.
                                Case "ResetMask"
                                    BypassZoomTexture = False
                                    changesmade = True
                                    ShowTexture()
                                    MaskMode()
                                    If toolbox.cbxScreenID.Checked Then
                                        wpfScreenIDlabel.Visibility = System.Windows.Visibility.Hidden
                                        wpfScreenIDlabelShadow.Visibility = System.Windows.Visibility.Hidden
                                    End If
                                    If toolbox.cbxIP.Checked Then
                                        wpfIPlabel.Visibility = System.Windows.Visibility.Hidden
                                        wpfIPlabelShadow.Visibility = System.Windows.Visibility.Hidden
                                    End If

                                Case "ResetTexture"
                                    BypassZoomTexture = False
                                    changesmade = True
                                    ShowTexture()
                                    TextureMode()
                                    If toolbox.cbxScreenID.Checked Then
                                        wpfScreenIDlabel.Visibility = System.Windows.Visibility.Visible
                                        wpfScreenIDlabelShadow.Visibility = System.Windows.Visibility.Visible
                                    End If
                                    If toolbox.cbxIP.Checked Then
                                        wpfIPlabel.Visibility = System.Windows.Visibility.Visible
                                        wpfIPlabelShadow.Visibility = System.Windows.Visibility.Visible
                                    End If

                                Case "ResetWire"
                                    BypassZoomTexture = False
                                    changesmade = True
                                    ShowGrid()
                                Case "ResetShaded"
                                    BypassZoomTexture = False
                                    changesmade = True
                                    ShowTexture()

                                    'mask bitmap
                                Case "MaskBitmap"
                                    ' IsNumeric guards the CInt calls below. And evaluates both
                                    ' sides.
                                    If IsNumeric(mList(2)) And IsNumeric(mList(3)) Then
                                        'set up receive buffer and necessary variables
                                        Dim maskWidth, maskHeight As Integer
                                        maskWidth = CInt(mList(2))
                                        maskHeight = CInt(mList(3))
                                        If maskWidth <= 0 OrElse maskHeight <= 0 Then Exit Select
                                        ' Keeps width*height*4 below Integer.MaxValue so the ReDim
                                        ' size fits in an Integer. For example, 1920x1080 needs
                                        ' 8,294,400 bytes and passes, while 30000x20000 (2.4
                                        ' billion) is refused.
                                        If CLng(maskWidth) * CLng(maskHeight) * 4L >= CLng(Integer.MaxValue) Then Exit Select
                                        GC.Collect()
                                        GC.WaitForPendingFinalizers()
                                        ' The index, size and buffer are set before
                                        ' ServerReceiveMode switches, as ServerReceiveMaskBytes
                                        ' requires. From then on, NewTCPServerMessage sends every
                                        ' chunk to ServerReceiveMaskBytes until the mask is full.
                                        ServerMaskIndex = 0
                                        With ServerMaskSize
                                            .Width = maskWidth
                                            .Height = maskHeight
                                        End With

                                        ReDim ServerMaskBytes(ServerMaskSize.Width * ServerMaskSize.Height * 4 - 1) ' pixels * Bits per Pixel/ 8. 
                                        ServerReceiveMode = ReceiveMode.MaskBytes
                                        ' This packet's bytes after the header are the first pixel bytes, taken as
                                        ' they are; a header that arrives alone leaves the array empty.
                                        Dim remainingBytes(Rbytes.Length - (b + 2)) As Byte
                                        Dim C = 0
                                        ' Copies bytes b+1 to the end of the chunk. With a
                                        ' 100-byte chunk and the ETX at index 30, the upper bound
                                        ' is 68, so 69 bytes (31 to 99) are copied.
                                        For A = (b + 1) To Rbytes.Length - 1
                                            remainingBytes(C) = Rbytes(A)
                                            C += 1
                                        Next
                                        ' If these bytes already fill the mask,
                                        ' ServerReceiveMaskBytes builds it and switches back to
                                        ' ASCII within this call.
                                        ServerReceiveMaskBytes(remainingBytes)
                                        'the remaining bytes of this packet belong to the mask
                                        b = Rbytes.Length - 1
                                    End If

                            End Select
                    End Select

                End If
                ' ReDim without Preserve gives a fresh, zeroed 2049-element buffer for the next
                ' frame. The index check below stores at most 2048 bytes.
                ReDim m_TCPClientIByte(2048)
                m_TCPClientIIndex = 0
            ElseIf m_TCPClientStartwrite = True Then
                ' Bytes past 2048 in one frame are dropped, and zero bytes are skipped, so the
                ' decoded text never holds a NUL.
                If m_TCPClientIIndex < 2048 Then
                    If Rbytes(b) <> 0& Then
                        m_TCPClientIByte(m_TCPClientIIndex) = Rbytes(b)
                        m_TCPClientIIndex += 1
                    End If
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Handles UDP datagrams with the same STX/ETX framing, but the state is local, so a frame must
    ''' begin and end within one datagram; an unfinished frame is lost. It answers two kinds of
    ''' message: commands addressed to this station's IPID or to "All", and IPIDInfo announcements
    ''' that fill the session menus.
    ''' </summary>
    Private Sub NewUDPMessage(ByVal bytes() As Byte)
        Dim Startwrite As Boolean
        Dim Stopwrite As Boolean
        Dim Outstring As String
        Dim IByte(2048) As Byte
        Dim IIndex As Integer
        For b = 0 To bytes.Length - 1
            If bytes(b) = 2 Then
                Startwrite = True
                Stopwrite = False
            ElseIf bytes(b) = 3 Then
                Startwrite = False
                Stopwrite = True
                Outstring = ""
                Outstring = System.Text.Encoding.GetEncoding(1252).GetString(IByte, 0, IIndex)
                Dim ResultString() As String = Outstring.Split(","c)
                'remove whitespace 
                Dim Count1 As Integer = ResultString.Length
                Dim mList(Count1) As String
                Array.Clear(mList, 0, Count1)
                Dim Count2 As Integer = 0
                For Each item In ResultString
                    mList(Count2) = item.Trim
                    Count2 += 1
                Next

                'process data
                If mList.Length > 1 Then
                    ' Commands are obeyed only while isConnected is False, which
                    ' TCPServerConnectionCount sets whenever its count is not above 0.
                    If (mList(0) = LocalIpIDString Or mList(0) = "All") AndAlso isConnected = False Then
                        Select Case mList(1)
                            Case "TCPConnect"
                                If Not TCPClient.IsClientStarted Then
                                    ' mList(2) is the address that ConnectToClient sends, and port
                                    ' 50012 matches the server port it starts. The InitConnection
                                    ' reply makes that server add this IPID to its
                                    ' SessionCollection.
                                    TCPClient.StartClientOnlyMode(mList(2), 50012, True)
                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,InitConnection," + LocalIpIDString + "[ETX]"))
                                Else
                                    ' When the client is already running, the old server is told
                                    ' to drop this IPID before the client restarts against the new
                                    ' address.
                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ExitConnection," + LocalIpIDString + "[ETX]"))
                                    TCPClient.StopClientOnlyMode()
                                    TCPClient.StartClientOnlyMode(mList(2), 50012, True)
                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,InitConnection," + LocalIpIDString + "[ETX]"))
                                End If
                            Case "TCPDisconnect"
                                TCPClient.StopClientOnlyMode()
                            Case "Close"
                                toolbox.Hide()
                                Me.Hide()
                                Me.Close()
                        End Select

                    End If

                    ' IPIDInfo comes from TimerUDP_Tick on other stations. A station's own
                    ' broadcast also reaches it and is skipped by the IPID comparison.
                    If mList(0) = "IPIDInfo" AndAlso mList(1) <> LocalIpIDString Then
                        ' The first IPID seen builds both menus. The count is then 1, so "All" is
                        ' added, and the Contains test below is already true, so it does nothing
                        ' more for this ID.
                        If WarpIPcollection.Count = 0 Then
                            WarpIPcollection.Add(mList(1), mList(1))
                            ' Handlers are detached from the old items before Clear and attached
                            ' to every new item, including "All", so each new item gets one Click
                            ' handler from this code.
                            For Each item In toolbox.JoinSessionToolStripMenuItem.DropDownItems
                                RemoveHandler DirectCast(item, ToolStripItem).Click, AddressOf toolbox.JoinSessionToolStripMenuItem_Click
                            Next
                            toolbox.JoinSessionToolStripMenuItem.DropDownItems.Clear()
                            If WarpIPcollection.Count < 2 Then
                                toolbox.JoinSessionToolStripMenuItem.DropDownItems.Add("All")
                            End If
                            For Each sess As String In WarpIPcollection
                                toolbox.JoinSessionToolStripMenuItem.DropDownItems.Add(sess)
                            Next
                            For Each item In toolbox.JoinSessionToolStripMenuItem.DropDownItems
                                AddHandler DirectCast(item, ToolStripItem).Click, AddressOf toolbox.JoinSessionToolStripMenuItem_Click
                            Next
                            For Each item In toolbox.LeaveSessionToolStripMenuItem.DropDownItems
                                RemoveHandler DirectCast(item, ToolStripItem).Click, AddressOf toolbox.LeaveSessionToolStripMenuItem_Click
                            Next
                            toolbox.LeaveSessionToolStripMenuItem.DropDownItems.Clear()
                            If WarpIPcollection.Count < 2 Then
                                toolbox.LeaveSessionToolStripMenuItem.DropDownItems.Add("All")
                            End If
                            For Each sess As String In WarpIPcollection
                                toolbox.LeaveSessionToolStripMenuItem.DropDownItems.Add(sess)
                            Next
                            For Each item In toolbox.LeaveSessionToolStripMenuItem.DropDownItems
                                AddHandler DirectCast(item, ToolStripItem).Click, AddressOf toolbox.LeaveSessionToolStripMenuItem_Click
                            Next

                        End If
                        ' Announcements repeat on every tick, so known IPIDs are skipped, which
                        ' also keeps Collection.Add from throwing on a duplicate key. A new IPID
                        ' rebuilds both menus the same way, always with "All" first.
                        If Not WarpIPcollection.Contains(mList(1)) Then
                            WarpIPcollection.Add(mList(1), mList(1))
                            For Each item In toolbox.JoinSessionToolStripMenuItem.DropDownItems
                                RemoveHandler DirectCast(item, ToolStripItem).Click, AddressOf toolbox.JoinSessionToolStripMenuItem_Click
                            Next
                            toolbox.JoinSessionToolStripMenuItem.DropDownItems.Clear()
                            toolbox.JoinSessionToolStripMenuItem.DropDownItems.Add("All")
                            For Each sess As String In WarpIPcollection
                                toolbox.JoinSessionToolStripMenuItem.DropDownItems.Add(sess)
                            Next
                            For Each item In toolbox.JoinSessionToolStripMenuItem.DropDownItems
                                AddHandler DirectCast(item, ToolStripItem).Click, AddressOf toolbox.JoinSessionToolStripMenuItem_Click
                            Next
                            For Each item In toolbox.LeaveSessionToolStripMenuItem.DropDownItems
                                RemoveHandler DirectCast(item, ToolStripItem).Click, AddressOf toolbox.LeaveSessionToolStripMenuItem_Click
                            Next
                            toolbox.LeaveSessionToolStripMenuItem.DropDownItems.Clear()
                            toolbox.LeaveSessionToolStripMenuItem.DropDownItems.Add("All")
                            For Each sess As String In WarpIPcollection
                                toolbox.LeaveSessionToolStripMenuItem.DropDownItems.Add(sess)
                            Next
                            For Each item In toolbox.LeaveSessionToolStripMenuItem.DropDownItems
                                AddHandler DirectCast(item, ToolStripItem).Click, AddressOf toolbox.LeaveSessionToolStripMenuItem_Click
                            Next
                        End If
                    End If
                End If
                ' The same reset as in the TCP parser, so one datagram can carry several frames in
                ' a row.
                ReDim IByte(2048)
                IIndex = 0
            ElseIf Startwrite = True Then
                If IIndex < 2048 Then
                    If bytes(b) <> 0& Then
                        IByte(IIndex) = bytes(b)
                        IIndex += 1
                    End If
                End If
            End If
        Next
    End Sub

#End Region


End Class
