Imports System.Net.Sockets
Imports System.IO
Imports System.Text

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Turns a stream of received bytes into text commands. Byte 2 opens a packet and byte 3 closes
    ''' it. The bytes in between collect in m_TCPClientIByte, which lives across calls, so a packet
    ''' may arrive split over several receives. A closed packet is decoded as text and split into
    ''' comma fields: the first names the target, the second the command, and the rest are
    ''' arguments. Example: "All,ShowMesh" between the two markers runs ShowMesh on every listener.
    ''' </summary>
    Private Sub ClientParseFragmentedASCIIPackets(ByVal Rbytes As Byte())

        ' Every byte goes through the same state flags, so one call may finish one packet and
        ' begin the next.
        For i As Integer = 0 To Rbytes.Length - 1
            ' A start marker only turns capture on. It does not reset the index; that happens
            ' after an end marker.
            If Rbytes(i) = 2 Then
                m_TCPClientStartwrite = True
                m_TCPClientStopwrite = False
            ElseIf Rbytes(i) = 3 Then
                m_TCPClientStartwrite = False
                m_TCPClientStopwrite = True
                m_TCPClientOutstring = ""
                ' Only the first m_TCPClientIIndex bytes are decoded. Code page 1252 maps each
                ' byte to exactly one character, so the text length equals the byte count.
                m_TCPClientOutstring = System.Text.Encoding.GetEncoding(1252).GetString(m_TCPClientIByte, 0, m_TCPClientIIndex)
                ' Commas always separate fields, so no argument can contain a comma. That is why
                ' every number in this method is written and parsed with the invariant culture,
                ' which uses a point as the decimal sign.
                Dim words As String() = m_TCPClientOutstring.Split(New [Char]() {","c})
                Dim Split As Integer = words.Length
                Dim splits(Split) As String
                Array.Clear(splits, 0, Split)
                Dim j As Integer = 0
                ' Fields are trimmed, so "All, ShowMesh" matches the same way as "All,ShowMesh".
                For Each word In words
                    splits(j) = word.Trim
                    j = j + 1
                Next

                If splits.Length > 1 Then
                    ' Only packets addressed to this machine's id string or to "All" are acted on.
                    ' Anything else is dropped silently.
                    If splits(0) = LocalIpIDString Or splits(0) = "All" Then
                        ' Commands are applied only while isConnected is False.
                        If isConnected = False Then
                            ' Command names are matched exactly and case-sensitively. An unknown
                            ' name falls through to Case Else and does nothing.
                            Select Case splits(1)

                                Case "EXIT" 'close app
                                    Me.Close()
                                Case "TCPDisconnect"
                                    TCPClient.StopClientOnlyMode()
                                Case "CloseDialogs"
                                    toolbox.Hide()
                                    Help.Hide()
                                    RemoteList.Hide()
                                ' Replies with the full current state so the other side can
                                ' rebuild it. The order is warp size, mesh resolution, FFD grid
                                ' size, every FFD point, every mesh point, screen id, zoom and
                                ' offsets, mask or texture mode, wire or shaded mode, and finally
                                ' the mask. Every reply is wrapped in the same [STX] and [ETX]
                                ' framing and addressed to "Server".
                                Case "DownloadInfo" 'send all data
                                    'send resolution , mesh , ffd information over to client
                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,SetResolutionTorlaBex," & WarpWidth & "," & WarpHeight & "[ETX]"))
                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetMeshResolution," & ResolutionX & "," & ResolutionY & "[ETX]"))
                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetFFD," & NX & "," & NY & "[ETX]"))
                                    ' Both ranges include their upper bound, so a grid of NX by NY
                                    ' sends (NX + 1) * (NY + 1) points. Example: NX 4 and NY 4
                                    ' send 25 ResetFFDPoint messages.
                                    For NXcount As Integer = 0 To NX
                                        For NYcount As Integer = 0 To NY
                                            ' Five decimals with the invariant culture keep the
                                            ' point as the decimal sign. A culture that used a
                                            ' comma would break the field split on the receiving
                                            ' side.
                                            TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetFFDPoint," & NXcount & "," & NYcount & "," & InP(NXcount, NYcount).x.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "," & InP(NXcount, NYcount).y.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "[ETX]"))
                                        Next
                                    Next
                                    ' Each mesh point carries its x and y offsets, its NotInUse
                                    ' flag, and its u and v values. Example: ResolutionX 10 and
                                    ' ResolutionY 10 send 121 ResetMeshPoint messages.
                                    For ResolutionXcount As Integer = 0 To ResolutionX
                                        For ResolutionYcount As Integer = 0 To ResolutionY
                                            ' NotInUse is written as "True" or "False", the same
                                            ' form that CBool reads back in DeactivateMesh.
                                            TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetMeshPoint," & ResolutionXcount & "," & ResolutionYcount & "," & OutP(ResolutionXcount, ResolutionYcount).xoffset.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "," & OutP(ResolutionXcount, ResolutionYcount).yoffset.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "," & OutP(ResolutionXcount, ResolutionYcount).NotInUse & "," & OutP(ResolutionXcount, ResolutionYcount).u.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "," & OutP(ResolutionXcount, ResolutionYcount).v.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "[ETX]"))
                                        Next
                                    Next

                                    'Send ScreenID stuff
                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetScreenIDState," & toolbox.cbxScreenID.Checked & "[ETX]"))
                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetScreenID," & toolbox.numID.Value & "[ETX]"))

                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetZfactor," & Zfactor.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "[ETX]"))
                                    TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetXYOffset," & XOffset.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "," & YOffset.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "," & ZOffset.ToString("0.00000", System.Globalization.CultureInfo.InvariantCulture) & "[ETX]"))
                                    ' Tells the receiver which of the two display modes to show,
                                    ' mask or texture.
                                    If isMaskMode = True Then
                                        TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetMask[ETX]"))
                                    Else
                                        TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetTexture[ETX]"))
                                    End If
                                    If isWireframe = True Then
                                        TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetWire[ETX]"))
                                    Else
                                        TCPClient.SendByteMessage(BytesConverter.MessageToBytes("[STX]Server,ResetShaded[ETX]"))
                                    End If
                                    UpdateMaskBitmap("[STX]Server")

                                ' Keeps the toolbox check box, the draw flag and the visible wire
                                ' in step.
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
                                ' doDrawMesh also gates the 3ds wire and point overlays drawn by
                                ' Calc3dWireOverlay and Cal3dsMeshGridOverlay.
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
                                ' Fields 2 and 3 are grid indices, converted from text to Integer
                                ' implicitly, and fields 4 and 5 are coordinates. Example:
                                ' "All,SetFFD,2,3,0.5,0.25" sets InP(2, 3) to (0.5, 0.25). A bad
                                ' number, an index outside the array or a missing field throws and
                                ' is swallowed. If only field 5 fails, x has already been changed.
                                Case "SetFFD"
                                    Try
                                        InP(splits(2), splits(3)).x = Double.Parse(splits(4), System.Globalization.CultureInfo.InvariantCulture)
                                        InP(splits(2), splits(3)).y = Double.Parse(splits(5), System.Globalization.CultureInfo.InvariantCulture)
                                        changesmade = True
                                    Catch ex As Exception

                                    End Try
                                ' Works like SetFFD, but writes the mesh point offsets in OutP. A
                                ' failure on y likewise leaves a changed x behind.
                                Case "SetMesh"
                                    Try
                                        OutP(splits(2), splits(3)).xoffset = Double.Parse(splits(4), System.Globalization.CultureInfo.InvariantCulture)
                                        OutP(splits(2), splits(3)).yoffset = Double.Parse(splits(5), System.Globalization.CultureInfo.InvariantCulture)
                                        changesmade = True
                                    Catch ex As Exception

                                    End Try
                                ' CBool accepts "True" and "False" and also numeric text, where
                                ' zero means False. Any other text throws, and the command is
                                ' ignored.
                                Case "SelectMesh"
                                    Try
                                        OutP(splits(2), splits(3)).selected = CBool(splits(4))
                                        changesmade = True
                                    Catch ex As Exception

                                    End Try
                                Case "SelectFFD"
                                    Try
                                        InP(splits(2), splits(3)).selected = CBool(splits(4))
                                        changesmade = True
                                    Catch ex As Exception

                                    End Try
                                ' NotInUse marks a mesh point as inactive. A failure to parse
                                ' leaves the point as it was.
                                Case "DeactivateMesh"
                                    Try
                                        OutP(splits(2), splits(3)).NotInUse = CBool(splits(4))
                                        changesmade = True
                                    Catch ex As Exception

                                    End Try

                                ' The coordinates are fractions of the warp area and are scaled to
                                ' pixels. Example: 0.5 with WarpWidth 1920 gives x 960. The
                                ' Drawing.Point conversion rounds them to whole pixels. The cursor
                                ' moves first, then the mask is painted at the same spot.
                                Case "MaskPaint"
                                    Dim nx As Double
                                    Dim ny As Double
                                    Try
                                        nx = Double.Parse(splits(2), System.Globalization.CultureInfo.InvariantCulture)
                                        ny = Double.Parse(splits(3), System.Globalization.CultureInfo.InvariantCulture)
                                        MaskCanvas.ShowCursor(New System.Windows.Point(nx * WarpWidth, ny * WarpHeight))
                                        UpdateMask(New System.Drawing.Point(nx * WarpWidth, ny * WarpHeight))
                                    Catch ex As Exception

                                    End Try

                                ' Only moves the brush cursor; nothing is painted.
                                Case "MovePaint"
                                    Dim nx As Double
                                    Dim ny As Double
                                    Try
                                        nx = Double.Parse(splits(2), System.Globalization.CultureInfo.InvariantCulture)
                                        ny = Double.Parse(splits(3), System.Globalization.CultureInfo.InvariantCulture)
                                        MaskCanvas.ShowCursor(New System.Windows.Point(nx * WarpWidth, ny * WarpHeight))
                                    Catch ex As Exception

                                    End Try
                                ' Flood-fills black from the scaled point. The coordinates are
                                ' scaled the same way as in MaskPaint.
                                Case "FillPaint"
                                    Dim nx As Double
                                    Dim ny As Double
                                    Try
                                        nx = Double.Parse(splits(2), System.Globalization.CultureInfo.InvariantCulture)
                                        ny = Double.Parse(splits(3), System.Globalization.CultureInfo.InvariantCulture)
                                        MaskCanvas.FillBlack(New System.Windows.Point(nx * WarpWidth, ny * WarpHeight))
                                    Catch ex As Exception

                                    End Try

                                ' Only the exact text "True" shows the cursor. Any other value,
                                ' "true" included, hides it. A missing field throws, and the
                                ' command is ignored.
                                Case "ShowPaint"

                                    Try
                                        If splits(2) = "True" Then
                                            MaskCanvas.ShowCursor()
                                        Else
                                            MaskCanvas.HideCursor()
                                        End If

                                        changesmade = True
                                    Catch ex As Exception

                                    End Try

                                ' The size is passed on unscaled, unlike the paint coordinates,
                                ' which are multiplied by the warp size.
                                Case "BrushSize"
                                    Dim nx As Double
                                    Try
                                        nx = Double.Parse(splits(2), System.Globalization.CultureInfo.InvariantCulture)
                                        MaskCanvas.UpdateBrush(nx)
                                    Catch ex As Exception

                                    End Try
                                ' Each mode sets emode and the matching cursors, and checks
                                ' exactly one toolbox button while clearing the other seven. An
                                ' unknown mode changes none of these, but the code after the
                                ' Select still runs.
                                Case "BrushMode"
                                    Try
                                        Select Case splits(2)
                                            Case "Delete"
                                                emode = editmode.maskdelete
                                                CurrentCursor = curMaskDelete
                                                VP3d.Cursor = WPFCurMaskDelete
                                                VP3dOverlay.Cursor = WPFCurMaskDelete
                                                toolbox.MoveToolStripButton1.Checked = False
                                                toolbox.RotateToolStripButton2.Checked = False
                                                toolbox.ScaleToolStripButton3.Checked = False
                                                toolbox.ZoomToolStripButton4.Checked = False
                                                toolbox.PaintToolStripButton5.Checked = False
                                                toolbox.FloodFillToolStripButton6.Checked = False
                                                toolbox.RubberToolStripButton7.Checked = True
                                                toolbox.PanToolStripButton8.Checked = False
                                            Case "Mask"
                                                emode = editmode.mask
                                                CurrentCursor = curMask
                                                VP3d.Cursor = WPFCurMask
                                                VP3dOverlay.Cursor = WPFCurMask
                                                toolbox.MoveToolStripButton1.Checked = False
                                                toolbox.RotateToolStripButton2.Checked = False
                                                toolbox.ScaleToolStripButton3.Checked = False
                                                toolbox.ZoomToolStripButton4.Checked = False
                                                toolbox.PaintToolStripButton5.Checked = True
                                                toolbox.FloodFillToolStripButton6.Checked = False
                                                toolbox.RubberToolStripButton7.Checked = False
                                                toolbox.PanToolStripButton8.Checked = False
                                            Case "Fill"
                                                emode = editmode.maskfill
                                                CurrentCursor = curMaskFill
                                                VP3d.Cursor = WPFCurMaskFill
                                                VP3dOverlay.Cursor = WPFCurMaskFill
                                                toolbox.MoveToolStripButton1.Checked = False
                                                toolbox.RotateToolStripButton2.Checked = False
                                                toolbox.ScaleToolStripButton3.Checked = False
                                                toolbox.ZoomToolStripButton4.Checked = False
                                                toolbox.PaintToolStripButton5.Checked = False
                                                toolbox.FloodFillToolStripButton6.Checked = True
                                                toolbox.RubberToolStripButton7.Checked = False
                                                toolbox.PanToolStripButton8.Checked = False

                                        End Select
                                        ' Runs after the Select, so the form and the host always
                                        ' end up with the same cursor, and the canvas picks up the
                                        ' mode in force.
                                        Me.Cursor = CurrentCursor
                                        host.Cursor = CurrentCursor
                                        MaskCanvas.UpdateBrushmode()
                                    Catch ex As Exception

                                    End Try

                                ' Switches the toolbox icon and the canvas brush together. An
                                ' unknown type keeps the current brush, but UpdateBrushmode is
                                ' still called.
                                Case "BrushType"

                                    Try
                                        Select Case splits(2)
                                            Case "SolidCircle"
                                                toolbox.ToolStripDropDownButton1.Image = My.Resources.hardcircle
                                                MaskCanvas.CurrentBrush = MaskCanvas.Brushmode.solidcircle
                                            Case "SolidSquare"
                                                toolbox.ToolStripDropDownButton1.Image = My.Resources.hardsquare
                                                MaskCanvas.CurrentBrush = MaskCanvas.Brushmode.solidsquare
                                            Case "SoftCircle"
                                                toolbox.ToolStripDropDownButton1.Image = My.Resources.softcircle
                                                MaskCanvas.CurrentBrush = MaskCanvas.Brushmode.softcircle
                                            Case "SoftSquare"
                                                toolbox.ToolStripDropDownButton1.Image = My.Resources.softsquare
                                                MaskCanvas.CurrentBrush = MaskCanvas.Brushmode.softsquare
                                        End Select
                                        MaskCanvas.UpdateBrushmode()
                                    Catch ex As Exception

                                    End Try
                                ' CInt rounds text such as "10.6" up to 11. A NumericUpDown throws
                                ' when it is given a value outside its Minimum and Maximum. In
                                ' that case ResolutionX or ResolutionY may already be changed,
                                ' while changesmade stays unset.
                                Case "MeshRes"
                                    Try
                                        ResolutionX = CInt(splits(2))
                                        ResolutionY = CInt(splits(3))
                                        toolbox.numResX.Value = ResolutionX
                                        toolbox.numResY.Value = ResolutionY
                                        changesmade = True
                                    Catch ex As Exception

                                    End Try
                                ' MaskMode and TextureMode switch the display; the WireframeMode
                                ' and TextureMode commands below switch the grid or texture view.
                                Case "ShowMask"
                                    MaskMode()
                                Case "ShowTexture"
                                    TextureMode()
                                ' BypassZoomTexture is reset before the grid is shown, and
                                ' changesmade is set so the change is taken up.
                                Case "WireframeMode"
                                    'zoomtexture
                                    BypassZoomTexture = False
                                    changesmade = True
                                    ShowGrid()


                                Case "TextureMode"
                                    'zoomtexture
                                    BypassZoomTexture = False
                                    changesmade = True
                                    ShowTexture()

                                ' Each colour field must pass IsNumeric. CInt then rounds it, and
                                ' Color.FromArgb needs each component in 0..255. The colour goes
                                ' to the mesh, to the toolbox button and to the wire.
                                Case "GridColour"


                                    If IsNumeric(splits(2)) And IsNumeric(splits(3)) And IsNumeric(splits(4)) Then
                                        Dim r As Integer = CInt(splits(2))
                                        Dim g As Integer = CInt(splits(3))
                                        Dim b As Integer = CInt(splits(4))
                                        Dim setcol As System.Drawing.Color = Color.FromArgb(r, g, b)
                                        SetMeshColor(setcol)
                                        toolbox.btnGridCol.BackColor = setcol
                                        SWireSetColor(setcol)

                                    End If

                                ' The same colour is applied to the form, the toolbox transparent
                                ' colour, the toolbox button and the WPF background, so all four
                                ' stay in agreement.
                                Case "BGColour"
                                    If IsNumeric(splits(2)) And IsNumeric(splits(3)) And IsNumeric(splits(4)) Then
                                        Dim r As Integer = CInt(splits(2))
                                        Dim g As Integer = CInt(splits(3))
                                        Dim b As Integer = CInt(splits(4))
                                        Dim setcol As System.Drawing.Color = Color.FromArgb(r, g, b)
                                        Me.BackColor = setcol
                                        toolbox.transcol = setcol
                                        toolbox.btnBGCol.BackColor = setcol
                                        SetWPFBGColor(setcol)
                                    End If


                                ' The label and its shadow always get the same text and
                                ' visibility, so the shadow stays under the text.
                                Case "ShowIP"
                                    ShowIP = True
                                    toolbox.cbxIP.Checked = True
                                    wpfIPlabel.Content = LocalIpString
                                    wpfIPlabelShadow.Content = LocalIpString
                                    wpfIPlabel.Visibility = Windows.Visibility.Visible
                                    wpfIPlabelShadow.Visibility = Windows.Visibility.Visible

                                Case "HideIP"
                                    ShowIP = False
                                    toolbox.cbxIP.Checked = False
                                    wpfIPlabel.Visibility = Windows.Visibility.Hidden
                                    wpfIPlabelShadow.Visibility = Windows.Visibility.Hidden

                                ' CInt rounds the id. The toolbox, both labels and ScreenID all
                                ' get the value, even while the labels are hidden.
                                Case "SetScreenID"
                                    If IsNumeric(splits(2)) Then
                                        Dim setval As Integer = CInt(splits(2))
                                        toolbox.numID.Value = setval
                                        wpfScreenIDlabel.Content = setval
                                        wpfScreenIDlabelShadow.Content = setval
                                        ScreenID = setval
                                    End If

                                ' Shows the stored ScreenID, so an id set earlier while hidden
                                ' appears here.
                                Case "ShowScreenID"
                                    ShowScreenID = True
                                    toolbox.cbxScreenID.Checked = True
                                    wpfScreenIDlabel.Content = ScreenID
                                    wpfScreenIDlabel.Visibility = Windows.Visibility.Visible
                                    wpfScreenIDlabelShadow.Content = ScreenID
                                    wpfScreenIDlabelShadow.Visibility = Windows.Visibility.Visible

                                Case "HideScreenID"
                                    ShowScreenID = False
                                    toolbox.cbxScreenID.Checked = False
                                    wpfScreenIDlabel.Visibility = Windows.Visibility.Hidden
                                    wpfScreenIDlabelShadow.Visibility = Windows.Visibility.Hidden

                                ' Without the check, adding VPBorder a second time would throw,
                                ' because a WPF element can have only one parent.
                                Case "ShowBorder"
                                    toolbox.cbxBorder.Checked = True
                                    Border = True
                                    If Not wpfgrid.Children.Contains(VPBorder) Then wpfgrid.Children.Add(VPBorder) 'add border
                                ' Remove does nothing when the border is not a child, so repeated
                                ' hide commands do no harm.
                                Case "HideBorder"
                                    toolbox.cbxBorder.Checked = False
                                    Border = False
                                    wpfgrid.Children.Remove(VPBorder)
                                ' Drops mask mode, loads the default texture, and sets
                                ' exitwithsave along with changesmade.
                                Case "SetDefaultTexture"
                                    isMaskMode = False
                                    DefaultTexture()
                                    BypassZoomTexture = False
                                    changesmade = True
                                    exitwithsave = True

                                ' The value goes both to the toolbox and to Zfactor, and
                                ' DownloadInfo reports Zfactor back.
                                Case "SetZoomValue"
                                    If IsNumeric(splits(2)) Then
                                        Dim setval As Double = Double.Parse(splits(2), System.Globalization.CultureInfo.InvariantCulture)
                                        toolbox.numZoom.Value = setval
                                        Zfactor = setval
                                        changesmade = True
                                        exitwithsave = True
                                    End If
                                ' Aspectfactor and the toolbox aspect field are set together, and
                                ' exitwithsave is set.
                                Case "SetAspectValue"
                                    If IsNumeric(splits(2)) Then
                                        Dim setval As Double = Double.Parse(splits(2), System.Globalization.CultureInfo.InvariantCulture)
                                        toolbox.numAspect.Value = setval
                                        Aspectfactor = setval
                                        changesmade = True
                                        exitwithsave = True
                                    End If
                                ' All three fields must be numeric before any of them is applied.
                                ' The toolbox Z field shows the negated value. Example: a z of 2
                                ' appears as -2, while ZOffset keeps 2.
                                Case "SetXYOffset"

                                    If IsNumeric(splits(2)) And IsNumeric(splits(3)) And IsNumeric(splits(4)) Then
                                        Dim setvalx As Double = Double.Parse(splits(2), System.Globalization.CultureInfo.InvariantCulture)
                                        Dim setvaly As Double = Double.Parse(splits(3), System.Globalization.CultureInfo.InvariantCulture)
                                        Dim setvalz As Double = Double.Parse(splits(4), System.Globalization.CultureInfo.InvariantCulture)
                                        toolbox.numXOff.Value = setvalx
                                        toolbox.numYOff.Value = setvaly
                                        toolbox.numZ.Value = -1 * setvalz
                                        XOffset = setvalx
                                        YOffset = setvaly
                                        ZOffset = setvalz

                                        changesmade = True
                                        exitwithsave = True
                                    End If

                                ' Clearing the strokes first makes the plain background the whole
                                ' mask.
                                Case "SetMaskWhite"

                                    MaskCanvas.ICMask.Strokes.Clear()
                                    MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
                                Case "SetMaskBlack"

                                    MaskCanvas.ICMask.Strokes.Clear()
                                    MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
                                ' Inverts the mask background.
                                Case "SetMaskInv"

                                    MaskCanvas.InvMaskBG()
                                Case Else

                            End Select
                        End If
                    End If
                End If

                'reset mem stream for next string to be written
                m_TCPClientIByte = New Byte(2048) {}
                ' Together with the fresh 2049-byte buffer, this makes the next packet start empty
                ' at index 0.
                m_TCPClientIIndex = 0
            ElseIf m_TCPClientStartwrite Then
                ' Bytes are kept only between a start and an end marker. Zero bytes are skipped.
                ' Past 2048 bytes the rest is dropped, so an over-long packet is cut short, and
                ' the last slot of the buffer is never filled.
                If m_TCPClientIIndex < 2048 AndAlso Rbytes(i) <> 0 Then
                    m_TCPClientIByte(m_TCPClientIIndex) = Rbytes(i)
                    m_TCPClientIIndex += 1
                End If
            End If

        Next
    End Sub

End Class
