' Handles the form's network traffic. UDP messages passed to PBMenuReceivingMessage add each new
' sender to a keyed collection, and both output menus are rebuilt from that collection. A timer
' sends a status request to port 49999 on every tick. TCP connect and disconnect events switch the
' status picture and the border colours between green and gray. Raw TCP bytes are forwarded to the
' fragment parser.
Imports System.Collections.ObjectModel
Imports System.Net.Sockets

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The second element of info is used as both the item and its key in PBMenuIPcollection. The
    ''' menus are rebuilt only when that key is new. For example, messages from A, B, then A leave
    ''' two entries, and each menu shows A and B.
    ''' </summary>
    Public Sub PBMenuReceivingMessage(ByVal sender As Object, ByVal info As Object)
        'UDP packets from PB Users are direct to this method
        If PBMenuIPcollection.Count = 0 Then 'Add the first connection
            PBMenuIPcollection.Add(info(1), CStr(info(1)))
            'Remove the ip selection boxes from the Primary and Secondary
            For Each menuitem As ToolStripItem In toolbox.StartPrimaryOutputToolStripMenuItem.DropDownItems
                ' Click handlers are detached from the old items before the lists are cleared. The
                ' rebuild below then gives each new item exactly one handler for its menu.
                RemoveHandler menuitem.Click, AddressOf toolbox.StartPrimaryWarperToolStripMenuItem_Click
            Next
            For Each menuitem As ToolStripItem In toolbox.StartSecondaryOutputToolStripMenuItem.DropDownItems
                RemoveHandler menuitem.Click, AddressOf toolbox.StartSecondaryWarperToolStripMenuItem_Click
            Next
            'Clear and repopulate
            toolbox.StartPrimaryOutputToolStripMenuItem.DropDownItems.Clear()
            toolbox.StartSecondaryOutputToolStripMenuItem.DropDownItems.Clear()
            ' Both menus get the same addresses, in the order they were first received.
            For Each ip As String In PBMenuIPcollection
                toolbox.StartPrimaryOutputToolStripMenuItem.DropDownItems.Add(ip)
                toolbox.StartSecondaryOutputToolStripMenuItem.DropDownItems.Add(ip)
            Next
            'Add the ip selection boxes back to the Primary and Secondary
            For Each menuitem As ToolStripItem In toolbox.StartPrimaryOutputToolStripMenuItem.DropDownItems
                AddHandler menuitem.Click, AddressOf toolbox.StartPrimaryWarperToolStripMenuItem_Click
            Next
            For Each menuitem As ToolStripItem In toolbox.StartSecondaryOutputToolStripMenuItem.DropDownItems
                AddHandler menuitem.Click, AddressOf toolbox.StartSecondaryWarperToolStripMenuItem_Click
            Next
        Else
            ' Contains checks by key, so repeated messages from a known sender change nothing.
            If PBMenuIPcollection.Contains(CStr(info(1))) = False Then 'Add any subsiquent connections
                PBMenuIPcollection.Add(info(1), CStr(info(1)))
                ' -remove the ip selection boxes from the Primary and Secondary
                For Each menuitem As ToolStripItem In toolbox.StartPrimaryOutputToolStripMenuItem.DropDownItems
                    RemoveHandler menuitem.Click, AddressOf toolbox.StartPrimaryWarperToolStripMenuItem_Click
                Next
                For Each menuitem As ToolStripItem In toolbox.StartSecondaryOutputToolStripMenuItem.DropDownItems
                    RemoveHandler menuitem.Click, AddressOf toolbox.StartSecondaryWarperToolStripMenuItem_Click
                Next
                ' - clear and repopulate
                toolbox.StartPrimaryOutputToolStripMenuItem.DropDownItems.Clear()
                toolbox.StartSecondaryOutputToolStripMenuItem.DropDownItems.Clear()
                For Each ip As String In PBMenuIPcollection
                    toolbox.StartPrimaryOutputToolStripMenuItem.DropDownItems.Add(ip)
                    toolbox.StartSecondaryOutputToolStripMenuItem.DropDownItems.Add(ip)
                Next
                'Add the ip selection boxes back to the Primary and Secondary
                For Each menuitem As ToolStripItem In toolbox.StartPrimaryOutputToolStripMenuItem.DropDownItems
                    AddHandler menuitem.Click, AddressOf toolbox.StartPrimaryWarperToolStripMenuItem_Click
                Next
                For Each menuitem As ToolStripItem In toolbox.StartSecondaryOutputToolStripMenuItem.DropDownItems
                    AddHandler menuitem.Click, AddressOf toolbox.StartSecondaryWarperToolStripMenuItem_Click
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each tick sends one status request, so the request repeats at the timer's interval.
    ''' </summary>
    Private Sub PBMenuTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PBMenuTimer.Tick
        UDPSendStatusRequest()
    End Sub
    Public Sub UDPSendStatusRequest()
        'UDP send PB listeners a 49999 UDP packet
        UDPSend("(PBRemoting,StatusRequest)", 49999)
    End Sub
    ''' <summary>
    ''' The address goes inside the message text, not into the destination. The message is sent to
    ''' port 49999, the same port as the status request.
    ''' </summary>
    Public Sub UDPStartWarperPrimary(ByVal ip As String)
        'UDP send PB listeners a 49999 UDP packet telling them to start or make sure PB is running
        UDPSend("(PBRemoting," & ip & ",PBApplicationStart,PandorasBoxWarp)", 49999)
    End Sub
    ''' <summary>
    ''' msg selects the connected look (True) or the disconnected look (False).
    ''' </summary>
    Private Sub TCPClientConnected(ByVal msg As Boolean)
        If msg = True Then
            toolbox.picNetStat.BackgroundImage = My.Resources.connected
            ' The pen and the WPF brush are set to the same colour, so both borders match. The
            ' brush is then applied to VPBorder, and changesmade is set.
            BorderPen = New Pen(Color.LimeGreen)
            BorderPenWPF = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.LimeGreen)
            VPBorder.BorderBrush = BorderPenWPF
            changesmade = True
        Else
            ' The gray update runs inside a Try with an empty Catch, so an exception here ends the
            ' update without being raised.
            Try
                toolbox.picNetStat.BackgroundImage = My.Resources.none
                BorderPen = New Pen(Color.Gray)
                BorderPenWPF = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Gray)
                VPBorder.BorderBrush = BorderPenWPF
                changesmade = True
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Each received byte array is passed on unchanged, and any splitting or joining of messages is
    ''' left to ClientParseFragmentedASCIIPackets.
    ''' </summary>
    Private Sub NewTCPClientMessage(ByVal bytes As Byte())
        ClientParseFragmentedASCIIPackets(bytes)
    End Sub
End Class
