' Handles the form's menu and control events for aligning selected fixtures, hiding and unhiding
' them, switching the protocol options panel, toggling KiNet sync, converting a CSV remap and
' linking the size boxes. The three align handlers share one pattern: a first pass over
' selectionCollection finds an extreme edge, and a second pass writes new positions. cmbViewText
' chooses whether Position and DrawingSize ("Patch") or MapPosition and MapDrawingSize ("Map") are
' read and written. After moving fixtures, each align handler redraws the form and Panel1, then
' calls StoreToUndoStack.
Imports Sellaza_Tools

Partial Public Class Main
  Inherits System.Windows.Forms.Form

  'Required by the Windows Form Designer

  Private Sub AlignRightToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlignRightToolStripMenuItem.Click
    ' MostRight collects the largest right edge (X + width) and MostLeft the smallest left X. The
    ' ±10,000,000 starting values only work while the layout stays inside that range.
    Dim MostLeft As Double = 10000000
    Dim MostRight As Double = -10000000

    ' If cmbViewText is neither "Patch" nor "Map", nothing is measured or moved, but the redraw
    ' and StoreToUndoStack below still run.
    For Each Fixture As DMXFixture In selectionCollection
      If cmbViewText = "Patch" Then
        If (Fixture.Position.X + Fixture.DrawingSize.Width) > MostRight Then MostRight = (Fixture.Position.X + Fixture.DrawingSize.Width)
        If Fixture.Position.X < MostLeft Then MostLeft = Fixture.Position.X
      End If
      If cmbViewText = "Map" Then
        If (Fixture.MapPosition.X + Fixture.MapDrawingSize.Width) > MostRight Then MostRight = (Fixture.MapPosition.X + Fixture.MapDrawingSize.Width)
        If Fixture.MapPosition.X < MostLeft Then MostLeft = Fixture.MapPosition.X
      End If
    Next

    ' Each fixture's X becomes MostRight minus its own width, so its right edge lands on the
    ' shared edge and Y is kept. Example: X=10 with width 20 (right edge 30) and X=50 with width
    ' 10 (right edge 60) give MostRight 60, so the first moves to X=40 and the second stays at 50.
    For Each Fixture As DMXFixture In selectionCollection
      If cmbViewText = "Patch" Then Fixture.Position = New PointF(MostRight - Fixture.DrawingSize.Width, Fixture.Position.Y)
      If cmbViewText = "Map" Then Fixture.MapPosition = New PointF(MostRight - Fixture.MapDrawingSize.Width, Fixture.MapPosition.Y)
    Next

    Invalidate()
    Panel1.Refresh()
    ' StoreToUndoStack is called only after the new positions are written, so it runs against the
    ' aligned layout.
    StoreToUndoStack()
  End Sub

  ''' <summary>
  ''' Puts every selected fixture's top at the smallest Y in the selection. Here MostTop collects
  ''' that smallest Y.
  ''' </summary>
  Private Sub AlignTopToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlignTopToolStripMenuItem.Click

    Dim MostTop As Double = 10000000
    Dim MostBottom As Double = -10000000

    For Each Fixture As DMXFixture In selectionCollection
      If cmbViewText = "Patch" Then
        If (Fixture.Position.Y + Fixture.DrawingSize.Height) > MostBottom Then MostBottom = (Fixture.Position.Y + Fixture.DrawingSize.Height)
        If Fixture.Position.Y < MostTop Then MostTop = Fixture.Position.Y
      End If
      If cmbViewText = "Map" Then
        If (Fixture.MapPosition.Y + Fixture.MapDrawingSize.Height) > MostBottom Then MostBottom = (Fixture.MapPosition.Y + Fixture.MapDrawingSize.Height)
        If Fixture.MapPosition.Y < MostTop Then MostTop = Fixture.MapPosition.Y
      End If
    Next

    ' Only Y changes. Example: tops at Y=15 and Y=40 both become 15, whatever their heights.
    For Each Fixture As DMXFixture In selectionCollection
      If cmbViewText = "Patch" Then Fixture.Position = New PointF(Fixture.Position.X, MostTop)
      If cmbViewText = "Map" Then Fixture.MapPosition = New PointF(Fixture.MapPosition.X, MostTop)
    Next

    Invalidate()
    Panel1.Refresh()
    StoreToUndoStack()
  End Sub

  ''' <summary>
  ''' Moves each selected fixture so its bottom edge (Y + height) meets the lowest bottom edge in
  ''' the selection. Here MostBottom collects that largest bottom edge.
  ''' </summary>
  Private Sub AlignBottomToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlignBottomToolStripMenuItem.Click
    Dim MostTop As Double = 10000000
    Dim MostBottom As Double = -10000000

    For Each Fixture As DMXFixture In selectionCollection
      If cmbViewText = "Patch" Then
        If (Fixture.Position.Y + Fixture.DrawingSize.Height) > MostBottom Then MostBottom = (Fixture.Position.Y + Fixture.DrawingSize.Height)
        If Fixture.Position.Y < MostTop Then MostTop = Fixture.Position.Y
      End If
      If cmbViewText = "Map" Then
        If (Fixture.MapPosition.Y + Fixture.MapDrawingSize.Height) > MostBottom Then MostBottom = (Fixture.MapPosition.Y + Fixture.MapDrawingSize.Height)
        If Fixture.MapPosition.Y < MostTop Then MostTop = Fixture.MapPosition.Y
      End If
    Next

    ' Y becomes MostBottom minus the fixture's own height. Example: Y=0 with height 30 (bottom 30)
    ' and Y=20 with height 5 (bottom 25) give MostBottom 30, so the second moves to Y=25.
    For Each Fixture As DMXFixture In selectionCollection
      If cmbViewText = "Patch" Then Fixture.Position = New PointF(Fixture.Position.X, MostBottom - Fixture.DrawingSize.Height)
      If cmbViewText = "Map" Then Fixture.MapPosition = New PointF(Fixture.MapPosition.X, MostBottom - Fixture.MapDrawingSize.Height)
    Next

    Invalidate()
    Panel1.Refresh()
    StoreToUndoStack()
  End Sub

  ''' <summary>
  ''' Only sets the Hidden flag and redraws. Unlike the align handlers, it does not call
  ''' StoreToUndoStack.
  ''' </summary>
  Private Sub HideSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideSelectionToolStripMenuItem.Click
    For Each Fixture As DMXFixture In selectionCollection
      Fixture.Hidden = True
    Next
    Invalidate()
    Panel1.Refresh()
  End Sub

  Private Sub UnHideAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnHideAllToolStripMenuItem.Click
    ' Walks the whole DMXPatchList rather than selectionCollection, so every patched fixture
    ' becomes visible, selected or not.
    For Each Fixture As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
      Fixture.Value.Hidden = False
    Next
    Invalidate()
    Panel1.Refresh()
  End Sub

  Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' Sets the view offset back to (0, 0) and redraws with it.
    Viewoffset = New PointF(0, 0)
    Invalidate()
    Panel1.Refresh()

  End Sub

  ''' <summary>
  ''' Both the index change and the text change call the same update, so a typed protocol name is
  ''' handled like a picked one.
  ''' </summary>
  Private Sub cmbDMXProtocol_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDMXProtocol.SelectedIndexChanged
    UpdateCmbDMXProtocol()
  End Sub

  Private Sub cmbDMXProtocol_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDMXProtocol.TextChanged
    UpdateCmbDMXProtocol()
  End Sub

  ''' <summary>
  ''' Matches by substring, so text that contains none of the three names leaves both controls as
  ''' they were. Art-Net and KiNet V1 clear the port text and sync box and disable them. KiNet V2
  ''' only re-enables them and does not restore earlier values.
  ''' </summary>
  Private Sub UpdateCmbDMXProtocol()
    If cmbDMXProtocol.Text.Contains("Art-Net") Then
      txtKiNetHWPort.Enabled = False
      txtKiNetHWPort.Text = ""
      cbxKiSync.Enabled = False
      cbxKiSync.Checked = False
    End If
    If cmbDMXProtocol.Text.Contains("KiNet V1") Then
      txtKiNetHWPort.Enabled = False
      txtKiNetHWPort.Text = ""
      cbxKiSync.Enabled = False
      cbxKiSync.Checked = False
    End If
    If cmbDMXProtocol.Text.Contains("KiNet V2") Then
      txtKiNetHWPort.Enabled = True
      cbxKiSync.Enabled = True
    End If
  End Sub

  Private Sub EnableKiNetSyncForSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableKiNetSyncForSelectionToolStripMenuItem.Click
    ' Filters the full patch list on each fixture's Selected flag instead of using
    ' selectionCollection. Fixtures on any protocol other than KiNetv2 are skipped. No redraw or
    ' undo entry follows.
    For Each PatchEntry As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
      If PatchEntry.Value.Selected = True AndAlso PatchEntry.Value.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2 Then
        PatchEntry.Value.KiSync = True
      End If
    Next
  End Sub

  Private Sub DisableKiNetSyncForSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisableKiNetSyncForSelectionToolStripMenuItem.Click
    ' Mirrors the enable handler: only selected KiNetv2 fixtures are changed, and all other
    ' fixtures keep their KiSync value.
    For Each PatchEntry As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
      If PatchEntry.Value.Selected = True AndAlso PatchEntry.Value.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2 Then
        PatchEntry.Value.KiSync = False
      End If
    Next
  End Sub

  Private Sub ManageSyncAddressByAdapterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManageSyncAddressByAdapterToolStripMenuItem.Click

  End Sub

  Private Sub ConvertCSVToReMapFXToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConvertCSVToReMapFXToolStripMenuItem.Click
    Dim mapSize As System.Drawing.Size
    Dim sourcePixels As Point() = Nothing
    Dim targetPixels As Point() = Nothing
    ' ConvertCSVToMap receives whatever mapSize, sourcePixels and targetPixels hold once
    ' LoadCSVRemapFile returns. Both pixel arrays start as Nothing.
    ExportUVMapBitmap.LoadCSVRemapFile(mapSize, sourcePixels, targetPixels)
    ExportUVMapBitmap.ConvertCSVToMap(mapSize, sourcePixels, targetPixels)
  End Sub

  Private Sub cbxSizeLink_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxSizeLink.CheckedChanged
    ' Linking disables the height box. It does not copy the current width at once; the height
    ' follows only on the next width edit.
    If cbxSizeLink.Checked Then
      txtSizeH.Enabled = False
    Else
      txtSizeH.Enabled = True
    End If
  End Sub

  Private Sub txtSizeW_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSizeW.TextChanged
    ' Copies the width text as is, with no numeric check.
    If cbxSizeLink.Checked Then txtSizeH.Text = txtSizeW.Text
  End Sub

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' The designer's component container is released only on an explicit dispose. The base form's
    ' Dispose runs in both cases.
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

End Class
