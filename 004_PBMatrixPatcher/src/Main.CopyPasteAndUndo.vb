' Copies selected fixtures and pastes offset clones of them as new patch entries, keeps a bounded
' undo/redo history of fixture placement, and resets or resizes the patch. CopySelection fills
' CopyCol and records the selection's top-left corner in CopySourceLocation, which PasteSelection
' needs to place each clone relative to CopyTargetLocation. StoreToUndoStack, Undo and Redo share
' UndoRedoBuffer and UndoRedoBufferIndex; each snapshot holds the position, size and rotation, in
' both patch and map views, of the fixtures selected when it was stored. DMXPatchList, keyed by
' the integer form of each fixture's index, is what pasting adds to and what undo and redo write
' back into.
Imports System.IO
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "My Variables"
    ''' <summary>
    ''' Fixtures captured by the last CopySelection, keyed by their index string; PasteSelection
    ''' clones from these.
    ''' </summary>
    Public CopyCol As New Collection

    ''' <summary>
    ''' One-based list of snapshots, each an UndoObject array for the fixtures that were selected
    ''' when it was stored.
    ''' </summary>
    Public UndoRedoBuffer As New Collection
    ''' <summary>
    ''' One-based position of the current snapshot in UndoRedoBuffer; 0 means nothing has been
    ''' stored since the last reset.
    ''' </summary>
    Public UndoRedoBufferIndex As Integer = 0
    ''' <summary>
    ''' Maximum number of snapshots kept; when full, StoreToUndoStack drops the oldest entry.
    ''' </summary>
    Private UndoLevels As Integer = 100

    Public Revision As Integer = 93

    Public m_GridSpace As Double = 7

    '**************************
    ' Rubberband
    '**************************
    Dim selectionArea As New rubberband(Me, rubberband.RubberBandStyle.DashedLine, Color.White)

    ''' <summary>
    ''' Bitmaps cached by fixture name, filled lazily by PasteSelection from "_px.png" files and
    ''' emptied by DMXPatchListClear.
    ''' </summary>
    Public FixturePixelImageList As New SortedList(Of String, Bitmap)
    Public FixturePixelSelectedImageList As New SortedList(Of String, Bitmap)
    ''' <summary>
    ''' Map images keyed by fixture name (Collection key), filled the same way from "_map.png"
    ''' files.
    ''' </summary>
    Public FixtureMapImageList As New Collection
    Public FixtureMapSelectedImageList As New Collection


    Public DMXFixturelist As New Collection 'String
    ''' <summary>
    ''' Patched fixtures keyed by the integer value of each fixture's index string.
    ''' </summary>
    Public DMXPatchList As New Dictionary(Of Integer, DMXFixture)

    ''' <summary>
    ''' Next index to give a new fixture; PasteSelection increments it once per pasted clone.
    ''' </summary>
    Public DMXPatchListindex As Integer = 1

    Public PatchWidth As Integer = 10
    Public PatchHeight As Integer = 10

    Public selectionCollection As New Collection

    'Manual patchvariables 1. set (CheckPatchSize)
    Public m_DMXIP As String = ""
    Public m_DMXProtocol As String = ""
    Public m_KiSync As Boolean = False
    Public m_KiNetHWPort As String = ""
    Public m_DMXNetAdapter As String = ""

    'Manual patchvariables 2. Quick patch to use immediately after CheckPatchSize
    Public QP_DMXAddress As Integer = 1
    Public QP_DMXSubnet As Integer = 0
    Public QP_DMXUniverse As Integer = 0
    Public QP_DMXIP As String = "2.255.255.255"
    Public QP_DMXProtocol As String = ""
    Public QP_KiSync As Boolean = False
    Public QP_KiNetHWPort As String = ""
    Public QP_DMXNetAdapter As String = ""

    Private m_font As New Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Point, 0)

    Public PatchSaved As Boolean = False

    Public InputMode As Inputmodes = Main.Inputmodes.selectItem

    Dim m_Grid(31) As Bitmap

    Public KiNetBroadCastList As New Dictionary(Of String, String)

    Public DSkin As New Sellaza.Interop.Wbocx.Skinning

    Public CreateFixtureName As String = ""

    Dim mousehit As Boolean = False
    Public showPixelGrid As Boolean = True

    Public BGimagepath As String = ""
    Public Viewoffset As New PointF(0, 0)

    Dim backColor1 As Color = Color.FromArgb(255, 27, 24, 22)
    Dim backColor2 As Color = Color.FromArgb(255, 70, 83, 102)
    ''' <summary>
    ''' Field initializers run before the constructor body, so this gradient uses the form's height
    ''' at that point, before InitializeComponent.
    ''' </summary>
    Dim GradientBrush As LinearGradientBrush = New LinearGradientBrush(New Point(0, 0), New Point(0, Me.Height), backColor1, backColor2)

    Public ExportMode As Boolean = False
    Public ExportValue As Double = 0

    Private LastZoomVal As Double = 1
    Public NumZoomMute As Boolean = False

    Private cmbViewText As String = "Patch"

    Private SelectionIndex As Integer = 1

    Private LastViewMode As String = "Patch"

    Private ArrDialog As New WindowNewFixtureArray

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub CopySelection()
        ' Starts far above any expected coordinate so the first fixture sets the minimum; with an
        ' empty selection the source location stays at (1000000, 1000000).
        Dim minX As Integer = 1000000
        Dim minY As Integer = 1000000
        CopyCol.Clear()
        For Each fixture As DMXFixture In selectionCollection
            ' Holds references to the selected fixtures, not copies; cloning happens only at paste
            ' time.
            CopyCol.Add(fixture, fixture.index)
            If fixture.Position.X < minX Then
                ' CInt rounds to the nearest integer, with halves going to the even value, so a
                ' fractional position can shift the corner by a pixel.
                minX = CInt(fixture.Position.X)
            End If
            If fixture.Position.Y < minY Then
                minY = CInt(fixture.Position.Y)
            End If
        Next
        ' The top-left corner of the copied group, used by PasteSelection as the origin for each
        ' fixture's offset.
        CopySourceLocation = New Point(minX, minY)
    End Sub

    Public Sub PasteSelection()
        ' The paste target must lie inside the patch, bounds included; otherwise nothing is pasted
        ' and nothing is redrawn.
        If (CopyTargetLocation.X >= 0 And CopyTargetLocation.X <= PatchWidth) AndAlso (CopyTargetLocation.Y >= 0 And CopyTargetLocation.Y <= PatchHeight) Then
            ' Pasted clones become the new selection, replacing whatever was selected before.
            ClearSelection()
            For Each sourceFixture As DMXFixture In CopyCol
                Dim newFixture As New DMXFixture
                ' Clones are made only while CreateFixtureName is a key in DMXFixturelist; if it
                ' is not, every copied fixture is skipped.
                If DMXFixturelist.Contains(CreateFixtureName) Then
                    newFixture = CType(sourceFixture.Clone(), DMXFixture)
                    ' Each clone gets a fresh index, so it never collides with its source in
                    ' DMXPatchList or selectionCollection.
                    newFixture.index = CStr(DMXPatchListindex)
                    ' Keeps each fixture's offset from the group's corner: with source corner
                    ' (3,4), target (10,10) and a fixture at (5,6), the clone lands at (12,12).
                    newFixture.Position = New Point(CInt(CopyTargetLocation.X + (newFixture.Position.X - CopySourceLocation.X)), CInt(CopyTargetLocation.Y + (newFixture.Position.Y - CopySourceLocation.Y)))
                    ' Sizes are reset to the fixture type's initial drawing size rather than kept
                    ' from any resizing of the source.
                    newFixture.DrawingSize = New Size(newFixture.InitDrawingSizeWidth, newFixture.InitDrawingSizeHeight)
                    newFixture.MapSize = newFixture.Size
                    newFixture.MapDrawingSize = New Size(newFixture.InitDrawingSizeWidth, newFixture.InitDrawingSizeHeight)
                    Dim imagePath As String = Application.StartupPath & "\data\matrixtypes\"

                    Dim pixelImage As Image
                    ' Each image is loaded from disk only once per fixture name and only if its
                    ' file exists, so later pastes of the same type reuse the cached bitmap.
                    If Not FixturePixelImageList.ContainsKey(newFixture.Name) AndAlso File.Exists(imagePath & newFixture.Name & "_px.png") Then
                        pixelImage = ReadImage(imagePath & newFixture.Name & "_px.png")
                        FixturePixelImageList.Add(newFixture.Name, CType(pixelImage, Bitmap))
                    End If

                    Dim pixelSelectedImage As Image
                    If Not FixturePixelSelectedImageList.ContainsKey(newFixture.Name) AndAlso File.Exists(imagePath & newFixture.Name & "_pxSel.png") Then
                        pixelSelectedImage = ReadImage(imagePath & newFixture.Name & "_pxSel.png")
                        FixturePixelSelectedImageList.Add(newFixture.Name, CType(pixelSelectedImage, Bitmap))
                    End If

                    Dim mapImage As Image
                    If Not FixtureMapImageList.Contains(newFixture.Name) AndAlso File.Exists(imagePath & newFixture.Name & "_map.png") Then
                        mapImage = ReadImage(imagePath & newFixture.Name & "_map.png")
                        FixtureMapImageList.Add(mapImage, newFixture.Name)
                    End If

                    Dim mapSelectedImage As Image
                    If Not FixtureMapSelectedImageList.Contains(newFixture.Name) AndAlso File.Exists(imagePath & newFixture.Name & "_mapSel.png") Then
                        mapSelectedImage = ReadImage(imagePath & newFixture.Name & "_mapSel.png")
                        FixtureMapSelectedImageList.Add(mapSelectedImage, newFixture.Name)
                    End If

                    ' When this menu mode is checked, the drawing sizes set above are replaced by
                    ' the fixture's Size in both views.
                    If ModeToolStripMenuItem.Checked Then
                        newFixture.DrawingSize = New Size(newFixture.Size.Width, newFixture.Size.Height)
                        newFixture.MapDrawingSize = New Size(newFixture.Size.Width, newFixture.Size.Height)
                    End If

                    ' Adding throws if the key is already in the dictionary, so DMXPatchListindex
                    ' must stay ahead of every existing key.
                    DMXPatchList.Add(CInt(newFixture.index), newFixture)
                    selectionCollection.Add(newFixture, newFixture.index)
                    DMXPatchList(CInt(newFixture.index)).Selected = True
                    ' Points the selection index at the last entry, which is the clone just added.
                    SelectionIndex = DMXPatchList.Count
                    mousehit = True
                    Dim patchedFixture As DMXFixture = DMXPatchList(CInt(newFixture.index))
                    UpdateTextFields(patchedFixture, Main.FixtureModes.Patch)
                    DMXPatchListindex += 1

                    ' With auto-patch on, each pasted fixture moves the next start address on by
                    ' its channel count, updating the address, subnet and universe fields.
                    If cbxAutoPatch.Checked Then
                        m_DMXAddress += newFixture.DMXChannelCount
                        ' The address has already moved past this fixture. Wrap to the next
                        ' universe when that address is past 512, or when another fixture of the
                        ' same channel count would not fit. For example, 500 + 8 = 508, and 508 +
                        ' 8 - 1 = 515 > 512, so the next fixture starts at address 1 in the next
                        ' universe.
                        If m_DMXAddress > 512 Or m_DMXAddress + newFixture.DMXChannelCount - 1 > 512 Then
                            m_DMXAddress = 1
                            m_DMXUniverse += 1
                            ' Universes run 0 to 15 within a subnet and subnets 0 to 15; past
                            ' subnet 15 the user is warned and the rest of the copied fixtures are
                            ' not pasted.
                            If m_DMXUniverse > 15 Then
                                m_DMXUniverse = 0
                                m_DMXSubnet += 1
                                If m_DMXSubnet > 15 Then
                                    Sellaza.Tools.Ui.MsgBox.Show("End of last available DMX Universe reached!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                                    Me.Invalidate()
                                    Panel1.Refresh()
                                    Exit Sub
                                End If
                            End If
                        End If
                        ' Shows the address for the next fixture in the patch fields, along with
                        ' the current network settings.
                        txtStartAddress.Text = CStr(m_DMXAddress)
                        txtSubnet.Text = CStr(m_DMXSubnet)
                        txtUniverse.Text = CStr(m_DMXUniverse)
                        txtFixtureIP.Text = m_DMXIP
                        txtKiNetHWPort.Text = m_KiNetHWPort
                        txtAdapter.Text = m_DMXNetAdapter
                    End If
                End If
            Next
            Me.Invalidate()
        End If
    End Sub

    Public Sub InitUndoStack()
        ' Empties the history so the next StoreToUndoStack starts again at position 1.
        UndoRedoBuffer.Clear()
        UndoRedoBufferIndex = 0
    End Sub

    Public Sub StoreToUndoStack()
        Dim undoObjects() As UndoObject
        Dim objIndex As Integer
        ' With nothing selected there is nothing to record, and the history and its position are
        ' left unchanged.
        If selectionCollection.Count > 0 Then
            ' Storing after an undo discards every snapshot above the current position. For
            ' example, with 3 entries at position 1, entries 3 and 2 are removed, the position
            ' becomes 2 and the new snapshot becomes entry 2.
            If UndoRedoBuffer.Count > UndoRedoBufferIndex Then
                ' Removes from the top down so the one-based positions of the entries still to
                ' remove do not shift.
                For removeIndex As Integer = UndoRedoBuffer.Count To UndoRedoBufferIndex + 1 Step -1
                    UndoRedoBuffer.Remove(removeIndex)
                Next
                UndoRedoBufferIndex += 1
            Else
                UndoRedoBufferIndex += 1
            End If

            ReDim undoObjects(selectionCollection.Count - 1)
            objIndex = 0
            ' Records placement in both the patch view and the map view so Undo and Redo can
            ' restore both together.
            For Each fixture As DMXFixture In selectionCollection
                undoObjects(objIndex) = New UndoObject
                undoObjects(objIndex).FixtureIndex = CInt(fixture.index)
                undoObjects(objIndex).PosX = fixture.Position.X
                undoObjects(objIndex).PosY = fixture.Position.Y
                undoObjects(objIndex).DrawingSize = New Size(CInt(fixture.DrawingSize.Width), CInt(fixture.DrawingSize.Height))
                undoObjects(objIndex).Angle = fixture.Rotation
                undoObjects(objIndex).MapPosX = fixture.MapPosition.X
                undoObjects(objIndex).MapPosY = fixture.MapPosition.Y
                undoObjects(objIndex).MapDrawingSize = New Size(CInt(fixture.MapDrawingSize.Width), CInt(fixture.MapDrawingSize.Height))
                undoObjects(objIndex).MapAngle = fixture.MapRotation
                objIndex += 1
            Next

            ' When the history is full, the oldest snapshot is dropped and the position is set to
            ' the last slot, where the new snapshot will go.
            If UndoRedoBuffer.Count = UndoLevels Then
                UndoRedoBuffer.Remove(1)
                UndoRedoBufferIndex = UndoLevels
            End If
            UndoRedoBuffer.Add(undoObjects)
        End If
    End Sub

    Public Sub Undo()
        ' Needs a snapshot below the current one; at position 1 or lower nothing is restored. And
        ' evaluates every condition here, with no short-circuiting.
        If UndoRedoBuffer.Count > 0 And UndoRedoBuffer.Count >= UndoRedoBufferIndex - 1 And UndoRedoBufferIndex - 1 > 0 Then
            ' Restores the snapshot one below the current position: after two stores the position
            ' is 2, so Undo applies entry 1 and moves to 1.
            For Each undoEntry As UndoObject In UndoRedoBuffer(UndoRedoBufferIndex - 1)
                ' Fixtures that have left DMXPatchList since the snapshot was stored are skipped.
                If DMXPatchList.ContainsKey(undoEntry.FixtureIndex) Then
                    DMXPatchList(undoEntry.FixtureIndex).Position = New PointF(CSng(undoEntry.PosX), CSng(undoEntry.PosY))
                    DMXPatchList(undoEntry.FixtureIndex).DrawingSize = New Size(undoEntry.DrawingSize.Width, undoEntry.DrawingSize.Height)
                    DMXPatchList(undoEntry.FixtureIndex).Rotation = undoEntry.Angle
                    DMXPatchList(undoEntry.FixtureIndex).MapPosition = New PointF(CSng(undoEntry.MapPosX), CSng(undoEntry.MapPosY))
                    DMXPatchList(undoEntry.FixtureIndex).MapDrawingSize = New Size(undoEntry.MapDrawingSize.Width, undoEntry.MapDrawingSize.Height)
                    DMXPatchList(undoEntry.FixtureIndex).MapRotation = undoEntry.MapAngle
                End If
            Next
            UndoRedoBufferIndex -= 1
        End If
        ' Redraws even when there was nothing to undo.
        Me.Invalidate()
        Panel1.Refresh()
    End Sub

    Public Sub Redo()
        ' Needs a snapshot above the current position; after an Undo from 2 to 1, Redo applies
        ' entry 2 and moves back to 2.
        If UndoRedoBuffer.Count > 0 And UndoRedoBuffer.Count >= UndoRedoBufferIndex + 1 And UndoRedoBufferIndex + 1 <= UndoLevels Then
            ' Applies the stored placement of every listed fixture still in DMXPatchList, just as
            ' Undo does.
            For Each undoEntry As UndoObject In UndoRedoBuffer(UndoRedoBufferIndex + 1)
                If DMXPatchList.ContainsKey(undoEntry.FixtureIndex) Then
                    DMXPatchList(undoEntry.FixtureIndex).Position = New PointF(CSng(undoEntry.PosX), CSng(undoEntry.PosY))
                    DMXPatchList(undoEntry.FixtureIndex).DrawingSize = New Size(undoEntry.DrawingSize.Width, undoEntry.DrawingSize.Height)
                    DMXPatchList(undoEntry.FixtureIndex).Rotation = undoEntry.Angle
                    DMXPatchList(undoEntry.FixtureIndex).MapPosition = New PointF(CSng(undoEntry.MapPosX), CSng(undoEntry.MapPosY))
                    DMXPatchList(undoEntry.FixtureIndex).MapDrawingSize = New Size(undoEntry.MapDrawingSize.Width, undoEntry.MapDrawingSize.Height)
                    DMXPatchList(undoEntry.FixtureIndex).MapRotation = undoEntry.MapAngle
                End If
            Next
            UndoRedoBufferIndex += 1
        End If
        Me.Invalidate()
        Panel1.Refresh()
    End Sub

    Private Sub NewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NewToolStripMenuItem.Click
        ' A new patch starts with an empty undo history and no save file name, so history from the
        ' old patch cannot be applied to the new one.
        LoadPatchFile.CreateNewPatch()
        Startup.StartMode = Startup.StartModes.Create
        Startup.PBStartProjectPath = ""
        SavePatchFile.LastSaveFileName = ""
        InitUndoStack()
        ResetAdapterList()
    End Sub

    Public Sub NewPatch(ByVal newwidth As Integer, ByVal newheight As Integer)
        ' Clears fixtures and image caches before taking the new dimensions.
        If DMXPatchList IsNot Nothing Then
            DMXPatchListClear()
        End If
        PatchWidth = newwidth
        PatchHeight = newheight
        ' Shows the new dimensions in the status bar.
        WStripStatusLabel.Text = "W: " & CStr(PatchWidth)
        HStripStatusLabel.Text = "H: " & CStr(PatchHeight)
        CreateGrid()
    End Sub

    Public Sub DMXPatchListClear()
        ' Emptying the image caches makes later pastes reload fixture images from disk.
        FixturePixelImageList.Clear()
        FixturePixelSelectedImageList.Clear()
        FixtureMapImageList.Clear()
        FixtureMapSelectedImageList.Clear()
        DMXPatchList.Clear()
        Me.Invalidate()
        Panel1.Refresh()
    End Sub

    ''' <summary>
    ''' Unlike NewPatch, this keeps every patched fixture and changes only the dimensions and status
    ''' labels.
    ''' </summary>
    Public Sub ResizePatch(ByVal newwidth As Integer, ByVal newheight As Integer)
        PatchWidth = newwidth
        PatchHeight = newheight
        WStripStatusLabel.Text = "W: " & CStr(PatchWidth)
        HStripStatusLabel.Text = "H: " & CStr(PatchHeight)
        CreateGrid()
    End Sub

    Public Sub CreateGrid()
    End Sub

    Private Sub NewFixtureToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FixtureEditorToolStripMenuItem.Click
        ' Shows the fixture editor window from the My.Forms default instance.
        My.Forms.WindowFixtureEditor.Show()
    End Sub

End Class
