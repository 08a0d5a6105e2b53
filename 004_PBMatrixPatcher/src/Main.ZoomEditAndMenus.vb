' Handles the patch editor's zoom, image export, fixture editing and menu commands for the Main
' form. The numZoom value drives the view: its ValueChanged handler normalizes the step size, sets
' m_GridSpace and moves Viewoffset so the view stays centred. SaveMapAsImage and
' GenerateThumbnailString briefly set the zoom to 1 so one grid cell is one bitmap pixel, then
' restore it. ApplyEditChanges copies the edit panel into each selected fixture in DMXPatchList,
' optionally advances the auto-patch DMX address through universe and subnet, then repaints and
' stores an undo step. The menu handlers pass saving, loading and exporting to SavePatchFile,
' LoadPatchFile, ExportCsvPatch and ExportUVMapBitmap, and the closing handler asks to save while
' PatchSaved is false.
Imports Sellaza.Interop

Imports Sellaza
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Imports BitmapProcessing
Imports System.Text
Imports System.IO
Imports System.Deployment
Imports System.Runtime.CompilerServices

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Global Variables"
    ' UI Util

    ' Dmx Save

    ' Fixture Selection

    ' Temp Storage to apply changes to Dmx Settings

#End Region

#Region "Utility Functions"
    ''' <summary>
    ''' Renders the map layout into a PatchWidth by PatchHeight PNG at a path the user picks.
    ''' Setting numZoom to 1 raises NumericZoom_ValueChanged when the value changes, which sets
    ''' m_GridSpace to 1 unless NumZoomMute is set, so the drawn fixtures line up with the bitmap
    ''' size. Putting the old zoom back at the end runs that handler again and restores the user's
    ''' view.
    ''' </summary>
    Sub SaveMapAsImage()
        Dim save As New SaveFileDialog
        save.Filter = "PNG File(*.png)|*.png"
        If save.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim tmpZoom As Double = numZoom.Value
            numZoom.Value = 1.0

            Dim BMP As New Bitmap(PatchWidth, PatchHeight)
            Dim g As Graphics = Graphics.FromImage(BMP)
            Dim GridSpace As Integer = m_GridSpace
            g.InterpolationMode =
                InterpolationMode.HighQualityBicubic
            g.Clear(Color.Black)
            'draw background
            If showBG = True AndAlso BGimage IsNot Nothing Then
                ' With GridSpace at 1, CInt(0.5) rounds to even and gives 0, so the background is
                ' stretched to exactly PatchWidth by PatchHeight.
                g.DrawImage(BGimage, 0, 0, (GridSpace * PatchWidth) + CInt(GridSpace / 2), (GridSpace * PatchHeight) + CInt(GridSpace / 2))
            End If

            'draw pixelmapimages
            For Each d In Me.DMXPatchList
                ' Only fixtures with an entry in FixtureMapSelectedImageList are drawn, each
                ' placed by the points Map_ImagePoints returns for this grid spacing.
                If FixtureMapSelectedImageList.Contains(d.Value.Name) Then
                    g.DrawImage(CType(FixtureMapSelectedImageList(d.Value.Name), Bitmap), d.Value.Map_ImagePoints(GridSpace, True))
                End If
            Next
            Try
                ' Any exception from Save is caught and shown, so the zoom below is still restored.
                BMP.Save(save.FileName)
            Catch ex As Exception
                Sellaza.Tools.Ui.MsgBox.Show(ex.Message, Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End Try
            ' Disposing after the Try releases the graphics and bitmap whether or not the save
            ' failed.
            g.Dispose()
            BMP.Dispose()
            numZoom.Value = tmpZoom
        End If
        ' The dialog is disposed on both the OK and the cancel path.
        save.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a 100x75 thumbnail of the DMX fixtures and returns it as Base64 text. The bytes are
    ''' four 32-bit integers in BitConverter byte order (the value 1, the pixel count 7500 = 100 ×
    ''' 75, the width 100 and the height 75), then 7500 pixels of four bytes each in B, G, R, A
    ''' order, rows top to bottom. That is 16 + 30000 = 30016 bytes, which is why the array's upper
    ''' bound is 30015.
    ''' </summary>
    Public Function GenerateThumbnailString() As String

        Dim tmpzoom As Double = numZoom.Value
        ' Same zoom-1 step as SaveMapAsImage, so drawing uses a grid spacing of 1 to match the
        ' PatchWidth by PatchHeight bitmap; the zoom is restored just before returning.
        numZoom.Value = 1.0

        Dim BMP As New Bitmap(PatchWidth, PatchHeight)
        Dim g As Graphics = Graphics.FromImage(BMP)
        Dim GridSpace As Integer = m_GridSpace
        g.InterpolationMode =
            InterpolationMode.HighQualityBicubic
        g.Clear(Color.Black)
        For Each d In DMXPatchList
            ' Unlike SaveMapAsImage, only fixtures flagged IsDMXFixture are drawn, using the pixel
            ' image list and ImagePoints rather than the map versions.
            If d.Value.IsDMXFixture Then
                If FixturePixelSelectedImageList.ContainsKey(d.Value.Name) Then
                    g.DrawImage(FixturePixelSelectedImageList(d.Value.Name), d.Value.ImagePoints(GridSpace, True))
                End If
            End If
        Next
        Dim zBMP As New Bitmap(100, 75)
        Dim zg As Graphics = Graphics.FromImage(zBMP)
        zg.InterpolationMode =
                        InterpolationMode.HighQualityBicubic
        zg.Clear(Color.Black)
        ' The whole patch image is squeezed into 100x75 whatever its aspect ratio.
        zg.DrawImage(BMP, 0, 0, 100, 75)

        Dim b_array(30015) As Byte
        Dim seq As Integer = 0
        Dim bv As Byte() = BitConverter.GetBytes(1)
        Dim lenv As Byte() = BitConverter.GetBytes(7500)
        Dim wv As Byte() = BitConverter.GetBytes(100)
        Dim hv As Byte() = BitConverter.GetBytes(75)
        ' BitConverter follows the machine byte order, so on a little-endian machine each integer
        ' is written low byte first.
        b_array(seq) = bv(0)
        seq += 1
        b_array(seq) = bv(1)
        seq += 1
        b_array(seq) = bv(2)
        seq += 1
        b_array(seq) = bv(3)
        seq += 1
        'pixel length
        b_array(seq) = lenv(0)
        seq += 1
        b_array(seq) = lenv(1)
        seq += 1
        b_array(seq) = lenv(2)
        seq += 1
        b_array(seq) = lenv(3)
        seq += 1
        'width
        b_array(seq) = wv(0)
        seq += 1
        b_array(seq) = wv(1)
        seq += 1
        b_array(seq) = wv(2)
        seq += 1
        b_array(seq) = wv(3)
        seq += 1

        'height
        b_array(seq) = hv(0)
        seq += 1
        b_array(seq) = hv(1)
        seq += 1
        b_array(seq) = hv(2)
        seq += 1
        b_array(seq) = hv(3)
        seq += 1

        ' The loop bounds 74 and 99 match the 100x75 size; changing the thumbnail size means
        ' changing them together with the header values and the array length.
        Dim FBMP As New FastBitmap(zBMP)
        FBMP.LockImage()
        For y = 0 To 74
            For x = 0 To 99
                Dim pval As Color = FBMP.GetPixel(x, y)
                b_array(seq) = pval.B
                seq += 1
                b_array(seq) = pval.G
                seq += 1
                b_array(seq) = pval.R
                seq += 1
                b_array(seq) = pval.A
                seq += 1
            Next
        Next
        FBMP.UnlockImage()
        zg.Dispose()
        g.Dispose()
        zBMP.Dispose()
        BMP.Dispose()
        Dim mystring As String = Convert.ToBase64String(b_array)

        ' Restoring the zoom runs the ValueChanged handler again, bringing back the user's grid
        ' spacing and view offset.
        numZoom.Value = tmpzoom
        Return mystring
    End Function

    ''' <summary>
    ''' Zooms in whole steps at 2 and above and in tenths below that. Going up from 1, the value
    ''' becomes 1.1, the ValueChanged handler rounds it to 1 and then forces 2, so one notch moves 1
    ''' to 2. Going down from 2, the value becomes 1 and the second check then drops it to 0.9 in
    ''' the same notch. Any exception, such as a value outside the control's range, is swallowed.
    ''' </summary>
    Private Sub Main_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Try
            If e.Delta > 0 Then
                If numZoom.Value >= 2 Then
                    If numZoom.Value < numZoom.Maximum Then    'zoom in more if value exists
                        numZoom.Value += 1
                    End If
                End If
                If numZoom.Value = 1 Then
                    numZoom.Value = numZoom.Value + 0.1
                End If

                If numZoom.Value < 1 Then  'zoom in more if value exists
                    numZoom.Value = numZoom.Value + 0.1
                End If

            Else
                If numZoom.Value >= 2 Then  'always allow down
                    numZoom.Value -= 1
                End If
                If numZoom.Value <= 1 Then
                    If numZoom.Value > numZoom.Minimum Then
                        numZoom.Value = numZoom.Value - 0.1
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Keeps numZoom in whole numbers above 1 and in tenths at or below 1, then applies the zoom.
    ''' Assigning numZoom.Value inside this handler raises ValueChanged again, so a rounded or
    ''' forced value is fully handled by that nested call before this one goes on. While NumZoomMute
    ''' is set, value changes do none of this.
    ''' </summary>
    Private Sub NumericZoom_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numZoom.ValueChanged
        If NumZoomMute = False Then
            Dim zoom As Double = numZoom.Value
            If zoom > 1 Then
                numZoom.Value = Math.Round(numZoom.Value, 0)
                numZoom.Increment = 1
                numZoom.DecimalPlaces = 0
                ' Rounding 1.1 gives 1, which would fall back into tenths; forcing 2 makes a small
                ' step up from 1 land on the first whole zoom.
                If numZoom.Value = 1 Then
                    numZoom.Value = 2
                    Exit Sub
                End If
            End If

            If zoom <= 1 Then
                numZoom.Increment = 0.1
                numZoom.DecimalPlaces = 1
            End If

            ' Shifts Viewoffset by half the change in drawn size so the zoom stays centred.
            ' Example: PatchWidth 100 and zoom 2 to 3 give an old width of 200 and a new one of
            ' 300, so Viewoffset.X drops by 50. LastZoomVal has to be updated afterwards, because
            ' the next change is measured from it.
            Dim oldwidth As Double = PatchWidth * LastZoomVal
            Dim oldHeight As Double = PatchHeight * LastZoomVal
            Dim newwidth As Double = PatchWidth * zoom
            Dim newHeight As Double = PatchHeight * zoom
            Viewoffset.X -= ((newwidth - oldwidth) / 2)
            Viewoffset.Y -= ((newHeight - oldHeight) / 2)

            ' m_GridSpace is the grid spacing used when drawing fixtures, as in SaveMapAsImage and
            ' GenerateThumbnailString.
            m_GridSpace = zoom
            Invalidate()
            Panel1.Refresh()
            ' Moves keyboard focus to txtdummy, away from numZoom.
            txtdummy.Focus()
            LastZoomVal = zoom
        End If
    End Sub

#End Region

    Sub RefreshFixtures()
    End Sub
    'Rotate by 90 degrees
    Private Sub btnRotate90CW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRotate90CW.Click
        ' Each selected fixture turns by 90 degrees; txtAngle ends up showing the rotation of the
        ' last selected fixture in DMXPatchList's enumeration order.
        For Each fix As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
            If fix.Value.Selected = True Then
                fix.Value.Rotation += 90
                txtAngle.Text = fix.Value.Rotation
            End If
        Next
        txtdummy.Focus()
        Refresh()
    End Sub
    Private Sub btnRotate90CCW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRotate90CCW.Click
        ' Same as the clockwise handler, but subtracts 90.
        For Each fix As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
            If fix.Value.Selected = True Then
                fix.Value.Rotation -= 90
                txtAngle.Text = fix.Value.Rotation
            End If
        Next
        txtdummy.Focus()
        Refresh()
    End Sub

    'fixture set toggle
    Private Sub cbxAutoPatch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxAutoPatch.CheckedChanged
        ' Turning auto patch on with a numeric address, subnet and universe captures the current
        ' DMX settings into the m_ fields and locks the address inputs, and ApplyEditChanges then
        ' writes each next address back into them. If any of the three is not numeric, nothing is
        ' captured and the inputs stay editable.
        If cbxAutoPatch.Checked = True Then
            If IsNumeric(txtStartAddress.Text) AndAlso IsNumeric(txtSubnet.Text) AndAlso IsNumeric(txtUniverse.Text) Then
                m_DMXAddress = txtStartAddress.Text
                m_DMXSubnet = txtSubnet.Text
                m_DMXUniverse = txtUniverse.Text
                m_DMXIP = txtFixtureIP.Text
                m_DMXProtocol = cmbDMXProtocol.Text
                m_KiSync = cbxKiSync.Checked
                m_KiNetHWPort = txtKiNetHWPort.Text
                m_DMXNetAdapter = txtAdapter.Text
                txtStartAddress.Enabled = False
                txtSubnet.Enabled = False
                txtUniverse.Enabled = False
                txtFixtureIP.Enabled = False

            End If
        Else
            ' Turning it off captures the same settings when they are numeric, and always unlocks
            ' the inputs.
            If IsNumeric(txtStartAddress.Text) AndAlso IsNumeric(txtSubnet.Text) AndAlso IsNumeric(txtUniverse.Text) Then
                m_DMXAddress = txtStartAddress.Text
                m_DMXSubnet = txtSubnet.Text
                m_DMXUniverse = txtUniverse.Text
                m_DMXIP = txtFixtureIP.Text
                m_DMXProtocol = cmbDMXProtocol.Text
                m_KiSync = cbxKiSync.Checked
                m_KiNetHWPort = txtKiNetHWPort.Text
                m_DMXNetAdapter = txtAdapter.Text

            End If
            txtStartAddress.Enabled = True
            txtSubnet.Enabled = True
            txtUniverse.Enabled = True
            txtFixtureIP.Enabled = True
        End If
    End Sub

    'Options: Show Info
    Private Sub cbxShowInfo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxShowInfo.CheckedChanged
        ' Repaints both the form and Panel1 so the info display follows the checkbox.
        Invalidate()
        Panel1.Refresh()
    End Sub

    'Edit Selected Fixture(s)
    Private Sub ApplyEditChanges()
        ' Writes the edit panel to every selected fixture in DMXPatchList. cmbViewText decides
        ' whether the Patch properties (Position, Rotation, DrawingSize) or the Map ones change.
        ' Nothing happens when selectionCollection is empty.
        Dim stepsDMX As Integer
        Dim severalSelected As Boolean = False
        ' With more than one fixture selected the alias is left alone, so one name is not copied
        ' to all of them.
        If selectionCollection.Count > 1 Then severalSelected = True
        If selectionCollection.Count = 0 Then Exit Sub
        For Each fix As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
            If fix.Value.Selected Then
                If cmbViewText = "Patch" Then
                    ' Each axis is set only when its box is numeric, so a blank X or Y keeps the
                    ' fixture's current coordinate.
                    If IsNumeric(txtLocX.Text) And IsNumeric(txtLocY.Text) Then fix.Value.Position = New PointF(CSng(txtLocX.Text), CSng(txtLocY.Text))
                    If IsNumeric(txtLocX.Text) And Not IsNumeric(txtLocY.Text) Then fix.Value.Position = New PointF(CSng(txtLocX.Text), fix.Value.Position.Y)
                    If Not IsNumeric(txtLocX.Text) And IsNumeric(txtLocY.Text) Then fix.Value.Position = New PointF(fix.Value.Position.X, CSng(txtLocY.Text))
                End If
                If cmbViewText = "Map" Then
                    If IsNumeric(txtLocX.Text) And IsNumeric(txtLocY.Text) Then fix.Value.MapPosition = New PointF(CSng(txtLocX.Text), CSng(txtLocY.Text))
                    If IsNumeric(txtLocX.Text) And Not IsNumeric(txtLocY.Text) Then fix.Value.MapPosition = New PointF(CSng(txtLocX.Text), fix.Value.MapPosition.Y)
                    If Not IsNumeric(txtLocX.Text) And IsNumeric(txtLocY.Text) Then fix.Value.MapPosition = New PointF(fix.Value.MapPosition.X, CSng(txtLocY.Text))
                End If

                If IsNumeric(txtAngle.Text) Then
                    If cmbViewText = "Patch" Then fix.Value.Rotation = CDbl(txtAngle.Text)
                    If cmbViewText = "Map" Then fix.Value.MapRotation = CDbl(txtAngle.Text)
                End If

                ' The size boxes are percentages of the base size, and both must be numeric.
                ' Example: a Size width of 40 and txtSizeW of 50 give a drawn width of 40 × 50 /
                ' 100 = 20.
                If IsNumeric(txtSizeW.Text) And IsNumeric(txtSizeH.Text) Then
                    If cmbViewText = "Patch" Then
                        fix.Value.DrawingSize = New SizeF(fix.Value.Size.Width * CDbl(txtSizeW.Text) / 100, fix.Value.Size.Height * CDbl(txtSizeH.Text) / 100)
                        cmbViewText = "Patch"
                    End If
                    If cmbViewText = "Map" Then
                        fix.Value.MapDrawingSize = New SizeF(fix.Value.MapSize.Width * CDbl(txtSizeW.Text) / 100, fix.Value.MapSize.Height * CDbl(txtSizeH.Text) / 100)
                        cmbViewText = "Map"
                    End If
                End If
                fix.Value.TargetIP = txtFixtureIP.Text
                ' Protocol text that matches none of the cases leaves DmxProtocol unchanged;
                ' KiSync is then taken from cbxKiSync for every protocol.
                Select Case cmbDMXProtocol.Text
                    Case "Art-Net"
                        fix.Value.DmxProtocol = DMXFixture.DMXProtocols.ArtNet
                    Case "KiNet V1"
                        fix.Value.DmxProtocol = DMXFixture.DMXProtocols.KiNetv1
                    Case "KiNet V2"
                        fix.Value.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2
                        If cbxKiSync.Checked = True Then
                            fix.Value.KiSync = True
                        Else
                            fix.Value.KiSync = False
                        End If
                End Select
                fix.Value.KiSync = cbxKiSync.Checked
                fix.Value.KiNetPhysicalPort = txtKiNetHWPort.Text

                fix.Value.ArtnetAdapter = txtAdapter.Text

                If severalSelected = False Then fix.Value.AliasName = txtAlias.Text

                ' Every selected fixture gets the same start address from txtStartAddress. A
                ' fixture fits if address + channel count ≤ 513, so its last channel is at most
                ' 512: start 510 with 3 channels fits (510 to 512), while 4 channels give 514 and
                ' are refused. Only DMX fixtures show the message; others are just left unchanged.
                ' stepsDMX keeps the channel count of the last selected fixture processed, even
                ' one that did not fit.
                If txtStartAddress.Text <> "" And IsNumeric(txtStartAddress.Text) Then
                    m_DMXAddress = txtStartAddress.Text
                    If m_DMXAddress + fix.Value.DMXChannelCount > 513 Then
                        If fix.Value.IsDMXFixture = True Then Sellaza.Tools.Ui.MsgBox.Show("DMX Fixture does not fit into DMX Universe.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                    Else
                        fix.Value.StartAddress = m_DMXAddress
                    End If
                    stepsDMX = fix.Value.DMXChannelCount
                End If
                ' Subnet goes only to Art-Net DMX fixtures and must be 0 to 15; a larger value
                ' shows a message and keeps the old subnet.
                If txtSubnet.Text <> "" And IsNumeric(txtSubnet.Text) Then
                    If fix.Value.IsDMXFixture = True And fix.Value.DmxProtocol = DMXFixture.DMXProtocols.ArtNet Then
                        m_DMXSubnet = txtSubnet.Text
                        If m_DMXSubnet > 15 Then 'Check if subnet exists in Art-Net protocol
                            Sellaza.Tools.Ui.MsgBox.Show("DMX Subnet not supported by Art-Net!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                        Else
                            fix.Value.ArtnetSubnet = m_DMXSubnet
                        End If
                    End If
                End If
                ' Art-Net DMX fixtures refuse universes above 15; every other fixture takes the
                ' value with no range check, and the KiNet checks below assign it again.
                If txtUniverse.Text <> "" And IsNumeric(txtUniverse.Text) Then
                    If fix.Value.IsDMXFixture = True And fix.Value.DmxProtocol = DMXFixture.DMXProtocols.ArtNet Then
                        m_DMXUniverse = txtUniverse.Text
                        If m_DMXUniverse > 15 Then 'Check if universe exists in Art-Net protocol
                            Sellaza.Tools.Ui.MsgBox.Show("DMX Universe not supported by Art-Net!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                        Else
                            fix.Value.ArtnetDMXUniverse = m_DMXUniverse
                        End If
                    Else
                        'mabye non Art-Net fixture (will be adjusted according to settings)
                        m_DMXUniverse = txtUniverse.Text
                        fix.Value.ArtnetDMXUniverse = m_DMXUniverse
                    End If
                    If fix.Value.IsDMXFixture = True And fix.Value.DmxProtocol = DMXFixture.DMXProtocols.KiNetv1 Then 'kinet override universe for multiple fixtures in kinet
                        fix.Value.ArtnetDMXUniverse = m_DMXUniverse
                    End If
                    If fix.Value.IsDMXFixture = True And fix.Value.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2 Then 'kinet override universe for multiple fixtures in kinet
                        fix.Value.ArtnetDMXUniverse = m_DMXUniverse
                    End If
                End If
            End If
        Next
        ' Auto patch advances by the channel count of one fixture, not by the total of all
        ' selected fixtures.
        If cbxAutoPatch.Checked = True Then
            m_DMXAddress += stepsDMX
            ' Rollover order is address, then universe, then subnet. For example, address 511 plus
            ' 4 channels gives 515, which becomes address 1 in the next universe. When the subnet
            ' passes 15, the sub runs Refresh and StoreToUndoStack, then returns before the fields
            ' are updated.
            If m_DMXAddress > 512 Then
                m_DMXAddress = 1
                m_DMXUniverse += 1
                If m_DMXUniverse > 15 Then
                    m_DMXUniverse = 0
                    m_DMXSubnet += 1
                    If m_DMXSubnet > 15 Then
                        Sellaza.Tools.Ui.MsgBox.Show("End of last available DMX Universe reached!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                        Me.Refresh()
                        StoreToUndoStack()
                        Exit Sub
                    End If
                End If
            End If
            'Storing to Form FIeld:
            txtStartAddress.Text = m_DMXAddress
            ' Writing the values back means the next apply starts at the next free address. IP,
            ' protocol, KiSync, port and adapter are reset to what was captured when auto patch
            ' was last toggled, so edits to them since then are overwritten.
            txtSubnet.Text = m_DMXSubnet
            txtUniverse.Text = m_DMXUniverse
            txtFixtureIP.Text = m_DMXIP
            cmbDMXProtocol.Text = m_DMXProtocol
            cbxKiSync.Checked = m_KiSync
            txtKiNetHWPort.Text = m_KiNetHWPort
            txtAdapter.Text = m_DMXNetAdapter
        End If
        ' Every apply repaints and pushes the new state onto the undo stack.
        Me.Refresh()
        StoreToUndoStack()
    End Sub
    Private Sub btnApplyPatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApplyPatch.Click
        ApplyEditChanges()
    End Sub

    Private Sub SaveSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SavePatchToolStripMenuItem.Click
        ' An empty LastSaveFileName means no file has been saved yet, so SavePatch is used;
        ' otherwise the data goes straight to the last file.
        If SavePatchFile.LastSaveFileName = "" Then
            SavePatchFile.SavePatch(False)
        Else
            SavePatchFile.SavePatchData(SavePatchFile.LastSaveFileName, False)
        End If
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        SavePatchFile.SavePatch(True)
    End Sub

    Private Sub LoadPatchToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadPatchToolStripMenuItem.Click
        LoadPatchFile.LoadPatch()
        Invalidate()
        Panel1.Refresh()
        m_GridSpace = numZoom.Value
        ' Recentres the patch for the loaded grid spacing. Example: form width 1250, PatchWidth
        ' 100 and spacing 4 give X = (1250 − 250) / 2 − 50 × 4 = 300.
        Viewoffset = New Point((((Me.Width - 250) / 2)) - ((PatchWidth / 2) * m_GridSpace), (Me.Height / 2) - (24 + (PatchHeight / 2) * m_GridSpace))
        Invalidate()
        Panel1.Refresh()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ExportMatrixToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMatrixToolStripMenuItem.Click
        ExportCsvPatch.ExportToCSV()
    End Sub

    'Patch: Export to Folder (CSV, Bitmap, DMX Array) --> show folder Browse dialog
    Private Sub ExportMapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMapToolStripMenuItem.Click
        Call ExportUVMapBitmap.ExportToMap(True, True)
    End Sub
    Private Sub ExportMapLightsReMapFXToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMapLightsReMapFXToolStripMenuItem.Click
        Call ExportUVMapBitmap.ExportToMap(False, True)
    End Sub
    Private Sub ExportMapVideoTilesReMapFXToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMapVideoTilesReMapFXToolStripMenuItem.Click
        Call ExportUVMapBitmap.ExportToMap(True, False)
    End Sub

    Private Sub Main_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Same centring as after a load, using the spacing in effect when the form first appears;
        ' StartMode then creates or loads a patch, and Info mode loads nothing.
        Viewoffset = New Point((((Me.Width - 250) / 2)) - ((PatchWidth / 2) * m_GridSpace), (Me.Height / 2) - (24 + (PatchHeight / 2) * m_GridSpace))

        Select Case Startup.StartMode
            Case Startup.StartModes.Create
                LoadPatchFile.CreateNewPatch()
            Case Startup.StartModes.Edit
                LoadPatchFile.LoadPatchByFileName(Startup.PBStartFilePath)
            Case Startup.StartModes.Info
        End Select

        'check if a patch file was passed on the command line
        If My.Application.CommandLineArgs.Count > 0 Then
            If My.Application.CommandLineArgs(0).Contains(".pbx") Then
                Try
                    LoadPatchFile.LoadPatchByFileName(My.Application.CommandLineArgs(0))
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Private Sub cbxShowGrid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxShowGrid.CheckedChanged
        ' showPixelGrid is the flag the repaint below picks up.
        showPixelGrid = cbxShowGrid.Checked
        Invalidate()
        Panel1.Refresh()
    End Sub

    Private Sub cbxBG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxBG.CheckedChanged
        ' showBG also decides whether SaveMapAsImage draws the background image.
        showBG = cbxBG.Checked
        Refresh()
    End Sub

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Asks again until a save succeeds, the user picks No, or Cancel; a Yes whose save returns
        ' False brings the question back. Cancel stops the close, while the other paths minimize
        ' and hide the form and let closing go on.
        If PatchSaved = False Then
            Dim saved As Boolean = False
            While saved = False
                Dim answer As DialogResult = Sellaza.Tools.Ui.MsgBox.Show("Do you want to save your current changes?", "Application Closing", MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                If answer = Windows.Forms.DialogResult.Yes Then
                    saved = SavePatchFile.SavePatch(False)
                End If
                If answer = Windows.Forms.DialogResult.No Then
                    Exit While
                End If
                If answer = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                    Exit Sub
                End If
            End While
        End If
        Me.WindowState = FormWindowState.Minimized
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Each mode command is bound to two menu items, so both menus switch to the same mode.
    ''' </summary>
    Private Sub SelectToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectFixtureToolStripMenuItem1.Click, SelectFixtureToolStripMenuItem.Click
        SelectMode()
    End Sub

    Private Sub AddFixtureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddFixtureToolStripMenuItem.Click, AddFixtureToolStripMenuItem1.Click
        AddMode()
    End Sub

    Private Sub MoveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveToolStripMenuItem.Click, MoveToolStripMenuItem1.Click
        MoveMode()
    End Sub

    Private Sub RotateSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RotateGroupMode()
    End Sub

    Private Sub RotateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotateToolStripMenuItem.Click, RotateToolStripMenuItem1.Click
        RotateMode()
    End Sub

    Private Sub ScaleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScaleToolStripMenuItem.Click, ScaleToolStripMenuItem1.Click
        ScaleMode()
    End Sub

    Private Sub DragToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DragToolStripMenuItem.Click, DragToolStripMenuItem1.Click
        DragMode()
    End Sub

End Class
